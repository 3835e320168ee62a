' Sizes stirrups for reinforced-concrete columns by Eurocode 8 style rules, and provides helper
' formulas for beam shear. Calculate_shear_reinf_for_ALL_columns_EC8 passes each column to
' Calculate_Shear_Reinforcement_for_One_Column_EC8. That routine combines the clear height, the
' critical length, the capacity-design and load shears, a confinement spacing found from a
' quadratic, the code maximum spacings and a load-based spacing. It keeps the smallest spacing,
' stores it on sections 0 and 1, and then lays out stirrup positions along the column. The
' routines read class-level state (Ductility, Joints, q_behavior, T_in_Frame_plane, SoilClass,
' SpectrumType, Version_Show_Equations). They append report rows to MyXML.MyRow in the order the
' calculation runs.
Option Strict Off
Option Explicit On

Imports VALRANO.MODprojectInfo
Imports VALRANO.Reports
Imports VALRANO.MOD_OpenGL
Imports VALRANO.MOD_Output_4_reports
Imports VALRANO.MOD_Design
Imports VALRANO.MOD_Materials

Partial Module MOD_RCsolver_Calculations

    Partial Public Class RCsolver

        '------- Eurocode spectrum Variables --------

        Public Function Return_V_in_Lcrit_distance_from_shear_diagram(ByRef Vclose As Double, ByRef Vfar As Double, ByRef Lcrit As Double, ByRef Lclear As Double) As Double
            ' Scales the shear at the near end down to the value at distance Lcrit, using the
            ' ratio of the two end shears. Example: Vclose = 100, Vfar = 50, Lcrit = 0.5 and
            ' Lclear = 3 give k = 2 and 100·0.5·3/(2·3) = 25. Vfar must be nonzero because it is
            ' the divisor of k.
            Dim temp As Double
            Dim k As Double

            k = Math.Abs(Vclose) / Math.Abs(Vfar)

            temp = Math.Abs(Vclose) * Lcrit * (1 + k) / (k * Lclear)

            Return temp

        End Function

        ''' <summary>
        ''' Gives the stirrup spacing from a leg area, a required ratio, a width and an angle in
        ''' degrees, which is converted to radians. Example: Asw = 1.0, preq = 0.002, b = 30, a = 90
        ''' give 1/(0.002·30·1) ≈ 16.67. An angle of 0 makes the sine zero and the divisor zero.
        ''' </summary>
        Public Function Return_sw_calc_EC8(ByRef Asw As Double, ByRef preq As Double, ByRef b As Double, ByRef a As Double) As Double

            Return_sw_calc_EC8 = Asw / (preq * b * Math.Sin(a * Math.PI / 180))

        End Function

        ''' <summary>
        ''' Required web steel ratio from shear, taking the lever arm as 0.9·d. When
        ''' Version_Show_Equations is set, it also appends the formula and the result, rounded to 3
        ''' decimals, as one report row. Callers pass a column's bc and hc here as b and d.
        ''' </summary>
        Public Function Return_pw_req_beam_EC8(ByRef V_design As Double, ByRef MyBeam As ConcreteElement, ByRef b As Double, ByRef d As Double, ByRef fywd As Double, ByRef MyCode As ConcreteCode, ByRef MyXML As MyXML_Result, ByRef MyGeneralInfo As ProjectInformation) As Double

            '### line for xml report
            Dim myXMLline As String ' As XmlElement

            Dim temp As Double

            ' Example: V = 200, b = 30, d = 50, fywd = 43.5 and ConvFY = 1 give
            ' 200/(0.9·30·50·43.5) ≈ 0.0034. The sign of V is dropped, so shear in either
            ' direction gives the same ratio.
            temp = Math.Abs(V_design) / (0.9 * b * d * fywd * MyGeneralInfo.ConvFY)

            If Version_Show_Equations = True Then
                myXMLline = "<row>" &
                            "<c><x v='p'/><s v='w,req'/><x v=' = '/></c>" &
                            "<f v='0'>" &
                            "<n><x v='V'/></n>" &
                            "<d><x v='b'/><s v='w'/><x v=' · d · f'/><s v='ywd'/><x v=' = '/></d>" &
                            "</f>" &
                            "<c><x v=' = " & Math.Round(temp, 3) & "'/></c>" &
                            "</row>"
                MyXML.MyRow.Add(myXMLline)
            End If

            Return temp

        End Function

        ''' <summary>
        ''' Capacity-design shear for a beam. Each end moment is reduced by min(1, column resistance
        ''' / summed beam resistance) at that joint. The two ends are added, multiplied by GRD,
        ''' divided by the clear span, and V_eq is added. The result is written back into V_cap, and
        ''' the larger magnitude of V_cap and V_norm is returned.
        ''' </summary>
        Public Function Return_Shear_Capacity_Design_V_for_beam_EC8(ByRef MyBeam As ConcreteElement, ByRef L_clear As Double, ByRef V_cap As Double, ByRef V_norm As Double, ByRef V_eq As Double, ByRef MRD_beam_Left As Double, ByRef MRD_beam_Right As Double, ByRef Sum_MRD_beam_Left As Double, ByRef Sum_MRD_beam_Right As Double, ByRef MRD_Col_Left As Double, ByRef MRD_Col_Right As Double, ByRef MyCode As ConcreteCode, ByRef GRD As Double) As Double
            Dim designShear As Double
            Dim factorLeft As Double
            Dim factorRight As Double

            ' Example: MRD_Col_Left = 150 and Sum_MRD_beam_Left = 200 give a factor of 0.75. A
            ' column stronger than the beams, such as 200 against 160, is capped at 1. With
            ' MRD_beam 100 and 80, GRD = 1, L_clear = 5 and V_eq = 20, V_cap = (75 + 80)/5 + 20 =
            ' 51.
            factorLeft = Math.Min(1, MRD_Col_Left / Sum_MRD_beam_Left)
            factorRight = Math.Min(1, MRD_Col_Right / Sum_MRD_beam_Right)

            V_cap = (GRD * (factorLeft * MRD_beam_Left + factorRight * MRD_beam_Right) / L_clear) + V_eq
            designShear = Math.Max(Math.Abs(V_cap), Math.Abs(V_norm))

            Return_Shear_Capacity_Design_V_for_beam_EC8 = designShear

        End Function

        ''' <summary>
        ''' Runs the per-column design over every index of MyCols. When MyCols is Nothing, nothing
        ''' happens. Each column is handled independently, so a column whose quadratic has no
        ''' positive root simply keeps its earlier spacing fields.
        ''' </summary>
        Public Sub Calculate_shear_reinf_for_ALL_columns_EC8(ByRef MyCols() As ConcreteElement, ByRef MyBeams() As ConcreteElement, ByRef Calcs_resulted As Boolean, ByRef MyCode As ConcreteCode, ByRef OptUseFrameRes As Boolean, ByRef MyXML As MyXML_Result, ByRef MCONC() As StructuralMaterial, ByRef MREB() As StructuralMaterial, ByRef MyGeneralInfo As ProjectInformation)


            Dim i As Integer
            Dim J As Integer
            Dim MyI As ProjectInformation = MyGeneralInfo



            '''''''''do the angles of columns?"


            If MyCols Is Nothing = False Then
                ' GetUpperBound is inclusive, so the loop runs through the last element.
                J = MyCols.GetUpperBound(0)
                For i = 0 To J
                    Calculate_Shear_Reinforcement_for_One_Column_EC8(MyCols, i, MyBeams, Calcs_resulted, MyCode, MyI, OptUseFrameRes, MyXML, MCONC, MREB, MyGeneralInfo)
                Next
            End If
        End Sub

        ''' <summary>
        ''' Clear column height: the element length minus the deepest beam framing into the column's
        ''' upper node (Node_index2). Beams are matched by comparing the joint's Beam_indexes
        ''' entries with each beam's Member_Index. Beam depth H is converted to length units with
        ''' ConvDX before it is subtracted.
        ''' </summary>
        Public Function Return_Hclear(ByRef MyCol As ConcreteElement, ByRef Mybeams() As ConcreteElement, ByRef MyGeneralInfo As ProjectInformation) As Double
            Dim Hclear As Double
            Dim Hbeams() As Double
            Dim HIghest_Beam As Double
            Dim k As Integer
            Dim J As Integer
            Dim i As Integer
            Dim N_beam_indexes As Integer
            Dim N_Col As Integer
            Dim numfoundbeams As Integer
            Dim count_found As Integer

            HIghest_Beam = 0
            N_beam_indexes = -1

            ' N_Col is the upper bound of the beam array, not of the columns. Mybeams must
            ' therefore be a non-empty array here.
            N_Col = Mybeams.GetUpperBound(0)
            If Joints(MyCol.Node_index2).Beam_indexes Is Nothing = False Then
                N_beam_indexes = Joints(MyCol.Node_index2).Beam_indexes.GetUpperBound(0)
            End If

            numfoundbeams = -1

            ' A joint with no Beam_indexes leaves N_beam_indexes at -1, and the full length L is
            ' returned.
            If N_beam_indexes > -1 Then
                For k = 0 To N_Col
                    For i = 0 To N_beam_indexes
                        ' A beam listed more than once at the joint adds more than one entry. Only
                        ' the maximum is used, so the result is unchanged.
                        If Joints(MyCol.Node_index2).Beam_indexes(i).index = Mybeams(k).Member_Index Then
                            numfoundbeams = numfoundbeams + 1
                            ReDim Preserve Hbeams(numfoundbeams)
                            Hbeams(numfoundbeams) = Mybeams(k).Sections(0).H
                        End If
                    Next
                Next

                ' If no beam matched, numfoundbeams stays -1 and this loop is skipped.
                ' HIghest_Beam stays 0, so Hclear equals MyCol.L.
                For count_found = 0 To numfoundbeams
                    HIghest_Beam = Math.Max(HIghest_Beam, Hbeams(count_found))
                Next
                ' Example: L = 3.0 with a 50-deep beam and ConvDX = 0.01 gives 3.0 − 0.5 = 2.5.
                Hclear = MyCol.L - HIghest_Beam * MyGeneralInfo.ConvDX
            Else
                Hclear = MyCol.L
            End If


            Return Hclear

        End Function

        ''' <summary>
        ''' Per-column shear design. The steps run in this order: strengths and clear height,
        ''' critical length, section dimensions, capacity shear, spectrum and confinement
        ''' parameters, confinement spacing Sx, code maxima, and load spacing. The minimum spacing
        ''' is then stored on sections 0 and 1, the drawing offsets are set, and the stirrup
        ''' position table is built. The routine exits early, leaving the column's spacing fields
        ''' untouched, when the confinement quadratic yields no positive root.
        ''' </summary>
        Public Sub Calculate_Shear_Reinforcement_for_One_Column_EC8(ByRef MyCols() As ConcreteElement, ByRef Column_Index As Integer,
                                                                    ByRef MyBeams() As ConcreteElement, ByRef calcs_resulted As Boolean,
                                                                    ByRef MyCode As ConcreteCode, ByRef MyI As ProjectInformation, ByRef OptUseFrameRes As Boolean,
                                                                    ByRef MyXML As MyXML_Result, ByRef MCONC() As StructuralMaterial, ByRef MREB() As StructuralMaterial,
                                                                    ByRef MyGeneralInfo As ProjectInformation)
            Dim J As Integer
            Dim L_cr_temp As Double
            Dim Lcrit As Double
            Dim Z As Double
            Dim L As Double
            Dim L_rest As Double
            Dim Ltot As Double
            Dim mf As Double
            Dim hc As Double
            Dim vd_col As Double
            Dim bc As Double
            Dim esyd As Double
            Dim a_w_req As Double
            Dim Lwd As Double
            Dim N_stirrup As Double
            Dim Asw As Double
            Dim Temp_A2_parameter As Double
            Dim temp_A1_parameter As Double
            Dim Smax_1side As Double
            Dim Smax As Double
            Dim Sx As Double
            Dim temp As Double
            Dim Smax_crit As Double
            Dim Ssh As Double
            Dim Ssh_crit As Double
            Dim LATERAL_Spacing As Double
            Dim RED_sum_abs As Double
            Dim SxSx0 As Double
            Dim Sx0 As Double
            Dim TEMP_String As String
            Dim a As Double
            Dim B As Double
            Dim QUAD_A As Double
            Dim QUAD_B As Double
            Dim QUAD_C As Double
            Dim hcore As Double
            Dim bcore As Double
            Dim Shear_Spacing As Double
            Dim Shear_Spacing_lateral As Double
            Dim Shear_Spacing_lateral_crit As Double
            Dim pw_min_1side As Double
            Dim pw_min As Double
            Dim ach As Double
            Dim pw_1side As Double
            Dim Asw_for_one_side As Double
            Dim Wd_lim As Double
            Dim S_temp As Double
            Dim C As Double
            Dim pw_calc As Double
            Dim pw_req As Double
            Dim Sw_req As Double
            Dim MyXMLline As String ' As XmlElement
            Dim V_col_for_MRD As Double
            Dim Fcd As Double
            Dim Fyd As Double
            Dim Fywd As Double
            Dim Hclear As Double
            Dim Tb As Double
            Dim Tc As Double
            Dim TD As Double
            Dim S As Double
            Dim Bln_First_Floor As Boolean
            Dim Vx_design_for_Column_beams As Double = 0
            Dim Vy_design_for_Column_beams As Double = 0
            Dim V_column_x_for_design_MRD As Double
            Dim V_column_y_for_design_MRD As Double

            ' Z is computed once from section 0 and is later passed to Return_pw for the reported
            ' steel ratios.
            Z = Return_Z(MyCols(Column_Index), 0, TEMP_String, MyI, MyXML)

            ' Wd_lim is passed on to Column_Shear_Capacity_Design. A Ductility value other than 0,
            ' 1 or 2 leaves it at 0.
            Select Case Ductility
                Case 0, 1
                    Wd_lim = 1.1
                Case 2
                    Wd_lim = 1.3
            End Select
            '####################################################################### GENERAL SHEAR
            'this is the main body of shear calculations
            '-------------------
            ' 1.- we need A_sw for each section of column...
            Asw = Return_Asw(MyCols(Column_Index).Sections(0), TEMP_String, MyI, MyXML)
            ' Fcd, Fyd and Fywd all come from section 0. Fywd is produced by the same call and
            ' arguments as Fyd.
            Fcd = Return_Fcd(MyCols(Column_Index).Sections(0).Fc, MyCode.gConc, MyCode.acc, MyCode.kt)
            Fyd = Return_Fyd(MyCode, MyCols(Column_Index).Sections(0).fy, MyCode.gSteel, MyI)
            Fywd = Return_Fyd(MyCode, MyCols(Column_Index).Sections(0).fy, MyCode.gSteel, MyI)
            Hclear = Return_Hclear(MyCols(Column_Index), MyBeams, MyGeneralInfo)

            'We need to define conditions for redtangular or circular diameter
            'conditions shear at x and y direction...
            'at START

            '########################################################## XML REPORT
            MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
            ' Heading row for this column: the localized text lstr(431) followed by the element
            ' name, framed by a blank row and a dashed row.
            MyXML.MyRow.Add("<row><c><x v='" & lstr(431) &
                                    MyCols(Column_Index).Name_Elem & "'/></c></row>")
            MyXML.MyRow.Add("<row><c><x v='-------------------------------'/></c></row>")


            '1- Define critical length
            '------------------------
            'Returns L_src in Direction X only
            L_cr_temp = Return_Column_Lctit_EC8(MyCols(Column_Index), Hclear, MyGeneralInfo)
            ' One critical length is used for both column ends, so the start and end zones of the
            ' position table have the same nominal length.
            MyCols(Column_Index).Lcrit_Start = L_cr_temp
            MyCols(Column_Index).Lcrit_End = L_cr_temp

            '2- Define section dimensions..
            'Hc and bc are defined depending if the element is Rectangular or Circular ! 
            If MyCols(Column_Index).Sections(0).Type = 4 Then
                bc = MyCols(Column_Index).Sections(0).H / 2.0#
                hc = bc
            Else
                ' A rotation that rounds to 0 at 4 decimals keeps Tw as bc and H as hc. Any other
                ' rotation swaps the two.
                If Math.Round(MyCols(Column_Index).Rotation, 4) = 0 Then
                    bc = MyCols(Column_Index).Sections(0).Tw
                    hc = MyCols(Column_Index).Sections(0).H
                Else
                    bc = MyCols(Column_Index).Sections(0).H
                    hc = MyCols(Column_Index).Sections(0).Tw
                End If
            End If
            '#########################################################################################################################
            '3- Calculate V_p_col is a function of the end moments that can be developed at the ends of the beam#
            If Version_Show_Equations = True Then
                MyXML.MyRow.Add("<row><c><x v='" & lstr(432) & "'/></c></row>")
            End If

            'NEED TO UNDERSTAND THIS --- Calculations based on moments at the end of the beam in current direction...

            Column_Shear_Capacity_Design(MyCols, MyBeams, Column_Index, Vx_design_for_Column_beams, Vy_design_for_Column_beams, Hclear, Wd_lim, MyCode, OptUseFrameRes, MCONC, MREB, MyGeneralInfo)
            If Version_Show_Equations = True Then
                MyXML.MyRow.Add("<row><c><x v='V'/><s v='cap,X'/><x v=' =" & Math.Round(Vx_design_for_Column_beams, 3) & " " & MyGeneralInfo.UnitF & "'/></c></row>")
                MyXML.MyRow.Add("<row><c><x v='V'/><s v='cap,Y'/><x v=' =" & Math.Round(Vy_design_for_Column_beams, 3) & " " & MyGeneralInfo.UnitF & "'/></c></row>")
            End If
            ' Per direction, the design shear is the larger magnitude of the capacity shear and
            ' the maximum analysis shear stored in Load_Max(0).
            V_column_x_for_design_MRD = Math.Max(Math.Abs(Vx_design_for_Column_beams), Math.Abs(MyCols(Column_Index).Load_Max(0).Vxx))
            V_column_y_for_design_MRD = Math.Max(Math.Abs(Vy_design_for_Column_beams), Math.Abs(MyCols(Column_Index).Load_Max(0).Vyy))


            'define if the column is on first floor...
            '4- Calculate n
            '###################################################################################################
            'when the column is at the first floor n = 1.1 (or 1.3 for DCH)
            '5- Calculate wd  this variable is parameter that reflects the shape of the diagram of the imposed
            '   chord rotation ?... towards the end of plastic deformations 
            '###################################################################################################
            Select Case Ductility
                ' Bln_First_Floor is set from whether the upper node index is 0 or 1. In this
                ' routine it is only written to the report.
                Case 0, 1
                    If MyCols(Column_Index).Node_index2 = 0 Or MyCols(Column_Index).Node_index2 = 1 Then
                        Bln_First_Floor = True
                    Else
                        Bln_First_Floor = False
                    End If

                Case 2
                    If MyCols(Column_Index).Node_index2 = 0 Or MyCols(Column_Index).Node_index2 = 1 Then
                        Bln_First_Floor = True
                    Else
                        Bln_First_Floor = True
                    End If
            End Select

            If Version_Show_Equations = True Then
                MyXML.MyRow.Add("<row><c><x v='" & lstr(437) & Bln_First_Floor & "'/></c></row>")
            End If

            '###################################################################################################
            '6- Define TB TC Td S(when soil and Spectrum is variable
            '###################################################################################################
            '############################################## SPECTRUM VALUES CALCULATIONS
            Calculate_TB_TC_TD_S_Spectrum_parameters(SoilClass, SpectrumType, Tb, Tc, TD, S)

            ' Return_mf_EC8 needs Tc from the spectrum call just above, so that call must come
            ' first.
            mf = Return_mf_EC8(Tc)
            ' vd_col is the normalized axial load |N|/(area·fcd) of the column, using
            ' Load_Max(0).N.
            vd_col = Return_vd_col_EC8(MyCols(Column_Index), hc, bc, Fcd, MyGeneralInfo)
            ' esyd is the design yield strain Fyd/E. Note that E is read from section 0.
            esyd = Return_esyd_EC8(Fyd, MyCols(Column_Index).Sections(0).E)

            '---------------------------------------------------------------------------------------------------
            ' NOTE:losd is "Lenth of section of stirrup for bending. We could consider two stirrup calculations
            ' for the two points of interstion. The code proposes A_loss (which represents losses of area that
            ' could be considered with the usage of only one stirrup...)
            '---------------------------------------------------------------------------------------------------

            hcore = Return_Section_Length_in_stirrups(MyCols(Column_Index), hc, MyCols(Column_Index).Sections(0).RSbot(0).C, MyCols(Column_Index).Sections(0).Rv.D, MyCols(Column_Index).Sections(0).N_stirrup_legs)

            ' N_stirrup receives the core dimension across bc from the same helper as hcore, which
            ' subtracts cover and stirrup diameter. From here on it is used as a length, not as a
            ' count.
            N_stirrup = Return_Section_Length_in_stirrups(MyCols(Column_Index), bc, MyCols(Column_Index).Sections(0).RSleft(0).C, MyCols(Column_Index).Sections(0).Rv.D, MyCols(Column_Index).Sections(0).N_stirrup_legs)

            'note that in x direction hc is taken in account

            '9- Calculate A_w_req
            'needs also the variables of vd,esyd, bc

            a_w_req = Return_a_w_required_EC8(mf, vd_col, esyd, bc, N_stirrup)

            '10- Calculate Lwd

            Lwd = Return_L_wd(MyCols(Column_Index).Sections(0).N_stirrup_legs, MyCols(Column_Index).Sections(0).N_stirrup_legs, N_stirrup, hcore)

            '11- Calculate TEMP A2_paremter First Design  ???????????????????
            'for now it needs fcd
            Temp_A2_parameter = Return_temp_A2_parameter_Shear_EC8(MyCols(Column_Index), Lwd, Asw, Fyd, N_stirrup, hcore, Fcd)

            '12- Calculate TEMP A1_parameter First Design parameter
            temp_A1_parameter = Return_Temp_A1_parameter_shear_EC8(N_stirrup, hcore, MyCols(Column_Index).Sections(0).N_stirrup_legs, MyCols(Column_Index).Sections(0).N_stirrup_legs)

            '14- Calculate the required bc... TO BE DONE IN THE SECOND DESIGN....
            a_w_req = a_w_req / (temp_A1_parameter * Temp_A2_parameter)

            ' a_w_req now holds the required confinement term divided by A1·A2. The coefficients
            ' of S² + B·S + C = 0 are built from it, and a positive root gives the confinement
            ' spacing Sx. Example: hcore = 20, N_stirrup = 20, a_w_req = 0.01 give B = −(16 + 40 +
            ' 40) = −96 and C = 1600. The roots are about 74.5 and 21.5, so Sx = 21.5, which
            ' becomes 21 after Int.
            a = 1.0#
            B = -(4.0# * hcore * N_stirrup * a_w_req + 2.0# * N_stirrup + 2.0# * hcore)
            QUAD_C = 4.0# * hcore * N_stirrup

            Dim extracted_A As Double
            Dim extracted_B As Double

            ' If the quadratic has no real solution, the routine ends here. No spacing, report row
            ' or position table is produced for this column.
            If Solve_Quadratic(extracted_A, extracted_B, a, B, QUAD_C) = False Then


                Exit Sub
                'EXIT THE FUnCTION
            Else
                ' When both roots are positive, the smaller one gives the tighter spacing. When
                ' only one is positive, that root is used. When neither is positive, the routine
                ' exits.
                If extracted_A > 0.0# And extracted_B > 0.0# Then
                    Sx = Math.Min(extracted_A, extracted_B)
                ElseIf extracted_A > 0.0# And extracted_B <= 0 Then
                    Sx = extracted_A
                ElseIf extracted_A <= 0.0# And extracted_B > 0 Then
                    Sx = extracted_B
                Else
                    Exit Sub
                End If
            End If

            ' Int truncates to the whole unit below, so Sx never lies above the root.
            Sx = Int(Sx)
            Sx0 = Sx

            '15- Calculate Smax
            Calc_Smax_Column_EC8(MyCols(Column_Index), Smax, Smax_crit, N_stirrup, hcore, MyGeneralInfo)

            ' The spacing limits are reported after the stirrup bar name, multiplied by 10.
            MyXMLline = "<row><c><x v='" & lstr(433) & MyCols(Column_Index).Sections(0).Rv.Name & "/" & Smax_crit * 10 & " '/></c></row>"
            MyXML.MyRow.Add(MyXMLline)

            MyXMLline = "<row><c><x v='" & lstr(434) & MyCols(Column_Index).Sections(0).Rv.Name & "/" & Smax * 10 & " '/></c></row>"
            MyXML.MyRow.Add(MyXMLline)


            ' One design shear, the larger of the X and Y values, is used for the load-based
            ' spacing. Both directions therefore get the same stirrup spacing.
            V_col_for_MRD = Math.Max(Math.Abs(V_column_x_for_design_MRD), Math.Abs(V_column_y_for_design_MRD))

            '18- calcSw_req....
            Calc_Req_shear_reinf_col_from_loads_EC8(MyCols(Column_Index), 0, pw_req, V_col_for_MRD, Sw_req, hc, bc, MyCode, Asw, MyI, Fywd, TEMP_String, MyXML)


            '19- Resolve the minimum of Sw_req Smax
            Sw_req = Int(Sw_req)
            ' General spacing is min(Sx, Sw_req, Smax), and critical-zone spacing is min(Sx,
            ' Sw_req, Smax_crit). Example: Sx = 21, Sw_req = 25, Smax = 30 and Smax_crit = 12 give
            ' Ssh = 21 and Ssh_crit = 12.
            Ssh = Math.Min(Sx, Sw_req)




            Ssh = Math.Min(Ssh, Smax)

            Ssh_crit = Math.Min(Sx, Sw_req)
            Ssh_crit = Math.Min(Ssh_crit, Smax_crit)

            ' Both sections receive the same values. The position table reads the start zone from
            ' section 0, and the end zone and general spacing from section 1.
            MyCols(Column_Index).Sections(1).Sh = Ssh
            MyCols(Column_Index).Sections(1).Sh_crit = Ssh_crit
            MyCols(Column_Index).Sections(0).Sh = Ssh
            MyCols(Column_Index).Sections(0).Sh_crit = Ssh_crit

            If Version_Show_Equations = True Then
                MyXML.MyRow.Add("<row><c><x v='" & lstr(141) & MyCols(Column_Index).Sections(0).Rv.Name & "/" & MyCols(Column_Index).Sections(0).Sh_crit * 10.0# & " '/></c></row>")
            End If
            ' Return_pw is evaluated twice, first with the critical spacing and then with the
            ' general one. Each result is only reported, and pw_calc is overwritten.
            pw_calc = Return_pw(MyCols(Column_Index).Sections(0), Asw, MyCols(Column_Index).Sections(0).Sh_crit, bc, Z, TEMP_String, MyI, MyXML)
            If Version_Show_Equations = True Then
                MyXML.MyRow.Add("<row><c><x v='" & lstr(439) & Math.Round(pw_calc * 100, 2) & " %'/></c></row>")
            End If
            If Version_Show_Equations = True Then
                MyXML.MyRow.Add("<row><c><x v='" & lstr(142) & MyCols(Column_Index).Sections(0).Rv.Name & "/" & MyCols(Column_Index).Sections(0).Sh * 10.0# & " '/></c></row>")
            End If
            pw_calc = Return_pw(MyCols(Column_Index).Sections(0), Asw, MyCols(Column_Index).Sections(0).Sh, bc, Z, TEMP_String, MyI, MyXML)
            If Version_Show_Equations = True Then
                MyXML.MyRow.Add("<row><c><x v='" & lstr(439) & Math.Round(pw_calc * 100, 2) & " %'/></c></row>")
            End If

            ' The stored integer spacings are truncated, so they never exceed Sh and Sh_crit.
            MyCols(Column_Index).Sections(1).Shear_Spacing = Int(MyCols(Column_Index).Sections(1).Sh)

            MyCols(Column_Index).Sections(1).Shear_Spacing_Critical = Int(MyCols(Column_Index).Sections(1).Sh_crit)

            MyCols(Column_Index).Sections(0).Shear_Spacing = Int(MyCols(Column_Index).Sections(0).Sh)

            MyCols(Column_Index).Sections(0).Shear_Spacing_Critical = Int(MyCols(Column_Index).Sections(0).Sh_crit)

            ' This value becomes distance_not_critical in the position table for the middle zone.
            MyCols(Column_Index).ShearReinfSpacing_NotCritical = MyCols(Column_Index).Sections(1).Sh

            ' This must run before L_rest is computed. It sets L_offser_Start to 0 and
            ' L_offset_End from the deepest beam, and both offsets are subtracted below.
            Define_Reinf_Drawing_Lengths_for_Column(MyCols(Column_Index), MyBeams, MyGeneralInfo)

            '7- Calculate L_conf = 0 ' (for Ductility medium no confinement, and for Length 

            'in the "Detailing of confinement in High Ductility ..." 

            Ltot = MyCols(Column_Index).L
            L = MyCols(Column_Index).Lcrit_Start 'could be also lcrit_end
            ' L_rest is the length left between the two critical zones after the offsets and the
            ' first-bar distances at both ends are removed. Example: Ltot = 3.0, L = 0.5, offsets
            ' 0 and 0.45, first bars 0.05 each give 3.0 − 1.0 − 0.45 − 0.1 = 1.45.
            L_rest = Ltot - 2 * L - MyCols(Column_Index).L_offser_Start - MyCols(Column_Index).L_offset_End - MyCols(Column_Index).L_first_bar_End - MyCols(Column_Index).L_first_bar_Start

            '' NEXT INDEX ->

            Calculate_shear_reinf_possition_table_columns(MyCols(Column_Index), Ltot, L, L_rest, MyGeneralInfo)

        End Sub

        ''' <summary>
        ''' Drawing offsets for the column: it finds the deepest beam whose start or end node equals
        ''' the column's upper node. It sets a zero start offset and an end offset of that depth
        ''' (converted with ConvDX) minus L_first_bar_End. Beams are matched here by node numbers,
        ''' not through Joints as in Return_Hclear.
        ''' </summary>
        Public Sub Define_Reinf_Drawing_Lengths_for_Column(ByRef MyCol As ConcreteElement, ByRef MyBeams() As ConcreteElement, ByRef MyGeneralInfo As ProjectInformation)
            Dim Junction_node As Integer
            Dim N_beams As Integer
            Dim i As Integer
            Dim j As Integer
            Dim Max_H_temp As Double
            Dim Beam_H() As Double
            Dim Beam_H_max As Double
            Dim Number_of_beams_incl As Integer

            Number_of_beams_incl = -1
            N_beams = MyBeams.GetUpperBound(0)

            For i = 0 To N_beams
                If MyCol.Node_index2 = MyBeams(i).Node_index1 Or MyCol.Node_index2 = MyBeams(i).Node_index2 Then
                    Number_of_beams_incl = Number_of_beams_incl + 1
                    ReDim Preserve Beam_H(Number_of_beams_incl)
                    Beam_H(Number_of_beams_incl) = MyBeams(i).Sections(0).H
                End If
            Next

            ' If no beam meets the node, Beam_H_max stays 0 and L_offset_End becomes
            ' −L_first_bar_End.
            If Number_of_beams_incl >= 0 Then
                Beam_H_max = Beam_H(0)
                For i = 0 To Number_of_beams_incl
                    If Beam_H(i) > Beam_H_max Then
                        Beam_H_max = Beam_H(i)
                    End If
                Next
            End If

            MyCol.L_offser_Start = 0.0#
            MyCol.L_offset_End = Beam_H_max * MyGeneralInfo.ConvDX - MyCol.L_first_bar_End

        End Sub

        ''' <summary>
        ''' Fills ShearReinfPosition with stirrup positions in three zones: the start critical zone,
        ''' the middle zone and the end critical zone. Each zone uses an equal step no larger than
        ''' its target spacing. Starting at L_first_bar_Start, the steps add up to 2·Ltemp_crit +
        ''' both offsets + Ltemp_rest, so the last stirrup lands L_first_bar_End below the column
        ''' length.
        ''' </summary>
        Public Sub Calculate_shear_reinf_possition_table_columns(ByRef MyCol As ConcreteElement, ByRef Ltot As Double,
                                                               ByRef Ltemp_crit As Double, ByRef Ltemp_rest As Double, ByRef MyGeneralInfo As ProjectInformation)
            Dim N_Sections_start As Integer
            Dim N_Sections_rest As Integer
            Dim N_Sections_end As Integer
            Dim i As Integer
            Dim Temp_Length_start As Double
            Dim temp_bar_distance_critical As Double
            Dim k_bar()
            Dim distance_critical As Double
            Dim temp_Start_critical_length As Double
            Dim temp_End_critical_length As Double
            Dim avg_distance_rest As Double
            Dim remained_bar As Double
            Dim temp_k As Double
            Dim step_k As Double
            Dim distance_not_critical As Double
            Dim Long_number As Integer
            Dim M_TEMP_String As String
            Dim rr As Double

            'Ltemp_crit is the critical length !!!

            distance_critical = MyCol.Sections(0).Sh_crit * MyGeneralInfo.ConvDX
            ' The start zone gets Int(length/spacing) + 2 points, so it has N − 1 gaps. Example:
            ' length 0.5 and spacing 0.1 give 7 points and a step of 0.5/6 ≈ 0.083.
            N_Sections_start = Int((Ltemp_crit + MyCol.L_offser_Start) / distance_critical) + 2.0#

            ' Any nonnegative quotient makes N_Sections_start at least 2, so the division by N − 1
            ' is nonzero.
            If N_Sections_start > 0 Then
                temp_bar_distance_critical = (Ltemp_crit + MyCol.L_offser_Start) / (N_Sections_start - 1)
            Else
                temp_bar_distance_critical = 0.0#
            End If

            ' The end zone uses section 1's critical spacing with Int + 1 steps, all placed after
            ' the middle zone. Example: 0.5 + 0.45 = 0.95 with a spacing of 0.1 gives 10 steps of
            ' 0.095.
            distance_critical = MyCol.Sections(1).Sh_crit * MyGeneralInfo.ConvDX
            N_Sections_end = Int((Ltemp_crit + MyCol.L_offset_End) / distance_critical) + 1.0#
            temp_End_critical_length = (Ltemp_crit + MyCol.L_offset_End) / N_Sections_end

            ' Middle zone example: Ltemp_rest = 1.45 and spacing 0.2 give Int(7.25) + 1 = 8 steps
            ' of 0.18125.
            distance_not_critical = MyCol.ShearReinfSpacing_NotCritical * MyGeneralInfo.ConvDX
            N_Sections_rest = Int(Ltemp_rest / distance_not_critical) + 1.0#
            avg_distance_rest = Ltemp_rest / N_Sections_rest

            ' Long_number is the last index. The array holds one start point, N_start − 1 start
            ' steps, N_rest middle steps and N_end end steps.
            Long_number = N_Sections_start + N_Sections_rest + N_Sections_end - 1

            ReDim MyCol.ShearReinfPosition(Long_number)
            MyCol.ShearReinfPosition(0) = MyCol.L_first_bar_Start

            ' Each zone continues from the previous entry, so the three loops must run in this
            ' order.
            For i = 1 To N_Sections_start - 1
                MyCol.ShearReinfPosition(i) = MyCol.ShearReinfPosition(i - 1) + temp_bar_distance_critical
            Next

            For i = N_Sections_start To N_Sections_start + N_Sections_rest - 1
                MyCol.ShearReinfPosition(i) = MyCol.ShearReinfPosition(i - 1) + avg_distance_rest
            Next

            For i = N_Sections_start + N_Sections_rest To Long_number
                MyCol.ShearReinfPosition(i) = MyCol.ShearReinfPosition(i - 1) + temp_End_critical_length
            Next

        End Sub

        ''' <summary>
        ''' Load-based stirrup spacing for a column: it gets the required ratio from the design
        ''' shear, with bc as width and Hc as effective depth. It then converts that ratio to a
        ''' spacing using the leg area Asw and the stirrup angle Alpha of the section chosen by
        ''' SectionIndex. Both pw_req and S_calc are returned ByRef.
        ''' </summary>
        Public Sub Calc_Req_shear_reinf_col_from_loads_EC8(ByRef MyCol As ConcreteElement, ByRef SectionIndex As Double,
                                                           ByRef pw_req As Double, ByRef V As Double, ByRef S_calc As Double,
                                                           ByRef Hc As Double, ByRef bc As Double, ByRef MyCode As ConcreteCode,
                                                           ByRef Asw As Double, ByRef MyI As ProjectInformation, ByRef fywd As Double,
                                                           ByRef TempS As String, ByRef MyXML As MyXML_Result)

            'Sw_calc ( parateretei )

            Dim S_temp As Double
            Dim MyXMLline As String ' As XmlElement

            Dim Hc_temp As Double

            Hc_temp = Hc

            pw_req = Return_pw_req_beam_EC8(V, MyCol, bc, Hc_temp, fywd, MyCode, MyXML, MyI)

            S_calc = Return_sw_calc_EC8(Asw, pw_req, bc, MyCol.Sections(SectionIndex).Alpha)

            ''XML


            If Version_Show_Equations = True Then
                ' The reported bar spacing is truncated to a whole number, as the caller does with
                ' Sw_req.
                S_temp = Int(S_calc)
                MyXML.MyRow.Add("<row><c><x v='" & lstr(135) & "S = " & Math.Round(S_calc, 3) & " cm'/></c></row>")
                MyXMLline = "<row><c><x v='" & lstr(136) & MyCol.Sections(SectionIndex).Rv.Name & "/" & S_temp & "'/></c></row>"
                MyXML.MyRow.Add(MyXMLline)
            End If

        End Sub

        ''' <summary>
        ''' Maximum stirrup spacings from the smaller core dimension, the longitudinal bar diameter
        ''' of RSbot(0), and a fixed limit scaled by the unit ratio in temp_d_long. Ductility 0 or 1
        ''' uses 8·bL, b0/2 and 17.5. Ductility 2 uses 6·bL, b0/3 and 12.5. Any other value leaves
        ''' Smax_crit unchanged. The general limit is min(20·bL, b0, 40) for all ductility values.
        ''' </summary>
        Public Sub Calc_Smax_Column_EC8(ByRef MyCol As ConcreteElement, ByRef Smax As Double, ByRef Smax_crit As Double, ByRef b0 As Double, ByRef h0 As Double, ByRef MyGeneralInfo As ProjectInformation)

            Dim b0min As Double
            Dim dbl_temp As Double
            Dim bL As Double
            Dim temp_d_long As Double
            Dim conv_factor As Double

            b0min = Math.Min(b0, h0)
            bL = MyCol.Sections(0).RSbot(0).R.D 'shear_reinforcement_preferences.Section_bar_long_diameter
            dbl_temp = MyCol.Sections(0).Rv.D 'shear_reinforcement_preferences.Section_Shear_diameter

            temp_d_long = UnitConvert(1).D / UnitConvert(MyGeneralInfo.UnitSystem - 1).D 'diameter coefficient!

            'A) Smax_CRite

            Select Case Ductility
                Case 0, 1
                    ' Example: bL = 1.6, b0min = 24 and temp_d_long = 1 give Smax_crit = min(12.8,
                    ' 12, 17.5) = 12. Smax = min(32, 24, 40) = 24.
                    Smax_crit = Math.Min(8.0# * bL, b0min / 2.0#)

                    Smax_crit = Math.Min(Smax_crit, 17.5 * temp_d_long)

                Case 2

                    Smax_crit = Math.Min(6.0# * bL, b0min / 3.0#)

                    Smax_crit = Math.Min(Smax_crit, 12.5 * temp_d_long) 'd_bw

            End Select
            'b) Smax_non_crit
            Smax = Math.Min(20.0# * bL, b0min)

            Smax = Math.Min(Smax, 40.0# * temp_d_long)

            ' Both limits are truncated to whole units, matching the Int applied to Sx and Sw_req
            ' before the minimum is taken.
            Smax = Int(Smax)
            Smax_crit = Int(Smax_crit)

        End Sub

        ''' <summary>
        ''' Example: b0 = h0 = 20 and four legs each way give 1 − (1/3 + 1/3)/3 ≈ 0.778. Equal legs
        ''' in both directions are what the main routine passes.
        ''' </summary>
        Public Function Return_Temp_A1_parameter_shear_EC8(ByRef b0 As Double, ByRef h0 As Double, ByRef nn As Double, ByRef nb As Double) As Double

            ' Each term is a side ratio divided by the number of leg gaps. One stirrup leg
            ' gives a zero divisor.
            Return_Temp_A1_parameter_shear_EC8 = 1.0# - (b0 / ((nn - 1) * h0) + h0 / ((nb - 1.0#) * b0)) / 3.0#
        End Function

        ''' <summary>
        ''' Ratio of stirrup force per unit length to core concrete strength,
        ''' Lwd·Aswd·fyd/(b0·h0·fcd). For Type 4 sections the divisor also carries π. Example: Lwd =
        ''' 160, Aswd = 0.5, fyd = 43.5, b0 = h0 = 20, fcd = 2 give 3480/800 = 4.35.
        ''' </summary>
        Public Function Return_temp_A2_parameter_Shear_EC8(ByRef MyCol As ConcreteElement, ByRef Lwd As Double, ByRef Aswd As Double, ByRef fyd As Double, ByRef b0 As Double, ByRef h0 As Double, ByRef fcd As Double) As Double
            If MyCol.Sections(0).Type = 4 Then
                Return_temp_A2_parameter_Shear_EC8 = Lwd * Aswd * fyd / (b0 * h0 * Math.PI * fcd)
            Else
                Return_temp_A2_parameter_Shear_EC8 = Lwd * Aswd * fyd / (b0 * h0 * fcd)
            End If


        End Function

        ''' <summary>
        ''' Total leg length: nb legs of length b0 plus nn legs of length h0. Example: 4·20 + 4·20 =
        ''' 160.
        ''' </summary>
        Public Function Return_L_wd(ByRef nb As Double, ByRef nn As Double, ByRef b0 As Double, ByRef h0 As Double) As Double
            Return_L_wd = nb * b0 + nn * h0
        End Function

        ''' <summary>
        ''' Required confinement term 30·mf·vd·esyd·bc/b0 − 0.035. Example: mf = 5, vd = 0.3, esyd =
        ''' 0.00217, bc = 30, b0 = 24 give 0.122 − 0.035 ≈ 0.087. Small axial loads make it
        ''' negative.
        ''' </summary>
        Public Function Return_a_w_required_EC8(ByRef mf As Double, ByRef vd As Double, ByRef esyd As Double, ByRef bc As Double, ByRef b0 As Double) As Double

            Return_a_w_required_EC8 = 30.0# * mf * vd * esyd * bc / b0 - 0.035

        End Function

        ''' <summary>
        ''' Core dimension inside the stirrups. For Type 4, hc is already a radius, so one cover and
        ''' one stirrup diameter are removed. Otherwise both sides are removed, for example 40 − 2·3
        ''' − 2·0.8 = 32.4.
        ''' </summary>
        Public Function Return_Section_Length_in_stirrups(ByRef MyCol As ConcreteElement, ByRef hc As Double, ByRef C As Double, ByRef Dw As Double, ByRef N_stirrups As Integer) As Double

            If MyCol.Sections(0).Type = 4 Then
                Return_Section_Length_in_stirrups = (hc) - C - Dw
            Else
                Return_Section_Length_in_stirrups = (hc) - 2.0# * C - 2.0# * Dw
            End If

        End Function

        ''' <summary>
        ''' Normalized axial force |N|/(hc·bc·fcd·ConvFY). For Type 4, hc = bc = radius, so hc·bc·π
        ''' is the circle area. Example: N = 600, hc·bc = 30·40, fcd = 2, ConvFY = 1 give 0.25.
        ''' </summary>
        Public Function Return_vd_col_EC8(ByRef MyCol As ConcreteElement, ByRef hc As Double, ByRef bc As Double, ByRef fcd As Double, ByRef MyGeneralInfo As ProjectInformation) As Double
            If MyCol.Sections(0).Type = 4 Then
                Return_vd_col_EC8 = Math.Abs(MyCol.Load_Max(0).N / (hc * bc * Math.PI * fcd * MyGeneralInfo.ConvFY))
            Else
                Return_vd_col_EC8 = Math.Abs(MyCol.Load_Max(0).N / (hc * bc * fcd * MyGeneralInfo.ConvFY))
            End If

        End Function

        Public Function Return_mf_EC8(ByRef TC As Double) As Double

            ' Example: q = 3, T = 0.4, Tc = 0.6 give 1 + 4·1.5 = 7. When T ≥ Tc the result is 5.
            ' T_in_Frame_plane must be set and nonzero beforehand.
            If TC > T_in_Frame_plane Then
                ' Both branches meet at TC = T_in_Frame_plane, where 1 + 2(q − 1) equals 2q − 1.
                ' The factor therefore changes continuously as the period crosses Tc.
                Return_mf_EC8 = 1 + 2 * (q_behavior - 1) * TC / T_in_Frame_plane
            Else
                Return_mf_EC8 = 2 * q_behavior - 1
            End If

        End Function

        ''' <summary>
        ''' Example: Fyd = 434.8 and Es = 200000 give a yield strain of about 0.00217.
        ''' </summary>
        Public Function Return_esyd_EC8(ByRef Fyd As Double, ByRef Es As Double) As Double

            Return_esyd_EC8 = Fyd / Es

        End Function


    End Class

End Module
