' Every test of the assembly runs under a watch (DialogWatch): a window or message box still open
' three minutes after its test began is closed and the test fails, so that no test waits for ever.
<Assembly: DialogWatch>

Public Class DialogWatch
    Inherits Xunit.Sdk.BeforeAfterTestAttribute

    Private Shared Started As Date = Date.MaxValue, Closed As Boolean, Watcher As Threading.Thread

    Public Overrides Sub Before(ByVal M As Reflection.MethodInfo)
        Closed = False
        Started = Now
        If Watcher IsNot Nothing Then Exit Sub
        Watcher = New Threading.Thread(AddressOf Watch) With {.IsBackground = True}
        Watcher.Start()
    End Sub

    Public Overrides Sub After(ByVal M As Reflection.MethodInfo)
        Started = Date.MaxValue
        If Closed Then Throw New TimeoutException("a window or message box was still open " & Limit.TotalMinutes & " min after the test began")
    End Sub

    Private Shared ReadOnly Limit As TimeSpan = TimeSpan.FromMinutes(3)

    Private Shared Sub Watch()
        Do
            Threading.Thread.Sleep(5000)
            If Started = Date.MaxValue OrElse Now - Started < Limit Then Continue Do
            Try
                For Each F As Form In Application.OpenForms.Cast(Of Form).ToArray()
                    If Not F.IsHandleCreated Then Continue For
                    Closed = True
                    F.BeginInvoke(New MethodInvoker(AddressOf F.Close))
                Next
            Catch ex As Exception ' the list changed or a form went while it was read: read it again
            End Try
        Loop
    End Sub

End Class
