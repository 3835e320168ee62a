''' <summary>
''' Lets the user pick one item of a list. val is the index picked on OK, -1 when cancelled.
''' </summary>
Public Class FRM_SelectFromList

    Public val As Integer = -1

    Public Sub New(ByVal Items As IEnumerable(Of String), ByVal SelectedIndex As Integer)
        InitializeComponent()
        For Each S As String In Items
            LST_Items.Items.Add(S)
        Next
        If SelectedIndex >= 0 And SelectedIndex < LST_Items.Items.Count Then LST_Items.SelectedIndex = SelectedIndex
        Me.ShowDialog()
    End Sub

    Private Sub BTN_OK_Click(sender As Object, e As EventArgs) Handles BTN_OK.Click, LST_Items.DoubleClick
        val = LST_Items.SelectedIndex
        Me.Close()
    End Sub

    Private Sub BTN_Cancel_Click(sender As Object, e As EventArgs) Handles BTN_Cancel.Click
        val = -1
        Me.Close()
    End Sub

End Class
