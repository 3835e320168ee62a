''' <summary>
''' Asks for the mechanical reinforcement ratio (omega) of a concrete section, showing the axial
''' load ratio v, the moments and D/H it is for. Opens itself; on OK Omega holds the value entered
''' (it is left as it was on Cancel).
''' </summary>
Public Class FRM_Omega

    Public GetVals As Boolean

    Public Sub New(ByVal Mode As Integer, ByVal Section_index As Integer, ByVal Option1 As Integer, ByRef Omega As Double, ByVal v As Double, ByVal mmy As Double, ByVal mmz As Double, ByVal D_H As Double)
        InitializeComponent()
        TXT_Given.Text = "v = " & Math.Round(v, 4) & ", my = " & Math.Round(mmy, 4) & ", mz = " & Math.Round(mmz, 4) & ", D/H = " & Math.Round(D_H, 4)
        TXT_Omega.Text = CStr(Omega)
        Me.ShowDialog()
        If GetVals Then Omega = Val(TXT_Omega.Text)
    End Sub

    Private Sub BTN_OK_Click(sender As Object, e As EventArgs) Handles BTN_OK.Click
        Dim D As Double
        If Not Double.TryParse(TXT_Omega.Text, D) OrElse D < 0 Then
            MsgBox("Enter omega as a number, 0 or more.", MsgBoxStyle.Exclamation, Me.Text)
            Exit Sub
        End If
        GetVals = True
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub BTN_Cancel_Click(sender As Object, e As EventArgs) Handles BTN_Cancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

End Class
