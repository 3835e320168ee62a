Partial Module MOD_DeepCommandCenter

    Partial Public Class DeepCommandCenters

        ''' <summary>
        ''' The add commands of the section's support elements, tunnels and loads placed by number:
        ''' "add tiedown [tip EL] [distance]" hangs a tiedown from the last slab, "add column" joins the
        ''' last two struts or slabs, "add pile [head EL] [tip EL] [X]" and "add slab element [EL] [X1]
        ''' [X2]" stand free, "add tunnel [X] [EL]" places a copy of the section's first tunnel (or a
        ''' default one), "add train [X]" a track, "add surcharge X1 X2 q" and "add wall surcharge EL1
        ''' EL2 q" a load by its ends, and "replicate [spacing]" repeats the last support element
        ''' along its support, "add mse wall [top EL] [bottom EL] [X]" an MSE block wall, "add abutment pile [X from wall] [length] [angle]" a pile under the gravity wall. Returns False when the command named none of these.
        ''' </summary>
        Public Function HandleSectionItemAdd(ByRef P3 As Project3D_Deep, ByVal MyVC As MyVoiceCommandActionResult, ByRef DS() As DesignSection,
                                             ByRef DSindex As Integer, ByRef MyN As Integer, ByVal LaunchForm As Boolean) As Boolean
            Dim D As DesignSection = DS(DSindex)
            Dim SI As Boolean = D.ProjectInfo.UnitSystem > 1
            Dim Num = Function(i As Integer, Def As Double) If(MyVC.MyNumber.Count > i, MyVC.MyNumber(i), Def)
            Dim Has = Function(C As ReasonAction) MyVC.MyReasonActs.Contains(C)
            Dim Slabs = D.Supports.Where(Function(S) S.Type = 3 Or S.Type = 1).ToList
            Dim Tags As New List(Of String)
            Dim Wx As Double = D.Staging(0).MyWall.X
            Dim Ground As Double = Y_SurfaceGeneral(MyN, Wx, D, P3)

            If Has(ReasonAction.Raker) AndAlso Has(ReasonAction.Pile) Then
                ' a raker pile from the wall, 2/3 up the exposed face, down at 45 degrees into the excavation
                Dim Lx As Double = If(SI, 10, 30)
                Dim Z1 As Double = Num(0, Ground - If(SI, 2, 6))
                Dim Sgn As Integer = -DrivingSideBasic(D, 0, MyN)
                If Sgn = 0 Then Sgn = 1
                AddNewRakerPileWithForm(P3, D.Supports, Wx, Z1, Wx + Sgn * Lx, Z1 - Lx, Lx / 3, P3.Struts(0), DSindex, 0, MyN, D, -1, LaunchForm)
            ElseIf Has(ReasonAction.Tiedown) Then
                Dim Slab = D.Supports.LastOrDefault(Function(S) S.Type = 3)
                If Slab Is Nothing Then Return Message("Add a slab first (add slab at elevation ...).")
                Dim Dir As Double = If(DrivingSideBasic(D, 0, MyN) > 0, -1, 1) ' into the excavation
                Dim X As Double = Slab.X + Dir * Num(1, If(SI, 1.5, 5))
                AddSupportElementTiedown(D.SupportElements, {X, X}, {Slab.Z, Num(0, Slab.Z - If(SI, 10, 30))}, MyN, D, New List(Of String) From {Slab.Tag}, False, P3)
            ElseIf Has(ReasonAction.Column) Then
                If Slabs.Count < 2 Then Return Message("A column joins two struts or slabs: add them first.")
                Dim A = Slabs(Slabs.Count - 2), B = Slabs(Slabs.Count - 1)
                Dim X As Double = A.X + If(DrivingSideBasic(D, 0, MyN) > 0, -1, 1) * Num(0, If(SI, 3, 10))
                AddSupportElementColumn(D.SupportElements, {X, X}, {A.Z, B.Z}, MyN, D, New List(Of String) From {A.Tag, B.Tag}, False)
            ElseIf Has(ReasonAction.Abutment) AndAlso Has(ReasonAction.Pile) Then
                ' a pile under the section's gravity wall: X from the wall, length, angle from horizontal
                If Not D.UseRT_Wall(0) Then Return Message("Piles go under a gravity wall: choose one in the Wizard first.")
                Dim R As MOD_RT_WALL.RT_Wall = D.Staging(0).RT_Wal
                Dim P As New MOD_Footings.FootingPile
                Dim Lp As Double = Num(1, If(SI, 10, 30))
                P.localX = Num(0, 0) : P.Pile.Name = "P" & (R.Piles.Count + 1)
                P.Pile.Lfree = 0 : P.Pile.Lfix = Lp : P.Pile.Angle = Num(2, 90)
                P.Pile.Li.Clear()
                P.Pile.Li.Add(New MOD_Lsection.Lsection(Lp, P.Pile.Index))
                R.Piles.Add(P)
                R.ResetPileXYZ(Wx, D.Staging(0).MyWall.Y, D.Staging(0).MyWall.Top - R.H, P3, 0)
            ElseIf Has(ReasonAction.Pile) Then
                Dim X As Double = Num(2, Wx - If(SI, 5, 15))
                Dim Head As Double = Num(0, Y_SurfaceGeneral(MyN, X, D, P3))
                AddSupportElementPile(P3, D.SupportElements, {X, X}, {Head, Num(1, Head - If(SI, 15, 50))}, MyN, D, New List(Of String) From {""}, False)
            ElseIf Has(ReasonAction.Slab) AndAlso Has(ReasonAction.Element) Then
                Dim EL As Double = Num(0, Ground)
                AddSupportElementSlab(P3, D.SupportElements, {Num(1, Wx - If(SI, 10, 30)), Num(2, Wx)}, {EL, EL}, MyN, D, Tags, False)
            ElseIf Has(ReasonAction.MSE) Then
                ' an MSE (block) wall with its face from the top to the bottom elevation at X
                Dim Top As Double = Num(0, Ground), Bot As Double = Num(1, Top - If(SI, 4, 12)), X As Double = Num(2, Wx - If(SI, 15, 50))
                MOD_MSE.Create_New_MSEWall(D, {New Dpoint With {.X = X, .Y = Top}, New Dpoint With {.X = X, .Y = Bot}})
                Dim M As MOD_MSE.MSEwall = D.MSEwalls(D.MSEwalls.GetUpperBound(0))
                M.WallType = 1
                M.Name = "MSE wall " & D.MSEwalls.Length
                M.GenerateBlockWallFromUserPoints({X, X}, {Top, Bot}, D, MyN)
                If LaunchForm Then
                    Dim F As New FRM_MseWall(D.MSEwalls.GetUpperBound(0))
                End If
            ElseIf Has(ReasonAction.Tunnel) Then
                Dim T As TunnelInstance = If(D.TunnelInstances.Count > 0, D.TunnelInstances(0), New TunnelInstance)
                T = T.Clone(False)
                T.x = Num(0, Wx - If(SI, 15, 50))
                T.z = Num(1, Ground - If(SI, 15, 50))
                AddTunnelInstance(D, MyN, T, P3.TunnelSections, P3.Linings)
            ElseIf Has(ReasonAction.Train) Then
                AddNewTrainSurchargeWithForm(P3, DS, DSindex, Num(0, Wx - If(SI, 6, 20)), MyN, LaunchForm)
            ElseIf Has(ReasonAction.GeneralSurcharge) AndAlso MyVC.MyNumber.Count >= 3 Then
                Dim X1 As Double = Num(0, 0), X2 As Double = Num(1, 0)
                AddNewSurfaceSurchargeWithForm(DS, DSindex, X1, Y_SurfaceGeneral(MyN, X1, D, P3), X2, Y_SurfaceGeneral(MyN, X2, D, P3), Num(2, 0), 0, MyN, LaunchForm)
            ElseIf Has(ReasonAction.WallSurcharge) AndAlso MyVC.MyNumber.Count >= 3 Then
                AddNewWallSurchargeWithForm(DS, DSindex, Wx, Num(0, 0), Wx, Num(1, 0), 0, Num(2, 0), MyN, 0, LaunchForm)
            ElseIf Has(ReasonAction.Replicate) Then
                If D.SupportElements.Count = 0 Then Return Message("Add a support element first.")
                Dim SE As SupportElement = D.SupportElements(D.SupportElements.Count - 1)
                Dim S As Double = Num(0, SE.S)
                Dim Sup = D.TagManager.ReturnSupportFromTag(D, SE.ConnectStartItemTag)
                Dim Lmax As Double = If(Sup Is Nothing, SE.LOff1 + 4 * S, Sup.Lfree)
                If S <= 0 Then Return True
                ReplicateSupportElementAtRegularSpacings(SE, D.SupportElements, S, SE.LOff1 + S, Lmax, D)
            Else
                Return False
            End If
            UpdateBitmapsNow(DS, False, DSindex)
            Return True
        End Function

        Private Shared Function Message(ByVal Text As String) As Boolean
            If Not RunInSilentMode Then MsgBox(Text, MsgBoxStyle.OkOnly, MyProgName)
            Return True
        End Function

    End Class

End Module
