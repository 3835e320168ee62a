' Handles the helical-anchor form's inputs for limiting stress, densification, adhesion, capacity,
' allowable stress and colors, along with its add, delete, OK and cancel buttons. Most text boxes
' work in two steps. First, a Validating handler checks the typed value; if anything throws, it
' cancels the focus change and shows the message through ErrorProvider1. Then a Validated handler
' clears that message and writes the number into the working array Htemp, at the index selected in
' LST_Tiebacks. The add and delete buttons keep Htemp and the list in step and record middle
' deletions in DeletedAnchors, which GetTiebackValues later uses to renumber the supports when it
' copies Htemp into Project3D.HelicalAnchors.
Partial Public Class FRM_Helical
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Recommended limits start at 0.5 and 1.5. For UnitSystem above 1 they become 25 and 100,
    ''' scaled by UnitConvert(1).s divided by the entry for the current system. With UnitSystem = 2
    ''' that ratio is 1, so 25 and 100 stay as they are. Out-of-range values only prompt: answering
    ''' No keeps the typed value, and this handler writes nothing to Htemp.
    ''' </summary>
    Private Sub TXT_sve_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_SVElimit.Validating
        Try
            Dim nTieback As Integer = LST_Tiebacks.SelectedIndex
            Dim ss1 As Double
            Dim ss2 As Double = 1.5
            ss1 = 0.5
            Dim msg As String
            If Project3D.GeneralInfo.UnitSystem > 1 Then
                ss1 = 25
                ss2 = 100
                ss1 = ss1 * UnitConvert(1).s / UnitConvert(Project3D.GeneralInfo.UnitSystem - 1).s
                ss2 = ss2 * UnitConvert(1).s / UnitConvert(Project3D.GeneralInfo.UnitSystem - 1).s
            End If
            MOD_DesignSections.ValidatePositiveNumber(sender)
            ' Both checks compare against this originally typed number, so accepting the upper
            ' replacement does not trigger the lower prompt. Since ss1 is set below ss2 in both
            ' branches, at most one prompt appears.
            Dim sve As Double = sender.text
            If ss2 < sve Then
                msg = "If used, a typical max recommended limiting vertical stress is " & ss2 & " " & Project3D.GeneralInfo.UnitS & vbCrLf
                msg = msg & "Would you like to use this value?"
                Dim nres As Integer = MsgBox(msg, MsgBoxStyle.YesNo, "Recommendation: Possible unreasonable value")
                If nres = vbYes Then
                    sender.text = ss2
                End If
            End If
            If ss1 > sve Then
                msg = "If used, a typical min recommended limiting vertical stress is " & ss1 & " " & Project3D.GeneralInfo.UnitS & vbCrLf
                msg = msg & "Would you like to use this value?"
                Dim nres As Integer = MsgBox(msg, MsgBoxStyle.YesNo, "Recommendation: Possible unreasonable value")
                If nres = vbYes Then
                    sender.text = ss1
                End If
            End If
        Catch ex As Exception
            ' A failure from the validation helper, the string-to-Double conversion or a thrown
            ' range message keeps focus in the box and shows that message beside it.
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' WinForms raises Validated only after Validating finished without cancelling, so this text
    ''' has already passed the checks. A failed conversion is swallowed and leaves the anchor
    ''' unchanged.
    ''' </summary>
    Private Sub TXT_CDENS_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TXT_Cdens.Validated
        ErrorProvider1.SetError(sender, "")
        Dim s As String = sender.text
        Dim nTieback As Integer
        nTieback = LST_Tiebacks.SelectedIndex
        Try
            Dim Cd As Double = CDbl(sender.Text)
            Htemp(nTieback).MyTB.Cmult = Cd
        Catch ex As Exception
        End Try
    End Sub
    Private Sub TXT_CDENS_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_Cdens.Validating
        Try
            MOD_DesignSections.ValidatePositiveNumber(sender)
            Dim cd As Double = sender.Text
            If cd > 3 Then
                Dim msg As String = "Typical densification factors are less than 3" & vbCrLf
                msg = msg & "Do you want to keep " & cd & "?"
                Dim nret As Integer = MsgBox(msg, MsgBoxStyle.OkCancel, MyProgName & ": Unreasonable densification factor")
                ' MsgBox returns 1 for OK, so OK keeps a factor above 3. Cancel throws the prompt
                ' text, which the Catch turns into a cancelled validation showing that text.
                If nret = 1 Then
                Else
                    Throw New System.Exception(msg)
                End If
            End If
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub
    Private Sub TXT_CA1_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TXT_Ca1.Validated
        ErrorProvider1.SetError(sender, "")
        Dim s As String = sender.text
        Dim nTieback As Integer = LST_Tiebacks.SelectedIndex
        Try
            Dim Ca1 As Double = CDbl(sender.Text)
            Htemp(nTieback).MyTB.aC1 = Ca1
        Catch ex As Exception
        End Try
    End Sub
    Private Sub TXT_CA1_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_Ca1.Validating
        Dim ua As Double
        Try
            MOD_DesignSections.ValidatePositiveNumber(sender)
            Dim ca1 As Double = sender.Text
            ' A value of exactly 1 passes; only values above 1 are rejected.
            If ca1 > 1 Then
                Dim msg As String = "Adhesion factor has to be smaller than 1"
                Throw New System.Exception(msg)
            End If
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub
    Private Sub TXT_CA2_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TXT_Ca2.Validated
        ErrorProvider1.SetError(sender, "")
        Dim s As String = sender.text
        Dim nTieback As Integer = LST_Tiebacks.SelectedIndex
        Try
            Dim Ca2 As Double = CDbl(sender.Text)
            Htemp(nTieback).MyTB.aC2 = Ca2
        Catch ex As Exception
        End Try
    End Sub
    Private Sub TXT_CA2_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_Ca2.Validating
        Dim ua As Double
        Try
            MOD_DesignSections.ValidatePositiveNumber(sender)
            Dim ca1 As Double = sender.Text
            ' Same rule as the first adhesion factor: values above 1 are rejected, and 1 itself is
            ' accepted.
            If ca1 > 1 Then
                Dim msg As String = "Adhesion factor has to be smaller than 1"
                Throw New System.Exception(msg)
            End If
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub
    Private Sub TXT_Clim1_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TXT_Clim1.Validated
        ErrorProvider1.SetError(sender, "")
        Dim s As String = sender.text
        Dim nTieback As Integer = LST_Tiebacks.SelectedIndex
        Try
            Dim Clim1 As Double = CDbl(sender.Text)
            Htemp(nTieback).MyTB.Clim1 = Clim1
        Catch ex As Exception
        End Try
    End Sub
    Private Sub TXT_Clim1_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_Clim1.Validating
        Try
            ' The other limit is read first. If TXT_Clim2 holds no number, this conversion throws
            ' and this box is rejected with that message, even when its own value is fine.
            Dim Clim2 As Double = CDbl(TXT_Clim2.Text)
            MOD_DesignSections.ValidatePositiveNumber(sender)
            Dim Clim1 As Double = sender.Text
            ' Equal limits pass both this check and the matching one in TXT_Clim2_Validating.
            If Clim1 > Clim2 Then
                Dim msg As String = "Limite Clim1 must be smaller than " & Clim2
                Throw New System.Exception(msg)
            End If
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub
    Private Sub TXT_Clim2_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TXT_Clim2.Validated
        ErrorProvider1.SetError(sender, "")
        Dim s As String = sender.text
        Dim nTieback As Integer = LST_Tiebacks.SelectedIndex
        Try
            Dim Clim2 As Double = CDbl(sender.Text)
            Htemp(nTieback).MyTB.Clim2 = Clim2
        Catch ex As Exception
        End Try
    End Sub
    Private Sub TXT_Clim2_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_Clim2.Validating
        Try
            ' Mirror of the Clim1 check: a missing or non-numeric Clim1 also blocks leaving this
            ' box.
            Dim Clim1 As Double = CDbl(TXT_Clim1.Text)
            MOD_DesignSections.ValidatePositiveNumber(sender)
            Dim Clim2 As Double = sender.Text
            If Clim2 < Clim1 Then
                Dim msg As String = "Limit Clim2 must be greater than " & Clim1
                Throw New System.Exception(msg)
            End If
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub
    Private Sub CHK_UserGeoCap_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CHK_UserGeoCap.Click
        ' Checked converts to -1 or 0, and CBool turns it back into True or False. EnableItems
        ' then receives the updated anchor, so the form can react to the new setting.
        Dim ucgeom As Integer = sender.Checked
        Dim nTieback As Integer = LST_Tiebacks.SelectedIndex
        Htemp(nTieback).MyTB.UserGeoCap = CBool(ucgeom)
        EnableItems(Htemp(nTieback))
    End Sub
    Private Sub TXT_FmaxGEO_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TXT_FmaxGeo.Validated
        ErrorProvider1.SetError(sender, "")
        Dim s As String = sender.text
        Dim nTieback As Integer = LST_Tiebacks.SelectedIndex
        ' Reached only after TXT_FmaxGEO_Validating accepted the text, so the conversion works on
        ' a value the helper already passed.
        Htemp(nTieback).MyTB.FmaxGEO = CDbl(sender.Text)
    End Sub
    Private Sub TXT_FmaxGEO_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_FmaxGeo.Validating
        Try
            MOD_DesignSections.ValidatePositiveNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub
    Private Sub TXT_FallGEO_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TXT_FallGeo.Validated
        ErrorProvider1.SetError(sender, "")
        Dim s As String = sender.text
        Dim nTieback As Integer = LST_Tiebacks.SelectedIndex
        Htemp(nTieback).MyTB.FallGEO = CDbl(sender.Text)
    End Sub
    Private Sub TXT_FallGEO_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_FallGeo.Validating
        Try
            MOD_DesignSections.ValidatePositiveNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    Private Sub TXT_AllSTR_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TXT_Allfactor.Validated
        ErrorProvider1.SetError(sender, "")
        Dim s As String = sender.text
        Dim nTieback As Integer = LST_Tiebacks.SelectedIndex

        Htemp(nTieback).MyTB.AllSTR = CDbl(sender.Text)
    End Sub
    Private Sub TXT_AllSTR_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_Allfactor.Validating
        Try
            MOD_DesignSections.ValidatePositiveNumber(sender)
            Dim alSTR As Double = sender.text
            ' Values above 1 are errors. Values between 0.65 and 1, including 1 itself, only
            ' prompt. For 0.8, OK replaces the text with 0.65 and Cancel keeps 0.8.
            If alSTR > 1 Then
                Throw New System.Exception("Factor must be less than 1")
            End If
            If alSTR > 0.65 Then
                Dim msg As String = "Typical allowable stress factors are smaller than 0.65" & vbCrLf
                msg = msg & "Do you want to use 0.65?"
                Dim nret As Integer = MsgBox(msg, MsgBoxStyle.OkCancel, MyProgName & ": WARNING HIGH ALLOWABLE STRESS FACTOR")
                If nret = vbOK Then
                    sender.TEXT = 0.65
                End If
            End If
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub
    Private Sub BTN_FixColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_FixColor.Click
        Dim MyColor As New ColorDialog
        Dim nTieback As Integer = LST_Tiebacks.SelectedIndex
        MyColor.AllowFullOpen = False
        MyColor.ShowHelp = True
        ' The dialog is seeded with the button's current color because its result is not checked.
        ' After Cancel, Color still holds this seed, so the button and the anchor keep their
        ' color.
        MyColor.Color = BTN_FixColor.BackColor
        MyColor.ShowDialog()
        BTN_FixColor.BackColor = MyColor.Color
        Htemp(nTieback).MyTB.FixColor = BTN_FixColor.BackColor
    End Sub
    Private Sub BTN_FreeColor_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_FreeColor.Click
        Dim MyColor As New ColorDialog
        Dim nTieback As Integer = LST_Tiebacks.SelectedIndex
        MyColor.AllowFullOpen = False
        MyColor.ShowHelp = True
        MyColor.Color = BTN_FreeColor.BackColor
        MyColor.ShowDialog()
        BTN_FreeColor.BackColor = MyColor.Color
        ' The free-length color is stored as StrandColor on the selected anchor, with the same
        ' cancel behaviour as the fixed-length color.
        Htemp(nTieback).MyTB.StrandColor = BTN_FreeColor.BackColor
    End Sub
    Private Sub TXT_EMOD_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TXT_Emod.Validated
        ErrorProvider1.SetError(sender, "")
        Dim s As String = sender.text
        Dim nTieback As Integer = LST_Tiebacks.SelectedIndex
        Try
            Dim EMOD As Double = CDbl(sender.Text)
            ' Unlike the other inputs, this value is stored on the Helical_Anchor itself rather
            ' than on its MyTB.
            Htemp(nTieback).ElasticModification = EMOD
        Catch ex As Exception
        End Try
    End Sub
    Private Sub TXT_EMOD_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_Emod.Validating
        Dim ua As Double
        Dim msg As String
        Dim i As Integer
        Try
            ' The helper receives the bounds 0 and 300 and a percent label. A value it accepts
            ' above 10 still needs Yes, and No rejects it with the prompt text as the error.
            MOD_DesignSections.ValidateNumber(sender, 0, 300, "%")
            Dim EMOD As Double = sender.Text

            If EMOD > 10 Then
                msg = "Typical modifications smaller than 10%" & vbCrLf
                msg = msg & "Do you want to keep " & EMOD & "?"
                Dim nret As Integer = MsgBox(msg, MsgBoxStyle.YesNo, MyProgName & ": Unreasonable factor")
                If nret = vbYes Then
                Else
                    Throw New System.Exception(msg)
                End If
            End If
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub
    Private Sub BTNNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RBTN_New1.Click
        Try
            ' Appending needs at least one existing anchor, because the new entry copies the
            ' settings of the previous last one at ipos - 1. With anchors 0 to 2, the new one
            ' lands at index 3, is named Helical 4 and is added to the list and selected.
            Dim ipos As Integer = Htemp.GetUpperBound(0)
            ipos = ipos + 1
            ReDim Preserve Htemp(ipos)
            Htemp(ipos) = New Helical_Anchor
            Htemp(ipos).Copy(Htemp(ipos - 1), Htemp(ipos))
            Htemp(ipos).Name = "Helical " & (ipos + 1)
            LST_Tiebacks.Items.Add(Htemp(ipos).Name)
            LST_Tiebacks.SelectedIndex = ipos
        Catch ex As Exception
        End Try
    End Sub


    Private Sub RBTN_Delete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RBTN_Delete1.Click
        Try
            Dim n As Integer = LST_Tiebacks.SelectedIndex
            Dim i, ipos As Integer
            ipos = Htemp.GetUpperBound(0)
            ' Deleting is allowed only while more than one anchor exists, so this button never
            ' empties Htemp.
            If ipos > 0 Then
                Dim msg As String = "This action will erase this section." & vbCrLf
                msg = msg & "Would you like to proceed?"
                Dim nret As Integer = MsgBox(msg, MsgBoxStyle.YesNo, "WARNING: DELETE SECTION?")
                If nret = vbYes Then
                Else
                    Return
                End If

                ' Removing the last anchor shifts nothing, so it is not recorded in
                ' DeletedAnchors. Supports still pointing at it are later clamped onto the new
                ' last anchor in GetTiebackValues.
                If n = ipos Then
                    ipos = ipos - 1
                    ReDim Preserve Htemp(ipos)
                    LST_Tiebacks.Items.RemoveAt(n)
                    LST_Tiebacks.SelectedIndex = ipos
                    Return
                End If
                ' For a middle anchor, the later entries slide down one slot and n is recorded so
                ' their supports can follow. With anchors 0 to 3 and n = 1, anchors 2 and 3 move
                ' to 1 and 2, the array shrinks to 0 to 2, DeletedAnchors receives 1 and the list
                ' selects index 2, the new last anchor.
                For i = n To ipos - 1
                    Htemp(i) = Htemp(i + 1)
                Next
                ipos = ipos - 1
                ReDim Preserve Htemp(ipos)
                DeletedAnchors.Add(n)
                LST_Tiebacks.Items.RemoveAt(n)
                LST_Tiebacks.SelectedIndex = ipos
            End If
        Catch ex As Exception
        End Try
    End Sub
    Private Sub BTNOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTNOk.Click
        ' When results exist, OK marks the current section and its current stage as not calculated
        ' and sets GetValues. Cancel leaves GetValues and the flags as they were. In every branch
        ' the form is hidden rather than closed, so its fields stay readable afterwards.
        If IsCalculated Then
            Dim msg As String
            With Project3D
                ' LangNumber 1 selects the Italian wording of the same warning; both branches do
                ' identical work.
                If LangNumber = 1 Then
                    msg = "Questa azione cancellerà i risultati dell' analisi precedente." & vbCrLf
                    msg = msg & "Si desidera procedere?"
                    Dim nret As Integer = MsgBox(msg, MsgBoxStyle.OkCancel, MyProgName & ":  Avviso")
                    If nret = vbOK Then
                        GetValues = True
                        .DesignSections(nSectionCur).IsCalculated = False
                        .DesignSections(nSectionCur).Stages(.DesignSections(nSectionCur).StageCur).IsCalculated = False
                    End If
                Else
                    msg = "This action will reset project results." & vbCrLf
                    msg = msg & "Do you want to proceed?"
                    Dim nret As Integer = MsgBox(msg, MsgBoxStyle.OkCancel, MyProgName & ": WARNING")
                    If nret = vbOK Then
                        GetValues = True
                        .DesignSections(nSectionCur).IsCalculated = False
                        .DesignSections(nSectionCur).Stages(.DesignSections(nSectionCur).StageCur).IsCalculated = False
                    End If
                End If
            End With

        Else
            GetValues = True
        End If
        Me.Hide()
    End Sub
    Private Sub BTNCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTNCancel.Click
        ' Clearing GetValues is the only effect; this handler copies none of the Htemp edits
        ' anywhere.
        GetValues = False
        Me.Hide()
    End Sub
    ''' <summary>
    ''' Every working anchor is copied into a fresh Helical_Anchor in Project3D.HelicalAnchors,
    ''' which is resized to match Htemp. Then the helical isolated-anchor supports in p3 are
    ''' renumbered, so the support indices match the packed array.
    ''' </summary>
    Private Sub GetTiebackValues(ByRef p3 As Project3D_Deep)
        Dim nTieback As Integer = Htemp.GetUpperBound(0)
        Dim i, iSec, j As Integer
        ReDim Preserve Project3D.HelicalAnchors(nTieback)
        For i = 0 To nTieback
            Project3D.HelicalAnchors(i) = New Helical_Anchor
            Htemp(i).Copy(Htemp(i), Project3D.HelicalAnchors(i))
        Next
        Try
            ' With anchors 0 to 4, deleting index 1 twice leaves DeletedAnchors as 1, 1 and
            ' nTieback as 2. A support at 4 goes to 3 and then to 2, which is where the old anchor
            ' 4 now sits.
            Dim ss As Integer = p3.DesignSections.GetUpperBound(0)
            For iSec = 0 To ss
                ' Each section has its own Try, so an error abandons only the rest of that
                ' section. The outer Try swallows a failure in reading the section bounds.
                Try
                    If p3.DesignSections(iSec).Supports.Count > 0 Then
                        For j = 0 To p3.DesignSections(iSec).Supports.Count - 1
                            If p3.DesignSections(iSec).Supports(j).Type = SupportType.Anchor_Isolated Then
                                If p3.DesignSections(iSec).Supports(j).IsHelicalAnchor Then     'verifichiamo se appartiene a questa categoria
                                    ' Each deletion moved the later anchors down one slot, so
                                    ' the supports on them move down with them. Indices still
                                    ' past the new last anchor (the last one deleted) are
                                    ' clamped onto it.
                                    For Each iDel As Integer In DeletedAnchors
                                        If p3.DesignSections(iSec).Supports(j).Index > iDel Then p3.DesignSections(iSec).Supports(j).Index -= 1
                                    Next
                                    p3.DesignSections(iSec).Supports(j).Index = Math.Min(p3.DesignSections(iSec).Supports(j).Index, nTieback)
                                End If
                            End If
                        Next
                    End If
                Catch ex As Exception
                End Try
            Next
        Catch ex As Exception
        End Try
    End Sub
    Private Sub CHK_UseDifferentPlates_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CHK_UseDifferentPlates.CheckedChanged
        ' The plate table and the single-plate panel are shown alternately, so exactly one of them
        ' is visible after each change of the box.
        Panel_PlateTable.Visible = CHK_UseDifferentPlates.Checked
        If CHK_UseDifferentPlates.Checked Then
            Panel_Plate_Single.Visible = False
        Else
            Panel_Plate_Single.Visible = True
        End If
    End Sub
End Class
