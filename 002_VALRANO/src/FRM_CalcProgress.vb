''' <summary>
''' Shows how many of the structures being calculated are done (CurrentItems of InitialItems). The
''' calculation sets the shared counters and closes the window; Cancel sets AbandonCalc so that the
''' calculation stops waiting. The window shows itself, without blocking, when made.
''' </summary>
Public Class FRM_CalcProgress

    Public Shared CurrentItems As Integer
    Public Shared InitialItems As Integer
    Public Shared AbandonCalc As Boolean
    Public Shared CalcCompleted As Boolean

    Public Sub New()
        InitializeComponent()
        ShowProgress()
        Me.Show()
    End Sub

    Private Sub ShowProgress()
        PRG_Items.Maximum = Math.Max(1, InitialItems)
        PRG_Items.Value = Math.Max(0, Math.Min(CurrentItems, PRG_Items.Maximum))
        LBL_Items.Text = CurrentItems & " of " & InitialItems & " structures calculated"
    End Sub

    Private Sub FRM_CalcProgress_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint
        ShowProgress()
    End Sub

    Private Sub BTN_OK_Click(sender As Object, e As EventArgs) Handles BTN_OK.Click
        AbandonCalc = True
    End Sub

End Class
