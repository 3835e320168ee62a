''' <summary>The pile analysis: axial capacity, load-settlement and lateral P-y (beam on springs) analysis of a pile.</summary>
Module MOD_PileAnalysisCalculator

    ''' <summary>Resistance combination of a soil code case for piles / helical piles (index into the code's pile resistance factors).</summary>
    Public Enum PileRcombinationEnum
        SkinResistanceGoverns = 0
        EndBearingGoverns = 1
    End Enum

    Public Enum PileResistanceEstimations
        PileCompRes_STATIC = 0
        HelicalCompRes_STATIC = 1
    End Enum

    Public Enum ePileLoadCombo
        LRFD = 0
    End Enum

    Public Enum eHelicalLoadCombo
        LRFD = 0
    End Enum

    ''' <summary>Axial load - displacement response: loads P at displacements y.</summary>
    Public Class PYresponse
        ''' <summary>
        ''' Both arrays start empty rather than Nothing, so their Length can be read right away.
        ''' </summary>
        Public P() As Double = {}
        Public y() As Double = {}
    End Class

    ''' <summary>Lateral (group) reduction factors of a pile, per stage.</summary>
    Public Class PYred
        Public Pred As New List(Of Double)

        ''' <summary>Share of the group load carried by pile i in stage iST: its reduction factor over the sum of all piles'.</summary>
        Public Shared Function GetShareOfLoad(ByRef L() As PYred, ByVal iST As Integer, ByVal i As Integer) As Double
            ' Take factors of 1, 0.8 and 0.6. They sum to 2.4, so pile 1 carries 0.8 / 2.4 =
            ' 0.333. A zero or negative sum gives 0.
            If L Is Nothing OrElse i < 0 OrElse i > L.GetUpperBound(0) Then Return 0
            Dim Sum As Double = 0
            For Each P As PYred In L
                ' Nothing entries add nothing to the sum. A Nothing pile i still gets factor 1
                ' from StageFactor, over the others' sum.
                If P IsNot Nothing Then Sum += StageFactor(P, iST)
            Next
            If Sum <= 0 Then Return 0
            Return StageFactor(L(i), iST) / Sum
        End Function

        Private Shared Function StageFactor(ByVal P As PYred, ByVal iST As Integer) As Double
            ' A pile with no factors counts as 1. A stage past the list uses the last factor, and
            ' a negative stage uses the first.
            If P Is Nothing OrElse P.Pred Is Nothing OrElse P.Pred.Count = 0 Then Return 1
            Return P.Pred(Math.Max(0, Math.Min(iST, P.Pred.Count - 1)))
        End Function
    End Class

    ''' <summary>Analysis types of a single pile in layered soil (values of LateralAssumptions.AnalysisType).</summary>
    Public Class PileAnalysisSingleLayer
        Public Enum AnalysisTypes
            WinklerModel = 3
            UseControling = 4
        End Enum
    End Class

    ''' <summary>
    ''' Analyses a pile: geotechnical axial capacity (shaft friction and end bearing, or the helix
    ''' plates of a helical pile), the axial force with depth, the load-settlement curve, the
    ''' lateral response of the pile as a beam on soil springs (or the head push-over) and the
    ''' structural checks along the pile.
    ''' </summary>
    Public Class PileAnalysisCalculator
        Public OptpasfromFEM As Boolean
        Public femresults As Object
        ''' <summary>Depth along the pile of the push-over (0: the whole pile).</summary>
        Public PushOverCustomDepth As Double

        ''' <summary>Moment - axial force interaction envelopes (M at N) of the non-helical pile sections of the project.</summary>
        Public Shared Sub CalculateNHsectionMNenvelopes(ByRef DS As DesignSection, ByRef Mcap() As Double, ByRef Ncap() As Double, ByRef P3 As Project3D_Deep)
            ' For each section: the axial capacity A fy and the moment capacity Z fy of a solid
            ' circular section of its diameter (concrete: A fc, Z fc / 2).
            Dim L As List(Of Object) = If(P3 Is Nothing, Nothing, P3.NonHelicalSections)
            Dim n As Integer = If(L Is Nothing, 0, L.Count)
            ' Both arrays always have at least one entry, so with no sections Mcap(0) and Ncap(0)
            ' are 0.
            ReDim Mcap(Math.Max(n - 1, 0)), Ncap(Math.Max(n - 1, 0))
            If n = 0 Then Exit Sub
            Dim MyI As ProjectInformation = P3.GeneralInfo
            For i As Integer = 0 To n - 1
                ' A throwaway one-segment non-helical pile is built here, so that GetDiameterBasic
                ' reads the diameter of section i through its usual member names.
                Dim P As New MOD_PILE_DEEPFND.Helical_Pile With {.isHelical = False}
                P.Li.Add(New MOD_Lsection.Lsection(1, i))
                Dim D As Double = P.GetDiameterBasic(0, MyI, Nothing, L) * MyI.ConvDX
                ' The strength is converted as force over length squared.
                Dim f As Double = SectionStrength(L(i)) * MyI.ConvFY / (MyI.ConvDX * MyI.ConvDX)
                ' Take D = 0.5 and f = 250000. Ncap = 0.19635 × 250000 = 49087, and Mcap = π ×
                ' 0.125 / 32 × 250000 = 3068.
                Ncap(i) = Math.PI * D * D / 4 * f
                Mcap(i) = Math.PI * D ^ 3 / 32 * f
            Next
        End Sub

        Private Shared Function SectionStrength(ByVal O As Object) As Double
            ' Fy and fy come before Fc and fc, so a section that has a steel yield uses it rather
            ' than the concrete strength.
            For Each Nm As String In {"Fy", "fy", "Fc", "fc"}
                Try
                    Dim v As Object = CallByName(O, Nm, CallType.Get)
                    If v IsNot Nothing AndAlso IsNumeric(v) AndAlso CDbl(v) > 0 Then Return CDbl(v)
                Catch ex As Exception
                End Try
            Next
            Return 0
        End Function

        Public Sub Analyze(ByRef P3 As Project3D_Deep, ByRef MySoils() As Soil, ByRef DS As DesignSection, ByRef Pile As MOD_PILE_DEEPFND.Helical_Pile,
                           ByRef H As MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings, ByRef RES As MOD_HelicalPileResults.HelicalPileResults, ByRef MyB As Boring,
                           ByRef Loads As LoadGroup, ByRef TrapLoads As MOD_TrapLoadGroup.TrapLoadGroup, ByVal OptAxial As Boolean, ByVal OptB As Boolean, ByRef Pred As List(Of Double))
            ' Stages run from 0 to nSt inclusive, so the results must hold nSt + 1 entries. Stages
            ' that are inactive in the results are skipped.
            Dim nSt As Integer = DS.GetNumberOfStages()
            If RES Is Nothing Then RES = New MOD_HelicalPileResults.HelicalPileResults
            If RES.IsActive Is Nothing OrElse RES.IsActive.GetUpperBound(0) < nSt Then RES.Redim_ResultsNstages(nSt, True)
            For k As Integer = 0 To nSt
                If Not RES.IsActive(k) Then Continue For
                AnalyzeOneStage(P3, k, MySoils, DS, Pile, H, RES, MyB, Loads, TrapLoads, OptAxial, OptB, Pred)
            Next
            ' Ratios and envelopes are computed only after every stage, because they compare
            ' stages with each other.
            SetStressRatios_PYresponseList(DS, RES, Loads)
        End Sub

        Public Sub AnalyzeOneStage(ByRef P3 As Project3D_Deep, ByVal MyN As Integer, ByRef MySoils() As Soil, ByRef DS As DesignSection, ByRef Pile As MOD_PILE_DEEPFND.Helical_Pile,
                                   ByRef H As MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings, ByRef RES As MOD_HelicalPileResults.HelicalPileResults, ByRef MyB As Boring,
                                   ByRef Loads As LoadGroup, ByRef TrapLoads As MOD_TrapLoadGroup.TrapLoadGroup, ByVal OptAxial As Boolean, ByVal OptB As Boolean, ByRef Pred As List(Of Double))
            If RES Is Nothing Then RES = New MOD_HelicalPileResults.HelicalPileResults
            ' The results are resized here too, because the group and tension routines call this
            ' method directly for a single stage.
            Dim nSt As Integer = Math.Max(MyN, DS.GetNumberOfStages())
            If RES.Fx Is Nothing OrElse RES.Fx.GetUpperBound(0) < nSt Then RES.Redim_ResultsNstages(nSt, True)
            If H Is Nothing Then H = New MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings
            Dim MyI As ProjectInformation = DS.ProjectInfo
            Dim HA() As MOD_Helical.Helical_Anchor = If(P3 Is Nothing, Nothing, P3.HelicalAnchors)
            Dim NHS As List(Of Object) = If(P3 Is Nothing, Nothing, P3.NonHelicalSections)
            Dim Code As General_SoilCode
            ' The code is reset first, so a failing lookup of the stage's soil code leaves a reset
            ' code rather than a stale one.
            MOD_SoilCodes.Reset_SoilCode(Code)
            Try
                DS.Return_TempUserCode(MyN, DS.Return_CurrentUserSoilCode(), Code)
            Catch ex As Exception
            End Try

            ' --- points along the pile
            Dim L As Double = Pile.GetLength()
            If L <= 0 Then Exit Sub
            ' The number of elements is clamped between 10 and 200. There are n + 1 nodes, counted
            ' from the head.
            Dim n As Integer = Math.Max(10, Math.Min(H.nPoints, 200))
            Dim a As Double = Pile.Angle * Math.PI / 180
            Dim SP As New StressPoint
            ReDim SP.X(n), SP.Z(n), SP.D_Shaft(n), SP.PER(n), SP.tf_shaft(n), SP.c(n), SP.SVeff(n), SP.PYpileRES(n), SP.SL(n)
            Dim Zd(n) As Double
            ' A pile 20 long with 40 elements has nodes every 0.5 along its axis.
            Dim dL As Double = L / n
            Dim Sx As New MOD_SlopeStabl.SlidingSurface
            Dim Gx() As Double = Nothing, Gz() As Double = Nothing
            Sx.SetGroundSurfaceArray(MyN, DS, Gx, Gz, False)
            Dim Es(n) As Double, fsh(n) As Double, qtip As Double = 0
            For i As Integer = 0 To n
                Zd(i) = i * dL
                SP.X(i) = Pile.X + Zd(i) * Math.Cos(a)
                SP.Z(i) = Pile.Z - Zd(i) * Math.Abs(Math.Sin(a))   ' down from the head: a support element's angle is negative downwards, a pile's positive
                ' Every node uses the diameter of the first segment.
                SP.D_Shaft(i) = Pile.GetDiameterBasic(0, MyI, HA, NHS) * MyI.ConvDX
                SP.PER(i) = Math.PI * SP.D_Shaft(i)
                SP.SL(i).v = dL
                Dim zt As Double = MOD_SlopeStabl.SlopeInterpY(Gx, Gz, SP.X(i))
                ' Nodes at or above the ground surface keep zero stress, friction and stiffness,
                ' so they give the pile no resistance.
                If SP.Z(i) >= zt Then Continue For
                Dim So As Soil = Nothing
                Try
                    So = ModMain.SoilAt_XYZ(MyN, SP.X(i), SP.Z(i), DS, MyB, MySoils, Code, False, DS.UseCustomLineMode, False, False, Nothing, P3)
                Catch ex As Exception
                End Try
                If So Is Nothing Then Continue For
                Dim sv As Double = Sx.ColumnStress(MyN, SP.X(i), SP.Z(i), zt, DS, MyB, MySoils, Code, DS.UseCustomLineMode, P3)
                Dim u As Double = 0
                Try
                    ' Pore pressure is the water head above the node times the unit weight of
                    ' stage 0's water. A failing lookup leaves u at 0.
                    u = Math.Max(0, MODwater.Water_EL(MyN, SP.X(i), DS) - SP.Z(i)) * DS.Staging(0).Water.g * MyI.ConvG
                Catch ex As Exception
                End Try
                SP.SVeff(i) = Math.Max(sv - u, 0)
                ' An undrained soil works with phi = 0 and c = Su. A drained soil uses its
                ' friction angle and cohesion.
                Dim phi As Double = If(So.IsUndrained, 0, So.FR * Math.PI / 180)
                Dim c As Double = If(So.IsUndrained, So.Su, So.C) * MyI.ConvC
                SP.c(i) = c
                ' Unit shaft friction: adhesion plus K0 sv' tan(2/3 phi).
                fsh(i) = c + SP.SVeff(i) * (1 - Math.Sin(phi)) * Math.Tan(2 * phi / 3)
                SP.tf_shaft(i) = fsh(i)
                Es(i) = Math.Max(So.E, 0)
                If i = n Then
                    ' The end bearing uses Nc = 9 and Nq = e^(π tan phi) tan²(45° + phi/2). For
                    ' phi = 30°, Nq = 6.13 × 3 = 18.4.
                    Dim Nq As Double = Math.Exp(Math.PI * Math.Tan(phi)) * Math.Tan(Math.PI / 4 + phi / 2) ^ 2
                    qtip = c * 9 + SP.SVeff(i) * Nq
                End If
            Next

            ' --- geotechnical axial capacity
            Dim Shaft(n) As Double           ' ultimate shaft resistance from the head down to point i
            ' The integration uses the trapezoid rule, with Shaft(0) = 0. For equal fsh × PER of
            ' 10 at both ends of an element of 0.5, each element adds 5.
            For i As Integer = 1 To n
                Shaft(i) = Shaft(i - 1) + 0.5 * (fsh(i - 1) * SP.PER(i - 1) + fsh(i) * SP.PER(i)) * dL
            Next
            Dim Tip As Double = 0, TipT As Double = 0
            ' Atip starts as the full shaft area, which is kept for a non-helical pile.
            Dim Atip As Double = Math.PI * SP.D_Shaft(n) ^ 2 / 4
            If Pile.isHelical AndAlso HA IsNot Nothing AndAlso Pile.Index >= 0 AndAlso Pile.Index <= HA.GetUpperBound(0) AndAlso HA(Pile.Index) IsNot Nothing Then
                ' Each helix bears on the soil below (compression) or above (tension) it.
                Dim HX As MOD_Helical.Helical_Anchor = HA(Pile.Index)
                ' Plate positions are generated only when the pile has none, so existing depths
                ' are reused.
                If Pile.PlateDepths Is Nothing OrElse Pile.PlateDepths.Count = 0 Then Pile.GeneratePlatePositions(HA)
                Atip = 0
                For k As Integer = 0 To Pile.PlateDepths.Count - 1
                    Dim Pl As MOD_Helical.Helical_Plate = HX.Plate(k)
                    Dim Dh As Double = Pl.Dh * MyI.ConvDX
                    ' Without an effective area, the plate is an annulus. Dh = 0.3 on a shaft of
                    ' 0.1 gives π/4 × (0.09 − 0.01) = 0.0628.
                    Dim Ah As Double = If(Pl.AhelixEffective > 0, Pl.AhelixEffective * MyI.ConvDX * MyI.ConvDX, Math.PI / 4 * (Dh * Dh - SP.D_Shaft(n) ^ 2))
                    Atip += Ah
                    ' The plate takes the nearest node, since CInt rounds: a depth of 9.8 with dL
                    ' = 0.5 gives 19.6, so node 20.
                    Dim j As Integer = Math.Max(0, Math.Min(n, CInt(Pile.PlateDepths(k) / dL)))
                    ' A given Qs is used as it is. Otherwise the tip pressure is scaled by the
                    ' effective stress at the plate over that at the tip.
                    Dim q As Double = If(Pl.Qs > 0, Pl.Qs * MyI.ConvC, qtip * If(j = n, 1, Math.Max(SP.SVeff(j), 0.000001) / Math.Max(SP.SVeff(n), 0.000001)))
                    Tip += Ah * q
                    ' Each plate bears the same pressure in tension as in compression, so TipT
                    ' equals Tip for helical piles.
                    TipT += Ah * q
                Next
                RES.MyTipPlate = New MOD_Helical.Helical_Plate With {.Ah = Atip, .Dh = HX.Plate(0).Dh}
                ' Zeroing the shaft also makes the shedding of load with depth below use no
                ' friction.
                If HX.IncludeShaftFriction = 0 Then
                    For i As Integer = 0 To n
                        Shaft(i) = 0
                    Next
                End If
                ' The torque profile is computed only when kT is positive, which also avoids
                ' dividing by zero in the loop.
                RES.TorqueIsCalculated = HX.kT > 0
                If RES.TorqueIsCalculated Then
                    RES.Ztorque = CType(Zd.Clone(), Double())
                    ReDim RES.TtorqueCalc(n)
                    For i As Integer = 0 To n
                        ' Installation torque from the capacity Qu = kT T at that depth.
                        RES.TtorqueCalc(i) = (Shaft(i) + Tip * Math.Max(SP.SVeff(i), 0) / Math.Max(SP.SVeff(n), 0.000001)) / (HX.kT / Math.Max(MyI.ConvLD, 0.000001))
                    Next
                End If
            Else
                Tip = qtip * Atip
                TipT = 0
                RES.MyTipPlate = New MOD_Helical.Helical_Plate With {.Ah = Atip}
            End If
            ' FS is 2.5 unless the first pile setting gives a positive allowable factor. A failure
            ' reading the settings keeps 2.5.
            Dim FS As Double = 2.5
            Try
                If MOD_Piles.PileSettings IsNot Nothing AndAlso MOD_Piles.PileSettings.Length > 0 AndAlso MOD_Piles.PileSettings(0).FSallow > 0 Then FS = MOD_Piles.PileSettings(0).FSallow
            Catch ex As Exception
            End Try
            RES.PultGEO(MyN) = Shaft(n) + Tip
            RES.PultGEOtension(MyN) = Shaft(n) + TipT
            RES.PallGEO(MyN) = RES.PultGEO(MyN) / FS
            RES.PallGEOtension(MyN) = RES.PultGEOtension(MyN) / FS

            ' --- loads of the stage
            Dim Pcomp As Double = 0, Pten As Double = 0, Vh As Double = 0, Mh As Double = 0
            If Loads IsNot Nothing Then
                Try
                    ' Loads are recomputed when their stage arrays do not yet reach this stage.
                    If Loads.TotalLoadZcomp Is Nothing OrElse Loads.TotalLoadZcomp.GetUpperBound(0) < MyN Then Loads.CalculateAllLoadsAllStages(DS)
                    Pcomp = Math.Max(Loads.TotalLoadZcomp(MyN), 0)
                    Pten = Math.Min(Loads.TotalLoadZtension(MyN), 0)
                    ' The horizontal load is whichever of the largest and smallest total X load
                    ' has the greater magnitude, with its sign kept.
                    Vh = If(Math.Abs(Loads.TotalLoadXmax(MyN)) >= Math.Abs(Loads.TotalLoadXmin(MyN)), Loads.TotalLoadXmax(MyN), Loads.TotalLoadXmin(MyN))
                    Mh = Loads.TotalLoadMx(MyN)
                Catch ex As Exception
                End Try
            End If
            ' Fx is only filled when it is still zero, so an axial load already set, as by
            ' PerformPYAnalysisPilegroup, is kept.
            If RES.Fx(MyN) = 0 Then RES.Fx(MyN) = Pcomp
            ' FxTension is written only when there is tension, so an earlier tension value
            ' survives a stage without one.
            If Pten < 0 Then RES.FxTension(MyN) = Pten
            RES.LoadVx(MyN) = Vh

            ' --- axial force with depth (load shed in proportion to the shaft resistance)
            RES.Zdepth = CType(Zd.Clone(), Double())
            ReDim RES.FdepthCOMP(n), RES.FdepthTEN(n), RES.FdepthCOMP_ULT(n), RES.FdepthTEN_ULT(n)
            ' Both capacities are floored to avoid dividing by zero.
            Dim Qu As Double = Math.Max(RES.PultGEO(MyN), 0.000001), QuT As Double = Math.Max(RES.PultGEOtension(MyN), 0.000001)
            For i As Integer = 0 To n
                ' With Fx = 500 and a shaft that carries 40% of Qu above node i, the force there
                ' is 300.
                RES.FdepthCOMP(i) = RES.Fx(MyN) * (1 - Shaft(i) / Qu)
                RES.FdepthTEN(i) = Math.Abs(RES.FxTension(MyN)) * (1 - Shaft(i) / QuT)
                RES.FdepthCOMP_ULT(i) = RES.PultGEO(MyN) - Shaft(i)
                RES.FdepthTEN_ULT(i) = RES.PultGEOtension(MyN) - Shaft(i)
                SP.PYpileRES(i).Paxial = RES.FdepthCOMP(i)
                SP.PYpileRES(i).PaxialBot = RES.FdepthCOMP(Math.Min(i + 1, n))
            Next

            ' --- load-settlement curve (hyperbolic, half the capacity at 1% of the diameter)
            Dim PY As New PYresponse
            Const nY As Integer = 20
            ReDim PY.P(nY), PY.y(nY)
            Dim Dref As Double = Math.Max(SP.D_Shaft(0), 0.01)
            ' Dref is the larger of the shaft diameter and the helix diameter.
            If RES.MyTipPlate IsNot Nothing AndAlso RES.MyTipPlate.Dh > 0 Then Dref = Math.Max(Dref, RES.MyTipPlate.Dh * MyI.ConvDX)
            For j As Integer = 0 To nY
                Dim y As Double = 0.1 * Dref * j / nY
                PY.y(j) = y
                ' The curve is a hyperbola: at y = 0.01 Dref, P is half the capacity, and at the
                ' last point, 0.1 Dref, P is 10/11 of it. With Dref = 0.3, the points are every
                ' 0.0015.
                PY.P(j) = RES.PultGEO(MyN) * y / (0.01 * Dref + y)
            Next
            RES.PYresponse(MyN) = PY
            Dim Cr As New MOD_HelicalPileResults.PYcriteriaSet
            Cr.PY = New PYresponse() {PY}
            Cr.PallGEO = RES.PallGEO(MyN)
            ' This inverts the hyperbola at the allowable load. With FS = 2.5, P = 0.4 Pult, so y
            ' = 0.01 Dref × 0.4 / 0.6 = 0.0067 Dref.
            Cr.yALLGEO = If(RES.PultGEO(MyN) > Cr.PallGEO, 0.01 * Dref * Cr.PallGEO / (RES.PultGEO(MyN) - Cr.PallGEO), 0)
            Cr.Pult = New Double() {RES.PultGEO(MyN)}
            Cr.yUlt = New Double() {0.1 * Dref}
            Cr.HasPult = New Boolean() {True}
            RES.PYcriteria(MyN) = Cr

            ' --- lateral response on springs (per unit length k = Es x the group factor)
            Dim f As Double = 1
            ' The group factor of this stage is used, or of the last stage given when the list is
            ' shorter.
            If Pred IsNot Nothing AndAlso Pred.Count > 0 Then f = Pred(Math.Min(MyN, Pred.Count - 1))
            Dim Ksp(n) As Double
            For i As Integer = 0 To n
                ' Each spring is the tributary stiffness of its node, with half at the two ends.
                ' Es = 10000 and dL = 0.5 give 5000, and 2500 at the ends.
                Ksp(i) = Es(i) * f * dL * If(i = 0 OrElse i = n, 0.5, 1)
            Next
            Dim EI As Double = PileEI(Pile, MyI, HA, NHS)
            Dim Fixed As Boolean = H.LateralAssume.HeadIsFixedForRotation
            Dim Extra(n) As Double
            If TrapLoads IsNot Nothing Then
                Dim S0 As SoilCodeCase = If(Code.S IsNot Nothing AndAlso Code.S.Length > 0, Code.S(0), New SoilCodeCase)
                For i As Integer = 0 To n
                    ' The trapezoidal load's intensity at each depth is lumped onto the nodes with
                    ' the same tributary lengths as the springs.
                    Extra(i) = TrapLoads.IntensityAt(MyN, Zd(i), S0) * dL * If(i = 0 OrElse i = n, 0.5, 1)
                Next
            End If
            Dim Yd() As Double = Nothing, Mo() As Double = Nothing, Vo() As Double = Nothing
            ' With the head fixed against rotation, its moment is passed as 0, because the
            ' rotation constraint replaces that equation.
            BeamOnSprings(n, dL, EI, Ksp, Vh, If(Fixed, 0, Mh), Fixed, Extra, Yd, Mo, Vo)
            For i As Integer = 0 To n
                SP.PYpileRES(i).DX = Yd(i)
                ' The soil reaction is the spring force at the node's displacement.
                SP.PYpileRES(i).HReaction = Ksp(i) * Yd(i)
                SP.PYpileRES(i).MTOP = Mo(i)
                ' The bottom values come from the next node, so the last node reports its own
                ' values at both ends.
                SP.PYpileRES(i).MBOT = Mo(Math.Min(i + 1, n))
                SP.PYpileRES(i).VTOP = Vo(i)
                SP.PYpileRES(i).VBOT = Vo(Math.Min(i + 1, n))
            Next
            ' Push-over: the head force at each displacement of the settings (linear response).
            Dim Kh As Double = 0
            Dim Y1() As Double = Nothing, M1() As Double = Nothing, V1() As Double = Nothing
            ' A unit head force is applied with no other loads. Since the model is linear, the
            ' head stiffness is 1 over the head displacement: 0.002 gives Kh = 500.
            BeamOnSprings(n, dL, EI, Ksp, 1.0, 0, Fixed, Nothing, Y1, M1, V1)
            If Math.Abs(Y1(0)) > 0 Then Kh = 1.0 / Math.Abs(Y1(0))
            Dim LP As New MOD_HelicalPileResults.LateralPYresult
            Dim DXs() As Double = H.LateralAssume.DX
            ' When the settings give fewer than two displacements, defaults are set first, so the
            ' push-over always has points.
            If DXs Is Nothing OrElse DXs.Length < 2 Then
                H.LateralAssume.SetDefaultDX(MyI)
                DXs = H.LateralAssume.DX
            End If
            ReDim LP.PY(DXs.GetUpperBound(0))
            For j As Integer = 0 To DXs.GetUpperBound(0)
                LP.PY(j).DX = DXs(j)
                LP.PY(j).Fx = Kh * DXs(j)
            Next
            RES.LateralPY(MyN) = LP

            RES.StressPoints(MyN) = SP
            RES.ResultsExist(MyN) = True
            ' No MPl or MPls is passed, so a non-helical pile takes its capacities from
            ' CalculateNHsectionMNenvelopes.
            CalculateStructuralCapacityWithCodesStressPoints(MyN, Pile, DS, HA, SP, H, RES, Loads, False, Nothing, Nothing, P3)
        End Sub

        ''' <summary>Bending stiffness EI (force x length^2) of the pile's first segment.</summary>
        Private Shared Function PileEI(ByRef Pile As MOD_PILE_DEEPFND.Helical_Pile, ByRef MyI As ProjectInformation, ByRef HA() As MOD_Helical.Helical_Anchor, ByRef NHS As List(Of Object)) As Double
            Dim EI() As Double = Nothing, EA() As Double = Nothing, D() As Double = Nothing, W() As Double = Nothing
            Dim Seg As List(Of MOD_Lsection.Lsection) = Nothing
            Pile.getembededpilerow_Properties(EI, EA, D, W, Seg, HA, NHS, MyI, Nothing)
            Dim v As Double = If(EI IsNot Nothing AndAlso EI.Length > 0, EI(0), 0)
            ' Zero stiffness, from missing section data or a pile with no segments, triggers the
            ' default pipe.
            If v <= 0 Then
                ' No section data: a steel pipe of the shaft diameter with a wall of 1/20 of it.
                Dim Dm As Double = If(W IsNot Nothing AndAlso W.Length > 0, W(0), 0.3)
                If Dm <= 0 Then Dm = 0.3
                Dim t As Double = Dm / 20
                ' The modulus is 200000, scaled by 0.0208854 when UnitSystem is 1.
                Dim Es As Double = 200000000.0 * If(MyI.UnitSystem = 1, 0.0208854, 1) / 1000
                ' For Dm = 0.3 and t = 0.015, I = π/64 × (0.0081 − 0.005314) = 0.0001367, so EI =
                ' 27.35 in the default units.
                v = Es * Math.PI / 64 * (Dm ^ 4 - (Dm - 2 * t) ^ 4)
            End If
            Return v
        End Function

        ''' <summary>
        ''' Euler-Bernoulli beam of n elements of length dL on point springs K (at the nodes), with
        ''' a lateral force V and moment M at the head (node 0), the head free or fixed against
        ''' rotation, and extra lateral nodal forces. Y, M and V receive the displacement, moment
        ''' and shear at each node.
        ''' </summary>
        Friend Shared Sub BeamOnSprings(ByVal n As Integer, ByVal dL As Double, ByVal EI As Double, ByRef K() As Double, ByVal V As Double, ByVal M As Double, ByVal HeadFixed As Boolean,
                                        ByRef Extra() As Double, ByRef Y() As Double, ByRef Mo() As Double, ByRef Vo() As Double)
            ' Each node has a displacement at an even index and a rotation at the next odd index.
            Dim nd As Integer = 2 * (n + 1)
            Dim A(nd - 1, nd - 1) As Double, F(nd - 1) As Double
            Dim e As Double = Math.Max(EI, 0.000000001)
            Dim L As Double = dL
            ' This is the cubic beam element in the order displacement, rotation, displacement,
            ' rotation. Every element shares this matrix because all have length dL.
            Dim ke(,) As Double = {{12 * e / L ^ 3, 6 * e / L ^ 2, -12 * e / L ^ 3, 6 * e / L ^ 2},
                                   {6 * e / L ^ 2, 4 * e / L, -6 * e / L ^ 2, 2 * e / L},
                                   {-12 * e / L ^ 3, -6 * e / L ^ 2, 12 * e / L ^ 3, -6 * e / L ^ 2},
                                   {6 * e / L ^ 2, 2 * e / L, -6 * e / L ^ 2, 4 * e / L}}
            For el As Integer = 0 To n - 1
                For r As Integer = 0 To 3
                    For c As Integer = 0 To 3
                        ' Neighbouring elements overlap on the two unknowns of their common node,
                        ' where their terms add up.
                        A(2 * el + r, 2 * el + c) += ke(r, c)
                    Next
                Next
            Next
            Dim kmin As Double = 0
            For i As Integer = 0 To n
                A(2 * i, 2 * i) += K(i)
                ' Despite its name, kmin ends up as the largest spring, so the added spring below
                ' is a millionth of the stiffest spring, or of 1 if all are smaller.
                kmin = Math.Max(kmin, K(i))
                If Extra IsNot Nothing Then F(2 * i) += Extra(i)
            Next
            ' A tiny spring everywhere keeps a pile in soil without stiffness solvable.
            For i As Integer = 0 To n
                A(2 * i, 2 * i) += Math.Max(kmin, 1) * 0.000001
            Next
            ' The head force goes on node 0's displacement and the head moment on its rotation.
            F(0) += V
            F(1) += M
            If HeadFixed Then
                For c As Integer = 0 To nd - 1
                    ' Clearing the rotation's row and column and putting 1 on the diagonal with a
                    ' zero load forces the head rotation to 0.
                    A(1, c) = 0 : A(c, 1) = 0
                Next
                A(1, 1) = 1 : F(1) = 0
            End If
            Dim U() As Double = SolveDense(A, F)
            ReDim Y(n), Mo(n), Vo(n)
            For i As Integer = 0 To n
                Y(i) = U(2 * i)
            Next
            ' Internal moment and shear at the nodes from the element end forces.
            For el As Integer = 0 To n - 1
                Dim d() As Double = {U(2 * el), U(2 * el + 1), U(2 * el + 2), U(2 * el + 3)}
                Dim fe(3) As Double
                For r As Integer = 0 To 3
                    For c As Integer = 0 To 3
                        fe(r) += ke(r, c) * d(c)
                    Next
                Next
                Vo(el) = fe(0) : Mo(el) = -fe(1)
                ' An interior node is written first as an element's end and then overwritten as
                ' the next element's start, so it keeps the values of the element below it.
                Vo(el + 1) = -fe(2) : Mo(el + 1) = fe(3)
            Next
        End Sub

        ''' <summary>
        ''' This is Gaussian elimination with partial pivoting. The arrays are passed by reference,
        ''' so the rows of A and b are swapped and reduced in the caller's arrays.
        ''' </summary>
        Private Shared Function SolveDense(ByVal A(,) As Double, ByVal b() As Double) As Double()
            Dim n As Integer = b.Length
            Dim x(n - 1) As Double
            For c As Integer = 0 To n - 1
                Dim p As Integer = c
                For r As Integer = c + 1 To n - 1
                    If Math.Abs(A(r, c)) > Math.Abs(A(p, c)) Then p = r
                Next
                ' A column with no usable pivot is skipped, and back substitution then sets that
                ' unknown to 0.
                If Math.Abs(A(p, c)) < 1.0E-300 Then Continue For
                If p <> c Then
                    For k As Integer = 0 To n - 1
                        Dim t As Double = A(c, k) : A(c, k) = A(p, k) : A(p, k) = t
                    Next
                    Dim tb As Double = b(c) : b(c) = b(p) : b(p) = tb
                End If
                For r As Integer = c + 1 To n - 1
                    Dim m As Double = A(r, c) / A(c, c)
                    If m = 0 Then Continue For
                    For k As Integer = c To n - 1
                        A(r, k) -= m * A(c, k)
                    Next
                    b(r) -= m * b(c)
                Next
            Next
            For r As Integer = n - 1 To 0 Step -1
                Dim s As Double = b(r)
                For k As Integer = r + 1 To n - 1
                    s -= A(r, k) * x(k)
                Next
                x(r) = If(Math.Abs(A(r, r)) < 1.0E-300, 0, s / A(r, r))
            Next
            Return x
        End Function

        ''' <summary>The tension capacity of every stage of a helical pile (its helices bearing upward and its shaft).</summary>
        Public Sub SetPlatePYspringsHelicalTensionAllStages(ByRef MySoils() As Soil, ByRef Pile As MOD_PILE_DEEPFND.Helical_Pile, ByRef DS As DesignSection,
                                                            ByRef H As MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings, ByRef RES As MOD_HelicalPileResults.HelicalPileResults,
                                                            ByRef Borings As List(Of Boring), ByRef HelicalAnchors() As MOD_Helical.Helical_Anchor)
            If RES Is Nothing Then Exit Sub
            Dim P3 As Project3D_Deep = MOD_3D_Project.Project3D
            Dim nW As Integer = 0
            Dim MyB As Boring = Nothing
            Try
                ' If the boring lookup fails, MyB stays Nothing and is passed on that way.
                MyB = DS.BoringAtX(Pile.X, nW, MySoils, Borings, P3)
            Catch ex As Exception
            End Try
            For k As Integer = 0 To DS.GetNumberOfStages()
                If RES.IsActive Is Nothing OrElse k > RES.IsActive.GetUpperBound(0) OrElse Not RES.IsActive(k) Then Continue For
                ' Each stage is rerun with no loads or trap loads. The stress points of the
                ' earlier run are saved here and put back below, while capacities and curves are
                ' replaced.
                Dim Keep As StressPoint = If(RES.StressPoints IsNot Nothing AndAlso k <= RES.StressPoints.GetUpperBound(0), RES.StressPoints(k), Nothing)
                AnalyzeOneStage(P3, k, MySoils, DS, Pile, H, RES, MyB, Nothing, Nothing, True, False, Nothing)
                If Keep IsNot Nothing Then RES.StressPoints(k) = Keep
            Next
        End Sub

        Public Function PerformPYAnalysisPilegroup(ByRef MyS As StageHolder, ByRef F As RT_Wall, ByVal MyN As Integer, ByVal iOpt As Integer, ByVal OptB As Boolean, ByRef DS As DesignSection,
                                                   ByRef Piles As List(Of MOD_PILE_DEEPFND.Helical_Pile), ByRef Settings As List(Of MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings),
                                                   ByRef RES() As MOD_HelicalPileResults.HelicalPileResults, ByRef Loads As List(Of LoadGroup), ByRef TrapLoads As List(Of MOD_TrapLoadGroup.TrapLoadGroup),
                                                   ByRef Pred() As PYred, ByRef P3 As Project3D_Deep) As Integer
            ' Analyses stage MyN of every pile of the group under the wall F's loads of the stage: the base's normal
            ' force and moment shared by the piles' load-settlement curves (CalculateAxialLoadsOnPiles), the net
            ' driving force by each pile's share of the group load. 0 when all ran, else the number that failed.
            If Piles Is Nothing Then Return 0
            Dim Failed As Integer = 0
            ' The base's normal force and moment are split into one axial load per pile, in the
            ' order of Piles.
            Dim Axial As List(Of Double) = New MOD_ABUTMENT_PILE_CALCS.AbutmentPileCalculator().CalculateAxialLoadsOnPiles(F, MyS.MyWall, DS.ProjectInfo, MyN)
            For i As Integer = 0 To Piles.Count - 1
                ' A positive share becomes the compression load and a negative share becomes the
                ' tension. AnalyzeOneStage keeps a nonzero Fx.
                RES(i).Fx(MyN) = Math.Max(Axial(i), 0) : RES(i).FxTension(MyN) = Math.Min(Axial(i), 0)
                If Loads IsNot Nothing AndAlso i < Loads.Count Then
                    ' The lateral load is the net driving force times the pile's share: driving
                    ' 300 against resisting 100, with a share of 0.4, gives 80.
                    Loads(i).MyLoads(0).FX(MyN) = (F.FXdr(MyN) - F.FXres(MyN)) * PYred.GetShareOfLoad(Pred, MyN, i) : Loads(i).MyLoads(0).FY(MyN) = Axial(i)
                    Loads(i).CalculateAllLoadsAllStages(DS)
                End If
                Try
                    Dim nW As Integer = 0
                    Dim MyB As Boring = DS.BoringAtX(Piles(i).X, nW, P3.Soils, P3.Borings, P3)
                    Dim Tl As MOD_TrapLoadGroup.TrapLoadGroup = If(TrapLoads IsNot Nothing AndAlso i < TrapLoads.Count, TrapLoads(i), Nothing)
                    Dim Lg As LoadGroup = If(Loads IsNot Nothing AndAlso i < Loads.Count, Loads(i), Nothing)
                    Dim Pr As List(Of Double) = If(Pred IsNot Nothing AndAlso i <= Pred.GetUpperBound(0) AndAlso Pred(i) IsNot Nothing, Pred(i).Pred, Nothing)
                    Dim Hs As MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings = If(Settings IsNot Nothing AndAlso i < Settings.Count, Settings(i), New MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings)
                    AnalyzeOneStage(P3, MyN, P3.Soils, DS, Piles(i), Hs, RES(i), MyB, Lg, Tl, True, OptB, Pr)
                Catch ex As Exception
                    Failed += 1
                End Try
            Next
            Return Failed
        End Function

        ''' <summary>
        ''' Structural check at each point of SP (stage MyN): |P| / Pcap + |M| / Mcap, with the
        ''' capacities of the helical pipe (A fy, Z fy) or of the other section (MPl / MPls when
        ''' given); the largest is the stage's structural ratio.
        ''' </summary>
        Public Sub CalculateStructuralCapacityWithCodesStressPoints(ByVal MyN As Integer, ByRef Pile As MOD_PILE_DEEPFND.Helical_Pile, ByRef DS As DesignSection, ByRef HelicalAnchors() As MOD_Helical.Helical_Anchor,
                                                                   ByRef SP As StressPoint, ByRef H As MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings, ByRef RES As MOD_HelicalPileResults.HelicalPileResults,
                                                                   ByRef Loads As LoadGroup, ByVal OptB As Boolean, ByRef MPls() As Double, ByRef MPl() As Double, ByRef P3 As Project3D_Deep)
            If SP Is Nothing OrElse SP.PYpileRES Is Nothing Then Exit Sub
            Dim MyI As ProjectInformation = DS.ProjectInfo
            Dim Pcap As Double = 0, Mcap As Double = 0
            If Pile.isHelical AndAlso HelicalAnchors IsNot Nothing AndAlso Pile.Index >= 0 AndAlso Pile.Index <= HelicalAnchors.GetUpperBound(0) AndAlso HelicalAnchors(Pile.Index) IsNot Nothing Then
                Dim HX As MOD_Helical.Helical_Anchor = HelicalAnchors(Pile.Index)
                ' A helical pipe's axial capacity is A Fy. The moment capacity uses the plastic
                ' modulus when given, else the elastic one.
                Pcap = HX.A * HX.Fy * MyI.ConvFY
                Dim Z As Double = If(HX.Zxx > 0, HX.Zxx, HX.Sxx)
                Mcap = Z * HX.Fy * MyI.ConvFY * MyI.ConvDX
            ElseIf Pile.Li IsNot Nothing AndAlso Pile.Li.Count > 0 Then
                Dim k As Integer = Pile.Li(0).NonHelicalIndex
                ' MPl gives the moment capacity and MPls the axial capacity, both indexed by the
                ' first segment's section.
                If MPl IsNot Nothing AndAlso k >= 0 AndAlso k <= MPl.GetUpperBound(0) Then Mcap = MPl(k)
                If MPls IsNot Nothing AndAlso k >= 0 AndAlso k <= MPls.GetUpperBound(0) Then Pcap = MPls(k)
                ' Whichever capacity is still 0 comes from the section envelopes.
                If Pcap = 0 OrElse Mcap = 0 Then
                    Dim Mc() As Double = Nothing, Nc() As Double = Nothing
                    CalculateNHsectionMNenvelopes(DS, Mc, Nc, P3)
                    If k >= 0 AndAlso k <= Mc.GetUpperBound(0) Then
                        If Mcap = 0 Then Mcap = Mc(k)
                        If Pcap = 0 Then Pcap = Nc(k)
                    End If
                End If
            End If
            Dim Rmax As Double = 0, Rc As Double = 0, Rt As Double = 0
            For i As Integer = 0 To SP.PYpileRES.GetUpperBound(0)
                Dim P As Double = SP.PYpileRES(i).Paxial
                Dim M As Double = Math.Max(Math.Abs(SP.PYpileRES(i).MTOP), Math.Abs(SP.PYpileRES(i).MBOT))
                SP.PYpileRES(i).Pcap = Pcap
                SP.PYpileRES(i).McapL = Mcap
                SP.PYpileRES(i).McapR = Mcap
                ' With P = 100 against Pcap = 500 and M = 30 against Mcap = 100, r = 0.2 + 0.3 =
                ' 0.5. A zero capacity adds nothing.
                Dim r As Double = If(Pcap > 0, Math.Abs(P) / Pcap, 0) + If(Mcap > 0, M / Mcap, 0)
                SP.PYpileRES(i).StressCheck = r
                Rmax = Math.Max(Rmax, r)
                ' Nodes with P ≥ 0, including zero, count as compression.
                If P >= 0 Then Rc = Math.Max(Rc, r) Else Rt = Math.Max(Rt, r)
            Next
            ' The allowable structural load is the capacity divided by 1.67.
            RES.PallSTR(MyN) = Pcap / 1.67
            RES.PultSTR(MyN) = Pcap
            ' The axial force along the pile comes from compression only, so the tension ratio
            ' also checks the head tension against Pcap.
            If Pcap > 0 AndAlso RES.FxTension(MyN) < 0 Then Rt = Math.Max(Rt, Math.Abs(RES.FxTension(MyN)) / Pcap)
            RES.StressCheckSTR(MyN) = Rmax
            RES.StressCheckSTRcomp(MyN) = Rc
            RES.StressCheckSTRtension(MyN) = Rt
        End Sub

        ''' <summary>The geotechnical ratios of every stage (load over allowable capacity, compression and tension) and the overall ratio of each stage.</summary>
        Public Sub CalculateRatiosAndPassLoads(ByRef Loads As LoadGroup, ByRef MyXML As MyXML_Result, ByRef DS As DesignSection, ByVal OptB As Boolean, ByRef Pile As MOD_PILE_DEEPFND.Helical_Pile,
                                               ByRef RES As MOD_HelicalPileResults.HelicalPileResults, ByRef H As MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings)
            If RES Is Nothing OrElse RES.Fx Is Nothing Then Exit Sub
            For k As Integer = 0 To RES.Fx.GetUpperBound(0)
                ' Fx = 400 against PallGEO = 800 gives 0.5. A stage with no allowable capacity
                ' gets 0.
                Dim rc As Double = If(RES.PallGEO(k) > 0, Math.Max(RES.Fx(k), 0) / RES.PallGEO(k), 0)
                Dim rt As Double = If(RES.PallGEOtension(k) > 0, Math.Abs(Math.Min(RES.FxTension(k), 0)) / RES.PallGEOtension(k), 0)
                RES.StressCheckGEOcomp(k) = rc
                RES.StressCheckGEOtension(k) = rt
                RES.StressCheckGEO(k) = Math.Max(rc, rt)
                ' A stage's overall ratio is the larger of its geotechnical and its structural
                ' ratio.
                RES.StressCheck(k) = Math.Max(RES.StressCheckGEO(k), RES.StressCheckSTR(k))
            Next
        End Sub

        ''' <summary>The ratios of every stage (CalculateRatiosAndPassLoads) and their envelopes over the stages.</summary>
        Public Sub SetStressRatios_PYresponseList(ByRef DS As DesignSection, ByRef RES As MOD_HelicalPileResults.HelicalPileResults, ByRef Loads As LoadGroup)
            If RES Is Nothing Then Exit Sub
            CalculateRatiosAndPassLoads(Loads, Nothing, DS, False, Nothing, RES, Nothing)
            ' This runs after every stage's ratios are set, because it compares them across the
            ' stages.
            RES.DetermineCriticalLoadsAndStages()
        End Sub
    End Class

End Module
