''' <summary>
''' Makes a wall perimeter from 3D perimeter PerimeterIndex with the design section and wall
''' section picked (DSindex and WallIndex to begin with), active from stage MinStage down to
''' MaxStage. Opens itself; on OK the wall perimeter is added to the project, ChangesMade is True
''' and IdxFrom = IdxTo = its index.
''' </summary>
Public Class FRM_3Dwizard

    Public GetVals As Boolean

    Public Sub New(ByRef DSindex As Integer, ByRef WallIndex As Integer, ByRef ChangesMade As Boolean, ByVal Template As Object, ByRef PerimeterIndex As Integer, ByRef IdxFrom As Integer, ByRef IdxTo As Integer)
        InitializeComponent()
        Dim P3 As MOD_3D_Project.Project3D_Deep = MOD_3D_Project.Project3D
        If P3.DesignSections Is Nothing OrElse PerimeterIndex < 0 OrElse PerimeterIndex >= P3.Perimeters3D.Count Then Exit Sub
        For Each D In P3.DesignSections : CBX_DS.Items.Add(D.Name & "") : Next
        If P3.WallSections IsNot Nothing Then
            For Each W In P3.WallSections : CBX_Wall.Items.Add(W.Name & "") : Next
        End If
        If CBX_DS.Items.Count = 0 OrElse CBX_Wall.Items.Count = 0 Then Exit Sub
        CBX_DS.SelectedIndex = Math.Max(0, Math.Min(DSindex, CBX_DS.Items.Count - 1))
        CBX_Wall.SelectedIndex = Math.Max(0, Math.Min(WallIndex, CBX_Wall.Items.Count - 1))
        TXT_MinStage.Text = CStr(P3.DesignSections(CBX_DS.SelectedIndex).GetNumberOfStages())
        TXT_MaxStage.Text = "0"
        Me.ShowDialog()
        If Not GetVals Then Exit Sub
        DSindex = CBX_DS.SelectedIndex
        WallIndex = CBX_Wall.SelectedIndex
        Dim MinStage As Integer = CInt(Val(TXT_MinStage.Text))
        Dim MaxStage As Integer = CInt(Val(TXT_MaxStage.Text))
        IdxFrom = P3.WallPerimeters.Count
        Dim WP As New MOD_WallPerimeters.WallPerimeter(True, P3)
        P3.WallPerimeters.Add(WP)
        ReDim Preserve WP.IsActive(MinStage)
        WP.SetFromPerimeter(P3.Perimeters3D(PerimeterIndex), PerimeterIndex, DSindex, WallIndex, MinStage, MaxStage, P3)
        IdxTo = IdxFrom
        ChangesMade = True
    End Sub

    Private Sub BTN_OK_Click(sender As Object, e As EventArgs) Handles BTN_OK.Click
        Dim i As Integer
        If Not Integer.TryParse(TXT_MinStage.Text, i) OrElse i < 0 OrElse Not Integer.TryParse(TXT_MaxStage.Text, i) OrElse i < 0 Then
            MsgBox("Enter the stages as whole numbers, 0 or more.", MsgBoxStyle.Exclamation, Me.Text)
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
