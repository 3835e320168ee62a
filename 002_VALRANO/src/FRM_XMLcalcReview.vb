''' <summary>
''' Shows the equation rows of a calculation report and saves them as an HTML page (FileName in
''' Folder). The dialog opens itself.
''' </summary>
Friend Class FRM_XMLcalcReview

    Public Sub New(ByVal Mode As Integer, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByVal Folder As String, ByVal FileName As String)
        InitializeComponent()
        TXT_Report.Text = WriteHtml(MyXML, Folder, FileName)
        Me.Text &= " - " & IO.Path.Combine(Folder, FileName)
        Me.ShowDialog()
    End Sub

    ''' <summary>Saves the rows of MyXML as an HTML page (FileName in Folder) and returns them as plain text.</summary>
    Friend Shared Function WriteHtml(ByRef MyXML As MOD_XmlResults.MyXML_Result, ByVal Folder As String, ByVal FileName As String) As String
        Dim Html As New System.Text.StringBuilder("<html><body>")
        Dim Txt As New System.Text.StringBuilder
        If MyXML IsNot Nothing Then
            For Each Row As String In MyXML.MyRow
                Html.Append("<p>" & RowTo(Row, True) & "</p>")
                Txt.AppendLine(RowTo(Row, False))
            Next
        End If
        Html.Append("</body></html>")
        Try
            IO.Directory.CreateDirectory(Folder)
            IO.File.WriteAllText(IO.Path.Combine(Folder, FileName), Html.ToString)
        Catch ex As Exception
        End Try
        Return Txt.ToString
    End Function

    ''' <summary>One report row as HTML (subscripts, exponents, fractions) or as plain text.</summary>
    Private Shared Function RowTo(ByVal Row As String, ByVal AsHtml As Boolean) As String
        Try
            Return Render(XElement.Parse(Row), AsHtml)
        Catch ex As Exception
            Return Row
        End Try
    End Function

    Private Shared Function Render(ByVal El As XElement, ByVal AsHtml As Boolean) As String
        Dim V As String = If(CStr(El.Attribute("v")), "")
        Dim T As String = If(AsHtml, Net.WebUtility.HtmlEncode(V), V)
        Select Case El.Name.LocalName
            Case "x" : Return T
            Case "s" : Return If(AsHtml, "<sub>" & T & "</sub>", "_" & T)
            Case "e" : Return If(AsHtml, "<sup>" & T & "</sup>", "^" & T)
            Case "img" : Return If(AsHtml, "<img src=""" & T & """>", "[image " & T & "]")
            Case "f" : Return "(" & Render(El.Element("n"), AsHtml) & ") / (" & Render(El.Element("d"), AsHtml) & ")"
        End Select
        Dim S As String = ""
        For Each C As XElement In El.Elements
            S &= Render(C, AsHtml)
        Next
        Return S
    End Function

    Private Sub BTN_Close_Click(sender As Object, e As EventArgs) Handles BTN_Close.Click
        Me.Close()
    End Sub

End Class
