' Computes capacity-design shear reinforcement for a concrete beam under the EC8 ductility classes
' and lays out its stirrup positions. The main routine gathers section data, the beam's end moment
' capacities and the bending capacities of columns meeting at each joint, then hands them to shear
' helpers for the left end, the right end and mid-span. Each section call writes spacings into the
' beam's Sections array, and the mid-span call reads the two end results, so the ends must run
' first. Spacings are then truncated to whole numbers, critical lengths and column-face offsets
' are set, and a table of stirrup positions is built from them. Whenever Version_Show_Equations is
' set, report rows are appended to the shared XML result.
Imports VALRANO.clsReports
Imports VALRANO.LoadCombinations
Imports VALRANO.MOD_ConcreteElements
Imports VALRANO.MOD_ConcreteSections.ConcreteSection
Imports VALRANO.MOD_DIANA_SOFiSTiK
Imports VALRANO.MOD_RCsolver_Calculations.RCsolver
Imports VALRANO.MOD_Reinforcements
Imports VALRANO.MyExtensions

Partial Module MOD_RCsolver_Calculations

    Partial Public Class RCsolver

        ''' <summary>
        ''' Drives the whole beam shear design and writes its results into MyBeam's Sections(0), (1)
        ''' and (2), which are the left end, mid-span and right end. It also sets the critical
        ''' lengths, offsets and ShearReinfPosition. CalcsResulted and MyCode pass through without
        ''' being changed here.
        ''' </summary>
        Sub Calculate_one_beam_shear_reinf_EC8(ByRef MyBeam As ConcreteElement, ByRef MyCols() As ConcreteElement, ByRef CalcsResulted As Boolean, ByRef MyCode As ConcreteCode, ByVal OptUseFrameRes As Boolean, ByRef MyXML As MyXML_Result,
                                          ByRef IsTopReinforcement As Boolean, ByRef MCONC() As StructuralMaterial, ByRef MREB() As StructuralMaterial, ByRef MyGeneralInfo As ProjectInformation)

            Dim L_clean_for_beam As Double
            Dim TempM_top1 As Double = 0.0#
            Dim TempM_bot1 As Double = 0.0#
            Dim TempM_top2 As Double = 0.0#
            Dim TempM_bot2 As Double = 0.0#
            Dim M_sum_1 As Double = 0.0#
            Dim M_sum_2 As Double = 0.0#
            Dim sum_Mr1 As Double = 0.0#
            Dim sum_Mr1_Y As Double = 0.0#
            Dim sum_Mr2 As Double = 0.0#
            Dim sum_Mr2_Y As Double = 0.0#
            Dim V_i_left As Double = 0.0#
            Dim V_i_rigth As Double = 0.0#
            Dim Mr1_side1 As Double = 0.0#
            Dim Mr2_side1 As Double = 0.0#
            Dim Mr3_side1 As Double = 0.0#
            Dim Mr4_side1 As Double = 0.0#
            Dim Mr1_side2 As Double = 0.0#
            Dim Mr2_side2 As Double = 0.0#
            Dim Mr3_side2 As Double = 0.0#
            Dim Mr4_side2 As Double = 0.0#
            Dim Mr_side_X As Double, Mr_side_Y As Double
            Dim I As Integer
            Dim J As Integer
            Dim K As Integer
            Dim L As Integer
            Dim N_top1 As Integer
            Dim N_top2 As Integer
            Dim V_final_left As Double
            Dim V_final_rigth As Double
            Dim V_shear_left As Double
            Dim V_shear_rigth As Double
            Dim V_mid As Double
            Dim Gamma_Rd As Double
            Dim Asw As Double
            Dim TempS As String
            Dim MyProjectInfo As New ProjectInformation
            Dim b_web As Double
            Dim h As Double
            Dim fyd As Double
            Dim V_design As Double
            Dim V_design_right As Double
            Dim cotanTheta As Double
            Dim cotanTheta_right As Double
            Dim Temp_rot As Double
            Dim S_temp_left As Double
            Dim S_temp_right As Double
            Dim alfacw As Double
            Dim alfacw_right As Double
            Dim z As Double
            Dim Smax As Double
            Dim Smax_crit As Double
            Dim Smax_right As Double
            Dim Smax_crit_right As Double
            Dim Ned As Double


            '/*Calculate shear reinforcement of the beam - EC8 - From v_8.0.21 an on*/


            '''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            '''Variables used for the calculation of the shear reinforcement
            b_web = Return_b(MyBeam.Sections(0), IsTopReinforcement)
            ' This depth is what the section routine receives as d. The mid-span check measures
            ' its shear at twice this value from each end.
            h = Return_D(MyBeam, 0)
            fyd = Return_Fyd(MyCode, MyBeam.Sections(0), MyCode.gSteel, MyGeneralInfo)
            MyProjectInfo = MyGeneralInfo
            z = Return_Z(MyBeam, 0, TempS, MyProjectInfo, MyXML)
            ' The DCH class raises the overstrength factor to 1.12. Any Ductility value outside 0
            ' to 2 leaves Gamma_Rd at 0, and that 0 is then passed to both end shear calls.
            Select Case Ductility
                Case 0 'DCL
                    Gamma_Rd = 1.0#
                Case 1 ' DCM
                    Gamma_Rd = 1.0#
                Case 2 'DCH
                    Gamma_Rd = 1.12
            End Select

            Asw = Return_Asw(MyBeam.Sections(0), TempS, MyProjectInfo, MyXML)
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            'Calculate L_clear
            L_clean_for_beam = Return_L_clean_for_beam_EC8(MyBeam, MyCols, Temp_rot, Ned, MyGeneralInfo)

            ' J is the last index of the module-level column list, which the joint loop scans. It
            ' is not the MyCols argument.
            J = Elements_Columns.GetUpperBound(0)
            ' Gives the beam's top and bottom moment capacities at node 1. The top value and the
            ' sums feed the end shear calls further down.
            Calc_MRDtop_MRDbot_for_each_beam(MyBeam, MyBeam.Node_index1, TempM_top1, TempM_bot1, OptUseFrameRes)
            M_sum_1 = TempM_top1 + TempM_bot1

            Calc_MRDtop_MRDbot_for_each_beam(MyBeam, MyBeam.Node_index2, TempM_top2, TempM_bot2, OptUseFrameRes)

            M_sum_2 = TempM_top2 + TempM_bot2
            ' If no columns meet node 1, the routine returns before it writes any shear value or
            ' spacing.
            If Joints(MyBeam.Node_index1).Column_indexes Is Nothing Then Exit Sub

            N_top1 = Joints(MyBeam.Node_index1).Column_indexes.GetUpperBound(0)
            ' A value of -1 makes the node-2 inner loop run zero times, so V_i_rigth stays 0 when
            ' node 2 has no columns.
            N_top2 = If(Joints(MyBeam.Node_index2).Column_indexes Is Nothing, -1, Joints(MyBeam.Node_index2).Column_indexes.GetUpperBound(0))

            ' Each global column is tested against every column index stored on both beam joints.
            ' Only columns whose Member_Index appears at a joint add capacities for that joint.
            For I = 0 To J
                For K = 0 To N_top1
                    If Joints(MyBeam.Node_index1).Column_indexes(K).index = Elements_Columns(I).Member_Index Then
                        ' A column whose first node is this joint fills the second and fourth
                        ' capacity slots. A column whose second node is this joint fills the first
                        ' and third. Mr_side_X and Mr_side_Y take the other outputs, which are
                        ' discarded.
                        If Elements_Columns(I).Node_index1 = MyBeam.Node_index1 Then
                            Elements_Columns(I).ReturnBendingCapacity_XX_YY(Elements_Columns(I).Sections(0), Elements_Columns(I).Load_Max(0).N, False, Mr_side_X, Mr2_side1, Mr_side_Y, Mr4_side1, GeneralMode, CurrentConcreteCode, MCONC, MREB, MyGeneralInfo)

                        End If
                        If Elements_Columns(I).Node_index2 = MyBeam.Node_index1 Then
                            Elements_Columns(I).ReturnBendingCapacity_XX_YY(Elements_Columns(I).Sections(0), Elements_Columns(I).Load_Max(0).N, False, Mr1_side1, Mr_side_X, Mr3_side1, Mr_side_Y, GeneralMode, CurrentConcreteCode, MCONC, MREB, MyGeneralInfo)

                        End If
                        ' These sums are formed after each matched column, and the Mr values are
                        ' never reset. V_i_left therefore keeps the value from the last matched
                        ' column.
                        sum_Mr1 = Math.Abs(Mr1_side1) + Math.Abs(Mr2_side1)
                        sum_Mr1_Y = Math.Abs(Mr3_side1) + Math.Abs(Mr4_side1)

                        ' The rotations are compared after rounding to 4 decimals. A column whose
                        ' rotation matches Temp_rot contributes the X-axis sum, and any other
                        ' column contributes the Y-axis sum.
                        If Math.Round(Elements_Columns(I).Rotation, 4) = Math.Round(Temp_rot, 4) Then
                            V_i_left = sum_Mr1
                        Else
                            V_i_left = sum_Mr1_Y
                        End If
                    End If
                Next
                For L = 0 To N_top2
                    If Joints(MyBeam.Node_index2).Column_indexes(L).index = Elements_Columns(I).Member_Index Then
                        If Elements_Columns(I).Node_index1 = MyBeam.Node_index2 Then
                            Elements_Columns(I).ReturnBendingCapacity_XX_YY(Elements_Columns(I).Sections(0), Elements_Columns(I).Load_Max(0).N, False, Mr_side_X, Mr2_side2, Mr_side_Y, Mr4_side2, GeneralMode, CurrentConcreteCode, MCONC, MREB, MyGeneralInfo)

                        End If
                        If Elements_Columns(I).Node_index2 = MyBeam.Node_index2 Then
                            Elements_Columns(I).ReturnBendingCapacity_XX_YY(Elements_Columns(I).Sections(0), Elements_Columns(I).Load_Max(0).N, False, Mr1_side2, Mr_side_X, Mr3_side2, Mr_side_Y, GeneralMode, CurrentConcreteCode, MCONC, MREB, MyGeneralInfo)

                        End If
                        sum_Mr2 = Math.Abs(Mr1_side2) + Math.Abs(Mr2_side2)
                        sum_Mr2_Y = Math.Abs(Mr3_side2) + Math.Abs(Mr4_side2)
                        If Math.Round(Elements_Columns(I).Rotation, 4) = Math.Round(Temp_rot, 4) Then
                            V_i_rigth = sum_Mr2
                        Else
                            V_i_rigth = sum_Mr2_Y
                        End If
                    End If
                Next
            Next


            If Version_Show_Equations Then
                MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
                MyXML.MyRow.Add("<row><c><x v='" + Reports.lstr(432) + "'/></c></row>")
            End If
            ' The left-end shear uses the section-0 shear extremes and pairs the top capacity at
            ' node 1 with the bottom capacity at node 2. The right-end call below uses section 2
            ' and the opposite pair, bottom at node 1 with top at node 2.
            V_shear_left = Return_Shear_Capacity_Design_V_for_beam_EC8(MyBeam, L_clean_for_beam, V_final_left, MyBeam.Load_Min(0).Vyy, MyBeam.Load_Max(0).Vyy, TempM_top1, TempM_bot2, M_sum_1, M_sum_2, V_i_left, V_i_rigth, MyCode, Gamma_Rd)
            V_shear_rigth = Return_Shear_Capacity_Design_V_for_beam_EC8(MyBeam, L_clean_for_beam, V_final_rigth, MyBeam.Load_Min(2).Vyy, MyBeam.Load_Max(2).Vyy, TempM_bot1, TempM_top2, M_sum_1, M_sum_2, V_i_left, V_i_rigth, MyCode, Gamma_Rd)

            ' This 0 is only a placeholder. The mid-span section call overwrites V_mid through its
            ' ByRef V argument with the larger shear found at 2d from either end.
            V_mid = 0

            If Version_Show_Equations Then
                MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
                MyXML.MyRow.Add("<row><c><x v='V'/><s v='left'/><x v=' =" & Math.Round(V_shear_left, 3) & " " + MyGeneralInfo.UnitF + "'/></c></row>")
                MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
                MyXML.MyRow.Add("<row><c><x v='V'/><s v='right'/><x v=' =" & Math.Round(V_shear_rigth, 3) & " " + MyGeneralInfo.UnitF + "'/></c></row>")
            End If


            If Version_Show_Equations Then
                MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
                MyXML.MyRow.Add("<row><c><x v='" + Reports.lstr(147) + Reports.lstr(435) + "'/></c></row>")
                MyXML.MyRow.Add("<row><c><x v='-------------------------------'/></c></row>")
            End If
            ' The caller's cotanTheta, alfacw and V_design variables sit in the pw_req, pw_prov
            ' and S_calc slots, so they receive those results. S_temp_left receives the truncated
            ' spacing, and Smax and Smax_crit receive the limits.
            Calc_shear_reinf_beam_one_section_EC8(MyBeam, 0, cotanTheta, alfacw, V_shear_left, V_design, h, b_web, MyCode, S_temp_left, Asw, Smax, Smax_crit, z, MyProjectInfo, fyd, TempS, L_clean_for_beam, MyXML)

            If Version_Show_Equations Then
                MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
                MyXML.MyRow.Add("<row><c><x v='" + Reports.lstr(148) + Reports.lstr(435) + "'/></c></row>")
                MyXML.MyRow.Add("<row><c><x v='-------------------------------'/></c></row>")
            End If
            ' The right end writes Sections(2).Sv and Sv_crit. The mid-span call reads them, so
            ' this call must come before it.
            Calc_shear_reinf_beam_one_section_EC8(MyBeam, 2, cotanTheta_right, alfacw_right, V_shear_rigth, V_design_right, h, b_web, MyCode, S_temp_right, Asw, Smax_right, Smax_crit_right, z, MyProjectInfo, fyd, TempS, L_clean_for_beam, MyXML)

            If Version_Show_Equations Then
                MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
                MyXML.MyRow.Add("<row><c><x v='" + Reports.lstr(125) + Reports.lstr(436) + "'/></c></row>")
                MyXML.MyRow.Add("<row><c><x v='-------------------------------'/></c></row>")
            End If

            ' The mid-span call reuses the right-end output variables and overwrites their
            ' right-end values. Its spacing is capped by the smaller of the two end Sv values
            ' already stored.
            Calc_shear_reinf_beam_one_section_EC8(MyBeam, 1, cotanTheta_right, alfacw_right, V_mid, V_design_right, h, b_web, MyCode, S_temp_right, Asw, Smax_right, Smax_crit_right, z, MyProjectInfo, fyd, TempS, L_clean_for_beam, MyXML)


            ' Int truncates toward negative infinity, so an Sv of 12.7 is stored as a spacing of
            ' 12.
            MyBeam.Sections(0).Shear_Spacing = Int(MyBeam.Sections(0).Sv)
            MyBeam.Sections(0).Shear_Spacing_Critical = Int(MyBeam.Sections(0).Sv_crit)
            MyBeam.Sections(2).Shear_Spacing = Int(MyBeam.Sections(2).Sv)
            MyBeam.Sections(2).Shear_Spacing_Critical = Int(MyBeam.Sections(2).Sv_crit)
            ' The mid-span spacing is the smaller of the two end spacings, not the Sv computed for
            ' section 1. For example, end spacings of 12 and 15 give a mid-span spacing of 12.
            MyBeam.Sections(1).Shear_Spacing = Math.Min(MyBeam.Sections(0).Shear_Spacing, MyBeam.Sections(2).Shear_Spacing)
            ' Mid-span gets no critical spacing.
            MyBeam.Sections(1).Shear_Spacing_Critical = 0.0#
            MyBeam.ShearReinfSpacing_NotCritical = Int(MyBeam.Sections(1).Shear_Spacing)


            'Return distance for the reinforcement of the beam
            Define_Reinf_Drawing_Lengths_for_beams(MyBeam, MyCols, MyGeneralInfo)
            ' The critical length is twice the height of section 0, scaled by ConvDX. For example,
            ' H = 50 with ConvDX = 0.01 gives 1.0, and the same value is used at both ends.
            MyBeam.Lcrit_Start = 2 * MyBeam.Sections(0).H * MyGeneralInfo.ConvDX
            MyBeam.Lcrit_End = MyBeam.Lcrit_Start

            'Calculate the location of the reinforcement of the beam
            Dim InitialBeamLength As Double = MyBeam.L
            Dim Lcrit As Double = MyBeam.Lcrit_Start
            ' This is the span left between the two critical zones. A clear span of 5.0 with Lcrit
            ' 1.0 gives 3.0, and a clear span shorter than 2 × Lcrit is clamped to 0.
            Dim LNotCrit As Double = Math.Max(L_clean_for_beam - (2 * Lcrit), 0)
            ' Both ends share one Lcrit, so the three-length overload is the one used here.
            Calculate_Shear_reinf_possitions_Table_Beams(MyBeam, InitialBeamLength, Lcrit, LNotCrit, MyGeneralInfo)

        End Sub

        ''' <summary>
        ''' Sets each beam end's offset to half the width of the column that ends at that joint,
        ''' converted with ConvDX. The stirrup table starts from these offsets.
        ''' </summary>
        Sub Define_Reinf_Drawing_Lengths_for_beams(ByRef MyBeam As ConcreteElement, ByRef MyCols() As ConcreteElement, ByRef MyGeneralInfo As ProjectInformation)
            Dim N_cols As Integer
            Dim B As Integer
            Dim P1 As Double
            Dim Hc1 As Double = 0.0#
            Dim Hc2 As Double = 0.0#

            ' The beam direction is measured as an angle from X, from point P1 toward P0, and
            ' compared against each column's rotation.
            P1 = FindAnglefromX(MyBeam.P1.X, MyBeam.P1.Y, MyBeam.P0.X, MyBeam.P0.Y)

            N_cols = MyCols.GetUpperBound(0)
            For B = 0 To N_cols
                ' Only columns whose second node is a beam joint are matched here. If several
                ' match the same joint, the last one in the array sets the width.
                If MyCols(B).Node_index2 = MyBeam.Node_index1 Then
                    If MyCols(B).Sections(0).Type = ConcreteSectionType.Octagon Then
                        Hc1 = MyCols(B).Sections(0).H
                    Else
                        ' An octagonal column uses H whatever its orientation. Any other column
                        ' uses Tw when its rounded rotation equals the beam angle, and H
                        ' otherwise.
                        If Math.Round(MyCols(B).Rotation, 4) = P1 Then
                            Hc1 = MyCols(B).Sections(0).Tw
                        Else
                            Hc1 = MyCols(B).Sections(0).H
                        End If

                    End If
                End If
                If MyCols(B).Node_index2 = MyBeam.Node_index2 Then
                    If MyCols(B).Sections(0).Type = ConcreteSectionType.Octagon Then
                        Hc2 = MyCols(B).Sections(0).H
                    Else
                        If Math.Round(MyCols(B).Rotation, 4) = P1 Then
                            Hc2 = MyCols(B).Sections(0).Tw
                        Else
                            Hc2 = MyCols(B).Sections(0).H
                        End If
                    End If
                End If
            Next
            ' When no column matched a joint, Hc stays 0 and that end's offset is 0.
            MyBeam.L_offser_Start = Hc1 * MyGeneralInfo.ConvDX / 2
            MyBeam.L_offset_End = Hc2 * MyGeneralInfo.ConvDX / 2
        End Sub

        ''' <summary>
        ''' Fills ShearReinfPosition with stirrup positions measured from the beam start. The layout
        ''' is a left critical zone, then a middle zone, then a right critical zone of the same
        ''' length Ltemp_crit. Ltot is not read.
        ''' </summary>
        Sub Calculate_Shear_reinf_possitions_Table_Beams(ByRef MyBeam As ConcreteElement, ByRef Ltot As Double, ByRef Ltemp_crit As Double,
                                                     ByRef Ltemp_rest As Double, ByRef MyGeneralInfo As ProjectInformation)
            Dim Nri As Integer
            Dim Ni As Integer
            Dim N As Integer
            Dim Ns As Integer
            Dim B As Integer
            Dim Si As Double
            Dim L_between_i As Double
            Dim Ssj As Double
            Dim L_between_j As Double
            Dim Ssi As Double

            If Ltemp_crit > 0.0 Then
                Ssi = MyBeam.Sections(0).Sv_crit * MyGeneralInfo.ConvDX
                ' The left zone runs from the first bar to Lcrit with Nri bars and Nri − 1 gaps,
                ' so the gap Si never exceeds Ssi. For example, Lcrit 1.0, first bar 0.05 and Ssi
                ' 0.1 give Int(9.5) + 2 = 11 bars at 0.095.
                Nri = CInt(Int((Ltemp_crit - MyBeam.L_first_bar_Start) / Ssi) + 2)
                Si = (Ltemp_crit - MyBeam.L_first_bar_Start) / (Nri - 1)
                Dim Sei As Double = MyBeam.Sections(2).Sv_crit * MyGeneralInfo.ConvDX
                ' The right zone adds Ni further bars stepping toward the far end. With the same
                ' numbers, Int(9.5) + 1 = 10 steps of 0.095.
                Ni = CInt(Int((Ltemp_crit - MyBeam.L_first_bar_End) / Sei) + 1)
                If Ni > 0 Then
                    L_between_i = (Ltemp_crit - MyBeam.L_first_bar_End) / Ni
                Else
                    L_between_i = 0
                End If
                Ssj = MyBeam.Sections(1).Shear_Spacing * MyGeneralInfo.ConvDX
                ' The middle zone takes N steps that together cover Ltemp_rest. For example, 3.0
                ' at a spacing of 0.2 gives 16 steps of 0.1875. When Ltemp_rest is 0, N is 1 with
                ' a step of 0, so the first middle position repeats the last left-zone position.
                N = CInt(Int((Ltemp_rest) / Ssj) + 1)
                L_between_j = (Ltemp_rest) / N
                ' The array holds Nri + N + Ni entries in indices 0..Ns. The last entry lies
                ' L_first_bar_End short of L_offser_Start plus the full length 2 × Lcrit +
                ' Ltemp_rest.
                Ns = Nri + N + Ni - 1
                ReDim MyBeam.ShearReinfPosition(Ns)
                ' Each later position is built from the previous one, so this first entry anchors
                ' the whole table.
                MyBeam.ShearReinfPosition(0) = MyBeam.L_offser_Start + MyBeam.L_first_bar_Start
                For B = 1 To Nri - 1
                    MyBeam.ShearReinfPosition(B) = MyBeam.ShearReinfPosition(B - 1) + Si
                Next
                For B = Nri To Nri + N - 1
                    MyBeam.ShearReinfPosition(B) = MyBeam.ShearReinfPosition(B - 1) + L_between_j
                Next
                For B = Nri + N To Ns
                    MyBeam.ShearReinfPosition(B) = MyBeam.ShearReinfPosition(B - 1) + L_between_i
                Next
            Else
                ' With no critical zone, one uniform zone spans Ltemp_rest minus both first-bar
                ' distances, using N bars and N − 1 gaps. For example, 4.1 − 0.05 − 0.05 = 4.0 at
                ' a spacing of 0.2 gives 21 bars at 0.2.
                Nri = 0
                Si = 0
                Ni = 0
                L_between_i = 0.0#
                Ssj = MyBeam.Sections(1).Shear_Spacing * MyGeneralInfo.ConvDX
                N = CInt(Int((Ltemp_rest - MyBeam.L_first_bar_End - MyBeam.L_first_bar_Start) / Ssj) + 1)
                L_between_j = (Ltemp_rest - MyBeam.L_first_bar_End - MyBeam.L_first_bar_Start) / (N - 1)
                Ns = Nri + N + Ni - 1
                ReDim MyBeam.ShearReinfPosition(Ns)
                MyBeam.ShearReinfPosition(0) = MyBeam.L_offser_Start + MyBeam.L_first_bar_Start
                For B = 1 To Ns
                    MyBeam.ShearReinfPosition(B) = MyBeam.ShearReinfPosition(B - 1) + L_between_j
                Next
            End If

        End Sub

        ''' <summary>
        ''' A variant with separate left and right critical lengths. A zone whose length is not
        ''' positive contributes no bars because Nri or Ni stays at its default 0. Ltot is not read.
        ''' </summary>
        Sub Calculate_Shear_reinf_possitions_Table_Beams(ByRef MyBeam As ConcreteElement, ByRef Ltot As Double, ByRef Ltemp_critL As Double, ByRef Ltemp_critR As Double,
                                                     ByRef Ltemp_rest As Double, ByRef MyGeneralInfo As ProjectInformation)
            Dim Nri As Integer
            Dim Ni As Integer
            Dim N As Integer
            Dim Ns As Integer
            Dim B As Integer
            Dim Si As Double
            Dim L_between_i As Double
            Dim Ssj As Double
            Dim L_between_j As Double
            Dim Ssi As Double

            If Ltemp_critL > 0.0 Then
                Ssi = MyBeam.Sections(0).Sv_crit * MyGeneralInfo.ConvDX
                Nri = CInt(Int((Ltemp_critL - MyBeam.L_first_bar_Start) / Ssi) + 2)
                Si = (Ltemp_critL - MyBeam.L_first_bar_Start) / (Nri - 1)
            End If
            If Ltemp_critR > 0.0 Then
                Dim Sei As Double = MyBeam.Sections(2).Sv_crit * MyGeneralInfo.ConvDX
                Ni = CInt(Int((Ltemp_critR - MyBeam.L_first_bar_End) / Sei) + 1)
                If Ni > 0 Then
                    L_between_i = (Ltemp_critR - MyBeam.L_first_bar_End) / Ni
                Else
                    L_between_i = 0
                End If
            End If

            Ssj = MyBeam.Sections(1).Shear_Spacing * MyGeneralInfo.ConvDX
            N = CInt(Int((Ltemp_rest) / Ssj) + 1)
            L_between_j = (Ltemp_rest) / N
            Ns = Nri + N + Ni - 1
            ReDim MyBeam.ShearReinfPosition(Ns)
            MyBeam.ShearReinfPosition(0) = MyBeam.L_offser_Start + MyBeam.L_first_bar_Start
            For B = 1 To Nri - 1
                MyBeam.ShearReinfPosition(B) = MyBeam.ShearReinfPosition(B - 1) + Si
            Next
            ' The loop starts at least at 1, so entry 0 keeps its anchor value when there is no
            ' left zone. In that case the middle zone takes N − 1 steps.
            For B = Math.Max(Nri, 1) To Nri + N - 1
                MyBeam.ShearReinfPosition(B) = MyBeam.ShearReinfPosition(B - 1) + L_between_j
            Next
            For B = Nri + N To Ns
                MyBeam.ShearReinfPosition(B) = MyBeam.ShearReinfPosition(B - 1) + L_between_i
            Next

        End Sub

        ''' <summary>
        ''' Designs one section of the beam. Index 0 is the left end, 2 is the right end and 1 is
        ''' mid-span. The required ratio comes from V, a spacing follows from it, and the ratio
        ''' provided at the chosen spacing is reported back through pw_prov.
        ''' </summary>
        Sub Calc_shear_reinf_beam_one_section_EC8(ByRef MyBeam As ConcreteElement, ByRef SectionIndex As Double, ByRef pw_req As Double, ByRef pw_prov As Double, ByRef V As Double, ByRef S_calc As Double,
                                               ByRef d As Double, ByRef b As Double, ByRef MyCode As ConcreteCode, ByRef S_temp As Double, ByRef Asw As Double, ByRef Smax As Double,
                                               ByRef Smax_crit As Double, ByRef z As Double, ByRef MyI As ProjectInformation, ByRef fywd As Double, ByRef TempS As String, ByRef Lclear As Double, ByRef MyXML As MyXML_Result)
            Dim VL As Double
            Dim VR As Double
            Dim TempV As Double

            ' At mid-span the incoming V is replaced. The shear is read from the Load_Min shear
            ' diagram at a distance of 2d (scaled by ConvDX) from each end, and the larger of the
            ' two readings is kept.
            If SectionIndex = 1 Then
                TempV = 2 * d * MyI.ConvDX
                VL = Return_V_in_Lcrit_distance_from_shear_diagram(MyBeam.Load_Min(0).Vyy, MyBeam.Load_Min(2).Vyy, TempV, Lclear)
                VR = Return_V_in_Lcrit_distance_from_shear_diagram(MyBeam.Load_Min(2).Vyy, MyBeam.Load_Min(0).Vyy, TempV, Lclear)
                V = Math.Max(VL, VR)
            End If
            pw_req = Return_pw_req_beam_EC8(V, MyBeam, b, d, fywd, MyCode, MyXML, MyI)
            ' The spacing follows from the stirrup area Asw, the required ratio, the width b and
            ' the section's Alpha. Truncating it with Int gives S_temp.
            S_calc = Return_sw_calc_EC8(Asw, pw_req, b, MyBeam.Sections(SectionIndex).Alpha)
            S_temp = Int(S_calc)


            If Version_Show_Equations Then
                MyXML.MyRow.Add("<row><c><x v='" & Reports.lstr(135) & "S = " & Math.Round(S_calc, 3) & " cm'/></c></row>")
                Dim row = "<row><c><x v='" & Reports.lstr(136) & MyBeam.Sections(SectionIndex).Rv.Name & "/" & CStr(S_temp) & "'/></c></row>"
                MyXML.MyRow.Add(row)
            End If

            ' End sections take the smaller of the computed spacing and each code limit. Sv_crit
            ' applies inside the critical length and Sv outside it.
            If SectionIndex <> 1 Then
                Minimum_shear_reinf_String_and_value_Beams_EC8(MyBeam, SectionIndex, Smax, Smax_crit, Asw, z, TempS, MyI)
                MyBeam.Sections(SectionIndex).Sv_crit = Math.Min(S_temp, Smax_crit)
                MyBeam.Sections(SectionIndex).Sv = Math.Min(S_temp, Smax)

                If Version_Show_Equations Then
                    Dim row = "<row><c><x v='" & Reports.lstr(433) & MyBeam.Sections(SectionIndex).Rv.Name & "/" & CStr(MyBeam.Sections(SectionIndex).Sv_crit * 10) & " '/></c></row>"
                    MyXML.MyRow.Add(row)
                    row = "<row><c><x v='" & Reports.lstr(434) & MyBeam.Sections(SectionIndex).Rv.Name & "/" & CStr(MyBeam.Sections(SectionIndex).Sv * 10) & " '/></c></row>"
                    MyXML.MyRow.Add(row)
                End If
            Else
                ' Mid-span has no limits of its own and is capped by the smaller end Sv.
                ' Sections(0) and (2) must therefore already be filled, and its Sv_crit is left
                ' untouched.
                Dim TempSv As Double
                TempSv = Math.Min(MyBeam.Sections(0).Sv, MyBeam.Sections(2).Sv)
                MyBeam.Sections(SectionIndex).Sv = Math.Min(S_temp, TempSv)

            End If


            If SectionIndex <> 1 Then


                If Version_Show_Equations Then
                    Dim row = "<row><c><x v='" & Reports.lstr(143) & MyBeam.Sections(SectionIndex).Rv.Name & "/" & CStr(MyBeam.Sections(SectionIndex).Sv_crit * 10) & " '/></c></row>"
                    MyXML.MyRow.Add(row)
                End If

                ' At the ends, the provided ratio is checked at the tighter critical spacing. At
                ' mid-span it uses Sv.
                pw_prov = Return_pw(MyBeam.Sections(SectionIndex), Asw, MyBeam.Sections(SectionIndex).Sv_crit, b, z, TempS, MyI, MyXML)


                If Version_Show_Equations Then
                    MyXML.MyRow.Add("<row><c><x v='" & Reports.lstr(439) & Math.Round(pw_prov, 4) & "'/></c></row>")
                End If
            Else

                If Version_Show_Equations Then
                    Dim row = "<row><c><x v='" & Reports.lstr(143) & MyBeam.Sections(SectionIndex).Rv.Name & "/" & CStr(MyBeam.Sections(SectionIndex).Sv * 10) & " '/></c></row>"
                    MyXML.MyRow.Add(row)
                End If

                pw_prov = Return_pw(MyBeam.Sections(SectionIndex), Asw, MyBeam.Sections(SectionIndex).Sv, b, z, TempS, MyI, MyXML)


                If Version_Show_Equations Then
                    MyXML.MyRow.Add("<row><c><x v='" & Reports.lstr(439) & Math.Round(pw_prov, 4) & "'/></c></row>")
                End If
            End If

        End Sub

        ''' <summary>
        ''' Gives the spacing limits for one end section, truncated to whole numbers, and appends
        ''' both to TempS. S_max is 0.75 of the depth, and Smax_crit depends on the ductility class.
        ''' </summary>
        Sub Minimum_shear_reinf_String_and_value_Beams_EC8(ByRef MyCE As ConcreteElement, ByRef Section_index As Integer, ByRef S_max As Double, ByRef Smax_crit As Double, ByRef Asw As Double, ByRef z As Double, ByRef TempS As String, ByRef MyI As ProjectInformation)
            Dim h, bw As Double
            Dim db As Double
            Dim S_max_crit_string, S_max_string As String
            Dim d_bl As Double
            Dim Conv_UnitSystemFactor As Double

            h = Return_D(MyCE, Section_index)
            ' The width term used below is the section's H.
            bw = MyCE.Sections(Section_index).H
            ' db is the diameter of the first bottom bar, and d_bl is the diameter of the stirrup
            ' bar Rv.
            db = MyCE.Sections(Section_index).RSbot(0).R.D
            d_bl = MyCE.Sections(Section_index).Rv.D
            S_max = 0.75 * h
            ' Scales the fixed caps 22.5 and 17.5 from unit system 1 into the project's unit
            ' system. The ratio is 1 when the project uses that same system.
            Conv_UnitSystemFactor = UnitConvert(1).D / UnitConvert(MyI.UnitSystem - 1).D
            ' The limit is the smallest of four candidates. For example, with db = 1.6, H = 30,
            ' d_bl = 0.8 and a factor of 1, DCM takes min(12.8, 7.5, 19.2, 22.5) = 7.5. Any other
            ' Ductility value keeps the incoming Smax_crit.
            Select Case Ductility
                Case 0, 1 'DCL, DCM
                    Smax_crit = Math.Min(8 * db, bw / 4)
                    Smax_crit = Math.Min(Smax_crit, 24 * d_bl)
                    Smax_crit = Math.Min(Smax_crit, 22.5 * Conv_UnitSystemFactor)
                Case 2 'DCH
                    Smax_crit = Math.Min(6 * db, bw / 4)
                    Smax_crit = Math.Min(Smax_crit, 24 * d_bl)
                    Smax_crit = Math.Min(Smax_crit, 17.5 * Conv_UnitSystemFactor)
            End Select
            S_max = S_max
            Smax_crit = Smax_crit

            ' Int rounds the limits down, so the 7.5 above becomes 7.
            S_max = Int(S_max)
            Smax_crit = Int(Smax_crit)

            S_max_string = MyCE.Sections(Section_index).Rv.Name & " / " & CStr(S_max * 10)
            S_max_crit_string = MyCE.Sections(Section_index).Rv.Name & " / " & CStr(Smax_crit * 10)

            ' TempS is appended to rather than replaced. The two end-section calls therefore add
            ' four lines to the caller's string, and the spacings are printed multiplied by 10.
            TempS = TempS + "Provided shear reinf. inside the critical length: " + S_max_crit_string + vbNewLine
            TempS = TempS + "Provided shear reinf. outside the critical length: " + S_max_string + vbNewLine
        End Sub

    End Class

End Module
