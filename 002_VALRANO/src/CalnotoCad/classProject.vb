' Holds one CAD drawing project built from a linked design project and regenerates its drawing on
' demand. A caller links the design data with importDeepXproject, picks a section and stage, then
' calls render with a view type. render rebuilds the entity collection and loads layers and fonts
' from the settings. It then draws the current stage, or every stage in a grid, through the
' current section's view-specific render methods, and can add layout viewports sized from a DXF
' template. The settings object, current section index and viewType are shared state read by these
' steps, and draw paints the result with blocks and dimensions layered over the base drawing.
Imports System.Linq
Imports DeepEx2
Imports Project3D

Namespace CalnotoCad

Friend Class classProject
    Inherits baseClassProject
    Friend deepXlink As deepXprojectClass
    Friend currentSectionIndex As Integer
    Friend settings As New classProjectSettings

    ''' <summary>
    ''' Values for viewType and for render's setViewType; each selects a different section render
    ''' method and viewport layout in render.
    ''' </summary>
    Friend Const VIEW_TYPE_SIDE = 0
    Friend Const VIEW_TYPE_TOP = 1
    Friend Const VIEW_TYPE_PROFILE = 2
    Friend Const VIEW_TYPE_PRESSURE = 3
    ''' <summary>
    ''' Read by render in pressure view: the amount by which it exceeds settingCutOffDistance,
    ''' floored at zero, becomes extra horizontal space per column.
    ''' </summary>
    Friend renderedDiagramsWidth As Double = 0
    Friend viewType As Integer = VIEW_TYPE_SIDE


    Sub New(_name As String)
        name = _name


        ' Every new project starts with one filled viewport named exportViewport in color 6,
        ' registered through the base class.
        Dim viewport As New sViewport("exportViewport")
        viewport.color = 6
        viewport.displayFilled = True
        addViewport(viewport)

    End Sub

    ''' <summary>
    ''' The parameter shadows the field of the same name, so the object passed in is the one
    ''' applied. render calls this right after creating a fresh entity collection so these flags
    ''' reach it.
    ''' </summary>
    Friend Sub applySettings(ByRef settings As classProjectSettings)
        entities.settingDimensionTextInline = settings.settingDimensionTextInline
        entities.settingVertTextAlwaysHorizontal = settings.settingVertTextAlwaysHorizontal
        entities.settingVertTextAutoRotate = settings.settingVertTextAutoRotate
    End Sub

    ''' <summary>
    ''' Needs importDeepXproject to have run first; currentSectionIndex is not range-checked, so it
    ''' must lie between 0 and getMaxSectionIndex.
    ''' </summary>
    Friend Function getCurrentSection() As encapDesignSection
        Return deepXlink.designSections(currentSectionIndex)
    End Function

    ''' <summary>
    ''' Returns -1 when the design project has no sections.
    ''' </summary>
    Friend Function getMaxSectionIndex() As Integer
        Return deepXlink.designSections.Count - 1
    End Function

    ''' <summary>
    ''' Replaces any earlier link with a fresh design project built over the given shared arrays;
    ''' currentSectionIndex is left as it is.
    ''' </summary>
    Friend Function importDeepXproject(ByRef globalArrays As globalArrayReferenceClass) As deepXprojectClass
        deepXlink = New deepXprojectClass(globalArrays)
    End Function
    Friend Function setCurrentSection(ByVal index As Integer) As Boolean
        ' After switching sections, the section's own stored stage index is written back through
        ' setCurrentSectionStage, so each section keeps its own stage selection.
        currentSectionIndex = index
        setCurrentSectionStage(getCurrentSection.currentStageIndex)
    End Function
    Friend Function setCurrentSectionStage(ByVal index As Integer) As Boolean
        getCurrentSection.currentStageIndex = index
    End Function
    Friend Function getParentDirectory() As String
        Return deepXlink.refs.rParentDirectory
    End Function

    ''' <summary>
    ''' Writes to both settings and the live entities so the choice survives render, which rebuilds
    ''' entities and re-applies settingDefaultFontFamily when no custom font is used.
    ''' </summary>
    Friend Function setDefaultFont(ByVal fontFamilyName As String)
        settings.settingDefaultFontFamily = fontFamilyName
        entities.defaultFontFamily = fontFamilyName
    End Function


    ''' <summary>
    ''' The left flag only counts together with the right one: both set give 2, right alone gives 1,
    ''' left alone or neither gives 0.
    ''' </summary>
    Friend Function getWallsToDraw() As Integer
        If settings.flagProfileRenderLeftWall And settings.flagProfileRenderRightWall Then
            Return 2
        Else
            If settings.flagProfileRenderRightWall Then
                Return 1
            Else
                Return 0
            End If
        End If
    End Function

    ''' <summary>
    ''' Builds documents folder + TemporaryFilesDirectory + special folder + "\" + name + extension.
    ''' When no file is there it returns a fixed marker path rather than Nothing, so callers test
    ''' for existence again, as render does with IO.File.Exists.
    ''' </summary>
    Friend Function getFilenameInFolder(ByVal name As String, ByVal specialfolderName As String, ByVal extension As String) As String
        Dim rootDirectory As String = GetDeepEXDocumentsFolder() & "\"
        Dim filesDirectoryPath As String = rootDirectory & TemporaryFilesDirectory & specialfolderName
        Dim t As String = filesDirectoryPath & "\" & name & extension
        If IO.File.Exists(t) Then
            Return t
        Else
            Return "\\not found\\"
        End If
    End Function

    Friend Function getDirList(ByVal folderName As String, ByVal onlySetupItems As Boolean) As List(Of String)
        Dim rootDirectory As String = GetDeepEXDocumentsFolder() & "\"
        Dim ret As New List(Of String)

        ' Folder names are matched case-insensitively; any name other than dxftemplates yields an
        ' empty list.
        Select Case folderName.ToLower

            Case "dxftemplates"

                Dim filesDirectoryPath As String = rootDirectory & TemporaryFilesDirectory & "DXFtemplates"
                ' Creates the template folder on first use so GetFiles does not fail on a missing
                ' directory.
                System.IO.Directory.CreateDirectory(filesDirectoryPath)


                Dim dirList() As String = System.IO.Directory.GetFiles(filesDirectoryPath, "*.dxf")
                For i As Integer = 0 To dirList.Length - 1
                    If onlySetupItems Then
                        ' A template counts as set up only when a sidecar file named like the .dxf
                        ' plus .xml exists, which is the name getFilenameInFolder looks up with
                        ' the .dxf.xml extension.
                        If System.IO.File.Exists(dirList(i) & ".xml") Then
                            ret.Add(dirList(i))
                        End If
                    Else
                        ret.Add(dirList(i))
                    End If

                Next

            Case Else


        End Select
        Return ret
    End Function
    Public Overrides Sub draw(ByRef surf As Graphics)
        ' The base drawing comes first, then blocks, linear and angular dimensions, so the
        ' dimensions paint over the geometry.
        MyBase.draw(surf)

        entities.drawSimpleBlocks(surf, prState)
        entities.drawLinearDimensions(surf, prState)
        entities.drawAngularDimensions(surf, prState)
    End Sub
    ''' <summary>
    ''' Rebuilds the whole drawing for the current section. It resets entities, layers and blocks,
    ''' works out column and row sizes, renders either the current stage or every stage in a grid,
    ''' and optionally adds layout viewports. All view-specific drawing comes from the current
    ''' section's render methods writing into Me.
    ''' </summary>
    Friend Function render(ByVal setViewType As Integer, ByVal keepLayers As Boolean, ByRef P3 As Project3D_Deep) As Boolean

        Dim vpWidth As Double

        Dim vpHeight As Double
        Dim resizeViewports As Boolean
        Dim columns As Integer
        Dim vpColumn As Integer

        Dim rowCount As Integer
        Dim modelExtentHeight As Double
        Dim overlayWidth As Double
        Dim modelExtentWidth As Double

        ' Runs with the previous viewType, before setViewType is stored and before entities is
        ' replaced, so anything it adds to the old collection is dropped by the reset below.
        If viewType = VIEW_TYPE_PRESSURE Then
            getCurrentSection.renderPressuresView(Me, 0, P3)
        End If
        ' Kept before the collection is replaced so that keepLayers can carry the existing layer
        ' set over.
        Dim oldLayers As Collection = entities.layers

        entities = New classEntitiesCollection()

        applySettings(settings)

        If settings.settingFlagUseCustomFont Then
            entities.addPrivateFont(ParentDirectory & "TXTdata\DxfRes\ARCHITEC.ttf")
        Else
            setDefaultFont(settings.settingDefaultFontFamily)
        End If

        blockDefinitions.Clear()


        If keepLayers Then
            entities.layers = oldLayers
        Else
            ' Layer definitions are picked by the project's name, not by the view type being
            ' rendered; unknown names fall back to the default file.
            Select Case name
                Case "dxfViewTop"
                    initLayersFromFile(entities, ParentDirectory & "TXTdata\DxfRes\LAYERDEF\LAYERDEF_TOP.txt")
                Case "dxfViewProfile"
                    initLayersFromFile(entities, ParentDirectory & "TXTdata\DxfRes\LAYERDEF\LAYERDEF_PROFILE.txt")
                Case "dxfViewPressure"
                    initLayersFromFile(entities, ParentDirectory & "TXTdata\DxfRes\LAYERDEF\LAYERDEF_PRESSURES.txt")
                Case Else
                    initLayersFromFile(entities, ParentDirectory & "TXTdata\DxfRes\LAYERDEF\LAYERDEF_default.txt")
            End Select
        End If

        viewType = setViewType

        ' The code treats heights as negative going down. With Top 0 and Bottom -20,
        ' modelExtentTop is 1.5, modelHeight is -21.5 and modelExtentHeight is -23.65, which later
        ' moves rows downward.
        Dim modelExtentTop As Double = getCurrentSection.thisSection.ProjectInfo.Top + 1.5
        Dim overlayHeight As Double = settings.baseTxtHt
        Dim modelHeight As Double = getCurrentSection.thisSection.ProjectInfo.Bottom - modelExtentTop


        modelExtentWidth = getCurrentSection.thisSection.ProjectInfo.Right - getCurrentSection.thisSection.ProjectInfo.Left 'wider than complete stage footprint area
        modelExtentHeight = modelHeight * 1.1

        ' Reduces to twice the cut-off plus 40 text heights; for example, a cut-off of 5 and a
        ' text height of 0.25 give 20. The side view replaces this below.
        Dim columnWidth As Double = settings.settingCutOffDistance * 2 + 3 * overlayHeight * 5 + overlayHeight * 5 + overlayHeight * 20


        Dim tpSet As templateSettings
        Dim useTemplate As Boolean = settings.settingUseTemplate


        Dim leftPressDiagramPos As Double

        resetViewports()

        tpSet = New templateSettings

        If settings.settingUseTemplate Then

            Dim TemplateFile As String = getFilenameInFolder(settings.settingTemplateName, "DXFtemplates", ".dxf.xml")

            Dim tpLink As New templateSettings
            Dim unitScaleFactor As Double = 1
            If IO.File.Exists(TemplateFile) Then
                tpSet = tpLink.importFromXML(TemplateFile)

                Dim vpHtForTextOps As Double = settings.baseTxtHt * settings.scaleToBaseTextHtFactor * 5
                Dim baseUnitFactorForTextOps As Double = settings.baseTxtHt * 1000 / settings.scaleToBaseTextHtFactor
                ' Template sizes are converted from their creation units. Units 0 divide by 1000
                ' (by 304.8 when UnitSystem is 1), and units 1 divide by 12 (by about 39.37 when
                ' UnitSystem is 2). The result is then scaled by
                ' baseTxtHt*1000/scaleToBaseTextHtFactor. For example, width 400 in units 0,
                ' UnitSystem 0, text height 0.25 and factor 100 give 400/1000*2.5 = 1.
                If tpSet.creationUnits = 0 Then
                    unitScaleFactor = 1000
                    If GeneralInfo.UnitSystem = 1 Then
                        unitScaleFactor = unitScaleFactor * 0.3048
                    End If
                ElseIf tpSet.creationUnits = 1 Then
                    unitScaleFactor = 12
                    If GeneralInfo.UnitSystem = 2 Then
                        unitScaleFactor = unitScaleFactor * 3.2808399
                    End If
                End If



                vpWidth = tpSet.viewportWidth / unitScaleFactor * baseUnitFactorForTextOps
                vpHeight = tpSet.viewportHeight / unitScaleFactor * baseUnitFactorForTextOps
            Else
                ' Without the template file, useTemplate is cleared and vpWidth and vpHeight stay
                ' 0, so no template layout or viewports follow.
                useTemplate = False
            End If

        End If

        ' The top view never renders all stages, so its columns value stays 0 and it always takes
        ' the single-stage path below.
        Select Case viewType
            Case VIEW_TYPE_SIDE
                resizeViewports = settings.settingDsRenderAllStages
                columns = settings.settingDsColumns

                ' The side view sizes its column from the model's own width plus 40 text heights
                ' instead of the cut-off formula.
                columnWidth = getCurrentSection.thisSection.ProjectInfo.Right - getCurrentSection.thisSection.ProjectInfo.Left + overlayHeight * 40
            Case VIEW_TYPE_TOP
                resizeViewports = False
            Case VIEW_TYPE_PROFILE
                resizeViewports = settings.settingProfileRenderAllStages
                columns = settings.settingProfileColumns
            Case VIEW_TYPE_PRESSURE

                resizeViewports = settings.settingPressureRenderAllStages
                columns = settings.settingPressureColumns
                leftPressDiagramPos = Math.Max(renderedDiagramsWidth - settings.settingCutOffDistance, 0)

        End Select

        If useTemplate Then
            If settings.settingSingleViewport Or resizeViewports = False Then
                ' Here a template page holds a single row: the row height becomes the taller of
                ' model and template (the more negative value), and the column is at least as wide
                ' as the template.
                modelExtentHeight = Math.Min(modelExtentHeight, -vpHeight)
                columnWidth = Math.Max(columnWidth, vpWidth)
                vpColumn = columns
            Else


                ' VB's \ rounds both operands to whole numbers first: a template height of 50 with
                ' modelExtentHeight -23.65 gives 50 \ 24 = 2 rows per page.
                rowCount = vpHeight \ -modelExtentHeight


                ' This is the leftover page height after those rows, 50 - 2*23.65 = 2.7, later
                ' inserted as a gap between pages. It is computed before rowCount is forced to at
                ' least 1.
                overlayWidth = vpHeight - rowCount * Math.Abs(modelExtentHeight)

                If rowCount = 0 Then rowCount = 1
                ' Columns per page; one viewport is then placed per row (vpColumn 1), each
                ' covering a whole page.
                columns = vpWidth \ (columnWidth + leftPressDiagramPos)
                If columns = 0 Then columns = 1
                vpColumn = 1


            End If
        End If

        ' Single-stage path: only the section's current stage is drawn, at the model's own
        ' coordinates.
        If resizeViewports = False Then
            Select Case viewType
                Case VIEW_TYPE_SIDE
                    getCurrentSection.render(Me, getCurrentSection.currentStageIndex, P3)

                Case VIEW_TYPE_TOP
                    getCurrentSection.renderTopView(Me, getCurrentSection, settings.settingNumElementsWallView, P3)
                Case VIEW_TYPE_PROFILE
                    getCurrentSection.renderProfile(Me, getCurrentSection.currentStageIndex, P3)
                Case VIEW_TYPE_PRESSURE
                    getCurrentSection.renderPressuresView(Me, getCurrentSection.currentStageIndex, P3)
            End Select

        Else
            Dim vpStepDirection As Integer
            Dim vpStepRow As Integer
            ' The starting count is chosen so the short row ends up last. With 3 columns and 5
            ' stages (GetNumberOfStages 4), 5 Mod 3 = 2 gives 1, so stages 4 and 3 fill a row
            ' before the first wrap.
            Dim visibleVpsCount As Integer = columns - (getCurrentSection.thisSection.GetNumberOfStages + 1) Mod columns
            Dim tVisibleVpsCount As Integer = getCurrentSection.thisSection.GetNumberOfStages
            Dim viewportsPerColumn As Integer = tVisibleVpsCount \ columns
            Dim viewportsPerColumnWithTemplate As Integer = columns * rowCount


            Dim viewDisplacementX As Double
            Dim viewDisplacementY As Double
            ' Stages are drawn from last to first, each at the origin after shifting what is
            ' already drawn. Within a row everything moves right one column; on a wrap it moves
            ' back columns-1 to the left and one row down. The 5-stage example ends with stages 0,
            ' 1 and 2 in the top row and 3 and 4 below, with stage 0 at the origin.
            For i As Integer = tVisibleVpsCount To 0 Step -1

                If visibleVpsCount < columns Then
                    vpStepDirection = 1
                    vpStepRow = 0
                Else
                    vpStepDirection = -(columns - 1)
                    vpStepRow = 1
                    visibleVpsCount = 0
                    If settings.settingSingleViewport = False And useTemplate Then
                        ' When a template page's worth of stages (columns*rowCount) is complete,
                        ' existing content also drops by the leftover page height so that pages
                        ' stay apart.
                        If (i + 1) Mod viewportsPerColumnWithTemplate = 0 Then
                            entities.moveAll(0, -overlayWidth, 0)

                        End If
                    End If
                End If


                'display from ABC downtream -> i = last index, decreasing (and moving to the left to render the icon with the maximum width)
                Select Case viewType
                    Case VIEW_TYPE_SIDE
                        entities.moveAll(columnWidth * vpStepDirection, modelExtentHeight * vpStepRow, 0)
                        getCurrentSection.render(Me, i, P3)
                        viewDisplacementX = getCurrentSection.thisSection.ProjectInfo.Left
                        viewDisplacementY = getCurrentSection.thisSection.ProjectInfo.Top
                    Case VIEW_TYPE_PROFILE
                        entities.moveAll(columnWidth * vpStepDirection, modelExtentHeight * vpStepRow, 0)
                        getCurrentSection.renderProfile(Me, i, P3)

                        ' The label sits at the cut-off distance left of zero, shifted by
                        ' Staging(1).MyWall.X when the right wall is drawn.
                        viewDisplacementX = -settings.settingCutOffDistance
                        If settings.flagProfileRenderRightWall Then
                            viewDisplacementX = viewDisplacementX + getCurrentSection.thisSection.Staging(1).MyWall.X
                        End If
                        viewDisplacementY = getCurrentSection.thisSection.ProjectInfo.Top

                    Case VIEW_TYPE_PRESSURE
                        entities.moveAll((columnWidth + leftPressDiagramPos) * vpStepDirection, modelExtentHeight * vpStepRow, 0)
                        getCurrentSection.renderPressuresView(Me, i, P3)

                        viewDisplacementX = -settings.settingCutOffDistance
                        If settings.flagProfileRenderRightWall Then
                            viewDisplacementX = viewDisplacementX + getCurrentSection.thisSection.Staging(1).MyWall.X
                        End If
                        viewDisplacementY = getCurrentSection.thisSection.ProjectInfo.Top
                End Select
                ' Each label is added right after its stage is rendered so that later shifts move
                ' it with that stage; the name comes from Staging(0), indexed by stage.
                Dim vpName As String = getCurrentSection.thisSection.Staging(0).S(i).Name
                Dim vpLabel As New sTextType(vpName, viewDisplacementX, viewDisplacementY, overlayHeight * 4, 0, "0", "ByLayer")

                entities.addLabel(vpLabel)


                visibleVpsCount += 1
            Next
        End If



        ' Layout viewports are only added when a template was loaded.
        If settings.settingDrawViewports And useTemplate Then
            Dim vpStartX As Double
            Dim vpStartY As Double

            Select Case viewType

                Case VIEW_TYPE_SIDE
                    ' Centres the model horizontally in its column; the Y formula likewise splits
                    ' the difference between row height and model height.
                    vpStartX = getCurrentSection.thisSection.ProjectInfo.Left - (columnWidth - modelExtentWidth) / 2

                    vpStartY = modelExtentTop - (-modelExtentHeight - modelHeight) / 2
                Case VIEW_TYPE_TOP
                Case VIEW_TYPE_PROFILE
                    vpStartX = -settings.settingCutOffDistance - (columnWidth - settings.settingCutOffDistance * 2) / 2
                    If settings.flagProfileRenderRightWall Then
                        vpStartX = vpStartX + getCurrentSection.thisSection.Staging(1).MyWall.X
                    End If

                    vpStartY = modelExtentTop - (-modelExtentHeight - modelHeight) / 2

                Case VIEW_TYPE_PRESSURE
                    vpStartX = -settings.settingCutOffDistance + leftPressDiagramPos - (columnWidth + leftPressDiagramPos - settings.settingCutOffDistance * 2) / 2
                    If settings.flagProfileRenderRightWall Then
                        vpStartX = vpStartX + getCurrentSection.thisSection.Staging(1).MyWall.X + leftPressDiagramPos
                    End If

                    vpStartY = modelExtentTop - (-modelExtentHeight - modelHeight) / 2
            End Select

            Dim row As Integer = 0
            Dim col As Integer = 0
            Dim rowHt As Double = 0
            Dim vpNumber = 1

            ' Row step for viewports: the more negative of model row height and template height.
            Dim modelExtentRowHeight As Double = Math.Min(modelExtentHeight, -vpHeight)


            Dim numVps As Integer = getCurrentSection.thisSection.GetNumberOfStages

            Dim vpStartYforTemplate As Double

            ' With paging, numVps becomes pages minus one. For 12 stages (GetNumberOfStages 11), 3
            ' columns and 2 rows, 11 \ 6 = 1, so the loop below exits after its second viewport.
            ' In single-viewport mode numVps stays the stage count, giving one viewport per stage.
            If settings.settingSingleViewport = False Then
                vpStartYforTemplate = (rowCount - 1) * modelExtentHeight - overlayWidth / 2

                If rowCount <> 0 Then
                    numVps = numVps \ (columns * rowCount)
                Else
                    numVps = 1
                End If
            End If

            If resizeViewports Then
                For i As Integer = getCurrentSection.thisSection.GetNumberOfStages To 0 Step -1


                    Dim vp As New sViewport("layout_" & CStr(vpNumber))

                    If viewType = VIEW_TYPE_PRESSURE And settings.settingSingleViewport = False Then
                        If settings.flagProfileRenderRightWall Then

                            vp.setViewportByPointAndSize(New sVertexType(vpStartX + leftPressDiagramPos * (col + 0.5) - columnWidth,
                                                            vpStartYforTemplate + rowHt + vpStartY, 0), vpWidth, vpHeight)
                        Else
                            vp.setViewportByPointAndSize(New sVertexType(-columnWidth + vpStartX + leftPressDiagramPos * (col + 1) + (columnWidth * columns - vpWidth) / 2,
                                                                vpStartYforTemplate + rowHt + vpStartY, 0), vpWidth, vpHeight)
                        End If
                    Else
                        ' Non-pressure views step right by columnWidth per column;
                        ' leftPressDiagramPos is 0 outside the pressure view, so its term drops
                        ' out.
                        vp.setViewportByPointAndSize(New sVertexType(columnWidth * col + vpStartX + leftPressDiagramPos * (col - 1),
                                                                vpStartYforTemplate + rowHt + vpStartY, 0), vpWidth, vpHeight)
                    End If


                    vp.color = 6
                    vp.displayFilled = True
                    vp.exportableAsLayout = True
                    vp.displayName = True

                    viewports.Add(vp.name, vp)


                    col = col + 1
                    ' vpColumn is 1 when paging, so each page viewport goes on its own row,
                    ' stepped down by modelExtentRowHeight.
                    If col >= vpColumn Then
                        col = 0
                        row = row + 1
                        rowHt = modelExtentRowHeight * row
                    End If
                    If vpNumber > numVps Then
                        Exit For
                    End If
                    vpNumber = vpNumber + 1
                Next
            Else
                ' Without per-stage viewports, one viewport covers a single column and model row,
                ' placed at column 0 and row 0 and centred the same way as the side view.
                Dim vp As New sViewport("layout_" & CStr(vpNumber))


                vp.setViewportByPointAndSize(New sVertexType(columnWidth * col + getCurrentSection.thisSection.ProjectInfo.Left - (columnWidth - modelExtentWidth) / 2,
                                                                        modelExtentHeight * row + modelExtentTop - (-modelExtentHeight - modelHeight) / 2, 0), columnWidth, -modelExtentHeight)
                vp.color = 6
                vp.displayFilled = True
                vp.exportableAsLayout = True
                vp.displayName = True

                viewports.Add(vp.name, vp)


            End If
        End If


    End Function
End Class

End Namespace
