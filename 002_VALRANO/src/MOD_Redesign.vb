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

    ''' <summary>
    ''' Redesigns the walls and supports of section DS with the redesign settings MyR: the section
    ''' is calculated with the automatic redesign of walls and supports switched on (and set back
    ''' afterwards), then the wall sections and support sections it ends with are appended to
    ''' MyResultsText, one line each.
    ''' </summary>
    Public Sub Redesign_DesignSection_All(ByRef DS As DesignSection, ByRef MyR As DEEP_Redesign, ByVal DSindex As Integer, ByRef MyResultsText As String, ByRef P3 As MOD_3D_Project.Project3D_Deep)
        Dim KeepWall As Boolean = DS.Auto_Redesign_Wall
        Dim KeepSupports As Boolean = DS.Auto_Redesign_Supports
        DS.DEEP_RED = MyR
        DS.Auto_Redesign_Wall = True
        DS.Auto_Redesign_Supports = True
        Try
            MOD_DeepCalculator.DeepCalculator.CalculateALLnew(P3, Nothing, DS, Nothing, Nothing, DSindex, Nothing, 0, Nothing, False, False)
        Finally
            DS.Auto_Redesign_Wall = KeepWall
            DS.Auto_Redesign_Supports = KeepSupports
        End Try
        For w As Integer = 0 To DS.GetNumberOfWalls()
            MyResultsText &= "Wall " & w & " (" & DS.Staging(w).MyWall.Name & "): " & DS.GetWallSection(w, P3).Name & vbCrLf
        Next
        For i As Integer = 0 To DS.Supports.Count - 1
            Dim SP As MOD_Supports.Support = DS.Supports(i)
            Dim SectionName As String = ""
            Select Case SP.Type
                Case 0 : If SP.Index >= 0 AndAlso SP.Index <= P3.Tiebacks.GetUpperBound(0) Then SectionName = P3.Tiebacks(SP.Index).Name
                Case 1, 2 : If SP.Index >= 0 AndAlso SP.Index <= P3.Struts.GetUpperBound(0) Then SectionName = P3.Struts(SP.Index).Name
            End Select
            MyResultsText &= "Support " & i & " at El. " & Math.Round(SP.Z, 3) & ": " & SectionName & vbCrLf
        Next
    End Sub

End Module
