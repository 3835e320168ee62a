''' <summary>
''' A concrete section detailed bar by bar: positioned rebars, interaction envelope and drawing.
''' </summary>
Module MOD_ConcreteDetailSection
    Public Class ConcreteDetailedSection
    End Class
    Public Structure sNode
        Public X As Double
        Public Y As Double
    End Structure
    Public Class RebarPositioned
    End Class
End Module
