' Designs the reinforcement of a reinforced concrete frame under EC8 and supplies default beam and
' column elements plus spectrum and damping helpers. Calculate_Frame_EC8 runs the whole chain: it
' echoes the input through Create_input_data_for_all_frame_objects, designs beam longitudinal
' steel, then designs columns joint by joint after a capacity check at joints 0 and 1, and ends
' with shear design for all beams and columns. Every report line is appended to MyXML.MyRow as a
' row fragment, with labels looked up through lstr. The steps share module-level state:
' Elements_Beams, Elements_Columns, Joints, Sections_Beams, Frame_Analysis_Type and
' ConcreteCodes(CurrentConcreteCode).
Partial Module MOD_RCsolver_Calculations
    Partial Public Class RCsolver
#Region "Public variables"

#End Region
#Region "Frame calculations EC8"



        ''' <summary>
        ''' Reports and computes the required longitudinal steel at section 0 (start), then 2 (end),
        ''' then 1 (middle), writing into As_required_start, As_required_End and As_required_middle.
        ''' The code object comes from ConcreteCodes(CurrentConcreteCode) on each call. Any
        ''' exception sets calcs_resulted to False, shows a message box and skips the steps that
        ''' remain, so the beam may hold only partial results.
        ''' </summary>
        Public Sub Calculate_Beam_longitudinal_reinf_EC8(ByRef MyCe As ConcreteElement, ByRef MyCode As ConcreteCode,
                                                         ByRef calcs_resulted As Boolean, ByRef MyXML As MyXML_Result, ByRef MyGeneralInfo As ProjectInformation)
            Dim diameter As Double
            Try
                MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
                MyXML.MyRow.Add("<row><c><x v='" & lstr(415) & MyCe.Name_Elem & "'/></c></row>")
                MyXML.MyRow.Add("<row><c><x v='" & lstr(122) & "'/></c></row>")
                MyXML.MyRow.Add("<row><c><x v='*************************************************'/></c></row>")
                MyXML.MyRow.Add("<row><c><x v='" & lstr(123) & "'/></c></row>")
                MyXML.MyRow.Add("<row><c><x v='-----------------------------------------'/></c></row>")
                ' Section index 0 is the left end, and the left-end progress indicator is passed
                ' in.
                Beams_Calculate_As_req(MyCe, 0, MyCe.As_required_start, Calc_progress_S_Beam_Left, MyGeneralInfo, ConcreteCodes(CurrentConcreteCode), calcs_resulted, MyXML)
                MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
                MyXML.MyRow.Add("<row><c><x v='" & lstr(124) & "'/></c></row>")
                MyXML.MyRow.Add("<row><c><x v='-----------------------------------------'/></c></row>")
                ' Index 2 is the right end. It runs before the middle, so the report lists start,
                ' end, middle in that order.
                Beams_Calculate_As_req(MyCe, 2, MyCe.As_required_End, Calc_progress_S_Beam_Right, MyGeneralInfo, ConcreteCodes(CurrentConcreteCode), calcs_resulted, MyXML)
                MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
                MyXML.MyRow.Add("<row><c><x v='" & lstr(125) & "'/></c></row>")
                MyXML.MyRow.Add("<row><c><x v='---------------------------------'/></c></row>")
                ' Index 1 is the midspan section.
                Beams_Calculate_As_req(MyCe, 1, MyCe.As_required_middle, Calc_progress_S_Beam_Middle, MyGeneralInfo, ConcreteCodes(CurrentConcreteCode), calcs_resulted, MyXML)
                ' These three steps run only after all three sections hold their required areas,
                ' because they work across the whole element.
                Find_maximum_minimum_Rebar_diameter_EC8(MyCe, diameter)
                pass_reinf_to_compressed_section(MyCe)
                Recheck_All_Sections_And_Pass_Minimum_Diameter_if_less_than_Minimum(MyCe)
            Catch ex As Exception
                ' Failure is reported through the ByRef flag, not rethrown, so the frame loop goes
                ' on to the next beam.
                calcs_resulted = False
                MsgBox(ex.ToString)
            End Try
        End Sub
        ''' <summary>
        ''' Runs the full frame design. Order matters: beams are designed first, then columns
        ''' grouped by the joint index at each end, and shear is designed last. Capacity design is
        ''' on only when Frame_Analysis_Type is 0, and type 1 (pushover) fully designs only the
        ''' first beam.
        ''' </summary>
        Public Sub Calculate_Frame_EC8(ByRef calcs_resulted As Boolean, ByRef optResclice As Boolean, ByRef MyXML As MyXML_Result, ByRef MCONC() As StructuralMaterial, ByRef MREB() As StructuralMaterial, ByRef MyGeneralInfo As ProjectInformation)
            Dim b_index As Integer
            Dim c_index As Integer
            Dim c_Code As New ConcreteCode
            c_Code = ConcreteCodes(CurrentConcreteCode)
            Dim MyInformation As New ProjectInformation
            Dim Uniform_Y As String
            Dim Uniform_Diameter As Boolean
            ' -1 marks a demand that has not been computed. Only the start and middle values are
            ' checked against it before the column loops.
            Dim Demanded_omega_wd_Start As Double = -1
            Dim Demanded_omega_wd_middle As Double = -1
            Dim Demanded_omega_wd_End As Double = -1
            Dim Demanded_omega_wd_middle2 As Double = -1
            Dim Uniform_Qd As Boolean
            Dim Ignore_Rotation_Check As Boolean = False
            Dim Capacity_design_EC8 As Boolean
            Dim joint_index As Integer
            Uniform_Qd = False
            Ignore_Rotation_Check = False
            Capacity_design_EC8 = False
            ' Only analysis type 0 turns on capacity design. That flag is passed to the joint
            ' checks and to both shear routines.
            If Frame_Analysis_Type = 0 Then
                Capacity_design_EC8 = True
            End If
            MyInformation = MyGeneralInfo
            ' The input echo is written before any design output, so the report opens with
            ' materials, joints and element data.
            Create_input_data_for_all_frame_objects(MyInformation, MyXML, c_Code)
            Dim total_beams, total_columns As Integer
            If Elements_Beams IsNot Nothing Then
                ' GetUpperBound returns the last index, so the loops below are inclusive. A single
                ' beam gives 0 and one pass.
                total_beams = Elements_Beams.GetUpperBound(0)
                ' Outside pushover, every beam gets its full longitudinal design and then its
                ' detailed sections built from Sections_Beams.
                If Frame_Analysis_Type <> 1 Then 'Not Pushover
                    For b_index = 0 To total_beams
                        Calculate_Beam_longitudinal_reinf_EC8(Elements_Beams(b_index), c_Code, calcs_resulted, MyXML, MyGeneralInfo)
                        Elements_Beams(b_index).Generate_DetailedSections(Sections_Beams, 0, False, optResclice, True, Me, GeneralMode, CurrentConcreteCode, MCONC, MREB, MyGeneralInfo)
                    Next
                Else
                    ' In pushover, only beam 0 is designed. The others get simple detailed
                    ' sections from the type of their own section 0.
                    b_index = 0
                    'Distinguish between First beam and all others
                    Calculate_Beam_longitudinal_reinf_EC8(Elements_Beams(b_index), c_Code, calcs_resulted, MyXML, MyGeneralInfo)
                    Elements_Beams(b_index).Generate_DetailedSections(Sections_Beams, 0, False, optResclice, True, Me, GeneralMode, CurrentConcreteCode, MCONC, MREB, MyGeneralInfo)
                    ' With one beam, total_beams is 0 and this loop is skipped.
                    If total_beams > 0 Then
                        For b_index = 1 To total_beams
                            Elements_Beams(b_index).Generate_DetailedSectionsSimple(Elements_Beams(b_index).Sections(0).Type, False, optResclice, True, Me, GeneralMode, CurrentConcreteCode, MCONC, MREB, MyGeneralInfo)
                        Next
                    End If
                End If
            End If
            If Elements_Columns IsNot Nothing Then
                total_columns = Elements_Columns.GetUpperBound(0)
                joint_index = 0
                ' Joint 0 fills the demanded values for column bottoms and tops meeting there.
                ' They go back through the ByRef arguments.
                Capacity_design_EC8_for_each_joint(joint_index, Demanded_omega_wd_Start, Demanded_omega_wd_End, MyInformation, Uniform_Qd, Ignore_Rotation_Check, c_Code, calcs_resulted, Capacity_design_EC8, MyXML)
                ' Columns whose first node is joint 0 are designed only if the joint check
                ' produced a start demand.
                If Demanded_omega_wd_Start > -1 Then
                    For c_index = 0 To total_columns
                        If Elements_Columns(c_index).Node_index1 = 0 Then
                            ' The trailing 0 pairs with Node_index1. The loops that match on
                            ' Node_index2 pass 1 instead.
                            Calculate_column_longitudinal_Reinf_EC8(Elements_Columns(c_index), Demanded_omega_wd_Start, c_Code, calcs_resulted, MyInformation, Uniform_Diameter, Uniform_Y, 0, MyXML)
                            Elements_Columns(c_index).Generate_DetailedSections(Sections_Columns, 2, True, optResclice, True, Me, GeneralMode, CurrentConcreteCode, MCONC, MREB, MyGeneralInfo)
                        End If
                    Next
                End If
                ' Columns ending at joint 0 are designed with Demanded_omega_wd_End, and there is
                ' no -1 check first. It can still hold -1.
                For c_index = 0 To total_columns
                    If Elements_Columns(c_index).Node_index2 = 0 Then
                        Calculate_column_longitudinal_Reinf_EC8(Elements_Columns(c_index), Demanded_omega_wd_End, c_Code, calcs_resulted, MyInformation, Uniform_Diameter, Uniform_Y, 1, MyXML)
                        Elements_Columns(c_index).Generate_DetailedSections(Sections_Columns, 2, True, optResclice, True, Me, GeneralMode, CurrentConcreteCode, MCONC, MREB, MyGeneralInfo)
                    End If
                Next
                ' Joint 1 repeats the same pattern, with its own pair of demand variables.
                joint_index = 1
                Capacity_design_EC8_for_each_joint(joint_index, Demanded_omega_wd_middle, Demanded_omega_wd_middle2, MyInformation, Uniform_Qd, Ignore_Rotation_Check, c_Code, calcs_resulted, Capacity_design_EC8, MyXML)
                ' Same guard as for joint 0. Only the start-side demand is checked.
                If Demanded_omega_wd_middle > -1 Then
                    For c_index = 0 To total_columns
                        If Elements_Columns(c_index).Node_index1 = 1 Then
                            Calculate_column_longitudinal_Reinf_EC8(Elements_Columns(c_index), Demanded_omega_wd_middle, c_Code, calcs_resulted, MyInformation, Uniform_Diameter, Uniform_Y, 0, MyXML)
                            Elements_Columns(c_index).Generate_DetailedSections(Sections_Columns, 2, True, optResclice, True, Me, GeneralMode, CurrentConcreteCode, MCONC, MREB, MyGeneralInfo)
                        End If
                    Next
                End If
                ' Columns are matched only on node index 0 or 1, so a column tied to any other
                ' joint gets no longitudinal design here.
                For c_index = 0 To total_columns
                    If Elements_Columns(c_index).Node_index2 = 1 Then
                        Calculate_column_longitudinal_Reinf_EC8(Elements_Columns(c_index), Demanded_omega_wd_middle2, c_Code, calcs_resulted, MyInformation, Uniform_Diameter, Uniform_Y, 1, MyXML)
                        Elements_Columns(c_index).Generate_DetailedSections(Sections_Columns, 2, True, optResclice, True, Me, GeneralMode, CurrentConcreteCode, MCONC, MREB, MyGeneralInfo)
                    End If
                Next
            End If
            ' Shear comes last because it works from the longitudinal reinforcement already set on
            ' beams and columns. It is called even when either element array is Nothing.
            Calculate_beams_shear_reinf_EC8(Elements_Beams, Elements_Columns, calcs_resulted, c_Code, Capacity_design_EC8, MyXML, True, MCONC, MREB, MyGeneralInfo)
            Calculate_shear_reinf_for_ALL_columns_EC8(Elements_Columns, Elements_Beams, calcs_resulted, c_Code, Capacity_design_EC8, MyXML, MCONC, MREB, MyGeneralInfo)
        End Sub
        ''' <summary>
        ''' Writes the report header in this order: code selection, partial factors, acc, kt and
        ''' eRu, then joint coordinates, each beam's input, each column's input, and a closing
        ''' label.
        ''' </summary>
        Public Sub Create_input_data_for_all_frame_objects(ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result, ByRef MyCode As ConcreteCode)
            Dim i As Integer ' index For Beams
            Dim index As Integer 'index for columns
            Dim Total_Columns As Integer
            Dim kt As Double
            Dim Total_joints As Integer
            Dim total_beams As Integer
            Dim joint_index As Integer
            ' kt is computed once from the project information and code, then printed with the
            ' other factors.
            kt = Return_kt(MyI, MyCode)
            ' The two intro lines appear only when Version_Show_Equations is False.
            If Version_Show_Equations = False Then
                MyXML.MyRow.Add("<row><c><x v='" & lstr(156) & "'/></c></row>")
                MyXML.MyRow.Add("<row><c><x v='" & lstr(157) & "'/></c></row>")
                MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
            End If
            MyXML.MyRow.Add("<row><c><x v='" & lstr(107) & Code_Selected_Str & lstr(108) & National_Annex_Selected_Str & "'/></c></row>")
            ' Numeric values are joined using the default Double to string conversion.
            MyXML.MyRow.Add("<row><c><x v=' γc = " & MyCode.gConc & "'/></c></row>")
            MyXML.MyRow.Add("<row><c><x v=' γs = " & MyCode.gSteel & "'/></c></row>")
            MyXML.MyRow.Add("<row><c><x v=' acc = " & MyCode.acc & "'/></c></row>")
            MyXML.MyRow.Add("<row><c><x v='" & lstr(152) & kt & "'/></c></row>")
            MyXML.MyRow.Add("<row><c><x v=' eRu = " & MyCode.eTension & "'/></c></row>")
            MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
            ' -1 stands in for a missing array so the loops below are skipped instead of hitting
            ' Nothing.
            If Joints IsNot Nothing Then
                Total_joints = Joints.GetUpperBound(0)
            Else
                Total_joints = -1
            End If
            If Elements_Beams IsNot Nothing Then
                total_beams = Elements_Beams.GetUpperBound(0)
            Else
                total_beams = -1
            End If
            If Elements_Columns IsNot Nothing Then
                Total_Columns = Elements_Columns.GetUpperBound(0)
            Else
                Total_Columns = -1
            End If
            If Total_joints > -1 Then
                MyXML.MyRow.Add("<row><c><x v='" & lstr(440) & " '/></c></row>")
                For joint_index = 0 To Total_joints
                    ' Each joint is listed by name with its node's X, Y and Z.
                    MyXML.MyRow.Add("<row><c><x v='" & Joints(joint_index).Name & " (x= " & Joints(joint_index).Joint_node.X & " ,y= " & Joints(joint_index).Joint_node.Y & " ,z= " & Joints(joint_index).Joint_node.Z & ") '/></c></row>")
                Next
            End If
            If total_beams > -1 Then
                For i = 0 To total_beams
                    MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
                    MyXML.MyRow.Add("<row><c><x v='" & lstr(413) & Elements_Beams(i).Name_Elem & lstr(414) & " '/></c></row>")
                    ' The True argument is passed the same way for every beam. The column call
                    ' uses it too.
                    Create_input_data_string_for_Single_beam(Elements_Beams(i), MyI, True, MyXML, MyCode)
                Next
            End If 'Total_beams>-1
            If Total_Columns > -1 Then
                For index = 0 To Total_Columns
                    MyXML.MyRow.Add("<row><c><x v=' '/></c></row>")
                    MyXML.MyRow.Add("<row><c><x v='" & lstr(413) & Elements_Columns(index).Name_Elem & lstr(414) & " '/></c></row>")
                    Create_input_data_string_for_Single_Column(Elements_Columns(index), MyI, True, MyXML, MyCode)
                Next
            End If
            MyXML.MyRow.Add("<row><c><x v='" & lstr(120) & "'/></c></row>")
        End Sub

        ''' <summary>
        ''' Sets the EC8 elastic spectrum periods and soil factor: T1, T2 and T3 are TB, TC and TD.
        ''' spectr_type 0 is Type 1 and 1 is Type 2, and Soil_type 0 to 4 stands for ground A to E.
        ''' Example: type 0, soil C gives TB 0.2, TC 0.6, TD 2 and S 1.15. Any other index leaves
        ''' all four outputs unchanged.
        ''' </summary>
        Public Sub Calculate_TB_TC_TD_S_Spectrum_parameters(ByRef Soil_type As Integer, ByRef spectr_type As Integer, ByRef T1 As Double, ByRef T2 As Double, ByRef T3 As Double, ByRef S As Double)
            ' Type 1 sets TD at 2 s for every soil, and Type 2 sets it at 1.2 s.
            Select Case spectr_type
                Case 0 '[1]=type1
                    Select Case Soil_type
                        Case 0 'soil A
                            T1 = 0.15
                            T2 = 0.4
                            T3 = 2
                            S = 1
                        Case 1 'Soil B
                            T1 = 0.15
                            T2 = 0.5
                            T3 = 2
                            S = 1.2
                        Case 2 ' soil C
                            T1 = 0.2
                            T2 = 0.6
                            T3 = 2
                            S = 1.15
                        Case 3 'soil D
                            T1 = 0.2
                            T2 = 0.8
                            T3 = 2
                            S = 1.35
                        Case 4 'soil E
                            T1 = 0.15
                            T2 = 0.5
                            T3 = 2
                            S = 1.4
                    End Select
                Case 1 ' [1] = type2
                    Select Case Soil_type
                        Case 0 'soil A
                            T1 = 0.05
                            T2 = 0.25
                            T3 = 1.2
                            S = 1
                        Case 1 'Soil B
                            T1 = 0.05
                            T2 = 0.25
                            T3 = 1.2
                            S = 1.35
                        Case 2 ' soil C
                            T1 = 0.1
                            T2 = 0.25
                            T3 = 1.2
                            S = 1.5
                        Case 3 'soil D
                            T1 = 0.1
                            T2 = 0.3
                            T3 = 1.2
                            S = 1.8
                        Case 4 'soil E
                            T1 = 0.05
                            T2 = 0.25
                            T3 = 1.2
                            S = 1.6
                    End Select
            End Select
        End Sub
        ''' <summary>
        ''' Returns the EC8 damping correction factor η = sqrt(10 / (5 + ξ)), with ξ in percent,
        ''' held to at least 0.55. Example: ξ = 5 gives 1, ξ = 10 gives sqrt(10/15) ≈ 0.816, and ξ =
        ''' 30 gives ≈ 0.535, which is raised to 0.55.
        ''' </summary>
        Public Function Return_damping_EC8(ByRef D_ratio As Integer) As Double
            Dim nonlineq As Double
            ' 10 / Integer uses VB floating-point division, so the result is not truncated.
            nonlineq = Math.Sqrt(10 / (5 + D_ratio))
            If nonlineq < 0.55 Then nonlineq = 0.55
            Return nonlineq
        End Function
        ''' <summary>
        ''' Rebuilds the array with N_beams + 1 default beams (indices 0 to N_beams), discarding
        ''' earlier contents. Each beam is 3 m along X, centred on the origin, runs from node 0 to
        ''' node 1, and uses section template 1.
        ''' </summary>
        Public Sub SetDefaultBeams(ByRef CE() As ConcreteElement, ByRef N_beams As Integer)
            Dim i As Integer
            Dim j As Integer
            ' ReDim without Preserve, so existing beams are lost.
            ReDim CE(N_beams)
            For i = 0 To N_beams
                CE(i) = New ConcreteElement(0)
                CE(i).Name_Elem = "Beam " & i
                CE(i).Type = 0
                ' Default length is 3 m, and the end points below are derived from it.
                CE(i).L = 3.0#
                CE(i).L_first_bar_Start = 0.015
                CE(i).L_first_bar_End = 0.015
                CE(i).L_offser_Start = 0
                CE(i).L_offset_End = 0
                CE(i).Lcrit_Start = 0.0#
                CE(i).Lcrit_End = 0
                CE(i).Sec_Index = 1
                CE(i).Node_index1 = 0
                CE(i).Node_index2 = 1
                CE(i).P0 = New Node3D
                CE(i).P1 = New Node3D
                ' For L = 3, P0.X is -1.5 and P1.X is 1.5.
                CE(i).P0.X = -CE(i).L / 2 ' default member X wise
                CE(i).P1.X = CE(i).L / 2
                CE(i).P0.Y = 0
                CE(i).P1.Y = 0
                CE(i).P0.Z = 0
                CE(i).P1.Z = 0
                CE(i).Loads_Defined = False
                CE(i).As_required_start = 0
                CE(i).As_required_middle = 0
                CE(i).As_required_End = 0
                CE(i).ReiforcementIsDefined = False
                CE(i).StartLoad_Min = New PointLoading()
                CE(i).StartLoad_Max = New PointLoading()
                CE(i).MiddleLoad_Min = New PointLoading()
                CE(i).MiddleLoad_Max = New PointLoading()
                CE(i).EndLoad_Min = New PointLoading()
                CE(i).EndLoad_max = New PointLoading()
                CE(i).ShearReinfSpacing_NotCritical = 0
                CE(i).Is_Selected = False
                ' Member_Index matches the array position, unlike SetDefaultBeam, which always
                ' uses 0.
                CE(i).Member_Index = i
                CE(i).Is_Active = False
                ' Three load slots, one each for start, middle and end. Load_Max and Load_Min must
                ' already have indices 0 to 2.
                For j = 0 To 2 ' 3 total sections
                    CE(i).Load_Max(j) = New PointLoading()
                    CE(i).Load_Min(j) = New PointLoading()
                Next
                ' All three sections copy Sections_Beams(1), so that template must exist and
                ' CE(i).Sections must already have indices 0 to 2.
                CopySections(Sections_Beams(1), CE(i).Sections(0))
                CopySections(Sections_Beams(1), CE(i).Sections(1))
                CopySections(Sections_Beams(1), CE(i).Sections(2))
                ' LocalAxes becomes a 1×1 string array.
                CE(i).LocalAxes = New String(0, 0) {}
                CE(i).IsCalculated = False
            Next
        End Sub
        ''' <summary>
        ''' Builds one default beam like a single entry of SetDefaultBeams, but with the given name
        ''' and Member_Index 0. CE is replaced by a new instance through ByRef.
        ''' </summary>
        Public Sub SetDefaultBeam(ByRef CE As ConcreteElement, ByRef Name As String)
            Dim j As Integer
            CE = New ConcreteElement(0)
            CE.Name_Elem = Name
            CE.Type = 0
            CE.L = 3.0#
            CE.L_first_bar_Start = 0.015
            CE.L_first_bar_End = 0.015
            CE.L_offser_Start = 0
            CE.L_offset_End = 0
            CE.Lcrit_Start = 0.0#
            CE.Lcrit_End = 0
            CE.Sec_Index = 1
            CE.Node_index1 = 0
            CE.Node_index2 = 1
            CE.P0 = New Node3D
            CE.P1 = New Node3D
            CE.P0.X = -CE.L / 2 ' default member X wise
            CE.P1.X = CE.L / 2
            CE.P0.Y = 0
            CE.P1.Y = 0
            CE.P0.Z = 0
            CE.P1.Z = 0
            CE.Loads_Defined = False
            CE.As_required_start = 0
            CE.As_required_middle = 0
            CE.As_required_End = 0
            CE.ReiforcementIsDefined = False
            CE.StartLoad_Min = New PointLoading()
            CE.StartLoad_Max = New PointLoading()
            CE.MiddleLoad_Min = New PointLoading()
            CE.MiddleLoad_Max = New PointLoading()
            CE.EndLoad_Min = New PointLoading()
            CE.EndLoad_max = New PointLoading()
            CE.ShearReinfSpacing_NotCritical = 0
            CE.Is_Selected = False
            CE.Member_Index = 0
            CE.Is_Active = False
            For j = 0 To 2 ' 3 total sections
                CE.Load_Max(j) = New PointLoading()
                CE.Load_Min(j) = New PointLoading()
            Next
            ' Uses the same Sections_Beams(1) template and the same three-section layout as
            ' SetDefaultBeams.
            CopySections(Sections_Beams(1), CE.Sections(0))
            CopySections(Sections_Beams(1), CE.Sections(1))
            CopySections(Sections_Beams(1), CE.Sections(2))
            CE.LocalAxes = New String(0, 0) {}
            CE.IsCalculated = False
        End Sub
        ''' <summary>
        ''' Builds a default column: Type 1, section index 0, 3 m long along Z. Its sections are new
        ''' instead of copied from a template.
        ''' </summary>
        Public Sub SetDefaultColumn(ByRef CE As ConcreteElement, ByRef Name As String)
            CE = New ConcreteElement(0)
            CE.Name_Elem = Name
            CE.Type = 1
            CE.L = 3.0#
            CE.L_first_bar_Start = 0.015
            CE.L_first_bar_End = 0.015
            CE.L_offser_Start = 0
            CE.L_offset_End = 0
            CE.Lcrit_Start = 0.0#
            CE.Lcrit_End = 0
            CE.Sec_Index = 0
            CE.Node_index1 = 0
            CE.Node_index2 = 1
            CE.P0 = New Node3D
            CE.P1 = New Node3D
            ' For L = 3, the column runs from Z = -1.5 to Z = 1.5 at X = Y = 0.
            CE.P0.Z = -CE.L / 2 ' default member Z wise
            CE.P1.Z = CE.L / 2
            CE.P0.Y = 0
            CE.P1.Y = 0
            CE.P0.X = 0
            CE.P1.X = 0
            CE.Loads_Defined = False
            CE.As_required_start = 0
            CE.As_required_middle = 0
            CE.As_required_End = 0
            CE.ReiforcementIsDefined = False
            CE.StartLoad_Min = New PointLoading()
            CE.StartLoad_Max = New PointLoading()
            CE.MiddleLoad_Min = New PointLoading()
            CE.MiddleLoad_Max = New PointLoading()
            CE.EndLoad_Min = New PointLoading()
            CE.EndLoad_max = New PointLoading()
            CE.ShearReinfSpacing_NotCritical = 0
            CE.Is_Selected = False
            CE.Member_Index = 0
            CE.Is_Active = False
            ' Loads keep three slots even though the column has only two sections.
            For i As Integer = 0 To 2 ' 3 total sections
                CE.Load_Max(i) = New PointLoading()
                CE.Load_Min(i) = New PointLoading()
            Next
            ' Sections is cut to two entries, 0 and 1, each a fresh ConcreteSection(1). Beams have
            ' three.
            ReDim CE.Sections(1)
            CE.Sections(0) = New ConcreteSection(1)
            CE.Sections(1) = New ConcreteSection(1)
            CE.LocalAxes = New String(0, 0) {}
            CE.IsCalculated = False
        End Sub
#End Region 'Frame calculations ec8

    End Class
End Module
