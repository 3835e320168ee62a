Module MOD_Compaction_Pressures
    Public Class RollerLoad
    End Class
End Module
