Imports VALRANO

Public Class GeometryTests

    ' A cantilever retaining wall outline: base slab 0..4 x 0..1, stem 1..1.5 x 1..6, counter-clockwise.
    Private Shared Function CantileverWall() As MOD_RT_WALL.RT_Wall
        Dim R As New MOD_RT_WALL.RT_Wall
        R.x = {0.0, 4.0, 4.0, 1.5, 1.5, 1.0, 1.0, 0.0}
        R.y = {0.0, 0.0, 1.0, 1.0, 6.0, 6.0, 1.0, 1.0}
        Return R
    End Function

    ' Job: the self-weight of a gravity wall and its outline limits, read off the closed outline
    ' (Inter_ClosedPath_X / _Y / _ReEntrant through the wall routines that call them).
    <Fact>
    Public Sub WallOutlineIsCutAtAnXAndAtALevel()
        Dim R = CantileverWall()
        Dim g As Double = 24.0

        ' Through the stem the column is 6 high, through the toe 1 high, beside the wall nothing.
        Assert.Equal(144.0, MOD_RT_WALL.Calc_RT_Wall_WeightStress_AtX(R, g, 1.25), 9)
        Assert.Equal(24.0, MOD_RT_WALL.Calc_RT_Wall_WeightStress_AtX(R, g, 3.0), 9)
        Assert.Equal(0.0, MOD_RT_WALL.Calc_RT_Wall_WeightStress_AtX(R, g, 5.0), 9)

        Dim XL, XR As Double
        Assert.True(MOD_RT_WALL.Find_RT_Xlimits_AtEL(R, 3.0, XL, XR))
        Assert.Equal(1.0, XL, 9) : Assert.Equal(1.5, XR, 9)
        Assert.True(MOD_RT_WALL.Find_RT_Xlimits_AtEL(R, 0.5, XL, XR))
        Assert.Equal(0.0, XL, 9) : Assert.Equal(4.0, XR, 9)
        Assert.False(MOD_RT_WALL.Find_RT_Xlimits_AtEL(R, 7.0, XL, XR))

        ' The inner corner between stem and base is re-entrant: a positive (boundary) position.
        Assert.True(MOD_RT_WALL.Detect_RT_Wall_POS(R, 1.5, 1.0) > 0)

        ' Crossings of the outline pair up as entry and exit: at x = 1.25 the wall runs 0..6.
        Dim Y() As Double = Nothing
        Assert.True(Mod_Math.Inter_ClosedPath_MultiYatX(R.x, R.y, Y, 1.25, False))
        Assert.Equal(New Double() {6.0, 0.0}, Y)
        ' Cut at the level of a horizontal edge, every touching side counts (vertices included).
        Assert.True(Mod_Math.Inter_ClosedPath_MultiYatX(R.y, R.x, Y, 1.0, True))
        Assert.Equal(0.0, Y.Min, 9) : Assert.Equal(4.0, Y.Max, 9)
        Assert.Equal(6.5, Mod_Math.Region_Area(R.x, R.y, True), 9)   ' base 4 + stem 2.5
    End Sub

    ' Job: settlement points along a line in plan. Their spacing rests on the plan distance between
    ' the two nodes; the ratios along the line feed the settlement interpolation.
    <Fact>
    Public Sub SettlementPointsFollowThePlanDistance()
        Dim N1 As New MOD_Draw2DPlan.NODE With {.X = 0, .Y = 0, .Z = 0}
        Dim N2 As New MOD_Draw2DPlan.NODE With {.X = 6, .Y = 8, .Z = 10}
        Assert.Equal(10.0, Mod_Math.Node_DistancePlan(N1, N2), 12)
        Assert.Equal(Math.Sqrt(200.0), Mod_Math.Node_Distance(N1, N2), 12)

        Dim P = MOD_SettlementSegment.SettlementPoint.GenerateSettlementPointsAlongLinePlan(N1, N2, 3.0)
        Assert.Equal(5, P.Count)                       ' stations 0, 3, 6, 9 and 10
        Assert.Equal(1.8, P(1).x, 9) : Assert.Equal(2.4, P(1).y, 9) : Assert.Equal(3.0, P(1).z, 9)
        Assert.Equal(6.0, P(4).x, 9) : Assert.Equal(8.0, P(4).y, 9)

        For i = 0 To P.Count - 1
            P(i).DV = -0.01 * i
        Next
        Dim R(), DV(), DX() As Double
        MOD_SettlementSegment.SettlementPoint.GenerateRatioPointsFromStartLinearPlan(P, R, DV, DX)
        Assert.Equal(New Double() {0, 0.3, 0.6, 0.9, 1.0}, R.Select(Function(q) Math.Round(q, 9)).ToArray)
        Dim V As Double, k As Integer
        Assert.True(Mod_Math.Find_VALatX(R, DV, 0.45, V, k))
        Assert.Equal(-0.015, V, 12) : Assert.Equal(1, k)
        Assert.False(Mod_Math.Find_VALatX(R, DV, 1.5, V, k))
    End Sub

    ' Job: placing a bracing line in plan. Its local points are turned by the angle of the line's
    ' direction from X, and the angle between directions comes from three points.
    <Fact>
    Public Sub BracingLineIsPlacedAlongItsDirection()
        Dim B As New MOD_BracingLine3D.BracingLine3D
        B.PT.Add(New MOD_Draw2DPlan.NODE With {.X = 0, .Z = 10})
        B.PT.Add(New MOD_Draw2DPlan.NODE With {.X = 10, .Z = 10})
        Dim NN1 As New MOD_Draw2DPlan.NODE With {.X = 100, .Y = 200}
        Dim NN2 As New MOD_Draw2DPlan.NODE With {.X = 100, .Y = 210}
        Dim P = B.FindRealNodeCoordinates(4.0, NN1, NN2)
        Assert.Equal(100.0, P.X, 9) : Assert.Equal(204.0, P.Y, 9) : Assert.Equal(10.0, P.Z, 9)

        Assert.Equal(Math.PI / 2, Mod_Math.FindAnglefromX(NN1, NN2), 12)
        Dim C As New MOD_Draw2DPlan.NODE With {.X = 110, .Y = 200}
        Assert.Equal(Math.PI / 2, Mod_Math.FindAngle_From3Points(NN1, NN2, C), 12)
        Assert.Equal(Math.PI / 4, Mod_Math.FindAngle_From3Points(0, 0, 1, 0, 1, 1), 12)
        Assert.Equal(Math.PI, Mod_Math.FindAngle_From3Points(0, 0, -1, 0.0, 1, 0), 12)
    End Sub

    ' Segments and lines: crossings within both segments, none for parallel or missing ones.
    <Fact>
    Public Sub SegmentsCrossOnlyWithinTheirEnds()
        Dim Xi, Yi As Double
        Assert.True(Mod_Math.LineSegmentsIntesect(0, 0, 4, 4, 0, 4, 4, 0, Xi, Yi))
        Assert.Equal(2.0, Xi, 12) : Assert.Equal(2.0, Yi, 12)
        Assert.False(Mod_Math.LineSegmentsIntesect(0, 0, 1, 1, 3, 0, 2, 1, Xi, Yi))
        Assert.False(Mod_Math.LineSegmentsIntesect(0, 0, 1, 0, 0, 1, 1, 1, Xi, Yi))

        ' A segment that only ends on the ground does not cross it; one that dips under it does.
        Dim GX() As Double = {0, 10}, GZ() As Double = {0, 0}
        Assert.False(Mod_Math.Path_Segment_Intersect_Array(GX, GZ, 2, 5, 4, 0, Xi, Yi))
        Assert.True(Mod_Math.Path_Segment_Intersect_Array(GX, GZ, 2, 5, 4, -1, Xi, Yi))
        Assert.Equal(2.0 + 2.0 * 5.0 / 6.0, Xi, 9)
    End Sub

End Class
