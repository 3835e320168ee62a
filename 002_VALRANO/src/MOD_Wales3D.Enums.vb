Partial Module MOD_Wales3D

    ''' <summary>MOD_Wales.WaleSection.Type: 0 a steel beam, 1 a reinforced concrete beam, -1 a steel member taken from the member editor.</summary>
    Public Enum WaleTypes
        Steel_Beam = 0
        Concrete_Beam = 1
        SteelFromME = -1
    End Enum

    ''' <summary>
    ''' WaleSegment.ConnectionTypeToStartWaler / ConnectionTypeToEndWaler: how the waler end meets
    ''' its neighbour in plan. 0 it runs through, 1 it stops at the neighbour's face (parallel
    ''' to it), 2 both are cut along the bisector (mitre), 3 it stops square to its own axis.
    ''' </summary>
    Public Enum ConnectionTypesOption
        RunThrough = 0
        Parallel = 1
        Center = 2
        Orthogonal = 3
    End Enum

    ''' <summary>WallSegment.ArchMode: 0 arching ignored, 1 to 4 the arching models of the wall segment editor.</summary>
    Public Enum ArchModes
        No_Arching = 0
        EAB_FlexibleCorners = 1
        EAB_RigidCorners = 2
        UserCorners = 3
    End Enum

    ''' <summary>WaleSegment.WalerSectionType codes the connection clean-up tests (0 link section, 3 steel pipe).</summary>
    Public Enum WALER_SECTION_TYPE
        R_0_LINK_SECTION = 0
    End Enum

    Public Enum WaleBeamTypeENUM
        R3_STEEL_PIPE_SECTION = 3
    End Enum

    ''' <summary>Wall items of a wall segment: DeepExLink.WallItemDx.Type (0 pile, 3 temporary support).</summary>
    Public Class SingleWallItem
        Public Enum TYPE
            Pile = 0
            TempSupport = 3
        End Enum
    End Class

End Module
