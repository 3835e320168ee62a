''' <summary>
''' Edits a cross section drawn in plan (name, search width ...). Opens itself; GetVals is True on OK.
''' </summary>
Friend Class FRM_CrossSectionPlan

    Public GetVals As Boolean
    Private O As Object
    Private Stage As Integer = -1

    Public Sub New(ByVal CS As CrossSectionPlan)
        InitializeComponent()
        O = CS
        If O Is Nothing Then Exit Sub
        FormFieldRows.ShowObject(DGV, O, Stage)
        Me.ShowDialog()
    End Sub

    Private Sub BTN_OK_Click(sender As Object, e As EventArgs) Handles BTN_OK.Click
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
