' Computes extra edge reinforcement for slabs, secondary bar spacing, slab shear adequacy, and EC8
' minimum reinforcement and seismic factors for the RC solver. As it goes it appends a plain-text
' trace to TempS and formatted rows to the XML result. The edge routine derives each edge
' section's spacing from the mid-slab section (index 0) and compares the area that spacing
' provides with the area the edge moment requires. The EC8 helpers feed each other: the minimum
' ratio feeds the minimum area, and the KD factor feeds K2. Several routines read module-level
' state such as Ductility and Version_Show_Equations, so that state must be set before they are
' called.
Option Strict Off
Option Explicit On
Imports VALRANO.MOD_Concrete
Imports VALRANO.MOD_ConcreteSections
Imports VALRANO.MOD_RC_Slab
Imports VALRANO.MOD_Materials
Imports VALRANO.MOD_XmlResults
Imports VALRANO.MOD_UnitConversions
Imports VALRANO.MODprojectInfo
Imports VALRANO.MOD_Frame


Partial Module MOD_RCsolver_Calculations
    Partial Public Class RCsolver

#Region "2014 new version"
        ''' <summary>
        ''' Checks the two edges of one slab direction and writes extra bars onto the edge sections
        ''' in MyCE. Direction 1 handles bottom (section 2, moment Myy(2)) and top (section 1,
        ''' Myy(0)), and Direction 0 handles left (section 3, Mx(0)) and right (section 4, Mx(2)).
        ''' Any other value does nothing. Sections(0) must already hold its final spacing, because
        ''' every edge spacing is derived from it. TempS is ByRef and only ever appended to.
        ''' </summary>
        Public Sub EC2_Calculate_Extra_Reinf_For_edges(ByRef MyCE As Slab_RC, ByRef Direction As Integer, ByRef As_min As Double, ByRef TempS As String,
                                                       ByRef MyI As ProjectInformation, ByRef MyCode As ConcreteCode, ByRef MyXML As MyXML_Result, ByRef RebarSteel() As StructuralMaterial)
            ' Index 0 of each array holds the first edge handled in a case and index 1 the second.
            ' The ind entries are filled by As_req_slab and act as over-reinforcement flags.
            Dim AsIni_2_sides(1), AsReq_2_sides(1), ind(1) As Double, StringReinfIni As String
            Select Case Direction
                Case 1 'Yy going through the x axis
                    'Bottom Y-Y
                    TempS = TempS & "Bottom Edge Calculations" & vbCrLf
                    MyXML.MyRow.Add("<row><c><x v='" & lstr(323) & "'/></c></row>")
                    MyXML.MyRow.Add("<row><c><x v='--------------------------'/></c></row>")
                    ' The edge starts with every second mid-slab bar, so its spacing doubles. For
                    ' example, a 15 spacing in section 0 becomes 30 at the bottom edge, which
                    ' roughly halves the area provided there.
                    MyCE.Sections(2).S_x(0) = MyCE.Sections(0).S_x(0) * 2
                    AsIni_2_sides(0) = Return_As_prov_from_spacing(MyCE.Sections(2).S_x(0), MyCE.Sections(2).Rx(0), MyI)
                    StringReinfIni = Return_As_prov_String_from_spacing(MyCE.Sections(2).S_x(0), MyCE.Sections(2).Rx(0), AsIni_2_sides(0), TempS, MyI, MyXML)
                    ' The edge flag argument passed as True and the section index 2 make
                    ' As_req_slab size the bottom-edge section. It also sets ind(0) when tension
                    ' steel alone cannot carry the moment.
                    AsReq_2_sides(0) = As_req_slab(MyCE, 2, MyCE.Myy(2), As_min, TempS, True, MyI, MyCode, MyXML, ind(0), RebarSteel)
                    ' The inadequacy warning is only reported. The area comparison below still
                    ' runs, so extra bars may still be recorded for an edge that has been flagged.
                    If ind(0) > 0 Then
                        MyXML.Add_SimpleText("*** WARNING : SLAB NOT ADEQUATE")
                        MyXML.Add_SimpleText("Moment loads on bottom edge Y-Y direction exceed max. permitted tensile reinforcement requirements.")
                        MyXML.Add_SimpleText("Compressive reinforcement required but current version does not place compression reinforcement on slabs")
                        MyXML.Add_SimpleText("Please increase slab thickness!")
                    End If

                    ' Equality counts as enough. The spacing is left untouched and only the
                    ' no-extra message rows are written.
                    If AsIni_2_sides(0) >= AsReq_2_sides(0) Then
                        TempS = TempS & "No Extra reinforcement is needed for bottom edge" & vbCrLf
                        TempS = TempS & vbCrLf
                        MyXML.MyRow.Add("<row><c><x v='" & lstr(324) & "'/></c></row>")
                        MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
                    Else
                        'Prapei na kanw extra wraki
                        MyCE.Sections(2).S_add(0) = MyCE.Sections(2).S_x(0)
                        ' Extra bars are recorded at the same spacing as the edge bars already
                        ' placed, and Return_Extra_reinf_String reports them to both outputs.
                        Return_Extra_reinf_String(MyCE.Sections(2).S_add(0), MyCE.Sections(2).Rx(0), TempS, MyXML)
                        TempS = TempS & vbCrLf
                    End If

                    'Top Y-Y---------------
                    TempS = TempS & "Top Edge Calculations" & vbCrLf
                    MyXML.MyRow.Add("<row><c><x v='" & lstr(325) & "'/></c></row>")
                    MyXML.MyRow.Add("<row><c><x v='--------------------------'/></c></row>")
                    ' The top edge repeats the bottom-edge sequence on section 1. It uses index 1
                    ' of the work arrays so that the bottom result is kept.
                    MyCE.Sections(1).S_x(0) = MyCE.Sections(0).S_x(0) * 2
                    AsIni_2_sides(1) = Return_As_prov_from_spacing(MyCE.Sections(1).S_x(0), MyCE.Sections(1).Rx(0), MyI)
                    StringReinfIni = Return_As_prov_String_from_spacing(MyCE.Sections(1).S_x(0), MyCE.Sections(1).Rx(0), AsIni_2_sides(1), TempS, MyI, MyXML)
                    ' The top edge is sized with the first Myy entry, while the bottom edge used
                    ' the third.
                    AsReq_2_sides(1) = As_req_slab(MyCE, 1, MyCE.Myy(0), As_min, TempS, True, MyI, MyCode, MyXML, ind(1), RebarSteel)
                    If ind(1) > 0 Then
                        MyXML.Add_SimpleText("*** WARNING : SLAB NOT ADEQUATE")
                        MyXML.Add_SimpleText("Moment loads on top edge Y-Y direction exceed max. permitted tensile reinforcement requirements.")
                        MyXML.Add_SimpleText("Compressive reinforcement required but current version does not place compression reinforcement on slabs")
                        MyXML.Add_SimpleText("Please increase slab thickness!")
                    End If

                    If AsIni_2_sides(1) >= AsReq_2_sides(1) Then
                        TempS = TempS & "No Extra reinforcement is needed for top edge" & vbCrLf
                        TempS = TempS & vbCrLf
                        MyXML.MyRow.Add("<row><c><x v='" & lstr(326) & "'/></c></row>")
                        MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
                    Else
                        'Prapei na kanw extra wraki
                        MyCE.Sections(1).S_add(0) = MyCE.Sections(1).S_x(0)
                        Return_Extra_reinf_String(MyCE.Sections(1).S_add(0), MyCE.Sections(1).Rx(0), TempS, MyXML)
                        TempS = TempS & vbCrLf
                    End If

                ' The X-X direction varies S_y and Ry rather than S_x and Rx, with the same
                ' doubling and comparison logic.
                Case 0
                    'Xx going through the y axis
                    'Left X-X---------------
                    TempS = TempS & "Left Edge Calculations" & vbCrLf
                    MyXML.MyRow.Add("<row><c><x v='" & lstr(327) & "'/></c></row>")
                    MyXML.MyRow.Add("<row><c><x v='--------------------------'/></c></row>")
                    ' Left edge spacing comes from section 0's S_y, for example 20 becomes 40.
                    MyCE.Sections(3).S_y(0) = MyCE.Sections(0).S_y(0) * 2
                    AsIni_2_sides(0) = Return_As_prov_from_spacing(MyCE.Sections(3).S_y(0), MyCE.Sections(3).Ry(0), MyI)
                    StringReinfIni = Return_As_prov_String_from_spacing(MyCE.Sections(3).S_y(0), MyCE.Sections(3).Ry(0), AsIni_2_sides(0), TempS, MyI, MyXML)
                    ' The left edge uses Mx(0) and the right edge uses Mx(2), mirroring the Myy
                    ' indices used for the Y-Y edges.
                    AsReq_2_sides(0) = As_req_slab(MyCE, 3, MyCE.Mx(0), As_min, TempS, True, MyI, MyCode, MyXML, ind(0), RebarSteel)
                    If ind(0) > 0 Then
                        MyXML.Add_SimpleText("*** WARNING : SLAB NOT ADEQUATE")
                        MyXML.Add_SimpleText("Moment loads on left edge X-X direction exceed max. permitted tensile reinforcement requirements.")
                        MyXML.Add_SimpleText("Compressive reinforcement required but current version does not place compression reinforcement on slabs")
                        MyXML.Add_SimpleText("Please increase slab thickness!")
                    End If

                    If AsIni_2_sides(0) >= AsReq_2_sides(0) Then
                        TempS = TempS & "No Extra reinforcement is needed for left edge" & vbCrLf
                        TempS = TempS & vbCrLf
                        MyXML.MyRow.Add("<row><c><x v='" & lstr(328) & "'/></c></row>")
                        MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
                    Else
                        'Prapei na kanw extra wraki
                        MyCE.Sections(3).S_add(0) = MyCE.Sections(3).S_y(0)
                        Return_Extra_reinf_String(MyCE.Sections(3).S_add(0), MyCE.Sections(3).Ry(0), TempS, MyXML)
                        TempS = TempS & vbCrLf
                    End If

                    'Right X-X-------------------
                    TempS = TempS & "Right Edge Calculations" & vbCrLf
                    MyXML.MyRow.Add("<row><c><x v='" & lstr(329) & "'/></c></row>")
                    MyXML.MyRow.Add("<row><c><x v='--------------------------'/></c></row>")
                    ' The right edge repeats the left-edge steps on section 4 and writes into
                    ' index 1 of the work arrays.
                    MyCE.Sections(4).S_y(0) = MyCE.Sections(0).S_y(0) * 2
                    AsIni_2_sides(1) = Return_As_prov_from_spacing(MyCE.Sections(4).S_y(0), MyCE.Sections(4).Ry(0), MyI)
                    StringReinfIni = Return_As_prov_String_from_spacing(MyCE.Sections(4).S_y(0), MyCE.Sections(4).Ry(0), AsIni_2_sides(1), TempS, MyI, MyXML)
                    ' ind(1) is overwritten here, so the top-edge flag from the other case cannot
                    ' leak in, because only one case runs per call.
                    AsReq_2_sides(1) = As_req_slab(MyCE, 4, MyCE.Mx(2), As_min, TempS, True, MyI, MyCode, MyXML, ind(1), RebarSteel)
                    If ind(1) > 0 Then
                        MyXML.Add_SimpleText("*** WARNING : SLAB NOT ADEQUATE")
                        MyXML.Add_SimpleText("Moment loads on right edge X-X direction exceed max. permitted tensile reinforcement requirements.")
                        MyXML.Add_SimpleText("Compressive reinforcement required but current version does not place compression reinforcement on slabs")
                        MyXML.Add_SimpleText("Please increase slab thickness!")
                    End If

                    If AsIni_2_sides(1) >= AsReq_2_sides(1) Then
                        TempS = TempS & "No Extra reinforcement is needed for right edge" & vbCrLf
                        TempS = TempS & vbCrLf
                        MyXML.MyRow.Add("<row><c><x v='" & lstr(330) & "'/></c></row>")
                        MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
                    Else
                        'Prapei na kanw extra wraki
                        MyCE.Sections(4).S_add(0) = MyCE.Sections(4).S_y(0)
                        Return_Extra_reinf_String(MyCE.Sections(4).S_add(0), MyCE.Sections(4).Ry(0), TempS, MyXML)
                        TempS = TempS & vbCrLf
                    End If

            End Select
        End Sub

        ''' <summary>
        ''' Dispatches on the design code. S_y is used only on the EC2 path. If neither IsEC2 nor
        ''' IsACI is set, the function returns its default of 0.
        ''' </summary>
        Public Function Slab_MaxSecondaryReinforcementSpacing(ByRef MyCE As Slab_Section, ByRef S_y As Double, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result, ByRef MyCode As ConcreteCode) As Double
            If MyCode.IsEC2 = True Then
                Slab_MaxSecondaryReinforcementSpacing = EC2_Slab_MaxSecondaryReinforcementSpacing(MyCE, S_y, MyI, MyXML)
            ElseIf MyCode.IsACI = True Then
                Slab_MaxSecondaryReinforcementSpacing = ACI_Slab_MaxReinforcementSpacing(MyCE, MyI, MyXML)
            End If
        End Function
        ''' <summary>
        ''' The limit is the smallest of three values: five times the main spacing, 3.5 times the
        ''' slab thickness, and a fixed 45 (cm in SI). For example, S_y = 15 and h = 20 give 75, 70
        ''' and 45, so 45 governs. With h = 10 and S_y = 6, the three values are 30, 35 and 45, so
        ''' 30 governs.
        ''' </summary>
        Public Function EC2_Slab_MaxSecondaryReinforcementSpacing(ByRef MyCE As Slab_Section, ByRef S_y As Double, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result) As Double
            Dim S_max As Double, TempD As Double, S_bot_From_Main_Reinf As Double, S_bot_From_thickness As Double
            TempD = 45
            ' The fixed cap is converted by the ratio of the SI length factor to the active
            ' system's length factor. The enum value minus one indexes UnitConvert.
            If MyI.UnitSystem <> eUNIT_SYSTEM.SI Then TempD = TempD * UnitConvert(eUNIT_SYSTEM.SI - 1).Dx / UnitConvert(MyI.UnitSystem - 1).Dx
            S_bot_From_Main_Reinf = 5 * S_y
            MyXML.Add_TwoParameterMultiply("Max. secondary reinf. spacing S", "2max.1", "5", "", "main reinf. spacing", "", Math.Round(S_bot_From_Main_Reinf, MyI.RoundDX), MyI.UnitD)
            S_bot_From_thickness = 3.5 * MyCE.h
            MyXML.Add_TwoParameterMultiply("Max. secondary reinf. spacing S", "2max.2", "3.5", "", "h", "", Math.Round(S_bot_From_thickness, MyI.RoundDX), MyI.UnitD)
            MyXML.Add_TwoParameterMultiply("Max. secondary reinf. spacing S", "2max.3", "45", "", "cm", "", Math.Round(TempD, MyI.RoundDX), MyI.UnitD)
            ' The thickness limit and the fixed cap are combined first, and the result is then
            ' compared with the main-spacing limit. The order does not change the minimum.
            S_bot_From_thickness = Math.Min(S_bot_From_thickness, TempD)
            S_max = Math.Min(S_bot_From_Main_Reinf, S_bot_From_thickness)
            MyXML.Add_SimpleEqual("Thus maximum secondary reinf. spacing S", "2max", Math.Round(S_max, MyI.RoundDX), MyI.UnitD)
            EC2_Slab_MaxSecondaryReinforcementSpacing = S_max
        End Function
        ''' <summary>
        ''' Compares one capacity for the mid-slab section against the largest absolute nodal shear
        ''' in either direction. Results go only to the XML output and nothing is returned.
        ''' </summary>
        Public Sub Slab_Examine_Shear(ByRef MyCE As Slab_RC, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result, ByRef MyCode As ConcreteCode)
            ' MaxV starts at 0. If both arrays are Nothing or hold only zero values, it stays
            ' 0 and the check passes.
            Dim DeltaV As Double, MaxV As Double
            Dim i As Integer

            ' The capacity is taken from section 0 alone, so the edge sections do not affect this
            ' check.
            DeltaV = ACI_Slab_ShearCap(MyCE.Sections(0), MyCode, False, MyI, MyXML)
            'Calculate Maximum Shear from joints:
            If Not MyCE.Vx Is Nothing Then
                ' Vx and Vy are scanned together, so the larger magnitude from either
                ' direction governs.
                For i = 0 To MyCE.Vx.GetUpperBound(0)
                    MaxV = Math.Max(MaxV, Math.Abs(MyCE.Vx(i)))
                Next
            End If
            If Not MyCE.Vy Is Nothing Then
                For i = 0 To MyCE.Vy.GetUpperBound(0)
                    MaxV = Math.Max(MaxV, Math.Abs(MyCE.Vy(i)))
                Next
            End If
            ' The value is reported in force per unit length, matching the per-width shears held
            ' in Vx and Vy.
            MyXML.Add_SimpleEqual("Maximum shear force on slab, V", "max", Math.Round(MaxV, MyI.RoundF), MyI.UnitF & "/" & MyI.UnitL)
            ' A capacity exactly equal to the maximum shear passes.
            If DeltaV >= MaxV Then
                MyXML.Add_SimpleText("Slab shear capacity is greater than maximum shear force.")
            Else
                MyXML.Add_SimpleText("WARNING: Slab shear capacity is smaller than maximum shear force.")
                MyXML.Add_SimpleText("Slab is not adequate for shear.")
            End If
        End Sub

        ''' <summary>
        ''' Returns the EC8 minimum tension ratio 0.5·fctm/fyk for a beam section. When
        ''' IsMiddlePoint is True it exits before any output, returning 0 and leaving TempS and the
        ''' XML untouched.
        ''' </summary>
        Public Function Return_pmin_beams_EC8(ByRef MyCE As ConcreteSection, ByRef TempS As String, ByRef MyXML As MyXML_Result,
                                              ByRef IsTopB As Boolean, ByRef IsMiddlePoint As Boolean, ByRef MyI As ProjectInformation) As Double
            Dim pmin As Double, FyKa, Fctma, Ba, Da As Double
            ' Both this function and Return_As_min_calc_EC8 exit on IsMiddlePoint. A mid-span
            ' point therefore produces a zero minimum on either entry path.
            If IsMiddlePoint = True Then Exit Function
            'Minimum amount of reinforcement
            FyKa = MyCE.Fy
            Fctma = Return_Fctm(MyCE, MyI)
            Ba = Return_b(MyCE, IsTopB)
            Da = Return_D(MyCE)
            ' fctm comes from Return_Fctm and fyk from the section's Fy, so the two must share a
            ' unit system for the ratio to be dimensionless.
            pmin = 0.5 * Fctma / FyKa

            ' Rounding to seven decimals keeps the ratio. For example, Fctm = 2.6 and
            ' Fyk = 500 give 0.0026.
            pmin = Math.Round(pmin, 7)
            TempS = TempS & "Minimum geometric reinforcement ratio:" & vbCrLf
            TempS = TempS & "pmin = 0.5 * Fctm / Fyk= " & pmin & vbCrLf
            If Version_Show_Equations = True Then
                MyXML.MyRow.Add("<row><c><x v='" & lstr(Problem_Type_Not_Defined) & "'/></c></row>")
                MyXML.MyRow.Add("<row><c><x v='p'/><s v='min'/><x v='0.5 · '/></c><f v='0'><n><x v='f'/><s v='ctm'/></n><d><x v='f'/><s v='yk'/></d></f><c><x v=' = " & pmin & "'/></c></row>")
            End If
            Return_pmin_beams_EC8 = pmin
        End Function
        ''' <summary>
        ''' Turns the minimum ratio into an area using width b (chosen by IsTopB) and depth d. Under
        ''' DCM it also enforces a fixed floor. The ratio's own trace lines are written first,
        ''' through the nested call.
        ''' </summary>
        Public Function Return_As_min_calc_EC8(ByRef MyCE As ConcreteSection, ByRef TempS As String, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result,
                                               ByRef IsTopB As Boolean, ByRef IsMiddlePoint As Boolean) As Double
            Dim As_min_calc, pmin, FyKa, Ba, Da, As_min_2 As Double
            ' Exiting here returns 0 and skips the nested ratio call, so nothing is traced for
            ' mid-span points.
            If IsMiddlePoint = True Then Exit Function
            pmin = Return_pmin_beams_EC8(MyCE, TempS, MyXML, IsTopB, IsMiddlePoint, MyI)
            Ba = Return_b(MyCE, IsTopB)
            FyKa = MyCE.Fy
            Da = Return_D(MyCE)

            ' As an example, pmin 0.0026 with b = 30 and d = 50 gives 3.9, which is rounded to
            ' three decimals.
            As_min_calc = pmin * Ba * Da
            As_min_calc = Math.Round(As_min_calc, 3)
            TempS = TempS & "Calculated minimum longitudinal reinforcement:" & vbCrLf
            TempS = TempS & "As_min_calc = pmin * b * d = " & As_min_calc & " " & MyI.UnitA & vbCrLf
            If Version_Show_Equations = True Then
                MyXML.MyRow.Add("<row><c><x v='" & lstr(101) & "'/></c></row>")
                MyXML.MyRow.Add("<row><c><x v='A'/><s v='s,min,calc'/><x v=' = pmin · b · d'/></c><c><x v=' = " & As_min_calc & " " & MyI.UnitD & "'/><e v='2'/></c></row>")
            End If
            If IsMiddlePoint = True Then Exit Function
            ' Only DCM adds the fixed floor. DCL and any other class return the calculated area
            ' unchanged.
            If Ductility = eDuctilityClass.DCM Then
                'Second option (A's,min,2) 
                'Definition of additional minimum reinforcement
                Dim As_min_2_2 As Double = 3.08
                ' The SI area of 3.08 is displayed with the label (2Φ14). It is converted by the
                ' ratio of the SI area factor to the active system's area factor, and then rounded
                ' to RoundA.
                If MyI.UnitSystem <> eUNIT_SYSTEM.SI Then
                    As_min_2_2 = As_min_2_2 * UnitConvert(eUNIT_SYSTEM.SI - 1).A / UnitConvert(MyI.UnitSystem - 1).A
                    As_min_2_2 = Math.Round(As_min_2_2, MyI.RoundA)
                End If
                If Version_Show_Equations = True Then MyXML.MyRow.Add("<row><c><x v='A'/><s v='s,min,2'/><x v=' = " & As_min_2_2 & MyI.UnitD & "'/><e v='2'/><x v=' (2Φ14)'/></c></row>")
                ' The larger value wins. In the example above, 3.9 is kept, while b = 25 and d =
                ' 40 give 2.6, which is raised to 3.08.
                As_min_2 = Math.Max(As_min_calc, As_min_2_2)
                If Version_Show_Equations = True Then MyXML.MyRow.Add("<row><c><x v='A'/><s v='s,min'/><x v=' = max{A'/><s v='s,min,1'/><x v=', A'/><s v='s,min,2'/><x v='}'/></c></row>")
            Else
                ' Without the DCM floor, the result equals the rounded pmin·b·d.
                As_min_2 = As_min_calc
            End If
            Return_As_min_calc_EC8 = As_min_2
        End Function

        ''' <summary>
        ''' Back-calculates the ratio a final minimum area represents, Asmin/(b·d). It only writes
        ''' an XML row, and only when equations are shown. Nothing is returned and Asmin is not
        ''' changed.
        ''' </summary>
        Public Sub Calc_Final_pmin_EC8(ByRef MyCE As ConcreteSection, ByRef Asmin As Double, ByRef MyXML As MyXML_Result, ByRef IsTopReinforcement As Boolean)
            Dim B, pmin, D As Double
            B = Return_b(MyCE, IsTopReinforcement)
            pmin = MyCE.Fy
            D = Return_D(MyCE)
            ' For example, 3.08/(25·40) gives 0.00308. Because these are Doubles, a zero b or d
            ' yields Infinity or NaN rather than an exception.
            pmin = Asmin / (B * D)
            If Version_Show_Equations = True Then
                MyXML.MyRow.Add("<row><c><x v='p'/><s v='min'/><x v=' = " & Math.Round(pmin, 7) & "'/></c></row>")
            End If
        End Sub

        ''' <summary>
        ''' Picks the factor from the module-level Ductility: 1 for DCL and 1.12 for every other
        ''' class. The XML rows explain which case applied.
        ''' </summary>
        Public Function Return_simulation_uncertainty_factor(ByRef MyXML As MyXML_Result) As Double
            Dim u As Double
            If Ductility = eDuctilityClass.DCL Then
                u = 1
                If Version_Show_Equations Then
                    MyXML.MyRow.Add("<row><c><x v='" & lstr(402) & "'/></c></row>")
                    MyXML.MyRow.Add("<row><c><x v='" & lstr(406) & " => Factor = " & u & "'/></c></row>")
                End If
            Else
                ' The else branch covers DCM and any further class alike.
                u = 1.12
                If Version_Show_Equations Then
                    MyXML.MyRow.Add("<row><c><x v='" & lstr(402) & "'/></c></row>")
                    MyXML.MyRow.Add("<row><c><x v='" & lstr(407) & " => Factor = " & u & "'/></c></row>")
                End If
            End If
            Return_simulation_uncertainty_factor = u
        End Function
        ''' <summary>
        ''' Returns the KD factor for a joint. Internal joints get 1 under DCL and 0.666667 under
        ''' DCM. External joints, and any other ductility class, end with 0, because KD starts at 0
        ''' and no other branch assigns it.
        ''' </summary>
        Public Function Return_Factor_KD(ByRef TempDuctilityClass As Integer, ByRef Selected_joint As Joint, ByRef MyXML As MyXML_Result) As Double
            Dim KD As Double
            If Version_Show_Equations Then
                MyXML.MyRow.Add("<row><c><x v='" & lstr(404) & "'/></c></row>")
            End If
            ' The joint type is tested before the ductility class, so an external joint never
            ' reaches the class selection.
            If Selected_joint.Is_External_joint = False Then
                Select Case TempDuctilityClass
                    Case eDuctilityClass.DCL
                        KD = 1
                        If Version_Show_Equations Then
                            MyXML.MyRow.Add("<row><c><x v='" & lstr(406) & " => K'/><s v='Rd'/><x v=' = " & KD & "'/></c></row>")
                        End If
                    Case eDuctilityClass.DCM
                        KD = 0.666667
                        If Version_Show_Equations Then
                            MyXML.MyRow.Add("<row><c><x v='" & lstr(407) & " => K'/><s v='Rd'/><x v=' = " & KD & "'/></c></row>")
                        End If
                End Select
            Else
                ' Only the XML row depends on Version_Show_Equations here. The returned value is 0
                ' either way.
                If Version_Show_Equations Then
                    KD = 0
                    MyXML.MyRow.Add("<row><c><x v='" & lstr(401) & " => K'/><s v='Rd'/><x v=' = 0" & "'/></c></row>")
                End If
            End If

            Return_Factor_KD = KD
        End Function
        ''' <summary>
        ''' Returns 6.25 for DCL and 0.666667 for DCM. Any other class falls through the Select and
        ''' returns 0.
        ''' </summary>
        Public Function Return_Factor_K1(ByRef TempDuctilityClass As Integer, ByRef Selected_joint As Joint, ByRef MyXML As MyXML_Result) As Double
            Dim K1 As Double
            If Version_Show_Equations Then
                MyXML.MyRow.Add("<row><c><x v='" & lstr(404) & "'/></c></row>")
            End If
            ' Unlike KD, this factor does not depend on whether the joint is external.
            Select Case TempDuctilityClass
                Case eDuctilityClass.DCL
                    K1 = 6.25
                    If Version_Show_Equations Then
                        MyXML.MyRow.Add("<row><c><x v='" & lstr(406) & " => K'/><s v='Rd'/><x v=' = " & K1 & "'/></c></row>")
                    End If
                Case eDuctilityClass.DCM
                    K1 = 0.666667
                    If Version_Show_Equations Then
                        MyXML.MyRow.Add("<row><c><x v='" & lstr(407) & " => K'/><s v='Rd'/><x v=' = " & K1 & "'/></c></row>")
                    End If
            End Select
            Return_Factor_K1 = K1
        End Function

        ''' <summary>
        ''' Computes K2 = 1 + 0.75·KD·0.5, so it grows linearly from 1 when KD is 0.
        ''' </summary>
        Public Function Return_Factor_K2(ByRef KD As Double, ByRef MyXML As MyXML_Result) As Double
            Dim K2 As Double
            ' KD = 0.666667 gives 1 + 0.25 = 1.25, and KD = 1 gives 1.375. The ratio term in the
            ' displayed formula is fixed at 0.5 in the calculation.
            K2 = 1 + 0.75 * KD * 0.5
            If Version_Show_Equations Then
                MyXML.MyRow.Add("<row><c><x v='" & lstr(408) & "'/></c></row>")
                MyXML.MyRow.Add("<row><c><x v='K'/><s v='2'/><x v=' = 1 + 0.75 · K'/><s v='D'/><x v=' · '/></c><f v='0'><n><x v='p'/></n><d><x v='p'/><s v='max'/></d></f><c><x v=' = " & K2 & "'/></c></row>")
            End If
            Return_Factor_K2 = K2
        End Function
#End Region

    End Class

End Module
