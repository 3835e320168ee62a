''' <summary>
''' Numbered message table (lstr(n)) of the user interface and the reports, in the language
''' LangNumber. The texts of the table are not part of this source: each entry holds a plain
''' placeholder that names its number until LoadLanguageTable reads a table file.
''' </summary>
Module Reports

    Public Const LSTR_COUNT As Integer = 6000

    Public lstr() As String = PlaceholderTable()

    Private Function PlaceholderTable() As String()
        Dim T(LSTR_COUNT) As String
        For i As Integer = 0 To LSTR_COUNT
            T(i) = "Message " & i
        Next
        Return T
    End Function

    ''' <summary>
    ''' Reads a table file of lines "number<TAB>text" (ParentDirectory\TXTdata\Language\LangN.txt)
    ''' into lstr; numbers that the file does not give keep their placeholder.
    ''' </summary>
    Public Function LoadLanguageTable(ByVal LanguageN As Integer) As Boolean
        Dim FileName As String = IO.Path.Combine(ParentDirectory, "TXTdata", "Language", "Lang" & LanguageN & ".txt")
        If Not IO.File.Exists(FileName) Then Return False
        For Each Line As String In IO.File.ReadAllLines(FileName, Text.Encoding.UTF8)
            Dim k As Integer = Line.IndexOf(ControlChars.Tab)
            If k <= 0 Then Continue For
            Dim n As Integer
            If Integer.TryParse(Line.Substring(0, k), n) AndAlso n >= 0 AndAlso n <= LSTR_COUNT Then
                lstr(n) = Line.Substring(k + 1).Replace("\n", vbCrLf)
            End If
        Next
        Return True
    End Function

End Module
