''' <summary>
''' Edits prescribed load Index of design section nDS at stage MyN (on wall WallIndex at Z). Opens
''' itself; GetValues is True on OK.
''' </summary>
Friend Class FRM_Prescribed

    Public GetValues As Boolean
    Private O As Object
    Private Stage As Integer = -1
    Private L As Object
    Private MyIndex As Integer

    Public Sub New(ByVal Index As Integer, ByVal MyN As Integer, ByVal WallIndex As Integer, ByVal Z As Double, ByVal nDS As Integer)
        InitializeComponent()
        Dim DS As MOD_DesignSectionClass.DesignSection = FormFieldRows.ItemAt(MOD_3D_Project.Project3D.DesignSections, nDS)
        If DS IsNot Nothing Then O = FormFieldRows.ItemAt(DS.PrescribedLoads, Index) : L = DS.PrescribedLoads
        Stage = MyN
        MyIndex = Index
        If O Is Nothing Then Exit Sub
        FormFieldRows.ShowObject(DGV, O, Stage)
        Me.ShowDialog()
    End Sub

    Private Sub BTN_OK_Click(sender As Object, e As EventArgs) Handles BTN_OK.Click
        O = FormFieldRows.WriteObject(DGV, O, Stage)
        FormFieldRows.SetItemAt(L, MyIndex, O)
        GetValues = True
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub BTN_Cancel_Click(sender As Object, e As EventArgs) Handles BTN_Cancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

End Class
