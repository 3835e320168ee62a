''' <summary>Load factors of the code load combinations for loads that are not surcharges of the section.</summary>
Module MOD_LoadCombinations

    ''' <summary>
    ''' Load factor of building B (index iB) on the wall in stage MyN. UseStandardFactorB gives
    ''' StandardFactor. Otherwise, when the stage applies a soil code, the building is a permanent
    ''' load on the retained ground: the permanent-load factor of code case SoilCase1
    ''' (SetSoilCaseLoadFactors with type 0, F_LP); 1 without a code.
    ''' The reason is added to EchoString.
    ''' </summary>
    Public Function LoadFactor_Building(ByVal MyN As Integer, ByRef B As Object, ByVal iB As Integer, ByRef DS As DesignSection, ByRef ST As Stage,
                                        ByRef TempUserCode As MOD_SoilCodes.General_SoilCode, ByVal SoilCase1 As Integer, ByRef EchoString As String,
                                        ByVal DR_Side As Integer, ByVal UseStandardFactorB As Boolean, ByVal StandardFactor As Double) As Double
        Dim Name As String = "Building " & iB
        If UseStandardFactorB Then
            EchoString &= Name & ": standard load factor " & StandardFactor & vbCrLf
            Return StandardFactor
        End If
        If ST Is Nothing OrElse Not ST.SoilCode_Use OrElse TempUserCode.S Is Nothing OrElse TempUserCode.S.Length = 0 Then
            EchoString &= Name & ": no code factor, LF = 1" & vbCrLf
            Return 1.0#
        End If
        Dim iCase As Integer = Math.Max(0, Math.Min(SoilCase1, TempUserCode.S.GetUpperBound(0)))
        Dim LF, LFfavor As Double
        MOD_SoilCodes.SetSoilCaseLoadFactors(MOD_LoadTypes.LoadTypes.DeadLoad, TempUserCode.S(iCase), LF, LFfavor)
        If LF <= 0 Then LF = 1.0#
        EchoString &= Name & ": permanent load, LF = " & LF & vbCrLf
        Return LF
    End Function

End Module
