' Saves a deep-excavation 3D project's tag counters, display flags and nested option objects to
' XML and restores them, with a separate pair of methods for computed frame results and two small
' helpers for tags and design-section deletion. WriteToXML opens one element named by the caller,
' gives it an ID attribute and writes child elements. ReadXML is given that element's child nodes
' and matches them by LocalName, so any name change must be made in both methods. An element
' written under one name and read under another is silently skipped. Values go out and come back
' as text through Visual Basic's implicit conversions.
Imports System.Xml
Imports VALRANO.MOD_XML
Imports DeepEx2.Gui.Controls.Ribbon
Imports DeepEx2.TimeEvents
Imports DeepExLink


Partial Module MOD_3D_Project

    Partial Public Class Project3D_Deep

        ''' <summary>
        ''' Writes the counters, then the view flags, then the nested objects, all inside one
        ''' element named by GENNAME. Element order does not matter to ReadXML, which dispatches on
        ''' name alone.
        ''' </summary>
        Public Sub WriteToXML(ByRef wn As XmlWriter, ByRef GENNAME As String, ByRef ID As String)
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", ID)

            ' Each counter goes under its own member name except CounterNextEmbankmentTemplate,
            ' which is written as "CounterNextEmbankment", and ReadXML maps that name back to the
            ' same member.
            wn.WriteElementString("CounterNextWallPerimeter", CounterNextWallPerimeter)
            wn.WriteElementString("CounterNextBracingLine", CounterNextBracingLine)
            wn.WriteElementString("CounterNextStrut3D", CounterNextStrut3D)
            wn.WriteElementString("CounterNextAnchor3D", CounterNextAnchor3D)
            wn.WriteElementString("CounterNextWaleSegment", CounterNextWaleSegment)
            wn.WriteElementString("CounterNextWallSection", CounterNextWallSection)
            wn.WriteElementString("CounterNextStrutLengthPoint", CounterNextStrutLengthPoint)
            wn.WriteElementString("CounterNextFooting", CounterNextFooting)
            wn.WriteElementString("CounterNextSlab3D", CounterNextSlab3D)
            wn.WriteElementString("CounterNextWallItem", CounterNextWallItem)
            wn.WriteElementString("CounterNextBearingPlate", CounterNextBearingPlate)
            wn.WriteElementString("CounterNextBuildingDamageCostProfile", CounterNextBuildingDamageCostProfile)
            wn.WriteElementString("CounterNextGeoSection", CounterNextGeoSection)
            wn.WriteElementString("CounterBoringDBID", CounterBoringDBID)
            wn.WriteElementString("CounterNextEmbankment", CounterNextEmbankmentTemplate)
            wn.WriteElementString("CounterNextSubwayLine", CounterNextSubwayLine)
            wn.WriteElementString("CounterNextUtilityQuick", CounterNextUtilityQuick)
            wn.WriteElementString("CounterNextBasementWall", CounterNextBasementWall)

            wn.WriteElementString("SnapOn", SnapOn)
            wn.WriteElementString("Snap", Snap)
            wn.WriteElementString("Show_3D_StructuralSections", Show_3D_StructuralSections)
            wn.WriteElementString("Show_Anchors3D_TimeLine", Show_Anchors3D_TimeLine)
            wn.WriteElementString("Show_Struts3D_TimeLine", Show_Struts3D_TimeLine)
            wn.WriteElementString("Show_Walls3D_TimeLine", Show_Walls3D_TimeLine)
            wn.WriteElementString("SurfaceContourView", SurfaceContourView)
            wn.WriteElementString("SurfaceViewPoints", SurfaceViewPoints)
            wn.WriteElementString("TunnelOffsetDL", TunnelOffsetDL)
            wn.WriteElementString("TunnelOffsetDX", TunnelOffsetDX)

            ' The timeline is serialized to an XML string and stored as the text of one element.
            ' WriteElementString escapes it, and ReadXML's InnerText returns it unescaped. An
            ' empty string is not written, so on reading ConstructionEvents keeps whatever value
            ' it held before.
            If (Not ConstructionEvents Is Nothing) Then
                Dim s = DeepExLink.Utilities.XML.ExportToXMLstring(ConstructionEvents, True)
                If s <> "" Then
                    wn.WriteElementString("ConstructionEvents", s)
                End If
            End If
            ' TopoOptions is written only when set, but ReadXML calls TopoOptions.ReadXML with no
            ' null check, so reading relies on the object already existing.
            If (Not TopoOptions Is Nothing) Then
                TopoOptions.WriteToXML(wn, "Opts", "TopoOptions")
            End If
            If Not TopoPointConnectionConnectors Is Nothing Then

                TopoPointConnectorContainer.WriteXMLlist(wn, TopoPointConnectionConnectors, "TopoPointConnectionConnectors")
            End If

            ' Unlike the guarded members above, ShowResult is written on every save under the
            ' dotted element name that ReadXML matches.
            Call WriteIntegerListToXML(wn, "TopoPointConnectorDS.ShowResult", TopoPointConnectorDS.ShowResult, "List")

            ' The building-damage, tunnel-cost and basement-wall members are written without null
            ' checks, so each must be set before saving.
            BuildingDamageCostAnalysis.WriteToXML(wn, "Options", "BuildingDamageCostAnalysis")
            Call MOD_BuildingDamageCostProfile.BuildingDamageCostProfile.WriteXMLlist(wn, BuildingDamageCostProfiles, "BuildingDamageCostProfiles")
            BuildingDamageSummary.WriteToXML(wn, "Summary", "BuildingDamageSummary")
            Call MOD_BuildingDamage.Building_SettlementDamage.WriteXMLlist(wn, BuildingDamageSummaryStage, "BuildingDamageSummaryStage")
            BuildingDamageMaxForView.WriteToXML(wn, "Options", "BuildingDamageMaxForView")

            TunnelCostOptions.WriteToXML(wn, "TunnelCostOptions", "Data")

            Call MOD_BasementWall.BasementWall.WriteXMLlist(wn, Me.BasementWalls, "BasementWalls")


            ' Closes the element opened with GENNAME; the nested writers above must each close
            ' their own elements for this to balance.
            wn.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Unknown element names fall through the Select and are ignored, and a missing element
        ''' leaves its member unchanged, so any default set before the loop survives a file that
        ''' lacks it.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As XmlNodeList)
            ' When the unit system is above 1, the tunnel offsets start at 10 and 3.
            ' TunnelOffsetDL or TunnelOffsetDX elements in the file overwrite these.
            If GeneralInfo.UnitSystem > 1 Then
                TunnelOffsetDL = 10
                TunnelOffsetDX = 3
            End If
            For Each cXMLnode As XmlNode In wn
                Select Case cXMLnode.LocalName

                    ' InnerText is converted implicitly to the member's type, so text that cannot
                    ' convert throws and stops all remaining elements from being read.
                    Case "CounterNextWallPerimeter"
                        CounterNextWallPerimeter = cXMLnode.InnerText

                    Case "CounterNextBracingLine"
                        CounterNextBracingLine = cXMLnode.InnerText

                    Case "CounterNextStrut3D"
                        CounterNextStrut3D = cXMLnode.InnerText

                    Case "CounterNextAnchor3D"
                        CounterNextAnchor3D = cXMLnode.InnerText

                    Case "CounterNextWaleSegment"
                        CounterNextWaleSegment = cXMLnode.InnerText

                    Case "CounterNextWallSection"
                        CounterNextWallSection = cXMLnode.InnerText

                    Case "CounterNextStrutLengthPoint"
                        CounterNextStrutLengthPoint = cXMLnode.InnerText

                    Case "CounterNextFooting"
                        CounterNextFooting = cXMLnode.InnerText

                    Case "CounterNextSlab3D"
                        CounterNextSlab3D = cXMLnode.InnerText

                    Case "CounterNextWallItem"
                        CounterNextWallItem = cXMLnode.InnerText

                    Case "CounterNextBearingPlate"
                        CounterNextBearingPlate = cXMLnode.InnerText
                    Case "CounterNextBuildingDamageCostProfile"
                        CounterNextBuildingDamageCostProfile = cXMLnode.InnerText
                    Case "CounterNextGeoSection"
                        CounterNextGeoSection = cXMLnode.InnerText
                    Case "CounterBoringDBID"
                        CounterBoringDBID = cXMLnode.InnerText
                    ' Reads the element written as "CounterNextEmbankment" back into
                    ' CounterNextEmbankmentTemplate.
                    Case "CounterNextEmbankment"
                        CounterNextEmbankmentTemplate = cXMLnode.InnerText

                    Case "CounterNextUtilityQuick"
                        CounterNextUtilityQuick = cXMLnode.InnerText
                    Case "CounterNextSubwayLine"
                        CounterNextSubwayLine = cXMLnode.InnerText

                    Case "CounterNextBasementWall"
                        CounterNextBasementWall = cXMLnode.InnerText

                    Case "SnapOn"
                        SnapOn = cXMLnode.InnerText
                    Case "Snap"
                        Snap = cXMLnode.InnerText
                    Case "Show_3D_StructuralSections"
                        Show_3D_StructuralSections = cXMLnode.InnerText
                    Case "Show_Anchors3D_TimeLine"
                        Show_Anchors3D_TimeLine = cXMLnode.InnerText
                    Case "Show_Struts3D_TimeLine"
                        Show_Struts3D_TimeLine = cXMLnode.InnerText
                    Case "Show_Walls3D_TimeLine"
                        Show_Walls3D_TimeLine = cXMLnode.InnerText
                    Case "SurfaceContourView"
                        SurfaceContourView = cXMLnode.InnerText
                    Case "SurfaceViewPoints"
                        SurfaceViewPoints = cXMLnode.InnerText

                    Case "TunnelOffsetDL"
                        TunnelOffsetDL = cXMLnode.InnerText

                    Case "TunnelOffsetDX"
                        TunnelOffsetDX = cXMLnode.InnerText

                    ' Replaces ConstructionEvents with a new TimeLine rebuilt from the unescaped
                    ' string that WriteToXML stored.
                    Case "ConstructionEvents"
                        Dim xml As String = cXMLnode.InnerText
                        ConstructionEvents = DeepExLink.Utilities.XML.ImportFromXMLString(Of TimeLine)(xml)

                    ' Nested objects receive their element's child nodes and read them into the
                    ' existing instance, so that instance must not be Nothing.
                    Case "TopoOptions"
                        TopoOptions.ReadXML(cXMLnode.ChildNodes)

                    Case "TopoPointConnectionConnectors"
                        TopoPointConnectorContainer.ReadXMLlist(cXMLnode.ChildNodes, TopoPointConnectionConnectors)

                    Case "TopoPointConnectorDS.ShowResult"
                        ReadIntegerListFromXML(cXMLnode, TopoPointConnectorDS.ShowResult)

                    Case "BuildingDamageCostAnalysis"
                        BuildingDamageCostAnalysis.ReadXML(cXMLnode.ChildNodes)

                    Case "BuildingDamageCostProfiles"
                        BuildingDamageCostProfile.ReadXMLList(cXMLnode.ChildNodes, BuildingDamageCostProfiles)

                    Case "BuildingDamageSummary"
                        BuildingDamageSummary.ReadXML(cXMLnode.ChildNodes)

                    Case "BuildingDamageSummaryStage"
                        Building_SettlementDamage.ReadXMLlist(cXMLnode.ChildNodes, BuildingDamageSummaryStage)

                    Case "BuildingDamageMaxForView"
                        BuildingDamageMaxForView.ReadXML(cXMLnode.ChildNodes)


                    Case "TunnelCostOptions"
                        TunnelCostOptions.ReadXML(cXMLnode.ChildNodes)


                    Case "BasementWalls"
                        BasementWall.ReadXMLlist(cXMLnode.ChildNodes, BasementWalls)

                End Select
            Next

        End Sub

        ''' <summary>
        ''' The parameter order differs from WriteToXML: ID comes before GENNAME, and GENNAME
        ''' defaults to "Results3D".
        ''' </summary>
        Public Sub WriteXMLresults3D(ByRef wn As XmlWriter, ByRef ID As String, Optional ByRef GENNAME As String = "Results3D")
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", ID)
            ' The flag is always written, so ReadXMLresults3D can restore it even when no result
            ' lists follow.
            wn.WriteElementString("Frame3DisCalculated", Frame3DisCalculated)
            ' Waler and steel-connection results are written only for a calculated frame. A
            ' project saved before calculation holds just the flag, and on reading its collections
            ' keep their current contents.
            If Frame3DisCalculated Then
                WaleSegment.WriteXMLresultsList(wn, WaleSegments, "WalerResultsList")
                SteelConnectionInstance.WriteXMLresultList(wn, SteelConnections, "SteelConnectionResults")

            End If

            wn.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Matches the element names written by WriteXMLresults3D and passes each list's child
        ''' nodes, together with the project's own collection, to the matching reader.
        ''' </summary>
        Public Sub ReadXMLresults3D(ByRef wn As XmlNodeList)

            For Each cXMLnode As XmlNode In wn
                Select Case cXMLnode.LocalName

                    Case "Frame3DisCalculated"
                        Frame3DisCalculated = cXMLnode.InnerText

                    Case "WalerResultsList"
                        WaleSegment.ReadXMLresultsList(cXMLnode.ChildNodes, WaleSegments)


                    Case "SteelConnectionResults"
                        SteelConnectionInstance.ReadXMLresultList(cXMLnode.ChildNodes, SteelConnections)


                End Select
            Next

        End Sub

        ''' <summary>
        ''' Delegates to GetWallItemDXByTag with this project's wall perimeters and itself. iWP and
        ''' iSEG are passed by reference, so whatever that helper assigns to them reaches the
        ''' caller.
        ''' </summary>
        Public Function GetWallItemByTag(tag As String, ByRef iWP As Integer, ByRef iSEG As Integer) As WallItemDx
            Return GetWallItemDXByTag(tag, WallPerimeters, iWP, iSEG, Me)
        End Function

        ''' <summary>
        ''' Builds the tag from the prefix and the current counter, then advances the counter so the
        ''' next slab gets a new number. For example, NextTag 5 gives "SLAB3DD_5" and leaves NextTag
        ''' at 6.
        ''' </summary>
        Public Sub SetNextSlab3DTag(ByRef S3 As Slab3D, ByRef NextTag As Integer)
            S3.Tag = "SLAB3DD_" & NextTag
            NextTag += 1
        End Sub

        ''' <summary>
        ''' Called after the design section at DSindx has been removed, so stored indices match the
        ''' shortened list. Every perimeter and segment index at or above DSindx drops by one and is
        ''' clamped at 0. With DSindx 2, index 3 becomes 2 and index 2 becomes 1. With DSindx 0,
        ''' index 0 becomes -1 and is clamped back to 0. Items that pointed at the deleted section
        ''' therefore move to the one before it.
        ''' </summary>
        Public Shared Sub DeleteDesignSection(ByRef DSindx As Integer, ByRef WP As List(Of WallPerimeter), ByRef P3 As Project3D_Deep)
            Try
                ' The loop would also run zero times on an empty list, so this check only skips
                ' entering the loop.
                If WP.Count > 0 Then
                    For i As Integer = 0 To WP.Count - 1
                        If WP(i).DS_Index >= DSindx Then
                            WP(i).DS_Index -= 1
                            WP(i).DS_Index = Math.Max(WP(i).DS_Index, 0)
                        End If
                        ' Segments carry their own DSindex separately from the perimeter's
                        ' DS_Index, so both are shifted with the same rule.
                        For Each seg As WallSegment In WP(i).SEGS
                            If seg.DSindex >= DSindx Then
                                seg.DSindex -= 1
                                seg.DSindex = Math.Max(seg.DSindex, 0)
                            End If
                        Next
                    Next
                End If
            Catch ex As Exception
            End Try
            ' Slab handling has its own Try, so an exception in the wall loop does not stop slabs
            ' from being matched to the remaining design sections. Exceptions from either stage
            ' are discarded without being reported.
            Try
                Slab3D.RemoveOrMatchDSitemsForDeletedDS(DSindx, P3.Slabs3D, P3.DesignSections)
            Catch ex As Exception
            End Try
        End Sub
    End Class

End Module
