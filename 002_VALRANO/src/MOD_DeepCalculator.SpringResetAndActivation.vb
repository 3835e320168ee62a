' Sets up the per-stage state of the four soil springs at every wall node: two on the left (SpLI,
' SpLJ) and two on the right (SpRI, SpRJ). Spring arrays are first grown to the stage count with
' Redim_WallSoilSprings. For a stage, Activate_Springs switches springs on or off against the
' excavation surfaces and sets their widths, and SV_Springs copies vertical stresses.
' SetUp_SoilSprings_AtRest then turns those stresses into at-rest stresses, and Reset_SoilSprings
' clears displacements and seeds reactions from them, so it must run after the other two.
' ReSet_PoissonVALS assigns Poisson values by layer and sets activity for all stages at once.
Partial Module MOD_DeepCalculator


    Sub ReSet_PoissonVALS(ByVal MyB As MOD_BoringClass.Boring, ByRef MyW As MOD_WallTemplate.WallResults, ByRef MyST As List(Of MOD_StageClass.Stage), ByRef MyGWT As MODwater.GroundWater, ByRef MySoils() As MODsoils.Soil, ByRef MyI As MODprojectInfo.ProjectInformation)
        Dim r As Integer
        Dim i As Integer
        Dim ib As Integer   'LAYER INDEXES    CURRENT LAYER-BOTTOM LAYER
        Dim iCurrentL As Integer = 1
        Dim iBottomL As Integer
        Dim iTopL As Integer
        Dim Norm As Double
        Dim P As Double
        Dim MinSp As Double
        Dim D As Double
        Dim Dw As Double
        Dim SOIL_LEVEL As Double
        Dim SOIL_LEVEL_i As Double

        ib = MyB.Nlayers

        Dim N As Integer = MyST.Count - 1

        Norm = 1
        MinSp = 1
        P = 1
        D = 1000.0#
        Dw = 144.0#

        D = MyI.ConvC
        Dw = MyI.ConvLD ^ 2.0#

        Dim NWP As Double = MyW.Nd

        ' Both arrays get Nd+1 entries, one per wall node; Preserve keeps earlier values and any
        ' new slots start at zero.
        ReDim Preserve MyW.nPoissonI(NWP)
        ReDim Preserve MyW.nPoissonJ(NWP)

        ' With no layers, neither case matches and the arrays keep their preserved contents.
        Select Case ib
            Case 1
                ' A single-layer boring gives every node, at both ends, the Poisson value of layer
                ' 1.
                For i = 0 To NWP
                    MyW.nPoissonI(i) = MySoils(MyB.MyLayers(iCurrentL).LayerIndx).v
                    MyW.nPoissonJ(i) = MySoils(MyB.MyLayers(iCurrentL).LayerIndx).v
                Next i
            Case Is > 1
                'MOVE ON LAYERS===============================================================================================
                iCurrentL = 1
                ' The walk relies on EL(i) falling as i rises, because the layer index never steps
                ' back up.
                For i = 0 To NWP
                    ' The layer index only moves down and is capped at ib.
                    ' Layers are numbered from 1.
                    If iCurrentL + 1 <= ib Then
                        If MyW.EL(i) < MyB.MyLayers(iCurrentL).EL And MyW.EL(i) > MyB.MyLayers(iCurrentL + 1).EL Then
                            iCurrentL = iCurrentL
                        End If
                        ' For the J value, a node exactly on the next layer's top counts as inside
                        ' that lower layer. Example: layer tops at 10 and 5, node at 5: the index
                        ' moves to 2.
                        Do While iCurrentL + 1 <= ib AndAlso MyW.EL(i) <= MyB.MyLayers(iCurrentL + 1).EL
                            iCurrentL = iCurrentL + 1
                        Loop
                    End If
                    iCurrentL = Math.Min(iCurrentL, ib)
                    MyW.nPoissonJ(i) = MySoils(MyB.MyLayers(iCurrentL).LayerIndx).v
                Next
                iCurrentL = 1
                For i = 0 To NWP
                    If iCurrentL + 1 <= ib Then
                        If MyW.EL(i) < MyB.MyLayers(iCurrentL).EL And MyW.EL(i) >= MyB.MyLayers(iCurrentL + 1).EL Then
                            iCurrentL = iCurrentL
                        End If
                        Do While iCurrentL + 1 <= ib AndAlso MyW.EL(i) < MyB.MyLayers(iCurrentL + 1).EL
                            iCurrentL = iCurrentL + 1
                        Loop
                    End If
                    iCurrentL = Math.Min(iCurrentL, ib)
                    MyW.nPoissonI(i) = MySoils(MyB.MyLayers(iCurrentL).LayerIndx).v
                Next
        End Select
        '====================================================================================================================
        For r = 0 To N
            ' The left surface is read at its last point and the right surface at index 0.
            iTopL = MyST(r).SurfaceL.GetUpperBound(0)
            iBottomL = 0
            For i = 0 To NWP
                ' Exactly one of the three tests matches each node: below the surface both springs
                ' are active, above it both are off. At the surface itself only the J spring is
                ' active, so a node at 0 with the surface at 0 keeps SpLJ and drops SpLI.
                If MyW.EL(i) < MyST(r).SurfaceL(iTopL).Y Then
                    MyW.SpLI(i).IsActive(r) = True
                    MyW.SpLJ(i).IsActive(r) = True
                End If
                If MyW.EL(i) > MyST(r).SurfaceL(iTopL).Y Then
                    MyW.SpLI(i).IsActive(r) = False
                    MyW.SpLJ(i).IsActive(r) = False
                End If
                If MyW.EL(i) = MyST(r).SurfaceL(iTopL).Y Then
                    MyW.SpLI(i).IsActive(r) = False
                    MyW.SpLJ(i).IsActive(r) = True
                End If
                If MyW.EL(i) < MyST(r).SurfaceR(iBottomL).Y Then
                    MyW.SpRI(i).IsActive(r) = True
                    MyW.SpRJ(i).IsActive(r) = True
                End If
                If MyW.EL(i) > MyST(r).SurfaceR(iBottomL).Y Then
                    MyW.SpRI(i).IsActive(r) = False
                    MyW.SpRJ(i).IsActive(r) = False
                End If
                If MyW.EL(i) = MyST(r).SurfaceR(iBottomL).Y Then
                    MyW.SpRI(i).IsActive(r) = False
                    MyW.SpRJ(i).IsActive(r) = True
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' Computes the at-rest stress So = Sv × Ko for stage myN. It needs Sv (from SV_Springs) and Ko
    ''' already filled for that stage. Example: Sv 50 and Ko 0.5 give So 25.
    ''' </summary>
    Sub SetUp_SoilSprings_AtRest(ByVal myN As Integer, ByRef MyW As MOD_WallTemplate.WallResults)
        Dim i As Integer
        'Wall Level LOOP
        For i = 0 To MyW.Nd
            MyW.SpLI(i).So(myN) = MyW.SpLI(i).Sv(myN) * MyW.SpLI(i).Ko(myN)
            MyW.SpLJ(i).So(myN) = MyW.SpLJ(i).Sv(myN) * MyW.SpLJ(i).Ko(myN)
            MyW.SpRI(i).So(myN) = MyW.SpRI(i).Sv(myN) * MyW.SpRI(i).Ko(myN)
            MyW.SpRJ(i).So(myN) = MyW.SpRJ(i).Sv(myN) * MyW.SpRJ(i).Ko(myN)
        Next
    End Sub

    ''' <summary>
    ''' Puts each spring of stage MyN back to its starting state: displacement history zero, and all
    ''' four reaction values equal to So × bA.
    ''' </summary>
    Sub Reset_SoilSprings(ByVal MyN As Integer, ByRef MyW As MOD_WallTemplate.WallResults)
        Dim i As Integer
        'Wall Level LOOP
        For i = 0 To MyW.Nd
            MyW.SpLI(i).x(MyN) = 0.0#
            MyW.SpLI(i).x0(MyN) = 0.0#
            MyW.SpLI(i).xMin(MyN) = 0.0#
            MyW.SpLI(i).xMax(MyN) = 0.0#

            ' Example: So 20 and width bA 2 give R 40, and R0, Rmin and Rmax are all 40. This uses
            ' bA, which Activate_Springs sets, and So from SetUp_SoilSprings_AtRest.
            MyW.SpLI(i).R(MyN) = MyW.SpLI(i).So(MyN) * MyW.SpLI(i).bA(MyN)
            MyW.SpLI(i).R0(MyN) = MyW.SpLI(i).R(MyN)
            MyW.SpLI(i).Rmin(MyN) = MyW.SpLI(i).R(MyN)
            MyW.SpLI(i).Rmax(MyN) = MyW.SpLI(i).R(MyN)

            MyW.SpLI(i).Tshear_A(MyN) = 0.0#    'IN TENSION
            MyW.SpLI(i).Tshear_P(MyN) = 0.0#    'IN TENSION

            MyW.SpLJ(i).x(MyN) = 0.0#
            MyW.SpLJ(i).x0(MyN) = 0.0#
            MyW.SpLJ(i).xMin(MyN) = 0.0#
            MyW.SpLJ(i).xMax(MyN) = 0.0#

            MyW.SpLJ(i).R(MyN) = MyW.SpLJ(i).So(MyN) * MyW.SpLJ(i).bA(MyN)
            MyW.SpLJ(i).R0(MyN) = MyW.SpLJ(i).R(MyN)
            MyW.SpLJ(i).Rmin(MyN) = MyW.SpLJ(i).R(MyN)
            MyW.SpLJ(i).Rmax(MyN) = MyW.SpLJ(i).R(MyN)

            MyW.SpLJ(i).Tshear_A(MyN) = 0.0#    'IN TENSION
            MyW.SpLJ(i).Tshear_P(MyN) = 0.0#    'IN TENSION

            MyW.SpRI(i).x(MyN) = 0.0#
            MyW.SpRI(i).x0(MyN) = 0.0#
            MyW.SpRI(i).xMin(MyN) = 0.0#
            MyW.SpRI(i).xMax(MyN) = 0.0#

            MyW.SpRI(i).R(MyN) = MyW.SpRI(i).So(MyN) * MyW.SpRI(i).bA(MyN)
            MyW.SpRI(i).R0(MyN) = MyW.SpRI(i).R(MyN)
            MyW.SpRI(i).Rmin(MyN) = MyW.SpRI(i).R(MyN)
            MyW.SpRI(i).Rmax(MyN) = MyW.SpRI(i).R(MyN)

            MyW.SpRI(i).Tshear_A(MyN) = 0.0#    'IN TENSION
            MyW.SpRI(i).Tshear_P(MyN) = 0.0#    'IN TENSION


            MyW.SpRJ(i).x(MyN) = 0.0#
            MyW.SpRJ(i).x0(MyN) = 0.0#
            MyW.SpRJ(i).xMin(MyN) = 0.0#
            MyW.SpRJ(i).xMax(MyN) = 0.0#

            MyW.SpRJ(i).R(MyN) = MyW.SpRJ(i).So(MyN) * MyW.SpRJ(i).bA(MyN)
            MyW.SpRJ(i).R0(MyN) = MyW.SpRJ(i).R(MyN)
            MyW.SpRJ(i).Rmin(MyN) = MyW.SpRJ(i).R(MyN)
            MyW.SpRJ(i).Rmax(MyN) = MyW.SpRJ(i).R(MyN)

            MyW.SpRJ(i).Tshear_A(MyN) = 0.0#    'IN TENSION
            MyW.SpRJ(i).Tshear_P(MyN) = 0.0#    'IN TENSION
        Next
    End Sub
    ''' <summary>
    ''' Sets activity and widths for one stage, comparing each node with the stage's excavation
    ''' surfaces. A wall-bottom cutoff from the design section can override the result.
    ''' </summary>
    Sub Activate_Springs(ByVal MyN As Integer, ByRef MyW As MOD_WallTemplate.WallResults, ByRef MyST As MOD_StageClass.Stage, ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef Windex As Integer, ByRef MyWinst As MOD_WallTemplate.WallInstance)

        Dim i As Integer
        Dim iTopL As Integer
        Dim iBottomL As Integer
        Dim Lastwallbottom As Double
        iTopL = MyST.SurfaceL.GetUpperBound(0)
        ' The left surface uses its last point and the right surface its first point, matching
        ' ReSet_PoissonVALS.
        iBottomL = MyST.SurfaceR.GetLowerBound(0)
        Dim onceAtElevation As Boolean
        ' ReturnActiveWallBottom fills onceAtElevation through its ByRef argument; the cutoff
        ' below applies only when it comes back True.
        Lastwallbottom = DS.ReturnActiveWallBottom(MyWinst, MyN, Windex, onceAtElevation)


        'Wall Level LOOP
        For i = 0 To MyW.GetNd
            ' Same rule as ReSet_PoissonVALS: at the surface elevation only the J spring stays
            ' active.
            If MyW.EL(i) < MyST.SurfaceL(iTopL).Y Then
                MyW.SpLI(i).IsActive(MyN) = True
                MyW.SpLJ(i).IsActive(MyN) = True
            ElseIf MyW.EL(i) = MyST.SurfaceL(iTopL).Y Then
                MyW.SpLI(i).IsActive(MyN) = False
                MyW.SpLJ(i).IsActive(MyN) = True
            Else
                MyW.SpLI(i).IsActive(MyN) = False
                MyW.SpLJ(i).IsActive(MyN) = False
            End If
            If MyW.EL(i) < MyST.SurfaceR(iBottomL).Y Then
                MyW.SpRI(i).IsActive(MyN) = True
                MyW.SpRJ(i).IsActive(MyN) = True
            ElseIf MyW.EL(i) = MyST.SurfaceR(iBottomL).Y Then
                MyW.SpRI(i).IsActive(MyN) = False
                MyW.SpRJ(i).IsActive(MyN) = True
            Else
                MyW.SpRI(i).IsActive(MyN) = False
                MyW.SpRJ(i).IsActive(MyN) = False
            End If
            ' All three widths of all four springs take the single value MyW.S for this stage.
            MyW.SpLI(i).bA(MyN) = MyW.S
            MyW.SpLI(i).b(MyN) = MyW.S
            MyW.SpLI(i).bP(MyN) = MyW.S

            MyW.SpLJ(i).bA(MyN) = MyW.S
            MyW.SpLJ(i).b(MyN) = MyW.S
            MyW.SpLJ(i).bP(MyN) = MyW.S

            MyW.SpRJ(i).bA(MyN) = MyW.S
            MyW.SpRJ(i).b(MyN) = MyW.S
            MyW.SpRJ(i).bP(MyN) = MyW.S

            MyW.SpRI(i).bA(MyN) = MyW.S
            MyW.SpRI(i).b(MyN) = MyW.S
            MyW.SpRI(i).bP(MyN) = MyW.S
            ' This test comes after the surface tests so that it overrides them.
            If onceAtElevation Then

                ' Both values are rounded to 8 decimals so tiny floating differences still count
                ' as equal. Nodes below the bottom lose all four springs.
                If Math.Round(MyW.EL(i), 8) < Math.Round(Lastwallbottom, 8) Then
                    MyW.SpLI(i).IsActive(MyN) = False
                    MyW.SpLJ(i).IsActive(MyN) = False

                    MyW.SpRI(i).IsActive(MyN) = False
                    MyW.SpRJ(i).IsActive(MyN) = False
                ElseIf Math.Round(MyW.EL(i), 8) = Math.Round(Lastwallbottom, 8) Then
                    MyW.SpLJ(i).IsActive(MyN) = False
                    MyW.SpRJ(i).IsActive(MyN) = False
                End If

            End If

        Next
    End Sub
    ''' <summary>
    ''' Both left springs at a node share SvL(i, MyN), and both right springs share SvR(i, MyN).
    ''' </summary>
    Sub SV_Springs(ByVal MyN As Integer, ByRef MyW As MOD_WallTemplate.WallResults)
        Dim i As Integer
        'Wall Level LOOP
        For i = 0 To MyW.GetNd
            MyW.SpLI(i).Sv(MyN) = MyW.SvL(i, MyN)
            MyW.SpLJ(i).Sv(MyN) = MyW.SvL(i, MyN)
            MyW.SpRI(i).Sv(MyN) = MyW.SvR(i, MyN)
            MyW.SpRJ(i).Sv(MyN) = MyW.SvR(i, MyN)
        Next
    End Sub
    ''' <summary>
    ''' Grows every spring's per-stage arrays for nodes 0 to Nd so that index n is valid. This must
    ''' run before the per-stage routines index a new stage.
    ''' </summary>
    Sub Redim_WallSoilSprings(ByRef MyW As MOD_WallTemplate.WallResults, ByVal n As Integer)
        Dim i As Integer
        Dim nw As Integer = MyW.Nd
        For i = 0 To nw
            Redim_SoilSpringStages(MyW.SpLI(i), n)
            Redim_SoilSpringStages(MyW.SpLJ(i), n)
            Redim_SoilSpringStages(MyW.SpRI(i), n)
            Redim_SoilSpringStages(MyW.SpRJ(i), n)
        Next

    End Sub
    ''' <summary>
    ''' Each array gets upper bound n, so n+1 stages. Preserve keeps values for existing stages, and
    ''' new entries start at zero or False. n is not changed here.
    ''' </summary>
    Sub Redim_SoilSpringStages(ByRef S As ModMain.SoilSpring, ByRef n As Integer)

        ReDim Preserve S.SoilType(n)
        ReDim Preserve S.InitialUndrained(n)
        ReDim Preserve S.SoilIndex(n)
        ReDim Preserve S.LayerIndex(n)

        ReDim Preserve S.k(n)
        ReDim Preserve S.Ko(n)

        ReDim Preserve S.e50(n)
        ReDim Preserve S.Fr(n)
        ReDim Preserve S.c(n)
        ReDim Preserve S.Kx(n)
        ReDim Preserve S.gT(n)
        ReDim Preserve S.gD(n)
        ReDim Preserve S.Kur(n)

        ReDim Preserve S.b(n)
        ReDim Preserve S.bA(n)
        ReDim Preserve S.bP(n)
        ReDim Preserve S.IsActive(n)
        ReDim Preserve S.IsSubmerged(n)

        ReDim Preserve S.R(n)
        ReDim Preserve S.Rmin(n)
        ReDim Preserve S.R0(n)
        ReDim Preserve S.Rmax(n)
        ReDim Preserve S.Sa(n)
        ReDim Preserve S.So(n)
        ReDim Preserve S.Sp(n)
        ReDim Preserve S.Sv(n)
        ReDim Preserve S.Sht(n)
        ReDim Preserve S.tf(n)
        ReDim Preserve S.tfDES(n)
        ReDim Preserve S.tfTension(n)
        ReDim Preserve S.tfTensionDES(n)
        ReDim Preserve S.x(n)
        ReDim Preserve S.x0(n)
        ReDim Preserve S.xMin(n)
        ReDim Preserve S.xMax(n)
        ReDim Preserve S.OCR(n)
        ReDim Preserve S.Bond(n)
        ReDim Preserve S.Tshear_A(n)
        ReDim Preserve S.Tshear_P(n)
    End Sub
    ''' <summary>
    ''' An AppliedWall of 0 applies the soil change to every wall, 1 only to Windex 0, and 2 only to
    ''' Windex 1. Any other value falls through to True.
    ''' </summary>
    Function SoilChangeIsApplicableToWindex(ByRef Windex As Integer, ByRef SL As MOD_PARATIE.SOIL_CHANGE) As Boolean

        Select Case SL.AppliedWall
            Case 0
            Case 1
                If Windex <> 0 Then Return False
            Case 2
                If Windex <> 1 Then Return False
        End Select
        Return True
    End Function
End Module
