' Hit-testing and construction-event helpers for the 3D project. Each Detect routine takes a list
' of project objects and a screen point. It records each object's previous IsSelected flag, clears
' the flags it owns, re-marks the objects whose detection path contains the point, and returns
' their indices. It raises the ByRef ChangeHasOccured flag when any flag differs from before. The
' phase-filtered paths keep only items active in phase MyN whose wale level is near the lowest
' level found by Return_3D_LowestLevel. The AddTimeEvent builders create ConstructionTimeEvent
' records keyed by object Tag, and the lookup functions read those records back from
' ConstructionEvents.
Imports System.IO
Imports DeepEx2.TimeEvents
Imports Networker

Partial Module MOD_3D_Project

    Partial Public Class Project3D_Deep


#Region "Public Functions"

        ''' <summary>
        ''' Returns the indices of wale segments whose DetectPath contains (MyX, MyY) and sets
        ''' IsSelected on exactly those. With OptShowAll every segment is tested; otherwise only
        ''' segments active in phase MyN whose Z lies near the current ground level are tested.
        ''' ChangeHasOccured is only ever set to True here, never reset, so the caller must clear it
        ''' before the call.
        ''' </summary>
        Public Function DetectWaleSegments3D(ByRef STR As List(Of MOD_Wales3D.WaleSegment) _
                                    , ByRef MyX As Integer _
                                    , ByRef MyY As Integer _
                                    , ByRef ChangeHasOccured As Boolean _
                                    , ByRef OptShowAll As Boolean _
                                    , ByRef MyN As Integer _
                                    , ByRef MyCurrentLevel As Integer) As List(Of Integer)

            Dim i As Integer

            Dim mySelRet As New List(Of Integer)

            ' A null or empty list gives an empty result and leaves ChangeHasOccured untouched.
            If STR Is Nothing Then
                Return mySelRet
            End If

            If STR.Count = 0 Then Return mySelRet

            Dim MyMaxSel As Integer = STR.Count - 1

            ' Snapshot of each segment's selection before this call; the final loop compares
            ' against it to detect a change.
            Dim TempSelected(MyMaxSel) As Boolean

            Dim MyKratos As Integer = -1


            ' This pass runs before either branch, so every segment is deselected and given a
            ' detection path, including the ones the phase filter later skips.
            For i = 0 To MyMaxSel
                ' A missing path is replaced with a zero-sized DetectionPath, so later IsDetected
                ' calls have an object to work on.
                If STR(i).DetectPath Is Nothing Then STR(i).DetectPath = New MOD_NewDrawingFunctions.DetectionPath(0, 0, 0, 0)
                TempSelected(i) = STR(i).DetectPath.IsSelected
                STR(i).DetectPath.IsSelected = False
            Next i

            If OptShowAll = True Then

                For i = 0 To MyMaxSel

                    ' An exception from a single segment is swallowed, so that segment is simply
                    ' left unselected and the loop goes on.
                    Try
                        If STR(i).DetectPath.IsDetected(MyX, MyY) Then
                            mySelRet.Add(i)
                            STR(i).DetectPath.IsSelected = True
                        End If
                    Catch ex As Exception
                    End Try
                Next i

            Else

                ' The lowest level for phase MyN and MyCurrentLevel serves as the reference
                ' height; only segments at about this level can be picked.
                Dim GroundLevel As Double = Return_3D_LowestLevel(MyN, WaleSegments, MyCurrentLevel, Me)

                Dim H As Integer
                ' The tolerance depends on the unit system: 5.0 when UnitSystem is 1, otherwise
                ' 1.5.
                Dim ZDEV_TOL As Double = 1.5
                If Project3D.GeneralInfo.UnitSystem = 1 Then ZDEV_TOL = 5.0R


                For i = 0 To MyMaxSel
                    Try
                        ' The phase index is clamped to the last IsActive entry. For example, MyN
                        ' = 7 with IsActive bounds 0..4 gives H = 4, so the segment's final state
                        ' carries forward to later phases.
                        H = Math.Min(MyN, STR(i).IsActive.GetUpperBound(0))
                        ' Inactive segments fall into this empty branch and stay deselected from
                        ' the first pass.
                        If STR(i).IsActive(H) = False Then


                        ElseIf Mod_Math.VAL_IsWithinTolerance(STR(i).Z, GroundLevel, ZDEV_TOL) Then

                            If STR(i).DetectPath.IsDetected(MyX, MyY) Then
                                mySelRet.Add(i)
                                STR(i).DetectPath.IsSelected = True
                            End If

                        End If
                    Catch ex As Exception
                    End Try

                Next i

            End If

            ' The loop stops at the first segment whose flag differs from its snapshot; one
            ' difference is enough to report a change.
            For i = 0 To MyMaxSel

                If TempSelected(i) <> STR(i).DetectPath.IsSelected Then
                    ChangeHasOccured = True
                    Exit For
                End If


            Next i

            Return mySelRet


        End Function

        ''' <summary>
        ''' Works like DetectWaleSegments3D but for anchors. In phase mode an anchor's height comes
        ''' from the Z of the wale segment it uses, and the item is filtered before its selection is
        ''' touched.
        ''' </summary>
        Public Function DetectAnchor3D(ByRef STR As List(Of MOD_Anchors3D.Anchor3D) _
                , ByRef MyX As Integer _
                , ByRef MyY As Integer _
                , ByRef ChangeHasOccured As Boolean _
                , ByRef OptShowAll As Boolean _
                , ByRef MyN As Integer _
                , ByRef MyCurrentLevel As Integer) As List(Of Integer)

            Dim i As Integer

            Dim mySelRet As New List(Of Integer)


            If STR Is Nothing Then
                Return mySelRet
            End If

            ' An empty list gives -1 here. Allocating TempSelected(-1) yields an empty array, and
            ' the check below then returns the empty result.
            Dim MyMaxSel As Integer = STR.Count - 1

            Dim TempSelected(MyMaxSel) As Boolean

            Dim MyKratos As Integer = -1

            If MyMaxSel < 0 Then Return mySelRet


            ' In show-all mode every anchor is snapshotted and cleared first, then tested.
            If OptShowAll = True Then

                For i = 0 To MyMaxSel

                    If STR(i).DetectPath Is Nothing Then STR(i).DetectPath = New MOD_NewDrawingFunctions.DetectionPath(0, 0, 0, 0)
                    TempSelected(i) = STR(i).DetectPath.IsSelected
                    STR(i).DetectPath.IsSelected = False

                Next i


                For i = 0 To MyMaxSel
                    Try
                        If STR(i).DetectPath.IsDetected(MyX, MyY) Then
                            mySelRet.Add(i)
                            STR(i).DetectPath.IsSelected = True
                        End If
                    Catch ex As Exception

                    End Try

                Next i

            Else

                ' The ground level is computed from WaleSegments, not from the anchors, because
                ' anchors are compared against the Z of the wale they reference.
                Dim GroundLevel As Double = Return_3D_LowestLevel(MyN, WaleSegments, MyCurrentLevel, Me)

                Dim H As Integer
                Dim ReferenceLevel As Double

                Dim ZDEV_TOL As Double = 1.5
                If Project3D.GeneralInfo.UnitSystem = 1 Then ZDEV_TOL = 5.0R

                For i = 0 To MyMaxSel

                    Try

                        ' Same phase clamp as for wales: the last IsActive entry applies to any
                        ' phase beyond the array.
                        H = Math.Min(MyN, STR(i).IsActive.GetUpperBound(0))
                        If STR(i).IsActive(H) = False Then

                            ' Inactive anchors jump straight to the next item, so their selection
                            ' flag is neither snapshotted nor cleared.
                            GoTo HANDLE_NEXT_ITEM

                        ElseIf STR(i).UseWale1() = False And STR(i).UseWale2() = False Then

                        Else

                            If STR(i).UseWale1() Then ReferenceLevel = WaleSegments(STR(i).WS_Index1).Z

                            ' When both wales are used, the second wale's Z overwrites the first,
                            ' so WS_Index2 decides the level.
                            If STR(i).UseWale2() Then ReferenceLevel = WaleSegments(STR(i).WS_Index2).Z

                            ' An anchor whose wale is off the current ground level by more than
                            ' the tolerance is skipped, and its IsSelected stays as it was.
                            If Mod_Math.VAL_IsWithinTolerance(ReferenceLevel, GroundLevel, ZDEV_TOL) = False Then GoTo HANDLE_NEXT_ITEM

                        End If

                        ' Only anchors that pass the filters are snapshotted, cleared and
                        ' hit-tested here.
                        If STR(i).DetectPath Is Nothing Then STR(i).DetectPath = New MOD_NewDrawingFunctions.DetectionPath(0, 0, 0, 0)
                        TempSelected(i) = STR(i).DetectPath.IsSelected
                        STR(i).DetectPath.IsSelected = False
                        If STR(i).DetectPath.IsDetected(MyX, MyY) Then
                            mySelRet.Add(i)
                            STR(i).DetectPath.IsSelected = True
                        End If

                    Catch ex As Exception

                    End Try

' The target of both GoTo jumps; filtered items continue here with the next index.
HANDLE_NEXT_ITEM:


                Next i


            End If

            For i = 0 To MyMaxSel

                ' Items skipped before a path was created may still have no DetectPath, so they
                ' are passed over in the change check.
                If STR(i).DetectPath Is Nothing Then
                ElseIf TempSelected(i) <> STR(i).DetectPath.IsSelected Then
                    ChangeHasOccured = True
                    Exit For
                End If


            Next i

            Return mySelRet

        End Function

        ''' <summary>
        ''' Strut version of the phase-aware hit test. It uses WL1_Index and WL2_Index with
        ''' UseWaleN1 and UseWaleN2 to find the reference wale level, and otherwise follows
        ''' DetectAnchor3D step for step.
        ''' </summary>
        Public Function DetectStrut3D(ByRef STR As List(Of MOD_Struts3D.Strut3DD) _
                                      , ByRef MyX As Integer _
                                      , ByRef MyY As Integer _
                                      , ByRef ChangeHasOccured As Boolean _
                                      , ByRef OptShowAll As Boolean _
                                      , ByRef MyN As Integer _
                                      , ByRef MyCurrentLevel As Integer) As List(Of Integer)

            Dim i As Integer

            Dim mySelRet As New List(Of Integer)

            Dim MyMaxSel As Integer


            If STR Is Nothing Then
                Return mySelRet
            End If

            MyMaxSel = STR.Count - 1

            ' For an empty list, Exit Function leaves the return value unset, so callers get
            ' Nothing rather than an empty list in this case.
            If MyMaxSel < 0 Then Exit Function

            Dim TempSelected(MyMaxSel) As Boolean

            If MyMaxSel < 0 Then Return mySelRet


            If OptShowAll = True Then

                For i = 0 To MyMaxSel

                    If STR(i).DetectPath Is Nothing Then STR(i).DetectPath = New MOD_NewDrawingFunctions.DetectionPath(0, 0, 0, 0)
                    TempSelected(i) = STR(i).DetectPath.IsSelected
                    STR(i).DetectPath.IsSelected = False

                Next i


                For i = 0 To MyMaxSel
                    Try
                        If STR(i).DetectPath.IsDetected(MyX, MyY) Then
                            mySelRet.Add(i)
                            STR(i).DetectPath.IsSelected = True
                        End If
                    Catch ex As Exception

                    End Try

                Next i

            Else

                Dim GroundLevel As Double = Return_3D_LowestLevel(MyN, WaleSegments, MyCurrentLevel, Me)

                Dim H As Integer
                Dim ReferenceLevel As Double

                Dim ZDEV_TOL As Double = 1.5
                If Project3D.GeneralInfo.UnitSystem = 1 Then ZDEV_TOL = 5.0R

                For i = 0 To MyMaxSel

                    Try

                        H = Math.Min(MyN, STR(i).IsActive.GetUpperBound(0))
                        ' Inactive struts skip all selection handling, exactly as in the anchor
                        ' routine.
                        If STR(i).IsActive(H) = False Then

                            GoTo HANDLE_NEXT_ITEM

                        ElseIf STR(i).UseWaleN1 = False And STR(i).UseWaleN2 = False Then

                        Else

                            If STR(i).UseWaleN1 Then ReferenceLevel = WaleSegments(STR(i).WL1_Index).Z

                            ' With both wales in use, the second wale's Z is the one compared with
                            ' the ground level.
                            If STR(i).UseWaleN2 Then ReferenceLevel = WaleSegments(STR(i).WL2_Index).Z

                            If Mod_Math.VAL_IsWithinTolerance(ReferenceLevel, GroundLevel, ZDEV_TOL) = False Then GoTo HANDLE_NEXT_ITEM

                        End If

                        If STR(i).DetectPath Is Nothing Then STR(i).DetectPath = New MOD_NewDrawingFunctions.DetectionPath(0, 0, 0, 0)
                        TempSelected(i) = STR(i).DetectPath.IsSelected
                        STR(i).DetectPath.IsSelected = False
                        If STR(i).DetectPath.IsDetected(MyX, MyY) Then
                            mySelRet.Add(i)
                            STR(i).DetectPath.IsSelected = True
                        End If

                    Catch ex As Exception

                    End Try

HANDLE_NEXT_ITEM:


                Next i

                'END Optshowallcases
            End If

            ' Struts without a DetectPath are ignored here, because skipped struts may never have
            ' been given one.
            For i = 0 To MyMaxSel

                If STR(i).DetectPath Is Nothing Then
                ElseIf TempSelected(i) <> STR(i).DetectPath.IsSelected Then
                    ChangeHasOccured = True
                    Exit For
                End If
            Next i

            Return mySelRet

        End Function


        ''' <summary>
        ''' Selects wall perimeters by delegating to MOD_WallPerimeters.DetectWallSegments3D for
        ''' each perimeter's SEGS. ChangeHasOccured is passed through ByRef, so the segment-level
        ''' routine decides whether a change is reported.
        ''' </summary>
        Public Function DetectWallPerimeters3D(ByRef STR As List(Of MOD_WallPerimeters.WallPerimeter) _
                                    , ByRef MyX As Integer _
                                    , ByRef MyY As Integer _
                                    , ByRef ChangeHasOccured As Boolean) As List(Of Integer)


            Dim i As Integer
            Dim MyMaxSel As Integer

            Dim mySelRet As New List(Of Integer)

            Dim tempReturnArray As New List(Of Integer)

            If STR Is Nothing Then
                Return mySelRet
            End If

            MyMaxSel = STR.Count - 1
            If MyMaxSel < 0 Then Return mySelRet
            Dim TempSelected(MyMaxSel) As Boolean


            For i = 0 To MyMaxSel

                Try
                    tempReturnArray = New List(Of Integer)
                    ' A perimeter index is added whenever the segment routine returns any list,
                    ' even an empty one; only a Nothing result leaves it out.
                    tempReturnArray = MOD_WallPerimeters.DetectWallSegments3D(STR(i).SEGS, MyX, MyY, ChangeHasOccured)

                    If tempReturnArray Is Nothing Then
                        'Do Nothing
                    Else
                        mySelRet.Add(i)
                    End If

                Catch ex As Exception
                End Try

            Next i


            Return mySelRet


        End Function

        ''' <summary>
        ''' Hit-tests borings against their plan-view path DetectPathPlan rather than DetectPath.
        ''' Unlike the other routines, no missing path is created here.
        ''' </summary>
        Public Function DetectBorings3D(ByRef STR As List(Of MOD_BoringClass.Boring) _
                                    , ByRef MyX As Integer _
                                    , ByRef MyY As Integer _
                                    , ByRef ChangeHasOccured As Boolean) As List(Of Integer)


            Dim i As Integer
            Dim MyMaxSel As Integer

            Dim mySelRet As New List(Of Integer)

            If STR Is Nothing Then
                Return mySelRet
            End If

            MyMaxSel = STR.Count - 1


            Dim TempSelected(MyMaxSel) As Boolean

            Dim MyKratos As Integer = -1

            If MyMaxSel < 0 Then Return mySelRet


            ' All three loops start at index 1, so the boring at index 0 is never cleared, tested,
            ' returned or compared.
            For i = 1 To MyMaxSel
                TempSelected(i) = STR(i).DetectPathPlan.IsSelected
                STR(i).DetectPathPlan.IsSelected = False
            Next i

            For i = 1 To MyMaxSel

                Try


                    If STR(i).DetectPathPlan.IsDetected(MyX, MyY) Then
                        mySelRet.Add(i)
                        STR(i).DetectPathPlan.IsSelected = True
                    End If

                Catch ex As Exception
                End Try

            Next i


            ' Compares the pre-call selection with the new one for indices 1 and up and flags the
            ' first difference.
            For i = 1 To MyMaxSel

                If TempSelected(i) <> STR(i).DetectPathPlan.IsSelected Then
                    ChangeHasOccured = True
                    Exit For
                End If


            Next i

            Return mySelRet


        End Function

        ''' <summary>
        ''' Hit-tests cross-section plans through their nested Path.DetectPath. Unlike the other
        ''' Detect routines, it returns Nothing instead of an empty list when nothing is found.
        ''' </summary>
        Public Function DetectCrossSections3D(ByRef STR As List(Of MOD_CrossSectionPlan.CrossSectionPlan) _
                                    , ByRef MyX As Integer _
                                    , ByRef MyY As Integer _
                                    , ByRef ChangeHasOccured As Boolean) As List(Of Integer)

            Dim i As Integer
            Dim MyMaxSel As Integer

            Dim mySelRet As New List(Of Integer)

            If STR Is Nothing Then
                ' Exit Function here and for an empty list returns Nothing, matching the no-hit
                ' result further down.
                Exit Function
            End If

            MyMaxSel = STR.Count - 1

            Dim TempSelected(MyMaxSel) As Boolean

            Dim MyKratos As Integer = -1

            If MyMaxSel < 0 Then Exit Function


            ' There is no null guard for Path or DetectPath, so a cross section lacking either
            ' throws here, outside any Try.
            For i = 0 To MyMaxSel
                TempSelected(i) = STR(i).Path.DetectPath.IsSelected
                STR(i).Path.DetectPath.IsSelected = False
            Next i


            For i = 0 To MyMaxSel

                Try

                    If STR(i).Path.DetectPath.IsDetected(MyX, MyY) Then
                        mySelRet.Add(i)
                        STR(i).Path.DetectPath.IsSelected = True
                    End If

                Catch ex As Exception
                End Try

            Next i


            For i = 0 To MyMaxSel

                If TempSelected(i) <> STR(i).Path.DetectPath.IsSelected Then
                    ChangeHasOccured = True
                    Exit For
                End If


            Next i

            ' An empty hit list is turned into Nothing, so callers must test for Nothing rather
            ' than Count = 0.
            If mySelRet.Count = 0 Then
                Return Nothing
            Else
                Return mySelRet
            End If

        End Function

        ''' <summary>
        ''' Hit-tests the class's own DesignSections array through each section's MyPlanDetect.
        ''' Sections with LinkToDesignSection set are never cleared or selected.
        ''' </summary>
        Public Function DetectDesignSections(ByRef MyX As Integer _
                            , ByRef MyY As Integer _
                            , ByRef ChangeHasOccured As Boolean) As List(Of Integer)

            Dim i As Integer

            Dim mySelRet As New List(Of Integer)

            ' An empty array has upper bound -1, which leads to the early empty return below.
            Dim MyMaxSel As Integer = DesignSections.GetUpperBound(0)

            Dim TempSelected(MyMaxSel) As Boolean

            Dim MyKratos As Integer = -1

            If MyMaxSel < 0 Then Return mySelRet


            For i = 0 To MyMaxSel
                ' Linked sections keep their current flag, and their snapshot entry stays at the
                ' default False.
                If DesignSections(i).LinkToDesignSection = False Then
                    TempSelected(i) = DesignSections(i).MyPlanDetect.IsSelected
                    DesignSections(i).MyPlanDetect.IsSelected = False
                End If
            Next i

            For i = 0 To MyMaxSel
                Try
                    If DesignSections(i).LinkToDesignSection = False Then
                        If DesignSections(i).MyPlanDetect.IsDetected(MyX, MyY) Then
                            mySelRet.Add(i)
                            DesignSections(i).MyPlanDetect.IsSelected = True
                        End If
                    End If
                Catch ex As Exception
                End Try

            Next i

            ' The change check covers every section, linked ones included, and compares each with
            ' its snapshot.
            For i = 0 To MyMaxSel
                If TempSelected(i) <> DesignSections(i).MyPlanDetect.IsSelected Then
                    ChangeHasOccured = True
                    Exit For
                End If
            Next i

            Return mySelRet

        End Function

        ''' <summary>
        ''' Builds an anchor event with ObjectType 4, referenced by the anchor's Tag, and with the
        ''' given phase, time, description and type. The event is only returned; nothing here adds
        ''' it to ConstructionEvents.
        ''' </summary>
        Public Function AddTimeEventAnchor3D(ByRef SP As MOD_Anchors3D.Anchor3D, ByRef MyN As Integer,
                                    ByRef MyDate As Date, ByRef IsActiveB As Boolean, ByRef IsEnabledB As Boolean,
                                    ByRef MyDescription As String, ByRef MyEventType As Integer) As ConstructionTimeEvent

            ' IsActive and IsEnabled are copied into a new state object, so the event keeps the
            ' values passed at this moment.
            Dim NewEventType As New ConstructionTimeEvent
            Dim NewState As New ConstructionEventState

            NewState.IsActive = IsActiveB
            NewState.IsEnabled = IsEnabledB

            'State SNAPSHOT
            NewEventType.State = NewState

            NewEventType.ObjectType = 4
            NewEventType.ObjectReference = SP.Tag
            NewEventType.Description = MyDescription
            NewEventType.TimeStamp = MyDate
            NewEventType.EventType = MyEventType
            NewEventType.Phase = MyN

            Return NewEventType

        End Function

        ''' <summary>
        ''' Same builder for struts, with ObjectType 3; these ObjectType values are what
        ''' ReturnListForObjectTypes filters on.
        ''' </summary>
        Public Function AddTimeEventStrut3D(ByRef SP As MOD_Struts3D.Strut3DD, ByRef MyN As Integer,
                                           ByRef MyDate As Date, ByRef IsActiveB As Boolean, ByRef IsEnabledB As Boolean,
                                           ByRef MyDescription As String, ByRef MyEventType As Integer) As ConstructionTimeEvent

            Dim NewEventType As New ConstructionTimeEvent
            Dim NewState As New ConstructionEventState

            NewState.IsActive = IsActiveB
            NewState.IsEnabled = IsEnabledB

            'State SNAPSHOT
            NewEventType.State = NewState

            NewEventType.ObjectType = 3
            NewEventType.ObjectReference = SP.Tag
            NewEventType.Description = MyDescription
            NewEventType.TimeStamp = MyDate
            NewEventType.EventType = MyEventType
            NewEventType.Phase = MyN

            Return NewEventType

        End Function

        ''' <summary>
        ''' Wall segment builder, with ObjectType 5; the segment's Tag ties the event to its object.
        ''' </summary>
        Public Function AddTimeEventWallSegment(ByRef SP As MOD_WallPerimeters.WallSegment, ByRef MyN As Integer,
                                             ByRef MyDate As Date, ByRef IsActiveB As Boolean, ByRef IsEnabledB As Boolean,
                                             ByRef MyDescription As String, ByRef MyEventType As Integer) As ConstructionTimeEvent

            Dim NewEventType As New ConstructionTimeEvent
            Dim NewState As New ConstructionEventState

            NewState.IsActive = IsActiveB
            NewState.IsEnabled = IsEnabledB

            'State SNAPSHOT
            NewEventType.State = NewState

            NewEventType.ObjectType = 5
            NewEventType.ObjectReference = SP.Tag
            NewEventType.Description = MyDescription
            NewEventType.TimeStamp = MyDate
            NewEventType.EventType = MyEventType
            NewEventType.Phase = MyN

            Return NewEventType

        End Function


        ''' <summary>
        ''' Wall perimeter builder, with ObjectType 0.
        ''' </summary>
        Public Function AddTimeEventWallPerimeter(ByRef SP As MOD_WallPerimeters.WallPerimeter, ByRef MyN As Integer,
                                          ByRef MyDate As Date, ByRef IsActiveB As Boolean, ByRef IsEnabledB As Boolean,
                                          ByRef MyDescription As String, ByRef MyEventType As Integer) As ConstructionTimeEvent

            Dim NewEventType As New ConstructionTimeEvent
            Dim NewState As New ConstructionEventState

            NewState.IsActive = IsActiveB
            NewState.IsEnabled = IsEnabledB

            'State SNAPSHOT
            NewEventType.State = NewState

            NewEventType.ObjectType = 0
            NewEventType.ObjectReference = SP.Tag
            NewEventType.Description = MyDescription
            NewEventType.TimeStamp = MyDate
            NewEventType.EventType = MyEventType
            NewEventType.Phase = MyN

            Return NewEventType

        End Function

        ''' <summary>
        ''' Wall item builder, with ObjectType 6.
        ''' </summary>
        Public Function AddTimeEventWallItem(ByRef SP As DeepExLink.WallItemDx, ByRef MyN As Integer,
                                          ByRef MyDate As Date, ByRef IsActiveB As Boolean, ByRef IsEnabledB As Boolean,
                                          ByRef MyDescription As String, ByRef MyEventType As Integer) As ConstructionTimeEvent

            Dim NewEventType As New ConstructionTimeEvent
            Dim NewState As New ConstructionEventState

            NewState.IsActive = IsActiveB
            NewState.IsEnabled = IsEnabledB

            'State SNAPSHOT
            NewEventType.State = NewState

            NewEventType.ObjectType = 6
            NewEventType.ObjectReference = SP.Tag
            NewEventType.Description = MyDescription
            NewEventType.TimeStamp = MyDate
            NewEventType.EventType = MyEventType
            NewEventType.Phase = MyN

            Return NewEventType

        End Function

        ''' <summary>
        ''' Returns the event with the latest TimeStamp among the events
        ''' ConstructionEvents.GetEventsByObject finds for TagToMatch in the date range, or Nothing
        ''' if there are none.
        ''' </summary>
        Public Function ReturnLatestTimeEventForTagObject(ByRef TagToMatch As String, ByRef MyStartDate As Date, ByRef MyEndDate As Date) As ConstructionTimeEvent

            Dim MyE As List(Of ConstructionTimeEvent) = ConstructionEvents.GetEventsByObject(MyStartDate, MyEndDate, TagToMatch)

            If MyE Is Nothing Then Return Nothing
            If MyE.Count = 0 Then Return Nothing

            Dim maxF As Integer = MyE.Count - 1

            ' The scan starts with the last event as the best so far, and the loop checks only the
            ' earlier ones.
            Dim FinalIndex As Integer = maxF

            For i As Integer = 0 To maxF - 1
                ' The strict comparison keeps the current best on ties. For timestamps 9, 3 and 7
                ' the best starts at index 2 (7), moves to index 0 (9), and index 0 is returned.
                ' For timestamps 5, 7 and 7 the last event is kept.
                If MyE(i).TimeStamp.ToOADate > MyE(FinalIndex).TimeStamp.ToOADate Then FinalIndex = i
            Next

            Return MyE(FinalIndex)


        End Function

        ''' <summary>
        ''' Collects every stored event whose ObjectType equals the given code, in stored order.
        ''' With no match the list is empty, never Nothing.
        ''' </summary>
        Public Function ReturnListForObjectTypes(ByRef ObjTypeToMatch As Integer) As List(Of ConstructionTimeEvent)

            Dim myList As New List(Of ConstructionTimeEvent)

            For Each i As ConstructionTimeEvent In ConstructionEvents.TimeEvents
                If i.ObjectType = ObjTypeToMatch Then
                    myList.Add(i)
                End If
            Next

            Return myList

        End Function

        ''' <summary>
        ''' Linear search for the first perimeter whose Tag equals TagToMatch. The Object comparison
        ''' is resolved at run time, and Nothing is returned when there is no match or no perimeter
        ''' list.
        ''' </summary>
        Public Function ReturnWallPerimeterByTag(ByRef TagToMatch As Object) As MOD_WallPerimeters.WallPerimeter

            If WallPerimeters Is Nothing Then Return Nothing

            For Each i As MOD_WallPerimeters.WallPerimeter In WallPerimeters
                If TagToMatch = i.Tag Then Return i
            Next

            Return Nothing
        End Function

        ''' <summary>
        ''' Same first-match search, comparing names instead of tags; duplicate names resolve to the
        ''' earliest perimeter in the list.
        ''' </summary>
        Public Function ReturnWallPerimeterByName(ByRef NameToMatch As Object) As MOD_WallPerimeters.WallPerimeter

            If WallPerimeters Is Nothing Then Return Nothing

            For Each i As MOD_WallPerimeters.WallPerimeter In WallPerimeters
                If NameToMatch = i.Name Then Return i
            Next

            Return Nothing
        End Function

#End Region

    End Class

End Module
