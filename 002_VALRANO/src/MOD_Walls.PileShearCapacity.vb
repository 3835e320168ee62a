' Computes shear capacities for the wall types in MOD_Walls and drives a wall redesign. Steel
' soldier and sheet piles return a single capacity: either a stress from Tall_Steel times a shear
' area, or, for the EC3 steel code, the result of SteelBeamCalculator. The vinyl and
' plain-concrete routines write capacities into the per-node VultL and VultR arrays of WallResults
' for stage column MyN, and they skip nodes flagged by DoNotUseBaseWall. The plain-concrete
' routines base the shear on the chord length where neighbouring circular piles overlap.
' Redesign_Wall_WithSupports finds the critical nodes, calls the redesign routine for the wall
' type, and then recomputes moment capacities for every stage.
Imports VALRANO.MOD_WallTemplate
Imports VALRANO.MOD_SpringSupportClass

Partial Module MOD_Walls
#Region "Capacity Functions"
    'internal shear
    Public Function Vcap_SoldierPile(ByRef MyST As SteelBeam, ByVal MyN As Integer, ByRef MyU As Integer, ByRef MyXML As MyXML_Result _
                                     , ByRef S As Steel_Code, ByRef MyI As ProjectInformation) As Double
        ' Returns the shear capacity of one steel soldier-pile section and logs each step to
        ' MyXML. Outside EC3 it is stress times shear area. Under EC3 it is the plastic shear
        ' resistance from SteelBeamCalculator.
        Dim Vshear As Double
        Dim Aw As Double
        If S.IsEC3code = False Then
            ' Only the four listed beam types set Aw. Any other type leaves Aw at 0, so the
            ' non-EC3 capacity comes out as 0.
            Select Case MyST.Type
                Case BeamType.WSection
                    Aw = (MyST.D - 2 * MyST.tf) * MyST.tw
                    MyXML.Add_ThreeParameterMerge("Shear area A", "v", "(D", "", "", "-", "", "2 t", "f", "", "", ") t", "w", "", "", Math.Round(Aw, MyI.RoundA), MyI.UnitA)
                Case BeamType.UChannel
                    Aw = (MyST.D - 2 * MyST.tf) * MyST.tw
                    MyXML.Add_ThreeParameterMerge("Shear area A", "v", "(D", "", "", "-", "", "2 t", "f", "", "", ") t", "w", "", "", Math.Round(Aw, MyI.RoundA), MyI.UnitA)
                Case BeamType.DWSection
                    ' A double W section has two webs, so the single-web area (D − 2tf)·tw is
                    ' doubled.
                    Aw = (MyST.D - 2 * MyST.tf) * MyST.tw * 2
                    MyXML.Add_ThreeParameterMerge("Shear area A", "v", "2 (D", "", "", "-", "", "2 t", "f", "", "", ") t", "w", "", "", Math.Round(Aw, MyI.RoundA), MyI.UnitA)

                Case BeamType.CircularPipe
                    ' For pipes the whole section area is used as the shear area.
                    Aw = MyST.A
                    MyXML.Add_SimpleEqual("Shear area is taken as user defined pipe area A", "v", Math.Round(Aw, MyI.RoundA), MyI.UnitA)

            End Select

            ' The Tall_Steel result for stage MyN is scaled by ConvAE and ConvE before it is
            ' multiplied by Aw. The logged value and the return value both use the same product
            ' Vshear·Aw.
            Vshear = Tall_Steel(MyN, MyST.Fy, MyXML, MyI) * MyI.ConvAE * MyI.ConvE

            MyXML.Add_TwoParameterMultiply("Design shear capacity V", "cap.des1", "t", "des", "A", "v", CStr(Math.Round(Vshear * Aw, MyI.RoundF)), MyI.UnitF)

            Vcap_SoldierPile = Vshear * Aw
        Else
            Dim EC7 As New SteelBeamCalculator
            Aw = EC7.EC7_ShearArea_Avx(MyST, MyXML, MyI)
            'capacity
            Vshear = EC7.EC7_Shear_VplRD(Aw, MyST.Fy, S, MyI, MyXML, "y")
            ' On the EC3 path the VplRd result, computed about the y axis, already includes the
            ' shear area, so it is returned without a further multiplication by Aw.
            Vcap_SoldierPile = Vshear
        End If
    End Function
    ''' <summary>
    ''' Returns the sheet-pile shear capacity scaled to the wall spacing. The section's web strip
    ''' h·t per width b is multiplied by the spacing S, which is converted with ConvLD.
    ''' </summary>
    Public Function Vcap_SheetPile(ByRef SH As SheetPile, ByVal MyN As Integer, ByRef MyW As Wall, ByRef MyU As Integer, ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation) As Double
        Dim Vshear As Double
        Dim Aw As Double
        Vshear = Tall_Steel(MyN, MyW.FySteel, MyXML, MyI)
        ' A zero web thickness falls back to the flange thickness, so sections that only define Tf
        ' still get a nonzero area.
        If SH.Tw = 0.0# Then Aw = SH.Tf Else Aw = SH.Tw
        ' Example: h = 0.4, t = 0.01, b = 0.6 and a converted spacing of 1.2 give an area of
        ' 0.4·0.01·1.2/0.6 = 0.008. This is then multiplied by the stress and the unit factors.
        Vcap_SheetPile = Vshear * SH.h * Aw * (MyW.S * MyI.ConvLD) * MyI.ConvAE * MyI.ConvE / SH.b

    End Function
    ''' <summary>
    ''' Gives every usable node of stage column MyN the same vinyl-sheet capacity, Vallow per unit
    ''' spacing times S, on both the left and right sides.
    ''' </summary>
    Public Sub VvinylSheetPile_Wall(ByRef MyWsec As Wall, ByVal MyN As Integer, ByVal MyU As Integer, ByRef DS As DesignSection, ByRef MyW As WallResults, ByVal isService As Boolean, ByRef FS_STR As Double)
        Dim i As Integer
        Dim MyVcap As Double = MyWsec.MyVinylSheet.Vallow * MyWsec.S
        ' For strength checks (isService False) the capacity is divided by FS_STR, so FS_STR must
        ' be nonzero there. Service checks keep the unfactored value.
        If isService = False Then MyVcap = (MyWsec.MyVinylSheet.Vallow * MyWsec.S) / FS_STR
        For i = 0 To MyW.Nd
            ' Excluded base-wall nodes are skipped and keep their previous VultL and VultR.
            If MyW.DoNotUseBaseWall(i, MyN) = True Then Continue For
            MyW.VultL(i, MyN) = MyVcap
            MyW.VultR(i, MyN) = MyW.VultL(i, MyN)
        Next
    End Sub
    ''' <summary>
    ''' Builds one ConcreteSection per wall diaphragm in MySLB, copying the geometry and adding
    ''' code-factored strengths and optional user rebars. MySLB is reallocated on each call.
    ''' </summary>
    Public Sub Set_Dummy_ConcreteSectionsFromWall(ByRef RCS As RCsolver, ByRef MyW As Wall, ByRef MySLB() As ConcreteSection, ByRef CurrentCode As Integer, ByVal OptTreatAsSlab As Boolean, ByVal SectionType As Integer _
                                         , ByRef OptSetAsUserBars As Boolean, ByRef MyI As ProjectInformation)

        ReDim MySLB(MyW.Diaphragm.GetUpperBound(0))
        Dim i As Integer
        ' kt depends only on the project and the selected code, so it is computed once outside the
        ' loop.
        Dim kt As Double = RCS.Return_kt(MyI, ConcreteCodes(CurrentCode))
        For i = 0 To MyW.Diaphragm.GetUpperBound(0)
            MySLB(i) = New ConcreteSection(0)
            MyW.Diaphragm(i).Copy(MySLB(i))
            ' For section type 0 the web thickness is raised to at least Bf. The new value is also
            ' written back to the wall's own diaphragm, so the call changes MyW as well as MySLB.
            If SectionType = 0 Then
                MySLB(i).Tw = Math.Max(MySLB(i).Tw, MySLB(i).Bf)
                MyW.Diaphragm(i).Tw = MySLB(i).Tw
            End If

            MySLB(i).UseGFRP = MyW.UseGFRP
            MySLB(i).GFRPmatIndex = MyW.GFRPmatIndex

            MySLB(i).RebarMatIndex = MyW.Diaphragm(i).RebarMatIndex
            MySLB(i).Type = SectionType
            MySLB(i).TreatAsSlab = OptTreatAsSlab
            ' Fcd and Fyd are derived from each section's own Fc and Fy, using the partial factors
            ' of ConcreteCodes(CurrentCode).
            MySLB(i).Fcd = RCS.Return_Fcd(MySLB(i).Fc, ConcreteCodes(CurrentCode).gConc _
                                                         , ConcreteCodes(CurrentCode).acc, kt)
            MySLB(i).Fyd = RCS.Return_Fyd(ConcreteCodes(CurrentCode), MySLB(i).Fy, ConcreteCodes(CurrentCode).gSteel, MyI)

            If OptSetAsUserBars = True Then
                MySLB(i).UseUserRebars = True
                ' Wall class 29 uses T-section bar layout and class 30 uses inverted-T layout.
                ' Every other class uses the rectangular layout.
                Select Case MyW.WallTypeClassIndex
                    Case Is = 29
                        ConcreteTsection_DetermineUserBarsFromWall(MySLB(i))
                    Case Is = 30
                        ConcreteInvertedTsection_DetermineUserBarsFromWall(MySLB(i))
                        ' Inverted-T sections take their stirrup legs from the first diaphragm,
                        ' whatever the index i.
                        MySLB(i).N_stirrup_legs = MyW.Diaphragm(0).N_stirrup_legs
                    Case Else
                        ConcreteRect_DetermineUserBarsFromWall(MySLB(i))
                        ' Legs are Bf divided by the stirrup spacing Sh. A non-positive Sh gives 0
                        ' legs instead of dividing by zero.
                        If MyW.Diaphragm(i).Sh > 0 Then
                            MySLB(i).N_stirrup_legs = MySLB(i).Bf / MyW.Diaphragm(i).Sh
                        Else
                            MySLB(i).N_stirrup_legs = 0
                        End If


                End Select

            End If
        Next


    End Sub
    ''' <summary>
    ''' Sets a plain-concrete pile capacity for stage column MyN. It overwrites VultL and VultR
    ''' rather than taking a minimum with their existing values.
    ''' </summary>
    Public Sub Vcapacity_PlainPileWall(ByRef MyN As Integer, ByRef MyW As Wall, ByRef MyU As Integer, ByRef MyI As ProjectInformation, ByRef Wres As WallResults)
        Dim i As Integer
        ' Myb stays 12 for unit systems below 2 and becomes ConvLD otherwise. It converts S, and W
        ' for unreinforced walls, into the units of the diaphragm height.
        Dim Myb As Double = 12.0#
        Dim MyH As Double
        If MyU >= 2 Then
            Myb = MyI.ConvLD
        End If
        Dim MySpan As Double = MyW.S * Myb
        MyH = MyW.Diaphragm(0).H
        If MyW.UseReinforcement = False Then MyH = MyW.W * Myb
        Dim r As Double = MyH / 2


        Dim Fvc As Double
        Dim theta As Double
        Dim alf_b As Double
        Dim L_b As Double
        Dim MyArea As Double
        Dim Vcap As Double

        Fvc = VFrFvc_ACI318(0, MyW.Fc, 0.85, MyU, MyI)

        MyArea = MyW.Diaphragm(0).A

        ' When the pile height is no more than half the span, or for wall type 0, half the section
        ' area carries the shear. Otherwise H > 0.5·span, which keeps the Acos argument below 1.
        If MyH <= 0.5 * MySpan Or MyW.WallType = 0 Then
            Vcap = MyArea * Fvc / 2 'kN
        Else
            ' Example: H = 1.0 and span = 1.6 give theta = acos(0.8) ≈ 0.644. With r = 0.5 this
            ' gives L_b = 0.5·0.6·2 = 0.6, the chord across the pile overlap.
            theta = System.Math.Acos(0.5 * MySpan / MyH)
            L_b = r * System.Math.Sin(theta) * 2
            Vcap = L_b * Myb * Fvc * 2 * 2 * 2 'kN
        End If
        ' The loop runs over the first dimension of VultL, not over a node count taken from the
        ' wall.
        For i = 0 To Wres.VultL.GetUpperBound(0)
            If Wres.DoNotUseBaseWall(i, MyN) = True Then Continue For
            Wres.VultL(i, MyN) = Vcap
            Wres.VultR(i, MyN) = Vcap
        Next

    End Sub
    ''' <summary>
    ''' Like the overload above, but it also handles secant walls with several empty piles or a
    ''' different empty-pile size. It applies ConvFY and the divisor FS_DIV, and only ever lowers
    ''' the VultL and VultR values already stored.
    ''' </summary>
    Public Sub Vcapacity_PlainPileWall(ByRef MyN As Integer, ByRef MyW As Wall, ByRef MyU As Integer, ByRef MyI As ProjectInformation _
                                       , ByVal OptionReplaceVcap As Boolean, ByVal FS_DIV As Double, ByRef Wres As WallResults)
        Dim i As Integer
        Dim Myb As Double = 12.0#
        Dim MyH As Double
        If MyU >= 2 Then
            Myb = MyI.ConvLD
        End If
        Dim MySpan As Double = MyW.S * Myb


        MyH = MyW.Diaphragm(0).H
        If MyW.UseReinforcement = False Then MyH = MyW.W * Myb

        Dim r As Double = MyH / 2


        Dim Fvc As Double
        Dim theta As Double
        Dim alf_b As Double
        Dim L_b As Double
        Dim MyArea As Double
        Dim Vcaps As Double
        Dim delta_s As Double

        Fvc = VFrFvc_ACI318(0, MyW.Fc, 0.85, MyU, MyI)

        ' delta_s is the spacing minus the pile height, which is the clear gap between full piles.
        ' It is negative when the piles overlap.
        delta_s = MyW.S * Myb - MyH
        MyArea = MyW.Diaphragm(0).A
        If MyW.WallType = 2 And MyW.Secant_MultipleEmptyPiles = True Then
            Dim Hempty As Double = MyH
            If MyW.Secant_EmptyPile_Different = True Then Hempty = MyW.Secant_EmptyPile_Size * MyI.ConvLD
            ' If the gap is smaller than N empty piles, each empty pile overlaps its neighbours
            ' and the chord path applies. Otherwise the full section area is used.
            If delta_s < Hempty * MyW.Secant_NemptyPiles Then
                ' Example: Hempty = 0.6, N = 2 and delta_s = 0.6 give ds = 0.3 − 0.15 = 0.15 and
                ' ra = 0.15/0.6 = 0.25. Then alf_b = acos(0.25) ≈ 1.318 and L_b = 0.6·0.968 ≈
                ' 0.58.
                Dim ds As Double = Hempty / 2 - 0.5 * delta_s / MyW.Secant_NemptyPiles
                Dim ra As Double = Math.Abs((0.5 * Hempty - ds) / Hempty)
                alf_b = System.Math.Acos(ra)
                L_b = Hempty * System.Math.Sin(alf_b)
                Vcaps = L_b * MyI.ConvLD * Fvc * 2 * 2 * 2 'kN
            Else
                Vcaps = MyArea * Fvc / 2 'kN
            End If
        Else
            If MyW.WallType = 2 And MyW.Secant_EmptyPile_Different = True Then
                ' The result is rounded to 3 decimals so that an empty pile that exactly fills the
                ' gap counts as touching and goes to the overlap branch. A positive result means
                ' the empty pile sits inside the gap, so its own circle area is used.
                If Math.Round(MyW.S - MyH / Myb - MyW.Secant_EmptyPile_Size, 3) > 0 Then
                    MyArea = Math.PI / 4 * (MyW.Secant_EmptyPile_Size * Myb) ^ 2
                    Vcaps = MyArea * Fvc / 2 'kN
                Else
                    ' This is the law of cosines in the triangle formed by the full-pile radius r,
                    ' half the span and the empty-pile radius. alf_b is the angle at the full-pile
                    ' centre, and 2·r·sin(alf_b) is the intersection chord.
                    alf_b = Math.Acos((r ^ 2 + (0.5 * MySpan) ^ 2 - (MyW.Secant_EmptyPile_Size * MyI.ConvLD * 0.5) ^ 2) / (r * MySpan))
                    L_b = r * Math.Sin(alf_b) * 2
                    ' delta_s is recomputed here using the empty-pile size instead of the full
                    ' pile height.
                    delta_s = MyW.S * Myb - MyW.Secant_EmptyPile_Size * MyI.ConvLD
                    Vcaps = L_b * delta_s * Fvc * 2 * 2 * 2   'kN
                End If
            Else
                If MyH <= 0.5 * MySpan Or MyW.WallType = 0 Then
                    Vcaps = MyArea * Fvc / 2 'kN
                Else
                    alf_b = System.Math.Acos(0.5 * MySpan / MyH)
                    L_b = r * System.Math.Sin(alf_b) * 2
                    Vcaps = L_b * delta_s * Fvc * 2 * 2 * 2 'kN
                End If
            End If

        End If
        'convert Vcap to dbl lt reinf
        Vcaps = Vcaps * MyI.ConvFY / FS_DIV
        ' Each value is the minimum of Vcaps and the stored capacity, so VultL and VultR must
        ' already hold capacities before this runs.
        For i = 0 To Wres.VultL.GetUpperBound(0)
            If Wres.DoNotUseBaseWall(i, MyN) = True Then Continue For
            Wres.VultL(i, MyN) = Math.Min(Vcaps, Wres.VultL(i, MyN))
            Wres.VultR(i, MyN) = Math.Min(Vcaps, Wres.VultR(i, MyN))
        Next

    End Sub
    ''' <summary>
    ''' Same as the overload above, but fc comes from P3.Concrete at MyConcIndex. The chord for a
    ''' different-size empty pile is found from a right triangle instead of the law of cosines.
    ''' </summary>
    Public Sub Vcapacity_PlainPileWall_DifferentUnreinforcedPile(ByRef MyN As Integer, ByRef MyW As Wall, ByRef MyU As Integer, ByRef MyI As ProjectInformation _
                                       , ByVal OptionReplaceVcap As Boolean, ByVal FS_DIV As Double, ByRef MyConcIndex As Integer, ByRef Wres As WallResults, ByRef P3 As Project3D_Deep)
        Dim i As Integer
        Dim Myb As Double = 12.0#
        Dim MyH As Double
        ' The index is clamped to the range 0 to the upper bound of P3.Concrete, so any
        ' out-of-range index selects the nearest end entry.
        Dim MyIdx As Integer = Math.Max(MyConcIndex, 0)
        MyIdx = Math.Min(MyIdx, P3.Concrete.GetUpperBound(0))
        Dim Myfc As Double = P3.Concrete(MyIdx).Fc
        If MyU >= 2 Then
            Myb = MyI.ConvLD
        End If
        Dim MySpan As Double = MyW.S * Myb

        MyH = MyW.Diaphragm(0).H
        If MyW.UseReinforcement = False Then MyH = MyW.W * Myb

        Dim r As Double = MyH / 2


        Dim Fvc As Double
        Dim theta As Double
        Dim alf_b As Double
        Dim L_b As Double
        Dim MyArea As Double
        Dim Vcaps As Double
        Dim delta_s As Double

        Fvc = VFrFvc_ACI318(0, Myfc, 0.85, MyU, MyI)

        delta_s = MyW.S * Myb - MyH
        MyArea = MyW.Diaphragm(0).A
        If MyW.WallType = 2 And MyW.Secant_MultipleEmptyPiles = True Then
            Dim Hempty As Double = MyH
            If MyW.Secant_EmptyPile_Different = True Then Hempty = MyW.Secant_EmptyPile_Size * MyI.ConvLD
            If delta_s < Hempty * MyW.Secant_NemptyPiles Then
                Dim ds As Double = Hempty / 2 - 0.5 * delta_s / MyW.Secant_NemptyPiles
                Dim ra As Double = Math.Abs((0.5 * Hempty - ds) / Hempty)
                alf_b = System.Math.Acos(ra)
                L_b = Hempty * System.Math.Sin(alf_b)
                Vcaps = L_b * MyI.ConvLD * Fvc * 2 * 2 * 2 'kN
            Else
                Vcaps = MyArea * Fvc / 2 'kN
            End If
        Else
            If MyW.WallType = 2 And MyW.Secant_EmptyPile_Different = True Then
                If Math.Round(MyW.S - MyH / Myb - MyW.Secant_EmptyPile_Size, 3) > 0 Then
                    MyArea = Math.PI / 4 * (MyW.Secant_EmptyPile_Size * Myb) ^ 2
                    Vcaps = MyArea * Fvc / 2 'kN
                Else
                    ' dfromempty is the empty-pile radius and dfromFullPile is half the clear gap.
                    ' With Myb equal to ConvLD, the branch test gives S − H ≤ empty size, so the
                    ' value under Sqrt is not negative.
                    Dim dfromempty As Double = MyW.Secant_EmptyPile_Size * MyI.ConvLD * 0.5
                    Dim dfromFullPile As Double = (MyW.S * MyI.ConvLD - MyH) / 2
                    ' Example: empty size 0.8, S = 1.2 and H = 0.6 give a radius of 0.4 and a half
                    ' gap of 0.3. Then ds = sqrt(0.16 − 0.09) ≈ 0.265, L_b ≈ 0.53, and delta_s =
                    ' 1.2 − 0.8 = 0.4.
                    Dim ds As Double = Math.Sqrt(dfromempty ^ 2 - dfromFullPile ^ 2)
                    'distances from edeges tangent to emptypeile surface and full pile surface intersects
                    L_b = ds * 2  'distance from outer surface
                    delta_s = MyW.S * Myb - MyW.Secant_EmptyPile_Size * MyI.ConvLD
                    Vcaps = L_b * delta_s * Fvc * 2 * 2 * 2   'kN
                End If
            Else
                If MyH <= 0.5 * MySpan Or MyW.WallType = 0 Then
                    Vcaps = MyArea * Fvc / 2 'kN
                Else
                    alf_b = System.Math.Acos(0.5 * MySpan / MyH)
                    L_b = r * System.Math.Sin(alf_b) * 2
                    Vcaps = L_b * delta_s * Fvc * 2 * 2 * 2 'kN
                End If
            End If

        End If
        'convert Vcap to dbl lt reinf
        Vcaps = Vcaps * MyI.ConvFY / FS_DIV
        ' As in the other overload, each stored capacity can only be lowered, never raised.
        For i = 0 To Wres.VultL.GetUpperBound(0)
            If Wres.DoNotUseBaseWall(i, MyN) = True Then Continue For
            Wres.VultL(i, MyN) = Math.Min(Vcaps, Wres.VultL(i, MyN))
            Wres.VultR(i, MyN) = Math.Min(Vcaps, Wres.VultR(i, MyN))
        Next

    End Sub
#End Region

    ''' <summary>
    ''' Redesigns a wall section around its critical moment and shear locations and then refreshes
    ''' the moment capacities for all stages. It returns the flag from the wall-type redesign
    ''' routine.
    ''' </summary>
    Public Function Redesign_Wall_WithSupports(ByRef MyW As WallInstance, ByRef ST As List(Of Stage), ByRef SP As List(Of Support), ByRef MyR As DEEP_Redesign _
                                               , ByVal MyI As ProjectInformation, ByVal Windex As Integer, ByRef DS As DesignSection, ByRef UserSoilCodeIndex1 As Integer _
                                               , ByRef MyWres As WallResults, ByRef MyWsec As Wall, ByRef P3 As Project3D_Deep) As Boolean
        Dim iStage As Integer
        Dim iNode As Integer
        Dim Mcrit1 As Double
        Dim Mcrit2 As Double
        Dim Node1 As Integer
        Dim Node2 As Integer
        Dim Stage1 As Integer
        Dim Stage2 As Integer
        Dim Lu1 As Double
        Dim Lu2 As Double
        Dim Vcrit1 As Double
        Dim Vcrit2 As Double
        Dim Lu_Dummy As Double
        Dim IsRedesigned As Boolean = False
        ' Fills the two critical moments and shears with their nodes and stages. The Lu1 and Lu2
        ' values returned here are replaced just below.
        Redesign_Wall_DetCritical(MyWres, ST, Mcrit2, Mcrit1, Vcrit2, Vcrit1, Lu1, Lu2, Node1, Node2, Stage1, Stage2)

        Dim NodeP() As Double
        Dim TempCode As General_SoilCode
        Dim UseFS As Boolean
        Dim FSwall As Double

        ' With no supports list, the unsupported lengths come from the no-support routine.
        ' Otherwise the supports of wall Windex are taken into account.
        If SP Is Nothing Then
            Lu1 = Lu_Wall_At_I_noSupports(Stage1, MyWres, ST, MyWres.EL(Node1), Lu_Dummy, True)
            Lu2 = Lu_Wall_At_I_noSupports(Stage2, MyWres, ST, MyWres.EL(Node2), Lu_Dummy, True)
        Else
            Lu1 = Lu_Wall_At_I_wSupports(Stage1, MyWres, SP, ST, MyWres.EL(Node1), Lu_Dummy, Windex, True)
            Lu2 = Lu_Wall_At_I_wSupports(Stage2, MyWres, SP, ST, MyWres.EL(Node2), Lu_Dummy, Windex, True)
        End If

        ' Wall types 2 and 3 share the same branches. Types 6 to 9 do nothing and leave
        ' IsRedesigned False.
        Select Case MyWsec.WallType
            Case 0
                If MyWsec.UseReinforcement = False Then
                    ' Without reinforcement a type 0 wall is redesigned as a steel soldier-pile
                    ' wall. With reinforcement it is redesigned as a reinforced or a plain
                    ' concrete pile wall.
                    IsRedesigned = Redesign_SoldierPileWall(MyWsec, Stage1, Node1, Stage2, Node2, Lu1, Lu2, DS.MySteelCode, MyR, MyI.UnitSystem, MyI, DS.SizeStandard, MyWres, P3)
                Else
                    If MyWsec.UsePlainConcrete = False Then
                        IsRedesigned = Redesign_ReinforcedPileWall(MyWsec, ST, Stage1, Node1, Stage2, Node2, Lu1, Lu2, DS.MySteelCode, MyR, MyI, MyWres, P3)
                    Else
                        IsRedesigned = Redesign_PlainConcreteWall(MyWsec, Stage1, Node1, Stage2, Node2, ST, MyI.UnitSystem, MyI, MyWres)
                    End If
                End If
            Case 1
                IsRedesigned = Redesign_Wall_SheetPile(MyWsec, Stage1, Node1, Stage2, Node2, Lu1, Lu2, DS.MySteelCode, MyR, MyI.UnitSystem, DS, Windex, MyWres)
            Case 2
                If MyWsec.UseReinforcement = False Then
                    IsRedesigned = Redesign_SecantPileWall(MyWsec, Stage1, Node1, Stage2, Node2, Lu1, Lu2, DS.MySteelCode, MyR, MyI.UnitSystem, MyI, DS.SizeStandard, MyWres, P3)
                Else
                    If MyWsec.UsePlainConcrete = False Then
                        IsRedesigned = Redesign_ReinforcedPileWall(MyWsec, ST, Stage1, Node1, Stage2, Node2, Lu1, Lu2, DS.MySteelCode, MyR, MyI, MyWres, P3)
                    Else
                        IsRedesigned = Redesign_PlainConcreteWall(MyWsec, Stage1, Node1, Stage2, Node2, ST, MyI.UnitSystem, MyI, MyWres)
                    End If
                End If
            Case 3
                If MyWsec.UseReinforcement = False Then
                    IsRedesigned = Redesign_SecantPileWall(MyWsec, Stage1, Node1, Stage2, Node2, Lu1, Lu2, DS.MySteelCode, MyR, MyI.UnitSystem, MyI, DS.SizeStandard, MyWres, P3)
                Else
                    If MyWsec.UsePlainConcrete = False Then
                        IsRedesigned = Redesign_ReinforcedPileWall(MyWsec, ST, Stage1, Node1, Stage2, Node2, Lu1, Lu2, DS.MySteelCode, MyR, MyI, MyWres, P3)
                    Else
                        IsRedesigned = Redesign_PlainConcreteWall(MyWsec, Stage1, Node1, Stage2, Node2, ST, MyI.UnitSystem, MyI, MyWres)
                    End If
                End If
            Case 4
                IsRedesigned = Redesign_DiaphragmWall(MyWsec, ST, Stage1, Node1, Stage2, Node2, Lu1, Lu2, DS.MySteelCode, MyR, MyI, MyWres, P3)
            Case 5
                IsRedesigned = Redesign_SecantPileWall(MyWsec, Stage1, Node1, Stage2, Node2, Lu1, Lu2, DS.MySteelCode, MyR, MyI.UnitSystem, MyI, DS.SizeStandard, MyWres, P3)
            Case 6
            Case 7
            Case 8
            Case 9
            Case 10
                IsRedesigned = Redesign_Wall_TimberSheetPile(MyWsec, Stage1, Node1, Stage2, Node2, Lu1, Lu2, DS.TimberCodeIndex, MyR, MyI.UnitSystem, DS, Windex, MyWres, True, P3)
        End Select

        ' NodeP holds one stage's column of P, sized by the node count Nd of the WallInstance.
        ReDim NodeP(MyW.Nd)
        FSwall = 1
        ' FSwall is reset to 1 for each stage, so one stage's factor cannot carry over into the
        ' next.
        For iStage = 0 To ST.Count - 1
            UseFS = False
            FSwall = 1
            If ST(iStage).UseWallFS = True Then
                UseFS = True
                FSwall = ST(iStage).FS_STR_Wall
            End If
            ' If the user soil code for this stage enables a wall factor, its first entry
            ' overrides the stage's own factor.
            DS.Return_TempUserCode(iStage, UserSoilCodeIndex1, TempCode)
            If TempCode.S(0).UseWallFS = True Then
                UseFS = True
                FSwall = TempCode.S(0).F_Wall
            End If
            For iNode = 0 To MyW.Nd
                NodeP(iNode) = MyWres.P(iNode, iStage)
            Next
            ' The capacity update runs for every stage even when no redesign took place, using
            ' that stage's pressures and factor.
            Update_WallCapacity_M(MyWres, NodeP, iStage, MyI, Windex, ST(iStage), DS, P3.Concrete, P3.RebarSteel, UseFS, FSwall, MyWsec, False, P3)
        Next
        Redesign_Wall_WithSupports = IsRedesigned
    End Function

End Module
