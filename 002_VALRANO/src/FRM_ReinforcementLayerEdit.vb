''' <summary>
''' Edits one user reinforcement layer of a concrete section: a line of nBars bars from (X1, Y1) to
''' (X2, Y2) in the section coordinates, of one bar size. The changes go into Layer on OK only.
''' </summary>
Public Class FRM_ReinforcementLayerEdit

    Private Bars As New List(Of MOD_Concrete.Rebar)

    Friend Sub New(ByRef Layer As MOD_ConcreteSections.ReinforcementLayer)
        InitializeComponent()
        If Layer Is Nothing Then Layer = New MOD_ConcreteSections.ReinforcementLayer
        For Each R As MOD_Concrete.Rebar In MOD_Concrete.Rebars
            If MyRCsolver.RebarStandard = 0 OrElse R.Standard = MyRCsolver.RebarStandard Then
                Bars.Add(R)
                CBX_Bar.Items.Add(R.Name)
                If R.Name = Layer.R.Name Then CBX_Bar.SelectedIndex = Bars.Count - 1
            End If
        Next
        TXT_X1.Text = CStr(Layer.X1) : TXT_Y1.Text = CStr(Layer.Y1)
        TXT_X2.Text = CStr(Layer.X2) : TXT_Y2.Text = CStr(Layer.Y2)
        TXT_nBars.Text = CStr(Layer.nBars)
        If ShowDialog() <> DialogResult.OK Then Exit Sub
        Layer.X1 = Val(TXT_X1.Text) : Layer.Y1 = Val(TXT_Y1.Text)
        Layer.X2 = Val(TXT_X2.Text) : Layer.Y2 = Val(TXT_Y2.Text)
        Layer.nBars = Math.Max(1, Math.Round(Val(TXT_nBars.Text)))
        If CBX_Bar.SelectedIndex >= 0 Then Layer.R = Bars(CBX_Bar.SelectedIndex)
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
