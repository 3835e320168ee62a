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
        Return Factor * TB.Fy * TB.Afree * MyI.ConvFY
    End Function

    ''' <summary>
    ''' Tendon area needed for the tieback load Load (force) with the safety factor SF and the tendon
    ''' factor Rtb of steel code CodeIndex: Load·SF / (Rtb·Fy·ConvFY). With OptSetArea the tieback
    ''' takes it: a strand tendon gets whole strands of its present strand area (Afree / Nstrands),
    ''' a bar the area itself. Returns the required area (UnitA).
    ''' </summary>
    Public Function Tieback_Amin(ByRef TB As Tieback, ByVal Load As Double, ByVal OptSetArea As Boolean, ByRef MyI As ProjectInformation, ByVal OptStrands As Boolean,
                                 ByVal OptRound As Boolean, ByVal OptAllowMore As Boolean, ByVal SF As Double, ByVal SizeStandard As Integer, ByVal CodeIndex As Integer) As Double
        Dim Rtb As Double = 0.6
        If CodeIndex >= 0 AndAlso CodeIndex < SteelCodes.Count Then Rtb = SteelCodes(CodeIndex).Rtb
        If TB.Fy <= 0 OrElse Rtb <= 0 OrElse MyI.ConvFY <= 0 Then Return 0
        Dim Areq As Double = Math.Abs(Load) * If(SF > 0, SF, 1.0#) / (Rtb * TB.Fy * MyI.ConvFY)
        If OptSetArea Then
            If TB.Type = 0 AndAlso TB.Nstrands > 0 AndAlso TB.Afree > 0 Then
                Dim A1 As Double = TB.Afree / TB.Nstrands
                TB.Nstrands = Math.Max(1, Math.Ceiling(Areq / A1 - 0.000001))
                TB.Afree = TB.Nstrands * A1
            Else
                TB.Afree = If(OptRound, Math.Ceiling(Areq * 100) / 100, Areq)
            End If
        End If
        Return Areq
    End Function

    Public Function TiebackMatchingIndex(ByRef TB As Tieback, ByRef L() As Tieback) As Integer
        If L Is Nothing Then Return -1
        For i As Integer = 0 To L.GetUpperBound(0)
            Dim K As Tieback = L(i)
            If K.Name = TB.Name AndAlso K.Type = TB.Type AndAlso K.Nstrands = TB.Nstrands AndAlso K.Dstrand = TB.Dstrand AndAlso K.Afree = TB.Afree AndAlso
               K.Afix = TB.Afix AndAlso K.Dfix = TB.Dfix AndAlso K.Fy = TB.Fy AndAlso K.Efree = TB.Efree AndAlso K.AllSTR = TB.AllSTR AndAlso K.RebarMatIndex = TB.RebarMatIndex Then Return i
        Next
        Return -1
    End Function

    Public Sub DrawPlan_Tieback(ByRef g As Graphics, ByRef SP As Support, ByRef TB As Tieback, ByVal MyN As Integer, ByVal Xo As Double, ByVal Yo As Double, ByVal Ycoord As Double,
                                ByRef MyG As GraphSetting, ByRef MyI As ProjectInformation, ByVal X As Double, ByVal Angle As Double)
        If SP Is Nothing Then Exit Sub
        Dim i As Integer = If(MyG.ReverseX, -1, 1), j As Integer = If(MyG.ReverseY, -1, 1)
        Dim X0 As Double = If(MyG.ReverseX, MyG.Xmax, MyG.Xmin), Y0 As Double = If(MyG.ReverseY, MyG.Ymax, MyG.Ymin)
        ' the tieback leaves the wall at X along the plan direction Angle (radians); its plan
        ' length is (Lfree + Lfix)·cos(inclination)
        Dim c As Double = Math.Cos(SP.Angle * Math.PI / 180.0#)
        Dim Xf As Double = X + SP.Lfree * c * Math.Cos(Angle), Yf As Double = Ycoord + SP.Lfree * c * Math.Sin(Angle)
        Dim Xe As Double = Xf + SP.Lfix * c * Math.Cos(Angle), Ye As Double = Yf + SP.Lfix * c * Math.Sin(Angle)
        Dim P0 As New PointF(CSng(Xo + (X - X0) * i * MyG.ScaleX), CSng(Yo + (Ycoord - Y0) * j * MyG.ScaleY))
        Dim P1 As New PointF(CSng(Xo + (Xf - X0) * i * MyG.ScaleX), CSng(Yo + (Yf - Y0) * j * MyG.ScaleY))
        Dim P2 As New PointF(CSng(Xo + (Xe - X0) * i * MyG.ScaleX), CSng(Yo + (Ye - Y0) * j * MyG.ScaleY))
        Dim Active As Boolean = SP.IsActive IsNot Nothing AndAlso SP.IsActive.Length > 0 AndAlso SP.IsActive(Math.Max(0, Math.Min(MyN, SP.IsActive.GetUpperBound(0))))
        Using Pfree As New Pen(If(Active, If(TB.StrandColor.IsEmpty, Color.DarkBlue, TB.StrandColor), Color.DimGray), 1),
              Pfix As New Pen(If(Active, If(TB.FixColor.IsEmpty, Color.Gray, TB.FixColor), Color.DimGray), 4)
            g.DrawLine(Pfree, P0, P1)
            g.DrawLine(Pfix, P1, P2)
        End Using
    End Sub

End Module
