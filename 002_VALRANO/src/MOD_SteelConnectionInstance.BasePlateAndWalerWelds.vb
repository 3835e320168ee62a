' Builds plan-view weld paths and stiffener outlines for steel connections: the welds between a
' strut's bearing plate and a wale, the weld drawing paths at one strut end, and the connections
' at corners where two wales meet. For corners, the collection routine visits each wale's start
' and end neighbour, picks one pair, and marks both touching ends as handled so the pair gets one
' connection. It then reuses the matching SteelConnectionInstance or creates one, and hands the
' pair to the single-pair routine. That routine works out the skew angle, the four stiffener
' outlines and a corner reference point, then calls the weld routines. Connection lists and
' instances passed ByRef are changed in place.
Imports System.Math

Partial Module MOD_SteelConnectionInstance
    Partial Public Class SteelConnectionGenerator

        ''' <summary>
        ''' Anchors the plan weld drawing at the strut's start or end node, using the wale's
        ''' direction and the connection's stored horizontal angle.
        ''' </summary>
        Public Shared Sub SetWeldDrawingPathsPlanFull(ByRef v As SteelConnectionInstance,
                                                      ByRef S3 As Strut3DD, ByRef W As WaleSegment, ByVal IsStart As Boolean,
                                                  ByRef MyI As ProjectInformation, ByRef NN() As NODE, ByRef NV() As NODE_VAR, ByRef WP As List(Of WallPerimeter), ByRef WLS As List(Of WaleSegment), ByRef NODEPL As NODE, ByRef P3 As Project3D_Deep)

            Dim PlanNodes_Wal As New List(Of NODE)
            PlanNodes_Wal = W.GetStartEndNodes(NN, NV, WP)
            Dim DstawayW As Double = S3.DistanceFromStartWaleNode(W, IsStart, NN, NV, WP)
            'PlanNodes_Wal ELEMENT 0 = START NODE // ELEMENT 1 = END NODE 
            Dim AngW As Double = FindAnglefromX(PlanNodes_Wal(0), PlanNodes_Wal(1))
            Dim angV As Double = AngW + PI / 2
            Dim PlanNodes_S As New List(Of NODE) 'this array is just used to determine the angle,
            'similar to the algorithm when we draw strut in 3d
            PlanNodes_S = S3.GetStartEndNodes(0, NN, MOD_3D_Project.Project3D.GeneralInfo, WLS, False, P3, False, False)
            ' AngHOR is kept in degrees (SetWalerToWalerConnection stores theta*180/PI), so it is
            ' converted back to radians before drawing.
            Dim AngHor As Double = v.AngHOR * PI / 180
            ' Element 0 of the strut plan nodes is its start node and element 1 its end node, so
            ' IsStart chooses which end the weld paths are drawn at.
            If IsStart Then
                SetWeldDrawingPathsPlan(v, S3, AngHor, IsStart, MyI, AngW, PlanNodes_S(0), W, NODEPL, P3)
            Else
                SetWeldDrawingPathsPlan(v, S3, AngHor, IsStart, MyI, AngW, PlanNodes_S(1), W, NODEPL, P3)
            End If
        End Sub
        ''' <summary>
        ''' Rebuilds v.BasePlateWelds for the bearing plate attached at one strut end. It chooses
        ''' the weld sides by comparing plate width with wale width, draws each weld's cross-section
        ''' at the origin, then rotates it by THETAw and moves it to NREF at the wale's elevation.
        ''' </summary>
        Public Shared Sub SetBasePlateWeldsAndPaths(ByRef v As SteelConnectionInstance,
                                                   ByRef S3 As Strut3DD,
                                                   ByRef W As WaleSegment, ByRef WLS() As WaleSection,
                                                   ByVal IsAtStart As Boolean, ByRef THETAw As Double,
                                                   ByRef MyI As ProjectInformation, ByRef NREF As NODE,
                                                   ByRef BearingPlates As List(Of BearingPlate))

            Dim BPL As BearingPlate
            If IsAtStart Then
                ' The plate is found through the strut's start or end plate tag, so each strut end
                ' can carry a different plate.
                BPL = BearingPlate.ReturnPlateBasedOnTag(BearingPlates, S3.AttachedStartPlateTag)
            Else
                BPL = BearingPlate.ReturnPlateBasedOnTag(BearingPlates, S3.AttachedEndPlateTag)
            End If
            ' With no plate attached at this end, the connection is left with no base-plate welds
            ' at all.
            If BPL Is Nothing Then
                v.BasePlateWelds.Clear()
                Exit Sub
            End If
            Dim LP As Double = BPL.B
            Dim WL As WaleSection = WLS(W.WL_Index)
            Dim Wx As Double = WL.BM.bf
            Dim B As Double = Wx
            Dim gap As Double = 0
            ' For a built-up wale the clear gap is taken off for the usable length and added for
            ' the overall width. Example: nBeams = 2, bf = 10, Cclear = 2 gives Wx = 18 and B =
            ' 22, and LP becomes the smaller of 18 and the plate width.
            If WL.UseMultipleBeams And WL.UseMultipleBeams Then
                gap = WL.Cclear
                Wx = WL.nBeams * WL.BM.bf - gap * (WL.nBeams - 1)
                LP = Math.Min(Wx, LP)
                B = WL.nBeams * WL.BM.bf + gap * (WL.nBeams - 1)
            End If
            ' The list is cleared first, so each call rebuilds the welds from the given side
            ' indices rather than adding to the old set.
            v.BasePlateWelds.Clear()
            v.AddOrAdjustMatchingBasePlateWeld(LP, 7, False)
            v.AddOrAdjustMatchingBasePlateWeld(LP, 1, False)
            v.AddOrAdjustMatchingBasePlateWeld(LP, 10, False)

            ' The extra weld on side 4 is added only when the wale's overall width B is at least
            ' the plate width BPL.B.
            If B >= BPL.B Then
                v.AddOrAdjustMatchingBasePlateWeld(LP, 4, True)
            Else
                'that's not required
            End If
            Dim BPLtopx As Double = BPL.Btop * MyI.ConvDX
            Dim sgn As Integer = -1
            ' sgn sets which way the Left and Right weld rectangles extend from the plate edge. It
            ' is +1 when the plate is narrower than the wale and −1 otherwise.
            If BPL.B < B Then
                'the base plate is thinner, so it will be welded to the body of the other beam!
                sgn = 1
            End If
            ' Every weld takes the connection's single thickness v.BasePlateWeld before its path
            ' is drawn, so all base-plate welds share one size.
            For Each weld In v.BasePlateWelds
                weld.t = v.BasePlateWeld
                Select Case weld.SideIndex
                    Case enum_Connector_Pos.Bot
                        Dim nodes As New List(Of Node3D)
                        ' The Bot and Top welds are triangles at the plate's top edges. Example
                        ' with BPLtopx = 200, t = 6 and ConvDX = 1: WTTop = 212, so the Bot path
                        ' is (−100,0), (−106,0), (−100,−6), and Top is its mirror at +X.
                        Dim WTTop As Double = BPLtopx + 2 * weld.t * MyI.ConvDX
                        nodes.Add(New Node3D() With {.X = -0.5 * BPLtopx, .Y = 0})
                        nodes.Add(New Node3D() With {.X = -0.5 * WTTop, .Y = 0})
                        nodes.Add(New Node3D() With {.X = -0.5 * BPLtopx, .Y = -weld.t * MyI.ConvDX})
                        weld.Path.AddRange(nodes)
                    Case enum_Connector_Pos.Top
                        Dim nodes As New List(Of Node3D)
                        Dim WTTop As Double = BPLtopx + 2 * weld.t * MyI.ConvDX
                        nodes.Add(New Node3D() With {.X = 0.5 * BPLtopx, .Y = 0})
                        nodes.Add(New Node3D() With {.X = 0.5 * WTTop, .Y = 0})
                        nodes.Add(New Node3D() With {.X = 0.5 * BPLtopx, .Y = -weld.t * MyI.ConvDX})
                        weld.Path.AddRange(nodes)
                    Case enum_Connector_Pos.Left
                        Dim nodes As New List(Of Node3D)
                        ' The Left and Right welds are rectangles across the full top width of the
                        ' plate, t deep, on the side chosen by sgn.
                        Dim YT As Double = -weld.t * MyI.ConvDX * sgn
                        nodes.Add(New Node3D() With {.X = -0.5 * BPLtopx, .Y = 0})
                        nodes.Add(New Node3D() With {.X = 0.5 * BPLtopx, .Y = 0})
                        nodes.Add(New Node3D() With {.X = 0.5 * BPLtopx, .Y = YT})
                        nodes.Add(New Node3D() With {.X = -0.5 * BPLtopx, .Y = YT})
                        weld.Path.AddRange(nodes)
                    Case enum_Connector_Pos.Right
                        Dim nodes As New List(Of Node3D)
                        Dim YT As Double = -weld.t * MyI.ConvDX * sgn
                        nodes.Add(New Node3D() With {.X = -0.5 * BPLtopx, .Y = 0})
                        nodes.Add(New Node3D() With {.X = 0.5 * BPLtopx, .Y = 0})
                        nodes.Add(New Node3D() With {.X = 0.5 * BPLtopx, .Y = YT})
                        nodes.Add(New Node3D() With {.X = -0.5 * BPLtopx, .Y = YT})
                        weld.Path.AddRange(nodes)
                End Select

            Next

            ' Paths are built in a local frame centred on the plate. Rotating about the origin
            ' before the move keeps the centre on NREF.
            Dim BTANGLE As Double = THETAw
            For Each weld In v.BasePlateWelds
                weld.t = v.BasePlateWeld
                ' Welds whose side index matched none of the four cases have empty paths and are
                ' not transformed.
                If weld.Path.Count > 0 Then
                    Rotate_CoordinatesMult(weld.Path, 0, 0, BTANGLE)
                    Node3D.MoveList(weld.Path, NREF.X, NREF.Y, W.Z)
                End If
            Next
        End Sub
        'ADJUST 3D MODEL COORDINATES AND NEW ALGORITHM FOR CORNERS
        Public Shared Sub SetWalerToWalerConnections(ByRef C As List(Of SteelConnectionInstance),
                                           ByRef P3 As Project3D_Deep)
            ' Convenience overload that passes the project's own wale segments, wall perimeters,
            ' wale sections and nodes to the full routine.
            SetWalerToWalerConnections(C, P3.WaleSegments,
                                    P3.WallPerimeters, P3.WaleSections, MOD_3D_Project.Project3D.GeneralInfo,
                                    P3.NODES, P3.NODES_VAR, P3)
        End Sub
        Public Shared Sub SetWalerToWalerConnections(ByRef C As List(Of SteelConnectionInstance),
                                         ByRef WL As List(Of WaleSegment),
                                         ByRef WP As List(Of WallPerimeter),
                                         ByRef WLS() As WaleSection,
                                         ByRef MyI As ProjectInformation,
                                         ByRef NN() As NODE, ByRef NV() As NODE_VAR, ByRef P3 As Project3D_Deep)
            ' With fewer than two wales there is no pair to connect.
            If WL.Count <= 1 Then
                Exit Sub
            End If
            ' closedI and closedE hold indices of wales whose start or end connection has already
            ' been made. When the loop later reaches the partner wale, it then skips that corner
            ' instead of building it a second time.
            Dim closedI As New List(Of Integer)
            Dim closedE As New List(Of Integer)
            ' Default stiffener thickness is rounded up to the next step, and a value already on a
            ' step still moves up one. In SI, Int(0.75/0.125) = 6 gives 6*0.125 + 0.125 = 0.875.
            ' Otherwise the step is ConvDX/400.
            Dim t As Double = 0.75
            If MyI.UnitSystem = eUNIT_SYSTEM.SI Then
                t = Int(t / 0.125) * 0.125 + 0.125
            Else
                Dim unit As Double = 1 / 400 * MyI.ConvDX
                t = Int(t / unit) * unit + unit
            End If
            For i As Integer = 0 To WL.Count - 1
                Dim wl1 As WaleSegment = WL(i)
                ' Wales with WalerSectionType 0 whose section Type is 1 get no corner connection.
                If wl1.WalerSectionType = 0 Then
                    If WLS(wl1.WL_Index).Type = 1 Then
                        Continue For
                    End If
                End If
                If Not closedI.Contains(i) Then
                    ' A negative index means no neighbour at this start, and a wale pointing at
                    ' itself is ignored.
                    If wl1.StartWalerIndex >= 0 And Not wl1.StartWalerIndex = i Then
                        Dim Wl2 As WaleSegment = WL(wl1.StartWalerIndex)
                        Dim should_create As Boolean = False
                        Dim wlx1 As WaleSegment
                        Dim wlx2 As WaleSegment
                        ' Only connection type 1 on this wale's side builds a connection. Types 0
                        ' and 2 leave should_create False.
                        Select Case wl1.ConnectionTypeToStartWaler
                            Case 0
                            Case 1
                                ' When the partner's end meets this start, the partner's end type
                                ' must be 0 or 3. Both this start and the partner's end are
                                ' closed, and the partner becomes W1 of the connection.
                                If wl1.WalesMatchW2PlanNodesOnEnd(Wl2) Then
                                    Select Case Wl2.ConnectionTypeToEndWaler
                                        Case 0, 3
                                            should_create = True
                                            closedI.Add(i)
                                            closedE.Add(wl1.StartWalerIndex)
                                            wlx1 = Wl2
                                            wlx2 = wl1
                                    End Select
                                Else
                                    ' Otherwise the partner's start is assumed to meet this start.
                                    ' Its start type must be 0 or 3, and both starts are closed.
                                    Select Case Wl2.ConnectionTypeToStartWaler
                                        Case 0, 3
                                            should_create = True
                                            closedI.Add(i)
                                            closedI.Add(wl1.StartWalerIndex)
                                            wlx1 = Wl2
                                            wlx2 = wl1
                                    End Select

                                End If
                            Case 2
                        End Select
                        If should_create Then
                            Dim d As Double = t
                            Dim cw As Double = 0.5
                            ' A connection already linking the two tags is reused. Its base weld
                            ' and first stiffener thickness then override the defaults, so edits
                            ' made by the user survive regeneration.
                            Dim cr As SteelConnectionInstance = SteelConnectionInstance.ReturnAnyMatch(C, wl1.Tag, Wl2.Tag)
                            Dim createnew As Boolean = False
                            If cr Is Nothing Then
                                cr = New SteelConnectionInstance(P3.GeneralInfo)
                                createnew = True
                                ' New connections are named after this wale first, then the
                                ' partner.
                                cr.NAME = wlx2.Name & "-to-" & wlx1.Name
                            Else
                                cw = cr.BaseWeld
                                If cr.Stiffeners.Count > 0 Then d = cr.Stiffeners(0).T
                            End If
                            ' The connection is placed at the partner wale's elevation, since the
                            ' partner is W1 in the call below.
                            cr.Z = wlx1.Z
                            SetWalerToWalerConnection(wlx1, wlx2, cr, NN, NV, WP, WLS, MyI, True, d, cw, True, P3)
                            If createnew Then
                                C.Add(cr)
                            End If
                        End If
                    End If
                End If
                ' Mirror of the start-side logic for this wale's end neighbour. Here this wale's
                ' end is always closed, and the partner's end or start is closed depending on
                ' which of its nodes meets it.
                If Not closedE.Contains(i) Then
                    If wl1.EndWalerIndex >= 0 And Not wl1.EndWalerIndex = i Then
                        Dim Wl2 As WaleSegment = WL(wl1.EndWalerIndex)
                        Dim should_create As Boolean = False
                        Dim wlx1 As WaleSegment
                        Dim wlx2 As WaleSegment
                        Select Case wl1.ConnectionTypeToEndWaler
                            Case 0
                            Case 1
                                If wl1.WalesMatchW2PlanNodesOnEnd(Wl2) Then
                                    Select Case Wl2.ConnectionTypeToEndWaler
                                        Case 0, 3
                                            should_create = True
                                            closedE.Add(i)
                                            closedE.Add(wl1.EndWalerIndex)
                                            wlx1 = Wl2
                                            wlx2 = wl1
                                    End Select
                                Else
                                    Select Case Wl2.ConnectionTypeToStartWaler
                                        Case 0, 3
                                            should_create = True
                                            closedE.Add(i)
                                            closedI.Add(wl1.EndWalerIndex)
                                            wlx1 = Wl2
                                            wlx2 = wl1
                                    End Select

                                End If
                            Case 2
                        End Select
                        If should_create Then
                            Dim d As Double = t
                            Dim cw As Double = 0.5
                            Dim cr As SteelConnectionInstance = SteelConnectionInstance.ReturnAnyMatch(C, wl1.Tag, Wl2.Tag)
                            Dim createnew As Boolean = False
                            If cr Is Nothing Then
                                cr = New SteelConnectionInstance(P3.GeneralInfo)
                                createnew = True
                                cr.NAME = wlx2.Name & "-to-" & wlx1.Name
                            Else
                                cw = cr.BaseWeld
                                If cr.Stiffeners.Count > 0 Then d = cr.Stiffeners(0).T
                            End If

                            cr.Z = wlx1.Z
                            ' Stiffeners and welds are always regenerated here. d and cw go in
                            ' ByRef.
                            SetWalerToWalerConnection(wlx1, wlx2, cr, NN, NV, WP, WLS, MyI, True, d, cw, True, P3)
                            If createnew Then
                                C.Add(cr)
                            End If

                        End If
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Lays out one wale-to-wale corner: which ends touch, the skew angle theta between W2 and
        ''' the normal of W1, four web stiffener plates inside W1, and the corner point PCRN used to
        ''' draw the welds.
        ''' </summary>
        Public Shared Sub SetWalerToWalerConnection(ByRef W1 As WaleSegment, ByRef W2 As WaleSegment,
            ByRef v As SteelConnectionInstance,
                                                    ByRef NN() As NODE, ByRef NV() As NODE_VAR, ByRef WP As List(Of WallPerimeter),
                                                    ByRef WLS() As WaleSection, ByRef MyI As ProjectInformation,
                                                    ByVal OptSetStiffeners As Boolean, ByRef tStiff As Double, ByRef tBaseWeld As Double,
                                                    ByVal OptSetWelds As Boolean, ByRef P3 As Project3D_Deep)
            Dim PlanNodes_Wal1 As List(Of NODE) = W1.GetStartEndNodes(NN, NV, WP)
            Dim PlanNodes_Wal2 As List(Of NODE) = W2.GetStartEndNodes(NN, NV, WP)
            'PlanNodes_Wal ELEMENT 0 = START NODE // ELEMENT 1 = END NODE 
            Dim Ang1 As Double = FindAnglefromX(PlanNodes_Wal1(0), PlanNodes_Wal1(1))
            Dim Ang2 As Double = FindAnglefromX(PlanNodes_Wal2(0), PlanNodes_Wal2(1))
            Dim Same_Start As Boolean = False
            Dim Same_End As Boolean = False
            ' Nodes are compared after rounding to 3 decimals. Same_Start means W1's start
            ' coincides with either node of W2, and Same_End means W1's end does.
            If Math.Round(PlanNodes_Wal1(0).X, 3) = Math.Round(PlanNodes_Wal2(0).X, 3) And
                                Math.Round(PlanNodes_Wal1(0).Y, 3) = Math.Round(PlanNodes_Wal2(0).Y, 3) Then
                Same_Start = True
            End If
            If Math.Round(PlanNodes_Wal1(0).X, 3) = Math.Round(PlanNodes_Wal2(1).X, 3) And
                                Math.Round(PlanNodes_Wal1(0).Y, 3) = Math.Round(PlanNodes_Wal2(1).Y, 3) Then
                Same_Start = True
            End If
            If Math.Round(PlanNodes_Wal1(1).X, 3) = Math.Round(PlanNodes_Wal2(0).X, 3) And
                                Math.Round(PlanNodes_Wal1(1).Y, 3) = Math.Round(PlanNodes_Wal2(0).Y, 3) Then
                Same_End = True
            End If
            If Math.Round(PlanNodes_Wal1(1).X, 3) = Math.Round(PlanNodes_Wal2(1).X, 3) And
                                Math.Round(PlanNodes_Wal1(1).Y, 3) = Math.Round(PlanNodes_Wal2(1).Y, 3) Then
                Same_End = True
            End If
            ' L1 and L2 are the plan widths of the two wales and size the offsets to the corner
            ' point.
            Dim L1 As Double = W1.Return_MyPlanWidth(WLS, P3.HydraulicWalers, W1.WL_Index, P3)
            Dim L2 As Double = W2.Return_MyPlanWidth(WLS, P3.HydraulicWalers, W2.WL_Index, P3)
            Dim cstiff As Double = 1
            Dim theta As Double
            ' When the ends do not touch, W2's angle is taken from its end toward its start.
            ' Example: W1 along +X (Ang1 = 0) and that reversed angle of −π/2 give theta = 0, so
            ' W2 is square to W1.
            If Not Same_End Then
                'SO THIS WALER LIES ON THE R.H.S OF W1
                Ang2 = FindAnglefromX(PlanNodes_Wal2(1), PlanNodes_Wal2(0))
                theta = Ang2 - (Ang1 - PI / 2)
            Else
                ' Wraps the result back by a full turn when it falls below −3π/2. Example: Ang1 =
                ' π and Ang2 = 0 give −5π/2, which becomes −π/2, so AngHOR = −90.
                theta = Ang2 - (Ang1 + 3 / 2 * PI)
                If theta < -3 / 2 * PI Then
                    theta = 2 * PI + theta
                End If
            End If
            v.Z = W1.Z
            v.WALER_TAG = W1.Tag
            v.STRUT_TAG = W2.Tag
            v.STRUT_TAG_TYPE = SteelConnectionInstance.MyConnectionTypes.PLAN
            ' The angle is stored in degrees. SetWeldDrawingPathsPlanFull converts it back to
            ' radians.
            v.AngHOR = theta * 180 / PI
            'take guide beam info

            Dim BM As SteelBeam = WLS(W1.WL_Index).BM
            ' e and ebot are the depths of W1's inner flange faces, tf and D − tf. Dividing by
            ' |cos theta| turns lengths square to a skewed member into lengths along W1. At theta
            ' = 0 the factor is 1.
            Dim e As Double = BM.tf * MyI.ConvDX
            Dim hBeam As Double = BM.D * MyI.ConvDX
            'AN = N1 - N3 For I Stiff Left / N2 - N4 For I Stiff RIGHT /  N1 - N3 For Pl Center 45 / N2 - N4 For Pl Center 45
            Dim ebot As Double = (BM.D - BM.tf) * MyI.ConvDX / Math.Abs(Math.Cos(theta))
            Dim bstiff As SteelBeam = WLS(W2.WL_Index).BM
            'REMOVE THE THICKNESS OF THE STIFFENER FROM THE CALCULATION TO ALOOOOOOW FROM A LITTLE GAP
            Dim e11 As Double = bstiff.tf / 2 / Math.Abs(Math.Cos(theta))
            Dim e001 As Double = (bstiff.D - bstiff.tf / 2) / Math.Abs(Math.Cos(theta))
            ' e2 is the stiffener thickness and e22 the depth of W2's beam, both measured along
            ' W1.
            Dim e2 As Double = tStiff * MyI.ConvDX / Math.Abs(Math.Cos(theta))
            Dim e22 As Double = bstiff.D * MyI.ConvDX / Math.Abs(Math.Cos(theta))
            Dim o1 As New List(Of Node3D)
            Dim o2 As New List(Of Node3D)
            ' e34 is half of W2's plan width along W1. It places PCRN in the middle of where W2
            ' meets W1.
            Dim e34 As Double = L2 * 0.5 / Math.Abs(Math.Cos(theta))
            Dim P0 As NODE
            Dim PCRN As New NODE
            'NODEPL AVOID MIX BETWEEN VECTOR AND 3D COORDINATES FOR NODE
            If Same_Start Then
                P0 = PlanNodes_Wal1(0)
                PCRN.X = P0.X
                PCRN.Y = P0.Y
                PCRN.Z = P0.Z
                PCRN.X += e34 * Math.Cos(Ang1)
                PCRN.Y += e34 * Math.Sin(Ang1)
            Else
                ' When W1's start is not shared, the reference point is W1's end node with −e22
                ' and Ang1 passed to OffSetNodeObj.
                P0 = OffSetNodeObj(PlanNodes_Wal1(1), -e22, Ang1, 0)
                PCRN.X = P0.X
                PCRN.Y = P0.Y
                PCRN.Z = P0.Z
                PCRN.X += e34 * Math.Cos(Ang1)
                PCRN.Y += e34 * Math.Sin(Ang1)
            End If
            ' PCRN is then shifted by W1's skewed plan width along W2's direction to reach the
            ' corner used for the weld paths.
            PCRN.X += L1 / Math.Abs(Math.Cos(theta)) * Math.Cos(Ang2)
            PCRN.Y += L1 / Math.Abs(Math.Cos(theta)) * Math.Sin(Ang2)
            'DEFAULT COORDINATES
            '==========================================================================
            o1.Add(New Node3D With {.X = 0 + e / Math.Abs(Math.Cos(theta)) * Math.Sin(theta), .Y = 0 - e / Math.Abs(Math.Cos(theta)) * Math.Cos(theta), .Z = W1.Z})
            ' o1 is the first stiffener outline in local coordinates: two points at depths e and
            ' ebot along (sin theta, −cos theta), then the same two shifted by e2 in X. Example at
            ' theta = 0 with tf = 1, D = 10, e2 = 0.875: (0,−1), (0,−9), (0.875,−9), (0.875,−1).
            o1.Add(New Node3D With {.X = 0 + ebot * Math.Sin(theta), .Y = 0 - ebot * Math.Cos(theta), .Z = W1.Z})
            o1.Add(New Node3D With {.X = o1(1).X + e2, .Y = o1(1).Y, .Z = W1.Z})
            o1.Add(New Node3D With {.X = o1(0).X + e2, .Y = o1(0).Y, .Z = W1.Z})
            ' Taking one flange thickness of W2 off e22 puts the second outline o2 inside W2's far
            ' flange. Example: D = 8, tf = 1 gives a shift of 7.
            e22 = e22 + (-bstiff.tf * MyI.ConvDX)


            For i = 0 To 3
                o2.Add(New Node3D)
                o2(i).X = o1(i).X + e22
                o2(i).Y = o1(i).Y
                o2(i).Z = o1(i).Z
            Next
            'change: note that the beam is not perpendicular to the front, hence theta1 should take that in consideration
            Rotate_CoordinatesMult(o1, 0, 0, Ang1)
            Rotate_CoordinatesMult(o2, 0, 0, Ang1)
            ' After rotation by Ang1 about the origin, both outlines are moved to P0 in plan only.
            ' Their Z is set per stiffener below.
            Node3D.MoveList(o1, P0.X, P0.Y, 0)
            Node3D.MoveList(o2, P0.X, P0.Y, 0)
            ' zo and zi are the two levels the stiffener pairs sit at: half the beam depth above
            ' W1.Z, and half the web thickness below it.
            Dim zo As Double = W1.Z + BM.D / 2 * MyI.ConvDX
            Dim zi As Double = W1.Z - BM.tw / 2 * MyI.ConvDX
            ' wpl is the flange outstand on one side of the web. hpl is the clear web depth
            ' between the flanges, measured along the skew.
            Dim wpl As Double = (BM.bf - BM.tw) * 0.5
            Dim hpl As Double = (BM.D - 2 * BM.tf) / Math.Abs(Math.Cos(theta))

            'GURDS ***********************
            If OptSetStiffeners Then
                ' Stiffeners already on the connection are kept, so their thickness, weld and name
                ' survive. Only missing ones up to four are added, and then each of the four has
                ' its path, end points and size refreshed.
                Dim j As Integer = v.Stiffeners.Count - 1
                For i = 0 To 3
                    Dim zf As Double
                    Select Case i
                        Case 0
                            zf = zi
                        Case 1
                            zf = zi
                        Case 2
                            zf = zo
                        Case 3
                            zf = zo
                    End Select
                    If i > j Then
                        v.Stiffeners.Add(New SteelStiffener With {.Name = "PL" & i, .T = tStiff, .Height = wpl, .Width = hpl,
                                         .Weld = tBaseWeld})
                    End If
                    With v.Stiffeners(i)
                        .Path.Clear()
                        ' N1 and N2 are the midpoints of the edges of the stiffener's own outline, o1 or o2.
                        .N1 = Node3D.NodeMiddle(If(i Mod 2 = 1, o2(0), o1(0)), If(i Mod 2 = 1, o2(3), o1(3)))
                        ' N2 uses points 1 and 2, the edge at depth ebot, while N1 uses points 0
                        ' and 3 at depth e, so the N1–N2 axis spans the clear web depth.
                        .N2 = Node3D.NodeMiddle(If(i Mod 2 = 1, o2(1), o1(1)), If(i Mod 2 = 1, o2(2), o1(2)))
                        .Width = hpl
                        .Height = wpl
                        ' Even indices take outline o1 and odd ones o2. Indices 0 and 1 are set at
                        ' zi with LocationType 1, and indices 2 and 3 at zo with LocationType 0.
                        Select Case i
                            Case 0
                                .Path.AddRange(Node3D.CloneList(o1))
                                .LocationType = 1
                                Node3D.SetZ(.Path, zi)
                            Case 1
                                .Path.AddRange(Node3D.CloneList(o2))
                                .LocationType = 1
                                Node3D.SetZ(.Path, zi)
                            Case 2
                                .Path.AddRange(Node3D.CloneList(o1))
                                .LocationType = 0
                                Node3D.SetZ(.Path, zf)
                            Case 3
                                .Path.AddRange(Node3D.CloneList(o2))
                                .LocationType = 0
                                Node3D.SetZ(.Path, zf)
                        End Select

                    End With
                Next
                ' Any stiffeners past the fourth are dropped, so the connection ends with exactly
                ' four.
                If v.Stiffeners.Count > 4 Then
                    v.Stiffeners.RemoveRange(4, v.Stiffeners.Count - 4)
                End If
            End If
            'WELDS----
            If OptSetWelds Then
                ' Recommended weld sizes are applied only on request. The plan weld paths below
                ' are always redrawn from PCRN and Ang2, which is the reversed angle when the ends
                ' do not touch.
                SetRecommendedWeldsOnCornerWaler(v, W2, theta, Same_Start, P3)
            End If
            SetWeldDrawingPathsPlanWaler(v, W2, theta, MyI, Ang2, PCRN, P3)

        End Sub
    End Class
End Module
