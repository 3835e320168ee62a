''' <summary>
''' Picks and edits a hydraulic waler section of the project, starting at Index. Edits are kept when
''' another section is picked. Opens itself; on OK GetValues is True and nSelected is the section.
''' </summary>
Friend Class FRM_HydraulicWaler

    Public GetValues As Boolean
    Private O As Object
    Private Stage As Integer = -1
    Public nSelected As Integer

    Public Sub New(ByRef Index As Integer)
        InitializeComponent()
        For Each H In MOD_3D_Project.Project3D.HydraulicWalers : CBX_Waler.Items.Add(H.Name & "") : Next
        nSelected = Math.Max(0, Math.Min(Index, CBX_Waler.Items.Count - 1))
        O = FormFieldRows.ItemAt(MOD_3D_Project.Project3D.HydraulicWalers, nSelected)
        If O IsNot Nothing Then CBX_Waler.SelectedIndex = nSelected
        If O Is Nothing Then Exit Sub
        FormFieldRows.ShowObject(DGV, O, Stage)
        Me.ShowDialog()
        If GetValues Then Index = nSelected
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

    Private Sub CBX_Waler_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_Waler.SelectedIndexChanged
        If O Is Nothing OrElse CBX_Waler.SelectedIndex = nSelected Then Exit Sub
        FormFieldRows.WriteObject(DGV, O)
        nSelected = CBX_Waler.SelectedIndex
        O = FormFieldRows.ItemAt(MOD_3D_Project.Project3D.HydraulicWalers, nSelected)
        FormFieldRows.ShowObject(DGV, O)
    End Sub

End Class
