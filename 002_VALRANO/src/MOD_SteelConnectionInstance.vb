' Saves and restores a steel connection's input properties and check results as XML, and turns the
' results into string tables for display. ReadXML restores the inputs by element name.
' WriteXMLresults writes the results for one instance, and WriteXMLresultList collects them under
' one list element. ReadXMLresultList hands the results back to an existing list by position, so
' that list must hold the same instances in the same order as when written. PrepareWeldResultTable
' lays out one deep result's weld checks, and PrepareSummaryTable builds one row per instance,
' optionally only those at a given level Z.
Imports VALRANO.MOD_SteelBeams
Imports VALRANO.MOD_SteelConnectionData
Imports VALRANO.MOD_SteelConnectionDeep

Partial Module MOD_SteelConnectionInstance

    Partial Public Class SteelConnectionInstance


        'stiffener welds (sorted form left to right) 

        'stiffeners (sorted form left to right)

        'connection type


        'steel beam connection (deep)

        'results

        'stiffener

        'connectors (PL or steel)


        'PL cover name

        Public Sub ReadXML(ByRef wl As Xml.XmlNodeList)
            ' Each child is matched by its local name, and unknown names are skipped. An element
            ' whose text CInt, CDbl or CBool cannot convert throws. Welds and stiffeners are read
            ' by the ReadList helpers into the instance's existing lists, and ReadSteelBeamFromXML
            ' fills the connector beam section.
            For Each n As Xml.XmlNode In wl
                Dim ss As String = n.LocalName
                Select Case ss
                    Case "NAME" : Me.NAME = n.InnerText
                    Case "SECTION_TAG" : Me.SECTION_TAG = n.InnerText
                    Case "WeldDesignation" : Me.WeldDesignation = CInt(n.InnerText)
                    Case "STRUT_TAG" : Me.STRUT_TAG = n.InnerText
                    Case "STRUT_TAG_TYPE" : Me.STRUT_TAG_TYPE = n.InnerText
                    Case "WALER_TAG" : Me.WALER_TAG = n.InnerText
                    Case "Z" : Me.Z = CDbl(n.InnerText)
                    Case "WebsAreNormal" : Me.WebsAreNormal = CBool(n.InnerText)
                    Case "StiffenerWeld" : Me.StiffenerWeld = CDbl(n.InnerText)
                    Case "BaseWeld" : Me.BaseWeld = CDbl(n.InnerText)
                    Case "BasePlateWeld" : Me.BasePlateWeld = CDbl(n.InnerText)
                    Case "AngHOR" : Me.AngHOR = CDbl(n.InnerText)
                    Case "AngVER" : Me.AngVER = CDbl(n.InnerText)
                    Case "BasePlateWelds" : Weld.ReadList(n.ChildNodes, Me.BasePlateWelds)
                    Case "StrutWelds" : Weld.ReadList(n.ChildNodes, Me.StrutWelds)
                    Case "Stiffeners" : SteelStiffener.ReadList(n.ChildNodes, Me.Stiffeners)
                    Case "ConnectionBeamType" : Me.ConnectionBeamType = CInt(n.InnerText)
                    Case "SteelBeamSection" : ReadSteelBeamFromXML(Me.ConnectorBeam, n)
                    Case "ConnectorWeld" : Me.ConnectorWeld = CDbl(n.InnerText)
                    Case "ConnectorWelds" : Weld.ReadList(n.ChildNodes, Me.ConnectorWelds)
                    Case "Stub_L" : Me.Stub_L = CDbl(n.InnerText)
                    Case "Stub_C" : Me.Stub_C = CDbl(n.InnerText)
                    Case "CoverPlateTag" : Me.CoverPlateTag = n.InnerText
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Writes one wrapper element tagged ID="List" holding one results element per instance.
        ''' Each child's ID is its zero-based position ("0", "1", ...), the same order
        ''' ReadXMLresultList relies on.
        ''' </summary>
        Public Shared Sub WriteXMLresultList(ByRef w As Xml.XmlWriter,
                                             ByRef L As List(Of SteelConnectionInstance),
                                       Optional ByRef GENNAME As String = "SteelConnectionResults")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", "List")
            Dim iC As Integer = -1
            For Each s As SteelConnectionInstance In L
                iC += 1
                s.WriteXMLresults(w, CStr(iC), "SteelConnectionInstanceResults")
            Next
            w.WriteEndElement()
        End Sub


        ''' <summary>
        ''' Results are paired with instances by their order among the
        ''' SteelConnectionInstanceResults nodes, not by the ID attribute. Nodes with other names do
        ''' not advance the counter.
        ''' </summary>
        Public Shared Sub ReadXMLresultList(ByRef wn As Xml.XmlNodeList, ByRef L As List(Of SteelConnectionInstance))
            Dim iC As Integer = -1
            Dim iMax As Integer = L.Count - 1
            For Each n As Xml.XmlNode In wn
                Select Case n.LocalName
                    Case "SteelConnectionInstanceResults"
                        iC += 1
                        ' Result nodes beyond the last instance are skipped, and if there are
                        ' fewer nodes than instances, the remaining instances keep their current
                        ' results. For example, with three instances and five nodes, nodes 0 to 2
                        ' are read and nodes 3 and 4 are ignored.
                        If iC > iMax Then Continue For
                        L(iC).ReadXMLresults(n.ChildNodes)
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Numbers and flags go out through CStr, which uses the current culture. ReadXMLresults
        ''' parses them back with CDbl and CBool under whatever culture is in effect then.
        ''' </summary>
        Public Sub WriteXMLresults(ByRef w As Xml.XmlWriter,
                                   ByRef ID As String,
                         Optional ByRef GENNAME As String = "SteelConnectionInstanceResults")
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)

            w.WriteElementString("StiffenersRequired", CStr(Me.StiffenersRequired))
            w.WriteElementString("WeldStressMax", CStr(Me.WeldStressMax))
            w.WriteElementString("WeldStressRatioMax", CStr(Me.WeldStressRatioMax))
            w.WriteElementString("StiffenerCheckMax", CStr(Me.StiffenerCheckMax))
            w.WriteElementString("StiffenersOK", CStr(Me.StiffenersOK))
            w.WriteElementString("ConnectorWeldStressCheckMax", CStr(Me.ConnectorWeldStressCheckMax))
            w.WriteElementString("ConnectorAxialShearStressCheckMax", CStr(Me.ConnectorAxialShearStressCheckMax))
            w.WriteElementString("ConnectorAxialMemberStressCheckMax", CStr(Me.ConnectorAxialMemberStressCheckMax))

            'RES
            If Me.RES IsNot Nothing Then
                ' Each deep result gets its zero-based index as ID. When RES is Nothing, only the
                ' scalar results are written.
                Dim iC As Integer = -1
                For Each r As SteelConnectionDeepResults In Me.RES
                    iC += 1
                    r.WriteToXML(w, CStr(iC), "SteelConnectionDeepResults")
                Next
            End If

            'close it!
            w.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Reads the elements written by WriteXMLresults, and scalar values overwrite the current
        ''' ones.
        ''' </summary>
        Public Sub ReadXMLresults(ByRef wn As Xml.XmlNodeList)
            For Each n As Xml.XmlNode In wn
                Select Case n.LocalName
                    Case "StiffenersRequired" : Me.StiffenersRequired = CBool(n.InnerText)
                    Case "WeldStressMax" : Me.WeldStressMax = CDbl(n.InnerText)
                    Case "WeldStressRatioMax" : Me.WeldStressRatioMax = CDbl(n.InnerText)
                    Case "StiffenerCheckMax" : Me.StiffenerCheckMax = CDbl(n.InnerText)
                    Case "StiffenersOK" : Me.StiffenersOK = CBool(n.InnerText)
                    Case "ConnectorWeldStressCheckMax" : Me.ConnectorWeldStressCheckMax = CDbl(n.InnerText)
                    Case "ConnectorAxialShearStressCheckMax" : Me.ConnectorAxialShearStressCheckMax = CDbl(n.InnerText)
                    Case "ConnectorAxialMemberStressCheckMax" : Me.ConnectorAxialMemberStressCheckMax = CDbl(n.InnerText)
                    ' Each deep result becomes a new object appended to RES, so RES must already
                    ' exist, and entries it already holds stay in front of the newly read ones.
                    Case "SteelConnectionDeepResults"
                        Dim RS As New SteelConnectionDeepResults
                        RS.ReadXML(n.ChildNodes)
                        Me.RES.Add(RS)
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Builds a table indexed T(column, row), with columns for label, units, value, maximum
        ''' permitted and minimum required, and row 0 holding the headings. Values come from this
        ''' instance's weld sizes and from the RS deep result.
        ''' </summary>
        Public Function PrepareWeldResultTable(ByRef MyI As ProjectInformation, ByRef RS As SteelConnectionDeepResults) As String(,)

            'determine values
            Dim ADD As Integer = 0
            ' Two extra rows are reserved for base plate welds, giving 5 rows without them and 7
            ' with them. The If further down uses the same Count test, so the reserved rows match
            ' the rows filled.
            If Me.BasePlateWelds.Count > 0 Then ADD = 2
            Dim T(4, 4 + ADD) As String

            ' ic starts at 0 and advances once per row.
            Dim ic As Integer
            'prepare sections...
            T(0, ic) = " " : T(1, ic) = "Units" : T(2, ic) = "Value" : T(3, ic) = "Max. Permitted" : T(4, ic) = "Min. Required"
            ic += 1

            ' Sizes round to one more decimal than RoundDX, and stresses to two more than RoundF.
            T(0, ic) = "Weld size" : T(1, ic) = "(" & MyI.UnitD & ")" : T(2, ic) = CStr(Math.Round(Me.BaseWeld, MyI.RoundDX + 1))
            T(3, ic) = "N/A" : T(4, ic) = CStr(Math.Round(RS.RES.TweldsMin, MyI.RoundDX + 1))
            ic += 1

            T(0, ic) = "Stress at welds" : T(1, ic) = "(" & MyI.UnitFy & ")" : T(2, ic) = CStr(Math.Round(RS.RES.WeldsStress, MyI.RoundF + 2))
            T(3, ic) = CStr(Math.Round(RS.RES.WeldsStressMax, MyI.RoundF + 2)) : T(4, ic) = "N/A"
            ic += 1

            ' Both section moduli of the weld group use the UnitSxx label and RoundSX decimals,
            ' with blank limit cells.
            T(0, ic) = "Sxx.Welds" : T(1, ic) = MyI.UnitSxx : T(2, ic) = CStr(Math.Round(RS.RES.Sxwelds, MyI.RoundSX))
            T(3, ic) = " " : T(4, ic) = " "

            ic += 1
            T(0, ic) = "Syy.Welds" : T(1, ic) = MyI.UnitSxx : T(2, ic) = CStr(Math.Round(RS.RES.Sywelds, MyI.RoundSX))
            T(3, ic) = " " : T(4, ic) = " "

            If Me.BasePlateWelds.Count > 0 Then
                ic += 1

                T(0, ic) = "PL-Weld size" : T(1, ic) = "(" & MyI.UnitD & ")" : T(2, ic) = CStr(Math.Round(Me.BasePlateWeld, MyI.RoundDX + 1))
                ' The minimum required plate weld is the provided size scaled by the largest
                ' ratio; for example, a 0.25 weld with BaseWeldRatioMax 0.8 shows 0.2.
                T(3, ic) = "N/A" : T(4, ic) = CStr(Math.Round(Me.BasePlateWeld * Me.BaseWeldRatioMax, MyI.RoundDX + 1))
                ic += 1

                T(0, ic) = "PL-Weld Check" : T(1, ic) = " " : T(2, ic) = CStr(Math.Round(Me.BaseWeldRatioMax, MyI.RoundDX + 1))
                T(3, ic) = "N/A" : T(4, ic) = "N/A"
            End If

            Return T

        End Function

        ''' <summary>
        ''' Builds a summary table T(column, row) with 16 columns, one heading row and one row per
        ''' listed instance. With ShowAll False, only instances whose Z passes VAL_IsWithinTolerance
        ''' against z with tolerance 0.5 are listed. P3 supplies the waler and strut names, looked
        ''' up by tag.
        ''' </summary>
        Public Shared Function PrepareSummaryTable(ByRef MyI As ProjectInformation,
                                        ByRef L As List(Of SteelConnectionInstance),
                                        ByRef ShowAll As Boolean,
                                        ByRef z As Double,
                                         ByRef P3 As Project3D_Deep) As String(,)

            Dim N As Integer = L.Count
            ' Rows are counted first with the same tolerance test used to fill them, so the array
            ' is just large enough. For example, with instances at Z 10.0, 10.3 and 12.0 and z =
            ' 10, if the first two pass then N = 2 and T is 16 by 3.
            If ShowAll = False Then
                N = 0
                For Each s As SteelConnectionInstance In L
                    If VAL_IsWithinTolerance(s.Z, z, 0.5) = True Then N += 1
                Next
            End If

            Dim T(15, N) As String

            'properies
            Dim ic As Integer : T(0, ic) = "Name" : T(1, ic) = "Waler" : T(2, ic) = "Strut"
            T(3, ic) = "Weld size (" & MyI.UnitD & ")" : T(4, ic) = "Weld Length (" & MyI.UnitD & ")"
            T(5, ic) = "Stiffeners" : T(6, ic) = "RAT Welds" : T(7, ic) = "RAT Stiffeners"
            T(8, ic) = "Base-PL" : T(9, ic) = "Base-PL Welds (" & MyI.UnitD & ")" : T(10, ic) = "RAT Base-PL Welds"
            T(11, ic) = "Stub" : T(12, ic) = "Stub weld (" & MyI.UnitD & ")" : T(13, ic) = "RAT stub welds"
            T(14, ic) = "RAT stub PL-shear" : T(15, ic) = "RAT stub axial"

            If ShowAll = True Then
                For Each s As SteelConnectionInstance In L
                    ic += 1

                    T(0, ic) = s.NAME
                    ' The waler name comes from the segment with the stored tag, or N/A when no
                    ' segment has that tag.
                    Dim WS As WaleSegment = WaleSegment.ReturnFromTag(P3.WaleSegments, s.WALER_TAG)
                    If WS IsNot Nothing Then
                        T(1, ic) = WS.Name
                    Else
                        T(1, ic) = "N/A"
                    End If
                    ' STRUT_TAG_TYPE 0 looks the tag up among the 3D struts, and 1 looks it up
                    ' among the wale segments. Any other value leaves the strut cell empty.
                    Select Case s.STRUT_TAG_TYPE
                        Case 0 : T(2, ic) = Strut3DD.ReturnFromTag(P3.Struts3D, s.STRUT_TAG).Name
                        Case 1
                            Dim wsW As WaleSegment = WaleSegment.ReturnFromTag(P3.WaleSegments, s.STRUT_TAG)
                            If wsW IsNot Nothing Then
                                T(2, ic) = wsW.Name
                            Else
                                T(2, ic) = "N/A"
                            End If
                    End Select

                    T(3, ic) = CStr(Math.Round(s.BaseWeld, MyI.RoundDX + 1))
                    ' Weld lengths use RoundDX decimals, one fewer than weld sizes, while ratio
                    ' columns use a fixed three decimals.
                    T(4, ic) = CStr(Math.Round(s.ReturnWeldLength, MyI.RoundDX))
                    T(5, ic) = s.ReturnStiffenerDescribe(MyI)
                    T(6, ic) = CStr(Math.Round(s.WeldStressRatioMax, 3))
                    T(7, ic) = CStr(Math.Round(s.StiffenerCheckMax, 3))
                    T(8, ic) = s.BasePlateDescribe

                    ' Base plate weld columns hold values only when the instance has base plate
                    ' welds.
                    If s.BasePlateWelds.Count > 0 Then
                        T(9, ic) = CStr(Math.Round(s.BasePlateWeld, MyI.RoundDX + 1))
                        T(10, ic) = CStr(Math.Round(s.BaseWeldRatioMax, 3))
                    Else
                        T(9, ic) = "N/A"
                        T(10, ic) = "N/A"
                    End If

                    'stubs!
                    If s.HasStubConnection(P3) = True Then
                        T(11, ic) = s.ReturnStubConnectorDescription(MyI)
                        If s.ConnectionBeamType = 3 Then
                            T(12, ic) = "N/A"
                            T(13, ic) = "N/A"
                            T(14, ic) = "N/A"
                        Else
                            T(12, ic) = CStr(Math.Round(s.ConnectorWeld, MyI.RoundDX + 1))
                            T(13, ic) = CStr(Math.Round(s.ConnectorWeldStressCheckMax, 3))
                            T(14, ic) = CStr(Math.Round(s.ConnectorAxialShearStressCheckMax, 3))
                        End If
                        T(15, ic) = CStr(Math.Round(s.ConnectorAxialMemberStressCheckMax, 3))
                    Else
                        T(11, ic) = "N/A"
                        T(12, ic) = "N/A"
                        T(13, ic) = "N/A"
                        T(14, ic) = "N/A"
                        T(15, ic) = "N/A"
                    End If
                Next
            Else
                ' Uses the same cell layout as the ShowAll branch, limited to instances that pass
                ' the Z test. ic advances only for those instances, so rows stay contiguous and
                ' match the count N.
                For Each s As SteelConnectionInstance In L
                    If VAL_IsWithinTolerance(s.Z, z, 0.5) = True Then
                        ic += 1

                        T(0, ic) = s.NAME
                        Dim WS As WaleSegment = WaleSegment.ReturnFromTag(P3.WaleSegments, s.WALER_TAG)
                        If WS IsNot Nothing Then
                            T(1, ic) = WS.Name
                        Else
                            T(1, ic) = "N/A"
                        End If
                        Select Case s.STRUT_TAG_TYPE
                            Case 0 : T(2, ic) = Strut3DD.ReturnFromTag(P3.Struts3D, s.STRUT_TAG).Name
                            Case 1
                                Dim wsW As WaleSegment = WaleSegment.ReturnFromTag(P3.WaleSegments, s.STRUT_TAG)
                                If wsW IsNot Nothing Then T(2, ic) = wsW.Name
                        End Select

                        T(3, ic) = CStr(Math.Round(s.BaseWeld, MyI.RoundDX + 1))
                        T(4, ic) = CStr(Math.Round(s.ReturnWeldLength, MyI.RoundDX))
                        T(5, ic) = s.ReturnStiffenerDescribe(MyI)
                        T(6, ic) = CStr(Math.Round(s.WeldStressRatioMax, 3))
                        T(7, ic) = CStr(Math.Round(s.StiffenerCheckMax, 3))
                        T(8, ic) = s.BasePlateDescribe

                        If s.BasePlateWelds.Count > 0 Then
                            T(9, ic) = CStr(Math.Round(s.BasePlateWeld, MyI.RoundDX + 1))
                            T(10, ic) = CStr(Math.Round(s.BaseWeldRatioMax, 3))
                        Else
                            T(9, ic) = "N/A"
                            T(10, ic) = "N/A"
                        End If

                        'stubs!
                        If s.HasStubConnection(P3) = True Then
                            T(11, ic) = s.ReturnStubConnectorDescription(MyI)
                            If s.ConnectionBeamType = 3 Then
                                T(12, ic) = "N/A"
                                T(13, ic) = "N/A"
                                T(14, ic) = "N/A"
                            Else
                                T(12, ic) = CStr(Math.Round(s.ConnectorWeld, MyI.RoundDX + 1))
                                T(13, ic) = CStr(Math.Round(s.ConnectorWeldStressCheckMax, 3))
                                T(14, ic) = CStr(Math.Round(s.ConnectorAxialShearStressCheckMax, 3))
                            End If
                            T(15, ic) = CStr(Math.Round(s.ConnectorAxialMemberStressCheckMax, 3))
                        Else
                            T(11, ic) = "N/A"
                            T(12, ic) = "N/A"
                            T(13, ic) = "N/A"
                            T(14, ic) = "N/A"
                            T(15, ic) = "N/A"
                        End If
                    End If
                Next
            End If

            Return T

        End Function

    End Class


End Module
