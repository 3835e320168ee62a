''' <summary>
''' Picks and edits an SPT record of the project, starting at Index (the first when -1). Edits are
''' kept when another record is picked. New adds an item and Delete removes the one shown; Cancel gives the list back
''' the items it held. DGV_Points lists the record's tests (depth below the ground surface, blow
''' count). Opens itself; GetValues is True on OK.
''' </summary>
Friend Class FRM_SPT

    Public GetValues As Boolean
    Private Ed As ListEditing
    ''' <summary>The tests each record held when the form opened, given back on Cancel.</summary>
    Private ReadOnly OriginalPoints As New Dictionary(Of MOD_SPT.SPT_Record, MOD_SPT.SPT_DataPoint())

    Public Sub New(ByVal nDS As Integer, ByVal Index As Integer)
        InitializeComponent()
        Dim L = MOD_3D_Project.Project3D.SPT_Records
        For Each R In L : OriginalPoints(R) = R.DP : Next
        Ed = New ListEditing(L, CBX_Record, DGV, L.Select(Function(R) R.Name & ""), Index)
        ShowPoints()
        Me.ShowDialog()
    End Sub

    ''' <summary>Fills DGV_Points with the tests of the record shown.</summary>
    Private Sub ShowPoints()
        DGV_Points.Rows.Clear()
        Dim R = TryCast(Ed.O, MOD_SPT.SPT_Record)
        If R Is Nothing OrElse R.DP Is Nothing Then Exit Sub
        For Each P In R.DP
            DGV_Points.Rows.Add(P.Z.ToString, P.SPT.ToString)
        Next
    End Sub

    ''' <summary>Writes the rows of DGV_Points with a depth and a blow count into the record shown, by depth.</summary>
    Private Sub WritePoints()
        Dim R = TryCast(Ed.O, MOD_SPT.SPT_Record)
        If R Is Nothing Then Exit Sub
        Dim L As New List(Of MOD_SPT.SPT_DataPoint)
        For Each Row As DataGridViewRow In DGV_Points.Rows
            Dim Z, N As Double
            If Double.TryParse(Convert.ToString(Row.Cells(0).Value), Z) AndAlso Double.TryParse(Convert.ToString(Row.Cells(1).Value), N) Then
                L.Add(New MOD_SPT.SPT_DataPoint With {.Z = Z, .SPT = N})
            End If
        Next
        R.DP = L.OrderBy(Function(P) P.Z).ToArray
    End Sub

    Private Sub BTN_OK_Click(sender As Object, e As EventArgs) Handles BTN_OK.Click
        WritePoints()
        Ed.Commit()
        GetValues = True
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub BTN_Cancel_Click(sender As Object, e As EventArgs) Handles BTN_Cancel.Click
        Ed.Restore()
        For Each KV In OriginalPoints : KV.Key.DP = KV.Value : Next
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub CBX_Record_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_Record.SelectedIndexChanged
        If Ed Is Nothing OrElse CBX_Record.SelectedIndex = Ed.nSelected Then Exit Sub
        WritePoints()
        Ed.Pick()
        ShowPoints()
    End Sub

    Private Sub BTN_New_Click(sender As Object, e As EventArgs) Handles BTN_New.Click
        WritePoints()
        Ed.AddNew(New MOD_SPT.SPT_Record With {.Name = NewName()}, NewName())
    End Sub

    Private Sub BTN_Delete_Click(sender As Object, e As EventArgs) Handles BTN_Delete.Click
        Ed.Delete()
        ShowPoints()
    End Sub

    Private Function NewName() As String
        Return "SPT " & (MOD_3D_Project.Project3D.SPT_Records.Count + 1)
    End Function

End Class
