' MOD_GeoTestProject.GeotechTest: one geotechnical test result (Atterberg, vane, pocket penetrometer, sieve, OCR) of a boring.
Partial Module MOD_GeoTestProject

    ''' <summary>A test result Value at depth Z in boring BoringIndex (0 or below: no boring).</summary>
    Public Class GeotechTest
        Public BoringIndex As Integer
        Public Z As Double
        Public Value As Double

        Public Sub WriteXML(ByRef x As Xml.XmlWriter, ByVal ID As Integer)
            Dim ic = Globalization.CultureInfo.InvariantCulture
            x.WriteStartElement("GeotechTest")
            x.WriteAttributeString("ID", CStr(ID))
            x.WriteElementString("BoringIndex", CStr(BoringIndex))
            x.WriteElementString("Z", Z.ToString("R", ic))
            x.WriteElementString("Value", Value.ToString("R", ic))
            x.WriteEndElement()
        End Sub

        Public Sub ReadFromXML(ByRef xl As Xml.XmlNodeList)
            If xl Is Nothing Then Exit Sub
            Dim ic = Globalization.CultureInfo.InvariantCulture
            For Each n As Xml.XmlNode In xl
                Select Case n.LocalName
                    Case "BoringIndex" : BoringIndex = CInt(n.InnerText)
                    Case "Z" : Z = Double.Parse(n.InnerText, ic)
                    Case "Value" : Value = Double.Parse(n.InnerText, ic)
                End Select
            Next
        End Sub
    End Class

End Module
