''' <summary>
''' Edits an embankment line. Opens itself; GetVals is True on OK.
''' </summary>
Friend Class FRM_Embankment3D

    Public GetVals As Boolean
    Private O As Object
    Private Stage As Integer = -1

    Public Sub New(ByVal E As UtilityNetwork)
        InitializeComponent()
        O = E
        If O Is Nothing Then Exit Sub
        FormFieldRows.ShowObject(DGV, O, Stage)
        Me.ShowDialog()
    End Sub

    Private Sub BTN_OK_Click(sender As Object, e As EventArgs) Handles BTN_OK.Click
        O = FormFieldRows.WriteObject(DGV, O, Stage)
        ' the sections that the plan draws, from the line's embankment template (as FRM_Tunnel3D regenerates a tunnel line)
        UtilityNetwork.Regenerate(MOD_3D_Project.Project3D.GeneralInfo, MOD_3D_Project.Project3D.EmbankmentTemplates, O)
        GetVals = True
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub BTN_Cancel_Click(sender As Object, e As EventArgs) Handles BTN_Cancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

End Class
