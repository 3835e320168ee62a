' Event handlers of the wizard form that keep its input grid consistent and show, hide, enable or
' disable controls according to the options picked. The grid handlers read an edited cell, check
' or convert it against the values in TXT_Top, TXT_D and TXT_h2B, and write the derived values
' into the other columns of the same row. The option handlers mostly copy a radio button or check
' box state onto related controls. The validating and row-deleting handlers do nothing while
' GridsAreUpdatingB is True. The grid, soil-code and unit handlers swallow any exception and leave
' controls as they were.
Imports Elegant


Partial Public Class FRM_Wizard
    Inherits System.Windows.Forms.Form

#Region "GR_Blocks"
    ''' <summary>
    ''' Range check for an edited DGR cell: columns 0 and 1 must not be negative, and column 2 must
    ''' lie between TXT_Top minus TXT_D and TXT_Top. A rejected value sets e.Cancel and then throws,
    ''' only to jump to the empty outer Catch, so the user stays in the cell.
    ''' </summary>
    Private Sub DGR__CellValidating(ByVal sender As Object, _
        ByVal e As DataGridViewCellValidatingEventArgs)

        Dim r As Integer
        Dim c As Integer
        Dim S As String
        Dim A As Double
        ' Lower bound for columns 0 and 1; column 2 overwrites it with its own bounds.
        Dim maxA As Double = 0


        Try


            '--- ARA STO ANOIGMA TO FORMA DE XWRIS TA DATA tote agnooume tis alages
            If GridsAreUpdatingB = True Then Exit Sub


            c = e.ColumnIndex
            r = e.RowIndex
            ' FormattedValue is the text as typed, so each case converts it itself.
            S = e.FormattedValue.ToString
            Select Case c
                'case of colum 1 (Hf)
                Case 0
                    Try
                        ' The implicit String-to-Double conversion throws on non-numeric text,
                        ' which is handled by the inner Catch, so bad text is never cancelled
                        ' here.
                        A = S
                    Catch ex As Exception
                        ' For column 0, bad text only changes the local S and leaves the Select
                        ' before the write below, so the cell value is untouched.
                        S = 2

                        Exit Select
                    End Try
                    ' maxA is still 0, so any negative value cancels the edit.
                    If A < maxA Then
                        e.Cancel = True
                        Throw New System.Exception

                    End If
                    DGR(c, r).Value = S
                Case 1

                    Try
                        A = S
                    Catch ex As Exception

                        ' For column 1, non-numeric text replaces the cell value with 2 and the
                        ' edit is accepted.
                        DGR(c, r).Value = 2

                        Exit Select
                    End Try
                    If A < maxA Then
                        e.Cancel = True
                        Throw New System.Exception

                    End If
                'case of colum 3 (z0A)
                Case 2
                    Try
                        A = S
                    Catch ex As Exception

                        DGR(c, r).Value = 2

                        Exit Select
                    End Try

                    '----- to panw orio
                    maxA = CDbl(TXT_Top.Text) - CDbl(TXT_D.Text)
                    ' Worked example: TXT_Top = 0 and TXT_D = 12 accept -12 to 0; -15 fails this
                    ' lower check and 2 fails the upper one. Text boxes that are not numeric make
                    ' CDbl throw, and the edit is then accepted.
                    If A < maxA Then
                        e.Cancel = True
                        Throw New System.Exception
                    End If
                    '----- to katw orio
                    maxA = CDbl(TXT_Top.Text)
                    If A > maxA Then
                        e.Cancel = True
                        Throw New System.Exception
                    End If


            End Select


            r = r


        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Recomputes the other two columns of the row from the edited column, so the user may enter
    ''' either the value in column 0 or the level in column 2. Non-numeric text or text boxes make a
    ''' conversion throw, and the row is then left partly or wholly unchanged.
    ''' </summary>
    Private Sub DGR__CellValidated(ByVal sender As Object, _
                                   ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DGR.CellValidated
        Dim row As Integer
        Dim col As Integer
        Dim S As String
        Dim B As Double
        Dim A As Double, maxA As Double = 0

        Try
            '---Here  we find the selected Cycle number 
            col = e.ColumnIndex
            row = e.RowIndex
            '----The value of the selected cell in the editing grid (as edited: under Mono the edit
            ' is committed to Value only after this event)
            S = sender(col, row).EditedFormattedValue.ToString


            ' A = S below throws on non-numeric text, which skips every write in the case.
            Select Case col
                'Hf column
                Case 0

                    'Input Value Hf
                    A = S

                    '---- negative hf
                    If A < 0 Then
                        ' A negative entry is stored as its magnitude, so the later columns always
                        ' derive from the absolute value.
                        A = Math.Abs(A)
                        DGR(0, row).Value = A

                    End If

                    'OutputValue h
                    B = CDbl(TXT_h2B.Text)
                    'output H 
                    A = A + B
                    ' Column 1 = |column 0| + TXT_h2B; e.g. -3 with TXT_h2B = 0.5 stores 3 in
                    ' column 0 and 3.5 here.
                    DGR(1, row).Value = A

                    'Output z0D
                    A = Math.Abs(CDbl(S))
                    ' Column 2 = TXT_Top - |column 0|; with TXT_Top = 100 the same -3 gives 97.
                    DGR(2, row).Value = CDbl(TXT_Top.Text) - A

                ' Column 1 is only an output, so editing it recomputes nothing.
                Case 2 - 1

                Case 2

                    'Input Value z0A
                    A = S

                    ' Inverse of column 0's case: TXT_Top = 100 and an entry of 97 give 3 in
                    ' column 0, then 3 + TXT_h2B in column 1. No range is enforced here, so an
                    ' entry above TXT_Top gives a negative column 0.
                    B = CDbl(TXT_Top.Text)
                    B = B - A
                    DGR(0, row).Value = B

                    'OutputValue h
                    A = B
                    B = CDbl(TXT_h2B.Text)
                    A = A + B
                    DGR(1, row).Value = A

            End Select


            row = row

        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Keeps the user from deleting rows when the grid has at most one row besides the last.
    ''' </summary>
    Private Sub DGR_UserDeletingRow(ByVal sender As Object, _
                                    ByVal e As System.Windows.Forms.DataGridViewRowCancelEventArgs) Handles DGR.UserDeletingRow


        Dim i As Integer
        Dim r As Integer

        'finds the number of the selected CYCLE
        If GridsAreUpdatingB Then Exit Sub


        Try
            i = sender.Rows.Count - 1 'count of items

            ' Rows.Count - 1 is 0 or less when one row or none is left; cancelling keeps that row.
            If i <= 0 Then
                e.Cancel = True
                Exit Try
            End If

            r = e.Row.Index

        Catch ex As Exception

            Exit Sub
        End Try


    End Sub

#End Region
#Region "RB_Blocks"

    ''' <summary>
    ''' The four soil-code option handlers set the same five controls. Only the single-case option
    ''' shows the case selector, only the design-section option allows linking and creating a base
    ''' case, and the no-code option disables the code list.
    ''' </summary>
    Private Sub RB_Code_ALLinDS_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RB_Code_ALLinDS.CheckedChanged
        LAB_SoilCase.Visible = False
        CBX_SoilCodeCase.Visible = False
        CBX_SoilCode.Enabled = True
        CHK_LinkDesignSection.Enabled = True
        CHK_CreateBaseCase.Visible = True
    End Sub
    Private Sub RB_Code_No_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RB_Code_No.CheckedChanged
        LAB_SoilCase.Visible = False
        CBX_SoilCodeCase.Visible = False
        CBX_SoilCode.Enabled = False
        CHK_LinkDesignSection.Enabled = False
        CHK_CreateBaseCase.Visible = False
    End Sub
    Private Sub RB_Code_AllinOne_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RB_Code_AllinOne.CheckedChanged
        LAB_SoilCase.Visible = False
        CBX_SoilCodeCase.Visible = False
        CBX_SoilCode.Enabled = True
        CHK_LinkDesignSection.Enabled = False
        CHK_CreateBaseCase.Visible = False
    End Sub

    Private Sub RB_Code_OneCase_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RB_Code_OneCase.CheckedChanged
        LAB_SoilCase.Visible = True
        CBX_SoilCodeCase.Visible = True
        CBX_SoilCode.Enabled = True
        CHK_LinkDesignSection.Enabled = False
        CHK_CreateBaseCase.Visible = False
    End Sub

    ''' <summary>
    ''' Refills the case list with the names in SoilCodes(k).S for the chosen code and selects the
    ''' first. A selection of -1 or an empty S array throws here, and the list is left cleared or
    ''' unselected.
    ''' </summary>
    Private Sub CBX_SoilCode_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CBX_SoilCode.SelectedIndexChanged
        Dim i As Integer
        Dim k As Integer = CBX_SoilCode.SelectedIndex
        Try
            CBX_SoilCodeCase.Items.Clear()
            For i = 0 To SoilCodes(k).S.GetUpperBound(0)
                CBX_SoilCodeCase.Items.Add(SoilCodes(k).S(i).Name)
            Next
            CBX_SoilCodeCase.SelectedIndex = 0
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Creating a base case is allowed only while linking to the design section is checked;
    ''' CheckBox2_Click_1 does the same.
    ''' </summary>
    Private Sub CBX_LinkToBase_Checked(ByVal sender As Object, ByVal e As System.EventArgs)
        CHK_CreateBaseCase.Enabled = CHK_LinkDesignSection.Checked
    End Sub

    ''' <summary>
    ''' Checking the half model shows PictureBox3 and restores the non-circular controls through
    ''' EnableCircularShaftItems(False); unchecking changes nothing.
    ''' </summary>
    Private Sub CheckBox1_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If CHK_ModelHalf.Checked = True Then
            PictureBox3.Visible = True
            PictureBox2.Visible = False
            EnableCircularShaftItems(False)
        Else
        End If
    End Sub

    ''' <summary>
    ''' Mirror of CheckBox1_Click for CHK_UseRight, which shows PictureBox2 instead.
    ''' </summary>
    Private Sub CheckBox2_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        If CHK_UseRight.Checked = True Then
            PictureBox3.Visible = False
            PictureBox2.Visible = True
            EnableCircularShaftItems(False)
        End If
    End Sub

    Private Sub RadioButton1_Click_2(ByVal sender As Object, ByVal e As System.EventArgs)
        EFG_SUP2.Visible = False
        EFG_SUP1.Visible = True
    End Sub

    ''' <summary>
    ''' SUP2 is moved onto SUP1's location, so whichever one is shown takes the same place.
    ''' </summary>
    Private Sub RadioButton2_Click_2(ByVal sender As Object, ByVal e As System.EventArgs)
        EFG_SUP1.Visible = False
        EFG_SUP2.Visible = True
        EFG_SUP2.Location = EFG_SUP1.Location
    End Sub

    ''' <summary>
    ''' The number of supports and TXT_h are mutually exclusive inputs; sender is late-bound, so it
    ''' must have a Checked property.
    ''' </summary>
    Private Sub CheckBox1_Click_1(ByVal sender As Object, ByVal e As System.EventArgs)
        If sender.Checked = True Then
            TXT_Nsupports.Enabled = True
            TXT_h.Enabled = False
        Else
            TXT_Nsupports.Enabled = False
            TXT_h.Enabled = True
        End If
    End Sub

    ''' <summary>
    ''' The four q and LQ boxes are usable only while this option is checked.
    ''' </summary>
    Private Sub RadioButton1_Click_3(ByVal sender As Object, ByVal e As System.EventArgs)
        If sender.checked = True Then
            TXT_q1.Enabled = True
            TXT_q2.Enabled = True
            TXT_LQ1.Enabled = True
            TXT_LQ2.Enabled = True
        Else
            TXT_q1.Enabled = False
            TXT_q2.Enabled = False
            TXT_LQ1.Enabled = False
            TXT_LQ2.Enabled = False
        End If

    End Sub

    ''' <summary>
    ''' The triangular load inputs follow this option the same way.
    ''' </summary>
    Private Sub RadioButton2_Click_3(ByVal sender As Object, ByVal e As System.EventArgs)
        If sender.checked = True Then
            TXT_Qtriang.Enabled = True
            TXT_LQ_Triang.Enabled = True
        Else
            TXT_Qtriang.Enabled = False
            TXT_LQ_Triang.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' RadioButton1_Click_4 through RadioButton4_Click_2 set the same states as RB_Code_No,
    ''' RB_Code_ALLinDS, RB_Code_AllinOne and RB_Code_OneCase, in that order.
    ''' </summary>
    Private Sub RadioButton1_Click_4(ByVal sender As Object, ByVal e As System.EventArgs)
        LAB_SoilCase.Visible = False
        CBX_SoilCodeCase.Visible = False
        CBX_SoilCode.Enabled = False
        CHK_LinkDesignSection.Enabled = False
        CHK_CreateBaseCase.Visible = False
    End Sub

    Private Sub RadioButton2_Click_4(ByVal sender As Object, ByVal e As System.EventArgs)
        LAB_SoilCase.Visible = False
        CBX_SoilCodeCase.Visible = False
        CBX_SoilCode.Enabled = True
        CHK_LinkDesignSection.Enabled = True
        CHK_CreateBaseCase.Visible = True
    End Sub

    Private Sub RadioButton3_Click_2(ByVal sender As Object, ByVal e As System.EventArgs)
        LAB_SoilCase.Visible = False
        CBX_SoilCodeCase.Visible = False
        CBX_SoilCode.Enabled = True
        CHK_LinkDesignSection.Enabled = False
        CHK_CreateBaseCase.Visible = False
    End Sub

    Private Sub RadioButton4_Click_2(ByVal sender As Object, ByVal e As System.EventArgs)
        LAB_SoilCase.Visible = True
        CBX_SoilCodeCase.Visible = True
        CBX_SoilCode.Enabled = True
        CHK_LinkDesignSection.Enabled = False
        CHK_CreateBaseCase.Visible = False
    End Sub

    Private Sub CheckBox2_Click_1(ByVal sender As Object, ByVal e As System.EventArgs)
        CHK_CreateBaseCase.Enabled = CHK_LinkDesignSection.Checked
    End Sub
#End Region

#Region "Units"
    ''' <summary>
    ''' Unit switch: only the button becoming checked acts, so a change of option converts once. Its
    ''' Tag, converted to Integer, selects the unit system for Me_Convert_Units. A Tag that does not
    ''' convert throws and is ignored.
    ''' </summary>
    Private Sub RB_Metric_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim i As Integer = -1
        Try
            If sender.checked = True Then
                i = sender.tag
                Me_Convert_Units(i)
            End If
        Catch ex As Exception
        End Try
    End Sub

#End Region


    Private Sub InitFormLocale()
        MOD_Localization.InitFormLocale(Me)

    End Sub

    ''' <summary>
    ''' The Paratie and Conventional click handlers repeat the group enabling done by their
    ''' CheckedChanged handlers.
    ''' </summary>
    Private Sub RB_Paratie_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RB_Paratie.Click

        GRB_ClassicalMethods.Enabled = False

    End Sub

    Private Sub RB_Conventional_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RB_Conventional.Click

        GRB_ClassicalMethods.Enabled = True


    End Sub

    Private Sub RB_ParatieClassic_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        GRB_ClassicalMethods.Enabled = True

    End Sub

    ''' <summary>
    ''' Each analysis option enables its own panel from its own Checked value, so the option being
    ''' unchecked disables its panel as well. UpdateDescribe gets 0 for conventional, 1 for Paratie
    ''' and 2 for both.
    ''' </summary>
    Private Sub RB_AnalysisBoth_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RB_AnalysisBoth.CheckedChanged

        If RB_AnalysisBoth.Checked Then
            GRB_ClassicalMethods.Enabled = True
            CHK_ConsiderArching.Visible = True
            UpdateDescribe(2)

        End If

        PAN_LEM_NL.Enabled = RB_AnalysisBoth.Checked

    End Sub

    Private Sub RB_Conventional_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RB_Conventional.CheckedChanged
        If RB_Conventional.Checked Then
            GRB_ClassicalMethods.Enabled = True
            CHK_ConsiderArching.Visible = False
            UpdateDescribe(0)
        End If
        PAN_LEM_PIC.Enabled = RB_Conventional.Checked
    End Sub

    Private Sub RB_Paratie_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RB_Paratie.CheckedChanged
        If RB_Paratie.Checked Then
            GRB_ClassicalMethods.Enabled = False
            CHK_ConsiderArching.Visible = True
            UpdateDescribe(1)
        End If

        PAN_NL.Enabled = RB_Paratie.Checked
    End Sub


    ''' <summary>
    ''' Using an existing wall disables the three wall-definition group boxes; unchecking enables
    ''' them again.
    ''' </summary>
    Private Sub CHK_UseExistingWall_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CHK_UseExistingWall.CheckedChanged
        Dim b As Boolean

        If CHK_UseExistingWall.Checked Then
            b = False
        Else
            b = True
        End If

        GroupBox3.Enabled = b
        GroupBox6.Enabled = b
        GroupBox2.Enabled = b

    End Sub


    ''' <summary>
    ''' The free-length combo and its label are shown only for support index 0. For that index, the
    ''' angle and Lb inputs are enabled only when the free-length index is 0 or less. Any other
    ''' support index leaves them as they were.
    ''' </summary>
    Private Sub RB_Tieback_CheckedChanged_1(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim rr As Boolean

        Select Case CBX_Support.SelectedIndex
            Case 0
                rr = True

        End Select
        CBX_TiebackFreeLength.Visible = rr
        LAB_TBFR.Visible = rr

        Select Case CBX_Support.SelectedIndex
            Case 0

                If CBX_TiebackFreeLength.SelectedIndex > 0 Then
                    rr = False
                Else
                    rr = True
                End If

                TXT_AngleB.Enabled = rr
                TXT_Lb.Enabled = rr
                LAB_Setback.Text = "Lb"
                GRB_6.Enabled = True  'setback

        End Select

    End Sub

    Private Sub RB_Cantilever_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RB_Cantilever.CheckedChanged
        If RB_Cantilever.Checked Then
            EFG_SUP1.Visible = False
            EFG_SUP2.Visible = False
        End If
    End Sub


    ''' <summary>
    ''' The wall-type handlers pick the preview image by index: soldier 0, sheet 1, secant 2,
    ''' tangent 3, diaphragm 4, SPTC 5, RT 6. Soldier, secant, tangent and SPTC enable
    ''' CBX_SoldierPile1, sheet enables CBX_SheetPile1, and none of them disables either list.
    ''' </summary>
    Private Sub RB_DiaphragmWall_CheckedChanged_1(ByVal sender As Object, ByVal e As System.EventArgs) Handles RB_DiaphragmWall.CheckedChanged
        If sender.Checked = True Then
            PBX_WallType.Image = ImageList111.Images(4)
        End If
    End Sub

    Private Sub RB_SoldierPile_CheckedChanged_1(ByVal sender As Object, ByVal e As System.EventArgs) Handles RB_SoldierPile.CheckedChanged
        If sender.Checked = True Then

            PBX_WallType.Image = ImageList111.Images(0)
            CBX_SoldierPile1.Enabled = True
        End If
    End Sub
    Private Sub RB_SheetPile_CheckedChanged_1(ByVal sender As Object, ByVal e As System.EventArgs) Handles RB_SheetPile.CheckedChanged
        If sender.Checked = True Then

            PBX_WallType.Image = ImageList111.Images(1)
            CBX_SheetPile1.Enabled = True
        End If
    End Sub


    Private Sub RB_SecantPile_CheckedChanged_1(ByVal sender As Object, ByVal e As System.EventArgs) Handles RB_SecantPile.CheckedChanged
        If sender.Checked = True Then
            PBX_WallType.Image = ImageList111.Images(2)
            CBX_SoldierPile1.Enabled = True
        End If
    End Sub
    Private Sub RB_TangentPile_CheckedChanged_1(ByVal sender As Object, ByVal e As System.EventArgs) Handles RB_TangentPile.CheckedChanged
        If sender.Checked = True Then
            CBX_SoldierPile1.Enabled = True
            PBX_WallType.Image = ImageList111.Images(3)
        End If
    End Sub

    Private Sub RB_SPTCWall_CheckedChanged_1(ByVal sender As Object, ByVal e As System.EventArgs) Handles RB_SPTCWall.CheckedChanged
        If sender.Checked = True Then
            CBX_SoldierPile1.Enabled = True
            PBX_WallType.Image = ImageList111.Images(5)
        End If
    End Sub


    Private Sub RB_RT_Wall_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RB_RT_Wall.CheckedChanged
        If sender.Checked = True Then

            PBX_WallType.Image = ImageList111.Images(6)
        End If
    End Sub

#Region "TOE AND DESIGN OF HNEXT STAGE-"


    ''' <summary>
    ''' Shares its logic with EnableDisableTiebackFreeL, which changes visibility rather than
    ''' enabled state.
    ''' </summary>
    Private Sub CBX_TiebackFreeLength_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CBX_TiebackFreeLength.SelectedIndexChanged

        EnableDisableTiebackFreeL()

    End Sub
    ''' <summary>
    ''' r is True only for support index 0 with a free-length index of 0 or less. For example,
    ''' support 0 with free length 1 hides the angle, Lb and setback controls, and any other support
    ''' hides them too.
    ''' </summary>
    Private Sub EnableDisableTiebackFreeL()
        Dim r As Boolean = False
        Select Case CBX_Support.SelectedIndex
            Case 0
                r = True

                If CBX_TiebackFreeLength.SelectedIndex > 0 Then
                    r = False
                End If

        End Select
        TXT_AngleB.Visible = r
        TXT_Lb.Visible = r
        LAB_L32.Visible = r
        TXT_AngleB.Visible = r
        LAB_AngleB.Visible = r
        Label46.Visible = r
        LAB_Setback.Visible = r
    End Sub

    ''' <summary>
    ''' The next-stage height panel is needed only when stages are not equally spaced.
    ''' </summary>
    Private Sub CHK_EquallySpace_CheckedChanged_1(ByVal sender As Object, ByVal e As System.EventArgs) Handles CHK_EquallySpace.CheckedChanged
        If CHK_EquallySpace.Checked Then
            PAN_hNextStage.Visible = False
        Else
            PAN_hNextStage.Visible = True
        End If

    End Sub


    ''' <summary>
    ''' The toe factor-of-safety panel is shown only for automatic toe design.
    ''' </summary>
    Private Sub CHK_Toe_AutoDesign_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CHK_Toe_AutoDesign.CheckedChanged
        PAN_ToeFS.Visible = CHK_Toe_AutoDesign.Checked

    End Sub

#End Region

#Region "CIRCULAR BLOCK"


    Private Sub RB_CircularShaft_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RB_CircularShaft.CheckedChanged

        PIC_Circular.Visible = RB_CircularShaft.Checked

    End Sub

    ''' <summary>
    ''' Passes the circular-shaft state to EnableCircularShaftItems.
    ''' </summary>
    Private Sub RB_CircularClick(ByVal sender As Object, ByVal e As System.EventArgs)
        EnableCircularShaftItems(RB_CircularShaft.Checked)
    End Sub
    ''' <summary>
    ''' B1 True switches the form to circular-shaft mode: the soldier and tangent pile options and
    ''' GRB_1, GRB_2, GRB_5 and GRB_6 are hidden, and the circular group fills its container. B1
    ''' False reverses every visibility change.
    ''' </summary>
    Private Sub EnableCircularShaftItems(ByVal B1 As Boolean)
        Dim b As Boolean

        ' Step 1: if Circular is select then UN-Enable Soldier and Tangent piles
        If B1 Then
            ' Runs before those options are hidden, so the selected wall type never stays on a
            ' hidden button.
            If RB_SoldierPile.Checked Then b = True
            If RB_TangentPile.Checked Then b = True

            If b Then
                ' Checking the diaphragm wall also raises its CheckedChanged handler, which sets
                ' preview image 4.
                RB_DiaphragmWall.Checked = True
            End If
        End If

        b = Not B1

        ' Enable  Wall Selection
        RB_SoldierPile.Visible = b
        RB_TangentPile.Visible = b
        ' Enable  Supports and setback Selection
        GRB_1.Visible = b
        GRB_2.Visible = b
        GRB_5.Visible = b
        GRB_6.Visible = b

        ' Enable Circular Block  Selection
        GRB_Circular.Dock = DockStyle.Fill
        GRB_Circular.Visible = B1

        ' Enable Circular Radius Selection
        LAB_Rshaft.Visible = B1

        b = False

    End Sub

    ''' <summary>
    ''' The steel section list is needed only for steel walers, the PAN_CircWalers panel only for
    ''' concrete ones.
    ''' </summary>
    Private Sub RB_CircWaler_Steel_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RB_CircWaler_Steel.CheckedChanged
        CBX_RING_SteelSection.Visible = RB_CircWaler_Steel.Checked

    End Sub

    Private Sub RB_CircWaler_CONC_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RB_CircWaler_CONC.CheckedChanged
        PAN_CircWalers.Visible = RB_CircWaler_CONC.Checked

    End Sub
    ''' <summary>
    ''' The cap beam, liner and waler groups are each shown only while their check box is checked.
    ''' </summary>
    Private Sub CHK_CreateCapBeam_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CHK_CreateCapBeam.CheckedChanged
        GRB_CapBeam.Visible = CHK_CreateCapBeam.Checked

    End Sub

    Private Sub CHK_ConstructLiners_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CHK_ConstructLiners.CheckedChanged
        GRB_LinerOptions.Visible = CHK_ConstructLiners.Checked


    End Sub
    Private Sub CHK_CircularWalers_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles CHK_CircularWalers.CheckedChanged

        GRB_Walers.Visible = CHK_CircularWalers.Checked


    End Sub

#End Region
End Class
