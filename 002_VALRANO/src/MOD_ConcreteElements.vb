''' <summary>
''' Reinforced-concrete frame elements (columns and beams) with their sections along the member,
''' design loads and results, and the element, section, joint and node lists of the frame.
''' </summary>
Module MOD_ConcreteElements

    ''' <summary>Design resistances of an element section (top and bottom moments).</summary>
    Public Class Frame_Result
        Public Mrd_Top As Double
        Public Mrd_Bot As Double
    End Class

    Public Class ConcreteElement
        Public Const Member_type_beam As Integer = 0
        Public Const Member_type_column As Integer = 1
        Public Name_Elem As String = ""
        ''' <summary>0 beam, 1 column.</summary>
        Public Type As Integer
        Public Member_Index As Integer
        Public Sec_Index As Integer
        Public Node_index1 As Integer
        Public Node_index2 As Integer
        Public P0 As New Node3D
        Public P1 As New Node3D
        Public L As Double
        Public Rotation As Double
        Public LocalAxes(,) As String
        Public Sections() As MOD_ConcreteSections.ConcreteSection
        Public DetailSec() As MOD_ConcreteDetailSection.ConcreteDetailedSection
        Public Frame_Res() As Frame_Result
        ''' <summary>Design loads at start (0), middle (1) and end (2).</summary>
        Public Load_Max As New List(Of PointLoading)
        Public Load_Min As New List(Of PointLoading)
        Public StartLoad_Min As PointLoading
        Public StartLoad_Max As PointLoading
        Public MiddleLoad_Min As PointLoading
        Public MiddleLoad_Max As PointLoading
        Public EndLoad_Min As PointLoading
        Public EndLoad_max As PointLoading
        Public Loads_Defined As Boolean
        Public ReiforcementIsDefined As Boolean
        Public IsCalculated As Boolean
        Public Is_Selected As Boolean
        Public Is_Active As Boolean
        Public IsTopReinforcement(2) As Boolean
        Public As_required_start As Double
        Public As_required_middle As Double
        Public As_required_End As Double
        Public Column_Reinf_Type As Integer
        Public RmaxTOP As Rebar
        Public RmaxBOT As Rebar
        Public Rmax As Rebar
        Public Rmin As Rebar
        ''' <summary>Shear reinforcement: critical lengths at the ends, distance of the first bar,
        ''' end offsets (half the supporting member), spacing outside the critical zones and the
        ''' positions of the bars along the member.</summary>
        Public Lcrit_Start As Double
        Public Lcrit_End As Double
        Public L_first_bar_Start As Double
        Public L_first_bar_End As Double
        Public L_offser_Start As Double
        Public L_offset_End As Double
        Public ShearReinfSpacing_NotCritical As Double
        Public ShearReinfPosition() As Double

        ''' <summary>MyU: unit system of the default sections.</summary>
        Public Sub New(ByVal MyU As Integer)
            Throw New NotImplementedException
        End Sub

        Public Sub ModifyUnits(ByRef U As UnitConversion, ByVal DoRound As Boolean)
            Throw New NotImplementedException
        End Sub

        Public Sub SetBarsFromAutoDesign(ByVal OptIsArea As Boolean, ByVal Value As Double, ByRef S As MOD_ConcreteSections.ConcreteSection, ByRef RC As MOD_RCsolver_Calculations.RCsolver, ByRef MyI As ProjectInformation)
            Throw New NotImplementedException
        End Sub

        Public Sub PassConcreteSectionDimensions(ByRef S As MOD_ConcreteSections.ConcreteSection)
            Throw New NotImplementedException
        End Sub

        Public Sub PassNodeElevationsToBeams(ByRef Beams() As ConcreteElement, ByRef J() As MOD_Frame.Joint)
            Throw New NotImplementedException
        End Sub

        Public Sub Generate_DetailedSections(ByRef SecList() As MOD_ConcreteSections.ConcreteSection, ByVal StartIndex As Integer, ByVal IsColumn As Boolean, ByVal OptResclice As Boolean,
                                             ByVal OptEnvelope As Boolean, ByRef RC As MOD_RCsolver_Calculations.RCsolver, ByVal GeneralMode As Integer, ByVal CodeIndex As Integer,
                                             ByRef MCONC() As StructuralMaterial, ByRef MREB() As StructuralMaterial, ByRef MyI As ProjectInformation)
            Throw New NotImplementedException
        End Sub

        Public Sub Generate_DetailedSectionsSimple(ByVal SecType As Integer, ByVal IsColumn As Boolean, ByVal OptResclice As Boolean,
                                                   ByVal OptEnvelope As Boolean, ByRef RC As MOD_RCsolver_Calculations.RCsolver, ByVal GeneralMode As Integer, ByVal CodeIndex As Integer,
                                                   ByRef MCONC() As StructuralMaterial, ByRef MREB() As StructuralMaterial, ByRef MyI As ProjectInformation)
            Throw New NotImplementedException
        End Sub

        Public Sub ReturnBendingCapacity_XX_YY(ByRef S As MOD_ConcreteSections.ConcreteSection, ByVal N As Double, ByVal OptTension As Boolean,
                                               ByRef Mxx_pos As Double, ByRef Mxx_neg As Double, ByRef Myy_pos As Double, ByRef Myy_neg As Double,
                                               ByVal GeneralMode As Integer, ByVal CodeIndex As Integer,
                                               ByRef MCONC() As StructuralMaterial, ByRef MREB() As StructuralMaterial, ByRef MyI As ProjectInformation)
            Throw New NotImplementedException
        End Sub
    End Class

    Public Elements_Columns() As ConcreteElement
    Public Elements_Beams() As ConcreteElement
    Public Elements_Slabs() As MOD_RC_Slab.Slab_RC
    Public Sections_Columns() As MOD_ConcreteSections.ConcreteSection
    Public Sections_Beams() As MOD_ConcreteSections.ConcreteSection
    Public Sections_Slabs() As MOD_RC_Slab.Slab_Section
    Public Joints() As MOD_Frame.Joint
    Public Project_nodes() As Node3D
End Module
