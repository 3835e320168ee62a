''' <summary>Tieback (ground anchor) sections: tendon, grout body, bond and capacity.</summary>
Module MOD_Tiebacks

    ''' <summary>
    ''' One tieback section. Type 0 strand anchor, 1 bar (rock bolt / nail). Afree is the steel
    ''' area of the tendon (UnitA), Afix the area of the grout body, Dfix its diameter (UnitD),
    ''' Fy the tendon strength (UnitFy); Fmax / Fall the ultimate / allowable tendon capacity.
    ''' </summary>
    Public Structure Tieback
        Public Name As String
        Public Type As Integer
        Public BarName As String
        Public RebarMatIndex As Integer
        Public Nstrands As Double
        Public Dstrand As Double
        Public Dinternal As Double
        Public Afree As Double
        Public Afix As Double
        Public Dfix As Double
        Public Fy As Double
        Public Efree As Double
        Public Fmax As Double
        Public Fall As Double
        ''' <summary>Allowable fraction of the tendon strength.</summary>
        Public AllSTR As Double
        Public FmaxGEO As Double
        Public FallGEO As Double
        Public FSgeo As Double
        Public UserGeoCap As Boolean
        Public UseWire As Boolean
        Public IsPressured As Boolean
        Public Pressure As Double
        Public UseAdhesionFactors As Boolean
        Public aC1 As Double
        Public aC2 As Double
        Public Clim1 As Double
        Public Clim2 As Double
        Public UseC_mult As Boolean
        Public Cmult As Double
        Public UseDFR_mult As Boolean
        Public DFRmult As Double
        Public FixColor As Color
        Public StrandColor As Color
    End Structure

    ''' <summary>Tendon capacity Factor·Fy·Afree as a force (UnitF·UnitL).</summary>
    Public Function TiebackFmax(ByRef TB As Tieback, ByRef MyI As ProjectInformation, ByVal Factor As Double) As Double
        Throw New NotImplementedException
    End Function

    Public Function TiebackMatchingIndex(ByRef TB As Tieback, ByRef L() As Tieback) As Integer
        Throw New NotImplementedException
    End Function

    Public Sub DrawPlan_Tieback(ByRef g As Graphics, ByRef SP As Support, ByRef TB As Tieback, ByVal MyN As Integer, ByVal Xo As Double, ByVal Yo As Double, ByVal Ycoord As Double,
                                ByRef MyG As GraphSetting, ByRef MyI As ProjectInformation, ByVal X As Double, ByVal Angle As Double)
        Throw New NotImplementedException
    End Sub

End Module
