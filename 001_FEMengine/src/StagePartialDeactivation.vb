''' <summary>
''' Element id with a deactivation amount held in deactivationper, applied during a stage.
''' </summary>
Public Class StagePartialDeactivation
    Public eleid As Integer
    Public deactivationper As Double
    Public Sub New(ByVal eleid As Integer, ByVal deactivationper As Double)
        Me.eleid = eleid
        Me.deactivationper = deactivationper
    End Sub
End Class
