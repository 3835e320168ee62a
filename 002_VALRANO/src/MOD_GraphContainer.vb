Module MOD_GraphContainer

    ''' <summary>
    ''' A small graph placed on the project plan (topographic, sensor or inclinometer results). X, Y
    ''' give its place, read as PositionType says (0 model units, 1 pixels, 2 percent of the view);
    ''' MyDetectPath is its outline on the screen from the last drawing, used to find it under the
    ''' mouse.
    ''' </summary>
    Public Class GraphContainer
        Public Title As String = ""
        Public x As Double
        Public y As Double
        Public IsVisible As Boolean = True
        Public PositionType As Integer = MODgraphs.EnumGraphPosition.xposres
        Public DimensionType As Integer = MODgraphs.EnumGraphDimension.pixel
        Public xAxisIsDate As Boolean
        Public MyDetectPath As New MOD_NewDrawingFunctions.DetectionPath

        ''' <summary>
        ''' Indices of the visible graphs whose outline holds the screen point (X, Y), in list order.
        ''' With FirstOnly, the search stops at the first one found.
        ''' </summary>
        Public Shared Function GraphsContainerDetectionPathStatus(ByVal X As Single, ByVal Y As Single, ByVal Graphs As IList(Of GraphContainer), ByVal FirstOnly As Boolean) As List(Of Integer)
            Dim Found As New List(Of Integer)
            If Graphs Is Nothing Then Return Found
            For i As Integer = 0 To Graphs.Count - 1
                Dim G As GraphContainer = Graphs(i)
                If G Is Nothing OrElse Not G.IsVisible OrElse G.MyDetectPath Is Nothing Then Continue For
                If G.MyDetectPath.IsDetected(X, Y) Then
                    Found.Add(i)
                    If FirstOnly Then Exit For
                End If
            Next
            Return Found
        End Function
    End Class

End Module
