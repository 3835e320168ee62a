''' <summary>
''' MOD_Statistics: mean, standard deviation and normal-distribution percentiles of soil test
''' values (used to turn averaged soil parameters into characteristic values).
''' </summary>
Module MOD_Statistics

    ''' <summary>Mean of the values of A (0 when there are none).</summary>
    Public Function GetAverage(ByRef A() As Double) As Double
        If A Is Nothing OrElse A.Length = 0 Then Return 0.0#
        Dim S As Double = 0.0#
        For Each v As Double In A
            S += v
        Next
        Return S / A.Length
    End Function

    ''' <summary>Sample standard deviation of the values of A (divisor n - 1; 0 for fewer than two values).</summary>
    Public Function GetStandardDeviation(ByRef A() As Double) As Double
        If A Is Nothing OrElse A.Length < 2 Then Return 0.0#
        Dim M As Double = GetAverage(A)
        Dim S As Double = 0.0#
        For Each v As Double In A
            S += (v - M) ^ 2
        Next
        Return Math.Sqrt(S / (A.Length - 1))
    End Function

    ''' <summary>
    ''' The value x below which a share P (0 to 1) of a normal distribution with mean Mean and
    ''' standard deviation Deviation lies: x = Mean + Deviation·z(P), z the standard normal
    ''' quantile. P = 0.5 gives the mean; P = 0.05 gives Mean - 1.645·Deviation.
    ''' </summary>
    Public Function xAtCumulativeDensityFunction(ByVal Mean As Double, ByVal Deviation As Double, ByVal P As Double) As Double
        Return Mean + Deviation * StandardNormalQuantile(P)
    End Function

    ''' <summary>
    ''' Inverse of the standard normal cumulative distribution (rational approximation with a
    ''' relative error below 1.2E-9).
    ''' </summary>
    Public Function StandardNormalQuantile(ByVal P As Double) As Double
        If P <= 0.0# Then Return Double.NegativeInfinity
        If P >= 1.0# Then Return Double.PositiveInfinity
        Dim a() As Double = {-39.696830286653757, 220.9460984245205, -275.92851044696869, 138.357751867269, -30.66479806614716, 2.5066282774592392}
        Dim b() As Double = {-54.476098798224058, 161.58583685804089, -155.69897985988661, 66.80131188771972, -13.280681552885721}
        Dim c() As Double = {-0.0077848940024302926, -0.32239645804113648, -2.4007582771618381, -2.5497325393437338, 4.3746641414649678, 2.9381639826987831}
        Dim d() As Double = {0.0077846957090414622, 0.32246712907003983, 2.445134137142996, 3.7544086619074162}
        Const PLOW As Double = 0.02425
        Dim q, r, x As Double
        If P < PLOW Then
            q = Math.Sqrt(-2.0# * Math.Log(P))
            x = (((((c(0) * q + c(1)) * q + c(2)) * q + c(3)) * q + c(4)) * q + c(5)) / ((((d(0) * q + d(1)) * q + d(2)) * q + d(3)) * q + 1.0#)
        ElseIf P <= 1.0# - PLOW Then
            q = P - 0.5
            r = q * q
            x = (((((a(0) * r + a(1)) * r + a(2)) * r + a(3)) * r + a(4)) * r + a(5)) * q / (((((b(0) * r + b(1)) * r + b(2)) * r + b(3)) * r + b(4)) * r + 1.0#)
        Else
            q = Math.Sqrt(-2.0# * Math.Log(1.0# - P))
            x = -(((((c(0) * q + c(1)) * q + c(2)) * q + c(3)) * q + c(4)) * q + c(5)) / ((((d(0) * q + d(1)) * q + d(2)) * q + d(3)) * q + 1.0#)
        End If
        Return x
    End Function

End Module
