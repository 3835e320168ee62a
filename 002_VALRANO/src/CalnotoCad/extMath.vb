' Clips a polygon given as parallel x and y arrays by a straight line, and tests whether a point
' lies inside such a polygon. Both build a closed sPolylineType from the arrays and hand the
' geometry to it. Only the shorter array's length is used, so extra entries in the longer array
' are ignored.
Namespace CalnotoCad
Module extMath
    ''' <summary>
    ''' Returns a two-item list, the x array then the y array, for the first split piece whose
    ''' vertex average lies on side -1 of the directed line from (x1, y1) to (x2, y2), as WhichSide
    ''' judges it. If no piece qualifies, it returns Nothing.
    ''' </summary>
    Function calcCroppedPolygon(ByRef xp() As Double, ByRef yp() As Double, x1 As Double, y1 As Double, x2 As Double, y2 As Double) As List(Of Double())
        Dim pl1 As New calnotoCad.sPolylineType
        Dim maxIndex = Math.Min(xp.Length - 1, yp.Length - 1)
        For i = 0 To maxIndex
            pl1.addVertex(New calnotoCad.sVertexType(xp(i), yp(i)))
        Next
        pl1.closed = True

        Dim line As New calnotoCad.slineType
        line.setFromPoints(New calnotoCad.sVertexType(x1, y1), New calnotoCad.sVertexType(x2, y2))

        Dim splits As New List(Of calnotoCad.sPolylineType)
        splits = pl1.splitByLine(line)

        For Each spl In splits
            Dim av = spl.calcVertexAverage
            Dim ws = WhichSide(av.x, av.y, x1, y1, x2, y2)
            If ws = -1 Then
                Dim num = spl.vertex.Count
                Dim retX(num - 1) As Double
                Dim retY(num - 1) As Double
                For i = 0 To num - 1
                    retX(i) = spl.vertex(i).x
                    retY(i) = spl.vertex(i).y
                Next
                Dim doubleOut As New List(Of Double())
                doubleOut.Add(retX)
                doubleOut.Add(retY)
                Return doubleOut
            End If
        Next

        Return Nothing
    End Function


    Function checkPointInPolygon(ByRef xp() As Double, ByRef yp() As Double, x As Double, y As Double) As Boolean
        Dim pl1 As New calnotoCad.sPolylineType
        Dim maxIndex = Math.Min(xp.Length - 1, yp.Length - 1)
        For i = 0 To maxIndex
            pl1.addVertex(New calnotoCad.sVertexType(xp(i), yp(i)))
        Next
        pl1.closed = True

        Return pl1.containsVertex(New calnotoCad.sVertexType(x, y))


    End Function

    ''' <summary>
    ''' Computes the sign of the 2D cross product of (p2 - p1) and (p - p1), then flips it. For the
    ''' line (0,0)-(1,0) and the point (0,1), val is 1, so the result is -1. With y up, points left
    ''' of the direction p1 to p2 give -1, points on the line give 0 and points to the right give 1.
    ''' </summary>
    Friend Function WhichSide(xp As Double, yp As Double, x1 As Double, y1 As Double, x2 As Double, y2 As Double) As Integer
        Dim val As Double = (yp - y1) * (x2 - x1) - (y2 - y1) * (xp - x1)

        If val > 0 Then
            WhichSide = -1
        ElseIf val = 0.0 Then
            WhichSide = 0
        Else
            WhichSide = 1
        End If

    End Function
End Module
End Namespace
