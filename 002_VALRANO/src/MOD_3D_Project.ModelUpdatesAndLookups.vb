' Supports a 3D deep-excavation project and keeps its linked DeepExLink model in step with it.
' Lowest-level lookups scan active wales and anchors for the smallest elevation at a given stage.
' Update routines push nodes, perimeters, buildings, supports, wales, footings, bearing plates and
' surfaces into DxLinkWrap.internalProject, mostly by clearing a category and then re-exporting
' it. Tag and name lookups walk perimeters, segments and wall items. The next-ID counters are
' handed out by post-increment allocators and written or read in a fixed, version-gated order by
' ToString and FromString. The Initialize routines create or rebuild the linked project, and
' SaveNextToProject writes it out as XML.
Partial Module MOD_3D_Project
    Partial Public Class Project3D_Deep
        '-----------------------------------------------
        '-- FUNCTIONS
        '-----------------------------------------------

        Public Shared Function Return_3D_LowestLevel(ByRef MyN As Integer, ByRef WL3 As List(Of WaleSegment), ByRef A3 As List(Of Anchor3D)) As Double

            ' 100000001 is the result when no wale or anchor is active at stage MyN, so callers
            ' must read it as "no level found" rather than as a real elevation.
            Dim MyLEV As Double = 100000001
            Dim MyIA As Integer

            If WL3 IsNot Nothing Then
                For I As Integer = 0 To WL3.Count - 1
                    ' MyN is clamped to each element's IsActive upper bound, so a stage past the
                    ' array's end uses the last flag. For example, with bounds 0..4 and MyN = 7,
                    ' index 4 is tested.
                    MyIA = Math.Min(MyN, WL3(I).IsActive.GetUpperBound(0))
                    If WL3(I).IsActive(MyIA) Then MyLEV = Math.Min(MyLEV, WL3(I).Z)
                Next
            End If

            If A3 IsNot Nothing Then
                For I As Integer = 0 To A3.Count - 1
                    MyIA = Math.Min(MyN, A3(I).IsActive.GetUpperBound(0))
                    ' For anchors, the level is taken from the Z of the start point X_START.
                    If A3(I).IsActive(MyIA) Then MyLEV = Math.Min(MyLEV, A3(I).X_START.Z)
                Next
            End If

            Return MyLEV

        End Function

        ''' <summary>
        ''' A negative MyCurrentLevel means the level is computed from P3's own WaleSegments and
        ''' Anchors3D through the first overload. Otherwise the stored entry in P3.D3_Levels is
        ''' returned directly. The WL3 argument is not read in either branch.
        ''' </summary>
        Public Shared Function Return_3D_LowestLevel(ByRef MyN As Integer, ByRef WL3 As List(Of WaleSegment), ByRef MyCurrentLevel As Integer, ByRef P3 As Project3D_Deep) As Double
            If MyCurrentLevel < 0 Then
                Return Return_3D_LowestLevel(MyN, P3.WaleSegments, P3.Anchors3D)
            Else
                Return P3.D3_Levels(MyCurrentLevel)
            End If
        End Function
        ''' <summary>
        ''' Works like the first overload, but only wales whose WP_Index equals iPER count, and
        ''' anchors are ignored. It returns the same 100000001 sentinel when no matching active wale
        ''' exists.
        ''' </summary>
        Public Shared Function Return_3D_LowestLevel_iPER(ByRef MyN As Integer, ByRef WL3 As List(Of WaleSegment), ByRef iPER As Integer) As Double

            Dim MyLEV As Double = 100000001
            Dim MyIA As Integer

            If WL3 IsNot Nothing Then
                For I As Integer = 0 To WL3.Count - 1
                    MyIA = Math.Min(MyN, WL3(I).IsActive.GetUpperBound(0))
                    If WL3(I).IsActive(MyIA) Then
                        If WL3(I).WP_Index = iPER Then MyLEV = Math.Min(MyLEV, WL3(I).Z)
                    End If
                Next
            End If

            Return MyLEV

        End Function
        Sub Translate_DSnames(Lnumber As Integer)
            ' With On Error Resume Next, an error on one design section is skipped and the loop
            ' moves on to the next section.
            On Error Resume Next
            For I As Integer = 0 To Me.DesignSections.GetUpperBound(0)
                Call Translate_DS_Name(Me.DesignSections(I), Lnumber)
            Next
        End Sub

        Sub Translate_DS_Name(ByRef DS As DesignSection, ByRef Lnumber As Integer)
            Dim I As Integer
            Dim T1 As String
            Dim T2 As String
            Dim T1A As String
            Dim T2A As String
            ' Lnumber = 1 replaces "Stage" with "Fase", and any other value does the reverse. The
            ' capitalised and lower-case forms are replaced in two separate passes.
            If Lnumber = 1 Then
                T1 = "Stage"
                T2 = "stage"

                T1A = "Fase"
                T2A = "fase"

            Else
                T1 = "Fase"
                T2 = "fase"

                T1A = "Stage"
                T2A = "stage"
            End If
            ' Errors inside the nested wall and stage loops are suppressed, so a failing stage
            ' name is left unchanged and the loops keep going.
            On Error Resume Next
            For w As Integer = 0 To DS.GetNumberOfWalls()
                For S As Integer = 0 To DS.GetNumberOfStages()
                    DS.Staging(w).S(S).Name = DS.Staging(w).S(S).Name.Replace(T1, T1A)
                    DS.Staging(w).S(S).Name = DS.Staging(w).S(S).Name.Replace(T2, T2A)
                Next
            Next
        End Sub
        '-------------------------------------------------------------------------------------------------------------------------
        Function UpdateAllInModel(Optional UpdateSurfaceB As Boolean = True)
            ' Nodes are rebuilt first, then perimeters, which also refresh buildings, then
            ' surfaces only when UpdateSurfaceB is True. Bearing plate types come next, then
            ' supports and wales, and finally footings.
            Call UpdateNodesInModel()
            Call UpdateWallPerimetersInModel()
            If UpdateSurfaceB Then
                Call UpdateSurfacesInModel()
            End If


            Call UpdateBearingPlateTypesInModel()
            Call UpdateSupportsInModel()
            Call UpdateFootingsInModel()
        End Function

        Function UpdateNodesInModel() As Boolean
            ' The global node store is cleared before export, so the model's nodes are fully
            ' replaced by the project's nodes rather than merged with them.
            Call DxLinkWrap.internalProject.GlobalProjectDB.ResetNodes()
            Call MOD_DeepLinkProjectGenerator.DeepExToHololensConverter.ExportNodesToProject(DxLinkWrap.internalProject, Me)
        End Function

        Function UpdateWallSectionsInModel() As Boolean
            ' Refreshes wall templates and beam sections through the wrapper, with nothing reset
            ' in this routine.
            Call DxLinkWrap.updateWallTemplates(Me)
            Call DxLinkWrap.UpdateBeamSections(Me)
        End Function

        Function UpdateBuildingsInModel() As Boolean
            ' Buildings are cleared and re-exported from this project, so any building removed
            ' from the project disappears from the model.
            Call DxLinkWrap.internalProject.CurrentModel().ResetBuildings()
            Call MOD_DeepLinkProjectGenerator.DeepExToHololensConverter.ExportBuildingsToModel(DxLinkWrap.internalProject.CurrentModel(), Me)
        End Function

        Function UpdateWallPerimetersInModel() As Boolean
            ' Each project perimeter is matched to a linked perimeter by Tag. If none exists, one
            ' is created with the same Tag and Name, so every project perimeter has a linked
            ' counterpart after the loop.
            For Each iP As WallPerimeter In Me.WallPerimeters
                Dim WP3D As DeepExLink.WallPerimeterDx = DxLinkWrap.internalProject.CurrentModel().GetWallPerimeter(iP.Tag)
                If WP3D Is Nothing Then
                    Dim WP3Dnew As New DeepExLink.WallPerimeterDx With {.Tag = iP.Tag, .Name = iP.Name}
                    Call DxLinkWrap.internalProject.CurrentModel().AddWallPerimeter(WP3Dnew)
                    WP3D = WP3Dnew
                End If

                ' The perimeter's current segments are converted to DeepExLink form. Their tag
                ' list goes to RemoveSegmentsByList, and then each converted segment is passed to
                ' UpdateSegment, so the linked perimeter is reconciled against the project's
                ' present segments.
                Dim complementSegments As List(Of DeepExLink.WallSegmentDx) = DxLinkWrapperClass.ConvertersToDxLink.WallsegmentsAsListFromPerimeterToDx(iP, Me)
                Dim complementSegmentsTags As List(Of String) = DeepExLink.ListManager.GetListOfTags(Of DeepExLink.WallSegmentDx)(complementSegments)
                WP3D.RemoveSegmentsByList(complementSegmentsTags, True)
                For Each seg As DeepExLink.WallSegmentDx In complementSegments
                    WP3D.UpdateSegment(seg, True)
                Next
            Next

            ' Buildings are refreshed once, after every perimeter has been processed.
            Call UpdateBuildingsInModel()
        End Function
        Function UpdateWallSegmentsInModel(ByRef segmentsChanged As List(Of WallSegment), ByRef perimeter As WallPerimeter, ByRef P3 As Project3D_Deep) As Boolean
            ' Nodes and perimeters are refreshed before the changed segments are handled
            ' individually.
            Call UpdateNodesInModel()
            Call UpdateWallPerimetersInModel()

            ' Each changed segment is first removed from the current model by its tag.
            For Each iseg As WallSegment In segmentsChanged
                Dim s3d As String = DxLinkWrap.internalProject.CurrentModel().RemoveSegmentByTag(iseg.Tag)
                If s3d IsNot Nothing Then
                End If
            Next
            ' The converted segments are added back only to the linked perimeter matching
            ' perimeter.Tag. If that perimeter is not found, the removed segments are not
            ' re-added. A segment whose conversion returns Nothing is also skipped.
            Dim wp As DeepExLink.WallPerimeterDx = DxLinkWrap.internalProject.CurrentModel().GetWallPerimeter(perimeter.Tag)
            If wp IsNot Nothing Then
                For Each iseg As WallSegment In segmentsChanged
                    Dim seg As DeepExLink.WallSegmentDx = DxLinkWrapperClass.ConvertersToDxLink.WallSegmentToDx(iseg, perimeter, P3)
                    If seg IsNot Nothing Then
                        Call wp.AddSegment(seg)
                    End If
                Next
            End If
            ' Supports and wales are re-exported afterwards.
            Call UpdateSupportsInModel()


        End Function

        Function UpdateSupportsInModel(Optional SkipAnchors As Boolean = False) As Boolean
            ' SkipAnchors = True keeps anchors where they are instead of moving them to follow
            ' their wall items. Their elevations are still reset in both cases.
            If Not SkipAnchors Then
                Call Project3D_Utilities.GroundAnchor.RepositionAnchorsAttachedToWallItems(Anchors3D, WallPerimeters, Me)
            End If
            Call Project3D_Utilities.GroundAnchor.ResetAllElevations(Anchors3D, Me)
            ' Supports and wales are both cleared before export, so the model mirrors only what
            ' the project currently holds.
            Call DxLinkWrap.internalProject.CurrentModel().ResetSupports()
            Call DxLinkWrap.internalProject.CurrentModel().ResetWales()
            Call MOD_DeepLinkProjectGenerator.DeepExToHololensConverter.ExportSupportsToModel(DxLinkWrap.internalProject.CurrentModel(), Me)
            Call MOD_DeepLinkProjectGenerator.DeepExToHololensConverter.ExportWalesToModel(DxLinkWrap.internalProject, Me)
        End Function

        Function UpdateStrutSectionsInModel() As Boolean
        End Function

        Function UpdateTiebackSectionsInModel() As Boolean
        End Function

        Function UpdateSlabSectionsInModel() As Boolean
        End Function

        Function UpdateWaleSectionsInModel() As Boolean
        End Function

        Function UpdateWaleSegmentsInModel() As Boolean
            ' A wale-segment change triggers a full support and wale refresh, including anchor
            ' repositioning.
            Call UpdateSupportsInModel()
        End Function

        Function UpdateStagesInModel() As Boolean
        End Function

        Function UpdateSurfacesInModel() As Boolean
            ' Surfaces are exported into the whole internal project, with no reset call made here.
            Call MOD_DeepLinkProjectGenerator.DeepExToHololensConverter.ExportSimple3dSurfacesToModel(DxLinkWrap.internalProject, Me)
        End Function

        Function UpdateFootingsInModel() As Boolean
            ' Footings are cleared and then re-exported from the project.
            Call DxLinkWrap.internalProject.CurrentModel().ResetFootings()
            Call MOD_DeepLinkProjectGenerator.DeepExToHololensConverter.ExportFootingsToModel(DxLinkWrap.internalProject.CurrentModel(), Me)
        End Function

        Function UpdateBearingPlateTypesInModel() As Boolean
            ' Bearing plate types are cleared and then re-exported from the project.
            Call DxLinkWrap.internalProject.CurrentModel().ResetBearingPlateTypes()
            Call MOD_DeepLinkProjectGenerator.DeepExToHololensConverter.ExportBearingPlateTypesToModel(DxLinkWrap.internalProject.CurrentModel(), Me)
        End Function

        '--------------------------------------------------------------------------------
        Function ModelSegmentsChanged() As Boolean

        End Function
        Function SetNextWallSectionTag() As String
            ' The tag uses the counter's value before it is incremented. For example, a counter of
            ' 3 gives "WALL_SECTION_3" and leaves the counter at 4.
            SetNextWallSectionTag = "WALL_SECTION_" & CounterNextWallSection
            Me.CounterNextWallSection += 1
        End Function

        Function GetWallSegmentByTag(ByRef tag As String, Optional ByRef iWP As Integer = -1) As WallSegment
            ' The search is linear over perimeters and then segments, and the first tag match
            ' wins. iWP is set only on a match and keeps the caller's value otherwise. Unlike the
            ' item lookups below, the tags are compared without ToUpper.
            If Me.WallPerimeters.Count = 0 Then Return Nothing
            For iP As Integer = 0 To Me.WallPerimeters.Count - 1
                For [iS] As Integer = 0 To Me.WallPerimeters(iP).SEGS.Count - 1
                    If WallPerimeters(iP).SEGS([iS]).Tag = tag Then
                        iWP = iP
                        Return WallPerimeters(iP).SEGS([iS])
                    End If
                Next
            Next
            Return Nothing
        End Function
        Function GetSegmentDxByTag(tag As String) As DeepExLink.WallSegmentDx
            ' The tag is looked up in the current linked model, not in the project's perimeters.
            Return Me.DxLinkWrap.internalProject.CurrentModel().FindSegmentByTag(tag)
        End Function

        Public Function GetWallItemDXByTag(ByRef valTAG As String, ByRef WP As List(Of WallPerimeter), ByRef WPindex As Integer, ByRef iSEG As Integer, ByRef P3 As Project3D_Deep) As DeepExLink.WallItemDx
            ' Searches only the single segment given by WPindex and iSEG, comparing tags
            ' case-insensitively through ToUpper.
            If WP.Count = 0 Then Return Nothing
            If WPindex > WP.Count - 1 Then Return Nothing
            Dim iL As New List(Of DeepExLink.WallItemDx)
            iL = WP(WPindex).SEGS(iSEG).GetItemList(P3)
            If iL.Count > 0 Then
                For I As Integer = 0 To iL.Count - 1
                    If valTAG.ToUpper = iL(I).Tag.ToUpper Then
                        Return iL(I)
                    End If
                Next
            End If
            Return Nothing
        End Function

        Public Function FindWallItemDXByTag(ByRef valTAG As String, ByRef WP As List(Of WallPerimeter), ByRef WPindex As Integer, ByRef iSEG As Integer) As DeepExLink.WallItemDx
            ' Searches every segment of every perimeter and reports where the item was found
            ' through WPindex and iSEG. If nothing matches, both become -1. An empty perimeter
            ' list returns early without touching either index.
            If WP.Count = 0 Then Return Nothing
            For p As Integer = 0 To WP.Count - 1
                For s As Integer = 0 To WP(p).SEGS.Count - 1
                    Dim iL As New List(Of DeepExLink.WallItemDx)
                    iL = WP(p).SEGS(s).GetItemList(Me)
                    If iL.Count > 0 Then
                        For I As Integer = 0 To iL.Count - 1
                            If valTAG.ToUpper = iL(I).Tag.ToUpper Then
                                WPindex = p
                                iSEG = s
                                Return iL(I)
                            End If
                        Next
                    End If
                Next
            Next
            WPindex = -1
            iSEG = -1
            Return Nothing
        End Function

        Public Function FindWallItemDXByName(ByRef valNAME As String, ByRef WP As List(Of WallPerimeter), ByRef WPindex As Integer, ByRef iSEG As Integer) As DeepExLink.WallItemDx
            ' Same search as FindWallItemDXByTag, but it matches the item Name case-insensitively,
            ' with the same -1 results when nothing matches.
            If WP.Count = 0 Then Return Nothing
            For p As Integer = 0 To WP.Count - 1
                For s As Integer = 0 To WP(p).SEGS.Count - 1
                    Dim iL As New List(Of DeepExLink.WallItemDx)
                    iL = WP(p).SEGS(s).GetItemList(Me)
                    If iL.Count > 0 Then
                        For I As Integer = 0 To iL.Count - 1
                            If valNAME.ToUpper = iL(I).Name.ToUpper Then
                                WPindex = p
                                iSEG = s
                                Return iL(I)
                            End If
                        Next
                    End If
                Next
            Next
            WPindex = -1
            iSEG = -1
            Return Nothing
        End Function

        Public Function GetWallSegmentWithWallItemDXByTag(ByRef valTAG As String, ByRef WP As List(Of WallPerimeter), ByRef WPindex As Integer) As WallSegment
            ' Returns the segment that owns the item with the matching tag, compared
            ' case-insensitively. WPindex is written only on a match.
            If WP.Count > 0 Then
                For p As Integer = 0 To WP.Count - 1
                    If WP(p).SEGS.Count > 0 Then
                        For s As Integer = 0 To WP(p).SEGS.Count - 1
                            Dim iL As New List(Of DeepExLink.WallItemDx)
                            iL = WP(p).SEGS(s).GetItemList(Me)
                            If iL.Count > 0 Then
                                For i As Integer = 0 To iL.Count - 1
                                    If valTAG.ToUpper = iL(i).Tag.ToUpper Then
                                        WPindex = p
                                        Return WP(p).SEGS(s)
                                    End If
                                Next
                            End If
                        Next
                    End If
                Next
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Post-increment allocator: it returns the current counter and then advances it. IDs
        ''' therefore stay distinct only as long as the counter is saved and restored through
        ''' ToString and FromString.
        ''' </summary>
        Public Function GetNextAvailablePerimeterIndex() As Integer
            Dim MyIND As Integer

            MyIND = CounterNextWallPerimeter
            Me.CounterNextWallPerimeter += 1

            Return MyIND

        End Function

        ''' <summary>
        ''' Same post-increment pattern for footing indices.
        ''' </summary>
        Public Function GetNextAvailableFootingIndex() As Integer
            Dim MyIND As Integer

            MyIND = CounterNextFooting
            Me.CounterNextFooting += 1

            Return MyIND

        End Function

        ''' <summary>
        ''' Same post-increment pattern for bearing plate indices.
        ''' </summary>
        Public Function GetNextAvailableBearingPlateIndex() As Integer
            Dim MyIND As Integer

            MyIND = CounterNextBearingPlate
            Me.CounterNextBearingPlate += 1

            Return MyIND

        End Function

        ''' <summary>
        ''' Same post-increment pattern for geo-section indices.
        ''' </summary>
        Public Function GetNextAvailableGeoSectionIndex() As Integer
            Dim MyIND As Integer

            MyIND = CounterNextGeoSection
            Me.CounterNextGeoSection += 1

            Return MyIND

        End Function
        Public Function GetNextGeoSectionTag() As String
            ' Each call consumes one geo-section index. For example, a counter of 5 yields
            ' "GEOS_5" and advances the counter to 6.
            Dim sTAG As String = "GEOS_" & Me.GetNextAvailableGeoSectionIndex
            Return sTAG
        End Function

        Public Sub SetBoringCounters()

            ' The loop starts at 1, so the boring at index 0 never receives an ID.
            For ib As Integer = 1 To Me.Borings.Count - 1
                ' Borings with an ID of zero or less get negative IDs taken from the counter. For
                ' example, with the counter at 2, two such borings become -3 and -4. Borings that
                ' already have negative IDs are renumbered on every call.
                If Me.Borings(ib).DataBaseID <= 0 Then
                    Me.CounterBoringDBID += 1
                    Me.Borings(ib).DataBaseID = 0 - Me.CounterBoringDBID
                End If
            Next
        End Sub

        Public Sub InitializeAsNew()
            ' Replaces the linked project with an empty one and clears both update flags, so later
            ' loads and saves start from a blank state.
            DxLinkWrap.internalProject = New DeepExLink.DeepExProject
            DxLinkWrap.wallPerimetersUpdated = False
            DxLinkWrap.wallTemplatesUpdated = False
        End Sub

        Public Sub InitializeFromProject()
            Call DxLinkWrap.UpdateFromProject(Me)
            Call DxLinkWrap.updateWallTemplates(Me)

        End Sub

        Public Sub InitializeFromFile(ByRef P3 As Project3D_Deep)
            Call Me.InitializeAsNew()
            ' Falls back to rebuilding from P3 when the save file cannot be loaded. Wall templates
            ' are regenerated only if neither path has already marked them updated.
            If Not DxLinkWrap.UpdateFromSaveFile() Then
                Call DxLinkWrap.UpdateFromProject(P3)
            End If
            If Not DxLinkWrap.wallTemplatesUpdated Then Call DxLinkWrap.updateWallTemplates(Me)
        End Sub
        Public Function SaveNextToProject() As Boolean
            ' XML is written only when saving beside the project is enabled and the perimeters
            ' have been flagged as updated. Every other path reaches End Function and returns the
            ' default False.
            If fl_SaveBesideProjects Then
                If DxLinkWrap.wallPerimetersUpdated Then
                    If DxLinkWrap.ExportProjectToXML Then
                        Console.WriteLine("Project Saved")
                        Return True
                    Else
                        Console.WriteLine("Project save failed")
                        Return False
                    End If
                End If
            Else
                Console.WriteLine("External save disabled.")
            End If
        End Function
        Overloads Function ToString(ByRef DIVS As String, ByRef MyVER As Double) As String

            ' Each counter is appended as its own CRLF-terminated line only when MyVER is at least
            ' the version that introduced it. For example, MyVER 17.15 writes five lines. The
            ' order must match FromString exactly, or every later value is read into the wrong
            ' field.
            If MyVER >= 17.08 Then ToString += Me.CounterNextWallPerimeter & vbCrLf

            If MyVER >= 17.11 Then ToString += Me.CounterNextBracingLine & vbCrLf

            If MyVER >= 17.15 Then
                ToString += Me.CounterNextStrut3D & vbCrLf
                ToString += Me.CounterNextAnchor3D & vbCrLf
                ToString += Me.CounterNextWaleSegment & vbCrLf
            End If

            If MyVER >= 17.16 Then ToString += Me.CounterNextWallSection & vbCrLf

            If MyVER >= 17.18 Then ToString += CounterNextStrutLengthPoint & vbCrLf

            If MyVER >= 18.12 Then ToString += CounterNextSlab3D & vbCrLf

            If MyVER >= 18.13 Then ToString += CounterNextWallItem & vbCrLf

            If MyVER >= 18.16 Then ToString += CounterNextBearingPlate & vbCrLf

        End Function

        Overloads Sub FromString(ByRef e As String, ByRef n As Integer, ByRef DIVS As String, ByRef MyVER As Double)


            ' Reads the counters in the same order ToString writes them, one CRLF-terminated field
            ' at a time from position n in e. CInt throws if a field is not numeric.
            If MyVER >= 17.08 Then
                Me.CounterNextWallPerimeter = CInt(GetTextToCharNew(e, n, vbCrLf))
            Else
                Me.CounterNextWallPerimeter = 0
            End If

            If MyVER >= 17.11 Then
                Me.CounterNextBracingLine = CInt(GetTextToCharNew(e, n, vbCrLf))
            Else
                Me.CounterNextBracingLine = 0
            End If

            If MyVER >= 17.15 Then
                Me.CounterNextStrut3D = CInt(GetTextToCharNew(e, n, vbCrLf))

                Me.CounterNextAnchor3D = CInt(GetTextToCharNew(e, n, vbCrLf))

                Me.CounterNextWaleSegment = CInt(GetTextToCharNew(e, n, vbCrLf))
            Else

            End If
            If MyVER >= 17.16 Then
                Me.CounterNextWallSection = CInt(GetTextToCharNew(e, n, vbCrLf))
            End If
            If MyVER >= 17.18 Then
                Me.CounterNextStrutLengthPoint = CInt(GetTextToCharNew(e, n, vbCrLf))
            End If
            If MyVER >= 18.12 Then
                Me.CounterNextSlab3D = CInt(GetTextToCharNew(e, n, vbCrLf))
            End If
            If MyVER >= 18.13 Then
                Me.CounterNextWallItem = CInt(GetTextToCharNew(e, n, vbCrLf))
            End If
            If MyVER >= 18.16 Then
                Me.CounterNextBearingPlate = CInt(GetTextToCharNew(e, n, vbCrLf))
            End If

        End Sub

        Public Function GetBracingLineByTag(ByRef TAG As String, Optional ByRef WP_Index As Integer = -1, Optional ByRef WSEG_Indx As Integer = -1) As BracingLine3D

            ' Bracing lines are searched through every segment of every perimeter and compared
            ' case-insensitively. WP_Index and WSEG_Indx are set only when a match is found.
            If Me.WallPerimeters Is Nothing Then Return Nothing
            For iP As Integer = 0 To WallPerimeters.Count - 1
                For [iS] As Integer = 0 To WallPerimeters(iP).SEGS.Count - 1
                    If WallPerimeters(iP).SEGS([iS]).BracingLines.Count > 0 Then
                        For ib As Integer = 0 To WallPerimeters(iP).SEGS([iS]).BracingLines.Count - 1
                            If WallPerimeters(iP).SEGS([iS]).BracingLines(ib).Tag.ToUpper = TAG.ToUpper Then
                                WP_Index = iP
                                WSEG_Indx = [iS]
                                Return WallPerimeters(iP).SEGS([iS]).BracingLines(ib)
                            End If
                        Next
                    End If
                Next
            Next

            Return Nothing

        End Function

    End Class

End Module
