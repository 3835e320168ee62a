''' <summary>
''' The soil layers of a boring (top elevation and soil of each layer). The working constructor
''' opens the form modally; GetVals is True when the user accepted the changes.
''' </summary>
Public Class LayerData
    Inherits Form
    Public GetVals As Boolean = False

    Public Sub New(ByVal boringIndex As Integer, ByVal dsIndex As Integer, ByVal updateOrdering As Boolean, ByVal showNow As Boolean)
        Throw New NotImplementedException
    End Sub
End Class
