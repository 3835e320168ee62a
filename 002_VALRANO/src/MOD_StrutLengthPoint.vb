Module MOD_StrutLengthPoint
    Public Class StrutLengthPoint
    End Class
End Module
