Imports VALRANO.ModBorings
Imports VALRANO.ModMain
Imports VALRANO.MOD_ScratchWriter
Imports VALRANO.MOD_3D_Project
Imports VALRANO.MOD_DesignSectionClass
Imports VALRANO.MOD_BoringClass
Imports VALRANO.MODsoils
Imports VALRANO.MOD_SoilCodes
Imports VALRANO.MOD_DeepCalculator
Imports VALRANO.MOD_SlopeStabl
Imports System.Linq
Imports VALRANO.MOD_Polygons
Imports VALRANO.MOD_Linear_Reinforcement_Model

Partial Module MOD_SlopeActivePassive

    Partial Public Class CriticalFailureSearch
        Inherits SlidingSurface

        '20101224 - these variables are for the AUTOMATIC approach to determining the working stress safe limits

        '================================================================================================
        Public Function GenerateReasonableTrialSurface(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef XL As Double, ByRef XR As Double, ByRef S As SurfaceLine, ByRef nP As Integer, ByRef DR_Side As Integer, ByRef tempUserCode As General_SoilCode, ByRef MyB As Boring, ByRef MySoils() As Soil, ByRef SLS As SlopeSearch, ByRef OptAllowTensionCrack As Boolean, ByRef P3 As Project3D_Deep) As Boolean
            ' Any runtime error returns False, and S may already hold the new, empty SurfaceLine.
            On Error GoTo failed
            GenerateReasonableTrialSurface = False '20110315

            'create a list of points for a physically reasonable trial custom line, very much a circular arc through the toes
            'of the bench and the PT

            'original assumption: the landward edge of the existing slope bench is behind the active wedge by only a short distance (perhaps 3 cm)
            'and does not need to be considered in the trial custom line.

            'smallest depth must be at PT, need to find largest depth

            'horizontal for now, we will end up having to improve on this or making it an argument

            Dim xTemp(nP) As Double, yTemp(nP) As Double
            Dim GZground() As Double, GXground() As Double
            S = New SurfaceLine
            S.SetGroundSurfaceArray(MyN, DS, GXground, GZground, True)

            Dim GZt(nP) As Object '20101116
            Dim XX3 As Double
            Dim i As Integer
            Dim j As Integer
            Dim Ycen As Double
            Dim Xcen As Double
            Dim Rtrial As Double
            Dim Dy As Double
            Dim x3 As Double, y3 As Double

            XX3 = (XR - XL) / nP

            'lines start at XL
            xTemp(0) = XL

            ' The points are evenly spaced, and the last x is set to XR directly. XL=0, XR=10 and
            ' nP=4 give 0, 2.5, 5, 7.5, 10.
            For i = 1 To nP - 1
                xTemp(i) = xTemp(0) + i * (XR - XL) / nP
            Next i
            xTemp(nP) = XR

            For i = 0 To nP
                GZt(i) = Y_SurfaceGeneral(MyN, xTemp(i), DS, P3)
            Next i
            ' For DR_Side <= 0 the surface runs from the ground at XL down to PTbase.Y at XR.
            ' Otherwise it starts at PTbase.Y at XL and meets the ground at XR.
            If DR_Side <= 0 Then '20170119

                'for the end use the toe elevation
                yTemp(0) = GZt(0) '20101209
                yTemp(nP) = PTbase.Y 'end it at the toe elev of the slopebench for explained reasons above

            Else

                yTemp(0) = PTbase.Y
                yTemp(nP) = GZt(nP) '20111107

            End If '20170119

            ' The center sits above the higher end by a quarter of the end-to-end drop, so ends at
            ' 10 and 2 put it at 12.
            Ycen = Math.Max(yTemp(0), yTemp(nP)) + 0.25 * Math.Abs(yTemp(0) - yTemp(nP))
            ' Xcen makes the center equidistant from (XL, yTemp(0)) and (XR, yTemp(nP)), so the
            ' arc passes through both ends. Example: XL=0, XR=10, yTemp(0)=10, yTemp(nP)=2 and
            ' Ycen=12 give Xcen=9.8 and Rtrial about 10.002. XR equal to XL divides by zero.
            Xcen = (Math.Pow(XR, 2) - 2 * Ycen * yTemp(nP) + Math.Pow(yTemp(nP), 2) - Math.Pow(XL, 2) + 2 * Ycen * yTemp(0) _
                - Math.Pow(yTemp(0), 2)) / (2 * (XR - XL))
            Rtrial = Math.Sqrt(Math.Pow(Xcen - XL, 2) + Math.Pow(Ycen - yTemp(0), 2))

            'arbitrary push down the ground to invoke some of the tension crack limitation concept, even though that is entirely
            'handled externally to this function (as it should be
            j = 0
            For i = 1 To nP
                If GZt(i) > GZt(j) Then j = i
            Next i
            Dy = GZt(j) - GZt(0)
            ' Taking Ycen minus the root keeps the lower half of the arc. Interior x values lie
            ' between the two ends, so |xTemp(i) - Xcen| never exceeds Rtrial and the root stays
            ' real.
            For i = 1 To nP - 1
                '20101209 fix - rely on lower bound
                yTemp(i) = Ycen - Math.Sqrt(Math.Pow(Rtrial, 2) - Math.Pow((xTemp(i) - Xcen), 2))
            Next i
            ' The floor of 5.0 applies whatever the unit system.
            Dy = Math.Max(5.0#, Dy) '20120201 - at a minimum push down 5 ft
            For i = 1 To nP - 1
FixGround:
                ' The GoTo re-tests the same point without advancing i, so the point is lowered in
                ' steps of Dy / nP until it is strictly below the ground. Dy is at least 5.0 here,
                ' so each step is positive; nP=10 gives steps of 0.5.
                If (yTemp(i) >= GZt(i)) Then
                    yTemp(i) = GZt(i) - Dy / nP 'cut the zground
                    GoTo FixGround
                End If
            Next i

            ' MODIFICATION (5/14/2015)
            'Make sure that we do not cross over a groundline (especially when the lower part of the custom line is considered straight line
            For i = 2 To nP - 1
FixA:
                ' Only yTemp(i - 1) is lowered, so both end points and yTemp(nP - 1) keep their
                ' elevations. The GoTo re-tests the same segment after each lowering.
                If Path_Segment_Intersect_Array(GXground, GZground, xTemp(i - 1), yTemp(i - 1), xTemp(i), yTemp(i), x3, y3) Then
                    yTemp(i - 1) = yTemp(i - 1) - Dy / nP 'cut the ytemp
                    GoTo FixA 'brute force algorithm, may not be efficient but it works
                End If
            Next i

            '20181015 - adjust for tension crack
            If OptAllowTensionCrack Then
                ' This runs after the ground corrections, so any changes it makes are not
                ' re-tested against the ground here.
                TensionCrack_AdjustSurface(xTemp, yTemp, DS, tempUserCode, MyB, MyN, MySoils, SLS, DR_Side, DS.UseCustomLineMode, False, P3)
            End If

            S.GenerateFromXYvalues(xTemp, yTemp, False, 0.0, 0.0)
            GenerateReasonableTrialSurface = True
            Exit Function
failed:

        End Function

        Public Function GenerateReasonableTrialCustomSurfacePassiveWedge(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef XL As Double, ByRef XR As Double, ByRef S As SurfaceLine, ByRef nP As Integer, ByRef My_Side As Integer, ByRef tempUserCode As General_SoilCode, ByRef MyB As Boring, ByRef MySoils() As Soil, ByRef SLS As SlopeSearch, ByRef OptAllowTensionCrack As Boolean, ByRef P3 As Project3D_Deep) As Boolean
            On Error GoTo failed
            GenerateReasonableTrialCustomSurfacePassiveWedge = False


            'Purpose: Generate a reasonable trial surface or the intended active wedge in the case where we have a custom
            'sliding surface involving a setback to begin with

            '2 entities need to be input here, 
            'the setback (earlier versions of DEEP incorrectly assumed
            'that this location was at the PT) can be though of as xtruncated, but it is strictly-speaking the PL of the active
            'wedge on the left. This can be no different than the leftmost point of the custom line, which we pass through
            'XL. CORRECT!
            ' 20110308 - not entirely true, I don't think this is naturally optimized. It is probably best to optimize XL first then
            'the remainder of the wedge. What a PITA.
            'See also Function Y_partial_slope_wedge regarding the right hand side of the sliding surface modeling

            'Beneath that is a trial surface that is sloped at the same (servicable) failure plane angle as the ground.

            'Assignment	Inputted or optimized parameter	Input value	Optimized value	Search step	Starting value
            'TX (setback) if so desired	XL or XLtrunc	x	o			kind of silly, but better to make it variable
            'PT	(statistical point on surface line)	x	direct (current - 20110309)			La was fixed form previous FS run

            'trial surface	outline of wedge (kept small) 	x	o	step		completely arbitrary in terms of "searching", except that it must be physically reasonable

            Dim GXground() As Double, GZground() As Double
            S = New SurfaceLine
            ' Only the ground arrays are used later; the call below replaces S.
            S.SetGroundSurfaceArray(MyN, DS, GXground, GZground, True)

            GenerateReasonableTrialCustomSurfacePassiveWedge = GenerateReasonableTrialSurfaceWedge(MyN, DS, XL, XR, S, nP, My_Side, tempUserCode, MyB, MySoils, SLS, OptAllowTensionCrack, P3)
            ' A ground crossing rejects the surface even after it was generated, and S still holds
            ' the rejected line.
            If SlidingSurfaceIntersectedByGround(S, GXground, GZground) Then
                GenerateReasonableTrialCustomSurfacePassiveWedge = False
                Exit Function
            End If
            Exit Function
failed:

        End Function

        Public Function GenerateReasonableTrialSurfaceWedge(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef XL As Double, ByRef XR As Double, ByRef S As SurfaceLine, ByRef nP As Integer, ByRef DR_Side As Integer, ByRef tempUserCode As General_SoilCode, ByRef MyB As Boring, ByRef MySoils() As Soil, ByRef SLS As SlopeSearch, ByRef OptAllowTensionCrack As Boolean, ByRef P3 As Project3D_Deep) As Boolean
            On Error GoTo failed
            GenerateReasonableTrialSurfaceWedge = False 'assume failure
            'This is a simplier version? of the other generateTrial version


            'Purpose: Generate a reasonable trial surface or the intended active wedge in the case where we have a custom
            'sliding surface involving a setback to begin with

            '2 entities need to be input here, 
            'the setback (earlier versions of DEEP incorrectly assumed
            'that this location was at the PT) can be though of as xtruncated, but it is strictly-speaking the PL of the active
            'wedge on the left. This can be no different than the leftmost point of the custom line, which we pass through
            'XL. CORRECT!
            ' 20110308 - not entirely true, I don't think this is naturally optimized. It is probably best to optimize XL first then
            'the remainder of the wedge. What a PITA.
            'See also Function Y_partial_slope_wedge regarding the right hand side of the sliding surface modeling

            'Beneath that is a trial surface that is sloped at the same (servicable) failure plane angle as the ground.

            'Assignment	Inputted or optimized parameter	Input value	Optimized value	Search step	Starting value
            'TX (setback) if so desired	XL or XLtrunc	x	o			kind of silly, but better to make it variable
            'PT	(statistical point on surface line)	x	direct (current - 20110309)			La was fixed form previous FS run

            'trial surface	outline of wedge (kept small) 	x	o	step		completely arbitrary in terms of "searching", except that it must be physically reasonable

            Dim xTemp(nP) As Double, yTemp(nP) As Double
            Dim GZground() As Double, GXground() As Double
            S = New SurfaceLine
            S.SetGroundSurfaceArray(MyN, DS, GXground, GZground, True)
            Dim GZt(nP) As Object '20101116
            Dim XX3 As Double
            Dim i As Integer
            Dim slopeGround As Double
            Dim deltaX As Double


            XX3 = (XR - XL) / nP

            'This should start from the point XL which in active wedge configurations is beneath the ground

            'lines start at XL
            xTemp(0) = XL

            For i = 1 To nP - 1
                xTemp(i) = xTemp(0) + i * (XR - XL) / nP
            Next i
            xTemp(nP) = XR

            For i = 0 To nP
                GZt(i) = Y_SurfaceGeneral(MyN, xTemp(i), DS, P3)
            Next i
            ' Both branches draw a straight line between the end points. They differ only in which
            ' end takes the ground elevation and which takes PTbase.Y.
            If DR_Side <= 0 Then '20170119

                yTemp(0) = GZt(0) '20110222
                yTemp(nP) = PTbase.Y 'end it at the toe elev of the slopebench for explained reasons above
                slopeGround = (yTemp(nP) - yTemp(0)) / (xTemp(nP) - xTemp(0))
                deltaX = (xTemp(nP) - xTemp(0))
                For i = 1 To nP - 1 '20110222
                    xTemp(i) = xTemp(0) + deltaX * i / nP
                    yTemp(i) = yTemp(0) + slopeGround * (xTemp(i) - xTemp(0))
                    ' A point at or above the ground is set a tenth of the whole span below it.
                    ' This happens once, with no further check; a span of 20 puts the point 2
                    ' below the ground.
                    If (yTemp(i) >= GZt(i)) Then
                        yTemp(i) = GZt(i) - deltaX / 10 'dont allow it to get too close or cross
                    End If
                Next i

            Else

                yTemp(0) = PTbase.Y
                yTemp(nP) = GZt(nP) '20111107
                'arbitrary push down the ground to invoke some of the tension crack limitation concept, even though that is entirely
                'handled externally to this function (as it should be)
                slopeGround = (yTemp(nP) - yTemp(0)) / (xTemp(nP) - xTemp(0))
                deltaX = (xTemp(nP) - xTemp(0))
                For i = 1 To nP - 1 '20110222
                    xTemp(i) = xTemp(0) + deltaX * i / nP
                    yTemp(i) = yTemp(0) + slopeGround * (xTemp(i) - xTemp(0))
                    If (yTemp(i) >= GZt(i)) Then
                        yTemp(i) = GZt(i) - deltaX / 10 'dont allow it to get too close or cross
                    End If
                Next i


            End If '20170119

            S.GenerateFromXYvalues(xTemp, yTemp, False, 0.0, 0.0)
            GenerateReasonableTrialSurfaceWedge = True
            Exit Function
failed:

        End Function

        Public Function GenerateReasonableTrialSurfaceActiveBilinear(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef XL As Double, ByRef XR As Double, ByRef Xratio As Double, ByRef Yratio As Double, ByRef S As SurfaceLine, ByRef DR_Side As Integer, ByRef tempUserCode As General_SoilCode, ByRef MyB As Boring, ByRef MySoils() As Soil, ByRef SLS As SlopeSearch, ByRef OptAllowTensionCrack As Boolean, ByRef P3 As Project3D_Deep) As Boolean
            On Error GoTo failed
            GenerateReasonableTrialSurfaceActiveBilinear = False
            'Citation: This function is based on the original function from version 8 of DEEP

            'Purpose: Generate a reasonable trial surface or the intended active wedge in the case where we have a custom
            'sliding surface involving a setback to begin with

            '2 entities need to be input here, x points: Po, and Af, y points: Yo, and Ya
            'Yratio = Ya/(YT-Yo)
            'the setback (earlier versions of DEEP incorrectly assumed
            'that this location was at the PT) can be though of as xtruncated, but it is strictly-speaking the PL of the active
            'wedge on the left. This can be no different than the leftmost point of the custom line, which we pass through
            'XL. CORRECT!
            ' 20110308 - not entirely true, I don't think this is naturally optimized. It is probably best to optimize XL first then
            'the remainder of the wedge. What a PITA.
            'See also Function Y_partial_slope_wedge regarding the right hand side of the sliding surface modeling

            'Beneath that is a trial surface that is sloped at the same (servicable) failure plane angle as the ground.

            'Assignment	Inputted or optimized parameter	Input value	Optimized value	Search step	Starting value
            'TX (setback) if so desired	XL or XLtrunc	x	o			kind of silly, but better to make it variable
            'PT	(statistical point on surface line)	x	direct (current - 20110309)			La was fixed form previous FS run

            'trial surface	outline of wedge (kept small) 	x	o	step		completely arbitrary in terms of "searching", except that it must be physically reasonable
            'Declare local Variables
            Dim nP As Integer = 2 ' Points Po, Po'(Ya),and Af
            Dim xTemp(nP) As Double, yTemp(nP) As Double
            Dim GZground() As Double, GXground() As Double
            S = New SurfaceLine
            S.SetGroundSurfaceArray(MyN, DS, GXground, GZground, True)

            Dim GZt(nP) As Object '20101116

            'Introduction: Coordinates are easy to define for the first point, Po, for the second point, left point of the polyline
            'it needs to be found using the idea that Po' (Ya) has the same x value as Ya they fall on the same vertical line. 
            'After PL and Po' are found, then Po'Af can be found by Ya= Yratio(YT-Yo) + Y0. YT and Yo are already know (YT= El. Gr
            'at XT;Yo=El of PT (active end)) and finally, point Af is found similar to before, Xf = Xratio(W)+Xa, and XA can be
            'found with YT and Yo. Once Af is found then a simple equation will give us the y coordinate
            'xTemp(0), xTemp(1), yTemp(0), yTemp(1), and xTemp(2), yTemp(2)

            Dim A1 As Double
            Dim A2 As Double
            Dim El As Integer
            Dim Nl As Integer

            'lines start at XL
            xTemp(0) = XL 'Po For systematic purposes Fortran and VB numbers x index differently, 0 is our first point
            GZt(0) = Y_SurfaceGeneral(MyN, xTemp(0), DS, P3)

            xTemp(nP) = XR 'Af
            GZt(nP) = Y_SurfaceGeneral(MyN, xTemp(nP), DS, P3)
            If DR_Side <= 0 Then
                'we are on the active side of the failure wedge

                'for the end use the toe elevation
                yTemp(0) = GZt(0)
                yTemp(nP) = PTbase.Y
                ' The knee elevation is the fraction 1 - Yratio of the way from PTbase.Y up to the
                ' ground at XR. Its x is Xratio of the span back from XR. With Yratio=0.8,
                ' Xratio=0.5, ground at 10 and PTbase.Y at 0 over XL=0 to XR=20, the knee is at
                ' (10, 2).
                yTemp(1) = yTemp(nP) + ((GZt(nP) - yTemp(nP)) * (1 - Yratio)) ' YT-Yo
                xTemp(1) = xTemp(nP) - (XR - XL) * Xratio


            Else

                yTemp(0) = PTbase.Y
                yTemp(nP) = GZt(nP)
                ' This mirrors the other branch, measured from the XL end.
                yTemp(1) = yTemp(0) + ((GZt(0) - yTemp(0)) * (1 - Yratio))
                xTemp(1) = xTemp(0) + (XR - XL) * Xratio

            End If

            'At this point we have Po and Af as coordinates ( x1,y1),(x3,y3). As of now 8/3/2016 we do not have Po' and instead only have a y coordinate
            'for point Po'. At this point we find x2 and y2 the coordinates for Po' and this completes this function
            El = 0
            Nl = 1
            ' When the reported intersection of the first leg is at xTemp(0), compared to 6
            ' decimals, the line is built and returned here and the tension crack adjustment is
            ' skipped. Any other intersection falls through, and the line is still built.
            If Path_Segment_Intersect_Array(GXground, GZground, xTemp(El), yTemp(El), xTemp(Nl), yTemp(Nl), A1, A2) Then 'Po' at edge of slope
                If Math.Round(A1, 6) = Math.Round(xTemp(0), 6) Then
                    GenerateReasonableTrialSurfaceActiveBilinear = True
                    S.GenerateFromXYvalues(xTemp, yTemp, False, 0.0, 0.0)
                    Exit Function
                End If
            End If
            El = 1
            Nl = 2
            ' This is the same test for the second leg, against its end point xTemp(2).
            If Path_Segment_Intersect_Array(GXground, GZground, xTemp(El), yTemp(El), xTemp(Nl), yTemp(Nl), A1, A2) Then 'Po' at edge of slope
                If Math.Round(A1, 6) = Math.Round(xTemp(2), 6) Then
                    GenerateReasonableTrialSurfaceActiveBilinear = True
                    S.GenerateFromXYvalues(xTemp, yTemp, False, 0.0, 0.0)
                    Exit Function
                End If
            End If

            '20180703 - account for tension cracks
            If OptAllowTensionCrack Then 'include tension cracks
                TensionCrack_AdjustSurface(xTemp, yTemp, DS, tempUserCode, MyB, MyN, MySoils, SLS, DR_Side, DS.UseCustomLineMode, False, P3)
            End If
            S.GenerateFromXYvalues(xTemp, yTemp, False, 0.0, 0.0)
            GenerateReasonableTrialSurfaceActiveBilinear = True
            Exit Function
failed:

        End Function


        ''' <summary>
        ''' The function returns no value. Results come back through the ByRef arguments, which
        ''' change only when an internal intersection exists.
        ''' </summary>
        Public Function ExamineSurfaceInteresections(ByRef CustomSL2 As SurfaceLine, ByRef Xground() As Double, ByRef Zground() As Double, ByRef nP1 As Integer, ByRef DXi() As Double, ByRef DYi() As Double, ByRef RS_Side As Integer, ByRef iP As Integer)
            Dim PTX As New List(Of Dpoint)
            Dim IL As New List(Of Integer)

            'find all the internal points of intersection
            PTX = CustomSL2.InternalPointsIntersect(Xground, Zground, IL)
            If PTX.Count > 0 Then
                'adjust the custom line for any internal points of intersection
                CustomSL2.AdjustLineForInternalIntersectionPoints(PTX, IL, RS_Side, DXi, DYi)
                ' nP1 is the new upper bound after the adjustment. iP is clamped to 0..nP1, and
                ' DXi and DYi are resized to match, keeping existing entries up to the shorter
                ' length.
                nP1 = CustomSL2.PT.GetUpperBound(0)
                iP = Math.Max(iP, 0)
                iP = Math.Min(iP, nP1)
                ReDim Preserve DXi(nP1)
                ReDim Preserve DYi(nP1)
            End If
        End Function

        Private Function IterateActiveForce(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef DR_Side As Integer, ByRef MyB As Boring, ByRef MySoils() As Soil, ByRef SS As SlopeSearch, ByRef SLP As SlopePoint, ByRef R As Double, ByRef Windex As Integer, ByRef UserSoilCase1 As Integer, ByRef Xground() As Double, ByRef Zground() As Double, ByRef UseCustomLineMode As Boolean, ByRef CustomFailureSurface As SurfaceLine, ByRef UseSlopeCodeB As Boolean, ByRef y3Dmin As Double, ByRef y3Dmax As Double, ByRef OptForceCustomSurface As Boolean, ByRef TXT_Up As TextBox, ByRef MyScratch As ScratchWriter, ByRef OptRecordScratch As Boolean, ByRef P3 As Project3D_Deep) As Double
            'Purpose: Herein we iterate to find a balance between the active wedge static (Fxact) and resultant wedge
            'interslice forces, and FS along its associated failure surface.
            Dim FXi As Double = -1 'starting thrust guess
            Dim Fxi1 As Double
            Dim dFSt As Double = 0.001 'tolerance for FS discrepancy
            Dim Fs As Double
            Dim FXi2 As Double
            Dim dFxi As Double
            Dim Iter_MAX As Integer = 30
            Dim Y2 As Double
            Dim iLoop As Integer = -1
            Dim Yact1 As Double
            Dim dY As Double
            Dim Y_MAX_LIMIT As Double
            Dim Y_MIN_LIMIT As Double
            Dim iterCHeck As Integer = -1
            Dim maxIterCheck As Integer = 10
            Dim Fx_INTERMEDIATE As Double
            Dim FS_INTERMEDIATE As Double
            Dim FS1 As Double
            Dim FS2 As Double

            Y_MIN_LIMIT = Return_ZminAtActiveEdge()
            Y_MAX_LIMIT = Return_ZmaxAtActiveEdge()

            Yact1 = LocateThrustElevation()
            ' dY is at most 1/40 of the elevation range at the active edge, capped at 0.5 when
            ' UnitSystem is 1 and at 0.2 otherwise. A range of 10 gives 0.25 or 0.2. After
            ' rounding to 4 decimals, a range under 0.002 gives dY = 0, and elevation adjustments
            ' then stop moving.
            If DS.ProjectInfo.UnitSystem = 1 Then dY = Math.Min(0.5, (Y_MAX_LIMIT - Y_MIN_LIMIT) / 40.0#) Else dY = Math.Min(0.2, (Y_MAX_LIMIT - Y_MIN_LIMIT) / 40.0#)
            dY = Math.Round(dY, 4)
            Y2 = PTbase.X
            ' The first trial thrust is a quarter of the Rankine estimate, so an estimate of 40
            ' starts at 10.
            Fxi1 = EstimInitialActiveThrust()
            dFxi = Math.Max(0.1, Fxi1 / 10.0#)
            Fxi1 = Fxi1 / 4
            ' Whatever FSrot holds on entry is paired with zero thrust (Fx_INTERMEDIATE = 0) as
            ' the first point of the interpolation.
            FS_INTERMEDIATE = FSrot
            FS1 = 1 - FSrot

            Fx_INTERMEDIATE = 0
            SL.MP_FSinitial = FSrot '20200207 - patch

            Do
                iLoop = iLoop + 1
                Dim msg12 As String = "Iteration " & iLoop & ": FxAct = " & Math.Round(Fxi1, 3) & DS.ProjectInfo.UnitF & " at El.act= " & Math.Round(Yact1, 3) & DS.ProjectInfo.UnitL & ControlChars.NewLine
                Update_TXTbox(TXT_Up, msg12)
                ' Iteration numbers run from 0, so up to 31 analyses run before this exit. Leaving
                ' here, or by the abort below, returns -1 and leaves ThrustIsCalculated and Zact
                ' as they were.
                If iLoop > Iter_MAX Then
                    msg12 = "Maximum number of iterations reached for active force search." & ControlChars.NewLine
                    Update_TXTbox(TXT_Up, msg12)
                    Exit Do
                End If
                AnalyzeSlopeStabilityCaseSoilOnly(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, SL, SLP, R, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, CustomFailureSurface, UseSlopeCodeB, y3Dmin, y3Dmax, True, True, Fxi1, Fs, Yact1, Y2, MyScratch, OptRecordScratch, P3)
                ' When no FS exists for this trial, the thrust is kept and only El.act moves by
                ' dY. It moves down when the last successful FS2 was below 1, otherwise up, and it
                ' stays at least dY inside the edge range. FS2 is 0 before any success, so the
                ' first failure moves down.
                If FSrotExists = False Then
                    If FS2 < 1 Then
                        Yact1 = Yact1 - dY
                        Yact1 = Math.Max(Yact1, Y_MIN_LIMIT + dY)
                    Else
                        Yact1 = Yact1 + dY
                        Yact1 = Math.Min(Yact1, Y_MAX_LIMIT - dY)
                    End If
                    iterCHeck = iterCHeck + 1
                    Dim msg As String = "Ka search could not converge, adjust El.act= " & Math.Round(Yact1, 3) & DS.ProjectInfo.UnitL & ControlChars.NewLine
                    Update_TXTbox(TXT_Up, msg)
                    ' iterCHeck starts at -1 and resets to 0 on success. The abort therefore comes
                    ' on the 12th failure in a row at the start, or on the 11th after a success.
                    ' Each failure also uses one of the Iter_MAX iterations.
                    If iterCHeck > maxIterCheck Then
                        msg = "Ka search, max. iterations where no convergeance met reached. Abort calculation." & ControlChars.NewLine
                        Update_TXTbox(TXT_Up, msg)
                        Exit Do
                    End If
                Else
                    iterCHeck = 0
                    FS2 = FSrot
                    FS1 = 1 - FS2 '20200316 - patch
                    msg12 = "Ka search step successful, FS2= " & Math.Round(FS2, 4) & ControlChars.NewLine
                    Update_TXTbox(TXT_Up, msg12)
                    ' The search has converged when FS is within 0.001 of 1.0. Only this branch
                    ' sets FXi, ThrustIsCalculated and Zact.
                    If Math.Abs(FS1) <= dFSt Then
                        'good stop here and move on
                        FXi = Fxi1
                        ThrustIsCalculated = True
                        Zact = Yact1
                        msg12 = "Ka search, tolerance met FxAct= " & Math.Round(Fxi1, 3) & DS.ProjectInfo.UnitF & " applied at El.act= " & Math.Round(Yact1, 3) & DS.ProjectInfo.UnitL & ControlChars.NewLine
                        Update_TXTbox(TXT_Up, msg12)
                        Exit Do
                    Else 'improve the estimate of Fxi1
                        FXi2 = Fxi1
                        ' This is a secant step toward FS = 1.0. Example: a previous pair (0, 1.5)
                        ' and a current pair (10, 1.2) give a slope of -33.33 and a next thrust of
                        ' 16.67.
                        Fxi1 = InterpolateNextActiveThrust(Fx_INTERMEDIATE, FS_INTERMEDIATE, Fxi1, FS2, 1.0)
                        Fx_INTERMEDIATE = FXi2
                        msg12 = "Ka search, tolerance not met approximate FxAct= " & Math.Round(Fxi1, 3) & DS.ProjectInfo.UnitF & " applied at El.act= " & Math.Round(Yact1, 3) & DS.ProjectInfo.UnitL & ControlChars.NewLine
                        Update_TXTbox(TXT_Up, msg12)
                        FS_INTERMEDIATE = FS2
                    End If
                End If
            Loop
            Return FXi
        End Function

        Private Function LocateThrustElevation() As Double
            Dim N As Integer
            If DR_Side <= 0 Then
                N = Slices.GetUpperBound(0)
                ' The thrust acts one third of the edge height above the slip surface, where the
                ' resultant of a triangular pressure diagram acts. DR_Side <= 0 uses the right
                ' edge of the last slice, otherwise the left edge of the first slice. Example:
                ' Zs2=0 and ZT2=6 give 2.
                LocateThrustElevation = Slices(N).Zs2 + ((Slices(N).ZT2 - Slices(N).Zs2) / 3)
            Else
                LocateThrustElevation = Slices(0).Zs1 + ((Slices(0).ZT1 - Slices(0).Zs1) / 3)
            End If
        End Function

        Private Function Return_ZminAtActiveEdge() As Double
            Dim N As Integer
            If DR_Side <= 0 Then
                N = Slices.GetUpperBound(0)
                Return_ZminAtActiveEdge = Slices(N).Zs2
            Else
                Return_ZminAtActiveEdge = Slices(0).Zs1
            End If
        End Function
        Private Function Return_ZmaxAtActiveEdge() As Double
            Dim N As Integer
            If DR_Side <= 0 Then
                N = Slices.GetUpperBound(0)
                Return_ZmaxAtActiveEdge = Slices(N).ZT2
            Else
                Return_ZmaxAtActiveEdge = Slices(0).ZT1
            End If
        End Function
        Private Function EstimInitialActiveThrust() As Double
            'make a quick estimate using Rankine's
            Dim N As Integer
            If DR_Side <= 0 Then
                N = Slices.GetUpperBound(0)
                ' The estimate is half of height times Ka times sveR, the area of a triangular
                ' Rankine diagram. Example: height 4, Ka 0.333 and sveR 80 give about 53.3.
                EstimInitialActiveThrust = (Slices(N).ZT2 - Slices(N).Zs2) * Rankine_Ka(Slices(N).FR2, True) * Slices(N).sveR / 2
            Else
                EstimInitialActiveThrust = (Slices(0).ZT1 - Slices(0).Zs1) * Rankine_Ka(Slices(0).FR1, True) * Slices(0).sveL / 2
            End If
        End Function

        Private Function InterpolateNextActiveThrust(ByRef FXact1 As Double, ByRef FS1 As Double, ByRef FXact2 As Double, ByRef FS2 As Double, ByRef FStarget As Double)
            'interpolate for a new Fxact value based on the first Fxact/FS pair and subsequent Fxact/FS pair, guess the new Fxact value
            Dim A1 As Double
            If FS2 <> FS1 Then
                A1 = ((FXact2 - FXact1) / (FS2 - FS1))
            Else
                ' Equal FS values give no secant slope, so the ratio FXact2/FS2 is used in its
                ' place.
                A1 = (FXact2 / FS2)
            End If
            Dim FXact3 As Double = FXact2 + (FStarget - FS2) * A1
            Return FXact3
        End Function

        Public Function ExamineSlidingSurfaceToExistingAutoActive(ByRef MyN As Integer, ByRef tempFS1 As Double, ByRef CustomSL1 As SurfaceLine, ByRef xsl1 As Double, ByRef xsr1 As Double, ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef DR_Side As Integer, ByRef MyB As Boring, ByRef MySoils() As Soil, ByRef SL As SlopeSearch, ByRef Windex As Integer, ByRef UserSoilCase1 As Integer, ByRef UseCustomLineMode As Boolean, ByRef Xground() As Double, ByRef Zground() As Double, ByRef UseSlopeCodeB As Boolean, ByRef y3Dmin As Double, ByRef y3Dmax As Double, ByRef SLPt As SlopePoint, ByRef rc As Double, ByRef PwedgeLT As Dpoint, ByRef PwedgeRT As Dpoint, ByRef AngleACT As Double, ByRef AnglePAS As Double, ByRef NailsAreIntersectedB As Boolean, ByRef RPTL As Dpoint, ByRef UseRPTL As Boolean, ByRef ForceIsOnLeftB As Boolean, ByRef tempFX2 As Double, ByRef OptUseEQK As Boolean, ByRef OptUseBilinearInitial As Boolean, ByRef OptIncludeWaterOnSidesB As Boolean, ByRef OptIs3D As Boolean, ByRef MyWidth3D As Double, ByRef P3 As Project3D_Deep) As Boolean
            Dim tempCustomLine2 As New SurfaceLine
            Dim FXi2 As Double, tempFS2 As Double
            Dim oops As Boolean

            ' RC_Side is used as a fraction here, so 0.2 gives a factor of 0.8.
            Dim RCfactor As Double = 1 - RC_Side '20120405
            ' tempFS1 is the value a trial must exceed, and it is compared with the result of
            ' CustomSurface_HorizontalForce.
            FXi2 = tempFS1 'just in case
            'We are searching for an Active Wedge sliding surface that is more crictical than CustomSL1
            '20181004 - for the active side trial surface we MUST not include the tension crack
            If OptUseBilinearInitial = False Then
                ' Tension cracks are always off for this trial, whichever generator runs.
                oops = GenerateReasonableTrialCustomSurface(MyN, DS, xsl1, xsr1, tempCustomLine2, SL.AUTO_nP, DR_Side, tempUserCode, MyB, MySoils, SL, False, P3)
            Else
                ' These ratios put the knee at mid-span and 20% of the height above PTbase.Y.
                oops = GenerateReasonableTrialSurfaceActiveBilinear(MyN, DS, xsl1, xsr1, 0.5, 0.8, tempCustomLine2, DR_Side, tempUserCode, MyB, MySoils, SL, False, P3)
            End If

            If oops Then
                'It might be worthwhile examine this surface for its inherent strength, keep it simple, just create the two slices for further
                'analysis, having 3 slices involved exaggerates the force if entered into the DEEP's usual force balance
                tempFS2 = CustomSurface_HorizontalForce(ForceIsOnLeftB, True, 0.0,
                      MyN, DS, tempUserCode, MyB, MySoils, SL, SLPt, rc, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, tempCustomLine2, UseSlopeCodeB, y3Dmin, y3Dmax, OptUseEQK, False, False, 0.0, 0.0, 0.0, OptIncludeWaterOnSidesB, True, OptIs3D, MyWidth3D, UseSVE3DLimit, SVE3Dmax, RCfactor, IncludeNailsInRes, P3)
                ' tempFX2 receives the trial result even when the trial is not more critical.
                tempFX2 = tempFS2

                If tempFS2 > FXi2 Then 'greater is more critical
                    ' The function returns True only when a trial was generated and exceeds
                    ' tempFS1, and False otherwise.
                    ExamineSlidingSurfaceToExistingAutoActive = True
                    tempCustomLine2.Copy(tempCustomLine2, CustomSL1)
                End If
            End If

        End Function

    End Class

End Module
