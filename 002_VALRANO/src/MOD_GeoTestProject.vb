''' <summary>
''' Holds a project's geotechnical test records in five lists and converts them to and from XML
''' text. writeToXMLString calls WriteToXML, which writes a GeoBaseProject root with one child
''' element per list through WriteTestList; each test then writes its own element. readXMLString
''' parses the text, finds the GeoBaseProject root and passes its children to ReadFromXML, which
''' sends each list element, by name, to ReadTestList. GeoTechData is the single module-wide
''' instance that callers share. ReturnListOfApplicableBorings collects boring indexes from four of
''' the lists.
''' </summary>
Module MOD_GeoTestProject
    Public GeoTechData As New GeoBaseProject

    Public Class GeoBaseProject
        Public Shared UseTableFormat As Boolean
        Public AtterbergLimits As New List(Of GeotechTest)
        Public FieldVaneTests As New List(Of GeotechTest)
        Public PocketPenetrometer As New List(Of GeotechTest)
        Public SieveTests As New List(Of GeotechTest)
        Public OCRprofiles As New List(Of GeotechTest)

        ''' <summary>
        ''' Returns the indented XML text, or an empty string if any step throws. The root ID is
        ''' always written as ALL.
        ''' </summary>
        Public Shared Function writeToXMLString(ByRef P1 As GeoBaseProject) As String
            Dim sb As New Text.StringBuilder()
            Try
                Dim settings As New Xml.XmlWriterSettings()
                settings.Indent = True
                settings.IndentChars = ControlChars.Tab
                settings.Encoding = New Text.UTF8Encoding
                Dim writer As Xml.XmlWriter = Xml.XmlWriter.Create(sb, settings)
                P1.WriteToXML(writer, "ALL")
                ' Flushing and closing before sb.ToString ensures that buffered output has reached
                ' the StringBuilder.
                writer.Flush()
                writer.Close()
            Catch ex As Exception
                Return ""
            End Try
            Return sb.ToString
        End Function
        Public Shared Function readXMLString(ByRef xml As String, ByRef P As GeoBaseProject) As Boolean
            ' P is replaced with a new project before parsing, so on failure the caller gets an
            ' empty project along with False.
            P = New GeoBaseProject
            Try
                Dim lines As System.Xml.XmlReader = System.Xml.XmlReader.Create(New IO.StringReader(xml))
                Dim xmlDoc As New System.Xml.XmlDocument
                Dim xL As System.Xml.XmlNodeList
                xmlDoc.Load(lines)

                ' The absolute path matches only a document element named GeoBaseProject. A
                ' document with any other root loads nothing but still returns True.
                xL = xmlDoc.SelectNodes("/GeoBaseProject")
                For Each x As System.Xml.XmlNode In xL
                    Select Case x.LocalName
                        Case "GeoBaseProject"
                            P.ReadFromXML(x.ChildNodes)
                    End Select

                Next
                lines.Close()

            Catch ex As Exception
                Return False
            End Try
            Return True
        End Function
        ''' <summary>
        ''' Merges the per-list results for Atterberg, field vane, pocket penetrometer and sieve
        ''' tests. The merged list goes through ListRemoveDuplicates again because each partial list
        ''' was only processed within its own list.
        ''' </summary>
        Public Function ReturnListOfApplicableBorings() As List(Of Integer)
            Dim Integers As New List(Of Integer)
            Integers.AddRange(ReturnListOfApplicableBorings(AtterbergLimits))
            Integers.AddRange(ReturnListOfApplicableBorings(FieldVaneTests))
            Integers.AddRange(ReturnListOfApplicableBorings(PocketPenetrometer))
            Integers.AddRange(ReturnListOfApplicableBorings(SieveTests))
            ListRemoveDuplicates(Integers)
            Return Integers
        End Function
        Public Function ReturnListOfApplicableBorings(ByRef T1 As List(Of GeotechTest)) As List(Of Integer)
            Dim Integers As New List(Of Integer)
            For Each T In T1
                ' Indexes of zero or below are skipped, so a test with BoringIndex 0 adds nothing.
                If T.BoringIndex > 0 Then Integers.Add(T.BoringIndex)
            Next
            ListRemoveDuplicates(Integers)
            Return Integers
        End Function
        Public Sub ReadFromXML(ByRef xL As Xml.XmlNodeList)
            EraseAllTests()

            For Each x As Xml.XmlNode In xL
                ' Child elements with any other name are ignored.
                Select Case x.LocalName
                    Case "AtterbergLimitTests"
                        ReadTestList(x.ChildNodes, AtterbergLimits)
                    Case "FieldVaneTests"
                        ReadTestList(x.ChildNodes, FieldVaneTests)
                    Case "PocketPenetrometerTests"
                        ReadTestList(x.ChildNodes, PocketPenetrometer)
                    Case "SieveTests"
                        ReadTestList(x.ChildNodes, SieveTests)
                    Case "OCRprofiles"
                        ReadTestList(x.ChildNodes, OCRprofiles)
                End Select
            Next
        End Sub
        Public Sub WriteToXML(ByRef x As Xml.XmlWriter, ByRef ID As String)
            x.WriteStartElement("GeoBaseProject")
            x.WriteAttributeString("ID", ID)

            WriteTestList(x, AtterbergLimits, "AtterbergLimitTests")
            WriteTestList(x, FieldVaneTests, "FieldVaneTests")
            WriteTestList(x, PocketPenetrometer, "PocketPenetrometerTests")
            WriteTestList(x, SieveTests, "SieveTests")
            WriteTestList(x, OCRprofiles, "OCRprofiles")
            x.WriteEndElement()
        End Sub
        Public Sub WriteTestList(ByRef x As Xml.XmlWriter, ByRef TL As List(Of GeotechTest), ByRef TestDescribe As String)
            x.WriteStartElement(TestDescribe)
            x.WriteAttributeString("ID", TestDescribe)
            ' Starts at -1 so the first test is written with index 0, the second with 1, and so
            ' on.
            Dim I As Integer = -1
            For Each T1 In TL
                I = I + 1
                T1.WriteXML(x, I)
            Next
            x.WriteEndElement()
        End Sub
        Public Sub ReadTestList(ByRef xl As Xml.XmlNodeList, ByRef TL As List(Of GeotechTest))
            ' Clearing first makes a read replace the list instead of appending to it. Only child
            ' elements named GeotechTest become entries.
            TL.Clear()

            For Each x As Xml.XmlNode In xl
                Select Case x.LocalName
                    Case "GeotechTest"
                        Dim T1 As New GeotechTest
                        T1.ReadFromXML(x.ChildNodes)
                        TL.Add(T1)
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Empties four of the lists and leaves OCRprofiles as it is.
        ''' </summary>
        Public Sub EraseAllTests()
            AtterbergLimits.Clear()
            FieldVaneTests.Clear()
            PocketPenetrometer.Clear()
            SieveTests.Clear()
        End Sub
    End Class
End Module
