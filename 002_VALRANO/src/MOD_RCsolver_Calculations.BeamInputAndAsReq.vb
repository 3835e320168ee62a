' Builds the input-data part of the reinforced-concrete beam report and works out the required and
' placed tension steel at one section of a beam. The input routine appends header, code factors,
' geometry, loads and material rows to MyXML.MyRow, with the standalone-only parts gated by
' Is_part_of_frame. Beams_Calculate_As_req takes a section index (0 and 2 are the ends, 1 is
' midspan), picks a minimum and maximum steel rule by Code_Selected, and limits the computed area
' by them. It then asks Beams_Return_Number_of_placed_bars for a bar layout and reports the
' provided area both in TempS and in MyXML.
Imports VALRANO.Mod_Math
Imports VALRANO.Reports

Partial Module MOD_RCsolver_Calculations
    Partial Public Class RCsolver


        Public Sub Create_input_data_string_for_Single_beam(ByRef MyCe As ConcreteElement, ByRef MyI As ProjectInformation, ByRef Is_part_of_frame As Boolean, ByRef MyXML As MyXML_Result, ByRef MyCode As ConcreteCode)

            ' kt is computed once up front because both the header row (lstr 152) and the design
            ' concrete strength further down use it.
            Dim kt As Double = Return_kt(MyI, MyCode)

            ' The code header, partial factors and closing row are written only for a standalone
            ' beam, so a frame report can repeat this routine per member without duplicating them.
            If Not Is_part_of_frame Then
                If Not Version_Show_Equations Then
                    MyXML.MyRow.Add("<row><c><x v='" & lstr(156) & "'/></c></row>")
                    MyXML.MyRow.Add("<row><c><x v='" & lstr(157) & "'/></c></row>")
                    MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
                End If
                MyXML.MyRow.Add("<row><c><x v='" & lstr(106) & "'/></c></row>")
                MyXML.MyRow.Add("<row><c><x v='" & lstr(107) & Code_Selected_Str & lstr(108) & National_Annex_Selected_Str & "'/></c></row>")
                ' IsEC2 and IsACI are tested separately, so a code with neither flag gets no
                ' factor rows at all.
                If MyCode.IsEC2 Then
                    MyXML.MyRow.Add("<row><c><x v=' γc = " & MyCode.gConc & "'/></c></row>")
                    MyXML.MyRow.Add("<row><c><x v=' γs = " & MyCode.gSteel & "'/></c></row>")
                    MyXML.MyRow.Add("<row><c><x v=' acc = " & MyCode.acc & "'/></c></row>")
                End If

                If MyCode.IsACI Then
                    MyXML.Add_SimpleEqual("Pure bending " & GREEK_PHI, "b", CStr(Math.Round(MyCode.Fb, 3)), " ACI 318-11")
                    MyXML.Add_SimpleEqual("Compression ties " & GREEK_PHI, "a", CStr(Math.Round(MyCode.Fa, 3)), " ACI 318-11")
                    MyXML.Add_SimpleEqual("Compression spiral " & GREEK_PHI, "as", CStr(Math.Round(MyCode.FaSpriral, 3)), " ACI 318-11")
                    MyXML.Add_SimpleEqual("Shear " & GREEK_PHI, "v", CStr(Math.Round(MyCode.Fv, 3)), " ACI 318-11")
                    MyXML.Add_SimpleEqual("Concrete strain at failure " & GREEK_Epsilon, "c", "0.003", " ACI 318-11")
                End If


                ' The eRu row is written for every code, not only EC2, because it sits outside
                ' both code checks.
                MyXML.MyRow.Add("<row><c><x v='" & lstr(152) & CStr(kt) & "'/></c></row>")
                MyXML.MyRow.Add("<row><c><x v=' eRu = " & MyCode.eTension & "'/></c></row>")
                MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
                MyXML.MyRow.Add("<row><c><x v='" & lstr(109) & "'/></c></row>")
            End If


            ' In a frame, the member is identified by the names of its two end joints, looked up
            ' through Node_index1 and Node_index2.
            If Is_part_of_frame Then MyXML.MyRow.Add("<row><c><x v='" & lstr(441) & Joints(MyCe.Node_index1).Name & lstr(442) & Joints(MyCe.Node_index2).Name & "'/></c></row>")
            MyXML.MyRow.Add("<row><c><x v='" & lstr(110) & "L = " & MyCe.L & " " & MyI.UnitL & "'/></c></row>")
            ' Only Sections(0) is reported, so the geometry shown is that of the first section
            ' even when the element has several. A section type not listed here writes no geometry
            ' row.
            Select Case MyCe.Sections(0).Type
                Case ConcreteSectionType.Rectangle
                    MyXML.MyRow.Add("<row><c><x v='Column Section: Rectangular section, b'/><s v='w'/><x v=' = " & MyCe.Sections(0).Bf & " " & MyI.UnitL & " , h = " & MyCe.Sections(0).H & " " & MyI.UnitL & "'/></c></row>")
                    MyXML.MyRow.Add("<row><c><x v='" & lstr(111) & "b'/><s v='w'/><x v=' = " & MyCe.Sections(0).Bf & " " & MyI.UnitL & " , h = " & MyCe.Sections(0).H & " " & MyI.UnitL & "'/></c></row>")
                Case ConcreteSectionType.General
                    MyXML.MyRow.Add("<row><c><x v='" & lstr(112) & "b'/><s v='eff'/><x v=' = " & MyCe.Sections(0).Bf & " " & MyI.UnitL & " , b'/><s v='w'/><x v=' =" & MyCe.Sections(0).Tw & " " & MyI.UnitL & " , h = " & MyCe.Sections(0).H & " " & MyI.UnitL & "'/></c></row>")
                Case ConcreteSectionType.Tsection
                    MyXML.MyRow.Add("<row><c><x v='" & lstr(113) & "b'/><s v='eff'/><x v=' = " & MyCe.Sections(0).Bf & " " & MyI.UnitL & " , b'/><s v='w'/><x v=' =" & MyCe.Sections(0).Tw & " " & MyI.UnitL & " , h = " & MyCe.Sections(0).H & " " & MyI.UnitL & "'/></c></row>")
                Case ConcreteSectionType.Ushape
                    MyXML.MyRow.Add("<row><c><x v='" & lstr(114) & "b'/><s v='eff'/><x v=' = " & MyCe.Sections(0).Bf & " " & MyI.UnitL & " , b'/><s v='w'/><x v=' =" & MyCe.Sections(0).Tw & " " & MyI.UnitL & " , h = " & MyCe.Sections(0).H & " " & MyI.UnitL & "'/></c></row>")
                Case ConcreteSectionType.Circular
                    MyXML.MyRow.Add("<row><c><x v='" & lstr(115) & "b'/><s v='eff'/><x v=' = " & MyCe.Sections(0).Bf & " " & MyI.UnitL & " , b'/><s v='w'/><x v=' =" & MyCe.Sections(0).Tw & " " & MyI.UnitL & " , h = " & MyCe.Sections(0).H & " " & MyI.UnitL & "'/></c></row>")
            End Select
            MyXML.MyRow.Add("<row><c><x v='" & lstr(116) & "'/></c></row>")
            ' The three rows follow section order 0, 1, 2. Moments come from Load_Max and shears
            ' from Load_Min, and the middle row carries no shear.
            MyXML.MyRow.Add("<row><c><x v='" & lstr(117) & "M = " & MyCe.Load_Max(0).Mxx & " " & MyI.UnitM & " , V = " & MyCe.Load_Min(0).Vyy & " " & MyI.UnitF & "'/></c></row>")
            MyXML.MyRow.Add("<row><c><x v='" & lstr(118) & "M = " & MyCe.Load_Max(1).Mxx & " " & MyI.UnitM & "'/></c></row>")
            MyXML.MyRow.Add("<row><c><x v='" & lstr(119) & "M = " & MyCe.Load_Max(2).Mxx & " " & MyI.UnitM & " , V = " & MyCe.Load_Min(2).Vyy & " " & MyI.UnitF & "'/></c></row>")

            If MyCode.IsEC2 Then
                MyXML.MyRow.Add("<row><c><x v=' fck = " & MyCe.Sections(0).Fc & " " & MyI.UnitFy & "'/></c></row>")
                ' fcd is derived with accBending rather than the acc printed in the header,
                ' together with kt.
                Dim fcd As Double = Return_Fcd_with_string(MyCe, 0, MyCode.gConc, MyCode.accBending, kt, MyXML)

                MyXML.MyRow.Add("<row><c><x v=' fyk = " & MyCe.Sections(0).Fy & " " & MyI.UnitFy & "'/></c></row>")
                Dim fyd As Double = Return_Fyd_with_string(MyCode, MyCe, 0, MyCode.gSteel, MyXML, MyI)
                MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
            End If
            If MyCode.IsACI Then
                ' ACI strengths are rounded to MyI.RoundF decimals before display. Math.Round uses
                ' round-half-to-even by default.
                MyXML.Add_SimpleEqual("f", "c", Math.Round(MyCe.Sections(0).Fc, MyI.RoundF), MyI.UnitFy)
                MyXML.Add_SimpleEqual("f", "y", Math.Round(MyCe.Sections(0).Fy, MyI.RoundF), MyI.UnitFy)
            End If


            If Not Is_part_of_frame Then
                MyXML.MyRow.Add("<row><c><x v='" & lstr(120) & "'/></c></row>")
            End If
        End Sub

        ''' <summary>
        ''' Works out the required tension steel at one section, writes it to As_req and appends the
        ''' bars placed to TempS and MyXML.
        ''' </summary>
        Public Sub Beams_Calculate_As_req(ByRef MyCE As ConcreteElement, ByRef Section_index As Integer, ByRef As_req As Double, ByRef TempS As String, ByRef MyI As ProjectInformation, ByRef MyCode As ConcreteCode, ByRef Calc_resulted As Boolean, ByRef MyXML As MyXML_Result)
            Dim As_max As Double
            Dim As_min As Double
            Dim As_calc As Double
            Dim No_of_bars As Integer
            Dim Bar_area As Double
            Dim A_temp As Double
            Dim Bar_diameter As String
            Dim Is_A As Boolean
            ' Is_A flags a hogging moment. At the end sections (0 and 2) a moment of exactly zero
            ' is also treated as hogging, while at midspan zero stays sagging.
            If MyCE.Load_Min(Section_index).Mxx < 0 Then Is_A = True
            If Section_index = 0 Or Section_index = 2 Then
                If MyCE.Load_Min(Section_index).Mxx <= 0 Then Is_A = True
            End If

            If Section_index = 1 Then
                ' TempS gets the As_req line before Calc_resulted is checked, so a failed
                ' calculation still leaves that text behind.
                As_calc = Return_As_calc(MyCE.Sections(Section_index), TempS, MyI, MyCode, Calc_resulted, MyXML, MyCE.Load_Min(Section_index).Mxx, Is_A)
                TempS = TempS & lstr(121) & "As_req= " & As_calc & " " & MyI.UnitA & vbCrLf
                If Not Calc_resulted Then Exit Sub
                ' Code_Selected 0 and 1 use the EC2 limits here and 2 uses the ACI minimum. Any
                ' other value skips the limits and keeps the raw As_calc.
                Select Case Code_Selected
                    Case 0, 1
                        As_max = EC2_Return_As_max(MyCE.Sections(Section_index), TempS, MyI, MyXML, Is_A)
                        As_min = EC2_Return_As_min(MyCE.Sections(Section_index), TempS, MyI, MyXML, Is_A)
                        ' The minimum governs by raising As_calc. Exceeding As_max instead aborts
                        ' with Calc_resulted False, and As_req is left unchanged for the caller.
                        If As_min > As_calc Then As_calc = As_min
                        If As_calc > As_max Then
                            Calc_resulted = False
                            Exit Sub
                        End If
                    Case 2
                        ' A_temp is still 0 here, since it is only filled after the bars are
                        ' chosen.
                        As_min = ACI_BeamMinReinforcement(A_temp, As_calc, MyCE.Sections(Section_index).Fc, MyCE.Sections(Section_index).Fy, MyCE.Sections(Section_index), MyXML, Is_A, MyCode, MyI)
                        If As_min > As_calc Then As_calc = As_min
                End Select
                As_req = As_calc
                ' The MyXML row hardcodes a cm² unit, while the TempS line above uses MyI.UnitA.
                MyXML.MyRow.Add("<row><c><x v='" & lstr(121) & "A'/><s v='s,req'/><x v=' = " & As_calc & " cm'/><e v='2'/></c></row>")
                Beams_Return_Number_of_placed_bars(MyCE, Section_index, No_of_bars, Bar_area, Bar_diameter, As_calc, MyCode, MyXML, MyI)
                ' At midspan the bar count is raised to at least the number of stirrup legs, so
                ' each leg has a longitudinal bar at its corner. For example, 2 bars with 4 legs
                ' become 4.
                If No_of_bars < MyCE.Sections(Section_index).N_stirrup_legs Then No_of_bars = MyCE.Sections(Section_index).N_stirrup_legs
                ' The provided area is the count times the single-bar area, rounded to 3 decimals.
                ' For example, 4 bars of 2.011 give 8.044.
                A_temp = No_of_bars * Bar_area
                A_temp = Math.Round(A_temp, 3)
                TempS = TempS & "Provided tensile reinforcement: " & No_of_bars & Bar_diameter & " ( " & A_temp & " " & MyI.UnitA & " )" & vbCrLf
                MyXML.MyRow.Add("<row><c><x v='" & lstr(149) & No_of_bars & Bar_diameter & " ( " & A_temp & " cm'/><e v='2'/><x v=' )'/></c></row>")
            Else
                ' This constant is passed as the last argument of Return_As_min_calc_EC8 below.
                Const Add_3d4_on_line_1_in_EC8_as_design_steel As Boolean = False
                Select Case Code_Selected
                    ' At the end sections, codes 0 and 2 share this branch. The minimum is
                    ' computed before Return_As_calc runs, so it sees As_calc and A_temp still at
                    ' 0.
                    Case 0, 2
                        As_min = ACI_BeamMinReinforcement(A_temp, As_calc, MyCE.Sections(Section_index).Fc, MyCE.Sections(Section_index).Fy, MyCE.Sections(Section_index), MyXML, Is_A, MyCode, MyI)
                        As_calc = Return_As_calc(MyCE.Sections(Section_index), TempS, MyI, MyCode, Calc_resulted, MyXML, MyCE.Load_Min(Section_index).Mxx, Is_A)
                        As_max = EC2_Return_As_max(MyCE.Sections(Section_index), TempS, MyI, MyXML, Is_A)
                        If Not Calc_resulted Then Exit Sub
                        ' Here the maximum clamps the value instead of failing, and the minimum is
                        ' applied last, so it wins if it exceeds As_max. For example, calc 12, max
                        ' 10, min 3 gives 10, while calc 2, max 10, min 3 gives 3.
                        As_req = Math.Min(As_calc, As_max)
                        As_req = Math.Max(As_req, As_min)
                        As_req = Math.Round(As_req, 3)
                    Case 1
                        ' Under Code_Selected 1 the ends use the EC8 minimum with no upper cap.
                        ' The beam's maximum bar diameter is also checked against Elements_Columns
                        ' and Joints before As_calc is found.
                        As_min = Return_As_min_calc_EC8(MyCE.Sections(Section_index), TempS, MyI, MyXML, True, Add_3d4_on_line_1_in_EC8_as_design_steel)
                        Calc_Final_pmin_EC8(MyCE.Sections(Section_index), As_min, MyXML, Is_A)
                        Calc_maximun_bar_diameter_for_Beam(MyCE, Elements_Columns, Joints, MyCode, TempS, MyXML, MyI)
                        As_calc = Return_As_calc(MyCE.Sections(Section_index), TempS, MyI, MyCode, Calc_resulted, MyXML, MyCE.Load_Min(Section_index).Mxx, Is_A)
                        If Not Calc_resulted Then Exit Sub
                        As_req = Math.Max(As_calc, As_min)
                        As_req = Math.Round(As_req, 3)
                End Select
                ' TempS puts UnitA directly after the number with no space between them.
                TempS = TempS & "So, As_req= " & As_req & MyI.UnitA & vbCrLf

                MyXML.MyRow.Add("<row><c><x v='" & lstr(121) & "A'/><s v='s,req'/><x v=' = " & As_req & " cm'/><e v='2'/></c></row>")
                ' Unlike midspan, the end sections apply no stirrup-leg floor to the bar count.
                Beams_Return_Number_of_placed_bars(MyCE, Section_index, No_of_bars, Bar_area, Bar_diameter, As_req, MyCode, MyXML, MyI)
                A_temp = No_of_bars * Bar_area
                A_temp = Math.Round(A_temp, 3)
                TempS = TempS & "Provided tensile reinforcement: " & No_of_bars & Bar_diameter & " ( " & A_temp & " " & MyI.UnitA & " )" & vbCrLf
                MyXML.MyRow.Add("<row><c><x v='" & lstr(149) & No_of_bars & Bar_diameter & " ( " & A_temp & " cm'/><e v='2'/><x v=' )'/></c></row>")
            End If
        End Sub


    End Class
End Module
