''' <summary>
''' Imposed head H at one node, used in the flow restraint lists.
''' </summary>
Public Class HeadRestrain
    Public H As Double
    Public NodeId As Integer
    Public Sub New(ByRef Nodeid, ByRef H)
        Me.H = H
        Me.NodeId = Nodeid
    End Sub
End Class
