''' <summary>
''' Picks and edits a hydraulic waler section of the project, starting at Index. Edits are kept when
''' another section is picked. New adds an item and Delete removes the one shown; Cancel gives the list back
''' the items it held. Opens itself; on OK GetValues is True and nSelected is the section.
''' </summary>
Friend Class FRM_HydraulicWaler

    Public GetValues As Boolean
    Public nSelected As Integer
    Private Ed As ListEditing

    Public Sub New(ByRef Index As Integer)
        InitializeComponent()
        Dim L = MOD_3D_Project.Project3D.HydraulicWalers
        Ed = New ListEditing(L, CBX_Waler, DGV, L.Select(Function(H) H.Name & ""), Index)
        Me.ShowDialog()
        nSelected = Ed.nSelected
        If GetValues Then Index = nSelected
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

    Private Sub CBX_Waler_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_Waler.SelectedIndexChanged
        If Ed IsNot Nothing Then Ed.Pick()
    End Sub

    Private Sub BTN_New_Click(sender As Object, e As EventArgs) Handles BTN_New.Click
        Ed.AddNew(New HydraulicWale With {.Name = NewName()}, NewName())
    End Sub

    Private Sub BTN_Delete_Click(sender As Object, e As EventArgs) Handles BTN_Delete.Click
        Ed.Delete()
    End Sub

    Private Function NewName() As String
        Return "Hydraulic waler " & (MOD_3D_Project.Project3D.HydraulicWalers.Count + 1)
    End Function

End Class
