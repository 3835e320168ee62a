Imports VALRANO.MOD_DesignSectionClass

Public Class DeepCalculatorTests

    ' A small SI project (as in DesignSectionTests): one wall section, one sand and boring 1 of it,
    ' the default soil codes and one empty design section.
    Private Shared Function NewProject() As MOD_3D_Project.Project3D_Deep
        Dim P3 As New MOD_3D_Project.Project3D_Deep
        MOD_3D_Project.Project3D = P3
        ModMain.nDesignSection = 0
        ModMain.ResetProjectInfo(P3.GeneralInfo, 2)
        ModMain.SetDefaultMaterials(2, P3)
        ReDim P3.WallSections(0)
        MOD_Walls.SetUpDefaultWall(P3.WallSections(0), P3.GeneralInfo, 0, P3)
        ReDim P3.Tiebacks(0)
        P3.Tiebacks(0) = New MOD_Tiebacks.Tieback
        ReDim P3.Struts(0)
        P3.Struts(0) = New MOD_Struts.Strut
        ReDim P3.Soils(1)
        P3.Soils(0) = New MODsoils.Soil
        P3.Soils(1) = New MODsoils.Soil With {.Name = "Sand", .FR = 32, .Gt = 20, .Gd = 19}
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

    ' Job: the cubic spline of the cross-section tools (Splines, MOD_DeepCommandCenter.10), whose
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

End Class
