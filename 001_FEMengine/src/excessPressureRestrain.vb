''' <summary>
''' Restraint record for one node, with dp starting at 0.0.
''' </summary>
Public Class excessPressureRestrain
    Public dp As Double = 0.0
    Public NodeId As Integer
    Public Sub New(ByRef Nodeid)
        Me.NodeId = Nodeid
    End Sub
End Class
