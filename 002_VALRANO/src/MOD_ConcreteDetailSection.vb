''' <summary>
''' A concrete section detailed bar by bar: the outline, the positioned rebars and steel beams,
''' the axial-moment interaction envelope and the drawing of the section.
''' Section coordinates have their origin at the centre of the section's bounding box, y up.
''' The envelope is computed in US units (in, kip, ksi) and returned in the units of the project:
''' Menv in moment units (kip-ft US), Nenv in force units, compression positive; a positive
''' moment compresses the top face (bottom bars in tension).
''' </summary>
Module MOD_ConcreteDetailSection

    Public Structure sNode
        Public X As Double
        Public Y As Double
        Public Sub New(ByVal X As Double, ByVal Y As Double)
            Me.X = X
            Me.Y = Y
        End Sub
    End Structure

    ''' <summary>One bar at (X, Y) (section units), its bar, group ("TOP", "BOTTOM", "LEFT",
    ''' "RIGHT" or "Group n" for user layers) and its selection and detection state.</summary>
    Public Structure RebarPositioned
        Public X As Double
        Public Y As Double
        Public R As Rebar
        Public GROUP As String
        Public IsSelected As Boolean
        Public IsDetected As Boolean
    End Structure

    ''' <summary>A steel beam embedded in a concrete section, centred at (X, Y) (section units);
    ''' Angle 90 turns the beam's web horizontal.</summary>
    Public Class SteelBeamPositioned
        Public BM As MOD_SteelBeams.SteelBeam
        Public X As Double
        Public Y As Double
        Public Angle As Double
    End Class

    ''' <summary>Number of horizontal strips the concrete is cut into for the envelope.</summary>
    Private Const nStrips As Integer = 200
    ''' <summary>Number of neutral-axis positions per direction of the envelope sweep.</summary>
    Private Const nSweep As Integer = 60

    Public Class ConcreteDetailedSection
        Public Outline() As sNode
        Public MyRB() As RebarPositioned
        Public GRP As String = ""
        Public Menv() As Double
        Public Nenv() As Double

        ' The section the detail was made from (section units of the project).
        Private Sec As MOD_ConcreteSections.ConcreteSection
        Private MyU As Integer = 1
        ' Drawing state: scale, offsets and the last mouse position in section units.
        Private DrawSCL As Double = 1
        Private DrawX0 As Double
        Private DrawY0 As Double
        Private Const Margin As Double = 10

        Private ReadOnly Property Hh As Double
            Get
                Return If(Sec Is Nothing, 0, Sec.H / 2.0#)
            End Get
        End Property

        ''' <summary>Width of the rectangle or of the flange (Bf, Tw when Bf is 0).</summary>
        Private Shared Function RectWidth(ByRef S As MOD_ConcreteSections.ConcreteSection) As Double
            Return If(S.Bf > 0, S.Bf, S.Tw)
        End Function

        Private Shared Function IsRound(ByRef S As MOD_ConcreteSections.ConcreteSection) As Boolean
            Return S.Type = ConcreteSectionType.Circular OrElse S.Type = ConcreteSectionType.Round OrElse S.Type = ConcreteSectionType.Octagon
        End Function

        ''' <summary>Builds the outline and the positioned bars of S: the top, bottom and side sets
        ''' (OptTop, OptSides, OptBot choose which) or the user layers when S uses them. Layers of a
        ''' rectangle are given from mid-depth, those of flanged sections from the bottom face.</summary>
        Public Sub SetFromConcreteSection(ByRef S As MOD_ConcreteSections.ConcreteSection, ByVal Angle As Double, ByVal OptTop As Boolean, ByVal OptSides As Boolean, ByVal OptBot As Boolean,
                                          ByVal View As Integer, ByVal IsBeam As Boolean, ByVal GeneralMode As Integer,
                                          Optional ByRef MCONC() As StructuralMaterial = Nothing, Optional ByRef MREB() As StructuralMaterial = Nothing,
                                          Optional ByRef MyI As ProjectInformation = Nothing)
            Sec = New MOD_ConcreteSections.ConcreteSection(0)
            S.Copy(Sec)
            MyU = Math.Max(1, MyI.UnitSystem)
            Menv = Nothing
            Nenv = Nothing
            Dim H2 As Double = S.H / 2.0#
            Dim B As Double = RectWidth(S)
            Dim L As New List(Of sNode)
            If IsRound(S) Then
                For i As Integer = 0 To 35
                    Dim t As Double = 2 * Math.PI * i / 36
                    L.Add(New sNode(H2 * Math.Cos(t), H2 * Math.Sin(t)))
                Next
            Else
                Select Case S.Type
                    Case ConcreteSectionType.Tsection, ConcreteSectionType.General
                        L.AddRange({New sNode(-S.Tw / 2, -H2), New sNode(S.Tw / 2, -H2), New sNode(S.Tw / 2, H2 - S.Tf), New sNode(S.Bf / 2, H2 - S.Tf),
                                    New sNode(S.Bf / 2, H2), New sNode(-S.Bf / 2, H2), New sNode(-S.Bf / 2, H2 - S.Tf), New sNode(-S.Tw / 2, H2 - S.Tf)})
                    Case ConcreteSectionType.ReversedT
                        L.AddRange({New sNode(-S.Bf / 2, -H2), New sNode(S.Bf / 2, -H2), New sNode(S.Bf / 2, -H2 + S.Tf), New sNode(S.Tw / 2, -H2 + S.Tf),
                                    New sNode(S.Tw / 2, H2), New sNode(-S.Tw / 2, H2), New sNode(-S.Tw / 2, -H2 + S.Tf), New sNode(-S.Bf / 2, -H2 + S.Tf)})
                    Case Else
                        L.AddRange({New sNode(-B / 2, -H2), New sNode(B / 2, -H2), New sNode(B / 2, H2), New sNode(-B / 2, H2)})
                End Select
            End If
            Outline = L.ToArray

            Dim Bars As New List(Of RebarPositioned)
            If S.UseUserRebars AndAlso S.UserRebars IsNot Nothing AndAlso S.UserRebars.Count > 0 Then
                Dim dy As Double = If(S.Type = ConcreteSectionType.Tsection OrElse S.Type = ConcreteSectionType.ReversedT OrElse S.Type = ConcreteSectionType.General, -H2, 0)
                For k As Integer = 0 To S.UserRebars.Count - 1
                    Dim RL As MOD_ConcreteSections.ReinforcementLayer = S.UserRebars(k)
                    If RL Is Nothing Then Continue For
                    Dim Shifted As MOD_ConcreteSections.ReinforcementLayer = RL.Clone
                    Shifted.Y1 += dy : Shifted.Y2 += dy
                    Dim Tmp() As RebarPositioned = Nothing
                    Add_ReinforcementLine(Shifted, "Group " & (k + 1), Tmp)
                    If Tmp IsNot Nothing Then Bars.AddRange(Tmp)
                Next
            ElseIf IsRound(S) Then
                If S.RStop IsNot Nothing Then
                    For Each RS As MOD_ConcreteSections.ReinforcementSet In S.RStop
                        Dim BV() As Double = Nothing, BH() As Double = Nothing
                        CONC_COL_DetRebarXY(BV, BH, CInt(RS.N), H2 - RS.C)
                        For i As Integer = 0 To BV.GetUpperBound(0)
                            Bars.Add(New RebarPositioned With {.X = BH(i), .Y = BV(i), .R = RS.R, .GROUP = "TOP"})
                        Next
                    Next
                End If
            Else
                Dim WTop As Double = If(S.Type = ConcreteSectionType.Tsection OrElse S.Type = ConcreteSectionType.General, S.Bf, If(S.Type = ConcreteSectionType.ReversedT, S.Tw, B))
                Dim WBot As Double = If(S.Type = ConcreteSectionType.ReversedT, S.Bf, If(S.Type = ConcreteSectionType.Tsection OrElse S.Type = ConcreteSectionType.General, S.Tw, B))
                If OptTop Then AddFaceBars(Bars, S.RStop, WTop, True, "TOP")
                If OptBot Then AddFaceBars(Bars, S.RSbot, WBot, False, "BOTTOM")
                If OptSides Then
                    AddSideBars(Bars, S.RSleft, Math.Min(WTop, WBot), -1, S, "LEFT")
                    AddSideBars(Bars, S.RSright, Math.Min(WTop, WBot), 1, S, "RIGHT")
                End If
            End If
            MyRB = Bars.ToArray
        End Sub

        Private Sub AddFaceBars(ByRef Bars As List(Of RebarPositioned), ByRef Sets() As MOD_ConcreteSections.ReinforcementSet, ByVal W As Double, ByVal IsTop As Boolean, ByVal Group As String)
            If Sets Is Nothing Then Exit Sub
            For Each RS As MOD_ConcreteSections.ReinforcementSet In Sets
                Dim n As Integer = CInt(Math.Round(RS.N))
                If n <= 0 Then Continue For
                Dim y As Double = If(IsTop, Hh - RS.C, -Hh + RS.C)
                ' Corner bars sit at the cover from the sides too.
                Dim x0 As Double = -W / 2 + RS.C, x1 As Double = W / 2 - RS.C
                For i As Integer = 0 To n - 1
                    Dim x As Double = If(n = 1, 0, x0 + (x1 - x0) * i / (n - 1))
                    Bars.Add(New RebarPositioned With {.X = x, .Y = y, .R = RS.R, .GROUP = Group})
                Next
            Next
        End Sub

        Private Sub AddSideBars(ByRef Bars As List(Of RebarPositioned), ByRef Sets() As MOD_ConcreteSections.ReinforcementSet, ByVal W As Double, ByVal Side As Integer,
                                ByRef S As MOD_ConcreteSections.ConcreteSection, ByVal Group As String)
            If Sets Is Nothing Then Exit Sub
            Dim ct As Double = If(S.RStop IsNot Nothing AndAlso S.RStop.Length > 0, S.RStop(0).C, 0)
            Dim cb As Double = If(S.RSbot IsNot Nothing AndAlso S.RSbot.Length > 0, S.RSbot(0).C, 0)
            For Each RS As MOD_ConcreteSections.ReinforcementSet In Sets
                Dim n As Integer = CInt(Math.Round(RS.N))
                If n <= 0 Then Continue For
                ' The side bars share the height between the top and bottom bars, ends excluded.
                Dim y0 As Double = -Hh + cb, y1 As Double = Hh - ct
                For i As Integer = 1 To n
                    Bars.Add(New RebarPositioned With {.X = Side * (W / 2 - RS.C), .Y = y0 + (y1 - y0) * i / (n + 1), .R = RS.R, .GROUP = Group})
                Next
            Next
        End Sub

        ''' <summary>The bars of a user layer: nBars evenly from (X1, Y1) to (X2, Y2), or one bar at
        ''' (X1, Y1).</summary>
        Public Sub Add_ReinforcementLine(ByRef RL As MOD_ConcreteSections.ReinforcementLayer, ByVal Group As String, ByRef Bars() As RebarPositioned)
            Dim L As New List(Of RebarPositioned)
            If Bars IsNot Nothing Then L.AddRange(Bars)
            Dim n As Integer = CInt(Math.Round(RL.nBars))
            For i As Integer = 0 To n - 1
                Dim t As Double = If(n = 1, 0, i / (n - 1))
                L.Add(New RebarPositioned With {.X = RL.X1 + (RL.X2 - RL.X1) * t, .Y = RL.Y1 + (RL.Y2 - RL.Y1) * t, .R = RL.R, .GROUP = Group})
            Next
            Bars = L.ToArray
        End Sub

        ''' <summary>Concrete width at height y (section units, origin at mid-depth).</summary>
        Private Function WidthAt(ByVal y As Double) As Double
            Dim S As MOD_ConcreteSections.ConcreteSection = Sec
            Dim H2 As Double = S.H / 2.0#
            If y < -H2 OrElse y > H2 Then Return 0
            Select Case S.Type
                Case ConcreteSectionType.Circular, ConcreteSectionType.Octagon
                    Return 2 * Math.Sqrt(Math.Max(0, H2 ^ 2 - y ^ 2))
                Case ConcreteSectionType.Round
                    Dim Ri As Double = S.Dinside / 2.0#
                    Return 2 * Math.Sqrt(Math.Max(0, H2 ^ 2 - y ^ 2)) - 2 * Math.Sqrt(Math.Max(0, Ri ^ 2 - y ^ 2))
                Case ConcreteSectionType.Tsection, ConcreteSectionType.General
                    Return If(y > H2 - S.Tf, S.Bf, S.Tw)
                Case ConcreteSectionType.ReversedT
                    Return If(y < -H2 + S.Tf, S.Bf, S.Tw)
                Case Else
                    Return RectWidth(S)
            End Select
        End Function

        ''' <summary>Design interaction envelope of the section (see the module notes). ACI and
        ''' AS 3600 codes: 0.85 f'c stress block of depth beta1 c, eps_cu 0.003, phi from the net
        ''' tensile strain between Fa (FaSpriral for spirals) and Fb, axial load limited to
        ''' 0.80 (0.85 spiral) phi P0. Codes with partial factors: acc fck / gamma_c block of depth
        ''' 0.8 x, eps_cu 0.0035, fy / gamma_s. GFRP bars are linear elastic to their strength and
        ''' the envelope is factored by PHI_GFRP. OptSteelOnly keeps only the embedded steel beams.</summary>
        Public Sub GenerateEnvelope(ByRef MREB() As StructuralMaterial, ByRef MCONC() As StructuralMaterial, ByRef S As MOD_ConcreteSections.ConcreteSection, ByRef CC As ConcreteCode,
                                    ByVal PHI_GFRP As Double, ByRef MyI As ProjectInformation, Optional ByVal OptSteelOnly As Boolean = False)
            If Sec Is Nothing Then SetFromConcreteSection(S, 0, True, True, True, 0, True, 1, MCONC, MREB, MyI)
            MyU = Math.Max(1, MyI.UnitSystem)
            Dim ToUS As UnitConversion = If(MyU >= 2, DetermineUnitConvertor(UnitConvert(MyU - 1), UnitConvert(0)), UnitConvert(0))
            Dim FromUS As UnitConversion = If(MyU >= 2, DetermineUnitConvertor(UnitConvert(0), UnitConvert(MyU - 1)), UnitConvert(0))

            Dim UsesGamma As Boolean = CC IsNot Nothing AndAlso CC.UsesGamma
            Dim fc As Double = S.Fc * ToUS.FC
            Dim fy As Double = S.Fy * ToUS.FC
            Dim Es As Double = 29000.0#
            Dim ecu As Double = 0.003
            Dim fBlock As Double, Beta As Double
            If UsesGamma Then
                ecu = 0.0035
                fBlock = CC.acc * fc / CC.gConc
                fy /= CC.gSteel
                Beta = 0.8
            Else
                fBlock = 0.85 * fc
                Beta = Math.Min(0.85, Math.Max(0.65, 0.85 - 0.05 * (fc - 4.0#)))
            End If
            Dim GFRP As MOD_GFRP_Material.GFRP_Material = Nothing
            If S.UseGFRP AndAlso MOD_GFRP_Material.GFRP_Materials.Count > 0 Then
                GFRP = MOD_GFRP_Material.GFRP_Materials(Math.Max(0, Math.Min(S.GFRPmatIndex, MOD_GFRP_Material.GFRP_Materials.Count - 1)))
            End If

            ' Bars and steel-beam fibres in US units: y, area, yield stress, modulus.
            Dim Fib As New List(Of Double()) ' {y, A, Fy, E, isBar}
            If Not OptSteelOnly AndAlso MyRB IsNot Nothing Then
                For Each B As RebarPositioned In MyRB
                    If GFRP IsNot Nothing Then
                        Fib.Add({B.Y * ToUS.Dx, B.R.Ast * ToUS.A, GFRP.Ffu * GFRP.CE, GFRP.E, 2})
                    Else
                        Fib.Add({B.Y * ToUS.Dx, B.R.Ast * ToUS.A, fy, Es, 1})
                    End If
                Next
            End If
            If S.SteelBMS IsNot Nothing Then
                For Each P As SteelBeamPositioned In S.SteelBMS
                    If P Is Nothing Then Continue For
                    Dim BM As MOD_SteelBeams.SteelBeam = P.BM
                    Dim Fys As Double = BM.Fy * ToUS.FC
                    If UsesGamma Then Fys /= CC.gSteel
                    Dim D As Double = BM.D, bf As Double = BM.bf, tf As Double = BM.tf, tw As Double = BM.tw
                    If Math.Abs(P.Angle - 90) < 1 Then
                        ' Web horizontal: flanges become vertical plates of width tf.
                        Dim nW As Integer = 10
                        For k As Integer = 0 To nW - 1
                            Dim yk As Double = -bf / 2 + bf * (k + 0.5) / nW
                            Fib.Add({(P.Y + yk) * ToUS.Dx, 2 * tf * bf / nW * ToUS.A, Fys, Es, 3})
                        Next
                        Fib.Add({P.Y * ToUS.Dx, tw * (D - 2 * tf) * ToUS.A, Fys, Es, 3})
                    Else
                        Fib.Add({(P.Y + D / 2 - tf / 2) * ToUS.Dx, bf * tf * ToUS.A, Fys, Es, 3})
                        Fib.Add({(P.Y - D / 2 + tf / 2) * ToUS.Dx, bf * tf * ToUS.A, Fys, Es, 3})
                        Dim nW As Integer = 10
                        For k As Integer = 0 To nW - 1
                            Dim yk As Double = -(D / 2 - tf) + (D - 2 * tf) * (k + 0.5) / nW
                            Fib.Add({(P.Y + yk) * ToUS.Dx, tw * (D - 2 * tf) / nW * ToUS.A, Fys, Es, 3})
                        Next
                    End If
                Next
            End If

            Dim H As Double = S.H * ToUS.Dx
            Dim H2 As Double = H / 2
            ' Concrete strips in US units.
            Dim Ys(nStrips - 1) As Double, As_(nStrips - 1) As Double
            Dim dyS As Double = H / nStrips
            Dim Ag As Double = 0
            For i As Integer = 0 To nStrips - 1
                Ys(i) = -H2 + dyS * (i + 0.5)
                As_(i) = If(OptSteelOnly, 0, WidthAt(Ys(i) / ToUS.Dx) * ToUS.Dx * dyS)
                Ag += As_(i)
            Next
            Dim AsTot As Double = 0, P0 As Double = fBlock * Ag
            For Each F As Double() In Fib
                AsTot += F(1)
                If F(4) <> 2 Then P0 += F(1) * (F(2) - If(OptSteelOnly, 0, fBlock))
            Next

            Dim PhiA As Double = 1, PhiB As Double = 1, eTens As Double = 0.005, Pcap As Double = 1
            If Not UsesGamma AndAlso CC IsNot Nothing Then
                PhiA = If(S.IsSpiral, CC.FaSpriral, CC.Fa)
                PhiB = CC.Fb
                eTens = If(CC.eTension > 0, CC.eTension, 0.005)
                Pcap = If(S.IsSpiral, 0.85, 0.8)
            End If
            If GFRP IsNot Nothing AndAlso PHI_GFRP > 0 Then
                PhiA = PHI_GFRP : PhiB = PHI_GFRP
            End If
            Dim ey As Double = fy / Es
            Dim Nmax As Double = Pcap * PhiA * P0

            Dim Ms As New List(Of Double), Ns As New List(Of Double)
            ' Pure tension.
            Dim Tn As Double = 0, Tm As Double = 0
            For Each F As Double() In Fib
                Tn -= F(1) * F(2) : Tm -= F(1) * F(2) * F(0)
            Next
            For dirSign As Integer = 1 To -1 Step -2
                ' dirSign 1: compression at the top (positive moment); -1 at the bottom.
                If dirSign = 1 Then Ms.Add(PhiB * Tm) : Ns.Add(PhiB * Tn)
                ' The positive side runs from tension to compression, the negative side back.
                For kk As Integer = 1 To nSweep
                    Dim k As Integer = If(dirSign = 1, kk, nSweep + 1 - kk)
                    ' Neutral axis depth from the compressed face, from H/200 to 5 H.
                    Dim c As Double = H * Math.Exp(Math.Log(1 / 200.0#) + (Math.Log(5.0#) - Math.Log(1 / 200.0#)) * (k - 1) / (nSweep - 1))
                    Dim Nn As Double = 0, Mn As Double = 0
                    ' Depth of the extreme tension bar.
                    Dim dt As Double = 0
                    For Each F As Double() In Fib
                        dt = Math.Max(dt, H2 - dirSign * F(0))
                    Next
                    Dim a As Double = Beta * c
                    For i As Integer = 0 To nStrips - 1
                        Dim depth As Double = H2 - dirSign * Ys(i)
                        If depth <= a Then
                            Nn += fBlock * As_(i)
                            Mn += fBlock * As_(i) * Ys(i)
                        End If
                    Next
                    For Each F As Double() In Fib
                        Dim depth As Double = H2 - dirSign * F(0)
                        Dim eps As Double = ecu * (c - depth) / c
                        Dim sig As Double
                        If F(4) = 2 Then
                            ' GFRP: no compression strength is counted; tension linear to rupture.
                            sig = If(eps >= 0, 0, Math.Max(eps * F(3), -F(2)))
                        Else
                            sig = Math.Max(-F(2), Math.Min(F(2), eps * F(3)))
                            ' Bars inside the block displace the concrete they stand in.
                            If depth <= a AndAlso Not OptSteelOnly Then sig -= fBlock
                        End If
                        Nn += sig * F(1)
                        Mn += sig * F(1) * F(0)
                    Next
                    Dim phi As Double = PhiB
                    If Not UsesGamma AndAlso GFRP Is Nothing Then
                        Dim et As Double = ecu * (dt - c) / c
                        If et <= ey Then
                            phi = PhiA
                        ElseIf et >= eTens Then
                            phi = PhiB
                        Else
                            phi = PhiA + (PhiB - PhiA) * (et - ey) / (eTens - ey)
                        End If
                    End If
                    Ms.Add(phi * Mn) : Ns.Add(Math.Min(phi * Nn, Nmax))
                Next
                If dirSign = 1 Then Ms.Add(0) : Ns.Add(Nmax)
            Next
            ' Close the polygon at pure tension.
            Ms.Add(PhiB * Tm) : Ns.Add(PhiB * Tn)

            ReDim Menv(Ms.Count - 1) : ReDim Nenv(Ns.Count - 1)
            For i As Integer = 0 To Ms.Count - 1
                Menv(i) = Ms(i) / 12.0# * FromUS.M * FromUS.L ' kip-ft and kip of the whole section: the wall's per-length factors times the length unit
                Nenv(i) = Ns(i) * FromUS.F * FromUS.L
            Next
        End Sub

        ''' <summary>Design moments at axial load P (compression positive) from the envelope:
        ''' Mpos, the positive (top in compression) capacity, and Mneg, the negative capacity (a
        ''' negative number).</summary>
        Public Sub DetermineAllowableMomentsFromEnvelope(ByRef Mpos As Double, ByRef Mneg As Double, ByVal P As Double, ByVal OptInterpolate As Boolean)
            MomentsAtAxial(Menv, Nenv, P, Mpos, Mneg)
        End Sub

        Public Function SetDrawScale(ByVal X0 As Double, ByVal Y0 As Double, ByVal Height As Double, ByVal Width As Double, ByRef MyI As ProjectInformation) As Double
            If Sec Is Nothing Then Return 1
            Dim B As Double = Math.Max(Math.Max(Sec.Bf, Sec.Tw), Sec.H)
            If IsRound(Sec) Then B = Sec.H
            Dim SW As Double = Math.Max(B, 0.000001), SH As Double = Math.Max(Sec.H, 0.000001)
            DrawSCL = Math.Max(0.000001, Math.Min((Width - 2 * Margin) / SW, (Height - 2 * Margin) / SH))
            DrawX0 = X0 + Width / 2.0#
            DrawY0 = Y0 + Height / 2.0#
            Return DrawSCL
        End Function

        Private Function ToScreen(ByVal x As Double, ByVal y As Double, ByVal SCL As Double, ByVal X0 As Double, ByVal Y0 As Double) As PointF
            Return New PointF(CSng(DrawX0 + X0 + x * SCL), CSng(DrawY0 + Y0 - y * SCL))
        End Function

        Public Sub Draw(ByRef g As Graphics, ByVal OptFill As Boolean, ByVal OptBars As Boolean, ByVal SCL As Double, ByVal X0 As Double, ByVal Y0 As Double, ByRef MyI As ProjectInformation,
                        ByVal Group As String, ByVal View As Integer, ByVal OptDimensions As Boolean, ByVal OptLabels As Boolean)
            If Outline Is Nothing OrElse Outline.Length < 3 Then Exit Sub
            Dim Pts(Outline.GetUpperBound(0)) As PointF
            For i As Integer = 0 To Outline.GetUpperBound(0)
                Pts(i) = ToScreen(Outline(i).X, Outline(i).Y, SCL, X0, Y0)
            Next
            If OptFill Then
                Using Br As New SolidBrush(Color.LightGray)
                    g.FillPolygon(Br, Pts)
                End Using
            End If
            Using P As New Pen(Color.Black, 1)
                g.DrawPolygon(P, Pts)
            End Using
            If OptBars AndAlso MyRB IsNot Nothing Then DrawPositionedRebars(g, MyRB, True, X0, Y0, SCL, 0, MyI, Color.Black)
            If OptDimensions AndAlso Sec IsNot Nothing Then
                Using F As New Font("Arial", 8)
                    g.DrawString("H = " & Math.Round(Sec.H, 2) & " " & MyI.UnitD, F, Brushes.Black, Pts(0).X, Pts(0).Y + 2)
                End Using
            End If
        End Sub

        Public Sub DrawSelectedDetectionPaths(ByRef g As Graphics)
            If MyRB Is Nothing Then Exit Sub
            For Each B As RebarPositioned In MyRB
                If Not (B.IsSelected OrElse B.IsDetected) Then Continue For
                Dim C As PointF = ToScreen(B.X, B.Y, DrawSCL, 0, 0)
                Dim r As Single = CSng(Math.Max(3, B.R.D * DrawSCL))
                Using P As New Pen(If(B.IsSelected, Color.Red, Color.Orange), 2)
                    g.DrawEllipse(P, C.X - r, C.Y - r, 2 * r, 2 * r)
                End Using
            Next
        End Sub

        ''' <summary>Draws bars as discs of their diameter (at least Size pixels when Size > 0).</summary>
        Public Sub DrawPositionedRebars(ByRef g As Graphics, ByRef Bars() As RebarPositioned, ByVal OptFill As Boolean, ByVal X0 As Double, ByVal Y0 As Double, ByVal SCL As Double,
                                        ByVal Size As Double, ByRef MyI As ProjectInformation, ByVal MyColor As Color)
            If Bars Is Nothing Then Exit Sub
            Using Br As New SolidBrush(MyColor), P As New Pen(MyColor)
                For Each B As RebarPositioned In Bars
                    Dim C As PointF = ToScreen(B.X, B.Y, SCL, X0, Y0)
                    Dim d As Single = CSng(Math.Max(Math.Max(B.R.D * SCL, If(Size > 0, Size / 4, 2)), 2))
                    If OptFill Then
                        g.FillEllipse(Br, C.X - d / 2, C.Y - d / 2, d, d)
                    Else
                        g.DrawEllipse(P, C.X - d / 2, C.Y - d / 2, d, d)
                    End If
                Next
            End Using
        End Sub

        ''' <summary>Draws bars in plan at (X0, Y0) pixels, turned by Beta radians: section units
        ''' times ConvDX give lengths, times SCLP pixels; SCL enlarges the bar discs.</summary>
        Public Sub DrawPositionedRebarsRotated(ByRef g As Graphics, ByRef Bars() As RebarPositioned, ByVal OptFill As Boolean, ByVal X0 As Double, ByVal Y0 As Double, ByVal SCLP As Double,
                                               ByVal SCL As Double, ByVal Beta As Double, ByVal MyColor As Color, ByRef MyI As ProjectInformation)
            If Bars Is Nothing Then Exit Sub
            Dim k As Double = MyI.ConvDX * SCLP
            Using Br As New SolidBrush(MyColor), P As New Pen(MyColor)
                For Each B As RebarPositioned In Bars
                    Dim x As Double = B.X * Math.Cos(Beta) - B.Y * Math.Sin(Beta)
                    Dim y As Double = B.X * Math.Sin(Beta) + B.Y * Math.Cos(Beta)
                    Dim d As Single = CSng(Math.Max(2, B.R.D * k * Math.Max(SCL, 1)))
                    Dim cx As Single = CSng(X0 + x * k), cy As Single = CSng(Y0 - y * k)
                    If OptFill Then
                        g.FillEllipse(Br, cx - d / 2, cy - d / 2, d, d)
                    Else
                        g.DrawEllipse(P, cx - d / 2, cy - d / 2, d, d)
                    End If
                Next
            End Using
        End Sub

        ''' <summary>Draws the embedded steel beams in plan as I shapes, turned by ThetaDeg.</summary>
        Public Sub DrawPositionedSteelBeamsRotated(ByRef g As Graphics, ByRef S As MOD_ConcreteSections.ConcreteSection, ByRef BMS As List(Of SteelBeamPositioned), ByVal OptFill As Boolean,
                                                   ByVal X0 As Double, ByVal Y0 As Double, ByVal SCLP As Double, ByVal SCL As Double, ByVal ThetaDeg As Double, ByRef MyI As ProjectInformation)
            If BMS Is Nothing Then Exit Sub
            Dim k As Double = MyI.ConvDX * SCLP
            Dim t As Double = ThetaDeg * Math.PI / 180.0#
            Using P As New Pen(Color.DarkBlue, 1)
                For Each SB As SteelBeamPositioned In BMS
                    If SB Is Nothing Then Continue For
                    Dim D As Double = SB.BM.D, bf As Double = SB.BM.bf
                    Dim Lines As New List(Of Double())
                    Lines.Add(New Double() {-bf / 2, D / 2, bf / 2, D / 2})
                    Lines.Add(New Double() {-bf / 2, -D / 2, bf / 2, -D / 2})
                    Lines.Add(New Double() {0, -D / 2, 0, D / 2})
                    For Each Ln As Double() In Lines
                        Dim a As Double = t + SB.Angle * Math.PI / 180.0#
                        Dim xa As Double = SB.X + Ln(0) * Math.Cos(a) - Ln(1) * Math.Sin(a), ya As Double = SB.Y + Ln(0) * Math.Sin(a) + Ln(1) * Math.Cos(a)
                        Dim xb As Double = SB.X + Ln(2) * Math.Cos(a) - Ln(3) * Math.Sin(a), yb As Double = SB.Y + Ln(2) * Math.Sin(a) + Ln(3) * Math.Cos(a)
                        g.DrawLine(P, CSng(X0 + xa * k), CSng(Y0 - ya * k), CSng(X0 + xb * k), CSng(Y0 - yb * k))
                    Next
                Next
            End Using
        End Sub

        ''' <summary>Marks the bars under the mouse (X, Y pixels of the last drawing).</summary>
        Public Sub SetDetectionStates(ByVal X As Double, ByVal Y As Double)
            If MyRB Is Nothing Then Exit Sub
            For i As Integer = 0 To MyRB.GetUpperBound(0)
                Dim C As PointF = ToScreen(MyRB(i).X, MyRB(i).Y, DrawSCL, 0, 0)
                Dim r As Double = Math.Max(4, MyRB(i).R.D * DrawSCL)
                MyRB(i).IsDetected = (X - C.X) ^ 2 + (Y - C.Y) ^ 2 <= r ^ 2
            Next
        End Sub

        ''' <summary>Bar name and group of the detected bars, one a line.</summary>
        Public Function ReturnRebarDetectionString() As String
            Dim T As String = ""
            If MyRB Is Nothing Then Return T
            For Each B As RebarPositioned In MyRB
                If B.IsDetected Then T &= B.R.Name & " (" & B.GROUP & ")" & vbCrLf
            Next
            Return T
        End Function
    End Class

    ''' <summary>The largest (Mmax) and smallest (Mmin) moments of the closed envelope (M, N) at
    ''' axial load P; both 0 when P lies outside the envelope.</summary>
    Public Sub MomentsAtAxial(ByRef M() As Double, ByRef N() As Double, ByVal P As Double, ByRef Mmax As Double, ByRef Mmin As Double)
        Mmax = 0 : Mmin = 0
        If M Is Nothing OrElse N Is Nothing OrElse M.Length < 2 Then Exit Sub
        Dim Found As Boolean = False
        Dim cnt As Integer = Math.Min(M.Length, N.Length)
        For i As Integer = 0 To cnt - 1
            Dim j As Integer = (i + 1) Mod cnt
            Dim n1 As Double = N(i), n2 As Double = N(j)
            If (P < Math.Min(n1, n2)) OrElse (P > Math.Max(n1, n2)) Then Continue For
            Dim Mx As Double
            If n2 = n1 Then
                For Each v As Double In {M(i), M(j)}
                    If Not Found Then Mmax = v : Mmin = v : Found = True
                    Mmax = Math.Max(Mmax, v) : Mmin = Math.Min(Mmin, v)
                Next
                Continue For
            End If
            Mx = M(i) + (M(j) - M(i)) * (P - n1) / (n2 - n1)
            If Not Found Then Mmax = Mx : Mmin = Mx : Found = True
            Mmax = Math.Max(Mmax, Mx) : Mmin = Math.Min(Mmin, Mx)
        Next
    End Sub

    ''' <summary>The point where the ray from the origin in the direction (M, P) leaves the closed
    ''' envelope; (0, 0) when the direction is zero or the ray meets no side.</summary>
    Public Sub EnvelopePointAlongRay(ByRef Me_() As Double, ByRef Ne() As Double, ByVal M As Double, ByVal P As Double, ByRef Mr As Double, ByRef Pr As Double)
        Mr = 0 : Pr = 0
        If Me_ Is Nothing OrElse Ne Is Nothing OrElse (M = 0 AndAlso P = 0) Then Exit Sub
        Dim n As Integer = Math.Min(Me_.Length, Ne.Length)
        Dim Best As Double = -1
        For i As Integer = 0 To n - 1
            Dim j As Integer = (i + 1) Mod n
            ' Solve t (M, P) = A + s (B - A), 0 <= s <= 1, t > 0.
            Dim ax As Double = Me_(i), ay As Double = Ne(i), bx As Double = Me_(j) - Me_(i), by As Double = Ne(j) - Ne(i)
            Dim den As Double = M * by - P * bx
            If Math.Abs(den) < 1.0E-30 Then Continue For
            Dim t As Double = (ax * by - ay * bx) / den
            Dim s As Double = (ax * P - ay * M) / den
            If s < -0.000000001 OrElse s > 1.000000001 OrElse t <= 0 Then Continue For
            If t > Best Then Best = t
        Next
        If Best > 0 Then Mr = Best * M : Pr = Best * P
    End Sub
End Module
