Imports VALRANO.MODsoils
Imports VALRANO.MOD_WallTemplate
Imports VALRANO.MOD_StageClass
Imports VALRANO.MOD_SoilCodes
Imports VALRANO.MOD_BoringClass

Partial Module MOD_DeepCalculator

    ''' <summary>
    ''' Results are written into MyW at stage slot MyN for nodes 0 to MyW.Nd. Material values come
    ''' from MySoils, indexed through each boring layer's LayerIndx, and MyB.MyLayers is read from
    ''' index 1, so layers are 1-based. Factored friction reads its base angle from the separate
    ''' Soils array, while the unfactored branch reads MySoils.
    ''' </summary>
    Public Sub SetRightSideSprings(ByRef MyB As Boring, ByRef MyN As Integer, ByRef MyW As WallResults, ByRef MySoils() As Soil, ByRef MyST As List(Of Stage), ByRef UserSoilCode1 As General_SoilCode, ByRef DS As DesignSection, ByRef Soils() As Soil)
        Dim nLayers As Integer = MyB.Nlayers
        Dim bIndex As Integer = 1
        Dim i As Integer
        Dim MC As Double
        Dim McSu As Double
        Dim mcFr As Double
        Dim FR As Double
        Dim C As Double

        ' Dividing by ConvertC multiplies by ProjectInfo.ConvC. Stiffness k is therefore scaled by
        ' ConvC times ConvLD squared. For example, ConvC = 2 and ConvLD = 3 turn kReese = 10 into
        ' 180.
        Dim ConvertC As Double = 1 / DS.ProjectInfo.ConvC
        Dim ConvertK As Double = DS.ProjectInfo.ConvLD ^ 2

        ' One layer gives every node the same material. More than one layer needs an elevation
        ' search per node. Zero or a negative count matches Case Else and leaves the springs
        ' untouched.
        Select Case nLayers
            Case 1
                Try
                    For i = 0 To MyW.Nd
                        MyW.SpRI(i).SoilIndex(MyN) = MyB.MyLayers(bIndex).LayerIndx
                        MyW.SpRJ(i).SoilIndex(MyN) = MyB.MyLayers(bIndex).LayerIndx
                        MyW.SpRI(i).LayerIndex(MyN) = 1
                        MyW.SpRJ(i).LayerIndex(MyN) = 1
                        ' Only soil type 1 keeps its IsUndrained flag. Every other type starts as
                        ' drained.
                        If MySoils(MyB.MyLayers(bIndex).LayerIndx).SoilType <> 1 Then
                            MyW.SpRI(i).InitialUndrained(MyN) = False
                            MyW.SpRJ(i).InitialUndrained(MyN) = False
                        Else
                            MyW.SpRI(i).InitialUndrained(MyN) = MySoils(MyB.MyLayers(bIndex).LayerIndx).IsUndrained
                            MyW.SpRJ(i).InitialUndrained(MyN) = MySoils(MyB.MyLayers(bIndex).LayerIndx).IsUndrained
                        End If

                        ' The factors reset to 1 for each node, so a node with no soil code keeps
                        ' unfactored strengths.
                        MC = 1
                        mcFr = 1
                        McSu = 1

                        C = MySoils(MyB.MyLayers(bIndex).LayerIndx).C / ConvertC
                        ' Friction is reduced as atan(tan(phi)/mcFr). For example, phi = 30° with
                        ' mcFr = 1.25 gives tan 30° = 0.577, then 0.462, then about 24.8° (0.433
                        ' rad). The global SoilCodes table is used only when the stage uses a
                        ' code, the soil takes part in variation, and multiple codes are off. The
                        ' next branch takes case 0 of UserSoilCode1 instead.
                        If MyST(MyN).SoilCode_Use And MySoils(MyB.MyLayers(bIndex).LayerIndx).UseInVariation And Not MyST(MyN).UseMultipleCodes Then
                            McSu = SoilCodes(MyST(MyN).SoilCode_Index).S(MyST(MyN).SoilCode_Case).F_Su
                            MC = SoilCodes(MyST(MyN).SoilCode_Index).S(MyST(MyN).SoilCode_Case).F_C
                            mcFr = SoilCodes(MyST(MyN).SoilCode_Index).S(MyST(MyN).SoilCode_Case).F_Fr
                            FR = Math.Atan(Math.Tan(Soils(MyB.MyLayers(bIndex).LayerIndx).FR * Math.PI / 180) / mcFr)
                        ElseIf MySoils(MyB.MyLayers(bIndex).LayerIndx).UseInVariation And MyST(MyN).UseMultipleCodes Then
                            McSu = UserSoilCode1.S(0).F_Su
                            MC = UserSoilCode1.S(0).F_C
                            mcFr = UserSoilCode1.S(0).F_Fr
                            FR = Math.Atan(Math.Tan(Soils(MyB.MyLayers(bIndex).LayerIndx).FR * Math.PI / 180) / mcFr)
                        Else
                            ' With no factoring, friction is only converted from degrees to
                            ' radians, and C keeps just the unit conversion.
                            FR = MySoils(MyB.MyLayers(bIndex).LayerIndx).FR * Math.PI / 180
                            C = MySoils(MyB.MyLayers(bIndex).LayerIndx).C / ConvertC

                        End If


                        ' For soil type 1, UndrainedAnalysis chooses the strength model. Mode 0
                        ' divides cohesion by MC and keeps friction. Mode 1 sets friction to zero
                        ' and uses Su/McSu as cohesion. Any value other than 0 to 3 leaves FR and
                        ' C as set above.
                        If MySoils(MyB.MyLayers(bIndex).LayerIndx).SoilType = 1 Then
                            MyW.SpRI(i).SoilType(MyN) = 1
                            MyW.SpRJ(i).SoilType(MyN) = 1
                            Select Case MyST(MyN).UndrainedAnalysis
                                Case 0
                                    C = C / MC
                                Case 1
                                    FR = 0
                                    C = MySoils(MyB.MyLayers(bIndex).LayerIndx).Su / (ConvertC * McSu)
                                ' Mode 2 switches to undrained strength only for soils flagged
                                ' IsUndrained. Otherwise FR and C from the factoring step stay as
                                ' they are.
                                Case 2
                                    If MySoils(MyB.MyLayers(bIndex).LayerIndx).IsUndrained = True Then
                                        C = MySoils(MyB.MyLayers(bIndex).LayerIndx).Su / (ConvertC * McSu)
                                        FR = 0
                                    End If
                                ' Mode 3 keeps a friction angle, taken from FRu and reduced by
                                ' McSu instead of mcFr, and adds Su/McSu as cohesion.
                                Case 3
                                    FR = Math.Atan(Math.Tan(Soils(MyB.MyLayers(bIndex).LayerIndx).FRu * Math.PI / 180) / McSu)
                                    C = MySoils(MyB.MyLayers(bIndex).LayerIndx).Su / (McSu * ConvertC)

                            End Select
                        Else
                            ' Every soil type other than 1 divides cohesion by MC. With no code,
                            ' MC = 1, so C is unchanged.
                            C = C / MC

                        End If

                        ' Soil type 5 with a rock strength model hands the soil, the right-side
                        ' vertical stress for this node and stage, McSu, FR and C to
                        ' HoekBrownConverter. FR and C are stored right after this call.
                        If MySoils(MyB.MyLayers(bIndex).LayerIndx).SoilType = 5 Then
                            If MySoils(MyB.MyLayers(bIndex).LayerIndx).RockStrengthModel > 0 Then

                                HoekBrownConverter.SetFrictionAndCohesion(MySoils(MyB.MyLayers(bIndex).LayerIndx), MyW.SvR(i, MyN), McSu, FR, C)

                            End If

                        End If

                        MyW.SpRI(i).SoilIndex(MyN) = MyB.MyLayers(bIndex).LayerIndx

                        MyW.SpRJ(i).Fr(MyN) = FR
                        MyW.SpRJ(i).C(MyN) = C

                        MyW.SpRI(i).Fr(MyN) = FR
                        MyW.SpRI(i).C(MyN) = C


                        MyW.SpRI(i).Bond(MyN) = MySoils(MyB.MyLayers(bIndex).LayerIndx).BondConcreteWalls
                        MyW.SpRJ(i).Bond(MyN) = MySoils(MyB.MyLayers(bIndex).LayerIndx).BondConcreteWalls

                        MyW.SpRI(i).gT(MyN) = MySoils(MyB.MyLayers(bIndex).LayerIndx).gt / ConvertC
                        MyW.SpRI(i).gD(MyN) = MySoils(MyB.MyLayers(bIndex).LayerIndx).gd / ConvertC
                        ' e50 is divided by 100 before storing, so an input of 1 is stored as
                        ' 0.01.
                        MyW.SpRI(i).e50(MyN) = MySoils(MyB.MyLayers(bIndex).LayerIndx).e50 / 100

                        MyW.SpRI(i).k(MyN) = MySoils(MyB.MyLayers(bIndex).LayerIndx).kReese / ConvertC * ConvertK
                        ' OCR is written to slot 0, not MyN, so every stage's call writes the same
                        ' entry. Ko is stored per stage.
                        MyW.SpRI(i).OCR(0) = MyB.MyLayers(bIndex).OCR
                        MyW.SpRI(i).Ko(MyN) = MyB.MyLayers(bIndex).Ko

                        MyW.SpRJ(i).SoilIndex(MyN) = MyB.MyLayers(bIndex).LayerIndx

                        MyW.SpRJ(i).gT(MyN) = MyW.SpRI(i).gT(MyN)
                        MyW.SpRJ(i).gD(MyN) = MyW.SpRI(i).gD(MyN)
                        MyW.SpRJ(i).e50(MyN) = MyW.SpRI(i).e50(MyN)
                        MyW.SpRJ(i).k(MyN) = MyW.SpRI(i).k(MyN)
                        MyW.SpRJ(i).OCR(0) = MyB.MyLayers(bIndex).OCR
                        MyW.SpRJ(i).Ko(MyN) = MyW.SpRI(i).Ko(MyN)

                        MyW.SpRI(i).Kx(MyN) = MySoils(MyB.MyLayers(bIndex).LayerIndx).Kz
                        MyW.SpRJ(i).Kx(MyN) = MySoils(MyB.MyLayers(bIndex).LayerIndx).Kz

                        MyW.SpRI(i).SoilIndex(MyN) = MyB.MyLayers(bIndex).LayerIndx
                        ' The Poisson ratio arrays are indexed only by node, so the last stage
                        ' processed sets them.
                        MyW.nPoissonI(i) = MySoils(MyB.MyLayers(bIndex).LayerIndx).V
                        MyW.nPoissonJ(i) = MySoils(MyB.MyLayers(bIndex).LayerIndx).V

                        MyW.SpRI(i).fDM7 = MySoils(MyB.MyLayers(bIndex).LayerIndx).F
                        MyW.SpRJ(i).fDM7 = MySoils(MyB.MyLayers(bIndex).LayerIndx).F
                    Next
                Catch ex As Exception
                    ' Any exception in the single-layer pass is shown in a message box, and the
                    ' remaining nodes are not processed. The multi-layer passes have no such
                    ' handler.
                    MsgBox(ex.ToString, , lstr(5281))
                End Try

            Case Is > 1
                ' The J springs are filled in their own pass. bIndex carries over from node to
                ' node and only moves down, so node elevations are expected to fall as i
                ' increases.
                bIndex = 1
                For i = 0 To MyW.Nd
                    'first set J side springs
                    If bIndex + 1 <= nLayers Then
                        'see if I should move down a layer 
                        If MyW.EL(i) < MyB.MyLayers(bIndex).EL And MyW.EL(i) > MyB.MyLayers(bIndex + 1).EL Then
                            bIndex = bIndex
                        End If
                        ' The <= test moves a node lying exactly on a layer top into the lower
                        ' layer. For example, with layer 1 top at EL 10 and layer 2 top at EL 5, a
                        ' node at EL 5 gets layer 2 on the J side.
                        Do While bIndex + 1 <= nLayers AndAlso MyW.EL(i) <= MyB.MyLayers(bIndex + 1).EL
                            bIndex = bIndex + 1
                        Loop
                    End If
                    ' This keeps bIndex a valid 1-based layer index before MyLayers is read.
                    bIndex = Math.Min(bIndex, nLayers)

                    If MySoils(MyB.MyLayers(bIndex).LayerIndx).SoilType = 1 Then
                        MyW.SpRJ(i).InitialUndrained(MyN) = MySoils(MyB.MyLayers(bIndex).LayerIndx).IsUndrained
                    Else

                    End If

                    MyW.SpRJ(i).SoilIndex(MyN) = MyB.MyLayers(bIndex).LayerIndx
                    MyW.SpRJ(i).LayerIndex(MyN) = bIndex

                    MC = 1
                    mcFr = 1
                    McSu = 1
                    C = MySoils(MyB.MyLayers(bIndex).LayerIndx).C / ConvertC
                    If MyST(MyN).SoilCode_Use And MySoils(MyB.MyLayers(bIndex).LayerIndx).UseInVariation And Not MyST(MyN).UseMultipleCodes Then
                        McSu = SoilCodes(MyST(MyN).SoilCode_Index).S(MyST(MyN).SoilCode_Case).F_Su
                        MC = SoilCodes(MyST(MyN).SoilCode_Index).S(MyST(MyN).SoilCode_Case).F_C
                        mcFr = SoilCodes(MyST(MyN).SoilCode_Index).S(MyST(MyN).SoilCode_Case).F_Fr
                        FR = Math.Atan(Math.Tan(Soils(MyB.MyLayers(bIndex).LayerIndx).FR * Math.PI / 180) / mcFr)


                    ElseIf MySoils(MyB.MyLayers(bIndex).LayerIndx).UseInVariation And MyST(MyN).UseMultipleCodes Then
                        McSu = UserSoilCode1.S(0).F_Su
                        MC = UserSoilCode1.S(0).F_C
                        mcFr = UserSoilCode1.S(0).F_Fr
                        FR = Math.Atan(Math.Tan(Soils(MyB.MyLayers(bIndex).LayerIndx).FR * Math.PI / 180) / mcFr)
                    Else
                        FR = MySoils(MyB.MyLayers(bIndex).LayerIndx).FR * Math.PI / 180
                        C = MySoils(MyB.MyLayers(bIndex).LayerIndx).C / ConvertC

                    End If

                    If MySoils(MyB.MyLayers(bIndex).LayerIndx).SoilType = 1 Then
                        MyW.SpRJ(i).SoilType(MyN) = 1
                        Select Case MyST(MyN).UndrainedAnalysis
                            Case 0
                                C = C / MC
                            Case 1
                                FR = 0
                                C = MySoils(MyB.MyLayers(bIndex).LayerIndx).Su / (McSu * ConvertC)
                            Case 2
                                If MySoils(MyB.MyLayers(bIndex).LayerIndx).IsUndrained = True Then
                                    C = MySoils(MyB.MyLayers(bIndex).LayerIndx).Su / (McSu * ConvertC)
                                    FR = 0
                                End If
                            Case 3
                                FR = Math.Atan(Math.Tan(Soils(MyB.MyLayers(bIndex).LayerIndx).FRu * Math.PI / 180) / McSu)
                                C = MySoils(MyB.MyLayers(bIndex).LayerIndx).Su / (McSu * ConvertC)

                        End Select
                    Else
                        C = C / MC

                    End If
                    If MySoils(MyB.MyLayers(bIndex).LayerIndx).SoilType = 5 Then
                        If MySoils(MyB.MyLayers(bIndex).LayerIndx).RockStrengthModel > 0 Then
                            HoekBrownConverter.SetFrictionAndCohesion(MySoils(MyB.MyLayers(bIndex).LayerIndx), MyW.SvR(i, MyN), McSu, FR, C)
                        End If

                    End If

                    MyW.SpRJ(i).Fr(MyN) = FR
                    MyW.SpRJ(i).C(MyN) = C


                    MyW.SpRJ(i).Bond(MyN) = MySoils(MyB.MyLayers(bIndex).LayerIndx).BondConcreteWalls
                    MyW.SpRJ(i).SoilIndex(MyN) = MyB.MyLayers(bIndex).LayerIndx
                    MyW.SpRJ(i).gT(MyN) = MySoils(MyB.MyLayers(bIndex).LayerIndx).gt / ConvertC
                    MyW.SpRJ(i).gD(MyN) = MySoils(MyB.MyLayers(bIndex).LayerIndx).gd / ConvertC
                    MyW.SpRJ(i).e50(MyN) = MySoils(MyB.MyLayers(bIndex).LayerIndx).e50 / 100


                    MyW.SpRJ(i).k(MyN) = MySoils(MyB.MyLayers(bIndex).LayerIndx).kReese / ConvertC * ConvertK
                    MyW.SpRJ(i).OCR(0) = MyB.MyLayers(bIndex).OCR
                    MyW.SpRJ(i).Ko(MyN) = MyB.MyLayers(bIndex).Ko

                    MyW.SpRJ(i).fDM7 = MySoils(MyB.MyLayers(bIndex).LayerIndx).F

                    MyW.SpRJ(i).Kx(MyN) = MySoils(MyB.MyLayers(bIndex).LayerIndx).Kz

                    MyW.nPoissonJ(i) = MySoils(MyB.MyLayers(bIndex).LayerIndx).V

                Next

                bIndex = 1
                For i = 0 To MyW.Nd
                    If bIndex + 1 <= nLayers Then
                        'see if I should move down a layer 
                        If MyW.EL(i) < MyB.MyLayers(bIndex).EL And MyW.EL(i) >= MyB.MyLayers(bIndex + 1).EL Then
                            bIndex = bIndex

                        End If
                        Do While bIndex + 1 <= nLayers AndAlso MyW.EL(i) < MyB.MyLayers(bIndex + 1).EL
                            bIndex = bIndex + 1
                        Loop
                    End If
                    bIndex = Math.Min(bIndex, nLayers)
                    MyW.SpRI(i).SoilIndex(MyN) = MyB.MyLayers(bIndex).LayerIndx
                    MyW.SpRI(i).LayerIndex(MyN) = bIndex
                    If MySoils(MyB.MyLayers(bIndex).LayerIndx).SoilType <> 1 Then
                        MyW.SpRI(i).InitialUndrained(MyN) = False
                    Else
                        MyW.SpRI(i).InitialUndrained(MyN) = MySoils(MyB.MyLayers(bIndex).LayerIndx).IsUndrained
                    End If

                    MC = 1
                    mcFr = 1
                    McSu = 1
                    C = MySoils(MyB.MyLayers(bIndex).LayerIndx).C / ConvertC
                    If MyST(MyN).SoilCode_Use And MySoils(MyB.MyLayers(bIndex).LayerIndx).UseInVariation And Not MyST(MyN).UseMultipleCodes Then
                        McSu = SoilCodes(MyST(MyN).SoilCode_Index).S(MyST(MyN).SoilCode_Case).F_Su
                        MC = SoilCodes(MyST(MyN).SoilCode_Index).S(MyST(MyN).SoilCode_Case).F_C
                        mcFr = SoilCodes(MyST(MyN).SoilCode_Index).S(MyST(MyN).SoilCode_Case).F_Fr
                        FR = Math.Atan(Math.Tan(Soils(MyB.MyLayers(bIndex).LayerIndx).FR * Math.PI / 180) / mcFr)


                    ElseIf MySoils(MyB.MyLayers(bIndex).LayerIndx).UseInVariation And MyST(MyN).UseMultipleCodes Then
                        McSu = UserSoilCode1.S(0).F_Su
                        MC = UserSoilCode1.S(0).F_C
                        mcFr = UserSoilCode1.S(0).F_Fr
                        FR = Math.Atan(Math.Tan(Soils(MyB.MyLayers(bIndex).LayerIndx).FR * Math.PI / 180) / mcFr)
                    Else
                        FR = MySoils(MyB.MyLayers(bIndex).LayerIndx).FR * Math.PI / 180
                        C = MySoils(MyB.MyLayers(bIndex).LayerIndx).C / ConvertC

                    End If

                    If MySoils(MyB.MyLayers(bIndex).LayerIndx).SoilType = 1 Then
                        MyW.SpRI(i).SoilType(MyN) = 1

                        Select Case MyST(MyN).UndrainedAnalysis
                            Case 0
                                C = C / MC
                            Case 1
                                FR = 0
                                C = MySoils(MyB.MyLayers(bIndex).LayerIndx).Su / (ConvertC * McSu)
                            Case 2
                                If MySoils(MyB.MyLayers(bIndex).LayerIndx).IsUndrained = True Then
                                    C = MySoils(MyB.MyLayers(bIndex).LayerIndx).Su / (ConvertC * McSu)
                                    FR = 0
                                End If
                            Case 3
                                FR = Math.Atan(Math.Tan(Soils(MyB.MyLayers(bIndex).LayerIndx).FRu * Math.PI / 180) / McSu)
                                C = MySoils(MyB.MyLayers(bIndex).LayerIndx).Su / (McSu * ConvertC)

                        End Select
                    Else
                        C = C / MC

                    End If

                    If MySoils(MyB.MyLayers(bIndex).LayerIndx).SoilType = 5 Then
                        If MySoils(MyB.MyLayers(bIndex).LayerIndx).RockStrengthModel > 0 Then

                            HoekBrownConverter.SetFrictionAndCohesion(MySoils(MyB.MyLayers(bIndex).LayerIndx), MyW.SvR(i, MyN), McSu, FR, C)

                        End If

                    End If


                    MyW.SpRI(i).Fr(MyN) = FR
                    MyW.SpRI(i).C(MyN) = C

                    MyW.SpRI(i).Bond(MyN) = MySoils(MyB.MyLayers(bIndex).LayerIndx).BondConcreteWalls
                    MyW.SpRI(i).SoilIndex(MyN) = MyB.MyLayers(bIndex).LayerIndx

                    MyW.SpRI(i).gT(MyN) = MySoils(MyB.MyLayers(bIndex).LayerIndx).gt / ConvertC
                    MyW.SpRI(i).gD(MyN) = MySoils(MyB.MyLayers(bIndex).LayerIndx).gd / ConvertC
                    MyW.SpRI(i).e50(MyN) = MySoils(MyB.MyLayers(bIndex).LayerIndx).e50 / 100
                    MyW.SpRI(i).k(MyN) = MySoils(MyB.MyLayers(bIndex).LayerIndx).kReese / ConvertC * ConvertK
                    MyW.SpRI(i).OCR(0) = MyB.MyLayers(bIndex).OCR
                    MyW.SpRI(i).Ko(MyN) = MyB.MyLayers(bIndex).Ko
                    MyW.SpRI(i).fDM7 = MySoils(MyB.MyLayers(bIndex).LayerIndx).F

                    MyW.SpRI(i).Kx(MyN) = MySoils(MyB.MyLayers(bIndex).LayerIndx).Kz
                    MyW.nPoissonI(i) = MySoils(MyB.MyLayers(bIndex).LayerIndx).V


                Next
            Case Else

        End Select


    End Sub
    Public Sub SetUp_SoilSpringStrengthsSPT_DS(ByRef MyW As WallResults, ByRef SL_EQ As Soil_Equations, ByRef IsRad As Boolean, ByRef MyI As ProjectInformation, ByRef DS As DesignSection, ByRef UserSoilCode1 As General_SoilCode, ByRef MySPT As List(Of SPT_Record))
        ' Missing or empty SPT data, a negative index or missing equations all leave the springs
        ' untouched.
        If MySPT Is Nothing Then Exit Sub
        If MySPT.Count = 0 Then Exit Sub
        If DS.SPTindex < 0 Then Exit Sub
        If SL_EQ Is Nothing Then Exit Sub
        ' An index past the end is clamped to the last record, and the clamped value is written
        ' back into DS. For example, index 5 with 3 records becomes 2.
        DS.SPTindex = Math.Min(DS.SPTindex, MySPT.Count - 1)
        SetUp_SoilSpringStrengthsSPT_DS(MyW, SL_EQ, IsRad, MyI, DS, UserSoilCode1, MySPT(DS.SPTindex))

    End Sub

    Public Sub SetUp_SoilSpringStrengthsSPT_DS(ByRef MyW As WallResults, ByRef SL_EQ As Soil_Equations, ByRef IsRad As Boolean, ByRef MyI As ProjectInformation, ByRef DS As DesignSection, ByRef UserSoilCode1 As General_SoilCode, ByRef MySPT As SPT_Record)
        ' A single-case code object is reused for every stage. Return_TempUserCode refills it
        ' before each call.
        Dim tempUserCode As New General_SoilCode With {.S = New SoilCodeCase(0) {}}
        ' Only the first staging entry's UseMultipleCodes flag decides, for all stages, whether
        ' the shared UserSoilCode1 or a per-stage temporary code is passed on.
        If DS.Staging(0).S(0).UseMultipleCodes Then
            ' The loop includes GetNumberOfStages itself as a stage index.
            For i = 0 To DS.GetNumberOfStages
                SetUp_SoilSpringStrengthsSPT(MyW, MySPT, SL_EQ, IsRad, MyI, UserSoilCode1, i)
            Next
        Else
            For i = 0 To DS.GetNumberOfStages
                DS.Return_TempUserCode(i, 0, tempUserCode)
                SetUp_SoilSpringStrengthsSPT(MyW, MySPT, SL_EQ, IsRad, MyI, tempUserCode, i)
            Next
        End If

    End Sub
    Public Sub SetUp_SoilSpringStrengthsCPT_DS(ByRef MyW As WallResults, ByRef SL_EQ As Soil_Equations, ByRef IsRad As Boolean, ByRef MyI As ProjectInformation, ByRef DS As DesignSection, ByRef UserSoilCode1 As General_SoilCode, ByRef MyCPT As List(Of CPTlog), ByRef MySoils() As Soil, ByRef Borings As List(Of Boring))
        If MyCPT Is Nothing Then Exit Sub
        If DS.CPTindex < 0 Then Exit Sub
        If SL_EQ Is Nothing Then Exit Sub
        If SL_EQ.CPT_AnalysisMode = Soil_Equations.CPTequationsMode.None Then Exit Sub
        ' There is no empty-list check here. With zero logs the index clamps to -1, and
        ' Setup_SoilSpringStrengthsCPT then skips on its CPTindex >= 0 test.
        DS.CPTindex = Math.Min(DS.CPTindex, MyCPT.Count - 1)

        SetUp_SoilSpringStrengthsCPT_DS2(MyW, SL_EQ, IsRad, MyI, DS, UserSoilCode1, MyCPT, MySoils, Borings)

    End Sub
    Public Sub SetUp_SoilSpringStrengthsCPT_DS2(ByRef MyW As WallResults, ByRef SL_EQ As Soil_Equations, ByRef IsRad As Boolean, ByRef MyI As ProjectInformation, ByRef DS As DesignSection, ByRef UserSoilCode1 As General_SoilCode, ByRef MyCPT As List(Of CPTlog), ByRef MySoils() As Soil, ByRef Borings As List(Of Boring))

        Dim tempUserCode As New General_SoilCode With {.S = New SoilCodeCase(0) {}}

        ' Besides the code choice, each stage i also receives its own Stage object from the first
        ' staging entry.
        If DS.Staging(0).S(0).UseMultipleCodes Then
            For i = 0 To DS.GetNumberOfStages
                Setup_SoilSpringStrengthsCPT(MyW, SL_EQ, IsRad, MyI, DS, UserSoilCode1, MyCPT, i, MySoils, DS.Staging(0).S(i), Borings)
            Next

        Else
            For i = 0 To DS.GetNumberOfStages
                DS.Return_TempUserCode(i, 0, tempUserCode)
                Setup_SoilSpringStrengthsCPT(MyW, SL_EQ, IsRad, MyI, DS, tempUserCode, MyCPT, i, MySoils, DS.Staging(0).S(i), Borings)

            Next

        End If

    End Sub
    Public Sub SetUp_SoilSpringStrengthsSPT(ByRef MyW As WallResults, ByRef MySPT As SPT_Record, ByRef SL_EQ As Soil_Equations, ByRef IsRad As Boolean, ByRef MyI As ProjectInformation, ByRef tempUserCode As General_SoilCode, ByRef MyN As Integer)
        For i = 0 To MyW.EL.GetUpperBound(0)
            If MyW.SpLI(i).IsActive(MyN) = True Then
                ' Each spring gets its own side's vertical stress twice: slot 0 as the reference
                ' stress and slot MyN as the current stage stress.
                Setup_SoilSpringStrengthSPT(MyW.EL(i), MyW.SpLI(i), MySPT, MyN, SL_EQ, tempUserCode, MyW.SvL(i, 0), IsRad, MyI, MyW.SvL(i, MyN))
            End If
            If MyW.SpLJ(i).IsActive(MyN) = True Then
                Setup_SoilSpringStrengthSPT(MyW.EL(i), MyW.SpLJ(i), MySPT, MyN, SL_EQ, tempUserCode, MyW.SvL(i, 0), IsRad, MyI, MyW.SvL(i, MyN))

            End If
            If MyW.SpRI(i).IsActive(MyN) = True Then
                Setup_SoilSpringStrengthSPT(MyW.EL(i), MyW.SpRI(i), MySPT, MyN, SL_EQ, tempUserCode, MyW.SvR(i, 0), IsRad, MyI, MyW.SvR(i, MyN))
            End If
            If MyW.SpRJ(i).IsActive(MyN) = True Then
                Setup_SoilSpringStrengthSPT(MyW.EL(i), MyW.SpRJ(i), MySPT, MyN, SL_EQ, tempUserCode, MyW.SvR(i, 0), IsRad, MyI, MyW.SvR(i, MyN))

            End If
        Next

    End Sub
    Public Sub Setup_SoilSpringStrengthSPT(ByRef MyEL As Double, ByRef MySP As SoilSpring, ByRef MySPT As SPT_Record, ByRef MyN As Integer, ByRef SL_EQ As Soil_Equations, ByRef tempUserCode As General_SoilCode, ByRef MySVE As Double, ByRef IsRAD As Boolean, ByRef MyI As ProjectInformation, ByRef MySVEcurrent As Double)
        Dim tempSoil As Soil
        Dim FR As Double
        Dim C As Double
        Dim OCR As Double
        Dim X As MyXML_Result
        Dim TopEL As Double

        ' TopEL is the depth of the node below the SPT record's top. For example, a record top at
        ' 100 and a node at 92 give 8.
        TopEL = MySPT.TopEL - MyEL
        ' A friction equation number above zero replaces the spring's stored friction with the SPT
        ' estimate at that depth. The temporary soil carries only the spring's type and current
        ' friction.
        If SL_EQ.SoilFrictionSPT_Equation > 0 Then
            tempSoil = New Soil
            tempSoil.SoilType = MySP.SoilType(MyN)
            tempSoil.FR = MySP.Fr(MyN)

            X = New MyXML_Result
            MySP.Fr(MyN) = MySPT.SetFrictionAtElevation(TopEL, tempSoil, MySVE, tempUserCode, SL_EQ.SoilFrictionSPT_Equation, IsRAD, MyI, X, FR, C, OCR)
        End If


        ' This step comes after the friction update, so a clay spring reaches it only if its
        ' friction is still zero. The undrained modes of SetRightSideSprings leave friction at
        ' zero.
        If SL_EQ.EstimateSu_FromSPT Then
            If MySP.SoilType(MyN) = 1 Then
                If MySP.Fr(MyN) = 0 Then
                    tempSoil = New Soil
                    tempSoil.SoilType = MySP.SoilType(MyN)
                    tempSoil.FR = MySP.Fr(MyN)
                    tempSoil.C = MySP.C(MyN)

                    X = New MyXML_Result
                    MySP.C(MyN) = MySPT.SetUndrainedStrengthAtElevation(TopEL, tempSoil, MySVE, tempUserCode, X, MyI)
                End If

            End If

        End If
        ' OCR is estimated only for soil types 0, 2 and 3. Both the reference and current vertical
        ' stresses go into SetOCRatElevation.
        If SL_EQ.EstimateKoOCR_FromSPT Then

            If MySP.SoilType(MyN) = 0 Or MySP.SoilType(MyN) = 3 Or MySP.SoilType(MyN) = 2 Then
                tempSoil = New Soil
                tempSoil.SoilType = MySP.SoilType(MyN)
                tempSoil.FR = MySP.Fr(MyN)
                tempSoil.C = MySP.C(MyN)
                tempSoil.OCR = MySP.OCR(MyN)

                X = New MyXML_Result
                Dim fR2 As Double
                MySP.OCR(MyN) = MySPT.SetOCRatElevation(TopEL, tempSoil, MySVE, fR2, MySVEcurrent, MyI)
                ' Ko is recomputed from the new per-stage OCR and the friction held on the
                ' temporary soil, so it follows any SPT friction update made above.
                MySP.Ko(MyN) = Ko_MayneKullhawy_1982_Sands(MySP.OCR(MyN), tempSoil.FR, True)
            End If
        End If

    End Sub
    Public Sub Setup_SoilSpringStrengthsCPT(ByRef MyW As WallResults, ByRef SL_EQ As Soil_Equations, ByRef IsRad As Boolean, ByRef MyI As ProjectInformation, ByRef DS As DesignSection, ByRef UserSoilCode1 As General_SoilCode, ByRef MyCPT As List(Of CPTlog), ByRef MyN As Integer, ByRef MySoils() As Soil, ByRef MyST As Stage, ByRef Borings As List(Of Boring))
        ' TopBoringEL stays -1 if any check fails, but in that case the base routine is not called
        ' at all.
        Dim TopBoringEL As Double = -1

        If DS.CPTindex >= 0 Then
            If MyCPT IsNot Nothing Then
                If DS.CPTindex <= MyCPT.Count - 1 Then
                    ' The reference elevation is the top of the design section's boring, its
                    ' 1-based first layer, and it is passed to SetUp_SoilSpringStrengthsCPTbase
                    ' with the selected CPT log.
                    TopBoringEL = Borings(DS.BoringIndex).MyLayers(1).EL
                    SetUp_SoilSpringStrengthsCPTbase(MyW, MyCPT(DS.CPTindex), SL_EQ, IsRad, MyI, UserSoilCode1, MyN, TopBoringEL, MySoils, MyST)

                End If
            End If

        End If
    End Sub

End Module
