' Keeps a list of warnings in an XML file and turns a single warning into a readable text report.
' WriteXMLlist wraps a list in one element named by the caller and asks each warning to write
' itself through WriteToXML. ReadXMLlist reverses this: it takes the child nodes of that element
' and fills one new warning per node through ReadXML. GenerateReportString builds a text block
' from the current fields, in English or Italian depending on LangNumber, and Copy moves every
' field from one warning into another.
Partial Module MOD_Warnings
    Partial Public Class Warning

        ''' <summary>
        ''' Assigns each field of W1 onto W2 one by one, overwriting all of W2's listed fields, and
        ''' ignores the instance it is called on. W2 must already exist, because only its fields are
        ''' set.
        ''' </summary>
        Public Sub Copy(ByRef W1 As Warning, ByRef W2 As Warning)
            W2.BaseID = W1.BaseID
            W2.Type = W1.Type
            W2.Name = W1.Name
            W2.Subject = W1.Subject
            W2.SubjectType = W1.SubjectType
            W2.AnalysisType = W1.AnalysisType
            W2.Description = W1.Description
            W2.Recommend = W1.Recommend
            W2.ActionDirection = W1.ActionDirection
            W2.MyU = W1.MyU
            W2.ValueRec = W1.ValueRec
            W2.UnitType = W1.UnitType
            W2.Comparison = W1.Comparison
            W2.ActionLauches = W1.ActionLauches
            W2.DSindex = W1.DSindex
            W2.WLindex = W1.WLindex
            W2.Index = W1.Index
            W2.StageNo = W1.StageNo

            W2.Value = W1.Value
            W2.Critical = W1.Critical
            W2.Vital = W1.Vital
            W2.IsResolved = W1.IsResolved
        End Sub
        ''' <summary>
        ''' Any LangNumber other than 1 gives English text and 1 gives Italian. For example, iWar =
        ''' 3, Vital = True, StageNo = 2 and WLindex = 0 begin with "Warning number: 3, warning is
        ''' critical." followed by "Applies to stage number 2,  left wall.".
        ''' </summary>
        Public Function GenerateReportString(ByRef iWar As Integer) As String
            Dim s As String
            If LangNumber <> 1 Then
                s = "Warning number: " & CStr(iWar)
                If Vital Then
                    s = s & ", warning is critical." & vbCrLf
                Else
                    s = s & ", warning is general recommendation." & vbCrLf
                End If
                s = s & "Applies to "
                ' A negative StageNo means the warning covers every stage, so no number is
                ' printed.
                If StageNo >= 0 Then
                    s = s & "stage number " & StageNo
                Else
                    s = s & "all stages"
                End If
                ' Only 0 and 1 name a wall and a negative value means all walls. Any other value,
                ' such as 2, adds no wall text before the line break.
                If WLindex >= 0 Then
                    If WLindex = 0 Then
                        s = s & ",  left wall."
                    End If
                    If WLindex = 1 Then
                        s = s & ", right wall."
                    End If
                Else
                    s = s & ", all walls."
                End If
                s = s & vbCrLf
                s = s & "Description: " & Description & vbCrLf
                s = s & "Current value= " & Value & vbCrLf
                s = s & "Recommended value " & ValueRec & vbCrLf
                s = s & "Suggested action: " & Recommend & vbCrLf
                ' A negative Index leaves out the item line completely.
                If Index >= 0 Then
                    s = s & "Applies to item index " & Index & vbCrLf
                Else
                End If
                ' The English report ends with an extra blank line, which separates reports when
                ' several are joined. The Italian branch does not add it.
                s = s & vbCrLf
            Else
                s = "Avviso numero: " & CStr(iWar)
                If Vital Then
                    s = s & ", l’avviso è critico." & vbCrLf
                Else
                    s = s & ", l’avviso è una raccomandazione generale." & vbCrLf
                End If
                ' This branch mirrors the English one above. It uses the same StageNo, WLindex and
                ' Index tests, so any change to those rules must be made in both branches.
                s = s & "Relativo "
                If StageNo >= 0 Then
                    s = s & "alla fase nr. " & StageNo
                Else
                    s = s & "a tutte le fasi "
                End If
                If WLindex >= 0 Then
                    If WLindex = 0 Then
                        s = s & ", paratia sinistra."
                    End If
                    If WLindex = 1 Then
                        s = s & ", paratia destra."
                    End If
                Else
                    s = s & ", entrambe le paratie."
                End If
                s = s & vbCrLf
                s = s & "Descrizione: " & Description & vbCrLf
                s = s & "Valore attuale = " & Value & vbCrLf
                s = s & "Valore raccomandato " & ValueRec & vbCrLf
                s = s & "Azione consigliata: " & Recommend & vbCrLf
                If Index >= 0 Then
                    s = s & "Relativo all’oggetto di indice " & Index & vbCrLf
                Else
                End If
            End If

            Return s

        End Function

        ''' <summary>
        ''' GENNAME sets the wrapper element's name, and the reader is given that element's child
        ''' nodes.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef w As System.Xml.XmlWriter, ByRef L As List(Of Warning), ByRef GENNAME As String)
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", "List")
            ' Starts at -1 so the first warning gets ID 0. Each ID is therefore the warning's
            ' position in L, and the Integer is converted to the String parameter.
            Dim ik As Integer = -1
            For Each it In L
                ik = ik + 1
                it.WriteToXML(w, ik)
            Next
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Empties L first, so the result holds only what wn contains, in document order. Child
        ''' nodes with a name other than "Warning" are skipped, and the ID attribute is not read.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wn As System.Xml.XmlNodeList, ByRef L As List(Of Warning))
            L.Clear()
            For Each node As System.Xml.XmlNode In wn
                Select Case (node.LocalName)
                    Case "Warning"
                        Dim an As New Warning
                        an.ReadXML(node.ChildNodes)
                        L.Add(an)
                End Select

            Next
        End Sub
        ''' <summary>
        ''' Writes each value as its own child element. Numbers and booleans go through CStr, so
        ''' ReadXML can convert them back with CInt, CDbl and CBool.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As System.Xml.XmlWriter, ByRef ID As String)
            w.WriteStartElement("Warning")
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("BaseID", BaseID)
            w.WriteElementString("Type", Type)
            w.WriteElementString("Name", Name)
            w.WriteElementString("Subject", Subject)
            w.WriteElementString("SubjectType", SubjectType)
            w.WriteElementString("AnalysisType", AnalysisType)
            w.WriteElementString("Description", Description)
            w.WriteElementString("Recommend", Recommend)
            w.WriteElementString("ActionDirection", CStr(ActionDirection))
            w.WriteElementString("MyU", CStr(MyU))
            w.WriteElementString("ValueRec", ValueRec)
            w.WriteElementString("UnitType", UnitType)
            w.WriteElementString("Comparison", Comparison)

            w.WriteElementString("ActionLauches", CStr(ActionDirection))

            w.WriteElementString("DSindex", CStr(DSindex))
            w.WriteElementString("WLindex", CStr(WLindex))
            w.WriteElementString("Index", CStr(Index))
            w.WriteElementString("StageNo", CStr(StageNo))

            w.WriteElementString("Value", CStr(Value))
            w.WriteElementString("Critical", CStr(Critical))
            w.WriteElementString("Vital", CStr(Vital))
            w.WriteElementString("IsResolved", CStr(IsResolved))
            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Fields whose element is missing keep their current values, and unknown element names are
        ''' ignored. A value that cannot be converted, such as non-numeric text for an Integer
        ''' field, makes CInt or CDbl throw, which stops the read partway.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As System.Xml.XmlNodeList)
            For Each node As System.Xml.XmlNode In wn
                Select Case (node.LocalName)
                    Case "BaseID"
                        BaseID = CInt(node.InnerText)
                    Case "Type"
                        Type = CInt(node.InnerText)
                    Case "Name"
                        Name = node.InnerText
                    Case "Subject"
                        Subject = node.InnerText
                    Case "SubjectType"
                        SubjectType = CDbl(node.InnerText)
                    Case "AnalysisType"
                        AnalysisType = CInt(node.InnerText)
                    Case "Description"
                        Description = node.InnerText
                    Case "Recommend"
                        Recommend = node.InnerText
                    Case "ActionDirection"
                        ActionDirection = CDbl(node.InnerText)
                    Case "MyU"
                        MyU = CInt(node.InnerText)
                    Case "ValueRec"
                        ValueRec = node.InnerText
                    Case "UnitType"
                        UnitType = node.InnerText
                    Case "Comparison"
                        Comparison = node.InnerText
                    Case "ActionLauches"
                        ActionDirection = CDbl(node.InnerText)
                    Case "DSindex"
                        DSindex = CInt(node.InnerText)
                    Case "WLindex"
                        WLindex = CInt(node.InnerText)
                    Case "Index"
                        Index = CInt(node.InnerText)
                    Case "StageNo"
                        StageNo = CInt(node.InnerText)
                    Case "Value"
                        Value = CStr(node.InnerText)
                    Case "Critical"
                        ' CBool accepts the "True" and "False" text that CStr wrote for these
                        ' flags.
                        Critical = CBool(node.InnerText)
                    Case "Vital"
                        Vital = CBool(node.InnerText)
                    Case "IsResolved"
                        IsResolved = CBool(node.InnerText)
                End Select
            Next
        End Sub
    End Class

End Module
