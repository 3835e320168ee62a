Imports System.Drawing.Text

Namespace calnotoCad

    ''' <summary>
    ''' The entities of a drawing (or of a block definition), one list per kind, and its layers
    ''' (a Collection of sLayerClass keyed by name). It draws them onto a Graphics surface whose
    ''' transform maps world (x, -y).
    ''' </summary>
    Public Class classEntitiesCollection
        ''' <summary>
        ''' Layers are keyed by name in a Visual Basic Collection, whose string keys ignore case, so
        ''' "Walls" and "WALLS" are the same layer; getLayer checks Contains before indexing so that
        ''' a missing name yields Nothing instead of an exception.
        ''' </summary>
        Public layers As New Microsoft.VisualBasic.Collection
        ''' <summary>
        ''' One list per entity kind: the add functions and addEntity route each entity into its own
        ''' list, and allEntities walks all fourteen lists, these and entities, in a fixed order.
        ''' </summary>
        Public lines As New List(Of slineType)
        Public polylines As New List(Of sPolylineType)
        Public hatches As New List(Of sHatchType)
        Public labels As New List(Of sTextType)
        Public circles As New List(Of sCircleType)
        Public arcs As New List(Of sArcType)
        Public points As New List(Of sPointType)
        Public topoPoints As New List(Of sTopoPointType)
        Public linearDimensions As New List(Of sLinearDimension)
        Public angularDimensions As New List(Of sAngularDimension)
        Public simpleBlocks As New List(Of sSimpleBlock)
        Public blockRefs As New List(Of sBlockReference)
        Public tables As New List(Of sTable)
        ''' <summary>Any other entity (exported and drawn as it is).</summary>
        Public entities As New List(Of sEntityGeneric)

        Public isBlock As Boolean = False
        ''' <summary>When set, entities added on layer "0" go to this layer.</summary>
        Public blockLayer As String = ""
        ''' <summary>
        ''' addPrivateFont overwrites this with the name of the loaded font family.
        ''' </summary>
        Public defaultFontFamily As String = "Arial"
        Friend privateFontFamily As FontFamily = Nothing
        Private privateFonts As PrivateFontCollection

        Public settingDimensionTextInline As Boolean = False
        Public settingVertTextAlwaysHorizontal As Boolean = False
        Public settingVertTextAutoRotate As Boolean = True

#Region "layers"
        Public Function getLayer(ByVal name As String) As sLayerClass
            ' A null name or a missing layer collection gives Nothing, the same as an unknown
            ' name.
            If name Is Nothing OrElse layers Is Nothing Then Return Nothing
            If layers.Contains(name) Then Return DirectCast(layers(name), sLayerClass)
            Return Nothing
        End Function

        ''' <summary>Adds the layer unless one of that name exists; returns the layer held.</summary>
        Public Function addLayer(ByVal ly As sLayerClass) As sLayerClass
            ' When a layer of that name already exists, the existing object is returned and the
            ' argument is dropped, so callers must keep the returned value. Duplicate names are
            ' never stored, and a layer without a name is refused with Nothing.
            If ly Is Nothing OrElse ly.name Is Nothing Then Return Nothing
            Dim ex = getLayer(ly.name)
            If ex IsNot Nothing Then Return ex
            layers.Add(ly, ly.name)
            Return ly
        End Function

        ''' <summary>
        ''' Creates the layer with colour index 7 unless another is given; if the name is taken, the
        ''' held layer keeps its own colour.
        ''' </summary>
        Public Function addLayer(ByVal name As String, Optional ByVal acadColor As Integer = 7) As sLayerClass
            Return addLayer(New sLayerClass(name, acadColor))
        End Function

        ''' <summary>
        ''' A name with no layer in the collection counts as visible, so entities on unknown layers
        ''' are still drawn; only a layer that is held and has isVisible False hides them.
        ''' </summary>
        Friend Function layerVisible(ByVal name As String) As Boolean
            Dim l = getLayer(name)
            Return l Is Nothing OrElse l.isVisible
        End Function

        ''' <summary>
        ''' Reads a layer definition file: one layer a line, "name, colour, lineweight, linetype"
        ''' separated by commas, semicolons or tabs (lines starting with # or ' are comments).
        ''' Nothing when the file is missing.
        ''' </summary>
        Public Function importLayersFromFileToCollection(ByVal filename As String) As Microsoft.VisualBasic.Collection
            ' A missing file gives Nothing rather than an empty collection, so callers can tell a
            ' missing file from one with no layers.
            If Not IO.File.Exists(filename) Then Return Nothing
            Dim col As New Microsoft.VisualBasic.Collection
            For Each ln In IO.File.ReadAllLines(filename)
                Dim t = ln.Trim
                ' Blank lines and lines starting with # or ' are skipped; a trimmed non-empty line
                ' always splits into at least one part, so parts(0) is safe.
                If t = "" OrElse t.StartsWith("#") OrElse t.StartsWith("'") Then Continue For
                Dim parts = t.Split({","c, ";"c, ControlChars.Tab})
                Dim ly As New sLayerClass(parts(0).Trim)
                ' Val reads the leading number and gives 0 for text, so "red" becomes colour 0.
                ' For example, "Walls; 1; 25; DASHED" gives name Walls, colour 1, line weight 25
                ' and linetype DASHED.
                If parts.Length > 1 Then ly.acadColor = CInt(Val(parts(1)))
                If parts.Length > 2 AndAlso parts(2).Trim <> "" Then ly.lineWeight = CInt(Val(parts(2)))
                If parts.Length > 3 AndAlso parts(3).Trim <> "" Then ly.linetype = parts(3).Trim
                ' On a repeated name the first line wins, and later lines of that name are
                ' ignored.
                If Not col.Contains(ly.name) Then col.Add(ly, ly.name)
            Next
            Return col
        End Function

        ''' <summary>Takes the layers of a collection: replaces those of the same name when overwrite, adds the new ones when addNew.</summary>
        Public Sub importLayerCollection(ByVal col As Microsoft.VisualBasic.Collection, ByVal overwrite As Boolean, ByVal addNew As Boolean)
            If col Is Nothing Then Exit Sub
            For Each ly As sLayerClass In col
                ' The imported layer objects themselves are stored, not copies, so later edits to
                ' them show in this collection.
                If layers.Contains(ly.name) Then
                    If overwrite Then
                        ' Replacing is done by removing and re-adding, because a Collection item
                        ' cannot be reassigned by key. The replaced layer therefore moves to the
                        ' end of the enumeration order.
                        layers.Remove(ly.name)
                        layers.Add(ly, ly.name)
                    End If
                ElseIf addNew Then
                    layers.Add(ly, ly.name)
                End If
            Next
        End Sub
#End Region

#Region "adding"
        Private Sub onAdd(ByVal e As sEntityGeneric)
            ' Inside a block definition, entities with no layer or layer "0" take blockLayer, so
            ' that they follow the block's layer. Outside a block, a Nothing layer stays Nothing
            ' and creates no layer.
            If blockLayer <> "" AndAlso (e.layer Is Nothing OrElse e.layer = "0") Then e.layer = blockLayer
            ' Any layer an entity names is created on the fly with default colour 7, so every
            ' named layer of a stored entity can be found by getLayer.
            If e.layer IsNot Nothing AndAlso getLayer(e.layer) Is Nothing Then addLayer(e.layer)
        End Sub

        Public Function addLine(ByVal l As slineType) As slineType
            onAdd(l) : lines.Add(l) : Return l
        End Function
        Public Function addLine(ByVal x1 As Double, ByVal y1 As Double, ByVal x2 As Double, ByVal y2 As Double, Optional ByVal layer As String = "0", Optional ByVal color As String = "ByLayer") As slineType
            Return addLine(New slineType(x1, y1, x2, y2, layer, color))
        End Function
        Public Function addPolyline(ByVal p As sPolylineType) As sPolylineType
            ' A hatch is a kind of polyline, so it is redirected here to the hatches list;
            ' otherwise it would also be drawn as a plain outline in the polyline pass.
            If TypeOf p Is sHatchType Then Return addHatch(DirectCast(p, sHatchType))
            onAdd(p) : polylines.Add(p) : Return p
        End Function
        Public Function addHatch(ByVal h As sHatchType) As sHatchType
            onAdd(h) : hatches.Add(h) : Return h
        End Function
        Public Function addLabel(ByVal t As sTextType) As sTextType
            onAdd(t) : labels.Add(t) : Return t
        End Function
        Public Function addCircle(ByVal c As sCircleType) As sCircleType
            onAdd(c) : circles.Add(c) : Return c
        End Function
        Public Function addArc(ByVal a As sArcType) As sArcType
            onAdd(a) : arcs.Add(a) : Return a
        End Function
        Public Function addPoint(ByVal p As sPointType) As sPointType
            ' Topo points are a kind of point and go to their own list, which is drawn and bounded
            ' separately.
            If TypeOf p Is sTopoPointType Then onAdd(p) : topoPoints.Add(DirectCast(p, sTopoPointType)) : Return p
            onAdd(p) : points.Add(p) : Return p
        End Function
        Public Function addLinearDimension(ByVal d As sLinearDimension) As sLinearDimension
            onAdd(d) : linearDimensions.Add(d) : Return d
        End Function
        Public Function addAngularDimension(ByVal d As sAngularDimension) As sAngularDimension
            onAdd(d) : angularDimensions.Add(d) : Return d
        End Function
        Public Function addSimpleBlock(ByVal b As sSimpleBlock) As sSimpleBlock
            If b Is Nothing Then Return Nothing
            ' Besides the block itself, each child entity goes through onAdd, so the children's
            ' layers exist in this collection and the blockLayer rewrite applies to them too.
            onAdd(b)
            For Each e In b.entities : onAdd(e) : Next
            simpleBlocks.Add(b) : Return b
        End Function
        Public Sub importSimpleBlocksFromList(ByVal lst As IEnumerable(Of sSimpleBlock))
            If lst Is Nothing Then Exit Sub
            For Each b In lst : addSimpleBlock(b) : Next
        End Sub
        Public Function addBlockRef(ByVal b As sBlockReference) As sBlockReference
            onAdd(b) : blockRefs.Add(b) : Return b
        End Function
        Public Function addTable(ByVal t As sTable) As sTable
            onAdd(t) : tables.Add(t) : Return t
        End Function
        ''' <summary>Adds any entity to the list of its kind.</summary>
        Public Function addEntity(ByVal e As sEntityGeneric) As sEntityGeneric
            ' Select Case True takes the first match, so subtypes must come before their base
            ' types: sHatchType is tested before sPolylineType. Kinds not listed fall to the
            ' generic list.
            Select Case True
                Case TypeOf e Is sHatchType : addHatch(e)
                Case TypeOf e Is sPolylineType : addPolyline(e)
                Case TypeOf e Is slineType : addLine(e)
                Case TypeOf e Is sTextType : addLabel(e)
                Case TypeOf e Is sCircleType : addCircle(e)
                Case TypeOf e Is sArcType : addArc(e)
                Case TypeOf e Is sPointType : addPoint(e)
                Case TypeOf e Is sLinearDimension : addLinearDimension(e)
                Case TypeOf e Is sAngularDimension : addAngularDimension(e)
                Case TypeOf e Is sSimpleBlock : addSimpleBlock(e)
                Case TypeOf e Is sBlockReference : addBlockRef(e)
                Case TypeOf e Is sTable : addTable(e)
                Case Else : onAdd(e) : entities.Add(e)
            End Select
            Return e
        End Function

        Friend Shared Function makeRectangle(ByVal x As Double, ByVal y As Double, ByVal w As Double, ByVal h As Double, ByVal layer As String) As sPolylineType
            ' Vertices go (x,y), (x+w,y), (x+w,y+h), (x,y+h), and the closed flag supplies the
            ' fourth edge. For example, 0,0,2,1 gives (0,0),(2,0),(2,1),(0,1). Negative w or h
            ' mirrors the corner order.
            Dim pl As New sPolylineType(layer, "ByLayer")
            pl.addVertex(x, y) : pl.addVertex(x + w, y) : pl.addVertex(x + w, y + h) : pl.addVertex(x, y + h)
            pl.closed = True
            Return pl
        End Function

        ''' <summary>A closed rectangle from (x, y) of width w and height h (either may be negative).</summary>
        Public Function addRectangle(ByVal x As Double, ByVal y As Double, ByVal w As Double, ByVal h As Double, Optional ByVal layerName As String = "0") As sPolylineType
            Return addPolyline(makeRectangle(x, y, w, h, layerName))
        End Function

        ''' <summary>A solid filled rectangle with its outline drawn.</summary>
        Public Function addFilledRectangle(ByVal x As Double, ByVal y As Double, ByVal w As Double, ByVal h As Double, Optional ByVal layerName As String = "0") As sHatchType
            ' The hatch is built on the rectangle polyline; drawBoundary makes its outline visible
            ' as well as the solid fill.
            Dim ht As New sHatchType(makeRectangle(x, y, w, h, layerName))
            ht.isSolid = True : ht.drawBoundary = True
            Return addHatch(ht)
        End Function

        ''' <summary>
        ''' A leader: a line from the text point (through the elbow, when given) to the pointed
        ''' point, with an arrowhead there. style 1 draws a dot instead of the arrow.
        ''' </summary>
        Public Function renderLeaderLine(ByVal textPoint As sVertexType, ByVal arrowPoint As sVertexType, ByVal elbowPoint As sVertexType, ByVal txtHt As Double, ByVal style As Integer, ByVal layer As String) As sSimpleBlock
            ' The block is returned without being added; the caller must pass it to addSimpleBlock
            ' for it to be stored and drawn.
            Dim bl As New sSimpleBlock(layer, "ByLayer")
            Dim pl As New sPolylineType(layer, "ByLayer")
            pl.addVertex(textPoint)
            If elbowPoint IsNot Nothing Then pl.addVertex(elbowPoint)
            pl.addVertex(arrowPoint)
            bl.addEntity(pl)
            ' The last segment, ending at arrowPoint, gives the arrow direction. When it has zero
            ' length the direction is undefined, so no head or dot is added.
            Dim lastSeg As New slineType(pl.vertex(pl.maxVertex - 1), arrowPoint, layer, "ByLayer")
            If lastSeg.length > 0 Then
                If style = 1 Then
                    ' The sizes scale with the text height: for txtHt 2.5 the dot radius is 0.5,
                    ' and on the other branch the head length is 2.0 with a 30 degree angle.
                    bl.addEntity(New sCircleType(arrowPoint, txtHt * 0.2, layer) With {.isFilled = True})
                Else
                    bl.addEntity(lastSeg.getArrowHead(txtHt * 0.8, 30, True))
                End If
            End If
            Return bl
        End Function

        Public Function addPrivateFont(ByVal fileName As String) As Boolean
            Try
                If Not IO.File.Exists(fileName) Then Return False
                ' Each call replaces the private collection, so only the most recently loaded file
                ' is held. Any exception while loading makes the function return False.
                privateFonts = New PrivateFontCollection
                privateFonts.AddFontFile(fileName)
                If privateFonts.Families.Length > 0 Then
                    privateFontFamily = privateFonts.Families(0)
                    defaultFontFamily = privateFontFamily.Name
                    Return True
                End If
            Catch ex As Exception
            End Try
            Return False
        End Function
#End Region

#Region "editing"
        Private Iterator Function allEntities() As IEnumerable(Of sEntityGeneric)
            ' The entities are yielded lazily, in the same order as the arrays of lists, so
            ' moveAll and getBoundBox see hatches first and generic entities last.
            For Each l In New IEnumerable(Of sEntityGeneric)() {hatches, lines, polylines, circles, arcs, points, topoPoints, labels, linearDimensions, angularDimensions, simpleBlocks, blockRefs, tables, entities}
                For Each e In l
                    Yield e
                Next
            Next
        End Function

        ''' <summary>
        ''' Every entity is moved, block references and simple blocks included; dz defaults to 0 for
        ''' plane moves.
        ''' </summary>
        Public Sub moveAll(ByVal dx As Double, ByVal dy As Double, Optional ByVal dz As Double = 0)
            For Each e In allEntities()
                e.move(dx, dy, dz)
            Next
        End Sub

        ''' <summary>Extents of everything (Y is the lowest world Y); an empty rectangle when there is nothing.</summary>
        Public Function getBoundBox(Optional ByVal definitions As Dictionary(Of String, classEntitiesCollection) = Nothing) As RectangleF
            ' The sentinels are inverted so that the first point sets all four values; if nothing
            ' contributes, minX stays above maxX.
            Dim minX = Double.MaxValue, minY = Double.MaxValue, maxX = Double.MinValue, maxY = Double.MinValue
            For Each e In allEntities()
                ' Block references are skipped here because their extent depends on their
                ' definition, which the loop below resolves.
                If TypeOf e Is sBlockReference Then Continue For
                For Each p In e.boundPoints
                    If p Is Nothing Then Continue For
                    minX = Math.Min(minX, p.x) : maxX = Math.Max(maxX, p.x)
                    minY = Math.Min(minY, p.y) : maxY = Math.Max(maxY, p.y)
                Next
            Next
            ' a block reference spans its definition's extent, scaled, turned and moved as it is
            ' drawn; without the definition, its insertion point
            For Each b In blockRefs
                Dim pts As New List(Of sVertexType) From {b.position.clone}
                If definitions IsNot Nothing AndAlso definitions.ContainsKey(b.blockName) Then
                    ' The definition's box is found recursively with the same dictionary, so
                    ' nested references are resolved too. A box with zero width and height falls
                    ' back to the insertion point.
                    Dim d = definitions(b.blockName).getBoundBox(definitions)
                    If d.Width > 0 Or d.Height > 0 Then
                        pts.Clear()
                        For Each c In {New sVertexType(d.Left, d.Top), New sVertexType(d.Right, d.Top), New sVertexType(d.Left, d.Bottom), New sVertexType(d.Right, d.Bottom)}
                            ' A scale of 0 counts as 1. For example, a definition box from (0,0)
                            ' to (2,1) with scale 2, rotation 0 and position (10,0) gives the
                            ' corners (10,0), (14,0), (10,2) and (14,2).
                            c = New sVertexType(c.x * If(b.scale.x = 0, 1, b.scale.x), c.y * If(b.scale.y = 0, 1, b.scale.y))
                            c.rotateDeg(b.rotation, New sVertexType(0, 0))
                            pts.Add(New sVertexType(c.x + b.position.x, c.y + b.position.y))
                        Next
                    End If
                End If
                For Each p In pts
                    minX = Math.Min(minX, p.x) : maxX = Math.Max(maxX, p.x)
                    minY = Math.Min(minY, p.y) : maxY = Math.Max(maxY, p.y)
                Next
            Next
            ' Only an empty collection, or one whose entities give no bound points, reaches this
            ' case.
            If minX > maxX Then Return New RectangleF(0, 0, 0, 0)
            ' The values are narrowed to Single; Y holds the lowest world Y, so the rectangle's
            ' Top is the bottom edge of the drawing.
            Return New RectangleF(CSng(minX), CSng(minY), CSng(maxX - minX), CSng(maxY - minY))
        End Function

        ''' <summary>An entity is drawn when its layer is on and not frozen.</summary>
        Public Function shouldDraw(ByVal e As sEntityGeneric) As Boolean
            If e Is Nothing Then Return False
            ' A null entity is never drawn; otherwise the decision rests only on layerVisible,
            ' which keeps unknown layers visible.
            Return layerVisible(e.layer)
        End Function

        ''' <summary>
        ''' Reactors are entities that respond to the pointer; this collection holds none, so
        ''' nothing changes and no repaint is asked for.
        ''' </summary>
        Public Function checkReactors(ByVal pointer As sPointerType) As Boolean
            ' The shown collection never changes state here, so the caller needs no repaint.
            Return False
        End Function
#End Region

#Region "drawing"
        ''' <summary>
        ''' The method is generic so that each typed list can be passed without conversion. Each
        ''' draw is wrapped on its own, so one failing entity does not stop the rest of the list.
        ''' </summary>
        Private Sub drawList(Of T As sEntityGeneric)(ByVal lst As List(Of T), ByVal surf As Graphics, ByVal st As classDisplayState)
            For Each e In lst
                If shouldDraw(e) Then
                    Try
                        e.draw(surf, st, Me)
                    Catch ex As Exception
                        ' a degenerate entity (zero size, bad font) is skipped
                    End Try
                End If
            Next
        End Sub

        ''' <summary>Hatches first, then lines and curves, texts and tables on top (simple blocks and dimensions are drawn apart).</summary>
        Public Sub drawGDI(ByVal surf As Graphics, ByVal st As classDisplayState)
            ' The order sets the stacking: later lists paint over earlier ones. Block references
            ' are drawn in neither this method nor drawAll.
            surf.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias
            drawList(hatches, surf, st)
            drawList(lines, surf, st)
            drawList(polylines, surf, st)
            drawList(circles, surf, st)
            drawList(arcs, surf, st)
            drawList(points, surf, st)
            drawList(topoPoints, surf, st)
            drawList(entities, surf, st)
            drawList(labels, surf, st)
            drawList(tables, surf, st)
        End Sub

        ''' <summary>Everything, simple blocks and dimensions included (as a block definition is drawn).</summary>
        Public Sub drawAll(ByVal surf As Graphics, ByVal st As classDisplayState)
            ' Blocks and dimensions are painted after the plain entities, so they appear on top of
            ' them.
            drawGDI(surf, st)
            drawSimpleBlocks(surf, st)
            drawLinearDimensions(surf, st)
            drawAngularDimensions(surf, st)
        End Sub
        Public Sub drawSimpleBlocks(ByVal surf As Graphics, ByVal st As classDisplayState)
            drawList(simpleBlocks, surf, st)
        End Sub
        Public Sub drawLinearDimensions(ByVal surf As Graphics, ByVal st As classDisplayState)
            drawList(linearDimensions, surf, st)
        End Sub
        Public Sub drawAngularDimensions(ByVal surf As Graphics, ByVal st As classDisplayState)
            drawList(angularDimensions, surf, st)
        End Sub
#End Region

    End Class

End Namespace
