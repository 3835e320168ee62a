' SPT records (blow counts by depth) and the soil properties estimated from them.
Module MOD_SPT

    ''' <summary>One SPT test: depth Z below the top of the record and blow count SPT (N60).</summary>
    Public Structure SPT_DataPoint
        Public Z As Double
        Public SPT As Double
    End Structure

    ''' <summary>
    ''' An SPT log: tests DP by depth below TopEL. The Set*AtElevation functions estimate soil
    ''' properties at a depth from the blow count there, with the correlation of the
    ''' Soil_Equations constants.
    ''' </summary>
    Public Class SPT_Record
        Public Name As String = "SPT"
        Public TopEL As Double
        Public DP() As SPT_DataPoint

        Public Sub New()
            ReDim DP(-1)
        End Sub

        ''' <summary>Blow count at depth Z, linear between tests, the end value beyond them.</summary>
        Public Function SPTatDepth(ByVal Z As Double) As Double
            If DP Is Nothing OrElse DP.Length = 0 Then Return 0
            Dim P = DP.OrderBy(Function(q) q.Z).ToArray()
            If Z <= P(0).Z Then Return P(0).SPT
            For i As Integer = 1 To P.Length - 1
                If Z <= P(i).Z Then
                    Dim dz As Double = P(i).Z - P(i - 1).Z
                    If dz <= 0 Then Return P(i).SPT
                    Return P(i - 1).SPT + (P(i).SPT - P(i - 1).SPT) * (Z - P(i - 1).Z) / dz
                End If
            Next
            Return P(P.Length - 1).SPT
        End Function

        ''' <summary>Atmospheric pressure in the stress unit the calculation works in (that of the vertical stresses).</summary>
        Private Shared Function Pa(ByRef MyI As ProjectInformation) As Double
            Return AtmosphericPressure(MyI.UnitSystem)
        End Function

        ''' <summary>(N1)60 = CN·N60 with CN = √(pa/σ'v) at most 2 (Liao and Whitman).</summary>
        Public Shared Function N1_60(ByVal N60 As Double, ByVal SVE As Double, ByVal pa As Double) As Double
            Dim CN As Double = 2.0
            If SVE > 0 Then CN = Math.Min(2.0, Math.Sqrt(pa / SVE))
            Return CN * N60
        End Function

        ''' <summary>
        ''' Friction angle at depth Z from the blow count (degrees, or radians with IsRad), by the
        ''' correlation Equation (Soil_Equations.SoilFrictionSPT_*); tan φ is divided by the code
        ''' factor F_Fr when one is set.
        ''' </summary>
        Public Function SetFrictionAtElevation(ByVal Z As Double, ByRef S As Soil, ByVal SVE As Double, ByRef SC As General_SoilCode, ByVal Equation As Integer,
                                               ByVal IsRad As Boolean, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result) As Double
            Dim N As Double = SPTatDepth(Z)
            Dim p As Double = Pa(MyI)
            Dim N1 As Double = N1_60(N, SVE, p)
            Dim sv As Double = Math.Max(SVE, 0.0)
            Dim phi As Double
            Select Case Equation
                Case Soil_Equations.SoilFrictionSPT_Perko
                    phi = 27.0 + 0.3 * N1
                Case Soil_Equations.SoilFrictionSPT_Ftc
                    phi = Math.Sqrt(20.0 * N1) + 20.0
                Case Soil_Equations.SoilFrictionSPT_Kullhawy_Chen2007
                    phi = 27.5 + 9.2 * Math.Log10(Math.Max(N1, 1.0))
                Case Soil_Equations.SoilFrictionSPT_Peck
                    phi = 27.1 + 0.3 * N1 - 0.00054 * N1 * N1
                Case Soil_Equations.SoilFrictionSPT_PILOT, Soil_Equations.SoilFrictionSPT_Kullhawy_Mayne1990
                    phi = Math.Atan(Math.Pow(N / (12.2 + 20.3 * sv / p), 0.34)) * 180 / Math.PI
                Case Soil_Equations.SoilFrictionSPT_Clays_Parry_1977
                    Dim sv_kPa As Double = sv / p * 101.325
                    phi = 25.0 + 28.0 * Math.Sqrt(N / Math.Max(sv_kPa, 1.0))
                Case Soil_Equations.SoilFrictionSPT_Sabatini_2000
                    phi = Math.Sqrt(15.4 * N1) + 20.0
                Case Else
                    phi = S.FR
            End Select
            phi = Math.Max(0, Math.Min(phi, 50.0))
            If SC.S IsNot Nothing AndAlso SC.S.Length > 0 Then
                Dim F As Double = SC.S(0).F_Fr
                If F > 0 AndAlso F <> 1 Then phi = Math.Atan(Math.Tan(phi * Math.PI / 180) / F) * 180 / Math.PI
            End If
            If MyXML IsNot Nothing Then
                MyXML.Add_SimpleEqual("SPT blow count at depth " & Math.Round(Z, 2), "N60", Math.Round(N, 2), " ")
                MyXML.Add_SimpleEqual("Corrected blow count", "(N1)60", Math.Round(N1, 2), " ")
                MyXML.Add_SimpleEqual("Friction angle from SPT", "phi", Math.Round(phi, 2), "deg")
            End If
            If IsRad Then Return phi * Math.PI / 180
            Return phi
        End Function

        ''' <summary>The friction estimate that also hands back FR, and S's cohesion and OCR.</summary>
        Public Function SetFrictionAtElevation(ByVal Z As Double, ByRef S As Soil, ByVal SVE As Double, ByRef SC As General_SoilCode, ByVal Equation As Integer,
                                               ByVal IsRad As Boolean, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result,
                                               ByRef FR As Double, ByRef C As Double, ByRef OCR As Double) As Double
            FR = SetFrictionAtElevation(Z, S, SVE, SC, Equation, IsRad, MyI, MyXML)
            C = S.C
            OCR = S.OCR
            Return FR
        End Function

        ''' <summary>
        ''' Undrained shear strength at depth Z (Stroud 1974, Su = 4.4 kPa·N60) in the stress unit
        ''' of the calculation (ConvC times the cohesion unit), divided by the code factor F_Su
        ''' when one is set.
        ''' </summary>
        Public Function SetUndrainedStrengthAtElevation(ByVal Z As Double, ByRef S As Soil, ByVal SVE As Double, ByRef SC As General_SoilCode,
                                                        ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation) As Double
            Dim N As Double = SPTatDepth(Z)
            Dim Su As Double = StressFromKPa(4.4 * Math.Max(N, 0), MyI.UnitSystem)
            If SC.S IsNot Nothing AndAlso SC.S.Length > 0 Then
                Dim F As Double = SC.S(0).F_Su
                If F > 0 AndAlso F <> 1 Then Su /= F
            End If
            If MyXML IsNot Nothing Then
                MyXML.Add_SimpleEqual("SPT blow count at depth " & Math.Round(Z, 2), "N60", Math.Round(N, 2), " ")
                MyXML.Add_SimpleEqual("Undrained shear strength (Stroud 1974)", "Su", Math.Round(Su, 3), MyI.UnitC)
            End If
            Return Su
        End Function

        ''' <summary>
        ''' OCR at depth Z of a granular soil: preconsolidation σ'p = 0.47·N60^0.8·pa (Mayne),
        ''' returned in SVEp, OCR = max(σ'p, SVE)/SVEcurrent, at least 1.
        ''' </summary>
        Public Function SetOCRatElevation(ByVal Z As Double, ByRef S As Soil, ByVal SVE As Double, ByRef SVEp As Double, ByVal SVEcurrent As Double,
                                          ByRef MyI As ProjectInformation) As Double
            Dim N As Double = SPTatDepth(Z)
            Dim p As Double = Pa(MyI)
            SVEp = 0.47 * Math.Pow(Math.Max(N, 0), 0.8) * p
            Dim cur As Double = If(SVEcurrent > 0, SVEcurrent, SVE)
            If cur <= 0 Then Return Math.Max(S.OCR, 1.0)
            Return Math.Max(1.0, Math.Max(SVEp, SVE) / cur)
        End Function

        ''' <summary>Plasticity index (%) of a clay from its blow count: 50 for very soft clay down to 10 at N = 40 and above.</summary>
        Public Function PlasticityIndexClaySPT(ByVal N As Double) As Double
            Return Math.Max(10.0, 50.0 - Math.Max(N, 0))
        End Function
    End Class

End Module
