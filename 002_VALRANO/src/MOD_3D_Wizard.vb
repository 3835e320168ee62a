' Builds a 3D excavation model for one wall of a design section inside a 3D project. It can first
' reset node elevations from the wall top and the stage surfaces. It then makes sure a wall
' perimeter exists and fills it from a chosen perimeter, and sets up an excavation surface whose
' per-stage elevations follow the design stages. Next it deletes the wale segments tied to that
' wall perimeter, re-examines the project's 3D items, and walks the section's non-pile supports on
' the wall to create wales, struts, anchors or slabs, or hands the whole job to a wall-item
' generator. Finally it completes hydraulic wales and struts and regenerates steel connections,
' keeping every per-stage array offset by MyN0 leading slots.
Partial Module MOD_3D_Wizard
    Partial Public Class WizardDeepEX3D
        ''' <summary>
        ''' Most arguments are ByRef, so iWP, iSur, NV, WP, SUR, WLS and SkipProject3DInitialization
        ''' can come back changed. A negative iWP or iSur asks for a new wall perimeter or surface
        ''' to be appended. MyN0 is the number of extra stage slots placed before the design stages
        ''' in every IsActive, Zuser and Z array built here.
        ''' </summary>
        Public Shared Sub Gen3D_ModelWizard(ByRef iPER As Integer, ByRef iSur As Integer, ByRef iWP As Integer, ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef DS_Index As Integer, ByRef iWall As Integer, ByRef PER As List(Of MOD_Perimeters3D.Perimeter3D), ByRef NN() As MOD_Draw2DPlan.NODE, ByRef NV() As MOD_Draw2DPlan.NODE_VAR, ByRef WP As List(Of MOD_WallPerimeters.WallPerimeter), ByRef WLS As List(Of MOD_Wales3D.WaleSegment), ByRef SUR As List(Of MOD_Surfaces3D.Surface3D), ByVal ResetNodeEL As Boolean, ByRef MyN0 As Integer, ByRef IsRectB As Boolean, ByRef GenAllWalesB As Boolean, ByRef PER_SP1 As Double, ByRef iHYDwale As Integer, ByRef UseHYDwale As Boolean, ByVal IgnoreDeletePerimeters As Boolean, ByVal GenWallItemsModelling As Integer, ByRef SkipProject3DInitialization As Boolean, ByRef ForceCustomStrutLocations As Boolean, ByRef dxUser As List(Of Double), ByRef dyUser As List(Of Double), ByRef ForceStrutSectionB As Boolean, ByRef StrutSectionType As Integer, ByRef UserStrutIndx As Integer, ByRef P3 As MOD_3D_Project.Project3D_Deep)

            Dim CrNodes() As Integer
            Dim CrNEL() As Integer
            Dim CrNVAR() As Integer
            Dim CrNVARZ() As Integer
            Dim CrNvarEL() As Integer
            Dim CrNvarELZ() As Integer
            Dim a As Double


            ' PER_SP1 is read as a percentage, so 50 or -50 both give a = 0.5. This factor scales
            ' each support spacing S into the first strut or anchor offset, e.g. S = 4 gives 2.
            a = Math.Abs(PER_SP1 / 100)


            ' The six Cr arrays are filled before any wale is deleted, because they are handed
            ' back to Examine3D_Items further down. A failure is swallowed and leaves them
            ' unassigned.
            Try
                'dummy call to get Backup Indexes
                P3.Examine3D_PassOriginalIndexes(CrNodes, CrNVAR, CrNEL,
                                      CrNvarEL, CrNVARZ, CrNvarELZ)
            Catch ex As Exception

            End Try


            Dim i As Integer
            Dim k As Integer
            Dim iLast As Integer
            Dim W2 As Integer
            Dim NL As Integer
            Dim NL_1 As Integer
            Dim NSP As Integer
            Dim SP1 As String
            Dim IY1 As Integer
            Dim IY2 As Integer
            Dim iSlab As Integer
            Dim j As Integer
            Dim F As Boolean


            If ResetNodeEL Then
                'set all node elevations to the top of the wall
                Try
                    Dim iUN As Integer = NN.GetUpperBound(0)
                    For i = 0 To iUN
                        ' Every node takes the top elevation of wall iWall. An empty or unset NN
                        ' ends in the empty Catch.
                        NN(i).Z = DS.MyWall(iWall).Top
                    Next
                Catch ex As Exception

                End Try

                Try
                    Dim NSI As Integer = DS.GetNumberOfStages()
                    Dim IV As Integer = NV.GetUpperBound(0)
                    For i = 0 To IV
                        ' Slot j of each variable node's Z holds the left surface of stage j -
                        ' MyN0, and the leading slots hold the first staging's left surface. For
                        ' example, with MyN0 = 2 and NSI = 3, slots 0 and 1 get the staging value
                        ' and slots 2 to 5 read Stages(0) to Stages(3).
                        ReDim Preserve NV(i).Z(NSI + MyN0)

                        'set stage 0 to surface of 1st stage
                        If MyN0 > 0 Then
                            For j = 0 To MyN0 - 1
                                NV(i).Z(j) = DS.Staging(0).S(0).SurfaceL(0).Y
                            Next

                        End If


                        For j = MyN0 To NSI + MyN0
                            NV(i).Z(j) = DS.Stages(j - MyN0).SurfaceL(0).Y
                        Next
                    Next
                Catch ex As Exception

                End Try

            End If

            NL = PER(iPER).N1.GetUpperBound(0)
            Dim NWPs As Integer
            ' A failing Count is treated the same as an empty list, which sends control into the
            ' branch that builds perimeter 0.
            Try
                NWPs = WP.Count - 1
            Catch ex As Exception
                NWPs = -1
            End Try

            ' With no wall perimeter, the list is reset and iWP is forced to 0. The placeholder
            ' built with False and Nothing is replaced straight away by one built against P3 and
            ' named "Wall Perimeter 0".
            If NWPs < 0 Then
                NWPs = 0
                WP.Clear()
                WP.Add(New MOD_WallPerimeters.WallPerimeter(False, Nothing))
                WP(NWPs) = New MOD_WallPerimeters.WallPerimeter(True, P3)
                WP(NWPs).Name = "Wall Perimeter " & NWPs
                iWP = 0
            Else
                ' A negative iWP appends a new perimeter and points iWP at it. Any other value is
                ' clamped to the last index, so iWP = 7 with three perimeters becomes 2.
                If iWP < 0 Then
                    WP.Add(New MOD_WallPerimeters.WallPerimeter(True, P3))
                    NWPs = WP.Count - 1
                    iWP = NWPs
                    WP(NWPs).Name = "Wall Perimeter " & NWPs
                Else
                    iWP = Math.Min(iWP, NWPs)
                End If
            End If


            ' IsActive gets MyN0 + 1 slots, so NL_1 equals MyN0 when it is passed to
            ' SetFromPerimeter.
            ReDim Preserve WP(iWP).IsActive(MyN0)

            NL_1 = WP(iWP).IsActive.GetUpperBound(0)

            ' Copies the geometry of perimeter iPER into the selected wall perimeter and ties it
            ' to this design section and wall.
            WP(iWP).SetFromPerimeter(PER(iPER), iPER, DS_Index, iWall, NL_1, MyN0, P3)

            NL = DS.GetNumberOfStages


            iLast = SUR.Count - 1
            Try
                ' A negative iSur appends a new surface and returns its index through iSur, so
                ' later slabs can point to it.
                If iSur < 0 Then
                    Dim NewSur As New MOD_Surfaces3D.Surface3D
                    iLast += 1
                    SUR.Add(NewSur)
                    iSur = iLast
                End If

                SUR(iSur).Type = 1 'eksxes epifaneia
                SUR(iSur).UserZ = True
                SUR(iSur).MyColor = Color.Khaki
                SUR(iSur).Name = "Excavation Surface " & iSur

                ' NFIX and NVAR are cleared in separate Try blocks, so a failure on one does not
                ' stop the other.
                Try
                    SUR(iSur).NFIX = Nothing
                Catch ex As Exception

                End Try

                Try

                    SUR(iSur).NVAR = Nothing
                Catch ex As Exception

                End Try

                ' The surface takes its outline from perimeter iPER, offset by wall perimeter iWP.
                ' Its Z comes from the perimeter, because ForceZper is the only force flag left
                ' on.
                SUR(iSur).iPER = iPER
                SUR(iSur).UsePerimeter = True
                SUR(iSur).UseWallOffset = True
                SUR(iSur).WP_Index = iWP
                SUR(iSur).ForceZ = False
                SUR(iSur).ForceZfix = False
                SUR(iSur).ForceZper = True

                NL = DS.GetNumberOfStages()

                ' IsActive and Zuser both get NL + MyN0 + 1 slots. The leading MyN0 slots are
                ' inactive at the first staging's right surface, and slot i from MyN0 onward reads
                ' the right surface of Stages(i - MyN0).
                ReDim Preserve SUR(iSur).IsActive(NL + MyN0)

                ReDim Preserve SUR(iSur).Zuser(NL + MyN0)

                If MyN0 > 0 Then
                    For i = 0 To MyN0 - 1
                        SUR(iSur).IsActive(i) = False
                        SUR(iSur).Zuser(i) = DS.Staging(0).S(0).SurfaceR(0).Y
                    Next
                End If

                For i = MyN0 To NL + MyN0
                    SUR(iSur).IsActive(i) = True
                    SUR(iSur).Zuser(i) = DS.Stages(i - MyN0).SurfaceR(0).Y
                Next


                ' When the first design stage's elevation equals the last point of the first
                ' staging's left surface, the surface is switched off for that stage. Any
                ' exception in this block silently drops the rest of the surface setup.
                If SUR(iSur).Zuser(MyN0) = DS.Staging(0).S(0).SurfaceL(DS.Staging(0).S(0).SurfaceL.GetUpperBound(0)).Y Then
                    SUR(iSur).IsActive(MyN0) = False
                End If

            Catch ex As Exception
            End Try


            'delete existing wale segments
            Try
                ' The loop runs backwards, so each removal only shifts entries that have already
                ' been checked. Each wale of wall perimeter iWP is deleted through a throwaway
                ' WaleSegment, and the same position is dropped from CrNvarELZ before that array
                ' goes to Examine3D_Items.
                iLast = P3.WaleSegments.Count - 1
                For i = iLast To 0 Step -1
                    If P3.WaleSegments(i).WP_Index = iWP Then
                        Dim AS1 As New MOD_Wales3D.WaleSegment(False, 0, P3)
                        AS1.Delete_WaleSegment3D(P3.WaleSegments, i, False, P3)
                        MOD_Math.Array_RemoveItem(CrNvarELZ, i)
                    End If
                Next
            Catch ex As Exception
            End Try

            'reexamine 3d items
            Try
                ' Rebuilds the project's 3D items against the backup index arrays once the
                ' deletions are done. IgnoreDeletePerimeters is passed through unchanged.
                P3.Examine3D_Items(P3.NODES, P3.NODES_VAR, CrNodes, CrNVAR, CrNEL, CrNVARZ,
                                    CrNvarEL, CrNvarELZ, P3.Perimeters3D, P3.Surfaces3D, P3.Struts3D,
                                    P3.WallPerimeters, P3.WaleSegments, IgnoreDeletePerimeters, False)
            Catch ex As Exception

            End Try

            ' iA counts the selected supports, with -1 meaning none. iW tracks the index of the
            ' last wale in WLS and is refreshed after every generator call.
            Dim iA As Integer = -1
            Dim iW As Integer = -1
            iSlab = -1
            Try
                ' Only the anchor count is guarded, so a missing anchor list gives -1 here, while
                ' missing strut or slab lists throw.
                IY1 = P3.Anchors3D.Count - 1
            Catch ex As Exception
                IY1 = -1
            End Try

            IY2 = P3.Struts3D.Count - 1
            iSlab = P3.Slabs3D.Count - 1

            Try
                W2 = WLS.Count - 1
            Catch ex As Exception
                W2 = -1
            End Try

            iW = W2

            Dim ID() As Integer
            ' An exception anywhere in this block abandons the remaining supports and is shown.
            ' The hydraulic and connection steps after SKIP_GEN still run.
            Try
                NSP = DS.Supports.Count - 1
                For i = 0 To NSP
                    ' A support is taken when it is a non-pile with either its WallIndex or its
                    ' WallIndexEnd on iWall.
                    If DS.Supports(i).IsPile = False And (DS.Supports(i).WallIndex = iWall Or
                        DS.Supports(i).WallIndexEnd = iWall) Then
                        iA = iA + 1
                        ' ID keeps the indexes of the chosen supports in order. If supports 0, 2
                        ' and 5 qualify, ID = {0, 2, 5} and iA = 2.
                        ReDim Preserve ID(iA)

                        ID(iA) = i

                    End If
                Next


                If iA >= 0 Then
                    ' Mode 0 and any value other than 1 fall through to per-support generation.
                    ' Mode 1 reinitialises P3, builds every wall item in one call, tells the
                    ' caller to skip its own 3D initialisation, and jumps past smart strut
                    ' generation straight to the hydraulic and connection steps.
                    Select Case GenWallItemsModelling
                        Case 0

                        Case 1
                            P3.InitializeFromProject()

                            MOD_3D_Project.Project3D_Utilities.WallPerimeterWiz.GenerateWallItemsAndBracingLinesAndAnchors(WP(iWP), DS, iWall, DS.MyWallIndex(iWall),
                                P3.WallSections, DS_Index, iWP, P3, True)
                            SkipProject3DInitialization = True
                            GoTo SKIP_GEN
                    End Select
                End If


                If iA >= 0 Then
                    NL_1 = WP(iWP).SEGS.Count - 1
                    ' NLL_Start records how many wales existed before this loop and is passed
                    ' unchanged to each generator call.
                    Dim NLL_Start As Integer = 0
                    If WLS IsNot Nothing Then
                        NLL_Start = WLS.Count
                    End If
                    For i = 0 To iA
                        ' NL_1 becomes the upper bound of this support's IsActive, and generators
                        ' receive NL_1 + MyN0 as the last stage slot.
                        NL_1 = DS.Supports(ID(i)).IsActive.GetUpperBound(0)

                        ' SP1 is a letter taken from the support's position in ID, not from its
                        ' support index, so the first selected support is "A" and the third is
                        ' "C".
                        If DS.Supports(ID(i)).Type = 1 And IsRectB Then
                            SP1 = Chr(65 + i)
                            Dim tStrutSctType As Integer =
                                DS.Supports(ID(i)).StrutSectionType
                            Dim tStrutIndx As Integer = DS.Supports(ID(i)).Index
                            ' ForceStrutSectionB replaces the support's own strut section type and
                            ' index with the user's choice.
                            If ForceStrutSectionB Then
                                tStrutSctType = StrutSectionType
                                tStrutIndx = UserStrutIndx
                            End If

                            Gen3D_RectShapeWalesAndStruts(NN, NV, WP(iWP), WLS, iW, 0, P3.Struts3D, MyN0, NL_1 + MyN0,
                                DS.Supports(ID(i)).Z, ID(i), iWP, DS.Supports(ID(i)).S * a, DS.Supports(ID(i)).S,
                                DS.Supports(ID(i)).IsActive, SP1, NLL_Start, tStrutIndx, tStrutSctType, UseHYDwale,
                                iHYDwale, ForceCustomStrutLocations, dxUser, dyUser, P3)
                            ' The generator can add several wales, so iW is moved to the last
                            ' entry of WLS.
                            iW = WLS.Count - 1

                        ElseIf DS.Supports(ID(i)).Type = 6 And IsRectB And ForceCustomStrutLocations Then

                            ' A type 6 support takes the rectangular strut path only when custom
                            ' strut locations are forced. Otherwise it falls to the branch below.
                            SP1 = Chr(65 + i)
                            Dim tStrutSctType As Integer = DS.Supports(ID(i)).StrutSectionType
                            Dim tStrutIndx As Integer = DS.Supports(ID(i)).Index
                            If ForceStrutSectionB Then
                                tStrutSctType = StrutSectionType
                                tStrutIndx = UserStrutIndx
                            End If

                            Gen3D_RectShapeWalesAndStruts(NN, NV, WP(iWP), WLS, iW, 0, P3.Struts3D, MyN0, NL_1 + MyN0,
                                DS.Supports(ID(i)).Z, ID(i), iWP, DS.Supports(ID(i)).S * a, DS.Supports(ID(i)).S,
                                DS.Supports(ID(i)).IsActive, SP1, NLL_Start, tStrutIndx, tStrutSctType, UseHYDwale,
                                iHYDwale, ForceCustomStrutLocations, dxUser, dyUser, P3)
                            iW = WLS.Count - 1

                        Else

                            ' With GenAllWalesB, every type except 3 goes to the full-shape
                            ' generator. Type 6 also passes the section index of its wale support.
                            ' F records that this path ran, and Continue For skips the per-type
                            ' wale code below.
                            If GenAllWalesB Then

                                If DS.Supports(ID(i)).Type <= 2 Or DS.Supports(ID(i)).Type = 2 Or
                                    DS.Supports(ID(i)).Type = 4 Or DS.Supports(ID(i)).Type = 5 Or
                                    DS.Supports(ID(i)).Type = 6 Then

                                    Dim Ang As Double = DS.Supports(ID(i)).Angle
                                    SP1 = Chr(65 + i)
                                    Dim SPX As Integer = 0
                                    If DS.Supports(ID(i)).Type = 6 Then
                                        SPX = MOD_WaleBeams.WaleSupports(DS.Supports(ID(i)).Index).SectionIndex
                                    End If

                                    Gen3D_FullShapeWalesAndSupportsNew(NN, NV, WP(iWP), WLS, iW, SPX,
                                            P3.Struts3D, P3.Anchors3D, DS.Supports(ID(i)).Type, MyN0, NL_1 + MyN0, DS.Supports(ID(i)).Z, ID(i), iWP, DS.Supports(ID(i)).S * a,
                                            DS.Supports(ID(i)).S, DS.Supports(ID(i)).IsActive, SP1, DS.Supports(ID(i)).Lfree,
                                            DS.Supports(ID(i)).Lfix, Ang, NLL_Start, DS, DS.Supports(ID(i)).StrutSectionType,
                                            UseHYDwale, iHYDwale, P3)

                                    iW = WLS.Count - 1
                                    F = True
                                    Continue For
                                End If
                            End If

                            ' Without the full-shape path, each support of type 2 or below, 4 or 5
                            ' gets one wale on wall segment 0 at the support elevation, spanning
                            ' N1 = 0 to N2 = 1.
                            If DS.Supports(ID(i)).Type <= 2 Or DS.Supports(ID(i)).Type = 2 Or
                                DS.Supports(ID(i)).Type = 4 Or DS.Supports(ID(i)).Type = 5 Then
                                WLS.Add(New MOD_Wales3D.WaleSegment(True, P3))
                                iW = WLS.Count - 1
                                WLS(iW).Name = "Wale_" & iW
                                WLS(iW).SP_Index = ID(i)
                                WLS(iW).WP_Index = iWP
                                WLS(iW).WS_Index = 0
                                WLS(iW).UseWallSegment = True
                                WLS(iW).Z = DS.Supports(ID(i)).Z
                                WLS(iW).WL_Index = 0
                                WLS(iW).WalerSectionType = 0

                                ' The hydraulic section is used only for positive support types,
                                ' so a type 0 support keeps the ordinary section 0.
                                If UseHYDwale Then
                                    If DS.Supports(ID(i)).Type > 0 Then
                                        WLS(iW).WL_Index = iHYDwale
                                        WLS(iW).WalerSectionType = 1
                                    End If
                                End If

                                WLS(iW).AutoZ = True
                                WLS(iW).N1 = 0
                                WLS(iW).N2 = 1
                                WLS(iW).UserActive = True
                                NL_1 = DS.Supports(ID(i)).IsActive.GetUpperBound(0)
                                ' Support flag j is copied into slot j + MyN0 and the leading
                                ' slots are set off. With MyN0 = 1 and flags {True, False}, the
                                ' result is {False, True, False}.
                                ReDim Preserve WLS(iW).IsActive(NL_1 + MyN0)

                                For j = 0 To NL_1
                                    WLS(iW).IsActive(j + MyN0) = DS.Supports(ID(i)).IsActive(j)
                                Next

                                If MyN0 > 0 Then
                                    For j = 0 To MyN0 - 1
                                        WLS(iW).IsActive(j) = False
                                    Next

                                End If

                                ' The order matters for hydraulic wales: the length is measured
                                ' first, the components are chosen from it and from the selected
                                ' hydraulic waler, and the segment list is built last.
                                If WLS(iW).WalerSectionType = 1 Then

                                    Dim hydLength As Double = WLS(iW).HYDwaleSegmentLength(P3)
                                    WLS(iW).HYDcomponents = WLS(iW).autoCompleteHydWale(hydLength, P3.HydraulicWalers(WLS(iW).WL_Index))
                                    WLS(iW).HYDsegs = WLS(iW).generateHydWaleSegList(P3)
                                End If

                                Select Case DS.Supports(ID(i)).Type
                                    Case 0 'ankyres
                                        ' The anchor added here is replaced at once by one built
                                        ' with True. It hangs from the wale just created, with
                                        ' both WS indexes set to iW, and starts S / 2 along it, so
                                        ' S = 3 gives Xoff1 = 1.5.
                                        P3.Anchors3D.Add(New MOD_Anchors3D.Anchor3D(False, P3))
                                        IY1 = P3.Anchors3D.Count - 1
                                        k = IY1
                                        P3.Anchors3D(k) = New MOD_Anchors3D.Anchor3D(True, P3)
                                        P3.Anchors3D(k).Name = "Anchor: " & ID(i) & "@ EL" & Math.Round(DS.Supports(ID(i)).Z, 2)
                                        P3.Anchors3D(k).angleZ = DS.Supports(ID(i)).Angle
                                        P3.Anchors3D(k).angleB = DS.Supports(ID(i)).AnglePlane
                                        P3.Anchors3D(k).AutoGEN = True

                                        P3.Anchors3D(k).Lfix = DS.Supports(ID(i)).Lfix
                                        P3.Anchors3D(k).Lfree = DS.Supports(ID(i)).Lfree
                                        ' TB_Index is clamped to the last tieback, so a support
                                        ' index past the end points at the final tieback.
                                        P3.Anchors3D(k).TB_Index =
                                            Math.Min(DS.Supports(ID(i)).Index, P3.Tiebacks.GetUpperBound(0))
                                        P3.Anchors3D(k).ConnectedAtStartType = 1
                                        P3.Anchors3D(k).N1 = WLS(iW).N1
                                        P3.Anchors3D(k).N2 = WLS(iW).N2
                                        P3.Anchors3D(k).Xoff2 = 0
                                        P3.Anchors3D(k).ConnectedAtEndType = 0
                                        P3.Anchors3D(k).Xoff1 = DS.Supports(ID(i)).S / 2
                                        P3.Anchors3D(k).WS_Index1 = iW
                                        P3.Anchors3D(k).WS_Index2 = iW
                                        P3.Anchors3D(k).AutoGEN = True
                                        P3.Anchors3D(k).UserActive = True
                                        ReDim Preserve P3.Anchors3D(k).IsActive(NL_1 + MyN0)

                                        For j = 0 To NL_1
                                            P3.Anchors3D(k).IsActive(j + MyN0) = DS.Supports(ID(i)).IsActive(j)
                                        Next

                                        If MyN0 > 0 Then
                                            For j = 0 To MyN0 - 1
                                                P3.Anchors3D(k).IsActive(j) = False
                                            Next
                                        End If

                                        k = k

                                    Case 1 'rheltes
                                    ' Type 1 creates nothing here, so it only gets its wale; its
                                    ' struts can come from the smart generation step after the
                                    ' loop. Type 2 builds a strut whose first end sits on wale iW
                                    ' at offset S * a, while its second end is not tied to a wale.
                                    Case 2 'sper
                                        P3.Struts3D.Add(New MOD_Struts3D.Strut3DD(True, P3))
                                        IY2 = P3.Struts3D.Count - 1
                                        k = IY2
                                        P3.Struts3D(k).Name = "Raker3D: " & ID(i) & "@ EL" & Math.Round(
                                                                  DS.Supports(ID(i)).Z,
                                                                  2
                                                              )
                                        P3.Struts3D(k).AngleZ = DS.Supports(ID(i)).Angle
                                        P3.Struts3D(k).AngleXY = DS.Supports(ID(i)).AnglePlane 'thetaG
                                        P3.Struts3D(k).GENERALTYPE = 1
                                        P3.Struts3D(k).Luser = DS.Supports(ID(i)).Lfree
                                        P3.Struts3D(k).SP_Index = DS.Supports(ID(i)).Index
                                        P3.Struts3D(k).UseWaleN1 = True
                                        P3.Struts3D(k).N1 = WLS(iW).N1
                                        P3.Struts3D(k).N2 = WLS(iW).N2
                                        P3.Struts3D(k).OFFset2 = 0
                                        P3.Struts3D(k).UseWaleN2 = False
                                        P3.Struts3D(k).OFFset1 = DS.Supports(ID(i)).S * a
                                        P3.Struts3D(k).WL1_Index = iW
                                        P3.Struts3D(k).WL2_Index = iW
                                        P3.Struts3D(k).GenMultiple = True
                                        P3.Struts3D(k).UserActive = True
                                        ' Strut activity follows the same shifting as the wale:
                                        ' support flag j goes to slot j + MyN0, and the leading
                                        ' slots are off.
                                        ReDim Preserve P3.Struts3D(k).IsActive(NL_1 + MyN0)

                                        For j = 0 To NL_1
                                            P3.Struts3D(k).IsActive(j + MyN0) = DS.Supports(ID(i)).IsActive(j)
                                        Next

                                        If MyN0 > 0 Then
                                            For j = 0 To MyN0 - 1
                                                P3.Struts3D(k).IsActive(j) = False
                                            Next
                                        End If

                                        k = k
                                    Case 3 'platform
                                End Select


                            ElseIf DS.Supports(ID(i)).Type = 3 Then

                                ' iSlab started at the last slab index and moves in step with
                                ' Add, so k addresses the slab just added.
                                iSlab += 1
                                P3.Slabs3D.Add(New MOD_Slabs3D.Slab3D(True, P3))
                                k = iSlab
                                P3.Slabs3D(k).Name = "Slab: " & ID(i) & "@ EL" & Math.Round(DS.Supports(ID(i)).Z, 2)
                                MOD_3D_Project.Project3D.SetNextSlab3DTag(P3.Slabs3D(k),
                                    MOD_3D_Project.Project3D.CounterNextSlab3D)
                                P3.Slabs3D(k).PER_Index = iPER
                                P3.Slabs3D(k).RelateToDS = True
                                P3.Slabs3D(k).DS_Index = DS_Index
                                P3.Slabs3D(k).SL_Index = DS.Supports(ID(i)).Index
                                P3.Slabs3D(k).UserActive = True
                                P3.Slabs3D(k).SP_Index = ID(i)
                                P3.Slabs3D(k).Type = 0
                                P3.Slabs3D(k).UserZ = True
                                P3.Slabs3D(k).SUR_Index = iSur
                                P3.Slabs3D(k).AutoSupZ = True
                                P3.Slabs3D(k).Z = DS.Supports(ID(i)).Z

                                j = DS.Supports(ID(i)).IsActive.GetUpperBound(0)
                                ' NL_1 still holds this support's IsActive upper bound from the
                                ' top of the loop, so the slab array matches the support flags
                                ' plus MyN0 leading slots.
                                ReDim Preserve P3.Slabs3D(k).IsActive(NL_1 + MyN0)

                                For j = 0 To NL_1
                                    P3.Slabs3D(k).IsActive(j + MyN0) = DS.Supports(ID(i)).IsActive(j)
                                Next

                                If MyN0 > 0 Then
                                    For j = 0 To MyN0 - 1
                                        P3.Slabs3D(k).IsActive(j) = False
                                    Next
                                End If

                            End If
                        End If
                    Next
                End If
            Catch ex As Exception
                MsgBox(ex.ToString)
            End Try

            ' F is set only when the full-shape generator ran for some support, and in that case
            ' smart strut generation is skipped. When no support was selected, iA = -1 and the
            ' loop below does nothing.
            If Not F Then

                If GenAllWalesB And Not IsRectB Then
                    For i = 0 To iA
                        If DS.Supports(ID(i)).Type = 1 Then
                            ' Builds struts for each type 1 support at its elevation from the
                            ' section's stage count. It also passes whether the support carries a
                            ' nonzero strut section type.
                            MOD_3D_Project.Project3D_Utilities.StrutSmartGeneration.
                                GenerateConfigurationAtElevation(
                                    DS.Supports(ID(i)).Z, DS.Supports(ID(i)).IsActive,
                                    NL, iWP, WP, WLS,
                                    DS.Supports(ID(i)).S, P3.Struts3D, DS.Supports(ID(i)).Index,
                                    DS.Supports(ID(i)).StrutSectionType <> 0, P3, False)
                        End If
                    Next
                End If

            End If

SKIP_GEN:
            Try
                ' Reached both after the support loop and from the mode 1 jump. Hydraulic wales
                ' are generated over all project wale segments, not only the ones made here.
                If UseHYDwale = True Then
                    Dim WS As New MOD_Wales3D.WaleSegment(False, Nothing)
                    WS.AutoGenerateHYDwale(P3.WaleSegments, P3)
                End If
            Catch ex As Exception

            End Try

            Try
                Dim WS As New MOD_Struts3D.Strut3DD(False, P3)

                ' Hydraulic struts are completed only when at least one exists in the project.
                If MOD_Struts3D.Strut3DD.HYDstrutExist(P3.Struts3D) Then
                    MOD_Struts3D.Strut3DD.AutocompleteHydStruts(P3.Struts3D, P3)
                End If
            Catch ex As Exception
            End Try


            ' Steel connections are rebuilt for all struts and then between walers. These calls
            ' are outside any Try, so their exceptions reach the caller.
            MOD_SteelConnectionInstance.SteelConnectionGenerator.SetForAllStruts(P3.SteelConnections,
                P3.WaleSegments, P3.Struts3D, P3.WallPerimeters, DS.ProjectInfo, P3.NODES, P3.NODES_VAR,
                True, P3)
            MOD_SteelConnectionInstance.SteelConnectionGenerator.SetWalerToWalerConnections(
                P3.SteelConnections, P3)

            Return
        End Sub

    End Class
End Module
