' Draws one design section into CAD entity collections for a given stage index: ground surfaces,
' water levels, soil hatch, boring column, walls and wall elements, tunnels, supports, dimensions
' and elevation markers. The constructor stores the wrapped DesignSection and the shared global
' arrays (wall sections, borings, soils), and every render method reads them together with the
' project's settings flags. The entry points render, renderProfile and renderPressuresView each
' call renderSurface first and hand its polylines to the wall, water and elevation steps, so that
' list decides which sides of the section are measured. renderDimensions and renderElevations run
' last because they place labels relative to the walls, supports and surfaces already drawn.
' render passes -1 as the cut-off distance, while the profile and pressure views pass the
' settings' cut-off distance, which trims supports and moves labels.
Namespace CalnotoCad
Friend Class encapDesignSection
    ''' <summary>
    ''' Shared global arrays read by the render methods: wall sections by property index, borings,
    ''' soils (colour and name) and the drawing state that holds the parent directory.
    ''' </summary>
    Friend arrayRefs As globalArrayReferenceClass

    ''' <summary>
    ''' The wrapped section; stages, staging walls, supports, wall elements, tunnels, water levels
    ''' and project extents are all read from it.
    ''' </summary>
    Friend thisSection As MOD_DesignSectionClass.DesignSection
    ''' <summary>
    ''' Stored by setCurrentStageIndex; the render methods in this class take the stage index as a
    ''' parameter instead of reading this field.
    ''' </summary>
    Friend currentStageIndex As Integer
    ''' <summary>
    ''' One encapSupport per entry of the section's Supports, in the same order; renderSupports
    ''' builds block names from this position.
    ''' </summary>
    Friend supportsList As New List(Of encapSupport)
    ''' <summary>
    ''' Lowest elevation drawn by the ground hatch, the boring column and the elevation axis; the
    ''' constructor replaces this default with ProjectInfo.Bottom.
    ''' </summary>
    Dim baseY As Double = -80
    Dim baseRadius As Double = 0.3
    ''' <summary>
    ''' Layer names for every entity this class emits; supports switch between the active,
    ''' just-activated and inactive layers depending on the stage.
    ''' </summary>
    Friend layerName_Walls As String = "WALL"
    Friend layerName_Surfaces As String = "SURFACES"
    Friend layerName_Surface_circles As String = "SURFACE_CIRCLES"
    Friend layerName_Ground As String = "SOIL"
    Friend layerName_SupportActive As String = "SUPPORT_ACTIVE"
    Friend layerName_JustActive As String = "SUPPORT_ACTIVATED"
    Friend layerName_SupportInactive As String = "SUPPORT_INACTIVE"
    Friend layerName_Dimensions As String = "DIMENSIONS"
    Friend layerName_Reactions As String = "SUPPORT_REACTIONS"
    Friend layerName_Water As String = "WATER"
    '-----adding to support Water Marker styles
    Friend Const ELEVMARKERSTYLE_WATER_TEXTRIGHT = 0
    ''' <summary>
    ''' Style codes read by renderElevationMarker: 0 and 1 draw a filled triangle with three water
    ''' strokes below it, 2 and 3 a plain triangle, 4 and 5 only a short vertical tick. Even codes
    ''' place the value to the right of the apex; odd codes place it to the left, right-aligned.
    ''' </summary>
    Friend Const ELEVMARKERSTYLE_WATER_TEXTLEFT = 1
    Friend Const ELEVMARKERSTYLE_SIMPLE_TEXTRIGHT = 2
    Friend Const ELEVMARKERSTYLE_SIMPLE_TEXTLEFT = 3
    Friend Const ELEVMARKERSTYLE_NOTRIANGLE_TEXTRIGHT = 4
    Friend Const ELEVMARKERSTYLE_NOTRIANGLE_TEXTLEFT = 5

    ''' <summary>
    ''' Keeps references to the section and the shared arrays and wraps the supports when the
    ''' section has any. baseY is then taken from the project's bottom, so every lower edge drawn
    ''' here ends at that elevation.
    ''' </summary>
    Public Sub New(ByRef ds As MOD_DesignSectionClass.DesignSection, ByRef paramArrays As globalArrayReferenceClass)
        thisSection = ds
        arrayRefs = paramArrays

        If thisSection.Supports IsNot Nothing Then initSupportsList(ds.Supports)
        baseY = ds.ProjectInfo.Bottom

    End Sub

    ''' <summary>
    ''' Appends one encapSupport per Support, keeping the input order; calling it again would add
    ''' each support a second time, and an empty list leaves supportsList unchanged.
    ''' </summary>
    Friend Sub initSupportsList(ByRef supportArray As List(Of MOD_Supports.Support))
        Dim index As Integer = 0
        If supportArray.Count = 0 Then Exit Sub
        Dim subsupp As MOD_Supports.Support
        For Each subsupp In supportArray
            Me.supportsList.Add(New encapSupport(subsupp))
            index += 1
        Next
    End Sub

    ''' <summary>
    ''' Maps a support angle to -90 minus that angle, e.g. 30 gives -120 and -90 gives 0.
    ''' </summary>
    Friend Function convertAngle(ang As Double) As Double
        Return (-90 - ang)
    End Function

    Friend Function getParentDirectory() As String
        Return arrayRefs.rDrState.ParentDir
    End Function

    ''' <summary>
    ''' Draws the full section for stage indx in a fixed order: surfaces, water, optional soil
    ''' hatch, elevation axes and boring, then both walls, wall elements, tunnels and supports, and
    ''' finally dimensions and elevation markers that are placed relative to those entities.
    ''' </summary>
    Friend Sub render(prj As classProject, ByVal indx As Integer, ByRef P3 As MOD_3D_Project.Project3D_Deep)
        ' renderSurface also adds the polylines to prj.entities; the returned list is what the
        ' later steps measure from.
        Dim surfaceList As List(Of sPolylineType) = renderSurface(prj, indx)
        Dim textSize As Double = prj.settings.baseTxtHt
        ' renderWaterLevels reads surfaceList(0) and surfaceList(1), so at least two surface
        ' polylines are needed at this point.
        renderWaterLevels(prj.entities, surfaceList, indx, textSize)
        ' LElev is the first point of the first surface polyline and RElev the last point of the
        ' last one, i.e. the outer ends of the drawn ground.
        Dim LElev As sVertexType = surfaceList(0).vertex(0)
        Dim RElev As sVertexType = surfaceList(surfaceList.Count - 1).vertex(surfaceList(surfaceList.Count - 1).vertex.Count - 1)
        If prj.settings.flagRenderSoil Then renderGround(prj.entities, indx)
        If prj.settings.settingsShowElevationAxes Then
            ' Axes sit 10 text heights beyond the outer surface ends; style 0 puts the labels left
            ' of the left axis and style 1 puts them right of the right axis.
            renderElevationAxis(prj.entities, New sVertexType(LElev.x - 10 * textSize, 0, 0), textSize, layerName_Dimensions, 0)
            renderElevationAxis(prj.entities, New sVertexType(RElev.x + 10 * textSize, 0, 0), textSize, layerName_Dimensions, 1)
        End If
        If prj.settings.settingRenderBoring Then renderBoring(prj.entities, LElev, textSize, indx)
        Dim currentOffsetX As Double = textSize * 1.6


        ' 2 draws both walls; False turns off pressure diagrams, so the diagram width that
        ' renderWalls returns is not needed here.
        renderWalls(prj, indx, surfaceList, 2, False, P3) 'render Walls

        renderWallElements(prj, indx) 'render wall elements
        renderTunnels(prj, indx)

        ' X plus W is the right face of the left wall, and the right wall's X is its left face.
        ' Without a right wall, ProfRightWallLeftX stays 0.
        Dim ProfLeftWallRightX As Double = thisSection.Staging(0).MyWall.X + thisSection.Staging(0).MyWall.W()
        Dim ProfRightWallLeftX As Double
        If thisSection.UseRightWall Then ProfRightWallLeftX = thisSection.Staging(1).MyWall.X
        ' A cut-off distance of -1 makes supports render at full length and keeps their labels at
        ' the support geometry.
        renderSupports(prj, indx, -1, ProfLeftWallRightX, ProfRightWallLeftX, P3)
        If prj.settings.flagRenderDimensions Then renderDimensions(prj, prj.entities, indx, -1, P3)
        renderElevations(prj, prj.entities, indx, -1, surfaceList)
    End Sub

    ''' <summary>
    ''' Adds elevation markers for active props and wall-fixed supports, the ground levels on each
    ''' side of each wall, the wall tops and toes, and the tops and bottoms of active wall elements.
    ''' cutOffDist shifts markers outwards in the trimmed profile views; render passes -1.
    ''' </summary>
    Friend Sub renderElevations(prj As classProject, blck As classEntitiesCollection, ByVal indx As Integer, cutOffDist As Double, ByRef surfList As List(Of sPolylineType))
        Dim textsize As Double = prj.settings.baseTxtHt
        Dim elevMarkXoffset As Double = textsize * 0.6
        Dim markOffsetX As Double = textsize * 8
        '-----------------first
        Dim Lsurf As sVertexType
        Dim surfElevSep As sVertexType
        Dim Rsurf As sVertexType
        Dim renderLelev, renderRelev As Boolean
        Dim Lsurf2, Rsurf2 As sVertexType
        'add all supports to the blck
        If prj.settings.settingDimsShowSupportElevations Then
            Dim eachSupport As encapSupport
            ' Only active supports of type prop or fixedWall get a marker, and only when the
            ' settings ask for support elevations.
            For Each eachSupport In supportsList
                If eachSupport.isActive(indx) Then
                    If eachSupport.thisSupport.Type = MOD_Supports.SupportType.prop Or eachSupport.thisSupport.Type = MOD_Supports.SupportType.fixedWall Then

                        Dim markTextAlign As Integer
                        ' With both walls shown, the marker sits at mid-length of the strut (Lfree
                        ' / 2). Wall-fixed supports use a triangle marker; props use only a tick.
                        If prj.settings.flagProfileRenderLeftWall And prj.settings.flagProfileRenderRightWall Then
                            markOffsetX = eachSupport.thisSupport.Lfree / 2
                            If eachSupport.thisSupport.Type = MOD_Supports.SupportType.fixedWall Then
                                markTextAlign = ELEVMARKERSTYLE_SIMPLE_TEXTRIGHT
                            Else
                                markTextAlign = ELEVMARKERSTYLE_NOTRIANGLE_TEXTRIGHT
                            End If
                        ElseIf prj.settings.flagProfileRenderLeftWall Then
                            ' With only the left wall shown, a horizontal support at plus or minus
                            ' 180 degrees is labelled to the right, past the cut-off; any other
                            ' angle is labelled to the left of the support, text right-aligned.
                            If Math.Abs(eachSupport.thisSupport.Angle) = 180 Then
                                markOffsetX = cutOffDist + textsize * 4
                                markTextAlign = ELEVMARKERSTYLE_SIMPLE_TEXTRIGHT
                            Else
                                markOffsetX = -cutOffDist - textsize * 6.5
                                markTextAlign = ELEVMARKERSTYLE_SIMPLE_TEXTLEFT
                            End If
                        Else
                            ' Only the right wall shown: the marker sits 2.5 text heights left of
                            ' the shifted insert point.
                            markOffsetX = -textsize * 2.5
                            markTextAlign = ELEVMARKERSTYLE_SIMPLE_TEXTLEFT
                        End If


                        Dim supportInsertPnt As New sVertexType(eachSupport.thisSupport.X, eachSupport.thisSupport.Z)
                        ' Without the left wall the strut is seen from its far end, so the point
                        ' moves along by Lfree less the cut-off to land near the right wall.
                        If prj.settings.flagProfileRenderLeftWall = False Then supportInsertPnt.x += eachSupport.thisSupport.Lfree - cutOffDist
                        ' Half the support height; a fixedWall marker is raised by it to sit on
                        ' the member's upper edge, while props are marked at their axis.
                        Dim supportHweb As Double = eachSupport.getSupportHeight(Me) / 2
                        Dim markInsertPnt As sVertexType
                        If eachSupport.thisSupport.Type = MOD_Supports.SupportType.fixedWall Then
                            markInsertPnt = New sVertexType(supportInsertPnt.x + markOffsetX, supportInsertPnt.y + supportHweb)
                        Else
                            markInsertPnt = New sVertexType(supportInsertPnt.x + markOffsetX, supportInsertPnt.y)
                        End If
                        renderElevationMarker(blck, markInsertPnt, elevMarkXoffset, markTextAlign, layerName_Dimensions)
                    End If
                End If
            Next
        End If
        '--------------------------------

        Lsurf = surfList(0).getLastVertex.clone
        ' surfElevSep is the first point of the second surface and Lsurf is the last point of the
        ' first one: the two ground levels meeting at the left wall. Each is moved 4 text heights
        ' outwards. Rsurf keeps surfElevSep's position before any cut-off shift.
        surfElevSep = surfList(1).vertex(0).clone
        Lsurf.x += -textsize * 4
        surfElevSep.x += textsize * 4
        Rsurf = New sVertexType(surfElevSep.x, surfElevSep.y)

        ' Only one wall is drawn when getWallsToDraw returns 0 or 1. For 0 the right-hand marker
        ' moves past the cut-off. For 1 the left marker moves left by the cut-off less 1.5 text
        ' heights.
        If prj.getWallsToDraw() = 0 Then
            surfElevSep.x += cutOffDist
        ElseIf prj.getWallsToDraw() = 1 Then
            Lsurf.x -= cutOffDist - textsize * 1.5
        End If
        renderLelev = True
        renderRelev = True
        ' When both ground levels are equal, a single marker is enough: the right one is dropped
        ' if the left wall is shown, otherwise the left one.
        If Lsurf.y = surfElevSep.y Then
            If prj.settings.flagProfileRenderLeftWall Then renderRelev = False Else renderLelev = False

        End If

        If renderLelev Then renderElevationMarker(blck, Lsurf, elevMarkXoffset, ELEVMARKERSTYLE_SIMPLE_TEXTLEFT, layerName_Surfaces)
        If renderRelev Then renderElevationMarker(blck, surfElevSep, elevMarkXoffset, ELEVMARKERSTYLE_SIMPLE_TEXTRIGHT, layerName_Surfaces)
        ' Three polylines mean the right wall's outer surface is present, so its pair of levels is
        ' marked too; the inner one is skipped when both levels match.
        If surfList.Count = 3 Then
            Lsurf2 = surfList(1).getLastVertex.clone
            Rsurf2 = surfList(2).vertex(0).clone
            Lsurf2.x += -textsize * 4
            Rsurf2.x += textsize * 4
            If Not Lsurf2.y = Rsurf2.y Then renderElevationMarker(blck, Lsurf2, elevMarkXoffset, ELEVMARKERSTYLE_SIMPLE_TEXTLEFT, layerName_Surfaces)
            renderElevationMarker(blck, Rsurf2, elevMarkXoffset, ELEVMARKERSTYLE_SIMPLE_TEXTRIGHT, layerName_Surfaces)

        Else
            ' Without a third surface, Lsurf2 and Rsurf2 fall back to the left pair so the
            ' right-wall top comparison below still has values.
            Lsurf2 = Lsurf.clone
            Rsurf2 = Rsurf.clone
        End If

        ' Wall markers sit at the wall's right face plus 4 text heights on the left wall, or at
        ' its left face minus 3.5 text heights on the right wall, at Top and at Top minus L (the
        ' toe).
        If prj.settings.settingDimsShowWallElevations Then
            '-----first wall
            If prj.settings.flagProfileRenderLeftWall Then
                Dim LwallBottomOfWall, RwallBottomOFWall As sVertexType
                Dim wallinstance As MOD_WallTemplate.WallInstance
                wallinstance = thisSection.Staging(0).MyWall
                Dim wallElevMarkerOffsetX As Double = textsize * 4
                LwallBottomOfWall = New sVertexType(wallinstance.X + wallinstance.W + wallElevMarkerOffsetX, wallinstance.Top)
                RwallBottomOFWall = New sVertexType(wallinstance.X + wallinstance.W + wallElevMarkerOffsetX, wallinstance.Top - wallinstance.L)
                ' The top marker is skipped when the wall top equals one of the adjacent ground
                ' levels, which already carry a marker at that elevation.
                If Not (wallinstance.Top = surfElevSep.y Or wallinstance.Top = Lsurf.y) Then renderElevationMarker(blck, LwallBottomOfWall, elevMarkXoffset, ELEVMARKERSTYLE_SIMPLE_TEXTRIGHT, layerName_Dimensions)
                renderElevationMarker(blck, RwallBottomOFWall, elevMarkXoffset, ELEVMARKERSTYLE_SIMPLE_TEXTRIGHT, layerName_Dimensions)
            End If
            'second wall
            If thisSection.UseRightWall And prj.settings.flagProfileRenderRightWall Then
                Dim LwallBottomOfWall, RwallBottomOFWall As sVertexType
                Dim wallinstance As MOD_WallTemplate.WallInstance
                wallinstance = thisSection.Staging(1).MyWall
                Dim wallElevMarkerOffsetX As Double = -textsize * 3.5
                LwallBottomOfWall = New sVertexType(wallinstance.X + wallElevMarkerOffsetX, wallinstance.Top)
                RwallBottomOFWall = New sVertexType(wallinstance.X + wallElevMarkerOffsetX, wallinstance.Top - wallinstance.L)
                If Not (wallinstance.Top = Lsurf2.y Or wallinstance.Top = Rsurf2.y) Then renderElevationMarker(blck, LwallBottomOfWall, elevMarkXoffset, ELEVMARKERSTYLE_SIMPLE_TEXTLEFT, layerName_Dimensions)
                renderElevationMarker(blck, RwallBottomOFWall, elevMarkXoffset, ELEVMARKERSTYLE_SIMPLE_TEXTLEFT, layerName_Dimensions)
            End If
        End If

        ' Each active wall element gets a marker at its top and at Top minus L, placed beside its
        ' own wall and aligned away from it.
        If prj.settings.settingDimsShowWallElementsElevations Then
            If Not thisSection.WallElements Is Nothing Then
                Dim element As MOD_WallElements.WallElement
                Dim encapW As encapWall
                Dim ElemLeftWallRightX, ElemRightWallLeftX As sVertexType
                Dim offsetElev As Double
                Dim elevMarkerStyle As Integer

                For Each element In thisSection.WallElements
                    ' Reset on every pass, so an element on a wall that is not shown gets no
                    ' markers rather than reusing the previous element's points.
                    ElemLeftWallRightX = Nothing
                    ' The wrapper is built from the wall section the element uses at this stage,
                    ' before the activity test.
                    encapW = New encapWall(arrayRefs.rWallSections(element.WallProperty(indx)), arrayRefs, element.WallProperty(indx), element, thisSection.MyWall(element.WallIndex), thisSection.WallResult(element.WallIndex))
                    If element.IsActive(indx) Then
                        If element.WallIndex = 0 And prj.settings.flagProfileRenderLeftWall Then
                            offsetElev = textsize * 2
                            ElemLeftWallRightX = New sVertexType(encapW.thisElement.X + encapW.thisWall.W + offsetElev, encapW.thisElement.Top)
                            ElemRightWallLeftX = New sVertexType(encapW.thisElement.X + encapW.thisWall.W + offsetElev, encapW.thisElement.Top - encapW.thisElement.L)
                            elevMarkerStyle = ELEVMARKERSTYLE_SIMPLE_TEXTRIGHT
                        ElseIf element.WallIndex = 1 And prj.settings.flagProfileRenderRightWall Then
                            offsetElev = -textsize * 4
                            ElemLeftWallRightX = New sVertexType(encapW.thisElement.X + encapW.thisWall.W + offsetElev, encapW.thisElement.Top)
                            ElemRightWallLeftX = New sVertexType(encapW.thisElement.X + encapW.thisWall.W + offsetElev, encapW.thisElement.Top - encapW.thisElement.L)
                            elevMarkerStyle = ELEVMARKERSTYLE_SIMPLE_TEXTLEFT
                        End If
                        If ElemLeftWallRightX IsNot Nothing Then
                            renderElevationMarker(blck, ElemLeftWallRightX, elevMarkXoffset, elevMarkerStyle, layerName_Dimensions)
                            renderElevationMarker(blck, ElemRightWallLeftX, elevMarkXoffset, elevMarkerStyle, layerName_Dimensions)
                        End If



                    End If
                Next
            End If
        End If

    End Sub

    ''' <summary>
    ''' Adds linear and angular dimensions: distance between walls, wall element lengths, total wall
    ''' height, wall length split at the surface, support angles, tieback lengths and vertical
    ''' spacing of supports. Dimensions stack outward in lanes dimLay2 to dimLay5 from the shown
    ''' wall, and prefOffset mirrors them when only the right wall is shown.
    ''' </summary>
    Friend Sub renderDimensions(prj As classProject, blck As classEntitiesCollection, ByVal indx As Integer, ByVal cutOffDist As Double, ByRef P3 As MOD_3D_Project.Project3D_Deep)

        Dim WallSEGmHt(1) As Double
        Dim Lwall As encapWall
        Dim Ltop, Rtop, textsize As Double
        Dim Rwall As encapWall
        Lwall = New encapWall(Me.thisSection.GetWallSection(0, P3), arrayRefs, thisSection.MyWallIndex(0), Nothing, Me.thisSection.Staging(0).MyWall, Me.thisSection.Staging(0).Wres)

        WallSEGmHt(0) = Me.thisSection.Staging(0).MyWall.W
        Ltop = Lwall.thisWallInstance.Top
        ' Rtop defaults to the left wall top, so a section without a right wall still has a start
        ' value for the right elevation list.
        Rtop = Lwall.thisWallInstance.Top
        textsize = prj.settings.baseTxtHt


        If thisSection.UseRightWall Then
            Rwall = New encapWall(thisSection.GetWallSection(1, P3), arrayRefs, thisSection.MyWallIndex(1), Nothing, Me.thisSection.Staging(1).MyWall, Me.thisSection.Staging(1).Wres)
            WallSEGmHt(1) = Me.thisSection.Staging(1).MyWall.W
            Rtop = Rwall.thisWallInstance.Top
        End If

        ' First point of the excavation-side surface at this stage; it splits the wall length
        ' dimension.
        Dim surfaceInsertP As Dpoint = thisSection.Stages(indx).SurfaceR(0)
        Dim surfaceInsertPV As sVertexType = New sVertexType(surfaceInsertP.X, surfaceInsertP.Y)

        Dim dimLay1 As Double = textsize * 3
        Dim prefOffset As Double = 1
        Dim currentOffsetX, dimLay2, dimLay3, dimLay4, dimLay5 As Double
        Dim PrevBuiltPoint, PrevBuiltPointR, BuiltPointR As sVertexType
        Dim BuiltPoint As sVertexType

        Dim GrFirstBreak As sVertexType

        ' Dimensions hang off the left wall's right face when that wall is shown. A non-negative
        ' cut-off distance, or 0 when it is -1, plus the scaled wall width sets the base offset.
        If prj.settings.flagProfileRenderLeftWall Then
            Dim offSet As Double = Math.Max(0.0R, cutOffDist)
            currentOffsetX = offSet + convDXtoBig(Lwall.thisWall.W)
            PrevBuiltPoint = New sVertexType(Lwall.thisWallInstance.X + Lwall.thisWall.W, Lwall.thisWallInstance.Top)
            GrFirstBreak = New sVertexType(Lwall.thisWallInstance.X + Lwall.thisWall.W, Lwall.thisWallInstance.Top - Lwall.thisWallInstance.L)

        Else
            ' This branch reads Rwall, which is assigned only when the section uses a right wall.
            ' The surface split point moves to the right wall face and prefOffset turns negative
            ' to mirror the lanes.
            currentOffsetX = cutOffDist + convDXtoBig(Rwall.thisWall.W)
            PrevBuiltPoint = New sVertexType(Rwall.thisWallInstance.X, Rwall.thisWallInstance.Top)
            GrFirstBreak = New sVertexType(Rwall.thisWallInstance.X, Rwall.thisWallInstance.Top - Rwall.thisWallInstance.L)
            surfaceInsertPV.x = Rwall.thisWallInstance.X
            prefOffset = -1
        End If
        ' Lane n sits at currentOffsetX plus n times 3 text heights. Example: text 0.25, cut-off
        ' -1, W 0.6 and ConvDX 1 give 0.6, so lanes 2 to 5 sit at 2.1, 2.85, 3.6 and 4.35.
        dimLay2 = currentOffsetX + (dimLay1 * 2)
        dimLay3 = currentOffsetX + (dimLay1 * 3)
        dimLay4 = currentOffsetX + (dimLay1 * 4)
        dimLay5 = currentOffsetX + (dimLay1 * 5)

        '---------------------------------------------------------------------------------------
        'dims distance between walls
        If prj.settings.settingDimsShowDistanceBetweenWalls Then
            ' The distance between walls is measured only when both walls exist and are shown,
            ' from the left wall's right face to the right wall's left face at their tops.
            If thisSection.UseRightWall And prj.settings.flagProfileRenderLeftWall And prj.settings.flagProfileRenderRightWall Then
                BuiltPoint = New sVertexType(Lwall.thisWallInstance.X + Lwall.thisWall.W, Lwall.thisWallInstance.Top)
                PrevBuiltPointR = New sVertexType(Rwall.thisWallInstance.X, Rwall.thisWallInstance.Top)
                blck.addLinearDimension(New sLinearDimension(PrevBuiltPointR, BuiltPoint, 2, -dimLay2, textsize, layerName_Dimensions, "ByLayer"))
            End If
        End If

        '---------------------------------------------------------------------------------------
        ' Dims  wall elements lengths
        If prj.settings.settingDimsShowWallElementsLenghts Then
            If Not Me.thisSection.WallElements Is Nothing Then
                Dim wallel As MOD_WallElements.WallElement
                Dim encapE As encapWall
                Dim LstartWallElem, RendWallElem As sVertexType
                For Each wallel In Me.thisSection.WallElements
                    encapE = New encapWall(arrayRefs.rWallSections(wallel.WallProperty(indx)), arrayRefs, wallel.WallProperty(indx), wallel, thisSection.MyWall(wallel.WallIndex), thisSection.WallResult(wallel.WallIndex))
                    If wallel.IsActive(indx) Then
                        LstartWallElem = New sVertexType(encapE.thisElement.X, encapE.thisElement.Top)
                        RendWallElem = New sVertexType(encapE.thisElement.X, encapE.thisElement.Top - encapE.thisElement.L)

                        If wallel.WallIndex = 0 And prj.settings.flagProfileRenderLeftWall Then
                            blck.addLinearDimension(New sLinearDimension(LstartWallElem, RendWallElem, 1, dimLay2, textsize, layerName_Dimensions, "ByLayer"))
                        ElseIf wallel.WallIndex = 1 And prj.settings.flagProfileRenderRightWall Then
                            ' Right-wall elements use the mirrored lane, shifted by the element
                            ' wall's width.
                            blck.addLinearDimension(New sLinearDimension(LstartWallElem, RendWallElem, 1, -dimLay2 + encapE.thisWall.W, textsize, layerName_Dimensions, "ByLayer"))
                        End If
                    End If
                Next
            End If
        End If
        '---------------------------------------------------------------------------------------
        ' Dims Upper Wall Elevations
        blck.addLinearDimension(New sLinearDimension(GrFirstBreak, PrevBuiltPoint, 1, dimLay5 * prefOffset, textsize, layerName_Dimensions, "ByLayer"))

        '---------------------------------------------------------------------------------------
        'Dims Wall Lengths
        If prj.settings.settingDimsShowWallLenghts Then
            ' Splits the wall height at the surface point into top-to-surface and surface-to-toe
            ' on lane 4, inside the total-height dimension on lane 5. Both are skipped when the
            ' top is level with the surface, which would make the first part zero.
            If Not (PrevBuiltPoint.y - surfaceInsertPV.y = 0) Then
                blck.addLinearDimension(New sLinearDimension(PrevBuiltPoint, surfaceInsertPV, 1, dimLay4 * prefOffset, textsize, layerName_Dimensions, "ByLayer"))
                blck.addLinearDimension(New sLinearDimension(surfaceInsertPV, GrFirstBreak, 1, dimLay4 * prefOffset, textsize, layerName_Dimensions, "ByLayer"))
            End If
        End If

        '----------------------------------------------------------------------------------
        'Dims Vertical Supaport Order
        Dim lupperElevs, rupperElevs As New List(Of Double)
        Dim crElev As Double

        ' Each list starts with its wall top, so the first spacing runs from the top down to the
        ' highest support.
        lupperElevs.Add(Ltop)
        rupperElevs.Add(Rtop)

        Dim LwallRight As Double = Lwall.thisWallInstance.X + 1000
        If thisSection.UseRightWall Then LwallRight = (Lwall.thisWallInstance.X + Rwall.thisWallInstance.X) / 2

        Dim supp As encapSupport
        For Each supp In supportsList

            If supp.isActive(indx) Then


                ' A support touching a wall at either end adds its elevation to that wall's list,
                ' so a strut between both walls appears in both lists.
                If supp.thisSupport.WallIndex = 0 Or supp.thisSupport.WallIndexEnd = 0 Then lupperElevs.Add(supp.getPosition.y)
                If supp.thisSupport.WallIndex = 1 Or supp.thisSupport.WallIndexEnd = 1 Then rupperElevs.Add(supp.getPosition.y)
                ' And binds tighter than Or, so this reads as (support on wall 0 and left wall
                ' shown) or (support on wall 1 and right wall shown).
                If supp.thisSupport.WallIndex = 0 And prj.settings.flagProfileRenderLeftWall Or supp.thisSupport.WallIndex = 1 And prj.settings.flagProfileRenderRightWall Then


                    Dim angleSize As Double = 6 * textsize
                    ' Held as Object, so the comparisons and the trigonometry below are resolved
                    ' at run time.
                    Dim supportAngle As Object = supp.getAngle
                    ' Angles up to 90 are measured from straight down (270) to the support
                    ' direction (270 minus the angle); angles between 90 and 180 are measured from
                    ' straight up (90). Both use a 3-unit ray and an arc size of 6 text heights.
                    If supportAngle > 0 And supportAngle <= 90 Then
                        Dim sPoint, fpoint1, fPoint2 As sVertexType
                        sPoint = supp.getPosition()
                        fpoint1 = sPoint.themA_deg(270, 3)
                        fPoint2 = sPoint.themA_deg(270 - supportAngle, 3)
                        Dim newAngulDim As New sAngularDimension(sPoint, fPoint2, fpoint1, 0, angleSize, "0")
                        newAngulDim.textHeight = textsize * 0.6
                        newAngulDim.layer = layerName_Dimensions
                        blck.addAngularDimension(newAngulDim)
                    ElseIf supportAngle > 90 And supportAngle < 180 Then
                        Dim sPoint, fpoint1, fPoint2 As sVertexType
                        sPoint = supp.getPosition()
                        fpoint1 = sPoint.themA_deg(90, 3)
                        fPoint2 = sPoint.themA_deg(270 - supportAngle, 3)
                        Dim newAngulDim As New sAngularDimension(sPoint, fpoint1, fPoint2, 0, angleSize, "0")
                        newAngulDim.textHeight = textsize * 0.6
                        newAngulDim.layer = layerName_Dimensions
                        blck.addAngularDimension(newAngulDim)
                    End If


                    ' Tiebacks also get length dimensions: the whole length, and the two legs
                    ' split at the point returned by calcTiebackCutLength.
                    If supp.thisSupport.Type = MOD_Supports.SupportType.anchored Then
                        Dim tieBack_breakPoint As Boolean
                        Dim tieback_Lfree_Lfix As Double
                        Dim suppIsPartiallyCut As Boolean = False
                        Dim cutLength As Double
                        Dim Lfree As Double
                        ' Full tieback length: free length plus fixed length.
                        tieback_Lfree_Lfix = supp.thisSupport.Lfree + supp.thisSupport.Lfix
                        Try
                            ' Converts the horizontal cut-off into a length along the inclined
                            ' tieback. Example: cut-off 5 at 60 degrees gives 5 / 0.5 = 10. With
                            ' the -1 of a full render the result is negative, so the tieback is
                            ' not treated as cut.
                            cutLength = cutOffDist / Math.Abs(Math.Cos(Math.PI * supportAngle / 180))
                        Catch e As Exception
                            cutLength = cutOffDist
                        End Try


                        ' The tieback counts as cut only when the cut length is positive and
                        ' shorter than its full length; it is then drawn only to the cut, and
                        ' otherwise to its full length.
                        If cutLength > 0.0 And cutLength < tieback_Lfree_Lfix Then
                            suppIsPartiallyCut = True
                            Lfree = cutLength
                        Else
                            Lfree = tieback_Lfree_Lfix
                        End If
                        Dim PointStart As sVertexType = supp.getPosition()
                        ' End of the drawn part, reached by stepping Lfree (full or cut length)
                        ' along the support direction.
                        Dim PointEnd As sVertexType = PointStart.themA_deg(270 - supportAngle, Lfree)

                        Dim brokenPointonGr, cutBOSuppLength As Double
                        Dim drawLegDims As Boolean = False
                        Dim drawFreeLegDims As Boolean = False


                        ' The following lines read brokenPointonGr, drawLegDims and
                        ' drawFreeLegDims after this call.
                        Dim shorLeg As Double = supp.calcTiebackCutLength(cutLength, brokenPointonGr, cutBOSuppLength, tieBack_breakPoint, drawLegDims, drawFreeLegDims)

                        ' Point on the tieback at brokenPointonGr from its head; it splits the
                        ' free-leg and fixed-leg dimensions.
                        Dim ptGr As sVertexType = PointStart.themA_deg(270 - supportAngle, brokenPointonGr)

                        Dim dimTiebacksOffset As Double = textsize * 1.7
                        Dim textDimsHeight As Double = textsize * 0.6
                        Dim totalDimOffsetFactor As Integer = 2
                        Dim textOnBreakPointLine As Integer = 1
                        ' With partial-as-text, the total dimension takes the first offset lane
                        ' because no leg dimensions are drawn beside it.
                        If prj.settings.settingDimsTiebacksPartialAsText Then totalDimOffsetFactor = 1
                        Dim leftOrRightLegText As Double = 0
                        Dim leftPartialLineOffsetX As Double = 0.4

                        Dim Tieback_shorterLegDim, Tieback_GrLegDim, TiebackLfixLegDim As sLinearDimension
                        ' Tiebacks below 90 degrees take negative offsets and the others positive
                        ' ones, so the dimensions fall on the same visual side.
                        If supportAngle < 90 Then
                            Tieback_shorterLegDim = New sLinearDimension(PointStart, PointEnd, 0, -dimTiebacksOffset * totalDimOffsetFactor, textDimsHeight, layerName_Dimensions, "ByLayer")
                            Tieback_GrLegDim = New sLinearDimension(PointStart, ptGr, 0, -dimTiebacksOffset, textDimsHeight, layerName_Dimensions, "ByLayer")
                            TiebackLfixLegDim = New sLinearDimension(ptGr, PointEnd, 0, -dimTiebacksOffset, textDimsHeight, layerName_Dimensions, "ByLayer")
                        Else
                            Tieback_shorterLegDim = New sLinearDimension(PointStart, PointEnd, 0, dimTiebacksOffset * totalDimOffsetFactor, textDimsHeight, layerName_Dimensions, "ByLayer")
                            Tieback_GrLegDim = New sLinearDimension(PointStart, ptGr, 0, dimTiebacksOffset, textDimsHeight, layerName_Dimensions, "ByLayer")
                            TiebackLfixLegDim = New sLinearDimension(ptGr, PointEnd, 0, dimTiebacksOffset, textDimsHeight, layerName_Dimensions, "ByLayer")
                            textOnBreakPointLine = -1
                            leftOrRightLegText = -180
                            leftPartialLineOffsetX = 0.6
                        End If

                        ' A cut tieback shows its true lengths as override text with a jag line,
                        ' because the drawn segment is shorter: the total, then Lfree on the first
                        ' leg and Lfix on the second, if calcTiebackCutLength asked for them.
                        If suppIsPartiallyCut Then
                            Tieback_shorterLegDim.textOverride = String.Format("{0:0.00}", Math.Round(tieback_Lfree_Lfix, Tieback_shorterLegDim.textDecimals))
                            Tieback_shorterLegDim.useJagLine = True
                            If drawLegDims Then
                                Tieback_GrLegDim.textOverride = String.Format("{0:0.00}", Math.Round(supp.thisSupport.Lfree, Tieback_shorterLegDim.textDecimals))
                                Tieback_GrLegDim.useJagLine = True
                            End If
                            If drawFreeLegDims Then
                                TiebackLfixLegDim.textOverride = String.Format("{0:0.00}", Math.Round(supp.thisSupport.Lfix, Tieback_shorterLegDim.textDecimals))
                                TiebackLfixLegDim.useJagLine = True
                            End If
                        End If

                        ' A zero-length total, such as a degenerate tieback, adds nothing.
                        If Tieback_shorterLegDim.length > 0 Then
                            blck.addLinearDimension(Tieback_shorterLegDim)
                            ' With partial-as-text set, the total dimension's text is set to
                            ' combine Lfix and Lfree and the leg dimensions are not added;
                            ' otherwise both leg dimensions are added next to the total.
                            If prj.settings.settingDimsTiebacksPartialAsText Then Tieback_shorterLegDim.textOverride = String.Format("{0:0.00} (Lfix={2:0.00}, Lfree={3:0.00})", tieback_Lfree_Lfix, Tieback_shorterLegDim.textDecimals, supp.thisSupport.Lfix, supp.thisSupport.Lfree) Else blck.addLinearDimension(Tieback_GrLegDim) : blck.addLinearDimension(TiebackLfixLegDim)
                        End If


                    End If



                End If

            End If
            '----------------
        Next
        ' Sorting and then reversing gives descending elevations, from the wall top downwards.
        lupperElevs.Sort()
        lupperElevs.Reverse()
        rupperElevs.Sort()
        rupperElevs.Reverse()
        Dim aligned As Boolean = False
        ' When both walls have the same support elevations and the left wall is shown, the
        ' right-hand spacing chain would repeat the left one, so it is suppressed.
        If lupperElevs.Count = rupperElevs.Count And prj.settings.flagProfileRenderLeftWall Then
            aligned = True
            For wind As Integer = 0 To lupperElevs.Count - 1
                If Not lupperElevs(wind) = rupperElevs(wind) Then aligned = False
            Next
        End If

        If prj.settings.settingDimsShowVerticalSupportSpacing Then
            ' The spacing chain is placed one scaled wall width right of the wall toe point, on
            ' lane 3.
            Dim LrXpos As Double = GrFirstBreak.x + convDXtoBig(Lwall.thisWall.W)
            If prj.settings.flagProfileRenderLeftWall Then
                For curElev As Integer = 1 To lupperElevs.Count - 1
                    Dim sPoint As New sVertexType(LrXpos, lupperElevs(curElev - 1))
                    Dim ePoint As New sVertexType(LrXpos, lupperElevs(curElev))
                    Dim newDim As New sLinearDimension(sPoint, ePoint, 1, dimLay3, textsize, layerName_Dimensions)
                    newDim.useExtLines = False
                    ' Equal consecutive elevations, such as two supports at one level, give
                    ' zero-length dimensions, which are dropped. Example: top 0 with supports at
                    ' -2 and -5 yields spacings 2 and 3.
                    If newDim.length > 0 Then blck.addLinearDimension(newDim)
                Next
            End If


            If thisSection.UseRightWall And prj.settings.flagProfileRenderRightWall Then
                ' The right chain runs on the mirrored lane 3 at the right wall's scaled outer
                ' face.
                If aligned = False Then
                    Dim RrXpos As New sVertexType(Rwall.thisWallInstance.X + convDXtoBig(Rwall.thisWall.W), Rwall.thisWallInstance.Top)
                    Dim rearPointX = RrXpos.x

                    For curElev As Integer = 1 To rupperElevs.Count - 1
                        Dim sPoint As New sVertexType(rearPointX, rupperElevs(curElev - 1))
                        Dim ePoint As New sVertexType(rearPointX, rupperElevs(curElev))
                        Dim newDim As New sLinearDimension(sPoint, ePoint, 1, -dimLay3, textsize, layerName_Dimensions)
                        newDim.useExtLines = False
                        If newDim.length > 0 Then blck.addLinearDimension(newDim)
                    Next
                End If
            End If


        End If


    End Sub


    ''' <summary>
    ''' Draws a plan view of every wall section in the shared array side by side, each as
    ''' numElements stacked copies of its cross-section, with the name below and dimensions on the
    ''' first and last copy.
    ''' </summary>
    Friend Sub renderTopView(prj As classProject, ByRef parentDS As encapDesignSection, numElements As Integer, ByRef P3 As MOD_3D_Project.Project3D_Deep)

        Dim N1 As Integer = arrayRefs.rWallSections.GetUpperBound(0)
        Dim textsize As Double = prj.settings.baseTxtHt
        Dim nameOffsetY As Double = 8.0R
        Dim elementNameOffsetY As Double = textsize * 1.4
        ' A blank wall instance stands in for the placement, since the plan view depends only on
        ' the section shape and not on where the wall sits in a stage.
        Dim MOCKwallInstance1 As New MOD_WallTemplate.WallInstance

        For Lind As Integer = 0 To N1
            Dim secEnc As New encapWall(arrayRefs.rWallSections(Lind), arrayRefs, Lind, Nothing, MOCKwallInstance1, Nothing)
            Dim WallSectionThickness As Double
            ' Custom walls take their thickness from the sheet width scaled by ConvDX; the other
            ' types use S directly.
            If secEnc.thisWall.WallType = sg_data.E_WallTypes.ptCustomWall Then
                WallSectionThickness = convDXtoBig(secEnc.thisWall.Sheet.b)
            Else
                WallSectionThickness = secEnc.thisWall.S
            End If
            ' Column pitch is 40 text heights but at least 8, e.g. text 0.25 gives 10 and text 0.1
            ' gives 8.
            Dim xspacing As Double = Math.Max(8.0R, 40.0R * textsize)
            Dim currentxWallinsPoint As New sVertexType(Lind * xspacing, 0, 0)
            Dim namePosition As New sVertexType(Lind * xspacing, -nameOffsetY * textsize)


            secEnc.renderNameProkat(prj, Me, textsize, 0, namePosition, True, 0, P3)

            For secindx As Integer = 0 To numElements - 1
                Dim sectionStartingY As Double = 0.0R
                Dim axeOffetSectionY As Double
                ' Niche and box walls start half a width up, and timbered walls a full width up
                ' with a double channel. Other types start at 0.
                Select Case secEnc.thisWall.WallType
                    Case sg_data.E_WallTypes.ptSimpleNiche, sg_data.E_WallTypes.ptSimpleInvertedNiche, sg_data.E_WallTypes.ptBox
                        sectionStartingY = secEnc.thisWall.W / 2.0R
                    Case sg_data.E_WallTypes.ptContinuousTimbered
                        If secEnc.thisWall.UseDoubleChannel Then
                            sectionStartingY = secEnc.thisWall.W
                        Else
                            sectionStartingY = secEnc.thisWall.W / 2.0R
                        End If
                End Select
                Dim sectionStartInsPoint As New sVertexType(currentxWallinsPoint.x, currentxWallinsPoint.y + secindx * WallSectionThickness + sectionStartingY)
                ' Only odd copies draw their top edge and only the last copy its bottom edge, so
                ' shared edges between neighbouring copies are not drawn twice.
                Dim LdrawTop As Boolean = secindx Mod 2 = 1
                Dim LdrawBottom As Boolean = secindx = numElements - 1
                secEnc.renderSection(prj.entities, parentDS, sectionStartInsPoint, LdrawTop, LdrawBottom, -1)

                If prj.settings.settingWallViewDims Then
                    If secindx = 0 Or secindx = numElements - 1 Then
                        secEnc.renderSectionDimensions(prj, Me, sectionStartInsPoint, textsize, layerName_Dimensions, LdrawTop, LdrawBottom, -1)
                    End If
                End If

            Next

            Dim tvwallCenter As New sVertexType(currentxWallinsPoint.x, currentxWallinsPoint.y + WallSectionThickness / 2)
        Next

    End Sub


    ''' <summary>
    ''' Draws the trimmed profile of the shown walls: surfaces, one elevation axis, walls, wall
    ''' elements, supports, dimensions and elevations. Unlike render, it has no water, ground,
    ''' boring or tunnels, and it passes the settings' cut-off distance to supports, dimensions and
    ''' elevations.
    ''' </summary>
    Friend Sub renderProfile(prj As classProject, indx As Integer, ByRef P3 As MOD_3D_Project.Project3D_Deep)
        Dim surfaceList As List(Of sPolylineType) = renderSurface(prj, indx)
        Dim textsize As Double = prj.settings.baseTxtHt

        ' Elevation reference is the first point of the second surface polyline; the right-side
        ' axis uses the first point of the last polyline.
        Dim LElev As sVertexType = surfaceList(1).vertex(0)
        Dim RElev As sVertexType = surfaceList(surfaceList.Count - 1).vertex(surfaceList(surfaceList.Count - 1).vertex.Count - 1)
        Dim ProfileRwallElev As sVertexType = surfaceList(surfaceList.Count - 1).vertex(0)


        If prj.settings.settingsShowElevationAxes Then
            ' Only one axis is drawn, on the side of the shown wall, 10 text heights plus the
            ' cut-off beyond the reference point.
            If prj.settings.flagProfileRenderLeftWall Then
                renderElevationAxis(prj.entities, New sVertexType(LElev.x - 10 * textsize - prj.settings.settingCutOffDistance, 0, 0), textsize, layerName_Dimensions, 0)
            Else
                renderElevationAxis(prj.entities, New sVertexType(ProfileRwallElev.x + 10 * textsize + prj.settings.settingCutOffDistance, 0, 0), textsize, layerName_Dimensions, 1)
            End If

        End If

        renderWalls(prj, indx, surfaceList, prj.getWallsToDraw(), False, P3) 'render Walls
        renderWallElements(prj, indx) 'render wall elements


        Dim ProfLeftWallRightX As Double = thisSection.Staging(0).MyWall.X + thisSection.Staging(0).MyWall.W()
        Dim ProfRightWallLeftX As Double
        If thisSection.UseRightWall Then ProfRightWallLeftX = thisSection.Staging(1).MyWall.X
        ' The cut-off is passed so supports are cut and their labels placed at the cut.
        renderSupports(prj, indx, prj.settings.settingCutOffDistance, ProfLeftWallRightX, ProfRightWallLeftX, P3)
        renderDimensions(prj, prj.entities, indx, prj.settings.settingCutOffDistance, P3)
        renderElevations(prj, prj.entities, indx, prj.settings.settingCutOffDistance, surfaceList)
    End Sub

    ''' <summary>
    ''' Same as renderProfile but draws pressure diagrams beside the walls. It places the elevation
    ''' axis beyond whichever reaches further, the diagrams or the profile, and stores the diagram
    ''' width in the project.
    ''' </summary>
    Friend Sub renderPressuresView(prj As classProject, indx As Integer, ByRef P3 As MOD_3D_Project.Project3D_Deep)
        Dim surfaceList As List(Of sPolylineType) = renderSurface(prj, indx)
        Dim textsize As Double = prj.settings.baseTxtHt

        Dim LElev As sVertexType = surfaceList(1).vertex(0)
        Dim RElev As sVertexType = surfaceList(surfaceList.Count - 1).vertex(surfaceList(surfaceList.Count - 1).vertex.Count - 1)
        Dim ProfileRwallElev As sVertexType = surfaceList(surfaceList.Count - 1).vertex(0)

        ' renderWalls returns the width of the diagrams drawn for the last wall it processed.
        Dim RstartingX As Double = renderWalls(prj, indx, surfaceList, prj.getWallsToDraw, True, P3)
        prj.renderedDiagramsWidth = RstartingX

        If prj.settings.flagProfileRenderLeftWall Then
            Dim LencapWall As New encapWall(thisSection.GetWallSection(0, P3), arrayRefs, thisSection.MyWallIndex(0), Nothing, Me.thisSection.Staging(0).MyWall, Me.thisSection.Staging(0).Wres)
            Dim LwallWidth As Double = LencapWall.thisWallInstance.X - RstartingX
            ' Left side: the axis goes to the smaller x of the profile edge and the diagram
            ' extent, so it clears both.
            Dim profileLastXPointLeft As Double = Math.Min(LElev.x - 10 * textsize - prj.settings.settingCutOffDistance, LwallWidth)
            If prj.settings.settingsShowElevationAxes Then renderElevationAxis(prj.entities, New sVertexType(profileLastXPointLeft, 0, 0), textsize, layerName_Dimensions, 0)
        Else
            Dim RencapWall As New encapWall(thisSection.GetWallSection(1, P3), arrayRefs, thisSection.MyWallIndex(1), Nothing, Me.thisSection.Staging(1).MyWall, Me.thisSection.Staging(1).Wres)
            Dim RwallWidth As Double = RencapWall.thisWallInstance.X + RencapWall.thisWall.W + RstartingX
            ' Right side: the larger x of the profile edge and the diagram extent.
            Dim profileLastXPointRight As Double = Math.Max(ProfileRwallElev.x + 10 * textsize + prj.settings.settingCutOffDistance, RwallWidth)
            If prj.settings.settingsShowElevationAxes Then renderElevationAxis(prj.entities, New sVertexType(profileLastXPointRight, 0, 0), textsize, layerName_Dimensions, 1)
        End If


        renderWallElements(prj, indx) 'render wall elements

        Dim ProfLeftWallRightX As Double = thisSection.Staging(0).MyWall.X + thisSection.Staging(0).MyWall.W()
        Dim ProfRightWallLeftX As Double
        If thisSection.UseRightWall Then ProfRightWallLeftX = thisSection.Staging(1).MyWall.X
        renderSupports(prj, indx, prj.settings.settingCutOffDistance, ProfLeftWallRightX, ProfRightWallLeftX, P3)

        Dim diagramElevStart As Double = 17 * textsize
        renderDimensions(prj, prj.entities, indx, prj.settings.settingCutOffDistance, P3)
        renderElevations(prj, prj.entities, indx, prj.settings.settingCutOffDistance, surfaceList)
    End Sub

    Friend Function renderPressures(ByRef prj As classProject, rWall As encapWall, ByRef insPnt As sVertexType, availableWidth As Double, ByVal indx As Integer, isRightWall As Boolean) As Double
        '----renders forces, Lback and Lfree for rWall from insPnt reaching availableWidth
        '---pressures will be rendered in rigth to left order
        Dim maxWidth As Double = availableWidth / 4


        ' Each diagram column is a quarter of the available width, and a diagram fills 80 percent
        ' of its column, e.g. width 20 gives columns of 5 and diagrams of 4.
        Dim maxDiagramWidth As Double = 0.8 * maxWidth
        ' Codes in the first list are drawn as pressure diagrams that can share one column; each
        ' code in the second list takes its own column. Each code is drawn only if
        ' settingDiagramEnabled is set for it.
        Dim pressureList As Integer() = {3, 0, 7, 23, 4, 6, 39, 1, 2}
        Dim noPressureList As Integer() = {8, 9, 28, 10, 29}

        Dim combine As Boolean = prj.settings.settingDiagramConsolidatePressures
        ' Consolidation implies a uniform scale, so diagrams drawn over one another in a shared
        ' column stay comparable.
        Dim combine_uniformScale As Boolean = prj.settings.settingDiagramUniformPressureScale Or combine
        Dim firstDiagram As Boolean = True
        Dim hasDiagram As Boolean = False
        Dim pressConsolidatedLabel As String = Nothing
        Dim linesAdded As Integer = 0


        For Each pressIndx As Integer In pressureList
            If prj.settings.settingDiagramEnabled(pressIndx) Then
                Dim currentInspoint As sVertexType
                If isRightWall Then

                    ' For the right wall, insPnt is at the wall's outer face; because
                    ' availableWidth equals four columns, column n starts at insPnt.x plus n times
                    ' the column width, stepping away from the wall.
                    currentInspoint = New sVertexType(insPnt.x - availableWidth + (maxWidth * (linesAdded + 4)), rWall.thisWallInstance.Top)
                Else
                    ' For the left wall, column n starts n+1 columns left of insPnt.x plus
                    ' availableWidth. Example: wall at 0, no extra offset, width 20: columns start
                    ' at -5, -10, -15.
                    currentInspoint = New sVertexType(insPnt.x + availableWidth - (maxWidth * (linesAdded + 1)), rWall.thisWallInstance.Top)

                End If

                Dim minMaxForUniformScale As Double() = Nothing
                If combine_uniformScale Then minMaxForUniformScale = rWall.getPressuresMinMax(indx)
                If combine Then pressConsolidatedLabel = "Pressures"
                ' minMaxForUniformScale is Nothing unless a uniform scale is set; the shared label
                ' is set only when consolidating.
                Dim pressDigBlocks As List(Of sSimpleBlock) = rWall.renderDiagrams(pressIndx, Me, currentInspoint, maxDiagramWidth, indx, prj.settings.baseTxtHt, minMaxForUniformScale, firstDiagram, pressConsolidatedLabel)
                If pressDigBlocks IsNot Nothing Then
                    prj.entities.importSimpleblocksFromList(pressDigBlocks)
                    ' Consolidated diagrams stay in one column and only the first one is flagged
                    ' as first; otherwise each diagram drawn takes a new column.
                    If combine Then firstDiagram = False Else linesAdded += 1
                    hasDiagram = True
                End If
            End If
        Next

        ' The shared column is counted once, after the loop, and only if some diagram was actually
        ' drawn into it.
        If combine And hasDiagram Then linesAdded += 1
        For Each pressIndx As Integer In noPressureList
            If prj.settings.settingDiagramEnabled(pressIndx) Then
                Dim currentInspoint As sVertexType
                If isRightWall Then
                    currentInspoint = New sVertexType(insPnt.x - availableWidth + (maxWidth * (linesAdded + 4)), rWall.thisWallInstance.Top, 0)
                Else
                    currentInspoint = New sVertexType(insPnt.x + availableWidth - (maxWidth * (linesAdded + 1)), rWall.thisWallInstance.Top, 0)
                End If
                Dim diagBlocks_legend As List(Of sSimpleBlock) = rWall.renderDiagrams(pressIndx, Me, currentInspoint, maxDiagramWidth, indx, prj.settings.baseTxtHt, Nothing, True, Nothing)
                If diagBlocks_legend IsNot Nothing Then
                    prj.entities.importSimpleblocksFromList(diagBlocks_legend)
                    linesAdded += 1


                End If

            End If
        Next

        ' Support reactions are drawn per support at an x just past the cut-off from the shown
        ' wall's outer face. For any getWallsToDraw value other than 0 or 1, insX stays at 0.
        If prj.settings.settingDiagramEnabled(13) Then
            Dim insX As Double
            'renders all support links and reactions
            For Each simpSupp As encapSupport In supportsList
                Select Case prj.getWallsToDraw()
                    Case 0
                        insX = rWall.thisWallInstance.X + rWall.thisWall.W + prj.settings.settingCutOffDistance
                    Case 1
                        insX = rWall.thisWallInstance.X - prj.settings.settingCutOffDistance
                End Select
                prj.entities.addSimpleBlock(simpSupp.renderSupportReactions(prj, Me, indx, False, insX, False))
            Next
        End If

        ' Width used by the diagrams, including half a column of margin: 3 columns of 5 give 17.5.
        If isRightWall Then
            Return Math.Max((linesAdded + 0.5) * maxWidth, 0)
        Else
            Return (linesAdded + 0.5) * maxWidth
        End If

    End Function

    ''' <summary>
    ''' Draws the left wall (renderWall 0), the right wall (1, only if the section uses it) or both
    ''' (2). Each wall gets its ground elevations from the surface polylines, optional decorations,
    ''' its name below the toe and, when requested for a calculated section, its pressure diagrams.
    ''' Returns the absolute width of the diagrams of the last wall drawn.
    ''' </summary>
    Friend Function renderWalls(ByRef prj As classProject, ByRef indx As Integer, ByRef surflist As List(Of sPolylineType), renderWall As Integer, flagRenderDiagrams As Boolean, ByRef p3 As MOD_3D_Project.Project3D_Deep) As Double
        ' render walls return value is diagram first x point
        Dim returnVar As Double = 0
        ' Decorations for both walls are collected here rather than in prj.entities, then
        ' registered once as a block definition and inserted as a single reference.
        Dim WallGEOmetry As New classEntitiesCollection


        If renderWall = 0 Or renderWall = 2 Then

            Dim Lwall As New encapWall(thisSection.GetWallSection(0, p3), arrayRefs, thisSection.MyWallIndex(0), Nothing, Me.thisSection.Staging(0).MyWall, Me.thisSection.Staging(0).Wres)
            ' Left wall ground: the last and second-last points of the first polyline on the
            ' retained side, and the first two points of the second polyline on the excavation
            ' side.
            Dim PrevBuiltPoint As sVertexType = surflist(0).getLastVertex
            Dim GrFirstBreak As sVertexType = surflist(0).vertex(surflist(0).maxVertex - 1)
            Dim rPrevBulit As sVertexType = surflist(1).vertex(0)
            Dim rGr0 As sVertexType = surflist(1).vertex(1)
            Lwall.setSurfaceElevations(PrevBuiltPoint.y, rPrevBulit.y, GrFirstBreak, rGr0)
            If prj.settings.flagRenderWallDecorations Then WallGEOmetry.addSimpleBlock(Lwall.renderDecorations(prj.settings.baseTxtHt, "GROUND_HATCH"))
            Lwall.render(prj.entities, Me, True, False)
            Dim BotWallElev = thisSection.MyWallIndex(0)
            Dim NameInspoint As New sVertexType(Lwall.thisWallInstance.X + Lwall.thisWall.W / 2, Lwall.thisWallInstance.Top - Lwall.thisWallInstance.L - prj.settings.baseTxtHt * 3)
            Lwall.renderNameProkat(prj, Me, prj.settings.baseTxtHt, 0, NameInspoint, True, 0, p3)

            If thisSection.IsCalculated And flagRenderDiagrams = True Then
                ' Diagrams for the left wall may use the space from the project's left edge to the
                ' wall, moved further out by the cut-off when diagrams are drawn after it.
                Dim totalSurfaceWidth As Double = Lwall.thisWallInstance.X - thisSection.ProjectInfo.Left
                Dim Lextra As Double = 0

                If prj.settings.settingDiagramRenderAfterCutoff Then Lextra = prj.settings.settingCutOffDistance
                Dim startInsPoint As New sVertexType(Lwall.thisWallInstance.X - totalSurfaceWidth - Lextra, Lwall.thisWallInstance.Top)
                returnVar = renderPressures(prj, Lwall, startInsPoint, totalSurfaceWidth, indx, False) + Lextra
            End If

        End If

        If thisSection.UseRightWall And (renderWall = 1 Or renderWall = 2) Then
            Dim Rwall As New encapWall(thisSection.GetWallSection(1, p3), arrayRefs, thisSection.MyWallIndex(1), Nothing, Me.thisSection.Staging(1).MyWall, Me.thisSection.Staging(1).Wres)
            ' Right wall ground: the last two points of the second-to-last polyline and the first
            ' two of the last one.
            Dim rightWallBotSurface As sVertexType = surflist(surflist.Count - 2).getLastVertex
            Dim rightWallBROKENSurface As sVertexType = surflist(surflist.Count - 2).vertex(surflist(surflist.Count - 2).maxVertex - 1)
            Dim rightSurface As sVertexType = surflist(surflist.Count - 1).vertex(0)
            Dim rightSurfaceNextPoint As sVertexType = surflist(surflist.Count - 1).vertex(1)
            Rwall.setSurfaceElevations(rightWallBotSurface.y, rightSurface.y, rightWallBROKENSurface, rightSurfaceNextPoint)
            If prj.settings.flagRenderWallDecorations Then WallGEOmetry.addSimpleBlock(Rwall.renderDecorations(prj.settings.baseTxtHt, "GROUND_HATCH"))
            Rwall.render(prj.entities, Me, True, False)
            Dim NameInspoint As New sVertexType(Rwall.thisWallInstance.X + Rwall.thisWall.W / 2, Rwall.thisWallInstance.Top - Rwall.thisWallInstance.L - prj.settings.baseTxtHt * 3)
            Rwall.renderNameProkat(prj, Me, prj.settings.baseTxtHt, 0, NameInspoint, True, 1, p3)
            If thisSection.IsCalculated And flagRenderDiagrams = True Then
                Dim totalSurfaceWidth As Double = thisSection.ProjectInfo.Right - Rwall.thisWallInstance.X
                Dim Rextra As Double = 0
                If prj.settings.settingDiagramRenderAfterCutoff Then Rextra = prj.settings.settingCutOffDistance
                Dim startInsPoint As New sVertexType(Rwall.thisWallInstance.X + Rwall.thisWall.W + Rextra, Rwall.thisWallInstance.Top)
                ' This overwrites the left wall's diagram width, so with both walls only the right
                ' wall's width is returned.
                returnVar = renderPressures(prj, Rwall, startInsPoint, totalSurfaceWidth, indx, True) + Rextra
            End If
        End If

        ' The block name includes the stage index, so each stage gets its own decoration block.
        If prj.settings.flagRenderWallDecorations Then
            Dim wDefName As String = "walldecor_" + indx.ToString
            prj.addBlockDefinition(wDefName, WallGEOmetry)
            Dim WallDecorBlkRef As New sBlockReference
            WallDecorBlkRef.blockName = wDefName
            WallDecorBlkRef.layer = "GROUND_HATCH"
            prj.entities.addBlockRef(WallDecorBlkRef)
        End If

        Return Math.Abs(returnVar)
    End Function


    ''' <summary>The outline of each tunnel of the section with its name: its outer perimeter at the stage where it is active, else
    ''' its excavation outline on the inactive layer (as supports not yet installed).</summary>
    Friend Sub renderTunnels(prj As classProject, ByVal indx As Integer)
        For Each T As MOD_Tunnels.TunnelInstance In thisSection.TunnelInstances
            ' Each tunnel starts on the wall layer; only the fallback to the first model's outline
            ' switches it to the inactive support layer.
            Dim Layer As String = layerName_Walls
            Dim CUT As PerimeterLine = MOD_TunnelSettlementCalcs.TunnelSettlementCalculator.GetTunnelOuterPerimeter(T, indx)
            If CUT Is Nothing AndAlso T.Models.Count > 0 Then CUT = T.Models(0).outer : Layer = layerName_SupportInactive
            If CUT Is Nothing OrElse CUT.pt.Count < 2 Then Continue For
            Dim polyline As New sPolylineType(Layer, "ByLayer") With {.closed = True}
            For Each point In CUT.pt
                polyline.addVertex(New sVertexType(point.X, point.Y))
            Next
            prj.entities.addPolyline(polyline)
            prj.entities.addLabel(New sTextType(T.Name, T.x, T.z, prj.settings.baseTxtHt, 0, Layer))
        Next
    End Sub

    ''' <summary>
    ''' Adds horizontal dimensions between consecutive points of the left ground surface at this
    ''' stage, 3 text heights below the reference line.
    ''' </summary>
    Friend Function renderSlopes(prj As classProject, ByVal indx As Integer)
        Dim ret
        Dim ent As classEntitiesCollection = prj.entities


        Dim textSize As Double = prj.settings.baseTxtHt
        Dim currentOffsetY As Double = 3 * textSize

        Dim polyline As New sPolylineType(layerName_Surfaces, "ByLayer")
        Dim point As Dpoint
        For Each point In thisSection.Stages(indx).SurfaceL
            polyline.addVertex(New sVertexType(point.X, point.Y))
        Next
        ' All dimension points use the left wall's top elevation, so each dimension measures only
        ' the horizontal run between surface points.
        Dim XextremL As Double = thisSection.Staging(0).MyWall.Top
        ' maxVertex is the last vertex index, so the loop visits each pair p, p+1 once.
        For p As Integer = 0 To polyline.maxVertex() - 1

            Dim cr As New sVertexType(polyline.vertex(p + 1).x, XextremL)
            Dim prev As New sVertexType(polyline.vertex(p).x, XextremL)

            ent.addLinearDimension(New sLinearDimension(cr, prev, 2, -currentOffsetY, textSize, layerName_Dimensions, "ByLayer"))
        Next
        Return ret
    End Function

    ''' <summary>
    ''' Builds the ground polylines for stage indx in left-to-right order: the left wall's retained
    ''' side (only if the left wall is shown), the excavation side, and the right wall's outer side
    ''' (only if that wall is used and shown). With cut-off on, the result is trimmed, and the
    ''' polylines are added to the entities before they are returned.
    ''' </summary>
    Friend Function renderSurface(prj As classProject, ByVal indx As Integer) As List(Of sPolylineType)
        Dim ent As classEntitiesCollection = prj.entities
        Dim ReturnSurfacePolylines As New List(Of sPolylineType)
        Dim polyline As New sPolylineType(layerName_Surfaces, "ByLayer")
        For Each point In thisSection.Stages(indx).SurfaceL
            polyline.addVertex(New sVertexType(point.X, point.Y))
        Next
        Dim polylineR As New sPolylineType(layerName_Surfaces, "ByLayer")
        For Each point In thisSection.Stages(indx).SurfaceR
            polylineR.addVertex(New sVertexType(point.X, point.Y))
        Next
        ' The number of polylines, from one to three, depends on the wall flags; callers index
        ' into it by position.
        If prj.settings.flagProfileRenderLeftWall Then ReturnSurfacePolylines.Add(polyline)
        ReturnSurfacePolylines.Add(polylineR)
        Dim polylineRightSurface As sPolylineType
        If thisSection.UseRightWall And prj.settings.flagProfileRenderRightWall Then
            polylineRightSurface = New sPolylineType(layerName_Surfaces, "ByLayer")
            For Each point In thisSection.StagesR(indx).SurfaceR
                polylineRightSurface.addVertex(New sVertexType(point.X, point.Y))
            Next
            ReturnSurfacePolylines.Add(polylineRightSurface)
        End If



        'cutoff slx pass
        Dim cutOffL As Double = prj.settings.settingCutOffDistance
        Dim flagCutoff As Boolean = prj.settings.flagCutOff
        Dim cutoffedgeList As New List(Of sPolylineType)
        Dim cutOffNEW As Double
        Dim lineNEW As slineType
        Dim splitpolys As List(Of sPolylineType), backsidePolyline As sPolylineType
        ' Each of the first two polylines is split by a vertical line at the cut-off distance from
        ' its wall end, and only the part next to the wall is kept. The result then holds just
        ' those two trimmed polylines, and a third one is not carried over.
        If flagCutoff Then
            For cstep As Integer = 0 To 1
                Dim edgePOly As sPolylineType = ReturnSurfacePolylines(cstep)
                Dim extrPointX As Double = edgePOly.vertex(edgePOly.vertex.Count - 1).x
                If cstep = 0 Then
                    ' First polyline: its wall end is its last point. Example: last x 0 with
                    ' cut-off 10 puts the line at -10, and the last piece returned by splitByLine
                    ' is kept.
                    cutOffNEW = extrPointX - cutOffL
                Else
                    ' Second polyline: its wall end is its first point, so the line is at first x
                    ' plus the cut-off and the first piece is kept.
                    cutOffNEW = edgePOly.vertex(0).x + cutOffL
                End If
                lineNEW = New slineType(cutOffNEW, -100, cutOffNEW, 100, "0", "ByLayer")

                ' The cutting line runs from y -100 to 100, so it crosses surfaces within that
                ' elevation range.
                splitpolys = edgePOly.splitByLine(lineNEW)
                If cstep = 0 Then
                    backsidePolyline = splitpolys(splitpolys.Count - 1)
                Else
                    backsidePolyline = splitpolys(0)
                End If

                cutoffedgeList.Add(backsidePolyline)
            Next
            ReturnSurfacePolylines = cutoffedgeList
        End If
        'end cutoff

        If flagCutoff Then ReturnSurfacePolylines = cutoffedgeList
        '-----------render-----
        Dim iiconRad As Double = prj.settings.baseTxtHt / 5

        ' Each polyline is added here, after any trimming, so the trimmed version is what appears
        ' in the drawing.
        For Each poly As sPolylineType In ReturnSurfacePolylines
            ent.addPolyline(poly)
        Next


        Return ReturnSurfacePolylines
    End Function

    ''' <summary>
    ''' Draws a horizontal water line with a water marker at its midpoint across the full width of
    ''' each surface polyline: left water under the first, excavation water under the second, and
    ''' the left water again under a third.
    ''' </summary>
    Friend Function renderWaterLevels(blck As classEntitiesCollection, surfaces As List(Of sPolylineType), indx As Integer, textSize As Double) As List(Of sPolylineType)
        Dim ReturnSurfacePolylines As List(Of sPolylineType)
        Dim halfWaterMarker As Double = textSize * 0.6


        ' Z is the left water level and Zexc the excavation-side level for this stage.
        Dim Lwater As Double = thisSection.Water(0, indx).Z
        Dim Rwater As Double = thisSection.Water(0, indx).Zexc
        Dim CalcModeDifferentWater As Boolean = False
        Dim LcalcWater As Double
        Dim RcalcWater As Double
        ' With walls present, the second surface takes its level from the second water entry
        ' instead of Zexc.
        If thisSection.GetNumberOfWalls > 0 Then
            LcalcWater = thisSection.Water(1, indx).Z
            CalcModeDifferentWater = True
        End If

        Dim LsurfFrontX As Double = surfaces(0).vertex(0).x
        ' maxVertex is used as an index here, so the line ends at the polyline's last point.
        Dim LsurfRearX As Double = surfaces(0).vertex(surfaces(0).maxVertex).x
        Dim frontGRlineL As New slineType(LsurfFrontX, Lwater, LsurfRearX, Lwater, layerName_Water, "ByLayer")
        blck.addLine(frontGRlineL)
        renderElevationMarker(blck, frontGRlineL.getMidPoint, halfWaterMarker, ELEVMARKERSTYLE_WATER_TEXTRIGHT, layerName_Water)

        'right surface
        Dim RsurfFrontX As Double = surfaces(1).vertex(0).x
        Dim RsurfRearX As Double = surfaces(1).vertex(surfaces(1).maxVertex).x
        If CalcModeDifferentWater Then
            Dim frontGRlineR As New slineType(RsurfFrontX, LcalcWater, RsurfRearX, LcalcWater, layerName_Water, "ByLayer")
            blck.addLine(frontGRlineR)
            renderElevationMarker(blck, frontGRlineR.getMidPoint, halfWaterMarker, ELEVMARKERSTYLE_WATER_TEXTRIGHT, layerName_Water)

        Else
            Dim frontGRlineR As New slineType(RsurfFrontX, Rwater, RsurfRearX, Rwater, layerName_Water, "ByLayer")
            blck.addLine(frontGRlineR)
            renderElevationMarker(blck, frontGRlineR.getMidPoint, halfWaterMarker, ELEVMARKERSTYLE_WATER_TEXTRIGHT, layerName_Water)

        End If

        'RrightWall
        If surfaces.Count = 3 Then
            ' Present only when renderSurface returned the right wall's outer surface.
            Dim RRsurfFrontX As Double = surfaces(2).vertex(0).x
            Dim RRsurfRearX As Double = surfaces(2).vertex(surfaces(2).maxVertex).x
            Dim frontGRlineRR As New slineType(RRsurfFrontX, Lwater, RRsurfRearX, Lwater, layerName_Water, "ByLayer")
            blck.addLine(frontGRlineRR)
            renderElevationMarker(blck, frontGRlineRR.getMidPoint, halfWaterMarker, ELEVMARKERSTYLE_WATER_TEXTRIGHT, layerName_Water)
        End If

        Return ReturnSurfacePolylines
    End Function

    ''' <summary>
    ''' Draws the section's boring as a column 17 text heights wide at insertPnt.x. Each soil layer
    ''' is a filled rectangle in its soil colour with the soil name at its top, and the boring name
    ''' goes near baseY.
    ''' </summary>
    Friend Function renderBoring(blck As classEntitiesCollection, ByRef insertPnt As sVertexType, baseTxtHt As Double, ByVal indx As Integer) As sHatchType
        Dim result
        Dim boring As MOD_BoringClass.Boring = arrayRefs.rBorings(thisSection.BoringIndex)
        Dim boring_width As Double = baseTxtHt * 17
        Dim boringInsertPoint As New sVertexType(insertPnt.x, boring.Z)

        Dim currentSeparatorElev As Double = boringInsertPoint.y
        ' Layers are numbered from 1 to Nlayers; this array holds each layer's thickness at the
        ' same index.
        Dim DYlayers(boring.Nlayers + 1) As Double

        ' Thickness is this layer's top minus the next layer's top, and the last layer reaches
        ' baseY. Example: tops 0 and -5 with baseY -80 give 5 and 75.
        For lind As Integer = 1 To boring.Nlayers - 1
            DYlayers(lind) = boring.MyLayers(lind).EL - boring.MyLayers(lind + 1).EL
        Next
        DYlayers(boring.Nlayers) = boring.MyLayers(boring.Nlayers).EL - baseY


        For soillayerIndx As Integer = 1 To boring.Nlayers
            ' The height is negative, so each rectangle hangs down from its layer top.
            Dim soillayerRect As sHatchType = blck.addFilledRectangle(boringInsertPoint.x, boring.MyLayers(soillayerIndx).EL, boring_width, -DYlayers(soillayerIndx), layerName_Walls)
            soillayerRect.isSolid = True
            soillayerRect.drawBoundary = True
            soillayerRect.textureScale = 0.7
            ' Soil RGB colours are mapped to the nearest DXF colour index for the fill.
            soillayerRect.fillColor = getClosestDXFcolorByRGB(Me.arrayRefs.rSoils(boring.MyLayers(soillayerIndx).LayerIndx).Color)

            Dim soillayerTable As New sTable(New sVertexType(boringInsertPoint.x, boring.MyLayers(soillayerIndx).EL), baseTxtHt, boring_width, 1, Me.arrayRefs.rSoils(boring.MyLayers(soillayerIndx).LayerIndx).Name, layerName_Dimensions, 7)
            soillayerTable.drawLines = False
            soillayerTable.clearBack = False

            blck.addTable(soillayerTable)
        Next soillayerIndx

        ' The name sits 1 unit above baseY at twice the text height, centred on the column.
        Dim boringName As New sTextType(boring.Name, boringInsertPoint.x + boring_width / 2, baseY + 1, baseTxtHt * 2)
        boringName.alignment = 10
        blck.addLabel(boringName)

        Return result
    End Function

    ''' <summary>
    ''' Adds a two-column table of fixed label and value rows at insertPnt, on a coloured partly
    ''' transparent background, and returns it.
    ''' </summary>
    Friend Function renderInfoTable(blck As classEntitiesCollection, ByRef insertPnt As sVertexType, txtHt As Double, totalWidth As Integer) As sTable
        Dim returnTbl As New sTable(insertPnt, txtHt, totalWidth, 2, Nothing, layerName_Dimensions, 7)
        returnTbl.backColor = 2
        returnTbl.backAlpha = 150
        returnTbl.addRow(New String() {"Concrete code:", "EC2-German Annex/1.5"})
        returnTbl.addRow(New String() {"Steel Code", "German Kati"})
        returnTbl.addRow(New String() {"Non Linear", "Assumption: ESP"})
        returnTbl.addRow(New String() {"Lorem Ipsum", "Test Values"})
        returnTbl.addRow(New String() {"Some value", "11.2 km/h"})
        returnTbl.addRow(New String() {"Warp Speed", "2.3"})
        returnTbl.addRow(New String() {"Phasers", "Stun"})
        blck.addTable(returnTbl)

        Return returnTbl
    End Function

    ''' <summary>
    ''' Draws a vertical elevation scale from one unit above the project top down to baseY, with a
    ''' tick at each whole unit and a longer, labelled tick every 5 units. Style 0 puts labels and
    ''' title left of the axis, style 1 right of it, and any other style falls back to 0.
    ''' </summary>
    Friend Function renderElevationAxis(ByRef blck As classEntitiesCollection, ByRef insPnt As sVertexType, txtHt As Double, layerName As String, style As Integer) As Object
        If style < 0 Or style > 1 Then style = 0
        Dim result
        ' The extra unit keeps the top tick above the highest ground.
        Dim elevSystemUpperLimit As Double = thisSection.ProjectInfo.Top + 1
        Dim elevSystemLowerLimit As Double = baseY

        Dim axTopPoint As New sVertexType(insPnt.x, elevSystemUpperLimit)
        Dim axBotPoint As New sVertexType(axTopPoint.x, elevSystemLowerLimit)

        Dim elevationAxis As New slineType(axTopPoint, axBotPoint, layerName)
        Dim stripMarkSize As Double = txtHt * 2

        Dim elevAxisTitle As String
        ' The axis title names feet or meters by the project's unit system, and is plain for any
        ' other.
        Select Case getUnitSystem()
            Case sg_data.E_UnitsSystem.Units_US
                elevAxisTitle = "Elevation (feet)"
            Case sg_data.E_UnitsSystem.Units_UK
                elevAxisTitle = "Elevation (meters)"
            Case Else
                elevAxisTitle = "Elevation"
        End Select

        Select Case style

            Case 0
                ' The axis line itself is offset from the tick origin by 0.15 of a long tick, to
                ' the side given by the sign.
                blck.addLine(elevationAxis.calcOffset(-stripMarkSize * 0.15))

                ' Integers from CInt of the top down to CInt of baseY. Example: top 0 and baseY
                ' -20 give ticks at 1 down to -20, with labels at 0, -5, -10, -15 and -20.
                For curY As Integer = CInt(axTopPoint.y) To CInt(axBotPoint.y) Step -1
                    Dim lineLength As Double
                    If curY Mod 5 = 0 Then
                        lineLength = stripMarkSize
                        ' Str adds a leading space for non-negative numbers, so positive labels
                        ' carry a blank before the digits.
                        Dim elevText As New sTextType(Str(curY), axTopPoint.x - txtHt * 0.5, curY - txtHt / 2, txtHt, 0, layerName)
                        elevText.alignment = 11
                        blck.addLabel(elevText)
                    Else
                        lineLength = stripMarkSize / 2
                    End If
                    Dim elevMark As New slineType(axTopPoint.x, curY, axTopPoint.x + lineLength, curY, layerName)
                    blck.addLine(elevMark)
                Next
                ' The title is centred between the top limit and baseY and rotated 90 degrees;
                ' style 1 uses 270 on the other side.
                Dim axTitle As New sTextType(elevAxisTitle, axTopPoint.x - txtHt * 4, axTopPoint.y + (baseY - elevSystemUpperLimit) / 2, txtHt, 90, layerName)
                axTitle.alignment = 10
                blck.addLabel(axTitle)
            Case 1
                blck.addLine(elevationAxis.calcOffset(stripMarkSize * 0.15))
                For curY As Integer = CInt(axTopPoint.y) To CInt(axBotPoint.y) Step -1
                    Dim lineLength As Double
                    If curY Mod 5 = 0 Then
                        lineLength = stripMarkSize
                        Dim elevText As New sTextType(Str(curY), axTopPoint.x + txtHt * 0.5, curY - txtHt / 2, txtHt, 0, layerName)
                        blck.addLabel(elevText)
                    Else
                        lineLength = stripMarkSize / 2
                    End If
                    Dim elevMark As New slineType(axTopPoint.x, curY, axTopPoint.x - lineLength, curY, layerName)
                    blck.addLine(elevMark)
                Next
                Dim axTitle As New sTextType(elevAxisTitle, axTopPoint.x + txtHt * 4.5, axTopPoint.y + (baseY - elevSystemUpperLimit) / 2, txtHt, 270, layerName)
                axTitle.alignment = 10
                blck.addLabel(axTitle)
        End Select

        Return result
    End Function

    ''' <summary>
    ''' Fills the soil below the surfaces with a solid hatch, then splits it at each boring layer
    ''' boundary so each band takes its soil colour. Returns the unsplit outline hatch.
    ''' </summary>
    Friend Function renderGround(blck As classEntitiesCollection, indx As Integer) As sHatchType
        Dim groundH As New sHatchType(layerName_Ground, "ByLayer")
        ' The outline starts at baseY below the first left surface point, so the polygon closes
        ' along the bottom.
        groundH.addVertex(New sVertexType(thisSection.Stages(indx).SurfaceL(0).X, baseY))
        For Each point In thisSection.Stages(indx).SurfaceL
            groundH.addVertex(New sVertexType(point.X, point.Y))
        Next
        ' After the left surface, the outline runs down to the left wall's toe and across the wall
        ' width, then up along the excavation surface.
        groundH.addVertex(New sVertexType(thisSection.Staging(0).MyWall.X, thisSection.Staging(0).MyWall.Top - thisSection.Staging(0).MyWall.L))
        groundH.addVertex(New sVertexType(thisSection.Staging(0).MyWall.X + thisSection.Staging(0).MyWall.W, thisSection.Staging(0).MyWall.Top - thisSection.Staging(0).MyWall.L))
        For Each point In thisSection.Stages(indx).SurfaceR
            groundH.addVertex(New sVertexType(point.X, point.Y))
        Next
        ' With a right wall, the outline also passes under that wall's toe and along its outer
        ' surface before dropping to baseY; otherwise it drops from the excavation surface's last
        ' point.
        If thisSection.UseRightWall Then
            groundH.addVertex(New sVertexType(thisSection.Staging(1).MyWall.X, thisSection.Staging(1).MyWall.Top - thisSection.Staging(1).MyWall.L))
            groundH.addVertex(New sVertexType(thisSection.Staging(1).MyWall.X + thisSection.Staging(1).MyWall.W, thisSection.Staging(1).MyWall.Top - thisSection.Staging(1).MyWall.L))
            For Each point In thisSection.StagesR(indx).SurfaceR
                groundH.addVertex(New sVertexType(point.X, point.Y))
            Next
            groundH.addVertex(New sVertexType(thisSection.StagesR(indx).SurfaceR(thisSection.StagesR(indx).SurfaceR.Length - 1).X, baseY))
        Else
            groundH.addVertex(New sVertexType(thisSection.Stages(indx).SurfaceR(thisSection.Stages(indx).SurfaceR.Length - 1).X, baseY))
        End If

        groundH.closed = True
        groundH.drawBoundary = False
        groundH.isSolid = True

        Dim TFBoring As MOD_BoringClass.Boring = arrayRefs.rBorings(thisSection.BoringIndex)


        ' Base colour is the first layer's soil, or layer 0 if the boring has no layers.
        groundH.fillColor = getClosestDXFcolorByRGB(Me.arrayRefs.rSoils(TFBoring.MyLayers(Math.Min(1, TFBoring.Nlayers)).LayerIndx).Color)
        groundH.color = groundH.fillColor


        Dim allhatchbits As New List(Of sPolylineType)
        allhatchbits.Add(groundH)
        ' Piece 0 is split again at each next layer top and coloured with layer H+1. The other
        ' pieces are coloured with layer H and added as hatches at the start of the next pass or
        ' in the final loop.
        For H As Integer = 1 To TFBoring.Nlayers - 1
            ' Adds the finished pieces from the previous split. On the first pass only the unsplit
            ' outline is in the list, so nothing is added.
            For bits As Integer = 1 To allhatchbits.Count - 1
                Dim newHatch As New sHatchType(allhatchbits(bits))
                newHatch.fillColor = allhatchbits(bits).color
                newHatch.closed = True
                blck.addHatch(newHatch)
            Next


            ' The cutting line spans x -100 to 100 at the top of layer H+1.
            Dim slayercutLine = New slineType(-100, TFBoring.MyLayers(H + 1).EL, 100, TFBoring.MyLayers(H + 1).EL, "0", "ByLayer")
            Dim modHatchBit = allhatchbits(0)
            allhatchbits.Clear()
            allhatchbits = modHatchBit.splitByLine(slayercutLine)
            For bitind = 1 To allhatchbits.Count - 1
                allhatchbits(bitind).color = getClosestDXFcolorByRGB(Me.arrayRefs.rSoils(TFBoring.MyLayers(H).LayerIndx).Color)

            Next
            allhatchbits(0).color = getClosestDXFcolorByRGB(Me.arrayRefs.rSoils(TFBoring.MyLayers(H + 1).LayerIndx).Color)


        Next


        ' Adds whatever pieces remain after the last boundary. With a single layer this is just
        ' the whole outline.
        For AAA As Integer = 0 To allhatchbits.Count - 1
            Dim newHatch As New sHatchType(allhatchbits(AAA))
            newHatch.fillColor = allhatchbits(AAA).color
            newHatch.closed = True
            blck.addHatch(newHatch)

        Next

        Return groundH

    End Function
    '####################Function
    Friend Function renderWallElements(prj As classProject, indx As Integer)
        ' Draws each wall element that belongs to a shown wall and is active at stage indx, or
        ' every such element when inactive supports are to be drawn. Elements that turn on at this
        ' stage are flagged as just activated.
        Dim RElements As Object
        Dim entity As classEntitiesCollection = prj.entities
        If Not thisSection.WallElements Is Nothing Then


            For Each element As MOD_WallElements.WallElement In thisSection.WallElements
                ' And binds tighter than Or: (left-wall element and left wall shown) or
                ' (right-wall element and right wall shown).
                If element.WallIndex = 0 And prj.settings.flagProfileRenderLeftWall Or element.WallIndex = 1 And prj.settings.flagProfileRenderRightWall Then
                    If element.IsActive(indx) Or prj.settings.flagRenderInactiveSupports Then
                        Dim RenderJustActivated As Boolean = False
                        ' Stage 0 has no previous stage, so nothing is just activated there.
                        If indx > 0 Then
                            If Not element.IsActive(indx - 1) And prj.settings.flagRenderJustActivated Then RenderJustActivated = True
                        End If
                        ' The wrapper uses the section the element has at this stage, plus its
                        ' wall's instance and results.
                        Dim renderEnc As New encapWall(arrayRefs.rWallSections(element.WallProperty(indx)), arrayRefs, element.WallProperty(indx), element, thisSection.MyWall(element.WallIndex), thisSection.WallResult(element.WallIndex))
                        renderEnc.render(entity, Me, element.IsActive(indx), RenderJustActivated)
                    End If
                End If


            Next
        End If


        Return RElements
    End Function
    ''' <summary>
    ''' Draws each support as its own block definition and reference, with a label. Supports are
    ''' drawn when active, or always if inactive ones are shown, and only when attached to a shown
    ''' wall or spanning between walls. Cut-off, leaning-wall flag and label position depend on the
    ''' support type and on which walls are shown.
    ''' </summary>
    Friend Function renderSupports(prj As classProject, indx As Integer, ByVal cutOffDist As Double, LwallX As Double, RwallX As Double, ByRef P3 As MOD_3D_Project.Project3D_Deep) As Boolean
        ' Counts every support in the list, drawn or not, so each block name keeps the support's
        ' position in supportsList.
        Dim suppIndx As Integer = 0
        Dim returnVal As Boolean
        Dim textSize As Double = prj.settings.baseTxtHt
        For Each supp As encapSupport In supportsList
            Dim supInsPnt As New sVertexType(supp.thisSupport.X, supp.thisSupport.Z)
            Dim RsupLdisp As Double
            If prj.settings.flagRenderInactiveSupports Or supp.isActive(indx) Then
                Dim RenderJustActivated As Boolean = False
                ' Just activated means active now but not at the previous stage, and only when
                ' that highlighting is enabled; stage 0 never qualifies.
                If indx > 0 And Not supp.isActive(indx - 1) And prj.settings.flagRenderJustActivated Then RenderJustActivated = True
                ' WallIndex plus WallIndexEnd equal to 1, as with one end on wall 0 and the other
                ' on wall 1, lets a spanning support through even when only one wall is shown.
                If supp.thisSupport.WallIndex = 0 And prj.settings.flagProfileRenderLeftWall Or supp.thisSupport.WallIndex = 1 And prj.settings.flagProfileRenderRightWall Or supp.thisSupport.WallIndex + supp.thisSupport.WallIndexEnd = 1 Then

                    Dim distFromWall As Double = 0
                    Dim flagLeaningWall As Boolean = False
                    Dim indexOFwall As Integer
                    ' For props and wall-fixed supports, indexOFwall records which walls are shown
                    ' (2 for both) and distFromWall is the clear distance from the shown wall face
                    ' to the support.
                    If supp.thisSupport.Type = MOD_Supports.SupportType.prop Or supp.thisSupport.Type = MOD_Supports.SupportType.fixedWall Then
                        If prj.settings.flagProfileRenderLeftWall And prj.settings.flagProfileRenderRightWall Then
                            indexOFwall = 2
                        ElseIf prj.settings.flagProfileRenderLeftWall Then
                            indexOFwall = 0
                            ' Left only: the distance from the left wall's right face to the
                            ' support point.
                            distFromWall = supp.thisSupport.X - LwallX
                        ElseIf prj.settings.flagProfileRenderRightWall Then
                            indexOFwall = 1
                            ' Right only: the distance from the support's far end (X plus Lfree)
                            ' to the right wall's left face.
                            distFromWall = RwallX - supp.thisSupport.Lfree - supp.thisSupport.X
                        End If
                        ' The flag is set only when one wall is shown, the support is not attached
                        ' to it, and the support spans both walls, so it is seen from the other
                        ' wall's side.
                        If indexOFwall <> 2 Then
                            If indexOFwall = supp.thisSupport.WallIndex Or supp.thisSupport.WallIndex + supp.thisSupport.WallIndexEnd <> 1 Then
                            Else
                                flagLeaningWall = True
                            End If
                        End If
                    End If

                    Dim block As New classEntitiesCollection

                    ' The suffix keeps the just-activated block apart from the normal one of the
                    ' same support; the block layer follows the support's state.
                    Dim ccType As String = ""
                    If RenderJustActivated Then
                        ccType = "_j"
                        block.blockLayer = layerName_JustActive
                    Else
                        ccType = ""
                        If supp.isActive(indx) Then
                            block.blockLayer = layerName_SupportActive
                        Else
                            block.blockLayer = layerName_SupportInactive
                        End If
                    End If
                    ' The name depends on position and state only, so it repeats from stage to
                    ' stage and is not unique per stage.
                    Dim DEfName As String = "Support_" + suppIndx.ToString + ccType



                    ' The cut-off is reduced by the gap to the wall, so the cut is measured from
                    ' the wall face. Example: cut-off 5 and a support 0.8 from the face give 4.2.
                    Dim retSupport As sBlockReference = supp.render(block, Me, indx, prj.settings.flagRenderJustActivated, cutOffDist - distFromWall, flagLeaningWall, P3)
                    ' When render returns Nothing, no block definition, reference or label is
                    ' added for this support.
                    If retSupport IsNot Nothing Then
                        retSupport.blockName = DEfName
                        prj.addBlockDefinition(DEfName, block)
                        prj.entities.addBlockRef(retSupport)

                        Dim elevMarkerSize As Double = textSize * 0.7
                        Dim supIcon As Double = elevMarkerSize * 2

                        Dim nameInsPnt As sVertexType
                        Dim nameAngle As Double = 0
                        Dim supportHalfHeight As Double = supp.getSupportHeight(Me) / 2
                        Dim rotateName As Boolean = False

                        Dim legDispMark As Double = supp.thisSupport.S
                        Dim nameText As String
                        ' The label shows the spacing S after a slash unless it is 1 or the
                        ' support is wall-fixed. Example: S 2.5 appends "/2.5" using format 0.##.
                        If legDispMark = 1 Or supp.thisSupport.Type = MOD_Supports.SupportType.fixedWall Then
                            nameText = supp.getName(Me)
                        Else
                            nameText = String.Format(supp.getName(Me) + "/{0:0.##}", legDispMark)
                        End If


                        ' Tieback labels go at the cut length along the tieback, below the member,
                        ' and follow its angle. Angles above 90 are turned by 180 degrees and
                        ' right-aligned so the text is not upside down.
                        If supp.thisSupport.Type = MOD_Supports.SupportType.anchored Then
                            Dim A, B As Double
                            Dim tieback_flagPartial As Boolean
                            Dim suppCut_crossLength As Boolean = False
                            ' Called with the cut-off distance here; only its return value is used
                            ' for the label position.
                            Dim cutLength As Double = supp.calcTiebackCutLength(cutOffDist, A, B, tieback_flagPartial, suppCut_crossLength, False)
                            nameInsPnt = supInsPnt.themA_deg(-supp.thisSupport.Angle + 270, cutLength)
                            supportHalfHeight = -supportHalfHeight - elevMarkerSize * 2

                            If legDispMark = 1 Then nameText = supp.getName(Me) Else nameText = String.Format(supp.getName(Me) + "/{0:0.##}", legDispMark)
                            If supp.thisSupport.Angle > 90 Then
                                nameAngle = supp.thisSupport.Angle - 180
                                rotateName = True
                            Else
                                nameAngle = supp.thisSupport.Angle
                            End If

                        ElseIf supp.thisSupport.Type = MOD_Supports.SupportType.fixedEnd Then
                            ' Fixed-end members are labelled at the cut or at Lfree, whichever
                            ' comes first along the member, and right-aligned on wall 1.
                            If supp.thisSupport.WallIndex = 1 Then rotateName = True
                            ' The horizontal cut-off is converted to a length along the member.
                            ' Example: 3 at 60 degrees gives 6, capped by Lfree.
                            Dim rCutOffDistance As Double = Math.Min(Math.Abs(cutOffDist / Math.Cos(Math.PI * supp.thisSupport.Angle / 180)), supp.thisSupport.Lfree)
                            nameInsPnt = supInsPnt.themA_deg(-supp.thisSupport.Angle + 270, rCutOffDistance)
                            If supp.thisSupport.Angle > 90 Then
                                nameAngle = supp.thisSupport.Angle + 180
                                ' The half height is divided by the absolute cosine, which gives
                                ' the vertical depth of the inclined member: at 60 degrees it
                                ' doubles.
                                supportHalfHeight = supportHalfHeight / Math.Abs(Math.Cos(Math.PI * supp.thisSupport.Angle / 180))

                                If indexOFwall <> 2 Then rotateName = True
                            Else
                                nameAngle = supp.thisSupport.Angle
                                supportHalfHeight = supportHalfHeight / Math.Abs(Math.Cos(Math.PI * supp.thisSupport.Angle / 180))

                                If indexOFwall <> 2 Then rotateName = False

                            End If

                        ElseIf supp.thisSupport.Type = MOD_Supports.SupportType.prop Or supp.thisSupport.Type = MOD_Supports.SupportType.fixedWall Then
                            ' Props and wall-fixed supports with one wall shown are labelled at
                            ' the wall face plus the cut or Lfree, whichever is shorter; with both
                            ' walls shown, beside the support icon.
                            If indexOFwall = 0 Then
                                rotateName = True
                                nameInsPnt = New sVertexType(LwallX + Math.Min(cutOffDist, supp.thisSupport.Lfree), supInsPnt.y)
                            ElseIf indexOFwall = 1 Then
                                nameInsPnt = New sVertexType(RwallX - Math.Min(cutOffDist, supp.thisSupport.Lfree), supInsPnt.y)
                            Else
                                nameInsPnt = New sVertexType(supInsPnt.x + supIcon, supInsPnt.y)
                            End If
                        Else
                            ' Any other type is labelled at its insertion point, right-aligned on
                            ' wall 1.
                            If supp.thisSupport.WallIndex = 1 Then rotateName = True
                            nameInsPnt = supInsPnt.clone
                        End If

                        ' The label sits above the member by its half height plus half the marker
                        ' size; tiebacks turned this into a negative offset above.
                        Dim textOffsetY As Double = supportHalfHeight + elevMarkerSize / 2
                        If prj.settings.settingShowSupportLabels Then
                            Dim suppName As New sTextType(nameText, nameInsPnt.x, nameInsPnt.y + textOffsetY, elevMarkerSize, CType(nameAngle, Single), layerName_SupportActive)
                            If rotateName Then suppName.alignment = 11
                            prj.entities.addLabel(suppName)
                        End If
                    End If
                End If
            End If
            suppIndx += 1
            '----------------
        Next
        Return returnVal
    End Function

    ''' <summary>
    ''' Adds an elevation marker at insertionPnt: a horizontal line, a triangle or tick with its
    ''' apex at the point, and the point's elevation as signed text. Water styles add three
    ''' shortening strokes below. The marker and strokes go in as two simple blocks.
    ''' </summary>
    Friend Function renderElevationMarker(ByRef blck As classEntitiesCollection, ByVal insertionPnt As sVertexType, ByVal txtHt As Double, ByVal style As Integer, layerName As String)
        Dim result
        Dim useHatch As Boolean = False
        Dim hatchFill As Boolean = False
        Dim textAlignOnRight As Boolean = False
        Dim drawTriangle As Boolean = True
        ' See the ELEVMARKERSTYLE constants for what each code turns on; an unknown code draws a
        ' plain triangle with the text on the right.
        Select Case style
            Case 1
                hatchFill = True
                textAlignOnRight = True
                useHatch = True
            Case 0
                hatchFill = True
                useHatch = True
            Case 3
                textAlignOnRight = True
            Case 2
            Case 5
                textAlignOnRight = True
                drawTriangle = False
            Case 4
                drawTriangle = False

        End Select

        Dim mark As New sSimpleBlock(layerName, "ByLayer")
        Dim markSize As Double = txtHt * 2.5
        Dim vertA As New sVertexType(insertionPnt.x, insertionPnt.y)
        ' The two upper corners of the triangle lie at plus and minus 45 degrees from the apex at
        ' a distance of 2.5 text heights.
        Dim vertS As sVertexType = vertA.themA_deg(-45, markSize)
        Dim vertD As sVertexType = vertA.themA_deg(45, markSize)
        Dim linS As slineType
        ' The line is extended by 3.5 text heights on the text side so the value sits on it.
        If textAlignOnRight Then
            linS = New slineType(vertS.x - txtHt * 3.5, insertionPnt.y, vertD.x, insertionPnt.y, "0", "ByLayer")
        Else
            linS = New slineType(vertS.x, insertionPnt.y, vertD.x + txtHt * 3.5, insertionPnt.y, "0", "ByLayer")
        End If

        mark.addEntity(linS, False)

        ' Styles without a triangle draw a vertical tick one text height tall, centred on the
        ' point.
        If drawTriangle = False Then mark.addEntity(New slineType(insertionPnt.x, insertionPnt.y - txtHt / 2, insertionPnt.x, insertionPnt.y + txtHt / 2, "0", "ByLayer"), False)
        If drawTriangle Then
            Dim polly As New sPolylineType
            polly.addVertex(vertA)
            polly.addVertex(vertS)
            polly.addVertex(vertD)
            polly.closed = True
            ' Only water styles fill the triangle, with colour index 4, and keep its outline.
            If useHatch Then
                Dim elevHatchFill As New sHatchType(polly)
                If hatchFill Then elevHatchFill.fillColor = 4
                elevHatchFill.drawBoundary = True
                mark.addEntity(elevHatchFill, False)
            End If
            mark.addEntity(polly, False)
        End If

        ' Rounded to two decimals with an explicit sign: 1.234 becomes " +1.23", -2.5 becomes "
        ' -2.50", and zero falls in the first section as " +0.00".
        Dim elevNUMB As New sTextType(String.Format(" {0:'+'0.00;'-'0.00}", Math.Round(insertionPnt.y, 2)), vertA.x + txtHt, vertA.y + txtHt * 0.3, txtHt, 0)
        ' Text-left styles move the value 1.5 text heights left of the apex and right-align it.
        If textAlignOnRight Then
            elevNUMB.insertP.x = vertA.x - txtHt * 1.5
            elevNUMB.alignment = 11
        End If
        mark.addEntity(elevNUMB, False)



        blck.addSimpleBlock(mark)


        ' Strokes lie at 0.33, 0.66 and 1.0 marker sizes below the apex with half-widths 0.7, 0.46
        ' and 0.23 marker sizes. For non-water styles this second block is added with no entities.
        Dim waterLine As New sSimpleBlock(layerName, "ByLayer")
        If hatchFill Then
            Dim markSize2 As Double = markSize * 0.7
            waterLine.addEntity(New slineType(vertA.x - markSize2, vertA.y - markSize * 0.33, vertA.x + markSize2, vertA.y - markSize * 0.33, "0", "ByLayer"), False)
            waterLine.addEntity(New slineType(vertA.x - markSize2 * 0.66, vertA.y - markSize * 0.66, vertA.x + markSize2 * 0.66, vertA.y - markSize * 0.66, "0", "ByLayer"), False)
            waterLine.addEntity(New slineType(vertA.x - markSize2 * 0.33, vertA.y - markSize, vertA.x + markSize2 * 0.33, vertA.y - markSize, "0", "ByLayer"), False)
        End If
        blck.addSimpleBlock(waterLine)

        Return result

    End Function

    ''' <summary>
    ''' Returns the section's Nstages value; callers use it as the upper stage index.
    ''' </summary>
    Friend Function getMaxIndex() As Integer
        Return thisSection.Nstages
    End Function

    ''' <summary>
    ''' Stores the index and always reports True.
    ''' </summary>
    Friend Function setCurrentStageIndex(index As Integer) As Boolean
        currentStageIndex = index
        Return True
    End Function

    Friend Function convDX() As Double
        Return thisSection.ProjectInfo.ConvDX
    End Function

    ''' <summary>
    ''' Scales by the project's ConvDX; convDXtoSmall divides by it, so the two undo each other,
    ''' e.g. with ConvDX 100, 0.6 becomes 60 and back.
    ''' </summary>
    Friend Function convDXtoBig(ByVal m As Double) As Double
        Return m * thisSection.ProjectInfo.ConvDX
    End Function

    Friend Function convDXtoSmall(m As Double) As Double
        Return m / thisSection.ProjectInfo.ConvDX
    End Function

    ''' <summary>
    ''' Returns the project's unit system code, which renderElevationAxis compares with the US and
    ''' UK values to choose its title.
    ''' </summary>
    Friend Function getUnitSystem() As Integer
        Return thisSection.ProjectInfo.UnitSystem
    End Function

End Class
End Namespace
