' Groundwater of the design-section stages: water levels, pore pressures and the water pressures on the walls.
Module MODwater

    ''' <summary>Surcharge type of a water load (Surcharge.Type).</summary>
    Public Const WaterSurcharge As Integer = 5

    ''' <summary>Water of the whole section: unit weight g and the dewatering option.</summary>
    Public Structure GroundWater
        Public g As Double
        Public OptionDewaterOnBothSides As Boolean
    End Structure

    ''' <summary>
    ''' Water of one stage: Z behind the wall (left of it), Zexc in front of it (right of it), or
    ''' a custom water surface. Mode 1 hydrostatic, 2 one-dimensional flow around the wall, 3
    ''' two-dimensional flownet. Type 0 excavation side drawn down to the dig level less Dexc,
    ''' 1 both sides drawn down, 2 levels kept as given.
    ''' </summary>
    Public Class GroundWaterStageData
        Public Z As Double
        Public Zexc As Double
        Public Dexc As Double
        Public Mode As Integer = 1
        Public Type As Integer
        Public CustomSurface As New SurfaceLine
        Public UseCustomSurface As Boolean
        Public IsTidal As Boolean
        Public UseLining As Boolean
        Public UpdatePressures As Boolean = True
        Public ConstantHead As Boolean
        Public UsePorePressureLines As Boolean

        Public Sub WriteToXML(ByRef w As System.Xml.XmlWriter, ByVal ElementName As String, ByVal ID As String)
            Dim ic = Globalization.CultureInfo.InvariantCulture
            w.WriteStartElement(ElementName)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("Z", Z.ToString("R", ic))
            w.WriteElementString("Zexc", Zexc.ToString("R", ic))
            w.WriteElementString("Dexc", Dexc.ToString("R", ic))
            w.WriteElementString("Mode", CStr(Mode))
            w.WriteElementString("Type", CStr(Type))
            w.WriteElementString("UseCustomSurface", CStr(UseCustomSurface))
            w.WriteElementString("IsTidal", CStr(IsTidal))
            w.WriteElementString("UseLining", CStr(UseLining))
            w.WriteElementString("UpdatePressures", CStr(UpdatePressures))
            w.WriteElementString("ConstantHead", CStr(ConstantHead))
            w.WriteElementString("UsePorePressureLines", CStr(UsePorePressureLines))
            If CustomSurface IsNot Nothing Then CustomSurface.WriteToXML(w, "CustomSurface", "water")
            w.WriteEndElement()
        End Sub

        ''' <summary>Reads the child nodes of the element WriteToXML wrote; absent values keep theirs.</summary>
        Public Sub ReadFromXML(ByRef wn As System.Xml.XmlNodeList)
            If wn Is Nothing Then Exit Sub
            Dim ic = Globalization.CultureInfo.InvariantCulture
            For Each x As System.Xml.XmlNode In wn
                Dim t As String = x.InnerText
                Select Case x.LocalName
                    Case "Z" : Z = Double.Parse(t, ic)
                    Case "Zexc" : Zexc = Double.Parse(t, ic)
                    Case "Dexc" : Dexc = Double.Parse(t, ic)
                    Case "Mode" : Mode = CInt(t)
                    Case "Type" : Type = CInt(t)
                    Case "UseCustomSurface" : UseCustomSurface = CBool(t)
                    Case "IsTidal" : IsTidal = CBool(t)
                    Case "UseLining" : UseLining = CBool(t)
                    Case "UpdatePressures" : UpdatePressures = CBool(t)
                    Case "ConstantHead" : ConstantHead = CBool(t)
                    Case "UsePorePressureLines" : UsePorePressureLines = CBool(t)
                    Case "CustomSurface"
                        CustomSurface = New SurfaceLine
                        CustomSurface.ReadFromXML(x)
                End Select
            Next
        End Sub
    End Class

    ' ---------------------------------------------------------------- levels and pore pressures
    ''' <summary>Unit weight of water in the stress unit per length (g·ConvG).</summary>
    Private Function GammaW(ByRef DS As DesignSection, ByRef MyI As ProjectInformation) As Double
        Dim c As Double = If(MyI.ConvG <> 0, MyI.ConvG, 1.0)
        Return DS.Staging(0).Water.g * c
    End Function

    ''' <summary>The wall (stage holder) whose zone holds X in stage MyN, as Y_SurfaceGeneral picks it.</summary>
    Private Function WallZoneAtX(ByVal MyN As Integer, ByVal X As Double, ByRef DS As DesignSection) As Integer
        Dim LastS As Integer = DS.GetNumberOfWalls
        If LastS <= 0 Then Return 0
        For w As Integer = 0 To LastS
            If X <= DS.Staging(w).S(MyN).GetRightXLimit Then Return w
        Next
        Return LastS
    End Function

    ''' <summary>
    ''' Water elevation at X in stage MyN; WLindx gets the wall whose water data apply there.
    ''' </summary>
    Public Function Water_EL(ByVal MyN As Integer, ByVal X As Double, ByRef DS As DesignSection, Optional ByRef WLindx As Integer = 0) As Double
        Dim w As Integer = WallZoneAtX(MyN, X, DS)
        WLindx = w
        Return Water_EL(MyN, DS.Staging(w).S(MyN).Water, X, DS.Staging(w).MyWall.X)
    End Function

    ''' <summary>Water elevation at X from a stage's water data, for a wall at WallX: Z left of the wall, Zexc right of it, or the custom surface.</summary>
    Public Function Water_EL(ByVal MyN As Integer, ByRef GWT As GroundWaterStageData, ByVal X As Double, ByVal WallX As Double) As Double
        If GWT Is Nothing Then Return Double.MinValue
        If GWT.UseCustomSurface AndAlso GWT.CustomSurface IsNot Nothing Then Return GWT.CustomSurface.Y_Surface(X)
        If X <= WallX Then Return GWT.Z
        Return GWT.Zexc
    End Function

    Public Function Y_water(ByVal MyN As Integer, ByRef GWT As GroundWaterStageData, ByVal X As Double, ByVal WallX As Double) As Double
        Return Water_EL(MyN, GWT, X, WallX)
    End Function

    ''' <summary>Hydrostatic water pressure at (X, Y, Z) of stage MyN (Z the elevation): γw·(water level − Z), not below 0.</summary>
    Public Function Water_UatXYZ(ByVal MyN As Integer, ByRef DS As DesignSection, ByVal X As Double, ByVal Y As Double, ByVal Z As Double, ByRef MyI As ProjectInformation) As Double
        Return Math.Max(0.0, Water_EL(MyN, X, DS) - Z) * GammaW(DS, MyI)
    End Function

    ''' <summary>Water pressure at the point (X, Y elevation) from the stage's water data, the wall of MyW at its X.</summary>
    Public Function Water_UatXYZ(ByVal MyN As Integer, ByRef GWT As GroundWaterStageData, ByRef MyWinst As Object, ByRef MyST As Object, ByRef MySTF As Object,
                                 ByVal X As Double, ByVal Y As Double, ByVal Z As Double, ByVal MyU As Integer, ByRef MyI As ProjectInformation,
                                 ByRef DS As DesignSection, ByRef MyW As Object, ByRef P3 As Object) As Double
        Dim WallX As Double = X
        If MyW IsNot Nothing Then
            Try
                WallX = CDbl(MyW.x)
            Catch ex As Exception
                WallX = X
            End Try
        End If
        Return Water_U(MyN, GWT, X, Y, WallX, MyU, MyI, DS)
    End Function

    Public Function Water_U(ByVal MyN As Integer, ByRef GWT As GroundWaterStageData, ByVal X As Double, ByVal Y As Double, ByVal WallX As Double,
                            ByVal MyU As Integer, ByRef MyI As ProjectInformation, ByRef DS As DesignSection) As Double
        Return Math.Max(0.0, Water_EL(MyN, GWT, X, WallX) - Y) * GammaW(DS, MyI)
    End Function

    ''' <summary>
    ''' Water force on the line from (X1, Y1) to (X2, Y2): the pore pressure integrated along it
    ''' (20 parts, trapezoidal), times LF.
    ''' </summary>
    Public Function Water_LineF(ByVal MyN As Integer, ByRef GWT As GroundWaterStageData, ByRef MyWinst As Object, ByRef MyST As Object,
                                ByVal X1 As Double, ByVal Y1 As Double, ByVal X2 As Double, ByVal Y2 As Double, ByVal LF As Double, ByVal MyU As Integer,
                                ByRef MyI As ProjectInformation, ByRef DS As DesignSection, ByRef MyW As Object, ByRef P3 As Object, ByRef MySTF As Object) As Double
        Dim L As Double = Math.Sqrt((X2 - X1) ^ 2 + (Y2 - Y1) ^ 2)
        If L <= 0 Then Return 0
        Const n As Integer = 20
        Dim F As Double = 0
        Dim uPrev As Double = Water_UatXYZ(MyN, GWT, MyWinst, MyST, MySTF, X1, Y1, 0, MyU, MyI, DS, MyW, P3)
        For k As Integer = 1 To n
            Dim t As Double = k / n
            Dim u As Double = Water_UatXYZ(MyN, GWT, MyWinst, MyST, MySTF, X1 + t * (X2 - X1), Y1 + t * (Y2 - Y1), 0, MyU, MyI, DS, MyW, P3)
            F += 0.5 * (u + uPrev) * L / n
            uPrev = u
        Next
        Return F * LF
    End Function

    ''' <summary>Hydrostatic water force on the vertical line at X between Y1 and Y2; Zwater gets the water level there.</summary>
    Public Function Water_between_two_points(ByRef DS As DesignSection, ByVal MyN As Integer, ByVal X As Double, ByVal Y1 As Double, ByVal Y2 As Double,
                                             ByRef Zwater As Double, ByRef P3 As Object) As Double
        Zwater = Water_EL(MyN, X, DS)
        Dim top As Double = Math.Min(Math.Max(Y1, Y2), Zwater)
        Dim bot As Double = Math.Min(Y1, Y2)
        If top <= bot Then Return 0
        Dim g As Double = GammaW(DS, DS.ProjectInfo)
        ' pressure 0 at top (or γ(Zwater − top)) growing to γ(Zwater − bot)
        Return 0.5 * g * ((Zwater - top) + (Zwater - bot)) * (top - bot)
    End Function

    ''' <summary>
    ''' Sets the excavation-side water of stages FromStage..ToStage of wall Windex from their
    ''' type: the dig level (first point right of the wall) less Dexc, never above Z; with type 1
    ''' or the section's dewatering option the retained side is drawn down as well.
    ''' </summary>
    Public Sub Set_GroundWaterEL(ByRef GW As GroundWater, ByVal FromStage As Integer, ByVal ToStage As Integer, ByRef DS As DesignSection, ByVal Windex As Integer)
        Dim SH = DS.Staging(Windex)
        For k As Integer = Math.Max(FromStage, 0) To Math.Min(ToStage, SH.S.Count - 1)
            Dim ST = SH.S(k)
            Dim W As GroundWaterStageData = ST.Water
            If W Is Nothing OrElse W.UseCustomSurface Then Continue For
            If W.Type = 2 Then Continue For
            Dim dig As Double = ST.SurfaceR(0).Y - W.Dexc
            W.Zexc = Math.Min(W.Z, dig)
            If W.Type = 1 AndAlso GW.OptionDewaterOnBothSides Then W.Z = W.Zexc
        Next
    End Sub

    ''' <summary>Copies the section water W1 into W2: the unit weight when CopyWeight, the dewatering option when CopyOptions.</summary>
    Public Sub CopyWater(ByRef W1 As GroundWater, ByRef W2 As GroundWater, ByVal CopyWeight As Boolean, ByVal CopyOptions As Boolean)
        If CopyWeight Then W2.g = W1.g
        If CopyOptions Then W2.OptionDewaterOnBothSides = W1.OptionDewaterOnBothSides
    End Sub

    ''' <summary>The water left of a wall (its Z, stages S) is the excavation water (Zexc) of the wall before it (stages Sprev).</summary>
    Public Sub PassLeftZSideWaterToRightZexc(ByRef S As List(Of Stage), ByRef Sprev As List(Of Stage))
        If S Is Nothing OrElse Sprev Is Nothing Then Exit Sub
        For k As Integer = 0 To Math.Min(S.Count, Sprev.Count) - 1
            If S(k).Water Is Nothing Then Continue For
            If Sprev(k).Water Is Nothing Then Sprev(k).Water = New GroundWaterStageData
            Sprev(k).Water.Zexc = S(k).Water.Z
        Next
    End Sub

    ''' <summary>
    ''' A lining seals the excavation side: for every stage it plugs the right side of the first
    ''' wall and the left side of a second wall, and unplugs them without a lining.
    ''' </summary>
    Public Sub Pass_LininingBooleansOnModeL(ByRef DS As DesignSection)
        For w As Integer = 0 To DS.GetNumberOfWalls
            For Each ST In DS.Staging(w).S
                If ST.Water Is Nothing Then Continue For
                If w = 0 Then
                    ST.WaterIsPluggedRight = ST.Water.UseLining
                Else
                    ST.WaterIsPluggedLeft = ST.Water.UseLining
                End If
            Next
        Next
    End Sub

    ' ---------------------------------------------------------------- pressures on the wall
    ''' <summary>
    ''' Water pressures WpresL/WpresR of stage MyN at the nodes of MyW. Mode 1 hydrostatic from
    ''' the levels left and right of the wall; modes 2 and 3 (one wall) one-dimensional seepage
    ''' around the wall toe with the head lost evenly along the path.
    ''' </summary>
    Public Sub Calculate_WaterPressures(ByVal MyN As Integer, ByRef MyW As Object, ByRef MyST As Object, ByRef GWT As GroundWaterStageData, ByRef MyB As Boring,
                                        ByRef MyI As ProjectInformation, ByRef MySoils() As Soil, ByRef tempUserCode As Object, ByRef DS As DesignSection,
                                        ByRef UseCustomLineMode As Boolean, ByRef MyWinst As Object, ByVal RecordXML As Boolean, ByRef MyScratch As Object, ByRef P3 As Object)
        Dim W As WallResults = MyW
        Dim ST As Stage = MyST
        If W Is Nothing OrElse ST Is Nothing OrElse GWT Is Nothing Then Exit Sub
        Dim g As Double = GammaW(DS, MyI)
        Dim wL As Double, wR As Double
        ST.GetLeftRightWaterElev(wL, wR, W.x)
        Dim sL As Double = ST.GetSurfaceELleft
        Dim sR As Double = ST.GetSurfaceELright
        Dim n As Integer = W.EL.GetUpperBound(0)
        Dim toe As Double = W.EL(n)
        If GWT.Mode >= 2 AndAlso Math.Abs(wL - wR) > 0.000001 Then
            Set_SeepagePressures(W, MyN, wL, wR, sL, sR, toe, g)
        Else
            For i As Integer = 0 To n
                W.WpresL(i, MyN) = Math.Max(0.0, wL - W.EL(i)) * g
                W.WpresR(i, MyN) = Math.Max(0.0, wR - W.EL(i)) * g
            Next
        End If
        If RecordXML AndAlso ST.MyXML IsNot Nothing Then
            ST.MyXML.Add_SimpleEqual("Water level on left side", "z.w.L", Math.Round(wL, 3), MyI.UnitL)
            ST.MyXML.Add_SimpleEqual("Water level on right side", "z.w.R", Math.Round(wR, 3), MyI.UnitL)
        End If
    End Sub

    ''' <summary>
    ''' One-dimensional flow around the wall: the water enters the soil on the left at
    ''' min(water level, ground), runs down the wall to the toe and up to min(water level, ground)
    ''' on the right, losing the head difference evenly along that path. Above the soil the
    ''' water is hydrostatic.
    ''' </summary>
    Private Sub Set_SeepagePressures(ByRef W As WallResults, ByVal MyN As Integer, ByVal wL As Double, ByVal wR As Double,
                                     ByVal sL As Double, ByVal sR As Double, ByVal toe As Double, ByVal g As Double)
        Dim topL As Double = Math.Max(Math.Min(wL, sL), toe)
        Dim topR As Double = Math.Max(Math.Min(wR, sR), toe)
        Dim Lpath As Double = (topL - toe) + (topR - toe)
        Dim dh As Double = wL - wR
        For i As Integer = 0 To W.EL.GetUpperBound(0)
            Dim z As Double = W.EL(i)
            Dim h As Double
            If z >= topL OrElse Lpath <= 0 Then
                h = wL
            Else
                h = wL - dh * (topL - z) / Lpath
            End If
            W.WpresL(i, MyN) = Math.Max(0.0, h - z) * g
            If z >= topR OrElse Lpath <= 0 Then
                h = wR
            Else
                h = wL - dh * ((topL - toe) + (z - toe)) / Lpath
            End If
            W.WpresR(i, MyN) = Math.Max(0.0, h - z) * g
        Next
    End Sub

    ''' <summary>
    ''' Water pressures of stage MyN for two walls. Mode 3 solves the two-dimensional flownet of
    ''' the section (FlowNetCalculator grid, heads by successive over-relaxation) and places its
    ''' pore pressures on both walls; other modes treat each wall on its own.
    ''' </summary>
    Public Sub Calculate_WaterPressures_2WALLS(ByVal MyN As Integer, ByRef MyW As Object, ByRef MyST As Object, ByRef MyST2 As Object,
                                               ByRef GWT As GroundWaterStageData, ByRef GWT2 As GroundWaterStageData, ByRef MyB As Boring, ByVal Windex As Integer,
                                               ByRef MyI As ProjectInformation, ByRef MySoils() As Soil, ByRef tempUserCode As Object, ByRef DS As DesignSection,
                                               ByRef UseCustomLineMode As Boolean, ByVal RecordXML As Boolean, ByRef MyScratch As Object, ByRef P3 As Object)
        Dim ST1 As Stage = MyST, ST2 As Stage = MyST2
        If GWT IsNot Nothing AndAlso GWT.Mode = 3 AndAlso DS.GetNumberOfWalls >= 1 Then
            Try
                Dim NoW As Integer = DS.GetNumberOfWalls
                Dim Pw(,) As GroundWaterPoint = Nothing
                Dim GRF As New GraphSetting
                GRF.Ymin = DS.ProjectInfo.Bottom
                Dim Ny_A(100000) As Integer
                Dim nxW(NoW + 1) As Integer
                Dim nyW(NoW + 1) As Integer
                Dim code As General_SoilCode = tempUserCode
                FlowNetCalculator.Set_GroundWaterGrid_MultWalls(MyN, ST1, Pw, GRF, Ny_A, nxW, nyW, MySoils, code, MyB, DS, UseCustomLineMode, P3)
                FlowNetCalculator.Set_FullFlowNodes_MultWALLS(MyN, Pw, Ny_A, nxW, nyW, DS)
                FlowNetCalculator.Set_DefaultFlowBoundaries_MultWALLS(MyN, ST1, Pw, nxW, nyW, DS)
                SolveFlowNetHeads(Pw)
                Dim g As Double = GammaW(DS, MyI)
                For i As Integer = 0 To Pw.GetUpperBound(0)
                    For j As Integer = 0 To Pw.GetUpperBound(1)
                        If Pw(i, j).IsActive Then Pw(i, j).u = Math.Max(0.0, Pw(i, j).H - Pw(i, j).Y) * g Else Pw(i, j).u = 0
                    Next
                Next
                FlowNetCalculator.U_Wall_FlowNet_MultWalls(MyN, Pw, DS.ProjectInfo.UnitSystem, MyI, DS, P3)
                FlowNetCalculator.CalculateWaterFlowsMultWalls(MyN, Pw, Ny_A, nxW, DS)
                FlowNetCalculator.Calculate_GWT_SoilStresses_MultWALLS(Pw, MyN, MyB, DS.ProjectInfo.UnitSystem, MySoils, DS, code, P3)
                ST1.Pwp = Pw
                ST1.FlowNetIsCalculated = True
                Exit Sub
            Catch ex As Exception
                ST1.FlowNetIsCalculated = False
            End Try
        End If
        ' each wall on its own
        For w As Integer = 0 To DS.GetNumberOfWalls
            Dim SH = DS.Staging(w)
            If MyN > SH.S.Count - 1 Then Continue For
            Calculate_WaterPressures(MyN, SH.Wres, SH.S(MyN), SH.S(MyN).Water, MyB, MyI, MySoils, tempUserCode, DS, UseCustomLineMode, SH.MyWall, RecordXML, MyScratch, P3)
        Next
    End Sub

    ''' <summary>
    ''' Steady seepage heads on the flownet grid: every active node without a defined head takes
    ''' the conductivity-weighted mean of its active neighbours (no flow across inactive or closed
    ''' nodes), by successive over-relaxation until the largest change is below 1e-5.
    ''' </summary>
    Private Sub SolveFlowNetHeads(ByRef Pw(,) As GroundWaterPoint)
        Dim Nx As Integer = Pw.GetUpperBound(0), Ny As Integer = Pw.GetUpperBound(1)
        Const omega As Double = 1.7
        For it As Integer = 1 To 20000
            Dim dmax As Double = 0
            For i As Integer = 0 To Nx
                For j As Integer = 0 To Ny
                    Dim P = Pw(i, j)
                    If Not P.IsActive OrElse P.DefinedHead OrElse P.ClosedFlow Then Continue For
                    Dim sw As Double = 0, sh As Double = 0
                    AddNeighbour(Pw, i, j, i - 1, j, True, sw, sh)
                    AddNeighbour(Pw, i, j, i + 1, j, True, sw, sh)
                    AddNeighbour(Pw, i, j, i, j - 1, False, sw, sh)
                    AddNeighbour(Pw, i, j, i, j + 1, False, sw, sh)
                    If sw <= 0 Then Continue For
                    Dim hNew As Double = P.H + omega * (sh / sw - P.H)
                    dmax = Math.Max(dmax, Math.Abs(hNew - P.H))
                    Pw(i, j).H = hNew
                Next
            Next
            If dmax < 0.00001 Then Exit For
        Next
    End Sub

    Private Sub AddNeighbour(ByRef Pw(,) As GroundWaterPoint, ByVal i As Integer, ByVal j As Integer, ByVal i2 As Integer, ByVal j2 As Integer,
                             ByVal Horizontal As Boolean, ByRef sw As Double, ByRef sh As Double)
        If i2 < 0 OrElse j2 < 0 OrElse i2 > Pw.GetUpperBound(0) OrElse j2 > Pw.GetUpperBound(1) Then Exit Sub
        Dim Q = Pw(i2, j2)
        If Not Q.IsActive OrElse Q.ClosedFlow Then Exit Sub
        Dim d As Double = If(Horizontal, Math.Abs(Q.X - Pw(i, j).X), Math.Abs(Q.Y - Pw(i, j).Y))
        If d <= 0 Then Exit Sub
        Dim k As Double
        If Horizontal Then k = 0.5 * (Pw(i, j).Kx + Q.Kx) Else k = 0.5 * (Pw(i, j).Ky + Q.Ky)
        If k <= 0 Then k = 1.0
        Dim wgt As Double = k / (d * d)
        sw += wgt
        sh += wgt * Q.H
    End Sub

    ''' <summary>
    ''' Net water on the wall of stage MyN: Wnet = F_WaterDR·u(driving side) − F_WaterRES·u(resisting
    ''' side), the driving side left for MyDrSide −1. With the net-water method the net pressure
    ''' (unfactored) is put on the side it acts on and the other side is set to zero.
    ''' </summary>
    Public Sub Place_NetWaterPressuresToWall(ByVal MyN As Integer, ByRef MyW As Object, ByVal MyDrSide As Integer, ByVal F_WaterDR As Double,
                                             ByVal F_WaterRES As Double, ByVal UseNetWater As Boolean)
        Dim W As WallResults = MyW
        If W Is Nothing OrElse W.EL Is Nothing Then Exit Sub
        If F_WaterDR <= 0 Then F_WaterDR = 1
        If F_WaterRES <= 0 Then F_WaterRES = 1
        For i As Integer = 0 To W.EL.GetUpperBound(0)
            Dim uDR As Double, uRES As Double
            If MyDrSide = 1 Then
                uDR = W.WpresR(i, MyN) : uRES = W.WpresL(i, MyN)
            Else
                uDR = W.WpresL(i, MyN) : uRES = W.WpresR(i, MyN)
            End If
            If W.Wnet IsNot Nothing Then W.Wnet(i, MyN) = F_WaterDR * uDR - F_WaterRES * uRES
            If UseNetWater Then
                Dim net As Double = uDR - uRES
                If MyDrSide = 1 Then
                    W.WpresR(i, MyN) = Math.Max(net, 0) : W.WpresL(i, MyN) = Math.Max(-net, 0)
                Else
                    W.WpresL(i, MyN) = Math.Max(net, 0) : W.WpresR(i, MyN) = Math.Max(-net, 0)
                End If
            End If
        Next
    End Sub

    ' ---------------------------------------------------------------- flownet grid helpers
    ''' <summary>Makes grid node (i, j) an ordinary soil node: active, open to flow, its head solved unless Type is not 0 (head fixed at H).</summary>
    Public Sub Set_StandardGWTboundary(ByRef Pw(,) As GroundWaterPoint, ByVal i As Integer, ByVal j As Integer, ByVal Type As Double)
        Pw(i, j).IsActive = True
        Pw(i, j).ClosedFlow = False
        Pw(i, j).DefinedHead = (Type <> 0)
    End Sub

    ''' <summary>
    ''' Flow leaving the ground between grid columns i1 and i2: at the top active node of each
    ''' column (row Ny_A), k·Δh/Δy times the column width.
    ''' </summary>
    Public Function FlowQuantity(ByRef Pw(,) As GroundWaterPoint, ByVal i1 As Integer, ByVal i2 As Integer, ByRef Ny_A() As Integer) As Double
        Dim Q As Double = 0
        Dim Nx As Integer = Pw.GetUpperBound(0), Ny As Integer = Pw.GetUpperBound(1)
        For i As Integer = Math.Max(i1, 0) To Math.Min(i2, Nx)
            Dim j As Integer = Math.Max(Ny_A(i), 0)
            If j + 1 > Ny Then Continue For
            Dim A = Pw(i, j), B = Pw(i, j + 1)
            If Not A.IsActive OrElse Not B.IsActive Then Continue For
            Dim dy As Double = A.Y - B.Y
            If dy <= 0 Then Continue For
            Dim xl As Double = If(i > 0, Pw(i - 1, j).X, A.X), xr As Double = If(i < Nx, Pw(i + 1, j).X, A.X)
            Dim width As Double = 0.5 * (xr - xl)
            Dim k As Double = 0.5 * (A.Ky + B.Ky)
            Q += k * (B.H - A.H) / dy * width
        Next
        Return Q
    End Function

    ''' <summary>Moves each grid row nearest to a layer boundary of the boring onto that boundary (when within half a row).</summary>
    Public Sub WaterFlow_InsertBoundaryPointsAtLayers(ByRef MyB As Boring, ByRef Pw(,) As GroundWaterPoint, ByRef MyI As ProjectInformation)
        If MyB Is Nothing OrElse Pw Is Nothing Then Exit Sub
        Dim Nx As Integer = Pw.GetUpperBound(0), Ny As Integer = Pw.GetUpperBound(1)
        For L As Integer = 2 To MyB.MyLayers.Count - 1
            Dim EL As Double = MyB.MyLayers(L).EL
            For i As Integer = 0 To Nx
                Dim best As Integer = -1, bd As Double = Double.MaxValue
                For j As Integer = 1 To Ny - 1
                    Dim d As Double = Math.Abs(Pw(i, j).Y - EL)
                    If d < bd Then bd = d : best = j
                Next
                If best < 0 Then Continue For
                Dim half As Double = 0.5 * Math.Min(Math.Abs(Pw(i, best - 1).Y - Pw(i, best).Y), Math.Abs(Pw(i, best + 1).Y - Pw(i, best).Y))
                If bd > 0 AndAlso bd <= half Then Pw(i, best).Y = EL
            Next
        Next
    End Sub

End Module
