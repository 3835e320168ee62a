' Sizes longitudinal tension reinforcement for concrete beam sections and picks a bar count for
' it. A required area is first taken from the moment calculation and raised to the code minimum,
' using Eurocode or ACI rules chosen by Code_Selected, and checked against a maximum where one is
' computed. The area is then turned into a whole number of bars of the section's first top or
' bottom layer. That count is raised for the ACI spacing limit and the number of stirrup legs. For
' beams, Calculate_Beam_longitudinal_As_req runs the three sections in the order left end, right
' end, midspan. It then unifies bar diameters across the element, in an order that must be kept
' because each step reads what the previous one set. For a standalone section,
' ConcreteSectionDirect_Calculate_As_req adds bars one at a time until an interaction-envelope
' check passes.
#Region "Imports"

Imports VALRANO.MOD_Concrete
Imports VALRANO.MOD_ConcreteElements

#End Region

Partial Module MOD_RCsolver_Calculations

    Partial Class RCsolver


#Region "Calculation of required longitudinal reinforcement"


        ''' <summary>
        ''' Writes the required area for one section of MyCE into As_req and appends report text to
        ''' TempS and rows to MyXML. Index 1 takes a midspan path, and any other index takes the end
        ''' path. Calc_resulted is False when the moment calculation fails or, at midspan under
        ''' Eurocode, when the minimum exceeds the maximum; As_req is then not assigned.
        ''' </summary>
        Public Sub ConcreteSection_Calculate_As_req(ByRef MyCE As ConcreteElement,
                                                   ByRef Section_index As Integer,
                                                   ByRef As_req As Double,
                                                   ByRef TempS As String,
                                                   ByRef MyI As ProjectInformation,
                                                   ByRef MyCode As ConcreteCode,
                                                   ByRef Calc_resulted As Boolean,
                                                   ByRef MyXML As MyXML_Result)

            Dim As_max As Double

            Dim As_min_eurocode As Double

            Dim As_min_ACI As Double

            Dim As_min_tot As Double

            ' Starts as the area required by the moment and is raised to each governing minimum in
            ' turn.
            Dim As_min_calc As Double

            Dim As_min_tension As Double

            Dim N_bars_provided As Integer

            ' Holds one bar's area as returned by the bar-count routine, then the total provided
            ' area once multiplied by the count.
            Dim As_bar As Double

            Dim Bary As String

            Dim IsSagging As Boolean

            ' A negative minimum moment marks the section as sagging. For example, Mxx = -35 gives
            ' True and Mxx = 12 leaves the default False.
            If MyCE.Load_Min(Section_index).Mxx < 0 Then
                IsSagging = True
            End If

            ' At the end sections a zero moment also counts as sagging, so an unloaded end is
            ' treated like a negative-moment one.
            If Section_index = 0 Or Section_index = 2 Then
                If MyCE.Load_Min(Section_index).Mxx <= 0 Then
                    IsSagging = True
                End If
            End If


            If Section_index = 1 Then

                ' The moment-based area is computed before any minimum, and the unrounded value
                ' goes into the report.
                As_min_calc = Return_As_calc(MyCE.Sections(Section_index), TempS, MyI, MyCode, Calc_resulted, MyXML, MyCE.Load_Min(Section_index).Mxx, IsSagging)

                TempS = TempS + Reports.lstr(121) & "As_req= " & As_min_calc & " " & MyI.UnitA & vbNewLine

                ' Leaving here skips the minimum checks and the bar placement, so As_req keeps
                ' whatever value the caller passed in.
                If Calc_resulted = False Then Exit Sub

                ' At midspan, Code_Selected 0 and 1 both take the EC2 branch and 2 takes the ACI
                ' branch.
                Select Case Code_Selected

                    Case 0, 1


                        As_max = EC2_Return_As_max(MyCE.Sections(Section_index), TempS, MyI, MyXML, IsSagging)

                        As_min_tension = EC2_Return_As_min(MyCE.Sections(Section_index), TempS, MyI, MyXML, IsSagging)


                        ' The larger of the moment area and the EC2 tension minimum governs. For
                        ' example, 4.2 and 5.1 give 5.1.
                        If As_min_tension > As_min_calc Then
                            As_min_calc = As_min_tension
                        End If


                        ' If even the governing minimum exceeds the EC2 maximum, no bars are
                        ' placed and the failure is reported only through Calc_resulted.
                        If As_min_calc > As_max Then
                            Calc_resulted = False
                            Exit Sub
                        End If


                    Case 2

                        ' The ACI minimum is compared against the moment area in the same way as
                        ' in the EC2 branch; no upper-limit comparison follows in this branch.
                        As_min_tension = ACI_BeamMinReinforcement(As_max, As_min_calc, MyCE.Sections(Section_index).Fc, MyCE.Sections(Section_index).Fy, MyCE.Sections(Section_index), MyXML, IsSagging, MyCode, MyI)

                        If As_min_tension > As_min_calc Then

                            As_min_calc = As_min_tension

                        End If

                End Select

                As_req = As_min_calc

                MyXML.MyRow.Add("<row><c><x v='" & Reports.lstr(121) & "A'/><s v='s,req'/><x v=' = " & As_min_calc & " cm'/><e v='2'/></c></row>")

                ' Fills N_bars_provided, As_bar and Bary. It also writes the count into the
                ' section's first tension layer.
                Beams_Return_Number_of_placed_bars(MyCE, Section_index, N_bars_provided, As_bar, Bary, As_min_calc, MyCode, MyXML, MyI)

                ' Repeats the stirrup-leg floor that the bar-count routine already applies, so the
                ' reported count is never below the number of legs.
                If N_bars_provided < MyCE.Sections(Section_index).N_stirrup_legs Then

                    N_bars_provided = MyCE.Sections(Section_index).N_stirrup_legs

                End If

                ' Converts one bar's area to the provided total. For example, 4 bars of 2.01 give
                ' 8.04, then rounded to three decimals.
                As_bar = N_bars_provided * As_bar

                As_bar = Math.Round(As_bar, 3)

                TempS = TempS & "Provided tensile reinforcement: " & N_bars_provided & Bary & " ( " & As_bar & " " & MyI.UnitA & " )" & vbNewLine

                MyXML.MyRow.Add("<row><c><x v='" & Reports.lstr(149) & N_bars_provided & Bary & " ( " & As_bar & " cm'/><e v='2'/><x v=' )'/></c></row>")

            Else

                ' At the end sections, Code_Selected 0 takes the ACI branch together with 2, while
                ' 1 alone takes Eurocode.
                Select Case Code_Selected

                    Case 0, 2

                        'ACI

                        As_min_ACI = ACI_BeamMinReinforcement(As_min_tot, As_min_calc, MyCE.Sections(Section_index).Fc, MyCE.Sections(Section_index).Fy, MyCE.Sections(Section_index), MyXML, IsSagging, MyCode, MyI)

                        As_min_calc = Return_As_calc(MyCE.Sections(Section_index), TempS, MyI, MyCode, Calc_resulted, MyXML, MyCE.Load_Min(Section_index).Mxx, IsSagging)

                        If Calc_resulted = False Then Exit Sub

                        As_req = As_min_calc

                        ' The larger of the moment area and the ACI minimum governs, rounded to
                        ' three decimals.
                        As_req = Math.Max(As_req, As_min_ACI)

                        As_req = Math.Round(As_req, 3)


                    Case 1

                        'Eurocode

                        As_min_eurocode = Return_As_min_calc_EC8(MyCE.Sections(Section_index), TempS, MyI, MyXML, True, False)
                        'ο ελάχιστος οπλισμος ορίζεται ως

                        Calc_Final_pmin_EC8(MyCE.Sections(Section_index), As_min_eurocode, MyXML, IsSagging)

                        ' Uses the module-level Elements_Columns and Joints collections along with
                        ' this element.
                        Calc_maximun_bar_diameter_for_Beam(MyCE, Elements_Columns, Joints, MyCode, TempS, MyXML, MyI)

                        As_min_calc = Return_As_calc(MyCE.Sections(Section_index), TempS, MyI, MyCode, Calc_resulted, MyXML, MyCE.Load_Min(Section_index).Mxx, IsSagging)

                        If Calc_resulted = False Then
                            Exit Sub
                        End If

                        ' For example, a moment area of 6.3 and an EC8 minimum of 4.8 give As_req
                        ' = 6.3.
                        As_req = Math.Max(As_min_calc, As_min_eurocode)

                        As_req = Math.Round(As_req, 3)


                End Select

                TempS = TempS & "So, As_req= " & As_req & MyI.UnitA & vbNewLine

                MyXML.MyRow.Add("<row><c><x v='" & Reports.lstr(121) & "A'/><s v='s,req'/><x v=' = " & As_req & " cm'/><e v='2'/></c></row>")

                ' Unlike the midspan path, the count is not floored again here; the floor inside
                ' the routine applies.
                Beams_Return_Number_of_placed_bars(MyCE, Section_index, N_bars_provided, As_bar, Bary, As_req, MyCode, MyXML, MyI)
                As_bar = N_bars_provided * As_bar
                As_bar = Math.Round(As_bar, 3)
                TempS = TempS & "Provided tensile reinforcement: " & N_bars_provided & Bary & " ( " & As_bar & " " & MyI.UnitA & " )" & vbNewLine
                MyXML.MyRow.Add("<row><c><x v='" & Reports.lstr(149) & N_bars_provided & Bary & " ( " & As_bar & " cm'/><e v='2'/><x v=' )'/></c></row>")

                ' Code_Selected 1 has no further step here.
                Select Case Code_Selected

                    Case 1

                End Select

            End If

        End Sub

        ''' <summary>
        ''' Turns As_req into a bar count for the section's first tension layer and returns the bar
        ''' area and name through the ByRef arguments. It writes the count back into that layer, so
        ''' the section itself changes.
        ''' </summary>
        Public Sub Beams_Return_Number_of_placed_bars(ByRef MyCE As ConcreteElement,
                                               ByRef Section_index As Integer,
                                               ByRef N_bars As Integer,
                                               ByRef As_bar As Double,
                                               ByRef Reinf_name As String,
                                               ByRef As_req As Double,
                                               ByRef CC As ConcreteCode,
                                               ByRef MyXML As MyXML_Result,
                                               ByRef MyI As ProjectInformation)

            ' The tension face is decided from the maximum moment, not the minimum used for
            ' IsSagging by the caller. The result is stored on the element and later read by
            ' pass_reinf_to_compressed_section.
            MyCE.IsTopReinforcement(Section_index) = Get_If_Top_Reinforcement(MyCE.Load_Max(Section_index).Mxx)

            If MyCE.IsTopReinforcement(Section_index) = False Then

                ' Only layer 0 of the chosen face is used for both the bar size and the count.
                As_bar = MyCE.Sections(Section_index).RSbot(0).R.Ast

                Reinf_name = MyCE.Sections(Section_index).RSbot(0).R.Name

            Else

                As_bar = MyCE.Sections(Section_index).RStop(0).R.Ast

                Reinf_name = MyCE.Sections(Section_index).RStop(0).R.Name

            End If

            ' Rounds up to whole bars. For example, 7.5 / 2.01 = 3.73 becomes 4, while an exact
            ' quotient such as 6.0 / 2.0 = 3 stays 3.
            Dim N_bars1 As Double = As_req / As_bar

            If Int(N_bars1) = N_bars1 Then

                N_bars = Int(N_bars1)

            Else

                N_bars = Int(N_bars1) + 1

            End If

            'Check for ACI maximum spacing of rebars

            If CC.IsACI = True Then

                Dim cc1 As Double

                Dim sb_max As Double

                If MyCE.IsTopReinforcement(Section_index) = False Then

                    cc1 = MyCE.Sections(Section_index).RSbot(0).C

                    sb_max = ACI_MaxTensileBarSpacing(MyCE.Sections(Section_index).Fy, cc1, MyCE.Sections(Section_index).RSbot(0).R, MyXML, MyI)

                Else

                    cc1 = MyCE.Sections(Section_index).RStop(0).C

                    sb_max = ACI_MaxTensileBarSpacing(MyCE.Sections(Section_index).Fy, cc1, MyCE.Sections(Section_index).RStop(0).R, MyXML, MyI)

                End If

                ' Divides the width inside the covers by the maximum ACI spacing. For example, Tw
                ' 40, cover 5 and sb_max 12 give 30 / 12 = 2.5, which is rounded up to 3.
                Dim N_bars2 As Double = (MyCE.Sections(Section_index).Tw - 2 * cc1) / sb_max

                ' A non-whole value is rounded up, e.g. 2.2 becomes 3, so assigning to the
                ' Integer N_bars through Math.Max keeps the whole number.
                If Int(N_bars2) <> N_bars2 Then N_bars2 = Int(N_bars2) + 1

                N_bars = Math.Max(N_bars, N_bars2)

            End If

            ' Each stirrup leg sets a lower bound on the bar count. For example, 2 bars needed
            ' with 4 legs gives 4.
            If N_bars < MyCE.Sections(Section_index).N_stirrup_legs Then

                N_bars = MyCE.Sections(Section_index).N_stirrup_legs

            End If

            ' Stores the final count on layer 0 of the tension face decided above.
            If MyCE.IsTopReinforcement(Section_index) = False Then

                MyCE.Sections(Section_index).RSbot(0).N = N_bars

            Else

                MyCE.Sections(Section_index).RStop(0).N = N_bars

            End If

        End Sub

        ''' <summary>
        ''' Follows the same bar-count rules as Beams_Return_Number_of_placed_bars, but the face
        ''' comes from IsTop and the section is not modified. The count is returned, and the
        ''' stirrup-leg floor applies only when OptCheckStirrupsB is True.
        ''' </summary>
        Public Function ConcreteSection_Return_Number_of_placed_bars(ByRef MySEC As ConcreteSection,
                                     ByRef MyP As PointLoading,
                                     ByRef As_bar As Double,
                                     ByRef Reinf_name As String,
                                     ByRef As_req As Double,
                                     ByRef CC As ConcreteCode,
                                     ByRef MyXML As MyXML_Result,
                                     ByRef IsTop As Boolean,
                                     ByRef OptCheckStirrupsB As Boolean,
                                     ByRef MyI As ProjectInformation) As Integer

            If IsTop = False Then

                As_bar = MySEC.RSbot(0).R.Ast

                Reinf_name = MySEC.RSbot(0).R.Name

            Else

                As_bar = MySEC.RStop(0).R.Ast

                Reinf_name = MySEC.RStop(0).R.Name

            End If

            Dim N_bars As Integer

            ' Rounds up in the same way, for example 9.2 / 3.14 = 2.93 becomes 3 bars.
            Dim N_bars1 As Double = As_req / As_bar

            If Int(N_bars1) = N_bars1 Then

                N_bars = Int(N_bars1)

            Else

                N_bars = Int(N_bars1) + 1

            End If

            'Check for ACI maximum spacing of rebars

            If CC.IsACI = True Then

                Dim cc1 As Double

                Dim sb_max As Double

                If IsTop = False Then

                    cc1 = MySEC.RSbot(0).C

                    sb_max = ACI_MaxTensileBarSpacing(MySEC.Fy, cc1, MySEC.RSbot(0).R, MyXML, MyI)

                Else

                    cc1 = MySEC.RStop(0).C

                    sb_max = ACI_MaxTensileBarSpacing(MySEC.Fy, cc1, MySEC.RStop(0).R, MyXML, MyI)

                End If

                Dim N_bars2 As Double = (MySEC.Tw - 2 * cc1) / sb_max

                If Int(N_bars2) <> N_bars2 Then N_bars2 = Int(N_bars2) + 1

                N_bars = Math.Max(N_bars, N_bars2)

            End If

            Dim Nstrlegs As Double

            ' When the option is off, the count can stay below the number of stirrup legs,
            ' including 0 when As_req is 0.
            If OptCheckStirrupsB = True Then

                Nstrlegs = MySEC.N_stirrup_legs

                If N_bars < Nstrlegs Then

                    N_bars = Nstrlegs

                End If

            End If

            Return N_bars

        End Function

        ''' <summary>
        ''' Ceiling division of the required area by one bar's area. For example, 10 / 3.14 = 3.18
        ''' gives 4, and 9.42 / 3.14 = 3 gives 3 only if the quotient is exactly whole.
        ''' </summary>
        Public Function Return_Nbars(ByRef As_Req As Double,
                                         ByRef As_Bar As Double) As Integer

            Dim N_bars1 As Double = As_Req / As_Bar

            If Int(N_bars1) = N_bars1 Then

                Return Int(N_bars1)

            Else

                Return Int(N_bars1) + 1

            End If

        End Function

#End Region

#Region "Element Design Optimization"


        'S1:Pass reinforcement to compressed section. For normally reinforced sections:
        Public Sub pass_reinf_to_compressed_section(ByRef MyCE As ConcreteElement)

            Dim j As Integer

            ' Must run after Find_maximum_minimum_Rebar_diameter, which sets RmaxTOP and RmaxBOT.
            ' Every section gets those bar types on both faces.
            For j = 0 To MyCE.Sections.GetUpperBound(0)

                ' Only the face that is not the tension face has its count reset to the number of
                ' stirrup legs; the tension count set earlier is kept.
                If MyCE.IsTopReinforcement(j) = True Then

                    'when mx>0 => the section is reinforced at the Top, so Minimum reinforcement at bottom
                    MyCE.Sections(j).RStop(0).R = MyCE.RmaxTOP
                    MyCE.Sections(j).RSbot(0).R = MyCE.RmaxBOT
                    MyCE.Sections(j).RSbot(0).N = MyCE.Sections(j).N_stirrup_legs

                Else

                    MyCE.Sections(j).RSbot(0).R = MyCE.RmaxBOT
                    MyCE.Sections(j).RStop(0).R = MyCE.RmaxTOP
                    MyCE.Sections(j).RStop(0).N = MyCE.Sections(j).N_stirrup_legs

                End If
            Next

        End Sub

        'S2:Find the minimum and maximum rebardiameter for the element.
        Public Sub Find_maximum_minimum_Rebar_diameter(ByRef MyCE As ConcreteElement)

            ' Clears the running maxima so that the comparisons below start from zero.
            MyCE.RmaxTOP.D = 0
            MyCE.RmaxBOT.D = 0

            ' Reads exactly sections 0 to 2 and only layer 0 of each face. The strict comparison
            ' keeps the first section when diameters tie.
            For t = 0 To 2

                If MyCE.Sections(t).RStop(0).R.D > MyCE.RmaxTOP.D Then
                    MyCE.RmaxTOP = MyCE.Sections(t).RStop(0).R
                End If

                If MyCE.Sections(t).RSbot(0).R.D > MyCE.RmaxBOT.D Then
                    MyCE.RmaxBOT = MyCE.Sections(t).RSbot(0).R
                End If

            Next

            Dim Dmax As Double = Math.Max(MyCE.RmaxBOT.D, MyCE.RmaxTOP.D)

            ' The smaller diameter is 0.2 below the larger, in the same units as D. For example,
            ' Dmax 2.0 gives Dmin 1.8.
            Dim Dmin As Double = Dmax - 0.2

            ' Both bars are looked up by diameter in the Rebars catalogue.
            MyCE.Rmax = RebarFromDiameter(Rebars, Dmax)

            MyCE.Rmin = RebarFromDiameter(Rebars, Dmin)

        End Sub

        'S3:Recheck for all sections if the diameter of reinforcement
        Public Sub Recheck_All_Sections_And_Pass_Minimum_Diameter_if_less_than_Minimum(ByRef MyCE As ConcreteElement)

            Dim j As Integer

            Dim N_TopBars As Integer

            Dim N_BotBars As Integer

            Dim s As Integer

            ' Unlike the diameter search, this covers every section and every layer. It relies on
            ' Rmin having been set by Find_maximum_minimum_Rebar_diameter.
            For j = 0 To MyCE.Sections.GetUpperBound(0)

                N_TopBars = MyCE.Sections(j).RStop.GetUpperBound(0)

                N_BotBars = MyCE.Sections(j).RSbot.GetUpperBound(0)

                For s = 0 To N_TopBars

                    ' Only the bar type is raised and the count is left as it is. For example,
                    ' with Rmin.D 1.8, a layer of 1.6 bars becomes 1.8 and a layer of 2.0 bars is
                    ' untouched.
                    If MyCE.Sections(j).RStop(s).R.D < MyCE.Rmin.D Then

                        MyCE.Sections(j).RStop(s).R = MyCE.Rmin

                    End If

                Next s

                For s = 0 To N_BotBars

                    If MyCE.Sections(j).RSbot(s).R.D < MyCE.Rmin.D Then

                        MyCE.Sections(j).RSbot(s).R = MyCE.Rmin

                    End If

                Next s

            Next

        End Sub


        Public Sub Calculate_Beam_longitudinal_As_req(ByRef MyCE As ConcreteElement,
                                                      ByRef Calcs_Resulted As Boolean,
                                              ByRef MyXML As MyXML_Result,
                                              ByRef MyCode As ConcreteCode,
                                              ByRef MyI As ProjectInformation)

            ' Collect the end-section results so that they can be combined with the midspan result
            ' at the end.
            Dim Left_Resulted, Right_Resulted As Boolean
            Try


                ' Builds the input-data part of the report before any calculation rows are added.
                Create_input_data_string_for_Single_beam(MyCE, MyI, False, MyXML, MyCode)

                ' Each section's log goes into its own module-level string, which is reset here
                ' rather than appended to.
                Calc_progress_S_Beam_Left = "***************************************" & vbNewLine

                Calc_progress_S_Beam_Left = Calc_progress_S_Beam_Left + "Longitudinal Reinforcement Calculations" & vbNewLine

                Calc_progress_S_Beam_Left = Calc_progress_S_Beam_Left + "***************************************" & vbNewLine

                Calc_progress_S_Beam_Left = Calc_progress_S_Beam_Left + " " & vbNewLine

                Calc_progress_S_Beam_Left = Calc_progress_S_Beam_Left + "Beam calculations at left edge" & vbNewLine

                Calc_progress_S_Beam_Left = Calc_progress_S_Beam_Left + "---------------------------" & vbNewLine

                Calc_progress_S_Beam_Left = Calc_progress_S_Beam_Left + " " & vbNewLine

                MyXML.MyRow.Add("<row><c><x v='" & Reports.lstr(122) & "'/></c></row>")

                MyXML.MyRow.Add("<row><c><x v='*************************************************'/></c></row>")

                MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")

                MyXML.MyRow.Add("<row><c><x v='" & Reports.lstr(123) & "'/></c></row>")
                MyXML.MyRow.Add("<row><c><x v='-----------------------------------------'/></c></row>")

                ' Section 0 is the left edge, and its required area is written into
                ' MyCE.As_required_start.
                Beams_Calculate_As_req(MyCE, 0, MyCE.As_required_start, Calc_progress_S_Beam_Left, MyI, MyCode, Left_Resulted, MyXML)

                Calc_progress_S_Beam_Right = " " & vbNewLine

                Calc_progress_S_Beam_Right = Calc_progress_S_Beam_Right + "Beam calculations at right edge" & vbNewLine

                Calc_progress_S_Beam_Right = Calc_progress_S_Beam_Right + "--------------------------------" & vbNewLine

                Calc_progress_S_Beam_Right = Calc_progress_S_Beam_Right + " " & vbNewLine

                MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")

                MyXML.MyRow.Add("<row><c><x v='" & Reports.lstr(124) & "'/></c></row>")
                MyXML.MyRow.Add("<row><c><x v='-----------------------------------------'/></c></row>")

                ' Section 2 is the right edge, and its required area is written into
                ' MyCE.As_required_End.
                Beams_Calculate_As_req(MyCE, 2, MyCE.As_required_End, Calc_progress_S_Beam_Right, MyI, MyCode, Right_Resulted, MyXML)

                Calc_progress_S_Beam_Middle = " " & vbNewLine

                Calc_progress_S_Beam_Middle = Calc_progress_S_Beam_Middle + "Beam Span Calculations" & vbNewLine

                Calc_progress_S_Beam_Middle = Calc_progress_S_Beam_Middle + "-----------------------" & vbNewLine

                Calc_progress_S_Beam_Middle = Calc_progress_S_Beam_Middle + " " & vbNewLine

                MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
                MyXML.MyRow.Add("<row><c><x v='" & Reports.lstr(125) & "'/></c></row>")

                MyXML.MyRow.Add("<row><c><x v='---------------------------------'/></c></row>")

                ' Midspan writes straight into Calcs_Resulted, and the next line ANDs in both edge
                ' results. The call also sets the face flag that the later steps read.
                Beams_Calculate_As_req(MyCE, 1, MyCE.As_required_middle, Calc_progress_S_Beam_Middle, MyI, MyCode, Calcs_Resulted, MyXML)
                Calcs_Resulted = Calcs_Resulted And Left_Resulted And Right_Resulted

                ' These three steps run even when a section failed. Their order matters because
                ' each one reads values set by the step before it.
                Find_maximum_minimum_Rebar_diameter(MyCE)

                pass_reinf_to_compressed_section(MyCE)

                Recheck_All_Sections_And_Pass_Minimum_Diameter_if_less_than_Minimum(MyCE)

            Catch ex As Exception

                ' Exceptions are shown in a message box and not rethrown; Calcs_Resulted is set
                ' to False.
                Calcs_Resulted = False

                MsgBox(ex.ToString)

            End Try

        End Sub

#End Region

#Region "ConcreteDetail Section Calculations"

        'for IsCircular calculations only!
        Public Function ConcreteSectionDirect_Calculate_As_req(ByRef MySEC As ConcreteSection,
                                                  ByRef TempS As String,
                                                  ByRef MyI As ProjectInformation,
                                                  ByRef MyCode As ConcreteCode,
                                                  ByRef MyP As PointLoading,
                                                  ByRef MyXML As MyXML_Result,
                                                  ByRef OptCheckStirrupNoBars As Boolean,
                                                  ByRef IsTopB As Boolean,
                                                  ByRef MsgBack As String,
                                                  ByRef As_req As Double,
                                                  ByRef MyConcCodeIndex As Integer,
                                                  ByRef RebarSteel() As MOD_Materials.StructuralMaterial,
                                                  ByRef Concrete() As MOD_Materials.StructuralMaterial,
                                                  ByRef MyGeneralInfo As ProjectInformation) As Boolean

            ' -1 marks "not found" until the optimization loop succeeds.
            As_req = -1

            Dim As_min_tension As Double = 0
            Dim Calc_resulted As Boolean
            ' With zero moment no tension steel is needed, so the area starts at 0 and the
            ' calculation counts as successful.
            If MyP.Mxx <> 0 Then
                As_min_tension = Return_As_calc(MySEC, TempS, MyI, MyCode, Calc_resulted, MyXML, MyP.Mxx, IsTopB)
            Else
                As_min_tension = 0
                Calc_resulted = True
            End If

            TempS = TempS + Reports.lstr(121) & "As_req= " & As_min_tension & " " & MyI.UnitA & vbNewLine

            Dim As_min_eurocode As Double

            Dim As_max As Double

            If Calc_resulted = False Then

                Return False

            End If

            Dim As_min As Double
            ' Reset so that only a passing envelope check in the loop below can make the function
            ' return True.
            Calc_resulted = False
            Select Case Code_Selected

                Case 2

                    'ACI

                    As_min = ACI_BeamMinReinforcement(As_min_eurocode, As_min_tension, MySEC.Fc, MySEC.Fy, MySEC, MyXML, IsTopB, MyCode, MyGeneralInfo)

                    ' The ACI upper limit is taken as 0.08 of the gross area MySEC.A. For example,
                    ' A = 1200 gives 96.
                    As_max = 0.08 * MySEC.A

                    If As_min > As_min_tension Then

                        As_min_tension = As_min

                    End If

                Case 0, 1

                    'Eurocode


                    If Not MySEC.Type = ConcreteSectionType.Circular Then

                        ' Circular sections skip both EC2 limits, and the maximum check below also
                        ' skips them.
                        As_max = EC2_Return_As_max(MySEC, TempS, MyI, MyXML, IsTopB)

                        As_min = EC2_Return_As_min(MySEC, TempS, MyI, MyXML, IsTopB)

                        If As_min > As_min_tension Then

                            As_min_tension = As_min

                        End If
                    End If

            End Select

            ' If the minimum exceeds the maximum, MsgBack explains why and the function returns
            ' False with As_req still -1.
            If Not MySEC.Type = ConcreteSectionType.Circular Then
                If As_min_tension > As_max Then

                    Calc_resulted = False

                    MsgBack = "Initial calculated area exceeds maximum permitted area of steel: AsMax = " & Math.Round(As_max, 4) & MyI.UnitA

                    Return False  'the section should be redimentioned

                End If
            End If

            MyXML.MyRow.Add("<row><c><x v='" & Reports.lstr(121) & "A'/><s v='s,req'/><x v=' = " & As_min_tension & " cm'/><e v='2'/></c></row>")

            Dim N_bars_provided As Integer

            Dim As_bar As Double

            Dim Bary As String

            ' The starting count for the loop, floored by stirrup legs only when
            ' OptCheckStirrupNoBars is set.
            N_bars_provided = ConcreteSection_Return_Number_of_placed_bars(MySEC, MyP, As_bar, Bary, As_min_tension, MyCode, MyXML, IsTopB, OptCheckStirrupNoBars, MyGeneralInfo)

            As_min = N_bars_provided * As_bar

            As_min = Math.Round(As_min, 3)

            TempS = TempS & "Provided tensile reinforcement: " & N_bars_provided & Bary & " ( " & As_min & " " & MyI.UnitA & " )" & vbNewLine

            'Full optimization is needed 

            Dim counter As Integer = 0

            ' Caps the loop at ten added bars. On reaching it, MsgBack is set and the function
            ' returns False.
            Dim MaxCountR As Integer = 10

            Dim Arebar As Double

            Dim MRatio As Double

            Dim TempSec As New MOD_ConcreteSections.ConcreteSection(0)


            Dim TempDetSec As New MOD_ConcreteDetailSection.ConcreteDetailedSection

            ' The loop changes only TempSec's bar count, so MySEC keeps its own count.
            MySEC.Copy(TempSec)

            ' Each pass rebuilds the detailed section with the current count and compares the
            ' design moment against the envelope capacity at axial load MyP.N.
            While (1)

                If counter = MaxCountR Then

                    MsgBack = "Maximum number of iterations for optimization reached. Nbars= " & N_bars_provided

                    Exit While

                End If

                If IsTopB = True Then

                    TempSec.RStop(0).N = N_bars_provided

                Else

                    TempSec.RSbot(0).N = N_bars_provided

                End If

                TempDetSec = New MOD_ConcreteDetailSection.ConcreteDetailedSection

                ' Design strengths are recomputed on the copy from the code's safety factors
                ' before the detailed section is built from it.
                TempSec.Fcd = Return_Fcd(TempSec, MyCode.gConc, MyCode.acc, MyCode.kt)

                TempSec.Fyd = Return_Fyd(MyCode, TempSec, MyCode.gSteel, MyI)

                TempDetSec.SetFromConcreteSection(TempSec, 0, True, True, True, 0, True, 1, Concrete, RebarSteel, MyI)

                Dim PHIMat As Double = GFRP_DesignCode.Return_PHI_MAT(True, True)

                TempDetSec.GenerateEnvelope(RebarSteel, Concrete, TempSec, MyCode, PHIMat, MyGeneralInfo, False)

                Dim PRDmaxNeg As Double
                Dim PRDmaxPos As Double
                Dim kProv As Double

                ' Fills the largest negative and positive moment capacities from the envelope for
                ' the given axial force.
                TempDetSec.DetermineAllowableMomentsFromEnvelope(PRDmaxNeg,
                                                                     PRDmaxPos,
                                                                     MyP.N,
                                                                     True)

                'compare moments
                kProv = 100

                ' Top reinforcement is checked against the positive capacity and bottom
                ' reinforcement against the negative capacity. A zero capacity leaves kProv at
                ' 100, which counts as a failure.
                If IsTopB Then

                    If Math.Abs(PRDmaxPos) > 0 Then

                        kProv = Math.Abs(MyP.Mxx) / Math.Abs(PRDmaxPos)

                    End If

                Else

                    If Math.Abs(PRDmaxNeg) > 0 Then

                        kProv = Math.Abs(MyP.Mxx) / Math.Abs(PRDmaxNeg)

                    End If

                End If

                ' A utilisation of 1 or less passes. For example, Mxx 80 against a capacity of 86
                ' gives 0.93, so As_req becomes Ast times the count, such as 3.14 × 5 = 15.7.
                If kProv <= 1 Then

                    If IsTopB = True Then

                        Arebar = TempSec.RStop(0).R.Ast * N_bars_provided

                    Else

                        Arebar = TempSec.RSbot(0).R.Ast * N_bars_provided

                    End If

                    As_req = Arebar

                    Calc_resulted = True

                    Exit While
                Else

                    ' For example, 80 against 70 gives 1.14, so one more bar is tried on the next
                    ' pass.
                    N_bars_provided += 1

                    counter += 1
                End If
            End While

            ' True only if some count up to the iteration cap passed; on success As_req holds the
            ' provided area.
            Return Calc_resulted


        End Function

#End Region

    End Class

End Module
