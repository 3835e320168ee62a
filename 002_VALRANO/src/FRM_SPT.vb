''' <summary>
''' Picks and edits an SPT record of the project, starting at Index (the first when -1). Edits are
''' kept when another record is picked. New adds an item and Delete removes the one shown; Cancel gives the list back
''' the items it held. Opens itself; GetValues is True on OK.
''' </summary>
Friend Class FRM_SPT

    Public GetValues As Boolean
    Private O As Object
    Private Stage As Integer = -1
    Private Original As List(Of Object)
    Private MyList As IList = MOD_3D_Project.Project3D.SPT_Records
    Private nSelected As Integer

    Public Sub New(ByVal nDS As Integer, ByVal Index As Integer)
        InitializeComponent()
        For Each R In MOD_3D_Project.Project3D.SPT_Records : CBX_Record.Items.Add(R.Name & "") : Next
        nSelected = Math.Max(0, Math.Min(Index, CBX_Record.Items.Count - 1))
        O = FormFieldRows.ItemAt(MOD_3D_Project.Project3D.SPT_Records, nSelected)
        If O IsNot Nothing Then CBX_Record.SelectedIndex = nSelected
        Original = New List(Of Object)(MyList.Cast(Of Object))
        FormFieldRows.ShowObject(DGV, O, Stage)
        Me.ShowDialog()
    End Sub

    Private Sub BTN_OK_Click(sender As Object, e As EventArgs) Handles BTN_OK.Click
        O = FormFieldRows.WriteObject(DGV, O, Stage)
        GetValues = True
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub BTN_Cancel_Click(sender As Object, e As EventArgs) Handles BTN_Cancel.Click
        MyList.Clear()
        For Each X In Original : MyList.Add(X) : Next
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub CBX_Record_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_Record.SelectedIndexChanged
        If CBX_Record.SelectedIndex = nSelected Then Exit Sub
        If O IsNot Nothing Then O = FormFieldRows.WriteObject(DGV, O)
        nSelected = CBX_Record.SelectedIndex
        O = FormFieldRows.ItemAt(MOD_3D_Project.Project3D.SPT_Records, nSelected)
        FormFieldRows.ShowObject(DGV, O)
    End Sub

    ''' <summary>Adds an item at the end of the list and shows it.</summary>
    Private Sub BTN_New_Click(sender As Object, e As EventArgs) Handles BTN_New.Click
        If O IsNot Nothing Then O = FormFieldRows.WriteObject(DGV, O)
        MyList.Add(New MOD_SPT.SPT_Record With {.Name = "SPT " & (MyList.Count + 1)})
        Dim i As Integer = MyList.Count - 1
        CBX_Record.Items.Add(MyList(i).Name & "")
        O = Nothing
        nSelected = -1
        CBX_Record.SelectedIndex = i
    End Sub

    ''' <summary>Removes the item shown; the last item left is shown next.</summary>
    Private Sub BTN_Delete_Click(sender As Object, e As EventArgs) Handles BTN_Delete.Click
        If O Is Nothing Then Exit Sub
        Dim i As Integer = nSelected
        O = Nothing
        nSelected = -1
        MyList.RemoveAt(i)
        CBX_Record.Items.RemoveAt(i)
        CBX_Record.SelectedIndex = CBX_Record.Items.Count - 1
        If O Is Nothing Then FormFieldRows.ShowObject(DGV, Nothing)
    End Sub

End Class
