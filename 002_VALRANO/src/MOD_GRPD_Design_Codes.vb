''' <summary>
''' Design of concrete sections reinforced with GFRP bars (AASHTO GFRP guide specification).
''' </summary>
Module MOD_GRPD_Design_Codes
    Public Class GFRP_DesignCode
    End Class
End Module
