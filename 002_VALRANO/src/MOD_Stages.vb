''' <summary>Stage helpers shared by the 3D project and the calculation: surface copies and the net-water choice.</summary>
Module MOD_Stages

    ''' <summary>Makes B an independent copy of the surface points A (Nothing stays Nothing).</summary>
    Public Sub Copy_Surface(ByRef A() As Dpoint, ByRef B() As Dpoint)
        If A Is Nothing Then
            B = Nothing
            Exit Sub
        End If
        ReDim B(A.GetUpperBound(0))
        For i As Integer = 0 To A.GetUpperBound(0)
            B(i) = A(i)
        Next
    End Sub

    ''' <summary>
    ''' True when the stage uses the net water force method and the code case does not switch it off
    ''' (SoilCodeCase.DoNotUseNetWaterMethod).
    ''' </summary>
    Public Function UseNetWaterMethod(ByRef ST As MOD_StageClass.Stage, ByRef C As MOD_SoilCodes.SoilCodeCase) As Boolean
        If ST Is Nothing Then Return False
        Return ST.UseNetWaterForceMethod AndAlso Not C.DoNotUseNetWaterMethod
    End Function

End Module
