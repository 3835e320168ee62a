' Searches for the slip surface that gives the largest horizontal thrust for one design stage, and
' stores that surface, its slices and the thrust in this object and in SF. With a user-defined
' surface it only evaluates that surface. Otherwise it seeds a critical surface from trial
' end-point pairs, falling back to a soil-only stability ranking when no trial gives a positive
' force. It then refines the end points on a grid and moves the surface points one at a time,
' keeping a move only if CustomSurface_HorizontalForce rises. Search limits come from the SL
' member; CriticalCutLine holds the best surface and cutLineK is the working copy the examine and
' extrapolate helpers use.
Option Strict Off
Option Explicit On
Imports System.Math
Partial Module MOD_SlopeActivePassive
    Partial Public Class CriticalFailureSearch
        Inherits MOD_SlopeStabl.SlidingSurface

        ''' <summary>
        ''' A positive DR_Side sets DirRight and any other value sets DirLeft, but the point sweep
        ''' later handles only -1 and 1. Search limits are read from the SL member rather than from
        ''' a parameter. SLL is used only when OptUseCustomSurface is set. The result lands in
        ''' Me.FX, Me.FXnoEQ and Me.FX_EQ and in SF.
        ''' </summary>
        Public Sub AnalyzeActiveSurfaceAutoIterationFull(ByRef MyN As Integer, ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef DR_Side As Integer, ByRef MyB As MOD_BoringClass.Boring, ByRef MySoils() As MODsoils.Soil, ByRef Windex As Integer, ByRef SF As MOD_SlopeStabl.SlidingSurface, ByRef TXT_Up As System.Windows.Forms.TextBox, ByRef UserSoilCase1 As Integer, ByRef UseCustomLineMode As Boolean, ByRef Xground() As Double, ByRef Zground() As Double, ByRef UseSlopeCodeB As Boolean, ByRef y3Dmin As Double, ByRef y3Dmax As Double, ByRef MyFRM As FormMainNew, ByRef OptAllowTensionCrack As Boolean, ByRef OptRefreshForm As Boolean, ByRef OptUseEQK As Boolean, ByRef OptUseCustomSurface As Boolean, ByRef SLL As ModBorings.SurfaceLine, ByRef MyScratch As MOD_ScratchWriter.ScratchWriter, ByRef OptRecordScratch As Boolean, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            'This routine will vary various coordinates of failure surfaces, to find the
            'maximum force.
            Dim DirRight As Boolean
            Dim DirLeft As Boolean
            Dim FailedForce As Double
            Dim FSr As Double
            Dim F1 As Boolean
            Dim RC_Exists As Boolean
            Dim L1PT As ModMain.DPoint
            Dim L2pt As ModMain.DPoint
            Dim R1pt As ModMain.DPoint
            Dim bAutoAllowSliverSlices As Boolean
            Dim SLP As MOD_SlopeStabl.SlopePoint
            Dim add2nditeration As Boolean
            Dim ImprovedSurface As Boolean
            Dim istart As Integer
            Dim movePrimToX As Double
            Dim moveSecToX As Double
            Dim iFmin As Double
            Dim InitialDelta As ModMain.DPoint

            TypeDescribe = "Automatic-MonteCarlo search"
            Dim AllowTensionCrack As Boolean = True
            Dim VEz As Double = 0.0  'do NOT Use Verticle earthquake force in RAE Method
            If DR_Side > 0 Then
                DirRight = True
            Else
                DirLeft = True
            End If
            ' RC_Factor is the complement of the RC_Side member, e.g. RC_Side 0.25 gives 0.75, and
            ' it is passed unchanged to every CustomSurface_HorizontalForce call below.
            Dim RC_Factor As Double = 1.0 - RC_Side
            Dim UseAutoWaterSlivers As Boolean = True
            Dim iCount As Integer = 0
            Dim counterMax As Integer = 10
            Dim MaxAllow As Double = 0.0
            Dim maxF As Double = 0.0
            Dim Ax As Double
            Dim ldir As Integer
            Dim NofSlices As Integer
            Dim iX As Integer
            Dim iY As Integer
            Dim NofPoints As Integer
            Dim s As String
            Dim xX As Double
            Dim xR As Double
            Dim yT As Double
            Dim yB As Double
            Dim DL As Double

            Dim CutLine As ModBorings.SurfaceLine
            CutLine = New ModBorings.SurfaceLine
            Dim MaxiF As Double = 1000000.0
            Dim miniF As Double = 1000000.0
            Dim XDIV As Double
            Dim YDIV As Double
            Dim ACT_Y As Double = SL.A_act
            Dim PAS_Y As Double = SL.A_pas
            Me.DR_Side = DR_Side
            iX = 0
            iY = 0
            NofPoints = SL.nR
            xX = SL.Xc
            xR = xX + SL.DXX
            yT = SL.Yc
            yB = yT + SL.DZZ

            XDIV = (xR - xX) / SL.nX
            YDIV = (yB - yT) / SL.nY
            iX = 0
            iY = 0

            Dim CtrLinePt1 As ModMain.DPoint
            Dim CtrLinePt2 As ModMain.DPoint

            'Set baseline extreme points
            CtrLinePt1.X = SL.BL_PT1.X
            CtrLinePt1.Y = SL.BL_PT1.Y
            CtrLinePt2.X = SL.BL_PT2.X
            CtrLinePt2.Y = SL.BL_PT2.Y
            ' The baseline end points are ordered so that CtrLinePt1 has the smaller X; e.g.
            ' BL_PT1.X 30 and BL_PT2.X 10 are swapped.
            If SL.BL_PT2.X < SL.BL_PT1.X Then
                CtrLinePt2.X = SL.BL_PT1.X
                CtrLinePt2.Y = SL.BL_PT1.Y
                CtrLinePt1.X = SL.BL_PT2.X
                CtrLinePt1.Y = SL.BL_PT2.Y
            End If
            Dim BLAngle As Double = SL.Rotation * Math.PI / 180.0

            ' The stage's stability flag is cleared before searching; the search path sets it
            ' again on Me only when it stores a converged or streak-ended surface.
            DS.Staging(0).S(MyN).SlopeStabIsCalculated = False
            MaxiF = 1000000.0
            NofPoints = SL.BL_Ndiv
            NofPoints = Max(NofPoints, 0)
            Dim maxIterations As Integer
            Dim IterNum As Integer = -1
            miniF = 1000000.0

            Dim deltax As Double
            Dim deltay As Double
            deltax = CtrLinePt2.X - CtrLinePt1.X
            deltay = CtrLinePt2.Y - CtrLinePt1.Y

            Dim cutLineK As New ModBorings.SurfaceLine
            Dim CriticalCutLine As New ModBorings.SurfaceLine
            Dim CutLineP As New ModBorings.SurfaceLine

            Dim dXl As Double
            Dim dXr As Double
            Dim iTol As Double = SL.ForceTolerance / 100.0
            iTol = Max(iTol, 0.001)
            Dim DiterCount As Integer = 8
            Dim DXmodL As Double
            Dim DxmodR As Double
            Dim FoSr As Double
            Dim SLPlast As Double = 1000.0

            ' Step sizes for the linear seeding: DXmodL walks dXl from AUTO_XLmin toward
            ' AUTO_XLmax and DxmodR walks dXr from AUTO_XRmax toward AUTO_XRmin in DiterCount (8)
            ' equal steps; e.g. a left range of 0 to 16 gives 2 per step.
            DXmodL = (SL.AUTO_XLmax - SL.AUTO_XLmin) / DiterCount
            DxmodR = (SL.AUTO_XRmin - SL.AUTO_XRmax) / DiterCount
            ' Both branches start dXl and dXr at the midpoints of their ranges; the seeding loops
            ' overwrite them before they are used.
            If DR_Side > 0 Then
                dXl = 0.5 * (SL.AUTO_XLmin + SL.AUTO_XLmax)
                dXr = 0.5 * (SL.AUTO_XRmin + SL.AUTO_XRmax)
            Else
                dXl = 0.5 * (SL.AUTO_XLmin + SL.AUTO_XLmax)
                dXr = 0.5 * (SL.AUTO_XRmin + SL.AUTO_XRmax)
            End If

            Dim mydir As Integer
            Dim d As Double
            Dim L As Double
            Dim DxL_Start As Double
            Dim DxR_Start As Double
            Dim LastFoS As Double
            Dim NofX As Integer
            Dim NofPointsK As Integer
            Dim BracketIndex As Integer
            Dim NextPointBLrev As Integer
            Dim StepNumber As Integer
            Dim Precrit As Boolean
            Dim DampingFactor As Double
            Dim DampFactor As Double
            Dim forceTolerance As Double
            Dim notsuccess As Boolean
            Dim SuccessStreak As Integer
            Dim RequiredSuccessStreak As Integer
            Dim IterStepCount As Integer
            Dim ForceTotalDamping As Integer
            Dim repeatBracketSearchCount As Integer
            Dim PreviousTime As Date

            ' With a user-defined surface no search is done: the thrust of SLL is computed once,
            ' becomes MaxAllow and goes straight to FX at the end.
            If OptUseCustomSurface Then
                MaxAllow = CustomSurface_HorizontalForce(DirRight, True, VEz, MyN, DS, tempUserCode, MyB, MySoils, SL, SLP, FSr, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, SLL, UseSlopeCodeB, y3Dmin, y3Dmax, OptUseEQK, False, False, 0.0, 0.0, 0.0, AllowTensionCrack, True, Is3D, Width3D, UseSVE3DLimit, SVE3Dmax, RC_Factor, IncludeNailsInRes, P3)
            Else
                ' trialdBL starts at -1000, so bestTrialForce does too; a trial only counts if its
                ' force is both above the best so far and positive.
                Dim trialdBL As Double = -1000
                Dim bestTrialForce As Double = trialdBL
                Dim baseLineSTart As New ModBorings.SurfaceLine

                ' Seeding tries end-point pairs; for each pair both a custom trial surface and a
                ' wedge surface are built and scored by horizontal force, the highest positive
                ' force is copied into CriticalCutLine, and add2nditeration records that one was
                ' found.
                Select Case InitialIncrementType
                    Case 0  'incremental mode, each subsequent point is one search-size farther
                        ' DiterCount+1 = 9 pairs: at ldir 0 the ends are AUTO_XLmin and
                        ' AUTO_XRmax, at ldir 8 they are AUTO_XLmax and AUTO_XRmin.
                        For ldir = 0 To DiterCount
                            dXl = SL.AUTO_XLmin + (DXmodL * ldir)
                            dXr = SL.AUTO_XRmax + DxmodR * ldir
                            F1 = GenerateReasonableTrialCustomSurface(MyN, DS, dXl, dXr, cutLineK, SL.AUTO_nP, DR_Side, tempUserCode, MyB, MySoils, SL, OptAllowTensionCrack, P3)
                            ' A failed custom-surface build ends the whole analysis: the message
                            ' goes to Calc_Message and the text box, and FX and ThrustIsCalculated
                            ' are left as they were.
                            If Not F1 Then
                                s = "Stage " + CStr(MyN) + ": Slip surface K => Automatic failure surface initial surface generation failed. Aborting calculations." + vbNewLine
                                Calc_Message = s
                                miniF = FailedForce
                                Update_TXTbox(TXT_Up, s)
                                Exit Sub
                            End If
                            trialdBL = CustomSurface_HorizontalForce(DirRight, True, VEz, MyN, DS, tempUserCode, MyB, MySoils, SL, SLP, FSr, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, cutLineK, UseSlopeCodeB, y3Dmin, y3Dmax, OptUseEQK, False, False, 0.0, 0.0, 0.0, AllowTensionCrack, True, Is3D, Width3D, UseSVE3DLimit, SVE3Dmax, RC_Factor, IncludeNailsInRes, P3)
                            If trialdBL > bestTrialForce And trialdBL > 0.0 Then
                                'find the most favorable initial surface
                                cutLineK.Copy(cutLineK, CriticalCutLine)
                                bestTrialForce = trialdBL
                                add2nditeration = True
                            End If
                            ' The wedge surface is optional; if it cannot be built, the pair is
                            ' still scored through its custom surface alone.
                            If GenerateReasonableTrialSurfaceWedge(MyN, DS, dXl, dXr, baseLineSTart, SL.AUTO_nP, DR_Side, tempUserCode, MyB, MySoils, SL, OptAllowTensionCrack, P3) Then
                                trialdBL = CustomSurface_HorizontalForce(DirRight, True, VEz, MyN, DS, tempUserCode, MyB, MySoils, SL, SLP, FSr, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, baseLineSTart, UseSlopeCodeB, y3Dmin, y3Dmax, OptUseEQK, False, False, 0.0, 0.0, 0.0, AllowTensionCrack, True, Is3D, Width3D, UseSVE3DLimit, SVE3Dmax, RC_Factor, IncludeNailsInRes, P3)
                                If trialdBL > bestTrialForce And trialdBL > 0.0 Then
                                    'find the most favorable initial surface
                                    cutLineK.Copy(baseLineSTart, CriticalCutLine)
                                    bestTrialForce = trialdBL
                                    add2nditeration = True
                                End If
                            End If
                        Next ldir

                    Case 1  'exponential incremental mode, each subsequent point is an exponential increment farther
                        Dim XdirL As New List(Of Double), XdirR As New List(Of Double)
                        Dim exFLD As Double
                        Dim DL1 As Double
                        Dim DR1 As Double
                        ' exFLD comes from ExponentialSegmentFactorLength and sets the first step
                        ' as a fraction of the range; for DR_Side > 0 only dXr moves, starting at
                        ' AUTO_XRmin, while dXl stays at AUTO_XLmin.
                        exFLD = ExponentialSegmentFactorLength(DiterCount, StepIncrement)
                        If DR_Side > 0 Then
                            DR1 = exFLD * (SL.AUTO_XRmax - SL.AUTO_XRmin)
                            DL = DR1
                            XdirL.Add(SL.AUTO_XLmin)
                            XdirR.Add(SL.AUTO_XRmin)
                            For ldir = 1 To DiterCount
                                ' Step k has length DR1 * StepIncrement^(k-1) and is added to the
                                ' previous dXr; e.g. DR1 1 and StepIncrement 2 place dXr at
                                ' AUTO_XRmin + 0, 1, 3, 7, 15 and so on.
                                DL = DR1 * StepIncrement ^ (ldir - 1)
                                XdirR.Add(XdirR.Item(ldir - 1) + DL)
                                XdirL.Add(SL.AUTO_XLmin)
                            Next ldir
                        Else
                            ' Mirrored for the other side: dXl starts at AUTO_XLmax and moves down
                            ' by DL1 * StepIncrement^(k-1), while dXr stays at AUTO_XRmax.
                            DL1 = exFLD * (SL.AUTO_XLmax - SL.AUTO_XLmin)
                            DL = DL1
                            XdirL.Add(SL.AUTO_XLmax)
                            XdirR.Add(SL.AUTO_XRmax)
                            For ldir = 1 To DiterCount
                                DL = DL1 * StepIncrement ^ (ldir - 1)
                                XdirL.Add(XdirL.Item(ldir - 1) - DL)
                                XdirR.Add(SL.AUTO_XRmax)
                            Next ldir
                        End If
                        ' Each listed pair is built, scored and compared exactly as in the linear
                        ' mode, with the same abort on a failed build.
                        For ldir = 0 To XdirL.Count - 1
                            dXl = XdirL.Item(ldir)
                            dXr = XdirR.Item(ldir)
                            F1 = GenerateReasonableTrialCustomSurface(MyN, DS, dXl, dXr, cutLineK, SL.AUTO_nP, DR_Side, tempUserCode, MyB, MySoils, SL, OptAllowTensionCrack, P3)
                            If Not F1 Then
                                s = "Stage " + CStr(MyN) + ": Slip surface K => Automatic failure surface initial surface generation failed. Aborting calculations." + vbNewLine
                                Calc_Message = s
                                miniF = FailedForce
                                Update_TXTbox(TXT_Up, s)
                                Exit Sub
                            End If
                            trialdBL = CustomSurface_HorizontalForce(DirRight, True, VEz, MyN, DS, tempUserCode, MyB, MySoils, SL, SLP, FSr, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, cutLineK, UseSlopeCodeB, y3Dmin, y3Dmax, OptUseEQK, False, False, 0.0, 0.0, 0.0, AllowTensionCrack, True, Is3D, Width3D, UseSVE3DLimit, SVE3Dmax, RC_Factor, IncludeNailsInRes, P3)
                            If trialdBL > bestTrialForce And trialdBL > 0.0 Then
                                'find the most favorable initial surface
                                cutLineK.Copy(cutLineK, CriticalCutLine)
                                bestTrialForce = trialdBL
                                add2nditeration = True
                            End If
                            If GenerateReasonableTrialSurfaceWedge(MyN, DS, dXl, dXr, baseLineSTart, SL.AUTO_nP, DR_Side, tempUserCode, MyB, MySoils, SL, OptAllowTensionCrack, P3) Then
                                trialdBL = CustomSurface_HorizontalForce(DirRight, True, VEz, MyN, DS, tempUserCode, MyB, MySoils, SL, SLP, FSr, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, baseLineSTart, UseSlopeCodeB, y3Dmin, y3Dmax, OptUseEQK, False, False, 0.0, 0.0, 0.0, AllowTensionCrack, True, Is3D, Width3D, UseSVE3DLimit, SVE3Dmax, RC_Factor, IncludeNailsInRes, P3)
                                If trialdBL > bestTrialForce And trialdBL > 0.0 Then
                                    'find the most favorable initial surface
                                    cutLineK.Copy(baseLineSTart, CriticalCutLine)
                                    bestTrialForce = trialdBL
                                    add2nditeration = True
                                End If
                            End If
                        Next ldir
                End Select

                ' When no trial gave a positive thrust, the linear pairs are ranked instead by the
                ' FSrot value from a soil-only stability run; the lowest value below the starting
                ' 1000 in SLPlast wins.
                If Not add2nditeration Then
                    'no reasonable surface was found, try the soil-only stability cases
                    For ldir = 0 To DiterCount
                        dXl = SL.AUTO_XLmin + (DXmodL * ldir)
                        dXr = SL.AUTO_XRmax + DxmodR * ldir
                        F1 = GenerateReasonableTrialCustomSurface(MyN, DS, dXl, dXr, cutLineK, SL.AUTO_nP, DR_Side, tempUserCode, MyB, MySoils, SL, OptAllowTensionCrack, P3)
                        If Not F1 Then
                            s = "Stage " + CStr(MyN) + ": Slip surface K => Automatic failure surface initial surface generation failed. Aborting calculations." + vbNewLine
                            Calc_Message = s
                            miniF = FailedForce
                            Update_TXTbox(TXT_Up, s)
                            Exit Sub
                        End If

                        ' An exception in the soil-only run clears FSrotExists, so that pair is
                        ' skipped rather than ending the loop.
                        Try
                            AnalyzeSlopeStabilityCaseSoilOnly(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, SLP, FSr, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, cutLineK, UseSlopeCodeB, y3Dmin, y3Dmax, True, False, 0.0, 0.0, 0.0, 0.0, MyScratch, OptRecordScratch, P3)
                        Catch ex As Exception
                            FSrotExists = False
                        End Try
                        If FSrotExists Then
                            If FSrot < SLPlast Then
                                SLPlast = FSrot
                                cutLineK.Copy(cutLineK, CriticalCutLine)
                                add2nditeration = True
                            End If
                        End If
                    Next ldir
                Else
                    ' cutLineK is synced to the best seeded surface so the helpers below start
                    ' from it.
                    CriticalCutLine.Copy(CriticalCutLine, cutLineK)
                End If
                ' Neither ranking found a usable surface; the routine returns without setting FX
                ' or ThrustIsCalculated.
                If Not add2nditeration Then Exit Sub

                ' DR_Side is saved in mydir and put back after the soil-only run, so any change
                ' that run makes does not reach the search below. Its FSrot is kept in FoSr and
                ' SLPlast, and Ax becomes the thrust of the critical surface, the baseline every
                ' later trial must beat.
                mydir = DR_Side
                AnalyzeSlopeStabilityCaseSoilOnly(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, SLP, FSr, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, CriticalCutLine, UseSlopeCodeB, y3Dmin, y3Dmax, True, False, 0.0, 0.0, 0.0, 0.0, MyScratch, OptRecordScratch, P3)
                DR_Side = mydir
                FoSr = FSrot
                SLPlast = FoSr
                Ax = CustomSurface_HorizontalForce(DirRight, True, VEz, MyN, DS, tempUserCode, MyB, MySoils, SL, SLP, FSr, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, CriticalCutLine, UseSlopeCodeB, y3Dmin, y3Dmax, OptUseEQK, False, False, 0.0, 0.0, 0.0, AllowTensionCrack, True, Is3D, Width3D, UseSVE3DLimit, SVE3Dmax, RC_Factor, IncludeNailsInRes, P3)

                'Setup grid steps for the scan of the sliding wedge end points
                If SL.AUTO_DXi <= 0.0 Then SL.AUTO_DXi = 1.0
                ' Grid steps for the end-point scan: for DR_Side > 0, a quarter of the left range
                ' and a fifth of the right range, each capped by MyDXstart; otherwise the reverse
                ' split with no cap. E.g. AUTO_XLmin 2, AUTO_XLmax 10 and MyDXstart 5 give a step
                ' of 2, so L takes 10, 8, 6, 4, 2.
                If DR_Side > 0 Then
                    DxL_Start = Min((Abs(SL.AUTO_XLmax - SL.AUTO_XLmin)) / 4, MyDXstart)
                    DxR_Start = Min((Abs(SL.AUTO_XRmax - SL.AUTO_XRmin)) / 5, MyDXstart)
                Else
                    DxL_Start = (Abs(SL.AUTO_XLmax - SL.AUTO_XLmin)) / 5
                    DxR_Start = (Abs(SL.AUTO_XRmax - SL.AUTO_XRmin)) / 4
                End If
                LastFoS = Ax

                ' A zero step, from equal range limits, is replaced by 1 because the For loops
                ' below would not advance with it.
                If DxR_Start <= 0.0 Then DxR_Start = 1.0
                If DxL_Start <= 0.0 Then DxL_Start = 1.0
                ' Every pairing of a left end (from AUTO_XLmax down) with a right end (from
                ' AUTO_XRmin up) is tried, skipping any end that SurfacePointIsWithinActiveWall
                ' reports with a non-negative result.
                For L = SL.AUTO_XLmax To SL.AUTO_XLmin Step -DxL_Start
                    dXl = L
                    For d = SL.AUTO_XRmin To SL.AUTO_XRmax Step DxR_Start
                        dXr = d
                        If SurfacePointIsWithinActiveWall(dXl, MyN, DS) < 0 And SurfacePointIsWithinActiveWall(dXr, MyN, DS) < 0 Then
                            ' The examine call fills LastFoS with the trial's thrust. The trial is
                            ' taken only when F1 reports success and that thrust beats Ax;
                            ' cutLineK is then copied into CriticalCutLine and the temporary
                            ' surface is shown on the form.
                            F1 = ExamineSlidingSurfaceToExistingAutoActive(MyN, Ax, cutLineK, dXl, dXr, DS, tempUserCode, DR_Side, MyB, MySoils, SL, Windex, UserSoilCase1, UseCustomLineMode, Xground, Zground, UseSlopeCodeB, y3Dmin, y3Dmax, SLP, FSr, L1PT, L2pt, ACT_Y, PAS_Y, RC_Exists, R1pt, bAutoAllowSliverSlices, DirRight, LastFoS, OptUseEQK, UseAutoWaterSlivers, AllowTensionCrack, Is3D, Width3D, P3)
                            If LastFoS > Ax And F1 Then
                                Ax = LastFoS
                                ' Display errors are swallowed so a UI failure cannot stop the
                                ' search.
                                Try
                                    ImprovedSurface = True
                                    cutLineK.Copy(cutLineK, CriticalCutLine)
                                    iCount = iCount + 1
                                    ' After counterMax+1 (11) logged lines the text box is
                                    ' cleared, which keeps the log short.
                                    If iCount > counterMax Then
                                        If Not TXT_Up Is Nothing Then TXT_Up.Text = ""
                                        iCount = 0
                                    End If
                                    s = "Auto search xl= " + CStr(Math.Round(dXl, 3)) + ", xR= " + CStr(Math.Round(dXr, 3)) + ", FX= " + CStr(Math.Round(LastFoS, 3)) + DS.ProjectInfo.UnitF + vbNewLine
                                    Update_TXTbox(TXT_Up, s)
                                    If Not MyFRM Is Nothing Then
                                        MyFRM.SetTemporarySurfaceForAutoIteration(Me)
                                    End If
                                Catch ex As Exception
                                End Try
                            End If
                        End If
                    Next d
                Next L

                ' After the grid scan, the improved surface and its slices are copied from Me into
                ' SF, and cutLineK is reset to the critical line so the point search starts from
                ' it.
                If ImprovedSurface Then
                    Me.Copy(Me, SF)
                    Me.CopySlices(Me, SF)
                    SLP.FSrotExists = True
                    CriticalCutLine.Copy(CriticalCutLine, cutLineK)
                End If

                ' Same acceptance rule as the grid scan: a result is kept only when F1 is true and
                ' LastFoS exceeds Ax, and it is logged with the same text-box clearing.
                For L = SL.AUTO_XLmax To SL.AUTO_XLmin Step -DxL_Start
                    If SurfacePointIsWithinActiveWall(dXl, MyN, DS) < 0 And SurfacePointIsWithinActiveWall(dXr, MyN, DS) < 0 Then
                        F1 = ExamineSlidingSurfaceToExistingAutoActive(MyN, Ax, cutLineK, dXl, dXr, DS, tempUserCode, DR_Side, MyB, MySoils, SL, Windex, UserSoilCase1, UseCustomLineMode, Xground, Zground, UseSlopeCodeB, y3Dmin, y3Dmax, SLP, FSr, L1PT, L2pt, ACT_Y, PAS_Y, RC_Exists, R1pt, bAutoAllowSliverSlices, DirRight, LastFoS, OptUseEQK, UseAutoWaterSlivers, AllowTensionCrack, Is3D, Width3D, P3)

                        If LastFoS > Ax And F1 Then
                            Ax = LastFoS
                            Try
                                ImprovedSurface = True
                                cutLineK.Copy(cutLineK, CriticalCutLine)
                                s = "Auto search xl= " + CStr(Math.Round(dXl, 3)) + ", xR= " + CStr(Math.Round(dXr, 3)) + ", FX= " + CStr(Math.Round(LastFoS, 3)) + DS.ProjectInfo.UnitF + vbNewLine
                                iCount = iCount + 1
                                If iCount > counterMax Then
                                    If Not TXT_Up Is Nothing Then TXT_Up.Text = ""
                                    iCount = 0
                                End If
                                Update_TXTbox(TXT_Up, s)
                            Catch ex As Exception
                            End Try
                        End If
                    End If
                Next L

                'actual critical search occurs here
                maxIterations = SL.AUTO_MaxIter
                ' Direction tables of nine entries are filled by AUTO_SetDirectionVectors and
                ' passed to every AUTO_MovePoints call.
                Dim changebyRatio(8) As Integer
                Dim changebyFR_R(8) As Integer
                Dim initialDeltas() As Double
                Dim initFR() As Double

                AUTO_SetDirectionVectors(changebyRatio, changebyFR_R)
                ' initialDeltas and initFR hold one primary and one secondary move size per point
                ' of CriticalCutLine; the secondary size at both end points is zeroed, so those
                ' points only get the primary move.
                NofX = CriticalCutLine.PT.GetUpperBound(0)
                ReDim initialDeltas(NofX)
                ReDim initFR(NofX)

                AUTO_PassInitialDeltas(initialDeltas, initFR, SL)
                initFR(0) = 0.0
                initFR(NofX) = 0.0

                NextPointBLrev = 1
                StepNumber = 0
                DampingFactor = 0.001
                NofPointsK = cutLineK.PT.GetUpperBound(0)
                forceTolerance = MyDXtol
                ' The sweep starts one step before its first point. For DR_Side 1, istart is -1,
                ' so the first advance lands on index 0; for DR_Side -1, it is NofPointsK, so the
                ' first advance lands on NofPointsK-1. Both deltas at the starting index are
                ' zeroed, and BracketIndex keeps the start for restarting sweeps.
                Select Case DR_Side
                    Case -1
                        istart = NofPointsK 'start at terminal active point
                        NextPointBLrev = -1
                        initialDeltas(istart) = 0.0
                        initFR(istart) = 0.0
                    Case 1
                        istart = -1
                        NextPointBLrev = 1
                        initialDeltas(0) = 0.0
                        initFR(0) = 0.0
                End Select
                BracketIndex = istart
                ' StepNumber starts at 6 here and is reset to 0 later. A point is retried until
                ' StepNumber reaches 8; this method itself sets StepNumber only to 6 or 0, so its
                ' progress toward 8 comes from AUTO_MovePoints.
                StepNumber = 6
                ' The search gets at least 1500 iterations even when AUTO_MaxIter is smaller; e.g.
                ' AUTO_MaxIter 200 still allows 1501 passes (0 to 1500).
                maxIterations = Max(1500, SL.AUTO_MaxIter)
                SuccessStreak = 0
                ' Stop rules: 40 non-improving evaluations in a row end the search, and after 100
                ' iterations a non-positive best thrust ends it with zero.
                RequiredSuccessStreak = 40
                IterStepCount = 0
                ForceTotalDamping = 100
                ' Lowering the baseline by 10% makes the first evaluation at IterNum 0 count as an
                ' improvement when Ax is positive (100 becomes 90 and the re-evaluated 100 beats
                ' it), so SF gets the critical surface before any point moves.
                Ax = Ax * 0.9
                DampingFactor = 0.001
                repeatBracketSearchCount = 400
                ' PreviousTime and repeatBracketSearchCount (400) are passed to
                ' TimeFromStartExceedsLimit to decide when the form is redrawn.
                PreviousTime = Now()
                'Main loop for finding the active wedge
                For IterNum = 0 To maxIterations
                    Try
                        F1 = False
                        ' The first pass moves no point and only evaluates the current critical
                        ' surface.
                        If IterNum <= 0 Then GoTo MaxFcalcSection
                        ' MaxAllow of zero here becomes an FX of zero at the end.
                        If IterNum > ForceTotalDamping And Ax <= 0.0 Then
                            MaxAllow = 0.0
                            Exit For
                        End If

NEXTPOINT:
                        ' istart advances to the next point in the sweep direction and is clamped
                        ' to the index range, so a sweep that reached the end keeps working on the
                        ' end point.
                        istart = istart + NextPointBLrev
                        Select Case DR_Side
                            Case -1
                                istart = Max(istart, 0)
                            Case 1
                                istart = Min(istart, NofPointsK)
                        End Select
                        ' Move sizes for this point come from its stored deltas through
                        ' AUTO_ReturnNormalDelta and are used as magnitudes; the end points get no
                        ' secondary move.
                        movePrimToX = Abs(AUTO_ReturnNormalDelta(initialDeltas(istart)))
                        moveSecToX = Abs(AUTO_ReturnNormalDelta(initFR(istart)))

                        If istart = 0 Or istart = NofX Then
                            moveSecToX = 0.0
                        End If
                        ' InitialDelta holds the point's position before the move, not a delta,
                        ' and it is what every restore below puts back.
                        InitialDelta = CriticalCutLine.PT(istart)
SKIP_MOVEPOINT:
                        Precrit = False

                        AUTO_MovePoints(CriticalCutLine, DS, MyN, istart, movePrimToX, moveSecToX, SL, changebyRatio, changebyFR_R, StepNumber, Precrit, Xground, Zground, InitialDelta, DirRight, PTbase.Y, DirLeft, PTbase.Y, P3)
                        ' When AUTO_MovePoints sets Precrit, the force evaluation is skipped. With
                        ' StepNumber below 8 the same point is moved again; otherwise the sweep
                        ' goes on to the next point, or, at the sweep's last point, to the next
                        ' iteration.
                        If Precrit Then
                            If StepNumber < 8 Then GoTo SKIP_MOVEPOINT 'allow repeated movements of this point until testing is complete
                            Select Case DR_Side
                                Case -1
                                    If istart = 0 Then Continue For
                                Case 1
                                    If istart = NofPointsK Then Continue For
                            End Select
                            GoTo NEXTPOINT
                        End If

MaxFcalcSection:
                        ' maxF is the trial thrust of the moved surface, compared below against
                        ' the best thrust Ax.
                        maxF = CustomSurface_HorizontalForce(DirRight, True, VEz, MyN, DS, tempUserCode, MyB, MySoils, SL, SLP, FSr, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, CriticalCutLine, UseSlopeCodeB, y3Dmin, y3Dmax, OptUseEQK, False, False, 0.0, 0.0, 0.0, AllowTensionCrack, True, Is3D, Width3D, UseSVE3DLimit, SVE3Dmax, RC_Factor, IncludeNailsInRes, P3)

                        ' After 40 consecutive failed evaluations, the moved point is undone, the
                        ' surface is re-evaluated, and the search ends with MaxAllow equal to the
                        ' best thrust Ax.
                        If SuccessStreak >= RequiredSuccessStreak Then
                            'restore the point and re-evaluate the critical surface
                            CriticalCutLine.PT(istart) = InitialDelta
                            maxF = CustomSurface_HorizontalForce(DirRight, True, VEz, MyN, DS, tempUserCode, MyB, MySoils, SL, SLP, FSr, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, CriticalCutLine, UseSlopeCodeB, y3Dmin, y3Dmax, OptUseEQK, False, False, 0.0, 0.0, 0.0, AllowTensionCrack, True, Is3D, Width3D, UseSVE3DLimit, SVE3Dmax, RC_Factor, IncludeNailsInRes, P3)
                            MaxAllow = Ax
                            Me.Copy(Me, SF)
                            Me.CopySlices(Me, SF)
                            Me.SlopeStabIsCalculated = True
                            ' With earthquake loading, the seismic share is split off by
                            ' re-running the force with OptUseEQK False; e.g. MaxAllow 120 and
                            ' FXnoEQ 100 give FX_EQ 20.
                            If OptUseEQK Then
                                Me.FXnoEQ = CustomSurface_HorizontalForce(DirRight, True, VEz, MyN, DS, tempUserCode, MyB, MySoils, SL, SLP, FSr, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, CriticalCutLine, UseSlopeCodeB, y3Dmin, y3Dmax, False, False, False, 0.0, 0.0, 0.0, AllowTensionCrack, True, Is3D, Width3D, UseSVE3DLimit, SVE3Dmax, RC_Factor, IncludeNailsInRes, P3)

                                Me.FX_EQ = MaxAllow - FXnoEQ
                            Else
                                Me.FXnoEQ = MaxAllow
                                Me.FX_EQ = 0.0
                            End If
                            Exit For
                        End If

                        ' Improvement branch: the trial beat Ax, so the failure streak resets and
                        ' DampFactor keeps the absolute gain for the convergence test below.
                        If maxF > Ax Then
                            SuccessStreak = 0
                            DampFactor = Abs((maxF - Ax))
                            s = "Stage " + CStr(MyN) + ": active wedge search => " + CStr(Math.Round(maxF, 4)) + DS.ProjectInfo.UnitF + vbNewLine
                            NofSlices = Slices.GetUpperBound(0)
                            Calc_Message = s

                            Try
                                ' The log and redraw happen only for a gain visible at four
                                ' decimals and only when OptRefreshForm is set; the full form
                                ' refresh is further limited by TimeFromStartExceedsLimit.
                                If Math.Round(maxF, 4) > Math.Round(Ax, 4) And OptRefreshForm Then
                                    iCount = iCount + 1
                                    If iCount > counterMax Then
                                        If Not TXT_Up Is Nothing Then TXT_Up.Text = ""
                                        iCount = 0
                                    End If
                                    Update_TXTbox(TXT_Up, s)

                                    If Not MyFRM Is Nothing Then
                                        MyFRM.SetTemporarySurfaceForAutoIteration(Me)
                                        If TimeFromStartExceedsLimit(PreviousTime, repeatBracketSearchCount) Then
                                            MyFRM.Refresh()
                                        End If
                                    End If
                                End If
                            Catch ex As Exception
                            End Try

                            ' Inside this branch maxF exceeds Ax, so the moved surface and its
                            ' slices are always copied into SF along with the side.
                            MaxAllow = Ax
                            If Ax <= maxF Then
                                Me.Copy(Me, SF)
                                Me.CopySlices(Me, SF)
                                SF.DR_Side = DR_Side
                            End If

                            ' On the first pass the evaluated surface simply becomes the baseline.
                            If IterNum = 0 Then Ax = maxF : Continue For

                            ' iFmin is the relative gain: Ax 100 and maxF 100.05 give 0.0005,
                            ' which is under the 0.001 DampingFactor. When Ax is not positive,
                            ' iFmin keeps its previous value.
                            If Ax > 0.0 Then iFmin = Abs(DampFactor / Ax)
                            MaxAllow = maxF
                            If iFmin <= DampingFactor And MaxAllow > 0.0 Then
                                ' Convergence also needs AUTO_DXiCheckTolerance to accept the
                                ' current move sizes against forceTolerance (MyDXtol); only then
                                ' is the surface stored as final and the loop left.
                                If AUTO_DXiCheckTolerance(initialDeltas, initFR, forceTolerance) Then
                                    'critical wedge acquired
                                    If Not MyFRM Is Nothing Then MyFRM.Refresh()
                                    F1 = True
                                    MaxAllow = maxF
                                    Me.Copy(Me, SF)
                                    Me.CopySlices(Me, SF)
                                    Me.SlopeStabIsCalculated = True
                                    ' SLPcrit marks a point on the critical wedge. It sits a
                                    ' quarter of the slice span in from the side the sweep starts
                                    ' at, DL above the higher top end (10, or 3 when UnitSystem >
                                    ' 1). E.g. slices from x 0 to 20 give x 5 for DR_Side 1 and x
                                    ' 15 for DR_Side -1.
                                    DL = 10.0
                                    If DS.ProjectInfo.UnitSystem > 1 Then DL = 3.0
                                    Select Case DR_Side
                                        Case -1
                                            DS.Staging(0).S(MyN).SLPcrit.X = Slices(Slices.GetUpperBound(0)).Xs2 - 0.25 * (Slices(Slices.GetUpperBound(0)).Xs2 - Slices(0).Xs1)
                                            DS.Staging(0).S(MyN).SLPcrit.Y = Max(Slices(Slices.GetUpperBound(0)).ZT2, Slices(0).ZT1) + DL
                                        Case 1
                                            DS.Staging(0).S(MyN).SLPcrit.X = Slices(0).Xs1 + 0.25 * (Slices(Slices.GetUpperBound(0)).Xs2 - Slices(0).Xs1)
                                            DS.Staging(0).S(MyN).SLPcrit.Y = Max(Slices(Slices.GetUpperBound(0)).ZT2, Slices(0).ZT1) + DL
                                    End Select

                                    If OptUseEQK Then
                                        Me.FXnoEQ = CustomSurface_HorizontalForce(DirRight, True, VEz, MyN, DS, tempUserCode, MyB, MySoils, SL, SLP, FSr, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, CriticalCutLine, UseSlopeCodeB, y3Dmin, y3Dmax, False, False, False, 0.0, 0.0, 0.0, AllowTensionCrack, True, Is3D, Width3D, UseSVE3DLimit, SVE3Dmax, RC_Factor, IncludeNailsInRes, P3)

                                        Me.FX_EQ = MaxAllow - FXnoEQ
                                    Else
                                        Me.FXnoEQ = MaxAllow
                                        Me.FX_EQ = 0.0
                                    End If
                                    Exit For
                                End If
                            End If

                            ' A successful move enlarges the point's deltas by the distance it
                            ' travelled, e.g. 0.5 plus a 0.2 shift gives 0.7; deltas at or below
                            ' forceTolerance are left unchanged.
                            If initialDeltas(istart) > forceTolerance Then initialDeltas(istart) = initialDeltas(istart) + Abs(CriticalCutLine.PT(istart).X - InitialDelta.X)
                            If initFR(istart) > forceTolerance Then initFR(istart) = initFR(istart) + Abs(CriticalCutLine.PT(istart).Y - InitialDelta.Y)
                            StepNumber = 0

                            If istart = 0 Then
                                ldir = istart
                            End If
                            ' At the end of a sweep, istart wraps to the opposite end. The next
                            ' advance then steps once more, so the new sweep resumes at index 1
                            ' (DR_Side 1) or NofX-1 (DR_Side -1).
                            Select Case DR_Side
                                Case -1
                                    If istart = 0 Then
                                        istart = NofX
                                    End If
                                Case 1
                                    If istart = NofX Then
                                        istart = 0
                                    End If
                            End Select

                            ' The improved thrust becomes the new baseline and the moved point
                            ' stays in CriticalCutLine.
                            Ax = maxF
                            Continue For
                        End If

                        'failure to improve the surface
                        SuccessStreak = SuccessStreak + 1
                        ' A failed first pass leaves Ax at its lowered value and starts the sweep
                        ' without restoring anything.
                        If IterNum = 0 Then Continue For

                        'restore the point
                        CriticalCutLine.PT(istart) = InitialDelta

                        'reduce deltas by factor of two
                        If StepNumber = 8 Then
                            ' Once the last trial move of a point fails (StepNumber 8), its deltas
                            ' are halved, e.g. 0.8 to 0.4, so the next visit tries smaller moves.
                            initialDeltas(istart) = initialDeltas(istart) * 0.5
                            initFR(istart) = initFR(istart) * 0.5
                        End If
                        ' When a sweep ends without improvement at its last point, istart returns
                        ' to BracketIndex so the next advance restarts the sweep. A surface
                        ' extrapolated by AUTO_ExtrapolateSurface is also tried.
                        If StepNumber = 8 Then
                            IterStepCount = IterStepCount + 1
                            notsuccess = False
                            Select Case DR_Side
                                Case -1
                                    If istart = 0 Then
                                        istart = BracketIndex
                                        notsuccess = True
                                    End If
                                Case 1
                                    If istart = NofPointsK Then
                                        istart = BracketIndex
                                        notsuccess = True
                                    End If
                            End Select

                            If notsuccess Then
                                Dim ExtrapF As Double
                                ' CutLineP receives the extrapolated surface and, if one is
                                ' produced, its thrust is computed; whether or not it is kept,
                                ' cutLineK is resynced to CriticalCutLine afterwards.
                                If AUTO_ExtrapolateSurface(cutLineK, CriticalCutLine, CutLineP, Xground, Zground) Then
                                    ExtrapF = CustomSurface_HorizontalForce(DirRight, True, VEz, MyN, DS, tempUserCode, MyB, MySoils, SL, SLP, FSr, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, CutLineP, UseSlopeCodeB, y3Dmin, y3Dmax, OptUseEQK, False, False, 0.0, 0.0, 0.0, AllowTensionCrack, True, Is3D, Width3D, UseSVE3DLimit, SVE3Dmax, RC_Factor, IncludeNailsInRes, P3)

                                    ' The extrapolated surface replaces the critical line only if
                                    ' its thrust beats the best thrust Ax so far.
                                    If ExtrapF > Ax Then
                                        Ax = ExtrapF
                                        Me.Copy(Me, SF)
                                        Me.CopySlices(Me, SF)
                                        SF.DR_Side = DR_Side
                                        CutLineP.Copy(CutLineP, CriticalCutLine)
                                    End If
                                End If
                                CriticalCutLine.Copy(CriticalCutLine, cutLineK)
                            End If
                            StepNumber = 0
                        Else
                            ' With trial moves left (StepNumber below 8), the same point is moved
                            ' again without advancing istart.
                            GoTo SKIP_MOVEPOINT
                        End If
                    Catch ex As Exception
                        ' An exception during an iteration undoes the current point's move, and
                        ' the loop goes on with the next iteration.
                        If IterNum > 0 Then CriticalCutLine.PT(istart) = InitialDelta
                    End Try
                Next IterNum
            End If

            ' FX takes the best thrust, or FXnoEQ when earthquake loading is on, and is floored at
            ' zero; e.g. a negative MaxAllow gives FX 0.
            Me.FX = MaxAllow
            If OptUseEQK Then Me.FX = FXnoEQ
            If Me.FX < 0.0 Then Me.FX = 0.0

            ' ThrustIsCalculated is set on every path that reaches here, including the iteration
            ' cap, the zero-thrust exit and the custom-surface path.
            ThrustIsCalculated = True
        End Sub

    End Class
End Module
