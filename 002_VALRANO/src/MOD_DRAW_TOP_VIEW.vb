Module MOD_DRAW_TOP_VIEW
    Public Class DrawTopViewDeepEX
    End Class
End Module
