''' <summary>
''' Colours of a contour map: values from MinValue (MinColor) to MaxValue (MaxColor) in steps of
''' ValueStep, contour lines and the outline.
''' </summary>
Public Class ColorGradient
    Public MinColor As Color = Color.Blue
    Public MaxColor As Color = Color.Red
    Public ContourColor As Color = Color.Gray
    Public PerimeterColor As Color = Color.Black
    Public ValueStep As Double = 1
    Public MinValue As Double = 0
    Public MaxValue As Double = 1

    ''' <summary>The colour of a value: linear between MinColor and MaxColor (alpha too), clamped at the ends.</summary>
    Public Function GetColor(ByVal value As Double) As Color
        Dim f As Double = 0
        If MaxValue > MinValue Then f = Math.Max(0, Math.Min(1, (value - MinValue) / (MaxValue - MinValue)))
        Return Color.FromArgb(CInt(MinColor.A + (CInt(MaxColor.A) - MinColor.A) * f),
                              CInt(MinColor.R + (CInt(MaxColor.R) - MinColor.R) * f),
                              CInt(MinColor.G + (CInt(MaxColor.G) - MinColor.G) * f),
                              CInt(MinColor.B + (CInt(MaxColor.B) - MinColor.B) * f))
    End Function
End Class

''' <summary>A dimension of a section sketch: from (x1, y1) to (x2, y2), with its text.</summary>
Public Class CadDimension
    Public x1 As Double
    Public y1 As Double
    Public x2 As Double
    Public y2 As Double
    Public text As String

    Public Sub New()
    End Sub
    Public Sub New(ByVal _x1 As Double, ByVal _y1 As Double, ByVal _x2 As Double, ByVal _y2 As Double, ByVal _text As String)
        x1 = _x1 : y1 = _y1 : x2 = _x2 : y2 = _y2 : text = _text
    End Sub
End Class

''' <summary>A polyline the user drew in a tunnel section: a name and its segments.</summary>
Friend Class UserPolyline
    Public name As String
    Public pointlist As New List(Of userSegment)

    Public Sub New()
    End Sub
    Public Sub New(ByVal _name As String)
        name = _name
    End Sub
End Class
