' Builds the wales along one wall perimeter at depth Z, then, depending on SUPtype, adds anchors
' or struts at evenly spaced points on each newly added wale. Gen3D_FullShapeWalesAndSupportsNew
' drives the work. It notes how many wales existed before Gen3D_FullWalesForWall runs, so only the
' appended wales get supports, and it clears P3.waleGenPOS and P3.tempLines before reusing them.
' For struts, each wale's points become a WalerSupportPosList. GenerateStrutLinesForMaxLengthLimit
' walks those lists under a series of length caps, AddStrutFromWalerSupportPos pairs points into
' lines that do not cross, and AddStrutFromLineSegment turns each accepted line into a Strut3DD.
' Strut ends are then respaced along walers that still have unpaired points.
Partial Module MOD_3D_Wizard

    Partial Public Class WizardDeepEX3D


        '=========================================
        '
        ' FULL WALES AND SUPPORTS 3D
        '
        '=========================================
        Public Shared Sub Gen3D_FullShapeWalesAndSupportsNew(ByRef NN() As NODE, ByRef NV() As NODE_VAR, ByRef WP As WallPerimeter, ByRef WLS As List(Of WaleSegment), ByRef iWL1 As Integer, ByRef iWaleSection As Integer, ByRef STR3D As List(Of Strut3DD), ByRef A3D As List(Of MOD_Anchors3D.Anchor3D), ByRef SUPtype As Integer, ByRef MyN0 As Integer, ByRef nST As Integer, ByRef Z As Double, ByRef iSP As Integer, ByRef iWP As Integer, ByRef Xoff As Double, ByRef Space As Double, ByRef IsActive() As Boolean, ByRef NameChar As String, ByRef Lfree As Double, ByRef Lfix As Double, ByRef Az As Double, ByRef iName As Integer, ByRef DS As DesignSection, ByRef StrutSectionType As Integer, ByRef UseHYDwale As Boolean, ByRef iHYDwale As Integer, ByRef P3 As Project3D_Deep)

            Dim a, p, j, iAnc, iSEGS, n5 As Integer
            Dim za, a0 As Integer
            Dim IsFound As Boolean
            Dim XoffsetsAtPoints() As Double = Nothing
            Dim po() As Integer = Nothing
            Dim HH(,) As Double
            Dim iSTR2 As Integer
            Dim iANC2 As Integer

            '---------------------------------------
            ' WALES
            '---------------------------------------
            j = WP.SEGS.Count - 1

            '
            n5 = IsActive.GetUpperBound(0)

            'BUILD THE WALES
            Try
                ' If the list is Nothing, Count throws and the list is treated as empty, giving
                ' -1.
                iSEGS = WLS.Count - 1
            Catch newWALES_ex1 As Exception
                iSEGS = -1
            End Try
            ' Existing wales are discarded only when iWL1 is 0 and at least two segments are
            ' already present (iSEGS above 0); otherwise the new wales are appended after the old
            ' ones.
            If iWL1 < iSEGS And iSEGS > 0 Then
                If iWL1 > 0 Then

                ElseIf iWL1 = 0 Then
                    WLS.Clear()
                End If

            End If
            Dim nSegs As Integer
            Try
                ' nSegs is the index the first newly generated wale will get, so every later loop
                ' works on WLS(nSegs) onward.
                nSegs = WLS.Count
            Catch newWALES_ex2 As Exception
                nSegs = 0
            End Try

            Gen3D_FullWalesForWall(WP, WLS, Z, iWaleSection, iWP, iSP, nST, MyN0, IsActive, NameChar & "_", iName, UseHYDwale, iHYDwale, P3)
            ' This is the upper index of the new wales, counted from nSegs. It is -1 when no wale
            ' was added, which leaves po empty and ends the routine at the Np check.
            Dim nNewSegs As Integer = WLS.Count - 1 - nSegs


            ' Type 6 generates wales only.
            If SUPtype = 6 Then
                Exit Sub
            End If
            ' GENERATE VERTICAL STRUTS
            ' ALSO DETERMINE THE POINTS AT REGULAR INTERVALS FROM THE END NODE ALONG EACH WALE SEGMENT

            Dim iNewWales As New List(Of Integer)
            Dim a1 As Integer
            Dim Np As Integer
            ' po(k) will hold the last offset index on new wale nSegs+k, or -1 when no points fit
            ' on it.
            ReDim Preserve po(nNewSegs)
            Np = -1

            ' This first scan only sizes HH: Np becomes the largest last-point index over all new
            ' wales. For example, wales with 3 and 5 points give Np = 4.
            For a = nSegs To WLS.Count - 1
                iNewWales.Add(a)
                po(a - nSegs) = -1
                IsFound = False

                ' THE NEXT INSTRUCTION DETERMINES THE ARRAY XoffsetsAtPoints()
                IsFound = Gen3D_DetermineOffsetPointsAlongWale(WLS(a), NN, NV, Xoff, Space, XoffsetsAtPoints)
                If IsFound Then
                    po(a - nSegs) = XoffsetsAtPoints.GetUpperBound(0)
                    Np = Math.Max(Np, po(a - nSegs))
                End If

            Next
            ' No new wale has any point, so there is nothing to support.
            If Np < 0 Then
                Exit Sub
            End If
            ' Row k of HH holds the offsets of new wale nSegs+k. Shorter rows leave their trailing
            ' entries at zero, and po(k) marks where each row ends.
            ReDim HH(WLS.Count - 1 - nSegs, Np)

            ' Entries are added only for wales with po >= 0, so a list's position here can differ
            ' from its wale index; WalerIndex keeps the link.
            Dim iWaleSupport As New List(Of WalerSupportPosList)
            ' Both project lists are shared with the strut search, so both start empty here:
            ' tempLines is checked for crossings, and waleGenPOS receives this run's position
            ' lists.
            P3.waleGenPOS.Clear()
            P3.tempLines.Clear()

            ' OFFSETS FROM ORIGIN ALONG WALES - CHECK AND DEFINE LINES FOR NEXT PROCESS
            For a = nSegs To WLS.Count - 1
                ' Offsets are recomputed because XoffsetsAtPoints only kept the last wale's values
                ' from the sizing loop.
                If po(a - nSegs) >= 0 Then
                    'PERIMETER 3D process
                    IsFound = Gen3D_DetermineOffsetPointsAlongWale(WLS(a), NN, NV, Xoff, Space, XoffsetsAtPoints)
                    If IsFound Then
                        'PERIMETER 3D process
                        za = po(a - nSegs)
                        For a0 = 0 To za
                            HH(a - nSegs, a0) = XoffsetsAtPoints(a0)
                        Next
                        Dim n3 = New WalerSupportPosList
                        Dim ENDnod As New List(Of NODE)

                        ' The wale's two ends on the wall perimeter anchor the positions generated
                        ' from the offsets, and the list is tagged with wale index a.
                        ENDnod = WLS(a).GetStartEndNodesAtWallPerimeter(NN, NV, WP)

                        n3.GenerateFromOffsets(XoffsetsAtPoints, ENDnod(0), ENDnod(1), a)
                        iWaleSupport.Add(n3)


                    Else
                        ' A wale whose offsets are not found this time still gets an empty list
                        ' that carries its wale index.
                        Dim n4 = New WalerSupportPosList
                        n4.WalerIndex = a
                        iWaleSupport.Add(n4)
                    End If
                End If
            Next


            Dim nSTR2 As Integer
            Try
                ' These are the last strut and anchor indices before supports are added. nSTR2
                ' keeps the starting value, so the new struts can later be picked out as nSTR2+1
                ' to iSTR2.
                iSTR2 = STR3D.Count - 1
            Catch newWALES_ex3 As Exception
                iSTR2 = -1
            End Try
            nSTR2 = iSTR2
            Try
                iANC2 = A3D.Count - 1
            Catch newWALES_ex4 As Exception
                iANC2 = -1
            End Try

            ' iAnc numbers the generated supports from 0 and is also passed to the strut routines
            ' as their name counter, so the first strut is named NameChar & 0.
            iAnc = -1

            For p = 0 To HH.GetUpperBound(0)

                If po(p) < 0 Then
                    ' No POINTS ALONG the WALE SEGMENT
                    Continue For
                End If

                Dim lastPointIndex As Integer = po(p)
                For j = 0 To lastPointIndex
                    'PERIMETER 3D process
                    If po(p) >= 0 Then
                        ' Type 0 places one anchor per point, at offset HH(p, j) on new wale
                        ' nSegs+p. HH(p, 0) is passed as the second offset, and the wale's N1 node
                        ' is passed as both nodes.
                        Select Case SUPtype
                            Case 0
                                iANC2 = iANC2 + 1
                                iAnc = iAnc + 1

                                A3D.Add(New MOD_Anchors3D.Anchor3D(False, P3))

                                ' The index is reread from the list so it points at the anchor
                                ' just added, whatever iANC2 held before.
                                iANC2 = A3D.Count - 1

                                CALL Define_Anchor3D(A3D(iANC2), NameChar & iAnc, HH(p, j), HH(p, 0), 1, 0, nSegs + p, nSegs + p, iSP, WLS(nSegs + p).N1, WLS(nSegs + p).N1, False, n5 + MyN0, True)
                                A3D(iANC2).Lfree = Lfree
                                A3D(iANC2).Lfix = Lfree
                                A3D(iANC2).Lfix = Lfree
                                A3D(iANC2).angleZ = Az
                                A3D(iANC2).AutoAngle = True
                                A3D(iANC2).UserActive = True
                                ' The fix length finally kept comes from the design section's
                                ' support iSP, replacing the Lfree value set just above.
                                A3D(iANC2).Lfix = DS.Supports(iSP).Lfix

                                ' Stage flags are shifted by MyN0: wall stage k maps to anchor
                                ' stage k+MyN0, and the MyN0 earlier stages are switched off. For
                                ' example, MyN0 = 2 makes stages 0 and 1 inactive and copies
                                ' IsActive(0) into stage 2.
                                For k = 0 To n5
                                    A3D(iANC2).IsActive(k + MyN0) = IsActive(k)
                                Next

                                If MyN0 > 0 Then
                                    For k = 0 To MyN0 - 1
                                        A3D(iANC2).IsActive(k) = False
                                    Next
                                End If
                            Case 3


                        End Select


                    End If

                Next
            Next


            ' Type 1 builds struts between points on different wales.
            If SUPtype = 1 Then
                For a1 = 0 To iWaleSupport.Count - 1
                    ' Each list is given its own index in iWaleSupport and its wale index.
                    ' AddStrutFromWalerSupportPos later reads WalerPosListIndex and WalerIndex
                    ' back from matched positions.
                    iWaleSupport(a1).PassWalerPosListIndex(a1)
                    iWaleSupport(a1).PassWalerIndex(iWaleSupport(a1).WalerIndex)
                Next

                ' Neighbouring lists are tested for re-entrant pairs, then the last list is tested
                ' against the first to close the loop. With two or fewer lists, no list is marked.
                If iWaleSupport.Count > 2 Then
                    For a1 = 0 To iWaleSupport.Count - 2
                        If iWaleSupport(a1).IsReEntrantTo(iWaleSupport(a1 + 1)) Then
                            iWaleSupport(a1).IsReEntrant = True
                            iWaleSupport(a1 + 1).IsReEntrant = True
                        End If
                    Next
                    a1 = iWaleSupport.Count - 1
                    If iWaleSupport(a1).IsReEntrantTo(iWaleSupport(0)) Then
                        iWaleSupport(a1).IsReEntrant = True
                        iWaleSupport(0).IsReEntrant = True
                    End If
                End If

                'Array of position indicies ordered by length. 
                Dim iOrderList As New List(Of Integer)
                ' The search order sorts lists by length, with all non-re-entrant lists first and
                ' re-entrant ones after; each group keeps the length order.
                iOrderList = WalerSupportPosList.ReturnOrderListIndexOnLength(iWaleSupport)

                Dim iSortPosListReEntr As New List(Of Integer)
                For a1 = 0 To iOrderList.Count - 1
                    If iWaleSupport(iOrderList(a1)).IsReEntrant = False Then
                        iSortPosListReEntr.Add(iOrderList(a1))
                    End If
                Next

                For a1 = 0 To iOrderList.Count - 1
                    If iWaleSupport(iOrderList(a1)).IsReEntrant = True Then
                        iSortPosListReEntr.Add(iOrderList(a1))
                    End If
                Next


                Dim liness As New List(Of LineSegment)
                Dim L_limit As New List(Of Double)

                ' These are rising length caps, with a different set when UnitSystem is 1,
                ' followed by -1, which is also the pass routine's default limit.
                If P3.GeneralInfo.UnitSystem = 1 Then
                    L_limit.Add(17)
                    L_limit.Add(45)
                    L_limit.Add(60)
                    L_limit.Add(90)
                    L_limit.Add(120)
                Else
                    L_limit.Add(6)
                    L_limit.Add(15)
                    L_limit.Add(22)
                    L_limit.Add(30)
                    L_limit.Add(40)
                End If
                L_limit.Add(-1)


                'First pass maximum length
                For Each MyLimit In L_limit
                    ' The first pass runs once per cap in rising order, scanning lists forward.
                    ' Each run can only start from points that are still unconnected, so pairs
                    ' made under an earlier cap are kept.
                    GenerateStrutLinesForMaxLengthLimit(iWaleSupport, iSortPosListReEntr, iSTR2, iAnc, STR3D, NameChar, Lfree, Az, iSP, P3, WLS, Space, n5, MyN0, StrutSectionType, IsActive, liness, MyLimit, False, False)
                Next

                'Second Pass minimum length
                For a = L_limit.Count - 1 To 0 Step -1
                    ' The second pass repeats with the caps in falling order, starting from -1. It
                    ' scans lists backward and passes True for both flags.
                    GenerateStrutLinesForMaxLengthLimit(iWaleSupport, iSortPosListReEntr, iSTR2, iAnc, STR3D, NameChar, Lfree, Az, iSP, P3, WLS, Space, n5, MyN0, StrutSectionType, IsActive, liness, L_limit(a), True, True)
                Next

                ' Both passes only collect lines in liness; struts are created from them here, in
                ' the order the lines were accepted.
                P3.waleGenPOS.AddRange(iWaleSupport)

                For Each LinSeg In liness
                    AddStrutFromLineSegment(LinSeg, iSTR2, iAnc, STR3D, NameChar, Lfree, Az, iSP, P3, WLS, Space, n5, MyN0, StrutSectionType, IsActive)
                Next


                ' Collects walers that still have at least one unpaired position; only their strut
                ' ends get respaced.
                Dim WalerInd1 As New List(Of Integer)

                For a = 0 To iWaleSupport.Count - 1
                    For Each posii In iWaleSupport(a).POS
                        If posii.ConnectedWaler.Count = 0 Then
                            If WalerInd1.Contains(iWaleSupport(a).WalerIndex) = False Then
                                WalerInd1.Add(iWaleSupport(a).WalerIndex)
                            End If
                        End If
                    Next
                Next

                ListRemoveDuplicates(WalerInd1)
                ' This runs only when at least one strut was added. For each such waler, the new
                ' struts touching it are gathered, recording which end (first or second) lies on
                ' it.
                If iSTR2 <> nSTR2 Then
                    For Each WalerIi In WalerInd1
                        Dim offs As New List(Of Double)
                        Dim indexStr As New List(Of Integer)
                        Dim isWstart As New List(Of Boolean)
                        'SortWalerOffsets
                        For a = nSTR2 + 1 To iSTR2
                            If STR3D(a).WL1_Index = WalerIi Then
                                offs.Add(STR3D(a).OFFset1)
                                indexStr.Add(a)
                                isWstart.Add(True)
                            End If
                            If STR3D(a).WL2_Index = WalerIi Then
                                offs.Add(STR3D(a).OFFset2)
                                indexStr.Add(a)
                                isWstart.Add(False)
                            End If
                        Next
                        ' With more than two ends, the ends are sorted by offset and the interior
                        ' ones are spaced evenly between the smallest and largest, which stay put.
                        ' For example, offsets 1, 2, 7 give DL = 6, and the middle end moves to 1
                        ' + 6 * 1 / 2 = 4.
                        If offs.Count > 2 Then
                            Dim MINl As Double = List_FindMIN(offs)
                            Dim MaxL As Double = List_FindMAX(offs)
                            ' This is an exchange sort. indexStr and isWstart are swapped
                            ' alongside, so each entry still points at its strut and end.
                            For a = 0 To offs.Count - 2
                                For j = a + 1 To offs.Count - 1
                                    If offs(j) < offs(a) Then
                                        SwapValues(offs(j), offs(a))
                                        SwapValues(indexStr(j), indexStr(a))
                                        SwapValues(isWstart(j), isWstart(a))
                                    End If
                                Next
                            Next
                            Dim DL As Double = MaxL - MINl
                            For d1 = 1 To offs.Count - 2
                                Dim off1 As Double = MINl + DL * d1 / (offs.Count - 1)
                                Dim strIndex1 As Integer = indexStr(d1)
                                ' isWstart tells whether this waler is the strut's first or second
                                ' wale, so the matching offset is changed.
                                If isWstart(d1) = True Then
                                    STR3D(strIndex1).OFFset1 = off1
                                Else
                                    STR3D(strIndex1).OFFset2 = off1
                                End If
                            Next
                        End If
                    Next
                End If


                ' Applies re-entrant corner settings to the wales added in this call.
                If iNewWales.Count > 0 Then
                    MOD_3D_Project.Project3D_Utilities.StrutSmartGeneration.SetWalersSettingsForReEntrantCorners(iNewWales, WLS, P3.WallPerimeters, P3.NODES, P3.NODES_VAR, P3)
                End If

            End If


        End Sub

        ''' <summary>
        ''' Makes one sweep over the position lists in the order iWLP gives, forward or, with
        ''' ReverseCheck, backward, trying to pair each position under LimitLength. Accepted lines
        ''' are appended to MyLineList. An exception in one list is shown in a message box, and the
        ''' sweep moves on to the next list.
        ''' </summary>
        Private Shared Sub GenerateStrutLinesForMaxLengthLimit(ByRef wlPOS As List(Of WalerSupportPosList), ByRef iWLP As List(Of Integer), ByRef nSTR As Integer, ByRef i2 As Integer, ByRef STR3D As List(Of Strut3DD), ByRef NameChar As String, ByRef Lfree As Double, ByRef Az As Double, ByRef iSP As Integer, ByRef P3 As Project3D_Deep, ByRef wls As List(Of WaleSegment), ByRef Space As Double, ByRef n5 As Integer, ByRef MyN0 As Integer, ByRef StrutSectionType As Integer, ByRef IsActive() As Boolean, ByRef MyLineList As List(Of LineSegment), Optional ByVal LimitLength As Double = -1, Optional ByVal ExamineIntersectingAtCheck As Boolean = True, Optional ByVal ReverseCheck As Boolean = False)
            Dim iWL As Integer
            Dim a, b, c, d As Integer
            d = 1
            a = 0
            b = iWLP.Count - 1

            If ReverseCheck = True Then
                a = iWLP.Count - 1
                b = 0
                d = -1
            End If

            For j = a To b Step d
                iWL = iWLP(j)
                Try
                    If wlPOS(iWL).POS Is Nothing = False Then
                        If wlPOS(iWL).POS.Count > 0 Then
                            ' Re-entrant lists are tried from the first position to the last.
                            If wlPOS(iWL).IsReEntrant = True Then
                                For c = 0 To wlPOS(iWL).POS.Count - 1
                                    AddStrutFromWalerSupportPos(wlPOS, iWL, c, nSTR, i2, STR3D, NameChar, Lfree, Az, iSP, P3, wls, Space, n5, MyN0, StrutSectionType, IsActive, MyLineList, LimitLength, ExamineIntersectingAtCheck)
                                Next
                            Else
                                ' Other lists are tried from both ends toward the middle, each
                                ' position once. With five positions the order is 0, 4, 1, 3, 2;
                                ' with four it is 0, 3, 1, 2.
                                Dim b1 As Integer = wlPOS(iWL).POS.Count - 1
                                For c = 0 To wlPOS(iWL).POS.Count - 1

                                    AddStrutFromWalerSupportPos(wlPOS, iWL, c, nSTR, i2, STR3D, NameChar, Lfree, Az, iSP, P3, wls, Space, n5, MyN0, StrutSectionType, IsActive, MyLineList, LimitLength, ExamineIntersectingAtCheck)
                                    If b1 <= c Then
                                        Exit For
                                    End If
                                    AddStrutFromWalerSupportPos(wlPOS, iWL, b1, nSTR, i2, STR3D, NameChar, Lfree, Az, iSP, P3, wls, Space, n5, MyN0, StrutSectionType, IsActive, MyLineList, LimitLength, ExamineIntersectingAtCheck)
                                    If c + 1 = b1 Then
                                        Exit For
                                    End If
                                    b1 = b1 - 1


                                Next
                            End If
                        End If
                    End If
                Catch ex As Exception
                    MsgBox(ex.ToString)
                End Try


            Next


        End Sub


        ''' <summary>
        ''' Tries to pair position iPOS1 of list iWL1 with the position
        ''' FindClosestAcceptablePosition returns under LimitLength, given the lines already in
        ''' MyLineList. A position that already has a connection is not used as the starting end.
        ''' </summary>
        Private Shared Sub AddStrutFromWalerSupportPos(ByRef wlPOS As List(Of WalerSupportPosList), ByRef iWL1 As Integer, ByRef iPOS1 As Integer, ByRef nSTR As Integer, ByRef i2 As Integer, ByRef STR3D As List(Of Strut3DD), ByRef NameChar As String, ByRef Lfree As Double, ByRef Az As Double, ByRef iSP As Integer, ByRef P3 As Project3D_Deep, ByRef wls As List(Of WaleSegment), ByRef Space As Double, ByRef n5 As Integer, ByRef MyN0 As Integer, ByRef StrutSectionType As Integer, ByRef IsActive() As Boolean, ByRef MyLineList As List(Of LineSegment), Optional ByVal LimitLength As Double = -1, Optional ByVal ExamineIntersectingAtCheck As Boolean = True)

            Try


                If wlPOS(iWL1).POS(iPOS1).ConnectedWaler.Count = 0 Then
                    Dim FoundPosition As WalerSupportPos = wlPOS(iWL1).FindClosestAcceptablePosition(iWL1, iPOS1, wlPOS, True, MyLineList, LimitLength, True)
                    If FoundPosition Is Nothing = False Then
                        Dim iWL2 As Integer = FoundPosition.WalerPosListIndex
                        Dim iPOS2 As Integer = FoundPosition.MyIndex
                        Dim newLinePosList As New LineSegment
                        Copy_Node3D(wlPOS(iWL1).POS(iPOS1).N, newLinePosList.N1)
                        Copy_Node3D(wlPOS(iWL2).POS(iPOS2).N, newLinePosList.N2)
                        newLinePosList.Waler1 = wlPOS(iWL1).WalerIndex
                        newLinePosList.Waler2 = wlPOS(iWL2).WalerIndex
                        newLinePosList.Offset1 = wlPOS(iWL1).POS(iPOS1).Offset
                        newLinePosList.Offset2 = wlPOS(iWL2).POS(iPOS2).Offset

                        ' A candidate that crosses any line already accepted in this run is
                        ' dropped without recording a connection, so the starting point stays free
                        ' for later sweeps.
                        If newLinePosList.IntersectsOtherLines(P3.tempLines) = False Then
                            P3.tempLines.Add(newLinePosList)
                            MyLineList.Add(newLinePosList)

                            ' The connection is stored on both ends as wale index, list index and
                            ' position index, so each end can find its partner.
                            wlPOS(iWL1).POS(iPOS1).ConnectedWaler.Add(FoundPosition.WalerIndex)
                            wlPOS(iWL1).POS(iPOS1).ConnectedWalerPosListIndex.Add(FoundPosition.WalerPosListIndex)
                            wlPOS(iWL1).POS(iPOS1).ConnectedPosIndex.Add(FoundPosition.MyIndex)

                            wlPOS(iWL2).POS(iPOS2).ConnectedWaler.Add(wlPOS(iWL1).WalerIndex)
                            wlPOS(iWL2).POS(iPOS2).ConnectedWalerPosListIndex.Add(iWL1)
                            wlPOS(iWL2).POS(iPOS2).ConnectedPosIndex.Add(iPOS1)

                        End If

                    End If
                End If


            Catch ex As Exception
                MsgBox(ex.ToString)
            End Try

        End Sub

        ''' <summary>
        ''' Creates one strut from an accepted line. Offsets and wale indices come from the line,
        ''' and each wale's N1 node is passed to Define_Strut3D.
        ''' </summary>
        Private Shared Sub AddStrutFromLineSegment(ByRef MyLine As LineSegment, ByRef nSTR As Integer, ByRef i2 As Integer, ByRef STR3D As List(Of Strut3DD), ByRef NameChar As String, ByRef Lfree As Double, ByRef Az As Double, ByRef iSP As Integer, ByRef P3 As Project3D_Deep, ByRef wls As List(Of WaleSegment), ByRef Space As Double, ByRef n5 As Integer, ByRef MyN0 As Integer, ByRef StrutSectionType As Integer, ByRef IsActive() As Boolean)
            Dim OFFset1 As Double
            Dim OFFset2 As Double
            OFFset1 = MyLine.Offset1
            OFFset2 = MyLine.Offset2

            ' nSTR is reset to the new last index right after the Add, and i2 advances so each
            ' strut gets the next number in its name. Both are ByRef, so the caller's counters
            ' move too.
            nSTR = nSTR + 1
            i2 = i2 + 1


            STR3D.Add(New Strut3DD(False, P3))
            nSTR = STR3D.Count - 1

            CALL Define_Strut3D(STR3D(nSTR), NameChar & i2, OFFset1, OFFset2, True, True, MyLine.Waler1, MyLine.Waler2, iSP, wls(MyLine.Waler1).N1, wls(MyLine.Waler2).N1, Space, n5 + MyN0, StrutSectionType, True, P3)
            STR3D(nSTR).GENERALTYPE = 0
            STR3D(nSTR).Luser = Lfree
            STR3D(nSTR).AngleZ = Az
            STR3D(nSTR).UserActive = True

            ' The name suffix shows both ends. For example, wales 2 and 5 with offsets 1.234 and
            ' 3.4567 give " 2-1.23 to 5-3.457".
            STR3D(nSTR).Name = STR3D(nSTR).Name & " " & MyLine.Waler1 & "-" & Math.Round(OFFset1, 2) & " to " & MyLine.Waler2 & "-" & Math.Round(MyLine.Offset2, 3)

            ' This is the same stage shift as for anchors: stage k goes to k+MyN0, and the earlier
            ' stages are inactive.
            For k = 0 To n5
                STR3D(nSTR).IsActive(k + MyN0) = IsActive(k)
            Next

            If MyN0 > 0 Then
                For k = 0 To MyN0 - 1
                    STR3D(nSTR).IsActive(k) = False
                Next
            End If

        End Sub


    End Class
End Module
