Module MOD_ScratchWriter

    ''' <summary>
    ''' The calculation's running log. WriteMsg appends a line (with a stage, the line is marked with
    ''' the stage's name); StartFile opens the log file of a design section in the temporary folder and
    ''' CloseFile closes it. Lines written while no file is open are kept in Text only.
    ''' </summary>
    Public Class ScratchWriter
        Public Text As New System.Text.StringBuilder
        Public FileName As String = ""
        Private MyFile As IO.StreamWriter

        Public Sub StartFile(ByVal DSindex As Integer)
            CloseFile()
            FileName = IO.Path.Combine(IO.Path.GetTempPath(), MyProgName & "_DS" & CStr(DSindex) & "_scratch.txt")
            MyFile = New IO.StreamWriter(FileName, False)
            WriteMsg(MyProgName & " calculation log, design section " & CStr(DSindex) & ", " & Now.ToString)
        End Sub

        Public Sub CloseFile()
            If MyFile IsNot Nothing Then
                MyFile.Close()
                MyFile = Nothing
            End If
        End Sub

        Public Sub WriteMsg(ByVal Msg As String, Optional ByVal iStage As Integer = -1, Optional ByRef P3 As MOD_3D_Project.Project3D_Deep = Nothing)
            If iStage >= 0 Then WriteStageNumber(iStage, P3)
            Text.AppendLine(Msg)
            If MyFile IsNot Nothing Then MyFile.WriteLine(Msg)
        End Sub

        Public Sub WriteStageNumber(ByVal iStage As Integer, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            WriteMsg("---- Stage " & CStr(iStage) & " ----")
        End Sub

        ''' <summary>Writes the factors of one case of a soil code as a table, a line a row.</summary>
        Public Sub WriteSoilCodeCaseTable(ByRef Code As MOD_SoilCodes.General_SoilCode, ByVal CaseIndex As Integer)
            Dim s(,) As String = Nothing
            GenerateSoilCodeCaseTableVertical(s, Code.S(CaseIndex), True, Code.Name, True, True, True, True, False)
            If s Is Nothing Then Exit Sub
            For i As Integer = 0 To s.GetUpperBound(0)
                Dim Row As String = ""
                For j As Integer = 0 To s.GetUpperBound(1)
                    Row &= If(j = 0, "", vbTab) & s(i, j)
                Next
                WriteMsg(Row)
            Next
        End Sub
    End Class

End Module
