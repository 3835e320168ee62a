' Loads a retaining wall's settings from a list of XML elements and writes its footing piles back
' out as an XML string. ReadXML reads the elements one at a time and sends each to a field by its
' local name, converting the inner text to that field's type. The coordinate and rebar groups
' first size their arrays from a "Points" count, then fill the entries in document order. Piles,
' infill zones and blocks are passed to their own ReadXMLlist helpers. writePilesXMLString
' produces a "FootingPiles" element whose children come from each pile's WriteToXML.
Imports System.Xml

Partial Module MOD_RT_WALL

    Partial Class RT_Wall

        ''' <summary>
        ''' Elements with names not listed are skipped, so any field missing from the XML keeps the
        ''' value it had before the call. CInt, CDbl and CBool use the current culture and throw on
        ''' text they cannot convert. Nothing here catches those exceptions, so a bad value stops
        ''' the read partway and the exception reaches the caller.
        ''' </summary>
        Sub ReadXML(ByRef wn As XmlNodeList)

            For Each xNL As XmlNode In wn
                Select Case xNL.LocalName
                    Case "Name" : Name = xNL.InnerText
                    Case "Type" : Type = CInt(xNL.InnerText)
                    Case "B" : B = CDbl(xNL.InnerText)
                    Case "H" : H = CDbl(xNL.InnerText)

                    Case "IboTR" : IboTR = CInt(xNL.InnerText)
                    Case "iKey1" : iKey1 = CInt(xNL.InnerText)
                    Case "iKey2" : iKey2 = CInt(xNL.InnerText)
                    Case "iTopL" : iTopL = CInt(xNL.InnerText)
                    Case "iTopR" : iTopR = CInt(xNL.InnerText)
                    Case "Th" : Th = CDbl(xNL.InnerText)
                    Case "Tk" : Tk = CDbl(xNL.InnerText)
                    Case "Ts" : Ts = CDbl(xNL.InnerText)
                    Case "Tt" : Tt = CDbl(xNL.InnerText)
                    Case "UseBackSlope" : UseBackSlope = CBool(xNL.InnerText)
                    Case "UseFrontSlope" : UseFrontSlope = CBool(xNL.InnerText)
                    Case "UseKey" : UseKey = CBool(xNL.InnerText)
                    Case "Xh" : Xh = CDbl(xNL.InnerText)
                    Case "Xk" : Xk = CDbl(xNL.InnerText)
                    Case "Xs" : Xs = CDbl(xNL.InnerText)
                    Case "Xt" : Xt = CDbl(xNL.InnerText)
                    Case "Yk" : Yk = CDbl(xNL.InnerText)
                    Case "Ys" : Ys = CDbl(xNL.InnerText)

                    ' The element itself goes to ReadRebarXML, not its text, so the rebar
                    ' definition can have child elements of its own.
                    Case "REB_Shrink" : ReadRebarXML(xNL, REB_Shrink)
                    Case "REB_ShrinkAS" : REB_ShrinkAS = CDbl(xNL.InnerText)

                    Case "GeneralType" : GeneralType = CInt(xNL.InnerText)
                    Case "Sact" : Sact = CDbl(xNL.InnerText)
                    Case "SpaceH" : SpaceH = CDbl(xNL.InnerText)
                    Case "Spass" : Spass = CDbl(xNL.InnerText)
                    Case "WidthH" : WidthH = CDbl(xNL.InnerText)

                    Case "AbutmentWidth" : AbutmentWidth = CDbl(xNL.InnerText)
                    Case "UseCap" : UseCap = CBool(xNL.InnerText)
                    Case "h1_cap" : h1_cap = CDbl(xNL.InnerText)
                    Case "h2_cap" : h2_cap = CDbl(xNL.InnerText)
                    Case "L1_cap" : L1_cap = CDbl(xNL.InnerText)
                    Case "L2_cap" : L2_cap = CDbl(xNL.InnerText)
                    Case "CopeTop" : CopeTop = CBool(xNL.InnerText)
                    Case "Hcope" : Hcope = CDbl(xNL.InnerText)
                    Case "AngleCope" : AngleCope = CDbl(xNL.InnerText)
                    Case "Coordinates"
                        ' nPt starts at -1 so the first Point is incremented to index 0.
                        Dim nPt As Integer = -1
                        For Each xNL2 As XmlNode In xNL.ChildNodes
                            Select Case xNL2.LocalName
                                Case "Points"
                                    ' ReDim x(n) gives indices 0 to n, so Points = 3 leaves room
                                    ' for four Point elements. "Points" has to come before the
                                    ' Point elements, because ReDim without Preserve clears the
                                    ' arrays. With a negative count the arrays keep their previous
                                    ' size and contents.
                                    Dim n As Integer = CInt(xNL2.InnerText)
                                    If n >= 0 Then
                                        ReDim x(n)
                                        ReDim y(n)
                                    End If
                                Case "Point"
                                    nPt += 1
                                    ' x and y are filled separately, so a Point missing one child
                                    ' leaves that slot at its value after the ReDim, which is 0
                                    ' when the arrays were just resized.
                                    For Each xNL3 As XmlNode In xNL2.ChildNodes
                                        Select Case xNL3.LocalName
                                            Case "x" : x(nPt) = CDbl(xNL3.InnerText)
                                            Case "y" : y(nPt) = CDbl(xNL3.InnerText)
                                        End Select
                                    Next
                            End Select
                        Next
                    Case "Rebars"
                        ' The six rebar arrays are resized together, so the same index nReb refers
                        ' to one rebar in every array. As with the coordinates, "Points" must come
                        ' before the REB entries.
                        Dim nReb As Integer = -1
                        For Each xNL2 As XmlNode In xNL.ChildNodes
                            Select Case xNL2.LocalName
                                Case "Points"
                                    Dim n As Integer = CInt(xNL2.InnerText)
                                    If n >= 0 Then
                                        ReDim REB(n)
                                        ReDim REB_C(n)
                                        ReDim REB_N(n)
                                        ReDim REB_S(n)
                                        ReDim REB_Use(n)
                                        ReDim REB_Ast(n)
                                    End If
                                Case "REB"
                                    nReb += 1
                                    For Each xNL3 As XmlNode In xNL2.ChildNodes
                                        Select Case xNL3.LocalName
                                            ' Both spellings of the steel element name are
                                            ' accepted and read the same way.
                                            Case "Rebar_Steel", "Rebar_steel" : ReadRebarXML(xNL3, REB(nReb))
                                            Case "REB_C" : REB_C(nReb) = CDbl(xNL3.InnerText)
                                            Case "REB_N" : REB_N(nReb) = CDbl(xNL3.InnerText)
                                            Case "REB_S" : REB_S(nReb) = CDbl(xNL3.InnerText)
                                            Case "REB_Use" : REB_Use(nReb) = CBool(xNL3.InnerText)
                                            Case "REB_Ast" : REB_Ast(nReb) = CDbl(xNL3.InnerText)
                                        End Select
                                    Next
                            End Select
                        Next


                    Case "UseStem" : UseStem = CBool(xNL.InnerText)
                    Case "UseToe" : UseToe = CBool(xNL.InnerText)
                    Case "DrainBackFace" : DrainBackFace = CBool(xNL.InnerText)
                    Case "UseHeel" : UseHeel = CBool(xNL.InnerText)
                    Case "UseDriveAtBackEdge" : UseDriveAtBackEdge = CBool(xNL.InnerText)
                    Case "ConcSteelIndex" : ConcSteelIndex = CInt(xNL.InnerText)
                    Case "ConcMatIndex" : ConcMatIndex = CInt(xNL.InnerText)

                    Case "useUserPTS" : useUserPTS = CBool(xNL.InnerText)
                    ' UserPT is filled from the child elements; useUserPTS is read as a separate
                    ' flag.
                    Case "UserPT" : ReadDpointListFromXML(xNL, UserPT)
                    Case "PilesAreFixed" : PilesAreFixed = CBool(xNL.InnerText)
                    ' The whole element and the target list go to the collection readers on this
                    ' line and on the Infill and Blocks cases below, and each reader fills the
                    ' list from the element's children.
                    Case "FootingPiles" : FootingPile.ReadXMLlist(xNL, Piles)

                    Case "Quay_Nx" : Quay_Nx = CInt(xNL.InnerText)
                    Case "Quay_Ny" : Quay_Ny = CInt(xNL.InnerText)
                    Case "Quay_TwallExternal" : Quay_TwallExternal = CDbl(xNL.InnerText)
                    Case "Quay_TwallInternal" : Quay_TwallInternal = CDbl(xNL.InnerText)
                    Case "Quay_Tceiling" : Quay_Tceiling = CDbl(xNL.InnerText)
                    Case "Quay_Tfloor" : Quay_Tfloor = CDbl(xNL.InnerText)

                    Case "InfillZones" : InfillZone.ReadXMLlist(xNL, InfillZones)

                    Case "Blocks" : SegmentalBlock.ReadXMLlist(xNL, Blocks)

                End Select
            Next

        End Sub

        ''' <summary>
        ''' On any exception the method returns an empty string and no partial output, so an empty
        ''' result means the write failed.
        ''' </summary>
        Function writePilesXMLString() As String

            Dim sb As New System.Text.StringBuilder
            Try

                ' Tab indentation gives one pile element per line under the FootingPiles root.
                Dim xmlWriterSettings As New XmlWriterSettings() With {.Indent = True, .IndentChars = vbTab, .Encoding = New Text.UTF8Encoding()}
                Dim xmlOut As XmlWriter = XmlWriter.Create(sb, xmlWriterSettings)
                xmlOut.WriteStartElement("FootingPiles")
                ' MyVersion is written as an attribute on the root element.
                xmlOut.WriteAttributeString("Version", CStr(MyVersion))
                ' With no piles the result is a FootingPiles element that has only its Version
                ' attribute.
                For i = 0 To Piles.Count - 1
                    Piles(i).WriteToXML(xmlOut)
                Next
                xmlOut.WriteEndElement()
                ' Flush and Close must run before sb is read, or buffered output would be missing
                ' from the returned string.
                xmlOut.Flush()
                xmlOut.Close()

            Catch ex As Exception
                Return ""
            End Try

            Return sb.ToString()

        End Function

    End Class
End Module
