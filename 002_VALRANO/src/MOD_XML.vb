Imports System.Globalization
Imports System.Xml
''' <summary>
''' MOD_XML: writing and reading the project's arrays, lists, points and small records to and
''' from the project XML file. Each Write* writes one element (its name given by the caller, with
''' an ID attribute); the matching Read* takes that element back (or, for the *list and
''' GroundWater readers, its child nodes). Numbers are written in invariant culture with full
''' precision, so a saved value reads back unchanged.
''' </summary>
Module MOD_XML

    ''' <summary>Whether the metric steel member database is offered beside the standard one.</summary>
    Public ReadMetricSteelMemberDatabase As Boolean = False
    ''' <summary>Whether the Canadian steel member database is offered beside the standard one.</summary>
    Public ReadCanadianSteelMemberDatabase As Boolean = False

    ''' <summary>
    ''' Every value of an array or list is written as a child element with this name, and ItemTexts
    ''' collects only children with this name, so changing it makes files already written read back
    ''' as empty.
    ''' </summary>
    Private Const ITEM As String = "V"

    ''' <summary>Folder in which calculation reports are written for review.</summary>
    Public Function XMLcalcDirectory() As String
        ' The path is joined with a backslash and is not created or checked here.
        Return GetDeepEXDocumentsFolder() & "\" & TemporaryFilesDirectory
    End Function

    ''' <summary>
    ''' Shows V in the text box, rounded to Decimals digits when Decimals is above 0; with
    ''' BlankWhenZero a zero leaves the box empty.
    ''' </summary>
    Public Sub WriteTextBox(ByVal V As Double, ByRef TB As TextBox, ByVal Decimals As Integer, ByVal BlankWhenZero As Boolean)
        If TB Is Nothing Then Exit Sub
        ' The zero test is exact and comes before rounding. For example, V = 0.001 with Decimals 2
        ' and BlankWhenZero set passes the test, rounds to 0 and shows "0" rather than an empty
        ' box.
        If BlankWhenZero AndAlso V = 0.0# Then TB.Text = "" : Exit Sub
        If Decimals > 0 Then V = Math.Round(V, Decimals)
        ' CStr follows the current culture, so the box may show a comma as decimal separator,
        ' unlike the text DblToText writes to the file.
        TB.Text = CStr(V)
    End Sub

#Region "Value text"
    Public Function DblToText(ByVal V As Double) As String
        ' "R" keeps enough digits for the value to parse back to the same Double, and the
        ' invariant culture always gives a period. For example, 2.5 becomes "2.5" even where CStr
        ' would give "2,5".
        Return V.ToString("R", CultureInfo.InvariantCulture)
    End Function

    ''' <summary>Reads a number written by DblToText; text in the current culture is accepted too.</summary>
    Public Function TextToDbl(ByVal T As String) As Double
        Dim V As Double
        ' NumberStyles.Float allows a sign, a decimal point and an exponent but no thousands
        ' separator, so "1,5" fails here and is handed to CDbl.
        If Double.TryParse(T, NumberStyles.Float, CultureInfo.InvariantCulture, V) Then Return V
        ' CDbl parses in the current culture, so "1,5" gives 1.5 where the comma is the decimal
        ' separator. Empty or non-numeric text throws, and the caller's read stops there.
        Return CDbl(T)
    End Function

    Private Sub StartElement(ByRef w As XmlWriter, ByVal ElementName As String, ByVal ID As String)
        w.WriteStartElement(ElementName)
        ' The ID attribute is always written, even when empty. None of the readers here look at
        ' it.
        w.WriteAttributeString("ID", ID)
    End Sub

    ''' <summary>Text of the item elements under the element (the ones written by the array and list writers).</summary>
    Private Function ItemTexts(ByRef node As XmlNode) As List(Of String)
        Dim R As New List(Of String)
        If node Is Nothing Then Return R
        ' Only direct children are searched. Text, whitespace and comment nodes, and elements with
        ' other names, are skipped.
        For Each c As XmlNode In node.ChildNodes
            If c.NodeType = XmlNodeType.Element AndAlso c.LocalName = ITEM Then R.Add(c.InnerText)
        Next
        Return R
    End Function
#End Region

#Region "Arrays and lists of values"
    Public Sub WriteDoubleArrayToXM(ByRef w As XmlWriter, ByVal ElementName As String, ByRef A() As Double, ByVal ID As String)
        StartElement(w, ElementName, ID)
        ' A Nothing array writes the element with no items, and so does an empty array. Both read
        ' back as Nothing.
        If A IsNot Nothing Then
            For Each v As Double In A
                w.WriteElementString(ITEM, DblToText(v))
            Next
        End If
        w.WriteEndElement()
    End Sub

    ''' <summary>A becomes the array stored under node (Nothing when it holds no items).</summary>
    Public Sub ReadDoubleArrayFromXML(ByRef node As XmlNode, ByRef A() As Double)
        Dim T As List(Of String) = ItemTexts(node)
        If T.Count = 0 Then A = Nothing : Exit Sub
        ' A is assigned only after every item has parsed, so a bad item throws and leaves A as it
        ' was.
        A = T.Select(Function(s) TextToDbl(s)).ToArray
    End Sub

    Public Sub WriteIntegerArrayToXML(ByRef w As XmlWriter, ByVal ElementName As String, ByRef A() As Integer, ByVal ID As String)
        StartElement(w, ElementName, ID)
        If A IsNot Nothing Then
            For Each v As Integer In A
                ' Integers are written in invariant culture, so no group separators appear that
                ' TextToDbl would reject.
                w.WriteElementString(ITEM, v.ToString(CultureInfo.InvariantCulture))
            Next
        End If
        w.WriteEndElement()
    End Sub

    Public Sub ReadIntegerArrayFromXML(ByRef node As XmlNode, ByRef A() As Integer)
        Dim T As List(Of String) = ItemTexts(node)
        If T.Count = 0 Then A = Nothing : Exit Sub
        ' Values pass through Double before CInt, so "2.5" becomes 2 and "3.5" becomes 4 by
        ' round-half-to-even. A value outside the Integer range throws.
        A = T.Select(Function(s) CInt(TextToDbl(s))).ToArray
    End Sub

    Public Sub WriteBooleanArrayToXM(ByRef w As XmlWriter, ByVal ElementName As String, ByRef A() As Boolean, ByVal ID As String)
        StartElement(w, ElementName, ID)
        If A IsNot Nothing Then
            For Each v As Boolean In A
                ' CStr of a Boolean gives "True" or "False", which CBool reads back regardless of
                ' case.
                w.WriteElementString(ITEM, CStr(v))
            Next
        End If
        w.WriteEndElement()
    End Sub

    Public Sub ReadBooleanArrayFromXML(ByRef node As XmlNode, ByRef A() As Boolean)
        Dim T As List(Of String) = ItemTexts(node)
        If T.Count = 0 Then A = Nothing : Exit Sub
        ' Any item CBool cannot convert throws, and A keeps its earlier value.
        A = T.Select(Function(s) CBool(s)).ToArray
    End Sub

    Public Sub WriteDoubleListToXML(ByRef w As XmlWriter, ByVal ElementName As String, ByRef L As List(Of Double), ByVal ID As String)
        Dim A() As Double = Nothing
        ' A Nothing list is passed on as a Nothing array, so the element is written with no items.
        If L IsNot Nothing Then A = L.ToArray
        WriteDoubleArrayToXM(w, ElementName, A, ID)
    End Sub

    ''' <summary>L becomes a new list of the values stored under node.</summary>
    Public Sub ReadDoubleListFromXML(ByRef node As XmlNode, ByRef L As List(Of Double))
        ' Unlike the array readers, the list readers always give a new list, empty when node is
        ' Nothing or holds no items, and never Nothing.
        L = ItemTexts(node).Select(Function(s) TextToDbl(s)).ToList
    End Sub

    Public Sub WriteIntegerListToXML(ByRef w As XmlWriter, ByVal ElementName As String, ByRef L As List(Of Integer), ByVal ID As String)
        Dim A() As Integer = Nothing
        If L IsNot Nothing Then A = L.ToArray
        WriteIntegerArrayToXML(w, ElementName, A, ID)
    End Sub

    Public Sub ReadIntegerListFromXML(ByRef node As XmlNode, ByRef L As List(Of Integer))
        L = ItemTexts(node).Select(Function(s) CInt(TextToDbl(s))).ToList
    End Sub

    Public Sub WriteBooleanListToXML(ByRef w As XmlWriter, ByVal ElementName As String, ByRef L As List(Of Boolean), ByVal ID As String)
        Dim A() As Boolean = Nothing
        If L IsNot Nothing Then A = L.ToArray
        WriteBooleanArrayToXM(w, ElementName, A, ID)
    End Sub

    Public Sub ReadBooleanListFromXML(ByRef node As XmlNode, ByRef L As List(Of Boolean))
        L = ItemTexts(node).Select(Function(s) CBool(s)).ToList
    End Sub

    Public Sub WriteStringListToXML(ByRef w As XmlWriter, ByVal ElementName As String, ByRef L As List(Of String), ByVal ID As String)
        StartElement(w, ElementName, ID)
        If L IsNot Nothing Then
            For Each v As String In L
                ' A Nothing entry is written as an empty string, so it reads back as "" and not as
                ' Nothing.
                w.WriteElementString(ITEM, If(v, ""))
            Next
        End If
        w.WriteEndElement()
    End Sub

    Public Sub ReadStringListFromXML(ByRef node As XmlNode, ByRef L As List(Of String))
        ' The list returned by ItemTexts is taken as it is, with entries in document order.
        L = ItemTexts(node)
    End Sub
#End Region

#Region "Points and nodes"
    Private Sub WriteDpoint(ByRef w As XmlWriter, ByRef P As Dpoint)
        ' Each point is its own element named P with X and Y children, which ReadDpoints matches
        ' by name.
        w.WriteStartElement("P")
        w.WriteElementString("X", DblToText(P.X))
        w.WriteElementString("Y", DblToText(P.Y))
        w.WriteEndElement()
    End Sub

    Private Function ReadDpoints(ByRef node As XmlNode) As List(Of Dpoint)
        Dim R As New List(Of Dpoint)
        If node Is Nothing Then Return R
        For Each c As XmlNode In node.ChildNodes
            ' Children that are not elements named P are skipped, so other content in the element
            ' is ignored.
            If c.NodeType <> XmlNodeType.Element OrElse c.LocalName <> "P" Then Continue For
            Dim P As New Dpoint
            For Each v As XmlNode In c.ChildNodes
                Select Case v.LocalName
                    ' A point missing X or Y keeps the value a new Dpoint has for it. Unknown
                    ' children are ignored.
                    Case "X" : P.X = TextToDbl(v.InnerText)
                    Case "Y" : P.Y = TextToDbl(v.InnerText)
                End Select
            Next
            R.Add(P)
        Next
        Return R
    End Function

    Public Sub WriteDpointArrayToXML(ByRef w As XmlWriter, ByRef A() As Dpoint, ByVal ElementName As String, ByVal ID As String)
        StartElement(w, ElementName, ID)
        If A IsNot Nothing Then
            For i As Integer = 0 To A.GetUpperBound(0)
                WriteDpoint(w, A(i))
            Next
        End If
        w.WriteEndElement()
    End Sub

    Public Sub ReadDpointArrayFromXML(ByRef node As XmlNode, ByRef A() As Dpoint)
        Dim L As List(Of Dpoint) = ReadDpoints(node)
        ' No points read back as Nothing, the same rule the value arrays use.
        If L.Count = 0 Then A = Nothing Else A = L.ToArray
    End Sub

    Public Sub WriteDpointListToXML(ByRef w As XmlWriter, ByRef L As List(Of Dpoint), ByVal ElementName As String, ByVal ID As String)
        StartElement(w, ElementName, ID)
        If L IsNot Nothing Then
            For i As Integer = 0 To L.Count - 1
                WriteDpoint(w, L(i))
            Next
        End If
        w.WriteEndElement()
    End Sub

    Public Sub ReadDpointListFromXML(ByRef node As XmlNode, ByRef L As List(Of Dpoint))
        L = ReadDpoints(node)
    End Sub

    ''' <summary>Writes a plan node (name, index, X, Y, Z, surface flag) as element ElementName.</summary>
    Public Sub WriteNode3ToXML(ByRef w As XmlWriter, ByRef N As MOD_Draw2DPlan.NODE, ByVal ElementName As String, ByVal ID As String)
        StartElement(w, ElementName, ID)
        ' A Nothing name is written as an empty string and reads back as "".
        w.WriteElementString("Name", If(N.Name, ""))
        w.WriteElementString("Index", N.Index.ToString(CultureInfo.InvariantCulture))
        w.WriteElementString("X", DblToText(N.X))
        w.WriteElementString("Y", DblToText(N.Y))
        w.WriteElementString("Z", DblToText(N.Z))
        w.WriteElementString("IsSurface", CStr(N.IsSurface))
        w.WriteEndElement()
    End Sub

    ''' <summary>Reads into N the values of the node element; absent values keep theirs.</summary>
    Public Sub ReadNodeFromXML(ByRef node As XmlNode, ByRef N As MOD_Draw2DPlan.NODE)
        If node Is Nothing Then Exit Sub
        For Each c As XmlNode In node.ChildNodes
            Select Case c.LocalName
                Case "Name" : N.Name = c.InnerText
                ' Index goes through TextToDbl and CInt, so a fractional text is rounded half to
                ' even.
                Case "Index" : N.Index = CInt(TextToDbl(c.InnerText))
                Case "X" : N.X = TextToDbl(c.InnerText)
                Case "Y" : N.Y = TextToDbl(c.InnerText)
                Case "Z" : N.Z = TextToDbl(c.InnerText)
                Case "IsSurface" : N.IsSurface = CBool(c.InnerText)
            End Select
        Next
    End Sub

    Public Sub WriteNode3toXMLlist(ByRef w As XmlWriter, ByRef L As List(Of MOD_Draw2DPlan.NODE), ByVal ElementName As String, ByVal ID As String)
        StartElement(w, ElementName, ID)
        If L IsNot Nothing Then
            For i As Integer = 0 To L.Count - 1
                ' Each node is written as a Node element with its list position as ID.
                ' ReadNode3toXMLlist does not check the element name.
                WriteNode3ToXML(w, L(i), "Node", CStr(i))
            Next
        End If
        w.WriteEndElement()
    End Sub

    ''' <summary>L becomes a new list of the nodes among the given child nodes of a node-list element.</summary>
    Public Sub ReadNode3toXMLlist(ByRef nodes As XmlNodeList, ByRef L As List(Of MOD_Draw2DPlan.NODE))
        ' L is replaced by a new list, even when nodes is Nothing. Every element in nodes becomes
        ' one NODE, whatever its name.
        L = New List(Of MOD_Draw2DPlan.NODE)
        If nodes Is Nothing Then Exit Sub
        For Each c As XmlNode In nodes
            If c.NodeType <> XmlNodeType.Element Then Continue For
            Dim N As New MOD_Draw2DPlan.NODE
            ReadNodeFromXML(c, N)
            L.Add(N)
        Next
    End Sub

    ''' <summary>Writes the Node3D array; an item that is Nothing is written as an empty element.</summary>
    Public Sub WriteNode3DarrayToXML(ByRef w As XmlWriter, ByRef A() As MOD_RC_Slab.Node3D, ByVal ElementName As String, ByVal ID As String)
        StartElement(w, ElementName, ID)
        If A IsNot Nothing Then
            For i As Integer = 0 To A.GetUpperBound(0)
                w.WriteStartElement("Node3D")
                ' An item that is Nothing still gets an empty Node3D element, so later items keep
                ' their positions when read back.
                If A(i) IsNot Nothing Then
                    w.WriteElementString("Name", If(A(i).Name, ""))
                    w.WriteElementString("X", DblToText(A(i).X))
                    w.WriteElementString("Y", DblToText(A(i).Y))
                    w.WriteElementString("Z", DblToText(A(i).Z))
                End If
                w.WriteEndElement()
            Next
        End If
        w.WriteEndElement()
    End Sub

    Public Sub ReadNode3DarrayFromXML(ByRef node As XmlNode, ByRef A() As MOD_RC_Slab.Node3D)
        Dim L As New List(Of MOD_RC_Slab.Node3D)
        If node IsNot Nothing Then
            For Each c As XmlNode In node.ChildNodes
                If c.NodeType <> XmlNodeType.Element OrElse c.LocalName <> "Node3D" Then Continue For
                ' An element with no child nodes becomes Nothing in the array. A stored node
                ' always has Name, X, Y and Z children, so it cannot be confused with one, even
                ' with an empty name.
                If Not c.HasChildNodes Then L.Add(Nothing) : Continue For
                Dim N As New MOD_RC_Slab.Node3D
                For Each v As XmlNode In c.ChildNodes
                    Select Case v.LocalName
                        Case "Name" : N.Name = v.InnerText
                        Case "X" : N.X = TextToDbl(v.InnerText)
                        Case "Y" : N.Y = TextToDbl(v.InnerText)
                        Case "Z" : N.Z = TextToDbl(v.InnerText)
                    End Select
                Next
                L.Add(N)
            Next
        End If
        ' An element with no Node3D children reads back as Nothing.
        If L.Count = 0 Then A = Nothing Else A = L.ToArray
    End Sub
#End Region

#Region "Records"
    ''' <summary>Writes the envelope's elevations Y and pressures P as element ElementName.</summary>
    Public Sub WriteCustomPressureEnvelopeToXML(ByRef w As XmlWriter, ByVal ElementName As String, ByRef E As CustomPressureEnvelope, ByVal ID As String)
        StartElement(w, ElementName, ID)
        ' The two arrays are child elements named Y and P, the names ReadCustomPressureEnvelopeXML
        ' matches.
        WriteDoubleArrayToXM(w, "Y", E.Y, "Y")
        WriteDoubleArrayToXM(w, "P", E.P, "P")
        w.WriteEndElement()
    End Sub

    Public Sub ReadCustomPressureEnvelopeXML(ByRef node As XmlNode, ByRef E As CustomPressureEnvelope)
        If node Is Nothing Then Exit Sub
        ' A missing Y or P child leaves that array unchanged, while a present child with no items
        ' sets it to Nothing.
        For Each c As XmlNode In node.ChildNodes
            Select Case c.LocalName
                Case "Y" : ReadDoubleArrayFromXML(c, E.Y)
                Case "P" : ReadDoubleArrayFromXML(c, E.P)
            End Select
        Next
    End Sub

    ''' <summary>Writes the section's groundwater as element GroundWater (the name its readers look for).</summary>
    Public Sub WriteGroundWaterToXML(ByRef w As XmlWriter, ByRef GW As GroundWater, ByVal ID As String)
        StartElement(w, "GroundWater", ID)
        w.WriteElementString("g", DblToText(GW.g))
        ' CStr writes the flag as "True" or "False" for CBool on reading.
        w.WriteElementString("OptionDewaterOnBothSides", CStr(GW.OptionDewaterOnBothSides))
        w.WriteEndElement()
    End Sub

    Public Sub ReadGroundWaterXML(ByRef nodes As XmlNodeList, ByRef GW As GroundWater)
        If nodes Is Nothing Then Exit Sub
        ' The caller passes the child nodes of the GroundWater element. Names other than g and
        ' OptionDewaterOnBothSides are ignored.
        For Each c As XmlNode In nodes
            Select Case c.LocalName
                Case "g" : GW.g = TextToDbl(c.InnerText)
                Case "OptionDewaterOnBothSides" : GW.OptionDewaterOnBothSides = CBool(c.InnerText)
            End Select
        Next
    End Sub

    ''' <summary>Writes every public field of the steel beam that holds a number, flag, text or enumeration.</summary>
    Public Sub WriteSteelBeamToXML(ByRef BM As MOD_SteelBeams.SteelBeam, ByRef w As XmlWriter, ByVal ElementName As String, ByVal ID As String)
        StartElement(w, ElementName, ID)
        ' The fields are written by reflection, so a new simple public field is saved without any
        ' change here.
        WriteSimpleFields(w, BM)
        w.WriteEndElement()
    End Sub

    Public Sub SteelBeamToXML(ByRef w As XmlWriter, ByVal ElementName As String, ByRef BM As MOD_SteelBeams.SteelBeam, ByVal ID As String)
        ' The argument order differs from WriteSteelBeamToXML, and the output is the same.
        WriteSteelBeamToXML(BM, w, ElementName, ID)
    End Sub

    ''' <summary>Reads into BM the fields stored under the element; absent fields keep their values.</summary>
    Public Sub ReadSteelBeamFromXML(ByRef BM As MOD_SteelBeams.SteelBeam, ByRef node As XmlNode)
        If node Is Nothing Then Exit Sub
        ' ReadSimpleFields accepts only structures, so SteelBeam must be a Structure for this call
        ' to compile.
        ReadSimpleFields(BM, node)
    End Sub

    Public Sub WriteUserBeamToXML(ByRef w As XmlWriter, ByRef UB As UserBeam, ByVal ElementName As String, ByVal ID As Integer)
        ' The integer ID is written with CStr, and integers carry no culture-dependent separators.
        StartElement(w, ElementName, CStr(ID))
        WriteSimpleFields(w, UB)
        w.WriteEndElement()
    End Sub

    Private Function IsSimpleType(ByVal T As Type) As Boolean
        ' Primitive types include Boolean, Char, the integer types, Single and Double. Date is
        ' neither primitive nor listed, so Date fields are neither written nor read.
        Return T.IsPrimitive OrElse T.IsEnum OrElse T Is GetType(String) OrElse T Is GetType(Decimal)
    End Function

    Private Sub WriteSimpleFields(ByRef w As XmlWriter, ByVal Item As Object)
        If Item Is Nothing Then Exit Sub
        ' Only public instance fields are taken. Properties, private fields and nested records or
        ' arrays are left out.
        For Each F As Reflection.FieldInfo In Item.GetType.GetFields(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance)
            If Not IsSimpleType(F.FieldType) Then Continue For
            Dim V As Object = F.GetValue(Item)
            Dim T As String
            If V Is Nothing Then
                ' A Nothing string field is written as an empty element and reads back as "".
                T = ""
            ElseIf TypeOf V Is Double Then
                T = DblToText(CDbl(V))
            ElseIf TypeOf V Is Single Then
                T = CSng(V).ToString("R", CultureInfo.InvariantCulture)
            ElseIf F.FieldType.IsEnum Then
                ' Enumerations are written as their numeric value, for example "2", so renaming an
                ' enumeration member does not affect saved files.
                T = Convert.ToInt64(V).ToString(CultureInfo.InvariantCulture)
            Else
                T = Convert.ToString(V, CultureInfo.InvariantCulture)
            End If
            ' The element is named after the field, so renaming a field makes its saved value go
            ' unread, while the field keeps its current value.
            w.WriteElementString(F.Name, T)
        Next
    End Sub

    ''' <summary>
    ''' A conversion that throws stops the loop before Item is assigned, so the caller's structure
    ''' keeps all its old values, including fields already read.
    ''' </summary>
    Private Sub ReadSimpleFields(Of T As Structure)(ByRef Item As T, ByRef node As XmlNode)
        ' The boxed structure is written through a ValueType reference: handed on as Object it would be copied first.
        Dim O As ValueType = Item
        Dim TP As Type = O.GetType
        For Each c As XmlNode In node.ChildNodes
            If c.NodeType <> XmlNodeType.Element Then Continue For
            ' Elements with no matching public field, or whose field is not simple, are skipped,
            ' so a file with extra or missing fields still loads.
            Dim F As Reflection.FieldInfo = TP.GetField(c.LocalName, Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance)
            If F Is Nothing OrElse Not IsSimpleType(F.FieldType) Then Continue For
            Dim S As String = c.InnerText
            If F.FieldType Is GetType(String) Then
                F.SetValue(O, S)
            ElseIf F.FieldType Is GetType(Boolean) Then
                F.SetValue(O, CBool(S))
            ElseIf F.FieldType.IsEnum Then
                ' The number is passed to Enum.ToObject, so a value outside the defined members is
                ' stored without complaint.
                F.SetValue(O, [Enum].ToObject(F.FieldType, CLng(TextToDbl(S))))
            Else
                ' Numbers are parsed as Double first and then converted. For example, "7" gives
                ' 7.0 and then an Integer 7, and a Single written with "R" reads back to the same
                ' Single.
                F.SetValue(O, Convert.ChangeType(TextToDbl(S), F.FieldType, CultureInfo.InvariantCulture))
            End If
        Next
        ' Copying the boxed value back is what makes the fields set above reach the caller's
        ' structure.
        Item = DirectCast(O, T)
    End Sub
#End Region

End Module
