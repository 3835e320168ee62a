''' <summary>
''' Edits a pile support at stage MyN, with its spacing S and whether the pile is fixed. Opens itself;
''' on OK the pile, S and PileIsFixed are written back and GetValues is True.
''' </summary>
Friend Class FRM_HelicalPileSupport

    Public GetValues As Boolean
    Private O As Object
    Private Stage As Integer = -1

    Public Sub New(ByRef Pile As Object, ByVal MyN As Integer, ByVal xIsFree As Boolean, ByVal nDS As Integer, ByVal B As Boolean, ByRef PileIsFixed As Boolean, ByRef S As Double, ByVal Results As Object)
        InitializeComponent()
        O = Pile
        Stage = MyN
        If O Is Nothing Then Exit Sub
        FormFieldRows.ShowObject(DGV, O, Stage)
        FormFieldRows.AddRow(DGV, "Spacing S", S)
        FormFieldRows.AddRow(DGV, "Pile is fixed", PileIsFixed)
        Me.ShowDialog()
        If GetValues Then
            S = FormFieldRows.RowDouble(DGV, "Spacing S", S)
            PileIsFixed = FormFieldRows.RowBoolean(DGV, "Pile is fixed", PileIsFixed)
        End If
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
