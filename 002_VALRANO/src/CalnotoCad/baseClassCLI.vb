Namespace calnotoCad

    ''' <summary>
    ''' The command line of a drawing view: the running command (0 = none), the accessory the user
    ''' fills by clicking, and the commit / exit of the command.
    ''' </summary>
    Public Class baseClassCLI
        Friend activeCommand As Int64 = 0
        Friend drState As baseclassDrawingUI
        Friend parentProject As baseClassProject
        Friend activeAccessory As accessory
        ''' <summary>Points a click command needs before it commits by itself.</summary>
        Friend Const CLICK_POINTS As Integer = 2

        Public Sub New()
        End Sub

        Public Sub New(ByVal pr As baseClassProject, ByVal drUI As baseclassDrawingUI)
            parentProject = pr : drState = drUI
        End Sub

        Public Function inCommand() As Boolean
            Return activeCommand <> 0
        End Function

        Public Overridable Function initCommand(ByVal com As Int64) As Boolean
            activeCommand = com
            activeAccessory = New accessory(CLICK_POINTS)
            If drState IsNot Nothing Then drState.updateView()
            Return True
        End Function

        ''' <summary>
        ''' Text commands: ZOOM (to the drawing), EXPORTVIEWPORT, VIEWPORT, LAYOUT, LAYERS, CANCEL,
        ''' or a command number.
        ''' </summary>
        Public Overridable Function dispatcher(ByVal cmd As String) As Boolean
            If cmd Is Nothing Then Return False
            Select Case cmd.Trim.ToUpperInvariant
                Case "ZOOM", "ZOOM_DXF", "Z"
                    drState.zoomToDrawingExtends(10.0)
                Case "EXPORTVIEWPORT", "SET_EXPORT_VP"
                    initCommand(1000)
                Case "VIEWPORT"
                    initCommand(1001)
                Case "LAYOUT"
                    initCommand(1002)
                Case "LAYERS"
                    drState.toggleLayerPanel()
                Case "CANCEL", "ESC", "EXIT"
                    exitCommand()
                Case Else
                    Dim n As Long
                    If Long.TryParse(cmd.Trim, n) Then Return initCommand(n)
                    Return False
            End Select
            Return True
        End Function

        ''' <summary>
        ''' A left click adds the pointer (snapped point when snapped) to the accessory and commits
        ''' once enough points are in; a right click commits what there is, or opens the context
        ''' menu when no command runs. Returns True when the view must be repainted.
        ''' </summary>
        Public Overridable Function clickManager(ByVal sender As Object, ByVal e As MouseEventArgs, ByVal drUI As baseclassDrawingUI, ByVal isDoubleClick As Boolean) As Boolean
            If isDoubleClick Then
                If doubleClickManager(sender, e, drUI) Then Return True
            End If
            If drUI.parentProject IsNot Nothing AndAlso drUI.parentProject.prState.flag_onPan Then Return False
            If e.Button = MouseButtons.Left And Not drUI.flagKeyDownCTRL Then
                If inCommand() AndAlso activeAccessory IsNot Nothing Then
                    Dim p As sVertexType
                    If drUI.pointer.snapped Then p = New sVertexType(drUI.pointer.snapX, drUI.pointer.snapY) Else p = New sVertexType(drUI.pointer.X, drUI.pointer.Y)
                    activeAccessory.addVertex(p)
                    If activeAccessory.getVertexList.Count >= Math.Min(CLICK_POINTS, activeAccessory.maxVertices) Then commit()
                    Return True
                End If
            ElseIf e.Button = MouseButtons.Right Then
                If inCommand() Then
                    If activeAccessory IsNot Nothing AndAlso activeAccessory.getVertexList.Count > 0 Then commit() Else exitCommand()
                    Return True
                End If
                drUI.contextMenuShow()
            End If
            Return False
        End Function

        Public Overridable Function doubleClickManager(ByVal sender As Object, ByVal e As MouseEventArgs, ByVal drstate As baseclassDrawingUI) As Boolean
            Return False
        End Function

        ''' <summary>Ends the accessory input; the derived commands then use it.</summary>
        Public Overridable Function commit(Optional ByVal repeat As Boolean = False) As Boolean
            If activeAccessory IsNot Nothing Then activeAccessory.committed = True
            Return True
        End Function

        Public Overridable Sub exitCommand()
            activeCommand = 0
            activeAccessory = Nothing
            If drState IsNot Nothing Then drState.updateView()
        End Sub

        ''' <summary>While a command runs: the points clicked and the rectangle up to the pointer.</summary>
        Public Overridable Sub drawAuxObjects(ByVal surf As Graphics)
            If drState IsNot Nothing Then drState.pointer.draw(surf)
            If Not inCommand() OrElse activeAccessory Is Nothing OrElse drState Is Nothing Then Exit Sub
            Dim sc As Double = If(drState.draw_transform.scale <= 0, 1, drState.draw_transform.scale)
            Dim pts = activeAccessory.getVertexList
            Using pen As New Pen(Color.OrangeRed, CSng(1 / sc))
                pen.DashStyle = Drawing2D.DashStyle.Dash
                For Each p In pts
                    Dim r = CSng(3 / sc)
                    surf.DrawEllipse(pen, CSng(p.x) - r, CSng(-p.y) - r, 2 * r, 2 * r)
                Next
                If pts.Count > 0 Then
                    Dim a = pts(pts.Count - 1)
                    Dim x0 = Math.Min(a.x, drState.pointer.X), y0 = Math.Max(a.y, drState.pointer.Y)
                    surf.DrawRectangle(pen, CSng(x0), CSng(-y0), CSng(Math.Abs(drState.pointer.X - a.x)), CSng(Math.Abs(drState.pointer.Y - a.y)))
                End If
            End Using
        End Sub
    End Class

    ''' <summary>
    ''' The input of a drawing command: up to maxVertices clicked points. With two points in, the
    ''' first becomes the lower left corner of their rectangle and size its width and height.
    ''' </summary>
    Public Class accessory
        Private Shared counter As Integer = 0
        Friend maxVertices As Integer
        Private vertices As New List(Of sVertexType)
        Friend size As New sVertexType
        Friend name As String
        Friend committed As Boolean

        Public Sub New(ByVal _maxVertices As Integer)
            maxVertices = Math.Max(1, _maxVertices)
            counter += 1
            name = "viewport_" & counter.ToString
        End Sub

        Public Function getVertexList() As List(Of sVertexType)
            Return vertices
        End Function

        Public Sub addVertex(ByVal v As sVertexType)
            If vertices.Count >= maxVertices Then Exit Sub
            vertices.Add(v)
            If vertices.Count = 2 Then
                Dim a = vertices(0), b = vertices(1)
                vertices(0) = New sVertexType(Math.Min(a.x, b.x), Math.Min(a.y, b.y))
                vertices(1) = New sVertexType(Math.Max(a.x, b.x), Math.Max(a.y, b.y))
                size = New sVertexType(vertices(1).x - vertices(0).x, vertices(1).y - vertices(0).y)
            End If
        End Sub
    End Class

End Namespace
