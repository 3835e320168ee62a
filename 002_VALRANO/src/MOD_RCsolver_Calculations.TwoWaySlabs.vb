' Computes and reports the reinforcement for a reinforced concrete slab, writing plain text into a
' ByRef string and report rows into MyXML.MyRow. Calculate_Slab_longitudinal_As_req is the entry
' point. It echoes the input data, runs Calculate_Provided_Reinf_slabs, and then hands the result
' to the slab's reinforcement store. Calculate_Provided_Reinf_slabs_Two_Way handles one section in
' two passes, y-y then x-x. Because every step appends to the same outputs, the order of calls
' fixes the order of the report.
Imports VALRANO.MOD_Concrete
Imports deepex2
Imports VALRANO.MOD_RC_Slab
Imports Csharp_CBIOS_DeepexLink
Imports VALRANO.MOD_RC_Beam
Imports VALRANO.MOD_RC_Column
Partial Module MOD_RCsolver_Calculations
    Partial Public Class RCsolver


        ''' <summary>
        ''' Order matters in each pass: set Direction, get the minimum steel, get the maximum
        ''' spacing, round it, then add edge bars. The y-y pass uses Rx(0) and Myy(1) and stores
        ''' S_x, while the x-x pass uses Ry(0) and Mx(1) and stores S_y.
        ''' </summary>
        Public Sub Calculate_Provided_Reinf_slabs_Two_Way(ByRef MyCE As Slab_RC, ByRef Section_index As Integer, ByRef TempS As String, ByRef TempUserCode_g As Double, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result, ByRef MyCode As ConcreteCode, ByRef RebarSteel() As StructuralMaterial)
            Dim dTop_X As Double, dTop_Y As Double, S_max_x As Double, S_max_y As Double
            Dim TempB As Double
            Dim As_use_x_bot As Double, As_use_x_top As Double
            Dim As_use_y_bot As Double, As_use_y_top As Double
            Dim As_min_x As Double, As_min_y As Double

            ' ConvS is the step that spacings are rounded down to, and it is reset from the unit
            ' system just below.
            Dim ConvS As Double = 5
            Dim ConvL As Double = 45
            Dim TempA(2) As Double, TempSx(2) As Double

            ' m_MN uses a step of 1 and cm_kN a step of 5. Any other system scales 5 by the ratio
            ' of UnitConvert(1).Dx to the Dx at index UnitSystem - 1, so MyI.UnitSystem must be at
            ' least 1.
            If MyI.UnitSystem = eUNIT_SYSTEM.m_MN Then
                ConvS = 1
            ElseIf MyI.UnitSystem = eUNIT_SYSTEM.cm_kN Then
                ConvS = 5
            Else
                ConvS = 5 * UnitConvert(1).Dx / UnitConvert(MyI.UnitSystem - 1).Dx
            End If

            ' ConvL keeps 45 when UnitSystem is 2 and is otherwise scaled by the same Dx ratio as
            ' ConvS.
            If MyI.UnitSystem = 2 Then
                ConvL = 45
            Else
                ConvL = 45 * UnitConvert(1).Dx / UnitConvert(MyI.UnitSystem - 1).Dx
            End If

            ' Calc_D_Slab fills the section's Dx and Dy, which are copied into TempA next, so it
            ' must run before any depth is read.
            Calc_D_Slab(MyCE, Section_index, MyCE.Sections(Section_index).Dx, MyCE.Sections(Section_index).Dy, MyI)
            TempA(0) = MyCE.Sections(Section_index).Dx
            TempA(1) = MyCE.Sections(Section_index).Dy
            TempS = TempS + "y-y direction calculations" & vbCrLf

            TempS = TempS + "Slab span" & vbCrLf
            ' Direction is set before the calls below because the edge-reinforcement routines
            ' receive it as their direction argument.
            MyCE.Sections(Section_index).Direction = eSlabDirection.y_y_top
            MyXML.MyRow.Add("<row><c><x v='" & lstr(311) & "'/></c></row>")                      '"Slab span"
            MyXML.MyRow.Add("<row><c><x v='******************************'/></c></row>")
            MyXML.MyRow.Add("<row><c><x v='" & lstr(306) & "'/></c></row>")
            MyXML.MyRow.Add("<row><c><x v='-------------'/></c></row>")
            ' As_min_x and As_use_x_top are filled by reference, and the returned TempB is fed
            ' into both the spacing routine and the edge routines of this pass.
            TempB = Slab_Return_As_min(MyCE, Section_index, As_min_x, As_use_x_top, TempA(0), TempS, MyI, MyXML, MyCode, TempUserCode_g)
            ' Returns the largest allowed spacing for bar Rx(0) under span moment Myy(1). It sets
            ' dTop_X by reference, and a positive value signals that compression steel would be
            ' required.
            S_max_x = Return_Smax_slab_Place(MyCE, Section_index, MyCE.Sections(Section_index).Rx(0), MyCE.Myy(1), TempB, As_use_x_bot, TempS, MyI, MyCode, MyXML, dTop_X, RebarSteel)
            ' Rounds down to a multiple of ConvS. For example, 173.4 with ConvS 5 gives Int(34.68)
            ' = 34, so the spacing becomes 170.
            MyCE.Sections(Section_index).S_x(0) = Int(S_max_x / ConvS) * ConvS
            ' Only a warning is emitted; the rounded spacing is still stored and the calculation
            ' continues.
            If dTop_X > 0.0# Then
                MyXML.Add_SimpleText("*** WARNING : SLAB NOT ADEQUATE")
                MyXML.Add_SimpleText("Moment loads on center X-X direction exceed max. permitted tensile reinforcement requirements")
                MyXML.Add_SimpleText("Compressive reinforcement required but current version does not place compression reinforcement on slabs")
                MyXML.Add_SimpleText("Please increase slab thickness!")
            End If
            TempSx(0) = MyCE.Sections(Section_index).S_x(0)
            TempS = TempS + "Provided Reinforcement X-X: " + MyCE.Sections(Section_index).Rx(0).Name + " / " & TempSx(0) & vbCrLf

            ' The row holds the label plus a fraction whose numerator is the bar name and whose
            ' denominator is the spacing.
            MyXML.MyRow.Add("<row><c><x v='" & lstr(307) & "'/></c>" & "<f v='0'><n><x v='" & MyCE.Sections(Section_index).Rx(0).Name & "'/></n><d><x v='" & TempSx(0) & "'/></d></f></row>")
            TempS = TempS + vbCrLf
            MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")

            ' EC2 is checked first, so it wins if both flags are set. If neither is set, no edge
            ' reinforcement is added. The ACI routine also takes TempB a second time and the
            ' spacing step ConvS.
            If MyCode.IsEC2 Then
                EC2_Calculate_Extra_Reinf_For_edges(MyCE, MyCE.Sections(Section_index).Direction, TempB, TempS, MyI, MyCode, MyXML, RebarSteel)
            ElseIf MyCode.IsACI Then
                ACI_Calculate_Reinf_For_edges(MyCE, MyCE.Sections(Section_index).Direction, TempB, TempS, MyI, MyCode, MyXML, TempB, ConvS, RebarSteel)
            End If

            TempS = TempS + "x-x direction" & vbCrLf
            TempS = TempS + "Slab span" & vbCrLf

            MyXML.MyRow.Add("<row><c><x v='" & lstr(312) & "'/></c></row>") 'Slab span"
            MyXML.MyRow.Add("<row><c><x v='*******************************'/></c></row>")
            MyXML.MyRow.Add("<row><c><x v='" & lstr(306) & "'/></c></row>")
            MyXML.MyRow.Add("<row><c><x v='-----------'/></c></row>")
            ' Switching Direction here makes the second pass and its edge routine work on the x-x
            ' top side.
            MyCE.Sections(Section_index).Direction = eSlabDirection.x_x_top
            ' TempA(1), the section's Dy, is the depth used for this pass.
            TempB = Slab_Return_As_min(MyCE, Section_index, As_min_y, As_use_y_top, TempA(1), TempS, MyI, MyXML, MyCode, TempUserCode_g)
            S_max_y = Return_Smax_slab_Place(MyCE, Section_index, MyCE.Sections(Section_index).Ry(0), MyCE.Mx(1), TempB, As_use_y_bot, TempS, MyI, MyCode, MyXML, dTop_Y, RebarSteel)
            MyCE.Sections(Section_index).S_y(0) = Int(S_max_y / ConvS) * ConvS
            If dTop_Y > 0.0# Then
                MyXML.Add_SimpleText("*** WARNING : SLAB NOT ADEQUATE")
                MyXML.Add_SimpleText("Moment loads on center Y-Y direction exceed max. permitted tensile reinforcement requirements")
                MyXML.Add_SimpleText("Compressive reinforcement required but current version does not place compression reinforcement on slabs")
                MyXML.Add_SimpleText("Please increase slab thickness!")
            End If
            TempSx(0) = MyCE.Sections(Section_index).S_y(0)
            ' No line break is appended here; the following line adds it.
            TempS = TempS + "Provided Reinforcement Y-Y: " + MyCE.Sections(Section_index).Ry(0).Name + " / " & TempSx(0)
            MyXML.MyRow.Add("<row><c><x v='" & lstr(307) & "'/></c>" & "<f v='0'><n><x v='" & MyCE.Sections(Section_index).Ry(0).Name & "'/></n><d><x v='" & TempSx(0) & "'/></d></f></row>")
            TempS = TempS + vbCrLf
            MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")

            If MyCode.IsEC2 Then
                EC2_Calculate_Extra_Reinf_For_edges(MyCE, MyCE.Sections(Section_index).Direction, TempB, TempS, MyI, MyCode, MyXML, RebarSteel)
            ElseIf MyCode.IsACI Then
                ACI_Calculate_Reinf_For_edges(MyCE, MyCE.Sections(Section_index).Direction, TempB, TempS, MyI, MyCode, MyXML, TempB, ConvS, RebarSteel)
            End If
        End Sub

        ''' <summary>
        ''' Writes the input echo: code factors, geometry, loads and material strengths. Nothing is
        ''' computed except what the fcd and fyd helpers report.
        ''' </summary>
        Public Sub Create_input_data_string_for_Single_Slab(ByRef MyCe As Slab_RC, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result, ByRef MyCode As ConcreteCode)
            Dim TempA As Double, TempB As Double
            Dim Kt As Double = Return_kt(MyI, MyCode)
            ' The explanatory rows 156 and 157 appear only when equations are hidden.
            If Version_Show_Equations = False Then
                MyXML.MyRow.Add("<row><c><x v='" & lstr(156) & "'/></c></row>")
                MyXML.MyRow.Add("<row><c><x v='" & lstr(157) & "'/></c></row>")
                MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
            End If
            MyXML.MyRow.Add("<row><c><x v='" & lstr(313) & "'/></c></row>")
            ' EC2 reports its partial factors and acc, while ACI reports its strength-reduction
            ' factors. Both blocks are skipped if neither flag is set.
            If MyCode.IsEC2 Then
                MyXML.MyRow.Add("<row><c><x v='" & lstr(107) & Code_Selected_Str & lstr(108) & National_Annex_Selected_Str & "'/></c></row>")
                MyXML.MyRow.Add("<row><c><x v=' " & ChrW(947) & "c = " & MyCode.gConc & "'/></c></row>")
                MyXML.MyRow.Add("<row><c><x v=' " & ChrW(947) & "s = " & MyCode.gSteel & "'/></c></row>")
                MyXML.MyRow.Add("<row><c><x v=' acc = " & MyCode.acc & "'/></c></row>")
            End If
            If MyCode.IsACI Then
                MyXML.Add_SimpleEqual("Pure bending " & GREEK_PHI, "b", Math.Round(MyCode.Fb, 3), " ACI 318-11")
                MyXML.Add_SimpleEqual("Compression ties " & GREEK_PHI, "a", Math.Round(MyCode.Fa, 3), " ACI 318-11")
                MyXML.Add_SimpleEqual("Compression spiral " & GREEK_PHI, "as", Math.Round(MyCode.FaSpriral, 3), " ACI 318-11")
                MyXML.Add_SimpleEqual("Shear " & GREEK_PHI, "v", Math.Round(MyCode.Fv, 3), " ACI 318-11")
                MyXML.Add_SimpleEqual("Concrete strain at failure " & GREEK_Epsilon, "c", "0.003", " ACI 318-11")
            End If
            MyXML.MyRow.Add("<row><c><x v='" & lstr(152) & "'/></c></row>")
            MyXML.MyRow.Add("<row><c><x v='" & lstr(153) & Kt & "'/></c></row>")
            MyXML.MyRow.Add("<row><c><x v=' eRu = " & MyCode.eTension & "'/></c></row>")
            MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")

            MyXML.MyRow.Add("<row><c><x v='" & lstr(109) & "'/></c></row>")
            ' The x and y subscripts of Lx and Ly are written as separate s elements between text
            ' runs.
            MyXML.MyRow.Add("<row><c><x v='" & lstr(332) & "L'/><s v='x'/><x v=' = " & MyCe.Lx & " " & MyI.UnitL & " , L'/><s v='y'/><x v=' = " & MyCe.Ly & " " & MyI.UnitL & "'/></c></row>")
            MyXML.MyRow.Add("<row><c><x v='" & lstr(314) & "h = " & MyCe.Sections(0).h & " " & MyI.UnitD & "'/></c></row>")
            MyXML.MyRow.Add("<row><c><x v='" & lstr(315) & "'/></c></row>")
            ' Indices 0 and 2 of Myy, Vy, Mx and Vx are shown as support values. Index 1 is the
            ' span moment, reported on the next rows and used by the spacing calculation.
            MyXML.MyRow.Add("<row><c><x v='" & lstr(316) & "M'/><s v='y'/><x v=' = " & MyCe.Myy(0) & " " & MyI.UnitM & " , V'/><s v='y'/><x v=' = " & MyCe.Vy(0) & " " & MyI.UnitF & "'/></c></row>")
            MyXML.MyRow.Add("<row><c><x v='" & lstr(317) & "M'/><s v='y'/><x v=' = " & MyCe.Myy(2) & " " & MyI.UnitM & " , V'/><s v='y'/><x v=' = " & MyCe.Vy(2) & " " & MyI.UnitF & "'/></c></row>")
            MyXML.MyRow.Add("<row><c><x v='" & lstr(318) & "M'/><s v='x'/><x v=' = " & MyCe.Mx(0) & " " & MyI.UnitM & " , V'/><s v='x'/><x v=' = " & MyCe.Vx(0) & " " & MyI.UnitF & "'/></c></row>")
            MyXML.MyRow.Add("<row><c><x v='" & lstr(319) & "M'/><s v='x'/><x v=' = " & MyCe.Mx(2) & " " & MyI.UnitM & " , V'/><s v='x'/><x v=' = " & MyCe.Vx(2) & " " & MyI.UnitF & "'/></c></row>")
            MyXML.MyRow.Add("<row><c><x v='" & lstr(320) & "M'/><s v='y'/><x v=' = " & MyCe.Myy(1) & " " & MyI.UnitM & " , M'/><s v='x'/><x v=' = " & MyCe.Mx(1) & " " & MyI.UnitM & "'/></c></row>")
            If MyCode.IsEC2 Then
                MyXML.MyRow.Add("<row><c><x v=' fck = " & MyCe.Sections(0).Fc & " " & MyI.UnitFy & "'/></c></row>")
                ' Section 0 supplies the strengths shown, and these helpers write their fcd and
                ' fyd derivations into MyXML.
                TempA = Return_Fcd_Slab_with_string(MyCe, 0, MyCode.gConc, MyCode.acc, Kt, MyXML)
                MyXML.MyRow.Add("<row><c><x v=' fyk = " & MyCe.Sections(0).Fy & " " & MyI.UnitFy & "'/></c></row>")
                TempB = Return_Fyd_slab_with_string(MyCe, 0, MyCode.gSteel, MyXML)
            End If
            If MyCode.IsACI Then
                MyXML.Add_SimpleEqual("f", "c", Math.Round(MyCe.Sections(0).Fc, MyI.RoundF), MyI.UnitFy)
                MyXML.Add_SimpleEqual("f", "y", Math.Round(MyCe.Sections(0).Fy, MyI.RoundF), MyI.UnitFy)
            End If
            MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
            MyXML.MyRow.Add("<row><c><x v='" & lstr(120) & "'/></c></row>")
        End Sub

        ''' <summary>
        ''' TempUserCode_g comes from the global ConcreteCodes(CurrentConcreteCode) entry, not from
        ''' the MyCode argument.
        ''' </summary>
        Public Sub Calculate_Slab_longitudinal_As_req(ByRef MyCE As Slab_RC, ByRef MyXML As MyXML_Result, ByRef MyCode As ConcreteCode, ByRef RebarSteel() As StructuralMaterial, ByRef MyI As ProjectInformation)
            Dim TempUserCode_g As Double
            TempUserCode_g = ConcreteCodes(CurrentConcreteCode).gConc
            Try
                ' The shared progress string is reset on every call, so earlier text is discarded.
                Calc_progress_S_Slab = "Slab Calculations" & vbCrLf
                Create_input_data_string_for_Single_Slab(MyCE, MyI, MyXML, MyCode)
                Calculate_Provided_Reinf_slabs(MyCE, Calc_progress_S_Slab, TempUserCode_g, MyI, MyXML, MyCode, RebarSteel)
                Dim TwoWay = True
                ' Under ACI, the reinforcement is passed on with TwoWay set to False; every other
                ' code passes True.
                If MyCode.IsACI Then TwoWay = False
                MyCE.Pass_To_SlabReinforcements(TwoWay, MyI)
            Catch ex As Exception
                MsgBox(ex.ToString)
            End Try
        End Sub

        ''' <summary>
        ''' Counts the bars over the length ConvLD at spacing S as Int(ConvLD / S) + 1 and
        ''' multiplies by one bar's area. For ConvLD 100 and S 15, that is Int(6.67) + 1 = 7 bars,
        ''' giving 7 * Ast. A zero S makes the quotient infinite, and the conversion to Integer then
        ''' throws.
        ''' </summary>
        Public Function Return_As_prov_from_spacing(ByRef S As Double, ByRef R As Rebar, ByRef MyI As ProjectInformation) As Double
            Dim n2 As Integer : n2 = Int(MyI.ConvLD / S) + 1 : Return n2 * R.Ast
        End Function
        Public Function Return_As_prov_String_from_spacing(ByRef S As Double, ByRef R As Rebar, ByRef As_prov As Double, ByRef TempS As String, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result) As String
            ' The spacing shown is S scaled by ConvDX / ConvDC, while As_prov is printed exactly
            ' as passed in.
            Dim TextExisting_Reinforcement_As As String, TempB As Double : TempB = MyI.ConvDX / MyI.ConvDC
            ' The same text is appended to TempS with a line break and is also returned to the
            ' caller.
            TextExisting_Reinforcement_As = "Existing Reinforcement: " + R.Name + "/" & S * TempB & " (" & As_prov & " " & MyI.UnitA & " )" : TempS += TextExisting_Reinforcement_As + vbCrLf
            Dim TempAdd_S As String = "<row><c><x v='" & lstr(322) & "'/></c>"
            TempAdd_S += "<f v='0'><n><x v='" & R.Name & "'/></n><d><x v='" & S * TempB & "'/></d></f></row>" : MyXML.MyRow.Add(TempAdd_S)
            Return TextExisting_Reinforcement_As
        End Function

        Public Function Return_Extra_reinf_String(ByRef S As Double, ByRef R As Rebar, ByRef TempS As String, ByRef MyXML As MyXML_Result) As String
            ' Unlike the existing-reinforcement text, this spacing is scaled by a fixed 10 rather
            ' than by a unit ratio. Two line breaks are added to TempS.
            Dim TextExtra_Reinforcement_As As String : TextExtra_Reinforcement_As = "Extra Reinforcement: " + R.Name + "/" & S * 10 : TempS += TextExtra_Reinforcement_As + vbCrLf : TempS = TempS + vbCrLf
            Dim TempAdd_S As String = "<row><c><x v='" & lstr(322) & "'/></c>"
            ' A blank row follows the fraction row to separate it from the next block.
            TempAdd_S += "<f v='0'><n><x v='" & R.Name & "'/></n><d><x v='" & S * 10 & "'/></d></f></row>" : MyXML.MyRow.Add(TempAdd_S) : MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
            Return TextExtra_Reinforcement_As
        End Function
        Public Sub XML_report_AddSpacedReinforcement(ByRef initText As String, ByRef R As Rebar, ByRef S As Double, ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation)
            ' The spacing is written unscaled, and the unit follows it with no space.
            MyXML.Add_SimpleText(initText + R.Name + "/" & S & MyI.UnitD)
        End Sub
    End Class
End Module
