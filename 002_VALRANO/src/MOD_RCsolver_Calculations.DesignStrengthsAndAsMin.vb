' Computes design strengths for concrete (kt·acc·fc/γ) and steel (fy/γ), the width and effective
' depth of a section, the longitudinal tensile area required for a bending moment, and the minimum
' and maximum area limits. Return_As_calc drives the main path: it gets the ratio K through
' Temp_Beam_longit_reinforcement_calc and Return_K, or through Calc_As_col_req for circular
' sections, and then combines it with Fcd, b, d and Fyd. The Calcs_resulted flag is passed by
' reference through these calls, and a False value stops later steps. Most routines add a
' plain-text line to TempS, and also add XML rows to MyXML when Version_Show_Equations is set.
' Return_b can write to the section's Bf field, so the section passed in is shared, changeable
' state.
Imports VALRANO.MODprojectInfo
Imports VALRANO.MOD_Concrete

Partial Module MOD_RCsolver_Calculations
    Partial Public Class RCsolver

#Enable Warning BC42016 ' Conversion from 'Double' to 'Integer' may lose precision.
#Disable Warning BC42016 ' Conversion from 'Double' to 'Integer' may lose precision.
#Disable Warning BC42016 ' Conversion from 'Double' to 'Integer' may lose precision.
#Region "Functions/Subs common with EC2"


#Region "Calculations in functions"


#Region "As_min, As_max calculation"

#End Region

#End Region

#Region "Functions"
        ''' <summary>
        ''' Picks the compression or tension width from the section type and the reinforcement side.
        ''' Bf = 0 is first replaced by Tw on the passed section itself, so later calls and callers
        ''' see the changed flange width. Types 0, 1 and 3 give Bf for bottom steel and Tw for top
        ''' steel, and type 2 reverses this. Any other type leaves the result at the Double default
        ''' of 0, so later divisions by b or b·d² would fail.
        ''' </summary>
        Function Return_b(ByRef MyCE As MOD_ConcreteSections.ConcreteSection, ByRef IsTopReinforcement As Boolean) As Double
            ' A named constant lets the Select Case below match True as its own case.
            Const IsTrue As Boolean = True
            If MyCE.Bf = 0 Then
                MyCE.Bf = MyCE.Tw
            End If

            Select Case MyCE.Type
                Case 0, 1, 3
                    Select Case IsTopReinforcement
                        Case False
                            Return_b = MyCE.Bf
                        Case IsTrue
                            Return_b = MyCE.Tw
                    End Select
                Case 2
                    Select Case IsTopReinforcement
                        Case False
                            Return_b = MyCE.Tw
                        Case IsTrue
                            Return_b = MyCE.Bf
                    End Select
            End Select
        End Function

        ''' <summary>
        ''' Concrete design strength kt·acc·fc/γc, rounded to 3 decimals. For example, kt = 1, acc =
        ''' 0.85, fc = 30 and γ = 1.5 give 17.
        ''' </summary>
        Function Return_Fcd(ByRef MyCE As MOD_ConcreteSections.ConcreteSection, ByRef tempCode_g As Double, ByRef tempCode_acc As Double, ByRef tempCode_kt As Double) As Double
            'Fcd, Concrete design strength
            Dim tmp As Double
            tmp = (tempCode_kt * tempCode_acc * MyCE.Fc) / (tempCode_g)
            Return_Fcd = Math.Round(tmp, 3)
        End Function

        ''' <summary>
        ''' Same formula, but the value is rounded to 4 decimals. The XML fraction row shows it
        ''' rounded to 3, in the project's strength unit.
        ''' </summary>
        Function Return_Fcd(ByRef MyCE As MOD_ConcreteSections.ConcreteSection, ByRef tempCode_g As Double, ByRef tempCode_acc As Double, ByRef tempCode_kt As Double, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef MyI As ProjectInformation) As Double
            'Fcd, Concrete design strength
            Dim tmp As Double
            tmp = (tempCode_kt * tempCode_acc * MyCE.Fc) / (tempCode_g)
            Return_Fcd = Math.Round(tmp, 4)
            MyXML.Add_FractionTwoByOne("f", "cd", "kt acc", "", "", "f", "ck", "", GREEK_GAMMA, "c", "", CStr(Math.Round(Return_Fcd, 3)), MyI.UnitFy)
        End Function

        ''' <summary>
        ''' Reads fc from the element's section at Section_index, so that index must exist in
        ''' Sections. The equation row is added only when Version_Show_Equations is set.
        ''' </summary>
        Function Return_Fcd_with_string(ByRef MyCE As MOD_ConcreteElements.ConcreteElement, ByRef Section_index As Integer, ByRef tempCode_g As Double, ByRef tempCode_acc As Double, ByRef tempCode_kt As Double, ByRef MyXML As MOD_XmlResults.MyXML_Result) As Double
            'Fcd, Concrete design strength
            Dim tmp As Double
            tmp = (tempCode_kt * tempCode_acc * MyCE.Sections(Section_index).Fc) / (tempCode_g)
            Return_Fcd_with_string = Math.Round(tmp, 3)
            If Version_Show_Equations Then
                Dim tmpS As String = "<row><c><x v='f'/><s v='cd'/><x v=' = kt · acc · '/></c><f v='0'><n><x v='fck'/></n><d><x v='γc'/></d></f><c><x v=' = " & Math.Round(tmp, 3) & " MPa'/></c></row>"
                MyXML.MyRow.Add(tmpS)
            End If
        End Function
        ''' <summary>
        ''' Overload that takes fc directly, for callers with no section object.
        ''' </summary>
        Function Return_Fcd(Fc As Double, ByRef tempCode_g As Double, ByRef tempCode_acc As Double, ByRef tempCode_kt As Double) As Double
            'Fcd, Concrete design strength
            Dim tmp As Double
            tmp = (tempCode_kt * tempCode_acc * Fc) / (tempCode_g)
            Return_Fcd = Math.Round(tmp, 3)
        End Function

        ''' <summary>
        ''' Passes the section's Fy to Return_Fyd_base, so code-specific steel factors apply.
        ''' </summary>
        Function Return_Fyd(ByRef CC As ConcreteCode, ByRef MyCE As MOD_ConcreteSections.ConcreteSection, ByRef tempCode_g As Double, ByRef MyI As ProjectInformation) As Double
            Dim tmp As Double
            tmp = Return_Fyd_base(CC, MyCE.Fy, tempCode_g, MyI)
            Return tmp
        End Function
        Function Return_Fyd(ByRef CC As ConcreteCode, ByRef Fy As Double, ByRef tempCode_g As Double, ByRef MyI As ProjectInformation) As Double
            Dim tmp As Double
            tmp = Return_Fyd_base(CC, Fy, tempCode_g, MyI)
            Return tmp
        End Function

        ''' <summary>
        ''' Plain fy/γ rounded to 3 decimals, with no code-specific substitution of γ.
        ''' </summary>
        Function Return_Fyd(ByRef Fy As Double, ByRef tempCode_g As Double) As Double
            Return_Fyd = Fy / tempCode_g
            Return_Fyd = Math.Round(Return_Fyd, 3)
        End Function
        ''' <summary>
        ''' Steel design strength
        ''' </summary>
        Public Function Return_Fyd_base(ByRef CC As ConcreteCode, ByRef Fy As Double, ByRef tempCode_g As Double, ByRef MyI As ProjectInformation) As Double
            ' Shared core of the code-aware Fyd overloads.
            Dim tmp As Double
            Dim res_gs As Double = tempCode_g
            ' For the CN code, the γ passed in is ignored and the factor comes from
            ' Return_gammaSteel for this fy.
            If CC.Index = Code_CN Then
                res_gs = CC.Return_gammaSteel(Fy, MyI)
            End If
            tmp = Fy / (res_gs)
            Return_Fyd_base = Math.Round(tmp, 3)
        End Function
        ''' <summary>
        ''' Rounds the result again and adds an fyd = fy/γs fraction row to MyXML.
        ''' </summary>
        Function Return_Fyd(ByRef CC As ConcreteCode, ByRef Fy As Double, ByRef tempCode_g As Double, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef MyI As ProjectInformation) As Double
            Dim tmp As Double
            tmp = Return_Fyd_base(CC, Fy, tempCode_g, MyI)
            Return_Fyd = Math.Round(tmp, 3)
            MyXML.Add_TwoParameterFraction("f", "yd", "f", "y", GREEK_GAMMA, "s", CStr(Math.Round(tmp, 3)), MyI.UnitFy)
        End Function

        ''' <summary>
        ''' Fyd for a section of an element, chosen by index. The MPa row is added only when
        ''' equations are shown.
        ''' </summary>
        Function Return_Fyd_with_string(ByRef CC As ConcreteCode, ByRef MyCE As MOD_ConcreteElements.ConcreteElement, ByRef Section_index As Integer, ByRef tempCode_g As Double, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef MyI As ProjectInformation) As Double
            'Steel design strength
            Dim tmp As Double = Return_Fyd_base(CC, MyCE.Sections(Section_index).Fy, tempCode_g, MyI)
            Return_Fyd_with_string = tmp
            If Version_Show_Equations Then
                Dim tmpS As String = "<row><c><x v='f'/><s v='yd'/><x v=' = '/></c><f v='0'><n><x v='fyk'/></n><d><x v='γs'/></d></f><c><x v=' = " & Math.Round(tmp, 3) & " MPa'/></c></row>"
                MyXML.MyRow.Add(tmpS)
            End If
        End Function


        ''' <summary>
        ''' Dimensionless moment ratio K = |M|·ConvLD / (b·d²·Fcd·ConvFY). ConvLD and ConvFY make
        ''' the moment and strength units match. It uses MyCode.acc, while Return_As_calc later uses
        ''' accBending for Fcd.
        ''' </summary>
        Function Return_K(ByRef MyCE As MOD_ConcreteSections.ConcreteSection, ByRef TempS As String, ByRef MyCode As ConcreteCode, ByRef Calcs_resulted As Boolean, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef M As Double, ByRef IsTopReinforcement As Boolean, ByRef MyI As ProjectInformation) As Double
            'Single Reinforcement calculations
            Dim Fcd, b, d As Double
#Disable Warning BC42016 ' Conversion from 'Double' to 'Integer' may lose precision.
            Fcd = Return_Fcd(MyCE, MyCode.gConc, MyCode.acc, MyCode.kt)
#Disable Warning BC42016 ' Conversion from 'Double' to 'Integer' may lose precision.
            ' Return_b may set Bf on MyCE here, before d is taken.
            b = Return_b(MyCE, IsTopReinforcement)
            d = Return_D(MyCE)
            'K = M/b*d^2*Fcd

            Dim Temp As Double = (Math.Abs(M * MyI.ConvLD)) / (b * d ^ 2 * Fcd * MyI.ConvFY)
            ' The text line shows |M|, b, d and Fcd before unit conversion, so its numbers may not
            ' divide to the printed K when the conversion factors differ from 1.
            TempS += "K = M/(b*d^2*Fcd)= " & Math.Abs(M) & "/(" & b & "*" & d & "^2*" & Fcd & ")= " & Math.Round(Temp, 3) & vbNewLine
            If Version_Show_Equations Then
                Dim tmp As String = "<row><c><x v='K = '/></c><f v='0'><n><x v='M'/></n><d><x v='b · d'/><e v='2'/><x v=' · f'/><s v='cd'/></d></f>"
                tmp += "<c><x v=' = '/></c><f v='0'><n><x v='" & Math.Abs(M) & "'/></n><d><x v='" & b & " · " & d & "'/><e v='2'/><x v=' · " & Fcd & "'/></d></f><c><x v='= " & Math.Round(Temp, 3) & "'/></c></row>"
                MyXML.MyRow.Add(tmp)
            End If
            ' Only 0 ≤ K ≤ 0.28 counts as a result. For example, K = 0.30 sets Calcs_resulted to
            ' False, and callers then skip the area.
            If Temp < 0 Or Temp > 0.28 Then
                Calcs_resulted = False
            Else
                Calcs_resulted = True
            End If
            Return_K = Temp
        End Function
        ''' <summary>
        ''' Returns the stored maximum Mxx for section positions 0 to 2. Any other index leaves the
        ''' result at 0.
        ''' </summary>
        Function Return_Beam_M(ByRef MyCE As MOD_ConcreteElements.ConcreteElement, ByRef Section_Index As Integer) As Double
            Select Case Section_Index
                Case 0
                    Return_Beam_M = MyCE.Load_Max(0).Mxx
                Case 1
                    Return_Beam_M = MyCE.Load_Max(1).Mxx
                Case 2
                    Return_Beam_M = MyCE.Load_Max(2).Mxx
            End Select
        End Function
        ''' <summary>
        ''' Effective depth d = H − C of the first entry in RStop, for the element's section at
        ''' Section_index. RStop must have at least one entry. For example, H = 50 and C = 5 give
        ''' 45.
        ''' </summary>
        Function Return_D(ByRef MyCE As MOD_ConcreteElements.ConcreteElement, ByRef Section_index As Integer) As Double
            Dim tmp As Double
            Dim tmp2 As Double
            tmp = MyCE.Sections(Section_index).H
            tmp2 = MyCE.Sections(Section_index).RStop(0).C
            Return_D = tmp - tmp2
        End Function

        ''' <summary>
        ''' Same d = H − C, taken from a section object.
        ''' </summary>
        Function Return_D(ByRef MyCE As MOD_ConcreteSections.ConcreteSection) As Double
            Dim tmp As Double
            Dim tmp2 As Double
            tmp = MyCE.H
            tmp2 = MyCE.RStop(0).C
            Return_D = tmp - tmp2
        End Function


        ''' <summary>
        ''' Turns the moment into the ratio that Return_As_calc multiplies by b·d·Fcd/Fyd. The value
        ''' is returned through MyVal.
        ''' </summary>
        Sub Temp_Beam_longit_reinforcement_calc(ByRef MyCE As MOD_ConcreteSections.ConcreteSection, ByRef MyVal As Double, ByRef TempS As String, ByRef MyCode As ConcreteCode, ByRef Calcs_resulted As Boolean, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef M As Double, ByRef IsTopReinforcement As Boolean, ByRef MyI As ProjectInformation)
            Dim k As Double = Return_K(MyCE, TempS, MyCode, Calcs_resulted, MyXML, M, IsTopReinforcement, MyI)
            ' When K is outside its range, MyVal is not changed, and the caller sees
            ' Calcs_resulted as False.
            If Not Calcs_resulted Then
                Exit Sub
            End If

            ' The quadratic turns K into the ratio used by Return_As_calc as As =
            ' ratio·b·d·Fcd/Fyd; the ratio exceeds K, as the lever arm is less than d. For
            ' example, k = 0.1 gives 0.005553 + 0.10129 + 0.0004 = 0.107243, which rounds to 0.107.
            MyVal = 0.5553 * k ^ 2 + 1.0129 * k + 0.0004

            ' The ratio is rounded to 3 decimals before it is scaled into an area.
            MyVal = Math.Round(MyVal, 3)
        End Sub

        ''' <summary>
        ''' Required tensile area from moment M. A result of 0 means the ratio check failed, not
        ''' that no steel is needed.
        ''' </summary>
        Function Return_As_calc(ByRef MyCE As MOD_ConcreteSections.ConcreteSection, ByRef TempS As String, ByRef MyI As ProjectInformation, ByRef MyCode As ConcreteCode, ByRef Calcs_resulted As Boolean, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef M As Double, ByRef IsTopReinforcement As Boolean) As Double
            Dim K, b, d, Fyd, Fcd As Double
            If MyCE.Type <> ConcreteSectionType.Circular Then
                Call Temp_Beam_longit_reinforcement_calc(MyCE, K, TempS, MyCode, Calcs_resulted, MyXML, M, IsTopReinforcement, MyI)
            Else
                ' For circular sections the column routine supplies K, and K is later used as the
                ' area itself. Zero axial values and 1 are passed as its other arguments.
                Call Calc_As_col_req(MyCE, K, TempS, MyI, MyCode, Calcs_resulted, MyXML, 0.0, 0.0, M, 1)
            End If

            ' Calcs_resulted comes from the routine called above. On failure nothing is added to
            ' the report beyond what that routine wrote.
            If Not Calcs_resulted Then
                Return_As_calc = 0
                Exit Function
            End If
            ' Fcd here uses accBending, unlike the acc used inside Return_K.
            Fcd = Return_Fcd(MyCE, MyCode.gConc, MyCode.accBending, MyCode.kt)
            b = Return_b(MyCE, IsTopReinforcement)
            d = Return_D(MyCE)
            Fyd = Return_Fyd(MyCode, MyCE, MyCode.gSteel, MyI)

            ' ACI 318 takes the Whitney stress block with phi = Fb for the sections other than round
            ' ones (ACI_RECT_TensileArea).
            If MyCode.IsACI AndAlso MyCE.Type <> ConcreteSectionType.Circular Then
                Return_As_calc = ACI_RECT_TensileArea(MyCE, M, MyI, MyCode, MyXML, 0.0, MOD_3D_Project.Project3D.RebarSteel)
            ElseIf MyCE.Type <> ConcreteSectionType.Circular Then
                ' As = ratio·b·d·Fcd/Fyd. For example, ratio 0.107, b = 30, d = 45, Fcd = 17 and
                ' Fyd = 435 give about 5.646.
                Return_As_calc = K * b * d * Fcd / Fyd
            Else
                ' For circular sections the column result is already an area, so it is used
                ' unchanged.
                Return_As_calc = K
            End If

            ' EC2 scales by 1/kt, while other codes keep the area unchanged. For example, kt = 0.85
            ' multiplies the area by about 1.176.
            If MyCode.IsEC2 Then
                Return_As_calc *= 1 / MyCode.kt
            End If

            ' The area is rounded after any scaling, so the report shows the final value.
            Return_As_calc = Math.Round(Return_As_calc, 3)

            TempS += "Required longitudinal reinforcement" & vbNewLine
            TempS += "As_calc= " & Return_As_calc & " " & MyI.UnitA & vbNewLine
            If Version_Show_Equations Then
                MyXML.MyRow.Add("<row><c><x v='" & Reports.lstr(102) & "'/></c></row>")
                ' The XML row always labels the value in cm², while the text line uses MyI.UnitA.
                MyXML.MyRow.Add("<row><c><x v='A'/><s v='s,calc'/><x v=' = " & Return_As_calc & " cm'/><e v='2'/></c></row>")
            End If

        End Function

        ''' <summary>
        ''' Calculated minimum area 0.26·fctm·b·d/fyk. For example, fctm = 2.9, b = 30, d = 45 and
        ''' fyk = 500 give 2.0358, which rounds to 2.036.
        ''' </summary>
        Function Return_As_min_calc(ByRef MyCE As MOD_ConcreteSections.ConcreteSection, ByRef TempS As String, ByRef MyI As ProjectInformation, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef IsTopReinforcement As Boolean) As Double
            Dim b, fyk, Fctm As Double
            b = Return_b(MyCE, IsTopReinforcement)
            fyk = MyCE.Fy
            Fctm = Return_Fctm(MyCE, MyI)
            Dim d As Double = Return_D(MyCE)
            ' fyk of 0 would make this division fail.
            Return_As_min_calc = 0.26 * Fctm * b * d / fyk

            Return_As_min_calc = Math.Round(Return_As_min_calc, 3)

            TempS += "Calculated minimum longitudinal reinforcement:" & vbNewLine
            TempS += "As_min_calc = 0.26 * Fctm * b * d / Fyk= " & Return_As_min_calc & " " & MyI.UnitA & vbNewLine
            If Version_Show_Equations Then
                MyXML.MyRow.Add("<row><c><x v='" & Reports.lstr(101) & "'/></c></row>")
                MyXML.MyRow.Add("<row><c><x v='A'/><s v='s,min,calc'/><x v=' = 0.26 · f'/><s v='ctm'/><x v=' · b · '/></c><f v='0'><n><x v='d'/></n><d><x v='f'/><s v='yk'/></d></f><c><x v=' = " & Return_As_min_calc & " cm'/><e v='2'/></c></row>")
            End If
        End Function
        ''' <summary>
        ''' Minimum reinforcement ratio 0.26·fctm/fyk. Middle sections return 0 at once, and nothing
        ''' is added to the report for them.
        ''' </summary>
        Function Return_pmin(ByRef MyCE As MOD_ConcreteSections.ConcreteSection, ByRef TempS As String, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef IsTopReinforcement As Boolean, ByRef IsMiddleSection As Boolean, ByRef MyI As ProjectInformation) As Double
            If IsMiddleSection Then
                Return 0
            End If
            Dim fyk, Fctm, d, b As Double
            fyk = MyCE.Fy
            Fctm = Return_Fctm(MyCE, MyI)
            b = Return_b(MyCE, IsTopReinforcement)
            d = Return_D(MyCE)
            ' The ratio is rounded to 3 decimals. For example, fctm = 2.9 and fyk = 500 give
            ' 0.001508, which becomes 0.002.
            Return_pmin = 0.26 * Fctm / fyk
            Return_pmin = Math.Round(Return_pmin, 3)

            TempS += "Minimum geometric reinforcement ratio:" & vbNewLine
            TempS += "pmin = 0.26 * Fctm / Fyk= " & Return_pmin & vbNewLine
            If Version_Show_Equations Then
                ' The caption row uses the string at index Problem_Type_Not_Defined.
                MyXML.MyRow.Add("<row><c><x v='" & Reports.lstr(Problem_Type_Not_Defined) & "'/></c></row>")
                MyXML.MyRow.Add("<row><c><x v='p'/><s v='min'/><x v='0.26 · '/></c><f v='0'><n><x v='f'/><s v='ctm'/></n><d><x v='f'/><s v='yk'/></d></f><c><x v=' = " & Return_pmin & "'/></c></row>")
            End If

        End Function

        ''' <summary>
        ''' Nominal minimum area 0.0013·b·d. For example, b = 30 and d = 45 give 1.755.
        ''' </summary>
        Function Return_As_min_nom(ByRef MyCE As MOD_ConcreteSections.ConcreteSection, ByRef TempS As String, ByRef MyI As ProjectInformation, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef IsTopReinforcement As Boolean) As Double
            Dim b, d As Double
            b = Return_b(MyCE, IsTopReinforcement)
            d = Return_D(MyCE)
            Return_As_min_nom = 0.0013 * b * d
            Return_As_min_nom = Math.Round(Return_As_min_nom, 3)

            TempS += "Required reinforcement independently of the slab support:" & vbNewLine
            TempS += "As_min_nom = 0.0013 * b  * d= " & Return_As_min_nom & " " & MyI.UnitA & vbNewLine
            If Version_Show_Equations Then
                MyXML.MyRow.Add("<row><c><x v='" & Reports.lstr(103) & "'/></c></row>")
                MyXML.MyRow.Add("<row><c><x v='A'/><s v='s,min,nom'/><x v=' = 0.0013 · b · d = " & Return_As_min_nom & " cm'/><e v='2'/></c></row>")
            End If
        End Function

        ''' <summary>
        ''' Governing minimum area: the larger of the nominal and the calculated values. Both
        ''' helpers add their own report lines first, so the report lists the nominal value, then
        ''' the calculated one, then this result.
        ''' </summary>
        Function EC2_Return_As_min(ByRef MyCE As MOD_ConcreteSections.ConcreteSection, ByRef TempS As String, ByRef MyI As ProjectInformation, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef IsTopReinforcement As Boolean) As Double
            Dim CheckVal1, CheckVal2 As Double
            CheckVal1 = Return_As_min_nom(MyCE, TempS, MyI, MyXML, IsTopReinforcement)
            CheckVal2 = Return_As_min_calc(MyCE, TempS, MyI, MyXML, IsTopReinforcement)
            ' For example, a nominal 1.755 and a calculated 2.036 give 2.036.
            EC2_Return_As_min = Math.Max(CheckVal2, CheckVal1)
            ' Rounded to MyI.RoundA decimals, while the helpers round to 3.
            EC2_Return_As_min = Math.Round(EC2_Return_As_min, MyI.RoundA)

            TempS += "Minimum longitudinal reinforcement:" & vbNewLine
            TempS += "So, As_min= " & EC2_Return_As_min & " " & MyI.UnitA & vbNewLine
            If Version_Show_Equations Then
                MyXML.MyRow.Add("<row><c><x v='" & Reports.lstr(104) & "'/></c></row>")
                MyXML.MyRow.Add("<row><c><x v='So, A'/><s v='s,min'/><x v=' = " & EC2_Return_As_min & " cm'/><e v='2'/></c></row>")
            End If
        End Function
        ''' <summary>
        ''' Maximum area 0.04·b·d. For example, b = 30 and d = 45 give 54.
        ''' </summary>
        Function EC2_Return_As_max(ByRef MyCE As MOD_ConcreteSections.ConcreteSection, ByRef TempS As String, ByRef MyI As ProjectInformation, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef IsTopReinforcement As Boolean) As Double
            Dim d, b As Double
            b = Return_b(MyCE, IsTopReinforcement)
            d = Return_D(MyCE)
            EC2_Return_As_max = 0.04 * b * d
            EC2_Return_As_max = Math.Round(EC2_Return_As_max, 3)

            TempS += "Maximum longitudinal reinforcement:" & vbNewLine
            TempS += "As_max = 0.04 * b * d= " & EC2_Return_As_max & " " & MyI.UnitA & vbNewLine
            If Version_Show_Equations Then
                MyXML.MyRow.Add("<row><c><x v='" & Reports.lstr(105) & "'/></c></row>")
                ' The XML row takes its unit text from MyI.UnitD, with a squared exponent added.
                MyXML.MyRow.Add("<row><c><x v='A'/><s v='s,max'/><x v=' = 0.04 · b · d = " & EC2_Return_As_max & " " & MyI.UnitD & "'/><e v='2'/></c></row>")
            End If

        End Function
#End Region

#End Region


    End Class

End Module
