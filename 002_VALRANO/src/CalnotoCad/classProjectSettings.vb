Namespace calnotoCad

    ''' <summary>What the section drawing shows and how (text height, cut-off, walls, dimensions, diagrams, layout).</summary>
    Public Class classProjectSettings
        ''' <summary>Base text height in drawing units; other sizes are multiples of it.</summary>
        Public baseTxtHt As Double = 0.25
        ''' <summary>The base text height that corresponds to a template drawn at scale 1.</summary>
        Public scaleToBaseTextHtFactor As Double = 0.25
        Public settingDefaultFontFamily As String = "Arial"
        Public settingFlagUseCustomFont As Boolean = False

        ' cut-off of the drawing at a distance beside the walls
        Public flagCutOff As Boolean = False
        Public settingCutOffDistance As Double = 10

        ' what is drawn
        Public flagProfileRenderLeftWall As Boolean = True
        Public flagProfileRenderRightWall As Boolean = True
        Public flagRenderSoil As Boolean = True
        Public flagRenderDimensions As Boolean = True
        Public flagRenderWallDecorations As Boolean = True
        Public flagRenderJustActivated As Boolean = False
        Public flagRenderInactiveSupports As Boolean = True
        Public settingRenderBoring As Boolean = True
        Public settingsShowElevationAxes As Boolean = True
        Public settingShowSupportLabels As Boolean = True
        Public settingsWallViewShowExtraWallInfo As Boolean = True

        ' dimensions
        Public settingDimensionTextInline As Boolean = False
        Public settingVertTextAlwaysHorizontal As Boolean = False
        Public settingVertTextAutoRotate As Boolean = True
        Public settingDimsShowSupportElevations As Boolean = True
        Public settingDimsShowWallElevations As Boolean = True
        Public settingDimsShowWallElementsElevations As Boolean = True
        Public settingDimsShowDistanceBetweenWalls As Boolean = True
        Public settingDimsShowWallElementsLenghts As Boolean = True
        Public settingDimsShowWallLenghts As Boolean = True
        Public settingDimsShowVerticalSupportSpacing As Boolean = True
        Public settingDimsTiebacksPartialAsText As Boolean = False
        Public settingWallViewDims As Boolean = True

        ' result diagrams beside the walls
        ''' <summary>By result index (the DrawMyResults numbering: 0 to 49): which diagram is drawn beside the walls.</summary>
        Public settingDiagramEnabled(49) As Boolean
        Public settingDiagramRenderAfterCutoff As Boolean = False
        Public settingDiagramReactionsProportional As Boolean = True
        Public settingDiagramConsolidatePressures As Boolean = False
        Public settingDiagramUniformPressureScale As Boolean = False

        ' layout of several stages and templates
        Public settingDsRenderAllStages As Boolean = False
        Public settingDsColumns As Integer = 3
        Public settingProfileRenderAllStages As Boolean = False
        Public settingProfileColumns As Integer = 3
        Public settingPressureRenderAllStages As Boolean = False
        Public settingPressureColumns As Integer = 3
        Public settingNumElementsWallView As Integer = 5
        Public settingUseTemplate As Boolean = False
        Public settingTemplateName As String = ""
        Public settingSingleViewport As Boolean = True
        Public settingDrawViewports As Boolean = False
    End Class

    ''' <summary>State of the view that the entities read while drawing.</summary>
    Public Class classDisplayState
        ''' <summary>Pixels per drawing unit (the view scale): line widths and markers are divided by it.</summary>
        Public textscale As Double = 1
        Public flag_onPan As Boolean = False
    End Class

    ''' <summary>
    ''' A rectangle of the drawing (origin = lower left corner) that can be exported as an image or
    ''' as a DXF layout, drawn as a frame in the view.
    ''' </summary>
    Public Class sViewport
        Public name As String
        Public origin As New sVertexType
        Public width As Double
        Public height As Double
        ''' <summary>AutoCAD colour index of the frame, as text.</summary>
        Public color As String = "8"
        Public displayFilled As Boolean = False
        Public displayName As Boolean = False
        Public exportableAsLayout As Boolean = False

        Public Sub New()
        End Sub
        Public Sub New(ByVal _name As String)
            name = _name
        End Sub

        Public Sub setViewportByPoints(ByVal v1 As sVertexType, ByVal v2 As sVertexType)
            origin = New sVertexType(Math.Min(v1.x, v2.x), Math.Min(v1.y, v2.y))
            width = Math.Abs(v2.x - v1.x)
            height = Math.Abs(v2.y - v1.y)
        End Sub

        Public Sub setViewportByPointAndSize(ByVal v As sVertexType, ByVal _width As Double, ByVal _height As Double)
            origin = New sVertexType(v.x, v.y)
            width = _width : height = _height
        End Sub

        ''' <summary>Pixels per drawing unit that fit the whole viewport into an image of that size.</summary>
        Public Function getScale(ByVal pixelWidth As Integer, ByVal pixelHeight As Integer) As Single
            If width <= 0 Or height <= 0 Then Return 1
            Return CSng(Math.Min(pixelWidth / width, pixelHeight / height))
        End Function

        Public Sub draw(ByVal surf As Graphics, ByVal ents As classEntitiesCollection, ByVal textscale As Double)
            If width <= 0 Or height <= 0 Then Exit Sub
            Dim sc As Double = If(textscale <= 0, 1, textscale)
            Dim c = sEntityGeneric.aciToColor(CInt(Val(color)))
            Dim rect As New RectangleF(CSng(origin.x), CSng(-(origin.y + height)), CSng(width), CSng(height))
            If displayFilled Then
                Using b As New SolidBrush(System.Drawing.Color.FromArgb(25, c)) : surf.FillRectangle(b, rect) : End Using
            End If
            Using p As New Pen(c, CSng(1 / sc))
                p.DashStyle = Drawing2D.DashStyle.Dash
                surf.DrawRectangle(p, rect.X, rect.Y, rect.Width, rect.Height)
            End Using
            If displayName AndAlso Not String.IsNullOrEmpty(name) Then
                Dim t As New sTextType(name, origin.x, origin.y + height + 12 / sc, 10 / sc) With {.color = color}
                t.draw(surf, Nothing, ents)
            End If
        End Sub
    End Class

    ''' <summary>
    ''' The context menu of a drawing view, from a table of rows {text, command, "ON"/"OFF" (a
    ''' separator after the entry), "ENABLED"/"DISABLED"}. A click keeps the command and calls the
    ''' handler, which reads it with getMenuCommand.
    ''' </summary>
    Public Class classContextMenuManager
        Private menu As New ContextMenuStrip
        Private handler As Action
        Private lastCommand As String = ""

        Public Sub initContextMenu(ByVal _handler As Action, ByVal definition(,) As String)
            handler = _handler
            menu.Items.Clear()
            For i = 0 To definition.GetUpperBound(0)
                Dim item As New ToolStripMenuItem(definition(i, 0))
                item.Tag = definition(i, 1)
                item.Enabled = definition.GetUpperBound(1) < 3 OrElse definition(i, 3).ToUpper <> "DISABLED"
                AddHandler item.Click, AddressOf itemClicked
                menu.Items.Add(item)
                ' "ON" closes a group: a separator follows the entry (not after the last one)
                If definition.GetUpperBound(1) >= 2 AndAlso definition(i, 2).ToUpper = "ON" AndAlso i < definition.GetUpperBound(0) Then menu.Items.Add(New ToolStripSeparator)
            Next
        End Sub

        Private Sub itemClicked(ByVal sender As Object, ByVal e As EventArgs)
            lastCommand = CStr(DirectCast(sender, ToolStripItem).Tag)
            If handler IsNot Nothing Then handler.Invoke()
        End Sub

        Public Sub showContextMenu(ByVal screenPosition As Point, Optional ByVal clearCommand As Boolean = True)
            If clearCommand Then lastCommand = ""
            menu.Show(screenPosition)
        End Sub

        Public Function getMenuCommand() As String
            Return lastCommand
        End Function
    End Class

    ''' <summary>A panel over the drawing that lists the layers; unticking one hides it.</summary>
    Public Class auxLayerPanel
        Inherits Panel
        Private list As New CheckedListBox
        Private layersRef As Microsoft.VisualBasic.Collection
        Private host As Control

        Public Sub New(ByVal parent As Control, ByVal layers As Microsoft.VisualBasic.Collection, ByVal x As Integer, ByVal y As Integer, ByVal w As Integer, ByVal h As Integer)
            host = parent : layersRef = layers
            SetBounds(x, y, w, h)
            list.Dock = DockStyle.Fill
            list.CheckOnClick = True
            If layers IsNot Nothing Then
                For Each ly As sLayerClass In layers
                    list.Items.Add(ly.name, ly.isLayerON)
                Next
            End If
            AddHandler list.ItemCheck, AddressOf layerChecked
            Controls.Add(list)
            parent.Controls.Add(Me)
            BringToFront()
        End Sub

        Private Sub layerChecked(ByVal sender As Object, ByVal e As ItemCheckEventArgs)
            Dim nm = CStr(list.Items(e.Index))
            If layersRef IsNot Nothing AndAlso layersRef.Contains(nm) Then
                DirectCast(layersRef(nm), sLayerClass).isLayerON = (e.NewValue = CheckState.Checked)
            End If
            host.Invalidate()
        End Sub
    End Class

    ''' <summary>Points kept with their index, to sort and search them by coordinates.</summary>
    Public Class vertex3DBinarySearch
        Public Class indexedVertex
            Public x As Double
            Public y As Double
            Public z As Double
            Public id As Integer
            Public Sub New(ByVal v As sVertexType, ByVal _id As Integer)
                x = v.x : y = v.y : z = v.z : id = _id
            End Sub
        End Class
    End Class

End Namespace
