' Computes lateral earth pressures for the soil springs on each side of a wall at one stage, and
' adjusts wall displacement profiles. SetUp_SPRpressures walks every node and feeds the left and
' right vertical stresses into SoilSpringPressures. That routine writes active, at-rest and
' passive pressures and the vertical stress back into each spring's slot for stage MyN. When XML
' recording is on, it reruns the calculation at representative nodes so the report shows worked
' equations once per soil change. SoilSpringPressuresKpBase repeats only the passive part. The two
' realign routines remove a shift and tilt from a displacement array using elevations MyW.EL, and
' the FS routines copy code-recommended minimum safety factors into a toe requirements record.
Imports System.Environment
Imports System.Data.OleDb
Imports TopoMarkMapProjections.ProjectionSys
Imports TopoMarkMapProjections.Datums

Partial Module MOD_DeepCalculator


    ''' <summary>
    ''' Shifts and tilts the whole DX array so that DX(iBOT) and DX(iTOP) both become zero, treating
    ''' DX as a function of elevation MyW.EL. Every entry from 0 to the upper bound changes, not
    ''' only those between the two nodes.
    ''' </summary>
    Public Sub Reallign_DX_AtTwoPoints(MyN As Integer, ByRef MyW As MOD_WallTemplate.WallResults, iBOT As Integer, iTOP As Integer, ByRef DX() As Double)

        ' Equal indices give no second point to define a tilt, and would divide by zero below.
        If iBOT = iTOP Then Exit Sub

        Dim i As Integer
        Dim u As Integer
        Dim DxB As Double
        Dim DxT As Double

        ' Captured before the loop, because the loop overwrites DX(iBOT) with zero.
        DxB = DX(iBOT)
        u = DX.GetUpperBound(0)

        For i = 0 To u
            DX(i) = DX(i) - DxB
        Next

        ' Slope per unit elevation of the line through the two points. Example: DX(iBOT)=2,
        ' DX(iTOP)=5, elevations 0 and 10. After the shift DX(iTOP)=3 and the slope is 0.3. A node
        ' at El. 5 with DX 4 becomes 4-2-0.3*5=0.5, and DX(iTOP) becomes 3-0.3*10=0.
        DxT = (DX(iTOP) - DX(iBOT)) / (MyW.EL(iTOP) - MyW.EL(iBOT))

        For i = 0 To u
            DX(i) = DX(i) - DxT * (MyW.EL(i) - MyW.EL(iBOT))
        Next

    End Sub

    ''' <summary>
    ''' Applies a shift and tilt so that DX(iBOT) ends equal to DxB and DX(iTOP) equal to DxT,
    ''' instead of zero. Both loops run from iBOT down to iTOP with Step -1, so iBOT must be the
    ''' larger index or nothing changes. Entries outside that range are left untouched.
    ''' </summary>
    Public Sub Reallign_M(MyN As Integer, ByRef MyW As MOD_WallTemplate.WallResults, iBOT As Integer, iTOP As Integer, ByRef DX() As Double, DxB As Double, DxT As Double)

        If iBOT = iTOP Then Exit Sub

        Dim i As Integer
        Dim DXB_2 As Double
        Dim DxT_2 As Double

        ' Offset that brings the bottom value onto DxB.
        DXB_2 = DX(iBOT) - DxB

        For i = iBOT To iTOP Step -1
            DX(i) = DX(i) - DXB_2
        Next

        ' After the shift DX(iBOT) equals DxB, so this reduces to (DX(iTOP) - DxT) / elevation
        ' gap. Subtracting that slope times elevation leaves DX(iBOT) unchanged and lands DX(iTOP)
        ' on DxT. Example: DX(iTOP)=4 after the shift, DxT=1, gap 6 gives slope 0.5, and 4 - 0.5*6
        ' = 1.
        DxT_2 = (DX(iTOP) - (DxT - DxB) - DX(iBOT)) / (MyW.EL(iTOP) - MyW.EL(iBOT))

        For i = iBOT To iTOP Step -1
            DX(i) = DX(i) - DxT_2 * (MyW.EL(i) - MyW.EL(iBOT))
        Next

    End Sub

    ''' <summary>
    ''' Builds minimum toe safety factors from the soil code case. It chooses the
    ''' cantilever-specific length and rotation factors when IsCantilever is set.
    ''' </summary>
    Public Function SetMinToeFSrequirements(ByRef S As MOD_SoilCodes.SoilCodeCase, IsCantilever As Boolean) As MOD_SoilCodes.FS_RequirementsToe

        Dim T As New MOD_SoilCodes.FS_RequirementsToe
        ' Exit Function leaves the implicit return value unassigned, so the caller receives the
        ' type's default value, not the partly built T.
        If S.HasFSrecommendations = False Then Exit Function

        T.FS_toe = S.FSrecommend.FS_toe
        ' Basal factors are filled into T through ByRef before the remaining toe fields are set.
        SetMinBasalFSrequirements(T, S)

        T.FS_toe_Circular = S.FSrecommend.FS_toe_Circular
        T.FS_HYD = S.FSrecommend.FS_HYD
        T.FS_toe_Passive = S.FSrecommend.FS_toe_Passive

        If IsCantilever Then
            T.FS_toe_Length = S.FSrecommend.FS_toe_Cantilever_L
            T.FS_toe_Rotation = S.FSrecommend.FS_toe_Cantilever
        Else
            T.FS_toe_Length = S.FSrecommend.FS_toe_Length
            T.FS_toe_Rotation = S.FSrecommend.FS_toe_Rotation
        End If

        Return T

    End Function

    ''' <summary>
    ''' Copies the four basal factors into v in place. SetMinToeFSrequirements calls it only after
    ''' confirming HasFSrecommendations.
    ''' </summary>
    Public Sub SetMinBasalFSrequirements(ByRef v As MOD_SoilCodes.FS_RequirementsToe, ByRef S As MOD_SoilCodes.SoilCodeCase)
        v.FS_Basal = S.FSrecommend.FS_Basal
        v.FS_Basal_Circular = S.FSrecommend.FS_Basal_Circular
        v.FS_Basal_Prandtl = S.FSrecommend.FS_Basal_Prandtl
        v.FS_Basal_PrandtlCN = S.FSrecommend.FS_Basal_PrandtlCN
    End Sub
    ''' <summary>
    ''' Refreshes all spring pressures for stage MyN along the wall, then optionally writes sample
    ''' worked calculations to MyXML.
    ''' </summary>
    Public Sub SetUp_SPRpressures(MyN As Integer, ByRef MyW As MOD_WallTemplate.WallResults, ByRef ST As MOD_StageClass.Stage, ByRef OptRecordXML As Boolean, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef Winst As MOD_WallTemplate.WallInstance, ByRef Soils() As MODsoils.Soil, ByRef MyI As MODprojectInfo.ProjectInformation)

        Dim i As Integer
        Dim MyAdhesion As Double

        ' Wall adhesion is stored as a percentage of Su; for example, 50 becomes 0.5, the alpha
        ' factor later used for KaC and KpC.
        MyAdhesion = Winst.adhesionPerSu / 100

        For i = 0 To MyW.Nd

            SoilSpringPressures(MyN, MyW.SvL(i, MyN), MyW.SpLI(i), ST, MyAdhesion, False, MyXML, MyW.SvTL(i, MyN), MyI)
            SoilSpringPressures(MyN, MyW.SvL(i, MyN), MyW.SpLJ(i), ST, MyAdhesion, False, MyXML, MyW.SvTL(i, MyN), MyI)
            SoilSpringPressures(MyN, MyW.SvR(i, MyN), MyW.SpRI(i), ST, MyAdhesion, False, MyXML, MyW.SvTR(i, MyN), MyI)
            SoilSpringPressures(MyN, MyW.SvR(i, MyN), MyW.SpRJ(i), ST, MyAdhesion, False, MyXML, MyW.SvTR(i, MyN), MyI)

        Next i

        ' Logging calls SoilSpringPressures again with OptRecordXML True so that the worked
        ' equations are written into MyXML.
        If OptRecordXML = True Then
            Dim iSample As Integer
            MyXML.Add_SimpleText("Preliminary Rankine active, at-rest, and passive pressure calculations for stage: " & ST.Name)
            ' iSample holds the last soil index logged. -1 matches no soil, so the first loaded
            ' node is always logged.
            iSample = -1
            For i = 0 To MyW.Nd
                ' Nodes with zero vertical stress are skipped, matching the sv <> 0 guard in
                ' SoilSpringPressures, which writes nothing there.
                If MyW.SvL(i, MyN) <> 0 Then
                    If iSample <> MyW.SpLI(i).SoilIndex(MyN) Or i = MyW.Nd Then
                        MyXML.Add_SimpleText("Sample Rankine pressure calculation on left side at El. " & Math.Round(MyW.EL(i), 3) & MyI.UnitL & ", soil type: " & Soils(MyW.SpLI(i).SoilIndex(MyN)).Name)
                        SoilSpringPressures(MyN, MyW.SvL(i, MyN), MyW.SpLI(i), ST, MyAdhesion, True, MyXML, MyW.SvTL(i, MyN), MyI)
                        iSample = MyW.SpLI(i).SoilIndex(MyN)
                    End If
                    If MyW.SpLJ(i).SoilIndex(MyN) <> iSample Then
                        MyXML.Add_SimpleText("Sample Rankine pressure calculation on left side at El. " & Math.Round(MyW.EL(i), 3) & MyI.UnitL & ", soil type: " & Soils(MyW.SpLI(i).SoilIndex(MyN)).Name)
                        SoilSpringPressures(MyN, MyW.SvL(i, MyN), MyW.SpLI(i), ST, MyAdhesion, True, MyXML, MyW.SvTL(i, MyN), MyI)
                        MyXML.Add_SimpleText("Sample Rankine pressure calculation on left side at El. " & Math.Round(MyW.EL(i), 3) & MyI.UnitL & ", soil type: " & Soils(MyW.SpLJ(i).SoilIndex(MyN)).Name)
                        SoilSpringPressures(MyN, MyW.SvL(i, MyN), MyW.SpLJ(i), ST, MyAdhesion, True, MyXML, MyW.SvTL(i, MyN), MyI)
                        iSample = MyW.SpLJ(i).SoilIndex(MyN)
                    End If
                End If
            Next

            ' Same sampling for the right side, with its own iSample reset.
            iSample = -1
            For i = 0 To MyW.Nd
                If MyW.SvR(i, MyN) <> 0 Then
                    If iSample <> MyW.SpRI(i).SoilIndex(MyN) Or i = MyW.Nd Then
                        MyXML.Add_SimpleText("Sample Rankine pressure calculation on right side at El. " & Math.Round(MyW.EL(i), 3) & MyI.UnitL & ", soil type: " & Soils(MyW.SpRI(i).SoilIndex(MyN)).Name)
                        SoilSpringPressures(MyN, MyW.SvR(i, MyN), MyW.SpRI(i), ST, MyAdhesion, True, MyXML, MyW.SvTR(i, MyN), MyI)
                        iSample = MyW.SpRI(i).SoilIndex(MyN)
                    End If
                    If MyW.SpRJ(i).SoilIndex(MyN) <> iSample Then
                        MyXML.Add_SimpleText("Sample Rankine pressure calculation on right side at El. " & Math.Round(MyW.EL(i), 3) & MyI.UnitL & ", soil type: " & Soils(MyW.SpRI(i).SoilIndex(MyN)).Name)
                        SoilSpringPressures(MyN, MyW.SvR(i, MyN), MyW.SpRI(i), ST, MyAdhesion, True, MyXML, MyW.SvTR(i, MyN), MyI)
                        MyXML.Add_SimpleText("Sample Rankine pressure calculation on right side at El. " & Math.Round(MyW.EL(i), 3) & MyI.UnitL & ", soil type: " & Soils(MyW.SpRJ(i).SoilIndex(MyN)).Name)
                        SoilSpringPressures(MyN, MyW.SvR(i, MyN), MyW.SpRJ(i), ST, MyAdhesion, True, MyXML, MyW.SvTR(i, MyN), MyI)
                        iSample = MyW.SpRJ(i).SoilIndex(MyN)
                    End If
                End If
            Next

            MyXML.Add_SimpleText("End of preliminary Rankine active, at-rest, and passive pressure calculations for stage: " & ST.Name)

        End If

    End Sub

    ''' <summary>
    ''' Fills SPR's active (Sa), at-rest (So) and passive (Sp) horizontal pressures and vertical
    ''' stress (Sv) for stage MyN from vertical stress, friction angle, cohesion and optional wall
    ''' adhesion, logging each formula when requested.
    ''' </summary>
    Public Sub SoilSpringPressures(MyN As Integer, sv1 As Double, ByRef SPR As ModMain.SoilSpring, ByRef ST As MOD_StageClass.Stage, ByRef aSuP As Double, ByRef OptRecordXML As Boolean, ByRef MyXML As MOD_XmlResults.MyXML_Result, SVT As Double, ByRef MyI As MODprojectInfo.ProjectInformation)


        Dim Ka As Double
        Dim Kp As Double
        Dim KaC As Double = 0
        Dim KpC As Double = 0
        Dim sv As Double
        Dim si(4) As String
        Dim oi(4) As String
        Dim oe(4) As String
        Dim ps(4) As String

        ' sv may be replaced by total stress below, while sv1 is kept for Sv and the at-rest
        ' pressure.
        sv = sv1

        ' An inactive spring carries no lateral pressure but still records its vertical stress.
        If SPR.IsActive(MyN) = False Then
            SPR.Sp(MyN) = 0
            SPR.Sa(MyN) = 0
            SPR.So(MyN) = 0
            SPR.Sv(MyN) = sv1
            Exit Sub
        End If

        ' Adhesion enlarges the cohesion term only when the stage enables it for the active or
        ' passive side. Otherwise the factors stay 0 and the term is plain 2c times the square
        ' root of K.
        If ST.UseWallKaC Then KaC = aSuP
        If ST.UseWallKpC Then KpC = aSuP

        ' Only soil type 1 under UndrainedAnalysis 3 switches to the total vertical stress SVT.
        ' Cases 1 and 2 keep effective stress.
        If SPR.SoilType(MyN) = 1 Then
            Select Case ST.UndrainedAnalysis
                Case 1
            ' soil analysis
                Case 2
                    If SPR.InitialUndrained(MyN) = True Then
                        ' wall analysis and this is the intial stage
                    Else
                        ' wall analysis but not initial stage
                    End If

                Case 3
                    sv = SVT
            End Select
        End If

        ' Rankine coefficients for horizontal ground, with Fr in radians as the degree conversion
        ' below shows. Example: 30 degrees gives sin 0.5, Ka=1/3 and Kp=3; zero friction gives
        ' Ka=Kp=1.
        Ka = (1 - Math.Sin(SPR.Fr(MyN))) / (1 + Math.Sin(SPR.Fr(MyN)))
        Kp = 1 / Ka
        ' Nothing is logged at points where sv is zero.
        If OptRecordXML = True And sv <> 0 Then

            If SPR.SoilType(MyN) = 1 And ST.UndrainedAnalysis = 3 Then
                MyXML.Add_SimpleEqual(GREEK_PHI, "u.stage." & MyN, Math.Round(SPR.Fr(MyN) * 180 / Math.PI, 2), "deg.")
                MyXML.Add_SimpleEqual("Su", "stage." & MyN, Math.Round(SPR.c(MyN), 3), MyI.UnitS & " total stress undrained shear strength.")
                MyXML.Add_SimpleEqual(GREEK_Sigma, "v.tot", Math.Round(sv, 3), MyI.UnitS & " total vertical stress.")
                MyXML.Add_TwoParameterFraction("K", "au.h", "1 - sin(" & GREEK_PHI & ")", "", "1 + sin(" & GREEK_PHI & ")", "", Math.Round(Ka, 3), " Rankine, horizontal ground.")
                MyXML.Add_TwoParameterFraction("K", "pu.h", "1", "", "K", "a.h", Math.Round(Kp, 3), " Rankine, horizontal ground.")
            Else
                MyXML.Add_SimpleEqual(GREEK_PHI, "stage." & MyN, Math.Round(SPR.Fr(MyN) * 180 / Math.PI, 2), "deg.")
                MyXML.Add_SimpleEqual("c", "stage." & MyN, Math.Round(SPR.c(MyN), 3), MyI.UnitS & " either effective cohesion or undrained shear strength.")
                MyXML.Add_SimpleEqual(GREEK_Sigma, "v.eff", Math.Round(sv, 3), MyI.UnitS & " effective vertical stress.")
                MyXML.Add_TwoParameterFraction("K", "a.h", "1 - sin(" & GREEK_PHI & ")", "", "1 + sin(" & GREEK_PHI & ")", "", Math.Round(Ka, 3), " Rankine, horizontal ground.")
                MyXML.Add_TwoParameterFraction("K", "p.h", "1", "", "K", "a.h", Math.Round(Kp, 3), " Rankine, horizontal ground.")
            End If

        End If

        ' Method 1 replaces the Rankine Kp with Kp_CaquotKerisel for the passive pressure. Ka
        ' stays Rankine.
        If ST.Resist_PressureMethod = 1 Then
            Kp = Kp_CaquotKerisel(SPR.Fr(MyN), 0, 0, True, True)
        End If


        ' Example: Ka=1/3, sv=60, c=10, KaC=0 gives 20 - 20*0.577 = 8.45. With Ka=1, sv=100,
        ' Su=40, KaC=0.5 it gives 100 - 80*1.225 = 2.02.
        SPR.Sa(MyN) = Ka * sv - 2 * SPR.c(MyN) * ((Ka * (1 + KaC)) ^ 0.5)
        ' Negative active pressure, from cohesion exceeding the friction term, is clipped to zero.
        SPR.Sa(MyN) = Math.Max(0, SPR.Sa(MyN))

        If OptRecordXML = True And sv <> 0 Then
            ' Equation pieces: si holds the printed symbols and oi their subscripts. ps(4) puts
            ' the 0.5 power on the closing bracket so the term reads as a square root, and oe
            ' stays empty.
            si(0) = "K"
            oi(0) = "a.h"
            si(1) = GREEK_Sigma
            oi(1) = "v.eff"
            si(2) = "- 2 c (K"
            oi(2) = "a.h"
            si(3) = " (1+ " & GREEK_ALPHA
            oi(3) = "KaC"
            si(4) = "))"
            ps(4) = "0.5"
            ' Relabels the stress as total and c as Su for the undrained total-stress case.
            If SPR.SoilType(MyN) = 1 And ST.UndrainedAnalysis = 3 Then
                oi(1) = "v.tot"
                si(2) = "- 2 Su (K"
            End If
            MyXML.Add_MergeGeneric(GREEK_Sigma, "h.a.Rankine", oe, si, oi, ps, Math.Round(SPR.Sa(MyN), 3), MyI.UnitS & " for horizontal ground.")
            MyXML.Add_SimpleEqual(GREEK_ALPHA, "KaC", Math.Round(KaC, 3), " factor for cohesive adhesion on vertical face.")
        End If

        ' Sv and So always use sv1, so the at-rest pressure stays on the given vertical stress
        ' even when the active and passive pressures used total stress.
        SPR.Sv(MyN) = sv1
        SPR.So(MyN) = Math.Max(0, SPR.Sv(MyN) * SPR.Ko(MyN))
        ' Example: Kp=3, sv=60, c=10, KpC=0 gives 180 + 20*1.732 = 214.64.
        SPR.Sp(MyN) = Kp * sv + 2 * SPR.c(MyN) * ((Kp * (1 + KpC)) ^ 0.5)
        SPR.Sp(MyN) = Math.Max(0, SPR.Sp(MyN))

        If OptRecordXML = True And sv <> 0 Then
            ' The arrays from the active block are reused. Every filled slot is reassigned, and
            ' ps(0) to ps(3) remain unset.
            si(0) = "K"
            oi(0) = "p.h"
            si(1) = GREEK_Sigma
            oi(1) = "v.eff"
            si(2) = "+ 2 c (K"
            oi(2) = "p.h"
            si(3) = " (1+ " & GREEK_ALPHA
            oi(3) = "KpC"
            si(4) = "))"
            ps(4) = "0.5"
            If SPR.SoilType(MyN) = 1 And ST.UndrainedAnalysis = 3 Then
                oi(1) = "v.tot"
                si(2) = "+ 2 Su (K"
            End If
            MyXML.Add_MergeGeneric(GREEK_Sigma, "h.p.Rankine", oe, si, oi, ps, Math.Round(SPR.Sp(MyN), 3), MyI.UnitS & " for horizontal ground.")
            MyXML.Add_SimpleEqual(GREEK_ALPHA, "KpC", Math.Round(KpC, 3), " factor for cohesive adhesion on vertical face.")
            MyXML.Add_SimpleEqual("K", "o", Math.Round(SPR.Ko(MyN), 3), " at-rest lateral pressure coef. from soil layer data.")
            MyXML.Add_TwoParameterMultiply(GREEK_Sigma, "o", "K", "o", GREEK_Sigma, "v.Eff", Math.Round(SPR.So(MyN), 3), MyI.UnitS & " at-rest pressures for horizontal ground.")
        End If

    End Sub

    ''' <summary>
    ''' Passive-only variant. On an active spring it sets Sp but leaves Sa, So and Sv as an earlier
    ''' call wrote them. Its log shows Kp but not Ka.
    ''' </summary>
    Public Sub SoilSpringPressuresKpBase(MyN As Integer, sv1 As Double, ByRef SPR As ModMain.SoilSpring, ByRef ST As MOD_StageClass.Stage, ByRef aSuP As Double, ByRef OptRecordXML As Boolean, ByRef MyXML As MOD_XmlResults.MyXML_Result, SVT As Double, ByRef MyI As MODprojectInfo.ProjectInformation)

        Dim Ka As Double
        Dim Kp As Double
        Dim KaC As Double = 0
        Dim KpC As Double = 0
        Dim sv As Double
        sv = sv1

        If SPR.IsActive(MyN) = False Then
            SPR.Sp(MyN) = 0
            SPR.Sa(MyN) = 0
            SPR.So(MyN) = 0
            SPR.Sv(MyN) = sv1
            Exit Sub
        End If

        If ST.UseWallKaC Then KaC = aSuP
        If ST.UseWallKpC Then KpC = aSuP

        If SPR.SoilType(MyN) = 1 Then
            Select Case ST.UndrainedAnalysis
                Case 1
            ' soil analysis
                Case 2
                    If SPR.InitialUndrained(MyN) = True Then
                        ' wall analysis and this is the intial stage
                    Else
                        ' wall analysis but not initial stage
                    End If

                Case 3
                    ' Same total-stress switch as in SoilSpringPressures.
                    sv = SVT
            End Select
        End If

        Ka = (1 - Math.Sin(SPR.Fr(MyN))) / (1 + Math.Sin(SPR.Fr(MyN)))
        Kp = 1 / Ka
        If OptRecordXML = True And sv <> 0 Then

            If SPR.SoilType(MyN) = 1 And ST.UndrainedAnalysis = 3 Then
                MyXML.Add_SimpleEqual(GREEK_PHI, "u.stage." & MyN, Math.Round(SPR.Fr(MyN) * 180 / Math.PI, 2), "deg.")
                MyXML.Add_SimpleEqual("Su", "stage." & MyN, Math.Round(SPR.c(MyN), 3), MyI.UnitS & " total stress undrained shear strength.")
                MyXML.Add_SimpleEqual(GREEK_Sigma, "v.tot", Math.Round(sv, 3), MyI.UnitS & " total vertical stress.")
                MyXML.Add_TwoParameterFraction("K", "pu.h", "1", "", "K", "a.h", Math.Round(Kp, 3), " Rankine, horizontal ground.")
            Else
                MyXML.Add_SimpleEqual(GREEK_PHI, "stage." & MyN, Math.Round(SPR.Fr(MyN) * 180 / Math.PI, 2), "deg.")
                MyXML.Add_SimpleEqual("c", "stage." & MyN, Math.Round(SPR.c(MyN), 3), MyI.UnitS & " either effective cohesion or undrained shear strength.")
                MyXML.Add_SimpleEqual(GREEK_Sigma, "v.eff", Math.Round(sv, 3), MyI.UnitS & " effective vertical stress.")
                MyXML.Add_TwoParameterFraction("K", "p.h", "1", "", "K", "a.h", Math.Round(Kp, 3), " Rankine, horizontal ground.")
            End If

        End If

        ' Same method-1 switch to the Caquot-Kerisel Kp.
        If ST.Resist_PressureMethod = 1 Then
            Kp = Kp_CaquotKerisel(SPR.Fr(MyN), 0, 0, True, True)
        End If

        SPR.Sp(MyN) = Kp * sv + 2 * SPR.c(MyN) * ((Kp * (1 + KpC)) ^ 0.5)
        SPR.Sp(MyN) = Math.Max(0, SPR.Sp(MyN))

        If OptRecordXML = True And sv <> 0 Then

            ' Only the passive equation is logged here, so the piece arrays are declared inside
            ' this block.
            Dim si(4) As String
            Dim oi(4) As String
            Dim oe(4) As String
            Dim ps(4) As String
            si(0) = "K"
            oi(0) = "p.h"
            si(1) = GREEK_Sigma
            oi(1) = "v.eff"
            si(2) = "+ 2 c (K"
            oi(2) = "p.h"
            si(3) = " (1+ " & GREEK_ALPHA
            oi(3) = "KpC"
            si(4) = "))"
            ps(4) = "0.5"
            If SPR.SoilType(MyN) = 1 And ST.UndrainedAnalysis = 3 Then
                oi(1) = "v.tot"
                si(2) = "+ 2 Su (K"
            End If
            MyXML.Add_MergeGeneric(GREEK_Sigma, "h.p.Rankine", oe, si, oi, ps, Math.Round(SPR.Sp(MyN), 3), MyI.UnitS & " for horizontal ground.")
            MyXML.Add_SimpleEqual(GREEK_ALPHA, "KpC", Math.Round(KpC, 3), " factor for cohesive adhesion on vertical face.")
            ' The at-rest lines print SPR.So as already stored, since this routine does not
            ' recompute it.
            MyXML.Add_SimpleEqual("K", "o", Math.Round(SPR.Ko(MyN), 3), " at-rest lateral pressure coef. from soil layer data.")
            MyXML.Add_TwoParameterMultiply(GREEK_Sigma, "o", "K", "o", GREEK_Sigma, "v.Eff", Math.Round(SPR.So(MyN), 3), MyI.UnitS & " at-rest pressures for horizontal ground.")
        End If

    End Sub


End Module
