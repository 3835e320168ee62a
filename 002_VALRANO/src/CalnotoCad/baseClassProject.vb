' Holds one drawing project: its entity collection, named viewports, named block definitions,
' overlay collections, display state and draw flags, and paints them through GDI+. draw paints the
' entities, then block references resolved against blockDefinitions, then overlays and viewports,
' so each later group covers the earlier ones. Block definitions are made to share the project's
' layer collection when they are registered. A viewport named "exportViewport" is created by both
' constructors and by resetViewports, and exportViewport recreates it when missing;
' getViewportBitmap renders any viewport into a bitmap for export.
Imports System.Drawing.Drawing2D
Imports System.Runtime.InteropServices

Namespace CalnotoCad
    Public MustInherit Class baseClassProject

        ''' <summary>
        ''' Replaced by the constructor argument when the named constructor is used.
        ''' </summary>
        Friend name As String = "project"
        Friend entities As New calnotoCad.classEntitiesCollection
        Friend viewports As New Dictionary(Of String, calnotoCad.sViewport)
        ''' <summary>
        ''' Block references look up their geometry here by blockName, so every reference that is
        ''' drawn must name a registered key.
        ''' </summary>
        Friend blockDefinitions As New Dictionary(Of String, calnotoCad.classEntitiesCollection)  ' <NAME, DEFINITION>
        Friend overlays As New Generic.List(Of calnotoCad.classEntitiesCollection)

        Friend prState As New calnotoCad.classDisplayState
        ''' <summary>
        ''' Per-project switches read during drawing; getViewportBitmap clears drawOverlays while it
        ''' renders and then restores it.
        ''' </summary>
        Friend flag As New _drawflags
        Friend Class _drawflags
            Friend drawDTM, drawPoints, drawPtNum, drawPtHt, drawStationHT, drawPtCode, exportPt3D,
                drawIso, drawLines, drawPoly, drawLabels, drawBounds, drawOverlays As Boolean
            ''' <summary>
            ''' Everything starts enabled except exportPt3D.
            ''' </summary>
            Sub New()
                drawDTM = True
                drawPoints = True
                drawPtNum = True
                drawPtHt = True
                drawStationHT = True
                drawPtCode = True
                exportPt3D = False
                drawIso = True
                drawLines = True
                drawPoly = True
                drawLabels = True
                drawBounds = True
                drawOverlays = True   ' show images etc
            End Sub
        End Class

        Public Sub New()
            addViewport(New sViewport("exportViewport"))
        End Sub


        Public Sub New(_name As String)  ' to be called with formname
            name = _name
            addViewport(New sViewport("exportViewport"))
        End Sub

        ''' <summary>
        ''' Keeps the first definition registered under a name, and a later call with the same name
        ''' is ignored. The block's layers are merged into the project table, and then the block's
        ''' layers field is pointed at that same table, so later layer changes apply to both.
        ''' </summary>
        Friend Sub addBlockDefinition(name As String, ByRef ent As classEntitiesCollection)
            If Not blockDefinitions.ContainsKey(name) Then
                blockDefinitions.Add(name, ent)
                mergeLayersFromBlock(ent)
                ent.layers = entities.layers
            End If

        End Sub
        ''' <summary>
        ''' Removing the old entry first lets addBlockDefinition accept the new one, since it
        ''' ignores names it already holds.
        ''' </summary>
        Friend Sub updateBlockDefinition(name As String, ByRef ent As classEntitiesCollection)
            If blockDefinitions.ContainsKey(name) Then
                blockDefinitions.Remove(name)
            End If
            addBlockDefinition(name, ent)

        End Sub

        Friend Sub mergeLayersFromBlock(blck As classEntitiesCollection)
            For Each ly As sLayerClass In blck.layers
                entities.addLayer(ly)
            Next
        End Sub

        ''' <summary>
        ''' Dictionary.Add throws on a duplicate or null name; the exception is caught, so a
        ''' viewport already stored under that name stays and the new one is dropped.
        ''' </summary>
        Friend Sub addViewport(vPort As sViewport)
            Try
                viewports.Add(vPort.name, vPort)
            Catch ex As Exception

            End Try

        End Sub

        Public Function getDrawingBoundBox() As RectangleF
            Return entities.getBoundBox(blockDefinitions)
        End Function
        Public Sub drawBlocks(ByRef surf As Graphics)
            For Each bl In entities.blockRefs
                If entities.shouldDraw(bl) Then
                    ' Item throws KeyNotFoundException if blockName has no registered definition.
                    bl.draw(surf, prState, blockDefinitions.Item(bl.blockName))
                End If

            Next
        End Sub
        Public Sub drawOverlays(ByRef surf As Graphics)
            ' this only happens in gdi
            If Not flag.drawOverlays Then Exit Sub  ' allow disabling
            For Each ov In overlays
                ov.drawGDI(surf, prState)
            Next

            ' Each viewport draws itself against the project entities at the current text scale.
            For Each ov In viewports
                ov.Value.draw(surf, entities, prState.textscale)
            Next

        End Sub

        ''' <summary>
        ''' Returns the stored export viewport, or on a missing key creates, registers and returns a
        ''' fresh one, so callers never get Nothing.
        ''' </summary>
        Friend Function exportViewport() As sViewport

            Try
                exportViewport = viewports.Item("exportViewport")
            Catch ex As Exception
                Dim vPort As New sViewport("exportViewport")
                addViewport(vPort)
                exportViewport = vPort
            End Try


        End Function

        ''' <summary>
        ''' Re-adding the export viewport after Clear keeps it present for exportViewport and
        ''' drawOverlays.
        ''' </summary>
        Friend Sub resetViewports()
            viewports.Clear()
            Dim vPort As New sViewport("exportViewport")
            addViewport(vPort)
        End Sub


        ''' <summary>
        ''' Returns Nothing instead of throwing for an unknown name.
        ''' </summary>
        Friend Function getViewportByName(viewportName As String) As calnotoCad.sViewport
            Try
                getViewportByName = viewports.Item(viewportName)
            Catch ex As Exception
                getViewportByName = Nothing
            End Try

        End Function

        ''' <summary>
        ''' Builds a viewport from the visible window by converting the top-left and bottom-right
        ''' screen corners to world coordinates; origin is the lower-left world corner. Example:
        ''' scale 2, dx 0, dy 400 and an 800 by 400 window give corners (0,200) and (400,0), so
        ''' origin (0,0), width 400, height 200.
        ''' </summary>
        Friend Function getCurrentViewport(drstate As classDrawingUI) As sViewport
            Dim res As New sViewport("currentViewport")
            Dim ul = drstate.translateScreenCoord(0, 0)
            Dim lr = drstate.translateScreenCoord(drstate.w_width, drstate.w_height)
            res.origin.x = ul.X
            res.width = Math.Abs(lr.X - ul.X)
            res.height = Math.Abs(lr.Y - ul.Y)
            res.origin.y = lr.Y
            Return res
        End Function
        Friend Function getViewportBitmap(vport As sViewport, pixelWidth As Integer, pixelHeight As Integer) As Bitmap
            Dim bm As New Bitmap(pixelWidth, pixelHeight)
            Dim g As Graphics = Graphics.FromImage(bm)

            ' Overlays are switched off while rendering and restored afterwards, so exported
            ' bitmaps leave them out.
            Dim overlayStatus = flag.drawOverlays
            flag.drawOverlays = False

            ' In the case of a SceneBox and Screen fit option vport nothing is nothing
            If Not IsNothing(vport) Then
                Try
                    ' Example: origin (100,50), width 200, height 100, a 400 by 200 bitmap and
                    ' scale 2 give dx -100 and dy 50 + 100 = 150. With world Y drawn as -Y, world
                    ' (100,50) lands on the bottom-left pixel and (300,150) on the top-right. When
                    ' the viewport's aspect differs from the bitmap's, the halved difference terms
                    ' centre it.
                    Dim sc = vport.getScale(pixelWidth, pixelHeight)
                    g.ScaleTransform(sc, sc)
                    Dim dx = (-vport.origin.x) - ((vport.width - (pixelWidth / sc)) / 2)
                    Dim dy = (vport.origin.y) + (pixelHeight / sc) + ((vport.height - (pixelHeight / sc)) / 2)
                    ' Prepend applies the translation before the scale, so dx and dy are in world
                    ' units.
                    g.TranslateTransform(dx, dy, MatrixOrder.Prepend)

                    g.Clear(Color.White)
                    ' Any exception while scaling or drawing is swallowed, and the partly drawn
                    ' bitmap is still returned.
                    draw(g)
                Catch ex As Exception

                End Try
            End If

            flag.drawOverlays = overlayStatus
            g.Dispose()
            Return bm

        End Function
        Friend Function exportViewportAsBitmap(fname As String, vport As sViewport, pixelWidth As Integer, pixelHeight As Integer) As Boolean

            Dim bm = getViewportBitmap(vport, pixelWidth, pixelHeight)

            ' The format is chosen from the last four characters, case-insensitively; any other
            ' ending writes no file, while True is still returned.
            Select Case Right(fname, 4).ToLower()

                Case ".jpg"
                    bm.Save(fname, Imaging.ImageFormat.Jpeg)
                Case ".png"
                    bm.Save(fname, Imaging.ImageFormat.Png)
            End Select

            bm.Dispose()
            Return True
        End Function

        ''' <summary>
        ''' Overridable, and getViewportBitmap calls it, so overrides also change exported images.
        ''' </summary>
        Public Overridable Sub draw(ByRef surf As Graphics)
            entities.drawGDI(surf, prState)
            drawBlocks(surf)
            drawOverlays(surf)
        End Sub

        ''' <summary>
        ''' Layers are read from the file into a Collection and imported into pr, which need not be
        ''' this project's own entities; nothing is imported when the read returns Nothing.
        ''' </summary>
        Friend Sub initLayersFromFile(pr As classEntitiesCollection, filename As String)
            Dim lyCol As Microsoft.VisualBasic.Collection = pr.importLayersFromFileToCollection(filename)
            If lyCol IsNot Nothing Then pr.importLayerCollection(lyCol, True, True)

        End Sub

    End Class

End Namespace
