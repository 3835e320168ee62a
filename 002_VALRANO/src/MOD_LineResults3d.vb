''' <summary>
''' Stores per-stage 3D node results for one line. LineResults3d holds NodeResult3DSET entries, each
''' tagged with a stage index and listing NodeResult3d position, displacement and strain values.
''' Both lookups return the first set whose StageIndex matches, or Nothing when the list is null,
''' empty or has no match.
''' </summary>
Module MOD_LineResults3d
    Public Class LineResults3d
        ''' <summary>
        ''' Shared, so one setting applies to every LineResults3d instance.
        ''' </summary>
        Public Shared ShowDXY As Boolean
        ''' <summary>
        ''' Shared; meant for the Contour_ constants below, though nothing here restricts its value.
        ''' </summary>
        Public Shared ShowContour As Integer
        Public Const Contour_None As Integer = 0
        Public Const Contour_Settlement As Integer = 1
        Public Const Contour_BendingStrain As Integer = 2
        Public Const Contour_AxialStrain As Integer = 3

        Public RES As New List(Of NodeResult3DSET)
        ''' <summary>
        ''' -1 matches no OWNER_TYPE_ constant, so a new instance starts with no owner type.
        ''' </summary>
        Public OWNER_TYPE As Integer = -1
        Public Const OWNER_TYPE_UTILITY_QUICK As Integer = 0
        Public Const OWNER_TYPE_UTILITY_FULL As Integer = 1
        Public Const OWNER_TYPE_TUNNEL3D As Integer = 2
        Public TAG_OWNER As String
        Public TAG_OWNER2 As String
        Public MyRef As New PairItemSelection
        ''' <summary>
        ''' Scans in list order, so with duplicate stage indices only the earliest set is found.
        ''' </summary>
        Public Function ReturnSetOnStage(ByRef iST As Integer) As NodeResult3DSET
            If Me.RES Is Nothing Then Return Nothing
            If Me.RES.Count = 0 Then Return Nothing
            For Each SET1 In Me.RES
                If SET1.StageIndex = iST Then Return SET1
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' Same result as ReturnSetOnStage, found by index instead of For Each.
        ''' </summary>
        Public Function ReturnStageResults(ByRef MyN As Integer) As NodeResult3DSET
            If RES Is Nothing Then Return Nothing
            If RES.Count = 0 Then Return Nothing
            For J = 0 To RES.Count - 1
                If RES(J).StageIndex = MyN Then Return RES(J)
            Next
            Return Nothing
        End Function
    End Class
    Public Class NodeResult3DSET
        Public StageIndex As Integer
        Public RES As New List(Of NodeResult3d)
    End Class
    Public Class NodeResult3d
        Public POS As New Node3D
        Public Displacement As New Node3D
        Public Dxyz As Double
        Public Dxy As Double
        Public DIR As Double
        Public StrainAxial As Double
        Public StrainBending As Double
    End Class

End Module
