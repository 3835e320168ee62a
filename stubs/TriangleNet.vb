' Stand-in for TriangleNet (Triangle.NET): only the geometry points Point and Vertex that the program uses.
Namespace TriangleNet.Geometry

    Public Class Point
        Public Property ID As Integer
        Public Property X As Double
        Public Property Y As Double

        Public Sub New()
        End Sub

        Public Sub New(x As Double, y As Double)
            Me.X = x
            Me.Y = y
        End Sub
    End Class

    Public Class Vertex
        Inherits Point

        Public Sub New()
        End Sub

        Public Sub New(x As Double, y As Double)
            MyBase.New(x, y)
        End Sub
    End Class

End Namespace
