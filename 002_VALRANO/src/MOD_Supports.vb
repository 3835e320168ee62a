Imports System.Xml

''' <summary>
''' The supports of a design section (tiebacks, struts, rakers, slabs, fixed supports, springs):
''' position, section index, per-stage input and results, and the support checks.
''' </summary>
Module MOD_Supports

    ''' <summary>
    ''' Support.Type codes: 0 tieback, 1 strut, 2 raker (strut to an end block), 3 slab, 4 fixed
    ''' support, 5 spring, 6 wale support. The other names are the spellings the drawing and
    ''' detection code use for the same codes (an anchor is a tieback, a prop a strut, a raker has
    ''' a fixed end, a slab is fixed to the wall); 7-9 are the access items the section view picks.
    ''' </summary>
    Public Enum SupportType
        Tieback = 0
        Strut = 1
        Raker = 2
        Slab = 3
        FixedSupport = 4
        Spring = 5
        WALE = 6
        Anchor = 0
        anchored = 0
        Anchor_Isolated = 0
        prop = 1
        fixedEnd = 2
        fixedWall = 3
        Stair = 7
        FootBridge = 8
        Bearding = 9
    End Enum

    ''' <summary>One support of a design section. Per-stage arrays run over stages 0..nStages.</summary>
    Public Class Support
        Public Tag As String = ""
        ''' <summary>0 tieback, 1 strut, 2 raker, 3 slab, 4 fixed, 5 spring (see SupportType).</summary>
        Public Type As Integer
        ''' <summary>Section index: into P3.Tiebacks, P3.Struts or P3.Slabs, by Type.</summary>
        Public Index As Integer
        Public StrutSectionType As Integer
        Public X As Double
        Public Z As Double
        ''' <summary>Inclination below the horizontal, degrees.</summary>
        Public Angle As Double
        ''' <summary>Angle in plan from the wall normal, degrees.</summary>
        Public AnglePlane As Double
        ''' <summary>Horizontal spacing of the supports.</summary>
        Public S As Double = 1.0#
        Public Lfree As Double
        Public Lfix As Double
        ''' <summary>Rod radius (section unit).</summary>
        Public Rfix As Double
        ''' <summary>Unbraced lengths, vertical and horizontal.</summary>
        Public LuV As Double
        Public LuH As Double
        Public UseCustomUnbraced As Boolean
        ''' <summary>Support stiffness (force / length / length); 0 = from the section.</summary>
        Public Kx As Double
        Public kT As Double
        Public Krot As Double
        Public Position As Integer
        Public WallIndex As Integer
        ''' <summary>Wall at the far end (-1 = none).</summary>
        Public WallIndexEnd As Integer = -1
        Public WaleBeamIndex As Integer = -1
        Public WaleBeamIndexEnd As Integer = -1
        Public IsConnectedToHeelBlock As Boolean
        Public HeelBlockConnectionIndex As Integer = -1
        Public IsPermanent As Boolean
        Public IsPile As Boolean
        Public IsSlave As Boolean
        Public IsHelicalAnchor As Boolean
        Public ShareReactionload As Boolean
        Public SharedSupportIndex As Integer = -1
        Public FEsimulateAsbase As Boolean
        ''' <summary>Thermal coefficient (share of the free thermal load that develops).</summary>
        Public BetaTemp As Double = 0.7
        ''' <summary>Percentage of the moment that is effective.</summary>
        Public MomentEffective As Double = 100.0#
        Public StiffAdjustPercent As Double = 100.0#
        Public MyPile As FootingPile
        Public MyPileRes As HelicalPileResults

        '---- per-stage input
        Public IsActive() As Boolean
        Public IsPrestressed() As Boolean
        Public Prestress() As Double
        Public IsFixedatWall() As Boolean
        Public IsFixedatEnd() As Boolean
        Public AutoLength() As Boolean
        Public Temperature() As Double
        Public ThermalE() As Double
        Public Pthermal() As Double
        Public PaccidentH() As Double
        Public PaccidentY() As Double
        Public wL() As Double
        Public TreatSlabAsPlug() As Boolean
        Public uBottom() As Double

        '---- per-stage results
        Public Fx() As Double
        Public FxST() As Double
        Public FxEND() As Double
        Public FxBasic() As Double
        Public Flat() As Double
        Public M() As Double
        Public Pult() As Double
        Public Pall() As Double
        Public PultSTR() As Double
        Public PallSTR() As Double
        Public PultGEO() As Double
        Public PallGEO() As Double
        Public StressCheck() As Double
        Public StressCheckSTR() As Double
        Public StressCheckGEO() As Double
        Public ResultsExist() As Boolean
        Public MyXML() As MyXML_Result
        Public FEMres() As supportElement_FEMresults

        '---- envelopes over the stages
        Public Rmax As Double
        Public Rmin As Double
        Public StressCheckMax As Double
        Public StressCheckMaxSTR As Double
        Public StressCheckMaxGEO As Double
        Public StressCheckMaxSTRGlobal As Double
        Public StressCheckMaxGEOGlobal As Double
        Public iSTmaxCHK As Integer
        Public iSTmaxSTR As Integer
        Public iSTmaxGEO As Integer

        ''' <summary>Names of the per-stage arrays (input first, then results).</summary>
        Friend Shared ReadOnly StageArrays() As String = {"IsActive", "IsPrestressed", "Prestress", "IsFixedatWall", "IsFixedatEnd", "AutoLength",
            "Temperature", "ThermalE", "Pthermal", "PaccidentH", "PaccidentY", "wL", "TreatSlabAsPlug", "uBottom",
            "Fx", "FxST", "FxEND", "FxBasic", "Flat", "M", "Pult", "Pall", "PultSTR", "PallSTR", "PultGEO", "PallGEO",
            "StressCheck", "StressCheckSTR", "StressCheckGEO", "ResultsExist", "MyXML", "FEMres"}

        Private Shared Function StageFields() As List(Of Reflection.FieldInfo)
            Dim L As New List(Of Reflection.FieldInfo)
            For Each Nm As String In StageArrays
                L.Add(GetType(Support).GetField(Nm))
            Next
            Return L
        End Function

        ''' <summary>
        ''' Sizes every per-stage array to stages 0..NewStage (NewStage is the index of the added
        ''' stage). The new stages take the input of the last old stage; results start empty.
        ''' </summary>
        Public Sub AddStage(ByVal NewStage As Integer)
            Dim nInput As Integer = Array.IndexOf(StageArrays, "Fx")
            Dim k As Integer = 0
            For Each F As Reflection.FieldInfo In StageFields()
                Dim A As Array = CType(F.GetValue(Me), Array)
                Dim Old As Integer = If(A Is Nothing, -1, A.GetUpperBound(0))
                If Old >= NewStage Then k += 1 : Continue For
                Dim B As Array = Array.CreateInstance(F.FieldType.GetElementType(), NewStage + 1)
                If A IsNot Nothing Then Array.Copy(A, B, A.Length)
                If k < nInput AndAlso Old >= 0 Then
                    For i As Integer = Old + 1 To NewStage
                        B.SetValue(A.GetValue(Old), i)
                    Next
                End If
                F.SetValue(Me, B)
                k += 1
            Next
        End Sub

        ''' <summary>Copies the per-stage input and results of stage N1 into stage N2.</summary>
        Public Sub CopyStage(ByVal N1 As Integer, ByVal N2 As Integer)
            For Each F As Reflection.FieldInfo In StageFields()
                Dim A As Array = CType(F.GetValue(Me), Array)
                If A Is Nothing Then Continue For
                If N1 < 0 OrElse N1 > A.GetUpperBound(0) OrElse N2 < 0 OrElse N2 > A.GetUpperBound(0) Then Continue For
                A.SetValue(A.GetValue(N1), N2)
            Next
        End Sub

        ''' <summary>Removes stage MyN from every per-stage array (the later stages move one down).</summary>
        Public Sub DeleteStage(ByVal MyN As Integer, ByVal nST As Integer)
            For Each F As Reflection.FieldInfo In StageFields()
                Dim A As Array = CType(F.GetValue(Me), Array)
                If A Is Nothing OrElse MyN < 0 OrElse MyN > A.GetUpperBound(0) OrElse A.Length < 2 Then Continue For
                Dim B As Array = Array.CreateInstance(F.FieldType.GetElementType(), A.Length - 1)
                If MyN > 0 Then Array.Copy(A, 0, B, 0, MyN)
                If MyN < A.GetUpperBound(0) Then Array.Copy(A, MyN + 1, B, MyN, A.Length - MyN - 1)
                F.SetValue(Me, B)
            Next
        End Sub

        ''' <summary>The first stage in which the support is active (-1 when never).</summary>
        Public Function ReturnInstallationStage() As Integer
            If IsActive Is Nothing Then Return -1
            For i As Integer = 0 To IsActive.GetUpperBound(0)
                If IsActive(i) Then Return i
            Next
            Return -1
        End Function

        Public Sub WriteToXML(ByRef wn As XmlWriter, ByVal GENNAME As String, ByVal ID As String)
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", ID)
            XmlWriteFields(wn, Me)
            wn.WriteEndElement()
        End Sub

        Public Sub ReadXML(ByRef wn As XmlNodeList)
            XmlReadFields(wn, Me)
        End Sub
    End Class

    ''' <summary>The support calculations that work on one or all supports of a section.</summary>
    Public Class Support_New

        ''' <summary>
        ''' For a section of shape type 3 (a round shaft) the supports act as a ring: their
        ''' reactions are the ring force, so each reaction is taken at its in-plane component
        ''' (the part across the wall, Fx * cos(AnglePlane)).
        ''' </summary>
        Public Sub AdjustReactionForOutOfPlane(ByRef SP As List(Of Support))
            Throw New NotImplementedException
        End Sub

        ''' <summary>Adds the thermal load of each active strut in stage MyN to its reaction.</summary>
        Public Sub PassThermalLoadsToSupports(ByRef SP As List(Of Support), ByVal MyN As Integer, ByRef P3 As Project3D_Deep)
            Throw New NotImplementedException
        End Sub

        Public Sub PassThermalLoadsToSupportsAllStages(ByRef SP As List(Of Support), ByVal AddToReactions As Boolean, ByRef P3 As Project3D_Deep)
            Throw New NotImplementedException
        End Sub

        Public Sub PerformStrutSTRchecks(ByRef MySupport As Support, ByVal MyN As Integer, ByVal MyIndex As Integer, ByRef DS As DesignSection, ByVal UseDA_FS_STR As Boolean, ByVal MyDesignApproachFSTR As Double, ByRef P3 As Project3D_Deep)
            Throw New NotImplementedException
        End Sub

        Public Sub PerformStrutSTRchecks(ByRef MySupport As Support, ByVal MyN As Integer, ByVal MyIndex As Integer, ByRef DS As DesignSection, ByVal UseDA_FS_STR As Boolean, ByVal MyDesignApproachFSTR As Double, ByRef BeamChecks As List(Of Beam_Check), ByRef MyLoads As List(Of BeamLoad), ByRef P3 As Project3D_Deep)
            Throw New NotImplementedException
        End Sub

        Public Sub PerformTiebackChecks(ByRef MySupport As Support, ByVal MyIndex As Integer, ByVal MyN As Integer, ByRef DS As DesignSection, ByVal RfR As Double, ByRef ML As General_SoilCode, ByVal OptIsDesign As Boolean,
                                        ByVal FreeFac_A As Double, ByVal RstR As Double, ByVal FusLK As Double, ByRef MyWall As WallInstance, ByRef MySoils() As Soil, ByRef MyB As Boring,
                                        ByVal UseCustomLineMode As Boolean, ByRef FS_UseWalls As String, ByRef mREP As String, ByRef MyString As String, ByRef P3 As Project3D_Deep)
            Throw New NotImplementedException
        End Sub
    End Class

    ''' <summary>Keeps the wall indexes of the supports within walls 0..nWalls.</summary>
    Public Sub Check_Support_WallIndexes(ByRef SP As List(Of Support), ByVal nWalls As Integer)
        If SP Is Nothing Then Exit Sub
        For Each S As Support In SP
            If S.WallIndex < 0 Then S.WallIndex = 0
            If S.WallIndex > nWalls Then S.WallIndex = nWalls
            If S.WallIndexEnd > nWalls Then S.WallIndexEnd = -1
        Next
    End Sub

    Public Function SlabSupportVerticalReaction(ByRef SP As Support, ByVal MyN As Integer, ByVal FacDead As Double, ByVal FacLive As Double, ByRef MyI As ProjectInformation, ByRef Slabs() As ConcreteSection, ByRef Concrete() As StructuralMaterial) As Double
        Throw New NotImplementedException
    End Function

    Public Function SlabSupportVerticalReaction(ByRef SP As Support, ByVal MyN As Integer, ByVal FacDead As Double, ByVal FacLive As Double, ByRef MyI As ProjectInformation, ByVal Fup As Double, ByRef P3 As Project3D_Deep) As Double
        Return SlabSupportVerticalReaction(SP, MyN, FacDead, FacLive, MyI, P3.Slabs, P3.Concrete) / If(Fup > 0, Fup, 1.0#)
    End Function

#Region "XML of the public fields (numbers, flags, texts and their one-dimensional arrays)"
    Private Function IsSimple(ByVal T As Type) As Boolean
        Return T.IsPrimitive OrElse T.IsEnum OrElse T Is GetType(String) OrElse T Is GetType(Decimal)
    End Function

    Private Function ToText(ByVal V As Object) As String
        If V Is Nothing Then Return ""
        If TypeOf V Is Double Then Return CDbl(V).ToString("R", Globalization.CultureInfo.InvariantCulture)
        If TypeOf V Is Single Then Return CSng(V).ToString("R", Globalization.CultureInfo.InvariantCulture)
        If V.GetType.IsEnum Then Return Convert.ToInt64(V).ToString(Globalization.CultureInfo.InvariantCulture)
        Return Convert.ToString(V, Globalization.CultureInfo.InvariantCulture)
    End Function

    Private Function FromText(ByVal S As String, ByVal T As Type) As Object
        If T Is GetType(String) Then Return S
        If T Is GetType(Boolean) Then Return CBool(S)
        Dim D As Double
        If Not Double.TryParse(S, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, D) Then D = Val(S)
        If T.IsEnum Then Return [Enum].ToObject(T, CLng(D))
        Return Convert.ChangeType(D, T, Globalization.CultureInfo.InvariantCulture)
    End Function

    ''' <summary>Writes each public field of Item holding a number, flag, text or an array of them.</summary>
    Friend Sub XmlWriteFields(ByRef w As XmlWriter, ByVal Item As Object)
        If Item Is Nothing Then Exit Sub
        For Each F As Reflection.FieldInfo In Item.GetType.GetFields(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance)
            If F.IsInitOnly Then Continue For
            Dim V As Object = F.GetValue(Item)
            If IsSimple(F.FieldType) Then
                w.WriteElementString(F.Name, ToText(V))
            ElseIf F.FieldType.IsArray AndAlso F.FieldType.GetArrayRank = 1 AndAlso IsSimple(F.FieldType.GetElementType) Then
                If V Is Nothing Then Continue For
                w.WriteStartElement(F.Name)
                For Each E As Object In CType(V, Array)
                    w.WriteElementString("V", ToText(E))
                Next
                w.WriteEndElement()
            End If
        Next
    End Sub

    ''' <summary>Reads the fields written by XmlWriteFields into Item (a class); absent fields keep their values.</summary>
    Friend Sub XmlReadFields(ByRef nodes As XmlNodeList, ByVal Item As Object)
        If nodes Is Nothing OrElse Item Is Nothing Then Exit Sub
        Dim TP As Type = Item.GetType
        For Each c As XmlNode In nodes
            If c.NodeType <> XmlNodeType.Element Then Continue For
            Dim F As Reflection.FieldInfo = TP.GetField(c.LocalName, Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance)
            If F Is Nothing OrElse F.IsInitOnly Then Continue For
            If IsSimple(F.FieldType) Then
                F.SetValue(Item, FromText(c.InnerText, F.FieldType))
            ElseIf F.FieldType.IsArray AndAlso IsSimple(F.FieldType.GetElementType) Then
                Dim Items As New List(Of String)
                For Each e As XmlNode In c.ChildNodes
                    If e.NodeType = XmlNodeType.Element Then Items.Add(e.InnerText)
                Next
                Dim A As Array = Array.CreateInstance(F.FieldType.GetElementType, Items.Count)
                For i As Integer = 0 To Items.Count - 1
                    A.SetValue(FromText(Items(i), F.FieldType.GetElementType), i)
                Next
                F.SetValue(Item, A)
            End If
        Next
    End Sub

    ''' <summary>Same as XmlReadFields for a structure: the read copy is handed back.</summary>
    Friend Sub XmlReadFields(Of T As Structure)(ByRef nodes As XmlNodeList, ByRef Item As T)
        Dim Box As Object = Item
        XmlReadFields(nodes, Box)
        Item = CType(Box, T)
    End Sub
#End Region

End Module
