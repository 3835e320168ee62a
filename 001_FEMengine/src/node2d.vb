''' <summary>
''' 2D node with coordinates and one restraint flag per DOF. mapDofs numbers its DOFs from a running
''' counter: with AllDofs=4 and 2 DOFs, initialDof becomes 5 and AllDofs becomes 6.
''' </summary>
Public Class node2d
    Public nodeId As Integer
    Public x As Double
    Public y As Double
    Public numDof As Integer
    Public initialDof As Integer
    Public Restrains As Boolean() '0=ends 1=starts
    Public Sub New(ByVal nodeid, ByVal x, ByVal y, ByVal NumDof)
        Me.x = x
        Me.y = y
        Me.numDof = NumDof
        Me.nodeId = nodeid
        Me.Restrains = New Boolean(NumDof - 1) {}
    End Sub
    Public Sub mapDofs(ByRef AllDofs)
        Me.initialDof = AllDofs + 1
        AllDofs = AllDofs + Me.numDof
    End Sub
End Class
