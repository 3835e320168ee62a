''' <summary>
''' Edits material MatID of the project: steel (MatType 0), concrete (1) or reinforcing steel (2).
''' Opens itself; GetVals is True on OK.
''' </summary>
Friend Class FRM_StructuralMaterials

    Public GetVals As Boolean
    Private O As Object
    Private Stage As Integer = -1
    Private L As Object
    Private MyIndex As Integer

    Public Sub New(ByRef MatID As Integer, ByVal MatType As Integer, ByVal B1 As Boolean, ByVal B2 As Boolean)
        InitializeComponent()
        ' Any MatType other than 1 or 2, such as 0 or 5, selects the steel list.
        Select Case MatType
            Case 1 : L = MOD_3D_Project.Project3D.Concrete
            Case 2 : L = MOD_3D_Project.Project3D.RebarSteel
            Case Else : L = MOD_3D_Project.Project3D.Steel
        End Select
        ' Negative ids are clamped, so MatID -1 edits the first material at index 0. The same
        ' MyIndex is used again when OK writes the item back.
        MyIndex = Math.Max(0, MatID)
        O = FormFieldRows.ItemAt(L, MyIndex)
        If O Is Nothing Then Exit Sub
        ' Stage is never set in this form, so ShowObject and WriteObject both receive -1.
        FormFieldRows.ShowObject(DGV, O, Stage)
        Me.ShowDialog()
    End Sub

    Private Sub BTN_OK_Click(sender As Object, e As EventArgs) Handles BTN_OK.Click
        O = FormFieldRows.WriteObject(DGV, O, Stage)
        FormFieldRows.SetItemAt(L, MyIndex, O)
        GetVals = True
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub BTN_Cancel_Click(sender As Object, e As EventArgs) Handles BTN_Cancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

End Class
