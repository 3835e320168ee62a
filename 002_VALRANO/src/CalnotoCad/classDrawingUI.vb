' Hosts the drawing surface for a project. It wires a command-line object to the project, builds a
' right-click menu whose string codes are dispatched in contextMenuHandler, and shows cursor
' coordinates and entity counts in an optional status label. Menu actions zoom to the drawing,
' toggle layers, start the export-viewport command, and export the viewport as an image or the
' project as DXF. Another action reads a DXF file and copies its polylines to the clipboard as VB
' Select Case source. getProject casts the shared base project field back to classProject for
' these calls.
Imports VALRANO.calnotoCad

Imports DeepExCloud

Namespace CalnotoCad
Friend Class classDrawingUI
    Inherits calnotoCad.baseclassDrawingUI

    Friend ParentDir As String

    Friend statusLabel As ToolStripStatusLabel
    Public Sub New()
        'just declare the default constructor explicitly otherwise the class will not be allowed to use the constructor that requires a parameters
    End Sub
    ''' <summary>
    ''' Only this constructor creates CLI, passing this instance as the drawing UI, so objects built
    ''' with the parameterless one have no command handler.
    ''' </summary>
    Public Sub New(ByVal pr As classProject, ByVal ref_ParentDir As String)
        parentProject = pr
        ParentDir = ref_ParentDir
        CLI = New classCLI(pr, Me)
    End Sub
    Friend Overrides Sub init(ByVal picBox As PictureBox)
        Call MyBase.init(picBox)
        contextMenuMan = New classContextMenuManager()
        ' Each row holds a label, a command code and two further flags; the code in the second
        ' column is the string that contextMenuHandler matches.
        Dim contextMenuDefinition(,) As String = {{"Zoom to drawing", "ZOOM_DXF", "ON", "ENABLED"},
                                                {"Layers", "LAYERS", "OFF", "ENABLED"},
                                                {"Set Export Viewport", "SET_EXPORT_VP", "OFF", "ENABLED"},
                                                {"Export Image", "EXPORT_IMAGE", "OFF", "ENABLED"},
                                                {"Export DXF", "EXPORT_DXF", "ON", "ENABLED"},
                                                {"Import DXF poly to clipboard", "POLYCLIP", "OFF", "ENABLED"}}
        contextMenuMan.initContextMenu(New Action(AddressOf contextMenuHandler), contextMenuDefinition)
        draw_transform.scale = 1.0
    End Sub
    ''' <summary>
    ''' Does the same surface setup as init, but no context menu is built here.
    ''' </summary>
    Friend Sub initNoMenu(ByVal picBox As PictureBox)
        Call MyBase.init(picBox)
        draw_transform.scale = 1.0
    End Sub

    Friend Overrides Sub contextMenuHandler()
        Select Case contextMenuMan.getMenuCommand
            Case "ZOOM_DXF"
                zoomToExtend(getProject.getDrawingBoundBox, 10.0)
                updateView()
            Case "LAYERS"
                toggleLayerPanel()
            Case "SET_EXPORT_VP"
                ' Command 1000 collects picked points, and its commit in classCLI turns the first
                ' two into the export viewport.
                CLI.initCommand(1000)
            Case "EXPORT_IMAGE"
                Dim sfd As New SaveFileDialog()
                sfd.Filter = "PNG (*.png)|*.png|JPG (*.jpg)|*.jpg|All Files (*.*)|*.*"
                If sfd.ShowDialog(picBoxRef) = Windows.Forms.DialogResult.OK Then
                    Dim fname As String = sfd.FileName
                    Dim vp As calnotoCad.sViewport = getProject.getViewportByName("exportViewport")
                    '15/11/2022: Point d'attention: Le paramétrage des dimensions de sortie est réellement tributaire du DPI de l'imprimante
                    'Cette information est directement déduite par .NET ... (il doit récupérer d'une manière où d'une autre la résolution de l'imprimante)
                    'Donc ici le raisonnement est incorrect mais le 'hack' consiste à envoyer vers le moteur de génération de l'image 2 valeurs proportionnellement réduites
                    'et empiriquement ces valeurs permet d'arriver à l'objectif souhaité
                    Dim recWidthPX As Int32 = 3000 'attention: l'image sera bien de 2000x3000 mais les valeurs de proportion a respecter sont différentes (1/2.4) ici
                    Dim recHeightPX As Int32 = 2000
                    getProject.exportViewportAsBitmap(fname, vp, recWidthPX, recHeightPX)
                End If

            Case "EXPORT_DXF"
                exportDXF()
            Case "POLYCLIP"
                Dim ofd As New OpenFileDialog()
                ofd.Filter = "DXF (*.dxf)|*.dxf"
                If ofd.ShowDialog(picBoxRef) = Windows.Forms.DialogResult.OK Then
                    Dim fname As String = ofd.FileName
                    Dim CLIP As String = ""
                    If (IO.File.Exists(fname)) Then
                        ' If Load returns Nothing the clipboard is left unchanged, whereas a
                        ' missing path beeps and puts an error message on the clipboard.
                        Dim dxfDef As netDxf.DxfDocument = netDxf.DxfDocument.Load(fname)
                        If (dxfDef IsNot Nothing) Then
                            Dim dxfImporter = New netDXF_IO
                            Dim entities = New classEntitiesCollection
                            ' Only entities of the Model layout are read, into a fresh collection,
                            ' so the project's own entities stay untouched.
                            dxfImporter.importEntities(entities, dxfDef, "Model")
                            For Each polyLine As sPolylineType In entities.polylines
                                CLIP += "            Case """ & polyLine.layer & """" & Environment.NewLine
                                CLIP += "                ptArray = {" & Environment.NewLine
                                Dim index = 1
                                For Each vertex In polyLine.vertex
                                    ' Invariant culture keeps a dot as the decimal separator so
                                    ' the text pastes as valid VB; a vertex with x 1.5, y 2 and
                                    ' bulge 0 at position 1 becomes "1, 1.500, 2.000, 0.000,".
                                    Dim vertexLine = "                           " & String.Format(System.Globalization.CultureInfo.InvariantCulture, "{0}, {1:0.000}, {2:0.000}, {3:0.000},", index, vertex.x, vertex.y, vertex.bulge)
                                    CLIP += vertexLine & Environment.NewLine
                                    index += 1
                                Next
                                ' Drops the last vertex line's trailing comma together with its
                                ' two-character newline before closing the array, so the final
                                ' entry has no comma.
                                CLIP = Left(CLIP, CLIP.Length - 3) & Environment.NewLine
                                CLIP += "                }" & Environment.NewLine & Environment.NewLine
                            Next
                            Clipboard.SetText(CLIP)
                        End If
                    Else
                        Beep()
                        Clipboard.SetText("Problem Loading: " & fname)
                    End If

                End If
        End Select
    End Sub
    '*******************************************************************************************
    'PROJECT MANAGER Extension class
    '*******************************************************************************************
    Friend Function getProject() As classProject 'caching due to the many instructions of DirectCast function
        Return DirectCast(parentProject, classProject)
    End Function

#Region "Exports"
    ''' <summary>
    ''' Any fname passed in is replaced by the dialog's choice; cancelling the dialog writes
    ''' nothing.
    ''' </summary>
    Friend Sub exportDXF(Optional fname As String = Nothing)
        Dim sfd As New SaveFileDialog()
        sfd.Filter = "DXF Files (*.dxf)|*.dxf|All Files (*.*)|*.*"
        sfd.Title = "Export points to DXF file"
        sfd.OverwritePrompt = True

        If sfd.ShowDialog(picBoxRef) = Windows.Forms.DialogResult.OK Then
            fname = sfd.FileName
            Dim dxfExporter As New netDXF_IO
            ' Text in the DXF is sized from the project's baseTxtHt setting.
            dxfExporter.export(getProject, fname, getProject.settings.baseTxtHt)
            If MsgBox("Do you want to open the exported file?", MsgBoxStyle.YesNo, "Open DXF") = MsgBoxResult.Yes Then
                Try
                    ' Process.Start hands the path to the shell, which opens it in the program
                    ' associated with .dxf; any failure is ignored.
                    Process.Start(fname)
                Catch e As Exception
                    ' Process executable not found...
                End Try
            End If

        End If
    End Sub

#End Region
    Friend Overrides Sub updateStatusBar(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
        ' Nothing is shown until setStatusLabel has supplied a label.
        If IsNothing(statusLabel) Then Exit Sub
        statusLabel.Text = e.X.ToString & "  , " & e.Y.ToString &
                           "  , ( " &
                                ((e.X - draw_transform.dx) / draw_transform.scale).ToString & " , " &
                                ((-e.Y + draw_transform.dy) / draw_transform.scale).ToString &
                           " ) scale:" & draw_transform.scale.ToString & " trans->" & draw_transform.dx.ToString & " , " & draw_transform.dy.ToString


        ' Screen pixels map to drawing units by undoing the view transform, with y flipped because
        ' screen y grows downward. With dx 10, dy 400 and scale 2, the pixel (110, 300) shows
        ' coordinates 50, 50.
        statusLabel.Text = String.Format("Coords: {0:0.00},{1:0.00} - ", (e.X - draw_transform.dx) / draw_transform.scale, (-e.Y + draw_transform.dy) / draw_transform.scale) &
            String.Format("[Screen: {0:0.0},{1:0.0}] - ", e.X, e.Y) &
            String.Format(" Current Stage: {0} - ", getProject.getCurrentSection.currentStageIndex) &
            String.Format("Lines: {0}, Polylines: {1}, Texts: {2}, Hatches: {3}, Block Refs: {4}",
                              parentProject.entities.lines.Count, parentProject.entities.polylines.Count,
                              parentProject.entities.labels.Count, parentProject.entities.hatches.Count,
                              parentProject.entities.blockRefs.Count)
    End Sub
    Friend Sub setStatusLabel(ByVal _statusLabel As ToolStripStatusLabel)
        statusLabel = _statusLabel
    End Sub
End Class
End Namespace
