' Builds the longitudinal and shear design steps for a single reinforced concrete column, writing
' each step both to plain-text progress strings and to report rows in an XML result object.
' Calculate_Column_longitudinal_As_req drives the flow. It first writes the input-data block, then
' runs Calc_As_col_req once for the top end (section 1, load index 1) and once for the bottom end
' (section 0, load index 0). Each run turns design forces into chart parameters, reads the
' required omega, converts it to steel area and clamps that area between the code minimum and
' maximum. The larger of the two areas then places bars in both sections before the provided steel
' is reported. Companion routines bound rebar diameters and route shear design by the code flags
' IsEC2 and IsACI.
Option Strict Off
Option Explicit On

Imports VALRANO.ModDeclarations
Imports System.Math
Imports VALRANO.MOD_Concrete
Imports VALRANO.MODReinforcement
Imports VALRANO.MOD_ConcreteElements
Imports VALRANO.MOD_XmlResults
Imports VALRANO.MODprojectInfo
Imports VALRANO.MOD_ConcreteSerialz
Imports VALRANO.MOD_Maths
Imports VALRANO.MOD_ConcreteSections
Imports VALRANO.MOD_Machine_Learning
Imports VALRANO.Mod_Math


Partial Module MOD_RCsolver_Calculations

    Partial Public Class RCsolver




        '  ----------------------------------------------- NOT USED DURING AUTODESIGN PROCESS -----------------------------------------------
        Public Sub Create_input_data_string_for_Single_Column(ByRef MyCe As ConcreteElement,
                                                              ByRef MyI As ProjectInformation,
                                                              ByRef Is_part_of_frame As Boolean, ByRef MyXML As MyXML_Result,
                                                              ByRef MyCode As ConcreteCode)
            With MyCe
                Dim kt, Fcd, Fyd As Double
                ' kt is computed once here, printed in the header and then passed into the Fcd
                ' derivation below, so both use the same value.
                kt = Return_kt(MyI, MyCode)
                ' Only a standalone column gets the code and partial-factor header; a frame member
                ' instead gets the joint-name line further down.
                If Is_part_of_frame = False Then
                    '-------------------------------------------------------------------------------------------------------------
                    If Version_Show_Equations = False Then
                        MyXML.MyRow.Add("<row><c><x v='" & lstr(156) & "'/></c></row>")
                        MyXML.MyRow.Add("<row><c><x v='" & lstr(157) & "'/></c></row>")
                        MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
                    End If
                    MyXML.MyRow.Add("<row><c><x v='" & lstr(210) & "'/></c></row>") '   Design According Code's Rule:
                    MyXML.MyRow.Add("<row><c><x v='" & lstr(107) & Code_Selected_Str & lstr(108) & National_Annex_Selected_Str & "'/></c></row>")
                    ' The EC2 and ACI flags are tested independently, so each block appears only
                    ' when its own flag is set.
                    If MyCode.IsEC2 Then
                        MyXML.MyRow.Add("<row><c><x v=' γc = " & MyCode.gConc & "'/></c></row>")
                        MyXML.MyRow.Add("<row><c><x v=' γs = " & MyCode.gSteel & "'/></c></row>")
                        MyXML.MyRow.Add("<row><c><x v=' acc = " & MyCode.acc & "'/></c></row>")
                    End If
                    If MyCode.IsACI = True Then
                        MyXML.Add_SimpleEqual("Pure bending " & GREEK_PHI, "b", Round(MyCode.Fb, 3), " ACI 318-11")
                        MyXML.Add_SimpleEqual("Compression ties " & GREEK_PHI, "a", Round(MyCode.Fa, 3), " ACI 318-11")
                        MyXML.Add_SimpleEqual("Compression spiral " & GREEK_PHI, "as", Round(MyCode.FaSpriral, 3), " ACI 318-11")
                        MyXML.Add_SimpleEqual("Shear " & GREEK_PHI, "v", Round(MyCode.Fv, 3), " ACI 318-11")
                        MyXML.Add_SimpleEqual("Concrete strain at failure " & GREEK_Epsilon, "c", "0.003", " ACI 318-11")
                    End If
                    MyXML.MyRow.Add("<row><c><x v='" & lstr(152) & kt & "'/></c></row>")
                    MyXML.MyRow.Add("<row><c><x v=' eRu = " & MyCode.eTension & "'/></c></row>")
                    MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
                    MyXML.MyRow.Add("<row><c><x v='" & lstr(109) & "'/></c></row>")
                End If
                If Is_part_of_frame = True Then
                    MyXML.MyRow.Add("<row><c><x v='" & lstr(443) & Joints(.Node_index1).Name & lstr(442) & Joints(.Node_index2).Name & "'/></c></row>") '   Type [Current]   :    
                End If
                MyXML.MyRow.Add("<row><c><x v='" & lstr(211) & "L = " & .L & " " & MyI.UnitL & "'/></c></row>") '   Length of Column            :   

                ' Only types 0 and 4 produce a dimension row; any other section type leaves the
                ' dimensions out. A circular section keeps its diameter in H.
                Select Case .Sections(0).Type
                    Case 0 ' --------------------------------------------------- RECTANGULAR SECTION
                        MyXML.MyRow.Add("<row><c><x v='" & lstr(212) & "b = " & .Sections(0).Bf & " " & MyI.UnitL & " , h = " & .Sections(0).H & " " & MyI.UnitL & "'/></c></row>") '   Dimensions  Column      :   
                    Case 4 ' --------------------------------------------------- CIRCULAR SECTION
                        MyXML.MyRow.Add("<row><c><x v='" & lstr(213) & "D = " & .Sections(0).H & " " & MyI.UnitL & "'/></c></row>") '   Dimensions Column      :   
                End Select
                MyXML.MyRow.Add("<row><c><x v='" & lstr(214) & "'/></c></row>") '   Ultimate Combination            :   
                ' Load_Max(1) is listed first, and index 1 is what the longitudinal routine treats
                ' as the top end. The My label shows Myy and the Mz label shows Mxx.
                MyXML.MyRow.Add("<row><c><x v='" & lstr(215) & "M'/><s v='y'/><x v=' = " & .Load_Max(1).Myy & " " & MyI.UnitM & " , M'/><s v='z'/><x v=' = " & .Load_Max(1).Mxx & " " & MyI.UnitM & " , V'/><s v='y'/><x v=' = " & .Load_Max(1).Vyy & " " & MyI.UnitF & " , V'/><s v='z'/><x v=' = " & .Load_Max(1).Vxx & " " & MyI.UnitF & " , N = " & .Load_Max(1).N & " " & MyI.UnitF & "'/></c></row>")
                MyXML.MyRow.Add("<row><c><x v='" & lstr(216) & "M'/><s v='y'/><x v=' = " & .Load_Max(0).Myy & " " & MyI.UnitM & " , M'/><s v='z'/><x v=' = " & .Load_Max(0).Mxx & " " & MyI.UnitM & " , V'/><s v='y'/><x v=' = " & .Load_Max(0).Vyy & " " & MyI.UnitF & " , V'/><s v='z'/><x v=' = " & .Load_Max(0).Vxx & " " & MyI.UnitF & " , N = " & .Load_Max(0).N & " " & MyI.UnitF & "'/></c></row>")
                If MyCode.IsEC2 Then
                    MyXML.MyRow.Add("<row><c><x v=' fck = " & .Sections(0).Fc & " MPa'/></c></row>")
                    ' The Fcd and Fyd helpers also write their own derivation rows into MyXML, so
                    ' those rows fall between the fck and fyk lines.
                    Fcd = Return_Fcd_with_string(MyCe, 0, MyCode.gConc, MyCode.acc, kt, MyXML)
                    MyXML.MyRow.Add("<row><c><x v=' fyk = " & .Sections(0).Fy & " MPa'/></c></row>")
                    Fyd = Return_Fyd_with_string(MyCode, MyCe, 0, MyCode.gSteel, MyXML, MyI)
                End If
                If MyCode.IsACI = True Then
                    ' ACI strengths are rounded to the project's RoundF digits and labelled with
                    ' UnitFy.
                    MyXML.Add_SimpleEqual("f", "c", Round(MyCe.Sections(0).Fc, MyI.RoundF), MyI.UnitFy)
                    MyXML.Add_SimpleEqual("f", "y", Round(MyCe.Sections(0).Fy, MyI.RoundF), MyI.UnitFy)
                End If
                MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
                If Is_part_of_frame = False Then
                    MyXML.MyRow.Add("<row><c><x v='" & lstr(120) & "'/></c></row>")
                End If
            End With     ' End With  Element
        End Sub

        '***************************************************************************************
        '
        '***************************************************************************************
        Public Sub Calc_As_col_req(ByRef MyCE As ConcreteSection,
                                   ByRef As_req As Double,
                                   ByRef tempS As String, ByRef myI As ProjectInformation,
                                   ByRef MyCode As ConcreteCode, ByRef Resulted As Boolean,
                                   ByRef MyXML As MyXML_Result, ByRef Ned As Double,
                                   ByRef Mey As Double, ByRef Mez As Double, ByRef Column_Reinf_Type As Integer)
            Dim As_min, As_max, r_graph, v_col, d_div_h, mmy_col, mmz_col, As_Rot_Req, Fcd, b, h, B_st, D As Double
            Dim Fyd, Med_c As Double
            Dim fc, Fy As Double
            Dim found As Boolean
            With MyCE
                found = False
                ' Fcd first holds kt, which is then fed to Return_Fcd as its last argument before
                ' the variable is overwritten with the design strength.
                Fcd = Return_kt(myI, MyCode)
                Fcd = Return_Fcd(MyCE, MyCode.gConc, MyCode.acc, Fcd)


                ' For a circular section, b and h both become H/2, the radius; for example H = 40
                ' gives b = h = 20. Other sections use the web width Tw and the height.
                If .Type = 4 Then
                    b = .H / 2
                    h = .H / 2
                Else
                    b = .Tw
                    h = .H
                End If
                D = Return_D(MyCE)
                B_st = Return_B_st(MyCE)

                Fyd = Return_Fyd(MyCode, MyCE, MyCode.gSteel, myI)
                ' ACI 318 takes no partial factors, so the charts' strengths carry phi: the compression member's
                ' (spiral or tied) under axial compression, the bending one without.
                Dim Phi As Double = If(Ned > 0, If(.IsSpiral, MyCode.FaSpriral, MyCode.Fa), MyCode.Fb)
                ' The factors are applied only under ACI and before any chart parameter is formed,
                ' so every helper below sees the reduced strengths. The factor depends only on the
                ' sign of Ned: for example, Ned = 500 on a tied section uses Fa, while Ned = 0 or
                ' below uses Fb.
                If MyCode.IsACI Then Fcd *= Phi : Fyd *= Phi
                fc = .Fc
                Fy = .Fy
                d_div_h = Return_d_div_h(MyCE, h, tempS, Version_Show_Equations, MyXML)
                ' v_col is the axial parameter built from Ned, b, h and Fcd; its sign is flipped
                ' when it goes into the chart lookup below.
                v_col = Return_v_col(MyCE, Ned, b, h, Fcd, tempS, Version_Show_Equations, MyXML, myI)
                If .Type = 4 Then
                    Med_c = Return_Comp_Moment(Mey, Mez, myI, MyXML)
                    mmz_col = Return_mm_circ_col(Mey, b, h, Fcd, tempS, MyXML, myI)
                End If
                ' The reduced moments about both axes come from these helpers for every section
                ' type, using the b and h chosen above.
                mmy_col = Return_mmy_col(MyCE, Mey, b, h, Fcd, tempS, Version_Show_Equations, MyXML, myI)
                mmz_col = Return_mmz_col(MyCE, Mez, b, h, Fcd, tempS, Version_Show_Equations, MyXML, myI)
                '   Determine  ω
                found = Return_Graph_Omega(MyCE, Column_Reinf_Type, mmy_col, mmz_col, -v_col, d_div_h, r_graph, tempS, myI)
                ' On a failed lookup, As_req keeps whatever value the caller held and no minimum
                ' or maximum check runs.
                If Not found Then
                    MyXML.Add_SimpleText("Required omega could not be determined.")
                    Resulted = False
                    Exit Sub
                End If

                MyXML.Add_SimpleEqual("Required omega", "", Round(r_graph, 5), " from charts.")
                Dim ek_factor As Double
                ' The multiplier depends on the omega just read and on v_col, and it scales the
                ' area computed in Return_As_Rot_Req.
                ek_factor = Return_reduction_multiplier(r_graph, v_col, MyCode)

                As_Rot_Req = Return_As_Rot_Req(MyCE, r_graph, b, h, Fcd, Fyd, tempS, myI, ek_factor, MyXML)
                As_min = Return_As_col_min(MyCE, b, h, Fyd, Ned, tempS, myI, MyXML, MyCode)

                As_max = Return_As_col_max(MyCE, b, h, tempS, myI, MyXML, MyCode)
                As_req = As_Rot_Req
                ' The minimum is applied before the maximum, so the maximum wins when they
                ' conflict. For example, 5 with min 8 and max 40 gives 8, but min 50 with max 40
                ' gives 40.
                If As_req < As_min Then
                    As_req = As_min
                    MyXML.Add_SimpleText("Required col. reinforcement is smaller than min. Min. req. steel placed.")
                End If
                If As_req > As_max Then
                    As_req = As_max
                    MyXML.Add_SimpleText("Required col. reinforcement is greater than max. Max. permitted steel placed.")
                End If
                ' The text line uses the project area unit, while the XML row below always labels
                ' the value cm².
                tempS = tempS + "The required Reinforcement is As_req = " & Round(As_req, 3) & " " & myI.UnitA & vbCrLf

                MyXML.MyRow.Add("<row><c><x v='" & lstr(217) & "A'/><s v='s,req'/><x v=' = " & Round(As_req, 3) & " cm'/><e v='2'/></c></row>") ' Therefore total required bottom longitudinal reinforcement is :   
                ' Resulted becomes True only after a chart value was found and the clamping ran.
                Resulted = True
            End With
        End Sub
        Public Sub Calculate_Column_Provided_As(ByRef MyCe As ConcreteElement,
                                        ByRef As_req_Start As Double,
                                       ByRef As_req_End As Double,
                                       ByRef tempS As String, ByRef myI As ProjectInformation,
                                       ByRef MyCode As ConcreteCode,
                                       ByRef MyXML As MyXML_Result)
            Dim tNB As Integer
            Dim tAs_prov As Double
            Dim R11 As String
            Dim as_req_max As Double


            ' The element's own start and end fields are read rather than the parameters; the
            ' caller passes exactly those fields by reference, so the values match.
            as_req_max = Max(MyCe.As_required_start, MyCe.As_required_End)
            ' Both sections receive bars for the same area, so the two column ends end up with the
            ' same arrangement.
            MyCe.SetBarsFromAutoDesign(True, as_req_max, MyCe.Sections(0), Me, myI)
            MyCe.SetBarsFromAutoDesign(True, as_req_max, MyCe.Sections(1), Me, myI)

            ' Only section 0 and the first bar layer's rebar name are reported. The bar count is
            ' joined directly to the name with no space.
            tNB = MyCe.Sections(0).ReturnNumberOfBars()
            tAs_prov = MyCe.Sections(0).ReturnTotalLongBarArea()
            tAs_prov = Round(tAs_prov, 3)
            R11 = MyCe.Sections(0).RStop(0).R.Name
            tempS = tempS + ("Provided tensile reinforcement: " & tNB & R11 & " ( " & tAs_prov & " " & myI.UnitA & " )") & vbCrLf
            MyXML.MyRow.Add("<row><c><x v='" & lstr(149) & tNB & R11 & " ( " & tAs_prov & " cm'/><e v='2'/><x v=' )'/></c></row>")
        End Sub

        '/////////////////////////////////////////////////////////////
        'Column Design MED  ---- calculations
        '
        '/////////////////////////////////////////////////////////////
        Public Sub Calculate_Column_longitudinal_As_req(ByRef MyCE As ConcreteElement, ByRef Calcs_Resulted As Boolean, ByRef MyXML As MyXML_Result, ByRef MyCode As ConcreteCode, ByRef MyI As ProjectInformation)
            ' Variable Definition:
            Dim NED_s As Double
            Dim MEdY_s As Double
            Dim MEdZ_s As Double
            Dim NED_i As Double
            Dim MEdY_i As Double
            Dim MEdZ_i As Double
            Dim str As Double
            Dim Top_Resulted As Boolean
            With MyCE
                ' The full standalone header is written before either end is designed, because
                ' Is_part_of_frame is passed as False.
                Create_input_data_string_for_Single_Column(MyCE, MyI, False, MyXML, MyCode)

                ' The top progress string is assigned, not appended to, so each run discards the
                ' text from any earlier run.
                Calc_progress_S_Column_top = "***************************************" + vbCrLf
                Calc_progress_S_Column_top = Calc_progress_S_Column_top + "Longitudinal Reinforcement Calculations" + vbCrLf
                Calc_progress_S_Column_top = Calc_progress_S_Column_top + "***************************************" + vbCrLf
                Calc_progress_S_Column_top = Calc_progress_S_Column_top + " " + vbCrLf
                Calc_progress_S_Column_top = Calc_progress_S_Column_top + "Top Column Calculations" + vbCrLf
                Calc_progress_S_Column_top = Calc_progress_S_Column_top + "-----------------------" + vbCrLf
                Calc_progress_S_Column_top = Calc_progress_S_Column_top + " " + vbCrLf


                ''
                MyXML.MyRow.Add("<row><c><x v='" & lstr(218) & "'/></c></row>") '   Longitudinal Reinforcement Calculations:
                MyXML.MyRow.Add("<row><c><x v='*************************************************'/></c></row>")
                MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
                MyXML.MyRow.Add("<row><c><x v='" & lstr(219) & "'/></c></row>") '   Top Column Calculations:
                MyXML.MyRow.Add("<row><c><x v='---------------------------------'/></c></row>")
                ''
                NED_s = Return_Ned(MyCE, 1)
                ' Load index 1 pairs with Sections(1) and As_required_start, making "start" the
                ' top end here.
                MEdY_s = Return_MedY(MyCE, 1)
                MEdZ_s = Return_MedZ(MyCE, 1)

                Calc_As_col_req(MyCE.Sections(1), MyCE.As_required_start, Calc_progress_S_Column_top, MyI, MyCode, Top_Resulted, MyXML, NED_s, MEdY_s, MEdZ_s, MyCE.Column_Reinf_Type)

                ' The bottom progress string is also reset before Calc_As_col_req appends to it.
                Calc_progress_S_Column_bot = " " + vbCrLf
                Calc_progress_S_Column_bot = Calc_progress_S_Column_bot + "Bottom Column Calculations" + vbCrLf
                Calc_progress_S_Column_bot = Calc_progress_S_Column_bot + "--------------------------" + vbCrLf
                Calc_progress_S_Column_bot = Calc_progress_S_Column_bot + " " + vbCrLf

                ''
                MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
                MyXML.MyRow.Add("<row><c><x v='" & lstr(220) & "'/></c></row>") '   Bottom Column Calculations:
                MyXML.MyRow.Add("<row><c><x v='---------------------------------'/></c></row>")
                ''
                NED_i = Return_Ned(MyCE, 0)
                ' Load index 0 pairs with Sections(0) and As_required_End for the bottom end.
                MEdY_i = Return_MedY(MyCE, 0)
                MEdZ_i = Return_MedZ(MyCE, 0)

                ' Calcs_Resulted is combined with the top outcome, so it is True only when both
                ' calculations succeed.
                Calc_As_col_req(MyCE.Sections(0), MyCE.As_required_End, Calc_progress_S_Column_bot, MyI, MyCode, Calcs_Resulted, MyXML, NED_i, MEdY_i, MEdZ_i, MyCE.Column_Reinf_Type)
                Calcs_Resulted = Calcs_Resulted And Top_Resulted
                ' The larger area governs both ends. Because a failed end leaves its field
                ' unchanged, that field's earlier value still takes part in this maximum.
                str = Max(MyCE.As_required_start, MyCE.As_required_End)
                MyCE.SetBarsFromAutoDesign(True, str, MyCE.Sections(0), Me, MyI)
                MyCE.SetBarsFromAutoDesign(True, str, MyCE.Sections(1), Me, MyI)


                ' This call again places bars for the larger area and appends the provided-steel
                ' report to the bottom progress string, not the top one.
                Calculate_Column_Provided_As(MyCE, MyCE.As_required_start,
                                                       MyCE.As_required_End, Calc_progress_S_Column_bot, MyI,
                                                        MyCode, MyXML)
                MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
            End With
        End Sub

        'Max and min Found column Rebar
        Public Sub Find_maximum_minimum_Rebar_diameter_Columns(ByRef MyCE As ConcreteElement)
            Dim d1, d2 As Double
            'Find Diameter
            MyCE.RmaxTOP.D = 0
            MyCE.RmaxBOT.D = 0
            Dim i As Integer
            ' Only the first layer, RStop(0), of sections 0 and 1 is compared; RmaxBOT is reset
            ' here but never assigned.
            For i = 0 To 1
                If MyCE.Sections(i).RStop(0).R.D > MyCE.RmaxTOP.D Then
                    MyCE.RmaxTOP = MyCE.Sections(i).RStop(0).R
                End If
            Next i
            d1 = MyCE.RmaxTOP.D
            ' The lower bound is the largest found diameter minus 0.2; for example, 1.6 gives 1.4.
            ' Both values are then looked up in the Rebars table.
            d2 = d1 - 0.2
            MyCE.Rmax = RebarFromDiameter(Rebars, d1)
            MyCE.Rmin = RebarFromDiameter(Rebars, d2)
        End Sub
        ' Recal As min of columns if  revision of decision has been made
        Public Sub Recheck_All_Sections_And_Pass_Minimum_Diameter_if_less_than_Minimum_Columns(ByRef MyCE As ConcreteElement)
            Dim i, j As Integer
            ' Every layer of every section is checked against Rmin, which
            ' Find_maximum_minimum_Rebar_diameter_Columns sets, so that routine has to run first.
            ' Bars are only ever raised to Rmin, never reduced.
            For i = 0 To MyCE.Sections.GetUpperBound(0)
                For j = 0 To MyCE.Sections(i).RStop.GetUpperBound(0)
                    If MyCE.Sections(i).RStop(j).R.D < MyCE.Rmin.D Then
                        MyCE.Sections(i).RStop(j).R = MyCE.Rmin
                    End If
                Next j
            Next i
        End Sub
        Public Sub Calculate_Shear_Reinforcement_for_Column_Section(ByRef MyCE As ConcreteSection, ByRef TempS As String, ByRef MyXML As MyXML_Result, ByRef MyCode As ConcreteCode,
                                                          ByRef MyI As ProjectInformation, ByRef SectionIsAdequateForShearB As Boolean,
                                                          ByRef VE2 As Double, ByRef VE1 As Double, ByRef Naxial As Double, ByRef ElementType As Integer, ByRef Mu As Double)

            ' ACI is tested first, so it wins if both flags are set. If neither flag is set,
            ' nothing is designed and SectionIsAdequateForShearB is left as it was.
            If MyCode.IsACI = True Then
                ' Under ACI the beam routine is reused with its column flag set to True, and the
                ' shear argument is the larger absolute end value; for example, VE2 = -120 and VE1
                ' = 80 give 120.
                Calculate_Shear_Reinforcement_for_Beam_Section_ACI(MyCE, TempS, MyI, MyCode, SectionIsAdequateForShearB, MyXML, True, VE2, VE1, Naxial, Mu, Max(Abs(VE2), Abs(VE1)))
            ElseIf MyCode.IsEC2 = True Then
                ' The EC2 path receives ElementType but not Mu or the adequacy flag, so the flag
                ' keeps its incoming value on this path.
                Calculate_Shear_Reinforcement_for_Column_Section_EC2(MyCE, TempS, MyI, MyCode, MyXML, VE2, VE1, Naxial, ElementType)
            End If

        End Sub

    End Class

End Module
