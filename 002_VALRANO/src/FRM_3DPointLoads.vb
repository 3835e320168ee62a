''' <summary>
''' Edits point load Index of the project at stage MyN. Opens itself; on OK the values are written back.
''' </summary>
Friend Class FRM_3DPointLoads

    Public GetVals As Boolean
    Private O As Object
    Private Stage As Integer = -1
    Private MyIndex As Integer

    Public Sub New(ByVal Index As Integer, ByVal MyN As Integer)
        InitializeComponent()
        O = FormFieldRows.ItemAt(MOD_3D_Project.Project3D.PointLoads, Index)
        Stage = MyN
        MyIndex = Index
        If O Is Nothing Then Exit Sub
        FormFieldRows.ShowObject(DGV, O, Stage)
        Me.ShowDialog()
    End Sub

    Private Sub BTN_OK_Click(sender As Object, e As EventArgs) Handles BTN_OK.Click
        O = FormFieldRows.WriteObject(DGV, O, Stage)
        FormFieldRows.SetItemAt(MOD_3D_Project.Project3D.PointLoads, MyIndex, O)
        GetVals = True
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub BTN_Cancel_Click(sender As Object, e As EventArgs) Handles BTN_Cancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

End Class
