Imports System.Xml
''' <summary>
''' Inclinometer readings turned into wall results of a stage: the inclinometer tag, reading date
''' and the elevations with their displacements.
''' </summary>
Module MOD_InclinometerMomentConnector

    Public Class InclinometerMomentResult
        Public InclinoTag As String = ""
        Public ReadDate As Date
        Public EL As New List(Of Double)
        Public DX As New List(Of Double)

        ''' <summary>
        ''' Writes one GENNAME element carrying ID, the tag, the date and one P element per index up
        ''' to the shorter of EL and DX, so unpaired entries of the longer list are not written.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As XmlWriter, ByVal GENNAME As String, ByVal ID As String)
            Dim ic = Globalization.CultureInfo.InvariantCulture
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("InclinoTag", InclinoTag)
            ' The round-trip "o" format with invariant culture is read back by ReadXML with
            ' RoundtripKind, so the date's Kind survives.
            w.WriteElementString("ReadDate", ReadDate.ToString("o", ic))
            For i = 0 To Math.Min(EL.Count, DX.Count) - 1
                w.WriteStartElement("P")
                w.WriteAttributeString("EL", EL(i).ToString(ic))
                w.WriteAttributeString("DX", DX(i).ToString(ic))
                w.WriteEndElement()
            Next
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Expects the child nodes of an element written by WriteToXML; lists are cleared first, so
        ''' rereading never appends, and unknown nodes are skipped.
        ''' </summary>
        Public Sub ReadXML(ByRef xl As XmlNodeList)
            Dim ic = Globalization.CultureInfo.InvariantCulture
            EL.Clear() : DX.Clear()
            For Each x As XmlNode In xl
                Select Case x.LocalName
                    Case "InclinoTag" : InclinoTag = x.InnerText
                    Case "ReadDate" : ReadDate = Date.Parse(x.InnerText, ic, Globalization.DateTimeStyles.RoundtripKind)
                    Case "P"
                        ' Points are added in document order, keeping EL and DX paired by index.
                        EL.Add(Double.Parse(x.Attributes("EL").Value, ic))
                        DX.Add(Double.Parse(x.Attributes("DX").Value, ic))
                End Select
            Next
        End Sub
    End Class

End Module
