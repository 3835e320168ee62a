''' <summary>
''' The small SI project that the tests build as the program's start does: one wall section, a
''' named tieback and strut section (the wizard lists them by name), the sand of soil 1 and boring 1
''' made of it from elevation 100, three soil codes, and one empty design section.
''' </summary>
Friend Module TestProjects

    Public Function SandProject(Optional ByVal MyU As Integer = 2, Optional ByVal Sand As MODsoils.Soil = Nothing, Optional ByVal TB As MOD_Tiebacks.Tieback? = Nothing) As MOD_3D_Project.Project3D_Deep
        Dim P3 As New MOD_3D_Project.Project3D_Deep
        MOD_3D_Project.Project3D = P3
        ModMain.nDesignSection = 0
        ModMain.ResetProjectInfo(P3.GeneralInfo, MyU)
        ModMain.SetDefaultMaterials(MyU, P3)
        ReDim P3.WallSections(0)
        MOD_Walls.SetUpDefaultWall(P3.WallSections(0), P3.GeneralInfo, 0, P3)
        ReDim P3.Tiebacks(0)
        P3.Tiebacks(0) = If(TB.HasValue, TB.Value, New MOD_Tiebacks.Tieback With {.Name = "Tieback 1"})
        ReDim P3.Struts(0)
        P3.Struts(0) = New MOD_Struts.Strut With {.Name = "Strut 1"}
        ReDim P3.Soils(1)
        P3.Soils(0) = New MODsoils.Soil
        P3.Soils(1) = If(Sand, New MODsoils.Soil With {.Name = "Sand", .FR = 32, .Gt = 20, .Gd = 19})
        P3.Borings.Add(New MOD_BoringClass.Boring(True))
        Dim B As New MOD_BoringClass.Boring(False)
        B.MyLayers(1).EL = 100
        P3.Borings.Add(B)
        MOD_SoilCodes.Reset_SoilCode(MOD_SoilCodes.SoilCodes)
        ReDim Preserve MOD_SoilCodes.SoilCodes(2)
        MOD_SoilCodes.SoilCodes(1) = MOD_SoilCodes.SoilCodes(0)
        MOD_SoilCodes.SoilCodes(2) = MOD_SoilCodes.SoilCodes(0)
        MOD_SoilCodes.Reset_SoilCode(MOD_SoilCodes.UserSoilCodes)
        MOD_DesignSections.ADD_DesignSectionEmpty(P3.DesignSections, False, P3)
        Return P3
    End Function

    ''' <summary>The sand project with a section built by the wizard without its dialog: ground at 100,
    ''' dig to 88, water at 95, tiebacks at 97 and 93, 6 of embedment.</summary>
    Public Function WizardProject() As MOD_3D_Project.Project3D_Deep
        Dim P3 = SandProject()
        Dim Wiz As New FRM_Wizard(0, 100.0, 88.0, 95.0, New List(Of Double) From {97.0, 93.0}, 2.5, 6.0)
        Return P3
    End Function

    ''' <summary>The sand project with phi 32, gamma 19, its section dug to 97 in front of a gravity wall: a block
    ''' 4 high and 2 wide of the project's concrete (gamma 24) from the ground at 100, registered as the project's
    ''' gravity-wall section and copied to the section's wall as the wizard does.</summary>
    Public Function GravityBlockProject() As MOD_3D_Project.Project3D_Deep
        Dim P3 = SandProject(2, New MODsoils.Soil With {.Name = "Sand", .FR = 32, .gt = 19, .gd = 19})
        Dim DS = P3.DesignSections(0), W As MOD_WallTemplate.WallInstance = DS.Staging(0).MyWall
        MOD_DeepCommandCenter.DeepCommandCenter.HandleVoiceCommandResult(P3, New MOD_DeepSpeech.MyVoiceCommandActionResult("excavate right 3"), P3.DesignSections, 0, 0, False)
        W.UseRT_Wall = True : W.BaseDeltaPercent = 66 : W.L = 4.0
        Dim R As New MOD_RT_WALL.RT_Wall With {.Name = "Block"}
        MOD_RT_WALL.Set_Default_RTwall(R, W, DS.ProjectInfo, P3)
        R.H = 4.0 : R.B = 2.0 : R.Xs = 0 : R.Th = 4.0 : R.Ts = 2.0 : R.Tt = 4.0 : R.Xt = 0
        R.UseKey = False : R.UseBackSlope = False : R.UseFrontSlope = False
        P3.RT_WallSections.Add(R)
        MOD_RT_WALL.Copy_RT_Wall(R, DS.Staging(0).RT_Wal)
        MOD_RT_WALL.Set_RT_WallPath(DS.Staging(0).RT_Wal, W, DS.ProjectInfo, P3)
        Return P3
    End Function

    ''' <summary>An embankment line of P3 along X from 0 to Length (plan Y 0) with the template crest
    ''' El. 105, 10 m wide, 2:1 sides, as Draw Embankment Alignment makes it; not yet in P3.EmbankmentLines.</summary>
    Public Function EmbankmentLine(ByVal P3 As MOD_3D_Project.Project3D_Deep, ByVal Length As Double) As MOD_UtilityLines.UtilityNetwork
        Dim ET As New MOD_EmbankmentTemplate.EmbankmentTemplate With {.NAME = "Embankment section", .TOP_EL = 105, .TAG = P3.GetNextEmbankmentTemplateTag()}
        P3.EmbankmentTemplates.Add(ET)
        Dim U As New MOD_UtilityLines.UtilityNetwork(True)
        U.AddFromSurfaceLineForEmbankment(New ModBorings.SurfaceLine With {.PT = {New ModMain.Dpoint With {.X = 0, .Y = 0}, New ModMain.Dpoint With {.X = Length, .Y = 0}}}, 105, ET, P3.GeneralInfo)
        Return U
    End Function

End Module
