' Code for one waler's list of support positions: it sorts walers by length, searches the other
' walers' positions for an acceptable partner point and returns the nearest one, and tests
' directions against a waler's angle window. FindClosestAcceptablePosition asks
' GenerateListOfAcceptablePositions for candidates, and that in turn runs
' PositionCandinateIsAcceptable on every position of every other waler. A partner passes only if
' both walers' angle windows accept the direction between them. PassWalerIndex and
' PassWalerPosListIndex push a waler's indices into its positions so each position can name its
' owner.
Option Explicit On

Imports VALRANO.Mod_Math
Imports VALRANO.MOD_Perimeters3D
Imports VALRANO.MOD_Model_Input_Output


Partial Module MOD_3D_Wizard

    Partial Public Class WalerSupportPosList

    'Sections A and B

    'where necessary a waler can be split into many parts (usually two parts) separated 
    'to accomodate for the geometry and/or the presence of a corner. 

    Public Shared Function ReturnOrderListIndexOnLength(ByRef WL As List(Of WalerSupportPosList)) As List(Of Integer)
        ' Exit Function leaves the result as Nothing, while an empty list gives the single index
        ' 0.
        If WL Is Nothing Then Exit Function
        Dim C1 As New List(Of Integer)
        If WL.Count = 0 Then
            C1.Add(0)
            Return C1
        End If
        Dim C2 As New List(Of Double)
        Dim min As Double
        For i = 0 To WL.Count - 1
            C1.Add(i)
            C2.Add(WL(i).Length)
        Next
        min = C2(0)
        ' Exchange sort that moves the lengths and their indices together, so C1 ends up ordered
        ' by ascending Length. For lengths 5, 2, 8 the first pass swaps 5 and 2 and the result is
        ' 1, 0, 2.
        For i = 0 To WL.Count - 2
            For ii = i + 1 To WL.Count - 1
                If C2(ii) < C2(i) Then
                    SwapValues(C2(ii), C2(i))
                    SwapValues(C1(ii), C1(i))
                End If
            Next
        Next
        Return C1
    End Function

    ''' <param name="ExamineIntersectingAtCheck">When set to true, the assignment of this spring/anchor will not be executed if its LineSegment intersects at check with another.</param>
    Public Function PositionCandinateIsAcceptable(ByRef iWL1 As Integer, ByRef iPOS1 As Integer, ByRef iWL2 As Integer, ByRef iPOS2 As Integer, ByRef WL As List(Of WalerSupportPosList), ByRef ExcludeAlreadyAssignedPTS As Boolean, ByRef MyLineSegs As List(Of LineSegment), Optional ExamineIntersectingAtCheck As Boolean = True) As Boolean
        ' The checks are ordered cheapest-rejecting first: crossings of other walers, crossings of
        ' already placed segments, then occupancy, then angles.
        If PositionCandidateIntersectsOtherLines(WL, iWL1, iWL2, iPOS1, iPOS2) = True Then Return False
        If ExamineIntersectingAtCheck Then
            Dim A As LineSegment = ReturnLineSegmentFromTwoWalerSupQuick(WL(iWL1).POS(iPOS1), WL(iWL2).POS(iPOS2))
            If A IsNot Nothing Then If A.IntersectsOtherLines(MyLineSegs) = True Then Return False
        End If

        If ExcludeAlreadyAssignedPTS Then
            ' A target position that already has any connection is refused when this flag is set.
            If WL(iWL2).POS(iPOS2).ConnectedPosIndex.Count > 0 Then Return False
        End If
        ' The direction is tested from both ends: this list's window sees the partner, and the
        ' partner waler's window sees this position.
        If IsWithinAngleLimits(WL(iWL1).POS(iPOS1).N, WL(iWL2).POS(iPOS2).N) = True Then
            If WL(iWL2).IsWithinAngleLimits(WL(iWL2).POS(iPOS2).N, WL(iWL1).POS(iPOS1).N) = True Then
                Return True
            End If
        End If
        Return False
    End Function

    Public Function ReturnLineSegmentFromTwoWalerSupQuick(ByRef p1 As WalerSupportPos, ByRef P2 As WalerSupportPos) As LineSegment
        Dim LS As New LineSegment
        Copy_Node3D(p1.N, LS.N1)
        Copy_Node3D(P2.N, LS.N2)
        Return LS

    End Function

    Public Function IsWithinAngleLimits(ByRef N1 As NODE, ByRef N2 As NODE)
        Dim BetaRad = Mod_Math.FindAnglefromX(N1, N2)
        ' Alpha1 and Alpha2 are raised into positive range on the instance itself, so the stored
        ' values stay changed after the call.
        If Alpha1 < 0.0 Then
            Alpha1 += 2 * PI
        End If
        If Alpha2 < 0.0 Then
            Alpha2 += 2 * PI
        End If
        Dim THETArad_random As Double
        Dim THETArad_SectionA_Rin As Double
        Dim X1n As Double
        Dim Y1n As Double
        Dim X0n As Double
        Dim Y0n As Double
        ' The span of the window and the offset of BetaRad are both measured from Alpha1.
        THETArad_random = Alpha2 - Alpha1 'Restore value
        THETArad_SectionA_Rin = BetaRad - Alpha1
        ' Each difference is turned into a unit vector and measured again by FindAnglefromX, so
        ' the two values are compared on the scale that FindAnglefromX produces.
        X1n = 1.0 * Math.Cos(THETArad_random)
        Y1n = 1.0 * Math.Sin(THETArad_random)
        X0n = 0.0
        Y0n = 0.0
        THETArad_random = FindAnglefromX(X1n, Y1n, X0n, Y0n)
        X1n = 1.0 * Math.Cos(THETArad_SectionA_Rin)
        Y1n = 1.0 * Math.Sin(THETArad_SectionA_Rin)
        Y0n = 0.0
        X0n = 0.0
        THETArad_SectionA_Rin = FindAnglefromX(X1n, Y1n, Y0n, X0n)
        ' The direction passes only when its offset lies from zero up to the span, both ends
        ' included.
        If THETArad_SectionA_Rin <= THETArad_random And THETArad_SectionA_Rin >= 0.0 Then
            Return True
        Else
            Return False
        End If
    End Function

    Public Sub PassWalerPosListIndex(ByRef val As Integer)
        For Each p In POS
            p.WalerPosListIndex = val
        Next
    End Sub

        Public Sub PassWalerIndex(ByRef val As Integer)
            WalerIndex = val
            For Each p In POS
                p.WalerIndex = val
            Next
        End Sub

    ''' <param name="ExcludeAlreadyAssignedPTS">When set to true, positions that already have a strut assigned will not be considered</param>
    ''' <param name="ExamineIntersectingAtCheck">When set to true, the assignment of this spring/anchor will not be executed if its LineSegment intersects at check with another.</param>
    Public Function FindClosestAcceptablePosition(ByRef iWL1 As Integer, ByRef iPOS1 As Integer, ByRef WL As List(Of WalerSupportPosList), ByRef ExcludeAlreadyAssignedPTS As Boolean, ByRef MyLineSegs As List(Of LineSegment), Optional LimitLength As Double = -1, Optional ExamineIntersectingAtCheck As Boolean = True) As WalerSupportPos
        ' The local POS holds candidates from other walers; Me.POS is this waler's own positions.
        Dim POS = GenerateListOfAcceptablePositions(iWL1, iPOS1, WL, ExcludeAlreadyAssignedPTS, MyLineSegs, ExamineIntersectingAtCheck)
        If POS Is Nothing Then Return Nothing
        If POS.Count = 0 Then Return Nothing
        ' A single candidate is returned without measuring only when no length limit applies.
        If POS.Count = 1 AndAlso LimitLength < 0 Then Return POS(0)
        Dim L As Double = 0.0
        Dim Lcur As Double
        Dim Lmin As Double = 0.0
        If LimitLength < 0 Then
            ' Distances are plan distances. Lcur starts at 0, so the first candidate wins unless a
            ' later one is strictly closer.
            Lmin = Node_DistancePlan(Me.POS(iPOS1).N, POS(0).N)
            For i = 1 To POS.Count - 1
                L = Node_DistancePlan(Me.POS(iPOS1).N, POS(i).N)
                If L < Lmin Then
                    Lcur = i
                    Lmin = L
                End If
            Next
            '====================================================================================================
            Return POS(Lcur)
        Else
            ' With a limit, only candidates strictly closer than LimitLength qualify. For a limit
            ' of 3 and distances 4, 2.5 and 1, the third is returned; with a limit of 0.5, Nothing
            ' is returned.
            Lmin = LimitLength
            Lcur = -1
            'Find closest acceptable POS within the limit
            For i = 0 To POS.Count - 1
                L = Node_DistancePlan(Me.POS(iPOS1).N, POS(i).N)
                If L < Lmin Then
                    Lcur = i
                    Lmin = L
                End If
            Next
            '====================================================================================================
            If Lcur >= 0 Then
                Return POS(Lcur)
            Else
                Return Nothing
            End If
        End If
    End Function

    ''' <param name="ExcludeAlreadyAssignedPTS">When set to true, positions that already have a strut assigned will not be considered</param>
    ''' <param name="ExamineIntersectingAtCheck">When set to true, the assignment of this spring/anchor will not be executed if its LineSegment intersects at check with another.</param>
    Public Function GenerateListOfAcceptablePositions(ByRef iWL1 As Integer, ByRef iPOS1 As Integer, ByRef WL As List(Of WalerSupportPosList), ByRef ExcludeAlreadyAssignedPTS As Boolean, ByRef MyLineSegs As List(Of LineSegment), Optional ExamineIntersectingAtCheck As Boolean = True) As List(Of WalerSupportPos)
        ' Nothing means there is no other waler to search, while an empty list means none of the
        ' positions passed.
        If WL.Count <= 1 Then Return Nothing
        Dim suppos As New List(Of WalerSupportPos)
        For iWL2 = 0 To WL.Count - 1
            If iWL2 <> iWL1 Then
                For iPOS2 = 0 To WL(iWL2).POS.Count - 1
                    If PositionCandinateIsAcceptable(iWL1, iPOS1, iWL2, iPOS2, WL, ExcludeAlreadyAssignedPTS, MyLineSegs, ExamineIntersectingAtCheck) = True Then
                        Dim POS As New WalerSupportPos
                        ' The Clone result is what gets collected.
                        POS = WL(iWL2).POS(iPOS2).Clone
                        suppos.Add(POS)
                    End If
                Next
            End If
        Next
        Return suppos
    End Function

    Public Function IsReEntrantTo(ByRef w2 As WalerSupportPosList) As Boolean
        ' Each waler's direction is taken from its NA node to its NB node.
        Dim B1 = FindAnglefromX(NA, NB)
        Dim B2 = FindAnglefromX(w2.NA, w2.NB)
        If B1 < 0.0 Then
            B1 += 2.0 * PI
        End If
        If B2 < 0.0 Then
            B1 += 2.0 * PI
        End If
        ' The expression is sin(B2 − B1), so the result is True when the second direction lies
        ' counterclockwise of the first by less than half a turn. For B1 = 0 and B2 = π/2 it gives
        ' 1 and True; for B2 = −π/2 it gives −1 and False.
        Dim dCosine As Double = Math.Cos(B1) * Math.Sin(B2) - Math.Sin(B1) * Math.Cos(B2)
        If dCosine > 0 Then Return True Else Return False

    End Function

End Class

''' <summary>
''' Holds one item of an extruded view: an index that is −1 until set, a 3D position, an angle
''' THETArad and a projected coordinate.
''' </summary>
Public Class ExtrudedStructureViewItem
    Public Index As Integer = -1
    Public POS As New Node3D
    Public THETArad As Double
    ''' <summary>
    ''' The projected length of THETArad.
    ''' </summary>
    Public Xpos As Double

End Class


End Module
