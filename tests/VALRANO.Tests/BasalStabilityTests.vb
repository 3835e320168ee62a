Imports VALRANO.MOD_DesignSectionClass

''' <summary>Basal stability of the analysis: the undrained strength below the dig, the FHWA pressures and warning 20.</summary>
Public Class BasalStabilityTests

    Private Shared Function Analyze(ByVal P3 As MOD_3D_Project.Project3D_Deep, Optional ByVal Scratch As MOD_ScratchWriter.ScratchWriter = Nothing) As DesignSection
        Dim Wiz As New FRM_Wizard(0, 100.0, 94.0, 90.0, New List(Of Double) From {97.0}, 2.5, 5.0)
        Dim DS As DesignSection = P3.DesignSections(0)
        Dim Log As New TextBox With {.Multiline = True}
        MOD_DeepCalculator.DeepCalculator.CalculateALLnew(P3, Scratch, DS, Log, Log, 0, Nothing, 0, Nothing, True, False)
        Return DS
    End Function

    ' Job: the wizard's FHWA (USA) pressures on a drained sand (phi 32, gamma 19) dug 6 m with one
    ' tieback. A sand has no undrained strength, so the basal checks do not apply (FS 1000, no
    ' warning 20) and c' = 1 kPa only trims the envelope (0.65 Ka gamma H^2 = 136.6 kN/m at c' 0,
    ' 128.1 kN/m with c' 1): the tieback takes a little less than with c' 0, not Henkel's soft-clay load.
    <Fact>
    Public Sub DrainedSandHasNoBasalCheckAndFhwaLoadsOfTheCohesionlessCase()
        Dim F(1) As Double
        For c As Integer = 0 To 1
            Dim DS = Analyze(TestProjects.SandProject(Sand:=New MODsoils.Soil With {.Name = "Sand", .FR = 32, .Gt = 19, .Gd = 19, .C = c}))
            Dim n As Integer = DS.GetNumberOfStages
            Assert.Equal(1000.0, DS.Staging(0).S(n).FS_BasalStability)
            Assert.DoesNotContain(DS.MyWarnings, Function(W) W.BaseID = 20)
            F(c) = Math.Abs(DS.Supports(0).Fx(n))
        Next
        Assert.InRange(F(1), 0.9 * F(0), F(0))
    End Sub

    ' Job: basal stability of a soft clay (Su 20, gamma 18) on a sand from El. 90, dug 6 m: the FHWA
    ' path takes the clay's Su, 5.7 x 20 / (18 x 6) = 1.056, the sand below adding no undrained
    ' strength; the standard check Nc = 5.14 x 1.2 gives 6.168 x 20 / 108 = 1.142 and warning 20.
    <Fact>
    Public Sub SoftClayBelowTheDigGetsItsBasalSafetyFactors()
        Dim Clay As New MODsoils.Soil With {.Name = "Soft clay", .SoilType = 1, .IsUndrained = True, .Su = 20, .FR = 20, .Gt = 18, .Gd = 18}
        Dim P3 = TestProjects.SandProject(Sand:=Clay)
        ReDim Preserve P3.Soils(2)
        P3.Soils(2) = New MODsoils.Soil With {.Name = "Sand", .FR = 32, .Gt = 19, .Gd = 19}
        P3.Borings(1).MyLayers.Add(New MOD_BoringClass.SoilLayer With {.EL = 90, .LayerIndx = 2})
        Dim Scratch As New MOD_ScratchWriter.ScratchWriter
        Dim DS = Analyze(P3, Scratch)
        Dim n As Integer = DS.GetNumberOfStages
        Assert.Contains("FS basal = 1.056,", Scratch.Text.ToString)
        Assert.Equal(1.142, DS.Staging(0).S(n).FS_BasalStability)
        Assert.Contains(DS.MyWarnings, Function(W) W.BaseID = 20 AndAlso W.Value = "1.142")
    End Sub

End Class
