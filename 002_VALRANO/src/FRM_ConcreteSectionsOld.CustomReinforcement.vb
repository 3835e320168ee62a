' Handles the custom-reinforcement part of the concrete section form. It switches user-defined
' rebar groups on and off, lists them in a grid, edits, deletes or regenerates them, and picks the
' drawing command used to add new bars. Most handlers take the selected index of
' LST_ConcreteSections and use it to index both MyC1 and DetailSec, so those two arrays have to
' stay aligned with the list. After a section's rebars change, the handlers rebuild its detailed
' section, refill DGV_User through UpdateUserGrid and invalidate the form so the drawing repaints.
' The three add-toggles share COMM_Current and tempBars, and pressing one releases the other two.
Imports MOD_RCsolver_Calculations
Imports DeepExLink.Geometry
Imports DeepExLink.Drawing
Imports DeepExLink.Drawing.Zone
Imports DxLink
Imports System.Collections.ObjectModel
Imports CalnotoCadMark2
Imports CalnotoCadMark2.CalnotoGeometry

Partial Public Class FRM_ConcreteSectionsOld
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Looks through the drawn section's rebars for any marked selected and sends focus to its
    ''' editor. The fixed groups TOP, BOTTOM, LEFT and RIGHT (compared in upper case) go to the
    ''' first tab. Groups whose name starts with "GROUP" open a layer editor on the matching user
    ''' layer and then switch to the second tab. Any runtime error jumps to L4 and ends the method
    ''' silently.
    ''' </summary>
    Private Sub Handle_DoubleClick(ByRef c As ConcreteDetailedSection)

        On Error GoTo L4
        If c.MyRB IsNot Nothing Then
            For I As Integer = 0 To c.MyRB.GetUpperBound(0)
                If c.MyRB(I).IsSelected Then
                    Select Case c.MyRB(I).GROUP.ToUpper
                        Case "TOP"
                            CBX_Rtop.Focus()
                            TabControl1.SelectedIndex = 0
                        Case "BOTTOM"
                            CBX_Rbot.Focus()
                            TabControl1.SelectedIndex = 0
                        Case "LEFT"
                            CBX_Rtop.Focus()
                            TabControl1.SelectedIndex = 0
                        Case "RIGHT"
                            CBX_Rtop.Focus()
                            TabControl1.SelectedIndex = 0
                    End Select
                    If c.MyRB(I).GROUP.ToUpper.StartsWith("GROUP") Then
                        ' Drops the first six characters, the length of "Group ". For "Group 3",
                        ' ss is "3" and S becomes 2, which is the zero-based index into
                        ' UserRebars, matching the one-based labels UpdateUserGrid writes.
                        Dim ss As String = c.MyRB(I).GROUP.Substring(6, c.MyRB(I).GROUP.Length - 6)
                        ' The string converts implicitly to an integer; text that is not numeric
                        ' raises an error and jumps to L4.
                        Dim S As Integer = ss
                        S = Math.Round(ss - 1)
                        Dim ll As Integer = LST_ConcreteSections.SelectedIndex
                        Dim layerEditForm As New FRM_ReinforcementLayerEdit(MyC1(ll).UserRebars(S))
                        ResetDetailedSection(ll)
                        UpdateUserGrid(MyC1(ll), DGV_User)
                        TabControl1.SelectedIndex = 1
                        Me.Invalidate()
                    End If
                End If
            Next
        End If
        Exit Sub
L4:

    End Sub


    Private Sub CHK_UseCustomReinforcement_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_UseCustomReinforcement.CheckedChanged
        ' The user group box and rebar panel follow the check box, and the standard top and bottom
        ' bar panels are disabled while custom reinforcement is on.
        GRB_User.Visible = CHK_UseCustomReinforcement.Checked
        If (CHK_UseCustomReinforcement.Checked = True) Then
            Panel_Rebars_Bot.Enabled = False
            Panel_Rebars_Top.Enabled = False
        Else
            Panel_Rebars_Bot.Enabled = True
            Panel_Rebars_Top.Enabled = True
        End If
        PAN_UserRebars.Visible = CHK_UseCustomReinforcement.Checked
    End Sub

    ''' <summary>
    ''' This runs on Click rather than CheckedChanged, so the section's flag and the Reinforcement
    ''' tab change on a user click and not when code sets Checked. The tab is added or removed only
    ''' if its current presence differs, so it never appears twice.
    ''' </summary>
    Private Sub CHK_UseCustomReinforcement_Clicked(sender As Object, e As EventArgs) Handles CHK_UseCustomReinforcement.Click

        ' When no section is selected, SelectedIndex is -1 and indexing MyC1 fails; Resume Next
        ' then skips each failing statement.
        On Error Resume Next


        Dim A As Integer = LST_ConcreteSections.SelectedIndex


        MyC1(A).UseUserRebars = CHK_UseCustomReinforcement.Checked

        With LST_ConcreteSections
            ResetDetailedSection(.SelectedIndex)
        End With


        If CHK_UseCustomReinforcement.Checked = True Then
            If (TabControl1.TabPages.Contains(TabReinforcement) = False) Then
                TabControl1.TabPages.Add(TabReinforcement)


            End If
        Else
            If (TabControl1.TabPages.Contains(TabReinforcement) = False) Then
            Else
                TabControl1.TabPages.Remove(TabReinforcement)
            End If

        End If

        PIC_Draw1.Invalidate()
        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Regenerates the user groups from the general top and bottom layout held in the section's
    ''' detailed drawing.
    ''' </summary>
    Private Sub BTN_ResetUserBars_Click(sender As Object, e As EventArgs) Handles BTN_ResetUserBars.Click

        On Error Resume Next
        Dim A As Integer = LST_ConcreteSections.SelectedIndex
        ' In general mode 1 the first top and bottom rows are raised to at least 2 bars before
        ' regenerating: N = 1 becomes 2, while N = 4 stays 4.
        If MyRCsolver.GeneralMode = 1 Then
            MyC1(A).RStop(0).N = Math.Max(MyC1(A).RStop(0).N, 2)
            MyC1(A).RSbot(0).N = Math.Max(MyC1(A).RSbot(0).N, 2)
        End If

        MyC1(A).UserRebars.Clear()
        MyC1(A).ResetUserBarLinesFromGeneral(DetailSec(A))


        ' Shows the possibly raised counts in the text boxes.
        TXT_NRbot.Text = MyC1(A).RSbot(0).N
        TXT_NRtop.Text = MyC1(A).RStop(0).N

        UpdateUserGrid(MyC1(A), DGV_User)
        ResetDetailedSection(A)


    End Sub


    ''' <summary>
    ''' Clears and refills the grid with one row per user group. Column 0 gets a one-based label
    ''' such as "Group 1" for index 0, and column 1 gets the bar count and rebar name. Row k matches
    ''' group k only because the grid is cleared first and rows are added in order. The Tag keeps
    ''' the zero-based index for DGV_User_RowDeleted. A null UserRebars leaves the grid empty.
    ''' </summary>
    Private Sub UpdateUserGrid(ByRef C As ConcreteSection, ByRef D As DataGridView)
        D.Rows.Clear()
        If C.UserRebars IsNot Nothing Then
            For k As Integer = 0 To C.UserRebars.Count - 1

                D.Rows.Add()
                D.Rows(k).Tag = k

                D.Item(0, k).Value = "Group " & k + 1
                D.Item(1, k).Value = C.UserRebars(k).nBars & " bars " & C.UserRebars(k).R.Name


            Next
        End If
    End Sub


    Private Sub TOG_Add_Line_PressedChanged(sender As Object, e As EventArgs) Handles TOG_Add_Line.PressedChanged
        ' Cleared first, so a released toggle leaves no drawing command active; a pressed one sets
        ' its command after releasing the others, whose handlers clear it.
        COMM_Current = 0
        If TOG_Add_Line.Pressed = True Then
            TOG_Add_Single.Pressed = False
            TOG_Add_Circular.Pressed = False
            COMM_Current = COMM_Draw_RebarLine
            ' Discards any temporary bars held from an earlier command.
            tempBars = Nothing
        End If


    End Sub

    Private Sub TOG_Add_Single_PressedChanged(sender As Object, e As EventArgs) Handles TOG_Add_Single.PressedChanged
        COMM_Current = 0
        If TOG_Add_Single.Pressed = True Then
            TOG_Add_Line.Pressed = False

            TOG_Add_Circular.Pressed = False
            COMM_Current = COMM_Draw_RebarSingle
            tempBars = Nothing
        End If

    End Sub

    Private Sub TOG_Add_Circular_PressedChanged(sender As Object, e As EventArgs) Handles TOG_Add_Circular.PressedChanged
        COMM_Current = 0
        If TOG_Add_Circular.Pressed = True Then
            TOG_Add_Line.Pressed = False
            TOG_Add_Single.Pressed = False
            COMM_Current = COMM_Draw_RebarCircle
            tempBars = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Releases all three toggles and clears the active drawing command.
    ''' </summary>
    Private Sub ResetAddCommands()
        TOG_Add_Circular.Pressed = False
        TOG_Add_Line.Pressed = False
        TOG_Add_Single.Pressed = False
        COMM_Current = 0
    End Sub

    ''' <summary>
    ''' Removes every user group of the selected section without regenerating any, unlike
    ''' BTN_ResetUserBars_Click.
    ''' </summary>
    Private Sub BTN__Click(sender As Object, e As EventArgs) Handles BTN_.Click
        On Error Resume Next
        Dim A As Integer = LST_ConcreteSections.SelectedIndex
        MyC1(A).UserRebars.Clear()
        UpdateUserGrid(MyC1(A), DGV_User)
        ResetDetailedSection(A)
    End Sub

    Private Sub DGV_User_CellContentClick(sender As Object, e As DataGridViewCellEventArgs) Handles DGV_User.CellContentClick
        On Error Resume Next

        ' Only clicks in column 1, the bar description, act. The row index is used directly as the
        ' group index because of the order UpdateUserGrid fills rows in.
        Select Case e.ColumnIndex
            Case 1
                Dim ss As Integer = LST_ConcreteSections.SelectedIndex
                Dim I As Integer = e.RowIndex
                Dim layerEditForm As New FRM_ReinforcementLayerEdit(MyC1(ss).UserRebars(I))
                ResetDetailedSection(ss)
                UpdateUserGrid(MyC1(ss), DGV_User)
                Me.Invalidate()
        End Select
    End Sub

    Private Sub DGV_User_RowDeleted(sender As Object, e As DataGridViewRowEventArgs) Handles DGV_User.UserDeletedRow
        On Error Resume Next
        Dim ss As Integer = LST_ConcreteSections.SelectedIndex
        ' Removes the layer of the deleted row (its Tag holds the layer's index, as the row has
        ' left the grid), then refills the grid so the group labels renumber.
        MyC1(ss).DeleteUserReinforcementLayer(e.Row.Tag)
        UpdateUserGrid(MyC1(ss), DGV_User)

        PIC_Draw1.Invalidate()
    End Sub

    Private Sub CBX_ShowReinforcement_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_ShowReinforcement.SelectedIndexChanged
        On Error GoTo L0
        ' The chosen view is kept in CUR_SEC_VIEW, and every section's detailed drawing is rebuilt
        ' with it, not only the selected one. An error jumps to L0 and skips the repaint.
        CUR_SEC_VIEW = CBX_ShowReinforcement.SelectedIndex
        For I As Integer = 0 To MyC1.GetUpperBound(0)
            DetailSec(I) = New ConcreteDetailedSection
            DetailSec(I).SetFromConcreteSection(MyC1(I), 0, True, False, True, CUR_SEC_VIEW, isBeam, MyRCsolver.GeneralMode)

        Next

        PIC_Draw1.Invalidate()
        Me.Invalidate()

L0:
    End Sub

    ''' <summary>
    ''' Stores the chosen leg count. In general mode 0, the top and bottom first rows then get as
    ''' many bars as there are legs. With nWgeneral 1 and more than 2 legs, one-row left and right
    ''' layers get the remaining bars and copy C and R from the top row; 4 legs give 4 top, 4
    ''' bottom, 2 left and 2 right. With 2 or fewer legs, the side layers are set to Nothing.
    ''' </summary>
    Private Sub CBX_N_of_stirrup_legs_SelectedChangeCommitted(sender As Object, e As EventArgs) Handles CBX_N_of_stirrup_legs.SelectionChangeCommitted
        On Error Resume Next
        Dim I As Integer = LST_ConcreteSections.SelectedIndex
        MyC1(I).N_stirrup_legs = CBX_N_of_stirrup_legs.Text
        If MyRCsolver.GeneralMode = 0 Then
            Select Case nWgeneral
                Case 0
                    MyC1(I).RSbot(0).N = MyC1(I).N_stirrup_legs
                    MyC1(I).RStop(0).N = MyC1(I).N_stirrup_legs
                Case 1
                    MyC1(I).RSbot(0).N = MyC1(I).N_stirrup_legs
                    MyC1(I).RStop(0).N = MyC1(I).N_stirrup_legs
                    If MyC1(I).N_stirrup_legs > 2 Then
                        ReDim MyC1(I).RSleft(0)
                        ReDim MyC1(I).RSright(0)
                        MyC1(I).RSleft(0).N = MyC1(I).N_stirrup_legs - 2
                        MyC1(I).RSright(0).N = MyC1(I).N_stirrup_legs - 2
                        MyC1(I).RSright(0).C = MyC1(I).RStop(0).C
                        MyC1(I).RSleft(0).C = MyC1(I).RStop(0).C
                        MyC1(I).RSleft(0).R = MyC1(I).RStop(0).R
                        MyC1(I).RSright(0).R = MyC1(I).RStop(0).R

                    Else
                        MyC1(I).RSleft = Nothing
                        MyC1(I).RSright = Nothing
                    End If
            End Select

        End If
        ' Rebuilds only the selected section's detailed drawing, with the same arguments the view
        ' handler uses.
        DetailSec(I) = New ConcreteDetailedSection

        DetailSec(I).SetFromConcreteSection(MyC1(I), 0, True, False, True, CUR_SEC_VIEW, isBeam, MyRCsolver.GeneralMode)

        PIC_Draw1.Invalidate()
        Me.Invalidate()
    End Sub

    Private Sub ShowOrHideShearBarNumbers(ByRef MyC As ConcreteSection)

        Dim kk As Boolean = True


        ' The leg-count box and its label are hidden for T sections and shown for every other
        ' type.
        If MyC.Type = ConcreteSectionType.Tsection Then kk = False
        CBX_N_of_stirrup_legs.Visible = kk
        Label1.Visible = kk

    End Sub


    Private Sub CHK_UseGFRP_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_UseGFRP.CheckedChanged
        ' The GFRP panel and the rebar material panel are always shown alternately.
        PAN_GFRP.Visible = CHK_UseGFRP.Checked
        PAN_REB_MAT.Visible = Not PAN_GFRP.Visible
    End Sub

    Private Sub CBX_N_of_stirrup_legs_SelectedIndexChanged(sender As Object, e As EventArgs)

    End Sub
End Class
