Imports System.Xml
''' <summary>
''' Damage cost of buildings: a profile gives the repair cost (as a fraction of the property value
''' per unit area, average and 95 % values) against the tensile strain of the walls; the settings
''' choose the profile and what the plan shows.
''' </summary>
Module MOD_BuildingDamageCostProfile

    ''' <summary>Costs at a strain or stage: per unit area (average, 95 %) and totals.</summary>
    Public Class BuildingDamageCost
        ''' <summary>
        ''' Strain of the wall at which the costs apply; in profile points it is the axis that
        ''' ReturnAverageAndTotalCostProfileAtStrainValue interpolates along.
        ''' </summary>
        Public STRAIN As Double
        Public COST_AVERAGE As Double
        Public COST_95_PERCENT As Double
        ''' <summary>
        ''' ReturnAverageAndTotalCostProfileAtStrainValue sets these totals equal to the two cost
        ''' fractions, without applying any area or property value.
        ''' </summary>
        Public TOTAL_AVERAGE_COST As Double
        Public TOTAL_95_COST As Double

        ''' <summary>
        ''' Numbers are written in the invariant culture, and ReadXML parses them the same way, so a
        ''' file reads back correctly under any regional setting (decimal comma or point).
        ''' </summary>
        Public Sub WriteToXML(ByRef w As XmlWriter, ByVal GENNAME As String, ByVal ID As String)
            Dim ic = Globalization.CultureInfo.InvariantCulture
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("STRAIN", STRAIN.ToString(ic))
            w.WriteElementString("COST_AVERAGE", COST_AVERAGE.ToString(ic))
            w.WriteElementString("COST_95_PERCENT", COST_95_PERCENT.ToString(ic))
            w.WriteElementString("TOTAL_AVERAGE_COST", TOTAL_AVERAGE_COST.ToString(ic))
            w.WriteElementString("TOTAL_95_COST", TOTAL_95_COST.ToString(ic))
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Children are matched by local name, so their order does not matter and unknown elements
        ''' are skipped; a missing element leaves its field unchanged, and malformed number text
        ''' makes Double.Parse throw.
        ''' </summary>
        Public Sub ReadXML(ByRef xl As XmlNodeList)
            Dim ic = Globalization.CultureInfo.InvariantCulture
            For Each x As XmlNode In xl
                Select Case x.LocalName
                    Case "STRAIN" : STRAIN = Double.Parse(x.InnerText, ic)
                    Case "COST_AVERAGE" : COST_AVERAGE = Double.Parse(x.InnerText, ic)
                    Case "COST_95_PERCENT" : COST_95_PERCENT = Double.Parse(x.InnerText, ic)
                    Case "TOTAL_AVERAGE_COST" : TOTAL_AVERAGE_COST = Double.Parse(x.InnerText, ic)
                    Case "TOTAL_95_COST" : TOTAL_95_COST = Double.Parse(x.InnerText, ic)
                End Select
            Next
        End Sub
        ''' <summary>
        ''' The wrapper element is written even when L is Nothing, which yields an empty list on
        ''' reading. Each item is named "Cost" with its index as ID; ReadXMLlist does not read the
        ''' ID back, so order comes from node order alone.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef w As XmlWriter, ByRef L As List(Of BuildingDamageCost), ByVal GENNAME As String)
            w.WriteStartElement(GENNAME)
            If L IsNot Nothing Then
                For i = 0 To L.Count - 1
                    L(i).WriteToXML(w, "Cost", CStr(i))
                Next
            End If
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' L must already exist. It is cleared first, so reading replaces its contents rather than
        ''' appending, and only "Cost" children become points.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef xl As XmlNodeList, ByRef L As List(Of BuildingDamageCost))
            L.Clear()
            For Each x As XmlNode In xl
                If x.LocalName = "Cost" Then
                    Dim c As New BuildingDamageCost
                    c.ReadXML(x.ChildNodes)
                    L.Add(c)
                End If
            Next
        End Sub
    End Class

    ''' <summary>A cost profile: points (strain, cost fractions) sorted by strain, the property value per unit area and the currency.</summary>
    Public Class BuildingDamageCostProfile
        Public Name As String
        Public TAG As String
        Public CurrencyDescribe As String = "USD"
        Public AreaUnits As String = "m2"
        Public GeneralPropertyCostPerUnitArea As Double = 1000
        ''' <summary>
        ''' Points may be stored in any order; the interpolation sorts its own copy and leaves this
        ''' list as it is.
        ''' </summary>
        Public Points As New List(Of BuildingDamageCost)

        ''' <summary>The cost fractions at a strain, linear between the profile points and constant beyond the ends.</summary>
        Public Function ReturnAverageAndTotalCostProfileAtStrainValue(ByVal Strain As Double) As BuildingDamageCost
            ' An empty profile returns the requested strain with every cost at zero.
            Dim R As New BuildingDamageCost With {.STRAIN = Strain}
            If Points.Count = 0 Then Return R
            ' OrderBy is a stable sort, so points with equal strain keep their insertion order.
            Dim P As List(Of BuildingDamageCost) = Points.OrderBy(Function(q) q.STRAIN).ToList
            Dim a As BuildingDamageCost = P(0), b As BuildingDamageCost = P(P.Count - 1)
            ' Outside the profile the end values are held. With points (0.0005, 0.01) and (0.002,
            ' 0.05), strain 0.0001 gives 0.01 and strain 0.003 gives 0.05.
            If Strain <= a.STRAIN Then
                R.COST_AVERAGE = a.COST_AVERAGE : R.COST_95_PERCENT = a.COST_95_PERCENT
            ElseIf Strain >= b.STRAIN Then
                R.COST_AVERAGE = b.COST_AVERAGE : R.COST_95_PERCENT = b.COST_95_PERCENT
            Else
                ' Finds the first segment that brackets the strain. With the points above, strain
                ' 0.00125 gives f = 0.00075 / 0.0015 = 0.5, so the cost is 0.01 + 0.5 × 0.04 =
                ' 0.03. For two points at the same strain f is 0, which avoids a division by zero.
                For i = 0 To P.Count - 2
                    If Strain >= P(i).STRAIN AndAlso Strain <= P(i + 1).STRAIN Then
                        Dim f As Double = If(P(i + 1).STRAIN > P(i).STRAIN, (Strain - P(i).STRAIN) / (P(i + 1).STRAIN - P(i).STRAIN), 0)
                        R.COST_AVERAGE = P(i).COST_AVERAGE + f * (P(i + 1).COST_AVERAGE - P(i).COST_AVERAGE)
                        R.COST_95_PERCENT = P(i).COST_95_PERCENT + f * (P(i + 1).COST_95_PERCENT - P(i).COST_95_PERCENT)
                        Exit For
                    End If
                Next
            End If
            R.TOTAL_AVERAGE_COST = R.COST_AVERAGE
            R.TOTAL_95_COST = R.COST_95_PERCENT
            Return R
        End Function
        ''' <summary>
        ''' The counter is incremented before use, so a counter at 0 yields "BDCP_1"; the caller
        ''' must keep the same counter between calls to avoid repeated tags.
        ''' </summary>
        Public Shared Function SetNextTagBuildingDamageCostProfile(ByRef Counter As Integer) As String
            Counter += 1
            Return "BDCP_" & Counter
        End Function
        ''' <summary>
        ''' Returns the first profile whose TAG matches, or Nothing when L is Nothing or nothing
        ''' matches. VB string equality treats Nothing and "" as equal, so an untagged profile
        ''' matches an empty tag.
        ''' </summary>
        Public Shared Function GetByTag(ByVal TAG As String, ByRef L As List(Of BuildingDamageCostProfile)) As BuildingDamageCostProfile
            If L Is Nothing Then Return Nothing
            For Each P In L
                If P.TAG = TAG Then Return P
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' Name and TAG are written as "" when Nothing, so after reading they come back as empty
        ''' strings rather than Nothing.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As XmlWriter, ByVal GENNAME As String, ByVal ID As String)
            Dim ic = Globalization.CultureInfo.InvariantCulture
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("Name", If(Name, ""))
            w.WriteElementString("TAG", If(TAG, ""))
            w.WriteElementString("CurrencyDescribe", CurrencyDescribe)
            w.WriteElementString("AreaUnits", AreaUnits)
            w.WriteElementString("GeneralPropertyCostPerUnitArea", GeneralPropertyCostPerUnitArea.ToString(ic))
            BuildingDamageCost.WriteXMLlist(w, Points, "Points")
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Reading "Points" goes through ReadXMLlist, which clears the existing Points before
        ''' filling them from the file.
        ''' </summary>
        Public Sub ReadXML(ByRef xl As XmlNodeList)
            Dim ic = Globalization.CultureInfo.InvariantCulture
            For Each x As XmlNode In xl
                Select Case x.LocalName
                    Case "Name" : Name = x.InnerText
                    Case "TAG" : TAG = x.InnerText
                    Case "CurrencyDescribe" : CurrencyDescribe = x.InnerText
                    Case "AreaUnits" : AreaUnits = x.InnerText
                    Case "GeneralPropertyCostPerUnitArea" : GeneralPropertyCostPerUnitArea = Double.Parse(x.InnerText, ic)
                    Case "Points" : BuildingDamageCost.ReadXMLlist(x.ChildNodes, Points)
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Follows the same layout as the cost list: the wrapper is always written, and each item
        ''' is named "Profile" with its index as ID.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef w As XmlWriter, ByRef L As List(Of BuildingDamageCostProfile), ByVal GENNAME As String)
            w.WriteStartElement(GENNAME)
            If L IsNot Nothing Then
                For i = 0 To L.Count - 1
                    L(i).WriteToXML(w, "Profile", CStr(i))
                Next
            End If
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' L must exist; it is cleared first, and each "Profile" child becomes a new profile read
        ''' from its own child nodes.
        ''' </summary>
        Public Shared Sub ReadXMLList(ByRef xl As XmlNodeList, ByRef L As List(Of BuildingDamageCostProfile))
            L.Clear()
            For Each x As XmlNode In xl
                If x.LocalName = "Profile" Then
                    Dim p As New BuildingDamageCostProfile
                    p.ReadXML(x.ChildNodes)
                    L.Add(p)
                End If
            Next
        End Sub
    End Class

    ''' <summary>Damage cost analysis: mode (0 off), the profile used, and which result the plan contours.</summary>
    Public Class BuildingDamageCostAnalysisSettings
        ''' <summary>
        ''' Codes for ContourResults, which selects the result the plan contours; 0 shows none.
        ''' </summary>
        Public Const ContourResults_None As Integer = 0
        Public Const ContourResults_Total_Cost As Integer = 1
        Public Const ContourResults_Cost_Average As Integer = 2
        Public Const ContourResults_Cost_95 As Integer = 3
        Public Const ContourResults_Total_Cost_95 As Integer = 4
        Public Const ContourResults_DamageCategory As Integer = 5
        ''' <summary>
        ''' Shared, so a single value serves every settings object: each WriteToXML writes it, and
        ''' each ReadXML overwrites it for all of them, so the last one read wins.
        ''' </summary>
        Public Shared ContourResults As Integer = ContourResults_None
        ''' <summary>The plan labels show average costs (else 95 % costs).</summary>
        Public Shared ShowAverageCosts As Boolean = True

        Public AnalysisMode As Integer
        ''' <summary>
        ''' Looked up against BuildingDamageCostProfile.TAG through GetByTag; an empty tag finds no
        ''' profile unless some profile has an empty or missing TAG.
        ''' </summary>
        Public ProfileTag As String = ""

        Public Sub WriteToXML(ByRef w As XmlWriter, ByVal GENNAME As String, ByVal ID As String)
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("AnalysisMode", CStr(AnalysisMode))
            w.WriteElementString("ProfileTag", ProfileTag)
            w.WriteElementString("ContourResults", CStr(ContourResults))
            w.WriteEndElement()
        End Sub
        Public Sub ReadXML(ByRef xl As XmlNodeList)
            For Each x As XmlNode In xl
                Select Case x.LocalName
                    ' CInt throws on text that is not numeric, which stops the read partway
                    ' through.
                    Case "AnalysisMode" : AnalysisMode = CInt(x.InnerText)
                    Case "ProfileTag" : ProfileTag = x.InnerText
                    Case "ContourResults" : ContourResults = CInt(x.InnerText)
                End Select
            Next
        End Sub
    End Class

End Module
