' Stand-in for netDxf 1.x (DXF reading and writing): writes and reads ASCII DXF text for the entities, tables, blocks and layouts the program uses.
Imports System.Globalization
Imports System.IO
Imports System.Text
Imports netDxf.Blocks
Imports netDxf.Entities
Imports netDxf.Objects
Imports netDxf.Tables

Namespace netDxf

    Public Structure Vector2
        Public Property X As Double
        Public Property Y As Double

        Public Sub New(x As Double, y As Double)
            Me.X = x
            Me.Y = y
        End Sub
    End Structure

    Public Structure Vector3
        Public Property X As Double
        Public Property Y As Double
        Public Property Z As Double

        Public Sub New(x As Double, y As Double, z As Double)
            Me.X = x
            Me.Y = y
            Me.Z = z
        End Sub
    End Structure

    ''' <summary>AutoCAD colour index: 0 ByBlock, 1 to 255 colours, 256 ByLayer.</summary>
    Public Class AciColor
        Public ReadOnly Property Index As Short

        Public Sub New(index As Short)
            ' This constructor accepts 0 (ByBlock) and 256 (ByLayer) as well as 1 to 255. The
            ' netDxf index constructor accepts only 1 to 255 and throws
            ' ArgumentOutOfRangeException for 0 and 256, which are reached through its static
            ' ByBlock and ByLayer properties instead. Code that passes 0 or 256 here would throw
            ' against the real library.
            If index < 0 Or index > 256 Then Throw New ArgumentOutOfRangeException(NameOf(index))
            Me.Index = index
        End Sub

        Public Shared ReadOnly Property ByLayer As AciColor
            Get
                Return New AciColor(256)
            End Get
        End Property

        Public Overrides Function ToString() As String
            If Index = 256 Then Return "ByLayer"
            If Index = 0 Then Return "ByBlock"
            Return Index.ToString(CultureInfo.InvariantCulture)
        End Function
    End Class

    ''' <summary>Line weight in hundredths of a millimetre; -1 ByLayer, -2 ByBlock, -3 Default.</summary>
    Public Class Lineweight
        ''' <summary>
        ''' netDxf declares Lineweight as an enum of Short values (-1 ByLayer, -2 ByBlock, -3
        ''' Default). This stub wraps the number in a class, so each setting is a separate object
        ''' and the number is read through Value.
        ''' </summary>
        Public Property Value As Short

        Public Sub New()
            Value = -3
        End Sub

        Public Sub New(value As Short)
            Me.Value = value
        End Sub
    End Class

    ''' <summary>A DXF drawing: tables, blocks, layouts and the entities of every layout.</summary>
    Public Class DxfDocument
        Private ReadOnly entityList As New List(Of EntityObject)
        Private activeLayoutName As String = "Model"

        Public ReadOnly Property Layers As New LayerCollection
        Public ReadOnly Property LineTypes As New LineTypeCollection
        Public ReadOnly Property DimensionStyles As New DimensionStyleCollection
        Public ReadOnly Property Blocks As New BlockCollection
        Public ReadOnly Property Layouts As LayoutCollection

        Public Sub New()
            Layouts = New LayoutCollection(Blocks)
            Layouts.Add(New Layout("Model"))
        End Sub

        ''' <summary>Name of the layout that AddEntity puts entities in; it must be one of Layouts.</summary>
        Public Property ActiveLayout As String
            Get
                Return activeLayoutName
            End Get
            Set(value As String)
                If Layouts(value) Is Nothing Then Throw New ArgumentException("The layout " & value & " does not exist.")
                activeLayoutName = value
            End Set
        End Property

        ''' <summary>Adds the entity to the active layout; its layer, line type and style join the tables. Nothing is ignored.</summary>
        Public Function AddEntity(entity As EntityObject) As Boolean
            If entity Is Nothing Then Return False
            If entityList.Contains(entity) Then Return False
            Register(entity)
            entity.Owner = Layouts(activeLayoutName).AssociatedBlock
            entityList.Add(entity)
            Return True
        End Function

        Friend Sub Register(entity As EntityObject)
            entity.Layer = Layers.Add(entity.Layer)
            entity.LineType = LineTypes.Add(entity.LineType)
            Dim d = TryCast(entity, Dimension)
            If d IsNot Nothing Then d.Style = DimensionStyles.Add(d.Style)
            Dim ins = TryCast(entity, Insert)
            If ins IsNot Nothing Then
                ins.Block = Blocks.Add(ins.Block)
                For Each a In ins.Attributes
                    a.Layer = Layers.Add(a.Layer)
                Next
            End If
        End Sub

        ''' <summary>
        ''' This list and the seven like it return the entities of every layout, paper space
        ''' included. netDxf returns only the entities of the active layout, so callers that switch
        ''' ActiveLayout see different results against the real library.
        ''' </summary>
        Public ReadOnly Property Lines As IEnumerable(Of Line)
            Get
                Return entityList.OfType(Of Line)().ToList()
            End Get
        End Property
        Public ReadOnly Property LwPolylines As IEnumerable(Of LwPolyline)
            Get
                Return entityList.OfType(Of LwPolyline)().ToList()
            End Get
        End Property
        Public ReadOnly Property Polylines As IEnumerable(Of Polyline)
            Get
                Return entityList.OfType(Of Polyline)().ToList()
            End Get
        End Property
        Public ReadOnly Property Texts As IEnumerable(Of Text)
            Get
                Return entityList.OfType(Of Text)().ToList()
            End Get
        End Property
        Public ReadOnly Property Points As IEnumerable(Of Point)
            Get
                Return entityList.OfType(Of Point)().ToList()
            End Get
        End Property
        Public ReadOnly Property Circles As IEnumerable(Of Circle)
            Get
                Return entityList.OfType(Of Circle)().ToList()
            End Get
        End Property
        Public ReadOnly Property Arcs As IEnumerable(Of Arc)
            Get
                Return entityList.OfType(Of Arc)().ToList()
            End Get
        End Property
        Public ReadOnly Property Inserts As IEnumerable(Of Insert)
            Get
                Return entityList.OfType(Of Insert)().ToList()
            End Get
        End Property

        Public Sub Save(fileName As String, isBinary As Boolean)
            ' netDxf can also save binary DXF, and its Save reports success as a Boolean. This
            ' stub throws for binary and returns nothing.
            If isBinary Then Throw New NotSupportedException("Only ASCII DXF is written.")
            ' entities inside block definitions bring their layers, line types and blocks too
            For Each b In Blocks.ToList()
                For Each e In b.Entities
                    Register(e)
                Next
                For Each a In b.AttributeDefinitions
                    a.Layer = Layers.Add(a.Layer)
                Next
            Next
            File.WriteAllText(fileName, New DxfWriter(Me, entityList).Write(), New UTF8Encoding(False))
        End Sub

        Public Shared Function Load(fileName As String) As DxfDocument
            ' The file is read as text only. netDxf also recognises and loads binary DXF files.
            ' This stub also reads only the entity kinds listed in ReadEntity and drops the rest.
            Dim doc As New DxfDocument
            Dim reader As New DxfReader(doc)
            reader.Read(File.ReadAllText(fileName))
            Return doc
        End Function

        Friend Sub AddLoadedEntity(entity As EntityObject, owner As Block)
            Register(entity)
            entity.Owner = owner
            entityList.Add(entity)
        End Sub
    End Class

    Friend Class DxfWriter
        Private ReadOnly doc As DxfDocument
        Private ReadOnly entities As List(Of EntityObject)
        Private ReadOnly sb As New StringBuilder
        Private nextHandle As Integer = &H10
        Private ReadOnly recordHandles As New Dictionary(Of Block, String)

        Public Sub New(doc As DxfDocument, entities As List(Of EntityObject))
            Me.doc = doc
            Me.entities = entities
        End Sub

        Private Function NewHandle() As String
            nextHandle += 1
            Return nextHandle.ToString("X")
        End Function

        Private Sub G(code As Integer, value As String)
            sb.Append(code.ToString(CultureInfo.InvariantCulture)).Append(vbLf).Append(Encode(value)).Append(vbLf)
        End Sub

        ''' <summary>DXF caret form of control characters: ^J line feed, ^M carriage return, "^ " for ^ itself.</summary>
        Friend Shared Function Encode(value As String) As String
            If value Is Nothing Then Return ""
            Return value.Replace("^", "^ ").Replace(vbCr, "^M").Replace(vbLf, "^J")
        End Function

        Friend Shared Function Decode(value As String) As String
            If value.IndexOf("^"c) < 0 Then Return value
            Dim sb As New StringBuilder
            Dim k As Integer = 0
            While k < value.Length
                If value(k) = "^"c AndAlso k + 1 < value.Length Then
                    Select Case value(k + 1)
                        Case "J"c : sb.Append(vbLf)
                        Case "M"c : sb.Append(vbCr)
                        Case " "c : sb.Append("^"c)
                        Case Else : sb.Append(value(k)).Append(value(k + 1))
                    End Select
                    k += 2
                Else
                    sb.Append(value(k))
                    k += 1
                End If
            End While
            Return sb.ToString()
        End Function

        Private Sub G(code As Integer, value As Double)
            G(code, value.ToString("R", CultureInfo.InvariantCulture))
        End Sub

        Private Sub G(code As Integer, value As Integer)
            G(code, value.ToString(CultureInfo.InvariantCulture))
        End Sub

        Private Sub P(code As Integer, x As Double, y As Double, z As Double)
            G(code, x) : G(code + 10, y) : G(code + 20, z)
        End Sub

        Public Function Write() As String
            ' The output is a minimal AutoCAD 2000 file: a header holding only $ACADVER, the
            ' LTYPE, LAYER, DIMSTYLE and BLOCK_RECORD tables, blocks, entities and layouts. netDxf
            ' writes the full header, the CLASSES section and the other symbol tables (VPORT,
            ' STYLE, UCS, APPID, VIEW and so on).
            For Each b In doc.Blocks
                recordHandles(b) = NewHandle()
            Next
            G(0, "SECTION") : G(2, "HEADER")
            G(9, "$ACADVER") : G(1, "AC1015")
            G(0, "ENDSEC")

            G(0, "SECTION") : G(2, "TABLES")
            G(0, "TABLE") : G(2, "LTYPE")
            For Each lt In doc.LineTypes
                G(0, "LTYPE") : G(5, NewHandle()) : G(100, "AcDbSymbolTableRecord") : G(100, "AcDbLinetypeTableRecord")
                G(2, lt.Name) : G(70, 0) : G(3, "") : G(72, 65) : G(73, lt.Segments.Count)
                G(40, lt.Segments.Sum(Function(s) Math.Abs(s)))
                For Each s In lt.Segments
                    G(49, s) : G(74, 0)
                Next
            Next
            G(0, "ENDTAB")
            G(0, "TABLE") : G(2, "LAYER")
            For Each l In doc.Layers
                G(0, "LAYER") : G(5, NewHandle()) : G(100, "AcDbSymbolTableRecord") : G(100, "AcDbLayerTableRecord")
                G(2, l.Name)
                G(70, If(l.IsFrozen, 1, 0) Or If(l.IsLocked, 4, 0))
                G(62, If(l.IsVisible, 1, -1) * l.Color.Index)
                G(6, l.LineType.Name)
                G(370, l.Lineweight.Value)
            Next
            G(0, "ENDTAB")
            G(0, "TABLE") : G(2, "DIMSTYLE")
            For Each d In doc.DimensionStyles
                G(0, "DIMSTYLE") : G(105, NewHandle()) : G(100, "AcDbSymbolTableRecord") : G(100, "AcDbDimStyleTableRecord")
                G(2, d.Name) : G(70, 0)
                ' The arrowhead is written under code 5 as the enum name, for example
                ' "ClosedFilled", and read back by name. netDxf stores arrowheads as blocks
                ' instead.
                G(5, d.DIMBLK.ToString())
                G(140, d.DIMTXT)
                G(75, If(d.DIMSE1, 1, 0)) : G(76, If(d.DIMSE2, 1, 0))
                G(179, d.DIMADEC)
            Next
            G(0, "ENDTAB")
            G(0, "TABLE") : G(2, "BLOCK_RECORD")
            For Each b In doc.Blocks
                G(0, "BLOCK_RECORD") : G(5, recordHandles(b)) : G(100, "AcDbSymbolTableRecord") : G(100, "AcDbBlockTableRecord")
                G(2, b.Name)
            Next
            G(0, "ENDTAB")
            G(0, "ENDSEC")

            G(0, "SECTION") : G(2, "BLOCKS")
            For Each b In doc.Blocks
                G(0, "BLOCK") : G(5, NewHandle()) : G(330, recordHandles(b)) : G(100, "AcDbEntity") : G(8, "0") : G(100, "AcDbBlockBegin")
                G(2, b.Name) : G(70, If(b.AttributeDefinitions.Count > 0, 2, 0))
                P(10, 0, 0, 0)
                G(3, b.Name) : G(1, "")
                For Each a In b.AttributeDefinitions
                    WriteAttributeDefinition(a, b)
                Next
                For Each e In b.Entities
                    WriteEntity(e, b)
                Next
                G(0, "ENDBLK") : G(5, NewHandle()) : G(330, recordHandles(b)) : G(100, "AcDbEntity") : G(8, "0") : G(100, "AcDbBlockEnd")
            Next
            G(0, "ENDSEC")

            G(0, "SECTION") : G(2, "ENTITIES")
            For Each e In entities
                WriteEntity(e, e.Owner)
            Next
            G(0, "ENDSEC")

            G(0, "SECTION") : G(2, "OBJECTS")
            Dim dictHandle = NewHandle()
            G(0, "DICTIONARY") : G(5, dictHandle) : G(100, "AcDbDictionary")
            For Each lay In doc.Layouts
                G(0, "LAYOUT") : G(5, NewHandle()) : G(330, dictHandle) : G(100, "AcDbPlotSettings") : G(1, "")
                G(100, "AcDbLayout") : G(1, lay.Name) : G(70, 1) : G(71, lay.TabOrder)
                G(330, recordHandles(lay.AssociatedBlock))
            Next
            G(0, "ENDSEC")
            G(0, "EOF")
            Return sb.ToString()
        End Function

        Private Sub Common(e As EntityObject, dxfName As String, owner As Block)
            G(0, dxfName) : G(5, NewHandle())
            If owner IsNot Nothing AndAlso recordHandles.ContainsKey(owner) Then G(330, recordHandles(owner))
            G(100, "AcDbEntity")
            If owner IsNot Nothing AndAlso owner.Record.Layout IsNot Nothing AndAlso owner.Record.Layout.Name <> "Model" Then G(67, 1)
            G(8, e.Layer.Name)
            G(6, e.LineType.Name)
            G(62, e.Color.Index)
            G(370, e.Lineweight.Value)
            G(48, e.LineTypeScale)
        End Sub

        Private Sub WriteEntity(e As EntityObject, owner As Block)
            Select Case e.Type
                Case EntityType.Line
                    Dim l As Line = e
                    Common(e, "LINE", owner) : G(100, "AcDbLine")
                    P(10, l.StartPoint.X, l.StartPoint.Y, l.StartPoint.Z)
                    P(11, l.EndPoint.X, l.EndPoint.Y, l.EndPoint.Z)
                Case EntityType.LwPolyline
                    Dim pl As LwPolyline = e
                    Common(e, "LWPOLYLINE", owner) : G(100, "AcDbPolyline")
                    G(90, pl.Vertexes.Count) : G(70, If(pl.IsClosed, 1, 0)) : G(38, pl.Elevation)
                    For Each v In pl.Vertexes
                        G(10, v.Location.X) : G(20, v.Location.Y) : G(42, v.Bulge)
                    Next
                Case EntityType.Polyline
                    Dim pl As Polyline = e
                    Common(e, "POLYLINE", owner) : G(100, "AcDb3dPolyline")
                    G(66, 1) : P(10, 0, 0, 0) : G(70, 8 Or If(pl.IsClosed, 1, 0))
                    For Each v In pl.Vertexes
                        G(0, "VERTEX") : G(5, NewHandle()) : G(100, "AcDbEntity") : G(8, e.Layer.Name) : G(100, "AcDbVertex") : G(100, "AcDb3dPolylineVertex")
                        P(10, v.Location.X, v.Location.Y, v.Location.Z) : G(70, 32)
                    Next
                    G(0, "SEQEND") : G(5, NewHandle()) : G(100, "AcDbEntity") : G(8, e.Layer.Name)
                Case EntityType.Text
                    Dim t As Text = e
                    Common(e, "TEXT", owner) : G(100, "AcDbText")
                    P(10, t.Position.X, t.Position.Y, t.Position.Z)
                    G(40, t.Height) : G(1, t.Value) : G(50, t.Rotation)
                    Dim h As Integer, v As Integer
                    AlignmentCodes(t.Alignment, h, v)
                    G(72, h)
                    P(11, t.Position.X, t.Position.Y, t.Position.Z)
                    G(100, "AcDbText") : G(73, v)
                Case EntityType.Point
                    Dim pt As Point = e
                    Common(e, "POINT", owner) : G(100, "AcDbPoint")
                    P(10, pt.Location.X, pt.Location.Y, pt.Location.Z)
                Case EntityType.Circle
                    Dim c As Circle = e
                    Common(e, "CIRCLE", owner) : G(100, "AcDbCircle")
                    P(10, c.Center.X, c.Center.Y, c.Center.Z) : G(40, c.Radius)
                Case EntityType.Arc
                    Dim a As Arc = e
                    Common(e, "ARC", owner) : G(100, "AcDbCircle")
                    P(10, a.Center.X, a.Center.Y, a.Center.Z) : G(40, a.Radius)
                    G(100, "AcDbArc") : G(50, a.StartAngle) : G(51, a.EndAngle)
                Case EntityType.Hatch
                    Dim hx As Hatch = e
                    Common(e, "HATCH", owner) : G(100, "AcDbHatch")
                    ' Each boundary is written as one polyline loop built by
                    ' HatchBoundaryPath.Vertexes. Edge types that function does not turn into
                    ' vertices are lost on save.
                    P(10, 0, 0, 0) : P(210, 0, 0, 1)
                    G(2, hx.Pattern.Name) : G(70, If(hx.Pattern.Name = "SOLID", 1, 0)) : G(71, If(hx.Associative, 1, 0))
                    G(91, hx.BoundaryPaths.Count)
                    For Each path In hx.BoundaryPaths
                        Dim verts = path.Vertexes()
                        G(92, 2 Or 1) : G(72, 1) : G(73, 1) : G(93, verts.Count)
                        For Each hv In verts
                            G(10, hv.Location.X) : G(20, hv.Location.Y) : G(42, hv.Bulge)
                        Next
                        G(97, 0)
                    Next
                    G(75, 0) : G(76, CInt(hx.Pattern.Type))
                    If hx.Pattern.Name <> "SOLID" Then
                        G(52, hx.Pattern.Angle) : G(41, hx.Pattern.Scale) : G(77, 0) : G(78, 0)
                    End If
                    G(98, 0)
                Case EntityType.Dimension
                    WriteDimension(CType(e, Dimension), owner)
                Case EntityType.Insert
                    Dim ins As Insert = e
                    Common(e, "INSERT", owner) : G(100, "AcDbBlockReference")
                    If ins.Attributes.Count > 0 Then G(66, 1)
                    G(2, ins.Block.Name)
                    P(10, ins.Position.X, ins.Position.Y, ins.Position.Z)
                    G(41, ins.Scale.X) : G(42, ins.Scale.Y) : G(43, ins.Scale.Z) : G(50, ins.Rotation)
                    If ins.Attributes.Count > 0 Then
                        For Each a In ins.Attributes
                            G(0, "ATTRIB") : G(5, NewHandle()) : G(100, "AcDbEntity") : G(8, a.Layer.Name) : G(100, "AcDbText")
                            P(10, a.Position.X, a.Position.Y, a.Position.Z) : G(40, a.Height) : G(1, a.Value)
                            G(100, "AcDbAttribute") : G(2, a.Tag) : G(70, 0)
                        Next
                        G(0, "SEQEND") : G(5, NewHandle()) : G(100, "AcDbEntity") : G(8, e.Layer.Name)
                    End If
            End Select
        End Sub

        Private Sub WriteAttributeDefinition(a As AttributeDefinition, owner As Block)
            G(0, "ATTDEF") : G(5, NewHandle()) : G(330, recordHandles(owner)) : G(100, "AcDbEntity") : G(8, a.Layer.Name) : G(100, "AcDbText")
            P(10, a.Position.X, a.Position.Y, a.Position.Z) : G(40, a.Height) : G(1, a.Value)
            G(100, "AcDbAttributeDefinition") : G(3, a.Prompt) : G(2, a.Tag) : G(70, 0)
        End Sub

        Private Sub WriteDimension(d As Dimension, owner As Block)
            Common(d, "DIMENSION", owner) : G(100, "AcDbDimension")
            G(3, d.Style.Name)
            Select Case d.Kind
                Case DimensionKind.Linear, DimensionKind.Aligned
                    Dim defPt = d.DefinitionPoint()
                    P(10, defPt.X, defPt.Y, 0)
                    P(11, (d.P1.X + d.P2.X) / 2, (d.P1.Y + d.P2.Y) / 2, 0)
                    G(70, If(d.Kind = DimensionKind.Linear, 0, 1))
                    If d.UserText IsNot Nothing Then G(1, d.UserText)
                    G(100, "AcDbAlignedDimension")
                    P(13, d.P1.X, d.P1.Y, 0) : P(14, d.P2.X, d.P2.Y, 0)
                    If d.Kind = DimensionKind.Linear Then
                        G(50, d.Rotation) : G(100, "AcDbRotatedDimension")
                    End If
                Case DimensionKind.Angular2Line
                    P(10, d.P4.X, d.P4.Y, 0)
                    Dim arcPt = d.ArcPoint()
                    P(11, arcPt.X, arcPt.Y, 0)
                    G(70, 2)
                    If d.UserText IsNot Nothing Then G(1, d.UserText)
                    G(100, "AcDb2LineAngularDimension")
                    P(13, d.P1.X, d.P1.Y, 0) : P(14, d.P2.X, d.P2.Y, 0) : P(15, d.P3.X, d.P3.Y, 0) : P(16, arcPt.X, arcPt.Y, 0)
            End Select
        End Sub

        ''' <summary>DXF TEXT codes 72 (0 left, 1 center, 2 right) and 73 (0 baseline, 1 bottom, 2 middle, 3 top).</summary>
        Friend Shared Sub AlignmentCodes(a As TextAlignment, ByRef h As Integer, ByRef v As Integer)
            Dim i As Integer = a
            If i < 0 Or i > 11 Then i = TextAlignment.BaselineLeft
            h = i Mod 3
            v = 3 - i \ 3
        End Sub

        Friend Shared Function AlignmentFromCodes(h As Integer, v As Integer) As TextAlignment
            If h < 0 Or h > 2 Or v < 0 Or v > 3 Then Return TextAlignment.BaselineLeft
            Return CType((3 - v) * 3 + h, TextAlignment)
        End Function
    End Class

    Friend Class DxfReader
        Private ReadOnly doc As DxfDocument
        Private codes As New List(Of Integer)
        Private values As New List(Of String)
        Private pos As Integer
        Private ReadOnly blocksByRecord As New Dictionary(Of String, Block)
        Private ReadOnly recordNames As New Dictionary(Of String, String)
        Private ReadOnly pendingEntities As New List(Of Tuple(Of EntityObject, String))
        Private ReadOnly pendingLayouts As New List(Of Tuple(Of String, String, Integer))

        Public Sub New(doc As DxfDocument)
            Me.doc = doc
        End Sub

        Private Shared Function D(s As String) As Double
            Return Double.Parse(s.Trim(), NumberStyles.Float, CultureInfo.InvariantCulture)
        End Function

        Private Shared Function I(s As String) As Integer
            Return Integer.Parse(s.Trim(), NumberStyles.Integer, CultureInfo.InvariantCulture)
        End Function

        Public Sub Read(text As String)
            Dim lines = text.Replace(vbCrLf, vbLf).Split(ChrW(10))
            For k = 0 To lines.Length - 2 Step 2
                Dim code = I(lines(k))
                codes.Add(code)
                values.Add(If(code = 0, lines(k + 1).Trim(), DxfWriter.Decode(lines(k + 1))))
            Next
            pos = 0
            While pos < codes.Count
                If codes(pos) = 0 AndAlso values(pos) = "SECTION" Then
                    Dim name As String = values(pos + 1)
                    pos += 2
                    Select Case name
                        Case "TABLES" : ReadTables()
                        Case "BLOCKS" : ReadBlocks()
                        Case "ENTITIES" : ReadEntitiesSection()
                        Case "OBJECTS" : ReadObjects()
                        Case Else : SkipToEndSec()
                    End Select
                Else
                    pos += 1
                End If
            End While
            ' layouts tie block records to layout names
            For Each lp In pendingLayouts
                Dim blk As Block = Nothing
                If lp.Item2 IsNot Nothing AndAlso blocksByRecord.TryGetValue(lp.Item2, blk) Then
                    If doc.Layouts(lp.Item1) Is Nothing Then doc.Layouts.Add(New Layout(lp.Item1) With {.TabOrder = lp.Item3}, blk)
                End If
            Next
            For Each pe In pendingEntities
                Dim owner As Block = Nothing
                If pe.Item2 Is Nothing OrElse Not blocksByRecord.TryGetValue(pe.Item2, owner) Then owner = doc.Layouts("Model").AssociatedBlock
                doc.AddLoadedEntity(pe.Item1, owner)
            Next
        End Sub

        Private Sub SkipToEndSec()
            While pos < codes.Count AndAlso Not (codes(pos) = 0 AndAlso values(pos) = "ENDSEC")
                pos += 1
            End While
            pos += 1
        End Sub

        ''' <summary>Group codes and values of one record, up to the next code 0.</summary>
        Private Function Record() As List(Of KeyValuePair(Of Integer, String))
            Dim r As New List(Of KeyValuePair(Of Integer, String))
            pos += 1
            While pos < codes.Count AndAlso codes(pos) <> 0
                r.Add(New KeyValuePair(Of Integer, String)(codes(pos), values(pos)))
                pos += 1
            End While
            Return r
        End Function

        Private Shared Function V(r As List(Of KeyValuePair(Of Integer, String)), code As Integer, Optional def As String = Nothing) As String
            For Each kv In r
                If kv.Key = code Then Return kv.Value
            Next
            Return def
        End Function

        Private Shared Function Num(r As List(Of KeyValuePair(Of Integer, String)), code As Integer, Optional def As Double = 0) As Double
            Dim s = V(r, code)
            Return If(s Is Nothing, def, D(s))
        End Function

        Private Shared Function Vec(r As List(Of KeyValuePair(Of Integer, String)), code As Integer) As Vector3
            Return New Vector3(Num(r, code), Num(r, code + 10), Num(r, code + 20))
        End Function

        Private Sub ReadTables()
            While pos < codes.Count AndAlso Not (codes(pos) = 0 AndAlso values(pos) = "ENDSEC")
                If codes(pos) <> 0 Then
                    pos += 1
                    Continue While
                End If
                Dim kind = values(pos)
                Dim r = Record()
                Select Case kind
                    Case "LTYPE"
                        Dim lt = New LineType(V(r, 2))
                        lt.Segments = r.Where(Function(kv) kv.Key = 49).Select(Function(kv) D(kv.Value)).ToList()
                        doc.LineTypes.Add(lt)
                    Case "LAYER"
                        Dim l As New Layer(V(r, 2))
                        Dim flags = CInt(Num(r, 70))
                        Dim col = CInt(Num(r, 62, 7))
                        l.Color = New AciColor(CShort(Math.Abs(col)))
                        l.IsVisible = col >= 0
                        l.IsFrozen = (flags And 1) <> 0
                        l.IsLocked = (flags And 4) <> 0
                        l.LineType = doc.LineTypes.Add(New LineType(V(r, 6, "Continuous")))
                        l.Lineweight = New Lineweight(CShort(Num(r, 370, -3)))
                        doc.Layers.Add(l)
                    Case "DIMSTYLE"
                        Dim ds As New DimensionStyle(V(r, 2))
                        ' Only text height, extension-line suppression, angular decimals and the
                        ' arrowhead name are kept for a dimension style. All other style settings
                        ' take the stub's defaults.
                        ds.DIMTXT = Num(r, 140, ds.DIMTXT)
                        ds.DIMSE1 = Num(r, 75) <> 0
                        ds.DIMSE2 = Num(r, 76) <> 0
                        ds.DIMADEC = CShort(Num(r, 179, ds.DIMADEC))
                        Dim arrow As DimensionArrowhead
                        If [Enum].TryParse(V(r, 5, ""), arrow) Then ds.DIMBLK = arrow
                        doc.DimensionStyles.Add(ds)
                    Case "BLOCK_RECORD"
                        recordNames(V(r, 5)) = V(r, 2)
                End Select
            End While
            pos += 1
        End Sub

        Private Sub ReadBlocks()
            While pos < codes.Count AndAlso Not (codes(pos) = 0 AndAlso values(pos) = "ENDSEC")
                If codes(pos) = 0 AndAlso values(pos) = "BLOCK" Then
                    Dim r = Record()
                    Dim name = V(r, 2)
                    Dim blk = doc.Blocks(name)
                    If blk Is Nothing Then blk = doc.Blocks.Add(New Block(name))
                    Dim rec = V(r, 330)
                    If rec IsNot Nothing Then blocksByRecord(rec) = blk
                    While pos < codes.Count AndAlso Not (codes(pos) = 0 AndAlso values(pos) = "ENDBLK")
                        If values(pos) = "ATTDEF" Then
                            Dim a = Record()
                            Dim def As New AttributeDefinition(V(a, 2)) With {.Position = Vec(a, 10), .Height = Num(a, 40), .Value = V(a, 1), .Prompt = V(a, 3, "")}
                            def.Layer = doc.Layers.Add(New Layer(V(a, 8, "0")))
                            blk.AttributeDefinitions.Add(def)
                        Else
                            Dim e = ReadEntity()
                            If e IsNot Nothing Then
                                doc.Register(e)
                                blk.Entities.Add(e)
                            End If
                        End If
                    End While
                    Record()
                Else
                    pos += 1
                End If
            End While
            pos += 1
        End Sub

        Private Sub ReadEntitiesSection()
            While pos < codes.Count AndAlso Not (codes(pos) = 0 AndAlso values(pos) = "ENDSEC")
                If codes(pos) <> 0 Then
                    pos += 1
                    Continue While
                End If
                Dim owner As String = Nothing
                Dim e = ReadEntity(owner)
                If e IsNot Nothing Then pendingEntities.Add(Tuple.Create(e, owner))
            End While
            pos += 1
        End Sub

        Private Sub ReadObjects()
            While pos < codes.Count AndAlso Not (codes(pos) = 0 AndAlso values(pos) = "ENDSEC")
                If codes(pos) = 0 AndAlso values(pos) = "LAYOUT" Then
                    Dim r = Record()
                    ' the layout name and its block record come last (page setup name and owner come first)
                    Dim name = r.Last(Function(kv) kv.Key = 1).Value
                    Dim rec = r.Last(Function(kv) kv.Key = 330).Value
                    pendingLayouts.Add(Tuple.Create(name, rec, CInt(Num(r, 71))))
                Else
                    pos += 1
                End If
            End While
            pos += 1
        End Sub

        Private Sub Common(e As EntityObject, r As List(Of KeyValuePair(Of Integer, String)))
            e.Layer = New Layer(V(r, 8, "0"))
            e.LineType = New LineType(V(r, 6, "ByLayer"))
            e.Color = New AciColor(CShort(Num(r, 62, 256)))
            e.Lineweight = New Lineweight(CShort(Num(r, 370, -1)))
            e.LineTypeScale = Num(r, 48, 1)
        End Sub

        ''' <summary>The entity starting at pos (pos moves past it), or Nothing for a kind the stand-in does not read.</summary>
        Private Function ReadEntity(Optional ByRef ownerHandle As String = Nothing) As EntityObject
            Dim kind = values(pos)
            Dim r = Record()
            ownerHandle = V(r, 330)
            Dim e As EntityObject = Nothing
            Select Case kind
                Case "LINE"
                    Dim a = Vec(r, 10), b = Vec(r, 11)
                    e = New Line(a, b)
                Case "LWPOLYLINE"
                    Dim verts As New List(Of LwPolylineVertex)
                    For Each kv In r
                        Select Case kv.Key
                            Case 10 : verts.Add(New LwPolylineVertex(D(kv.Value), 0, 0))
                            Case 20 : verts(verts.Count - 1).Location = New Vector2(verts(verts.Count - 1).Location.X, D(kv.Value))
                            Case 42 : verts(verts.Count - 1).Bulge = D(kv.Value)
                        End Select
                    Next
                    e = New LwPolyline(verts, (CInt(Num(r, 70)) And 1) <> 0) With {.Elevation = Num(r, 38)}
                Case "POLYLINE"
                    Dim pts As New List(Of Vector3)
                    ' netDxf also reads polyface and polygon meshes from POLYLINE entities. Every
                    ' POLYLINE here is loaded as a 3D polyline whatever its flags, and only code
                    ' 70 bit 1 (closed) is kept.
                    While pos < codes.Count AndAlso values(pos) = "VERTEX"
                        pts.Add(Vec(Record(), 10))
                    End While
                    If pos < codes.Count AndAlso values(pos) = "SEQEND" Then Record()
                    e = New Polyline(pts, (CInt(Num(r, 70)) And 1) <> 0)
                Case "TEXT"
                    Dim al = DxfWriter.AlignmentFromCodes(CInt(Num(r, 72)), CInt(Num(r, 73)))
                    Dim p = If(al = TextAlignment.BaselineLeft OrElse V(r, 11) Is Nothing, Vec(r, 10), Vec(r, 11))
                    e = New Text(V(r, 1, ""), p, Num(r, 40)) With {.Rotation = Num(r, 50), .Alignment = al}
                Case "POINT"
                    e = New Point(Vec(r, 10))
                Case "CIRCLE"
                    e = New Circle(Vec(r, 10), Num(r, 40))
                Case "ARC"
                    e = New Arc(Vec(r, 10), Num(r, 40), Num(r, 50), Num(r, 51))
                Case "HATCH"
                    e = ReadHatch(r)
                Case "DIMENSION"
                    e = ReadDimension(r)
                Case "INSERT"
                    Dim blk = doc.Blocks(V(r, 2))
                    If blk Is Nothing Then blk = doc.Blocks.Add(New Block(V(r, 2)))
                    Dim ins As New Insert(blk, Vec(r, 10), False)
                    ins.Scale = New Vector3(Num(r, 41, 1), Num(r, 42, 1), Num(r, 43, 1))
                    ins.Rotation = Num(r, 50)
                    While pos < codes.Count AndAlso values(pos) = "ATTRIB"
                        Dim a = Record()
                        Dim def = blk.AttributeDefinitions(V(a, 2))
                        If def Is Nothing Then def = New AttributeDefinition(V(a, 2))
                        Dim att As New Attribute(def) With {.Value = V(a, 1), .Position = Vec(a, 10), .Height = Num(a, 40)}
                        att.Layer = New Layer(V(a, 8, "0"))
                        ins.Attributes.Add(att)
                    End While
                    If pos < codes.Count AndAlso values(pos) = "SEQEND" Then Record()
                    e = ins
            End Select
            If e IsNot Nothing Then Common(e, r)
            Return e
        End Function

        Private Function ReadHatch(r As List(Of KeyValuePair(Of Integer, String))) As Hatch
            Dim name = V(r, 2, "SOLID")
            Dim pattern = If(name = "SOLID", HatchPattern.Solid, New HatchPattern(name, Nothing))
            pattern.Type = CType(CInt(Num(r, 76, 1)), HatchType)
            pattern.Angle = Num(r, 52)
            pattern.Scale = Num(r, 41, 1)
            Dim paths As New List(Of HatchBoundaryPath)
            Dim k = r.FindIndex(Function(kv) kv.Key = 91)
            Dim verts As List(Of LwPolylineVertex) = Nothing
            For j = k + 1 To r.Count - 1
                Select Case r(j).Key
                    Case 93
                        verts = New List(Of LwPolylineVertex)
                    Case 10
                        If verts IsNot Nothing Then verts.Add(New LwPolylineVertex(D(r(j).Value), 0, 0))
                    Case 20
                        If verts IsNot Nothing Then verts(verts.Count - 1).Location = New Vector2(verts(verts.Count - 1).Location.X, D(r(j).Value))
                    Case 42
                        If verts IsNot Nothing Then verts(verts.Count - 1).Bulge = D(r(j).Value)
                    Case 97
                        If verts IsNot Nothing Then
                            paths.Add(New HatchBoundaryPath(New List(Of EntityObject) From {New LwPolyline(verts, True)}))
                            verts = Nothing
                        End If
                    Case 75
                        Exit For
                End Select
            Next
            Return New Hatch(pattern, paths, Num(r, 71) <> 0)
        End Function

        Private Function ReadDimension(r As List(Of KeyValuePair(Of Integer, String))) As Dimension
            Dim style = doc.DimensionStyles(V(r, 3, "Standard"))
            If style Is Nothing Then style = New DimensionStyle(V(r, 3, "Standard"))
            Dim p1 = Vec(r, 13), p2 = Vec(r, 14), defPt = Vec(r, 10)
            Dim a As New Vector2(p1.X, p1.Y), b As New Vector2(p2.X, p2.Y)
            Dim d As Dimension
            Select Case CInt(Num(r, 70)) And 7
                Case 0
                    Dim rot = Num(r, 50)
                    ' Every dimension is read back through these three kinds, chosen by the low
                    ' three bits of code 70. Types 0 and 1 are linear and aligned. Any other type,
                    ' including the radial, diametric and ordinate types netDxf supports, is built
                    ' as a two-line angular dimension.
                    d = New LinearDimension(a, b, 0, rot, style)
                    d.Offset = d.OffsetFromDefinitionPoint(New Vector2(defPt.X, defPt.Y))
                Case 1
                    d = New AlignedDimension(a, b, 0, style)
                    d.Offset = d.OffsetFromDefinitionPoint(New Vector2(defPt.X, defPt.Y))
                Case Else
                    Dim p3 = Vec(r, 15), arcPt = Vec(r, 16)
                    d = New Angular2LineDimension(a, b, New Vector2(p3.X, p3.Y), New Vector2(defPt.X, defPt.Y), 0, style)
                    d.Offset = d.OffsetFromArcPoint(New Vector2(arcPt.X, arcPt.Y))
            End Select
            d.UserText = V(r, 1)
            Return d
        End Function
    End Class

End Namespace

Namespace netDxf.Objects

    ''' <summary>A drawing layout; its entities belong to its block (*Model_Space for "Model").</summary>
    Public Class Layout
        Public ReadOnly Property Name As String
        Public Property TabOrder As Integer
        Public Property AssociatedBlock As Block

        Public Sub New(name As String)
            Me.Name = name
        End Sub
    End Class

    Public Class LayoutCollection
        Implements IEnumerable(Of Layout)
        Private ReadOnly items As New List(Of Layout)
        Private ReadOnly blocks As BlockCollection

        Friend Sub New(blocks As BlockCollection)
            Me.blocks = blocks
        End Sub

        ''' <summary>Adds the layout with its own space block: *Model_Space for "Model", *Paper_Space, *Paper_Space0 ... for the others.</summary>
        Public Function Add(layout As Layout) As Layout
            Dim blockName As String
            If layout.Name = "Model" Then
                blockName = "*Model_Space"
            Else
                Dim n = items.Count - 1
                blockName = If(n = 0, "*Paper_Space", "*Paper_Space" & (n - 1).ToString(CultureInfo.InvariantCulture))
            End If
            Return Add(layout, blocks.Add(New Block(blockName)))
        End Function

        Friend Function Add(layout As Layout, block As Block) As Layout
            Dim existing = Item(layout.Name)
            If existing IsNot Nothing Then Return existing
            If layout.TabOrder = 0 Then layout.TabOrder = items.Count
            layout.AssociatedBlock = block
            block.Record.Layout = layout
            items.Add(layout)
            Return layout
        End Function

        Default Public ReadOnly Property Item(name As String) As Layout
            Get
                ' Layout names match case-insensitively here, so "model" finds the "Model" layout.
                Return items.Find(Function(l) String.Equals(l.Name, name, StringComparison.OrdinalIgnoreCase))
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return items.Count
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of Layout) Implements IEnumerable(Of Layout).GetEnumerator
            Return items.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

End Namespace

Namespace netDxf.Tables

    Public Class Layer
        Public ReadOnly Property Name As String
        Public Property Color As AciColor = New AciColor(7)
        Public Property Lineweight As New Lineweight
        Public Property LineType As New LineType("Continuous")
        Public Property IsLocked As Boolean
        Public Property IsVisible As Boolean = True
        Public Property IsFrozen As Boolean

        Public Sub New(name As String)
            ' An empty or missing name becomes "0" here, and LineType and DimensionStyle below
            ' fall back to "ByLayer" and "Standard" the same way. netDxf table objects throw
            ' ArgumentNullException for such a name instead.
            Me.Name = If(String.IsNullOrEmpty(name), "0", name)
        End Sub
    End Class

    Public Class LineType
        Public ReadOnly Property Name As String
        ''' <summary>Dash lengths (positive), gaps (negative) and dots (0).</summary>
        Public Property Segments As New List(Of Double)

        Public Sub New(name As String)
            Me.Name = If(String.IsNullOrEmpty(name), "ByLayer", name)
        End Sub
    End Class

    Public Enum DimensionArrowhead
        Closed
        ClosedFilled
        Open
        Dot
        ArchitecturalTick
        Oblique
        None
    End Enum

    Public Class DimensionStyle
        Public ReadOnly Property Name As String
        Public Property DIMBLK As DimensionArrowhead = DimensionArrowhead.ClosedFilled
        Public Property DIMADEC As Short
        Public Property DIMSE1 As Boolean
        Public Property DIMSE2 As Boolean
        Public Property DIMTXT As Double = 0.18

        Public Sub New(name As String)
            Me.Name = If(String.IsNullOrEmpty(name), "Standard", name)
        End Sub
    End Class

    ''' <summary>A table keyed by name, case-insensitively; Add keeps the entry already held under a name.</summary>
    Public MustInherit Class NamedCollection(Of T As Class)
        Implements IEnumerable(Of T)
        Protected ReadOnly items As New List(Of T)

        Protected MustOverride Function KeyOf(item As T) As String

        ''' <summary>
        ''' A duplicate name is not an error: the object already held under that name, compared
        ''' case-insensitively, is returned and the argument is dropped. This matches netDxf, so
        ''' callers must keep the returned object and not the one they passed in.
        ''' </summary>
        Public Function Add(item As T) As T
            If item Is Nothing Then Return Nothing
            Dim existing = Me.Item(KeyOf(item))
            If existing IsNot Nothing Then Return existing
            items.Add(item)
            Return item
        End Function

        Default Public ReadOnly Property Item(name As String) As T
            Get
                Return items.Find(Function(x) String.Equals(KeyOf(x), name, StringComparison.OrdinalIgnoreCase))
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return items.Count
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of T) Implements IEnumerable(Of T).GetEnumerator
            Return items.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class LayerCollection
        Inherits NamedCollection(Of Layer)
        Public Sub New()
            Add(New Layer("0"))
        End Sub
        Protected Overrides Function KeyOf(item As Layer) As String
            Return item.Name
        End Function
    End Class

    Public Class LineTypeCollection
        Inherits NamedCollection(Of LineType)
        Public Sub New()
            Add(New LineType("ByLayer"))
            Add(New LineType("ByBlock"))
            Add(New LineType("Continuous"))
        End Sub
        Protected Overrides Function KeyOf(item As LineType) As String
            Return item.Name
        End Function
    End Class

    Public Class DimensionStyleCollection
        Inherits NamedCollection(Of DimensionStyle)
        Public Sub New()
            Add(New DimensionStyle("Standard"))
        End Sub
        Protected Overrides Function KeyOf(item As DimensionStyle) As String
            Return item.Name
        End Function
    End Class

End Namespace

Namespace netDxf.Blocks

    ''' <summary>Ties a block to the layout whose space it is (Nothing for an ordinary block).</summary>
    Public Class BlockRecord
        Public Property Layout As Layout
    End Class

    Public Class Block
        Public ReadOnly Property Name As String
        Public ReadOnly Property Record As New BlockRecord
        Public ReadOnly Property Entities As EntityCollection
        Public ReadOnly Property AttributeDefinitions As New AttributeDefinitionDictionary

        Public Sub New(name As String)
            ' Unlike netDxf, which checks block names, this stub accepts any name, including
            ' Nothing or an empty string.
            Me.Name = name
            Entities = New EntityCollection(Me)
        End Sub
    End Class

    ''' <summary>The entities of a block definition; adding one makes the block its owner. Nothing is ignored.</summary>
    Public Class EntityCollection
        Implements IEnumerable(Of EntityObject)
        Private ReadOnly owner As Block
        Private ReadOnly items As New List(Of EntityObject)

        Friend Sub New(owner As Block)
            Me.owner = owner
        End Sub

        Public Sub Add(entity As EntityObject)
            If entity Is Nothing Then Return
            entity.Owner = owner
            items.Add(entity)
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return items.Count
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of EntityObject) Implements IEnumerable(Of EntityObject).GetEnumerator
            Return items.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    Public Class AttributeDefinitionDictionary
        Implements IEnumerable(Of AttributeDefinition)
        Private ReadOnly items As New List(Of AttributeDefinition)

        ''' <summary>Adds the definition; one with the same tag is replaced.</summary>
        Public Sub Add(def As AttributeDefinition)
            ' A definition with an equal tag, compared case-sensitively, is silently replaced
            ' here. netDxf keys attribute definitions case-insensitively and throws
            ' ArgumentException when the tag is already present.
            items.RemoveAll(Function(d) d.Tag = def.Tag)
            items.Add(def)
        End Sub

        Default Public ReadOnly Property Item(tag As String) As AttributeDefinition
            Get
                ' A tag that is not present gives Nothing in this stub. DxfReader relies on that
                ' when an ATTRIB names an unknown tag. netDxf's indexer throws
                ' KeyNotFoundException for a missing tag.
                Return items.Find(Function(d) d.Tag = tag)
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Return items.Count
            End Get
        End Property

        Public Function GetEnumerator() As IEnumerator(Of AttributeDefinition) Implements IEnumerable(Of AttributeDefinition).GetEnumerator
            Return items.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As IEnumerator Implements IEnumerable.GetEnumerator
            Return GetEnumerator()
        End Function
    End Class

    ''' <summary>The block definitions of a document, layout space blocks included.</summary>
    Public Class BlockCollection
        Inherits NamedCollection(Of Block)
        Protected Overrides Function KeyOf(item As Block) As String
            Return item.Name
        End Function
    End Class

End Namespace

Namespace netDxf.Entities

    Public Enum EntityType
        Line
        Polyline
        LwPolyline
        Text
        Point
        Circle
        Arc
        Hatch
        Dimension
        Insert
    End Enum

    Public MustInherit Class EntityObject
        Public ReadOnly Property Type As EntityType
        Public Property Color As AciColor = AciColor.ByLayer
        Public Property Layer As New Layer("0")
        Public Property Lineweight As New Lineweight(-1)
        Public Property LineType As New LineType("ByLayer")
        Public Property LineTypeScale As Double = 1
        ''' <summary>The block holding the entity: a layout's space block or a block definition.</summary>
        Public Property Owner As Block

        Protected Sub New(type As EntityType)
            Me.Type = type
        End Sub
    End Class

    Public Class Line
        Inherits EntityObject
        Public Property StartPoint As Vector3
        Public Property EndPoint As Vector3

        Public Sub New(startPoint As Vector2, endPoint As Vector2)
            Me.New(New Vector3(startPoint.X, startPoint.Y, 0), New Vector3(endPoint.X, endPoint.Y, 0))
        End Sub

        Public Sub New(startPoint As Vector3, endPoint As Vector3)
            MyBase.New(EntityType.Line)
            Me.StartPoint = startPoint
            Me.EndPoint = endPoint
        End Sub
    End Class

    Public Class LwPolylineVertex
        Public Property Location As Vector2
        Public Property Bulge As Double

        Public Sub New(x As Double, y As Double, bulge As Double)
            Location = New Vector2(x, y)
            Me.Bulge = bulge
        End Sub
    End Class

    Public Class LwPolyline
        Inherits EntityObject
        Public Property Vertexes As List(Of LwPolylineVertex)
        Public Property IsClosed As Boolean
        Public Property Elevation As Double

        Public Sub New(vertexes As List(Of LwPolylineVertex), isClosed As Boolean)
            MyBase.New(EntityType.LwPolyline)
            Me.Vertexes = New List(Of LwPolylineVertex)(vertexes)
            Me.IsClosed = isClosed
        End Sub
    End Class

    Public Class PolylineVertex
        Public Property Location As Vector3

        Public Sub New(location As Vector3)
            Me.Location = location
        End Sub
    End Class

    ''' <summary>A 3D polyline.</summary>
    Public Class Polyline
        Inherits EntityObject
        Public Property Vertexes As New List(Of PolylineVertex)
        Public Property IsClosed As Boolean

        Public Sub New(points As List(Of Vector3), isClosed As Boolean)
            MyBase.New(EntityType.Polyline)
            For Each p In points
                Vertexes.Add(New PolylineVertex(p))
            Next
            Me.IsClosed = isClosed
        End Sub
    End Class

    Public Enum TextAlignment
        TopLeft
        TopCenter
        TopRight
        MiddleLeft
        MiddleCenter
        MiddleRight
        BottomLeft
        BottomCenter
        BottomRight
        BaselineLeft
        BaselineCenter
        ''' <summary>
        ''' netDxf's TextAlignment also has Aligned, Middle and Fit after BaselineRight. This stub
        ''' lacks them, so AlignmentCodes treats any index above 11 as BaselineLeft.
        ''' </summary>
        BaselineRight
    End Enum

    Public Class Text
        Inherits EntityObject
        Public Property Value As String
        Public Property Position As Vector3
        Public Property Height As Double
        Public Property Rotation As Double
        Public Property Alignment As TextAlignment = TextAlignment.BaselineLeft

        Public Sub New(text As String, position As Vector3, height As Double)
            MyBase.New(EntityType.Text)
            Value = text
            Me.Position = position
            Me.Height = height
        End Sub
    End Class

    Public Class Point
        Inherits EntityObject
        Public Property Location As Vector3

        Public Sub New(location As Vector3)
            MyBase.New(EntityType.Point)
            Me.Location = location
        End Sub

        Public Sub New(x As Double, y As Double, z As Double)
            Me.New(New Vector3(x, y, z))
        End Sub
    End Class

    Public Class Circle
        Inherits EntityObject
        Public Property Center As Vector3
        Public Property Radius As Double

        Public Sub New(center As Vector3, radius As Double)
            MyBase.New(EntityType.Circle)
            Me.Center = center
            Me.Radius = radius
        End Sub
    End Class

    ''' <summary>Counter-clockwise arc from StartAngle to EndAngle, in degrees.</summary>
    Public Class Arc
        Inherits EntityObject
        Public Property Center As Vector3
        Public Property Radius As Double
        Public Property StartAngle As Double
        Public Property EndAngle As Double

        Public Sub New(center As Vector3, radius As Double, startAngle As Double, endAngle As Double)
            MyBase.New(EntityType.Arc)
            Me.Center = center
            Me.Radius = radius
            Me.StartAngle = startAngle
            Me.EndAngle = endAngle
        End Sub
    End Class

    Public Enum HatchType
        UserDefined = 0
        Predefined = 1
        Custom = 2
    End Enum

    Public Class HatchPattern
        Public ReadOnly Property Name As String
        Public Property Description As String
        Public Property Type As HatchType = HatchType.Predefined
        Public Property Scale As Double = 1
        Public Property Angle As Double

        Public Sub New(name As String, description As String)
            Me.Name = If(String.IsNullOrEmpty(name), "SOLID", name.ToUpperInvariant())
            Me.Description = description
        End Sub

        Public Shared ReadOnly Property Solid As HatchPattern
            Get
                Return New HatchPattern("SOLID", "Solid fill")
            End Get
        End Property
    End Class

    ''' <summary>A closed hatch boundary made of polylines, lines and arcs' end points.</summary>
    Public Class HatchBoundaryPath
        Public ReadOnly Property Edges As List(Of EntityObject)

        Public Sub New(edges As List(Of EntityObject))
            Me.Edges = New List(Of EntityObject)(edges)
        End Sub

        ''' <summary>The boundary as one vertex loop.</summary>
        Friend Function Vertexes() As List(Of LwPolylineVertex)
            Dim result As New List(Of LwPolylineVertex)
            ' Only polylines and lines add vertices here, and a line adds only its start point.
            ' Arcs, circles and any other edge add nothing. netDxf keeps each edge of a boundary
            ' path, arcs included, so round boundaries become straight-sided or vanish when
            ' written by this stub.
            For Each e In Edges
                If TypeOf e Is LwPolyline Then
                    For Each v In CType(e, LwPolyline).Vertexes
                        result.Add(New LwPolylineVertex(v.Location.X, v.Location.Y, v.Bulge))
                    Next
                ElseIf TypeOf e Is Line Then
                    Dim l As Line = e
                    result.Add(New LwPolylineVertex(l.StartPoint.X, l.StartPoint.Y, 0))
                End If
            Next
            Return result
        End Function
    End Class

    Public Class Hatch
        Inherits EntityObject
        Public Property Pattern As HatchPattern
        Public ReadOnly Property BoundaryPaths As List(Of HatchBoundaryPath)
        Public Property Associative As Boolean

        Public Sub New(pattern As HatchPattern, paths As List(Of HatchBoundaryPath), associative As Boolean)
            MyBase.New(EntityType.Hatch)
            Me.Pattern = pattern
            BoundaryPaths = New List(Of HatchBoundaryPath)(paths)
            Me.Associative = associative
        End Sub
    End Class

    Friend Enum DimensionKind
        Linear
        Aligned
        Angular2Line
    End Enum

    ''' <summary>
    ''' A dimension between P1 and P2 (and P3 to P4 for the second line of an angular one). The
    ''' dimension line lies Offset away from the measured points: to the left of P1-P2 for an aligned
    ''' dimension, along the normal of the Rotation direction from the midpoint for a linear one, and
    ''' at radius Offset from the lines' crossing for an angular one.
    ''' </summary>
    Public MustInherit Class Dimension
        Inherits EntityObject
        Public Property Style As DimensionStyle
        Public Property UserText As String
        Public Property Offset As Double
        Friend ReadOnly Kind As DimensionKind
        Friend P1 As Vector2, P2 As Vector2, P3 As Vector2, P4 As Vector2
        Friend Rotation As Double

        Friend Sub New(kind As DimensionKind, style As DimensionStyle)
            MyBase.New(EntityType.Dimension)
            Me.Kind = kind
            Me.Style = If(style, New DimensionStyle("Standard"))
        End Sub

        Private Function Normal() As Vector2
            If Kind = DimensionKind.Linear Then
                Dim a = Rotation * Math.PI / 180
                Return New Vector2(-Math.Sin(a), Math.Cos(a))
            End If
            Dim dx = P2.X - P1.X, dy = P2.Y - P1.Y
            Dim l = Math.Sqrt(dx * dx + dy * dy)
            If l = 0 Then Return New Vector2(0, 1)
            Return New Vector2(-dy / l, dx / l)
        End Function

        ''' <summary>Point of the dimension line level with P2.</summary>
        Friend Function DefinitionPoint() As Vector2
            Dim n = Normal()
            Dim baseX As Double, baseY As Double
            If Kind = DimensionKind.Linear Then
                baseX = (P1.X + P2.X) / 2 : baseY = (P1.Y + P2.Y) / 2
            Else
                baseX = P2.X : baseY = P2.Y
            End If
            Dim lineX = baseX + n.X * Offset, lineY = baseY + n.Y * Offset
            Dim t = (lineX - P2.X) * n.X + (lineY - P2.Y) * n.Y
            Return New Vector2(P2.X + n.X * t, P2.Y + n.Y * t)
        End Function

        Friend Function OffsetFromDefinitionPoint(p As Vector2) As Double
            Dim n = Normal()
            Dim baseX As Double, baseY As Double
            If Kind = DimensionKind.Linear Then
                baseX = (P1.X + P2.X) / 2 : baseY = (P1.Y + P2.Y) / 2
            Else
                baseX = P2.X : baseY = P2.Y
            End If
            Return (p.X - baseX) * n.X + (p.Y - baseY) * n.Y
        End Function

        Private Function Crossing() As Vector2
            Dim d1x = P2.X - P1.X, d1y = P2.Y - P1.Y, d2x = P4.X - P3.X, d2y = P4.Y - P3.Y
            Dim den = d1x * d2y - d1y * d2x
            If den = 0 Then Return P1
            Dim s = ((P3.X - P1.X) * d2y - (P3.Y - P1.Y) * d2x) / den
            Return New Vector2(P1.X + s * d1x, P1.Y + s * d1y)
        End Function

        ''' <summary>Point of the dimension arc on the bisector of the two lines.</summary>
        Friend Function ArcPoint() As Vector2
            ' For lines that cross at right angles along +X and +Y, the bisector is (1, 1)/√2.
            ' With Offset 10, the arc point lies about (7.07, 7.07) from the crossing. For
            ' opposite directions the sum is zero, so the normal of the first line is used
            ' instead.
            Dim c = Crossing()
            Dim a1 = Math.Atan2(P2.Y - P1.Y, P2.X - P1.X), a2 = Math.Atan2(P4.Y - P3.Y, P4.X - P3.X)
            Dim bx = Math.Cos(a1) + Math.Cos(a2), by = Math.Sin(a1) + Math.Sin(a2)
            Dim l = Math.Sqrt(bx * bx + by * by)
            If l = 0 Then
                bx = -Math.Sin(a1) : by = Math.Cos(a1) : l = 1
            End If
            Return New Vector2(c.X + Offset * bx / l, c.Y + Offset * by / l)
        End Function

        Friend Function OffsetFromArcPoint(p As Vector2) As Double
            Dim c = Crossing()
            Return Math.Sqrt((p.X - c.X) ^ 2 + (p.Y - c.Y) ^ 2)
        End Function
    End Class

    Public Class LinearDimension
        Inherits Dimension

        Public Sub New(firstPoint As Vector2, secondPoint As Vector2, offset As Double, rotation As Double, style As DimensionStyle)
            MyBase.New(DimensionKind.Linear, style)
            P1 = firstPoint : P2 = secondPoint
            Me.Offset = offset
            Me.Rotation = rotation
        End Sub
    End Class

    Public Class AlignedDimension
        Inherits Dimension

        Public Sub New(firstPoint As Vector2, secondPoint As Vector2, offset As Double, style As DimensionStyle)
            MyBase.New(DimensionKind.Aligned, style)
            P1 = firstPoint : P2 = secondPoint
            Me.Offset = offset
        End Sub
    End Class

    Public Class Angular2LineDimension
        Inherits Dimension

        Public Sub New(startFirstLine As Vector2, endFirstLine As Vector2, startSecondLine As Vector2, endSecondLine As Vector2, offset As Double, style As DimensionStyle)
            MyBase.New(DimensionKind.Angular2Line, style)
            P1 = startFirstLine : P2 = endFirstLine : P3 = startSecondLine : P4 = endSecondLine
            Me.Offset = offset
        End Sub
    End Class

    Public Class AttributeDefinition
        Public ReadOnly Property Tag As String
        Public Property Value As String
        Public Property Prompt As String = ""
        Public Property Position As Vector3
        Public Property Height As Double = 1
        Public Property Layer As New Layer("0")

        Public Sub New(tag As String)
            Me.Tag = tag
        End Sub
    End Class

    ''' <summary>An attribute of an insert; it starts as a copy of its definition.</summary>
    Public Class Attribute
        Public ReadOnly Property Definition As AttributeDefinition
        Public ReadOnly Property Tag As String
        Public Property Value As String
        Public Property Position As Vector3
        Public Property Height As Double
        Public Property Layer As Layer

        Public Sub New(definition As AttributeDefinition)
            Me.Definition = definition
            Tag = definition.Tag
            Value = definition.Value
            Position = definition.Position
            Height = definition.Height
            Layer = definition.Layer
        End Sub
    End Class

    ''' <summary>A reference to a block. New inserts get one attribute per definition of the block, with the definitions' current values.</summary>
    Public Class Insert
        Inherits EntityObject
        Public Property Block As Block
        Public Property Position As Vector3
        Public Property Scale As New Vector3(1, 1, 1)
        Public Property Rotation As Double
        Public ReadOnly Property Attributes As New List(Of Attribute)

        Public Sub New(block As Block, position As Vector2)
            Me.New(block, New Vector3(position.X, position.Y, 0))
        End Sub

        Public Sub New(block As Block, position As Vector3)
            Me.New(block, position, True)
        End Sub

        Friend Sub New(block As Block, position As Vector3, withAttributes As Boolean)
            MyBase.New(EntityType.Insert)
            If block Is Nothing Then Throw New ArgumentNullException(NameOf(block))
            Me.Block = block
            Me.Position = position
            If withAttributes Then
                For Each def In block.AttributeDefinitions
                    Dim a As New Attribute(def)
                    ' The attribute position is the insert position plus the definition's
                    ' position, with scale and rotation ignored. netDxf transforms attribute
                    ' definitions by the insert's full scale, rotation and normal.
                    a.Position = New Vector3(position.X + def.Position.X, position.Y + def.Position.Y, position.Z + def.Position.Z)
                    Attributes.Add(a)
                Next
            End If
        End Sub
    End Class

End Namespace
