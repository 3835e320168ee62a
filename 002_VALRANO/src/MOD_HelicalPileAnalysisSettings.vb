''' <summary>Settings of a pile analysis (axial capacity, settlement and lateral P-y analysis).</summary>
Module MOD_HelicalPileAnalysisSettings

    ''' <summary>LateralAssumptions.AnalysisType: no lateral analysis (null head force spring), or a push-over of the pile head.</summary>
    Public Const Helical_NULLForceSpring As Integer = 0
    Public Const Helical_PushOverPILE As Integer = 1

    ''' <summary>A P-y multiplier: below depth D the lateral springs are multiplied by P, y the reference value.</summary>
    Public Structure PYmultiplier
        Public D As Double
        Public P As Double
        Public y As Double
    End Structure

    ''' <summary>
    ''' Lateral analysis assumptions: type (Helical_NULLForceSpring / Helical_PushOverPILE), head fixed
    ''' against rotation, the head displacement steps DX of the push-over and P-y multipliers.
    ''' </summary>
    Public Class LateralAssumptions
        Public AnalysisType As Integer
        Public HeadIsFixedForRotation As Boolean
        Public DX() As Double = {0.0}
        Public UsePYmultipliers As Boolean
        Public PYmult(3) As PYmultiplier

        ''' <summary>The default push-over displacement steps: 0 to 1.5 in (4 cm) in 30 steps, in the project's section units converted to length.</summary>
        Public Sub SetDefaultDX(ByRef MyI As ProjectInformation)
            Dim Dmax As Double = If(MyI.UnitSystem = 1, 1.5, If(MyI.UnitSystem = 4, 40, 4)) * If(MyI.ConvDX > 0, MyI.ConvDX, 1)
            ReDim DX(30)
            For j As Integer = 0 To 30
                DX(j) = Dmax * j / 30
            Next
        End Sub
    End Class

    ''' <summary>Settings of one pile analysis: the lateral assumptions and which analyses run.</summary>
    Public Class Helical_Analysis_Settings
        Public LateralAssume As New LateralAssumptions
        Public PerformSettlementAnalysis As Boolean
        Public PerformDepthAnalysis As Boolean = True
        ''' <summary>Number of points along the pile.</summary>
        Public nPoints As Integer = 100
    End Class

End Module
