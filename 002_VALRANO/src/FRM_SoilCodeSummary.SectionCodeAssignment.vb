' Lets the user assign each design section a multi-use flag and one user-defined soil code
' combination through the two-column grid DGV_DSuserNew, and keeps the shared arrays DSuseMulti
' and DSuserCodeUsage in step with it. Update_DGR_UserDSnew fills the combo column's item list
' first, because row values are picked by their index in COL_UseList.Items. The two cell event
' handlers write edits back, with GetUserCombListVal turning a combo text into a single true flag
' per row. The shared DGVSareUpdating flag stops CellValueChanged from writing back while the grid
' is filled in code.
Partial Public Class FRM_SoilCodeSummary
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Rows are cleared and rebuilt only when UpdateRowsNowB is True. Otherwise the existing rows
    ''' are assumed to match DS, and only the combo column is refreshed.
    ''' </summary>
    Private Sub Update_DGR_UserDSnew(ByRef D As DataGridView, ByRef DS() As DesignSection, ByRef UC1() As General_SoilCode, ByRef UpdateRowsNowB As Boolean)
        ' This stays True until the end of the method, so CellValueChanged ignores the values set
        ' here.
        DGVSareUpdating = True
        Dim tDS As Integer = DS.GetUpperBound(0)
        D.SuspendLayout()
        UpdateUserCombList(UC1)
        D.ResumeLayout()
        If UpdateRowsNowB = True Then
            Try
                D.Rows.Clear()
            Catch ex As Exception
            End Try
            ' tDS is the last section index, used for both the rebuild and the refresh
            ' below.
            tDS = DS.GetUpperBound(0)
            For nD = 0 To tDS
                D.Rows.Add()
                ' For example, row 3 gets a header of "3: " followed by that section's name.
                D.Rows(nD).HeaderCell.Value = nD & ": " & DS(nD).Name
            Next
            Try
                For nD = 0 To tDS
                    If DSuseMulti(nD) = True Then
                        D(0, nD).Value = True
                    Else
                        D(0, nD).Value = False
                    End If
                Next
            Catch ex As Exception
            End Try
        End If
        D.SuspendLayout()
        Try
            For nD = 0 To tDS
                Dim bound As Integer = DSuserCodeUsage.GetUpperBound(1)
                For nG = 0 To bound
                    ' The first true flag in the row selects the combo entry, and GoTo skips the
                    ' fallback below.
                    If DSuserCodeUsage(nD, nG) = True Then
                        D(1, nD).Value = COL_UseList.Items(nG).ToString
                        GoTo nD
                    End If
                Next
                ' A row with no true flag shows the first entry.
                D(1, nD).Value = COL_UseList.Items(0).ToString
nD:         Next
        Catch ex As Exception
        End Try
        D.ResumeLayout()
        DGVSareUpdating = False
    End Sub
    Private Sub UpdateUserCombList(ByRef UC() As General_SoilCode)
        Try
            Dim nG, tG As Integer
            tG = UC.GetUpperBound(0)

            COL_UseList.Items.Clear()
            For nG = 0 To tG
                ' Each entry reads as index, combination name and the name of its first element.
                ' GetUserCombListVal matches on this exact text, so changing the format changes
                ' the lookup.
                COL_UseList.Items.Add(nG & ": " & UC(nG).Name & " : " & UC(nG).S(0).Name)
            Next
        Catch ex As Exception
        End Try
    End Sub

    Private Sub DGR_DSuserNew_CellValidated(sender As Object, e As DataGridViewCellEventArgs) Handles DGV_DSuserNew.CellValidated
        Try
            Dim nG, nD As Integer
            nD = e.RowIndex
            nG = e.ColumnIndex

            If nG = 0 Then
                ' A value of 0 sets the flag False and 1 sets it True; any other value leaves the
                ' flag unchanged.
                Select Case CInt(DGV_DSuserNew(nG, nD).Value)
                    Case 0
                        DSuseMulti(nD) = False
                    Case 1
                        DSuseMulti(nD) = True
                End Select
            End If
            If nG = 1 Then
                Dim temps As String
                temps = DGV_DSuserNew(1, nD).Value.ToString
                GetUserCombListVal(temps, nD)
            End If
        Catch ex As Exception
        End Try
    End Sub
    Private Sub DGR_DSuserNewCellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles DGV_DSuserNew.CellValueChanged
        ' Edits made by Update_DGR_UserDSnew are not written back.
        If DGVSareUpdating = True Then Exit Sub
        Try
            Dim nG, nD As Integer
            Dim temps As String
            nD = e.RowIndex
            nG = e.ColumnIndex

            If nG = 0 Then
                ' The checkbox value becomes 1 or 0 so it can feed the same two cases as
                ' CellValidated.
                Dim temps2 = If(CBool(DGV_DSuserNew(nG, nD).Value), 1, 0)
                Select Case temps2
                    Case 0
                        DSuseMulti(nD) = False
                    Case 1
                        DSuseMulti(nD) = True
                End Select
            End If
            If nG = 1 Then
                temps = CStr(DGV_DSuserNew(1, nD).Value)
                GetUserCombListVal(temps, nD)
            End If
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Marks exactly one combination as used by section nD. For example, if temps equals entry 2's
    ''' text, DSuserCodeUsage(nD, 2) becomes True and every other listed column in that row becomes
    ''' False.
    ''' </summary>
    Private Sub GetUserCombListVal(ByRef temps As String, ByRef nD As Integer)
        Dim cDsize As Integer = COL_UseList.Items.Count - 1
        Dim nG As Integer
        Dim cDitem As Integer
        For nG = 0 To cDsize
            If temps = COL_UseList.Items(nG).ToString Then
                ' If no entry matches, cDitem keeps its default of 0, and the first combination is
                ' chosen.
                cDitem = nG
                Exit For
            End If
        Next
        ' Only as many columns are cleared as there are list entries.
        For nG = 0 To cDsize
            DSuserCodeUsage(nD, nG) = False
        Next
        DSuserCodeUsage(nD, cDitem) = True
    End Sub


    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim tfname As String
        Dim saveD As New SaveFileDialog
        saveD.Title = "Save User Defined Design Approach to External File"
        saveD.Filter = "Text tab delimited file (*.TXT)|*.TXT"
        If saveD.ShowDialog(Me) = Windows.Forms.DialogResult.OK Then
            tfname = saveD.FileName
            Try
                ' Any exception from writing the file is shown to the user instead of being
                ' thrown.
                SaveExternalUserCodes(tfname)
            Catch ex As Exception
                MessageBox.Show(Me, "The file could not be saved: " & ex.Message, saveD.Title, MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
        End If
    End Sub

    Public Sub Form_loading(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        VoiceOffForForm = True
    End Sub
    Public Sub Form_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.VisibleChanged
        ' VoiceOffForForm is set True on load and cleared when the form is hidden.
        If Me.Visible = False Then VoiceOffForForm = False
    End Sub

End Class
