Namespace CalnotoCad

    ''' <summary>Codes of the section data that the drawing reads (the program's own numbering).</summary>
    Friend Class sg_data
        ''' <summary>Wall.WallType: 4 diaphragm (plain or T niche), 5 soldier piles with tremied concrete, 6 custom, 9 box sheet piles.</summary>
        Friend Enum E_WallTypes
            ptSimpleNiche = 4
            ptSimpleInvertedNiche = 4
            ptContinuousTimbered = 5
            ptCustomWall = 6
            ptBox = 9
        End Enum

        ''' <summary>ProjectInformation.UnitSystem (as eUNIT_SYSTEM): feet for US, meters for the metric system.</summary>
        Friend Enum E_UnitsSystem
            Units_US = 1
            Units_UK = 2
        End Enum
    End Class

    ''' <summary>
    ''' The result diagrams drawn beside a wall, by result index (as settingDiagramEnabled and the
    ''' program's result display: 8 moment, 9 shear, 10 deformation, 28 axial force).
    ''' </summary>
    Friend Enum BlockResults
        wAdd0 = 0
        wWaterPress = 1
        wWaterNet = 2
        wStressVertical = 3
        wStressHorizEff = 4
        wNetPress = 6
        wSeism = 7
        wMoment = 8
        wVertForces = 9
        wDeflec = 10
        wEnvelApp = 13
        wNergSurch = 23
        wAxialF = 28
        wHydrHead = 29
    End Enum

End Namespace
