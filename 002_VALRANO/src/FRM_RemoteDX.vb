''' <summary>
''' Modal dialog that collects remote license credentials. The constructor fills the text boxes from
''' the non-empty user name, password and activation code of a DXremoteCheck and then shows itself
''' modally. Only when OK was clicked does it copy the edited values back into that object and
''' record the save checkbox in StoreB.
''' </summary>
Public Class FRM_RemoteDX
    Public getVals As Boolean
    Public StoreB As Boolean
    Friend Sub New(ByRef dx As MOD_DeepEXcloud.DXremoteCheck)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Call updatefrm(dx)
        Me.ShowDialog()
        If getVals Then
            dx.UserName = Me.TXT_UserName.Text
            dx.Pass = Me.TXT_Pass.Text
            dx.actCode = Me.TXT_ActCode.Text
            StoreB = Me.CHK_Save.Checked
        End If
    End Sub
    Private Sub updatefrm(ByRef d As MOD_DeepEXcloud.DXremoteCheck)
        If d.UserName <> "" Then Me.TXT_UserName.Text = d.UserName
        If d.Pass <> "" Then Me.TXT_Pass.Text = d.Pass
        If d.actCode <> "" Then Me.TXT_ActCode.Text = d.actCode
    End Sub

    Private Sub BTNOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTNOk.Click
        getVals = True
        Me.DialogResult = DialogResult.OK
    End Sub
End Class
