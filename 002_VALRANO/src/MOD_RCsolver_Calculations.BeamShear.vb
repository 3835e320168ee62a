' Works out stirrup spacing for reinforced concrete beams and, through helpers, for columns, and
' writes each step both to a plain-text progress string and to XML report rows.
' Calculate_Shear_Reinforcement_for_Beam checks the left edge (section 0) and the right edge
' (section 2), handles the middle section (1) separately, and sends each section to the ACI or EC2
' routine for the design code that is active. The EC2 routine compares the shear with the concrete
' capacity. It then either sets minimum spacings or caps a calculated spacing with the spacing
' helpers, writing the results back into the section's Sv and Sv_crit through ByRef arguments. The
' beam routine then copies those values into the Shear_Spacing fields and, when every section is
' adequate, builds the stirrup position table. TempS and MyXML are only appended to, and equation
' rows are added only when Version_Show_Equations is set.
Partial Module MOD_RCsolver_Calculations
    Partial Public Class RCsolver

#Region "Progress Strings"


#End Region


#Region "Shear Return Functinos - both Columns and Beams"

        ''' <summary>
        ''' Finds the spacing s' at which the given stirrup area Asw just meets the minimum ratio:
        ''' s' = Asw / (ρw,min · bw · sinα). For example, Asw = 1.0, ρw,min = 0.001, bw = 25 and α =
        ''' 90° give sin = 1 and s' = 1.0 / 0.025 = 40. If α = 0 or ρw,min = 0, Double division
        ''' gives Infinity rather than an exception, and the Math.Min calls in Return_Final_Spacing
        ''' then ignore this limit.
        ''' </summary>
        Public Function Return_Calculated_maximum_Spacing(ByRef MyCE As ConcreteSection, ByRef Asw As Double, ByRef bw As Double, ByRef pw_min As Double, ByRef TempS As String, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result) As Double
            Dim alfa As Double
            alfa = MyCE.Alpha

            Dim alfa_rad As Double
            ' Math.Sin works in radians, so the section angle in degrees is converted first, e.g.
            ' 90° becomes π/2.
            alfa_rad = alfa * Math.PI / 180.0

            'compute smax,calc:
            Dim Smax_calc As Double
            Smax_calc = Asw / (pw_min * bw * Math.Sin(alfa_rad))

            TempS = TempS & "Resulting maximum distance between stirrups:" & vbCrLf
            TempS = TempS & "s'= Αsw / (ρw,min bw sinα) = " & Math.Round(Smax_calc, 3) & " " & MyI.UnitD & vbCrLf

            If Version_Show_Equations Then

                MyXML.MyRow.Add("<row><c><x v='" & lstr(139) & "'/></c></row>")


                Dim S As Object

                S = "<row><c><x v='s'/><e v='|'/></c><f v='0'><n><x v='Asw'/></n><d><x v='ρ'/><s v='w,min'/><x v=' · b'/><s v='w'/><x v=' · sinα'/></d></f><c><x v=' = " & Math.Round(Smax_calc, 3) & " cm'/></c></row>"
                MyXML.MyRow.Add(S)

            End If


            Return Smax_calc
        End Function

        ''' <summary>
        ''' Returns the spacing limit 0.75·d, where d comes from Return_D, e.g. d = 46 gives 34.5.
        ''' The progress text shows the value without a unit, while the XML row adds MyI.UnitD.
        ''' </summary>
        Public Function Return_Maximum_Spacing(ByRef MyCE As ConcreteSection, ByRef TempS As String, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result) As Double
            Dim d As Double
            d = Return_D(MyCE)

            Dim Smax As Double
            Smax = 0.75 * d
            TempS = TempS & "Maximum distance between stirrups:" & vbCrLf
            TempS = TempS & "Smax = 0.75 d = " & Math.Round(Smax, 3) & vbCrLf

            If Version_Show_Equations Then

                MyXML.MyRow.Add("<row><c><x v='" & lstr(140) & "'/></c></row>")


                Dim s As Object
                s = "<row><c><x v='S'/><s v='max'/><x v=' = 0.75 · d = " & Math.Round(Smax, 3) & MyI.UnitD & "'/></c></row>"
                MyXML.MyRow.Add(s)

            End If

            Return Smax
        End Function

        ''' <summary>
        ''' Takes the smallest of four limits: the spacing from the shear calculation (S_calc), s'
        ''' from the minimum ratio, 0.75·d and the fixed cap of 60. The two helpers are called in
        ''' this order, so the report lists s' before Smax. For example, S_calc = 18.3, s' = 40 and
        ''' Smax = 34.5 give 18.3.
        ''' </summary>
        Public Function Return_Final_Spacing(ByRef MyCE As ConcreteSection, ByRef Asw As Double, ByRef bw As Double, ByRef pw_min As Double, ByRef S_calc As Double, ByRef z As Double, ByRef TempS As String, ByRef Myi As ProjectInformation, ByRef MyXML As MyXML_Result) As Double
            Dim Smax_calc As Double
            Dim Smax As Double
            Dim SFinal As Double

            Smax_calc = Return_Calculated_maximum_Spacing(MyCE, Asw, bw, pw_min, TempS, Myi, MyXML)
            Smax = Return_Maximum_Spacing(MyCE, TempS, Myi, MyXML)

            SFinal = Math.Min(S_calc, Smax_calc)
            SFinal = Math.Min(SFinal, Smax)
            SFinal = Math.Min(SFinal, 60.0)
            Return SFinal

        End Function
        ''' <summary>
        ''' Column spacing taken from the first bottom bar's diameter f: Smax = min(20·f, 40), then
        ''' limited by S_calc·10. For example, f = 1.6 gives 32, and S_calc = 15 gives 150, so Smax
        ''' = 32. That yields Sh = 3.2, Sh_crit = Int(19.2)/10 = 1.9 and Smax_crit = 19. The value
        ''' returned is on the ×10 scale, not the scale of S_calc.
        ''' </summary>
        Public Function Return_Final_Spacing_Columns(ByRef MyCE As ConcreteSection, ByRef Asw As Double, ByRef bw As Double, ByRef pw_min As Double, ByRef S_calc As Double, ByRef z As Double, ByRef TempS As String, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result) As Double
            Dim Smax_calc As Double
            Dim Smax As Double
            Dim SFinal As Double

            Dim d_ratio As Double = 1
            If MyI.UnitSystem = 1 Then
                'do nothing
            ElseIf MyI.UnitSystem = 2 Then
                d_ratio = 10
            Else
                d_ratio = 10 * UnitConvert(1).D / UnitConvert(MyI.UnitSystem - 1).D
            End If

            Dim f As Double = MyCE.RSbot(0).R.D


            Smax = Math.Min(20 * f, 40)

            Smax = Math.Min(S_calc * 10.0, Smax)

            ' Int rounds down, so the stored spacings are whole numbers on the ×10 scale before
            ' the division by 10, which keeps one decimal on the section's scale.
            MyCE.Sh = Int(Smax) / 10
            MyCE.Sh_crit = Int(0.6 * Smax) / 10
            Dim Smax_crit As Double = MyCE.Sh_crit * 10
            SFinal = Int(Smax) * 10

            Dim s_final1, s_final2 As String
            s_final2 = MyCE.Rv.Name & " / " & Smax
            s_final1 = MyCE.Rv.Name & " / " & Smax_crit

            TempS = TempS & "Provided shear reinf. inside the critical length: " & s_final1 & vbCrLf
            TempS = TempS & "Provided shear reinf. outside the critical length: " & s_final2 & vbCrLf


            MyXML.MyRow.Add("<row><c><x v='" & lstr(141) & "'/></c>" & "<f v='0'><n><x v='" & MyCE.Rv.Name & "'/></n><d><x v='" & Smax_crit & "'/></d></f>" & "</row>")
            MyXML.MyRow.Add("<row><c><x v='" & lstr(142) & "'/></c>" & "<f v='0'><n><x v='" & MyCE.Rv.Name & "'/></n><d><x v='" & Smax & "'/></d></f>" & "</row>")


            Return Smax
        End Function

        ''' <summary>
        ''' Picks the spacing routine by ElementType. For 0 (beam), the final spacing is stored in
        ''' Sv_crit and then truncated and scaled, e.g. 18.3 becomes Int(18.3)·10 = 180, and the
        ''' text reads "name / 180". For 1 (column), the function leaves after the column routine
        ''' has set MyCE.Sh and Sh_crit, so the string result is Nothing. Any other value leaves
        ''' SpacingNow at 0.
        ''' </summary>
        Public Function Return_Placed_Shear_Reinf_String(ByRef MyCE As ConcreteSection, ByRef Asw As Double, ByRef bw As Double, ByRef pw_min As Double, ByRef S_calc As Double, ByRef z As Double, ByRef TempS As String, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result, ByRef ElementType As Integer) As String


            Dim SpacingNow As Double
            Select Case ElementType
                Case 0
                    SpacingNow = Return_Final_Spacing(MyCE, Asw, bw, pw_min, S_calc, z, TempS, MyI, MyXML)
                    MyCE.Sv_crit = SpacingNow
                Case 1
                    SpacingNow = Return_Final_Spacing_Columns(MyCE, Asw, bw, pw_min, S_calc, z, TempS, MyI, MyXML)
                    Exit Function
            End Select



            SpacingNow = Int(SpacingNow) * 10.0
            ' S_calc is ByRef, and the EC2 routine passes MyCE.Sv here, so the truncated spacing
            ' (18 in the example above) is written back into the section.
            S_calc = SpacingNow / 10.0

            Dim s_final As String
            s_final = MyCE.Rv.Name & " / " & SpacingNow

            TempS = TempS & "Provided shear reinforcement: " & s_final & vbCrLf

            If Version_Show_Equations Then
                MyXML.MyRow.Add("<row><c><x v='" & lstr(143) & "'/></c>" & "<f v='0'><n><x v='" & MyCE.Rv.Name & "'/></n><d><x v='" & SpacingNow & "'/></d></f>" & "</row>")
            End If


            Return s_final
        End Function

        ''' <summary>
        ''' Minimum column stirrups from the first bottom bar: db = D·10, S_max = min(20·db, 400)
        ''' and Smax_crit = 0.6·S_max. Both are then divided by 10 and truncated, and the results go
        ''' back to the caller through ByRef. For example, D = 1.6 gives db = 16, S_max = 320 and
        ''' crit = 192, stored as 32 and 19 and shown as "name / 320" and "name / 190". The returned
        ''' string is the one for inside the critical length.
        ''' </summary>
        Public Function Return_minimum_shear_reinf_String_Columns(ByRef MyCE As ConcreteSection, ByRef Asw As Double, ByRef bw As Double, ByRef S_max As Double, ByRef Smax_crit As Double, ByRef z As Double, ByRef TempS As String, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result) As String

            Dim db As Double = MyCE.RSbot(0).R.D * 10
            S_max = Math.Min(20 * db, 400)
            Smax_crit = 0.6 * S_max


            S_max = Int(S_max / 10.0)
            Smax_crit = Int(Smax_crit / 10.0)

            Dim s_final1, s_final2 As String
            s_final2 = MyCE.Rv.Name & " / " & S_max * 10.0
            s_final1 = MyCE.Rv.Name & " / " & Smax_crit * 10


            TempS = TempS & "Provided shear reinf. inside the critical length: " & s_final1 & vbCrLf
            TempS = TempS & "Provided shear reinf. outside the critical length: " & s_final2 & vbCrLf

            If Version_Show_Equations Then
                MyXML.MyRow.Add("<row><c><x v='" & lstr(144) & "'/></c>" & "<f v='0'><n><x v='" & MyCE.Rv.Name & "'/></n><d><x v='" & Smax_crit * 10 & "'/></d></f>" & "</row>")
                MyXML.MyRow.Add("<row><c><x v='" & lstr(145) & "'/></c>" & "<f v='0'><n><x v='" & MyCE.Rv.Name & "'/></n><d><x v='" & S_max * 10 & "'/></d></f>" & "</row>")
            End If

            Return s_final1
        End Function

        ''' <summary>
        ''' Minimum beam spacing is 0.75·d converted with ConvDX/ConvDC, and the same value is used
        ''' inside and outside the critical length. For instance, with d = 46 and a ratio of 10 the
        ''' result is 345, stored as Int(34.5) = 34 in S_max and Smax_crit. Only the inside-critical
        ''' line is written to the XML.
        ''' </summary>
        Public Function Return_minimum_shear_reinf_String_Beams(ByRef MyCE As ConcreteSection, ByRef S_max As Double, ByRef Smax_crit As Double, ByRef z As Double, ByRef TempS As String, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result) As String

            Dim d As Double = Return_D(MyCE)

            S_max = 0.75 * d * MyI.ConvDX / MyI.ConvDC

            Smax_crit = S_max
            S_max = Int(S_max / 10.0)
            Smax_crit = Int(Smax_crit / 10.0)

            Dim s_final1, s_final2 As String
            s_final2 = MyCE.Rv.Name & " / " & S_max * 10.0
            s_final1 = MyCE.Rv.Name & " / " & Smax_crit * 10.0


            TempS = TempS & "Provided shear reinf. inside the critical length: " & s_final1 & vbCrLf
            TempS = TempS & "Provided shear reinf. outside the critical length: " & s_final2 & vbCrLf

            If Version_Show_Equations Then
                MyXML.MyRow.Add("<row><c><x v='" & lstr(143) & "'/></c>" & "<f v='0'><n><x v='" & MyCE.Rv.Name & "'/></n><d><x v='" & Smax_crit * 10 & "'/></d></f>" & "</row>")
            End If

            Return s_final1
        End Function

#End Region

#Region "Shear Calculations - Beams"

        ''' <summary>
        ''' Runs the shear design for a whole beam. Both edges are always calculated. The middle is
        ''' calculated only for ACI, and otherwise takes the smaller edge spacing. The reinforcement
        ''' positions are then laid out only if all three sections pass.
        ''' </summary>
        Public Sub Calculate_Shear_Reinforcement_for_Beam(ByRef MyCE As ConcreteElement, ByRef MyXML As MyXML_Result, ByRef MyCode As ConcreteCode, ByRef MyI As ProjectInformation)
            Dim L_crit As Double
            Dim L_middle As Double
            Dim L_total As Double

            ' Assigned with = rather than &=, so each call starts the left-edge progress text
            ' afresh.
            Calc_progress_S_Beam_Shear_Left = "***************************************" & vbCrLf
            Calc_progress_S_Beam_Shear_Left &= "Shear Reinforcement Calculations" & vbCrLf
            Calc_progress_S_Beam_Shear_Left &= "***********************************" & vbCrLf
            Calc_progress_S_Beam_Shear_Left &= " " & vbCrLf
            Calc_progress_S_Beam_Shear_Left &= "Left Beam Edge Calculations" & vbCrLf
            Calc_progress_S_Beam_Shear_Left &= "---------------------------" & vbCrLf
            Calc_progress_S_Beam_Shear_Left &= " " & vbCrLf

            MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
            MyXML.MyRow.Add("<row><c><x v='" & lstr(146) & "'/></c></row>")
            MyXML.MyRow.Add("<row><c><x v='*********************************************'/></c></row>")
            MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
            MyXML.MyRow.Add("<row><c><x v='" & lstr(147) & "'/></c></row>")
            MyXML.MyRow.Add("<row><c><x v='-------------------------------'/></c></row>")

            ' A VB upper bound of 2 gives three flags, indexed like MyCE.Sections: 0 for left, 1
            ' for middle, 2 for right.
            Dim SectionIsAdequate(2) As Boolean

            'left edge
            Dim IsTop_Left As Boolean = True
            ' Forces are read at station 0 for the left edge; the right edge below uses station 2
            ' for the same quantities.
            Dim Ned_Left As Double = Return_Ned(MyCE, 0)
            Dim Ved_Left As Double = Return_VED(MyCE, 0)
            Dim Ve1_Left As Double = Return_VE1(MyCE, 0)
            Dim Med_Left As Double = Return_MedZ(MyCE, 0)
            Calculate_Shear_Reinforcement_for_Beam_Section(MyCE.Sections(0), Calc_progress_S_Beam_Shear_Left, MyI, MyCode, MyXML, SectionIsAdequate(0), IsTop_Left, Ned_Left, Ved_Left, Ve1_Left, MyCE.Type, Med_Left)

            'right edge
            Calc_progress_S_Beam_Shear_Right = "Right Beam Edge Calculations" & vbCrLf
            MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
            MyXML.MyRow.Add("<row><c><x v='" & lstr(148) & "'/></c></row>")
            MyXML.MyRow.Add("<row><c><x v='---------------------------------'/></c></row>")

            Dim IsTop_Right As Boolean = True
            Dim Ned_Right As Double = Return_Ned(MyCE, 2)
            Dim Ved As Double = Return_VED(MyCE, 2)
            Dim Ve1_Right As Double = Return_VE1(MyCE, 2)
            Dim Med_Right As Double = Return_MedZ(MyCE, 2)
            Calculate_Shear_Reinforcement_for_Beam_Section(MyCE.Sections(2), Calc_progress_S_Beam_Shear_Right, MyI, MyCode, MyXML, SectionIsAdequate(2), IsTop_Right, Ned_Right, Ved, Ve1_Right, MyCE.Type, Med_Right)

            ' Sv and Sv_crit were set by the section routines through ByRef, and Int drops any
            ' fraction before they are stored as spacings.
            MyCE.Sections(0).Shear_Spacing = Int(MyCE.Sections(0).Sv)
            MyCE.Sections(0).Shear_Spacing_Critical = Int(MyCE.Sections(0).Sv_crit)
            MyCE.Sections(2).Shear_Spacing = Int(MyCE.Sections(2).Sv)
            MyCE.Sections(2).Shear_Spacing_Critical = Int(MyCE.Sections(2).Sv_crit)

            ' Cleared first so that Vyy is non-zero only when the ACI branch stores the centre
            ' shear.
            MyCE.Load_Min(1).Vyy = 0

            'middle
            Dim V_center As Double
            Dim Ned_Middle As Double
            Dim Ved_Middle As Double
            Dim IsTop_Middle As Boolean
            If MyCode.IsACI Then
                V_center = Beam_ShearForce_AtCenter(MyCE)
                IsTop_Middle = False
                Ned_Middle = Return_Ned(MyCE, 1)
                Ved_Middle = V_center
                MyCE.Load_Min(1).Vyy = V_center
                Calculate_Shear_Reinforcement_for_Beam_Section(MyCE.Sections(1), Calc_progress_S_Beam_Shear_Middle, MyI, MyCode, MyXML, SectionIsAdequate(1), IsTop_Middle, Ned_Middle, Ved_Middle, 0.0, MyCE.Type, Med_Right)
                MyCE.Sections(1).Shear_Spacing = Int(MyCE.Sections(1).Sv)
            Else
                ' For codes other than ACI the middle is not calculated: it takes the tighter edge
                ' spacing and is counted as adequate.
                MyCE.Sections(1).Shear_Spacing = Math.Min(MyCE.Sections(0).Shear_Spacing, MyCE.Sections(2).Shear_Spacing)
                SectionIsAdequate(1) = True
            End If

            L_total = MyCE.L
            ' Resets the layout values. For codes other than ACI, Lcrit_Start and Lcrit_End stay
            ' at 0.
            MyCE.Lcrit_Start = 0
            MyCE.Lcrit_End = 0
            MyCE.L_first_bar_Start = 0.05
            MyCE.L_first_bar_End = 0.05
            MyCE.L_offser_Start = 0
            MyCE.L_offset_End = 0

            Dim AllSectionsAdequate As Boolean = True
            Dim i As Integer
            ' A single inadequate section blocks all placement of reinforcement.
            For i = 0 To UBound(SectionIsAdequate)
                If Not SectionIsAdequate(i) Then AllSectionsAdequate = False
            Next

            Dim X_start As Double
            Dim X_end As Double
            Dim Round_step As Double
            Dim d_eff As Double
            If Not AllSectionsAdequate Then
                MyXML.Add_SimpleText("Section is not adequate for shear, area of concrete must be increased.")
                MyXML.Add_SimpleText("Shear reinforcement not placed.")
                ' Clearing the position table makes sure stale positions from an earlier run are
                ' not kept.
                MyCE.ShearReinfPosition = Nothing
            Else
                Round_step = 0.1
                If MyCode.IsACI Then
                    d_eff = Return_D(MyCE, 0) * MyI.ConvDX
                    MyXML.Add_SimpleText("Determine where minimum shear reinforcement can be placed (at beam center)")
                    ACI_ShearBeam_ReturnCriticalCenterLengths(MyCE, X_start, X_end, MyXML, MyI)
                    L_middle = X_end - X_start
                    ' X_end below X_start gives a negative length, which is clamped to 0 so that
                    ' the else branch uses the edge spacing throughout.
                    L_middle = Math.Max(L_middle, 0)
                    If L_middle > 0 Then
                        MyCE.Lcrit_Start = X_start
                        MyCE.Lcrit_End = MyCE.L - X_end
                        MyCE.Lcrit_Start = Math.Max(MyCE.Lcrit_Start, 0)
                        MyCE.Lcrit_End = Math.Max(MyCE.Lcrit_End, 0)
                        ' Rounds up to the next step of 0.1. A value already on the grid still
                        ' moves up one step. For example, 1.23 gives Int(12.3) + 1 = 13, so 1.3,
                        ' and 0 gives 0.1.
                        MyCE.Lcrit_Start = Round_step * (Int(MyCE.Lcrit_Start / Round_step) + 1)
                        MyCE.Lcrit_End = Round_step * (Int(MyCE.Lcrit_End / Round_step) + 1)
                        MyXML.Add_SimpleEqual("Critical shear length on left rounded to L", "cr.L", CStr(Math.Round(MyCE.Lcrit_Start, 3)), MyI.UnitL)
                        MyXML.Add_SimpleEqual("Critical shear length on right rounded to L", "cr.R", CStr(Math.Round(MyCE.Lcrit_End, 3)), MyI.UnitL)
                        ' The middle length is recomputed from the rounded critical lengths so
                        ' that the three parts add up to L.
                        L_middle = MyCE.L - MyCE.Lcrit_Start - MyCE.Lcrit_End
                    Else
                        MyCE.Sections(1).Shear_Spacing = Math.Min(MyCE.Sections(0).Shear_Spacing, MyCE.Sections(2).Shear_Spacing)
                    End If
                Else
                    MyCE.Sections(1).Shear_Spacing = Math.Min(MyCE.Sections(0).Shear_Spacing, MyCE.Sections(2).Shear_Spacing)
                    L_middle = L_total - 2 * L_crit
                End If

                MyCE.Sections(1).Shear_Spacing_Critical = 0
                ' The spacing outside the critical zones always comes from the middle section,
                ' whichever branch set it.
                MyCE.ShearReinfSpacing_NotCritical = Int(MyCE.Sections(1).Shear_Spacing)

                ' The two overloads differ: ACI passes separate start and end critical lengths,
                ' while the other form passes a single length.
                If Not MyCode.IsACI Then
                    Calculate_Shear_reinf_possitions_Table_Beams(MyCE, L_total, L_crit, L_middle, MyI)
                Else
                    Calculate_Shear_reinf_possitions_Table_Beams(MyCE, L_total, MyCE.Lcrit_Start, MyCE.Lcrit_End, L_middle, MyI)
                End If
            End If
        End Sub

        Public Sub Calculate_Shear_Reinforcement_for_Beam_Section(ByRef MyCE As ConcreteSection, ByRef TempS As String, ByRef MyI As ProjectInformation, ByRef MyCode As ConcreteCode, ByRef MyXML As MyXML_Result, ByRef SectionIsAdequateForShearB As Boolean, ByRef IsTopReinforcement As Boolean, ByRef Naxial As Double, ByRef VED As Double, ByRef VE1 As Double, ByRef ElementType As Integer, ByRef Mu As Double)
            ' The ACI and EC2 routines set the flag through their ByRef argument, and the AS3600
            ' branch does nothing, leaving it unchanged.
            If MyCode.IsACI Then
                ' ACI receives False in place of IsTopReinforcement, and VED appears twice in its
                ' argument list.
                Calculate_Shear_Reinforcement_for_Beam_Section_ACI(MyCE, TempS, MyI, MyCode, SectionIsAdequateForShearB, MyXML, False, VED, VE1, Naxial, Mu, VED)
            ElseIf MyCode.IsEC2 Then
                Calculate_Shear_Reinforcement_for_Beam_Section_EC2(MyCE, TempS, MyI, MyCode, MyXML, IsTopReinforcement, Naxial, VED, VE1, ElementType, SectionIsAdequateForShearB)
            ElseIf MyCode.IsAS3600 Then
            End If
        End Sub

        ''' <summary>
        ''' EC2 check of one section. VRd,c is built from the two VRd values, and Ved is compared
        ''' with it. If no reinforcement is needed, minimum spacings are written to Sv and Sv_crit.
        ''' Otherwise VE1 is checked against VRd,max, a spacing is calculated into Sv, and the
        ''' placed-reinforcement routine caps and truncates it.
        ''' </summary>
        Public Sub Calculate_Shear_Reinforcement_for_Beam_Section_EC2(ByRef MyCE As ConcreteSection, ByRef TempS As String, ByRef MyI As ProjectInformation, ByRef MyCode As ConcreteCode, ByRef MyXML As MyXML_Result, ByRef IsTopReinforcement As Boolean, ByRef Naxial As Double, ByRef VE2 As Double, ByRef VE1 As Double, ByRef ElementType As Integer, ByRef SectionIsAdequateForShearB As Boolean)
            Dim VRdc As Double
            Dim Ved As Double
            Dim VRdmax As Double
            Dim Asw As Double
            Dim ShearReinfNeeded As Boolean
            Dim VRdmaxExceeded As Boolean

            Dim CRdc As Double = Return_CRDC(MyCode.gConc, TempS, MyI, MyXML)
            Dim k_shear As Double = Return_k_shear_beams(MyCE, TempS, MyI, MyXML)
            Dim pl As Double = Return_pl(MyCE, TempS, MyI, MyXML, IsTopReinforcement)
            Dim scp As Double = return_SCP(MyCE, TempS, MyI, MyXML, Naxial)
            Dim bw As Double
            Dim d As Double = Return_D(MyCE)
            Dim z As Double = Return_Z(MyCE, TempS, MyI, MyXML)
            bw = MyCE.Tw
            Dim v1 As Double
            Dim fcd As Double = MyCE.Fcd
            v1 = Return_V1(MyCE, TempS, MyI, MyXML, MyCode)

            ' VE2 is used for the concrete-capacity check, while VE1 drives the VRd,max check and
            ' the spacing calculation.
            Ved = VE2

            Dim pw_min, s, pw As Double
            Dim s_final As String
            VRdc = Return_VRDC(Return_VRD1(MyCE, CRdc, k_shear, pl, scp, d, bw, MyCE.Fc, 0.15, TempS, MyI, MyXML), Return_VRD2(MyCE, k_shear, MyCE.Fc, scp, d, bw, 0.15, TempS, MyI, MyXML), TempS, MyI, MyXML)

            Is_Shear_reinf_needed(Ved, VRdc, TempS, ShearReinfNeeded, True, MyXML)

            If Not ShearReinfNeeded Then
                ' MyCE.Sv and MyCE.Sv_crit are passed ByRef, so the minimum spacings land directly
                ' on the section. VRdmaxExceeded keeps its default of False on this path.
                Return_minimum_shear_reinf_String_Beams(MyCE, MyCE.Sv, MyCE.Sv_crit, z, TempS, MyI, MyXML)
            Else
                VRdmax = Return_VRDmax(MyCE, bw, z, fcd, v1, 1.0, TempS, MyI, MyXML)
                ' Here the flag is set when VE1 exceeds VRd,max, and this same flag decides
                ' adequacy below.
                Is_Shear_reinf_needed(VE1, VRdmax, TempS, VRdmaxExceeded, False, MyXML)
                Asw = Return_Asw(MyCE, TempS, MyI, MyXML)
                Return_Calculated_Spacing_String(MyCE, z, MyCE.Sv, TempS, MyI, MyXML, VE1, MyCode)
                s = MyCE.Sv
                pw_min = Return_pw_min(MyCE, TempS, MyI, MyXML)
                pw = Return_pw(MyCE, Asw, s, bw, z, TempS, MyI, MyXML)
                ' MyCE.Sv is passed ByRef again and comes back truncated to a whole number.
                ' Sv_crit is also overwritten inside with the capped spacing before truncation.
                s_final = Return_Placed_Shear_Reinf_String(MyCE, Asw, bw, pw_min, MyCE.Sv, z, TempS, MyI, MyXML, ElementType)
            End If
            ' The section is adequate unless the shear exceeds the strut crushing capacity VRd,max.
            SectionIsAdequateForShearB = Not VRdmaxExceeded
        End Sub

#End Region

    End Class


End Module
