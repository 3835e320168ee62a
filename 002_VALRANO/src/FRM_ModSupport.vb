''' <summary>
''' Edits a support: support Index of design section nDS, or the support handed in, at stage MyN
''' (the per-stage values, prestress etc., at that stage). Opens itself; on OK the values are written
''' back, GetValues is True and ValsChanged is set.
''' </summary>
Friend Class FRM_ModSupport

    Public GetValues As Boolean
    Private O As Object
    Private Stage As Integer = -1

    Public Sub New(ByVal Index As Integer, ByVal MyN As Integer, ByVal nDS As Integer, ByRef ValsChanged As Boolean)
        InitializeComponent()
        Dim DS As MOD_DesignSectionClass.DesignSection = FormFieldRows.ItemAt(MOD_3D_Project.Project3D.DesignSections, nDS)
        If DS IsNot Nothing Then O = FormFieldRows.ItemAt(DS.Supports, Index)
        Stage = MyN
        If O Is Nothing Then Exit Sub
        FormFieldRows.ShowObject(DGV, O, Stage)
        Me.ShowDialog()
        If GetValues Then ValsChanged = True
    End Sub

    Public Sub New(ByRef S As Object, ByVal MyN As Integer, ByVal nDS As Integer, ByRef ValsChanged As Boolean, ByVal xIsFree As Boolean, ByVal P1 As Double, ByVal P2 As Double, ByVal iXst As Boolean, ByVal IsPile As Boolean, ByVal Info As String)
        InitializeComponent()
        O = S
        Stage = MyN
        LBL_Info.Text = Info
        If O Is Nothing Then Exit Sub
        FormFieldRows.ShowObject(DGV, O, Stage)
        Me.ShowDialog()
        If GetValues Then ValsChanged = True
    End Sub

    Private Sub BTN_OK_Click(sender As Object, e As EventArgs) Handles BTN_OK.Click
        O = FormFieldRows.WriteObject(DGV, O, Stage)
        GetValues = True
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub BTN_Cancel_Click(sender As Object, e As EventArgs) Handles BTN_Cancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

End Class
