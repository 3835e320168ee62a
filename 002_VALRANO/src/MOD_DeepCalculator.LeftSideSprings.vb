Partial Module MOD_DeepCalculator
    Public Sub SetUp_SoilSpringStrengthsCustomLayerLines_WithSoilZones(ByVal MyB1 As Boring, ByRef MyW As WallResults, ByRef MyST As List(Of Stage), ByRef MyGWT As GroundWater,
                                                                       ByRef MySoils() As Soil, ByRef UserSoilCode1 As General_SoilCode, ByRef DS As DesignSection,
                                                                       ByRef CheckActivationsB As Boolean, ByRef Windex As Integer, ByRef Winst As WallInstance, ByRef Soils() As Soil, ByRef P3 As Project3D_Deep)
        'This is the same as the function above but it works for Soil zones
        'This is the same as the function above but it works for Soil zones
        'This is the same as the function above but it works for Soil zones
        'This is the same as the function above but it works for Soil zones


        Dim J, I, Nwater, K, NT1 As Integer
        Dim F_C, F_Su, F_Fr As Double
        Dim JJ As Integer = 1
        Dim Bleft As New Boring
        Dim B As New Boring

        Dim MyB As Boring = MyB1

        MyB.CopyTo(Bleft)
        Nwater = Bleft.Nlayers

        ' NT1 is the last stage index. Every stage loop below runs from 0 to NT1, so an empty
        ' stage list runs none of them.
        NT1 = MyST.Count - 1

        F_C = 1.0
        F_Su = 1.0
        F_Fr = 1.0

        Dim K_ As Double = 1000.0
        Dim L_ As Double = 144.0

        ' K_ is the reciprocal of the project's ConvC factor and L_ is the square of ConvLD.
        ' SetLeftSideSprings recomputes these same two values itself and uses them there to scale
        ' soil values.
        K_ = 1 / DS.ProjectInfo.ConvC
        L_ = ((DS.ProjectInfo.ConvLD) ^ 2)

        'First Task is to generate a line that represents the average soil profile these springs will be attached to
        'Second is to handle the actual soil profile by actually handling them differently on either side of the wall

        'The trick will be to adjust the spring EL's to the bet of the average profile and then each one will act independently
        'on the right or left side.



        'First layer will be considered the average line

        DS.LayerLines(0).GenerateEquivalentBoringAtX(0, MyW.X, DS, B, MySoils, P3)

        'Now perform calculation for the left side springs
        For I = 0 To NT1

            ' Bleft is refilled from B through CopyTo at the start of every stage, before that
            ' stage's zones are applied to it.
            Dim B2 As Boring = B
            B2.CopyTo(Bleft)

            MOD_SoilZone.SoilZone.AdjustBoringForZones(Bleft, I, Winst.X, MySoils, DS.SoilZones)

            ' This call writes only stage I's entries of the left spring arrays in MyW.
            MOD_DeepCalculator.SetLeftSideSprings(Bleft, I, MyW, MySoils, MyST, UserSoilCode1, DS, Soils)

        Next


        ' B is regenerated here at the first point of stage 0's right surface, which replaces the
        ' profile built at the wall position, so the left pass above has to finish first. Every
        ' stage's right side uses this one X, taken from stage 0.
        DS.LayerLines(0).GenerateEquivalentBoringAtX(0, MyST(0).SurfaceR(0).X, DS, B, MySoils, P3)
        'Now perform calculation for the right side springs
        For I = 0 To NT1

            Dim B2 As Boring = B
            B2.CopyTo(Bleft)

            MOD_SoilZone.SoilZone.AdjustBoringForZones(Bleft, I, MyST(0).SurfaceR(0).X, MySoils, DS.SoilZones)

            ' The right-side pass receives the same arguments as the left one, with Bleft now
            ' built at the right surface's X.
            MOD_DeepCalculator.SetRightSideSprings(Bleft, I, MyW, MySoils, MyST, UserSoilCode1, DS, Soils)

        Next

        'Finally set the deactivate wall springs above the top of the soil for each stage for the right side of the wall
        For I = 0 To NT1
            ' J is the last point of the left surface and K is the first point of the right
            ' surface. Only the Y values of those two points are compared with node elevations
            ' below.
            J = MyST(I).SurfaceL.GetUpperBound(0)
            K = 0

            Dim K1, K2 As Double
            Dim YsurfWater, YsurfWaterRight As Double

            ' Water levels default to Water.Z on the left and Water.Zexc on the right. A custom
            ' water surface replaces both with its Y at the wall's X and at the right surface's
            ' first X.
            YsurfWater = MyST(I).Water.Z
            YsurfWaterRight = MyST(I).Water.Zexc

            If MyST(I).Water.UseCustomSurface Then
                YsurfWater = MyST(I).Water.CustomSurface.Y_Surface(MyW.X)
                YsurfWaterRight = MyST(I).Water.CustomSurface.Y_Surface(MyST(I).SurfaceR(0).X)
            End If

            For II = 0 To MyW.Nd

                'Deactivate above the surface as it doesn't seem to be working so well using the code thing earlier
                If CheckActivationsB = False Then
                    'Don't need to do any of these things in this case
                Else
                    If MyW.EL(II) < MyST(I).SurfaceL(J).Y Then
                        MyW.SpLI(II).IsActive(I) = True
                        MyW.SpLJ(II).IsActive(I) = True
                    End If

                    If MyW.EL(II) > MyST(I).SurfaceL(J).Y Then
                        MyW.SpLI(II).IsActive(I) = False
                        MyW.SpLJ(II).IsActive(I) = False
                    End If

                    If MyW.EL(II) = MyST(I).SurfaceL(J).Y Then
                        MyW.SpLI(II).IsActive(I) = False
                        MyW.SpLJ(II).IsActive(I) = True
                    End If

                    'Deactivate above the surface as it doesn't seem to be working so well using the code thing earlier
                    If MyW.EL(II) < MyST(I).SurfaceR(K).Y Then
                        ' The right springs follow the same three-way rule, compared against the Y
                        ' of the first right surface point.
                        MyW.SpRI(II).IsActive(I) = True
                        MyW.SpRJ(II).IsActive(I) = True
                    End If

                    If MyW.EL(II) > MyST(I).SurfaceR(K).Y Then
                        MyW.SpRI(II).IsActive(I) = False
                        MyW.SpRJ(II).IsActive(I) = False
                    End If

                    If MyW.EL(II) = MyST(I).SurfaceR(K).Y Then
                        MyW.SpRI(II).IsActive(I) = False
                        MyW.SpRJ(II).IsActive(I) = True
                    End If
                End If


                'Deactivate above the water table
                'Deactivate above the water table
                'Deactivate above the water table

                'Here deactiavate above the water table as well
                MyW.SpLI(II).IsSubmerged(I) = False
                MyW.SpLJ(II).IsSubmerged(I) = False

                ' Submergence is cleared first and then set only for a node strictly below the
                ' water level. A node exactly at the water level therefore counts as not
                ' submerged.
                If MyW.EL(II) < YsurfWater Then
                    MyW.SpLI(II).IsSubmerged(I) = True
                    MyW.SpLJ(II).IsSubmerged(I) = True
                End If


                ' The right springs use YsurfWaterRight with the same strict comparison.
                MyW.SpRI(II).IsSubmerged(I) = False
                MyW.SpRJ(II).IsSubmerged(I) = False
                If MyW.EL(II) < YsurfWaterRight Then
                    MyW.SpRI(II).IsSubmerged(I) = True
                    MyW.SpRJ(II).IsSubmerged(I) = True
                End If

            Next

            Try


                If (Not (DS.WallElements Is Nothing)) Then
                    ' It is always called on the first wall element, and it receives the whole
                    ' element array, the wall index and the Staging entry for Windex.
                    DS.WallElements(0).DeactivateWallSpringsAboveCurrentWallTop(I, MyW, DS.WallElements, Windex, Winst, DS.Staging(Windex))
                End If

            Catch ex As Exception

            End Try


        Next
    End Sub


    Public Sub SetLeftSideSprings(ByRef MyB As Boring, ByRef MyN As Integer, ByRef MyW As WallResults, ByRef MySoils() As Soil, ByRef MyST As List(Of Stage), ByRef UserSoilCode1 As General_SoilCode,
                                  ByRef DS As DesignSection, ByRef Soils() As Soil)
        'Apply to left side springs
        'Apply to left side springs
        'Apply to left side springs
        'Apply to left side springs
        'Apply to left side springs




        Dim J, I, Nwater, K As Integer
        Dim F_C, F_Su, F_Fr, Fr, c As Double

        Nwater = MyB.Nlayers

        Dim JJ As Integer = 1

        ' K_ divides cohesion, Su, the unit weights and kReese, and kReese is also multiplied by
        ' L_.
        Dim K_ As Double = 1 / DS.ProjectInfo.ConvC
        Dim L_ As Double = ((DS.ProjectInfo.ConvLD) ^ 2)

        Select Case Nwater
            Case 1

                ' The Try wraps the whole node loop, so an exception stops the remaining nodes and
                ' is shown in a message box.
                Try
                    For I = 0 To MyW.Nd


                        MyW.SpLI(I).SoilIndex(MyN) = MyB.MyLayers(JJ).LayerIndx
                        MyW.SpLJ(I).SoilIndex(MyN) = MyB.MyLayers(JJ).LayerIndx
                        MyW.SpLI(I).LayerIndex(MyN) = 1
                        MyW.SpLJ(I).LayerIndex(MyN) = 1
                        ' InitialUndrained takes the soil's IsUndrained only for SoilType 1. Other
                        ' types get Nothing.
                        If MySoils(MyB.MyLayers(JJ).LayerIndx).SoilType <> 1 Then
                            MyW.SpLI(I).InitialUndrained(MyN) = Nothing
                            MyW.SpLJ(I).InitialUndrained(MyN) = Nothing
                        Else
                            MyW.SpLI(I).InitialUndrained(MyN) = MySoils(MyB.MyLayers(JJ).LayerIndx).IsUndrained
                            MyW.SpLJ(I).InitialUndrained(MyN) = MySoils(MyB.MyLayers(JJ).LayerIndx).IsUndrained
                        End If

                        F_C = 1.0
                        F_Su = 1.0
                        F_Fr = 1.0

                        ' c starts as the layer's cohesion divided by K_, and the branches below
                        ' may replace it.
                        c = MySoils(MyB.MyLayers(JJ).LayerIndx).c / K_

                        ' There are three strength sources. The first is a single stage soil code
                        ' from the global SoilCodes at the stage's code index and case. The second
                        ' is UserSoilCode1's first set, used when the stage uses multiple codes.
                        ' Both apply only to soils with UseInVariation. Otherwise the factors stay
                        ' at 1 and friction is only converted to radians. The factored branches
                        ' read FR from Soils, and the unfactored branch reads it from MySoils.
                        If MyST(MyN).SoilCode_Use = True And MySoils(MyB.MyLayers(JJ).LayerIndx).UseInVariation = True And MyST(MyN).UseMultipleCodes = False Then
                            F_Su = SoilCodes(MyST(MyN).SoilCode_Index).S(MyST(MyN).SoilCode_Case).F_Su
                            F_C = SoilCodes(MyST(MyN).SoilCode_Index).S(MyST(MyN).SoilCode_Case).F_C
                            F_Fr = SoilCodes(MyST(MyN).SoilCode_Index).S(MyST(MyN).SoilCode_Case).F_Fr
                            ' A 30 degree angle with F_Fr 1.25 gives atan(tan 30° / 1.25) =
                            ' atan(0.462), about 0.433 rad or 24.8 degrees. An F_Fr of 1 leaves
                            ' the angle unchanged.
                            Fr = System.Math.Atan(System.Math.Tan(Soils(MyB.MyLayers(JJ).LayerIndx).FR * System.Math.PI / 180.0) / F_Fr)
                        ElseIf MySoils(MyB.MyLayers(JJ).LayerIndx).UseInVariation = True And MyST(MyN).UseMultipleCodes = True Then
                            F_Su = UserSoilCode1.S(0).F_Su
                            F_C = UserSoilCode1.S(0).F_C
                            F_Fr = UserSoilCode1.S(0).F_Fr
                            Fr = System.Math.Atan(System.Math.Tan(Soils(MyB.MyLayers(JJ).LayerIndx).FR * System.Math.PI / 180.0) / F_Fr)
                        Else
                            Fr = MySoils(MyB.MyLayers(JJ).LayerIndx).FR * System.Math.PI / 180.0
                            c = MySoils(MyB.MyLayers(JJ).LayerIndx).c / K_
                        End If

                        If MySoils(MyB.MyLayers(JJ).LayerIndx).SoilType = 1 Then
                            MyW.SpLI(I).SoilType(MyN) = 1
                            MyW.SpLJ(I).SoilType(MyN) = 1

                            ' For SoilType 1, the stage's UndrainedAnalysis decides Fr and c. The
                            ' user-defined option only divides c by F_C. The Su-only option sets
                            ' Fr to 0 and c to Su/(K_*F_Su). The conditional option does the same
                            ' only when IsUndrained is set, and otherwise keeps Fr and c from
                            ' above. The last option factors FRu and sets c from Su. Any other
                            ' value leaves c without the F_C division.
                            Select Case MyST(MyN).UndrainedAnalysis
                                Case undrained_analysis_types.UserDefinedUseOperatorSelectedFrU
                                    'Done before hand
                                    c = c / F_C
                                Case undrained_analysis_types.ProgramUsesOnlySuAndFrEqualsZero
                                    Fr = 0 'When you do this you adjust the Su
                                    ' With K_ = 1 and F_Su = 1.5, an Su of 60 gives c = 40.
                                    c = MySoils(MyB.MyLayers(JJ).LayerIndx).Su / (K_ * F_Su)
                                Case undrained_analysis_types.ProgramUsesSuUnlessUndrained_Then_ModuleUsesSuAndFrEqualsZero
                                    If MySoils(MyB.MyLayers(JJ).LayerIndx).IsUndrained = True Then
                                        'Change to Fr = 0
                                        'Change the Su
                                        c = MySoils(MyB.MyLayers(JJ).LayerIndx).Su / (K_ * F_Su)
                                        Fr = 0
                                    End If

                                Case undrained_analysis_types.UseOperatorSelectedFriction_ReduceCohesionAccordinglyToMaintainAvgShearStrength

                                    ' In this option F_Su, not F_Fr, reduces the FRu angle.
                                    Fr = System.Math.Atan(System.Math.Tan(Soils(MyB.MyLayers(JJ).LayerIndx).FRu * System.Math.PI / 180.0) / F_Su)
                                    c = MySoils(MyB.MyLayers(JJ).LayerIndx).Su / (F_Su * K_)

                            End Select
                        Else
                            'It's not undrained clay
                            c = c / F_C
                        End If

                        If MySoils(MyB.MyLayers(JJ).LayerIndx).SoilType = 5 Then
                            'This will just change the rock parameters accordingly
                            If MySoils(MyB.MyLayers(JJ).LayerIndx).RockStrengthModel > 0 Then
                                MOD_HoekBrown.HoekBrownConverter.SetFrictionAndCohesion(MySoils(MyB.MyLayers(JJ).LayerIndx), MyW.SvL(I, MyN), F_Su, Fr, c)
                            End If
                        End If

                        MyW.SpLI(I).SoilIndex(MyN) = MyB.MyLayers(JJ).LayerIndx
                        MyW.SpLI(I).Fr(MyN) = Fr
                        MyW.SpLI(I).c(MyN) = c
                        MyW.SpLJ(I).Fr(MyN) = Fr
                        MyW.SpLJ(I).c(MyN) = c
                        MyW.SpLJ(I).Bond(MyN) = MySoils(MyB.MyLayers(JJ).LayerIndx).BondConcreteWalls
                        MyW.SpLI(I).Bond(MyN) = MySoils(MyB.MyLayers(JJ).LayerIndx).BondConcreteWalls
                        ' Unit weights are divided by K_, and e50 is divided by 100, so an input
                        ' of 1 becomes 0.01.
                        MyW.SpLI(I).gT(MyN) = MySoils(MyB.MyLayers(JJ).LayerIndx).gt / K_
                        MyW.SpLI(I).gD(MyN) = MySoils(MyB.MyLayers(JJ).LayerIndx).gd / K_
                        MyW.SpLI(I).e50(MyN) = MySoils(MyB.MyLayers(JJ).LayerIndx).e50 / 100.0
                        MyW.SpLI(I).k(MyN) = (MySoils(MyB.MyLayers(JJ).LayerIndx).kReese) / (K_) * L_
                        ' OCR is written to slot 0 of the spring's array for every stage, while
                        ' the other properties use slot MyN.
                        MyW.SpLI(I).OCR(0) = MyB.MyLayers(JJ).OCR
                        MyW.SpLI(I).Ko(MyN) = MyB.MyLayers(JJ).Ko

                        MyW.SpLJ(I).SoilIndex(MyN) = MyB.MyLayers(JJ).LayerIndx
                        MyW.SpLJ(I).gT(MyN) = MyW.SpLI(I).gT(MyN)
                        MyW.SpLJ(I).gD(MyN) = MyW.SpLI(I).gD(MyN)
                        MyW.SpLJ(I).e50(MyN) = MyW.SpLI(I).e50(MyN)
                        MyW.SpLJ(I).k(MyN) = MyW.SpLI(I).k(MyN)
                        MyW.SpLJ(I).OCR(0) = MyB.MyLayers(JJ).OCR
                        MyW.SpLJ(I).Ko(MyN) = MyW.SpLI(I).Ko(MyN)

                        ' Poisson's ratio is kept per node rather than per stage, so the latest
                        ' stage processed sets it.
                        MyW.nPoissonI(I) = MySoils(MyB.MyLayers(JJ).LayerIndx).v
                        MyW.nPoissonJ(I) = MySoils(MyB.MyLayers(JJ).LayerIndx).v

                        MyW.SpLI(I).fDM7 = MySoils(MyB.MyLayers(JJ).LayerIndx).f  ' Overconsol H layers for CS10 criteria

                        MyW.SpLJ(I).fDM7 = MySoils(MyB.MyLayers(JJ).LayerIndx).f
                        ' Kx receives the soil's Kz value.
                        MyW.SpLI(I).Kx(MyN) = MySoils(MyB.MyLayers(JJ).LayerIndx).Kz
                        MyW.SpLJ(I).Kx(MyN) = MySoils(MyB.MyLayers(JJ).LayerIndx).Kz
                    Next

                Catch ex As Exception
                    MsgBox(ex.ToString, , Reports.lstr(5281))
                End Try

            Case Is > 1
                JJ = 1
                For I = 0 To MyW.Nd

                    ' JJ only increases, so nodes must run from top to bottom and layer ELs must
                    ' decrease with JJ. A layer thinner than the node spacing can be stepped over
                    ' without any node taking it.
                    If JJ + 1 <= Nwater Then
                        If MyW.EL(I) < MyB.MyLayers(JJ).EL And MyW.EL(I) > MyB.MyLayers(JJ + 1).EL Then
                            JJ = JJ
                        End If


                        ' The J pass advances while the node is at or below the next layer's EL,
                        ' so a node exactly on a boundary takes the lower layer. With layer ELs of
                        ' 10, 5 and 0, nodes at 5 and 0 take layers 2 and 3. A node above 10 still
                        ' takes layer 1, because JJ starts there.
                        Do While JJ + 1 <= Nwater AndAlso MyW.EL(I) <= MyB.MyLayers(JJ + 1).EL
                            JJ = JJ + 1
                        Loop

                    End If

                    ' The loop test already keeps JJ at or below Nwater, and the Min holds it
                    ' there before MyLayers(JJ) is read.
                    JJ = Math.Min(JJ, Nwater)

                    ' In this pass InitialUndrained is written only for SoilType 1. For other
                    ' types the J spring keeps its earlier value.
                    If MySoils(MyB.MyLayers(JJ).LayerIndx).SoilType = 1 Then
                        MyW.SpLJ(I).InitialUndrained(MyN) = MySoils(MyB.MyLayers(JJ).LayerIndx).IsUndrained
                    End If
                    MyW.SpLJ(I).SoilIndex(MyN) = MyB.MyLayers(JJ).LayerIndx
                    MyW.SpLJ(I).LayerIndex(MyN) = JJ

                    F_C = 1.0
                    F_Su = 1.0
                    F_Fr = 1.0

                    c = MySoils(MyB.MyLayers(JJ).LayerIndx).c / K_


                    ' The same strength-source choice as in the single-layer case, evaluated for
                    ' each node's own layer.
                    If MyST(MyN).SoilCode_Use = True And MySoils(MyB.MyLayers(JJ).LayerIndx).UseInVariation = True And MyST(MyN).UseMultipleCodes = False Then
                        F_Su = SoilCodes(MyST(MyN).SoilCode_Index).S(MyST(MyN).SoilCode_Case).F_Su
                        F_C = SoilCodes(MyST(MyN).SoilCode_Index).S(MyST(MyN).SoilCode_Case).F_C
                        F_Fr = SoilCodes(MyST(MyN).SoilCode_Index).S(MyST(MyN).SoilCode_Case).F_Fr
                        Fr = System.Math.Atan(System.Math.Tan(Soils(MyB.MyLayers(JJ).LayerIndx).FR * System.Math.PI / 180.0) / F_Fr)
                    ElseIf MySoils(MyB.MyLayers(JJ).LayerIndx).UseInVariation = True And MyST(MyN).UseMultipleCodes = True Then
                        F_Su = UserSoilCode1.S(0).F_Su
                        F_C = UserSoilCode1.S(0).F_C
                        F_Fr = UserSoilCode1.S(0).F_Fr
                        Fr = System.Math.Atan(System.Math.Tan(Soils(MyB.MyLayers(JJ).LayerIndx).FR * System.Math.PI / 180.0) / F_Fr)
                    Else
                        Fr = MySoils(MyB.MyLayers(JJ).LayerIndx).FR * System.Math.PI / 180.0
                        c = MySoils(MyB.MyLayers(JJ).LayerIndx).c / K_
                    End If

                    If MySoils(MyB.MyLayers(JJ).LayerIndx).SoilType = 1 Then
                        MyW.SpLJ(I).SoilType(MyN) = 1
                        Select Case MyST(MyN).UndrainedAnalysis
                            Case undrained_analysis_types.UserDefinedUseOperatorSelectedFrU
                                'Done before hand
                                c = c / F_C
                            Case undrained_analysis_types.ProgramUsesOnlySuAndFrEqualsZero
                                Fr = 0 'When you do this you adjust the Su
                                ' Su is divided by both F_Su and K_, matching the single-layer
                                ' case, even though the operands are written in a different order.
                                c = MySoils(MyB.MyLayers(JJ).LayerIndx).Su / (F_Su * K_)
                            Case undrained_analysis_types.ProgramUsesSuUnlessUndrained_Then_ModuleUsesSuAndFrEqualsZero
                                If MySoils(MyB.MyLayers(JJ).LayerIndx).IsUndrained = True Then
                                    'Change to Fr = 0
                                    'Change the Su
                                    c = MySoils(MyB.MyLayers(JJ).LayerIndx).Su / (F_Su * K_)
                                    Fr = 0
                                End If
                            Case undrained_analysis_types.UseOperatorSelectedFriction_ReduceCohesionAccordinglyToMaintainAvgShearStrength
                                Fr = System.Math.Atan(System.Math.Tan(Soils(MyB.MyLayers(JJ).LayerIndx).FRu * System.Math.PI / 180.0) / F_Su)
                                c = MySoils(MyB.MyLayers(JJ).LayerIndx).Su / (F_Su * K_)

                        End Select

                    Else
                        'It's not undrained clay
                        c = c / F_C
                    End If


                    If MySoils(MyB.MyLayers(JJ).LayerIndx).SoilType = 5 Then
                        'This will just change the rock parameters accordingly
                        If MySoils(MyB.MyLayers(JJ).LayerIndx).RockStrengthModel > 0 Then
                            MOD_HoekBrown.HoekBrownConverter.SetFrictionAndCohesion(MySoils(MyB.MyLayers(JJ).LayerIndx), MyW.SvL(I, MyN), F_Su, Fr, c)
                        End If
                    End If

                    MyW.SpLJ(I).Fr(MyN) = Fr
                    MyW.SpLJ(I).c(MyN) = c
                    MyW.SpLJ(I).Bond(MyN) = MySoils(MyB.MyLayers(JJ).LayerIndx).BondConcreteWalls

                    MyW.SpLJ(I).SoilIndex(MyN) = MyB.MyLayers(JJ).LayerIndx
                    MyW.SpLJ(I).gT(MyN) = MySoils(MyB.MyLayers(JJ).LayerIndx).gt / K_
                    MyW.SpLJ(I).gD(MyN) = MySoils(MyB.MyLayers(JJ).LayerIndx).gd / K_
                    MyW.SpLJ(I).e50(MyN) = MySoils(MyB.MyLayers(JJ).LayerIndx).e50 / 100.0
                    MyW.SpLJ(I).k(MyN) = (MySoils(MyB.MyLayers(JJ).LayerIndx).kReese) / (K_) * L_
                    MyW.SpLJ(I).OCR(0) = MyB.MyLayers(JJ).OCR
                    MyW.SpLJ(I).Ko(MyN) = MyB.MyLayers(JJ).Ko

                    MyW.SpLJ(I).fDM7 = MySoils(MyB.MyLayers(JJ).LayerIndx).f
                    MyW.SpLJ(I).Kx(MyN) = MySoils(MyB.MyLayers(JJ).LayerIndx).Kz

                    MyW.nPoissonJ(I) = MySoils(MyB.MyLayers(JJ).LayerIndx).v
                Next

                'Now we need to do the I index Springs for all soil layers Native state should be set up already.
                JJ = 1
                For I = 0 To MyW.Nd

                    If JJ + 1 <= Nwater Then
                        If MyW.EL(I) < MyB.MyLayers(JJ).EL And MyW.EL(I) >= MyB.MyLayers(JJ + 1).EL Then
                            JJ = JJ
                        End If


                        Do While JJ + 1 <= Nwater AndAlso MyW.EL(I) < MyB.MyLayers(JJ + 1).EL
                            JJ = JJ + 1
                        Loop
                    End If

                    JJ = Math.Min(JJ, Nwater)


                    MyW.SpLI(I).SoilIndex(MyN) = MyB.MyLayers(JJ).LayerIndx
                    MyW.SpLI(I).LayerIndex(MyN) = JJ
                    If MySoils(MyB.MyLayers(JJ).LayerIndx).SoilType = 1 Then
                        MyW.SpLI(I).InitialUndrained(MyN) = MySoils(MyB.MyLayers(JJ).LayerIndx).IsUndrained
                    Else
                        ' Unlike the J pass, this pass sets InitialUndrained to Nothing for layers
                        ' that are not SoilType 1.
                        MyW.SpLI(I).InitialUndrained(MyN) = Nothing
                    End If

                    F_C = 1.0
                    F_Su = 1.0
                    F_Fr = 1.0
                    c = MySoils(MyB.MyLayers(JJ).LayerIndx).c / K_


                    ' The factors are reset and chosen again for each node, so one node's soil
                    ' code choice never carries over to the next node.
                    If MyST(MyN).SoilCode_Use = True And MySoils(MyB.MyLayers(JJ).LayerIndx).UseInVariation = True And MyST(MyN).UseMultipleCodes = False Then
                        F_Su = SoilCodes(MyST(MyN).SoilCode_Index).S(MyST(MyN).SoilCode_Case).F_Su
                        F_C = SoilCodes(MyST(MyN).SoilCode_Index).S(MyST(MyN).SoilCode_Case).F_C
                        F_Fr = SoilCodes(MyST(MyN).SoilCode_Index).S(MyST(MyN).SoilCode_Case).F_Fr
                        Fr = System.Math.Atan(System.Math.Tan(Soils(MyB.MyLayers(JJ).LayerIndx).FR * System.Math.PI / 180.0) / F_Fr)
                    ElseIf MySoils(MyB.MyLayers(JJ).LayerIndx).UseInVariation = True And MyST(MyN).UseMultipleCodes = True Then
                        F_Su = UserSoilCode1.S(0).F_Su
                        F_C = UserSoilCode1.S(0).F_C
                        F_Fr = UserSoilCode1.S(0).F_Fr
                        Fr = System.Math.Atan(System.Math.Tan(Soils(MyB.MyLayers(JJ).LayerIndx).FR * System.Math.PI / 180.0) / F_Fr)
                    Else
                        Fr = MySoils(MyB.MyLayers(JJ).LayerIndx).FR * System.Math.PI / 180.0
                        c = MySoils(MyB.MyLayers(JJ).LayerIndx).c / K_
                    End If

                    If MySoils(MyB.MyLayers(JJ).LayerIndx).SoilType = 1 Then
                        MyW.SpLI(I).SoilType(MyN) = 1
                        Select Case MyST(MyN).UndrainedAnalysis
                            Case undrained_analysis_types.UserDefinedUseOperatorSelectedFrU
                                'Done before hand
                                c = c / F_C
                            Case undrained_analysis_types.ProgramUsesOnlySuAndFrEqualsZero
                                Fr = 0 'When you do this you adjust the Su
                                c = MySoils(MyB.MyLayers(JJ).LayerIndx).Su / (K_ * F_Su)
                            Case undrained_analysis_types.ProgramUsesSuUnlessUndrained_Then_ModuleUsesSuAndFrEqualsZero
                                If MySoils(MyB.MyLayers(JJ).LayerIndx).IsUndrained = True Then
                                    'Change to Fr = 0
                                    'Change the Su
                                    c = MySoils(MyB.MyLayers(JJ).LayerIndx).Su / (K_ * F_Su)
                                    Fr = 0
                                End If
                            Case undrained_analysis_types.UseOperatorSelectedFriction_ReduceCohesionAccordinglyToMaintainAvgShearStrength
                                Fr = System.Math.Atan(System.Math.Tan(Soils(MyB.MyLayers(JJ).LayerIndx).FRu * System.Math.PI / 180.0) / F_Su)
                                c = MySoils(MyB.MyLayers(JJ).LayerIndx).Su / (F_Su * K_)

                        End Select
                    Else
                        'It's not undrained clay
                        c = c / F_C
                    End If


                    If MySoils(MyB.MyLayers(JJ).LayerIndx).SoilType = 5 Then
                        'This will just change the rock parameters accordingly
                        If MySoils(MyB.MyLayers(JJ).LayerIndx).RockStrengthModel > 0 Then
                            MOD_HoekBrown.HoekBrownConverter.SetFrictionAndCohesion(MySoils(MyB.MyLayers(JJ).LayerIndx), MyW.SvL(I, MyN), F_Su, Fr, c)
                        End If
                    End If

                    MyW.SpLI(I).Fr(MyN) = Fr
                    MyW.SpLI(I).c(MyN) = c
                    MyW.SpLI(I).Bond(MyN) = MySoils(MyB.MyLayers(JJ).LayerIndx).BondConcreteWalls

                    MyW.SpLI(I).SoilIndex(MyN) = MyB.MyLayers(JJ).LayerIndx
                    MyW.SpLI(I).gT(MyN) = MySoils(MyB.MyLayers(JJ).LayerIndx).gt / K_
                    MyW.SpLI(I).gD(MyN) = MySoils(MyB.MyLayers(JJ).LayerIndx).gd / K_
                    MyW.SpLI(I).e50(MyN) = MySoils(MyB.MyLayers(JJ).LayerIndx).e50 / 100.0
                    ' With K_ = 1 and ConvLD = 12, L_ is 144, so a kReese of 25 becomes 3600.
                    MyW.SpLI(I).k(MyN) = (MySoils(MyB.MyLayers(JJ).LayerIndx).kReese) / (K_) * L_
                    MyW.SpLI(I).OCR(0) = MyB.MyLayers(JJ).OCR

                    MyW.SpLI(I).Ko(MyN) = MyB.MyLayers(JJ).Ko

                    ' fDM7 holds one value per spring rather than one per stage, so each stage's
                    ' call overwrites it.
                    MyW.SpLI(I).fDM7 = MySoils(MyB.MyLayers(JJ).LayerIndx).f
                    MyW.SpLI(I).Kx(MyN) = MySoils(MyB.MyLayers(JJ).LayerIndx).Kz

                Next

        End Select
    End Sub

End Module
