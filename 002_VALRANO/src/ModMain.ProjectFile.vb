Imports System.Xml
Imports System.Reflection
Imports System.Globalization

''' <summary>
''' The project file (File → Save, Save as, Open and Merge in the main window): one XML document
''' holding the whole project. Each part is written by its own writer (the project's counters and
''' settings, wall sections, waler sections, 3D perimeters, surfaces, wall perimeters, struts,
''' anchors, walers, gravity walls, surcharges, extruded structures; in each design section its
''' stages, supports, support elements, strip surcharges, soil zones, layer lines, soil equations
''' and warnings) and read back by its own reader. The classes without a writer of their own (the
''' design section's other members, soils, borings, materials, tieback and strut sections, the
''' project information ...) are written field by field through WriteFieldsToXML.
''' </summary>
Partial Module ModMain

    ''' <summary>File of the current project; empty until it is saved or opened.</summary>
    Public ProjectFileName As String = ""

    ' Project members written by the project's own WriteToXML or by the writers named in SaveProjectFile.
    Private ReadOnly ProjectOwnWriterFields() As String = {"DxLinkWrap", "DesignSections", "ConstructionEvents", "TopoOptions", "TopoPointConnectionConnectors",
        "BuildingDamageCostAnalysis", "BuildingDamageCostProfiles", "BuildingDamageSummary", "BuildingDamageSummaryStage", "BuildingDamageMaxForView",
        "TunnelCostOptions", "BasementWalls", "TunnelOffsetDX", "TunnelOffsetDL", "WallSections", "WaleSections", "Perimeters3D", "Surfaces3D",
        "WallPerimeters", "Struts3D", "Anchors3D", "WaleSegments", "RT_WallSections", "UniformAreaSurcharges", "Vehicles", "SurchargeGrids",
        "ExtrudedStructures"}
    ' Design-section members written by their own writers, and the FE model of the last run (rebuilt by the analysis).
    Private ReadOnly SectionOwnWriterFields() As String = {"Staging", "Supports", "SupportElements", "Surcharges", "SoilZones", "LayerLines",
        "Soil_Equation", "MyWarnings", "femInteractorSYS"}

    ''' <summary>Writes project P3 to FileName.</summary>
    Public Sub SaveProjectFile(ByRef P3 As MOD_3D_Project.Project3D_Deep, ByVal FileName As String)
        Using w As XmlWriter = XmlWriter.Create(FileName, New XmlWriterSettings With {.Indent = True})
            w.WriteStartDocument()
            w.WriteStartElement("VALRANO_Project")
            w.WriteAttributeString("Version", MyVersion.ToString(CultureInfo.InvariantCulture))
            P3.WriteToXML(w, "Project3D", "0")
            P3.WriteXMLresults3D(w, "0")
            MOD_Walls.Wall.WriteArrayToXML(w, P3.WallSections, "WallSections", "list")
            If P3.WaleSections IsNot Nothing Then MOD_Wales.WriteWaleSectionsToXML(w, P3.WaleSections, "WaleSections")
            MOD_Perimeters3D.Perimeter3D.WritePerimeters3Dtoxml(w, "Perimeters3D", "list", P3.Perimeters3D)
            MOD_Surfaces3D.Surface3D.WriteXMLlist(w, "Surfaces3D", P3.Surfaces3D)
            MOD_WallPerimeters.WallPerimeter.WriteXMLlist(w, "WallPerimeters", "list", P3.WallPerimeters, P3)
            MOD_Struts3D.Strut3DD.WriteXMLlist(w, "Struts3D", "list", P3.Struts3D)
            MOD_Anchors3D.Anchor3D.WriteXMLlist(w, "Anchors3D", "list", P3.Anchors3D)
            MOD_Wales3D.WaleSegment.WriteXMLlist(w, "WaleSegments", "list", P3.WaleSegments)
            MOD_RT_WALL.RT_Wall.WriteXMLlist(w, "RT_WallSections", P3.RT_WallSections)
            If P3.UniformAreaSurcharges IsNot Nothing Then MOD_Surcharges.UniformAreaSurcharge.WriteXMLarray(w, P3.UniformAreaSurcharges, "UniformAreaSurcharges", "list")
            If P3.Vehicles IsNot Nothing Then MOD_Surcharges.Vehicle.WriteXMLarray(w, P3.Vehicles, "Vehicles", "list")
            If P3.SurchargeGrids IsNot Nothing Then MOD_Surcharges.SurchargeGrid.WriteXMLarray(w, P3.SurchargeGrids, "SurchargeGrids", "list")
            MOD_ExtrudedStructure.ExtrudedStructure.SaveXMLlist(w, P3.ExtrudedStructures, "ExtrudedStructures")
            WriteFieldsToXML(w, "ProjectFields", P3, ProjectOwnWriterFields)
            MOD_SoilCodes.WriteGeneralSoilCodeArrayToXML(w, MOD_SoilCodes.UserSoilCodes, "UserSoilCodes")

            w.WriteStartElement("DesignSections")
            If P3.DesignSections IsNot Nothing Then
                For i As Integer = 0 To P3.DesignSections.GetUpperBound(0)
                    Dim DS As MOD_DesignSectionClass.DesignSection = P3.DesignSections(i)
                    w.WriteStartElement("DesignSection")
                    w.WriteAttributeString("ID", i)
                    MOD_StageHolders.StageHolder.WriteXMLlist(w, "Staging", DS.Staging)
                    w.WriteStartElement("Supports")
                    For j As Integer = 0 To DS.Supports.Count - 1
                        DS.Supports(j).WriteToXML(w, "Support", j)
                    Next
                    w.WriteEndElement()
                    SupportElement.WriteElementsToXML(w, DS.SupportElements, "SupportElements")
                    Surcharge.WriteXMLlist(w, "Surcharges", DS.Surcharges)
                    MOD_SoilZone.SoilZone.WriteXMLlist(w, "SoilZones", DS.SoilZones)
                    ModBorings.SurfaceLine.WriteListToXML(w, DS.LayerLines, "LayerLines", "list")
                    DS.Soil_Equation.WriteToXML(w, "Soil_Equation")
                    Warning.WriteXMLlist(w, DS.MyWarnings, "MyWarnings")
                    WriteFieldsToXML(w, "SectionFields", DS, SectionOwnWriterFields)
                    w.WriteEndElement()
                Next
            End If
            w.WriteEndElement()

            w.WriteEndElement()
            w.WriteEndDocument()
        End Using
    End Sub

    ''' <summary>Reads the project in FileName: a new project built the way it was saved.</summary>
    Public Function OpenProjectFile(ByVal FileName As String) As MOD_3D_Project.Project3D_Deep
        Dim Doc As New XmlDocument
        Doc.Load(FileName)
        Dim P3 As New MOD_3D_Project.Project3D_Deep
        Dim Root As XmlNode = Doc.DocumentElement
        ' The project's information (units) comes first: the other readers and the design sections' constructor use it.
        Dim PF As XmlNode = Root.Item("ProjectFields")
        If PF IsNot Nothing Then ReadFieldsFromXML(PF, P3)
        Dim Old As MOD_3D_Project.Project3D_Deep = MOD_3D_Project.Project3D
        MOD_3D_Project.Project3D = P3
        Try
            For Each X As XmlNode In Root.ChildNodes
                Select Case X.LocalName
                    Case "Project3D" : P3.ReadXML(X.ChildNodes)
                    Case "Results3D" : P3.ReadXMLresults3D(X.ChildNodes)
                    Case "WallSections" : MOD_Walls.Wall.ReadArrayFromXML(X, P3.WallSections)
                    Case "WaleSections" : MOD_Wales.ReadWaleSectionsToXML(X.ChildNodes, P3.WaleSections)
                    Case "Perimeters3D" : MOD_Perimeters3D.Perimeter3D.ReadPerimeters3Dxml(X.ChildNodes, P3.Perimeters3D)
                    Case "Surfaces3D" : MOD_Surfaces3D.Surface3D.ReadXMLlist(X.ChildNodes, P3.Surfaces3D)
                    Case "WallPerimeters" : MOD_WallPerimeters.WallPerimeter.ReadXMLlist(X.ChildNodes, P3.WallPerimeters, P3)
                    Case "Struts3D" : MOD_Struts3D.Strut3DD.ReadXMLlist(X.ChildNodes, P3.Struts3D)
                    Case "Anchors3D" : MOD_Anchors3D.Anchor3D.ReadXMLlist(X.ChildNodes, P3.Anchors3D)
                    Case "WaleSegments" : MOD_Wales3D.WaleSegment.ReadXMLlist(X.ChildNodes, P3.WaleSegments, P3)
                    Case "RT_WallSections" : MOD_RT_WALL.RT_Wall.ReadXMLlist(X.ChildNodes, P3.RT_WallSections)
                    Case "UniformAreaSurcharges" : MOD_Surcharges.UniformAreaSurcharge.ReadXMLarray(X.ChildNodes, P3.UniformAreaSurcharges)
                    Case "Vehicles" : MOD_Surcharges.Vehicle.ReadXMLarray(X.ChildNodes, P3.Vehicles)
                    Case "SurchargeGrids" : MOD_Surcharges.SurchargeGrid.ReadXMLarray(X.ChildNodes, P3.SurchargeGrids)
                    Case "ExtrudedStructures" : MOD_ExtrudedStructure.ExtrudedStructure.ReadXMLlist(X.ChildNodes, P3.ExtrudedStructures, P3.GeneralInfo)
                    Case "UserSoilCodes" : MOD_SoilCodes.ReadGeneralSoilCodeArrayXML(X, MOD_SoilCodes.UserSoilCodes)
                    Case "DesignSections"
                        Dim L As New List(Of MOD_DesignSectionClass.DesignSection)
                        For Each XD As XmlNode In X.ChildNodes
                            If XD.LocalName <> "DesignSection" Then Continue For
                            Dim DS As New MOD_DesignSectionClass.DesignSection
                            For Each XI As XmlNode In XD.ChildNodes
                                Select Case XI.LocalName
                                    Case "Staging" : MOD_StageHolders.StageHolder.ReadXMLlist(XI.ChildNodes, DS.Staging)
                                    Case "Supports"
                                        DS.Supports.Clear()
                                        For Each XS As XmlNode In XI.ChildNodes
                                            Dim SP As New MOD_Supports.Support
                                            SP.ReadXML(XS.ChildNodes)
                                            DS.Supports.Add(SP)
                                        Next
                                    Case "SupportElements" : SupportElement.ReadXMLlist(XI.ChildNodes, DS.SupportElements)
                                    Case "Surcharges" : Surcharge.ReadXMLlist(XI.ChildNodes, DS.Surcharges)
                                    Case "SoilZones" : MOD_SoilZone.SoilZone.ReadXMLlist(XI.ChildNodes, DS.SoilZones)
                                    Case "LayerLines" : ModBorings.SurfaceLine.ReadXMLlist(XI.ChildNodes, DS.LayerLines)
                                    Case "Soil_Equations" : DS.Soil_Equation.ReadXML(XI)
                                    Case "MyWarnings" : Warning.ReadXMLlist(XI.ChildNodes, DS.MyWarnings)
                                    Case "SectionFields" : ReadFieldsFromXML(XI, DS)
                                End Select
                            Next
                            L.Add(DS)
                        Next
                        P3.DesignSections = L.ToArray
                End Select
            Next
        Finally
            MOD_3D_Project.Project3D = Old
        End Try
        Return P3
    End Function

    '================ field-by-field writer for the classes that have none of their own

    ''' <summary>
    ''' Writes the public fields and auto-implemented properties of O (a class or structure of the
    ''' program), except those named in Skip, as child elements of element Name: numbers, text,
    ''' flags and enums as text (numbers in the invariant culture, doubles to the last digit),
    ''' arrays and lists as "i" items, other classes and structures field by field. An unset value
    ''' is written with nil="1".
    ''' </summary>
    Public Sub WriteFieldsToXML(ByRef w As XmlWriter, ByVal Name As String, ByVal O As Object, Optional ByVal Skip() As String = Nothing)
        w.WriteStartElement(Name)
        WriteFieldValues(w, O, Skip, New List(Of Object))
        w.WriteEndElement()
    End Sub

    ''' <summary>Sets the fields of O (a class) from element X as WriteFieldsToXML wrote them; fields absent from X keep their value.</summary>
    Public Sub ReadFieldsFromXML(ByVal X As XmlNode, ByVal O As Object)
        ReadXMLValue(X, O.GetType, O)
    End Sub

    ''' <summary>The field that holds member Name of T: a public field, or the hidden field of a public auto-implemented property.</summary>
    Private Function RecordField(ByVal T As Type, ByVal Name As String) As FieldInfo
        Dim F As FieldInfo = T.GetField(Name, BindingFlags.Public Or BindingFlags.Instance)
        If F Is Nothing Then
            F = T.GetField("_" & Name, BindingFlags.NonPublic Or BindingFlags.Instance)
            If F Is Nothing OrElse Not F.IsDefined(GetType(Runtime.CompilerServices.CompilerGeneratedAttribute), False) OrElse T.GetProperty(Name, BindingFlags.Public Or BindingFlags.Instance) Is Nothing Then Return Nothing
        End If
        If F.IsInitOnly Then Return Nothing
        Return F
    End Function

    Private Sub WriteFieldValues(ByRef w As XmlWriter, ByVal O As Object, ByVal Skip() As String, ByVal Parents As List(Of Object))
        Parents.Add(O)
        For Each F As FieldInfo In O.GetType.GetFields(BindingFlags.Public Or BindingFlags.NonPublic Or BindingFlags.Instance)
            Dim Name As String = If(F.IsPublic, F.Name, F.Name.Substring(1))
            If (Skip IsNot Nothing AndAlso Skip.Contains(Name)) OrElse RecordField(O.GetType, Name) IsNot F Then Continue For
            WriteXMLValue(w, Name, F.FieldType, F.GetValue(O), Parents)
        Next
        Parents.RemoveAt(Parents.Count - 1)
    End Sub

    Private Function IsPlainValue(ByVal T As Type) As Boolean
        Return T.IsPrimitive OrElse T.IsEnum OrElse T Is GetType(String) OrElse T Is GetType(Decimal) OrElse T Is GetType(Date) OrElse T Is GetType(Color)
    End Function

    ''' <summary>Classes and structures written field by field: the program's and its libraries', not the framework's (controls, images, streams ...).</summary>
    Private Function IsFieldRecord(ByVal T As Type) As Boolean
        If T.IsArray OrElse T.IsInterface OrElse T.IsPointer OrElse GetType([Delegate]).IsAssignableFrom(T) Then Return False
        If GetType(ComponentModel.Component).IsAssignableFrom(T) OrElse GetType(MarshalByRefObject).IsAssignableFrom(T) Then Return False
        Dim NS As String = If(T.Namespace, "")
        Return Not (NS = "System" OrElse NS.StartsWith("System.") OrElse NS.StartsWith("Microsoft.") OrElse NS.StartsWith("MathNet"))
    End Function

    Private Function ListItemType(ByVal T As Type) As Type
        If T.IsGenericType AndAlso T.GetGenericTypeDefinition Is GetType(List(Of )) Then Return T.GetGenericArguments(0)
        Return Nothing
    End Function

    Private Sub WriteXMLValue(ByRef w As XmlWriter, ByVal Name As String, ByVal T As Type, ByVal V As Object, ByVal Parents As List(Of Object))
        If V Is Nothing Then
            w.WriteStartElement(Name)
            w.WriteAttributeString("nil", "1")
            w.WriteEndElement()
            Exit Sub
        End If
        Dim VT As Type = V.GetType
        Dim IT As Type = ListItemType(VT)
        If Not (IsPlainValue(VT) OrElse VT.IsArray OrElse IT IsNot Nothing OrElse IsFieldRecord(VT)) Then Exit Sub
        If Not VT.IsValueType AndAlso Parents.Exists(Function(P) P Is V) Then Exit Sub ' a reference back to an enclosing object
        w.WriteStartElement(Name)
        If VT IsNot T Then w.WriteAttributeString("type", VT.AssemblyQualifiedName)
        If VT Is GetType(Double) Then
            w.WriteString(CDbl(V).ToString("R", CultureInfo.InvariantCulture))
        ElseIf VT Is GetType(Single) Then
            w.WriteString(CSng(V).ToString("R", CultureInfo.InvariantCulture))
        ElseIf VT Is GetType(Date) Then
            w.WriteString(CDate(V).ToString("o", CultureInfo.InvariantCulture))
        ElseIf VT Is GetType(Color) Then
            w.WriteString(CType(V, Color).ToArgb.ToString(CultureInfo.InvariantCulture))
        ElseIf IsPlainValue(VT) Then
            w.WriteString(Convert.ToString(V, CultureInfo.InvariantCulture))
        ElseIf VT.IsArray Then
            Dim A As Array = V
            Dim Dims(A.Rank - 1) As String
            For r As Integer = 0 To A.Rank - 1
                Dims(r) = A.GetLength(r)
            Next
            w.WriteAttributeString("dims", String.Join(",", Dims))
            Parents.Add(V)
            For Each E As Object In A ' row by row for a 2D array
                WriteXMLValue(w, "i", VT.GetElementType, E, Parents)
            Next
            Parents.RemoveAt(Parents.Count - 1)
        ElseIf IT IsNot Nothing Then
            Parents.Add(V)
            For Each E As Object In CType(V, IList)
                WriteXMLValue(w, "i", IT, E, Parents)
            Next
            Parents.RemoveAt(Parents.Count - 1)
        Else
            WriteFieldValues(w, V, Nothing, Parents)
        End If
        w.WriteEndElement()
    End Sub

    Private Function NewRecord(ByVal T As Type) As Object
        If T.IsValueType OrElse T.GetConstructor(Type.EmptyTypes) IsNot Nothing Then Return Activator.CreateInstance(T)
        Return Runtime.Serialization.FormatterServices.GetUninitializedObject(T)
    End Function

    ''' <summary>The value that element X holds, of type T; Cur is the field's value before, kept where X names no other.</summary>
    Private Function ReadXMLValue(ByVal X As XmlNode, ByVal T As Type, ByVal Cur As Object) As Object
        If X.Attributes("nil") IsNot Nothing Then Return Nothing
        If X.Attributes("type") IsNot Nothing Then
            Dim T2 As Type = Type.GetType(X.Attributes("type").Value)
            If T2 Is Nothing Then Return Cur
            T = T2
            If Cur IsNot Nothing AndAlso Cur.GetType IsNot T Then Cur = Nothing
        End If
        Dim S As String = X.InnerText
        If T.IsEnum Then Return [Enum].Parse(T, S)
        If T Is GetType(String) Then Return S
        If T Is GetType(Color) Then Return Color.FromArgb(Integer.Parse(S, CultureInfo.InvariantCulture))
        If T Is GetType(Date) Then Return Date.Parse(S, CultureInfo.InvariantCulture, DateTimeStyles.RoundtripKind)
        If IsPlainValue(T) Then Return Convert.ChangeType(S, T, CultureInfo.InvariantCulture)
        Dim Items As New List(Of XmlNode)
        For Each C As XmlNode In X.ChildNodes
            If C.NodeType = XmlNodeType.Element Then Items.Add(C)
        Next
        If T.IsArray Then
            Dim Dims() As Integer = Array.ConvertAll(X.Attributes("dims").Value.Split(","c), Function(D) Integer.Parse(D, CultureInfo.InvariantCulture))
            Dim A As Array = Array.CreateInstance(T.GetElementType, Dims)
            Dim Idx(Dims.Length - 1) As Integer
            For k As Integer = 0 To Items.Count - 1
                Dim r As Integer = k
                For d As Integer = Dims.Length - 1 To 0 Step -1
                    Idx(d) = r Mod Dims(d)
                    r \= Dims(d)
                Next
                A.SetValue(ReadXMLValue(Items(k), T.GetElementType, Nothing), Idx)
            Next
            Return A
        End If
        Dim IT As Type = ListItemType(T)
        If IT IsNot Nothing Then
            Dim L As IList = If(Cur, Activator.CreateInstance(T))
            L.Clear()
            For Each C As XmlNode In Items
                L.Add(ReadXMLValue(C, IT, Nothing))
            Next
            Return L
        End If
        If T.IsValueType Then
            ' Held as ValueType: Visual Basic copies a structure held As Object at each use, so its fields would be set on a copy.
            Dim B As ValueType = If(Cur, NewRecord(T))
            For Each C As XmlNode In Items
                Dim F As FieldInfo = RecordField(T, C.LocalName)
                If F IsNot Nothing Then F.SetValue(B, ReadXMLValue(C, F.FieldType, F.GetValue(B)))
            Next
            Return B
        End If
        Dim O As Object = If(Cur, NewRecord(T))
        For Each C As XmlNode In Items
            Dim F As FieldInfo = RecordField(T, C.LocalName)
            If F Is Nothing Then Continue For
            F.SetValue(O, ReadXMLValue(C, F.FieldType, F.GetValue(O)))
        Next
        Return O
    End Function

End Module
