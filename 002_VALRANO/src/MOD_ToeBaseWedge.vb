Module MOD_ToeBaseWedge

    ''' <summary>
    ''' Stability of the soil wedge in front of the wall toe (stage option Use_FS_TipWedge): the
    ''' passive resistance that the soil springs of the resisting side can give below the
    ''' excavation, over the pressure the wall puts on them there. FS is −1 when not checked.
    ''' </summary>
    Public Class ToeBaseStabilityCalc
        Public FS As Double = -1

        ''' <summary>
        ''' FS = Σ Sp·dz / Σ R·dz over the wall nodes below the excavation of stage MyN, on the side
        ''' ResSide (1 right, else left). 1000 when nothing pushes on that side.
        ''' </summary>
        Public Function ToeBaseWedgeFS(ByVal MyN As Integer, ByRef MyW As MOD_WallTemplate.WallResults, ByRef MyST As Object, ByRef DS As MOD_DesignSectionClass.DesignSection,
                                       ByVal ResSide As Integer, ByRef TempUserCode As Object, ByRef MySoils() As MODsoils.Soil, ByRef MyB As Object,
                                       ByVal Windex As Integer, ByRef P3 As Object) As Double
            If MyW Is Nothing OrElse MyW.EL Is Nothing Then Return -1
            Dim Sp() As ModMain.SoilSpring = If(ResSide = 1, MyW.SpRI, MyW.SpLI)
            If Sp Is Nothing Then Return -1
            Dim iE As Integer = 0
            If MyW.iExc IsNot Nothing AndAlso MyN <= MyW.iExc.GetUpperBound(0) Then iE = Math.Max(0, MyW.iExc(MyN))
            Dim Res As Double = 0, Drv As Double = 0
            For i As Integer = iE To Math.Min(MyW.Nd(), Sp.GetUpperBound(0)) - 1
                Dim S As ModMain.SoilSpring = Sp(i)
                If S.Sp Is Nothing OrElse S.R Is Nothing OrElse MyN > S.Sp.GetUpperBound(0) OrElse MyN > S.R.GetUpperBound(0) Then Continue For
                If S.IsActive IsNot Nothing AndAlso Not S.IsActive(MyN) Then Continue For
                Dim dz As Double = Math.Abs(MyW.EL(i) - MyW.EL(i + 1))
                Res += S.Sp(MyN) * dz
                Drv += Math.Max(0, S.R(MyN)) * dz
            Next
            If Drv <= 0 Then Return 1000
            FS = Res / Drv
            Return FS
        End Function
    End Class

End Module
