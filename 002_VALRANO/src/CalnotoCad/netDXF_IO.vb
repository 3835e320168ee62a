' Converts between the program's own drawing model and DXF documents through the netDxf library,
' in both directions. On import, a loaded DxfDocument is read layer by layer and entity by entity;
' each supported entity type goes through a small read function that copies its geometry after
' readBase copies the shared style fields. Block definitions and inserts are read after the
' layout's loose entities. On export, exportToDoc fills a DxfDocument in a fixed order: layers,
' entities, dimensions, tables, blocks, then block references and survey points. Every exported
' entity passes through entityToNetDxfEntity, and the dimension styles it uses are module fields
' that exportToDoc must set first.
Imports netDxf
Imports netDxf.Tables
Imports VALRANO.calnotoCad
Imports netDxf.Header
Imports netDxf.Entities
Imports netDxf.Blocks

Namespace CalnotoCad


''' <summary>
''' Holds no drawing data between calls apart from the three dimension styles, which each export
''' rebuilds when the project has dimensions.
''' </summary>
Friend Class netDXF_IO
    '-----------exports
    'layers
    'blocks
    'circles
    'arcs
    'lines
    'polylines & polygons
    'text & labels

    '------------imports
    'blocks##
    'circles##
    'arcs##
    'lines##
    'polylines##
    'text & labels##
    Private s_LineBreak As String = Environment.NewLine
    Private noLocale As System.Globalization.CultureInfo = System.Globalization.CultureInfo.InvariantCulture

    ''' <summary>
    ''' These styles are read by entityToNetDxfEntity for dimensions but are only created inside
    ''' exportToDoc, so converting a dimension before exportToDoc has run finds them unset.
    ''' </summary>
    Private dimStyle As DimensionStyle
    Private dimStyleNoExt As DimensionStyle
    Private dimStyleAng As DimensionStyle
    ''' <summary>
    ''' Val reads the leading number of the colour's text and Math.Abs drops any sign, so only a
    ''' non-negative index is stored in acadColor.
    ''' </summary>
    Function readLayer(ByVal inlayer As Tables.Layer) As sLayerClass
        Dim outLayer As New sLayerClass
        outLayer.acadColor = Math.Abs(Val(inlayer.Color.ToString))
        outLayer.name = inlayer.Name
        outLayer.isLayerLocked = inlayer.IsLocked
        outLayer.isLayerON = inlayer.IsVisible
        outLayer.isLayerFrozen = inlayer.IsFrozen
        outLayer.lineWeight = inlayer.Lineweight.Value
        outLayer.linetype = inlayer.LineType.Name
        Return outLayer
    End Function
    ''' <summary>
    ''' Copies the style fields shared by every entity; it runs before each read function fills in
    ''' the geometry. The colour goes through inColor, so a ByLayer colour is stored as 256.
    ''' </summary>
    Function readBase(ByRef inEntity As sEntityGeneric, ByRef inDxfEntity As EntityObject) As Boolean
        inEntity.color = inColor(inDxfEntity.Color.ToString)
        inEntity.layer = inDxfEntity.Layer.Name
        inEntity.lineWeight = inDxfEntity.Lineweight.Value
        inEntity.lineType = inDxfEntity.LineType.Name
        inEntity.lineTypeScale = inDxfEntity.LineTypeScale
    End Function
    ''' <summary>
    ''' Center and radius are copied unchanged, but the angles are rewritten into the form that
    ''' entityToNetDxfEntity converts back on export.
    ''' </summary>
    Function readArc(ByVal inEntity As Arc) As sArcType
        Dim outEntity As New sArcType
        readBase(outEntity, inEntity)
        outEntity.center.x = inEntity.Center.X
        outEntity.center.y = inEntity.Center.Y
        outEntity.center.z = inEntity.Center.Z
        outEntity.radius = inEntity.Radius
        ' Into the arc's own angles, which the export writes from -startAngle sweeping
        ' endAngle - startAngle counter-clockwise: 30 to 90 is kept as -30 and 30.
        outEntity.startAngle = -inEntity.StartAngle
        outEntity.endAngle = inEntity.EndAngle - 2 * inEntity.StartAngle
        Return outEntity
    End Function
    ''' <summary>
    ''' Only the two end points are copied, into vertex slots 0 and 1, keeping z.
    ''' </summary>
    Function readLine(ByVal inline As Line) As sLineType
        Dim outEntity As New sLineType
        readBase(outEntity, inline)
        outEntity.vertex(0).x = inline.StartPoint.X
        outEntity.vertex(0).y = inline.StartPoint.Y
        outEntity.vertex(0).z = inline.StartPoint.Z
        outEntity.vertex(1).x = inline.EndPoint.X
        outEntity.vertex(1).y = inline.EndPoint.Y
        outEntity.vertex(1).z = inline.EndPoint.Z
        Return outEntity
    End Function

    ''' <summary>
    ''' Vertices get z 0 because a light polyline is flat; its height is carried once in elevation.
    ''' Each vertex's bulge is kept so arc segments survive.
    ''' </summary>
    Function readLwPolyline(ByVal inPoly As LwPolyline) As sPolylineType
        Dim outEntity As New sPolylineType
        readBase(outEntity, inPoly)
        For Each v In inPoly.Vertexes
            Dim myvert As New sPolylineVertexType(v.Location.X, v.Location.Y, 0R)
            myvert.bulge = v.Bulge
            outEntity.addVertex(myvert)
        Next
        outEntity.closed = inPoly.IsClosed
        outEntity.elevation = inPoly.Elevation
        Return outEntity
    End Function
    ''' <summary>
    ''' Unlike the light polyline, each vertex keeps its own z, while bulge and elevation are not
    ''' read.
    ''' </summary>
    Function readPolyline(ByVal inPoly As Polyline) As sPolylineType
        Dim outEntity As New sPolylineType
        readBase(outEntity, inPoly)
        For Each v In inPoly.Vertexes
            Dim myvert As New sPolylineVertexType(v.Location.X, v.Location.Y, v.Location.Z)
            outEntity.addVertex(myvert)
        Next
        outEntity.closed = inPoly.IsClosed

        Return outEntity
    End Function
    Function readCircle(ByVal inCircle As Circle) As sCircleType
        Dim outEntity As New sCircleType
        readBase(outEntity, inCircle)
        outEntity.center.x = inCircle.Center.X
        outEntity.center.y = inCircle.Center.Y
        outEntity.center.z = inCircle.Center.Z
        outEntity.radius = inCircle.Radius
        Return outEntity
    End Function

    Function readText(ByVal inText As Text) As sTextType
        Dim outEntity As New sTextType
        readBase(outEntity, inText)
        outEntity.insertP.x = inText.Position.X
        outEntity.insertP.y = inText.Position.Y
        outEntity.insertP.z = inText.Position.Z
        outEntity.ht = inText.Height
        outEntity.rotation = inText.Rotation
        outEntity.text = inText.Value
        ' Baseline-left alignment leaves the field at its default; export writes an alignment only
        ' when the stored value is above zero, so both sides treat the default as no explicit
        ' alignment.
        If inText.Alignment = TextAlignment.BaselineLeft Then Else outEntity.alignment = inText.Alignment
        Return outEntity
    End Function
    Function readPoint(ByVal inPoint As Point) As sPointType
        Dim outEntity As New sPointType
        readBase(outEntity, inPoint)
        outEntity.position.x = inPoint.Location.X
        outEntity.position.y = inPoint.Location.Y
        outEntity.position.z = inPoint.Location.Z
        Return outEntity
    End Function

    ''' <summary>
    ''' Reads the model layout of another DXF file and stores it in the project as a block
    ''' definition named blockName. It returns Nothing when the library returns no document, and
    ''' load exceptions are not caught here.
    ''' </summary>
    Public Function importAsBlock(ByVal pr As classProject, ByVal fname As String, ByVal blockName As String) As classEntitiesCollection
        Dim dxfDoc As DxfDocument = DxfDocument.Load(fname)
        Dim outCollection As classEntitiesCollection
        If Not dxfDoc Is Nothing Then
            outCollection = New classEntitiesCollection
            importEntities(outCollection, dxfDoc, "Model")
            ' The file's layers are merged into the project first, then the block's own layer list
            ' is swapped for the project's, so the block and the drawing share one set of layers.
            For Each L In outCollection.layers
                pr.entities.addLayer(L)
            Next
            outCollection.layers = pr.entities.layers
            pr.addBlockDefinition(blockName, outCollection)
            Return outCollection
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Appends to the collection passed in and keeps whatever it already holds. Layers are read
    ''' first, then each entity kind in turn: lines, light polylines, polylines, texts, points,
    ''' circles and arcs. Entity kinds not listed here, such as inserts, hatches and dimensions, are
    ''' not read by this function.
    ''' </summary>
    Public Function importEntities(ByRef entities As classEntitiesCollection, ByRef inDoc As DxfDocument, ByVal fromLayout As String) As classEntitiesCollection
        Dim curLayout As String
        ' An empty layout name means the model space, so "" and "Model" give the same result.
        If fromLayout = "" Then curLayout = "Model" Else curLayout = fromLayout
        If Not inDoc Is Nothing Then
            'get layers
            For Each Ly In inDoc.Layers
                Dim l = readLayer(Ly)
                entities.addLayer(l)
            Next
            For Each joDxfLine In inDoc.Lines
                ' Each entity is kept only when its owner's layout name matches exactly, so
                ' entities of other layouts are skipped; the same test guards every loop below.
                If joDxfLine.Owner.Record.Layout.Name = curLayout Then entities.addLine(readLine(joDxfLine))
            Next
            For Each joDxfLine In inDoc.LwPolylines
                If joDxfLine.Owner.Record.Layout.Name = curLayout Then entities.addPolyline(readLwPolyline(joDxfLine))
            Next
            For Each joDxfLine In inDoc.Polylines
                If joDxfLine.Owner.Record.Layout.Name = curLayout Then entities.addPolyline(readPolyline(joDxfLine))
            Next

            For Each joDxftext In inDoc.Texts
                If joDxftext.Owner.Record.Layout.Name = curLayout Then entities.addLabel(readText(joDxftext))
            Next
            For Each joDxfpoint In inDoc.Points
                If joDxfpoint.Owner.Record.Layout.Name = curLayout Then entities.addPoint(readPoint(joDxfpoint))
            Next
            For Each joDxfCircle In inDoc.Circles
                If joDxfCircle.Owner.Record.Layout.Name = curLayout Then entities.addCircle(readCircle(joDxfCircle))
            Next
            For Each joDxfArc In inDoc.Arcs
                If joDxfArc.Owner.Record.Layout.Name = curLayout Then entities.addArc(readArc(joDxfArc))
            Next
        End If
    End Function
    ''' <summary>
    ''' Imports one layout of a DXF file straight into the project: loose entities first, then every
    ''' block definition, then the inserts of that layout. A failed load returns silently, while a
    ''' load that yields no document shows a message box instead.
    ''' </summary>
    Public Sub import(ByRef pr As classProject, ByVal fname As String, ByVal fromLayout As String)
        Dim curLayout As String
        If fromLayout = "" Then curLayout = "Model" Else curLayout = fromLayout
        Dim dxfDoc As DxfDocument
        Try
            dxfDoc = DxfDocument.Load(fname)
        Catch ex As Exception
            Return
        End Try

        If Not dxfDoc Is Nothing Then

            ' The layout name has already been resolved here, and importEntities would map an
            ' empty name to "Model" in the same way.
            importEntities(pr.entities, dxfDoc, curLayout)
            'get blocks
            For Each ByDoc As Block In dxfDoc.Blocks
                Dim theBlockEnts As New classEntitiesCollection
                theBlockEnts.isBlock = True
                ' The block's entities are matched by their type tag and cast to the class for
                ' that tag. Only seven types are converted, and any other entity in a block is
                ' dropped.
                For Each Bent In ByDoc.Entities
                    Dim objtype = Bent.Type
                    If objtype = EntityType.Line Then
                        Dim theEnt As Line = Bent
                        theBlockEnts.addLine(readLine(theEnt))
                    ElseIf objtype = EntityType.Polyline Then
                        Dim theEnt As Polyline = Bent
                        theBlockEnts.addPolyline(readPolyline(theEnt))
                    ElseIf objtype = EntityType.LwPolyline Then
                        Dim theEnt As LwPolyline = Bent
                        theBlockEnts.addPolyline(readLwPolyline(theEnt))
                    ElseIf objtype = EntityType.Text Then
                        Dim theEnt As Text = Bent
                        theBlockEnts.addLabel(readText(theEnt))
                    ElseIf objtype = EntityType.Point Then
                        Dim theEnt As Point = Bent
                        theBlockEnts.addPoint(readPoint(theEnt))
                    ElseIf objtype = EntityType.Circle Then
                        Dim theEnt As Circle = Bent
                        theBlockEnts.addCircle(readCircle(theEnt))
                    ElseIf objtype = EntityType.Arc Then
                        Dim theEnt As Arc = Bent
                        theBlockEnts.addArc(readArc(theEnt))
                    End If
                Next
                ' As in importAsBlock, the block shares the project's layer list rather than
                ' keeping its own.
                theBlockEnts.layers = pr.entities.layers
                pr.addBlockDefinition(ByDoc.Name, theBlockEnts)
            Next
            ' Only the placement of each insert is copied: position, per-axis scale, rotation,
            ' block name and layer. The referenced block is looked up by name when the file is
            ' exported again.
            For Each InDoc As Insert In dxfDoc.Inserts
                If InDoc.Owner.Record.Layout.Name = curLayout Then
                    Dim outBlockRef As New sBlockReference
                    outBlockRef.position.x = InDoc.Position.X
                    outBlockRef.position.y = InDoc.Position.Y
                    outBlockRef.position.z = InDoc.Position.Z
                    outBlockRef.scale.x = InDoc.Scale.X
                    outBlockRef.scale.y = InDoc.Scale.Y
                    outBlockRef.scale.z = InDoc.Scale.Z
                    outBlockRef.rotation = InDoc.Rotation
                    outBlockRef.blockName = InDoc.Block.Name
                    outBlockRef.layer = InDoc.Layer.Name
                    pr.entities.addBlockRef(outBlockRef)
                End If
            Next


        Else
            MsgBox("Problem importing", MsgBoxStyle.Exclamation, "Error")
            Return
        End If
    End Sub
    ''' <summary>
    ''' Turns a colour's text into an index held as text: "ByLayer" becomes 256, and anything else
    ''' becomes its leading number through Val, so "7" gives 7 and a non-numeric name such as
    ''' "ByBlock" gives 0.
    ''' </summary>
    Function inColor(ByVal colString As String) As String
        If colString.ToString = "ByLayer" Then
            Return 256
        Else
            Return Val(colString.ToString)
        End If
    End Function
    ''' <summary>
    ''' Converts one model entity into a new netDxf entity and then applies the shared colour,
    ''' layer, lineweight and linetype. Unhandled types return Nothing before any style is touched.
    ''' For dimensions, the module dimension styles set by exportToDoc must already exist.
    ''' </summary>
    Function entityToNetDxfEntity(ByVal ent As sEntityGeneric) As netDxf.Entities.EntityObject
        Dim entType As Type = ent.GetType
        Dim outEntity As netDxf.Entities.EntityObject = Nothing
        ' The TypeOf checks run top to bottom and the first match wins, so a type that matches
        ' more than one branch takes the earlier one.
        If TypeOf ent Is sLineType Then
            Dim inEnt As sLineType = ent
            ' The line is built from 2D points, so any z of the two vertices is not written.
            Dim start As New Vector2(inEnt.vertex(0).x, inEnt.vertex(0).y)
            Dim ende As New Vector2(inEnt.vertex(1).x, inEnt.vertex(1).y)
            outEntity = New netDxf.Entities.Line(start, ende)


        ElseIf TypeOf ent Is sHatchType Then
            Dim inEnt As sHatchType = ent
            ' The hatch boundary is one closed light polyline made from the hatch vertices, with
            ' their bulges, wrapped as a single boundary path.
            Dim outHatchVertxArr As New List(Of LwPolylineVertex)
            Dim aHatchPattern As HatchPattern
            aHatchPattern = New HatchPattern(inEnt.pattern, Nothing)
            aHatchPattern.Type = HatchType.Predefined
            aHatchPattern.Scale = 0.05
            aHatchPattern.Angle = 1
            'make the curving line
            Dim bndlEnts As New List(Of EntityObject)
            For Each jvert In inEnt.vertex
                outHatchVertxArr.Add(New LwPolylineVertex(jvert.x, jvert.y, jvert.bulge))
            Next
            Dim hatchPlLn As New netDxf.Entities.LwPolyline(outHatchVertxArr, False)
            hatchPlLn.IsClosed = True
            bndlEnts.Add(hatchPlLn)
            Dim localBdr As New HatchBoundaryPath(bndlEnts)
            Dim locHatchPath As New List(Of netDxf.Entities.HatchBoundaryPath)
            locHatchPath.Add(localBdr)
            Dim outHatch As netDxf.Entities.Hatch
            ' The written hatch uses the library's solid pattern with the boundary path built
            ' above.
            outHatch = New netDxf.Entities.Hatch(netDxf.Entities.HatchPattern.Solid, locHatchPath, False)
            Dim hColor As Integer = Val(inEnt.fillColor)
            ' Only indices 1 to 255 are applied, so 0, 256 and text that does not parse keep the
            ' hatch's default colour.
            If hColor > 0 And hColor < 256 Then outHatch.Color = New netDxf.AciColor(hColor)
            outEntity = outHatch

        ElseIf TypeOf ent Is sPolylineType Then
            Dim inEnt As sPolylineType = ent
            Dim outPolylineVertxArr As New List(Of LwPolylineVertex)
            ' Vertices are written with x, y and bulge only; z is dropped.
            For Each jvert In inEnt.vertex
                Dim ver As New netDxf.Entities.LwPolylineVertex(jvert.x, jvert.y, 0.0)
                ver.Bulge = jvert.bulge
                outPolylineVertxArr.Add(ver)
            Next
            Dim plln As New netDxf.Entities.LwPolyline(outPolylineVertxArr, False)
            plln.IsClosed = inEnt.closed
            outEntity = plln

        ElseIf TypeOf ent Is sTextType Then
            Dim inEnt As sTextType = ent
            Dim theInsertionPoint As New Vector3(inEnt.insertP.x, inEnt.insertP.y, inEnt.insertP.z)
            ' Leading and trailing spaces are trimmed from the text before it is written.
            Dim trimText As String = inEnt.text.Trim
            Dim theText = New netDxf.Entities.Text(trimText, theInsertionPoint, inEnt.ht)
            theText.Rotation = inEnt.rotation
            If Not inEnt.alignment <= 0 Then
                theText.Alignment = inEnt.alignment
            End If
            outEntity = theText

        ElseIf TypeOf ent Is sCircleType Then
            Dim inEnt As sCircleType = ent
            Dim o As New Vector3(inEnt.center.x, inEnt.center.y, inEnt.center.z)
            Dim theCircle = New netDxf.Entities.Circle(o, inEnt.radius)
            outEntity = theCircle

        ElseIf TypeOf ent Is sArcType Then
            Dim inEnt As sArcType = ent
            Dim myCenter As New Vector3(inEnt.center.x, inEnt.center.y, inEnt.center.z)
            ' Rebuilds start and end from the stored form. For a stored start -30 and end 30 (a 30
            ' to 90 arc): arcAngle = |360 - 30 - 30| Mod 360 = 300, SA = -(-30 Mod 360) = 30, EA =
            ' -(270 Mod 360) = -270, which points the same way as 90. VB's Mod keeps the sign of
            ' the dividend, which is what makes SA come out positive here.
            Dim arcAngle As Double = Math.Abs(360 + inEnt.startAngle - inEnt.endAngle) Mod 360
            Dim SA As Double = -(inEnt.startAngle Mod 360)
            Dim EA As Double = -((inEnt.startAngle + arcAngle) Mod 360)
            Dim myArc = New netDxf.Entities.Arc(myCenter, inEnt.radius, SA, EA)
            outEntity = myArc
        ElseIf TypeOf ent Is sLinearDimension Then
            Dim inEnt As sLinearDimension = ent
            Dim p1 As New netDxf.Vector2(inEnt.vertex(0).x, inEnt.vertex(0).y)
            Dim p2 As New netDxf.Vector2(inEnt.vertex(1).x, inEnt.vertex(1).y)
            Dim textPt As New netDxf.Vector2(p1.X + (p2.X - p1.X) / 2, p1.Y + (p2.Y - p1.Y) / 2)
            ' Orientation 1 places the dimension line at 90 degrees and 2 at 0 degrees; any other
            ' value gives an aligned dimension parallel to p1-p2. In every case the stored offset
            ' is negated before use.
            If inEnt.orientation = 1 Then 'VERT
                Dim goffset As Double = inEnt.dimOffset
                Dim [dim] = New netDxf.Entities.LinearDimension(p1, p2, -goffset, 90, dimStyle)

                ' The no-extension style sets DIMSE1 and DIMSE2, so both extension lines are
                ' suppressed when useExtLines is False.
                If inEnt.useExtLines = False Then
                    [dim].Style = dimStyleNoExt
                End If
                ' A non-Nothing override replaces the measured text; when it is Nothing, the
                ' library shows the measured value.
                If Not inEnt.textOverride Is Nothing Then [dim].UserText = inEnt.textOverride
                outEntity = [dim]
            ElseIf inEnt.orientation = 2 Then 'HORIZ
                Dim goffset As Double = inEnt.dimOffset
                Dim [dim] = New netDxf.Entities.LinearDimension(p1, p2, -goffset, 00, dimStyle)
                If inEnt.useExtLines = False Then
                    [dim].Style = dimStyleNoExt
                End If
                If Not inEnt.textOverride Is Nothing Then [dim].UserText = inEnt.textOverride
                outEntity = [dim]
            Else
                Dim [dim] = New netDxf.Entities.AlignedDimension(p1, p2, -inEnt.dimOffset, dimStyle)
                If inEnt.useExtLines = False Then
                    [dim].Style = dimStyleNoExt
                End If
                If Not inEnt.textOverride Is Nothing Then [dim].UserText = inEnt.textOverride
                outEntity = [dim]
            End If
        ElseIf TypeOf ent Is sAngularDimension Then
            Dim inEnt As sAngularDimension = ent
            Dim theVertex As New netDxf.Vector2(inEnt.angleVertex.x, inEnt.angleVertex.y)
            ' Both lines of the angle start at the angle vertex. Each second point is found from
            ' the vertex, its ray vertex and dimOffset, so only the ray directions from the stored
            ' ray vertices are used.
            Dim ray1Cad As sVertexType = inEnt.angleVertex.themA_deg(inEnt.angleVertex.ThemBproper(inEnt.ray1Vertex).getAngleDeg(), inEnt.dimOffset)
            Dim ray2Cad As sVertexType = inEnt.angleVertex.themA_deg(inEnt.angleVertex.ThemBproper(inEnt.ray2Vertex).getAngleDeg(), inEnt.dimOffset)
            Dim vertB As New netDxf.Vector2(ray1Cad.x, ray1Cad.y)
            Dim vertC As New netDxf.Vector2(ray2Cad.x, ray2Cad.y)
            Dim dim2 = New netDxf.Entities.Angular2LineDimension(theVertex, vertB, theVertex, vertC, inEnt.dimOffset, dimStyleAng)
            outEntity = dim2

        End If
        If IsNothing(outEntity) Then Return outEntity

        ' Indices 1 to 255 set an explicit colour, while 0 and 256 (ByLayer from inColor) leave
        ' the library's default. Text that Val cannot read becomes 0 and is treated the same way.
        Dim colorIndex As Short = Val(ent.color)
        If colorIndex > 0 And colorIndex < 256 Then
            outEntity.Color = New netDxf.AciColor(Val(ent.color))
        End If

        ' The layer is attached by name through a new layer object, built from the entity's layer
        ' string.
        outEntity.Layer = New netDxf.Tables.Layer(ent.layer)
        Dim valLineweight As Lineweight
        ' Values -3, -2 and -1 each get a default Lineweight.
        Select Case ent.lineWeight
            Case -3
                valLineweight = New Lineweight
            Case -2, -1
                valLineweight = New Lineweight
            Case Else
                ' Any other value is capped at 200 before conversion to Short, so 250 is written
                ' as 200 while 35 stays 35.
                Dim lwv As Short = Math.Min(ent.lineWeight, 200)
                valLineweight = New Lineweight(lwv)
        End Select
        outEntity.Lineweight = valLineweight
        outEntity.LineType = New netDxf.Tables.LineType(ent.lineType)
        outEntity.LineTypeScale = ent.lineTypeScale
        Return outEntity
    End Function
    ''' <summary>
    ''' Builds a fresh document on the model layout, fills it through exportToDoc and writes it to
    ''' fname. A save failure shows its message in a message box instead of raising.
    ''' </summary>
    Overridable Sub export(ByVal pr As classProject, ByVal fname As String, ByVal baseTxtHt As Double)    ' 'create DXF object

        Dim doc As New DxfDocument
        Dim defaultLayoutName As String = "Model"

        exportToDoc(pr, doc, defaultLayoutName, baseTxtHt)
        ' SAVE THE DXF
        Try
            ' False selects the text DXF format rather than the binary one.
            doc.Save(fname, False)
        Catch ex As Exception
            MsgBox(ex.Message.ToString, MsgBoxStyle.Exclamation, "Problem exporting")
        End Try
    End Sub
    ''' <summary>
    ''' Writes only the block's entities whose exportToDXF flag is set, straight into the document
    ''' as loose entities. The result is True whatever was written.
    ''' </summary>
    Public Function exportExplodedSimpleBlock(ByRef dxfOut As DxfDocument, ByRef sb As sSimpleBlock) As Boolean
        For Each entToExp In sb.entities
            If entToExp.exportToDXF Then dxfOut.AddEntity(entityToNetDxfEntity(entToExp))
        Next
        Return True
    End Function
    ''' <summary>
    ''' The write order matters: layers come first, the dimension styles are created before any
    ''' dimension is converted, and blocks are added before the inserts that look them up by name.
    ''' The topo-point layers are added to the project's own layer list, not only to the document.
    ''' </summary>
    Sub exportToDoc(ByRef pr As classProject, ByRef dxfOut As DxfDocument, ByVal layoutName As String, ByVal baseTxtHt As Double)
        ' Setting an unknown layout name throws; the handler then creates that layout and makes it
        ' active, so any name can be passed in.
        Try
            dxfOut.ActiveLayout = layoutName
        Catch ex As Exception
            Dim newLayout As New netDxf.Objects.Layout(layoutName)
            dxfOut.Layouts.Add(newLayout)
            dxfOut.ActiveLayout = newLayout.Name
        End Try
        Dim hasTopoPoints As Boolean = pr.entities.topoPoints.Count > 0
        'add layers
        If hasTopoPoints Then
            ' Layer names and colours are paired by index, so "0" gets colour 8 and "STASEIS" gets
            ' 1; the two arrays must stay the same length.
            Dim ltAr = {"0", "SHMEIA", "ONOM_SHM", "HT", "P_CODE", "STASEIS"}
            Dim acadColorAr = {8, 2, 3, 30, 5, 1}
            For i = 0 To ltAr.Length - 1
                Dim newLayer As New sLayerClass
                newLayer.name = ltAr(i)
                newLayer.acadColor = acadColorAr(i)
                pr.entities.addLayer(newLayer)
            Next
        End If

        Dim dashLt As New LineType("Dash")
        Dim ltLst As New List(Of Double)
        ' A positive segment is a dash and a negative one a gap, so this pattern is a 0.15 dash
        ' followed by a 0.2 gap.
        ltLst.AddRange({0.15, -0.2})
        dashLt.Segments = ltLst
        dxfOut.LineTypes.Add(dashLt)

        For Each jdxflayer As sLayerClass In pr.entities.layers
            ' "Defpoints" is skipped here, so no layer of that name is written from the project.
            If jdxflayer.name <> "Defpoints" Then
                Dim layout1Layer As New netDxf.Tables.Layer(jdxflayer.name)
                layout1Layer.Color = New netDxf.AciColor(jdxflayer.acadColor)
                ' Negative lineweights leave the layer's default, and others are capped at 200 as
                ' for entities.
                If Not jdxflayer.lineWeight < 0 Then layout1Layer.Lineweight.Value = Math.Min(jdxflayer.lineWeight, 200)
                dxfOut.Layers.Add(layout1Layer)
            End If
        Next


        ' Only hatches with exportToDXF set are written. Each one is followed by a closed polyline
        ' on the same vertices, layer and colour, so the fill also gets a visible outline.
        For Each h As sHatchType In pr.entities.hatches
            If h.exportToDXF Then
                dxfOut.AddEntity(entityToNetDxfEntity(h))
                Dim hatchLn As New sPolylineType With {.layer = h.layer, .color = h.color, .closed = True}
                hatchLn.addVertexArray(h.vertex)
                dxfOut.AddEntity(entityToNetDxfEntity(hatchLn))
            End If
        Next

        ' Lines, polylines, circles, labels and arcs are written without checking an exportToDXF
        ' flag.
        For Each ln In pr.entities.lines
            dxfOut.AddEntity(entityToNetDxfEntity(ln))
        Next
        For Each pOly In pr.entities.polylines
            dxfOut.AddEntity(entityToNetDxfEntity(pOly))
        Next
        For Each cir In pr.entities.circles
            dxfOut.AddEntity(entityToNetDxfEntity(cir))
        Next
        For Each txt In pr.entities.labels
            dxfOut.AddEntity(entityToNetDxfEntity(txt))

        Next
        For Each arc In pr.entities.arcs
            dxfOut.AddEntity(entityToNetDxfEntity(arc))
        Next
        ' The styles are rebuilt on each export only when dimensions exist, and their text height
        ' follows baseTxtHt.
        If pr.entities.linearDimensions.Count > 0 Or pr.entities.angularDimensions.Count > 0 Then

            dimStyle = New DimensionStyle("XdimStyle")
            dimStyle.DIMBLK = DimensionArrowhead.Closed
            dimStyle.DIMADEC = 2
            dimStyle.DIMSE1 = False
            dimStyle.DIMSE2 = False
            dimStyle.DIMTXT = baseTxtHt

            dimStyleNoExt = New DimensionStyle("XdimStyleNoExt")
            dimStyleNoExt.DIMBLK = DimensionArrowhead.Closed
            dimStyleNoExt.DIMADEC = 2
            dimStyleNoExt.DIMSE1 = True
            dimStyleNoExt.DIMSE2 = True
            dimStyleNoExt.DIMTXT = baseTxtHt

            dimStyleAng = New DimensionStyle("XdimStyle")
            dimStyleAng.DIMBLK = DimensionArrowhead.Closed
            dimStyleAng.DIMADEC = 2
            dimStyleAng.DIMSE1 = False
            dimStyleAng.DIMSE2 = False
            ' Angular dimension text is 0.6 of the base height, so a base of 2.5 gives 1.5.
            dimStyleAng.DIMTXT = baseTxtHt * 0.6
        End If
        For Each inDimL In pr.entities.linearDimensions
            dxfOut.AddEntity(entityToNetDxfEntity(inDimL))

            ' A dimension that uses a jag line but has none yet is rendered against the project
            ' entities first; the line is written only if rendering produced one.
            If inDimL.useJagLine Then
                If inDimL.jagLine Is Nothing Then inDimL.render(pr.entities)
                If Not inDimL.jagLine Is Nothing Then
                    dxfOut.AddEntity(entityToNetDxfEntity(inDimL.jagLine))
                End If
            End If

        Next
        For Each aDim In pr.entities.angularDimensions
            dxfOut.AddEntity(entityToNetDxfEntity(aDim))
        Next

        'add tables
        For Each inTable In pr.entities.tables
            ' Each table is drawn into a throwaway collection at its insertion point and only the
            ' result is exported. Grid lines are written only when drawLines is set, but the cell
            ' texts always are.
            Dim dummyRenderEnts As New classEntitiesCollection
            inTable.renderToBlock(dummyRenderEnts, inTable.insertionPt)
            If inTable.drawLines Then
                For Each theLine In dummyRenderEnts.lines
                    dxfOut.AddEntity(entityToNetDxfEntity(theLine))
                Next
            End If
            For Each textR In dummyRenderEnts.labels
                dxfOut.AddEntity(entityToNetDxfEntity(textR))
            Next
        Next
        '' add registered simple blocks after rendering
        For Each jsSimpleBlock In pr.entities.simpleBlocks
            ' Registered simple blocks are written as loose entities, with each entity filtered by
            ' its exportToDXF flag.
            For Each expEnt In jsSimpleBlock.entities
                If expEnt.exportToDXF Then dxfOut.AddEntity(entityToNetDxfEntity(expEnt))
            Next
        Next


        For Each ent2export In pr.entities.entities
            dxfOut.AddEntity(entityToNetDxfEntity(ent2export))
        Next
        'add blocks
        Dim blockIn As Block
        For Each bDef In pr.blockDefinitions
            Dim theBlock = bDef.Value
            ' Names starting with "*" are skipped. Imported DXF files store blocks with such
            ' names, and they are not written back.
            If Left(bDef.Key, 1) = "*" Then Continue For 'exclude this block.

            blockIn = New netDxf.Blocks.Block(bDef.Key)
            For Each ash In theBlock.hatches
                blockIn.Entities.Add(entityToNetDxfEntity(ash))
            Next
            For Each ln In theBlock.lines
                blockIn.Entities.Add(entityToNetDxfEntity(ln))
            Next
            For Each apOly In theBlock.polylines
                blockIn.Entities.Add(entityToNetDxfEntity(apOly))
            Next
            For Each acir In theBlock.circles
                blockIn.Entities.Add(entityToNetDxfEntity(acir))
            Next
            For Each atxt In theBlock.labels
                blockIn.Entities.Add(entityToNetDxfEntity(atxt))
            Next
            For Each arc In theBlock.arcs
                blockIn.Entities.Add(entityToNetDxfEntity(arc))
            Next

            ' Simple blocks nested in a block definition have all their entities added, with no
            ' exportToDXF check, unlike the loose simple blocks above.
            For Each jsimpBlock In theBlock.simpleBlocks
                For Each expEnt In jsimpBlock.entities
                    blockIn.Entities.Add(entityToNetDxfEntity(expEnt))
                Next
            Next

            dxfOut.Blocks.Add(blockIn)
        Next

        ''add block references
        For Each blkRf In pr.entities.blockRefs
            ' The block is looked up by name in the document's block table, so it must have been
            ' written in the loop above.
            Dim bri = New netDxf.Entities.Insert(dxfOut.Blocks(blkRf.blockName), New Vector2(blkRf.position.x, blkRf.position.y))
            bri.Rotation = blkRf.rotation
            bri.Scale = New Vector3(blkRf.scale.x, blkRf.scale.y, blkRf.scale.z)
            dxfOut.AddEntity(bri)
        Next

        If hasTopoPoints Then
            Dim bht = baseTxtHt
            Dim drawPtHt As Boolean = pr.flag.drawPtHt
            Dim drawPtCode As Boolean = pr.flag.drawPtCode
            Dim exportPt3D As Boolean = pr.flag.exportPt3D
            Dim drawStationHT As Boolean = pr.flag.drawStationHT
            ' With height and code both shown, the height sits 1.1 and the code 2.2 text heights
            ' below the insertion point.
            Dim offAdj1 As Double = -1.1
            Dim offAdj2 As Double = -2.2

            ' When only the code is drawn, the two rows swap so the code moves up into the first
            ' row. With bht = 2, the code moves from y -4.4 to -2.2.
            If drawPtCode And Not drawPtHt Then
                offAdj1 = -2.2
                offAdj2 = -1.1
            End If

            ' The point block carries three attribute definitions: name, height and code. Each
            ' sits half a text height right of the point, and the height and code use 0.7 of the
            ' name's size.
            Dim sbEntNm = New netDxf.Entities.AttributeDefinition("name")
            sbEntNm.Position = New netDxf.Vector3(bht / 2, bht * 0.2, 0)
            sbEntNm.Height = bht
            sbEntNm.Prompt = "Onoma shmeiou"
            sbEntNm.Layer = New Layer("ONOM_SHM")

            Dim sbEntH = New netDxf.Entities.AttributeDefinition("ht")
            sbEntH.Position = New netDxf.Vector3(bht / 2, offAdj1 * bht, 0)
            sbEntH.Height = bht * 0.7
            sbEntH.Prompt = "Ypsometro shmeiou"
            sbEntH.Layer = New Layer("HT")

            Dim sbEntC = New netDxf.Entities.AttributeDefinition("pcode")
            sbEntC.Position = New netDxf.Vector3(bht / 2, offAdj2 * bht, 0)
            sbEntC.Height = bht * 0.7
            sbEntC.Prompt = "Pcode"
            sbEntC.Layer = New Layer("P_CODE")

            Dim iatt1 As New netDxf.Entities.Attribute(sbEntNm)
            Dim iatt2 As New netDxf.Entities.Attribute(sbEntH)
            Dim iatt3 As New netDxf.Entities.Attribute(sbEntC)

            ' The point block holds just a point at its origin plus the three attribute
            ' definitions.
            Dim blk As New netDxf.Blocks.Block("point")
            blk.AttributeDefinitions.Add(sbEntNm)
            blk.AttributeDefinitions.Add(sbEntH)
            blk.AttributeDefinitions.Add(sbEntC)

            Dim ptToAdd As New netDxf.Entities.Point(0, 0, 0)


            blk.Entities.Add(ptToAdd)
            blk.AttributeDefinitions.Item("name").Value = "_name"
            dxfOut.Blocks.Add(blk)

            Dim jstLayer As New netDxf.Tables.Layer("STASEIS")

            Dim sStationEntNm = New netDxf.Entities.AttributeDefinition("name")
            sStationEntNm.Position = New netDxf.Vector3(bht / 2, bht * 0.2, 0)
            sStationEntNm.Height = bht
            sStationEntNm.Prompt = "Onoma shmeiou"
            sStationEntNm.Layer = jstLayer

            Dim sStationEntH = New netDxf.Entities.AttributeDefinition("ht")
            sStationEntH.Position = New netDxf.Vector3(bht / 2, -1.1 * bht, 0)
            sStationEntH.Height = bht * 0.7
            sStationEntH.Prompt = "Ypsometro shmeiou"
            sStationEntH.Layer = jstLayer

            Dim sStationEntC = New netDxf.Entities.AttributeDefinition("pcode")
            sStationEntC.Position = New netDxf.Vector3(bht / 2, -2.2 * bht, 0)
            sStationEntC.Height = bht * 0.7
            sStationEntC.Prompt = "Pcode"
            sStationEntC.Layer = jstLayer


            Dim satt1 As New netDxf.Entities.Attribute(sStationEntNm)
            Dim satt2 As New netDxf.Entities.Attribute(sStationEntH)
            Dim satt3 As New netDxf.Entities.Attribute(sStationEntC)


            ' The station block uses the same three attributes, but on the station layer and with
            ' fixed rows that never swap, plus a line from bht/2 to 5·bht along x.
            Dim sblk As New netDxf.Blocks.Block("station")
            sblk.AttributeDefinitions.Add(sStationEntNm)
            sblk.AttributeDefinitions.Add(sStationEntH)
            sblk.AttributeDefinitions.Add(sStationEntC)

            Dim v1 As New Vector2(bht / 2, 0)
            Dim v2 As New Vector2(bht * 5, 0)
            Dim sline = New netDxf.Entities.Line(v1, v2)

            sline.Layer = jstLayer
            sblk.Entities.Add(sline)

            Dim sptToAdd As New netDxf.Entities.Point(0, 0, 0)
            sptToAdd.Layer = jstLayer
            sblk.Entities.Add(sptToAdd)

            sblk.AttributeDefinitions.Item("name").Value = "_name"

            dxfOut.Blocks.Add(sblk)

            Dim pnt As netDxf.Entities.Insert
            ' Each survey point becomes one insert of either the station block or the point block.
            ' The shared definitions' values are set for that point and the insert is built right
            ' after, so the steps must stay in this order within each pass.
            For Each topoPt In pr.entities.topoPoints

                Dim ptz As Double

                ' When exportPt3D is off, the insert is placed at z 0, but the height attribute
                ' still shows the point's real z.
                If exportPt3D = True Then ptz = topoPt.position.z Else ptz = 0

                If topoPt.is_Station Then

                    ' The name is always overwritten, so each insert gets its own point's name.
                    sblk.AttributeDefinitions.Item("name").Value = topoPt.name
                    ' The height is written with three decimals, so 12.3456 becomes "12.346". A z
                    ' of exactly 0 or a cleared flag writes no height, and a point without a code
                    ' no code, so neither is left over from the point before.
                    If topoPt.position.z <> 0 And drawStationHT Then sblk.AttributeDefinitions.Item("ht").Value = String.Format("{0:0.000}", topoPt.position.z) Else sblk.AttributeDefinitions.Item("ht").Value = Nothing

                    If Not IsNothing(topoPt.pcode) And drawPtCode Then sblk.AttributeDefinitions.Item("pcode").Value = topoPt.pcode Else sblk.AttributeDefinitions.Item("pcode").Value = Nothing

                    ' Stations go on the STASEIS layer, and ordinary points on SHMEIA below.
                    pnt = New netDxf.Entities.Insert(sblk, New Vector3(topoPt.position.x, topoPt.position.y, ptz))
                    pnt.Layer = New Tables.Layer("STASEIS")
                Else
                    blk.AttributeDefinitions.Item("name").Value = topoPt.name
                    If topoPt.position.z <> 0 And drawPtHt Then blk.AttributeDefinitions.Item("ht").Value = String.Format("{0:0.000}", topoPt.position.z) Else blk.AttributeDefinitions.Item("ht").Value = Nothing

                    If Not IsNothing(topoPt.pcode) And drawPtCode Then blk.AttributeDefinitions.Item("pcode").Value = topoPt.pcode Else blk.AttributeDefinitions.Item("pcode").Value = Nothing

                    pnt = New netDxf.Entities.Insert(blk, New Vector3(topoPt.position.x, topoPt.position.y, ptz))
                    pnt.Layer = New Tables.Layer("SHMEIA")
                End If

                dxfOut.AddEntity(pnt)
            Next

        End If


    End Sub
    ''' <summary>
    ''' The whole file is loaded just to list its layout names, and load exceptions are not caught
    ''' here. A file the library returns no document for gives an empty list.
    ''' </summary>
    Friend Function getAvailableLayouts(ByVal fname As String) As List(Of String)
        Dim outLst As New List(Of String)
        Dim dxfDoc As DxfDocument
        dxfDoc = DxfDocument.Load(fname)
        If Not dxfDoc Is Nothing Then
            For Each Lytype As Objects.Layout In dxfDoc.Layouts
                outLst.Add(Lytype.Name)
            Next
        End If
        Return outLst
    End Function
End Class
End Namespace
