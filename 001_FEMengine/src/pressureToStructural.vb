''' <summary>
''' One entry of a stage's PressureToStructuralentries: node nodei, its position in element eleid,
''' and direction dir.
''' </summary>
Public Class pressureToStructural
    Public nodei As Integer
    Public NodeinElement As Integer
    Public eleid As Integer
    Public dir As Integer
    Public Sub New(ByVal nodei, ByVal NodeinElement, ByVal eleid, ByVal dir)
        Me.nodei = nodei
        Me.NodeinElement = NodeinElement
        Me.eleid = eleid
        Me.dir = dir

    End Sub
End Class
