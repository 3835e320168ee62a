Imports System.Xml
''' <summary>
''' Building classification for monitoring: a building score (category from its sensitivity), the
''' action level limits of displacement per category and the strain limits recommending a
''' monitoring category.
''' </summary>
Module MOD_BuildingClassification

    ''' <summary>Values by name, written to and read from XML as elements.</summary>
    Public MustInherit Class NamedValueSet
        Public Names As New List(Of String)
        Public Values As New List(Of Double)

        Public Sub WriteToXML(ByRef w As XmlWriter, ByVal GENNAME As String, ByVal ID As String)
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            For i = 0 To Values.Count - 1
                w.WriteStartElement("Item")
                w.WriteAttributeString("Name", If(i < Names.Count, Names(i), CStr(i)))
                w.WriteString(Values(i).ToString(Globalization.CultureInfo.InvariantCulture))
                w.WriteEndElement()
            Next
            w.WriteEndElement()
        End Sub
        Public Sub ReadXML(ByRef xl As XmlNodeList)
            Names.Clear()
            Values.Clear()
            For Each x As XmlNode In xl
                If x.LocalName = "Item" Then
                    Dim a As XmlAttribute = x.Attributes("Name")
                    Names.Add(If(a IsNot Nothing, a.Value, CStr(Names.Count)))
                    Values.Add(Double.Parse(x.InnerText, Globalization.CultureInfo.InvariantCulture))
                End If
            Next
        End Sub
    End Class

    ''' <summary>Score of a building (sum of the scores of its attributes) and the category it gives.</summary>
    Public Class BuildingScoreClassification
        Inherits NamedValueSet
        Public Function TotalScore() As Double
            Return Values.Sum()
        End Function
    End Class

    ''' <summary>Displacement limits (alert, action, stop) of a building category.</summary>
    Public Class BuildingDamageActionLevelLimitSet
        Inherits NamedValueSet
    End Class

    ''' <summary>Strain limits above which each monitoring category is recommended.</summary>
    Public Class StrainRecommendationMonitoringCategoryList
        Inherits NamedValueSet
        ''' <summary>The number of limits the strain reaches (0 when below the first).</summary>
        Public Function ReturnCategory(ByVal Strain As Double) As Integer
            Dim c As Integer = 0
            For Each v In Values
                If Math.Abs(Strain) >= v Then c += 1
            Next
            Return c
        End Function
    End Class

End Module
