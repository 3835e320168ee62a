''' <summary>
''' Empty class with only a parameterless constructor and no state.
''' </summary>
Public Class nodeRestrain
    Public Sub New()

    End Sub

End Class
