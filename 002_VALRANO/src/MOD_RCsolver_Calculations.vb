' Converts the whole reinforced-concrete model between unit systems and holds the RCsolver
' settings object that the design routines read. The two ModifyAllRCsolverUnits overloads build a
' converter from a source to a target unit system, rebuild the default rebar table for the target,
' pass the converter to ModifyUnits_RcSolver, which walks every section, element, joint and node
' collection, and then clear MyRCsolver.IsCalculated. RCsolver stores code, seismic, soil, damping
' and problem-type choices as integer codes with paired display strings, and CreateDefaultProject
' fills the global collections and resets those choices. The Pass_Sections_* routines copy a
' library section into an element's positional sections and add design strengths from the current
' concrete code's partial factors.
Partial Module MOD_RCsolver_Calculations


    ''' <summary>
    ''' Button indices for the view toolbar, numbered 0 to 10 with no gaps.
    ''' </summary>
    Public Const btn_view_top As Integer = 0

    Public Const btn_view_side As Integer = 1
    Public Const btn_view_front As Integer = 2
    Public Const btn_view_All As Integer = 3
    Public Const btn_view_Conc As Integer = 4

    Public Const btn_view_Reinf As Integer = 5

    Public Const btn_view_Axis As Integer = 6

    Public Const btn_view_Outline As Integer = 7

    Public Const btn_view_Moment As Integer = 8

    Public Const btn_view_Shear As Integer = 9

    Public Const btn_view_AxialForce As Integer = 10

    ''' <summary>
    ''' Single shared solver instance; the module-level subs below read its RebarStandard and reset
    ''' its IsCalculated flag.
    ''' </summary>
    Public MyRCsolver As New MOD_RCsolver_Calculations.RCsolver

    Public Version_Show_Equations As Boolean = True

    ''' <summary>
    ''' Source unit system is taken from MyI.UnitSystem and target is n, both 1-based, hence the "-
    ''' 1" when indexing UnitConvert. With On Error Resume Next a failing line is skipped and the
    ''' following lines still run, so IsCalculated is cleared even if a conversion step throws.
    ''' MyI.UnitSystem is read here but not changed.
    ''' </summary>
    Public Sub ModifyAllRCsolverUnits(ByVal n As Integer, ByVal OptPassClosestBars As Boolean, ByRef MyI As MODprojectInfo.ProjectInformation)
        On Error Resume Next
        Dim U As ModMain.UnitConversion = DetermineUnitConvertor(UnitConvert(MyI.UnitSystem - 1), UnitConvert(n - 1))
        ' The rebar table is rebuilt for the target system before conversion so that the optional
        ' closest-bar pass matches against target-system diameters.
        SetUpAllDefaultRebars(Rebars, n)
        ModifyUnits_RcSolver(U, True, OptPassClosestBars)
        MyRCsolver.IsCalculated = False
    End Sub

    ''' <summary>
    ''' Same sequence as the other overload, but the source system comes from the plain integer U1
    ''' instead of a project object, so a caller can convert without a ProjectInformation.
    ''' </summary>
    Public Sub ModifyAllRCsolverUnits(ByVal U1 As Integer, ByVal n As Integer, ByVal OptPassClosestBars As Boolean)
        On Error Resume Next
        Dim U As ModMain.UnitConversion = DetermineUnitConvertor(UnitConvert(U1 - 1), UnitConvert(n - 1))
        SetUpAllDefaultRebars(Rebars, n)
        ModifyUnits_RcSolver(U, True, OptPassClosestBars)
        MyRCsolver.IsCalculated = False
    End Sub

    ''' <summary>
    ''' Applies one converter to every global collection in turn: beam and column sections, slab
    ''' sections, beam and column elements, joints, 3D nodes and slabs. Closest-bar snapping is done
    ''' only for beam and column sections, never for slab sections. Each item converts itself
    ''' through its own ModifyUnits, so rounding behaviour depends on DoRound being passed down
    ''' unchanged.
    ''' </summary>
    Public Sub ModifyUnits_RcSolver(ByRef U As ModMain.UnitConversion, ByRef DoRound As Boolean, ByVal OptResetBarsToStandard As Boolean)

        For Each BeamSec As MOD_ConcreteSections.ConcreteSection In Sections_Beams
            BeamSec.ModifyUnits(U, DoRound)
            ' Runs after the section's own ModifyUnits, so the bar match is made on already
            ' converted sizes.
            If OptResetBarsToStandard Then BeamSec.PassClosestUSbars(Rebars, MyRCsolver.RebarStandard)
        Next

        For Each ColumnSec As MOD_ConcreteSections.ConcreteSection In Sections_Columns
            ColumnSec.ModifyUnits(U, DoRound)
            If OptResetBarsToStandard Then ColumnSec.PassClosestUSbars(Rebars, MyRCsolver.RebarStandard)
        Next

        For Each SlabSec As MOD_RC_Slab.Slab_Section In Sections_Slabs
            SlabSec.ModifyUnits(U, DoRound)
        Next

        For Each Beam As MOD_ConcreteElements.ConcreteElement In Elements_Beams
            Beam.ModifyUnits(U, DoRound)
        Next

        For Each Column As MOD_ConcreteElements.ConcreteElement In Elements_Columns
            Column.ModifyUnits(U, DoRound)
        Next

        For Each MyJoint As MOD_Frame.Joint In Joints
            MyJoint.ModifyUnits(U, DoRound)
        Next

        For Each MyNode As MOD_RC_Slab.Node3D In Project_nodes
            MyNode.ModifyUnits(U, DoRound)
        Next

        For Each MySlab As MOD_RC_Slab.Slab_RC In Elements_Slabs
            MySlab.ModifyUnits(U, DoRound)
        Next

    End Sub

    Partial Public Class RCsolver

        ''' <summary>
        ''' Holds RebarStandardUSA (1) or RebarStandardEU (2); the constructor sets EU.
        ''' </summary>
        Public RebarStandard As Integer
        Public MySpectrum As MOD_Spectrum.Spectrum


#Region "Irregularity - Ductility - Soil - strucural System etc"



        ''' <summary>
        ''' Behaviour factor; CreateDefaultProject sets it to 1.0 with UserDefined_q False.
        ''' </summary>
        Public q_behavior As Double
        Public UserDefined_q As Boolean = False


        Public T_in_Frame_plane As Double
        Public T_out_of_Frame_plane As Double


        Public Defined_Problem_Type As Boolean = False




#End Region

        Public DesignSpectrum As MOD_Spectrum.Spectrum

        ''' <summary>
        ''' Holds one of DCL, DCM or DCH (0 to 2).
        ''' </summary>
        Public Ductility As Integer

        Public Const Design_Mode As Integer = 0
        Public Const Design_Mode_Charts As Integer = 1
        Public Const Check_Mode As Integer = 2

        Public Program_Mode As Integer = 1 ' =0 Design Mode =1 Design Mode with charts =2 Check Mode

        Public Const RebarStandardUSA As Integer = 1
        Public Const RebarStandardEU As Integer = 2


        ''' <summary>
        ''' Indexes ConcreteCodes and is compared with the Code_* constants below (for example
        ''' Code_EC2_Greek in CreateDefaultProject), so both share one numbering from 0 to 25.
        ''' </summary>
        Public CurrentConcreteCode As Integer ' This variable strores the concrete code and Language

        Public GeneralMode As Integer

        Public Const Mode_Design As Integer = 0
        Public Const Mode_Analysis As Integer = 1
        Public Const Mode_SectionAnalysis As Integer = 2

        ''' <summary>
        ''' Holds one of the Problem_Type_* constants; Problem_Type_Str carries its display text and
        ''' CreateDefaultProject sets both together.
        ''' </summary>
        Public Problem_Type As Integer
        Public Problem_Type_Str As String

        Public Const Problem_Type_Beams As Integer = 0
        Public Const Problem_Type_Slabs As Integer = 1
        Public Const Problem_Type_Columns As Integer = 2
        Public Const Problem_Type_Walls As Integer = 3
        Public Const Problem_Type_LightWalls As Integer = 4
        Public Const Problem_Type_Joint As Integer = 5 ' beam colum joint
        Public Const Problem_Type_Footing As Integer = 6
        Public Const problem_Type_Frame As Integer = 7
        Public Const Problem_Type_Not_Defined As Integer = 100


        Public Problem_Type_Beams_Str As String = "Single beam"
        Public Problem_Type_Slabs_Str As String = "Single slab"
        Public Problem_Type_Columns_Str As String = "Single column"
        Public Problem_Type_Walls_Str As String = "Single Wall"
        Public Problem_Type_LightWalls_Str As String = "Lightly reinforced wall"
        Public Problem_Type_Joint_Str As String = "Beam - column joint"
        Public Problem_Type_Frame_Str As String = "Frame"
        Public Problem_Type_Not_Defined_Str As String = "Not defined"

        Public SoilClass As Integer
        Public Const SC_A As Integer = 0
        Public Const SC_B As Integer = 1
        Public Const SC_C As Integer = 2
        Public Const SC_D As Integer = 3
        Public Const SC_E As Integer = 4
        Public Const SC_S1 As Integer = 5
        Public Const SC_S2 As Integer = 6

        Public Const DCL As Integer = 0
        Public Const DCM As Integer = 1
        Public Const DCH As Integer = 2

        Public Allow_Low_Ductility As Boolean

        Public Damping_n As Double
        ''' <summary>
        ''' Damp_Integer (0 to 4) and Damping_Ratio (3.0 to 7.0) are kept as pairs, e.g. Damp_Int_3
        ''' = 0 goes with Damp_3 = 3.0; Damping_n is derived from the ratio.
        ''' </summary>
        Public Damp_Integer As Integer
        Public Damping_Ratio As Double

        Public Const Damp_Int_3 As Integer = 0
        Public Const Damp_Int_4 As Integer = 1
        Public Const Damp_Int_5 As Integer = 2
        Public Const Damp_Int_6 As Integer = 3
        Public Const Damp_Int_7 As Integer = 4

        Public Const Damp_3 As Double = 3.0#
        Public Const Damp_4 As Double = 4.0#
        Public Const Damp_5 As Double = 5.0#
        Public Const Damp_6 As Double = 6.0#
        Public Const Damp_7 As Double = 7.0#


        Public SpectrumType As Integer
        Public Const Type_1 As Integer = 0
        Public Const Type_2 As Integer = 1


        Public Peak_GR_Acc As Double
        ''' <summary>
        ''' Peak_Gr_Acc_Int selects 0, 1 or 2 and Peak_GR_Acc holds the matching 0.16, 0.24 or 0.36;
        ''' the defaults set both to the first pair.
        ''' </summary>
        Public Peak_Gr_Acc_Int As Integer

        Public Const Peak_Gr_Acc_Double_016 As Double = 0.16
        Public Const Peak_Gr_Acc_Double_024 As Double = 0.24
        Public Const Peak_Gr_Acc_Double_036 As Double = 0.36

        Public Const Peak_Gr_Acc_Int_016 As Integer = 0
        Public Const Peak_Gr_Acc_Int_024 As Integer = 1
        Public Const Peak_Gr_Acc_Int_036 As Integer = 2


        Public StructuralSystem As Integer
        Public Const SS_Frame As Integer = 0
        Public Const SS_Wall As Integer = 1
        Public Const SS_Dual_Frame As Integer = 2
        Public Const SS_Dual_Wall As Integer = 3
        Public Const SS_InvertedPendum As Integer = 4


        Public Irregularity As Integer
        Public Irreg_InPlan As Boolean

        Public Irreg_InElevation As Boolean

        ''' <summary>
        ''' Uses its own small numbering (EC2 = 0, EC8 = 1, ACI = 2), which differs from the Code_*
        ''' numbering used by CurrentConcreteCode where 0 is Code_ACI_318.
        ''' </summary>
        Public Code_Selected As Integer


        Public Code_Selected_Str As String


        Public Const Code_Selected_EC2 As Integer = 0
        Public Const Code_Selected_EC8 As Integer = 1
        Public Const Code_Selected_ACI As Integer = 2


        Public Code_Selected_EC2_Str As String = "Eurocode 2"
        Public Code_Selected_EC8_Str As String = "Eurocode 8"
        Public Code_Selected_ACI_Str As String = "ACI 318-11"
        Public Code_Selected_AS3600_Str As String = "AS 3600-2009"


        ''' <summary>
        ''' Numbering of the ConcreteCodes entries; several of these values are also reused as
        ''' string-table indices in Public_String_Localization.
        ''' </summary>
        Public Const Code_ACI_318 As Integer = 0
        Public Const Code_EC2_GENERAL As Integer = 1
        Public Const Code_EC2_German As Integer = 2
        Public Const Code_EC2_Cyprus As Integer = 3
        Public Const Code_EC2_French As Integer = 4
        Public Const Code_EC2_Austrian As Integer = 5
        Public Const Code_EC2_Italian As Integer = 6
        Public Const Code_EC2_Netherlands As Integer = 7
        Public Const Code_EC2_Czech As Integer = 8
        Public Const Code_EC2_Belgium As Integer = 9
        Public Const Code_EC2_Slovakian As Integer = 10
        Public Const Code_EC2_Danish As Integer = 11
        Public Const Code_EC2_Finish As Integer = 12
        Public Const Code_EC2_Swedish As Integer = 13
        Public Const Code_EC8_Greek As Integer = 14
        Public Const Code_EC8_Italian As Integer = 15
        Public Const Code_EC8_Austrian As Integer = 16
        Public Const Code_EC8_Bulgarian As Integer = 17
        Public Const Code_EC8_Cyprus As Integer = 18
        Public Const Code_EC8_Slovenian As Integer = 19
        Public Const Code_EC8_French As Integer = 20
        Public Const Code_EC2_Greek As Integer = 21
        Public Const Code_EC2_UK As Integer = 22

        Public Const Code_AS3600 As Integer = 23
        Public Const Code_CN As Integer = 24
        Public Const Code_ACI_318_2019 As Integer = 25


        Public National_Annex_Selected As Integer


        Public National_Annex_Selected_Str As String


        Public Greek_Annex_Str As String = "Greek National Annex"
        Public Italian_Annex_Str As String = "Italian National Annex"
        Public German_Annex_Str As String = "German National Annex"
        Public Cyprus_Annex_Str As String = "Cyprus National Annex"
        Public French_Annex_Str As String = "French National Annex"
        Public Austrian_Annex_Str As String = "Austrian National Annex"
        Public Bulgarian_Annex_Str As String = "Bulgarian National Annex"
        Public Slovenian_Annex_Str As String = "Slovenian National Annex"
        Public UK_Annex_Str As String = "United Kingdom National Annex"
        Public Netherlands_Annex_Str As String = "Netherlands National Annex"
        Public Czech_Annex_Str As String = "Czech National Annex"
        Public Belgium_Annex_Str As String = "Belgium National Annex"
        Public Slovakian_Annex_Str As String = "Slovakian National Annex"
        Public Danish_Annex_Str As String = "Danish National Annex"
        Public Finish_Annex_Str As String = "Finish National Annex"
        Public Swedish_Annex_Str As String = "Swedish National Annex"
        Public ACI_Annex_Str As String = "ACI 318-11 (US)"

        Public AS3600_Annex_Str As String = "AS 3600-2009 (Australia)"
        Public CN_Annex_Str As String = "CN (China)"
        Public number_of_columns As Integer = 0
        Public number_of_beams As Integer = 0

        Public number_of_slabs As Integer = 0
        Public number_of_footings As Integer = 0
        Public number_of_walls As Integer = 0

        Public General_member_index As Integer = 0
        ''' <summary>
        ''' The two Column_index constants share the values 0 and 1 with Beam_center and Beam_left,
        ''' so a value alone does not tell which set it belongs to.
        ''' </summary>
        Public Const Column_index_left As Integer = 0
        Public Const Column_index_right As Integer = 1
        Public Const Beam_center As Integer = 0
        Public Const Beam_left As Integer = 1
        Public Const Beam_left_back As Integer = 2
        Public Const Beam_left_front As Integer = 3
        Public Const Column_left_up As Integer = 4
        Public Const Column_left_down As Integer = 5
        Public Const Beam_right As Integer = 6
        Public Const Beam_right_back As Integer = 7
        Public Const Beam_right_front As Integer = 8
        Public Const Column_right_up As Integer = 9
        Public Const Column_right_down As Integer = 10

        Public Calc_progress_S_Beam_Left As String

        Public Calc_progress_S_Beam_Middle As String

        Public Calc_progress_S_Beam_Right As String

        Public Calc_progress_S_Column_top As String

        Public Calc_progress_S_Column_bot As String

        Public Calc_progress_S_Beam_Shear_Left As String

        Public Calc_progress_S_Beam_Shear_Middle As String

        Public Calc_progress_S_Beam_Shear_Right As String

        Public Calc_progress_S_Column_Shear_Top As String

        Public Calc_progress_S_Column_Shear_Bot As String

        Public Calc_progress_S_Slab As String


        Public Calc_progress_S_Slab_Shear As String



        Public gm As Double = 2.5
        Public fc_ft As Double = 10.0#

#Region "RcFrame"
        Public Const Xdirection As Integer = 0
        Public Const Ydirection As Integer = 1

        Public TempECHO As String


#End Region

        Public Const BeamSection As Integer = 0
        Public Const ColumnSection As Integer = 1

        ''' <summary>
        ''' Cleared by every unit conversion so stale results are not treated as current.
        ''' </summary>
        Public IsCalculated As Boolean = False

        Public Sub New()

            RebarStandard = RebarStandardEU
        End Sub
        ''' <summary>
        ''' Maps the code's IsACI and IsEC2 flags onto Code_Selected and stores the ConcreteCodes
        ''' index as CurrentConcreteCode. ACI is tested first, so a code with both flags set counts
        ''' as ACI. If neither flag is set, CodeSelected keeps its default 0, which equals
        ''' Code_Selected_EC2.
        ''' </summary>
        Public Sub PassConcreteCodeSettings(ByRef CC As MOD_Concrete.ConcreteCode, ByRef ConcCodeIndex As Integer)
            Dim i As Integer = ConcCodeIndex
            Dim CodeSelected As Integer
            If CC.IsACI Then
                CodeSelected = Code_Selected_ACI
            ElseIf CC.IsEC2 Then
                CodeSelected = Code_Selected_EC2

            End If
            Code_Selected = CodeSelected
            CurrentConcreteCode = i

        End Sub


        ''' <summary>
        ''' Resets the project in dependency order: concrete codes, then materials (which fill
        ''' P3.Concrete and P3.RebarSteel), then metric rebars, then the section libraries that read
        ''' those materials, then elements, slabs, joints and nodes. Element counts come from the
        ''' number_of_* fields, and joints and nodes are created with a count of 0. ConcreteCodes
        ''' must be populated before the PassConcreteCodeSettings call, which is why
        ''' SetDefaultConcreteCodes runs first.
        ''' </summary>
        Sub CreateDefaultProject(ByRef MyU As Integer, ByRef P3 As MOD_3D_Project.Project3D_Deep)

            SetDefaultConcreteCodes()

            SetDefaultMaterials(MyU, P3)


            SetUpMETRICrebars(Rebars, MyU)


            ' The 0 argument equals the BeamSection constant; this instance only serves to call
            ' the default-library setup methods.
            Dim MyS As New ConcreteSection(0)
            MyS.SetDefaultConcreteSections_for_Beams(MOD_ConcreteElements.Sections_Beams, P3.Concrete, P3.RebarSteel)
            MyS.SetDefaultConcreteSections_for_Columns(MOD_ConcreteElements.Sections_Columns, P3.Concrete, P3.RebarSteel)



            Dim MySlabS As New MOD_RC_Slab.Slab_Section
            MySlabS.SetDefaultSlabSectionsRC(MOD_ConcreteElements.Sections_Slabs)


            SetDefaultBeams(MOD_ConcreteElements.Elements_Beams, number_of_beams)
            SetDefaultColumns(MOD_ConcreteElements.Elements_Columns, number_of_columns)


            Dim MySlab As New MOD_RC_Slab.Slab_RC
            MySlab.SetDefaultSlabs(MOD_ConcreteElements.Elements_Slabs, number_of_slabs)

            SetDefaultSlabReinfStrings(MOD_RC_Slab.SlabReinforcementDescritions)

            SetDefaultJoints(MOD_ConcreteElements.Joints, 0)


            SetDefaultProjectNodes(MOD_ConcreteElements.Project_nodes, 0)
            StructuralSystem = SS_Frame


            ' CurrentConcreteCode is not reset here, so the previously selected code carries over
            ' into the new project.
            PassConcreteCodeSettings(ConcreteCodes(CurrentConcreteCode), CurrentConcreteCode)
            ' The report header names the code that runs (CurrentConcreteCode).
            Code_Selected_Str = If(ConcreteCodes(CurrentConcreteCode).IsEC2, Code_Selected_EC2_Str, ConcreteCodes(CurrentConcreteCode).Name)

            ' The annex index is always set to Code_EC2_Greek (21), while the annex text depends
            ' on CurrentConcreteCode: the Greek annex text if it is 21, otherwise the code's Name
            ' for other EC2 codes, and "-" for non-EC2 codes such as ACI.
            National_Annex_Selected = Code_EC2_Greek
            National_Annex_Selected_Str = If(CurrentConcreteCode = Code_EC2_Greek, Greek_Annex_Str, If(ConcreteCodes(CurrentConcreteCode).IsEC2, ConcreteCodes(CurrentConcreteCode).Name, "-"))

            Irreg_InPlan = False
            Irreg_InElevation = False
            ' Irregularity is given the DCL constant, whose value is 0.
            Irregularity = DCL

            Ductility = DCL

            Allow_Low_Ductility = True
            UserDefined_q = False
            q_behavior = 1.0#


            T_in_Frame_plane = 0.5
            T_out_of_Frame_plane = 0.5


            SoilClass = SC_A

            Peak_Gr_Acc_Int = Peak_Gr_Acc_Int_016
            Peak_GR_Acc = Peak_Gr_Acc_Double_016


            Damp_Integer = Damp_Int_3
            Damping_Ratio = Damp_3
            ' Damping_n is derived from the 3.0 ratio through Return_damping_EC8 so the two stay
            ' consistent; changing Damping_Ratio later needs this call repeated.
            Damping_n = Return_damping_EC8(Damping_Ratio)
            Problem_Type = Problem_Type_Not_Defined
            Problem_Type_Str = Problem_Type_Not_Defined_Str
            SpectrumType = Type_1


        End Sub
        ''' <summary>
        ''' Replaces the English defaults with entries from the lstr string table; any string not
        ''' assigned here, such as Code_Selected_ACI_Str or the Netherlands and later annex strings,
        ''' keeps its default text.
        ''' </summary>
        Sub Public_String_Localization()
            ' The first four indices are passed as Code_* constants whose values 22 to 25 run on
            ' into the literal indices 26 onward, so these entries depend on those constant values
            ' staying unchanged.
            Problem_Type_Beams_Str = lstr(Code_EC2_UK) 'Single beam
            Problem_Type_Slabs_Str = lstr(Code_AS3600) 'Single slab
            Problem_Type_Columns_Str = lstr(Code_CN) 'Single Column
            Problem_Type_Walls_Str = lstr(Code_ACI_318_2019) 'Single Wall
            Problem_Type_LightWalls_Str = lstr(26) 'Lightly reinforced wall
            Problem_Type_Joint_Str = lstr(27) 'Beam - Column joint
            Problem_Type_Frame_Str = lstr(28) 'Frame
            Problem_Type_Not_Defined_Str = lstr(29) 'Not defined

            Code_Selected_EC2_Str = lstr(30) 'Eurocode 2
            Code_Selected_EC8_Str = lstr(31) 'Eurocode 8

            Greek_Annex_Str = lstr(32)
            Italian_Annex_Str = lstr(33) 'Italian National Annex
            German_Annex_Str = lstr(34) 'German National Annex
            Cyprus_Annex_Str = lstr(35) 'Cyprus National Annex
            French_Annex_Str = lstr(36) 'French National Annex
            Austrian_Annex_Str = lstr(37) 'Austrian National Annex
            Bulgarian_Annex_Str = lstr(38) 'Bulgarian National Annex
            Slovenian_Annex_Str = lstr(39) 'Slovenian National Annex
            UK_Annex_Str = lstr(40) 'United Kingdom National Annex


            MOD_RC_Slab.Slab_Fixed_All_Str = lstr(41) 'Slab 4 sides fixed - SL1
            MOD_RC_Slab.Slab_Free_bot_Str = lstr(42) '4 sides free in the bottom SL2
            MOD_RC_Slab.Slab_Free_right_Str = lstr(43) '4 sides free in the right - SL3
            MOD_RC_Slab.Slab_Free_top_Str = lstr(44) '4 sides free in the top - SL4
            MOD_RC_Slab.Slab_Free_left_Str = lstr(45) '4 sides free in the left - SL5
            MOD_RC_Slab.Slab_Free_right_bot_Str = lstr(46) '4 sides free in the right & bot - SL6
            MOD_RC_Slab.Slab_Free_right_top_Str = lstr(47) '4 sides free in the right & top - SL7
            MOD_RC_Slab.Slab_Free_left_top_Str = lstr(48) '4 sides free in the left & top - SL8
            MOD_RC_Slab.Slab_Free_left_bot_Str = lstr(49) '4 sides free in the left & bot - SL9

            MOD_RC_Slab.Slab_Free_top_bot_Str = lstr(50) '4 sides free in the top & bot - SL10
            MOD_RC_Slab.Slab_Free_left_right_Str = lstr(51) '4 sides free in the left & right - SL11


            MOD_RC_Slab.Slab_Fixed_left_Str = lstr(52) ' Slab 4 sides fixed except left - SL12
            MOD_RC_Slab.Slab_Fixed_bot_Str = lstr(53) '4 sides fixed except bot - SL13
            MOD_RC_Slab.Slab_Fixed_right_Str = lstr(54) '4 sides fixed except right - SL14
            MOD_RC_Slab.Slab_Fixed_top_Str = lstr(55) '4 sides fixed except top - SL15

            MOD_RC_Slab.Slab_Free_All_Str = lstr(56) '4 sides free - SL16


        End Sub

        ''' <summary>
        ''' Routes an element to the beam or column copy routine by its Type; other member types are
        ''' left untouched. A section index above the library's upper bound is clamped down to the
        ''' last entry first, e.g. index 7 with five sections (bound 4) becomes 4. The clamp writes
        ''' back into MyCE.Sec_Index.
        ''' </summary>
        Sub Pass_Sections_used_to_Elements(ByRef MyCE As ConcreteElement, ByRef MyI As MODprojectInfo.ProjectInformation)


            Select Case MyCE.Type
                Case ConcreteElement.Member_type_beam
                    If MyCE.Sec_Index > Sections_Beams.GetUpperBound(0) Then MyCE.Sec_Index = Sections_Beams.GetUpperBound(0)
                    Pass_Sections_to_Beams(MyCE, MyCE.Sec_Index, Sections_Beams, MyI)
                Case ConcreteElement.Member_type_column
                    If MyCE.Sec_Index > Sections_Columns.GetUpperBound(0) Then MyCE.Sec_Index = Sections_Columns.GetUpperBound(0)
                    Pass_Sections_to_Columns(MyCE, MyCE.Sec_Index, Sections_Columns, MyI)
            End Select

        End Sub


        ''' <summary>
        ''' Gives a beam three independent copies (indices 0 to 2) of one library section, each
        ''' created as a beam-type section (argument 0). Fcd comes from the section's Fc with the
        ''' current code's gConc, acc and kt, and Fyd from its Fy with gSteel. Because copies are
        ''' made, later edits to one element's sections do not reach the library entry.
        ''' </summary>
        Sub Pass_Sections_to_Beams(ByRef MyCE As ConcreteElement, ByRef Section_index As Integer,
                                   ByRef BeamSections() As MOD_ConcreteSections.ConcreteSection, ByRef MyI As MODprojectInfo.ProjectInformation)

            Dim i As Integer


            Dim gc As Double = ConcreteCodes(CurrentConcreteCode).gConc
            Dim acc As Double = ConcreteCodes(CurrentConcreteCode).acc
            Dim kt As Double = ConcreteCodes(CurrentConcreteCode).kt
            Dim gs As Double = ConcreteCodes(CurrentConcreteCode).gSteel

            ReDim MyCE.Sections(2)

            For i = 0 To 2
                MyCE.Sections(i) = New MOD_ConcreteSections.ConcreteSection(0)

                CopySections(BeamSections(Section_index), MyCE.Sections(i))
                MyCE.Sections(i).Fcd = Return_Fcd(BeamSections(Section_index).Fc, gc, acc, kt)
                MyCE.Sections(i).Fyd = Return_Fyd(ConcreteCodes(CurrentConcreteCode), BeamSections(Section_index).Fy, gs, MyI)
            Next

        End Sub

        ''' <summary>
        ''' Same as the beam routine but creates two column-type copies (indices 0 and 1) using the
        ''' ColumnSection constant.
        ''' </summary>
        Sub Pass_Sections_to_Columns(ByRef MyCE As ConcreteElement, ByRef Section_index As Integer,
                                   ByRef ColumnSections() As MOD_ConcreteSections.ConcreteSection, ByRef MyI As MODprojectInfo.ProjectInformation)

            Dim i As Integer

            Dim gc As Double = ConcreteCodes(CurrentConcreteCode).gConc
            Dim acc As Double = ConcreteCodes(CurrentConcreteCode).acc
            Dim kt As Double = ConcreteCodes(CurrentConcreteCode).kt
            Dim gs As Double = ConcreteCodes(CurrentConcreteCode).gSteel

            ReDim MyCE.Sections(1)

            For i = 0 To 1
                MyCE.Sections(i) = New MOD_ConcreteSections.ConcreteSection(ColumnSection)

                CopySections(ColumnSections(Section_index), MyCE.Sections(i))
                MyCE.Sections(i).Fcd = Return_Fcd(ColumnSections(Section_index).Fc, gc, acc, kt)
                MyCE.Sections(i).Fyd = Return_Fyd(ConcreteCodes(CurrentConcreteCode), ColumnSections(Section_index).Fy, gs, MyI)
            Next

        End Sub


        ''' <summary>
        ''' Creates five slab section copies (indices 0 to 4). Return_Fcd_Slab receives the element
        ''' and position and takes the factors in the order gc, kt, acc, unlike Return_Fcd, which
        ''' takes Fc, gc, acc, kt. Each copy is made before its strengths are computed, so the
        ''' strength helpers can read the copied values at that index.
        ''' </summary>
        Sub Pass_Sections_to_Slabs(ByRef MyCE As MOD_RC_Slab.Slab_RC, ByRef Section_index As Integer,
                                   ByRef SlabSections() As MOD_RC_Slab.Slab_Section, ByRef MyXML As MyXML_Result)

            Dim i As Integer

            Dim gc As Double = ConcreteCodes(CurrentConcreteCode).gConc
            Dim acc As Double = ConcreteCodes(CurrentConcreteCode).acc
            Dim kt As Double = ConcreteCodes(CurrentConcreteCode).kt

            Dim gs As Double = ConcreteCodes(CurrentConcreteCode).gSteel

            ReDim MyCE.Sections(4)

            For i = 0 To 4
                MyCE.Sections(i) = New MOD_RC_Slab.Slab_Section
                Copy_Slab_Sections(SlabSections(Section_index), MyCE.Sections(i))
                MyCE.Sections(i).Fcd = Return_Fcd_Slab(MyCE, i, gc, kt, acc)
                MyCE.Sections(i).Fyd = Return_Fyd_slab(MyCE, i, gs, MyXML)

            Next

        End Sub

        Sub Pass_Sections_used_to_Slabs(ByRef MyCE As MOD_RC_Slab.Slab_RC, ByRef MyXML As MyXML_Result)


            ' Clamps an out-of-range slab section index down to the last slab section, as the beam
            ' and column path does, and stores the clamped value on the slab.
            If MyCE.Sec_Index > Sections_Slabs.GetUpperBound(0) Then MyCE.Sec_Index = Sections_Slabs.GetUpperBound(0)
            Pass_Sections_to_Slabs(MyCE, MyCE.Sec_Index, Sections_Slabs, MyXML)

        End Sub


        ''' <summary>
        ''' Creates one empty detailed section per existing section, so it must run after a
        ''' Pass_Sections_* call; with MyCE.Sections not yet set, GetUpperBound would throw. Any
        ''' existing DetailSec contents are discarded by the ReDim.
        ''' </summary>
        Sub Generate_DetailedSections(ByRef MyCE As ConcreteElement, ByRef MySEC() As MOD_ConcreteSections.ConcreteSection)

            Dim n As Integer, i As Integer
            n = MyCE.Sections.GetUpperBound(0)

            ReDim MyCE.DetailSec(n)

            For i = 0 To n
                MyCE.DetailSec(i) = New MOD_ConcreteDetailSection.ConcreteDetailedSection
            Next


        End Sub


        ''' <summary>
        ''' Slab counterpart of Generate_DetailedSections, sized from the five slab sections when
        ''' called after Pass_Sections_to_Slabs.
        ''' </summary>
        Sub Generate_DetailedSections_slab(ByRef MyCE As MOD_RC_Slab.Slab_RC, ByRef MySEC() As MOD_RC_Slab.Slab_Section)

            Dim n As Integer, i As Integer
            n = MyCE.Sections.GetUpperBound(0)

            ReDim MyCE.DetailSec(n)

            For i = 0 To n
                MyCE.DetailSec(i) = New MOD_ConcreteDetailSection.ConcreteDetailedSection
            Next

        End Sub

        ''' <summary>
        ''' The result is always the code's own kt; the initial 1.0 is overwritten before return.
        ''' </summary>
        Function Return_kt(ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MyCode As MOD_Concrete.ConcreteCode) As Double
            Dim kt As Double = 1.0
            kt = MyCode.kt
            Return kt
        End Function

        ''' <summary>
        ''' Negative moments call for top reinforcement; zero and positive moments return False,
        ''' e.g. M = -12 gives True and M = 0 gives False.
        ''' </summary>
        Public Function Get_If_Top_Reinforcement(ByRef M As Double) As Boolean
            If M >= 0.0 Then
                Get_If_Top_Reinforcement = False
            Else
                Get_If_Top_Reinforcement = True

            End If
        End Function
        ''' <summary>
        ''' Converts Fc into the system at UnitConvert index 1 (the one the comment treats as MPa),
        ''' adds 8, then converts back to the project's system. Example with a project already in
        ''' that system: Fc = 30 gives fck = 30 and a result of 38.
        ''' </summary>
        Public Function Return_Fcm(ByRef MyCE As MOD_ConcreteSections.ConcreteSection, ByRef MyI As MODprojectInfo.ProjectInformation) As Double
            'Fcm = fck+8 (units MPA)
            'This formula is generic for EC2 for all units

            Dim fck As Double
            fck = MyCE.Fc * UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(1).fc
            Return_Fcm = (fck + 8.0#)
            Return_Fcm = Return_Fcm * UnitConvert(1).fc / UnitConvert(MyI.UnitSystem - 1).fc
        End Function

        ''' <summary>
        ''' Works in the reference system at UnitConvert index 1: fck is converted directly, and fcm
        ''' is first obtained in project units from Return_Fcm and then converted. Below 50 the
        ''' result is 0.3·fck^(2/3), e.g. fck = 30 gives 2.897; from 50 up it is 2.12·ln(1 +
        ''' fcm/10), e.g. fck = 60, fcm = 68 gives 4.355, and fck = 50 exactly already takes this
        ''' branch (4.064). The value is converted back and rounded to 3 decimals in project units.
        ''' </summary>
        Public Function Return_Fctm(ByRef MyCE As MOD_ConcreteSections.ConcreteSection, ByRef MyI As MODprojectInfo.ProjectInformation) As Double
            'Fcm = fck+8 (units MPA)
            Dim fctim, fck, fcm As Double
            fck = MyCE.Fc * UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(1).fc
            fcm = Return_Fcm(MyCE, MyI)

            fcm = fcm * UnitConvert(MyI.UnitSystem - 1).fc / UnitConvert(1).fc

            If fck < 50.0# Then
                fctim = 0.3 * fck ^ (2.0# / 3.0#)
            Else
                fctim = 2.12 * Math.Log(1.0# + fcm / 10.0#)
            End If
            fctim = fctim * UnitConvert(1).fc / UnitConvert(MyI.UnitSystem - 1).fc
            fctim = Math.Round(fctim, 3)

            Return_Fctm = fctim

        End Function
    End Class


End Module
