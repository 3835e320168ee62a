' ModMain.Settlements: the ground settlement behind the wall of one stage, from the wall's lateral
' deflection (the volume of the deflected wall equals the volume of the settlement trough).
Partial Module ModMain

    ''' <summary>
    ''' Settlement trough of stage X behind wall MyW: the deflection volume Vs = Σ |dx|·dz over the
    ''' wall (section unit × length) spread over the influence distance D behind the wall, D = 2·H
    ''' (3·H when the soil at the excavation level is clay; H the excavation depth), as a triangle
    ''' with the largest settlement Smax = 2·Vs / D at the wall (Clough and O'Rourke). The horizontal
    ''' movement falls the same way from the largest wall deflection. Fills ST.SETTL_xy, SETTL_dv,
    ''' SETTL_dH (SETTL_nD + 1 points on the retained side), SETTL_Max, SETTL_Min, SETTL_Dvsmax and
    ''' sets SETTL_Calculated; outF gets the summary.
    ''' </summary>
    Public Sub STORER_SETTLEMENTS(ByVal X As Integer, ByRef MyW As MOD_WallTemplate.WallResults, ByRef ST As MOD_StageClass.Stage, ByRef Supports As Object,
                                  ByRef MyB As Object, ByVal Windex As Integer, ByVal MyU As Integer, ByRef MySoils() As MODsoils.Soil, ByRef UserC As Object,
                                  ByRef DS As MOD_DesignSectionClass.DesignSection, ByVal UseCustomLineMode As Boolean, ByRef outF As String, ByVal MySpace As String,
                                  ByVal RecordXML As Boolean, ByRef MyXML As Object, ByRef MyWi As Object, ByVal Flag As Integer, ByRef P3 As Object)
        outF = ""
        If MyW Is Nothing OrElse MyW.EL Is Nothing OrElse MyW.dx Is Nothing OrElse ST Is Nothing Then Exit Sub
        If X > MyW.dx.GetUpperBound(1) Then Exit Sub
        Dim n As Integer = Math.Min(MyW.EL.GetUpperBound(0), MyW.dx.GetUpperBound(0))

        Dim Vs As Double = 0, DXmax As Double = 0
        For i As Integer = 0 To n
            DXmax = Math.Max(DXmax, Math.Abs(MyW.dx(i, X)))
            If i < n Then Vs += 0.5 * (Math.Abs(MyW.dx(i, X)) + Math.Abs(MyW.dx(i + 1, X))) * Math.Abs(MyW.EL(i) - MyW.EL(i + 1))
        Next

        Dim Left As Boolean = (ST.DR_Side <> 1)                 ' ground retained on the left (ModMain: -1 or 0)
        Dim Yg As Double = ST.WallTopActive
        If Left AndAlso ST.SurfaceL IsNot Nothing AndAlso ST.SurfaceL.Length > 0 Then Yg = ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y
        If Not Left AndAlso ST.SurfaceR IsNot Nothing AndAlso ST.SurfaceR.Length > 0 Then Yg = ST.SurfaceR(0).Y
        Dim Yexc As Double = Yg
        If MyW.iExc IsNot Nothing AndAlso X <= MyW.iExc.GetUpperBound(0) AndAlso MyW.iExc(X) >= 0 AndAlso MyW.iExc(X) <= MyW.EL.GetUpperBound(0) Then Yexc = MyW.EL(MyW.iExc(X))
        Dim H As Double = Math.Max(Yg - Yexc, 0.0)

        Dim Clay As Boolean = False
        If MySoils IsNot Nothing AndAlso MyW.SpLI IsNot Nothing AndAlso MyW.iExc IsNot Nothing AndAlso X <= MyW.iExc.GetUpperBound(0) Then
            Dim ie As Integer = Math.Max(0, Math.Min(MyW.iExc(X), MyW.SpLI.GetUpperBound(0)))
            Dim S As ModMain.SoilSpring = If(Left, MyW.SpLI(ie), MyW.SpRI(ie))
            If S.SoilType IsNot Nothing AndAlso X <= S.SoilType.GetUpperBound(0) Then Clay = (S.SoilType(X) = SoilType.CLAY)
        End If
        Dim D As Double = If(Clay, 3.0, 2.0) * H
        Dim Smax As Double = If(D > 0, 2.0 * Vs / D, 0.0)

        Dim nD As Integer = If(ST.SETTL_nD > 0, ST.SETTL_nD, 20)
        ReDim ST.SETTL_xy(nD)
        ReDim ST.SETTL_dv(nD)
        ReDim ST.SETTL_dH(nD)
        Dim sgn As Double = If(Left, -1.0, 1.0)
        For k As Integer = 0 To nD
            Dim xr As Double = If(nD > 0, D * k / nD, 0.0)
            ST.SETTL_xy(k).X = MyW.x + sgn * xr
            ST.SETTL_xy(k).Y = Yg
            Dim f As Double = If(D > 0, 1.0 - xr / D, 0.0)
            ST.SETTL_dv(k) = Smax * f
            ST.SETTL_dH(k) = DXmax * f
        Next
        ST.SETTL_nD = nD
        ST.SETTL_Max = Smax
        ST.SETTL_Min = 0
        ST.SETTL_Dvsmax = Smax
        ST.SETTL_Calculated = True

        Dim Ui As ProjectInformation = If(DS IsNot Nothing, DS.ProjectInfo, New ProjectInformation)
        outF = MySpace & "Settlement behind the wall, stage " & X & ": deflection volume Vs = " & Math.Round(Vs, 3) & " " & Ui.UnitD & "-" & Ui.UnitL &
               ", excavation depth H = " & Math.Round(H, 3) & " " & Ui.UnitL & ", influence distance D = " & Math.Round(D, 3) & " " & Ui.UnitL &
               ", largest settlement 2 Vs / D = " & Math.Round(Smax, 3) & " " & Ui.UnitD & vbCrLf
        If RecordXML AndAlso MyXML IsNot Nothing Then
            Try
                MyXML.Add_SimpleText(outF.Trim())
            Catch ex As Exception
            End Try
        End If
    End Sub

End Module
