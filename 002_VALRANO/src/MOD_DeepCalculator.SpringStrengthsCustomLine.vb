' Builds the per-stage soil spring inputs for every node of a wall, using soil layering from
' equivalent borings generated along the design section's first layer line. Left-side springs use
' a boring at the wall's X, and right-side springs use one at the X of the stage's first
' right-surface point. For each side, every node is matched to a layer. Its strength is then
' factored by the selected soil code and drained or undrained mode, and its stiffness and unit
' weights are converted to project units. Strengths go to slot MyN of the spring arrays. The sub
' then flags each spring active or submerged by comparing node elevations with the surfaces and
' water levels, and finally passes the wall to a routine named for deactivating springs above the
' current wall top.
Partial Module MOD_DeepCalculator


    ''' <summary>
    ''' Expects MyW.EL to run from the top node (index 0) down to index Nd, and the boring layers to
    ''' be numbered from 1, with each layer's EL as its top and tops falling with depth; the layer
    ''' search relies on both orders. Soils() is read only for FR in the two soil-code branches and
    ''' for FRu in mode 3, while all other soil data come from MySoils(). The global SoilCodes table
    ''' supplies factors when a single code is used.
    ''' </summary>
    Public Sub SetUp_SoilSpringStrengthsOneStage_CustomLine(ByRef MyN As Int32, ByRef MyB As MOD_BoringClass.Boring, ByRef MyW As MOD_WallTemplate.WallResults, ByRef MyST As MOD_StageClass.Stage, ByRef MyGWT As MODwater.GroundWaterStageData, ByRef MySoils() As MODsoils.Soil, ByRef UserSoilCode1 As MOD_SoilCodes.General_SoilCode, ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef Windex As Int32, ByRef Winst As MOD_WallTemplate.WallInstance, ByRef Soils() As MODsoils.Soil, ByRef P3 As MOD_3D_Project.Project3D_Deep)
        Dim INDX As Int32
        Dim Nb As Int32
        Dim NL As Int32
        ' Layers are numbered from 1, so a one-layer boring is always read at MyLayers(1).
        Dim N As Int32 = 1
        NL = MyB.Nlayers()
        ' Fr and c are written at INDX while it equals MyN; INDX is reassigned further down,
        ' before the activity flags are set.
        INDX = MyN
        Dim Find As Int32
        Dim INDXC As Int32
        ' F_C, F_Su and F_Fr divide cohesion, undrained strength and tan(phi); they stay 1 unless
        ' a soil code applies to the node's soil, and are reset for each node.
        Dim F_C As Double = 1.0
        Dim F_Su As Double = 1.0
        Dim F_Fr As Double = 1.0
        Dim Fr As Double
        Dim dU As Double
        ' These starting values are replaced right below by the project's conversion factors.
        Dim ConvC As Double = 1000.0
        Dim ConvL As Double = 144.0
        Dim Temp As Double

        ' ConvC holds the reciprocal, so dividing by it multiplies by ProjectInfo.ConvC; for
        ' example, ProjectInfo.ConvC = 0.001 gives ConvC = 1000, and c = 50 becomes dU = 0.05.
        ConvC = 1.0 / DS.ProjectInfo.ConvC
        ' The squared length factor is used only for kReese, which is multiplied by it; ConvLD =
        ' 12 gives ConvL = 144.
        ConvL = (DS.ProjectInfo.ConvLD) ^ 2
        'vs10.6---------------------------------------------------------------------------------------------------------------------
        DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, MyW.x, DS, MyB, MySoils, P3)
        ' NL is read again after the boring at the wall's X has been generated, because the layer
        ' count there decides between the single-layer fill and the layer search below.
        NL = MyB.Nlayers()
        ' With NL of 0 or less, neither case matches and no left-side spring strengths are
        ' written.
        Select Case NL
            Case 1
                ' Errors in the single-layer fill are shown in a message box and the rest of the
                ' sub still runs; the multi-layer branch has no handler, so its errors reach the
                ' caller.
                Try
                    For Nb = 0 To MyW.Nd()
                        F_C = 1.0
                        F_Su = 1.0
                        F_Fr = 1.0
                        ' dU starts as cohesion in project units; the steps below may keep it,
                        ' divide it by F_C, or replace it with Su.
                        dU = MySoils(MyB.MyLayers(N).LayerIndx).c / ConvC
                        ' Single-code path: factors come from the global SoilCodes entry picked by
                        ' the stage, and only for soils marked UseInVariation. tan(phi) is divided
                        ' by F_Fr and converted back; for example, phi = 30 deg and F_Fr = 1.25
                        ' give atan(0.5774 / 1.25), about 0.433 rad or 24.8 deg.
                        If MyST.SoilCode_Use And MySoils(MyB.MyLayers(N).LayerIndx).UseInVariation And MyST.UseMultipleCodes = False Then
                            F_Su = SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_Su : F_C = SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_C : F_Fr = SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_Fr : Fr = Math.Atan(Math.Tan(Soils(MyB.MyLayers(N).LayerIndx).FR * Math.PI / 180) / F_Fr)
                        ElseIf MySoils(MyB.MyLayers(N).LayerIndx).UseInVariation = True And MyST.UseMultipleCodes = True Then
                            ' Multi-code path takes the factors from the first case of
                            ' UserSoilCode1 instead of the stage's code, and does not look at
                            ' MyST.SoilCode_Use.
                            F_Su = UserSoilCode1.S(0).F_Su : F_C = UserSoilCode1.S(0).F_C : F_Fr = UserSoilCode1.S(0).F_Fr : Fr = Math.Atan(Math.Tan(Soils(MyB.MyLayers(N).LayerIndx).FR * Math.PI / 180) / F_Fr)
                        Else
                            ' Without a code, the friction angle is only converted from degrees to
                            ' radians and all factors stay 1, so any later F_C division leaves dU
                            ' unchanged.
                            Fr = MySoils(MyB.MyLayers(N).LayerIndx).FR * Math.PI / 180 : dU = MySoils(MyB.MyLayers(N).LayerIndx).c / ConvC
                        End If

                        ' Only SoilType 1 can start undrained; any other type is stored as drained
                        ' whatever its IsUndrained flag says.
                        If MySoils(MyB.MyLayers(N).LayerIndx).SoilType <> 1 Then
                            MyW.SpLI(Nb).InitialUndrained(MyN) = False
                            MyW.SpLJ(Nb).InitialUndrained(MyN) = False
                        Else
                            MyW.SpLI(Nb).InitialUndrained(MyN) = MySoils(MyB.MyLayers(N).LayerIndx).IsUndrained
                            MyW.SpLJ(Nb).InitialUndrained(MyN) = MySoils(MyB.MyLayers(N).LayerIndx).IsUndrained
                        End If

                        ' The springs' SoilType slot is written only for SoilType 1; for other
                        ' soils it keeps whatever value it already held.
                        If MySoils(MyB.MyLayers(N).LayerIndx).SoilType = 1 Then
                            MyW.SpLI(Nb).SoilType(MyN) = 1
                            MyW.SpLJ(Nb).SoilType(MyN) = 1
                            ' UndrainedAnalysis picks how a SoilType 1 soil is modelled. Mode 0
                            ' keeps c and phi, with c divided by F_C. Mode 1 forces phi = 0 with
                            ' Su for every such soil. Mode 2 does the same only for soils flagged
                            ' IsUndrained. Mode 3 uses FRu with Su, both reduced by F_Su. Any
                            ' other value leaves Fr and dU as set above.
                            Select Case MyST.UndrainedAnalysis
                                Case 0
                                    'soil spring c/cw ratio
                                    dU /= F_C
                                Case 1
                                    'phi = 0
                                    Fr = 0.0#
                                    ' Su is converted like c and reduced by F_Su; for example, Su
                                    ' = 40 with ProjectInfo.ConvC = 1 and F_Su = 1.25 gives dU =
                                    ' 32.
                                    dU = MySoils(MyB.MyLayers(N).LayerIndx).Su / (ConvC * F_Su)
                                Case 2
                                    ' A soil not flagged undrained keeps the Fr and dU from the
                                    ' code step under mode 2, without the F_C division that mode 0
                                    ' applies.
                                    If MySoils(MyB.MyLayers(N).LayerIndx).IsUndrained = True Then
                                        'phi = 0
                                        dU = MySoils(MyB.MyLayers(N).LayerIndx).Su / (ConvC * F_Su)
                                        Fr = 0.0#
                                    End If

                                ' FRu is divided in tangent by F_Su rather than F_Fr, so one
                                ' factor reduces both undrained parameters.
                                Case 3

                                    'phi=phiU from reliability analysis
                                    Fr = Math.Atan(Math.Tan(Soils(MyB.MyLayers(N).LayerIndx).FRu * Math.PI / 180) / F_Su)
                                    dU = MySoils(MyB.MyLayers(N).LayerIndx).Su / (ConvC * F_Su)
                            End Select

                        Else
                            'this soil is cohesionless but soil type is cohesive so consider only frictional resistance
                            'switch to c/cw ratio
                            dU /= F_C
                        End If

                        MyW.SpLI(Nb).SoilIndex(MyN) = MyB.MyLayers(N).LayerIndx
                        MyW.SpLI(Nb).Fr(INDX) = Fr
                        MyW.SpLI(Nb).c(INDX) = dU

                        MyW.SpLJ(Nb).Fr(INDX) = Fr
                        MyW.SpLJ(Nb).c(INDX) = dU

                        'go to original units (tons)
                        'gamma t 
                        MyW.SpLI(Nb).gT(MyN) = MySoils(MyB.MyLayers(N).LayerIndx).gt / ConvC
                        MyW.SpLI(Nb).gD(MyN) = MySoils(MyB.MyLayers(N).LayerIndx).gd / ConvC
                        ' e50 is scaled by 1/100, so a stored 2 becomes 0.02.
                        MyW.SpLI(Nb).e50(MyN) = MySoils(MyB.MyLayers(N).LayerIndx).e50 / 100
                        ' kReese becomes kReese * ProjectInfo.ConvC * ConvLD^2, combining the
                        ' force factor with the squared length factor.
                        MyW.SpLI(Nb).k(MyN) = MySoils(MyB.MyLayers(N).LayerIndx).kReese / ConvC * ConvL
                        ' OCR goes to slot 0 rather than the stage slot, so each call overwrites
                        ' the same entry.
                        MyW.SpLI(Nb).OCR(0) = MyB.MyLayers(N).OCR
                        MyW.SpLI(Nb).Ko(MyN) = MyB.MyLayers(N).Ko
                        MyW.SpLJ(Nb).SoilIndex(MyN) = MyB.MyLayers(N).LayerIndx
                        MyW.SpLJ(Nb).gT(MyN) = MyW.SpLI(Nb).gT(MyN)
                        MyW.SpLJ(Nb).gD(MyN) = MyW.SpLI(Nb).gD(MyN)
                        MyW.SpLJ(Nb).e50(MyN) = MyW.SpLI(Nb).e50(MyN)
                        MyW.SpLJ(Nb).k(MyN) = MyW.SpLI(Nb).k(MyN)
                        MyW.SpLJ(Nb).OCR(0) = MyB.MyLayers(N).OCR
                        MyW.SpLJ(Nb).Ko(MyN) = MyW.SpLI(Nb).Ko(MyN)
                        ' Poisson's ratio is stored per node on the wall, not per spring or stage,
                        ' so the right-side fill below can overwrite it.
                        MyW.nPoissonI(Nb) = MySoils(MyB.MyLayers(N).LayerIndx).v
                        MyW.nPoissonJ(Nb) = MySoils(MyB.MyLayers(N).LayerIndx).v
                        MyW.SpLI(Nb).fDM7 = MySoils(MyB.MyLayers(N).LayerIndx).f
                        MyW.SpLJ(Nb).fDM7 = MySoils(MyB.MyLayers(N).LayerIndx).f
                        MyW.SpLI(Nb).Kx(MyN) = MySoils(MyB.MyLayers(N).LayerIndx).Kx
                        MyW.SpLJ(Nb).Kx(MyN) = MySoils(MyB.MyLayers(N).LayerIndx).Kx

                    Next
                Catch ex As Exception
                    ' lstr(5281) supplies the message box title.
                    MsgBox(ex.ToString, , lstr(5281))
                End Try
            Case Is > 1
                ' N only moves downward within a pass, so it starts at the top layer.
                N = 1
                For Nb = 0 To MyW.Nd
                    ' For example, with layer tops at EL 0, -5 and -10, a node at -5 advances to
                    ' layer 2 in this pass, while the I-spring pass below keeps it in layer 1.
                    Do While N + 1 <= NL
                        ' Layers are taken from the top down and N only moves down, so nodes
                        ' must run from top to bottom. For J springs the test
                        ' is inclusive, so a node exactly at the next layer's EL moves into that
                        ' layer.
                        If MyW.EL(Nb) < MyB.MyLayers(N).EL And MyW.EL(Nb) > MyB.MyLayers(N + 1).EL Then N = N
                        ' The search stops at the first layer whose next top lies below the node;
                        ' N then carries over unchanged as the starting layer for the next, lower
                        ' node.
                        If MyW.EL(Nb) <= MyB.MyLayers(N + 1).EL Then N = N + 1 Else Exit Do

                    Loop

                    ' Min keeps N within 1..NL, the same range the loop maintains.
                    N = Math.Min(N, NL)
                    F_C = 1.0
                    F_Su = 1.0
                    F_Fr = 1.0
                    dU = MySoils(MyB.MyLayers(N).LayerIndx).c / ConvC
                    ' Factor selection matches the single-layer branch but uses the layer found
                    ' for this node, so nodes in different layers can get different factors.
                    If MyST.SoilCode_Use And MySoils(MyB.MyLayers(N).LayerIndx).UseInVariation And MyST.UseMultipleCodes = False Then
                        F_Su = SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_Su : F_C = SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_C : F_Fr = SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_Fr : Fr = Math.Atan(Math.Tan(Soils(MyB.MyLayers(N).LayerIndx).FR * Math.PI / 180) / F_Fr)
                    ElseIf MySoils(MyB.MyLayers(N).LayerIndx).UseInVariation = True And MyST.UseMultipleCodes = True Then
                        F_Su = UserSoilCode1.S(0).F_Su : F_C = UserSoilCode1.S(0).F_C : F_Fr = UserSoilCode1.S(0).F_Fr : Fr = Math.Atan(Math.Tan(Soils(MyB.MyLayers(N).LayerIndx).FR * Math.PI / 180) / F_Fr)
                    Else
                        Fr = MySoils(MyB.MyLayers(N).LayerIndx).FR * Math.PI / 180 : dU = MySoils(MyB.MyLayers(N).LayerIndx).c / ConvC
                    End If
                    If MySoils(MyB.MyLayers(N).LayerIndx).SoilType <> 1 Then
                        MyW.SpLJ(Nb).InitialUndrained(MyN) = False
                    Else
                        MyW.SpLJ(Nb).InitialUndrained(MyN) = MySoils(MyB.MyLayers(N).LayerIndx).IsUndrained
                    End If
                    If MySoils(MyB.MyLayers(N).LayerIndx).SoilType = 1 Then
                        MyW.SpLJ(Nb).SoilType(MyN) = 1
                        Select Case MyST.UndrainedAnalysis
                            Case 0
                                'soil spring c/cw ratio
                                dU /= F_C

                            Case 1
                                'phi = 0
                                Fr = 0.0#
                                dU = MySoils(MyB.MyLayers(N).LayerIndx).Su / (F_Su * ConvC)
                            Case 2
                                If MySoils(MyB.MyLayers(N).LayerIndx).IsUndrained = True Then
                                    'phi = 0
                                    dU = MySoils(MyB.MyLayers(N).LayerIndx).Su / (F_Su * ConvC)
                                    Fr = 0.0#
                                End If

                            Case 3
                                Fr = Math.Atan(Math.Tan(Soils(MyB.MyLayers(N).LayerIndx).FRu * Math.PI / 180) / F_Su)
                                dU = MySoils(MyB.MyLayers(N).LayerIndx).Su / (F_Su * ConvC)
                        End Select


                    Else
                        'this soil is cohesionless but but soil type is cohesive so consider only frictional resistance
                        'switch to c/cw ratio
                        dU /= F_C
                    End If


                    MyW.SpLJ(Nb).Fr(INDX) = Fr
                    MyW.SpLJ(Nb).c(INDX) = dU
                    MyW.SpLJ(Nb).SoilIndex(MyN) = MyB.MyLayers(N).LayerIndx
                    'go to original units (tons)
                    'gamma t 
                    MyW.SpLJ(Nb).gT(MyN) = MySoils(MyB.MyLayers(N).LayerIndx).gt / ConvC

                    MyW.SpLJ(Nb).gD(MyN) = MySoils(MyB.MyLayers(N).LayerIndx).gd / ConvC
                    MyW.SpLJ(Nb).e50(MyN) = MySoils(MyB.MyLayers(N).LayerIndx).e50 / 100.0#
                    MyW.SpLJ(Nb).k(MyN) = MySoils(MyB.MyLayers(N).LayerIndx).kReese / ConvC * ConvL
                    MyW.SpLJ(Nb).OCR(0) = MyB.MyLayers(N).OCR
                    MyW.SpLJ(Nb).Ko(MyN) = MyB.MyLayers(N).Ko
                    MyW.SpLJ(Nb).fDM7 = MySoils(MyB.MyLayers(N).LayerIndx).f
                    MyW.SpLJ(Nb).Kx(MyN) = MySoils(MyB.MyLayers(N).LayerIndx).Kx
                    ' Only nPoissonJ is written here; nPoissonI comes from the I-spring pass.
                    MyW.nPoissonJ(Nb) = MySoils(MyB.MyLayers(N).LayerIndx).v
                Next
                ' N restarts at the top layer for the I-spring pass.
                N = 1

                For Nb = 0 To MyW.Nd
                    Do While N + 1 <= NL
                        If MyW.EL(Nb) < MyB.MyLayers(N).EL And MyW.EL(Nb) >= MyB.MyLayers(N + 1).EL Then N = N
                        If MyW.EL(Nb) < MyB.MyLayers(N + 1).EL Then N = N + 1 Else Exit Do
                    Loop
                    N = Math.Min(N, NL)
                    F_C = 1.0
                    F_Su = 1.0
                    F_Fr = 1.0
                    dU = MySoils(MyB.MyLayers(N).LayerIndx).c / ConvC
                    If MyST.SoilCode_Use And MySoils(MyB.MyLayers(N).LayerIndx).UseInVariation And MyST.UseMultipleCodes = False Then
                        F_Su = SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_Su : F_C = SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_C : F_Fr = SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_Fr : Fr = Math.Atan(Math.Tan(Soils(MyB.MyLayers(N).LayerIndx).FR * Math.PI / 180) / F_Fr)
                    ElseIf MySoils(MyB.MyLayers(N).LayerIndx).UseInVariation = True And MyST.UseMultipleCodes = True Then
                        F_Su = UserSoilCode1.S(0).F_Su : F_C = UserSoilCode1.S(0).F_C : F_Fr = UserSoilCode1.S(0).F_Fr : Fr = Math.Atan(Math.Tan(Soils(MyB.MyLayers(N).LayerIndx).FR * Math.PI / 180) / F_Fr)
                    Else
                        Fr = MySoils(MyB.MyLayers(N).LayerIndx).FR * Math.PI / 180 : dU = MySoils(MyB.MyLayers(N).LayerIndx).c / ConvC
                    End If
                    If MySoils(MyB.MyLayers(N).LayerIndx).SoilType <> 1 Then
                        MyW.SpLI(Nb).InitialUndrained(MyN) = False
                    Else
                        MyW.SpLI(Nb).InitialUndrained(MyN) = MySoils(MyB.MyLayers(N).LayerIndx).IsUndrained
                    End If
                    If MySoils(MyB.MyLayers(N).LayerIndx).SoilType = 1 Then
                        MyW.SpLI(Nb).SoilType(MyN) = 1
                        Select Case MyST.UndrainedAnalysis
                            Case 0
                                'soil spring c/cw ratio
                                dU /= F_C
                            Case 1
                                'phi = 0
                                Fr = 0.0#
                                dU = MySoils(MyB.MyLayers(N).LayerIndx).Su / (ConvC * F_Su)
                            Case 2
                                If MySoils(MyB.MyLayers(N).LayerIndx).IsUndrained = True Then
                                    'phi = 0
                                    dU = MySoils(MyB.MyLayers(N).LayerIndx).Su / (ConvC * F_Su)
                                    Fr = 0.0#
                                End If

                            Case 3
                                Fr = Math.Atan(Math.Tan(Soils(MyB.MyLayers(N).LayerIndx).FRu * Math.PI / 180) / F_Su)
                                dU = MySoils(MyB.MyLayers(N).LayerIndx).Su / (ConvC * F_Su)
                        End Select

                    Else
                        'this soil is cohesionless but soil type is cohesive so consider only frictional resistance
                        'switch to c/cw ratio
                        dU /= F_C
                    End If

                    MyW.SpLI(Nb).Fr(INDX) = Fr
                    MyW.SpLI(Nb).c(INDX) = dU
                    MyW.SpLI(Nb).SoilIndex(MyN) = MyB.MyLayers(N).LayerIndx
                    'go to original units (tons)
                    'gamma t 
                    MyW.SpLI(Nb).gT(MyN) = MySoils(MyB.MyLayers(N).LayerIndx).gt / ConvC
                    MyW.SpLI(Nb).gD(MyN) = MySoils(MyB.MyLayers(N).LayerIndx).gd / ConvC
                    MyW.SpLI(Nb).e50(MyN) = MySoils(MyB.MyLayers(N).LayerIndx).e50 / 100.0#
                    MyW.SpLI(Nb).k(MyN) = MySoils(MyB.MyLayers(N).LayerIndx).kReese / ConvC * ConvL
                    MyW.SpLI(Nb).OCR(0) = MyB.MyLayers(N).OCR
                    MyW.SpLI(Nb).Ko(MyN) = MyB.MyLayers(N).Ko
                    MyW.SpLI(Nb).fDM7 = MySoils(MyB.MyLayers(N).LayerIndx).f
                    MyW.SpLI(Nb).Kx(MyN) = MySoils(MyB.MyLayers(N).LayerIndx).Kx
                    MyW.nPoissonI(Nb) = MySoils(MyB.MyLayers(N).LayerIndx).v
                Next

        End Select
        '---------------------------------------------------------------------------------------------------------------------------
        'vs10.6
        DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, MyST.SurfaceR(0).X, DS, MyB, MySoils, P3)
        ' The right-side springs read a second boring, generated at the X of the stage's first
        ' right-surface point, so the two sides can see different layering; NL is refreshed for
        ' it.
        NL = MyB.Nlayers()
        ' N is reset to the top layer before the right-side search.
        N = 1
        Select Case NL

            Case 1
                Try
                    ' The one-layer right side mirrors the left, filling SpRI and SpRJ together.
                    For Nb = 0 To MyW.Nd()

                        F_C = 1.0
                        F_Su = 1.0
                        F_Fr = 1.0
                        dU = MySoils(MyB.MyLayers(N).LayerIndx).c / ConvC
                        If MyST.SoilCode_Use And MySoils(MyB.MyLayers(N).LayerIndx).UseInVariation And MyST.UseMultipleCodes = False Then
                            F_Su = SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_Su : F_C = SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_C : F_Fr = SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_Fr : Fr = Math.Atan(Math.Tan(Soils(MyB.MyLayers(N).LayerIndx).FR * Math.PI / 180) / F_Fr)
                        ElseIf MySoils(MyB.MyLayers(N).LayerIndx).UseInVariation = True And MyST.UseMultipleCodes = True Then
                            F_Su = UserSoilCode1.S(0).F_Su : F_C = UserSoilCode1.S(0).F_C : F_Fr = UserSoilCode1.S(0).F_Fr : Fr = Math.Atan(Math.Tan(Soils(MyB.MyLayers(N).LayerIndx).FR * Math.PI / 180) / F_Fr)
                        Else
                            Fr = MySoils(MyB.MyLayers(N).LayerIndx).FR * Math.PI / 180 : dU = MySoils(MyB.MyLayers(N).LayerIndx).c / ConvC
                        End If

                        If MySoils(MyB.MyLayers(N).LayerIndx).SoilType <> 1 Then
                            MyW.SpRI(Nb).InitialUndrained(MyN) = False
                            MyW.SpRJ(Nb).InitialUndrained(MyN) = False
                        Else
                            MyW.SpRI(Nb).InitialUndrained(MyN) = MySoils(MyB.MyLayers(N).LayerIndx).IsUndrained
                            MyW.SpRJ(Nb).InitialUndrained(MyN) = MySoils(MyB.MyLayers(N).LayerIndx).IsUndrained
                        End If

                        If MySoils(MyB.MyLayers(N).LayerIndx).SoilType = 1 Then
                            MyW.SpRI(Nb).SoilType(MyN) = 1
                            MyW.SpRJ(Nb).SoilType(MyN) = 1

                            Select Case MyST.UndrainedAnalysis
                                Case 0
                                    'soil spring c/cw ratio
                                    dU /= F_C
                                Case 1
                                    'phi = 0
                                    Fr = 0.0#
                                    dU = MySoils(MyB.MyLayers(N).LayerIndx).Su / (ConvC * F_Su)
                                Case 2
                                    If MySoils(MyB.MyLayers(N).LayerIndx).IsUndrained = True Then
                                        'phi = 0
                                        dU = MySoils(MyB.MyLayers(N).LayerIndx).Su / (ConvC * F_Su)
                                        Fr = 0.0#
                                    End If

                                Case 3
                                    Fr = Math.Atan(Math.Tan(Soils(MyB.MyLayers(N).LayerIndx).FRu * Math.PI / 180) / F_Su)

                                    dU = MySoils(MyB.MyLayers(N).LayerIndx).Su / (ConvC * F_Su)
                            End Select

                        Else
                            'this soil is cohesionless but soil type is cohesive so consider only frictional resistance
                            'switch to c/cw ratio
                            dU /= F_C
                        End If
                        'soil uses c/cw ratio
                        MyW.SpRI(Nb).SoilIndex(MyN) = MyB.MyLayers(N).LayerIndx
                        ' Fr and c again use INDX, which still equals MyN here.
                        MyW.SpRI(Nb).Fr(INDX) = Fr
                        MyW.SpRI(Nb).c(INDX) = dU
                        'soil uses c/cw ratio
                        MyW.SpRJ(Nb).Fr(INDX) = Fr
                        MyW.SpRJ(Nb).c(INDX) = dU
                        MyW.SpRI(Nb).gT(MyN) = MySoils(MyB.MyLayers(N).LayerIndx).gt / ConvC
                        MyW.SpRI(Nb).gD(MyN) = MySoils(MyB.MyLayers(N).LayerIndx).gd / ConvC
                        MyW.SpRI(Nb).e50(MyN) = MySoils(MyB.MyLayers(N).LayerIndx).e50 / 100.0#
                        MyW.SpRI(Nb).k(MyN) = MySoils(MyB.MyLayers(N).LayerIndx).kReese / ConvC * ConvL
                        MyW.SpRI(Nb).OCR(0) = MyB.MyLayers(N).OCR
                        MyW.SpRI(Nb).Ko(MyN) = MyB.MyLayers(N).Ko
                        MyW.SpRJ(Nb).SoilIndex(MyN) = MyB.MyLayers(N).LayerIndx
                        MyW.SpRJ(Nb).gT(MyN) = MyW.SpRI(Nb).gT(MyN)
                        MyW.SpRJ(Nb).gD(MyN) = MyW.SpRI(Nb).gD(MyN)
                        MyW.SpRJ(Nb).e50(MyN) = MyW.SpRI(Nb).e50(MyN)
                        MyW.SpRJ(Nb).k(MyN) = MyW.SpRI(Nb).k(MyN)
                        MyW.SpRJ(Nb).OCR(0) = MyB.MyLayers(N).OCR
                        MyW.SpRJ(Nb).Ko(MyN) = MyW.SpRI(Nb).Ko(MyN)
                        ' With one right-side layer, nPoissonI and nPoissonJ are overwritten with
                        ' this soil's ratio for every node, replacing the left-side values.
                        MyW.nPoissonI(Nb) = MySoils(MyB.MyLayers(N).LayerIndx).v
                        MyW.nPoissonJ(Nb) = MySoils(MyB.MyLayers(N).LayerIndx).v
                        MyW.SpRI(Nb).fDM7 = MySoils(MyB.MyLayers(N).LayerIndx).f
                        MyW.SpRJ(Nb).fDM7 = MySoils(MyB.MyLayers(N).LayerIndx).f
                        MyW.SpRI(Nb).Kx(MyN) = MySoils(MyB.MyLayers(N).LayerIndx).Kx
                        MyW.SpRJ(Nb).Kx(MyN) = MySoils(MyB.MyLayers(N).LayerIndx).Kx

                    Next

                Catch ex As Exception
                    MsgBox(ex.ToString, , lstr(5281))
                End Try
            Case Is > 1
                N = 1
                For Nb = 0 To MyW.Nd
                    Do While N + 1 <= NL


                        If MyW.EL(Nb) < MyB.MyLayers(N).EL And MyW.EL(Nb) > MyB.MyLayers(N + 1).EL Then N = N
                        ' Inclusive test: a node at a layer top goes to the lower layer for SpRJ.
                        If MyW.EL(Nb) <= MyB.MyLayers(N + 1).EL Then N = N + 1 Else Exit Do

                    Loop
                    N = Math.Min(N, NL)
                    F_C = 1.0
                    F_Su = 1.0
                    F_Fr = 1.0
                    dU = MySoils(MyB.MyLayers(N).LayerIndx).c / ConvC
                    If MyST.SoilCode_Use And MySoils(MyB.MyLayers(N).LayerIndx).UseInVariation And MyST.UseMultipleCodes = False Then
                        F_Su = SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_Su : F_C = SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_C : F_Fr = SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_Fr : Fr = Math.Atan(Math.Tan(Soils(MyB.MyLayers(N).LayerIndx).FR * Math.PI / 180) / F_Fr)
                    ElseIf MySoils(MyB.MyLayers(N).LayerIndx).UseInVariation = True And MyST.UseMultipleCodes = True Then
                        F_Su = UserSoilCode1.S(0).F_Su : F_C = UserSoilCode1.S(0).F_C : F_Fr = UserSoilCode1.S(0).F_Fr : Fr = Math.Atan(Math.Tan(Soils(MyB.MyLayers(N).LayerIndx).FR * Math.PI / 180) / F_Fr)
                    Else
                        Fr = MySoils(MyB.MyLayers(N).LayerIndx).FR * Math.PI / 180 : dU = MySoils(MyB.MyLayers(N).LayerIndx).c / ConvC
                    End If
                    If MySoils(MyB.MyLayers(N).LayerIndx).SoilType <> 1 Then
                        MyW.SpRJ(Nb).InitialUndrained(MyN) = False
                    Else
                        MyW.SpRJ(Nb).InitialUndrained(MyN) = MySoils(MyB.MyLayers(N).LayerIndx).IsUndrained
                    End If
                    If MySoils(MyB.MyLayers(N).LayerIndx).SoilType = 1 Then
                        MyW.SpRJ(Nb).SoilType(MyN) = 1
                        Select Case MyST.UndrainedAnalysis
                            Case 0
                                'soil spring c/cw ratio
                                dU /= F_C
                            Case 1
                                'phi = 0
                                Fr = 0.0#
                                dU = MySoils(MyB.MyLayers(N).LayerIndx).Su / (F_Su * ConvC)
                            Case 2
                                If MySoils(MyB.MyLayers(N).LayerIndx).IsUndrained = True Then
                                    'phi = 0
                                    dU = MySoils(MyB.MyLayers(N).LayerIndx).Su / (F_Su * ConvC)
                                    Fr = 0.0#
                                End If

                            Case 3
                                Fr = Math.Atan(Math.Tan(Soils(MyB.MyLayers(N).LayerIndx).FRu * Math.PI / 180) / F_Su)
                                dU = MySoils(MyB.MyLayers(N).LayerIndx).Su / (ConvC * F_Su)
                        End Select

                    Else
                        'this soil is cohesionless but but soil type is cohesive so consider only frictional resistance
                        'switch to c/cw ratio
                        dU /= F_C
                    End If
                    'soil uses c/cw ratio
                    MyW.SpRJ(Nb).Fr(INDX) = Fr
                    MyW.SpRJ(Nb).c(INDX) = dU
                    MyW.SpRJ(Nb).SoilIndex(MyN) = MyB.MyLayers(N).LayerIndx
                    MyW.SpRJ(Nb).gT(MyN) = MySoils(MyB.MyLayers(N).LayerIndx).gt / ConvC
                    MyW.SpRJ(Nb).gD(MyN) = MySoils(MyB.MyLayers(N).LayerIndx).gd / ConvC
                    MyW.SpRJ(Nb).e50(MyN) = MySoils(MyB.MyLayers(N).LayerIndx).e50 / 100.0#
                    MyW.SpRJ(Nb).k(MyN) = MySoils(MyB.MyLayers(N).LayerIndx).kReese / ConvC * ConvL
                    MyW.SpRJ(Nb).OCR(0) = MyB.MyLayers(N).OCR
                    MyW.SpRJ(Nb).Ko(MyN) = MyB.MyLayers(N).Ko
                    MyW.SpRJ(Nb).fDM7 = MySoils(MyB.MyLayers(N).LayerIndx).f
                    ' Neither multi-layer right pass writes nPoissonI or nPoissonJ, so the values
                    ' from the left side stay in place.
                    MyW.SpRJ(Nb).Kx(MyN) = MySoils(MyB.MyLayers(N).LayerIndx).Kx

                Next
                ' The second right pass, for SpRI, starts again from the top layer.
                N = 1
                For Nb = 0 To MyW.Nd

                    Do While N + 1 <= NL

                        If MyW.EL(Nb) < MyB.MyLayers(N).EL And MyW.EL(Nb) >= MyB.MyLayers(N + 1).EL Then N = N
                        ' Strict test: a node at a layer top stays in the upper layer for SpRI.
                        If MyW.EL(Nb) < MyB.MyLayers(N + 1).EL Then N = N + 1 Else Exit Do
                    Loop
                    N = Math.Min(N, NL)
                    F_C = 1.0
                    F_Su = 1.0
                    F_Fr = 1.0
                    dU = MySoils(MyB.MyLayers(N).LayerIndx).c / ConvC
                    If MyST.SoilCode_Use And MySoils(MyB.MyLayers(N).LayerIndx).UseInVariation And MyST.UseMultipleCodes = False Then
                        F_Su = SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_Su : F_C = SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_C : F_Fr = SoilCodes(MyST.SoilCode_Index).S(MyST.SoilCode_Case).F_Fr : Fr = Math.Atan(Math.Tan(Soils(MyB.MyLayers(N).LayerIndx).FR * Math.PI / 180) / F_Fr)
                    ElseIf MySoils(MyB.MyLayers(N).LayerIndx).UseInVariation = True And MyST.UseMultipleCodes = True Then
                        F_Su = UserSoilCode1.S(0).F_Su : F_C = UserSoilCode1.S(0).F_C : F_Fr = UserSoilCode1.S(0).F_Fr : Fr = Math.Atan(Math.Tan(Soils(MyB.MyLayers(N).LayerIndx).FR * Math.PI / 180) / F_Fr)
                    Else
                        Fr = MySoils(MyB.MyLayers(N).LayerIndx).FR * Math.PI / 180 : dU = MySoils(MyB.MyLayers(N).LayerIndx).c / ConvC
                    End If
                    If MySoils(MyB.MyLayers(N).LayerIndx).SoilType <> 1 Then
                        MyW.SpRI(Nb).InitialUndrained(MyN) = False
                    Else
                        MyW.SpRI(Nb).InitialUndrained(MyN) = MySoils(MyB.MyLayers(N).LayerIndx).IsUndrained
                    End If
                    If MySoils(MyB.MyLayers(N).LayerIndx).SoilType = 1 Then

                        MyW.SpRI(Nb).SoilType(MyN) = 1
                        Select Case MyST.UndrainedAnalysis
                            Case 0
                                'soil spring c/cw ratio
                                dU /= F_C
                            Case 1
                                'phi = 0
                                Fr = 0.0#
                                dU = MySoils(MyB.MyLayers(N).LayerIndx).Su / (ConvC * F_Su)
                            Case 2
                                If MySoils(MyB.MyLayers(N).LayerIndx).IsUndrained = True Then
                                    'phi = 0
                                    dU = MySoils(MyB.MyLayers(N).LayerIndx).Su / (ConvC * F_Su)
                                    Fr = 0.0#
                                End If

                            Case 3
                                Fr = Math.Atan(Math.Tan(Soils(MyB.MyLayers(N).LayerIndx).FRu * Math.PI / 180) / F_Su)
                                dU = MySoils(MyB.MyLayers(N).LayerIndx).Su / (ConvC * F_Su)
                        End Select

                    Else
                        'this soil is cohesionless but soil type is cohesive so consider only frictional resistance
                        'switch to c/cw ratio
                        dU /= F_C
                    End If
                    'soil uses c/cw ratio
                    MyW.SpRI(Nb).Fr(INDX) = Fr
                    MyW.SpRI(Nb).c(INDX) = dU
                    MyW.SpRI(Nb).SoilIndex(MyN) = MyB.MyLayers(N).LayerIndx
                    MyW.SpRI(Nb).gT(MyN) = MySoils(MyB.MyLayers(N).LayerIndx).gt / ConvC
                    MyW.SpRI(Nb).gD(MyN) = MySoils(MyB.MyLayers(N).LayerIndx).gd / ConvC
                    MyW.SpRI(Nb).e50(MyN) = MySoils(MyB.MyLayers(N).LayerIndx).e50 / 100.0#
                    MyW.SpRI(Nb).k(MyN) = MySoils(MyB.MyLayers(N).LayerIndx).kReese / ConvC * ConvL
                    MyW.SpRI(Nb).OCR(0) = MyB.MyLayers(N).OCR
                    MyW.SpRI(Nb).Ko(MyN) = MyB.MyLayers(N).Ko
                    MyW.SpRI(Nb).fDM7 = MySoils(MyB.MyLayers(N).LayerIndx).f
                    MyW.SpRI(Nb).Kx(MyN) = MySoils(MyB.MyLayers(N).LayerIndx).Kx
                Next
        End Select


        'vs10.4
        Try

            ' INDX becomes the last index of DS.Soil_Changes and is the slot used by the IsActive
            ' and IsSubmerged flags below; if reading Count throws, the catch leaves INDX at MyN.
            INDX = DS.Soil_Changes.Count - 1
            If INDX < 0 Then
            Else
            End If
        Catch ex As Exception

        End Try


        'ground water
        Find = MyST.SurfaceL.GetUpperBound(0)
        ' The left activity check uses the last point of SurfaceL (Find), and the right check uses
        ' the first point of SurfaceR (INDXC = 0).
        INDXC = 0
        ' Temp is the left water level and Temp2 the right one, taken from Water.Z and Water.Zexc.
        Temp = MyST.Water.Z
        Dim Temp2 As Double = MyST.Water.Zexc
        ' With a custom water surface, both levels are sampled from it: the left at the wall's X,
        ' and the right at the same X used for the right-side boring.
        If MyST.Water.UseCustomSurface Then
            Temp = MyST.Water.CustomSurface.Y_Surface(MyW.x)
            Temp2 = MyST.Water.CustomSurface.Y_Surface(MyST.SurfaceR(0).X)
        End If
        For Nb = 0 To MyW.Nd
            ' With SurfaceL(Find).Y = -3, nodes at -2, -3 and -4 give I/J states of off/off,
            ' off/on and on/on.
            If MyW.EL(Nb) < MyST.SurfaceL(Find).Y Then
                MyW.SpLI(Nb).IsActive(INDX) = True
                MyW.SpLJ(Nb).IsActive(INDX) = True
            End If
            If MyW.EL(Nb) > MyST.SurfaceL(Find).Y Then
                MyW.SpLI(Nb).IsActive(INDX) = False
                MyW.SpLJ(Nb).IsActive(INDX) = False

            End If
            If MyW.EL(Nb) = MyST.SurfaceL(Find).Y Then
                MyW.SpLI(Nb).IsActive(INDX) = False
                MyW.SpLJ(Nb).IsActive(INDX) = True
            End If

            ' Right-side activity applies the same three-way rule against SurfaceR(0).Y.
            If MyW.EL(Nb) < MyST.SurfaceR(INDXC).Y Then
                MyW.SpRI(Nb).IsActive(INDX) = True
                MyW.SpRJ(Nb).IsActive(INDX) = True
            End If
            If MyW.EL(Nb) > MyST.SurfaceR(INDXC).Y Then
                MyW.SpRI(Nb).IsActive(INDX) = False
                MyW.SpRJ(Nb).IsActive(INDX) = False
            End If
            If MyW.EL(Nb) = MyST.SurfaceR(INDXC).Y Then
                MyW.SpRI(Nb).IsActive(INDX) = False
                MyW.SpRJ(Nb).IsActive(INDX) = True
            End If
            ' Submergence is cleared first and set only for nodes strictly below the water level,
            ' so a node exactly at the level counts as dry.
            MyW.SpLI(Nb).IsSubmerged(INDX) = False
            MyW.SpLJ(Nb).IsSubmerged(INDX) = False
            If MyW.EL(Nb) < Temp Then
                MyW.SpLI(Nb).IsSubmerged(INDX) = True
                MyW.SpLJ(Nb).IsSubmerged(INDX) = True
            End If

            ' Right springs compare against Temp2, so the two sides can have different water
            ' levels.
            MyW.SpRI(Nb).IsSubmerged(INDX) = False
            MyW.SpRJ(Nb).IsSubmerged(INDX) = False
            If MyW.EL(Nb) < Temp2 Then
                MyW.SpRI(Nb).IsSubmerged(INDX) = True
                MyW.SpRJ(Nb).IsSubmerged(INDX) = True

            End If
        Next
        'reset
        Try
            ' The call runs after the activity loop, so springs it deactivates are not switched
            ' back on by the surface tests. It is skipped when WallElements is Nothing, and any
            ' exception it raises is ignored.
            If DS.WallElements IsNot Nothing Then
                DS.WallElements(0).DeactivateWallSpringsAboveCurrentWallTop(INDX, MyW, DS.WallElements, Windex, Winst, DS.Staging(Windex))
            End If
        Catch ex As Exception

        End Try

    End Sub

End Module
