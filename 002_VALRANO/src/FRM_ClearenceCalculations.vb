''' <summary>
''' Works out the cover to the centre of the main bars, the value the section takes as its cover
''' C (d = h - C): C = nominal cover + stirrup diameter + main bar diameter / 2, in the section
''' units. MainBar and Stirrup are indexes into the bar lists of the section editor (the bars of
''' the RC solver's standard); on OK they and Cover get the chosen values.
''' </summary>
Public Class FRM_ClearenceCalculations

    Private Bars As New List(Of MOD_Concrete.Rebar)

    Public Sub New(ByRef MainBar As Integer, ByRef Stirrup As Integer, ByRef Cover As Double, ByRef SectionIndex As Integer)
        InitializeComponent()
        For Each R As MOD_Concrete.Rebar In MOD_Concrete.Rebars
            If MyRCsolver.RebarStandard = 0 OrElse R.Standard = MyRCsolver.RebarStandard Then Bars.Add(R)
        Next
        For Each R As MOD_Concrete.Rebar In Bars
            CBX_Main.Items.Add(R.Name)
            CBX_Stirrup.Items.Add(R.Name)
        Next
        If MainBar >= 0 And MainBar < Bars.Count Then CBX_Main.SelectedIndex = MainBar
        If Stirrup >= 0 And Stirrup < Bars.Count Then CBX_Stirrup.SelectedIndex = Stirrup
        Dim c0 As Double = Cover - Diameter(CBX_Stirrup) - Diameter(CBX_Main) / 2
        TXT_Cnom.Text = CStr(Math.Round(Math.Max(c0, 0), 3))
        If ShowDialog() = DialogResult.OK Then
            Cover = CenterCover()
            MainBar = CBX_Main.SelectedIndex
            Stirrup = CBX_Stirrup.SelectedIndex
        End If
    End Sub

    Private Function Diameter(ByVal C As ComboBox) As Double
        If C.SelectedIndex < 0 Then Return 0
        Return Bars(C.SelectedIndex).D
    End Function

    Private Function CenterCover() As Double
        Dim cnom As Double
        If Not Double.TryParse(TXT_Cnom.Text, cnom) Then cnom = 0
        Return Math.Round(cnom + Diameter(CBX_Stirrup) + Diameter(CBX_Main) / 2, 3)
    End Function

    Private Sub Inputs_Changed(sender As Object, e As EventArgs) Handles TXT_Cnom.TextChanged, CBX_Main.SelectedIndexChanged, CBX_Stirrup.SelectedIndexChanged
        LBL_Result.Text = "Cover to bar centre C = " & CenterCover()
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
