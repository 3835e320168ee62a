''' <summary>
''' Takes a text describing the soil layers. On OK EraseExistSoilsB tells whether the soils already
''' defined are replaced; the text stays in TXT for the caller. Opens itself.
''' </summary>
Public Class FRM_SoilsFromTextDescribe

    Public EraseExistSoilsB As Boolean
    Public GetVals As Boolean

    Public Sub New(Optional ByVal FromWizard As Boolean = False)
        InitializeComponent()
        Me.ShowDialog()
    End Sub

    Private Sub BTN_OK_Click(sender As Object, e As EventArgs) Handles BTN_OK.Click
        EraseExistSoilsB = CHK_Erase.Checked
        GetVals = True
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub BTN_Cancel_Click(sender As Object, e As EventArgs) Handles BTN_Cancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

End Class
