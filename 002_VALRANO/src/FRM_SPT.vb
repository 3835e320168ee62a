''' <summary>
''' Picks and edits an SPT record of the project, starting at Index (the first when -1). Edits are
''' kept when another record is picked. Opens itself; GetValues is True on OK.
''' </summary>
Friend Class FRM_SPT

    Public GetValues As Boolean
    Private O As Object
    Private Stage As Integer = -1
    Private nSelected As Integer

    Public Sub New(ByVal nDS As Integer, ByVal Index As Integer)
        InitializeComponent()
        For Each R In MOD_3D_Project.Project3D.SPT_Records : CBX_Record.Items.Add(R.Name & "") : Next
        nSelected = Math.Max(0, Math.Min(Index, CBX_Record.Items.Count - 1))
        O = FormFieldRows.ItemAt(MOD_3D_Project.Project3D.SPT_Records, nSelected)
        If O IsNot Nothing Then CBX_Record.SelectedIndex = nSelected
        If O Is Nothing Then Exit Sub
        FormFieldRows.ShowObject(DGV, O, Stage)
        Me.ShowDialog()
    End Sub

    Private Sub BTN_OK_Click(sender As Object, e As EventArgs) Handles BTN_OK.Click
        FormFieldRows.WriteObject(DGV, O, Stage)
        GetValues = True
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub BTN_Cancel_Click(sender As Object, e As EventArgs) Handles BTN_Cancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub CBX_Record_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_Record.SelectedIndexChanged
        If O Is Nothing OrElse CBX_Record.SelectedIndex = nSelected Then Exit Sub
        FormFieldRows.WriteObject(DGV, O)
        nSelected = CBX_Record.SelectedIndex
        O = FormFieldRows.ItemAt(MOD_3D_Project.Project3D.SPT_Records, nSelected)
        FormFieldRows.ShowObject(DGV, O)
    End Sub

End Class
