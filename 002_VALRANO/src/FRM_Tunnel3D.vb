''' <summary>
''' Edits a tunnel line (utility network): its name and, for line Index, the points (name, x, y,
''' elevation) and the tunnel section; the sections along the line are rebuilt on OK. Opens itself;
''' GetVals is True when closed with OK.
''' </summary>
Public Class FRM_Tunnel3D
    Friend U As UtilityNetwork
    Friend Index As Integer
    Public GetVals As Boolean
    ''' <summary>
    ''' These controls are created in code and not by the designer, and the constructor adds all
    ''' three to PNL_Top.
    ''' </summary>
    Private WithEvents TXT_Name As New TextBox With {.Location = New Point(12, 5), .Width = 200}
    Private WithEvents CBX_Section As New ComboBox With {.Location = New Point(220, 5), .Width = 200, .DropDownStyle = ComboBoxStyle.DropDownList}
    Private WithEvents BTN_Stages As New Button With {.Location = New Point(430, 4), .Width = 130, .Text = "Stage properties..."}

    Friend Sub New(ByRef Net As UtilityNetwork, ByVal Index As Integer)
        InitializeComponent()
        U = Net
        Me.Index = Index
        PNL_Top.Controls.Add(TXT_Name)
        PNL_Top.Controls.Add(CBX_Section)
        PNL_Top.Controls.Add(BTN_Stages)
        TXT_Name.Text = U.NAME
        DGV.Columns.Add("Name", "Point")
        DGV.Columns.Add("X", "x")
        DGV.Columns.Add("Y", "y")
        DGV.Columns.Add("Z", "Elevation")
        ' With no blank new row, the grid holds exactly one row per point of the line, and OK
        ' pairs the rows with the points by position.
        DGV.AllowUserToAddRows = False
        For Each S In MOD_3D_Project.Project3D.TunnelSections
            CBX_Section.Items.Add(S.Name)
        Next
        ' An Index outside the line list leaves the grid empty and no section chosen, so only the
        ' network name can then be edited.
        If Index >= 0 AndAlso Index < U.Items.Count Then
            Dim L As ItemLineSegment = U.Items(Index)
            Dim si As Integer = MOD_Tunnels.TunnelSection.ReturnIndexBasedOnTag(L.SECTION_TAG, MOD_3D_Project.Project3D.TunnelSections)
            ' If the line's own tag matches no project section, the first point's section tag is
            ' tried, and if neither matches, no section is selected.
            If si < 0 AndAlso L.Items.Count > 0 Then si = MOD_Tunnels.TunnelSection.ReturnIndexBasedOnTag(L.Items(0).SECTION_TAG, MOD_3D_Project.Project3D.TunnelSections)
            If si >= 0 Then CBX_Section.SelectedIndex = si
            For Each P In L.Items
                DGV.Rows.Add(P.Name, P.N1.x, P.N1.y, P.N1.z)
            Next
        End If
        Me.ShowDialog()
    End Sub

    Private Sub BTN_OK_Click(sender As Object, e As EventArgs) Handles BTN_OK.Click
        U.NAME = TXT_Name.Text
        If Index >= 0 AndAlso Index < U.Items.Count Then
            Dim L As ItemLineSegment = U.Items(Index)
            ' Rows and points are paired by index up to the smaller count, and a cell that does
            ' not parse leaves that coordinate as it was.
            For r = 0 To Math.Min(DGV.Rows.Count, L.Items.Count) - 1
                Dim P As ItemLinePoint = L.Items(r)
                P.Name = CStr(DGV.Rows(r).Cells(0).Value)
                Dim v As Double
                If Double.TryParse(CStr(DGV.Rows(r).Cells(1).Value), v) Then P.N1.x = v
                If Double.TryParse(CStr(DGV.Rows(r).Cells(2).Value), v) Then P.N1.y = v
                If Double.TryParse(CStr(DGV.Rows(r).Cells(3).Value), v) Then P.N1.z = v
                ' When no section is selected, the tags of the points and of the line are kept.
                If CBX_Section.SelectedIndex >= 0 Then P.SECTION_TAG = MOD_3D_Project.Project3D.TunnelSections(CBX_Section.SelectedIndex).Tag
            Next
            If CBX_Section.SelectedIndex >= 0 Then L.SECTION_TAG = MOD_3D_Project.Project3D.TunnelSections(CBX_Section.SelectedIndex).Tag
        End If
        ' The whole network is regenerated on OK, even when Index matched no line and only the
        ' name changed.
        U.Regenerate(MOD_3D_Project.Project3D.GeneralInfo, MOD_3D_Project.Project3D.Linings, MOD_3D_Project.Project3D.TunnelSections)
        GetVals = True
        ' No DialogResult is set here, so the caller learns the outcome from GetVals.
        Me.Close()
    End Sub
    ''' <summary>The line's per-stage volume loss, drawdown, consolidation and permeability (FRM_ItemStageProperties).</summary>
    Private Sub BTN_Stages_Click(sender As Object, e As EventArgs) Handles BTN_Stages.Click
        ' Nothing happens unless Index names a line of the network.
        If Index < 0 OrElse Index >= U.Items.Count Then Exit Sub
        Dim L As ItemLineSegment = U.Items(Index)
        Dim F As New FRM_ItemStageProperties(L.StageProperties, MOD_3D_Project.Project3D.MaxNumberOfStages, 0)
    End Sub
    Private Sub BTN_Cancel_Click(sender As Object, e As EventArgs) Handles BTN_Cancel.Click
        Me.Close()
    End Sub
End Class
