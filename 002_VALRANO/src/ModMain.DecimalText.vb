Partial Module ModMain

    ''' <summary>
    ''' Makes the numbers in a text written with the decimal mark TextSeparator readable in the
    ''' current culture: each TextSeparator becomes the culture's decimal separator. Nothing
    ''' changes where both are the same.
    ''' </summary>
    Public Sub Smart_DecimalStringReplace(ByRef Text As String, ByVal TextSeparator As String)
        If String.IsNullOrEmpty(Text) OrElse String.IsNullOrEmpty(TextSeparator) Then Exit Sub
        Dim CultureSeparator As String = Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
        If CultureSeparator = TextSeparator Then Exit Sub
        Text = Text.Replace(TextSeparator, CultureSeparator)
    End Sub

End Module
