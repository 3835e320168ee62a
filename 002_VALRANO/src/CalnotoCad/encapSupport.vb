' Turns one support (tieback, strut, raker, slab, fixed, spring or wale support) into CAD entities
' for a design-section drawing, and reads its name, type label and drawn height. A caller builds
' an encapSupport around a Support and calls render for each construction stage index. render
' returns a block reference carrying the support's position and rotation, and adds all geometry to
' a shared entities collection in a local frame whose origin is the support head and whose 0°
' direction runs along the support axis. The strut, raker and wale branches hand off to
' renderHydraulics, renderWale and renderWaleSupport. renderHydraulics in turn stacks
' renderConnectorBlock, renderTransition and renderStiffeners pieces along that axis.
' renderSupportReactions draws force arrows for the same stage index, separately from render.
Imports VALRANO.Calnotocad
Imports VALRANO.MOD_3D_Project
Imports VALRANO.MOD_HydraulicWales
Imports VALRANO.MOD_Tiebacks

Namespace CalnotoCad
''' <summary>
''' Wraps one Support and reads its geometry, stage activity and force arrays. Section data
''' (tiebacks, struts, slabs, wale sections) comes from the encapDesignSection passed to each
''' method, by looking up thisSupport.Index in the array chosen by Type.
''' </summary>
Friend Class encapSupport

    ''' <summary>
    ''' The support every method reads. The constructor replaces the instance created here, so that
    ''' default object is only used if the constructor is bypassed.
    ''' </summary>
    Friend thisSupport As New MOD_Supports.Support
    Dim supportBlock As New classEntitiesCollection

    Sub New(ByRef sup As MOD_Supports.Support)
        thisSupport = sup
    End Sub

    ''' <summary>
    ''' Z becomes the drawing y, so the section is drawn in the X–Z plane of the model.
    ''' </summary>
    Friend Function getPosition() As sVertexType
        getPosition = New sVertexType(thisSupport.X, thisSupport.Z)
    End Function

    Friend Function getAngle() As Double
        getAngle = thisSupport.Angle
    End Function

    ''' <summary>
    ''' Any exception raised by Support.IsActive for the given stage index yields False instead of
    ''' propagating.
    ''' </summary>
    Friend Function isActive(index As Integer) As Boolean
        Try
            isActive = thisSupport.IsActive(index)
        Catch ex As Exception
            isActive = False
        End Try
    End Function

    ''' <summary>
    ''' Type codes 0–6 map to labels here. The same codes select the branches in getName,
    ''' getSupportHeight, render and renderSupportReactions, so a new type must be added in all of
    ''' them.
    ''' </summary>
    Friend Function getTypeName() As String
        Select Case thisSupport.Type
            Case 0
                getTypeName = "Tieback"
            Case 1
                getTypeName = "Strut"
            Case 2
                getTypeName = "Raker"
            Case 3
                getTypeName = "Slab"
            Case 4
                getTypeName = "Fixed"
            Case 5
                getTypeName = "Spring"
            Case 6
                getTypeName = "Wale Support"
            Case Else
                getTypeName = "Other"
        End Select
    End Function

    ''' <summary>
    ''' Tiebacks and slabs are named from their section record. Struts and rakers (types 1 and 2)
    ''' look up a different array by StrutSectionType: 1 hydraulic, 0 steel, 2 timber. Any other
    ''' StrutSectionType leaves the result unassigned, so Nothing is returned. Every other type
    ''' falls back to its label from getTypeName.
    ''' </summary>
    Friend Function getName(ByVal parentDS As encapDesignSection) As String
        Select Case thisSupport.Type
            Case 0
                getName = parentDS.arrayRefs.rTiebacks(thisSupport.Index).Name
            Case 1, 2
                Select Case thisSupport.StrutSectionType
                    Case 1
                        getName = parentDS.arrayRefs.rHydraulicStruts(thisSupport.Index).Name
                    Case 0
                        getName = parentDS.arrayRefs.rStruts(thisSupport.Index).Name
                    Case 2
                        getName = parentDS.arrayRefs.rTimberStruts(thisSupport.Index).Name
                End Select
            Case 3
                getName = parentDS.arrayRefs.rSlabs(thisSupport.Index).Name
            Case Else
                getName = getTypeName()
        End Select
    End Function

    ''' <summary>
    ''' Returns the drawn thickness of the support's section after convDXtoBig scaling: anchor
    ''' diameter Dfix for tiebacks, beam depth D for struts and rakers, H for slabs. Fixed and
    ''' spring types (4, 5) assign nothing, so the Double default 0 is returned, the same as Case
    ''' Else.
    ''' </summary>
    Friend Function getSupportHeight(ByRef parentDS As encapDesignSection) As Double
        Select Case thisSupport.Type
            Case 0
                Dim tieback As MOD_Tiebacks.Tieback
                tieback = parentDS.arrayRefs.rTiebacks(thisSupport.Index)
                getSupportHeight = parentDS.convDXtoBig(tieback.Dfix)
            Case 1, 2
                Select Case thisSupport.StrutSectionType
                    Case 1
                        Dim theStrut = parentDS.arrayRefs.rHydraulicStruts(thisSupport.Index)
                        ' Hydraulic struts use the depth of their main strut section's beam, not
                        ' an outer cylinder diameter.
                        getSupportHeight = parentDS.convDXtoBig(theStrut.MainStrutSection.BM.D)
                    Case 0
                        Dim theStrut = parentDS.arrayRefs.rStruts(thisSupport.Index)
                        getSupportHeight = parentDS.convDXtoBig(theStrut.BM.D)
                    Case 2
                        Dim theStrut = parentDS.arrayRefs.rTimberStruts(thisSupport.Index)
                        getSupportHeight = parentDS.convDXtoBig(theStrut.D)
                End Select
            Case 3
                Dim theSlab = parentDS.arrayRefs.rSlabs(thisSupport.Index)
                getSupportHeight = parentDS.convDXtoBig(theSlab.H)
            Case 4

            Case 5

            Case Else
                getSupportHeight = 0
        End Select
    End Function

    'STRUT FORCES DIAGRAM RENDER
    Friend Function renderSupportReactions(ByRef prj As classProject, ByRef parentDS As encapDesignSection,
                                           indx As Integer, renderJustActive As Boolean, cutOffX As Double, flagBackwards As Boolean) As sSimpleBlock

        ' Builds a standalone block with the start-wall and end-wall reaction arrows for stage
        ' indx, each with a value label. An empty block is returned when the support is inactive
        ' at that stage. renderJustActive is accepted but not read here.
        Dim layerName As String = parentDS.layerName_Reactions
        ' Arrow length is force times this factor. For example, a base text height of 2.5 gives
        ' 0.125, so a non-proportional arrow (magnitude 50) is 6.25 units long.
        Dim WidthFactor As Double = prj.settings.baseTxtHt * 0.05
        Dim block As New sSimpleBlock(layerName, "ByLayer")
        Dim txtAlign As Integer


        If Not thisSupport.IsActive(indx) Then
            Return block
        End If

        Dim angle As Double = 0
        Dim line1 As slineType
        Dim startVtx As New sVertexType
        startVtx.x = thisSupport.X
        startVtx.y = thisSupport.Z
        ' Simplifies to 90 − Angle. For example, a support at Angle 30 starts with arrow direction
        ' 60 before the per-type adjustments below.
        angle = 270 - thisSupport.Angle - 180

        ' When drawing backwards the direction flips. The start point moves along X by the free
        ' length, toward +X for wall 0 and toward −X for wall 1, so the arrow sits on the other
        ' end of the support.
        If flagBackwards Then
            angle = angle + 180
            If thisSupport.WallIndex = 0 Then 'start at the beginning
                startVtx.x = thisSupport.X + thisSupport.Lfree
            ElseIf thisSupport.WallIndex = 1 Then 'start at the end
                startVtx.x = thisSupport.X - thisSupport.Lfree
            End If
        End If

        ' A value of 2 means both walls are drawn. Any other value is compared with the support's
        ' WallIndex and WallIndexEnd to decide which arrows appear.
        Dim renderWalls = prj.getWallsToDraw

        Select Case thisSupport.Type
            Case 0 'TIEBACK

            ' Every type except tieback reverses the arrow by 180°. Struts and slabs also move the
            ' start x to cutOffX when only one wall is drawn, so the arrow lands on the cut edge
            ' of the section.
            Case 1 'STRUT
                angle = angle + 180
                If renderWalls <> 2 Then startVtx.x = cutOffX

            Case 2 'RAKER
                angle = angle + 180

            Case 3 'SLAB / TRASVERSAL SUPPORT
                angle = angle + 180
                If renderWalls <> 2 Then startVtx.x = cutOffX

            Case 4 'FIXED
                angle = angle + 180

            Case 5 'SPRING
                angle = angle + 180

            Case 6 'WaleSupport
                angle = angle + 180

        End Select


        ' Text alignment stays at the default 0 unless the start wall is wall 1, which selects
        ' alignment 11 for the label.
        If thisSupport.WallIndex = 1 Then
            txtAlign = 11
        End If
        'START REACTION VECTOR

        angle = angle Mod 360
        ' The direction has just been wrapped by Mod 360. VB's Mod keeps the dividend's sign, so
        ' for example −30 stays −30 and is used as is by themA_deg. The start arrow is drawn only
        ' when its wall is shown or both walls are.
        If renderWalls = thisSupport.WallIndex Or renderWalls = 2 Then
            Dim FxVal_Start As Double
            ' In proportional mode the arrow length follows the stage force FxST. Otherwise every
            ' arrow has the fixed magnitude 50 with only the force's sign kept, so direction still
            ' shows tension or compression.
            If prj.settings.settingDiagramReactionsProportional Then
                FxVal_Start = thisSupport.FxST(indx)
            Else
                FxVal_Start = 50 * Math.Sign(thisSupport.FxST(indx))
            End If
            line1 = New slineType(startVtx, startVtx.themA_deg(angle, FxVal_Start * WidthFactor), "0", "ByLayer")
            Dim thePolyline = line1.getArrowHead(prj.settings.baseTxtHt, 40, True)
            ' The label is the absolute value of FxVal_Start divided by S, in two decimals, with a
            ' force-per-length unit built from the project's UnitF and UnitL strings.
            Dim valString As String = String.Format("{0:0.00} " + parentDS.thisSection.ProjectInfo.UnitF + "/" + parentDS.thisSection.ProjectInfo.UnitL, Math.Abs(FxVal_Start / thisSupport.S))
            ' The label is anchored at the arrow tip, raised by 0.3 text heights so it clears the
            ' line.
            Dim MyText = New sTextType(valString, line1.vertex(1).x, line1.vertex(1).y + prj.settings.baseTxtHt * 0.3, prj.settings.baseTxtHt) With {.alignment = txtAlign}
            block.addEntity(line1)
            block.addEntity(thePolyline)
            block.addEntity(MyText)
        End If

        'END REACTION VECTOR

        If renderWalls = thisSupport.WallIndexEnd Or renderWalls = 2 Then
            ' The end arrow uses the same direction as the start arrow. It is drawn only when the
            ' end wall (WallIndexEnd) is shown or both walls are.
            Dim angle_end = angle

            Dim FxVal_End As Double
            If prj.settings.settingDiagramReactionsProportional Then
                FxVal_End = thisSupport.FxEND(indx)
            Else
                FxVal_End = 50 * Math.Sign(thisSupport.FxEND(indx))
            End If

            Dim thisVtx As sVertexType

            'every support
            Select Case thisSupport.Type
                ' Struts and slabs are drawn cut at the start point, so their end arrow shares
                ' that point. Other types place it at the far end, Lfree along the support
                ' direction.
                Case 1, 3
                    thisVtx = startVtx.clone
                Case Else
                    thisVtx = startVtx.themA_deg(angle, thisSupport.Lfree)
            End Select

            Dim line2 As New slineType(thisVtx, thisVtx.themA_deg(angle_end, FxVal_End * WidthFactor), "0", "ByLayer")
            ' The arrowhead angle here is 45, while the start arrow uses 40.
            Dim thePolyline2 As sPolylineType = line2.getArrowHead(prj.settings.baseTxtHt, 45, True)
            Dim txtAlign2 As Integer
            If thisSupport.WallIndexEnd = 1 Then
                txtAlign2 = 11
            End If


            Dim valString2 As String = String.Format("{0:0.00} " + parentDS.thisSection.ProjectInfo.UnitF + "/" + parentDS.thisSection.ProjectInfo.UnitL, Math.Abs(FxVal_End / thisSupport.S))
            Dim MyText2 = New sTextType(valString2, line2.vertex(1).x, line2.vertex(1).y + prj.settings.baseTxtHt * 0.3, prj.settings.baseTxtHt) With {.alignment = txtAlign2}
            block.addEntity(line2)
            block.addEntity(thePolyline2)
            block.addEntity(MyText2)

        Else

        End If

        Return block


    End Function


    ''' <summary>
    ''' Draws the support for stage indx into blck, around the origin of a local frame whose 0°
    ''' direction runs along the support axis. It returns a block reference with the support's real
    ''' position and rotation, which the caller uses to place that geometry. cutOffDist shortens
    ''' long members and draws them with break symbols. P3 supplies hydraulic waler data to the wale
    ''' renderers.
    ''' </summary>
    Friend Function render(ByRef blck As classEntitiesCollection, ByRef parentDS As encapDesignSection, indx As Integer, renderJustActive As Boolean, cutOffDist As Double, flagBackwards As Boolean, ByRef P3 As Project3D_Deep) As sBlockReference

        'questo metodo ritorna il puntamento alla block reference...l'entitiescollection viene usata per le trasformazioni

        Dim blockRef As New sBlockReference
        ' The reference sits at the support head in model X–Z. The +90 on the rotation turns the
        ' local 0° axis onto the support's Angle.
        blockRef.position.x = thisSupport.X
        blockRef.position.y = thisSupport.Z
        blockRef.rotation = thisSupport.Angle + 90

        ' Same backwards handling as renderSupportReactions: turn 180° and move the insertion
        ' point by Lfree toward the opposite wall, depending on WallIndex.
        If flagBackwards Then
            blockRef.rotation += 180
            If thisSupport.WallIndex = 0 Then 'start at the beginning
                blockRef.position.x = thisSupport.X + thisSupport.Lfree
            ElseIf thisSupport.WallIndex = 1 Then 'start at the end
                blockRef.position.x = thisSupport.X - thisSupport.Lfree
            End If
        End If

        Dim strLayerName As String
        ' The layer encodes the stage state. Inactive supports use the inactive layer. Active ones
        ' use the active layer, or the just-active layer when renderJustActive is set and the
        ' support was inactive at the previous stage (indx − 1).
        If (thisSupport.IsActive(indx)) Then
            strLayerName = parentDS.layerName_SupportActive
            If (indx > 0 And renderJustActive) Then
                'visualizzo solo stage prece e corrente
                If Not thisSupport.IsActive(indx - 1) Then
                    strLayerName = parentDS.layerName_JustActive
                End If
            End If
        Else
            strLayerName = parentDS.layerName_SupportInactive
        End If

        ' These stay 0 apart from the strut branch's supportY shift, because geometry is built
        ' relative to the block reference's origin and axis.
        Dim supportX As Double = 0
        Dim supportY As Double = 0
        Dim supportAngle As Double = 0


        Select Case thisSupport.Type
            Case 0

                'TIEBACK

                Dim tcutDistThisAngle As Double
                ' The cut-off is a horizontal distance, so it is divided by |cos Angle| to get a
                ' length along the inclined tieback. For example, a 10 unit cut-off at Angle 30
                ' gives 10 / 0.866 ≈ 11.55.
                Try
                    tcutDistThisAngle = cutOffDist / Math.Abs(Math.Cos(Math.PI * thisSupport.Angle / 180))
                Catch ex As Exception
                    tcutDistThisAngle = cutOffDist
                End Try


                Dim Lfixed, Lfree As Double, isCut As Boolean, isCutFree As Boolean, isCutFixed As Boolean
                ' Fills Lfree and Lfixed with the lengths to draw, and sets the flags that choose
                ' which parts get break symbols. See calcTiebackCutLength for how a long tieback
                ' is shortened.
                Dim Ltot = calcTiebackCutLength(tcutDistThisAngle, Lfree, Lfixed, isCut, isCutFree, isCutFixed)

                'RENDER WaleBeam Start        -- WAle-- Wall-- Tieback -- WaleBeam
                If thisSupport.WaleBeamIndex >= 0 Then
                    ' Finds the start waler beam in the section and gets its distance and bearing
                    ' from the support head. That offset is then rotated into the block's local
                    ' frame by subtracting the converted support angle, so the waler lands
                    ' correctly after the block reference rotates.
                    Dim walerBeam As MOD_WaleBeams.WaleBeam
                    walerBeam = parentDS.thisSection.WaleBeams(thisSupport.WaleBeamIndex)
                    Dim t_walerVtx = New sVertexType(walerBeam.x, walerBeam.z)
                    Dim t_walerPolar = blockRef.position.ThemB(t_walerVtx)
                    Dim rt_angle = parentDS.convertAngle(thisSupport.Angle) - parentDS.convertAngle(t_walerPolar.getAngleDeg)
                    Dim sup_startingpoint = New sVertexType(supportX, supportY).themA_deg(rt_angle, t_walerPolar.distance)
                    Dim sup_startingpoint_x As Double = sup_startingpoint.x
                    Dim sup_startingpoint_y As Double = sup_startingpoint.y
                    Dim teSec = parentDS.arrayRefs.rWaleSections(walerBeam.Index)
                    ' Rotation of the waler relative to the support axis, so its section is drawn
                    ' square to the waler and not to the tieback.
                    Dim rot As Double = parentDS.convertAngle(walerBeam.Angle) - parentDS.convertAngle(thisSupport.Angle)
                    If teSec.Auto_Angle Then
                        renderWale(blck, walerBeam, parentDS, sup_startingpoint_y, sup_startingpoint_x, rot, strLayerName, P3.HydraulicWalers)

                    Else
                        renderWale(blck, walerBeam, parentDS, sup_startingpoint_y, sup_startingpoint_x, rot, strLayerName, P3.HydraulicWalers)
                    End If
                End If

                'RENDER WaleBeam End

                'RENDER WaleBeamEnd Start        -- WAle-- Wall-- Tieback -- WaleBeamEnd

                If thisSupport.WaleBeamIndexEnd >= 0 Then
                    ' Same placement as the start waler, repeated for the beam at
                    ' WaleBeamIndexEnd. A negative index skips it.
                    Dim walerbeam As MOD_WaleBeams.WaleBeam
                    walerbeam = parentDS.thisSection.WaleBeams(thisSupport.WaleBeamIndexEnd)
                    Dim t_walerVtx = New sVertexType(walerbeam.x, walerbeam.z)
                    Dim t_walerPolar = blockRef.position.ThemB(t_walerVtx)
                    Dim rt_angle = parentDS.convertAngle(thisSupport.Angle) - parentDS.convertAngle(t_walerPolar.getAngleDeg)
                    Dim sup_startingpoint = New sVertexType(supportX, supportY).themA_deg(rt_angle, t_walerPolar.distance)
                    Dim sup_startingpoint_x As Double = sup_startingpoint.x
                    Dim sup_startingpoint_y As Double = sup_startingpoint.y
                    Dim teSec = parentDS.arrayRefs.rWaleSections(walerbeam.Index)
                    Dim rot As Double = parentDS.convertAngle(walerbeam.Angle) - parentDS.convertAngle(thisSupport.Angle)
                    If teSec.Auto_Angle Then
                        renderWale(blck, walerbeam, parentDS, sup_startingpoint_y, sup_startingpoint_x, rot, strLayerName, P3.HydraulicWalers)

                    Else
                        renderWale(blck, walerbeam, parentDS, sup_startingpoint_y, sup_startingpoint_x, rot, strLayerName, P3.HydraulicWalers)
                    End If
                End If

                'RENDER WaleBeamEnd End

                With parentDS.arrayRefs.rTiebacks(thisSupport.Index)

                    ' S0 is the tieback head and S1 the end of the free length. S2 and S3 sit half
                    ' a diameter either side of S1 and open the bonded (fixed) zone, which is
                    ' drawn as a band as wide as Dfix.
                    Dim TiebackD As Object = parentDS.convDXtoBig(.Dfix)
                    Dim S0 As New sVertexType(supportX, supportY)
                    Dim S1 As sVertexType = S0.themA_deg(supportAngle, Lfree)
                    Dim S2 As sVertexType = S1.themA_deg(supportAngle + 90, TiebackD / 2)
                    Dim S3 As sVertexType = S1.themA_deg(supportAngle - 90, TiebackD / 2)
                    Dim lineThickness As Double = CDbl(TiebackD)
                    Dim lineWeight As Integer = 40

                    If isCutFree Then
                        'Trapezoidal tieback
                        Dim S01 As sVertexType = S0.themA_deg(supportAngle, Lfree / 2 - lineThickness / 2)
                        Dim S11 As sVertexType = S01.themA_deg(supportAngle + 90, lineThickness)
                        Dim S21 As sVertexType = S01.themA_deg(supportAngle - 90, lineThickness)

                        Dim S02 As sVertexType = S0.themA_deg(supportAngle, Lfree / 2 + lineThickness / 2)
                        Dim S12 As sVertexType = S02.themA_deg(supportAngle + 90, lineThickness)
                        Dim S22 As sVertexType = S02.themA_deg(supportAngle - 90, lineThickness)


                        Dim newPline1 As New sPolylineType(strLayerName)

                        ' Alternate bulges of +0.25 and −0.25 on consecutive vertices make each
                        ' three-point polyline an S curve across the bar.
                        Dim bulg As Double = 0.25
                        Dim newPolylineVertex01 As New sPolylineVertexType(S11) With {.bulge = bulg}
                        Dim newPolylineVertex02 As New sPolylineVertexType(S01) With {.bulge = -bulg}
                        Dim newPolylineVertex03 As New sPolylineVertexType(S21)
                        newPline1.addVertex(newPolylineVertex01)
                        newPline1.addVertex(newPolylineVertex02)
                        newPline1.addVertex(newPolylineVertex03)

                        blck.addPolyline(newPline1)

                        Dim newPline2 As New sPolylineType(strLayerName)

                        Dim newPolylineVertex11 As New sPolylineVertexType(S12) With {.bulge = bulg}
                        Dim newPolylineVertex12 As New sPolylineVertexType(S02) With {.bulge = -bulg}
                        Dim newPolylineVertex13 As New sPolylineVertexType(S22)
                        newPline2.addVertex(newPolylineVertex11)
                        newPline2.addVertex(newPolylineVertex12)
                        newPline2.addVertex(newPolylineVertex13)

                        blck.addPolyline(newPline2)

                        Dim newLine3 = New slineType(S0, S01, strLayerName, "ByLayer") With {.lineWeight = lineWeight}
                        Dim newLine4 = New slineType(S02, S1, strLayerName, "ByLayer") With {.lineWeight = lineWeight}
                        blck.addLine(newLine3)
                        blck.addLine(newLine4)
                    Else
                        ' Uncut free length: a single weighted line from the head along the free
                        ' and fixed lengths together.
                        Dim newLine1 = New slineType(S0, S0.themA_deg(supportAngle, Lfree + Lfixed), strLayerName, "ByLayer") With {.lineWeight = lineWeight}
                        blck.addLine(newLine1)
                    End If

                    Dim WdthMedia As Double = CDbl(TiebackD) / 2
                    ' Far corners of the bonded zone, Lfixed beyond S2 and S3. They close the band
                    ' whether or not it is broken.
                    Dim L11 As sVertexType = S2.themA_deg(supportAngle, Lfixed)
                    Dim L21 As sVertexType = S3.themA_deg(supportAngle, Lfixed)
                    'Stress Plate and Rigid Element
                    If isCutFixed Then

                        ' FIRST PART OF HATCH
                        Dim newS01 As sVertexType = S0.themA_deg(supportAngle, Lfree + Lfixed / 2 - WdthMedia / 2)
                        ' When the fixed length is also shortened, the bonded band is split at its
                        ' midpoint (Lfree + Lfixed/2) into two hatched halves separated by
                        ' WdthMedia. Each half ends in a notched zigzag edge built from the
                        ' ±30°/150° offsets below.
                        Dim newS11 As sVertexType = newS01.themA_deg(supportAngle + 90, WdthMedia)
                        Dim newS21 As sVertexType = newS01.themA_deg(supportAngle - 90, WdthMedia)

                        Dim newS12 As sVertexType = newS01.themA_deg(supportAngle + 90, WdthMedia / 2)
                        Dim newS13 As sVertexType = newS12.themA_deg(supportAngle - 30, WdthMedia * 0.66)

                        Dim newS22 As sVertexType = newS01.themA_deg(supportAngle - 90, WdthMedia / 2)
                        Dim newS23 As sVertexType = newS22.themA_deg(supportAngle + 150, WdthMedia * 0.66)

                        Dim newPlineT = New sPolylineType(strLayerName)
                        newPlineT.addVertex(S2)
                        newPlineT.addVertex(newS11)
                        newPlineT.addVertex(newS12)
                        newPlineT.addVertex(newS13)
                        newPlineT.addVertex(newS23)
                        newPlineT.addVertex(newS22)
                        newPlineT.addVertex(newS21)
                        newPlineT.addVertex(S3)
                        newPlineT.closed = True


                        blck.addPolyline(newPlineT)
                        Dim nuovat As New sHatchType(newPlineT)
                        nuovat.drawBoundary = True
                        nuovat.fillColor = "253"
                        nuovat.closed = True
                        nuovat.textureScale = 0.5
                        ' Inactive supports get fill color "1" and a non-solid hatch in place of
                        ' the solid fill set above. The same switch is repeated for each tieback
                        ' hatch.
                        If Not thisSupport.IsActive(indx) Then
                            nuovat.fillColor = "1"
                            nuovat.isSolid = False
                        End If
                        blck.addHatch(nuovat)


                        ' The axis line runs from S1 to the break, then continues after it to the
                        ' tieback end, so the centerline shows through both hatched halves.
                        Dim newLine1 = New slineType(S1, newS01, strLayerName, "ByLayer")
                        blck.addLine(newLine1)


                        ' SECOND PART OF HATCH
                        Dim newS03 As sVertexType = S0.themA_deg(supportAngle, Lfree + Lfixed / 2 + WdthMedia / 2)
                        ' Second half of the broken bonded zone: it starts WdthMedia/2 past the
                        ' midpoint and closes back to L11/L21 at the tieback end.
                        Dim newS14 As sVertexType = newS03.themA_deg(supportAngle + 90, WdthMedia)
                        Dim newS24 As sVertexType = newS03.themA_deg(supportAngle - 90, WdthMedia)

                        Dim newS15 As sVertexType = newS03.themA_deg(supportAngle + 90, WdthMedia / 2)
                        Dim newS16 As sVertexType = newS15.themA_deg(supportAngle - 30, WdthMedia * 0.66)

                        Dim newS25 As sVertexType = newS03.themA_deg(supportAngle - 90, WdthMedia / 2)
                        Dim newS26 As sVertexType = newS25.themA_deg(supportAngle + 150, WdthMedia * 0.66)

                        Dim newPlines = New sPolylineType(strLayerName)
                        newPlines.addVertex(L11)
                        newPlines.addVertex(newS14)
                        newPlines.addVertex(newS15)
                        newPlines.addVertex(newS16)
                        newPlines.addVertex(newS26)
                        newPlines.addVertex(newS25)
                        newPlines.addVertex(newS24)
                        newPlines.addVertex(L21)

                        newPlines.closed = True


                        blck.addPolyline(newPlines)
                        Dim nuovat2 As New sHatchType(newPlines)
                        nuovat2.drawBoundary = True
                        nuovat2.fillColor = "253"
                        nuovat2.closed = True
                        nuovat2.textureScale = 0.5
                        If Not thisSupport.IsActive(indx) Then
                            nuovat2.fillColor = "1"
                            nuovat2.isSolid = False
                        End If
                        blck.addHatch(nuovat2)

                        Dim newLine2 = New slineType(newS03, S0.themA_deg(supportAngle, Lfree + Lfixed), strLayerName, "ByLayer")
                        blck.addLine(newLine2)

                    Else
                        ' Unbroken bonded zone: a single rectangle S2-S3-L21-L11, hatched and
                        ' outlined, with the centerline from S1 to the tip.
                        Dim NewPoly As New sPolylineType(strLayerName)
                        NewPoly.addVertex(S2)
                        NewPoly.addVertex(S3)
                        NewPoly.addVertex(L21)
                        NewPoly.addVertex(L11)

                        NewPoly.closed = True

                        Dim nuova As New sHatchType(NewPoly)
                        nuova.drawBoundary = True
                        nuova.fillColor = "253"
                        nuova.closed = True
                        nuova.textureScale = 0.5

                        If Not thisSupport.IsActive(indx) Then
                            nuova.fillColor = "1"
                            nuova.isSolid = False
                        End If

                        blck.addHatch(nuova)

                        blck.addPolyline(NewPoly)

                        Dim newLine1 = New slineType(S1, S0.themA_deg(supportAngle, Lfree + Lfixed), strLayerName, "ByLayer") ' TIEBACK FIXED
                        blck.addLine(newLine1)
                    End If
                End With

            Case 1

                'STRUT


                'RENDERIZZO I MONCONI----------------------------------------------------

                Dim Lused As Double = thisSupport.Lfree

                ' A start waler offset from the support shortens the drawn strut by twice the X
                ' offset and shifts supportY by the same doubled offset. The sign is flipped when
                ' the waler angle is negative. For example, Lfree 10 with the waler at X + 0.3
                ' gives Lused 9.4 and supportY 0.6.
                If thisSupport.WaleBeamIndex >= 0 Then
                    Dim thisWaleBeam = parentDS.thisSection.WaleBeams(thisSupport.WaleBeamIndex)
                    Dim tempdisplacementX = thisWaleBeam.x - thisSupport.X
                    Dim tempdisplaceZ = thisWaleBeam.z - thisSupport.Z
                    Lused = Lused - 2 * tempdisplacementX
                    If thisWaleBeam.Angle >= 0 Then
                        supportY = supportY + 2 * tempdisplacementX
                    Else
                        tempdisplacementX = -tempdisplacementX
                        supportY = supportY + 2 * tempdisplacementX
                    End If
                    renderWale(blck, thisWaleBeam, parentDS, tempdisplaceZ, tempdisplacementX, supportAngle, strLayerName, P3.HydraulicWalers)
                End If 'RENDER WaleBeamStart

                Dim rightAdds As Double = 0
                'RENDER WaleBeamEnd Start

                If thisSupport.WaleBeamIndexEnd >= 0 Then
                    ' The end waler is drawn only when there is no cut-off, since a cut strut ends
                    ' before it. Lused also loses twice the gap between the waler and the strut
                    ' end. Continuing the example, a waler at X + 9.7 gives Lused 9.4 − 0.6 = 8.8
                    ' and rightAdds (10 − 8.8)/2 = 0.6, which is then taken off the cut distance.
                    Dim thisWaleBeam = parentDS.thisSection.WaleBeams(thisSupport.WaleBeamIndexEnd)
                    Dim tempdisplacementX = thisWaleBeam.x - thisSupport.X
                    Dim tempdisplaceZ = thisWaleBeam.z - thisSupport.Z
                    If cutOffDist <= 0 Then renderWale(blck, thisWaleBeam, parentDS, tempdisplaceZ, tempdisplacementX, supportAngle, strLayerName, P3.HydraulicWalers)
                    Lused = Lused - 2 * (thisSupport.Lfree - tempdisplacementX)
                    rightAdds = (thisSupport.Lfree - Lused) / 2
                End If      'RENDER WaleBeamEnd End

                'RENDERIZZO EFFETTIVAMENTE L'HYDRAULIC STRUTS
                If thisSupport.StrutSectionType <> 0 Then

                    ' Any non-zero StrutSectionType goes to the hydraulic renderer with connectors
                    ' drawn side-on (showConnectorNormal False). Type 0 is drawn as a steel beam
                    ' with square (90°) end cuts.
                    Dim HydraulicStruts = parentDS.arrayRefs.rHydraulicStruts(thisSupport.Index)

                    renderHydraulics(blck, parentDS, New sVertexType(supportX, supportY), HydraulicStruts, Lused, False, 0, cutOffDist - rightAdds, strLayerName)

                Else

                    Dim newStrut As New encapSteelBeam(parentDS.arrayRefs.rStruts(thisSupport.Index).BM)
                    newStrut.renderWithCuts(blck, parentDS, supportX, supportY, supportAngle, Lused, cutOffDist - rightAdds, strLayerName, 90, 90)

                End If


            Case 2

                'RAKER

                Dim tcutDistThisAngle As Double
                ' Rakers project the cut-off along their inclination just as tiebacks do.
                Try
                    tcutDistThisAngle = cutOffDist / Math.Abs(Math.Cos(Math.PI * thisSupport.Angle / 180))
                Catch ex As Exception
                    tcutDistThisAngle = cutOffDist
                End Try


                Dim Lused As Double = thisSupport.Lfree
                Dim StartVtx As New sVertexType(0, 0)
                ' A start waler moves the raker's origin by the waler section depth along 90°
                ' minus the converted support angle. The waler itself is drawn at half that
                ' offset, so the raker starts at the waler's far face.
                If thisSupport.WaleBeamIndex >= 0 Then
                    Dim thisWaleBeam = parentDS.thisSection.WaleBeams(thisSupport.WaleBeamIndex)
                    Dim thisWale = MOD_WaleBeams.WaleSupports(thisWaleBeam.Index)
                    Dim thisSection = Project3D.WaleSections(thisWale.SectionIndex)

                    Dim depth As Double = parentDS.convDXtoBig(thisSection.BM.D)
                    StartVtx = New sVertexType(0, 0).themA_deg(90 - parentDS.convertAngle(thisSupport.Angle), depth)
                    renderWale(blck, thisWaleBeam, parentDS, StartVtx.x / 2, StartVtx.y / 2, 90 - parentDS.convertAngle(thisSupport.Angle), strLayerName, P3.HydraulicWalers)
                End If

                If thisSupport.StrutSectionType <> 0 Then

                    Dim HydraulicStruts = parentDS.arrayRefs.rHydraulicStruts(thisSupport.Index)
                    ' Rakers draw connectors face-on (showConnectorNormal True) and pass Angle −
                    ' 90 so renderHydraulics can tilt the end connectors.
                    renderHydraulics(blck, parentDS, StartVtx, HydraulicStruts, Lused, True, thisSupport.Angle - 90, tcutDistThisAngle, strLayerName)

                Else

                    Dim newStrut As New encapSteelBeam(parentDS.arrayRefs.rStruts(thisSupport.Index).BM)
                    ' Steel rakers use Angle − 90 as both end-cut angles, so the beam ends follow
                    ' the inclination.
                    newStrut.renderWithCuts(blck, parentDS, StartVtx.x, StartVtx.y, supportAngle, Lused, cutOffDist, strLayerName, thisSupport.Angle - 90, thisSupport.Angle - 90)

                End If

            Case 3

                'TRASVERSAL SLAB

                'devo sapere quanto taglio
                Dim flagCut As Boolean
                Dim cutLength As Double
                ' A slab is shortened only when the cut-off lies strictly between 0 and its free
                ' length. Otherwise the full length is drawn without a break.
                If cutOffDist > 0 And cutOffDist < thisSupport.Lfree Then
                    cutLength = cutOffDist
                    flagCut = True
                Else
                    cutLength = thisSupport.Lfree
                    flagCut = False
                End If

                Dim S0 As New sVertexType(supportX, supportY)
                With parentDS.arrayRefs.rSlabs(thisSupport.Index)

                    ' The slab is a rectangle of thickness H centered on the axis. For example, H
                    ' scaled to 0.3 puts S11 and S21 0.15 either side of the origin.
                    Dim TDslab As Double = parentDS.convDXtoBig(.H)
                    Dim S11 As sVertexType = S0.themA_deg(supportAngle + 90, TDslab / 2)
                    Dim S21 As sVertexType = S0.themA_deg(supportAngle - 90, TDslab / 2)

                    Dim newPline = New sPolylineType(strLayerName)
                    newPline.addVertex(S11)
                    Dim S12 As sVertexType = S11.themA_deg(supportAngle, cutLength)
                    Dim S22 As sVertexType = S21.themA_deg(supportAngle, cutLength)

                    ' A cut slab ends in a zigzag break. It steps inward by a third of the
                    ' thickness from each face, then joins the two notches with ±30°/150° slanted
                    ' segments before closing back to S21.
                    If flagCut Then
                        Dim SSW = TDslab / 3
                        Dim S13 = S12.themA_deg(supportAngle - 90, SSW)
                        Dim S14 = S13.themA_deg(supportAngle - 30, SSW * 0.66)

                        Dim S23 = S22.themA_deg(supportAngle + 90, SSW)
                        Dim S24 = S23.themA_deg(supportAngle + 150, SSW * 0.66)

                        newPline.addVertex(S12)
                        newPline.addVertex(S13)
                        newPline.addVertex(S14)

                        newPline.addVertex(S24)
                        newPline.addVertex(S23)
                        newPline.addVertex(S22)
                    Else
                        newPline.addVertex(S12)
                        newPline.addVertex(S22)
                    End If

                    newPline.addVertex(S21)
                    newPline.closed = True
                    blck.addPolyline(newPline)

                    Dim nuovaSL As New sHatchType(newPline)
                    nuovaSL.drawBoundary = True

                    nuovaSL.fillColor = "253"
                    nuovaSL.closed = True

                    blck.addHatch(nuovaSL)

                    If Not thisSupport.IsActive(indx) Then
                        nuovaSL.fillColor = "1"
                    End If
                End With

            Case 4

                'FIXED

            Case 5

                'SPRING

            Case 6

                ' Wale supports are looked up in the module-level WaleSupports list by Index, not
                ' in the design section's arrays. A Nothing entry draws nothing.
                Dim walesupport = MOD_WaleBeams.WaleSupports(thisSupport.Index)
                If Not walesupport Is Nothing Then renderWaleSupport(blck, walesupport, parentDS, supportX, supportY, supportAngle, strLayerName, P3.HydraulicWalers)


        End Select


        Return blockRef


    End Function

    'CALCOLA CUT OFF PER I TIEBACK
    Friend Function calcTiebackCutLength(cutOffDist As Double, ByRef Lfree As Double, ByRef Lfixed As Double, ByRef flagCutOff As Boolean, ByRef flagCutFree As Boolean, ByRef flagCutFix As Boolean) As Double

        ' Decides how much of a tieback to draw for a cut-off measured along it, returning Lfree +
        ' Lfixed. With Lfix 6 and Lfree 4 (total 10): a cut-off of 8 keeps Lfixed 6 because 6 < 8
        ' × 0.85, so Lfree becomes 2 and only the free part is marked cut. A cut-off of 5 fails
        ' that test, so both parts scale by 0.5 (Lfixed 3, Lfree 2) and both flags are set. A
        ' cut-off of 0 or 10 or more returns the full lengths with flagCutOff False.
        flagCutFree = False
        flagCutFix = False


        Dim totLen = thisSupport.Lfix + thisSupport.Lfree

        If cutOffDist > 0 And cutOffDist < totLen Then
            If thisSupport.Lfix < cutOffDist * 0.85 Then
                Lfixed = thisSupport.Lfix
                Lfree = cutOffDist - thisSupport.Lfix
                flagCutFree = True
            Else
                Dim f As Double = cutOffDist / totLen
                Lfixed = thisSupport.Lfix * f
                Lfree = thisSupport.Lfree * f
                flagCutFree = True
                flagCutFix = True
            End If

            flagCutOff = True
        Else
            Lfree = thisSupport.Lfree
            Lfixed = thisSupport.Lfix
            flagCutOff = False
        End If

        Return Lfree + Lfixed

    End Function

    ''' <summary>
    ''' Draws a hydraulic strut along the local y axis from insPt. The parts are: start connector,
    ''' hydraulic unit, left transitions, main section with its plates, right transitions, and end
    ''' connector, in that order. netlength is the drawn length and cutOffLength a cut along the
    ''' axis. Cutting drops the end connector, skips right transitions past the cut, and shortens
    ''' the main section.
    ''' </summary>
    Friend Sub renderHydraulics(ByRef blck As classEntitiesCollection, ByRef parentDS As encapDesignSection, ByRef insPt As sVertexType,
                                ByRef hydraulic As MOD_HydraulicStruts.HydraulicStrut, netlength As Double, showConnectorNormal As Boolean, angle As Double, cutOffLength As Double, layername As String)

        Dim ShowFullLength As Boolean = False
        If netlength < thisSupport.Lfree Then ShowFullLength = True

        Dim isCut As Boolean
        Dim cutDist As Double
        Dim currAngle As Double
        ' A cut applies only when cutOffLength lies between 0 and the support's free length.
        ' currAngle is set here but not read later.
        If cutOffLength > 0 And cutOffLength < thisSupport.Lfree Then
            isCut = True
            cutDist = cutOffLength
            currAngle = thisSupport.Angle
        Else
            isCut = False
            cutDist = netlength
        End If

        Dim X0, Y0 As Double
        X0 = insPt.x
        Y0 = insPt.y

        ' addLength is half the length removed by walers. For example, Lfree 10 and netlength 8
        ' give 1, so an uncut strut places its end connector at offset 8 − 1 = 7 from insPt. Angle
        ' 0 here runs along the strut's length axis.
        Dim addLength = (thisSupport.Lfree - netlength) / 2
        Dim ConnSecInsPt = insPt.themA_deg(0, cutDist - addLength)

        Dim Dsection As Double = parentDS.convDXtoBig(hydraulic.Dhydraulic)
        Dim DsectionI As Double = parentDS.convDXtoBig(hydraulic.DhydInner)
        Dim LhydraulicUnit As Double = hydraulic.LHydraulicUnit
        Dim Lconnect As Double = hydraulic.Lconnect
        ' connectionHeight is where the hydraulic unit begins, half a connector length above
        ' insPt. connectionTop is where the first left transition starts.
        Dim connectionHeight = Y0 + Lconnect / 2
        Dim connectionTop = connectionHeight + LhydraulicUnit

        Dim Wplate As Double
        Dim Lplate As Double

        Dim plateScaleFactor = 0.7
        Wplate = Dsection / 2
        Lplate = Wplate / 5


        '                            PARAMETRO SCALATO per LUNGHEZZA PIASTRE 
        'WPLATE UTILIZZATO PER CALCOLARE IL VALORE SCALATO Lplate
        Dim LplateScaled = Lconnect * plateScaleFactor
        ' Neither newLconnect nor LplateScaled is read later in this method.
        Dim newLconnect As Object

        newLconnect = X0 - Lplate * 2

        ' ADDBLOCK----------------------------------------------------------------------------------------------------------------
        Dim BlockA1 = renderConnectorBlock(insPt, parentDS, hydraulic.StartConnector, hydraulic.StartPlate, Lconnect, showConnectorNormal, False, layerName:=layername)

        ' In normal view an extra face-on connector block is added. It is marked with a circle of
        ' radius Lconnect/10 and shifted one connector length up. The side-on start connector is
        ' then turned by (angle − 90) or (angle + 90), depending on the sign of angle.
        If showConnectorNormal Then
            Dim blockNormal = renderConnectorBlock(insPt, parentDS, hydraulic.StartConnector, hydraulic.StartPlate, Lconnect, showConnectorNormal, True, layerName:=layername)
            blockNormal.addEntity(New sCircleType(New sVertexType(0, -Lconnect / 2), Lconnect / 10)).layer = layername
            blockNormal.moveAll(0, Lconnect)
            blck.addSimpleBlock(blockNormal)
            If angle > 0 Then
                BlockA1.rotateAll(angle - 90)
            Else
                BlockA1.rotateAll(angle + 90)
            End If
        End If


        blck.addSimpleBlock(BlockA1)
        'end start connector start-----------------------------------------------------------------------------------------------

        'end connector start ----------------------------------------------------------------------------------------------------
        If Not isCut Then
            ' The end connector is built at the origin inside-out (renderInside True, so turned
            ' 180°), optionally rotated like the start connector, and only then moved to
            ' ConnSecInsPt. Rotating before the move keeps it turning about its own base.
            Dim BlockA3 = renderConnectorBlock(New sVertexType(0, 0), parentDS, hydraulic.EndConnector, hydraulic.EndPlate, Lconnect, showConnectorNormal, True, layerName:=layername)
            If showConnectorNormal Then
                Dim blockNormal = renderConnectorBlock(ConnSecInsPt, parentDS, hydraulic.EndConnector, hydraulic.EndPlate, Lconnect, showConnectorNormal, False, layerName:=layername)
                blockNormal.addEntity(New sCircleType(New sVertexType(0, ConnSecInsPt.y + Lconnect / 2), Lconnect / 10)).layer = layername
                blockNormal.moveAll(0, -Lconnect)
                blck.addSimpleBlock(blockNormal)
                If angle > 0 Then
                    BlockA3.rotateAll(angle - 90)
                Else
                    BlockA3.rotateAll(angle + 90)
                End If
            End If
            BlockA3.moveAll(ConnSecInsPt.x, ConnSecInsPt.y, ConnSecInsPt.z)
            blck.addSimpleBlock(BlockA3)

        End If
        'end end connector -----------------------------------------------------------------------------------------------------

        'base

        'start strut transition  + strut section
        'end strut transiiton + plate + connect

        'initialize -----------------------------------------
        '--------------------------------------------------
        Dim BlockA4 As New sSimpleBlock(layername)
        '--------------------------------------------------


        'base
        'Dsection e La base quella su di lui si appoggerà. Inoltre, la parte interna cava (Dsection-Dhydraulic> x2
        'DsectionI

        BlockA4.addRectangle(X0 - DsectionI / 2, connectionHeight, DsectionI, LhydraulicUnit * 0.8, layerName:=layername) ' INNER PART HYDR.STRUT
        ' The inner cylinder covers the first 80% of the unit. The outer cylinder is offset 20%
        ' further along and is also 80% long, so the two overlap to show the telescoping section.
        BlockA4.addRectangle(X0 - Dsection / 2, connectionHeight + LhydraulicUnit * 0.2, Dsection, LhydraulicUnit * 0.8, layerName:=layername) ' OUTER PART HYDRAULIC STRUT


        'trans Start

        Dim lastD As Double = connectionTop
        ' Left transitions are stacked end to end from connectionTop. leftAdds totals their
        ' lengths so the main section can start after them.
        Dim leftAdds As Double = 0
        For Each Transition In hydraulic.LeftTransitions
            renderTransition(BlockA4, parentDS, New sVertexType(X0, lastD), Transition, False, layerName:=layername)
            lastD = lastD + Transition.L
            leftAdds = leftAdds + Transition.L
        Next

        'trans end
        Dim lastd2 = connectionHeight + LhydraulicUnit + leftAdds

        ' Only the total of the right transitions is needed at this point, to reserve room at the
        ' far end before they are drawn.
        Dim rightAdds As Double = 0
        For Each Transition In hydraulic.RightTransitions
            rightAdds = rightAdds + Transition.L
        Next

        If cutOffLength > 0 Then

        End If

        ' Right transitions are placed upward from this point, so they end one connector length
        ' short of the far end once BlockA4 is later shifted by Lconnect/2. They are drawn in
        ' reverse list order. When cut, a transition is skipped unless it ends before the cut
        ' point.
        Dim lastd3 = Y0 + netlength - rightAdds - Lconnect * 1.5

        For blhy = hydraulic.RightTransitions.Count - 1 To 0 Step -1

            Dim Transition = hydraulic.RightTransitions(blhy)
            If (Not isCut) Or Y0 + cutOffLength - lastd3 - Transition.L > 0 Then
                renderTransition(BlockA4, parentDS, New sVertexType(X0, lastd3), Transition, True, layerName:=layername)
                lastd3 = lastd3 + Transition.L
            End If
        Next

        ' Main section length is what remains after the unit, two connector lengths and all
        ' transitions. For example, netlength 10, Lconnect 0.5, unit 1, left 0.4 and right 0.6
        ' leave 10 − 1 − 1 − 0.4 − 0.6 = 7.
        Dim LsectionLength As Double = netlength - LhydraulicUnit - Lconnect * 2 - leftAdds - rightAdds

        Dim hydraulicSection As New encapSteelBeam(hydraulic.MainStrutSection.BM)

        Dim SPlate = hydraulic.StartStrutPlate
        Dim EPlate = hydraulic.EndStrutPlate

        Dim StrutD As Double = parentDS.convDXtoBig(hydraulicSection.thisBeam.D)
        Dim SLstTop As Double = parentDS.convDXtoBig(SPlate.LstTop)
        Dim SLstBot As Double = parentDS.convDXtoBig(SPlate.LstBot)
        Dim SDpl As Double = parentDS.convDXtoBig(SPlate.Dpl)
        Dim SDstiff1 As Double = parentDS.convDXtoBig(SPlate.Dstiff1)
        Dim STplate As Double = parentDS.convDXtoBig(SPlate.Tplate)

        Dim ELstTop As Double = parentDS.convDXtoBig(EPlate.LstTop)
        Dim ELstBot As Double = parentDS.convDXtoBig(EPlate.LstBot)
        Dim EDpl As Double = parentDS.convDXtoBig(EPlate.Dpl)
        Dim EDstiff1 As Double = parentDS.convDXtoBig(EPlate.Dstiff1)
        Dim ETplate As Double = parentDS.convDXtoBig(EPlate.Tplate)

        ' Cut position measured from the start of the main section. −1 means no cut inside it. A
        ' cut that falls before the section is set to 0.5, and one beyond the section's length
        ' becomes −1.
        Dim theCutDistanceFromTop As Double = -1
        If cutOffLength > 0 Then
            theCutDistanceFromTop = Y0 + cutOffLength - lastd2
            If theCutDistanceFromTop < 0 Then theCutDistanceFromTop = 0.5
        End If

        If theCutDistanceFromTop > LsectionLength Then theCutDistanceFromTop = -1

        ' addTop moves the beam start past the start plate. addBot totals both plate thicknesses
        ' taken off the beam length.
        Dim addTop As Double = 0
        Dim addBot As Double = 0

        'START PLATE
        If SPlate.UsePlate Then

            'RENDERIZZO LA BASE DELLA PIASTRA
            BlockA4.addRectangle(X0 - SDpl / 2, lastd2, SDpl, STplate, layerName:=layername)

            'RENDERIZZO LA GEOMETRIA DELLA PIASTRA (SE C'è)
            If SPlate.HasStiffeners Then renderStiffeners(BlockA4, parentDS, New sVertexType(X0, lastd2 + STplate), SLstTop, SLstBot, SDstiff1, STplate, LsectionLength, StrutD, StrutD, layerName:=layername)

            ' The start plate occupies STplate at the section start, so the beam body begins after
            ' it and loses that much length.
            addTop = STplate
            addBot += STplate
        End If

        'END PLATE
        If EPlate.UsePlate And (theCutDistanceFromTop < 0) Then

            'RENDERIZZO LA BASE DELLA PIASTRA
            BlockA4.addRectangle(X0 - EDpl / 2, lastd2 + LsectionLength - ETplate, EDpl, ETplate, layerName:=layername)


            'RENDERIZZO LA GEOMETRIA DELLA PIASTRA (SE C'è)
            If EPlate.HasStiffeners Then renderStiffeners(BlockA4, parentDS, New sVertexType(X0, lastd2 + LsectionLength - ETplate), -ELstTop, -ELstBot, EDstiff1, ETplate, -LsectionLength, StrutD, StrutD, layerName:=layername)
            ' The end plate and its stiffeners are drawn only when the section is not cut. Its
            ' stiffeners get negative lengths so they grow back toward the start from the plate.
            addBot += ETplate
        End If
        Dim cutLen As Double = 0
        ' A cut section gets a slanted break at Angle − 90 on its far end. An uncut one has square
        ' 90° ends at both sides.
        If theCutDistanceFromTop > 0 Then
            hydraulicSection.renderWithCutsSimple(BlockA4, parentDS, X0, lastd2 + addTop, cutLen, LsectionLength - addBot, theCutDistanceFromTop, layername, 90, thisSupport.Angle - 90)
        Else
            hydraulicSection.renderWithCutsSimple(BlockA4, parentDS, X0, lastd2 + addTop, cutLen, LsectionLength - addBot, theCutDistanceFromTop, layername, 90, 90)
        End If


        'end strut
        'end base



        BlockA4.moveAll(0, Lconnect / 2)
        ' The whole body was laid out with its base at connectionHeight − Lconnect/2 bookkeeping.
        ' Shifting it by Lconnect/2 aligns it with the connector blocks before it is added.
        blck.addSimpleBlock(BlockA4)
        'end start block
    End Sub

    ''' <summary>
    ''' Draws one tapered transition of length tr.L upward from insPt: two flange plates, a cone
    ''' outline, dashed inner-wall lines and optional stiffeners. reverse swaps which end gets
    ''' Dstart and which gets Dend, so right-hand transitions taper the opposite way to left-hand
    ''' ones.
    ''' </summary>
    Friend Sub renderTransition(ByRef blck As sSimpleBlock, ByRef parentDS As encapDesignSection, ByRef insPt As sVertexType, ByRef tr As MOD_HydraulicStruts.StrutTransition, reverse As Boolean, layerName As String)


        Dim X0, Y0 As Double
        X0 = insPt.x
        Y0 = insPt.y

        ' After the swap, d2 is the cone width at the bottom (Y0 + Tflanges) and d1 at the top. d4
        ' is the bottom flange plate width and d3 the top one.
        Dim d1, d2, d3, d4 As Double

        'Flange=larghezza in cm della piastra di connessione della transizione.Suddiviso per lato Start e End
        If reverse Then
            ' Converted diameters and flange widths are assigned in swapped pairs so one drawing
            ' routine serves both directions.
            d1 = parentDS.convDXtoBig(tr.Dstart)
            d2 = parentDS.convDXtoBig(tr.Dend)

            d3 = parentDS.convDXtoBig(tr.ConnectionFlangeStart)
            d4 = parentDS.convDXtoBig(tr.ConnectionFlangeEnd)

        Else
            d2 = parentDS.convDXtoBig(tr.Dstart)
            d1 = parentDS.convDXtoBig(tr.Dend)

            d4 = parentDS.convDXtoBig(tr.ConnectionFlangeStart)
            d3 = parentDS.convDXtoBig(tr.ConnectionFlangeEnd)
        End If

        Dim L_trans As Double = tr.L
        Dim tpl As Double = parentDS.convDXtoBig(tr.t)
        Dim Tflanges As Double = parentDS.convDXtoBig(tr.tFlanges)

        'plates 
        'start plate
        blck.addRectangle(X0 - d3 / 2, Y0 + L_trans, d3, -Tflanges, layerName:=layerName)
        'end plate 
        blck.addRectangle(X0 - d4 / 2, Y0, d4, Tflanges, layerName:=layerName)

        ' The cone runs between the inner faces of the two flanges, Tflanges in from each end of
        ' the transition.
        Dim coneTop As sVertexType = New sVertexType(X0 - d2 / 2, Y0 + Tflanges)
        Dim coneTop2 As sVertexType = New sVertexType(X0 + d2 / 2, Y0 + Tflanges)
        Dim coneBot As sVertexType = New sVertexType(X0 - d1 / 2, Y0 + L_trans - Tflanges)
        Dim coneBot2 As sVertexType = New sVertexType(X0 + d1 / 2, Y0 + L_trans - Tflanges)

        Dim coneline As New sPolylineType(layerName)
        coneline.addVertex(coneTop)
        coneline.addVertex(coneBot)
        coneline.addVertex(coneBot2)
        coneline.addVertex(coneTop2)
        coneline.closed = True

        '                                    CREAZIONE ARRAY DI PUNTI PER CREAZIONE CONO SIMMETRICO 
        Dim S01 As sVertexType = New sVertexType(coneTop.x + tpl, coneTop.y)
        ' The inner-wall lines are the cone edges moved inward by the wall thickness tpl and drawn
        ' dashed.
        Dim S02 As sVertexType = New sVertexType(coneTop2.x - tpl, coneTop2.y)
        Dim S03 As sVertexType = New sVertexType(coneBot.x + tpl, coneBot.y)
        Dim S04 As sVertexType = New sVertexType(coneBot2.x - tpl, coneBot2.y)


        Dim TransLine1 As New slineType(S01, S03, layerName, "ByLayer")
        TransLine1.lineType = "Dash"
        Dim TransLine2 As New slineType(S02, S04, layerName, "ByLayer")
        TransLine2.lineType = "Dash"
        blck.addEntity(TransLine1)
        blck.addEntity(TransLine2)

        ' ShapeType 1 adds five extra generator lines per side, scaled by cos(π·t/200). That gives
        ' about 0.97 of the half-width for t = 15 and 0.38 for t = 75, so the lines crowd toward
        ' the outline and shade the cone as round.
        If tr.ShapeType = 1 Then

            For Each t_angle In {15, 20, 35, 50, 75}
                Dim sc_fac As Double = Math.Cos(Math.PI * t_angle / 200)
                Dim t0 As New sVertexType(X0 - sc_fac * d2 / 2, Y0 + Tflanges)
                Dim t1 As New sVertexType(X0 - sc_fac * d1 / 2, Y0 + L_trans - Tflanges)
                Dim t2 As New sVertexType(X0 + sc_fac * d2 / 2, Y0 + Tflanges)
                Dim t3 As New sVertexType(X0 + sc_fac * d1 / 2, Y0 + L_trans - Tflanges)

                blck.addEntity(New slineType(t0, t1, "0", "ByLayer")).layer = layerName
                blck.addEntity(New slineType(t2, t3, "0", "ByLayer")).layer = layerName
            Next

        End If


        Dim Lstiff1, Lstiff2, Dstiff, Dstiff2, Tstiff As Double
        Lstiff1 = parentDS.convDXtoBig(tr.Lstiff1)
        Lstiff2 = parentDS.convDXtoBig(tr.Lstiff2)
        Dstiff = parentDS.convDXtoBig(tr.Dstiff1)
        Dstiff2 = parentDS.convDXtoBig(tr.Dstiff2)
        Tstiff = parentDS.convDXtoBig(tr.Tstiff)

        'start stiffeners

        Dim Lbetween As Double = L_trans
        ' Each stiffened end uses up one flange thickness of the free length between the flanges.
        ' Stiffener slopes in renderStiffeners are computed over this reduced length.
        If tr.HasStiffenersStart Then Lbetween -= Tflanges
        If tr.HasStiffenersEnd Then Lbetween -= Tflanges

        If tr.HasStiffenersStart Then
            ' Start stiffeners begin on the bottom flange and grow upward, with the cone going
            ' from d2 to d1.
            renderStiffeners(blck, parentDS, New sVertexType(X0, Y0 + Tflanges), Lstiff1 / 2, Lstiff1 / 2, Dstiff, Tstiff, Lbetween, d2, d1, layerName)
        End If
        'end stiffeners
        If tr.HasStiffenersEnd Then
            ' End stiffeners start just under the top flange and are given negative lengths, so
            ' they grow downward toward the start. The diameter order is swapped to match.
            renderStiffeners(blck, parentDS, New sVertexType(X0, Y0 + Lbetween + Tflanges), -Lstiff2 / 2, -Lstiff2 / 2, Dstiff2, Tstiff, -Lbetween, d1, d2, layerName)
        End If
        'end stiffeners
        blck.addEntity(coneline)

    End Sub

    ''' <summary>
    ''' Draws two longitudinal stiffener plates at ±d1/8 from the axis, each with a cross line at
    ''' Lstiff1, plus a side gusset outline on each side of the tube. Negative Lstiff and Lbetween
    ''' values mirror everything downward from insPt.
    ''' </summary>
    Friend Sub renderStiffeners(ByRef blck As sSimpleBlock, ByRef parentDS As encapDesignSection, ByRef insPt As sVertexType, Lstiff1 As Double, Lstiff2 As Double, Dstiff As Double, Tstiff As Double, Lbetween As Double, d1 As Double, d2 As Double, layerName As String)


        Dim Y0, X0 As Double
        Y0 = insPt.y
        X0 = insPt.x
        'start stiffeners
        Dim LstiffTot = Lstiff1 + Lstiff2

        ' For fila = 0 and 1 the plate centers land at X0 − d1/8 and X0 + d1/8.
        For fila = 0 To 1
            Dim stiffenerX = X0 - d1 / 8 + fila * d1 / 4
            blck.addRectangle(stiffenerX - Tstiff / 2, Y0, Tstiff, LstiffTot, layerName) 'RETTANGOLO LONGITUDINALE RINFORZI Tstiff
            blck.addEntity(New slineType(stiffenerX - Tstiff / 2, Y0 + Lstiff1, stiffenerX + Tstiff / 2, Y0 + Lstiff1, "0", "ByLayer")).layer = layerName 'INSERISCE LINEA TRASVERSALE A SPECCHIO ALL'ASSE DEI RINFORZI ALLA LUNGHEZZA Lstiff1

        Next

        ' Widening of the tube over the stiffener length, from the taper (d2 − d1)/Lbetween. For
        ' example, d1 0.4, d2 0.6, Lbetween 2 and total length 0.5 give 0.05, so the gusset meets
        ' the wall 0.025 further out at its top. The signs cancel when both lengths are negative.
        Dim delta1 = LstiffTot * (d2 - d1) / Lbetween

        'CREA POLILINEA PER LATO SINISTRO
        Dim stiffenerS0 As New sVertexType(X0 - d1 / 2, Y0)
        ' Each gusset starts at the tube wall, steps out by Dstiff, runs up to Lstiff1, then
        ' slopes in to meet the widened wall at the top.
        Dim stiffenerS1 As New sVertexType(X0 - d1 / 2 - Dstiff, Y0)
        Dim stiffenerS2 As New sVertexType(X0 - d1 / 2 - Dstiff, Y0 + Lstiff1)
        Dim stiffenerS3 As New sVertexType(X0 - d1 / 2 - delta1 / 2, Y0 + LstiffTot)
        Dim newStiffenerpLine As New sPolylineType(layerName)

        newStiffenerpLine.addVertex(stiffenerS0)
        newStiffenerpLine.addVertex(stiffenerS1)
        newStiffenerpLine.addVertex(stiffenerS2)
        newStiffenerpLine.addVertex(stiffenerS3)

        newStiffenerpLine.closed = True
        blck.addEntity(newStiffenerpLine)

        'CREA POLILINEA PER LATO DESTRO
        Dim stiffenerS4 As New sVertexType(X0 + d1 / 2, Y0)
        ' Mirror image of the left gusset on the +X side, using the same Dstiff and taper.
        Dim stiffenerS5 As New sVertexType(X0 + d1 / 2 + Dstiff, Y0)
        Dim stiffenerS6 As New sVertexType(X0 + d1 / 2 + Dstiff, Y0 + Lstiff1)
        Dim stiffenerS7 As New sVertexType(X0 + d1 / 2 + delta1 / 2, Y0 + LstiffTot)
        Dim newStiffenerpLine2 As New sPolylineType(layerName)

        newStiffenerpLine2.addVertex(stiffenerS4)
        newStiffenerpLine2.addVertex(stiffenerS5)
        newStiffenerpLine2.addVertex(stiffenerS6)
        newStiffenerpLine2.addVertex(stiffenerS7)
        newStiffenerpLine2.closed = True
        blck.addEntity(newStiffenerpLine2)
        'end stiffeners
    End Sub

    ''' <summary>
    ''' Builds a connector at the origin and moves it to insPt last, after any 180° turn.
    ''' renderNormal gives a face-on view: plate plus a tapered head. Otherwise it gives a side
    ''' view: base plate with interleaved fins. Only the plate width and thickness and the connector
    ''' depth are scaled by convDXtoBig; Lconnect is used as given.
    ''' </summary>
    Friend Function renderConnectorBlock(ByRef insPt As sVertexType, ByRef parentDS As encapDesignSection, ByRef connector As MOD_HydraulicStruts.StrutConnection, ByRef plate As MOD_HydraulicStruts.StrutPlateStiffenerConnection, Lconnect As Double, renderNormal As Boolean, renderInside As Boolean, layername As String) As sSimpleBlock
        Dim X0, Y0 As Double
        X0 = 0
        Y0 = 0

        Dim StarVtx0 As New sVertexType(0, 0)

        Dim ConnectD As Double = parentDS.convDXtoBig(connector.D)
        Dim ConnectW As Double = parentDS.convDXtoBig(connector.B)

        Dim ConnectPlateW As Double = parentDS.convDXtoBig(plate.Dpl)
        Dim ConnectPlateT As Double = parentDS.convDXtoBig(plate.Tplate)

        ' Fins are one tenth of the connector length wide. LplateScaled (70% of Lconnect) is how
        ' far each fin row reaches.
        Dim Lplate As Double = Lconnect * 0.1

        Dim plateScaleFactor = 0.7
        Dim LplateScaled = Lconnect * plateScaleFactor

        Dim BlockC1 As New sSimpleBlock(layername)
        If renderNormal Then


            ' Angles of ±90 move sideways from the axis, so the plate line spans ConnectPlateW
            ' across it and is then extruded by the plate thickness.
            Dim S0a As sVertexType = StarVtx0.themA_deg(90, ConnectPlateW / 2)
            Dim S1a As sVertexType = StarVtx0.themA_deg(-90, ConnectPlateW / 2)
            Dim line1 = New slineType(S0a, S1a, layername, "ByLayer")
            Dim extr = line1.extrude(ConnectPlateT, False, False)
            BlockC1.addEntity(extr)

            ' Face-on head outline: straight sides up to 70% of LplateScaled, then tapering to
            ' half the connector depth at LplateScaled.
            Dim newPline_Top As New sPolylineType(layername)
            newPline_Top.addVertex(New sVertexType(ConnectD / 2, ConnectPlateT))
            newPline_Top.addVertex(New sVertexType(ConnectD / 2, LplateScaled * 0.7))
            newPline_Top.addVertex(New sVertexType(ConnectD / 4, LplateScaled))
            newPline_Top.addVertex(New sVertexType(-ConnectD / 4, LplateScaled))
            newPline_Top.addVertex(New sVertexType(-ConnectD / 2, LplateScaled * 0.7))
            newPline_Top.addVertex(New sVertexType(-ConnectD / 2, ConnectPlateT))
            newPline_Top.closed = True
            BlockC1.addEntity(newPline_Top)
        Else


            ' Side view: Npl_Start fins rise from the base plate and Npl_Strut fins hang from the
            ' far end, offset by one fin width so they interleave.
            Dim ConnectN_P1 = connector.Npl_Start
            Dim ConnectN_P2 = connector.Npl_Strut

            ' Start position that centers the start-side fins. For example, 3 fins with Lconnect 1
            ' (fin width 0.1) give −0.2, so the fins cover −0.25..−0.15, −0.05..0.05 and
            ' 0.15..0.25.
            Dim baseLpl As Double = -(2 * ConnectN_P1 - 1) / 2 * Lplate + Lplate / 2
            'base plate
            BlockC1.addRectangle(X0 - ConnectPlateW / 2, Y0, ConnectPlateW, ConnectPlateT, layerName:=layername)

            ' Base fins go from the top of the plate to LplateScaled. The strut-side fins run from
            ' Lconnect − LplateScaled to Lconnect, so the two rows overlap in the middle band.
            For fila = 0 To ConnectN_P1 - 1
                BlockC1.addRectangle(baseLpl - Lplate / 2 + fila * 2 * Lplate, Y0 + ConnectPlateT, Lplate, LplateScaled - ConnectPlateT, layerName:=layername)
            Next
            For fila = 0 To ConnectN_P2 - 1
                BlockC1.addRectangle(baseLpl + Lplate / 2 + fila * 2 * Lplate, Y0 + Lconnect - LplateScaled, Lplate, LplateScaled, layerName:=layername)
            Next

        End If


        ' Rotation happens about the origin before the move, so an inside connector flips in place
        ' and then goes to insPt.
        If renderInside Then BlockC1.rotateAll(180)
        BlockC1.moveAll(insPt.x, insPt.y, insPt.z)

        renderConnectorBlock = BlockC1


    End Function


    'RENDER WaleBeam
    Friend Sub renderWale(ByRef blck As classEntitiesCollection, ByRef thisWale As MOD_WaleBeams.WaleBeam, ByRef parentDS As encapDesignSection,
                          startX As Double, startZ As Double, rotation As Double, layerName As String, ByRef HydraulicWalers As List(Of HydraulicWale))

        ' Draws a waler beam section at (startX, startZ) in the block's local frame, turned by
        ' rotation. The section data is chosen by WalerSectionType. Type 1 takes hydraulic waler
        ' data: support type 6 uses the wale section's beam as the profile, others use the
        ' hydraulic waler's main section. Type 0 takes the wale section's own beam, beam count,
        ' channel flag and clearance. Type 2 sets secType −1, so nothing is drawn.
        Dim walerSL As encapSteelBeam
        Dim ThisWaleSection As MOD_Wales.WaleSection
        Dim coppieNumber As Integer
        Dim secChannel As Boolean
        Dim secSL As MOD_ConcreteSections.ConcreteSection
        Dim secType As Integer
        Dim Cclear As Double
        'check steel beam type   
        Select Case thisWale.WalerSectionType

            Case 1
                'hydraulic walers

                'il profilo
                If thisSupport.Type = 6 Then
                    ThisWaleSection = parentDS.arrayRefs.rWaleSections(thisWale.Index)

                    walerSL = New encapSteelBeam(ThisWaleSection.BM)
                Else
                    walerSL = New encapSteelBeam(HydraulicWalers(thisWale.Index).MainSection)

                End If

                ' The channel flag and the beam count for hydraulic walers always come from
                ' HydraulicWalers at thisWale.Index, even when the profile came from the wale
                ' section.
                If HydraulicWalers(thisWale.Index).MainSection.Type = MOD_ConcreteSections.ConcreteSection.enumSectionType.UDC Then
                    secChannel = True
                End If
                'il numero di coppie
                coppieNumber = 1
                If HydraulicWalers(thisWale.Index).UseMultipleBeams Then coppieNumber = HydraulicWalers(thisWale.Index).nBeams

                secType = 0
                'il tipo ..es: per ora è definita cosi
                Cclear = HydraulicWalers(thisWale.Index).Cclear
            Case 0
                'normal Wales
                ThisWaleSection = parentDS.arrayRefs.rWaleSections(thisWale.Index)
                walerSL = New encapSteelBeam(ThisWaleSection.BM)
                coppieNumber = ThisWaleSection.nBeams
                secChannel = ThisWaleSection.IsChannel
                secSL = ThisWaleSection.SL
                secType = ThisWaleSection.Type
                Cclear = parentDS.convDXtoBig(ThisWaleSection.Cclear)
            Case 2
                'hydraulic 3d
                secType = -1
        End Select
        'check type
        Select Case secType

            ' Steel walers are drawn as several identical sections spaced across the waler axis.
            ' The pitch is flange width plus clearance.
            Case 0
                Dim distBetween As Double

                distBetween = parentDS.convDXtoBig(walerSL.thisBeam.bf) + Cclear

                Dim ang0 As Double = rotation

                Dim adder As Object = 0
                ' For channels the second section of each pair is turned by 180° so the pair is
                ' mirrored. adder pulls even-count pairs inward by half a flange width per pair
                ' step.
                If secChannel Then
                    adder = parentDS.convDXtoBig(walerSL.thisBeam.bf / 2)
                    ang0 = rotation + 180
                End If
                ' An even count is drawn as pairs at ±dist1 either side of the axis. For example,
                ' 4 beams with pitch 0.4 and no channel give offsets ±0.2 and ±0.6.
                If coppieNumber Mod 2 = 0 Then 'pari
                    For cpia = 0 To coppieNumber - 2 Step 2

                        Dim dist1 As Double = distBetween / 2 + distBetween * cpia / 2 - adder * cpia / 2
                        Dim l1 As sVertexType = (New sVertexType(startX, startZ)).themA_deg(rotation + 90, -dist1)
                        Dim l2 As sVertexType = (New sVertexType(startX, startZ)).themA_deg(rotation - 90, -dist1)

                        walerSL.renderSection(blck, parentDS, l1.x, l1.y, rotation, layerName:=layerName)
                        walerSL.renderSection(blck, parentDS, l2.x, l2.y, ang0, layerName:=layerName)
                    Next
                Else 'dispari
                    ' An odd count puts one section on the axis, then pairs at full pitch steps.
                    ' For example, 3 beams with pitch 0.4 give offsets 0 and ±0.4.
                    walerSL.renderSection(blck, parentDS, startX, startZ, rotation, layerName:=layerName)
                    For cpia = 1 To coppieNumber - 2 Step 2

                        Dim dist1 As Double = (distBetween / 2 + distBetween * cpia / 2)
                        Dim l1 As sVertexType = (New sVertexType(startX, startZ)).themA_deg(rotation + 90, -dist1)
                        Dim l2 As sVertexType = (New sVertexType(startX, startZ)).themA_deg(rotation - 90, -dist1)
                        walerSL.renderSection(blck, parentDS, l1.x, l1.y, rotation, layerName:=layerName)
                        walerSL.renderSection(blck, parentDS, l2.x, l2.y, ang0, layerName:=layerName)
                    Next
                End If


            Case 1
                'CONCRETE
                Dim HH As Double = parentDS.convDXtoBig(secSL.H)
                ' A concrete waler is a hatched rectangle HH deep along rotation and BF wide
                ' across it. It is centered on the start point, since op2 is HH/2 ahead and the
                ' far corners are HH back from op3 and op4.
                Dim BF As Double = parentDS.convDXtoBig(secSL.Bf)
                Dim op1 As New sVertexType(startX, startZ)
                Dim op2 As sVertexType = op1.themA_deg(rotation, HH / 2)
                Dim op3 As sVertexType = op2.themA_deg(rotation + 90, BF / 2)
                Dim op4 As sVertexType = op2.themA_deg(rotation - 90, BF / 2)
                Dim hatch3 As New sHatchType(layerName)
                hatch3.addVertex(op3)

                hatch3.addVertex(op3.themA_deg(rotation + 180, HH))
                hatch3.addVertex(op4.themA_deg(rotation + 180, HH))
                hatch3.addVertex(op4)

                hatch3.drawBoundary = True
                hatch3.fillColor = "253"
                hatch3.closed = True

                hatch3.fixedScale = True

                ' The concrete pattern has a fixed scale and is not solid, so it shows as a hatch
                ' pattern rather than a fill.
                hatch3.pattern = "AR-CONC"

                hatch3.isSolid = False
                hatch3.textureScale = 1
                blck.addHatch(hatch3)

                If layerName <> parentDS.layerName_SupportActive Then
                    hatch3.fillColor = "1"
                End If

            Case Else
        End Select

    End Sub

    ''' <summary>
    ''' Same drawing as renderWale, but the section is chosen by UseHydraulicWalers and SectionIndex
    ''' of a WaleSupport. For normal wales, the count comes from nBeams only when UseMultipleBeams
    ''' is set, and is 1 otherwise.
    ''' </summary>
    Friend Sub renderWaleSupport(ByRef blck As classEntitiesCollection, ByRef thisWale As MOD_WaleBeams.WaleSupport, ByRef parentDS As encapDesignSection,
                                 startX As Double, startZ As Double, rotation As Double, layerName As String, ByRef HydraulicWalers As List(Of HydraulicWale))




        Dim walerSL As encapSteelBeam
        Dim ThisWaleSection As MOD_Wales.WaleSection
        Dim coppieNumber As Integer
        Dim secChannel As Boolean
        Dim secSL As MOD_ConcreteSections.ConcreteSection
        Dim secType As Integer
        Dim Cclear As Double
        'check steel beam type   
        If thisWale.UseHydraulicWalers Then
            'hydraulic walers

            'il profilo
            walerSL = New encapSteelBeam(HydraulicWalers(thisWale.SectionIndex).MainSection)

            ' For hydraulic walers the channel flag, beam count and clearance come from the same
            ' HydraulicWalers entry as the profile.
            If HydraulicWalers(thisWale.SectionIndex).MainSection.Type = MOD_ConcreteSections.ConcreteSection.enumSectionType.UDC Then
                secChannel = True
            End If
            'il numero di coppie
            coppieNumber = 1
            If HydraulicWalers(thisWale.SectionIndex).UseMultipleBeams Then coppieNumber = HydraulicWalers(thisWale.SectionIndex).nBeams

            secType = 0
            'il tipo ..es: per ora è definita cosi
            Cclear = HydraulicWalers(thisWale.SectionIndex).Cclear
        Else
            'normal Wales
            ThisWaleSection = parentDS.arrayRefs.rWaleSections(thisWale.SectionIndex)
            walerSL = New encapSteelBeam(ThisWaleSection.BM)
            ' Without UseMultipleBeams a single section is drawn, whatever nBeams holds.
            If ThisWaleSection.UseMultipleBeams Then
                coppieNumber = ThisWaleSection.nBeams
            Else
                coppieNumber = 1
            End If
            secChannel = ThisWaleSection.IsChannel
            secSL = ThisWaleSection.SL
            secType = ThisWaleSection.Type
            Cclear = parentDS.convDXtoBig(ThisWaleSection.Cclear)

        End If
        'check type
        Select Case secType

            ' Spacing and pairing rules match renderWale's steel branch: even counts form ± pairs,
            ' odd counts add a center section, and channel pairs mirror by 180°.
            Case 0
                Dim distBetween As Double

                distBetween = parentDS.convDXtoBig(walerSL.thisBeam.bf) + Cclear

                Dim ang0 As Double = rotation

                Dim adder As Object = 0
                If secChannel Then
                    adder = parentDS.convDXtoBig(walerSL.thisBeam.bf / 2)
                    ang0 = rotation + 180
                End If
                If coppieNumber Mod 2 = 0 Then 'pari
                    For cpia = 0 To coppieNumber - 2 Step 2

                        Dim dist1 As Double = distBetween / 2 + distBetween * cpia / 2 - adder * cpia / 2
                        Dim l1 As sVertexType = (New sVertexType(startX, startZ)).themA_deg(rotation + 90, -dist1)
                        Dim l2 As sVertexType = (New sVertexType(startX, startZ)).themA_deg(rotation - 90, -dist1)

                        walerSL.renderSection(blck, parentDS, l1.x, l1.y, rotation, layerName:=layerName)
                        walerSL.renderSection(blck, parentDS, l2.x, l2.y, ang0, layerName:=layerName)
                    Next
                Else 'dispari
                    ' Odd count: the center section is drawn first, then pairs at whole pitch
                    ' steps (cpia = 1, 3, …).
                    walerSL.renderSection(blck, parentDS, startX, startZ, rotation, layerName:=layerName)
                    For cpia = 1 To coppieNumber - 2 Step 2

                        Dim dist1 As Double = (distBetween / 2 + distBetween * cpia / 2)
                        Dim l1 As sVertexType = (New sVertexType(startX, startZ)).themA_deg(rotation + 90, -dist1)
                        Dim l2 As sVertexType = (New sVertexType(startX, startZ)).themA_deg(rotation - 90, -dist1)
                        walerSL.renderSection(blck, parentDS, l1.x, l1.y, rotation, layerName:=layerName)
                        walerSL.renderSection(blck, parentDS, l2.x, l2.y, ang0, layerName:=layerName)
                    Next
                End If


            Case 1
                'CONCRETE
                Dim HH As Double = parentDS.convDXtoBig(secSL.H)
                ' Same centered concrete rectangle and AR-CONC hatch as renderWale's concrete
                ' branch.
                Dim BF As Double = parentDS.convDXtoBig(secSL.Bf)
                Dim op1 As New sVertexType(startX, startZ)
                Dim op2 As sVertexType = op1.themA_deg(rotation, HH / 2)
                Dim op3 As sVertexType = op2.themA_deg(rotation + 90, BF / 2)
                Dim op4 As sVertexType = op2.themA_deg(rotation - 90, BF / 2)
                Dim hatch3 As New sHatchType(layerName)
                hatch3.addVertex(op3)

                hatch3.addVertex(op3.themA_deg(rotation + 180, HH))
                hatch3.addVertex(op4.themA_deg(rotation + 180, HH))
                hatch3.addVertex(op4)

                hatch3.drawBoundary = True
                hatch3.fillColor = "253"
                hatch3.closed = True

                hatch3.fixedScale = True

                hatch3.pattern = "AR-CONC"

                hatch3.isSolid = False
                hatch3.textureScale = 1
                blck.addHatch(hatch3)

                If layerName <> parentDS.layerName_SupportActive Then
                    hatch3.fillColor = "1"
                End If

            Case Else
        End Select

    End Sub

End Class
End Namespace
