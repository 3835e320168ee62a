' Moves the waler analysis results and the wale setup data between the in-memory objects and XML.
' ReadXMLresults rebuilds MyWaler's overall maxima and one stage-result entry per stage element,
' in document order. Each writer emits an element named by the caller, carrying an ID attribute
' and one child element per field. Each reader walks a node list, matches child element names
' against the same field names and skips any others. Numbers and flags are written with CStr and
' read back with CDbl, CBool or CInt, so text written under one culture should be read under the
' same culture.
Option Strict Off
Option Explicit On
Imports System.Xml
Imports VALRANO.MOD_XmlResults
Imports VALRANO.MOD_XML
Partial Module MOD_Wales3D
    '''<summary>
    '''PART C:  Waler Analysis
    ''' </summary>
    Partial Class WaleSegment

        ''' <summary>
        ''' Fills MyWaler from the children of a results element, setting scalar maxima directly and
        ''' building the RES stage array as stage elements are met.
        ''' </summary>
        Public Sub ReadXMLresults(ByRef wn As XmlNodeList)
            ' RES is cleared first so that reading results again starts a new stage list instead
            ' of adding to the stages from an earlier read.
            MyWaler.RES = Nothing
            ' NS holds the index of the last stage added; starting at -1 makes the first stage
            ' land at index 0.
            Dim NS = -1
            For Each mi As XmlNode In wn
                Dim st = mi.LocalName
                Select Case st
                    Case "x" : ReadDoubleArrayFromXML(mi, MyWaler.x)
                    Case "y" : ReadDoubleArrayFromXML(mi, MyWaler.y)
                    Case "l" : ReadDoubleArrayFromXML(mi, MyWaler.l)
                    ' Only iSTRmax is converted explicitly here; the other scalar assignments rely
                    ' on Option Strict Off to convert the text, and they throw if the text cannot
                    ' be converted to the field's type.
                    Case "iSTRmax" : MyWaler.iSTRmax = CInt((mi.InnerText))
                    Case "MMax" : MyWaler.MMax = mi.InnerText
                    Case "Pmax" : MyWaler.Pmax = mi.InnerText
                    Case "QLmax" : MyWaler.QLmax = mi.InnerText
                    Case "StressCheckMax" : MyWaler.StressCheckMax = mi.InnerText
                    Case "StressCheckMaxM" : MyWaler.StressCheckMaxM = mi.InnerText
                    Case "StressCheckMaxV" : MyWaler.StressCheckMaxV = mi.InnerText
                    Case "Vmax" : MyWaler.Vmax = mi.InnerText
                    Case "Wmax" : MyWaler.Wmax = (mi.InnerText)
                    ' Each stage element grows RES by one slot and keeps the earlier entries. For
                    ' example, three stage elements give RES(0), RES(1) and RES(2) in document
                    ' order, and each element's children fill only its own slot.
                    Case "WalerBeamStageResults" : NS = NS + 1
                        ReDim Preserve MyWaler.RES(NS)
                        ' A stage child with an unrecognised name is ignored, and a field with no
                        ' matching child keeps whatever the new slot already holds.
                        For Each vi As XmlNode In mi.ChildNodes
                            Dim sz = vi.LocalName
                            Select Case sz

                                Case "DYmax" : MyWaler.RES(NS).DYmax = (vi.InnerText)
                                Case "ImaxDY" : MyWaler.RES(NS).ImaxDY = (vi.InnerText)
                                Case "ImaxM" : MyWaler.RES(NS).ImaxM = (vi.InnerText)
                                Case "ImaxV" : MyWaler.RES(NS).ImaxV = (vi.InnerText)

                                Case "iSTRmaxM" : MyWaler.RES(NS).iSTRmaxM = (vi.InnerText)
                                Case "iSTRmaxV" : MyWaler.RES(NS).iSTRmaxV = (vi.InnerText)

                                Case "Mmax" : MyWaler.RES(NS).Mmax = CDbl((vi.InnerText))
                                Case "Vmax" : MyWaler.RES(NS).Vmax = CDbl((vi.InnerText))

                                Case "StressCheckMax" : MyWaler.RES(NS).StressCheckMax = CDbl((vi.InnerText))
                                Case "StressCheckMaxM" : MyWaler.RES(NS).StressCheckMaxM = CDbl((vi.InnerText))
                                Case "StressCheckMaxV" : MyWaler.RES(NS).StressCheckMaxV = CDbl((vi.InnerText))
                                Case "QLmax" : MyWaler.RES(NS).QLmax = CDbl((vi.InnerText))

                                ' The array-valued stage fields are filled by
                                ' ReadDoubleArrayFromXML, which receives the whole child node
                                ' rather than its text.
                                Case "DYI" : ReadDoubleArrayFromXML(vi, MyWaler.RES(NS).DYI)
                                Case "DYJ" : ReadDoubleArrayFromXML(vi, MyWaler.RES(NS).DYJ)
                                Case "FS" : ReadDoubleArrayFromXML(vi, MyWaler.RES(NS).FS)
                                Case "Lub" : ReadDoubleArrayFromXML(vi, MyWaler.RES(NS).Lub)
                                Case "Lux" : ReadDoubleArrayFromXML(vi, MyWaler.RES(NS).Lux)
                                Case "Luy" : ReadDoubleArrayFromXML(vi, MyWaler.RES(NS).Luy)
                                Case "MI" : ReadDoubleArrayFromXML(vi, MyWaler.RES(NS).MI)
                                Case "MJ" : ReadDoubleArrayFromXML(vi, MyWaler.RES(NS).MJ)
                                Case "McapL" : ReadDoubleArrayFromXML(vi, MyWaler.RES(NS).McapL)
                                Case "McapR" : ReadDoubleArrayFromXML(vi, MyWaler.RES(NS).McapR)
                                Case "VcapL" : ReadDoubleArrayFromXML(vi, MyWaler.RES(NS).VcapL)
                                Case "VcapR" : ReadDoubleArrayFromXML(vi, MyWaler.RES(NS).VcapR)
                                Case "PI" : ReadDoubleArrayFromXML(vi, MyWaler.RES(NS).PI)
                                Case "PJ" : ReadDoubleArrayFromXML(vi, MyWaler.RES(NS).PJ)
                                Case "VI" : ReadDoubleArrayFromXML(vi, MyWaler.RES(NS).VI)
                                Case "VJ" : ReadDoubleArrayFromXML(vi, MyWaler.RES(NS).VJ)
                                Case "QL" : ReadDoubleArrayFromXML(vi, MyWaler.RES(NS).QL)
                                Case "wi" : ReadDoubleArrayFromXML(vi, MyWaler.RES(NS).wi)
                                Case "wj" : ReadDoubleArrayFromXML(vi, MyWaler.RES(NS).wj)
                                Case "StressCheck" : ReadDoubleArrayFromXML(vi, MyWaler.RES(NS).StressCheck)
                                Case "StressCheckV" : ReadDoubleArrayFromXML(vi, MyWaler.RES(NS).StressCheckV)
                                Case "StressCheckM" : ReadDoubleArrayFromXML(vi, MyWaler.RES(NS).StressCheckM)

                                ' The nested MyXML block is handed to MyXML_Result.ReadXMLArray as
                                ' a child node list, which fills the stage's MyXML member.
                                Case "MyXML" : MyXML_Result.ReadXMLArray(vi.ChildNodes, MyWaler.RES(NS).MyXML)
                            End Select
                        Next
                End Select

            Next

        End Sub
        ''' <summary>
        ''' Writes the four location fields under a caller-named element.
        ''' ReadHYDwaleLocationDataToXML expects exactly these child names.
        ''' </summary>
        Public Sub WriteHYDwaleLocationDataToXML(ByRef wn As XmlWriter, ByRef GENNAME As String, ByRef ID As String, ByRef hs As HYDwaleLocationData)

            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", ID)
            ' The two flags are written as CStr text of Booleans so that CBool can parse them on
            ' reading.
            wn.WriteElementString("OptLocateFromEnd", CStr(hs.OptLocateFromEnd))
            wn.WriteElementString("IsOnlyJoint", CStr(hs.IsOnlyJoint))
            wn.WriteElementString("xStart", CStr(hs.xStart))
            wn.WriteElementString("Lhyd", CStr(hs.Lhyd))
            wn.WriteEndElement()

        End Sub
        ''' <summary>
        ''' Copies matching child values into hs. Any field whose element is absent keeps its
        ''' current value, and any unknown element is skipped.
        ''' </summary>
        Public Sub ReadHYDwaleLocationDataToXML(ByRef wn As XmlNodeList, ByRef hs As HYDwaleLocationData)


            For Each MI As XmlNode In wn
                Select Case MI.LocalName
                    Case "OptLocateFromEnd" : hs.OptLocateFromEnd = CBool(MI.InnerText)
                    Case "IsOnlyJoint" : hs.IsOnlyJoint = CBool(MI.InnerText)
                    Case "xStart" : hs.xStart = CDbl(MI.InnerText)
                    Case "Lhyd" : hs.Lhyd = CDbl(MI.InnerText)


                End Select
            Next

        End Sub
        ''' <summary>
        ''' Writes a segment's type, two lengths, two end nodes and two joint flags. ReadHYDsegToXML
        ''' reads these back by the same element names.
        ''' </summary>
        Public Sub WriteHYDsegToXML(ByRef wn As XmlWriter, ByRef GENNAME As String, ByRef ID As String, ByRef hs As HYDwaleSEG)

            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", ID)

            wn.WriteElementString("Type", CStr(hs.Type))
            wn.WriteElementString("L1", CStr(hs.L1))
            wn.WriteElementString("L2", CStr(hs.L2))
            ' Both end nodes are written through WriteNode3ToXML under the names NN1 and NN2.
            ' ReadNodeFromXML reads them back under those names.
            WriteNode3ToXML(wn, hs.NN1, "NN1", "node3")
            WriteNode3ToXML(wn, hs.NN2, "NN2", "node3")
            wn.WriteElementString("JointStart_Free", CStr(hs.JointStart_Free))
            wn.WriteElementString("JointEnd_Free", CStr(hs.JointEnd_Free))


            wn.WriteEndElement()

        End Sub
        ''' <summary>
        ''' Reads the segment fields back by element name. It uses an If chain in place of Select
        ''' Case but applies the same name matching, and it leaves unmatched fields of hs unchanged.
        ''' </summary>
        Public Sub ReadHYDsegToXML(ByRef wn As XmlNodeList, ByRef hs As HYDwaleSEG)

            For Each MI As XmlNode In wn

                Dim st = MI.LocalName
                If (st = "Type") Then
                    hs.Type = CInt(MI.InnerText)
                ElseIf (st = "L1") Then
                    hs.L1 = CDbl(MI.InnerText)
                ElseIf (st = "L2") Then
                    hs.L2 = CDbl(MI.InnerText)
                ElseIf (st = "NN1") Then
                    ReadNodeFromXML(MI, hs.NN1)
                ElseIf (st = "NN2") Then
                    ReadNodeFromXML(MI, hs.NN2)
                ElseIf (st = "JointStart_Free") Then
                    hs.JointStart_Free = CBool(MI.InnerText)
                ElseIf (st = "JointEnd_Free") Then
                    hs.JointEnd_Free = CBool(MI.InnerText)
                End If
            Next

        End Sub
        ''' <summary>
        ''' Writes the whole pattern list inside one element, giving each pattern its position as
        ''' its ID.
        ''' </summary>
        Public Shared Sub WriteWaleLoadingPatternsToXML(ByRef wn As XmlWriter, ByRef GENNAME As String, ByRef ID As String, ByRef hs As List(Of WaleLoadingPattern))
            Dim ns As Integer
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", ID)
            ' ns is incremented before each write, so the first pattern gets ID 0. The Integer is
            ' converted to the String parameter, so three patterns carry the IDs "0", "1" and "2".
            ns = -1
            For Each nsz In hs
                ns = ns + 1
                WriteWaleLoadingPatternToXML(wn, "WaleLoadingPattern", ns, nsz)
            Next
            wn.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Rebuilds the list from scratch, adding one new pattern per pattern element in document
        ''' order. The ID attributes are not read, so position alone gives each pattern's place in
        ''' the list.
        ''' </summary>
        Public Shared Sub ReadWaleLoadingPatternsXML(ByRef wn As XmlNodeList, ByRef hs As List(Of WaleLoadingPattern))
            hs.Clear()
            For Each mi As XmlNode In wn
                Select Case mi.LocalName
                    ' Both element spellings are accepted, so XML that uses either name loads into
                    ' the same list.
                    Case "WaleLoadingPattern", "WalerLoadingPattern"
                        Dim nsz As New WaleLoadingPattern
                        ReadWaleLoadingPatternXML(mi.ChildNodes, nsz)
                        hs.Add(nsz)
                End Select
            Next

        End Sub


        ''' <summary>
        ''' Writes one pattern's two indices and two lengths under the caller's element name, with
        ''' the ID attribute set from the caller.
        ''' </summary>
        Public Shared Sub WriteWaleLoadingPatternToXML(ByRef wn As XmlWriter, ByRef GENNAME As String, ByRef ID As String, ByRef hs As WaleLoadingPattern)
            wn.WriteStartElement(GENNAME)

            wn.WriteAttributeString("ID", ID)
            wn.WriteElementString("DSindex", CStr(hs.DSindex))
            wn.WriteElementString("SPindex", CStr(hs.SPindex))
            wn.WriteElementString("L1", CStr(hs.L1))
            wn.WriteElementString("L2", CStr(hs.L2))


            wn.WriteEndElement()
        End Sub

    End Class

End Module
