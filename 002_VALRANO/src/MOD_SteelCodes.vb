''' <summary>
''' The steel design codes: resistance factors (LRFD, EC3) or allowable-stress fractions (ASD),
''' and the factors on the tendon strength of tiebacks.
''' </summary>
Module MOD_SteelCodes

    ''' <summary>
    ''' One steel code. Strengths are factored as Rx·nominal: Rx is φ for LRFD, 1/Ω (or the
    ''' allowable fraction) for allowable-stress codes and 1/γM for EC3.
    ''' </summary>
    Public Class Steel_Code
        Public Name As String
        ''' <summary>Allowable-stress (service) code.</summary>
        Public IsService As Boolean
        Public IsEC3code As Boolean
        ''' <summary>Factors on compression, bending and tension (yield).</summary>
        Public Rc As Double
        Public Rb As Double
        Public Rt As Double
        ''' <summary>Shear strength as a fraction of Fy (0.4 allowable, 0.6 nominal, 1/√3 EC3) and the factor on it.</summary>
        Public Rv As Double
        Public PhiV As Double = 1.0#
        ''' <summary>Factor on the tendon yield strength of tiebacks.</summary>
        Public Rtb As Double
        ''' <summary>Factor on the tendon ultimate strength of tiebacks (strands).</summary>
        Public RtbFULT As Double
        Public GammaM0 As Double = 1.0#
        Public GammaM1 As Double = 1.0#

        Public Sub New()
        End Sub

        Public Sub New(ByVal MyName As String, ByVal Service As Boolean, ByVal EC3 As Boolean, ByVal Rc1 As Double, ByVal Rb1 As Double, ByVal Rv1 As Double, ByVal Rt1 As Double, ByVal Rtb1 As Double, ByVal RtbFULT1 As Double)
            Name = MyName : IsService = Service : IsEC3code = EC3
            Rc = Rc1 : Rb = Rb1 : Rv = Rv1 : Rt = Rt1 : Rtb = Rtb1 : RtbFULT = RtbFULT1
        End Sub
    End Class

    ''' <summary>The codes a user picks, by index into SteelCodes.</summary>
    Public Enum SteelCodesListSelectable
        AISC_2005_ASD = 0
        AISC_360_16 = 1
        EC3 = 2
    End Enum

    Public Enum SteelCodesListSelectableASD
        AISC_2005_ASD = 0
    End Enum

    ''' <summary>The steel codes of the program, filled by SetUpSteelCodes (positions as in SteelCodesListSelectable).</summary>
    Public SteelCodes As List(Of Steel_Code) = SetUpSteelCodes()

    ''' <summary>Steel code i, or the first code when i is outside the table.</summary>
    Public Function SteelCodeAt(ByVal i As Integer) As Steel_Code
        If i < 0 OrElse i >= SteelCodes.Count Then i = 0
        Return SteelCodes(i)
    End Function

    ''' <summary>
    ''' AISC ASD (Ω = 1.67 compression and bending, allowable shear 0.4·Fy, tendons 0.6·Fpu), AISC
    ''' 360-16 LRFD (φ = 0.9, shear 0.6·Fy with φv = 1.0, tendons 0.8·Fpu) and EC3 (γM0 = γM1 = 1.0,
    ''' shear fy/√3, tendons 0.9·fp0.1).
    ''' </summary>
    Public Function SetUpSteelCodes() As List(Of Steel_Code)
        Dim L As New List(Of Steel_Code)
        L.Add(New Steel_Code("AISC 2005 ASD", True, False, 1 / 1.67, 1 / 1.67, 0.4, 1 / 1.67, 0.6, 0.6))
        L.Add(New Steel_Code("AISC 360-16 LRFD", False, False, 0.9, 0.9, 0.6, 0.9, 0.8, 0.8))
        L.Add(New Steel_Code("EN 1993 (EC3)", False, True, 1.0, 1.0, 1 / Math.Sqrt(3.0#), 1.0, 0.9, 0.8) With {.GammaM0 = 1.0#, .GammaM1 = 1.0#})
        Return L
    End Function

End Module
