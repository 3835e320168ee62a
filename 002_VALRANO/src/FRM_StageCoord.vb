' A modal dialog for editing the surface points of one design section, stage by stage, in three
' grids: the left surface, the right (or center) surface and the surface right of the right wall.
' The data constructor resolves the section index and builds three two-column tables bound to the
' grids. It then fills the stage list and shows the form, disposing it when the dialog returns.
' Picking a stage reloads the tables from Project3D. Cell validation keeps X values in row order,
' and each validated cell is written straight into the model before AdjustSurfaceLoads runs. The
' insert, delete and stage buttons change the model first and then mirror the change in the grid
' or the list.
Imports System.Math
Imports System.Xml

Public Class FRM_StageCoord
    ''' <summary>
    ''' Left-surface points of the selected stage; column 0 holds X, column 1 holds the model's Y
    ''' shown under the heading Z.
    ''' </summary>
    Dim DTB_L As New DataTable("LDATA")
    ''' <summary>
    ''' DTB_R mirrors Stages(n).SurfaceR, and DTB_RR mirrors Staging(1).S(n).SurfaceR, which is only
    ''' loaded when the section uses a right wall.
    ''' </summary>
    Dim DTB_R As New DataTable("RDATA")
    Dim DTB_RR As New DataTable("RRDATA")
    ''' <summary>
    ''' Seeded from the constructor's n so UpdateStageList can select it, then overwritten with each
    ''' new list selection.
    ''' </summary>
    Dim nST1 As Integer      ' Current stage number
    Dim nSectionCur As Integer      ' Current section number
    ''' <summary>
    ''' Stage count passed in by the caller and re-read from the section after a stage is added.
    ''' </summary>
    Dim nStages As Integer
    ''' <summary>
    ''' Used for the default of TXT_Stage1 and in the text of the delete-stage prompt.
    ''' </summary>
    Dim StageCur As Integer

    ''' <summary>
    ''' Builds the controls and passes the form to AddControlFormToXml; it loads no stage data and
    ''' does not show the form.
    ''' </summary>
    Public Sub New(ByRef xDoc As XmlDocument, ByRef node As XmlElement)
        InitializeComponent()
        InitFormLocale()

        AddControlFormToXml(Me, xDoc, node)
    End Sub
    ''' <summary>
    ''' Main entry: sets up state, shows the form modally and disposes it once ShowDialog returns,
    ''' so the caller never gets a live form back.
    ''' </summary>
    Public Sub New(ByVal n As Integer, ByVal nSectionCur1 As Integer, ByVal nStages1 As Integer, StageCur1 As Integer)
        InitializeComponent()
        InitFormLocale()

        nSectionCur = nSectionCur1
        ' The passed section index is replaced by the result of GetMyDSparent, and every later
        ' Project3D lookup in this form uses that replaced index.
        nSectionCur = GetMyDSparent(Project3D.DesignSections, nSectionCur)
        nStages = nStages1
        StageCur = StageCur1

        ' Defaults the duplicate range to start at the stage after the current one, capped at the
        ' count: StageCur 1 with nStages 3 gives "2", and StageCur 3 gives "3".
        TXT_Stage1.Text = CStr(Min(nStages, StageCur + 1))
        TXT_Stage2.Text = CStr(nStages1)

        ' Without a right wall the right-wall panel and group are hidden and the form is narrowed
        ' to end 10 pixels past GroupBox2; with a right wall GroupBox2 is relabelled "Center".
        If Project3D.DesignSections(nSectionCur).UseRightWall = False Then
            Panel2.Visible = False
            GroupBox3.Visible = False
            Me.Width = GroupBox2.Left + GroupBox2.Width + 10
        Else
            GroupBox2.Text = "Center"
        End If


        ' Must be set before UpdateStageList, which selects this stage.
        nST1 = n
        Try

            ' The columns must exist before the list selection below raises SelectedIndexChanged,
            ' which fills the tables.
            Create_TableCols()

            UpdateStageList(nST1)

            ' Blocks until a button hides the form; any exception during setup or while the dialog
            ' runs is shown in a message box.
            Me.ShowDialog()

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.OkOnly, MyProgName & ": Error")
        End Try
        Try

        Catch ex As Exception

        End Try
        Try
            ' Runs after ShowDialog returns, whether or not setup failed.
            Me.Dispose()
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Lists one entry per stage index from 0 to GetNumberOfStages inclusive, so a count of 3 gives
    ''' four entries, "Stage 0" to "Stage 3".
    ''' </summary>
    Private Sub UpdateStageList(ByVal n1 As Integer)
        Dim i As Integer
        Dim IR As Integer
        IR = Project3D.DesignSections(nSectionCur).GetNumberOfStages
        For i = 0 To IR
            LST_ST.Items.Add("Stage " & CStr(i))
        Next i
        Try
            ' Setting the index raises SelectedIndexChanged, which loads the grids; an
            ' out-of-range n1, such as 5 with four entries, throws and is ignored, leaving no
            ' stage selected.
            LST_ST.SelectedIndex = n1
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Creates six separate column objects because a DataColumn can belong to only one table. The
    ''' left columns allow nulls and have no default, while the right and right-wall columns default
    ''' to 0 and reject nulls. Each grid gets fixed widths, no user-added rows and no sorting.
    ''' Sorting is turned off so the row order stays the same as the point order; the validators
    ''' compare each row with its neighbours and the delete handlers use the row index as the point
    ''' index.
    ''' </summary>
    Private Sub Create_TableCols()

        'Define data columns
        Dim DC1 As New DataColumn
        Dim DC2 As New DataColumn
        Dim DC3 As New DataColumn
        Dim DC4 As New DataColumn
        Dim DC5 As New DataColumn
        Dim DC6 As New DataColumn

        DC1.ColumnName = "X"
        DC1.DataType = Type.GetType("System.Double")
        DC2.DataType = Type.GetType("System.Double")
        DC2.ColumnName = "Z"
        DC2.AllowDBNull = True
        DC1.AllowDBNull = True

        DC3.ColumnName = "X"
        DC3.DataType = Type.GetType("System.Double")

        DC4.ColumnName = "Z"
        DC4.DataType = Type.GetType("System.Double")

        DC4.DefaultValue = 0
        DC3.DefaultValue = 0
        DC4.AllowDBNull = False
        DC3.AllowDBNull = False

        DC5.ColumnName = "X"
        DC5.DataType = Type.GetType("System.Double")

        DC6.ColumnName = "Z"
        DC6.DataType = Type.GetType("System.Double")

        DC6.DefaultValue = 0
        DC5.DefaultValue = 0
        DC6.AllowDBNull = False
        DC5.AllowDBNull = False

        'Add the columns to the table
        DTB_L.Columns.Add(DC1)
        DTB_L.Columns.Add(DC2)

        DTB_R.Columns.Add(DC3)
        DTB_R.Columns.Add(DC4)

        DTB_RR.Columns.Add(DC5)
        DTB_RR.Columns.Add(DC6)

        'Add data table to data grid
        DGR_L.DataSource = DTB_L
        DGR_R.DataSource = DTB_R
        DGRRR.DataSource = DTB_RR

        DGR_L.Columns.Item(0).Width = 60
        DGR_L.Columns.Item(1).Width = 60
        DGR_L.AllowUserToAddRows = False
        DGR_L.AllowUserToDeleteRows = True

        DGR_R.Columns.Item(0).Width = 60
        DGR_R.Columns.Item(1).Width = 60
        DGR_R.AllowUserToOrderColumns = False
        DGR_R.AllowUserToAddRows = False
        DGR_R.AllowUserToDeleteRows = True

        DGR_L.Columns.Item(0).SortMode = DataGridViewColumnSortMode.NotSortable
        DGR_L.Columns.Item(1).SortMode = DataGridViewColumnSortMode.NotSortable

        DGR_R.Columns.Item(0).SortMode = DataGridViewColumnSortMode.NotSortable
        DGR_R.Columns.Item(1).SortMode = DataGridViewColumnSortMode.NotSortable

        DGRRR.Columns.Item(0).Width = 60
        DGRRR.Columns.Item(1).Width = 60
        DGRRR.AllowUserToOrderColumns = False
        DGRRR.AllowUserToAddRows = False
        DGRRR.AllowUserToDeleteRows = True
        DGRRR.Columns.Item(0).SortMode = DataGridViewColumnSortMode.NotSortable
        DGRRR.Columns.Item(1).SortMode = DataGridViewColumnSortMode.NotSortable
    End Sub

    ''' <summary>
    ''' Rebuilds DTB_L with one row per SurfaceL point of stage n, in array order, so grid row j is
    ''' point j.
    ''' </summary>
    Public Sub Update_L_DTB(ByRef n As Integer)
        'This updates the data table DTB for the stage # <<n>>
        'The table stores the X & Y coordinates of the points of the surface
        'The first point is defined by the left edge and the last point 
        'by the center of Wall 01
        Dim j As Integer

        DTB_L.Rows.Clear()
        ' Computed outside the Try, so a stage without a SurfaceL array raises to the caller,
        ' while a failure inside the loop leaves the rows added so far.
        Dim IU As Integer = Project3D.DesignSections(nSectionCur).Stages(n).SurfaceL.GetUpperBound(0)
        Try

            For j = 0 To IU
                Add_Row(DTB_L, Project3D.DesignSections(nSectionCur).Stages(n).SurfaceL(j).X, Project3D.DesignSections(nSectionCur).Stages(n).SurfaceL(j).Y)
            Next j
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds DTB_R from the SurfaceR array of Stages(n), one row per point in array order.
    ''' </summary>
    Public Sub Update_R_DTB(ByRef n As Integer)
        'This updates the data table DTB for the stage # <<n>>
        'The table stores the X & Z coordinates of the points of the surface
        'The first point is defined by the right edge and the last point 
        'by the top of the deep header
        DTB_R.Rows.Clear()
        Dim j As Integer

        Dim IU As Integer = Project3D.DesignSections(nSectionCur).Stages(n).SurfaceR.GetUpperBound(0)
        Try

            For j = 0 To IU
                Add_Row(DTB_R, Project3D.DesignSections(nSectionCur).Stages(n).SurfaceR(j).X, Project3D.DesignSections(nSectionCur).Stages(n).SurfaceR(j).Y)
            Next j

        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Reads from the right-wall staging, Staging(1).S(n), rather than from Stages(n).
    ''' </summary>
    Public Sub Update_RR_DTB(ByRef n As Integer)
        'This updates the data table DTB for the stage # <<n>>
        'The table stores the X & Z coordinates of the points of the surface
        'The first point is defined by the right edge and the last point 
        'by the top of the deep header

        DTB_RR.Rows.Clear()
        Dim j As Integer
        Dim IU As Integer = Project3D.DesignSections(nSectionCur).Staging(1).S(n).SurfaceR.GetUpperBound(0)

        Try
            For j = 0 To IU
                Add_Row(DTB_RR, Project3D.DesignSections(nSectionCur).Staging(1).S(n).SurfaceR(j).X, Project3D.DesignSections(nSectionCur).Staging(1).S(n).SurfaceR(j).Y)
            Next j

        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Puts x1 in column 0 and y1 in column 1, then accepts changes on the whole table so every row
    ''' is marked unchanged rather than pending.
    ''' </summary>
    Public Sub Add_Row(ByRef DT As DataTable, ByVal x1 As Double, ByVal y1 As Double)
        'x1 & y1 are the surface coordinates
        'row has two columns
        Dim row As DataRow
        row = DT.NewRow()
        Try

        Catch ex As Exception

        End Try
        row.Item(0) = x1
        row.Item(1) = y1
        DT.Rows.Add(row)
        DT.AcceptChanges()
    End Sub

    ''' <summary>
    ''' With a right wall, pins the end of the center surface to the right wall for each stage from
    ''' 0 to GetNumberOfStages, then redraws the bitmaps, checks the section's links and hides the
    ''' form, which lets ShowDialog return in the constructor.
    ''' </summary>
    Private Sub BTNOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTNOk.Click
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer


        If (Project3D.DesignSections(nSectionCur).UseRightWall = True) Then
            ' Adjust Right and left surface of the Right wall

            For j = 0 To Project3D.DesignSections(nSectionCur).GetNumberOfStages
                ' The upper bound of the Staging(0) right surface is also used as the index into
                ' the Staging(1) left surface, so both arrays need at least i+1 points.
                i = Project3D.DesignSections(nSectionCur).Staging(0).S(j).SurfaceR.GetUpperBound(0)
                Project3D.DesignSections(nSectionCur).Staging(0).S(j).SurfaceR(i).X = Project3D.DesignSections(nSectionCur).Staging(1).MyWall.X
                Project3D.DesignSections(nSectionCur).Staging(1).S(j).SurfaceL(i).X = Project3D.DesignSections(nSectionCur).Staging(1).MyWall.X
            Next j
        End If

        UpdateBitmapsNow(Project3D.DesignSections, False, nSectionCur)
        ' All variables has been fully updated
        ExamineAllLinks(nSectionCur, Project3D.DesignSections)

        Me.Hide()
    End Sub

    ''' <summary>
    ''' Hides without rolling anything back; edits already accepted by the CellValidated handlers
    ''' have been written to the model.
    ''' </summary>
    Private Sub BTNCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Me.Hide()
    End Sub


    ''' <summary>
    ''' A negative index, as happens after LST_ST.Items.Clear, is ignored. Otherwise the left and
    ''' right tables are reloaded, and the right-wall table is reloaded only when a right wall is
    ''' used and the section has at least one wall.
    ''' </summary>
    Private Sub LST_ST_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LST_ST.SelectedIndexChanged

        Dim n As Integer = LST_ST.SelectedIndex
        If n < 0 Then Exit Sub
        nST1 = n
        Update_L_DTB(n)
        Update_R_DTB(n)
        If Project3D.DesignSections(nSectionCur).UseRightWall = True And Project3D.DesignSections(nSectionCur).GetNumberOfWalls > 0 Then
            Update_RR_DTB(n)
        End If


    End Sub

    ''' <summary>
    ''' Deleting row 0 (left edge) or the last row (wall point) is cancelled with a message. Any
    ''' other row erases the point with the same index from the selected stage's left surface; with
    ''' 5 rows, row 4 is refused and row 2 erases point 2.
    ''' </summary>
    Private Sub DGR_L_UserDeletingRow(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowCancelEventArgs) Handles DGR_L.UserDeletingRow
        'The first and the last row can not be deleted

        Dim irowCur As Integer = e.Row.Index
        Dim irowMAX As Integer = DGR_L.Rows.Count - 1
        Dim IRwnum As Integer     ' Row number of the deleted row
        Dim tstr As String
        If irowCur = 0 Then
            tstr = "First row can not be deleted"
            MsgBox(tstr, MsgBoxStyle.OkOnly, MyProgName & ": Row can not be deleted")
            e.Cancel = True
        ElseIf irowCur = irowMAX Then
            tstr = "Last row (point at wall) can not be deleted"
            MsgBox(tstr, MsgBoxStyle.OkOnly, MyProgName & ": Row can not be deleted")
            e.Cancel = True
        Else
            IRwnum = e.Row.Index
            Erase_SurfacePoint(Project3D.DesignSections(nSectionCur).Stages(LST_ST.SelectedIndex), IRwnum, True)
        End If

    End Sub

    ''' <summary>
    ''' Only the X column is checked. Row 0 is reset to the section's left edge and the last row to
    ''' the X of wall Staging(0). An interior value outside the range set by the rows above and
    ''' below is replaced by their midpoint: with 2 above and 6 below, typing 9 gives 4. Text that
    ''' CDbl cannot convert shows the error and cancels, so the cell keeps focus.
    ''' </summary>
    Private Sub DGR_L_CellValidating(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellValidatingEventArgs) Handles DGR_L.CellValidating
        'New cell content has to between X value of the cell above it &
        ' X value of the cell below it
        'Do not allow changing X value to a value outside that range
        'icol =0 is when cursor is in the 0 column where X values are
        Dim icol As Integer = DGR_L.CurrentCell.ColumnIndex
        Dim irow As Integer = DGR_L.CurrentCell.RowIndex
        Dim irowmax As Integer = DGR_L.Rows.Count - 1

        Try
            Dim x0, Zup, Zdn As Double
            x0 = CDbl(e.FormattedValue)

            'First Cell of First column is linked to the left edge
            If icol = 0 Then
                If irow = 0 Then
                    'Cell #0
                    DGR_L.Item(icol, irow).Value = Project3D.DesignSections(nSectionCur).ProjectInfo.Left
                ElseIf irow = irowmax Then
                    'The last raw at the wall
                    DGR_L.Item(icol, irow).Value = Project3D.DesignSections(nSectionCur).Staging(0).MyWall.X
                Else
                    Zup = DGR_L.Item(icol, irow - 1).Value
                    Zdn = DGR_L.Item(icol, irow + 1).Value
                    If (x0 < Zup) Or (x0 > Zdn) Then
                        'New value has to be between the value of the cell above it and the value below it
                        x0 = (Zup + Zdn) / 2
                        DGR_L.Item(icol, irow).Value = x0
                    End If
                End If

            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.OkOnly, MyProgName & ": Value not acceptable")
            e.Cancel = True
        End Try

    End Sub
    ''' <summary>
    ''' Commits a left-grid cell to the model: column 0 goes to SurfaceL(irow).X, column 1 to
    ''' SurfaceL(irow).Y, and the surface loads are then recomputed. An interior X that breaks row
    ''' order is not stored; the model's old X is put back and the allowed range is reported, so
    ''' with 2 above, 6 below and 9 entered, a stored 3.5 is restored.
    ''' </summary>
    Private Sub DGR_L_CellValidated(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DGR_L.CellValidated
        'Here we update the Project 
        Dim stmp As String
        Dim icol As Integer = DGR_L.CurrentCell.ColumnIndex
        Dim irow As Integer = DGR_L.CurrentCell.RowIndex
        Dim irowmax As Integer = DGR_L.Rows.Count - 1
        Dim i As Integer = LST_ST.SelectedIndex
        Dim x0, Zup, Zdn As Double

        Try
            x0 = DGR_L.Item(icol, irow).Value
            If icol = 0 Then
                If irow = 0 Then
                    DGR_L.Item(icol, irow).Value = Project3D.DesignSections(nSectionCur).ProjectInfo.Left
                ElseIf irow = irowmax Then
                    DGR_L.Item(icol, irow).Value = Project3D.DesignSections(nSectionCur).Staging(0).MyWall.X
                Else
                    Zup = DGR_L.Item(icol, irow - 1).Value
                    Zdn = DGR_L.Item(icol, irow + 1).Value
                    If (x0 < Zup) Or (x0 > Zdn) Then
                        x0 = Project3D.DesignSections(nSectionCur).Stages(i).SurfaceL(irow).X
                        stmp = "Value has to be between " & Round(Zup, 3) & " & " & Round(Zdn, 3) & vbCrLf
                        stmp = stmp & "Old value " & Round(x0, 3) & " will be replaced."
                        MsgBox(stmp, MsgBoxStyle.OkOnly, MyProgName & ": Unacceptable Value")
                        DGR_L.Item(icol, irow).Value = x0
                    End If
                End If
                Project3D.DesignSections(nSectionCur).Stages(i).SurfaceL(irow).X = x0
            Else
                Project3D.DesignSections(nSectionCur).Stages(i).SurfaceL(irow).Y = x0
            End If
            AdjustSurfaceLoads(Project3D.DesignSections(nSectionCur), Project3D)

        Catch ex As Exception
            ' On any failure, such as a cell value that cannot convert to Double, the grid cell is
            ' reloaded from the model so grid and model agree again.
            If icol = 0 Then
                x0 = Project3D.DesignSections(nSectionCur).Stages(i).SurfaceL(irow).X
            Else
                x0 = Project3D.DesignSections(nSectionCur).Stages(i).SurfaceL(irow).Y
            End If
            DGR_L.Item(icol, irow).Value = x0
        End Try

    End Sub
    ''' <summary>
    ''' Same ordering rule as the left grid, but row 0 is pinned to the right face of wall
    ''' Staging(0) plus the pile offset, and the last row to the section's right edge. With wall X
    ''' 10, W() 1.5 and offset 0.5, row 0 becomes 12.
    ''' </summary>
    Private Sub DGR_R_CellValidating(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellValidatingEventArgs) Handles DGR_R.CellValidating

        'New cell content has to between X value of the cell above it &
        '   X value of the cell below it
        'Do not allow changing X value to a value outside that range
        Dim icol As Integer = DGR_R.CurrentCell.ColumnIndex
        Dim irow As Integer = DGR_R.CurrentCell.RowIndex
        Dim irowMAX As Integer = DGR_R.Rows.Count - 1
        Try

            Dim y0, Y_up, Y_dn As Double
            y0 = CDbl(e.FormattedValue)
            Dim dHeader_Pile As Double            ' distance from header to pile
            ' Inside the Try, so a failure to get the wall section or its offset is reported and
            ' the edit is cancelled.
            dHeader_Pile = Project3D.DesignSections(nSectionCur).GetWallSection(0, Project3D).GetPileOffsetBasedOnWallType()

            If icol = 0 Then
                If irow = 0 Then
                    'Cell #0 -first point of the deep wall
                    'We do not allow changing first point of the right surface 
                    DGR_R.Item(icol, irow).Value = Project3D.DesignSections(nSectionCur).Staging(0).MyWall.X + Project3D.DesignSections(nSectionCur).Staging(0).MyWall.W() + dHeader_Pile
                ElseIf irow = irowMAX Then
                    DGR_R.Item(icol, irow).Value = Project3D.DesignSections(nSectionCur).ProjectInfo.Right
                Else
                    Y_up = DGR_R.Item(icol, irow - 1).Value
                    Y_dn = DGR_R.Item(icol, irow + 1).Value
                    If (y0 < Y_up) Or (y0 > Y_dn) Then
                        'New value has to be between the value of the cell above it and the value below it
                        y0 = (Y_up + Y_dn) / 2
                        DGR_R.Item(icol, irow).Value = y0
                    End If
                End If

            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.OkOnly, MyProgName & ": Value not acceptable")
            e.Cancel = True
        End Try
    End Sub

    ''' <summary>
    ''' Commits a right-grid cell to Stages(k).SurfaceR. Here the last row is pinned to the
    ''' section's right edge when there is no right wall, and to the right wall's X when there is
    ''' one. An interior X out of order is reverted to the stored value with a message.
    ''' </summary>
    Private Sub DGR_R_CellValidated(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DGR_R.CellValidated

        Dim i As Integer
        Dim icol As Integer = DGR_R.CurrentCell.ColumnIndex
        Dim irow As Integer = DGR_R.CurrentCell.RowIndex
        Dim irowmax As Integer = DGR_R.Rows.Count - 1
        Dim k As Integer = LST_ST.SelectedIndex
        Dim j As Integer
        Dim stmp As String
        Dim x0 As Double
        Try
            Dim Xup, Xdn As Double
            x0 = DGR_R.Item(icol, irow).Value

            Dim dHeader_Pile As Double            ' distance from header to pile
            dHeader_Pile = Project3D.DesignSections(nSectionCur).GetWallSection(0, Project3D).GetPileOffsetBasedOnWallType

            If icol = 0 Then
                'Right now we only allow change in the X coordinate
                If irow = 0 Then
                    'Cell #0 -first point of the deep wall
                    'We do not allow changing first point of the right surface 
                    DGR_R.Item(icol, irow).Value = Project3D.DesignSections(nSectionCur).Staging(0).MyWall.X + Project3D.DesignSections(nSectionCur).Staging(0).MyWall.W() + dHeader_Pile

                ElseIf irow = irowmax Then
                    If project3D.DesignSections(nSectionCur).UseRightWall = False Then
                        DGR_R.Item(icol, irow).Value = project3D.DesignSections(nSectionCur).ProjectInfo.Right
                    Else
                        DGR_R.Item(icol, irow).Value = project3D.DesignSections(nSectionCur).Staging(1).MyWall.X
                    End If
                Else
                    'X coordinate                    
                    Xup = DGR_R.Item(icol, irow - 1).Value
                    Xdn = DGR_R.Item(icol, irow + 1).Value
                    If (x0 < Xup) Or (x0 > Xdn) Then
                        'New X value has to be between the X value of the cell above it and the value below it
                        x0 = project3D.DesignSections(nSectionCur).Stages(k).SurfaceR(irow).X
                        stmp = "Value has to be between " & Round(Xup, 3) & " & " & Round(Xdn, 3) & vbCrLf
                        stmp = stmp & "Old value " & Round(x0, 3) & " will be replaced."
                        MsgBox(stmp, MsgBoxStyle.OkOnly, MyProgName & ": Unacceptable Value")

                        DGR_R.Item(icol, irow).Value = x0
                    End If
                End If
                project3D.DesignSections(nSectionCur).Stages(k).SurfaceR(irow).X = x0
                ' With a right wall, StagesR(selected).SurfaceL is resized to the same bound, then
                ' every point of the edited SurfaceR is copied into the right-wall staging's left
                ' surface, so that left surface follows the center surface.
                If project3D.DesignSections(nSectionCur).UseRightWall = True Then
                    i = project3D.DesignSections(nSectionCur).Stages(k).SurfaceR.GetUpperBound(0)
                    ReDim Preserve project3D.DesignSections(nSectionCur).StagesR(LST_ST.SelectedIndex).SurfaceL(i)
                    For j = 0 To i
                        project3D.DesignSections(nSectionCur).Staging(1).S(k).SurfaceL(j).X = project3D.DesignSections(nSectionCur).Stages(k).SurfaceR(j).X
                        project3D.DesignSections(nSectionCur).Staging(1).S(k).SurfaceL(j).Y = project3D.DesignSections(nSectionCur).Stages(k).SurfaceR(j).Y
                    Next j
                End If
            Else
                'Y coordinate               
                project3D.DesignSections(nSectionCur).Stages(k).SurfaceR(irow).Y = x0

                If project3D.DesignSections(nSectionCur).UseRightWall = True Then
                    project3D.DesignSections(nSectionCur).Staging(1).S(k).SurfaceL(irow).Y = x0
                End If
            End If
            AdjustSurfaceLoads(project3D.DesignSections(nSectionCur), Project3D)
        Catch ex As Exception
            ' Any failure reloads the cell from Stages(k).SurfaceR.
            If icol = 0 Then
                x0 = project3D.DesignSections(nSectionCur).Stages(k).SurfaceR(irow).X
            Else
                x0 = project3D.DesignSections(nSectionCur).Stages(k).SurfaceR(irow).Y
            End If

            DGR_R.Item(icol, irow).Value = x0
        End Try

    End Sub
    ''' <summary>
    ''' Row 0 and the last row are protected. Grid rows map one-to-one to SurfaceR indices, and the
    ''' model is changed before the grid removes the row.
    ''' </summary>
    Private Sub DGR_R_UserDeletingRow(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowCancelEventArgs) Handles DGR_R.UserDeletingRow
        'The first and the last row can not be deleted

        Dim irowCur As Integer = e.Row.Index
        Dim irowMAX As Integer = DGR_R.Rows.Count - 1
        Dim IRwnum As Integer     ' Row number of the deleted row
        Dim tstr As String
        If irowCur = 0 Then
            tstr = "First row (point at wall) can not be deleted"
            MsgBox(tstr, MsgBoxStyle.OkOnly, MyProgName & ": Row can not be deleted")
            e.Cancel = True
        ElseIf irowCur = irowMAX Then
            tstr = "Last row can not be deleted"
            MsgBox(tstr, MsgBoxStyle.OkOnly, MyProgName & ": Row can not be deleted")
            e.Cancel = True
        Else
            IRwnum = e.Row.Index
            ' The second erase uses the same index in the StagesR left surface, which mirrors the
            ' center surface. A failure there is swallowed, so the grid
            ' row is still removed.
            irowMAX = project3D.DesignSections(nSectionCur).Stages(LST_ST.SelectedIndex).SurfaceL.GetUpperBound(0)
            ' The grid row index is used directly as the point index in the selected stage.
            Erase_SurfacePoint(project3D.DesignSections(nSectionCur).Stages(LST_ST.SelectedIndex), IRwnum, False)
            If project3D.DesignSections(nSectionCur).UseRightWall = True Then
                Try
                    Erase_SurfacePoint(project3D.DesignSections(nSectionCur).StagesR(LST_ST.SelectedIndex), IRwnum, True)
                Catch ex As Exception

                End Try

            End If

        End If

    End Sub


    ''' <summary>
    ''' For the right-wall grid, row 0 is pinned to the right face of wall Staging(1) plus the pile
    ''' offset, which is taken from wall section 0, and the last row to the section's right edge.
    ''' Interior X values outside their neighbours become the midpoint.
    ''' </summary>
    Private Sub DGR_RR_CellValidating(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellValidatingEventArgs) Handles DGRRR.CellValidating

        Dim icolcur As Integer = DGRRR.CurrentCell.ColumnIndex
        Dim irowcur As Integer = DGRRR.CurrentCell.RowIndex
        Dim irowMAX As Integer = DGRRR.Rows.Count - 1
        Dim x0, y0, y1 As Double
        Dim dHeader_Pile As Double            ' distance from header to pile
        ' Computed before the Try, so a failure here is not turned into a message and does not
        ' cancel the edit.
        dHeader_Pile = project3D.DesignSections(nSectionCur).GetWallSection(0, Project3D).GetPileOffsetBasedOnWallType()

        Try

            x0 = CDbl(e.FormattedValue)

            If icolcur = 0 Then
                If irowcur = 0 Then
                    'Cell #0 -first point of the deep wall
                    'We do not allow changing first point of the right surface 
                    DGRRR.Item(icolcur, irowcur).Value = project3D.DesignSections(nSectionCur).Staging(1).MyWall.X + project3D.DesignSections(nSectionCur).Staging(1).MyWall.W() + dHeader_Pile

                ElseIf irowcur = irowMAX Then
                    DGRRR.Item(icolcur, irowcur).Value = project3D.DesignSections(nSectionCur).ProjectInfo.Right
                Else
                    y0 = DGRRR.Item(icolcur, irowcur - 1).Value
                    y1 = DGRRR.Item(icolcur, irowcur + 1).Value
                    If (x0 < y0) Or (x0 > y1) Then
                        'New value has to be between the value of the cell above it and the value below it
                        x0 = (y0 + y1) / 2
                        DGRRR.Item(icolcur, irowcur).Value = x0
                    End If
                End If

            End If

        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.OkOnly, MyProgName & ": Value not acceptable")
            e.Cancel = True
        End Try
    End Sub

    ''' <summary>
    ''' Commits a right-wall grid cell to Staging(1).S(k).SurfaceR. The last row goes to the
    ''' section's right edge when a right wall is used and to the right wall's X otherwise. An
    ''' interior X out of order is reverted to the stored value with a message, and a failure
    ''' reloads the cell from the model.
    ''' </summary>
    Private Sub DGR_RR_CellValidated(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DGRRR.CellValidated

        Dim icolcur As Integer = DGRRR.CurrentCell.ColumnIndex
        Dim irowcur As Integer = DGRRR.CurrentCell.RowIndex
        Dim irowMAX As Integer = DGRRR.Rows.Count - 1
        Dim k As Integer = LST_ST.SelectedIndex
        Dim x0 As Double
        Try
            x0 = DGRRR.Item(icolcur, irowcur).Value
            Dim dHeader_Pile As Double            ' distance from header to pile
            dHeader_Pile = project3D.DesignSections(nSectionCur).GetWallSection(0, Project3D).GetPileOffsetBasedOnWallType

            If icolcur = 0 Then
                'Right now we only allow change in the x coordinate
                If irowcur = 0 Then
                    'Cell #0 -first point of the deep wall
                    'We do not allow changing first point of the right surface 
                    DGRRR.Item(icolcur, irowcur).Value = project3D.DesignSections(nSectionCur).Staging(1).MyWall.X + project3D.DesignSections(nSectionCur).Staging(1).MyWall.W() + dHeader_Pile
                ElseIf irowcur = irowMAX Then
                    If project3D.DesignSections(nSectionCur).UseRightWall = True Then
                        DGRRR.Item(icolcur, irowcur).Value = project3D.DesignSections(nSectionCur).ProjectInfo.Right
                    Else
                        DGRRR.Item(icolcur, irowcur).Value = project3D.DesignSections(nSectionCur).Staging(1).MyWall.X
                    End If

                Else
                    Dim y0, y1 As Double
                    y0 = DGRRR.Item(icolcur, irowcur - 1).Value
                    y1 = DGRRR.Item(icolcur, irowcur + 1).Value
                    If (x0 < y0) Or (x0 > y1) Then
                        x0 = project3D.DesignSections(nSectionCur).Staging(1).S(k).SurfaceR(irowcur).X
                        Dim stmp As String = "Value has to be between " & Round(y0, 3) & " & " & Round(y1, 3) & vbCrLf
                        stmp = stmp & "Old value " & Round(x0, 3) & " will be replaced."
                        MsgBox(stmp, MsgBoxStyle.OkOnly, MyProgName & ": Unacceptable Value")

                        DGRRR.Item(icolcur, irowcur).Value = x0
                    End If
                End If
                project3D.DesignSections(nSectionCur).Staging(1).S(k).SurfaceR(irowcur).X = x0
            Else
                project3D.DesignSections(nSectionCur).Staging(1).S(k).SurfaceR(irowcur).Y = x0
                If project3D.DesignSections(nSectionCur).UseRightWall = True Then
                    project3D.DesignSections(nSectionCur).Staging(1).S(k).SurfaceR(irowcur).Y = x0
                End If
            End If
            AdjustSurfaceLoads(project3D.DesignSections(nSectionCur), Project3D)


        Catch ex As Exception
            If icolcur = 0 Then
                x0 = project3D.DesignSections(nSectionCur).Staging(1).S(k).SurfaceR(irowcur).X
            Else
                x0 = project3D.DesignSections(nSectionCur).Staging(1).S(k).SurfaceR(irowcur).Y
            End If
            DGRRR.Item(icolcur, irowcur).Value = x0
        End Try

    End Sub
    ''' <summary>
    ''' Row 0 and the last row are protected; other rows are erased by index as the comment below
    ''' describes.
    ''' </summary>
    Private Sub DGR_RR_UserDeletingRow(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowCancelEventArgs) Handles DGRRR.UserDeletingRow
        'The first and the last row can not be deleted
        Dim irowcur As Integer = e.Row.Index
        Dim irowMAX As Integer = DGRRR.Rows.Count - 1
        Dim IRwnum As Integer     ' Row number of the deleted row
        Dim tstr As String
        If irowcur = 0 Then
            tstr = "First row (point at wall) can not be deleted"
            MsgBox(tstr, MsgBoxStyle.OkOnly, MyProgName & ": Row can not be deleted")
            e.Cancel = True
        ElseIf irowcur = irowMAX Then
            tstr = "Last row can not be deleted"
            MsgBox(tstr, MsgBoxStyle.OkOnly, MyProgName & ": Row can not be deleted")
            e.Cancel = True
        Else
            IRwnum = e.Row.Index
            ' Here only the StagesR surface is erased, only with a right wall, using the grid row
            ' as the index. Failures are swallowed.
            irowMAX = project3D.DesignSections(nSectionCur).Stages(LST_ST.SelectedIndex).SurfaceL.GetUpperBound(0)
            If project3D.DesignSections(nSectionCur).UseRightWall = True Then
                Try
                    Erase_SurfacePoint(project3D.DesignSections(nSectionCur).StagesR(LST_ST.SelectedIndex), IRwnum, False)
                Catch ex As Exception

                End Try

            End If

        End If


    End Sub


    Private Sub DGR_L_CellContentClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles DGR_L.CellContentClick

    End Sub

    Private Sub DGR_R_CellContentClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles DGR_R.CellContentClick

    End Sub

    Private Sub DGR_L_CurrentCellChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DGR_L.CurrentCellChanged
        Dim irowmax As Integer
        Dim icolcur As Integer
        Dim irowcur As Integer
        Dim sout As String
        Try
            irowmax = DGR_L.Rows.Count - 1

            icolcur = DGR_L.CurrentCell.ColumnIndex
            irowcur = DGR_L.CurrentCell.RowIndex

            sout = DGR_L.Item(icolcur, irowcur).ToString


        Catch ex As Exception
            sout = "ERROR"
        End Try
    End Sub

    ''' <summary>
    ''' Inserts a point between the current row and the row above. The grid gets the average of both
    ''' coordinates, so rows (2, 5) and (6, 3) give (4, 4). The model's new point takes its height
    ''' from Y_Surface at that X, so the grid Z and the stored Y can differ until the stage is
    ''' reloaded.
    ''' </summary>
    Private Sub BTN_Insert_L_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_Insert_L.Click

        Dim n As Integer = 0
        Dim icolcur As Integer = DGR_L.CurrentCell.ColumnIndex
        Dim irowcur As Integer = DGR_L.CurrentCell.RowIndex
        Try
            icolcur = DGR_L.CurrentCell.ColumnIndex
            irowcur = DGR_L.CurrentCell.RowIndex
            ' Row 0 has no row above it, so nothing is inserted.
            If irowcur > 0 Then
                Dim myX, myY As Double
                Dim i As Integer = LST_ST.SelectedIndex

                myX = 0.5 * (DGR_L.Item(0, irowcur - 1).Value + DGR_L.Item(0, irowcur).Value)
                myY = 0.5 * (DGR_L.Item(1, irowcur - 1).Value + DGR_L.Item(1, irowcur).Value)
                Dim nOld As Integer = project3D.DesignSections(nSectionCur).Stages(i).SurfaceL.GetUpperBound(0)
                Split_StageLine(i, myX, project3D.DesignSections(nSectionCur).Stages(i), irowcur - 1, True, project3D.DesignSections(nSectionCur).Staging(0).MyWall)

                ' The grid row is added only if the model array grew; Split_StageLine leaves it
                ' unchanged when X equals either endpoint, for example when both rows have the
                ' same X.
                If project3D.DesignSections(nSectionCur).Stages(i).SurfaceL.GetUpperBound(0) > nOld Then Add_PT_ToDGR(myX, myY, irowcur, DTB_L, DGR_L)

            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Same as the left insert, but it splits the right surface of the selected stage against wall
    ''' Staging(0).
    ''' </summary>
    Private Sub BTN_Insert_R_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_Insert_R.Click

        Dim n As Integer = 0
        Dim icolcur As Integer = DGR_R.CurrentCell.ColumnIndex
        Dim irowcur As Integer = DGR_R.CurrentCell.RowIndex
        Try
            icolcur = DGR_R.CurrentCell.ColumnIndex
            irowcur = DGR_R.CurrentCell.RowIndex
            If irowcur > 0 Then
                Dim myX As Double = 0.5 * (DGR_R.Item(0, irowcur - 1).Value + DGR_R.Item(0, irowcur).Value)
                Dim myY As Double = 0.5 * (DGR_R.Item(1, irowcur - 1).Value + DGR_R.Item(1, irowcur).Value)
                Dim i As Integer = LST_ST.SelectedIndex
                Dim nOld As Integer = project3D.DesignSections(nSectionCur).Stages(i).SurfaceR.GetUpperBound(0)
                Split_StageLine(i, myX, project3D.DesignSections(nSectionCur).Stages(i), irowcur - 1, False, project3D.DesignSections(nSectionCur).Staging(0).MyWall)
                If project3D.DesignSections(nSectionCur).Stages(i).SurfaceR.GetUpperBound(0) > nOld Then Add_PT_ToDGR(myX, myY, irowcur, DTB_R, DGR_R)
            End If

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Same insert, applied to the right-wall staging Staging(1).S(i) and measured against wall
    ''' Staging(1).
    ''' </summary>
    Private Sub BTN_Insert_RR_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_InsertRR.Click

        Dim n As Integer = 0
        Dim icolcur As Integer = DGRRR.CurrentCell.ColumnIndex
        Dim irowcur As Integer = DGRRR.CurrentCell.RowIndex
        Try
            icolcur = DGRRR.CurrentCell.ColumnIndex
            irowcur = DGRRR.CurrentCell.RowIndex
            If irowcur > 0 Then
                Dim myX As Double = 0.5 * (DGRRR.Item(0, irowcur - 1).Value + DGRRR.Item(0, irowcur).Value)
                Dim myY As Double = 0.5 * (DGRRR.Item(1, irowcur - 1).Value + DGRRR.Item(1, irowcur).Value)
                Dim i As Integer = LST_ST.SelectedIndex
                Dim nOld As Integer = project3D.DesignSections(nSectionCur).Staging(1).S(i).SurfaceR.GetUpperBound(0)
                Split_StageLine(i, myX, project3D.DesignSections(nSectionCur).Staging(1).S(i), irowcur - 1, False, project3D.DesignSections(nSectionCur).Staging(1).MyWall)
                If project3D.DesignSections(nSectionCur).Staging(1).S(i).SurfaceR.GetUpperBound(0) > nOld Then Add_PT_ToDGR(myX, myY, irowcur, DTB_RR, DGRRR)

            End If

        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Appends a copy of the last row, rebinds the grid, then shifts rows i to the end down by one
    ''' and writes X and Y at row i. With rows 0 to 3 and i 2: row 4 is added as a copy of row 3,
    ''' row 3 takes row 2, and row 2 gets the new point.
    ''' </summary>
    Private Sub Add_PT_ToDGR(ByRef X As Double, ByRef Y As Double, ByRef i As Integer, ByRef DT As DataTable, ByRef DGR As DataGridView)

        Dim d1, d2 As Double
        Dim IMAX As Integer = DT.Rows.Count - 1
        d1 = DGR.Item(0, IMAX).Value
        d2 = DGR.Item(1, IMAX).Value

        Add_Row(DT, d1, d2)

        DGR.DataSource = DT
        IMAX = IMAX + 1
        Dim j As Integer

        ' Runs from the end downward so each row is read before it is overwritten.
        For j = IMAX To i + 1 Step -1
            DGR.Item(0, j).Value = DGR.Item(0, j - 1).Value
            DGR.Item(1, j).Value = DGR.Item(1, j - 1).Value
        Next j
        DGR.Item(0, i).Value = X
        DGR.Item(1, i).Value = Y
    End Sub

    ''' <summary>
    ''' Inserts one point after index nL in ST's left surface (IsAtLeft) or right surface. It
    ''' returns without any change when X equals the X of point nL or nL+1, and the callers detect
    ''' this by comparing upper bounds.
    ''' </summary>
    Private Sub Split_StageLine(ByRef myN As Integer, ByRef X As Double, ByRef ST As Stage, ByRef nL As Integer, ByRef IsAtLeft As Boolean, ByRef MyW As WallInstance)

        Dim nToCopy As Integer
        Dim ilnew As Integer = nL + 1
        Dim i As Integer
        Dim Y As Double
        'Case When CURRENT Point is on the LEFT STAGE
        If IsAtLeft Then
            If X = ST.SurfaceL(nL + 1).X Or X = ST.SurfaceL(nL).X Then Exit Sub

            ' The new point's Y is taken from Y_Surface at X, not from the grid values.
            Y = Y_Surface(myN, X, ST, MyW, project3D, False)
            nToCopy = ST.SurfaceL.GetUpperBound(0)
            ' With bound 3 and nL 1, the array grows to bound 4, points 3 and 2 move to 4 and 3,
            ' and the new point goes in at index 2.
            ReDim Preserve ST.SurfaceL(nToCopy + 1)
            For i = nToCopy To nL + 1 Step -1
                ST.SurfaceL(i + 1).X = ST.SurfaceL(i).X
                ST.SurfaceL(i + 1).Y = ST.SurfaceL(i).Y
            Next i
            ST.SurfaceL(ilnew).X = X
            ST.SurfaceL(ilnew).Y = Y
        End If
        'Case When CURRENT Point is on the RIGHT STAGE
        If IsAtLeft = False Then
            If X = ST.SurfaceR(nL + 1).X Or X = ST.SurfaceR(nL).X Then Exit Sub
            Y = Y_Surface(myN, X, ST, MyW, project3D, False)

            nToCopy = ST.SurfaceR.GetUpperBound(0)
            ReDim Preserve ST.SurfaceR(nToCopy + 1)
            For i = nToCopy To nL + 1 Step -1
                ST.SurfaceR(i + 1).X = ST.SurfaceR(i).X
                ST.SurfaceR(i + 1).Y = ST.SurfaceR(i).Y
            Next i
            ST.SurfaceR(ilnew).X = X
            ST.SurfaceR(ilnew).Y = Y

            ' Only when the split array is the selected stage's Stages SurfaceR and a right wall
            ' is used: StagesR(selected).SurfaceL is resized and refilled element by element from
            ' the new SurfaceR.
            If (project3D.DesignSections(nSectionCur).UseRightWall = True) AndAlso ST.SurfaceR Is project3D.DesignSections(nSectionCur).Stages(LST_ST.SelectedIndex).SurfaceR Then
                ReDim Preserve project3D.DesignSections(nSectionCur).StagesR(LST_ST.SelectedIndex).SurfaceL(nToCopy + 1)
                For i = 0 To nToCopy + 1
                    project3D.DesignSections(nSectionCur).StagesR(LST_ST.SelectedIndex).SurfaceL(i) = ST.SurfaceR(i)
                Next i
            End If
        End If


    End Sub

    ''' <summary>
    ''' Adds a stage to the section, then lists it as "Stage N", where N is the new
    ''' GetNumberOfStages, and selects it, which loads its surfaces; this matches UpdateStageList,
    ''' whose last index is the stage count.
    ''' </summary>
    Private Sub BTN_AddStage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_AddStage.Click
        Try
            nStages = project3D.DesignSections(nSectionCur).GetNumberOfStages
            project3D.DesignSections(nSectionCur).AddStage(Project3D)
            nStages = project3D.DesignSections(nSectionCur).GetNumberOfStages
            Dim StageN As String = "Stage " & CStr(nStages)
            LST_ST.Items.Add(StageN)
            LST_ST.SelectedIndex = nStages
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.OkOnly, MyProgName & ": Error")
        End Try
    End Sub

    ''' <summary>
    ''' Needs at least two list entries. After a Yes, the results are marked as not calculated, the
    ''' selected stage is deleted, Nstages is synced and the list is rebuilt. The selection is
    ''' clamped to the new last index: deleting entry 3 of entries 0 to 3 leaves a count of 2 and
    ''' selects 2.
    ''' </summary>
    Private Sub BTN_DeleteStage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_DeleteStage.Click
        Beep()
        Dim sout As String
        Dim j As Integer

        Dim ii As Integer = LST_ST.SelectedIndex
        Dim Imax As Integer = LST_ST.Items.Count - 1
        Try
            If Imax >= 1 Then
                sout = "WARNING: THIS ACTION WILL DELETE THE CURRENT STAGE." & vbCrLf
                sout = sout & "Do you want to delete the current stage " & StageCur & " ?"
                j = MsgBox(sout, MsgBoxStyle.YesNoCancel, "DEEP WARNING: STAGE TO DELETE")
                If j = MsgBoxResult.Yes Then
                    IsCalculated = False
                    DeleteStage(ii, project3D.DesignSections(nSectionCur), Project3D)
                    project3D.DesignSections(nSectionCur).Nstages = project3D.DesignSections(nSectionCur).GetNumberOfStages
                    LST_ST.Items.Clear()
                    UpdateStageList(Min(ii, project3D.DesignSections(nSectionCur).GetNumberOfStages))
                End If

            Else
                ' With a single entry, only a message is shown; any exception in this handler is
                ' ignored.
                sout = sout & "Can not delete stage " & ii
                j = MsgBox(sout, MsgBoxStyle.YesNoCancel, "DEEP WARNING: CANNOT DELETE")
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Calls InsertStage at the selected index and ignores any exception; the stage list is not
    ''' rebuilt here.
    ''' </summary>
    Private Sub BTN_InsertStage_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_InsertStage.Click
        Dim i As Integer = LST_ST.SelectedIndex

        Try
            InsertStage(i, project3D.DesignSections(nSectionCur), Project3D)
        Catch ex As Exception

        End Try
    End Sub

#Region "Form Window Handlers"

    Private Sub InitFormLocale()
        MOD_Localization.InitFormLocale(Me)
    End Sub

    ''' <summary>
    ''' VoiceOffForForm is set while the form is loaded and cleared when it is hidden, which is also
    ''' how OK closes it.
    ''' </summary>
    Public Sub Form_loading(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        VoiceOffForForm = True
    End Sub
    Public Sub Form_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged
        If Me.Visible = False Then
            VoiceOffForForm = False
        End If

    End Sub

#End Region

    ''' <summary>
    ''' For each stage j from TXT_Stage1 to TXT_Stage2 except the selected one, calls
    ''' CopyStage_SurfaceLeft on the selected stage of Staging(0) with stage j. With range 2 to 4
    ''' and stage 3 selected, it runs for j = 2 and 4, and a start above the end does nothing.
    ''' </summary>
    Private Sub BTN_Left_Duplicate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_Left_Duplicate.Click
        ' CInt throws on text that is not a number; the handler reports it.
        Try
            Dim i1 As Integer = CInt(TXT_Stage1.Text)
            Dim i2 As Integer = CInt(TXT_Stage2.Text)
            Dim i As Integer = LST_ST.SelectedIndex

            With project3D.DesignSections(nSectionCur)
                For j As Integer = i1 To i2
                    If j <> i Then
                        .Staging(0).S(i).CopyStage_SurfaceLeft(.Staging(0).S(j))
                    End If
                Next
            End With
        Catch ex As Exception
            MsgBox(ex.ToString, MsgBoxStyle.OkOnly, MyProgName & ": Error")
        End Try
    End Sub
End Class
