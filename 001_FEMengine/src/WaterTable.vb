''' <summary>
''' A water table given as a polyline of points x, y in increasing x. A repeated x is a vertical
''' step. Left of the first point and right of the last the table stays level.
''' </summary>
Public Class WaterTable
    Public x As New List(Of Double)
    Public y As New List(Of Double)

    Public Sub New()
    End Sub

    Public Sub New(ByVal x As List(Of Double), ByVal y As List(Of Double))
        Me.x = New List(Of Double)(x)
        Me.y = New List(Of Double)(y)
    End Sub

    ''' <summary>
    ''' Level of the water table at xp. On a vertical step the level is yp held within the step,
    ''' so a point on the step lies on the table.
    ''' </summary>
    Public Function getYwater(ByVal xp As Double, ByVal yp As Double) As Double
        If x.Count = 0 Then Return Double.NegativeInfinity
        If xp <= x(0) Then
            If xp = x(0) Then Return stepLevel(0, xp, yp)
            Return y(0)
        End If
        If xp >= x(x.Count - 1) Then
            If xp = x(x.Count - 1) Then Return stepLevel(x.Count - 1, xp, yp)
            Return y(y.Count - 1)
        End If
        For i = 0 To x.Count - 2
            If xp = x(i) Then Return stepLevel(i, xp, yp)
            If xp > x(i) AndAlso xp < x(i + 1) Then
                Return y(i) + (y(i + 1) - y(i)) * (xp - x(i)) / (x(i + 1) - x(i))
            End If
        Next
        Return y(y.Count - 1)
    End Function

    ''' <summary>
    ''' Range of the levels of all the points at the abscissa of point i; yp is held within it.
    ''' </summary>
    Private Function stepLevel(ByVal i As Integer, ByVal xp As Double, ByVal yp As Double) As Double
        Dim ymin As Double = y(i)
        Dim ymax As Double = y(i)
        For j = 0 To x.Count - 1
            If x(j) = xp Then
                ymin = Math.Min(ymin, y(j))
                ymax = Math.Max(ymax, y(j))
            End If
        Next
        Return Math.Max(ymin, Math.Min(ymax, yp))
    End Function

    ''' <summary>
    ''' True where the point lies on or below the water table.
    ''' </summary>
    Public Function below(ByVal xp As Double, ByVal yp As Double) As Boolean
        If x.Count = 0 Then Return False
        Return yp <= getYwater(xp, yp)
    End Function

    Public Function copyme() As WaterTable
        Return New WaterTable(x, y)
    End Function
End Class
