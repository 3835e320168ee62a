Partial Module MOD_StageClass

    Partial Public Class Stage
        ''' <summary>
        ''' Stage.UndrainedAnalysis codes named by the pressure routines. Code 3 analyses undrained
        ''' clays with Su and the undrained friction angle FRu (both divided by Fsu), so cohesion is
        ''' kept in the total pressures.
        ''' </summary>
        Public Enum Undrained_type
            Undrained_FS = 3
        End Enum
    End Class

    ''' <summary>
    ''' Resets the custom pressure envelopes of stage ST (driving, resisting and the water pressures
    ''' on both sides) to two points from the top of wall MyWall down to its tip, with zero pressure.
    ''' </summary>
    Public Sub GenerateCustomPressures(ByRef ST As Stage, ByRef MyWall As MOD_WallTemplate.WallInstance)
        Dim Ytop As Double = MyWall.Top
        Dim Ybot As Double = MyWall.Top - MyWall.L
        ReDim ST.DR_PRESS.Y(1), ST.DR_PRESS.P(1)
        ReDim ST.RES_PRESS.Y(1), ST.RES_PRESS.P(1)
        ReDim ST.UPRESSL.Y(1), ST.UPRESSL.P(1)
        ReDim ST.UPRESSR.Y(1), ST.UPRESSR.P(1)
        ST.DR_PRESS.Y(0) = Ytop : ST.DR_PRESS.Y(1) = Ybot
        ST.RES_PRESS.Y(0) = Ytop : ST.RES_PRESS.Y(1) = Ybot
        ST.UPRESSL.Y(0) = Ytop : ST.UPRESSL.Y(1) = Ybot
        ST.UPRESSR.Y(0) = Ytop : ST.UPRESSR.Y(1) = Ybot
    End Sub

End Module
