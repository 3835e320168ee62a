' Runs threshold checks for one design section and its walls and stages, and collects the warnings
' that trigger into the list W. Most checks read one value: an exposed height, a friction value, a
' pressure multiplier, a water level difference or a mesh count. The template at a fixed slot of
' STW then decides through CompareToValue whether that value triggers. If it does,
' AddFromStandardWarning is called on that template with W, DS_Index, a wall index, a stage range,
' label text and the value. Some checks add their template with no comparison when a setting alone
' calls for it. Wall 0 is read from Staging(0) and the second wall from Staging(1), and some
' checks are skipped while a support attached to that wall is active.
Partial Module MOD_Warnings
    ''' <summary>
    ''' For each stage from 0 through GetNumberOfStages inclusive, measures how far the highest of
    ''' three levels lies above the lowest and reports that height against slot 25. The three levels
    ''' are the last point of the left surface, the first point of the right surface and the wall
    ''' top. The second wall is also checked when UseRightWall is set. A wall is skipped for a stage
    ''' when any support starting or ending on it is active in that stage.
    ''' </summary>
    Public Sub Warnings_Cantilever(ByRef DS As DesignSection, ByRef W As List(Of Warning), ByRef STW() As Warning, ByRef DS_Index As Integer)
        Dim I As Integer
        Dim J As Integer
        Dim UJ As Integer
        Dim K As Integer
        Dim UK As Integer
        ' L is the last support index, and -1 when there are no supports, which is what the L >= 0
        ' guards below test.
        Dim L As Integer = DS.Supports.Count - 1
        ' Any exception ends all remaining stages silently, and warnings already handed to W
        ' before the failure stay there.
        Try
            For I = 0 To DS.GetNumberOfStages

                ' K is the last index of the first staging's left surface; the same K indexes the
                ' Staging(1) left surface further down, so that array needs at least K + 1 points.
                K = DS.Staging(0).S(I).SurfaceL.GetUpperBound(0)
                Dim ZL As Double = System.Math.Max(DS.Staging(0).S(I).SurfaceL(K).Y, DS.Staging(0).S(I).SurfaceR(0).Y)
                ZL = System.Math.Max(ZL, DS.Staging(0).MyWall.Top)
                Dim ZR As Double = System.Math.Min(DS.Staging(0).S(I).SurfaceL(K).Y, DS.Staging(0).S(I).SurfaceR(0).Y)
                ZR = System.Math.Min(ZR, DS.Staging(0).MyWall.Top)
                ' Example: left surface end at 10, right surface start at 4 and wall top at 12
                ' give ZL = 12 and ZR = 4, so Htry = 8.
                Dim Htry As Double = ZL - ZR
                Htry = Math.Max(Htry, 0.0)
                Dim IsTemp As Boolean = False
                If L >= 0 Then
                    For J = 0 To L
                        ' A support counts for this wall if either its start or its end lies on
                        ' wall 0; one active support is enough to jump past the first-wall check.
                        If DS.Supports(J).WallIndex = 0 Or DS.Supports(J).WallIndexEnd = 0 Then
                            If DS.Supports(J).IsActive(I) = True Then
                                IsTemp = True : GoTo SkipWallCheck0a
                            End If
                        End If
                    Next
                    IsTemp = False
                Else
                    IsTemp = False
                End If

                Dim CurrentValue As Double = Htry
                J = 25
                IsTemp = STW(J).CompareToValue(STW(J), CurrentValue)
                If IsTemp = True Then
                    Call STW(J).AddFromStandardWarning(W, STW(J), DS_Index, 0, I, I, "", CurrentValue, " (1st wall)")
                End If
' The label sits before the right-wall block, so skipping the first wall still lets the second
' wall be checked in the same stage.
SkipWallCheck0a:
                ' Repeats the same height measurement on Staging(1), with supports on wall index 1
                ' deciding the skip.
                If DS.UseRightWall = True Then
                    ZL = System.Math.Max(DS.Staging(1).S(I).SurfaceL(K).Y, DS.Staging(1).S(I).SurfaceR(0).Y)
                    ZL = System.Math.Max(ZL, DS.Staging(1).MyWall.Top)
                    ZR = System.Math.Min(DS.Staging(1).S(I).SurfaceL(K).Y, DS.Staging(1).S(I).SurfaceR(0).Y)
                    ZR = System.Math.Min(ZR, DS.Staging(1).MyWall.Top)
                    Htry = ZL - ZR
                    Htry = Math.Max(Htry, 0.0)
                    IsTemp = False
                    If L >= 0 Then
                        For J = 0 To L
                            If DS.Supports(J).WallIndex = 1 Or DS.Supports(J).WallIndexEnd = 1 Then
                                If DS.Supports(J).IsActive(I) = True Then
                                    IsTemp = True : GoTo SkipWallCheck1a
                                End If
                            End If
                        Next
                        IsTemp = False
                    Else
                        IsTemp = False
                    End If
                    CurrentValue = Htry
                    J = 25
                    IsTemp = STW(I).CompareToValue(STW(J), CurrentValue)
                    If IsTemp = True Then
                        ' Wall index 1 and the right-wall label and suffix tie this entry to the
                        ' second wall.
                        Call STW(J).AddFromStandardWarning(W, STW(J), DS_Index, 1, I, I, " (Right Wall)", CurrentValue, " (2nd wall)")
                    End If
                End If

' Reached both after the right-wall check and when an active support on wall 1 skips it; the loop
' then moves on to the next stage.
SkipWallCheck1a:
            Next
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Reports each wall's design friction setting, then repeats that warning for every stage that
    ''' uses wall friction. DFrictionType picks the value: 0 reports nothing, 1 checks DFRP against
    ''' slot 17 and 2 checks DFR against slot 18. A value of exactly 0.0 skips the check.
    ''' </summary>
    Public Sub Warnings_WallFriction(ByRef DS As DesignSection, ByRef W As List(Of Warning), ByRef STW() As Warning, ByRef DS_Index As Integer)
        Dim J As Integer
        Dim TestIndex As Integer
        Dim TestExists As Boolean
        ' AddFRP0 and AddFRP1 record whether the wall-level warning fired for each wall; the
        ' per-stage loops rely on them and on the TestIndex and CurrentValue set in the same
        ' branch.
        Dim AddFRP0 As Boolean = False
        Dim AddFRP1 As Boolean = False
        Dim CurrentValue As Double
        'Left Wall Warnings
        Select Case DS.Staging(0).MyWall.DFrictionType
            Case 0
            Case 1
                If DS.Staging(0).MyWall.DFRP = 0.0 Then Exit Select
                CurrentValue = DS.Staging(0).MyWall.DFRP
                J = 17
                TestExists = STW(J).CompareToValue(STW(J), CurrentValue)
                If TestExists = True Then
                    TestIndex = J
                    ' This wall-level entry passes -1 and 0 as its stage pair, unlike the
                    ' per-stage entries below, which pass the stage J twice.
                    Call STW(J).AddFromStandardWarning(W, STW(J), DS_Index, 0, -1, 0, " (1st Wall)", CurrentValue, " (1st Wall)")
                    AddFRP0 = True
                End If
            Case 2
                If DS.Staging(0).MyWall.DFR = 0.0 Then Exit Select
                CurrentValue = DS.Staging(0).MyWall.DFR
                J = 18
                TestExists = STW(J).CompareToValue(STW(J), CurrentValue)
                If TestExists = True Then
                    TestIndex = 18
                    Call STW(J).AddFromStandardWarning(W, STW(J), DS_Index, 0, -1, 0, " (Left Wall)", CurrentValue, " (1st Wall)")
                    AddFRP0 = True
                End If
        End Select
        ' Per-stage entries are only added when the wall-level warning fired, and they reuse its
        ' slot and value, so with type 0 or a zero friction value no stage gets one.
        For J = 0 To DS.GetNumberOfStages
            If DS.Staging(0).S(J).UseWallFRP = True And AddFRP0 = True Then
                Call STW(TestIndex).AddFromStandardWarning(W, STW(TestIndex), DS_Index, 0, J, J, " (Passive Wall Friction Left Wall)", CurrentValue, " (1st Wall)")
            End If
        Next
        'Right Wall Warnings
        If DS.UseRightWall = True Then
            Select Case DS.MyWall(1).DFrictionType
                Case 0
                Case 1
                    If DS.Staging(1).MyWall.DFRP = 0.0 Then Exit Select
                    CurrentValue = DS.Staging(1).MyWall.DFRP
                    J = 17
                    TestExists = STW(J).CompareToValue(STW(J), CurrentValue)
                    If TestExists = True Then
                        Call STW(J).AddFromStandardWarning(W, STW(J), DS_Index, 1, -1, 1, " (Right Wall)", CurrentValue, " (Right Wall)")
                        AddFRP1 = True
                        TestIndex = J
                    End If
                Case 2
                    If DS.Staging(1).MyWall.DFR = 0.0 Then Exit Select
                    CurrentValue = DS.Staging(1).MyWall.DFR
                    J = 18
                    TestExists = STW(J).CompareToValue(STW(J), CurrentValue)
                    If TestExists = True Then
                        TestIndex = 18
                        Call STW(J).AddFromStandardWarning(W, STW(J), DS_Index, 1, -1, 1, " (Right Wall)", CurrentValue, " (Right Wall)")
                        AddFRP1 = True
                    End If
            End Select
            ' TestIndex and CurrentValue may still hold left-wall values on entry. Entries are
            ' only added when AddFRP1 is set, and that happens only in a branch that also set both
            ' for the right wall.
            For J = 0 To DS.GetNumberOfStages
                If DS.Staging(1).S(J).UseWallFRP = True And AddFRP1 = True Then
                    Call STW(TestIndex).AddFromStandardWarning(W, STW(TestIndex), DS_Index, 1, J, J, " (Passive Wall Friction Right Wall)", CurrentValue, " (Right Wall)")
                End If
            Next
        End If

    End Sub
    ''' <summary>
    ''' Checks the classical pressure settings of stage MyN for the driving and resisting sides
    ''' against slots 53 to 64. Drive_PressureMethod and Resist_PressureMethod choose which slots
    ''' apply.
    ''' </summary>
    Public Sub Warnings_ClassicalAssumptions(ByRef MyN As Integer,
                                             ByRef ST As Stage,
                                             ByRef W As List(Of Warning),
                                             ByRef STW() As Warning,
                                             ByRef DS_Index As Integer,
                                             ByRef Windex As Integer,
                                             ByRef DS As DesignSection)
        'Drive Pressure Warnings
        Dim J As Integer
        Dim TestExists As Boolean
        ' CurrentValue and NewValue are Object so the same call can carry either a number read
        ' from the stage or a text such as "Ko" or "Ka".
        Dim CurrentValue As Object
        Dim NewValue As Object
        Dim ID As String
        ' The label follows nWINDEX: 0 is left, 1 is right and negative is both; for any other
        ' value ID stays Nothing.
        If nWINDEX = 0 Then
            ID = " (left wall)"
        ElseIf nWINDEX = 1 Then
            ID = " (right wall)"
        ElseIf nWINDEX < 0 Then
            ID = " (both walls)"
        End If
        Dim I As Integer
        Dim K As Integer
        ' Method 3 runs five independent comparisons: the multiplier against slots 53 and 54,
        ' Drive_Ka_Htri against 55, and Drive_Ka_HtriBot against 56 and 59.
        If ST.Drive_PressureMethod = 3 Then
            J = 53
            CurrentValue = ST.Drive_Ka_Mult
            TestExists = STW(J).CompareToValue(STW(J), CurrentValue)
            NewValue = CurrentValue
            If TestExists = True Then
                Call STW(J).AddFromStandardWarning(W, STW(J), DS_Index, Windex, MyN, MyN, ID, NewValue, ID)
            End If

            J = 54
            CurrentValue = ST.Drive_Ka_Mult
            TestExists = STW(J).CompareToValue(STW(J), CurrentValue)
            NewValue = CurrentValue
            If TestExists = True Then
                Call STW(J).AddFromStandardWarning(W, STW(J), DS_Index, Windex, MyN, MyN, ID, NewValue, ID)
            End If

            J = 55
            CurrentValue = ST.Drive_Ka_Htri
            TestExists = STW(J).CompareToValue(STW(J), CurrentValue)
            NewValue = CurrentValue
            If TestExists = True Then
                Call STW(J).AddFromStandardWarning(W, STW(J), DS_Index, Windex, MyN, MyN, ID, NewValue, ID)
            End If

            J = 56
            CurrentValue = ST.Drive_Ka_HtriBot
            TestExists = STW(J).CompareToValue(STW(J), CurrentValue)
            NewValue = CurrentValue
            If TestExists = True Then
                Call STW(J).AddFromStandardWarning(W, STW(J), DS_Index, Windex, MyN, MyN, ID, NewValue, ID)
            End If

            J = 59
            CurrentValue = ST.Drive_Ka_HtriBot
            TestExists = STW(J).CompareToValue(STW(J), CurrentValue)
            NewValue = CurrentValue
            If TestExists = True Then
                Call STW(J).AddFromStandardWarning(W, STW(J), DS_Index, Windex, MyN, MyN, ID, NewValue, ID)
            End If
        ElseIf ST.Drive_PressureMethod = 6 Then
            ' Method 6 compares the multiplier against slots 57 and 58, and adds slot 59 with
            ' value 0, without any comparison, when Use50PerCentLimitStiffProfiles is off.
            J = 57
            CurrentValue = ST.Drive_Ka_Mult
            TestExists = STW(J).CompareToValue(STW(J), CurrentValue)
            NewValue = CurrentValue
            If TestExists = True Then
                Call STW(J).AddFromStandardWarning(W, STW(J), DS_Index, Windex, MyN, MyN, ID, NewValue, ID)
            End If

            J = 58
            CurrentValue = ST.Drive_Ka_Mult
            TestExists = STW(J).CompareToValue(STW(J), CurrentValue)
            NewValue = CurrentValue
            If TestExists = True Then
                Call STW(J).AddFromStandardWarning(W, STW(J), DS_Index, Windex, MyN, MyN, ID, NewValue, ID)
            End If

            If ST.Use50PerCentLimitStiffProfiles = False Then
                NewValue = 0
                J = 59
                Call STW(J).AddFromStandardWarning(W, STW(J), DS_Index, Windex, MyN, MyN, ID, NewValue, ID)
            End If

        ElseIf ST.Drive_PressureMethod = 1 Then
            ' Method 1 always adds slot 61, with the text "Ko" in place of a number; method 4 adds
            ' nothing here.
            J = 61
            NewValue = "Ko"
            Call STW(J).AddFromStandardWarning(W, STW(J), DS_Index, Windex, MyN, MyN, ID, NewValue, ID)

        ElseIf ST.Drive_PressureMethod = 4 Then
        Else
            ' For any other method, the supports are counted; if reading Supports throws, for
            ' example when it is Nothing, K becomes -1 and the stage is treated as having no
            ' supports.
            Try
                K = DS.Supports.Count - 1
            Catch ex As Exception
                K = -1
            End Try
            If K >= 0 Then
                For I = 0 To K
                    ' Only supports starting or ending on wall 0 are considered, whatever Windex
                    ' is; an active one jumps straight to the below-grade check, so slot 60 is not
                    ' added.
                    If DS.Supports(I).WallIndex = 0 Or DS.Supports(I).WallIndexEnd = 0 Then
                        If DS.Supports(I).IsActive(MyN) = True Then
                            TestExists = True : GoTo SkipWallCheck
                        End If
                    End If
                Next
                TestExists = False
            Else
                TestExists = False
            End If

            ' Example: two supports that both lie on wall 1 leave TestExists False, so slot 60 is
            ' added with "Ka".
            If TestExists = False Then
                J = 60
                NewValue = "Ka"
                Call STW(J).AddFromStandardWarning(W, STW(J), DS_Index, Windex, MyN, MyN, ID, NewValue, ID)
            Else

            End If
        End If

' Every drive-method branch ends here, so the below-grade and resisting checks run whatever the
' drive method is.
SkipWallCheck:
        ' A below-grade setting of 0 adds slot 62 without comparison, with a fixed text as its
        ' value.
        If ST.DriveType_PressuresBelowGrade = 0 Then
            J = 62 : NewValue = "Potentially Unsafe"
            Call STW(J).AddFromStandardWarning(W, STW(J), DS_Index, Windex, MyN, MyN, ID, NewValue, ID)
        End If

        ' Resisting side: method 2 compares Resist_Ko_M against slot 63, method 3 compares
        ' Resist_KpDIV against slot 64, and other methods add nothing.
        If ST.Resist_PressureMethod = 2 Then
            J = 63
            CurrentValue = ST.Resist_Ko_M
            TestExists = STW(J).CompareToValue(STW(J), CurrentValue)
            NewValue = CurrentValue
            If TestExists = True Then
                Call STW(J).AddFromStandardWarning(W, STW(J), DS_Index, Windex, MyN, MyN, ID, NewValue, ID)
            End If
        ElseIf ST.Resist_PressureMethod = 3 Then
            J = 64
            CurrentValue = ST.Resist_KpDIV
            TestExists = STW(J).CompareToValue(STW(J), CurrentValue)
            NewValue = CurrentValue
            If TestExists = True Then
                Call STW(J).AddFromStandardWarning(W, STW(J), DS_Index, Windex, MyN, MyN, ID, NewValue, ID)
            End If
        Else

        End If
    End Sub
    Public Sub Warnings_WaterChecks(ByRef MyN As Integer, _
                                    ByRef ST As List(Of Stage), _
                                    ByRef W As List(Of Warning), _
                                    ByRef STW() As Warning, _
                                    ByRef DS_Index As Integer, _
                                    ByRef Windex As Integer)

        'Water Warnings
        Dim J As Integer
        Dim TestExists As Boolean
        Dim DIFF As Double
        Dim CurrentValue As Double
        Dim ID As String
        ' Only Water.Mode 1 is checked, and ID is set only inside this branch, which is also the
        ' only path that can add a warning.
        If ST(MyN).Water.Mode = 1 Then
            If nWINDEX = 0 Then
                ID = " (left wall)"
            ElseIf nWINDEX = 1 Then
                ID = " (right wall)"
            ElseIf nWINDEX < 0 Then
                ID = " (both walls)"
            End If

            ' Example: Z = -2 and Zexc = -5 give a value of 3, and swapping them gives the same
            ' result because of Math.Abs.
            DIFF = Math.Abs(ST(MyN).Water.Z - ST(MyN).Water.Zexc)
            J = 65
            CurrentValue = DIFF
            TestExists = STW(J).CompareToValue(STW(J), CurrentValue)
            If TestExists = True Then
                Call STW(J).AddFromStandardWarning(W, STW(J), DS_Index, Windex, MyN, MyN, ID, CurrentValue, ID)
            End If

        End If

    End Sub
    'Mesh Warnings
    Public Sub Warnings_MeshDensity_Nodes(ByRef DS As DesignSection,
                                          ByRef W As List(Of Warning),
                                          ByRef STW() As Warning,
                                          ByRef DS_Index As Integer)
        ' Checks mesh counts for walls 0 through GetNumberOfWalls inclusive. With UseConventional,
        ' each wall's Nd is compared against slots 69 and 70. With UseSprings, the wall length
        ' divided by PARATIE_Mesh and rounded is compared against slots 71 and 72. Both blocks run
        ' when both flags are set.
        Dim J As Integer
        Dim TestExists As Boolean
        Dim CurrentWarning As Double
        Dim K As Integer
        Dim J0 As Integer
        Dim K0 As Integer
        Dim L As Integer
        Dim ID0 As String
        Dim ID1 As String
        ' CV carries the value to AddFromStandardWarning as text, and assigning it back to
        ' CurrentWarning converts it to Double again.
        Dim CV As String
        If DS.UseConventional = True Then
            'Node Checks for Conventional
            J0 = DS.GetNumberOfWalls
            For K0 = 0 To J0

                CurrentWarning = DS.Staging(K0).MyWall.Nd
                ' Slots 69 and 70 are both tested on the same node count, and each can add its own
                ' entry for the wall.
                J = 69
                TestExists = STW(J).CompareToValue(STW(J), CurrentWarning)
                If TestExists = True Then
                    ' L = -1 is passed as the start of the stage range, with the wall index K0 as
                    ' the end.
                    L = -1
                    ID0 = " (Wall " & K0 & ")"
                    CV = CurrentWarning
                    ID1 = " (Wall " & K0 & ")"
                    Call STW(J).AddFromStandardWarning(W, STW(J), DS_Index, K0, L, K0, ID0, CV, ID1)
                    CurrentWarning = CV
                End If

                ' Nd is read again so the second comparison starts from the wall's own value
                ' rather than the one left after the string round trip.
                CurrentWarning = DS.Staging(K0).MyWall.Nd
                J = 70
                TestExists = STW(J).CompareToValue(STW(J), CurrentWarning)
                If TestExists = True Then
                    L = -1
                    ID1 = " (Wall " & K0 & ")"
                    CV = CurrentWarning
                    ID0 = " (Wall " & K0 & ")"
                    Call STW(J).AddFromStandardWarning(W, STW(J), DS_Index, K0, L, K0, ID1, CV, ID0)
                    CurrentWarning = CV
                End If
            Next
        End If

        If DS.UseSprings = True Then
            For K0 = 0 To DS.GetNumberOfWalls
                ' Example: a wall length of 12 with PARATIE_Mesh 0.5 gives 24 to compare.
                CurrentWarning = Math.Round(DS.Staging(K0).MyWall.L / DS.PARATIE_Mesh, 0)
                J = 71
                TestExists = STW(J).CompareToValue(STW(J), CurrentWarning)
                If TestExists = True Then
                    L = -1
                    ID0 = " (Wall " & K0 & ")"
                    CV = CurrentWarning
                    ID1 = " (Wall " & K0 & ")"
                    Call STW(J).AddFromStandardWarning(W, STW(J), DS_Index, K0, L, K0, ID0, CV, ID1)
                    CurrentWarning = CV
                End If

                ' Unlike the conventional block, slot 72 reuses CurrentWarning as the slot 71
                ' block left it: either the rounded ratio or its round trip through CV.
                J = 72
                TestExists = STW(J).CompareToValue(STW(J), CurrentWarning)
                If TestExists = True Then
                    L = -1
                    ID1 = " (Wall " & K0 & ")"
                    CV = CurrentWarning
                    ID0 = " (Wall " & K0 & ")"
                    Call STW(J).AddFromStandardWarning(W, STW(J), DS_Index, K0, L, K0, ID1, CV, ID0)
                    CurrentWarning = CV
                End If
            Next
        End If
    End Sub


End Module
