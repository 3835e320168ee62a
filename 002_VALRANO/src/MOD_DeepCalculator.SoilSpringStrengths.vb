' Computes horizontal passive and active earth pressures for single soil springs, and sets up
' spring strengths, activation and submergence for every construction stage of a wall.
' SetUp_SoilSpringStrengths is the entry point. It routes to a boring-based or custom-layer-line
' setup (with or without soil zones, or a gravity-wall variant), then runs the soil-type, SPT,
' CPT, optional clay-strength and activation-recheck passes in a fixed order. The setup routines
' fill left and right springs per stage, then flag each wall node's springs active or submerged by
' comparing its elevation with the stage's ground surface and water levels. The two pressure
' routines share one pattern: inactive springs get zero pressures, while active ones pick a stress
' basis, clamp at zero, apply a factor and can copy the result into the spring reaction and the
' XML report.
Option Strict Off
Option Explicit On

Partial Module MOD_DeepCalculator

    ''' <summary>
    ''' Computes the passive pressure of spring MyN into SPR.Sp from the vertical stress, Kp and the
    ''' spring's cohesion, and can write the equation to MyXML. sv1 is reported as effective stress
    ''' and SVT as total stress, and FS_PASS divides the result.
    ''' </summary>
    Public Sub SoilSpringPressuresKp(ByVal MyN As Integer, ByRef SPR As ModMain.SoilSpring, ByRef sv1 As Double, ByRef ST As MOD_StageClass.Stage, ByRef aSuP As Double, ByRef OptRecordXML As Boolean, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef Kp As Double, ByVal PassToSpringReaction As Boolean, ByRef SVT As Double, ByRef MyI As MODprojectInfo.ProjectInformation, Optional ByVal FS_PASS As Double = 1)
        Dim adhesionFactor As Double = 0
        Dim SVB As Double = sv1
        ' An inactive spring carries no lateral pressure. All three pressure fields are zeroed
        ' while Sv still records sv1, and SPR.R is left as it was.
        If SPR.IsActive(MyN) = False Then
            SPR.Sp(MyN) = 0
            SPR.Sa(MyN) = 0
            SPR.So(MyN) = 0
            SPR.Sv(MyN) = sv1
        Else
            ' Only soil type 1 under UndrainedAnalysis 3 changes the stress basis, switching SVB
            ' from sv1 to SVT. Cases 1 and 2 keep sv1.
            Select Case SPR.SoilType(MyN)
                Case 1
                    Select Case ST.UndrainedAnalysis
                        Case 1
                        Case 2
                            If SPR.InitialUndrained(MyN) Then
                            Else

                            End If
                        Case 3
                            SVB = SVT
                    End Select
            End Select
            ' Recording is skipped when the stress basis is zero, so a node with no overburden
            ' adds nothing to the report.
            If OptRecordXML = True And SVB <> 0 Then
                MyXML.Add_SimpleEqual("K", "p.h", Math.Round(Kp, 3), " user defined")
            End If
            ' adhesionFactor stays 0 unless UseWallKpC is set, so the cohesion term reduces to 2·c·√Kp.
            If ST.UseWallKpC = True Then adhesionFactor = aSuP
            ' Sv keeps sv1 even when SVB was switched to SVT for the pressure.
            SPR.Sv(MyN) = sv1
            ' Passive pressure is Kp·SVB + 2·c·√(Kp·(1+adhesionFactor)). For example, Kp = 3, SVB = 100, c
            ' = 10 and adhesionFactor = 0 give 300 + 20·1.732 = 334.64.
            SPR.Sp(MyN) = Kp * SVB + 2 * SPR.c(MyN) * ((Kp * (1 + adhesionFactor)) ^ 0.5)
            ' Negative results are clamped to 0 before FS_PASS is applied, and the passive value
            ' is reduced by division. For example, 334.64 with FS_PASS = 1.5 gives 223.09.
            SPR.Sp(MyN) = Math.Max(0, SPR.Sp(MyN)) / FS_PASS
            'v12.1.X
            If PassToSpringReaction Then SPR.R(MyN) = SPR.Sp(MyN)
            If OptRecordXML = True And SVB <> 0 Then
                ' The four arrays build the printed equation piece by piece. Aeq holds each text
                ' piece, AR the tag written with it, and Seq only the 0.5 exponent on the last
                ' piece. SR is passed empty.
                Dim Aeq(4) As String
                Dim AR(4) As String
                Dim Seq(4) As String
                Dim SR(4) As String
                Aeq(0) = "K" : AR(0) = "p.h"
                Aeq(1) = GREEK_Sigma : AR(1) = "v.eff"
                Aeq(2) = "+ 2 c (K" : AR(2) = "p.h"
                Aeq(3) = " (1+ " & GREEK_ALPHA : AR(3) = "KpC"
                Aeq(4) = "))" : Seq(4) = "0.5"
                ' For the total-stress case the labels change to total vertical stress and Su, so
                ' the report matches the SVB chosen above.
                If SPR.SoilType(MyN) = 1 And ST.UndrainedAnalysis = 3 Then AR(1) = "v.tot" : Aeq(2) = "+ 2 Su (K"
                MyXML.Add_MergeGeneric(GREEK_Sigma, "h.p", SR, Aeq, AR, Seq, Math.Round(SPR.Sp(MyN), 3), MyI.UnitS & " for horizontal ground.")
                ' The adhesion factor is reported even when it stayed at 0.
                MyXML.Add_SimpleEqual(GREEK_ALPHA, "KpC", Math.Round(adhesionFactor, 3), " factor for cohesive " & "adhesion on vertical face.")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Active counterpart of SoilSpringPressuresKp, with the same stress selection and inactive
    ''' handling. It writes Sa, subtracts the cohesion term and multiplies by FS_DRIVE.
    ''' </summary>
    Public Sub SoilSpringPressuresKa(ByVal MyN As Integer, ByRef SPR As ModMain.SoilSpring, ByRef sv1 As Double, ByRef ST As MOD_StageClass.Stage, ByRef aSuP As Double, ByRef OptRecordXML As Boolean, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef Ka As Double, ByVal PassToSpringReaction As Boolean, ByRef SVT As Double, ByRef MyI As MODprojectInfo.ProjectInformation, Optional ByVal FS_DRIVE As Double = 1)
        Dim adhesionFactor As Double = 0
        Dim SVB As Double = sv1
        If SPR.IsActive(MyN) = False Then
            SPR.Sp(MyN) = 0
            SPR.Sa(MyN) = 0
            SPR.So(MyN) = 0
            SPR.Sv(MyN) = sv1
        Else
            Select Case SPR.SoilType(MyN)
                Case 1
                    Select Case ST.UndrainedAnalysis
                        Case 1
                        Case 2
                            If SPR.InitialUndrained(MyN) Then
                            Else

                            End If
                        Case 3
                            SVB = SVT
                    End Select
            End Select
            If OptRecordXML = True And SVB <> 0 Then
                MyXML.Add_SimpleEqual("K", "a.h", Math.Round(Ka, 3), " user defined")
            End If
            ' adhesionFactor stays 0 unless UseWallKaC is set, so the cohesion term reduces to 2·c·√Ka.
            If ST.UseWallKaC = True Then adhesionFactor = aSuP
            SPR.Sv(MyN) = sv1
            ' Active pressure is Ka·SVB − 2·c·√(Ka·(1+adhesionFactor)). For example, Ka = 0.33, SVB = 100
            ' and c = 10 give 33 − 20·0.574 = 21.51. With c = 20 the result is 10.02, and a larger
            ' c drives it below zero.
            SPR.Sa(MyN) = Ka * SVB - 2 * SPR.c(MyN) * ((Ka * (1 + adhesionFactor)) ^ 0.5)
            ' Clamping happens before FS_DRIVE, so cohesion can reduce active pressure to zero but
            ' never below it. The factor raises the driving pressure, for example 21.51 × 1.2 =
            ' 25.81.
            SPR.Sa(MyN) = Math.Max(0, SPR.Sa(MyN)) * FS_DRIVE
            ' Seeds the spring reaction with the active pressure rather than the passive one.
            If PassToSpringReaction Then SPR.R(MyN) = SPR.Sa(MyN)
            If OptRecordXML = True And SVB <> 0 Then
                Dim Aeq(4) As String
                Dim AR(4) As String
                Dim Seq(4) As String
                Dim SR(4) As String
                Aeq(0) = "K" : AR(0) = "a.h"
                Aeq(1) = GREEK_Sigma : AR(1) = "v.eff"
                'bk8.21.10.2010 has been missing '** subtratc entire substrate from cohesion NOT just 2 *
                Aeq(2) = "- 2 c (K" : AR(2) = "a.h"
                Aeq(3) = " (1+ " & GREEK_ALPHA : AR(3) = "KaC"
                Aeq(4) = "))" : Seq(4) = "0.5"
                ' Same label switch as in the passive routine, so the printed basis matches SVB.
                If SPR.SoilType(MyN) = 1 And ST.UndrainedAnalysis = 3 Then AR(1) = "v.tot" : Aeq(2) = "- 2 Su (K"
                MyXML.Add_MergeGeneric(GREEK_Sigma, "h.a", SR, Aeq, AR, Seq, Math.Round(SPR.Sa(MyN), 3), MyI.UnitS & " for horizontal ground.")
                MyXML.Add_SimpleEqual(GREEK_ALPHA, "KaC", Math.Round(adhesionFactor, 3), " factor for cohesive " & "adhesion on vertical face.")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Fills all soil spring data for wall Windex. The setup path depends on UseCustomLineMode, on
    ''' whether soil zones exist and, in custom mode, on MyWinst.UseRT_Wall. The passes after the
    ''' setup always run in the same order, whichever path was taken.
    ''' </summary>
    Public Sub SetUp_SoilSpringStrengths(ByRef MyB As MOD_BoringClass.Boring, ByRef MyW As MOD_WallTemplate.WallResults, ByRef MyST As List(Of MOD_StageClass.Stage), ByVal MyGWT As MODwater.GroundWater, ByRef MySoils() As MODsoils.Soil, ByRef UserSoilCode1 As MOD_SoilCodes.General_SoilCode, ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef CheckActivationsB As Boolean, ByRef Windex As Integer, ByRef UseCustomLineMode As Boolean, ByRef OptCheckSuSVE_LEM As Boolean, ByVal MyWinst As MOD_WallTemplate.WallInstance, ByRef MyScratch As MOD_ScratchWriter.ScratchWriter, ByRef Borings As List(Of MOD_BoringClass.Boring), ByRef Soils() As MODsoils.Soil, ByRef SPT_Records As List(Of MOD_SPT.SPT_Record), ByRef CPTlogs As List(Of MOD_ImportCPT.CPTlog), ByRef P3 As MOD_3D_Project.Project3D_Deep)
        If UseCustomLineMode = False Then
            ' The scratch log is written only when a writer is supplied, and the setup runs either
            ' way.
            If MyScratch IsNot Nothing Then
                MyScratch.WriteMSG("10.1.A: Soil spring strengths for wall " & Windex & " defined from borehole " & MyB.Name)
            End If
            ' With no soil zones the plain boring routine is used, and any zone switches to the
            ' zoned variant.
            If DS.SoilZones.Count = 0 Then
            SetUp_SoilSpringStrengths_BASE(MyB, MyW, MyST, MyGWT, MySoils, UserSoilCode1, DS, CheckActivationsB, Windex, MyWinst, Soils)
            Else
            SetUp_SoilSpringStrengths_BASE_WithSoilZones(MyB, MyW, MyST, MyGWT, MySoils, UserSoilCode1, DS, CheckActivationsB, Windex, MyWinst, Soils)
            End If
        Else
            If MyScratch IsNot Nothing Then
                MyScratch.WriteMSG("10.1.B: Soil spring strengths for wall " & Windex & " defined from custom layer lines at wall coordinates" & MyW.x)
            End If
            ' RT walls take the gravity-wall routine whatever the soil zones, and receive the
            ' RT_Wal data of DS.Staging(Windex).
            If MyWinst.UseRT_Wall = False Then
                'Standard Anchored Wall
                If DS.SoilZones.Count = 0 Then
                SetUp_SoilSpringStrengthsCustomLayerLines(MyB, MyW, MyST, MyGWT, MySoils, UserSoilCode1, DS, CheckActivationsB, Windex, MyWinst, Soils, P3)
                Else
                SetUp_SoilSpringStrengthsCustomLayerLines_WithSoilZones(MyB, MyW, MyST, MyGWT, MySoils, UserSoilCode1, DS, CheckActivationsB, Windex, MyWinst, Soils, P3)
                End If
            Else
                'Sheetpile Dock
                SetUp_SoilSpringStrengthsCustomLayerLines_GravityWall(MyB, MyW, MyST, MyGWT, MySoils, UserSoilCode1, DS, CheckActivationsB, Windex, DS.Staging(Windex).RT_Wal, MyWinst, Soils, P3)
            End If
        End If
        ' These passes run after the springs exist. Soil types are set with the last stage index,
        ' then the SPT-based and CPT-based strength routines run in that order.
        SetUp_SoilSpringSoilTypes(MyW, MySoils, MyST.Count - 1)
        SetUp_SoilSpringStrengthsSPT_DS(MyW, DS.Soil_Equation, True, DS.ProjectInfo, DS, UserSoilCode1, SPT_Records)
        SetUp_SoilSpringStrengthsCPT_DS(MyW, DS.Soil_Equation, False, DS.ProjectInfo, DS, UserSoilCode1, CPTlogs, MySoils, Borings)
        ' Su/SVE clay strengths for all stages are computed only when OptCheckSuSVE_LEM is set.
        If OptCheckSuSVE_LEM = True Then
            SetUp_SuSVE_ClayStrengthsAllStages(0, MyW, MySoils, MyST, UserSoilCode1, DS.UpdateSuAtEveryStage, DS.ProjectInfo)
        End If
        ' The activation recheck runs last, so it sees the flags and strengths set by every step
        ' above.
        RecheckSoilSpringAct(MyW, MyST)
    End Sub

    ''' <summary>
    ''' Builds springs for every stage from the boring MyB. It then sets each wall node's active and
    ''' submerged flags per stage and lets the first wall element deactivate springs above the
    ''' current wall top.
    ''' </summary>
    Public Sub SetUp_SoilSpringStrengths_BASE(ByVal MyB As MOD_BoringClass.Boring, ByRef MyW As MOD_WallTemplate.WallResults, ByRef MyST As List(Of MOD_StageClass.Stage), ByRef MyGWT As MODwater.GroundWater, ByRef MySoils() As MODsoils.Soil, ByRef UserSoilCode1 As MOD_SoilCodes.General_SoilCode, ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef CheckActivationsB As Boolean, ByRef Windex As Integer, ByRef Winst As MOD_WallTemplate.WallInstance, ByRef Soils() As MODsoils.Soil)
        Dim s1 As Integer = 1
        Dim mynlayers As Integer = MyB.Nlayers
        Dim i As Integer
        Dim j As Integer
        Dim mynstages As Integer = MyST.Count - 1

        'Deal with fractional Degrees of Freedom
        Dim DEG1 As Double = 1
        Dim DEG2 As Double = 1
        Dim DEG3 As Double = 1
        Dim ConvToAppU As Double = 1000
        Dim ConvToAppL As Double = 144

        ' The defaults above are replaced from the project's conversion factors: ConvToAppU is the
        ' inverse of ConvC and ConvToAppL is ConvLD squared.
        ConvToAppU = 1 / DS.ProjectInfo.ConvC
        ConvToAppL = DS.ProjectInfo.ConvLD ^ 2

        'Setup left side springs
        For i = 0 To mynstages
            SetLeftSideSprings(MyB, i, MyW, MySoils, MyST, UserSoilCode1, DS, Soils)
            SetRightSideSprings(MyB, i, MyW, MySoils, MyST, UserSoilCode1, DS, Soils)
        Next

        For i = 0 To mynstages
            ' The left-side tests use the last point of SurfaceL and the right-side tests use the
            ' first point of SurfaceR.
            Dim MySurfaceL As Integer = MyST(i).SurfaceL.GetUpperBound(0)
            Dim MySurfaceR As Integer = 0
            '12.24.01.16
            Dim GWL As Double = MyST(i).Water.Z
            Dim GWR As Double = MyST(i).Water.Zexc
            If MyST(i).Water.UseCustomSurface Then GWL = MyST(i).Water.CustomSurface.Y_Surface(MyW.x) : GWR = MyST(i).Water.CustomSurface.Y_Surface(MyST(i).SurfaceR(0).X)

            'check to see if wall p is above ground surface
            For j = 0 To MyW.Nd
                ' With CheckActivationsB off, this loop leaves the IsActive flags untouched and
                ' only updates submergence.
                If CheckActivationsB = False Then
                    'do nothing
                Else
                    'is wall node j higher than ground surface
                    If MyW.EL(j) < MyST(i).SurfaceL(MySurfaceL).Y Then
                        MyW.SpLI(j).IsActive(i) = True
                        MyW.SpLJ(j).IsActive(i) = True
                    End If
                    'is wall node j lower than ground surface
                    If MyW.EL(j) > MyST(i).SurfaceL(MySurfaceL).Y Then
                        MyW.SpLI(j).IsActive(i) = False
                        MyW.SpLJ(j).IsActive(i) = False
                    End If
                    'is wall node j equal to ground surface
                    If MyW.EL(j) = MyST(i).SurfaceL(MySurfaceL).Y Then
                        MyW.SpLI(j).IsActive(i) = False
                        MyW.SpLJ(j).IsActive(i) = True
                    End If
                    'check right side
                    'is wall node j higher than ground surface
                    If MyW.EL(j) < MyST(i).SurfaceR(MySurfaceR).Y Then
                        MyW.SpRI(j).IsActive(i) = True
                        MyW.SpRJ(j).IsActive(i) = True
                    End If
                    'is wall node j lower than ground surface
                    If MyW.EL(j) > MyST(i).SurfaceR(MySurfaceR).Y Then
                        MyW.SpRI(j).IsActive(i) = False
                        MyW.SpRJ(j).IsActive(i) = False
                    End If
                    'is wall node j equal to ground surface
                    If MyW.EL(j) = MyST(i).SurfaceR(MySurfaceR).Y Then
                        MyW.SpRI(j).IsActive(i) = False
                        MyW.SpRJ(j).IsActive(i) = True
                    End If
                End If
                ' Submergence is reset each stage and set only when EL is strictly below the water
                ' level. A node exactly at the water level therefore counts as not submerged, and
                ' this runs whatever CheckActivationsB is.
                MyW.SpLI(j).IsSubmerged(i) = False
                MyW.SpLJ(j).IsSubmerged(i) = False
                If MyW.EL(j) < GWL Then
                    MyW.SpLI(j).IsSubmerged(i) = True
                    MyW.SpLJ(j).IsSubmerged(i) = True
                End If
                MyW.SpRI(j).IsSubmerged(i) = False
                MyW.SpRJ(j).IsSubmerged(i) = False

                If MyW.EL(j) < GWR Then
                    MyW.SpRI(j).IsSubmerged(i) = True
                    MyW.SpRJ(j).IsSubmerged(i) = True
                End If
            Next

            'Deactivate soil springs above top of wall and below PL if original
            Try
                ' Runs for every stage after the flags above, so it can switch off springs that
                ' were just flagged active. Any exception from it is caught and discarded, and the
                ' loop goes on to the next stage.
                If DS.WallElements IsNot Nothing Then
                    DS.WallElements.Item(0).DeactivateWallSpringsAboveCurrentWallTop(i, MyW, DS.WallElements, Windex, Winst, DS.Staging(Windex))
                End If
            Catch ex As Exception

            End Try
        Next
    End Sub

    ''' <summary>
    ''' Uses the same staging and flag logic as SetUp_SoilSpringStrengths_BASE, but builds each
    ''' side's boring from the design section's first layer line at that side's x position.
    ''' </summary>
    Public Sub SetUp_SoilSpringStrengthsCustomLayerLines(ByVal MyB1 As MOD_BoringClass.Boring, ByRef MyW As MOD_WallTemplate.WallResults, ByRef MyST As List(Of MOD_StageClass.Stage), ByRef MyGWT As MODwater.GroundWater, ByRef MySoils() As MODsoils.Soil, ByRef UserSoilCode1 As MOD_SoilCodes.General_SoilCode, ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef CheckActivationsB As Boolean, ByRef Windex As Integer, ByRef Winst As MOD_WallTemplate.WallInstance, ByRef Soils() As MODsoils.Soil, ByRef P3 As MOD_3D_Project.Project3D_Deep)
        Dim s1 As Integer = 1
        Dim i As Integer
        Dim j As Integer
        ' Works on a new Boring filled from MyB1, so the equivalent borings generated below are
        ' written into MyB and not into the caller's boring.
        Dim MyB As New MOD_BoringClass.Boring(False)
        '16.3.23 - C-sharp was copying over our Boring value members
        MyB1.CopyTo(MyB, False, False)


        Dim mynlayers As Integer
        mynlayers = MyB.Nlayers
        Dim mynstages As Integer = MyST.Count - 1

        'Deal with fractional Degrees of Freedom
        Dim DEG1 As Double = 1
        Dim DEG2 As Double = 1
        Dim DEG3 As Double = 1
        Dim ConvToAppU As Double = 1000
        Dim ConvToAppL As Double = 144

        ConvToAppU = 1 / DS.ProjectInfo.ConvC
        ConvToAppL = DS.ProjectInfo.ConvLD ^ 2

        'setup SURFACE Layer for CustomSurfaceLine
        DS.LayerLines(0).GenerateEquivalentBoringAtX(0, MyW.x, DS, MyB, MySoils, P3)
        ' mynlayers is read again after each generation because the boring is rebuilt.
        mynlayers = MyB.Nlayers

        'Setup left side springs
        For i = 0 To mynstages
            SetLeftSideSprings(MyB, i, MyW, MySoils, MyST, UserSoilCode1, DS, Soils)
        Next

        'setup SURFACE Layer for CustomSurfaceLine
        DS.LayerLines(0).GenerateEquivalentBoringAtX(0, MyST(0).SurfaceR(0).X, DS, MyB, MySoils, P3)
        mynlayers = MyB.Nlayers

        For i = 0 To mynstages
            SetRightSideSprings(MyB, i, MyW, MySoils, MyST, UserSoilCode1, DS, Soils)
        Next

        ' From here on, the activation, submergence and wall-top deactivation pass matches the
        ' BASE routine.
        For i = 0 To mynstages
            Dim MySurfaceL As Integer = MyST(i).SurfaceL.GetUpperBound(0)
            Dim MySurfaceR As Integer = 0
            '12.24.01.16
            Dim GWL As Double = MyST(i).Water.Z
            Dim GWR As Double = MyST(i).Water.Zexc
            If MyST(i).Water.UseCustomSurface Then GWL = MyST(i).Water.CustomSurface.Y_Surface(MyW.x) : GWR = MyST(i).Water.CustomSurface.Y_Surface(MyST(i).SurfaceR(0).X)

            'check to see if wall p is above ground surface
            For j = 0 To MyW.Nd
                If CheckActivationsB = False Then
                    'do nothing
                Else
                    'is wall node j higher than ground surface
                    If MyW.EL(j) < MyST(i).SurfaceL(MySurfaceL).Y Then
                        MyW.SpLI(j).IsActive(i) = True
                        MyW.SpLJ(j).IsActive(i) = True
                    End If
                    'is wall node j lower than ground surface
                    If MyW.EL(j) > MyST(i).SurfaceL(MySurfaceL).Y Then
                        MyW.SpLI(j).IsActive(i) = False
                        MyW.SpLJ(j).IsActive(i) = False
                    End If
                    'is wall node j equal to ground surface
                    If MyW.EL(j) = MyST(i).SurfaceL(MySurfaceL).Y Then
                        MyW.SpLI(j).IsActive(i) = False
                        MyW.SpLJ(j).IsActive(i) = True
                    End If
                    'check right side
                    'is wall node j higher than ground surface
                    If MyW.EL(j) < MyST(i).SurfaceR(MySurfaceR).Y Then
                        MyW.SpRI(j).IsActive(i) = True
                        MyW.SpRJ(j).IsActive(i) = True
                    End If
                    'is wall node j lower than ground surface
                    If MyW.EL(j) > MyST(i).SurfaceR(MySurfaceR).Y Then
                        MyW.SpRI(j).IsActive(i) = False
                        MyW.SpRJ(j).IsActive(i) = False
                    End If
                    'is wall node j equal to ground surface
                    If MyW.EL(j) = MyST(i).SurfaceR(MySurfaceR).Y Then
                        MyW.SpRI(j).IsActive(i) = False
                        MyW.SpRJ(j).IsActive(i) = True
                    End If
                End If
                MyW.SpLI(j).IsSubmerged(i) = False
                MyW.SpLJ(j).IsSubmerged(i) = False
                If MyW.EL(j) < GWL Then
                    MyW.SpLI(j).IsSubmerged(i) = True
                    MyW.SpLJ(j).IsSubmerged(i) = True
                End If
                MyW.SpRI(j).IsSubmerged(i) = False
                MyW.SpRJ(j).IsSubmerged(i) = False

                If MyW.EL(j) < GWR Then
                    MyW.SpRI(j).IsSubmerged(i) = True
                    MyW.SpRJ(j).IsSubmerged(i) = True
                End If
            Next

            'Deactivate soil springs above top of wall and below PL if original
            Try
                If DS.WallElements IsNot Nothing Then
                    DS.WallElements.Item(0).DeactivateWallSpringsAboveCurrentWallTop(i, MyW, DS.WallElements, Windex, Winst, DS.Staging(Windex))
                End If
            Catch ex As Exception

            End Try
        Next
    End Sub
End Module
