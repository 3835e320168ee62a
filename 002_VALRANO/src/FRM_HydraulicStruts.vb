''' <summary>
''' Edits hydraulic strut section Index of the project (the first, new, when it has none). Opens itself; GetVals is True on OK.
''' </summary>
Friend Class FRM_HydraulicStruts

    Public GetVals As Boolean
    Private O As Object
    Private Stage As Integer = -1

    Public Sub New(ByVal Index As Integer)
        InitializeComponent()
        O = FormFieldRows.ItemAt(MOD_3D_Project.Project3D.HydraulicStruts, Index)
        ' With no sections yet (the caller hands Count - 1), the first is made and added on OK.
        If O Is Nothing AndAlso MOD_3D_Project.Project3D.HydraulicStruts.Count = 0 Then O = New HydraulicStrut With {.Name = "Hydraulic strut 1"}
        If O Is Nothing Then Exit Sub
        FormFieldRows.ShowObject(DGV, O, Stage)
        Me.ShowDialog()
    End Sub

    Private Sub BTN_OK_Click(sender As Object, e As EventArgs) Handles BTN_OK.Click
        O = FormFieldRows.WriteObject(DGV, O, Stage)
        If Not MOD_3D_Project.Project3D.HydraulicStruts.Contains(O) Then MOD_3D_Project.Project3D.HydraulicStruts.Add(O)
        GetVals = True
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub BTN_Cancel_Click(sender As Object, e As EventArgs) Handles BTN_Cancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

End Class
