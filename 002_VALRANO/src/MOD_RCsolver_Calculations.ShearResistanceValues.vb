' Computes the concrete shear checks for a section: the resistance without stirrups, the crushing
' limit of the struts, the need for stirrups, the stirrup spacing and the stirrup ratios. Each
' function returns its number. Most of them also append a plain-text line to the ByRef TempS
' string and, usually only when Version_Show_Equations is set, an XML equation row to MyXML.MyRow.
' The report therefore follows the order in which the caller invokes them. Return_VRDC takes the
' results of Return_VRD1 and Return_VRD2. Return_Calculated_Spacing_String drives Return_S_Rv,
' which runs Return_Asw and then Temp_Val_For_Shear_Reinf_Calculations. UnitConvert ratios and
' MyI.ConvFY move values between the project unit system and the unit system of entry 1.
Imports VALRANO.MOD_ConcreteElements
Imports VALRANO.MOD_ConcreteSections
Imports System.Math

Partial Module MOD_RCsolver_Calculations
    Partial Public Class RCsolver
        ''' <summary>
        ''' For a circular section, Bw is used as the radius, so Bw*Bw*PI is the full circular area
        ''' and D is not read. The result is scaled by MyI.ConvFY and appended to both TempS and
        ''' MyXML.
        ''' </summary>
        Function Return_VRD1(ByRef MyCE As ConcreteSection, ByRef CRDC As Double, ByRef k As Double, ByRef pl As Double, ByRef SCP As Double, ByRef D As Double, ByVal Bw As Double, ByRef fck As Double, ByRef k1 As Double, ByRef TempS As String, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result) As Double
            Dim Temp, TempFck, TempSigmaCp As Double
            ' Ratio that moves a stress from the project unit system into the units of
            ' UnitConvert(1). The cube-root term is evaluated in those units and then divided by
            ' the same ratio to return to project units.
            Dim ConvFc_Local As Double = UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(1).fc

            TempFck = fck * ConvFc_Local
            TempSigmaCp = SCP
            If MyCE.Type = ConcreteSectionType.Circular Then
                Temp = (CRDC * k * (100 * pl * TempFck) ^ (1 / 3) / ConvFc_Local + k1 * SCP) * MyI.ConvFY * Bw * Bw * PI
                TempS += "VRd,c1 = [CRd,ck(100ρl fck)^(1/3) + k1σcp] r r π = " & Round(Temp, 3) & " " & MyI.UnitF & vbCrLf
                If Version_Show_Equations Then
                    Dim RowXml = "<row><c><x v='V'/><s v='Rd,c1'/><x v=' = [ Crd, ck (100 · ρl · fck.MPa)'/><e v='1/3'/><x v=' + k1σcp ] · r  · r · π = " & Round(Temp, 3) & " KN'/></c></row>"
                    MyXML.MyRow.Add(RowXml)
                End If
            Else
                ' Worked example with ConvFc_Local = 1, CRDC = 0.12, k = 2, pl = 0.01, fck = 27
                ' and SCP = 0: 100·0.01·27 = 27, its cube root is 3, and 0.12·2·3 = 0.72. The
                ' result is then 0.72·ConvFY·Bw·D. The k1*SCP term is added without unit
                ' conversion.
                Temp = (CRDC * k * (100 * pl * TempFck) ^ (1 / 3) / ConvFc_Local + k1 * SCP) * MyI.ConvFY * Bw * D
                TempS += "VRd,c1 = [CRd,ck(100ρl fck)^(1/3) + k1σcp] bw d = " & Round(Temp, 3) & " " & MyI.UnitF & vbCrLf
                If Version_Show_Equations Then
                    Dim RowXml = "<row><c><x v='V'/><s v='Rd,c1'/><x v=' = [ Crd, ck (100 · ρl · fck.MPa)'/><e v='1/3'/><x v=' + k1σcp ] · bw  · d = " & Round(Temp, 3) & " KN'/></c></row>"
                    MyXML.MyRow.Add(RowXml)
                End If
            End If
            Return Temp

        End Function
        ''' <summary>
        ''' The result is a stress, so the text line uses MyI.UnitFy rather than the force unit.
        ''' </summary>
        Function Return_Vmin(ByRef k As Double, ByRef fck As Double, ByRef TempS As String, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result) As Double
            Dim Temp, TempFck As Double
            Dim ConvFc_Local As Double = UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(1).fc

            TempFck = fck * ConvFc_Local
            ' Evaluated with fck in converted units. For example, with k = 2 and fck = 25: 2^1.5 ≈
            ' 2.828 and √25 = 5, giving 0.035·2.828·5 ≈ 0.495.
            Temp = 0.035 * k ^ (1.5) * (TempFck) ^ (0.5)
            ' Multiplies by the inverse of ConvFc_Local, which returns the stress to the project
            ' unit system.
            Temp *= UnitConvert(1).fc / UnitConvert(MyI.UnitSystem - 1).fc
            TempS += "Vmin = 0.035 * k ^ (1.5) * fck ^ 0.5 = " & Round(Temp, 3) & " " & MyI.UnitFy & vbCrLf
            If Version_Show_Equations Then
                Dim RowXml = "<row><c><x v='V'/><s v='min'/><x v=' = 0.035 · k'/><e v='1.5'/><x v=' · fck(MPa)'/><e v='0.5'/><x v=' = " & Round(Temp, 3) & MyI.UnitFy & "'/></c></row>"
                MyXML.MyRow.Add(RowXml)
            End If
            Return Temp
        End Function
        ''' <summary>
        ''' Calls Return_Vmin first, so the Vmin lines land in TempS and MyXML ahead of the VRD2
        ''' lines. As in Return_VRD1, bw is the radius when the section is circular.
        ''' </summary>
        Function Return_VRD2(ByRef MyCE As ConcreteSection, ByRef k As Double, ByRef fck As Double, ByRef SCP As Double, ByRef d As Double, ByRef bw As Double, ByRef k1 As Double, ByRef TempS As String, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result) As Double

            Dim Vmin As Double = Return_Vmin(k, fck, TempS, MyI, MyXML)
            Dim Temp As Double

            If MyCE.Type = ConcreteSectionType.Circular Then
                Temp = (Vmin + k1 * SCP) * bw * bw * PI * MyI.ConvFY
                TempS += "VRD2 = (Vmin + k1 * Scp) * r * r * π = " & Round(Temp, 3) & " " & MyI.UnitF & vbCrLf
                If Version_Show_Equations Then
                    Dim RowXml = "<row><c><x v='V'/><s v='RD2'/><x v=' = (V'/><s v='min'/><x v=' + k'/><s v='1'/><x v=' · S'/><s v='cp'/><x v=') · r · r · π = " & Round(Temp, 3) & " KN'/></c></row>"
                    MyXML.MyRow.Add(RowXml)
                End If
            Else
                Temp = (Vmin + k1 * SCP) * bw * d * MyI.ConvFY
                TempS += "VRD2 = (Vmin + k1 * Scp) * bw * d = " & Round(Temp, 3) & " " & MyI.UnitF & vbCrLf
                If Version_Show_Equations Then
                    Dim RowXml = "<row><c><x v='V'/><s v='RD2'/><x v=' = (V'/><s v='min'/><x v=' + k'/><s v='1'/><x v=' · S'/><s v='cp'/><x v=') · b'/><s v='w'/><x v=' · d = " & Round(Temp, 3) & " KN'/></c></row>"
                    MyXML.MyRow.Add(RowXml)
                End If
            End If
            Return Temp
        End Function

        Function Return_VRDC(ByRef VRD1 As Double, ByRef VRD2 As Double, ByRef TempS As String, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result) As Double
            ' The governing resistance without stirrups is the larger of the two values. With VRD1
            ' = 80 and VRD2 = 65, the result is 80.
            Dim Temp As Double = Max(VRD1, VRD2)
            TempS += "Design value of shear strength without transverse reinforcement:" & vbCrLf
            TempS += "VRDC = Max(VRD1, VRD2) = " & Round(Temp, 3) & " " & MyI.UnitF & vbCrLf
            If Version_Show_Equations Then
                ' This heading row is added only when equations are shown, while the text heading
                ' above is always written.
                MyXML.MyRow.Add("<row><c><x v='" & lstr(126) & "'/></c></row>")
                Dim RowXml = "<row><c><x v='V'/><s v='RDC'/><x v=' = Max(VRD1, VRD2) = " & Round(Temp, 3) & " KN'/></c></row>"
                MyXML.MyRow.Add(RowXml)
            End If
            Return Temp
        End Function
        ''' <summary>
        ''' For linear elements, the value is the signed Vyy of Load_Min at the given section,
        ''' without Abs. Indices outside 0 to 2 leave Temp at 0.
        ''' </summary>
        Function Return_VE2(ByRef MyCE As ConcreteElement, ByRef Section_index As Integer) As Double
            Dim Temp As Double
            Select Case MyCE.Type
                Case CE_Type.Linear
                    Select Case Section_index
                        Case 0
                            Temp = MyCE.Load_Min(0).Vyy
                        Case 1
                            Temp = MyCE.Load_Min(1).Vyy
                        Case 2
                            Temp = MyCE.Load_Min(2).Vyy
                    End Select
                Case CE_Type.Surface
                    ' For surfaces, the value is the larger absolute component of Load_Max(1). For
                    ' example, Vxx = 3 and Vyy = 4 give 4.
                    Temp = Max(Abs(MyCE.Load_Max(1).Vxx), Abs(MyCE.Load_Max(1).Vyy))
                    If MyCE.Sections(0).Type = ConcreteSectionType.Circular Then
                        ' When the first section is circular, the vector resultant replaces this:
                        ' √(3² + 4²) = 5 for the same loads.
                        Temp = Sqrt(MyCE.Load_Max(1).Vxx ^ 2 + MyCE.Load_Max(1).Vyy ^ 2)
                    End If
            End Select
            Return Temp
        End Function
        Function Return_VE1(ByRef MyCE As ConcreteElement, ByRef Section_index As Integer) As Double
            Dim Temp As Double
            Select Case MyCE.Type
                Case CE_Type.Linear
                    ' Only end sections 0 and 2 are handled. Section 1 of a linear element yields
                    ' 0.
                    Select Case Section_index
                        Case 0
                            Temp = Abs(MyCE.Load_Max(0).Vyy)
                        Case 2
                            Temp = Abs(MyCE.Load_Max(2).Vyy)
                    End Select
                Case CE_Type.Surface
                    Temp = Max(Abs(MyCE.Load_Max(1).Vxx), Abs(MyCE.Load_Max(1).Vyy))
            End Select
            Return Temp

        End Function
        ''' <summary>
        ''' myVal becomes True only when |Vdeveloped| is strictly greater than Vcapacity, so
        ''' equality counts as not exceeding. Is_Req selects which wording is reported, not how the
        ''' comparison is made.
        ''' </summary>
        Sub Is_Shear_reinf_needed(ByRef Vdeveloped As Double, ByRef Vcapacity As Double, ByRef TempS As String, ByRef myVal As Boolean, ByRef Is_Req As Boolean, ByRef MyXML As MyXML_Result)
            If Is_Req Then
                If Abs(Vdeveloped) > Vcapacity Then
                    myVal = True
                    TempS += "Shear reinforcement is needed" & vbCrLf
                    ' In this branch, the XML rows are added even when Version_Show_Equations is
                    ' off.
                    MyXML.MyRow.Add("<row><c><x v='" & lstr(127) & "'/></c></row>")
                Else
                    myVal = False
                    TempS += "Shear reinforcement is not needed" & vbCrLf
                    MyXML.MyRow.Add("<row><c><x v='" & lstr(128) & "'/></c></row>")
                    ' When capacity suffices, the report still states that minimum shear
                    ' reinforcement will be placed.
                    TempS += "The minimum shear reinforcement will be placed" & vbCrLf
                    MyXML.MyRow.Add("<row><c><x v='" & lstr(129) & "'/></c></row>")
                End If
            Else
                ' Here the result is reported as a check outcome, and the XML rows depend on
                ' Version_Show_Equations.
                If Abs(Vdeveloped) > Vcapacity Then
                    myVal = True
                    TempS += "Check satisfied" & vbCrLf
                    If Version_Show_Equations Then
                        MyXML.MyRow.Add("<row><c><x v='" & lstr(130) & "'/></c></row>")
                    End If
                Else
                    myVal = False
                    TempS += "Check not satisfied" & vbCrLf
                    If Version_Show_Equations Then
                        MyXML.MyRow.Add("<row><c><x v='" & lstr(131) & "'/></c></row>")
                    End If
                End If
            End If
        End Sub
        ''' <summary>
        ''' The lever arm is taken as 0.9·d. For d = 0.45, z = 0.405. This overload looks up d from
        ''' an element and a section index.
        ''' </summary>
        Function Return_Z(ByRef MyCE As ConcreteElement, ByRef Section_index As Integer, ByRef TempS As String, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result) As Double
            Dim d As Double = Return_D(MyCE, Section_index)
            Dim leverArm As Double = 0.9 * d
            TempS += "Lever arm of internal forces:" & vbCrLf
            TempS += "z = 0.9 * d = " & Round(leverArm, 3) & " " & MyI.UnitD & vbCrLf
            If Version_Show_Equations Then
                MyXML.MyRow.Add("<row><c><x v='" & lstr(132) & "'/></c></row>")
                MyXML.MyRow.Add("<row><c><x v='z = 0.9 · d = " & Round(leverArm, 3) & " m'/></c></row>")
            End If
            Return leverArm
        End Function
        ''' <summary>
        ''' This overload performs the same 0.9·d calculation but gets d straight from a section.
        ''' </summary>
        Function Return_Z(ByRef MyCE As ConcreteSection, ByRef TempS As String, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result) As Double
            Dim d As Double = Return_D(MyCE)
            Dim leverArm As Double = 0.9 * d
            TempS += "Lever arm of internal forces:" & vbCrLf
            TempS += "z = 0.9 * d = " & Round(leverArm, 3) & " " & MyI.UnitD & vbCrLf
            If Version_Show_Equations Then
                MyXML.MyRow.Add("<row><c><x v='" & lstr(132) & "'/></c></row>")
                MyXML.MyRow.Add("<row><c><x v='z = 0.9 · d = " & Round(leverArm, 3) & " m'/></c></row>")
            End If
            Return leverArm
        End Function
        Function Return_V1(ByRef MyCE As ConcreteSection, ByRef TempS As String, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result, ByRef CC As ConcreteCode) As Double
            Dim Temp, Temp2 As Double
            ' Unlike the other functions, this local value is fck itself converted into
            ' UnitConvert(1) units, not just the ratio.
            Dim ConvFc_Local As Double = (MyCE.Fc) * UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(1).fc

            ' The heading and every V1 row in this function are added without checking
            ' Version_Show_Equations, and nothing is written to TempS.
            MyXML.MyRow.Add("<row><c><x v='" & lstr(133) & "'/></c></row>")
            Select Case CC.Index
                Case CodeList.AS_3600_fck
                    Temp = 0.6 * (1 - ConvFc_Local / 250)
                    MyXML.MyRow.Add("<row><c><x v='V'/><s v='1'/><x v=' = 0.6 ·  (1 - '/></c><f v='0'><n><x v='fck'/></n><d><x v='250'/></d></f><c><x v=') = " & Round(Temp, 3) & "'/></c></row>")

                Case CodeList.Eurocode2
                    ' Worked example: with fck = 30, 0.7·(1 − 30/250) = 0.7·0.88 = 0.616.
                    Temp = 0.7 * (1 - ConvFc_Local / 250)
                    MyXML.MyRow.Add("<row><c><x v='V'/><s v='1'/><x v=' = 0.7 ·  (1 - '/></c><f v='0'><n><x v='fck'/></n><d><x v='250'/></d></f><c><x v=') = " & Round(Temp, 3) & "'/></c></row>")

                Case CodeList.CSA
                    ' V2 is computed and reported before it is capped at 1. For fck = 40, V2 = 1.1
                    ' − 0.08 = 1.02, which is capped to 1, so V1 = 0.75.
                    Temp2 = 1.1 - ConvFc_Local / 500
                    MyXML.MyRow.Add("<row><c><x v='V'/><s v='2'/><x v=' = 1.1 - '/></c><f v='0'><n><x v='fck'/></n><d><x v='500'/></d></f><c><x v=') = " & Round(Temp2, 3) & "'/></c></row>")
                    Temp2 = Min(Temp2, 1)
                    Temp = 0.75 * Temp2
                    MyXML.Add_TwoParameterMultiply("V", "1", "0.75", "", "V", "2", Round(Temp, 3), " (V2 smaller equal than 1)")
                Case CodeList.IRAM
                    Temp = 0.7 * (1 - ConvFc_Local / 200)
                    MyXML.MyRow.Add("<row><c><x v='V'/><s v='1'/><x v=' = 0.7 ·  (1 - '/></c><f v='0'><n><x v='fck'/></n><d><x v='200'/></d></f><c><x v=') = " & Round(Temp, 3) & "'/></c></row>")

                Case Else
                    ' For any code not listed above, V1 stays at 0.6 up to fck = 60. Above that it
                    ' is reduced, for example to 0.6·(1 − 70/250) = 0.432 at fck = 70.
                    If ConvFc_Local <= 60 Then
                        Temp = 0.6
                        MyXML.Add_SimpleEqual("V", "1", Round(Temp, 3), " since fck smaller or equal to 60 MPa")
                    Else
                        Temp = 0.6 * (1 - ConvFc_Local / 250)
                        MyXML.MyRow.Add("<row><c><x v='V'/><s v='1'/><x v=' = 0.6 ·  (1 - '/></c><f v='0'><n><x v='fck'/></n><d><x v='250'/></d></f><c><x v=') = " & Round(Temp, 3) & "'/></c></row>")
                    End If
            End Select
            Return Temp

        End Function
        Function Return_VRDmax(ByRef MyCE As ConcreteSection, ByRef bw As Double, ByRef z As Double, ByRef Fcd As Double, ByRef V1 As Double, ByRef acw As Double, ByRef TempS As String, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result) As Double
            Dim Temp As Double
            Dim fact_theta As Double = MyCE.Theta
            Dim fact_alpha As Double = MyCE.Alpha
            ' MyCE.Theta and MyCE.Alpha are stored in degrees and converted to radians for Tan and
            ' Sin. Theta must lie strictly between 0 and 90 degrees, or a cotangent or tangent
            ' becomes infinite.
            Dim Theta As Double = fact_theta * PI / 180
            Dim Alpha As Double = fact_alpha * PI / 180
            ' With vertical stirrups, cotα is 0 and the general formula reduces to 1/(cotθ +
            ' tanθ). This branch evaluates that form directly, without taking Tan of 90° in
            ' floating point. At θ = 45°, the factor is 1/(1 + 1) = 0.5.
            If MyCE.Alpha = 90 Then
                Temp = acw * bw * z * V1 * Fcd * MyI.ConvFY / (1 / Tan(Theta) + Tan(Theta))
                TempS += "VRd,max =acw*bw*z*ν1*fcd/(cotθ+tanθ)=" & Round(Temp, 3) & " " & MyI.UnitF & vbCrLf
            Else
                ' For inclined stirrups, the factor is (cotθ + cotα)/(1 + cot²θ). At θ = 45° and α
                ' = 45°, that is (1 + 1)/(1 + 1) = 1.
                Temp = acw * bw * z * V1 * Fcd * MyI.ConvFY * ((1 / Tan(Theta) + 1 / Tan(Alpha)) / (1 + 1 / Tan(Theta) ^ 2))
                TempS += "VRd,max =acw*bw*z*ν1*fcd(cotθ+cotα)/(1+(cotθ)^2)=" & Round(Temp, 3) & " " & MyI.UnitF & vbCrLf
            End If
            Dim ctempRound As Double = Round(Temp, 3)
            If Version_Show_Equations Then
                Dim RowXml As String
                If MyCE.Alpha = 90 Then
                    RowXml = "<row><c><x v='V'/><s v='Rd,max'/><x v=' = a'/><s v='cw'/><x v=' · b'/><s v='w'/><x v=' · z · v'/><s v='1'/><x v=' · f'/><s v='cd'/></c>"
                    RowXml &= "<f v='0'><n><x v='1'/></n><d><x v='cotθ+tanθ'/></d></f>"
                    RowXml &= "<c><x v=' = " & ctempRound & " KN'/></c></row>"
                Else
                    RowXml = "<row><c><x v='V'/><s v='Rd,max'/><x v=' = a'/><s v='cw'/><x v=' · b'/><s v='w'/><x v=' · z · v'/><s v='1'/><x v=' · f'/><s v='cd'/></c>"
                    RowXml &= "<f v='0'><n><x v='cotθ + cotα'/></n><d><x v='1 + cotθ'/><e v='2'/></d></f>"
                    RowXml &= "<c><x v=' = " & ctempRound & " KN'/></c></row>"
                End If

                MyXML.MyRow.Add(RowXml)
                ' The angle rows are appended after the VRd,max row, so they appear below it in
                ' the report.
                MyXML.Add_SimpleEqual(GREEK_ALPHA, "", Round(fact_alpha, 2), " deg")
                MyXML.Add_SimpleEqual(GREEK_THETA, "", Round(fact_theta, 2), " deg")

            End If
            Return Temp
        End Function
        Function Return_Asw(ByRef MyCE As ConcreteSection, ByRef TempS As String, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result) As Double
            Dim N1 As Integer = MyCE.N_stirrup_legs
            Dim A1 As Double = MyCE.Rv.Ast
            Dim Temp As Double
            ' A circular section always counts 2 legs, whatever N_stirrup_legs holds.
            If MyCE.Type = ConcreteSectionType.Circular Then N1 = 2
            ' Total stirrup area is the number of legs times the area of one bar. For example, 4
            ' legs × 0.785 = 3.14.
            Temp = N1 * A1
            TempS += "Area of stirrup " & MyCE.Rv.Name & vbCrLf
            TempS += "Asw= " & Round(Temp, 3) & " " & MyI.UnitA & vbCrLf
            If Version_Show_Equations Then
                MyXML.MyRow.Add("<row><c><x v='" & lstr(134) & MyCE.Rv.Name & "'/></c></row>")
                MyXML.MyRow.Add("<row><c><x v='A'/><s v='SW'/><x v=' = " & Round(Temp, 3) & " cm'/><e v='2'/></c></row>")
            End If
            Return Temp

        End Function
        ''' <summary>
        ''' Writes the required stirrup area per unit length, Asw/s, into myVal through ByRef. TempS
        ''' is accepted but not written here.
        ''' </summary>
        Sub Temp_Val_For_Shear_Reinf_Calculations(ByRef MyCE As ConcreteSection, ByRef z As Double, ByRef VED As Double, ByRef myVal As Double, ByRef TempS As String, ByRef MyGamma As Double, ByRef CC As ConcreteCode, ByRef MyI As ProjectInformation)
            Dim fyd As Double = Return_Fyd(CC, MyCE, MyGamma, MyI)
            Dim Theta As Double
            Dim Alpha As Double
            Dim fact_theta As Double = MyCE.Theta
            Dim fact_alpha As Double = MyCE.Alpha
            Theta = fact_theta * PI / 180
            Alpha = fact_alpha * PI / 180

            ' Worked example: θ = 45° and α = 90° give cotθ + cotα ≈ 1 and sinα = 1, so myVal ≈
            ' VED/(z·fyd·ConvFY).
            myVal = VED / (z * fyd * MyI.ConvFY * (1 / Tan(Theta) + 1 / Tan(Alpha)) * Sin(Alpha))
        End Sub

        Function Return_S_Rv(ByRef MyCE As ConcreteSection, ByRef z As Double, ByRef TempS As String, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result, ByRef VED As Double, ByRef MyCode As ConcreteCode) As Double
            Dim Temp As Double
            ' Return_Asw runs first, so its area lines precede the spacing line in the report.
            Dim ATemp As Double = Return_Asw(MyCE, TempS, MyI, MyXML)
            Dim STemp As Double
            Call Temp_Val_For_Shear_Reinf_Calculations(MyCE, z, VED, STemp, TempS, MyCode.gSteel, MyCode, MyI)
            ' The spacing is the provided area divided by the required area per length. A VED of 0
            ' makes STemp 0, and this Double division then yields infinity.
            Temp = ATemp / STemp
            TempS += "The calculated spacing of the shear reinforcement is S= " & Round(Temp, 3) & " " & MyI.UnitD & vbCrLf
            If Version_Show_Equations Then
                MyXML.MyRow.Add("<row><c><x v='" & lstr(135) & "S = " & Round(Temp, 3) & " cm'/></c></row>")
            End If
            Return Temp
        End Function
        ''' <summary>
        ''' Returns the magnitude of the design shear. Linear elements use Load_Min at end sections
        ''' 0 or 2, and any other index gives 0. Surfaces use the larger absolute component of
        ''' Load_Max(1).
        ''' </summary>
        Function Return_VED(ByRef MyCE As ConcreteElement, ByRef Section_index As Integer) As Double
            Dim Temp As Double

            Select Case MyCE.Type
                Case CE_Type.Linear
                    Select Case Section_index
                        Case 0
                            Temp = Abs(MyCE.Load_Min(0).Vyy)
                        Case 2
                            Temp = Abs(MyCE.Load_Min(2).Vyy)
                    End Select
                Case CE_Type.Surface
                    Temp = Max(Abs(MyCE.Load_Max(1).Vyy), Abs(MyCE.Load_Max(1).Vxx))
            End Select
            Return Temp
        End Function
        Function Return_Calculated_Spacing_String(ByRef MyCE As ConcreteSection, ByRef z As Double, ByRef S_Rv As Double, ByRef TempS As String, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result, ByRef VED As Double, ByRef MyCode As ConcreteCode) As String
            ' S_Rv is ByRef and is overwritten twice: first with the raw spacing, then with the
            ' value rounded down to the step.
            S_Rv = Return_S_Rv(MyCE, z, TempS, MyI, MyXML, VED, MyCode)
            Dim Temp As Double
            Dim Temp2 As String
            Dim ConvFc_Local As Double = 10
            ' The rounding step depends on the unit system: 1 for system 1, 10 for system 2, and
            ' otherwise 10 scaled by the length ratio between entry 1 and the project system.
            If MyI.UnitSystem = 1 Then
                ConvFc_Local = 1
            ElseIf MyI.UnitSystem = 2 Then
                ConvFc_Local = 10
            Else
                ConvFc_Local = 10 * UnitConvert(1).D / UnitConvert(MyI.UnitSystem - 1).D

            End If
            ' Int rounds toward negative infinity, so a positive spacing is always rounded down to
            ' a whole number of steps. With a step of 1 and S = 17.8, the result is 17, and Temp
            ' is then 17·1 = 17.
            S_Rv = Int(S_Rv / (ConvFc_Local)) * (ConvFc_Local)
            Temp = S_Rv * ConvFc_Local
            Temp2 = "Calculated shear reinforcement: " & MyCE.Rv.Name & " / " & Temp
            TempS += Temp2 & vbCrLf
            ' This result row is added regardless of Version_Show_Equations.
            Dim T = "<row><c><x v='" & lstr(136) & "'/></c>"
            T &= "<f v='0'><n><x v='" & MyCE.Rv.Name & "'/></n>"
            T &= "<d><x v='" & Temp & "'/></d></f></row>"
            MyXML.MyRow.Add(T)

            Return Temp2
        End Function
        Function Return_pw_min(ByRef MyCE As ConcreteSection, ByRef TempS As String, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result) As Double
            'ρw ≥ 0,08 √ fck / fyk
            Dim Temp, TempFyk, TempFck As Double
            TempFyk = MyCE.Fy
            TempFck = MyCE.Fc
            ' For unit systems other than SI, both strengths are scaled by the UnitConvert fc
            ' ratio before the square root, so the 0.08 coefficient is applied to converted
            ' stresses.
            If MyI.UnitSystem <> eUNIT_SYSTEM.SI Then
                Dim ConvFc_Local As Double = UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(1).fc
                TempFyk = TempFyk * ConvFc_Local
                TempFck = TempFck * ConvFc_Local
            End If
            ' Worked example: fck = 25 and fyk = 500 give 0.08·5/500 = 0.0008. The text line
            ' rounds this to three decimals and shows 0.001.
            Temp = 0.08 * Sqrt(TempFck) / TempFyk
            TempS += "Minimum shear reinforcement ratio:" & vbCrLf
            TempS += "ρw,min = 0.08 √fck (MPa) / fyk (MPa) = " & Round(Temp, 3) & vbCrLf
            If Version_Show_Equations Then
                MyXML.MyRow.Add("<row><c><x v='" & lstr(137) & "'/></c></row>")
                MyXML.MyRow.Add("<row><c><x v='ρ'/><s v='w,min'/><x v=' = 0.08'/></c><f v='2'><n><x v='fck (MPa)'/></n><d><x v='fyk (MPa)'/></d></f><c><x v=' = " & Round(Temp, 3) & "'/></c></row>")
            End If
            Return Temp
        End Function
        Function Return_pw(ByRef MyCE As ConcreteSection, ByRef Asw As Double, ByRef S As Double, ByRef bw As Double, ByRef z As Double, ByRef TempS As String, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result) As Double
            Dim Temp, Theta As Double
            Dim fact_alpha As Double = MyCE.Alpha
            ' The local named Theta actually holds the stirrup angle α in radians, taken from
            ' MyCE.Alpha.
            Theta = fact_alpha * PI / 180
            ' Worked example: Asw = 1.57, S = 15, bw = 30 and α = 90° give 1.57/(15·30·1) ≈
            ' 0.00349. The z argument is not used.
            Temp = Asw / (S * bw * Sin(Theta))
            TempS += "Provided shear reinforcement ratio:" & vbCrLf
            TempS += "ρw = Αsw / (s bw sinα) = " & Round(Temp, 3) & vbCrLf
            If Version_Show_Equations Then
                MyXML.MyRow.Add("<row><c><x v='" & lstr(138) & "'/></c></row>")
                MyXML.MyRow.Add("<row><c><x v='ρ'/><s v='w'/><x v=' = '/></c><f v='0'><n><x v='Asw'/></n><d><x v='s · b'/><s v='w'/><x v=' · sinα'/></d></f><c><x v=' = " & Round(Temp, 3) & "'/></c></row>")
            End If

            Return Temp
        End Function

    End Class
End Module
