''' <summary>Stage settings of the wedge and slope pressure methods, and the gravity-wall infill zones.</summary>
Partial Module MOD_SlopeStabl

    ''' <summary>WedgeAnalysisSettings.WedgeAnalysisType: 0 trial wedges on the wall, 1 the program's own sliding-surface search (CriticalFailureSearch).</summary>
    Public Enum WedgeAnalysisTypes
        TrialWedges = 0
        DeepEX_Method = 1
    End Enum

    ''' <summary>
    ''' Wedge analysis of a stage: the method (WedgeAnalysisTypes), optimisation, the bounds of the
    ''' trial wedge angles as factors on the Rankine angle (Wedge_ACTmin/max, Wedge_PASmin/max), their
    ''' steps, forced wedges, the distribution angle THETA (degrees) and the pressure rating option.
    ''' </summary>
    Public Structure WedgeAnalysisSettings
        Public WedgeAnalysisType As Integer
        Public UseWedgeOptimization As Boolean
        Public UseDistributionAngleActive As Boolean
        Public WEDGE_ADJUST_FOR_LIMITS As Boolean
        Public Wedge_ACTmin As Double
        Public Wedge_ACTmax As Double
        Public Wedge_PASmin As Double
        Public Wedge_PASmax As Double
        Public Wedge_ACT_DX As Double
        Public Wedge_PAS_DX As Double
        Public Wedge_ForceACT As Boolean
        Public Wedge_ForcePAS As Boolean
        Public THETA As Double
        Public UsePressureRatingMethod As Boolean
    End Structure

    ''' <summary>
    ''' Active pressure below subgrade with a sloping pressure diagram: the pressure at the start
    ''' (PressureStart), its slope above and below the water table, and mH (a fraction of the height
    ''' H) used when UseH.
    ''' </summary>
    Public Structure ActivePressureSlopeSettingsBelowSubgrade
        Public PressureStart As Double
        Public ActiveSlope As Double
        Public ActiveSlopeBelowGWT As Double
        Public mH As Double
        Public UseH As Boolean
    End Structure

    ''' <summary>Passive resistance with a sloping diagram starting DepthToStart below the excavation.</summary>
    Public Structure PassivePressureSlopeSettings
        Public DepthToStart As Double
        Public PressureStart As Double
        Public PassiveSlope As Double
        Public PassiveSlopeBelowGWT As Double
    End Structure

    ''' <summary>
    ''' Caltrans trenching and shoring options: span moments wL²/WLbyVAL (OptModifyWL2), top strut
    ''' force multiplier mTopStrut, fixity depth percent, negative displacement at the base and the
    ''' cantilever deflection method.
    ''' </summary>
    Public Structure CALTRANS_CT_Settings
        Public NegPercentDX As Double
        Public WLbyVAL As Double
        Public mTopStrut As Double
        Public UseCantileverDeflectionMethod As Boolean
        Public MultiplyTopStrutForce As Boolean
        Public AssumeNegativeDisplacementAtBase As Boolean
        Public OptModifyWL2 As Boolean
        Public DoFixDepthPercent As Double
    End Structure

    ''' <summary>Apparent (total) pressure envelope of a stage on the wall nodes: PressI / PressJ at the node elevations of the wall results.</summary>
    Public Class ApparentPressureEnvelope
        Public PressI() As Double
        Public PressJ() As Double

        ''' <summary>
        ''' Sets the envelope of every stage of wall 0 of DS (its results' TotalApparentEnv): at each
        ''' node the total driving pressure, soil (Tpres) plus surcharges (Qpres), the largest of
        ''' that stage and all earlier ones (lagging is designed for the worst so far).
        ''' </summary>
        Public Sub GenerateForDS(ByRef DS As DesignSection)
            Dim W As WallResults = DS.Staging(0).Wres
            If W Is Nothing OrElse W.EL Is Nothing OrElse W.TpresI Is Nothing Then Exit Sub
            Dim nD As Integer = W.EL.GetUpperBound(0)
            Dim nS As Integer = Math.Min(DS.GetNumberOfStages(), W.TpresI.GetUpperBound(1))
            If W.TotalApparentEnv Is Nothing OrElse W.TotalApparentEnv.GetUpperBound(0) < nS Then ReDim Preserve W.TotalApparentEnv(nS)
            Dim MaxI(nD) As Double, MaxJ(nD) As Double
            For n As Integer = 0 To nS
                If W.TotalApparentEnv(n) Is Nothing Then W.TotalApparentEnv(n) = New ApparentPressureEnvelope
                Dim E As ApparentPressureEnvelope = W.TotalApparentEnv(n)
                ReDim E.PressI(nD), E.PressJ(nD)
                For j As Integer = 0 To nD
                    Dim pI As Double = W.TpresI(j, n), pJ As Double = W.TpresJ(j, n)
                    If W.QpresI IsNot Nothing Then pI += W.QpresI(j, n) : pJ += W.QpresJ(j, n)
                    MaxI(j) = Math.Max(MaxI(j), Math.Abs(pI))
                    MaxJ(j) = Math.Max(MaxJ(j), Math.Abs(pJ))
                    E.PressI(j) = MaxI(j)
                    E.PressJ(j) = MaxJ(j)
                Next
            Next
        End Sub
    End Class

    ''' <summary>Rowe's moment reduction for flexible cantilever sheet piles.</summary>
    Public Class RowesMethodOfMomentReduction
        ''' <summary>
        ''' Reduces the wall moments of stage MyN by Rowe's factor for its flexibility rho = L^4 / EI
        ''' (L the wall length, in m and kN-m2/m): 1 up to log(rho) = -3.5, falling linearly to 0.5
        ''' at log(rho) = -2 and 0.5 beyond (dense granular soil).
        ''' </summary>
        Public Sub ApplyRowesMethod_Cantilever(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef ST As Stage, ByRef Windex As Integer, ByRef DS As DesignSection, ByRef Soils() As Soil)
            Dim R As Double = ReductionFactor(MyW, MyN, DS)
            If R >= 1 OrElse MyW.M Is Nothing Then Exit Sub
            For j As Integer = 0 To MyW.M.GetUpperBound(0)
                MyW.M(j, MyN) *= R
            Next
        End Sub

        Public Function ReductionFactor(ByRef MyW As WallResults, ByVal MyN As Integer, ByRef DS As DesignSection) As Double
            If MyW Is Nothing OrElse MyW.EL Is Nothing OrElse MyW.EI Is Nothing Then Return 1
            Dim L As Double = Math.Abs(MyW.EL(0) - MyW.EL(MyW.EL.GetUpperBound(0)))
            Dim EI As Double = 0
            For j As Integer = 0 To MyW.EI.GetUpperBound(0)
                EI = Math.Max(EI, MyW.EI(j, Math.Min(MyN, MyW.EI.GetUpperBound(1))))
            Next
            If L <= 0 OrElse EI <= 0 Then Return 1
            Dim cL As Double = 1, cEI As Double = 1
            Select Case DS.ProjectInfo.UnitSystem
                Case 1 : cL = 0.3048 : cEI = 4.44822 * 0.3048 * 0.3048 / 0.3048
                Case 3 : cEI = 9.80665
                Case 4 : cEI = 1000
            End Select
            Dim lr As Double = Math.Log10((L * cL) ^ 4 / (EI * cEI))
            If lr <= -3.5 Then Return 1
            If lr >= -2 Then Return 0.5
            Return 1 - 0.5 * (lr + 3.5) / 1.5
        End Function
    End Class

    ''' <summary>
    ''' A zone of soil fill inside a gravity / quay wall (cells of a caisson): its outline pts (X from
    ''' the wall face, Y down from the wall top, negative), the soil MATindex, and the distance
    ''' EndToFromTop below the wall top where the fill ends.
    ''' </summary>
    Public Class InfillZone
        Public pts As New List(Of Dpoint)
        Public MATindex As Integer
        Public EndToFromTop As Double

        Public Function Clone() As InfillZone
            Return New InfillZone With {.pts = New List(Of Dpoint)(pts), .MATindex = MATindex, .EndToFromTop = EndToFromTop}
        End Function

        Public Sub ModifyUnits(ByRef U As ModMain.UnitConversion, ByVal DoRound As Boolean)
            For i As Integer = 0 To pts.Count - 1
                Dim x As Double = pts(i).X * U.L, y As Double = pts(i).Y * U.L
                If DoRound Then x = Math.Round(x, U.rL) : y = Math.Round(y, U.rL)
                pts(i) = New Dpoint With {.X = x, .Y = y}
            Next
            EndToFromTop *= U.L
            If DoRound Then EndToFromTop = Math.Round(EndToFromTop, U.rL)
        End Sub

        Public Function ReturnFillTopElevation(ByVal TopEL As Double, ByVal BaseEL As Double) As Double
            Return Math.Max(TopEL - EndToFromTop, BaseEL)
        End Function

        Public Function ReturnFillBotomElevation(ByVal BaseEL As Double) As Double
            Return BaseEL
        End Function

        Public Function WeightAndCentroidEL(ByVal Mtop As Double, ByVal Rtop As Double, ByVal GammaDry As Double, ByVal GammaTotal As Double, ByVal WaterLevel As Double,
                                            ByRef Ycg As Double, ByRef Xcg As Double, ByVal Xwall As Double, ByVal GammaW As Double) As Double
            ' The cell (plan outline pts, relative to the wall) filled from the base Rtop up to the
            ' fill top below Mtop, per unit length of wall: dry unit weight above the water, total below.
            Dim Wd As Double, Xc As Double
            If Not PlanWidth(Wd, Xc) Then Return 0
            Dim Top As Double = ReturnFillTopElevation(Mtop, Rtop), Bot As Double = Rtop
            If Top <= Bot Then Ycg = Bot : Xcg = Xwall + Xc : Return 0
            Dim Hw As Double = Math.Max(Math.Min(WaterLevel, Top) - Bot, 0)
            Dim Hd As Double = (Top - Bot) - Hw
            Dim W1 As Double = Wd * Hw * GammaTotal, W2 As Double = Wd * Hd * GammaDry
            Dim W As Double = W1 + W2
            If W > 0 Then Ycg = (W1 * (Bot + Hw / 2) + W2 * (Bot + Hw + Hd / 2)) / W Else Ycg = (Top + Bot) / 2
            Xcg = Xwall + Xc
            Return W
        End Function

        Public Function ConcreteWeightAndCentroid(ByVal Mtop As Double, ByVal Rtop As Double, ByVal Gconc As Double, ByRef Ycg As Double) As Double
            ' The concrete the whole cell height (Rtop to Mtop) would hold, per unit length of wall.
            Dim Wd As Double, Xc As Double
            If Not PlanWidth(Wd, Xc) Then Return 0
            Ycg = (Mtop + Rtop) / 2
            Return Wd * Math.Abs(Mtop - Rtop) * Gconc
        End Function

        ''' <summary>Average width of the cell across the wall (its plan area over its length along the wall) and the X of its centroid.</summary>
        Private Function PlanWidth(ByRef Wd As Double, ByRef Xc As Double) As Boolean
            If pts Is Nothing OrElse pts.Count < 3 Then Return False
            Dim n As Integer = pts.Count - 1
            Dim X(n) As Double, Y(n) As Double
            For i As Integer = 0 To n
                X(i) = pts(i).X : Y(i) = pts(i).Y
            Next
            Dim A As Double = Mod_Math.Region_Area(X, Y)
            Dim Yc As Double
            Mod_Math.Region_Area_Centroid(X, Y, A, Xc, Yc)
            Dim Ly As Double = Y.Max() - Y.Min()
            If Ly <= 0 Then Return False
            Wd = Math.Abs(A) / Ly
            Return True
        End Function

        Public Shared Sub WriteXMLlist(ByRef w As System.Xml.XmlWriter, ByRef L As List(Of InfillZone), ByVal ElementName As String)
            w.WriteStartElement(ElementName)
            If L IsNot Nothing Then
                For Each Z As InfillZone In L
                    w.WriteStartElement("InfillZone")
                    w.WriteElementString("MATindex", CStr(Z.MATindex))
                    w.WriteElementString("EndToFromTop", Z.EndToFromTop.ToString(Globalization.CultureInfo.InvariantCulture))
                    MOD_XML.WriteDpointListToXML(w, Z.pts, "pts", "pts")
                    w.WriteEndElement()
                Next
            End If
            w.WriteEndElement()
        End Sub

        Public Shared Sub ReadXMLlist(ByRef xn As System.Xml.XmlNode, ByRef L As List(Of InfillZone))
            If L Is Nothing Then L = New List(Of InfillZone) Else L.Clear()
            If xn Is Nothing Then Exit Sub
            For Each c As System.Xml.XmlNode In xn.ChildNodes
                If c.LocalName <> "InfillZone" Then Continue For
                Dim Z As New InfillZone
                For Each f As System.Xml.XmlNode In c.ChildNodes
                    Select Case f.LocalName
                        Case "MATindex" : Z.MATindex = CInt(f.InnerText)
                        Case "EndToFromTop" : Z.EndToFromTop = Double.Parse(f.InnerText, Globalization.CultureInfo.InvariantCulture)
                        Case "pts" : MOD_XML.ReadDpointListFromXML(f, Z.pts)
                    End Select
                Next
                L.Add(Z)
            Next
        End Sub
    End Class

End Module
