Partial Module ModMain

    ''' <summary>
    ''' The start: the version marker files and the licence check (without a licence the program runs as
    ''' an unlicensed copy under the demo limits), a new project with its default materials (with the RC solver's default codes, bars, sections and members), wall, supports, helical anchor, concrete tunnel lining, waler section, pile settings, geogrid, geotextile, report options,
    ''' soil, boring, the built-in soil codes, one design section and the default plan (perimeters and surfaces), then the main
    ''' window.
    ''' </summary>
    <STAThread>
    Public Sub Main()
        Application.EnableVisualStyles()
        Application.SetCompatibleTextRenderingDefault(False)

        Exdmvrbychkfil()
        Exbtvrbychkfil()
        Exextdmvrbychkfil()
        MOD_DeepEXcloud.DXremoteCheck.GeneralDirectory = ParentDirectory
        If Not MOD_ecense.CheckSoilSpecial() Then VersionDemo = True

        Dim P3 As MOD_3D_Project.Project3D_Deep = Project3D
        ResetProjectInfo(P3.GeneralInfo, eUNIT_SYSTEM.SI)
        MyRCsolver.CreateDefaultProject(eUNIT_SYSTEM.SI, P3)
        MOD_Piles.Reset_PileSettings(eUNIT_SYSTEM.SI)
        ReDim P3.WallSections(0)
        MOD_Walls.SetUpDefaultWall(P3.WallSections(0), P3.GeneralInfo, 0, P3)
        ReDim P3.Tiebacks(0)
        P3.Tiebacks(0) = New MOD_Tiebacks.Tieback With {.Name = "Tieback 1"}
        ReDim P3.Struts(0)
        ' The default strut is a steel member of the shipped section table, in the project's steel.
        P3.Struts(0) = New MOD_Struts.Strut With {.Name = "Strut 1", .BM = New MOD_SteelBeams.SteelBeam With {.E = P3.Steel(0).E, .Fy = P3.Steel(0).Ft(0)}}
        MOD_SteelBeams.GetSteelBeamFromDataBaseNew("W14X48", P3.Struts(0).BM, ReadMetricSteelMemberDatabase, P3.GeneralInfo.UnitSystem, True)
        ReDim P3.Slabs(0)
        P3.Slabs(0) = New MOD_ConcreteSections.ConcreteSection(eUNIT_SYSTEM.SI) With {.Name = "Slab 1"}
        ' A slab section is per unit length of wall (Bf 100 cm): the slab support's spacing is Bf / ConvLD.
        P3.Slabs(0).Update_Section_PropertiesWall(0, 0, True, P3.GeneralInfo)
        ReDim P3.HelicalAnchors(0)
        P3.HelicalAnchors(0) = New MOD_Helical.Helical_Anchor
        P3.Linings.Add(New MOD_Tunnels.reinforcedConcreteLining("Lining 1"))
        ' The default boring's layer uses soil 1 (soil 0 is the boring's empty top entry).
        ReDim P3.Soils(1)
        P3.Soils(0) = New MODsoils.Soil
        P3.Soils(1) = New MODsoils.Soil With {.Name = "Soil 1"}
        MODsoils.ResetSoilsToRankine(P3.Soils(1))
        ' Borings(0) is the empty template; the design section's boring is Borings(1).
        P3.Borings.Add(New MOD_BoringClass.Boring(True))
        P3.Borings.Add(New MOD_BoringClass.Boring())
        MOD_SoilCodes.Set_DefaultSoilCodes(MOD_SoilCodes.SoilCodes)
        MOD_SoilCodes.Reset_SoilCode(MOD_SoilCodes.UserSoilCodes)
        MOD_DesignSections.ADD_DesignSectionEmpty(P3.DesignSections, False, P3)
        ' The boring starts at the section's ground (the wall top).
        P3.Borings(1).MyLayers(1).EL = P3.DesignSections(0).Staging(0).MyWall.Top
        MOD_Draw2DPlan.SetDefault3D(P3.DesignSections(0), P3)
        P3.UpdateAllInModel(True)
        nDesignSection = 0
        MOD_Wales.SetDefaultWales(P3.WaleSections, P3)
        ' the analysis checks: timber design codes, and the default tieback's strand tendon (4 strands of
        ' 1.4 cm2, 1860 MPa) and grout body (15 cm, safety factor 2) that its capacities come from
        MOD_TimberDesign.SetUpTimberDesignCodes()
        With P3.Tiebacks(0) : .Nstrands = 4 : .Afree = 5.6 : .Fy = 1860 : .Dfix = 15 : .FSgeo = 2 : End With
        MOD_Geogrids.GeoGrids = {New MOD_Geogrids.GeoGrid}
        MOD_Geogrids.Geotextiles = {New MOD_Geogrids.Geotextile}

        MyMainForm = New FormMainNew
        Application.Run(MyMainForm)
    End Sub

End Module
