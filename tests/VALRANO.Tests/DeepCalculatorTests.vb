Imports VALRANO.MOD_DesignSectionClass

Public Class DeepCalculatorTests

    ' A small SI project (as in DesignSectionTests): one wall section, one sand and boring 1 of it,
    ' the default soil codes and one empty design section.
    Private Shared Function NewProject() As MOD_3D_Project.Project3D_Deep
        Return TestProjects.SandProject()
    End Function

    ' Job: the cubic spline of the cross-section tools (Splines, MOD_DeepCommandCenter.AddCrossSection.vb), whose
    ' end slopes come from a Cholesky solve. Points on the line y = 2x + 1 give every knot slope
    ' 2, so the spline is the line itself between the knots and 0 outside them.
    <Fact>
    Public Sub SplineThroughPointsOfALineIsThatLine()
        Dim S As New Splines(New Double() {0, 1, 2, 3}, New Double() {1, 3, 5, 7})
        Assert.Equal(4.0, CDbl(S.SplineValue(1.5)), 5)
        Assert.Equal(5.0, CDbl(S.SplineValue(2.0)), 5)
        Assert.Equal(1.5, CDbl(S.SplineValue(0.25)), 5)
        Assert.Equal(0.0, CDbl(S.SplineValue(4.0)), 9)
    End Sub

    ' Job: the wall stiffness handed to the nonlinear model (MOD_Walls.GetWallEI). A soldier-pile
    ' wall of steel beams (E 200,000 MPa, Ixx 1,000 cm4) at 2 m centres has EI = E Ixx / S =
    ' 200e6 kPa x 1e-5 m4 / 2 m = 1,000 kN m2 per metre of wall.
    <Fact>
    Public Sub SoldierPileWallStiffnessIsBeamStiffnessOverSpacing()
        Dim P3 As MOD_3D_Project.Project3D_Deep = NewProject()
        Dim W As MOD_Walls.Wall = P3.WallSections(0)
        W.WallType = 0
        W.WallTypeClassIndex = 0
        W.S = 2.0
        W.Beam.Ixx = 1000.0
        W.SteelMatIndex = 0
        P3.Steel(0).E = 200000.0
        Dim DS As DesignSection = P3.DesignSections(0)
        Assert.Equal(1000.0, MOD_Walls.GetWallEI(P3, W, 0, P3.Concrete, P3.Steel, DS), 6)
    End Sub

    ' Job: the warnings of an axisymmetric (shaft) section (MOD_Warnings.Warnings_Axisymmetric). A
    ' sheet-pile shaft in hoop compression gets standard warning 95 with the compression as its
    ' value and the advice to change the wall type; a plane-strain section gets none.
    <Fact>
    Public Sub SheetPileShaftInHoopCompressionIsWarned()
        Dim P3 As MOD_3D_Project.Project3D_Deep = NewProject()
        Dim DS As DesignSection = P3.DesignSections(0)
        P3.WallSections(0).WallType = 1
        DS.Staging(0).Wres.HoopMinAll = -50
        Dim STW(97) As MOD_Warnings.Warning
        For i As Integer = 0 To 97
            STW(i) = New MOD_Warnings.Warning With {.Description = "W" & i & ": ", .Subject = "Shaft"}
        Next
        Dim W As New List(Of MOD_Warnings.Warning)

        DS.ShapeType = ShapeType.PlaneStrain
        MOD_Warnings.Warnings_Axisymmetric(DS, 0, W, STW, P3)
        Assert.Empty(W)

        DS.ShapeType = ShapeType.Axisymmetric
        MOD_Warnings.Warnings_Axisymmetric(DS, 0, W, STW, P3)
        Assert.Single(W)
        Assert.StartsWith("W95: Wall type cannot resist axisymmetric compression", W(0).Description)
        Assert.Equal(-50.0, CDbl(W(0).Value), 9)
        Assert.Equal(-1, W(0).StageNo)
        Assert.StartsWith("Change wall type", W(0).ValueRec)
    End Sub

    ' Job: the analysis of a design section (Calculate, DeepCalculator.CalculateALLnew) on the
    ' new section with its default sheet-pile wall, dug by text commands to 2 and then 4 below
    ' the ground at 100 (Sand: phi 32, dry gamma 19 above the water at the wall toe, Ka =
    ' tan^2(29) = 0.3073, Kp = 1/Ka). Free earth cantilever of stage 2: zero shear y = H sqrt(Ka) /
    ' (sqrt(Kp) - sqrt(Ka)) = 1.774 below the dig, Mmax = gamma (Ka (H + y)^3 - Kp y^3) / 6 =
    ' 129.8 kN-m/m; the top deflection is the
    ' moment area about the top of the wall above the zero-moment point over EI (E 200,000 MPa x
    ' Ixx 100 cm4/m = 200 kN-m2/m), in cm. The required wall is the lightest sheet pile of the
    ' section table whose stress check passes: PZ 22 (107 kg/m2, 973 cm3/m).
    <Fact>
    Public Sub CantileverSheetPileWallStagesMatchTheFreeEarthSolution()
        Dim P3 As MOD_3D_Project.Project3D_Deep = NewProject()
        Dim DS As DesignSection = P3.DesignSections(0)
        DS.AddStage(P3)
        DS.AddStage(P3)
        For n As Integer = 1 To 2
            Dim Cmd As New MOD_DeepSpeech.MyVoiceCommandActionResult("excavate right " & (2 * n))
            MOD_DeepCommandCenter.DeepCommandCenter.HandleVoiceCommandResult(P3, Cmd, P3.DesignSections, 0, n, False)
        Next
        Dim Log As New TextBox With {.Multiline = True}
        MOD_DeepCalculator.DeepCalculator.CalculateALLnew(P3, Nothing, DS, Log, Log, 0, Nothing, 0, Nothing, True, False)

        Dim R = DS.Staging(0).Wres
        Dim Ka As Double = Math.Tan((45 - 16) * Math.PI / 180) ^ 2, Kp As Double = 1 / Ka, H As Double = 4, g As Double = 19
        Dim y As Double = H * Math.Sqrt(Ka) / (Math.Sqrt(Kp) - Math.Sqrt(Ka))
        Dim Mmax As Double = g * (Ka * (H + y) ^ 3 - Kp * y ^ 3) / 6
        Dim iMax As Integer = 0
        For i As Integer = 0 To R.Nd
            If Math.Abs(R.M(i, 2)) > Math.Abs(R.M(iMax, 2)) Then iMax = i
        Next
        Assert.Equal(Mmax, Math.Abs(R.M(iMax, 2)), Mmax * 0.01)
        Assert.Equal(96 - y, R.EL(iMax), 0.35)

        Dim z0 As Double = H + H / ((Kp / Ka) ^ (1 / 3.0) - 1), Area As Double = 0, nz As Integer = 10000
        For k As Integer = 0 To nz - 1
            Dim z As Double = (k + 0.5) * z0 / nz
            Area += Math.Max(g * (Ka * z ^ 3 - Kp * Math.Max(z - H, 0) ^ 3) / 6, 0) * z * z0 / nz
        Next
        Assert.Equal(Area / 200 * 100, Math.Abs(R.dx(0, 2)), Area / 200 * 100 * 0.03)

        Assert.True(DS.ReqWall_IsDetermined(0))
        Assert.Equal("PZ 22", DS.ReqWall(0).Sheet.Designation)
    End Sub

    ' The wizard's section is analysed in every stage it builds: ground at 100, one tieback at 98,
    ' dig to 96. Its wall stands in each stage, so each dug stage has moments; the tieback holds
    ' the wall once it is installed and carries nothing before.
    <Fact>
    Public Sub WizardTiebackSectionIsAnalysedInEveryStage()
        Dim P3 As MOD_3D_Project.Project3D_Deep = NewProject()
        P3.Tiebacks(0).Name = "Tieback 1"
        P3.Struts(0).Name = "Strut 1"
        Dim Wiz As New FRM_Wizard(0, 100.0, 96.0, 94.0, New List(Of Double) From {98.0}, 2.5, 4.0)
        Dim DS As DesignSection = P3.DesignSections(0)
        Dim Log As New TextBox With {.Multiline = True}
        MOD_DeepCalculator.DeepCalculator.CalculateALLnew(P3, Nothing, DS, Log, Log, 0, Nothing, 0, Nothing, True, False)

        Dim R = DS.Staging(0).Wres, SP As MOD_Supports.Support = DS.Supports(0)
        Assert.Equal(3, DS.GetNumberOfStages())
        For n As Integer = 1 To 3
            Assert.True(DS.Staging(0).S(n).AnyWallIsActive)
            Dim Mmax As Double = Enumerable.Range(0, R.Nd + 1).Max(Function(i) Math.Abs(R.M(i, n)))
            Assert.True(Mmax > 1.0, "stage " & n & " has no moments")
        Next
        Assert.False(SP.IsActive(1))
        Assert.Equal(0.0, CDbl(SP.Fx(1)), 9)
        Assert.True(SP.IsActive(3))
        Assert.True(Math.Abs(CDbl(SP.Fx(3))) > 1.0)
    End Sub

    ' Job: the soil code's partial factors in the analysis (licensed copy), as Soil codes and
    ' factors sets the stage: the start's soil (phi 30, dry gamma 18) dug 4 m, free-earth
    ' cantilever. EC7 2007 DA-1 Comb. 2 takes tan(phi) / 1.25 (phi 24.79, Ka 0.4091, Kp 2.4442):
    ' y = 4 sqrt(Ka) / (sqrt(Kp) - sqrt(Ka)) = 2.769, M = 18 (Ka 6.769^3 - Kp y^3) / 6 = 225.0
    ' kN-m/m; "Default" (no factors: Ka 1/3, Kp 3, y 2) gives 144.0.
    <Fact>
    Public Sub SoilCodeFactorsReachTheWallMoment()
        Dim P3 = TestProjects.SandProject(2, New MODsoils.Soil With {.Name = "Soil 1"})
        MOD_SoilCodes.Set_DefaultSoilCodes(MOD_SoilCodes.SoilCodes)
        Dim DS As DesignSection = P3.DesignSections(0), ST = DS.Staging(0).S(0), Was As Boolean = ModMain.VersionDemo
        MOD_DeepCommandCenter.DeepCommandCenter.HandleVoiceCommandResult(P3, New MOD_DeepSpeech.MyVoiceCommandActionResult("excavate right 4"), P3.DesignSections, 0, 0, False)
        ST.SoilCode_Use = True
        Try
            ModMain.VersionDemo = False
            For Each C In {(Code:=2, CodeCase:=1, M:=225.0), (Code:=0, CodeCase:=0, M:=144.0)} ' EC7, 2007 / DA-1, Comb. 2; Default / Service
                ST.SoilCode_Index = C.Code
                ST.SoilCode_Case = C.CodeCase
                MOD_DeepCalculator.DeepCalculator.CalculateALLnew(P3, Nothing, DS, New TextBox, New TextBox, 0, Nothing, 0, Nothing, True, False)
                Dim R = DS.Staging(0).Wres
                Assert.Equal(C.M, Enumerable.Range(0, R.Nd + 1).Max(Function(i) Math.Abs(R.M(i, 0))), C.M * 0.01)
            Next
        Finally
            ModMain.VersionDemo = Was
        End Try
    End Sub

    ' The steel section tables that the wall and strut designs search: W14X48 of the US table
    ' (inches) read into an SI project is the W360X72 of the metric table: Ixx 484 in4 = 484 x
    ' 2.54^4 = 20,146 cm4, A 14.1 in2 = 91.0 cm2, d 13.8 in = 35.05 cm; the section read back from
    ' the project file is the same.
    <Fact>
    Public Sub SteelSectionTablesGiveTheSectionInTheProjectUnits()
        Dim US As New MOD_SteelBeams.SteelBeam, SI As New MOD_SteelBeams.SteelBeam
        Assert.True(MOD_SteelBeams.GetSteelBeamFromDataBaseNew("W14X48", US, False, 2, True))
        Assert.True(MOD_SteelBeams.GetSteelBeamFromDataBaseNew("W360X72", SI, True, 2, True))
        For Each BM In {US, SI}
            Assert.Equal(484 * 2.54 ^ 4, BM.Ixx, 484 * 2.54 ^ 4 * 0.001)
            Assert.Equal(14.1 * 2.54 ^ 2, BM.A, 0.1)
            Assert.Equal(13.8 * 2.54, BM.D, 0.01)
        Next
        Assert.False(MOD_SteelBeams.GetSteelBeamFromDataBaseNew("W99X1", SI, True, 2, True))

        ' and the section is kept in the project file
        Dim sb As New System.Text.StringBuilder
        Using w = System.Xml.XmlWriter.Create(sb)
            MOD_XML.WriteSteelBeamToXML(SI, w, "Beam", "0")
        End Using
        Dim Doc As New System.Xml.XmlDocument
        Doc.LoadXml(sb.ToString)
        Dim Back As New MOD_SteelBeams.SteelBeam
        MOD_XML.ReadSteelBeamFromXML(Back, Doc.DocumentElement)
        Assert.Equal("W360X72", Back.DES)
        Assert.Equal(SI.Ixx, Back.Ixx, 9)
    End Sub

    ' Job: surcharges on the wall in the analysis (DeepCalculator.CalculateALLnew). Two loads on
    ' the wall of the section dug to 96: the first reaches from 100 down to 30, below the toe of the
    ' wall (40), and finds no node there; the second pushes 10 kPa on the wall from 98 to 96. The
    ' second one is on the wall whatever the first: 10 kPa at 97.
    <Fact>
    Public Sub WallSurchargeAfterOneBelowTheWallToeIsStillApplied()
        Dim P3 = TestProjects.SandProject(2, New MODsoils.Soil With {.Name = "Sand", .FR = 32, .C = 0, .gt = 19, .gd = 19})
        Dim DS As DesignSection = P3.DesignSections(0)
        DS.AddStage(P3)
        MOD_DeepCommandCenter.DeepCommandCenter.HandleVoiceCommandResult(P3, New MOD_DeepSpeech.MyVoiceCommandActionResult("excavate right 4"), P3.DesignSections, 0, 1, False)
        Dim X As Double = DS.Staging(0).MyWall.X, One As Integer = 1
        MOD_DeepCommandCenter.DeepCommandCenter.AddNewWallSurcharge(DS, One, X, 100.0, X, 30.0, 0.0, 5.0, 0)
        MOD_DeepCommandCenter.DeepCommandCenter.AddNewWallSurcharge(DS, One, X, 98.0, X, 96.0, 0.0, 10.0, 0)
        MOD_DeepCalculator.SkipRedesignRoutines = True
        Try
            MOD_DeepCalculator.DeepCalculator.CalculateALLnew(P3, Nothing, DS, New TextBox, New TextBox, 0, Nothing, 0, Nothing, True, False)
        Finally
            MOD_DeepCalculator.SkipRedesignRoutines = False
        End Try

        Dim R = DS.Staging(0).Wres
        Dim i As Integer = Array.FindIndex(R.EL, Function(e) Math.Abs(e - 97.0) < 0.001)
        Assert.Equal(10.0, R.QpresI(i, 1), 3)
    End Sub

    ' Job: the Schnabel (1982) apparent pressures of the analysis (Drive_PressureMethod 16) in an
    ' SI project: the sand dug 4 m, the diagram's plateau between its 20 percent triangles is
    ' 25 H psf with H in feet, 25 x 0.04788 kPa / 0.3048 m = 3.927 kPa per metre of height, so
    ' 15.709 kPa at H = 4 on the driving (left) side.
    <Fact>
    Public Sub SchnabelApparentPressureIsTwentyFiveHpsfInSIUnits()
        Dim P3 As MOD_3D_Project.Project3D_Deep = NewProject()
        Dim DS As DesignSection = P3.DesignSections(0)
        DS.AddStage(P3)
        DS.AddStage(P3)
        For n As Integer = 1 To 2
            MOD_DeepCommandCenter.DeepCommandCenter.HandleVoiceCommandResult(P3, New MOD_DeepSpeech.MyVoiceCommandActionResult("excavate right " & (2 * n)), P3.DesignSections, 0, n, False)
        Next
        For n As Integer = 0 To 2
            DS.Staging(0).S(n).Drive_PressureMethod = 16
        Next
        MOD_DeepCalculator.DeepCalculator.CalculateALLnew(P3, Nothing, DS, New TextBox, New TextBox, 0, Nothing, 0, Nothing, True, False)

        Dim R = DS.Staging(0).Wres
        Dim i As Integer = Enumerable.Range(0, R.Nd + 1).First(Function(j) Math.Abs(R.EL(j) - 98.2) < 0.001)
        Dim q As Double = 25 * 0.04788026 / 0.3048 * 4
        Assert.Equal(q, CDbl(R.SpLI(i).R(2)), 0.01)
        Assert.Equal(q, CDbl(R.SpLJ(i).R(2)), 0.01)
    End Sub

    ' Job: the AASHTO temporary-works pressures (Drive_PressureMethod 14) with the peak given as
    ' a factor times the dig depth (Drive_KaTrap_UseHdefinition), as FHWA_PRESSURES takes it: the
    ' wizard's section, ground at 100, one tieback at 98, dug to 96; factor 5 gives a plateau of
    ' 5 x 4 = 20 kPa on the driving side (the peak stayed 0: no pressure above the dig).
    <Fact>
    Public Sub AashtoPressuresWithTheUserHeightFactorReachTheirPeak()
        Dim P3 As MOD_3D_Project.Project3D_Deep = NewProject()
        Dim Wiz As New FRM_Wizard(0, 100.0, 96.0, 94.0, New List(Of Double) From {98.0}, 2.5, 4.0)
        Dim DS As DesignSection = P3.DesignSections(0), n As Integer = DS.GetNumberOfStages()
        For Each S As MOD_StageClass.Stage In DS.Staging(0).S
            S.Drive_PressureMethod = 14 : S.Drive_KaTrap_UseHdefinition = True : S.Drive_TwoStep_RM1 = 5.0
        Next
        MOD_DeepCalculator.DeepCalculator.CalculateALLnew(P3, Nothing, DS, New TextBox, New TextBox, 0, Nothing, 0, Nothing, True, False)
        Dim R = DS.Staging(0).Wres
        Assert.Equal(96.0, R.EL(R.iExc(n)), 6)
        Assert.Equal(20.0, Enumerable.Range(0, R.iExc(n) + 1).Max(Function(i) CDbl(R.SpLI(i).R(n))), 6)
    End Sub

    ' Job: a horizontal line load on the wall in the free earth cantilever (Place_LineLoadQ): 10
    ' kN/m at El. 98.8, which is a wall node, on the sand dug 4 m to El. 96 adds its moment
    ' 10 x 2.8 = 28 kN-m/m at the excavation level, once.
    <Fact>
    Public Sub WallLineLoadOnANodeActsOnce()
        Dim Mexc(1) As Double
        For k As Integer = 0 To 1
            Dim P3 As MOD_3D_Project.Project3D_Deep = NewProject()
            Dim DS As DesignSection = P3.DesignSections(0)
            DS.AddStage(P3)
            DS.AddStage(P3)
            For n As Integer = 1 To 2
                MOD_DeepCommandCenter.DeepCommandCenter.HandleVoiceCommandResult(P3, New MOD_DeepSpeech.MyVoiceCommandActionResult("excavate right " & (2 * n)), P3.DesignSections, 0, n, False)
            Next
            If k = 1 Then DS.AddNewWallLineLoad(DS.Staging(0).Wres.x, 98.8, 0, 10.0, 2)
            MOD_DeepCalculator.DeepCalculator.CalculateALLnew(P3, Nothing, DS, New TextBox, New TextBox, 0, Nothing, 0, Nothing, True, False)
            Dim R = DS.Staging(0).Wres
            Assert.Equal(96.0, R.EL(R.iExc(2)), 6)
            Assert.Contains(98.8, Enumerable.Range(0, R.Nd + 1).Select(Function(j) Math.Round(R.EL(j), 6)))
            Mexc(k) = R.M(R.iExc(2), 2)
        Next
        Assert.Equal(28.0, Mexc(1) - Mexc(0), 3)
    End Sub

    ' Job: a horizontal line load on the wall between nodes (Place_LineLoadQ) goes to the nearer
    ' node. The sand dug 4 m to El. 96 has wall nodes 0.3 apart from the top (100, 99.7 ... 99.1,
    ' 98.8): 10 kN/m at the top adds 10 x 4 = 40 kN-m/m at the excavation level and at El. 99.05
    ' 10 x 3.1 = 31 (each went to the node below: 37 and 28).
    <Fact>
    Public Sub WallLineLoadGoesToTheNearerNode()
        Dim Z() As Double = {100.0, 99.05}, Expected() As Double = {40.0, 31.0}
        For j As Integer = 0 To 1
            Dim Mexc(1) As Double
            For k As Integer = 0 To 1
                Dim P3 As MOD_3D_Project.Project3D_Deep = NewProject()
                Dim DS As DesignSection = P3.DesignSections(0)
                MOD_DeepCommandCenter.DeepCommandCenter.HandleVoiceCommandResult(P3, New MOD_DeepSpeech.MyVoiceCommandActionResult("excavate right 4"), P3.DesignSections, 0, 0, False)
                If k = 1 Then DS.AddNewWallLineLoad(DS.Staging(0).Wres.x, Z(j), 0, 10.0, 0)
                MOD_DeepCalculator.DeepCalculator.CalculateALLnew(P3, Nothing, DS, New TextBox, New TextBox, 0, Nothing, 0, Nothing, True, False)
                Dim R = DS.Staging(0).Wres
                Assert.Equal(96.0, R.EL(R.iExc(0)), 6)
                Mexc(k) = R.M(R.iExc(0), 0)
            Next
            Assert.Equal(Expected(j), Mexc(1) - Mexc(0), 3)
        Next
    End Sub

    ' A soil change of the active pressure (VAR 5: Ka set to 0.5 on the driving side, stage 0) on
    ' the sand dug 4 m reaches the free-earth cantilever: Kp = tan^2(61) = 3.2546, y = 4 sqrt(Ka) /
    ' (sqrt(Kp) - sqrt(Ka)) = 2.5785, Mmax = 19 (Ka (4 + y)^3 - Kp y^3) / 6 = 274.1 kN-m/m, against
    ' 129.8 with the sand's own Ka 0.3073.
    <Fact>
    Public Sub ActivePressureSoilChangeReachesTheWallMoment()
        Dim P3 As MOD_3D_Project.Project3D_Deep = NewProject()
        Dim DS As DesignSection = P3.DesignSections(0)
        MOD_DeepCommandCenter.DeepCommandCenter.HandleVoiceCommandResult(P3, New MOD_DeepSpeech.MyVoiceCommandActionResult("excavate right 4"), P3.DesignSections, 0, 0, False)
        DS.Soil_Changes.Add(New MOD_PARATIE.SOIL_CHANGE With {.Soil_Index = 1, .VAL = 0.5, .VAR = 5, .nACT = 0, .nFIN = 0, .Type = -1})
        MOD_DeepCalculator.DeepCalculator.CalculateALLnew(P3, Nothing, DS, New TextBox, New TextBox, 0, Nothing, 0, Nothing, True, False)

        Dim R = DS.Staging(0).Wres
        Dim Ka As Double = 0.5, Kp As Double = Math.Tan(61 * Math.PI / 180) ^ 2, H As Double = 4, g As Double = 19
        Dim y As Double = H * Math.Sqrt(Ka) / (Math.Sqrt(Kp) - Math.Sqrt(Ka))
        Dim Mmax As Double = g * (Ka * (H + y) ^ 3 - Kp * y ^ 3) / 6
        Assert.Equal(Mmax, Enumerable.Range(0, R.Nd + 1).Max(Function(i) Math.Abs(R.M(i, 0))), Mmax * 0.01)
    End Sub

    ' Job: the analysis of a gravity wall with one support (FEM_Solution_Fixed_RT_wall), behind the
    ' licence flag of gravity walls. The block of TestProjects (4 high, its stem the full height, so
    ' the stem point is the wall's top node) dug 3 in front, with a strut added by text command at
    ' the top, 100: the support sits on the stem point, and the stage is analysed to its end.
    <Fact>
    Public Sub GravityWallWithAStrutOnItsStemPointIsAnalysed()
        Dim P3 = TestProjects.GravityBlockProject()
        Dim DS As DesignSection = P3.DesignSections(0)
        MOD_DeepCommandCenter.DeepCommandCenter.HandleVoiceCommandResult(P3, New MOD_DeepSpeech.MyVoiceCommandActionResult("add strut at elevation 100"), P3.DesignSections, 0, 0, False)
        Dim SP As MOD_Supports.Support = DS.Supports.Single
        Assert.True(SP.IsActive(0))
        Assert.Equal(100.0, SP.Z, 6)
        Dim Log As New TextBox With {.Multiline = True}
        ModMain.Enable_RT_Wall = True
        Try
            MOD_DeepCalculator.DeepCalculator.CalculateALLnew(P3, Nothing, DS, Log, Log, 0, Nothing, 0, Nothing, True, False)
        Finally
            ModMain.Enable_RT_Wall = False
        End Try
        Assert.Equal(0, DS.Staging(0).Wres.RT_Istem)
        Assert.False(Double.IsNaN(CDbl(SP.Fx(0))))
    End Sub

    ' Job: support reactions by the tributary-area method (Multi_DistributeF, DeepCalculator.59).
    ' The wizard's section (ground at 100, dig to 88, water at 95) with two supports at 97 and one
    ' at 93, entered top down and then bottom up: each support carries the same reaction in the
    ' last stage either way, the two at 97 sharing their level's load equally.
    <Fact>
    Public Sub TributaryReactionsDoNotDependOnTheOrderOfTheSupports()
        Dim Fx As New List(Of Double())
        For Each BottomUp In {False, True}
            Dim P3 = TestProjects.SandProject()
            Dim Wiz As New FRM_Wizard(0, 100.0, 88.0, 95.0, New List(Of Double) From {97.0, 97.0, 93.0}, 2.5, 6.0)
            Dim DS As DesignSection = P3.DesignSections(0), nS As Integer = DS.GetNumberOfStages()
            For n As Integer = 0 To nS - 1
                DS.Staging(0).S(n).Multi_DistributeF = True
            Next
            If BottomUp Then DS.Supports.Reverse()
            MOD_DeepCalculator.DeepCalculator.CalculateALLnew(P3, Nothing, DS, New TextBox, New TextBox, 0, Nothing, 0, Nothing, True, False)
            Fx.Add(DS.Supports.OrderBy(Function(SP) -SP.Z).Select(Function(SP) CDbl(SP.Fx(nS - 1))).ToArray())
        Next
        Assert.Equal(Fx(0)(0), Fx(0)(1), 6)
        For k As Integer = 0 To 2
            Assert.True(Math.Abs(Fx(0)(k)) > 1.0)
            Assert.Equal(Fx(0)(k), Fx(1)(k), 6)
        Next
    End Sub

    ' Job: the support reactions of a wall with several supports (Blum beam analysis,
    ' FEM_Solution_Fixed). Two tiebacks at the same level share that level's reaction; with the
    ' supports listed from the bottom up, the tieback at 98 still takes the reaction at 98 and the
    ' pair at 95 half each of the reaction at 95, as the same wall with one tieback at 95 gives.
    <Fact>
    Public Sub TiebacksSharingALevelSplitThatLevelsReaction()
        Dim F As New List(Of Double())
        For Each Els In {New List(Of Double) From {98.0, 95.0}, New List(Of Double) From {98.0, 95.0, 95.0}}
            Dim P3 As MOD_3D_Project.Project3D_Deep = NewProject()
            Dim Wiz As New FRM_Wizard(0, 100.0, 94.0, 80.0, Els, 2.5, 4.0)
            Dim DS As DesignSection = P3.DesignSections(0)
            DS.Supports.Sort(Function(a, b) a.Z.CompareTo(b.Z))
            MOD_DeepCalculator.DeepCalculator.CalculateALLnew(P3, Nothing, DS, New TextBox, New TextBox, 0, Nothing, 0, Nothing, True, False)
            Dim n As Integer = DS.GetNumberOfStages()
            F.Add(DS.Supports.Select(Function(SP) CDbl(SP.Fx(n))).ToArray())
        Next
        Assert.True(F(0)(1) > 1.0 And F(0)(0) > 1.0)
        Assert.Equal(F(0)(1), F(1)(2), 6)
        Assert.Equal(F(0)(0) / 2, F(1)(0), 6)
        Assert.Equal(F(0)(0) / 2, F(1)(1), 6)
    End Sub

    ' Job: a uniform area surcharge behind the wall in the analysis (UniformSurcharge_PlaceToWall,
    ' CALC_UniformAreaSurchargeQx). 10 kPa at the ground (100) on a 60 x 60 square whose right edge
    ' is the wall line, the sand behind on the left, dug 4 m in front, Poisson's ratio 0.5 (so
    ' Boussinesq's horizontal stress is 3 P x^2 z / (2 pi R^5)). On the edge of a half-plane load this
    ' integrates to the Flamant value q / 2 = 5 kPa at every depth; the square's finite size takes
    ' under 2 percent off at El. 99.4.
    <Fact>
    Public Sub AreaSurchargeBehindTheWallPushesHalfItsPressureOnTheWall()
        Dim P3 = TestProjects.SandProject(2, New MODsoils.Soil With {.Name = "Sand", .FR = 32, .C = 0, .gt = 19, .gd = 19, .v = 0.5})
        Dim DS As DesignSection = P3.DesignSections(0)
        DS.AddStage(P3)
        MOD_DeepCommandCenter.DeepCommandCenter.HandleVoiceCommandResult(P3, New MOD_DeepSpeech.MyVoiceCommandActionResult("excavate right 4"), P3.DesignSections, 0, 1, False)
        Dim W = DS.Staging(0).MyWall
        P3.UniformAreaSurcharges = {New MOD_Surcharges.UniformAreaSurcharge(0, 1, W.X - 30.0, W.Y, New Double() {100.0, 100.0}, 10.0, 60.0, "Area surcharge 0")}
        MOD_DeepCalculator.DeepCalculator.CalculateALLnew(P3, Nothing, DS, New TextBox, New TextBox, 0, Nothing, 0, Nothing, True, False)

        Dim R = DS.Staging(0).Wres
        Dim i As Integer = Array.FindIndex(R.EL, Function(e) Math.Abs(e - 99.4) < 0.001)
        Assert.Equal(5.0, R.QpresI(i, 1), 0.1)
    End Sub

    ' Job: a surface line load of 20 kN/m 3 m behind the wall of the sand dug 4 m presses on the
    ' wall (a load off the wall's own width reached no wall, so it gave no pressure).
    <Fact>
    Public Sub LineLoadBehindTheWallPressesOnIt()
        Dim P3 As MOD_3D_Project.Project3D_Deep = NewProject()
        Dim DS As DesignSection = P3.DesignSections(0)
        MOD_DeepCommandCenter.DeepCommandCenter.HandleVoiceCommandResult(P3, New MOD_DeepSpeech.MyVoiceCommandActionResult("excavate right 4"), P3.DesignSections, 0, 0, False)
        DS.AddNewWallLineLoad(DS.Staging(0).MyWall.X - 3.0, 100.0, 20.0, 0, 0)
        DS.LineLoads(0).IsOnWall = False : DS.LineLoads(0).IsSurface = True
        MOD_DeepCalculator.DeepCalculator.CalculateALLnew(P3, Nothing, DS, New TextBox, New TextBox, 0, Nothing, 0, Nothing, True, False)
        Dim R = DS.Staging(0).Wres
        Assert.True(Enumerable.Range(0, R.Nd + 1).Max(Function(i) CDbl(R.QpresI(i, 0))) > 0)
    End Sub

    ' Job: the vertical stress of line loads at a point (Calculate_SZ_LineLoads_AtPoint) and its
    ' permanent part. A dead and a live line load of 10 kN/m each on the ground at El. 100 above a
    ' point at El. 98 give Boussinesq's 2 P z^3 / (pi z^4) = 10 / pi each, factored by 1.35 and 1.5:
    ' 9.07 kPa in all, of which the dead load's 4.30 is permanent (the live load's 4.77 was taken).
    <Fact>
    Public Sub LineLoadsPermanentStressIsThatOfThePermanentLoads()
        Dim L As New List(Of MOD_LineLoads.LineLoad)
        For Each T As Integer In {MOD_LoadTypes.LoadTypes.DeadLoad, MOD_LoadTypes.LoadTypes.LiveLoad}
            L.Add(New MOD_LineLoads.LineLoad With {.X = 5.0, .Z = {100.0}, .Pz = {10.0}, .Px = {0.0}, .IsActive = {True}, .Type = T})
        Next
        Dim S As New MOD_SoilCodes.SoilCodeCase With {.F_LP = 1.35, .F_LPfavor = 1.0, .F_LV = 1.5, .F_LVfavor = 0}
        Dim qPerm As Double = 0
        Dim SZ As Double = MOD_DeepCalculator.Calculate_SZ_LineLoads_AtPoint(0, L, 5.0, 0, 98.0, 0.3, Nothing, Nothing, qPerm, S)
        Assert.Equal(2.85 * 10 / Math.PI, SZ, 6)
        Assert.Equal(1.35 * 10 / Math.PI, qPerm, 6)
    End Sub

    ' Job: a strip surcharge on the right side in the analysis with the one-way distribution
    ' (approach 2, Ka x qV; Surcharge_ApplySVE_toQ). 10 kPa on the ground (100) right of the wall,
    ' dug 4 m on the left, sand (phi 30) on looser sand (phi 20) from El. 89.8: at that node the
    ' upper end takes Ka(30) x 10 and the lower end Ka(20) x 10 = tan^2(35) x 10 = 4.903 kPa.
    <Fact>
    Public Sub RightStripSurchargeTakesTheLowerSoilsKaBelowALayerBoundary()
        Dim P3 = TestProjects.SandProject(2, New MODsoils.Soil With {.Name = "Sand", .FR = 30, .C = 0, .gt = 19, .gd = 19})
        ReDim Preserve P3.Soils(2)
        P3.Soils(2) = New MODsoils.Soil With {.Name = "Loose sand", .FR = 20, .Gt = 19, .Gd = 19}
        P3.Borings(1).MyLayers.Add(New MOD_BoringClass.SoilLayer With {.EL = 89.8, .LayerIndx = 2})
        Dim DS As DesignSection = P3.DesignSections(0)
        DS.AddStage(P3)
        MOD_DeepCommandCenter.DeepCommandCenter.HandleVoiceCommandResult(P3, New MOD_DeepSpeech.MyVoiceCommandActionResult("excavate left 4"), P3.DesignSections, 0, 1, False)
        MOD_DeepCommandCenter.DeepCommandCenter.AddNewSurfaceSurcharge(DS.Surcharges, 2.0, 100.0, 60.0, 100.0, 10.0, 0.0, DS, 1)
        DS.OptUseDistributionSurchargeApproachLEM = 2
        MOD_DeepCalculator.SkipRedesignRoutines = True
        Try
            MOD_DeepCalculator.DeepCalculator.CalculateALLnew(P3, Nothing, DS, New TextBox, New TextBox, 0, Nothing, 0, Nothing, True, False)
        Finally
            MOD_DeepCalculator.SkipRedesignRoutines = False
        End Try

        Dim R = DS.Staging(0).Wres
        Dim i As Integer = Array.FindIndex(R.EL, Function(e) Math.Abs(e - 89.8) < 0.001)
        Assert.Equal(-10 / 3, R.QpresI(i, 1), 3)
        Assert.Equal(-10 * Math.Tan(35 * Math.PI / 180) ^ 2, R.QpresJ(i, 1), 3)
    End Sub

    ' Job: the required sheet pile of the analysis (Redesign_Wall_SheetPile). The cantilever dug
    ' 4 m picks PZ 22 for the default custom sheet; the required wall's equivalent beam is that
    ' of PZ 22 over the wall spacing (Ixx = sheet Ixx x S, depth h), not the custom sheet's.
    <Fact>
    Public Sub RequiredSheetPileWallCarriesTheBeamOfTheChosenSheet()
        Dim P3 As MOD_3D_Project.Project3D_Deep = NewProject()
        Dim DS As DesignSection = P3.DesignSections(0)
        DS.AddStage(P3)
        MOD_DeepCommandCenter.DeepCommandCenter.HandleVoiceCommandResult(P3, New MOD_DeepSpeech.MyVoiceCommandActionResult("excavate right 4"), P3.DesignSections, 0, 1, False)
        MOD_DeepCalculator.DeepCalculator.CalculateALLnew(P3, Nothing, DS, New TextBox, New TextBox, 0, Nothing, 0, Nothing, True, False)

        Dim Req As MOD_Walls.Wall = DS.ReqWall(0)
        Assert.Equal("PZ 22", Req.Sheet.Designation)
        Assert.Equal(Req.Sheet.Ixx * Req.S, Req.Beam.Ixx, 6)
        Assert.Equal(Req.Sheet.h, Req.Beam.D, 6)
    End Sub

    ' Job: the report of the WMATA apparent pressures (Drive_PressureMethod 11,
    ' SetApparentPressuresBase) for the wizard's section with two tiebacks dug to 88: the last
    ' stage's report gives the excavation height 12 from El. 100 to 88 and the vertical stresses of
    ' the driving (left) side at El. 88, not 0 and the stresses at the wall top.
    <Fact>
    Public Sub WmataReportGivesTheExcavationHeightAndStressesAtExcavationLevel()
        Dim P3 = TestProjects.WizardProject()
        Dim DS As DesignSection = P3.DesignSections(0), N As Integer = DS.GetNumberOfStages()
        For k As Integer = 0 To N
            DS.Staging(0).S(k).Drive_PressureMethod = 11
        Next
        MOD_DeepCalculator.DeepCalculator.CalculateALLnew(P3, Nothing, DS, New TextBox, New TextBox, 0, Nothing, 0, Nothing, True, False)

        Dim R = DS.Staging(0).Wres, Rows As String = String.Join("", DS.Staging(0).S(N).MyXML.MyRow)
        Assert.Contains("Excavation height H= 12, Surface ELtop: = 100, Excavation ELexc: 88", Rows)
        Dim i As Integer = Array.FindIndex(R.EL, Function(e) Math.Abs(e - 88.0) < 0.001)
        For Each Sv In {R.SvTL(i, N), R.SvL(i, N)}
            Assert.True(Sv > 100.0)
            Assert.Contains(" = " & Math.Round(Sv, 3) & "kPa at excavation level.", Rows)
        Next
    End Sub

    ' Job: a surface line load of 20 kN/m at the wall on the sand dug 4 m, with the section's WMATA
    ' surcharge approach (6): the section calculates and the load presses on the wall (the WMATA
    ' line load called itself until the stack overflowed).
    <Fact>
    Public Sub WmataLineLoadPressesOnTheWall()
        Dim P3 As MOD_3D_Project.Project3D_Deep = NewProject()
        Dim DS As DesignSection = P3.DesignSections(0)
        MOD_DeepCommandCenter.DeepCommandCenter.HandleVoiceCommandResult(P3, New MOD_DeepSpeech.MyVoiceCommandActionResult("excavate right 4"), P3.DesignSections, 0, 0, False)
        DS.AddNewWallLineLoad(DS.Staging(0).MyWall.X, 100.0, 20.0, 0, 0)
        DS.LineLoads(0).IsOnWall = False : DS.LineLoads(0).IsSurface = True
        DS.OptUseDistributionSurchargeApproachLEM = 6
        MOD_DeepCalculator.DeepCalculator.CalculateALLnew(P3, Nothing, DS, New TextBox, New TextBox, 0, Nothing, 0, Nothing, True, False)
        Dim R = DS.Staging(0).Wres
        Assert.True(Enumerable.Range(0, R.Nd + 1).Max(Function(i) CDbl(R.QpresI(i, 0))) > 0)
    End Sub

    ' Job: the CALTRANS cantilever deflection method of an anchored wall
    ' (MOD_Walls.CALTRANS_AdjustAnchWallDisplacements) where the required toe, 8 below the dig at
    ' El. 95, lies below the wall bottom at 90. The deflections (k^2 at node k, El. 100 - k) are
    ' realigned to zero at the anchor node 2 and the fixity node 9 (El. 91, half the toe up), so
    ' node k keeps (k - 2)(k - 9); none is wiped as if it lay below the toe.
    <Fact>
    Public Sub AnchoredWallDeflectionsAreKeptWhenTheToeIsBelowTheWall()
        Dim R As New MOD_WallTemplate.WallResults
        R.EL = Enumerable.Range(0, 11).Select(Function(k) 100.0 - k).ToArray()
        R.iExc = {5}
        ReDim R.dx(10, 0)
        For k As Integer = 0 To 10
            R.dx(k, 0) = k * k
        Next
        Dim ST As New MOD_StageClass.Stage With {.ReqToe = 8}
        ST.CALTRANS_Settings.DoFixDepthPercent = 50
        MOD_Walls.CALTRANS_AdjustAnchWallDisplacements(ST, R, 1, 2, 0)
        For k As Integer = 0 To 10
            Assert.Equal((k - 2) * (k - 9), R.dx(k, 0), 9)
        Next
    End Sub

    ' Job: the redesign of a timber sheet-pile wall (MOD_Walls.Redesign_Wall_TimberSheetPile) in
    ' the SI project. The trial thicknesses 1.5 to 6 in become cm (1.5 in = 3.8 cm); a small moment
    ' passes the thinnest, so the wall gets 3.8 cm = 0.038 m.
    <Fact>
    Public Sub TimberSheetPileRedesignedInAMetricProjectGetsTheThicknessInMetres()
        Dim P3 As MOD_3D_Project.Project3D_Deep = NewProject()
        MOD_TimberDesign.SetUpTimberDesignCodes()
        Dim R As New MOD_WallTemplate.WallResults
        ReDim R.M(0, 0), R.P(0, 0), R.VI(0, 0), R.VJ(0, 0)
        R.M(0, 0) = 0.01
        Dim W As MOD_Walls.Wall = P3.WallSections(0)
        Assert.True(MOD_Walls.Redesign_Wall_TimberSheetPile(W, 0, 0, 0, 0, 1.0, 1.0, 0, New MOD_Redesign.DEEP_Redesign, 2, P3.DesignSections(0), 0, R, False, P3))
        Assert.Equal(0.038, W.W, 9)
    End Sub

    ' Job: the same redesign where the left critical point (node 1) carries 3 kN-m/m and the right
    ' one (node 0) almost nothing: the left governs, so the wall gets the 4 in = 10.2 cm that 3
    ' kN-m/m asks (the side checks were never made, so the right side's 3.8 cm was always taken).
    <Fact>
    Public Sub TimberSheetPileRedesignTakesTheLeftPointWhenItGoverns()
        Dim P3 As MOD_3D_Project.Project3D_Deep = NewProject()
        MOD_TimberDesign.SetUpTimberDesignCodes()
        Dim R As New MOD_WallTemplate.WallResults
        ReDim R.M(1, 0), R.P(1, 0), R.VI(1, 0), R.VJ(1, 0)
        R.M(0, 0) = 0.01 : R.M(1, 0) = 3.0
        Dim W As MOD_Walls.Wall = P3.WallSections(0)
        Assert.True(MOD_Walls.Redesign_Wall_TimberSheetPile(W, 0, 1, 0, 0, 1.0, 1.0, 0, New MOD_Redesign.DEEP_Redesign, 2, P3.DesignSections(0), 0, R, False, P3))
        Assert.Equal(0.102, W.W, 9)
    End Sub

    ' Job: the German EAB pressures (Drive_PressureMethod 10) of a sheet-pile wall with two
    ' tiebacks in a US project: sand phi 32, 120 pcf, dug from 100 to 60 ft, tiebacks at 97 and 85.
    ' The top one lies 3 ft down (0.075 H, within the 4 ft limit), the second in the upper half, so
    ' the driving pressures are scaled 1.2 between the tiebacks and 0.8 below them (the limit was
    ' 1.2 ft in US units, so a trapezoid was placed instead).
    <Fact>
    Public Sub EabWallInFeetWithItsTopTiebackThreeFeetDownTakesTheTopSupportCase()
        Dim P3 = TestProjects.SandProject(1, New MODsoils.Soil With {.Name = "Sand", .FR = 32, .gt = 120, .gd = 120})
        Dim Wiz As New FRM_Wizard(0, 100.0, 60.0, 40.0, New List(Of Double) From {97.0, 85.0}, 8.0, 20.0)
        Dim DS As DesignSection = P3.DesignSections(0), n As Integer = DS.GetNumberOfStages()
        For Each S As MOD_StageClass.Stage In DS.Staging(0).S
            S.Drive_PressureMethod = 10
        Next
        MOD_DeepCalculator.DeepCalculator.CalculateALLnew(P3, Nothing, DS, New TextBox, New TextBox, 0, Nothing, 0, Nothing, True, False)
        Dim R = DS.Staging(0).Wres
        Dim i1 As Integer = Array.FindIndex(R.EL, Function(e) Math.Abs(e - 97.0) < 0.001)
        Dim i2 As Integer = Array.FindIndex(R.EL, Function(e) Math.Abs(e - 85.0) < 0.001)
        Assert.Equal(1.2 * R.SpLI(i1).R(n), CDbl(R.SpLJ(i1).R(n)), 6)
        Assert.Equal(0.8 * R.SpLI(i1).R(n), CDbl(R.SpLJ(i2).R(n)), 6)
    End Sub

    ' Job: the ground surface across a cantilever retaining wall (Y_Surface of a gravity-wall
    ' section). The wall of TestProjects with a heel 1 behind its 0.5 thick stem, its base 0.5
    ' thick, backfilled to its top (100) and dug to 97 in front: inside the stem the surface runs
    ' from the backfill at the back face to the dug ground at the front face, 98.5 midway. It
    ' dipped to the heel top (96.75) whenever the heel top's elevation was above the wall's X.
    <Fact>
    Public Sub GroundSurfaceAcrossARetainingWallStemDoesNotDipToItsHeel()
        Dim P3 = TestProjects.GravityBlockProject()
        Dim DS As DesignSection = P3.DesignSections(0), W = DS.Staging(0).MyWall, R = DS.Staging(0).RT_Wal
        R.Xs = 1.0 : R.B = 3.0 : R.Th = 0.5 : R.Ts = 0.5 : R.Tt = 0.5
        MOD_RT_WALL.Set_RT_WallPath(R, W, DS.ProjectInfo, P3)
        MOD_RT_WALL.Recheck_StagePoints_RT_Wall(DS.Staging(0).S, R, W)
        Assert.Equal(98.5, MOD_DeepCalculator.Y_Surface(0, W.X + 0.25, DS, P3), 6)
    End Sub

    ' Job: the California Trenching and Shoring Manual beam analysis (WallBeamAnalysisType 3) with
    ' the span moments taken as wL^2/10 (OptModifyWL2, WLbyVAL 10) instead of wL^2/8: the wizard's
    ' section with tiebacks at 97 and 93, dug below the second. The simple-span part of every span
    ' is scaled by 8/10, the top one between the two tiebacks too (it stayed at the wL^2/8 value);
    ' there the straight line of the cantilever moment at 97, falling to 0 at 93, is kept.
    <Fact>
    Public Sub ShoringManualSpanMomentsAreRescaledInTheTopSpanToo()
        Dim Mtop(1), Mmid(1), Lin As Double
        For k As Integer = 0 To 1
            Dim P3 = TestProjects.WizardProject()
            Dim DS As DesignSection = P3.DesignSections(0), N As Integer = DS.GetNumberOfStages() - 1
            For Each S As MOD_StageClass.Stage In DS.Staging(0).S
                S.WallBeamAnalysisType = 3 : S.CALTRANS_Settings.OptModifyWL2 = True : S.CALTRANS_Settings.WLbyVAL = 8 + 2 * k
            Next
            MOD_DeepCalculator.DeepCalculator.CalculateALLnew(P3, Nothing, DS, New TextBox, New TextBox, 0, Nothing, 0, Nothing, True, False)
            Dim R = DS.Staging(0).Wres
            Dim i1 As Integer = Array.FindIndex(R.EL, Function(e) Math.Abs(e - 97.0) < 0.001), i2 As Integer = Array.FindIndex(R.EL, Function(e) Math.Abs(e - 93.0) < 0.001)
            Mtop(k) = R.M(i1, N) : Mmid(k) = R.M((i1 + i2) \ 2, N)
            Lin = (R.EL((i1 + i2) \ 2) - 93.0) / 4.0
        Next
        Assert.True(Math.Abs(Mmid(0)) > 1.0)
        Assert.Equal(Mtop(0), Mtop(1), 6)
        Assert.Equal(0.8 * (Mmid(0) - Lin * Mtop(0)) + Lin * Mtop(0), Mmid(1), 6)
    End Sub

    ' Job: the Sainflou wave pressures (GenerateWavePressureBaseValues) with the waves on the left
    ' (SIDE -1): the sand dug 4 on the left, still water at 101. The wave's clapotis height ho =
    ' pi Hi^2 / L cosh(2 pi d / L) takes the depth d 5 of the foreshore on the wave's (left) side,
    ' Hi = 2.2 Hs = 6.6 and L 100, so the pressure stops Hi + ho above the still water; the depth
    ' was read on the right, 1 deep.
    <Fact>
    Public Sub SainflouWavesOnTheLeftTakeTheLeftForeshoreDepth()
        Dim P3 As MOD_3D_Project.Project3D_Deep = NewProject()
        Dim DS As DesignSection = P3.DesignSections(0)
        MOD_DeepCommandCenter.DeepCommandCenter.HandleVoiceCommandResult(P3, New MOD_DeepSpeech.MyVoiceCommandActionResult("excavate left 4"), P3.DesignSections, 0, 0, False)
        Dim WS = DS.Staging(0).S(0).WaveSettings
        WS.DesignMethod = MOD_WavePressures.WaveAnalysisSettings.DesignMethod_SainFlou
        Dim ELTOP, ELMAX, ELBOT, p1, p2, p3w, EL3, p2s, pu, pus As Double
        WS.GenerateWavePressureBaseValues(0, DS, 0, 101.0, 96.0, New MOD_XmlResults.myXML_RESULT, -1, ELTOP, ELMAX, ELBOT, p1, p2, p3w, EL3, WS.DesignMethod, p2s, pu, pus, P3)
        Dim ho As Double = Math.PI * 6.6 ^ 2 / 100 * Math.Cosh(2 * Math.PI * 5 / 100)
        Assert.Equal(101.0 + 6.6 + ho, ELTOP, 6)
    End Sub

End Class
