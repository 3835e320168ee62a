' Computes water pressures, wave pressures and vertical stresses for each construction stage of a
' wall, then activates its springs. It also handles the interaction between two stepped walls. The
' all-stages routine sets up the soil springs first, runs the single-stage routine for each stage
' index, and refreshes clay strengths only after every stage has its stresses. For stepped walls,
' SteppedWalls_ImpactFactor finds which wall is lower and returns a factor that falls as the walls
' move apart. The two SetImpactStresses_MyWToW2 overloads integrate one wall's spring values into
' a force and turn it into a triangular pressure: one adds that pressure to the other wall's
' springs, the other returns it as elevations and a peak value.
Imports VALRANO.MOD_ConstantsAndEnums
Imports VALRANO.MODsoils
Imports GeometryLibNet
Partial Module MOD_DeepCalculator

    Partial Public Class DeepCalculator


        ''' <summary>
        ''' Spring setup has to come before the stage loop because each stage pass ends by
        ''' activating springs and writing vertical stresses onto them.
        ''' </summary>
        Public Shared Sub CalculateLEM_WaterPressuresAndVerticalStressesAllStages(ByRef MyW As WallResults, ByRef DS As DesignSection, ByRef MyST As List(Of Stage), ByRef MyGWT As GroundWater, ByRef MyB As Boring, ByRef MySoils() As Soil, ByRef tempUserCode As General_SoilCode, ByRef UseCustomLineMode As Boolean, ByRef Windex As Integer, ByRef MyI As ProjectInformation, ByRef Winst As WallInstance, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep)
            'first calculate resisting soil springs (both sides 
            Call SetUp_SoilSpringStandardProperties(MyB, MyW, MyST, MyGWT, MySoils, DS, True, Windex, UseCustomLineMode, Winst, MyScratch, P3)

            'Calculate water pressure and Vertical Stresses
            For N0 As Integer = 0 To DS.GetNumberOfStages()
                ' The loop bound is inclusive, so stages 0 through GetNumberOfStages() are
                ' processed and MyST must hold one more entry than that number.
                Call CalculateLEM_WaterPressuresAndVerticalStresses(N0, MyW, DS, MyST(N0), MyGWT, MyB, MySoils, tempUserCode, UseCustomLineMode, Windex, MyI, Winst, MyScratch, P3)

            Next

            'update Su Values
            Dim N1 As Integer = 0

            ' N1 is a local set to 0 and passed by reference. DS.UpdateSuAtEveryStage decides
            ' whether Su is refreshed at every stage.
            Call SetUp_SuSVE_ClayStrengthsAllStages(N1, MyW, MySoils, MyST, tempUserCode, DS.UpdateSuAtEveryStage, DS.ProjectInfo)

        End Sub

        ''' <summary>
        ''' Works on stage MyN only. Windex picks which wall of the design section the two-wall
        ''' water pass writes its results to.
        ''' </summary>
        Public Shared Sub CalculateLEM_WaterPressuresAndVerticalStresses(ByRef MyN As Integer, ByRef MyW As WallResults, ByRef DS As DesignSection, ByRef MyST As Stage, ByRef MyGWT As GroundWater, ByRef MyB As Boring, ByRef MySoils() As soil, ByRef tempUserCode As General_SoilCode, ByRef UseCustomLineMode As Boolean, ByRef Windex As Integer, ByRef MyI As ProjectInformation, ByRef MyWinst As WallInstance, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep)
            'Calculate water pressures
            If DS.UseRightWall = False Then
                Call Calculate_WaterPressures(MyN, MyW, MyST, MyST.Water, MyB, MyI, MySoils, tempUserCode, DS, UseCustomLineMode, MyWinst, True, MyScratch, P3)
            End If

            If DS.GetNumberOfWalls() > 0 Then
                ' Mode 3 solves both walls together, and only on the pass for wall index 0. For
                ' any other wall index in mode 3, this block computes nothing. Every other mode
                ' gets the single-wall calculation.
                If MyST.Water.Mode = 3 And Windex = 0 Then 'look for pass 
                    ' Both walls' stages and water definitions for the same stage MyN are passed,
                    ' so the two walls share one water solution.
                    Call Calculate_WaterPressures_2WALLS(MyN, DS.Staging(Windex).Wres, DS.Staging(0).S(MyN), DS.Staging(1).S(MyN), DS.Water(0, MyN), DS.Water(1, MyN), MyB, Windex, DS.ProjectInfo, MySoils, tempUserCode, DS, UseCustomLineMode, True, MyScratch, P3)
                    DS.Staging(Windex).S(MyN).FlowNetIsCalculated = DS.Staging(0).S(MyN).FlowNetIsCalculated
                ElseIf MyST.Water.Mode <> 3 Then
                    Call Calculate_WaterPressures(MyN, MyW, MyST, MyST.Water, MyB, MyI, MySoils, tempUserCode, DS, UseCustomLineMode, MyWinst, True, MyScratch, P3)
                End If
            End If


            'calcualte wave pressures
            MyST.WaveSettings.CalculateWavePressures(MyN, DS, Windex, MyST.MyXML, MyW, P3)


            'calculate vertical stresses
            Call Calculate_VerticalStresses_Soil(MyN, MyWinst, MyB, MyST, MyGWT, MyI.UnitSystem, MySoils, DS.ProjectInfo, DS, Windex, UseCustomLineMode, tempUserCode, True, MyST.MyXML, MyW, P3)
            Call Activate_Springs(MyN, MyW, MyST, DS, Windex, MyWinst)

            'assignsvTOsvLR
            Call SV_Springs(MyN, MyW)

        End Sub


        ''' <summary>
        ''' Returns 0 when either stage has no active wall, when the grades match no stepped
        ''' pattern, or when anything throws. Otherwise returns 1 - X/Xc clamped below at 0,
        ''' optionally scaled by the user factor. LoadRightB is set to True when the right wall is
        ''' lower and False when the left wall is lower; the early exits leave it unchanged. Report
        ''' text is appended to tempECHO and, if requested, to MyXML.
        ''' </summary>
        Public Shared Function SteppedWalls_ImpactFactor(ByRef MyN As Integer, ByRef W1 As WallInstance, ByRef W2 As WallInstance, ByRef STL As Stage, ByRef STR As Stage, ByRef LoadRightB As Boolean, ByRef tempECHO As String, ByRef MySpaceS As String, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation) As Double
            ' Exit Function before any assignment returns the Double default, 0.
            If Not STR.AnyWallIsActive Then
                Exit Function
            ElseIf Not STL.AnyWallIsActive Then
                Exit Function
            End If

            Try
                Dim D1, H1, D2, H2, X, F, L, R, ZmaxL, ZminL, ZmaxR, ZminR As Double

                Dim tiL As Integer = STL.SurfaceL.GetUpperBound(0)
                Dim tiR As Integer = STL.SurfaceR.GetUpperBound(0)
                Dim ti2 As Integer = STR.SurfaceL.GetUpperBound(0)


                'begin by chcecking stepped wall condition, so we know which is D1, H1, D2, H2                
                '______________0
                '               |
                '_______       0
                '      |
                '       0
                'check if left surface is lower
                ZmaxL = Math.Max(STL.SurfaceR(0).Y, STL.SurfaceL(STL.SurfaceL.GetUpperBound(0)).Y)
                ' For each stage, the two grades compared are the last point of the left surface
                ' and the first point of the right surface. H is the height between them and D is
                ' the depth from the lower grade to the active wall bottom. Example: grades 10 and
                ' 6 with the wall bottom at 1 give H = 4 and D = 5.
                ZminL = Math.Min(STL.SurfaceR(0).Y, STL.SurfaceL(STL.SurfaceL.GetUpperBound(0)).Y)
                H1 = ZmaxL - ZminL
                D1 = ZminL - STL.WallBottomActive

                'assume RIGHT IS LOWER
                ZmaxR = Math.Max(STR.SurfaceR(0).Y, STR.SurfaceL(STR.SurfaceL.GetUpperBound(0)).Y)
                ' The same quantities from the right wall's stage give H2 and D2, which assumes
                ' the right wall is the lower one until the checks below say otherwise.
                ZminR = Math.Min(STR.SurfaceR(0).Y, STR.SurfaceL(STR.SurfaceL.GetUpperBound(0)).Y)
                H2 = ZmaxR - ZminR
                D2 = ZminR - STR.WallBottomActive


                ' Four patterns are tested: the first two mean the left wall is lower and the last
                ' two mean the right wall is lower. In this first one, the left wall's left grade
                ' is at or below its right grade, and the far end of its right surface lies below
                ' the right wall's right-side grade.
                If STL.SurfaceL(tiL).Y <= STL.SurfaceR(0).Y And STL.SurfaceR(tiR).Y < STR.SurfaceR(0).Y Then
                    tempECHO &= MySpaceS & "* Stepped wall condition encountered, left wall is below right wall for stage " & MyN & vbCrLf
                    If OptRecordXML = True Then
                        Call MyXML.Add_SimpleText("Stepped wall condition encountered, left wall is below right wall.")
                    End If

                    'if left wall is lower then reorder Depths
                    Call SwapValues(H2, H1)
                    ' Swapping keeps index 2 for the lower wall and index 1 for the upper wall,
                    ' which is the order the Xc formula and the report lines expect.
                    Call SwapValues(D2, D1)
                    LoadRightB = False

                ElseIf STL.SurfaceL(tiL).Y < STL.SurfaceR(0).Y And STL.SurfaceR(tiR).Y = STR.SurfaceR(0).Y And STL.SurfaceL(tiL).Y < STL.SurfaceR(tiR).Y Then
                    tempECHO &= MySpaceS & "* Stepped wall condition encountered, left wall is below right wall for stage " & MyN & vbCrLf
                    If OptRecordXML = True Then
                        Call MyXML.Add_SimpleText("Stepped wall condition encountered, left wall is below right wall.")
                    End If

                    'if left wall is lower then reorder Depths
                    Call SwapValues(H2, H1)
                    Call SwapValues(D2, D1)
                    LoadRightB = False

                ElseIf STL.SurfaceL(tiL).Y > STL.SurfaceR(0).Y And STL.SurfaceR(tiR).Y >= STR.SurfaceR(0).Y Then
                    tempECHO &= MySpaceS & "* Stepped wall condition encountered, right wall is below left wall for stage " & MyN & vbCrLf
                    If OptRecordXML = True Then
                        Call MyXML.Add_SimpleText("Stepped wall condition encountered, right wall is below left wall.")
                    End If
                    ' No swap is needed here, because H2 and D2 were already taken from the right
                    ' wall's stage.
                    LoadRightB = True

                ElseIf STL.SurfaceR(tiR).Y > STR.SurfaceR(0).Y And STL.SurfaceL(tiL).Y = STL.SurfaceR(0).Y And STL.SurfaceR(0).Y > STR.SurfaceR(0).Y Then
                    tempECHO &= MySpaceS & "* Stepped wall condition encountered, right wall is below left wall for stage " & MyN & vbCrLf
                    If OptRecordXML = True Then
                        Call MyXML.Add_SimpleText("Stepped wall condition encountered, right wall is below left wall.")
                    End If
                    LoadRightB = True

                Else
                    ' Grades that match none of the patterns are not treated as stepped. The
                    ' function returns 0 and leaves LoadRightB untouched.
                    Exit Function

                End If

                ' X is measured horizontally from the first point of the left stage's right
                ' surface to the second wall's X coordinate.
                L = W2.X - STL.SurfaceR(0).X

                ' Example: H2 = 4, D2 = 3 and D1 = 2 give Xc = 0.6 x 7 + 1.7 x 2 = 7.6.
                F = (0.6 * (H2 + D2)) + (1.7 * D1)

                ' With X = 3.8 and Xc = 7.6 the factor is 1 - 0.5 = 0.5, and for X of 7.6 or more
                ' it is 0. Only the lower bound is clamped, so a negative X gives a factor above
                ' 1.
                SteppedWalls_ImpactFactor = Math.Max(1 - (L / F), 0)

                ' Values are rounded to three decimals only for display; the returned factor is
                ' not rounded. The echo lists X, H2, D2 and H1, while the XML block also records
                ' D1.
                tempECHO &= MySpaceS & "*     Distance between two walls           X  = " & Math.Round(L, 3) & MyI.UnitL & vbCrLf
                tempECHO &= MySpaceS & "*     Excavation height lower wall        H2  = " & Math.Round(H2, 3) & MyI.UnitL & vbCrLf
                tempECHO &= MySpaceS & "*     Embedment depth of lower wall       D2  = " & Math.Round(D2, 3) & MyI.UnitL & vbCrLf
                tempECHO &= MySpaceS & "*     Embedment depth of upper wall       H1  = " & Math.Round(H1, 3) & MyI.UnitL & vbCrLf
                tempECHO &= MySpaceS & "*     Overlap distance Xc= 0.6(H2+D2)+ 1.7 D1 = " & Math.Round(F, 3) & MyI.UnitL & vbCrLf
                tempECHO &= MySpaceS & "*     Impact factor for stepped wall       I  = 1 - X/Xc = " & Math.Round(SteppedWalls_ImpactFactor, 3) & vbCrLf


                If OptRecordXML = True Then
                    Call MyXML.Add_SimpleEqual("x", "d", Math.Round(L, 3), MyI.UnitL & " (distance between walls)")
                    Call MyXML.Add_SimpleEqual("H", "2", Math.Round(H2, 3), MyI.UnitL & " (excavation height for lower wall)")
                    Call MyXML.Add_SimpleEqual("D", "2", Math.Round(D2, 3), MyI.UnitL & " (wall embedment depth for lower wall)")
                    Call MyXML.Add_SimpleEqual("H", "1", Math.Round(H1, 3), MyI.UnitL & " (excavation height for upper wall)")
                    Call MyXML.Add_SimpleEqual("D", "1", Math.Round(D1, 3), MyI.UnitL & " (wall embedment for upper wall)")

                    Call MyXML.Add_ThreeParameterMerge("X", "c", "0.6(H", "2", "", "+", "", "D", "2", "", ") + ", "1.7 D", "1", "", "", Math.Round(F, 3), MyI.UnitL & " (overlap distance)")
                    Call MyXML.Add_OneParameterMergeTwoParameterFraction("I", "f", "1", "", "-", "X", "d", "X", "c", Math.Round(SteppedWalls_ImpactFactor, 3), " (impact factor for stepped wall)")
                End If


                ' The user factor is applied after the geometric factor has been reported, so both
                ' the unscaled and the scaled value appear. Example: 0.5 times a user factor of
                ' 0.8 gives 0.4.
                If STL.UsePassiveInteractionFactor = True Then
                    SteppedWalls_ImpactFactor *= STL.DeadManInteractionFactor

                    tempECHO &= MySpaceS & "*     Impact factor x user factor  I * " & Math.Round(STL.DeadManInteractionFactor, 3) & " = " & Math.Round(SteppedWalls_ImpactFactor, 3) & vbCrLf
                End If

                If OptRecordXML = True And STL.UsePassiveInteractionFactor = True Then
                    Call MyXML.Add_TwoParameterMultiply("User adjusted I=", "f", "I", "f", Math.Round(STL.DeadManInteractionFactor, 3), " ", Math.Round(SteppedWalls_ImpactFactor, 3), " ")
                End If


            Catch ex As Exception
                ' Any exception during the surface lookups or the reporting makes the result 0.
                SteppedWalls_ImpactFactor = 0

            End Try

        End Function

        ''' <summary>
        ''' Integrates MyW's spring values below excavation and applies ImpactF times that force to
        ''' W2 as a triangular pressure for stage MyN. The pressure is zero at the top and Ttop at
        ''' depth D. DR_SIDE 1 reads MyW's left springs and loads W2's right springs; -1 reads the
        ''' right springs and loads the left ones. Any other value leaves F1 at 0 and exits. Values
        ''' are added with +=, so calling twice doubles the load.
        ''' </summary>
        Public Shared Sub SetImpactStresses_MyWToW2(ByRef MyN As Integer, ByRef MyW As WallResults, ByRef W2 As WallResults, ByRef ST1 As Stage, ByRef ST As Stage, ByRef DR_SIDE As Integer, ByRef ImpactF As Double, ByRef tempECHO As String, ByRef MySpaceS As String, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation)
            Try
                Dim i1, TOPINDEX, TOPINDEX2 As Integer
                Dim ELb, ELt, D, F1, qbot, Ttop, Tbot As Double
                'this subroutine will apply any impact stresses from MyW to W2 based on the applied impact pressure distribution

                '   -----          -----
                '  |    |        |    | 
                '  |    |_______ |    |
                '  |             |    | |
                '  |             |____| |
                '  |                   |
                '   |                 |
                '    |               |
                '     |             /
                'first find ELb based on ST1

                i1 = Find_iAtEL(MyW, ST1.WallBottomActive)

                'add surface support for tiebacks on the active side
                If DR_SIDE = 1 Then
                    ' Trapezoidal integration from the excavation node down to the node at ST1's
                    ' wall bottom. Each element adds the average of its J-end value and the next
                    ' element's I-end value, times EL(i) - EL(i+1), which assumes elevations fall
                    ' as the index rises. Example: values 10 and 14 over a length of 0.5 add 6.
                    For i = MyW.iExc(MyN) To i1 - 1
                        F1 += (MyW.SpLJ(i).R(MyN) + MyW.SpLI(i + 1).R(MyN)) * (MyW.EL(i) - MyW.EL(i + 1)) / 2
                    Next
                End If

                If DR_SIDE = -1 Then
                    For i = MyW.iExc(MyN) To i1 - 1
                        F1 += (MyW.SpRJ(i).R(MyN) + MyW.SpRI(i + 1).R(MyN)) * (MyW.EL(i) - MyW.EL(i + 1)) / 2
                    Next
                End If

                ' The top of the distribution is the higher of the two surface grades, but never
                ' above the active wall top.
                ELt = Math.Max(ST.GetSurfaceELleft(), ST.GetSurfaceELright())
                ELt = Math.Min(ELt, ST.WallTopActive)

                ' Zero force means no load is applied. This is also the exit taken for any DR_SIDE
                ' other than 1 or -1.
                If F1 = 0 Then Exit Sub

                D = ELt - ST1.WallBottomActive
                ' Flooring D at 0.1 keeps the divisions below finite when the top lies at or below
                ' the wall bottom.
                D = Math.Max(D, 0.1) 'prevent divide by zerp.
                ' From here on ELb holds the depth D, not an elevation, so ELt - ELb is the base
                ' of the triangle.
                ELb = D
                ' Ttop is chosen so that the triangle's resultant, Ttop x D / 2, equals ImpactF x
                ' F1. Example: F1 = 100, D = 5 and ImpactF = 0.5 give Ttop = 20, qbot = 4 per unit
                ' depth, and a resultant of 50.
                Ttop = 2 * F1 / ELb * ImpactF 'Create total resistance  Based on Impact factor - just for calcluated active resistance
                qbot = Ttop / ELb


                tempECHO &= vbCrLf & MySpaceS & "* Embedment depth For upper wall      D1= " & Math.Round(D, 3) & MyI.UnitL & vbCrLf
                tempECHO &= MySpaceS & "* Total resisting force On upper wall F1= " & Math.Round(F1, 3) & MyI.UnitF & "/" & MyI.UnitL & vbCrLf
                tempECHO &= MySpaceS & "* Max impact stress at lower wall, qT = 2 x Impact factor x F1/ D1 = 2 x " & Math.Round(ImpactF, 3) & " x " & Math.Round(F1, 3) & "/" & Math.Round(ELb, 3) & " = " & Math.Round(Ttop, 3) & MyI.UnitS & vbCrLf
                ' The reported elevation is clipped at the wall bottom only in the text. The node
                ' loops below use ELt - ELb without that clipping.
                tempECHO &= MySpaceS & "* Applied at elevation: " & Math.Round(Math.Max((ELt - ELb), ST.WallBottomActive), 3) & MyI.UnitL & ", zero pressure at top. " & vbCrLf

                If OptRecordXML = True Then
                    Call MyXML.Add_SimpleText(" ")
                    Call MyXML.Add_SimpleEqual("F", "res.u", Math.Round(F1, 3), MyI.UnitF & " per " & MyI.UnitL & " of wall (resisting soil force on passive side)")
                    Call MyXML.Add_FractionTwoByOne("q", "t", "2 I", "f", "", "F", "res.u", "", "D", "1", "", Math.Round(Ttop, 3), MyI.UnitS & " (maximum impact stress at lower wall)")
                    Call MyXML.Add_TwoParameterSubtract("Maximum impact stress applied at elevation El", "max.Impact", "EL", "surface", "D", "1", Math.Round(Math.Max((ELt - ELb), ST.WallBottomActive), 3), MyI.UnitL & " (but above wall bottom El.)")
                End If


                ' ELt is recomputed from the surface on the loaded side of ST, while ELb and qbot
                ' keep the values found from the higher grade. The pressure at a node is qbot
                ' times its depth below this new ELt.
                Select Case DR_SIDE
                    Case -1
                        'apply impact to left surface
                        ELt = Math.Min(ST.WallTopActive, ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y)
                        ' Nodes are visited from the one at ELt down to the one at ST's active
                        ' wall bottom.
                        i1 = Find_iAtEL(W2, ST.WallBottomActive)
                        TOPINDEX = Find_iAtEL(W2, ELt)

                        For TopI As Integer = TOPINDEX To i1
                            If TopI = i1 Then
                                If W2.EL(TopI) >= ELt - ELb Then
                                    F1 = qbot * (ELt - W2.EL(TopI))
                                    W2.SpLI(TopI).R(MyN) += F1

                                End If

                            ElseIf TopI < i1 And W2.EL(TopI + 1) >= ELt - ELb Then
                                F1 = qbot * (ELt - W2.EL(TopI))

                                If W2.EL(TopI) <= ELt And W2.EL(TopI) > ELt - ELb Then
                                    W2.SpLI(TopI).R(MyN) += F1
                                    W2.SpLJ(TopI).R(MyN) += F1
                                End If

                            ElseIf W2.EL(TopI) = ELt - ELb Then
                                F1 = qbot * (ELt - W2.EL(TopI))
                                W2.SpLI(TopI).R(MyN) += F1

                            ElseIf TopI < i1 And W2.EL(TopI) >= ELt - ELb And W2.EL(TopI + 1) < ELt - ELb Then
                                F1 = qbot * (ELt - W2.EL(TopI))
                                W2.SpLI(TopI).R(MyN) += F1
                                Exit Sub
                            End If

                            ' The loop stops once a node reaches the base, so nodes below the
                            ' triangle keep their values.
                            If W2.EL(TopI) <= ELt - ELb Then
                                Exit For
                            End If

                        Next

                    ' Mirrors the left case on W2's right springs, with the top taken from the
                    ' first point of ST's right surface.
                    Case 1
                        'apply impact to right surface
                        ELt = Math.Min(ST.WallTopActive, ST.SurfaceR(0).Y)
                        i1 = Find_iAtEL(W2, ST.WallBottomActive)
                        TOPINDEX = Find_iAtEL(W2, ELt)

                        For TopI As Integer = TOPINDEX To i1
                            If TopI = i1 Then
                                If W2.EL(TopI) >= ELt - ELb Then
                                    F1 = qbot * (ELt - W2.EL(TopI))
                                    W2.SpRI(TopI).R(MyN) += F1
                                End If

                            ElseIf TopI < i1 And W2.EL(TopI + 1) >= ELt - ELb Then


                                If W2.EL(TopI) <= ELt And W2.EL(TopI) > ELt - ELb Then
                                    F1 = qbot * (ELt - W2.EL(TopI))
                                    W2.SpRI(TopI).R(MyN) += F1
                                    W2.SpRJ(TopI).R(MyN) += F1
                                End If
                            ElseIf W2.EL(TopI) = ELt - ELb Then
                                F1 = qbot * (ELt - W2.EL(TopI))
                                W2.SpRI(TopI).R(MyN) += F1

                            ElseIf TopI < i1 And W2.EL(TopI) >= ELt - ELb And W2.EL(TopI + 1) < ELt - ELb Then
                                F1 = qbot * (ELt - W2.EL(TopI))
                                W2.SpRI(TopI).R(MyN) += F1

                                Exit Sub
                            End If

                            If W2.EL(TopI) <= ELt - ELb Then
                                Exit For

                            End If

                        Next
                End Select


            Catch ex As Exception
                ' Errors are only written to debug output. Any values already added to W2 stay in
                ' place.
                Debug.Print(ex.Message & " " & ex.StackTrace)
            End Try
        End Sub




        ''' <summary>
        ''' Uses the same integration and triangle scaling as the other overload, but adds nothing
        ''' to W2. Instead it returns the triangle through Ztop, Zbot and Pbot. qBaseNet returns
        ''' MyW's vertical stress at the excavation node, and xBase returns a horizontal position.
        ''' Exceptions are swallowed, so outputs keep whatever was assigned before the failure.
        ''' </summary>
        Public Shared Sub SetImpactStresses_MyWToW2(ByRef MyN As Integer, ByRef MyW As WallResults, ByRef W2 As WallResults, ByRef ST As Stage, ByRef DR_SIDE As Integer, ByRef ImpactF As Double, ByRef Ztop As Double, ByRef Zbot As Double, ByRef Pbot As Double, ByRef qBaseNet As Double, ByRef xBase As Double, ByRef Winst As WallInstance, ByRef STageLoaded As Stage)
            Try
                Dim i1, TOPINDEX As Integer
                Dim ELb, ELt, D, F1, qbot, Ttop, Tbot, ELbot As Double

                'this subroutine will apply any impact stresses from MyW to W2 based on the applied impact pressure distribution

                'first find ELb based on ST1
                '   -----          
                '  |    |        
                '  |    |_________
                '  |             |
                '  |             |
                '  |             |
                '  |              /
                '  |            /

                'add surface support for tiebacks on the active side
                If DR_SIDE = 1 Then
                    ' The integration runs from the excavation node to the last element of the
                    ' spring array, not to a bottom elevation.
                    For i = MyW.iExc(MyN) To MyW.SpLI.GetUpperBound(0) - 1
                        F1 += (MyW.SpLJ(i).R(MyN) + MyW.SpLI(i + 1).R(MyN)) * (MyW.EL(i) - MyW.EL(i + 1)) / 2
                    Next


                    ' If the vertical-stress lookup throws, qBaseNet becomes 0 and xBase keeps its
                    ' incoming value, because xBase is assigned after the lookup.
                    Try
                        qBaseNet = MyW.SvR(MyW.iExc(MyN), MyN)
                        ' xBase is MyW's X plus Winst.W for DR_SIDE 1, and Winst.W alone for
                        ' DR_SIDE -1.
                        xBase = MyW.x + Winst.W
                    Catch ex As Exception
                        qBaseNet = 0
                    End Try
                End If

                If DR_SIDE = -1 Then
                    For i = MyW.iExc(MyN) To MyW.SpRJ.GetUpperBound(0) - 1
                        F1 += (MyW.SpRJ(i).R(MyN) + MyW.SpRI(i + 1).R(MyN)) * (MyW.EL(i) - MyW.EL(i + 1)) / 2
                    Next

                    Try
                        qBaseNet = MyW.SvL(MyW.iExc(MyN), MyN)
                        xBase = Winst.W
                    Catch ex As Exception
                        qBaseNet = 0
                    End Try

                End If


                ' The excavation index is clamped to the range 0 to Nd so that EL() can be read
                ' even when the lookup returns an index outside it.
                i1 = Find_iExc(MyW, ST)
                i1 = Math.Max(i1, 0)
                i1 = Math.Min(i1, MyW.Nd)

                ELb = MyW.EL(i1)


                ' The depth here runs from MyW's excavation elevation, not from a surface grade,
                ' down to the wall bottom. Example: excavation at 6 and the wall bottom at 1 give
                ' D = 5.
                D = ELb - ST.WallBottomActive
                D = Math.Max(D, 0.1) 'prevent divide by zero.

                ELb = D
                ' The scaling is the same as in the other overload: the resultant, Ttop x D / 2,
                ' equals ImpactF x F1.
                Ttop = 2 * F1 / ELb * ImpactF 'Create total resistance  Based on Impact factor
                qbot = Ttop / ELb

                Select Case DR_SIDE
                    Case -1
                        ' The triangle's top comes from STageLoaded's grade on the loaded side,
                        ' capped at its active wall top, and Zbot lies D below it.
                        ELt = Math.Min(STageLoaded.WallTopActive, STageLoaded.GetSurfaceELleft())

                        Ztop = ELt
                        Zbot = ELt - ELb
                        Pbot = Ttop

                    Case 1
                        ELt = Math.Min(STageLoaded.WallTopActive, STageLoaded.GetSurfaceELright())

                        Ztop = ELt
                        Zbot = ELt - ELb
                        ' The sign of Pbot follows the side: positive for DR_SIDE -1 and negative
                        ' for DR_SIDE 1. This matches the left and right loading used in the other
                        ' overload.
                        Pbot = -Ttop
                End Select

            Catch ex As Exception
            End Try
        End Sub


    End Class

End Module
