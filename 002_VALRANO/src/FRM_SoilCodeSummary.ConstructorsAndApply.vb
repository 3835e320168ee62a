' Builds a modal dialog that lists soil code and case assignments for the design sections, lets
' the user reassign them, and shows the parameters of the case in focus. The working constructor
' fills the combo boxes and grids from the global SoilCodes, Project3D.DesignSections and
' UserSoilCodes1, then calls ShowDialog itself, so all editing happens inside New. OK and Exit
' both just hide the form. Only OK sets GetValsB, and only then are the grids read back into the
' design sections before the form is disposed. The Row* index arrays link each DGV1 row to its
' code, case and design section.
Imports VALRANO.MOD_DesignSections
Imports VALRANO.MOD_DSdesigner
Imports VALRANO.MOD_3D_Project
Imports VALRANO.MOD_DesignSectionClass
Imports VALRANO.MOD_SoilCodes
Imports VALRANO.MOD_BasicTypes


Partial Public Class FRM_SoilCodeSummary
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Set only by the OK button. The constructor checks it after ShowDialog returns to decide
    ''' whether the edits are written back.
    ''' </summary>
    Public GetValsB As Boolean = False

    ''' <summary>
    ''' Registers the form's controls through AddControlFormToXml only. It loads no soil-code data
    ''' and does not show the dialog.
    ''' </summary>
    Sub New(ByRef xDoc As Xml.XmlDocument, ByRef node As Xml.XmlElement)
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        InitFormLocale()
        AddControlFormToXml(Me, xDoc, node)
    End Sub

    ''' <summary>
    ''' Runs the whole dialog: it loads the data, shows the form modally, applies the result if OK
    ''' was pressed, and disposes the form before returning. FocusOnUserCodesB opens the second tab.
    ''' </summary>
    Public Sub New(ByVal DSindex As Integer, ByVal FocusOnUserCodesB As Boolean)

        ' This call is required by the designer.
        InitializeComponent()
        InitFormLocale()

        ' Add any initialization after the InitializeComponent() call.
        Dim i, j As Integer

        'vull de eerste twee comboboxes
        For i = 0 To SoilCodes.GetUpperBound(0)
            CBX_SoilCode.Items.Add(SoilCodes(i).Name)
            CBX_SoilCode2.Items.Add(SoilCodes(i).Name)

        Next
        ' The cases start out listed from the first soil code. CBX_SoilCode_SelectedIndexChanged
        ' later refills only the first case list.
        For i = 0 To SoilCodes(0).S.GetUpperBound(0)
            CBX_SoilCodeCase.Items.Add(SoilCodes(0).S(i).Name)
            CBX_SoilCodeCase2.Items.Add(SoilCodes(0).S(i).Name)

        Next

        UpdateDSgrid(Project3D.DesignSections)
        'determine soilcode/case settings per ds (max. one)
        Try
            ' Each loading step has its own Try, so a failure skips only that step. The edits work
            ' on UserSoilCodes1, which CopyUserCodes1 fills from UserSoilCodes.
            CopyUserCodes1(UserSoilCodes, UserSoilCodes1)
        Catch ex As Exception
        End Try

        Try
            UpdateUserCodeUsageFromDS(DSuserCodeUsage, DSuseMulti, Project3D.DesignSections, UserSoilCodes1)
        Catch ex As Exception
        End Try

        Try
            UpdateDGRuserCodes(UserSoilCodes1, DGR)
        Catch ex As Exception
        End Try

        ' DSuseMulti is rebuilt after UpdateUserCodeUsageFromDS has used it. Each flag comes from
        ' the first stage's first entry. If a section lacks these, the loop stops and the later
        ' sections keep the False set by ReDim.
        Try
            Dim M As Integer = Project3D.DesignSections.GetUpperBound(0)

            ReDim DSuseMulti(M)
            For i = 0 To M
                DSuseMulti(i) = Project3D.DesignSections(i).Staging(0).S(0).UseMultipleCodes

            Next
        Catch ex As Exception

        End Try
        Try
            Update_DGR_UserDSnew(DGV_DSuserNew, Project3D.DesignSections, UserSoilCodes1, True)
        Catch ex As Exception
        End Try
        If FocusOnUserCodesB Then
            TabControl1.SelectTab(1)
        End If

        ' Blocks until OK or Exit hides the form.
        Me.ShowDialog()
        If GetValsB Then
            Try
                GetUserCodeUsageGrid()
                Dim HB As Boolean
                ' Guarantees that every design section has at least one user code flagged. GoTo
                ' CONTINUEI skips the fallback once a True entry is found; otherwise column 0 is
                ' set. For example, the row False, False becomes True, False.
                For i = 0 To DSuserCodeUsage.GetUpperBound(0)
                    HB = False
                    For j = 0 To DSuserCodeUsage.GetUpperBound(1)
                        If DSuserCodeUsage(i, j) Then
                            'at least one user code chosen for DSi
                            GoTo CONTINUEI
                        End If

                    Next
                    DSuserCodeUsage(i, 0) = True 'in order to prevent errors
CONTINUEI:
                Next
            Catch ex As Exception

            End Try

            Try
                ' Writes the values back only after the usage table has been completed.
                GetValuesForm(Project3D.DesignSections)
            Catch ex As Exception

            End Try
        End If
        Try
            ' Disposing here means the form cannot be shown again once New returns.
            MyBase.Dispose()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Fills DGV1 by transposing the generated table. array1 is indexed (column, row), so bounds of
    ''' (3, 2) add three rows of four cells. The Row* arrays passed in are what the click and apply
    ''' handlers index by grid row.
    ''' </summary>
    Private Sub UpdateDSgrid(ByRef DS() As DesignSection)

        Dim array1(,) As String

        Try
            GenerateSoilCodeTableAllDesignSections(DS, array1, True, RowSoilCodeIndex, RowSoilCaseIndex, RowDSindex, RowStageIndex)

            Try
                'define rows from arrays 1 to last column.
                Dim RCount, ii, jj As Integer
                Dim ColCount As Integer
                Dim dgrArray() As String
                RCount = array1.GetUpperBound(1)
                ColCount = array1.GetUpperBound(0)
                ReDim dgrArray(ColCount)
                For ii = 0 To RCount
                    For jj = 0 To ColCount
                        dgrArray(jj) = array1(jj, ii)
                    Next

                    DGV1.Rows.Add(dgrArray)

                Next

            Catch ex As Exception
            End Try
        Catch ex As Exception
        End Try


    End Sub

    ''' <summary>
    ''' Hides the form without setting GetValsB, so the constructor discards the edits.
    ''' </summary>
    Private Sub BTN_Exit_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_Exit.Click
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Handles both clicks and cell entry, so moving through DGV1 also updates the case panel. A
    ''' code index of -2 hides the panel, and any other negative value shows the first case of the
    ''' first code. Header or out-of-range rows fall into the empty Catch.
    ''' </summary>
    Private Sub DGV1_CellContentClick(sender As Object, e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DGV1.CellContentClick, DGV1.CellEnter

        Try
            Dim Rsel As Integer
            Rsel = e.RowIndex
            If RowSoilCodeIndex(Rsel) >= 0 Then
                UpdateCaseGrid(SoilCodes(RowSoilCodeIndex(Rsel)).S(RowSoilCaseIndex(Rsel)))
                GroupBox2.Visible = True
            ElseIf RowSoilCodeIndex(Rsel) = -2 Then
                GroupBox2.Visible = False
            Else
                UpdateCaseGrid(SoilCodes(0).S(0))
                GroupBox2.Visible = True
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Column 0 of the generated table becomes the row header and column 1 the single cell value.
    ''' The grid is cleared first so that repeated calls do not stack rows.
    ''' </summary>
    Private Sub UpdateCaseGrid(ByRef SC As MOD_SoilCodes.SoilCodeCase)

        Dim array1(,) As String
        Dim R As Integer

        'define rows from arrays 1 to last column.
        Try
            DGV_Case.Rows.Clear()
        Catch ex As Exception
        End Try
        Dim dgrArray(0) As String

        Try


            GenerateSoilCodeCaseTableVertical(array1, SC, False, "No Code", True, True, True, True, False)

            LAB_DECRIBE.Text = "Case description: " & SC.Description
            For R = 0 To array1.GetUpperBound(1)
                dgrArray(0) = array1(1, R)
                DGV_Case.Rows.Add(dgrArray)
                DGV_Case.Rows(R).HeaderCell.Value = array1(0, R)

            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' With no selection (-1), the caught exception leaves the case list empty.
    ''' </summary>
    Private Sub CBX_SoilCode_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CBX_SoilCode.SelectedIndexChanged

        Dim SelIndex As Integer = CBX_SoilCode.SelectedIndex
        Dim i As Integer

        Try
            CBX_SoilCodeCase.Items.Clear()

            For i = 0 To SoilCodes(SelIndex).S.GetUpperBound(0)
                CBX_SoilCodeCase.Items.Add(SoilCodes(SelIndex).S(i).Name)

            Next
            CBX_SoilCodeCase.SelectedIndex = 0
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' selArray grows by one entry per selected row, so selecting rows 1 and 4 gives selArray = {1,
    ''' 4} and n = 1. n stays -1 when nothing is selected.
    ''' </summary>
    Private Sub BTN_Apply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_Apply.Click

        Try
            Dim sel As Integer
            Dim selArray() As Integer

            Dim n As Integer = -1
            For sel = 0 To DGV1.Rows.Count - 1
                If DGV1.Rows(sel).Selected Then
                    n = n + 1
                    ReDim Preserve selArray(n)
                    selArray(n) = sel
                End If

            Next
            If n <0 Then
                        MsgBox("Please select atleast one row", MsgBoxStyle.OkOnly, "Note: Change cannot be applied" )
                        Exit Sub
            End If
            Dim nSCi As Integer = CBX_SoilCode.sELEcTEDiNdeX
            Dim nCSi As Integer = CBX_soilcodeCase.sELEcTEDiNdeX
            If nSCi < 0 OrElse nCSi < 0 Then Exit Sub

            For sel = 0 To n

                RowSoilCodeIndex(selArray(sel)) = nSCi
                RowSoilCaseIndex(selArray(sel)) = nCSi

                Try
                    ' Choosing a single code clears the multiple-codes flag of that row's design
                    ' section. The DGV_DSuserNew refresh below then shows the change.
                    DSuseMulti(RowDSindex(selArray(sel))) = False
                Catch ex As Exception
                End Try
                ' Only the displayed names in columns 2 and 3 change here. The index arrays above
                ' hold the assignment itself.
                DGV1.Item(2, selArray(sel)).Value = SoilCodes(nSCi).Name
                DGV1.Item(3, selArray(sel)).Value = SoilCodes(nSCi).S(nCSi).Name
            Next
            'also update the case grid

            Try
                UpdateCaseGrid(SoilCodes(nSCi).S(nCSi))
            Catch ex As Exception
            End Try
        Catch ex As Exception
        End Try
        'also update the maingrid for the dss

        Try
            Update_DGR_UserDSnew(DGV_DSuserNew, Project3D.DesignSections, UserSoilCodes1, True)
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Marks the result for saving before hiding, which returns control from ShowDialog to the
    ''' constructor.
    ''' </summary>
    Private Sub BTNok_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTNok.Click
        GetValsB = True
        Me.Hide()

    End Sub

End Class
