Imports System.Drawing.Drawing2D

Partial Module MOD_Wales3D

    Partial Public Class WaleSegment
        ''' <summary>Stage with the largest axial force in the waler (SetMaxAxialStage).</summary>
        Public iMaxAxialStage As Integer

#Region "Positions along the waler"
        ''' <summary>
        ''' Index of the waler point nearest to position X along the waler (MyWaler.l); -1 when X
        ''' lies outside the waler or the waler has no points.
        ''' </summary>
        Public Function Find_iAtX(ByVal X As Double) As Integer
            ' An empty or missing position list has no points to search, so -1 is returned before
            ' any indexing.
            If MyWaler.l Is Nothing OrElse MyWaler.l.Length = 0 Then Return -1
            Dim n As Integer = MyWaler.l.GetUpperBound(0)
            ' The tolerance scales with the last position and is at least 0.000001. For example, a
            ' last position of 40 gives 0.00004, so an X just past either end by rounding still
            ' counts as on the waler.
            Dim Tol As Double = 0.000001 * Math.Max(1.0#, Math.Abs(MyWaler.l(n)))
            If X < MyWaler.l(0) - Tol OrElse X > MyWaler.l(n) + Tol Then Return -1
            Dim iBest As Integer = 0
            ' A linear scan keeps the index with the smallest distance to X. On a tie the strict
            ' comparison keeps the lower index, so an X midway between two points returns the
            ' first of them.
            For i As Integer = 1 To n
                If Math.Abs(MyWaler.l(i) - X) < Math.Abs(MyWaler.l(iBest) - X) Then iBest = i
            Next
            Return iBest
        End Function

        ''' <summary>
        ''' Grows the four parallel arrays by one slot and fills it, so entry k of x, MyType, iWorZ
        ''' and II describes the same item. Callers must pass arrays of equal length; a Nothing x
        ''' starts them at one entry.
        ''' </summary>
        Private Shared Sub AppendPosition(ByRef x() As Double, ByRef MyType() As Integer, ByRef iWorZ() As Integer, ByRef II() As Integer, ByVal Xv As Double, ByVal T As Integer, ByVal iEnd As Integer, ByVal Index As Integer)
            Dim k As Integer = If(x Is Nothing, 0, x.Length)
            ReDim Preserve x(k), MyType(k), iWorZ(k), II(k)
            x(k) = Xv : MyType(k) = T : iWorZ(k) = iEnd : II(k) = Index
        End Sub

        ''' <summary>
        ''' Each strut end stores an offset from one of its two nodes. When that node is the waler's
        ''' start node the offset is already the distance from the start. Otherwise it is measured
        ''' from the far end, so it is subtracted from the length: Lw 20 and offset 3 give 17.
        ''' </summary>
        Private Function StrutDistanceFromStart(ByRef S As Strut3DD, ByVal AtStart As Boolean, ByVal Lw As Double, ByRef WP As List(Of WallPerimeter)) As Double
            Dim StartNode As Integer = GetStartNodeIndex(WP)
            If AtStart Then
                If S.N1 = StartNode Then Return S.OFFset1 Else Return Lw - S.OFFset1
            Else
                If S.N2 = StartNode Then Return S.OFFset2 Else Return Lw - S.OFFset2
            End If
        End Function

        ''' <summary>
        ''' Appends to x the positions along this waler (index MyIndex) of the struts whose ends sit on
        ''' it and are active in stage MyN, with type 0, the end on the waler in iWorZ (0 start, 1 end)
        ''' and the strut index in II.
        ''' </summary>
        Public Sub PositionStrutArrays(ByRef S3 As List(Of Strut3DD), ByVal MyN As Integer, ByRef x() As Double, ByRef MyType() As Integer, ByRef iWorZ() As Integer, ByVal MyIndex As Integer, ByRef II() As Integer,
                                       ByRef NN() As NODE, ByRef NV() As NODE_VAR, ByRef WP As List(Of WallPerimeter))
            ' Delegates with AllStages False, so only struts active in stage MyN are listed.
            PositionStrutArrays(S3, MyN, x, MyType, iWorZ, MyIndex, II, False, NN, NV, WP)
        End Sub

        ''' <summary>Same as above; with AllStages the struts are listed whatever their activity.</summary>
        Public Sub PositionStrutArrays(ByRef S3 As List(Of Strut3DD), ByVal MyN As Integer, ByRef x() As Double, ByRef MyType() As Integer, ByRef iWorZ() As Integer, ByVal MyIndex As Integer, ByRef II() As Integer,
                                       ByVal AllStages As Boolean, ByRef NN() As NODE, ByRef NV() As NODE_VAR, ByRef WP As List(Of WallPerimeter))
            If S3 Is Nothing Then Exit Sub
            ' The waler length is computed once and reused for every strut end measured from the
            ' far node.
            Dim Lw As Double = ReturnLength(NN, NV, WP)
            For i As Integer = 0 To S3.Count - 1
                Dim S As Strut3DD = S3(i)
                ' Activity is looked up with the stage index clamped into the strut's IsActive
                ' array.
                If Not AllStages AndAlso Not ItemActive(S.IsActive, MyN) Then Continue For
                ' Both ends of one strut can sit on the same waler. Each such end adds its own
                ' entry, with iWorZ 0 for the first end and 1 for the second, and II holds the
                ' strut's index in S3.
                If S.UseWaleN1 AndAlso S.WL1_Index = MyIndex Then AppendPosition(x, MyType, iWorZ, II, StrutDistanceFromStart(S, True, Lw, WP), 0, 0, i)
                If S.UseWaleN2 AndAlso S.WL2_Index = MyIndex Then AppendPosition(x, MyType, iWorZ, II, StrutDistanceFromStart(S, False, Lw, WP), 0, 1, i)
            Next
        End Sub

        ''' <summary>
        ''' Appends to x the positions along this waler of the anchors whose start or end sits on it
        ''' (type 1). Lw is the waler length.
        ''' </summary>
        Public Sub PositionAnchorArrays(ByRef A3 As List(Of Anchor3D), ByVal MyN As Integer, ByRef x() As Double, ByRef MyType() As Integer, ByRef iWorZ() As Integer, ByVal MyIndex As Integer, ByRef II() As Integer, ByVal Lw As Double,
                                        ByRef NN() As NODE, ByRef NV() As NODE_VAR, ByRef WP As List(Of WallPerimeter))
            ' Delegates with AllStages False, so anchors inactive in stage MyN are skipped.
            PositionAnchorArrays(A3, MyN, x, MyType, iWorZ, MyIndex, II, Lw, False, NN, NV, WP)
        End Sub

        Public Sub PositionAnchorArrays(ByRef A3 As List(Of Anchor3D), ByVal MyN As Integer, ByRef x() As Double, ByRef MyType() As Integer, ByRef iWorZ() As Integer, ByVal MyIndex As Integer, ByRef II() As Integer, ByVal Lw As Double,
                                        ByVal AllStages As Boolean, ByRef NN() As NODE, ByRef NV() As NODE_VAR, ByRef WP As List(Of WallPerimeter))
            If A3 Is Nothing Then Exit Sub
            For i As Integer = 0 To A3.Count - 1
                Dim A As Anchor3D = A3(i)
                If Not AllStages AndAlso Not ItemActive(A.IsActive, MyN) Then Continue For
                ' Distances for anchors come from the anchor itself, which is given this waler.
                ' The type 1 entries sit in the same arrays as the type 0 strut entries, so
                ' callers tell them apart by MyType.
                If A.UseWale1() AndAlso A.WS_Index1 = MyIndex Then AppendPosition(x, MyType, iWorZ, II, A.DistanceFromStartWaleNode(Me, True, NN, NV, WP), 1, 0, i)
                If A.UseWale2() AndAlso A.WS_Index2 = MyIndex Then AppendPosition(x, MyType, iWorZ, II, A.DistanceFromStartWaleNode(Me, False, NN, NV, WP), 1, 1, i)
            Next
        End Sub

        ''' <summary>
        ''' A missing or empty activity array counts as inactive. Otherwise MyN is clamped into
        ''' range: with 4 entries, stage 7 reads entry 3 and a negative stage reads entry 0.
        ''' </summary>
        Private Shared Function ItemActive(ByVal IsActive() As Boolean, ByVal MyN As Integer) As Boolean
            If IsActive Is Nothing OrElse IsActive.Length = 0 Then Return False
            Return IsActive(Math.Max(0, Math.Min(MyN, IsActive.GetUpperBound(0))))
        End Function

        ''' <summary>
        ''' Passes the waler reactions Rf (one per support station) to the struts and anchors at the
        ''' stations: C, II and A give the item, its type (0 strut, 1 anchor, 2 waler end) and its
        ''' end on the waler; where several items share a station (iSection(i) >= 0) pC, pII and pA
        ''' list them and they share the reaction equally. A strut takes it at the end on the waler
        ''' (FxST or FxEND), an anchor as its force; AddToExisting adds it to what is there.
        ''' </summary>
        Public Sub PassLoadToSupports(ByVal MyN As Integer, ByRef C() As Integer, ByRef II() As Integer, ByRef A() As Integer, ByRef iSection() As Integer, ByRef pC(,) As Double, ByRef pII(,) As Integer, ByRef pA(,) As Integer,
                                      ByRef S3 As List(Of Strut3DD), ByRef Rf() As Double, ByRef A3 As List(Of Anchor3D), ByRef P3 As Project3D_Deep, ByVal AddToExisting As Boolean)
            ' Only stations present in both Rf and C are processed; extra entries in the longer
            ' array are ignored.
            If Rf Is Nothing OrElse C Is Nothing Then Exit Sub
            Dim n As Integer = Math.Min(Rf.GetUpperBound(0), C.GetUpperBound(0))
            For i As Integer = 0 To n
                Dim nShare As Integer = 0
                ' A negative iSection value, or missing iSection or pC data, is treated as no
                ' sharing, so the single item in C, II and A takes the whole reaction.
                If iSection IsNot Nothing AndAlso i <= iSection.GetUpperBound(0) AndAlso pC IsNot Nothing Then nShare = Math.Max(0, iSection(i))
                If nShare = 0 Then
                    PassLoadToItem(MyN, C(i), II(i), A(i), Rf(i), S3, A3, AddToExisting)
                Else
                    ' nShare counts the additional items, so nShare + 1 items share the reaction.
                    ' For example, Rf 90 with iSection 2 passes 30 to each of pC(i, 0), pC(i, 1)
                    ' and pC(i, 2).
                    For t As Integer = 0 To nShare
                        ' pC holds item indices as Double, so they are converted to Integer before
                        ' lookup.
                        PassLoadToItem(MyN, CInt(pC(i, t)), pII(i, t), pA(i, t), Rf(i) / (nShare + 1), S3, A3, AddToExisting)
                    Next
                End If
            Next
        End Sub

        ''' <summary>
        ''' Resolves the item to its Support record by type. An index outside the list, a missing
        ''' list, or a type other than 0 or 1 leaves SP Nothing and nothing is written.
        ''' </summary>
        Private Shared Sub PassLoadToItem(ByVal MyN As Integer, ByVal Index As Integer, ByVal T As Integer, ByVal iEnd As Integer, ByVal F As Double, ByRef S3 As List(Of Strut3DD), ByRef A3 As List(Of Anchor3D), ByVal AddToExisting As Boolean)
            Dim SP As Support = Nothing
            Select Case T
                Case 0
                    If S3 IsNot Nothing AndAlso Index >= 0 AndAlso Index < S3.Count Then SP = S3(Index).MySupport
                Case 1
                    If A3 IsNot Nothing AndAlso Index >= 0 AndAlso Index < A3.Count Then SP = A3(Index).MySupport
            End Select
            If SP Is Nothing Then Exit Sub
            ' Struts record the force on the end that sits on the waler. Anchors write the same
            ' value to both Fx and FxST.
            If T = 0 Then
                If iEnd = 0 Then
                    SetStageValue(SP.FxST, MyN, F, AddToExisting)
                Else
                    SetStageValue(SP.FxEND, MyN, F, AddToExisting)
                End If
            Else
                SetStageValue(SP.Fx, MyN, F, AddToExisting)
                SetStageValue(SP.FxST, MyN, F, AddToExisting)
            End If
        End Sub

        ''' <summary>
        ''' The per-stage array is grown to reach stage MyN while keeping earlier stages, so writing
        ''' stage 5 into a 3-entry array gives 6 entries with the new ones starting at 0.
        ''' </summary>
        Private Shared Sub SetStageValue(ByRef V() As Double, ByVal MyN As Integer, ByVal F As Double, ByVal AddToExisting As Boolean)
            If V Is Nothing OrElse V.GetUpperBound(0) < MyN Then ReDim Preserve V(MyN)
            ' With AddToExisting, contributions from several walers accumulate on one support;
            ' without it, the last call wins.
            If AddToExisting Then V(MyN) += F Else V(MyN) = F
        End Sub
#End Region

#Region "Factors and maxima"
        ''' <summary>
        ''' The structural load factor of stage MyN: the wall factor of the stage when it uses one,
        ''' replaced by the wall factor of the soil code when the stage follows a code that uses it;
        ''' 1 otherwise.
        ''' </summary>
        Public Function GetFS_Structural(ByVal MyN As Integer, ByRef DS As DesignSection) As Double
            Dim FS As Double = 1.0#
            ' The stage index is clamped between 0 and the count returned by GetNumberOfStages
            ' before the stage is read from the first staging.
            Dim iSt As Integer = Math.Max(0, Math.Min(MyN, DS.GetNumberOfStages))
            Dim St As Stage = DS.Staging(0).S(iSt)
            ' A stage factor is used only when it is enabled and positive, so a zero or negative
            ' value leaves the default of 1.
            If St.UseWallFS AndAlso St.FS_STR_Wall > 0 Then FS = St.FS_STR_Wall
            ' The soil-code branch runs when the first stage enables multiple codes or this stage
            ' uses a code. A code wall factor then replaces the stage factor, falling back to 1
            ' when it is not positive.
            If DS.Staging(0).S(0).UseMultipleCodes OrElse St.SoilCode_Use Then
                Dim tempC As MOD_SoilCodes.General_SoilCode
                ' The temporary code is reset before the design section fills it for this stage.
                MOD_SoilCodes.Reset_SoilCode(tempC)
                DS.Return_TempUserCode(iSt, DS.Return_CurrentUserSoilCode, tempC)
                If tempC.S(0).UseWallFS Then FS = If(tempC.S(0).F_Wall > 0, tempC.S(0).F_Wall, 1.0#)
            End If
            Return FS
        End Function

        ''' <summary>
        ''' Selects one per-point result array from a stage result, so MaxOver can scan any quantity
        ''' with the same loop.
        ''' </summary>
        Private Delegate Function StageValues(ByRef R As WalerBeamStageResults) As Double()

        ''' <summary>Largest absolute value over the stage results of all walers.</summary>
        Private Shared Function MaxOver(ByRef WL3 As List(Of WaleSegment), ByVal F As StageValues, Optional ByVal G As StageValues = Nothing) As Double
            Dim M As Double = 0
            ' With no walers the maximum is 0; walers or result sets that are missing are skipped.
            If WL3 Is Nothing Then Return 0
            For Each W As WaleSegment In WL3
                If W Is Nothing OrElse W.MyWaler.RES Is Nothing Then Continue For
                For s As Integer = 0 To W.MyWaler.RES.GetUpperBound(0)
                    ' F and, when given, G are scanned together. A missing G yields Nothing, which
                    ' the next check skips, so one-array quantities such as QL work too.
                    For Each V() As Double In {F(W.MyWaler.RES(s)), If(G Is Nothing, Nothing, G(W.MyWaler.RES(s)))}
                        If V Is Nothing Then Continue For
                        For Each d As Double In V
                            ' Magnitudes are taken, so the result is never negative and equals 0
                            ' when every value is 0.
                            M = Math.Max(M, Math.Abs(d))
                        Next
                    Next
                Next
            Next
            Return M
        End Function

        Public Function ReturnMaxLineLoad(ByRef WL3 As List(Of WaleSegment)) As Double
            ' Line loads have one value per point, so no second array is given.
            Return MaxOver(WL3, Function(ByRef R As WalerBeamStageResults) R.QL)
        End Function

        Public Function ReturnMaxMoments(ByRef WL3 As List(Of WaleSegment)) As Double
            ' Moments at both element ends, MI and MJ, are included so the peak at either end of
            ' any element is found.
            Return MaxOver(WL3, Function(ByRef R As WalerBeamStageResults) R.MI, Function(ByRef R As WalerBeamStageResults) R.MJ)
        End Function

        Public Function ReturnMaxShears(ByRef WL3 As List(Of WaleSegment)) As Double
            Return MaxOver(WL3, Function(ByRef R As WalerBeamStageResults) R.VI, Function(ByRef R As WalerBeamStageResults) R.VJ)
        End Function

        Public Function ReturnMaxAxial(ByRef WL3 As List(Of WaleSegment)) As Double
            Return MaxOver(WL3, Function(ByRef R As WalerBeamStageResults) R.PI, Function(ByRef R As WalerBeamStageResults) R.PJ)
        End Function

        Public Function ReturnMaxDisplacements(ByRef WL3 As List(Of WaleSegment)) As Double
            Return MaxOver(WL3, Function(ByRef R As WalerBeamStageResults) R.wi, Function(ByRef R As WalerBeamStageResults) R.wj)
        End Function

        ''' <summary>Point loads at the waler points: the jump of the shear across each point, VJ(i-1) - VI(i).</summary>
        Private Shared Function PointLoads(ByRef R As WalerBeamStageResults) As Double()
            ' Point loads cannot be formed without both shear arrays.
            If R.VI Is Nothing OrElse R.VJ Is Nothing Then Return Nothing
            Dim n As Integer = Math.Min(R.VI.GetUpperBound(0), R.VJ.GetUpperBound(0))
            Dim P(n) As Double
            ' Entry 0 stays 0 because the first point has no element before it. For example, VJ(0)
            ' 12 and VI(1) -3 give a point load of 15 at point 1.
            For i As Integer = 1 To n
                P(i) = R.VJ(i - 1) - R.VI(i)
            Next
            Return P
        End Function

        Public Function ReturnMaxPointoad(ByRef WL3 As List(Of WaleSegment)) As Double
            ' Reuses the envelope scan with the shear jumps as the quantity, so only their
            ' magnitude counts.
            Return MaxOver(WL3, AddressOf PointLoads)
        End Function

        ''' <summary>Sets iMaxAxialStage to the stage with the largest axial force (PI, PJ).</summary>
        Public Sub SetMaxAxialStage()
            iMaxAxialStage = 0
            If MyWaler.RES Is Nothing Then Exit Sub
            ' Starting below zero ensures the first stage is taken even when all axial forces are
            ' 0. The strict comparison keeps the earlier stage on ties.
            Dim Best As Double = -1
            For s As Integer = 0 To MyWaler.RES.GetUpperBound(0)
                Dim M As Double = 0
                For Each V() As Double In {MyWaler.RES(s).PI, MyWaler.RES(s).PJ}
                    If V Is Nothing Then Continue For
                    For Each d As Double In V
                        M = Math.Max(M, Math.Abs(d))
                    Next
                Next
                If M > Best Then Best = M : iMaxAxialStage = s
            Next
        End Sub
#End Region

#Region "Result diagrams in plan"
        ''' <summary>
        ''' Draws the diagram of V (one value per waler point of W) beside the waler in plan: the
        ''' largest absolute value MaxV is drawn MyOffset screen units off the waler axis, on its
        ''' left for positive values. With ShowMinMax the extreme values are written.
        ''' </summary>
        Private Shared Sub DrawDiagram(ByRef g As Graphics, ByRef W As WalerBeamResults, ByVal V() As Double, ByRef MyG As GraphSetting, ByVal MaxV As Double, ByVal Xo As Integer, ByVal Yo As Integer,
                                       ByVal Fill As Brush, ByVal Outline As Pen, ByVal MyOffset As Double, ByRef MyI As ProjectInformation, ByVal ShowMinMax As Boolean, ByVal Units As String, ByVal Digits As Integer)
            ' Only the points present in x, y and V are drawn, up to the shortest of the three.
            If W.x Is Nothing OrElse W.y Is Nothing OrElse V Is Nothing Then Exit Sub
            Dim n As Integer = Math.Min(Math.Min(W.x.GetUpperBound(0), W.y.GetUpperBound(0)), V.GetUpperBound(0))
            ' A single point gives no segment, and a zero MaxV would divide by zero, so both cases
            ' draw nothing.
            If n < 1 OrElse MaxV = 0 Then Exit Sub
            Dim Base(n) As PointF, Tip(n) As PointF
            Dim iMax As Integer = 0, iMin As Integer = 0
            For i As Integer = 0 To n
                ' Model coordinates are shifted by Xmin and flipped about Ymax, because screen Y
                ' grows downward.
                Base(i) = New PointF(CSng(Xo + (W.x(i) - MyG.Xmin) * MyG.ScaleX), CSng(Yo + (MyG.Ymax - W.y(i)) * MyG.ScaleY))
                ' The signed extremes are tracked for the labels; on ties the first occurrence is
                ' kept.
                If V(i) > V(iMax) Then iMax = i
                If V(i) < V(iMin) Then iMin = i
            Next
            For i As Integer = 0 To n
                ' The local direction uses the neighbours on both sides, and falls back to one
                ' side at the ends, so the offset at a point is perpendicular to the mean
                ' direction there.
                Dim j1 As Integer = Math.Max(0, i - 1), j2 As Integer = Math.Min(n, i + 1)
                Dim dx As Double = Base(j2).X - Base(j1).X, dy As Double = Base(j2).Y - Base(j1).Y
                Dim Ln As Double = Math.Sqrt(dx * dx + dy * dy)
                ' Two coincident neighbours would give a zero length; 1 avoids division by zero
                ' and leaves the tip at a scaled offset.
                If Ln = 0 Then Ln = 1
                ' Offsets are scaled linearly: V 50 with MaxV 100 and MyOffset 40 puts the tip 20
                ' screen units from the axis.
                Dim d As Double = V(i) / MaxV * MyOffset
                ' The vector (dy, -dx) / Ln is the unit normal. For a segment running right on
                ' screen it points up, and negative values flip to the other side.
                Tip(i) = New PointF(CSng(Base(i).X + dy / Ln * d), CSng(Base(i).Y - dx / Ln * d))
            Next
            For i As Integer = 0 To n - 1
                ' Each quadrilateral joins two base points and their tips, so the filled strip
                ' follows the waler even where values change sign.
                Dim Q() As PointF = {Base(i), Tip(i), Tip(i + 1), Base(i + 1)}
                If Fill IsNot Nothing Then g.FillPolygon(Fill, Q)
                If Outline IsNot Nothing Then g.DrawPolygon(Outline, Q)
            Next
            If ShowMinMax Then
                Using F As New Font("Arial", 7)
                    ' Labels are placed at the tips of the largest and smallest signed values,
                    ' rounded to Digits places, and the second label is skipped when both extremes
                    ' fall on the same point.
                    g.DrawString(Math.Round(V(iMax), Digits) & " " & Units, F, Brushes.Black, Tip(iMax))
                    If iMin <> iMax Then g.DrawString(Math.Round(V(iMin), Digits) & " " & Units, F, Brushes.Black, Tip(iMin))
                End Using
            End If
        End Sub

        ''' <summary>
        ''' Combines two per-point arrays into one that keeps, point by point, the value of larger
        ''' magnitude with its sign. A -8 against B 5 gives -8; ties keep A. The result is as long
        ''' as the shorter array, and a missing array returns the other unchanged.
        ''' </summary>
        Private Shared Function Larger(ByVal A() As Double, ByVal B() As Double) As Double()
            If A Is Nothing Then Return B
            If B Is Nothing Then Return A
            Dim n As Integer = Math.Min(A.GetUpperBound(0), B.GetUpperBound(0))
            Dim R(n) As Double
            For i As Integer = 0 To n
                R(i) = If(Math.Abs(A(i)) >= Math.Abs(B(i)), A(i), B(i))
            Next
            Return R
        End Function

        Private Shared Function StageOf(ByRef W As WalerBeamResults, ByVal MyN As Integer, ByRef R As WalerBeamStageResults) As Boolean
            ' R is filled only when MyN is a valid stage of W, so callers draw nothing for stages
            ' without results.
            If W.RES Is Nothing OrElse MyN < 0 OrElse MyN > W.RES.GetUpperBound(0) Then Return False
            R = W.RES(MyN)
            Return True
        End Function

        Public Sub Draw_Waler_LineLoad(ByRef g As Graphics, ByVal MyN As Integer, ByRef W As WalerBeamResults, ByRef MyG As GraphSetting, ByVal MaxV As Double, ByVal Xo As Integer, ByVal Yo As Integer, ByVal Fill As Brush, ByVal MyOffset As Double, ByRef MyI As ProjectInformation, ByVal ShowMinMax As Boolean)
            Dim R As WalerBeamStageResults
            ' Line loads are drawn as they are, with force units and force rounding.
            If StageOf(W, MyN, R) Then DrawDiagram(g, W, R.QL, MyG, MaxV, Xo, Yo, Fill, Pens.Black, MyOffset, MyI, ShowMinMax, MyI.UnitF, MyI.RoundF)
        End Sub

        Public Sub Draw_Waler_Moments(ByRef g As Graphics, ByVal MyN As Integer, ByRef W As WalerBeamResults, ByRef MyG As GraphSetting, ByVal MaxV As Double, ByVal Xo As Integer, ByVal Yo As Integer, ByVal Fill As Brush, ByVal MyOffset As Double, ByRef MyI As ProjectInformation, ByVal ShowMinMax As Boolean)
            Dim R As WalerBeamStageResults
            ' Moments at both element ends are reduced to one value per point by larger magnitude
            ' and labelled in force-length units.
            If StageOf(W, MyN, R) Then DrawDiagram(g, W, Larger(R.MI, R.MJ), MyG, MaxV, Xo, Yo, Fill, Pens.Black, MyOffset, MyI, ShowMinMax, MyI.UnitF & "-" & MyI.UnitL, MyI.RoundM)
        End Sub

        Public Sub Draw_Waler_Shears(ByRef g As Graphics, ByVal MyN As Integer, ByRef W As WalerBeamResults, ByRef MyG As GraphSetting, ByVal MaxV As Double, ByVal Xo As Integer, ByVal Yo As Integer, ByVal Fill As Brush, ByVal MyOffset As Double, ByRef MyI As ProjectInformation, ByVal ShowMinMax As Boolean)
            Dim R As WalerBeamStageResults
            If StageOf(W, MyN, R) Then DrawDiagram(g, W, Larger(R.VI, R.VJ), MyG, MaxV, Xo, Yo, Fill, Pens.Black, MyOffset, MyI, ShowMinMax, MyI.UnitF, MyI.RoundF)
        End Sub

        Public Sub Draw_Waler_Axial(ByRef g As Graphics, ByVal MyN As Integer, ByRef W As WalerBeamResults, ByRef MyG As GraphSetting, ByVal MaxV As Double, ByVal Xo As Integer, ByVal Yo As Integer, ByVal Fill As Brush, ByVal MyOffset As Double, ByRef MyI As ProjectInformation, ByVal ShowMinMax As Boolean)
            Dim R As WalerBeamStageResults
            If StageOf(W, MyN, R) Then DrawDiagram(g, W, Larger(R.PI, R.PJ), MyG, MaxV, Xo, Yo, Fill, Pens.Black, MyOffset, MyI, ShowMinMax, MyI.UnitF, MyI.RoundF)
        End Sub

        Public Sub Draw_Waler_Displacements(ByRef g As Graphics, ByVal MyN As Integer, ByRef W As WalerBeamResults, ByRef MyG As GraphSetting, ByVal MaxV As Double, ByVal Xo As Integer, ByVal Yo As Integer, ByVal Fill As Brush, ByVal MyOffset As Double, ByRef MyI As ProjectInformation, ByVal ShowMinMax As Boolean)
            Dim R As WalerBeamStageResults
            ' Displacements take their own unit and rounding from the project information.
            If StageOf(W, MyN, R) Then DrawDiagram(g, W, Larger(R.wi, R.wj), MyG, MaxV, Xo, Yo, Fill, Pens.Black, MyOffset, MyI, ShowMinMax, MyI.UnitD, MyI.RoundDX)
        End Sub

        ''' <summary>Draws the point loads (shear jumps) as arrows onto the waler, the largest MyOffset long.</summary>
        Public Sub Draw_Waler_PointLoads(ByRef g As Graphics, ByVal MyN As Integer, ByRef W As WalerBeamResults, ByRef MyG As GraphSetting, ByVal MaxV As Double, ByVal Xo As Integer, ByVal Yo As Integer, ByVal P As Pen, ByVal MyOffset As Double, ByRef MyI As ProjectInformation)
            Dim R As WalerBeamStageResults
            ' Arrows need a stage result, a non-zero scale and coordinates; any missing part draws
            ' nothing.
            If Not StageOf(W, MyN, R) OrElse MaxV = 0 OrElse W.x Is Nothing OrElse W.y Is Nothing Then Exit Sub
            Dim V() As Double = PointLoads(R)
            If V Is Nothing Then Exit Sub
            Dim n As Integer = Math.Min(Math.Min(W.x.GetUpperBound(0), W.y.GetUpperBound(0)), V.GetUpperBound(0))
            ' The arrow cap is set on a new pen with the caller's colour and width, so the pen
            ' passed in keeps its own settings; Using disposes the copy.
            Using Arrow As New Pen(P.Color, P.Width)
                Arrow.CustomEndCap = New AdjustableArrowCap(3, 3)
                ' Point 0 is skipped since it never carries a shear jump, and points with no jump
                ' draw no arrow.
                For i As Integer = 1 To n
                    If V(i) = 0 Then Continue For
                    Dim B As New PointF(CSng(Xo + (W.x(i) - MyG.Xmin) * MyG.ScaleX), CSng(Yo + (MyG.Ymax - W.y(i)) * MyG.ScaleY))
                    Dim A As New PointF(CSng(Xo + (W.x(i - 1) - MyG.Xmin) * MyG.ScaleX), CSng(Yo + (MyG.Ymax - W.y(i - 1)) * MyG.ScaleY))
                    ' The normal at point i comes from the segment before it, so a zero-length
                    ' segment gives no direction and the arrow is skipped.
                    Dim dx As Double = B.X - A.X, dy As Double = B.Y - A.Y
                    Dim Ln As Double = Math.Sqrt(dx * dx + dy * dy)
                    If Ln = 0 Then Continue For
                    Dim d As Double = V(i) / MaxV * MyOffset
                    ' The tail is offset along the same normal as the diagrams, scaled like them,
                    ' so the arrow ends on the waler point. The largest load is MyOffset long and
                    ' a negative load starts from the other side.
                    Dim S As New PointF(CSng(B.X + dy / Ln * d), CSng(B.Y - dx / Ln * d))
                    g.DrawLine(Arrow, S, B)
                Next
            End Using
        End Sub
#End Region

    End Class

End Module
