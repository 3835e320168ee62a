''' <summary>
''' Edits wall Windex of design section nDS, or its wall element Windex when EditWallElement.
''' Opens itself; on OK the values are written back, Getvalues is True and ValsChanged is set.
''' </summary>
Friend Class FRM_QuickWall

    Public GetValues As Boolean
    Private O As Object
    Private Stage As Integer = -1

    Public Sub New(ByVal nDS As Integer, ByVal Windex As Integer, ByRef ValsChanged As Boolean, ByVal EditWallElement As Boolean)
        InitializeComponent()
        Dim DS As MOD_DesignSectionClass.DesignSection = FormFieldRows.ItemAt(MOD_3D_Project.Project3D.DesignSections, nDS)
        If DS IsNot Nothing Then
            If EditWallElement Then
                O = FormFieldRows.ItemAt(DS.WallElements, Windex)
            Else
                Dim SH As Object = FormFieldRows.ItemAt(DS.Staging, Windex)
                If SH IsNot Nothing Then O = SH.MyWall
            End If
        End If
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
