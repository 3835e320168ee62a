''' <summary>
''' Plan symbols of topographic measurement sets: each set (TAG_SET) of a group (TAG_GROUP) has a
''' detection path on the plan.
''' </summary>
Module MOD_TopoMonitoringDrawing

    Public Class TopoMeasurementSetDetectionPath
        Public TAG_SET As String
        Public TAG_GROUP As String
        Public QuickName As String
        Public DetectPath As New MOD_TiltMeter.CheckableDetectionPath

        Public Shared Function DetectedList(ByVal X As Single, ByVal Y As Single, ByRef L As List(Of TopoMeasurementSetDetectionPath)) As List(Of Integer)
            Dim R As New List(Of Integer)
            If L Is Nothing Then Return R
            For i = 0 To L.Count - 1
                If L(i).DetectPath IsNot Nothing AndAlso L(i).DetectPath.IsDetected(X, Y) Then R.Add(i)
            Next
            Return R
        End Function
    End Class

End Module
