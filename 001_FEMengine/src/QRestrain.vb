''' <summary>
''' Imposed flow Q at one node, used in the flow restraint lists.
''' </summary>
Public Class QRestrain
    Public Q As Double
    Public NodeId As Integer
    Public Sub New(ByRef Nodeid, ByRef Q)
        Me.Q = Q
        Me.NodeId = Nodeid
    End Sub
End Class
