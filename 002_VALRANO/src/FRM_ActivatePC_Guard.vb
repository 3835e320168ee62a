''' <summary>
''' Takes a software activation code and hands it to the activation library (AltPcgi), then asks
''' the program's own check (CheckEcense) again. VALlicensed is what that check answers; it stays
''' False when the dialog is cancelled or the check fails.
''' </summary>
Public Class FRM_ActivatePC_Guard

    Public VALlicensed As Boolean = False

    Public Sub New()
        InitializeComponent()
        TXT_Status.Text = If(MOD_ecense.GeneralLicStatus, "")
        Me.ShowDialog()
    End Sub

    Private Sub BTN_OK_Click(sender As Object, e As EventArgs) Handles BTN_OK.Click
        Try
            If TXT_Code.Text.Trim <> "" Then MOD_ecense.AltPcgi.UnlockApplication(TXT_Code.Text.Trim)
            VALlicensed = MOD_ecense.CheckEcense()
        Catch ex As Exception
            VALlicensed = False
        End Try
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub BTN_Cancel_Click(sender As Object, e As EventArgs) Handles BTN_Cancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

End Class
