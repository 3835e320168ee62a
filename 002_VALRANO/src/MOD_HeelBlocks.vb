Module MOD_HeelBlocks
    Public Class HeelBlock
    End Class
End Module
