Imports VALRANO.CalnotoCad
Imports DeepEx2.MOD_DesignSections

Namespace CalnotoCad
Partial Friend Class encapSteelBeam


    ''' <summary>
    ''' Every dimension of this beam goes through parentDS.convDXtoBig before it is mixed with
    ''' drawing coordinates.
    ''' </summary>
    Friend thisBeam As MOD_SteelBeams.SteelBeam
    Dim supportBlock As VALRANO.calnotoCad.classEntitiesCollection = New VALRANO.calnotoCad.classEntitiesCollection


    Sub New(ByRef beam As MOD_SteelBeams.SteelBeam)

        thisBeam = beam

    End Sub

    ''' <summary>
    ''' Renders a steel beam section into a graphic block 
    ''' </summary>
    ''' <param name="blck">The block where it is rendered into</param>
    ''' <param name="parentDS">The parent Design Section</param>
    ''' <param name="startX">The X coordinate of the cut centre</param>
    ''' <param name="startZ">The Z coordinate of the cut centre (X - actual section width distance)</param>
    ''' <param name="rotation">the rotation of the beam (90 deg = along the X axis)</param>
    ''' <param name="beamLength">the length of the beam centre line</param>
    ''' <param name="cutOffLength">The maximum depth of the section to be drawn (must be lower than beamLength</param>
    ''' <returns>nothing </returns>
    ''' 
    Friend Function renderWithCuts(ByRef blck As VALRANO.calnotoCad.classEntitiesCollection, ByRef parentDS As encapDesignSection, startX As Double, startZ As Double, rotation As Double, beamLength As Double, cutOffLength As Double, layerName As String, Optional ByVal startCutAngle As Double = 90, Optional endCutAngle As Double = 90)

        ' First creates the simple block
        Dim newDrawingBlock As New VALRANO.calnotoCad.sSimpleBlock(layerName, "ByLayer")

        ' The beam is drawn into its own simple block and added to blck only once complete, so it
        ' stays one block on layerName.
        renderWithCutsSimple(newDrawingBlock, parentDS, startX, startZ, rotation, beamLength, cutOffLength, layerName, startCutAngle, endCutAngle)

        blck.addSimpleBlock(newDrawingBlock)

    End Function

    ''' <summary>
    ''' Renders a steel beam section into a simple block 
    ''' </summary>
    ''' <param name="simpleBlock">The simple block where it is rendered into</param>
    ''' <param name="parentDS">The parent Design Section</param>
    ''' <param name="startX">The X coordinate of the cut centre</param>
    ''' <param name="startZ">The Z coordinate of the cut centre (X - actual section width distance)</param>
    ''' <param name="rotation">the rotation of the beam (90 deg = along the X axis)</param>
    ''' <param name="beamLength">the length of the beam centre line</param>
    ''' <param name="cutOffLength">The maximum depth of the section to be drawn (must be lower than beamLength</param>
    ''' <returns>nothing </returns>
    ''' 
    Friend Function renderWithCutsSimple(ByRef simpleBlock As VALRANO.calnotoCad.sSimpleBlock, ByRef parentDS As encapDesignSection, startX As Double, startZ As Double, rotation As Double, beamLength As Double, cutOffLength As Double, layerName As String, Optional ByVal startCutAngle As Double = 90, Optional endCutAngle As Double = 90)

        ' First sets up the end cut beam length and angles tp sections to start from the lowest point of the section and cut upwards
        Dim withEndCut As Boolean
        Dim endCutDistance, newEndCutAngle As Double
        ' The cut-off only applies when it is positive and shorter than beamLength times
        ' |sin(startCutAngle)|. For beamLength 10 that limit is 10 at 90° and 5 at 30°. Zero or
        ' negative values draw the full length. A start angle of 0 or 180 makes the limit zero, so
        ' no cut-off is taken and the division below never meets a zero sine.
        If (cutOffLength > 0) And (cutOffLength < beamLength * Math.Abs(Math.Sin(Math.PI * startCutAngle / 180))) Then
            ' sets endcut as cuftoff
            withEndCut = True
            endCutDistance = cutOffLength
            newEndCutAngle = endCutAngle
            If startCutAngle <> 90 Then
                ' A sloped start turns the cut-off depth into a length along the axis, e.g.
                ' cutOffLength 3 with startCutAngle 30 gives 3 / 0.5 = 6.
                endCutDistance = endCutDistance / (Math.Abs(Math.Sin(Math.PI * startCutAngle / 180)))
            End If

        Else
            withEndCut = False
            ' Without a cut-off the beam runs its full length and is closed by a straight end line
            ' instead of a break mark.
            endCutDistance = beamLength
            newEndCutAngle = endCutAngle
        End If


        ' Then gets coordinates 
        Dim startPt, endPt As VALRANO.calnotoCad.sVertexType
        startPt = New VALRANO.calnotoCad.sVertexType(startX, startZ, 0)
        ' endPt marks the end of the drawn length, which is shorter than the beam when a cut-off
        ' applies.
        endPt = startPt.themA_deg(rotation, endCutDistance)

        ' Then calculates cut lines
        Dim startCutEnd, endCutEnd As VALRANO.calnotoCad.sVertexType
        Dim Dsection As Double
        Dsection = parentDS.convDXtoBig(Me.thisBeam.D)
        startCutEnd = startPt.themA_deg(startCutAngle, Dsection / 2)
        endCutEnd = endPt.themA_deg(newEndCutAngle, Dsection / 2)

        Dim startCutLine, endCutLine As VALRANO.calnotoCad.slineType
        startCutLine = New VALRANO.calnotoCad.slineType(startPt, startCutEnd, "0", "ByLayer")
        endCutLine = New VALRANO.calnotoCad.slineType(endPt, endCutEnd, "0", "ByLayer")

        ' Creates momentum cut line
        Dim startCutMomentum, endCutMomentum As VALRANO.calnotoCad.sVertexType
        Dim startBeamWidth As VALRANO.calnotoCad.slineType
        Dim endBeamWidth As VALRANO.calnotoCad.slineType

        ' now creates extensions of the beam width
        startCutMomentum = startPt.themA_deg(rotation + 90, Dsection / 2)
        ' Beam edges lie Dsection / 2 either side of the centre line and run for endCutDistance.
        startBeamWidth = New VALRANO.calnotoCad.slineType(startCutMomentum, startCutMomentum.themA_deg(rotation, endCutDistance), "0", "ByLayer")
        endCutMomentum = startPt.themA_deg(rotation - 90, Dsection / 2)
        endBeamWidth = New VALRANO.calnotoCad.slineType(endCutMomentum, endCutMomentum.themA_deg(rotation, endCutDistance), "0", "ByLayer")

        ' Now calculates intersection with beam depth
        Dim resultIntersectStart1, resultIntersectStart2 As VALRANO.calnotoCad.sVertexType
        ' These are the corners of the start cut, joined below by the web line.
        resultIntersectStart1 = startBeamWidth.calcIntersectionWithLine(startCutLine)
        resultIntersectStart2 = endBeamWidth.calcIntersectionWithLine(startCutLine)

        Dim resultIntersectEnd1, resultIntersectEnd2 As VALRANO.calnotoCad.sVertexType
        resultIntersectEnd1 = startBeamWidth.calcIntersectionWithLine(endCutLine)
        resultIntersectEnd2 = endBeamWidth.calcIntersectionWithLine(endCutLine)


        'now draws cut lines and intersections
        Dim startBWdup, endBWdup As VALRANO.calnotoCad.slineType
        ' These are separate lines from startBeamWidth and endBeamWidth, which were used for the
        ' intersections above.
        startBWdup = New VALRANO.calnotoCad.slineType(startCutMomentum, startCutMomentum.themA_deg(rotation, endCutDistance), "0", "ByLayer")
        endBWdup = New VALRANO.calnotoCad.slineType(endCutMomentum, endCutMomentum.themA_deg(rotation, endCutDistance), "0", "ByLayer")

        'Then draws lines
        simpleBlock.addEntity(startBWdup.calcExtendtoMeetLines(startCutLine, endCutLine), True).layer = layerName
        simpleBlock.addEntity(endBWdup.calcExtendtoMeetLines(startCutLine, endCutLine), True).layer = layerName

        ' DRAW WEB LINES
        simpleBlock.addEntity(New VALRANO.calnotoCad.slineType(resultIntersectStart1, resultIntersectStart2, "0", "ByLayer"), True).layer = layerName

        ' now draw the end section
        If withEndCut = False Then
            simpleBlock.addEntity(New VALRANO.calnotoCad.slineType(resultIntersectEnd1, resultIntersectEnd2, "0", "ByLayer"), True).layer = layerName
        Else

            If Me.thisBeam.Type = CalnotoCad.encapSteelBeam.ENUM_STEELBEAM.CHS Then

                ' Draws the break mark of the tube
                Dim midPoint As VALRANO.calnotoCad.sVertexType
                midPoint = New VALRANO.calnotoCad.slineType(resultIntersectEnd1, resultIntersectEnd2, "0", "ByLayer").getMidPoint()

                Dim breakLine As VALRANO.calnotoCad.sPolylineType
                breakLine = New VALRANO.calnotoCad.sPolylineType(layerName, "ByLayer")

                Dim bulgeFactor As Double
                bulgeFactor = 0.25

                Dim brk1, brk2, brk3, brk4 As VALRANO.calnotoCad.sPolylineVertexType
                ' The bulges alternate in sign, so the arcs from resultIntersectEnd1 to
                ' resultIntersectEnd2 swing opposite ways. The last arc, back to midPoint, closes
                ' a loop on the second half, forming the tube break mark.
                brk1 = New VALRANO.calnotoCad.sPolylineVertexType(resultIntersectEnd1, 0) With {.bulge = bulgeFactor}
                brk2 = New VALRANO.calnotoCad.sPolylineVertexType(midPoint, 0) With {.bulge = -bulgeFactor}
                brk3 = New VALRANO.calnotoCad.sPolylineVertexType(resultIntersectEnd2, 0) With {.bulge = -bulgeFactor}
                brk4 = New VALRANO.calnotoCad.sPolylineVertexType(midPoint, 0)

                breakLine.addVertex(brk1)
                breakLine.addVertex(brk2)
                breakLine.addVertex(brk3)
                breakLine.addVertex(brk4)

                simpleBlock.addEntity(breakLine, True)
            Else

                'Works out the cut depth
                Dim cutDepth As Double
                ' The zigzag scales with the section depth: D = 300 gives cutDepth 100, legs of
                ' 200 along the cut line and diagonal legs of 66.
                cutDepth = Dsection / 3

                ' The sign of the end cut angle decides which edge the zigzag starts from, so cuts
                ' leaning either way give the same figure.
                If newEndCutAngle > 0 Then
                    startCutMomentum = resultIntersectEnd1.themA_deg(newEndCutAngle, cutDepth)
                    endCutMomentum = resultIntersectEnd2.themA_deg(newEndCutAngle - 180, cutDepth)
                Else
                    startCutMomentum = resultIntersectEnd2.themA_deg(newEndCutAngle, cutDepth)
                    endCutMomentum = resultIntersectEnd1.themA_deg(newEndCutAngle - 180, cutDepth)
                End If

                Dim stressLine As VALRANO.calnotoCad.sPolylineType
                stressLine = New VALRANO.calnotoCad.sPolylineType(layerName, "ByLayer")

                Dim ar1, ar2, ar5, ar6 As VALRANO.calnotoCad.sVertexType
                ar1 = startCutMomentum.themA_deg(newEndCutAngle - 180, cutDepth * 2)
                ar2 = ar1.themA_deg(newEndCutAngle - 120, cutDepth * 0.66)

                ar5 = endCutMomentum.themA_deg(newEndCutAngle, cutDepth * 2)
                ar6 = ar5.themA_deg(newEndCutAngle + 60, cutDepth * 0.66)

                stressLine.addVertex(startCutMomentum)
                stressLine.addVertex(ar1)
                stressLine.addVertex(ar2)
                stressLine.addVertex(ar6)
                stressLine.addVertex(ar5)
                stressLine.addVertex(endCutMomentum)

                simpleBlock.addEntity(stressLine, True)
            End If
        End If


        ' DRAW STIFFENER FOR WIDE FLANGES
        Dim stiffenerType As String = "Dash"
        ' Types without a case here, such as PIP, keep this at 0, so both insulation lines below
        ' fall on the beam centre line.
        Dim stiffenerDistance As Double

        Select Case Me.thisBeam.Type
            Case CalnotoCad.encapSteelBeam.ENUM_STEELBEAM.IPE
                If Me.thisBeam.IsFlat Then
                    stiffenerDistance = parentDS.convDXtoBig(Me.thisBeam.tw) / 2
                Else
                    stiffenerDistance = Dsection / 2 - parentDS.convDXtoBig(Me.thisBeam.tf)
                    stiffenerType = "Continuous"
                End If
            Case CalnotoCad.encapSteelBeam.ENUM_STEELBEAM.CHS
                stiffenerDistance = Dsection / 2 - parentDS.convDXtoBig(Me.thisBeam.tP)
            Case CalnotoCad.encapSteelBeam.ENUM_STEELBEAM.SHS
                stiffenerDistance = Dsection / 2 - parentDS.convDXtoBig(Me.thisBeam.tw)
        End Select

        ' Angles are in degrees, and stiffenerSize is read with the same index, so both arrays
        ' must keep the same length.
        Dim stiffenerAt() As Integer = {10, 20, 35, 50, 75}

        Dim stiffenerSize() As Double = {0.04, 0.057, 0.095, 0.125, 0.1}

        ' With Beam centre line it adds lines depending on stiffness and according to stiff at values

        ' Calculates beam centre line
        Dim centreBeamLine As VALRANO.calnotoCad.slineType
        ' Cylinder shading lines are drawn only for round tubes.
        If Me.thisBeam.Type = CalnotoCad.encapSteelBeam.ENUM_STEELBEAM.CHS Then
            centreBeamLine = New VALRANO.calnotoCad.slineType(startPt, endPt, layerName, "ByLayer")

            ' First cycles along the stiffener at lengths
            For k As Integer = 0 To stiffenerAt.Length - 1
                Dim hLength As Double
                ' Lines sit at the projected position stiffenerDistance * cos(angle) either side
                ' of the axis. stiffenerDistance 100 gives 98.5, 94.0, 81.9, 64.3 and 25.9,
                ' crowding towards the edges like the shading of a cylinder.
                hLength = stiffenerDistance * Math.Cos(Math.PI * stiffenerAt(k) / 180)
                ' Works out position along centre line
                Dim P1, P2, EP1, EP2 As VALRANO.calnotoCad.slineType
                P1 = centreBeamLine.calcOffset(hLength)
                P2 = centreBeamLine.calcOffset(-hLength)
                'Then extends to the cut lines
                EP1 = P1.calcExtendtoMeetLines(startCutLine, endCutLine)
                EP2 = P2.calcExtendtoMeetLines(startCutLine, endCutLine)

                'Then sets actual location of stiffener 
                Dim sinAngle As Double
                sinAngle = Math.Abs(Math.Sin(Math.PI * newEndCutAngle / 180))
                If withEndCut = True Then
                    ' With a cut-off, EP1's far end moves back and EP2's moves forward by
                    ' stiffenerSize(k) * stiffenerDistance / sinAngle, staggering the shading
                    ' lines against the break mark. An end cut at 0 or 180 makes sinAngle 0, and
                    ' the shift becomes infinite rather than raising an error.
                    EP1.vertex(1) = EP1.vertex(1).themA_deg(-rotation, stiffenerSize(k) * stiffenerDistance / sinAngle)
                    EP2.vertex(1) = EP2.vertex(1).themA_deg(-rotation, -stiffenerSize(k) * stiffenerDistance / sinAngle)
                End If

                'Then adds to the drawing
                simpleBlock.addEntity(EP1, True)
                simpleBlock.addEntity(EP2, True)

            Next


        End If

        ' Now draws the insulation lines
        Dim inOut1, inOut2 As VALRANO.calnotoCad.sVertexType
        ' These lines are drawn for every section type at ±stiffenerDistance from the axis, using
        ' stiffenerType as the line type.
        inOut1 = startPt.themA_deg(rotation + 90, stiffenerDistance)
        inOut2 = startPt.themA_deg(rotation - 90, stiffenerDistance)


        Dim insulationOut1, insulationOut2 As VALRANO.calnotoCad.slineType
        insulationOut1 = New VALRANO.calnotoCad.slineType(inOut1, inOut1.themA_deg(rotation, endCutDistance), "0", "ByLayer")
        insulationOut2 = New VALRANO.calnotoCad.slineType(inOut2, inOut2.themA_deg(rotation, endCutDistance), "0", "ByLayer")

        ' Adds entity
        With simpleBlock.addEntity(insulationOut1.calcExtendtoMeetLines(startCutLine, endCutLine), True)
            .layer = layerName
            .lineType = stiffenerType
        End With


        With simpleBlock.addEntity(insulationOut2.calcExtendtoMeetLines(startCutLine, endCutLine), True)
            .layer = layerName
            .lineType = stiffenerType
        End With

    End Function


    ''' <summary>
    ''' Renders a beam section in a block coming from a Design Section definition file.
    ''' </summary>
    ''' <param name="blck"></param>
    ''' <param name="parentDS">The parent Design Section where the units specified</param>
    ''' <param name="startX">The X offset of the centre of rotation</param>
    ''' <param name="startZ">The Z offset of the centre of the rotation</param>
    ''' <param name="rotation">The rotation angle of the beam normal</param>
    ''' <returns></returns>
    Friend Function renderSection(ByRef blck As VALRANO.calnotoCad.classEntitiesCollection, ByRef parentDS As encapDesignSection, startX As Double, startZ As Double, rotation As Double, layerName As String)

        ' This sub receives the design section block and the design section
        ' and renders the section

        ' First gets the section units
        Dim Dsection, BfSection, Tf, Tw, Tp As Double
        Dsection = parentDS.convDXtoBig(Me.thisBeam.D)
        BfSection = parentDS.convDXtoBig(Me.thisBeam.bf)
        Tf = parentDS.convDXtoBig(Me.thisBeam.tf)
        Tw = parentDS.convDXtoBig(Me.thisBeam.tw)
        Tp = parentDS.convDXtoBig(Me.thisBeam.tP)
        ' Then gets the X and Z coordinates
        Dim centerPoint As VALRANO.calnotoCad.sVertexType
        centerPoint = New VALRANO.calnotoCad.sVertexType(startX, startZ, 0)

        ' Then calculates the lines according to the rotation angle
        Dim axisA1, axisA2 As VALRANO.calnotoCad.sVertexType
        ' The main axis runs through (startX, startZ) along rotation for the full depth.
        ' secondAxis crosses it at axisA1, so offsets of Dsection from secondAxis reach the other
        ' end, and every shape stays centred on the given point.
        axisA1 = centerPoint.themA_deg(rotation, -Dsection / 2)
        axisA2 = centerPoint.themA_deg(rotation, Dsection / 2)

        Dim midLineA1, midLineA2 As VALRANO.calnotoCad.sVertexType
        midLineA1 = axisA1.themA_deg(rotation - 90, BfSection / 2)
        midLineA2 = axisA1.themA_deg(rotation + 90, BfSection / 2)

        Dim mainAxis As VALRANO.calnotoCad.slineType
        mainAxis = New VALRANO.calnotoCad.slineType(axisA1, axisA2, "0", "ByLayer")
        mainAxis.layer = layerName

        Dim secondAxis As VALRANO.calnotoCad.slineType
        secondAxis = New VALRANO.calnotoCad.slineType(midLineA2, midLineA1, "0", "ByLayer")
        secondAxis.layer = layerName


        'With These two main axis calculate section


        ' Renders the section depending on the section type
        Dim profileOK As Boolean = True

        Select Case Me.thisBeam.Type

            Case encapSteelBeam.ENUM_STEELBEAM.IPE
                'if it is of IPE-Like type
                Dim flange1, flange2, flange3, web1, web2, stif1, stif3 As VALRANO.calnotoCad.slineType

                ' flange1 is the outer flange at full depth, and secondAxis itself is the other
                ' outer flange. flange2 and flange3 are the inner faces, Tf in from each end.
                flange1 = secondAxis.calcOffset(Dsection)
                flange2 = secondAxis.calcOffset(Dsection - Tf)
                flange3 = secondAxis.calcOffset(Tf)

                web1 = mainAxis.calcOffset(Tw / 2)
                web2 = mainAxis.calcOffset(-Tw / 2)

                ' The flange tips lie at ±BfSection / 2. Each tip is drawn in two pieces spanning
                ' only the flange thickness, so no line crosses the web zone.
                stif1 = mainAxis.calcOffset(BfSection / 2)
                stif3 = mainAxis.calcOffset(-BfSection / 2)

                blck.addLine(secondAxis)
                blck.addLine(flange1)
                blck.addLine(web1.calcExtendtoMeetLines(flange2, flange3))
                blck.addLine(web2.calcExtendtoMeetLines(flange2, flange3))

                ' The inner flange faces run from the tips to the web faces, leaving the web gap
                ' open.
                blck.addLine(flange2.calcExtendtoMeetLines(stif3, web2))
                blck.addLine(flange2.calcExtendtoMeetLines(stif1, web1))
                blck.addLine(flange3.calcExtendtoMeetLines(stif3, web2))
                blck.addLine(flange3.calcExtendtoMeetLines(stif1, web1))

                blck.addLine(stif3.calcExtendtoMeetLines(secondAxis, flange3))
                blck.addLine(stif3.calcExtendtoMeetLines(flange2, flange1))

                blck.addLine(stif1.calcExtendtoMeetLines(secondAxis, flange3))
                blck.addLine(stif1.calcExtendtoMeetLines(flange2, flange1))

            Case encapSteelBeam.ENUM_STEELBEAM.CHS
                Dim web1 As VALRANO.calnotoCad.sCircleType
                Dim web2 As VALRANO.calnotoCad.sCircleType

                ' Both circles are centred on centerPoint, with outer radius Dsection / 2 and inner radius
                ' Dsection / 2 - Tp; rotation has no effect on this shape.
                web1 = New VALRANO.calnotoCad.sCircleType(centerPoint, Dsection / 2) With {.layer = layerName}
                web2 = New VALRANO.calnotoCad.sCircleType(centerPoint, Dsection / 2 - Tp) With {.layer = layerName}


                blck.addCircle(web1)
                blck.addCircle(web2)

            Case encapSteelBeam.ENUM_STEELBEAM.SHS
                Dim web As VALRANO.calnotoCad.slineType
                Dim stif2 As VALRANO.calnotoCad.slineType
                Dim web1, web2, stif1, stif3, stif4 As VALRANO.calnotoCad.slineType

                web = secondAxis.calcOffset(Dsection)
                ' Wall thickness Tw is used on all four sides; tf is not read for this type.
                web1 = secondAxis.calcOffset(Dsection - Tw)
                web2 = secondAxis.calcOffset(Tw)
                stif1 = mainAxis.calcOffset(BfSection / 2)
                stif2 = mainAxis.calcOffset(-BfSection / 2)
                stif3 = mainAxis.calcOffset(BfSection / 2 - Tw)
                stif4 = mainAxis.calcOffset(-BfSection / 2 + Tw)

                blck.addLine(secondAxis)
                blck.addLine(web)
                blck.addLine(stif1)
                blck.addLine(stif2)

                ' The inner faces are trimmed to each other, forming a closed inner rectangle.
                blck.addLine(stif3.calcExtendtoMeetLines(web1, web2))
                blck.addLine(stif4.calcExtendtoMeetLines(web1, web2))

                blck.addLine(web1.calcExtendtoMeetLines(stif4, stif3))
                blck.addLine(web2.calcExtendtoMeetLines(stif4, stif3))

            Case encapSteelBeam.ENUM_STEELBEAM.PIP
                Dim web As VALRANO.calnotoCad.slineType
                Dim stif2 As VALRANO.calnotoCad.slineType
                Dim web1, web2, stif1, stif3 As VALRANO.calnotoCad.slineType

                ' web runs from axisA1 only to midLineA2, half the flange width.
                web = New VALRANO.calnotoCad.slineType(midLineA2, axisA1, "0", "ByLayer") With {.layer = layerName}
                stif2 = mainAxis.calcOffset(BfSection / 2)
                stif1 = stif2.calcOffset(-Tw)

                web1 = web.calcOffset(Tf)
                web2 = web.calcOffset(Dsection)
                ' stif3 sits Tf + (Dsection - 2 * Tf) = Dsection - Tf from web, on the inner face
                ' of the far flange.
                stif3 = web1.calcOffset(Dsection - 2 * Tf)

                blck.addLine(web)

                blck.addLine(stif2)

                ' Pieces of the main axis close the flange tips, so the section spans from the
                ' main axis to stif2.
                blck.addLine(mainAxis.calcExtendtoMeetLines(web2, stif3))
                blck.addLine(mainAxis.calcExtendtoMeetLines(web1, web))

                blck.addLine(stif1.calcExtendtoMeetLines(web1, stif3))

                blck.addLine(web1.calcExtendtoMeetLines(stif1, mainAxis))

                blck.addLine(web2)

                blck.addLine(stif3.calcExtendtoMeetLines(stif1, mainAxis))

        End Select

    End Function

End Class
End Namespace
