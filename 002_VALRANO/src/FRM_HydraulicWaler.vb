''' <summary>
''' Picks and edits a hydraulic waler section of the project, starting at Index. Edits are kept when
''' another section is picked. New adds an item and Delete removes the one shown; Cancel gives the list back
''' the items it held. Opens itself; on OK GetValues is True and nSelected is the section.
''' </summary>
Friend Class FRM_HydraulicWaler

    Public GetValues As Boolean
    Private O As Object
    Private Stage As Integer = -1
    Private Original As List(Of Object)
    Private MyList As IList = MOD_3D_Project.Project3D.HydraulicWalers
    Public nSelected As Integer

    Public Sub New(ByRef Index As Integer)
        InitializeComponent()
        For Each H In MOD_3D_Project.Project3D.HydraulicWalers : CBX_Waler.Items.Add(H.Name & "") : Next
        nSelected = Math.Max(0, Math.Min(Index, CBX_Waler.Items.Count - 1))
        O = FormFieldRows.ItemAt(MOD_3D_Project.Project3D.HydraulicWalers, nSelected)
        If O IsNot Nothing Then CBX_Waler.SelectedIndex = nSelected
        Original = New List(Of Object)(MyList.Cast(Of Object))
        FormFieldRows.ShowObject(DGV, O, Stage)
        Me.ShowDialog()
        If GetValues Then Index = nSelected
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

    Private Sub CBX_Waler_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_Waler.SelectedIndexChanged
        If CBX_Waler.SelectedIndex = nSelected Then Exit Sub
        If O IsNot Nothing Then O = FormFieldRows.WriteObject(DGV, O)
        nSelected = CBX_Waler.SelectedIndex
        O = FormFieldRows.ItemAt(MOD_3D_Project.Project3D.HydraulicWalers, nSelected)
        FormFieldRows.ShowObject(DGV, O)
    End Sub

    ''' <summary>Adds an item at the end of the list and shows it.</summary>
    Private Sub BTN_New_Click(sender As Object, e As EventArgs) Handles BTN_New.Click
        If O IsNot Nothing Then O = FormFieldRows.WriteObject(DGV, O)
        MyList.Add(New HydraulicWale With {.Name = "Hydraulic waler " & (MyList.Count + 1)})
        Dim i As Integer = MyList.Count - 1
        CBX_Waler.Items.Add(MyList(i).Name & "")
        O = Nothing
        nSelected = -1
        CBX_Waler.SelectedIndex = i
    End Sub

    ''' <summary>Removes the item shown; the last item left is shown next.</summary>
    Private Sub BTN_Delete_Click(sender As Object, e As EventArgs) Handles BTN_Delete.Click
        If O Is Nothing Then Exit Sub
        Dim i As Integer = nSelected
        O = Nothing
        nSelected = -1
        MyList.RemoveAt(i)
        CBX_Waler.Items.RemoveAt(i)
        CBX_Waler.SelectedIndex = CBX_Waler.Items.Count - 1
        If O Is Nothing Then FormFieldRows.ShowObject(DGV, Nothing)
    End Sub

End Class
