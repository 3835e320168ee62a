''' <summary>
''' Edits a copy of a 3D strut (refSTRU3D) beside its hydraulic strut section. The caller shows the
''' dialog and copies refSTRU3D back when it returns OK.
''' </summary>
Friend Class FRM_3DStrutEdit

    Public refSTRU3D As New MOD_Struts3D.Strut3DD

    Public Sub New(ByVal S As MOD_Struts3D.Strut3DD, ByVal HS As HydraulicStrut)
        InitializeComponent()
        If S IsNot Nothing Then S.CopyTo(refSTRU3D, True)
        If HS IsNot Nothing Then Me.Text &= " (" & HS.Name & ")"
        FormFieldRows.ShowObject(DGV, refSTRU3D)
    End Sub

    Private Sub BTN_OK_Click(sender As Object, e As EventArgs) Handles BTN_OK.Click
        FormFieldRows.WriteObject(DGV, refSTRU3D)
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub BTN_Cancel_Click(sender As Object, e As EventArgs) Handles BTN_Cancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

End Class
