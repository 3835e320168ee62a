' Finds, for one stage, the trial sliding surface whose horizontal force from
' CustomSurface_HorizontalForce is lowest, and stores that force in FX. With a user surface, the
' search is skipped and that surface is evaluated once. Otherwise a coarse grid over the left and
' right end positions picks a start surface. A point-by-point pattern search then moves single
' points, grows steps after gains and halves them after failures, and tries an extrapolated
' surface at the end of each sweep. Each accepted result is copied with its slices into SF, and
' the stage's SLPcrit is set on convergence. The second routine builds a trial surface on the
' stage ground profile.
Imports VALRANO.MOD_SlopeStabl
Imports VALRANO.ModMain
Imports VALRANO.MODsoils
Imports VALRANO.FormMainNew


Partial Module MOD_SlopeActivePassive

    Partial Public Class CriticalFailureSearch : Inherits SlidingSurface



        ''' <summary>
        ''' Stops on one of these: a small relative gain with small point steps, 40 failed trials, a
        ''' best force at or below zero after iteration 100, or the ITMAX limit. RS_Side decides
        ''' which end of the surface stays fixed and which way each sweep runs.
        ''' </summary>
        Public Sub AnalyzePassiveSurfaceAutoIterationFull(ByRef MyN As Integer,
                                                       ByRef DS As DesignSection,
                                                       ByRef tempUserCode As General_SoilCode,
                                                       ByRef RS_Side As Integer,
                                                       ByRef MyB As Boring,
                                                       ByRef MySoils() As Soil,
                                                       ByRef Windex As Integer,
                                                       ByRef SF As SlidingSurface,
                                                       ByRef TXT_Up As TextBox,
                                                       ByRef UserSoilCase1 As Integer,
                                                       ByRef UseCustomLineMode As Boolean,
                                                       ByRef Xground() As Double, ByRef Zground() As Double,
                                                       ByRef UseSlopeCodeB As Boolean,
                                                       ByRef y3Dmin As Double,
                                                       ByRef y3Dmax As Double,
                                                       ByRef MyFRM As FormMainNew,
                                                       ByRef OptAllowTensionCrack As Boolean,
                                                       ByRef OptRefreshForm As Boolean,
                                                       ByRef OptUseEQK As Boolean,
                                                       ByRef OptUseCustomSurface As Boolean,
                                                       ByRef SLL As SurfaceLine,
                                                       ByRef P3 As Project3D_Deep)


            Me.TypeDescribe = "Automatic-MonteCarlo search"

            Dim c As Double = 0
            Dim CalcOption As Boolean = True

            Dim F As Double, TrialF As Double

            Dim i As Integer, k As Integer, j As Integer, LastSlice As Integer

            Dim MyMess As String

            Dim XL As Double, XR As Double, YsB As Double, YT2 As Double

            Dim Xincr As Double, Yincr As Double
            Dim AreaPassive As Double, AreaActive As Double
            Dim DXbound As Double, DYbound As Double

            Dim TempSurface As SurfaceLine

            Dim testvalX As Double

            Dim ML1 As Dpoint, ML2 As Dpoint
            Dim MLtemp1 As Dpoint, MLtemp2 As Dpoint
            Dim ExaminePoint As Dpoint
            Dim ExamineOption1 As Boolean, ExamineOption2 As Boolean

            Dim MyF As Double, BestNewF As Double, BestF As Double

            Dim WorstGridF As Double

            Dim SLPnew As SlopePoint
            Dim RC As Double
            Dim h As Double

            Dim WT As Double

            Dim RefinedSearchAboutMinF As Boolean
            Dim UseRefined As Boolean

            Dim StartCritFound As Boolean
            Dim NoErrorPassiveAutoFound As Boolean

            Dim SL_REF As SlidingSurface
            Dim SLIPrad As Double

            Dim ReturnCriticalPointDZ As Dpoint
            Dim dz As Double

            Dim DeltaApprox As Integer()
            Dim Delta_Passive As Integer()

            Dim AllDeltaX() As Double, AllDeltaY() As Double

            Dim LastPt As Integer

            Dim BestPtNum As Integer

            Dim ii As Integer, iiStart As Integer
            Dim NP1 As Integer
            Dim DELTAL1 As Double, DELTAL2 As Double

            Dim NewMove As Boolean
            Dim CallNumber As Integer
            Dim IterateCount As Integer

            Dim SwitchAdjustment As Boolean
            Dim OptimizationCount As Integer

            Dim MaxIter1 As Integer
            Dim ITMAX As Integer
            Dim iCount As Integer
            Dim iMax As Integer
            Dim rsCount2 As Integer
            Dim BestSearchCount As Integer
            Dim BestSearchCount2 As Integer
            Dim FRefSearch As Double
            Dim RefSearchCrit As Double
            Dim rs_shift As Integer
            Dim baseTolerance As Double

            Dim StartTime As DateTime
            Dim timeLimit As Integer

            Dim WorstF As Double

            ' Zero or negative RS_Side sets UseRefined and positive sets RefinedSearchAboutMinF;
            ' the other flag stays False, and both are handed to the move and force routines.
            If RS_Side <= 0 Then
                UseRefined = True
            Else
                RefinedSearchAboutMinF = True
            End If

            ' RC is the complement of RC_Side and goes into every force evaluation below.
            RC = 1 - RC_Side
            F = 0.0#
            TrialF = 0.0#
            TempSurface = New SurfaceLine
            MyF = 1000000.0#
            BestNewF = 1000000.0#

            'reset the soil nails
            If Me.IncludeNailsInRes = True Then
                If DS.SoilNails.Count <> 0 Then
                    For i = 0 To DS.SoilNails.Count - 1
                        DS.SoilNails(i).ResetNailXZ(DS.SoilNails(i).nDIV, DS.SoilNails(i).DL)
                        DS.SoilNails(i).SetNailSkinFrictionsAtEachNode(MyN, DS, MyB, MySoils, tempUserCode, UseCustomLineMode, UseSlopeCodeB, P3.Tiebacks, P3)
                    Next
                End If
            End If

            AreaActive = Me.SL.A_act
            AreaPassive = Me.SL.A_pas

            ' DR_Side mirrors RS_Side; it is copied into SF with each accepted surface and decides
            ' at which point a used-up direction cycle ends the iteration.
            DR_Side = -RS_Side

            k = 0
            j = 0
            MaxIter1 = Me.SL.nR

            XL = Me.SL.Xc
            XR = XL + Me.SL.DXX

            YsB = Me.SL.Yc
            YT2 = YsB + Me.SL.DZZ


            Xincr = (XR - XL) / Me.SL.nX
            Yincr = (YT2 - YsB) / Me.SL.nY

            k = 0
            j = 0

            ' ML1 and ML2 are ordered so that ML1 has the smaller X.
            ML1.X = Me.SL.BL_PT1.X : ML1.Y = Me.SL.BL_PT1.Y
            ML2.X = Me.SL.BL_PT2.X : ML2.Y = Me.SL.BL_PT2.Y
            If Me.SL.BL_PT2.X < Me.SL.BL_PT1.X Then
                ML2.X = Me.SL.BL_PT1.X : ML2.Y = Me.SL.BL_PT1.Y
                ML1.X = Me.SL.BL_PT2.X : ML1.Y = Me.SL.BL_PT2.Y
            End If

            SL_REF = New SlidingSurface

            SLIPrad = (Me.SL.Rotation * Math.PI / 180.0#)

            ' The stage's stored result is marked as not calculated before the search starts.
            DS.Staging(0).S(MyN).SlopeStabIsCalculated = False

            MyF = 1000000.0#

            MaxIter1 = Me.SL.BL_Ndiv
            MaxIter1 = Math.Max(MaxIter1, 0)


            ' With a user surface there is no search: F is simply the horizontal force of SLL.
            If OptUseCustomSurface = True Then
                F = Me.CustomSurface_HorizontalForce(RefinedSearchAboutMinF, False, c, MyN, DS, tempUserCode, MyB, MySoils, SL, SLPnew, WT, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, SLL, UseSlopeCodeB, y3Dmin, y3Dmax, OptUseEQK, False, False, 0, 0, 0, CalcOption, True, Is3D, Width3D, UseSVE3DLimit, SVE3Dmax, RC, IncludeNailsInRes, P3)
            Else

                IterateCount = -1

                BestNewF = 1000000.0#

                DXbound = ML2.X - ML1.X
                DYbound = ML2.Y - ML1.Y

                Dim XinitialL As Double, XL_TEMP As Double, XDeltaL As Double, XinitialR As Double, XR_TEMP As Double
                Dim XDeltaR As Double
                Dim InitialSurface As SurfaceLine, AutoPassiveSlidingSurface As SurfaceLine, BestsurfaceS As SurfaceLine

                Dim N1 As Integer

                InitialSurface = New SurfaceLine
                AutoPassiveSlidingSurface = New SurfaceLine
                BestsurfaceS = New SurfaceLine

                testvalX = SL.ForceTolerance / 100.0#
                testvalX = Math.Max(testvalX, 0.001)
                N1 = 5
                Dim lowerX As Double
                Dim upperX As Double

                Dim StartTESTXL As Double


                StartTESTXL = 1000.0#

                lowerX = (SL.AUTO_XLmax - SL.AUTO_XLmin) / N1
                upperX = (SL.AUTO_XRmin - SL.AUTO_XRmax) / N1

                If RS_Side <= 0 Then
                    XinitialL = 0.5 * (SL.AUTO_XLmin + SL.AUTO_XLmax)
                    XinitialR = 0.5 * (SL.AUTO_XRmin + SL.AUTO_XRmax)
                Else
                    XinitialL = 0.5 * (SL.AUTO_XLmin + SL.AUTO_XLmax)
                    XinitialR = 0.5 * (SL.AUTO_XRmin + SL.AUTO_XRmax)
                End If

                If SL.AUTO_DXi <= 0 Then
                    SL.AUTO_DXi = 1.0#
                End If

                ' Grid spacing: with RS_Side <= 0 the left range is split in 5 steps and the right
                ' in 4; otherwise 4 and 5, each capped at MyDXstart. Example: AUTO_XLmin = 0 and
                ' AUTO_XLmax = 10 with RS_Side = 0 give XDeltaL = 2, so XL_TEMP takes 10, 8, 6, 4,
                ' 2 and 0.
                If RS_Side <= 0 Then
                    XDeltaL = Math.Abs(SL.AUTO_XLmax - SL.AUTO_XLmin) / 5.0#
                    XDeltaR = Math.Abs(SL.AUTO_XRmax - SL.AUTO_XRmin) / 4.0#
                Else
                    XDeltaL = Math.Min(Math.Abs(SL.AUTO_XLmax - SL.AUTO_XLmin) / 4.0#, Me.MyDXstart)
                    XDeltaR = Math.Min(Math.Abs(SL.AUTO_XRmax - SL.AUTO_XRmin) / 5.0#, Me.MyDXstart)
                End If

                dz = h
                ' A zero range would give a zero Step and a For loop that never ends, so such
                ' steps fall back to 1.
                If XDeltaR <= 0 Then
                    XDeltaR = 1.0#
                End If

                If XDeltaL <= 0 Then
                    XDeltaL = 1.0#
                End If


                ' h holds the lowest force found so far; the huge start value lets the first valid
                ' grid surface be accepted.
                h = 10000000000.0#
                ' Coarse grid: the left end walks down from AUTO_XLmax and the right end walks up
                ' from AUTO_XRmin; each pair builds InitialSurface and returns its force in dz.
                For XL_TEMP = SL.AUTO_XLmax To SL.AUTO_XLmin Step -XDeltaL
                    XinitialL = XL_TEMP
                    For XR_TEMP = SL.AUTO_XRmin To SL.AUTO_XRmax Step XDeltaR

                        XinitialR = XR_TEMP
                        NoErrorPassiveAutoFound = ExamineSlidingSurfaceToExistingAutoPassive(MyN, h, InitialSurface, XinitialL, XinitialR, DS, tempUserCode, DR_Side, MyB, MySoils, SL, Windex, UserSoilCase1, UseCustomLineMode, Xground, Zground, UseSlopeCodeB, y3Dmin, y3Dmax, SLPnew, WT, MLtemp1, MLtemp2, AreaActive, AreaPassive, ExamineOption1, ExaminePoint, ExamineOption2, RefinedSearchAboutMinF, dz, RS_Side, OptUseEQK, CalcOption, Is3D, Width3D, P3)

                        ' Only surfaces that were built without error and lower h are kept; the
                        ' kept surface is copied into AutoPassiveSlidingSurface and shown, and
                        ' display errors are ignored.
                        If dz < h And NoErrorPassiveAutoFound = True Then
                            h = dz
                            Try
                                StartCritFound = True
                                InitialSurface.Copy(InitialSurface, AutoPassiveSlidingSurface)

                                MyMess = "Auto search xl= " & Math.Round(XinitialL, 3) & ", xR= " & Math.Round(XinitialR, 3) & ", FX= " & Math.Round(dz, 3) & DS.ProjectInfo.UnitF & vbNewLine

                                Update_TXTbox(TXT_Up, MyMess)
                                If MyFRM IsNot Nothing Then MyFRM.SetTemporarySurfaceForAutoIteration(Me)

                            Catch ex As Exception

                            End Try
                        End If
                    Next
                Next

                ' When a grid surface was accepted, the result goes to SF and the best grid
                ' surface is copied back into InitialSurface, which the extrapolation step later
                ' uses.
                If StartCritFound = True Then
                    Me.Copy(Me, SF)
                    Me.CopySlices(Me, SF)
                    SLPnew.FSrotExists = True
                    AutoPassiveSlidingSurface.Copy(AutoPassiveSlidingSurface, InitialSurface)
                End If



                ITMAX = SL.AUTO_MaxIter

                ' Nine-entry direction tables; CallNumber is passed with them to the move routine,
                ' and the loop treats CallNumber = 8 as a used-up cycle for the current point.
                DeltaApprox = New Integer(8) {}
                Delta_Passive = New Integer(8) {}


                AUTO_SetDirectionVectors(DeltaApprox, Delta_Passive)

                LastPt = AutoPassiveSlidingSurface.PT.GetUpperBound(0)
                ReDim AllDeltaX(LastPt)
                ReDim AllDeltaY(LastPt)


                ' Each surface point keeps its own X and Y step. The two end points get no Y step,
                ' and DELTAL2 is zeroed for them again in the loop.
                AUTO_PassInitialDeltas(AllDeltaX, AllDeltaY, Me.SL)

                AllDeltaY(0) = 0.0#
                AllDeltaY(LastPt) = 0.0#

                rs_shift = 1

                CallNumber = 0

                FRefSearch = 0.001

                NP1 = InitialSurface.PT.GetUpperBound(0)

                WorstGridF = MyDXtol

                ' With RS_Side = 1 point 0 gets zero steps and sweeps run upward from it; with -1
                ' the last point is fixed and sweeps run downward. For any other value ii stays 0
                ' and rs_shift stays 1.
                If RS_Side = 1 Then

                    ii = -1 : rs_shift = 1
                    AllDeltaX(0) = 0.0# : AllDeltaY(0) = 0.0#

                ElseIf RS_Side = -1 Then
                    ii = NP1 : rs_shift = -1
                    AllDeltaX(ii) = 0.0# : AllDeltaY(ii) = 0.0#
                End If


                iiStart = ii

                CallNumber = 6


                ITMAX = Math.Max(1500, SL.AUTO_MaxIter)


                iCount = 0
                iMax = 10

                OptimizationCount = 0
                rsCount2 = 100
                BestSearchCount = 0
                BestSearchCount2 = 40

                ' Raising a positive grid best by half makes the first evaluation, which goes
                ' straight to JUMP2, count as a gain and reset h. Example: a grid best of 200
                ' gives h = 300, so a first trial of 200 is accepted.
                h = h * 1.5

                FRefSearch = 0.001

                StartTime = Now
                timeLimit = 400


                ' BestPtNum is the end point the sweep skips: 0 for positive RS_Side, NP1
                ' otherwise.
                BestPtNum = 0
                If RS_Side <= 0 Then
                    BestPtNum = NP1
                End If


                For IterateCount = 0 To ITMAX

                    Try
                        NoErrorPassiveAutoFound = False

                        If IterateCount <= 0 Then GoTo JUMP2

                        ' Past iteration 100, a best force at or below zero ends the search with F
                        ' = 0.
                        If IterateCount > rsCount2 And h <= 0.0# Then
                            F = 0.0#
                            Exit For
                        End If

JUMP0:
                        ' Move to the next point, clamped to 0..NP1. If this lands on the skipped
                        ' end point, ii moves to point 1 or wraps to 0.
                        ii = ii + rs_shift
                        ii = Math.Max(ii, 0)
                        ii = Math.Min(ii, NP1)

                        If ii = BestPtNum Then
                            If ii = 0 Then
                                ii = ii + 1
                            Else
                                ii = 0
                            End If
                        End If

                        ' Step lengths for this point come from its stored steps through
                        ' AUTO_ReturnNormalDelta, and end points may move only horizontally.
                        DELTAL1 = System.Math.Abs(AUTO_ReturnNormalDelta(AllDeltaX(ii)))
                        DELTAL2 = System.Math.Abs(AUTO_ReturnNormalDelta(AllDeltaY(ii)))

                        If ii = 0 Or ii = LastPt Then
                            DELTAL2 = 0.0#
                        End If
                        'Keep the position of the current crit Surface before any moves
                        ReturnCriticalPointDZ = AutoPassiveSlidingSurface.PT(ii)

JUMP1:
                        NewMove = False

                        ' Moves point ii with the current step lengths and direction index, then
                        ' checks the moved surface against the ground line.
                        AUTO_MovePointsFollowSurface(AutoPassiveSlidingSurface, DS, MyN, ii, DELTAL1, DELTAL2, SL, DeltaApprox, Delta_Passive, CallNumber, NewMove, Xground, Zground, ReturnCriticalPointDZ, RefinedSearchAboutMinF, PTbase.Y, UseRefined, PTbase.Y)
                        ExamineSurfaceInteresections(AutoPassiveSlidingSurface, Xground, Zground, NP1, AllDeltaX, AllDeltaY, RS_Side, ii)

                        ' While NewMove comes back True, the same point is retried until
                        ' CallNumber reaches 8. After that the sweep goes to the next point, but
                        ' at the last point of a sweep the iteration ends without an evaluation.
                        If NewMove = True Then
                            If CallNumber < 8 Then GoTo JUMP1

                            Select Case DR_Side
                                Case -1
                                    If ii = NP1 Then Continue For
                                Case 1
                                    If ii = 0 Then Continue For
                            End Select

                            GoTo JUMP0
                        End If

JUMP2:
                        ' TrialF is the horizontal force of the surface with the moved point.
                        TrialF = Me.CustomSurface_HorizontalForce(RefinedSearchAboutMinF, False, c, MyN, DS, tempUserCode, MyB, MySoils, SL, SLPnew, WT, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, AutoPassiveSlidingSurface, UseSlopeCodeB, y3Dmin, y3Dmax, OptUseEQK, False, False, 0, 0, 0, CalcOption, True, Is3D, Width3D, UseSVE3DLimit, SVE3Dmax, RC, IncludeNailsInRes, P3)


                        ' BestSearchCount counts failed trials and is never reset. Once it reaches
                        ' 40, the next evaluation ends the search with F = h, and that last trial
                        ' is not compared.
                        If BestSearchCount >= BestSearchCount2 Then
                            F = h
                            Me.SlopeStabIsCalculated = True
                            Exit For
                        End If

                        ' Gain branch: WorstF is the drop in force, used below as a relative
                        ' change.
                        If TrialF < h Then
                            WorstF = Math.Abs(TrialF - h)
                            MyMess = "Stage " & MyN & ": passive wedge search => " & Math.Round(TrialF, 4) & DS.ProjectInfo.UnitF & vbNewLine

                            LastSlice = Me.Slices.GetUpperBound(0)
                            Calc_Message = MyMess
                            Try
                                If Math.Round(TrialF, 4) < Math.Round(h, 4) And OptRefreshForm = True Then

                                    ' The text box is cleared once more than iMax (10) messages
                                    ' have been written. The form is redrawn only when
                                    ' TimeFromStartExceedsLimit reports that timeLimit has passed
                                    ' since StartTime.
                                    iCount = iCount + 1
                                    If iCount > iMax Then

                                        If TXT_Up IsNot Nothing Then TXT_Up.Text = ""
                                        iCount = 0

                                    End If

                                    Update_TXTbox(TXT_Up, MyMess)

                                    If MyFRM IsNot Nothing Then
                                        MyFRM.SetTemporarySurfaceForAutoIteration(Me)
                                        If TimeFromStartExceedsLimit(StartTime, timeLimit) = True Then
                                            MyFRM.Refresh()
                                        End If
                                    End If

                                End If
                            Catch ex As Exception
                            End Try

                            ' Inside this branch h >= TrialF always holds, so the current result
                            ' is always copied to SF.
                            F = h
                            If h >= TrialF Then
                                Me.Copy(Me, SF)
                                Me.CopySlices(Me, SF)
                                SF.DR_Side = DR_Side
                            End If

                            ' The first evaluation only sets the reference force and skips the
                            ' convergence test.
                            If IterateCount = 0 Then h = TrialF : Continue For

                            ' Relative gain, for example h = 100 and TrialF = 99.95 give 0.0005,
                            ' below FRefSearch = 0.001. When h is not positive, the previous
                            ' RefSearchCrit is kept.
                            If h > 0.0# Then
                                RefSearchCrit = Math.Abs(WorstF / h)
                            End If

                            F = TrialF

                            ' Converged only when the relative gain is small, the force is
                            ' positive and AUTO_DXiCheckTolerance passes for the point steps
                            ' against WorstGridF (MyDXtol).
                            If RefSearchCrit <= FRefSearch And F > 0.0# Then
                                If AUTO_DXiCheckTolerance(AllDeltaX, AllDeltaY, WorstGridF) = True Then

                                    NoErrorPassiveAutoFound = True
                                    F = TrialF
                                    Me.Copy(Me, SF)
                                    Me.CopySlices(Me, SF)
                                    Me.SlopeStabIsCalculated = True

                                    'define the FS point
                                    baseTolerance = 10.0#
                                    If DS.ProjectInfo.UnitSystem > 1 Then
                                        baseTolerance = 3.0#
                                    End If


                                    ' SLPcrit is placed a quarter of the surface length in from
                                    ' the fixed end and raised above the higher of the two end top
                                    ' levels. Example: Xs1 = 0 and Xs2 = 20 give X = 15 for -1 and
                                    ' X = 5 for 1, with Y 10 above (3 when UnitSystem > 1). Other
                                    ' RS_Side values leave SLPcrit unchanged.
                                    Select Case RS_Side

                                        Case -1
                                            DS.Staging(0).S(MyN).SLPcrit.X = Me.Slices(Me.Slices.GetUpperBound(0)).Xs2 - 0.25 * (Me.Slices(Me.Slices.GetUpperBound(0)).Xs2 - Me.Slices(0).Xs1)
                                            DS.Staging(0).S(MyN).SLPcrit.Y = Math.Max(Me.Slices(Me.Slices.GetUpperBound(0)).ZT2, Me.Slices(0).ZT1) + baseTolerance

                                        Case 1
                                            DS.Staging(0).S(MyN).SLPcrit.X = Me.Slices(0).Xs1 + 0.25 * (Me.Slices(Me.Slices.GetUpperBound(0)).Xs2 - Me.Slices(0).Xs1)
                                            DS.Staging(0).S(MyN).SLPcrit.Y = Math.Max(Me.Slices(Me.Slices.GetUpperBound(0)).ZT2, Me.Slices(0).ZT1) + baseTolerance
                                    End Select


                                    If MyFRM IsNot Nothing Then MyFRM.Refresh()

                                    Exit For
                                End If
                            End If

                            ' After a gain, the point's step grows by the distance the point
                            ' moved, but only while the step is above WorstGridF. Example: a step
                            ' of 0.5 and an X move of 0.3 give 0.8.
                            If AllDeltaX(ii) > WorstGridF Then
                                AllDeltaX(ii) += Math.Abs(AutoPassiveSlidingSurface.PT(ii).X - ReturnCriticalPointDZ.X)
                            End If

                            If AllDeltaY(ii) > WorstGridF Then
                                AllDeltaY(ii) += Math.Abs(AutoPassiveSlidingSurface.PT(ii).Y - ReturnCriticalPointDZ.Y)
                            End If

                            ' The direction cycle restarts. At the end of a sweep ii wraps, so
                            ' JUMP0 starts again next to the fixed end.
                            CallNumber = 0

                            Select Case RS_Side
                                Case -1
                                    If ii = 0 Then ii = LastPt
                                Case 1
                                    If ii = LastPt Then ii = 0
                            End Select

                            h = TrialF
                            Continue For
                        End If

                        ' Reached only when the trial did not lower h.
                        BestSearchCount = BestSearchCount + 1

                        If IterateCount = 0 Then Continue For

                        'restore the point that was moved
                        AutoPassiveSlidingSurface.PT(ii) = ReturnCriticalPointDZ

                        'half the progress step by 0.5
                        If CallNumber = 8 Then
                            ' Steps shrink only after every direction failed for this point; for
                            ' example 0.8 becomes 0.4.
                            AllDeltaX(ii) = AllDeltaX(ii) * 0.5
                            AllDeltaY(ii) = AllDeltaY(ii) * 0.5
                        End If


                        ' When the failed point ends a sweep, ii goes back to iiStart and an
                        ' extrapolated surface is tried. At any other point, the next iteration
                        ' continues the sweep from JUMP0. With CallNumber below 8, the same point
                        ' is retried from JUMP1 with the next direction.
                        If CallNumber = 8 Then

                            OptimizationCount += 1
                            SwitchAdjustment = False

                            Select Case RS_Side
                                Case -1
                                    If ii = 0 Then
                                        ii = iiStart
                                        SwitchAdjustment = True
                                    End If
                                Case 1
                                    If ii = NP1 Then
                                        ii = iiStart
                                        SwitchAdjustment = True
                                    End If
                            End Select

                            ' At the end of a sweep, the routine tries an extrapolated surface. It
                            ' is kept only if its force is below the best force h, and the
                            ' sweep then restarts at iiStart.
                            If SwitchAdjustment = True Then
                                If AUTO_ExtrapolateSurface(InitialSurface, AutoPassiveSlidingSurface, BestsurfaceS, Xground, Zground) = True Then

                                    BestF = Me.CustomSurface_HorizontalForce(RefinedSearchAboutMinF, False, c, MyN, DS, tempUserCode, MyB, MySoils, SL, SLPnew, WT, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, BestsurfaceS, UseSlopeCodeB, y3Dmin, y3Dmax, OptUseEQK, False, False, 0, 0, 0, CalcOption, True, Is3D, Width3D, UseSVE3DLimit, SVE3Dmax, RC, IncludeNailsInRes, P3)

                                    If BestF < h Then

                                        h = BestF
                                        Me.Copy(Me, SF)
                                        Me.CopySlices(Me, SF)
                                        SF.DR_Side = DR_Side

                                        BestsurfaceS.Copy(BestsurfaceS, AutoPassiveSlidingSurface)
                                    End If
                                End If

                                'resets the surface back to the initial surface
                                AutoPassiveSlidingSurface.Copy(AutoPassiveSlidingSurface, InitialSurface)
                            End If

                            ' Cleared so the next point starts its direction cycle from the
                            ' beginning.
                            CallNumber = 0
                        Else
                            GoTo JUMP1
                        End If

                    Catch ex As Exception
                        ' An error in a trial is dropped, and the loop goes on with h and SF from
                        ' the last accepted surface.
                        NoErrorPassiveAutoFound = NoErrorPassiveAutoFound
                    End Try

                Next

            End If

            ' FX gets one of these: the user surface force, the converged force, the best force h,
            ' zero, or the F last assigned when the iteration limit ran out.
            FX = F
            Me.ThrustIsCalculated = True

        End Sub

        ''' <summary>
        ''' Replaces S with a new SurfaceLine loaded with the stage ground profile, then returns
        ''' what GenerateReasonableTrialSurface gives for the XL to XR span. Any error jumps to
        ''' EXITSUB, where the result is False unless it was already set.
        ''' </summary>
        Public Function GenerateReasonableTrialCustomSurface(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef XL As Double, ByRef XR As Double, ByRef S As SurfaceLine, ByRef nP As Integer, ByRef My_Side As Integer, ByRef tempUserCode As General_SoilCode, ByRef MyB As Boring, ByRef MySoils() As Soil, ByRef SLS As SlopeSearch, ByRef OptAllowTensionCrack As Boolean, ByRef P3 As Project3D_Deep) As Boolean
            Dim Xtemp() As Double, Ztemp() As Double
            On Error GoTo exitSub
            GenerateReasonableTrialCustomSurface = False
            S = New SurfaceLine
            S.SetGroundSurfaceArray(MyN, DS, Xtemp, Ztemp, True)
            GenerateReasonableTrialCustomSurface = GenerateReasonableTrialSurface(MyN, DS, XL, XR, S, nP, My_Side, tempUserCode, MyB, MySoils, SLS, OptAllowTensionCrack, P3)
EXITSUB:
        End Function


    End Class
End Module
