''' <summary>
''' Edits wall section Index of the project (or the wall section handed in). Opens itself; on OK the
''' values are written back, GetVals and ValsChanged are True, and WallSectionIndex1 is the section.
''' A combined wall (WallTypeClassIndex 26 single H pile, 27 double H pile, 28 pipe pile) lists its
''' catalogue above the grid; the section picked fills the wall from the catalogue on OK.
''' </summary>
Friend Class FRM_Wall

    Public GetVals As Boolean
    Private O As Object
    Private Stage As Integer = -1
    Public WallSectionIndex1 As Integer = -1

    Public Sub New(ByVal IsNew As Boolean, ByRef Index As Integer, ByRef ValsChanged As Boolean)
        InitializeComponent()
        WallSectionIndex1 = Index
        O = FormFieldRows.ItemAt(MOD_3D_Project.Project3D.WallSections, Index)
        If O Is Nothing Then Exit Sub
        FormFieldRows.ShowObject(DGV, O, Stage)
        ShowCombinedList()
        Me.ShowDialog()
        If GetVals Then ValsChanged = True
    End Sub

    Public Sub New(ByVal IsNew As Boolean, ByVal W As Wall, ByRef ValsChanged As Boolean)
        InitializeComponent()
        O = W
        If MOD_3D_Project.Project3D.WallSections IsNot Nothing Then WallSectionIndex1 = Array.IndexOf(MOD_3D_Project.Project3D.WallSections, W)
        If O Is Nothing Then Exit Sub
        FormFieldRows.ShowObject(DGV, O, Stage)
        ShowCombinedList()
        Me.ShowDialog()
        If GetVals Then ValsChanged = True
    End Sub

    ''' <summary>Shows the catalogue of the class index in the grid (26 to 28), with the wall's section picked.</summary>
    Private Sub ShowCombinedList()
        Dim iClass As Integer = CInt(FormFieldRows.RowDouble(DGV, "WallTypeClassIndex", 0))
        CBX_Combined.Items.Clear()
        PNL_Top.Height = If(iClass >= 26 AndAlso iClass <= 28, 30, 0)
        DGV.SetBounds(DGV.Left, PNL_Top.Height + 6, DGV.Width, BTN_OK.Top - PNL_Top.Height - 14)
        If PNL_Top.Height = 0 Then Exit Sub
        MOD_SheetPiles.PopulateCombinedSheetPileList(CBX_Combined, iClass, "ALL MANUFACTURERS")
        CBX_Combined.SelectedIndex = CBX_Combined.Items.IndexOf(If(CType(O, Wall).CombinedSheet.Designation, ""))
    End Sub

    Private Sub DGV_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles DGV.CellEndEdit
        If CStr(DGV.Rows(e.RowIndex).Cells(0).Value) = "WallTypeClassIndex" Then ShowCombinedList()
    End Sub

    Private Sub BTN_OK_Click(sender As Object, e As EventArgs) Handles BTN_OK.Click
        O = FormFieldRows.WriteObject(DGV, O, Stage)
        Dim W As Wall = CType(O, Wall)
        If CBX_Combined.SelectedIndex >= 0 Then
            Dim DES As String = CStr(CBX_Combined.SelectedItem)
            Select Case W.WallTypeClassIndex
                Case 26 : MOD_SheetPiles.CombinedSheetPile_SinglePile_OpenFromDataBase(DES, W, "ALL MANUFACTURERS", MOD_3D_Project.Project3D.GeneralInfo)
                Case 27 : MOD_SheetPiles.CombinedSheetPile_DoublePile_OpenFromDataBase(DES, W, "ALL MANUFACTURERS", MOD_3D_Project.Project3D.GeneralInfo)
                Case 28 : MOD_SheetPiles.CombinedSheetPile_PipePile_OpenFromDataBase(DES, W, MOD_3D_Project.Project3D.GeneralInfo)
            End Select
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
