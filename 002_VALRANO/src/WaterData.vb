''' <summary>
''' Edits the water levels of stage MyN of design section nDS, for wall WLindex (all walls when
''' WLindex < 0). Opens itself over OwnerForm; GetVals is True on OK.
''' </summary>
Friend Class WaterData

    Public GetVals As Boolean
    Private O As Object
    Private Stage As Integer = -1
    Private Waters As New List(Of Object)

    Public Sub New(ByVal LaunchR As Boolean, ByVal WLindex As Integer, ByVal nDS As Integer, ByVal MyN As Integer, ByVal OwnerForm As Object)
        InitializeComponent()
        Dim DS As MOD_DesignSectionClass.DesignSection = FormFieldRows.ItemAt(MOD_3D_Project.Project3D.DesignSections, nDS)
        ' If nDS names no design section, or no selected wall has stage MyN, the constructor
        ' returns without showing the dialog and GetVals stays False.
        If DS Is Nothing Then Exit Sub
        For w As Integer = 0 To DS.Staging.Count - 1
            If WLindex < 0 OrElse w = WLindex Then
                Dim SD As Object = FormFieldRows.ItemAt(DS.Staging(w).S, MyN)
                If SD IsNot Nothing Then Waters.Add(SD.Water)
            End If
        Next
        ' Only the first collected water fills the grid, so with WLindex < 0 the other walls are
        ' shown and edited through its values.
        If Waters.Count > 0 Then O = Waters(0)
        If O Is Nothing Then Exit Sub
        FormFieldRows.ShowObject(DGV, O, Stage)
        ' The dialog is modal inside the constructor, so GetVals is final once New returns.
        Me.ShowDialog()
    End Sub

    Private Sub BTN_OK_Click(sender As Object, e As EventArgs) Handles BTN_OK.Click
        O = FormFieldRows.WriteObject(DGV, O, Stage)
        ' Each collected water, the first included, receives the same grid values.
        For Each W As Object In Waters : FormFieldRows.WriteObject(DGV, W) : Next
        GetVals = True
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub BTN_Cancel_Click(sender As Object, e As EventArgs) Handles BTN_Cancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

End Class
