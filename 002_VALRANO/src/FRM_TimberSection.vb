''' <summary>
''' Picks and edits the timber sections handed in; the title names them. Edits are kept when another
''' section is picked. New adds an item and Delete removes the one shown; Cancel gives the list back
''' the items it held. Opens itself; GetVals is True on OK.
''' </summary>
Friend Class FRM_TimberSection

    Public GetVals As Boolean
    Private MyList As IList
    Private Ed As ListEditing

    Public Sub New(ByRef Sections As List(Of Object), ByVal Title As String)
        InitializeComponent()
        MyList = Sections
        Me.Text = Title
        Ed = New ListEditing(MyList, CBX_Item, DGV, Sections.Select(Function(S) S.Name & ""), 0)
        Me.ShowDialog()
    End Sub

    Private Sub BTN_OK_Click(sender As Object, e As EventArgs) Handles BTN_OK.Click
        Ed.Commit()
        GetVals = True
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub BTN_Cancel_Click(sender As Object, e As EventArgs) Handles BTN_Cancel.Click
        Ed.Restore()
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub CBX_Item_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_Item.SelectedIndexChanged
        If Ed IsNot Nothing Then Ed.Pick()
    End Sub

    Private Sub BTN_New_Click(sender As Object, e As EventArgs) Handles BTN_New.Click
        Ed.AddNew(New TimberSection With {.Name = NewName()}, NewName())
    End Sub

    Private Sub BTN_Delete_Click(sender As Object, e As EventArgs) Handles BTN_Delete.Click
        Ed.Delete()
    End Sub

    Private Function NewName() As String
        Return "Timber section " & (MyList.Count + 1)
    End Function

End Class
