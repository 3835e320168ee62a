' Turns interactive drawing commands into viewport changes on the project. initCommand takes a
' command number and, for numbers 1000 to 1003, creates the accessory that collects picked
' vertices. commit then reads that accessory to set the project's export viewport or to add a new
' named viewport, and ends the command. The project and drawing UI are held in base-class fields
' and cast back to their concrete types when asked for. A middle-button double-click zooms to the
' drawing's bounds.
Imports VALRANO.calnotoCad

Namespace CalnotoCad
Friend Class classCLI
    Inherits baseClassCLI
    Public Sub New(ByVal _pr As classProject, ByVal _drUI As classDrawingUI)
        parentProject = _pr : drState = _drUI
    End Sub
    Public Function getDrState() As classDrawingUI    'caching due to the many instructions of DirectCast function
        Return DirectCast(drState, classDrawingUI)
    End Function
    Public Function getProject() As classProject
        Return DirectCast(parentProject, classProject)
    End Function
    ''' <summary>
    ''' Numbers other than 1000 to 1003 only set activeCommand and leave the current accessory as it
    ''' is; every call refreshes the view and returns True.
    ''' </summary>
    Public Overrides Function initCommand(ByVal com As Int64) As Boolean
        Select Case com
            Case 1000
                activeCommand = 1000
                activeAccessory = New accessory(3) 'create a 3vertex accessory
            Case 1001
                activeCommand = 1001
                activeAccessory = New accessory(6) 'create a 6vertex accessory
            Case 1002
                activeCommand = 1002
                activeAccessory = New accessory(6) 'create a 6vertex accessory
            Case 1003
                activeCommand = 1003
                activeAccessory = New accessory(6) 'create a 6vertex accessory
            Case Else
                activeCommand = com
        End Select
        drState.updateView()
        Return True
    End Function

    Public Overrides Function doubleClickManager(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs, ByVal drstate As calnotoCad.baseclassDrawingUI) As Boolean
        If e.Button = Windows.Forms.MouseButtons.Middle Then 'adjust the dxf sheet
            drstate.zoomToExtend(getProject.getDrawingBoundBox, 10.0)
            drstate.updateView()
        End If
        Return False
    End Function
    ''' <summary>
    ''' The base commit runs first. Command 1000 needs at least two picked vertices and passes the
    ''' first two as points. Commands 1001 and 1002 use the first vertex plus the accessory size.
    ''' </summary>
    Public Overrides Function commit(Optional repeat As Boolean = False) As Boolean
        MyBase.commit(repeat)
        Select Case activeCommand
            Case 1000
                If activeAccessory.getVertexList.Count > 1 Then
                    parentProject.exportViewport.setViewportByPoints(activeAccessory.getVertexList(0), activeAccessory.getVertexList(1))
                    parentProject.exportViewport.color = CStr(20)
                    parentProject.exportViewport.displayFilled = True
                End If
                Me.exitCommand()
            Case 1001
                parentProject.exportViewport.setViewportByPointAndSize(activeAccessory.getVertexList(0), activeAccessory.size.x, activeAccessory.size.y)
                parentProject.exportViewport.color = CStr(20)
                parentProject.exportViewport.displayFilled = True
                Me.exitCommand()
            Case 1002
                Dim vp As New sViewport(activeAccessory.name)
                vp.setViewportByPointAndSize(activeAccessory.getVertexList(0), activeAccessory.size.x, activeAccessory.size.y)
                ' Int(Rnd() * 9) + 1 gives a colour string from 1 to 9, because Rnd returns a
                ' value in [0, 1): for example 0.95 gives Int(8.55) + 1 = 9.
                vp.color = CStr(Int(Rnd() * 9) + 1) : vp.displayFilled = True : vp.exportableAsLayout = True
                parentProject.viewports.Add(vp.name, vp)
                Me.exitCommand()
            Case 1003 'reserved
                Me.exitCommand()
        End Select
        Return True
    End Function

End Class
End Namespace
