''' <summary>
''' Stress components for one element, each an array of three values. The constructor replaces the
''' preallocated arrays with the caller's arrays and takes Sxy before Szz.
''' </summary>
Public Class StressState
    Public eleid As Integer
    Public Sxx() As Double = New Double(2) {}
    Public Syy() As Double = New Double(2) {}
    Public Szz() As Double = New Double(2) {}
    Public Sxy() As Double = New Double(2) {}
    Public Sub New(ByVal eleid As Integer, ByVal Sxx() As Double, ByVal Syy() As Double, ByVal Sxy() As Double, ByVal Szz() As Double)
        Me.eleid = eleid
        Me.Sxx = Sxx
        Me.Syy = Syy
        Me.Szz = Szz
        Me.Sxy = Sxy
    End Sub

End Class
