' Validates the SEM cross-section entries, redraws the SEM sketches when values or options change,
' keeps tab pages in step with combo box choices, and opens section editors before refreshing the
' combos. Each text box check runs on its Validated event. On bad input it shows a message and
' selects the box again instead of redrawing. Combo box and checkbox changes redraw only once
' HasInitialized is True, so events raised while the form is being filled in draw nothing. OK
' calls addTunnels and sets GetVals before closing, while Cancel only closes.
Imports VALRANO.SectionsTriangulator
Imports VALRANO.LinesSectionClass
Imports VALRANO.ModDXFFiles
Partial Public Class Tunnel_Wizard
    Inherits System.Windows.Forms.Form

    '-----------------------------------------semi-------------------------------------------
    Private Sub SEM_Length_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_SEM_rockboltDepth.Validated, TXT_SEM_HS_Hb.Validated, TXT_SEM_HS_Wb.Validated, TXT_SEM_HS_H.Validated, TXT_SEM_HS_W.Validated, TXT_SEM_Seq_s_h1.Validated, TXT_SEM_Seq_d_h2.Validated, TXT_SEM_Seq_d_h1.Validated, TXT_SEM_Lrb.Validated, TXT_SEM_Srb.Validated
        ' sender is late bound, so its Text is compared as a number through implicit conversion,
        ' and the IsNumeric test must come first for that comparison to hold.
        If IsNumeric(sender.text) Then
            If sender.text > 0 Then
                ' Only the rockbolt depth is checked against another value, the sum Hb + H; with
                ' Hb = 1 and H = 5, a depth of 7 is reset to 6, a message is shown, and the
                ' sketches redraw with 6.
                If (TXT_SEM_rockboltDepth.Name = sender.name) Then
                    Dim Hb As Double = CDbl(TXT_SEM_HS_Hb.Text)
                    Dim H As Double = CDbl(TXT_SEM_HS_H.Text)
                    If CDbl(TXT_SEM_rockboltDepth.Text) > Hb + H Then
                        TXT_SEM_rockboltDepth.Text = CStr(Hb + H)
                        MsgBox("value should be smaller than " & CStr(Hb + H), MsgBoxStyle.Critical)
                        drawSEMsketches()
                    Else
                        drawSEMsketches()
                    End If
                Else
                    drawSEMsketches()
                End If
            Else
                ' Zero or a negative number ends up here, and the focus goes back to the box.
                MsgBox("wrong value. add a positive numerical value.", MsgBoxStyle.Critical)
                sender.Select()
            End If
        Else
            MsgBox("wrong value. add a positive numerical value.", MsgBoxStyle.Critical)
            sender.Select()
        End If
    End Sub

    Private Sub SEM_Nrb_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_SEM_Nrb.Validated
        If IsNumeric(sender.text) Then
            Dim nrb As Integer
            ' Int32.TryParse turns away decimals such as 2.5 that IsNumeric accepts, so only whole
            ' numbers greater than zero lead to a redraw.
            If sender.text > 0 And Int32.TryParse(sender.text, nrb) Then
                drawSEMsketches()
            Else
                MsgBox("wrong value. add a positive integer value.", MsgBoxStyle.Critical)
                sender.Select()
            End If
        Else
            MsgBox("wrong value. add a positive integer value.", MsgBoxStyle.Critical)
            sender.Select()
        End If
    End Sub

    Private Sub SEM_ki_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_SEM_HS_Ki.Validated
        If IsNumeric(sender.text) Then
            If sender.text >= 0 Then
                ' A k of zero is accepted; otherwise 1/k must be greater than half of W. With W =
                ' 10, k = 0.15 gives 6.67 > 5 and passes, while k = 0.25 gives 4 and fails, and
                ' the message shows the limit 2/W = 0.2.
                If sender.text = 0 Or (1 / sender.text) > (CDbl(TXT_SEM_HS_W.Text) / 2) Then
                    drawSEMsketches()
                Else ' failed !
                    MsgBox("k value must be smaller than " & CStr(2 / CDbl(TXT_SEM_HS_W.Text)), MsgBoxStyle.Critical)
                    sender.Select()
                End If
            Else
                MsgBox("wrong value. add a positive numerical value.", MsgBoxStyle.Critical)
                sender.Select()
            End If
        Else
            MsgBox("wrong value. add a positive numerical value.", MsgBoxStyle.Critical)
            sender.Select()
        End If
    End Sub

    Private Sub SEM_kb_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_SEM_HS_Kb.Validated
        If IsNumeric(sender.text) Then
            If sender.text >= 0 Then
                ' A zero kb skips the geometric check and redraws at once.
                If sender.text = 0 Then
                    drawSEMsketches()
                Else
                    Dim R As Double = 0
                    If CDbl(TXT_SEM_HS_Ki.Text) > 0 Then R = 1 / CDbl(TXT_SEM_HS_Ki.Text) - Math.Sqrt(1 / Math.Pow(CDbl(TXT_SEM_HS_Ki.Text), 2) - Math.Pow(CDbl(TXT_SEM_HS_W.Text) / 2, 2))
                    ' b is half the length of a segment with horizontal run (Wb − W)/2 and rise
                    ' Hb; with Wb = 12, W = 10 and Hb = 2 it is sqrt(1 + 4)/2 ≈ 1.118.
                    Dim b As Double = Math.Sqrt(Math.Pow(CDbl(TXT_SEM_HS_Wb.Text) / 2 - CDbl(TXT_SEM_HS_W.Text) / 2, 2) + Math.Pow(CDbl(TXT_SEM_HS_Hb.Text), 2)) / 2
                    ' The test needs 1/kb to be greater than b, so with the numbers above kb must
                    ' be below about 0.894, the 1/b shown in the message.
                    If (1 / sender.Text) > b Then
                        drawSEMsketches()
                    Else ' failed !
                        MsgBox("k value must be smaller than " & CStr(1 / b), MsgBoxStyle.Critical)
                        sender.Select()
                    End If
                End If
            Else
                MsgBox("wrong value. add a positive numerical value.", MsgBoxStyle.Critical)
                sender.Select()
            End If
        Else
            MsgBox("wrong value. add a positive numerical value.", MsgBoxStyle.Critical)
            sender.Select()
        End If
    End Sub
    Private Sub BTNCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BTNCancel.Click
        Me.Close()
    End Sub

    Private Sub BTNOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BTNOk.Click

        ' Tunnels are added before GetVals is set and the form closes; within this file GetVals is
        ' set only here, on OK.
        addTunnels()
        GetVals = True
        Close()
    End Sub

    Private Sub BTN_TBM_EDITSECTION_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BTN_TBM_EDITSECTION.Click
        ' Math.Max turns a SelectedIndex of −1 (nothing selected) into 0, so the editor always
        ' gets an index of at least 0.
        Dim nType As Integer = Math.Max(0, CBX_TBM_finallining.SelectedIndex)
        Dim FRMLS As FRM_liningSections
        FRMLS = New FRM_liningSections(nType)
        ' The editor is modal, so the combos are reloaded only after it has closed and been
        ' disposed, and the edits then show up in the lists.
        FRMLS.ShowDialog()
        FRMLS.Dispose()
        updateLiningSectionCombos()
        NewComboboxUpdate()
    End Sub

    Private Sub CBX_tunnelType_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CBX_tunnelType.SelectedIndexChanged
        ' The combo index is used directly as the tab index, so the combo items must be in the
        ' same order as the tab pages.
        TAB_tunneltype.SelectedIndex = CBX_tunnelType.SelectedIndex
    End Sub

    Private Sub CBX_TBM_constructionMethod_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CBX_TBM_constructionMethod.SelectedIndexChanged
        TAB_tbm.SelectedIndex = CBX_TBM_constructionMethod.SelectedIndex
        ' Only indices 0 and 1 change the side picture; any other index leaves the previous image
        ' in place.
        If CBX_TBM_constructionMethod.SelectedIndex = 0 Then
            pic_tbm_side.Image = My.Resources.TBMtunnelwiz2
            pic_tbm_side.SizeMode = PictureBoxSizeMode.Zoom
        ElseIf CBX_TBM_constructionMethod.SelectedIndex = 1 Then
            pic_tbm_side.Image = My.Resources.TBMtunnelwiz1
            pic_tbm_side.SizeMode = PictureBoxSizeMode.Zoom
        End If
    End Sub

    Private Sub BTN_HDD_editsection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_HDD_editsection.Click
        ' The same pattern as the TBM editor, but the starting type comes from the pipe section
        ' combo.
        Dim nType As Integer = Math.Max(0, CBX_HDD_pipesection.SelectedIndex)
        Dim FRMLS As FRM_liningSections
        FRMLS = New FRM_liningSections(nType)
        FRMLS.ShowDialog()
        FRMLS.Dispose()
        updateLiningSectionCombos()
        NewComboboxUpdate()
    End Sub

    Private Sub CBX_SEM_shape_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CBX_SEM_shape.SelectedIndexChanged
        TAB_SEM_shape.SelectedIndex = CBX_SEM_shape.SelectedIndex
        If HasInitialized = True Then drawSEMsketches()

    End Sub

    Private Sub CBX_SEM_constructiontype_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CBX_SEM_constructiontype.SelectedIndexChanged
        TAB_SEM_constructiontype.SelectedIndex = CBX_SEM_constructiontype.SelectedIndex
        If HasInitialized = True Then drawSEMsketches()
    End Sub

    Private Sub CBX_SEM_SH_ExcSteps_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CBX_SEM_SH_ExcSteps.SelectedIndexChanged
        ' Index 0 turns off the excavation step tabs and shows the first page; a higher index n
        ' shows page n − 1.
        If CBX_SEM_SH_ExcSteps.SelectedIndex = 0 Then
            TAB_SEM_excsteps.SelectedIndex = 0
            TAB_SEM_excsteps.Enabled = False
        Else
            TAB_SEM_excsteps.Enabled = True
            TAB_SEM_excsteps.SelectedIndex = CBX_SEM_SH_ExcSteps.SelectedIndex - 1
        End If
        If HasInitialized = True Then drawSEMsketches()

    End Sub

    Private Sub CHK_useRockbolts_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CHK_useRockbolts.CheckedChanged
        ' The rockbolt group is enabled whenever the checkbox is ticked, and the sketch redraws
        ' after initialisation.
        If CHK_useRockbolts.Checked = True Then
            GRB_rockbolt.Enabled = True
        Else
            GRB_rockbolt.Enabled = False
        End If
        If HasInitialized = True Then drawSEMsketches()
    End Sub

    Private Sub BTN_SEM_editLiningSection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_SEM_editLiningSection.Click
        ' The lining editor is opened with the selected lining section index, or with 0 when
        ' nothing is selected.
        Dim nType As Integer = Math.Max(0, CBX_SEM_liningsection.SelectedIndex)
        Dim FRMLS As FRM_liningSections
        FRMLS = New FRM_liningSections(nType)
        FRMLS.ShowDialog()
        FRMLS.Dispose()
        updateLiningSectionCombos()
        NewComboboxUpdate()
    End Sub

    Private Sub BTN_SEM_editRockboltSection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_SEM_editRockboltSection.Click
        ' The tiebacks form is created with nDesignSection and then disposed, and after that the
        ' lining combos are reloaded.
        Dim FRM_rockbolt As New FRM_Tiebacks(0, nDesignSection, 0)
        FRM_rockbolt.Dispose()
        updateLiningSectionCombos()
        NewComboboxUpdate()
    End Sub

End Class
