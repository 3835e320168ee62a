''' <summary>
''' Reinforced-concrete slabs: the slab with its edge conditions, design moments and shears, its
''' sections (reinforcement in x and y), and the names of the edge-condition cases.
''' </summary>
Partial Module MOD_RC_Slab

    ''' <summary>Names of the 16 edge-condition cases (SL1 to SL16), set from the language table.</summary>
    Public Slab_Fixed_All_Str As String = "Slab 4 sides fixed"
    Public Slab_Free_bot_Str As String = "Free at the bottom"
    Public Slab_Free_right_Str As String = "Free at the right"
    Public Slab_Free_top_Str As String = "Free at the top"
    Public Slab_Free_left_Str As String = "Free at the left"
    Public Slab_Free_right_bot_Str As String = "Free at the right and bottom"
    Public Slab_Free_right_top_Str As String = "Free at the right and top"
    Public Slab_Free_left_top_Str As String = "Free at the left and top"
    Public Slab_Free_left_bot_Str As String = "Free at the left and bottom"
    Public Slab_Free_top_bot_Str As String = "Free at the top and bottom"
    Public Slab_Free_left_right_Str As String = "Free at the left and right"
    Public Slab_Fixed_left_Str As String = "Fixed except left"
    Public Slab_Fixed_bot_Str As String = "Fixed except bottom"
    Public Slab_Fixed_right_Str As String = "Fixed except right"
    Public Slab_Fixed_top_Str As String = "Fixed except top"
    Public Slab_Free_All_Str As String = "4 sides free"
    Public SlabReinforcementDescritions() As String

    Public Enum Slab_Type
        One_Way = 0
        Two_Way = 1
    End Enum

    ''' <summary>A slab section: thickness h, cover C, effective depths Dx and Dy, materials and the
    ''' bars and spacings in x and y.</summary>
    Public Class Slab_Section
        Public Name As String = ""
        Public h As Double
        Public C As Double
        Public Dx As Double
        Public Dy As Double
        Public Fc As Double
        Public Fy As Double
        Public Fcd As Double
        Public Fyd As Double
        Public ConcMatIndex As Integer
        Public RebarMatIndex As Integer
        Public Direction As Integer
        Public Rx(1) As Rebar
        Public Ry(1) As Rebar
        Public S_x As Double
        Public S_y As Double
        Public S_add As Double
        Public S_MaxPermitted As Double

        Public Sub ModifyUnits(ByRef U As UnitConversion, ByVal DoRound As Boolean)
            Throw New NotImplementedException
        End Sub

        Public Sub SetDefaultSlabSectionsRC(ByRef S() As Slab_Section)
            Throw New NotImplementedException
        End Sub
    End Class

    Public Class Slab_RC
        Public Name As String = ""
        ''' <summary>Slab_Type: one-way or two-way.</summary>
        Public Type As Integer
        ''' <summary>Edge-condition case (0 to 15, SL1 to SL16).</summary>
        Public SupportCase As Integer
        Public MainDirection As Integer
        Public Sec_Index As Integer
        Public Lx As Double
        Public Ly As Double
        ''' <summary>Design moments and shears at the start (0), middle (1) and end (2) of each direction.</summary>
        Public Mx(2) As Double
        Public Myy(2) As Double
        Public Vx(2) As Double
        Public Vy(2) As Double
        Public IsCalculated As Boolean
        Public Sections() As Slab_Section
        Public DetailSec() As MOD_ConcreteDetailSection.ConcreteDetailedSection

        Public Sub ModifyUnits(ByRef U As UnitConversion, ByVal DoRound As Boolean)
            Throw New NotImplementedException
        End Sub

        Public Sub SetDefaultSlabs(ByRef S() As Slab_RC, ByRef n As Integer)
            Throw New NotImplementedException
        End Sub

        Public Sub Pass_To_SlabReinforcements(ByVal TwoWay As Boolean, ByRef MyI As ProjectInformation)
            Throw New NotImplementedException
        End Sub

        Public Sub Generate_DetailedSections_Slabs(ByRef SecList() As Slab_Section, ByVal Problem_Type As Integer, ByVal OptEnvelope As Boolean, ByRef RC As MOD_RCsolver_Calculations.RCsolver,
                                                   ByVal CodeIndex As Integer, ByRef MCONC() As StructuralMaterial, ByRef MREB() As StructuralMaterial, ByRef MyI As ProjectInformation)
            Throw New NotImplementedException
        End Sub
    End Class

    Public Sub SetDefaultSlabReinfStrings(ByRef S() As String)
        Throw New NotImplementedException
    End Sub

    Public Sub Copy_Slab_Sections(ByRef A As Slab_Section, ByRef B As Slab_Section)
        Throw New NotImplementedException
    End Sub
End Module
