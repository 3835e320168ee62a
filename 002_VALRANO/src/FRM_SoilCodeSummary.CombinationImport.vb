Imports System.ComponentModel

Partial Public Class FRM_SoilCodeSummary
    Inherits System.Windows.Forms.Form

    Private Sub DGR_UserDeletingRow(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewRowCancelEventArgs) Handles DGR.UserDeletingRow
        Dim Row_y As Integer
        Try
            Row_y = e.Row.Index

            Dim totalDataRows = DGR.Rows.Count - 1
            ' The last grid row is not counted. When the count comes to zero, the throw lands in
            ' the Catch, which cancels the deletion.
            If totalDataRows = 0 Then
                Throw New Exception()
            End If

            ' The deleted row index is used for both arrays. The second index of DSuserCodeUsage
            ' addresses the same code as UserSoilCodes1, so the two must always be changed
            ' together.
            EraseSoilCode(UserSoilCodes1, Row_y)
            Array2by2_RemoveJitem(DSuserCodeUsage, Row_y)
            Dim col As Integer
            Dim InUse As Boolean
            ' Row_y is reused here to walk the design sections. Any section left with no code
            ' marked gets code 0 and loses its multiple flag, so every section always uses at
            ' least one code.
            For Row_y = 0 To DSuserCodeUsage.GetUpperBound(0)
                InUse = False
                For col = 0 To UserSoilCodes1.GetUpperBound(0)
                    If DSuserCodeUsage(Row_y, col) = True Then GoTo NextRow
                Next
                DSuserCodeUsage(Row_y, 0) = True
                DSuseMulti(Row_y) = False
NextRow:
            Next
        Catch ex As Exception

            e.Cancel = True

        End Try
        Try
            ' This refresh runs even when the deletion was cancelled.
            Update_DGR_UserDSnew(DGV_DSuserNew, Project3D.DesignSections, UserSoilCodes1, True)
        Catch ex As Exception

        End Try

        Row_y = Row_y

    End Sub

    Private Sub DGR_UserDeletedRow(ByVal sender As Object, ByVal e As DataGridViewRowEventArgs) Handles DGR.UserDeletedRow
        Try
            Dim row = e.Row.Index
        Catch ex As Exception

        End Try


        Try
            ' This runs in UserDeletedRow, after the row has left the grid.
            GetUserMultipleCodesOnly(UserSoilCodes1)
        Catch ex As Exception

        End Try


    End Sub

    Private Sub DGR_CellValidated(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DGR.CellValidated
        Dim Changed As Boolean
        ' Any failure below moves on to the next statement. A cleared cell has Value Nothing, so
        ' ToString fails and CellText stays Nothing, which is then what gets stored.
        On Error Resume Next
        Dim col As Integer = e.ColumnIndex
        Dim row As Integer = e.RowIndex
        Dim CellText As String = DGR.Item(col, row).Value.ToString

        Select Case col
            ' Only edits to the code (column 0) and the name (column 1) change the text shown in
            ' the usage list. Other columns skip the refresh.
            Case 0
                Changed = True
                UserSoilCodes1(row).Name = CellText
            Case 1
                Changed = True
                UserSoilCodes1(row).S(0).Name = CellText
        End Select

        If Changed Then
            Dim max_DS As Integer = Project3D.DesignSections.GetUpperBound(0)
            Dim SelText As String
            Dim SelIndex(max_DS) As Integer
            ' Each section's chosen list entry is saved before the list is rebuilt. The rebuilt
            ' entries carry the new names, so the old text could no longer be matched.
            For col = 0 To max_DS
                SelText = DGV_DSuserNew.Item(1, col).Value.ToString
                ' The number before ":" is the item index. For example, "3: Clay" gives 3. If a
                ' text has no ":", SelIndex stays 0 under Resume Next, so that section falls back
                ' to the first item.
                SelText = SelText.Substring(0, SelText.IndexOf(":"))
                SelIndex(col) = CInt(SelText)
            Next
            Update_DGR_UserDSnew(DGV_DSuserNew, Project3D.DesignSections, UserSoilCodes1, True)
            For col = 0 To max_DS
                ' Selections are restored by position in COL_UseList, not by text.
                DGV_DSuserNew.Item(1, col).Value = COL_UseList.Items(SelIndex(col)).ToString
            Next
        End If
    End Sub

    Private Sub DGR_DSuser_Error(ByVal sender As Object, ByVal e As DataGridViewDataErrorEventArgs) Handles DGV_DSuserNew.DataError
        ' Handling DataError stops the grid from showing its own error dialog when a cell value is
        ' not among the combo items.
        Exit Sub
    End Sub

    Private Sub OpenFileOK(ByVal sender As Object, ByVal e As CancelEventArgs) Handles OpenFileDialog1.FileOk

        OpenFileDialog1.Filter = "TEXT FILES (*.TXT)|*.TXT"
        Dim MyFileToOpen As String
        MyFileToOpen = OpenFileDialog1.FileName
        ' An empty name skips the import, but the resize and refresh at jump1 still run.
        If MyFileToOpen = "" Then GoTo jump1

        Dim msg As String
        msg = "Would you like to replace all existing combinations?"
        If MsgBox(msg, MsgBoxStyle.YesNo, MyProgName & ": Warning") = Windows.Forms.DialogResult.Yes Then
            Try
                ' Only the grid rows are cleared here. Answering No appends the file's codes after
                ' the existing rows.
                DGR.Rows.Clear()
            Catch ex As Exception

            End Try

        End If

        Try
            InsertCombsFromFIle1(MyFileToOpen)
        Catch ex As Exception

        End Try

        Try
            GetUserMultipleCodesOnly(UserSoilCodes1)
        Catch ex As Exception

        End Try

jump1:

        Try
            Dim max_x = DSuserCodeUsage.GetUpperBound(0)
            Dim max_y = UserSoilCodes1.GetUpperBound(0)
            ' ReDim Preserve can resize only the last dimension. The section count is kept, and
            ' the code dimension grows or shrinks to match UserSoilCodes1. For example, bounds
            ' (3,2) with 5 codes become (3,4), and the new columns start False.
            ReDim Preserve DSuserCodeUsage(max_x, max_y)
            Update_DGR_UserDSnew(DGV_DSuserNew, Project3D.DesignSections, UserSoilCodes1, True)
        Catch ex As Exception

        End Try

    End Sub

    Private Sub BTN_ImportFromTXT_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_ImportFromTXT.Click
        OpenFileDialog1.ShowDialog()
    End Sub

    Private Sub BTN_ImportDatabase_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_ImportDatabase.Click
        ' The database is a fixed file under ParentDirectory, the same file that
        ' BTN_SaveDatabase_Click writes.
        Dim MyFileToOpen = ParentDirectory & "TXTdata\SoilCodeDatabase.txt"

        Try
            Dim k = 1
            Dim msg As String
            msg = "Would you like to replace all existing combinations?"
            If MsgBox(msg, MsgBoxStyle.YesNo, MyProgName & ": Warning") = Windows.Forms.DialogResult.Yes Then
                Try
                    DGR.Rows.Clear()
                Catch ex As Exception

                End Try
            End If
            MyFileToOpen = ParentDirectory
            MyFileToOpen = MyFileToOpen & "TXTdata\SoilCodeDatabase.txt"

            ' Any exception from the prompt or the import is swallowed here, so the refresh steps
            ' below still run.
            InsertCombsFromFIle1(MyFileToOpen)

        Catch ex As Exception

        End Try

        Try
            GetUserMultipleCodesOnly(UserSoilCodes1)
        Catch ex As Exception

        End Try

        Try
            Dim max_x = DSuserCodeUsage.GetUpperBound(0)
            Dim max_y = UserSoilCodes1.GetUpperBound(0)
            ReDim Preserve DSuserCodeUsage(max_x, max_y)
            Update_DGR_UserDSnew(DGV_DSuserNew, Project3D.DesignSections, UserSoilCodes1, True)
        Catch ex As Exception

        End Try

    End Sub

    Private Sub InsertCombsFromFIle1(ByRef MyFileToOpen As String)
        Dim DataInLine As String
        If MyFileToOpen = "" Then GoTo jump1

        Dim total_data_lines As Integer
        Dim NextLine As String
        Try
            ' File number 6 is closed first because FileOpen throws if that number is still open
            ' from an earlier read.
            FileClose(6)
        Catch ex As Exception

        End Try

        Try
            FileOpen(6, MyFileToOpen, OpenMode.Input)
        Catch ex As Exception
            ' If the file can't be opened, reading is skipped, but the row headers are still
            ' refreshed at jump2.
            GoTo jump2
        End Try
        Dim i = 0
        Dim DataGridViewDATA As String
        Dim AllFileText As String

        Dim SCCODE As String
        Dim SCNAME As String

        Dim LAYERS As Integer 'number of layers  
        Dim THICK As Double 'total thickness  
        Dim Dc As Double 'Weathering depth  
        Dim ALPHA_dist As Double 'Slope of distaance decay curve  
        Dim FrictMIN As Double 'recommended friction  
        Dim FrictMAX As Double 'recommended friction (MAX)  
        Dim UCSfr_min As Double   'UCS (MPa)  
        Dim UCSfr_max As Double   'UCS (MPa)
        Dim UCSin_min As Double   'UCS (MPa) based on strength index  
        Dim UCSin_max As Double   'UCS (MPa) based on strength index  
        Dim Param12 As Double
        Dim Param13 As Double
        Dim MIfr_min As Double    'Hoek MI  
        Dim MIfr_max As Double    'Hoek MI  
        Dim Zr_min As Double      'RH  
        Dim Zr_max As Double      'Rh  
        Dim Weather_min As Double     'weathering scale  
        Dim Weather_max As Double    'weathering scale  
        Dim vp As Integer
        Dim pta As Integer
        Dim intact_class As Integer 'Classification based on intact strength  
        Dim ave_spac_min As Double 'average spacing  
        Dim ave_spac_max As Double  'average spacing  
        Dim ave_per_min As Double 'average persistence  
        Dim ave_per_max As Double 'average persistence  
        Dim po_min As Double      'roughness angle  
        Dim po_max As Double      'roughness angle  
        Dim Ka_min As Double      'aperture  
        Dim Ka_max As Double      'aperture  
        Dim mean_Di_min As Double 'intact block size minimum  
        Dim mean_Di_max As Double 'intact block size maximum  
        Dim RQD_min As Double     'RQD value  
        Dim RQD_max As Double     'RQD value  
        Dim GIstruct As Double 'Geological structure catagory  
        Dim GIcond As Double    'conditions of surface  
        Dim calc_class As Double 'classification based on calculations (yardsticks)
        Dim Param38 As Double
        Dim Param39 As Double
        Dim Param40 As Double
        Dim Param41 As Double
        Dim Local_Count As Integer = -1
        Dim k As Integer = -1
        Try
            ' Every line gets vbCrLf appended, including the last one, so the final field of each
            ' record can always be found by searching for vbCrLf. If the file is empty, DataInLine
            ' stays Nothing, the first IndexOf below throws into the Catch, and no rows are added.
            Do While EOF(6) <> True
                NextLine = LineInput(6)
                Local_Count += 1
                DataInLine = DataInLine & NextLine & vbCrLf
            Loop
            ' Local_Count ends at the line count minus two. Since k starts at 0 and the loop stops
            ' once k exceeds Local_Count, a file of N lines yields N - 1 grid rows. For example, 5
            ' lines give 4 rows.
            Local_Count += -1
            FileClose(6)
            AllFileText = DataInLine
            k = 0
            i = 0
            Dim j As Integer

            Dim DataLine As String
            ' The first line is a header. It is skipped by moving i past its text and the two
            ' characters of vbCrLf.
            j = AllFileText.IndexOf(vbCrLf, i) '1st line is always a header line vbCrLf = carriage return
            DataLine = AllFileText.Substring(i, j - i)
            i = i + DataLine.Length + 2

            ' Each record holds 47 fields (or 42, without columns 42 to 46) in grid column order.
            ' Fields 0 to 40 end with a tab and the last field ends with vbCrLf.
            Do
                j = AllFileText.IndexOf(vbTab, i) 'line is delimited with tabs
                ' DataLine is the text from i up to j, so i moves to just past the tab. If a tab
                ' is missing, j is -1, Substring throws, and reading stops.
                DataLine = AllFileText.Substring(i, j - i)
                SCCODE = DataLine
                i += DataLine.Length + 1
                j = AllFileText.IndexOf(vbTab, i) 'line is delimited with tabs
                DataLine = AllFileText.Substring(i, j - i)
                SCNAME = DataLine
                i += DataLine.Length + 1
                j = AllFileText.IndexOf(vbTab, i) 'line is delimited with tabs
                DataLine = AllFileText.Substring(i, j - i)
                ' The text converts implicitly to the variable's type. A non-numeric field throws,
                ' which ends the import. Rows already added stay in the grid.
                LAYERS = DataLine
                i += DataLine.Length + 1
                j = AllFileText.IndexOf(vbTab, i) 'line is delimited with tabs
                DataLine = AllFileText.Substring(i, j - i)
                THICK = DataLine
                i += DataLine.Length + 1
                j = AllFileText.IndexOf(vbTab, i) 'line is delimited with tabs
                DataLine = AllFileText.Substring(i, j - i)
                Dc = DataLine
                i += DataLine.Length + 1
                j = AllFileText.IndexOf(vbTab, i) 'line is delimited with tabs
                DataLine = AllFileText.Substring(i, j - i)
                ALPHA_dist = DataLine
                i += DataLine.Length + 1
                j = AllFileText.IndexOf(vbTab, i) 'line is delimited with tabs
                DataLine = AllFileText.Substring(i, j - i)
                FrictMIN = DataLine
                i += DataLine.Length + 1
                j = AllFileText.IndexOf(vbTab, i) 'line is delimited with tabs
                DataLine = AllFileText.Substring(i, j - i)
                FrictMAX = DataLine
                i += DataLine.Length + 1
                j = AllFileText.IndexOf(vbTab, i) 'line is delimited with tabs
                DataLine = AllFileText.Substring(i, j - i)
                UCSfr_min = DataLine
                i += DataLine.Length + 1
                j = AllFileText.IndexOf(vbTab, i) 'line is delimited with tabs
                DataLine = AllFileText.Substring(i, j - i)
                UCSfr_max = DataLine
                i += DataLine.Length + 1
                j = AllFileText.IndexOf(vbTab, i) 'line is delimited with tabs
                DataLine = AllFileText.Substring(i, j - i)
                UCSin_min = DataLine
                i += DataLine.Length + 1
                j = AllFileText.IndexOf(vbTab, i) 'line is delimited with tabs
                DataLine = AllFileText.Substring(i, j - i)
                UCSin_max = DataLine
                i += DataLine.Length + 1
                j = AllFileText.IndexOf(vbTab, i) 'line is delimited with tabs
                DataLine = AllFileText.Substring(i, j - i)
                Param12 = DataLine
                i += DataLine.Length + 1
                j = AllFileText.IndexOf(vbTab, i) 'line is delimited with tabs
                DataLine = AllFileText.Substring(i, j - i)
                Param13 = DataLine
                i += DataLine.Length + 1
                j = AllFileText.IndexOf(vbTab, i) 'line is delimited with tabs
                DataLine = AllFileText.Substring(i, j - i)
                MIfr_min = DataLine
                i += DataLine.Length + 1
                j = AllFileText.IndexOf(vbTab, i) 'line is delimited with tabs
                DataLine = AllFileText.Substring(i, j - i)
                MIfr_max = DataLine
                i += DataLine.Length + 1
                j = AllFileText.IndexOf(vbTab, i) 'line is delimited with tabs
                DataLine = AllFileText.Substring(i, j - i)
                Zr_min = DataLine
                i += DataLine.Length + 1
                j = AllFileText.IndexOf(vbTab, i) 'line is delimited with tabs
                DataLine = AllFileText.Substring(i, j - i)
                Zr_max = DataLine
                i += DataLine.Length + 1
                j = AllFileText.IndexOf(vbTab, i) 'line is delimited with tabs
                DataLine = AllFileText.Substring(i, j - i)
                Weather_min = DataLine
                i += DataLine.Length + 1
                j = AllFileText.IndexOf(vbTab, i) 'line is delimited with tabs
                DataLine = AllFileText.Substring(i, j - i)
                Weather_max = DataLine
                i += DataLine.Length + 1
                j = AllFileText.IndexOf(vbTab, i) 'line is delimited with tabs
                DataLine = AllFileText.Substring(i, j - i)
                vp = DataLine
                i += DataLine.Length + 1
                j = AllFileText.IndexOf(vbTab, i) 'line is delimited with tabs
                DataLine = AllFileText.Substring(i, j - i)
                pta = DataLine
                i += DataLine.Length + 1
                j = AllFileText.IndexOf(vbTab, i) 'line is delimited with tabs
                DataLine = AllFileText.Substring(i, j - i)
                intact_class = DataLine
                i += DataLine.Length + 1
                j = AllFileText.IndexOf(vbTab, i) 'line is delimited with tabs
                DataLine = AllFileText.Substring(i, j - i)
                ave_spac_min = DataLine
                i += DataLine.Length + 1
                j = AllFileText.IndexOf(vbTab, i) 'line is delimited with tabs
                DataLine = AllFileText.Substring(i, j - i)
                ave_spac_max = DataLine
                i += DataLine.Length + 1
                j = AllFileText.IndexOf(vbTab, i) 'line is delimited with tabs
                DataLine = AllFileText.Substring(i, j - i)
                ave_per_min = DataLine
                i += DataLine.Length + 1
                j = AllFileText.IndexOf(vbTab, i) 'line is delimited with tabs
                DataLine = AllFileText.Substring(i, j - i)
                ave_per_max = DataLine
                i += DataLine.Length + 1
                j = AllFileText.IndexOf(vbTab, i) 'line is delimited with tabs
                DataLine = AllFileText.Substring(i, j - i)
                po_min = DataLine
                i += DataLine.Length + 1
                j = AllFileText.IndexOf(vbTab, i) 'line is delimited with tabs
                DataLine = AllFileText.Substring(i, j - i)
                po_max = DataLine
                i += DataLine.Length + 1
                j = AllFileText.IndexOf(vbTab, i) 'line is delimited with tabs
                DataLine = AllFileText.Substring(i, j - i)
                Ka_min = DataLine
                i += DataLine.Length + 1
                j = AllFileText.IndexOf(vbTab, i) 'line is delimited with tabs
                DataLine = AllFileText.Substring(i, j - i)
                Ka_max = DataLine
                i += DataLine.Length + 1
                j = AllFileText.IndexOf(vbTab, i) 'line is delimited with tabs
                DataLine = AllFileText.Substring(i, j - i)
                mean_Di_min = DataLine
                i += DataLine.Length + 1
                j = AllFileText.IndexOf(vbTab, i) 'line is delimited with tabs
                DataLine = AllFileText.Substring(i, j - i)
                mean_Di_max = DataLine
                i += DataLine.Length + 1
                j = AllFileText.IndexOf(vbTab, i) 'line is delimited with tabs
                DataLine = AllFileText.Substring(i, j - i)
                RQD_min = DataLine
                i += DataLine.Length + 1
                j = AllFileText.IndexOf(vbTab, i) 'line is delimited with tabs
                DataLine = AllFileText.Substring(i, j - i)
                RQD_max = DataLine
                i += DataLine.Length + 1
                j = AllFileText.IndexOf(vbTab, i) 'line is delimited with tabs
                DataLine = AllFileText.Substring(i, j - i)
                GIstruct = DataLine
                i += DataLine.Length + 1
                j = AllFileText.IndexOf(vbTab, i) 'line is delimited with tabs
                DataLine = AllFileText.Substring(i, j - i)
                GIcond = DataLine
                i += DataLine.Length + 1
                j = AllFileText.IndexOf(vbTab, i) 'line is delimited with tabs
                DataLine = AllFileText.Substring(i, j - i)
                calc_class = DataLine
                i += DataLine.Length + 1
                j = AllFileText.IndexOf(vbTab, i) 'line is delimited with tabs
                DataLine = AllFileText.Substring(i, j - i)
                Param38 = DataLine
                i += DataLine.Length + 1
                j = AllFileText.IndexOf(vbTab, i) 'line is delimited with tabs
                DataLine = AllFileText.Substring(i, j - i)
                Param39 = DataLine
                i += DataLine.Length + 1
                j = AllFileText.IndexOf(vbTab, i) 'line is delimited with tabs
                DataLine = AllFileText.Substring(i, j - i)
                Param40 = DataLine
                i += DataLine.Length + 1
                j = AllFileText.IndexOf(vbCrLf, i) 'last value ends the line
                DataLine = AllFileText.Substring(i, j - i)
                ' Field 41, then fields 42 to 46 where the record holds them.
                Dim LastFields() As Double = Array.ConvertAll(DataLine.Split(vbTab), Function(t) CDbl(t))
                Param41 = LastFields(0)
                i += DataLine.Length + 2
                k += 1

                ' The row is added only after all the fields have parsed, so a record that fails
                ' partway never leaves a half-filled row.
                DGR.Rows.Add()
                Dim row As Integer
                row = DGR.Rows.Count - 1 'last row to be added
                DGR.Item(0, row).Value = SCCODE
                DGR.Item(1, row).Value = SCNAME
                DGR.Item(2, row).Value = LAYERS
                DGR.Item(3, row).Value = THICK
                DGR.Item(4, row).Value = Dc
                DGR.Item(5, row).Value = ALPHA_dist
                DGR.Item(6, row).Value = FrictMIN
                DGR.Item(7, row).Value = FrictMAX
                DGR.Item(8, row).Value = UCSfr_min
                DGR.Item(9, row).Value = UCSfr_max
                DGR.Item(10, row).Value = UCSin_min
                DGR.Item(11, row).Value = UCSin_max
                DGR.Item(12, row).Value = Param12
                DGR.Item(13, row).Value = Param13
                DGR.Item(14, row).Value = MIfr_min
                DGR.Item(15, row).Value = MIfr_max
                DGR.Item(16, row).Value = Zr_min
                DGR.Item(17, row).Value = Zr_max
                DGR.Item(18, row).Value = Weather_min
                DGR.Item(19, row).Value = Weather_max
                DGR.Item(20, row).Value = vp
                DGR.Item(21, row).Value = pta
                DGR.Item(22, row).Value = intact_class
                DGR.Item(23, row).Value = ave_spac_min
                DGR.Item(24, row).Value = ave_spac_max
                DGR.Item(25, row).Value = ave_per_min
                DGR.Item(26, row).Value = ave_per_max
                DGR.Item(27, row).Value = po_min
                DGR.Item(28, row).Value = po_max
                DGR.Item(29, row).Value = Ka_min
                DGR.Item(30, row).Value = Ka_max
                DGR.Item(31, row).Value = mean_Di_min
                DGR.Item(32, row).Value = mean_Di_max
                DGR.Item(33, row).Value = RQD_min
                DGR.Item(34, row).Value = RQD_max
                DGR.Item(35, row).Value = GIstruct
                DGR.Item(36, row).Value = GIcond
                DGR.Item(37, row).Value = calc_class
                DGR.Item(38, row).Value = Param38
                DGR.Item(39, row).Value = Param39
                DGR.Item(40, row).Value = Param40
                DGR.Item(41, row).Value = Param41
                For c As Integer = 1 To LastFields.GetUpperBound(0)
                    DGR.Item(41 + c, row).Value = LastFields(c)
                Next

                If k > Local_Count Then GoTo jump2
            Loop
        Catch ex As Exception

        End Try
jump2:
        UpdateDGRuserRowHeaders()

        Try
            Dim max_y = DGR.Rows.Count - 1
            Dim max_x = DSuserCodeUsage.GetUpperBound(0)
            ReDim Preserve DSuserCodeUsage(max_x, max_y)
        Catch ex As Exception

        End Try
jump1:
    End Sub

    Private Sub BTN_SaveDatabase_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTN_SaveDatabase.Click
        Dim proceed As Integer

        Dim FinalFile As String = ParentDirectory & "TXTdata\SoilCodeDatabase.txt"
        Dim msg As String
        msg = "This action will alter permanent design approach in database: " & vbCrLf
        msg = msg & FinalFile & vbCrLf
        msg = msg & vbCrLf & "Do you want to proceed?"
        proceed = MsgBox(msg, MsgBoxStyle.OkCancel, MyProgName & ": WARNING")

        Try
            ' File number 6, which the import uses for this file, is released whatever the answer
            ' to the prompt.
            FileClose(6)
        Catch ex As Exception

        End Try

        Try
            FinalFile = ParentDirectory
            FinalFile = FinalFile & "TXTdata\SoilCodeDatabase.txt"
        Catch ex As Exception

        End Try

        ' The file is written only on OK. If the save throws, the error message is shown to the
        ' user.
        If proceed = MsgBoxResult.Ok Then

            Try
                SaveExternalUserCodes(FinalFile)
            Catch ex As Exception
                MsgBox(ex.Message, MsgBoxStyle.Exclamation, MyProgName & ": WARNING")
            End Try

        End If

    End Sub

End Class
