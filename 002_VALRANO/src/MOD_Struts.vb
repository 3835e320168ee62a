''' <summary>Strut sections (steel members used as struts and rakers).</summary>
Module MOD_Struts

    ''' <summary>Section kinds of a strut support (Support.StrutSectionType): steel strut, hydraulic strut, timber, slab.</summary>
    Public Enum STStrutSectionType
        Strut = 0
        Hyrdualic = 1
        Wood = 2
        Slab = 3
    End Enum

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
        BM = ST.BM
        If BM.DES Is Nothing OrElse BM.DES = "" Then BM.DES = ST.Name
    End Sub

    Public Function StrutMatchingIndex(ByRef ST As Strut, ByRef L() As Strut) As Integer
        If L Is Nothing Then Return -1
        For i As Integer = 0 To L.GetUpperBound(0)
            Dim K As Strut = L(i)
            If K.Name = ST.Name AndAlso K.SteelMatIndex = ST.SteelMatIndex AndAlso K.IsDoubleMember = ST.IsDoubleMember AndAlso K.Hspace = ST.Hspace AndAlso
               K.FlangeIsBraced = ST.FlangeIsBraced AndAlso K.Lb = ST.Lb AndAlso K.FillWithConcrete = ST.FillWithConcrete AndAlso K.FcConc = ST.FcConc AndAlso
               SteelBeamMatches(K.BM, ST.BM) Then Return i
        Next
        Return -1
    End Function

End Module
