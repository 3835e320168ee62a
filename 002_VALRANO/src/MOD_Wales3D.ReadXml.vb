' Reads a wale segment's stored settings from XML and writes or reads its calculation results as
' an indexed list. ReadXML walks the child nodes of a segment element, matches each by local name,
' and converts the text into the matching field. Nested data such as hydraulic locations,
' segments, components and loading patterns is passed to helper readers that fill the segment's
' collections. The results list pairs WriteXMLresultsList with ReadXMLresultsList. Reading maps
' result elements onto existing list entries by position, so the list must already hold the
' segments in the same order. Option Compare Text makes the Select Case tag matching below
' case-insensitive.
Option Compare Text

Imports VALRANO.MOD_id
Imports System.Math
Imports VALRANO.MOD_XML
Imports VALRANO.MOD_LW
Imports System.Xml
Imports VALRANO.MOD_Draw2DPlan
Imports VALRANO.MOD_ExcavationElement
Imports Networker.Elements

Partial Module MOD_Wales3D

    Partial Class WaleSegment






        ' ********************************************************************************
        ' Selected Option 1: f*Hw   2: from recommendations  3: user_x
        ' ********************************************************************************
        ' ********************************************************************************
        ' User defined spacing of vertical supports
        ' ********************************************************************************

        ' ********************************************************************************
        ' Lpin Offset from start of the wall
        ' ********************************************************************************



        ' ********************************************************************************
        ' A mode that affects 1) the friction values by multiplying with a value < 1.0
        '                       2) the VV values for bearing and dragging forces 
        '                       0:  None Reduction  
        '                       1:  Calculations with hints
        '                       2:  User values (hint variable)
        '                       3:  Calculations With Special Rules
        '                       4:  Calculations With Special Rules and use of Hints as Additional Reduction
        ' ********************************************************************************

        ' ********************************************************************************
        '  Load Analysis Mode
        ' 0: Total LoadCase 1: Environmental Loads 2: Accidental Loads 3: Immediate Loads
        ' ********************************************************************************


        Public Sub ReadXML(ByRef wn As XmlNodeList)

            ' Nodes are handled one at a time, in document order. A name that matches no case is
            ' skipped without error. A field whose element is absent keeps its current value. Text
            ' that CInt, CDbl or CBool cannot convert raises an exception, and CDbl and CInt parse
            ' by the current culture.
            For Each x As XmlNode In wn
                Select Case x.LocalName
                    Case "Name" : Name = x.InnerText

                    Case "WP_Index" : WP_Index = CInt(x.InnerText)

                    Case "SP_Index" : SP_Index = CInt(x.InnerText)
                    Case "WS_Index" : WS_Index = CInt(x.InnerText)
                    Case "WL_Index" : WL_Index = CInt(x.InnerText)

                    Case "WalerSectionType" : WalerSectionType = CInt(x.InnerText)
                    Case "IsCapBeam" : IsCapBeam = CBool(x.InnerText)


                    ' Each HYDlocation element creates a new object and appends it. Repeated
                    ' elements therefore accumulate, and reading into a segment that already holds
                    ' entries adds to them instead of replacing them.
                    Case "HYDlocation"
                        Dim hl As New HYDwaleLocationData
                        ReadHYDwaleLocationDataToXML(x.ChildNodes, hl)
                        HYDlocations.Add(hl)
                    ' HYDseg elements are handled the same way: one new entry is appended per
                    ' element.
                    Case "HYDseg"
                        Dim hl As New HYDwaleSEG

                        ReadHYDsegToXML(x.ChildNodes, hl)

                        HYDsegs.Add(hl)
                    Case "HYDcomponents"
                        ' The whole child list goes to the shared component reader, which fills
                        ' HYDcomponents itself.
                        HYDwaleComponent.ReadXMLlist(x.ChildNodes, HYDcomponents)

                    Case "UseWallSegment" : UseWallSegment = CBool(x.InnerText)
                    Case "Z" : Z = CDbl(x.InnerText)
                    Case "AutoZ" : AutoZ = CBool(x.InnerText)

                    Case "N1" : N1 = CInt(x.InnerText)
                    Case "N2" : N2 = CInt(x.InnerText)

                    Case "RM1" : RM1 = CInt(x.InnerText)
                    Case "RV1" : RV1 = CInt(x.InnerText)
                    Case "RP1" : RP1 = CInt(x.InnerText)

                    Case "RM2" : RM2 = CInt(x.InnerText)
                    Case "RV2" : RV2 = CInt(x.InnerText)
                    Case "RP2" : RP2 = CInt(x.InnerText)

                    Case "IsVar1" : IsVar1 = CBool(x.InnerText)
                    Case "IsVar2" : IsVar2 = CBool(x.InnerText)


                    Case "UserActive" : UserActive = CBool(x.InnerText)


                    ' The element itself is passed rather than its children, so the helper decides
                    ' how the array items are laid out inside it.
                    Case "IsActive" : ReadBooleanArrayFromXML(x, IsActive)

                    Case "nNodes" : nNodes = CInt(x.InnerText)
                    Case "StartWalerIndex" : StartWalerIndex = CInt(x.InnerText)
                    Case "EndWalerIndex" : EndWalerIndex = CInt(x.InnerText)

                    ' Matching uses these exact spellings, apart from case, so stored files are
                    ' recognised only with these tag names.
                    Case "UseLoadingPatters" : UseLoadingPatters = CBool(x.InnerText)
                    Case "LoadingPattens" : ReadWaleLoadingPatternsXML(x.ChildNodes, LoadingPatterns)

                    Case "VerticalSpacingOption" : VerticalSpacingOption = CInt(x.InnerText)
                    Case "VerticalSpacingUser" : VerticalSpacingUser = CDbl(x.InnerText)

                    Case "LpinOffsetStart" : LpinOffsetStart = CDbl(x.InnerText)
                    Case "LpinOffsetEnd" : LpinOffsetEnd = CDbl(x.InnerText)

                    ' MC_L is filled from the element by the shared list helper, like IsActive
                    ' above.
                    Case "MC_L" : ReadDoubleListFromXML(x, MC_L)

                    Case "EndJointUseMainType" : EndJointUseMainType = CBool(x.InnerText)
                    Case "FrictionReductionMode" : FrictionReductionMode = CInt(x.InnerText)
                    Case "deltaInterface" : deltaInterface = CDbl(x.InnerText)
                    Case "LoadAnalysisMode" : LoadAnalysisMode = CInt(x.InnerText)

                    Case "ConnectToBracingLine" : ConnectToBracingLine = CBool(x.InnerText)
                    Case "ConnectedBracingLineTag" : ConnectedBracingLineTag = x.InnerText

                    ' Start and end nodes are read from the element itself through the shared node
                    ' helper.
                    Case "X_START" : ReadNodeFromXML(x, X_START)
                    Case "X_END" : ReadNodeFromXML(x, X_END)

                    Case "Tag" : Tag = x.InnerText

                    Case "UseCustomAngle" : UseCustomAngle = CBool(x.InnerText)
                    Case "CustomAngle" : CustomAngle = CDbl(x.InnerText)

                    Case "ConnectionTypeToStartWaler" : ConnectionTypeToStartWaler = CInt(x.InnerText)
                    Case "ConnectionTypeToEndWaler" : ConnectionTypeToEndWaler = CInt(x.InnerText)

                    Case "StartFixPointType" : StartFixPointType = CInt(x.InnerText)
                    Case "EndFixPointType" : EndFixPointType = CInt(x.InnerText)

                    Case "EndConnectionIsLoadedFromPreviousWaler" : EndConnectionIsLoadedFromPreviousWaler = CBool(x.InnerText)
                    Case "StartConnectionIsLoadedFromPreviousWaler" : StartConnectionIsLoadedFromPreviousWaler = CBool(x.InnerText)


                End Select

            Next

        End Sub


        ''' <summary>
        ''' Writes a wrapper element named GENNAME with an "Items" entry that holds Count minus one,
        ''' the highest index. For example, three segments give Items "2" and result elements tagged
        ''' "0", "1" and "2". An empty list writes "-1" and no result elements.
        ''' </summary>
        Public Shared Sub WriteXMLresultsList(ByRef wn As XmlWriter, ByRef L As List(Of WaleSegment), Optional ByRef GENNAME As String = "WalerResultsList")
            wn.WriteStartElement(GENNAME)

            wn.WriteAttributeString("ID", "List")
            Dim num As Integer = L.Count - 1

            wn.WriteElementString("Items", CStr(num))

            ' The counter starts at -1 so that the first increment tags the first segment as "0".
            Dim cnt As Integer = -1
            For Each w As WaleSegment In L
                cnt = cnt + 1
                w.WriteXMLresults(wn, CStr(cnt), "WalerResults")

            Next
            wn.WriteEndElement()
        End Sub


        ''' <summary>
        ''' Only WalerResults elements are used, so the "Items" entry is ignored. The n-th result
        ''' element goes to L(n-1), so L must already contain at least as many segments as there are
        ''' result elements. An extra element makes the index run past the list and throws.
        ''' </summary>
        Public Shared Sub ReadXMLresultsList(ByRef wn As XmlNodeList, ByRef L As List(Of WaleSegment))
            Dim cnt As Integer = -1
            For Each x As XmlNode In wn
                Select Case x.LocalName
                    Case "WalerResults"
                        cnt += 1
                        L(cnt).ReadXMLresults(x.ChildNodes)


                End Select
            Next

        End Sub

    End Class


End Module
