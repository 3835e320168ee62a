''' <summary>
''' The "what can I say" window: lists the words a text command may use (see
''' MOD_DeepSpeech.MyVoiceCommandActionResult). The constructor opens it; it stays beside the
''' main window until closed.
''' </summary>
Public Class FRM_SpeechWhatCanIsay

    Public Sub New()
        InitializeComponent()
        TXT_Words.Lines = MOD_DeepSpeech.MyVoiceCommandActionResult.CommandWords().ToArray
        TXT_Words.SelectionStart = 0
        Me.Show()
    End Sub

    Private Sub BTN_Close_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_Close.Click
        Me.Close()
    End Sub

End Class
