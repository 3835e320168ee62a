''' <summary>
''' Picks and edits the length points of a 3D strut. Edits are kept when another point is picked.
''' Opens itself; GetVals is True on OK.
''' </summary>
Friend Class FRM_StrutLengthPoints

    Public GetVals As Boolean
    Private O As Object
    Private Stage As Integer = -1
    Private MyList As IList
    Private nSelected As Integer

    Public Sub New(ByRef Points As List(Of MOD_StrutLengthPoint.StrutLengthPoint))
        InitializeComponent()
        MyList = Points
        For i As Integer = 0 To MyList.Count - 1 : CBX_Item.Items.Add("Point " & (i + 1)) : Next
        O = FormFieldRows.ItemAt(MyList, 0)
        If O IsNot Nothing Then CBX_Item.SelectedIndex = 0
        If O Is Nothing Then Exit Sub
        FormFieldRows.ShowObject(DGV, O, Stage)
        Me.ShowDialog()
    End Sub

    Private Sub BTN_OK_Click(sender As Object, e As EventArgs) Handles BTN_OK.Click
        FormFieldRows.WriteObject(DGV, O, Stage)
        GetVals = True
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub BTN_Cancel_Click(sender As Object, e As EventArgs) Handles BTN_Cancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub CBX_Item_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_Item.SelectedIndexChanged
        If O Is Nothing OrElse CBX_Item.SelectedIndex = nSelected Then Exit Sub
        FormFieldRows.WriteObject(DGV, O)
        nSelected = CBX_Item.SelectedIndex
        O = FormFieldRows.ItemAt(MyList, nSelected)
        FormFieldRows.ShowObject(DGV, O)
    End Sub

End Class
