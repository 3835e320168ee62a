Module MOD_SheetSlurryClass

    ''' <summary>A sheet pile in slurry wall section, as the warnings declare it; no members are read yet.</summary>
    Public Class SheetSlurry
    End Class

End Module
