''' <summary>Length segments of a pile or anchor shaft.</summary>
Module MOD_Lsection

    ''' <summary>
    ''' A segment of a pile of length L along its axis: its helical section HelicalIndex (into the
    ''' project's helical sections) or, for a non-helical pile, NonHelicalIndex (into the
    ''' project's other pile sections).
    ''' </summary>
    Public Class Lsection
        Public L As Double
        Public HelicalIndex As Integer
        Public NonHelicalIndex As Integer
        ''' <summary>Spacing of the analysis points along the segment.</summary>
        Public dL As Double

        Public Sub New()
        End Sub

        Public Sub New(ByVal L As Double, ByVal SectionIndex As Integer)
            Me.L = L
            HelicalIndex = SectionIndex
            NonHelicalIndex = SectionIndex
        End Sub

        Public Function Copy() As Lsection
            Return CType(Me.MemberwiseClone(), Lsection)
        End Function
    End Class

End Module
