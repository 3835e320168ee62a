' Runs the limit-equilibrium analysis of one wall for one construction stage, from earth pressures
' through structural results. The flow runs in this order: pick the driving side, place net water
' and seismic pressures, build driving pressures (single-angle Ka, wedge search or a chosen
' method), add surcharges and minimum pressures, then build resisting pressures and scale both
' sides by the design-approach factors. The wall beam is then solved as a cantilever,
' single-anchor or multi-support system, with later steps for toe embedment, displacements, axial
' and support design. Labels and GoTo jumps route the flow between these phases. Most results are
' written into the shared wall, stage and design-section objects, not returned.
Imports VALRANO.MOD_DesignSectionClass
Imports VALRANO.MOD_Concrete

Partial Module MOD_DeepCalculator
#Region "TemplateMethod1"
    Public Sub Conventional_Method(
    ByVal MyN As Integer,
    ByRef MyW As MOD_WallTemplate.WallResults,
    ByRef MyST As MOD_StageClass.Stage,
    ByRef MySP As List(Of MOD_Supports.Support),
    ByVal MyGWTY As MODwater.GroundWaterStageData,
    ByRef MyB As MOD_BoringClass.Boring,
    ByRef MyI As MODprojectInfo.ProjectInformation,
    ByVal Windex As Integer,
    ByRef MySoils() As MODsoils.Soil,
    ByRef tempUserCode As MOD_SoilCodes.General_SoilCode,
    ByRef DS As MOD_DesignSectionClass.DesignSection,
    ByRef TXT_Up As Object,
    ByVal ImpactFromWallIndex As Integer,
    ByRef DS_Index As Integer,
    ByRef SoilCase1 As Integer, ByRef EchoString As String,
    ByRef UseCustomLineMode As Boolean,
    ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef MyFRM As FormMainNew,
    ByRef MyWinst As MOD_WallTemplate.WallInstance, ByRef MyWsec As MOD_Walls.Wall,
    ByRef MyScratch As MOD_ScratchWriter.ScratchWriter,
    ByRef P3 As MOD_3D_Project.Project3D_Deep)

        ' Set True only when DS_Index equals nDesignSection; the flag is passed to the wedge and
        ' 3D routines below.
        Dim SetWallInclinesForMinPressureOpts As Boolean = False
        If DS_Index = nDesignSection Then SetWallInclinesForMinPressureOpts = True
        ' Calc_Message is reused as the progress text for the scratch log and the text box, and is
        ' rebuilt before each phase.
        Calc_Message = "Stage " & MyN & " Calculations ****************************" & ControlChars.CrLf
        If MyScratch IsNot Nothing Then
            MyScratch.WriteMSG(ControlChars.CrLf & ControlChars.Tab & Calc_Message)
        End If

        ' The report heading names the wall only for two-wall sections: index 0 is reported as
        ' left, 1 as right, and any higher index by its number.
        If DS.UseRightWall = False Then
            MyXML.Add_SimpleText("Stage " & MyN & ": " & MyST.Name & " calculations:")
        Else
            Select Case Windex
                Case 0
                    MyXML.Add_SimpleText("Stage " & MyN & ": " & MyST.Name & " left wall calculations:")
                Case 1
                    MyXML.Add_SimpleText("Stage " & MyN & ": " & MyST.Name & " right wall calculations:")
                Case Else
                    MyXML.Add_SimpleText("Stage " & MyN & ": " & MyST.Name & ", " & Windex & " wall calculations:")
            End Select
        End If
        MyXML.Add_SimpleText(" ")
        MyXML.Add_SimpleText("Limit equilibrium method calculations")

        ' The spacing lines are written before the active-wall check, so even a stage that exits
        ' early still reports its spacings.
        MyXML.Add_SimpleEqual("S", "wall", Math.Round(MyWsec.S, 3), MyI.UnitL & " (wall spacing, used above excavation level)")
        MyXML.Add_SimpleText("Below excavation subgrade the following wall spacings are utilized:")
        MyXML.Add_SimpleEqual("S", "act", Math.Round(MyWsec.Sact, 3), MyI.UnitL & " (wall spacing for driving or active soil pressures)")
        MyXML.Add_SimpleEqual("S", "pass", Math.Round(MyWsec.Spass, 3), MyI.UnitL & " (wall spacing for resisting or passive soil pressures)")
        MyXML.Add_SimpleEqual("S", "water", Math.Round(MyWsec.S, 3), MyI.UnitL & " (wall spacing for water pressures)")
        ' ELpass is reported only when the wall instance opts in with UseElPass.
        If MyWinst.UseElPass Then
            MyXML.Add_SimpleEqual("Full wall spacing Swall assumed by user to El.", "pass.User", Math.Round(MyWinst.ELpass, 3), DS.ProjectInfo.UnitL)
        End If

        ' Toe_TipResist is cleared at the start of each run, so a value from an earlier pass
        ' cannot carry into this stage.
        MyST.Toe_TipResist = 0
        Dim m_Horz As Double
        Dim m_Vert As Double
        Dim IS_ACT As Double
        Dim IS_PASS As Double
        Dim TabIndent As String = ControlChars.Tab & ControlChars.Tab
        Dim KA_KO_OPT As String
        ' Returns right away when no wall is active in this stage. No pressures, supports or
        ' structural results are computed in that case.
        If MyST.AnyWallIsActive = False Then
            MyXML.Add_SimpleText("Wall is not active for stage. Calculations are not performed.")
            Exit Sub
        End If
        Dim MyDrSide As Integer
        Dim StrHD As String
        Dim StrD As String
        Dim DriveF As Boolean
        DriveF = False
        Dim FS_WallStr As Double = 1.0#
        Dim LEM_Multiplier As Double = 1.0#
        ' A design-approach wall factor overrides a user stage factor when both are enabled,
        ' because the second assignment runs later. StrHD keeps the label of whichever source was
        ' applied last.
        If MyST.UseWallFS Then
            FS_WallStr = MyST.FS_STR_Wall
            StrHD = "Defined structural wall safety factor from user "
        End If
        If tempUserCode.S(SoilCase1).UseWallFS Then
            FS_WallStr = tempUserCode.S(SoilCase1).F_Wall
            StrHD = "Design approach (or load combination) defined structural wall safety factor "
        End If
        ' The factor is only reported when it differs from 1.
        If FS_WallStr <> 1.0# Then MyXML.Add_SimpleEqual(StrHD & "FS", "str.wall", Math.Round(FS_WallStr, 3), " ")
        ' LEM_Multiplier scales the beam analyses below and, after them, the wall moments and
        ' shears.
        If tempUserCode.S(SoilCase1).UseGlobalMultiplierInLEM = True Then
            LEM_Multiplier = tempUserCode.S(SoilCase1).FS_EffectActionsLEM
        End If
        ' A zero or negative multiplier would erase or flip the wall forces, so it falls back to
        ' 1. For example, FS_EffectActionsLEM = 0 gives LEM_Multiplier = 1.
        If LEM_Multiplier <= 0.0 Then
            LEM_Multiplier = 1.0#
        End If
        Dim UseAnySolutionAngle As Boolean
        Dim DRIVEPRESSURESOLVED As Boolean
        Dim UseSingleAlphaSolutionDrivePressures As Boolean
        Dim PassiveAngleSolutionMatch As String
        Dim test_temp As Integer
        Dim DriveD As Double
        Dim PassiveAngleD As Double
        Dim UseWedge_Resistant_Solution As Boolean = False
        Dim SINGLEPRES_SOLVED As Boolean = False
        Dim WedgeSolve_Passive As Boolean = False
        ' One calculator instance is shared by the 3D ratio setup and the later spring adjustment,
        ' so both work on the same object.
        Dim SA As MOD_SlopeActivePassive.ActivePassivePressureCalculator = New MOD_SlopeActivePassive.ActivePassivePressureCalculator()
        ' The 3D ratios are marked as not calculated until Set3D_AnalysisRatios runs. This stops
        ' stale ratios from an earlier pass from being applied at the 3D adjustment step.
        MyST.Drive_3D_RatioResults.IsCalculated = False 'Set initially to False

        ' The 3D driving action is requested for Drive_PressureMethod 0, 8 and 9. Choosing the
        ' simple wedge (Drive_3DUseSimpleWedge) switches it off.
        Dim ANALYZE_3DAction_Driving As Boolean
        If MyST.Drive_PressureMethod = 0 Then ANALYZE_3DAction_Driving = True
        If MyST.Drive_PressureMethod = 8 Then ANALYZE_3DAction_Driving = True
        If MyST.Drive_PressureMethod = 0 Then ANALYZE_3DAction_Driving = True
        If MyST.Drive_PressureMethod = 9 Then ANALYZE_3DAction_Driving = True
        If MyST.Drive_3DUseSimpleWedge = True Then ANALYZE_3DAction_Driving = False

        ' The excavation and surface node indices are stored per stage before DrivingSide and the
        ' later steps read MyW.iExc and MyW.iSur.
        MyW.iExc(MyN) = Find_iExc(MyW, MyST)
        MyW.iSur(MyN) = Find_iSur(MyW, MyST)

        ' DrivingSide returns -1 for driving on the left, 1 for driving on the right, or 0 when it
        ' cannot decide.
        MyDrSide = DrivingSide(MyN, MyW, MyST, DS.Staging(0).S(MyN), MyGWTY,
                               MyB, MyI.UnitSystem, MySoils, tempUserCode, DS, Windex, UseCustomLineMode, MyWinst, P3)

        ' An undecided side defaults to -1, which means driving from the left. Two-wall sections
        ' then decide again from the stage surface elevations.
        If MyDrSide = 0 Then
            MyDrSide = -1
            If DS.UseRightWall = True Then
                Dim lastLeftPt As Integer
                Dim lastRightPt As Integer
                ' For the left wall, driving stays on the left when the first right-surface point
                ' of wall 1 is not higher than the first left-surface point of wall 0. For
                ' example, a left ground at El. 100 and a right ground at El. 95 give -1.
                Select Case Windex
                    Case 0 'Left wall
                        If DS.Staging(1).S(MyN).SurfaceR(0).Y <= DS.Staging(0).S(MyN).SurfaceL(0).Y Then
                            MyDrSide = -1
                        Else
                            MyDrSide = 1
                        End If
                    ' For the right wall, the last points of the left and right surfaces are
                    ' compared. A higher right surface makes driving come from the right (1). A
                    ' higher or equal left surface gives -1.
                    Case 1 'Right wall
                        lastLeftPt = DS.Staging(0).S(MyN).SurfaceL.GetUpperBound(0)
                        lastRightPt = DS.Staging(0).S(MyN).SurfaceR.GetUpperBound(0)
                        If DS.Staging(0).S(MyN).SurfaceL(lastLeftPt).Y < DS.Staging(0).S(MyN).SurfaceR(lastRightPt).Y Then
                            MyDrSide = 1
                        Else
                            MyDrSide = -1
                        End If
                    ' Walls with an index above 1 use the staging entry one index lower and the
                    ' same last-point comparison.
                    Case Else
                        lastLeftPt = DS.Staging(Windex - 1).S(MyN).SurfaceL.GetUpperBound(0)
                        lastRightPt = DS.Staging(Windex - 1).S(MyN).SurfaceR.GetUpperBound(0)
                        If DS.Staging(Windex - 1).S(MyN).SurfaceL(lastLeftPt).Y < DS.Staging(Windex - 1).S(MyN).SurfaceR(lastRightPt).Y Then
                            MyDrSide = 1
                        Else
                            MyDrSide = -1
                        End If
                End Select
            End If
        End If

        ' DriveRES is always the opposite side of MyDrSide, and the resisting-pressure routines
        ' take it in place of MyDrSide.
        Dim DriveRES As Integer
        If MyDrSide = -1 Then DriveRES = 1
        If MyDrSide = 1 Then DriveRES = -1
        If MyDrSide = -1 Then
            If Not MyScratch Is Nothing Then
                MyScratch.WriteMSG(TabIndent & "Acting earth pressures are applied on the left side")
            End If
            If Not MyScratch Is Nothing Then
                MyScratch.WriteMSG(TabIndent & "Resisting earth pressures are applied on the right side")
            End If
            MyXML.Add_SimpleText("Acting earth pressures are applied on the left side.")
            MyXML.Add_SimpleText("Resisting earth pressures are applied on the right side.")
        End If
        If MyDrSide = 1 Then
            If Not MyScratch Is Nothing Then
                MyScratch.WriteMSG(TabIndent & "Acting earth pressures are applied on the right side")
            End If
            If Not MyScratch Is Nothing Then
                MyScratch.WriteMSG(TabIndent & "Resisting earth pressures are applied on the left side")
            End If
            MyXML.Add_SimpleText("Acting earth pressures are applied on the right side.")
            MyXML.Add_SimpleText("Resisting earth pressures are applied on the left side.")
        End If
        ' The chosen driving side is stored on the stage so that later routines and results can
        ' read it.
        MyST.DR_Side = MyDrSide
        ' Net water pressures are placed on the result wall, using the water factors from the
        ' first soil-code case. Any exception is swallowed, so a failure here does not stop the
        ' stage.
        Dim UseNetWaterML_LEM As Boolean = UseNetWaterMethod(MyST, tempUserCode.S(0))
        Try
            Place_NetWaterPressuresToWall(MyN, DS.Staging(Windex).Wres, MyDrSide, tempUserCode.S(0).F_WaterDR, tempUserCode.S(0).F_WaterRES, UseNetWaterML_LEM)
        Catch ex As Exception
        End Try
        Calc_Message = "Stage " & MyN & " Calculations ****************************" & ControlChars.CrLf
        Calc_Message = Calc_Message & "Conventional: Driving Pressure Calculations Check if Wedge Solution must be used" & ControlChars.CrLf
        If Not MyScratch Is Nothing Then
            MyScratch.WriteMSG(TabIndent & "Conventional: Driving Pressure Calculations Check if Wedge Solution must be used")
        End If
        Try
            Update_TXTbox(TXT_Up, Calc_Message)
        Catch ex As Exception
        End Try
        ' Seismic water and soil increments are reset to zero first. If the seismic step is
        ' skipped, they stay zero.
        MyST.EQ_FEQwater = 0.0
        MyST.EQ_FEQsoil = 0.0
        ' Seismic pressures run only when the code's F_EQ is nonzero.
        If tempUserCode.S(0).F_EQ <> 0 Then
            EchoString = ""
            ' On two-wall sections, EQ_SeismicModeTwoWalls picks which walls get seismic loads: 0
            ' means both, 1 skips wall 1, and 2 skips wall 0. The GoTo jumps past the calculation
            ' and its log output.
            If DS.UseRightWall Then
                Select Case DS.EQ_SeismicModeTwoWalls
                    Case 0
                    Case 1
                        If Windex = 1 Then GoTo SkipEQ
                    Case 2
                        If Windex = 0 Then GoTo SkipEQ
                End Select
            End If
            Calculate_Seismic_Pres(MyN, MyDrSide, MyW, MyST, DS.Staging(Windex).Water, DS.MyInfo, MyB, tempUserCode, False, EchoString, True, False, DS, Windex, UseCustomLineMode, MySoils, TabIndent & ControlChars.Tab, True, MyXML, MyScratch, P3)
            If Not MyScratch Is Nothing Then
                MyScratch.WriteMSG(EchoString)
            End If
            EchoString = ""
        End If
' SingleStageSurfaceAlpha decides whether the driving-side ground can be treated as one slope and
' returns that angle in DriveD. The Boolean is flipped with the side, so the ground behind the
' driving face is examined.
SkipEQ:
        If MyDrSide > 0 Then
            UseAnySolutionAngle = SingleStageSurfaceAlpha(DriveD, MyST, False)
        Else
            UseAnySolutionAngle = SingleStageSurfaceAlpha(DriveD, MyST, True)
        End If

        ' When every wall is inactive, the single-angle path is forced to save time. This branch
        ' cannot run here, because the same condition already exits the method at the top.
        If MyST.AnyWallIsActive = False Then
            MyXML.Add_SimpleText("All walls are inactive. Speed up calculation & run pressures with single angle")
            UseAnySolutionAngle = True
        End If
        ' With a single nonzero slope angle, the closed-form Ka solution is used unless the user
        ' forces a wedge search (Wedge_ForceACT). In that case control jumps to the wedge label
        ' for either driving side.
        If UseAnySolutionAngle = True And Not DriveD = 0.0 Then
            If MyST.WedgeSettings.Wedge_ForceACT Then
                If MyDrSide = 1 Then
                    Calc_Message = "Wall: User forces driving wedge analysis on left wall (center region) stage" & MyN
                    MyXML.Add_SimpleText(Calc_Message)
                    Calc_Message = Calc_Message & ControlChars.CrLf
                    Try
                        Update_TXTbox(TXT_Up, Calc_Message)
                        If Not MyScratch Is Nothing Then
                            MyScratch.WriteMSG(TabIndent & Calc_Message)
                        End If
                    Catch ex As Exception
                    End Try
                    GoTo Driving_Wedge_Solution
                ElseIf MyDrSide = -1 Then
                    Calc_Message = "Wall: User forces driving wedge analysis on right wall (center region) stage " & MyN

                    MyXML.Add_SimpleText(Calc_Message)
                    Calc_Message = Calc_Message & ControlChars.CrLf
                    Try
                        Update_TXTbox(TXT_Up, Calc_Message)
                        If Not MyScratch Is Nothing Then
                            MyScratch.WriteMSG(TabIndent & Calc_Message)
                        End If
                    Catch ex As Exception
                    End Try
                    GoTo Driving_Wedge_Solution
                End If
            End If
            'Add single surface Angle Solution
            Calc_Message = "Calculate driving pressures with a single surface angle " & Math.Round(DriveD * 180.0# / Math.PI, 3) & " deg, and Ka equation stage " & MyN
            ' DriveD is converted from radians for the message, so for example 0.2618 rad is
            ' reported as 15.0 deg.
            MyXML.Add_SimpleText(Calc_Message)
            Calc_Message = Calc_Message & ControlChars.CrLf
            Try
                Update_TXTbox(TXT_Up, Calc_Message)
                If Not MyScratch Is Nothing Then
                    MyScratch.WriteMSG(TabIndent & Calc_Message)
                End If
            Catch ex As Exception
            End Try
            ' Marking the single-angle solution done here keeps SetupActiveEarthPressuresInitial
            ' from running again after the jump.
            SINGLEPRES_SOLVED = True
            ' RT wall angles are set only when this pass is not transferring impact from another
            ' wall (ImpactFromWallIndex < 0).
            If MyWinst.UseRT_Wall And ImpactFromWallIndex < 0 Then
                Set_RT_Wall_Angles(DS.Staging(Windex).RT_Wal, MyW, MyWinst)
            End If
            EchoString = ""
            ' Drive_Ka_Alpha_DFR builds the driving pressures from the single surface angle. Its
            ' text goes into EchoString, which is copied to the scratch log and then cleared.
            Drive_Ka_Alpha_DFR(MyN, MyW, MyST, MyDrSide, DriveD, 0, False, True, EchoString, TabIndent & ControlChars.Tab, MyXML, MyWinst, P3.Soils, P3.GeneralInfo)
            If Not MyScratch Is Nothing Then
                MyScratch.WriteMSG(EchoString)
            End If
            EchoString = ""
            EchoString = ""
            ' Minimum clay pressures are checked right after the Ka solution, so that low or
            ' negative active pressures in cohesive layers are raised.
            Drive_ShMIN_Clays(MyN, MyW, MyDrSide, MyST, MyB, True, MySoils, tempUserCode, EchoString, TabIndent, MyXML, P3.GeneralInfo)
            If Not MyScratch Is Nothing Then
                MyScratch.WriteMSG(EchoString)
            End If
            EchoString = ""
            ' The wedge search below is skipped because the driving pressures already exist.
            GoTo SKIP_Driving_Pres
        End If
        ' A single-angle case with an angle that rounds to zero (flat ground) needs no wedge
        ' search either. SINGLEPRES_SOLVED stays False, so the initial active setup below builds
        ' the pressures.
        If UseAnySolutionAngle = True And Math.Round(DriveD, 3) = 0.0 Then GoTo SKIP_Driving_Pres
' The wedge search is reached in three ways: by falling through when the ground is not a single
' slope, by a forced wedge, or when neither branch above jumped away.
Driving_Wedge_Solution:
        If Windex = 0 Then
            Calc_Message = "Left wall: Driving pressures wedge solution under progress for stage " & MyN & ControlChars.CrLf
            Try
                Update_TXTbox(TXT_Up, Calc_Message)
                If Not MyScratch Is Nothing Then
                    MyScratch.WriteMSG(TabIndent & Calc_Message)
                End If
            Catch ex As Exception
            End Try
            ' The left wall compares the stage against itself. A right wall passes the left wall's
            ' stage for the same step as the second stage argument.
            UseWedge_Resistant_Solution = Check_Slope_Active_Solution(MyN, MyW, MyGWTY, 1.0#, MyST, MyST, MyDrSide, MyW.iExc(MyN), MyI.UnitSystem, MySoils, tempUserCode, DS, TXT_Up, UseCustomLineMode, MyFRM, SetWallInclinesForMinPressureOpts, ANALYZE_3DAction_Driving, MyWinst, MyScratch, P3, Windex)
        ElseIf Windex >= 1 And DS.UseRightWall = True Then
            Calc_Message = "Right wall: Driving pressures wedge solution under progress for stage " & MyN & ControlChars.CrLf
            Try
                Update_TXTbox(TXT_Up, Calc_Message)
                If Not MyScratch Is Nothing Then
                    MyScratch.WriteMSG(TabIndent & Calc_Message)
                End If
            Catch ex As Exception
            End Try
            UseWedge_Resistant_Solution = Check_Slope_Active_Solution(MyN, MyW, MyGWTY, 1.0#, MyST, DS.Staging(0).S(MyN), MyDrSide, MyW.iExc(MyN), MyI.UnitSystem, MySoils, tempUserCode, DS, TXT_Up, UseCustomLineMode, MyFRM, SetWallInclinesForMinPressureOpts, ANALYZE_3DAction_Driving, MyWinst, MyScratch, P3, Windex)
        End If
' The 3D ratio step is skipped for ShapeType 2. When it runs, it fills Drive_3D_RatioResults,
' which is used later once a method marks the driving pressures as solved.
SKIP_Driving_Pres:
        If MyST.Drive_Use3D = True And DS.ShapeType <> 2 Then
            Set3D_AnalysisRatios(MyN, MyST, MyW, DS, MySoils, SA, MyDrSide, SetWallInclinesForMinPressureOpts, MyB, MyST.Drive_3D_RatioResults, MyFRM, TXT_Up, DS_Index, Windex, MyScratch, False, P3)
        End If
        ' The condition reads as (SINGLEPRES_SOLVED = False) = True, so the initial active
        ' pressures are built only when no single-angle solution was made.
        If SINGLEPRES_SOLVED = False = True Then
            SetupActiveEarthPressuresInitial(MyN, DS, MyDrSide, MyW, MyST, EchoString, TabIndent,
                                                  MyXML, MyWinst, Windex, TXT_Up, MySoils, MyScratch, P3.Soils)
            SINGLEPRES_SOLVED = True
        End If
        ' Method 0 keeps the pressures already built, applies the minimum clay and
        ' minimum-pressure options, and jumps past the method selection below.
        If MyST.Drive_PressureMethod = 0 Or (MyST.Drive_PressureMethod = 9 And SINGLEPRES_SOLVED = False) Then
            EchoString = ""
            Drive_ShMIN_Clays(MyN, MyW, MyDrSide, MyST, MyB, True, MySoils, tempUserCode, EchoString, TabIndent, MyXML, P3.GeneralInfo)
            If Not MyScratch Is Nothing Then
                MyScratch.WriteMSG(EchoString)
            End If
            EchoString = ""
            ' The minimum active pressures and spring minimums are applied only when
            ' OptApplyToActivePressures is on and a Type above 0 is chosen.
            If MyST.MinPressureOpts.OptApplyToActivePressures = True And MyST.MinPressureOpts.Type > 0 Then
                MyST.MinPressureOpts.SetMinActivePressures(MyW, MyN, MyDrSide, MyST, DS, Windex, -1)
                MyST.MinPressureOpts.SetSpringMinR(MyW, MyN, MyDrSide, MyST, DS, Windex)
            End If

            GoTo SKIP_Drive_Preesures_AREADY_SOLVED
        Else

            ' Other methods get the same minimum step here, before their own pressures are built.
            ' The unconditional call after the surcharges applies it again to the final pressures.
            If MyST.MinPressureOpts.OptApplyToActivePressures = True And MyST.MinPressureOpts.Type > 0 Then
                MyST.MinPressureOpts.SetMinActivePressures(MyW, MyN, MyDrSide, MyST, DS, Windex, -1)
                MyST.MinPressureOpts.SetSpringMinR(MyW, MyN, MyDrSide, MyST, DS, Windex)
            End If
        End If

        ' Method 1 sets at-rest driving pressures. The DRIVE_AT_REST label inside this block is
        ' also the fallback for the methods that need an excavation.
        If MyST.Drive_PressureMethod = 1 Then
DRIVE_AT_REST: If Not MyScratch Is Nothing Then
                MyScratch.WriteMSG(TabIndent & "* Driving earth pressures are set to at-rest (ko) for stage " & MyN)
            End If
            Drive_Ko(MyN, MyW, MyDrSide)
            EchoString = ""
            ' RecheckSKo_ForWedgeSolution runs after Drive_Ko so the at-rest values can be checked
            ' against the wedge results.
            RecheckSKo_ForWedgeSolution(MyN, MyDrSide, MyW, MyST, EchoString, TabIndent)
            If Not MyScratch Is Nothing Then
                MyScratch.WriteMSG(EchoString)
            End If
            EchoString = ""
        Else
            Select Case MyST.Drive_PressureMethod
                ' Case 8 first sets at-rest pressures and updates the Ka springs. Drive_KaKo then
                ' combines them using the stage ratio Drive_KaKoRat.
                Case 8 'Drive at Rest
                    If Not MyScratch Is Nothing Then
                        MyScratch.WriteMSG(TabIndent & "* Driving earth pressures are set to at-rest (ko) for stage " & MyN)
                    End If
                    Drive_Ko(MyN, MyW, MyDrSide)
                    EchoString = ""
                    RecheckSKo_ForWedgeSolution(MyN, MyDrSide, MyW, MyST, EchoString, TabIndent)
                    MODIFY_WALLsprings_ChangeKa(Windex, MyW, MyN, DS.Soil_Changes, MyST, DS.ProjectInfo.UnitSystem, MySoils, DS.ProjectInfo, False, MyWinst, 1.0#)
                    Drive_KaKo(MyN, MyW, MyDrSide, MyST.Drive_KaKoRat)
                    If Not MyScratch Is Nothing Then
                        MyScratch.WriteMSG(EchoString)
                    End If
                    EchoString = ""
                Case 3 'trapezoid method
                    ' The last left-surface point at the same elevation as the first right-surface
                    ' point means there is no excavation step. The trapezoid method needs an
                    ' excavation height, so it falls back to at-rest.
                    If MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).Y = MyST.SurfaceR(0).Y Then
                        EchoString = ""
                        If Not MyScratch Is Nothing Then
                            MyScratch.WriteMSG(TabIndent & "* In this stage there is no excavation, Ka-Trapezoid method cannot be applied, solution automatically reverted to at-rest for stage " & MyN)
                        End If
                        MyXML.Add_SimpleText("No excavation in current stage, Ka-Trapezoid method cannot be applied. Solution automatically reverted to at-rest conditions.")
                        GoTo DRIVE_AT_REST
                    End If
                    EchoString = ""
                    ' Drive_Ka_Trap takes the stage multiplier and the top and bottom triangle
                    ' heights. The other trapezoid cases below pass fixed values in place of
                    ' these.
                    Drive_Ka_Trap(MyN, MyW, MyDrSide, MyST.Drive_Ka_Mult, MyST.Drive_Ka_Htri, MyST.Drive_Ka_HtriBot, MyST.UseWallFRA, MyST, MyB, MySoils, tempUserCode, SINGLEPRES_SOLVED, EchoString, TabIndent, MyXML, DS, Windex, MyWinst, True, P3.Soils)
                    If Not MyScratch Is Nothing Then
                        MyScratch.WriteMSG(EchoString)
                    End If
                    EchoString = ""
                    DRIVEPRESSURESOLVED = True
                ' Case 15 uses the trapezoid routine with fixed arguments and the same
                ' no-excavation fallback.
                Case 15 'CTA-2017'
                    If MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).Y = MyST.SurfaceR(0).Y Then
                        EchoString = ""
                        If Not MyScratch Is Nothing Then
                            MyScratch.WriteMSG(TabIndent & "* In this stage there is no excavation, CTA-2017 method cannot be applied, solution automatically reverted to at-rest for stage " & MyN)
                        End If
                        MyXML.Add_SimpleText("No excavation in current stage, Ka-Trapezoid method cannot be applied. Solution automatically reverted to at-rest conditions.")
                        GoTo DRIVE_AT_REST
                    End If
                    EchoString = ""
                    ' The minimum-pressure type is set to 7, which the inline comment ties to
                    ' clays, before the pressures are built. This change stays on the stage for
                    ' the later minimum-pressure calls.
                    MyST.MinPressureOpts.Type = 7 'Ensure Min Pressure Option is set to clays
                    Drive_Ka_Trap(MyN, MyW, MyDrSide, 1.4, 20.0, 0.0, MyST.UseWallFRA, MyST, MyB, MySoils, tempUserCode, SINGLEPRES_SOLVED, EchoString, TabIndent, MyXML, DS, Windex, MyWinst, True, P3.Soils)
                    ' The passive wall friction percentage on the wall section is capped at 25.
                    ' This changes the stored wall data, not only this stage.
                    DS.Staging(Windex).MyWall.DFRP = Math.Min(DS.Staging(Windex).MyWall.DFRP, 25.0)
                    MyXML.Add_SimpleText("Passive wall friction percentage limited to 25% of " & GREEK_PHI & ", per CTA-17")
                    If Not MyScratch Is Nothing Then
                        MyScratch.WriteMSG(EchoString)
                    End If
                    EchoString = ""
                    DRIVEPRESSURESOLVED = True
                Case 2 'Peck's original method'
                    EchoString = ""
                    Drive_Peck(MyN, MyW, MyDrSide, MyST.mClay, MyST.Use50PerCentLimitStiffProfiles, EchoString, TabIndent & ControlChars.Tab, UseAnySolutionAngle, DriveD, MyXML, P3.Soils, P3.GeneralInfo, MyST.FHWA_PECK_SOFT_CLAY_METHOD)
                    If Not MyScratch Is Nothing Then
                        MyScratch.WriteMSG(EchoString)
                    End If
                    DRIVEPRESSURESOLVED = True
                ' Cases 5 and 12 share the excavation height and then differ only in which
                ' two-step routine runs.
                Case 5, 12
                    Dim HEX As Double
                    ' HEX is the excavation height between the surface node and the excavation
                    ' node. For example, El. 100 and El. 88 give HEX = 12.
                    HEX = MyW.EL(MyW.iSur(MyN)) - MyW.EL(MyW.iExc(MyN))
                    EchoString = ""
                    Select Case MyST.Drive_PressureMethod
                        Case 5
                            Drive_TwoStep(MyN, MyDrSide, MyW, MyST, MyGWTY, HEX, EchoString, TabIndent, MyXML, P3.GeneralInfo)
                        Case 12
                            Drive_TwoStepUser(MyN, MyDrSide, MyW, MyST, MyGWTY, HEX, EchoString, TabIndent, MyXML, P3.GeneralInfo)
                    End Select
                    If Not MyScratch Is Nothing Then
                        MyScratch.WriteMSG(EchoString)
                    End If
                    EchoString = ""
                    Drive_ShMIN_Clays(MyN, MyW, MyDrSide, MyST, MyB, False, MySoils, tempUserCode, EchoString, TabIndent, MyXML, P3.GeneralInfo)
                    If Not MyScratch Is Nothing Then
                        MyScratch.WriteMSG(EchoString)
                    End If
                    EchoString = ""
                ' The method routines for cases 6, 14, 7 and 10 run inside Try blocks.
                ' DRIVEPRESSURESOLVED is set only when the routine finishes without an exception.
                Case 6 'FHWA-Pressures with Driving & Resisting Relationships'
                    Try
                        FHWA_PRESSURES(MyN, DS, MyI, MyW, MyST, MyGWTY, MySP, MyB, MySoils, tempUserCode, Windex, SINGLEPRES_SOLVED, UseCustomLineMode, MyXML, UseAnySolutionAngle, DriveD, MyDrSide, MyWinst, MyScratch, P3)
                        DRIVEPRESSURESOLVED = True
                    Catch ex As Exception
                    End Try
                Case 14 'AASHTO-Temporary Braced Excavation-Pressures with Driving & Resisting Relationships '
                    Try
                        AASHTO_TEMP_WORKS_PRESSURES(MyN, DS, MyI, MyW, MyST, MyGWTY, MySP, MyB, MySoils, tempUserCode, Windex, SINGLEPRES_SOLVED, UseCustomLineMode, MyXML, UseAnySolutionAngle, DriveD, MyDrSide, MyWinst, MyScratch, P3)
                        DRIVEPRESSURESOLVED = True
                    Catch ex As Exception
                    End Try
                Case 7 'Adaptive Apparent'
                    Try
                        Drive_AdaptiveAparent(MyN, DS, MyI, MyW, MyST, MyGWTY, MySP, MyB, MySoils, tempUserCode, Windex, SINGLEPRES_SOLVED, UseCustomLineMode, MyXML, UseAnySolutionAngle, DriveD, MyWinst, MyScratch, P3)
                        DRIVEPRESSURESOLVED = True
                    Catch ex As Exception
                    End Try
                Case 10 'German'
                    Try
                        Dim MYGEAB As New MOD_GermanEAB.EABmethods()
                        MYGEAB.Analyze(MyW, Windex, MyDrSide, MyN, DS, MyST, PassiveAngleSolutionMatch, UseAnySolutionAngle, DriveD, MyXML, MySoils, MyWinst, P3.Soils, P3)
                        DRIVEPRESSURESOLVED = True
                    Catch ex As Exception
                    End Try
                ' Case 11 does not set DRIVEPRESSURESOLVED, so the 3D spring adjustment below is
                ' not applied for it.
                Case 11 'WMATA-AASHTO
                    MOD_WMATA.WMATA_METHODS.SetEarthPressures(MyN, MyW, DS, Windex, MyST, MyXML, P3.WallSections, MyDrSide, MySoils, MyWinst, P3)
                Case 13 'NYC DEP: Driving Pressures with First Cut Off Cofferdam
                    If MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).Y = MyST.SurfaceR(0).Y Then
                        EchoString = ""
                        If Not MyScratch Is Nothing Then
                            MyScratch.WriteMSG(TabIndent & "* In this stage there is no excavation, NY DEP method cannot be applied, solution automatically reverted to at-rest for stage " & MyN)
                        End If
                        MyXML.Add_SimpleText("No excavation in current stage, NYC DEP method cannot be applied. Solution automatically reverted to at-rest conditions.")
                        GoTo DRIVE_AT_REST
                    End If
                    EchoString = ""
                    MyXML.Add_SimpleText("NYC DEP approach (0.8 Ka) max apparent pressures, with 10%H top and 20%H bottom triangular pressure")
                    ' The trapezoid arguments 10 and 20 match the 10%H top and 20%H bottom
                    ' triangles stated in the report line above.
                    Drive_Ka_Trap(MyN, MyW, MyDrSide, 1.36, 10, 20, False, MyST, MyB, MySoils, tempUserCode, SINGLEPRES_SOLVED, EchoString, TabIndent, MyXML, DS, Windex, MyWinst, True, P3.Soils)
                    If Not MyScratch Is Nothing Then
                        MyScratch.WriteMSG(EchoString)
                    End If
                    EchoString = ""
                    ' DRIVEPRESSURESOLVED stays False for case 13, so the 3D ratio adjustment is
                    ' skipped for it.
                    DRIVEPRESSURESOLVED = False 'Solution not complete due to maximum pressures constraints applied below after
                    MyXML.Add_SimpleText("NYC DEP min surcharge = 3ft of top soil x Ka above excavation")
                    ' The minimum surcharge is added after the trapezoid pressures, as the report
                    ' line describes.
                    NYC_DEP_MinSurcharge(MyST, MyW, MyN, MyI, MySoils, MyWinst)
                Case 16 'Schnabel.
                    If MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).Y = MyST.SurfaceR(0).Y Then
                        EchoString = ""
                        If Not MyScratch Is Nothing Then
                            MyScratch.WriteMSG(TabIndent & "* In this stage there is no excavation, Schnabel method cannot be applied, solution automatically reverted to at-rest for stage " & MyN)
                        End If
                        MyXML.Add_SimpleText("No excavation in current stage, Schnabel method cannot be applied. Solution automatically reverted to at-rest conditions.")
                        GoTo DRIVE_AT_REST
                    End If
                    EchoString = ""
                    Drive_Schabel1982(MyN, DS, MyI, MyW, MyST, MyGWTY, MySP, MyB, MySoils, tempUserCode, Windex, SINGLEPRES_SOLVED, UseCustomLineMode, MyXML, UseAnySolutionAngle, DriveD, MyWinst, MyScratch, P3)
            End Select
        End If
' Method 0 rejoins here. The 3D ratios scale the soil springs only when a method set
' DRIVEPRESSURESOLVED and the ratio elevations exist and were calculated.
SKIP_Drive_Preesures_AREADY_SOLVED:
        If DRIVEPRESSURESOLVED = True And MyST.Drive_Use3D = True Then
            If (MyST.Drive_3D_RatioResults.EL IsNot Nothing) And (MyST.Drive_3D_RatioResults.IsCalculated = True) Then
                SA.AdjustSoilSpringsFor3DpressRat(MyW, MyN, MyST.Drive_3D_RatioResults, MyDrSide)
            End If
        End If
        ' Vertical surcharge stresses are added on top of the driving pressures for every method.
        ' This includes method 4, whose custom values are set after this point.
        DeepCalculator.CalculateVerticalImpactStressesWithLogic(MyW, MyST, MyN, DS, tempUserCode, SoilCase1, StrD, MyDrSide,
                                                 False, 1.0, Windex, MySoils, MyWinst, MyB, DS.OptUseDistributionSurchargeApproachLEM, True, UseWedge_Resistant_Solution, MyWinst, MyScratch, P3) 'Added 03_19_2023
        ' Compaction roller surcharges are added next, with a factor of 1.0.
        CompactionPressureCalculator.CalculateCompactorSurchargesRollerLoad(MyST.RollerCompact, MyN, MyW, MyST, MyDrSide, 1.0) 'Added 03_21_2023 per NC DOT

        'Enforce minimum earth pressures
        MyST.MinPressureOpts.SetMinActivePressures(MyW, MyN, MyDrSide, MyST, DS, Windex, -1)
        ' The minimum active pressures and spring minimums run again, so the finished driving
        ' side, surcharges included, meets the minimum.
        MyST.MinPressureOpts.SetSpringMinR(MyW, MyN, MyDrSide, MyST, DS, Windex)
        ' Single-wall sections have no neighbour wall, so the impact transfer is skipped.
        If DS.UseRightWall = False Then
            GoTo SKIP_ADD_DRIVE_SURCHARGE
        Else
            ' Impact is transferred only when this pass names another wall as the source.
            If ImpactFromWallIndex >= 0 And ImpactFromWallIndex <> Windex Then
                Calc_Message = "Stage " & MyN & " Calculations ************" & ControlChars.CrLf
                Calc_Message = Calc_Message & "Calculating Impact from wall:" & ImpactFromWallIndex & ": " & DS.MyWall(ImpactFromWallIndex).Name
                Calc_Message = Calc_Message & " on wall: " & Windex & ": " & DS.Staging(Windex).MyWall.Name & ControlChars.CrLf
                MyXML.Add_SimpleText(" ")
                MyXML.Add_SimpleText("Calculate impact thrust from wall:" & ImpactFromWallIndex & ": " & DS.MyWall(ImpactFromWallIndex).Name &
                             " on wall: " & Windex & ": " & DS.Staging(Windex).MyWall.Name)
                Try
                    Update_TXTbox(TXT_Up, Calc_Message)
                    If Not MyScratch Is Nothing Then
                        MyScratch.WriteMSG(TabIndent & Calc_Message)
                    End If
                Catch ex As Exception
                End Try
                EchoString = ""
                Dim WIndexMin As Integer, WIndexMax As Integer
                Dim IMPACTFACTOR_CALC As Double
                Dim loadRightB As Boolean
                ' The impact factor is always computed with the lower-indexed wall first,
                ' whichever wall is the source. For example, a source of 1 and a target of 0 give
                ' WIndexMin = 0 and WIndexMax = 1.
                WIndexMin = Math.Min(ImpactFromWallIndex, Windex)
                WIndexMax = Math.Max(ImpactFromWallIndex, Windex)
                IMPACTFACTOR_CALC = DeepCalculator.SteppedWalls_ImpactFactor(MyN, DS.Staging(WIndexMin).MyWall, DS.Staging(WIndexMax).MyWall, DS.Staging(WIndexMin).S(MyN),
                                                              DS.Staging(WIndexMax).S(MyN), loadRightB, EchoString, TabIndent, True, MyXML, DS.ProjectInfo)
                If Not EchoString = "" Then
                    If Not MyScratch Is Nothing Then
                        MyScratch.WriteMSG(EchoString)
                    End If
                End If
                EchoString = ""
                ' Stresses move from the source wall's results into this wall's results, scaled by
                ' IMPACTFACTOR_CALC.
                DeepCalculator.SetImpactStresses_MyWToW2(MyN, DS.Staging(ImpactFromWallIndex).Wres, DS.Staging(Windex).Wres, DS.Staging(ImpactFromWallIndex).S(MyN), MyST, MyDrSide, IMPACTFACTOR_CALC, EchoString, TabIndent, True, MyXML, DS.ProjectInfo)
                If Not EchoString = "" Then
                    If Not MyScratch Is Nothing Then
                        MyScratch.WriteMSG(EchoString)
                    End If
                End If
                EchoString = ""
                ' A source wall of RT type adds bearing surcharge. Its abutment piles add effects
                ' only when that wall is active in the stage.
                If DS.MyWall(ImpactFromWallIndex).UseRT_Wall Then
                    CALC_RT_Wall_ImpactSurchargeBearing(MyN, DS.Staging(ImpactFromWallIndex).RT_Wal, DS.Staging(Windex).Wres, MyST, Windex, DS, DS.Staging(Windex).MyWall, P3)

                    If DS.WallIsActive(MyN, ImpactFromWallIndex) = True Then
                        DeepCalculator.CalculateAbutmentPileEffectsOnWall(DS.Staging(ImpactFromWallIndex).RT_Wal, MyST, MyN, DS, tempUserCode, SoilCase1, EchoString, MyDrSide, False, 1.0, ImpactFromWallIndex, Windex, MySoils, DS.Staging(Windex).Wres, DS.Staging(Windex).MyWall, MyScratch, P3)
                    End If
                End If
            End If
        End If
SKIP_ADD_DRIVE_SURCHARGE:
        ' Method 4 applies the user-defined driving pressures after the surcharge and impact
        ' steps. Because of this, the custom values are set after those additions.
        If MyST.Drive_PressureMethod = 4 Then
            MyXML.Add_SimpleText("Driving lateral earth pressures from user defined values:")
            Drive_Custom(MyN, MyDrSide, MyW, MyST)
        End If
        ' DriveType_PressuresBelowGrade replaces the driving pressures below subgrade. Cases 2 and
        ' 4 first refresh the Ka springs and then recheck minimum clay pressures. Case 1 sets zero
        ' pressures, and case 3 uses the user slope method. Other values leave the pressures
        ' unchanged.
        Select Case MyST.DriveType_PressuresBelowGrade
            Case 2 'Use ACTIVE pressures below excavation subgrade
                MyXML.Add_SimpleText("Active lateral driving soil pressures defined below excavation subgrade.")
                MODIFY_WALLsprings_ChangeKa(Windex, MyW, MyN, DS.Soil_Changes, MyST, DS.ProjectInfo.UnitSystem, MySoils, DS.ProjectInfo, False, MyWinst, 1.0#)
                Drive_Ka_BelowSubgrade(MyN, MyDrSide, MyW)
                EchoString = ""
                Drive_ShMIN_Clays(MyN, MyW, MyDrSide, MyST, MyB, False, MySoils, tempUserCode, EchoString, TabIndent, MyXML, P3.GeneralInfo)
                If Not MyScratch Is Nothing Then
                    MyScratch.WriteMSG(EchoString)
                End If
                EchoString = ""
            Case 1 'Use ZERO Pressures below excavation subgrade
                MyXML.Add_SimpleText("Zero lateral driving soil pressures defined below excavation subgrade.")
                Drive_Zero_BelowSubgrade(MyN, MyDrSide, MyW)
            Case 3
                MyXML.Add_SimpleText("Active lateral pressures below excavation subgrade with user defined pressure and slopes.")
                Drive_UserDefinedSlopeMethod(MyN, MyDrSide, MyW, MyST, DS, True, MyXML)
            Case 4 'NYC DEP Method below excavation subgrade
                MyXML.Add_SimpleText("NYC DEP lateral driving soil pressures defined below excavation subgrade.")
                MODIFY_WALLsprings_ChangeKa(Windex, MyW, MyN, DS.Soil_Changes, MyST, DS.ProjectInfo.UnitSystem, MySoils, DS.ProjectInfo, False, MyWinst, 1.0#)
                SetActBelowExcNYCDEP(MyW, MyN, DriveD, MyDrSide, MyST, MyWinst)
                EchoString = ""
                Drive_ShMIN_Clays(MyN, MyW, MyDrSide, MyST, MyB, False, MySoils, tempUserCode, EchoString, TabIndent, MyXML, DS.ProjectInfo)
                If Not MyScratch Is Nothing Then
                    MyScratch.WriteMSG(EchoString)
                End If
                EchoString = ""
        End Select
        ' Method 9 multiplies the driving pressures by Drive_Ka_Mult last, after the
        ' below-subgrade replacement.
        If MyST.Drive_PressureMethod = 9 Then
            If Not MyScratch Is Nothing Then
                MyScratch.WriteMSG(TabIndent & "* Driving earth pressures are set to active Ka x LF for stage " & MyN)
            End If
            EchoString = ""
            Drive_KaMult(MyN, MyW, MyDrSide, MyST.Drive_Ka_Mult)
            If Not MyScratch Is Nothing Then
                MyScratch.WriteMSG(EchoString)
            End If
            EchoString = ""
        End If

        ' The Boolean is the reverse of the driving-side call, so the slope checked is the ground
        ' in front of the wall on the resisting side.
        If MyDrSide > 0 Then
            UseSingleAlphaSolutionDrivePressures = SingleStageSurfaceAlpha(PassiveAngleD, MyST, True)
        Else
            UseSingleAlphaSolutionDrivePressures = SingleStageSurfaceAlpha(PassiveAngleD, MyST, False)
        End If
        If MyST.AnyWallIsActive = False Then
            MyXML.Add_SimpleText("All walls are inactive. Speed up calculation & run passive pressures with single angle")
            UseSingleAlphaSolutionDrivePressures = True
        End If
        ' For non-RT walls, an inclined wall also forces the single-angle Kp path, even on flat
        ' ground.
        Dim IsVertRtWall As Boolean
        If UseSingleAlphaSolutionDrivePressures = True Then
            IsVertRtWall = False
            If MyWinst.UseRT_Wall = False Then IsVertRtWall = MyWinst.WallIsInclined
            ' Kp by equation is used for a sloped passive surface, for seismic stages, or for
            ' inclined walls. Flat ground without these keeps WedgeSolve_Passive False, so the Kp
            ' routines further below build the passive pressures.
            If Not PassiveAngleD = 0.0# Or MyST.EQ_Use Or IsVertRtWall Then
                ' A forced passive wedge applies only to two-wall sections, for the left wall when
                ' resisting is on the right and for the right wall when resisting is on the left.
                If MyST.WedgeSettings.Wedge_ForcePAS = True And DS.UseRightWall = True Then
                    If DriveRES = 1 And Windex = 0 Then
                        Calc_Message = "Wall: User forces passive wedge analysis on left wall (center region)" & MyN & ControlChars.CrLf
                        MyXML.Add_SimpleText("User forces use of passive wedge analysis used on left wall (center region).")
                        Try
                            Update_TXTbox(TXT_Up, Calc_Message)
                            If Not MyScratch Is Nothing Then
                                MyScratch.WriteMSG(TabIndent & Calc_Message)
                            End If
                        Catch ex As Exception
                        End Try
                        GoTo Jump_to_Resist_3D_Calculations
                    End If
                    If DriveRES = -1 And Windex = 1 Then
                        Calc_Message = "Wall: User forces passive wedge analysis on right wall (center region)" & MyN & ControlChars.CrLf
                        MyXML.Add_SimpleText("User forces use of passive wedge analysis used on right wall (center region).")
                        Try
                            Update_TXTbox(TXT_Up, Calc_Message)
                            If Not MyScratch Is Nothing Then
                                MyScratch.WriteMSG(TabIndent & Calc_Message)
                            End If
                        Catch ex As Exception
                        End Try
                        GoTo Jump_to_Resist_3D_Calculations
                    End If
                End If
                Calc_Message = "Wall: Resisting pressures with single surface angle and Kp equation." & MyN & ControlChars.CrLf
                MyXML.Add_SimpleText("Passive earth pressures calculated with single angle and Kp equation for stage: " & MyST.Name)
                Try
                    Update_TXTbox(TXT_Up, Calc_Message)
                    If Not MyScratch Is Nothing Then
                        MyScratch.WriteMSG(TabIndent & Calc_Message)
                    End If
                Catch ex As Exception
                End Try
                ' WedgeSolve_Passive here marks that passive pressures already exist. Later
                ' resisting methods then skip the wall-friction recalculation.
                WedgeSolve_Passive = True
                ' The stage's equation index is passed on to Resist_Kp_Alpha_DFR. The report line
                ' matches cases 0 to 5, and any other value writes no description.
                test_temp = MyST.RESIST_KP_EQUATION_DFR
                Select Case MyST.RESIST_KP_EQUATION_DFR
                    Case 0
                        MyXML.Add_SimpleText("Passive pressure coefficients with Rankine or Coulomb equations.")
                    Case 1
                        MyXML.Add_SimpleText("Passive pressure coefficients in accordance with Caquot-Kerisel tables.")
                    Case 2
                        MyXML.Add_SimpleText("Passive pressure coefficients in accordance with NAVFAC DM7.2 fitted equations Figure 6.")
                    Case 3
                        MyXML.Add_SimpleText("Passive pressure coefficients according to Lancellotta.")
                    Case 4
                        MyXML.Add_SimpleText("Passive pressure coefficients according to EC7 equation C.6 analytical procedure.")
                    Case 5
                        MyXML.Add_SimpleText("Passive pressure coefficients according to EC7 equation as modified by Orr & Babatunde, 2017.")
                End Select
                EchoString = ControlChars.CrLf & TabIndent & ControlChars.Tab & "* Wall: Resisting pressures with single surface angle and Kp equation stage " & MyN & ControlChars.CrLf
                Resist_Kp_Alpha_DFR(MyN, MyW, MyST, MyDrSide, PassiveAngleD, test_temp, False, True, EchoString, TabIndent & ControlChars.Tab, tempUserCode, MyXML, MyWinst, P3.Soils, P3.GeneralInfo)
                If Not MyScratch Is Nothing Then
                    MyScratch.WriteMSG(EchoString)
                End If
                EchoString = ""
            End If
            ' With 3D resisting enabled, the passive wedge search still runs after the
            ' single-angle solution. Otherwise it is skipped.
            If MyST.RES_Use3D Then GoTo Jump_to_Resist_3D_Calculations
            GoTo SKIP_CHECK_WEDGE_SOLUTION_RESIST
        End If
        Calc_Message = "Stage " & MyN & " Calculations ************" & ControlChars.CrLf
        Calc_Message = Calc_Message & "Conventional: Resisting Pressure Calculations Check if Wedge Solution must be used" & ControlChars.CrLf
        Try
            Update_TXTbox(TXT_Up, Calc_Message)
        Catch ex As Exception
        End Try
        Calc_Message = "Conventional: Resisting Pressure Calculations Check if Wedge Solution must be used"
        If Not MyScratch Is Nothing Then
            MyScratch.WriteMSG(ControlChars.CrLf & ControlChars.Tab & Calc_Message)
        End If

        'Check Resistant Pressures
Jump_to_Resist_3D_Calculations:
        ' The passive wedge search uses DriveRES as its side. As on the driving side, the right
        ' wall passes the left wall's stage as the second stage argument.
        If Windex = 0 Then
            Calc_Message = "Left wall: Resisting pressures wedge solution under progress for stage " & MyN & ControlChars.CrLf
            Update_TXTbox(TXT_Up, Calc_Message)
            MyXML.Add_SimpleText("Wedge analysis performed for resisting pressures on left wall.")
            Check_Slope_Passive_Solution(MyN, MyW, MyGWTY, 5.0, MyST, MyST, DriveRES, MyW.iExc(MyN), MyI.UnitSystem, MySoils, tempUserCode, DS, UseCustomLineMode, TXT_Up, MyFRM, SetWallInclinesForMinPressureOpts, MyWinst, P3)
        ElseIf Windex >= 1 And DS.UseRightWall = True Then
            Calc_Message = "Right wall: Resisting pressures wedge solution under progress for stage " & MyN & ControlChars.CrLf
            MyXML.Add_SimpleText("Wedge analysis performed for resisting pressures on right wall.")
            Try
                Update_TXTbox(TXT_Up, Calc_Message)
                If Not MyScratch Is Nothing Then
                    MyScratch.WriteMSG(TabIndent & Calc_Message)
                End If
            Catch ex As Exception
            End Try
            Check_Slope_Passive_Solution(MyN, MyW, MyGWTY, 5.0, MyST, DS.Staging(0).S(MyN), DriveRES, MyW.iExc(MyN), MyI.UnitSystem, MySoils, tempUserCode, DS, UseCustomLineMode, TXT_Up, MyFRM, SetWallInclinesForMinPressureOpts, MyWinst, P3)
        End If
' From here on, every path applies the chosen resisting method to the passive side, together with
' its softening, minimums and limits.
SKIP_CHECK_WEDGE_SOLUTION_RESIST:
        If Not MyScratch Is Nothing Then
            MyScratch.WriteMSG(ControlChars.CrLf & TabIndent & "Conventional: Resisting pressure calculations")
        End If
        ' Cohesion softening is applied before the Kp-based methods below, which build on the
        ' softened soil values.
        If MyST.RES_UsePassiveSofteningCohesion = True Then
            MyXML.Add_SimpleText("Linear softening of cohesion or Su assumed on passive side to a depth of:" & Math.Round(MyST.RES_PassiveSofteningDepth, 3) & MyI.UnitL & " below subgrade.")
            Resist_Passive_SofteningCohesion(MyW, MyN, DriveRES, MyST, MyWinst, DS.ProjectInfo)
        End If
        ' Method 1 after a single-angle or wedge solution only refreshes the Kp springs. It does
        ' not recompute the pressures.
        If MyST.Resist_PressureMethod = 1 And WedgeSolve_Passive = True Then
            MODIFY_WALLsprings_ChangeKp(Windex, MyW, MyN, DS.Soil_Changes, MyST, DS.ProjectInfo.UnitSystem, MySoils, DS.ProjectInfo, True, MyWinst, 1.0#)
        End If
        ' Method 1 without an earlier solution starts from plain Kp with no wall friction. It then
        ' adds friction, or friction with wall inclination for inclined or RT walls, and finally
        ' refreshes the springs.
        If MyST.Resist_PressureMethod = 1 And WedgeSolve_Passive = False Then
            Calc_Message = "Stage " & MyN & " Calculations " & ControlChars.CrLf
            Calc_Message = Calc_Message & "Conventional: Passive Resisting Pressure Calculations" & ControlChars.CrLf
            Try
                Update_TXTbox(TXT_Up, Calc_Message)
                ' Moving the caret to the end is meant to keep the latest progress text in view.
                ' Errors are caught together with the text-box update.
                If Not TXT_Up Is Nothing Then
                    TXT_Up.SelectionStart = TXT_Up.Text.Length - 1
                End If
                If Not MyScratch Is Nothing Then
                    MyScratch.WriteMSG(ControlChars.CrLf & TabIndent & "Calculate resisting pressures with passive earth pressure theory initial with no wall friction")
                End If
            Catch ex As Exception
            End Try
            Resist_Kp(MyN, MyW, DriveRES)
            If MyWinst.UseRT_Wall = False Then
                If MyST.UseWallFRP = True Or MyWinst.WallIsInclined = True Then
                    If MyWinst.WallIsInclined = True Then
                        EchoString = ""
                        Resist_ReCALC_WallFriction_With_Bwall(MyN, DriveRES, MyW, MyST, MyWinst, MyScratch)
                        If Not MyScratch Is Nothing Then
                            MyScratch.WriteMSG(TabIndent & ControlChars.Tab & "Passive earth pressures include wall friction and wall inclination when applicable.")
                        End If
                        If Not MyScratch Is Nothing Then
                            MyScratch.WriteMSG(EchoString)
                        End If
                    Else
                        EchoString = ""
                        Resist_ReCALC_WallFriction(MyN, DriveRES, MyW, MyST, TabIndent & ControlChars.Tab, EchoString, tempUserCode, True, MyXML, MyWinst, P3.Soils, P3.GeneralInfo)
                        If Not MyScratch Is Nothing Then
                            MyScratch.WriteMSG(TabIndent & ControlChars.Tab & "Passive earth pressures include wall friction when applicable.")
                        End If
                        If Not MyScratch Is Nothing Then
                            MyScratch.WriteMSG(EchoString)
                        End If
                    End If
                End If
            ElseIf MyWinst.UseRT_Wall = True Then
                Resist_ReCALC_WallFriction_With_Bwall(MyN, DriveRES, MyW, MyST, MyWinst, MyScratch)
                If Not MyScratch Is Nothing Then
                    MyScratch.WriteMSG(TabIndent & ControlChars.Tab & "Passive earth pressuresinclude wall friction when applicable, but also include the wall inclination for gravity walls.")
                End If
            End If
            MODIFY_WALLsprings_ChangeKp(Windex, MyW, MyN, DS.Soil_Changes, MyST, DS.ProjectInfo.UnitSystem, MySoils, DS.ProjectInfo, True, MyWinst, 1.0#)
        End If
        ' Method 0 uses at-rest coefficients with a multiplier of 1.0. Method 2 below uses the
        ' stage's Resist_Ko_M instead.
        If MyST.Resist_PressureMethod = 0 Then
            If Not MyScratch Is Nothing Then
                MyScratch.WriteMSG(TabIndent & "Resisting earth pressures are calculated with at-rest coefficients.")
            End If
            Resist_Ko(MyN, MyW, 1.0#, DriveRES)
            RecheckSKo_ForWedgeSolution(MyN, DriveRES, MyW, MyST, EchoString, TabIndent)
        End If
        If MyST.Resist_PressureMethod = 2 Then
            If Not MyScratch Is Nothing Then
                MyScratch.WriteMSG(TabIndent & "Resisting earth pressures are calculated with at-rest coefficients times a multiplier Ko_m= " & MyST.Resist_Ko_M)
            End If
            Resist_Ko(MyN, MyW, MyST.Resist_Ko_M, DriveRES)
            RecheckSKo_ForWedgeSolution(MyN, DriveRES, MyW, MyST, EchoString, TabIndent)
        End If
        'Passive/Divided
        If MyST.Resist_PressureMethod = 3 Then
            If Not MyScratch Is Nothing Then
                MyScratch.WriteMSG(TabIndent & "Resisting earth pressures are calculated from passive divided by a safety factor FS= " & MyST.Resist_KpDIV)
            End If
            ' Method 3 divides the passive pressures by Resist_KpDIV. For example, Resist_KpDIV =
            ' 2 halves them. The same divisor is also passed to the spring update.
            MyXML.Add_SimpleEqual("Resisting earth pressures are calculated from passive divided by FS", "passive", Math.Round(MyST.Resist_KpDIV, 3), " ")
            Resist_KpDIV(MyN, MyW, DriveRES, MyST.Resist_KpDIV)
            ' Wall friction is recomputed only when no single-angle passive solution exists. RT
            ' walls also include the wall inclination.
            If MyWinst.UseRT_Wall = False And WedgeSolve_Passive = False Then
                If MyST.UseWallFRP = True Then
                    EchoString = ""
                    If Not MyScratch Is Nothing Then
                        MyScratch.WriteMSG(TabIndent & ControlChars.Tab & "The passive pressures also include wall friction when applicable.")
                    End If
                    Resist_ReCALC_WallFriction(MyN, DriveRES, MyW, MyST, TabIndent & ControlChars.Tab, EchoString, tempUserCode, True, MyXML, MyWinst, P3.Soils, P3.GeneralInfo)
                    If Not MyScratch Is Nothing Then
                        MyScratch.WriteMSG(EchoString)
                    End If
                End If
            ElseIf MyWinst.UseRT_Wall = True And WedgeSolve_Passive = False Then
                If Not MyScratch Is Nothing Then
                    MyScratch.WriteMSG(TabIndent & ControlChars.Tab & "The passive pressures also include wall friction and wall inclination when applicable (gravity walls).")
                End If
                Resist_ReCALC_WallFriction_With_Bwall(MyN, DriveRES, MyW, MyST, MyWinst, MyScratch)
            End If
            MODIFY_WALLsprings_ChangeKp(Windex, MyW, MyN, DS.Soil_Changes, MyST, DS.ProjectInfo.UnitSystem, MySoils, DS.ProjectInfo, True, MyWinst, MyST.Resist_KpDIV)
        End If
        If MyST.Resist_PressureMethod = 4 Then
            Resist_Custom(MyN, DriveRES, MyW, MyST)
        End If
        If MyST.Resist_PressureMethod = 5 Then
            Resist_UserDefinedSlopeMethod(MyN, DriveRES, MyW, MyST, DS, True, MyXML)
        End If
        If Not MyScratch Is Nothing Then
            MyScratch.WriteMSG(ControlChars.CrLf & TabIndent & "Examine if minimum pressures must be applied for clays on the driving side.")
        End If
        ' Minimum clay pressures are checked on the full wall using the driving side.
        Resist_ShMIN_Clays(MyN, MyW, MyDrSide, MyST, MyB, False, MySoils, tempUserCode, DS, UseCustomLineMode, MyWsec, MyWinst, P3)
        ' Passive resistance is removed over the depth set in the stage, so embedment near
        ' subgrade gives no support.
        If MyST.Resist_IgnorePassiveForEmbedmentDepth = True Then
            Resist_Kp_IgnorePassiveOverDepth(MyW, MyN, MyDrSide, MyST, MyST.Resist_IgnorePasssiveDepth, True, MyXML, P3.GeneralInfo)
        End If
        ' Passive pressures are capped at PassiveMaxPressure after all other resisting
        ' adjustments, so nothing added earlier can exceed the cap.
        If MyST.UseMaxPassivePressure = True Then
            If Not MyScratch Is Nothing Then
                MyScratch.WriteMSG(ControlChars.CrLf & TabIndent & "User is using an upper limit to resisting pressures Ppassive.max= " & Math.Round(MyST.PassiveMaxPressure, 3) & MyI.UnitS)
            End If
            MyXML.Add_SimpleEqual("Upper limit to resisting pressures set at " & GREEK_Sigma, "p.h.max", Math.Round(MyST.PassiveMaxPressure, 3), MyI.UnitS)
            Resist_LimitMaxPressure(MyN, MyW, DriveRES, MyST.PassiveMaxPressure)
        End If
        ' Despite their names, IS_PASS holds the factor on the driving earth pressures and IS_ACT
        ' holds the factor on the resisting pressures. For example, F_RES = 1.5 gives IS_ACT =
        ' 0.667. Both are handed to Conventional_ApplyActionToEarthPressures in that order.
        IS_PASS = tempUserCode.S(0).F_DriveEarth
        IS_ACT = 1.0# / tempUserCode.S(0).F_RES
        m_Horz = 1.0#
        m_Vert = 1.0#
        Dim IS_ACT_below As Double = 1.0#
        ' Codes with separate driving factors use the active factor for method 0 and the at-rest
        ' factor for method 1, and then jump straight to applying them. Other methods keep
        ' F_DriveEarth.
        If tempUserCode.S(0).UseCustomFS_DriveActive = True Then
            'The structural wall factor multiplied on the actions'
            If MyST.Drive_PressureMethod = 0 Then
                IS_PASS = tempUserCode.S(0).FS_DriveActive
                KA_KO_OPT = ControlChars.CrLf & TabIndent & "Base actions for soil are now multiplied by appropriate factors (in this case Code uses ACTIVE factor"
                KA_KO_OPT = KA_KO_OPT & TabIndent & ControlChars.Tab & "m drive.earth.Active = " & IS_PASS & ControlChars.CrLf
                KA_KO_OPT = KA_KO_OPT & TabIndent & ControlChars.Tab & "m_Resisting earth= 1/Design approach F_RES = 1/" & tempUserCode.S(0).F_RES & " = " & Math.Round(IS_ACT, 3) & ControlChars.CrLf
                KA_KO_OPT = KA_KO_OPT & TabIndent & ControlChars.Tab & "Note: water pressures are multiplied on the net water load within the beam analysis"
                If Not IS_PASS = 1.0# Then MyXML.Add_SimpleEqual("m", "drive.Earth", Math.Round(IS_PASS, 3), " (load factor on active driving earth pressures from design approach)")
                If Not IS_ACT = 1.0# Then MyXML.Add_TwoParameterFractionExtended("m", "res.Earth", "1", "", "", "Design approach F", "res", "", Math.Round(IS_ACT, 3), " (factor on resisting soil pressures)", 1.0#, 1.0#, 1.0#, Math.Round(tempUserCode.S(0).F_RES, 3))
                GoTo APPLY_ACTIONS
            ElseIf MyST.Drive_PressureMethod = 1 Then
                IS_PASS = tempUserCode.S(0).FS_DriveAtRest
                KA_KO_OPT = ControlChars.CrLf & TabIndent & "Base actions for soil are now multiplied by appropriate factors (in this case Code uses At-rest factor"
                KA_KO_OPT = KA_KO_OPT & TabIndent & ControlChars.Tab & "m drive.earth.Atrest = " & IS_PASS & ControlChars.CrLf
                KA_KO_OPT = KA_KO_OPT & TabIndent & ControlChars.Tab & "m_Resisting earth= 1/Design approach F_RES = 1/" & tempUserCode.S(0).F_RES & " = " & Math.Round(IS_ACT, 3) & ControlChars.CrLf
                KA_KO_OPT = KA_KO_OPT & TabIndent & ControlChars.Tab & "Note: water pressures are multiplied on the net water load within the beam analysis"
                If Not IS_PASS = 1.0# Then MyXML.Add_SimpleEqual("m", "drive.Earth", Math.Round(IS_PASS, 3), " (load factor on at-rest driving earth pressures from design approach)")
                If Not IS_ACT = 1.0# Then MyXML.Add_TwoParameterFractionExtended("m", "res.Earth", "1", "", "", "Design approach F", "res", "", Math.Round(IS_ACT, 3), " (factor on resisting soil pressures)", 1.0#, 1.0#, 1.0#, Math.Round(tempUserCode.S(0).F_RES, 3))
                GoTo APPLY_ACTIONS
            Else
                ' For other methods, the pressures below excavation can get an extra factor so
                ' that they end up at the active factor. For example, FS_DriveActive = 1.35 with
                ' F_DriveEarth = 1.0 gives IS_ACT_below = 1.35.
                If tempUserCode.S(0).UseActiveFactorBelowExcavation = True Or DS.UseActiveFactorBelowExcavation = True Then
                    IS_ACT_below = tempUserCode.S(0).FS_DriveActive / IS_PASS
                    If Not IS_ACT_below = 1.0# Then
                        MyXML.Add_SimpleText("Factor for driving earth pressures below excavation set to active factor.")
                        MyXML.Add_TwoParameterFractionExtended("m", "dr.Earth.belowExc", "F", "dr.Ka", "", "Design approach F", "dr.Apparent", "", Math.Round(IS_ACT_below, 3), " (adjustment factor on act. pressures below exc.)", Math.Round(tempUserCode.S(0).FS_DriveActive, 3), 1.0#, 1.0#, Math.Round(IS_PASS, 3))
                    End If
                End If
            End If
        End If
        'The structural wall factor multiplied on the actions
        If IS_PASS <> 1.0# Or IS_ACT <> 1.0# Then
            ' The factor summary is logged only when a factor differs from 1. Methods 0 and 1
            ' under custom codes skip this because they jump to APPLY_ACTIONS.
            KA_KO_OPT = ControlChars.CrLf & TabIndent & "Base actions for soil are now multiplied by appropriate factors"
            KA_KO_OPT = KA_KO_OPT & TabIndent & ControlChars.Tab & "m drive.earth = " & IS_PASS & ControlChars.CrLf
            KA_KO_OPT = KA_KO_OPT & TabIndent & ControlChars.Tab & "m_Resisting earth= 1/Design approach F_RES = 1/" & tempUserCode.S(0).F_RES & " = " & Math.Round(IS_ACT, 3) & ControlChars.CrLf
            KA_KO_OPT = KA_KO_OPT & TabIndent & ControlChars.Tab & "Note: water pressures are multiplied on the net water load within the beam analysis"
            If MyScratch IsNot Nothing Then
                MyScratch.WriteMSG(KA_KO_OPT)
            End If
        End If
APPLY_ACTIONS:
        ' Driving and resisting earth pressures are scaled in one call. The horizontal and
        ' vertical multipliers are both 1 here.
        Conventional_ApplyActionToEarthPressures(MyW, MyN, MyDrSide, IS_PASS, IS_ACT, m_Horz, m_Vert, True, MyST.MyXML, DS.ProjectInfo)
        ' The extra below-subgrade factor is applied from the excavation node down. The node index
        ' is clamped to 0 in case no excavation node was found.
        If Not IS_ACT_below = 1.0# Then
            Dim MATCH_BELOW_SUBGRADE_E As Integer
            MATCH_BELOW_SUBGRADE_E = MyW.iExc(MyN)
            MATCH_BELOW_SUBGRADE_E = Math.Max(MATCH_BELOW_SUBGRADE_E, 0)
            Conventional_MultiplDrivingPressuresBelowNode(MyW, MyN, MyDrSide, IS_ACT_below, MATCH_BELOW_SUBGRADE_E, True, MyST.MyXML, DS.ProjectInfo)
        End If

        '*** STRUCTURAL Analysis ******************
        If MyWinst.UseRT_Wall = True Then
            ' RT walls have all spacings forced to 1, so their results are per unit length. The
            ' first block only matters when the spacing was 0.
            If MyW.S = 0.0# Then
                MyW.S = 1.0#
                MyW.Sact = 1.0#
                MyW.Spass = 1.0#
            End If
            MyW.S = 1.0#
            MyW.Sact = 1.0#
            MyW.Spass = 1.0#
            MyW.Swater = 1.0#
        End If 'kips/ft fix
        ' The section spacings are applied to the wall results after this point.
        DS.SetWallResultSpacings(P3.WallSections)

        ' Clears NaN values in the wall results for RT walls before the structural analysis.
        RT_Wall_SetNanToZero(MyW, MyN, MyWinst)

        Dim ss As Integer
        Dim n_MySupports As Integer
        ' Single-wall sections count every support. Two-wall sections count only the supports
        ' active this stage and attached to this wall, starting from -1. For example, one attached
        ' support gives 0 and none gives -1. A failure counts as none.
        Try
            If DS.UseRightWall = False Then
                n_MySupports = MySP.Count - 1
            Else
                n_MySupports = -1
                For ss = 0 To MySP.Count - 1
                    If MySP(ss).IsActive(MyN) = True Then
                        If MySP(ss).WallIndex = Windex Or MySP(ss).WallIndexEnd = Windex Then n_MySupports = n_MySupports + 1
                    End If
                Next
            End If
        Catch ex As Exception
            n_MySupports = -1
        End Try
        Dim ANALYZE_AS_RT_WALL_WITHPILE As Boolean = False
        Dim USE_TIEDOWN_SUPPORT_RT As Boolean = False

        ' RT_Istem is the wall node at the pile-tip elevation, which is taken as the base point
        ' y(0) plus the smaller of Th and Tt.
        If MyWinst.UseRT_Wall = True Then
            Dim Y_El_pileTIP As Double = DS.Staging(Windex).RT_Wal.y(0) + Math.Min(DS.Staging(Windex).RT_Wal.Th, DS.Staging(Windex).RT_Wal.Tt)
            MyW.RT_Istem = Find_iAtEL(MyW, Y_El_pileTIP)
        End If
        Dim FLAG_SUPPORT_ACTIVE As Integer
        ' A count of -1 means no supports, so the wall is solved as a cantilever.
        ' FLAG_SUPPORT_ACTIVE stays 0 on this path.
        If n_MySupports = -1 Then 'TOE OF WALL SECTION w/ NO SUPPORTS
            Cantilever_Conventional(MyN, MyW, MyST, DS.Staging(0).S(MyN), MyGWTY, MyB, MyDrSide, DriveRES, MyI.UnitSystem, Windex, MySoils, tempUserCode, DS, False, 1.0#, EchoString, TXT_Up, UseCustomLineMode, TabIndent,
                                    True, MyXML, MyFRM, False, MyWinst, MyScratch, P3)
            ' For RT walls, the moments and shears below the stem node are set equal to the stem
            ' value. VJ is filled from VI.
            If MyWinst.UseRT_Wall = True Then
                For ss = Math.Min(MyW.RT_Istem + 1, MyW.Nd) To MyW.Nd
                    MyW.M(ss, MyN) = MyW.M(Math.Max(MyW.RT_Istem, 0), MyN)
                    MyW.VI(ss, MyN) = MyW.VI(Math.Max(MyW.RT_Istem, 0), MyN)
                    MyW.VJ(ss, MyN) = MyW.VI(Math.Max(MyW.RT_Istem, 0), MyN)
                Next
            End If
        Else
            ' The scan looks for the first active attached support that is not an RT pile or
            ' tiedown and jumps to the beam analysis. For RT walls it also records IsPile on each
            ' support it checks.
            For ss = 0 To MySP.Count - 1 'SUPPORT Loop start here
                If MySP(ss).IsActive(MyN) = True Then
                    If MySP(ss).WallIndex = Windex Or MySP(ss).WallIndexEnd = Windex Then
                        If MyWinst.UseRT_Wall = True Then
                            ANALYZE_AS_RT_WALL_WITHPILE = SupportIsPile(MyN, DS.Staging(Windex).RT_Wal, Windex, MySP(ss), False)
                            If ANALYZE_AS_RT_WALL_WITHPILE = True Then
                                MySP(ss).IsPile = True
                                GoTo NEXT_SUPPORT
                            Else
                                MySP(ss).IsPile = False
                            End If
                            USE_TIEDOWN_SUPPORT_RT = SupportIsTiedown(MyN, DS.Staging(Windex).RT_Wal, Windex, MySP(ss), False)
                            If USE_TIEDOWN_SUPPORT_RT = True Then GoTo NEXT_SUPPORT
                        End If
                        GoTo SOLVELOADEX_FEM
                    End If
                End If
NEXT_SUPPORT:
            Next
            ' The path reached when every attached support is an RT pile or tiedown: the top shear
            ' is cleared and the wall is solved as a cantilever, like the case with no supports.
            MyW.VI(0, MyN) = 0.0#
            Cantilever_Conventional(MyN, MyW, MyST, DS.Staging(0).S(MyN), MyGWTY, MyB, MyDrSide, DriveRES, MyI.UnitSystem, Windex, MySoils, tempUserCode, DS, False, 1.0#, EchoString, TXT_Up, UseCustomLineMode, TabIndent, True, MyXML, MyFRM, False, MyWinst, MyScratch, P3)
            If MyWinst.UseRT_Wall = True Then
                For ss = Math.Min(MyW.RT_Istem + 1, MyW.Nd) To MyW.Nd
                    MyW.M(ss, MyN) = MyW.M(Math.Max(MyW.RT_Istem, 0), MyN)
                    MyW.VI(ss, MyN) = MyW.VI(Math.Max(MyW.RT_Istem, 0), MyN)
                    MyW.VJ(ss, MyN) = MyW.VI(Math.Max(MyW.RT_Istem, 0), MyN)
                Next
            End If
            GoTo SKIP_analysis_wall_SUPPORT
SOLVELOADEX_FEM:
            ' FLAG_SUPPORT_ACTIVE counts the attached active supports that remain after piles and
            ' tiedowns are excluded. The count chooses between the single-anchor solution and the
            ' multi-support beam solutions.
            FLAG_SUPPORT_ACTIVE = 0
            For sup_c As Integer = 0 To MySP.Count - 1
                If MySP(sup_c).IsActive(MyN) = True Then
                    If MySP(sup_c).WallIndex = Windex Or MySP(sup_c).WallIndexEnd = Windex Then
                        If MyWinst.UseRT_Wall = True Then
                            ANALYZE_AS_RT_WALL_WITHPILE = SupportIsPile(MyN, DS.Staging(Windex).RT_Wal, Windex, MySP(sup_c), False)
                            If ANALYZE_AS_RT_WALL_WITHPILE = True Then
                                GoTo Next_sup_c
                            End If
                            USE_TIEDOWN_SUPPORT_RT = SupportIsTiedown(MyN, DS.Staging(Windex).RT_Wal, Windex, MySP(sup_c), False)
                            If USE_TIEDOWN_SUPPORT_RT = True Then GoTo Next_sup_c
                        End If
                        FLAG_SUPPORT_ACTIVE = FLAG_SUPPORT_ACTIVE + 1
                    End If
Next_sup_c:
                End If
            Next
            If FLAG_SUPPORT_ACTIVE = 1 Then
                If MyWinst.UseRT_Wall = False Then
                    Dim m_sup_index As Integer
                    ' The first active attached support is taken as the single anchor. This search
                    ' does not exclude piles or tiedowns, but that case only applies to non-RT
                    ' walls.
                    For sup_c As Integer = 0 To MySP.Count - 1
                        If MySP(sup_c).IsActive(MyN) = True Then
                            If MySP(sup_c).WallIndex = Windex Or MySP(sup_c).WallIndexEnd = Windex Then
                                m_sup_index = sup_c
                                Exit For
                            End If
                        End If
                    Next
                    Anch_Conventional(MyN, MyW, MySP(m_sup_index), MyST, MyGWTY, MyB, MyDrSide, DriveRES, MyI.UnitSystem, Windex, DS, tempUserCode, 0, False, 1.0#, EchoString, TabIndent, True, MyXML, LEM_Multiplier, MyWinst, P3)
                ElseIf MyWinst.UseRT_Wall = True Then
                    FEM_Solution_Fixed_RT_wall(MyN, MyW, MyST, MySP, MyGWTY, MyB, MyDrSide, DriveRES, MyW.RT_Istem, MyI.UnitSystem, Windex, DS,
                                                   tempUserCode, 0, False, 1.0#, EchoString, TabIndent, True, MyXML, LEM_Multiplier, MyWinst, P3)
                End If
            End If
            If FLAG_SUPPORT_ACTIVE > 1 Then
                If MyWinst.UseRT_Wall = False Then
                    EchoString = ""
                    ' WallBeamAnalysisType chooses the multi-support method: 0 Blum, 1 simple
                    ' span, 2 simple span with negative moments, 3 the shoring manual method, and
                    ' 4 WMATA. Other values run no beam analysis. KA_KO_OPT is reused here as the
                    ' log line that names the method.
                    Select Case MyST.WallBeamAnalysisType
                        Case 0
                            KA_KO_OPT = ControlChars.CrLf & TabIndent & " Wall with multiple supports in stage " & MyN & " analyzed with beam analysis according to Blum"
                            FEM_Solution_Fixed(P3, MyN, MyW, MyST, MySP, MyGWTY, MyB, MyDrSide, DriveRES, MyI.UnitSystem, Windex, DS, tempUserCode, 0, False, 1.0#, EchoString, TabIndent, True, MyXML, LEM_Multiplier, MySoils, MyWinst, False)
                        Case 2
                            KA_KO_OPT = ControlChars.CrLf & TabIndent & " Wall with multiple supports in stage " & MyN & " analyzed with simplified beam analysis with negative moments"
                            FEM_Solution_Fixed_SimpleSpanToZeroNetShear(MyN, MyW, MyST, MySP, MyGWTY, MyB, MyDrSide, DriveRES, MyI.UnitSystem, Windex, DS, tempUserCode, 0, False, 1.0#, EchoString, TabIndent, True, MyXML, MyST.WallBeam_NegativeMomentPercent, LEM_Multiplier, MySoils, MyWinst, P3)
                        Case 1
                            KA_KO_OPT = ControlChars.CrLf & TabIndent & " Wall with multiple supports in stage " & MyN & " analyzed with FHWA simple span beam analysis (very approximate method)"
                            FEM_Solution_Fixed_SimpleSpan(MyN, MyW, MyST, MySP, MyGWTY, MyB, MyDrSide, DriveRES, MyI.UnitSystem, Windex, DS, tempUserCode, 0, False, 1.0#, EchoString, TabIndent, True, MyXML, LEM_Multiplier, MySoils, MyWinst, P3)
                        Case 3
                            KA_KO_OPT = ControlChars.CrLf & TabIndent & " Wall with multiple supports in stage " & MyN & " analyzed with California Shoring Manual simple span beam analysis (very approximate method)"
                            FEM_Solution_Fixed_SimpleSpanCT_ShoringManual(MyN, MyW, MyST, MySP, MyGWTY, MyB, MyDrSide, DriveRES, MyI.UnitSystem, Windex, DS, tempUserCode, 0, False, 1.0#, EchoString, TabIndent, True, MyXML, MyST.WallBeam_NegativeMomentPercent, LEM_Multiplier, MySoils, MyWinst, P3)
                        Case 4
                            KA_KO_OPT = ControlChars.CrLf & TabIndent & " Wall with multiple supports in stage " & MyN & " analyzed with beam analysis according to WMATA"
                            FEM_Solution_WMATA(MyN, MyW, MyST, MySP, MyGWTY, MyB, MyDrSide, DriveRES, MyI.UnitSystem, Windex, DS, tempUserCode, 0, False, 1.0#, EchoString, TabIndent, True, MyXML, LEM_Multiplier, MySoils, MyWinst, P3)
                    End Select
                    ' Force redistribution between supports runs after the beam solution when
                    ' Multi_DistributeF is set. Its errors are swallowed.
                    If MyST.Multi_DistributeF = True Then
                        Try
                            EchoString = ""
                            Multi_DistributeF(MyN, MyST, MySP, MyW, MyGWTY, MyDrSide, DS.LineLoads, Windex, DS, MyB, tempUserCode, 0, False, 1.0#, EchoString, TabIndent, True, MyXML, LEM_Multiplier, MySoils, MyWinst, P3)
                            If Not MyScratch Is Nothing Then
                                MyScratch.WriteMSG(EchoString)
                            End If
                        Catch ex As Exception
                        End Try
                    End If
                    If Not MyScratch Is Nothing Then
                        MyScratch.WriteMSG(KA_KO_OPT)
                    End If
                    If Not MyScratch Is Nothing Then
                        MyScratch.WriteMSG(EchoString)
                    End If
                    EchoString = ""
                ElseIf MyWinst.UseRT_Wall = True Then
                    FEM_Solution_Fixed_RT_wall(MyN, MyW, MyST, MySP, MyGWTY, MyB, MyDrSide, DriveRES, MyW.RT_Istem, MyI.UnitSystem, Windex, DS, tempUserCode, 0, False, 1.0#, EchoString, TabIndent, True, MyXML, LEM_Multiplier, MyWinst, P3)
                End If
            End If

SKIP_analysis_wall_SUPPORT:
        End If
        ' Wall moments and shears are scaled by the LEM multiplier after every structural path.
        ' For example, 1.2 raises a moment of 100 to 120.
        If LEM_Multiplier <> 1.0# Then
            Multiply_WallM(MyW, MyN, LEM_Multiplier)
            Multiply_WallV(MyW, MyN, LEM_Multiplier)
        End If

        'Wall Toe Embedment
        If FLAG_SUPPORT_ACTIVE >= 1 Then
            ' The required toe safety factor is reset from the code whenever at least one support
            ' remains for the beam analysis.
            MyST.ToeFS_required = SetMinToeFSrequirements(tempUserCode.S(0), False) 'Reset every section
        End If
        If MyWinst.UseRT_Wall = False Then
            If MyST.Use_FS_Embed = True Then
                ' The embedment safety factor is computed only when ToeFS is at least 1 and a
                ' required toe length exists. Otherwise ToeFSembed copies ToeFS.
                If MyST.ToeFS >= 1.0# And MyST.ReqToe > 0.0# Then
                    Try
                        Dim PileEmbedmentLength As Double
                        ' Available embedment is the excavation elevation minus the active wall
                        ' bottom. For example, 90 - 70 = 20, and with ReqToe = 16 this gives
                        ' ToeFSembed = 1.25, which then caps ToeFS.
                        PileEmbedmentLength = MyW.EL(MyW.iExc(MyN)) - MyST.WallBottomActive
                        MyST.ToeFSembed = PileEmbedmentLength / MyST.ReqToe
                        MyST.ToeFS = Math.Min(MyST.ToeFSembed, MyST.ToeFS)
                        MyXML.Add_SimpleText("Calculations for wall embedment safety factor based on available length:")
                        MyXML.Add_SimpleEqual("L", "embedment", Math.Round(PileEmbedmentLength, 3), DS.ProjectInfo.UnitL & " (available wall embedment)")
                        MyXML.Add_SimpleEqual("L", "toe.FS=1.0", Math.Round(MyST.ReqToe, 3), DS.ProjectInfo.UnitL & " (required maximum wall embedment for FS=1.0)")
                        MyXML.Add_TwoParameterFraction("FS", "toe.Embed", "L", "embedment", "L", "toe.FS=1.0", Math.Round(MyST.ToeFSembed, 3), " ")
                    Catch ex As Exception

                    End Try
                Else
                    MyST.ToeFSembed = MyST.ToeFS
                End If
            End If
            MyXML.Add_SimpleEqual("FS", "toe", Math.Round(MyST.ToeFS, 3), " minimum wall embedement safety factor")
        End If
        Dim i As Integer
        ' Node 0 is treated as the top of the wall. Displacements above the active wall top are
        ' zeroed, and the loop stops at the first node at or below that top.
        If MyW.EL(0) > MyST.WallTopActive Then
            For i = 0 To MyW.Nd
                If MyW.EL(i) > MyST.WallTopActive Then MyW.dx(i, MyN) = 0.0#
                If MyW.EL(i) <= MyST.WallTopActive Then Exit For
            Next
        End If

        ' When Mutli_PreviousDx is set, the previous stage's displacements are added so that dx
        ' accumulates across stages. Stage 0 has no previous stage.
        If MyN > 0 And MyST.Mutli_PreviousDx = True Then
            For i = 0 To MyW.Nd
                MyW.dx(i, MyN) = MyW.dx(i, MyN) + MyW.dx(i, MyN - 1)
            Next
        End If
        Dim AxialLoads() As Double
        ' Axial wall loads come from the section, steel and concrete data when UseWallAxial is
        ' set.
        Calc_AxialWallLoad(MyN, DS, Windex, AxialLoads, MyST.UseWallAxial, P3.WallSections, P3.Steel, P3.Concrete, P3.RebarSteel, P3)

        'Support code
        Dim cNewTest As New MOD_Supports.Support_New
        ' Thermal loads are passed to the supports before the support design, so the design can
        ' include them.
        cNewTest.PassThermalLoadsToSupports(MySP, MyN, P3)

        Dim SupportEcho As String
        Try
            SupportEcho = ""
            ' The support design text is logged only when it is not empty, and any exception is
            ' swallowed.
            Update_SupportDesign(MyN, MySP, MyWinst, MyB, MyI.UnitSystem, MySoils, tempUserCode, DS, DS_Index, UseCustomLineMode, False, SupportEcho, TabIndent, P3)
            If Not SupportEcho = "" Then
                If Not MyScratch Is Nothing Then
                    MyScratch.WriteMSG(" ")
                End If
                If Not MyScratch Is Nothing Then
                    MyScratch.WriteMSG(SupportEcho & ControlChars.CrLf)
                End If
                SupportEcho = ""
            End If
        Catch ex As Exception
        End Try
        ' RT walls finish with a stress check that uses the selected concrete code.
        If MyWinst.UseRT_Wall = True Then
            Calculate_RT_WallStress(DS.Staging(Windex).RT_Wal, MyWinst, MyN, MyST,
                                    MyDrSide, MyB, MyGWTY, MyI.UnitSystem, MySoils, DS, Windex, tempUserCode, SoilCase1, False,
                                    1.0#, ConcreteCodes(DS.ConcCodeIndex), UseCustomLineMode,
                                    DS_Index, ImpactFromWallIndex, MyW, MyScratch, P3)
        End If

    End Sub
#End Region
End Module
