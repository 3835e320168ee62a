''' <summary>
''' Value dudisp imposed on degree of freedom ndof of node nodeid.
''' </summary>
Public Class ImposedDisplacement
    Public nodeid As Integer
    Public ndof As Integer
    Public dudisp As Double
    Public Sub New(ByVal nodeid As Integer, ByVal ndof As Integer, ByVal dudisp As Double)
        Me.nodeid = nodeid
        Me.ndof = ndof
        Me.dudisp = dudisp
    End Sub
End Class
