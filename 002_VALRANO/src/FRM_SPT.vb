''' <summary>
''' Picks and edits an SPT record of the project, starting at Index (the first when -1). Edits are
''' kept when another record is picked. New adds an item and Delete removes the one shown; Cancel gives the list back
''' the items it held. Opens itself; GetValues is True on OK.
''' </summary>
Friend Class FRM_SPT

    Public GetValues As Boolean
    Private Ed As ListEditing

    Public Sub New(ByVal nDS As Integer, ByVal Index As Integer)
        InitializeComponent()
        Dim L = MOD_3D_Project.Project3D.SPT_Records
        Ed = New ListEditing(L, CBX_Record, DGV, L.Select(Function(R) R.Name & ""), Index)
        Me.ShowDialog()
    End Sub

    Private Sub BTN_OK_Click(sender As Object, e As EventArgs) Handles BTN_OK.Click
        Ed.Commit()
        GetValues = True
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub BTN_Cancel_Click(sender As Object, e As EventArgs) Handles BTN_Cancel.Click
        Ed.Restore()
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub CBX_Record_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_Record.SelectedIndexChanged
        If Ed IsNot Nothing Then Ed.Pick()
    End Sub

    Private Sub BTN_New_Click(sender As Object, e As EventArgs) Handles BTN_New.Click
        Ed.AddNew(New MOD_SPT.SPT_Record With {.Name = NewName()}, NewName())
    End Sub

    Private Sub BTN_Delete_Click(sender As Object, e As EventArgs) Handles BTN_Delete.Click
        Ed.Delete()
    End Sub

    Private Function NewName() As String
        Return "SPT " & (MOD_3D_Project.Project3D.SPT_Records.Count + 1)
    End Function

End Class
