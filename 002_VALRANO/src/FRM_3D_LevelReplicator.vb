''' <summary>
''' Shows the 3D levels of the project and adds a level to them (the one handed in, as edited).
''' Opens itself; on OK GetVals is True and the level is in Levels.
''' </summary>
Public Class FRM_3D_LevelReplicator

    Public GetVals As Boolean

    Public Sub New(ByVal Level As Double, ByRef Levels() As Double)
        InitializeComponent()
        If Levels IsNot Nothing Then
            For Each L As Double In Levels : LST_Levels.Items.Add(L) : Next
        End If
        TXT_Level.Text = CStr(Level)
        Me.ShowDialog()
        If Not GetVals Then Exit Sub
        Dim NewLevel As Double = Val(TXT_Level.Text)
        If Levels Is Nothing Then
            Levels = New Double() {NewLevel}
        ElseIf Array.IndexOf(Levels, NewLevel) < 0 Then
            ReDim Preserve Levels(Levels.Length)
            Levels(Levels.Length - 1) = NewLevel
        End If
    End Sub

    Private Sub BTN_OK_Click(sender As Object, e As EventArgs) Handles BTN_OK.Click
        Dim D As Double
        If Not Double.TryParse(TXT_Level.Text, D) Then
            MsgBox("Enter the level as a number.", MsgBoxStyle.Exclamation, Me.Text)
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
