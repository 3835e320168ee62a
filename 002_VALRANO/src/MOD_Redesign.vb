Module MOD_Redesign

    ''' <summary>
    ''' Settings of the automatic redesign of walls and supports: size steps, limits and the
    ''' required toe safety factor.
    ''' </summary>
    Public Class DEEP_Redesign
        'toe embedment
        Public Use_Toe_FS As Boolean
        Public Toe_FS_Cantilever As Double = 1.5
        Public Toe_DL As Double = 0.5
        'soldier piles / sheet piles
        Public WL_SP_KeepWithinLimits As Boolean
        Public WL_SP_Dplus As Double
        Public WL_SP_Dminus As Double
        Public WL_SH_KeepSameMan As Boolean
        'slurry / diaphragm walls
        Public WL_SLW_Increase As Double
        Public WL_SLW_Dmax As Double
        'slab-type rebar spacing
        Public SLB_Smin As Double
        Public SLB_Smax As Double
        Public SLB_DS As Double
        'struts
        Public STR_KeepSame As Boolean
        Public STR_Dplus As Double
        Public STR_Dminus As Double
        Public STR_DPmin As Double
        Public STR_DPmax As Double
        Public STR_DPs As Double
        Public STR_Tpmin As Double
        Public STR_Tpmax As Double
        Public STR_TP_DT As Double
    End Class

End Module
