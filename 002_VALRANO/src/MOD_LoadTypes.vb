''' <summary>Load types (the codes of BasicLoad.Type and Surcharge.Type used for the load factors).</summary>
Module MOD_LoadTypes

    ''' <summary>
    ''' The load type codes of SetSoilCaseLoadFactors: 0 dead, 1 live, 2 earthquake, 3-11 other
    ''' permanent loads (6 earth pressure, also the free-field soil movement on piles), 12-26 other
    ''' transient loads. Support: the reaction of a support, already factored (no code factor).
    ''' </summary>
    Public Enum LoadTypes
        DeadLoad = 0
        LiveLoad = 1
        Earthquake = 2
        Creep = 3
        Downdrag = 4
        LockedIn = 5
        EarthPressure = 6
        FREEfield = 6
        EarthSurcharge = 7
        VerticalEarthPressure = 8
        Support = 27
    End Enum

    Public Class LoadType
        ''' <summary>True for the permanent load types (0 and 3 to 11), as BasicLoad.SetIsPermanent.</summary>
        Public Shared Function IsPermanent(ByVal Type As Integer) As Boolean
            Return Type = 0 OrElse (Type >= 3 AndAlso Type <= 11)
        End Function
    End Class

End Module
