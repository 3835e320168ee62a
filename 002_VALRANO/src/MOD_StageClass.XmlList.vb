' Converts lists of Stage objects to and from XML. WriteXMLlist wraps each stage's WriteToXML
' output in one container element marked with ID "list". ReadXMLlist rebuilds the list from nodes
' named "Stage" and hands each node's children to ReadXML.
Imports System.Xml
Partial Module MOD_StageClass

    Partial Public Class Stage

        Public Shared Sub WriteXMLlist(ByRef w As XmlWriter, ByRef GENNAME As String, ByRef L As List(Of Stage))
            w.WriteStartElement(GENNAME)

            w.WriteAttributeString("ID", "list")
            ' Starts at -1 so the increment gives the first stage ID 0, the second 1, and so on.
            Dim nr As Integer = -1
            For Each S As Stage In L
                nr += 1
                Call S.WriteToXML(w, nr)
            Next
            w.WriteEndElement()
        End Sub

        Public Shared Sub ReadXMLlist(ByRef wn As XmlNodeList, ByRef L As List(Of Stage))
            ' The list is emptied first, so earlier contents are replaced. Nodes with any other
            ' local name are skipped.
            L.Clear()
            For Each xn As XmlNode In wn
                Select Case xn.LocalName
                    Case "Stage"
                        Dim S As New Stage
                        S.ReadXML(xn.ChildNodes)
                        L.Add(S)
                End Select
            Next
        End Sub


        Public Sub WriteToXML(ByRef w As XmlWriter, ByRef ID As String)
            w.WriteStartElement("Stage")
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("Name", Name)
            ' CStr writes Boolean values as "True" or "False".
            w.WriteElementString("BaseWallIsActive", CStr(BaseWallIsActive))
            w.WriteElementString("IncludeInReport", CStr(IncludeInReport))
            Call WriteMethodsToXML(w, Name)
            ' The left and right surfaces go out as separate point arrays, each with its own
            ' element name and label.
            Call MOD_XML.WriteDpointArrayToXML(w, SurfaceL, "SurfaceL", "left")
            Call MOD_XML.WriteDpointArrayToXML(w, SurfaceR, "SurfaceR", "right")
            Water.WriteToXML(w, "WaterData", "GWT")
            w.WriteEndElement()
        End Sub
    End Class

End Module
