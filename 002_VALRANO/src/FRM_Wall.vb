''' <summary>
''' Edits wall section Index of the project (or the wall section handed in). Opens itself; on OK the
''' values are written back, GetVals and ValsChanged are True, and WallSectionIndex1 is the section.
''' </summary>
Friend Class FRM_Wall

    Public GetVals As Boolean
    Private O As Object
    Private Stage As Integer = -1
    Public WallSectionIndex1 As Integer = -1

    Public Sub New(ByVal IsNew As Boolean, ByRef Index As Integer, ByRef ValsChanged As Boolean)
        InitializeComponent()
        WallSectionIndex1 = Index
        O = FormFieldRows.ItemAt(MOD_3D_Project.Project3D.WallSections, Index)
        If O Is Nothing Then Exit Sub
        FormFieldRows.ShowObject(DGV, O, Stage)
        Me.ShowDialog()
        If GetVals Then ValsChanged = True
    End Sub

    Public Sub New(ByVal IsNew As Boolean, ByVal W As Wall, ByRef ValsChanged As Boolean)
        InitializeComponent()
        O = W
        If MOD_3D_Project.Project3D.WallSections IsNot Nothing Then WallSectionIndex1 = Array.IndexOf(MOD_3D_Project.Project3D.WallSections, W)
        If O Is Nothing Then Exit Sub
        FormFieldRows.ShowObject(DGV, O, Stage)
        Me.ShowDialog()
        If GetVals Then ValsChanged = True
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
