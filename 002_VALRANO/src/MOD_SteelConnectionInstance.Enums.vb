Partial Module MOD_SteelConnectionInstance

    ''' <summary>
    ''' Weld.SideIndex codes of a strut-to-waler connection: positions around the strut end read
    ''' like a clock face. 0 is a weld all around (pipes), 1 and 7 the outer faces of the top and
    ''' bottom flange, 10 and 4 the two web faces, 11 and 3 the inner faces of the top flange
    ''' beside web faces 10 and 4, 9 and 5 those of the bottom flange. A base plate uses 1, 7, 10
    ''' and 4 for its top, bottom, left and right edges.
    ''' </summary>
    Public Enum enum_Connector_Pos
        AllAround = 0
        TfTop = 1
        StiffTop = 3
        WebRight = 4
        WebToWallRight_EdgeRight = 4
        StiffBottom = 5
        TfBottom = 7
        TfBottomMid = 9
        WebLeft = 10
        WebToWallLeft_EdgeLeft = 10
        TfTopMid = 11
        Top = 1
        Bot = 7
        Left = 10
        Right = 4
    End Enum

    Partial Public Class SteelConnectionInstance

        ''' <summary>
        ''' STRUT_TAG_TYPE values: 0 the connection joins its waler to a strut (STRUT_TAG names the
        ''' strut), 1 it joins two walers in plan (STRUT_TAG names the second waler).
        ''' </summary>
        Public Enum MyConnectionTypes
            Waler_to_Strut = 0
            SP_Type = 0
            Waler_to_Waler = 1
            WP_Type = 1
            PLAN = 1
            Panel = 1
        End Enum

    End Class

End Module
