Module MOD_Spectrum

    ''' <summary>A seismic response spectrum of the RC solver (MySpectrum, DesignSpectrum); no members are read yet.</summary>
    Public Class Spectrum
    End Class

End Module
