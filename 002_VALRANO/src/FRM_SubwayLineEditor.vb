''' <summary>
''' Edits a subway or utility line. Opens itself; on OK GetVals is True, and RegenGeoSec / Gen3D tell
''' whether the caller regenerates the geotechnical sections along it and the 3D items.
''' </summary>
Friend Class FRM_SubwayLineEditor

    Public GetVals As Boolean
    Private O As Object
    Private Stage As Integer = -1
    Public RegenGeoSec As Boolean
    Public Gen3D As Boolean

    Public Sub New(ByVal L As MOD_SubwayAlignment.SubwayAlignment)
        InitializeComponent()
        O = L
        If O Is Nothing Then Exit Sub
        FormFieldRows.ShowObject(DGV, O, Stage)
        Me.ShowDialog()
    End Sub

    Private Sub BTN_OK_Click(sender As Object, e As EventArgs) Handles BTN_OK.Click
        O = FormFieldRows.WriteObject(DGV, O, Stage)
        RegenGeoSec = CHK_RegenGeoSec.Checked
        Gen3D = CHK_Gen3D.Checked
        GetVals = True
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub BTN_Cancel_Click(sender As Object, e As EventArgs) Handles BTN_Cancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

End Class
