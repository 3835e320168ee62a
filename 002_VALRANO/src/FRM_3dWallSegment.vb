' Edits one wall segment of a wall perimeter in a modal dialog: its design section and wall
' choice, bracing lines, arching options and worst-load flag. The main constructor fills the
' controls from the segment, copies it into the working copy WS0 and blocks in ShowDialog. When
' the dialog returns, it either writes the values back and rebuilds the model, or removes the wale
' segments and anchors added while it was open. Bracing-line edits go to WS0, but the anchor
' buttons also push WS0's lines into the project's segment before adding anchors. A preview of the
' selected wall section is redrawn on paint, resize, move, load and focus.
Imports System.Xml

Public Class FRM_3dWallSegment
    ''' <summary>
    ''' Set only by BTNOk_Click after the arching values pass the numeric check; the constructor
    ''' reads it after ShowDialog returns to choose between commit and rollback.
    ''' </summary>
    Public GetVals As Boolean
    Dim MyIMG As Bitmap


    ''' <summary>
    ''' Working copy of the segment, filled by WS.Copy before the dialog is shown; grid edits change
    ''' it, and GetMyForm copies its bracing lines into the real segment only on OK.
    ''' </summary>
    Dim WS0 As New WallSegment(" ")
    ''' <summary>
    ''' Indexes into Project3D.WaleSegments of the wale segments appended during this session, in
    ''' the order they were added, so Cancel can remove them.
    ''' </summary>
    Dim tempWS As New List(Of Integer)
    ''' <summary>
    ''' Anchors at or beyond this index are counted as added by this dialog and are removed on
    ''' Cancel.
    ''' </summary>
    Dim tempInitCountAnch3d As Integer
    Dim MyWPindex As Integer
    Dim MyWallSegIndx As Integer
    Dim CurrentStg As Integer

    Dim cacheWS As WallSegment

    ''' <summary>
    ''' Placement used only for the preview; DrawWallSectionTemp sets X and Y before each draw.
    ''' </summary>
    Dim Winst As New WallInstance

    ''' <summary>
    ''' Builds the form only so that AddControlFormToXml can record its controls in the XML
    ''' document; it neither shows the form nor touches the project.
    ''' </summary>
    Sub New(ByRef xDoc As XmlDocument, ByRef node As XmlElement)

        InitializeComponent()
        InitFormLocale()
        AddControlFormToXml(Me, xDoc, node)

    End Sub

    ''' <summary>
    ''' WS should be the segment at WallPerimeters(WP_Index).SEGS(WallSegIndx): edits are written to
    ''' WS, but anchor coordinates and topo adjustment use the indexes. MyN is kept as CurrentStg
    ''' and passed to the wale and anchor helpers.
    ''' </summary>
    Sub New(ByRef WS As Object, ByRef WP_Index As Integer, ByRef WallSegIndx As Integer, ByRef MyN As Integer)

        InitializeComponent()
        InitFormLocale()
        ' The design-section list must be filled before UpdateMyForm sets CBX_DS.SelectedIndex,
        ' because that change fires CBX_DS_SelectedIndexChanged, which fills the wall list.
        Update_DS_List(Project3D.DesignSections)
        MyIMG = New Bitmap(PIC_WALL.Width, PIC_WALL.Height)

        UpdateMyForm(WS, Project3D.WallPerimeters(WP_Index))

        cacheWS = WS

        MyWPindex = WP_Index
        MyWallSegIndx = WallSegIndx
        CurrentStg = MyN
        Dim wallsecndx As Integer
        Dim DSindex As Integer
        Dim WIndx As Integer
        Dim WallSecIndx As Integer
        ' Draws the first preview; any exception here, such as having no selection, is swallowed
        ' so the dialog still opens.
        Try
            DSindex = Me.CBX_DS.SelectedIndex
            WIndx = Me.CBX_WI.SelectedIndex
            WallSecIndx = Project3D.DesignSections(DSindex).MyWallIndex(WIndx)
            If wallsecndx >= 0 Then DrawWallSectionTemp(Project3D.WallSections(WallSecIndx), PIC_WALL, Winst)
        Catch ex As Exception
        End Try

        ' Taken before any anchor button can append to Anchors3D.
        tempInitCountAnch3d = Project3D.Anchors3D.Count


        ' Made after UpdateMyForm filled the grid from WS itself; all later grid refreshes read
        ' WS0.
        WS.Copy(WS0, False, " ", Project3D)
        ' Option 0 means no elevation adjustment after commit.
        CBX_TopoElevations.SelectedIndex = 0
        MyBase.ShowDialog()


        ' The commit order is: write the form values, recompute anchor coordinates from the
        ' bracing lines, rebuild perimeters and supports, and then adjust for topography (1
        ' adjusts this segment only, 2 the whole perimeter). Failures in the topo step are
        ' ignored.
        If GetVals Then
            GetMyForm(WS, Project3D.WallPerimeters(WP_Index))
            Project3D.WallPerimeters(WP_Index).SEGS(WallSegIndx).SetAnchorCoordinatesFromBracingLines(Project3D)
            Project3D.UpdateWallPerimetersInModel()
            Project3D.UpdateSupportsInModel(False)
            Try
                Select Case CBX_TopoElevations.SelectedIndex
                    Case 0

                    Case 1
                        Project3D_Deep.AdjustWallSegmentElevationsForTopo(Project3D.WallPerimeters(WP_Index).SEGS(WallSegIndx), Project3D)

                    Case 2

                        Project3D_Deep.AdjustWallPerimeterElevationsForTopo(Project3D.WallPerimeters(WP_Index), Project3D)

                End Select

            Catch ex As Exception

            End Try
        Else
            ' Each stored index was Count-1 when it was added, so the list is ascending. Removing
            ' from the end keeps the lower indexes valid: with tempWS = {12, 13}, index 13 is
            ' removed first, then 12.
            If tempWS.Count > 0 Then
                wallsecndx = tempWS(0)
                For k As Integer = tempWS.Count - 1 To 0 Step -1
                    Project3D.WaleSegments.RemoveAt(tempWS(k))
                Next
            End If
            ' With 20 anchors at opening and 23 now, indexes 22, 21 and 20 are removed.
            For k As Integer = Project3D.Anchors3D.Count - 1 To tempInitCountAnch3d Step -1
                Project3D.Anchors3D.RemoveAt(k)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Localization errors are ignored so the form still opens with its designer texts.
    ''' </summary>
    Private Sub InitFormLocale()
        Try
            MOD_Localization.InitFormLocale(Me)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' On Error Resume Next lets one failing assignment, such as an out-of-range combo index, skip
    ''' ahead so the remaining fields are still filled.
    ''' </summary>
    Private Sub UpdateMyForm(ByRef W As WallSegment, ByRef WP As WallPerimeter)
        On Error Resume Next
        TXT_Name.Text = W.Name
        If W.UseCustomDS Then
            Me.CBX_DS.SelectedIndex = W.DSindex
            Me.CBX_WI.SelectedIndex = W.WallIndex

        Else
            Me.CBX_DS.SelectedIndex = WP.DS_Index
            Me.CBX_WI.SelectedIndex = WP.W_Index
        End If
        CHK_UseCustomDS.Checked = W.UseCustomDS

        ' The grid is built from the passed segment because WS0 has not been copied yet at this
        ' point.
        UpdateBracingLevelFRM(W, DGVB)

        CBX_Arching_Mode.SelectedIndex = W.ArchMode
        CHK_ArchEnd.Checked = W.ConsiderArchOnEnd
        CHK_ArchStart.Checked = W.ConsiderArchOnStart

        TXT_ArchCenter.Text = W.ArchPercentAtCenter
        TXT_ArchCorner.Text = W.ArchPercentAtCorner
        TXT_Arch_aLbyH.Text = W.ArchUser_aByH

        CHK_LOADWORST.Checked = W.LinkedDSpassWorstLoad
    End Sub

    ''' <summary>
    ''' Each row k matches BracingLines(k), with the name in column 0 and "Edit" in column 1. The
    ''' delete, edit and add-anchor handlers rely on this row-to-index match.
    ''' </summary>
    Private Sub UpdateBracingLevelFRM(ByRef W As WallSegment, ByRef D As DataGridView)
        D.Rows.Clear()

        If W.BracingLines.Count = 0 Then Exit Sub
        For k As Integer = 0 To W.BracingLines.Count - 1
            D.Rows.Add()
            D.Item(0, k).Value = W.BracingLines(k).Name
            D.Item(1, k).Value = "Edit"
        Next
    End Sub

    ''' <summary>
    ''' A click in column 1 opens the bracing line editor for WS0's line at that row. The custom
    ''' design-section choice is pushed into WS0 first so it matches the combos. A header click
    ''' gives row -1, and the resulting exception is swallowed.
    ''' </summary>
    Private Sub COL_EDIT_PRESSED(sender As Object, e As DataGridViewCellMouseEventArgs) Handles DGVB.CellMouseClick
        If e.ColumnIndex = 1 Then
            Try
                Dim k As Integer = e.RowIndex
                WS0.UseCustomDS = CHK_UseCustomDS.Checked
                If WS0.UseCustomDS Then
                    WS0.DSindex = Me.CBX_DS.SelectedIndex
                    WS0.WallIndex = Me.CBX_WI.SelectedIndex
                End If
                Dim ds As Integer = WS0.GetDSindex(Project3D.WallPerimeters(MyWPindex))
                Dim wallsecndx = WS0.ReturnWallSegmentWallSectionIndex(Project3D.WallPerimeters(MyWPindex), Project3D.DesignSections)

                Dim FRM As New FRM_BracingLine3D(WS0.BracingLines(k), MyWallSegIndx, MyWPindex)
            Catch ex As Exception
            End Try

        End If
    End Sub
    Private Sub GetMyForm(ByRef W As WallSegment, ByRef WP As WallPerimeter)

        On Error Resume Next
        W.Name = TXT_Name.Text
        W.UseCustomDS = CHK_UseCustomDS.Checked
        W.BracingLines.Clear()
        ' The segment's bracing lines are replaced by the contents of WS0's list.
        W.BracingLines.AddRange(WS0.BracingLines)

        If W.UseCustomDS Then
            W.DSindex = Me.CBX_DS.SelectedIndex
            W.WallIndex = Me.CBX_WI.SelectedIndex
        Else
            ' Without a custom choice, the selection goes to the perimeter and is copied to every
            ' segment of it that also has no custom choice, which keeps them in step.
            WP.DS_Index = Me.CBX_DS.SelectedIndex
            WP.W_Index = Me.CBX_WI.SelectedIndex
            For k As Integer = 0 To WP.SEGS.Count - 1
                If WP.SEGS(k).UseCustomDS = False Then
                    WP.SEGS(k).DSindex = WP.DS_Index
                    WP.SEGS(k).WallIndex = WP.W_Index
                End If
            Next
        End If

        GetArchOpts(W)
        ' Arching options can be applied to every segment of the perimeter; W is among them and
        ' gets the same values again.
        If CHK_ApplyToAllWallSegs.Checked Then
            For Each ws As WallSegment In WP.SEGS

                GetArchOpts(ws)
            Next
        End If

        W.LinkedDSpassWorstLoad = CHK_LOADWORST.Checked
        If CHK_APPLYALL.Checked Then
            For Each ws As WallSegment In WP.SEGS
                ws.LinkedDSpassWorstLoad = CHK_LOADWORST.Checked

            Next
        End If
    End Sub

    ''' <summary>
    ''' CDbl throws on non-numeric text, which is why BTNOk_Click checks the three text boxes before
    ''' GetVals is set.
    ''' </summary>
    Private Sub GetArchOpts(ByRef W As WallSegment)


        W.ArchMode = CBX_Arching_Mode.SelectedIndex
        W.ConsiderArchOnStart = CHK_ArchStart.Checked
        W.ConsiderArchOnEnd = CHK_ArchEnd.Checked

        W.ArchPercentAtCenter = CDbl(TXT_ArchCenter.Text)
        W.ArchPercentAtCorner = CDbl(TXT_ArchCorner.Text)
        W.ArchUser_aByH = CDbl(TXT_Arch_aLbyH.Text)
    End Sub
    ''' <summary>
    ''' Hiding the form ends the ShowDialog call in the constructor while keeping the controls
    ''' readable for GetMyForm.
    ''' </summary>
    Private Sub BTNOk_Click(sender As Object, e As EventArgs) Handles BTNOk.Click
        If Not (IsNumeric(TXT_ArchCenter.Text) AndAlso IsNumeric(TXT_ArchCorner.Text) AndAlso IsNumeric(TXT_Arch_aLbyH.Text)) Then
            MessageBox.Show("Please enter numeric arching values.")
            Exit Sub
        End If
        GetVals = True
        Me.Hide()

    End Sub

    ''' <summary>
    ''' Leaves GetVals False, so the constructor rolls back.
    ''' </summary>
    Private Sub BTNCancel_Click(sender As Object, e As EventArgs) Handles BTNCancel.Click
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Each combo index equals the array index into DesignSections, which every handler using
    ''' CBX_DS relies on.
    ''' </summary>
    Private Sub Update_DS_List(ByRef DS As DesignSection())
        Me.CBX_DS.Items.Clear()
        For k As Integer = 0 To DS.GetUpperBound(0)
            Me.CBX_DS.Items.Add(DS(k).Name)
        Next

    End Sub

    ''' <summary>
    ''' The loop bound is inclusive: with GetNumberOfWalls = 2, the walls of stagings 0, 1 and 2 are
    ''' listed. The chosen wall index is later used in MyWallIndex. Errors are swallowed, which can
    ''' leave the list partly filled.
    ''' </summary>
    Private Sub CBX_DS_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_DS.SelectedIndexChanged
        Dim DSindex As Integer = Me.CBX_DS.SelectedIndex
        Try
            If DSindex >= 0 Then
                Me.CBX_WI.Items.Clear()
                With Project3D
                    For nno As Integer = 0 To .DesignSections(DSindex).GetNumberOfWalls
                        Me.CBX_WI.Items.Add(.DesignSections(DSindex).Staging(nno).MyWall.Name)
                    Next
                End With
            End If
        Catch ex As Exception

        End Try

    End Sub


    ''' <summary>
    ''' Draws a plan of the wall straight onto the picture box through CreateGraphics. The drawing
    ''' is not kept, so the paint and resize handlers call this method again. The world window spans
    ''' x from -1.5W to 2.5W and y from -1.25S to 1.25S, and it is widened by the sheet size for
    ''' WallType 1.
    ''' </summary>
    Private Sub DrawWallSectionTemp(ByRef MyW As Wall, ByRef PIC_Draw As PictureBox, ByRef MyWi As WallInstance)

        Dim gfx As Graphics = PIC_Draw.CreateGraphics()
        Dim G As GraphSetting
        Dim BP As Pen = New Pen(Color.Black, 1.0F)
        Dim P As ProjectInformation
        Dim MyFont8 As New Font("Verdana", 7)
        Dim MyFont10 As New Font("Verdana", 9)
        Dim MyFont12 As New Font("Verdana", 11)
        Try
            P.UnitSystem = Project3D.GeneralInfo.UnitSystem
            P.Left = -MyW.W * 1.5
            P.Right = MyW.W * 2.5
            P.Top = MyW.S * 1.25
            P.Bottom = -MyW.S * 1.25

            If MyW.WallType = 1 Then
                P.Top = Math.Max(P.Top, MyW.Sheet.b * 1.25 * Project3D.GeneralInfo.ConvDX)
                P.Bottom = Math.Min(P.Bottom, -MyW.Sheet.b * 1.25 * Project3D.GeneralInfo.ConvDX)
            End If

            gfx.Clear(PIC_Draw.BackColor)

            Dim Wfr As Double
            Dim Hfr As Double
            ' The smaller ratio is used so the whole window fits. For example, with W = 1 in 200
            ' px, Wfr = 200/4 = 50; with S = 2 in 150 px, Hfr = 150/5 = 15, so 15 is used.
            Wfr = PIC_Draw.Width / (P.Right - P.Left)
            Hfr = PIC_Draw.Height / (P.Top - P.Bottom)
            If Hfr < Wfr Then Wfr = Hfr
            Plan_Scales(G, 0.0, 0.0, Wfr, PIC_Draw.Width, PIC_Draw.Height)
            Dim SCALE As Double = Wfr * Project3D.GeneralInfo.ConvDX
            MyWi.X = 0
            ' DelY shifts the wall by half its width, or by the full width for WallType 4.
            MyWi.Y = -10 * MyW.S
            Dim DelY = -0.5 * MyW.W
            If MyW.WallType = 4 Then DelY = -MyW.W

            MOD_DRAW_TOP_VIEW.DrawTopViewDeepEX.DrawPlan_WallALL(gfx, MyWi, MyW, G, Wfr, SCALE, 0, 0, PIC_Draw.BackColor, P, 0.0, DelY, 0.0, 0.0, False,
                                                , , MyFont10, False, Nothing, False, Project3D)
        Catch ex As Exception

        Finally
            ' Runs even when drawing throws, so the graphics, pen and fonts are always released.
            gfx.Dispose()
            BP.Dispose()
            MyFont8.Dispose()
            MyFont10.Dispose()
            MyFont12.Dispose()
        End Try
    End Sub

    Private Sub MyForm_Invalidate(sender As Object, e As InvalidateEventArgs) Handles Me.Invalidated, PIC_WALL.Invalidated
    End Sub

    ''' <summary>
    ''' Redraws the preview from the current combo selections; failed lookups, such as no selection,
    ''' are swallowed.
    ''' </summary>
    Private Sub MyForm_Paint(sender As Object, e As PaintEventArgs) Handles Me.Paint, PIC_WALL.Paint
        Dim wallsecndx As Integer
        Try

            Dim DSindex As Integer = Me.CBX_DS.SelectedIndex
            Dim WIndx As Integer = Me.CBX_WI.SelectedIndex
            Dim WallSecIndx As Integer = Project3D.DesignSections(DSindex).MyWallIndex(WIndx)

            If wallsecndx >= 0 Then DrawWallSectionTemp(Project3D.WallSections(WallSecIndx), PIC_WALL, Winst)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Runs the same preview redraw as the paint handler on resize, move and load.
    ''' </summary>
    Private Sub Form_Rezise(sender As Object, e As EventArgs) Handles MyBase.Resize, MyBase.Move, MyBase.Load, Me.Load

        Dim wallsecndx As Integer
        Try

            Dim DSindex As Integer = Me.CBX_DS.SelectedIndex
            Dim WIndx As Integer = Me.CBX_WI.SelectedIndex
            Dim WallSecIndx As Integer = Project3D.DesignSections(DSindex).MyWallIndex(WIndx)
            If wallsecndx >= 0 Then DrawWallSectionTemp(Project3D.WallSections(WallSecIndx), PIC_WALL, Winst)

        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Forces a repaint when the form gains focus or is first shown.
    ''' </summary>
    Sub GetMyFocus(Sender As Object, e As EventArgs) Handles MyBase.GotFocus, Me.GotFocus, Me.Shown
        Dim pArgs As PaintEventArgs
        Try
            Me.Invalidate()
            Me.InvokePaint(Me, pArgs)

        Catch ex As Exception

        End Try
        Me.Refresh()
        Me.Invalidate()
    End Sub
    Sub Me_Focused(sender As Object, e As System.EventArgs) Handles MyBase.Enter
        Try
            Me.Invalidate()


        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Invalidating lets the paint handler redraw the preview for the newly chosen wall.
    ''' </summary>
    Private Sub CBX_WI_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_WI.SelectedIndexChanged


        Dim WIndx As Integer = Me.CBX_WI.SelectedIndex
        If WIndx >= 0 Then

            Me.Invalidate()
        End If
    End Sub

    Sub Form_loading(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Stays True while the form is loaded; Form_VisibleChanged resets it when the form is
        ' hidden.
        VoiceOffForForm = True
    End Sub

    Sub Form_VisibleChanged(sender As Object, e As EventArgs) Handles MyBase.VisibleChanged
        If Me.Visible = False Then VoiceOffForForm = False
    End Sub

    ''' <summary>
    ''' Needs both selections, and returns early if either is missing. The wall items form is keyed
    ''' by "FROM_FORM " plus the segment's Tag and the perimeter and segment indexes.
    ''' </summary>
    Private Sub BTNWallItems_Click(sender As Object, e As EventArgs) Handles BTNWallItems.Click
        Dim DSindex As Integer = Me.CBX_DS.SelectedIndex
        Dim WIndx As Integer = Me.CBX_WI.SelectedIndex
        If DSindex < 0 OrElse WIndx < 0 Then Exit Sub
        Dim WallSecIndx As Integer = Project3D.DesignSections(DSindex).MyWallIndex(WIndx)
        Dim Wid As Integer = Project3D.WallSections(WallSecIndx).ID

        Dim FRM As New FRM_3DWallItem("FROM_FORM " & cacheWS.Tag, MyWPindex, MyWallSegIndx)

    End Sub

    ''' <summary>
    ''' Pushes any custom selection into WS0, regenerates WS0's bracing lines from that design
    ''' section, and then rebuilds the grid.
    ''' </summary>
    Private Sub BTN_GEN_FROM_DS_Click(sender As Object, e As EventArgs) Handles BTN_GEN_FROM_DS.Click
        With Project3D
            Dim ds As Integer
            Dim wallsecndx As Integer
            WS0.UseCustomDS = CHK_UseCustomDS.Checked
            If WS0.UseCustomDS Then
                WS0.DSindex = Me.CBX_DS.SelectedIndex
                WS0.WallIndex = Me.CBX_WI.SelectedIndex
            End If
            ds = WS0.GetDSindex(Project3D.WallPerimeters(MyWPindex))
            wallsecndx = WS0.ReturnWallSegmentWallSectionIndex(Project3D.WallPerimeters(MyWPindex), Project3D.DesignSections)
            WS0.SetBracingLinesFromDS(Project3D.WallPerimeters(MyWPindex), Project3D.DesignSections, Project3D.NODES, Project3D.NODES_VAR, Project3D)
            UpdateBracingLevelFRM(WS0, DGVB)

        End With

    End Sub

    ''' <summary>
    ''' Adds a line at elevation 0 named after the row count: with 3 rows, the new line is "LEVEL
    ''' 4".
    ''' </summary>
    Private Sub BTN_ADD_Click(sender As Object, e As EventArgs) Handles BTN_ADD.Click
        Dim el As Double = 0

        Dim nr As Integer = DGVB.Rows.Count
        Dim nm As String = "LEVEL " & nr + 1
        WS0.AddBracingLine(Project3D, el, nm, Project3D.NODES, Project3D.NODES_VAR)
        UpdateBracingLevelFRM(WS0, DGVB)
    End Sub

    ''' <summary>
    ''' Removes the same index from WS0 before the grid drops the row, keeping rows and bracing
    ''' lines aligned.
    ''' </summary>
    Private Sub DGVB_DeleteRow(sender As Object, e As DataGridViewRowCancelEventArgs) Handles DGVB.UserDeletingRow
        Dim k As Integer = e.Row.Index
        Try
            WS0.BracingLines.RemoveAt(k)
        Catch ex As Exception

        End Try

    End Sub


    ''' <summary>
    ''' The new wale segment is appended to the end of WaleSegments, so its index Count-1 is stored
    ''' in tempWS for rollback before the wale form is opened on it.
    ''' </summary>
    Private Sub BTN_AddWaler_Click(sender As Object, e As EventArgs) Handles BTN_AddWaler.Click
        If DGVB.CurrentRow Is Nothing Then Exit Sub
        Dim k As Integer = DGVB.CurrentRow.Index
        Dim maxN As Integer = GEN3D_MaxNoOfStages(Project3D)
        If k >= 0 Then

            Project3D_Utilities.WaleSegmentToBracingLine.AddWaleSegmentToListOnBracingLine(Project3D, Project3D.WaleSegments, WS0.BracingLines(k), WS0, MyWPindex, MyWallSegIndx, maxN, CurrentStg, 0)

            Dim nWS As Integer = Project3D.WaleSegments.Count - 1
            tempWS.Add(nWS)

            Dim FRM As New FRM_3DWaleSegment(Project3D.WaleSegments(nWS), Project3D.WallPerimeters(MyWPindex), True, WS0.BracingLines)

        End If
    End Sub

    Private Sub BTN_AddGroundAnchor_Click(sender As Object, e As EventArgs) Handles BTN_AddGroundAnchor.Click

        If DGVB.CurrentRow Is Nothing Then Exit Sub
        Dim k As Integer = DGVB.CurrentRow.Index
        Dim maxN As Integer = GEN3D_MaxNoOfStages(Project3D)
        If k >= 0 Then
            Dim Ld As Double = 5
            ' The project's segment gets WS0's current bracing lines before the anchor is added.
            ' The anchor is appended to the end of Anchors3D, so Count-1 is the index given to the
            ' anchor form, and Cancel removes it.
            Project3D.WallPerimeters(MyWPindex).SEGS(MyWallSegIndx).BracingLines.Clear()
            Project3D.WallPerimeters(MyWPindex).SEGS(MyWallSegIndx).BracingLines.AddRange(WS0.BracingLines)

            Project3D_Utilities.GroundAnchor.AddGroundAnchorOnBracingLine(Project3D.Anchors3D, WS0.BracingLines(k), Ld, maxN, CurrentStg, Project3D, "")

            Dim FRM As New FRM_3DAnchors(Project3D.Anchors3D.Count - 1, Project3D.Anchors3D)


        End If
    End Sub

    Private Sub BTN_AddGroundAnchorRow_Click(sender As Object, e As EventArgs) Handles BTN_AddGroundAnchorRow.Click
        If DGVB.CurrentRow Is Nothing Then Exit Sub
        Dim k As Integer = DGVB.CurrentRow.Index
        Dim maxN As Integer = GEN3D_MaxNoOfStages(Project3D)
        If k >= 0 Then
            Dim Ld As Double = 5
            ' Same preparation as the single-anchor button, but the helper adds a row of anchors
            ' for the wall items on the chosen line.
            Project3D.WallPerimeters(MyWPindex).SEGS(MyWallSegIndx).BracingLines.Clear()
            Project3D.WallPerimeters(MyWPindex).SEGS(MyWallSegIndx).BracingLines.AddRange(WS0.BracingLines)

            Project3D_Utilities.GroundAnchor.AddGroundAnchorRowOnWallItemsBracingLine(Project3D.Anchors3D, WS0.BracingLines(k), Project3D.WallPerimeters(MyWPindex).SEGS(MyWallSegIndx), MyWPindex, MyWallSegIndx, maxN, CurrentStg, Project3D)

            Dim FRM As New FRM_3DAnchors(Project3D.Anchors3D.Count - 1, Project3D.Anchors3D)


        End If
    End Sub

    Private Sub BTN_GenMultAnchors_Click(sender As Object, e As EventArgs) Handles BTN_GenMultAnchors.Click
        If DGVB.CurrentRow Is Nothing Then Exit Sub
        Dim k As Integer = DGVB.CurrentRow.Index
        Dim maxN As Integer = GEN3D_MaxNoOfStages(Project3D)
        If k >= 0 Then

            With Project3D

                ' The default spacing is 7, or 2 when UnitSystem > 1, and the first anchor starts
                ' at half the spacing. A positive spacing from the design section replaces both:
                ' 6.25 gives a start of 3.125.
                Dim avS As Double = 7
                If .GeneralInfo.UnitSystem > 1 Then avS = 2
                Dim xS0 As Double = avS / 2

                Dim nAnch As Integer = -1
                Dim numSpace As Double = WS0.BracingLines(k).MatchTiebackSupportSpacingToDSatX(xS0, .DesignSections)
                If numSpace > 0 Then

                    avS = numSpace
                    xS0 = Math.Round(numSpace / 2, 3)

                End If


                Dim FRM As New FRM_3D_ANCHOR_ROW_ADD(nAnch, xS0, avS)

                ' If the row dialog is dismissed, nothing is added and the project's bracing lines
                ' are left unchanged.
                If FRM.GetVals Then
                    avS = FRM.HorSpace
                    xS0 = FRM.xStart
                    nAnch = FRM.nAnchor
                Else
                    Exit Sub
                End If

                Project3D.WallPerimeters(MyWPindex).SEGS(MyWallSegIndx).BracingLines.Clear()
                Project3D.WallPerimeters(MyWPindex).SEGS(MyWallSegIndx).BracingLines.AddRange(WS0.BracingLines)

                Project3D_Utilities.GroundAnchor.AddGroundAnchorRowOnBracingLine(Project3D.Anchors3D, WS0.BracingLines(k), Project3D.WallPerimeters(MyWPindex).SEGS(MyWallSegIndx), MyWPindex, MyWallSegIndx, maxN, CurrentStg, avS, nAnch, xS0, Project3D)

                Dim FRM1 As New FRM_3DAnchors(Project3D.Anchors3D.Count - 1, Project3D.Anchors3D)
            End With

        End If
    End Sub

    Private Sub CBX_Arching_Mode_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_Arching_Mode.SelectedIndexChanged
        ' Mode above 0 shows the location panel. Modes 3 and 4 show the user a/H panel; 3 shows
        ' only the corner percent and 4 shows only the center percent.
        If CBX_Arching_Mode.SelectedIndex > 0 Then
            PAN_ARCH_WHERE.Visible = True
        Else
            PAN_ARCH_WHERE.Visible = False
        End If
        If CBX_Arching_Mode.SelectedIndex = 3 Or CBX_Arching_Mode.SelectedIndex = 4 Then
            PAN_Arch_UserAh.Visible = True
        Else
            PAN_Arch_UserAh.Visible = False
        End If

        If CBX_Arching_Mode.SelectedIndex = 3 Then
            PAN_ArchCenter.Visible = False
            PAN_ArchCorner.Visible = True
        ElseIf CBX_Arching_Mode.SelectedIndex = 4 Then
            PAN_ArchCenter.Visible = True
            PAN_ArchCorner.Visible = False
        Else
            PAN_ArchCenter.Visible = False
            PAN_ArchCorner.Visible = False
        End If

    End Sub
End Class
