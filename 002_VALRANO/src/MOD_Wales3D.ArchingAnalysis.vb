' Computes factors (1 by default) that scale the pressure on each waler point for soil arching
' near the segment ends or around midspan. It also supplies the waler's weight, axial stiffness,
' activity by stage, lookup by tag, elevation moves and section optimization, plus the result
' structures and a hydraulic wale component that writes and reads XML. The arching factors come
' from the height between two surfaces at the segment's start and end vertices, applied to points
' located by their plan distance along the segment. Section optimization depends on
' PerformCapacityChecks filling MyWaler's stress-check maxima for whichever section WL_Index
' holds, so the index is set and the checks reset before each run.
Imports System.Xml
Partial Module MOD_Wales3D

    Partial Public Class WaleSegment


        ''' <summary>
        '''    Performs The Arching Analysis assuming that the mobilized pressure (pa) is indexed
        ''' at the percentage of the crest of the active (or passive) pressure envelope
        ''' </summary>
        ''' <returns>array of factors for each waler point respect to Pa</returns>
        ''' <remarks></remarks>
        Public Function ArchingAnalysisWithSurfaces3D(ByRef MyN1 As Integer, _
                                         ByRef SUR As Surface3D, _
                                         ByRef SURexc As Surface3D, _
                                         ByRef WS As WallSegment, _
                                         ByRef NN() As NODE, _
                                         ByRef NV() As NODE_VAR) As Double()


            ' Plan length of the wall segment; every position below is measured on a 0..WaleLength
            ' axis, and modes 1 and 2 also divide by it, so it has to be positive.
            Dim WaleLength As Double = WS.ReturnSegmentPlanLength(NN, NV)


            ' N is taken from MyWaler.x, but MyWaler.l is read at the same indices, so l must have
            ' at least as many entries as x.
            Dim N As Integer = MyWaler.x.GetUpperBound(0)
            Dim ArchingFactor(N) As Double

            Dim fullError As Double
            Dim FullSur As Double
            Dim FullExc As Double

            Dim arcStart As Double
            Dim arcEnd As Double

            Dim nS As NODE
            Dim nE As NODE

            Dim DX As Double

            ' Every point starts at factor 1; an ArchMode outside 1 to 4, or an end not flagged
            ' for arching, leaves the points it would cover at 1.
            For i As Integer = 0 To N : ArchingFactor(i) = 1 : Next

            ' An end that is not considered keeps an arch length of 0, so it adds nothing to the
            ' overlap test and its loop is skipped.
            arcStart = 0
            arcEnd = 0

            nS = WS.GetStartVertexDX(NN, NV)
            nE = WS.GetEndVertexDX(NN, NV)

            ' DX is the plan distance from the start vertex to the first waler point; adding it to
            ' l(i) turns each point's position into a distance from the start vertex, which is
            ' what the arch windows are measured against.
            DX = ((MyWaler.x(0) - nS.X) ^ 2 + (MyWaler.y(0) - nS.Y) ^ 2) ^ 0.5

            ' Modes 1 and 2 derive the arch length from the retained height alone, while modes 3
            ' and 4 use the ratio ArchUser_aByH. Modes 1 and 3 reduce pressure near the corners,
            ' and modes 2 and 4 reduce it around the midpoint.
            Select Case WS.ArchMode
                Case 1
                    If WS.ConsiderArchOnStart Then
                        ' The height H is the absolute gap between the two surfaces at the start
                        ' vertex, both read with MyN1; the end vertex reuses fullError below.
                        FullSur = SUR.GetElevationAtXY(nS.X, nS.Y, MyN1)
                        FullExc = SURexc.GetElevationAtXY(nS.X, nS.Y, MyN1)
                        fullError = Math.Abs(FullSur - FullExc)
                        ' Arch length a = max((0.35 - 0.06·H/L)·H, 0). Example: H = 6 and L = 20
                        ' give (0.35 - 0.018)·6 = 1.992; the max keeps a at 0 once H/L exceeds
                        ' about 5.83.
                        arcStart = Math.Max((0.35# - 0.06# * fullError / WaleLength) * fullError, 0)
                    End If
                    If WS.ConsiderArchOnEnd Then
                        FullSur = SUR.GetElevationAtXY(nE.X, nE.Y, MyN1)
                        FullExc = SURexc.GetElevationAtXY(nE.X, nE.Y, MyN1)
                        fullError = Math.Abs(FullSur - FullExc)
                        arcEnd = Math.Max((0.35# - 0.06# * fullError / WaleLength) * fullError, 0)
                    End If
                    ' When both arches fit on the segment they are applied as full linear ramps;
                    ' otherwise each ramp is cut at the midpoint.
                    If (arcStart + arcEnd) <= WaleLength Then
                        If WS.ConsiderArchOnStart And arcStart > 0 Then
                            For i As Integer = 0 To N
                                Dim lenUsed = DX + MyWaler.l(i)
                                ' The start ramp rises linearly from 0 at the start vertex to 1 at
                                ' arcStart. Example: arcStart = 2 and a point at 0.5 give 0.25.
                                If lenUsed <= arcStart Then
                                    ArchingFactor(i) = Math.Max(lenUsed / arcStart, 0)
                                End If
                            Next
                        End If
                        If WS.ConsiderArchOnEnd And arcEnd > 0 Then
                            For i As Integer = 0 To N
                                Dim lenUsed = DX + MyWaler.l(i)
                                ' Mirrors the start ramp, from 1 at WaleLength - arcEnd down to 0
                                ' at the end vertex. Where the windows touch (arcStart + arcEnd =
                                ' WaleLength) both formulas give 1, so the end loop overwriting
                                ' the start loop changes nothing.
                                If lenUsed >= WaleLength - arcEnd Then
                                    ArchingFactor(i) = Math.Max((WaleLength - lenUsed) / arcEnd, 0)
                                End If
                            Next
                        End If
                    Else 'we can not save the segment fro mthe oveerlap
                        If WS.ConsiderArchOnStart And arcStart > 0 Then
                            For i As Integer = 0 To N
                                ' In the overlap case the start ramp is limited to the first half:
                                ' aL is arcStart or half the length, whichever is smaller.
                                Dim aL = Math.Min(WaleLength * 0.5#, arcStart)
                                Dim aR = Math.Max(WaleLength * 0.5#, arcStart)
                                Dim lenUsed = DX + MyWaler.l(i)

                                If lenUsed < aL Then
                                    ' Shifting by arcStart - aL makes the ramp reach exactly 1 at
                                    ' aL. Example: WaleLength = 10 and arcStart = 8 give aL = 5; a
                                    ' point at 0 gets (0 + 3)/8 = 0.375, and a point at 5 would
                                    ' get 1.
                                    lenUsed = lenUsed + arcStart - aL
                                    ArchingFactor(i) = Math.Min(Math.Max(lenUsed / arcStart, 0), 1)
                                End If
                            Next
                        End If
                        If WS.ConsiderArchOnEnd And arcEnd > 0 Then
                            ' aL is the later of the midpoint and WaleLength - arcEnd, so a long
                            ' end arch is cut at midspan while a short one keeps its normal
                            ' window.
                            Dim aL = Math.Max(WaleLength * 0.5#, WaleLength - arcEnd)
                            Dim aR = Math.Min(WaleLength * 0.5#, WaleLength - arcEnd)
                            For i As Integer = 0 To N
                                Dim lenUsed = DX + MyWaler.l(i)
                                If lenUsed > aL Then
                                    ' Example: WaleLength = 10 and arcEnd = 8 give aL = 5; the end
                                    ' vertex gets (5 + 8 - 10)/8 = 0.375, matching the start side.
                                    ArchingFactor(i) = Math.Min(Math.Max((aL + arcEnd - lenUsed) / arcEnd, 0), 1)
                                End If
                            Next
                        End If
                    End If

                Case 2
                    If WS.ConsiderArchOnStart Then
                        FullSur = SUR.GetElevationAtXY(nS.X, nS.Y, MyN1)
                        FullExc = SURexc.GetElevationAtXY(nS.X, nS.Y, MyN1)
                        fullError = Math.Abs(FullSur - FullExc)
                        arcStart = Math.Max((0.35# - 0.06# * fullError / WaleLength) * fullError, 0)
                    End If
                    If WS.ConsiderArchOnEnd Then
                        FullSur = SUR.GetElevationAtXY(nE.X, nE.Y, MyN1)
                        FullExc = SURexc.GetElevationAtXY(nE.X, nE.Y, MyN1)
                        fullError = Math.Abs(FullSur - FullExc)
                        arcEnd = Math.Max((0.35# - 0.06# * fullError / WaleLength) * fullError, 0)
                    End If
                    If (arcStart + arcEnd) <= WaleLength Then
                        If WS.ConsiderArchOnStart And arcStart > 0 Then
                            For i As Integer = 0 To N
                                Dim lenUsed = DX + MyWaler.l(i)
                                ' Mode 2 starts its dip arcStart before the midpoint, with factor
                                ' (L/2 - pos)/arcStart running from 1 there to 0 at the midpoint.
                                ' Example: WaleLength = 20, arcStart = 2 and a point at 9.5 give
                                ' 0.25.
                                If lenUsed > 0.5# * WaleLength - arcStart And lenUsed <= 0.5# * WaleLength Then
                                    ArchingFactor(i) = Math.Max((WaleLength * 0.5# - lenUsed) / arcStart, 0)
                                End If
                            Next
                        End If
                        If WS.ConsiderArchOnEnd And arcEnd > 0 Then
                            For i As Integer = 0 To N
                                Dim lenUsed = DX + MyWaler.l(i)
                                ' The end arch covers the span after the midpoint, rising from 0
                                ' at L/2 to 1 at L/2 + arcEnd; at the midpoint both loops give 0.
                                If lenUsed >= 0.5# * WaleLength And lenUsed < 0.5# * WaleLength + arcEnd Then
                                    ArchingFactor(i) = Math.Max(1.0# - (WaleLength * 0.5# + arcEnd - lenUsed) / arcEnd, 0)
                                End If
                            Next
                        End If
                    Else 'we can not save the segment fro mthe oveerlap
                        If WS.ConsiderArchOnStart And arcStart > 0 Then
                            For i As Integer = 0 To N
                                Dim aL = Math.Min(WaleLength * 0.5#, arcStart)
                                ' Here the position is shifted by arcStart - aL before the window
                                ' test, and the factor taken from the shifted position is clamped
                                ' to 0..1.
                                Dim lenUsed = DX + MyWaler.l(i) + arcStart - aL

                                If lenUsed > 0.5# * WaleLength - arcStart And lenUsed <= 0.5# * WaleLength Then
                                    ArchingFactor(i) = Math.Min(Math.Max(1.0# - (lenUsed) / arcStart, 0), 1)
                                End If
                            Next
                        End If
                        If WS.ConsiderArchOnEnd And arcEnd > 0 Then
                            Dim aL = Math.Max(WaleLength * 0.5#, WaleLength - arcEnd)
                            Dim aR = Math.Min(WaleLength * 0.5#, WaleLength - arcEnd)
                            For i As Integer = 0 To N
                                Dim lenUsed = DX + MyWaler.l(i)

                                If lenUsed >= 0.5# * WaleLength And lenUsed < 0.5# * WaleLength + arcEnd Then
                                    ' Measured back from aL + arcEnd, where aL is the later of the
                                    ' midpoint and WaleLength - arcEnd, and clamped to 0..1.
                                    ArchingFactor(i) = Math.Min(Math.Max(1.0# - (aL + arcEnd - lenUsed) / arcEnd, 0), 1)
                                End If
                            Next
                        End If
                    End If

                Case 4
                    If WS.ConsiderArchOnStart Then
                        FullSur = SUR.GetElevationAtXY(nS.X, nS.Y, MyN1)
                        FullExc = SURexc.GetElevationAtXY(nS.X, nS.Y, MyN1)
                        fullError = Math.Abs(FullSur - FullExc)
                        ' Modes 3 and 4 take the arch length as H times the ratio ArchUser_aByH;
                        ' the max only matters for a negative ratio.
                        arcStart = Math.Max((fullError * WS.ArchUser_aByH), 0)
                    End If
                    If WS.ConsiderArchOnEnd Then
                        FullSur = SUR.GetElevationAtXY(nE.X, nE.Y, MyN1)
                        FullExc = SURexc.GetElevationAtXY(nE.X, nE.Y, MyN1)
                        fullError = Math.Abs(FullSur - FullExc)
                        arcEnd = Math.Max((fullError * WS.ArchUser_aByH), 0)
                    End If

                    ' P1 is the fraction of pressure kept at the midpoint, and P2 is the part the
                    ' arch removes. Example: ArchPercentAtCenter = 40 gives P1 = 0.4 and P2 = 0.6.
                    Dim P1 As Double = WS.ArchPercentAtCenter / 100#
                    Dim P2 As Double = 1 - P1

                    If (arcStart + arcEnd) <= WaleLength Then
                        If WS.ConsiderArchOnStart And arcStart > 0 Then
                            For i As Integer = 0 To N
                                Dim lenUsed = DX + MyWaler.l(i)
                                If lenUsed > 0.5# * WaleLength - arcStart And lenUsed <= 0.5# * WaleLength Then
                                    ' Falls from 1 at L/2 - arcStart to P1 at the midpoint.
                                    ' Example: WaleLength = 20, arcStart = 4, P2 = 0.6 and a point
                                    ' at 8 give 1 - 0.6·2/4 = 0.7.
                                    ArchingFactor(i) = Math.Min(Math.Max(1.0# - P2 * (lenUsed - (0.5# * WaleLength - arcStart)) / arcStart, 0), 1)

                                End If
                            Next
                        End If
                        If WS.ConsiderArchOnEnd And arcEnd > 0 Then
                            For i As Integer = 0 To N
                                Dim lenUsed = DX + MyWaler.l(i)
                                If lenUsed >= 0.5# * WaleLength And lenUsed < 0.5# * WaleLength + arcEnd Then
                                    ' Rises from P1 at the midpoint toward 1 at L/2 + arcEnd, so
                                    ' both loops give P1 at L/2.
                                    ArchingFactor(i) = Math.Max(P1 + P2 * (lenUsed - (0.5# * WaleLength)) / arcEnd, 0)
                                End If
                            Next
                        End If
                    Else 'we can not save the segment fro mthe oveerlap
                        ' The start side uses the same window and formula as when the arches fit.
                        If WS.ConsiderArchOnStart And arcStart > 0 Then
                            For i As Integer = 0 To N
                                Dim aL = Math.Min(WaleLength * 0.5#, arcStart)
                                Dim lenUsed = DX + MyWaler.l(i)

                                If lenUsed > 0.5# * WaleLength - arcStart And lenUsed <= 0.5# * WaleLength Then
                                    ArchingFactor(i) = Math.Min(Math.Max(1.0# - P2 * (lenUsed - (0.5# * WaleLength - arcStart)) / arcStart, 0), 1)

                                End If
                            Next
                        End If
                        If WS.ConsiderArchOnEnd And arcEnd > 0 Then
                            Dim aL = Math.Max(WaleLength * 0.5#, WaleLength - arcEnd)
                            ' aR is where the ramp returns to 1. For arcEnd up to half the length
                            ' it is L/2 + arcEnd, matching the non-overlap ramp; for a longer arch
                            ' it is WaleLength, so the ramp reaches 1 only at the end vertex.
                            Dim aR = Math.Min(WaleLength, WaleLength * 0.5# + arcEnd)
                            For i As Integer = 0 To N
                                Dim lenUsed = DX + MyWaler.l(i)

                                If lenUsed >= 0.5# * WaleLength And lenUsed < 0.5# * WaleLength + arcEnd Then
                                    ArchingFactor(i) = Math.Min(Math.Max(1.0# - P2 * (aR - lenUsed) / arcEnd, 0), 1)
                                End If
                            Next
                        End If
                    End If

                Case 3
                    If WS.ConsiderArchOnStart Then
                        FullSur = SUR.GetElevationAtXY(nS.X, nS.Y, MyN1)
                        FullExc = SURexc.GetElevationAtXY(nS.X, nS.Y, MyN1)
                        fullError = Math.Abs(FullSur - FullExc)
                        arcStart = Math.Max((fullError * WS.ArchUser_aByH), 0)
                    End If
                    If WS.ConsiderArchOnEnd Then
                        FullSur = SUR.GetElevationAtXY(nE.X, nE.Y, MyN1)
                        FullExc = SURexc.GetElevationAtXY(nE.X, nE.Y, MyN1)
                        fullError = Math.Abs(FullSur - FullExc)
                        arcEnd = Math.Max((fullError * WS.ArchUser_aByH), 0)
                    End If

                    ' Mode 3 keeps P1 = ArchPercentAtCorner/100 at the corner, so the ramps run
                    ' from P1 to 1 instead of from 0.
                    Dim P1 As Double = WS.ArchPercentAtCorner / 100#
                    Dim P2 As Double = 1 - P1

                    If (arcStart + arcEnd) <= WaleLength Then
                        If WS.ConsiderArchOnStart And arcStart > 0 Then
                            For i As Integer = 0 To N
                                Dim lenUsed = DX + MyWaler.l(i)
                                If lenUsed <= arcStart Then
                                    ' Example: P1 = 0.3, arcStart = 4 and a point at 2 give 0.3 +
                                    ' 0.7·0.5 = 0.65.
                                    ArchingFactor(i) = Math.Max(P1 + P2 * (lenUsed / arcStart), 0)
                                End If
                            Next
                        End If
                        If WS.ConsiderArchOnEnd And arcEnd > 0 Then
                            For i As Integer = 0 To N
                                Dim lenUsed = DX + MyWaler.l(i)
                                If lenUsed >= WaleLength - arcEnd Then
                                    ArchingFactor(i) = Math.Max(P1 + P2 * (WaleLength - lenUsed) / arcEnd, 0)
                                End If
                            Next
                        End If
                    Else 'we can not save the segment fro mthe oveerlap
                        If WS.ConsiderArchOnStart And arcStart > 0 Then
                            For i As Integer = 0 To N
                                Dim aL = Math.Min(WaleLength * 0.5#, arcStart)
                                Dim aR = Math.Max(WaleLength * 0.5#, arcStart)
                                Dim lenUsed = DX + MyWaler.l(i)

                                If lenUsed < aL Then
                                    ' Same midpoint cut as mode 1, with the ramp starting from P1
                                    ' instead of 0.
                                    lenUsed = lenUsed + arcStart - aL
                                    ArchingFactor(i) = Math.Min(Math.Max(P1 + P2 * lenUsed / arcStart, 0), 1)
                                End If
                            Next
                        End If
                        If WS.ConsiderArchOnEnd And arcEnd > 0 Then
                            Dim aL = Math.Max(WaleLength * 0.5#, WaleLength - arcEnd)
                            Dim aR = Math.Min(WaleLength * 0.5#, WaleLength - arcEnd)
                            For i As Integer = 0 To N
                                Dim lenUsed = DX + MyWaler.l(i)
                                If lenUsed > aL Then
                                    ' The 0 floor is applied to the ramp part before P1 is added,
                                    ' then the sum is capped at 1.
                                    ArchingFactor(i) = Math.Min(P1 + P2 * Math.Max((aL + arcEnd - lenUsed) / arcEnd, 0), 1)
                                End If
                            Next
                        End If
                    End If
            End Select
            ' One factor per waler point, in the order of MyWaler.x.
            Return ArchingFactor
        End Function


        ''' <summary>
        ''' calculates the total waler weight.
        ''' When WalerType Is Hydraulic Then: for this case I return the weight of the primary member only
        ''' (the secondary, transition, padding etc must be accounted elsewhere)
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function TotalWeight(ByRef NN() As NODE, _
                             ByRef NV() As NODE_VAR, _
                             ByRef WP As List(Of WallPerimeter), _
                             ByRef WLS() As WaleSection, _
                             ByRef Timber() As StructuralMaterial, _
                    ByRef HydraulicWalers As List(Of HydraulicWale), _
                    ByRef TimberWalerSections As List(Of MOD_TimberSections.TimberSection), _
                             ByRef MyI As ProjectInformation) As Double
            ' Weight is the member length from ReturnLength times a unit weight chosen by section
            ' type through WL_Index; a type with no case here, such as ConcreteBeam, leaves the
            ' unit weight at 0 and returns 0.
            Dim Lm As Double

            Lm = Me.ReturnLength(NN, NV, WP)
            Dim Wu As Double

            Select Case Me.WalerSectionType

                Case WaleSectionType.Hydraulic
                    ' WL_Index indexes the hydraulic list here, WLS for normal sections and the
                    ' timber list for timber, so its meaning depends on the section type.
                    Wu = HydraulicWalers(WL_Index).MainSection.W

                Case WaleSectionType.Normal
                    ' Type 0 takes the BM unit weight, multiplied by nBeams when UseMultipleBeams
                    ' is set; any other Type takes the SL weight.
                    If WLS(WL_Index).Type = 0 Then 'BM
                        Wu = WLS(WL_Index).BM.W
                        If WLS(WL_Index).UseMultipleBeams Then
                            Wu = Wu * WLS(WL_Index).nBeams
                        End If
                    Else '-> TS
                        Wu = WLS(WL_Index).SL.W
                    End If

                Case WaleSectionType.Timber
                    Wu = TimberWalerSections(WL_Index).GetWeight(Timber, MyI)

            End Select

            Return Wu * Lm

        End Function


        ''' <summary>
        ''' Sets only this segment's Z; no other member is updated.
        ''' </summary>
        Sub MoveElevation(ByRef NewElev As Double)
            Me.Z = NewElev
        End Sub

        ''' <summary>
        ''' moves selected waler(s) to a new Elevation
        ''' </summary>
        ''' <param name="STR"></param>
        ''' <param name="NewElev"></param>
        ''' <param name="MyN"></param>
        ''' <param name="MyCurrentLevel"></param>
        ''' <param name="P3"></param>
        ''' <remarks></remarks>
        Public Shared Sub MoveElevation(ByRef STR As List(Of WaleSegment), ByRef NewElev As Double, ByRef MyN As Integer, ByRef MyCurrentLevel As Integer, ByRef P3 As Project3D_Deep)
            ' Only segments at the lowest level found across P3's wale segments are moved, meaning
            ' those whose Z is within a 0.5 tolerance of that level as tested by
            ' VAL_IsWithinTolerance.
            Dim simplifiedLowestLevel As Double = Project3D_Deep.Return_3D_LowestLevel(MyN, P3.WaleSegments, MyCurrentLevel, P3)
            Dim n As Integer
            For i As Integer = 0 To STR.Count - 1
                ' An error on one segment is swallowed so the remaining segments are still
                ' processed.
                Try
                    n = Math.Min(MyN, STR(i).IsActive.GetUpperBound(0))
                    If Mod_Math.VAL_IsWithinTolerance(STR(i).Z, simplifiedLowestLevel, 0.5) Then STR(i).MoveElevation(NewElev)
                Catch ex As Exception
                End Try
            Next
        End Sub

        ''' <summary>
        ''' returns the value of the optimized section (from the list of MySTRS)
        ''' </summary>
        ''' <param name="MySTRS"></param>
        ''' <param name="MyIndex"></param>
        ''' <param name="DS"></param>
        ''' <param name="OptAutoSelect"></param>
        ''' <param name="P3"></param>
        ''' <param name="ratMaxToLimit"></param>
        ''' <returns></returns>
        ''' <remarks>if it returns -1, then it means that there is no optimized section. If the stress-check is less than 1 th en it is a success</remarks>
        Public Function OptimizeFromAvailableSectionList(ByRef MySTRS() As MOD_Wales.WaleSection, ByRef MyIndex As Integer, ByRef DS() As DesignSection, ByRef OptAutoSelect As Boolean, ByRef P3 As Project3D_Deep, Optional ratMaxToLimit As Double = 1) As Integer
            Dim LimitingRatio As Double = 1.0#

            Dim N As Integer = MySTRS.GetUpperBound(0)

            ' MyAREA holds each candidate's unit weight (BM.W, times nBeams for multiple beams),
            ' which is the quantity minimized.
            Dim StructRatio(N) As Double, MyAREA(N) As Double
            Dim MinArea As Double = 10 ^ 30
            Dim BestIsOk(N) As Boolean
            Dim iOptimal As Integer = -1

            ' The entry section is remembered so it can be restored when no candidate is chosen.
            Dim MyOldSelected_WL_INDEX As Integer = Me.WL_Index
            Dim MyDS_Index As Integer = P3.WallPerimeters(WP_Index).DS_Index
            ' Clamps the design-section index into DS. Example: index 5 with a DS upper bound of 2
            ' becomes 2, and -1 becomes 0.
            MyDS_Index = Math.Max(Math.Min(MyDS_Index, DS.GetUpperBound(0)), 0)

            Dim i As Integer

            For i = 0 To N
                MyAREA(i) = MySTRS(i).BM.W
                If MySTRS(i).UseMultipleBeams Then MyAREA(i) *= MySTRS(i).nBeams

                ' Each check runs with WL_Index set to candidate i, after the maxima left by the
                ' previous candidate are cleared.
                Me.WL_Index = i

                'resets all parameters that are connected with stress -checks
                Me.MyWaler.StressCheckMax = 0
                Me.MyWaler.StressCheckMaxV = 0
                Call Me.ResetWalerBeamStressChecks(Me.MyWaler.RES, Me.MyWaler.l.GetUpperBound(0))

                'perform check
                Call Me.PerformCapacityChecks(MyIndex, DS(MyDS_Index), P3)

                ' The governing ratio is the larger of the StressCheckMax and StressCheckMaxV
                ' maxima.
                StructRatio(i) = Math.Max(Me.MyWaler.StressCheckMax, Me.MyWaler.StressCheckMaxV)

                If StructRatio(i) <= ratMaxToLimit Then
                    BestIsOk(i) = True
                    ' The strict comparison keeps the first of equally light passing sections.
                    If MyAREA(i) < MinArea Then
                        iOptimal = i
                        MinArea = MyAREA(i)
                    End If
                End If
            Next


            If Not OptAutoSelect Then
                'here we have to ask the user
                Dim ii As Integer

                Dim MYIndices() As Integer
                Dim MYAREAS() As Double
                Dim MYDescriptions() As String
                Dim SortedDescriptions() As String
                Dim MIN As Double = 10 ^ 10 'Min Section
                Dim MyCounter As Integer = -1

                For ii = 0 To N
                    ' The manual list uses a fixed limit of 1 rather than ratMaxToLimit and leaves
                    ' out ratios of exactly 0.
                    If StructRatio(ii) <= 1.0# And StructRatio(ii) > 0.0# Then
                        MyCounter = MyCounter + 1
                        ReDim Preserve MYIndices(MyCounter)
                        ReDim Preserve MYAREAS(MyCounter)
                        ReDim Preserve MYDescriptions(MyCounter)
                        MYIndices(MyCounter) = ii
                        MYAREAS(MyCounter) = MyAREA(ii)
                        MYDescriptions(MyCounter) = MySTRS(ii).Name & ", Stress check= " & Math.Round(StructRatio(ii), 3)
                    End If
                Next
                If MyCounter >= 0 Then
                    ' The passing candidates are sorted through SortListRedesignList, which fills
                    ' SortedDescriptions for the selection form.
                    Call MOD_SteelBeams.SortListRedesignList(MYAREAS, MYIndices, MYDescriptions, 10, P3.GeneralInfo, SortedDescriptions, True)

                    'here I have to ask the user to replace the current selection with the original one
                    Dim CProps As String = "Select section from existing walers for 3D waler: " & Me.Name
                    Dim FRX As New FRM_OptimizeSlabsSelect(MYIndices, MYAREAS, SortedDescriptions, MyIndex, CProps)
                    ' The form's MyVAL is a position in MYIndices, mapped back to an index into
                    ' MySTRS; it replaces the automatic choice.
                    iOptimal = MYIndices(FRX.MyVAL)
                End If
            End If

            ' The checks are rerun on the chosen section so MyWaler's results describe it rather
            ' than the last candidate tried.
            If iOptimal >= 0 Then 'either was found automatically or  by the user
                'store it as /the selected section for the current waler
                Me.WL_Index = iOptimal

                'resets all parameters that are connected with stress -checks
                Me.MyWaler.StressCheckMax = 0
                Me.MyWaler.StressCheckMaxV = 0
                Call Me.ResetWalerBeamStressChecks(Me.MyWaler.RES, Me.MyWaler.l.GetUpperBound(0))

                'perform check
                Call Me.PerformCapacityChecks(MyIndex, DS(MyDS_Index), P3)
            Else 'otherwise leave the selection as it was
                ' With no chosen section WL_Index returns to its entry value, and -1 is returned.
                Me.WL_Index = MyOldSelected_WL_INDEX
            End If
            Return iOptimal

        End Function
        ''' <summary>
        ''' returns the waler using the TAG
        ''' </summary>
        ''' <param name="ST3"></param>
        ''' <param name="ValTag"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function ReturnFromTag(ByRef ST3 As List(Of WaleSegment), ByRef ValTag As String) As WaleSegment
            ' Linear search returning the first segment whose Tag equals ValTag, or Nothing when
            ' none does.
            For Each Str As WaleSegment In ST3
                If Str.Tag = ValTag Then Return Str
            Next
            Return Nothing

        End Function

        ''' <summary>
        ''' returns the index from teh waler list using teh Tag
        ''' </summary>
        ''' <param name="ST3"></param>
        ''' <param name="ValTag"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Shared Function ReturnIndexFromTag(ByRef ST3 As List(Of WaleSegment), ByRef ValTag As String) As Integer
            ' k tracks the position in ST3; the first match's index is returned, or -1 when no tag
            ' matches.
            Dim k As Integer = -1
            For Each Str As WaleSegment In ST3
                k = k + 1
                If Str.Tag = ValTag Then Return k
            Next
            Return -1
        End Function

        Public Function ReturnIsActive(ByRef MyN As Integer) As Boolean
            ' Without UserActive the segment counts as active for every MyN; otherwise IsActive is
            ' read at MyN clamped to its last entry. Example: an IsActive upper bound of 3 and MyN
            ' = 7 read entry 3.
            If UserActive Then
                'check that the strut is active
                If Me.IsActive(Math.Min(MyN, Me.IsActive.GetUpperBound(0))) = True Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return True
            End If
        End Function

        ''' <summary>
        ''' Returns the respective EA for the given waler element
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Function GetEA(ByRef P3 As Project3D_Deep) As Double
            ' EA is area times modulus times P3.GeneralInfo.ConvFY, with every lookup keyed on
            ' SP_Index; a section type outside these cases leaves A and E at 0, so EA is 0.
            Dim ret As Double
            Dim A, E As Double
            Select Case Me.WalerSectionType

                Case WaleSectionType.Normal
                    A = P3.WaleSections(Me.SP_Index).BM.A
                    ' The area is doubled when the strut at SP_Index is a double member, and E
                    ' comes from that strut's steel material.
                    If P3.Struts(Me.SP_Index).IsDoubleMember Then
                        A = A * 2
                    End If
                    E = P3.Steel(P3.Struts(Me.SP_Index).SteelMatIndex).E

                Case WaleSectionType.Hydraulic
                    A = P3.HydraulicStruts(Me.SP_Index).MainStrutSection.BM.A
                    E = P3.HydraulicStruts(Me.SP_Index).MainStrutSection.BM.E

                Case WaleSectionType.Timber
                    A = P3.TimberStrutSections(Me.SP_Index).A
                    E = P3.TimberStrutSections(Me.SP_Index).ReturnE(P3.GeneralInfo, P3.Timber)

                Case WaleSectionType.ConcreteBeam
                    A = P3.Slabs(Me.SP_Index).A
                    E = P3.Concrete(P3.Slabs(Me.SP_Index).ConcMatIndex).E

            End Select

            ret = A * E * P3.GeneralInfo.ConvFY

            Return ret
        End Function

        ''' <summary>
        ''' Holds one waler's point positions, where x, y and l share indices, its per-stage results
        ''' in RES, and scalar maxima.
        ''' </summary>
        Public Structure WalerBeamResults
            Dim x() As Double 'pos x in 3D
            Dim y() As Double 'pos y in 3D
            Dim l() As Double 'pos projected in NAIL
            Dim RES() As WalerBeamStageResults 'defined by stage

            Dim MMax As Double 'maximum running moment
            Dim Vmax As Double 'max running shear
            Dim Pmax As Double 'max pier reaction
            Dim Wmax As Double 'max deformation
            Dim QLmax As Double 'max uniform load

            Dim iSTRmax As Integer

            ''' <summary>
            ''' The optimizer resets this and StressCheckMaxV to 0 before each capacity check and
            ''' compares their larger value against the limit.
            ''' </summary>
            Dim StressCheckMax As Double 'the stress-check results (with TC)
            Dim StressCheckMaxM As Double 'the stress-check results (with TC)
            Dim StressCheckMaxV As Double 'the stress-check results (with TC)
        End Structure

        ''' <summary>
        ''' Results for one stage, held as arrays with separate I-end and J-end values, plus scalar
        ''' maxima and integer indices stored beside them.
        ''' </summary>
        Public Structure WalerBeamStageResults

            Dim wi() As Double 'displacement
            Dim wj() As Double 'displacement

            Dim QL() As Double 'qL (KN/m)
            Dim MI() As Double 'moment
            Dim MJ() As Double 'moment
            Dim VI() As Double 'shear
            Dim VJ() As Double 'shear
            Dim PI() As Double 'reaction?
            Dim PJ() As Double 'reaction?

            'Vertical results
            Dim DYI() As Double 'Vertical Deformation I-end
            Dim DYJ() As Double 'Vertical Deformation J-end

            'capacity
            Dim McapL() As Double 'moment capacity Left
            Dim McapR() As Double 'moment Capacity Right
            Dim VcapL() As Double 'Shear Capacity Left
            Dim VcapR() As Double 'Shear capacity Right

            Dim StressCheck() As Double 'the stress-check results
            Dim StressCheckM() As Double 'the stress-check results
            Dim StressCheckV() As Double 'the stress-check results

            Dim MyXML() As MyXML_Result


            Dim Lux() As Double       'effective length for nail analysis
            Dim Luy() As Double         'effective length for nail analysis
            Dim Lub() As Double        'effective length for nail analysis

            Dim FS() As Double

            Dim DYmax As Double 'max deformation
            Dim ImaxDY As Integer
            Dim Mmax As Double 'maximum running moment
            Dim ImaxM As Integer
            Dim Vmax As Double 'max running shear
            Dim ImaxV As Integer
            Dim Pmax As Double 'max pier reaction
            Dim Wmax As Double 'max deformation
            Dim QLmax As Double 'max uniform load
            Dim StressCheckMax As Double 'the stress-check results (with TC)
            Dim StressCheckMaxM As Double 'the stress-check results (with TC)
            Dim StressCheckMaxV As Double

            Dim iSTRmaxM As Integer
            Dim iSTRmaxV As Integer


        End Structure

    End Class


    Partial Public Class HYDwaleComponent
        ''' <summary>
        ''' Codes stored in Type; the values are not consecutive, so compare against these constants
        ''' rather than ranges.
        ''' </summary>
        Public Const HYDWALECOMP_MAIN As Integer = 0
        Public Const HYDWALECOMP_HYDRAULIC As Integer = 1
        Public Const HYDWALECOMP_JOINT As Integer = 4
        Public Const HYDWALECOMP_PADDING As Integer = 99

        Public Type As Integer
        Public Length As Double 'total length - main section length
        Public LengthOut As Double 'outside length - main section length
        Public LengthTrans As Double 'trans length - main section length
        Public isReverse As Boolean = False
        Public useTransition As Boolean = False
        'range
        Public rangeMin As Double
        Public rangeMax As Double

        Public JointEnd_Free As Boolean
        Public JointStart_Free As Boolean
        Public JointTypeStart As Integer
        Public JointTypeEnd As Integer

        ''' <summary>
        ''' Copies all twelve fields into a new instance; they are all value types, so the copy
        ''' shares nothing with the original.
        ''' </summary>
        Public Function clone() As HYDwaleComponent
            Dim ret As New HYDwaleComponent
            ret.Type = Me.Type
            ret.Length = Me.Length
            ret.LengthOut = Me.LengthOut
            ret.LengthTrans = Me.LengthTrans
            ret.isReverse = Me.isReverse
            ret.useTransition = Me.useTransition
            ret.rangeMin = Me.rangeMin
            ret.rangeMax = Me.rangeMax
            ret.JointEnd_Free = Me.JointEnd_Free
            ret.JointStart_Free = Me.JointStart_Free
            ret.JointTypeEnd = Me.JointTypeEnd
            ret.JointTypeStart = Me.JointTypeStart
            Return ret
        End Function

        ''' <summary>
        ''' Writes a wrapper element named GENNAME with an ID attribute, and inside it one
        ''' HYDwaleComponent element per item whose ID is the item's zero-based position.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef wn As XmlWriter, ByRef GENNAME As String, ByRef ID As String, ByRef L As List(Of HYDwaleComponent))
            '<ArrayPL GENNAME="Basepans" ID="1">
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", ID)

            Dim k As Integer = -1
            For Each ITM In L
                k = k + 1
                ITM.WriteToXML(wn, "HYDwaleComponent", k)
            Next
            'end GENNAME
            wn.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Replaces the list contents: L is cleared first, then one component is built from each
        ''' node's children, in node order.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wn As XmlNodeList, ByRef L As List(Of HYDwaleComponent))
            L.Clear()

            For Each xNode As XmlNode In wn
                Dim value As String
                value = xNode.LocalName
                Select Case value
                    ' The case compares the name with itself, so every node in the list is read as
                    ' a component, whatever its element name.
                    Case xNode.LocalName 'we read the list and exit
                        Dim DBL As New HYDwaleComponent
                        DBL.ReadXML(xNode.ChildNodes)
                        L.Add(DBL)
                End Select
            Next

        End Sub

        ''' <summary>
        ''' writes to XML the component
        ''' </summary>
        ''' <param name="wn"></param>
        ''' <remarks></remarks>
        Public Sub WriteToXML(ByRef wn As XmlWriter, ByRef GENNAME As String, ByRef ID As String)
            ' Each field is written as a child element named after it and converted to text by
            ' VB's implicit conversion, so booleans come out as True or False.
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", ID)

            wn.WriteElementString("Type", Me.Type)
            wn.WriteElementString("Length", Me.Length)
            wn.WriteElementString("LengthOut", Me.LengthOut)
            wn.WriteElementString("LengthTrans", Me.LengthTrans)
            wn.WriteElementString("isReverse", Me.isReverse)
            wn.WriteElementString("useTransition", Me.useTransition)
            wn.WriteElementString("rangeMin", Me.rangeMin)
            wn.WriteElementString("rangeMax", Me.rangeMax)

            wn.WriteElementString("JointEnd_Free", Me.JointEnd_Free)
            wn.WriteElementString("JointStart_Free", Me.JointStart_Free)
            wn.WriteElementString("JointTypeStart", Me.JointTypeStart)
            wn.WriteElementString("JointTypeEnd", Me.JointTypeEnd)


            'end GENNAME
            wn.WriteEndElement()

        End Sub

    End Class

End Module
