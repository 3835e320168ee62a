' Derives the bending stiffness EI for each wall type and writes it into column n of MyW.EI, one
' value per node. It also builds the axial load profile of a wall for stage MyN. Every stiffness
' routine converts units the same way: when MyU is 2 or more, CE = ConvE/ConvEA scales the
' modulus, and CD = ConvLD replaces the default length factor 12. Most routines write one constant
' EI to every node 0..Nd. The secant routine computes EI node by node from the moment in M, using
' Ieff_SecantWall and ICrack_SecantWall, and then averages over nST..nFin. For axial load,
' Calc_AxialWallLoad resizes MyP and then either zeroes column MyN of Wres.P or calls
' Calc_AxialWallLoadBase. That routine accumulates support loads and self-weight into MyP, copies
' MyP into Wres.P, and then adds surcharges and line loads.
Partial Module MOD_Walls
    Public Sub SetUpSoldierPileEI(ByRef MyW As MOD_WallTemplate.WallResults, ByVal n As Integer, ByVal M() As Double, ByRef MyU As Integer, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef myWsec As MOD_Walls.Wall, ByRef P3 As MOD_3D_Project.Project3D_Deep)

        Dim i As Integer
        Dim CL As Double
        Dim V As Double
        Dim CE As Double = 1
        Dim CD As Double = 12

        ' With MyU below 2, CE stays 1 and CD stays 12, so the stored section values are used
        ' unchanged except for the length factor applied to W.
        If MyU >= 2 Then '2=m
            CE = MyI.ConvE / MyI.ConvEA
            CD = MyI.ConvLD
        End If

        If myWsec.WallTypeClassIndex = 33 Then ' 33 = Timber Secant
            V = myWsec.W * MyI.ConvLD
            ' Full circular section of diameter W*CD, I = pi*d^4/64, times the timber modulus.
            ' Example: W=2, CD=12 gives d=24 and I = pi*331776/64 ≈ 16286, then multiplied by E
            ' and CE.
            CL = Math.PI * (((myWsec.W * CD) ^ 4) / 64) * P3.Timber(myWsec.TimberMatIndex).E * CE
        Else
            If myWsec.UseReinforcement = False Then
                ' An unreinforced section takes its stiffness from the steel beam alone; a Type 3
                ' beam with UseDoubleChannel counts two sections, so the value doubles.
                CL = myWsec.Beam.Ixx * myWsec.Esteel * CE
                If myWsec.Beam.Type = 3 And myWsec.UseDoubleChannel = True Then
                    CL = CL * 2
                End If
            Else
                If myWsec.UsePlainConcrete = False Then
                    ' A reinforced section that is not plain concrete uses the whole concrete
                    ' circle of diameter W*CD with Econc, and the steel contributes nothing.
                    CL = myWsec.Econc * Math.PI * (((myWsec.W * CD) ^ 4) / 64) * CE
                Else
                    ' The plain-concrete case multiplies the stored Diaphragm(0).Ixx by pi as well
                    ' as by Econc.
                    CL = (myWsec.Econc * Math.PI * myWsec.Diaphragm(0).Ixx) * CE
                End If
            End If
        End If

        ' The same CL goes to every node, so this stage has uniform stiffness down the full wall
        ' height.
        For i = 0 To MyW.Nd()
            MyW.EI(i, n) = CL
        Next i

    End Sub

    Public Sub SetUpSPTCwallEI(ByRef MyW As MOD_WallTemplate.WallResults, ByVal n As Integer, ByVal M() As Double, ByRef MyU As Integer, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef Wsec As MOD_Walls.Wall)
        Dim i As Integer
        Dim CL As Double
        Dim CE As Double = 1
        Dim CD As Double = 12

        If MyU >= 2 Then '2=m
            CE = MyI.ConvE / MyI.ConvEA
            CD = MyI.ConvLD
        End If

        Dim SteelTypes As Integer = 1
        If Wsec.Beam.Type = 3 And Wsec.UseDoubleChannel = True Then
            SteelTypes = 2
        End If

        ' Composite stiffness is the steel term plus a percentage of the concrete rectangle
        ' Bf*H^3/12. Example: Bf=24, H=12 gives 3456; with ConcreteEffectI=50 that becomes
        ' 1728*Econc. SteelTypes is 2 for a Type 3 beam with double channels.
        CL = (SteelTypes * Wsec.Beam.Ixx * Wsec.Esteel) + ((Wsec.ConcreteEffectI / 100) * ((Wsec.Diaphragm(0).Bf * (Wsec.Diaphragm(0).H ^ 3)) / 12) * Wsec.Econc)
        ' CE is applied after both terms are summed, so steel and concrete get the same modulus
        ' conversion.
        CL = CL * CE

        For i = 0 To MyW.Nd()
            MyW.EI(i, n) = CL
        Next i

    End Sub

    Public Sub SetUpCustomWallEI(ByRef MyW As MOD_WallTemplate.WallResults, ByVal n As Integer, ByVal M() As Double, ByRef MyU As Integer, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef Wsec As MOD_Walls.Wall)

        Dim i As Integer
        Dim CL As Double
        Dim V As Double
        Dim CE As Double = 1
        Dim CD As Double = 12

        If MyU >= 2 Then '2=m
            CE = MyI.ConvE / MyI.ConvEA
            CD = MyI.ConvLD
        End If

        ' Stiffness comes from the first user beam entry; any further UserBeams entries do not
        ' enter this value.
        CL = Wsec.UserBeams(0).I * Wsec.UserBeams(0).E * CE

        For i = 0 To MyW.Nd()
            MyW.EI(i, n) = CL
        Next i

    End Sub


    Public Sub SetUpSheetPileEI(ByRef MyW As MOD_WallTemplate.WallResults, ByVal n As Integer, ByVal M() As Double, ByRef MyU As Integer, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef Wsec As MOD_Walls.Wall)

        Dim i As Integer
        Dim CL As Double
        Dim V As Double
        Dim CE As Double = 1

        If MyU >= 2 Then '2=m
            CE = MyI.ConvE / MyI.ConvEA
        End If

        ' Sheet Ixx is multiplied by the wall spacing MyW.S; no length factor CD is computed here,
        ' just CE.
        CL = Wsec.Sheet.Ixx * Wsec.Esteel * MyW.S * CE

        For i = 0 To MyW.Nd()
            MyW.EI(i, n) = CL
        Next i

    End Sub
    Public Sub SetUpTimberSheetPileEI(ByRef MyW As MOD_WallTemplate.WallResults, ByVal n As Integer, ByVal M() As Double, ByRef MyU As Integer, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef myWsec As MOD_Walls.Wall, ByRef P3 As MOD_3D_Project.Project3D_Deep)

        Dim i As Integer
        Dim CE As Double = 1
        Dim CD As Double = 12

        If MyU >= 2 Then '2=m
            CE = MyI.ConvE / MyI.ConvEA
            CD = MyI.ConvLD
        End If


        ' Rectangle of width S*CD and thickness W*CD, I = b*h^3/12. Example: S=1, W=0.5, CD=12
        ' gives 12*6^3/12 = 216, then times the timber E and CE. The operators evaluate left to
        ' right, so the /12 applies to the product before it.
        Dim CL As Double = myWsec.S * CD * ((myWsec.W * CD) ^ 3) / 12 * P3.Timber(myWsec.TimberMatIndex).E * CE

        For i = 0 To MyW.Nd()
            MyW.EI(i, n) = CL
        Next i

    End Sub

    Public Sub SetUpBoxSheetPileEI(ByRef MyW As MOD_WallTemplate.WallResults, ByVal n As Integer, ByVal M() As Double, ByRef MyU As Integer, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef Wsec As MOD_Walls.Wall)

        Dim i As Integer
        Dim CL As Double
        Dim V As Double
        Dim CE As Double = 1

        If MyU >= 2 Then '2=m
            CE = MyI.ConvE / MyI.ConvEA
        End If

        ' The box sheet uses the Ixx of its equivalent sheet, scaled by spacing MyW.S like a plain
        ' sheet.
        CL = Wsec.MyBoxSheet.SheetEquivalent.Ixx * Wsec.Esteel * MyW.S * CE

        For i = 0 To MyW.Nd()
            MyW.EI(i, n) = CL
        Next i

    End Sub

    ''' <summary>
    ''' Writes nodes nST..nFin of column n only; other nodes keep whatever they held. The steps are:
    ''' a base EI from the section type, plus an optional secondary-pile term, then an average over
    ''' the range.
    ''' </summary>
    Public Sub SetUpSecantPileEI(ByRef MyW As MOD_WallTemplate.WallResults, ByVal n As Integer, ByVal M() As Double, ByVal nST As Integer, ByVal nFin As Integer, ByRef MyU As Integer, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef Wsec As MOD_Walls.Wall, ByRef Concrete() As MOD_Materials.StructuralMaterial)

        Dim i As Integer
        Dim C_EI As Double
        Dim I_EI As Double
        Dim a As Double
        Dim BEFF As Double
        Dim CE As Double = 1
        Dim CD As Double = 12
        Dim DiamDX As Double
        Dim SteelTypes As Integer


        If MyU >= 2 Then '2=m
            CE = MyI.ConvE / MyI.ConvEA
            CD = MyI.ConvLD
        End If


        If Wsec.UseReinforcement = False Then
            ' Non-circular unreinforced beams get a moment-dependent effective EI; Type 1 beams
            ' drop to the steel-only branch further down.
            If Wsec.Beam.Type <> 1 Then 'NOT CIRCULAR
                'Beam D = Beam.Htot  NB PIPE CAN STILL BE USED BUT NOT DOUBLE PIPE
                'NB SINGLE PIPE IS CLASSIFIED AS TYPE 1 BUT IS HANDLED AS A PLAIN PUG

                'Work Out HA chord length where DX =system bottom D/2
                If Wsec.WallType = 2 Then
                    a = 0
                    ' The chord a is W*sqrt(1-(DiamDX/W)^2), from sin(acos). Example: DiamDX=1,
                    ' W=2 gives acos(0.5)=60°, sin=0.866, so a = 1.732*ConvLD.
                    DiamDX = Wsec.Beam.D * MyI.ConvDX
                    ' The guard keeps the Acos argument below 1; otherwise a is set to 0.
                    If DiamDX < Wsec.W Then
                        a = Math.Acos(DiamDX / Wsec.W)
                        a = Math.Sin(a) * Wsec.W * MyI.ConvLD
                    Else
                        a = 0
                    End If
                    'effective width limited by bf plus twice the beam depth
                    BEFF = MyW.S
                    DiamDX = Wsec.Beam.bf + 2 * Wsec.Beam.D
                    ' For WallType 2 the effective width is the spacing, capped at bf + 2*D.
                    BEFF = Math.Min(BEFF, DiamDX)
                Else
                    a = 0
                    DiamDX = Wsec.Beam.D * MyI.ConvDX
                    If DiamDX < Wsec.W Then
                        a = Math.Acos(DiamDX / Wsec.W)
                        a = Math.Sin(a) * Wsec.W * MyI.ConvLD
                        ' For other wall types the effective width is the chord a, capped at the
                        ' flange width bf. When DiamDX is not below W, BEFF is not assigned here
                        ' and keeps its declared 0.
                        BEFF = a
                        BEFF = Math.Min(Wsec.Beam.bf, BEFF)
                    Else
                        a = 0
                    End If

                End If


                SteelTypes = 1
                If Wsec.Beam.Type = 3 And Wsec.UseDoubleChannel = True Then
                    SteelTypes = SteelTypes * 2
                End If

                ' Each node uses its own moment M(i), so EI varies along the wall before the
                ' averaging step. Steel Ixx and area are scaled by SteelTypes, and UseCover is
                ' passed as the full-pile option.
                For i = nST To nFin
                    'Calculates Ieffective of Section
                    I_EI = Ieff_SecantWall(BEFF, Wsec.Beam.D, Wsec.Beam.tf, Wsec.Beam.bf, Wsec.Beam.Ixx * SteelTypes, Wsec.Beam.A * SteelTypes, Wsec.Beam.tw, Wsec.Beam.E, Wsec.Econc, Wsec.Fc, M(i), MyU, Wsec.ConcreteEffectI, Wsec.UseCover, Wsec.W * MyI.ConvLD)
                    'now returns inches-UNITS

                    C_EI = (Wsec.Esteel * I_EI * CE)
                    MyW.EI(i, n) = C_EI
                Next i


            Else
                'PipePiles
                For i = nST To nFin
                    ' Pipe piles (Type 1) use the steel section alone, so no moment dependence
                    ' applies.
                    C_EI = (Wsec.Esteel * Wsec.Beam.Ixx * CE)
                    MyW.EI(i, n) = C_EI
                Next i

            End If
        Else
            If Wsec.UsePlainConcrete = False Then
                For i = nST To nFin
                    ' Same full concrete circle as the soldier-pile case, repeated at each node in
                    ' the range.
                    C_EI = (Wsec.Econc * Math.PI * (((Wsec.W * CD) ^ 4) / 64) * CE)
                    MyW.EI(i, n) = C_EI
                Next i
            Else
                For i = nST To nFin
                    C_EI = (Wsec.Econc * Math.PI * Wsec.Diaphragm(0).Ixx) * CE
                    MyW.EI(i, n) = C_EI
                Next i
            End If
        End If

        ' The secondary pile stiffness is added on top of the EI already written, before the
        ' averaging, so it raises the mean by the same amount.
        If Wsec.HasReinforcedSecondaryPile = True Then
            '*New Include unreinforced2nd pile
            Dim iConc As Integer = Wsec.ConcMatIndex
            ' A non-negative UnreinforcedConcMatIndex picks a separate concrete; otherwise the
            ' wall's main concrete material is used.
            If Wsec.UnreinforcedConcMatIndex >= 0 Then
                iConc = Wsec.UnreinforcedConcMatIndex
            End If
            Dim Econc As Double = Concrete(iConc).E

            ' Uses 0.7 of the full circular stiffness of diameter H. Example: H=24 gives
            ' pi*24^4/64 ≈ 16286, so ESec ≈ 11400*Econc*CE.
            Dim ESec As Double = 0.7 * Econc * Math.PI * ((Wsec.SecondaryPile.H ^ 4) / 64) * CE

            If Wsec.Secant_MultipleEmptyPiles = True Then
                ' With multiple empty piles, the term is multiplied by their count
                ' Secant_NemptyPiles.
                ESec *= Wsec.Secant_NemptyPiles
            End If

            For i = nST To nFin
                MyW.EI(i, n) += ESec
            Next i
        End If

        ' Every node from nST to nFin gets one value, the sum divided by the nodes in that range. Example:
        ' Nd=3, EI 10,20,30,40 over 0..3 gives 25 at all nodes.
        a = 0
        For i = nST To nFin
            a += MyW.EI(i, n)
        Next i
        a /= (nFin - nST + 1)
        For i = nST To nFin
            MyW.EI(i, n) = a
        Next i

    End Sub
    Public Sub SetUpCombinedSheetPileEI(ByRef MyW As MOD_WallTemplate.WallResults, ByVal n As Integer, ByRef MyU As Integer, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef Wsec As MOD_Walls.Wall)

        Dim i As Integer
        Dim CL As Double
        Dim V As Double
        Dim CE As Double = 1

        If MyU >= 2 Then '2=m
            CE = MyI.ConvE / MyI.ConvEA
        End If

        ' Combined sheets are scaled by the section's own spacing Wsec.S instead of MyW.S.
        CL = Wsec.CombinedSheet.Ixx * Wsec.Esteel * Wsec.S * CE

        For i = 0 To MyW.Nd()
            MyW.EI(i, n) = CL
        Next i

    End Sub

    Public Sub SetUpVinylSheetPileEI(ByRef MyW As MOD_WallTemplate.WallResults, ByVal n As Integer, ByVal M() As Double, ByRef MyU As Integer, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef Wsec As MOD_Walls.Wall)

        Dim i As Integer
        Dim CL As Double
        Dim V As Double
        Dim CE As Double = 1

        If MyU >= 2 Then '2=m
            CE = MyI.ConvE / MyI.ConvEA
        End If

        ' Same form as the steel sheet but with the vinyl material modulus in place of Esteel.
        CL = Wsec.Sheet.Ixx * Wsec.MyVinylSheet.E * MyW.S * CE

        For i = 0 To MyW.Nd()
            MyW.EI(i, n) = CL
        Next i

    End Sub

    Public Function Ieff_SecantWall(ByVal Beff As Double, ByVal D As Double, ByVal tf As Double, ByVal bf As Double, ByVal Ixx As Double, _
                                ByVal Ast As Double, ByVal Tw As Double, ByVal Esteel As Double, ByVal Econc As Double, ByVal Fc As Double, ByVal M As Double, _
                                ByRef MyU As Integer, ByRef concIE As Double, ByRef OptUseFULLPILE As Boolean, ByVal DiamDX As Double) As Double

        ' I effective calculation for either secant wall or contiguous piles(w or w/o cover)
        'CALCULATION DONE in US UNITS


        Dim cmcrack As Double
        Dim tempIICrack As Double
        Dim tempII As Double
        Dim nn As Double
        Dim FE As Double
        Dim TempIxx As Double
        Dim TempIxx2 As Double

        'CALCULATION DONE in US UNITS


        Dim DX As Double = 1
        Dim Fxx As Double
        Dim Fxx2 As Double
        Dim fxAst As Double
        Dim FxTw As Double
        Dim FxEs As Double
        Dim FxEc As Double
        Dim FxFc As Double
        Dim FxM As Double
        Dim CONCRETEeffectI As Double

        CONCRETEeffectI = concIE / 100


        ' Each input is converted by the ratio of unit table entry MyU-1 to entry 0, so the
        ' arithmetic runs in the units of entry 0. Both moduli use the same factor FxEs.
        If MyU >= 2 Then
            DX = MOD_UnitConversions.UnitConvert(MyU - 1).Dx / MOD_UnitConversions.UnitConvert(0).Dx
            Fxx = MOD_UnitConversions.UnitConvert(MyU - 1).I / MOD_UnitConversions.UnitConvert(0).I
            fxAst = MOD_UnitConversions.UnitConvert(MyU - 1).A / MOD_UnitConversions.UnitConvert(0).A
            FxEs = MOD_UnitConversions.UnitConvert(MyU - 1).E / MOD_UnitConversions.UnitConvert(0).E
            FxFc = MOD_UnitConversions.UnitConvert(MyU - 1).fc / MOD_UnitConversions.UnitConvert(0).fc
            FxM = MOD_UnitConversions.UnitConvert(MyU - 1).M / MOD_UnitConversions.UnitConvert(0).M

            Beff = Beff * DX
            D = D * DX
            tf = tf * DX
            bf = bf * DX
            Ixx = Ixx * Fxx
            Ast = Ast * fxAst
            Tw = Tw * DX
            Esteel = Esteel * FxEs
            Econc = Econc * FxEs
            Fc = Fc * FxFc
            M = M * FxM
            DiamDX = DiamDX * DX
        End If


        ' nn is the modular ratio Es/Ec; it transforms steel into equivalent concrete.
        nn = Esteel / Econc


        If OptUseFULLPILE = True Then
            ' Full pile: the concrete circle plus steel at (nn-1), because the steel displaces
            ' concrete; otherwise a Beff×D rectangle plus steel at nn.
            tempII = (Math.PI * (DiamDX ^ 4) / 64) + (Ixx * (nn - 1))
        Else
            tempII = MOD_Concrete.I_rect(Beff, D) + (Ixx * nn)
        End If

        ' Cracking moment = I * 7.5*sqrt(1000*Fc) / (1000*D/2). The 1000 factors take Fc up and
        ' the result back down by the same factor.
        FE = ((tempII * Math.Sqrt(Fc * 1000)) * 7.5) / ((1000 * D) / 2)
        tempII = tempII / nn

        ' When the moment does not exceed the cracking moment, the concrete part is reduced by the
        ' ConcreteEffectI percentage and the steel part is kept.
        If Math.Abs(M) <= FE Then

            If OptUseFULLPILE = True Then
                tempII = ((Math.PI * (DiamDX ^ 4) / 64) * CONCRETEeffectI) + (Ixx * (nn - 1))
            Else
                tempII = (MOD_Concrete.I_rect(Beff, D) * CONCRETEeffectI) + (Ixx * nn)
            End If

            FE = ((tempII * Math.Sqrt(Fc * 1000)) * 7.5) / ((1000 * D) / 2)
            tempII = tempII / nn

            Ieff_SecantWall = tempII


        Else

            Try
                'IF CONCRETE Is Not CRACKED
                'ASSUME the Compression zone at the neutral axis has a Width = Beff
                'ASSUME the Tension zone Is that of the Pile Ixx=Pile Ixx
                cmcrack = ICrack_SecantWall(Beff, D, tf, bf, Ixx, Ast, Tw, Esteel, Econc)
                'CALC Icrack-section

                'Proportion of cracking and non cracking
                Ieff_SecantWall = (FE / Math.Abs(M)) ^ 3 * tempII + (1 - ((FE / Math.Abs(M)) ^ 3)) * cmcrack
                ' The blend is capped at the gross uncracked value tempII.
                Ieff_SecantWall = Math.Min(Ieff_SecantWall, tempII)


            Catch MyEx As Exception
                ' On an exception, 0 is stored; the final Max then returns the steel Ixx.
                Ieff_SecantWall = 0
            End Try

        End If

        ' Dividing by Fxx returns the result to the caller's units; Ixx is converted too, so the
        ' floor below compares like with like.
        If MyU >= 2 Then
            Ieff_SecantWall *= (1 / Fxx)
            Ixx *= (1 / Fxx)
        End If

        Return Math.Max(Ieff_SecantWall, Ixx)

    End Function

    Public Function ICrack_SecantWall(ByVal Beff As Double, ByVal D As Double, ByVal tf As Double, ByVal bf As Double, ByVal Ixx As Double, _
                                   ByVal Ast As Double, ByVal Tw As Double, ByVal Esteel As Double, ByVal Econc As Double) As Double

        'CALCULATION to be DONE in US UNITS


        Dim Cd1 As Double
        Dim Cd2 As Double
        Dim cma As Double
        Dim cmb As Double
        Dim cmc As Double

        Cd1 = bf - Tw
        Cd2 = D - tf
        Dim nn As Double = Esteel / Econc
        Dim bmod As Double = Beff / nn

        cma = bmod
        cmb = (Cd1 * tf) + (2 * bf * D) - (2 * Cd1 * Cd2)
        cmc = -(Cd1 * (tf ^ 2)) - (bf * (D ^ 2)) + (Cd1 * (D ^ 2))


        Dim cmx1 As Double
        Dim cmx2 As Double
        Dim blnSoln As Boolean

        blnSoln = Mod_Math.Solve_Quadratic(cmx1, cmx2, cma, cmb, cmc)
        If blnSoln = True Then
            ' The larger root is taken as the neutral-axis depth; a negative depth, or a False
            ' result from Solve_Quadratic, falls back to the steel Ixx alone.
            cmx1 = Math.Max(cmx1, cmx2)

            If cmx1 >= 0 Then
                Dim tempa As Double
                Dim tempb As Double

                ' Steel Ixx plus the parallel-axis term Ast*(D/2 - x)^2, shifting the steel about
                ' the neutral axis at depth x.
                tempa = Ixx + (Ast * (((D / 2) - cmx1) ^ 2))
                ' Concrete compression block of transformed width Beff/nn and depth cmx1, taken about the neutral
                ' axis as b*x^3/3.
                tempb = (bmod * (cmx1 ^ 3)) / 3

                ICrack_SecantWall = tempa + tempb 'CALCULATION DONE in US UNITS
            Else
                ICrack_SecantWall = Ixx
            End If
        Else
            ICrack_SecantWall = Ixx
        End If

    End Function


    ''' <summary>
    ''' ReDim without Preserve sizes MyP to nodes 0..Nd and clears it, so every call starts from
    ''' zero load.
    ''' </summary>
    Public Sub Calc_AxialWallLoad(ByVal MyN As Integer, ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef Windex As Integer, ByRef MyP() As Double,
                                ByRef UseWallAxialB As Boolean, ByRef WSEC() As MOD_Walls.Wall, ByRef MSTL() As MOD_Materials.StructuralMaterial, ByRef MCONC() As MOD_Materials.StructuralMaterial, ByRef MREB() As MOD_Materials.StructuralMaterial,
                                ByRef P3 As MOD_3D_Project.Project3D_Deep)

        'NB Primarily Axial needs to be based on Moment e.g. frame2015 base forces
        ReDim MyP(DS.Staging(Windex).MyWall.Nd)


        Dim j As Integer

        If UseWallAxialB Then
            Calc_AxialWallLoadBase(MyN, DS, Windex, MyP, UseWallAxialB, WSEC, MSTL, MCONC, MREB, P3)

            Try
                ' Exceptions from distributing base moments to wall elements are swallowed, so the
                ' axial result already written stays in place.
                DS.WallElements(0).DistributeBaseWallMomentsToElements(DS.Staging(Windex).Wres, Windex, DS.WallElements, WSEC, MyN, DS.ProjectInfo, False, True, DS, P3)
            Catch ex As Exception

            End Try

        Else

            ' With axial load disabled, column MyN of Wres.P is zeroed so that earlier values do
            ' not carry over.
            For j = 0 To DS.Staging(Windex).MyWall.Nd
                DS.Staging(Windex).Wres.P(j, MyN) = 0
            Next j

        End If

    End Sub

    Public Sub Calc_AxialWallLoadBase(ByVal MyN As Integer, ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef Windex As Integer, ByRef MyP() As Double,
                                        ByRef UseWallAxialB As Boolean, ByRef WSEC() As MOD_Walls.Wall, ByRef MSTL() As MOD_Materials.StructuralMaterial, ByRef MCONC() As MOD_Materials.StructuralMaterial, ByRef MREB() As MOD_Materials.StructuralMaterial,
                                        ByRef P3 As MOD_3D_Project.Project3D_Deep)

        Dim i As Integer

        Try
            ' When MyP is unallocated, it is sized from the first dimension of Wres.P.
            If MyP Is Nothing Then ReDim MyP(DS.Staging(Windex).Wres.P.GetUpperBound(0))

            'get load to Pile
            ' 1) Supports
            Calc_AxialWallLoadSupports(MyN, DS.Staging(Windex).Wres, MyP, DS.Supports, Windex, P3)
            ' 2) Deadweight of wall
            If DS.Staging(Windex).S(MyN).IncludeWallWeight Then Calc_DeadWeightWallToAxial(MyN, DS, WSEC, Windex, MyP, MSTL, MCONC, MREB, P3)

            ' Column MyN of Wres.P is overwritten with the accumulated MyP; the surcharge and
            ' line-load routines below act on Wres after this copy.
            For i = 0 To DS.Staging(Windex).MyWall.Nd
                DS.Staging(Windex).Wres.P(i, MyN) = MyP(i)
            Next i

        Catch ex As Exception
        End Try

        ' Each load source sits in its own Try, so a failure in one still lets the later ones run.
        Try
            MOD_DeepCalculator.PAXIAL_VerticalSurcharge(DS.Surcharges, MyN, DS.Staging(Windex).Wres, Windex)
        Catch ex As Exception
        End Try

        Try
            'PAXIALLineLoads
            MOD_DeepCalculator.PAXIAL_VerticalLineLoads(DS.LineLoads, DS.Staging(Windex).Wres, Windex, MyN) 'Check transfer normal load
        Catch ex As Exception
        End Try


    End Sub

    ''' <summary>
    ''' For each node, adds the vertical component of every active support attached to this wall at
    ''' either end index, provided the node lies at or below the support level Z. Loads are scaled
    ''' by wall spacing over support spacing, so the value steps up once below each support.
    ''' Example: Fx=100 at 30° gives V=50; with MyW.S=2 and S=4, each node below receives 25.
    ''' </summary>
    Public Sub Calc_AxialWallLoadSupports(ByVal MyN As Integer, ByRef MyW As MOD_WallTemplate.WallResults, ByRef P() As Double, ByRef MySP As List(Of MOD_Supports.Support), ByRef Windex As Integer, ByRef P3 As MOD_3D_Project.Project3D_Deep)
        'used for both single wall and secant wall
        'NB Primarily Axial needs to be based on Moment e.g. frame2015 base forces

        If MySP Is Nothing Then Exit Sub
        If MySP.Count = 0 Then Exit Sub

        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        Dim CL As Double
        Dim V As Double
        Dim CE As Double

        For i = 0 To MyW.Nd()

            For j = 0 To MySP.Count - 1
                If MySP(j).IsActive(MyN) Then
                    If Windex = MySP(j).WallIndex Or Windex = MySP(j).WallIndexEnd Then
                        If MyW.EL(i) <= MySP(j).Z Then
                            Select Case MySP(j).Type
                                ' Props, slabs and springs add load and struts subtract it;
                                ' anchors and frames add nothing in this routine.
                                Case 0 'Prop
                                    'Props use the beta method from walls to find the anchor-prop load
                                    CE = MySP(j).Angle * Math.PI / 180
                                    V = MySP(j).Fx(MyN) * Math.Sin(CE)
                                    P(i) += V * MyW.S / MySP(j).S
                                Case 1 'Anchor
                                Case 2 'Strut
                                    CE = MySP(j).Angle * Math.PI / 180
                                    V = MySP(j).Fx(MyN) * Math.Sin(CE)
                                    P(i) -= V * MyW.S / MySP(j).S
                                Case 3 'Slab
                                    V = MOD_Supports.SlabSupportVerticalReaction(MySP(j), MyN, 1, 1, P3.DesignSections(0).ProjectInfo, P3.Slabs, P3.Concrete)
                                    P(i) += V * MyW.S / MySP(j).S
                                Case 4 'Frame
                                Case 5 'Spring
                                    CE = MySP(j).Angle * Math.PI / 180
                                    V = MySP(j).Fx(MyN) * Math.Sin(CE)
                                    P(i) += V * MyW.S / MySP(j).S
                            End Select
                        End If
                    End If
                End If
            Next j

        Next i

    End Sub


    Public Sub Calc_DeadWeightWallToAxial(ByRef MyN As Integer, ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef WSEC() As MOD_Walls.Wall, ByRef Windex As Integer,
                                           ByRef P() As Double, ByRef MSTL() As MOD_Materials.StructuralMaterial, ByRef MCONC() As MOD_Materials.StructuralMaterial, ByRef MREB() As MOD_Materials.StructuralMaterial, ByRef P3 As MOD_3D_Project.Project3D_Deep)
        'ALSO being used for WallElements deadweight to axial

        Dim i As Integer

        ' The base wall spans from the node at Top to the node at Top-L, with node indices taken
        ' from Find_iAtEL.
        If DS.BaseWallIsActive(Windex, MyN) Then
            'Base Wall Weight
            Dim i1 As Integer
            Dim i2 As Integer

            i1 = Find_iAtEL(DS.Staging(Windex).Wres.EL, DS.Staging(Windex).MyWall.Top)
            i2 = Find_iAtEL(DS.Staging(Windex).Wres.EL, DS.Staging(Windex).MyWall.Top - DS.Staging(Windex).MyWall.L)
            Calc_DeadWeightWallToAxialBase(MyN, i1, i2, DS.GetWallSection(Windex, P3), P, DS.ProjectInfo, MSTL, MCONC, MREB, DS.Staging(Windex).MyWall.S, DS.Staging(Windex).Wres)

        End If


        If DS.WallElements.Count = 0 Then Exit Sub

        For i = 0 To DS.WallElements.Count - 1
            If DS.WallElements(i).IsActive(MyN) Then
                ' Each active element on this wall uses the section selected by its WallProperty
                ' for stage MyN.
                If DS.WallElements(i).WallIndex = Windex Then
                    Dim i1 As Integer
                    Dim i2 As Integer

                    i1 = Find_iAtEL(DS.Staging(Windex).Wres.EL, DS.WallElements(i).Top)
                    i2 = Find_iAtEL(DS.Staging(Windex).Wres.EL, DS.WallElements(i).Bottom)

                    Calc_DeadWeightWallToAxialBase(MyN, i1, i2, WSEC(DS.WallElements(i).WallProperty(MyN)), P, DS.ProjectInfo, MSTL, MCONC, MREB, DS.Staging(Windex).MyWall.S, DS.Staging(Windex).Wres)


                End If
            End If
        Next i


    End Sub
    ''' <summary>
    ''' Turns self-weight into cumulative axial load: each segment's weight is added to its lower
    ''' node and to every node below it down to i2. Example: weight 2 per unit length, EL 10, 9, 7
    ''' with i1=0, i2=2 gives P(1)+=2 and P(2)+=2+4=6.
    ''' </summary>
    Public Sub Calc_DeadWeightWallToAxialBase(ByRef MyN As Integer, ByRef i1 As Integer, ByRef i2 As Integer, ByRef MyW As MOD_Walls.Wall, ByRef P() As Double, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MSTL() As MOD_Materials.StructuralMaterial, ByRef MCONC() As MOD_Materials.StructuralMaterial, ByRef MREB() As MOD_Materials.StructuralMaterial, ByRef SpaceH As Double, ByRef MyWres As MOD_WallTemplate.WallResults)

        Dim j As Integer
        Dim k As Integer
        Dim V As Double
        Dim VF As Double

        Dim Dx As Double
        Dim MyLimit As Integer

        ' Nothing is added when the top node is at the last index.
        If i1 + 1 > P.GetUpperBound(0) Then Exit Sub

        V = MOD_Seismic.Calculate_WallLinearWeight(MyW, MyI, MSTL, MCONC, MREB)

        ' The linear weight is multiplied by the horizontal spacing SpaceH to give the weight per
        ' unit height for this wall spacing.
        V = V * SpaceH

        MyLimit = P.GetUpperBound(0)

        ' The loops stop at the smaller of i2 and the last index of P, so nodes below i2 receive
        ' no self-weight.
        For j = i1 + 1 To Math.Min(i2, MyLimit)
            ' Segment lengths are EL(j-1)-EL(j), which is positive when elevation falls with node
            ' index.
            VF = V * (MyWres.EL(j - 1) - MyWres.EL(j))
            For k = j To Math.Min(i2, MyLimit)
                P(k) += VF
            Next k
        Next j
    End Sub

End Module
