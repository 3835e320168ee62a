''' <summary>
''' Edits bearing plate Index of the project. Opens itself; GetValues is True on OK.
''' </summary>
Friend Class FRM_BearingPlates

    Public GetValues As Boolean
    Private O As Object
    Private Stage As Integer = -1

    Public Sub New(ByRef Mode As Integer, ByVal nDS As Integer, ByVal Index As Integer, ByVal Is3D As Boolean)
        InitializeComponent()
        O = FormFieldRows.ItemAt(MOD_3D_Project.Project3D.BearingPlates, Index)
        ' A missing plate returns before ShowDialog, so no window opens and GetValues stays False.
        If O Is Nothing Then Exit Sub
        FormFieldRows.ShowObject(DGV, O, Stage)
        ' ShowDialog blocks, so by the time New returns, the caller can read GetValues.
        Me.ShowDialog()
    End Sub

    Private Sub BTN_OK_Click(sender As Object, e As EventArgs) Handles BTN_OK.Click
        ' The rows are read back with the same Stage used to show them, before the dialog closes.
        O = FormFieldRows.WriteObject(DGV, O, Stage)
        GetValues = True
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub BTN_Cancel_Click(sender As Object, e As EventArgs) Handles BTN_Cancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

End Class
