''' <summary>
''' A modal dialog for editing the project's 3D perimeters, each an ordered list of fixed or
''' variable node references with one offset per point and an open flag. The numbered constructor
''' clones every project perimeter into a private working list, fills the node choices and shows the
''' form. List selection loads one perimeter into the grid, and the validation handlers write edits
''' back to the working copy. OK replaces the project's list with clones of the copies, reconciles
''' references using the original index arrays and refreshes the model. Cancel only hides the form,
''' so the copies are dropped.
''' </summary>
Public Class FRM_3DPerimeters
    ''' <summary>
    ''' Working copies, one per entry in LST and at the same index, so every handler can use
    ''' LST.SelectedIndex to reach the matching perimeter.
    ''' </summary>
    Private P3D As New List(Of MOD_Perimeters3D.Perimeter3D)
    ''' <summary>
    ''' Item index in Col_N1 of the first "V: " entry, which is one past the separator. With three
    ''' fixed nodes, entries 0 to 2 are fixed, 3 is the separator and nVstart is 4.
    ''' </summary>
    Private nVstart As Integer
    ''' <summary>
    ''' Set to True only by the OK button, so callers can tell OK from Cancel after ShowDialog
    ''' returns.
    ''' </summary>
    Public GetValues As Boolean

    ''' <summary>
    ''' Filled before any edit by Examine3D_PassOriginalIndexes and passed back to Examine3D_Items
    ''' on OK.
    ''' </summary>
    Private iOriginal() As Integer
    Private iOriginalV() As Integer

    ''' <summary>
    ''' Kept parallel to P3D: new perimeters append -1 and deletions remove the same index, so each
    ''' entry stays aligned with its working copy.
    ''' </summary>
    Private iPerOriginal() As Integer
    Private iWallPerOriginal() As Integer
    Private iSurOriginal() As Integer
    Private iWalesOriginal() As Integer

    ''' <summary>
    ''' Builds the controls and hands the form, document and node to AddControlFormToXml. It loads
    ''' no perimeters and does not show the form.
    ''' </summary>
    Public Sub New(ByRef xDoc As Xml.XmlDocument, ByRef node As Xml.XmlElement)
        InitializeComponent()
        InitFormLocale()
        AddControlFormToXml(Me, xDoc, node)
    End Sub

    ''' <summary>
    ''' nP is the list index to select once loaded. ShowDialog blocks here until OK or Cancel hides
    ''' the form.
    ''' </summary>
    Public Sub New(nP As Integer)
        InitializeComponent()
        InitFormLocale()
        Dim nC, n, nu, nv As Integer

        Try
            ' If Perimeters3D is Nothing, Count throws and n becomes -1, which disables the list,
            ' group and delete button.
            n = (Project3D.Perimeters3D.Count - 1)
        Catch ex As Exception
            n = -1
        End Try

        Try
            ' Col_N1 must hold every node name before rows are filled, because grid values are
            ' matched against these combo items.
            Update_NodeLists(Project3D.NODES, Project3D.NODES_VAR)
        Catch ex As Exception
        End Try

        Project3D.Examine3D_PassOriginalIndexes(iOriginal, iOriginalV, iPerOriginal, iSurOriginal, iWallPerOriginal, iWalesOriginal)

        If n >= 0 Then

            For nC = 0 To n
                ' Cloning keeps all edits off the project until OK copies them back.
                P3D.Add(Project3D.Perimeters3D(nC).Clone)
            Next
            LST.Enabled = True
            GRB_1.Enabled = True
            BTNdelete.Enabled = True
        Else
            LST.Enabled = False
            GRB_1.Enabled = False
            BTNdelete.Enabled = False
        End If

        Try
            update_TBlist(P3D)
            ' Selecting raises SelectedIndexChanged, which fills the grid. If nP is out of range,
            ' the exception is swallowed and nothing is selected.
            LST.SelectedIndex = nP
        Catch ex As Exception

        End Try

        Me.ShowDialog()
    End Sub

    ''' <summary>
    ''' Rebuilds the grid with one row per point. Column 0 gets "F: " or "V: " plus the node name,
    ''' so it matches a Col_N1 item, and column 1 gets the offset. A bad node index falls back to
    ''' the first fixed node, and a missing offset falls back to 0. If N1 is Nothing, the grid is
    ''' disabled.
    ''' </summary>
    Private Sub Update_Pform(ByRef WP As MOD_Perimeters3D.Perimeter3D, ByRef P3 As MOD_3D_Project.Project3D_Deep)
        '==================================================================
        Dim n, N1 As Integer
        Dim sName As String

        TXT_Name.Text = WP.Name
        '-------------------------------------------------------
        Try
            N1 = WP.N1.GetUpperBound(0)
            DGR.Rows.Clear()
            CHK_IsOpen.Checked = WP.IsOpen

            For n = 0 To N1
                DGR.Rows.Add()

                If WP.IsVAR(n) = False Then
                    Try
                        DGR.Item(0, n).Value = "F: " & P3.NODES(WP.N1(n)).Name
                    Catch ex As Exception
                        DGR.Item(0, n).Value = "F: " & P3.NODES(0).Name
                    End Try
                Else
                    Try
                        sName = P3.NODES_VAR(WP.N1(n)).Name
                        DGR.Item(0, n).Value = "V: " & sName
                    Catch ex As Exception
                        DGR.Item(0, n).Value = "F: " & P3.NODES(0).Name
                    End Try
                End If

                Try
                    DGR.Item(1, n).Value = WP.OFF(n)
                Catch ex As Exception
                    DGR.Item(1, n).Value = 0
                End Try

            Next
        Catch ex As Exception
            DGR.Enabled = False
        End Try
    End Sub

    ''' <summary>
    ''' Handling DataError stops the grid from raising its default error dialog when a cell value
    ''' matches no combo item.
    ''' </summary>
    Private Sub DGR_ERROR(sender As Object, e As DataGridViewDataErrorEventArgs) Handles DGR.DataError
        Try
        Catch ex As Exception
        End Try
        Exit Sub
    End Sub

    ''' <summary>
    ''' Clears P, or creates it if Nothing (ByRef lets a new list reach the caller), and refills it
    ''' with fresh clones so the caller never shares objects with P3D.
    ''' </summary>
    Private Sub GetMyVALS(ByRef P As List(Of MOD_Perimeters3D.Perimeter3D))
        Dim P1 As MOD_Perimeters3D.Perimeter3D
        '----------------------------------------------------
        If P Is Nothing Then
            P = New List(Of MOD_Perimeters3D.Perimeter3D)
        Else
            P.Clear()
        End If

        For Each P1 In P3D
            P.Add(P1.Clone)
        Next
        Exit Sub
    End Sub

    ''' <summary>
    ''' Lists fixed node names with "F: ", then a separator, then variable names with "V: ".
    ''' DGR_Validated later maps each text back to an index by this same prefix and name.
    ''' </summary>
    Private Sub Update_NodeLists(ByRef NN() As MOD_Draw2DPlan.NODE, ByRef NV() As MOD_Draw2DPlan.NODE_VAR)
        '==================================================================
        Dim n, nu, nLast As Integer
        '-------------------------------------------------------
        Try
            nu = NN.GetUpperBound(0)
            Col_N1.Items.Clear()

            For n = 0 To nu
                Col_N1.Items.Add("F: " & NN(n).Name)
            Next

            nLast = nu
        Catch ex As Exception
            ' With no fixed nodes, nLast is -1, so the separator sits at item 0 and nVstart is 1.
            nLast = -1
        End Try

        Try
            nu = NV.GetUpperBound(0)
            Col_N1.Items.Add("- Variable Nodes -")
            nVstart = nLast + 2

            For n = 0 To nu
                Col_N1.Items.Add("V: " & NV(n).Name)
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Appends names without clearing LST, so it is only run on an empty list.
    ''' </summary>
    Private Sub update_TBlist(ByRef S As List(Of MOD_Perimeters3D.Perimeter3D))
        Dim n As Integer
        '-------------------------------------------------------
        Try
            For n = 0 To S.Count - 1
                LST.Items.Add(S(n).Name)
            Next
            GRB_1.Enabled = True
        Catch ex As Exception
            GRB_1.Enabled = False
        End Try
    End Sub

    Private Sub BTNNew_Click(sender As Object, e As EventArgs) Handles BTNNew.Click
        Dim N As Integer
        Dim P1 As MOD_Perimeters3D.Perimeter3D

        Try
            ' N is the current last index, so after the increment below it is both the new item's
            ' index and its name suffix. With three items, N becomes 3 and the name is
            ' "3D-Perimeter 3".
            N = LST.Items.Count - 1
        Catch ex As Exception

        End Try

        If N < 0 Then N = -1
        N += 1

        P1 = New MOD_Perimeters3D.Perimeter3D

        P1.Name = "3D-Perimeter " & N
        ' A new perimeter starts with two points, both on fixed node 0, with offsets left at 0.
        ReDim P1.N1(1), P1.OFF(1), P1.IsVAR(1)
        P1.N1(0) = 0 : P1.N1(1) = 0
        P1.IsVAR(0) = False : P1.IsVAR(1) = False
        P3D.Add(P1)

        ReDim Preserve iPerOriginal(N)
        iPerOriginal(N) = -1
        ' -------------------------------

        If N >= 0 Then
            LST.Enabled = True
            GRB_1.Enabled = True
            BTNdelete.Enabled = True
        End If

        Try
            LST.Items.Add(P3D(N).Name)
            LST.SelectedIndex = N
        Catch ex As Exception

        End Try
    End Sub

    Private Sub BTNdelete_Click(sender As Object, e As EventArgs) Handles BTNdelete.Click
        Dim N, n1 As Integer
        '-------------------------------------------

        Try
            N = LST.Items.Count - 1
        Catch ex As Exception
            N = -1
        End Try

        ' Nothing is removed if the list is empty or nothing is selected.
        If N < 0 Then Exit Sub
        n1 = LST.SelectedIndex

        If n1 < 0 Then Exit Sub

        ' N = 0 means only one perimeter remains, and that one cannot be deleted.
        If N = 0 Then
            MsgBox("Project perimeter can not be deleted by user.", MsgBoxStyle.OkOnly, MyProgName & ": Message")
            Exit Sub
        End If
        '-----------------------------------------

        If n1 = N Then
            LST.Items.RemoveAt(n1)
            P3D.RemoveAt(n1)
            Array_RemoveItem(iPerOriginal, n1)
            LST.SelectedIndex = N - 1
        Else
            P3D.RemoveAt(n1)
            Array_RemoveItem(iPerOriginal, n1)
            LST.Items.RemoveAt(n1)
            LST.SelectedIndex = N - 1
        End If

    End Sub

    Private Sub TXT_NameVAL(sender As Object, e As EventArgs) Handles TXT_Name.Validated
        Dim n As Integer
        Dim sN As String
        '-------------------------------------------
        ErrorProvider1.SetError(sender, "")

        Try
            n = LST.SelectedIndex

            ' An empty name is stored as a single space.
            If TXT_Name.Text <> "" Then
                sN = TXT_Name.Text
                P3D(n).Name = sN
            Else
                P3D(n).Name = " "
            End If
            LST.Items.Item(n) = P3D(n).Name
        Catch ex As Exception

        End Try
    End Sub

    Private Sub DGR_Validated(sender As Object, e As EventArgs) Handles DGR.Validated
        Dim n, N1, nP, nN, N2 As Integer
        Dim sName, sD As String
        Dim Dbl As Double
        '-----------------------------------------------------------

        Try
            nP = LST.SelectedIndex
            ' Rows.Count - 2 leaves out the grid's last row, so three filled rows give N1 = 2 and
            ' three points. The arrays are redimensioned, so IsVAR starts False.
            N1 = DGR.Rows.Count - 2

            If N1 >= 0 Then
                ReDim P3D(nP).N1(N1), P3D(nP).OFF(N1), P3D(nP).IsVAR(N1)

                For n = 0 To N1
                    sName = DGR(0, n).Value
                    nN = 0
                    ' Each cell text is matched first against fixed names, then variable names. No
                    ' match leaves node 0 with IsVAR False. The separator text maps to variable
                    ' node 0.
                    For N2 = 0 To If(Project3D.NODES Is Nothing, -1, Project3D.NODES.GetUpperBound(0))
                        If sName = "F: " & Project3D.NODES(N2).Name Then
                            nN = N2
                            P3D(nP).IsVAR(n) = False
                            GoTo Col_done
                        End If
                    Next

                    For N2 = 0 To If(Project3D.NODES_VAR Is Nothing, -1, Project3D.NODES_VAR.GetUpperBound(0))
                        If sName = "V: " & Project3D.NODES_VAR(N2).Name Then
                            nN = N2
                            P3D(nP).IsVAR(n) = True
                            GoTo Col_done
                        End If
                    Next

                    If sName = "- Variable Nodes -" Then
                        nN = 0
                        P3D(nP).IsVAR(n) = True
                    End If
Col_done:
                    P3D(nP).N1(n) = nN

                    sD = DGR(1, n).Value

                    Dbl = 0
                    ' If the cell text cannot convert to Double, the offset is stored as 0.
                    Try
                        Dbl = sD

                    Catch ex As Exception
                        Dbl = 0
                    End Try
                    P3D(nP).OFF(n) = Dbl
                Next
            End If


        Catch ex As Exception
        End Try
    End Sub

    Private Sub CHK_IsOpenValidated(sender As Object, e As EventArgs) Handles CHK_IsOpen.Validated
        Dim n As Integer
        Dim sN As String
        '-------------------------------------------
        Try
            n = LST.SelectedIndex
            P3D(n).IsOpen = CHK_IsOpen.Checked
        Catch ex As Exception
        End Try

    End Sub

    Private Sub LST_SelectedIndexChanged(sender As Object, e As EventArgs) Handles LST.SelectedIndexChanged
        Dim nS As Integer
        '--------------------------------------------

        Try
            nS = LST.SelectedIndex
            If nS >= 0 Then
                Update_Pform(P3D(nS), Project3D)
            End If
        Catch ex As Exception
        End Try

        Exit Sub
    End Sub

    ''' <summary>
    ''' The order matters: copies go back first, then Examine3D_Items reconciles the edited lists
    ''' against the original indexes, and only then are nodes, surfaces and the whole model
    ''' refreshed.
    ''' </summary>
    Private Sub BTNOk_Click(sender As Object, e As EventArgs) Handles BTNOk.Click
        GetValues = True

        Try
            GetMyVALS(Project3D.Perimeters3D)
        Catch ex As Exception
        End Try

        Try
            Project3D.Examine3D_Items(Project3D.NODES, Project3D.NODES_VAR,
                                      iOriginal, iOriginalV, iPerOriginal, iWallPerOriginal,
                                      iSurOriginal, iWalesOriginal,
                                      Project3D.Perimeters3D, Project3D.Surfaces3D, Project3D.Struts3D,
                                          Project3D.WallPerimeters, Project3D.WaleSegments, False, False)

        Catch ex As Exception

        End Try

        '-----------------------------------

        Project3D.UpdateNodesInModel()
        Project3D.UpdateSurfacesInModel()
        Project3D.UpdateAllInModel(True)

        Me.Hide()
    End Sub

    Private Sub BTNCancel_Click(sender As Object, e As EventArgs) Handles BTNCancel.Click
        Me.Hide()
    End Sub

    Private Sub BTN_Reverse_Click(sender As Object, e As EventArgs) Handles BTN_Reverse.Click
        Dim nSel, m, n As Integer
        Dim ND1() As Integer
        Dim NDV1() As Boolean
        Dim NDO1() As Double
        '==============================================
        Try
            nSel = LST.SelectedIndex
            m = P3D(nSel).N1.GetUpperBound(0)

            ' The arrays are snapshotted first, because writing back in place would overwrite
            ' values not yet read. With m = 2, new point 0 takes old point 2 and point 1 stays.
            ReDim ND1(m), NDV1(m), NDO1(m)

            For n = 0 To m
                ND1(n) = P3D(nSel).N1(n)
                NDV1(n) = P3D(nSel).IsVAR(n)
                NDO1(n) = P3D(nSel).OFF(n)
            Next
            '-------------------------------------------------
            For n = 0 To m
                P3D(nSel).N1(n) = ND1(m - n)
                P3D(nSel).IsVAR(n) = NDV1(m - n)
                P3D(nSel).OFF(n) = NDO1(m - n)
            Next
            LST.SelectedIndex = nSel
            ' The grid is redrawn explicitly from the reversed arrays.
            Update_Pform(P3D(nSel), Project3D)
        Catch ex As Exception
        End Try

    End Sub

    Private Sub InitFormLocale()
        Call MOD_Localization.InitFormLocale(Me)
    End Sub

    Public Sub Form_loading(sender As Object, e As EventArgs) Handles MyBase.Load
        ' VoiceOffForForm is True while the form is loaded and is reset when the form is hidden.
        VoiceOffForForm = True
        Exit Sub
    End Sub

    Public Sub Form_VisibleChanged(sender As Object, e As EventArgs) Handles MyBase.VisibleChanged
        If Me.Visible = False Then VoiceOffForForm = False
    End Sub

End Class
