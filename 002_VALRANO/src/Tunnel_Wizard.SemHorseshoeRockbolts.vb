' Builds a staged tunnel model from the wizard's form. addSEMtunnelHS makes sure enough stages
' exist, creates the tunnel instance and its section, and schedules when each generated region is
' removed or partially relaxed for a one-, two- or three-band excavation sequence. The bands are
' split at depths measured down from maxz/2 above the tunnel's z, where maxz comes from
' GetMaxHsectionHS. When rockbolts are requested, addAllRockbolts lays out bolt end points and
' passes each one to AddRockbolt, which creates a tieback element and activates it by the same
' bands. All three routines read the same text boxes, so their band depths and stage offsets must
' stay in step.
Imports DeepEx2
Imports System.Xml.Serialization
Imports VALRANO.MOD_3D_Project

Partial Public Class Tunnel_Wizard
    Inherits System.Windows.Forms.Form

    Public Sub addSEMtunnelHS()
        ' read inputs of the form
        Dim ts_SEM_step As Integer = CBX_SEM_SH_ExcSteps.SelectedIndex
        Dim ts_TBM_step As Integer = CBX_TBM_startingstage.SelectedIndex
        ' add stages
        Dim ustages As Integer = (ts_TBM_step + 1) + ts_SEM_step * 2 - DSref.Nstages
        For sti = 0 To ustages Step 1
            DSref.AddStage(Project3D)
        Next
        ' create Tunnel instance
        Dim tunname As String = "Tunnel " & (DSref.TunnelInstances.Count + 1)
        ' The id is taken before the instance is added, so the tag number matches the name, e.g.
        ' "Tunnel 3" gets "TUN_3" when two instances exist.
        Dim tunnelcurrentid As Integer = DSref.TunnelInstances.Count + 1
        Dim t As New MOD_Tunnels.TunnelInstance
        t.Name = tunname
        t.Tag = "TUN_" & tunnelcurrentid
        ' Text is assigned straight to x and z by implicit conversion; z is read back with
        ' CDbl(t.z) in every band limit below.
        t.x = TXT_SEM_xo.Text
        t.z = TXT_SEM_zo.Text
        ' create Tunnel Section
        Dim tunsection As New MOD_Tunnels.TunnelSection(True)
        tunsection.SHAPE_TYPE = 4
        tunsection.Name = "SEM Tunnel, secid " & (Project3D.TunnelSections.Count)

        ' The generic section is filled before it is added to Project3D, and maxz uses the same
        ' height inputs as addAllRockbolts.
        SEMcreateGenericSectionHS(tunsection.GenericSection)
        Dim maxz As Double = GetMaxHsectionHS()
        Project3D.TunnelSections.Add(tunsection)
        ' Index of the section just appended; its Tag is the link the instance keeps in
        ' SectionTag.
        Dim _currentTunsecIndex As Integer = Project3D.TunnelSections.Count - 1

        t.SectionTag = Project3D.TunnelSections(_currentTunsecIndex).Tag
        t.GenerateRegions(Project3D.TunnelSections(_currentTunsecIndex), DSref.ProjectInfo, Project3D.Linings)
        ' default activate stages
        t.DeActivateFromStage(0, ts_TBM_step + 1)
        t.ActivateFromStage(ts_TBM_step + 1, DSref.Nstages) ' the opening stage of TBM will be the first opening stage
        ' partially deactivated case
        If CBX_SEM_SH_ExcSteps.SelectedIndex = 0 Then
            ' Single-band case: model area 0 is partially deactivated at the first excavation
            ' stage and Models(1) is off for that stage only.
            Dim tip As New MOD_Tunnels.TunnelInstanceStageProperties
            tip.MyN = ts_TBM_step + 1
            tip.ModelArea = 0
            tip.hasPartialDeactivation = True
            tip.PercentDeactivation = TXT_SEM_partialDeact.Text
            t.StageParam.Add(tip)
            t.Models(1).DeactivateFromStage(ts_TBM_step + 1, ts_TBM_step + 1)
            ' 1 top heading, partially active 1 stage, after its removal cut-braced removed in 1 stages, replaced by support Bars removed in 1 stage
        ElseIf CBX_SEM_SH_ExcSteps.SelectedIndex = 1 Then
            ' Two-band case. A heading region whose centroid Y is at or above maxz/2 - h1 + z
            ' relaxes at ts+1; one below is removed for ts+1..ts+2 and relaxes at ts+3. With maxz
            ' 10, h1 3 and z 0 the limit is 2, so a region centred at 4 is upper and one at 1 is
            ' lower.
            Dim hsm = t.Models.Count - 1
            For msi = 0 To hsm
                If t.Models(msi).Type = MODEL_REGION_TYPE.Headingstage Then
                    If t.Models(msi).getYc >= maxz / 2 - TXT_SEM_Seq_s_h1.Text + CDbl(t.z) Then
                        Dim tip As New MOD_Tunnels.TunnelInstanceStageProperties
                        tip.MyN = ts_TBM_step + 1
                        tip.ModelArea = msi
                        tip.hasPartialDeactivation = True
                        tip.PercentDeactivation = TXT_SEM_partialDeact.Text
                        t.StageParam.Add(tip)
                    Else
                        t.Models(msi).DeactivateFromStage(ts_TBM_step + 1, ts_TBM_step + 2)
                        Dim tipu As New MOD_Tunnels.TunnelInstanceStageProperties
                        tipu.MyN = ts_TBM_step + 3
                        tipu.ModelArea = msi
                        tipu.hasPartialDeactivation = True
                        tipu.PercentDeactivation = TXT_SEM_partialDeact.Text
                        t.StageParam.Add(tipu)
                    End If
                End If
            Next
            ' The last model is left out here and handled below. Cut-and-brace blocks and elastic
            ' supports strictly above the limit are off only at ts+1; the rest stay off through
            ' ts+3.
            For msi = 0 To t.Models.Count - 2
                If t.Models(msi).Type = MODEL_REGION_TYPE.CutAndBraceBlock Or t.Models(msi).Type = MODEL_REGION_TYPE.ElasticSupport Then
                    Dim a As Double = t.Models(msi).GetMinY
                    If t.Models(msi).getYc > maxz / 2 - TXT_SEM_Seq_s_h1.Text + CDbl(t.z) Then
                        t.Models(msi).DeactivateFromStage(ts_TBM_step + 1, ts_TBM_step + 1)
                    Else
                        t.Models(msi).DeactivateFromStage(ts_TBM_step + 1, ts_TBM_step + 3)
                    End If
                End If
            Next
            ' The last model is off at ts+1 and again from ts+3 to the end, leaving ts+2 untouched
            ' by these calls.
            t.Models(t.Models.Count - 1).DeactivateFromStage(ts_TBM_step + 1, ts_TBM_step + 1)
            t.Models(t.Models.Count - 1).DeactivateFromStage(ts_TBM_step + 3, DSref.Nstages)
        ElseIf CBX_SEM_SH_ExcSteps.SelectedIndex = 2 Then
            ' Three-band case with limits at h1 and h2 below maxz/2: upper heading regions relax
            ' at ts+1, middle ones are removed for ts+1..ts+2 and relax at ts+3, lower ones are
            ' removed for ts+1..ts+4 and relax at ts+5. The middle band holds regions only when h2
            ' exceeds h1.
            Dim hsm = t.Models.Count - 1
            For msi = 0 To hsm 'deactivation of heading
                If t.Models(msi).Type = MODEL_REGION_TYPE.Headingstage Then
                    If t.Models(msi).getYc >= maxz / 2 - TXT_SEM_Seq_d_h1.Text + CDbl(t.z) Then
                        Dim tip As New MOD_Tunnels.TunnelInstanceStageProperties
                        tip.MyN = ts_TBM_step + 1
                        tip.ModelArea = msi
                        tip.hasPartialDeactivation = True
                        tip.PercentDeactivation = TXT_SEM_partialDeact.Text
                        t.StageParam.Add(tip)
                    ElseIf t.Models(msi).getYc >= maxz / 2 - TXT_SEM_Seq_d_h2.Text + CDbl(t.z) Then
                        t.Models(msi).DeactivateFromStage(ts_TBM_step + 1, ts_TBM_step + 2)
                        Dim tit As New MOD_Tunnels.TunnelInstanceStageProperties
                        tit.MyN = ts_TBM_step + 3
                        tit.ModelArea = msi
                        tit.hasPartialDeactivation = True
                        tit.PercentDeactivation = TXT_SEM_partialDeact.Text
                        t.StageParam.Add(tit)
                    Else
                        t.Models(msi).DeactivateFromStage(ts_TBM_step + 1, ts_TBM_step + 4)
                        Dim tite As New MOD_Tunnels.TunnelInstanceStageProperties
                        tite.MyN = ts_TBM_step + 5
                        tite.ModelArea = msi
                        tite.hasPartialDeactivation = True
                        tite.PercentDeactivation = TXT_SEM_partialDeact.Text
                        t.StageParam.Add(tite)
                    End If
                End If
            Next
            ' deactivation of midheading
            For msi = 0 To t.Models.Count - 2
                ' Support blocks follow the same bands, staying off through ts+1, ts+3 or ts+5.
                If t.Models(msi).Type = MODEL_REGION_TYPE.CutAndBraceBlock Or t.Models(msi).Type = MODEL_REGION_TYPE.ElasticSupport Then
                    Dim a As Double = t.Models(msi).GetMinY
                    If t.Models(msi).getYc > maxz / 2 - TXT_SEM_Seq_d_h1.Text + CDbl(t.z) Then
                        t.Models(msi).DeactivateFromStage(ts_TBM_step + 1, ts_TBM_step + 1)
                    ElseIf t.Models(msi).getYc > maxz / 2 - TXT_SEM_Seq_d_h2.Text + CDbl(t.z) Then
                        t.Models(msi).DeactivateFromStage(ts_TBM_step + 1, ts_TBM_step + 3)
                    Else
                        t.Models(msi).DeactivateFromStage(ts_TBM_step + 1, ts_TBM_step + 5)
                    End If
                End If
            Next
            ' The last two models are left out of the loop: the second-to-last gets the pattern
            ' the last model gets in the two-band case, and the last is off from ts+1 to the end.
            t.Models(t.Models.Count - 2).DeactivateFromStage(ts_TBM_step + 1, ts_TBM_step + 1)
            t.Models(t.Models.Count - 2).DeactivateFromStage(ts_TBM_step + 3, DSref.Nstages)
            t.Models(t.Models.Count - 1).DeactivateFromStage(ts_TBM_step + 1, DSref.Nstages) ' deactivation of supportbars in heading stage
        End If
        ' add rockbolt
        If CHK_useRockbolts.Checked Then addAllRockbolts(t)
        ' When a returned model is requested, a clone goes to tunnelinstanceref and
        ' DSref.TunnelInstances is unchanged, but any bolts above are already in
        ' DSref.SupportElements.
        If returnTunnelInstanceModel Then
            tunnelinstanceref = t.Clone(True)
        Else
            DSref.TunnelInstances.Add(t)
        End If
    End Sub
    Friend Sub addAllRockbolts(ByRef t As MOD_Tunnels.TunnelInstance)
        Dim B As Double = CDbl(TXT_SEM_HS_W.Text)
        Dim H As Double = CDbl(TXT_SEM_HS_H.Text)
        Dim bb As Double = CDbl(TXT_SEM_HS_Wb.Text)
        Dim hb As Double = CDbl(TXT_SEM_HS_Hb.Text)
        Dim kb As Double = CDbl(TXT_SEM_HS_Kb.Text)
        Dim ki As Double = CDbl(TXT_SEM_HS_Ki.Text)
        Dim rbl As Double = CDbl(TXT_SEM_Lrb.Text)
        Dim fi As Double = 0
        If ki > 0 Then
            ' fi is the rise of an arc of radius 1/ki over chord B; ki 0.2 and B 6 give 5 -
            ' sqrt(25 - 9) = 1. If B/2 exceeds 1/ki the root is NaN.
            fi = (1 / ki - Math.Sqrt((1 / Math.Pow(ki, 2)) - Math.Pow(B / 2, 2)))
        End If
        Dim maxz As Double = H + hb + fi
        Dim rbd As Double = CDbl(TXT_SEM_rockboltDepth.Text)
        ' R is derived from the base corners (±bb/2, 0) and the apex (0, H); bolts start at radius
        ' R and end at R + rbl, so each runs radially with length rbl.
        Dim R As Double = getRfrom3points(-bb / 2, 0.0#, 0.0#, H, bb / 2, 0.0#)
        ' When the bolt depth does not exceed H only the roof arc is bolted; otherwise bolts
        ' continue onto the sidewalls.
        If rbd <= H Then
            'roof bolt nodes
            Dim Rx As Double = maxz / 2 - rbd
            Dim Ry As Double = 0
            Dim Ph_l As Double = maxz / 2 - R
            Dim xroof As Double = getxFromY(Rx, R, Ry, Ph_l)
            Ph_l = R - rbd
            Rx = 0 : Ry = 0
            Dim thetaOverall As Double = getThetaOverall(xroof, Ph_l, Rx, R, R, Ry)
            ' Spacing is an arc length: Nrb bolts over 2·thetaOverall·R leave Nrb - 1 gaps, and
            ' the loop divides by R to get an angle step. thetaOverall 0.5, R 4 and Nrb 5 give
            ' spacing 1 and step 0.25 rad.
            Dim boltsphiSpacing = 2 * thetaOverall * R / (CDbl(TXT_SEM_Nrb.Text) - 1)
            Ph_l = R - rbd
            Dim phi_1st As Double = getPhiAtPoint(xroof, Ph_l, R)
            For rbi = 0 To CInt(CDbl(TXT_SEM_Nrb.Text) - 1)
                Dim rbxo As Double, rbyo As Double
                getPointAtPhi(rbxo, rbyo, R, phi_1st + rbi * boltsphiSpacing / R)
                Dim rbxf As Double, rbyf As Double
                ' Ry is reused as the outer radius for the bolt's far end.
                Ry = R + rbl
                getPointAtPhi(rbxf, rbyf, Ry, phi_1st + rbi * boltsphiSpacing / R)

                ' Both ends are shifted by maxz/2 - R, as in the sidewall layout, before the
                ' origin is added.
                rbyo = rbyo + maxz / 2 - R
                rbyf = rbyf + maxz / 2 - R

                AddRockbolt(maxz, t, TXT_SEM_Srb.Text, CBX_SEM_rockboltsection.SelectedIndex, rbxo + CDbl(TXT_SEM_xo.Text), rbyo + CDbl(TXT_SEM_zo.Text), rbxf + CDbl(TXT_SEM_xo.Text), rbyf + CDbl(TXT_SEM_zo.Text))
            Next
        Else
            ' thetaside is R times the angle getThetaOverall returns for the corner (bb/2, R - H),
            ' so it is an arc length.
            Dim thetaside As Double = R * getThetaOverall(bb / 2, R - H, 0, R, R, 0)
            Dim thetaob As Double, thetaoh As Double, bspacing1 As Double
            ' With kb nonzero only the arc is bolted: thetaoh stays 0 and 2·thetaside is split
            ' into Nrb - 1 gaps.
            If kb <> 0 Then
                thetaob = R * getThetaOverall(bb / 2, R - H, 0, R, R, 0)
                bspacing1 = thetaside / (CDbl(TXT_SEM_Nrb.Text) - 1) * 2
            Else
                ' With kb zero the wall runs straight from (B/2, base) to (bb/2, base + hb) with
                ' length thetaob. The point at fraction rd lies exactly rbd below maxz/2, and only
                ' the upper 1 - rd is bolted; H 3, hb 2 and rbd 4 give rd 0.5, so the first bolt
                ' is halfway up.
                Dim rd As Double = (hb + H - rbd) / hb
                thetaob = Math.Sqrt(Math.Pow(bb / 2 - B / 2, 2) + Math.Pow(hb, 2))
                bspacing1 = (thetaob * (1 - rd) + thetaside) / (CDbl(TXT_SEM_Nrb.Text) - 1) * 2
                ' xdist and ydist split rbl along the wall direction; swapping them with one sign
                ' flipped makes each wall bolt perpendicular to the wall with length rbl.
                Dim xdist As Double = rbl * (bb / 2 - B / 2) / Math.Sqrt(Math.Pow(hb, 2) + Math.Pow(bb / 2 - B / 2, 2))
                Dim ydist As Double = rbl * hb / Math.Sqrt(Math.Pow(hb, 2) + Math.Pow(bb / 2 - B / 2, 2))
                Dim bsides As Integer = Math.Floor((1 - rd) * thetaob / bspacing1)
                For i = 0 To bsides
                    Dim rdp As Double = i * bspacing1 / ((1 - rd) * thetaob)
                    ' When the bolted wall length is zero, i·spacing/0 would be NaN, so rdp is
                    ' forced to 0.
                    If Math.Floor((1 - rd) * thetaob / bspacing1) = 0 Then rdp = 0
                    Dim x1 As Double = B / 2 + (rd + rdp * (1 - rd)) * (bb / 2 - B / 2)
                    Dim y1 As Double = maxz / 2 - H - hb + rd * hb + rdp * (1 - rd) * hb
                    Dim x2 As Double = x1 + ydist
                    Dim y2 As Double = y1 - xdist

                    AddRockbolt(maxz, t, TXT_SEM_Srb.Text, CBX_SEM_rockboltsection.SelectedIndex, x1 + CDbl(TXT_SEM_xo.Text), y1 + CDbl(TXT_SEM_zo.Text), x2 + CDbl(TXT_SEM_xo.Text), y2 + CDbl(TXT_SEM_zo.Text))
                    ' Negating x mirrors the bolt about the tunnel axis, giving symmetric pairs.
                    x1 = -x1 : x2 = -x2
                    AddRockbolt(maxz, t, TXT_SEM_Srb.Text, CBX_SEM_rockboltsection.SelectedIndex, x1 + CDbl(TXT_SEM_xo.Text), y1 + CDbl(TXT_SEM_zo.Text), x2 + CDbl(TXT_SEM_xo.Text), y2 + CDbl(TXT_SEM_zo.Text))
                Next
                ' thetaoh is what is left of one spacing after the last wall bolt, so the spacing
                ' carries across the corner. A bolted length of 2.5 with spacing 1 puts bolts at
                ' 0, 1 and 2, and the first arc bolt 0.5 past the corner.
                thetaoh = bspacing1 - (thetaob * (1 - rd) - Math.Floor((1 - rd) * thetaob / bspacing1) * bspacing1)
            End If
            Dim phi_1st As Double = getPhiAtPoint(bb / 2, R - H, R) + thetaoh / R
            ' spans + 1 pairs fit along the arc length thetaside - thetaoh.
            Dim spans As Integer = Math.Floor((thetaside - thetaoh) / bspacing1)
            For i = 0 To spans
                Dim rbxo As Double, rbyo As Double
                getPointAtPhi(rbxo, rbyo, R, phi_1st + i * bspacing1 / R)
                Dim rbxf As Double, rbyf As Double
                getPointAtPhi(rbxf, rbyf, R + rbl, phi_1st + i * bspacing1 / R)
                rbyo = rbyo + maxz / 2 - R
                rbyf = rbyf + maxz / 2 - R
                AddRockbolt(maxz, t, TXT_SEM_Srb.Text, CBX_SEM_rockboltsection.SelectedIndex, rbxo + CDbl(TXT_SEM_xo.Text), rbyo + CDbl(TXT_SEM_zo.Text), rbxf + CDbl(TXT_SEM_xo.Text), rbyf + CDbl(TXT_SEM_zo.Text))
                rbxo = -rbxo
                rbxf = -rbxf
                AddRockbolt(maxz, t, TXT_SEM_Srb.Text, CBX_SEM_rockboltsection.SelectedIndex, rbxo + CDbl(TXT_SEM_xo.Text), rbyo + CDbl(TXT_SEM_zo.Text), rbxf + CDbl(TXT_SEM_xo.Text), rbyf + CDbl(TXT_SEM_zo.Text))
            Next
        End If

    End Sub
    ''' <summary>
    ''' Turns one bolt into a tieback element tied to the tunnel's tag, starting at (xo, yo); H
    ''' receives maxz and spacing receives text converted implicitly.
    ''' </summary>
    Friend Sub AddRockbolt(ByRef H As Double, ByRef tunnel As MOD_Tunnels.TunnelInstance, ByRef spacing As Double, ByRef section As Integer, ByVal xo As Double, ByVal yo As Double, ByVal xf As Double, ByVal yf As Double)
        Dim s As New MOD_SupportElement.SupportElement
        s.ConnectStartItemTag = tunnel.Tag
        s.ConnectionTypeStart = -1
        s.Type = MOD_SupportElement.SupportElement.Type_Tieback
        s.x1 = xo
        s.z1 = yo
        s.Lfree = 0.2
        ' Fixed length is the bolt length minus the 0.2 free length, rounded to whole units; a 4.3
        ' bolt gives 4.
        s.Lfix = Math.Round(Math.Abs(Math.Sqrt((((xo - xf) ^ 2) + ((yo - yf) ^ 2)))) - s.Lfree, 0)
        ' The angle from FindAnglefromX is converted from radians to degrees and then turned by
        ' 180 degrees.
        Dim alfa As Double = FindAnglefromX(xf, yf, xo, yo) * 180 / Math.PI
        s.Angle = alfa - 180
        s.S = spacing
        s.SectionIndex = section
        s.SetStages(DSref.GetNumberOfStages)
        s.SetSupport()
        s.Tag = DSref.TagManager.ReturnSetNextSupportElementTag
        DSref.SupportElements.Add(s)

        ' Bolts switch on at ix+2, ix+4 or ix+6 by band, one stage after the relaxation stages
        ' ts+1, ts+3 and ts+5 of the matching heading bands. yo already includes the zo offset,
        ' and the limits add tunnel.z.
        Dim ix As Integer = CBX_SEM_startingstage.SelectedIndex
        If CBX_SEM_SH_ExcSteps.SelectedIndex = 0 Then
            s.SetActive(0, ix + 1, False)
            s.SetActive(ix + 2, DSref.Nstages, True) ' the opening stage of TBM will be the first opening stage
        ElseIf CBX_SEM_SH_ExcSteps.SelectedIndex = 1 Then
            If yo > H / 2 - CDbl(TXT_SEM_Seq_s_h1.Text) + CDbl(tunnel.z) Then
                s.SetActive(0, ix + 1, False)
                s.SetActive(ix + 2, DSref.Nstages, True) ' the opening stage of TBM will be the first opening stage
            Else
                s.SetActive(0, ix + 3, False)
                s.SetActive(ix + 4, DSref.Nstages, True) ' the opening stage of TBM will be the first opening stage
            End If
        ElseIf CBX_SEM_SH_ExcSteps.SelectedIndex = 2 Then
            If yo > H / 2 - CDbl(TXT_SEM_Seq_d_h1.Text) + CDbl(tunnel.z) Then
                s.SetActive(0, ix + 1, False)
                s.SetActive(ix + 2, DSref.Nstages, True) ' the opening stage of TBM will be the first opening stage
            ElseIf yo > H / 2 - CDbl(TXT_SEM_Seq_d_h2.Text) + CDbl(tunnel.z) Then
                s.SetActive(0, ix + 3, False)
                s.SetActive(ix + 4, DSref.Nstages, True) ' the opening stage of TBM will be the first opening stage
            Else
                s.SetActive(0, ix + 5, False)
                s.SetActive(ix + 6, DSref.Nstages, True) ' the opening stage of TBM will be the first opening stage
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns H + hb plus the arc rise, or no rise when ki is zero or negative; H 3, hb 2, ki 0.2
    ''' and W 6 give 6. The function has no declared type, so it returns Object.
    ''' </summary>
    Friend Function GetMaxHsectionHS()
        Dim ki As Double = CDbl(TXT_SEM_HS_Ki.Text)
        Dim H As Double = CDbl(TXT_SEM_HS_H.Text)
        Dim hb As Double = CDbl(TXT_SEM_HS_Hb.Text)
        Dim b As Double = CDbl(TXT_SEM_HS_W.Text)
        Dim fi As Double = 0
        If ki > 0 Then
            fi = (1 / ki - Math.Sqrt((1 / Math.Pow(ki, 2)) - Math.Pow(b / 2, 2)))
        End If
        Return H + hb + fi
    End Function

End Class
