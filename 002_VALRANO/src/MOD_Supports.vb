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
        ''' <summary>Struts and tiebacks that may carry tension (else a tension force is released).</summary>
        Public AllowTension As Boolean
        ''' <summary>Slab supports: vertical ends released, end reaction released.</summary>
        Public ReleaseSlabVerticalEnds As Boolean
        Public ReleaseEndReaction As Boolean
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

    ''' <summary>
    ''' The support calculations that work on one or all supports of a section: out-of-plane
    ''' reactions, thermal loads, and the structural and geotechnical checks of struts and tiebacks.
    ''' </summary>
    Public Class Support_New

        ''' <summary>
        ''' For a section of shape type 3 (a round shaft) the supports act as a ring: their
        ''' reactions are the ring force, so each reaction is taken at its in-plane component
        ''' (the part across the wall, Fx * cos(AnglePlane)).
        ''' </summary>
        Public Sub AdjustReactionForOutOfPlane(ByRef SP As List(Of Support))
            If SP Is Nothing Then Exit Sub
            For Each S As Support In SP
                Dim c As Double = Math.Abs(Math.Cos(S.AnglePlane * Math.PI / 180.0#))
                If c < 0.000001 OrElse c = 1.0# Then Continue For
                For Each A() As Double In {S.Fx, S.FxST, S.FxEND}
                    If A Is Nothing Then Continue For
                    For i As Integer = 0 To A.GetUpperBound(0)
                        A(i) /= c
                    Next
                Next
            Next
        End Sub

        ''' <summary>Adds the thermal load of each active strut in stage MyN to its reaction.</summary>
        Public Sub PassThermalLoadsToSupports(ByRef SP As List(Of Support), ByVal MyN As Integer, ByRef P3 As Project3D_Deep)
            If SP Is Nothing Then Exit Sub
            For Each S As Support In SP
                ThermalLoad(S, MyN, P3)
            Next
        End Sub

        Public Sub PassThermalLoadsToSupportsAllStages(ByRef SP As List(Of Support), ByVal AddToReactions As Boolean, ByRef P3 As Project3D_Deep)
            If SP Is Nothing Then Exit Sub
            For Each S As Support In SP
                If S.IsActive Is Nothing Then Continue For
                For i As Integer = 0 To S.IsActive.GetUpperBound(0)
                    ThermalLoad(S, i, P3)
                    If AddToReactions AndAlso S.Fx IsNot Nothing AndAlso i <= S.Fx.GetUpperBound(0) AndAlso S.Pthermal IsNot Nothing Then S.Fx(i) += S.Pthermal(i)
                Next
            Next
        End Sub

        Public Sub PerformStrutSTRchecks(ByRef MySupport As Support, ByVal MyN As Integer, ByVal MyIndex As Integer, ByRef DS As DesignSection, ByVal UseDA_FS_STR As Boolean, ByVal MyDesignApproachFSTR As Double, ByRef P3 As Project3D_Deep)
            Dim BC As Beam_Check = StrutBeamCheck(MySupport)
            Dim L As New BeamLoad
            L.P = Math.Abs(StageValue(MySupport.Fx, MyN))
            Dim wL As Double = StageValue(MySupport.wL, MyN)
            If wL > 0 Then L.Mx = wL * BC.Lx * BC.Lx / 8.0#
            PerformStrutSTRchecks(MySupport, MyN, MyIndex, DS, UseDA_FS_STR, MyDesignApproachFSTR, New List(Of Beam_Check) From {BC}, New List(Of BeamLoad) From {L}, P3)
        End Sub

        Public Sub PerformStrutSTRchecks(ByRef MySupport As Support, ByVal MyN As Integer, ByVal MyIndex As Integer, ByRef DS As DesignSection, ByVal UseDA_FS_STR As Boolean, ByVal MyDesignApproachFSTR As Double, ByRef BeamChecks As List(Of Beam_Check), ByRef MyLoads As List(Of BeamLoad), ByRef P3 As Project3D_Deep)
            If MySupport Is Nothing OrElse BeamChecks Is Nothing OrElse MyLoads Is Nothing Then Exit Sub
            EnsureStage(MySupport, MyN)
            Dim FS As Double = If(UseDA_FS_STR AndAlso MyDesignApproachFSTR > 0, MyDesignApproachFSTR, 1.0#)
            Dim MyI As ProjectInformation = DS.ProjectInfo
            Dim XML As MyXML_Result = Nothing
            If MySupport.MyXML IsNot Nothing AndAlso MyN <= MySupport.MyXML.GetUpperBound(0) Then XML = MySupport.MyXML(MyN)
            Dim PaU As Double = Double.MaxValue, PaA As Double = Double.MaxValue, ChkU As Double = 0, ChkA As Double = 0
            For k As Integer = 0 To Math.Min(BeamChecks.Count, MyLoads.Count) - 1
                Dim BU As Beam_Check = BeamChecks(k), BA As Beam_Check = BeamChecks(k)
                CheckStrutSection(MySupport, MyN, BU, MyLoads(k), SteelCodeAt(DS.MySupportSteelCodeULT), FS, DS, XML, P3)
                CheckStrutSection(MySupport, MyN, BA, MyLoads(k), SteelCodeAt(DS.MySupportSteelCodeALL), 1.0#, DS, Nothing, P3)
                BeamChecks(k) = BU
                PaU = Math.Min(PaU, BU.Pa) : PaA = Math.Min(PaA, BA.Pa)
                ChkU = Math.Max(ChkU, BU.StressCheck) : ChkA = Math.Max(ChkA, BA.StressCheck)
            Next
            If PaU = Double.MaxValue Then Exit Sub
            MySupport.PultSTR(MyN) = PaU : MySupport.Pult(MyN) = PaU
            MySupport.PallSTR(MyN) = PaA : MySupport.Pall(MyN) = PaA
            MySupport.StressCheckSTR(MyN) = Math.Round(Math.Max(ChkU, ChkA), 3)
            MySupport.StressCheck(MyN) = MySupport.StressCheckSTR(MyN)
            MySupport.ResultsExist(MyN) = True
        End Sub

        Public Sub PerformTiebackChecks(ByRef MySupport As Support, ByVal MyIndex As Integer, ByVal MyN As Integer, ByRef DS As DesignSection, ByVal RfR As Double, ByRef ML As General_SoilCode, ByVal OptIsDesign As Boolean,
                                        ByVal FreeFac_A As Double, ByVal RstR As Double, ByVal FusLK As Double, ByRef MyWall As WallInstance, ByRef MySoils() As Soil, ByRef MyB As Boring,
                                        ByVal UseCustomLineMode As Boolean, ByRef FS_UseWalls As String, ByRef mREP As String, ByRef MyString As String, ByRef P3 As Project3D_Deep)
            If MySupport Is Nothing OrElse P3.Tiebacks Is Nothing OrElse MySupport.Index < 0 OrElse MySupport.Index > P3.Tiebacks.GetUpperBound(0) Then Exit Sub
            EnsureStage(MySupport, MyN)
            Dim MyI As ProjectInformation = DS.ProjectInfo
            Dim TB As MOD_Tiebacks.Tieback = P3.Tiebacks(MySupport.Index)
            Dim iSt As Integer = Math.Max(0, Math.Min(MyN, DS.GetNumberOfStages))
            ' structural: tendon capacity with the ultimate code factor over the soil-code steel
            ' factor, and the allowable capacity with the tieback's allowable fraction
            Dim Fult As Double = MOD_Tiebacks.TiebackFmax(TB, MyI, SteelCodeAt(DS.MySupportSteelCodeULT).Rtb) / If(RstR > 0, RstR, 1.0#)
            Dim Fall As Double = MOD_Tiebacks.TiebackFmax(TB, MyI, If(TB.AllSTR > 0, TB.AllSTR, SteelCodeAt(DS.MySupportSteelCodeALL).Rtb))
            ' geotechnical: the user capacities, else the pull-out resistance over the fixed length
            ' divided by the skin and soil-code factors (ultimate) and by FSgeo (allowable)
            Dim Gult As Double, Gall As Double
            If TB.UserGeoCap Then
                Gult = TB.FmaxGEO : Gall = TB.FallGEO
            Else
                Dim W As Integer = Math.Max(0, Math.Min(MySupport.WallIndex, DS.GetNumberOfWalls))
                Dim St As Stage = DS.Staging(0).S(iSt)
                Dim Echo As String = ""
                Dim Capg As Double = 0
                Try
                    Capg = MOD_DeepCalculator.Tieback_CAPG(iSt, MySupport, St, St.Water, MyWall, MyB, 20, MyI.UnitSystem, MySoils, ML, DS, False, TB, UseCustomLineMode, False, Echo, DS.Staging(W).Wres, P3)
                Catch ex As Exception
                    Capg = 0
                End Try
                Gult = Capg / (If(RfR > 0, RfR, 1.0#) * If(FusLK > 0, FusLK, 1.0#))
                Gall = Capg / If(TB.FSgeo > 0, TB.FSgeo, 1.0#)
            End If
            MySupport.PultSTR(MyN) = Fult : MySupport.PallSTR(MyN) = Fall
            MySupport.PultGEO(MyN) = Gult : MySupport.PallGEO(MyN) = Gall
            MySupport.Pult(MyN) = Math.Min(Fult, If(Gult > 0, Gult, Fult))
            MySupport.Pall(MyN) = Math.Min(Fall, If(Gall > 0, Gall, Fall))
            Dim F As Double = Math.Abs(StageValue(MySupport.Fx, MyN)) * If(FreeFac_A > 0, FreeFac_A, 1.0#)
            Dim Cs As Double = If(Fall > 0, F / Fall, 0), Cg As Double = If(Gall > 0, F / Gall, 0)
            MySupport.StressCheckSTR(MyN) = Math.Round(Cs, 3)
            MySupport.StressCheckGEO(MyN) = Math.Round(Cg, 3)
            MySupport.StressCheck(MyN) = Math.Round(Math.Max(Cs, Cg), 3)
            MySupport.ResultsExist(MyN) = True
            Dim Line As String = "Tieback " & TB.Name & ", stage " & MyN & ": F= " & Math.Round(F, MyI.RoundF) & MyI.UnitF & "·" & MyI.UnitL &
                                 ", structural capacity " & Math.Round(Fall, MyI.RoundF) & " (check " & Math.Round(Cs, 3) & "), geotechnical capacity " & Math.Round(Gall, MyI.RoundF) & " (check " & Math.Round(Cg, 3) & ")"
            MyString &= Line & vbCrLf
            If MySupport.MyXML IsNot Nothing AndAlso MyN <= MySupport.MyXML.GetUpperBound(0) AndAlso MySupport.MyXML(MyN) IsNot Nothing Then MySupport.MyXML(MyN).Add_SimpleText(Line)
        End Sub

        Private Shared Function StageValue(ByVal A() As Double, ByVal MyN As Integer) As Double
            If A Is Nothing OrElse A.Length = 0 Then Return 0
            Return A(Math.Max(0, Math.Min(MyN, A.GetUpperBound(0))))
        End Function

        ''' <summary>The result arrays reach stage MyN.</summary>
        Private Shared Sub EnsureStage(ByRef S As Support, ByVal MyN As Integer)
            For Each Nm As String In {"Pult", "Pall", "PultSTR", "PallSTR", "PultGEO", "PallGEO", "StressCheck", "StressCheckSTR", "StressCheckGEO", "ResultsExist", "Pthermal"}
                Dim F As Reflection.FieldInfo = GetType(Support).GetField(Nm)
                Dim A As Array = CType(F.GetValue(S), Array)
                If A IsNot Nothing AndAlso A.GetUpperBound(0) >= MyN Then Continue For
                Dim B As Array = Array.CreateInstance(F.FieldType.GetElementType, MyN + 1)
                If A IsNot Nothing Then Array.Copy(A, B, A.Length)
                F.SetValue(S, B)
            Next
        End Sub

        ''' <summary>Unbraced lengths of a strut: its free length, or the custom vertical / horizontal ones.</summary>
        Private Shared Function StrutBeamCheck(ByRef S As Support) As Beam_Check
            Dim BC As Beam_Check
            BC.Kx = 1 : BC.Ky = 1 : BC.Cb = 1 : BC.CmX = 1 : BC.CmY = 1
            BC.Lx = S.Lfree : BC.Ly = S.Lfree : BC.Lb = S.Lfree : BC.Ltotal = S.Lfree
            If S.UseCustomUnbraced Then
                If S.LuV > 0 Then BC.Lx = S.LuV
                If S.LuH > 0 Then BC.Ly = S.LuH
                BC.Lb = Math.Min(BC.Lx, BC.Ly)
            End If
            BC.AnA = S.Angle : BC.UseAngleA = True : BC.IncludeWeight = True
            Return BC
        End Function

        ''' <summary>
        ''' Checks the section of a strut support (StrutSectionType 0 steel strut, 1 hydraulic strut,
        ''' 2 timber) under L times FS with steel code C (timber: the section's timber code).
        ''' </summary>
        Private Shared Sub CheckStrutSection(ByRef S As Support, ByVal MyN As Integer, ByRef BC As Beam_Check, ByVal L As BeamLoad, ByRef C As Steel_Code, ByVal FS As Double, ByRef DS As DesignSection, ByRef XML As MyXML_Result, ByRef P3 As Project3D_Deep)
            Dim MyI As ProjectInformation = DS.ProjectInfo
            Dim LL As String = ""
            Select Case S.StrutSectionType
                Case 1
                    If S.Index < 0 OrElse S.Index >= P3.HydraulicStruts.Count Then Exit Sub
                    MOD_SteelBeams.Check_Steel_Strut(MyN, BC, L, S, P3.HydraulicStruts(S.Index).MainStrutSection, C, False, False, LL, MyI.UnitSystem, 0, MyI, C.IsService, DS, XML, XML Is Nothing, FS)
                Case 2
                    If S.Index < 0 OrElse S.Index >= P3.TimberStrutSections.Count Then Exit Sub
                    Dim T As MOD_TimberSections.TimberSection = P3.TimberStrutSections(S.Index)
                    If P3.Timber Is Nothing OrElse T.TimbMatIndex < 0 OrElse T.TimbMatIndex > P3.Timber.GetUpperBound(0) Then Exit Sub
                    Dim TC As MOD_TimberDesign.TimberDesignCode = MOD_TimberDesign.TimberCodes(Math.Max(0, Math.Min(DS.TimberCodeIndex, MOD_TimberDesign.TimberCodes.Count - 1)))
                    L.P *= FS : L.Mx *= FS
                    Dim Comp As Boolean = True, Temp As Boolean = Not S.IsPermanent
                    Dim TD As New MOD_TimberDesign.TimberPileSTRdesign
                    TD.AnalyzePost(T, L, BC, MyI, P3.Timber(T.TimbMatIndex), TC, Comp, Temp)
                Case Else
                    If P3.Struts Is Nothing OrElse S.Index < 0 OrElse S.Index > P3.Struts.GetUpperBound(0) Then Exit Sub
                    Dim ST As MOD_Struts.Strut = P3.Struts(S.Index)
                    If P3.Steel IsNot Nothing AndAlso ST.SteelMatIndex >= 0 AndAlso ST.SteelMatIndex <= P3.Steel.GetUpperBound(0) Then
                        If ST.BM.E <= 0 Then ST.BM.E = P3.Steel(ST.SteelMatIndex).E
                        If ST.BM.Fy <= 0 AndAlso P3.Steel(ST.SteelMatIndex).Ft IsNot Nothing AndAlso P3.Steel(ST.SteelMatIndex).Ft.Length > 0 Then ST.BM.Fy = P3.Steel(ST.SteelMatIndex).Ft(0)
                    End If
                    MOD_SteelBeams.Check_Steel_Strut(MyN, BC, L, S, ST, C, False, False, LL, MyI.UnitSystem, 0, MyI, C.IsService, DS, XML, XML Is Nothing, FS)
            End Select
        End Sub

        ''' <summary>
        ''' Thermal load of a strut (types 1, 2) in stage MyN: BetaTemp · α · ΔT · E · A (both
        ''' members of a double strut), ΔT = Temperature(MyN) from the installation, α = ThermalE(MyN)
        ''' when given, else steel's 6.5e-6 /°F (US) or 1.2e-5 /°C.
        ''' </summary>
        Private Shared Sub ThermalLoad(ByRef S As Support, ByVal MyN As Integer, ByRef P3 As Project3D_Deep)
            If S Is Nothing OrElse S.IsActive Is Nothing OrElse MyN < 0 Then Exit Sub
            EnsureStage(S, MyN)
            S.Pthermal(MyN) = 0
            If S.Type <> SupportType.Strut AndAlso S.Type <> SupportType.Raker Then Exit Sub
            If MyN > S.IsActive.GetUpperBound(0) OrElse Not S.IsActive(MyN) Then Exit Sub
            If P3.Struts Is Nothing OrElse S.Index < 0 OrElse S.Index > P3.Struts.GetUpperBound(0) Then Exit Sub
            Dim dT As Double = StageValue(S.Temperature, MyN)
            Dim iInst As Integer = S.ReturnInstallationStage()
            If iInst >= 0 AndAlso iInst <> MyN Then dT -= StageValue(S.Temperature, iInst)
            If dT = 0 Then Exit Sub
            Dim MyI As ProjectInformation = P3.GeneralInfo
            Dim alpha As Double = StageValue(S.ThermalE, MyN)
            If alpha <= 0 Then alpha = If(MyI.UnitSystem = eUNIT_SYSTEM.US, 0.0000065, 0.000012)
            Dim ST As MOD_Struts.Strut = P3.Struts(S.Index)
            Dim E As Double = ST.BM.E
            If E <= 0 AndAlso P3.Steel IsNot Nothing AndAlso ST.SteelMatIndex >= 0 AndAlso ST.SteelMatIndex <= P3.Steel.GetUpperBound(0) Then E = P3.Steel(ST.SteelMatIndex).E
            S.Pthermal(MyN) = S.BetaTemp * alpha * dT * E * ST.BM.A * MyI.ConvFY * If(ST.IsDoubleMember, 2.0#, 1.0#)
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
        If SP Is Nothing OrElse Slabs Is Nothing OrElse SP.Index < 0 OrElse SP.Index > Slabs.GetUpperBound(0) Then Return 0
        Dim SL As ConcreteSection = Slabs(SP.Index)
        Dim g As Double = 0
        If Concrete IsNot Nothing AndAlso SL.ConcMatIndex >= 0 AndAlso SL.ConcMatIndex <= Concrete.GetUpperBound(0) Then g = Concrete(SL.ConcMatIndex).g
        Dim wDead As Double = SL.H * MyI.ConvDX * g * MyI.ConvG
        Dim wLive As Double = 0
        If SP.wL IsNot Nothing AndAlso SP.wL.Length > 0 Then wLive = SP.wL(Math.Max(0, Math.Min(MyN, SP.wL.GetUpperBound(0))))
        Return (FacDead * wDead + FacLive * wLive) * SP.Lfree / 2.0# * SP.S
    End Function

    Public Function SlabSupportVerticalReaction(ByRef SP As Support, ByVal MyN As Integer, ByVal FacDead As Double, ByVal FacLive As Double, ByRef MyI As ProjectInformation, ByVal Fup As Double, ByRef P3 As Project3D_Deep) As Double
        Dim R As Double = SlabSupportVerticalReaction(SP, MyN, FacDead, FacLive, MyI, P3.Slabs, P3.Concrete)
        ' a base slab (plug) is pushed up by the water under it: u · half the span · spacing, times Fup
        Dim IsBase As Boolean = SP.FEsimulateAsbase
        If SP.TreatSlabAsPlug IsNot Nothing AndAlso SP.TreatSlabAsPlug.Length > 0 Then IsBase = IsBase OrElse SP.TreatSlabAsPlug(Math.Max(0, Math.Min(MyN, SP.TreatSlabAsPlug.GetUpperBound(0))))
        If Not IsBase OrElse P3.DesignSections Is Nothing OrElse P3.DesignSections.Length = 0 OrElse P3.Slabs Is Nothing OrElse SP.Index < 0 OrElse SP.Index > P3.Slabs.GetUpperBound(0) Then Return R
        Dim DS As DesignSection = P3.DesignSections(0)
        Dim iSt As Integer = Math.Max(0, Math.Min(MyN, DS.GetNumberOfStages))
        Dim Zw As Double = DS.Staging(0).S(iSt).Water.Zexc
        Dim Zbot As Double = SP.Z - P3.Slabs(SP.Index).H * MyI.ConvDX / 2.0#
        ' unit weight of water as force / length^3 (pcf, t/m3 or kN/m3 times ConvG)
        Dim gw As Double = If(MyI.UnitSystem = eUNIT_SYSTEM.US, 62.4, If(MyI.UnitSystem = eUNIT_SYSTEM.Tonnes, 1.0#, 9.81)) * MyI.ConvG
        Dim U As Double = Math.Max(0, Zw - Zbot) * gw
        Return R - Fup * U * SP.Lfree / 2.0# * SP.S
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
