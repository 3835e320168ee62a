' Serializes one Stage into delimited text for a target format version `MyVER`, appending to `e`
' rather than replacing it. Fields inside a line are joined with `DIVS`, and lines end with
' `vbNewLine`. Selection codes are first turned into one-hot Boolean flags, then written alongside
' raw values in a fixed positional order, so inserting or moving a write shifts every later field.
' Many writes are gated by version thresholds, which lets older formats drop fields added later.
' Writing also changes state: it can fill in defaults, replace bad pressure tables, create missing
' sub-objects and adjust some stage values.
Imports System.Math

Partial Module MOD_StageClass

    Partial Public Class Stage


#Region "IO Serialization"

        ''' <summary>
        ''' Appends the text for `S` to `e`. `DS` supplies the three analysis-mode flags and,
        ''' through `DS.Staging(0).MyWall.Top`, the elevation used when a pressure table is
        ''' replaced. From `MinPressureOpts` (17.24) onward, the fields are read from the instance
        ''' this method runs on, not from `S`. `OptDoNotWriteLastNewLine` only matters when `MyVER`
        ''' is 11.05 or higher, because only then is the end marker written.
        ''' </summary>
        Public Sub StageToString(ByRef e As String, ByRef S As Stage, ByRef DIVS As String, ByRef DS As DesignSection, ByVal MyVER As Double, ByRef OptDoNotWriteLastNewLine As Boolean)
            ' Used only as the loop index over `S.BasalFS_Methods` near the end.
            Dim i As Integer
            ' All flags start False, and each Select below sets at most one of them. A code with
            ' no matching Case leaves its whole group False. The flag names do not follow their
            ' groups: `B_PP6`, `B_PP7`, `B_PP2` and `B_PP5` come from the drive method, `B_PP3`
            ' and `B_PP4` from the below-grade option, `B_PP1` from the tieback mode, and `B_PP8`
            ' from the Kp equation.
            Dim B_PP1 As Boolean
            Dim B_PP2 As Boolean
            Dim B_PP3 As Boolean
            Dim B_PP4 As Boolean
            Dim B_PP5 As Boolean
            Dim B_PP6 As Boolean
            Dim B_PP7 As Boolean
            Dim B_PP8 As Boolean
            Dim B_DR1 As Boolean
            Dim B_DR2 As Boolean
            Dim B_DR3 As Boolean
            Dim B_DR4 As Boolean
            Dim B_RE1 As Boolean
            Dim B_RE2 As Boolean
            Dim B_RE3 As Boolean
            Dim B_RE4 As Boolean
            Dim B_RE5 As Boolean
            Dim B_RE6 As Boolean
            Dim b_rk1 As Boolean
            Dim b_rk2 As Boolean
            Dim b_rk3 As Boolean

            'Drive Pressure Selection
            Select Case S.Drive_PressureMethod
                ' Drive codes 0 to 7 each map to one flag. For example, code 3 sets only `B_DR3`,
                ' so the four flags written next to each other (`B_DR1`, `B_DR2`, `B_PP2`,
                ' `B_DR3`) come out as False, False, False, True. Code 8, which is handled further
                ' down, sets none of them.
                Case 0
                    B_DR1 = True
                Case 1
                    B_DR2 = True
                Case 4
                    B_DR4 = True
                Case 3
                    B_DR3 = True
                Case 7
                    B_PP7 = True
                Case 6
                    B_PP6 = True
                Case 2
                    B_PP2 = True
                Case 5
                    B_PP5 = True
            End Select

            'Pressures Below grade
            Select Case S.DriveType_PressuresBelowGrade
                ' Codes 0 and 3 set no flag, so in the flags written later they look the same.
                ' They can only be told apart from 11.13 on, when the raw code is also written.
                Case 0 'Use boussionesq/Zcut
                Case 2 'Slope
                    B_PP4 = True
                Case 1
                    B_PP3 = True
                Case 3 'use pressures up to Zcut but keep zero above Zcut 
            End Select

            'Resist Pressure Selection
            Select Case S.Resist_PressureMethod
                ' Resist codes 0 to 5 map to `B_RE1` through `B_RE6`. `B_RE5` and `B_RE6` are only
                ' written from 11.05 and 11.06, and the raw code only from 12.83.
                Case 1
                    B_RE2 = True
                Case 0
                    B_RE1 = True
                Case 2
                    B_RE3 = True
                Case 5
                    B_RE6 = True
                Case 4
                    B_RE5 = True
                Case 3
                    B_RE4 = True
            End Select

            ' From 8.02 the stage starts with a name line. An empty name is stored back as a
            ' single space, so this line is never blank. The name line is followed by the
            ' drive-method-6 flag paired with `mClay`.
            If MyVER >= 8.02 Then
                If S.Name = "" Then S.Name = " "
                e = e & S.Name & vbNewLine
                e = e & B_PP6 & DIVS & S.mClay & vbNewLine
            End If

            ' Start of the main record: one `DIVS`-separated line that runs through
            ' `FlowNetIsCalculated`. Booleans joined into the string are written as "True" or
            ' "False".
            e = e & S.Converge & DIVS
            e = e & DS.UseConventional & DIVS
            e = e & DS.UseSprings & DIVS
            e = e & DS.UseFE & DIVS
            e = e & B_DR1 & DIVS
            e = e & B_DR2 & DIVS
            e = e & B_PP2 & DIVS
            e = e & B_DR3 & DIVS
            e = e & S.Drive_Ka_Mult & DIVS
            e = e & S.Drive_Ka_Htri & DIVS
            e = e & B_RE1 & DIVS

            e = e & B_RE2 & DIVS
            e = e & B_RE3 & DIVS
            e = e & S.Resist_Ko_M & DIVS
            e = e & B_RE4 & DIVS
            e = e & S.Resist_KpDIV & DIVS
            e = e & S.UseWallFRA & DIVS
            e = e & S.UseWallFRP & DIVS
            e = e & S.FreeEarth & DIVS
            e = e & S.FixedEarth & DIVS
            e = e & S.Multi_Auto & DIVS
            e = e & S.Multi_Fixed & DIVS
            e = e & S.Mutli_PreviousDx & DIVS
            e = e & S.UseWallAxial & DIVS
            e = e & S.UseWallFS & DIVS
            e = e & S.FS_STR_Wall & DIVS
            e = e & S.Use_FS_PAS & DIVS
            e = e & S.Use_FS_ROT & DIVS
            e = e & S.Use_FS_Embed & DIVS
            e = e & S.HasFailed & DIVS
            e = e & S.ReqToe & DIVS
            e = e & S.FlowNetIsCalculated & vbNewLine


            ' A second short line follows, holding the bottom triangle height and the
            ' multi-distribution value.
            e = e & S.Drive_Ka_HtriBot & DIVS
            e = e & S.Multi_DistributeF & vbNewLine

            Dim count As Integer
            Dim k As Integer
            Dim STRINGVALUE As String
            STRINGVALUE = S.Stage_StartDate.ToOADate
            ' Dates are written as OLE Automation doubles, where the whole part counts days and
            ' the fraction is the time of day. Overlap and duration follow on the same line.
            e = e & S.Stage_StartDate.ToOADate & DIVS & S.Stage_EndDate.ToOADate & DIVS & S.Stage_Overlap & DIVS & S.Stage_Duration & vbNewLine
            e = e & S.UseCost & vbNewLine
            ' Earthquake line: accelerations, code index, method, B and the use flag, in this
            ' order.
            e = e & S.EQ_ax & DIVS & S.EQ_ay & DIVS & S.EQ_CodeIndex & DIVS & S.EQ_Method & DIVS & S.EQ_B & DIVS & S.EQ_Use & vbNewLine
            e = e & S.EQ_Hexc & vbNewLine
            e = e & S.Clough_Calculate & DIVS & S.Calculate_BasalFS & vbNewLine

            ' Each point list is written as its upper bound followed by one X/Y line per point.
            ' Three points write "2" and then three lines, so an array with one element writes
            ' "0".
            count = S.SurfaceL.GetUpperBound(0)
            e = e & count & vbNewLine
            For k = 0 To count
                e = e & S.SurfaceL(k).X & DIVS & S.SurfaceL(k).Y & vbNewLine
            Next

            count = S.SurfaceR.GetUpperBound(0)
            e = e & count & vbNewLine
            For k = 0 To count
                e = e & S.SurfaceR(k).X & DIVS & S.SurfaceR(k).Y & vbNewLine
            Next

            e = e & S.UseAutoSchedule & vbNewLine
            ' Two-step drive line: the drive-method-5 flag followed by its two multipliers.
            e = e & B_PP5 & DIVS & S.Drive_TwoStep_RM1 & DIVS & S.Drive_TwoStep_RM2 & vbNewLine
            ' These three flags come from drive method 4 and from below-grade options 2 and 1.
            e = e & B_DR4 & DIVS & B_PP4 & DIVS & B_PP3 & vbNewLine
            If MyVER >= 11.13 Then e = e & S.DriveType_PressuresBelowGrade & vbNewLine

            ' The drive pressure table is written as the upper bound of Y followed by Y/P pairs.
            ' It falls back to the jump path when Y is empty (upper bound -1), when P has fewer
            ' entries than Y, or when any exception occurs. If P is longer than Y, the extra P
            ' values are not written.
            Try
                count = S.DR_PRESS.Y.GetUpperBound(0)
                If count < 0 Then GoTo jumpDR
                If S.DR_PRESS.P.GetUpperBound(0) < count Then GoTo jumpDR
                e = e & count & vbNewLine
                For k = 0 To count
                    e = e & S.DR_PRESS.Y(k) & DIVS & S.DR_PRESS.P(k) & vbNewLine
                Next
            Catch ex As Exception
                GoTo jumpDR
            End Try
            GoTo jumpDRout
' Fallback: the stage's table is shrunk or created as a single point at the top of the first
' staged wall. `ReDim Preserve` keeps the existing `P(0)`, or gives 0 if P was just created. The
' line "0" and that one pair are then written, so the output always holds at least one point.
jumpDR:
            ReDim Preserve S.DR_PRESS.Y(0)
            S.DR_PRESS.Y(0) = DS.Staging(0).MyWall.Top
            ReDim Preserve S.DR_PRESS.P(0)
            count = 0
            e = e & count & vbNewLine
            e = e & S.DR_PRESS.Y(0) & DIVS & S.DR_PRESS.P(0) & vbNewLine
jumpDRout:
            e = e & S.UndrainedAnalysis & vbNewLine
            e = e & S.SoilCode_Use & DIVS & S.SoilCode_Index & DIVS & S.SoilCode_Case & vbNewLine
            ' From 8.0741 the Clough factors open the settlement line. In older versions that line
            ' starts directly with `SETTL_Calc`.
            If MyVER >= 8.0741 Then e = e & S.Clough_Factors & DIVS

            e = e & S.SETTL_Calc & DIVS
            e = e & S.SETTL_DcminF & DIVS
            e = e & S.SETTL_DsF & DIVS
            e = e & S.SETTL_nD & DIVS
            e = e & S.SETTL_iFP & DIVS
            e = e & S.SETTL_Spring_Clough & vbNewLine

            ' The supports-permanent line comes before the left and right pressure tables. These
            ' tables use the same count, pairs and fallback as the drive table.
            If MyVER >= 9.055 Then e = e & S.SETTL_SupportsArePermanent & vbNewLine
            Try
                count = S.UPRESSL.Y.GetUpperBound(0)
                If count < 0 Then GoTo jump_soa
                If S.UPRESSL.P.GetUpperBound(0) < count Then GoTo jump_soa
                e = e & count & vbNewLine
                For k = 0 To count
                    e = e & S.UPRESSL.Y(k) & DIVS & S.UPRESSL.P(k) & vbNewLine
                Next
            Catch ex As Exception
                GoTo jump_soa
            End Try
            GoTo jump_soaout
' Same single-point fallback as above, applied to the left-side table.
jump_soa:
            ReDim Preserve S.UPRESSL.Y(0)
            S.UPRESSL.Y(0) = DS.Staging(0).MyWall.Top
            ReDim Preserve S.UPRESSL.P(0)
            count = 0
            e = e & count & vbNewLine
            e = e & S.UPRESSL.Y(0) & DIVS & S.UPRESSL.P(0) & vbNewLine
jump_soaout:
            Try
                count = S.UPRESSR.Y.GetUpperBound(0)
                If count < 0 Then GoTo jump_sor
                If S.UPRESSR.P.GetUpperBound(0) < count Then GoTo jump_sor
                e = e & count & vbNewLine
                For k = 0 To count
                    e = e & S.UPRESSR.Y(k) & DIVS & S.UPRESSR.P(k) & vbNewLine
                Next
            Catch ex As Exception
                GoTo jump_sor
            End Try
            GoTo jump_sorout
' Same single-point fallback, applied to the right-side table.
jump_sor:
            ReDim Preserve S.UPRESSR.Y(0)
            S.UPRESSR.Y(0) = DS.Staging(0).MyWall.Top
            ReDim Preserve S.UPRESSR.P(0)
            count = 0
            e = e & count & vbNewLine
            e = e & S.UPRESSR.Y(0) & DIVS & S.UPRESSR.P(0) & vbNewLine
jump_sorout:

            ' Earthquake Ru and U/Z top and bottom values share one line, followed by the
            ' strip-option line.
            e = e & S.EQ_Ru & DIVS
            e = e & S.EQ_Ubot & DIVS
            e = e & S.EQ_Utop & DIVS
            e = e & S.EQ_Zbot & DIVS
            e = e & S.EQ_Ztop & vbNewLine
            e = e & S.STRIP_UseParatie & DIVS
            e = e & S.STRIP_BETA & vbNewLine

            ' The upper bound of the code list goes on the same line as the multiple-codes flag,
            ' then one code per line. An array with one entry writes a count of 0.
            count = S.Mult_Codes.GetUpperBound(0)
            e = e & S.UseMultipleCodes & DIVS & count & vbNewLine
            For k = 0 To count
                e = e & S.Mult_Codes(k) & vbNewLine
            Next

            e = e & S.mElasticLoads & vbNewLine

            ' Kp equation codes map as follows: 1 to `B_PP8`, 3 to `b_rk2` and 2 to `b_rk3`. Any
            ' other value, such as 0, sets none of them. Each flag is written at its own version
            ' threshold, and the raw code is written from 17.1.
            Select Case S.RESIST_KP_EQUATION_DFR
                Case 1
                    B_PP8 = True
                Case 3
                    b_rk2 = True
                Case 2
                    b_rk3 = True
            End Select
            ' From here the fields are optional and appended by version. Their order in the output
            ' follows their position in this method, not the threshold values: the 11.16 and 12.54
            ' wedge fields come before the 8.164 water-elevation field.
            If MyVER >= 8.092 Then e = e & S.Use_Zcut & DIVS & S.Zcut & vbNewLine
            If MyVER >= 8.093 Then e = e & b_rk2 & vbNewLine
            If MyVER >= 8.095 Then
                ' Large 8.095 block: one code-acceleration line, one `b_rk3` line, then a single
                ' line of displacement and spectrum parameters.
                e = e & S.EQ_UseCodeAx & vbNewLine
                e = e & b_rk3 & vbNewLine
                e = e & S.EQ_AutoDisplacement & DIVS
                e = e & S.EQ_aHbase & DIVS
                e = e & S.EQ_S & DIVS
                e = e & S.EQ_R & DIVS
                e = e & S.EQ_Gamma & DIVS
                e = e & S.EQ_kH & DIVS
                e = e & S.EQ_Kv_UH & DIVS
                e = e & S.EQ_Kv_DH & DIVS
                e = e & S.EQ_ZS & DIVS
                e = e & S.EQ_DXallowDes & DIVS
                e = e & S.EQ_VmaxByAmax & DIVS
                e = e & S.EQ_aMax & DIVS
                e = e & S.EQ_Tc & DIVS
                e = e & S.EQ_Fo & DIVS
                e = e & S.EQ_vMax & vbNewLine
            End If
            If MyVER >= 8.096 Then
                ' An empty soil type is stored back as "None" before it is written, so this line
                ' is never blank.
                If S.EQ_SoilType = "" Then S.EQ_SoilType = "None"
                e = e & S.EQ_SoilType & vbNewLine
            End If
            If MyVER >= 8.097 Then e = e & S.EQ_St & vbNewLine


            If MyVER >= 8.103 Then e = e & S.UseNetWaterForceMethod & vbNewLine
            If MyVER >= 8.104 Then e = e & S.Use50PerCentLimitStiffProfiles & vbNewLine

            If MyVER >= 8.107 Then
                ' From 8.107: one line for the rigid-wall and ITA parameters, then one line for
                ' the wall-inertia and custom wall-height settings.
                e = e & S.EQ_WallIsRigid & DIVS
                e = e & S.EQ_Rmethod & DIVS
                e = e & S.EQ_ITA_alpha & DIVS
                e = e & S.EQ_ITA_beta & DIVS
                e = e & S.EQ_ITA_Us & vbNewLine
                e = e & S.EQ_UseWallInertia & DIVS
                e = e & S.EQ_UseCustomHwall & DIVS
                e = e & S.EQ_Hwall & vbNewLine
            End If

            If MyVER >= 8.109 Then e = e & S.IncludeInReport & vbNewLine
            If MyVER >= 8.112 Then e = e & S.Use_UserTiebackGEOFS & DIVS & S.FS_TiebackGEO & vbNewLine
            If MyVER >= 8.123 Then e = e & S.UseElasticityRigidityEquations & DIVS & S.UseMaxPassivePressure & DIVS & S.PassiveMaxPressure & vbNewLine
            If MyVER >= 8.124 Then e = e & S.EQ_kFlag & vbNewLine
            If MyVER >= 8.129 Then e = e & S.PARATIE_UseConventionalFS & vbNewLine
            If MyVER >= 8.135 Then e = e & S.SETTL_RAT_CANT & DIVS & S.SETTL_RAT_SUP_INPLACE & DIVS & S.SETTL_RAT_SUP_REMOVED & vbNewLine
            If MyVER >= 8.138 Then e = e & S.UseLongTermConditions & vbNewLine
            If MyVER >= 8.139 Then e = e & B_PP8 & vbNewLine
            ' Wedge optimization flag. The wedge force and limit values follow from 8.163 as one
            ' eight-field line.
            If MyVER >= 8.142 Then e = e & S.WedgeSettings.UseWedgeOptimization & vbNewLine

            If MyVER >= 8.145 Then
                e = e & S.UseWallKaC & DIVS
                e = e & S.UseWallKpC & vbNewLine
            End If
            If MyVER >= 8.163 Then
                e = e & S.WedgeSettings.Wedge_ForceACT & DIVS
                e = e & S.WedgeSettings.Wedge_ForcePAS & DIVS
                e = e & S.WedgeSettings.Wedge_ACT_DX & DIVS
                e = e & S.WedgeSettings.Wedge_ACTmax & DIVS
                e = e & S.WedgeSettings.Wedge_ACTmin & DIVS
                e = e & S.WedgeSettings.Wedge_PAS_DX & DIVS
                e = e & S.WedgeSettings.Wedge_PASmax & DIVS
                e = e & S.WedgeSettings.Wedge_PASmin & vbNewLine
            End If
            ' Wedge analysis type (11.16), pressure-rating flag (12.24), and active distribution
            ' angle with `THETA` (12.54) are all written before the 8.164 field below.
            If MyVER >= 11.16 Then e = e & S.WedgeSettings.WedgeAnalysisType & vbNewLine
            If MyVER >= 12.24 Then e = e & S.WedgeSettings.UsePressureRatingMethod & vbNewLine
            If MyVER >= 12.54 Then
                e = e & S.WedgeSettings.UseDistributionAngleActive & vbNewLine
                e = e & S.WedgeSettings.THETA & vbNewLine
            End If
            If MyVER >= 8.164 Then e = e & S.UseDifferentCenterWaterEL & vbNewLine

            ' Written for every version, between two version-gated fields.
            e = e & S.OptionStoreIntermediateSlopes & vbNewLine
            If MyVER >= 8.187 Then e = e & S.IncludeWallFrictionForClays & vbNewLine

            If MyVER >= 8.19 Then
                e = e & S.SlopeCharacterize & DIVS & S.FSslopeMinSuggested & vbNewLine
            End If

            ' `B_PP1` is True only when the tieback structural mode is exactly 1. The raw mode is
            ' written separately from 12.72.
            If S.TiebackSTRmode = 1 Then B_PP1 = True

            If MyVER >= 9.05 Then e = e & B_PP1 & DIVS & S.FS_TiebackSTR & vbNewLine

            ' For 9.052 to 11.01 the axial flag is paired with `b_rk1`, which is True for beam
            ' analysis types 1 and 2. From 11.02 the flag stands alone, because the type itself is
            ' written in the 11.02 block below.
            If MyVER >= 9.052 And MyVER <= 11.01 Then
                If S.WallBeamAnalysisType = 1 Or S.WallBeamAnalysisType = 2 Then b_rk1 = True
                e = e & S.Calculate_AxialGEO & DIVS & b_rk1 & vbNewLine '6/17/2013
            ElseIf MyVER >= 11.02 Then
                e = e & S.Calculate_AxialGEO & vbNewLine '6/17/2013
            End If

            ' Nothing from `SlopeSur` is written here. The only effect is that the stage has a
            ' `SlidingSurface` afterwards.
            If S.SlopeSur Is Nothing Then S.SlopeSur = New SlidingSurface

            If MyVER >= 10.003 Then
                e = e & S.EQ_UseCustomTrapezoid & DIVS & S.EQ_TrapTopPercent & vbNewLine
            End If

            If MyVER >= 10.101 Then e = e & S.Drive_KaTrap_UseHdefinition & vbNewLine
            If MyVER >= 10.102 Then e = e & S.WedgeSettings.WEDGE_ADJUST_FOR_LIMITS & vbNewLine
            ' Two hydrodynamic lines, written only from 11.006.
            If MyVER >= 11.006 Then
                e = e & S.EQ_HydroDynamic_UsePressures & vbNewLine
                e = e & S.EQ_IgnoreFreeWaterHydrodynamic & vbNewLine
            End If
            If MyVER >= 11.02 Then
                e = e & S.WallBeamAnalysisType & vbNewLine
                e = e & S.WallBeam_NegativeMomentPercent & vbNewLine
                ' For targets 11.02 to 11.09, the in-memory beam type is clamped to at most 2
                ' after it has been written. A stored 3 is written as "3" but becomes 2 in the
                ' stage.
                If MyVER <= 11.09 Then '5/21/2016: for verions after the new Beam Theory no need for Al-Hamdani
                    S.WallBeamAnalysisType = Math.Min(S.WallBeamAnalysisType, 2) 'new Wall Beam analysis uses the latest method
                End If
            End If
            If MyVER >= 11.03 Then
                ' From 11.03 the adaptive apparent-pressure settings take three lines. The first
                ' is the drive-method-7 flag with its triangle type and support heights.
                e = e & B_PP7 & DIVS
                e = e & S.Drive_AdaptiveApparent_HtriangType & DIVS
                e = e & S.Drive_AdaptiveApparent_HsupBot & DIVS
                e = e & S.Drive_AdaptiveApparent_HsupTop & vbNewLine
                e = e & S.Drive_AdaptiveApparent_PressureMethod & vbNewLine
                e = e & S.Drive_AdaptiveApparent_mKa & vbNewLine
            End If
            If MyVER >= 11.19 Then
                e = e & S.Drive_AdaptiveApparent_UsePeckForSu & vbNewLine
            End If
            If MyVER >= 12.32 Then
                e = e & S.Drive_AdaptiveApparent_mHthrust & vbNewLine
            End If
            If MyVER >= 11.05 Then
                ' From 11.05 come the ignore-passive settings and the resist-method-4 flag. After
                ' them, the resist pressure table is written with the same count, pairs and
                ' single-point fallback as the other tables.
                e = e & S.Resist_IgnorePassiveForEmbedmentDepth & DIVS & S.Resist_IgnorePasssiveDepth & vbNewLine
                e = e & B_RE5 & vbNewLine
                Try
                    count = S.RES_PRESS.Y.GetUpperBound(0)
                    If count < 0 Then GoTo jump_RestPress
                    If S.RES_PRESS.P.GetUpperBound(0) < count Then GoTo jump_RestPress
                    e = e & count & vbNewLine
                    For k = 0 To count
                        e = e & S.RES_PRESS.Y(k) & DIVS & S.RES_PRESS.P(k) & vbNewLine
                    Next
                Catch ex As Exception
                    GoTo jump_RestPress
                End Try
                GoTo jump_RestPressOut
' Fallback for the resist table: one point at the first staged wall's top, written as count 0.
jump_RestPress:
                ReDim Preserve S.RES_PRESS.Y(0)
                S.RES_PRESS.Y(0) = DS.Staging(0).MyWall.Top
                ReDim Preserve S.RES_PRESS.P(0)
                count = 0
                e = e & count & vbNewLine
                e = e & S.RES_PRESS.Y(0) & DIVS & S.RES_PRESS.P(0) & vbNewLine
jump_RestPressOut:
            End If

            If MyVER >= 11.06 Then
                ' Resist-method-5 flag, then the four passive-slope parameters on one line.
                e = e & B_RE6 & vbNewLine
                e = e & S.RES_PassiveSlopeSettings.DepthToStart & DIVS
                e = e & S.RES_PassiveSlopeSettings.PressureStart & DIVS
                e = e & S.RES_PassiveSlopeSettings.PassiveSlope & DIVS
                e = e & S.RES_PassiveSlopeSettings.PassiveSlopeBelowGWT & vbNewLine
            End If


            If MyVER >= 11.13 Then
                ' From 11.13 come the below-grade active slope values. The height option and
                ' multiplier are added on their own line from 12.32.
                e = e & S.Drive_ActiveSlopeSettingsBelowGrade.PressureStart & DIVS
                e = e & S.Drive_ActiveSlopeSettingsBelowGrade.ActiveSlope & DIVS
                e = e & S.Drive_ActiveSlopeSettingsBelowGrade.ActiveSlopeBelowGWT & vbNewLine
            End If

            If MyVER >= 12.32 Then
                e = e & S.Drive_ActiveSlopeSettingsBelowGrade.UseH & DIVS
                e = e & S.Drive_ActiveSlopeSettingsBelowGrade.mH & vbNewLine
            End If

            If MyVER >= 11.14 Then
                ' CALTRANS line from 11.14. Inside that same gate, the water-level modification
                ' and its value are added from 12.65.
                e = e & S.CALTRANS_Settings.AssumeNegativeDisplacementAtBase & DIVS
                e = e & S.CALTRANS_Settings.mTopStrut & DIVS
                e = e & S.CALTRANS_Settings.MultiplyTopStrutForce & DIVS
                e = e & S.CALTRANS_Settings.NegPercentDX & vbNewLine


                If MyVER >= 12.65 Then
                    e = e & S.CALTRANS_Settings.OptModifyWL2 & DIVS
                    e = e & S.CALTRANS_Settings.WLbyVAL & vbNewLine
                End If
            End If
            If MyVER >= 11.17 Then
                e = e & S.CALTRANS_Settings.UseCantileverDeflectionMethod & DIVS
                e = e & S.CALTRANS_Settings.DoFixDepthPercent & vbNewLine
            End If
            If MyVER >= 11.16 Then
                ' Missing active and passive calculators are created with defaults before they
                ' write themselves. Each calculator's `ToString` produces its own lines, including
                ' the line breaks.
                If S.ActiveCFS Is Nothing Then S.ActiveCFS = New ActivePassivePressureCalculator
                e = e & S.ActiveCFS.ToString(DIVS, MyVER)

                If S.PassiveCFS Is Nothing Then S.PassiveCFS = New ActivePassivePressureCalculator
                e = e & S.PassiveCFS.ToString(DIVS, MyVER)
            End If
            If MyVER >= 12.05 Then
                ' Arching settings are created if missing. Note that their `ToString` takes the
                ' version first and the separator second.
                If S.ArchingSettingsNL Is Nothing Then S.ArchingSettingsNL = New ArchingEquationsLEM
                e = e & S.ArchingSettingsNL.ToString(MyVER, DIVS)
            End If
            If MyVER >= 12.07 Then
                e = e & S.UseRowesMomentReduction & vbNewLine
            End If
            If MyVER >= 12.08 Then
                e = e & S.SheetPileCorrosionSettings.ToString(MyVER, DIVS)
            End If
            If MyVER >= 12.19 Then
                ' From 12.19 the raw drive code is written. For targets from 12.19 up to (but not
                ' including) 12.2, code 8 is written as 0. For example, a stage with code 8
                ' written at 12.19 produces "0", while code 5 stays "5".
                Dim CorrectionJump As Integer = S.Drive_PressureMethod
                If MyVER < 12.2 Then
                    If S.Drive_PressureMethod = 8 Then CorrectionJump = 0
                End If
                e = e & CorrectionJump & vbNewLine
            End If
            ' Below 12.2 the ratio is not written, and the stage's value is reset to 0.5 in
            ' memory.
            If MyVER >= 12.2 Then
                e = e & S.Drive_KaKoRat & vbNewLine
            Else
                S.Drive_KaKoRat = 0.5
            End If
            If MyVER >= 12.25 Then
                Try
                    ' From 12.25 the earthquake pressure table is written with the same count,
                    ' pairs and single-point fallback as the other tables.
                    count = S.EQ_Press.Y.GetUpperBound(0)
                    If count < 0 Then GoTo jump_EqPress
                    If S.EQ_Press.P.GetUpperBound(0) < count Then GoTo jump_EqPress
                    e = e & count & vbNewLine
                    For k = 0 To count
                        e = e & S.EQ_Press.Y(k) & DIVS & S.EQ_Press.P(k) & vbNewLine
                    Next
                Catch ex As Exception
                    GoTo jump_EqPress
                End Try
                GoTo jump_EqPressOut
jump_EqPress:
                ReDim Preserve S.EQ_Press.Y(0)
                S.EQ_Press.Y(0) = DS.Staging(0).MyWall.Top
                ReDim Preserve S.EQ_Press.P(0)
                count = 0
                e = e & count & vbNewLine
                e = e & S.EQ_Press.Y(0) & DIVS & S.EQ_Press.P(0) & vbNewLine
jump_EqPressOut:
            End If
            If MyVER >= 12.26 Then
                e = e & S.Drive_Use3D & DIVS & S.RES_Use3D & vbNewLine
            End If
            If MyVER >= 12.27 Then
                e = e & S.Drive_3DUseSimpleWedge & vbNewLine
            End If
            If MyVER >= 12.61 Then
                ' From 12.61, the equation of the first basal method is written, or "-1" when the
                ' list is empty.
                If S.BasalFS_Methods.Count > 0 Then
                    e = e & S.BasalFS_Methods.Item(0).BasalFS_equation & vbNewLine
                Else
                    e = e & "-1" & vbNewLine

                End If
            End If
            If MyVER >= 12.72 Then e = e & S.TiebackSTRmode & vbNewLine
            If MyVER >= 12.78 Then e = e & S.Use_FS_Circular & vbNewLine
            If MyVER >= 12.8 Then e = e & S.CircularFS_SlopeMethod & vbNewLine
            If MyVER >= 12.83 Then e = e & S.Resist_PressureMethod & vbNewLine
            If MyVER >= 12.85 Then
                ' The count written is one less than the list size, so an empty list writes "-1"
                ' and no entries. Each method then writes its own text block.
                Dim mCount As Integer = S.BasalFS_Methods.Count - 1
                e = e & mCount & vbNewLine
                If mCount >= 0 Then
                    For i = 0 To mCount
                        e = e & S.BasalFS_Methods.Item(i).ToString(DIVS, MyVER)
                    Next
                End If
            End If
            If MyVER >= 17.02 Then
                e = e & S.UseBaseResistanceInToeFS & vbNewLine
            End If
            If MyVER >= 17.06 Then
                e = e & S.IncludeWallWeight & vbNewLine
            End If
            If MyVER >= 17.1 Then
                e = e & S.RESIST_KP_EQUATION_DFR & vbNewLine
                e = e & S.Use_FS_TipWedge & vbNewLine
            End If
            If MyVER >= 17.19 Then
                e = e & S.UsePassiveInteractionFactor & DIVS
                e = e & S.DeadManInteractionFactor & vbNewLine
            End If
            If MyVER >= 17.21 Then
                e = e & S.EQ_UseAutoActiveSearchFX_EQ & vbNewLine
            End If
            If MyVER >= 17.22 Then
                e = e & S.UseSlopeAutoSearchStartSurface & vbNewLine
                ' The start surface writes itself after the auto-search flag.
                e = e & S.SlopeAutoSearchStart.ToString(DIVS, MyVER)
            End If
            If MyVER >= 17.23 Then
                e = e & S.EQ_MO_TO_ROCK & vbNewLine
            End If

            If MyVER >= 17.24 Then
                ' From here on, the values come from the instance's own members, not from `S`.
                e = e & MinPressureOpts.ToString(MyVER, DIVS)

            End If
            If MyVER >= 18.09 Then
                e = e & Use_FS_ROT_NETMETHOD & vbNewLine
            End If
            If MyVER >= 18.1 Then
                e = e & RES_UsePassiveSofteningCohesion & vbNewLine
                e = e & RES_PassiveSofteningDepth & vbNewLine
            End If

            ' Roller loads are written at every version. `RollerListToString` receives the version
            ' and decides the content itself.
            e = e & RollerLoad.RollerListToString(RollerCompact, MyVER, DIVS)
            If MyVER >= 19.03 Then
                ' Finite-element controls: arc-length flag, custom-tolerance flag and tolerance on
                ' one line. Sub-step settings are added from 19.08.
                e = e & UseArcLengthControl & DIVS & UseCustomFEtolerance & DIVS & FE_ConvergeTolerance & vbNewLine
            End If
            If MyVER >= 19.08 Then
                e = e & FE_InitialSubStepIncrement & DIVS & FE_SubStepRelativeTolerance & vbNewLine
            End If
            If MyVER >= 19.1 Then
                e = e & Drive_TwoStep_PERCENT & vbNewLine
            End If
            If MyVER >= 19.12 Then
                e = e & WallConditions & vbNewLine

            End If
            If MyVER >= 19.21 Then
                e = e & PerformConsolidation & vbNewLine
            End If
            If MyVER >= 20.1 Then
                ' Wave settings are embedded as a single XML string line, followed by the
                ' `DAGGER_SYMBOL` line.
                e = e & WaveSettings.WriteXMLstring & vbNewLine
                e = e & DAGGER_SYMBOL & vbNewLine
            End If
            If MyVER >= 20.15 Then
                e = e & Bearing_Capacity_Equation & vbNewLine
            End If
            If MyVER >= 20.18 Then
                ' Pile settings from 20.18, one value per line.
                e = e & UseCustomFSpiles & vbNewLine
                e = e & FS_PILE_SHAFT & vbNewLine
                e = e & FS_PILE_BEARING & vbNewLine
                e = e & PileSTRcode & vbNewLine
            End If
            ' The end marker exists only from 11.05. With `OptDoNotWriteLastNewLine` True, `e`
            ' ends with the marker text and no line break. Older versions end after whatever line
            ' was last written, including its line break.
            If MyVER >= 11.05 Then
                e = e & "End of stage data"
                If OptDoNotWriteLastNewLine = False Then
                    e = e & vbNewLine
                End If
            End If

        End Sub

#End Region

    End Class
End Module
