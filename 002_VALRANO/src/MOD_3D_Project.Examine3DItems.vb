' Remaps and prunes the 3D model's items after nodes, perimeters or surfaces have been deleted,
' and pushes slope settings from a parent design section to its linked sections.
' Examine3D_PassOriginalIndexes first fills identity maps in which a position is an item's current
' index and the stored value its original index. As items are deleted, their entries are removed
' from those maps, so searching a map for an old index yields the item's new index. Each Examine_
' function searches the relevant map for the indexes an item stores, rewrites them to the new
' positions, and returns True when a reference can no longer be found so that the caller deletes
' the item. Examine3D_Items handles perimeters before surfaces because the surface check receives
' the perimeter map after it has been pruned, and RESET_3D_LEVELS rebuilds the list of distinct
' levels from wales and anchors.
Partial Module MOD_3D_Project


    Partial Public Class Project3D_Deep


        ''' <summary>
        ''' Copies slope settings from the parent of nSection onto every child index returned by
        ''' FindAllChildrenIndexes, clearing calculated slope results on each section it touches.
        ''' </summary>
        Sub ExamineAllLinksSlope(ByRef nSection As Integer)
            Dim ic() As Integer
            Dim Iparent As Integer
            Dim k As Integer, m As Integer
            Dim nc As Integer
            FindAllChildrenIndexes(ic, nSection, Me)
            Iparent = GetMyDSparent(DesignSections, nSection)
            ' nSection's own calculated slope results are cleared even when it has no children.
            ResetCalculatedDesignSectionSlope(DesignSections(nSection))

            If Not ic Is Nothing Then
                For k = 0 To ic.GetUpperBound(0)
                    Try
                        m = ic(k)
                        ResetCalculatedDesignSectionSlope(Me.DesignSections(m))
                        ' Each child receives a copy of the parent's first slope-search entry
                        ' (element 0). A failure here is swallowed, so the stage settings below
                        ' are still attempted.
                        CopySlopeSearch(Me.DesignSections(Iparent).SlopeSR(0), Me.DesignSections(m).SlopeSR(0), False)
                    Catch ex As Exception

                    End Try
                    Try
                        ' The loop includes the value returned by GetNumberOfStages, so stages 0
                        ' through that number are copied. A child with fewer stages throws at its
                        ' first missing stage, and the rest of that child's copying is skipped.
                        For nc = 0 To DesignSections(Iparent).GetNumberOfStages()
                            Me.DesignSections(m).Stages(nc).AnalyzeSlopeStability = Me.DesignSections(Iparent).Stages(nc).AnalyzeSlopeStability
                            Me.DesignSections(m).Stages(nc).UseSlopeAutoSearchStartSurface = Me.DesignSections(Iparent).Stages(nc).UseSlopeAutoSearchStartSurface
                        Next nc
                        If DesignSections(Iparent).GetNumberOfWalls() > 0 Then
                            ' Staging is indexed from wall 1 while stages start at 0. For each
                            ' wall, the per-stage slope flag is copied from the parent.
                            For W As Integer = 1 To DesignSections(Iparent).GetNumberOfWalls()
                                For nc = 0 To DesignSections(Iparent).GetNumberOfStages()
                                    Me.DesignSections(m).Staging(W).S(nc).AnalyzeSlopeStability = Me.DesignSections(Iparent).Staging(W).S(nc).AnalyzeSlopeStability
                                Next nc
                            Next W
                        End If
                    Catch ex As Exception

                    End Try

                Next k

            End If


        End Sub

        ''' <summary>
        ''' Examines every perimeter and then every surface in turn, collecting in N2 the positions
        ''' of those reported as broken, deleting them, and dropping the matching values from the
        ''' perimeter or surface map.
        ''' </summary>
        Sub Examine3D_Items(ByRef NN() As MOD_Draw2DPlan.NODE, ByRef NV() As MOD_Draw2DPlan.NODE_VAR, ByVal iOriginal() As Integer, ByVal iOriginalV() As Integer, ByRef iPerOriginal() As Integer, ByRef iWallOriginal() As Integer, ByRef iSurOriginal() As Integer, ByRef iWaleOriginal() As Integer, ByRef PER As List(Of Perimeter3D), ByRef SUR3D As List(Of Surface3D), ByRef STR3D As List(Of Strut3DD), ByRef WP As List(Of WallPerimeter), ByRef WLS As List(Of WaleSegment), Optional ByVal IgnorePerimeters As Boolean = False, Optional ByVal IgnoreSurfaces As Boolean = False)
            Dim N2() As Integer
            Dim i As Integer, nn1 As Integer
            Dim ibPer As Boolean
            Dim nnper As Integer
            Dim X As Integer
            Try
                ' An unallocated NN makes GetUpperBound throw, which is caught and treated as an
                ' empty node array (-1).
                nn1 = NN.GetUpperBound(0)
            Catch ex As Exception
                nn1 = -1
            End Try
            nnper = -1

            Try
                If IgnorePerimeters = False Then
                    For i = 0 To PER.Count - 1
                        ' Examine_Perimeter3D rewrites the perimeter's point indexes in place, so
                        ' every perimeter is remapped whether or not it is deleted.
                        ibPer = Examine_Perimeter3D(NN, NV, PER(i), iOriginal, iOriginalV)
                        If ibPer Then
                            nnper += 1
                            ReDim Preserve N2(nnper)
                            N2(nnper) = i
                        End If
                    Next i

                    If nnper >= 0 Then
                        ' Deleting from the highest index down keeps the lower positions in N2
                        ' valid. For example, with N2 = {1, 3}, removing 1 first would shift the
                        ' item at 3 down to 2.
                        Array.Sort(N2)
                        For i = N2.GetUpperBound(0) To 0 Step -1
                            Perimeter3D.Delete_Perimeter(PER, N2(i))

                        Next i
                        For i = N2.GetUpperBound(0) To 0 Step -1
                            ' Removing the matched values shortens iPerOriginal so that each
                            ' survivor's position lines up with its place in PER. The surface
                            ' check below reads this pruned map.
                            For X = 0 To iPerOriginal.GetUpperBound(0)
                                If iPerOriginal(X) = N2(i) Then
                                    Array_RemoveItem(iPerOriginal, X)
                                    Exit For
                                End If
                            Next X
                        Next i
                    End If
                End If


            Catch ex As Exception

            End Try

            Try
                If IgnoreSurfaces = False Then
                    ' N2 is reused here. Each ReDim Preserve resizes it to nnper + 1, so stale
                    ' perimeter entries are cut off once a surface is flagged. When no surface is
                    ' flagged, nnper stays -1 and N2 is not read.
                    nnper = -1
                    For i = 0 To SUR3D.Count - 1
                        ' Surfaces are examined against the perimeter map as pruned above, which
                        ' is why perimeters are processed first.
                        ibPer = SUR3D(i).Examine_Surface3D(NN, NV, iOriginal, iOriginalV, iPerOriginal)
                        If ibPer Then
                            nnper += 1
                            ReDim Preserve N2(nnper)
                            N2(nnper) = i
                        End If
                    Next i

                    If nnper >= 0 Then
                        Array.Sort(N2)
                        For i = N2.GetUpperBound(0) To 0 Step -1
                            SUR3D.RemoveAt(N2(i))
                        Next i
                        For i = N2.GetUpperBound(0) To 0 Step -1
                            For X = 0 To iSurOriginal.GetUpperBound(0)
                                If iSurOriginal(X) = N2(i) Then
                                    Array_RemoveItem(iSurOriginal, X)
                                    Exit For
                                End If
                            Next X
                        Next i
                    End If
                End If

            Catch ex As Exception

            End Try


        End Sub

        ''' <summary>
        ''' Fills each map with its identity so that position i holds i; for example, 5 nodes give
        ''' iOriginal = {0,1,2,3,4}. Each map has its own Try, so a list that is Nothing leaves only
        ''' that map unchanged without stopping the others. An empty list gives Count - 1 = -1 and a
        ''' zero-length map.
        ''' </summary>
        Sub Examine3D_PassOriginalIndexes(ByRef iOriginal() As Integer, ByRef iOriginalV() As Integer, ByRef iPerOriginal() As Integer, ByRef iSurOriginal() As Integer, ByRef iWallPerOriginal() As Integer, ByRef iWalesOriginal() As Integer)
            Dim i As Integer, N1 As Integer
            Try
                N1 = Me.NODES.GetUpperBound(0)
                ReDim iOriginal(N1)
                For i = 0 To N1
                    iOriginal(i) = i
                Next i
            Catch ex As Exception

            End Try
            Try
                N1 = Me.NODES_VAR.GetUpperBound(0)
                ReDim iOriginalV(N1)
                For i = 0 To N1
                    iOriginalV(i) = i
                Next i
            Catch ex As Exception

            End Try
            Try
                N1 = Me.Perimeters3D.Count - 1
                ReDim iPerOriginal(N1)
                For i = 0 To N1
                    iPerOriginal(i) = i
                Next i
            Catch ex As Exception

            End Try
            Try
                N1 = Me.Surfaces3D.Count - 1
                ReDim iSurOriginal(N1)
                For i = 0 To N1
                    iSurOriginal(i) = i
                Next i
            Catch ex As Exception

            End Try
            Try
                N1 = Me.WallPerimeters.Count - 1
                ReDim iWallPerOriginal(N1)
                For i = 0 To N1
                    iWallPerOriginal(i) = i
                Next i
            Catch ex As Exception

            End Try
            Try
                N1 = Me.WaleSegments.Count - 1
                ReDim iWalesOriginal(N1)
                For i = 0 To N1
                    iWalesOriginal(i) = i
                Next i
            Catch ex As Exception

            End Try


        End Sub

        ''' <summary>
        ''' Returns True when the wale segment refers to something no longer present, and otherwise
        ''' rewrites its references to the new indexes. A segment tied to a wall perimeter is
        ''' checked only through WP_Index against iWallPerOriginal. If that lookup throws, its end
        ''' nodes are checked instead.
        ''' </summary>
        Shared Function Examine_WaleSegment3D(ByRef NN() As MOD_Draw2DPlan.NODE, ByRef NV() As MOD_Draw2DPlan.NODE_VAR, ByRef WL As MOD_Wales3D.WaleSegment, ByRef iOriginal() As Integer, ByRef iOriginalV() As Integer, ByRef iWallPerOriginal() As Integer, ByRef WP As List(Of WallPerimeter)) As Boolean
            Dim b As Boolean = True
            Dim i As Integer, j As Integer, k As Integer, nNodes As Integer, nNodesV As Integer
            Dim N2() As Integer
            Try
                nNodes = NN.GetUpperBound(0)
            Catch ex As Exception

            End Try
            Try
                nNodesV = NV.GetUpperBound(0)
            Catch ex As Exception

            End Try
            If WL.UseWallSegment Then
                Try
                    For i = 0 To iWallPerOriginal.GetUpperBound(0)
                        ' Example: with iWallPerOriginal = {0, 2, 3} after wall perimeter 1 was
                        ' removed, WP_Index 2 is found at position 1 and becomes 1. WP_Index 1 is
                        ' not found, and the function returns True.
                        If WL.WP_Index = iWallPerOriginal(i) Then
                            WL.WP_Index = i
                            b = False
                            GoTo ENDSUB
                        End If
                    Next i
                    b = True
                Catch ex As Exception
                    GoTo CHECKNODES
                End Try
                GoTo ENDSUB
            End If
' Both end nodes are looked up in the plain node map iOriginal; iOriginalV is not consulted here.
CHECKNODES:
            Try
                j = -1
                Try
                    ' Example: if node 2 was deleted, iOriginal = {0,1,3,...}. An N1 of 3 becomes
                    ' 2, while an N1 of 2 falls through the loop and marks the segment for
                    ' removal.
                    For k = 0 To iOriginal.GetUpperBound(0)
                        If iOriginal(k) = WL.N1 Then
                            WL.N1 = k
                            GoTo NODE
                        End If
                    Next k
                    ' j counts missing ends. Any value of 0 or more makes the function return True
                    ' at Point.
                    j += 1
                    ReDim Preserve N2(j)
                    N2(j) = i
                    GoTo Point
                Catch ex As Exception

                End Try
NODE:
                Try
                    For k = 0 To iOriginal.GetUpperBound(0)
                        If iOriginal(k) = WL.N2 Then
                            WL.N2 = k
                            GoTo Point
                        End If
                    Next k
                    j += 1
                    ReDim Preserve N2(j)
                    N2(j) = i
                    GoTo Point
                Catch ex As Exception
                End Try
Point:
                If j >= 0 Then
                    b = True
                    GoTo ENDSUB
                Else
                    b = False
                End If

            Catch ex As Exception
                b = True
            End Try
ENDSUB:
            Return b
        End Function

        ''' <summary>
        ''' Rewrites each point of the perimeter to its new index, using iOriginalV for points
        ''' flagged IsVAR and iOriginal for the others, and removes points whose node no longer
        ''' exists. The result is False unless an exception escapes the outer Try, for example when
        ''' PER.N1 is Nothing. In that case True asks the caller to delete the perimeter.
        ''' </summary>
        Shared Function Examine_Perimeter3D(ByRef NN() As MOD_Draw2DPlan.NODE, ByRef NV() As MOD_Draw2DPlan.NODE_VAR, ByRef PER As Perimeter3D, ByRef iOriginal() As Integer, ByRef iOriginalV() As Integer) As Boolean
            Dim j As Integer, i As Integer, nNodes As Integer, nNodesV As Integer
            Dim N2() As Integer
            Dim b As Boolean = True
            Try
                nNodes = NN.GetUpperBound(0)
            Catch ex As Exception

            End Try
            Try
                nNodesV = NV.GetUpperBound(0)
            Catch ex As Exception

            End Try

            Try
                Dim nPoints As Integer = PER.N1.GetUpperBound(0)
                Dim nn1 As Integer = -1
                For j = 0 To nPoints
                    If Not PER.IsVAR(j) Then
                        Try
                            For i = 0 To iOriginal.GetUpperBound(0)
                                ' Example: with iOriginal = {0,1,3} after node 2 was deleted, a
                                ' point with N1 = 3 becomes 2. A point with N1 = 2 is listed in N2
                                ' for removal.
                                If iOriginal(i) = PER.N1(j) Then
                                    PER.N1(j) = i
                                    GoTo nextn
                                End If
                            Next i
                            nn1 += 1

                            ReDim Preserve N2(nn1)
                            N2(nn1) = j
                        Catch ex As Exception

                        End Try
                    Else
                        Try
                            For i = 0 To iOriginalV.GetUpperBound(0)
                                If iOriginalV(i) = PER.N1(j) Then
                                    PER.N1(j) = i
                                    GoTo nextn
                                End If
                            Next i
                            nn1 += 1
                            ReDim Preserve N2(nn1)
                            N2(nn1) = j
                        Catch ex As Exception

                        End Try
                    End If
nextn:
                Next j
                ' The same list of point positions is removed from IsVAR, N1 and OFF so the three
                ' parallel arrays stay aligned point by point.
                If nn1 >= 0 Then

                    Array_RemoveItems(PER.IsVAR, N2)

                    Array_RemoveItems(PER.N1, N2)
                    Array_RemoveItems(PER.OFF, N2)

                End If
                ' b is False whenever this line is reached, however many points were removed
                ' above.
                b = False

            Catch ex As Exception
                b = True
            End Try

            Return b
        End Function


        ''' <summary>
        ''' Remaps the stored index and returns False when the slab's perimeter or surface still
        ''' exists. It returns True when that item is gone or the lookup throws. Perimeter-type
        ''' slabs use PER_Index with iPerOriginal; every other type uses SUR_Index with
        ''' iSurOriginal.
        ''' </summary>
        Shared Function Examine_Slab3D(ByRef NN() As MOD_Draw2DPlan.NODE, ByRef NV() As MOD_Draw2DPlan.NODE_VAR, ByRef A3D As MOD_Slabs3D.Slab3D, ByRef iOriginal() As Integer, ByRef iOriginalV() As Integer, ByRef iPerOriginal() As Integer, ByRef iSurOriginal() As Integer) As Boolean
            Dim b As Boolean = True
            Dim i As Integer
            Dim nNodes As Integer, nNodesV As Integer
            Try
                nNodes = NN.GetUpperBound(0)
            Catch ex As Exception

            End Try
            Try
                nNodesV = NV.GetUpperBound(0)
            Catch ex As Exception

            End Try

            If A3D.Type = DEEPEX.SlabTYPE.Perimeter Then
                Try
                    For i = 0 To iPerOriginal.GetUpperBound(0)
                        ' Example: with iPerOriginal = {0, 1, 3}, a PER_Index of 3 becomes 2. A
                        ' PER_Index of 2 is not found, and the slab is reported for removal.
                        If A3D.PER_Index = iPerOriginal(i) Then
                            A3D.PER_Index = i
                            b = False
                            GoTo ENDSUB
                        End If
                    Next i

                    b = True
                Catch ex As Exception
                    b = True
                End Try
            Else
                Try
                    For i = 0 To iSurOriginal.GetUpperBound(0)
                        If A3D.SUR_Index = iSurOriginal(i) Then
                            A3D.SUR_Index = i
                            b = False
                            GoTo ENDSUB
                        End If
                    Next i

                    b = True
                Catch ex As Exception
                    b = True
                End Try
            End If


ENDSUB:

            Return b

        End Function

        ''' <summary>
        ''' Works in two modes. With UsePerimeterOnly, the wall perimeter follows a Perimeter3D: its
        ''' PER_Index is remapped and its segments are rebuilt from PER at the new index, so PER
        ''' must already be pruned to match iPERoriginal. Otherwise each segment's two end nodes are
        ''' remapped, segments with a missing end are removed, and True is returned only when no
        ''' segment is left.
        ''' </summary>
        Function Examine_WallPerimeter3D(ByRef NN() As MOD_Draw2DPlan.NODE, ByRef NV() As MOD_Draw2DPlan.NODE_VAR, ByRef WP As WallPerimeter, ByRef PER As List(Of Perimeter3D), ByRef iOriginal() As Integer, ByRef iOriginalV() As Integer, ByRef iPERoriginal() As Integer, ByRef P3 As Project3D_Deep) As Boolean
            Dim b As Boolean = True
            Dim i As Integer, n As Integer, N2() As Integer
            Dim nNodes As Integer, nNodesV As Integer, nSegs As Integer
            Try
                nNodes = NN.GetUpperBound(0)
            Catch ex As Exception

            End Try
            Try
                nNodesV = NV.GetUpperBound(0)
            Catch ex As Exception

            End Try

            If WP.UsePerimeterOnly Then
                n = WP.PER_Index
                ' This lookup has no Try, so an exception here, such as iPERoriginal being
                ' Nothing, propagates to the caller instead of returning True.
                For i = 0 To iPERoriginal.GetUpperBound(0)
                    If n = iPERoriginal(i) Then
                        WP.PER_Index = i
                        WallPerimeterFromPerimeter3D(WP, PER(i), NN, NV, WP.DS_Index, WP.W_Index, P3)
                        b = False
                        GoTo ENDSUB
                    End If
                Next i

                b = True
            Else
                Try
                    nSegs = WP.SEGS.Count - 1
                    Dim nn1 As Integer = -1

                    For i = 0 To nSegs
                        ' IsVar1 and IsVar2 choose, for each end, whether its index is looked up
                        ' in iOriginalV or iOriginal, as IsVAR does in Examine_Perimeter3D.
                        If Not WP.SEGS(i).IsVar1 Then
                            Try
                                For n = 0 To iOriginal.GetUpperBound(0)
                                    If iOriginal(n) = WP.SEGS(i).N1 Then
                                        WP.SEGS(i).N1 = n
                                        GoTo nextagain1
                                    End If
                                Next n
                                ' A missing N1 records the segment and jumps past the N2 check. As
                                ' a result, each segment enters N2 at most once, and N2 is built
                                ' in ascending order.
                                nn1 += 1
                                ReDim Preserve N2(nn1)
                                N2(nn1) = i
                                GoTo nextagain
                            Catch ex As Exception
                            End Try
                        Else
                            Try
                                For n = 0 To iOriginalV.GetUpperBound(0)
                                    If iOriginalV(n) = WP.SEGS(i).N1 Then
                                        WP.SEGS(i).N1 = n
                                        GoTo nextagain1
                                    End If
                                Next n
                                nn1 += 1
                                ReDim Preserve N2(nn1)
                                N2(nn1) = i
                                GoTo nextagain
                            Catch ex As Exception
                            End Try
                        End If
nextagain1:
                        If Not WP.SEGS(i).IsVar2 Then
                            Try
                                For n = 0 To iOriginal.GetUpperBound(0)
                                    If iOriginal(n) = WP.SEGS(i).N2 Then
                                        WP.SEGS(i).N2 = n
                                        GoTo nextagain
                                    End If
                                Next n
                                nn1 += 1
                                ReDim Preserve N2(nn1)
                                N2(nn1) = i
                            Catch ex As Exception
                            End Try
                        Else
                            Try
                                For n = 0 To iOriginalV.GetUpperBound(0)
                                    If iOriginalV(n) = WP.SEGS(i).N2 Then
                                        WP.SEGS(i).N2 = n
                                        GoTo nextagain
                                    End If
                                Next n
                                nn1 += 1
                                ReDim Preserve N2(nn1)
                                N2(nn1) = i
                            Catch ex As Exception
                            End Try
                        End If
nextagain:

                    Next i
                    Try
                        If nn1 >= 0 Then
                            ' Removal runs from the highest segment index down, so indexes still
                            ' waiting in N2 are not shifted by earlier removals.
                            Array.Sort(N2)

                            For i = N2.GetUpperBound(0) To 0 Step -1
                                WP.RemoveSegment3D(N2(i), WP.PER_Index, P3)


                            Next i
                        End If
                    Catch ex As Exception

                    End Try
                    ' Example: a wall perimeter of 3 segments that all lost a node ends with Count
                    ' 0 and is reported True. One surviving segment makes it return False.
                    nSegs = WP.SEGS.Count - 1
                    If nSegs < 0 Then
                        b = True
                    Else
                        b = False
                    End If
                Catch ex As Exception

                End Try

            End If
ENDSUB:
            Return b
        End Function

        ''' <summary>
        ''' Replaces the wall perimeter's segments with one segment per consecutive pair of
        ''' perimeter points, named WPS_0, WPS_1 and so on, each with a fixed toe, and marks the
        ''' wall perimeter as following the perimeter. Example: 4 points (upper bound 3) give
        ''' segments 0-1, 1-2 and 2-3, and a closed perimeter adds 3-0 as WPS_3.
        ''' </summary>
        Sub WallPerimeterFromPerimeter3D(ByRef WP As WallPerimeter, ByRef PER As Perimeter3D, ByRef NN() As MOD_Draw2DPlan.NODE, ByRef NV() As MOD_Draw2DPlan.NODE_VAR, ByRef DS_Index As Integer, ByRef iWall As Integer, ByRef P3 As Project3D_Deep)
            Dim i As Integer, j As Integer
            Dim nnN As Integer
            Try
                j = WP.PER_Index

                nnN = PER.N1.GetUpperBound(0)
                WP.SEGS.Clear()
                WP.UsePerimeterOnly = True
                WP.DS_Index = DS_Index
                WP.W_Index = iWall

                ' The assignments index SEGS(i) directly. This relies on SEGS being cleared above
                ' and on AddNewSegment appending one segment per pass.
                For i = 0 To nnN - 1
                    WP.AddNewSegment()


                    WP.SEGS(i).Name = "WPS_" & CStr(i)
                    WP.SEGS(i).N1 = PER.N1(i)
                    WP.SEGS(i).N2 = PER.N1(i + 1)
                    WP.SEGS(i).ToeType = WallTOE.Fixed
                Next i
                ' Whether to close the loop, and the nodes of the closing segment, are read from
                ' the project's Perimeters3D at the stored PER_Index rather than from the PER
                ' argument.
                If P3.Perimeters3D(j).IsOpen = False Then
                    i = nnN
                    WP.AddNewSegment()
                    WP.SEGS(i).Name = "WPS_" & CStr(i)
                    WP.SEGS(i).N1 = P3.Perimeters3D(j).N1(nnN)
                    WP.SEGS(i).N2 = P3.Perimeters3D(j).N1(0)
                    WP.SEGS(i).ToeType = WallTOE.Fixed
                End If
            Catch ex As Exception

            End Try

        End Sub
        ''' <summary>
        ''' Removes entry n. An out-of-range index or a Nothing list is caught and ignored, leaving
        ''' the list as it was.
        ''' </summary>
        Sub Delete_WallPerimeter3D(ByRef WP As List(Of WallPerimeter), ByRef n As Integer)
            Try
                WP.RemoveAt(n)

            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Rebuilds this project's D3_Levels from its own wale and anchor lists.
        ''' </summary>
        Public Sub RESET_3D_LEVELS()
            RESET_3D_LEVELS(D3_Levels, Struts3D, Anchors3D, Slabs3D, WaleSegments)
        End Sub
        ''' <summary>
        ''' Gathers the Z of every wale segment and the start Z of every anchor, sorts them, drops
        ''' duplicates and copies the result into D3_L. Example: wales at Z -2 and -5 plus an anchor
        ''' at -2 give three values and two distinct levels. When both lists are empty or Nothing,
        ''' ZZ stays Nothing and D3_L is left as it was.
        ''' </summary>
        Shared Sub RESET_3D_LEVELS(ByRef D3_L() As Double, ByRef S3 As List(Of Strut3DD), ByRef A3 As List(Of Anchor3D), ByRef SL3 As List(Of Slab3D), ByRef WL3 As List(Of WaleSegment))
            Dim i As Integer, ZZ() As Double
            ' indx runs across both lists, so anchor levels are appended after wale levels in one
            ' array before sorting.
            Dim indx As Integer = -1
            If WL3 IsNot Nothing Then
                For i = 0 To WL3.Count - 1
                    indx += 1
                    ReDim Preserve ZZ(indx)
                    ZZ(indx) = WL3(i).Z
                Next i
            End If
            If A3 IsNot Nothing Then
                For i = 0 To A3.Count - 1
                    indx += 1
                    ReDim Preserve ZZ(indx)
                    ZZ(indx) = A3(i).X_START.Z
                Next i
            End If
            If ZZ IsNot Nothing Then
                Array_Sort(ZZ, True)
                Array_removeDuplicate(ZZ)
                Array_Copy(ZZ, D3_L, -1)
            Else
                ZZ = Nothing
            End If
        End Sub
    End Class

End Module
