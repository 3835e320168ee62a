Module MOD_Spectrum
    Public Class Spectrum
    End Class
End Module
