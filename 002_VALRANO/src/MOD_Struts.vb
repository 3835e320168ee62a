''' <summary>Strut sections (steel members used as struts and rakers).</summary>
Module MOD_Struts

    ''' <summary>
    ''' One strut section: its steel member BM, the steel material, the spacing of a double member
    ''' (Hspace), the brace spacing Lb of braced flanges and an optional concrete fill.
    ''' </summary>
    Public Structure Strut
        Public Name As String
        Public BM As SteelBeam
        Public SteelMatIndex As Integer
        Public IsDoubleMember As Boolean
        Public Hspace As Double
        Public FlangeIsBraced As Boolean
        Public Lb As Double
        Public FillWithConcrete As Boolean
        Public FcConc As Double
        Public MyColor As Color
    End Structure

    ''' <summary>The steel member of the strut section, with E and Fy of the strut section.</summary>
    Public Sub Pass_Strut_To_Beam(ByRef ST As Strut, ByRef BM As SteelBeam)
        Throw New NotImplementedException
    End Sub

    Public Function StrutMatchingIndex(ByRef ST As Strut, ByRef L() As Strut) As Integer
        Throw New NotImplementedException
    End Function

End Module
