''' <summary>
''' Edits a steel connection at stage MyN. Opens itself; GetVals is True on OK.
''' </summary>
Friend Class FRM_SteelConnectionInstance

    Public GetVals As Boolean
    Private O As Object
    Private Stage As Integer = -1

    ''' <summary>
    ''' C is edited directly rather than looked up in a list by index. If it is Nothing, the window
    ''' never opens and GetVals stays False.
    ''' </summary>
    Public Sub New(ByVal C As SteelConnectionInstance, ByVal MyN As Integer, ByVal P3 As MOD_3D_Project.Project3D_Deep)
        InitializeComponent()
        O = C
        Stage = MyN
        If O Is Nothing Then Exit Sub
        FormFieldRows.ShowObject(DGV, O, Stage)
        Me.ShowDialog()
    End Sub

    Private Sub BTN_OK_Click(sender As Object, e As EventArgs) Handles BTN_OK.Click
        ' No list is written back here. The object returned by WriteObject is kept only in O.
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
