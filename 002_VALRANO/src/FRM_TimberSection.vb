''' <summary>
''' Picks and edits the timber sections handed in; the title names them. Edits are kept when another
''' section is picked. New adds an item and Delete removes the one shown; Cancel gives the list back
''' the items it held. Opens itself; GetVals is True on OK.
''' </summary>
Friend Class FRM_TimberSection

    Public GetVals As Boolean
    Private O As Object
    Private Stage As Integer = -1
    Private Original As List(Of Object)
    Private MyList As IList
    Private nSelected As Integer

    Public Sub New(ByRef Sections As List(Of Object), ByVal Title As String)
        InitializeComponent()
        MyList = Sections
        Me.Text = Title
        For i As Integer = 0 To MyList.Count - 1 : CBX_Item.Items.Add(MyList(i).Name & "") : Next
        O = FormFieldRows.ItemAt(MyList, 0)
        If O IsNot Nothing Then CBX_Item.SelectedIndex = 0
        Original = New List(Of Object)(MyList.Cast(Of Object))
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
        MyList.Clear()
        For Each X In Original : MyList.Add(X) : Next
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    Private Sub CBX_Item_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_Item.SelectedIndexChanged
        If CBX_Item.SelectedIndex = nSelected Then Exit Sub
        If O IsNot Nothing Then O = FormFieldRows.WriteObject(DGV, O)
        nSelected = CBX_Item.SelectedIndex
        O = FormFieldRows.ItemAt(MyList, nSelected)
        FormFieldRows.ShowObject(DGV, O)
    End Sub

    ''' <summary>Adds an item at the end of the list and shows it.</summary>
    Private Sub BTN_New_Click(sender As Object, e As EventArgs) Handles BTN_New.Click
        If O IsNot Nothing Then O = FormFieldRows.WriteObject(DGV, O)
        MyList.Add(New TimberSection With {.Name = "Timber section " & (MyList.Count + 1)})
        Dim i As Integer = MyList.Count - 1
        CBX_Item.Items.Add(MyList(i).Name & "")
        O = Nothing
        nSelected = -1
        CBX_Item.SelectedIndex = i
    End Sub

    ''' <summary>Removes the item shown; the last item left is shown next.</summary>
    Private Sub BTN_Delete_Click(sender As Object, e As EventArgs) Handles BTN_Delete.Click
        If O Is Nothing Then Exit Sub
        Dim i As Integer = nSelected
        O = Nothing
        nSelected = -1
        MyList.RemoveAt(i)
        CBX_Item.Items.RemoveAt(i)
        CBX_Item.SelectedIndex = CBX_Item.Items.Count - 1
        If O Is Nothing Then FormFieldRows.ShowObject(DGV, Nothing)
    End Sub

End Class
