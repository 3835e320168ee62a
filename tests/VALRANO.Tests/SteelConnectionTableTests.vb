Public Class SteelConnectionTableTests

    ' Job: steel connection report tables. A connection with two strut welds, 10.123 and 8.5 in
    ' long, gives a weld table of a header row and one row per weld, numbered from 1 in the order
    ' of the welds, lengths rounded to RoundDX (2 decimals in US units).
    <Fact>
    Public Sub WeldTableHasHeaderAndOneNumberedRowPerWeld()
        Dim MyI As MODprojectInfo.ProjectInformation
        ModMain.ResetProjectInfo(MyI, 1)
        Dim CI As New MOD_SteelConnectionInstance.SteelConnectionInstance
        CI.StrutWelds.Add(New MOD_SteelConnectionData.Weld With {.L = 10.123, .SideIndex = MOD_SteelConnectionInstance.enum_Connector_Pos.TfTop})
        CI.StrutWelds.Add(New MOD_SteelConnectionData.Weld With {.L = 8.5, .SideIndex = MOD_SteelConnectionInstance.enum_Connector_Pos.TfBottom})

        Dim T(,) As String = CI.PrepareWeldTable(MyI)

        Assert.Equal(2, T.GetUpperBound(0))
        Assert.Equal(2, T.GetUpperBound(1))
        Assert.Equal("Weld Number", T(0, 0))
        Assert.Equal("Length (in)", T(1, 0))
        Assert.Equal("1", T(0, 1))
        Assert.Equal("10.12", T(1, 1))
        Assert.Equal("2", T(0, 2))
        Assert.Equal("8.5", T(1, 2))
    End Sub

End Class
