' Fills a General_SoilCode from the child elements of an XML node, choosing what to set by each
' child's local name. Scalar elements convert their text directly. Each array section expects a
' "Cases" element giving the highest index, which must appear before its item elements. Items are
' then stored in document order, starting at index 0.
Option Explicit On
Option Strict On
Imports System.Xml

Partial Module MOD_SoilCodes

    ''' <summary>
    ''' Reads a general soil code from XML
    ''' </summary>
    Public Sub ReadGeneralSoilCodeXML(ByRef wn As XmlNode, ByRef S As General_SoilCode)
        ' Resetting first means a section absent from the XML leaves its array as Nothing instead
        ' of keeping earlier contents.
        S.PileR = Nothing
        S.PileR_AASHTO = Nothing
        S.S = Nothing

        For Each w As XmlNode In wn.ChildNodes
            Select Case w.LocalName
                Case "Name"
                    S.Name = w.InnerText
                Case "HasAASHTOfefs"
                    ' CBool and CInt throw on text they cannot convert, which ends the whole read.
                    S.HasAASHTOdefs = CBool(w.InnerText)
                Case "HasGeneralCodeMode"
                    S.HasGeneralCodeMode = CBool(w.InnerText)
                Case "GeneralCodeMode"
                    S.GeneralCodeMode = CInt(w.InnerText)

                Case "SoilCodeCases"
                    ' Starting at -1 lets the first increment place the first case at index 0.
                    Dim cnt As Integer = -1
                    Dim Cases As Integer = -1

                    For Each n As XmlNode In w.ChildNodes
                        Select Case n.LocalName
                            Case "Cases"
                                Cases = CInt(n.InnerText)
                                ' Cases is an upper bound, not a count: Cases = 2 allocates
                                ' indices 0 to 2, so three items fit. A negative value leaves the
                                ' array unallocated.
                                If Cases >= 0 Then
                                    ReDim S.S(Cases)
                                End If
                            Case "SoilCodeCase"
                                cnt += 1
                                ' Writes into the array sized above, so at most Cases + 1 items
                                ' can be stored.
                                Call ReadSoilCodeCaseXML(n, S.S(cnt))
                        End Select
                    Next

                Case "PileResistanceFactorSet"
                    Dim cnt As Integer = -1
                    Dim Cases As Integer
                    For Each n As XmlNode In w.ChildNodes
                        Select Case n.LocalName
                            Case "Cases"
                                Cases = CInt(n.InnerText)
                                If Cases >= 0 Then
                                    ReDim S.PileR(Cases)
                                End If
                            Case "PileResistanceFactors"
                                cnt += 1
                                ' A fresh object is created for each slot before ReadFromXML fills
                                ' it.
                                S.PileR(cnt) = New PileResistanceFactors(0)
                                S.PileR(cnt).ReadFromXML(n)
                        End Select
                    Next
                Case "PileResistanceFactorSetAASHTO"
                    Dim cnt As Integer = -1
                    For Each n As XmlNode In w.ChildNodes
                        Dim Cases As Integer
                        Select Case n.LocalName
                            Case "Cases"
                                Cases = CInt(n.InnerText)
                                If Cases >= 0 Then
                                    ReDim S.PileR_AASHTO(Cases)
                                End If
                            Case "PileResistanceFactors"
                                cnt += 1
                                S.PileR_AASHTO(cnt) = New Pile_ResistaceFactorsAASHTO
                                S.PileR_AASHTO(cnt).ReadFromXML(n)
                        End Select
                    Next

            End Select

        Next

    End Sub


End Module
