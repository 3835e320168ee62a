''' <summary>
''' Edits retaining wall section Index of the project. Opens itself; GetVals is True on OK.
''' </summary>
Friend Class FRM_RT_Wall

    Public GetVals As Boolean
    Private O As Object
    Private Stage As Integer = -1

    Public Sub New(ByVal IsNew As Boolean, ByVal Template As Object, ByRef Index As Integer, ByVal Results As Object, ByVal nDS As Integer)
        InitializeComponent()
        ' The wall is looked up among the project's retaining wall sections by Index alone. When
        ' none is found, the form returns unshown and GetVals stays False.
        O = FormFieldRows.ItemAt(MOD_3D_Project.Project3D.RT_WallSections, Index)
        If O Is Nothing Then Exit Sub
        FormFieldRows.ShowObject(DGV, O, Stage)
        Me.ShowDialog()
    End Sub

    Private Sub BTN_OK_Click(sender As Object, e As EventArgs) Handles BTN_OK.Click
        ' The result is kept only in O. Unlike the load forms, nothing is put back into a list.
        O = FormFieldRows.WriteObject(DGV, O, Stage)
        GetVals = True
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub BTN_Cancel_Click(sender As Object, e As EventArgs) Handles BTN_Cancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

End Class
