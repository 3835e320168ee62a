''' <summary>
''' Footings of the model (on the ground or on piles), the piles of a footing, steel bearing plates,
''' and the stresses footings give on walls and in the soil.
''' </summary>
Module MOD_Footings

    ''' <summary>
    ''' A rectangular footing: plan centre (X, Y), sides Bx x By rotated THETA degrees in plan,
    ''' thickness T, base elevation Z and vertical load P (force) per stage, activity IsActive per
    ''' stage; IsSurface keeps it on the ground; ElasticityEquation selects the elastic solution
    ''' (0 point load); Piles when it stands on piles. Dx, Dy: spacing of the stress points.
    ''' </summary>
    Public Class Footing
        Public Name As String = ""
        Public X As Double
        Public Y As Double
        Public Z() As Double = {0.0}
        Public P() As Double = {0.0}
        Public IsActive() As Boolean = {False}
        Public Bx As Double = 1
        Public By As Double = 1
        Public THETA As Double
        Public T As Double = 0.5
        Public L As Double
        Public Dx As Double = 0.5
        Public Dy As Double = 0.5
        Public IsSurface As Boolean
        Public IsRectangular As Boolean = True
        Public ElasticityEquation As Integer
        Public nMin As Double = 5
        Public Piles As New List(Of FootingPile)
        Public PilesAreFixed As Boolean

        Public Sub New()
        End Sub

        ''' <summary>A footing used only for its equations (bearing capacity, CIRIA), or a full default one.</summary>
        Public Sub New(ByVal IsEmpty As Boolean)
        End Sub

        Public Sub RedimStages(ByVal nStages As Integer, ByVal OptPreserve As Boolean)
            Dim n As Integer = Math.Max(nStages, 0)
            If OptPreserve Then
                Dim n0 As Integer = If(Z Is Nothing, -1, Z.GetUpperBound(0))
                ReDim Preserve Z(n), P(n), IsActive(n)
                ' New stages take the values of the last old one.
                For i As Integer = Math.Max(n0 + 1, 1) To n
                    Z(i) = Z(i - 1) : P(i) = P(i - 1) : IsActive(i) = IsActive(i - 1)
                Next
            Else
                ReDim Z(n), P(n), IsActive(n)
            End If
        End Sub

        ''' <summary>Footing Index of the project at X, base EL, added at stage MyN: active from MyN on, with no load until one is given.</summary>
        Public Sub SetDefault(ByVal X As Double, ByVal EL As Double, ByVal Index As Integer, ByVal MyN As Integer, ByRef Stages As List(Of Stage), ByVal UnitSystem As Integer,
                              ByRef MyWall As WallInstance, ByVal nStages As Integer, ByRef P3 As Project3D_Deep)
            Me.X = X
            RedimStages(nStages, False)
            For i As Integer = 0 To nStages
                Z(i) = EL
                IsActive(i) = i >= MyN
            Next
            If UnitSystem = 1 Then
                Bx = 5 : By = 5 : T = 2
            Else
                Bx = 1.5 : By = 1.5 : T = 0.6
            End If
            THETA = 0
            Name = "Footing " & (Index + 1)
        End Sub

        Public Function DetectPlan(ByVal Xp As Double, ByVal Yp As Double, ByVal MyN As Integer) As Boolean
            Dim th As Double = -THETA * Math.PI / 180
            Dim dx As Double = Xp - X, dy As Double = Yp - Y
            Dim u As Double = dx * Math.Cos(th) - dy * Math.Sin(th)
            Dim v As Double = dx * Math.Sin(th) + dy * Math.Cos(th)
            Return Math.Abs(u) <= Bx / 2 AndAlso Math.Abs(v) <= By / 2
        End Function

        ''' <summary>The corners of the footing in plan (counter-clockwise from the corner at -Bx/2, -By/2).</summary>
        Public Function Corners() As Dpoint()
            Dim th As Double = THETA * Math.PI / 180
            Dim c As Double = Math.Cos(th), sn As Double = Math.Sin(th)
            Dim U() As Double = {-Bx / 2, Bx / 2, Bx / 2, -Bx / 2}
            Dim V() As Double = {-By / 2, -By / 2, By / 2, By / 2}
            Dim R(3) As Dpoint
            For i As Integer = 0 To 3
                R(i).X = X + U(i) * c - V(i) * sn
                R(i).Y = Y + U(i) * sn + V(i) * c
            Next
            Return R
        End Function

        Public Function ReturnPlanNodeList(ByVal MyN As Integer) As List(Of MOD_RC_Slab.Node3D)
            Dim L As New List(Of MOD_RC_Slab.Node3D)
            Dim Zb As Double = MOD_SlopeStabl.SlopeStageValue(Z, MyN)
            For Each C As Dpoint In Corners()
                L.Add(New MOD_RC_Slab.Node3D With {.X = C.X, .Y = C.Y, .Z = Zb})
            Next
            Return L
        End Function

        Public Function IntersectionPTSalongLine(ByVal AngleFromY As Double, ByVal X0 As Double, ByVal Y0 As Double) As List(Of Double)
            ' Distances along the line through (X0, Y0) at AngleFromY degrees from the Y axis where it
            ' enters and leaves the footing; Nothing when it misses it.
            Dim a As Double = AngleFromY * Math.PI / 180
            Dim ux As Double = Math.Sin(a), uy As Double = Math.Cos(a)
            Dim C() As Dpoint = Corners()
            Dim T As New List(Of Double)
            For i As Integer = 0 To 3
                Dim P1 As Dpoint = C(i), P2 As Dpoint = C((i + 1) Mod 4)
                Dim ex As Double = P2.X - P1.X, ey As Double = P2.Y - P1.Y
                Dim den As Double = ux * ey - uy * ex
                If Math.Abs(den) < 1.0E-12 Then Continue For
                Dim wx As Double = P1.X - X0, wy As Double = P1.Y - Y0
                Dim tl As Double = (wx * ey - wy * ex) / den
                Dim sg As Double = (wx * uy - wy * ux) / den
                If sg >= -0.000000001 AndAlso sg <= 1.000000001 Then T.Add(tl)
            Next
            If T.Count < 2 Then Return Nothing
            Return New List(Of Double) From {T.Min(), T.Max()}
        End Function

        Public Sub DrawPlan(ByRef g As Graphics, ByVal MyColor As Color, ByVal MyN As Integer, ByRef MyG As MODgraphs.GraphSetting, ByVal Xo As Integer, ByVal Yo As Integer, ByVal SCLP As Double,
                            ByVal ShowName As Boolean, ByVal OptB As Boolean, ByRef MyI As ProjectInformation, ByRef P3 As Project3D_Deep)
            If MyN >= 0 AndAlso IsActive IsNot Nothing AndAlso MyN <= IsActive.GetUpperBound(0) AndAlso Not IsActive(MyN) AndAlso Not OptB Then Exit Sub
            Dim C() As Dpoint = Corners()
            Dim Pts(3) As PointF
            For i As Integer = 0 To 3
                Pts(i) = New PointF(CSng(Xo + (C(i).X - MyG.Xmin) * MyG.ScaleX), CSng(Yo + (MyG.Ymax - C(i).Y) * MyG.ScaleY))
            Next
            Using B As New SolidBrush(Color.FromArgb(120, MyColor)), Pn As New Pen(Color.DimGray)
                g.FillPolygon(B, Pts)
                g.DrawPolygon(Pn, Pts)
            End Using
            If ShowName AndAlso Not String.IsNullOrEmpty(Name) Then
                Using F As New Font("Arial", 8)
                    g.DrawString(Name, F, Brushes.Black, CSng(Xo + (X - MyG.Xmin) * MyG.ScaleX), CSng(Yo + (MyG.Ymax - Y) * MyG.ScaleY))
                End Using
            End If
        End Sub

        Public Sub DrawOnRotatedAxis(ByRef g As Graphics, ByVal SCLX As Double, ByVal SCLY As Double, ByRef MyG As MODgraphs.GraphSetting, ByVal MyN As Integer, ByVal Xo As Integer, ByVal Yo As Integer,
                                     ByRef MyI As ProjectInformation, ByVal OptB1 As Boolean, ByVal IncludeText As Boolean, ByVal AngleDeg As Double, ByVal Xint As Double, ByVal Yint As Double,
                                     ByVal OptB2 As Boolean, ByVal IncludeText2 As Boolean)
            ' The section through the footing along the axis at AngleDeg from X through (Xint, Yint).
            Dim L As List(Of Double) = IntersectionPTSalongLine(90 - AngleDeg, Xint, Yint)
            If L Is Nothing Then Exit Sub
            Dim Zb As Double = MOD_SlopeStabl.SlopeStageValue(Z, MyN)
            Dim x1 As Single = CSng(Xo + (L(0) - MyG.Xmin) * SCLX), x2 As Single = CSng(Xo + (L(1) - MyG.Xmin) * SCLX)
            Dim y1 As Single = CSng(Yo + (MyG.Ymax - (Zb + T)) * SCLY), y2 As Single = CSng(Yo + (MyG.Ymax - Zb) * SCLY)
            Using B As New SolidBrush(Color.FromArgb(150, Color.LightGray)), Pn As New Pen(Color.DimGray)
                g.FillRectangle(B, Math.Min(x1, x2), Math.Min(y1, y2), Math.Abs(x2 - x1), Math.Abs(y2 - y1))
                g.DrawRectangle(Pn, Math.Min(x1, x2), Math.Min(y1, y2), Math.Abs(x2 - x1), Math.Abs(y2 - y1))
            End Using
            If IncludeText AndAlso Not String.IsNullOrEmpty(Name) Then
                Using F As New Font("Arial", 7)
                    g.DrawString(Name, F, Brushes.Black, Math.Min(x1, x2), Math.Min(y1, y2) - 12)
                End Using
            End If
        End Sub

        Public Sub UnitConvert_Footing(ByRef U As ModMain.UnitConversion, ByVal DoRound As Boolean)
            X *= U.L : Y *= U.L : Bx *= U.L : By *= U.L : T *= U.L : L *= U.L : Dx *= U.L : Dy *= U.L
            For i As Integer = 0 To Z.GetUpperBound(0)
                Z(i) *= U.L
                ' P is a force (the footing load): length^2 times stress.
                P(i) *= U.S * U.L * U.L
            Next
            If DoRound Then
                X = Math.Round(X, U.rL) : Y = Math.Round(Y, U.rL) : Bx = Math.Round(Bx, U.rL) : By = Math.Round(By, U.rL) : T = Math.Round(T, U.rL)
                For i As Integer = 0 To Z.GetUpperBound(0)
                    Z(i) = Math.Round(Z(i), U.rL)
                    P(i) = Math.Round(P(i), U.rF)
                Next
            End If
            For Each FP As FootingPile In Piles
                FP.localX *= U.L : FP.localY *= U.L
                FP.Pile.ModifyUnits(U, DoRound)
            Next
        End Sub

        Public Sub WriteToXML(ByRef w As System.Xml.XmlWriter, ByVal ElementName As String, ByVal ID As String)
            w.WriteStartElement(ElementName)
            w.WriteAttributeString("ID", ID)
            WriteFieldsXML(w, Me)
            FootingPile.WriteXMLlist(w, Piles, "All", "FootingPiles")
            w.WriteEndElement()
        End Sub

        Public Sub ReadXML(ByRef xl As System.Xml.XmlNodeList)
            If xl Is Nothing Then Exit Sub
            For Each x As System.Xml.XmlNode In xl
                If x.LocalName = "FootingPiles" Then
                    FootingPile.ReadXMLlist(x, Piles)
                Else
                    ReadFieldXML(x, Me)
                End If
            Next
        End Sub

        ''' <summary>Bearing capacity factor Nq for friction angle FR (radians).</summary>
        Public Function FOOT_Nq(ByVal FR As Double) As Double
            Dim phi As Double = FR * Math.PI / 180
            Return Math.Exp(Math.PI * Math.Tan(phi)) * Math.Tan(Math.PI / 4 + phi / 2) ^ 2
        End Function

        Public Function BearingCapacityEquation_qU(ByRef MyScratch As ScratchWriter, ByVal B As Double, ByVal L As Double, ByVal IsStrip As Boolean, ByVal IsCircular As Boolean, ByVal Df As Double,
                                                   ByVal BetaDeg As Double, ByVal Gamma As Double, ByVal C As Double, ByVal FR As Double, ByVal q As Double, ByVal BaseTilt As Double,
                                                   ByVal cACotPHI As Double, ByVal FX As Double, ByVal N As Double, ByVal EquationIndex As Integer) As Double
            ' Bearing capacity qu of the equation below, with the base tilt.
            Dim Nc, Nq, Ng, Fcs, Fqs, Fgs, Fcd, Fqd, Fgd, Fci, Fqi, Fgi As Double
            Dim qu As Double = BearingCapacityEquation_qU(MyScratch, B, L, IsStrip, IsCircular, Df, BetaDeg, Gamma, C, FR, q, Nc, Nq, Ng, Fcs, Fqs, Fgs, Fcd, Fqd, Fgd, Fci, Fqi, Fgi,
                                                          cACotPHI, FX, N, EquationIndex, 1, 1)
            ' Base tilt (radians): (1 - a tan phi)^2 on the q and gamma terms.
            Dim phi As Double = FR * Math.PI / 180
            If BaseTilt <> 0 AndAlso phi > 0 Then
                Dim bt As Double = Math.Max(1 - Math.Abs(BaseTilt) * Math.Tan(phi), 0) ^ 2
                qu *= bt
            End If
            Return qu
        End Function

        Public Function BearingCapacityEquation_qU(ByRef MyScratch As ScratchWriter, ByVal B As Double, ByVal L As Double, ByVal IsStrip As Boolean, ByVal IsCircular As Boolean, ByVal Df As Double,
                                                   ByVal BetaDeg As Double, ByVal Gamma As Double, ByVal C As Double, ByVal FR As Double, ByVal q As Double,
                                                   ByRef Nc As Double, ByRef Nq As Double, ByRef Ng As Double, ByRef Fcs As Double, ByRef Fqs As Double, ByRef Fgs As Double,
                                                   ByRef Fcd As Double, ByRef Fqd As Double, ByRef Fgd As Double, ByRef Fci As Double, ByRef Fqi As Double, ByRef Fgi As Double,
                                                   ByVal cACotPHI As Double, ByVal FX As Double, ByVal N As Double, ByVal EquationIndex As Integer, ByVal Fcb As Double, ByVal Fqb As Double) As Double
            ' Bearing capacity qu = c Nc sc dc ic gc + q Nq sq dq iq gq + 0.5 gamma B Ng sg dg ig gg
            ' (bearing factors: 1 Meyerhof, 3 Hansen, else Vesic; shape factors of De Beer, depth
            ' factors of Hansen, load inclination of Meyerhof, ground slope). The factors are worked
            ' out here and handed back in Nc ... Fgi (a gravity wall keeps them for each stage).
            Dim phi As Double = FR * Math.PI / 180
            Nq = FOOT_Nq(FR)
            Nc = If(phi > 0.0001, (Nq - 1) / Math.Tan(phi), Math.PI + 2)
            Select Case EquationIndex
                Case 1 : Ng = (Nq - 1) * Math.Tan(1.4 * phi)
                Case 3 : Ng = 1.5 * (Nq - 1) * Math.Tan(phi)
                Case Else : Ng = 2 * (Nq + 1) * Math.Tan(phi)
            End Select
            Dim BL As Double = 0
            If IsCircular Then
                BL = 1
            ElseIf Not IsStrip AndAlso L > 0 Then
                BL = Math.Min(B, L) / Math.Max(B, L)
            End If
            Fcs = 1 + BL * Nq / Nc
            Fqs = 1 + BL * Math.Tan(phi)
            Fgs = Math.Max(1 - 0.4 * BL, 0.6)
            Dim k As Double = If(B > 0, If(Df / B <= 1, Df / B, Math.Atan(Df / B)), 0)
            Fqd = 1 + 2 * Math.Tan(phi) * (1 - Math.Sin(phi)) ^ 2 * k
            Fcd = If(phi > 0.0001, Fqd - (1 - Fqd) / (Nc * Math.Tan(phi)), 1 + 0.4 * k)
            Fgd = 1
            Dim beta As Double = If(N > 0, Math.Atan(Math.Abs(FX) / N), 0)
            Fci = (1 - beta / (Math.PI / 2)) ^ 2
            Fqi = Fci
            Fgi = If(phi > 0.0001, Math.Max(1 - beta / phi, 0) ^ 2, 1)
            ' Ground slope beta (degrees): (1 - tan beta)^2 on q and gamma terms.
            Dim Fgb As Double = Fqb
            If BetaDeg <> 0 Then
                Dim tb As Double = Math.Max(1 - Math.Tan(Math.Abs(BetaDeg) * Math.PI / 180), 0) ^ 2
                Fqb *= tb : Fgb *= tb
                If phi > 0.0001 Then Fcb *= Fqb - (1 - Fqb) / (Nc * Math.Tan(phi)) Else Fcb *= 1 - 2 * Math.Abs(BetaDeg) * Math.PI / 180 / (Math.PI + 2)
            End If
            Dim qc As Double = C * Nc * Fcs * Fcd * Fci * Fcb
            Dim qq As Double = q * Nq * Fqs * Fqd * Fqi * Fqb
            Dim qg As Double = 0.5 * Gamma * B * Ng * Fgs * Fgd * Fgi * Fgb
            Dim qu As Double = qc + qq + qg
            If MyScratch IsNot Nothing Then
                MyScratch.WriteMSG("    Bearing capacity: B = " & Math.Round(B, 3) & ", Nc = " & Math.Round(Nc, 3) & ", Nq = " & Math.Round(Nq, 3) & ", Ng = " & Math.Round(Ng, 3))
                MyScratch.WriteMSG("    qu = c Nc Fcs Fcd Fci + q Nq Fqs Fqd Fqi + 0.5 g B Ng Fgs Fgd Fgi = " & Math.Round(qc, 3) & " + " & Math.Round(qq, 3) & " + " & Math.Round(qg, 3) & " = " & Math.Round(qu, 3))
            End If
            Return qu
        End Function

        Public Function CIRIA_METHOD_depthA(ByVal FootLen As Double, ByVal FR As Double) As Double
            ' Top of the band a strip load loads on the wall: the line at phi from the near edge.
            Return FootLen * Math.Tan(PhiRad(FR))
        End Function

        Public Function CIRIA_METHOD_depthCD(ByVal FootLen As Double, ByVal Delta As Double, ByVal FR As Double) As Double
            ' Bottom of the band: the line at 45 + phi/2 from the far edge.
            Return (FootLen + Delta) * Math.Tan(Math.PI / 4 + PhiRad(FR) / 2)
        End Function

        Public Function CIRIA_Pn_Footing_Svo(ByVal q As Double, ByVal FootLen As Double, ByVal Delta As Double, ByVal Pn As Double, ByVal Mt As Double, ByVal FR As Double) As Double
            ' The active force Ka q Delta spread evenly over the band from Pn to Mt.
            Dim H As Double = Mt - Pn
            If H <= 0 Then Return 0
            Dim phi As Double = PhiRad(FR)
            Dim Ka As Double = Math.Tan(Math.PI / 4 - phi / 2) ^ 2
            Return Ka * q * Delta / H
        End Function

        ''' <summary>A friction angle in radians from degrees (values above pi/2 are taken as degrees).</summary>
        Private Shared Function PhiRad(ByVal FR As Double) As Double
            If Math.Abs(FR) > Math.PI / 2 Then Return FR * Math.PI / 180
            Return FR
        End Function

        Public Sub CIRIA_SetSVinc(ByRef MyW As WallResults, ByRef SVI() As Double, ByRef SVJ() As Double, ByVal ZI As Double, ByVal ZJ As Double, ByVal Mb As Double,
                                  Optional ByVal qL As Double = 0, Optional ByVal qR As Double = 0)
            ' Pressure Mb on the wall between elevations ZI (top) and ZJ (bottom); with unequal end
            ' loads it varies from Mb qL / qm at the top to Mb qR / qm at the bottom.
            Dim EL() As Double = MyW.EL
            If EL Is Nothing Then Exit Sub
            Dim Top As Double = Math.Max(ZI, ZJ), Bot As Double = Math.Min(ZI, ZJ)
            Dim qm As Double = 0.5 * (qL + qR)
            Dim p = Function(z As Double) As Double
                        If z > Top + 0.0000001 OrElse z < Bot - 0.0000001 Then Return 0
                        If qm = 0 OrElse Top <= Bot Then Return Mb
                        Dim t As Double = (Top - z) / (Top - Bot)
                        Return Mb * (qL + (qR - qL) * t) / qm
                    End Function
            For j As Integer = 0 To Math.Min(EL.GetUpperBound(0) - 1, SVI.GetUpperBound(0))
                Dim za As Double = EL(j), zb As Double = EL(j + 1)
                ' Only an element that lies in the band gets the pressure at its ends.
                Dim zm As Double = 0.5 * (za + zb)
                If zm > Top OrElse zm < Bot Then Continue For
                SVI(j) += p(Math.Min(za, Top))
                SVJ(j) += p(Math.Max(zb, Bot))
            Next
        End Sub
    End Class

    ''' <summary>
    ''' A pile of a footing (or a support element): the pile, its position in the footing (localX,
    ''' localY from the footing centre) and whether its head is fixed.
    ''' </summary>
    Public Class FootingPile
        Public Pile As New MOD_PILE_DEEPFND.Helical_Pile
        Public localX As Double
        Public localY As Double
        Public PileIsFixed As Boolean

        Public Sub Copy(ByRef P2 As FootingPile)
            If P2 Is Nothing Then P2 = New FootingPile
            P2.localX = localX
            P2.localY = localY
            P2.PileIsFixed = PileIsFixed
            Dim NP As New MOD_PILE_DEEPFND.Helical_Pile
            Pile.CopySupport(Pile, NP, True, True)
            P2.Pile = NP
        End Sub

        ''' <summary>Makes the pile's segments consistent: at least one segment, the free and fixed lengths from their total, and the helix plate positions of a helical pile.</summary>
        Public Sub ResetDetailedSection(ByRef P3 As Project3D_Deep)
            If Pile.Li Is Nothing Then Pile.Li = New List(Of MOD_Lsection.Lsection)
            If Pile.Li.Count = 0 Then Pile.Li.Add(New MOD_Lsection.Lsection(Math.Max(Pile.Lfree + Pile.Lfix, 0), Pile.Index))
            Dim L As Double = 0
            For Each S As MOD_Lsection.Lsection In Pile.Li
                L += S.L
                If S.dL <= 0 Then S.dL = Math.Max(S.L / 20, 0.01)
            Next
            If Math.Abs(Pile.Lfree + Pile.Lfix - L) > 0.000001 Then
                Pile.Lfix = Math.Max(L - Pile.Lfree, 0)
                If Pile.Lfix = 0 Then Pile.Lfree = L
            End If
            If Pile.isHelical AndAlso P3 IsNot Nothing Then Pile.GeneratePlatePositions(P3.HelicalAnchors)
        End Sub

        Public Function GetPileName(ByRef HelicalAnchors() As MOD_Helical.Helical_Anchor, ByRef NonHelicalSections As List(Of Object)) As String
            ' The pile's name and the name of its (first) section.
            Dim Sec As String = ""
            Try
                If Pile.isHelical Then
                    If HelicalAnchors IsNot Nothing AndAlso Pile.Index >= 0 AndAlso Pile.Index <= HelicalAnchors.GetUpperBound(0) AndAlso HelicalAnchors(Pile.Index) IsNot Nothing Then Sec = HelicalAnchors(Pile.Index).Name
                ElseIf NonHelicalSections IsNot Nothing AndAlso Pile.Li.Count > 0 Then
                    Dim i As Integer = Pile.Li(0).NonHelicalIndex
                    If i >= 0 AndAlso i < NonHelicalSections.Count AndAlso NonHelicalSections(i) IsNot Nothing Then Sec = CStr(NonHelicalSections(i).Name)
                End If
            Catch ex As Exception
                Sec = ""
            End Try
            If Sec = "" Then Return Pile.Name
            Return Pile.Name & " (" & Sec & ")"
        End Function

        Public Sub DrawSide(ByRef g As Graphics, ByRef MyG As MODgraphs.GraphSetting, ByVal MyN As Integer, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyI As ProjectInformation,
                            ByRef NonHelicalSections As List(Of Object), ByRef HelicalAnchors() As MOD_Helical.Helical_Anchor, ByVal ShowTransparentB As Boolean, ByVal TranLevel As Integer,
                            ByRef MyFont As Font, ByVal ResultOptionB As Boolean, ByVal IsActiveB As Boolean, ByVal Offset As Double)
            ' The pile in the section: from its head (X + Offset, Z) along its angle for its length.
            Dim L As Double = Pile.GetLength()
            Dim a As Double = Pile.Angle * Math.PI / 180
            Dim x1 As Double = Pile.X + Offset, z1 As Double = Pile.Z
            Dim x2 As Double = x1 + L * Math.Cos(a), z2 As Double = z1 - L * Math.Sin(a)
            Dim D As Double = 0
            Try
                D = Pile.GetDiameterBasic(0, MyI, HelicalAnchors, NonHelicalSections) * MyI.ConvDX
            Catch ex As Exception
                D = 0
            End Try
            Dim W As Single = CSng(Math.Max(2, D * MyG.ScaleX))
            Dim Cl As Color = If(IsActiveB, Color.DimGray, Color.LightGray)
            If ShowTransparentB Then Cl = Color.FromArgb(Math.Max(0, Math.Min(255, TranLevel)), Cl)
            Using Pn As New Pen(Cl, W)
                g.DrawLine(Pn, CSng(Xo + (x1 - MyG.Xmin) * MyG.ScaleX), CSng(Yo + (MyG.Ymax - z1) * MyG.ScaleY), CSng(Xo + (x2 - MyG.Xmin) * MyG.ScaleX), CSng(Yo + (MyG.Ymax - z2) * MyG.ScaleY))
            End Using
            If MyFont IsNot Nothing AndAlso Not String.IsNullOrEmpty(Pile.Name) Then
                g.DrawString(Pile.Name, MyFont, Brushes.Black, CSng(Xo + (x1 - MyG.Xmin) * MyG.ScaleX), CSng(Yo + (MyG.Ymax - z1) * MyG.ScaleY) - 14)
            End If
        End Sub

        Public Sub WriteToXML(ByRef w As System.Xml.XmlWriter)
            w.WriteStartElement("FootingPile")
            w.WriteElementString("localX", localX.ToString(Globalization.CultureInfo.InvariantCulture))
            w.WriteElementString("localY", localY.ToString(Globalization.CultureInfo.InvariantCulture))
            w.WriteElementString("PileIsFixed", PileIsFixed.ToString())
            w.WriteStartElement("Pile")
            WriteFieldsXML(w, Pile)
            w.WriteStartElement("Li")
            For Each S As MOD_Lsection.Lsection In Pile.Li
                w.WriteStartElement("Lsection")
                WriteFieldsXML(w, S)
                w.WriteEndElement()
            Next
            w.WriteEndElement()
            w.WriteEndElement()
            w.WriteEndElement()
        End Sub

        Public Sub ReadFromXML(ByRef x As System.Xml.XmlNode)
            If x Is Nothing Then Exit Sub
            For Each c As System.Xml.XmlNode In x.ChildNodes
                Select Case c.LocalName
                    Case "Pile"
                        For Each pc As System.Xml.XmlNode In c.ChildNodes
                            If pc.LocalName = "Li" Then
                                Pile.Li.Clear()
                                For Each sc As System.Xml.XmlNode In pc.ChildNodes
                                    Dim S As New MOD_Lsection.Lsection
                                    For Each f As System.Xml.XmlNode In sc.ChildNodes
                                        ReadFieldXML(f, S)
                                    Next
                                    Pile.Li.Add(S)
                                Next
                            Else
                                ReadFieldXML(pc, Pile)
                            End If
                        Next
                    Case Else
                        ReadFieldXML(c, Me)
                End Select
            Next
        End Sub

        ''' <summary>Draws the pile in plan at its position in the footing (footing rotated THETArad).</summary>
        Public Sub Draw(ByRef g As Graphics, ByRef MyG As MODgraphs.GraphSetting, ByVal MyN As Integer, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyI As ProjectInformation,
                        ByRef P3 As Project3D_Deep, ByVal THETArad As Double)
            ' The pile head in plan, a circle of the pile's diameter (at least 4 pixels).
            Dim D As Double = 0
            Try
                D = Pile.GetDiameterBasic(0, MyI, P3.HelicalAnchors, P3.NonHelicalSections) * MyI.ConvDX
            Catch ex As Exception
                D = 0
            End Try
            Dim r As Single = CSng(Math.Max(2, D / 2 * MyG.ScaleX))
            Dim px As Single = CSng(Xo + (Pile.X - MyG.Xmin) * MyG.ScaleX), py As Single = CSng(Yo + (MyG.Ymax - Pile.Y) * MyG.ScaleY)
            Dim Cl As Color = If(SlopeActive(MyN), Color.DimGray, Color.LightGray)
            Using B As New SolidBrush(Cl)
                g.FillEllipse(B, px - r, py - r, 2 * r, 2 * r)
            End Using
        End Sub

        Private Function SlopeActive(ByVal MyN As Integer) As Boolean
            Return MOD_SlopeStabl.SlopeStageFlag(Pile.IsActive, MyN)
        End Function

        Public Shared Sub WriteXMLlist(ByRef w As System.Xml.XmlWriter, ByRef L As List(Of FootingPile), ByVal ID As String, ByVal ElementName As String)
            w.WriteStartElement(ElementName)
            w.WriteAttributeString("ID", ID)
            If L IsNot Nothing Then
                For Each P As FootingPile In L
                    If P IsNot Nothing Then P.WriteToXML(w)
                Next
            End If
            w.WriteEndElement()
        End Sub

        Public Shared Sub ReadXMLlist(ByRef xn As System.Xml.XmlNode, ByRef L As List(Of FootingPile))
            If L Is Nothing Then L = New List(Of FootingPile) Else L.Clear()
            If xn Is Nothing Then Exit Sub
            For Each c As System.Xml.XmlNode In xn.ChildNodes
                If c.LocalName = "FootingPile" Then
                    Dim P As New FootingPile
                    P.ReadFromXML(c)
                    L.Add(P)
                End If
            Next
        End Sub
    End Class

    ''' <summary>A steel bearing (base / cover) plate: bottom width B, top width Btop, thickness t1, shape, steel material, identified by Tag.</summary>
    Public Class BearingPlate
        Public Name As String = ""
        Public Tag As String = ""
        Public B As Double
        Public Btop As Double
        Public t1 As Double
        Public ShapeType As Integer
        Public SteelMatIndex As Integer

        Public Shared Function ReturnPlateBasedOnTag(ByRef L As List(Of BearingPlate), ByVal Tag As String) As BearingPlate
            If L Is Nothing OrElse String.IsNullOrEmpty(Tag) Then Return Nothing
            For Each P As BearingPlate In L
                If P IsNot Nothing AndAlso P.Tag = Tag Then Return P
            Next
            Return Nothing
        End Function

        Public Shared Function ReturnPlateBasedIndexOnTag(ByRef L As List(Of BearingPlate), ByVal Tag As String) As Integer
            If L Is Nothing OrElse String.IsNullOrEmpty(Tag) Then Return -1
            For i As Integer = 0 To L.Count - 1
                If L(i) IsNot Nothing AndAlso L(i).Tag = Tag Then Return i
            Next
            Return -1
        End Function

        ''' <summary>
        ''' Indices of the plates of L whose width B lies between L1 and L1max and top width Btop
        ''' between L2 and L2max, each range widened by Tol below and Excess above, smallest plate
        ''' (B x Btop) first.
        ''' </summary>
        Public Shared Function ReturnListOfMatchingPlates(ByVal L As List(Of BearingPlate), ByVal L1 As Double, ByVal L1max As Double, ByVal L2 As Double, ByVal L2max As Double,
                                                          ByVal Tol As Double, ByVal Excess As Double) As List(Of Integer)
            Dim R As New List(Of Integer)
            If L Is Nothing Then Return R
            For i As Integer = 0 To L.Count - 1
                Dim P As BearingPlate = L(i)
                If P Is Nothing Then Continue For
                If P.B >= L1 - Tol AndAlso P.B <= L1max + Excess AndAlso P.Btop >= L2 - Tol AndAlso P.Btop <= L2max + Excess Then R.Add(i)
            Next
            R.Sort(Function(a, b) (L(a).B * L(a).Btop).CompareTo(L(b).B * L(b).Btop))
            Return R
        End Function

        Public Sub DrawPlan(ByRef g As Graphics, ByVal P0 As Object, ByRef MyG As MODgraphs.GraphSetting, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyI As ProjectInformation,
                            ByVal AngleRad As Double, ByVal MyColor As Color, ByRef GP As Drawing2D.GraphicsPath)
            ' The plate in plan: a rectangle B wide and t1 thick centred on the point P0 (a point
            ' with X and Y), its width along AngleRad; the outline goes into GP when given.
            Dim Cx As Double = CDbl(P0.X), Cy As Double = CDbl(P0.Y)
            Dim W As Double = B * MyI.ConvDX, T As Double = Math.Max(t1 * MyI.ConvDX, 0.0001)
            Dim c As Double = Math.Cos(AngleRad), sn As Double = Math.Sin(AngleRad)
            Dim U() As Double = {-W / 2, W / 2, W / 2, -W / 2}
            Dim V() As Double = {-T / 2, -T / 2, T / 2, T / 2}
            Dim Pts(3) As PointF
            For i As Integer = 0 To 3
                Dim x As Double = Cx + U(i) * c - V(i) * sn, y As Double = Cy + U(i) * sn + V(i) * c
                Pts(i) = New PointF(CSng(Xo + (x - MyG.Xmin) * MyG.ScaleX), CSng(Yo + (MyG.Ymax - y) * MyG.ScaleY))
            Next
            Using Br As New SolidBrush(MyColor)
                g.FillPolygon(Br, Pts)
            End Using
            If GP IsNot Nothing Then GP.AddPolygon(Pts)
        End Sub
    End Class

    ''' <summary>A pile cap on piles under a gravity wall (its piles are the wall's footing piles).</summary>
    Public Class PalificationPileCap
        Inherits Footing
    End Class

    ''' <summary>A strip footing on piles under a gravity wall.</summary>
    Public Class PalificationStripFooting
        Inherits Footing
    End Class

    ''' <summary>Analyses the piles of a footing (group and soil-structure effects).</summary>
    Public Class FootingCalculator
        ''' <summary>Index of the last stress point of pile MyNpile's results in stage 0 (the pile tip).</summary>
        Public Shared Function FindIsurPile(ByRef RES As MOD_HelicalPileResults.HelicalPileResults, ByVal MyNpile As Integer) As Integer
            If RES Is Nothing OrElse RES.StressPoints Is Nothing OrElse RES.StressPoints.Length = 0 Then Return -1
            Dim n As Integer = Math.Max(0, Math.Min(MyNpile, RES.StressPoints.GetUpperBound(0)))
            If RES.StressPoints(n) Is Nothing OrElse RES.StressPoints(n).Z Is Nothing Then Return -1
            Return RES.StressPoints(n).Z.GetUpperBound(0)
        End Function

        Public Sub AnalyzeAllPiles(ByRef P3 As Project3D_Deep, ByRef F As Footing, ByVal nStages As Integer, ByRef PileRes() As MOD_HelicalPileResults.HelicalPileResults,
                                   ByRef DS As DesignSection, ByVal DSindex As Integer, ByRef MySoils() As Soil, ByVal ConsiderSOEeffect As Boolean)
            ' Each pile carries its share of the footing load (shared in proportion to its group
            ' reduction factor) and is analysed on its own.
            If F Is Nothing OrElse F.Piles Is Nothing OrElse F.Piles.Count = 0 Then Exit Sub
            Dim np As Integer = F.Piles.Count
            If PileRes Is Nothing OrElse PileRes.Length <> np Then ReDim Preserve PileRes(np - 1)
            Dim Red(np - 1) As Double
            Dim SumRed As Double = 0
            For i As Integer = 0 To np - 1
                Red(i) = CalculateInteractionEffectBetweenPileAndPileList(F.Piles(i).Pile, F.Piles, i, 0, 6, 0.5, 0.8, 0.4, DS.ProjectInfo, P3.HelicalAnchors, P3.NonHelicalSections)
                SumRed += Red(i)
            Next
            For i As Integer = 0 To np - 1
                Dim FP As FootingPile = F.Piles(i)
                FP.Pile.X = F.X + FP.localX
                FP.Pile.Y = F.Y + FP.localY
                FP.Pile.Z = MOD_SlopeStabl.SlopeStageValue(F.Z, 0)
                FP.Pile.Redim_InputDataNstages(nStages, True)
                Dim Loads As New LoadGroup
                Loads.AddLoad(nStages)
                Loads.X = FP.Pile.X
                Loads.Z = FP.Pile.Z
                Dim Share As Double = If(SumRed > 0, Red(i) / SumRed, 1.0 / np)
                For k As Integer = 0 To nStages
                    Dim Act As Boolean = MOD_SlopeStabl.SlopeStageFlag(F.IsActive, k)
                    FP.Pile.IsActive(k) = Act
                    Loads.MyLoads(0).IsActive(k) = Act
                    Loads.MyLoads(0).FY(k) = If(Act, MOD_SlopeStabl.SlopeStageValue(F.P, k) * Share, 0)
                    Loads.MyLoads(0).FX(k) = 0
                Next
                Loads.CalculateAllLoadsAllStages(DS)
                If PileRes(i) Is Nothing Then PileRes(i) = New MOD_HelicalPileResults.HelicalPileResults
                PileRes(i).Redim_ResultsNstages(nStages, False)
                For k As Integer = 0 To nStages
                    PileRes(i).IsActive(k) = FP.Pile.IsActive(k)
                Next
                Dim Prof As MOD_PIleAnalysisProfile.PileAnalysisProfile = MOD_PIleAnalysisProfile.PileAnalysisProfile.ReturnApplicableAnalysisProfile(FP.Pile.PileInstallMethod, MOD_PIleAnalysisProfile.PileAnalysisProfiles, DS.ProjectInfo)
                Prof.H.LateralAssume.HeadIsFixedForRotation = F.PilesAreFixed OrElse FP.PileIsFixed
                Dim nW As Integer = 0
                Dim MyB As Boring = DS.BoringAtX(FP.Pile.X, nW, MySoils, P3.Borings, P3)
                Dim Trap As MOD_TrapLoadGroup.TrapLoadGroup = Nothing
                Dim A As New MOD_PileAnalysisCalculator.PileAnalysisCalculator
                Dim Pred As New List(Of Double)
                For k As Integer = 0 To nStages
                    Pred.Add(Red(i))
                Next
                A.Analyze(P3, MySoils, DS, FP.Pile, Prof.H, PileRes(i), MyB, Loads, Trap, True, False, Pred)
            Next
        End Sub

        Public Function CalculateInteractionEffectBetweenPileAndPileList(ByRef P As MOD_PILE_DEEPFND.Helical_Pile, ByRef Piles As List(Of FootingPile), ByVal iPile As Integer, ByVal AngleRad As Double,
                                                                         ByVal RATIO_D As Double, ByVal RED_SIDE As Double, ByVal RED_FRONT As Double, ByVal RED_BACK As Double,
                                                                         ByRef MyI As ProjectInformation, ByRef HelicalAnchors() As MOD_Helical.Helical_Anchor, ByRef NonHelicalSections As List(Of Object)) As Double
            ' Group reduction (p-multiplier) of pile iPile for a lateral load in direction AngleRad:
            ' the product over the other piles closer than RATIO_D diameters of the side, front
            ' (the pile leads) or back (it trails) reduction, which rises linearly from its value at
            ' one diameter to 1 at RATIO_D diameters.
            If Piles Is Nothing OrElse Piles.Count < 2 OrElse iPile < 0 OrElse iPile >= Piles.Count Then Return 1
            Dim D As Double = 0
            Try
                D = P.GetDiameterBasic(0, MyI, HelicalAnchors, NonHelicalSections) * MyI.ConvDX
            Catch ex As Exception
                D = 0
            End Try
            If D <= 0 Then Return 1
            Dim ux As Double = Math.Cos(AngleRad), uy As Double = Math.Sin(AngleRad)
            Dim F As Double = 1
            For j As Integer = 0 To Piles.Count - 1
                If j = iPile Then Continue For
                Dim dx As Double = Piles(j).localX - Piles(iPile).localX, dy As Double = Piles(j).localY - Piles(iPile).localY
                Dim sp As Double = Math.Sqrt(dx * dx + dy * dy)
                If sp <= 0 Then Continue For
                Dim r As Double = sp / D
                If r >= RATIO_D Then Continue For
                Dim c As Double = (dx * ux + dy * uy) / sp
                Dim Red As Double
                If Math.Abs(c) < Math.Sqrt(0.5) Then
                    Red = RED_SIDE
                ElseIf c > 0 Then
                    Red = RED_BACK
                Else
                    Red = RED_FRONT
                End If
                Dim fj As Double = If(RATIO_D > 1, Red + (1 - Red) * Math.Max(r - 1, 0) / (RATIO_D - 1), 1)
                F *= Math.Min(Math.Max(fj, Red), 1)
            Next
            Return F
        End Function
    End Class

    ''' <summary>Lateral pressures on the wall of stage MyN from the footings of the list (those applicable to the section).</summary>
    Public Sub Calculate_FootingStressesOnWall(ByRef Footings As List(Of Footing), ByRef MyW As WallResults, ByRef ST As Stage, ByRef MyN As Integer, ByRef DS As DesignSection,
                                               ByRef tempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, ByRef EchoString As String, ByRef DR_Side As Integer,
                                               ByVal UseStandardFactorB As Boolean, ByVal StandardFactor As Double, ByRef Windex As Integer, ByRef MySoils() As Soil, ByRef MyWi As WallInstance,
                                               ByVal OptB As Boolean, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep)
        If Footings Is Nothing Then Exit Sub
        For i As Integer = 0 To Footings.Count - 1
            Dim F As Footing = Footings(i)
            If F Is Nothing OrElse Not MOD_SlopeStabl.SlopeStageFlag(F.IsActive, MyN) Then Continue For
            ' Footings on piles act through their piles.
            If F.Piles IsNot Nothing AndAlso F.Piles.Count > 0 Then Continue For
            If Not DS.FootingIsApplicableToDS(F) Then Continue For
            Calculate_FootingStressesOnWallBase(F, MyW, ST, MyN, DS, tempUserCode, SoilCase1, EchoString, DR_Side, UseStandardFactorB, StandardFactor, i, Windex, MySoils, MyWi, OptB, MyScratch, P3)
        Next
    End Sub

    ''' <summary>Lateral pressures on the wall from one footing (at its base).</summary>
    Public Sub Calculate_FootingStressesOnWallBase(ByRef F As Footing, ByRef MyW As WallResults, ByRef ST As Stage, ByRef MyN As Integer, ByRef DS As DesignSection,
                                                   ByRef tempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, ByRef EchoString As String, ByRef DR_Side As Integer,
                                                   ByVal UseStandardFactorB As Boolean, ByVal StandardFactor As Double, ByVal iFooting As Integer, ByRef Windex As Integer, ByRef MySoils() As Soil,
                                                   ByRef MyWi As WallInstance, ByVal OptB As Boolean, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep)
        ' Lateral pressure of the footing on a rigid wall: twice the elastic horizontal stress of
        ' the footing pressure at the wall face, at every wall node, times the load factor; with the
        ' section's WMATA surcharge option, the WMATA footing load instead.
        If F Is Nothing OrElse MyW Is Nothing OrElse MyW.EL Is Nothing Then Exit Sub
        If Not MOD_SlopeStabl.SlopeStageFlag(F.IsActive, MyN) Then Exit Sub
        Dim Echo As String = ""
        Dim LF As Double = ModMain.SurchargeLoadFactor(F.X, ST, tempUserCode, DR_Side, UseStandardFactorB, StandardFactor, Echo, vbTab, "Footing " & CStr(iFooting))
        EchoString &= Echo
        If DS.OptUseDistributionSurchargeApproachLEM = 6 Then
            ' WMATA methods (as for line loads and strips): the footing's load in the wall's influence zone
            MOD_WMATA.WMATA_METHODS.CalculateFootingLoad(F, MyN, DR_Side, ST, MyW, DS, tempUserCode, SoilCase1, UseStandardFactorB, StandardFactor, LF, 0.0, 0.0, MyWi, P3)
            Exit Sub
        End If
        Dim q As Double = MOD_SlopeStabl.SlopeStageValue(F.P, MyN) / Math.Max(F.Bx * F.By, 0.000001) * LF
        If q = 0 Then Exit Sub
        Dim Xw As Double = MyWi.X, Yw As Double = MyWi.Y
        Dim Zf As Double = MOD_SlopeStabl.SlopeStageValue(F.Z, MyN)
        Dim sgn As Double = Math.Sign(F.X - Xw)
        If sgn = 0 Then sgn = 1
        For j As Integer = 0 To MyW.EL.GetUpperBound(0) - 1
            MyW.QpresI(j, MyN) += 2 * ModMain.FootingSh(q, F.X, F.Y, Zf, F.Bx, F.By, F.THETA, Xw, Yw, MyW.EL(j), 0.5, sgn, 0)
            MyW.QpresJ(j, MyN) += 2 * ModMain.FootingSh(q, F.X, F.Y, Zf, F.Bx, F.By, F.THETA, Xw, Yw, MyW.EL(j + 1), 0.5, sgn, 0)
        Next
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG(vbTab & "Footing " & iFooting & " (" & F.Name & "): pressure q = " & Math.Round(q, 3) & " applied on the wall, load factor " & Math.Round(LF, 3))
    End Sub

    ''' <summary>Horizontal stress at (X, Y, Z) from footing F in stage MyN (returned in SXX).</summary>
    Public Sub Footing_Sx(ByRef F As Footing, ByVal MyN As Integer, ByRef ST As Stage, ByVal X As Double, ByVal Y As Double, ByVal Z As Double, ByRef SXX As Double, ByVal DR As Double,
                          ByRef MyWi As WallInstance, ByVal Poisson As Double, ByVal OS_X As Double, ByVal LF As Double, ByVal FavorableVertDown As Boolean, ByRef DS As DesignSection, ByRef P3 As Project3D_Deep)
        ' Elastic horizontal stress (along X, toward the point from the footing) at (X + OS_X, Y, Z).
        SXX = 0
        If F Is Nothing OrElse Not MOD_SlopeStabl.SlopeStageFlag(F.IsActive, MyN) Then Exit Sub
        Dim q As Double = MOD_SlopeStabl.SlopeStageValue(F.P, MyN) / Math.Max(F.Bx * F.By, 0.000001) * LF
        If q = 0 Then Exit Sub
        Dim xp As Double = X + OS_X
        Dim sgn As Double = Math.Sign(F.X - xp)
        If sgn = 0 Then sgn = If(DR >= 0, 1, -1)
        Dim nu As Double = If(Poisson > 0 AndAlso Poisson < 0.5, Poisson, 0.3)
        SXX = ModMain.FootingSh(q, F.X, F.Y, MOD_SlopeStabl.SlopeStageValue(F.Z, MyN), F.Bx, F.By, F.THETA, xp, Y, Z, nu, sgn, 0)
    End Sub

    ''' <summary>Vertical stress at (X, Y, Z) from footing F in stage MyN (returned in SZ).</summary>
    Public Sub Footing_Sz(ByRef F As Footing, ByVal MyN As Integer, ByRef ST As Stage, ByVal X As Double, ByVal Y As Double, ByVal Z As Double, ByRef SZ As Double,
                          ByRef MyWi As WallInstance, ByVal Poisson As Double, Optional ByVal LF As Double = 1, Optional ByRef P3 As Project3D_Deep = Nothing)
        ' Boussinesq vertical stress of the footing pressure, the footing cut into 8 x 8 point loads.
        SZ = 0
        If F Is Nothing OrElse Not MOD_SlopeStabl.SlopeStageFlag(F.IsActive, MyN) Then Exit Sub
        Dim Q As Double = MOD_SlopeStabl.SlopeStageValue(F.P, MyN) * LF
        Dim d As Double = MOD_SlopeStabl.SlopeStageValue(F.Z, MyN) - Z
        If Q = 0 OrElse d <= 0 Then Exit Sub
        Const n As Integer = 8
        Dim th As Double = F.THETA * Math.PI / 180
        Dim c As Double = Math.Cos(th), sn As Double = Math.Sin(th)
        Dim dQ As Double = Q / (n * n)
        For i As Integer = 0 To n - 1
            For j As Integer = 0 To n - 1
                Dim u As Double = -F.Bx / 2 + (i + 0.5) * F.Bx / n, v As Double = -F.By / 2 + (j + 0.5) * F.By / n
                Dim dx As Double = X - (F.X + u * c - v * sn), dy As Double = Y - (F.Y + u * sn + v * c)
                Dim R As Double = Math.Sqrt(dx * dx + dy * dy + d * d)
                SZ += 3 * dQ * d ^ 3 / (2 * Math.PI * R ^ 5)
            Next
        Next
    End Sub

    ' ---------------------------------------------------------------- XML of simple public fields

    ''' <summary>Writes every public field of O that is a number, flag or text (or an array of them) as an element of its name.</summary>
    Friend Sub WriteFieldsXML(ByRef w As System.Xml.XmlWriter, ByVal O As Object)
        Dim Inv As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
        For Each Fi As Reflection.FieldInfo In O.GetType().GetFields(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance)
            Dim V As Object = Fi.GetValue(O)
            If V Is Nothing Then Continue For
            Dim T As Type = Fi.FieldType
            If T Is GetType(Double) OrElse T Is GetType(Integer) OrElse T Is GetType(Boolean) OrElse T Is GetType(String) Then
                w.WriteElementString(Fi.Name, Convert.ToString(V, Inv))
            ElseIf T.IsArray AndAlso T.GetArrayRank() = 1 AndAlso (T.GetElementType() Is GetType(Double) OrElse T.GetElementType() Is GetType(Integer) OrElse T.GetElementType() Is GetType(Boolean)) Then
                Dim A As Array = CType(V, Array)
                Dim Parts As New List(Of String)
                For Each e As Object In A
                    Parts.Add(Convert.ToString(e, Inv))
                Next
                w.WriteElementString(Fi.Name, String.Join(";", Parts))
            End If
        Next
    End Sub

    ''' <summary>Reads element x into the public field of O of the same name (written by WriteFieldsXML).</summary>
    Friend Sub ReadFieldXML(ByVal x As System.Xml.XmlNode, ByVal O As Object)
        If x Is Nothing OrElse O Is Nothing Then Exit Sub
        Dim Fi As Reflection.FieldInfo = O.GetType().GetField(x.LocalName, Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance)
        If Fi Is Nothing Then Exit Sub
        Dim Inv As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
        Dim T As Type = Fi.FieldType
        Dim s As String = x.InnerText
        Try
            If T Is GetType(Double) Then
                Fi.SetValue(O, Double.Parse(s, Inv))
            ElseIf T Is GetType(Integer) Then
                Fi.SetValue(O, Integer.Parse(s, Inv))
            ElseIf T Is GetType(Boolean) Then
                Fi.SetValue(O, Boolean.Parse(s))
            ElseIf T Is GetType(String) Then
                Fi.SetValue(O, s)
            ElseIf T.IsArray Then
                Dim Parts() As String = If(s = "", New String() {}, s.Split(";"c))
                Dim E As Type = T.GetElementType()
                Dim A As Array = Array.CreateInstance(E, Parts.Length)
                For i As Integer = 0 To Parts.Length - 1
                    A.SetValue(Convert.ChangeType(If(E Is GetType(Boolean), CObj(Boolean.Parse(Parts(i))), CObj(Parts(i))), E, Inv), i)
                Next
                Fi.SetValue(O, A)
            End If
        Catch ex As FormatException
        End Try
    End Sub

End Module
