' Lets the user edit the report and print options in MyReports through a modal dialog, working on
' a copy until the user commits. The section-index constructor copies every MyReports entry into
' REP, giving each copy its own Sections, graph and printGraph arrays. It then fills the controls
' from REP(0) and blocks in ShowDialog. Control handlers write each change straight into REP(0):
' section order, detail flags, per-graph result sets, titles, print flags, slope detail and nSTEP.
' The selection in LST_Graphs decides which graph entry the result checklist, print checkbox and
' title boxes read and write.
Imports VALRANO.MOD_Reports
Imports System.Xml

''' <summary>
''' Holds a working copy of MyReports in REP. The handlers edit only REP(0), and nothing reaches
''' MyReports until Close (or Print Report) calls GetReportForm. Cancel only closes the form, so
''' edits in REP are dropped.
''' </summary>
Public Class ReportForm
    ' Copies the values in MyReports to REP and then to the form
    ' Copies the form contents to MyReports
    Dim REP() As PrintReport   ' Report and print options
    ''' <summary>
    ''' Index of the current design section, used to bound TXT_R_Space and to name the printed
    ''' report.
    ''' </summary>
    Private nSectionCur As Integer

    ''' <summary>
    ''' Builds the form only to pass it, with xDoc and node, to AddControlFormToXml. REP stays unset
    ''' and the dialog is not shown, so the handlers that index REP are not meant to run on this
    ''' instance.
    ''' </summary>
    Public Sub New(ByRef xDoc As XmlDocument, ByRef node As XmlElement)
        MyBase.New()
        InitializeComponent()
        InitFormLocale()
        Call AddControlFormToXml(Me, xDoc, node)
    End Sub

    ''' <summary>
    ''' Fills REP from MyReports, shows the dialog modally and returns only after it closes.
    ''' Whatever the user committed is in MyReports by then.
    ''' </summary>
    Public Sub New(ByRef nSectionCur1 As Integer)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        InitFormLocale()
        nSectionCur = nSectionCur1

        Dim i, j As Integer
        Dim ua, u, u2, gui, guj, k As Integer
        u = MyReports.GetUpperBound(0)
        ' REP gets one entry per MyReports entry, e.g. an upper bound of 2 gives REP(0) to REP(2).
        ReDim Preserve REP(u)
        For i = 0 To u
            ' REP(i) is the print report that will contain the default values and any changes made by user
            ' Assume the maximum number of stages and sections is always the same for each report
            ua = MyReports(i).Sections.GetUpperBound(0)
            gui = MyReports(i).graph.GetUpperBound(0)
            ReDim Preserve REP(i).Sections(ua)
            ReDim Preserve REP(i).graph(gui)
            ReDim Preserve REP(i).printGraph(gui)
            For j = 0 To gui
                guj = MyReports(i).graph(j).IncludedGR.GetUpperBound(0)
                ReDim Preserve REP(i).graph(j).IncludedGR(guj)
            Next j

            ' Copies every field of the entry. The Clone calls that follow give REP(i) new
            ' Sections, graph and printGraph arrays, so in-place swaps and writes by the handlers
            ' (for example BTN_Up) do not show in MyReports before GetReportForm.
            REP(i) = MyReports(i)
            REP(i).Sections = MyReports(i).Sections.Clone()
            REP(i).graph = MyReports(i).graph.Clone()
            REP(i).printGraph = MyReports(i).printGraph.Clone()

            REP(i).PrintSlopeDetail = MyReports(i).PrintSlopeDetail
        Next i
        ' Only report 0 is shown, and every handler edits index 0.
        UpdateReportForm(0)

        ' In the demo build the lists, section buttons and graph checkboxes are disabled. The text
        ' boxes, radio buttons, BTNNew and BTN_DefaultReport stay enabled.
        If VersionDemo Then
            LST_Graphs.Enabled = False
            LST_PrintSections.Enabled = False
            LST_Sections.Enabled = False
            BTN_ADD.Enabled = False
            BTN_DEL.Enabled = False
            BTN_Down.Enabled = False
            BTN_Up.Enabled = False
            CHK_GraphResults.Enabled = False
            CHK_PrintGraph.Enabled = False
            CHKL_DR.Enabled = False
        End If

        Me.ShowDialog()
        ua = MyReports(0).PrintSlopeDetail

        ' A form shown with ShowDialog is not disposed when it closes, so it is released here once
        ' the dialog has returned.
        Me.Dispose()
    End Sub
    ' Reads report options from MyReports and updates the form
    Private Sub UpdateReportForm(ByVal n As Integer)
        Dim i, k, d As Integer
        Dim a As String

        ' List the sections that will be printed in report
        LST_PrintSections.Items.Clear()
        ' Sections holds indices into LST_Sections. Each index is turned back into its display
        ' text, so LST_PrintSections lines up one-to-one and in the same order with Sections.
        k = REP(n).Sections.GetUpperBound(0)

        For i = 0 To k
            a = LST_Sections.Items.Item(REP(n).Sections(i))
            LST_PrintSections.Items.Add(a)
        Next i

        ' Activates the checkboxes that are active in the current report
        k = REP(n).Detail.GetUpperBound(0)
        ' Detail holds indices of CHKL_DR items to check. Items not listed keep their current
        ' check state.
        For i = 0 To k
            d = REP(n).Detail(i)
            CHKL_DR.SetItemChecked(d, True)
        Next i

        ' List the graphs that will be printed in report
        LST_Graphs.Items.Clear()
        k = REP(n).graph.GetUpperBound(0)
        For i = 0 To k
            a = REP(n).graph(i).Line1
            LST_Graphs.Items.Add(a)
        Next i
        ' Selecting the first graph raises LST_Graphs_SelectedIndexChanged, which loads graph 0.
        ' The explicit call below also covers the case where the index was already 0 and no event
        ' fires.
        LST_Graphs.SelectedIndex = 0

        ' Displays printing option for slope stability forces
        Select Case REP(n).PrintSlopeDetail
            ' PrintSlopeDetail 0 selects all slopes and 1 selects the critical slope. Any other
            ' value leaves both radio buttons as they were.
            Case 0
                RB_PrintSlopeALL.Checked = True
            Case 1
                RB_PrintCriticalSlope.Checked = True
        End Select

        Try
            UpdateGraphList(0, 0)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Loads graph n2 of report n into the controls: all results are unchecked, then each index in
    ''' IncludedGR is checked. For example, IncludedGR {1, 3, 7} leaves items 1, 3 and 7 checked.
    ''' </summary>
    Private Sub UpdateGraphList(ByVal n As Integer, ByVal n2 As Integer)
        Dim i, i1, k As Integer

        For i = 0 To CHK_GraphResults.Items.Count - 1
            CHK_GraphResults.SetItemChecked(i, False)
        Next i
        k = REP(n).graph(n2).IncludedGR.GetUpperBound(0)

        For i = 0 To k
            i1 = REP(n).graph(n2).IncludedGR(i)
            CHK_GraphResults.SetItemChecked(i1, True)
        Next i
        ' Setting the checkbox raises CHK_PrintGraph_CheckedChanged, which writes the same value
        ' back to printGraph at the graph list's selected index.
        CHK_PrintGraph.Checked = REP(n).printGraph(n2)
        Try
            TXT_Line1.Text = REP(n).graph(n2).Line1
        Catch ex As Exception
        End Try
        Try
            TXT_Line2.Text = REP(n).graph(n2).Line2
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Writes every REP entry back to MyReports, resizing MyReports to REP's length. Called from
    ''' BTNok and Button5 before their other work.
    ''' </summary>
    Public Sub GetReportForm()
        ' Gets the options selected in the form and updates MyReports
        Dim i, k, g, p, gp, gi As Integer
        Dim s As Double
        k = REP.GetUpperBound(0)
        ReDim Preserve MyReports(k)
        For i = 0 To k
            g = REP(i).Sections.GetUpperBound(0)
            p = REP(i).graph.GetUpperBound(0)
            gp = REP(i).Detail.GetUpperBound(0)
            ReDim Preserve MyReports(i).Sections(g)
            ReDim Preserve MyReports(i).graph(p)
            ReDim Preserve MyReports(i).printGraph(p)
            ReDim Preserve MyReports(i).Detail(gp)

            ' Detail is copied element by element before the whole-entry assignment below replaces
            ' the fields.
            For k = 0 To gp
                MyReports(i).Detail(k) = REP(i).Detail(k)
            Next k

            For k = 0 To p
                gi = REP(i).graph(k).IncludedGR.GetUpperBound(0)
                ReDim Preserve MyReports(i).graph(k).IncludedGR(gi)
            Next k
            ' After this assignment, MyReports(i) refers to the same arrays as REP(i).
            MyReports(i) = REP(i)
            MyReports(i).nSTEP = REP(i).nSTEP
            Select Case REP(i).PrintSlopeDetail
                Case 0
                    MyReports(i).PrintSlopeDetail = 0
                Case 1
                    MyReports(i).PrintSlopeDetail = 1
            End Select
        Next i

        s = REP(0).PrintSlopeDetail
    End Sub
    ''' <summary>
    ''' Empty or non-numeric text throws. The text is converted to Double before the sign test, so
    ''' "-0.4" fails it. Zero is accepted.
    ''' </summary>
    Private Sub ValidatePositiveNumber(ByVal sender As Object)
        ' Checked before IsNumeric so an empty box gives its own message.
        If sender.Text.Length = 0 Then
            Throw New Exception("This is a required field")
        End If

        Dim input_name As String
        Dim IsNumber As Boolean
        input_name = sender.Text
        IsNumber = IsNumeric(input_name)
        If Not IsNumber Then
            Throw New Exception("Enter a numeric value")
        Else
            Dim temp As Double
            temp = sender.Text
            If temp < 0 Then
                Throw New Exception("Enter a positive value")
            End If
        End If

    End Sub
    ''' <summary>
    ''' An empty box is set to "0" rather than rejected. Any other non-numeric text throws for the
    ''' caller to report.
    ''' </summary>
    Private Sub ValidateNumber(ByVal sender As Object)
        Dim temp As Long
        Dim input_name As String
        Dim IsNumber As Boolean
        If sender.Text.Length = 0 Then
            sender.Text = "0"
        Else
            input_name = sender.Text
            IsNumber = IsNumeric(input_name)
            If Not IsNumber Then
                Throw New Exception("Enter a numeric value")
            End If
        End If


    End Sub
    ''' <summary>
    ''' Runs only after TXT_R_Space_Validating passed, so the text is already a whole number within
    ''' range. It clears the error mark and stores the value as nSTEP of report 0.
    ''' </summary>
    Private Sub TXT_R_Space_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_R_Space.Validated
        ErrorProvider1.SetError(sender, "")
        Dim i, b As Integer
        Dim a As String
        a = sender.text
        b = sender.text
        i = 0
        sender.text = b
        REP(i).nSTEP = b
    End Sub
    ''' <summary>
    ''' Accepts a number from 0 up to Nd of the first staging of the current design section. Int
    ''' drops the fraction, so "3.7" is stored as 3 and shown back as "3". On any failure, e.Cancel
    ''' keeps focus in the box and the message is shown next to it.
    ''' </summary>
    Private Sub TXT_R_Space_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_R_Space.Validating
        Try
            ValidatePositiveNumber(sender)
            Dim a As Integer
            a = Int(sender.text)
            If a > DesignSections(nSectionCur).Staging(0).MyWall.Nd Then
                Throw New Exception("Cannot exceed " & DesignSections(nSectionCur).Staging(0).MyWall.Nd)
            End If
            sender.text = a
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Stores the title in the selected graph's Line1, using a single space for an empty title.
    ''' </summary>
    Private Sub TXT_LINE1_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_Line1.Validated
        ErrorProvider1.SetError(sender, "")
        Dim i, j As Integer
        Dim a, b As String
        a = sender.text
        j = LST_Graphs.SelectedIndex
        b = LST_Graphs.Items(j)
        i = 0
        If a = "" Then a = " "
        REP(i).graph(j).Line1 = a
        Try
            ' Line1 must be stored in REP before Set_1: reselecting in the rebuilt list reloads
            ' the text boxes from REP, which would otherwise bring back the old title.
            Set_1(a)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Rebuilds LST_Graphs from REP(0) so an edited title appears, then restores the previous
    ''' selection. No selection is treated as the first graph.
    ''' </summary>
    Private Sub Set_1(ByVal temps As String)
        Dim tempInd, k, i As Integer
        tempInd = LST_Graphs.SelectedIndex
        If tempInd < 0 Then tempInd = 0
        ' Clearing drops the selection, and setting SelectedIndex afterwards raises
        ' LST_Graphs_SelectedIndexChanged, which reloads the graph controls.
        LST_Graphs.Items.Clear()
        k = REP(0).graph.GetUpperBound(0)

        For i = 0 To k
            LST_Graphs.Items.Add(REP(0).graph(i).Line1)
        Next i
        LST_Graphs.SelectedIndex = tempInd
    End Sub
    ''' <summary>
    ''' An empty title is replaced by a single space before TXT_LINE1_Validated stores it.
    ''' </summary>
    Private Sub TXT_LINE1_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_Line1.Validating
        Try
            If sender.text = "" Then
                sender.text = " "
            End If
            Dim a As String = sender.text
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Line2 is not shown in LST_Graphs, so unlike Line1 no list rebuild follows.
    ''' </summary>
    Private Sub TXT_LINE2_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_Line2.Validated
        ErrorProvider1.SetError(sender, "")
        Dim i, j As Integer
        Dim a As String
        a = sender.text
        j = LST_Graphs.SelectedIndex
        i = 0
        If a = "" Then a = " "
        REP(i).graph(j).Line2 = a
    End Sub
    ''' <summary>
    ''' An empty second line becomes a single space, matching the Line1 handling.
    ''' </summary>
    Private Sub TXT_LINE2_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_Line2.Validating
        Try
            If sender.text = "" Then
                sender.text = " "
            End If
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Commits REP to MyReports before closing.
    ''' </summary>
    Private Sub BTNok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTNok.Click
        GetReportForm()
        Me.Close()
    End Sub
    ''' <summary>
    ''' Closes without GetReportForm, so MyReports keeps its values from before the dialog.
    ''' </summary>
    Private Sub BTNcancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTNcancel.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' Print Report commits the edits as Close does, then writes the report that they select for
    ''' the current design section (HTML in the calculation folder) and shows it.
    ''' </summary>
    Private Sub Button5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5.Click
        GetReportForm()
        ' Built from MyReports(0), which GetReportForm has just overwritten with REP(0).
        Dim Report As MOD_XmlResults.MyXML_Result = BuildReport(MyReports(0), nSectionCur, Project3D)
        Dim F As New FRM_XMLcalcReview(0, Report, XMLcalcDirectory(), ReportFileName(Project3D.DesignSections(nSectionCur)))
    End Sub

    ''' <summary>
    ''' Loads the newly selected graph of report 0 into the result checklist, print checkbox and
    ''' title boxes.
    ''' </summary>
    Private Sub LST_Graphs_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LST_Graphs.SelectedIndexChanged
        Dim n1, n2 As Integer

        n1 = 0
        n2 = LST_Graphs.SelectedIndex
        UpdateGraphList(n1, n2)
    End Sub
    ''' <summary>
    ''' Appends the LST_Sections index to Sections and its text to LST_PrintSections, keeping both
    ''' in step. The same section may be added more than once. For example, Sections {2, 0} with
    ''' item 5 selected becomes {2, 0, 5}.
    ''' </summary>
    Private Sub BTN_ADD_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_ADD.Click
        Dim i As Integer
        Dim a As String
        i = LST_Sections.SelectedIndex
        If i < 0 Then Exit Sub
        a = LST_Sections.SelectedItem
        Dim ua As Integer = REP(0).Sections.GetUpperBound(0)
        ua = ua + 1
        ReDim Preserve REP(0).Sections(ua)
        REP(0).Sections(ua) = i

        LST_PrintSections.Items.Add(a)
    End Sub

    ''' <summary>
    ''' Removes the selected entry only while more than one section is listed, so at least one
    ''' always stays.
    ''' </summary>
    Private Sub BTN_DEL_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_DEL.Click
        Dim i As Integer
        Dim temp_ind, nmax As Integer

        temp_ind = LST_PrintSections.SelectedIndex

        nmax = REP(0).Sections.GetUpperBound(0)
        If nmax > 0 Then
            Try
                ' With no selection, RemoveAt(-1) throws and the Catch leaves Sections unchanged.
                LST_PrintSections.Items.RemoveAt(temp_ind)
                If temp_ind < nmax Then
                    For i = temp_ind To nmax - 1
                        ' Later entries shift down one place before the array shrinks. For
                        ' example, {4, 1, 6} with index 0 removed becomes {1, 6, 6} and then {1,
                        ' 6}.
                        REP(0).Sections(i) = REP(0).Sections(i + 1)
                    Next i
                Else

                End If
                ReDim Preserve REP(0).Sections(nmax - 1)

            Catch ex As Exception
            End Try

            Try
                ' The selection moves to the entry above. After deleting index 0 it becomes -1,
                ' meaning no selection.
                LST_PrintSections.SelectedIndex = temp_ind - 1
            Catch ex As Exception
            End Try

        End If
    End Sub
    Private Sub BTN_Up_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_Up.Click
        Dim a As String
        Dim taux, tind As Integer

        tind = LST_PrintSections.SelectedIndex

        ' The first entry, or no selection, cannot move up.
        If tind > 0 Then
            a = LST_PrintSections.Items(tind - 1)
            LST_PrintSections.Items(tind - 1) = LST_PrintSections.Items(tind)
            LST_PrintSections.Items(tind) = a

            ' Sections is swapped the same way as the list items, so the two stay aligned.
            taux = REP(0).Sections(tind - 1)
            REP(0).Sections(tind - 1) = REP(0).Sections(tind)
            REP(0).Sections(tind) = taux
            LST_PrintSections.SelectedIndex = tind - 1
        End If

    End Sub

    Private Sub BTN_Down_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_Down.Click
        Dim a As String
        Dim i, j, nmax, taux, tind As Integer

        tind = LST_PrintSections.SelectedIndex
        nmax = REP(0).Sections.GetUpperBound(0)

        ' With no selection tind is -1 and nothing is moved. The same swap as BTN_Up keeps the list
        ' and Sections aligned.
        If tind >= 0 AndAlso tind < nmax Then
            a = LST_PrintSections.Items(tind + 1)
            LST_PrintSections.Items(tind + 1) = LST_PrintSections.Items(tind)
            LST_PrintSections.Items(tind) = a

            taux = REP(0).Sections(tind + 1)
            REP(0).Sections(tind + 1) = REP(0).Sections(tind)
            REP(0).Sections(tind) = taux
            LST_PrintSections.SelectedIndex = tind + 1
        End If
    End Sub

    ''' <summary>
    ''' Appends a graph to report 0 with result 0 included, printing on, and a title from its index.
    ''' With graphs 0 to 2 existing, N is 3 and the title is "New graph 3".
    ''' </summary>
    Private Sub BTNNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTNNew.Click
        Dim i, j As Integer

        Dim N As Integer = REP(0).graph.GetUpperBound(0)
        N = N + 1
        i = 0
        ReDim Preserve REP(i).graph(N)
        ReDim Preserve REP(i).printGraph(N)
        ReDim Preserve REP(i).graph(N).IncludedGR(0)
        REP(i).graph(N).IncludedGR(0) = 0
        REP(i).printGraph(N) = True
        REP(i).graph(N).Line1 = "New graph " & N
        REP(i).graph(N).Line2 = " "
        LST_Graphs.Items.Add(REP(i).graph(N).Line1)

        ' Selecting the new entry raises LST_Graphs_SelectedIndexChanged, which loads the graph.
        ' The following call then loads it again.
        LST_Graphs.SelectedIndex = N
        UpdateGraphList(i, N)
    End Sub

    Private Sub CHK_GraphResults_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CHK_GraphResults.SelectedIndexChanged
        Dim i, j, k, n, j1, k1, nd, nd1, ti, tg, ntg As Integer
        Dim a As String
        k = CHK_GraphResults.SelectedIndex
        ' Items 0 to 3 and item 7 may be checked together. Checking any other item leaves it
        ' checked alone. For example, with 10 items, checking 2 unchecks 4, 5, 6, 8 and 9, while
        ' checking 5 unchecks every item except 5.
        If CHK_GraphResults.GetItemChecked(k) = True Then
            If k <= 3 Or k = 7 Then
                nd = CHK_GraphResults.Items.Count - 1
                For j = 4 To nd
                    If j <> 7 Then CHK_GraphResults.SetItemChecked(j, False)
                Next j
            Else
                If CHK_GraphResults.GetItemChecked(k) = True Then
                    nd = k - 1
                    For j = 0 To nd
                        CHK_GraphResults.SetItemChecked(j, False)
                    Next j
                    If k < CHK_GraphResults.Items.Count - 1 Then
                        nd = k + 1
                        nd1 = CHK_GraphResults.Items.Count - 1
                        For j = nd To nd1
                            CHK_GraphResults.SetItemChecked(j, False)
                        Next j
                    End If
                    CHK_GraphResults.SetItemChecked(7, False)
                End If
            End If
        End If
        j = 0
        k = LST_Graphs.SelectedIndex

        ' ntg becomes the upper bound for the checked items, i.e. their count minus one.
        ntg = -1
        For i = 0 To CHK_GraphResults.Items.Count - 1
            If CHK_GraphResults.GetItemChecked(i) = True Then ntg = ntg + 1
        Next i
        ' With nothing checked, IncludedGR keeps its previous contents.
        If ntg >= 0 Then
            ReDim Preserve REP(j).graph(k).IncludedGR(ntg)
            ti = -1
            For i = 0 To CHK_GraphResults.Items.Count - 1
                If CHK_GraphResults.GetItemChecked(i) = True Then
                    ti = ti + 1
                    ReDim Preserve REP(j).graph(k).IncludedGR(ti)
                    ' IncludedGR is rebuilt as the ascending list of checked item indices for the
                    ' selected graph.
                    REP(j).graph(k).IncludedGR(ti) = i
                End If
            Next i
        End If
    End Sub
    ''' <summary>
    ''' Applies the same exclusivity rules and IncludedGR rebuild as
    ''' CHK_GraphResults_SelectedIndexChanged, here on mouse release.
    ''' </summary>
    Private Sub CHK_GraphResults_DOUBLECLICK(sender As Object, e As MouseEventArgs) Handles CHK_GraphResults.MouseUp
        Dim i, j, k, n, j1, k1, nd, nd1, ti, tg, ntg As Integer
        Dim a As String
        k = CHK_GraphResults.SelectedIndex
        If CHK_GraphResults.GetItemChecked(k) = True Then
            If k <= 3 Or k = 7 Then
                nd = CHK_GraphResults.Items.Count - 1
                For j = 4 To nd
                    If j <> 7 Then CHK_GraphResults.SetItemChecked(j, False)
                Next j
            Else
                If CHK_GraphResults.GetItemChecked(k) = True Then
                    nd = k - 1
                    For j = 0 To nd
                        CHK_GraphResults.SetItemChecked(j, False)
                    Next j
                    If k < CHK_GraphResults.Items.Count - 1 Then
                        nd = k + 1
                        nd1 = CHK_GraphResults.Items.Count - 1
                        For j = nd To nd1
                            CHK_GraphResults.SetItemChecked(j, False)
                        Next j
                    End If
                    CHK_GraphResults.SetItemChecked(7, False)
                End If
            End If
        End If
        j = 0
        k = LST_Graphs.SelectedIndex

        ntg = -1
        For i = 0 To CHK_GraphResults.Items.Count - 1
            If CHK_GraphResults.GetItemChecked(i) = True Then ntg = ntg + 1
        Next i
        If ntg >= 0 Then
            ReDim Preserve REP(j).graph(k).IncludedGR(ntg)
            ti = -1
            For i = 0 To CHK_GraphResults.Items.Count - 1
                If CHK_GraphResults.GetItemChecked(i) = True Then
                    ti = ti + 1
                    ReDim Preserve REP(j).graph(k).IncludedGR(ti)
                    REP(j).graph(k).IncludedGR(ti) = i
                End If
            Next i
        End If
    End Sub
    ''' <summary>
    ''' Rebuilds Detail of report 0 as the ascending list of checked CHKL_DR indices. With none
    ''' checked, k stays -1 and Detail becomes an empty array.
    ''' </summary>
    Private Sub CHKL_DR_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CHKL_DR.SelectedIndexChanged
        Dim i, j, k As Integer
        j = 0
        k = -1

        For i = 0 To CHKL_DR.Items.Count - 1
            If CHKL_DR.GetItemChecked(i) = True Then k = k + 1
        Next i

        ReDim Preserve REP(j).Detail(k)
        k = -1

        For i = 0 To CHKL_DR.Items.Count - 1
            If CHKL_DR.GetItemChecked(i) = True Then
                k = k + 1
                REP(j).Detail(k) = i
            End If
        Next i
    End Sub
    ''' <summary>
    ''' Stores the checkbox state for the graph selected in LST_Graphs.
    ''' </summary>
    Private Sub CHK_PrintGraph_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CHK_PrintGraph.CheckedChanged
        Dim j1, j As Integer
        j1 = 0
        j = LST_Graphs.SelectedIndex
        If CHK_PrintGraph.Checked Then
            REP(j1).printGraph(j) = True
        Else
            REP(j1).printGraph(j) = False
        End If
    End Sub
    ''' <summary>
    ''' Passes REP to SetDefaultPrintReports, then redisplays report 0. Any exception is dropped,
    ''' leaving the form as it was.
    ''' </summary>
    Private Sub BTN_DefaultReport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_DefaultReport.Click
        Try
            SetDefaultPrintReports(REP)
            UpdateReportForm(0)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Both radio buttons raise CheckedChanged when the choice switches. Only the one that is now
    ''' checked writes PrintSlopeDetail.
    ''' </summary>
    Private Sub RB_PrintSlopeALL_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RB_PrintSlopeALL.CheckedChanged
        Dim jr As Integer
        jr = 0
        Try
            If RB_PrintSlopeALL.Checked = True Then REP(jr).PrintSlopeDetail = 0
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Mirrors RB_PrintSlopeALL_CheckedChanged with value 1.
    ''' </summary>
    Private Sub RB_PrintCriticalSlope_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RB_PrintCriticalSlope.CheckedChanged
        Dim jr As Integer
        jr = 0
        Try
            If RB_PrintCriticalSlope.Checked = True Then REP(jr).PrintSlopeDetail = 1
        Catch ex As Exception
        End Try
    End Sub
    Private Sub InitFormLocale()
        ' Qualified with VALRANO so the call reaches the module procedure rather than this method.
        VALRANO.InitFormLocale(Me)
    End Sub
End Class
