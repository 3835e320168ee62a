Public Class SteelConnection
End Class
Public Class SteelConnectionCalculator
End Class
