''' <summary>
''' Edits an embankment template through a modal dialog. The constructor fills the wall-section and
''' soil lists from the shared project data, labels the length fields with the project unit, copies
''' the template into the controls, then blocks on ShowDialog. Values are written back only if
''' GetVals is set when the dialog closes, which only OK does, so Cancel leaves the template
''' unchanged.
''' </summary>
Public Class FRM_EmbankmentTemplate
    ''' <summary>
    ''' Stays False unless OK is clicked; the constructor checks it after ShowDialog returns.
    ''' </summary>
    Public GetVals As Boolean
    Friend Sub New(ByRef o As EmbankmentTemplate)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.


        UpdateWallList(CBX_WallSection, Project3D.WallSections)

        ' Starts at 1, so soil entry 1 becomes combo item 0; UpdateFRM and GetFRM rely on this
        ' one-place shift.
        For i As Integer = 1 To Project3D.Soils.GetUpperBound(0)
            CBX_SOIL_TYPE.Items.Add(Project3D.Soils(i).Name)

        Next
        LAB_L2.Text = Project3D.GeneralInfo.UnitL
        LAB_L3.Text = Project3D.GeneralInfo.UnitL
        LAB_L4.Text = Project3D.GeneralInfo.UnitL
        LAB_L6.Text = Project3D.GeneralInfo.UnitL

        UpdateFRM(o)
        ' Blocks until a button hides the form, so GetFRM only sees the user's final entries.
        Me.ShowDialog()

        If GetVals Then GetFRM(o)

    End Sub
    Private Sub UpdateWallList(ByRef c As ComboBox, ByRef W() As Wall)
        c.Items.Clear()
        For Each wallSection In W

            c.Items.Add(wallSection.Name)
        Next
    End Sub
    Private Sub UpdateFRM(ByRef o As EmbankmentTemplate)

        TXT_Name.Text = o.NAME
        TXT_EL.Text = o.TOP_EL
        TXT_SLOPE_L_H.Text = o.SLOPE_LEFT_H
        TXT_SLOPE_L_V.Text = o.SLOPE_LEFT_V
        TXT_SLOPE_R_H.Text = o.SLOPE_RIGHT_H
        TXT_SLOPE_R_V.Text = o.SLOPE_RIGHT_V
        TXT_Width.Text = o.TOP_WIDTH

        ' Soil index 3 selects combo item 2; an index of 0 gives -1, leaving no soil selected.
        CBX_SOIL_TYPE.SelectedIndex = o.SOIL_INDEX - 1

        TXT_Stickup.Text = o.WallTopEL
        TXT_EmbedBelow.Text = o.WallEmbedBelowBase
        CHK_SpecifyStickUpEL.Checked = o.UseStickUpElevation
        CHK_UseWall.Checked = o.UseWall
        ' Wall sections are listed from element 0, so the stored index maps straight to the combo
        ' item.
        CBX_WallSection.SelectedIndex = o.WallSectionIndex

    End Sub
    Private Sub GetFRM(ByRef o As EmbankmentTemplate)
        o.NAME = TXT_Name.Text
        o.TOP_EL = TXT_EL.Text
        o.SLOPE_LEFT_H = TXT_SLOPE_L_H.Text
        o.SLOPE_LEFT_V = TXT_SLOPE_L_V.Text
        o.SLOPE_RIGHT_H = TXT_SLOPE_R_H.Text
        o.SLOPE_RIGHT_V = TXT_SLOPE_R_V.Text
        o.TOP_WIDTH = TXT_Width.Text


        ' Reverses the shift: combo item 2 is stored as soil 3.
        o.SOIL_INDEX = CBX_SOIL_TYPE.SelectedIndex + 1
        o.WallTopEL = TXT_Stickup.Text
        o.WallEmbedBelowBase = TXT_EmbedBelow.Text
        o.UseStickUpElevation = CHK_SpecifyStickUpEL.Checked
        o.UseWall = CHK_UseWall.Checked
        o.WallSectionIndex = CBX_WallSection.SelectedIndex
    End Sub

    Private Sub BTNOk_Click(sender As Object, e As EventArgs) Handles BTNOk.Click
        GetVals = True
        ' Hiding ends ShowDialog and returns control to the constructor with GetVals already set.
        Me.Hide()
    End Sub

    Private Sub BTNCancel_Click(sender As Object, e As EventArgs) Handles BTNCancel.Click
        Me.Hide()
    End Sub

    Private Sub CHK_SpecifyStickUpEL_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_SpecifyStickUpEL.CheckedChanged
        PAN_STICKUP.Visible = CHK_SpecifyStickUpEL.Checked
        PAN_Wall_Stick.Visible = CHK_SpecifyStickUpEL.Checked
    End Sub

    Private Sub CHK_UseWall_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_UseWall.CheckedChanged
        PAN_WALL_5.Visible = CHK_UseWall.Checked
        PAN_WALL.Visible = CHK_UseWall.Checked
        PAN_WALL3.Visible = CHK_UseWall.Checked
    End Sub

    Private Sub BTN_EDIT_WALL_Click(sender As Object, e As EventArgs) Handles BTN_EDIT_WALL.Click
        Dim changedData As Boolean
        ' Saved because rebuilding the list below clears the combo's items and its selection.
        Dim TempWallIndex As Integer = CBX_WallSection.SelectedIndex
        Dim frmWa As New FRM_Wall(False, CBX_WallSection.SelectedIndex, changedData)
        ' The list is rebuilt only when changedData is True after the wall editor returns.
        If changedData Then
            UpdateWallList(CBX_WallSection, Project3D.WallSections)
            Dim N As Integer = Project3D.WallSections.GetUpperBound(0)

            ' If the old selection is still within the upper bound, it stays selected. Old
            ' index 2 with upper bound 4 selects 2. Otherwise the first is selected.
            If N >= TempWallIndex Then
                CBX_WallSection.SelectedIndex = TempWallIndex
            Else
                CBX_WallSection.SelectedIndex = 0
            End If
        End If
    End Sub


End Class
