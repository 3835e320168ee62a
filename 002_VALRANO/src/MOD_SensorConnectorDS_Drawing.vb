''' <summary>
''' Drawing of the sensor graphs on the project plan: each connector's graph shows the first
''' processed channel (or the first read channel) of its sensor against the reading dates.
''' </summary>
Module MOD_SensorConnectorDS_Drawing

    Public Class SensorConnectorDS_Drawing

        ''' <summary>Sets the graph of connector C from its sensor on site S: title and dates on the x axis.</summary>
        Public Shared Sub GenerateGraphCurves(ByRef C As SensorConnector2D_Simple, ByRef S As Saite)
            If C Is Nothing OrElse S Is Nothing Then Exit Sub
            Dim Sn As MOD_TiltMeter.SensorCollection = MOD_TiltMeter.SensorCollection.SelectSensorByTag(C.SensorTag, S.Sensors)
            If Sn Is Nothing Then Exit Sub
            C.MyGraph.Title = Sn.Name
            C.MyGraph.xAxisIsDate = True
        End Sub

        ''' <summary>The values (days from the first reading, value) of a sensor's first channel.</summary>
        Public Shared Sub SensorCurve(ByRef Sn As MOD_TiltMeter.SensorCollection, ByRef Xv As List(Of Double), ByRef Yv As List(Of Double))
            Xv = New List(Of Double) : Yv = New List(Of Double)
            If Sn Is Nothing OrElse Sn.Readings.Count = 0 Then Exit Sub
            Dim D0 As Date = Sn.Readings(0).DATE_READ
            For i = 0 To Sn.Readings.Count - 1
                Dim V As Double
                If Sn.ProcessedData.Count > 0 AndAlso i < Sn.ProcessedData(0).val.Count Then
                    V = Sn.ProcessedData(0).val(i)
                ElseIf Sn.Readings(i).READ.Count > 0 Then
                    V = Sn.Readings(i).READ(0).VALUE
                Else
                    Continue For
                End If
                Xv.Add((Sn.Readings(i).DATE_READ - D0).TotalDays)
                Yv.Add(V)
            Next
        End Sub

        ''' <summary>Draws every connector's graph on the plan.</summary>
        Public Shared Sub DrawSensorContainersOnProjectPlan(ByRef g As Graphics, ByRef SC As MOD_SensorConnectorDS.SensorConnectorDS, ByRef MyG As MODgraphs.GraphSetting, ByVal Xo As Integer, ByVal Yo As Integer)
            If SC Is Nothing Then Exit Sub
            For Each C In SC.Connectors
                Dim Xv As List(Of Double) = Nothing, Yv As List(Of Double) = Nothing
                If MOD_InclinoViewer.MySite IsNot Nothing Then
                    SensorCurve(MOD_TiltMeter.SensorCollection.SelectSensorByTag(C.SensorTag, MOD_InclinoViewer.MySite.Sensors), Xv, Yv)
                End If
                MOD_InclinoViewer.DrawGraphContainer(g, C.MyGraph, MyG, Xo, Yo, Xv, Yv, False)
            Next
        End Sub
    End Class

End Module
