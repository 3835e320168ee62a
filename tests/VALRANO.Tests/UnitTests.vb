Imports VALRANO

Public Class UnitTests

    ' Job: switching the unit system of a project. A wall tolerance of 3 in goes to SI through the
    ' program's own UnitConvert table and conversion routine, reads 7.62 cm, and comes back to 3 in.
    <Fact>
    Public Sub ToleranceConvertsToSIAndBack()
        Dim US As MODprojectInfo.ProjectInformation
        ModMain.ResetProjectInfo(US, eUNIT_SYSTEM.US)
        Dim C As New ModMain.ToleranceLimits
        MOD_Walls.SetDefaultWallTolerances(C, US)
        Assert.Equal(3.0, C.TOL_MIN, 6)

        Dim ToSI = MOD_UnitConversions.DetermineUnitConvertor(MOD_UnitConversions.UnitConvert(eUNIT_SYSTEM.US - 1), MOD_UnitConversions.UnitConvert(eUNIT_SYSTEM.SI - 1))
        MOD_Walls.ModifyUnits_ToleranceLimits(C, ToSI, False)
        Assert.Equal(7.62, C.TOL_MIN, 6)

        Dim ToUS = MOD_UnitConversions.DetermineUnitConvertor(eUNIT_SYSTEM.SI, eUNIT_SYSTEM.US)
        MOD_Walls.ModifyUnits_ToleranceLimits(C, ToUS, False)
        Assert.Equal(3.0, C.TOL_MIN, 6)
    End Sub

End Class
