''' <summary>A named point (x, y, z) of plan and 3D geometry: alignments, utility lines, tunnel paths.</summary>
Public Class sNodeCl
    Public x As Double
    Public y As Double
    Public z As Double
    Public name As String

    Public Function clone() As sNodeCl
        Return DirectCast(MemberwiseClone(), sNodeCl)
    End Function
End Class

''' <summary>A polygon of a legacy wall element (held, not yet read by the code).</summary>
Public Class sPolygonCl
End Class
