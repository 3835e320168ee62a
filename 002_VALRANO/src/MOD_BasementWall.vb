Module MOD_BasementWall
    Public Class BasementWall
    End Class
End Module
