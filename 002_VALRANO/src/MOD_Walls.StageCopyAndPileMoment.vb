' Copies, remaps and checks stage-by-stage wall results. CopyStage_Wall duplicates every per-node
' result and spring state of one stage into another stage slot. Copy_Results_ToWall moves a
' stage-by-node result set (moment, shears, dx, elevations) into the wall's node-by-stage arrays,
' either taking the incoming node list or interpolating onto the wall's own evenly spaced nodes.
' Concrete_Pile_Mcapacity builds a capacity envelope for each wall section, writes check ratios
' for one stage into StressCheckM and StressCheck, and stores capacity over FS in MultR and MultL.
' MultL and MultR are shared: the capacity routine writes them, CopyStage_Wall copies them between
' stages, and Copy_Results_ToWall saves and restores them around RedimensionWallParameters.
Imports VALRANO.MOD_WallGeometry_Standard
Imports System.Math

Imports VALRANO.MOD_Semiprobabilistic_Design_Shallow_foundations
Imports VALRANO.MOD_WallGeometry_Precast_Box
Imports VALRANO.MOD_Liner
Imports VALRANO.MOD_SoilType
Imports VALRANO.MOD_Geotechnical
Imports Elegant.Ui

Imports VALRANO.MOD_Initialize_Analysis
Imports VALRANO.MOD_Anchors
Imports VALRANO.MOD_Utilities




Partial Module MOD_Walls

    ''' <summary>
    ''' Copies stage MyN1 into stage slot MyN2 for nodes 0 to Nd and overwrites whatever MyN2 held;
    ''' MyN1 is only read. Both indices must be valid stage columns of each array, or the group
    ''' holding the failing array is skipped for that node without any error being raised.
    ''' </summary>
    Public Sub CopyStage_Wall(ByRef MyW As MOD_WallTemplate.WallResults, ByVal MyN1 As Integer, ByVal MyN2 As Integer)
        'MyN1: Current Stage
        'MyN2: Stage % to Copy to (For uncracked stages)


        Dim i As Integer, j As Integer
        ' k is the highest node index, and both loops run up to and including it.
        Dim k As Integer = MyW.Nd()

        j = MyN2
        i = MyN1

        ' iExc and iSur are copied in their own Try, so a bad stage index for these arrays does
        ' not stop the node copies below.
        Try
            MyW.iExc(j) = MyW.iExc(i)
            MyW.iSur(j) = MyW.iSur(i)
        Catch ex As Exception

        End Try
        ' i is reused as the node counter from here on, so the source stage is read through MyN1
        ' and not through i.
        For i = 0 To k
            Try
                MyW.EI(i, j) = MyW.EI(i, MyN1)
            Catch ex As Exception

            End Try

            ' Each Try is a separate group. An exception partway through a group leaves its
            ' earlier assignments done and skips its later ones for this node only, and then the
            ' loop moves on.
            Try
                MyW.TpresI(i, j) = MyW.TpresI(i, MyN1)
                MyW.TpresJ(i, j) = MyW.TpresJ(i, MyN1)
                MyW.WpresL(i, j) = MyW.WpresL(i, MyN1)
                MyW.WpresR(i, j) = MyW.WpresR(i, MyN1)

                MyW.QpresI(i, j) = MyW.QpresI(i, MyN1)
                MyW.QpresJ(i, j) = MyW.QpresJ(i, MyN1)

                'Stresses
                MyW.SvL(i, j) = MyW.SvL(i, MyN1)
                MyW.SvR(i, j) = MyW.SvR(i, MyN1)
                MyW.SvTL(i, j) = MyW.SvTL(i, MyN1)
                MyW.SvTR(i, j) = MyW.SvTR(i, MyN1)
                MyW.HTL(i, j) = MyW.HTL(i, MyN1)
                MyW.HTR(i, j) = MyW.HTR(i, MyN1)

                'Moment Lenghts for getting strains
                MyW.MultL(i, j) = MyW.MultL(i, MyN1)
                MyW.MultR(i, j) = MyW.MultR(i, MyN1)
                MyW.VultL(i, j) = MyW.VultL(i, MyN1)
                MyW.VultR(i, j) = MyW.VultR(i, MyN1)

            Catch ex As Exception

            End Try

            ' These member results sit in their own group, so a failure among the pressure or
            ' stress arrays above does not stop them from being copied.
            Try
                MyW.P(i, j) = MyW.P(i, MyN1)
                MyW.VI(i, j) = MyW.VI(i, MyN1)
                MyW.VJ(i, j) = MyW.VJ(i, MyN1)
                MyW.M(i, j) = MyW.M(i, MyN1)
                MyW.dx(i, j) = MyW.dx(i, MyN1)
                MyW.an(i, j) = MyW.an(i, MyN1)


            Catch ex As Exception

            End Try

        Next i

        ' All four spring sets share one Try per node, so if copying SpLI(i) fails, SpLJ, SpRI and
        ' SpRJ for that node are not copied either.
        For i = 0 To k


            Try


                MyW.SpLI(i).b(j) = MyW.SpLI(i).b(MyN1)
                MyW.SpLI(i).bA(j) = MyW.SpLI(i).bA(MyN1)
                MyW.SpLI(i).bP(j) = MyW.SpLI(i).bP(MyN1)
                MyW.SpLI(i).IsActive(j) = MyW.SpLI(i).IsActive(MyN1)
                MyW.SpLI(i).IsSubmerged(j) = MyW.SpLI(i).IsSubmerged(MyN1)

                ' only depends on z
                MyW.SpLI(i).R(j) = MyW.SpLI(i).R(MyN1)
                MyW.SpLI(i).Rmin(j) = MyW.SpLI(i).Rmin(MyN1)
                MyW.SpLI(i).R0(j) = MyW.SpLI(i).R0(MyN1)
                MyW.SpLI(i).Rmax(j) = MyW.SpLI(i).Rmax(MyN1)
                MyW.SpLI(i).Sa(j) = MyW.SpLI(i).Sa(MyN1)
                MyW.SpLI(i).So(j) = MyW.SpLI(i).So(MyN1)
                MyW.SpLI(i).Sp(j) = MyW.SpLI(i).Sp(MyN1)
                MyW.SpLI(i).Sv(j) = MyW.SpLI(i).Sv(MyN1)
                MyW.SpLI(i).x(j) = MyW.SpLI(i).x(MyN1)
                MyW.SpLI(i).x0(j) = MyW.SpLI(i).x0(MyN1)
                MyW.SpLI(i).xMin(j) = MyW.SpLI(i).xMin(MyN1)
                MyW.SpLI(i).xMax(j) = MyW.SpLI(i).xMax(MyN1)

                MyW.SpLI(i).OCR(j) = MyW.SpLI(i).OCR(MyN1)


                MyW.SpLJ(i).b(j) = MyW.SpLJ(i).b(MyN1)
                MyW.SpLJ(i).bA(j) = MyW.SpLJ(i).bA(MyN1)
                MyW.SpLJ(i).bP(j) = MyW.SpLJ(i).bP(MyN1)
                MyW.SpLJ(i).IsActive(j) = MyW.SpLJ(i).IsActive(MyN1)
                MyW.SpLJ(i).IsSubmerged(j) = MyW.SpLJ(i).IsSubmerged(MyN1)

                ' only depends on z
                MyW.SpLJ(i).R(j) = MyW.SpLJ(i).R(MyN1)
                MyW.SpLJ(i).Rmin(j) = MyW.SpLJ(i).Rmin(MyN1)
                MyW.SpLJ(i).R0(j) = MyW.SpLJ(i).R0(MyN1)
                MyW.SpLJ(i).Rmax(j) = MyW.SpLJ(i).Rmax(MyN1)
                MyW.SpLJ(i).Sa(j) = MyW.SpLJ(i).Sa(MyN1)
                MyW.SpLJ(i).So(j) = MyW.SpLJ(i).So(MyN1)
                MyW.SpLJ(i).Sp(j) = MyW.SpLJ(i).Sp(MyN1)
                MyW.SpLJ(i).Sv(j) = MyW.SpLJ(i).Sv(MyN1)
                MyW.SpLJ(i).x(j) = MyW.SpLJ(i).x(MyN1)
                MyW.SpLJ(i).x0(j) = MyW.SpLJ(i).x0(MyN1)
                MyW.SpLJ(i).xMin(j) = MyW.SpLJ(i).xMin(MyN1)
                MyW.SpLJ(i).xMax(j) = MyW.SpLJ(i).xMax(MyN1)

                MyW.SpLJ(i).OCR(j) = MyW.SpLJ(i).OCR(MyN1)


                MyW.SpRI(i).b(j) = MyW.SpRI(i).b(MyN1)
                MyW.SpRI(i).bA(j) = MyW.SpRI(i).bA(MyN1)
                MyW.SpRI(i).bP(j) = MyW.SpRI(i).bP(MyN1)
                MyW.SpRI(i).IsActive(j) = MyW.SpRI(i).IsActive(MyN1)
                MyW.SpRI(i).IsSubmerged(j) = MyW.SpRI(i).IsSubmerged(MyN1)

                ' only depends on z
                MyW.SpRI(i).R(j) = MyW.SpRI(i).R(MyN1)
                MyW.SpRI(i).Rmin(j) = MyW.SpRI(i).Rmin(MyN1)
                MyW.SpRI(i).R0(j) = MyW.SpRI(i).R0(MyN1)
                MyW.SpRI(i).Rmax(j) = MyW.SpRI(i).Rmax(MyN1)
                MyW.SpRI(i).Sa(j) = MyW.SpRI(i).Sa(MyN1)
                MyW.SpRI(i).So(j) = MyW.SpRI(i).So(MyN1)
                MyW.SpRI(i).Sp(j) = MyW.SpRI(i).Sp(MyN1)
                MyW.SpRI(i).Sv(j) = MyW.SpRI(i).Sv(MyN1)
                MyW.SpRI(i).x(j) = MyW.SpRI(i).x(MyN1)
                MyW.SpRI(i).x0(j) = MyW.SpRI(i).x0(MyN1)
                MyW.SpRI(i).xMin(j) = MyW.SpRI(i).xMin(MyN1)
                MyW.SpRI(i).xMax(j) = MyW.SpRI(i).xMax(MyN1)

                MyW.SpRI(i).OCR(j) = MyW.SpRI(i).OCR(MyN1)


                MyW.SpRJ(i).b(j) = MyW.SpRJ(i).b(MyN1)
                MyW.SpRJ(i).bA(j) = MyW.SpRJ(i).bA(MyN1)
                MyW.SpRJ(i).bP(j) = MyW.SpRJ(i).bP(MyN1)
                MyW.SpRJ(i).IsActive(j) = MyW.SpRJ(i).IsActive(MyN1)
                MyW.SpRJ(i).IsSubmerged(j) = MyW.SpRJ(i).IsSubmerged(MyN1)

                ' only depends on z
                MyW.SpRJ(i).R(j) = MyW.SpRJ(i).R(MyN1)
                MyW.SpRJ(i).Rmin(j) = MyW.SpRJ(i).Rmin(MyN1)
                MyW.SpRJ(i).R0(j) = MyW.SpRJ(i).R0(MyN1)
                MyW.SpRJ(i).Rmax(j) = MyW.SpRJ(i).Rmax(MyN1)
                MyW.SpRJ(i).Sa(j) = MyW.SpRJ(i).Sa(MyN1)
                MyW.SpRJ(i).So(j) = MyW.SpRJ(i).So(MyN1)
                MyW.SpRJ(i).Sp(j) = MyW.SpRJ(i).Sp(MyN1)
                MyW.SpRJ(i).Sv(j) = MyW.SpRJ(i).Sv(MyN1)
                MyW.SpRJ(i).x(j) = MyW.SpRJ(i).x(MyN1)
                MyW.SpRJ(i).x0(j) = MyW.SpRJ(i).x0(MyN1)
                MyW.SpRJ(i).xMin(j) = MyW.SpRJ(i).xMin(MyN1)
                MyW.SpRJ(i).xMax(j) = MyW.SpRJ(i).xMax(MyN1)
                MyW.SpRJ(i).OCR(j) = MyW.SpRJ(i).OCR(MyN1)

            Catch ex As Exception

            End Try


        Next i


    End Sub

    ''' <summary>
    ''' The incoming arrays are indexed (stage, node), and Eltemp holds the Nt+1 node elevations.
    ''' The wall stores (node, stage), so every copy transposes. With KeepNodesSame = False the wall
    ''' takes the incoming node list; with True it keeps its own node count and interpolates onto
    ''' it.
    ''' </summary>
    Public Sub Copy_Results_ToWall(ByRef MyW As MOD_WallTemplate.WallResults, ByRef Mtemp(,) As Double,
                                   ByRef Eltemp() As Double, ByRef VItemp(,) As Double,
                                   ByRef VJtemp(,) As Double, ByRef dxtemp(,) As Double, ByVal LimitNumberOfStages1 As Boolean, ByRef ST As List(Of MOD_StageClass.Stage),
                                   ByVal KeepNodesSame As Boolean, ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef Windex As Integer,
                                   ByRef Winst As MOD_WallTemplate.WallInstance,
                                   ByRef P3 As MOD_3D_Project.Project3D_Deep)

        Dim i As Integer
        Dim j As Integer
        Dim k As Integer = 0

        Dim M As Double = 0
        ' Mu is the last stage index in the incoming results.
        Dim Mu As Integer = Mtemp.GetUpperBound(0)

        Dim N As Boolean
        Dim Nt As Integer = Eltemp.GetUpperBound(0)

        ' When limited, stages beyond the wall's current stage columns are dropped. For example,
        ' 12 incoming stages (Mu=11) copied into a wall with M(,8) give Mu=8.
        If LimitNumberOfStages1 = True Then Mu = Min(MyW.M.GetUpperBound(1), Mu)

        Dim Multemp(,) As Double
        Dim MultempR(,) As Double

        If KeepNodesSame = False Then


            ' MultL and MultR are saved before RedimensionWallParameters and copied back after it,
            ' so the wall ends up holding the values it had before the call.
            Mod_Math.Array_Copy(MyW.MultL, Multemp, Nt)
            Mod_Math.Array_Copy(MyW.MultR, MultempR, Nt)
            RedimensionWallParameters(MyW, Mu, DS, False, -1, Windex, Winst, P3)

            ' EL keeps its existing entries while it is resized to Nt+1. M, VI, VJ and dx are
            ' reallocated empty, and the transposed copy then fills every entry.
            ReDim Preserve MyW.EL(Nt)
            ReDim MyW.M(Nt, Mu)
            ReDim MyW.VI(Nt, Mu)
            ReDim MyW.VJ(Nt, Mu)
            ReDim MyW.dx(Nt, Mu)

            Mod_Math.Array_Copy(Multemp, MyW.MultL, Nt)
            Mod_Math.Array_Copy(MultempR, MyW.MultR, Nt)

            ' Transpose step: wall row j, column i takes incoming row i, column j.
            For j = 0 To Nt
                MyW.EL(j) = Eltemp(j)
                For i = 0 To Mu
                    MyW.M(j, i) = Mtemp(i, j)
                    MyW.VI(j, i) = VItemp(i, j)
                    MyW.VJ(j, i) = VJtemp(i, j)
                    MyW.dx(j, i) = dxtemp(i, j)
                Next i
            Next j

            ' This path ends here, so the DeactivateBaseWallSTRaboveCurrentWallTop call made in
            ' the other branch is not run.
            Exit Sub

        Else

            ' NN, the wall's own highest node index, is kept. The incoming elevations only set the
            ' top and the bottom.
            Dim NN As Integer = MyW.Nd()

            'OK the problem is, my results are not at the same elevation now....!!!! 
            Dim C1 As Double

            Mod_Math.Array_Copy(MyW.MultL, Multemp, NN)
            Mod_Math.Array_Copy(MyW.MultR, MultempR, NN)

            RedimensionWallParameters(MyW, Mu, DS, False, -1, Windex, Winst, P3)

            ReDim Preserve MyW.EL(NN)


            ' New elevations are evenly spaced from Eltemp(0) down to Eltemp(Nt). Example:
            ' Eltemp(0)=10, Eltemp(Nt)=-2 and NN=4 give C1=12 and EL = 10, 7, 4, 1, -2. The /
            ' operator is floating division, so the integer j does not truncate the result.
            C1 = Eltemp(0) - Eltemp(Nt)
            For j = 0 To NN
                MyW.EL(j) = Eltemp(0) - C1 * j / NN
            Next j


            Mod_Math.Array_Copy(Multemp, MyW.MultL, NN)
            Mod_Math.Array_Copy(MultempR, MyW.MultR, NN)

            ' Fresh arrays start at zero, so any node whose elevation is not found by Find_VALatX
            ' keeps 0 for that stage.
            MyW.M = New Double(NN, Mu) {}
            MyW.VI = New Double(NN, Mu) {}
            MyW.VJ = New Double(NN, Mu) {}
            MyW.dx = New Double(NN, Mu) {}

            ' For each stage, one row of the incoming results is copied into these 1-D arrays, so
            ' the lookup helpers work on a single profile.
            Dim LTemp() As Double = New Double(Nt) {}
            Dim LdxTemp() As Double = New Double(Nt) {}
            Dim LVITemp() As Double = New Double(Nt) {}
            Dim LVJTemp() As Double = New Double(Nt) {}

            For i = 0 To Mu
                For j = 0 To Nt
                    LTemp(j) = Mtemp(i, j)
                    LdxTemp(j) = dxtemp(i, j)
                    LVITemp(j) = VItemp(i, j)
                    LVJTemp(j) = VJtemp(i, j)
                Next j

                ' K is reset for each stage. After Find_VALatX, the code treats Eltemp(K) and
                ' Eltemp(K+1) as the pair of incoming nodes around the new elevation.
                K = 0
                'Find the result of the passing stage at the current elevation
                For j = 0 To NN

                    ' The moment comes straight from Find_VALatX. VI, VJ and dx are then
                    ' interpolated between the same two incoming nodes, so all four values share
                    ' one bracket. M is reused as a scratch value for each of them.
                    N = Find_VALatX(Eltemp, LTemp, MyW.EL(j), M, K)
                    If N = True Then
                        MyW.M(j, i) = M
                        M = Find_VALinBetweenX(MyW.EL(j), Eltemp(K), LVITemp(K), Eltemp(K + 1), LVITemp(K + 1))
                        MyW.VI(j, i) = M

                        M = Find_VALinBetweenX(MyW.EL(j), Eltemp(K), LVJTemp(K), Eltemp(K + 1), LVJTemp(K + 1))

                        MyW.VJ(j, i) = M
                        M = Find_VALinBetweenX(MyW.EL(j), Eltemp(K), LdxTemp(K), Eltemp(K + 1), LdxTemp(K + 1))
                        MyW.dx(j, i) = M
                    End If
                Next j


                ' After each stage is filled, DeactivateBaseWallSTRaboveCurrentWallTop is called
                ' for that stage. Any exception it raises is ignored and the next stage goes
                ' ahead.
                Try
                    DS.WallElements(0).DeactivateBaseWallSTRaboveCurrentWallTop(i, MyW, DS.WallElements, Windex)
                Catch ex As Exception

                End Try

            Next i

        End If


    End Sub
    ''' <summary>
    ''' For stage MyN, computes moment and combined moment-axial check ratios at each node from the
    ''' section capacity envelopes, and stores capacity divided by FS into MultR and MultL. MyP
    ''' holds the axial load for each node and is indexed like the nodes.
    ''' </summary>
    Public Sub Concrete_Pile_Mcapacity(ByVal MyN As Integer, ByRef MyW As MOD_WallTemplate.WallResults, ByVal MyP() As Double, ByRef Windex As Integer, ByRef MCONC() As MOD_Materials.StructuralMaterial, ByRef MREB() As MOD_Materials.StructuralMaterial,
                                       ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef CC As MOD_Concrete.ConcreteCode, ByRef FS As Double, ByRef MyWsec As VALRANO.MOD_Walls.Wall, ByRef PHI_GFRP As Double, ByRef IsSLS As Boolean, ByRef MyI As MODprojectInfo.ProjectInformation)
        'MyN: Stage

        Dim j As Integer
        Dim mresult As Boolean


        Dim MRC As New MOD_RCsolver_Calculations.RCsolver
        Dim CDES As Integer = DS.ConcCodeIndex
        Dim CodeSelected As Integer
        ' ACI sets CodeSelected to 2. EC2, or neither code, leaves it at 0.
        If CC.IsACI = True Then CodeSelected = 2 Else If CC.IsEC2 = True Then CodeSelected = 0

        MRC.Code_Selected = CodeSelected
        MRC.CurrentConcreteCode = CDES

        ' There is one concrete section, one detailed section and one pair of capacities for each
        ' entry of MyWsec.Diaphragm, indices 0 to MMax. Nodes reach them through MyW.SlabIndex.
        Dim MMax As Integer = MyWsec.Diaphragm.GetUpperBound(0)
        Dim ConcreteSections(MMax) As MOD_ConcreteSections.ConcreteSection
        Dim CD(MMax) As MOD_ConcreteDetailSection.ConcreteDetailedSection


        Dim Mrebx() As Double = New Double(MMax) {}
        Dim Mrebu() As Double = New Double(MMax) {}

        Dim cmax As Integer = 4
        ' cmax is 4 except for the Concrete_Pile wall type, where it is 0. It is passed straight
        ' to Set_Dummy_ConcreteSectionsFromWall.
        If MyWsec.WallTypeClassIndex = DEEPEX_Wall_Types.Concrete_Pile Then cmax = 0

        Set_Dummy_ConcreteSectionsFromWall(MRC, MyWsec, ConcreteSections, CDES, False, cmax, False, MyI)
        For j = 0 To MMax
            CD(j) = New MOD_ConcreteDetailSection.ConcreteDetailedSection

            CD(j).SetFromConcreteSection(ConcreteSections(j), 0, True, True, True, 0, True, 1, MCONC, MREB, MyI)

            ' The envelope is built with the code chosen by DS.ConcCodeIndex and with PHI_GFRP.
            ' Its moment and axial envelopes are then copied onto the plain section used by the
            ' allowable-moment lookups.
            CD(j).GenerateEnvelope(MREB, MCONC, ConcreteSections(j), MOD_Concrete.ConcreteCodes(CDES), PHI_GFRP, MyI, False)
            Array_Copy(CD(j).Menv, ConcreteSections(j).Menv, -1) 'The sign convention is opposite here
            Array_Copy(CD(j).Nenv, ConcreteSections(j).Nenv, -1)

            ' Capacities at zero axial load go into Mrebx(j) and Mrebu(j), and the node loops
            ' start from these values.
            DetermineAllowableMomentsFromEnvelope(ConcreteSections(j), Mrebx(j), Mrebu(j), 0, True)


            'The sign conventio is opposite here
        Next j


        'Now determine if an FRP capacity envelope is needed
        Dim MyGFRP_Mcrack() As Double = New Double(MMax) {}
        ' GFRP cracking limits are computed only for non-SLS checks of GFRP walls. mresult, which
        ' is False by default, then selects the second node loop, the one with the extra GFRP
        ' tests.
        If MyWsec.UseGFRP = True And IsSLS = False Then

            For j = 0 To MMax
                MyGFRP_Mcrack(j) = GFRP_DesignCode.AASHTO_MinFactoredMoment_FromConcCracking(MCONC, ConcreteSections(j), DS.ProjectInfo, 0)
            Next j
            mresult = True

        End If


        If mresult = False Then
            For j = 0 To MyW.Nd
                ' Nodes flagged in DoNotUseBaseWall for this stage keep their previous check
                ' values and Mult entries.
                If MyW.DoNotUseBaseWall(j, MyN) = True Then Continue For

                Dim Mrebx1 As Double = Mrebx(MyW.SlabIndex(j))
                Dim Mrebu1 As Double = Mrebu(MyW.SlabIndex(j))

                ' With user rebars, each side has its own capacity (Mrebx1 and Mrebu1). Otherwise
                ' Mrebx1 is used for both sides.
                If ConcreteSections(MyW.SlabIndex(j)).UseUserRebars = True Then
                    MyW.StressCheckM(j, MyN) = WALL_STR_CHECK(MyW.M(j, MyN), Mrebx1, Mrebu1, FS)
                Else
                    MyW.StressCheckM(j, MyN) = WALL_STR_CHECK(MyW.M(j, MyN), Mrebx1, Mrebx1, FS)
                End If
                MyW.StressCheck(j, MyN) = MyW.StressCheckM(j, MyN)

                'Axial-Moment check if Axial (conventional axial only for now)
                Dim Pcheck As Double, MyM0x As Double, MyM0u As Double, MyNx As Double, MyNu As Double
                ' For a nonzero axial load, the moment capacities are read again from the envelope
                ' at P. The moment check and the MultR and MultL values written below therefore
                ' reflect that load, while zero axial load keeps the earlier values.
                If MyP(j) <> 0 Then

                    DetermineAllowableMomentsFromEnvelope(ConcreteSections(MyW.SlabIndex(j)), Mrebx1, Mrebu1, MyP(j), True)
                    Dim momentCheck As Double = WALL_STR_CHECK(MyW.M(j, MyN), Mrebx1, Mrebx1, FS)
                    MyW.StressCheckM(j, MyN) = momentCheck

                    ' MyM0x and MyM0u are taken from the envelope along the load vector (M, P) for
                    ' this node's section.
                    ConcreteSections(MMax).DetermineAllowableAxialAndMomentsFromEnvelopeAndLoadVector(ConcreteSections(MyW.SlabIndex(j)), MyM0x, MyM0u, MyNx, MyNu, MyW.M(j, MyN), MyP(j), False)

                    ' Pcheck is FS times the length of the load vector divided by the length of
                    ' the capacity vector. Example: M=30, P=40, MyM0x=60, MyM0u=80 and FS=1.5 give
                    ' 1.5*50/100 = 0.75. An exception in this step sets it to 100.
                    Try
                        'Determine the safety factor
                        Pcheck = FS * Sqrt((MyW.M(j, MyN)) ^ 2 + (MyP(j)) ^ 2) / Sqrt(MyM0x ^ 2 + MyM0u ^ 2)
                    Catch ex As Exception
                        Pcheck = 100
                    End Try

                    ' StressCheck keeps the larger of the moment-only ratio and the combined
                    ' ratio, while StressCheckM stays the moment-only ratio.
                    MyW.StressCheck(j, MyN) = Max(MyW.StressCheckM(j, MyN), Pcheck)

                End If

                'Allow cracked section with main rebars in the tension side only
                If ConcreteSections(MyW.SlabIndex(j)).UseUserRebars = True Then
                    ' Capacities divided by FS become the moment limits stored for this node and
                    ' stage.
                    MyW.MultR(j, MyN) = Mrebx1 / FS
                    MyW.MultL(j, MyN) = Mrebu1 / FS
                Else
                    MyW.MultR(j, MyN) = Mrebx1 / FS
                    MyW.MultL(j, MyN) = Mrebx1 / FS
                End If

            Next j

        Else

            For j = 0 To MyW.Nd
                ' MyFS is a per-node copy of FS. The combined-load ratio below still uses FS
                ' directly, which holds the same value.
                Dim MyFS As Double = FS
                If MyW.DoNotUseBaseWall(j, MyN) = True Then Continue For

                Dim Mrebx1 As Double = Mrebx(MyW.SlabIndex(j))
                Dim Mrebu1 As Double = Mrebu(MyW.SlabIndex(j))

                If ConcreteSections(MyW.SlabIndex(j)).UseUserRebars = True Then
                    MyW.StressCheckM(j, MyN) = WALL_STR_CHECK(MyW.M(j, MyN), Mrebx1, Mrebu1, MyFS)
                Else
                    MyW.StressCheckM(j, MyN) = WALL_STR_CHECK(MyW.M(j, MyN), Mrebx1, Mrebx1, MyFS)
                End If
                MyW.StressCheck(j, MyN) = MyW.StressCheckM(j, MyN)

                'Axial-Moment check if Axial (conventional axial only for now)
                Dim Pcheck As Double, MyM0x As Double, MyM0u As Double, MyNx As Double, MyNu As Double
                If MyP(j) <> 0 Then

                    DetermineAllowableMomentsFromEnvelope(ConcreteSections(MyW.SlabIndex(j)), Mrebx1, Mrebu1, MyP(j), True)
                    Dim momentCheck As Double = WALL_STR_CHECK(MyW.M(j, MyN), Mrebx1, Mrebx1, MyFS)
                    MyW.StressCheckM(j, MyN) = momentCheck

                    ConcreteSections(MMax).DetermineAllowableAxialAndMomentsFromEnvelopeAndLoadVector(ConcreteSections(MyW.SlabIndex(j)), MyM0x, MyM0u, MyNx, MyNu, MyW.M(j, MyN), MyP(j), False)

                    Try
                        'Determine the safety factor
                        Pcheck = FS * Sqrt((MyW.M(j, MyN)) ^ 2 + (MyP(j)) ^ 2) / Sqrt(MyM0x ^ 2 + MyM0u ^ 2)
                    Catch ex As Exception
                        Pcheck = 100
                    End Try

                    MyW.StressCheck(j, MyN) = Max(MyW.StressCheckM(j, MyN), Pcheck)

                End If

                'Checek also for FRP min moments
                If Abs(MyW.M(j, MyN)) > Min(MyGFRP_Mcrack(MyW.SlabIndex(j)), If(ConcreteSections(MyW.SlabIndex(j)).UseUserRebars, Mrebu1, Mrebx1) / FS) Then
                    ' The limit is the smaller of the GFRP cracking moment and this node's
                    ' capacity over FS (the MultL stored below), and it applies only when |M|
                    ' exceeds it. Example: M=120, Mcrack=100 and capacity/FS=150 give bb=1.2.
                    ' A NaN result from 0/0 is replaced by 100.
                    ' StressCheckM takes bb outright, while StressCheck keeps the maximum.
                    Dim bb As Double = Abs(MyW.M(j, MyN)) / Min(MyGFRP_Mcrack(MyW.SlabIndex(j)), If(ConcreteSections(MyW.SlabIndex(j)).UseUserRebars, Mrebu1, Mrebx1) / FS)
                    If Double.IsNaN(bb) = True Then bb = 100
                    MyW.StressCheck(j, MyN) = Max(MyW.StressCheck(j, MyN), bb)
                    MyW.StressCheckM(j, MyN) = bb
                End If
                'Checek also for FRP min moments
                If Abs(MyW.M(j, MyN)) > Min(MyGFRP_Mcrack(MyW.SlabIndex(j)), Mrebx1 / FS) Then
                    ' The second GFRP test always divides by Mrebx1/FS. Without user rebars it
                    ' repeats the first test exactly; with them it may overwrite the StressCheckM
                    ' set by the first test. Example: M=120, Mcrack=200 and Mrebx1/FS=100 give
                    ' bb=1.2.
                    Dim bb As Double = Abs(MyW.M(j, MyN)) / Min(MyGFRP_Mcrack(MyW.SlabIndex(j)), Mrebx1 / FS)
                    If Double.IsNaN(bb) = True Then bb = 100
                    MyW.StressCheck(j, MyN) = Max(MyW.StressCheck(j, MyN), bb)
                    MyW.StressCheckM(j, MyN) = bb
                End If


                'Allow cracked section with main rebars in the tension side only
                If ConcreteSections(MyW.SlabIndex(j)).UseUserRebars = True Then
                    ' When MyP(j) is nonzero, these stored limits use the capacities already
                    ' re-read at that axial load.
                    MyW.MultR(j, MyN) = Mrebx1 / MyFS
                    MyW.MultL(j, MyN) = Mrebu1 / MyFS
                Else
                    MyW.MultR(j, MyN) = Mrebx1 / MyFS
                    MyW.MultL(j, MyN) = Mrebx1 / MyFS
                End If

            Next j


        End If


    End Sub

End Module
