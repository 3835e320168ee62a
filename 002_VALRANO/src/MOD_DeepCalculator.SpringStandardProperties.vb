Imports VALRANO.MODsoils
Imports GeometryLibNet
Imports VALRANO.Reports
Partial Module MOD_DeepCalculator


    ''' <summary>
    ''' Fills the per-stage soil properties of the four springs at every wall node from a single
    ''' boring. It then marks each spring as active or submerged from each stage's ground surfaces
    ''' and water levels. Every array indexed by L holds one value per stage, so the boring is
    ''' re-read once for each stage.
    ''' </summary>
    Public Sub SetUp_SoilSpringStandardProp_BASE(ByRef MyB As Boring, _
                                          ByRef MyW As WallResults, _
                                          ByRef MyST As List(Of Stage), _
                                          ByRef MyGWT As GroundWater, _
                                          ByRef MySoils() As Soil, ByRef DS As DesignSection, _
                                          ByRef CheckActivationsB As Boolean, ByRef Windex As Integer, ByRef Winst As WallInstance)
        Dim l As Integer, j As Integer, a As Integer, cl As Integer = 1
        Dim iBoring As Integer = MyB.Nlayers
        Dim Z As Double, Zexc As Double
        Dim U_overprimary_ground As Double = 1000.0#
        Dim E_CONVERSION As Double = 12.0# * 12.0#
        ' Dividing by U_overprimary_ground multiplies by ConvC, so the 1000 set above never takes
        ' effect.
        U_overprimary_ground = 1 / DS.ProjectInfo.ConvC
        ' Squared length factor. With ConvLD = 12 this gives 144, and kReese = 100 with ConvC =
        ' 0.001 stores k = 100 * 0.001 * 144 = 14.4.
        E_CONVERSION = DS.ProjectInfo.ConvLD ^ 2


        For L = 0 To MyST.Count - 1
            Select Case iBoring
                ' With one layer, cl stays 1, so every node on both sides gets layer 1 in every
                ' stage.
                Case 1   ' Accounts for havng one layer in the boring
                    Try
                        ' Nd() is an inclusive upper bound, so nodes run from 0 through Nd.
                        For j = 0 To MyW.Nd()

                            MyW.SpLI(j).SoilIndex(L) = MyB.MyLayers(cl).LayerIndx
                            MyW.SpLJ(j).SoilIndex(L) = MyB.MyLayers(cl).LayerIndx
                            MyW.SpRI(j).SoilIndex(L) = MyB.MyLayers(cl).LayerIndx
                            MyW.SpRJ(j).SoilIndex(L) = MyB.MyLayers(cl).LayerIndx


                            MyW.SpLI(j).LayerIndex(L) = 1
                            MyW.SpLJ(j).LayerIndex(L) = 1

                            MyW.SpRI(j).LayerIndex(L) = 1
                            MyW.SpRJ(j).LayerIndex(L) = 1


                            MyW.SpLI(j).gT(L) = MySoils(MyB.MyLayers(cl).LayerIndx).gt / U_overprimary_ground
                            MyW.SpLI(j).gD(L) = MySoils(MyB.MyLayers(cl).LayerIndx).gd / U_overprimary_ground
                            ' Divides by 100, so an input e50 of 2 is stored as 0.02.
                            MyW.SpLI(j).e50(L) = MySoils(MyB.MyLayers(cl).LayerIndx).e50 / 100.0
                            MyW.SpLI(j).k(L) = MySoils(MyB.MyLayers(cl).LayerIndx).kReese / U_overprimary_ground * E_CONVERSION
                            MyW.SpLI(j).OCR(0) = MyB.MyLayers(cl).OCR
                            MyW.SpLI(j).Ko(L) = MyB.MyLayers(cl).Ko

                            MyW.SpLJ(j).SoilIndex(L) = MyB.MyLayers(cl).LayerIndx

                            MyW.SpLJ(j).gT(L) = MyW.SpLI(j).gT(L)
                            MyW.SpLJ(j).gD(L) = MyW.SpLI(j).gD(L)
                            MyW.SpLJ(j).e50(L) = MyW.SpLI(j).e50(L)
                            MyW.SpLJ(j).k(L) = MyW.SpLI(j).k(L)
                            MyW.SpLJ(j).OCR(0) = MyB.MyLayers(cl).OCR
                            MyW.SpLJ(j).Ko(L) = MyW.SpLI(j).Ko(L)


                            MyW.SpRJ(j).SoilIndex(L) = MyB.MyLayers(cl).LayerIndx
                            MyW.SpRJ(j).gT(L) = MyW.SpLI(j).gT(L)
                            MyW.SpRJ(j).gD(L) = MyW.SpLI(j).gD(L)
                            MyW.SpRJ(j).e50(L) = MyW.SpLI(j).e50(L)
                            MyW.SpRJ(j).k(L) = MyW.SpLI(j).k(L)
                            MyW.SpRJ(j).OCR(0) = MyB.MyLayers(cl).OCR
                            MyW.SpRJ(j).Ko(L) = MyW.SpLI(j).Ko(L)
                            'CALC COEF OF LATERAL EARTH PRESSURE (K): 


                            MyW.SpRI(j).Kx(L) = MySoils(MyB.MyLayers(cl).LayerIndx).Kz

                            MyW.SpRJ(j).Kx(L) = MySoils(MyB.MyLayers(cl).LayerIndx).Kz
                            MyW.SpRI(j).SoilIndex(L) = MyB.MyLayers(cl).LayerIndx
                            MyW.SpRI(j).gT(L) = MyW.SpLI(j).gT(L)
                            MyW.SpRI(j).gD(L) = MyW.SpLI(j).gD(L)
                            MyW.SpRI(j).e50(L) = MyW.SpLI(j).e50(L)
                            MyW.SpRI(j).k(L) = MyW.SpLI(j).k(L)
                            MyW.SpRI(j).OCR(0) = MyB.MyLayers(cl).OCR
                            MyW.SpRI(j).Ko(L) = MyW.SpLI(j).Ko(L)

                            'Calc Poisson's Ratios
                            MyW.nPoissonI(j) = MySoils(MyB.MyLayers(cl).LayerIndx).v
                            MyW.nPoissonJ(j) = MySoils(MyB.MyLayers(cl).LayerIndx).v

                            MyW.SpRI(j).fDM7 = MySoils(MyB.MyLayers(cl).LayerIndx).f
                            MyW.SpRJ(j).fDM7 = MySoils(MyB.MyLayers(cl).LayerIndx).f
                            MyW.SpLI(j).fDM7 = MySoils(MyB.MyLayers(cl).LayerIndx).f
                            MyW.SpLJ(j).fDM7 = MySoils(MyB.MyLayers(cl).LayerIndx).f


                            MyW.SpLI(j).Kx(L) = MySoils(MyB.MyLayers(cl).LayerIndx).Kz
                            MyW.SpLJ(j).Kx(L) = MySoils(MyB.MyLayers(cl).LayerIndx).Kz

                        Next
                    Catch ex As Exception
                        ' An error here stops the remaining nodes of this stage only. The outer
                        ' loop then goes on with the next stage.
                        MsgBox(ex.ToString, , lstr(5281))
                    End Try

                ' Layer search for several layers. cl only ever moves down, so nodes must run from
                ' top to bottom and boring layers must be ordered by falling elevation.
                Case Is > 1   '      Layer Number is greater than 1 (fairly normal)

                    ' Must restart at the top layer for each stage, because the previous stage
                    ' left cl at the bottom.
                    cl = 1  ' Initializes Layer to 1 at begin of each stage
                    For j = 0 To MyW.Nd()  '  Cycles Through Depths of Passive Springs First
                        'if node El below Boring EL of layer and node el above boring el of the next layer...
                        '  Assign it to current layer
                        'if node el just at the boring el of the next layer assign it to the NEXT layer
                        'We run this cycle twice to ensure every nide gets assigned to a bori9ng layer
                        Do While cl + 1 <= iBoring
                            If MyW.EL(j) < MyB.MyLayers(cl).EL And MyW.EL(j) > MyB.MyLayers(cl + 1).EL Then cl = cl
                            ' For J springs, a node exactly at the top of the next layer already
                            ' belongs to that next layer.
                            If MyW.EL(j) <= MyB.MyLayers(cl + 1).EL Then cl = cl + 1 Else Exit Do
                        Loop
                        ' Keeps cl within the boring when the last layer has been reached.
                        cl = Math.Min(cl, iBoring)

                        ' Only undrained clay writes InitialUndrained for J springs. Other soils
                        ' leave whatever value the array already held.
                        If MySoils(MyB.MyLayers(cl).LayerIndx).SoilType = SoilType.CLAY Then
                            MyW.SpLJ(j).InitialUndrained(L) = MySoils(MyB.MyLayers(cl).LayerIndx).IsUndrained
                            MyW.SpRJ(j).InitialUndrained(L) = MySoils(MyB.MyLayers(cl).LayerIndx).IsUndrained
                        Else
                            ' No Assignment
                        End If

                        'CONVERT DENSITY TO UNIT WEIGHT: 
                        MyW.SpLJ(j).SoilIndex(L) = MyB.MyLayers(cl).LayerIndx
                        MyW.SpRJ(j).SoilIndex(L) = MyB.MyLayers(cl).LayerIndx

                        MyW.SpLJ(j).LayerIndex(L) = cl

                        MyW.SpRJ(j).LayerIndex(L) = cl
                        MyW.SpLJ(j).SoilIndex(L) = MyB.MyLayers(cl).LayerIndx

                        MyW.SpLJ(j).gT(L) = MySoils(MyB.MyLayers(cl).LayerIndx).gt / U_overprimary_ground
                        MyW.SpLJ(j).gD(L) = MySoils(MyB.MyLayers(cl).LayerIndx).gd / U_overprimary_ground
                        MyW.SpLJ(j).e50(L) = MySoils(MyB.MyLayers(cl).LayerIndx).e50 / 100.0
                        MyW.SpLJ(j).k(L) = MySoils(MyB.MyLayers(cl).LayerIndx).kReese / U_overprimary_ground * E_CONVERSION
                        MyW.SpLJ(j).OCR(0) = MyB.MyLayers(cl).OCR
                        MyW.SpLJ(j).Ko(L) = MyB.MyLayers(cl).Ko
                        MyW.SpLJ(j).fDM7 = MySoils(MyB.MyLayers(cl).LayerIndx).f
                        MyW.SpLJ(j).Kx(L) = MySoils(MyB.MyLayers(cl).LayerIndx).Kz

                        MyW.SpRJ(j).SoilIndex(L) = MyB.MyLayers(cl).LayerIndx
                        MyW.SpRJ(j).gT(L) = MyW.SpLJ(j).gT(L)
                        MyW.SpRJ(j).gD(L) = MyW.SpLJ(j).gD(L)
                        MyW.SpRJ(j).e50(L) = MyW.SpLJ(j).e50(L)
                        MyW.SpRJ(j).k(L) = MyW.SpLJ(j).k(L)
                        MyW.SpRJ(j).OCR(0) = MyB.MyLayers(cl).OCR
                        MyW.SpRJ(j).Ko(L) = MyB.MyLayers(cl).Ko
                        'Calc Poisson's Ratios
                        MyW.nPoissonJ(j) = MySoils(MyB.MyLayers(cl).LayerIndx).v
                        MyW.SpRJ(j).fDM7 = MySoils(MyB.MyLayers(cl).LayerIndx).f
                        MyW.SpRJ(j).Kx(L) = MySoils(MyB.MyLayers(cl).LayerIndx).Kz

                    Next
                    'Assign active springs (based on Z)
                    cl = 1
                    ' I-spring pass, restarted from the top layer.
                    For j = 0 To MyW.Nd()
                        'if node El below Boring EL of layer and node el above boring el of the next layer...
                        '  Assign it to current layer
                        'if node el just at the boring el of the next layer assign it to the NEXT layer
                        'We run this cycle twice to ensure every nide gets assigned to a boring layer
                        Do While cl + 1 <= iBoring
                            If MyW.EL(j) < MyB.MyLayers(cl).EL And MyW.EL(j) >= MyB.MyLayers(cl + 1).EL Then cl = cl
                            If MyW.EL(j) < MyB.MyLayers(cl + 1).EL Then cl = cl + 1 Else Exit Do
                        Loop

                        cl = Math.Min(cl, iBoring)

                        MyW.SpLI(j).SoilIndex(L) = MyB.MyLayers(cl).LayerIndx
                        MyW.SpRI(j).SoilIndex(L) = MyB.MyLayers(cl).LayerIndx

                        MyW.SpLI(j).LayerIndex(L) = cl
                        MyW.SpRI(j).LayerIndex(L) = cl

                        ' Unlike the J pass, every non-undrained-clay node is set to False here.
                        If MySoils(MyB.MyLayers(cl).LayerIndx).SoilType <> SoilType.CLAY Then
                            MyW.SpLI(j).InitialUndrained(L) = False
                            MyW.SpRI(j).InitialUndrained(L) = False
                        Else
                            MyW.SpLI(j).InitialUndrained(L) = MySoils(MyB.MyLayers(cl).LayerIndx).IsUndrained

                            MyW.SpRI(j).InitialUndrained(L) = MySoils(MyB.MyLayers(cl).LayerIndx).IsUndrained
                        End If



                        MyW.SpLI(j).SoilIndex(L) = MyB.MyLayers(cl).LayerIndx

                        MyW.SpLI(j).gT(L) = MySoils(MyB.MyLayers(cl).LayerIndx).gt / U_overprimary_ground
                        MyW.SpLI(j).gD(L) = MySoils(MyB.MyLayers(cl).LayerIndx).gd / U_overprimary_ground
                        MyW.SpLI(j).e50(L) = MySoils(MyB.MyLayers(cl).LayerIndx).e50 / 100.0
                        MyW.SpLI(j).k(L) = MySoils(MyB.MyLayers(cl).LayerIndx).kReese / U_overprimary_ground * E_CONVERSION
                        MyW.SpLI(j).OCR(0) = MyB.MyLayers(cl).OCR
                        MyW.SpLI(j).Ko(L) = MyB.MyLayers(cl).Ko
                        MyW.SpLI(j).fDM7 = MySoils(MyB.MyLayers(cl).LayerIndx).f
                        MyW.SpLI(j).Kx(L) = MySoils(MyB.MyLayers(cl).LayerIndx).Kz


                        'CALC COEF OF LATERAL EARTH PRESSURE (K): 


                        MyW.SpRI(j).SoilIndex(L) = MyB.MyLayers(cl).LayerIndx
                        MyW.SpRI(j).gT(L) = MyW.SpLI(j).gT(L)
                        MyW.SpRI(j).gD(L) = MyW.SpLI(j).gD(L)
                        MyW.SpRI(j).e50(L) = MyW.SpLI(j).e50(L)
                        MyW.SpRI(j).k(L) = MyW.SpLI(j).k(L)
                        MyW.SpRI(j).OCR(0) = MyB.MyLayers(cl).OCR
                        MyW.SpRI(j).Ko(L) = MyB.MyLayers(cl).Ko
                        'Calc Poisson's Ratios
                        MyW.nPoissonI(j) = MySoils(MyB.MyLayers(cl).LayerIndx).v
                        MyW.SpRI(j).fDM7 = MySoils(MyB.MyLayers(cl).LayerIndx).f
                        MyW.SpRI(j).Kx(L) = MySoils(MyB.MyLayers(cl).LayerIndx).Kz


                    Next

            End Select

        Next

        ' Activation and submergence per stage, run after all soil properties have been assigned.
        For L = 0 To MyST.Count - 1

            Dim Lindex As Integer
            Dim Rindex As Integer
            ' The left ground level comes from the last SurfaceL point and the right one from the
            ' first SurfaceR point.
            Lindex = MyST(L).SurfaceL.GetUpperBound(0)
            Rindex = 0

            ' Z governs the left side and Zexc the right side.
            Z = MyST(L).Water.Z  ' use global datum at X only. Other points need to set initial conditions
            Zexc = MyST(L).Water.Zexc
            If MyST(L).Water.UseCustomSurface = True Then
                ' With a custom water surface, the left level is read at the wall x and the right
                ' level at the x of the first right surface point.
                Z = MyST(L).Water.CustomSurface.Y_Surface(MyW.x)
                Zexc = MyST(L).Water.CustomSurface.Y_Surface(MyST(L).SurfaceR(0).X)
            End If
            For j = 0 To MyW.Nd()
                ' When false, existing IsActive flags are kept unchanged. Submergence is still
                ' recomputed below.
                If CheckActivationsB = False Then
                    ' do not de-activate springs that have been de-activated by a soundstage or excavtion staging phase: 
                    GoTo IsSubM
                End If
                If MyW.EL(j) < MyST(L).SurfaceL(Lindex).y Then MyW.SpLI(j).IsActive(L) = True : MyW.SpLJ(j).IsActive(L) = True
                If MyW.EL(j) > MyST(L).SurfaceL(Lindex).y Then MyW.SpLI(j).IsActive(L) = False : MyW.SpLJ(j).IsActive(L) = False
                If MyW.EL(j) = MyST(L).SurfaceL(Lindex).y Then MyW.SpLI(j).IsActive(L) = False : MyW.SpLJ(j).IsActive(L) = True
                If MyW.EL(j) < MyST(L).SurfaceR(Rindex).y Then MyW.SpRI(j).IsActive(L) = True : MyW.SpRJ(j).IsActive(L) = True
                If MyW.EL(j) > MyST(L).SurfaceR(Rindex).y Then MyW.SpRI(j).IsActive(L) = False : MyW.SpRJ(j).IsActive(L) = False
                If MyW.EL(j) = MyST(L).SurfaceR(Rindex).y Then MyW.SpRI(j).IsActive(L) = False : MyW.SpRJ(j).IsActive(L) = True
IsSubM:
                '***************** Assign Soil Above Wate Table or Excavation as NOT subMerged
                MyW.SpLI(j).IsSubmerged(L) = False
                MyW.SpLJ(j).IsSubmerged(L) = False
                If MyW.EL(j) < Z Then
                    MyW.SpLI(j).IsSubmerged(L) = True 'is SUBMERGED - Soil has not been deactivate
                    MyW.SpLJ(j).IsSubmerged(L) = True   ' is SUBMERGED - Soil has not been deactivated
                End If

                MyW.SpRI(j).IsSubmerged(L) = False
                MyW.SpRJ(j).IsSubmerged(L) = False
                If MyW.EL(j) < Zexc Then

                    MyW.SpRI(j).IsSubmerged(L) = True 'is SUBMERGED - Soil has not been deactivated
                    MyW.SpRJ(j).IsSubmerged(L) = True   'is SUBMERGED - Soil has not been deactivated
                End If

            Next
            ' Runs after the surface checks of this stage, so the surface checks do not overwrite
            ' anything it changes. Any exception is discarded and the stage keeps the flags set
            ' above.
            Try
                If Not DS.WallElements Is Nothing Then
                    DS.WallElements(0).DeactivateWallSpringsAboveCurrentWallTop(L, MyW, DS.WallElements, Windex, Winst, DS.Staging(Windex))
                End If
            Catch ex As Exception

            End Try


        Next

    End Sub

    ''' <summary>
    ''' Same as SetUp_SoilSpringStandardProp_BASE, but the boring is first adjusted for soil zones,
    ''' separately for each stage and each side.
    ''' </summary>
    Public Sub SetUp_SoilSpringStandardProp_BASE_WithZones(ByRef MyB1 As Boring, _
                                      ByRef MyW As WallResults, _
                                      ByRef MyST As List(Of Stage), _
                                      ByRef MyGWT As GroundWater, _
                                      ByRef MySoils() As Soil, ByRef DS As DesignSection, _
                                      ByRef CheckActivationsB As Boolean, ByRef Windex As Integer, ByRef Winst As WallInstance)
        Dim L As Integer, j As Integer, a As Integer, cl As Integer
        Dim Z As Double, Zexc As Double
        Dim MyB As New Boring(False)

        For L = 0 To MyST.Count - 1

            ' MyB1 is copied into MyB before every adjustment, so zone changes start from the
            ' unadjusted boring and do not build up across stages.
            MyB1.CopyTo(MyB)
            ' The left side uses zones at the wall instance x.
            SoilZone.AdjustBoringForZones(MyB, L, Winst.X, MySoils, DS.SoilZones)
            Setup_LeftSoilSpringsStandardOneStage(MyB, MyW, MySoils, L, DS)
        Next

        For L = 0 To MyST.Count - 1
            MyB1.CopyTo(MyB)
            ' The right side uses zones at the first right surface point of stage 0 for every
            ' stage.
            SoilZone.AdjustBoringForZones(MyB, L, MyST(0).SurfaceR(0).X, MySoils, DS.SoilZones)
            Setup_RightSoilSpringsStandardOneStage(MyB, MyW, MySoils, L, DS)
        Next

        For L = 0 To MyST.Count - 1

            Dim Lindex As Integer
            Dim Rindex As Integer
            Lindex = MyST(L).SurfaceL.GetUpperBound(0)
            Rindex = 0

            Z = MyST(L).Water.Z  ' use global datum at X only. Other points need to set initial conditions
            Zexc = MyST(L).Water.Zexc
            If MyST(L).Water.UseCustomSurface = True Then
                Z = MyST(L).Water.CustomSurface.Y_Surface(MyW.x)
                Zexc = MyST(L).Water.CustomSurface.Y_Surface(MyST(L).SurfaceR(0).X)
            End If
            For j = 0 To MyW.Nd()
                If CheckActivationsB = False Then
                    ' do not de-activate springs that have been de-activated by a soundstage or excavtion staging phase: 
                    GoTo IsSubM
                End If
                If MyW.EL(j) < MyST(L).SurfaceL(Lindex).y Then MyW.SpLI(j).IsActive(L) = True : MyW.SpLJ(j).IsActive(L) = True
                If MyW.EL(j) > MyST(L).SurfaceL(Lindex).y Then MyW.SpLI(j).IsActive(L) = False : MyW.SpLJ(j).IsActive(L) = False
                If MyW.EL(j) = MyST(L).SurfaceL(Lindex).y Then MyW.SpLI(j).IsActive(L) = False : MyW.SpLJ(j).IsActive(L) = True
                If MyW.EL(j) < MyST(L).SurfaceR(Rindex).y Then MyW.SpRI(j).IsActive(L) = True : MyW.SpRJ(j).IsActive(L) = True
                If MyW.EL(j) > MyST(L).SurfaceR(Rindex).y Then MyW.SpRI(j).IsActive(L) = False : MyW.SpRJ(j).IsActive(L) = False
                If MyW.EL(j) = MyST(L).SurfaceR(Rindex).y Then MyW.SpRI(j).IsActive(L) = False : MyW.SpRJ(j).IsActive(L) = True
IsSubM:
                '***************** Assign Soil Above Wate Table or Excavation as NOT subMerged

                MyW.SpLI(j).IsSubmerged(L) = False
                MyW.SpLJ(j).IsSubmerged(L) = False
                If MyW.EL(j) < Z Then
                    MyW.SpLI(j).IsSubmerged(L) = True 'is SUBMERGED - Soil has not been deactivate
                    MyW.SpLJ(j).IsSubmerged(L) = True   ' is SUBMERGED - Soil has not been deactivated
                End If

                MyW.SpRI(j).IsSubmerged(L) = False
                MyW.SpRJ(j).IsSubmerged(L) = False
                If MyW.EL(j) < Zexc Then

                    MyW.SpRI(j).IsSubmerged(L) = True 'is SUBMERGED - Soil has not been deactivated
                    MyW.SpRJ(j).IsSubmerged(L) = True   'is SUBMERGED - Soil has not been deactivated
                End If

            Next
            Try
                If Not DS.WallElements Is Nothing Then
                    DS.WallElements(0).DeactivateWallSpringsAboveCurrentWallTop(L, MyW, DS.WallElements, Windex, Winst, DS.Staging(Windex))
                End If
            Catch ex As Exception

            End Try


        Next

    End Sub
    ''' <summary>
    ''' Same as SetUp_SoilSpringStandardProp_BASE, but the boring on each side is replaced by an
    ''' equivalent boring generated from the first layer line.
    ''' </summary>
    Public Sub SetUp_SoilSpringStandardPropCustomLayerLines(ByVal MyB1 As Boring, _
                                      ByRef MyW As WallResults, _
                                      ByRef MyST As List(Of Stage), _
                                      ByRef MyGWT As GroundWater, _
                                      ByRef MySoils() As Soil, ByRef DS As DesignSection, _
                                      ByRef CheckActivationsB As Boolean, ByRef Windex As Integer, ByRef Winst As WallInstance, ByRef P3 As Project3D_Deep)
        Dim L As Integer, j As Integer, a As Integer, cl As Integer
        Dim iBoring As Integer
        Dim Z As Double, Zexc As Double
        Dim MyB As New Boring(False)
        cl = 1  ' Initializes Layer to 1 at begin of each stage
        ' add equivalent boring at Layerline and maintain active springs
        MyB1.CopyTo(MyB)  'this is a Copy of MyB Prior to load case stages
        iBoring = MyB.Nlayers
        ' The left boring is generated once at the wall x and shared by all stages.
        DS.LayerLines(0).GenerateEquivalentBoringAtX(0, MyW.x, DS, MyB, MySoils, P3)
        For L = 0 To MyST.Count - 1
            Setup_LeftSoilSpringsStandardOneStage(MyB, MyW, MySoils, L, DS)
        Next

        ' Regenerated into the same MyB at the first right surface point of stage 0. This is why
        ' all left stages must be set up before this call.
        DS.LayerLines(0).GenerateEquivalentBoringAtX(0, MyST(0).SurfaceR(0).X, DS, MyB, MySoils, P3)
        iBoring = MyB.Nlayers
        For L = 0 To MyST.Count - 1
            Setup_RightSoilSpringsStandardOneStage(MyB, MyW, MySoils, L, DS)
        Next

        For L = 0 To MyST.Count - 1

            Dim Lindex As Integer
            Dim Rindex As Integer
            Lindex = MyST(L).SurfaceL.GetUpperBound(0)
            Rindex = 0

            Z = MyST(L).Water.Z  ' use global datum at X only. Other points need to set initial conditions
            Zexc = MyST(L).Water.Zexc
            If MyST(L).Water.UseCustomSurface = True Then
                Z = MyST(L).Water.CustomSurface.Y_Surface(MyW.x)
                Zexc = MyST(L).Water.CustomSurface.Y_Surface(MyST(L).SurfaceR(0).X)
            End If
            For j = 0 To MyW.Nd()
                If CheckActivationsB = False Then
                    ' do not de-activate springs that have been de-activated by a soundstage or excavtion staging phase: 
                    GoTo IsSubM
                End If
                If MyW.EL(j) < MyST(L).SurfaceL(Lindex).y Then MyW.SpLI(j).IsActive(L) = True : MyW.SpLJ(j).IsActive(L) = True
                If MyW.EL(j) > MyST(L).SurfaceL(Lindex).y Then MyW.SpLI(j).IsActive(L) = False : MyW.SpLJ(j).IsActive(L) = False
                If MyW.EL(j) = MyST(L).SurfaceL(Lindex).y Then MyW.SpLI(j).IsActive(L) = False : MyW.SpLJ(j).IsActive(L) = True
                If MyW.EL(j) < MyST(L).SurfaceR(Rindex).y Then MyW.SpRI(j).IsActive(L) = True : MyW.SpRJ(j).IsActive(L) = True
                If MyW.EL(j) > MyST(L).SurfaceR(Rindex).y Then MyW.SpRI(j).IsActive(L) = False : MyW.SpRJ(j).IsActive(L) = False
                If MyW.EL(j) = MyST(L).SurfaceR(Rindex).y Then MyW.SpRI(j).IsActive(L) = False : MyW.SpRJ(j).IsActive(L) = True
IsSubM:
                '***************** Assign Soil Above Wate Table or Excavation as NOT subMerged
                MyW.SpLI(j).IsSubmerged(L) = False
                MyW.SpLJ(j).IsSubmerged(L) = False
                If MyW.EL(j) < Z Then
                    MyW.SpLI(j).IsSubmerged(L) = True 'is SUBMERGED - Soil has not been deactivate
                    MyW.SpLJ(j).IsSubmerged(L) = True   ' is SUBMERGED - Soil has not been deactivated
                End If

                MyW.SpRI(j).IsSubmerged(L) = False
                MyW.SpRJ(j).IsSubmerged(L) = False
                If MyW.EL(j) < Zexc Then

                    MyW.SpRI(j).IsSubmerged(L) = True 'is SUBMERGED - Soil has not been deactivated
                    MyW.SpRJ(j).IsSubmerged(L) = True   'is SUBMERGED - Soil has not been deactivated
                End If

            Next
            Try
                If Not DS.WallElements Is Nothing Then
                    DS.WallElements(0).DeactivateWallSpringsAboveCurrentWallTop(L, MyW, DS.WallElements, Windex, Winst, DS.Staging(Windex))
                End If
            Catch ex As Exception

            End Try


        Next

    End Sub

End Module
