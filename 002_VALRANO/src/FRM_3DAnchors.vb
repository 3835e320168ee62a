''' <summary>
''' Edits a 3D ground anchor (item Index of Anchors, the project's anchors when none are given).
''' Opens itself; on OK the values are written back and GetVals is True.
''' </summary>
Friend Class FRM_3DAnchors

    Public GetVals As Boolean
    Private O As Object
    Private Stage As Integer = -1

    Public Sub New(ByVal Index As Integer, Optional ByVal Anchors As List(Of MOD_Anchors3D.Anchor3D) = Nothing)
        InitializeComponent()
        If Anchors Is Nothing Then Anchors = MOD_3D_Project.Project3D.Anchors3D
        O = FormFieldRows.ItemAt(Anchors, Index)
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
