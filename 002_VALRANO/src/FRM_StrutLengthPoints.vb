''' <summary>
''' Picks and edits the length points of a 3D strut. Edits are kept when another point is picked.
''' New adds an item and Delete removes the one shown; Cancel gives the list back
''' the items it held. Opens itself; GetVals is True on OK.
''' </summary>
Friend Class FRM_StrutLengthPoints

    Public GetVals As Boolean
    Private MyList As List(Of MOD_StrutLengthPoint.StrutLengthPoint)
    Private Ed As ListEditing

    Public Sub New(ByRef Points As List(Of MOD_StrutLengthPoint.StrutLengthPoint))
        InitializeComponent()
        MyList = Points
        Ed = New ListEditing(MyList, CBX_Item, DGV, Points.Select(Function(P, i) "Point " & (i + 1)), 0)
        Me.ShowDialog()
    End Sub

    Private Sub BTN_OK_Click(sender As Object, e As EventArgs) Handles BTN_OK.Click
        Ed.Commit()
        ' The strut reads its bracing points in order of L.
        MyList.Sort(Function(a, b) a.L.CompareTo(b.L))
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
        Ed.AddNew(New MOD_StrutLengthPoint.StrutLengthPoint, "Point " & (MyList.Count + 1))
    End Sub

    Private Sub BTN_Delete_Click(sender As Object, e As EventArgs) Handles BTN_Delete.Click
        Ed.Delete()
    End Sub

End Class
