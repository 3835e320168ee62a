''' <summary>
''' Graphs of the topographic measurement sets on the project plan: one graph per connector of
''' TopoPointConnectorDS, kept at the same index as its connector.
''' </summary>
Module MOD_TopoPointReportGen

    Public Class TopoPointReportGenerator

        ''' <summary>
        ''' Builds (Show) or removes (not Show) the graph of connector ConnectorIndex. A shown graph is
        ''' titled with the set and group tags and placed at (X, Y) in model units.
        ''' </summary>
        Public Shared Sub RegenerateGraphFromMatchTopoConnector(ByRef TC As MOD_TopoPointConnector.TopoPointConnectorDS, ByVal ConnectorIndex As Integer, ByVal Show As Boolean, ByVal DisplayDate As Date, ByVal Progress As Object, ByRef S As Saite, ByVal X As Double, ByVal Y As Double)
            If TC Is Nothing OrElse ConnectorIndex < 0 OrElse ConnectorIndex >= TC.TopoContain.Items.Count Then Exit Sub
            If Not Show Then
                If ConnectorIndex < TC.MyGraphs.Count Then TC.MyGraphs.RemoveAt(ConnectorIndex)
                If TC.MyGraphs.Count = 0 Then MOD_TopoPointConnector.TopoPointConnectorDS.ShowResult.Clear()
                Exit Sub
            End If
            Do While TC.MyGraphs.Count <= ConnectorIndex
                TC.MyGraphs.Add(New GraphContainer)
            Loop
            Dim It As TopoPointConnectorItem = TC.TopoContain.Items(ConnectorIndex)
            Dim G As GraphContainer = TC.MyGraphs(ConnectorIndex)
            G.Title = It.TAG_GROUP & " / " & It.TAG_SET & " " & DisplayDate.ToShortDateString
            If S IsNot Nothing Then
                For Each T In S.TopoDetection
                    If T.TAG_SET = It.TAG_SET AndAlso T.TAG_GROUP = It.TAG_GROUP AndAlso Not String.IsNullOrEmpty(T.QuickName) Then G.Title = T.QuickName & " " & DisplayDate.ToShortDateString
                Next
            End If
            G.x = X
            G.y = Y
            G.PositionType = MODgraphs.EnumGraphPosition.xposres
            G.DimensionType = MODgraphs.EnumGraphDimension.pixel
            G.xAxisIsDate = True
            G.IsVisible = True
            If Not MOD_TopoPointConnector.TopoPointConnectorDS.ShowResult.Contains(ConnectorIndex) Then MOD_TopoPointConnector.TopoPointConnectorDS.ShowResult.Add(ConnectorIndex)
        End Sub

        ''' <summary>Draws the visible topographic graphs on the plan.</summary>
        Public Shared Sub DrawTopoGraphContainersOnProjectPlan(ByRef g As Graphics, ByRef L As List(Of GraphContainer), ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MyG As MODgraphs.GraphSetting, ByVal Xo As Integer, ByVal Yo As Integer)
            If L Is Nothing Then Exit Sub
            For Each C In L
                MOD_InclinoViewer.DrawGraphContainer(g, C, MyG, Xo, Yo, Nothing, Nothing, False)
            Next
        End Sub
    End Class

End Module
