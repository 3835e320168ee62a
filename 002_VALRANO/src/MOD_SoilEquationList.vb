' The soil-property correlations by reference (SPT/CPT to friction, Su, unit weight, modulus) and the statistical estimation sets that use them.
Module MOD_SoilEquationList

    ''' <summary>
    ''' The correlations known to the soil estimation. An equation id belongs to one general
    ''' type, a SoilStatPoint item code (0 friction, 1 Su, 2 density, 4 modulus). Friction ids
    ''' are the Soil_Equations.SoilFrictionSPT_ constants.
    ''' </summary>
    Public Class SoilEquationReferenceList
        Public Const Su_Stroud1974 As Integer = 20
        Public Const Su_CPT_Nkt As Integer = 21
        Public Const Density_SPT As Integer = 40
        Public Const E_RandolphSPT As Integer = 60
        Public Const E_RobertsonCPT As Integer = 61
        Public Const Friction_CPT_Robertson As Integer = 10

        Public Shared Function ReturnReferenceDescription(ByVal EquationID As Integer) As String
            Select Case EquationID
                Case Soil_Equations.SoilFrictionSPT_Perko : Return "Perko (2009): phi = 27 + 0.3 (N1)60"
                Case Soil_Equations.SoilFrictionSPT_Ftc : Return "Hatanaka and Uchida (1996): phi = (20 (N1)60)^0.5 + 20"
                Case Soil_Equations.SoilFrictionSPT_Kullhawy_Chen2007 : Return "Kulhawy and Chen (2007): phi = 27.5 + 9.2 log (N1)60"
                Case Soil_Equations.SoilFrictionSPT_Peck : Return "Peck, Hanson and Thornburn (1974), after Wolff (1989): phi = 27.1 + 0.3 (N1)60 - 0.00054 (N1)60^2"
                Case Soil_Equations.SoilFrictionSPT_PILOT : Return "Schmertmann (1975): phi = atan[(N60 / (12.2 + 20.3 s've/pa))^0.34]"
                Case Soil_Equations.SoilFrictionSPT_Clays_Parry_1977 : Return "Parry (1977): phi = 25 + 28 (N / s've)^0.5"
                Case Soil_Equations.SoilFrictionSPT_Kullhawy_Mayne1990 : Return "Kulhawy and Mayne (1990): phi = atan[(N60 / (12.2 + 20.3 s've/pa))^0.34]"
                Case Soil_Equations.SoilFrictionSPT_Sabatini_2000 : Return "Sabatini et al. (2002), after Hatanaka and Uchida: phi = (15.4 (N1)60)^0.5 + 20"
                Case Friction_CPT_Robertson : Return "Robertson and Campanella (1983): phi = 17.6 + 11 log Qtn"
                Case Su_Stroud1974 : Return "Stroud (1974): Su = 4.4 kPa x N60"
                Case Su_CPT_Nkt : Return "Robertson and Cabal (2015): Su = (qt - s'v) / Nkt, Nkt = 14"
                Case Density_SPT : Return "Unit weight from N60: granular 16 to 22 kN/m3, clays 16 to 21 kN/m3 for N = 0 to 50"
                Case E_RandolphSPT : Return "Randolph: E = 2 (1 + v) G, G = 0.9 MPa x N60"
                Case E_RobertsonCPT : Return "Robertson and Cabal (2015): E = 0.015 x 10^(0.55 Ic + 1.68) (qt - s'v)"
            End Select
            Return "Equation " & EquationID
        End Function

        ''' <summary>The general type (SoilStatPoint item code) of an equation; -1 when unknown.</summary>
        Public Shared Function ReturnGeneralType(ByVal EquationID As Integer) As Integer
            Select Case EquationID
                Case 1 To 8, Friction_CPT_Robertson : Return SoilStatPoint.Item_Friction
                Case Su_Stroud1974, Su_CPT_Nkt : Return SoilStatPoint.Item_Su
                Case Density_SPT : Return SoilStatPoint.Item_Density
                Case E_RandolphSPT, E_RobertsonCPT : Return SoilStatPoint.Item_E
            End Select
            Return -1
        End Function
    End Class

    ''' <summary>The estimated points of one item (e.g. friction) of one soil type, with their statistics.</summary>
    Public Class SoilDistributionSet
        Public ItemType As Integer
        Public SoilTypeIndex As Integer = -1
        Public Points As New List(Of SoilStatPoint)

        ''' <summary>Item, soil type, borings, count, mean, standard deviation, minimum and maximum, one per line.</summary>
        Public Function ReturnSummaryString(ByRef MySL() As Soil, ByRef B As List(Of Boring), ByRef MyI As ProjectInformation) As String
            Dim s As String = ""
            Dim unit As String = SoilStatPoint.ReturnItemTypeUnits(MyI, ItemType)
            s &= "Item: " & SoilStatPoint.ReturnItemType(ItemType)
            If MySL IsNot Nothing AndAlso SoilTypeIndex >= 0 AndAlso SoilTypeIndex <= MySL.GetUpperBound(0) Then s &= ", soil type: " & MySL(SoilTypeIndex).Name
            s &= vbCrLf
            Dim names As New List(Of String)
            For Each p In Points
                If B IsNot Nothing AndAlso p.BoringIndex >= 0 AndAlso p.BoringIndex < B.Count Then
                    If Not names.Contains(B(p.BoringIndex).Name) Then names.Add(B(p.BoringIndex).Name)
                End If
            Next
            If names.Count > 0 Then s &= "Borings: " & String.Join(", ", names) & vbCrLf
            s &= "Number of points: " & Points.Count & vbCrLf
            If Points.Count > 0 Then
                Dim ave As Double = SoilStatPoint.FindAverage(Points)
                s &= "Average: " & Math.Round(ave, 3) & " " & unit & vbCrLf
                s &= "Standard deviation: " & Math.Round(SoilStatPoint.FindStandardDeviation(Points, ave), 3) & " " & unit & vbCrLf
                s &= "Minimum: " & Math.Round(SoilStatPoint.FindMin(Points), 3) & " " & unit & vbCrLf
                s &= "Maximum: " & Math.Round(SoilStatPoint.FindMax(Points), 3) & " " & unit & vbCrLf
            End If
            Return s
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

        ''' <summary>True when one of the set's equations is of the general type.</summary>
        Public Function ContainsGeneralTypeEquation(ByVal GeneralType As Integer) As Boolean
            For Each e In ListEq
                If ContainsGeneralTypeEquation(GeneralType, e) Then Return True
            Next
            Return False
        End Function

        ''' <summary>True when the equation is of the general type.</summary>
        Public Shared Function ContainsGeneralTypeEquation(ByVal GeneralType As Integer, ByVal EquationID As Integer) As Boolean
            Return SoilEquationReferenceList.ReturnGeneralType(EquationID) = GeneralType
        End Function
    End Class

End Module
