' MOD_GeoTestProject.GeotechTest: one geotechnical test result (Atterberg, vane, pocket penetrometer, sieve, OCR) of a boring.
Partial Module MOD_GeoTestProject

    Public Class GeotechTest
        Public BoringIndex As Integer
        Public Z As Double
        Public Value As Double

        Public Sub WriteXML(ByRef x As Xml.XmlWriter, ByVal ID As Integer)
            Throw New NotImplementedException
        End Sub

        Public Sub ReadFromXML(ByRef xl As Xml.XmlNodeList)
            Throw New NotImplementedException
        End Sub
    End Class

End Module
