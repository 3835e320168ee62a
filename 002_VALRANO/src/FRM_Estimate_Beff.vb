''' <summary>
''' Estimates the effective flange width of a T (BeamType 0, flanges on both sides) or L beam (1,
''' one side) as EC2 5.3.2.1 gives it: beff = bw + Σ beff,i with beff,i = 0.2 bi + 0.1 l0, at most
''' 0.2 l0 and bi. All lengths in the section units. On OK bef gets the estimate; on Cancel it
''' keeps the value handed in.
''' </summary>
Public Class FRM_Estimate_Beff

    Private nSides As Integer

    Public Sub New(ByRef BeamType As Integer, ByRef SectionIndex As Integer, ByRef bef As Double)
        InitializeComponent()
        nSides = If(BeamType = 1, 1, 2)
        TXT_b2.Enabled = (nSides = 2)
        LBL_Result.Text = "beff = " & bef
        If ShowDialog() = DialogResult.OK Then bef = Estimate()
    End Sub

    Private Function Value(ByVal T As TextBox) As Double
        Dim v As Double
        If Not Double.TryParse(T.Text, v) Then v = 0
        Return Math.Max(v, 0)
    End Function

    Private Function Estimate() As Double
        Dim l0 As Double = Value(TXT_l0)
        Dim B As Double = Value(TXT_bw)
        For Each bi As Double In If(nSides = 2, {Value(TXT_b1), Value(TXT_b2)}, {Value(TXT_b1)})
            B += Math.Min(Math.Min(0.2 * bi + 0.1 * l0, 0.2 * l0), bi)
        Next
        Return Math.Round(B, 3)
    End Function

    Private Sub Inputs_TextChanged(sender As Object, e As EventArgs) Handles TXT_l0.TextChanged, TXT_bw.TextChanged, TXT_b1.TextChanged, TXT_b2.TextChanged
        LBL_Result.Text = "beff = " & Estimate()
    End Sub

    Private Sub BTN_OK_Click(sender As Object, e As EventArgs) Handles BTN_OK.Click
        DialogResult = DialogResult.OK
        Close()
    End Sub

    Private Sub BTN_Cancel_Click(sender As Object, e As EventArgs) Handles BTN_Cancel.Click
        DialogResult = DialogResult.Cancel
        Close()
    End Sub

End Class
