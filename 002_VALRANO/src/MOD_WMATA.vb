' Builds the driving-side lateral earth pressures and surcharge pressures on a wall for one stage,
' and writes the intermediate values to an XML report. SetEarthPressures chooses between two
' paths: active pressures scaled by a stiffness factor for walls with at most one support, or a
' trapezoidal apparent-pressure diagram whose peak comes from the integrated active force. Strip
' surcharges, line loads and footings are first reduced to a vertical resultant inside a 1:1
' influence zone. That zone is modelled as a one-slice SlidingSurface running from the ground down
' to a point just below the excavation at the wall. The resultant is then spread as a lateral
' pressure profile added into MyW.QpresI and QpresJ. A DR_SIDE at or below zero selects the left
' surface and the left stress arrays; a positive DR_SIDE selects the right ones.
Option Strict Off
Option Explicit On
Imports ModMain

Imports System.Math

Module MOD_WMATA
    Public Class WMATA_METHODS
        ''' <summary>
        ''' Load-type codes passed to SetWMATAsurcharge, where each code selects one set of
        ''' distribution coefficients; codes 0 and 3 also divide by the square of the load depth
        ''' instead of the depth itself.
        ''' </summary>
        Public Const LOADTYPE_INDIVIDUAL_FOOTING_AS_POINTLOAD As Integer = 0
        Public Const LOADTYPE_CONTINUOUS_FOOTING_AS_LINELOAD_PARALLEL As Integer = 1
        Public Const LOADTYPE_AERIAL_LOAD As Integer = 2
        Public Const LOADTYPE_CONTINOUS_FOOTING_AS_LINELOAD_PERPENDICULAR As Integer = 3

        'Set Earth Pressures Drive Side
        Public Shared Sub SetEarthPressures(ByRef MyN As Integer, ByRef MyW As WallResults, ByRef DS As DesignSection,
                                            ByRef Windex As Integer, ByRef ST As Stage, ByRef MyXML As MyXML_Result,
                                            ByRef WSEC() As Wall, ByRef DRside As Integer, ByRef MySoils() As Soil,
                                            ByRef Winst As WallInstance, ByRef P3 As Project3D_Deep)
            Dim WallSup As New List(Of Integer)

            ' The count of supports at this wall for the stage decides the path: zero or one
            ' routes to the factored active case, two or more to the trapezoid.
            WallSup = DS.ListOfSupportsAtWall(Windex, MyN, True, True)
            Dim MyC As Integer = WallSup.Count
            ' Drive_Ka and the spring change run before either branch, so both branches start from
            ' the same driving state on MyW.
            Drive_Ka(MyN, MyW, DRside)
            MODIFY_WALLsprings_ChangeKa(Windex, MyW, MyN, DS.Soil_Changes, ST, DS.ProjectInfo.UnitSystem, MySoils, DS.ProjectInfo, False, Winst)
            If MyC <= 1 Then
                SetActiveWithFactorPressures(MyN, MyW, DS, Windex, ST, MyXML, WSEC, DRside)
            Else
                SetApparentPressures(MyN, MyW, DS, Windex, ST, MyXML, WSEC, DRside, Winst, P3)
            End If
        End Sub
        Public Shared Sub SetActiveWithFactorPressures(ByRef MyN As Integer, ByRef MyW As WallResults, ByRef DS As DesignSection,
                                            ByRef Windex As Integer, ByRef ST As Stage, ByRef MyXML As MyXML_Result,
                                            ByRef WSEC() As Wall, ByRef DRside As Integer)
            ' m is never below 1.25, the starting value inside ReturnStiffnessFactor.
            Dim m As Double = ReturnStiffnessFactor(DS, Windex, MyN, WSEC)
            MyXML.Add_SimpleText(" ")
            MyXML.Add_SimpleText("WMATA driving earth pressures, stage: " & ST.Name)
            MyXML.Add_SimpleEqual("Stiffness factor m", "", Round(m, 2), " ")

            MyXML.Add_SimpleText("For a case with cantilever or walls with one support, pressures set from active x " & Round(m, 3))
            MyXML.Add_SimpleEqual("Apparent pressures set as trapezoid, max. pressure from 0.2H to 0.8H and stiffness factor m", "", Round(m, 2), " ")

            ' In this branch m is applied through Drive_KaMult and no trapezoid is placed.
            Drive_KaMult(MyN, MyW, DRside, m)
        End Sub
        Public Shared Sub SetApparentPressures(ByRef MyN As Integer, ByRef MyW As WallResults, ByRef DS As DesignSection,
                                            ByRef Windex As Integer, ByRef ST As Stage, ByRef MyXML As MyXML_Result,
                                            ByRef WSEC() As Wall, ByRef DRside As Integer, ByRef Winst As WallInstance,
                                            ByRef P3 As Project3D_Deep)
            Dim m As Double = ReturnStiffnessFactor(DS, Windex, MyN, WSEC)
            ' The wall-specific factor is resolved here, so SetApparentPressuresBase can also be
            ' called with any externally chosen factor.
            SetApparentPressuresBase(MyN, MyW, ST, MyXML, DS.ProjectInfo, m, DRside, Winst, P3)
        End Sub
        Public Shared Sub SetApparentPressuresBase(ByRef MyN As Integer, ByRef MyW As WallResults, ByRef ST As Stage,
                                                ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation,
                                                ByRef StiffFactor As Double, ByRef DRSide As Integer,
                                                ByRef Winst As WallInstance, ByRef P3 As Project3D_Deep)
            Dim iA As Integer = -1
            Dim ELgr As Double, ELexc As Double, Ystep As Integer = 0, iExc As Integer = 0
            Dim H As Double, YK As Double, Yb As Double, P_Max As Double, Pact As Double, P_ActMax As Double
            Dim Ysep As String = vbTab & vbTab

            ' Fills ELexc, ELgr, H, iExc and Ystep by reference; Ystep is the node used below as
            ' the excavation level for stresses and for the end of the integration.
            SetExcavationLevelsAndIndexes(ST, MyW, ELexc, ELgr, H, DRSide, iExc, Ystep)

            ' Effective and total vertical stress at the excavation node are read from the left or
            ' right arrays, matching DRSide; both values are only reported.
            If DRSide <= 0 Then
                Pact = MyW.SvL(Ystep, MyN)
            Else
                Pact = MyW.SvR(Ystep, MyN)
            End If

            Dim SvT As Double
            Dim nValue As Integer = DRSide
            If nValue <= 0 Then
                SvT = MyW.SvTL(Ystep, MyN)
            ElseIf nValue > 0 Then
                SvT = MyW.SvTR(Ystep, MyN)
            End If

            MyXML.Add_SimpleText(" ")
            MyXML.Add_SimpleText("WMATA apparent driving earth pressures, stage: " & ST.Name)
            MyXML.Add_SimpleText("Excavation height H= " & Round(H, 3) & ", Surface ELtop: = " & Round(ELgr, 3) & ", Excavation ELexc: " & Round(ELexc, 3))

            MyXML.Add_SimpleEqual("Total vertical stress " & GREEK_Sigma, "vt.Bot", Round(SvT, 3), MyI.UnitS & " at excavation level.")
            MyXML.Add_SimpleEqual("Effective vertical stress " & GREEK_Sigma, "ve.Bot", Round(Pact, 3), MyI.UnitS & " at excavation level.")

            MyXML.Add_SimpleEqual("Apparent pressures set as trapezoid, max. pressure from 0.2H to 0.8H and stiffness factor m", "", Round(StiffFactor, 2), " ")

            '*Set Max and Min pressures
            Dim CalcQMAX As Boolean = True, Pmax_Top As Double, Pmax_Bot As Double, Yone As Double, Ydelta As Double
            ' Top and bottom ramps are each 0.2H tall, so the constant peak spans from 0.2H to
            ' 0.8H below the surface.
            Pmax_Top = 0.2 * H
            Pmax_Bot = 0.2 * H

            Dim YTOP As Double = ELgr - Pmax_Top
            Dim YBOT As Double = ELexc + Pmax_Bot
            Drive_KaMult(MyN, MyW, DRSide, StiffFactor)
            'Find total Pressure 
            Dim P3Dl As Double, PMaxY3D As Double
            ' F is the active pressure integrated from node 0 down to Ystep; the apparent diagram
            ' must carry m times F.
            P3Dl = Integrate_ActivePressures(MyW, MyN, 0, Ystep, DRSide)
            PMaxY3D = P3Dl * StiffFactor
            ' A trapezoid with ramps a and b has area q(H - a/2 - b/2), so q = 2mF/(2H - a - b) =
            ' mF/0.8H here; for example H = 10, F = 5, m = 1.5 gives q = 15/16 = 0.9375, and
            ' 0.9375 x 8 = 7.5 = mF.
            Dim QMAX As Double = 2 * PMaxY3D / (2 * H - Pmax_Top - Pmax_Bot)
            MyXML.Add_TwoParameterFraction("Initial max. trap pressure q", "max.o", "2 x " & Round(StiffFactor, 3) & "F", "x.active", "1.6 H", "", Round(QMAX, 3), MyI.UnitS)

            Dim Himax As Double, ELgrMax As Double
            ' Himax comes back as the height from the highest ground inside the 1:1 influence zone
            ' to the excavation, which can exceed H when the ground rises behind the wall.
            ELgrMax = FindMaxElevationWithinInfluenceLine(MyN, ST, Winst, DRSide, MyI, Himax, Yone, P3)

            MyXML.Add_SimpleEqual("Max. ground elevation within 1:1 influence zone El", "gr.max", Round(ELgrMax, 3), MyI.UnitL)
            MyXML.Add_SimpleEqual("Max. H for min apparent pressures within 1:1 influence zone H", "max", Round(Himax, 3), MyI.UnitL)

            ' The minimum pressure rate is 25 psf per foot of Himax, raised to 29 when m exceeds
            ' 1.26; MinPressureOpts types 4 and 5 then force 25 or 29 regardless of m.
            Ydelta = 25 'psf
            If StiffFactor > 1.26 Then
                Ydelta = 29 'psf
            End If
            Select Case ST.MinPressureOpts.Type
                Case 4
                    Ydelta = 25 'psf
                Case 5
                    Ydelta = 29 'psf
            End Select

            Dim deltaPmin As Double, DelP_top_min As Double

            MyXML.Add_SimpleEqual("Min apparent pressure needs to be smaller than q", "min", Ydelta & " Hmax (ft)", " in psf")
            ' Divides by 1000 to turn psf into kips per square foot, the US stress unit the rest
            ' of the calculation uses.
            Ydelta /= 1000.0#
            'To define DeltaP
            If MyI.UnitSystem <> eUNIT_SYSTEM.US Then
                Dim myUCF As UnitConversion
                ' The UnitConvert index is one less than the UnitSystem value, and the rate is
                ' rescaled by the stress-to-length conversion ratio.
                myUCF = DetermineUnitConvertor(UnitConvert(0), UnitConvert(MyI.UnitSystem - 1))  'Is one less than the drop down
                Ydelta *= myUCF.S / myUCF.L
            End If
            ' Example: m = 1.5 selects 29 psf, giving 0.029 ksf per ft; with Himax = 20 ft the
            ' minimum peak is 0.58 ksf.
            DelP_top_min = Ydelta * Himax
            MyXML.Add_TwoParameterMultiply("q", "min", Round(Ydelta, 4), "", "H", "max", Round(DelP_top_min, 3), MyI.UnitS)

            ' The minimum only raises QMAX and never lowers it; the trapezoid is then placed with
            ' whichever peak is larger.
            If DelP_top_min > QMAX Then
                QMAX = Max(QMAX, DelP_top_min)
            End If

            '*Set apparent earth pressure as trapezoid
            Drive_PlaceTrapezoidalPressures(MyN, DRSide, MyW, iExc, Ystep, H, Pmax_Top, Pmax_Bot, QMAX)

        End Sub

        ''' <summary>
        ''' Takes the largest factor among the base wall section, when it is active at this stage,
        ''' and every wall element on this wall that is active at stage MyN. The result is never
        ''' below 1.25.
        ''' </summary>
        Public Shared Function ReturnStiffnessFactor(ByRef DS As DesignSection, ByRef Windex As Integer, ByRef MyN As Integer, ByRef WSEC() As Wall)
            Dim Factor_CantileverorOneSupport As Double = 1.25
            Dim kMax As Double

            'Find base wall Stiffness factor
            If DS.Staging(Windex).S(MyN).BaseWallIsActive Then
                kMax = Max(Factor_CantileverorOneSupport, ReturnStiffnessFactor(WSEC(DS.MyWallIndex(Windex))))
                Factor_CantileverorOneSupport = kMax
            End If
            If DS.WallElements Is Nothing = False Then
                For N As Integer = 0 To DS.WallElements.Count - 1
                    If DS.WallElements(N).IsActive(MyN) And DS.WallElements(N).WallIndex = Windex Then
                        ' WallProperty may hold fewer entries than there are stages, so the stage
                        ' index is clamped to its last entry.
                        Dim NN As Integer = Min(MyN, DS.WallElements(N).WallProperty.GetUpperBound(0))
                        Dim iwSec As Integer = DS.WallElements(N).WallProperty(NN)
                        kMax = Max(Factor_CantileverorOneSupport, ReturnStiffnessFactor(WSEC(iwSec)))
                        Factor_CantileverorOneSupport = kMax
                    End If
                Next
            End If
            ReturnStiffnessFactor = Factor_CantileverorOneSupport
        End Function
        ''' <summary>
        ''' Wall types 2 through 5 get 1.5; every other type gets 1.25.
        ''' </summary>
        Public Shared Function ReturnStiffnessFactor(ByRef myW As Wall) As Double
            Dim Factor_CantileverorOneSupport As Double = 1.25
            If myW.WallType = 2 Or myW.WallType = 3 Or myW.WallType = 4 Or myW.WallType = 5 Then 'Anchored or One support
                Factor_CantileverorOneSupport = 1.5
            End If
            ReturnStiffnessFactor = Factor_CantileverorOneSupport
        End Function
        ''' <summary>
        ''' Returns the highest ground elevation inside a 1:1 zone that starts DeltaH below the
        ''' excavation at the wall. MaxH receives that elevation minus the excavation level, and
        ''' xLIM1 receives the X where the 45-degree line leaves the ground.
        ''' </summary>
        Public Shared Function FindMaxElevationWithinInfluenceLine(ByRef MyN As Integer, ByRef ST As Stage, ByRef MyW As WallInstance, ByRef DR_SIDE As Integer, ByRef MyI As ProjectInformation, ByRef MaxH As Double, ByRef xLIM1 As Double, ByRef P3 As Project3D_Deep) As Double
            Dim GL As Double
            GL = DesignSection.GetGroundLevel(ST)
            Dim EL As Double
            EL = DesignSection.GetExcavationLevel(ST)
            MaxH = GL - EL
            Dim XOrigin As Double
            Dim hasUniformSurface As Boolean
            If DR_SIDE <= 0 Then
                hasUniformSurface = SingleStageSurfaceAlpha(XOrigin, ST, True)
            Else
                hasUniformSurface = SingleStageSurfaceAlpha(XOrigin, ST, False)
            End If

            Dim ptList As New List(Of NODE)
            Dim ptN As NODE, ptAXIS As Double

            ' DeltaH is 2 when UnitSystem is 1 or less, and otherwise 0.61, which is 2 ft (0.6096
            ' m) rounded.
            Dim DeltaH As Double = 2
            If MyI.UnitSystem > 1 Then
                DeltaH = Round(0.6096, 2)
            End If
            Dim DeltaPt As Double
            ' Fallback horizontal reach of the 45-degree line when no surface intersection is
            ' found; it equals the vertical rise, e.g. GL = 100, EL = 80, DeltaH = 2 gives 22.
            DeltaPt = GL - EL + DeltaH

            Dim XY1 As Double

            ' With a uniform surface and an origin that rounds to 0, only the limit X is searched;
            ' GL is returned unchanged and MaxH keeps GL - EL.
            If hasUniformSurface And Round(XOrigin, 2) = 0 Then
                ptN.Y = EL - DeltaH
                If DR_SIDE <= 0 Then
                    Dim Lnx As Integer = ST.SurfaceL.GetUpperBound(0)
                    ptN.X = ST.SurfaceL(Lnx).X
                    ' The wall sits at the last left-surface point, so the line is cast at 135
                    ' degrees, upward and away from the excavation toward lower X.
                    ptAXIS = PI * 3 / 4
                    ptList = VectorSurfaceLineIntersect(ptN, ptAXIS, ST.SurfaceL, True)
                    ' The default limit is the wall X minus DeltaPt, e.g. a wall at X = 0 with
                    ' DeltaPt = 22 gives -22; the first intersection replaces it when one exists.
                    XY1 = ST.SurfaceL(Lnx).X - DeltaPt
                    If ptList.Count > 0 Then
                        XY1 = ptList(0).X
                    End If
                Else
                    ' On the right side the wall is the first right-surface point, and the line
                    ' runs at 45 degrees toward higher X.
                    XY1 = ST.SurfaceR(0).X + DeltaPt
                    ptN.X = ST.SurfaceR(0).X
                    ptAXIS = PI / 4
                    ptList = VectorSurfaceLineIntersect(ptN, ptAXIS, ST.SurfaceR, False)
                    If ptList.Count > 0 Then
                        XY1 = ptList(0).X
                    End If
                End If
                xLIM1 = XY1
                Return GL
            Else
                'Find Limit at elevation so surface is not defined yet
                ptN.Y = EL - DeltaH 'make limit point 2 ft below excavation level
                If DR_SIDE <= 0 Then
                    Dim Lnx As Integer = ST.SurfaceL.GetUpperBound(0)
                    ptN.X = ST.SurfaceL(Lnx).X
                    ptAXIS = PI * 3 / 4
                    ptList = VectorSurfaceLineIntersect(ptN, ptAXIS, ST.SurfaceL, True)
                    XY1 = ST.SurfaceL(Lnx).X - DeltaPt
                    If ptList.Count > 0 Then
                        XY1 = ptList(0).X
                    End If
                    ' GL starts as the surface height at the limit and is raised to any
                    ' left-surface vertex between the limit and the wall, so peaks inside the zone
                    ' count.
                    GL = Y_Surface(MyN, XY1, ST, MyW, P3, False)
                    For N As Integer = Lnx To 0 Step -1
                        If ST.SurfaceL(N).X >= XY1 Then
                            GL = Max(GL, ST.SurfaceL(N).Y)
                        End If
                    Next
                Else
                    Dim Lnx As Integer = ST.SurfaceR.GetUpperBound(0)
                    XY1 = ST.SurfaceR(0).X + DeltaPt
                    ptN.X = ST.SurfaceR(0).X
                    ptAXIS = PI / 4
                    ptList = VectorSurfaceLineIntersect(ptN, ptAXIS, ST.SurfaceR, False)
                    If ptList.Count > 0 Then
                        XY1 = ptList(0).X
                    End If
                    GL = Y_Surface(MyN, XY1, ST, MyW, P3, False)
                    ' Mirror of the left search: vertices from the wall out to the limit X are
                    ' checked.
                    For N As Integer = 0 To Lnx
                        If ST.SurfaceR(N).X <= XY1 Then
                            GL = Max(GL, ST.SurfaceR(N).Y)
                        End If
                    Next
                End If
                ' Unlike the uniform branch, MaxH here reflects the highest ground found inside
                ' the zone.
                MaxH = GL - EL
                xLIM1 = XY1
                Return GL
            End If
        End Function
        ''' <summary>
        ''' Spreads one vertical load resultant Q into a lateral pressure profile between the load
        ''' elevation and the excavation. X_FROM_WALL is the horizontal distance from the wall, and
        ''' the optional footing width and position limit the load to a band along the wall's Y.
        ''' </summary>
        Public Shared Sub SetWMATAsurcharge(ByRef MyN As Integer, ByRef Q As Double, ByRef DR_SIDE As Integer, ByRef ST As Stage, ByRef MyW As WallResults, ByRef LOAD_TYPE As Integer, ByRef LOAD_ELEV As Double, ByRef X_FROM_WALL As Double, Optional ByRef Bfooting As Double = -1, Optional ByRef Yfooting As Double = -1)
            Dim PfromSurcharge As Double, SIDE_FACTOR As Double
            Dim FACT_B As Double, CONSTANT_A As Double, MULT_DELTA_Q As Double, FACTOR_DELTA_Q As Double
            Dim SurchargeInfluence As Double

            Dim ExcHeight As Double = DesignSection.GetExcavationHeight(ST)
            ' Nothing is added when there is no excavation, or when the load sits at or below the
            ' excavation level.
            If ExcHeight <= 0 Then Exit Sub
            Dim SurLevel As Double = DesignSection.GetGroundLevel(ST)
            Dim ExcLevel As Double = SurLevel - ExcHeight

            If LOAD_ELEV <= ExcLevel Then Exit Sub
            Dim LoadDepth As Double = LOAD_ELEV - ExcLevel
            If LoadDepth <= 0.0# Then Exit Sub
            ' CX is horizontal distance over the vertical depth to the excavation; FACTOR_DELTA_Q
            ' below is the same ratio.
            Dim CX As Double = X_FROM_WALL / LoadDepth

            Dim IINX_LOAD_BOT As Integer = Find_iAtEL(MyW.EL, LOAD_ELEV)
            Dim iExc As Integer = Find_iExc(MyW, ST)
            IINX_LOAD_BOT = Max(IINX_LOAD_BOT, 0)
            Dim iSlash As Integer = 1
            Dim ConstantK As Double, MULTpDELTAq As Double
            ' FACT_B sets how far below the load the peak sits, CONSTANT_A sets the value left at
            ' the excavation, and ConstantK with MULTpDELTAq set the peak's decline with CX; an
            ' unknown code leaves all of them at zero, so P is zero and the sub exits.
            Select Case LOAD_TYPE
                Case LOADTYPE_INDIVIDUAL_FOOTING_AS_POINTLOAD
                    FACT_B = 0.6
                    CONSTANT_A = 0.4
                    ConstantK = 2.1
                    MULTpDELTAq = 1.8
                    iSlash = 2
                Case LOADTYPE_CONTINUOUS_FOOTING_AS_LINELOAD_PARALLEL
                    FACT_B = 0.4
                    CONSTANT_A = 0.25
                    ConstantK = 1.1
                    MULTpDELTAq = 0.5
                Case LOADTYPE_AERIAL_LOAD
                    FACT_B = 0.6
                    CONSTANT_A = 0.25
                    ConstantK = 0.8
                    MULTpDELTAq = 0.5
                Case LOADTYPE_CONTINOUS_FOOTING_AS_LINELOAD_PERPENDICULAR
                    FACT_B = 0.6
                    CONSTANT_A = 0.4
                    ConstantK = 1.4
                    MULTpDELTAq = 1.2
                    iSlash = 2
            End Select

            FACTOR_DELTA_Q = X_FROM_WALL / LoadDepth

            ' Because FACTOR_DELTA_Q x LoadDepth equals X_FROM_WALL, the peak lies FACT_B times
            ' the horizontal distance below the load; a peak at or below the excavation adds
            ' nothing.
            Dim ELmaxPressure As Double = LOAD_ELEV - FACT_B * FACTOR_DELTA_Q * LoadDepth
            If ELmaxPressure <= ExcLevel Then Exit Sub

            MULT_DELTA_Q = ConstantK - MULTpDELTAq * FACTOR_DELTA_Q

            ' The sign follows the side: DR_SIDE -1 (left) gives positive pressure, +1 gives
            ' negative, and 0 gives zero, which exits below.
            SIDE_FACTOR = -DR_SIDE

            ' Example for a parallel line load: Q = 2, depth 20, X = 4 gives CX = 0.2, multiplier
            ' 1.1 - 0.5 x 0.2 = 1.0, and P = 0.1 in magnitude; the multiplier reaches zero once CX
            ' is 2.2 or more.
            PfromSurcharge = SIDE_FACTOR * Max(MULT_DELTA_Q, 0.0#) * Q / LoadDepth ^ iSlash 'Prth PRESSURE IS FOOTING PRESSURE AT WALL

            ' The value at the excavation is a fraction of the peak, e.g. 0.25 x 0.2 x 0.1 = 0.005
            ' for the example above.
            SurchargeInfluence = CONSTANT_A * CX * PfromSurcharge

            If PfromSurcharge = 0 Then Exit Sub '*PLACE SURCHUNGING OR FOUNDATION LOADS ON DRIVING SIDE OF WALL

            Dim iMaxPressure As Integer = Find_iAtEL(MyW.EL, ELmaxPressure)
            ' The peak node is forced at least one node below the load node, so the first ramp
            ' spans more than one node.
            iMaxPressure = Max(IINX_LOAD_BOT + 1, iMaxPressure)

            'The located pressure that starts off as existing or previously placed pressure from surcharges or point loads plus change in pressure with depth
            Dim locP As Double
            Dim YB As Double, YT As Double
            Dim Yc As Double, yC1 As Double
            Dim deltaY As Double, factorY As Double

            ' For footings, pressure is full within B/3 of the footing's Y and falls linearly to
            ' zero at 5/6 B; e.g. B = 6 at Y = 0 gives full pressure within 2, zero beyond 5, and
            ' half at 3.5.
            If Bfooting > 0.0# Then
                YT = Yfooting + 5 / 6 * Bfooting
                YB = Yfooting - 5 / 6 * Bfooting
                Yc = Yfooting + Bfooting / 3
                yC1 = Yfooting - Bfooting / 3

                If MyW.y <= YB Or MyW.y >= YT Then Exit Sub
                factorY = 1
                If MyW.y > YB And MyW.y < yC1 Then factorY = (MyW.y - YB) / (1 / 2 * Bfooting)
                If MyW.y > Yc And MyW.y < YT Then factorY = (YT - MyW.y) / (1 / 2 * Bfooting)
                PfromSurcharge = PfromSurcharge * Abs(factorY)
            End If

            ' First segment rises linearly from zero at the load node to the peak at iMaxPressure;
            ' higher indexes are treated as lower elevations.
            For nn As Integer = IINX_LOAD_BOT To iMaxPressure
                locP = (MyW.EL(IINX_LOAD_BOT) - MyW.EL(nn)) * PfromSurcharge / (MyW.EL(IINX_LOAD_BOT) - MyW.EL(iMaxPressure))
                MyW.QpresI(nn, MyN) += locP
                MyW.QpresJ(nn, MyN) += locP
            Next

            ' Second segment falls linearly from the peak to the excavation value, measured
            ' against ExcLevel rather than the node elevation at iExc.
            For nn As Integer = iMaxPressure + 1 To iExc - 1
                locP = PfromSurcharge - (MyW.EL(iMaxPressure) - MyW.EL(nn)) * (PfromSurcharge - SurchargeInfluence) / (MyW.EL(iMaxPressure) - ExcLevel)
                MyW.QpresI(nn, MyN) += locP
                MyW.QpresJ(nn, MyN) += locP
            Next
            ' At the excavation node only the QpresI entry receives the residual value.
            MyW.QpresI(iExc, MyN) += SurchargeInfluence
            Exit Sub
        End Sub
        ''' <summary>
        ''' Builds the influence-zone slice for this stage and side, then delegates to the overload
        ''' that takes a ready SlidingSurface.
        ''' </summary>
        Public Shared Sub CalculateStripSurcharge(ByRef S As Surcharge, ByRef MyN As Integer, ByRef DR_SIDE As Integer, ByRef ST As Stage,
                                          ByRef MyW As WallResults, ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode,
                                          ByRef SoilCaseIndx As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef LF As Double,
                                          ByRef Winst As WallInstance, ByRef P3 As Project3D_Deep)
            Dim mySurface As New SlidingSurface()
            Dim Xlim As Double
            mySurface = SetInflunceZoneAsSlidingSurface(MyN, ST, Winst, DR_SIDE, DS, Xlim, P3)        'Set InfluenceZone
            CalculateStripSurcharge(S, MyN, DR_SIDE, ST, MyW, DS, tempUserCode, SoilCaseIndx, UseStandardFactorB, StandardFactor, LF, mySurface, P3)
        End Sub
        Public Shared Sub CalculateStripSurcharge(ByRef S As Surcharge, ByRef MyN As Integer, ByRef DR_SIDE As Integer, ByRef ST As Stage, ByRef MyW As WallResults, ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef SoilCaseIndx As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef LF As Double, ByRef inS As SlidingSurface, ByRef P3 As Project3D_Deep)
            'MOD_GENERAL_SLOPE_STABLE ASSUMES 45 DEG SPREAD PLANE
            'SET STRIP SURCHARGE 2 PARAMETERS PLACED ON PLANAR SPREAD PROJECTION PARALLEL TO BASE STABILITY PLANE
            If S.IsOnWall Then Exit Sub
            ' Surcharges on the wall or flagged as field surcharges are skipped, so they add no
            ' pressure here.
            If S.IsFieldSurcharge Then Exit Sub
            ' Xlim is the wall's X on the driving side: the last left-surface point or the first
            ' right-surface point.
            Dim I As Integer = ST.SurfaceL.GetUpperBound(0)
            Dim Xlim As Double = ST.SurfaceL(I).X
            If DR_SIDE > 0 Then Xlim = ST.SurfaceR(0).X
            Dim skewA As Double, skewB As Double
            ' QP is the strip load's vertical resultant inside the single influence slice; skewA
            ' and skewB are filled but not used afterwards.
            Dim QP As Double = inS.Qy_StripLoad(MyN, S, inS.Slices(0).Xs1, inS.Slices(0).Zs1, inS.Slices(0).Xs2, inS.Slices(0).Zs2, inS.Slices(0).ZT1, inS.Slices(0).ZT2,
                                                 DS, skewA, skewB, LF, P3)
            If QP = 0.0# Then Exit Sub
            Dim Xpt As Double, Ypt As Double
            ' The strip edge nearer the wall is used: index 1 on the left side and index 0 on the
            ' right.
            If DR_SIDE <= 0 Then
                Xpt = S.X(1)
                Ypt = S.Z(1, MyN)
            Else
                Xpt = S.X(0)
                Ypt = S.Z(0, MyN)
            End If
            ' Despite its name, this is the horizontal distance from the strip edge to the wall,
            ' passed as X_FROM_WALL.
            Dim LoadDepth As Double = Abs(Xlim - Xpt)

            SetWMATAsurcharge(MyN, QP, DR_SIDE, ST, MyW, LOADTYPE_CONTINUOUS_FOOTING_AS_LINELOAD_PARALLEL, Ypt, LoadDepth)
        End Sub

        ''' <summary>
        ''' Builds the influence-zone slice for this stage and side, then delegates to the overload
        ''' that takes a ready SlidingSurface.
        ''' </summary>
        Public Shared Sub CalculateLineLoad(ByRef S As LineLoad, ByRef MyN As Integer, ByRef DR_SIDE As Integer, ByRef ST As Stage,
                                            ByRef MyW As WallResults, ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode,
                                            ByRef SoilCaseIndx As Integer, ByRef UseStandardFactorB As Boolean,
                                            ByRef StandardFactor As Double, ByRef LF As Double, ByRef Winst As WallInstance,
                                            ByRef P3 As Project3D_Deep)
            Dim mySurface As New SlidingSurface()
            Dim Xlim As Double
            mySurface = SetInflunceZoneAsSlidingSurface(MyN, ST, Winst, DR_SIDE, DS, Xlim, P3)        'Set InfluenceZone
            CalculateLineLoad(S, MyN, DR_SIDE, ST, MyW, DS, tempUserCode, SoilCaseIndx, UseStandardFactorB, StandardFactor, LF, mySurface, P3)
        End Sub
        Public Shared Sub CalculateLineLoad(ByRef S As LineLoad, ByRef MyN As Integer, ByRef DR_SIDE As Integer, ByRef ST As Stage, ByRef MyW As WallResults, ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef SoilCaseIndx As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef LF As Double, ByRef inS As SlidingSurface, ByRef P3 As Project3D_Deep)
            'MOD_GENERAL_SLOPE_STABLE ASSUMES 45 DEG SPREAD PLANE
            'SET STRIP SURCHARGE 2 PARAMETERS PLACED ON PLANAR SPREAD PROJECTION PARALLEL TO BASE STABILITY PLANE
            If S.IsOnWall Then Exit Sub
            Dim I As Integer = ST.SurfaceL.GetUpperBound(0)
            Dim Xlim As Double = ST.SurfaceL(I).X
            If DR_SIDE > 0 Then Xlim = ST.SurfaceR(0).X
            Dim QP As Double
            ' The load is summed on outS, a new surface filled from inS by Copy and CopySlices;
            ' the total is read back from outS.
            Dim outS As New SlidingSurface
            inS.Copy(inS, outS)
            inS.CopySlices(inS, outS)
            outS.Qy_LineLoad(MyN, S, DS, inS, LF, P3)
            QP = outS.GetTotalQyLoad()

            If QP = 0.0# Then Exit Sub
            Dim Xpt As Double, Ypt As Double
            Xpt = S.X
            Ypt = S.Z(MyN)
            ' A horizontal distance, passed as X_FROM_WALL; line loads use the same parallel
            ' coefficients as strips.
            Dim LoadDepth As Double = Abs(Xlim - Xpt)

            SetWMATAsurcharge(MyN, QP, DR_SIDE, ST, MyW, LOADTYPE_CONTINUOUS_FOOTING_AS_LINELOAD_PARALLEL, Ypt, LoadDepth)
        End Sub

        ''' <summary>
        ''' Takes the part of the footing load inside the influence slice and within y3Dmin to
        ''' y3Dmax, scaled by LF. It then applies that part as a point load located at the footing
        ''' edge nearest the wall.
        ''' </summary>
        Public Shared Sub CalculateFootingLoad(ByRef F As Footing, ByRef MyN As Integer, ByRef DR_SIDE As Integer, ByRef ST As Stage, ByRef MyW As WallResults, ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef SoilCaseIndx As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef LF As Double, ByRef y3Dmin As Double, ByRef y3Dmax As Double, ByRef Winst As WallInstance, ByRef P3 As Project3D_Deep)
            Dim mySurface As New SlidingSurface()
            Dim Xlim As Double
            mySurface = SetInflunceZoneAsSlidingSurface(MyN, ST, Winst, DR_SIDE, DS, Xlim, P3)        'Set InfluenceZone

            Dim QP As Double = LF * P_FootingWithinSlice(F, MyN, y3Dmin, y3Dmax, mySurface.Slices(0).Xs1, mySurface.Slices(0).Xs2, DS, mySurface.Slices(0).Zs1, mySurface.Slices(0).Zs2, P3)
            If QP = 0.0# Then Exit Sub

            Dim I As Integer = ST.SurfaceL.GetUpperBound(0)
            Dim Xlim2 As Double = ST.SurfaceL(I).X
            If DR_SIDE > 0 Then Xlim2 = ST.SurfaceR(0).X
            ' Moves from the footing centre by half the rotated footprint toward the wall, e.g. Bx
            ' = 4 with THETA = 0 gives F.x + 2 on the left side and F.x - 2 on the right.
            Dim Xpt As Double = F.x - DR_SIDE * ((F.Bx / 2) * Cos(RAD(F.THETA)) + (F.By / 2) * Sin(RAD(F.THETA)))
            Dim Ypt As Double
            ' The projected footprint width, |Bx cos| + |By sin|, is passed as Bfooting, so it
            ' sets the extent of the band along Y.
            Dim boxR As Double = Abs(F.Bx * Cos(RAD(F.THETA))) + Abs(F.By * Sin(RAD(F.THETA)))
            Ypt = F.z(MyN)
            Dim LoadDepth As Double = Abs(Xlim2 - Xpt)

            SetWMATAsurcharge(MyN, QP, DR_SIDE, ST, MyW, LOADTYPE_INDIVIDUAL_FOOTING_AS_POINTLOAD, Ypt, LoadDepth, boxR, F.y)
        End Sub
        ''' <summary>
        ''' Builds a one-slice surface whose base runs from the ground at the influence limit down
        ''' to DeltaH below the excavation at the wall. XlimSearch returns that limit X.
        ''' </summary>
        Public Shared Function SetInflunceZoneAsSlidingSurface(ByRef MyN As Integer, ByRef ST As Stage, ByRef MyW As WallInstance, ByRef DR_SIDE As Integer, ByRef DS As DesignSection, ByRef XlimSearch As Double, ByRef P3 As Project3D_Deep) As SlidingSurface
            Dim mySurface As SlidingSurface = New SlidingSurface()
            Dim ymax As Double, Y1 As Double
            Dim Himax As Double
            ymax = FindMaxElevationWithinInfluenceLine(MyN, ST, MyW, DR_SIDE, DS.ProjectInfo, Himax, Y1, P3)

            ReDim mySurface.Slices(0)
            mySurface.Slices(0) = New SlopeSlice(0)
            Dim DeltaH As Double = 2
            If DS.ProjectInfo.UnitSystem > 1 Then
                DeltaH = Round(0.6096, 2)
            End If

            ' On the left side Xs1 is the far limit and Xs2 is the wall; ZT2 is the ground level,
            ' and Zs2 is the excavation level minus DeltaH.
            If DR_SIDE <= 0 Then
                mySurface.Slices(0).Xs1 = Y1
                mySurface.Slices(0).Zs1 = Y_Surface(MyN, Y1, ST, MyW, P3, False)
                Dim I As Integer = ST.SurfaceL.GetUpperBound(0)
                mySurface.Slices(0).Xs2 = ST.SurfaceL(I).X
                mySurface.Slices(0).ZT1 = mySurface.Slices(0).Zs1
                mySurface.Slices(0).ZT2 = DesignSection.GetGroundLevel(ST)
                mySurface.Slices(0).Zs2 = DesignSection.GetExcavationLevel(ST) - DeltaH
            Else
                ' The right side mirrors this: Xs1 is the wall and Xs2 is the far limit, so Xs1
                ' stays the smaller X on both sides.
                mySurface.Slices(0).Xs2 = Y1
                mySurface.Slices(0).Zs2 = Y_Surface(MyN, Y1, ST, MyW, P3, False)
                mySurface.Slices(0).ZT2 = mySurface.Slices(0).Zs2
                mySurface.Slices(0).Xs1 = ST.SurfaceR(0).X

                mySurface.Slices(0).ZT1 = DesignSection.GetGroundLevel(ST)
                mySurface.Slices(0).Zs1 = DesignSection.GetExcavationLevel(ST) - DeltaH
            End If
            XlimSearch = Y1
            Return mySurface
        End Function

    End Class
End Module
