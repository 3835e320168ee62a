''' <summary>
''' Trapezoidal lateral loads along a pile (for example the free-field soil movement of an
''' embankment acting on abutment piles), grouped per pile.
''' </summary>
Module MOD_TrapLoadGroup

    ''' <summary>Load types of BasicLoad.Type (the codes of SetSoilCaseLoadFactors).</summary>
    Public Enum MyLoadTypes
        DeadLoad = 0
        LiveLoad = 1
        Earthquake = 2
        Creep = 3
        Downdrag = 4
        LockedIn = 5
        EarthPressure = 6
        ''' <summary>Free-field soil movement on a pile: an earth pressure load.</summary>
        FREEfield = 6
        EarthSurcharge = 7
        VerticalEarthPressure = 8
    End Enum

    ''' <summary>
    ''' A trapezoidal lateral load along a pile: from depth Li (measured along the pile from its top,
    ''' intensity Qxs) to depth Lf (intensity Qxf), per stage. Force per unit pile length.
    ''' </summary>
    Public Class BasicLoadTrap
        Inherits MOD_LoadGroup.BasicLoad
        Public Li() As Double = {0.0}
        Public Lf() As Double = {0.0}
        Public Qxs() As Double = {0.0}
        Public Qxf() As Double = {0.0}

        ''' <summary>Sizes the stage arrays (forces, activity, depths and intensities) to stages 0..nST.</summary>
        Public Overloads Sub ResetStages(ByRef nST As Integer)
            MyBase.ResetStages(nST)
            ReDim Preserve Li(nST)
            ReDim Preserve Lf(nST)
            ReDim Preserve Qxs(nST)
            ReDim Preserve Qxf(nST)
        End Sub

        ''' <summary>Resultant lateral force of stage iST (unfactored): the trapezoid area.</summary>
        Public Function Resultant(ByVal iST As Integer) As Double
            If iST < 0 OrElse iST > Lf.GetUpperBound(0) Then Return 0
            If IsActive IsNot Nothing AndAlso iST <= IsActive.GetUpperBound(0) AndAlso Not IsActive(iST) Then Return 0
            Return 0.5 * (Qxs(iST) + Qxf(iST)) * Math.Abs(Lf(iST) - Li(iST))
        End Function

        ''' <summary>Intensity of stage iST at depth L along the pile (0 outside Li..Lf).</summary>
        Public Function IntensityAt(ByVal iST As Integer, ByVal L As Double) As Double
            If iST < 0 OrElse iST > Lf.GetUpperBound(0) Then Return 0
            If IsActive IsNot Nothing AndAlso iST <= IsActive.GetUpperBound(0) AndAlso Not IsActive(iST) Then Return 0
            Dim a As Double = Math.Min(Li(iST), Lf(iST)), b As Double = Math.Max(Li(iST), Lf(iST))
            If L < a OrElse L > b OrElse b <= a Then Return 0
            Dim qa As Double = If(Li(iST) <= Lf(iST), Qxs(iST), Qxf(iST))
            Dim qb As Double = If(Li(iST) <= Lf(iST), Qxf(iST), Qxs(iST))
            Return qa + (qb - qa) * (L - a) / (b - a)
        End Function
    End Class

    ''' <summary>
    ''' The trapezoidal loads of one pile and their factored total per stage (TotalLoadX, with the
    ''' load factors of the section's code).
    ''' </summary>
    Public Class TrapLoadGroup
        Public myLoads As New List(Of BasicLoadTrap)
        Public TotalLoadX() As Double = {0.0}

        ''' <summary>Factored total lateral force of every stage of DS (Code, when given, replaces the section's code).</summary>
        Public Sub CalculateAllLoadsAllStages(ByRef DS As MOD_DesignSectionClass.DesignSection, Optional ByVal Code As Object = Nothing)
            Dim n As Integer = DS.GetNumberOfStages()
            ReDim TotalLoadX(n)
            Dim GenCodeUser As MOD_SoilCodes.General_SoilCode
            MOD_SoilCodes.Reset_SoilCode(GenCodeUser)
            Dim iUsercode As Integer = DS.Return_UserCodeIndex
            For i As Integer = 0 To n
                Dim S As MOD_SoilCodes.SoilCodeCase
                If Code IsNot Nothing AndAlso TypeOf Code Is MOD_SoilCodes.General_SoilCode Then
                    S = CType(Code, MOD_SoilCodes.General_SoilCode).S(0)
                Else
                    DS.Return_TempUserCode(i, iUsercode, GenCodeUser)
                    S = GenCodeUser.S(0)
                End If
                Dim T As Double = 0
                For Each L As BasicLoadTrap In myLoads
                    T += L.CalculateStageLoad(L.Resultant(i), S, 1)
                Next
                TotalLoadX(i) = T
            Next
        End Sub

        ''' <summary>Factored lateral load intensity of stage iST at depth L along the pile.</summary>
        Public Function IntensityAt(ByVal iST As Integer, ByVal L As Double, ByRef S As MOD_SoilCodes.SoilCodeCase) As Double
            Dim T As Double = 0
            For Each B As BasicLoadTrap In myLoads
                T += B.CalculateStageLoad(B.IntensityAt(iST, L), S, 1)
            Next
            Return T
        End Function
    End Class

End Module
