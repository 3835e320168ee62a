''' <summary>
''' A monitoring site: its inclinometers, sensors and topographic measurement sets, with the plan
''' symbols used to find them under the mouse.
''' </summary>
Friend Class Saite
    Public Name As String
    Public Inclinometers As New List(Of Inclino)
    Public Sensors As New List(Of MOD_TiltMeter.SensorCollection)
    Public TopoDetection As New List(Of MOD_TopoMonitoringDrawing.TopoMeasurementSetDetectionPath)

    ''' <summary>Indexes of the inclinometers whose plan symbol lies under (X, Y).</summary>
    Public Function DetectedInclinometerList(ByVal X As Single, ByVal Y As Single) As List(Of Integer)
        Dim R As New List(Of Integer)
        For i = 0 To Inclinometers.Count - 1
            If Inclinometers(i).DetectPath IsNot Nothing AndAlso Inclinometers(i).DetectPath.IsDetected(X, Y) Then R.Add(i)
        Next
        Return R
    End Function
End Class

''' <summary>An inclinometer: name, tag, plan position, top elevation and its dated readings (displacement against depth).</summary>
Friend Class Inclino
    Public Name As String
    Public TAG As String
    Public X As Double
    Public Y As Double
    Public TopEL As Double
    Public ReadDates As New List(Of Date)
    Public Depth As New List(Of Double)
    ''' <summary>Displacements: one list per reading, parallel to Depth.</summary>
    Public Disp As New List(Of List(Of Double))
    Public DetectPath As New MOD_TiltMeter.CheckableDetectionPath

    ''' <summary>Index of the last reading on or before MyDate; -1 if none.</summary>
    Public Function ReturnReadingIndexOnDate(ByVal MyDate As Date) As Integer
        Dim iAt As Integer = -1
        For i = 0 To ReadDates.Count - 1
            If ReadDates(i) <= MyDate Then iAt = i Else Exit For
        Next
        Return iAt
    End Function
End Class

''' <summary>Which monitoring items the plan shows.</summary>
Friend Class SensorFilterOptions
    Public ShowInclinometers As Boolean = True
    Public ShowSensors As Boolean = True
    Public ShowTopo As Boolean = True
    Public DisplayDate As Date = Date.Today
End Class
