Imports System.Xml

Module MOD_BasementWall

    ''' <summary>Where a basement wall takes its plan nodes from.</summary>
    Public Enum BW_NodeDefinitionMode
        ''' <summary>From the wall segment WallSegmentTag of a wall perimeter (SetDrawingNodes).</summary>
        USE_BASEMENT_WALL_TEMPLATE = 0
    End Enum

    ''' <summary>
    ''' A permanent basement wall of the 3D model between two slabs: from ZBASE up to ZTOP, THICK
    ''' thick, along a wall segment of a perimeter; built in stage StageActivate and removed in
    ''' StageRemove (−1 never). PT is its outline in plan.
    ''' </summary>
    Public Class BasementWall
        Public TAG As String = ""
        Public NAME As String = "Basement wall"
        Public NodeDefinitionMode As BW_NodeDefinitionMode = BW_NodeDefinitionMode.USE_BASEMENT_WALL_TEMPLATE
        Public WallSegmentTag As String = ""
        Public ZBASE As Double
        Public ZTOP As Double
        Public THICK As Double
        ''' <summary>
        ''' A negative StageActivate keeps the wall out of every stage (see IsActive), and the
        ''' default StageRemove of −1 keeps it active to the last stage once built.
        ''' </summary>
        Public StageActivate As Integer = 0
        Public StageRemove As Integer = -1
        ''' <summary>
        ''' SetDrawingNodes fills this with exactly four points: segment start, segment end, the
        ''' offset end and the offset start. Drawn in that order they close a rectangle. ReadXML
        ''' refills it from the saved file instead.
        ''' </summary>
        Public PT As New List(Of ModMain.Dpoint)
        ''' <summary>
        ''' ListOfDetectedItems overwrites the IsSelected flag of this path on every detection pass.
        ''' </summary>
        Public MyDetect As New MOD_NewDrawingFunctions.DetectionPath

        ''' <summary>Built in stage MyN: from StageActivate on, until StageRemove.</summary>
        Public Function IsActive(ByVal MyN As Integer) As Boolean
            ' The removal stage itself is excluded. For example, StageActivate 2 and StageRemove 5
            ' make stages 2, 3 and 4 active, while stages 1 and 5 are inactive.
            If StageActivate < 0 OrElse MyN < StageActivate Then Return False
            Return StageRemove < 0 OrElse MyN < StageRemove
        End Function

        ''' <summary>Index of the wall perimeter holding the segment WallSegmentTag, −1 if none.</summary>
        Public Function ConnectedWallPerimeterIndex(ByRef P3 As MOD_3D_Project.Project3D_Deep) As Integer
            If P3 Is Nothing OrElse P3.WallPerimeters Is Nothing Then Return -1
            ' Perimeters are searched in list order and tags are compared exactly, so the first
            ' perimeter with a matching segment wins.
            For i As Integer = 0 To P3.WallPerimeters.Count - 1
                Dim WP = P3.WallPerimeters(i)
                If WP.SEGS Is Nothing Then Continue For
                For Each S In WP.SEGS
                    If S.Tag = WallSegmentTag Then Return i
                Next
            Next
            Return -1
        End Function

        ''' <summary>
        ''' The plan outline from the wall segment: its start and end nodes and the same line moved
        ''' THICK to the left of the segment direction (the inside of a counter-clockwise perimeter).
        ''' </summary>
        Public Sub SetDrawingNodes(ByRef P3 As MOD_3D_Project.Project3D_Deep)
            ' Clearing first means an unmatched tag or a zero-length segment leaves an empty
            ' outline rather than the previous one.
            PT.Clear()
            Dim iWP As Integer = ConnectedWallPerimeterIndex(P3)
            If iWP < 0 Then Exit Sub
            For Each S In P3.WallPerimeters(iWP).SEGS
                If S.Tag <> WallSegmentTag Then Continue For
                Dim A As MOD_Draw2DPlan.NODE = S.GetStartVertexDX(P3.NODES, P3.NODES_VAR)
                Dim B As MOD_Draw2DPlan.NODE = S.GetEndVertexDX(P3.NODES, P3.NODES_VAR)
                Dim L As Double = Math.Sqrt((B.X - A.X) ^ 2 + (B.Y - A.Y) ^ 2)
                If L <= 0 Then Exit Sub
                ' (−dy, dx)/L is the unit normal to the left of A→B, scaled by THICK. With A =
                ' (0,0), B = (10,0) and THICK 0.5 this gives nx = 0 and ny = 0.5, so the outline
                ' is (0,0), (10,0), (10,0.5), (0,0.5).
                Dim nx As Double = -(B.Y - A.Y) / L * THICK, ny As Double = (B.X - A.X) / L * THICK
                PT.Add(New ModMain.Dpoint With {.X = A.X, .Y = A.Y})
                PT.Add(New ModMain.Dpoint With {.X = B.X, .Y = B.Y})
                PT.Add(New ModMain.Dpoint With {.X = B.X + nx, .Y = B.Y + ny})
                PT.Add(New ModMain.Dpoint With {.X = A.X + nx, .Y = A.Y + ny})
                ' Only the first segment carrying the tag is used, even if the perimeter holds
                ' more.
                Exit Sub
            Next
        End Sub

        Public Sub WriteToXML(ByRef w As XmlWriter, ByVal ID As Integer)
            w.WriteStartElement("BasementWall")
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("TAG", TAG)
            w.WriteElementString("NAME", NAME)
            w.WriteElementString("NodeDefinitionMode", CInt(NodeDefinitionMode))
            w.WriteElementString("WallSegmentTag", WallSegmentTag)
            w.WriteElementString("ZBASE", CStr(ZBASE))
            w.WriteElementString("ZTOP", CStr(ZTOP))
            w.WriteElementString("THICK", CStr(THICK))
            w.WriteElementString("StageActivate", CStr(StageActivate))
            w.WriteElementString("StageRemove", CStr(StageRemove))
            ' The outline is saved as P children with X and Y attributes, which the "PT" case of
            ' ReadXML reads back in the same order.
            w.WriteStartElement("PT")
            For Each P In PT
                w.WriteStartElement("P")
                w.WriteAttributeString("X", CStr(P.X))
                w.WriteAttributeString("Y", CStr(P.Y))
                w.WriteEndElement()
            Next
            w.WriteEndElement()
            w.WriteEndElement()
        End Sub

        Public Sub ReadXML(ByRef wn As XmlNodeList)
            ' Elements with other names are ignored. A field with no element keeps its current
            ' value, so a new object keeps its defaults.
            For Each xn As XmlNode In wn
                Select Case xn.LocalName
                    Case "TAG" : TAG = xn.InnerText
                    Case "NAME" : NAME = xn.InnerText
                    Case "NodeDefinitionMode" : NodeDefinitionMode = CInt(xn.InnerText)
                    Case "WallSegmentTag" : WallSegmentTag = xn.InnerText
                    Case "ZBASE" : ZBASE = CDbl(xn.InnerText)
                    Case "ZTOP" : ZTOP = CDbl(xn.InnerText)
                    Case "THICK" : THICK = CDbl(xn.InnerText)
                    Case "StageActivate" : StageActivate = CInt(xn.InnerText)
                    Case "StageRemove" : StageRemove = CInt(xn.InnerText)
                    Case "PT"
                        ' Clearing first stops repeated reads from appending. P nodes without an X
                        ' attribute are skipped.
                        PT.Clear()
                        For Each p As XmlNode In xn.ChildNodes
                            If p.Attributes Is Nothing OrElse p.Attributes("X") Is Nothing Then Continue For
                            PT.Add(New ModMain.Dpoint With {.X = CDbl(p.Attributes("X").Value), .Y = CDbl(p.Attributes("Y").Value)})
                        Next
                End Select
            Next
        End Sub

        Public Shared Sub WriteXMLlist(ByRef w As XmlWriter, ByRef L As List(Of BasementWall), ByVal GENNAME As String)
            w.WriteStartElement(GENNAME)
            ' The list element's ID is the literal "list", and each wall gets its list position as
            ' ID. ReadXMLlist ignores these IDs and rebuilds the list in document order.
            w.WriteAttributeString("ID", "list")
            If L IsNot Nothing Then
                For i As Integer = 0 To L.Count - 1
                    L(i).WriteToXML(w, i)
                Next
            End If
            w.WriteEndElement()
        End Sub

        Public Shared Sub ReadXMLlist(ByRef wn As XmlNodeList, ByRef L As List(Of BasementWall))
            If L Is Nothing Then L = New List(Of BasementWall)
            ' Any walls already in L are discarded, and only child elements named BasementWall
            ' produce a wall.
            L.Clear()
            For Each xn As XmlNode In wn
                If xn.LocalName <> "BasementWall" Then Continue For
                Dim B As New BasementWall
                B.ReadXML(xn.ChildNodes)
                L.Add(B)
            Next
        End Sub

        ''' <summary>The walls whose drawn outline holds the screen point (X, Y); marks them selected.</summary>
        Public Shared Function ListOfDetectedItems(ByVal X As Single, ByVal Y As Single, ByRef L As List(Of BasementWall), ByRef SelectedItemChanged As Boolean) As List(Of Integer)
            Dim R As New List(Of Integer)
            If L Is Nothing Then Return R
            For i As Integer = 0 To L.Count - 1
                ' Every wall's selection is replaced, so walls not under the point become
                ' unselected. SelectedItemChanged is only ever set to True here, never reset, so
                ' the caller decides its starting value.
                Dim hit As Boolean = L(i).MyDetect IsNot Nothing AndAlso L(i).MyDetect.IsDetected(X, Y)
                If hit <> L(i).MyDetect.IsSelected Then SelectedItemChanged = True
                L(i).MyDetect.IsSelected = hit
                If hit Then R.Add(i)
            Next
            Return R
        End Function

        ''' <summary>"index: name" of each listed wall, in the order of Indexes.</summary>
        Public Shared Function ReturnListOfItems(ByRef L As List(Of BasementWall), ByRef Indexes As List(Of Integer)) As List(Of String)
            Dim R As New List(Of String)
            If L Is Nothing OrElse Indexes Is Nothing Then Return R
            For Each i In Indexes
                ' Indexes outside the list are skipped without notice, and a repeated index is
                ' listed again.
                If i >= 0 AndAlso i < L.Count Then R.Add(i & ": " & L(i).NAME)
            Next
            Return R
        End Function
    End Class

End Module
