' CPT logs (cone resistance, sleeve friction and pore pressure by depth) and the soil properties estimated from them.
Module MOD_ImportCPT

    ''' <summary>
    ''' One CPT reading: depth Z below the top of the log, cone resistance qc, sleeve friction fs
    ''' and pore pressure u2 (project stress unit), soil behaviour type SBTn (Robertson 1990,
    ''' 1 to 9; 0 unknown).
    ''' </summary>
    Public Class CPTsample
        Public Z As Double
        Public qc As Double
        Public fs As Double
        Public u2 As Double
        Public SBTn As Integer
    End Class

    Public Class CPTlog
        Public Name As String = "CPT"
        Public TopEL As Double
        Public Samples As New List(Of CPTsample)

        ''' <summary>The sample nearest to depth Z; -1 when Z lies outside the log (beyond half a spacing from its ends) or the log is empty.</summary>
        Public Function FindIndexAtDepth(ByVal Z As Double) As Integer
            If Samples Is Nothing OrElse Samples.Count = 0 Then Return -1
            Dim best As Integer = -1, bd As Double = Double.MaxValue
            Dim zmin As Double = Double.MaxValue, zmax As Double = Double.MinValue
            For i As Integer = 0 To Samples.Count - 1
                Dim d As Double = Math.Abs(Samples(i).Z - Z)
                If d < bd Then bd = d : best = i
                zmin = Math.Min(zmin, Samples(i).Z)
                zmax = Math.Max(zmax, Samples(i).Z)
            Next
            Dim tol As Double = 0
            If Samples.Count > 1 Then tol = 0.5 * (zmax - zmin) / (Samples.Count - 1)
            If Z < zmin - tol OrElse Z > zmax + tol Then Return -1
            Return best
        End Function

        ''' <summary>
        ''' Sets the strength (and, when asked, modulus and OCR) of S from the CPT reading at depth
        ''' Z (Robertson and Cabal): net cone resistance qn = qc − σv with σv = γt·ConvG·Z;
        ''' clays (SBTn 1 to 4) Su = qn/14 and OCR = 0.33·qn/σ'v; sands (SBTn 5 to 9)
        ''' φ = 17.6 + 11·log10(Qtn); E = 0.015·10^(0.55·Ic + 1.68)·qn. FR is in radians with IsRad.
        ''' </summary>
        Public Sub AdjustSoilAtDepth(ByRef S As Soil, ByVal Z As Double, ByRef MyI As ProjectInformation, ByVal IsRad As Boolean,
                                     ByVal EstimateE As Boolean, ByVal EstimateKoOCR As Boolean)
            Dim idx As Integer = FindIndexAtDepth(Z)
            If idx < 0 OrElse S Is Nothing Then Exit Sub
            Dim C As CPTsample = Samples(idx)
            Dim pa As Double = AtmosphericPressure(MyI.UnitSystem)
            Dim sv As Double = Math.Max(S.Gt, 0) * If(MyI.ConvG > 0, MyI.ConvG, 1.0) * Math.Max(Z, 0)
            Dim sve As Double = Math.Max(sv, 0.01 * pa)
            Dim qn As Double = Math.Max(C.qc - sv, 0)
            Dim Qt As Double = qn / sve
            Dim Fr As Double = If(qn > 0, C.fs / qn * 100.0, 0)
            Dim Ic As Double = Math.Sqrt((3.47 - Math.Log10(Math.Max(Qt, 0.001))) ^ 2 + (Math.Log10(Math.Max(Fr, 0.001)) + 1.22) ^ 2)
            If C.SBTn <= 4 Then
                S.Su = qn / 14.0
                S.C = S.Su
                If EstimateKoOCR Then
                    S.OCR = Math.Max(1.0, 0.33 * qn / sve)
                End If
            Else
                Dim n As Double = Math.Min(1.0, Math.Max(0.5, 0.381 * Ic + 0.05 * (sve / pa) - 0.15))
                Dim Qtn As Double = (qn / pa) * Math.Pow(pa / sve, n)
                Dim phi As Double = 17.6 + 11.0 * Math.Log10(Math.Max(Qtn, 1.0))
                phi = Math.Max(0, Math.Min(phi, 48.0))
                S.FR = If(IsRad, phi * Math.PI / 180.0, phi)
                If EstimateKoOCR Then
                    Dim sp As Double = Math.Sin(phi * Math.PI / 180.0)
                    Dim Ko As Double = 0.192 * Math.Pow(Math.Max(Qtn, 0.001), 0.22) * Math.Pow(pa / sve, -0.31)
                    S.OCR = Math.Max(1.0, Math.Pow(Ko / (1 - sp), 1 / sp))
                End If
            End If
            If EstimateE Then S.E = 0.015 * Math.Pow(10, 0.55 * Ic + 1.68) * qn
        End Sub
    End Class

End Module
