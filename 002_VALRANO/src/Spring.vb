''' <summary>
''' A spring support section of the project (support type 5): the wizard lists the sections by
''' Name; the CAD layer keeps a reference to the array.
''' </summary>
Public Class Spring
    Public Name As String = "Spring"
End Class

Partial Module ModMain
    ''' <summary>The spring support sections of the project (empty until one is defined).</summary>
    Public Springs() As Spring = New Spring(-1) {}
End Module
