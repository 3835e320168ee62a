''' <summary>
''' Takes the data of one geotextile product. Opens itself; on OK PassValues is True and
''' PassToGeotextile copies the values into a section of the caller.
''' </summary>
Friend Class FRM_GeotextileDatabase

    Public PassValues As Boolean
    Private O As Object
    Private Stage As Integer = -1

    Public Sub New()
        InitializeComponent()
        O = New Geotextile
        If O Is Nothing Then Exit Sub
        FormFieldRows.ShowObject(DGV, O, Stage)
        Me.ShowDialog()
    End Sub

    Private Sub BTN_OK_Click(sender As Object, e As EventArgs) Handles BTN_OK.Click
        O = FormFieldRows.WriteObject(DGV, O, Stage)
        PassValues = True
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub BTN_Cancel_Click(sender As Object, e As EventArgs) Handles BTN_Cancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>Copies the values entered into G.</summary>
    Public Sub PassToGeotextile(ByRef G As Geotextile)
        FormFieldRows.CopyFields(O, G)
    End Sub

End Class
