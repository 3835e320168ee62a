' Draws one retaining wall as CAD entities: elevation views of the pile or panel with its steel,
' reinforcement and lagging; plan-view sections with sheet piles, secant chains and T-shaped
' concrete; dimensions and callouts; ground hatching; and result diagrams. A caller builds one
' encapWall per wall from its Wall, WallInstance, optional WallElement and WallResults. It may
' call setSurfaceElevations before render so side strips and lagging follow the ground levels. It
' then calls the render methods with an entity collection and an encapDesignSection, which
' converts section-table sizes to drawing units. The top-level renderers hand off to
' renderMainPile, renderSecantPile, renderSheetPile and the diaphragm helpers, which place bars
' through renderRebarsTop and renderRebarsSide and interlocks through renderLock.
Namespace CalnotoCad
''' <summary>
''' Temporary class capsulating different types of wall and methods to be applied..
''' </summary>
Friend Class encapWall

    ''' <summary>
    ''' The wall definition that every method reads. WallType picks the drawing branch, W is the
    ''' drawn width, S the repeat spacing, and Beam, Sheet, Diaphragm and the lagging fields supply
    ''' section data. W, S and PileOffset are used as drawing lengths directly, while section-table
    ''' dimensions go through parentDS.convDXtoBig first. renderSectionDimensions writes
    ''' LagIndex_Conc back into this object, so the change is visible to every other holder of the
    ''' same Wall.
    ''' </summary>
    Friend thisWall As Wall
    ''' <summary>
    ''' Analysis results, read only by getPressuresMinMax and renderDiagrams. EL supplies the
    ''' elevations that every wallDiagram is built on, and the other arrays supply the per-stage
    ''' values drawn against them.
    ''' </summary>
    Friend thisWallRes As WallResults
    ''' <summary>
    ''' Placement of the wall in elevation: X is the left edge, Top the top elevation and L the
    ''' length drawn downward. Side views use it when isElement is False. renderDecorations always
    ''' uses it, even when an element was given.
    ''' </summary>
    Friend thisWallInstance As WallInstance

    ''' <summary>
    ''' Set only when the constructor receives a non-Nothing element. While isElement is True, the
    ''' element's X, Top and L replace the instance's in every side view, and renderName shows the
    ''' element's Name instead of the wall's.
    ''' </summary>
    Friend thisElement As WallElement
    Friend isElement As Boolean = False

    ''' <summary>
    ''' Zero-based position of this wall. renderNameProkat shows it one-based, so 0 prints as "Wall
    ''' Section #1".
    ''' </summary>
    Friend index As Integer

    ''' <summary>
    ''' Ground levels on each face of the wall and the next surface point on each side. render and
    ''' the lagging code use them only while flagUseSurfaceElevations is True, and only
    ''' setSurfaceElevations sets that flag. renderDecorations reads all four values with no flag
    ''' check and dereferences the neighbour points, so setSurfaceElevations must run before it.
    ''' </summary>
    Public Property surfaceElevationLeft As Double
    Public Property surfaceElevationRight As Double
    Public Property surfacePointNextLeft As sVertexType
    Public Property surfacePointNextRight As sVertexType
    Public Property flagUseSurfaceElevations As Boolean = False

    ''' <summary>
    ''' Layer names are per-instance fields, so a caller can change them for one wall. render picks
    ''' among the first three by activity; lagging, beams and rebars always go to their own layers,
    ''' whatever the activity.
    ''' </summary>
    Friend layerName_Walls As String = "WALL"
    Friend layerName_WallsInactive As String = "WALL_INACTIVE"
    Friend layerName_WallsJustActive As String = "WALLEL_ACTIVATED"
    Friend layerName_Beams As String = "BEAMS"
    Friend layerName_Lagging As String = "LAGGING"
    Friend layerName_Rebars As String = "REBARS"

    ''' <summary>
    ''' Keeps references to the wall, instance and results exactly as given. The array references
    ''' play no part in the body. The element is optional.
    ''' </summary>
    Public Sub New(ByRef parWall As Wall, ByRef paramArrays As globalArrayReferenceClass, ByVal wallIndex As Integer, _
                     ByRef parWallElement As WallElement, ByRef parInst As WallInstance, ByRef parRES As WallResults)

        thisWall = parWall
        thisWallInstance = parInst
        thisWallRes = parRES

        Me.index = wallIndex

        ' A Nothing element leaves isElement False, so every side view falls back to the instance
        ' for position and length.
        If parWallElement IsNot Nothing Then
            Me.isElement = True
            Me.thisElement = parWallElement
        End If

    End Sub

    ''' <summary>
    ''' Records both ground levels and the next surface points on each side, then raises
    ''' flagUseSurfaceElevations. From then on render splits a lagged soldier pile into two side
    ''' strips that start at these levels, and lagging runs between the two levels instead of over
    ''' the full wall length.
    ''' </summary>
    Public Sub setSurfaceElevations(ByVal onLeft As Double, ByVal onRight As Double, _
                                    ByRef nextLeft As sVertexType, ByRef nextRight As sVertexType)
        surfaceElevationLeft = onLeft
        surfaceElevationRight = onRight
        surfacePointNextLeft = nextLeft.clone
        surfacePointNextRight = nextRight.clone
        flagUseSurfaceElevations = True
    End Sub

    ''' <summary>
    ''' Maps WallType 0 to 5 to a display name; any other value becomes its number, so 7 gives "Type
    ''' 7". renderName repeats the same mapping inline and may then replace the text.
    ''' </summary>
    Friend Function getTypeString() As String
        Dim result As String
        Select Case thisWall.WallType
            Case 0
                result = "Soldier Pile-Lagging"
            Case 1
                result = "Sheet Pile"
            Case 2
                result = "Secant Pile"
            Case 3
                result = "Tangent Pile"
            Case 4
                result = "Diaphragm Wall"
            Case 5
                result = "Tremied Wall"
            Case Else
                result = String.Format("Type {0}", thisWall.WallType)
        End Select

        Return result
    End Function

    ''' <summary>
    ''' Adds a one-column text table below the wall to prj.entities and returns it. The table is 20
    ''' text heights wide, centred on the wall axis and placed 3 text heights below the toe, unless
    ''' insertionPointOverride gives the top centre instead. The rows are an optional "Wall Section
    ''' #n" title and, when the project setting is on, the strings returned by
    ''' RETURN_WallStringListDXF.
    ''' </summary>
    Friend Function renderNameProkat(ByVal prj As classProject, ByRef parentDS As encapDesignSection, ByVal txtHt As Double, _
                              ByVal tablePosition As Integer, ByVal insertionPointOverride As sVertexType, _
                              ByVal displayWallIndex As Boolean, ByVal LRwallIndex As Integer, _
                              ByRef P3 As MOD_3D_Project.Project3D_Deep) As sTable
        Dim INSpnt As sVertexType
        Dim Wdth As Double
        Dim Lngth As Double

        Dim layerName As String = layerName_Walls
        Dim wallName As String

        Dim rowsStr As List(Of String)

        ' The row strings are built on every call, even when settingsWallViewShowExtraWallInfo
        ' later leaves them out of the table.
        rowsStr = RETURN_WallStringListDXF(thisWall, parentDS.thisSection.ProjectInfo, False, parentDS.thisSection, 0, LRwallIndex, True, P3)

        ' Position and length come from the element when one exists, otherwise from the instance.
        ' The width is always the wall's W.
        If (isElement) Then
            INSpnt = New sVertexType(thisElement.X, thisElement.Top, 0)
            Wdth = thisWall.W
            Lngth = thisElement.L
            wallName = thisElement.Name

        Else
            INSpnt = New sVertexType(thisWallInstance.X, thisWallInstance.Top, 0)
            Wdth = thisWall.W
            Lngth = thisWallInstance.L
        End If

        ' Worked example: X=10, W=1, Top=0, L=8 and txtHt=0.2 give w1=4 and a table corner at
        ' (10+0.5-2, 0-8-0.6) = (8.5, -8.6), so the table is centred under the wall axis.
        Dim w1 As Double = 20 * txtHt
        Dim INSpnt1 As sVertexType
        ' An override point is treated as the table's top centre: only its x is shifted by half
        ' the table width, and its y is used without the below-toe offset.
        If insertionPointOverride Is Nothing Then
            INSpnt1 = New sVertexType(INSpnt.x + Wdth / 2.0 - w1 / 2.0, INSpnt.y - Lngth - (txtHt * 3.0), 0)
        Else
            INSpnt1 = New sVertexType(insertionPointOverride.x - w1 / 2.0, insertionPointOverride.y, 0)
        End If

        Dim table As New sTable(INSpnt1, txtHt, w1, 1, Nothing, layerName, "7")
        ' Grid lines and background clearing are switched off so the table shows as plain text
        ' over the drawing.
        table.drawLines = False
        table.clearBack = False

        ' displayWallIndex puts the one-based index title in the first row, above any extra info
        ' rows.
        If (displayWallIndex) Then
            table.addRow({String.Format("Wall Section #{0:0}", index + 1)})
        End If

        If (prj.settings.settingsWallViewShowExtraWallInfo) Then
            For Each s As String In rowsStr
                table.addRow({s})
            Next
        End If

        ' Unlike renderName, which adds to the blck it is given, this table always goes into the
        ' project's entity collection.
        prj.entities.addTable(table)

        Return table

    End Function

    ''' <summary>
    ''' Adds a name label table under the wall in elevation to blck and returns it. The Select
    ''' decides which walls get the spacing suffix and a second row: soldier, secant and tangent
    ''' walls get both, tremied walls only the second row, and sheet and diaphragm walls neither.
    ''' </summary>
    Friend Function renderName(ByVal blck As classEntitiesCollection, ByVal txtHt As Double, ByVal position As Integer, ByVal nameOverride As String) As sTable
        Dim INSpnt As sVertexType
        Dim Wdth As Double
        Dim Lngth As Double

        Dim layerName As String = layerName_Walls
        Dim wallName As String

        Dim paintName As Boolean = False
        Dim paintSpacing As Boolean = False

        Select Case thisWall.WallType
            Case 0
                wallName = "Soldier Pile-Lagging"
                paintName = True
                paintSpacing = True
            Case 1
                wallName = "Sheet Pile"
            Case 2
                wallName = "Secant Pile"
                paintName = True
                paintSpacing = True
            Case 3
                wallName = "Tangent Pile"
                paintName = True
                paintSpacing = True
            Case 4
                wallName = "Diaphragm Wall"
            Case 5
                wallName = "Tremied Wall"
                paintSpacing = True
            Case Else
                wallName = String.Format("Type {0}", thisWall.WallType)
        End Select

        ' An element's own Name replaces the type text outright and gets no suffix. The second
        ' spacing row still follows paintSpacing.
        If (isElement) Then
            INSpnt = New sVertexType(thisElement.X, thisElement.Top, 0)
            Wdth = thisWall.W
            Lngth = thisElement.L
            wallName = thisElement.Name
        Else
            INSpnt = New sVertexType(thisWallInstance.X, thisWallInstance.Top, 0)
            Wdth = thisWall.W
            Lngth = thisWallInstance.L

            Dim nameBase As String
            ' Without an element, nameOverride wins over the wall's Name. With paintName, S is
            ' appended with up to two decimals, so "SP1" with S=2.5 becomes "SP1/2.5" and with
            ' S=2.0 becomes "SP1/2".
            If (Not nameOverride Is Nothing) Then
                nameBase = nameOverride
            Else
                nameBase = thisWall.Name
            End If

            If (paintName) Then
                wallName = String.Format(nameBase + "/{0:0.##}", thisWall.S)
            Else
                wallName = nameBase
            End If
        End If

        ' The corner x subtracts 10 text heights, half of the 20-height width w1. This centres the
        ' label on the wall axis, 3 text heights below the toe, the same as renderNameProkat.
        Dim INSpnt1 As sVertexType = New sVertexType(INSpnt.x + Wdth / 2.0 - ((txtHt * 10.0)), INSpnt.y - Lngth - (txtHt * 3.0), 0)
        Dim w1 As Double = 20 * txtHt
        Dim table As New sTable(INSpnt1, txtHt, w1, 1, Nothing, layerName_Walls, "7")
        table.drawLines = False
        table.clearBack = False

        table.addRow({wallName})

        If (paintSpacing) Then
            ' The second row shows pile size over spacing. Plain-concrete piles print "⌀ W/S", for
            ' example "⌀ 0.6/1.5"; the others print the beam designation over S.
            If (thisWall.UsePlainConcrete) Then
                table.addRow({String.Format("⌀ {0:0.##}/{1:0.##}", Wdth, thisWall.S)})
            Else
                table.addRow({String.Format(thisWall.Beam.DES + "/{0:0.##}", thisWall.S)})
            End If
        End If

        blck.addTable(table)

        Return table

    End Function

    ''' <summary>
    ''' Draws the wall in elevation into blck: the pile or panel body, its steel or reinforcement,
    ''' and its lagging, according to WallType. Every branch adds entities to blck directly, and the
    ''' function always returns Nothing. isActive and renderJustActive only choose the layer for
    ''' those body shapes that use layerName.
    ''' </summary>
    Friend Function render(ByVal blck As classEntitiesCollection, ByRef parentDS As encapDesignSection, _
                           ByVal isActive As Boolean, ByVal renderJustActive As Boolean) As sPolylineType
        Dim INSpnt As sVertexType

        Dim Wdth As Double
        Dim Lngth As Double

        Dim layerName As String
        ' Active walls go to WALL, or to WALLEL_ACTIVATED when renderJustActive is set. Inactive
        ' walls go to WALL_INACTIVE.
        If isActive Then
            If renderJustActive Then
                layerName = layerName_WallsJustActive
            Else
                layerName = layerName_Walls
            End If
        Else
            layerName = layerName_WallsInactive
        End If

        If (isElement) Then
            INSpnt = New sVertexType(thisElement.X, thisElement.Top, 0)
            Wdth = thisWall.W
            Lngth = thisElement.L
        Else
            INSpnt = New sVertexType(thisWallInstance.X, thisWallInstance.Top, 0)
            Wdth = thisWall.W
            Lngth = thisWallInstance.L
        End If

        ' beamDepth and flangeThick are filled only by the soldier and tremied branches. The
        ' lagging placement below reads them, in drawing units.
        Dim beamDepth As Double
        Dim flangeThick As Double

        Select Case thisWall.WallType
            Case 0
                Dim encapBeam As New encapSteelBeam(thisWall.Beam)
                ' The section depth D and flange thickness tf are converted with convDXtoBig so
                ' they can be mixed with W, L and the insertion coordinates.
                beamDepth = parentDS.convDXtoBig(encapBeam.thisBeam.D)
                flangeThick = parentDS.convDXtoBig(encapBeam.thisBeam.tf)

                ' With ground levels set and lagging present, the body is drawn as two solid
                ' strips, one each side of the beam. Each strip is (W - beamDepth)/2 wide and runs
                ' from its own ground level down to the toe; W=0.6 and D=0.3 give 0.15-wide
                ' strips. The middle stays open for the beam, and these hatches are kept out of
                ' DXF export.
                If (flagUseSurfaceElevations And thisWall.LagType <> -1) Then
                    Dim sideWidth As Double = (Wdth - beamDepth) / 2
                    Dim leftStrip As New sPolylineType

                    Dim A As New sVertexType(INSpnt.x, surfaceElevationLeft, 0)
                    Dim B As New sVertexType(INSpnt.x + sideWidth, surfaceElevationLeft, 0)

                    Dim C As New sVertexType(INSpnt.x, INSpnt.y - Lngth, 0)
                    Dim D As New sVertexType(INSpnt.x + sideWidth, INSpnt.y - Lngth, 0)

                    ' The vertex order top-inner, top-outer, bottom-outer, bottom-inner traces
                    ' three sides of the strip, and the hatch built from it fills the enclosed
                    ' area.
                    leftStrip.addVertex(B)
                    leftStrip.addVertex(A)
                    leftStrip.addVertex(C)
                    leftStrip.addVertex(D)

                    blck.addPolyline(leftStrip)

                    Dim Hatch_1 As New sHatchType(leftStrip)
                    Hatch_1.isSolid = True
                    Hatch_1.drawBoundary = False
                    Hatch_1.fillColor = "254"
                    Hatch_1.textureScale = 0.7
                    Hatch_1.exportToDXF = False

                    blck.addHatch(Hatch_1)

                    Dim rightStrip As New sPolylineType

                    ' The right strip mirrors the left one: it runs from the far face X+W inward
                    ' by sideWidth and starts at the right ground level.
                    Dim A_1 As New sVertexType(INSpnt.x + Wdth, surfaceElevationRight, 0)
                    Dim B_1 As New sVertexType(INSpnt.x + Wdth - sideWidth, surfaceElevationRight, 0)

                    Dim C_1 As New sVertexType(INSpnt.x + Wdth, INSpnt.y - Lngth, 0)
                    Dim D_1 As New sVertexType(INSpnt.x + Wdth - sideWidth, INSpnt.y - Lngth, 0)

                    rightStrip.addVertex(B_1)
                    rightStrip.addVertex(A_1)
                    rightStrip.addVertex(C_1)
                    rightStrip.addVertex(D_1)

                    blck.addPolyline(rightStrip)

                    Dim Hatch_2 As New sHatchType(rightStrip)
                    Hatch_2.isSolid = True
                    Hatch_2.drawBoundary = False
                    Hatch_2.fillColor = "254"
                    Hatch_2.textureScale = 0.7
                    Hatch_2.exportToDXF = False

                    blck.addHatch(Hatch_2)

                Else
                    ' Without surface data the whole body is one solid rectangle from Top down by
                    ' L; the negative height draws it downward.
                    Dim pileFill As sHatchType = blck.addFilledRectangle(INSpnt.x, INSpnt.y, Wdth, -Lngth, layerName)
                    pileFill.isSolid = True
                    pileFill.drawBoundary = True
                    pileFill.fillColor = "254"
                    pileFill.textureScale = 0.7
                End If


                ' Class indices 0, 8, 14 and 40 are reinforced piles, drawn with rebar and hoops
                ' by renderMainPileSide at the wall axis. Every other class shows the steel beam
                ' through renderWithCuts, centred on the same axis.
                Select Case thisWall.WallTypeClassIndex
                    Case 0, 8, 14, 40
                        Dim INSpnt1 As New sVertexType(INSpnt.x + Wdth / 2, INSpnt.y, 0)
                        renderMainPileSide(blck, parentDS, thisWall, INSpnt1, False)

                    Case Else
                        encapBeam.renderWithCuts(blck, parentDS, INSpnt.x + Wdth / 2, INSpnt.y, 180, Lngth, -1, layerName_Beams, 90, 90)

                End Select

                ' The lagging type selects the drawing: -1 draws nothing, 1 a concrete slab
                ' through renderDiaphragmWallSide, 0 timber boards and 2 a steel plate.
                Select Case thisWall.LagType
                    Case -1
                        'No Lagging 

                    Case 1
                        ' Lagging.y starts at Top and is replaced by the higher ground level when
                        ' surface data is set. Lagging.x is set for each position below.
                        Dim Lagging As New sVertexType
                        Lagging.y = INSpnt.y
                        Dim thisLagging As ConcreteLagging
                        Dim Tlag As Double
                        Dim Distance1 As Double

                        Dim finalInsPnt As sVertexType

                        ' A negative concrete lagging index falls back to the first table entry
                        ' instead of being used as an index.
                        If thisWall.LagIndex_Conc < 0 Then
                            thisLagging = parentDS.arrayRefs.rConcreteLaggingSections(0)
                        Else
                            thisLagging = parentDS.arrayRefs.rConcreteLaggingSections(thisWall.LagIndex_Conc)
                        End If

                        Tlag = parentDS.convDXtoBig(thisLagging.MySlab.H)


                        Dim INSpnt1 As New sVertexType(INSpnt.x + Wdth / 2, INSpnt.y, 0)

                        ' f2 marks piles whose outer face, W/2 from the axis, is the bearing face:
                        ' any wall wider than the beam, plus classes 0 and 40. For positions -2
                        ' and 2 it puts the lagging against W/2 unless the class is 1, 2, 4 or 5,
                        ' which use the beam face at beamDepth/2. Lagging.x is always the
                        ' lagging's centre line.
                        Dim f2 As Boolean = thisWall.W > beamDepth Or thisWall.WallTypeClassIndex = 0 Or thisWall.WallTypeClassIndex = 40

                        Dim x0 As Double
                        Select Case thisWall.LagPosition

                            Case -2 'Behind Lagging
                                'ThisWall.W and not ThisWall.Beam.D as Dimension
                                If (f2 And Not (thisWall.WallTypeClassIndex = 1 Or thisWall.WallTypeClassIndex = 2 Or _
                                               thisWall.WallTypeClassIndex = 4 Or thisWall.WallTypeClassIndex = 5)) Then

                                    ' Example: with the axis at 5, W=0.8, beamDepth=0.4 and
                                    ' Tlag=0.1, this branch puts the lagging centre at 5-0.4-0.05
                                    ' = 4.55, and the other branch puts it at 5-0.2-0.05 = 4.75.
                                    Lagging.x = INSpnt1.x - thisWall.W / 2 - Tlag / 2
                                    x0 = INSpnt1.x - thisWall.W / 2

                                Else
                                    x0 = INSpnt1.x - beamDepth / 2 - Tlag / 2
                                    Lagging.x = INSpnt1.x - beamDepth / 2 - Tlag / 2

                                End If

                            ' The mid-flange positions set the lagging just inside the flange on
                            ' either side. The centre lies at the beam face, plus the flange
                            ' thickness, plus half the lagging thickness, mirrored for +1.
                            Case -1 'Mid-Flange
                                x0 = INSpnt1.x - beamDepth / 2 + flangeThick + Tlag
                                Lagging.x = INSpnt1.x - beamDepth / 2 + flangeThick + Tlag / 2

                            ' Position 0 centres the lagging on the pile axis.
                            Case 0 'Next to Web
                                x0 = INSpnt1.x
                                Lagging.x = INSpnt1.x

                            Case 1 'Mid-Flange
                                x0 = INSpnt1.x + beamDepth / 2 - flangeThick - Tlag
                                Lagging.x = INSpnt1.x + beamDepth / 2 - flangeThick - Tlag / 2

                            Case 2 'Before Lagging
                                'ThisWall.W and not ThisWall.Beam.D as Dimension
                                If (f2 And Not (thisWall.WallTypeClassIndex = 1 Or thisWall.WallTypeClassIndex = 2 Or _
                                               thisWall.WallTypeClassIndex = 4 Or thisWall.WallTypeClassIndex = 5)) Then
                                    Lagging.x = INSpnt1.x + thisWall.W / 2 + Tlag / 2
                                    x0 = INSpnt1.x + thisWall.W / 2

                                Else
                                    x0 = INSpnt1.x + beamDepth / 2 + Tlag / 2
                                    Lagging.x = INSpnt1.x + beamDepth / 2 + Tlag / 2

                                End If
                        End Select

                        ' With ground levels set, the lagging starts at the higher level and spans
                        ' only the difference: left 10 and right 6 give a top at 10 and a length
                        ' of 4. Otherwise it runs from Top for the full length.
                        If flagUseSurfaceElevations Then
                            Lagging.y = Math.Max(surfaceElevationLeft, surfaceElevationRight)
                            Distance1 = Math.Abs(surfaceElevationLeft - surfaceElevationRight)
                        Else
                            Distance1 = Lngth
                        End If

                        ' renderDiaphragmWallSide expects the slab's left edge and a length.
                        ' Passing Distance1 as customL overrides the element or instance length.
                        Dim x1 As Double = Lagging.x - Tlag / 2
                        Dim y1 As Double = Lagging.y


                        finalInsPnt = New sVertexType(x1, y1, 0)
                        renderDiaphragmWallSide(blck, parentDS, thisLagging.MySlab, finalInsPnt, layerName_Walls, Distance1)

                    Case 0, 2 'Timber and steel lagging
                        Dim Lagging As New sVertexType
                        Lagging.y = INSpnt.y
                        Dim Tlag As Double
                        Dim Distance1 As Double
                        ' Timber takes its thickness from the timber lagging table and steel uses
                        ' the wall's Lag_SteelT; both are converted to drawing units.
                        If thisWall.LagType = 0 Then
                            Dim thisLagging As TimberLagging = parentDS.arrayRefs.rTimberLaggingSections(thisWall.LagIndex_Timber)
                            Tlag = parentDS.convDXtoBig(thisLagging.Thick)
                        Else
                            Tlag = parentDS.convDXtoBig(thisWall.Lag_SteelT)
                        End If
                        'Begin Rendering Lines
                        Dim LagSpace As Double

                        ' The board pitch depends on the unit system: 1 when getUnitSystem returns
                        ' 1, otherwise 0.33. Each board is drawn at 95 percent of the pitch, so a
                        ' gap separates neighbouring boards.
                        If parentDS.getUnitSystem = 1 Then
                            LagSpace = 1
                        Else
                            LagSpace = 0.33
                        End If

                        Dim LaggingLine As Double = 0.95 * LagSpace
                        Dim INSpnt1 As New sVertexType(INSpnt.x + Wdth / 2, INSpnt.y, 0)
                        Dim f2 As Boolean = thisWall.W > beamDepth Or thisWall.WallTypeClassIndex = 0 Or thisWall.WallTypeClassIndex = 40
                        Dim x0 As Double
                        Select Case thisWall.LagPosition
                            Case -2 'Behind Lagging
                                'ThisWall.W and not ThisWall.Beam.D as Dimension
                                If (f2 And Not (thisWall.WallTypeClassIndex = 1 Or thisWall.WallTypeClassIndex = 2 Or _
                                               thisWall.WallTypeClassIndex = 4 Or thisWall.WallTypeClassIndex = 5)) Then

                                    Lagging.x = INSpnt1.x - thisWall.W / 2 - Tlag / 2
                                    x0 = INSpnt1.x - thisWall.W / 2

                                Else
                                    x0 = INSpnt1.x - beamDepth / 2 - Tlag / 2
                                    Lagging.x = INSpnt1.x - beamDepth / 2 - Tlag / 2

                                End If

                            Case -1 'Mid-Flange
                                x0 = INSpnt1.x - beamDepth / 2 + flangeThick + Tlag
                                Lagging.x = INSpnt1.x - beamDepth / 2 + flangeThick + Tlag / 2

                            Case 0 'Next to Web
                                x0 = INSpnt1.x
                                Lagging.x = INSpnt1.x

                            Case 1 'Mid-Flange
                                x0 = INSpnt1.x + beamDepth / 2 - flangeThick - Tlag
                                Lagging.x = INSpnt1.x + beamDepth / 2 - flangeThick - Tlag / 2

                            Case 2 'Before Lagging
                                'ThisWall.W and not ThisWall.Beam.D as Dimension
                                If (f2 And Not (thisWall.WallTypeClassIndex = 1 Or thisWall.WallTypeClassIndex = 2 Or _
                                               thisWall.WallTypeClassIndex = 4 Or thisWall.WallTypeClassIndex = 5)) Then
                                    Lagging.x = INSpnt1.x + thisWall.W / 2 + Tlag / 2
                                    x0 = INSpnt1.x + thisWall.W / 2
                                Else
                                    x0 = INSpnt1.x + beamDepth / 2 + Tlag / 2
                                    Lagging.x = INSpnt1.x + beamDepth / 2 + Tlag / 2

                                End If
                        End Select


                        If flagUseSurfaceElevations Then
                            Lagging.y = Math.Max(surfaceElevationLeft, surfaceElevationRight)
                            Distance1 = Math.Abs(surfaceElevationLeft - surfaceElevationRight)
                        Else
                            Distance1 = Lngth
                        End If

                        ' Steel lagging is one solid rectangle centred on Lagging.x, running down
                        ' from Lagging.y by Distance1.
                        If (thisWall.LagType = 2) Then
                            'steel
                            Dim rct As sHatchType = blck.addFilledRectangle(Lagging.x - Tlag / 2, Lagging.y, Tlag, -Distance1, layerName_Lagging)
                            rct.isSolid = True
                            rct.drawBoundary = True
                            rct.fillColor = "163"
                        Else
                            'timber
                            Dim nRows As Integer = CInt((Distance1 / LagSpace) - 1)
                            Dim currentLineLn As Double

                            ' The loop runs nRows+1 times. With Distance1=4.5 and pitch 1,
                            ' CInt(3.5) rounds to 4, giving five boards starting 0, 1, 2, 3 and 4
                            ' below the top. The fifth would reach 5, so it is cut to 1-(5-4.5) =
                            ' 0.5 and ends exactly at 4.5.
                            For ii As Integer = 0 To nRows
                                currentLineLn = LaggingLine
                                ' Only a board that would pass the lagging's end is shortened, to
                                ' the length left between its start and Distance1.
                                If (LagSpace * (ii + 1)) > Distance1 Then
                                    currentLineLn = LagSpace - ((LagSpace * (ii + 1)) - Distance1)
                                End If
                                Dim x1 As Double = Lagging.x - Tlag / 2
                                Dim y1 As Double = Lagging.y - (LagSpace * ii)
                                ' Each board is drawn as a rectangle with both diagonals, forming
                                ' an X across it.
                                Dim rct As sPolylineType = blck.addRectangle(x1, y1, Tlag, -currentLineLn, layerName_Lagging)
                                blck.addLine(New slineType(x1, y1, x1 + Tlag, y1 - currentLineLn, layerName_Lagging, "ByLayer"))
                                blck.addLine(New slineType(x1 + Tlag, y1, x1, y1 - currentLineLn, layerName_Lagging, "ByLayer"))
                            Next
                        End If

                End Select

            ' Sheet piles show only an outlined, non-solid hatch of the full wall area, on the
            ' beam layer.
            Case 1
                Dim Hatch_1 As sHatchType = blck.addFilledRectangle(INSpnt.x, INSpnt.y, Wdth, -Lngth, layerName_Beams)
                Hatch_1.isSolid = False
                Hatch_1.drawBoundary = True
                Hatch_1.fillColor = "254"
                Hatch_1.textureScale = 0.7
            ' Secant walls draw a solid body and then, like soldier piles, reinforcement for
            ' classes 0, 8 and 14 or the steel beam for the others. Class 40 is not in this list.
            Case 2
                Dim Hatch_1 As sHatchType = blck.addFilledRectangle(INSpnt.x, INSpnt.y, Wdth, -Lngth, layerName) 'steel solid
                Hatch_1.isSolid = True
                Hatch_1.drawBoundary = True
                Hatch_1.fillColor = "254"
                Hatch_1.textureScale = 0.7

                Dim encapBeam As New encapSteelBeam(thisWall.Beam)
                Select Case thisWall.WallTypeClassIndex
                    Case 0, 8, 14
                        Dim INSpnt1 As New sVertexType(INSpnt.x + Wdth / 2, INSpnt.y, 0)
                        renderMainPileSide(blck, parentDS, thisWall, INSpnt1, False)
                    Case Else
                        encapBeam.renderWithCuts(blck, parentDS, INSpnt.x + Wdth / 2, INSpnt.y, 180, Lngth, -1, layerName_Beams, 90, 90)
                End Select

                ' When the secondary piles differ in size, two dashed lines mark their diameter
                ' about the axis. W=1 and a size of 0.8 put them at 0.1 and 0.9 from the left
                ' edge.
                If thisWall.Secant_EmptyPile_Different Then
                    Dim rd As Double = thisWall.Secant_EmptyPile_Size / 2
                    Dim l1 As New slineType(INSpnt.x + Wdth / 2 - rd, INSpnt.y, INSpnt.x + Wdth / 2 - rd, INSpnt.y - Lngth, layerName, "ByLayer")
                    l1.lineType = "DASH"
                    Dim l2 As New slineType(INSpnt.x + Wdth / 2 + rd, INSpnt.y, INSpnt.x + Wdth / 2 + rd, INSpnt.y - Lngth, layerName, "ByLayer")
                    l2.lineType = "DASH"
                    blck.addLine(l1)
                    blck.addLine(l2)
                End If

            Case 3
                Dim Hatch_1 As sHatchType = blck.addFilledRectangle(INSpnt.x, INSpnt.y, Wdth, -Lngth, layerName) 'tangent
                Hatch_1.isSolid = True
                Hatch_1.drawBoundary = True
                Hatch_1.fillColor = "254"
                Hatch_1.textureScale = 0.7

                Dim encapBeam As New encapSteelBeam(thisWall.Beam)
                Select Case thisWall.WallTypeClassIndex
                    Case 0, 8, 14
                        Dim INSpnt1 As New sVertexType(INSpnt.x + Wdth / 2, INSpnt.y, 0)
                        renderMainPileSide(blck, parentDS, thisWall, INSpnt1, False)
                    Case Else
                        encapBeam.renderWithCuts(blck, parentDS, INSpnt.x + Wdth / 2, INSpnt.y, 180, Lngth, -1, layerName_Beams, 90, 90)
                End Select

                ' With a pile offset, a solid strip PileOffset wide is drawn to the right of the
                ' body, with a solid line at its outer edge and a dashed line at X plus the
                ' offset.
                If thisWall.UsePileOffset And thisWall.WallType = 3 Then
                    Dim D0 As Double = thisWall.PileOffset
                    Dim rd As Double = thisWall.Secant_EmptyPile_Size / 2

                    Dim l As New slineType(INSpnt.x + Wdth + D0, INSpnt.y, INSpnt.x + Wdth + D0, INSpnt.y - Lngth, layerName, "ByLayer")
                    Dim l2 As New slineType(INSpnt.x + Wdth, INSpnt.y, INSpnt.x + Wdth, INSpnt.y, layerName, "ByLayer")
                    Dim l_2 As New slineType(INSpnt.x + D0, INSpnt.y - Lngth, INSpnt.x + D0, INSpnt.y - Lngth, layerName, "ByLayer")
                    Dim l3 As New slineType(INSpnt.x + D0, INSpnt.y, INSpnt.x + D0, INSpnt.y - Lngth, layerName, "ByLayer")
                    l3.lineType = "DASH"
                    blck.addLine(l)
                    blck.addLine(l3)
                    blck.addLine(l2)
                    blck.addLine(l_2)

                    Dim rt As sHatchType = blck.addFilledRectangle(INSpnt.x + Wdth, INSpnt.y, D0, -Lngth, layerName)
                    rt.isSolid = True
                    rt.drawBoundary = True
                    rt.fillColor = "254"
                    rt.textureScale = 0.7
                End If

            ' Diaphragm walls draw the first concrete section. The -1 tells
            ' renderDiaphragmWallSide to keep the element or instance length.
            Case 4
                Dim thisConcrete As ConcreteSection = thisWall.Diaphragm(0)
                renderDiaphragmWallSide(blck, parentDS, thisConcrete, INSpnt, layerName, -1)

            ' Tremied walls always show the steel beam with cuts over a solid body, whatever the
            ' class index.
            Case 5

                Dim Hatch_1 As sHatchType = blck.addFilledRectangle(INSpnt.x, INSpnt.y, Wdth, -Lngth, layerName) 'tremied
                Hatch_1.isSolid = True
                Hatch_1.drawBoundary = True
                Hatch_1.fillColor = "254"

                Dim encapBeam As New encapSteelBeam(thisWall.Beam)
                encapBeam.renderWithCuts(blck, parentDS, INSpnt.x + Wdth / 2, INSpnt.y, 180, Lngth, -1, layerName_Beams, 90, 90)
                beamDepth = parentDS.convDXtoBig(encapBeam.thisBeam.D)
                flangeThick = parentDS.convDXtoBig(encapBeam.thisBeam.tf)

            Case Else
                Dim Hatch_1 As sHatchType = blck.addFilledRectangle(INSpnt.x, INSpnt.y, Wdth, -Lngth, layerName)
                Hatch_1.isSolid = True
                Hatch_1.drawBoundary = True
                Hatch_1.fillColor = "254"
                Hatch_1.textureScale = 0.7
        End Select

        Return Nothing

    End Function

    ''' <summary>
    ''' Draws one repeat of the wall in plan view into blck and returns blck. insertPnt is the pile
    ''' centre, and the bay runs from it in +y for one spacing. isAlternate flips or offsets
    ''' alternating piles, and isLast suppresses the infill that would reach toward a following
    ''' pile.
    ''' </summary>
    Friend Function renderSection(ByVal blck As classEntitiesCollection, ByRef parentDS As encapDesignSection,
                                  ByRef insertPnt As sVertexType, ByVal isAlternate As Boolean,
                                  ByVal isLast As Boolean,
                                  Optional ByVal spacing As Double = -1) As classEntitiesCollection

        ' A spacing of zero or less means the default: the converted sheet width b for sheet
        ' piles, otherwise the wall's S.
        If (spacing <= 0) Then
            If (thisWall.WallType = 1) Then
                spacing = parentDS.convDXtoBig(thisWall.Sheet.b)
            Else
                spacing = thisWall.S
            End If
        End If

        Select Case thisWall.WallType
            Case 0 'Soldier
                ' Soldier piles draw the pile section first, then the lagging in the bay toward
                ' the next pile.
                renderMainPile(blck, parentDS, thisWall, insertPnt, isAlternate)

                Dim encapBeam As New encapSteelBeam(thisWall.Beam)
                Dim beamDepth As Double = parentDS.convDXtoBig(encapBeam.thisBeam.D)
                Dim flangeThick As Double = parentDS.convDXtoBig(encapBeam.thisBeam.tf)

                'Lagging
                If (Not isLast) Then
                    Dim Lagging As New sVertexType
                    Dim Tlag As Double
                    Dim thisLagging As ConcreteLagging
                    Dim x0 As Double

                    ' The lagging is shortened by three web thicknesses and centred in the bay.
                    ' Spacing 2.0 and tw 0.01 give f1 = 1.97, starting 0.015 above the pile
                    ' centre.
                    Dim f1 As Double = spacing - parentDS.convDXtoBig(encapBeam.thisBeam.tw) * 3.0

                    Lagging.y = insertPnt.y + (spacing - f1) / 2.0

                    ' Tlag comes from the timber or concrete lagging table or from the wall's
                    ' steel thickness. With no lagging it stays 0.
                    Select Case thisWall.LagType
                        Case -1
                            'No Lagging 

                        Case 0
                            Dim lagTimber As TimberLagging = parentDS.arrayRefs.rTimberLaggingSections(thisWall.LagIndex_Timber)
                            Tlag = parentDS.convDXtoBig(lagTimber.Thick)

                        Case 1
                            If thisWall.LagIndex_Conc < 0 Then
                                thisLagging = parentDS.arrayRefs.rConcreteLaggingSections(0)
                            Else
                                thisLagging = parentDS.arrayRefs.rConcreteLaggingSections(thisWall.LagIndex_Conc)
                            End If

                            Tlag = parentDS.convDXtoBig(thisLagging.MySlab.H)

                        Case 2
                            Tlag = parentDS.convDXtoBig(thisWall.Lag_SteelT)
                    End Select

                    ' In plan only W > beamDepth decides f2; the elevation code also counts
                    ' classes 0 and 40.
                    Dim f2 As Boolean = thisWall.W > beamDepth

                    Select Case thisWall.LagPosition
                        Case -2 'Behind Lagging
                            'ThisWall.W and not ThisWall.Beam.D as Dimension
                            If (f2 And Not (thisWall.WallTypeClassIndex = 1 Or thisWall.WallTypeClassIndex = 2 Or _
                                           thisWall.WallTypeClassIndex = 4 Or thisWall.WallTypeClassIndex = 5)) Then

                                Lagging.x = insertPnt.x - thisWall.W / 2 - Tlag / 2
                                x0 = insertPnt.x - thisWall.W / 2

                            Else
                                x0 = insertPnt.x - beamDepth / 2 - Tlag / 2
                                Lagging.x = insertPnt.x - beamDepth / 2 - Tlag / 2

                            End If

                        Case -1 'Mid-Flange
                            x0 = insertPnt.x - beamDepth / 2 + flangeThick + Tlag
                            Lagging.x = insertPnt.x - beamDepth / 2 + flangeThick + Tlag / 2

                        Case 0 'Next to Web
                            x0 = insertPnt.x
                            Lagging.x = insertPnt.x

                        Case 1 'Mid-Flange
                            x0 = insertPnt.x + beamDepth / 2 - flangeThick - Tlag
                            Lagging.x = insertPnt.x + beamDepth / 2 - flangeThick - Tlag / 2

                        Case 2 'Before Lagging
                            'ThisWall.W and not ThisWall.Beam.D as Dimension
                            If (f2 And Not (thisWall.WallTypeClassIndex = 1 Or thisWall.WallTypeClassIndex = 2 Or _
                                           thisWall.WallTypeClassIndex = 4 Or thisWall.WallTypeClassIndex = 5)) Then

                                Lagging.x = insertPnt.x + thisWall.W / 2 + Tlag / 2
                                x0 = insertPnt.x + thisWall.W / 2

                            Else
                                x0 = insertPnt.x + beamDepth / 2 + Tlag / 2
                                Lagging.x = insertPnt.x + beamDepth / 2 + Tlag / 2

                            End If
                    End Select

                    ' When a round pile is wider than the beam and the lagging sits inside it
                    ' (position not ±2), the lagging is trimmed to start and end on the pile
                    ' circles. With W=0.8 at position 0, xSheet=0 and Rsheet=0.4, so the lagging
                    ' starts 0.4 above the centre and f1 = spacing-0.8. With xSheet=0.1,
                    ' Rsheet≈0.412, the start is ≈0.388 and f1 ≈ spacing-0.775.
                    If f2 And Not (thisWall.WallTypeClassIndex = 1) Then
                        Dim xSheet As Double = Math.Abs(x0 - insertPnt.x)
                        Dim Rsheet As Double = Math.Sqrt((thisWall.W / 2) ^ 2 + xSheet ^ 2)

                        If Math.Abs(thisWall.LagPosition) <> 2 Then
                            f1 = spacing - thisWall.W * 2 + Rsheet * 2
                            Lagging.y = insertPnt.y + thisWall.W - Rsheet
                        End If
                    End If

                    ' Concrete lagging is drawn as a diaphragm panel in plan.
                    ' renderDiaphragmWallTop centres on the point's x and uses f1 as the panel
                    ' height, so Lagging.x acts as the slab centre.
                    If thisWall.LagType = 1 Then
                        'concrete
                        Me.renderDiaphragmWallTop(blck, parentDS, thisLagging.MySlab, Lagging, f1)
                    Else
                        ' Timber and steel lagging share one rectangle, drawn from Lagging.y
                        ' upward by f1 and centred on Lagging.x.
                        Dim rct As sHatchType = blck.addFilledRectangle(Lagging.x - Tlag / 2.0, Lagging.y, Tlag, f1, layerName_Lagging)
                        rct.drawBoundary = True
                        ' Steel lagging gets a solid fill and timber a non-solid pattern; both
                        ' keep the boundary and the same texture scale.
                        If (thisWall.LagType = 2) Then
                            'steel
                            rct.fillColor = "163"
                            rct.isSolid = True
                        Else
                            'timber
                            rct.fillColor = "30"
                            rct.isSolid = False
                        End If
                        rct.textureScale = 0.7
                    End If
                End If

            ' Sheet piles draw one profile per bay at the insertion point; isAlternate flips it.
            Case 1 'Sheet
                Dim CurrentSheet As SheetPile = thisWall.Sheet
                renderSheetPile(blck, parentDS, CurrentSheet, insertPnt, isAlternate)

            Case 2 'Secant
                ' Secant walls pass the bay spacing and isLast on, because the secondary piles
                ' fill the bay up to the next main pile.
                renderSecantPile(blck, parentDS, thisWall, insertPnt, spacing, isAlternate, isLast)

            ' Tangent piles draw only the pile itself, with no infill in the bay.
            Case 3 'Tangent
                renderMainPile(blck, parentDS, thisWall, insertPnt, isAlternate)

            ' Diaphragm panels take their height from S, whatever spacing was passed.
            Case 4 'Diaphragm
                Dim CurrentConcrete As ConcreteSection = thisWall.Diaphragm(0)
                renderDiaphragmWallTop(blck, parentDS, CurrentConcrete, insertPnt, thisWall.S)

            Case 5 ' Tremied
                Dim encapBeam As New encapSteelBeam(thisWall.Beam)
                Dim beamDepth As Double = parentDS.convDXtoBig(encapBeam.thisBeam.D)

                Dim wdth As Double = thisWall.W

                ' D0 stays 0, so every beam section in this branch sits on the insertion x.
                Dim D0 As Double = 0

                ' Class 23 draws two channel sections at plus and minus half the channel offset,
                ' facing opposite ways through the ±90 rotations. Class 24 draws one section moved
                ' up by half the flange width. Every other class draws one centred section.
                Select Case thisWall.WallTypeClassIndex
                    Case 23 'Double Channel
                        Dim channelOff As Double = parentDS.convDXtoBig(thisWall.ChannelOffset / 2.0)

                        encapBeam.renderSection(blck, parentDS, insertPnt.x + D0, insertPnt.y + channelOff, 90, layerName_Beams)
                        encapBeam.renderSection(blck, parentDS, insertPnt.x + D0, insertPnt.y - channelOff, -90, layerName_Beams)

                    Case 24 'Double IPE
                        Dim IPEoff As Double = parentDS.convDXtoBig(encapBeam.thisBeam.bf) / 2.0
                        Dim rot As Double = 90.0

                        encapBeam.renderSection(blck, parentDS, insertPnt.x + D0, insertPnt.y + IPEoff, rot, layerName_Beams)

                    Case Else
                        encapBeam.renderSection(blck, parentDS, insertPnt.x + D0, insertPnt.y, 90, layerName_Beams)
                End Select

                ' The background fills W by spacing, starting from cnt, half W left of the pile
                ' centre. Except for class 23, two bracket polylines outline only the outer faces
                ' and stop at the beam faces. For example, W=1 and D=0.4 give brackets from 0 to
                ' 0.3 and from 0.7 to 1 across the wall.
                If (Not isLast) Then
                    'Hatch Background
                    Dim cnt As New sVertexType(insertPnt.x - wdth / 2.0, insertPnt.y, 0)
                    Dim hat_1 As sHatchType

                    hat_1 = blck.addFilledRectangle(cnt.x, cnt.y, thisWall.W, spacing, layerName_Walls)
                    hat_1.fillColor = "254"
                    If (thisWall.WallTypeClassIndex = 23) Then
                        hat_1.drawBoundary = True
                    Else
                        Dim pl3 As New sPolylineType(layerName_Walls, "ByLayer")
                        pl3.addVertex(New sVertexType(cnt.x + wdth / 2.0 - beamDepth / 2.0, cnt.y, 0))
                        pl3.addVertex(New sVertexType(cnt.x, cnt.y, 0))
                        pl3.addVertex(New sVertexType(cnt.x, cnt.y + spacing, 0))
                        pl3.addVertex(New sVertexType(cnt.x + wdth / 2.0 - beamDepth / 2.0, cnt.y + spacing, 0))
                        blck.addPolyline(pl3)

                        Dim pl4 As New sPolylineType(layerName_Walls, "ByLayer")
                        pl4.addVertex(New sVertexType(cnt.x + wdth / 2.0 + beamDepth / 2.0, cnt.y, 0))
                        pl4.addVertex(New sVertexType(cnt.x + wdth, cnt.y, 0))
                        pl4.addVertex(New sVertexType(cnt.x + wdth, cnt.y + spacing, 0))
                        pl4.addVertex(New sVertexType(cnt.x + wdth / 2.0 + beamDepth / 2.0, cnt.y + spacing, 0))
                        blck.addPolyline(pl4)

                    End If
                End If


            ' Combined walls draw one or two beams at the pile and, unless last, two sheet piles
            ' in the bay. availSpacing is what remains after the beam flange and two sheet widths,
            ' and Yoffset centres the pair. Spacing 3, bf 0.4 and SheetB 0.6 give avail 1.4 and
            ' Yoffset 0.9, so the sheets run from 0.9 to 1.5 and from 1.5 to 2.1, centred on 1.5.
            Case 8 'Combined sheet pile
                Dim encapBeam As New encapSteelBeam(thisWall.Beam)
                Dim beamD As Double = parentDS.convDXtoBig(encapBeam.thisBeam.D)
                Dim beambf As Double = parentDS.convDXtoBig(encapBeam.thisBeam.bf)
                Dim beamtf As Double = parentDS.convDXtoBig(encapBeam.thisBeam.tf)

                Dim thisSheetPile As SheetPile = thisWall.Sheet
                ' The sheet dimensions are converted to drawing units; SheetB sets the width each
                ' sheet takes up in the bay.
                Dim SheetH As Double = parentDS.convDXtoBig(thisSheetPile.h)
                Dim SheetB As Double = parentDS.convDXtoBig(thisSheetPile.b)
                Dim SheetAngle As Double = thisSheetPile.Alpha
                Dim SheetTF As Double = parentDS.convDXtoBig(thisSheetPile.Tf)
                Dim SheetTW As Double = parentDS.convDXtoBig(thisSheetPile.Tw)

                Dim availSpacing As Double
                Dim Xoffset As Double
                Dim Yoffset As Double

                Dim rotateSheet As Boolean = True

                ' Class 26 draws one beam, class 27 two beams side by side, and class 28 one beam
                ' with the sheets shifted left by half the sheet height and not rotated. Other
                ' class indices draw no beam and leave both offsets at zero.
                Select Case thisWall.WallTypeClassIndex
                    Case 26
                        availSpacing = spacing - beambf - 2.0 * SheetB
                        Xoffset = SheetH / 2.0 - beamD / 2.0
                        Yoffset = beambf / 2.0 + availSpacing / 2.0

                        renderMainPile(blck, parentDS, thisWall, insertPnt, False)

                    Case 27
                        availSpacing = spacing - beambf - 2.0 * SheetB
                        Xoffset = SheetH / 2.0 - beamD / 2.0
                        Yoffset = beambf / 2.0 + availSpacing / 2.0

                        ' The 0.01 tolerance leaves a small gap between the two beams, which sit
                        ' at ±(bf/2 + 0.005) from the insertion point.
                        Dim tolerance As Double = 0.01

                        Dim InsertPntIPE1 As New sVertexType(insertPnt.x, insertPnt.y - beambf / 2 - tolerance / 2, 0)
                        Dim InsertPntIPE2 As New sVertexType(insertPnt.x, insertPnt.y + beambf / 2 + tolerance / 2, 0)

                        renderMainPile(blck, parentDS, thisWall, InsertPntIPE1, False)
                        renderMainPile(blck, parentDS, thisWall, InsertPntIPE2, False)

                    Case 28
                        availSpacing = spacing - beambf - 2.0 * SheetB
                        Xoffset = -SheetH / 2.0
                        Yoffset = beambf / 2.0 + availSpacing / 2.0

                        renderMainPile(blck, parentDS, thisWall, insertPnt, False)
                        rotateSheet = False
                End Select

                ' The last bay has no following pile, so no sheets are drawn after it.
                If (Not isLast) Then
                    Dim ThisSheetPileData As CombinedSheetPileAdditionalData = thisWall.CombinedSheetData

                    Dim InsertPntSheet1 As New sVertexType(insertPnt.x + Xoffset, insertPnt.y + Yoffset, 0)
                    Dim InsertPntSheet2 As New sVertexType(insertPnt.x + Xoffset, insertPnt.y + Yoffset + SheetB, 0)

                    ' The two sheets get opposite isAlternate values, so the pair always
                    ' alternates; rotateSheet only decides which of the two is flipped.
                    renderSheetPile(blck, parentDS, thisSheetPile, InsertPntSheet1, rotateSheet)
                    renderSheetPile(blck, parentDS, thisSheetPile, InsertPntSheet2, Not rotateSheet)
                End If

            ' Unknown types draw an outlined box W by spacing, starting at the insertion point.
            Case Else
                Dim Hatch_1 As sHatchType = blck.addFilledRectangle(insertPnt.x, insertPnt.y, thisWall.W, spacing, layerName_Walls)
                Hatch_1.isSolid = False
                Hatch_1.drawBoundary = True
                Hatch_1.fillColor = "7"
                Hatch_1.textureScale = 0.7
        End Select

        Return blck

    End Function

    ''' <summary>
    ''' Adds plan-view dimensions and labels to prj.entities and returns that collection. For a bay
    ''' that is not last it draws the wall width and the pile spacing. For the last bay it draws
    ''' callouts instead: lagging thickness, sheet designation, secondary pile size, pile offset,
    ''' concrete cover and reinforcement labels, and the beam designation.
    ''' </summary>
    Friend Function renderSectionDimensions(ByRef prj As classProject, ByRef parentDS As encapDesignSection, ByRef insertPnt As sVertexType, _
                                       ByVal txtHt As Double, ByVal layerName As String, _
                                   ByVal isAlternate As Boolean, ByVal isLast As Boolean, _
                                   Optional ByVal spacing As Double = -1) As classEntitiesCollection

        Dim blck As classEntitiesCollection = prj.entities

        ' distHor, three text heights, is the standard offset for dimension lines and the standard
        ' leader length throughout.
        Dim distHor As Double = txtHt * 3

        If (spacing <= 0) Then
            If (thisWall.WallType = 1) Then
                spacing = parentDS.convDXtoBig(thisWall.Sheet.b)
            Else
                spacing = thisWall.S
            End If
        End If

        ' R is the wall width W, used directly as a drawing length for every dimension point.
        Dim R As Double = thisWall.W

        Dim extraDist As Double = 0

        Dim p1 As sVertexType
        Dim p2 As sVertexType

        ' The width and spacing dimensions belong to bays that have a following pile; the last
        ' call draws the callouts instead.
        If (Not isLast) Then

            ' p1 and p2 mark the left edge level with the next pile and with this pile; they
            ' dimension the spacing.
            p1 = New sVertexType(insertPnt.x - R / 2.0, insertPnt.y + spacing, 0)
            p2 = New sVertexType(insertPnt.x - R / 2.0, insertPnt.y, 0)

            Dim dimSide As Integer = 1

            Dim p3 As sVertexType
            Dim p4 As sVertexType

            Select Case thisWall.WallType
                ' Pile walls dimension the width across the circle's lowest point, half W below
                ' the centre. Class 27 lowers it by another half W, because two beams are drawn
                ' there.
                Case 0, 2, 3, 8
                    p3 = New sVertexType(insertPnt.x - R / 2.0, insertPnt.y - R / 2.0, 0)
                    p4 = New sVertexType(insertPnt.x + R / 2.0, insertPnt.y - R / 2.0, 0)

                    If thisWall.WallTypeClassIndex = 27 Then
                        p3.y -= R / 2.0
                        p4.y -= R / 2.0
                    End If

                ' Tremied walls dimension the width at the insertion point, and extraDist pushes
                ' that dimension out by half the beam depth.
                Case 5
                    p3 = New sVertexType(insertPnt.x - R / 2.0, insertPnt.y, 0)
                    p4 = New sVertexType(insertPnt.x + R / 2.0, insertPnt.y, 0)

                    'render section height
                    extraDist = parentDS.convDXtoBig(thisWall.Beam.D) / 2.0
                Case 4
                    Dim CurrentConcrete As ConcreteSection = thisWall.Diaphragm(0)

                    p3 = New sVertexType(insertPnt.x - R / 2.0, insertPnt.y, 0)
                    p4 = New sVertexType(insertPnt.x + R / 2.0, insertPnt.y, 0)

                    ' T sections dimension the web thickness on the side without the flange: type
                    ' 1 on the right edge, type 2 on the left. Type 2 also moves the spacing
                    ' dimension to the right edge and flips its side through dimSide, so the
                    ' dimensions do not collide.
                    Select Case CurrentConcrete.Type
                        Case 1 'Tsection
                            Dim Tw As Double = parentDS.convDXtoBig(CurrentConcrete.Tw)
                            Dim x1 As New sVertexType(insertPnt.x + R / 2.0, insertPnt.y + spacing / 2.0 + Tw / 2.0, 0)
                            Dim x2 As New sVertexType(insertPnt.x + R / 2.0, insertPnt.y + spacing / 2.0 - Tw / 2.0, 0)
                            prj.entities.addLinearDimension(New sLinearDimension(x1, x2, 1, distHor, txtHt, layerName, "ByLayer"))
                        Case 2 'inverted Tsection
                            Dim Tw As Double = parentDS.convDXtoBig(CurrentConcrete.Tw)
                            Dim x1 As New sVertexType(insertPnt.x - R / 2.0, insertPnt.y + spacing / 2.0 + Tw / 2.0, 0)
                            Dim x2 As New sVertexType(insertPnt.x - R / 2.0, insertPnt.y + spacing / 2.0 - Tw / 2.0, 0)
                            prj.entities.addLinearDimension(New sLinearDimension(x1, x2, 1, -distHor, txtHt, layerName, "ByLayer"))
                            p1.x += R
                            p2.x += R
                            dimSide = -1
                    End Select

                Case Else
                    p3 = New sVertexType(insertPnt.x - R / 2.0, insertPnt.y, 0)
                    p4 = New sVertexType(insertPnt.x + R / 2.0, insertPnt.y, 0)
            End Select

            ' Both dimensions are added together. A dimSide of -1 turns the spacing offset from
            ' -distHor into +distHor.
            prj.entities.addLinearDimension(New sLinearDimension(p4, p3, 2, distHor + extraDist, txtHt, layerName, "ByLayer"))

            prj.entities.addLinearDimension(New sLinearDimension(p1, p2, 1, -distHor * dimSide, txtHt, layerName, "ByLayer"))
        Else

            ' Clamps a negative concrete lagging index to 0 on the shared Wall object. The table
            ' lookups below then never use -1, and later readers of the wall see the clamped
            ' value.
            thisWall.LagIndex_Conc = Math.Max(thisWall.LagIndex_Conc, 0)

            Select Case thisWall.WallType
                Case 0 'Soldier
                    Dim thisEncapBeam As New encapSteelBeam(thisWall.Beam)
                    Dim beamD As Double = parentDS.convDXtoBig(thisEncapBeam.thisBeam.D)
                    Dim beamtf As Double = parentDS.convDXtoBig(thisEncapBeam.thisBeam.tf)

                    ' For the last soldier pile only the lagging thickness is labelled. Lagging.x
                    ' is placed as in renderSection, and arrows spanning Tlag are drawn half a
                    ' spacing below the pile centre.
                    Dim Lagging As New sVertexType
                    Dim Tlag As Double
                    Dim lagTimber As TimberLagging
                    Dim lagConcrete As ConcreteLagging

                    Dim f1 As Double = spacing - parentDS.convDXtoBig(thisEncapBeam.thisBeam.tw) * 3.0

                    Lagging.y = insertPnt.y - (spacing - f1) / 2.0

                    Select Case thisWall.LagType
                        Case -1
                            'No Lagging 

                        Case 0
                            lagTimber = parentDS.arrayRefs.rTimberLaggingSections(thisWall.LagIndex_Timber)
                            Tlag = parentDS.convDXtoBig(lagTimber.Thick)

                        Case 1
                            lagConcrete = parentDS.arrayRefs.rConcreteLaggingSections(thisWall.LagIndex_Conc)
                            Tlag = parentDS.convDXtoBig(lagConcrete.MySlab.H)

                        Case 2
                            Tlag = parentDS.convDXtoBig(thisWall.Lag_SteelT)
                    End Select

                    Dim f2 As Boolean = thisWall.W > beamD

                    Dim posOffset As Double
                    Select Case thisWall.LagPosition
                        Case -2 'Behind Lagging
                            'ThisWall.W and not ThisWall.Beam.D as Dimension
                            If (f2 And Not (thisWall.WallTypeClassIndex = 1 Or thisWall.WallTypeClassIndex = 2 Or _
                                           thisWall.WallTypeClassIndex = 4 Or thisWall.WallTypeClassIndex = 5)) Then

                                Lagging.x = insertPnt.x - thisWall.W / 2 - Tlag / 2
                                posOffset = insertPnt.x - thisWall.W / 2

                            Else
                                posOffset = insertPnt.x - beamD / 2 - Tlag / 2
                                Lagging.x = insertPnt.x - beamD / 2 - Tlag / 2

                            End If

                        Case -1 'Mid-Flange
                            posOffset = insertPnt.x - beamD / 2 + beamtf + Tlag
                            Lagging.x = insertPnt.x - beamD / 2 + beamtf + Tlag / 2

                        Case 0 'Next to Web
                            posOffset = insertPnt.x
                            Lagging.x = insertPnt.x

                        Case 1 'Mid-Flange
                            posOffset = insertPnt.x + beamD / 2 - beamtf - Tlag
                            Lagging.x = insertPnt.x + beamD / 2 - beamtf - Tlag / 2

                        Case 2 'Before Lagging
                            'ThisWall.W and not ThisWall.Beam.D as Dimension
                            If (f2 And Not (thisWall.WallTypeClassIndex = 1 Or thisWall.WallTypeClassIndex = 2 Or _
                                           thisWall.WallTypeClassIndex = 4 Or thisWall.WallTypeClassIndex = 5)) Then

                                Lagging.x = insertPnt.x + thisWall.W / 2 + Tlag / 2
                                posOffset = insertPnt.x + thisWall.W / 2

                            Else
                                posOffset = insertPnt.x + beamD / 2 + Tlag / 2
                                Lagging.x = insertPnt.x + beamD / 2 + Tlag / 2

                            End If
                    End Select

                    ' The label sits on the lagging centre line, half a spacing below the pile
                    ' centre.
                    Dim labelIPE As New sVertexType(Lagging.x, insertPnt.y - spacing / 2.0, 0)

                    Dim bl As New sSimpleBlock("0", "ByLayer")

                    ' Only timber and concrete lagging get a value. For steel or no lagging,
                    ' SheetText stays Nothing and renderArrowsOutsideHorizontal prints an empty
                    ' label. The value is the table figure before conversion, followed by the unit
                    ' from ProjectInfo.
                    Dim SheetText As String = Nothing
                    Select Case thisWall.LagType
                        Case 0
                            SheetText = String.Format("{0:0.00} " + parentDS.thisSection.ProjectInfo.UnitD, lagTimber.Thick)
                        Case 1
                            SheetText = String.Format("{0:0.00} " + parentDS.thisSection.ProjectInfo.UnitD, lagConcrete.MySlab.H)
                    End Select

                    bl = renderArrowsOutsideHorizontal(labelIPE, Tlag, txtHt, SheetText, layerName, True, False)
                    prj.entities.addSimpleBlock(bl)

                Case 1 'Sheet
                    ' The sheet designation hangs on a leader from the left edge: U sections point
                    ' at mid-width, other shapes at 80 percent of the width. The leader goes 1.5
                    ' distHor to the left, with its elbow 0.5 distHor up and its end 2.5 distHor
                    ' up.
                    If thisWall.Sheet.Shape = "U" Then
                        Dim insPnt As New sVertexType(insertPnt.x - R / 2, insertPnt.y + spacing * 0.5, 0)
                        Dim pnt1 As New sVertexType(insPnt.x - distHor * 1.5, insPnt.y + distHor * 0.5, 0)
                        Dim pnt2 As New sVertexType(insPnt.x - distHor * 1.5, insPnt.y + distHor * 2.5, 0)
                        prj.entities.addSimpleBlock(prj.entities.renderLeaderLine(pnt2, insPnt, pnt1, txtHt, 0, layerName))
                        prj.entities.addLabel(New sTextType(thisWall.Sheet.Designation, pnt2.x, pnt2.y + txtHt * 0.3, txtHt, 0, layerName, "ByLayer") With {.alignment = sTextType.sAlignmentType.bottom_left})
                    Else
                        Dim insPnt As New sVertexType(insertPnt.x - R / 2, insertPnt.y + spacing * 0.8, 0)
                        Dim pnt1 As New sVertexType(insPnt.x - distHor * 1.5, insPnt.y + distHor * 0.5, 0)
                        Dim pnt2 As New sVertexType(insPnt.x - distHor * 1.5, insPnt.y + distHor * 2.5, 0)
                        prj.entities.addSimpleBlock(prj.entities.renderLeaderLine(pnt2, insPnt, pnt1, txtHt, 0, layerName))
                        prj.entities.addLabel(New sTextType(thisWall.Sheet.Designation, pnt2.x, pnt2.y + txtHt * 0.3, txtHt, 0, layerName, "ByLayer") With {.alignment = sTextType.sAlignmentType.bottom_left})
                    End If

                Case 2 'Secant
                    Dim Ns As Double = thisWall.Secant_EmptyPile_Size
                    ' When the secondary piles differ from W, their diameter is dimensioned above
                    ' the pile, and a GREEK_PHI label with two decimals is added at mid-bay below.
                    If (Ns <> R) Then
                        p1 = New sVertexType(insertPnt.x - Ns / 2.0, insertPnt.y + R / 2.0, 0)
                        p2 = New sVertexType(insertPnt.x + Ns / 2.0, insertPnt.y + R / 2.0, 0)
                        prj.entities.addLinearDimension(New sLinearDimension(p2, p1, 2, -distHor, txtHt, layerName, "ByLayer"))

                        ' The label's leader starts at the secondary pile's left edge and runs one
                        ' distHor further left; the text is right-aligned at the leader end.
                        Dim INSpnt As New sVertexType(insertPnt.x - Ns / 2.0, insertPnt.y - spacing / 2.0, 0)
                        Dim labelIPE As New sVertexType(insertPnt.x - Ns / 2.0 - distHor, insertPnt.y - spacing / 2.0, 0)

                        prj.entities.addSimpleBlock(prj.entities.renderLeaderLine(labelIPE, INSpnt, Nothing, txtHt, 0, layerName))

                        Dim extr As String = String.Format(GREEK_PHI & "{0:0.00}", Ns)
                        prj.entities.addLabel(New sTextType(extr, labelIPE.x, labelIPE.y - txtHt * 0.5, txtHt, 0, layerName, "ByLayer") With {.alignment = sTextType.sAlignmentType.center_right})

                    End If

                Case 3 'Tangent

                    Dim D0 As Double = thisWall.PileOffset
                    ' A positive pile offset gets a dimension from the pile centre to the offset
                    ' position, half W above the centre.
                    If D0 > 0 Then
                        Dim p2_2 As New sVertexType(insertPnt.x, insertPnt.y + R / 2.0, 0) 'left
                        Dim p1_2 As New sVertexType(insertPnt.x + D0, insertPnt.y + R / 2.0, 0) 'right

                        prj.entities.addLinearDimension(New sLinearDimension(p1_2, p2_2, 2, -distHor, txtHt, layerName, "ByLayer"))
                    End If

                Case 4 'Diaphragm
                    ' Diaphragm callouts: flange and web widths for T sections, leaders naming the
                    ' first top and bottom bar sets, and one cover dimension per bar set.
                    Dim CurrentConcrete As ConcreteSection = thisWall.Diaphragm(0)

                    Dim Tc As Double = parentDS.convDXtoBig(CurrentConcrete.H)
                    Dim Tf As Double = parentDS.convDXtoBig(CurrentConcrete.Tf)
                    Dim Tw As Double = parentDS.convDXtoBig(CurrentConcrete.Tw)

                    Dim topReinfLeft As ReinforcementSet = CurrentConcrete.RStop(0)
                    Dim botReinfLeft As ReinforcementSet = CurrentConcrete.RSbot(0)
                    Dim vertReinf As Rebar = CurrentConcrete.Rv

                    Dim x1 As New sVertexType(insertPnt.x - R / 2.0, insertPnt.y + spacing, 0)
                    Dim x2 As New sVertexType(insertPnt.x + R / 2.0, insertPnt.y + spacing, 0)

                    Dim cc As Double
                    Dim t1 As sVertexType
                    Dim ll As sVertexType
                    Dim rm As sVertexType
                    Dim textLeader As sSimpleBlock

                    Dim cc2 As Double
                    Dim t2 As sVertexType
                    Dim ll2 As sVertexType
                    Dim rm2 As sVertexType
                    Dim textLeader2 As sSimpleBlock

                    Select Case CurrentConcrete.Type
                        Case 0
                        Case 1
                            Dim x1_1 As New sVertexType(insertPnt.x - R / 2.0 + Tf, insertPnt.y + spacing, 0)
                            prj.entities.addLinearDimension(New sLinearDimension(x2, x1_1, 2, -distHor, txtHt, layerName, "ByLayer"))
                            prj.entities.addLinearDimension(New sLinearDimension(x1_1, x1, 2, -distHor, txtHt, layerName, "ByLayer"))

                        Case 2
                            Dim x1_1 As New sVertexType(insertPnt.x + R / 2.0 - Tf, insertPnt.y + spacing, 0)
                            prj.entities.addLinearDimension(New sLinearDimension(x2, x1_1, 2, -distHor, txtHt, layerName, "ByLayer"))
                            prj.entities.addLinearDimension(New sLinearDimension(x1_1, x1, 2, -distHor, txtHt, layerName, "ByLayer"))

                    End Select

                    'Stop reinf Left
                    cc = parentDS.convDXtoBig(topReinfLeft.C)
                    ' The leader for the first top set points at its cover line on the left face,
                    ' one text height above mid-panel, and its text is right-aligned at the leader
                    ' end. The bottom set mirrors this on the right face.
                    t1 = New sVertexType(insertPnt.x - R / 2.0 + cc, insertPnt.y + spacing / 2.0 + txtHt, 0)
                    ll = New sVertexType(t1.x - distHor * 0.5, t1.y + distHor, 0)
                    rm = New sVertexType(t1.x - distHor, t1.y + distHor, 0)

                    textLeader = prj.entities.renderLeaderLine(rm, t1, ll, txtHt, 0, layerName)
                    prj.entities.addSimpleBlock(textLeader)
                    prj.entities.addLabel(New sTextType(topReinfLeft.R.Name, rm.x - txtHt * 0.5, rm.y - txtHt * 0.5, txtHt, 0, layerName, "ByLayer") With {.alignment = sTextType.sAlignmentType.center_right})

                    'Stop reinf Right
                    cc2 = parentDS.convDXtoBig(botReinfLeft.C)
                    t2 = New sVertexType(insertPnt.x + R / 2.0 - cc2, insertPnt.y + spacing / 2.0 + txtHt, 0)
                    ll2 = New sVertexType(t2.x + distHor * 0.5, t2.y + distHor, 0)
                    rm2 = New sVertexType(t2.x + distHor, t2.y + distHor, 0)

                    textLeader2 = prj.entities.renderLeaderLine(rm2, t2, ll2, txtHt, 0, layerName)
                    prj.entities.addSimpleBlock(textLeader2)
                    prj.entities.addLabel(New sTextType(botReinfLeft.R.Name, rm2.x + txtHt * 0.5, rm2.y - txtHt * 0.5, txtHt, 0, layerName, "ByLayer"))

                    ' Each top set gets a cover dimension that starts at the left face, stacked
                    ' down by 1.2 text heights per set: sets 0, 1 and 2 sit at mid-panel, -1.2h
                    ' and -2.4h. The label prints the table cover value and the unit.
                    For iRS As Integer = 0 To CurrentConcrete.RStop.Length - 1
                        Dim thisReinfSet As ReinforcementSet = CurrentConcrete.RStop(iRS)
                        Dim nn As Integer = CInt(thisReinfSet.N)
                        'separate horizontal dimensioning
                        Dim centerPnt As New sVertexType(insertPnt.x - Tc / 2.0, insertPnt.y + 0, 0)
                        ' C is the converted cover and serves as the arrow span, so the arrows
                        ' mark the stretch from the face to the cover line.
                        Dim C As Double = parentDS.convDXtoBig(thisReinfSet.C)
                        Dim InsPnt As New sVertexType(insertPnt.x - R / 2.0 + (C / 2.0), insertPnt.y + spacing / 2.0 - (iRS * txtHt * 1.2), 0)

                        Dim bl As New sSimpleBlock("0", "ByLayer")
                        Dim SheetText As String = String.Format("{0:0.00} " + parentDS.thisSection.ProjectInfo.UnitD, thisReinfSet.C)

                        bl = renderArrowsOutsideHorizontal(InsPnt, C, txtHt, SheetText, layerName, True, True)
                        prj.entities.addSimpleBlock(bl)

                    Next

                    ' Bottom sets mirror the top ones from the right face, with their labels on
                    ' the right side.
                    For iRS As Integer = 0 To CurrentConcrete.RSbot.Length - 1
                        Dim thisReinfSet As ReinforcementSet = CurrentConcrete.RSbot(iRS)
                        Dim nn As Integer = CInt(thisReinfSet.N)
                        'separate horizontal dimensioning
                        Dim centerPnt As New sVertexType(insertPnt.x + Tc / 2.0, insertPnt.y + 0, 0)
                        Dim C As Double = parentDS.convDXtoBig(thisReinfSet.C)
                        Dim InsPnt As New sVertexType(insertPnt.x + R / 2.0 - (C / 2.0), insertPnt.y + spacing / 2.0 - (iRS * txtHt * 1.2), 0)

                        Dim bl As New sSimpleBlock("0", "ByLayer")
                        Dim SheetText As String = String.Format("{0:0.00} " + parentDS.thisSection.ProjectInfo.UnitD, thisReinfSet.C)
                        bl = renderArrowsOutsideHorizontal(InsPnt, C, txtHt, SheetText, layerName, False, True)
                        prj.entities.addSimpleBlock(bl)
                    Next

                ' Tremied walls get no callout of their own here; the beam label below covers
                ' them.
                Case 5 ' Tremied

                Case 8 'Combined sheet piles

                    ' sheetBS stays 0, so the leader points at the left edge, except for class 28,
                    ' which points half W further left where its sheets sit. The point lies half a
                    ' spacing below the pile, raised by 80 percent of a sheet width.
                    Dim sheetBS As Double = 0

                    Dim sheetB As Double = parentDS.convDXtoBig(thisWall.Sheet.b)

                    Dim POS As sVertexType
                    Dim pnt1 As sVertexType
                    Dim pnt2 As sVertexType

                    If thisWall.WallTypeClassIndex = 28 Then
                        POS = New sVertexType(insertPnt.x, insertPnt.y - spacing / 2 + sheetB * 0.8, 0)
                        pnt1 = New sVertexType(POS.x - R / 2 - distHor * 2.0, POS.y - distHor * 0.5, 0)
                        pnt2 = New sVertexType(POS.x - R / 2 - distHor * 2.0, POS.y - distHor * 1.5, 0)
                    Else
                        POS = New sVertexType(insertPnt.x - R / 2 + sheetBS, insertPnt.y - spacing / 2 + sheetB * 0.8, 0)
                        pnt1 = New sVertexType(POS.x - distHor * 2.0, POS.y - distHor * 0.5, 0)
                        pnt2 = New sVertexType(POS.x - distHor * 2.0, POS.y - distHor * 1.5, 0)
                    End If

                    prj.entities.addSimpleBlock(prj.entities.renderLeaderLine(pnt2, POS, pnt1, txtHt, 0, layerName))
                    prj.entities.addLabel(New sTextType(thisWall.Sheet.Designation, pnt2.x, pnt2.y - txtHt * 1.3, txtHt, 0, layerName, "ByLayer") With {.alignment = sTextType.sAlignmentType.bottom_left})

            End Select

            ' usesBeam decides whether a beam label is drawn. The leader points at the beam's left
            ' face, with its elbow distHor up and its end 3 distHor up, and the designation sits
            ' just above the end.
            If (usesBeam()) Then

                Dim beamH As Double = parentDS.convDXtoBig(thisWall.Beam.D)
                Dim beamTf As Double = parentDS.convDXtoBig(thisWall.Beam.tf)
                Dim beamW As Double = parentDS.convDXtoBig(thisWall.Beam.bf)

                Dim pileOff As Double = 0
                ' Alternate tangent piles add PileOffset, so the leader follows the pile where
                ' renderMainPile moves it.
                If isAlternate And thisWall.WallType = 3 Then pileOff = thisWall.PileOffset

                Dim beamPOS As New sVertexType(insertPnt.x - beamH / 2 + pileOff, insertPnt.y, 0)

                'beam
                Dim leaderElbow As New sVertexType(beamPOS.x - distHor * 1.5, beamPOS.y + distHor, 0)
                Dim leaderEnd As New sVertexType(beamPOS.x - distHor * 1.5, beamPOS.y + distHor * 3.0, 0)

                prj.entities.addSimpleBlock(prj.entities.renderLeaderLine(leaderEnd, beamPOS, leaderElbow, txtHt, 0, layerName))
                prj.entities.addLabel(New sTextType(thisWall.Beam.DES, leaderEnd.x, leaderEnd.y + txtHt * 0.3, txtHt, 0, layerName, "ByLayer") With {.alignment = sTextType.sAlignmentType.bottom_left})

                ' Double-channel classes also dimension the channel gap at the right edge. The
                ' text shows the gap converted back with convDXtoSmall, followed by the unit.
                If (thisWall.UseDoubleChannel) Then
                    Select Case thisWall.WallTypeClassIndex

                        Case 4, 12, 17
                            Dim chnOff As Double = parentDS.convDXtoBig(thisWall.ChannelOffset)
                            p1 = New sVertexType(insertPnt.x + R / 2.0, insertPnt.y + chnOff / 2, 0)
                            p2 = New sVertexType(insertPnt.x + R / 2.0, insertPnt.y - chnOff / 2, 0)
                            Dim SheetText As String = String.Format("{0:0.00} " + parentDS.thisSection.ProjectInfo.UnitD, parentDS.convDXtoSmall(chnOff))
                            prj.entities.addLinearDimension(New sLinearDimension(p1, p2, 1, distHor, txtHt, layerName, "ByLayer")).textOverride = SheetText
                    End Select
                End If

            End If

            ' Reinforced pile classes get a leader to the cover at the right face, one cover
            ' dimension per top set stacked 1.2 text heights apart, and a vertical reinforcement
            ' label with its spacing Sv.
            Select Case thisWall.WallTypeClassIndex
                Case 0, 8, 14
                    Dim CurrentConcrete As ConcreteSection = thisWall.Diaphragm(0)
                    Dim Tc As Double = parentDS.convDXtoBig(CurrentConcrete.H)
                    Dim Tf As Double = parentDS.convDXtoBig(CurrentConcrete.Tf)
                    Dim Tw As Double = parentDS.convDXtoBig(CurrentConcrete.Tw)

                    Dim topReinfLeft As ReinforcementSet = CurrentConcrete.RStop(0)
                    Dim botReinfLeft As ReinforcementSet = CurrentConcrete.RSbot(0)
                    Dim vertReinf As Rebar = CurrentConcrete.Rv
                    Dim x1 As New sVertexType(insertPnt.x - R / 2.0, insertPnt.y + spacing, 0)
                    Dim x2 As New sVertexType(insertPnt.x + R / 2.0, insertPnt.y + spacing, 0)

                    Dim cc As Double = parentDS.convDXtoBig(topReinfLeft.C)

                    ' t1 is the cover line on the right face, level with the pile centre; its
                    ' leader and label go up and to the right.
                    Dim t1 As New sVertexType(insertPnt.x + R / 2.0 - cc, insertPnt.y + 0, 0)
                    Dim ll As New sVertexType(t1.x + distHor * 0.5, t1.y + distHor, 0)
                    Dim rm As New sVertexType(t1.x + distHor, t1.y + distHor, 0)
                    prj.entities.addSimpleBlock(prj.entities.renderLeaderLine(rm, t1, ll, txtHt, 0, layerName))
                    prj.entities.addLabel(New sTextType(topReinfLeft.R.Name, rm.x + txtHt * 0.5, rm.y - txtHt * 0.5, txtHt, 0, layerName, "ByLayer"))

                    For iRS As Integer = 0 To CurrentConcrete.RStop.Length - 1
                        Dim thisReinfSet As ReinforcementSet = CurrentConcrete.RStop(iRS)
                        Dim nn As Integer = CInt(thisReinfSet.N)
                        Dim centerPnt As New sVertexType(insertPnt.x - Tc / 2.0, insertPnt.y + 0, 0)
                        Dim C As Double = parentDS.convDXtoBig(thisReinfSet.C)
                        Dim InsPnt As New sVertexType(insertPnt.x - R / 2.0 + (C / 2.0), insertPnt.y - (iRS * txtHt * 1.2), 0)

                        Dim bl As New sSimpleBlock("0", "ByLayer")
                        Dim SheetText As String = String.Format("{0:0.00} " + parentDS.thisSection.ProjectInfo.UnitD, thisReinfSet.C)

                        bl = renderArrowsOutsideHorizontal(InsPnt, C, txtHt, SheetText, layerName, True, True)
                        prj.entities.addSimpleBlock(bl)
                    Next

                    'vert Reinf with dim from left side
                    Dim stirrupR As Double = parentDS.convDXtoBig(topReinfLeft.R.D) / 2.0
                    Dim vertD As Double = parentDS.convDXtoBig(vertReinf.D)
                    ' The vertical bar sits inside the cover by stirrupR and half its own
                    ' diameter. A converted cover of 0.075, a stirrupR of 0.006 and vertD 0.02
                    ' give 0.075-0.006-0.01 = 0.059 from the right face.
                    Dim disttoEdge As Double = parentDS.convDXtoBig(topReinfLeft.C) - stirrupR - vertD / 2.0
                    Dim t3 As sVertexType
                    Dim leader3 As sVertexType
                    Dim rm3 As sVertexType
                    Dim textLeader3 As sTextType

                    t3 = New sVertexType(insertPnt.x + R / 2.0 - disttoEdge, insertPnt.y + 0, 0)
                    ' This leader drops distHor below t1's level, so it does not overlap the cover
                    ' leader above it.
                    leader3 = New sVertexType(t3.x + distHor * 0.5, t1.y - distHor, 0)
                    rm3 = New sVertexType(t3.x + distHor, t1.y - distHor, 0)
                    prj.entities.addSimpleBlock(prj.entities.renderLeaderLine(rm3, t3, leader3, txtHt, 0, layerName))
                    textLeader3 = New sTextType(String.Format(vertReinf.Name + "/{0:0.0}", CurrentConcrete.Sv), rm3.x + txtHt * 0.5, rm3.y - txtHt * 0.5, txtHt, 0, layerName, "ByLayer")
                    prj.entities.addLabel(textLeader3)

            End Select
        End If

        Return blck

    End Function


    ''' <summary>
    ''' Draws numBars filled circles along a line for one bar set. By default they form a column
    ''' parallel to y, at the face x moved by the cover C: to the right when isTop, to the left
    ''' otherwise. horizontal puts them in a row along x instead, and noHorOffset ignores C.
    ''' clearSmall and C are table values and are converted here.
    ''' </summary>
    Friend Sub renderRebarsTop(ByVal blck As classEntitiesCollection, ByRef parentDS As encapDesignSection, _
                                 ByVal rebars As ReinforcementSet, ByVal clearSmall As Double, _
                                 ByRef startPnt As sVertexType, ByVal numBars As Integer, _
                                 ByVal S As Double, ByVal isTop As Boolean, ByVal layername As String, Optional ByVal horizontal As Boolean = False, Optional noHorOffset As Boolean = False)
        ' rebR is the bar radius in drawing units, and dX is how far the column sits from the
        ' face.
        Dim rebR As Double = parentDS.convDXtoBig(rebars.R.D) / 2.0

        Dim dX As Double = parentDS.convDXtoBig(rebars.C)
        Dim dts As Double = parentDS.convDXtoBig(clearSmall)

        ' The bars fill S minus a clear distance at each end. S=1.0, clear 0.05 and five bars give
        ' a pitch of 0.225, with bars at 0.05, 0.275 and so on up to 0.95. Math.Max keeps the
        ' divisor at 1 or more, so one bar or none never divides by zero.
        Dim spc As Double = (S - 2 * dts) / Math.Max(numBars - 1, 1)
        ' A single bar in a column is moved to mid-span: the pitch and the clear distance both
        ' become S/2.
        If numBars = 1 And Not horizontal Then
            spc = S / 2
            dts = spc
        End If

        Dim startPntNew As sVertexType
        ' With noHorOffset the column stays on startPnt.x; callers that have already measured the
        ' cover in from the face use this.
        If noHorOffset Then
            startPntNew = New sVertexType(startPnt.x, startPnt.y + dts, 0)
        Else
            If isTop Then
                startPntNew = New sVertexType(startPnt.x + dX, startPnt.y + dts, 0)
            Else
                startPntNew = New sVertexType(startPnt.x - dX, startPnt.y + dts, 0)
            End If
        End If

        ' In horizontal mode the row lies on startPnt.y, since the dts added above is subtracted
        ' again.
        For bb As Integer = 0 To numBars - 1
            If horizontal Then
                Dim circ As New sCircleType(New sVertexType(startPntNew.x + (spc * bb), startPntNew.y - dts, 0), rebR) With {.layer = layername, .isFilled = True}
                blck.addCircle(circ)
            Else
                Dim circ As New sCircleType(New sVertexType(startPntNew.x, startPntNew.y + (spc * bb), 0), rebR) With {.layer = layername, .isFilled = True}
                blck.addCircle(circ)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Draws bar sets in elevation as hatched strips of height ht, where a negative height runs
    ''' downward. Only horizontal mode draws numBars strips at the pitch computed from S. Otherwise
    ''' a single strip is drawn at the start point plus the cover.
    ''' </summary>
    Friend Sub renderRebarsSide(ByVal blck As classEntitiesCollection, ByRef parentDS As encapDesignSection, _
                                 ByVal rebars As ReinforcementSet, ByVal clearSmall As Double, _
                                 ByRef startPnt As sVertexType, ByVal numBars As Integer, ByVal ht As Double, _
                                 ByVal S As Double, ByVal layername As String, ByVal horizontal As Boolean, Optional noHorOffset As Boolean = False)

        Dim rebR As Double = parentDS.convDXtoBig(rebars.R.D) / 2.0
        Dim dX As Double = parentDS.convDXtoBig(rebars.C)

        Dim dts As Double = parentDS.convDXtoBig(clearSmall)

        Dim spc As Double = (S - 2 * dts) / Math.Max(numBars - 1, 1)

        Dim startPntNew As sVertexType
        If noHorOffset Then
            startPntNew = New sVertexType(startPnt.x, startPnt.y, 0)
        Else
            startPntNew = New sVertexType(startPnt.x + dX, startPnt.y, 0)
        End If

        Dim endLoop As Integer
        ' Only horizontal mode repeats the strip; in the other mode one strip stands for the whole
        ' set.
        If horizontal Then
            endLoop = numBars - 1
        Else
            endLoop = 0
        End If

        For bb As Integer = 0 To endLoop
            Dim Lx As New slineType(startPntNew.x + (spc * bb), startPntNew.y, startPntNew.x + (spc * bb), startPntNew.y + ht, layername, "ByLayer")
            ' The strip polyline comes from extrude with twice the bar radius; it is added and
            ' then filled with a hatch.
            Dim lP As sPolylineType = Lx.extrude(-rebR * 2.0, True, False)
            blck.addPolyline(lP)

            Dim hat As New sHatchType(lP)
            blck.addHatch(hat)
        Next

    End Sub


    ''' <summary>
    ''' Draws a reinforced pile's cage in elevation for classes 0, 8 and 14: vertical bars as
    ''' strips, and hoops or a spiral as level or inclined strips. Other class indices draw nothing.
    ''' The length always comes from the element or instance, not from the caller.
    ''' </summary>
    Friend Sub renderMainPileSide(ByVal blck As classEntitiesCollection, ByRef parentDS As encapDesignSection, ByVal rWall As Wall, _
                            ByRef insertPnt As sVertexType, ByVal isAlternate As Boolean)

        Dim encapBeam As New encapSteelBeam(thisWall.Beam)
        Dim pileOff As Double = 0

        If thisWall.UsePileOffset And thisWall.WallType = 3 Then
            If isAlternate Then
                pileOff = thisWall.PileOffset
            End If
        End If

        Dim wDiam As Double = rWall.W
        Select Case rWall.WallTypeClassIndex

            Case 0, 8, 14
                Dim thisConcrete As ConcreteSection = rWall.Diaphragm(0)
                Dim R As Rebar = thisConcrete.Rv
                Dim Dr As Double = parentDS.convDXtoBig(R.D)
                ' The pile length comes from the element or instance, matching the body that
                ' render draws.
                Dim ln As Double = If(isElement, thisElement.L, thisWallInstance.L)

                Dim INSpnt As New sVertexType(insertPnt.x + pileOff, insertPnt.y, 0)
                Dim rr As ReinforcementSet = thisConcrete.RStop(0)
                Dim nRb As Integer = CInt(rr.N)
                ' offIns is the radius of the bar circle: half W minus the converted cover.
                Dim offIns As Double = wDiam / 2 - parentDS.convDXtoBig(rr.C)
                ' The angle loop sweeps half the circle at the bar pitch and takes the x of the
                ' point themA_deg returns for each angle. Eight bars give a 45-degree pitch and
                ' five strips, at 0, 45, 90, 135 and 180.
                Dim dAng As Double = (360 / nRb)
                Dim BarDiameterVert As Double = parentDS.convDXtoBig(rr.R.D)

                'vertical rebars

                For ang As Double = 0 To 180 Step dAng
                    Dim xIns As Double = INSpnt.themA_deg(ang - 90, offIns).x
                    Dim lVert As New slineType(xIns, INSpnt.y, xIns, INSpnt.y - ln, layerName_Rebars, "ByLayer")
                    Dim poly As sPolylineType = lVert.extrude(BarDiameterVert, True, False)
                    blck.addPolyline(poly)
                    blck.addHatch(New sHatchType(poly))
                Next

                'rebar spiral support
                Dim sc As Double = parentDS.convDXtoBig(thisConcrete.Sv)
                ' Hoop count and top gap: a length of 10 and a pitch of 0.3 give CInt(33.3)=33 and
                ' a remainder gap of 0.05. Since that is under half a pitch, the count drops to 32
                ' and the gap grows to 0.2, so 33 hoops start 0.2 below the top. A zero or
                ' negative pitch draws no hoops.
                If (sc > 0) Then
                    Dim nSpi As Integer = CInt(ln / sc)
                    Dim avail As Double = (ln - (nSpi * sc)) / 2.0
                    If avail < sc / 2.0 Then
                        nSpi = nSpi - 1
                        avail = avail + sc / 2.0
                    End If

                    ' wBox is the hoop's left x and hBox its width, spanning the bar circle plus
                    ' one bar diameter on each side.
                    Dim wBox As Double = insertPnt.x - offIns - BarDiameterVert
                    Dim hBox As Double = (offIns + BarDiameterVert) * 2.0

                    For iiSpi As Integer = 0 To nSpi
                        ' A spiral draws each turn as a solid line falling half a pitch across the
                        ' width, plus a return line falling the other half. Plain hoops are level
                        ' lines, one per pitch.
                        If thisConcrete.IsSpiral Then
                            Dim l As New slineType(wBox, INSpnt.y - (sc * iiSpi) - avail, wBox + hBox, INSpnt.y - (sc * iiSpi) - (sc / 2.0) - avail, layerName_Rebars, "ByLayer")
                            Dim ply As sPolylineType = l.extrude(Dr, True, True)
                            blck.addPolyline(ply)
                            blck.addHatch(New sHatchType(ply))

                            ' The return line is dashed at half line-type scale and is left out
                            ' after the last turn.
                            Dim l2 As New slineType(wBox, INSpnt.y - (sc * iiSpi) - sc - avail, wBox + hBox, INSpnt.y - (sc * iiSpi) - (sc / 2.0) - avail, layerName_Rebars, "ByLayer")
                            If iiSpi <> nSpi Then
                                Dim ply2 As sPolylineType = l2.extrude(Dr, True, True)
                                ply2.lineType = "DASH"
                                ply2.lineTypeScale = 0.5
                                blck.addPolyline(ply2)
                            End If
                        Else
                            Dim l As New slineType(wBox, INSpnt.y - (sc * iiSpi) - avail, wBox + hBox, INSpnt.y - (sc * iiSpi) - avail, layerName_Rebars, "ByLayer")
                            Dim ply As sPolylineType = l.extrude(Dr, True, True)
                            blck.addPolyline(ply)
                            blck.addHatch(New sHatchType(ply))
                        End If
                    Next
                End If

        End Select

    End Sub

    ''' <summary>
    ''' True when the wall shows a steel section that needs a label: classes 5, 13 and 19; walls of
    ''' type 0, 2, 3 or 8 with PileType 1 to 4; and every tremied wall.
    ''' </summary>
    Friend Function usesBeam() As Boolean
        Select Case thisWall.WallTypeClassIndex
            Case 5, 13, 19
                Return True
        End Select

        Select Case thisWall.WallType
            Case 0, 2, 3, 8
                Select Case thisWall.PileType
                    Case 1, 2, 3, 4
                        Return True
                    Case Else

                End Select

            Case 5
                Return True
        End Select

        Return False
    End Function

    ''' <summary>
    ''' Draws the pile cross-section in plan: a reinforcement cage for classes 0, 8 and 14, steel
    ''' sections for the others, then the pile outline circle. On tangent walls with UsePileOffset,
    ''' alternate piles move right by PileOffset.
    ''' </summary>
    Friend Sub renderMainPile(ByVal blck As classEntitiesCollection, ByRef parentDS As encapDesignSection, ByVal rWall As Wall, _
                            ByRef insertPnt As sVertexType, ByVal isAlternate As Boolean)

        'main Pile
        Dim encapBeam As New encapSteelBeam(thisWall.Beam)
        Dim pileOff As Double = 0

        If thisWall.UsePileOffset And thisWall.WallType = 3 Then
            If isAlternate Then
                pileOff = thisWall.PileOffset
            End If
        End If

        Dim wDiam As Double = rWall.W
        Select Case rWall.WallTypeClassIndex

            Case 0, 8, 14
                Dim thisConcrete As ConcreteSection = rWall.Diaphragm(0)

                ' Each top bar set gives N filled bars on a circle inset by the cover, at angles
                ' from one pitch up to 360, so six bars sit at 60, 120 and so on up to 360.
                ' BarDiameter holds half the converted diameter and is used as the circle radius.
                For ii = 0 To thisConcrete.RStop.Length - 1
                    Dim rr As ReinforcementSet = thisConcrete.RStop(ii)
                    Dim R As Rebar = thisConcrete.Rv
                    Dim nRb As Integer = CInt(rr.N)
                    Dim offIns As Double = wDiam / 2 - parentDS.convDXtoBig(rr.C)
                    Dim dAng As Double = (360 / nRb)
                    Dim INSpnt As New sVertexType(insertPnt.x + pileOff, insertPnt.y, 0)
                    Dim BarDiameter As Double = parentDS.convDXtoBig(rr.R.D) / 2
                    Dim BarDiameterVert As Double = parentDS.convDXtoBig(R.D)

                    For ang As Double = dAng To 360 Step dAng
                        Dim CircVert As New sCircleType(INSpnt.themA_deg(ang, offIns), BarDiameter) With {.layer = layerName_Rebars, .isFilled = True}
                        blck.addCircle(CircVert)
                    Next

                    ' The ring lies on the outer edge of the bars, at radius offIns plus the bar
                    ' radius. The filled annulus beyond it is one vertical-bar diameter thick.
                    blck.addCircle(New sCircleType(INSpnt, offIns + BarDiameter)).layer = layerName_Rebars
                    Dim circ As New sCircleType(INSpnt, offIns + BarDiameter + BarDiameterVert)

                    circ.layer = layerName_Rebars
                    circ.isFilled = True
                    circ.isFilledInsideRadius = offIns + BarDiameter

                    blck.addCircle(circ).layer = layerName_Rebars

                Next


            Case 4, 12, 17  'Double Channel
                ' The double channels sit on either side of the centre, each moved by half the
                ' channel offset plus half its flange width, with opposite rotations.
                Dim channelOff As Double = parentDS.convDXtoBig(rWall.ChannelOffset / 2.0) + parentDS.convDXtoBig(encapBeam.thisBeam.bf) / 2.0
                encapBeam.renderSection(blck, parentDS, insertPnt.x + pileOff, insertPnt.y + channelOff, 90, layerName_Beams)
                encapBeam.renderSection(blck, parentDS, insertPnt.x + pileOff, insertPnt.y - channelOff, -90, layerName_Beams)

            Case 5, 13, 19 'Double IPE
                ' Double IPE classes draw one section, moved up by a quarter of the flange width.
                Dim IPEoff As Double = parentDS.convDXtoBig(encapBeam.thisBeam.bf) / 4.0
                encapBeam.renderSection(blck, parentDS, insertPnt.x + pileOff, insertPnt.y + IPEoff, 90, layerName_Beams)

            ' Single pipe classes draw no steel section; only the outline circle below applies.
            Case 6, 11, 18  'single pipe

            Case Else
                encapBeam.renderSection(blck, parentDS, insertPnt.x + pileOff, insertPnt.y, 90, layerName_Beams)
        End Select

        Dim width As Double = parentDS.convDXtoBig(encapBeam.thisBeam.D)
        Dim thickness As Double = parentDS.convDXtoBig(encapBeam.thisBeam.tf)

        ' The outline is skipped for combined walls. Otherwise it is drawn only if W exceeds the
        ' beam depth by more than 0.001, or PileType is 0, 8 or 14. A pile with W=0.3 around a
        ' 0.3-deep beam therefore shows no circle.
        If thisWall.WallType <> 8 Then
            Dim cr As New sCircleType(New sVertexType(insertPnt.x + pileOff, insertPnt.y, 0), wDiam / 2)
            If wDiam - width > 0.001 Or thisWall.PileType = 0 Or thisWall.PileType = 8 Or thisWall.PileType = 14 Then
                blck.addCircle(cr).layer = layerName_Walls
            End If
        End If
    End Sub

    ''' <summary>
    ''' Draws the main pile and, unless last, the chain of secondary piles across the bay as
    ''' overlapping circles trimmed to arcs at their intersections. The chain is the main pile, Nc
    ''' secondaries, then the next main pile. The overlaps are equal and sized so the chain closes
    ''' exactly at one spacing.
    ''' </summary>
    Friend Sub renderSecantPile(ByVal blck As classEntitiesCollection, ByRef parentDS As encapDesignSection, ByVal rWall As Wall, _
                            ByRef insertPnt As sVertexType, ByVal spacing As Double, ByVal isAlternate As Boolean, Optional ByVal isLast As Boolean = False)

        renderMainPile(blck, parentDS, Me.thisWall, insertPnt, isAlternate)

        'secant pile
        Dim wDiam As Double = rWall.W

        ' A last pile has no bay after it, so only the main pile is drawn.
        If isLast Then Return

        ' Ns is a radius: half the secondary size when it differs, otherwise half W.
        Dim Ns As Double
        If thisWall.Secant_EmptyPile_Different Then
            Ns = thisWall.Secant_EmptyPile_Size / 2.0
        Else
            Ns = wDiam / 2.0
        End If

        ' Daval is the gap between the main pile edges, Rt the combined secondary diameter and Db
        ' the overlap at each of the Nc+1 joints. W=1, spacing 1.6 and one equal pile give Daval
        ' 0.6, Rt 1 and Db 0.2. The secondary centre then lands at 0.5+0.5-0.2 = 0.8, midway,
        ' overlapping each main pile by 0.2.
        Dim Nc As Integer = thisWall.Secant_NemptyPiles
        Dim Daval As Double = spacing - wDiam
        Dim Rt As Double = Ns * 2 * Nc
        Dim Db As Double = (Rt - Daval) / (Nc + 1)


        ' thisSin is the top of the main pile circle; the secondary centres are laid out upward
        ' from it.
        Dim thisSin As sVertexType = New sVertexType(insertPnt.x, insertPnt.y + wDiam / 2.0, 0)

        Dim circles As New List(Of sCircleType)

        circles.Add(New sCircleType(New sVertexType(insertPnt.x, insertPnt.y, 0), wDiam / 2.0))

        For i = 1 To Nc
            Dim C3 As New sCircleType(New sVertexType(thisSin.x, thisSin.y + (Ns - (Db)) + (i - 1) * (Ns * 2 - Db), 0), Ns)
            circles.Add(C3)
        Next

        ' The next main pile closes the chain exactly one spacing above.
        circles.Add(New sCircleType(New sVertexType(insertPnt.x, insertPnt.y + spacing, 0), wDiam / 2.0))

        Dim points As New List(Of List(Of sVertexType))

        ' points(i) holds the intersections of neighbouring circles i and i+1; a pair that does
        ' not intersect yields Nothing.
        For i = 0 To circles.Count - 2
            points.Add(circles(i).intersectWithCirce(circles(i + 1)))
        Next

        ' Each pass trims circle p+1 between joints p and p+1 into two arcs, and closes the next
        ' circle with an arc between its two intersection points. Without intersections the whole
        ' circle is drawn. p=1 draws arcs only when Nc=2, and with three secondaries it draws
        ' circles(2) whole; only p values 0, 1 and 2 have branches.
        For p = 0 To points.Count - 2
            Dim p0 As List(Of sVertexType) = points(p)
            Dim p1 As List(Of sVertexType) = points(p + 1)

            Dim prev As sCircleType = circles(p + 1)
            Dim cur As sCircleType = circles(p + 2)

            Select Case p
                Case 0, 2
                    If (p0 IsNot Nothing And p1 IsNot Nothing) Then
                        If p0.Count > 1 And p1.Count > 1 Then
                            blck.addArc(arcCenterAndPoints(prev.center, prev.radius, p0(0), p1(0), False)).layer = layerName_Walls
                            blck.addArc(arcCenterAndPoints(prev.center, prev.radius, p0(1), p1(1), False)).layer = layerName_Walls
                            blck.addArc(arcCenterAndPoints(cur.center, cur.radius, p1(1), p1(0), False)).layer = layerName_Walls
                        End If
                    Else
                        ' Drawing the whole circle keeps a pile visible when its neighbours do not
                        ' cut it.
                        blck.addCircle(prev).layer = layerName_Walls
                    End If
                Case 1
                    If (Nc = 2) Then
                        If (p0 IsNot Nothing And p1 IsNot Nothing) Then
                            If p0.Count > 1 And p1.Count > 1 Then
                                blck.addArc(arcCenterAndPoints(prev.center, prev.radius, p0(0), p1(0), False)).layer = layerName_Walls
                                blck.addArc(arcCenterAndPoints(prev.center, prev.radius, p0(1), p1(1), False)).layer = layerName_Walls
                                blck.addArc(arcCenterAndPoints(cur.center, cur.radius, p1(1), p1(0), False)).layer = layerName_Walls
                            End If
                        Else
                            blck.addCircle(prev).layer = layerName_Walls
                        End If
                        Continue For
                    End If

                    If (circles.Count = 5) Then
                        blck.addCircle(circles(2)).layer = layerName_Walls
                    End If

            End Select

        Next

    End Sub


    ''' <summary>
    ''' Draws a concrete section in elevation from startPnt downward: the body as one or two filled
    ''' rectangles by Type, then the bar sets and, for type 0, the horizontal ties. A customL of
    ''' zero or more replaces the element or instance length.
    ''' </summary>
    Friend Sub renderDiaphragmWallSide(ByVal blck As classEntitiesCollection, ByRef parentDS As encapDesignSection, ByVal thisConcrete As ConcreteSection, _
                ByRef startPnt As sVertexType, ByVal layerName As String, ByVal customL As Double)

        Dim ThisWallWidth As Double
        Dim ThisWallLength As Double

        If (isElement) Then
            ThisWallWidth = thisWall.W
            ThisWallLength = thisElement.L

        Else
            ThisWallWidth = thisWall.W
            ThisWallLength = thisWallInstance.L
        End If

        ' render passes -1 for the full diaphragm length and Distance1 for lagging, so only zero
        ' or more counts as a custom length.
        If (customL >= 0) Then ThisWallLength = customL

        Dim Tc As Double = parentDS.convDXtoBig(thisConcrete.H)
        Dim Tf As Double = parentDS.convDXtoBig(thisConcrete.Tf)

        Select Case thisConcrete.Type
            Case 0
                ' The negative rectangle height draws the body downward from startPnt, Tc wide.
                Dim Hatch_1 As sHatchType = blck.addFilledRectangle(startPnt.x, startPnt.y, Tc, -ThisWallLength, layerName)
                Hatch_1.drawBoundary = True
                Hatch_1.closed = True
                Hatch_1.fixedScale = True
                Hatch_1.fillColor = "254"
                Hatch_1.textureScale = 0.7

                'Stop Reinf
                Dim topReinfLeft As ReinforcementSet = thisConcrete.RStop(0)

                ' Top sets are drawn at startPnt plus their cover. Bottom sets are drawn at the
                ' far face minus their cover, using noHorOffset, so both land cover-deep inside
                ' opposite faces of a section Tc wide.
                For ll As Integer = 0 To thisConcrete.RStop.Length - 1
                    Dim thisReinfSet As ReinforcementSet = thisConcrete.RStop(ll)
                    Dim nn As Integer = CInt(thisReinfSet.N)

                    renderRebarsSide(blck, parentDS, thisReinfSet, topReinfLeft.C, startPnt, nn, -ThisWallLength, ThisWallWidth, layerName_Rebars, False, False)
                Next

                'Sbot Reinf
                Dim botReinfLeft As ReinforcementSet = thisConcrete.RSbot(0)
                For ll As Integer = 0 To thisConcrete.RSbot.Length - 1
                    Dim thisReinfSet As ReinforcementSet = thisConcrete.RSbot(ll)
                    Dim nn As Integer = CInt(thisReinfSet.N)
                    'separate horizontal dimensioning
                    Dim centerPnt As sVertexType = New sVertexType(startPnt.x + Tc - parentDS.convDXtoBig(thisReinfSet.C), startPnt.y + 0, 0)

                    renderRebarsSide(blck, parentDS, thisReinfSet, botReinfLeft.C, centerPnt, nn, -ThisWallLength, ThisWallWidth, layerName_Rebars, False, True)
                Next

                'verticals Reinf
                Dim vertReinf As Rebar = thisConcrete.Rv
                Dim vertRebarD As Double = parentDS.convDXtoBig(vertReinf.D)

                ' Horizontal ties follow the same count rule as renderMainPileSide: a remainder
                ' under half a pitch drops one tie and adds half a pitch to the top gap. Each tie
                ' spans between the outer edges of the first top and bottom bars, widened by one
                ' tie diameter.
                Dim ss As Double = parentDS.convDXtoBig(thisConcrete.Sv)
                If ss > 0 Then
                    Dim nSpi As Integer = CInt(ThisWallLength / ss)
                    Dim avail As Double = (ThisWallLength - (nSpi * ss)) / 2.0
                    If avail < ss / 2.0 Then
                        nSpi = nSpi - 1
                        avail = avail + ss / 2.0
                    End If

                    ' edgeTop and edgeBot are the distances from each face to the outer edge of
                    ' the first bar set: the cover minus the bar radius.
                    Dim edgeTop As Double = parentDS.convDXtoBig(topReinfLeft.C) - parentDS.convDXtoBig(topReinfLeft.R.D) / 2
                    Dim edgeBot As Double = parentDS.convDXtoBig(botReinfLeft.C) - parentDS.convDXtoBig(botReinfLeft.R.D) / 2
                    Dim R_ang As Double = ThisWallWidth - edgeTop - edgeBot + vertRebarD
                    Dim x_ins As Double = startPnt.x + edgeTop - vertRebarD / 2

                    For iiSpi As Integer = 0 To nSpi
                        Dim l As New slineType(x_ins, startPnt.y - (ss * iiSpi) - avail, x_ins + R_ang, startPnt.y - (ss * iiSpi) - avail, layerName_Rebars, "ByLayer")
                        Dim ply As sPolylineType = l.extrude(vertRebarD, True, True)
                        blck.addPolyline(ply)
                        blck.addHatch(New sHatchType(ply))
                    Next
                End If

            ' Type 1 splits the body at the flange thickness Tf into a flange rectangle and a web
            ' rectangle. Type 2 mirrors it with the flange on the far side and draws no bars.
            Case 1
                Dim Hatch_1 As sHatchType = blck.addFilledRectangle(startPnt.x, startPnt.y, Tf, -ThisWallLength, layerName)
                Hatch_1.drawBoundary = True
                Hatch_1.closed = True
                Hatch_1.fixedScale = True
                Hatch_1.fillColor = "254"
                Hatch_1.textureScale = 0.7

                Dim Hatch_2 As sHatchType = blck.addFilledRectangle(startPnt.x + Tf, startPnt.y, Tc - Tf, -ThisWallLength, layerName)
                Hatch_2.drawBoundary = True
                Hatch_2.closed = True
                Hatch_2.fixedScale = True
                Hatch_2.fillColor = "254"
                Hatch_2.textureScale = 0.7

                'Stop Reinf
                For iRS As Integer = 0 To thisConcrete.RStop.Length - 1
                    Dim thisReinfSet As ReinforcementSet = thisConcrete.RStop(iRS)
                    Dim nn As Integer = CInt(thisReinfSet.N)

                    renderRebarsSide(blck, parentDS, thisReinfSet, thisReinfSet.C, startPnt, nn, -ThisWallLength, ThisWallWidth, layerName_Rebars, False, False)
                Next

                'Sbot Reinf
                For ll As Integer = 0 To thisConcrete.RSbot.Length - 1
                    Dim thisReinfSet As ReinforcementSet = thisConcrete.RSbot(ll)
                    Dim nn As Integer = CInt(thisReinfSet.N)
                    'separate horizontal dimensioning
                    Dim centerPnt As sVertexType = New sVertexType(startPnt.x + Tc - parentDS.convDXtoBig(thisReinfSet.C), startPnt.y + 0, 0)

                    renderRebarsSide(blck, parentDS, thisReinfSet, thisReinfSet.C, centerPnt, nn, -ThisWallLength, ThisWallWidth, layerName_Rebars, False, True)
                Next

            Case 2
                Dim Hatch_2 As sHatchType = blck.addFilledRectangle(startPnt.x + Tc - Tf, startPnt.y, Tf, -ThisWallLength, layerName)
                Hatch_2.drawBoundary = True
                Hatch_2.closed = True
                Hatch_2.fixedScale = True
                Hatch_2.fillColor = "254"
                Hatch_2.textureScale = 0.7

                Dim Hatch_1 As sHatchType = blck.addFilledRectangle(startPnt.x, startPnt.y, Tc - Tf, -ThisWallLength, layerName)
                Hatch_1.drawBoundary = True
                Hatch_1.closed = True
                Hatch_1.fixedScale = True
                Hatch_1.fillColor = "254"
                Hatch_1.textureScale = 0.7

        End Select

    End Sub

    ''' <summary>
    ''' Draws a concrete section in plan, S high and centred on insertPnt.x: bars through
    ''' renderRebarsTop, and the concrete as a filled rectangle or a T-shaped polygon according to
    ''' Type. The first top and bottom sets supply the clear distance for all sets on their side.
    ''' </summary>
    Friend Sub renderDiaphragmWallTop(ByVal blck As classEntitiesCollection, ByRef parentDS As encapDesignSection, ByVal thisConcrete As ConcreteSection, _
                        ByRef insertPnt As sVertexType, ByVal S As Double)

        Dim Tc As Double = parentDS.convDXtoBig(thisConcrete.H)
        Dim Tf As Double = parentDS.convDXtoBig(thisConcrete.Tf)
        Dim Tw As Double = parentDS.convDXtoBig(thisConcrete.Tw)
        Dim topReinfLeft As ReinforcementSet = thisConcrete.RStop(0)
        Dim botReinfLeft As ReinforcementSet = thisConcrete.RSbot(0)
        Dim vertReinf As Rebar = thisConcrete.Rv

        Select Case thisConcrete.Type
            Case 0

                ' Type 0 puts top sets on the left face and bottom sets on the right face, each
                ' spread over the full height S.
                For ll As Integer = 0 To thisConcrete.RStop.Length - 1
                    Dim thisReinfSet As ReinforcementSet = thisConcrete.RStop(ll)
                    Dim nn As Integer = CInt(thisReinfSet.N)

                    Dim centerPnt As sVertexType = New sVertexType(insertPnt.x - Tc / 2.0, insertPnt.y + 0, 0)

                    ' All top sets use the first top set's cover as their clear distance along the
                    ' height.
                    renderRebarsTop(blck, parentDS, thisReinfSet, topReinfLeft.C, centerPnt, nn, S, True, layerName_Rebars, False)

                Next

                'Sbot Reinf

                For ll As Integer = 0 To thisConcrete.RSbot.Length - 1
                    Dim thisReinfSet As ReinforcementSet = thisConcrete.RSbot(ll)
                    Dim nn As Integer = CInt(thisReinfSet.N)
                    'separate horizontal dimensioning
                    Dim centerPnt As sVertexType = New sVertexType(insertPnt.x + Tc / 2.0, insertPnt.y + 0, 0)

                    renderRebarsTop(blck, parentDS, thisReinfSet, botReinfLeft.C, centerPnt, nn, S, False, layerName_Rebars)

                Next

                'grouped reinf
                Dim Hatch_1 As sHatchType = blck.addFilledRectangle(insertPnt.x - Tc / 2.0, insertPnt.y, Tc, S, layerName_Walls)
                Hatch_1.drawBoundary = True
                Hatch_1.closed = True
                Hatch_1.fixedScale = True
                Hatch_1.fillColor = "254"
                Hatch_1.textureScale = 0.7

            ' Type 1 has its flange on the left: top sets span the full height, while bottom sets
            ' cover only the web Tw, starting at (S - Tw)/2.
            Case 1
                For ll As Integer = 0 To thisConcrete.RStop.Length - 1
                    Dim thisReinfSet As ReinforcementSet = thisConcrete.RStop(ll)
                    Dim nn As Integer = CInt(thisReinfSet.N)

                    Dim centerPnt As sVertexType = New sVertexType(insertPnt.x - Tc / 2.0, insertPnt.y + 0, 0)

                    renderRebarsTop(blck, parentDS, thisReinfSet, topReinfLeft.C, centerPnt, nn, S, True, layerName_Rebars, False)

                Next

                'Sbot Reinf

                For ll As Integer = 0 To thisConcrete.RSbot.Length - 1
                    Dim thisReinfSet As ReinforcementSet = thisConcrete.RSbot(ll)
                    Dim nn As Integer = CInt(thisReinfSet.N)
                    'separate horizontal dimensioning
                    Dim centerPnt As sVertexType = New sVertexType(insertPnt.x + Tc / 2.0, insertPnt.y + (S - Tw) / 2.0, 0)

                    renderRebarsTop(blck, parentDS, thisReinfSet, botReinfLeft.C, centerPnt, nn, Tw, False, layerName_Rebars)

                Next

                ' Inner flange bars are split into two equal groups, one on each side of the web,
                ' each spread over (S - Tw)/2. S=3 and Tw=0.6 give groups over 0 to 1.2 and over
                ' 1.8 to 3.
                If thisConcrete.Tsection_HasInnerFlangeReinf Then
                    Dim RED As New ReinforcementSet
                    RED.R = thisConcrete.Tsection_InnerFlange.R
                    RED.C = botReinfLeft.C
                    RED.N = thisConcrete.Tsection_InnerFlange.nBars
                    Dim offset As Double = (S - Tw) / 2.0

                    Dim INS As New sVertexType(insertPnt.x - Tc / 2.0 + Tf, insertPnt.y, 0)

                    ' Each group gets CInt(N/2) bars, and VB rounds halves to even, so N=5 gives 2
                    ' bars per side and N=7 gives 4. The groups start at the flange's inner face,
                    ' and the cover moves them into the flange.
                    renderRebarsTop(blck, parentDS, RED, RED.C, INS, CInt(RED.N / 2.0), offset, False, layerName_Rebars)
                    INS.y += offset + Tw
                    renderRebarsTop(blck, parentDS, RED, RED.C, INS, CInt(RED.N / 2.0), offset, False, layerName_Rebars)
                End If

                'grouped reinf
                Dim HBT As Double = parentDS.convDXtoBig(botReinfLeft.C)
                Dim HSC As Double = 0
                ' A second web layer sits inward from the bottom layer by HSC: half the bottom
                ' bar, plus one vertical bar, plus half the second-layer bar. HSC also shortens
                ' the web length W1 below.
                If thisConcrete.Tsection_UseWeb2ndLayer Then
                    'render
                    Dim RED As New ReinforcementSet
                    RED.R = thisConcrete.Tsection_Web2ndLayer.R
                    RED.C = botReinfLeft.C
                    RED.N = thisConcrete.Tsection_Web2ndLayer.nBars
                    HSC = parentDS.convDXtoBig(botReinfLeft.R.D / 2 + vertReinf.D + thisConcrete.Tsection_Web2ndLayer.R.D / 2)
                    Dim INS As New sVertexType(insertPnt.x + Tc / 2.0 - HBT - HSC, insertPnt.y + (S - Tw) / 2.0, 0)
                    ' The second layer is a column over the web height Tw with noHorOffset, so it
                    ' sits exactly HSC inside the bottom layer.
                    renderRebarsTop(blck, parentDS, RED, RED.C, INS, CInt(RED.N), Tw, False, layerName_Rebars, False, True)
                End If

                Dim RBS As Rebar = thisConcrete.Tsection_RBside
                Dim RBSsp As Double = parentDS.convDXtoBig(thisConcrete.Tsection_RBspace)

                ' Side bars run along the web. W1 is the web length clear of the flange, the cover
                ' and the second layer. W1=1.0 and a spacing of 0.2 give Fix(0.9/0.2)=4 bars and
                ' Sp = 1.0/4.5/2 ≈ 0.111. Sp goes into RED2.C through convDXtoSmall, and
                ' renderRebarsTop converts it with convDXtoBig to get the bar offset.
                Dim W1 As Double = Tc - Tf - parentDS.convDXtoBig(botReinfLeft.C) - HSC
                Dim nbarsW As Integer = CInt(Fix((W1 - RBSsp / 2.0) / RBSsp))
                Dim Sp As Double = W1 / (nbarsW + 0.5) / 2.0

                Dim RED2 As New ReinforcementSet
                RED2.R = RBS
                RED2.C = parentDS.convDXtoSmall(Sp)
                RED2.N = nbarsW

                'find dim vert for centering
                Dim a As Double = (parentDS.convDXtoBig(botReinfLeft.R.D) - parentDS.convDXtoBig(RBS.D)) / 2.0

                ' a centres the side bars on the bottom bar line by half their diameter
                ' difference. The first row sits at one web face, and adding Tw - 2C + 2a moves
                ' the second row to the opposite face.
                Dim INS2 As New sVertexType(insertPnt.x - Tc / 2.0 + Tf, insertPnt.y + (S - Tw) / 2.0 + parentDS.convDXtoBig(botReinfLeft.C) - a, 0)
                ' Side bars are drawn as horizontal rows over W1 - Sp, one row per web face.
                renderRebarsTop(blck, parentDS, RED2, RED2.C, INS2, nbarsW, W1 - Sp, True, layerName_Rebars, True, False)
                INS2.y += Tw - parentDS.convDXtoBig(botReinfLeft.C) * 2 + (a) * 2.0

                renderRebarsTop(blck, parentDS, RED2, RED2.C, INS2, nbarsW, W1 - Sp, True, layerName_Rebars, True, False)

                ' The T outline runs up the flange's outer face, along its inner face to the web,
                ' around the web end and back, and closes on itself. Its nine points sit at
                ' offsets 0, Tf and Tc across and 0, (S - Tw)/2, (S + Tw)/2 and S up.
                Dim HatchPolygon01 As sHatchType = New sHatchType(layerName_Walls, "ByLayer")
                Dim vertexes As List(Of sVertexType) = New List(Of sVertexType)
                Dim InsPx As Double = insertPnt.x - Tc / 2.0
                Dim InsPy As Double = insertPnt.y
                vertexes.AddRange(New sVertexType() { _
                                                        New sVertexType(InsPx, InsPy, 0), _
                                                        New sVertexType(InsPx + Tf, InsPy, 0), _
                                                        New sVertexType(InsPx + Tf, InsPy + Tf, 0), _
                                                        New sVertexType(InsPx + Tf, InsPy + (S - Tw) / 2.0, 0), _
                                                        New sVertexType(InsPx + Tc, InsPy + (S - Tw) / 2.0, 0), _
                                                        New sVertexType(InsPx + Tc, InsPy + (S + Tw) / 2.0, 0), _
                                                        New sVertexType(InsPx + Tf, InsPy + (S + Tw) / 2.0, 0), _
                                                        New sVertexType(InsPx + Tf, InsPy + S, 0), _
                                                        New sVertexType(InsPx, InsPy + S, 0)})
                HatchPolygon01.addVertexArray(vertexes)
                HatchPolygon01.drawBoundary = True
                HatchPolygon01.closed = True
                HatchPolygon01.fixedScale = True
                HatchPolygon01.fillColor = "254"
                HatchPolygon01.textureScale = 0.7
                blck.addHatch(HatchPolygon01)

            ' Type 2 mirrors type 1 with the flange on the right: top sets cover only the web,
            ' bottom sets the full height, and all inner positions are measured from the right
            ' face.
            Case 2

                For ll As Integer = 0 To thisConcrete.RStop.Length - 1
                    'render only the left rebars
                    Dim thisReinfSet As ReinforcementSet = thisConcrete.RStop(ll)
                    Dim nn As Integer = CInt(thisReinfSet.N)

                    ' In type 2 the top sets cover only the web Tw, starting at (S - Tw)/2.
                    Dim centerPnt As sVertexType = New sVertexType(insertPnt.x - Tc / 2.0, insertPnt.y + (S - Tw) / 2.0, 0)

                    renderRebarsTop(blck, parentDS, thisReinfSet, topReinfLeft.C, centerPnt, nn, Tw, True, layerName_Rebars, False)
                Next

                'Sbot Reinf

                For ll As Integer = 0 To thisConcrete.RSbot.Length - 1
                    Dim thisReinfSet As ReinforcementSet = thisConcrete.RSbot(ll)
                    Dim nn As Integer = CInt(thisReinfSet.N)
                    'separate horizontal dimensioning
                    Dim centerPnt As sVertexType = New sVertexType(insertPnt.x + Tc / 2.0, insertPnt.y + 0, 0)

                    renderRebarsTop(blck, parentDS, thisReinfSet, botReinfLeft.C, centerPnt, nn, S, False, layerName_Rebars, False)

                Next

                If thisConcrete.Tsection_HasInnerFlangeReinf Then
                    Dim RED As New ReinforcementSet
                    RED.R = thisConcrete.Tsection_InnerFlange.R
                    RED.C = topReinfLeft.C
                    RED.N = thisConcrete.Tsection_InnerFlange.nBars
                    Dim offset As Double = (S - Tw) / 2.0

                    Dim INS As New sVertexType(insertPnt.x + Tc / 2.0 - Tf, insertPnt.y, 0)

                    ' The inner flange groups start at the right flange's inner face, Tf in from
                    ' the right edge, and isTop moves them into the flange by the cover.
                    renderRebarsTop(blck, parentDS, RED, RED.C, INS, CInt(RED.N / 2.0), offset, True, layerName_Rebars, False)
                    INS.y += offset + Tw
                    renderRebarsTop(blck, parentDS, RED, RED.C, INS, CInt(RED.N / 2.0), offset, True, layerName_Rebars, False)
                End If

                'grouped reinf
                Dim HBT As Double = parentDS.convDXtoBig(botReinfLeft.C)
                Dim HSC As Double = 0
                If thisConcrete.Tsection_UseWeb2ndLayer Then
                    'render
                    Dim RED As New ReinforcementSet
                    RED.R = thisConcrete.Tsection_Web2ndLayer.R
                    RED.C = topReinfLeft.C
                    RED.N = thisConcrete.Tsection_Web2ndLayer.nBars
                    HSC = parentDS.convDXtoBig(topReinfLeft.R.D / 2 + vertReinf.D + thisConcrete.Tsection_Web2ndLayer.R.D / 2)
                    Dim INS As New sVertexType(insertPnt.x - Tc / 2.0 + HBT + HSC, insertPnt.y + (S - Tw) / 2.0, 0)
                    renderRebarsTop(blck, parentDS, RED, RED.C, INS, CInt(RED.N), Tw, False, layerName_Rebars, False, True)
                End If

                Dim RBS As Rebar = thisConcrete.Tsection_RBside
                Dim RBSsp As Double = parentDS.convDXtoBig(thisConcrete.Tsection_RBspace)

                Dim W1 As Double = Tc - Tf - parentDS.convDXtoBig(topReinfLeft.C) - HSC
                Dim nbarsW As Integer = CInt(Fix((W1 - RBSsp / 2.0) / RBSsp))
                Dim Sp As Double = W1 / (nbarsW + 0.5) / 2.0

                Dim RED2 As New ReinforcementSet
                RED2.R = RBS
                RED2.C = parentDS.convDXtoSmall(Sp)
                RED2.N = nbarsW

                'find dim vert for centering
                Dim a As Double = (parentDS.convDXtoBig(topReinfLeft.R.D) - parentDS.convDXtoBig(RBS.D)) / 2.0

                ' Here the side bars start from the left face after the cover, the second layer
                ' and one Sp, since the web extends left from the flange.
                Dim INS2 As New sVertexType(insertPnt.x - Tc / 2.0 + parentDS.convDXtoBig(topReinfLeft.C) + HSC + Sp, insertPnt.y + (S - Tw) / 2.0 + parentDS.convDXtoBig(topReinfLeft.C) - a, 0)
                renderRebarsTop(blck, parentDS, RED2, RED2.C, INS2, nbarsW, W1 - Sp, True, layerName_Rebars, True, False)
                INS2.y += Tw - parentDS.convDXtoBig(topReinfLeft.C) * 2 + (a) * 2.0

                renderRebarsTop(blck, parentDS, RED2, RED2.C, INS2, nbarsW, W1 - Sp, True, layerName_Rebars, True, False)

                Dim HatchPolygon01 As sHatchType = New sHatchType(layerName_Walls, "ByLayer")
                Dim vertexes As List(Of sVertexType) = New List(Of sVertexType)
                Dim InsPx As Double = insertPnt.x + Tc / 2.0
                Dim InsPy As Double = insertPnt.y
                vertexes.AddRange(New sVertexType() { _
                                                        New sVertexType(InsPx, InsPy, 0), _
                                                        New sVertexType(InsPx - Tf, InsPy, 0), _
                                                        New sVertexType(InsPx - Tf, InsPy + Tf, 0), _
                                                        New sVertexType(InsPx - Tf, InsPy + (S - Tw) / 2.0, 0), _
                                                        New sVertexType(InsPx - Tc, InsPy + (S - Tw) / 2.0, 0), _
                                                        New sVertexType(InsPx - Tc, InsPy + (S + Tw) / 2.0, 0), _
                                                        New sVertexType(InsPx - Tf, InsPy + (S + Tw) / 2.0, 0), _
                                                        New sVertexType(InsPx - Tf, InsPy + S, 0), _
                                                        New sVertexType(InsPx, InsPy + S, 0)})
                HatchPolygon01.addVertexArray(vertexes)
                HatchPolygon01.drawBoundary = True
                HatchPolygon01.closed = True
                HatchPolygon01.fixedScale = True
                HatchPolygon01.fillColor = "254"
                HatchPolygon01.textureScale = 0.7
                blck.addHatch(HatchPolygon01)
        End Select

    End Sub

    ''' <summary>
    ''' Draws one sheet pile profile in plan at insertPnt, spanning SheetB in +y. Z sections use an
    ''' imported block when a DXF file named after the designation exists; otherwise they build an
    ''' outline from offset lines and two interlock shapes. U sections always build the outline, A
    ''' prints a placeholder, and other shapes draw nothing.
    ''' </summary>
    Friend Sub renderSheetPile(ByVal blck As classEntitiesCollection, ByRef parentDS As encapDesignSection, ByRef thisSheetPile As SheetPile, _
                            ByRef insertPnt As sVertexType, ByVal isAlternate As Boolean)

        Dim SheetH As Double = parentDS.convDXtoBig(thisSheetPile.h)
        Dim SheetB As Double = parentDS.convDXtoBig(thisSheetPile.b)
        Dim SheetAngle As Double = thisSheetPile.Alpha
        Dim SheetTF As Double = parentDS.convDXtoBig(thisSheetPile.Tf)
        Dim SheetTW As Double = parentDS.convDXtoBig(thisSheetPile.Tw)

        Dim Prt1 As sVertexType
        Dim Prt2 As sVertexType

        ' getUnitSystem is read once and used for both the Z and the U factor sets.
        Dim useSm As Integer = parentDS.getUnitSystem
        Dim xFact As Double
        Dim yFact As Double
        ' xFact and yFact depend on the unit system. yFact scales the renderLock tables and the
        ' imported block, and xFact places the cross lines l3 and l4.
        If useSm = 1 Then
            xFact = 0.283
            yFact = 0.083333333333
        Else
            xFact = 0.0862584
            yFact = 0.0254
        End If

        Select Case thisSheetPile.Shape
            Case "Z" 'Z-pile
                ' p0 is the pile's mid-point, half a sheet width above the insertion point; the
                ' web passes through it.
                Dim p0 As sVertexType = New sVertexType(insertPnt.x, insertPnt.y + SheetB / 2.0, 0)

                Dim l1 As slineType
                Dim l2 As slineType
                Dim l3 As slineType
                Dim l4 As slineType
                Dim lWeb As slineType

                Dim isbullet As Double = 1.0
                Dim lWebOff1 As slineType
                Dim lWebOff2 As slineType

                Dim usepyellowfill As Boolean = False

                Dim TypeTitle As String = thisSheetPile.Designation

                ' The file is looked up under the parent directory by designation. If it exists,
                ' it is imported as a block of the same name and drawn by reference instead of by
                ' lines.
                Dim sourceFilePath As String = parentDS.getParentDirectory() & "TXTdata\SheetPileDXF\" & TypeTitle & ".dxf"

                If System.IO.File.Exists(sourceFilePath) Then
                    Dim dxfManager As netDXF_IO = New netDXF_IO
                    dxfManager.importAsBlock(parentDS.arrayRefs.rDrState.getProject, sourceFilePath, TypeTitle)
                    usepyellowfill = True
                End If

                ' Normal piles put the start lock at (+H/2, y) and the end lock at (-H/2, y+B).
                ' Alternate piles swap the sides, set isbullet to -1 to mirror the x scales, and
                ' negate the web angle.
                If Not isAlternate Then
                    Prt2 = New sVertexType(insertPnt.x + SheetH / 2.0, insertPnt.y, 0)
                    Prt1 = New sVertexType(insertPnt.x - SheetH / 2.0, insertPnt.y + SheetB, 0)

                    l2 = New slineType(Prt2.x, Prt2.y + SheetB / 2.0, Prt2.x, Prt2.y, layerName_Walls, "ByLayer")
                    l1 = New slineType(Prt1.x, Prt1.y - SheetB / 2.0, Prt1.x, Prt1.y, layerName_Walls, "ByLayer")

                    l4 = New slineType(Prt2.x, Prt2.y + xFact, Prt1.x, Prt2.y + xFact, "0", "ByLayer")
                    l3 = New slineType(Prt2.x, Prt1.y - xFact, Prt1.x, Prt1.y - xFact, "0", "ByLayer")

                    ' The web line joins the two points themA_deg gives from the mid-point at
                    ' -SheetAngle and -180-SheetAngle with length SheetH. Its offsets by half and
                    ' one and a half web thicknesses give the two web faces.
                    lWeb = New slineType(p0.themA_deg(-SheetAngle, SheetH), p0.themA_deg(-180 - SheetAngle, SheetH), "0", "ByLayer")

                    lWebOff1 = lWeb.calcOffset(-SheetTW * 1.5)
                    lWebOff2 = lWeb.calcOffset(-SheetTW * 0.5)

                Else
                    Prt2 = New sVertexType(insertPnt.x - SheetH / 2.0, insertPnt.y, 0)
                    Prt1 = New sVertexType(insertPnt.x + SheetH / 2.0, insertPnt.y + SheetB, 0)
                    isbullet = -1.0

                    SheetAngle = -SheetAngle

                    l1 = New slineType(Prt2.x, Prt2.y, Prt2.x, Prt2.y + SheetB / 2.0, layerName_Walls, "ByLayer")
                    l2 = New slineType(Prt1.x, Prt1.y, Prt1.x, Prt1.y - SheetB / 2.0, layerName_Walls, "ByLayer")

                    l3 = New slineType(Prt2.x, Prt2.y + xFact, Prt1.x, Prt2.y + xFact, "0", "ByLayer")
                    l4 = New slineType(Prt2.x, Prt1.y - xFact, Prt1.x, Prt1.y - xFact, "0", "ByLayer")

                    lWeb = New slineType(p0.themA_deg(-SheetAngle, SheetH), p0.themA_deg(-180 - SheetAngle, SheetH), "0", "ByLayer")

                    ' Alternate piles take positive web offsets, mirroring the negative ones used
                    ' for normal piles.
                    lWebOff1 = lWeb.calcOffset(SheetTW * 0.5)
                    lWebOff2 = lWeb.calcOffset(SheetTW * 1.5)
                End If

                ' The block reference goes into the project's entity collection from rDrState, not
                ' into blck. It is placed at Prt2, with its x scale mirrored for alternate piles.
                If (usepyellowfill) Then
                    Dim sb As New sBlockReference
                    sb.blockName = TypeTitle
                    sb.position = Prt2
                    sb.scale = New sVertexType(yFact * isbullet, yFact, 0)
                    sb.blockName = TypeTitle
                    parentDS.arrayRefs.rDrState.getProject.entities.addBlockRef(sb)
                Else
                    ' The flange lines are offset by SheetTF, and each line is extended to meet
                    ' the cross lines and web faces. The resulting end points feed the interlocks
                    ' and the outline.
                    Dim l1_1 As slineType = l1.calcOffset(SheetTF)
                    Dim l2_1 As slineType = l2.calcOffset(SheetTF)
                    Dim pilinter1temp As slineType = l1.calcExtendtoMeetLines(l3, lWebOff2)
                    Dim pilinter1temp2 As slineType = l2.calcExtendtoMeetLines(lWebOff1, l4)
                    Dim pilinter2temp As slineType = l1_1.calcExtendtoMeetLines(l3, lWebOff1)
                    Dim pilinter2temp2 As slineType = l2_1.calcExtendtoMeetLines(l4, lWebOff2)

                    Dim vrtStart1 As sVertexType
                    Dim vrtStart2 As sVertexType
                    Dim vrtEnd1 As sVertexType
                    Dim vrtEnd2 As sVertexType

                    ' Alternate piles swap which computed end points feed the start lock and which
                    ' feed the end lock.
                    If Not isAlternate Then
                        vrtEnd1 = pilinter1temp.vertex(0)
                        vrtEnd2 = pilinter2temp.vertex(0)
                        vrtStart1 = pilinter1temp2.vertex(1)
                        vrtStart2 = pilinter2temp2.vertex(0)
                    Else
                        vrtStart1 = pilinter1temp.vertex(0)
                        vrtStart2 = pilinter2temp.vertex(0)
                        vrtEnd1 = pilinter1temp2.vertex(1)
                        vrtEnd2 = pilinter2temp2.vertex(0)
                    End If

                    Dim typeEnd As String = thisSheetPile.Interlock

                    ' The interlock type is the pile's Interlock text with _START or _END
                    ' appended. The two locks get opposite x scales, so they mirror each other.
                    Dim lockStart As sPolylineType = renderLock(typeEnd & "_START", Prt2, vrtStart1, vrtStart2, yFact * isbullet * -1, yFact)
                    Dim lockEnd As sPolylineType = renderLock(typeEnd & "_END", Prt1, vrtEnd1, vrtEnd2, yFact * isbullet, yFact)

                    ' The outline is one closed polyline: the start lock, the flange and web
                    ' points, the end lock's vertices, then back. The order differs for alternate
                    ' piles so the path stays continuous.
                    If Not isAlternate Then
                        lockStart.addVertex(pilinter2temp2.vertex(1))
                        lockStart.addVertex(pilinter1temp.vertex(1))
                        lockStart.addVertexArray(lockEnd.vertex)
                        lockStart.addVertex(pilinter2temp.vertex(1))
                        lockStart.addVertex(pilinter1temp2.vertex(0))
                    Else
                        lockStart.addVertex(pilinter2temp.vertex(1))
                        lockStart.addVertex(pilinter1temp2.vertex(0))
                        lockStart.addVertexArray(lockEnd.vertex)
                        lockStart.addVertex(pilinter2temp2.vertex(1))
                        lockStart.addVertex(pilinter1temp.vertex(1))
                    End If

                    ' The closed outline goes onto the wall layer as a single polyline.
                    lockStart.closed = True
                    lockStart.layer = layerName_Walls
                    blck.addPolyline(lockStart)

                End If


            Case "U"

                Dim p0 As New sVertexType(insertPnt.x, insertPnt.y, 0)
                Dim l1 As slineType
                Dim l2 As slineType
                Dim l3 As slineType
                Dim l4 As slineType

                ' U sections use xFact2 as the distance to the reference line dif and set yFact
                ' again. xFact becomes the web thickness.
                Dim xFact2 As Double
                If useSm = 1 Then
                    xFact2 = 0.08
                    yFact = 0.083333333333
                Else
                    xFact2 = 0.024384
                    yFact = 0.0254
                End If

                xFact = SheetTW

                Dim dif As slineType
                Dim typeoffset As Double = 1.0
                If Not isAlternate Then
                    ' Prt1 and Prt2 sit one web thickness in from the lower and upper ends of the
                    ' sheet width, on the insertion x.
                    Prt1 = New sVertexType(insertPnt.x, insertPnt.y + xFact, 0)
                    Prt2 = New sVertexType(insertPnt.x, insertPnt.y + SheetB - xFact, 0)
                    l1 = New slineType(insertPnt.x, insertPnt.y, insertPnt.x, insertPnt.y + SheetB, layerName_Walls, "ByLayer")
                    l2 = New slineType(insertPnt.x - SheetH / 2.0, insertPnt.y, insertPnt.x - SheetH / 2.0, insertPnt.y + SheetB, layerName_Walls, "ByLayer")
                    dif = New slineType(insertPnt.x - xFact2, insertPnt.y, insertPnt.x - xFact2, insertPnt.y + SheetB, "0", "ByLayer")

                Else
                    Prt1 = New sVertexType(insertPnt.x, insertPnt.y + xFact, 0)
                    Prt2 = New sVertexType(insertPnt.x, insertPnt.y + SheetB - xFact, 0)
                    typeoffset = -1
                    ' Alternate U piles open to the other side: the back line moves to +H/2, the
                    ' angle is negated, and a typeoffset of -1 flips the face offsets and the lock
                    ' scales.
                    SheetAngle = -SheetAngle

                    l1 = New slineType(insertPnt.x, insertPnt.y, insertPnt.x, insertPnt.y + SheetB, layerName_Walls, "ByLayer")
                    l2 = New slineType(insertPnt.x + SheetH / 2.0, insertPnt.y + SheetB, insertPnt.x + SheetH / 2.0, insertPnt.y, layerName_Walls, "ByLayer")
                    dif = New slineType(insertPnt.x + xFact2, insertPnt.y, insertPnt.x + xFact2, insertPnt.y + SheetB, layerName_Walls, "ByLayer")
                End If

                ' The two legs leave Prt1 and Prt2 at the section angle with length SheetH. l5 is
                ' the back face, offset by SheetTW, and l7 and l8 are the inner leg faces, offset
                ' by SheetTF with their side set by typeoffset.
                l3 = New slineType(Prt1, Prt1.themA_deg(-SheetAngle, SheetH), layerName_Walls, "ByLayer")
                l4 = New slineType(Prt2, Prt2.themA_deg(-180 + SheetAngle, SheetH), layerName_Walls, "ByLayer")

                Dim l5 As slineType = l2.calcOffset(SheetTW)
                Dim pilinter3 As slineType = l3.calcExtendtoMeetLines(l2, dif)
                Dim pilinter4 As slineType = l4.calcExtendtoMeetLines(l2, dif)

                Dim l7 As slineType = l3.calcOffset(SheetTF * typeoffset)
                Dim l8 As slineType = l4.calcOffset(-SheetTF * typeoffset)

                ' pilinter5 is the back line cut between the two legs, and pilinter6 the back face
                ' cut between the inner leg faces; together with the locks they close the outline.
                Dim pilinter5 As slineType = l2.calcExtendtoMeetLines(l3, l4)
                Dim pilinter6 As slineType = l5.calcExtendtoMeetLines(l7, l8)

                Dim pilinter7 As slineType = l7.calcExtendtoMeetLines(l5, dif)
                Dim pilinter8 As slineType = l8.calcExtendtoMeetLines(l5, dif)

                Dim pil1_5 As sVertexType = pilinter4.vertex(1)
                Dim pil2_5 As sVertexType = pilinter8.vertex(1)

                Dim pil3_5 As sVertexType = pilinter3.vertex(1)
                Dim pil4_5 As sVertexType = pilinter7.vertex(1)

                ' DHU locks are drawn at the base and at base plus SheetB. The start lock is
                ' reversed, so the closed outline runs start lock, back line, end lock, back face.
                Dim Fp As sPolylineType = renderLock("DHU_START", p0, pil3_5, pil4_5, yFact * typeoffset, yFact)
                Fp.reverse()
                Dim Sp As sPolylineType = renderLock("DHU_END", New sVertexType(p0.x, p0.y + SheetB, 0), pil1_5, pil2_5, -yFact * typeoffset, yFact)


                Fp.addVertex(pilinter5.vertex(0))
                Fp.addVertex(pilinter5.vertex(1))
                Fp.addVertexArray(Sp.vertex)
                Fp.addVertex(pilinter6.vertex(1))
                Fp.addVertex(pilinter6.vertex(0))
                Fp.closed = True
                Fp.layer = layerName_Walls

                blck.addPolyline(Fp)

            Case "A" 'Un-specified
                ' Shape A only prints a placeholder label at the insertion point.
                blck.addLabel(New sTextType("Type A n/a", insertPnt.x, insertPnt.y, 0.5, 0, "0", "ByLayer"))

        End Select

    End Sub

    ''' <summary>
    ''' Builds an interlock shape as a polyline from firstPnt, through a table of scaled vertices
    ''' placed relative to insPnt, to lastPnt. The table is read in groups of four: offsets 1, 2 and
    ''' 3 give x, y and bulge, and offset 0 is not read. Unknown types fall back to a generic table.
    ''' </summary>
    Friend Shared Function renderLock(ByVal type As String, ByVal insPnt As sVertexType, ByVal firstPnt As sVertexType, ByVal lastPnt As sVertexType, ByVal scaleX As Double, ByVal scaleY As Double) As sPolylineType
        Dim poly() As Double
        Dim step0 As Integer = 3
        Dim flagOffsetX As Boolean = False

        Select Case type
            Case "TF_START"
                poly = New Double() {1, 0.0, 1.602, -0.193, 2, -0.221, 1.312, 0.0, 3, -0.471, 1.18, 0.0, _
                                    4, -0.869, 0.941, 0.132, 5, -1.153, 0.55, 0.288, 6, -0.965, -0.244, 0.0, _
                                    7, -0.679, -0.439, 0.841, 8, -0.434, -0.217, 0.0, 9, -0.679, 0.0, -0.266, _
                                    10, -0.679, 0.31, -0.264, 11, -0.305, 0.525, 0.0, 12, 0.082, 0.524, -0.275, _
                                    13, 0.297, 0.331, 0.0, 14, 0.372, 0.015, -0.434, 15, 0.309, -0.068, 0.0, _
                                    16, 0.198, -0.084, 0.567, 17, 0.162, -0.315, 0.197, 18, 0.458, -0.444, 0.0, _
                                    19, 0.851, -0.388, 0.839, 20, 0.87, 0.0, -0.298, 21, 0.695, 0.213, 0.0, _
                                    22, 0.605, 0.905, 0.196, 23, 0.534, 1.031, 0.0, 24, 0.443, 1.09, -0.274, _
                                    25, 0.374, 1.211, 0.0}
                step0 = 2
            Case "TF_END"
                poly = New Double() {1, 0.0, -1.211, 0.274, 2, -0.069, -1.09, 0.0, 3, -0.16, -1.031, -0.196, _
                                    4, -0.231, -0.905, 0.0, 5, -0.321, -0.213, 0.298, 6, -0.496, 0.0, -0.839, _
                                    7, -0.477, 0.388, 0.0, 8, -0.084, 0.444, -0.197, 9, 0.212, 0.315, -0.567, _
                                    10, 0.176, 0.084, 0.0, 11, 0.065, 0.068, 0.434, 12, 0.002, -0.015, 0.0, _
                                    13, 0.077, -0.331, 0.275, 14, 0.292, -0.524, 0.0, 15, 0.679, -0.525, 0.264, _
                                    16, 1.053, -0.31, 0.266, 17, 1.053, 0.0, 0.0, 18, 0.808, 0.217, -0.841, _
                                    19, 1.053, 0.439, 0.0, 20, 1.339, 0.244, -0.288, 21, 1.527, -0.55, -0.132, _
                                    22, 1.243, -0.941, 0.0, 23, 0.845, -1.18, 0.0, 24, 0.595, -1.312, 0.193, _
                                    25, 0.374, -1.602, 0.0}
                step0 = 2
            Case "PN_END"
                poly = New Double() {1, 0.0, -2.994, 0.0, 2, 0.0, -1.346, 0.0, 3, 0.0, -0.517, -0.318, _
                                     4, 0.119, -0.372, 0.0, 5, 0.954, -0.372, -0.493, 6, 1.015, -0.53, 0.0, _
                                     7, 0.585, -1.165, 0.139, 8, 0.518, -1.359, 0.0, 9, 0.446, -2.994, 0.0}
                step0 = 2
            Case "PN_START" 'POSITION NUMBER START'
                poly = New Double() {1, 0.0, 2.994, 0.0, 2, 0.0, 1.346, 0.0, 3, 0.0, 0.517, 0.318, _
                                     4, 0.119, 0.372, 0.0, 5, 0.954, 0.372, 0.493, 6, 1.015, 0.53, 0.0, _
                                     7, 0.585, 1.165, -0.139, 8, 0.518, 1.359, 0.0, 9, 0.446, 2.994, 0.0}
                step0 = 2
            Case "PN_MIDDLE"
                poly = New Double() {1, -0.617, -0.111, 0.0, 2, -0.505, -1.268, 0.314, 3, -0.478, -1.296, 0.0, _
                                     4, -0.128, -1.296, 0.382, 5, -0.083, -1.237, 0.0, 6, -0.083, -0.355, -0.444, _
                                     7, 0.017, -0.259, 0.0, 8, 1.104, -0.259, -0.481, 9, 1.18, -0.457, 0.0, _
                                     10, 0.755, -1.064, 0.776, 11, 0.901, -1.328, 0.0, 12, 1.334, -1.054, 0.16, _
                                     13, 1.86, -0.277, 0.109, 14, 1.86, 0.277, 0.16, 15, 1.334, 1.054, 0.0, _
                                     16, 0.901, 1.328, 0.776, 17, 0.755, 1.064, 0.0, 18, 1.18, 0.457, -0.481, _
                                     19, 1.104, 0.259, 0.0, 20, 0.017, 0.259, -0.444, 21, -0.083, 0.355, 0.0, _
                                     22, -0.083, 1.237, 0.382, 23, -0.128, 1.296, 0.0, 24, -0.478, 1.296, 0.314, _
                                     25, -0.505, 1.268, 0.0, 26, -0.617, 0.111, 0.0}
            Case "KL_END" 'HOOK LOCK END
                poly = New Double() {1, 0.0, -1.236, 0.0, 2, 0.0, 0.0, -0.391, 3, 0.679, 0.626, -0.391, _
                                     4, 1.358, 0.0, 0.0, 5, 1.358, -0.61, 0.0, 6, 0.984, -0.61, 0.0, 7, 0.984, 0.0, 0.341, _
                                     8, 0.679, 0.236, 0.341, 9, 0.374, 0.0, 0.0, 101, 0.374, -1.0, 0.0, 10, 0.374, -1.5, 0.0}
                step0 = 2
            Case "KL_START" 'HOOK LOCK START
                poly = New Double() {1, 0.0, 1.45, 0.352, 2, 0.587, 0.83, 0.0, 3, 1.234, 0.698, -0.331, _
                                     4, 1.476, 0.372, 0.0, 5, 1.476, -0.675, -0.354, 6, 1.171, -0.91, -0.334, 7, 0.866, -0.675, 0.0, 8, 0.866, 0.0, 0.0, _
                                     9, 0.492, 0.0, 0.0, 10, 0.492, -0.61, 0.391, 11, 1.171, -1.236, 0.391, 12, 1.85, -0.61, 0.0, _
                                     13, 1.85, 0.372, 0.262, 14, 1.358, 1.006, 0.0, 15, 0.683, 1.159, -0.22, 16, 0.374, 1.45, 0.0}
            Case "FS_END"
                poly = New Double() {1, 0.0, -2.109, -0.141, 2, 0.144, -1.702, 0.0, 3, 0.285, -1.502, 0.302, _
                                     4, 0.285, -1.294, 0.0, 5, 0.146, -1.134, -0.196, 6, 0.0, -0.771, 0.0, _
                                     7, 0.0, 0.469, -0.137, 8, 0.192, 0.824, -0.345, 9, 0.475, 0.824, 0.0, _
                                     10, 0.93, 0.4, -0.22, 11, 0.949, 0.363, 0.0, 12, 0.949, 0.042, -0.437, _
                                     13, 0.926, 0.024, 0.0, 14, 0.453, 0.156, 0.49, 15, 0.332, 0.021, 0.0, _
                                     16, 0.529, -0.819, 0.481, 17, 0.587, -0.856, 0.0, 18, 1.115, -0.727, 0.17, _
                                     19, 1.195, -0.671, 0.0, 20, 1.497, -0.168, -0.355, 21, 1.562, -0.14, 0.0, _
                                     22, 1.696, -0.2, -0.354, 23, 1.714, -0.255, 0.0, 24, 1.487, -0.93, -0.137, _
                                     25, 1.412, -1.052, 0.0, 26, 0.629, -1.828, 0.147, 27, 0.453, -2.109, 0.0}
            Case "FS_START"
                poly = New Double() {1, 0.0, 1.631, 0.16, 2, 0.125, 1.309, 0.0, 3, 1.004, 0.435, -0.226, 4, 1.028, 0.375, 0.0, _
                                     5, 1.028, -0.018, -0.505, 6, 0.971, -0.065, 0.0, 7, 0.592, 0.022, 0.551, 8, 0.487, -0.098, 0.0, _
                                     9, 0.605, -0.611, 0.397, 10, 0.787, -0.721, 0.0, 11, 1.045, -0.664, 0.202, 12, 1.142, -0.595, 0.0, _
                                     13, 1.478, -0.048, 0.276, 14, 1.478, 0.606, 0.0, 15, 0.551, 1.554, -0.176, 16, 0.453, 1.807, 0.0}
            Case "DHL_START"
                poly = New Double() {1, 0.0, 2.265, 0.146, 2, 0.23, 1.696, -0.293, 3, 0.256, 1.368, 0.0, _
                                     4, 0.035, 1.131, 0.597, 5, 0.174, 0.841, 0.0, 6, 1.17, 0.841, -0.342, 7, 1.358, 0.699, 0.0, _
                                     8, 1.358, -0.207, -0.663, 9, 1.088, -0.286, 0.0, 10, 0.708, 0.056, 0.687, _
                                     11, 0.562, 0.0, 0.0, 12, 0.562, -0.503, 0.343, 13, 0.75, -0.699, 0.0, _
                                     14, 1.26, -0.699, 0.414, 15, 1.732, -0.226, 0.0, 16, 1.732, 0.679, 0.16, _
                                     17, 1.523, 1.018, 0.0, 18, 0.775, 1.735, -0.193, 19, 0.374, 2.474, 0.0}
            Case "DHL_END"
                poly = New Double() {1, 0.0, -2.077, -0.162, 2, 0.331, -1.434, 0.387, 3, 0.322, -1.187, -0.196, _
                                     4, 0.0, -0.699, 0.0, 5, 0.0, 0.349, -0.336, 6, 0.29, 0.699, 0.0, 7, 0.982, 0.699, -0.308, _
                                     8, 1.17, 0.503, 0.0, 9, 1.17, 0.0, -0.687, 10, 1.024, -0.056, 0.0, 11, 0.604, 0.315, 0.468, _
                                     12, 0.374, 0.207, 0.0, 13, 0.374, -0.699, 0.335, 14, 0.52, -0.841, 0.0, 15, 1.185, -0.841, -0.537, _
                                     16, 1.297, -1.031, 0.0, 17, 0.5, -2.146, 0.113, 18, 0.374, -2.482, 0.0}
            Case "DH_START"
                poly = New Double() {1, 0.0, 1.189, 0.385, 2, 0.284, 0.876, 0.0, 3, 1.181, 0.786, -0.385, 4, 1.358, 0.59, 0.0, _
                                     5, 1.358, -0.207, -0.414, 6, 1.24, -0.325, 0.0, 7, 1.176, -0.325, -0.213, 8, 1.088, -0.286, 0.0, _
                                     9, 0.599, 0.258, 0.687, 10, 0.453, 0.202, 0.0, 11, 0.453, 0.0, 0.225, 12, 0.743, -0.61, 0.173, _
                                     13, 0.991, -0.699, 0.0, 14, 1.26, -0.699, 0.414, 15, 1.732, -0.226, 0.0, 16, 1.732, 0.679, 0.385, _
                                     17, 1.307, 1.149, 0.0, 18, 0.658, 1.214, 0.0, 19, 0.455, 1.316, 0.0}
            Case "DH_END"
                poly = New Double() {1, 0.0, 0.226, -0.414, 2, 0.472, 0.699, 0.0, 3, 0.741, 0.699, -0.173, _
                                     4, 0.99, 0.61, -0.225, 5, 1.28, 0.0, 0.0, 6, 1.28, -0.202, -0.687, _
                                     7, 1.133, -0.258, 0.0, 8, 0.644, 0.286, 0.213, 9, 0.556, 0.325, 0.0, 10, 0.492, 0.325, 0.414, _
                                     11, 0.374, 0.207, 0.0, 12, 0.374, -0.596, 0.385, 13, 0.551, -0.792, 0.0, _
                                     14, 1.291, -0.866, -0.664, 15, 1.355, -1.074, 0.0, 16, 0.655, -1.661, 0.0, 17, 0.448, -1.932, 0.0}
            Case "BS_START"
                poly = New Double() {1, 0, 2.203, 0, 2, 0, 1.088, 0.267, 3, 0.062, 0.98, 0, _
                                     4, 0.625, 0.653, -0.267, 5, 0.75, 0.437, 0, 6, 0.75, 0.352, -0.268, _
                                     7, 0.625, 0.135, 0, 8, 0.484, 0.054, 0.268, 9, 0.453, 0, 0.231, 10, 0.537, -0.173, 0.344, _
                                     11, 1.307, -0.173, 0.231, 12, 1.391, 0, 0.339, 13, 1.298, 0.121, 0, 14, 1.242, 0.136, -0.339, _
                                     15, 1.057, 0.377, 0, 16, 1.057, 0.817, 0.233, 17, 0.862, 1.213, -0.233, 18, 0.375, 2.203, 0}
            Case "BS_END"
                poly = New Double() {1, 0, -1.962, 0, 2, 0, -1.671, 0, 3, 0, -1.671, -0.1, _
                                     4, 0.039, -1.477, 0.202, 5, 0.039, -0.429, -0.1, 6, 0, -0.235, 0, _
                                     7, 0, 0.172, -0.414, 8, 0.375, 0.547, 0.0, 9, 0.485, 0.547, -0.767, _
                                     10, 0.555, 0.286, 0.0, 11, 0.437, 0.218, 0.268, 12, 0.343, 0.055, 0.0, _
                                     13, 0.343, -0.016, 0.201, 14, 0.501, -0.394, 0.201, 15, 0.882, -0.547, 0.032, _
                                     16, 1.187, -0.523, 0.32, 17, 1.554, -0.172, 0.32, 18, 1.343, 0.29, 0.0, _
                                     19, 1.254, 0.341, -0.785, 20, 1.328, 0.593, -0.408, 21, 2.045, -0.174, -0.309, _
                                     22, 1.408, -1.061, 0.0, 23, 0.868, -1.257, 0.315, 24, 0.375, -1.962, 0.0}
            Case "TFX_START"
                poly = New Double() {1, 0.0, 1.069, -0.246, 2, -0.117, 0.896, 0.0, 3, -0.461, 0.688, 0.435, _
                                     4, -0.445, 0.483, 0.284, 5, -0.262, 0.489, 0.0, 6, -0.02, 0.71, -0.342, _
                                     7, 0.361, 0.616, 0.0, 8, 0.593, 0.273, -0.222, 9, 0.588, 0.058, -0.252, _
                                     10, 0.466, -0.031, 0.0, 11, 0.306, -0.003, 0.586, 12, 0.201, -0.141, 0.0, _
                                     13, 0.637, -0.628, 0.403, 14, 0.841, -0.539, 0.0, 15, 0.847, -0.429, -0.498, _
                                     16, 0.908, -0.379, 0.0, 17, 1.053, -0.406, 0.246, 18, 1.172, -0.365, 0.0, _
                                     19, 1.349, -0.208, 0.217, 20, 1.36, 0.201, 0.0, 21, 1.046, 0.549, 0.0, _
                                     22, 0.637, 0.826, 0.0, 23, 0.374, 1.108, 0.0}
                step0 = 2
            Case "TFX_END"
                poly = New Double() {1, 0.0, -0.913, 0.0, 2, -0.359, -0.575, 0.0, 3, -0.608, -0.328, -0.345, _
                                     4, -0.561, 0.216, 0.0, 5, -0.138, 0.369, 0.0, 6, -0.026, 0.482, -0.579, _
                                     7, 0.237, 0.551, 0.0, 8, 0.523, 0.188, -0.586, 9, 0.418, 0.05, 0.0, _
                                     10, 0.258, 0.077, 0.297, 11, 0.111, 0.01, 0.298, 12, 0.107, -0.259, 0.0, _
                                     13, 0.472, -0.687, 0.319, 14, 0.737, -0.715, 0.0, 15, 0.891, -0.615, -0.492, _
                                     16, 1.096, -0.611, -0.459, 17, 0.974, -0.882, 0.0, 18, 0.739, -1.011, 0.0, _
                                     19, 0.374, -1.152, 0.0}
                step0 = 2
            Case "HG_START"
                poly = New Double() {1, 0.0, -0.174, 0.391, 2, 0.679, -0.8, 0.0, 3, 1.077, -0.746, 0.391, _
                                     4, 1.647, -0.019, 0.0, 5, 1.57, 0.45, 0.0, 6, 1.201, 0.39, 0.0, _
                                     7, 1.278, -0.079, -0.341, 8, 1.014, -0.361, 0.0, 9, 0.766, -0.397, -0.426, _
                                     10, 0.374, 0.0, 0.0, 11, 0.374, 1.045, 0.0}
                step0 = 2
            Case "HG_END"
                poly = New Double() {1, 0.0, -1.619, -0.287, 2, 0.509, -0.987, 0.0, 3, 1.457, -0.725, 0.293, _
                                     4, 1.815, -0.165, 0.097, 5, 1.686, 0.48, 0.366, 6, 1.334, 0.649, 0.358, _
                                     7, 1.094, 0.365, 0.0, 8, 1.174, -0.149, 0.0, 9, 0.805, -0.209, 0.0, _
                                     10, 0.729, 0.255, -0.391, 11, 1.299, 0.982, -0.263, 12, 2.07, 0.624, -0.144, _
                                     13, 2.264, -0.115, 0.0, 14, 2.229, -0.373, -0.252, 15, 1.746, -0.98, 0.0, _
                                     16, 0.683, -1.328, 0.22, 17, 0.374, -1.619, 0.0}
            Case "SJ_END"
                poly = New Double() {1, 0.0, -0.927, 0.0, 2, 0.0, 0.539, -0.391, 3, 0.192, 0.759, -0.177, _
                                     4, 0.523, 0.688, 0.0, 5, 1.015, 0.349, -0.634, 6, 0.985, 0.096, 0.0, _
                                     7, 0.425, 0.096, 0.384, 8, 0.328, 0.022, 0.0, 9, 0.328, -0.773, 0.423, _
                                     10, 0.513, -0.963, 0.0, 11, 1.152, -0.939, 0.187, 12, 1.321, -0.863, 0.0, _
                                     13, 1.843, -0.35, -0.295, 14, 1.973, -0.33, 0.0, 15, 2.232, -0.479, -0.361, _
                                     16, 2.245, -0.585, 0.0, 17, 1.856, -1.035, 0.0, 18, 1.642, -1.234, 0.0, _
                                     19, 0.629, -1.984, 0.147, 20, 0.453, -2.265, 0.0}
            Case "SJ_START" 'HOOK JOINT "SJ_START"
                poly = New Double() {1, 0.0, 1.475, 0.228, 2, 0.18, 1.122, 0.0, 3, 1.276, 0.338, -0.179, _
                                     4, 1.324, 0.229, 0.0, 5, 1.324, 0.007, -0.448, 6, 1.284, -0.035, 0.0, _
                                     7, 0.579, -0.035, 0.423, 8, 0.478, -0.123, 0.0, 9, 0.478, -0.674, 0.408, _
                                     10, 0.577, -0.781, 0.0, 11, 1.018, -0.781, 0.208, 12, 1.367, -0.592, 0.0, _
                                     13, 1.748, -0.147, 0.419, 14, 1.688, 0.487, 0.0, 15, 0.551, 1.398, -0.176, _
                                     16, 0.453, 1.651, 0.0}
            Case "DJ_START"
                poly = New Double() {1, 0.0, 1.644, 0.0, 2, 0.0, 0.0, 0.165, 3, 0.057, -0.113, 0.0, _
                                     4, 0.741, -0.679, 0.593, 5, 1.018, -0.601, 0.0, 6, 1.018, -0.209, 0.45, _
                                     7, 0.89, -0.062, 0.0, 8, 0.488, -0.062, -0.347, 9, 0.437, 0.0, 0.0, _
                                     10, 0.437, 0.836, -0.516, 11, 0.7, 0.971, 0.0, 12, 0.928, 0.827, 0.0, _
                                     13, 1.274, 0.45, 0.565, 14, 1.442, 0.533, 0.0, 15, 1.424, 0.725, 0.135, _
                                     16, 1.382, 0.824, 0.0, 17, 1.005, 1.309, 0.0, 18, 0.533, 1.802, 0.0, _
                                     19, 0.453, 1.974, 0.0}
            Case "DJ_END"
                poly = New Double() {1, 0.0, -2.81, -0.158, 2, 0.055, -2.649, 0.0, 3, 0.802, -1.679, 0.331, _
                                     4, 0.802, -1.509, 0.0, 5, 0.165, -0.824, -0.135, 6, 0.123, -0.725, 0.0, _
                                     7, 0.105, -0.533, -0.565, 8, 0.272, -0.45, 0.0, 9, 0.619, -0.827, 0.0, _
                                     10, 0.846, -0.971, 0.516, 11, 1.109, -0.836, 0.0, 12, 1.109, 0.0, 0.347, _
                                     13, 1.059, 0.062, 0.0, 14, 0.657, 0.062, -0.45, 15, 0.528, 0.209, 0.0, _
                                     16, 0.528, 0.601, -0.593, 17, 0.806, 0.679, 0.0, 18, 1.424, 0.138, -0.194, _
                                     19, 1.48, 0.0, 0.0, 20, 1.48, -1.281, -0.205, 21, 1.395, -1.511, 0.0, _
                                     22, 0.527, -2.592, 0.171, 23, 0.453, -2.803, 0.0}
            Case "DHU_END"
                poly = New Double() {1, -0.32, -0.786, -0.364, 2, -0.492, -0.6, 0.0, 3, -0.492, 0.204, -0.52, _
                                     4, -0.303, 0.285, 0.0, 5, 0.229, -0.096, 0.483, 6, 0.346, -0.044, 0.0, _
                                     7, 0.346, 0.413, 0.396, 8, 0.0, 0.696, 0.0, 9, -0.59, 0.696, 0.467, _
                                     10, -0.866, 0.414, 0.0, 11, -0.866, -0.76, 0.345, 12, -0.492, -1.13, 0.0}
            Case "DHU_START"
                poly = New Double() {1, 0.32, 0.786, -0.364, 2, 0.492, 0.6, 0.0, 3, 0.492, -0.204, -0.52, _
                                     4, 0.303, -0.285, 0.0, 5, -0.229, 0.096, 0.483, 6, -0.346, 0.044, 0.0, _
                                     7, -0.346, -0.413, 0.396, 8, 0.0, -0.696, 0.0, 9, 0.59, -0.696, 0.467, _
                                     10, 0.866, -0.414, 0.0, 11, 0.866, 0.76, 0.345, 12, 0.492, 1.13, 0.0}
            Case Else
                ' An unknown type picks between two generic tables by whether its last three
                ' characters are END.
                If Right(type, 3) = "END" Then
                    poly = New Double() {1, 0.0, 0.226, -0.414, 2, 0.472, 0.699, 0.0, 3, 0.741, 0.699, -0.173, _
                                   4, 0.99, 0.61, -0.225, 5, 1.28, 0.0, 0.0, 6, 1.28, -0.202, -0.687, 7, 1.133, -0.258, 0.0, _
                                   8, 0.644, 0.286, 0.213, 9, 0.556, 0.325, 0.0, 10, 0.492, 0.325, 0.414, _
                                   11, 0.374, 0.207, 0.0, 12, 0.374, -0.596, 0.385, 13, 0.551, -0.792, 0.0, _
                                   14, 1.291, -0.866, -0.664, 15, 1.355, -1.074, 0.0, 16, 0.655, -1.661, 0.0, 17, 0.448, -1.932, 0.0}
                Else
                    poly = New Double() {1, 0.0, 1.189, 0.385, 2, 0.284, 0.876, 0.0, 3, 1.181, 0.786, -0.385, _
                                   4, 1.358, 0.59, 0.0, 5, 1.358, -0.207, -0.414, 6, 1.24, -0.325, 0.0, 7, 1.176, -0.325, -0.213, 8, 1.088, -0.286, 0.0, _
                                   9, 0.599, 0.258, 0.687, 10, 0.453, 0.202, 0.0, 11, 0.453, 0.0, 0.225, 12, 0.743, -0.61, 0.173, _
                                   13, 0.991, -0.699, 0.0, 14, 1.26, -0.699, 0.414, 15, 1.732, -0.226, 0.0, 16, 1.732, 0.679, 0.385, _
                                   17, 1.307, 1.149, 0.0, 18, 0.658, 1.214, 0.0, 19, 0.455, 1.316, 0.0}
                End If

        End Select
        Dim tgtStart As Boolean = True

        ' DHU shapes skip the end stretch below; all other shapes stretch their last step0-1 table
        ' points.
        If Left(type, 3) = "DHU" Then
            tgtStart = False
        End If

        ' offsetX is how far the scaled table's first-to-last x span falls short of the x span
        ' from firstPnt to lastPnt. With firstPnt.x - lastPnt.x = -0.5, table x running from 0 to
        ' 0.4 and scaleX 1, offsetX = -0.5 + 0.4 = -0.1, so the last point moves from 0.4 to 0.5.
        Dim verticesNum As Integer = CInt(poly.Length / 4.0)
        Dim offsetX As Double = (firstPnt.x - lastPnt.x) - ((poly(1) - poly((verticesNum - 1) * 4 + 1)) * scaleX)

        Dim ply As New sPolylineType
        ' firstPnt and lastPnt are added as given and bracket the table points, so the shape joins
        ' the outline they come from.
        ply.addVertex(firstPnt)

        Dim bulgeMult As Double = 1.0
        ' A mirrored scale, where scaleX times scaleY is negative, reverses arc direction, so the
        ' bulges change sign to keep the arcs curving the same way on the mirrored shape.
        If (scaleX * scaleY) < 0 Then bulgeMult = -1.0

        For i As Integer = 0 To verticesNum - 1
            Dim offsetX_loc As Double = 0
            ' With step0 = 2 only the final table point gets the offset; with the default of 3 the
            ' last two do.
            If tgtStart And (verticesNum - i) < step0 Then offsetX_loc = offsetX

            Dim X As Double = poly(i * 4 + 1) * scaleX - offsetX_loc
            Dim y As Double = poly(i * 4 + 2) * scaleY

            Dim vtxi As New sPolylineVertexType(insPnt.x + X, insPnt.y + y, 0)
            vtxi.bulge = poly(i * 4 + 3) * bulgeMult

            ply.addVertex(vtxi)
        Next

        ply.addVertex(lastPnt)

        Return ply
    End Function

    ''' <summary>
    ''' Turns two points on a circle into an arc. Each direction angle from the centre is mapped by
    ''' (720 - angle - 90) Mod 360, so 30 degrees becomes 240; the 720 keeps the operand positive
    ''' for angles below 630. Unless keeporder is set, the smaller angle becomes SA.
    ''' </summary>
    Friend Function arcCenterAndPoints(ByVal center As sVertexType, ByVal radius As Double, ByVal p1 As sVertexType, ByVal p2 As sVertexType, ByVal keeporder As Boolean) As sArcType
        Dim SA, EA As Double
        Dim offset As Integer = -90


        SA = (720 - center.ThemBproper(p1).getAngleDeg + offset) Mod 360
        EA = (720 - center.ThemBproper(p2).getAngleDeg + offset) Mod 360
        If Not keeporder Then
            If EA < SA Then
                Dim f As Double
                f = SA
                SA = EA
                EA = f
            End If
        End If

        ' The arc spans the gap diff. It starts at EA when EA plus diff stays within 360;
        ' otherwise it runs backward from SA. SA=240 and EA=300 give diff 60 and an arc from 300
        ' to 360.
        Dim diff As Double = Math.Abs(SA - EA)
        If EA + diff > 360 Then
            Return New sArcType(center, radius, SA, SA - diff)
        Else
            Return New sArcType(center, radius, EA, EA + diff)
        End If


    End Function


    ''' <summary>
    ''' Gathers the value range of every pressure and stress diagram for stage stageI into one pair,
    ''' so several diagrams can share a scale. Each wallDiagram is merged into Lp through
    ''' setCommonMinMax, and the apparent envelope joins only when it exists for the stage. The
    ''' result is {min, max}, the same shape renderDiagrams imports through minMax.
    ''' </summary>
    Friend Function getPressuresMinMax(ByVal stageI As Integer) As Double()
        ' Left-side diagrams pass True and right-side ones False as the last argument, matching
        ' the pairs in renderDiagrams.
        Dim Lp As New wallDiagram(thisWallRes.EL, thisWallRes.SpLI, thisWallRes.SpLJ, stageI, True)
        Dim Rp As New wallDiagram(thisWallRes.EL, thisWallRes.SpRI, thisWallRes.SpRJ, stageI, False)

        Dim ShL As New wallDiagram(thisWallRes.EL, thisWallRes.SvTL, Nothing, stageI, True)
        Dim ShR As New wallDiagram(thisWallRes.EL, thisWallRes.SvTR, Nothing, stageI, False)

        Dim ShL_ As New wallDiagram(thisWallRes.EL, thisWallRes.SvL, Nothing, stageI, True)
        Dim ShR_ As New wallDiagram(thisWallRes.EL, thisWallRes.SvR, Nothing, stageI, False)

        Dim WLpres As New wallDiagram(thisWallRes.EL, thisWallRes.WIL, thisWallRes.WJL, stageI, True)
        Dim WLpres_ As New wallDiagram(thisWallRes.EL, thisWallRes.QpresI, thisWallRes.QpresJ, stageI, True)

        Dim WLpresW As New wallDiagram(thisWallRes.EL, thisWallRes.EQI, thisWallRes.EQJ, stageI, True)

        Dim Wnet As New wallDiagram(thisWallRes.EL, thisWallRes.Wnet, Nothing, stageI, False)
        Dim Wpres_ As New wallDiagram(thisWallRes.EL, thisWallRes.WpresL, Nothing, stageI, True)
        Dim Wpres_r As New wallDiagram(thisWallRes.EL, thisWallRes.WpresR, Nothing, stageI, False)

        Lp.setCommonMinMax(Rp)
        Lp.setCommonMinMax(ShL)
        Lp.setCommonMinMax(ShR)
        Lp.setCommonMinMax(ShL_)
        Lp.setCommonMinMax(ShR_)
        Lp.setCommonMinMax(WLpres)
        Lp.setCommonMinMax(WLpres_)
        Lp.setCommonMinMax(WLpresW)

        Lp.setCommonMinMax(Wnet)
        Lp.setCommonMinMax(Wpres_)
        Lp.setCommonMinMax(Wpres_r)

        ' Both the envelope array and its PressI for this stage are tested before the envelope
        ' diagram is built.
        If (Not thisWallRes.TotalApparentEnv Is Nothing) Then
            If (Not thisWallRes.TotalApparentEnv(stageI).PressI Is Nothing) Then
                Dim envdiag As New wallDiagram(thisWallRes.EL, thisWallRes.TotalApparentEnv(stageI).PressI, thisWallRes.TotalApparentEnv(stageI).PressJ, stageI, False)
                Lp.setCommonMinMax(envdiag)
            End If
        End If

        Dim mM() As Double = {Lp.minValue, Lp.maxValue}

        Return mM

    End Function

    ''' <summary>
    ''' Builds a dimension-style block: two short lines with arrowheads for a span of the given
    ''' width centred on insMidPnt, optional end ticks, and a text label. With width 0.1 and txtHt
    ''' 0.2, the arrow lines run from ±0.05 out to ±0.3.
    ''' </summary>
    Friend Function renderArrowsOutsideHorizontal(ByVal insMidPnt As sVertexType, ByVal width As Double, ByVal txtHt As Double, ByVal textOverride As String, ByVal layerName As String, ByVal flagTextOnLeft As Boolean, ByVal flagExtLines As Boolean) As sSimpleBlock
        Dim bl As New sSimpleBlock(layerName, "ByLayer")
        Dim bl1 As slineType
        Dim bl2 As slineType

        ' A Nothing text becomes an empty string, so the label always shows the caller's text or
        ' nothing.
        If (textOverride Is Nothing) Then textOverride = ""
        Dim arrowLen As Double = txtHt * 3
        bl1 = New slineType(insMidPnt.x - width / 2.0, insMidPnt.y, insMidPnt.x - arrowLen / 2.0, insMidPnt.y, layerName, "ByLayer")
        bl2 = New slineType(insMidPnt.x + width / 2.0, insMidPnt.y, insMidPnt.x + arrowLen / 2.0, insMidPnt.y, layerName, "ByLayer")
        bl.addEntity(bl1, False)
        bl.addEntity(bl2, False)

        bl.addEntity(bl1.getArrowHead(txtHt, 30, True), False)
        bl.addEntity(bl2.getArrowHead(txtHt, 30, True), False)

        ' The end ticks are one text height tall and centred on the ends of the span.
        If (flagExtLines) Then
            Dim bl3 As New slineType(insMidPnt.x - width / 2.0, insMidPnt.y - txtHt / 2, insMidPnt.x - width / 2.0, insMidPnt.y + txtHt / 2, layerName, "ByLayer")
            Dim bl4 As New slineType(insMidPnt.x + width / 2.0, insMidPnt.y - txtHt / 2, insMidPnt.x + width / 2.0, insMidPnt.y + txtHt / 2, layerName, "ByLayer")
            bl.addEntity(bl3, False)
            bl.addEntity(bl4, False)
        End If

        Dim SheetText As String
        If (textOverride Is Nothing) Then
            SheetText = String.Format("{0:0.00} ", width)
        Else
            SheetText = textOverride
        End If

        ' Text on the left is right-aligned at the end point of the left line, half the arrow
        ' length left of centre. Otherwise it starts at the end point of the right line. Either
        ' way it is lowered by half a text height.
        If (flagTextOnLeft) Then
            Dim labelD As New sTextType(SheetText, bl1.vertex(1).x, bl1.vertex(1).y - txtHt / 2, txtHt, 0, layerName, "ByLayer")
            labelD.alignment = sTextType.sAlignmentType.center_right
            bl.addEntity(labelD, False)
        Else
            Dim labelD As New sTextType(SheetText, bl2.vertex(1).x, bl2.vertex(1).y - txtHt / 2, txtHt, 0, layerName, "ByLayer")
            bl.addEntity(labelD, False)
        End If

        Return bl

    End Function

    ''' <summary>
    ''' Builds hatched soil bands along the ground and down the wall faces in elevation, and returns
    ''' them as a block. Each face is hatched only near the ground and near the toe, 15 percent of
    ''' the instance length each, with a gap between when the face is long enough.
    ''' </summary>
    Friend Function renderDecorations(ByVal txtHt As Double, ByVal layerName As String) As sSimpleBlock


        Dim bl As New sSimpleBlock(layerName, "ByLayer")

        Dim ThisWallWidth As Double
        Dim ThisWallLength As Double

        Dim INSpnt As sVertexType
        ' Width, length and position come from the wall and the instance only, never from the
        ' element.
        ThisWallWidth = thisWall.W
        ThisWallLength = thisWallInstance.L

        INSpnt = New sVertexType(thisWallInstance.X, thisWallInstance.Top, 0)

        If (flagUseSurfaceElevations And thisWall.LagType <> -1) Then
        End If

        ' Example: L=10, Top 0 and ground at -2 and -4 give an offset of 1.5, sbl -3.5, sel -5.5
        ' and eb -8.5. The left face is hatched from -2 to -3.5 and from -8.5 to -10, the right
        ' face from -4 to -5.5 and from -8.5 to -10.
        Dim offsetFromBoundary As Double = thisWallInstance.L * 0.15
        Dim sbl As Double = surfaceElevationLeft - offsetFromBoundary
        Dim sel As Double = surfaceElevationRight - offsetFromBoundary
        Dim eb As Double = thisWallInstance.Top - thisWallInstance.L + offsetFromBoundary

        Dim A0 As New sVertexType(INSpnt.x, surfaceElevationLeft, 0)
        Dim B0 As New sVertexType(INSpnt.x, sbl, 0)
        Dim C0 As New sVertexType(INSpnt.x, eb, 0)
        Dim D0 As New sVertexType(INSpnt.x, INSpnt.y - ThisWallLength, 0)

        Dim ptLeft As sVertexType
        ' Each side starts from the neighbour surface point when it lies within the offset of the
        ' wall. Otherwise it starts where the line from the wall's ground point toward that
        ' neighbour crosses a vertical line at the offset.
        If surfacePointNextLeft.x > INSpnt.x - offsetFromBoundary Then
            ptLeft = surfacePointNextLeft.clone
        Else
            Dim ll1 As New slineType(INSpnt.x - offsetFromBoundary, 10, INSpnt.x - offsetFromBoundary, -10, "0", "ByLayer")
            Dim ll2 As New slineType(INSpnt.x, surfaceElevationLeft, surfacePointNextLeft.x, surfacePointNextLeft.y, "0", "ByLayer")
            ptLeft = ll2.calcIntersectionWithLine(ll1)
        End If

        Dim A00 As New sVertexType(INSpnt.x + ThisWallWidth, surfaceElevationRight, 0)
        Dim B00 As New sVertexType(INSpnt.x + ThisWallWidth, sel, 0)
        Dim C00 As New sVertexType(INSpnt.x + ThisWallWidth, eb, 0)
        Dim D00 As New sVertexType(INSpnt.x + ThisWallWidth, INSpnt.y - ThisWallLength, 0)

        Dim ptRight As sVertexType
        If surfacePointNextRight.x < INSpnt.x + ThisWallWidth + offsetFromBoundary Then
            ptRight = surfacePointNextRight.clone
        Else
            Dim ll1 As New slineType(INSpnt.x + ThisWallWidth + offsetFromBoundary, 10, INSpnt.x + ThisWallWidth + offsetFromBoundary, -10, "0", "ByLayer")
            Dim ll2 As New slineType(INSpnt.x + ThisWallWidth, surfaceElevationRight, surfacePointNextRight.x, surfacePointNextRight.y, "0", "ByLayer")
            ptRight = ll2.calcIntersectionWithLine(ll1)
        End If

        ' The path runs from the left ground point down the left face, across the toe and up the
        ' right face. A face whose upper hatch end is still above eb is split into two polylines
        ' there.
        Dim lst As New List(Of sPolylineType)
        Dim ply As New sPolylineType

        ply.addVertex(ptLeft)
        ply.addVertex(A0)
        ' The split leaves an unhatched gap between B0 and C0 on the left face, and between C00
        ' and B00 on the right face.
        If sbl > eb Then
            ply.addVertex(B0)
            lst.Add(ply)
            ply = New sPolylineType
            ply.addVertex(C0)
        End If
        ply.addVertex(D0)
        ply.addVertex(D00)
        If sel > eb Then
            ply.addVertex(C00)
            lst.Add(ply)
            ply = New sPolylineType
            ply.addVertex(B00)
        End If
        ply.addVertex(A00)
        ply.addVertex(ptRight)
        lst.Add(ply)

        ' Each polyline is offset by 1.9 text heights, reversed and joined to the original to
        ' close a band. The band is then hatched twice through renderLineHatch, with 35 and then
        ' 87.
        For Each pp As sPolylineType In lst
            Dim ppOff As sPolylineType = pp.calcOffset(1.9 * txtHt)
            ppOff.reverse()
            ppOff.addVertexArray(pp.vertex)
            ppOff.closed = True
            bl.importFromSimpleBlock(ppOff.renderLineHatch(txtHt, 35, "HATCHES"), False)
            bl.importFromSimpleBlock(ppOff.renderLineHatch(txtHt, 87, "HATCHES"), False)
        Next

        Return bl


    End Function

    ''' <summary>
    ''' Renders the result diagram chosen by diagramType for stage stageI and returns its blocks, or
    ''' Nothing when there are no elevations. Titles carry the matching units from ProjectInfo, and
    ''' minMax, when given, is imported as the main diagram's scale.
    ''' </summary>
    Friend Function renderDiagrams(ByVal diagramType As Integer, ByRef parentDS As encapDesignSection, ByRef insPnt As sVertexType, ByVal availableWidth As Double, ByVal stageI As Integer, ByVal txtHt As Double, ByRef minMax() As Double, ByVal flagRenderAxis As Boolean, ByVal titleOverride As String) As List(Of sSimpleBlock)
        Dim ret As New List(Of sSimpleBlock)

        Dim flagImportMinMax As Boolean = False
        ' minMax is optional; Nothing leaves each diagram with its own range.
        If Not minMax Is Nothing Then flagImportMinMax = True

        If thisWallRes.EL Is Nothing Then Return Nothing

        ' The title base comes from the draw-result settings for this diagram type unless
        ' titleOverride is given, and ShowArrows comes from the same settings.
        Dim strBaseS As String = parentDS.arrayRefs.rDrawResultSettings(diagramType).ShortTitle
        If (Not titleOverride Is Nothing) Then strBaseS = titleOverride
        ' These titles add stress, moment per length, length per length, force per length and
        ' displacement units; each case uses the one that fits its values.
        Dim strTitleS As String = strBaseS & " (" & parentDS.thisSection.ProjectInfo.UnitS & ")"
        Dim strTitleM As String = strBaseS & " (" & parentDS.thisSection.ProjectInfo.UnitM & "/" & parentDS.thisSection.ProjectInfo.UnitL & ")"
        Dim strTitleL As String = strBaseS & " (" & parentDS.thisSection.ProjectInfo.UnitL & "/" & parentDS.thisSection.ProjectInfo.UnitL & ")"
        Dim strTitleF As String = strBaseS & " (" & parentDS.thisSection.ProjectInfo.UnitF & "/" & parentDS.thisSection.ProjectInfo.UnitL & ")"
        Dim strTitleD As String = strBaseS & " (" & parentDS.thisSection.ProjectInfo.UnitD & ")"

        Dim flagArrows As Boolean = parentDS.arrayRefs.rDrawResultSettings(diagramType).ShowArrows

        Select Case diagramType
            Case BlockResults.wAdd0
                Dim DiagTitle1 As String
                Dim DiagTitle2 As String

                ' The left and right diagrams share one scale: the left one imports minMax, then
                ' setCommonMinMax merges in the right one. The right diagram is drawn at the same
                ' point with no axis and the "{Not Rendered}" title, so only the left title and
                ' axis show.
                Dim wdiagrPressLeft As New wallDiagram(thisWallRes.EL, thisWallRes.SpLI, thisWallRes.SpLJ, stageI, True)
                Dim wdiagrPressRight As New wallDiagram(thisWallRes.EL, thisWallRes.SpRI, thisWallRes.SpRJ, stageI, False)

                If flagImportMinMax Then wdiagrPressLeft.importMinMax(minMax(0), minMax(1))
                wdiagrPressLeft.setCommonMinMax(wdiagrPressRight)

                DiagTitle1 = strTitleS
                For Each blk1 As sSimpleBlock In wdiagrPressLeft.renderDiagram(insPnt, availableWidth, stageI, txtHt, "SOIL_PRESSURE", flagRenderAxis, DiagTitle1, flagArrows, True, False, False)
                    ret.Add(blk1)
                Next

                DiagTitle2 = "{Not Rendered}"
                For Each blk2 As sSimpleBlock In wdiagrPressRight.renderDiagram(insPnt, availableWidth, stageI, txtHt, "SOIL_PRESSURE", False, DiagTitle2, flagArrows, True, False, False)
                    ret.Add(blk2)
                Next

            Case BlockResults.wStressVertical
                Dim DiagTitle1 As String
                Dim DiagTitle2 As String

                Dim wShoriz1 As New wallDiagram(thisWallRes.EL, thisWallRes.SvTL, Nothing, stageI, True)
                Dim wShoriz2 As New wallDiagram(thisWallRes.EL, thisWallRes.SvTR, Nothing, stageI, False)

                If flagImportMinMax Then wShoriz1.importMinMax(minMax(0), minMax(1))
                wShoriz1.setCommonMinMax(wShoriz2)

                DiagTitle1 = strTitleS
                For Each blk2 As sSimpleBlock In wShoriz1.renderDiagram(insPnt, availableWidth, stageI, txtHt, "STRESS_VERTICAL", flagRenderAxis, DiagTitle1, flagArrows, True, False, False)
                    ret.Add(blk2)
                Next

                DiagTitle2 = "{Not Rendered}"
                For Each blk2 As sSimpleBlock In wShoriz2.renderDiagram(insPnt, availableWidth, stageI, txtHt, "STRESS_VERTICAL", False, DiagTitle2, flagArrows, True, False, False)
                    ret.Add(blk2)
                Next

            Case BlockResults.wStressHorizEff
                Dim DiagTitle1 As String
                Dim DiagTitle2 As String

                Dim wShoriz1 As New wallDiagram(thisWallRes.EL, thisWallRes.SvL, Nothing, stageI, True)
                Dim wShoriz2 As New wallDiagram(thisWallRes.EL, thisWallRes.SvR, Nothing, stageI, False)

                If flagImportMinMax Then wShoriz1.importMinMax(minMax(0), minMax(1))
                wShoriz1.setCommonMinMax(wShoriz2)

                DiagTitle1 = strTitleS
                For Each blk2 As sSimpleBlock In wShoriz1.renderDiagram(insPnt, availableWidth, stageI, txtHt, "STRESS_VERT_EFFECTIVE", flagRenderAxis, DiagTitle1, flagArrows, True, False, False)
                    ret.Add(blk2)
                Next

                DiagTitle2 = "{Not Rendered}"
                For Each blk2 As sSimpleBlock In wShoriz2.renderDiagram(insPnt, availableWidth, stageI, txtHt, "STRESS_VERT_EFFECTIVE", False, DiagTitle2, flagArrows, True, False, False)
                    ret.Add(blk2)
                Next

            Case BlockResults.wNetPress
                ' Single-sided diagrams only import minMax; no partner diagram joins their scale.
                Dim wunetPressLeft As New wallDiagram(thisWallRes.EL, thisWallRes.WIL, thisWallRes.WJL, stageI, True)
                If flagImportMinMax Then wunetPressLeft.importMinMax(minMax(0), minMax(1))

                For Each blk3 As sSimpleBlock In wunetPressLeft.renderDiagram(insPnt, availableWidth, stageI, txtHt, "PRESS_NET", flagRenderAxis, strTitleS, flagArrows, True, False, False)
                    ret.Add(blk3)
                Next

            Case BlockResults.wWaterNet
                Dim unetw As New wallDiagram(thisWallRes.EL, thisWallRes.Wnet, Nothing, stageI, False)
                If flagImportMinMax Then unetw.importMinMax(minMax(0), minMax(1))

                For Each blk3 As sSimpleBlock In unetw.renderDiagram(insPnt, availableWidth, stageI, txtHt, "WATER_NET", flagRenderAxis, strTitleS, flagArrows, True, False, False)
                    ret.Add(blk3)
                Next

            Case BlockResults.wWaterPress
                Dim WLpres1 As New wallDiagram(thisWallRes.EL, thisWallRes.WpresL, Nothing, stageI, True)
                Dim WLpres2 As New wallDiagram(thisWallRes.EL, thisWallRes.WpresR, Nothing, stageI, False)

                If flagImportMinMax Then WLpres1.importMinMax(minMax(0), minMax(1))

                WLpres1.setCommonMinMax(WLpres2)

                For Each blk3 As sSimpleBlock In WLpres1.renderDiagram(insPnt, availableWidth, stageI, txtHt, "WATER_PRESS", flagRenderAxis, strTitleS, flagArrows, True, False, False)
                    ret.Add(blk3)
                Next

                For Each blk3 As sSimpleBlock In WLpres2.renderDiagram(insPnt, availableWidth, stageI, txtHt, "WATER_PRESS", False, "{Not Rendered}", flagArrows, True, False, False)
                    ret.Add(blk3)
                Next

            Case BlockResults.wSeism
                Dim WLpres1 As New wallDiagram(thisWallRes.EL, thisWallRes.EQI, thisWallRes.EQJ, stageI, True)
                If flagImportMinMax Then WLpres1.importMinMax(minMax(0), minMax(1))

                For Each blk3 As sSimpleBlock In WLpres1.renderDiagram(insPnt, availableWidth, stageI, txtHt, "SEISMIC", flagRenderAxis, strTitleS, flagArrows, True, False, False)
                    ret.Add(blk3)
                Next

            Case BlockResults.wNergSurch
                Dim WLpres1 As New wallDiagram(thisWallRes.EL, thisWallRes.QpresI, thisWallRes.QpresJ, stageI, True)
                If flagImportMinMax Then WLpres1.importMinMax(minMax(0), minMax(1))

                For Each blk3 As sSimpleBlock In WLpres1.renderDiagram(insPnt, availableWidth, stageI, txtHt, "SURCHARGE", flagRenderAxis, strTitleS, flagArrows, True, False, False)
                    ret.Add(blk3)
                Next
            Case BlockResults.wMoment
                ' Moment, shear and axial results are divided by the wall spacing S to show values
                ' per unit length. A moment of 50 with S=2.5 draws as 20, matching the M/L title.
                ' These cases ignore minMax.
                Dim Mom As New wallDiagram(thisWallRes.EL, thisWallRes.M, Nothing, stageI, True)
                Mom.scaleValues(1 / thisWall.S)

                For Each blk8 As sSimpleBlock In Mom.renderDiagram(insPnt, availableWidth, stageI, txtHt, "MOMENT", flagRenderAxis, strTitleM, flagArrows, True, False, True)
                    ret.Add(blk8)
                Next
            Case BlockResults.wVertForces
                Dim Vertf As New wallDiagram(thisWallRes.EL, thisWallRes.VI, thisWallRes.VJ, stageI, False)
                Vertf.scaleValues(1 / thisWall.S)

                For Each blk9 As sSimpleBlock In Vertf.renderDiagram(insPnt, availableWidth, stageI, txtHt, "SHEAR", flagRenderAxis, strTitleF, flagArrows, True, False, False)
                    ret.Add(blk9)
                Next
            Case BlockResults.wAxialF
                Dim axf0 As New wallDiagram(thisWallRes.EL, thisWallRes.P, Nothing, stageI, False)
                axf0.scaleValues(1 / thisWall.S)

                For Each blk9 As sSimpleBlock In axf0.renderDiagram(insPnt, availableWidth, stageI, txtHt, "AXIAL", flagRenderAxis, strTitleF, flagArrows, True, False, False)
                    ret.Add(blk9)
                Next

            Case BlockResults.wDeflec
                ' Deflection is divided by the results' own S, not by the wall's S.
                Dim deflect As New wallDiagram(thisWallRes.EL, thisWallRes.dx, Nothing, stageI, False)
                deflect.scaleValues(1 / thisWallRes.S)

                For Each blk10 As sSimpleBlock In deflect.renderDiagram(insPnt, availableWidth, stageI, txtHt, "DEFLECTION", flagRenderAxis, strTitleD, flagArrows, True, False, False)
                    ret.Add(blk10)
                Next

            Case BlockResults.wHydrHead
                ' Hydraulic heads pair left and right on a common scale but ignore minMax.
                Dim hydrohead1 As New wallDiagram(thisWallRes.EL, thisWallRes.iHydL, Nothing, stageI, True)
                Dim hydrohead2 As New wallDiagram(thisWallRes.EL, thisWallRes.iHydR, Nothing, stageI, False)

                hydrohead1.setCommonMinMax(hydrohead2)

                For Each blk11 As sSimpleBlock In hydrohead1.renderDiagram(insPnt, availableWidth, stageI, txtHt, "WATER_GRADIENT", flagRenderAxis, strTitleL, flagArrows, True, False, False)
                    ret.Add(blk11)
                Next

                For Each blk_11 As sSimpleBlock In hydrohead2.renderDiagram(insPnt, availableWidth, stageI, txtHt, "WATER_GRADIENT", False, "{Not Rendered}", flagArrows, True, False, False)
                    ret.Add(blk_11)
                Next

            Case BlockResults.wEnvelApp
                ' The envelope diagram is drawn only when the stage has envelope pressures.
                If (Not (thisWallRes.TotalApparentEnv(stageI).PressI Is Nothing)) Then
                    Dim envdiag As New wallDiagram(thisWallRes.EL, thisWallRes.TotalApparentEnv(stageI).PressI, thisWallRes.TotalApparentEnv(stageI).PressJ, stageI, True)
                    If flagImportMinMax Then envdiag.importMinMax(minMax(0), minMax(1))

                    For Each blk3 As sSimpleBlock In envdiag.renderDiagram(insPnt, availableWidth, stageI, txtHt, "APPARENT_ENVELOPE", flagRenderAxis, strTitleS, flagArrows, True, False, False)
                        ret.Add(blk3)
                    Next
                End If

        End Select


        Return ret

    End Function

End Class
End Namespace
