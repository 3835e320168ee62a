''' <summary>
''' Edits concrete section (slab) Index of the project. Opens itself; getValues is True on OK.
''' </summary>
Friend Class FRM_Slabs

    Public getValues As Boolean
    Private O As Object
    Private Stage As Integer = -1

    Public Sub New(ByVal nDS As Integer, ByVal Index As Integer, ByVal B As Boolean)
        InitializeComponent()
        ' The slab is found among the project's Slabs by Index alone. When none is found, the form
        ' returns unshown and getValues stays False.
        O = FormFieldRows.ItemAt(MOD_3D_Project.Project3D.Slabs, Index)
        If O Is Nothing Then Exit Sub
        FormFieldRows.ShowObject(DGV, O, Stage)
        Me.ShowDialog()
    End Sub

    Private Sub BTN_OK_Click(sender As Object, e As EventArgs) Handles BTN_OK.Click
        ' WriteObject's result stays in O only. No list slot is written back.
        O = FormFieldRows.WriteObject(DGV, O, Stage)
        getValues = True
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub BTN_Cancel_Click(sender As Object, e As EventArgs) Handles BTN_Cancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

End Class
