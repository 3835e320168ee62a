''' <summary>
''' Edits the surcharges of one design section, one grid row per surcharge, showing for the chosen
''' stage its flags, two end points and two load pairs across 11 columns. The second constructor
''' sets the section index, adds unit suffixes to the column headers, fills the stage list and opens
''' the form modally; choosing a stage refills the grid through UpdateDGR. Each validated cell is
''' written back into the Surcharges list, where the on-wall and surface flags are kept exclusive
''' and a rejected value is restored from the stored one. The add buttons append a surcharge with
''' defaults for every stage. OK recomputes wall indexes and surface geometry, refreshes bitmaps and
''' links, then hides and disposes the form. Every handler reads the shared field nSectionCur, so it
''' must be set before the form is used.
''' </summary>
Public Class FRM_Surcharges_Man


    ''' <summary>
    ''' Index into Project3D.DesignSections that every handler reads. Only the second constructor
    ''' sets it, so after the first constructor it keeps its default of 0.
    ''' </summary>
    Dim nSectionCur As Integer

    ''' <summary>
    ''' Builds and localizes the form, then passes it with xDoc and node to AddControlFormToXml. It
    ''' neither sets nSectionCur nor shows the form.
    ''' </summary>
    Public Sub New(ByRef xDoc As System.Xml.XmlDocument, ByRef node As System.Xml.XmlElement)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        InitFormLocale()

        ' Add any initialization after the InitializeComponent() call.
        AddControlFormToXml(Me, xDoc, node)

    End Sub

    ''' <summary>
    ''' n is the stage to preselect and nSectionCur1 the starting section index. The constructor
    ''' returns only after the dialog has been closed.
    ''' </summary>
    Public Sub New(n As Integer, ByRef nSectionCur1 As Integer)
        ' SubSection as Strip must Have TYPE = 0.
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        InitFormLocale()
        ' Add any initialization after the InitializeComponent() call.
        With Project3D
            nSectionCur = nSectionCur1
            ' The index passed in is replaced by the result of GetMyDSparent, and every later
            ' access to the section uses that result.
            nSectionCur = GetMyDSparent(Project3D.DesignSections, nSectionCur)
            ' Must run only once per form instance, because DGR_Units appends a suffix to the
            ' existing header text rather than replacing it.
            DGR_Units(Project3D.DesignSections(nSectionCur).ProjectInfo.UnitSystem)
            ' Setting the selected index inside UpdateStageList raises SelectedIndexChanged, which
            ' is what first fills the grid.
            UpdateStageList(n)
            ' Because ShowDialog is called inside the constructor, the code that calls New waits
            ' here until OK hides the form.
            ShowDialog()
        End With
    End Sub

    ''' <summary>
    ''' Adds n + 1 entries, "Stage 0" to "Stage n", where n is GetNumberOfStages. For example, 3
    ''' gives four entries. A list index is used directly as the stage index nS everywhere else.
    ''' </summary>
    Private Sub UpdateStageList(n1 As Integer)
        Dim n, i As Integer
        n = Project3D.DesignSections(nSectionCur).GetNumberOfStages
        For i = 0 To n
            LST_ST.Items.Add("Stage " & CStr(i))
        Next i
        ' An out-of-range n1 throws, and the exception is swallowed. The list then has no
        ' selection, so the grid stays empty until the user picks a stage.
        Try
            LST_ST.SelectedIndex = n1
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Rows are written in list order, so row i always stands for Surcharges(i); CellValidated and
    ''' both delete paths rely on this. Flags and X values are shared by all stages, while IsActive,
    ''' Z, qX and qZ are read at stage nS. Any exception leaves the grid partly filled without a
    ''' message.
    ''' </summary>
    Private Sub UpdateDGR(ByRef S As List(Of Surcharge), ByRef DT As DataGridView, nS As Integer)

        Try
            ' Clearing first stops a change of stage from piling new rows under the old ones.
            DT.Rows.Clear()
            Dim n As Integer
            n = S.Count - 1
            ' An empty surcharge list leaves the grid with no rows.
            If n < 0 Then Exit Sub

            ' Adds all rows in one call. For example, 3 surcharges give n = 2 and three rows,
            ' indexed 0 to 2.
            DT.Rows.Add(n + 1)

            Dim i As Integer
            For i = 0 To n
                DT.Item(0, i).Value = S(i).IsActive(nS)
                DT.Item(1, i).Value = S(i).IsOnWall
                DT.Item(2, i).Value = S(i).IsSurface
                DT.Item(3, i).Value = S(i).X(0)
                DT.Item(4, i).Value = S(i).Z(0, nS)
                DT.Item(5, i).Value = S(i).X(1)
                DT.Item(6, i).Value = S(i).Z(1, nS)
                DT.Item(7, i).Value = S(i).qX(0, nS)
                DT.Item(8, i).Value = S(i).qZ(0, nS)
                DT.Item(9, i).Value = S(i).qX(1, nS)
                DT.Item(10, i).Value = S(i).qZ(1, nS)
            Next i

        Catch ex As Exception


        End Try

    End Sub

    ''' <summary>
    ''' A negative index means nothing is selected, and the grid is then left as it is.
    ''' </summary>
    Private Sub LST_ST_SelectedIndexChanged(sender As Object, e As EventArgs) Handles LST_ST.SelectedIndexChanged
        Dim nS As Integer
        nS = LST_ST.SelectedIndex
        If nS >= 0 Then
            Try
                UpdateDGR(Project3D.DesignSections(nSectionCur).Surcharges, DGR, nS)
            Catch ex As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' With a DataError handler present, even an empty one, DataGridView does not show its default
    ''' error dialog. Bad input is left for CellValidated to replace.
    ''' </summary>
    Private Sub DGR_DataError(sender As Object, e As Windows.Forms.DataGridViewDataErrorEventArgs) Handles DGR.DataError

    End Sub

    ''' <summary>
    ''' myU 1 adds " (ft)" and " (ksf)", and myU 2 adds " (m)" and " (kPa)". Any other value appends
    ''' a single space. Columns 3 to 6 hold coordinates and columns 7 to 10 hold load magnitudes.
    ''' </summary>
    Private Sub DGR_Units(myU As Integer)

        Dim strq, strZ As String
        strq = " "
        strZ = " "
        Select Case myU
            Case 1
                strq = " (ksf)"
                strZ = " (ft)"
            Case 2
                strq = " (kPa)"
                strZ = " (m)"
        End Select

        With DGR
            .Columns(3).HeaderText = .Columns(3).HeaderText & strZ
            .Columns(4).HeaderText = .Columns(4).HeaderText & strZ
            .Columns(5).HeaderText = .Columns(5).HeaderText & strZ
            .Columns(6).HeaderText = .Columns(6).HeaderText & strZ
            .Columns(7).HeaderText = .Columns(7).HeaderText & strq
            .Columns(8).HeaderText = .Columns(8).HeaderText & strq
            .Columns(9).HeaderText = .Columns(9).HeaderText & strq
            .Columns(10).HeaderText = .Columns(10).HeaderText & strq
        End With

    End Sub

    ''' <summary>
    ''' Reads the edited cell through CurrentCell rather than e and writes its value into the
    ''' surcharge at the same row index for the selected stage nS. Each coordinate and load column
    ''' has its own Try, and its Catch puts the stored value back into the cell, so any rejected
    ''' input ends as a reverted cell.
    ''' </summary>
    Private Sub DGR_CellValidated(sender As Object, e As DataGridViewCellEventArgs) Handles DGR.CellValidated


        Dim nC, nR, nC_Max, nS As Integer
        nC = DGR.CurrentCell.ColumnIndex
        nR = DGR.CurrentCell.RowIndex
        nC_Max = DGR.Rows.Count - 1
        nS = LST_ST.SelectedIndex
        Try
            Dim m, nUB, [iS] As Integer
            Dim str1, strY As String
            strY = CStr(DGR.Item(nC, nR).Value)
            Select Case nC

                Case 0
                    ' Only the selected stage is switched on or off. Other stages keep their own
                    ' flag.
                    ' The tick as edited (under Mono it reaches Value only after this event, as True/False).
                    Project3D.DesignSections(nSectionCur).Surcharges(nR).IsActive(nS) = CBool(DGR.Item(nC, nR).EditedFormattedValue)
                ' Column 1 is the on-wall flag. Checking it on a surface surcharge clears
                ' IsSurface and resets the row to a vertical line on the wall for every stage:
                ' both X at wall X, Z from Top down to Top - L, qX = 1 and qZ = 0. Checking it on
                ' any other surcharge changes nothing else, and unchecking only stores 0.
                Case 1
                    ' EditedFormattedValue gives the tick as it is being edited, which may not
                    ' have reached Value yet. m is 1 or 0.
                    m = If(CBool(DGR.Item(nC, nR).EditedFormattedValue), 1, 0)
                    Select Case m
                        Case 0   'userChecked1.userCheckState  False = Unchecked
                        Case 1   ' userChecked.userCheckState = True = Checked
                            If (Project3D.DesignSections(nSectionCur).Surcharges(nR).IsSurface = True) Then
                                Project3D.DesignSections(nSectionCur).Surcharges(nR).IsSurface = False
                                ' The grid cells are set to the same reset values written to the
                                ' model below, so the row shows what is stored.
                                DGR.Item(2, nR).Value = 0
                                DGR.Item(3, nR).Value = Project3D.DesignSections(nSectionCur).Staging(0).MyWall.X
                                DGR.Item(5, nR).Value = Project3D.DesignSections(nSectionCur).Staging(0).MyWall.X
                                DGR.Item(4, nR).Value = Project3D.DesignSections(nSectionCur).Staging(0).MyWall.Top
                                ' For example, with Top = 10 and L = 6 the lower end is at 4.
                                DGR.Item(6, nR).Value = Project3D.DesignSections(nSectionCur).Staging(0).MyWall.Top - Project3D.DesignSections(nSectionCur).Staging(0).MyWall.L
                                DGR.Item(7, nR).Value = 1
                                DGR.Item(9, nR).Value = 1
                                DGR.Item(8, nR).Value = 0
                                DGR.Item(10, nR).Value = 0
                                Project3D.DesignSections(nSectionCur).Surcharges(nR).X(0) = Project3D.DesignSections(nSectionCur).Staging(0).MyWall.X
                                Project3D.DesignSections(nSectionCur).Surcharges(nR).X(1) = Project3D.DesignSections(nSectionCur).Staging(0).MyWall.X

                                ' The loop bound comes from the first surcharge's IsActive array,
                                ' so this relies on every surcharge having stage arrays of the
                                ' same length.
                                nUB = Project3D.DesignSections(nSectionCur).Surcharges(0).IsActive.GetUpperBound(0)
                                For [iS] = 0 To nUB
                                    Project3D.DesignSections(nSectionCur).Surcharges(nR).Z(0, [iS]) = Project3D.DesignSections(nSectionCur).Staging(0).MyWall.Top
                                    Project3D.DesignSections(nSectionCur).Surcharges(nR).Z(1, [iS]) = Project3D.DesignSections(nSectionCur).Staging(0).MyWall.Top - Project3D.DesignSections(nSectionCur).Staging(0).MyWall.L
                                    Project3D.DesignSections(nSectionCur).Surcharges(nR).qZ(0, [iS]) = 0
                                    Project3D.DesignSections(nSectionCur).Surcharges(nR).qZ(1, [iS]) = 0
                                    Project3D.DesignSections(nSectionCur).Surcharges(nR).qX(0, [iS]) = 1
                                    Project3D.DesignSections(nSectionCur).Surcharges(nR).qX(1, [iS]) = 1

                                Next [iS]
                            End If

                    End Select
                    ' m is converted to Boolean, so 1 stores True and 0 stores False.
                    Project3D.DesignSections(nSectionCur).Surcharges(nR).IsOnWall = m
                ' Column 2 is the surface flag. Checking it on an on-wall surcharge clears
                ' IsOnWall and makes the row span from MyInfo.Left to wall X. For every stage,
                ' both Z values come from Y_Surface at those two X positions, with qX = 0 and qZ =
                ' 1. Columns 3 to 10 are then refreshed from the model for stage nS.
                Case 2
                    m = If(CBool(DGR.Item(nC, nR).EditedFormattedValue), 1, 0)
                    Select Case m
                        Case 0   'userChecked1.userCheckState  False = Unchecked
                        Case 1   ' userChecked.userCheckState = True = Checked
                            If (Project3D.DesignSections(nSectionCur).Surcharges(nR).IsOnWall = True) Then
                                Project3D.DesignSections(nSectionCur).Surcharges(nR).IsOnWall = False
                                DGR.Item(1, nR).Value = 0
                                Project3D.DesignSections(nSectionCur).Surcharges(nR).X(0) = Project3D.DesignSections(nSectionCur).MyInfo.Left
                                Project3D.DesignSections(nSectionCur).Surcharges(nR).X(1) = Project3D.DesignSections(nSectionCur).Staging(0).MyWall.X
                                nUB = Project3D.DesignSections(nSectionCur).Surcharges(nR).IsActive.GetUpperBound(0)
                                For [iS] = 0 To nUB
                                    ' Each stage gets its own ground level from Y_Surface at the
                                    ' left end X, using that stage's entry in Stages.
                                    Project3D.DesignSections(nSectionCur).Surcharges(nR).Z(0, [iS]) = Y_Surface([iS], Project3D.DesignSections(nSectionCur).MyInfo.Left, Project3D.DesignSections(nSectionCur).Stages([iS]), Project3D.DesignSections(nSectionCur).Staging(0).MyWall, Project3D, False)
                                    Project3D.DesignSections(nSectionCur).Surcharges(nR).Z(1, [iS]) = Y_Surface([iS], Project3D.DesignSections(nSectionCur).Staging(0).MyWall.X, Project3D.DesignSections(nSectionCur).Stages([iS]), Project3D.DesignSections(nSectionCur).Staging(0).MyWall, Project3D, False)
                                    Project3D.DesignSections(nSectionCur).Surcharges(nR).qX(0, [iS]) = 0
                                    Project3D.DesignSections(nSectionCur).Surcharges(nR).qZ(0, [iS]) = 1
                                    Project3D.DesignSections(nSectionCur).Surcharges(nR).qX(1, [iS]) = 0
                                    Project3D.DesignSections(nSectionCur).Surcharges(nR).qZ(1, [iS]) = 1
                                Next [iS]
                                DGR.Item(3, nR).Value = Project3D.DesignSections(nSectionCur).Surcharges(nR).X(0)
                                DGR.Item(4, nR).Value = Project3D.DesignSections(nSectionCur).Surcharges(nR).Z(0, nS)
                                DGR.Item(5, nR).Value = Project3D.DesignSections(nSectionCur).Surcharges(nR).X(1)
                                DGR.Item(6, nR).Value = Project3D.DesignSections(nSectionCur).Surcharges(nR).Z(1, nS)
                                DGR.Item(7, nR).Value = Project3D.DesignSections(nSectionCur).Surcharges(nR).qX(0, nS)
                                DGR.Item(8, nR).Value = Project3D.DesignSections(nSectionCur).Surcharges(nR).qZ(0, nS)
                                DGR.Item(9, nR).Value = Project3D.DesignSections(nSectionCur).Surcharges(nR).qX(1, nS)
                                DGR.Item(10, nR).Value = Project3D.DesignSections(nSectionCur).Surcharges(nR).qZ(1, nS)
                            End If

                    End Select

                    ' Stored for either state of the tick, whether or not the on-wall branch ran.
                    Project3D.DesignSections(nSectionCur).Surcharges(nR).IsSurface = m

                ' Column 3 is X(0). A surface surcharge may not get X(0) equal to X(1), and an
                ' on-wall surcharge is forced back to wall X. Otherwise a value strictly inside
                ' the wall's thickness is rejected. A move across the wall flips IsAtLeft and
                ' moves X(1) so the span stays on one side.
                Case 3
                    Try
                        ' Check if a Surface Surcharge remains a vertical line
                        Dim varX As Double
                        ' A value that cannot be converted to Double throws here, and the Catch
                        ' restores the old X(0).
                        varX = DGR.Item(3, nR).Value
                        If (varX = Project3D.DesignSections(nSectionCur).Surcharges(nR).X(1)) Then
                            If Project3D.DesignSections(nSectionCur).Surcharges(nR).IsSurface = True Then
                                Throw New System.Exception()
                            End If
                        End If
                        If Project3D.DesignSections(nSectionCur).Surcharges(nR).IsOnWall = True Then
                            varX = Project3D.DesignSections(nSectionCur).Staging(0).MyWall.X
                        Else
                            ' For example, with wall X = 5 and W = 1, an input of 5.5 is rejected,
                            ' while 5 and 6 are accepted because the test uses strict
                            ' inequalities.
                            If (varX > Project3D.DesignSections(nSectionCur).Staging(0).MyWall.X) And (varX < Project3D.DesignSections(nSectionCur).Staging(0).MyWall.X + Project3D.DesignSections(nSectionCur).Staging(0).MyWall.W) Then
                                'surcharge placed inside within the retained wall e.g. if x1 is placed in the middle of the wall
                                Throw New System.Exception()
                            End If
                            ' Moving from the left side to the right side. For example, with X(0)
                            ' = 2, X(1) = 4, wall X = 5 and W = 1, typing 7 sets IsAtLeft to False
                            ' and moves X(1) from 4 to 8.
                            If (Project3D.DesignSections(nSectionCur).Surcharges(nR).X(0) <= Project3D.DesignSections(nSectionCur).Staging(0).MyWall.X) And (varX > Project3D.DesignSections(nSectionCur).Staging(0).MyWall.X) Then
                                Project3D.DesignSections(nSectionCur).Surcharges(nR).IsAtLeft = False
                                If (Project3D.DesignSections(nSectionCur).Surcharges(nR).X(1) <= Project3D.DesignSections(nSectionCur).Staging(0).MyWall.X) Then
                                    Project3D.DesignSections(nSectionCur).Surcharges(nR).X(1) = varX + 1
                                ElseIf (Project3D.DesignSections(nSectionCur).Surcharges(nR).X(1) = varX) Then
                                    Project3D.DesignSections(nSectionCur).Surcharges(nR).X(1) = varX + 1
                                End If
                                If (Project3D.DesignSections(nSectionCur).Surcharges(nR).IsSurface = True) Then   'on ground surface
                                    ' This runs before X(0) is stored below, so
                                    ' AdjustSurfaceSurcharge still sees the previous X(0) together
                                    ' with the updated X(1).
                                    Call AdjustSurfaceSurcharge(Project3D.DesignSections(nSectionCur).Surcharges(nR), Project3D.DesignSections(nSectionCur))
                                End If
                            ElseIf (Project3D.DesignSections(nSectionCur).Surcharges(nR).X(0) >= Project3D.DesignSections(nSectionCur).Staging(0).MyWall.X + Project3D.DesignSections(nSectionCur).Staging(0).MyWall.W) And (varX <= Project3D.DesignSections(nSectionCur).Staging(0).MyWall.X) Then
                                ' Moving from the right side to the left side. For example, with
                                ' X(0) = 8, X(1) = 10, wall X = 5 and typing 2, the span becomes 2
                                ' to 5 and ends at the wall.
                                Project3D.DesignSections(nSectionCur).Surcharges(nR).IsAtLeft = True
                                Project3D.DesignSections(nSectionCur).Surcharges(nR).X(1) = Project3D.DesignSections(nSectionCur).Staging(0).MyWall.X
                                If (Project3D.DesignSections(nSectionCur).Surcharges(nR).IsSurface = True) Then   'on ground surface
                                    Call AdjustSurfaceSurcharge(Project3D.DesignSections(nSectionCur).Surcharges(nR), Project3D.DesignSections(nSectionCur))
                                End If
                            End If
                        End If
                        ' Reached only when no check threw. Storing X(0) after the side handling
                        ' keeps the branches above comparing against the previous value.
                        Project3D.DesignSections(nSectionCur).Surcharges(nR).X(0) = varX
                        ' X(1) and both Z values may have changed above, so their cells are
                        ' refreshed for the current stage.
                        DGR.Item(5, nR).Value = Project3D.DesignSections(nSectionCur).Surcharges(nR).X(1)
                        DGR.Item(4, nR).Value = Project3D.DesignSections(nSectionCur).Surcharges(nR).Z(0, nS)
                        DGR.Item(6, nR).Value = Project3D.DesignSections(nSectionCur).Surcharges(nR).Z(1, nS)
                    Catch ex As Exception
                        DGR.Item(3, nR).Value = Project3D.DesignSections(nSectionCur).Surcharges(nR).X(0)
                    End Try

                ' Column 4 is Z(0) at stage nS. For an on-wall surcharge it must lie between Top -
                ' L and Top and differ from Z(1). For a surface surcharge the typed value is
                ' discarded and replaced by Y_Surface at X(0).
                Case 4
                    Try
                        Dim varZ As Double
                        varZ = DGR.Item(nC, nR).Value
                        If Project3D.DesignSections(nSectionCur).Surcharges(nR).IsOnWall = True Then
                            If varZ > Project3D.DesignSections(nSectionCur).Staging(0).MyWall.Top Then
                                Throw New System.Exception()
                            ElseIf varZ < Project3D.DesignSections(nSectionCur).Staging(0).MyWall.Top - Project3D.DesignSections(nSectionCur).Staging(0).MyWall.L Then
                                Throw New System.Exception()
                            End If
                            If varZ = Project3D.DesignSections(nSectionCur).Surcharges(nR).Z(1, nS) Then
                                str1 = "Y coordinates must be different" & vbCrLf
                                str1 = str1 & "Please enter a new value"
                                ' The message explains the rejection, and the Throw that follows
                                ' sends control to the Catch, which restores the old value.
                                MsgBox(str1, vbOKOnly, MyProgName & ": Please enter another value")
                                Throw New System.Exception()
                            End If
                        End If
                        If (Project3D.DesignSections(nSectionCur).Surcharges(nR).IsSurface = True) Then
                            varZ = Y_Surface(nS, Project3D.DesignSections(nSectionCur).Surcharges(nR).X(0), Project3D.DesignSections(nSectionCur).Stages(nS), Project3D.DesignSections(nSectionCur).Staging(0).MyWall, Project3D, False)
                            DGR.Item(nC, nR).Value = varZ
                        End If
                        ' Only the selected stage changes; Z(0) for the other stages keeps its
                        ' previous values.
                        Project3D.DesignSections(nSectionCur).Surcharges(nR).Z(0, nS) = varZ


                    Catch ex As Exception
                        DGR.Item(nC, nR).Value = Project3D.DesignSections(nSectionCur).Surcharges(nR).Z(0, nS)
                    End Try

                ' Column 5 is X(1), checked the same way as column 3 with the two ends swapped.
                Case 5
                    Try
                        Dim varX As Double
                        varX = DGR.Item(nC, nR).Value
                        ' Check if a Surface Surcharge remains a vertical line
                        If (varX = Project3D.DesignSections(nSectionCur).Surcharges(nR).X(0)) Then
                            If Project3D.DesignSections(nSectionCur).Surcharges(nR).IsSurface = True Then
                                Throw New System.Exception()
                            End If
                        End If
                        If Project3D.DesignSections(nSectionCur).Surcharges(nR).IsOnWall = True Then
                            varX = Project3D.DesignSections(nSectionCur).Staging(0).MyWall.X
                        Else
                            If (varX > Project3D.DesignSections(nSectionCur).Staging(0).MyWall.X) And (varX < Project3D.DesignSections(nSectionCur).Staging(0).MyWall.X + Project3D.DesignSections(nSectionCur).Staging(0).MyWall.W) Then
                                'surcharge placed inside within the retained wall e.g. if x1 is placed in the middle of the wall
                                Throw New System.Exception()
                            End If
                            ' Moving X(1) from the left side to the right side. For example, with
                            ' X(0) = 2, X(1) = 4, wall X = 5 and W = 1, typing 9 moves X(0) to the
                            ' wall's right face at 6.
                            If (Project3D.DesignSections(nSectionCur).Surcharges(nR).X(1) <= Project3D.DesignSections(nSectionCur).Staging(0).MyWall.X) And (varX > Project3D.DesignSections(nSectionCur).Staging(0).MyWall.X) Then
                                Project3D.DesignSections(nSectionCur).Surcharges(nR).IsAtLeft = False
                                If (Project3D.DesignSections(nSectionCur).Surcharges(nR).X(0) <= Project3D.DesignSections(nSectionCur).Staging(0).MyWall.X) Then
                                    Project3D.DesignSections(nSectionCur).Surcharges(nR).X(0) = Project3D.DesignSections(nSectionCur).Staging(0).MyWall.X + Project3D.DesignSections(nSectionCur).Staging(0).MyWall.W
                                ElseIf (Project3D.DesignSections(nSectionCur).Surcharges(nR).X(0) = varX) Then
                                    Project3D.DesignSections(nSectionCur).Surcharges(nR).X(0) = varX + 1
                                End If
                                If (Project3D.DesignSections(nSectionCur).Surcharges(nR).IsSurface = True) Then   'on ground surface
                                    ' This call also passes the section's Staging, unlike the
                                    ' other AdjustSurfaceSurcharge calls in this form.
                                    Call AdjustSurfaceSurcharge(Project3D.DesignSections(nSectionCur).Surcharges(nR), Project3D.DesignSections(nSectionCur).Staging, Project3D.DesignSections(nSectionCur))
                                End If
                            ElseIf (Project3D.DesignSections(nSectionCur).Surcharges(nR).X(1) >= Project3D.DesignSections(nSectionCur).Staging(0).MyWall.X + Project3D.DesignSections(nSectionCur).Staging(0).MyWall.W) And (varX <= Project3D.DesignSections(nSectionCur).Staging(0).MyWall.X) Then
                                ' Moving to the left side: X(0) is set one unit left of the new
                                ' X(1). For example, typing 3 gives X(0) = 2.
                                Project3D.DesignSections(nSectionCur).Surcharges(nR).IsAtLeft = True
                                Project3D.DesignSections(nSectionCur).Surcharges(nR).X(0) = varX - 1
                                If (Project3D.DesignSections(nSectionCur).Surcharges(nR).IsSurface = True) Then   'on ground surface
                                    Call AdjustSurfaceSurcharge(Project3D.DesignSections(nSectionCur).Surcharges(nR), Project3D.DesignSections(nSectionCur))
                                End If

                            End If
                        End If

                        ' Stored only after the side handling, and the handling above may already
                        ' have changed X(0).
                        Project3D.DesignSections(nSectionCur).Surcharges(nR).X(1) = varX
                        DGR.Item(3, nR).Value = Project3D.DesignSections(nSectionCur).Surcharges(nR).X(0)
                        DGR.Item(4, nR).Value = Project3D.DesignSections(nSectionCur).Surcharges(nR).Z(0, nS)
                        DGR.Item(6, nR).Value = Project3D.DesignSections(nSectionCur).Surcharges(nR).Z(1, nS)
                    Catch ex As Exception
                        DGR.Item(nC, nR).Value = Project3D.DesignSections(nSectionCur).Surcharges(nR).X(1)
                    End Try

                ' Column 6 is Z(1) at stage nS, with the same on-wall range check, distinct-value
                ' rule and surface override as column 4, but applied at X(1).
                Case 6
                    Try
                        Dim varZ As Double
                        varZ = DGR.Item(nC, nR).Value
                        If Project3D.DesignSections(nSectionCur).Surcharges(nR).IsOnWall = True Then
                            If varZ > Project3D.DesignSections(nSectionCur).Staging(0).MyWall.Top Then
                                Throw New System.Exception()
                            ElseIf varZ < Project3D.DesignSections(nSectionCur).Staging(0).MyWall.Top - Project3D.DesignSections(nSectionCur).Staging(0).MyWall.L Then
                                Throw New System.Exception()
                            End If
                            If varZ = Project3D.DesignSections(nSectionCur).Surcharges(nR).Z(0, nS) Then
                                str1 = "Y coordinates must be different" & vbCrLf
                                str1 = str1 & "Please enter a new value"
                                MsgBox(str1, vbOKOnly, MyProgName & ": Please enter another value")
                                Throw New System.Exception()
                            End If
                        End If
                        If (Project3D.DesignSections(nSectionCur).Surcharges(nR).IsSurface = True) Then
                            varZ = Y_Surface(nS, Project3D.DesignSections(nSectionCur).Surcharges(nR).X(1), Project3D.DesignSections(nSectionCur).Stages(nS), Project3D.DesignSections(nSectionCur).Staging(0).MyWall, Project3D, False)
                            DGR.Item(nC, nR).Value = varZ
                        End If

                        Project3D.DesignSections(nSectionCur).Surcharges(nR).Z(1, nS) = varZ

                    Catch ex As Exception
                        DGR.Item(nC, nR).Value = Project3D.DesignSections(nSectionCur).Surcharges(nR).Z(1, nS)
                    End Try

                ' Columns 7 to 10 are the load magnitudes at stage nS and have no range checks.
                ' Only a value that cannot be converted to Double is reverted.
                Case 7
                    Try
                        Dim varq As Double
                        varq = DGR.Item(nC, nR).Value
                        Project3D.DesignSections(nSectionCur).Surcharges(nR).qX(0, nS) = varq
                    Catch ex As Exception
                        DGR.Item(nC, nR).Value = Project3D.DesignSections(nSectionCur).Surcharges(nR).qX(0, nS)
                    End Try

                Case 8
                    Try
                        Dim varq As Double
                        varq = DGR.Item(nC, nR).Value
                        Project3D.DesignSections(nSectionCur).Surcharges(nR).qZ(0, nS) = varq
                    Catch ex As Exception
                        DGR.Item(nC, nR).Value = Project3D.DesignSections(nSectionCur).Surcharges(nR).qZ(0, nS)
                    End Try

                Case 9
                    Try
                        Dim varq As Double
                        varq = DGR.Item(nC, nR).Value
                        Project3D.DesignSections(nSectionCur).Surcharges(nR).qX(1, nS) = varq
                    Catch ex As Exception
                        DGR.Item(nC, nR).Value = Project3D.DesignSections(nSectionCur).Surcharges(nR).qX(1, nS)
                    End Try

                Case 10
                    Try
                        Dim varq As Double
                        varq = DGR.Item(nC, nR).Value
                        Project3D.DesignSections(nSectionCur).Surcharges(nR).qZ(1, nS) = varq
                    Catch ex As Exception
                        DGR.Item(nC, nR).Value = Project3D.DesignSections(nSectionCur).Surcharges(nR).qZ(1, nS)
                    End Try

            End Select

        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Raised before the grid removes a row the user deleted, so removing the surcharge at the same
    ''' index keeps rows and list aligned.
    ''' </summary>
    Private Sub DGR_UserDeletingRow(sender As Object, e As Windows.Forms.DataGridViewRowCancelEventArgs) Handles DGR.UserDeletingRow

        Dim nR, nR_Max As Integer

        Try
            nR = e.Row.Index
            nR_Max = DGR.Rows.Count - 1
            Erase_Surcharge(nR, Project3D.DesignSections(nSectionCur).Surcharges)
        Catch ex As Exception

        End Try

        Try
            nR_Max = Project3D.DesignSections(nSectionCur).Surcharges.Count - 1
        Catch ex As Exception

        End Try
        nR_Max = nR_Max
    End Sub

    ''' <summary>
    ''' Steps run in this order: wall indexes, right-wall assignment, surface re-adjustment, bitmap
    ''' and link refresh, then hide and dispose. Each risky step has its own Try, so a failure in
    ''' one does not stop the later steps.
    ''' </summary>
    Private Sub BTNOk_Click(sender As Object, e As EventArgs) Handles BTNOk.Click

        Dim n As Integer
        Try
            Surcharge_WallIndexes(Project3D.DesignSections(nSectionCur).Surcharges, Project3D.DesignSections(nSectionCur), Project3D.DesignSections(nSectionCur).UseRightWall)
        Catch ex As Exception

        End Try

        ' With a right wall in use, a surcharge that is not on a wall gets WallIndex 1 when X(0)
        ' >= Staging(1).MyWall.X and X(1) > that X. For example, with the right wall at 20, a span
        ' of 22 to 30 gets index 1 while 18 to 30 is left as it is.
        If Project3D.DesignSections(nSectionCur).UseRightWall Then
            Try
                For n = 0 To Project3D.DesignSections(nSectionCur).Surcharges.Count - 1
                    If Project3D.DesignSections(nSectionCur).Surcharges(n).IsOnWall = False Then
                        If (Project3D.DesignSections(nSectionCur).Surcharges(n).X(0) >= Project3D.DesignSections(nSectionCur).Staging(1).MyWall.X) And (Project3D.DesignSections(nSectionCur).Surcharges(n).X(1) > Project3D.DesignSections(nSectionCur).Staging(1).MyWall.X) Then
                            Project3D.DesignSections(nSectionCur).Surcharges(n).WallIndex = 1
                        End If
                    End If
                Next n
            Catch ex As Exception

            End Try

        End If

        Try
            ' Surface surcharges are re-fitted once more, so edits made in the grid are brought in
            ' line with the stage surfaces before closing.
            For n = 0 To Project3D.DesignSections(nSectionCur).Surcharges.Count - 1
                If Project3D.DesignSections(nSectionCur).Surcharges(n).IsSurface = True Then         'on ground surface
                    Call AdjustSurfaceSurcharge(Project3D.DesignSections(nSectionCur).Surcharges(n), Project3D.DesignSections(nSectionCur))
                End If
            Next n
        Catch ex As Exception

        End Try

        UpdateBitmapsNow(Project3D.DesignSections, False, nSectionCur)
        ExamineAllLinks(nSectionCur, Project3D.DesignSections)
        ' Hiding raises VisibleChanged, which resets VoiceOffForForm before the form is disposed.
        Me.Hide()
        Try
            Dispose()
        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Appends an on-wall surcharge as a vertical line at wall X from Top down to Top - L, with qX
    ''' = 1 and qZ = 0 at every stage. It starts inactive everywhere, is then activated from the
    ''' selected stage, and appears as the last grid row.
    ''' </summary>
    Private Sub BTN_Add_SurW_Click(sender As Object, e As EventArgs) Handles BTN_Add_SurW.Click

        Dim m As Integer
        Dim n As Integer
        Dim varX1, varX2, varZ1, varZ2 As Double
        Dim varqx As Double = 1
        Dim varqz As Double = 0

        Project3D.DesignSections(nSectionCur).Surcharges.Add(New Surcharge)
        m = Project3D.DesignSections(nSectionCur).Surcharges.Count - 1
        ' Name holds the surcharge's list index at the time it is created.
        Project3D.DesignSections(nSectionCur).Surcharges(m).Name = m
        varX1 = varX2
        varX1 = Project3D.DesignSections(nSectionCur).Staging(0).MyWall.X
        varX2 = Project3D.DesignSections(nSectionCur).Staging(0).MyWall.X
        varZ1 = Project3D.DesignSections(nSectionCur).Staging(0).MyWall.Top
        varZ2 = Project3D.DesignSections(nSectionCur).Staging(0).MyWall.Top - Project3D.DesignSections(nSectionCur).Staging(0).MyWall.L
        ' Gives X two elements, index 0 and 1, for the two ends.
        ReDim Preserve Project3D.DesignSections(nSectionCur).Surcharges(m).X(1)
        Project3D.DesignSections(nSectionCur).Surcharges(m).X(0) = varX1
        Project3D.DesignSections(nSectionCur).Surcharges(m).X(1) = varX2
        Project3D.DesignSections(nSectionCur).Surcharges(m).IsAtLeft = True
        Project3D.DesignSections(nSectionCur).Surcharges(m).IsSurface = False
        Project3D.DesignSections(nSectionCur).Surcharges(m).IsElastic = True
        Project3D.DesignSections(nSectionCur).Surcharges(m).IsOnWall = True
        Project3D.DesignSections(nSectionCur).Surcharges(m).KeepBehindWall = False
        ' IsAtLeft was just set to True and varX2 equals wall X, so XkeepBack always comes out as
        ' 0 here.
        If Project3D.DesignSections(nSectionCur).Surcharges(m).IsAtLeft = True Then
            Project3D.DesignSections(nSectionCur).Surcharges(m).XkeepBack = Math.Abs(Project3D.DesignSections(nSectionCur).Staging(0).MyWall.X - varX2)
        ElseIf Project3D.DesignSections(nSectionCur).Surcharges(m).IsAtLeft = False Then
            Project3D.DesignSections(nSectionCur).Surcharges(m).XkeepBack = Math.Abs(Project3D.DesignSections(nSectionCur).Staging(0).MyWall.X - varX1)
        End If
        ' The stage arrays are sized 0 to Nstages, while the stage list and ActivateSurcharge use
        ' GetNumberOfStages.
        n = Project3D.DesignSections(nSectionCur).Nstages
        ' ReDim without Preserve gives a fresh IsActive array, with all entries False, before the
        ' loop sets them explicitly.
        ReDim Project3D.DesignSections(nSectionCur).Surcharges(m).IsActive(n)
        ReDim Preserve Project3D.DesignSections(nSectionCur).Surcharges(m).qX(1, n)
        ReDim Preserve Project3D.DesignSections(nSectionCur).Surcharges(m).qZ(1, n)
        ReDim Preserve Project3D.DesignSections(nSectionCur).Surcharges(m).Z(1, n)
        For i = 0 To n
            Project3D.DesignSections(nSectionCur).Surcharges(m).Z(0, i) = varZ1
            Project3D.DesignSections(nSectionCur).Surcharges(m).Z(1, i) = varZ2
            Project3D.DesignSections(nSectionCur).Surcharges(m).qX(0, i) = varqx
            Project3D.DesignSections(nSectionCur).Surcharges(m).qX(1, i) = varqx
            Project3D.DesignSections(nSectionCur).Surcharges(m).qZ(0, i) = varqz
            Project3D.DesignSections(nSectionCur).Surcharges(m).qZ(1, i) = varqz
            Project3D.DesignSections(nSectionCur).Surcharges(m).IsActive(i) = False
        Next
        Dim nstage As Integer

        nstage = LST_ST.SelectedIndex
        n = Project3D.DesignSections(nSectionCur).GetNumberOfStages
        ' Receives True, the selected stage index and the stage count. With no stage selected, the
        ' index passed is -1.
        ActivateSurcharge(Project3D.DesignSections(nSectionCur).Surcharges(m), True, nstage, n)
        Try
            UpdateDGR(Project3D.DesignSections(nSectionCur).Surcharges, DGR, LST_ST.SelectedIndex)
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Appends a surface surcharge spanning from MyInfo.Left to wall X, with qX = 0 and qZ = 1 at
    ''' every stage. Both Z values for each stage come from Y_Surface.
    ''' </summary>
    Private Sub BTN_Add_SurS_Click(sender As Object, e As EventArgs) Handles BTN_Add_SurS.Click
        Dim n As Integer
        Dim varX1, varX2 As Double
        Dim varq As Double = 0
        Dim varqz As Double = 1

        Project3D.DesignSections(nSectionCur).Surcharges.Add(New Surcharge)
        Dim m As Integer
        m = Project3D.DesignSections(nSectionCur).Surcharges.Count - 1
        Project3D.DesignSections(nSectionCur).Surcharges(m).Name = m
        varX1 = Project3D.DesignSections(nSectionCur).MyInfo.Left
        varX2 = Project3D.DesignSections(nSectionCur).Staging(0).MyWall.X
        ReDim Preserve Project3D.DesignSections(nSectionCur).Surcharges(m).X(1)
        Project3D.DesignSections(nSectionCur).Surcharges(m).X(0) = varX1
        Project3D.DesignSections(nSectionCur).Surcharges(m).X(1) = varX2
        ' The side is decided from the left end alone. A section whose Left lies at or before wall
        ' X gives IsAtLeft = True.
        If varX1 <= Project3D.DesignSections(nSectionCur).Staging(0).MyWall.X Then
            Project3D.DesignSections(nSectionCur).Surcharges(m).IsAtLeft = True
        Else

            Project3D.DesignSections(nSectionCur).Surcharges(m).IsAtLeft = False
        End If

        Project3D.DesignSections(nSectionCur).Surcharges(m).IsSurface = True
        Project3D.DesignSections(nSectionCur).Surcharges(m).IsElastic = True
        Project3D.DesignSections(nSectionCur).Surcharges(m).IsOnWall = False
        Project3D.DesignSections(nSectionCur).Surcharges(m).KeepBehindWall = False
        ' When IsAtLeft is True, varX2 equals wall X, so XkeepBack is 0.
        If Project3D.DesignSections(nSectionCur).Surcharges(m).IsAtLeft = True Then
            Project3D.DesignSections(nSectionCur).Surcharges(m).XkeepBack = Math.Abs(Project3D.DesignSections(nSectionCur).Staging(0).MyWall.X - varX2)
        ElseIf Project3D.DesignSections(nSectionCur).Surcharges(m).IsAtLeft = False Then
            Project3D.DesignSections(nSectionCur).Surcharges(m).XkeepBack = Math.Abs(Project3D.DesignSections(nSectionCur).Staging(0).MyWall.X - varX1)
        End If
        n = Project3D.DesignSections(nSectionCur).Nstages
        ReDim Project3D.DesignSections(nSectionCur).Surcharges(m).IsActive(n)
        ReDim Preserve Project3D.DesignSections(nSectionCur).Surcharges(m).qX(1, n)
        ReDim Preserve Project3D.DesignSections(nSectionCur).Surcharges(m).qZ(1, n)
        ReDim Preserve Project3D.DesignSections(nSectionCur).Surcharges(m).Z(1, n)
        For i = 0 To n
            Project3D.DesignSections(nSectionCur).Surcharges(m).qX(0, i) = varq
            Project3D.DesignSections(nSectionCur).Surcharges(m).qX(1, i) = varq
            Project3D.DesignSections(nSectionCur).Surcharges(m).qZ(0, i) = varqz
            Project3D.DesignSections(nSectionCur).Surcharges(m).qZ(1, i) = varqz
            Project3D.DesignSections(nSectionCur).Surcharges(m).IsActive(i) = False
            ' Called once per stage inside the loop, before that stage's Z values are set. The
            ' surface used here is Staging(0).S(i) rather than Stages(i).
            Call AdjustSurfaceSurcharge(Project3D.DesignSections(nSectionCur).Surcharges(m), Project3D.DesignSections(nSectionCur))
            Project3D.DesignSections(nSectionCur).Surcharges(m).Z(0, i) = Y_Surface(i, Project3D.DesignSections(nSectionCur).Surcharges(m).X(0), Project3D.DesignSections(nSectionCur).Staging(0).S(i), Project3D.DesignSections(nSectionCur).Staging(0).MyWall, Project3D, False)
            Project3D.DesignSections(nSectionCur).Surcharges(m).Z(1, i) = Y_Surface(i, Project3D.DesignSections(nSectionCur).Surcharges(m).X(1), Project3D.DesignSections(nSectionCur).Staging(0).S(i), Project3D.DesignSections(nSectionCur).Staging(0).MyWall, Project3D, False)
        Next

        Dim nstage As Integer

        nstage = LST_ST.SelectedIndex
        n = Project3D.DesignSections(nSectionCur).GetNumberOfStages
        ActivateSurcharge(Project3D.DesignSections(nSectionCur).Surcharges(m), True, nstage, n)
        Try
            UpdateDGR(Project3D.DesignSections(nSectionCur).Surcharges, DGR, LST_ST.SelectedIndex)
        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' Copies the four load values shown in the current row to every stage of that surcharge, from
    ''' 0 to GetNumberOfStages. The values are read from the grid cells, so a value counts only once
    ''' it has reached Value.
    ''' </summary>
    Private Sub BTN_ApplySameMag_Click(sender As Object, e As EventArgs) Handles BTN_ApplySameMag.Click
        Dim n As Integer
        Dim nStag As Integer
        nStag = LST_ST.SelectedIndex
        If nStag >= 0 AndAlso DGR.CurrentCell IsNot Nothing Then
            Dim nLi As Integer
            nLi = DGR.CurrentCell.RowIndex
            If nLi >= 0 Then
                Dim nColIn As Integer
                Dim qx1, qx2, qz1, qz2 As Double
                With DGR
                    nColIn = 7
                    qx1 = CDbl(.Item(nColIn, nLi).Value)
                    qz1 = CDbl(.Item(nColIn + 1, nLi).Value)
                    qx2 = CDbl(.Item(nColIn + 2, nLi).Value)
                    qz2 = CDbl(.Item(nColIn + 3, nLi).Value)
                End With
                n = Project3D.DesignSections(nSectionCur).GetNumberOfStages
                ' The loop end is evaluated once at the start, so reusing n as the counter still
                ' runs 0 to the stage count. For example, 3 gives four passes.
                For n = 0 To n
                    Project3D.DesignSections(nSectionCur).Surcharges(nLi).qX(0, n) = qx1
                    Project3D.DesignSections(nSectionCur).Surcharges(nLi).qZ(0, n) = qz1
                    Project3D.DesignSections(nSectionCur).Surcharges(nLi).qX(1, n) = qx2
                    Project3D.DesignSections(nSectionCur).Surcharges(nLi).qZ(1, n) = qz2
                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' After confirmation, the grid row is removed first and then the surcharge at the same index.
    ''' Removing a row from code does not raise UserDeletingRow, so Erase_Surcharge runs only once.
    ''' </summary>
    Private Sub BTN_Delete_Click(sender As Object, e As EventArgs) Handles BTN_Delete.Click

        Dim n As Integer

        Try
            ' With no current cell this throws, the outer Catch swallows it, and nothing is
            ' deleted.
            n = DGR.CurrentCell.RowIndex
            If n >= 0 Then
                Dim str1 As String
                str1 = "This action will permanently erase the selected surcharge." & vbCrLf
                str1 &= "Do you want to proceed and delete the surcharge?"
                If MsgBox(str1, vbYesNo, "Warning: Delete Surcharge") = vbYes Then
                    'Select Yes to remove the surcharge
                    Try
                        DGR.Rows.RemoveAt(n)
                    Catch ex As Exception

                    End Try
                    Call Erase_Surcharge(n, Project3D.DesignSections(nSectionCur).Surcharges)
                End If
            End If
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Passes the form to the shared localization routine; both constructors call it right after
    ''' InitializeComponent.
    ''' </summary>
    Private Sub InitFormLocale()

        MOD_Localization.InitFormLocale(Me)

    End Sub

    ''' <summary>
    ''' Sets VoiceOffForForm to True while the form is loaded; Form_VisibleChanged sets it back to
    ''' False.
    ''' </summary>
    Public Sub Form_loading(sender As Object, e As EventArgs) Handles Me.Load
        VoiceOffForForm = True
    End Sub

    ''' <summary>
    ''' Runs when the form is hidden, including the Hide in BTNOk_Click, and undoes the flag set in
    ''' Form_loading.
    ''' </summary>
    Public Sub Form_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        If Me.Visible = False Then VoiceOffForForm = False
    End Sub
End Class
