Imports VALRANO.calnotoCad

Public Class Plan3DTests

    ' Job: the 3D wizard sets a design section on the ground model. The ground is flat at 100 and
    ' the wall top at 98, so the wall, the stage surfaces and the supports rise by 2; the soil
    ' layers and the water stay where the borings put them.
    <Fact>
    Public Sub SectionIsSetOnTheGroundModel()
        Dim P3 As New MOD_3D_Project.Project3D_Deep
        MOD_3D_Project.Project3D = P3
        ModMain.nDesignSection = 0
        ModMain.ResetProjectInfo(P3.GeneralInfo, 2)
        MOD_SoilCodes.Reset_SoilCode(MOD_SoilCodes.UserSoilCodes)
        MOD_DesignSections.ADD_DesignSectionEmpty(P3.DesignSections, False, P3)
        Dim DS As MOD_DesignSectionClass.DesignSection = P3.DesignSections(0)
        DS.Staging(0).MyWall.X = 50
        DS.Staging(0).MyWall.Y = 50
        DS.Staging(0).MyWall.Top = 98
        DS.Supports.Add(New MOD_Supports.Support With {.Z = 95})
        Dim S0 As MOD_StageClass.Stage = DS.Staging(0).S(0)
        Dim SurfaceY As Double = S0.SurfaceL(0).Y
        Dim WaterZ As Double = S0.Water.Z

        Dim Ground As New MOD_Surfaces3D.Surface3D
        Ground.TopoPoints = New TopoPointCollection
        For Each c In {New Double() {0, 0}, New Double() {100, 0}, New Double() {100, 100}, New Double() {0, 100}, New Double() {30, 60}}
            Ground.TopoPoints.Points.Add(New sVector3(c(0), c(1), 100))
        Next
        Ground.SetSurfaceDTMwithoutGrid()

        MOD_3D_Wizard.WizardDeepEX3D.MoveDesignSectionForTopoGround(DS, Ground.GetDtm(), P3)

        Assert.Equal(100.0, DS.Staging(0).MyWall.Top, 9)
        Assert.Equal(SurfaceY + 2, S0.SurfaceL(0).Y, 9)
        Assert.Equal(97.0, DS.Supports(0).Z, 9)
        Assert.Equal(WaterZ, S0.Water.Z, 9)
    End Sub

    ' Job: the suggested slab and basement of an imported building (metric project). The tables
    ' are in feet (slab 1.5, 2, 3, 5 ft up to 50, 90, 150, 250 ft high; basement 0, 10, 24, 35 ft
    ' up to 20, 90, 150, 250 ft), so in metres they are divided by 3.2808: a 30 m high building
    ' (98 ft) gets a 0.9 m slab and a 7.32 m (24 ft) basement.
    <Fact>
    Public Sub SuggestedSlabAndBasementOfAMetricBuildingAreInMetres()
        Dim MyI As MODprojectInfo.ProjectInformation
        ModMain.ResetProjectInfo(MyI, 2)
        Dim B As New MOD_ExtrudedStructure.ExtrudedStructure With {.BaseEL = 100, .TopEL = 130}
        Assert.Equal(0.9, B.SuggestedSlabThickness(MyI), 9)
        Assert.Equal(24.0 / 3.280839895013123, B.SuggestedBasementHeight(MyI), 9)
    End Sub

    ' Job: marking the buildings to assess for damage, those within the search distance 10 of a wall.
    ' The wall runs from (0, 0) to (100, 0): a building 5 past its end (105, 0) and one 5 off its middle
    ' (50, 5) are assessed, one 40 off its middle (50, 40) is not.
    <Fact>
    Public Sub BuildingsNearAWallAreAssessed()
        Dim P3 As New MOD_3D_Project.Project3D_Deep
        ReDim P3.NODES(1)
        P3.NODES(1).X = 100
        Dim WP As New MOD_WallPerimeters.WallPerimeter(False, P3)
        WP.SEGS.Add(New MOD_WallPerimeters.WallSegment("S0") With {.N1 = 0, .N2 = 1})
        P3.WallPerimeters.Add(WP)
        For Each XY In {(105, 0), (50, 5), (50, 40)}
            P3.ExtrudedStructures.Add(New MOD_ExtrudedStructure.ExtrudedStructure With {.AveLocation = New MOD_Draw2DPlan.NODE With {.X = XY.Item1, .Y = XY.Item2}})
        Next
        P3.SetExtrudedStructuresWithinSearchDistance(10.0)
        Assert.Equal({True, True, False}, P3.ExtrudedStructures.Select(Function(S) S.DamageAnalysisMode <> 0))
    End Sub

    ' Job: File > Merge design sections from project. The merged project's second section is linked
    ' to its first; merged after this project's one section, they become sections 1 and 2, and the
    ' second stays linked to the first of them, section 1.
    <Fact>
    Public Sub MergedLinkedSectionStaysLinkedToItsMergedParent()
        Dim P = TestProjects.SandProject()
        MOD_Wales.SetDefaultWales(P.WaleSections, P)
        MOD_DesignSections.ADD_DesignSectionEmpty(P.DesignSections, False, P)
        P.DesignSections(1).LinkToDesignSection = True
        P.DesignSections(1).LinkIndex = 0
        Dim P3 = TestProjects.SandProject()
        MOD_Wales.SetDefaultWales(P3.WaleSections, P3)
        P3.MergeOtherProject2D(P)
        Assert.Equal(3, P3.DesignSections.Length)
        Assert.Equal(1, MOD_DesignSections.GetMyDSparent(P3.DesignSections, 2))
    End Sub

End Class
