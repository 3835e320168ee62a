
''' <summary>
''' Texts of the forms in other languages. AddControlFormToXml records a form's control texts into
''' a translation document (one &lt;Form Name=...&gt; element holding &lt;Control Name= Text=&gt;
''' elements); InitFormLocale puts the texts of the current language (LangNumber) back on a form
''' from the document of that language, ParentDirectory\TXTdata\Language\Forms{LangNumber}.xml.
''' Language 0 is the forms' own (designer) text.
''' </summary>
Module MOD_Localization

    ''' <summary>
    ''' Caches the document of language LocaleDocLang; the start value -1 matches no language, so
    ''' the first call of CurrentLocaleDoc always loads.
    ''' </summary>
    Private LocaleDoc As Xml.XmlDocument
    Private LocaleDocLang As Integer = -1

    Private Function LocaleFile(ByVal LanguageN As Integer) As String
        Return IO.Path.Combine(ParentDirectory, "TXTdata", "Language", "Forms" & LanguageN & ".xml")
    End Function

    Private Function CurrentLocaleDoc() As Xml.XmlDocument
        ' Reloads only when LangNumber has changed since the last call. A missing or unreadable
        ' file leaves Nothing cached, and it is not retried until the language changes.
        If LocaleDocLang <> LangNumber Then
            LocaleDocLang = LangNumber
            LocaleDoc = Nothing
            Dim FileName As String = LocaleFile(LangNumber)
            If IO.File.Exists(FileName) Then
                Try
                    Dim D As New Xml.XmlDocument
                    D.Load(FileName)
                    LocaleDoc = D
                Catch ex As Exception
                    LocaleDoc = Nothing
                End Try
            End If
        End If
        Return LocaleDoc
    End Function

    ''' <summary>Sets the texts of F and its controls to the current language, where the table has them.</summary>
    Public Sub InitFormLocale(ByVal F As Control)
        If F Is Nothing OrElse LangNumber = 0 Then Exit Sub
        Dim D As Xml.XmlDocument = CurrentLocaleDoc()
        If D Is Nothing OrElse D.DocumentElement Is Nothing Then Exit Sub
        Dim FormNode As Xml.XmlElement = Nothing
        ' The first Form element whose Name matches F.Name is used; later elements with the same
        ' name are ignored.
        For Each N As Xml.XmlNode In D.DocumentElement.ChildNodes
            Dim E As Xml.XmlElement = TryCast(N, Xml.XmlElement)
            If E IsNot Nothing AndAlso E.GetAttribute("Name") = F.Name Then FormNode = E : Exit For
        Next
        If FormNode Is Nothing Then Exit Sub
        Dim Texts As New Dictionary(Of String, String)
        For Each N As Xml.XmlNode In FormNode.ChildNodes
            Dim E As Xml.XmlElement = TryCast(N, Xml.XmlElement)
            ' Elements without a Text attribute are skipped. When a name repeats, the later
            ' element overwrites the earlier one in the dictionary.
            If E IsNot Nothing AndAlso E.HasAttribute("Text") Then Texts(E.GetAttribute("Name")) = E.GetAttribute("Text")
        Next
        ' The form's own caption is stored on the Form element, not on a Control child.
        If FormNode.HasAttribute("Text") Then F.Text = FormNode.GetAttribute("Text")
        ApplyTexts(F, Texts)
    End Sub

    Private Sub ApplyTexts(ByVal C As Control, ByVal Texts As Dictionary(Of String, String))
        ' Recurses through every container level, so lookup is by name alone: equally named
        ' controls in different containers get the same text.
        For Each Child As Control In C.Controls
            Dim T As String = Nothing
            If Child.Name <> "" AndAlso Texts.TryGetValue(Child.Name, T) Then Child.Text = T
            ' ToolStrip items are not in Controls, so their texts are reached through Items.
            Dim TS As ToolStrip = TryCast(Child, ToolStrip)
            If TS IsNot Nothing Then ApplyItemTexts(TS.Items, Texts)
            ApplyTexts(Child, Texts)
        Next
    End Sub

    Private Sub ApplyItemTexts(ByVal Items As ToolStripItemCollection, ByVal Texts As Dictionary(Of String, String))
        For Each Item As ToolStripItem In Items
            Dim T As String = Nothing
            If Item.Name <> "" AndAlso Texts.TryGetValue(Item.Name, T) Then Item.Text = T
            ' Recursing into DropDownItems reaches submenu items at any depth.
            Dim DD As ToolStripDropDownItem = TryCast(Item, ToolStripDropDownItem)
            If DD IsNot Nothing Then ApplyItemTexts(DD.DropDownItems, Texts)
        Next
    End Sub

    ''' <summary>Records the texts of F and its controls under node, for translation.</summary>
    Public Sub AddControlFormToXml(ByVal F As Control, ByRef xDoc As Xml.XmlDocument, ByRef node As Xml.XmlElement)
        If F Is Nothing OrElse xDoc Is Nothing OrElse node Is Nothing Then Exit Sub
        Dim FormNode As Xml.XmlElement = xDoc.CreateElement("Form")
        FormNode.SetAttribute("Name", F.Name)
        FormNode.SetAttribute("Text", F.Text)
        node.AppendChild(FormNode)
        AddControlsToXml(F, xDoc, FormNode)
    End Sub

    Private Sub AddControlsToXml(ByVal C As Control, ByVal xDoc As Xml.XmlDocument, ByVal FormNode As Xml.XmlElement)
        For Each Child As Control In C.Controls
            ' Unnamed and empty-text controls and any TextBoxBase are left out, so they get no
            ' Control element.
            If Child.Name <> "" AndAlso Child.Text <> "" AndAlso Not TypeOf Child Is TextBoxBase Then
                AddText(xDoc, FormNode, Child.Name, Child.Text)
            End If
            Dim TS As ToolStrip = TryCast(Child, ToolStrip)
            If TS IsNot Nothing Then AddItemsToXml(TS.Items, xDoc, FormNode)
            ' Children are visited even when the parent's own text was not recorded.
            AddControlsToXml(Child, xDoc, FormNode)
        Next
    End Sub

    Private Sub AddItemsToXml(ByVal Items As ToolStripItemCollection, ByVal xDoc As Xml.XmlDocument, ByVal FormNode As Xml.XmlElement)
        For Each Item As ToolStripItem In Items
            ' ToolStrip items are recorded under the same Form element as the controls, so
            ' ApplyTexts and ApplyItemTexts share one name table.
            If Item.Name <> "" AndAlso Item.Text <> "" Then AddText(xDoc, FormNode, Item.Name, Item.Text)
            Dim DD As ToolStripDropDownItem = TryCast(Item, ToolStripDropDownItem)
            If DD IsNot Nothing Then AddItemsToXml(DD.DropDownItems, xDoc, FormNode)
        Next
    End Sub

    Private Sub AddText(ByVal xDoc As Xml.XmlDocument, ByVal FormNode As Xml.XmlElement, ByVal Name As String, ByVal Text As String)
        ' One Control element per text. Repeated names are appended again, and on loading the last
        ' of them wins.
        Dim E As Xml.XmlElement = xDoc.CreateElement("Control")
        E.SetAttribute("Name", Name)
        E.SetAttribute("Text", Text)
        FormNode.AppendChild(E)
    End Sub

End Module
