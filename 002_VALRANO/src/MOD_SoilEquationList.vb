' The soil-property correlations by reference (SPT/CPT to friction, Su, unit weight, modulus) and the statistical estimation sets that use them.
Module MOD_SoilEquationList

    ''' <summary>
    ''' The correlations known to the soil estimation. An equation id belongs to one general
    ''' type: the SoilStatPoint item codes (0 friction, 1 Su, 2 density, 4 modulus).
    ''' </summary>
    Public Class SoilEquationReferenceList
        Public Shared Function ReturnReferenceDescription(ByVal EquationID As Integer) As String
            Throw New NotImplementedException
        End Function

        Public Shared Function ReturnGeneralType(ByVal EquationID As Integer) As Integer
            Throw New NotImplementedException
        End Function
    End Class

    ''' <summary>The estimated points of one item (e.g. friction) of one soil type, with their statistics.</summary>
    Public Class SoilDistributionSet
        Public ItemType As Integer
        Public SoilTypeIndex As Integer = -1
        Public Points As New List(Of SoilStatPoint)

        Public Function ReturnSummaryString(ByRef MySL() As Soil, ByRef B As List(Of Boring), ByRef MyI As ProjectInformation) As String
            Throw New NotImplementedException
        End Function
    End Class

    ''' <summary>
    ''' A statistical estimation set: the borings and soil types it looks at (empty = all), the
    ''' equations it uses and the distributions it produced.
    ''' </summary>
    Public Class SoilEstimationSet
        Public Name As String = "Set"
        Public ListOfBorings As New List(Of Integer)
        Public ListOfSoilTypes As New List(Of Integer)
        Public ListEq As New List(Of Integer)
        Public DistributionSets As New List(Of SoilDistributionSet)

        Public Function ContainsGeneralTypeEquation(ByVal GeneralType As Integer) As Boolean
            Throw New NotImplementedException
        End Function

        Public Shared Function ContainsGeneralTypeEquation(ByVal GeneralType As Integer, ByVal EquationID As Integer) As Boolean
            Throw New NotImplementedException
        End Function
    End Class

End Module
