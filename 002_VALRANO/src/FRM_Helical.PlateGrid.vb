' Edits the helical plates of the tieback selected in LST_Tiebacks, stored in the Htemp array,
' through a checkbox, the DGV_Plates grid and add and delete buttons, and sets kT from a context
' menu. Grid edits reach MyPlates one cell at a time on CellValidated; when the grid loses
' validation focus the whole list is rebuilt from its rows, and Nhelix and TXT_Nhelix are updated
' to match. The add and delete buttons change MyPlates and then redraw the grid through UpdateDGV.
' The shared DGV_PlatesIsUpdating flag stops cell events from writing into Htemp while the tieback
' list is reloaded.
Imports System.Windows.Forms

Partial Public Class FRM_Helical
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The helix count comes from the text box, and the plate list is grown or trimmed to match it.
    ''' CInt runs first inside the Try, so non-numeric text throws before any change is made.
    ''' </summary>
    Private Sub CHK_UseDifferentPlates_Clicked(sender As Object, e As System.EventArgs) Handles CHK_UseDifferentPlates.Click

        Dim HelixCount As New Integer


        ' SelectedIndex is -1 when no tieback is selected, so Htemp(nTie) throws inside the Try
        ' and the redraw at the end is skipped.
        Dim nTie As Integer = LST_Tiebacks.SelectedIndex

        Try
            HelixCount = CInt(TXT_Nhelix.Text)

            ' HelixCount becomes the last plate index: text "3" gives 2, meaning plates 0 to 2.
            HelixCount = HelixCount - 1
            Htemp(nTie).UseDifferentPlates = CHK_UseDifferentPlates.Checked

            If CHK_UseDifferentPlates.Checked Then
                Dim IndexOld As Integer = Htemp(nTie).MyPlates.Count - 1

                If HelixCount > Htemp(nTie).MyPlates.Count - 1 Then

                    ' Each new plate copies the old last plate. With one plate and text "3",
                    ' plates 1 and 2 are added as copies of plate 0.
                    For n = IndexOld + 1 To HelixCount
                        Htemp(nTie).MyPlates.Add(New Helical_Plate)
                        Htemp(nTie).MyPlates(IndexOld).CopyTo(Htemp(nTie).MyPlates(n))

                    Next

                ElseIf HelixCount < IndexOld Then

                    ' Removal runs downward so each RemoveAt leaves the lower indices still to be
                    ' removed in place. With IndexOld 4 and HelixCount 1, it removes 4, 3 and then
                    ' 2.
                    For n = IndexOld To HelixCount + 1 Step -1
                        Htemp(nTie).MyPlates.RemoveAt(n)
                    Next
                End If
            Else
                ' Turning the option off collapses the list to a single copy of plate 0. If the
                ' list is empty this throws, and UseDifferentPlates has already been set by then.
                Dim temp As New Helical_Plate
                Htemp(nTie).MyPlates(0).CopyTo(temp)
                Htemp(nTie).MyPlates.Clear()
                Htemp(nTie).MyPlates.Add(temp)

            End If

        Catch ex As Exception

        End Try

        ' The form is redrawn even when parsing failed, as long as a tieback is selected.
        If nTie >= 0 Then UpdateHelicalForm(Htemp(nTie), 0)

    End Sub


    Private Sub DGV_MultiR_CellValidating(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellValidatingEventArgs) Handles DGV_Plates.CellValidating


    End Sub

    Private Sub DGV_MultiR_CellValidated(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DGV_Plates.CellValidated

        ' The flag is raised during a programmatic reload so that refilled cells are not written
        ' back into Htemp.
        If DGV_PlatesIsUpdating Then Exit Sub

        Dim tieIndex As Integer = LST_Tiebacks.SelectedIndex
        Dim i As Integer
        ' When nothing is selected, the index -1 is clamped to 0, so edits go to the first
        ' tieback.
        tieIndex = Math.Max(tieIndex, 0)
        Dim j As Integer
        j = e.RowIndex
        i = e.ColumnIndex
        ' Negative indices come from header cells, which do not map to a plate.
        If i < 0 Or j < 0 Then Exit Sub
        Dim NewCellValue As String = Nothing
        Try
            NewCellValue = CStr(DGV_Plates(i, j).Value)
        Catch ex As Exception

        End Try


        Try

            ' Columns map in order to Dh, S, Th, AhelixEffective and Qs. If ValidatePositiveNumber
            ' or CDbl throws, the Catch skips the assignment and the plate keeps its old value.
            Select Case i
                Case 0
                    ValidatePositiveNumber(NewCellValue)
                    Htemp(tieIndex).MyPlates(j).Dh = CDbl(NewCellValue)
                Case 1
                    ValidatePositiveNumber(NewCellValue)
                    Htemp(tieIndex).MyPlates(j).S = CDbl(NewCellValue)
                Case 2
                    ValidatePositiveNumber(NewCellValue)
                    Htemp(tieIndex).MyPlates(j).Th = CDbl(NewCellValue)

                Case 3
                    ValidatePositiveNumber(NewCellValue)
                    Htemp(tieIndex).MyPlates(j).AhelixEffective = CDbl(NewCellValue)

                Case 4
                    ValidatePositiveNumber(NewCellValue)
                    Htemp(tieIndex).MyPlates(j).Qs = CDbl(NewCellValue)

            End Select

        Catch ex As Exception

        End Try

    End Sub

    Private Sub DGR_DataError(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewDataErrorEventArgs) Handles DGV_Plates.DataError

    End Sub

    Private Sub DGR_MultiR_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles DGV_Plates.Validated

        nLST = LST_Tiebacks.SelectedIndex
        Try


            Dim NewPlates As Integer = DGV_Plates.Rows.Count
            ' Every cell is checked before anything changes, so one cell that makes
            ' ValidatePositiveNumber throw aborts the rebuild and leaves MyPlates untouched.
            For row As Integer = 0 To NewPlates - 1
                For col As Integer = 0 To 4
                    ValidatePositiveNumber(CStr(DGV_Plates(col, row).Value))
                Next
            Next
            Htemp(nLST).Nhelix = NewPlates
            TXT_Nhelix.Text = NewPlates

            ' The plates are rebuilt as new objects. Only the five grid columns are filled, and no
            ' other values are copied from the old plates.
            Htemp(nLST).MyPlates.Clear()
            Dim i As Integer
            For i = 0 To NewPlates - 1
                Htemp(nLST).MyPlates.Add(New VALRANO.Helical_Plate)
                Htemp(nLST).MyPlates(i).Dh = CDbl(DGV_Plates(0, i).Value)
                Htemp(nLST).MyPlates(i).S = CDbl(DGV_Plates(1, i).Value)
                Htemp(nLST).MyPlates(i).Th = CDbl(DGV_Plates(2, i).Value)
                Htemp(nLST).MyPlates(i).AhelixEffective = CDbl(DGV_Plates(3, i).Value)
                Htemp(nLST).MyPlates(i).Qs = CDbl(DGV_Plates(4, i).Value)
            Next


        Catch ex As Exception

        End Try


    End Sub

    Private Sub DGR_MultiR_UserAddingROw(ByVal sender As Object, ByVal e As System.EventArgs) Handles DGV_Plates.UserAddedRow

    End Sub


    Private Sub BTN_AddPlate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_AddPlate.Click


        Dim NplatesNew As Integer
        nLST = LST_Tiebacks.SelectedIndex

        Try
            Dim j As Integer

            ' j is the index of the last plate, and the appended plate is a copy of it. Two plates
            ' give j=1, a new plate at index 2, and Nhelix=3.
            NplatesNew = Htemp(nLST).MyPlates.Count - 1
            j = NplatesNew
            NplatesNew = NplatesNew + 1

            Dim mycopy As New Helical_Plate
            Htemp(nLST).MyPlates.Add(mycopy)

            Htemp(nLST).MyPlates(j).CopyTo(Htemp(nLST).MyPlates(NplatesNew))
            Htemp(nLST).Nhelix = NplatesNew + 1


        Catch ex As Exception

        End Try


        ' The redraw sits outside the Try, so the grid shows the list even when the add step
        ' failed.
        UpdateDGV(Htemp(nLST))


    End Sub

    Private Sub BTN_DelPlate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_DelPlate.Click

        Try


            ' The grid row holding the current cell is deleted, which relies on row index matching
            ' plate index. A Nothing CurrentRow throws into the Catch.
            Dim DelRow As Integer = DGV_Plates.CurrentRow.Index

            Dim NplatesNew As Integer = Htemp(nLST).MyPlates.Count - 1
            ' The last remaining plate is never removed. The Throw skips straight to the Catch.
            If NplatesNew = 0 Then Throw New Exception

            Htemp(nLST).MyPlates.RemoveAt(DelRow)
            Htemp(nLST).Nhelix = Htemp(nLST).MyPlates.Count


        Catch ex As Exception

        End Try

        ' This uses nLST as it was last set by another handler, because this method does not read
        ' the selection itself.
        UpdateDGV(Htemp(nLST))


    End Sub


    Private Sub BTN_KT_EST_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_KT_EST.Click
        ' The menu position is relative to the form, built by summing the offsets of the tab
        ' control, the group box and the button. The X value places it just right of the button.
        Dim xpos As Integer = TabControl1.Location.X + GRB_Torque.Location.X + sender.location.x + 2 + sender.width
        Dim ypos As Integer = TabControl1.Location.Y + GRB_Torque.Location.Y + sender.location.y + 23
        Try
            CNTM_Kt.Show(Me, xpos, ypos)

        Catch ex As Exception

        End Try


    End Sub


    Private Sub InchKt10ftToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles InchKt10ftToolStripMenuItem.Click, InchKt9ft30mToolStripMenuItem.Click, InchKt8ft26mToolStripMenuItem.Click, InchKt7ft23mToolStripMenuItem.Click, NCClayKt10ft33mToolStripMenuItem.Click, OCClayKt12ftToolStripMenuItem.Click, SensitiveClayKt10ftToolStripMenuItem.Click, SandsKt12ft396mToolStripMenuItem.Click
        nLST = LST_Tiebacks.SelectedIndex
        Try
            ' Each of the eight menu items stores its kT value in Tag.
            Dim K As Double = CDbl(sender.Tag)
            If Project3D.GeneralInfo.UnitSystem > 1 Then
                ' For unit systems above 1, K is multiplied by UnitConvert(UnitSystem-1).L divided
                ' by UnitConvert(0).L, and then rounded to 3 decimals.
                K = K * (1 / (UnitConvert(0).L / UnitConvert(Project3D.GeneralInfo.UnitSystem - 1).L))
            End If
            Htemp(nLST).kT = Math.Round(K, 3)
            TXT_Kt.Text = Htemp(nLST).kT
        Catch ex As Exception

        End Try
    End Sub

    Private Sub BTN_Magnum_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BTN_Magnum.Click
        ' Any failing statement is skipped and execution continues with the next one.
        On Error Resume Next
        Dim Mymsg As String
        Dim UserChoice As Integer
        Mymsg = "Select yes to replace all sections with Magnum Piering helical anchors." & vbCrLf
        UserChoice = MsgBox(Mymsg, MsgBoxStyle.YesNoCancel, MyProgName & ":  replace all sections with Magnum Piering?")
        ' Yes calls SetOnlyMagnum, No calls Import_Magnum, and Cancel changes nothing, though the
        ' list below is still rebuilt.
        Select Case UserChoice
            Case MsgBoxResult.Yes
                SetOnlyMagnum(Htemp, Project3D.GeneralInfo)
            Case MsgBoxResult.No
                Import_Magnum(Htemp, Project3D.GeneralInfo.UnitSystem)
            Case Else
        End Select

        ' The flag stays raised while the list is cleared, refilled and reselected, so grid cell
        ' events triggered by these steps do not write into Htemp.
        DGV_PlatesIsUpdating = True
        LST_Tiebacks.Items.Clear()
        ' UserChoice is reused to hold the upper bound of Htemp.
        UserChoice = Htemp.GetUpperBound(0)
        For i = 0 To UserChoice
            LST_Tiebacks.Items.Add(Htemp(i).Name)
        Next
        LST_Tiebacks.SelectedIndex = 0
        DGV_PlatesIsUpdating = False

    End Sub

    Private Sub CHK_UseWire_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CHK_UseWire.Click
        On Error Resume Next
        Dim tieIndex As Integer = LST_Tiebacks.SelectedIndex
        ' With no selection, the index -1 fails, and that error is skipped without effect.
        Htemp(tieIndex).MyTB.UseWire = CHK_UseWire.Checked
    End Sub

    Public Sub Form_loading(sender As Object, e As EventArgs) Handles MyBase.Load

        VoiceOffForForm = True   'stop the voice feed back capability
    End Sub

    Public Sub Form_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        ' VoiceOffForForm stays True from load until the form is hidden.
        If Visible = False Then VoiceOffForForm = False
    End Sub

End Class
