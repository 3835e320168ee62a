' Wires up the quay-wall controls of the wizard, with every soil combo box filled from the shared
' Project3D.Soils array. The add-typical-soils button looks for a relief soil and a base soil by
' friction angle and appends default ones when none match. It then rebuilds all soil lists and
' restores or sets their selections. QuayWallOnlyHideItems trims the problem-type gallery and
' hides options so the form handles only quay walls.
Imports VALRANO.MOD_3D_Project

Partial Public Class FRM_Wizard
    Inherits System.Windows.Forms.Form

#Region " ordering methods "
    ''' <summary>
    ''' All four lists are rebuilt from the same array, so after any change to Project3D.Soils this
    ''' must run before selections are set.
    ''' </summary>
    Private Sub UpdateAllSoilsLists()
        UpdateSoilList(CBX_BASE_SOIL, Project3D.Soils)
        UpdateSoilList(CBX_FILL, Project3D.Soils)
        UpdateSoilList(CBX_NATURAL_SOIL, Project3D.Soils)
        UpdateSoilList(CBX_RELIEF_SOIL, Project3D.Soils)
    End Sub
#End Region ' ordering methods

    Private Sub CHK_MOORING_IGNORE_CheckedChanged(
        ByVal sender As System.Object,
        ByVal e As System.EventArgs) Handles CHK_MOORING_IGNORE.CheckedChanged

        PAN_MOORING.Visible = Not CHK_MOORING_IGNORE.Checked
    End Sub

    Private Sub BTN_QUAY_SELECT_ADD_TYP_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BTN_QUAY_SELECT_ADD_TYP.Click
        Dim wanted_FR As Double
        Dim i As Integer, i_relief As Integer, i_base As Integer
        Dim selected_fill As Integer, selected_natural As Integer
        wanted_FR = 40.0
        i_relief = -1
        ' The search starts at index 1, so element 0 is never matched, and the first soil whose FR
        ' equals 40.0 exactly wins.
        For i = 1 To Project3D.Soils.GetUpperBound(0)
            If Project3D.Soils(i).FR = wanted_FR Then
                i_relief = i
                Exit For
            End If
        Next i
        ' When nothing matched, i_relief is still -1 and a default soil is appended one past the
        ' upper bound, so a bound of 3 puts it at index 4. It gets a negative DB id before being
        ' copied in.
        If i_relief <= 0 Then
            Dim reliefSoil As New Soil
            Dim nA As Integer
            Call reliefSoil.SetDefaultReliefSoil(Project3D.GeneralInfo)
            nA = Project3D.Soils.GetUpperBound(0)
            nA = nA + 1
            ReDim Preserve Project3D.Soils(nA)
            reliefSoil.SetNextDBIDNegative()
            reliefSoil.CopyTo(Project3D.Soils(nA), False)
            i_relief = nA
        End If

        ' The same search-or-append runs for the base soil at 42.5. It runs after the relief
        ' append, so it sees the grown array.
        wanted_FR = 42.5
        i_base = -1
        For i = 1 To Project3D.Soils.GetUpperBound(0)
            If Project3D.Soils(i).FR = wanted_FR Then
                i_base = i
                Exit For
            End If
        Next i
        If i_base <= 0 Then
            Dim baseSoil As New Soil
            Dim nA As Integer
            Call baseSoil.SetDefaultDenseBaseSoil(Project3D.GeneralInfo)
            nA = Project3D.Soils.GetUpperBound(0)
            nA = nA + 1
            ReDim Preserve Project3D.Soils(nA)
            baseSoil.SetNextDBIDNegative()
            baseSoil.CopyTo(Project3D.Soils(nA), False)
            i_base = nA
        End If
        ' Refresh Soil List    
        selected_fill = CBX_FILL.SelectedIndex
        ' The fill and natural selections are saved because rebuilding the lists replaces their
        ' items.
        selected_natural = CBX_NATURAL_SOIL.SelectedIndex

        Call UpdateAllSoilsLists()
        CBX_FILL.SelectedIndex = selected_fill
        CBX_NATURAL_SOIL.SelectedIndex = selected_natural
        ' Combo indices are soil indices shifted down by one, so soil 4 is selected as item 3.
        CBX_BASE_SOIL.SelectedIndex = i_base - 1
        CBX_RELIEF_SOIL.SelectedIndex = i_relief - 1
    End Sub

    ''  Make changes to convert the FORM to a Dialog to a QUAY WALL ONLY Dialog

    Public Sub QuayWallOnlyHideItems()
        ' Each RemoveAt(0) shifts the rest down, so three calls drop the first three categories.
        GAL_PROB_TYPE.ItemCategories.RemoveAt(0)
        GAL_PROB_TYPE.ItemCategories.RemoveAt(0)
        GAL_PROB_TYPE.ItemCategories.RemoveAt(0)
        MyProblemType = ProblemType_QuayWall
        RB_AnalysisBoth.Visible = False
        RB_Paratie.Visible = False
        PAN_LEM_NL.Visible = False
        PAN_NL.Visible = False
        RB_Conventional.Checked = True
        ' Items are removed from the highest index down to 0, so earlier removals do not shift
        ' positions still to be removed.
        For i As Integer = ProblemType_TieredWall To 0 Step -1
            GAL_PROB_TYPE.Items.RemoveAt(i)
        Next i
        ' This is called after MyProblemType is set and the gallery is trimmed, so the parameters
        ' follow the quay-wall type.
        Call ChangeProblemTypeParameters(MyProblemType)
        GRB_Toe.Visible = False
        GRB_StrutOpt.Visible = False
        Me.PAN_FE_FULL.Left = 160
        Me.RB_FEM.Left = 160
        Me.Panel8.Visible = False
        Me.Width = 800
    End Sub

    Private Sub CBX_RT_WALL_SelectedIndexChanged(
        ByVal sender As System.Object,
        ByVal e As System.EventArgs) Handles CBX_RT_WALL.SelectedIndexChanged
        ' SelectedIndex is -1 when nothing is selected, and drawing is skipped then.
        If CBX_RT_WALL.SelectedIndex >= 0 Then
            Call DrawWallSec()
        End If
    End Sub

    Private Sub BTN_SPT_Click(
        ByVal sender As System.Object,
        ByVal e As System.EventArgs) Handles BTN_SPT.Click

        Dim selectedSpt As Integer = CBX_SPTS.SelectedIndex
        Dim Dialogue As FRM_SPT
        Dialogue = New FRM_SPT(nDesignSection, -1)
        If Dialogue.GetValues Then
            If Project3D.SPT_Records IsNot Nothing Then
                ' The earlier selection is capped at the record count. When there are no records,
                ' it passes through unchanged.
                selectedSpt = Math.Min(selectedSpt, Project3D.SPT_Records.Count)
            End If
            Call UpdateSPTlist(selectedSpt)
        End If
    End Sub

End Class
