''' <summary>
''' Edits the seismic settings (the EQ_ values) of the current stage of design section nDS. Opens
''' itself; GetVals is True on OK.
''' </summary>
Friend Class FRM_SeismicNew

    Public GetVals As Boolean
    Private O As Object
    Private Stage As Integer = -1

    Public Sub New(ByVal UnitSystem As Integer, ByVal B1 As Boolean, ByVal B2 As Boolean, ByVal nDS As Integer)
        InitializeComponent()
        Dim DS As MOD_DesignSectionClass.DesignSection = FormFieldRows.ItemAt(MOD_3D_Project.Project3D.DesignSections, nDS)
        If DS IsNot Nothing AndAlso DS.Staging.Count > 0 Then O = FormFieldRows.ItemAt(DS.Staging(0).S, DS.StageCur)
        If O Is Nothing Then Exit Sub
        FormFieldRows.ShowObject(DGV, O, Stage)
        FormFieldRows.KeepRows(DGV, "EQ")
        Me.ShowDialog()
    End Sub

    Private Sub BTN_OK_Click(sender As Object, e As EventArgs) Handles BTN_OK.Click
        O = FormFieldRows.WriteObject(DGV, O, Stage)
        GetVals = True
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub BTN_Cancel_Click(sender As Object, e As EventArgs) Handles BTN_Cancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

End Class
