' Computes moment and combined axial-moment stress ratios for each result point of a diaphragm
' wall, and builds the reinforcement layer lists used by its concrete sections.
' DiaphragmWall_Mcapacity sets up an RCsolver, fills one ConcreteSection per diaphragm segment,
' and builds an interaction envelope for each. It then reads allowable moments from these
' envelopes and writes ratios and capacities into column MyN of the WallResults arrays. Each
' result point reaches its section through SlabIndex. The three DetermineUserBars routines rebuild
' UserRebars from the top and bottom layer arrays for rectangular, T and inverted-T shapes, and
' GetCriticalSTR_MomentPoint reads the ratios back to find the governing point.
Option Strict Off
Option Explicit On

Partial Module MOD_Walls

    ''' <summary>
    ''' Result points 0..MyWres.Nd are checked; MyP(i) is the axial load at point i, and zero skips
    ''' the axial-load recheck. When MyW.UseGFRP is set and isSLS is False, a further
    ''' cracking-moment check can raise the ratio. MultL and MultR receive the two capacities
    ''' divided by FS.
    ''' </summary>
    Public Sub DiaphragmWall_Mcapacity(ByVal MyN As Integer, ByRef MyW As Wall, ByVal MyP() As Double, ByRef Windex As Integer, ByRef MCONC() As StructuralMaterial, ByRef MREB() As StructuralMaterial, ByRef DS As DesignSection, ByRef CC As ConcreteCode, ByRef FS As Double, ByRef MyWres As WallResults, ByRef PHI_GFRP As Double, ByRef isSLS As Boolean)
        Dim i As Integer
        Dim ConcreteRC_Solver As New RCsolver
        Dim CodeIN As Integer = DS.ConcCodeIndex
        With ConcreteRC_Solver
            Dim CurrentConcreteCodeFN As Integer
            ' ACI selects 2 and EC2 selects 0; any other code leaves the Integer at its default 0.
            If CC.IsACI Then
                CurrentConcreteCodeFN = 2
            ElseIf CC.IsEC2 Then
                CurrentConcreteCodeFN = 0
            End If
            .Code_Selected = CurrentConcreteCodeFN
            .CurrentConcreteCode = CodeIN
        End With

        ' SL, SLD, M_PLUS and M_MINUS get one slot per diaphragm segment, indexed 0..N like
        ' MyW.Diaphragm.
        Dim N As Integer = MyW.Diaphragm.GetUpperBound(0)

        Dim SL(N) As ConcreteSection
        Dim SLD(N) As ConcreteDetailedSection
        Dim M_PLUS(N) As Double
        Dim M_MINUS(N) As Double
        Dim Mu As Double
        Dim Mn_MINUS As Double, Mn_P_MINUS As Double, Mn_MINUS_ENV As Double
        Dim Mn_PLUS As Double, Mn_P_PLUS As Double
        Dim STR As Double
        Dim STR_m As Double

        'DETERMINE ALLOWABLE MOMENTS
        Select Case MyW.WallTypeClassIndex
            ' Wall classes 20, 29 and 30 pass 0, 1 and 2 to the section builder; only these
            ' classes fill SL here.
            Case 20
                Set_Dummy_ConcreteSectionsFromWall(ConcreteRC_Solver, MyW, SL, CodeIN, True, 0, True, DS.ProjectInfo)
            Case 29
                Set_Dummy_ConcreteSectionsFromWall(ConcreteRC_Solver, MyW, SL, CodeIN, True, 1, True, DS.ProjectInfo)
            Case 30
                Set_Dummy_ConcreteSectionsFromWall(ConcreteRC_Solver, MyW, SL, CodeIN, True, 2, True, DS.ProjectInfo)
        End Select

        For i = 0 To N
            SLD(i) = New ConcreteDetailedSection
            With SLD(i)
                ' The detailed section is built from SL(i) before its envelope is generated,
                ' because GenerateEnvelope reads that state.
                .SetFromConcreteSection(SL(i), 0.0R, True, True, True, 0, True, 1, MCONC, MREB, DS.ProjectInfo)
                .GenerateEnvelope(MREB, MCONC, SL(i), ConcreteCodes(CodeIN), PHI_GFRP, DS.ProjectInfo, False)
                ' The envelope arrays are copied back into SL(i) because the later
                ' allowable-moment lookups read Menv and Nenv from SL, not from SLD.
                Array_Copy(.Menv, SL(i).Menv, -1)
                Array_Copy(.Nenv, SL(i).Nenv, -1)
            End With
            ' With zero axial load, this gives each segment's allowable moment on each side,
            ' stored in M_PLUS(i) and M_MINUS(i).
            DetermineAllowableMomentsFromEnvelope(SL(i), M_PLUS(i), M_MINUS(i), 0.0R, True)
        Next
        'GFRP-RC WALL?
        Dim GFRP_M_Ncr((N)) As Double
        Dim GFRP_Cracked As Boolean

        ' GFRP_Cracked is set only here, so serviceability runs and non-GFRP walls take the first
        ' loop.
        If MyW.UseGFRP And Not isSLS Then
            For i = 0 To N
                GFRP_M_Ncr(i) = GFRP_DesignCode.AASHTO_MinFactoredMoment_FromConcCracking(MCONC, SL(i), DS.ProjectInfo, 0.0R)
            Next
            GFRP_Cracked = True
        End If

        'DETERMINE STRESS RATIO
        If GFRP_Cracked = False Then
            ' Points flagged in DoNotUseBaseWall for this column keep their earlier values; every
            ' other point gets a moment ratio, and a combined ratio when its axial load is
            ' nonzero.
            For i = 0 To MyWres.Nd
                If MyWres.DoNotUseBaseWall(i, MyN) = True Then Continue For
                ' Mu takes the M_MINUS slot and Mn_MINUS the M_PLUS slot, both absolute.
                ' WALL_STR_CHECK then uses Mu for non-negative moments and Mn_MINUS for negative
                ' ones.
                Mu = Math.Abs(M_MINUS(MyWres.SlabIndex(i)))
                Mn_MINUS = Math.Abs(M_PLUS(MyWres.SlabIndex(i)))
                MyWres.StressCheckM(i, MyN) = WALL_STR_CHECK(MyWres.M(i, MyN), Mu, Mn_MINUS, FS)
                MyWres.StressCheck(i, MyN) = MyWres.StressCheckM(i, MyN)
                If Not MyP(i) = 0.0R Then
                    ' The allowable moments are read again at this point's axial load, overwriting
                    ' the zero-load values. The positive-side slot goes into Mn_MINUS and the
                    ' negative-side slot into Mu, as above. Both are made absolute, as for the
                    ' zero-load values.
                    DetermineAllowableMomentsFromEnvelope(SL(MyWres.SlabIndex(i)), Mn_MINUS, Mu, MyP(i), True)
                    Mu = Math.Abs(Mu)
                    Mn_MINUS = Math.Abs(Mn_MINUS)
                    STR_m = WALL_STR_CHECK(MyWres.M(i, MyN), Mu, Mn_MINUS, FS)
                    MyWres.StressCheckM(i, MyN) = STR_m
                    ' The capacity point along the load vector (M, P) is returned in Mn_P_MINUS
                    ' and Mn_P_PLUS and used below as the envelope point for the combined ratio.
                    SL(N).DetermineAllowableAxialAndMomentsFromEnvelopeAndLoadVector(SL(MyWres.SlabIndex(i)), Mn_P_MINUS, Mn_P_PLUS, Mn_MINUS_ENV, Mn_PLUS, MyWres.M(i, MyN), MyP(i), False)
                    Try
                        ' The ratio is FS times the load vector length over the capacity point's
                        ' length. With FS = 1, M = 30 and P = 40 (length 50), and a capacity point
                        ' of (60, 80) (length 100), STR is 0.5.
                        STR = FS * Math.Sqrt((MyWres.M(i, MyN)) ^ 2 + (MyP(i)) ^ 2) / Math.Sqrt((Mn_P_MINUS) ^ 2 + (Mn_P_PLUS) ^ 2)
                    Catch ex As Exception
                        STR = 100
                    End Try
                    ' StressCheck keeps the larger of the axial-load moment ratio and the combined
                    ' ratio, while StressCheckM keeps only the moment ratio.
                    MyWres.StressCheck(i, MyN) = Math.Max(MyWres.StressCheckM(i, MyN), STR)
                End If
                ' These use the axial-load capacities when MyP(i) is nonzero, and otherwise the
                ' zero-load ones.
                MyWres.MultL(i, MyN) = Mu / FS
                MyWres.MultR(i, MyN) = Mn_MINUS / FS
            Next
        Else

            ' Same steps as the loop above, followed by two cracking-moment checks per point.
            For i = 0 To MyWres.Nd
                If MyWres.DoNotUseBaseWall(i, MyN) = True Then Continue For
                Mu = Math.Abs(M_MINUS(MyWres.SlabIndex(i)))
                Mn_MINUS = Math.Abs(M_PLUS(MyWres.SlabIndex(i)))
                MyWres.StressCheckM(i, MyN) = WALL_STR_CHECK(MyWres.M(i, MyN), Mu, Mn_MINUS, FS)
                MyWres.StressCheck(i, MyN) = MyWres.StressCheckM(i, MyN)
                If Not MyP(i) = 0.0R Then
                    DetermineAllowableMomentsFromEnvelope(SL(MyWres.SlabIndex(i)), Mn_MINUS, Mu, MyP(i), True)
                    Mu = Math.Abs(Mu)
                    Mn_MINUS = Math.Abs(Mn_MINUS)
                    STR_m = WALL_STR_CHECK(MyWres.M(i, MyN), Mu, Mn_MINUS, FS)
                    MyWres.StressCheckM(i, MyN) = STR_m
                    SL(N).DetermineAllowableAxialAndMomentsFromEnvelopeAndLoadVector(SL(MyWres.SlabIndex(i)), Mn_P_MINUS, Mn_P_PLUS, Mn_MINUS_ENV, Mn_PLUS, MyWres.M(i, MyN), MyP(i), False)
                    Try
                        STR = FS * Math.Sqrt((MyWres.M(i, MyN)) ^ 2 + (MyP(i)) ^ 2) / Math.Sqrt((Mn_P_MINUS) ^ 2 + (Mn_P_PLUS) ^ 2)
                    Catch ex As Exception
                        STR = 100
                    End Try
                    MyWres.StressCheck(i, MyN) = Math.Max(MyWres.StressCheckM(i, MyN), STR)
                End If
                'GFRP CHECK
                If Math.Abs(MyWres.M(i, MyN)) > Math.Min(GFRP_M_Ncr(MyWres.SlabIndex(i)), Mu / FS) Then
                    ' The limit is the smaller of the segment's cracking-based moment and the
                    ' capacity over FS. With GFRP_M_Ncr = 50, Mu = 120 and FS = 1.5, the limit is
                    ' min(50, 80) = 50, so M = 60 gives STR = 1.2. StressCheck keeps the larger
                    ' value, while StressCheckM is replaced outright.
                    STR = Math.Abs(MyWres.M(i, MyN)) / Math.Min(GFRP_M_Ncr(MyWres.SlabIndex(i)), Mu / FS)
                    If Double.IsNaN(STR) Then STR = 100
                    MyWres.StressCheck(i, MyN) = Math.Max(MyWres.StressCheck(i, MyN), STR)
                    MyWres.StressCheckM(i, MyN) = STR
                End If
                ' The same check is repeated with the other capacity. If both checks trip,
                ' StressCheckM ends with the ratio from this second one.
                If Math.Abs(MyWres.M(i, MyN)) > Math.Min(GFRP_M_Ncr(MyWres.SlabIndex(i)), Mn_MINUS / FS) Then
                    STR = Math.Abs(MyWres.M(i, MyN)) / Math.Min(GFRP_M_Ncr(MyWres.SlabIndex(i)), Mn_MINUS / FS)
                    If Double.IsNaN(STR) Then STR = 100
                    MyWres.StressCheck(i, MyN) = Math.Max(MyWres.StressCheck(i, MyN), STR)
                    MyWres.StressCheckM(i, MyN) = STR
                End If
                ' MultL and MultR are written for every used point, including points where neither
                ' GFRP check tripped.
                MyWres.MultL(i, MyN) = Mu / FS
                MyWres.MultR(i, MyN) = Mn_MINUS / FS
            Next

        End If
    End Sub
    ''' <summary>
    ''' Rebuilds UserRebars, first with one layer per RStop entry and then one per RSbot entry, so
    ''' top layers take indices 0..Jtop and bottom layers follow.
    ''' </summary>
    Public Sub ConcreteRect_DetermineUserBarsFromWall(ByRef SL As ConcreteSection)
        Dim i As Integer
        Dim Jtop As Integer
        Dim Jbot As Integer
        Jtop = SL.RStop.GetUpperBound(0)
        Jbot = SL.RSbot.GetUpperBound(0)
        SL.UserRebars.Clear()
        Dim k As Integer

        For i = 0 To Jtop
            SL.UserRebars.Add(New ReinforcementLayer)
            SL.UserRebars(i).c = SL.RStop(i).C
            SL.UserRebars(i).nBars = SL.RStop(i).N
            SL.UserRebars(i).R = SL.RStop(i).R
            ' Y is measured from mid-height. With H = 24 and C = 2, a top layer sits at Y = 10 and
            ' the matching bottom layer at Y = -10.
            SL.UserRebars(i).Y1 = SL.H / 2.0R - SL.RStop(i).C
            SL.UserRebars(i).Y2 = SL.UserRebars(i).Y1
            ' Each layer spans the flange width less 1.0 at each end; with Bf = 12 it runs from X
            ' = -5 to X = 5.
            SL.UserRebars(i).X1 = -SL.Bf / 2.0R + 1.0R
            SL.UserRebars(i).X2 = SL.Bf / 2.0R - 1.0R

        Next
        ' i walks RSbot from 0 while k continues the UserRebars index after the top layers.
        i = -1
        For k = (Jtop + 1) To (Jbot + Jtop + 1)
            i = i + 1
            SL.UserRebars.Add(New ReinforcementLayer)
            SL.UserRebars(k).c = SL.RSbot(i).C
            SL.UserRebars(k).nBars = SL.RSbot(i).N
            SL.UserRebars(k).R = SL.RSbot(i).R
            SL.UserRebars(k).Y1 = -SL.H / 2.0R + SL.RSbot(i).C
            SL.UserRebars(k).Y2 = SL.UserRebars(k).Y1
            SL.UserRebars(k).X1 = -SL.Bf / 2.0R + 1.0R
            SL.UserRebars(k).X2 = SL.Bf / 2.0R - 1.0R
        Next

    End Sub
    ''' <summary>
    ''' For a T-section Y is measured from the bottom face. Top layers span the flange Bf and bottom
    ''' layers span the web Tw, each inset by the first layer's cover. Optional inner-flange, side
    ''' and second web layers are appended after these, in that order.
    ''' </summary>
    Public Sub ConcreteTsection_DetermineUserBarsFromWall(ByRef SL As ConcreteSection)
        Dim i As Integer
        Dim Jtop As Integer
        Dim Jbot As Integer
        Jtop = SL.RStop.GetUpperBound(0)
        Jbot = SL.RSbot.GetUpperBound(0)
        SL.UserRebars.Clear()
        Dim k As Integer
        For i = 0 To Jtop
            SL.UserRebars.Add(New ReinforcementLayer)
            SL.UserRebars(i).c = SL.RStop(i).C
            SL.UserRebars(i).nBars = SL.RStop(i).N
            SL.UserRebars(i).R = SL.RStop(i).R
            SL.UserRebars(i).Y1 = SL.H - SL.RStop(i).C
            SL.UserRebars(i).Y2 = SL.UserRebars(i).Y1
            SL.UserRebars(i).X1 = -SL.Bf / 2.0R + SL.RStop(0).C
            SL.UserRebars(i).X2 = SL.Bf / 2.0R - SL.RStop(0).C
        Next
        i = -1
        For k = (Jtop + 1) To (Jbot + Jtop + 1)
            i = i + 1
            SL.UserRebars.Add(New ReinforcementLayer)
            SL.UserRebars(k).c = SL.RSbot(i).C
            SL.UserRebars(k).nBars = SL.RSbot(i).N
            SL.UserRebars(k).R = SL.RSbot(i).R
            SL.UserRebars(k).Y1 = SL.RSbot(i).C
            SL.UserRebars(k).Y2 = SL.UserRebars(k).Y1
            SL.UserRebars(k).X1 = -SL.Tw / 2.0R + SL.RSbot(0).C
            SL.UserRebars(k).X2 = SL.Tw / 2.0R - SL.RSbot(0).C
        Next
        k = SL.UserRebars.Count - 1


        ' Two layers are added, one on each side of the web, each with half of the inner-flange
        ' bars. Each runs from the flange edge to the web face at one cover below the flange
        ' underside.
        If SL.Tsection_HasInnerFlangeReinf Then 'INNER FLANGE

            k = SL.UserRebars.Count - 1
            k = k + 1
            SL.UserRebars.Add(New ReinforcementLayer)
            SL.UserRebars(k).c = SL.RStop(0).C
            SL.UserRebars(k).nBars = SL.Tsection_InnerFlange.nBars / 2.0R
            SL.UserRebars(k).R = SL.Tsection_InnerFlange.R
            SL.UserRebars(k).Y1 = SL.H - SL.Tf + SL.RStop(0).C
            SL.UserRebars(k).Y2 = SL.UserRebars(k).Y1
            SL.UserRebars(k).X1 = -SL.Bf / 2.0R + SL.RStop(0).C
            SL.UserRebars(k).X2 = -SL.Tw / 2.0R

            k = k + 1
            SL.UserRebars.Add(New ReinforcementLayer)
            SL.UserRebars(k).c = SL.RStop(0).C
            SL.UserRebars(k).nBars = SL.Tsection_InnerFlange.nBars / 2.0R
            SL.UserRebars(k).R = SL.Tsection_InnerFlange.R
            SL.UserRebars(k).Y1 = SL.H - SL.Tf + SL.RStop(0).C
            SL.UserRebars(k).Y2 = SL.UserRebars(k).Y1
            SL.UserRebars(k).X1 = SL.Bf / 2.0R - SL.RStop(0).C
            SL.UserRebars(k).X2 = SL.Tw / 2.0R
        End If

        ' Side bars fill the web faces between the start height and the flange underside. With H =
        ' 30, Tf = 6, a bottom cover of 2 and spacing 6, Hinternal = 22, so there are 3 bars at
        ' spacing 22/3. The layer runs from Y = 24 down to about 9.33.
        If SL.Tsection_DefineSideBars And SL.Tsection_RBspace > 0.0R Then 'DEFINE SIDE BARS
            Dim Hinternal As Double = SL.H - SL.Tf
            i = SL.RSbot.GetUpperBound(0)
            Dim nsidebars As Integer
            Dim yintstartside As Double = SL.RSbot(i).C
            ' With one bottom layer and a second web layer, the start height moves up by Rv.D plus
            ' half of each bar diameter, so side bars stay clear of the second layer.
            If i = 0 Then If SL.Tsection_UseWeb2ndLayer Then yintstartside = SL.RSbot(0).C + SL.Rv.D + SL.RSbot(0).R.D / 2.0R + SL.Tsection_Web2ndLayer.R.D / 2.0R
            Hinternal = SL.H - SL.Tf
            Hinternal = Hinternal - yintstartside
            nsidebars = System.Math.Abs(Int(Hinternal / SL.Tsection_RBspace))
            Dim Rspaceside As Double = Hinternal / nsidebars
            If nsidebars > 0 Then
                k = k + 1
                SL.UserRebars.Add(New ReinforcementLayer)
                SL.UserRebars(k).c = SL.RSbot(0).C
                SL.UserRebars(k).nBars = nsidebars
                SL.UserRebars(k).R = SL.Tsection_RBside
                SL.UserRebars(k).Y1 = SL.H - SL.Tf
                SL.UserRebars(k).Y2 = yintstartside + Rspaceside
                SL.UserRebars(k).X1 = SL.Tw / 2.0R - SL.RSbot(0).C
                SL.UserRebars(k).X2 = SL.Tw / 2.0R - SL.RSbot(0).C

                k = k + 1
                SL.UserRebars.Add(New ReinforcementLayer)
                SL.UserRebars(k).c = SL.RSbot(0).C
                SL.UserRebars(k).nBars = nsidebars
                SL.UserRebars(k).R = SL.Tsection_RBside
                SL.UserRebars(k).Y1 = SL.H - SL.Tf
                SL.UserRebars(k).Y2 = yintstartside + Rspaceside
                SL.UserRebars(k).X1 = -SL.Tw / 2.0R + SL.RSbot(0).C
                SL.UserRebars(k).X2 = -SL.Tw / 2.0R + SL.RSbot(0).C
            End If
        End If

        ' The second web layer is added only when RSbot has a single entry. Its depth from the
        ' bottom is the first layer's cover, plus half its bar diameter, plus Rv.D, plus half the
        ' second layer's bar diameter.
        If SL.Tsection_UseWeb2ndLayer And Jbot = 0 Then
            k = k + 1
            SL.UserRebars.Add(New ReinforcementLayer)
            SL.UserRebars(k).c = SL.RSbot(0).C + SL.RSbot(0).R.D / 2.0R + SL.Rv.D + SL.Tsection_Web2ndLayer.R.D / 2.0R
            SL.UserRebars(k).nBars = SL.Tsection_Web2ndLayer.nBars
            SL.UserRebars(k).R = SL.Tsection_Web2ndLayer.R
            SL.UserRebars(k).Y1 = SL.UserRebars(k).c
            SL.UserRebars(k).Y2 = SL.UserRebars(k).Y1
            SL.UserRebars(k).X1 = -SL.Tw / 2.0R + SL.RSbot(0).C
            SL.UserRebars(k).X2 = SL.Tw / 2.0R - SL.RSbot(0).C
        End If
    End Sub
    ''' <summary>
    ''' Mirror of the T-section routine with the flange at the bottom: bottom layers span Bf and top
    ''' layers span Tw. Y is still measured from the bottom face.
    ''' </summary>
    Public Sub ConcreteInvertedTsection_DetermineUserBarsFromWall(ByRef SL As ConcreteSection)
        Dim i As Integer
        Dim Jtop As Integer
        Dim Jbot As Integer
        Jtop = SL.RStop.GetUpperBound(0)
        Jbot = SL.RSbot.GetUpperBound(0)
        SL.UserRebars.Clear()
        Dim k As Integer
        For i = 0 To Jtop
            SL.UserRebars.Add(New ReinforcementLayer)
            SL.UserRebars(i).c = SL.RStop(i).C
            SL.UserRebars(i).nBars = SL.RStop(i).N
            SL.UserRebars(i).R = SL.RStop(i).R
            SL.UserRebars(i).Y1 = SL.H - SL.RStop(i).C
            SL.UserRebars(i).Y2 = SL.UserRebars(i).Y1
            SL.UserRebars(i).X1 = -SL.Tw / 2.0R + SL.RStop(0).C
            SL.UserRebars(i).X2 = SL.Tw / 2.0R - SL.RStop(0).C
        Next
        i = -1
        For k = (Jtop + 1) To (Jbot + Jtop + 1)
            i = i + 1
            SL.UserRebars.Add(New ReinforcementLayer)
            SL.UserRebars(k).c = SL.RSbot(i).C
            SL.UserRebars(k).nBars = SL.RSbot(i).N
            SL.UserRebars(k).R = SL.RSbot(i).R
            SL.UserRebars(k).Y1 = SL.RSbot(i).C
            SL.UserRebars(k).Y2 = SL.UserRebars(k).Y1
            SL.UserRebars(k).X1 = -SL.Bf / 2.0R + SL.RSbot(0).C
            SL.UserRebars(k).X2 = SL.Bf / 2.0R - SL.RSbot(0).C
        Next
        k = SL.UserRebars.Count - 1


        If SL.Tsection_HasInnerFlangeReinf Then 'INNER FLANGE

            k = k + 1
            SL.UserRebars.Add(New ReinforcementLayer)
            SL.UserRebars(k).c = SL.RStop(0).C
            SL.UserRebars(k).nBars = SL.Tsection_InnerFlange.nBars / 2.0R
            SL.UserRebars(k).R = SL.Tsection_InnerFlange.R
            ' Inner-flange layers sit one bottom cover below the flange top at Tf, in two halves
            ' running from the flange edges to the web faces.
            SL.UserRebars(k).Y1 = SL.Tf - SL.RSbot(0).C
            SL.UserRebars(k).Y2 = SL.UserRebars(k).Y1
            SL.UserRebars(k).X1 = -SL.Bf / 2.0R + SL.RSbot(0).C
            SL.UserRebars(k).X2 = -SL.Tw / 2.0R

            k = k + 1
            SL.UserRebars.Add(New ReinforcementLayer)
            SL.UserRebars(k).c = SL.RStop(0).C
            SL.UserRebars(k).nBars = SL.Tsection_InnerFlange.nBars / 2.0R
            SL.UserRebars(k).R = SL.Tsection_InnerFlange.R
            SL.UserRebars(k).Y1 = SL.Tf - SL.RSbot(0).C
            SL.UserRebars(k).Y2 = SL.UserRebars(k).Y1
            SL.UserRebars(k).X1 = SL.Bf / 2.0R - SL.RSbot(0).C
            SL.UserRebars(k).X2 = SL.Tw / 2.0R
        End If

        If SL.Tsection_DefineSideBars And SL.Tsection_RBspace > 0.0R Then 'DEFINE SIDE BARS
            Dim Hinternal As Double = SL.H - SL.Tf
            i = SL.RStop.GetUpperBound(0)
            Dim nsidebars As Integer
            ' The start height is taken from the last top layer, measured down from H, and the
            ' side layers are written from Y = Tf to this start height plus one spacing.
            Dim yintstartside As Double = SL.H - SL.RStop(i).C
            If i = 0 Then If SL.Tsection_UseWeb2ndLayer Then yintstartside = SL.H - SL.RStop(0).C - SL.Rv.D - SL.RStop(0).R.D / 2.0R - SL.Tsection_Web2ndLayer.R.D / 2.0R
            Hinternal = SL.H - SL.Tf
            Hinternal = Hinternal - yintstartside
            ' The count is the absolute value of Int of Hinternal over the spacing, and Rspaceside
            ' divides Hinternal by that count.
            nsidebars = System.Math.Abs(Int(Hinternal / SL.Tsection_RBspace))
            Dim Rspaceside As Double = Hinternal / nsidebars
            If nsidebars > 0 Then
                k = k + 1
                SL.UserRebars.Add(New ReinforcementLayer)
                SL.UserRebars(k).c = SL.RSbot(0).C
                SL.UserRebars(k).nBars = nsidebars
                SL.UserRebars(k).R = SL.Tsection_RBside
                SL.UserRebars(k).Y1 = SL.Tf
                SL.UserRebars(k).Y2 = yintstartside + Rspaceside
                SL.UserRebars(k).X1 = SL.Tw / 2.0R - SL.RStop(0).C
                SL.UserRebars(k).X2 = SL.Tw / 2.0R - SL.RStop(0).C

                k = k + 1
                SL.UserRebars.Add(New ReinforcementLayer)
                SL.UserRebars(k).c = SL.RSbot(0).C
                SL.UserRebars(k).nBars = nsidebars
                SL.UserRebars(k).R = SL.Tsection_RBside
                SL.UserRebars(k).Y1 = SL.Tf
                SL.UserRebars(k).Y2 = yintstartside + Rspaceside
                SL.UserRebars(k).X1 = -SL.Tw / 2.0R + SL.RStop(0).C
                SL.UserRebars(k).X2 = -SL.Tw / 2.0R + SL.RStop(0).C
            End If
        End If

        ' Only with a single RStop layer. The second layer's depth below the top is the first top
        ' cover, plus half its bar diameter, plus Rv.D, plus half the second layer's bar diameter.
        If SL.Tsection_UseWeb2ndLayer And Jbot = 0 Then
            k = k + 1
            SL.UserRebars.Add(New ReinforcementLayer)
            SL.UserRebars(k).c = SL.RStop(0).C + SL.RStop(0).R.D / 2.0R + SL.Rv.D + SL.Tsection_Web2ndLayer.R.D / 2.0R
            SL.UserRebars(k).nBars = SL.Tsection_Web2ndLayer.nBars
            SL.UserRebars(k).R = SL.Tsection_Web2ndLayer.R
            SL.UserRebars(k).Y1 = SL.H - SL.UserRebars(k).c
            SL.UserRebars(k).Y2 = SL.UserRebars(k).Y1
            SL.UserRebars(k).X1 = -SL.Tw / 2.0R + SL.RStop(0).C
            SL.UserRebars(k).X2 = SL.Tw / 2.0R - SL.RStop(0).C
        End If
    End Sub
    ''' <summary>
    ''' Returns FS times |M| over the capacity on the moment's side, or 100 when that capacity is
    ''' not positive. With FS = 1.5, M = -40 and McapR = 80, the result is 0.75.
    ''' </summary>
    Public Function WALL_STR_CHECK(ByRef M As Double, ByRef McapL As Double, ByRef McapR As Double, ByRef FS As Double) As Double
        Dim APPLIEDM As Double

        ' Zero moment counts as the McapL side, giving a ratio of 0 whenever McapL is positive.
        If M >= 0.0R Then
            APPLIEDM = McapL

        Else
            APPLIEDM = McapR

        End If
        If APPLIEDM > 0.0R Then
            WALL_STR_CHECK = FS * Math.Abs(M / APPLIEDM)

        Else
            WALL_STR_CHECK = 100.0R

        End If
    End Function
    ''' <summary>
    ''' Scans every point, skipping excluded ones, and returns the index with the largest
    ''' StressCheck or StressCheckM value in column MyN.
    ''' </summary>
    Public Function GetCriticalSTR_MomentPoint(ByRef W As WallResults, ByRef MyN As Integer) As Integer
        'PURPOSE: GET THE LOADLINE WITH THE HIGHEST MOMENT INDEX
        Dim I As Integer
        Dim CRITSTR As Double
        GetCriticalSTR_MomentPoint = 0
        ' The loop bound comes from W.EL, so StressCheck and StressCheckM must have at least as
        ' many rows.
        For I = 0 To W.EL.GetUpperBound(0)
            If W.DoNotUseBaseWall(I, MyN) Then Continue For
            ' CRITSTR starts at 0, so if no ratio is above zero the result stays 0. Only a
            ' strictly larger value moves it, so on ties the first index wins.
            If W.StressCheck(I, MyN) > CRITSTR Then
                GetCriticalSTR_MomentPoint = I
                CRITSTR = W.StressCheck(I, MyN)
            End If
            ' Tested after StressCheck, so a point's moment-only ratio can still make it governing
            ' when its combined ratio did not.
            If W.StressCheckM(I, MyN) > CRITSTR Then
                GetCriticalSTR_MomentPoint = I
                CRITSTR = W.StressCheckM(I, MyN)
            End If
        Next
    End Function

End Module
