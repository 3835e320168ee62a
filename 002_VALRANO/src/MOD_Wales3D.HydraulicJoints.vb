' Computes where hydraulic wale joints fall along a wale segment and draws them in plan on a GDI+
' surface. getPinOffset finds how far the first or last joint sits from a segment node. It shifts
' this segment's centreline and its neighbour's sideways by widths that depend on the joint and
' piece types, then projects the crossing of the shifted lines back onto this segment.
' adjustPinOffsets stores the two end results in LpinOffsetStart and LpinOffsetEnd. getJoints lays
' the joints out from the start offset by adding up the lengths of HYDcomponents, and records the
' piece types on either side of each joint. drawJoints needs adjustPinOffsets to have run first;
' it walks those joints, maps world points to screen with getDeepScreenCoord, paints each joint
' side by side, and returns the outlines as screen-space paths.
Imports System.Math
Imports VALRANO.calnotoCad


Partial Module MOD_Wales3D

    Partial Class WaleSegment

        ''' <summary>
        ''' Returns the Type of the first entry in refSeg whose closed range L1..L2 holds pos, or -1
        ''' when none does. Where one range ends exactly where the next begins, list order decides,
        ''' so a pos equal to both goes to the earlier entry.
        ''' </summary>
        Function getSegmentTypeAt(pos As Double, ByRef refSeg As List(Of HYDwaleSEG)) As Integer
            getSegmentTypeAt = -1
            For Each seg In refSeg
                If (pos >= seg.L1) And (pos <= seg.L2) Then
                    getSegmentTypeAt = seg.Type
                    Exit For
                End If
            Next
        End Function

        ''' <summary>
        ''' Maps a piece type to the depth D of the matching section, converted with ConvDX: 0 is
        ''' the main section, 1 HYDout, 2 HYDinn and 3 TRANS. The section is always taken from the
        ''' wale at this segment's WL_Index. Any other type assigns nothing, so the result stays at
        ''' its default of 0.
        ''' </summary>
        Function getWidthByType(myType As Integer, ByRef HydraulicWalers As List(Of HydraulicWale), ByRef MyI As ProjectInformation) As Double
            Select Case myType
                Case 0
                    getWidthByType = HydraulicWalers(WL_Index).MainSection.D * MyI.ConvDX
                Case 1
                    getWidthByType = HydraulicWalers(WL_Index).HYDout.D * MyI.ConvDX
                Case 2
                    getWidthByType = HydraulicWalers(WL_Index).HYDinn.D * MyI.ConvDX
                Case 3
                    getWidthByType = HydraulicWalers(WL_Index).TRANS.D * MyI.ConvDX
            End Select

        End Function

        ''' <summary>
        ''' Fills both stored end offsets. drawJoints reads LpinOffsetStart, so this must run again
        ''' before drawing whenever the nodes, neighbours, joints or components it depends on
        ''' change.
        ''' </summary>
        Sub adjustPinOffsets(ByRef P3 As Project3D_Deep)

            LpinOffsetStart = getPinOffset(False, P3)
            LpinOffsetEnd = getPinOffset(True, P3)

        End Sub

        ''' <summary>
        ''' Measures how far the first joint (start, from N1) or the last joint (end, from N2) sits
        ''' along this segment so it clears the neighbouring segment. Both centrelines are shifted
        ''' sideways by a width set by the joint and end-piece types. The shifted lines are
        ''' intersected, and the crossing is projected back onto this centreline. For segments
        ''' meeting at right angles the result equals width2: a main-section end of depth 0.6 with
        ''' ConvDX 1 and a neighbour half joint (type 1) gives width2 0.3 and an offset of 0.3.
        ''' </summary>
        Function getPinOffset(getEndOffset As Boolean, ByRef P3 As Project3D_Deep)
            Dim wsTemp = WS_Index
            Dim returnDist As Double = 0 'for safety since a return var must be set
            Dim flagNeighbourEnd As Boolean
            Dim walerIndex As Integer
            ' The neighbour index stored for the chosen end selects the adjoining WaleSegment. A
            ' negative index means there is no neighbour, and the offset is then 0.
            If getEndOffset Then walerIndex = EndWalerIndex Else walerIndex = StartWalerIndex
            If walerIndex < 0 Then Return 0
            Dim nWs As WaleSegment = P3.WaleSegments(walerIndex)
            Dim w1 As HydraulicWale = P3.HydraulicWalers(WL_Index)
            ' w1 is this segment's wale and w2 the neighbour's; their joint definitions are read
            ' separately below.
            Dim w2 As HydraulicWale = P3.HydraulicWalers(nWs.WL_Index)

            'get flag for Node Check
            If getEndOffset Then
                ' flagNeighbourEnd is True when the neighbour meets this segment with its own N2 end and
                ' False when it meets with its N1 end; it picks which end of the neighbour
                ' supplies the joint and the piece type.
                If nWs.N1 = N2 Then
                    flagNeighbourEnd = False
                ElseIf nWs.N2 = N2 Then
                    flagNeighbourEnd = True
                Else
                    ' When the neighbour shares neither node, the flag falls back to the opposite
                    ' of the end being measured. An end offset then pairs with the neighbour's
                    ' start, and a start offset with the neighbour's end.
                    flagNeighbourEnd = Not getEndOffset
                End If
            Else
                If nWs.N1 = N1 Then
                    flagNeighbourEnd = False
                ElseIf nWs.N2 = N1 Then
                    flagNeighbourEnd = True
                Else
                    flagNeighbourEnd = Not getEndOffset
                End If
            End If

            'get correct joints
            Dim j1 As JointDimensions
            Dim j2 As JointDimensions
            Dim j1_type As Integer
            Dim j2_type As Integer
            ' The start always uses StartJoint. The end uses EndJoint only when the wale offers an
            ' end joint option and this segment has not chosen the main type; otherwise it uses
            ' MainJoint. drawJoints picks its last joint by the same rule, so the two stay in
            ' step.
            If getEndOffset Then
                If w1.EndJointTypeOptionAvailable And Not EndJointUseMainType Then
                    j1 = w1.EndJoint
                    j1_type = w1.EndJoint.Type
                Else
                    j1 = w1.MainJoint
                    j1_type = w1.MainJoint.Type
                End If

            Else
                j1 = w1.StartJoint
                j1_type = w1.StartJoint.Type
            End If


            ' The neighbour's joint is chosen the same way, but from the neighbour end given by
            ' flagNeighbourEnd and with the neighbour's own EndJointUseMainType.
            If flagNeighbourEnd Then
                If w2.EndJointTypeOptionAvailable And Not nWs.EndJointUseMainType Then
                    j2 = w2.EndJoint
                    j2_type = w2.EndJoint.Type
                Else
                    j2 = w2.MainJoint
                    j2_type = w2.MainJoint.Type
                End If
            Else
                j2 = w2.StartJoint
                j2_type = w2.StartJoint.Type
            End If

            'get correctTypes
            Dim Comp1_type As Integer
            Dim Comp2_type As Integer

            ' The piece type at the meeting end is the last component's end type (argument 1) or
            ' the first component's start type (argument 0). With no components the type stays 0,
            ' which selects the main section.
            If getEndOffset Then
                If HYDcomponents.Count > 0 Then Comp1_type = HYDcomponents(HYDcomponents.Count - 1).getTypeAtStartEnd(1)
            Else
                If HYDcomponents.Count > 0 Then Comp1_type = HYDcomponents(0).getTypeAtStartEnd(0)
            End If


            If flagNeighbourEnd Then
                If nWs.HYDcomponents.Count > 0 Then Comp2_type = nWs.HYDcomponents(nWs.HYDcomponents.Count - 1).getTypeAtStartEnd(1)
            Else
                If nWs.HYDcomponents.Count > 0 Then Comp2_type = nWs.HYDcomponents(0).getTypeAtStartEnd(0)
            End If

            'get Widths
            Dim width1, width2
            ' Each width starts as the section depth of its end piece, in project units after
            ' ConvDX.
            width1 = getWidthByType(Comp1_type, P3.HydraulicWalers, P3.GeneralInfo)
            width2 = getWidthByType(Comp2_type, P3.HydraulicWalers, P3.GeneralInfo)

            ' The three rules below, worked through: a depth of 0.6 with a type 1 joint gives 0.3.
            ' A type 3 or 4 joint with Width 0.45 gives 0.45 whatever the depth. A type 2 joint
            ' with Width 0.2 gives 0.6 + 0.1 = 0.7.
            If j1_type = 1 Then width1 /= 2 ' width of half joint is half of the width of the wale
            If j2_type = 1 Then width2 /= 2 ' width of half joint is half of the width of the wale

            'use the joint dims instead when safe to do so
            If j1_type = 3 Or j1_type = 4 Then width1 = j1.Width
            If j2_type = 3 Or j2_type = 4 Then width2 = j2.Width

            If j1_type = 2 Then width1 += j1.Width / 2 'if Lpin required move the width to the half of the lpin
            If j2_type = 2 Then width2 += j2.Width / 2 'if Lpin required move the width to the half of the lpin

            'get offset lines
            Dim startLine As New slineType(P3.NODES(N1).X, P3.NODES(N1).Y, P3.NODES(N2).X, P3.NODES(N2).Y, "0", "ByLayer")
            ' Each centreline runs from N1 to N2 of its own segment and is shifted by its width
            ' with calcOffset. The crossing of the two shifted lines, projected onto this
            ' segment's unshifted centreline, marks the joint position.
            Dim startOffsetLine = startLine.calcOffset(width1)
            Dim endLine As New slineType(P3.NODES(nWs.N1).X, P3.NODES(nWs.N1).Y, P3.NODES(nWs.N2).X, P3.NODES(nWs.N2).Y, "0", "ByLayer")
            Dim endOffsetLine = endLine.calcOffset(width2)

            Dim myIntersectionPnt As sVertexType = startOffsetLine.calcIntersectionWithLine(endOffsetLine)
            Dim ProjectionPoint As sVertexType = myIntersectionPnt.projectOnLine(startLine)

            ' Distance is measured from the node at the end being computed: N2 for the end, N1 for
            ' the start. It is a plain distance, so it is never negative, whichever side of the
            ' node the projection falls.
            If getEndOffset Then
                returnDist = ProjectionPoint.distanceToVertex(New sVertexType(P3.NODES(N2).X, P3.NODES(N2).Y, 0))
            Else
                returnDist = ProjectionPoint.distanceToVertex(New sVertexType(P3.NODES(N1).X, P3.NODES(N1).Y, 0))
            End If

            ' For a pinned type 2 joint, half the pin spacing is added; for example, PinOffset 0.3
            ' adds 0.15. The nearer of the two pins that drawJoints draws at plus and minus
            ' PinOffset/2 then falls on the projected point.
            If j1_type = 2 Then returnDist += j1.PinOffset / 2

            Return returnDist
        End Function

        ''' <summary>
        ''' Returns joint distances measured from N1, beginning at pinOffset and stepping by each
        ''' component's Length. With outer joints the list starts at pinOffset and ends after the
        ''' last component; without them it holds only the joints between components. Fewer than two
        ''' components yields an empty list even when outer joints are asked for. Example: pinOffset
        ''' 0.2 and lengths 3, 2, 4 give 0.2, 3.2, 5.2, 9.2 with outer joints, and 3.2, 5.2 without.
        ''' </summary>
        Function getJoints(pinOffset As Double, flagIncludeOuterJoints As Boolean, ByRef refListTypeBefore As List(Of Integer), ByRef refListTypeAfter As List(Of Integer)) As List(Of Double)

            'Get selection
            Dim flagUseRef As Boolean
            ' The type lists are filled only when both are supplied. They are then cleared and
            ' kept index-for-index with the returned distances. Each entry holds the end type of
            ' the piece before the joint and the start type of the piece after it, with -1 where
            ' no piece lies on that side.
            If IsNothing(refListTypeBefore) Or IsNothing(refListTypeAfter) Then
                flagUseRef = False
            Else
                flagUseRef = True
                refListTypeBefore.Clear()
                refListTypeAfter.Clear()
            End If

            Dim returnList As New List(Of Double)
            Dim distTemp As Double = pinOffset

            If HYDcomponents.Count > 1 Then
                'In case of 2 segments first we add the first joint (also at distance 0) and then move the distance of the first segment
                If flagIncludeOuterJoints Then
                    returnList.Add(distTemp)

                    If flagUseRef Then
                        refListTypeBefore.Add(-1)
                        refListTypeAfter.Add(HYDcomponents(0).getTypeAtStartEnd(0))
                    End If
                End If
                distTemp += HYDcomponents(0).Length

            Else
                ' Returning here leaves any supplied type lists empty after the clear above.
                Return returnList
            End If

            ' Each interior joint is recorded at the running total before component i's length is
            ' added, so it sits at the start of component i.
            For i = 1 To HYDcomponents.Count - 1
                returnList.Add(distTemp)
                distTemp += HYDcomponents(i).Length

                If flagUseRef Then
                    refListTypeBefore.Add(HYDcomponents(i - 1).getTypeAtStartEnd(1))
                    refListTypeAfter.Add(HYDcomponents(i).getTypeAtStartEnd(0))
                End If
            Next

            ' distTemp now equals pinOffset plus the lengths of all components, which is the far
            ' end of the last piece.
            If flagIncludeOuterJoints Then
                returnList.Add(distTemp)

                If flagUseRef Then
                    refListTypeBefore.Add(HYDcomponents(HYDcomponents.Count - 1).getTypeAtStartEnd(1))
                    refListTypeAfter.Add(-1)
                End If
            End If


            Return returnList

        End Function



        ''' <summary>
        ''' True when xTemp lies within Ltol of any joint distance, bounds included. An empty list
        ''' or no match falls through and returns the Boolean default, False. Example: joints 3.2
        ''' and 5.2 with Ltol 0.05 accept 3.15 to 3.25 and 5.15 to 5.25.
        ''' </summary>
        Function IsAtJoint(LJ As List(Of Double), ByRef xTemp As Double, ByRef Ltol As Double) As Boolean
            If LJ.Count > 0 Then
                For i = 0 To LJ.Count - 1
                    If xTemp >= (LJ(i) - Ltol) And xTemp <= (LJ(i) + Ltol) Then
                        Return True

                    End If
                Next
            End If
        End Function

        ''' <summary>
        ''' Converts a world point to screen pixels. x grows rightward from Xmin; y is flipped so
        ''' Ymax lands on Yo, and with a positive ScaleY higher world y moves up the screen.
        ''' Example: Xmin 10, ScaleX 5 and Xo 100 map x 12 to 110; Ymax 20, ScaleY 5 and Yo 50 map y
        ''' 18 to 60.
        ''' </summary>
        Function getDeepScreenCoord(x As Double, y As Double, Xo As Double, Yo As Double, ByRef grSet As MODgraphs.GraphSetting) As sVertexType
            Dim myReturn As New sVertexType
            myReturn.x = Xo + (x - grSet.Xmin) * grSet.ScaleX
            myReturn.y = Yo - (y - grSet.Ymax) * grSet.ScaleY
            Return myReturn
        End Function
        ''' <summary>
        ''' These overloads pass only x and y, so any z value is ignored.
        ''' </summary>
        Function getDeepScreenCoord(ByRef pnt As sVertexType, Xo As Double, Yo As Double, ByRef grSet As MODgraphs.GraphSetting) As sVertexType
            Return getDeepScreenCoord(pnt.x, pnt.y, Xo, Yo, grSet)
        End Function
        Function getDeepScreenCoord(ByRef nod As NODE, Xo As Double, Yo As Double, ByRef grSet As MODgraphs.GraphSetting) As sVertexType
            Return getDeepScreenCoord(nod.X, nod.Y, Xo, Yo, grSet)
        End Function

        ''' <summary>
        ''' This overload looks up this segment's two nodes and takes the wale list and project
        ''' information from P3.
        ''' </summary>
        Function drawJoints(surf As Graphics, ByRef wale As HydraulicWale, Xo As Double, Yo As Double, ByRef grSet As MODgraphs.GraphSetting, ByRef P3 As Project3D_Deep) As List(Of Drawing2D.GraphicsPath)
            Dim startNode As NODE
            Dim endNode As NODE
            startNode = P3.NODES(Me.N1)
            endNode = P3.NODES(Me.N2)
            Return drawJoints(surf, wale, Xo, Yo, grSet, startNode, endNode, P3.HydraulicWalers, P3.GeneralInfo)
        End Function

        ''' <summary>
        ''' Draws every joint of the segment on surf and returns the painted outlines as
        ''' screen-space GraphicsPath objects, which are not disposed here. Joint positions come
        ''' from getJoints with LpinOffsetStart, so adjustPinOffsets must have run first. Each joint
        ''' is drawn once for each side that has a piece: the joint type sets the shape, and the
        ''' piece type sets the colour and section depth.
        ''' </summary>
        Function drawJoints(surf As Graphics, ByRef wale As HydraulicWale, Xo As Double, Yo As Double, ByRef grSet As MODgraphs.GraphSetting, ByRef nodeStart As NODE, ByRef nodeEnd As NODE, ByRef HydraulicWalers As List(Of HydraulicWale), ByRef MyI As ProjectInformation) As List(Of Drawing2D.GraphicsPath)
            Dim returnPaths As New List(Of Drawing2D.GraphicsPath)

            Dim listJointTypeBefore As New List(Of Integer)
            Dim listJointTypeAfter As New List(Of Integer)

            ' getJoints fills the before and after lists in step with the distances, so index i in
            ' all three lists refers to the same joint.
            Dim listOfJointDistances As List(Of Double) = Me.getJoints(LpinOffsetStart, True, listJointTypeBefore, listJointTypeAfter)

            ' Only ScaleX sizes the flange and pin circles, so their radii follow the horizontal
            ' scale even when ScaleY differs.
            Dim gScale = grSet.ScaleX

            Dim p1 As New sVertexType(nodeStart.X, nodeStart.Y, nodeStart.Z)
            Dim p2 As New sVertexType(nodeEnd.X, nodeEnd.Y, nodeEnd.Z)
            Dim p1p2 As sPolar = p1.ThemBproper(p2)
            ' Every joint point is built in world units by stepping from p1 along this bearing,
            ' then converted with getDeepScreenCoord.
            Dim angleDeg As Double = p1p2.getAngleDeg()

            Dim mWale = HydraulicWalers(WL_Index)

            For i = 0 To listOfJointDistances.Count - 1

                'Set the local Variables
                Dim dist As Double = listOfJointDistances(i)
                Dim mLjoint As JointDimensions

                ' The first joint uses StartJoint, the last uses EndJoint or MainJoint by the same
                ' rule as getPinOffset, and all interior joints use MainJoint.
                If i = 0 Then
                    mLjoint = mWale.StartJoint
                ElseIf i = listOfJointDistances.Count - 1 Then
                    If mWale.EndJointTypeOptionAvailable And Not EndJointUseMainType Then
                        mLjoint = mWale.EndJoint
                    Else
                        mLjoint = mWale.MainJoint
                    End If
                Else
                    mLjoint = mWale.MainJoint

                End If

                Dim Lin As Double = mLjoint.Linner
                Dim Lbase As Double = mLjoint.LbaseFlange
                Dim Lout As Double = mLjoint.Louter
                ' D_pin is already in screen units and serves as the radius of every pin circle
                ' drawn below.
                Dim D_pin As Double = gScale * mLjoint.Dpin * MyI.ConvDX

                ' Side -1 draws the piece before the joint, toward N1, and side +1 the piece after
                ' it. A type of -1 means no piece on that side, so outer joints draw only their
                ' inner side.
                For sideSign = -1 To 1 Step 2 'loop trough each side of the centerline

                    Dim myType As Integer

                    If sideSign = -1 Then
                        If listJointTypeBefore(i) = -1 Then Continue For
                        myType = listJointTypeBefore(i)
                    Else
                        If listJointTypeAfter(i) = -1 Then Continue For
                        myType = listJointTypeAfter(i)
                    End If

                    Dim mBrush As Brush
                    Dim mSection As MOD_SteelBeams.SteelBeam

                    ' The piece type sets the fill and the section whose depth D1 and flange
                    ' thickness tf1 size the joint. Any unlisted type, including 0, uses the main
                    ' section in yellow.
                    Select Case myType
                        Case 1
                            mBrush = System.Drawing.Brushes.Red
                            mSection = mWale.HYDout
                        Case 2
                            mBrush = System.Drawing.Brushes.Yellow
                            mSection = mWale.HYDinn
                        Case 3
                            mBrush = System.Drawing.Brushes.Orange
                            mSection = mWale.TRANS
                        Case Else
                            mBrush = System.Drawing.Brushes.Yellow
                            mSection = mWale.MainSection

                    End Select

                    Dim D1 As Double = mSection.D * MyI.ConvDX
                    Dim tf1 = mSection.tf * MyI.ConvDX
                    Dim gtf As Double = gScale * tf1


                    'startPoint
                    Dim pTemp As sVertexType = p1.themA_deg(angleDeg, dist)


                    ' The shape is chosen by the joint type, not the piece type. A joint type
                    ' outside 0 to 4 draws nothing and adds no path.
                    Select Case mLjoint.Type
                        Case 0
                            '-----------------------------Type 0 start---------------------------
                            Dim bFlange As Double = mWale.MainJoint.Width
                            Dim gbFlange As Double = gScale * bFlange
                            Dim LpinTemp As Double
                            If sideSign = -1 Then
                                If i > 0 Then LpinTemp = dist - listOfJointDistances(i - 1)
                            Else
                                If i < listOfJointDistances.Count - 1 Then LpinTemp = listOfJointDistances(i + 1) - dist

                            End If

                            Dim LbaseTemp As Double = Lbase
                            Dim LoutTemp As Double = Lout
                            ' A transition piece shortens the drawn flange according to its length
                            ' Ltrans. With Lin 0.2, Lbase 0.4 and Lout 0.6: Ltrans 0.1 skips this
                            ' side entirely, 0.3 cuts both lengths to 0.2, 0.5 cuts Lout to 0.4,
                            ' and 0.6 or more keeps them unchanged.
                            If myType = 3 Then
                                If mWale.Ltrans < Lin Then
                                    Exit Select
                                ElseIf mWale.Ltrans < Lbase Then
                                    LoutTemp = Lin
                                    LbaseTemp = Lin
                                ElseIf mWale.Ltrans < Lout Then
                                    LoutTemp = Lbase

                                End If
                            End If


                            ' The flange circle is centred D1 off the centreline on the angle+90
                            ' side, and the plate reaches bFlange either side of that centre. Its
                            ' radius gbFlange is bFlange in screen units.
                            Dim psx As sVertexType = pTemp.themA_deg(angleDeg + 90, D1)

                            Dim Ps2 As sVertexType = getDeepScreenCoord(pTemp.themA_deg(angleDeg + 90, D1), Xo, Yo, grSet)

                            Dim pTemp2 As sVertexType = pTemp.themA_deg(angleDeg + 90, D1 - bFlange)
                            Dim pTemp3 As sVertexType = pTemp.themA_deg(angleDeg + 90, D1 + bFlange)

                            Dim Ps3 As sVertexType = getDeepScreenCoord(pTemp2, Xo, Yo, grSet)
                            Dim Ps4 As sVertexType = getDeepScreenCoord(pTemp3, Xo, Yo, grSet)

                            ' Stepping tf1 toward angle-90 moves back toward the centreline, which
                            ' gives the flange thickness of the outline.
                            Dim pTempB As sVertexType = pTemp2.themA_deg(angleDeg - 90, tf1)
                            Dim Ps9 As sVertexType = getDeepScreenCoord(pTempB, Xo, Yo, grSet)

                            'the webNodes
                            Dim pInn As sVertexType = pTemp2.themA_deg(angleDeg, sideSign * Lin)
                            Dim Pn1 As sVertexType = getDeepScreenCoord(pInn, Xo, Yo, grSet)
                            Dim pTempN As sVertexType = pInn.themA_deg(angleDeg - 90, tf1)
                            Dim Pn2 As sVertexType = getDeepScreenCoord(pTempN, Xo, Yo, grSet)


                            Dim pTemp4 As sVertexType = psx.themA_deg(angleDeg, sideSign * LbaseTemp)
                            Dim pTemp5 As sVertexType = psx.themA_deg(angleDeg, sideSign * LoutTemp)

                            Dim Ps6 As sVertexType = getDeepScreenCoord(pTemp4, Xo, Yo, grSet) 'baseFlange NODES
                            Dim Ps7 As sVertexType = getDeepScreenCoord(pTemp5, Xo, Yo, grSet) 'baseFlange NODES

                            Dim pTempB1 As sVertexType = pTemp4.themA_deg(angleDeg - 90, tf1)
                            Dim pTempB2 As sVertexType = pTemp5.themA_deg(angleDeg - 90, tf1)

                            Dim Ps13 As sVertexType = getDeepScreenCoord(pTempB1, Xo, Yo, grSet)
                            Dim Ps14 As sVertexType = getDeepScreenCoord(pTempB2, Xo, Yo, grSet)
                            Dim pTemp6 As sVertexType = pTemp3.themA_deg(angleDeg, sideSign * LoutTemp)
                            'BASE flange points
                            Dim Ps10 As sVertexType = getDeepScreenCoord(pTemp6, Xo, Yo, grSet)
                            Dim circleRect As New RectangleF(Ps2.x - gbFlange, Ps2.y - gbFlange, gbFlange * 2, gbFlange * 2)

                            ' myGraph is the painted plate outline. pinGraph holds guide lines
                            ' that are only stroked and then disposed, so only myGraph is
                            ' returned.
                            Dim myGraph As New Drawing2D.GraphicsPath
                            myGraph.AddLine(New PointF(Ps3.x, Ps3.y), New PointF(Ps9.x, Ps9.y))
                            myGraph.AddLine(New PointF(Ps9.x, Ps9.y), New PointF(Pn2.x, Pn2.y))
                            myGraph.AddLine(New PointF(Ps13.x, Ps13.y), New PointF(Ps14.x, Ps14.y))
                            myGraph.AddLine(New PointF(Ps10.x, Ps10.y), New PointF(Ps4.x, Ps4.y))
                            Dim pinGraph As New Drawing2D.GraphicsPath
                            pinGraph.AddLine(New PointF(Ps3.x, Ps3.y), New PointF(Pn1.x, Pn1.y))
                            pinGraph.AddLine(New PointF(Ps6.x, Ps6.y), New PointF(Ps7.x, Ps7.y))


                            ' The circle is painted first, so the plate filled afterwards paints
                            ' over it where they overlap. Each fill precedes its black outline so
                            ' the edge stays visible.
                            surf.FillEllipse(mBrush, circleRect)
                            surf.DrawEllipse(Pens.Black, circleRect)

                            surf.FillPath(mBrush, myGraph)
                            surf.DrawPath(Pens.Black, myGraph)

                            surf.DrawPath(Pens.Black, pinGraph)
                            pinGraph.Dispose()


                            myGraph.CloseFigure()

                            returnPaths.Add(myGraph)

                            ' The pin is drawn once per joint: on the after side, or on the before
                            ' side when no piece follows the joint.
                            If sideSign = 1 Or listJointTypeAfter(i) = -1 Then
                                surf.FillEllipse(Brushes.Gray, New RectangleF(Ps2.x - D_pin, Ps2.y - D_pin, D_pin * 2, D_pin * 2))
                                surf.DrawEllipse(Pens.Black, New RectangleF(Ps2.x - D_pin, Ps2.y - D_pin, D_pin * 2, D_pin * 2))

                            End If
                            '-----------------------------Type 0 end---------------------------
                        Case 1

                            ' A half joint places its pin midway across the wale, D1/2 off the
                            ' centreline, in line with the halved width used in getPinOffset.
                            Dim pTempHalf1 As sVertexType = pTemp.themA_deg(angleDeg + 90, D1 / 2)
                            Dim ps1 As sVertexType = pTemp.themA_deg(angleDeg + 90, D1)

                            Dim Ps0 As sVertexType = getDeepScreenCoord(pTempHalf1, Xo, Yo, grSet)

                            Dim ps1HYD As New slineType(pTemp, ps1, "0", "ByLayer")
                            ' ps1HYD crosses the wale from the centreline to depth D1. Its offsets
                            ' slide it along the axis by Lbase, Lin and Lout, each scaled by
                            ' sideSign, so the two sides mirror each other.
                            Dim ps1HYD2 As slineType = ps1HYD.calcOffset(-Lbase * sideSign)
                            Dim ps1Lin As slineType = ps1HYD2.calcOffset(Lin * sideSign)
                            Dim ps1Lout As slineType = ps1HYD2.calcOffset(Lout * sideSign)

                            ' The Lout line is split at one third and two thirds of its length to
                            ' give two intermediate outline points.
                            Dim ps1InnPoint1 = ps1Lout.getPointAtDistanceFraction(0.3333333333333333)
                            Dim ps1InnPoint2 = ps1Lout.getPointAtDistanceFraction(0.6666666666666666)

                            Dim Ps1_1 As sVertexType = getDeepScreenCoord(ps1HYD2.vertex(0), Xo, Yo, grSet)
                            Dim Ps1_2 As sVertexType = getDeepScreenCoord(ps1HYD2.vertex(1), Xo, Yo, grSet)
                            Dim Ps1L1_1 As sVertexType = getDeepScreenCoord(ps1Lin.vertex(0), Xo, Yo, grSet)
                            Dim Ps1L1_2 As sVertexType = getDeepScreenCoord(ps1Lin.vertex(1), Xo, Yo, grSet)

                            Dim Pn1 = getDeepScreenCoord(ps1InnPoint1, Xo, Yo, grSet)
                            Dim Pn2 = getDeepScreenCoord(ps1InnPoint2, Xo, Yo, grSet)


                            Dim halfGraph As New Drawing2D.GraphicsPath
                            halfGraph.AddLine(New PointF(Ps1_2.x, Ps1_2.y), New PointF(Ps1_1.x, Ps1_1.y)) 'Inner WEB FLANGE
                            halfGraph.AddLine(New PointF(Ps1L1_1.x, Ps1L1_1.y), New PointF(Pn1.x, Pn1.y))
                            halfGraph.AddLine(New PointF(Pn2.x, Pn2.y), New PointF(Ps1L1_2.x, Ps1L1_2.y))
                            halfGraph.AddLine(New PointF(Ps1L1_2.x, Ps1L1_2.y), New PointF(Ps1_2.x, Ps1_2.y))

                            surf.FillPath(mBrush, halfGraph)
                            surf.DrawPath(Pens.Black, halfGraph)

                            ' Unlike types 0 and 2, this pin is drawn on every drawn side, both
                            ' times at the same point.
                            surf.FillEllipse(Brushes.Gray, New RectangleF(Ps0.x - D_pin, Ps0.y - D_pin, D_pin * 2, D_pin * 2))
                            surf.DrawEllipse(Pens.Black, New RectangleF(Ps0.x - D_pin, Ps0.y - D_pin, D_pin * 2, D_pin * 2))

                            returnPaths.Add(halfGraph)

                            Exit Select
                        '----------Joint of Type 2 Start----------------

                        Case 2
                            ' A type 2 joint carries two pins PinOffset apart, centred on the
                            ' joint at mid-flange, D1 + bFlange/2 off the centreline. This mirrors
                            ' the half-width and half-PinOffset terms in getPinOffset.
                            Dim LpinTemp As Double = mLjoint.PinOffset
                            Dim bFlange As Double = mWale.MainJoint.Width

                            Dim ps1 As sVertexType = pTemp.themA_deg(angleDeg + 90, D1)
                            Dim ps1Half As sVertexType = pTemp.themA_deg(angleDeg + 90, D1 + (bFlange / 2))
                            Dim ps2 As sVertexType = pTemp.themA_deg(angleDeg + 90, D1 + bFlange)

                            Dim ps3 As sVertexType = ps1Half.themA_deg(angleDeg, LpinTemp / 2)
                            Dim ps4 As sVertexType = ps1Half.themA_deg(angleDeg, -LpinTemp / 2)

                            Dim ps3s As sVertexType = getDeepScreenCoord(ps3, Xo, Yo, grSet)
                            Dim ps4s As sVertexType = getDeepScreenCoord(ps4, Xo, Yo, grSet)

                            ' The line across the flange, from D1 to D1 + bFlange, is slid along
                            ' the axis by Lout and then back by Lin and by Lbase, all scaled by
                            ' sideSign.
                            Dim ps2line As New slineType(ps1, ps2, "0", "ByLayer")
                            Dim ps2lineLOutt As slineType = ps2line.calcOffset(Lout * sideSign)
                            Dim ps2LoutLin As slineType = ps2lineLOutt.calcOffset(-Lin * sideSign)
                            Dim ps2LoutLbase As slineType = ps2lineLOutt.calcOffset(-Lbase * sideSign)

                            Dim ps2Base1 As sVertexType = getDeepScreenCoord(ps2LoutLbase.vertex(0), Xo, Yo, grSet)
                            Dim ps2Base2 As sVertexType = getDeepScreenCoord(ps2LoutLbase.vertex(1), Xo, Yo, grSet)
                            Dim ps2Lin1 As sVertexType = getDeepScreenCoord(ps2LoutLin.vertex(0), Xo, Yo, grSet)
                            Dim ps2Lin2 As sVertexType = getDeepScreenCoord(ps2LoutLin.vertex(1), Xo, Yo, grSet)
                            Dim ps2Lout1 As sVertexType = getDeepScreenCoord(ps2lineLOutt.vertex(0), Xo, Yo, grSet)
                            Dim ps2Lout2 As sVertexType = getDeepScreenCoord(ps2lineLOutt.vertex(1), Xo, Yo, grSet)

                            Dim halfGraph As New Drawing2D.GraphicsPath
                            halfGraph.AddLine(New PointF(ps2Lout1.x, ps2Lout1.y), New PointF(ps2Lout2.x, ps2Lout2.y)) 'INNER OT BOTTOM FLANGE

                            halfGraph.AddLine(New PointF(ps2Base2.x, ps2Base2.y), New PointF(ps2Lin1.x, ps2Lin1.y)) 'INNER IN BOTTOM FLANGE


                            halfGraph.AddLine(New PointF(ps2Lin1.x, ps2Lin1.y), New PointF(ps2Lout1.x, ps2Lout1.y)) 'END WEB


                            surf.FillPath(mBrush, halfGraph)
                            surf.DrawPath(Pens.Black, halfGraph)
                            halfGraph.CloseFigure()
                            returnPaths.Add(halfGraph)

                            ' The pin pair follows the same once-per-joint rule as the type 0 pin.
                            If sideSign = 1 Or listJointTypeAfter(i) = -1 Then
                                surf.FillEllipse(Brushes.Gray, New RectangleF(ps3s.x - D_pin, ps3s.y - D_pin, D_pin * 2, D_pin * 2))
                                surf.DrawEllipse(Pens.Black, New RectangleF(ps3s.x - D_pin, ps3s.y - D_pin, D_pin * 2, D_pin * 2))

                                surf.FillEllipse(Brushes.Gray, New RectangleF(ps4s.x - D_pin, ps4s.y - D_pin, D_pin * 2, D_pin * 2))
                                surf.DrawEllipse(Pens.Black, New RectangleF(ps4s.x - D_pin, ps4s.y - D_pin, D_pin * 2, D_pin * 2))

                            End If
                            Exit Select

                        Case 4
                            Dim Lpin4 As Double = mLjoint.PinOffset
                            ' Lfre is the part of Lin beyond the pin offset; for example, Lin 0.5
                            ' and PinOffset 0.2 give 0.3.
                            Dim Lfre As Double = Lin - Lpin4

                            Dim p2_Lin_pin As sVertexType = pTemp.themA_deg(angleDeg, -Lfre * sideSign)
                            Dim p2_Lin_d1 As sVertexType = pTemp.themA_deg(angleDeg, Lpin4 * sideSign)
                            Dim p2_Bout As sVertexType = pTemp.themA_deg(angleDeg, Lfre * sideSign)
                            Dim p2_Lout As sVertexType = pTemp.themA_deg(angleDeg, (Lout + Lfre) * sideSign)

                            ' Turning by angle - 90*sideSign and stepping a distance multiplied by
                            ' -sideSign points to the angle+90 side for both signs. Both sides of
                            ' a type 4 joint therefore rise on the same side of the centreline
                            ' while mirroring along it.
                            Dim p1Temp As sVertexType = p2_Lin_pin.themA_deg(angleDeg - (90 * sideSign), -Lbase * sideSign)
                            Dim p2Temp As sVertexType = p2_Lin_d1.themA_deg(angleDeg - (90 * sideSign), -D1 * sideSign)
                            Dim p3Temp As sVertexType = p2_Bout.themA_deg(angleDeg - (90 * sideSign), -(D1 + Lout) * sideSign)
                            Dim p7Temp As sVertexType = p2_Bout.themA_deg(angleDeg - (90 * sideSign), -Lbase * sideSign)
                            Dim p9Temp As sVertexType = p2_Lout.themA_deg(angleDeg - (90 * sideSign), -D1 * sideSign)

                            Dim p10S As sVertexType = getDeepScreenCoord(p2_Lin_pin, Xo, Yo, grSet)
                            Dim p0s As sVertexType = getDeepScreenCoord(p2_Lin_d1, Xo, Yo, grSet)
                            Dim Ps2 As sVertexType = getDeepScreenCoord(p2Temp, Xo, Yo, grSet)
                            Dim pout2s As sVertexType = getDeepScreenCoord(p9Temp, Xo, Yo, grSet)
                            Dim p3s As sVertexType = getDeepScreenCoord(p3Temp, Xo, Yo, grSet)
                            Dim p7s As sVertexType = getDeepScreenCoord(p7Temp, Xo, Yo, grSet)
                            Dim Ps3 As sVertexType = getDeepScreenCoord(p1Temp, Xo, Yo, grSet)

                            Dim typeFgraph As New Drawing2D.GraphicsPath
                            typeFgraph.AddLine(New PointF(p10S.x, p10S.y), New PointF(Ps3.x, Ps3.y))
                            typeFgraph.AddLine(New PointF(p7s.x, p7s.y), New PointF(p3s.x, p3s.y))
                            typeFgraph.AddLine(New PointF(pout2s.x, pout2s.y), New PointF(Ps2.x, Ps2.y))
                            typeFgraph.AddLine(New PointF(p0s.x, p0s.y), New PointF(p10S.x, p10S.y))

                            surf.FillPath(mBrush, typeFgraph)
                            surf.DrawPath(Pens.Black, typeFgraph)

                            typeFgraph.CloseFigure()
                            returnPaths.Add(typeFgraph)

                            ' The pin sits the joint Width off the centreline, the same width
                            ' getPinOffset uses for types 3 and 4; like type 3, it is drawn on
                            ' every drawn side.
                            Dim pText As sVertexType = pTemp.themA_deg(angleDeg + 90, mLjoint.Width)
                            Dim ps9 As sVertexType = getDeepScreenCoord(pText, Xo, Yo, grSet)
                            surf.FillEllipse(Brushes.Gray, New RectangleF(ps9.x - D_pin, ps9.y - D_pin, D_pin * 2, D_pin * 2))
                            surf.DrawEllipse(Pens.Black, New RectangleF(ps9.x - D_pin, ps9.y - D_pin, D_pin * 2, D_pin * 2))


                            Exit Select
                        Case 3
                            ' The outline starts from a cross line of length Lbase from the
                            ' centreline. That line is slid along the axis by PinOffset and then
                            ' by Lin, each scaled by sideSign.
                            Dim Lpin3 As Double = mLjoint.PinOffset

                            Dim ptextT As sVertexType = pTemp.themA_deg(angleDeg + 90, mLjoint.Width)
                            Dim ptextTLine As New slineType(pTemp, pTemp.themA_deg(angleDeg + 90, Lbase), "0", "ByLayer")
                            Dim ptextTLine2 As slineType = ptextTLine.calcOffset(-Lpin3 * sideSign)
                            Dim ptextTLine3 As slineType = ptextTLine2.calcOffset(Lin * sideSign)
                            Dim p2s As sVertexType = getDeepScreenCoord(ptextTLine2.vertex(0), Xo, Yo, grSet)
                            Dim p3s As sVertexType = getDeepScreenCoord(ptextTLine2.vertex(1), Xo, Yo, grSet)
                            Dim p3sIN3 As sVertexType = getDeepScreenCoord(ptextTLine3.vertex(0), Xo, Yo, grSet)
                            Dim p3sOUT3 As sVertexType = getDeepScreenCoord(ptextTLine3.vertex(1), Xo, Yo, grSet)

                            Dim typeT As New Drawing2D.GraphicsPath

                            typeT.AddLine(New PointF(p2s.x, p2s.y), New PointF(p3s.x, p3s.y))
                            typeT.AddLine(New PointF(p3sOUT3.x, p3sOUT3.y), New PointF(p3sIN3.x, p3sIN3.y))
                            typeT.AddLine(New PointF(p3sIN3.x, p3sIN3.y), New PointF(p2s.x, p2s.y))
                            surf.FillPath(mBrush, typeT)
                            surf.DrawPath(Pens.Black, typeT)
                            typeT.CloseFigure()
                            returnPaths.Add(typeT)
                            Dim ptextTs As sVertexType = getDeepScreenCoord(ptextT, Xo, Yo, grSet)
                            surf.FillEllipse(Brushes.Gray, New RectangleF(ptextTs.x - D_pin, ptextTs.y - D_pin, D_pin * 2, D_pin * 2))
                            surf.DrawEllipse(Pens.Black, New RectangleF(ptextTs.x - D_pin, ptextTs.y - D_pin, D_pin * 2, D_pin * 2))

                            Exit Select

                    End Select
                Next
            Next

            Return returnPaths
        End Function


    End Class


End Module
