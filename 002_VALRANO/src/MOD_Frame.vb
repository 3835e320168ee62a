''' <summary>
''' Frame joints: the beam-column joints of the concrete frame and the joint dimensions of
''' hydraulic waler pins.
''' </summary>
Module MOD_Frame

    ''' <summary>A member meeting at a joint: its index and whether the joint is at its end.</summary>
    Public Structure JointMember
        Public index As Integer
        Public IsAtEnd As Boolean
    End Structure

    Public Class Joint
        Public Name As String = ""
        Public Joint_node As New Node3D
        Public Is_External_joint As Boolean
        Public Beam_indexes() As JointMember
        Public Column_indexes() As JointMember
        Public Max_bar_diameter As Double

        Public Sub ModifyUnits(ByRef U As UnitConversion, ByVal DoRound As Boolean)
            If Joint_node IsNot Nothing Then
                Joint_node.X *= U.L : Joint_node.Y *= U.L : Joint_node.Z *= U.L
            End If
        End Sub
    End Class

    Public Class JointDimensions
        Public Type As Integer
        Public Width As Double
        Public Dpin As Double
        Public Linner As Double
        Public Louter As Double
        Public LbaseFlange As Double
        Public PinOffset As Double
    End Class
End Module
