''' <summary>
''' Edits the calculation options of stage MyN of design section nDS: of the right wall when LaunchR
''' (and the section has one), of both walls when LaunchBoth. Opens itself; GetVals is True on OK.
''' </summary>
Friend Class FRM_QuickCalcOptions

    Public GetVals As Boolean
    Private O As Object
    Private Stage As Integer = -1
    Private O2 As Object

    Public Sub New(ByVal MyN As Integer, ByVal LaunchR As Boolean, ByVal LaunchBoth As Boolean, ByVal nDS As Integer, ByVal Page As Integer)
        InitializeComponent()
        Dim DS As MOD_DesignSectionClass.DesignSection = FormFieldRows.ItemAt(MOD_3D_Project.Project3D.DesignSections, nDS)
        If DS Is Nothing Then Exit Sub
        If LaunchR AndAlso Not LaunchBoth AndAlso DS.UseRightWall Then
            O = FormFieldRows.ItemAt(DS.StagesR, MyN)
        Else
            O = FormFieldRows.ItemAt(DS.Stages, MyN)
            If LaunchBoth AndAlso DS.UseRightWall Then O2 = FormFieldRows.ItemAt(DS.StagesR, MyN)
        End If
        If O Is Nothing Then Exit Sub
        FormFieldRows.ShowObject(DGV, O, Stage)
        Me.ShowDialog()
    End Sub

    Private Sub BTN_OK_Click(sender As Object, e As EventArgs) Handles BTN_OK.Click
        O = FormFieldRows.WriteObject(DGV, O, Stage)
        If O2 IsNot Nothing Then O2 = FormFieldRows.WriteObject(DGV, O2)
        GetVals = True
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub BTN_Cancel_Click(sender As Object, e As EventArgs) Handles BTN_Cancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

End Class
