Module MOD_SheetSlurryClass
    Public Class SheetSlurry
    End Class
End Module
