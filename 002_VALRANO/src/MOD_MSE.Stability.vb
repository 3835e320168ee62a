Partial Module MOD_MSE

    ''' <summary>
    ''' External stability of MSE wall M of design section DS at every stage where it stands (FS_SLIDE,
    ''' FS_ROT, FS_Bearing), as a rigid reinforced block behind its face: height H from Pbot to Ptop,
    ''' reinforcement length L = 0.7 H (at least the block width), level retained soil of the section's
    ''' soil at mid-height with the Rankine active thrust Pa = Ka γ H² / 2 at H / 3, no surcharge.
    ''' Sliding: W tan φ (the lower of the reinforced and foundation soils) / Pa; overturning about the
    ''' toe: W L/2 / (Pa H/3); bearing: Meyerhof's effective width B' = L - 2e and q_ult = γf B' Nγ / 2
    ''' (Nγ = 2 (Nq + 1) tan φf) over W / B'. Returns a line per stage.
    ''' </summary>
    Public Function CalculateMSEwallStability(ByRef M As MSEwall, ByRef DS As DesignSection, ByRef P3 As MOD_3D_Project.Project3D_Deep) As List(Of String)
        Dim R As New List(Of String)
        Dim nST As Integer = DS.GetNumberOfStages
        ReDim M.FS_SLIDE(nST), M.FS_ROT(nST), M.FS_Bearing(nST)
        Dim H As Double = M.Ptop.Y - M.Pbot.Y
        If H <= 0 Then Return R
        Dim Bw As Double = If(M.Gabion Is Nothing, 0, M.Gabion.Width)
        Dim L As Double = Math.Max(0.7 * H, Bw)
        ' the reinforced zone lies behind the face, on the side of the reinforcement
        Dim Xm As Double = M.Pbot.X + If(M.ReinforcementIsR, 1, -1) * L / 2
        For n As Integer = 0 To nST
            If M.IsActive Is Nothing OrElse n > M.IsActive.GetUpperBound(0) OrElse Not M.IsActive(n) Then Continue For
            Dim nW As Integer = 0
            Dim B As MOD_BoringClass.Boring = DS.BoringAtX(Xm, nW, P3.Soils, P3.Borings, P3)
            Dim Sr As Soil = ModMain.SoilAt_XYZ(n, Xm, M.Pbot.Y + H / 2, DS, B, P3.Soils, Nothing, False, DS.UseCustomLineMode)
            Dim Sf As Soil = ModMain.SoilAt_XYZ(n, Xm, M.Pbot.Y - 0.01, DS, B, P3.Soils, Nothing, False, DS.UseCustomLineMode)
            If Sr Is Nothing OrElse Sf Is Nothing Then Continue For
            Dim g As Double = Sr.Gt, phiR As Double = Sr.FR * Math.PI / 180, phiF As Double = Sf.FR * Math.PI / 180
            Dim Pa As Double = 0.5 * Rankine_Ka(Sr.FR, False) * g * H * H
            Dim W As Double = g * H * L
            M.FS_SLIDE(n) = W * Math.Tan(Math.Min(phiR, phiF)) / Pa
            M.FS_ROT(n) = (W * L / 2) / (Pa * H / 3)
            Dim e As Double = L / 2 - (W * L / 2 - Pa * H / 3) / W
            Dim Bp As Double = L - 2 * Math.Max(e, 0)
            Dim Nq As Double = Math.Exp(Math.PI * Math.Tan(phiF)) * Math.Tan(Math.PI / 4 + phiF / 2) ^ 2
            Dim Ng As Double = 2 * (Nq + 1) * Math.Tan(phiF)
            M.FS_Bearing(n) = If(Bp > 0, 0.5 * Sf.Gt * Bp * Ng / (W / Bp), 0)
            R.Add(M.Name & " (stage " & n & "): H = " & Math.Round(H, 2) & ", L = " & Math.Round(L, 2) & ", FS sliding = " & Math.Round(M.FS_SLIDE(n), 2) &
                  ", FS overturning = " & Math.Round(M.FS_ROT(n), 2) & ", FS bearing = " & Math.Round(M.FS_Bearing(n), 2))
        Next
        Return R
    End Function

End Module
