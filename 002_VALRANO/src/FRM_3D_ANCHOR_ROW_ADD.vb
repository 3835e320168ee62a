''' <summary>
''' Asks for a row of ground anchors: the number of anchors, the start position and the horizontal
''' spacing. Opens itself; on OK GetVals is True and nAnchor, xStart, HorSpace hold the values.
''' </summary>
Public Class FRM_3D_ANCHOR_ROW_ADD

    Public GetVals As Boolean
    Public nAnchor As Integer
    Public xStart As Double
    Public HorSpace As Double

    Public Sub New(ByVal nAnchor As Integer, ByVal xStart As Double, ByVal HorSpace As Double)
        InitializeComponent()
        Me.nAnchor = nAnchor : Me.xStart = xStart : Me.HorSpace = HorSpace
        TXT_nAnchor.Text = CStr(nAnchor)
        TXT_xStart.Text = CStr(xStart)
        TXT_HorSpace.Text = CStr(HorSpace)
        Me.ShowDialog()
    End Sub

    Private Sub BTN_OK_Click(sender As Object, e As EventArgs) Handles BTN_OK.Click
        Dim n As Integer, x As Double, s As Double
        If Not Integer.TryParse(TXT_nAnchor.Text, n) OrElse n < 1 OrElse Not Double.TryParse(TXT_xStart.Text, x) OrElse Not Double.TryParse(TXT_HorSpace.Text, s) Then
            MsgBox("Enter a number of anchors (1 or more), a start position and a spacing.", MsgBoxStyle.Exclamation, Me.Text)
            Exit Sub
        End If
        nAnchor = n : xStart = x : HorSpace = s
        GetVals = True
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    Private Sub BTN_Cancel_Click(sender As Object, e As EventArgs) Handles BTN_Cancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

End Class
