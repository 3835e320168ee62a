' Runs a modal editor for the project's wall perimeters. The index constructor deep-copies every
' entry of Project3D.WallPerimeters into the working list WPS, fills the pickers and grids, and
' blocks on ShowDialog. Control handlers write edits only into WPS at the position selected in
' LST_WP. After OK, GetMyVALS rebuilds the project list from WPS and Examine3D_Items is handed the
' index arrays captured before editing. After Cancel, the project's perimeters were never touched,
' and the NODES array is put back as it was.
Imports System.Xml
Imports VALRANO.MOD_Draw2DPlan
Imports VALRANO.MOD_DesignSectionClass


Public Class FRM_WallPerimeter
    ''' <summary>
    ''' Set to True only by the OK button. The constructor reads it after ShowDialog returns to
    ''' decide between committing and restoring.
    ''' </summary>
    Public GetValues As Boolean = False
    ''' <summary>
    ''' Working copies, one per LST_WP entry and in the same order. Every handler indexes it with
    ''' LST_WP.SelectedIndex, so New and Delete must keep both lists aligned.
    ''' </summary>
    Dim WPS As New List(Of MOD_WallPerimeters.WallPerimeter)
   
    ''' <summary>
    ''' Filled by Examine3D_PassOriginalIndexes before editing and passed back unchanged to
    ''' Examine3D_Items after OK. iWallPerOriginal is the one array kept aligned with WPS by New and
    ''' Delete.
    ''' </summary>
    Dim iOriginal() As Integer
    Dim iOriginalV() As Integer
    Dim iPerOriginal() As Integer
    Dim iWallPerOriginal() As Integer
    Dim iSurOriginal() As Integer
    Dim iWalesOriginal()  As Integer

    ''' <summary>
    ''' Builds and localizes the form and records its controls into the given XML node. It loads no
    ''' project data and does not show the dialog.
    ''' </summary>
    Public Sub New(ByRef xDoc As XmlDocument, ByRef node As XmlElement)
        MyBase.New()
        InitializeComponent()
        InitFormLocale()
        AddControlFormToXml(Me, xDoc, node)
    End Sub

    ''' <summary>
    ''' Owns the whole dialog lifetime: it fills, shows modally, commits or restores, then disposes.
    ''' nP_Index is the perimeter selected on entry.
    ''' </summary>
    Public Sub New(ByVal nP_Index As Integer)
        MyBase.New()
        InitializeComponent()
        InitFormLocale()

        Dim i As Integer

        ' If the 3D perimeters cannot be read, the two features that copy segments from a
        ' perimeter are switched off instead of failing the dialog.
        Try
            For i = 0 To Project3D.Perimeters3D.Count - 1
                CBX_PER.Items.Add(Project3D.Perimeters3D(i).Name)
                CBX_PerONLY.Items.Add(Project3D.Perimeters3D(i).Name)
            Next
        Catch ex As Exception
            CBX_PER.Enabled = False
            BTN_FromPerimeter.Enabled = False
        End Try

        For i = 0 To Project3D.WallPerimeters.Count - 1
            LST_WP.Items.Add(Project3D.WallPerimeters(i).Name)
            ' Deep copies keep edits out of the project's own perimeters until OK.
            WPS.Add(CopyWallPerimeter(Project3D.WallPerimeters(i)))
        Next


        ' Captured before any edit, so the later examination compares against the pre-dialog
        ' layout.
        Project3D.Examine3D_PassOriginalIndexes(iOriginal, iOriginalV, iPerOriginal, iSurOriginal, iWallPerOriginal, iWalesOriginal)
        Update_DS_List(Project3D.DesignSections)
        Update_NodeLists(Project3D.NODES, Project3D.NODES_VAR)

        ' Setting the selection raises SelectedIndexChanged, which loads that perimeter into the
        ' controls.
        LST_WP.SelectedIndex = nP_Index

        DGR.Enabled = True
        GroupBox2.Enabled = True

        ' BTN_FromPerimeter grows NODES with ReDim Preserve, which allocates a new array. Holding
        ' the old reference lets Cancel drop those added nodes.
        Dim nodesBefore() As NODE = Project3D.NODES

        ' Returns once OK or Cancel calls Hide.
        ShowDialog()

        If GetValues = False Then Project3D.NODES = nodesBefore

        If GetValues = True Then
            ' Must run before Examine3D_Items, which reads the rebuilt Project3D.WallPerimeters.
            GetMyVALS(Project3D.WallPerimeters, Project3D)

            Try
            ' Any failure during the examination is ignored, and the committed perimeters stay as
            ' written.
            Project3D.Examine3D_Items(Project3D.NODES, Project3D.NODES_VAR,
                                      iOriginal, iOriginalV, iPerOriginal, iWallPerOriginal,
                                      iSurOriginal, iWalesOriginal,
                                      Project3D.Perimeters3D, Project3D.Surfaces3D,
                                      Project3D.Struts3D, Project3D.WallPerimeters, Project3D.WaleSegments,
                                      False, False)

            Catch ex As Exception
            End Try

        End If

        Try
            MyBase.Dispose()
        Catch ex As Exception
        End Try

    End Sub

   
    ''' <summary>
    ''' An exception here, such as a selection of -1 after the list changes, is ignored and the
    ''' controls keep their previous content.
    ''' </summary>
    Private Sub ListBox1_SelectedIndexChanged(sender As Object, e As EventArgs) Handles LST_WP.SelectedIndexChanged
        Try
            Update_WPform(WPS(LST_WP.SelectedIndex), Project3D)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' COL_DES entries take the form "index: name", for example "2: Soil"; DGR_Validated finds a
    ''' design section by matching the cell against these strings by position. The wall column gets
    ''' index 0 for the left wall and index 1 for the right, which is what WallIndex stores.
    ''' </summary>
    Private Sub Update_DS_List(ByRef DS() As DesignSection)
        Dim i As Integer

        CBX_DS.Items.Clear()
        COL_DES.Items.Clear()

        For i = 0 To DS.GetUpperBound(0)
            CBX_DS.Items.Add(DS(i).Name)
        Next

        Try
            For i = 0 To DS.GetUpperBound(0)
                COL_DES.Items.Add(CStr(i) + ": " + DS(i).Name)
            Next
            COL_WALLINDEX.Items.Add("Left wall")
            COL_WALLINDEX.Items.Add("Right wall")
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Both node columns list fixed node names, then a "VAR. NODES" separator, then variable node
    ''' names. The grid stores names, and DGR_Validated turns them back into indexes.
    ''' </summary>
    Private Sub Update_NodeLists(ByRef NN() As NODE, ByRef NV() As NODE_VAR)
        Dim i As Integer, tempI As Integer
        Try
            tempI = NN.GetUpperBound(0)

            'Populate the drop down lists with nodes
            Col_N1.Items.Clear()
            Col_N2.Items.Clear()

            For i = 0 To tempI

                Col_N1.Items.Add(NN(i).Name)
                Col_N2.Items.Add(NN(i).Name)
            Next
        Catch ex As Exception
        End Try

        ' The separator is in neither node array, so choosing it in a cell saves as fixed node 0.
        Col_N1.Items.Add("VAR. NODES")
        Col_N2.Items.Add("VAR. NODES")

        Try
            tempI = NV.GetUpperBound(0)
            For i = 0 To tempI

                Col_N1.Items.Add(NV(i).Name)
                Col_N2.Items.Add(NV(i).Name)
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Must fill CBX_DS before CBX_WI: selecting the design section raises
    ''' CBX_DS_SelectedIndexChanged, which reloads the wall list that the W_Index check below
    ''' measures against.
    ''' </summary>
    Private Sub Update_WPform(ByRef WP As MOD_WallPerimeters.WallPerimeter, ByRef P3 As Project3D_Deep)
        Dim i As Integer, tempI As Integer

        TXT_Name.Text = WP.Name
        CBX_DS.SelectedIndex = WP.DS_Index

        ' An out-of-range wall index is clamped to the last wall and written back. For example,
        ' W_Index 5 with three walls becomes 2. An empty wall list gives -1.
        If WP.W_Index > CBX_WI.Items.Count - 1 Then
            CBX_WI.SelectedIndex = CBX_WI.Items.Count - 1
            WP.W_Index = CBX_WI.Items.Count - 1
        Else
            CBX_WI.SelectedIndex = WP.W_Index
        End If

        Try

            CHK_userAct.Checked = WP.UserActive

            DGR_ACT.Rows.Clear()
            ' A perimeter with no IsActive array gets one stage, active.
            Try

                tempI = WP.IsActive.GetUpperBound(0)
            Catch ex As Exception
                tempI = 0
                ReDim WP.IsActive(0)
                WP.IsActive(0) = True
            End Try

            ' One row per IsActive entry, with the row header showing the stage index.
            For i = 0 To tempI
                DGR_ACT.Rows.Add()
                DGR_ACT.Rows.Item(i).HeaderCell.Value = i.ToString()
                ' Booleans: Mono's checkbox cell ticks no other value (and hands back True/False).
                If WP.IsActive(i) = True Then
                    DGR_ACT.Item(0, i).Value = True
                Else
                    DGR_ACT.Item(0, i).Value = False
                End If
            Next


        Catch ex As Exception
        End Try

        ' Any failure while filling the grid stops it at that row; the perimeter-only settings
        ' below are still loaded.
        Try
            tempI = WP.SEGS.Count - 1
            DGR.Rows.Clear()

            For i = 0 To tempI
                DGR.Rows.Add()

                DGR.Item(0, i).Value = WP.SEGS(i).Name
                ' IsVar selects which node array N1 indexes; N2 below works the same way.
                If WP.SEGS(i).IsVar1 = False Then
                    DGR.Item(1, i).Value = P3.NODES(WP.SEGS(i).N1).Name
                Else
                    DGR.Item(1, i).Value = P3.NODES_VAR(WP.SEGS(i).N1).Name
                End If

                If WP.SEGS(i).IsVar2 = False Then
                    DGR.Item(2, i).Value = P3.NODES(WP.SEGS(i).N2).Name
                Else
                    DGR.Item(2, i).Value = P3.NODES_VAR(WP.SEGS(i).N2).Name
                End If

                ' Toe types other than 0, 1 or 2 leave the cell empty.
                Select Case WP.SEGS(i).ToeType
                    Case 0
                        DGR.Item(3, i).Value = Col_TOE.Items(0)
                    Case 1
                        DGR.Item(3, i).Value = Col_TOE.Items(1)
                    Case 2
                        DGR.Item(3, i).Value = Col_TOE.Items(2)
                End Select

                DGR.Item(4, i).Value = WP.SEGS(i).L1
                DGR.Item(5, i).Value = WP.SEGS(i).L2

                If WP.SEGS(i).UseCustomDS = True Then
                    DGR.Item(6, i).Value = True
                Else
                    DGR.Item(6, i).Value = False
                End If

                ' DSindex and WallIndex are positions in the grid column item lists, which
                ' Update_DS_List built in index order.
                DGR.Item(7, i).Value = COL_DES.Items(WP.SEGS(i).DSindex)
                DGR.Item(8, i).Value = COL_WALLINDEX.Items(WP.SEGS(i).WallIndex)
            Next
        Catch ex As Exception
        End Try

        Try
            ' Must come before the checkbox below. If the check state changes, its handler stores
            ' CBX_PerONLY's current selection as PER_Index.
            CBX_PerONLY.SelectedIndex = WP.PER_Index

        Catch ex As Exception
        End Try

        CHK_UsePerOnly.Checked = WP.UsePerimeterOnly

    End Sub

    ''' <summary>
    ''' Rebuilds the wall picker for the chosen design section and records the section in the
    ''' working copy.
    ''' </summary>
    Private Sub CBX_DS_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_DS.SelectedIndexChanged
        Dim i As Integer
        Dim indexMe As Integer = CBX_DS.SelectedIndex
        Dim indexWP As Integer = LST_WP.SelectedIndex

        Try
            If indexMe >= 0 Then
                CBX_WI.Items.Clear()
                ' GetNumberOfWalls is used as the last wall index, inclusive. A return value of 2
                ' lists three walls. GetMyVALS clamps W_Index to the same bound.
                For i = 0 To Project3D.DesignSections(indexMe).GetNumberOfWalls()
                    CBX_WI.Items.Add(Project3D.DesignSections(indexMe).Staging(i).MyWall.Name)
                Next
            End If
        Catch ex As Exception
        End Try

        If indexMe >= 0 Then
            WPS(indexWP).DS_Index = indexMe
        End If
    End Sub

    ''' <summary>
    ''' Written on validation, so a tick only counts once the checkbox loses focus.
    ''' </summary>
    Private Sub CHK_UserAct_Validated(sender As Object, e As EventArgs) Handles CHK_userAct.Validated
        Dim index As Integer
        Try
            index = LST_WP.SelectedIndex
            If index >= 0 Then WPS(index).UserActive = CHK_userAct.Checked
        Catch ex As Exception
        End Try
    End Sub

    Private Sub BTNOk_Click(sender As Object, e As EventArgs) Handles BTNok.Click
        GetValues = True
        ' Runs before Hide, so the design sections are reset before the constructor commits the
        ' perimeters.
        Project3D.ResetALLDesignSections()
        Hide()
    End Sub

    Private Sub CBX_WI_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_WI.SelectedIndexChanged
        Dim indexWP = LST_WP.SelectedIndex
        Dim indexWall = CBX_WI.SelectedIndex

        ' Clearing the wall list raises this handler with -1, which the guard ignores.
        If indexWP >= 0 AndAlso indexWall >= 0 Then WPS(indexWP).W_Index = indexWall

    End Sub

    ''' <summary>
    ''' Grid edits reach WPS only here, when the grid loses focus. Rows are matched to SEGS by
    ''' position; a row past the last segment adds one.
    ''' </summary>
    Private Sub DGR_Validated(sender As Object, e As EventArgs) Handles DGR.Validated
        Dim i As Integer, j As Integer
        Dim indexWP As Integer, TempStr As String

        Try

            indexWP = LST_WP.SelectedIndex
            ' The grid's last row is the empty new-row placeholder, so j is the last data row. For
            ' example, 4 grid rows give j = 2, which is three segments.
            j = DGR.Rows.Count - 2

            ' rows deleted in the grid leave the perimeter
            While WPS(indexWP).SEGS.Count > j + 1
                WPS(indexWP).SEGS.RemoveAt(WPS(indexWP).SEGS.Count - 1)
            End While

            If j >= 0 Then
                ' The loop end is fixed when the loop starts, so reusing j in the inner searches
                ' does not change it.
                For i = 0 To j
                    ' a row added in the grid is a new segment of the perimeter
                    If i >= WPS(indexWP).SEGS.Count Then WPS(indexWP).AddNewSegment()
                    WPS(indexWP).SEGS(i).Name = DGR.Item(0, i).Value
                    Dim indexName As Integer = 0

                    TempStr = DGR.Item(1, i).Value
                    ' Fixed node names are searched first. If a name appears in both arrays, the
                    ' fixed node wins. A name found in neither array leaves fixed node 0.
                    WPS(indexWP).SEGS(i).IsVar1 = False
                    For j = 0 To Project3D.NODES.GetUpperBound(0)
                        If TempStr = Project3D.NODES(j).Name Then indexName = j : WPS(indexWP).SEGS(i).IsVar1 = False : GoTo ContinueHere1
                    Next

                    For j = 0 To Project3D.NODES_VAR.GetUpperBound(0)
                        If TempStr = Project3D.NODES_VAR(j).Name Then indexName = j : WPS(indexWP).SEGS(i).IsVar1 = True : Exit For
                    Next

                    '' Continue Here 1

ContinueHere1:
                    WPS(indexWP).SEGS(i).N1 = indexName


                    TempStr = DGR.Item(2, i).Value
                    indexName = 0
                    WPS(indexWP).SEGS(i).IsVar2 = False
                    For j = 0 To Project3D.NODES.GetUpperBound(0)
                        If TempStr = Project3D.NODES(j).Name Then indexName = j : WPS(indexWP).SEGS(i).IsVar2 = False : GoTo ContinueHere2
                    Next

                    For j = 0 To Project3D.NODES_VAR.GetUpperBound(0)
                        If TempStr = Project3D.NODES_VAR(j).Name Then indexName = j : WPS(indexWP).SEGS(i).IsVar2 = True : Exit For
                    Next

ContinueHere2:
                    WPS(indexWP).SEGS(i).N2 = indexName

                    TempStr = DGR.Item(3, i).Value
                    ' Only the first character of the toe text is compared. Any text that does not
                    ' start with 0, 1 or 2 keeps the previous ToeType.
                    If Not String.IsNullOrEmpty(TempStr) Then TempStr = TempStr.Substring(0, 1)
                    Select Case TempStr
                        Case "0"
                            WPS(indexWP).SEGS(i).ToeType = 0
                        Case "1"
                            WPS(indexWP).SEGS(i).ToeType = 1
                        Case "2"
                            WPS(indexWP).SEGS(i).ToeType = 2
                    End Select

                    ' Cell values are converted implicitly. A conversion failure ends the whole
                    ' pass through the outer Catch, so later rows keep their old values.
                    WPS(indexWP).SEGS(i).L1 = DGR.Item(4, i).Value
                    WPS(indexWP).SEGS(i).L2 = DGR.Item(5, i).Value

                    WPS(indexWP).SEGS(i).UseCustomDS = DGR.Item(6, i).Value

                    ' A cell that matches no design section entry leaves DSindex unchanged; the
                    ' wall side below works the same way.
                    For j = 0 To Project3D.DesignSections.GetUpperBound(0)
                        If DGR.Item(7, i).Value = COL_DES.Items(j) Then WPS(indexWP).SEGS(i).DSindex = j
                    Next

                    For j = 0 To 1
                        If DGR.Item(8, i).Value = COL_WALLINDEX.Items(j) Then WPS(indexWP).SEGS(i).WallIndex = j
                    Next

                Next
            End If

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Skipped while the stage grid is disabled. Otherwise the stage list is rebuilt from the grid
    ''' rows, again leaving out the placeholder row.
    ''' </summary>
    Private Sub DGR_ACT_Validated(sender As Object, e As EventArgs) Handles DGR_ACT.Validated
        Dim i As Integer, j As Integer
        Dim indexWP As Integer

        Dim UAmain As Integer

        If DGR_ACT.Enabled = True Then
            Try
                indexWP = LST_WP.SelectedIndex
                j = DGR_ACT.Rows.Count - 2

                If j >= 0 Then
                    ReDim WPS(indexWP).IsActive(j)
                    For i = 0 To j
                        ' ReDim without Preserve resets every entry to False. CBool reads a tick as
                        ' Mono's True or .NET's "1" alike.
                        UAmain = If(CBool(DGR_ACT.Item(0, i).Value), 1, 0)
                        ' Renumbers the headers, since rows may have been added or deleted.
                        DGR_ACT.Rows.Item(i).HeaderCell.Value = i.ToString()
                        If UAmain = 0 Then
                            WPS(indexWP).IsActive(i) = False
                        ElseIf UAmain = 1 Then
                            WPS(indexWP).IsActive(i) = True
                        End If
                    Next
                Else
                    ' With no data rows, a single inactive stage remains.
                    ReDim WPS(indexWP).IsActive(0)
                End If

            Catch ex As Exception
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Handling DataError stops the grid from showing its default error dialog for cell values it
    ''' cannot display or parse. The offending value is simply ignored.
    ''' </summary>
    Private Sub DGR_Error(sender As Object, e As EventArgs) Handles DGR.DataError
        Return
    End Sub

    Private Sub TXT_Name_Validated(sender As Object, e As EventArgs) Handles TXT_Name.Validated
        Dim index As Integer, tempStr As String

        Try
            index = LST_WP.SelectedIndex
            tempStr = TXT_Name.Text

            ' An empty name is stored as a single space.
            If tempStr = "" Then tempStr = " "
        Catch ex As Exception
            tempStr = " "
        End Try

        If index >= 0 Then WPS(index).Name = tempStr
    End Sub

    ''' <summary>
    ''' Clears WP and rebuilds it from WPS in the same order. Index fields are clamped, and the
    ''' clamped values are also written back into WPS.
    ''' </summary>
    Private Sub GetMyVALS(ByRef WP As List(Of MOD_WallPerimeters.WallPerimeter), ByRef P3 As Project3D_Deep)
        Dim i As Integer  'Counter of perimeters
        Dim indexALL As Integer
        Dim j As Integer  'Counter of segments
        Dim n = WPS.Count - 1


        WP.Clear()

        For i = 0 To n
            WP.Add(New MOD_WallPerimeters.WallPerimeter(False, Nothing))

            indexALL = WPS(i).SEGS.Count - 1

            WP(i).Name = WPS(i).Name
            WP(i).Tag = WPS(i).Tag

            ' For example, DS_Index 4 with three design sections becomes 2.
            If WPS(i).DS_Index > Project3D.DesignSections.GetUpperBound(0) Then
                WPS(i).DS_Index = Project3D.DesignSections.GetUpperBound(0)
            End If
            WP(i).DS_Index = WPS(i).DS_Index


            ' Uses the same inclusive wall bound as the wall picker.
            If WPS(i).W_Index > Project3D.DesignSections(WPS(i).DS_Index).GetNumberOfWalls() Then
                WPS(i).W_Index = Project3D.DesignSections(WPS(i).DS_Index).GetNumberOfWalls()
            End If

            WP(i).W_Index = WPS(i).W_Index

            WP(i).SEGS.Clear()

            Dim k As Integer
            Dim nA As Integer = 0

            For j = 0 To indexALL
                WP(i).AddNewSegment()

                ' Unnamed segments are named by position, for example the third becomes "SEG_2".
                ' The name is also written back into WPS.
                If WPS(i).SEGS(j).Name = "" Then WPS(i).SEGS(j).Name = "SEG_" + j.ToString()
                WP(i).SEGS(j).Name = WPS(i).SEGS(j).Name

                WP(i).SEGS(j).L1 = WPS(i).SEGS(j).L1
                WP(i).SEGS(j).L2 = WPS(i).SEGS(j).L2
                WP(i).SEGS(j).ToeType = WPS(i).SEGS(j).ToeType
                WP(i).SEGS(j).N1 = WPS(i).SEGS(j).N1
                WP(i).SEGS(j).N2 = WPS(i).SEGS(j).N2
                WP(i).SEGS(j).IsVar1 = WPS(i).SEGS(j).IsVar1
                WP(i).SEGS(j).IsVar2 = WPS(i).SEGS(j).IsVar2
                WP(i).SEGS(j).UseCustomDS = WPS(i).SEGS(j).UseCustomDS
                WP(i).SEGS(j).DSindex = WPS(i).SEGS(j).DSindex
                WP(i).SEGS(j).WallIndex = WPS(i).SEGS(j).WallIndex
            Next

            WP(i).UserActive = WPS(i).UserActive

            Dim ns As Integer

            ' A missing stage array becomes one active stage before copying.
            Try
                ns = WPS(i).IsActive.GetUpperBound(0)
            Catch ex As Exception
                ns = 0
                ReDim Preserve WPS(i).IsActive(0)
                WPS(i).IsActive(0) = True
            End Try

            ReDim Preserve WP(i).IsActive(ns)
            For k = 0 To ns
                WP(i).IsActive(k) = WPS(i).IsActive(k)
            Next

            ' PERIMETER ONLY PARTS
            WP(i).PER_Index = WPS(i).PER_Index
            WP(i).UsePerimeterOnly = WPS(i).UsePerimeterOnly

            ' In perimeter-only mode, the grid segments are discarded and replaced by a chain
            ' along the chosen 3D perimeter's nodes.
            If WP(i).UsePerimeterOnly = True Then
                Try

                    Dim index As Integer = WP(i).PER_Index
                    Dim n1 As Integer = P3.Perimeters3D(WP(i).PER_Index).N1.GetUpperBound(0)

                    WP(i).SEGS.Clear()
                    ' With node upper bound n1 there are n1 consecutive pairs. With four nodes (n1
                    ' = 3), segments 0 to 2 link nodes 0-1, 1-2 and 2-3. A closed perimeter adds
                    ' segment 3, linking node 3 back to node 0. These segments get only nodes,
                    ' variable flags and toe type 0.
                    For k = 0 To n1 - 1
                        WP(i).AddNewSegment()
                        WP(i).SEGS(k).N1 = P3.Perimeters3D(index).N1(k)
                        WP(i).SEGS(k).N2 = P3.Perimeters3D(index).N1(k + 1)
                        WP(i).SEGS(k).IsVar1 = P3.Perimeters3D(index).IsVAR(k)
                        WP(i).SEGS(k).IsVar2 = P3.Perimeters3D(index).IsVAR(k + 1)
                        WP(i).SEGS(k).ToeType = 0
                    Next

                    If P3.Perimeters3D(index).IsOpen = False Then
                        k = n1
                        WP(i).AddNewSegment()
                        WP(i).SEGS(k).N1 = P3.Perimeters3D(index).N1(n1)
                        WP(i).SEGS(k).N2 = P3.Perimeters3D(index).N1(0)
                        WP(i).SEGS(k).IsVar1 = P3.Perimeters3D(index).IsVAR(n1)
                        WP(i).SEGS(k).IsVar2 = P3.Perimeters3D(index).IsVAR(0)
                        WP(i).SEGS(k).ToeType = 0
                    End If

                Catch ex As Exception
                End Try
            End If


        Next
    End Sub


    ''' <summary>
    ''' Starts a perimeter with one segment, "S1", from node 0 to node 1, with lengths 1.0 on design
    ''' section 0, wall 0.
    ''' </summary>
    Private Sub BTNNew_Click(sender As Object, e As EventArgs) Handles BTNNew.Click
        Dim i As Integer, indexNew As Integer

        WPS.Add(New MOD_WallPerimeters.WallPerimeter(True, Project3D))
        indexNew = WPS.Count - 1

        WPS(indexNew).DS_Index = 0
        WPS(indexNew).W_Index = 0
        WPS(indexNew).Name = "New Perimeter " + indexNew.ToString()

        WPS(indexNew).AddNewSegment()
        WPS(indexNew).SEGS(0).Name = "S1"
        WPS(indexNew).SEGS(0).L1 = 1.0#
        WPS(indexNew).SEGS(0).L2 = 1.0#
        WPS(indexNew).SEGS(0).N1 = 0
        WPS(indexNew).SEGS(0).N2 = 1
        WPS(indexNew).SEGS(0).ToeType = 0

        WPS(indexNew).PER_Index = 0
        WPS(indexNew).UsePerimeterOnly = False
        WPS(indexNew).SEGS(0).UseCustomDS = False
        WPS(indexNew).SEGS(0).DSindex = 0
        WPS(indexNew).SEGS(0).WallIndex = 0

        LST_WP.Items.Add(WPS(indexNew).Name)
        ' Raises the selection handler, which loads this perimeter into the controls.
        LST_WP.SelectedIndex = indexNew

        WPS(indexNew).UserActive = False
        ' The stage count of design section 0 is used as the last stage index, so ns + 1 stages
        ' are all set active.
        Dim ns = Project3D.DesignSections(0).GetNumberOfStages()
        ReDim Preserve WPS(indexNew).IsActive(ns)
        For i = 0 To ns
            WPS(indexNew).IsActive(i) = True
        Next

        ' -1 marks a perimeter that has no position in the pre-dialog layout.
        ReDim Preserve iWallPerOriginal(indexNew)
        iWallPerOriginal(indexNew) = -1
    End Sub

    Private Sub BTNCancel_Click(sender As Object, e As EventArgs) Handles BTNcancel.Click
        Hide()
    End Sub

    ''' <summary>
    ''' Removes the working copy and its original index entry together to keep them aligned. The
    ''' previous entry is selected, or entry 0 when the first was removed; errors such as an empty
    ''' list are ignored.
    ''' </summary>
    Private Sub BTNdelete_Click(sender As Object, e As EventArgs) Handles BTNdelete.Click
        Dim index As Integer

        Try
            index = LST_WP.SelectedIndex

            WPS.RemoveAt(index)
            Array_RemoveItem(iWallPerOriginal, index)

            LST_WP.Items.RemoveAt(index)
            LST_WP.SelectedIndex = Math.Max(index - 1, 0)

        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Appends segments that follow the 3D perimeter chosen in CBX_PER to the selected wall
    ''' perimeter, after the existing segments.
    ''' </summary>
    Private Sub BTN_FromPerimeter_Click(sender As Object, e As EventArgs) Handles BTN_FromPerimeter.Click

        Dim i As Integer, indexSEG As Integer, indexPER As Integer, indexPerNode As Integer, indexM As Integer, indexMA As Integer
        Dim choice As Integer

        Dim CORT As String

        Dim HasVariableNodes As Boolean = False
        Dim lowVAR As Integer

        indexPER = LST_WP.SelectedIndex
        indexSEG = CBX_PER.SelectedIndex

        Try      'Error Trap
            If indexSEG >= 0 Then

                ' lowVAR counts the perimeter's variable nodes; each one needs a fixed copy.
                For i = 0 To Project3D.Perimeters3D(indexSEG).N1.GetUpperBound(0)
                    If Project3D.Perimeters3D(indexSEG).IsVAR(i) = True Then
                        HasVariableNodes = True
                        lowVAR = lowVAR + 1
                    End If
                Next

                If HasVariableNodes = True Then
                    CORT = "Perimeter includes variable nodes" + ControlChars.CrLf
                    CORT = CORT + "In order to proceed fixed equivalent nodes" + ControlChars.CrLf
                    CORT = CORT + "will be generated." + ControlChars.CrLf
                    CORT = CORT + "Would you like to proceed?"

                    choice = MsgBox(CORT, MsgBoxStyle.YesNo, ModMain.MyProgName + ": Warning")
                    If choice <> MsgBoxResult.Yes Then GoTo DILTA
                    ' Copies go at indexM + 1 onward, in perimeter order. Each takes the variable
                    ' node's X, Y and first Z value and is named "NF" plus its index. Cancel on
                    ' the dialog drops them again through the restore in the constructor.
                    indexM = Project3D.NODES.GetUpperBound(0)
                    ReDim Preserve Project3D.NODES(indexM + lowVAR)
                    indexMA = indexM

                    For i = 0 To Project3D.Perimeters3D(indexSEG).N1.GetUpperBound(0)
                        If Project3D.Perimeters3D(indexSEG).IsVAR(i) = True Then
                            indexMA = indexMA + 1
                            Project3D.NODES(indexMA).Name = "NF" + indexMA.ToString()
                            Project3D.NODES(indexMA).X = Project3D.NODES_VAR(Project3D.Perimeters3D(indexSEG).N1(i)).X
                            Project3D.NODES(indexMA).Y = Project3D.NODES_VAR(Project3D.Perimeters3D(indexSEG).N1(i)).Y
                            Project3D.NODES(indexMA).Z = Project3D.NODES_VAR(Project3D.Perimeters3D(indexSEG).N1(i)).Z(0)
                        End If
                    Next
                End If

                Dim indexFirst As Integer, indexLast As Integer, indexNew As Integer

                ' New segments take their L1 and L2 from the segment on the grid's current row.
                indexFirst = DGR.CurrentRow.Index
                If indexFirst < 0 Then indexFirst = 0 'Nothing was selected
                ' indexNew is the first appended segment. For a closed perimeter, indexLast is the
                ' closing one. For example, with 2 existing segments and four nodes (upper bound
                ' 3), segments 2 to 4 follow node pairs and the closing segment is 5.
                indexNew = WPS(indexPER).SEGS.Count
                indexLast = indexNew + Project3D.Perimeters3D(indexSEG).N1.GetUpperBound(0)
                If Project3D.Perimeters3D(indexSEG).IsOpen = True Then indexLast = indexLast - 1

                Dim indexPERn1 As Integer
                indexPERn1 = Project3D.Perimeters3D(indexSEG).N1.GetUpperBound(0)

                ' Restarts the copy counter, so the N1 pass hands out the fixed copies in the
                ' order they were created.
                indexMA = indexM

                ' One segment per consecutive node pair; a closed perimeter gets its closing
                ' segment below. With node upper bound 3, i runs 0 to 2 (three segments).
                For i = 0 To indexPERn1 - 1
                    indexPerNode = indexFirst + i

                    WPS(indexPER).AddNewSegment()
                    indexPerNode = WPS(indexPER).SEGS.Count - 1
                    WPS(indexPER).SEGS(indexPerNode).Name = "WS" + indexPerNode.ToString()
                    WPS(indexPER).SEGS(indexPerNode).ToeType = 0
                    WPS(indexPER).SEGS(indexPerNode).L1 = WPS(indexPER).SEGS(indexFirst).L1
                    WPS(indexPER).SEGS(indexPerNode).L2 = WPS(indexPER).SEGS(indexFirst).L2

                    If Project3D.Perimeters3D(indexSEG).IsVAR(i) = False Then
                        WPS(indexPER).SEGS(indexPerNode).N1 = Project3D.Perimeters3D(indexSEG).N1(i)
                    Else
                        indexMA = indexMA + 1
                        WPS(indexPER).SEGS(indexPerNode).N1 = indexMA
                    End If
                Next


                ' The N2 pass starts at node 1, so it skips the copy made for a variable node 0 and
                ' gives each variable node the copy the N1 pass gave it.
                indexMA = indexM
                If Project3D.Perimeters3D(indexSEG).IsVAR(0) = True Then indexMA = indexM + 1
                For i = 1 To Project3D.Perimeters3D(indexSEG).N1.GetUpperBound(0)
                    indexPerNode = indexNew + i - 1

                    If Project3D.Perimeters3D(indexSEG).IsVAR(i) = False Then
                        WPS(indexPER).SEGS(indexPerNode).N2 = Project3D.Perimeters3D(indexSEG).N1(i)
                    Else
                        indexMA = indexMA + 1
                        WPS(indexPER).SEGS(indexPerNode).N2 = indexMA
                    End If
                Next

                ' The closing segment runs from the last segment's end back to the first new
                ' segment's start, so fixed copies are reused rather than counted again.
                If Project3D.Perimeters3D(indexSEG).IsOpen = False Then

                    WPS(indexPER).AddNewSegment()
                    WPS(indexPER).SEGS(indexLast).Name = "WS" + indexLast.ToString()
                    WPS(indexPER).SEGS(indexLast).ToeType = 0
                    WPS(indexPER).SEGS(indexLast).L1 = WPS(indexPER).SEGS(indexFirst).L1
                    WPS(indexPER).SEGS(indexLast).L2 = WPS(indexPER).SEGS(indexFirst).L2


                    WPS(indexPER).SEGS(indexLast).N2 = WPS(indexPER).SEGS(indexNew).N1
                    WPS(indexPER).SEGS(indexLast).N1 = WPS(indexPER).SEGS(indexLast - 1).N2
                End If


                Update_WPform(WPS(indexPER), Project3D)
            End If

' Declining the warning jumps here, leaving the perimeter and the nodes unchanged.
DILTA:
        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' In perimeter-only mode, GetMyVALS builds the segments from the chosen perimeter, so the
    ''' segment editors and the copy-from-perimeter feature are disabled. The flag and PER_Index are
    ''' stored, with no selection saved as 0.
    ''' </summary>
    Private Sub CHK_UsePerOnly_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CHK_UsePerOnly.CheckedChanged
        Dim index As Integer, i As Integer

        If CHK_UsePerOnly.Checked = True Then
            CBX_PerONLY.Enabled = True
            GroupBox2.Enabled = False
            BTN_FromPerimeter.Enabled = False
            CBX_PER.Enabled = False
        Else
            CBX_PerONLY.Enabled = False
            GroupBox2.Enabled = True
            BTN_FromPerimeter.Enabled = True
            CBX_PER.Enabled = True
        End If


        Try
            index = LST_WP.SelectedIndex
            WPS(index).UsePerimeterOnly = CHK_UsePerOnly.Checked

            i = CBX_PerONLY.SelectedIndex
            If i < 0 Then i = 0
            WPS(index).PER_Index = i

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Stores the perimeter choice when the picker loses focus, again with no selection saved as 0.
    ''' </summary>
    Private Sub CBX_PEROnly_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles CBX_PerONLY.Validated
        Dim index As Integer, i As Integer

        Try

            index = LST_WP.SelectedIndex
            i = CBX_PerONLY.SelectedIndex
            If i < 0 Then i = 0
            WPS(index).PER_Index = i

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Gives the dialog a working copy independent of the project's perimeter. CopyTo receives c as
    ''' Nothing, and the loop then reads c.SEGS, so it relies on CopyTo assigning c.
    ''' </summary>
    Private Function CopyWallPerimeter(ByVal src As MOD_WallPerimeters.WallPerimeter) As MOD_WallPerimeters.WallPerimeter
        ' The perimeter's own copy shares its segments, so each segment is copied too (tags kept).
        Dim c As MOD_WallPerimeters.WallPerimeter = Nothing, nDS As Integer = src.DS_Index + 1
        src.CopyTo(c, True, nDS, Project3D)
        For j As Integer = 0 To c.SEGS.Count - 1
            src.SEGS(j).Copy(c.SEGS(j), True, "", Project3D)
        Next
        Return c
    End Function

    Private Sub InitFormLocale()
        MOD_Localization.InitFormLocale(Me)
    End Sub

    ''' <summary>
    ''' Voice output is switched off while the form is open. VisibleChanged turns it back on when OK
    ''' or Cancel hides the form.
    ''' </summary>
    Sub Form_loading(sender As Object, e As EventArgs) Handles Me.Load
        MOD_DeepSpeech.VoiceOffForForm = True
    End Sub

    Sub Form_VisibleChanged(sender As Object, ByVal e As EventArgs) Handles Me.VisibleChanged
        If Me.Visible = False Then MOD_DeepSpeech.VoiceOffForForm = False
    End Sub

End Class
