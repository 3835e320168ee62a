' Builds and copies the supports of a deep excavation model: basement wall sections, wales
' (walers), struts and anchors placed on bracing lines. Support levels are found by elevation
' rounded to three decimals. Struts are located through indices into the shared wale and strut
' lists, so any removal renumbers later entries and every list of indices must be rebuilt
' afterwards. Wales are tied to a bracing line by its tag, compared case-insensitively. Stations
' along a bracing line are X values, and stage activity is read from per-stage IsActive arrays.
Imports VALRANO.calnotoCad
Imports VALRANO.MODprojectInfo
Imports VALRANO.Mod_Math

Partial Module MOD_3D_Project


    Partial Public Class Project3D_Deep

        ''' <summary>
        ''' Appends a basement wall section cloned from the current last entry, so WallSections must
        ''' already hold at least one wall. The clone keeps only one diaphragm, a 1-unit-wide
        ''' rectangular slab whose depth is tSLAB converted by ConvLD, with equal top and bottom bar
        ''' counts.
        ''' </summary>
        Public Sub AddNewDiaphragmRectWallSection(ByRef tSLAB As Double)
            Dim i As Integer = WallSections.GetUpperBound(0)
            i += 1
            ' ReDim Preserve grows the array by one and keeps the existing sections, so index i is
            ' the new last slot.
            ReDim Preserve WallSections(i)
            WallSections(i) = New Wall
            CopyWallSection(WallSections(i - 1), WallSections(i), False, False, False)
            WallSections(i).Tag = SetNextWallSectionTag()

            WallSections(i).Name = "Basement wall " & Math.Round(tSLAB, 3) & GeneralInfo.UnitL
            WallSections(i).WallType = E_WallType.BASEMENT_WALLS
            WallSections(i).WallTypeClassIndex = 20

            ' Truncates the copied diaphragm array to a single element; any further diaphragms
            ' taken from the source wall are dropped.
            ReDim Preserve WallSections(i).Diaphragm(0)
            Dim tSECT As Double = tSLAB * GeneralInfo.ConvLD

            WallSections(i).W = tSLAB
            WallSections(i).S = 1
            WallSections(i).Sact = 1
            WallSections(i).Spass = 1
            WallSections(i).Swater = 1
            WallSections(i).Diaphragm(0).Bf = GeneralInfo.ConvLD
            WallSections(i).Diaphragm(0).Tw = GeneralInfo.ConvLD
            WallSections(i).Diaphragm(0).H = tSECT
            WallSections(i).Diaphragm(0).H = tSECT
            ' Area is width times depth of the rectangle, for example 1 × 0.6 = 0.6, before the
            ' section's own routine computes the second moment of area.
            WallSections(i).Diaphragm(0).A = WallSections(i).Diaphragm(0).Bf * WallSections(i).Diaphragm(0).H
            WallSections(i).Diaphragm(0).Ixx = WallSections(i).Diaphragm(0).RectBeam_Ixx()
            WallSections(i).Diaphragm(0).Name = "Slab " & Math.Round(tSECT, 3) & " " & GeneralInfo.UnitD
            Dim tBARS As Integer = 2
            ' Two bars per face for UnitSystem 1 or below, six otherwise.
            If GeneralInfo.UnitSystem > 1 Then tBARS = 6
            WallSections(i).Diaphragm(0).nLbot = tBARS
            WallSections(i).Diaphragm(0).nLtop = tBARS
            WallSections(i).Diaphragm(0).RSbot(0).N = tBARS
            WallSections(i).Diaphragm(0).RStop(0).N = tBARS
            ' Steel area is the area of the single bar already in RSbot(0).R times the bar count,
            ' which relies on RSbot(0) and RStop(0) surviving the copy.
            WallSections(i).Diaphragm(0).RSbot(0).Ast = WallSections(i).Diaphragm(0).RSbot(0).R.Ast * tBARS
            WallSections(i).Diaphragm(0).RStop(0).Ast = WallSections(i).Diaphragm(0).RStop(0).R.Ast * tBARS
        End Sub

        ''' <summary>
        ''' Returns True only when the user answers Yes to the prompt; any other answer returns
        ''' False.
        ''' </summary>
        Public Function AddStructureStation() As Boolean
            Dim MyMsg As String = "Would you like to automatically add an internal " & _
                "structure i.e. subway (slabs & basement wall) within the excavation(s)?"
            If MsgBox(MyMsg, MsgBoxStyle.YesNo, MyProgName & ": Create Basement Structure") = MsgBoxResult.Yes Then Return True
            Return False
        End Function

        ''' <summary>
        ''' Resolves a ground elevation at plan point (myx, MyY) in three tiers. Interpolation comes
        ''' first in the first triangle found around the point, then the elevation of the closest
        ''' DTM vertex, and finally the first user level of S3 when neither lookup gives a result.
        ''' </summary>
        Public Function GetElevationFromDTM(ByRef nDTM As Dtm.sDtm, ByRef myx As Double, ByRef MyY As Double, ByRef S3 As Surface3D) As Double

            Dim myPT As New Dtm.sDtmVertexL
            myPT.x = myx : myPT.y = MyY
            Dim myFoundTriangles As List(Of Dtm.sDtmTriangleL) = nDTM.FindTriangleContainingPointInRange(myPT, True, nDTM.VertexSearchRange)
            Dim myElev As Double
            If myFoundTriangles IsNot Nothing Then
                If myFoundTriangles.Count > 0 Then
                    Dim myTriangle As Dtm.sDtmTriangleL = myFoundTriangles(0)
                    Return nDTM.InterpolatePointElevationInTriangle(myx, MyY, myTriangle.id)
                Else
                    ' A negative index means no closest point was found; myElev is only returned
                    ' after a non-negative index.
                    Dim tclN As Integer = StageGlobalSettlement.ReturnClosestPoint(nDTM, myPT, myElev)
                    If tclN >= 0 Then Return myElev
                End If
            End If
            Return S3.Zuser(0)
        End Function

    End Class

    Partial Public Class Project3D_Utilities

        Public Class SupportLevel
            ''' <summary>
            ''' Returns the list positions of all wales whose Z matches MyEL once both are rounded
            ''' to 3 decimals, so 5.0004 and 5.0 count as the same level. An empty list means no
            ''' wale lies at that elevation.
            ''' </summary>
            Public Shared Function ListOfWalesAtElevation(ByRef WL As List(Of WaleSegment), ByRef MyEL As Double) As List(Of Integer)
                Dim myList As New List(Of Integer)
                For i = 0 To WL.Count - 1
                    If Math.Round(WL(i).Z, 3) = Math.Round(MyEL, 3) Then myList.Add(i)
                Next
                Return myList
            End Function

            ''' <summary>
            ''' Collects each strut whose end 1 or end 2 is attached to a wale index in WL. A strut
            ''' with both ends on listed wales is added twice before ListRemoveDuplicates runs on
            ''' the list.
            ''' </summary>
            Public Shared Function ListOfStrutsAttachedToWaleList(ByRef WL As List(Of Integer), ByRef S As List(Of Strut3DD)) As List(Of Integer)
                Dim myList As New List(Of Integer)
                For i = 0 To S.Count - 1
                    If S(i).UseWaleN1 Then If WL.Contains(S(i).WL1_Index) Then myList.Add(i)
                    If S(i).UseWaleN2 Then If WL.Contains(S(i).WL2_Index) Then myList.Add(i)
                Next
                ListRemoveDuplicates(myList)
                Return myList
            End Function
            ''' <summary>
            ''' Copies the struts of the level at MyEL onto the wales at TargetEL. Struts already at
            ''' the target are deleted first. The source strut list is built again after the
            ''' deletion, because RemoveAt shifts every later strut index and the list from before
            ''' would point at the wrong struts.
            ''' </summary>
            Public Shared Sub ReplicateWalerSupportLevel(ByRef W3 As List(Of WaleSegment), ByRef S3 As List(Of Strut3DD), ByRef MyEL As Double, ByRef TargetEL As Double, ByRef P3 As Project3D_Deep)
                Dim myListWL As New List(Of Integer)
                Dim myListSP As New List(Of Integer)
                myListWL = ListOfWalesAtElevation(W3, MyEL)
                myListSP = ListOfStrutsAttachedToWaleList(myListWL, S3)
                Dim baseDES As String = "S"
                Dim myLTG As New List(Of Integer)
                Dim myLWLTG As New List(Of Integer)
                myLWLTG = ListOfWalesAtElevation(W3, TargetEL)
                myLTG = ListOfStrutsAttachedToWaleList(myLWLTG, S3)
                EraseAllStrutsOnList(S3, myLTG)
                myListSP.Clear()
                myListSP = ListOfStrutsAttachedToWaleList(myListWL, S3)
                ' New struts are named from the first character of the first target wale's name,
                ' or "S" when the target level has no wales.
                If myLWLTG.Count > 0 Then baseDES = W3(myLWLTG(0)).Name.Substring(0, 1)
                ReplicateStrutsOnTargetElevation(W3, myListSP, S3, TargetEL, baseDES, P3)
            End Sub
            ''' <summary>
            ''' Runs the single-level copy for each target elevation, skipping any target equal to
            ''' the source at 3 decimals so a level is never copied onto itself. An empty array has
            ''' upper bound -1 and exits at once.
            ''' </summary>
            Public Shared Sub ReplicateWalerSupportLevelToAlllevels(ByRef W3 As List(Of WaleSegment), ByRef S3 As List(Of Strut3DD), ByRef MyEL As Double, ByRef TargetEL() As Double, ByRef P3 As Project3D_Deep)
                If TargetEL.GetUpperBound(0) < 0 Then Exit Sub
                For i = 0 To TargetEL.GetUpperBound(0)
                    If Math.Round(MyEL, 3) <> Math.Round(TargetEL(i), 3) Then ReplicateWalerSupportLevel(W3, S3, MyEL, TargetEL(i), P3)
                Next
            End Sub
            ''' <summary>
            ''' List overload with the same rule as the array version. Each pass deletes and adds
            ''' struts, so later passes see the strut list already changed by earlier ones.
            ''' </summary>
            Public Shared Sub ReplicateWalerSupportLevelToAlllevels(ByRef W3 As List(Of WaleSegment), ByRef S3 As List(Of Strut3DD), ByRef MyEL As Double, ByRef TargetEL As List(Of Double), ByRef P3 As Project3D_Deep)
                If TargetEL.Count = 0 Then Exit Sub
                For i = 0 To TargetEL.Count - 1
                    If Math.Round(MyEL, 3) <> Math.Round(TargetEL(i), 3) Then ReplicateWalerSupportLevel(W3, S3, MyEL, TargetEL(i), P3)
                Next
            End Sub

            ''' <summary>
            ''' Deletes the struts at the given indices. L is sorted in place, changing the caller's
            ''' list, and then walked from the highest index down so removals never shift an index
            ''' that has not been removed yet. Indices must be unique and in range.
            ''' </summary>
            Public Shared Sub EraseAllStrutsOnList(ByRef S As List(Of Strut3DD), ByRef L As List(Of Integer))
                L.Sort()
                If L.Count > 0 Then
                    For i = L.Count - 1 To 0 Step -1
                        S.RemoveAt(L(i))
                    Next
                End If
            End Sub

            ''' <summary>
            ''' Finds the first wale at TargetEL that has the same plan nodes as W and returns its
            ''' index, or -1. A W whose Z exactly equals TargetEL never matches, so a wale is not
            ''' paired with a wale on its own level.
            ''' </summary>
            Public Shared Function MatchingWaleSegmentAtElevation(ByRef W As WaleSegment, ByRef W3 As List(Of WaleSegment), ByRef TargetEL As Double) As Integer
                Dim myLTG As Integer = -1
                If W3.Count = 0 Then Return myLTG
                For i = 0 To W3.Count - 1
                    If Math.Round(W3(i).Z, 3) = Math.Round(TargetEL, 3) Then
                        If W.WalesMatchPlanNodes(W3(i)) And Not W.Z = TargetEL Then Return i
                    End If
                Next
                Return myLTG
            End Function


            ''' <summary>
            ''' Copies each listed strut whose two ends both sit on wales onto the target level.
            ''' Each end's wale is mapped to the wale at TargetEL with the same plan nodes. A strut
            ''' is skipped when either end has no match, and struts with only one wale end are never
            ''' copied.
            ''' </summary>
            Public Shared Sub ReplicateStrutsOnTargetElevation(ByRef W3 As List(Of WaleSegment), ByRef LSP As List(Of Integer), ByRef S3 As List(Of Strut3DD), ByRef TargetEL As Double, ByRef baseDES As String, ByRef P3 As Project3D_Deep)
                If LSP.Count = 0 Then Exit Sub
                For i = 0 To LSP.Count - 1
                    If S3(LSP(i)).UseWaleN1 And S3(LSP(i)).UseWaleN2 Then
                        Dim tw As Integer = S3(LSP(i)).WL1_Index
                        Dim myW1TG As Integer = MatchingWaleSegmentAtElevation(W3(tw), W3, TargetEL)
                        tw = S3(LSP(i)).WL2_Index
                        Dim myW2TG As Integer = MatchingWaleSegmentAtElevation(W3(tw), W3, TargetEL)
                        If myW1TG >= 0 And myW2TG >= 0 Then
                            Dim myStr As New Strut3DD(True, P3)
                            ' The copy keeps every strut property except the wale indices, name
                            ' and stage activity, which are set just below.
                            S3(LSP(i)).CopyTo(myStr, False)
                            myStr.WL1_Index = myW1TG : myStr.WL2_Index = myW2TG
                            ' Addition binds before concatenation, so with baseDES "W" and i = 0
                            ' the name is "W1". Numbering follows the position in LSP, so a
                            ' skipped strut leaves a gap.
                            myStr.Name = baseDES & i + 1
                            ' Stage activity is taken from the target wale at end 1, so the new
                            ' strut is active in the same stages as that wale.
                            Array_Copy(W3(myW1TG).IsActive, myStr.IsActive, -1)
                            S3.Add(myStr)
                        End If
                    End If
                Next
            End Sub

            ''' <summary>
            ''' Asks for a new support elevation and copies the current support level to it. The
            ''' source level is the selected level when D3_CurrentLevel is 0 or more, otherwise the
            ''' lowest level returned for the current stage. Nothing happens when there are no
            ''' levels or the input is empty or not numeric.
            ''' </summary>
            Public Shared Sub AddSupportLevel(ByRef P3 As Project3D_Deep)

                If P3.D3_Levels Is Nothing Then Exit Sub
                Dim nm As String
                Dim myD As New FRM_GenericInput("Specify elevation", "Enter new support elevation", nm)
                ' Empty or non-numeric input cancels. CDbl reads the text in the current culture.
                myD.ShowDialog() : If myD.getValue = "" Then Exit Sub
                If Not IsNumeric(myD.getValue) Then Exit Sub
                Dim myEL As Double = CDbl(myD.getValue)
                Dim myBaseEL As Double
                If P3.D3_CurrentLevel >= 0 Then
                    myBaseEL = P3.D3_Levels(P3.D3_CurrentLevel)
                Else
                    myBaseEL = Project3D_Deep.Return_3D_LowestLevel(P3.StageNumber, P3.WaleSegments, P3.D3_CurrentLevel, P3)
                End If

                AddSupportLevel(P3.WaleSegments, P3.Struts3D, myBaseEL, myEL, P3)
            End Sub

            ''' <summary>
            ''' Duplicates every wale at MyEL onto TargetEL and then copies the struts between them.
            ''' Existing struts are listed before any wale is added; appending wales leaves strut
            ''' indices unchanged, so that list stays valid.
            ''' </summary>
            Public Shared Sub AddSupportLevel(ByRef W3 As List(Of WaleSegment), ByRef S3 As List(Of Strut3DD), ByRef MyEL As Double, ByRef TargetEL As Double, ByRef P3 As Project3D_Deep)
                Dim myListWL As New List(Of Integer)
                Dim myListSP As New List(Of Integer)
                myListWL = ListOfWalesAtElevation(W3, MyEL)
                myListSP = ListOfStrutsAttachedToWaleList(myListWL, S3)
                If myListWL.Count = 0 Then Exit Sub
                Dim nWales As Integer = myListWL.Count
                For i = 0 To myListWL.Count - 1
                    Dim myWL As New WaleSegment(True, P3)
                    W3(myListWL(i)).CopyTo(myWL, False, P3)
                    myWL.Z = TargetEL
                    ' For example TargetEL 12.5 and i = 0 give "WL12.5_0".
                    myWL.Name = "WL" & TargetEL & "_" & i
                    ' Remaps a start link that points to another wale on the same level to that
                    ' wale's copy. At pass i, W3.Count is the original count plus i, so W3.Count -
                    ' i is the original count, and adding the position in myListWL gives the
                    ' copy's index. With 10 wales and source list {3, 5}, the copies go to 10 and
                    ' 11, and a link to 3 becomes 10. Links to wales off the level keep the value
                    ' CopyTo gave them.
                    If W3(myListWL(i)).StartWalerIndex >= 0 AndAlso myListWL.Contains(W3(myListWL(i)).StartWalerIndex) Then myWL.StartWalerIndex = W3.Count - i + myListWL.IndexOf(W3(myListWL(i)).StartWalerIndex)
                    ' Same remapping for the end link.
                    If W3(myListWL(i)).EndWalerIndex >= 0 AndAlso myListWL.Contains(W3(myListWL(i)).EndWalerIndex) Then myWL.EndWalerIndex = W3.Count - i + myListWL.IndexOf(W3(myListWL(i)).EndWalerIndex)
                    W3.Add(myWL)
                Next
                Dim baseDES As String = "S"
                Dim myLTG As New List(Of Integer)
                myLTG = ListOfWalesAtElevation(W3, TargetEL)
                ' If wales already stood at TargetEL before this call they come first in the list,
                ' so their first letter is used; otherwise the new "WL" names give "W".
                If myLTG.Count > 0 Then baseDES = W3(myLTG(0)).Name.Substring(0, 1)
                ReplicateStrutsOnTargetElevation(W3, myListSP, S3, TargetEL, baseDES, P3)

            End Sub

        End Class

        Public Class BracingLineUtilities


            ''' <summary>
            ''' Moves each anchor end attached to bracing line MyB onto the line: its Z becomes the
            ''' line's elevation at that end's station X. The tag match ignores case, and the second
            ''' end is only checked when the anchor uses node 2.
            ''' </summary>
            Public Shared Sub BraceLineAdjustSupportElevationOnLine(ByRef MyB As BracingLine3D, ByRef A3 As List(Of Anchor3D), ByRef S3 As List(Of Strut3DD))
                Dim myUnstabilized As Boolean = False
                Dim tBLTAG As String = MyB.Tag
                For i = 0 To A3.Count - 1
                    If A3(i).ConnectToBracingLineStart Then
                        If A3(i).ConnectBracingLineTagStart.ToUpper = tBLTAG.ToUpper Then
                            A3(i).X_START.Z = MyB.GetElevationAtL(A3(i).X_START.X, False)
                        End If
                    End If

                    If A3(i).UseNode2() Then
                        If A3(i).ConnectToBracingLineEND Then
                            If A3(i).ConnectBracingLineTagEND.ToUpper = tBLTAG.ToUpper Then
                                A3(i).X_END.Z = MyB.GetElevationAtL(A3(i).X_END.X, False)
                            End If
                        End If
                    End If
                Next

            End Sub

            ''' <summary>
            ''' Finds the nearest active support station past x2 on the tagged bracing line, using
            ''' wales and anchor ends active at stage MyN1; the result never exceeds Xmax. A wale
            ''' whose end lies beyond x2 counts from its start, or from x2 itself when it spans x2.
            ''' The search then stops at once, since nothing can be nearer. Returns False with
            ''' XvalNext = x2 - 1 when nothing is found, unless IncludeMaxPoint makes Xmax the
            ''' result and returns True.
            ''' </summary>
            Public Shared Function BraceLineFindNextBracedPositionOnLine(ByRef MyN1 As Integer, ByRef BraceLineTag As String, ByRef Xmax As Double, ByRef x2 As Double, ByRef WS As List(Of WaleSegment), ByRef A3 As List(Of Anchor3D), ByRef S3 As List(Of Strut3DD), ByRef XvalNext As Double, Optional ByVal IncludeMaxPoint As Boolean = False) As Boolean

                Dim myFoundItem As Boolean = False
                Dim myTempX As Double = Xmax
                Dim myN As Integer
                For i = 0 To WS.Count - 1
                    If WS(i).ConnectToBracingLine And WS(i).ConnectedBracingLineTag.ToUpper = BraceLineTag.ToUpper Then
                        ' The stage index is clamped to the last IsActive entry, so with entries
                        ' 0..5 and MyN1 = 8 the state at stage 5 is used.
                        myN = Math.Min(MyN1, WS(i).IsActive.GetUpperBound(0))
                        If WS(i).IsActive(myN) Then
                            If WS(i).X_END.X > x2 Then
                                myFoundItem = True
                                myTempX = Math.Min(myTempX, WS(i).X_END.X)
                                ' Example with x2 = 4: a wale from 3 to 8 gives Max(3, 4) = 4,
                                ' which equals x2 and ends the search, while a wale from 6 to 8
                                ' gives 6.
                                myTempX = Math.Min(myTempX, Math.Max(WS(i).X_START.X, x2))
                                If myTempX = x2 Then GoTo EndSubPart
                            End If
                        End If
                    End If
                Next

                ' Anchor ends count as single points: the start and, when node 2 is used, the end
                ' station, each only if it lies strictly past x2.
                For i = 0 To A3.Count - 1
                    If A3(i).ConnectToBracingLineStart And A3(i).ConnectBracingLineTagStart.ToUpper = BraceLineTag.ToUpper Then
                        myN = Math.Min(MyN1, A3(i).IsActive.GetUpperBound(0))
                        If A3(i).IsActive(myN) Then
                            If A3(i).X_START.X > x2 Then
                                myFoundItem = True
                                myTempX = Math.Min(myTempX, A3(i).X_START.X)
                            End If
                        End If
                    End If

                    If A3(i).UseNode2() Then
                        If A3(i).ConnectToBracingLineEND And A3(i).ConnectBracingLineTagEND.ToUpper = BraceLineTag.ToUpper Then
                            myN = Math.Min(MyN1, A3(i).IsActive.GetUpperBound(0))
                            If A3(i).IsActive(myN) Then
                                If A3(i).X_END.X > x2 Then
                                    myFoundItem = True
                                    myTempX = Math.Min(myTempX, A3(i).X_END.X)
                                End If
                            End If
                        End If
                    End If

                Next

EndSubPart:

                If myFoundItem Then
                    XvalNext = myTempX
                Else
                    XvalNext = x2 - 1
                    If IncludeMaxPoint Then XvalNext = Xmax : myFoundItem = True
                End If
                Return myFoundItem
            End Function

            ''' <summary>
            ''' Mirror of the forward search: finds the nearest active support station before x1.
            ''' The result starts at 0, so it is never below 0. A wale spanning x1 returns x1
            ''' immediately. Returns False with XvalNext = x1 + 1 when nothing is found, unless
            ''' IncludeStartPT makes Xo the result and returns True.
            ''' </summary>
            Public Shared Function BraceLineFindPreviousBracedPositionOnLine(ByRef MyN1 As Integer, ByRef BraceLineTag As String, ByRef x1 As Double, ByRef WS As List(Of WaleSegment), ByRef A3 As List(Of Anchor3D), ByRef S3 As List(Of Strut3DD), ByRef XvalNext As Double, ByRef Xo As Double, Optional ByVal IncludeStartPT As Boolean = False) As Boolean

                Dim myFoundItem As Boolean = False
                Dim myTempX As Double = 0.0#
                Dim myN As Integer
                For i = 0 To WS.Count - 1
                    If WS(i).ConnectToBracingLine And WS(i).ConnectedBracingLineTag.ToUpper = BraceLineTag.ToUpper Then
                        myN = Math.Min(MyN1, WS(i).IsActive.GetUpperBound(0))
                        If WS(i).IsActive(myN) Then
                            If WS(i).X_START.X < x1 Then
                                myFoundItem = True
                                myTempX = Math.Max(myTempX, WS(i).X_START.X)
                                ' Example with x1 = 7: a wale from 3 to 9 gives Min(9, 7) = 7,
                                ' which equals x1 and stops the search, while a wale from 2 to 5
                                ' gives 5.
                                myTempX = Math.Max(myTempX, Math.Min(WS(i).X_END.X, x1))
                                If myTempX = x1 Then GoTo EndSubPart
                            End If
                        End If
                    End If
                Next

                For i = 0 To A3.Count - 1
                    If A3(i).ConnectToBracingLineStart And A3(i).ConnectBracingLineTagStart.ToUpper = BraceLineTag.ToUpper Then
                        myN = Math.Min(MyN1, A3(i).IsActive.GetUpperBound(0))
                        If A3(i).IsActive(myN) Then
                            If A3(i).X_START.X < x1 Then
                                myFoundItem = True
                                myTempX = Math.Max(myTempX, A3(i).X_START.X)
                            End If
                        End If
                    End If

                    If A3(i).UseNode2() Then
                        If A3(i).ConnectToBracingLineEND And A3(i).ConnectBracingLineTagEND.ToUpper = BraceLineTag.ToUpper Then
                            myN = Math.Min(MyN1, A3(i).IsActive.GetUpperBound(0))
                            If A3(i).IsActive(myN) Then
                                If A3(i).X_END.X < x1 Then
                                    myFoundItem = True
                                    myTempX = Math.Max(myTempX, A3(i).X_END.X)
                                End If
                            End If
                        End If
                    End If
                Next
EndSubPart:

                If myFoundItem Then
                    XvalNext = myTempX
                Else
                    XvalNext = x1 + 1
                    If IncludeStartPT Then myFoundItem = True : XvalNext = Xo
                End If
                Return myFoundItem
            End Function

            ''' <summary>
            ''' Finds the first bracing line whose tag matches, ignoring case, searching perimeters,
            ''' then their segments, then each segment's lines. Returns the perimeter index and sets
            ''' the segment and line indices through the ByRef arguments. On no match it returns -1
            ''' and leaves both ByRef indices unchanged.
            ''' </summary>
            Public Shared Function GetWallPerimeterAndSegByTag(ByRef BraceLineTag As String, ByRef WallSegIndx As Integer, ByRef WP As List(Of WallPerimeter), ByRef BLineIndx As Integer) As Integer
                Dim myFoundP As Integer = -1
                Dim myFoundS As Integer = -1
                If WP.Count = 0 Then Return myFoundP

                For i = 0 To WP.Count - 1
                    For j = 0 To WP(i).SEGS.Count - 1
                        For k = 0 To WP(i).SEGS(j).BracingLines.Count - 1
                            If BraceLineTag.ToUpper = WP(i).SEGS(j).BracingLines(k).Tag.ToUpper Then
                                myFoundP = i
                                myFoundS = j
                                WallSegIndx = j
                                BLineIndx = k
                                Return myFoundP
                            End If
                        Next
                    Next
                Next
                Return myFoundP
            End Function

        End Class

        Partial Public Class WaleSegmentToBracingLine

            ''' <summary>
            ''' Adds a wale spanning the whole bracing line, from the station of its first point to
            ''' that of its last. When the line has no point list both stations stay 0.
            ''' </summary>
            Public Shared Sub AddWaleSegmentToListOnBracingLine(ByRef P3 As Project3D_Deep, ByRef WL As List(Of WaleSegment), ByRef BL3 As BracingLine3D, ByRef WSEG As WallSegment, ByRef WP_Index As Integer, ByRef WallSegIndx As Integer, ByRef nST As Integer, ByRef MyN As Integer, Optional ByVal WaleSecIndex As Integer = 0)
                Dim x1 As Double = 0.0#
                Dim x2 As Double = 0.0#
                If Not BL3.PT Is Nothing Then
                    Dim N As Integer = BL3.PT.Count - 1
                    x1 = BL3.PT(0).X : x2 = BL3.PT(N).X
                End If
                AddWaleSegmentToListOnBracingLine(P3, WL, BL3, WSEG, WP_Index, WallSegIndx, x1, x2, nST, MyN, WaleSecIndex)
            End Sub

            ''' <summary>
            ''' Builds the wale for the given stations and appends it. The name numbers from the new
            ''' list size, since addition binds first: with 4 wales already present it is "WL-5".
            ''' </summary>
            Public Shared Sub AddWaleSegmentToListOnBracingLine(ByRef P3 As Project3D_Deep, ByRef WL As List(Of WaleSegment), ByRef BL3 As BracingLine3D, ByRef WSEG As WallSegment, ByRef WP_Index As Integer, ByRef WallSegIndx As Integer, ByRef x1 As Double, ByRef x2 As Double, ByRef nST As Integer, ByRef MyN As Integer, Optional ByVal WaleSecIndex As Integer = 0)
                Dim myWL As New WaleSegment(False, P3)
                myWL = CreateWaleSegmentToBracingLine(P3, BL3, WSEG, x1, x2, WP_Index, WallSegIndx, nST, MyN, WaleSecIndex, True)
                myWL.Name = "WL-" & WL.Count + 1
                WL.Add(myWL)
            End Sub


            ''' <summary>
            ''' Creates a wale tied to the bracing line by tag, lying on wall segment WSEG's nodes
            ''' between stations x1 and x2. Its Z is the line's elevation at the midpoint, so x1 = 2
            ''' and x2 = 10 read the elevation at 6. Waler links start at -2.
            ''' </summary>
            Public Shared Function CreateWaleSegmentToBracingLine(ByRef P3 As Project3D_Deep, ByRef BL3 As BracingLine3D, ByRef WSEG As WallSegment, ByRef x1 As Double, ByRef x2 As Double, ByRef WP_Index As Integer, ByRef WallSegIndx As Integer, ByRef nST As Integer, ByRef MyN As Integer, Optional ByVal WaleSecIndex As Integer = 0, Optional ByVal SetWaleTag As Boolean = True) As WaleSegment
                Dim myWL As New WaleSegment(SetWaleTag, P3)
                myWL.ConnectToBracingLine = True
                myWL.ConnectedBracingLineTag = BL3.Tag
                myWL.N1 = WSEG.N1 : myWL.N2 = WSEG.N2
                myWL.X_START.X = x1 : myWL.X_END.X = x2
                myWL.Z = BL3.GetElevationAtL(0.5 * (x1 + x2), True)
                myWL.WP_Index = WP_Index : myWL.WS_Index = WallSegIndx
                myWL.StartWalerIndex = -2 : myWL.EndWalerIndex = -2
                myWL.UserActive = True
                myWL.WL_Index = WaleSecIndex
                ' IsActive gets nST + 1 entries, and only stages MyN through nST are set True;
                ' earlier stages keep the default False, and if MyN exceeds nST no stage is
                ' active.
                ReDim myWL.IsActive(nST)
                For j = MyN To nST
                    myWL.IsActive(j) = True
                Next
                Return myWL
            End Function

            ''' <summary>
            ''' Places one wale on each of two bracing lines picked by the configured tags. Each
            ''' wale is centred on its configured station and spans length L, so LX1 = 10 and L = 6
            ''' give stations 7 to 13. Struts are placed between the two wales; the second line gets
            ''' the same strut positions in reverse order. The same wale section index is passed for
            ''' both wales.
            ''' </summary>
            Public Shared Sub AddWaleSegmentsWithStrutsToTwoBracingLines(ByRef WL As List(Of WaleSegment), ByRef S3 As List(Of Strut3DD), ByRef nST As Integer, ByRef MyN As Integer, ByRef P3 As Project3D_Deep)
                Dim _WPO_1 As Integer
                Dim _WSO_1 As Integer
                Dim MyBracingLine1 As BracingLine3D = P3.GetBracingLineByTag(WaleStrutAddConfiguration.WALETAG1, _WPO_1, _WSO_1)
                Dim _WPO_2 As Integer
                Dim _WSO_2 As Integer
                Dim MyBracingLine2 As BracingLine3D = P3.GetBracingLineByTag(WaleStrutAddConfiguration.WALETAG2, _WPO_2, _WSO_2)
                Dim lx1 As Double = Math.Round(WaleStrutAddConfiguration.LX1 - WaleStrutAddConfiguration.L / 2, 3)
                Dim MaxLS1 As Double = Math.Round(WaleStrutAddConfiguration.LX1 + WaleStrutAddConfiguration.L / 2, 3)
                Dim lx2 As Double = Math.Round(WaleStrutAddConfiguration.LX2 - WaleStrutAddConfiguration.L / 2, 3)
                Dim MaxLS2 As Double = Math.Round(WaleStrutAddConfiguration.LX2 + WaleStrutAddConfiguration.L / 2, 3)
                Dim tStruts As New List(Of Double)
                tStruts = SetWaleConfigStrutPositions()
                Dim tStruts2 As New List(Of Double)
                For i = tStruts.Count - 1 To 0 Step -1
                    tStruts2.Add(tStruts(i))
                Next
                AddWaleSegmentsWithStrutsToTwoBracingLines(P3, WL, S3, nST, MyN, WaleStrutAddConfiguration.StutSecIndx, WaleStrutAddConfiguration.WaleSecIndx, WaleStrutAddConfiguration.WaleSecIndx, lx1, MaxLS1, MyBracingLine1, P3.WallPerimeters(_WPO_1).SEGS(_WSO_1), _WPO_1, _WSO_1, tStruts, lx2, MaxLS2, MyBracingLine2, P3.WallPerimeters(_WPO_2).SEGS(_WSO_2), _WPO_2, _WSO_2, tStruts2)
            End Sub


        End Class

    End Class

End Module
