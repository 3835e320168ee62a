''' <summary>
''' Asks for one value: a title, a label and the value handed in. getValue holds the text entered
''' on OK, or "" when the dialog is cancelled.
''' </summary>
Public Class FRM_GenericInput

    Private EnteredValue As String = ""
    Public ReadOnly Property getValue As String
        Get
            Return EnteredValue
        End Get
    End Property

    Public Sub New(ByVal Title As String, ByVal Caption As String, ByVal Value As Object)
        InitializeComponent()
        Me.Text = Title
        LBL_Caption.Text = Caption
        TXT_Value.Text = If(Value Is Nothing, "", CStr(Value))
    End Sub

    Private Sub BTN_OK_Click(sender As Object, e As EventArgs) Handles BTN_OK.Click
        EnteredValue = TXT_Value.Text
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub BTN_Cancel_Click(sender As Object, e As EventArgs) Handles BTN_Cancel.Click
        EnteredValue = ""
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

End Class
