''' <summary>
''' Asks for the address and port of the network key server. The caller shows the dialog and reads
''' ServerName and ServerPort when it returns OK.
''' </summary>
Public Class FRM_IP

    Public Property ServerName As String
    Public Property ServerPort As String

    Public Sub New(ByVal ServerName As String, ByVal ServerPort As String)
        InitializeComponent()
        Me.ServerName = ServerName : Me.ServerPort = ServerPort
        TXT_Server.Text = If(ServerName, "")
        TXT_Port.Text = If(ServerPort, "")
    End Sub

    Private Sub BTN_OK_Click(sender As Object, e As EventArgs) Handles BTN_OK.Click
        ServerName = TXT_Server.Text.Trim
        ServerPort = TXT_Port.Text.Trim
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub BTN_Cancel_Click(sender As Object, e As EventArgs) Handles BTN_Cancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

End Class
