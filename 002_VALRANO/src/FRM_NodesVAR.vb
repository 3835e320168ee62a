' Edits the project's variable-elevation nodes in a modal dialog: one grid holds each node's name,
' X and Y, and a second grid holds the Z list of the node selected in the first. The parameterless
' constructor copies Project3D.NODES_VAR into the private NDS_VAR, fills both grids, and blocks in
' ShowDialog. Grid events keep NDS_VAR and iOriginalV the same length and order as the rows while
' the user edits. Only after OK are the edits copied back, passed to Examine3D_Items with the
' original-index arrays, and pushed into the model. InitADD keeps the row and cell handlers idle
' while the grids are filled and until Load runs.
Imports VALRANO.Mod_Math

Imports System.Xml
Imports Elegant.Ui
Public Class FRM_NodesVAR



    Dim SLDATA As New DataTable
    Public GetValues As Boolean = False
    Private MyCellX As Integer
    Private MyCellY As Integer
    Private MyN1 As Integer
    Private nST As Integer
    ''' <summary>
    ''' Working copy of the nodes; Project3D.NODES_VAR is not touched until OK is pressed.
    ''' </summary>
    Private NDS_VAR() As MOD_Draw2DPlan.NODE_VAR


    Private InitADD As Boolean = True
    ''' <summary>
    ''' Index arrays filled by Examine3D_PassOriginalIndexes before editing and handed back to
    ''' Examine3D_Items after it; iOriginalV is kept aligned with NDS_VAR as rows are added and
    ''' removed.
    ''' </summary>
    Private iOriginal() As Integer
    Private iOriginalV() As Integer
    Private iPerOriginal() As Integer
    Private iWallPerOriginal() As Integer
    Private iSurOriginal() As Integer
    Private iWalesOriginal() As Integer
    ''' <summary>
    ''' Builds the form and passes it to AddControlFormToXml with the document and element; unlike
    ''' the other constructor it neither loads nodes nor shows the dialog.
    ''' </summary>
    Public Sub New(ByRef xDoc As System.Xml.XmlDocument, ByRef node As System.Xml.XmlElement)
        MyBase.New()
        InitializeComponent()
        InitFormLocale()
        AddControlFormToXml(Me, xDoc, node)
    End Sub

#Region "NODES VARIABLES ELEVATIONS"

#Region "INIT NODES VAR"


    Public Sub New()
        MyBase.New()
        InitializeComponent()
        InitFormLocale()
        Dim i As Integer
        Dim j As Integer
        Dim mU As Integer
        Dim kU As Integer
        Try
            mU = Project3D.NODES_VAR.GetUpperBound(0)
            ReDim NDS_VAR(mU)
            For i = 0 To mU
                NDS_VAR(i).Name = Project3D.NODES_VAR(i).Name
                NDS_VAR(i).X = Project3D.NODES_VAR(i).X
                NDS_VAR(i).Y = Project3D.NODES_VAR(i).Y
                ' A node whose Z is Nothing makes GetUpperBound throw, so its copy keeps Z as
                ' Nothing and the loop goes on to the next node.
                Try
                    kU = Project3D.NODES_VAR(i).Z.GetUpperBound(0)
                    ReDim NDS_VAR(i).Z(kU)
                    For j = 0 To kU
                        NDS_VAR(i).Z(j) = Project3D.NODES_VAR(i).Z(j)

                    Next
                Catch ex As Exception

                End Try
            Next
        Catch ex As Exception

        End Try

        Project3D.Examine3D_PassOriginalIndexes(iOriginal, _
                                               iOriginalV, _
                                               iPerOriginal, _
                                               iSurOriginal, _
                                               iWallPerOriginal, _
                                               iWalesOriginal)


        Try
            Update_NodeList(DGR, NDS_VAR)
        Catch ex As Exception

        End Try

        Try
            ' Shows the first node's Z list; with no nodes the index fails and the Z grid stays
            ' empty.
            Update_NodeZ(DGR_Z, NDS_VAR(0))
        Catch ex As Exception

        End Try


        Try
            MyCellX = 0
            MyCellY = 0

        Catch ex As Exception

        End Try


        ' Mono raises the grids' row and cell events while it binds them as the dialog is made; the
        ' handlers wait for Load (a removed new-row dropped a node, CurrentRow was Nothing).
        InitADD = True
        ' Blocks until OK or Cancel hides the form; only OK sets GetValues, so Cancel discards
        ' every edit.
        ShowDialog()
        If GetValues Then
            Try
                Try
                    mU = NDS_VAR.GetUpperBound(0)
                    ReDim Project3D.NODES_VAR(mU)
                    For i = 0 To mU
                        Project3D.NODES_VAR(i).Name = NDS_VAR(i).Name
                        Project3D.NODES_VAR(i).X = NDS_VAR(i).X
                        Project3D.NODES_VAR(i).Y = NDS_VAR(i).Y
                        Try
                            kU = NDS_VAR(i).Z.GetUpperBound(0)
                            ReDim Preserve Project3D.NODES_VAR(i).Z(kU)
                            For j = 0 To kU
                                Project3D.NODES_VAR(i).Z(j) = NDS_VAR(i).Z(j)

                            Next
                        Catch ex As Exception
                            ' A node with no Z entries is written back with Z as Nothing rather
                            ' than an empty array.
                            Project3D.NODES_VAR(i).Z = Nothing
                        End Try
                    Next
                Catch ex As Exception

                End Try
            Catch ex As Exception

            End Try

            Try
                Project3D.Examine3D_Items(Project3D.NODES, _
                                          Project3D.NODES_VAR, _
                                          iOriginal, _
                                          iOriginalV, _
                                          iPerOriginal, _
                                          iWallPerOriginal, _
                                          iSurOriginal, _
                                          iWalesOriginal, _
                                          Project3D.Perimeters3D, _
                                          Project3D.Surfaces3D, _
                                          Project3D.Struts3D, _
                                          Project3D.WallPerimeters, _
                                          Project3D.WaleSegments, _
                                          False, _
                                          False)
            Catch ex As Exception

            End Try

            ' Refresh runs only after NODES_VAR and the derived items are rebuilt, so the model
            ' sees the edited nodes.
            Project3D.UpdateNodesInModel()
            Project3D.UpdateSurfacesInModel()
            Project3D.UpdateAllInModel(True)
        End If

        Me.Hide()
    End Sub
#End Region

#Region "FILL THE GRID WHEN FORM LOADS"
    Private Sub Update_NodeList(ByRef DT As DataGridView, ByRef NDS() As MOD_Draw2DPlan.NODE_VAR)
        Dim i, m, k As Integer
        Dim nr As DataRow
        DT.Rows.Clear()

        Dim S1, S2 As String

        Try
            'dont assign cells in DATAGRIDVIEW just to ADD a new row
            m = NDS.GetUpperBound(0)
            ' Rows are added with no values and filled afterwards; the gate stops DGR_ADD_ROW from
            ' appending a node for each of these rows.
            InitADD = True
            For i = 0 To m
                DT.Rows.Add(nr)
            Next

            For i = 0 To m
                DT.Item(0, i).Value = NDS(i).Name
                DT.Item(1, i).Value = NDS(i).X
                DT.Item(2, i).Value = NDS(i).Y

            Next i
            InitADD = False
        Catch ex As Exception

        End Try
        ' This clears the gate; the constructor sets it again before ShowDialog so that handlers
        ' stay idle until Load.
        InitADD = False
    End Sub

    ''' <summary>
    ''' Row headers show each Z value's index; if Z is Nothing the exception leaves the grid cleared
    ''' and empty.
    ''' </summary>
    Private Sub Update_NodeZ(ByRef DT As DataGridView, ByRef NDS As MOD_Draw2DPlan.NODE_VAR)
        Dim i, m, k As Integer
        Dim nr As DataRow
        DT.Rows.Clear()

        Dim S1, S2 As String

        Try
            m = NDS.Z.GetUpperBound(0)
            For i = 0 To m
                DT.Rows.Add(nr)
                DT.Rows(i).HeaderCell.Value = i.ToString
            Next
            For i = 0 To m
                DT.Item(0, i).Value = NDS.Z(i)
            Next i
        Catch ex As Exception
        End Try
    End Sub

    Private Sub DGR_ChangeCell(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DGR.CurrentCellChanged
        Dim i, j, k, m, iSel As Integer
        Dim nr As DataRow
        Dim S1, s2 As String

        ' Ignores selection changes raised while the grids are filled.
        If InitADD = True Then Exit Sub

        iSel = DGR.CurrentRow.Index
        If MyCellY <> iSel Then
            Try
            Catch ex As Exception

            End Try
        End If
        Try
            MyCellY = iSel
            ' Moving to the trailing new row has no node at that index, so the exception leaves
            ' the previous Z list on screen.
            Update_NodeZ(DGR_Z, NDS_VAR(iSel))
        Catch ex As Exception

        End Try
        j = j

    End Sub

#End Region

#Region "UPDATE THE GRID AND ADD A ROW"
    ''' <summary>
    ''' When the user starts the grid's new row, a node is appended with the name "NV" plus its
    ''' index and one Z slot; for example, with nodes 0 to 2, node 3 is named NV3 and gets Z(0) = 0.
    ''' </summary>
    Private Sub DGR_ADD_ROW(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewRowsAddedEventArgs) Handles DGR.RowsAdded
        Dim m, km As Integer
        If InitADD = True Then Exit Sub

        Try
            m = NDS_VAR.GetUpperBound(0)
            ReDim Preserve NDS_VAR(m + 1)
            NDS_VAR(m + 1).Name = "NV" & (m + 1)
            ReDim NDS_VAR(m + 1).Z(0)
            MyCellY = m + 1
        Catch ex As Exception

        End Try

        Try
            ' Writes the default name into the row the user started and shows its single Z value.
            Update_DGR_Row(m + 1, NDS_VAR(m + 1))
        Catch ex As Exception

        End Try


        ReDim Preserve iOriginalV(m + 1)
        ' The new node gets -1 in iOriginalV, keeping that array the same length as NDS_VAR.
        iOriginalV(m + 1) = -1


    End Sub

    ''' <summary>
    ''' The removed index is taken from the event arguments, once for each removed row.
    ''' Later nodes shift down one place and the array shrinks by one.
    ''' </summary>
    Private Sub DGR_DEL_ROW(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewRowsRemovedEventArgs) Handles DGR.RowsRemoved
        If InitADD = True Then Exit Sub

        Dim i, j, k, m, iSel As Integer
        Dim nr As DataRow
        Dim S1, s2 As String

        Try
            ' Each pass uses the same RowIndex because the rows after a removed row have already
            ' moved into that index.
            For r As Integer = 1 To e.RowCount
            iSel = e.RowIndex
            m = NDS_VAR.GetUpperBound(0)
            If iSel = m Then

                ReDim Preserve NDS_VAR(m - 1)
                MyCellY = m - 1
                Mod_Math.Array_RemoveItem(iOriginalV, m)
            Else
                For i = iSel To m - 1
                    NDS_VAR(i).Name = NDS_VAR(i + 1).Name
                    NDS_VAR(i).X = NDS_VAR(i + 1).X
                    NDS_VAR(i).Y = NDS_VAR(i + 1).Y
                    ' Z arrays are copied element by element, so no two nodes share one array; a
                    ' missing Z is carried over as Nothing.
                    If NDS_VAR(i + 1).Z Is Nothing Then NDS_VAR(i).Z = Nothing : Continue For
                    j = NDS_VAR(i + 1).Z.GetUpperBound(0)
                    ReDim NDS_VAR(i).Z(j)
                    For k = 0 To j
                        NDS_VAR(i).Z(k) = NDS_VAR(i + 1).Z(k)
                    Next

                Next
                ' The selection moves to the node that took the removed node's place; for example,
                ' deleting index 1 of five nodes moves nodes 2 to 4 down to 1 to 3 and selects
                ' index 1.
                MyCellY = iSel
                ReDim Preserve NDS_VAR(m - 1)
                Mod_Math.Array_RemoveItem(iOriginalV, iSel)
            End If
            Next

        Catch ex As Exception

        End Try

        Try
            ' Redraws the Z grid for the node now selected, or leaves it as it was if none is
            ' left.
            Update_NodeZ(DGR_Z, NDS_VAR(MyCellY))
        Catch ex As Exception

        End Try
    End Sub
#End Region

#Region "MANAGE DATAGRIDVIEWS"

    ''' <summary>
    ''' Writes one node into row n of the node grid and then shows its Z list.
    ''' </summary>
    Private Sub Update_DGR_Row(ByRef n As Integer, ByRef ND As MOD_Draw2DPlan.NODE_VAR)
        Try
            DGR.Item(0, n).Value = ND.Name
            DGR.Item(1, n).Value = ND.X
            DGR.Item(2, n).Value = ND.Y
        Catch ex As Exception

        End Try

        Try
            Update_NodeZ(DGR_Z, ND)
        Catch ex As Exception

        End Try

    End Sub


    Private Sub DGRZ_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DGR_Z.Validated
        Try
            Dim i, ib, mY, mZ As Integer
            ib = DGR.CurrentRow.Index
            ' The count minus two is the last data row when the grid shows its trailing new row;
            ' for example, three nodes plus the new row give a count of 4 and mY = 2.
            mY = DGR.Rows.Count - 2
            ReDim Preserve NDS_VAR(mY)
            mZ = DGR_Z.Rows.Count - 2
            ' The Z list is rebuilt from scratch from the Z grid rows, so deleted Z rows vanish; a
            ' cell that cannot convert ends the copy in the catch.
            ReDim NDS_VAR(ib).Z(mZ)
            For i = 0 To mZ
                NDS_VAR(ib).Z(i) = DGR_Z.Item(0, i).Value

            Next
            i = i
        Catch ex As Exception

        End Try

    End Sub


    Private Sub DGR_VALIDATED(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DGR.Validated
        Dim i, m, k As Integer
        If InitADD = True Then Exit Sub
        Try
            ' Same new-row offset as in the Z grid; without any row the exception falls back to 0.
            m = DGR.Rows.Count - 2
        Catch ex As Exception
            m = 0
        End Try
        Try
            k = NDS_VAR.GetUpperBound(0)
        Catch ex As Exception
            ' Creates the array only when NDS_VAR does not exist yet, sized to the grid rows.
            ReDim Preserve NDS_VAR(m)
        End Try

        Try
            ' Cell values are converted implicitly; a value that fails to convert stops the loop
            ' and leaves later nodes unchanged.
            For i = 0 To m
                NDS_VAR(i).Name = DGR.Item(0, i).Value
                NDS_VAR(i).X = DGR.Item(1, i).Value
                NDS_VAR(i).Y = DGR.Item(2, i).Value
            Next
        Catch ex As Exception

        End Try
    End Sub
#End Region


#Region "BUTTONS"
    Private Sub BTNOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTNOk.Click
        ' GetValues must be set before Hide, because Hide returns control to the constructor,
        ' which reads it right after ShowDialog.
        GetValues = True
        Me.Hide()
    End Sub

    Private Sub GetNODES(ByRef N() As MOD_Draw2DPlan.NODE_VAR)
        Dim i, m As Integer
        Try
            m = DGR.Rows.Count - 2

            For i = 0 To m
                ' The first row with an empty name ends the list, and that row is still read as
                ' the last node.
                If DGR.Item(0, i).Value = "" Then
                    m = i
                    Exit For
                End If
            Next
            ReDim N(m)

            For i = 0 To m
                N(i).Name = DGR.Item(0, i).Value
                N(i).X = DGR.Item(1, i).Value
                N(i).Y = DGR.Item(2, i).Value
            Next
        Catch ex As Exception
            N = Nothing
        End Try

    End Sub


    Private Sub GetZtoNodes(ByRef ND As MOD_Draw2DPlan.NODE_VAR)
        Dim i, m As Integer
        Try
            m = DGR.Rows.Count - 2

            For i = 0 To m
                If DGR.Item(0, i).Value = "" Then
                    m = i
                    Exit For
                End If
            Next
            ReDim Preserve ND.Z(m)

            For i = 0 To m
                ND.Z(i) = DGR.Item(0, i).Value

            Next
        Catch ex As Exception
            ND.Z = Nothing
        End Try

    End Sub



    ''' <summary>
    ''' Hides without setting GetValues, so the constructor skips the write-back.
    ''' </summary>
    Private Sub BTNCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTNCancel.Click
        Me.Hide()
    End Sub

#End Region

#End Region

    Private Sub InitFormLocale()
        MOD_Localization.InitFormLocale(Me)
    End Sub

    Public Sub Form_loading(sender As System.Object, e As System.EventArgs) Handles Me.Load
        ' VoiceOffForForm stays True while the dialog is shown and is cleared once it is hidden.
        VoiceOffForForm = True
        ' From here on the grid handlers respond to user edits.
        InitADD = False
    End Sub

    Public Sub Form_VisibleChanged(sender As System.Object, e As System.EventArgs) Handles Me.VisibleChanged
        ' Only hiding clears the flag; becoming visible is ignored here because Load sets it.
        If Me.Visible Then Exit Sub
        VoiceOffForForm = False
    End Sub

End Class
