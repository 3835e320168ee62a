''' <summary>
''' Monitoring sensors (tilt meters, load cells, piezometers, strain gauges): a sensor collection
''' holds the dated readings of its channels and the processed results per channel.
''' </summary>
Module MOD_TiltMeter

    Public Enum ENUM_GENERAL_TYPE
        TILT_METER = 0
        LOAD_CELL = 1
        PorePressure = 2
        STRAIN_GAUGE = 3
    End Enum

    ''' <summary>The value of one channel in a reading and its change from the initial reading.</summary>
    Public Class ChannelReading
        Public VALUE As Double
        Public DELTA As Double
    End Class

    ''' <summary>A dated reading of all channels.</summary>
    Public Class SensorReading
        Public DATE_READ As Date
        Public READ As New List(Of ChannelReading)
    End Class

    ''' <summary>A processed result of a channel (for example pressure from a frequency), one value per reading.</summary>
    Public Class ProcessedChannel
        Public ChannelIndex As Integer
        Public Name As String
        Public val As New List(Of Double)
    End Class

    ''' <summary>A detection path that can also be checked (toggled on the plan).</summary>
    Public Class CheckableDetectionPath
        Inherits DetectionPath
        Public IsChecked As Boolean
    End Class

    Public Class SensorCollection
        Public Name As String
        Public TAG As String
        Public GeneralType As ENUM_GENERAL_TYPE
        Public X As Double
        Public Y As Double
        Public Z As Double
        Public Readings As New List(Of SensorReading)
        Public ProcessedData As New List(Of ProcessedChannel)
        Public DetectPath As New CheckableDetectionPath

        ''' <summary>The index of the last reading taken on or before MyDate (readings in date order); -1 if none.</summary>
        Public Function ReturnReadingIndexOnDate(ByVal MyDate As Date) As Integer
            Dim iAt As Integer = -1
            For i = 0 To Readings.Count - 1
                If Readings(i).DATE_READ <= MyDate Then iAt = i Else Exit For
            Next
            Return iAt
        End Function
        ''' <summary>The index in ProcessedData of the result of channel ChannelIndex; -1 if none.</summary>
        Public Function ReturnProcessedResultChannelIndex(ByVal ChannelIndex As Integer) As Integer
            For i = 0 To ProcessedData.Count - 1
                If ProcessedData(i).ChannelIndex = ChannelIndex Then Return i
            Next
            Return -1
        End Function
        ''' <summary>
        ''' Enters a reading of channel 0 of sensor TAG of the site on MyDate (the sensor, of kind T, made when the site has
        ''' none of that tag); a reading of the same date is replaced, and the readings stay in date order.
        ''' </summary>
        Public Shared Sub AddReading(ByRef L As List(Of SensorCollection), ByVal TAG As String, ByVal T As ENUM_GENERAL_TYPE, ByVal MyDate As Date, ByVal Value As Double)
            Dim S As SensorCollection = SelectSensorByTag(TAG, L)
            If S Is Nothing Then
                S = New SensorCollection With {.Name = TAG, .TAG = TAG, .GeneralType = T}
                L.Add(S)
            End If
            S.Readings.RemoveAll(Function(q) q.DATE_READ = MyDate)
            Dim R As New SensorReading With {.DATE_READ = MyDate}
            R.READ.Add(New ChannelReading With {.VALUE = Value})
            S.Readings.Add(R)
            S.Readings.Sort(Function(a, b) a.DATE_READ.CompareTo(b.DATE_READ))
        End Sub
        Public Shared Function SelectSensorByTag(ByVal TAG As String, ByRef L As List(Of SensorCollection)) As SensorCollection
            If L Is Nothing Then Return Nothing
            For Each s In L
                If s.TAG = TAG Then Return s
            Next
            Return Nothing
        End Function
        ''' <summary>Indexes of the sensors whose plan symbol lies under (X, Y).</summary>
        Public Shared Function DetectedList(ByVal X As Single, ByVal Y As Single, ByRef L As List(Of SensorCollection)) As List(Of Integer)
            Dim R As New List(Of Integer)
            If L Is Nothing Then Return R
            For i = 0 To L.Count - 1
                If L(i).DetectPath IsNot Nothing AndAlso L(i).DetectPath.IsDetected(X, Y) Then R.Add(i)
            Next
            Return R
        End Function
    End Class

End Module
