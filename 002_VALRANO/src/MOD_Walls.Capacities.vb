Imports VALRANO.MOD_WallTemplate

Partial Module MOD_Walls

    ''' <summary>
    ''' Moment capacity of a soldier-pile wall with steel piles and no reinforcement: the steel beam
    ''' capacity per pile (SPTC_WALL_Mcapacity: Rb Fy Zxx reduced by the axial ratio). The caller
    ''' divides by the wall factor of safety.
    ''' </summary>
    Sub SPWALL_Mcapacity(ByVal MyN As Integer, ByRef MyW As WallResults, ByRef MyST As MOD_StageClass.Stage, ByRef MySP As List(Of Support), ByVal MyP() As Double,
                         ByVal MyU As Integer, ByVal Windex As Integer, ByRef DS As DesignSection, ByVal FS_STR_WALL As Double, ByRef MyWsec As Wall, ByRef MyI As ProjectInformation)
        SPTC_WALL_Mcapacity(MyN, MyW, MyST, MySP, MyP, MyU, Windex, DS, FS_STR_WALL, MyWsec)
    End Sub

    ''' <summary>
    ''' Minimum shear reinforcement of the concrete pile sections of wall MyW (ACI 318 9.6.3:
    ''' Av/s >= max(0.75 sqrt(f'c), 50 psi) bw / fy, bw the pile diameter or width). MinAvS returns
    ''' the largest required Av/s (section units); Wres records whether every section meets it.
    ''' </summary>
    Public Sub ShearCap_ExamineMinReinforcement(ByRef MyW As Wall, ByRef MinAvS As Double, ByRef MyI As ProjectInformation, ByRef Wres As WallResults)
        MinAvS = 0
        If MyW Is Nothing OrElse MyW.Diaphragm Is Nothing Then Exit Sub
        Dim U As UnitConversion = If(MyI.UnitSystem >= 2, DetermineUnitConvertor(UnitConvert(MyI.UnitSystem - 1), UnitConvert(0)), UnitConvert(0))
        Dim Meets As Boolean = True
        Dim Provided As Double = Double.MaxValue
        For Each S As MOD_ConcreteSections.ConcreteSection In MyW.Diaphragm
            If S Is Nothing Then Continue For
            Dim bw As Double = If(S.Type = ConcreteSectionType.Circular OrElse S.Bf <= 0, S.H, S.Bf) * U.Dx   ' in
            Dim fc As Double = S.Fc * U.FC * 1000.0#                                                       ' psi
            Dim fy As Double = S.Fy * U.FC * 1000.0#                                                       ' psi
            If fy <= 0 OrElse bw <= 0 Then Continue For
            Dim Req As Double = Math.Max(0.75 * Math.Sqrt(Math.Max(fc, 0)), 50.0#) * bw / fy                ' in2/in
            Dim sp As Double = If(S.Sv > 0, S.Sv, S.Sh) * U.Dx
            Dim Av As Double = Math.Max(S.N_stirrup_legs, 2) * S.Rv.Ast * U.A
            Dim Prov As Double = If(sp > 0, Av / sp, 0)
            If Prov < Req * 0.9999 Then Meets = False
            If U.Dx > 0 Then
                MinAvS = Math.Max(MinAvS, Req / U.Dx)
                Provided = Math.Min(Provided, Prov / U.Dx)
            End If
        Next
        If Wres Is Nothing Then Exit Sub
        Wres.Shear_ReinforcementIsChecked = True
        Wres.Shear_MeetsMinArea = Meets
        Wres.Shear_MinShearAreaCode = MinAvS
        If Provided < Double.MaxValue Then Wres.Shear_ShearAreaProvided = Provided
    End Sub

End Module
