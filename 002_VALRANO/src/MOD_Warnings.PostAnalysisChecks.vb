' Runs the post-analysis warning checks for one design section and holds several of the wall
' checks they call. PerformPostAnalysisWarningChecks visits walls, wall elements, supports,
' tiebacks, groundwater, displacements, basal and slope stability, wale beams and axisymmetric
' results, wrapping each group of calls in a Try that drops any exception so the remaining groups
' still run. Each check reads computed results, compares them with an entry of the STW template
' array chosen by a fixed index, and on exceedance appends a Warning through
' AddFromStandardWarning, mostly into the shared list W. Walls are addressed by Windex and stages
' by the second index of the result arrays.
Imports VALRANO.Modstart
Imports VALRANO.MOD_3D_Project

Partial Module MOD_Warnings


    ''' <summary>
    ''' DS_Index is forwarded unchanged to every check. A check that throws simply adds nothing, so
    ''' missing or malformed results yield fewer warnings rather than an error.
    ''' </summary>
    Public Sub PerformPostAnalysisWarningChecks(ByRef DS As DesignSection, ByRef W As List(Of Warning), ByRef STW() As Warning, ByRef DS_Index As Integer, ByRef P3 As Project3D_Deep)
        Dim DeepOverlap As Boolean
        Dim WallLoop As Integer
        Dim Windex As Integer
        Dim OverlapCount As Integer
        'WALLS____________________________________________________________________________________________________
        For Windex = 0 To DS.GetNumberOfWalls

            ' The Try sits inside the loop, so an exception on one wall skips only that wall's
            ' capacity check.
            Try
                Warnings_WallCapacity(DS.Staging(Windex).Wres, DS_Index, Windex, W, STW, DS.Staging(Windex).S)
            Catch ex As Exception

            End Try
        Next

        ' One Try wraps the whole element loop, so an exception on one element also skips every
        ' element after it.
        Try
            If DS.WallElements.Count <> 0 Then
                For WallLoop = 0 To DS.WallElements.Count - 1
                    ' Each element is reported under its own WallIndex rather than the loop's
                    ' wall, with WallLoop passed as its position in WallElements; the
                    ' reinforcement check also needs the project's wall sections.
                    Warnings_WallElementCapacity(DS.WallElements(WallLoop), DS_Index, DS.WallElements(WallLoop).WallIndex, W, STW, WallLoop)
                    Warnings_WallElementReinforcement(DS.WallElements(WallLoop), W, STW, DS_Index, DS.WallElements(WallLoop).WallIndex, P3.WallSections, WallLoop)
                Next
            End If
        Catch ex As Exception

        End Try
        '----------------------
        If DS.UseConventional = True Then

            ' Classical toe factor-of-safety checks run only when the section uses the
            ' conventional method.
            For Windex = 0 To DS.GetNumberOfWalls
                Dim doRT As Boolean = True
                ' Walls using an RT model of pile or barrette type skip the classical toe check.
                ' VB's And evaluates both operands, so RT_Wal is read even when UseRT_Wall is
                ' False.
                If DS.UseRT_Wall(Windex) And DS.Staging(Windex).RT_Wal.GeneralType = RT_Type.PileOrBarrette Then doRT = False
                Try
                    If doRT Then Warnings_WallToeFS_Classical(DS.Staging(Windex).S, W, STW, DS_Index, Windex)
                Catch ex As Exception

                End Try
            Next

        End If

        'SUPPORT______________________________________________________________________________________________________________
        Try
            Warnings_SupportResults(DS, DS_Index, W, STW, P3)
        Catch ex As Exception

        End Try
        '--------------------------------------
        'TIEBACK SUPPORT FLAGS
        Try
            ' Tieback flags go into DS.MyWarnings instead of W, and this check also receives the
            ' project info.
            Warnings_TiebackSupportsLGEO_vs_STR(DS, DS_Index, DS.MyWarnings, STW, DS.ProjectInfo)
        Catch ex As Exception

        End Try

        'GENERAL______________________________________________________________________________________________________
        Try
            Warnings_GroundWaterFlow(DS, DS_Index, W, STW)
        Catch ex As Exception

        End Try
        '---------- GROUND DISPLACEMENTS ------------------------------------
        Try
            Dim Foot As Boolean
            Dim BuildingsExistB As Boolean
            ' Any building or footing in P3 switches the displacement check to its second limit;
            ' if reading either count throws, no buildings are assumed.
            Try
                'Foot/Building______________________________
                If P3.Buildings.Count > 0 Then BuildingsExistB = True
                If P3.Footings.Count > 0 Then BuildingsExistB = True
            Catch ex As Exception
                BuildingsExistB = False
            End Try

            ' This loop shares one outer Try, so a failure on one wall ends the displacement
            ' checks for all later walls.
            For Windex = 0 To DS.GetNumberOfWalls
                Warnings_WallDisplacement(DS.Staging(Windex).Wres, W, STW, DS_Index, Windex, BuildingsExistB)
            Next

        Catch ex As Exception

        End Try
        '--------- BASAL STABILITY FOR DEEP UNSUPPORTED CUT --------------------
        Try
            Warnings_BasalStability(DS, DS_Index, W, STW)
        Catch ex As Exception

        End Try
        '------------ REINFORCEMENT LEVEL -------------------------------
        Try
            For Windex = 0 To DS.GetNumberOfWalls

                ' Each wall's reinforcement is checked against the section DS.GetWallSection
                ' returns for that wall.
                Warnings_WallReinforcement(DS.Staging(Windex).Wres, W, STW, DS_Index, Windex, DS.GetWallSection(Windex, P3))
            Next
        Catch ex As Exception

        End Try


        Try
            ' The third argument is always passed as 0 here.
            Warnings_SlopeStability(DS, DS_Index, 0, W, STW)
        Catch ex As Exception

        End Try

        Try
            Warnings_WaleBeams(DS, DS_Index, W, STW)

        Catch ex As Exception

        End Try
        Try
            Warnings_Axisymmetric(DS, DS_Index, W, STW, P3)
        Catch ex As Exception

        End Try

    End Sub


    ''' <summary>
    ''' Flags, per stage, bending and shear demand that exceeds capacity on one wall. M, VI, VJ and
    ''' the capacity arrays are indexed (node, stage), and ST must hold an entry for every stage
    ''' column. The sign picks the side: negative moments are checked against MultR and positive
    ''' against MultL, positive shears against VultR and negative against VultL. VI and VJ both feed
    ''' the same two shear maxima.
    ''' </summary>
    Public Sub Warnings_WallCapacity(ByRef MyW As WallResults, ByRef DS_Index As Integer, ByRef Windex As Integer, ByRef W As List(Of Warning), ByRef STW() As Warning, ByRef ST As List(Of Stage))
        Dim ii As Integer
        Dim jj As Integer
        Dim LeftBendingRatio_w As Double
        Dim RightBendingRatio_w As Double
        Dim LeftSheerRatio_w As Double
        Dim RightShearRatio_w As Double
        Dim LeftBendingMoment_W As Double
        Dim RightBendingMoment_W As Double
        Dim LeftSheerForce_W As Double
        Dim RightShearForce_W As Double
        Dim StwIndex As Integer

        Try
            Dim Ratio As Double
            Dim SIGN As Integer
            ' i1 is the lowest elevation kept, Top minus L; with Top = 0 and L = 12 it is -12.
            Dim i1 As Double = MyW.Top - MyW.L
            ' Ratios and moments reset for each stage column, so every stage can raise its own
            ' warnings.
            For ii = 0 To MyW.M.GetUpperBound(1)
                LeftBendingRatio_w = 0

                RightBendingRatio_w = 0
                LeftSheerRatio_w = 0
                RightShearRatio_w = 0
                LeftBendingMoment_W = 0
                RightBendingMoment_W = 0
                ' Stages whose base wall is inactive produce no warnings at all.
                If ST(ii).BaseWallIsActive = False Then Continue For
                For jj = 0 To MyW.M.GetUpperBound(0)
                    Ratio = 0
                    ' Both filters test EL(ii), not a per-node value, so they keep or drop the
                    ' whole stage column: it is kept only when i1 <= EL(ii) <= Top, e.g. EL(ii)
                    ' from -12 to 0 for the values above.
                    If (MyW.EL(ii) > MyW.Top) Then Continue For
                    '---if i-th element is above the base of excavation depth, don't report it
                    If i1 > MyW.EL(ii) Then Continue For
                    Try
                        ' Example: M = -150 with MultR = 100 gives ratio 1.5, which becomes the
                        ' right-bending maximum with moment 150.
                        If MyW.M(jj, ii) < 0 Then
                            SIGN = 1
                            If MyW.MultR(jj, ii) > 0 Then
                                Ratio = Math.Abs(MyW.M(jj, ii) / MyW.MultR(jj, ii))
                            Else
                                ' A zero or negative capacity forces ratio 1000, so any nonzero
                                ' demand at that node is flagged.
                                Ratio = 1000
                            End If
                            If RightBendingRatio_w < Ratio Then
                                RightBendingRatio_w = Math.Max(RightBendingRatio_w, Ratio)
                                RightBendingMoment_W = Math.Abs(MyW.M(jj, ii))
                            End If
                        ElseIf MyW.M(jj, ii) > 0 Then
                            SIGN = -1
                            If MyW.MultL(jj, ii) > 0 Then
                                Ratio = Math.Abs(MyW.M(jj, ii) / MyW.MultL(jj, ii))
                            Else
                                Ratio = 1000
                            End If
                            If LeftBendingRatio_w < Ratio Then
                                LeftBendingRatio_w = Math.Max(LeftBendingRatio_w, Ratio)
                                LeftBendingMoment_W = Math.Abs(MyW.M(jj, ii))
                            End If
                        End If

                    Catch ex As Exception

                    End Try
                    'on the left
                    Try
                        ' Each shear array has its own Try, so an error reading VI still lets VJ
                        ' be checked.
                        If MyW.VI(jj, ii) > 0 Then
                            SIGN = 1
                            If MyW.VultR(jj, ii) > 0 Then
                                Ratio = Math.Abs(MyW.VI(jj, ii) / MyW.VultR(jj, ii))
                            Else
                                Ratio = 1000
                            End If
                            If RightShearRatio_w < Ratio Then
                                RightShearRatio_w = Math.Max(RightShearRatio_w, Ratio)
                                RightShearForce_W = Math.Abs(MyW.VI(jj, ii))
                            End If
                            '---------------------------------
                        ElseIf MyW.VI(jj, ii) < 0 Then
                            SIGN = -1
                            If MyW.VultL(jj, ii) > 0 Then
                                Ratio = Math.Abs(MyW.VI(jj, ii) / MyW.VultL(jj, ii))
                            Else
                                Ratio = 1000
                            End If
                            If LeftSheerRatio_w < Ratio Then
                                LeftSheerRatio_w = Math.Max(LeftSheerRatio_w, Ratio)
                                LeftSheerForce_W = Math.Abs(MyW.VI(jj, ii))

                            End If
                            'on the right
                        End If
                    Catch ex As Exception

                    End Try
                    ' Ratio is cleared so a value left from the VI block cannot leak into the VJ
                    ' comparison.
                    Ratio = 0
                    Try
                        If MyW.VJ(jj, ii) > 0 Then
                            SIGN = 1
                            If MyW.VultR(jj, ii) > 0 Then
                                Ratio = Math.Abs(MyW.VJ(jj, ii) / MyW.VultR(jj, ii))
                            Else
                                Ratio = 1000
                            End If
                            If RightShearRatio_w < Ratio Then
                                RightShearRatio_w = Math.Max(RightShearRatio_w, Ratio)
                                RightShearForce_W = Math.Abs(MyW.VJ(jj, ii))
                            End If
                            '---------------------------------
                        ElseIf MyW.VJ(jj, ii) < 0 Then
                            SIGN = -1
                            'on the right
                            If MyW.VultL(jj, ii) > 0 Then
                                Ratio = Math.Abs(MyW.VJ(jj, ii) / MyW.VultL(jj, ii))
                            Else
                                Ratio = 1000
                            End If
                            If LeftSheerRatio_w < Ratio Then
                                LeftSheerRatio_w = Math.Max(LeftSheerRatio_w, Ratio)
                                LeftSheerForce_W = Math.Abs(MyW.VJ(jj, ii))

                            End If
                        End If
                    Catch ex As Exception

                    End Try
                Next

                ' The test is strict, so a ratio of exactly 1 raises nothing. STW slots 0 to 3 are
                ' left bending, right bending, left shear and right shear; the governing demand is
                ' reported rounded to 3 decimals, with the stage index given as both range ends.
                If LeftBendingRatio_w > 1 Then
                    StwIndex = 0
                    STW(StwIndex).AddFromStandardWarning(W, STW(StwIndex), DS_Index, Windex, ii, ii, "", Math.Round(LeftBendingMoment_W, 3), "")
                End If

                If RightBendingRatio_w > 1 Then
                    StwIndex = 1
                    STW(StwIndex).AddFromStandardWarning(W, STW(StwIndex), DS_Index, Windex, ii, ii, "", Math.Round(RightBendingMoment_W, 3), "")
                End If

                If LeftSheerRatio_w > 1 Then
                    StwIndex = 2
                    STW(StwIndex).AddFromStandardWarning(W, STW(StwIndex), DS_Index, Windex, ii, ii, "", Math.Round(LeftSheerForce_W, 3), "")
                End If

                If RightShearRatio_w > 1 Then
                    StwIndex = 3
                    STW(StwIndex).AddFromStandardWarning(W, STW(StwIndex), DS_Index, Windex, ii, ii, "", Math.Round(RightShearForce_W, 3), "")
                End If

            Next
        Catch ex As Exception

        End Try
    End Sub


    ''' <summary>
    ''' Checks the rotation, passive and embedment toe factors of safety of one wall for every
    ''' stage, using STW slots 12, 13 and 14 respectively.
    ''' </summary>
    Public Sub Warnings_WallToeFS_Classical(ByRef ST As List(Of Stage), ByRef W As List(Of Warning), ByRef STW() As Warning, ByRef DS_index As Integer, ByRef Windex As Integer)
        Dim stloop As Integer
        Dim iloop As Integer
        Dim RefExceed As Double
        Dim ExceedsBool As Boolean
        Dim Label As String
        Try
            ' The label is appended to each warning; indices above 1 get "Wall" followed by the
            ' number.
            If Windex = 0 Then Label = " (1st wall)"
            If Windex = 1 Then Label = " (Right wall)"
            If Windex > 1 Then Label = "Wall" & CStr(Windex)

            For stloop = 0 To ST.Count - 1
                ' Without multiple codes or a soil code, the required factor comes from
                ' ToeFS_required and the template's CompareToValue decides whether the computed
                ' factor fails.
                If ST(stloop).UseMultipleCodes = False And ST(stloop).SoilCode_Use = False Then
                    If ST(stloop).Use_FS_ROT = True Then
                        RefExceed = ST(stloop).ToeFSrot
                        iloop = 12 'THIS IS THE INDEX OF THE ROTATION FS WARNING
                        ExceedsBool = STW(iloop).CompareToValue(STW(iloop), RefExceed, ST(stloop).ToeFS_required.FS_toe_Rotation)
                        If ExceedsBool = True Then
                            STW(iloop).AddFromStandardWarning(W, STW(iloop), DS_index, Windex, stloop, stloop, "", RefExceed, Label, ST(stloop).ToeFS_required.FS_toe_Rotation)
                        End If

                    End If
                    ''-------------------------------------------------------------------------------
                    If ST(stloop).Use_FS_PAS = True Then
                        RefExceed = ST(stloop).ToeFSpas
                        iloop = 13 'THIS IS TEH INDEX OF THE PASSIVE FS_WARNING
                        ExceedsBool = STW(iloop).CompareToValue(STW(iloop), RefExceed, ST(stloop).ToeFS_required.FS_toe_Passive)
                        If ExceedsBool = True Then
                            STW(iloop).AddFromStandardWarning(W, STW(iloop), DS_index, Windex, stloop, stloop, "", RefExceed, Label, ST(stloop).ToeFS_required.FS_toe_Passive)
                        End If
                    End If
                    ''--------------------------------------------------------------------------------------
                    If ST(stloop).Use_FS_Embed Then
                        ' THIS IS THE EMBED FS_TOWARNING
                        RefExceed = ST(stloop).ToeFSembed
                        iloop = 14 'THIS IS THE INDEX OF THE EMBED FS_WARNING
                        ExceedsBool = STW(iloop).CompareToValue(STW(iloop), RefExceed, ST(stloop).ToeFS_required.FS_toe_Length)
                        If ExceedsBool = True Then
                            STW(iloop).AddFromStandardWarning(W, STW(iloop), DS_index, Windex, stloop, stloop, "", RefExceed, Label, ST(stloop).ToeFS_required.FS_toe_Length)
                        End If
                    End If
                Else
                    ' With a code in use, the computed factor is flagged only when below 1,
                    ' without calling CompareToValue.
                    If ST(stloop).Use_FS_ROT = True Then
                        RefExceed = ST(stloop).ToeFSrot 'THIS IS THE ROTATION FS
                        iloop = 12 'THIS IS THE INDEX OF THE ROTATION FS WARNING
                        If RefExceed < 1 Then
                            STW(iloop).AddFromStandardWarning(W, STW(iloop), DS_index, Windex, stloop, stloop, "", RefExceed, Label, ST(stloop).ToeFS_required.FS_toe_Rotation)
                            ' This relies on AddFromStandardWarning appending the new warning at
                            ' the end of W. Recommend defaults to 1 and is replaced by the code's
                            ' FSval when available; e.g. ToeFSrot = 0.85 raises a warning whose
                            ' Recommend may become 1.2.
                            W(W.Count - 1).Recommend = 1
                            If ST(stloop).ToeFS_required.FS_toe_Rotation.IsAvailable = True Then
                                W(W.Count - 1).Recommend = ST(stloop).ToeFS_required.FS_toe_Rotation.FSval
                            End If
                        End If

                    End If
                    ''-------------------------------------------------------------------------------
                    If ST(stloop).Use_FS_PAS = True Then
                        RefExceed = ST(stloop).ToeFSpas  'THIS IS THE PASSIVE FS
                        iloop = 13
                        If RefExceed < 1 Then
                            STW(iloop).AddFromStandardWarning(W, STW(iloop), DS_index, Windex, stloop, stloop, "", RefExceed, Label, ST(stloop).ToeFS_required.FS_toe_Passive)
                            ' Same defaulting as for rotation: 1, or the passive FSval when
                            ' available.
                            W(W.Count - 1).Recommend = 1
                            If ST(stloop).ToeFS_required.FS_toe_Passive.IsAvailable = True Then
                                W(W.Count - 1).Recommend = ST(stloop).ToeFS_required.FS_toe_Passive.FSval
                            End If
                        End If

                    End If
                    ''--------------------------------------------------------------------------------------
                    If ST(stloop).Use_FS_Embed Then
                        RefExceed = ST(stloop).ToeFSembed 'THIS IS THE EMBED FS_TOWARNING
                        iloop = 14
                        If RefExceed < 1 Then
                            STW(iloop).AddFromStandardWarning(W, STW(iloop), DS_index, Windex, stloop, stloop, "", RefExceed, Label, ST(stloop).ToeFS_required.FS_toe_Length)
                            ' Same defaulting for embedment length: 1, or its FSval when
                            ' available.
                            W(W.Count - 1).Recommend = 1
                            If ST(stloop).ToeFS_required.FS_toe_Length.IsAvailable = True Then
                                W(W.Count - 1).Recommend = ST(stloop).ToeFS_required.FS_toe_Length.FSval
                            End If
                        End If


                    End If
                End If
            Next
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Flags the largest horizontal wall displacement over all stages, choosing the limit by
    ''' whether buildings or footings exist, and reports the stage at which the envelope last grew.
    ''' </summary>
    Public Sub Warnings_WallDisplacement(ByRef MyW As WallResults, ByRef W As List(Of Warning), ByRef STW() As Warning, DS_Index As Integer, Windex As Integer, BuildingsExistB As Boolean)

        Dim iNode As Integer
        Dim iLoop As Integer
        Dim Ratio As Double
        Dim BoolExceed As Boolean
        Dim worstStage As Integer
        Dim prevEnvelope As Double
        Dim WLeft As Double
        Dim WRight As Double
        Dim RefExceed As Double
        Dim Refindex As Integer
        Dim RefCO As Object
        Try
            ' WLeft and WRight start at 0 and carry across columns, so they form a running
            ' envelope over all stages: WLeft the largest positive dx and WRight the most
            ' negative.
            For iLoop = 0 To MyW.dx.GetUpperBound(1)
                ' This is the envelope before the current column. If the column raises it,
                ' worstStage records that column. For example, a column max of 0.02 followed by
                ' -0.05 gives an envelope of 0.05 with worstStage = 1.
                prevEnvelope = Math.Max(WLeft, Math.Abs(WRight))
                For iNode = 0 To MyW.dx.GetUpperBound(0)

                    WLeft = Math.Max(WLeft, MyW.dx(iNode, iLoop))
                    WRight = Math.Min(WRight, MyW.dx(iNode, iLoop))
                Next
                ' The comparison is strict, so a later column that only ties the envelope keeps
                ' the earlier index. If every dx is zero, worstStage stays 0.
                If Math.Max(WLeft, Math.Abs(WRight)) > prevEnvelope Then
                    worstStage = iLoop
                End If

            Next

            If BuildingsExistB = False Then

                ' Slot 23 applies when no buildings or footings exist and slot 24 otherwise. The
                ' compared value is the larger of WLeft and |WRight| rounded to 3 decimals; e.g.
                ' 0.031 and -0.0474 give 0.047.
                Refindex = 23
                RefExceed = Math.Round(Math.Max(WLeft, Math.Abs(WRight)), 3)
                BoolExceed = STW(Refindex).CompareToValue(STW(Refindex), RefExceed)
                If BoolExceed = True Then
                    STW(Refindex).AddFromStandardWarning(W, STW(Refindex), DS_Index, Windex, worstStage, worstStage, "", RefExceed, RefCO)
                End If
            Else
                ' Identical to the branch above except for the template slot, so both limits
                ' report the same envelope value and stage.
                Refindex = 24
                RefExceed = Math.Round(Math.Max(WLeft, Math.Abs(WRight)), 3)
                BoolExceed = STW(Refindex).CompareToValue(STW(Refindex), RefExceed)
                If BoolExceed = True Then
                    STW(Refindex).AddFromStandardWarning(W, STW(Refindex), DS_Index, Windex, worstStage, worstStage, "", RefExceed, RefCO)
                End If
            End If
        Catch ex As Exception

        End Try


    End Sub


End Module
