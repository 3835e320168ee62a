''' <summary>Settings of the finite-element runs of a project.</summary>
Public Class ProjectSettings3D

    ''' <summary>Stage.AnalysisType codes (Stage.Analysistype_*): construction, with consolidation, with strength reduction, dynamic.</summary>
    Public Enum AnalysisType
        CONSTRUCTION = 0
        CONSTRUCTIONandCONSOLIDATION = 1
        CONSTRUCTIONandSRF = 2
        DYNAMIC = 3
    End Enum

End Class
