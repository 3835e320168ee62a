Public Class DxLinkWrapperClass
End Class
