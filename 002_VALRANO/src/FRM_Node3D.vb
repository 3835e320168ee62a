''' <summary>
''' Edits the coordinates of a plan node. The dialog opens itself; on OK GetValues is True and the
''' coordinates handed in are written back.
''' </summary>
Public Class FRM_Node3D

    Public GetValues As Boolean = False
    ''' <summary>True when OK wrote coordinates that differ from those handed in.</summary>
    Public ValsChanged As Boolean = False

    Public Sub New(ByRef X As Double, ByRef Y As Double, ByRef Z As Double)
        InitializeComponent()
        TXT_X.Text = CStr(X)
        TXT_Y.Text = CStr(Y)
        TXT_Z.Text = CStr(Z)
        Me.ShowDialog()
        If GetValues Then
            ValsChanged = X <> Val(TXT_X.Text) Or Y <> Val(TXT_Y.Text) Or Z <> Val(TXT_Z.Text)
            X = Val(TXT_X.Text)
            Y = Val(TXT_Y.Text)
            Z = Val(TXT_Z.Text)
        End If
    End Sub

    Private Sub BTN_OK_Click(sender As Object, e As EventArgs) Handles BTN_OK.Click
        GetValues = True
        Me.Close()
    End Sub

    Private Sub BTN_Cancel_Click(sender As Object, e As EventArgs) Handles BTN_Cancel.Click
        GetValues = False
        Me.Close()
    End Sub

End Class
