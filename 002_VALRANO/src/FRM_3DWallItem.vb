''' <summary>
''' Edits the wall segment named by a command: "FROM_FORM tag" or "WALLITEM tag" picks the segment
''' with that tag; without a match, segment SegIndex of wall perimeter WPindex. Opens itself.
''' </summary>
Friend Class FRM_3DWallItem

    Public GetVals As Boolean
    Private O As Object
    Private Stage As Integer = -1

    Public Sub New(ByVal Command As String, ByVal WPindex As Integer, ByVal SegIndex As Integer)
        InitializeComponent()
        Dim Tag As String = If(Command, "").Trim
        Dim k As Integer = Tag.IndexOf(" "c)
        Tag = If(k > 0, Tag.Substring(k + 1).Trim, "")
        For Each WP In MOD_3D_Project.Project3D.WallPerimeters
            If WP.SEGS Is Nothing Then Continue For
            For Each WS In WP.SEGS
                If Tag <> "" AndAlso CStr(WS.Tag) = Tag Then O = WS
            Next
        Next
        If O Is Nothing Then
            Dim WP0 As Object = FormFieldRows.ItemAt(MOD_3D_Project.Project3D.WallPerimeters, WPindex)
            If WP0 IsNot Nothing Then O = FormFieldRows.ItemAt(WP0.SEGS, SegIndex)
        End If
        If O Is Nothing Then Exit Sub
        FormFieldRows.ShowObject(DGV, O, Stage)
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
