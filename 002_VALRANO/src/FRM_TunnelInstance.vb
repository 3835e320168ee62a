''' <summary>
''' Edits a tunnel instance of a design section: name, position, tunnel section, water boundary and
''' its stage properties (one row per stage setting). GetVals is True when closed with OK.
''' </summary>
Public Class FRM_TunnelInstance
    Friend T As MOD_Tunnels.TunnelInstance
    Friend MyN As Integer
    Public GetVals As Boolean

    Friend Sub New(ByRef TI As MOD_Tunnels.TunnelInstance, ByVal MyN As Integer)
        InitializeComponent()
        T = TI
        Me.MyN = MyN
        LoadToForm()
        Me.ShowDialog()
    End Sub

    Private Sub LoadToForm()
        TXT_Name.Text = T.Name
        TXT_X.Text = CStr(T.x)
        TXT_Z.Text = CStr(T.z)
        CBX_Section.Items.Clear()
        Dim sel As Integer = -1
        For i = 0 To MOD_3D_Project.Project3D.TunnelSections.Count - 1
            CBX_Section.Items.Add(MOD_3D_Project.Project3D.TunnelSections(i).Name)
            If MOD_3D_Project.Project3D.TunnelSections(i).Tag = T.SectionTag Then sel = i
        Next
        ' The section is chosen by matching tags, not by position, and a tag missing from the
        ' project leaves the combo unselected.
        If sel >= 0 Then CBX_Section.SelectedIndex = sel
        ' Values out of range are shown clamped to the three combo entries, so 5 shows entry 2 and
        ' -1 shows entry 0.
        CBX_Water.SelectedIndex = Math.Max(0, Math.Min(2, T.WaterBoundaries))
        DGV.Rows.Clear()
        For Each P In T.StageParam
            ' Soil loss is stored as a fraction and shown as a percentage, so 0.015 shows as 1.5,
            ' and OK divides by 100 again.
            DGV.Rows.Add(P.MyN, P.ModelArea, P.hasPartialDeactivation, P.PercentDeactivation, P.hasActivateContraction, P.SoilLossPercent * 100, P.InternalPressure)
        Next
    End Sub

    ''' <summary>
    ''' Empty or unparsable cells read as 0, so a blank grid cell stores 0 and does not raise an
    ''' error.
    ''' </summary>
    Private Shared Function D(ByVal v As Object) As Double
        Dim r As Double
        If v Is Nothing OrElse Not Double.TryParse(CStr(v), r) Then Return 0
        Return r
    End Function

    Private Sub BTN_OK_Click(sender As Object, e As EventArgs) Handles BTN_OK.Click
        Dim x, z As Double
        ' Both positions must parse before anything is written, and otherwise T is left untouched
        ' and the dialog stays open.
        If Not Double.TryParse(TXT_X.Text, x) OrElse Not Double.TryParse(TXT_Z.Text, z) Then
            MsgBox("Invalid position", MsgBoxStyle.OkOnly, MyProgName)
            Exit Sub
        End If
        T.Name = TXT_Name.Text
        Dim moved As Boolean = (x <> T.x OrElse z <> T.z)
        T.x = x : T.z = z
        T.WaterBoundaries = CBX_Water.SelectedIndex
        Dim regen As Boolean = moved
        If CBX_Section.SelectedIndex >= 0 Then
            Dim S As MOD_Tunnels.TunnelSection = MOD_3D_Project.Project3D.TunnelSections(CBX_Section.SelectedIndex)
            If S.Tag <> T.SectionTag Then regen = True
            T.SectionTag = S.Tag
            ' Regions are rebuilt only when a section is selected and either the position or the
            ' section tag changed.
            If regen Then
                ' keep the stage activity of the regions
                Dim act As New List(Of Boolean)
                ' Activity is saved for stages 0 to MyN+50, so MyN 3 gives 54 entries, and each
                ' stage is set back one by one after GenerateRegions replaces the regions.
                For n = 0 To Math.Max(MyN, 0) + 50
                    act.Add(T.IsActive(n))
                Next
                T.GenerateRegions(S, MOD_3D_Project.Project3D.GeneralInfo, MOD_3D_Project.Project3D.Linings)
                For n = 0 To act.Count - 1
                    If act(n) Then T.ActivateFromStage(n, n) Else T.DeActivateFromStage(n, n)
                Next
            End If
        End If
        ' Stage properties are rebuilt from the grid, so deleted rows are dropped and the row
        ' order becomes the list order.
        T.StageParam.Clear()
        For Each R As DataGridViewRow In DGV.Rows
            If R.IsNewRow Then Continue For
            Dim P As New MOD_Tunnels.TunnelInstanceStageProperties
            P.MyN = CInt(D(R.Cells(0).Value))
            P.ModelArea = CInt(D(R.Cells(1).Value))
            P.hasPartialDeactivation = CBool(If(R.Cells(2).Value, False))
            P.PercentDeactivation = D(R.Cells(3).Value)
            P.hasActivateContraction = CBool(If(R.Cells(4).Value, False))
            P.SoilLossPercent = D(R.Cells(5).Value) / 100
            P.InternalPressure = D(R.Cells(6).Value)
            T.StageParam.Add(P)
        Next
        GetVals = True
        Me.Close()
    End Sub

    Private Sub BTN_Cancel_Click(sender As Object, e As EventArgs) Handles BTN_Cancel.Click
        GetVals = False
        Me.Close()
    End Sub
End Class
