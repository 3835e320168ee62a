Partial Module MOD_BuildingDamageCalculator

    ''' <summary>Waits Seconds while the windows keep handling their messages.</summary>
    Public Sub wait(ByVal Seconds As Double)
        Dim SW As Stopwatch = Stopwatch.StartNew()
        Do While SW.Elapsed.TotalSeconds < Seconds
            Application.DoEvents()
            Threading.Thread.Sleep(Math.Max(1, Math.Min(10, CInt((Seconds - SW.Elapsed.TotalSeconds) * 1000))))
        Loop
    End Sub

End Module
