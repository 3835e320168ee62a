' Sets up a plan-view drawing control for one design section. The constructor centres the view on
' the section's first-stage wall, styles the axes and grid of myG, and fills TBC_Stages with one
' tab per stage. When the control shows the project plan and the map source type is 1,
' InitBasicGmapParam configures the GMP map and mouse events go through it; otherwise the
' control's own mouse events are used. A press is converted from pixels to plan coordinates and
' handed to DetectPlan_MouseDown together with the SEL_ fields.
Imports DeepEx2.DeepEx_Calcs

Imports DeepEx2.DEEPEXMembers

Imports DeepEx2.DeepEx_Calcs.DeepEx_BEAM_ANALYSIS

Imports VALRANO.MOD_Spring_Indicators
Imports TopoMarkMapProjections.Projections
Imports VALRANO.MOD_3D_Project
Imports GMap.NET.MapProviders

Partial Public Class FRM_DrawPlanNew
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Pixel offsets of the plot origin from the control's top-left corner; FRM_DrawPlan_MouseDown
    ''' subtracts them before dividing by SCLP.
    ''' </summary>
    Public MyXo As Integer = 60
    Public MyYo As Integer = 60
    Public MyXsp As Integer = 40
    Public MyYsp As Integer = 40
    Public ShowLetters As Boolean = True
    ' Contruction Stage
    ''' <summary>
    ''' A value of -1 in these selection fields means nothing is selected.
    ''' </summary>
    Public SEL_T As Integer = -1 'Type of selection
    Public SEL_N As Integer = -1 ' Item Number
    Public SEL_i As Integer = -1 'Stage or direction
    Public Sel_j As Integer = -1 'Panel
    ' Current Mouse Position
    Public MouseCurX As Double
    Public MouseCurY As Double
    ' Mouse Initial Position When Needs Dragging
    ' of Wales eg...
    Public ItmsM As Integer
    ''' <summary>
    ''' While True, a left press does not start a new hit test in FRM_DrawPlan_MouseDown.
    ''' </summary>
    Public Object_Dragging As Boolean = False
    Dim tempFooting As New MOD_Footings.Footing(False)
    Dim tempStrut3D As New MOD_Struts3D.Strut3DD(False, Project3D)
    Dim tempAnchor3D As New MOD_Anchors3D.Anchor3D(False, Project3D)
    Dim tempWaleSeg As New MOD_Wales3D.WaleSegment(False, Nothing)
    Dim tempLINE As New ModBorings.SurfaceLine
    Dim tempLineIsVisible As Boolean = False
    'MAPS
    Dim tempGMPPT As New List(Of GMap.NET.PointLatLng)
    Dim tempGMAPLineIsVisible As Boolean = False
    Dim Gmaps As New MOD_MapReferences.MapReference
    Dim tempPTS As New List(Of MOD_Draw2DPlan.NODE)
    Dim TopoGraphController As New MOD_TopoPointConnector.TopoPointConnectorDS
    Private WithEvents MyTimer As New System.Windows.Forms.Timer
    ''' <summary>
    ''' Time counted while the left button is held; a left press starts MyTimer only when this is
    ''' zero or less.
    ''' </summary>
    Public TimeMousePressed As Double = 0
    Public TimeMousePressedDragLimit As Double = 300
    Friend SensorGraphController As New MOD_SensorConnectorDS.SensorConnectorDS
    Friend InclinoGraphController As New MOD_InclinoGraphController.InclinoGraphContainerList
    Dim StationTemplate As New List(Of MOD_SubwayAlignment.StationTemplate)
    Dim tempStation As New MOD_SubwayAlignment.StationTemplate
    Dim coordinatesSelection As Integer = 0

    Public Numberstring As String = ""
    Public comasign As Double = -1
    Private CartesianValues As New List(Of Integer)
    Private CartesianNumbers As New List(Of Integer)
    Private SubwayZ As Double = 0
    Private SubwayX As Double = 0
    Private SubwayY As Double = 0
    Dim TempSubwayLine As New MOD_SubwayAlignment.SubwayAlignment

    'Figure 2D EditorAnd Polylines Ribbon Variables
    Dim SubPoints As Integer = 0
    Dim alignmenttype As Integer = 0
    Dim showpoints As Boolean = False
    Dim stations As Integer = 0
    Dim controllpressed As Boolean = False
    Dim selectedpoint As Integer = -1

    ''' <summary>
    ''' nSectionCur1 picks the entry of Project3D.DesignSections to draw; IsProjectPlan1 selects the
    ''' whole-project plan, which sizes the stage tabs by GEN3D_MaxNoOfStages and may use the map.
    ''' </summary>
    Public Sub New(nSectionCur1 As Integer, IsProjectPlan1 As Boolean)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        nSectionCur = nSectionCur1
        ' Add any initialization after the InitializeComponent() call.
        IsProjectPlan = IsProjectPlan1

        ' Centres the view horizontally on the middle of the stage 0 wall (X plus half of W) and
        ' vertically at its Y.
        MyXc = MOD_3D_Project.Project3D.DesignSections(nSectionCur).Staging(0).MyWall.X + MOD_3D_Project.Project3D.DesignSections(nSectionCur).Staging(0).MyWall.W / 2
        MyYc = MOD_3D_Project.Project3D.DesignSections(nSectionCur).Staging(0).MyWall.Y
        ' SCLP is pixels per plan unit, so 10 means one plan unit spans 10 pixels; SCL1 starts
        ' with the same value.
        SCLP = 10
        SCL1 = SCLP

        myG.MinorGridPenY = New Pen(Color.Black)
        myG.MajorGridPenY = New Pen(Color.Black)
        myG.MinorGridPenX = New Pen(Color.Black)
        myG.MajorGridPenX = New Pen(Color.Black)

        myG.XaxisPen = New Pen(Color.Black)
        myG.YaxisPen = New Pen(Color.Black)

        myG.TickSizeX = 10
        myG.TickSizeXmin = 5
        myG.TickSizeY = 10
        myG.TickSizeYmin = 5

        myG.UseMajorTickX = True
        myG.UseMajorTickY = True

        ' Y increases upward on screen, matching the Ymax minus offset conversion in the mouse
        ' handler.
        myG.ReverseY = True

        iStage = Project3D.DesignSections(nSectionCur).StageCur
        Dim Stgs As Integer
        ' Gives the temporary wale segment a one-element IsActive array, index 0 only.
        ReDim tempWaleSeg.IsActive(0)
        Stgs = Project3D.DesignSections(nSectionCur).GetNumberOfStages
        If IsProjectPlan1 Then
            ' With map source type 1, GMP_MouseDown is attached to both the map and this control,
            ' so a press is handled wherever it lands.
            If MOD_3D_Project.Project3D.MapRef.MapSourceType = 1 Then
                InitBasicGmapParam()
                IsGMAP = True
                AddHandler GMP.MouseMove, AddressOf Me_Move
                AddHandler GMP.MouseClick, AddressOf Mouse_Click
                AddHandler Me.MouseDown, AddressOf GMP_MouseDown
                AddHandler GMP.MouseDown, AddressOf GMP_MouseDown
            Else

                AddHandler Me.MouseMove, AddressOf Me_Move
                AddHandler Me.MouseDown, AddressOf FRM_DrawPlan_MouseDown
                AddHandler Me.MouseClick, AddressOf Mouse_Click
            End If

        Else

            AddHandler Me.MouseMove, AddressOf Me_Move
            AddHandler Me.MouseDown, AddressOf FRM_DrawPlan_MouseDown
            AddHandler Me.MouseClick, AddressOf Mouse_Click
        End If

        TopoGraphController.StoreGraphs = False

        ' The project plan spans all sections, so the tab count is the largest stage count in the
        ' project rather than this section's.
        If IsProjectPlan Then Stgs = GEN3D_MaxNoOfStages(Project3D)
        For k = 1 To Stgs
            Me.TBC_Stages.TabPages.Add("Stage " & k)
        Next
        ' Tab k-1 is labelled Stage k, so a current stage index of 2 selects the tab Stage 3.
        TBC_Stages.SelectedIndex = iStage
        SetFirstTimeG = True
    End Sub
    ''' <summary>
    ''' Acts only for the project plan. TabPages.Count is re-read on every pass, so each added tab
    ''' raises the bound for later indices; if any tab was added, the last tab becomes selected.
    ''' </summary>
    Friend Sub UpdateTBCStages()
        Dim found As Boolean
        If IsProjectPlan Then
            Dim maxno As Integer = GEN3D_MaxNoOfStages(Project3D)
            For i = 1 To maxno
                If i > TBC_Stages.TabPages.Count - 1 Then
                    TBC_Stages.TabPages.Add("Stage " & i)
                    found = True
                End If
            Next
            If found Then
                TBC_Stages.SelectedIndex = TBC_Stages.TabPages.Count - 1
            End If
        End If
    End Sub

    ''' <summary>
    ''' Repeats the constructor's grid and scale defaults, then configures GMP: left-button drag
    ''' pans, zoom is limited to 1 through 100 and starts at 18, and the map fills the control.
    ''' </summary>
    Private Sub InitBasicGmapParam()
        SCLP = 10
        SCL1 = SCLP

        myG.MinorGridPenY = New Pen(Color.Black)
        myG.MajorGridPenY = New Pen(Color.Black)
        myG.MinorGridPenX = New Pen(Color.Black)
        myG.MajorGridPenX = New Pen(Color.Black)

        myG.XaxisPen = New Pen(Color.Black)
        myG.YaxisPen = New Pen(Color.Black)

        myG.TickSizeX = 10
        myG.TickSizeXmin = 5
        myG.TickSizeY = 10
        myG.TickSizeYmin = 5

        myG.UseMajorTickX = True
        myG.UseMajorTickY = True

        myG.ReverseY = True

        iStage = Project3D.DesignSections(nSectionCur).StageCur
        ReDim tempWaleSeg.IsActive(0)
        GMP.DragButton = MouseButtons.Left

        GMP.MapProvider = GMapProviders.TryGetProvider(Project3D.MapRef.MapProvider)
        GMP.MaxZoom = 100
        GMP.MinZoom = 1
        GMP.Zoom = 18
        ' Rotates the map by the negative of the project's reference angle RefTheta.
        GMP.Bearing = -Project3D.MapRef.RefTheta

        GMP.Dock = DockStyle.Fill
        GMP.MapProvider = GMapProviders.TryGetProvider(Project3D.MapRef.MapProvider)
        ' Centres the map on the project's reference latitude and longitude.
        GMP.Position = New GMap.NET.PointLatLng(Project3D.MapRef.RefLatitude, Project3D.MapRef.RefLongitude)
        GMP.Visible = True
    End Sub

    Private Sub FRM_DrawPlan_MouseDown(sender As Object, e As MouseEventArgs)
        ' Pixel to plan conversion: with Xmin 0, MyXo 60 and SCLP 10, a press at pixel x 160 gives
        ' X = 10; with Ymax 50 and MyYo 60, pixel y 160 gives Y = 40 because Y is reversed.
        Dim X As Double = myG.Xmin + (e.X - MyXo) / SCLP
        Dim Y As Double = myG.Ymax - (e.Y - MyYo) / SCLP
        ' A middle press stores the plan point under the cursor in InitialX and InitialY.
        If e.Button = MouseButtons.Middle Then
            InitialX = X
            InitialY = Y
        End If

        If e.Button = MouseButtons.Left Then
            If TimeMousePressed <= 0 Then MyTimer.Start()
        End If

        ' Any exception raised during selection detection is caught and discarded, so the handler
        ' returns normally.
        Try
            If Not Object_Dragging And e.Button = MouseButtons.Left Then
                ' Hit-tests the pressed plan point for the current stage against the project's
                ' buildings and section data, passing the SEL_ fields that describe the selection.
                DetectPlan_MouseDown(iStage, X, Y, Project3D.Buildings, Project3D.DesignSections(nSectionCur).ProjectInfo, SEL_T, SEL_N, SEL_i, Sel_j, False, nSectionCur, MouseCur, Project3D)
                If SEL_T >= 0 Then
                End If
            End If
        Catch ex As Exception
        End Try

    End Sub

End Class
