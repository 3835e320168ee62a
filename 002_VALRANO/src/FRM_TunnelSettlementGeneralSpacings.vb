''' <summary>
''' Opens as a modal dialog from its constructor. The dialog shows the project's two tunnel offsets
''' with length-unit labels. The constructor resumes once the dialog closes and writes the edited
''' texts back to the project only when OK set getVals, so Cancel leaves the project unchanged.
''' </summary>
Public Class FRM_TunnelSettlementGeneralSpacings
    Public getVals As Boolean
    Friend Sub New(ByVal P3 As Project3D_Deep)
        InitializeComponent()
        Me.TXT_dl.Text = P3.TunnelOffsetDL
        Me.TXT_dx.Text = P3.TunnelOffsetDX
        Me.LAB_L1.Text = P3.GeneralInfo.UnitL
        LAB_L2.Text = LAB_L1.Text

        Me.ShowDialog()

        If getVals Then
            P3.TunnelOffsetDL = Me.TXT_dl.Text
            P3.TunnelOffsetDX = Me.TXT_dx.Text

        End If
    End Sub

    Private Sub BTNOk_Click(sender As Object, e As EventArgs) Handles BTNOk.Click
        Me.DialogResult = DialogResult.OK
        getVals = True
    End Sub

    Private Sub BTNCancel_Click(sender As Object, e As EventArgs) Handles BTNCancel.Click
        Me.DialogResult = DialogResult.Cancel

    End Sub
End Class
