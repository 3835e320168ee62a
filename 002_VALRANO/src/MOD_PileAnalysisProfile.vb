''' <summary>Pile analysis profiles: the analysis settings that apply to each installation method.</summary>
Module MOD_PIleAnalysisProfile

    ''' <summary>How a pile is installed.</summary>
    Public Enum PileInstallationMethods
        NULL = 0
        DRIVEN = 1
        DRILLED = 2
        HELICAL = 3
        MICROPILE = 4
        VDOT_HELICAL_PIERS = 5
    End Enum

    ''' <summary>The analysis settings H used for piles installed by InstallMethod.</summary>
    Public Class PileAnalysisProfile
        Public Name As String = ""
        Public InstallMethod As Integer = PileInstallationMethods.NULL
        Public H As New MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings

        ''' <summary>
        ''' The profile of List for InstallMethod (a copy, so the caller may change it), else a
        ''' default profile for that method.
        ''' </summary>
        Public Shared Function ReturnApplicableAnalysisProfile(ByVal InstallMethod As Integer, ByRef List As List(Of PileAnalysisProfile), ByRef MyI As ProjectInformation) As PileAnalysisProfile
            Dim R As New PileAnalysisProfile With {.InstallMethod = InstallMethod}
            Dim Src As PileAnalysisProfile = Nothing
            If List IsNot Nothing Then
                For Each P As PileAnalysisProfile In List
                    If P IsNot Nothing AndAlso P.InstallMethod = InstallMethod Then Src = P : Exit For
                Next
            End If
            If Src IsNot Nothing Then
                R.Name = Src.Name
                R.H.PerformSettlementAnalysis = Src.H.PerformSettlementAnalysis
                R.H.PerformDepthAnalysis = Src.H.PerformDepthAnalysis
                R.H.nPoints = Src.H.nPoints
                R.H.LateralAssume.AnalysisType = Src.H.LateralAssume.AnalysisType
                R.H.LateralAssume.HeadIsFixedForRotation = Src.H.LateralAssume.HeadIsFixedForRotation
                R.H.LateralAssume.UsePYmultipliers = Src.H.LateralAssume.UsePYmultipliers
                R.H.LateralAssume.DX = CType(Src.H.LateralAssume.DX.Clone(), Double())
                R.H.LateralAssume.PYmult = CType(Src.H.LateralAssume.PYmult.Clone(), MOD_HelicalPileAnalysisSettings.PYmultiplier())
            Else
                R.Name = [Enum].GetName(GetType(PileInstallationMethods), InstallMethod)
                R.H.LateralAssume.SetDefaultDX(MyI)
            End If
            Return R
        End Function
    End Class

    ''' <summary>A settlement criterion drawn on the load-settlement curves.</summary>
    Public Class PileSettlementCriterion
        Public Name As String = ""
        Public IsActive As Boolean = True
        Public IsVisible As Boolean = True
        Public MyColor As Color = Color.Blue
        ''' <summary>Settlement limit (section units).</summary>
        Public Settlement As Double
    End Class

    ''' <summary>The analysis profiles of the project (one per installation method).</summary>
    Public PileAnalysisProfiles As New List(Of PileAnalysisProfile)

    ''' <summary>The settlement criteria of the load-settlement curves.</summary>
    Public PileSettlementCriteria As New List(Of PileSettlementCriterion)

End Module
