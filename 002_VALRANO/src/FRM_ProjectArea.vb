''' <summary>
''' Edits a project area. Opens itself; getVals is True on OK.
''' </summary>
Friend Class FRM_ProjectArea

    Public getVals As Boolean
    Private O As Object
    Private Stage As Integer = -1

    Public Sub New(ByVal A As ProjectArea)
        InitializeComponent()
        ' O is private, so the caller sees only what the write leaves on A itself. No list slot is
        ' updated.
        O = A
        ' A Nothing area returns without showing, leaving getVals False.
        If O Is Nothing Then Exit Sub
        FormFieldRows.ShowObject(DGV, O, Stage)
        Me.ShowDialog()
    End Sub

    Private Sub BTN_OK_Click(sender As Object, e As EventArgs) Handles BTN_OK.Click
        O = FormFieldRows.WriteObject(DGV, O, Stage)
        getVals = True
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub BTN_Cancel_Click(sender As Object, e As EventArgs) Handles BTN_Cancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

End Class
