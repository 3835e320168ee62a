''' <summary>
''' Graphs of sensor readings on the project plan: one connector per sensor shown, holding the
''' sensor tag and its graph container.
''' </summary>
Module MOD_SensorConnectorDS

    Public Class SensorConnectorDS
        Public Connectors As New List(Of SensorConnector2D_Simple)

        ''' <summary>Indexes of the connectors whose graph lies under (X, Y); only the first when FirstOnly.</summary>
        Public Function SensorConnectGraphContainedPathStatus(ByVal X As Single, ByVal Y As Single, ByVal FirstOnly As Boolean) As List(Of Integer)
            Dim G As New List(Of GraphContainer)
            For Each c In Connectors
                G.Add(c.MyGraph)
            Next
            Return GraphContainer.GraphsContainerDetectionPathStatus(X, Y, G, FirstOnly)
        End Function
        Public Function ReturnConnectorForMatchingSensor(ByRef S As MOD_TiltMeter.SensorCollection) As SensorConnector2D_Simple
            For Each c In Connectors
                If c.SensorTag = S.TAG Then Return c
            Next
            Return Nothing
        End Function
        ''' <summary>The index of the connector of sensor S; when there is none and AddIfMissing, a new connector with its graph at (X, Y) is added.</summary>
        Public Function ReturnConnectorIndexOrAddForMatchingSensor(ByRef S As MOD_TiltMeter.SensorCollection, ByVal AddIfMissing As Boolean, ByVal X As Double, ByVal Y As Double) As Integer
            For i = 0 To Connectors.Count - 1
                If Connectors(i).SensorTag = S.TAG Then Return i
            Next
            If Not AddIfMissing Then Return -1
            Dim c As New SensorConnector2D_Simple
            c.SensorTag = S.TAG
            c.MyGraph.Title = S.Name
            c.MyGraph.x = X
            c.MyGraph.y = Y
            Connectors.Add(c)
            Return Connectors.Count - 1
        End Function
    End Class

End Module

''' <summary>A sensor shown as a graph on the plan.</summary>
Friend Class SensorConnector2D_Simple
    Public SensorTag As String = ""
    Public MyGraph As New GraphContainer
End Class
