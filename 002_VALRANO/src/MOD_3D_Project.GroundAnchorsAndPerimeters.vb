' Creates and maintains supports and plan geometry for a 3D excavation project held in a
' Project3D_Deep object. Wale segments are placed on two bracing lines, with struts joining them
' at offsets built from the shared WaleStrutAddConfiguration settings. Ground anchors are placed
' along bracing lines, at wall items or on wale segments. Anchors tagged with a wall item can
' later be moved back to that item, dropped once it is gone, and renamed by elevation. Perimeters
' are built from a tab-separated file or a point array by adding nodes to a node array, and the
' items tied to a perimeter can be deleted.
Option Explicit On

Imports VALRANO.Project3D_Utilities
Imports DeepExLink
Imports DeepExLink.DeepExReference
Imports VALRANO.ModMain
Partial Module MOD_3D_Project

    Partial Public Class Project3D_Utilities
        Partial Public Class WaleSegmentToBracingLine

            ''' <summary>
            ''' Each AddWaleSegmentToListOnBracingLine call is expected to append one wale to WL, so
            ''' the last index after each call identifies the wale each strut end attaches to. The
            ''' struts are matched by position in the two offset lists, up to the shorter list.
            ''' </summary>
            Public Shared Sub AddWaleSegmentsWithStrutsToTwoBracingLines(ByRef P3 As Project3D_Deep, ByRef WL As List(Of WaleSegment), ByRef S3 As List(Of Strut3DD), ByRef nST As Integer, ByRef MyN As Integer, ByRef STR_Indx1 As Integer, ByRef WALESEC_INDX1 As Integer, ByRef WALESEC_INDX2 As Integer _
                                                 , ByRef xw1_1 As Double, ByRef xw1_2 As Double, ByRef BL3_1 As BracingLine3D, ByRef WSEG1 As WallSegment, ByRef WP_Index1 As Integer, ByRef WallSegIndx1 As Integer, ByRef LX1 As List(Of Double) _
                                                 , ByRef xw2_1 As Double, ByRef xw2_2 As Double, ByRef BL3_2 As BracingLine3D, ByRef WSEG2 As WallSegment, ByRef WP_Index2 As Integer, ByRef WallSegIndx2 As Integer, ByRef LX2 As List(Of Double))


                'add wale segment to bracing line 1
                AddWaleSegmentToListOnBracingLine(P3, WL, BL3_1, WSEG1, WP_Index1, WallSegIndx1, xw1_1, xw1_2, nST, MyN, WALESEC_INDX1)
                ' Captured at once, because the second add moves the end of the list.
                Dim WL_Indx1 As Integer = WL.Count - 1
                'add wale segment to bracing line 2
                AddWaleSegmentToListOnBracingLine(P3, WL, BL3_2, WSEG2, WP_Index2, WallSegIndx2, xw2_1, xw2_2, nST, MyN, WALESEC_INDX2)
                Dim WL_Indx2 As Integer = WL.Count - 1

                ' Wale lengths along each bracing line, used as the valid range for strut offsets
                ' on that wale.
                Dim ldif1 As Double = xw1_2 - xw1_1
                Dim ldif2 As Double = xw2_2 - xw2_1


                ' An empty offset list still leaves both wales added; only the struts are skipped.
                If LX1.Count = 0 Or LX2.Count = 0 Then Exit Sub
                For i As Integer = 0 To Math.Min(LX1.Count, LX2.Count) - 1
                    ' A pair is used only when both offsets fall on their own wale. With ldif1 = 4
                    ' and LX1 = [1, 3, 5], the third offset is outside, so no strut is made for
                    ' that pair.
                    If LX1(i) >= 0.0 And LX1(i) <= ldif1 And LX2(i) >= 0.0 And LX2(i) <= ldif2 Then
                        ' if user selection is crossing add struts
                        Dim NewS As New Strut3DD(True, P3)
                        ' The name numbers struts by the list count, so with 2 struts already
                        ' present the new one is "S3".
                        NewS.Name = "S" + CStr(S3.Count + 1)
                        NewS.UseWaleN1 = True
                        NewS.WL1_Index = WL_Indx1
                        ' Both strut end nodes come from the wall segments' N1, and the wale index
                        ' plus the offset place the strut along each wale.
                        NewS.N1 = WSEG1.N1
                        NewS.SP_Index = STR_Indx1
                        NewS.OFFset1 = LX1(i)
                        NewS.UseWaleN2 = True
                        NewS.WL2_Index = WL_Indx2
                        NewS.N2 = WSEG2.N1
                        NewS.OFFset2 = LX2(i)
                        ' The strut's stage activations are taken from the first wale only.
                        NewS.ResetActivationsFromWaler(WL(WL_Indx1))
                        S3.Add(NewS)
                    End If

                Next
            End Sub

            ''' <summary>
            ''' Builds the strut offsets centred on the wale length L, with HOR_SPACE between
            ''' neighbours, each rounded to 3 decimals. With L = 6 and HOR_SPACE = 2, type 1 gives
            ''' [3], type 2 gives [2, 4] and type 3 gives [1, 3, 5]. Any other TYPE_CONFIG returns
            ''' an empty list, and the strut-adding routine then creates no struts.
            ''' </summary>
            Public Shared Function SetWaleConfigStrutPositions() As List(Of Double)
                Dim LX1 As New List(Of Double)
                Select Case WaleStrutAddConfiguration.TYPE_CONFIG
                    Case 1 'only one strut
                        LX1.Add(Math.Round(WaleStrutAddConfiguration.L / 2, 3))
                    Case 2
                        LX1.Add(Math.Round(WaleStrutAddConfiguration.L / 2 - WaleStrutAddConfiguration.HOR_SPACE / 2, 3))
                        LX1.Add(Math.Round(WaleStrutAddConfiguration.L / 2 + WaleStrutAddConfiguration.HOR_SPACE / 2, 3))
                    Case 3
                        LX1.Add(Math.Round(WaleStrutAddConfiguration.L / 2 - WaleStrutAddConfiguration.HOR_SPACE, 3))
                        LX1.Add(Math.Round(WaleStrutAddConfiguration.L / 2, 3))
                        LX1.Add(Math.Round(WaleStrutAddConfiguration.L / 2 + WaleStrutAddConfiguration.HOR_SPACE, 3))
                End Select
                Return LX1
            End Function
        End Class

        Public Class BracingLinesForWallPerimeters

            ''' <summary>
            ''' Has each wall perimeter rebuild its own bracing lines against the current project.
            ''' </summary>
            Public Shared Sub ResetBracingLines(ByRef WP As List(Of WallPerimeter), ByRef P3 As Project3D_Deep)

                For iPer As Integer = 0 To WP.Count - 1
                    WP(iPer).ResetBracingLines(P3)
                Next

            End Sub
        End Class

        Public Class GroundAnchor


            Public Shared Sub AddGroundAnchorRowOnWallItemsBracingLine(ByRef A3 As List(Of Anchor3D), ByRef BL3 As BracingLine3D, ByRef WSEG As WallSegment, ByRef WP_Index As Integer, ByRef WallSegIndx As Integer, ByRef nST As Integer, ByRef MyN As Integer, ByRef P3 As Project3D_Deep)


                ' Wall items of the segment, such as piles, each of which may receive one anchor.
                Dim Items As List(Of WallItemDx) = WSEG.GetItemList(P3)

                ' Fewer than two items gives no row at all.
                If Items.Count <= 1 Then Exit Sub

                ' y +-offset does not affect x coordinates. Only the position on the perimeter must be known
                Dim xmin As Double = 0.0
                Dim xmax As Double = 0.0
                Dim L As Integer
                ' Without bracing line points the range stays 0 to 0, so only items at x = 0
                ' qualify.
                If BL3.PT IsNot Nothing Then
                    L = BL3.PT.Count - 1
                    xmin = BL3.PT(0).X ' override these values if they do not match to bracing line
                    xmax = BL3.PT(L).X
                End If
                For i As Integer = 0 To Items.Count - 1
                    ' The item's position along the segment is compared with the first and last
                    ' bracing line X. Only items inside that span get an anchor, tagged with the
                    ' item so it can be moved and renamed later.
                    With WSEG.GetWallItemDXRelativePosition(Items(i))
                        Dim x1 As Double = .x
                        If x1 >= xmin And x1 <= xmax Then
                            AddGroundAnchorOnBracingLine(A3, BL3, x1, nST, MyN, P3, Items(i).Tag)
                        End If
                    End With
                Next

            End Sub

            ''' <summary>
            ''' Places a row of anchors starting half a spacing in from the bracing line start. A
            ''' negative nAnchorsToAdd fills up to the line end; otherwise exactly that many are
            ''' placed.
            ''' </summary>
            Public Shared Sub AddGroundAnchorRowOnBracingLine(ByRef A3 As List(Of Anchor3D), ByRef BL3 As BracingLine3D, ByRef WSEG As WallSegment, ByRef WP_Index As Integer, ByRef WallSegIndx As Integer, ByRef nST As Integer, ByRef MyN As Integer, ByRef HorSpacing As Double, ByRef nAnchorsToAdd As Integer, ByRef xStart As Double, ByRef P3 As Project3D_Deep)
                'creates a row of ground anchors on the bracing line

                ' y+-dy offset does not affect the positions in the x axis
                Dim xmin As Double = 0.0
                Dim xmax As Double = 0.0
                Dim L As Integer
                ' The first and last bracing line points give the usable X span; with no points
                ' both stay 0.
                If BL3.PT IsNot Nothing Then
                    L = BL3.PT.Count - 1
                    xmin = BL3.PT(0).X ' override these values if they do not match to bracing line
                    xmax = BL3.PT(L).X
                End If

                ' Fill mode: with xmin = 0, xmax = 10 and spacing 3, anchors fall at 1.5, 4.5 and
                ' 7.5, since 10.5 passes the end.
                If nAnchorsToAdd < 0 Then
                    xmin = xmin + HorSpacing / 2
                    For x1 As Double = xmin To xmax Step HorSpacing
                        AddGroundAnchorOnBracingLine(A3, BL3, Math.Round(x1, 3), nST, MyN, P3)
                    Next
                Else
                    ' Count mode ignores xmax: with spacing 2 and three anchors, positions are 1,
                    ' 3 and 5 past xmin, even if they lie beyond the line end.
                    Dim x1 As Double
                    For i As Integer = 0 To nAnchorsToAdd - 1
                        x1 = xmin + Math.Round(HorSpacing / 2, 3) + HorSpacing * i
                        AddGroundAnchorOnBracingLine(A3, BL3, Math.Round(x1, 3), nST, MyN, P3)
                    Next
                End If

            End Sub

            ''' <summary>
            ''' Builds the anchor through CreateGroundAnchorBracingLine, then sets its connection
            ''' data, name and optional wall item link before adding it to the list.
            ''' </summary>
            Public Shared Sub AddGroundAnchorOnBracingLine(ByRef A3 As List(Of Anchor3D), ByRef BL3 As BracingLine3D, ByRef x1 As Double, ByRef nST As Integer, ByRef MyN As Integer, ByRef P3 As Project3D_Deep, Optional AttachToWallItemTag As String = "")
                'creates a ground anchor on the bracing line
                Dim Ag As New Anchor3D(False, P3)
                ' The returned anchor replaces the object made on the previous line.
                Ag = CreateGroundAnchorBracingLine(BL3, x1, nST, MyN, P3)
                Ag.ConnectedAtStartType = 3 'bracing line
                Ag.ConnectedAtEndType = 0
                Ag.ConnectBracingLineTagStart = BL3.Tag

                ' Names number anchors by the list count, so a fifth anchor becomes "A5" whatever
                ' names exist already.
                Ag.Name = "A" + CStr(A3.Count + 1)
                ' An empty tag leaves the anchor unattached, and
                ' RepositionAnchorsAttachedToWallItems and the renaming routines then skip it.
                If AttachToWallItemTag <> "" Then
                    Ag.AttachToWallItem = True
                    Ag.AttachToWallItemTag = AttachToWallItemTag
                End If

                A3.Add(Ag)

            End Sub

            ''' <summary>
            ''' Attaches an anchor to a wale segment at an offset from the wale start, active from
            ''' the current stage on. Fixed length, free length, tieback section index and angle
            ''' come from the design section matched at that offset.
            ''' </summary>
            Public Shared Sub AddGroundAnchorToWaleSegmentOnBracingLine(ByRef A3 As List(Of Anchor3D), ByRef P3 As Project3D_Deep, ByRef BL3 As BracingLine3D, ByRef CurStage As Integer, ByRef nST As Integer, ByRef WSEG As WaleSegment, ByRef WSEG_INDEX As Integer, ByRef XfromWaleStart As Double)

                ' y+-dy offset does not affect the positions in the x axis
                Dim Ag As New Anchor3D(False, P3)

                ' One activation flag per stage 0..nST. With CurStage = 2 and nST = 4, stages 2, 3
                ' and 4 are active; a CurStage past nST is clipped so that at least stage nST is
                ' active.
                ReDim Ag.IsActive(nST)
                For k As Integer = Math.Min(CurStage, nST) To nST
                    Ag.IsActive(k) = True
                Next

                Ag.ConnectedAtStartType = 1 'wale
                Ag.WS_Index1 = WSEG_INDEX
                Ag.N1 = WSEG.N1
                Ag.AutoAngle = True
                Ag.Xoff1 = XfromWaleStart
                Ag.Xoff2 = 0.0

                Ag.ConnectedAtEndType = 0
                BL3.MatchTiebackSupportToDSatX(XfromWaleStart, P3.DesignSections, Ag.Lfix, Ag.Lfree, Ag.TB_Index, Ag.angleZ)
                Ag.Name = "A" + CStr(A3.Count + 1)
                A3.Add(Ag)

            End Sub

            ''' <summary>
            ''' Returns a new anchor starting on the bracing line at x1, with its start elevation
            ''' taken from the line at that position, automatic angle and default tieback data. No
            ''' list is changed here.
            ''' </summary>
            Public Shared Function CreateGroundAnchorBracingLine(ByRef BL3 As BracingLine3D, ByRef x1 As Double, ByRef nST As Integer, ByRef MyN As Integer, ByRef P3 As Project3D_Deep) As Anchor3D
                'this procedure creates one Anchor3D element on the input bracing line
                Dim Ag As New Anchor3D(True, P3)
                Ag.ConnectedAtStartType = 3 'bracing line
                Ag.ConnectBracingLineTagStart = BL3.Tag
                Ag.X_START.X = x1
                Ag.X_START.Z = BL3.GetElevationAtL(x1, False)
                Ag.UserActive = True
                Ag.AutoAngle = True

                ' Defaults for fixed and free lengths and angle; a UnitSystem above 1 switches to
                ' smaller lengths of 7 and 5. These values, with TB_Index, are what
                ' MatchTiebackSupportToDSatX receives for the design section at x1.
                Ag.Lfix = 20
                Ag.Lfree = 15
                Ag.angleZ = 20
                If P3.GeneralInfo.UnitSystem > 1 Then
                    Ag.Lfree = 5
                    Ag.Lfix = 7
                End If

                BL3.MatchTiebackSupportToDSatX(x1, P3.DesignSections, Ag.Lfix, Ag.Lfree, Ag.TB_Index, Ag.angleZ)


                ' Stages MyN..nST are active; if MyN is above nST no stage is.
                ReDim Ag.IsActive(nST)

                For k As Integer = MyN To nST
                    Ag.IsActive(k) = True
                Next
                Return Ag

            End Function
            ''' <summary>
            ''' Recomputes the stored elevations of each anchor against the project.
            ''' </summary>
            Public Shared Sub ResetAllElevations(ByRef A3 As List(Of Anchor3D), ByRef P3 As Project3D_Deep)

                For i As Integer = 0 To A3.Count - 1
                    A3(i).ResetElevations(P3)
                Next

            End Sub
            ''' <summary>
            ''' Moves each anchor tagged with a wall item back to that item's current position on
            ''' its wall segment and refreshes its elevation. Anchors whose bracing line segment or
            ''' wall item can no longer be found are removed from the list.
            ''' </summary>
            Public Shared Sub RepositionAnchorsAttachedToWallItems(ByRef A3 As List(Of Anchor3D), ByRef WP As List(Of WallPerimeter), ByRef P3 As Project3D_Deep)

                If A3.Count = 0 Then Exit Sub
                ' Walks backwards so that removing an anchor does not shift the ones still to be
                ' visited.
                For indx As Integer = A3.Count - 1 To 0 Step -1

                    Dim A As Anchor3D = A3(indx)
                    If A.AttachToWallItem And A.ConnectToBracingLineStart Then
                        'search wall item within 
                        If A.AttachToWallItemTag <> "" Then
                            Dim iper, iSeg, iAux As Integer
                            ' The bracing line tag the anchor starts on gives the wall perimeter
                            ' and segment that hold the wall item.
                            iper = Project3D_Utilities.BracingLineUtilities.GetWallPerimeterAndSegByTag(A.ConnectBracingLineTagStart, iSeg, WP, iAux)
                            If iper >= 0 And iSeg >= 0 Then
                                Dim WI As WallItemDx = P3.GetWallItemByTag(A.AttachToWallItemTag, iper, iSeg)
                                If WI IsNot Nothing Then
                                    ' Only X is updated; the elevation follows from
                                    ' ResetElevations.
                                    With WP(iper).SEGS(iSeg).GetWallItemDXRelativePosition(WI)
                                        A.X_START.X = .x
                                        A.ResetElevations(P3)
                                    End With
                                Else
                                    A3.Remove(A)
                                End If
                            Else
                                A3.Remove(A)
                            End If
                        End If
                    End If
                    ' Stops early once every anchor has been removed.
                    If A3.Count = 0 Then Exit Sub
                Next
            End Sub

            ''' <summary>
            ''' Finds the wall perimeter that holds the anchor: for bracing-line anchors through the
            ''' start bracing line tag, for wale anchors through their wale segment. Any other
            ''' anchor gives -1.
            ''' </summary>
            Public Shared Function GetWallPerimeterIndex(ByRef A3 As Anchor3D, ByRef P3 As Project3D_Deep) As Integer

                If A3.ConnectToBracingLineStart Then
                    Dim iper As Integer = -1
                    Dim iSeg As Integer = -1
                    Dim TAG As String = A3.AttachToWallItemTag

                    Return Project3D_Utilities.BracingLineUtilities.GetWallPerimeterAndSegByTag(A3.ConnectBracingLineTagStart, iper, P3.WallPerimeters, iSeg)

                Else
                    If A3.UseWale1 Then
                        Return P3.WaleSegments(A3.WS_Index1).GetWallPerimeterIndex(A3.WS_Index1, P3.WallPerimeters)
                    Else
                        Return -1
                    End If
                End If


            End Function

            ''' <summary>
            ''' Renames the anchors of every wall item on the perimeter. With an empty BASE_DES each
            ''' item's own name is the prefix. Otherwise items get numbers 1, 2, 3 and so on,
            ''' counted across all segments rather than restarting per segment.
            ''' </summary>
            Public Shared Sub RenameAnchorsAttachedToWallPerimeterItems(ByRef A3 As List(Of Anchor3D), ByRef WP As WallPerimeter, ByRef BASE_DES As String, ByRef P3 As Project3D_Deep)

                Dim STR1 As String
                If BASE_DES <> "" Then STR1 = BASE_DES
                Dim iView3 As Integer = 0
                Dim DIV_CHAR As String = "-"

                For i3 As Integer = 0 To WP.SEGS.Count - 1

                    Dim Items As List(Of WallItemDx) = WP.SEGS(i3).GetItemList(P3)
                    ' y +-offset does not affect x coordinates. Only the position on the perimeter must be known
                    If Items.Count > 0 Then
                        'run over all items and rename the anchors
                        For i As Integer = 0 To Items.Count - 1
                            If BASE_DES = "" Then
                                STR1 = Items(i).Name
                            Else
                                iView3 = iView3 + 1
                                STR1 = CStr(iView3)
                            End If
                            ' The letter suffix is added per item, giving names such as "P1-A" or
                            ' "3-B".
                            RenameAnchorsAttachedToPileWallItem(A3, Items(i), STR1, DIV_CHAR, P3)

                        Next
                    End If

                Next

            End Sub

            ''' <summary>
            ''' Names the anchors on one wall item by elevation. Anchors on bracing lines that carry
            ''' this item's tag are collected with their start elevations. Duplicates are removed
            ''' and the distinct values sorted, and each value in sorted order gets the next letter.
            ''' </summary>
            Public Shared Sub RenameAnchorsAttachedToPileWallItem(ByRef A3 As List(Of Anchor3D), ByRef WI As WallItemDx, ByRef BASE_DES As String, ByRef DIV_CHAR As String, ByRef P3 As Project3D_Deep)
                If A3.Count = 0 Then Exit Sub

                Dim iAnch As New List(Of Integer)
                Dim ZP1 As New List(Of Double)
                For i As Integer = 0 To A3.Count - 1
                    If A3(i).ConnectToBracingLineStart Then
                        If A3(i).AttachToWallItemTag = WI.Tag Then
                            iAnch.Add(i)
                            ZP1.Add(A3(i).GetStartElev(P3.DesignSections, P3.NODES, 0, P3.WaleSegments, P3.WallPerimeters, False, P3))
                        End If
                    End If
                Next
                ' No anchor on this item leaves all names unchanged.
                If ZP1.Count = 0 Then Exit Sub
                ListRemoveDuplicates(ZP1)
                Dim nP1 As Double = ZP1.Count - 1
                Dim Za1(nP1) As Double
                For i As Integer = 0 To nP1
                    Za1(i) = ZP1(i)
                Next

                Array_Sort(Za1, True)
                ' ChrW(65) is "A", so after the increment the first sorted elevation gets "A", the
                ' second "B" and so on.
                Dim jIt As Integer = 64
                For i As Integer = 0 To nP1
                    jIt = jIt + 1
                    For k As Integer = 0 To iAnch.Count - 1
                        ' Elevations are compared at 3 decimals, so anchors at the same level
                        ' share a letter. With elevations -2, -5 and -2 there are two distinct
                        ' levels, and both anchors at -2 get the same letter.
                        If Math.Round(A3(iAnch(k)).GetStartElev(P3.DesignSections, P3.NODES, 0, P3.WaleSegments, P3.WallPerimeters, False, P3), 3) = Math.Round(Za1(i), 3) Then
                            A3(iAnch(k)).Name = BASE_DES + DIV_CHAR + ChrW(jIt)
                        End If
                    Next
                Next
            End Sub

        End Class

        ''' <summary>
        ''' Shared settings for adding wales and struts, kept between calls.
        ''' SetWaleConfigStrutPositions reads L, HOR_SPACE and TYPE_CONFIG from here.
        ''' </summary>
        Public Class WaleStrutAddConfiguration


            Public Shared WaleSecIndx As Integer
            Public Shared StutSecIndx As Integer
            Public Shared L As Double
            Public Shared HOR_SPACE As Double
            Public Shared OptAddMult As Boolean
            Public Shared WALETAG1 As String
            Public Shared WALETAG2 As String
            Public Shared LX1 As Double
            Public Shared LX2 As Double
            ''' <summary>
            ''' Selects how many struts SetWaleConfigStrutPositions places: 1, 2 or 3.
            ''' </summary>
            Public Shared TYPE_CONFIG As Integer = 1 '1 only one strut/ 2 two struts/ 3 three struts 
            Public Shared KeepNormal As Boolean = True
            Public Shared RoundDistances As Boolean = True
            Public Shared RoundDL As Double = 0.5


        End Class

        Public Class Perimeters

            ''' <summary>
            ''' Reads a tab-separated node file into a new perimeter and appends its nodes to the
            ''' end of P3.NODES, or to an emptied array when ResetNodes is set. Returns Nothing when
            ''' no valid line is found.
            ''' </summary>
            Public Shared Function ImportPerimeterFromFile(ByRef fname As String, ByRef P3 As Project3D_Deep, Optional ResetNodes As Boolean = False) As Perimeter3D

                Dim PER As New Perimeter3D
                PER.Name = "New Perimeter"
                Dim iFile As Integer = 139
                ' File number 139 is fixed, so it is closed first in case it is still open.
                FileClose(139)

                ' -1 marks an empty node array, so the first imported node goes to index 0.
                Dim nn As Integer = If(P3.NODES Is Nothing, -1, P3.NODES.GetUpperBound(0))
                If ResetNodes = True Then
                    P3.NODES = Nothing
                    nn = -1
                End If
                Dim nn0 As Integer = nn

                Dim NODES As New List(Of MOD_Draw2DPlan.NODE)

                FileOpen(iFile, fname, OpenMode.Input)
                Try
                ' The first line is read and discarded as a header.
                Dim line As String = LineInput(iFile)
                Dim A1() As String = line.Split(vbTab.Chars(0))
                Dim NewNode As MOD_Draw2DPlan.NODE
                While EOF(iFile) = False
                    line = LineInput(iFile)
                    A1 = line.Split(vbTab.Chars(0))
                    ' Index -1 marks the line as unusable unless one of the field layouts below
                    ' matches. nn still advances for skipped lines, which changes the generated
                    ' names of later three-field lines.
                    NewNode.Index = -1
                    nn = nn + 1
                    ' Four fields are a name followed by X, Y and Z.
                    If A1.GetUpperBound(0) = 3 Then
                        NewNode.Name = A1(0)
                        NewNode.X = A1(1)
                        NewNode.Y = A1(2)
                        NewNode.Z = A1(3)
                        NewNode.Index = nn
                    End If
                    ' Three fields are X, Y and Z, with a generated name "N" and a number.
                    If A1.GetUpperBound(0) = 2 Then
                        NewNode.Name = "N" + CStr(nn + 1)
                        NewNode.X = A1(0)
                        NewNode.Y = A1(1)
                        NewNode.Z = A1(2)
                        NewNode.Index = nn
                    End If
                    If NewNode.Index >= 0 Then
                        NODES.Add(NewNode)
                    End If


                End While
                Finally
                    FileClose(139)
                End Try
                If NODES.Count > 0 Then
                    Dim no As Integer = NODES.Count - 1
                    ' When the last node repeats the first in plan, the loop is closed: the
                    ' duplicate is dropped and the perimeter is marked closed.
                    If NODES(0).X = NODES(no).X And NODES(0).Y = NODES(no).Y Then
                        NODES.RemoveAt(no)
                        no = no - 1
                        PER.IsOpen = False
                    End If

                    ' One node reference, variation flag and offset per perimeter vertex.
                    ReDim PER.N1(no), PER.IsVAR(no), PER.OFF(no)
                    For i As Integer = 0 To no
                        nn0 = nn0 + 1

                        ' Each node is appended right after the previous last project node, and
                        ' the perimeter stores that project index.
                        ReDim Preserve P3.NODES(nn0)
                        Copy_Node3D(NODES(i), P3.NODES(nn0))
                        PER.N1(i) = nn0

                    Next
                    Return PER
                Else
                    Return Nothing
                End If

            End Function
            ''' <summary>
            ''' Fills PER with node indices for each point, adding nodes to NN at height Z as
            ''' needed. With ExamineExistingNodes, nodes already at a point's plan position are
            ''' reused, and a last point within TOL of the first closes the loop.
            ''' </summary>
            Public Shared Sub GeneratePerimeterAndNodesFromDpoints(ByRef PER As Perimeter3D, ByRef NN() As MOD_Draw2DPlan.NODE, ByRef PT() As Dpoint, Optional ByVal Z As Double = 0.0, Optional ByVal ExamineExistingNodes As Boolean = False, Optional ByVal TOL As Double = 0.0)
                'creates a perimeter and nodes fom the input dpoint array
                Dim Pno As Integer = -1
                If PT IsNot Nothing Then
                    Pno = PT.GetUpperBound(0)
                Else
                    ' No points clears the perimeter arrays.
                    PER.IsVAR = Nothing
                    PER.N1 = Nothing
                    PER.OFF = Nothing
                    Exit Sub
                End If
                ' A missing node array leaves the perimeter unchanged.
                If NN Is Nothing Then Exit Sub
                Dim Nno As Integer = NN.GetUpperBound(0)


                ReDim PER.IsVAR(Pno)
                ReDim PER.N1(Pno), PER.OFF(Pno)


                If ExamineExistingNodes Then
                    'create the perimeter from the dpoint array but examine if the nodes exists
                    For i As Integer = 0 To Pno
                        ' Existing nodes are matched exactly in plan, since no tolerance is passed
                        ' here.
                        Dim N0 As Integer = DpointArrayMatchesNodeAtPlan(PT(i), NN)
                        If i < Pno Then
                            'not the same node check
                            If N0 < 0 Then 'create a new node
                                Nno = Nno + 1
                                ReDim Preserve NN(Nno)
                                NN(Nno).X = PT(i).X
                                NN(Nno).Y = PT(i).Y
                                NN(Nno).Z = Z
                                NN(Nno).Index = i
                                NN(Nno).Name = "N" + CStr(Nno + 1)
                                PER.N1(i) = Nno
                            Else
                                PER.N1(i) = N0
                            End If

                        Else
                            'last node but was the same as the first node
                            If DPointWithinTolerance(PT(i), PT(0), TOL) Then
                                ' The closing point is dropped by shrinking all three arrays by
                                ' one, so the perimeter references the first node only once.
                                ReDim Preserve PER.IsVAR(Pno - 1)
                                ReDim Preserve PER.N1(Pno - 1)
                                ReDim Preserve PER.OFF(Pno - 1)


                            ElseIf N0 >= 0 Then
                                PER.N1(i) = N0
                            Else 'i=pno

                                Nno = Nno + 1
                                ReDim Preserve NN(Nno)
                                NN(Nno).X = PT(i).X
                                NN(Nno).Y = PT(i).Y
                                NN(Nno).Z = Z
                                NN(Nno).Index = i
                                NN(Nno).Name = "N" + CStr(Nno + 1)
                                PER.N1(i) = Nno
                            End If
                        End If

                    Next i
                Else
                    ' Without examination every point becomes a new node appended after the
                    ' current last node of NN.
                    For i As Integer = 0 To Pno
                        Nno = Nno + 1
                        ReDim Preserve NN(Nno)
                        NN(Nno).X = PT(i).X
                        NN(Nno).Y = PT(i).Y
                        NN(Nno).Z = Z
                        NN(Nno).Index = i
                        NN(Nno).Name = "N" + CStr(Nno + 1)
                        PER.N1(i) = Nno

                    Next
                End If

            End Sub

            ''' <summary>
            ''' Returns the index of the first node whose X and Y match the point, or -1. A zero TOL
            ''' needs exact equality; otherwise each coordinate may differ by up to TOL.
            ''' </summary>
            Public Shared Function DpointArrayMatchesNodeAtPlan(ByRef PT As Dpoint, ByRef NN() As MOD_Draw2DPlan.NODE, Optional ByVal TOL As Double = 0.0) As Integer
                DpointArrayMatchesNodeAtPlan = -1
                If NN Is Nothing Then Exit Function
                If TOL = 0.0 Then
                    For i As Integer = 0 To NN.GetUpperBound(0)
                        If PT.X = NN(i).X Then
                            If PT.Y = NN(i).Y Then
                                Return i
                            End If
                        End If
                    Next
                Else
                    For i As Integer = 0 To NN.GetUpperBound(0)
                        If PointIsWithin(PT.X, NN(i).X - TOL, NN(i).X + TOL) Then
                            If PointIsWithin(PT.Y, NN(i).Y - TOL, NN(i).Y + TOL) Then
                                Return i
                            End If
                        End If
                    Next
                End If

            End Function
            ''' <summary>
            ''' True when both plan coordinates of PT lie within TOL of NN's.
            ''' </summary>
            Public Shared Function DPointWithinTolerance(ByRef PT As Dpoint, ByRef NN As Dpoint, ByRef TOL As Double) As Boolean

                If PointIsWithin(PT.X, NN.X - TOL, NN.X + TOL) Then
                    If PointIsWithin(PT.Y, NN.Y - TOL, NN.Y + TOL) Then
                        Return True
                    End If
                End If
                Return False

            End Function

            ''' <summary>
            ''' Removes wall segments built on perimeter iPER and deletes any wall perimeter left
            ''' with no segments. Wall perimeters flagged UsePerimeterOnly are emptied and deleted
            ''' whichever perimeter is given.
            ''' </summary>
            Public Shared Sub DeleteItemsAttachedToPerimeter(ByVal iPER As Integer, ByRef WP As List(Of WallPerimeter), ByRef WL As List(Of WaleSegment), ByRef P3 As Project3D_Deep, Optional DeleteSurfaces As Boolean = False)
                'deletes items attached to a specific perimeter 
                If WP.Count > 0 Then
                    ' Both loops run backwards so that removing segments and wall perimeters does
                    ' not shift the indices still to be visited.
                    For iWP As Integer = WP.Count - 1 To 0 Step -1
                        If WP(iWP).UsePerimeterOnly Then
                            For iSeg As Integer = WP(iWP).SEGS.Count - 1 To 0 Step -1
                                WP(iWP).RemoveSegment3D(iSeg, iWP, P3)
                            Next
                            P3.Delete_WallPerimeter3D(WP, iWP)
                        Else
                            For iSeg As Integer = WP(iWP).SEGS.Count - 1 To 0 Step -1
                                If WP(iWP).SEGS(iSeg).SegmentMatchesPerimeterNodes(P3.Perimeters3D(iPER)) Then
                                    WP(iWP).RemoveSegment3D(iSeg, iWP, P3)
                                End If
                            Next

                            If WP(iWP).SEGS.Count = 0 Then
                                P3.Delete_WallPerimeter3D(WP, iWP)
                            End If
                        End If
                    Next


                End If
            End Sub
        End Class

    End Class
End Module
