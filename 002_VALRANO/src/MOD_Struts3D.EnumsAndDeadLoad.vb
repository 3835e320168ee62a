Partial Module MOD_Struts3D

    ''' <summary>
    ''' Strut3DD.GENERALTYPE: 0 a strut connecting two walers, 1 a raker connected on one waler,
    ''' 2 a splay connected to one waler and another strut.
    ''' </summary>
    Public Enum GT_
        Strut = 0
        Type1 = 0
        Raker = 1
        SPLAY = 2
    End Enum

    ''' <summary>
    ''' SteelBeam.Type codes of round members: 1 a round pipe (MOD_SteelBeams.BeamType.CircularPipe);
    ''' 7 and 8 solid bars, which no section table in the program makes.
    ''' </summary>
    Public Enum SegmentType
        RoundPipe = 1
        SolidBar = 7
        SolidRound = 8
    End Enum

    Partial Public Class HYDstrutComponent
        ''' <summary>HYDstrutComponent.Type: the HYDSTRUTCOMP_ constants (0 main tube, 1 hydraulic jack, 3 transition).</summary>
        Public Enum StrutComponent
            MAIN = 0
            TUBE = 0
            HYDRAULIC = 1
            TRANSITION = 3
        End Enum
    End Class

    ''' <summary>
    ''' Dead-load moments of a member under its own weight w (force per length): the weight
    ''' component across the member, inclined AnA degrees from horizontal, bends it over the
    ''' simple spans Lx and Ly by w·L²/8, split between the strong (MxDL) and weak (MyDL) axis by
    ''' the section rotation AnB.
    ''' </summary>
    Public Sub DL_Moments(ByRef BC As Beam_Check, ByVal w As Double, ByRef MxDL As Double, ByRef MyDL As Double)
        Dim wN As Double = Math.Abs(w * Math.Cos(BC.AnA * Math.PI / 180.0#))
        MxDL = wN * Math.Abs(Math.Cos(BC.AnB * Math.PI / 180.0#)) * BC.Lx ^ 2 / 8.0#
        MyDL = wN * Math.Abs(Math.Sin(BC.AnB * Math.PI / 180.0#)) * BC.Ly ^ 2 / 8.0#
    End Sub

End Module
