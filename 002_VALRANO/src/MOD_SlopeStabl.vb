''' <summary>
''' Slope stability by slices: the sliding surface and its slices (base class of the active and
''' passive wedge searches, CriticalFailureSearch), the slope search settings, the critical point
''' and the soil nails of a section.
''' </summary>
Partial Module MOD_SlopeStabl

    ''' <summary>The safety factor of the governing slip surface of a stage.</summary>
    Public Class SlopeSurface
        Public FSrot As Double
        Public FSrotExists As Boolean
    End Class

    ''' <summary>Critical point of a slope search (centre of the governing surface) and its safety factor.</summary>
    Public Structure SlopePoint
        Public X As Double
        Public Y As Double
        Public FSrot As Double
        Public FSrotExists As Boolean
    End Structure

    ''' <summary>A soil nail: head (X, Z), ends (X1, Z1)-(X2, Z2), spacing S and facing connection.</summary>
    Public Class SoilNail
        Public X As Double
        Public Z As Double
        Public X1 As Double
        Public Z1 As Double
        Public X2 As Double
        Public Z2 As Double
        Public S As Double = 1
        Public ConnectToFacing As Boolean
        Public FacingIndex As Integer = -1
        ''' <summary>Number of divisions (nodes - 1) and their length DL along the nail.</summary>
        Public nDIV As Integer = 10
        Public DL As Double
        Public IsActive() As Boolean = {True}
        ''' <summary>Nodes along the nail (from the head) and the ultimate skin friction (force per length) at each, per stage.</summary>
        Public XN() As Double = {}
        Public ZN() As Double = {}
        Public Qskin(,) As Double
        ''' <summary>Envelopes of the nail force along the nail over all stages.</summary>
        Public EnvMax() As Double = {}
        Public EnvMin() As Double = {}

        ''' <summary>Sets the nodes of the nail: nDIV divisions from (X1, Z1) to (X2, Z2) (DL: their length, 0 to derive it).</summary>
        Public Sub ResetNailXZ(ByVal nDIV As Integer, ByVal DL As Double)
            Dim L As Double = Math.Sqrt((X2 - X1) ^ 2 + (Z2 - Z1) ^ 2)
            If nDIV <= 0 Then nDIV = If(DL > 0, Math.Max(1, CInt(Math.Ceiling(L / DL))), 10)
            Me.nDIV = nDIV
            Me.DL = If(nDIV > 0, L / nDIV, 0)
            ReDim XN(nDIV), ZN(nDIV)
            For i As Integer = 0 To nDIV
                XN(i) = X1 + (X2 - X1) * i / nDIV
                ZN(i) = Z1 + (Z2 - Z1) * i / nDIV
            Next
            X = X1 : Z = Z1
        End Sub

        ''' <summary>Length of the nail.</summary>
        Public Function Length() As Double
            Return Math.Sqrt((X2 - X1) ^ 2 + (Z2 - Z1) ^ 2)
        End Function

        ''' <summary>
        ''' Ultimate skin friction (force per nail length) at each node of the nail in stage MyN: the
        ''' grout perimeter (the first tieback section's fixed diameter) times c + sv' K0 tan(phi) of
        ''' the soil at the node (su for undrained soil).
        ''' </summary>
        Public Sub SetNailSkinFrictionsAtEachNode(ByVal MyN As Integer, ByRef DS As DesignSection, ByRef MyB As Boring, ByRef MySoils() As Soil, ByRef tempUserCode As General_SoilCode,
                                                  ByVal UseCustomLineMode As Boolean, ByVal UseSlopeCodeB As Boolean, ByRef Tiebacks() As MOD_Tiebacks.Tieback, ByRef P3 As Project3D_Deep)
            If XN Is Nothing OrElse XN.Length = 0 Then ResetNailXZ(nDIV, DL)
            Dim n As Integer = XN.GetUpperBound(0)
            Dim nSt As Integer = Math.Max(MyN, 0)
            If Qskin Is Nothing OrElse Qskin.GetUpperBound(0) <> n OrElse Qskin.GetUpperBound(1) < nSt Then
                Dim Old(,) As Double = Qskin
                ReDim Qskin(n, nSt)
                If Old IsNot Nothing Then
                    For i As Integer = 0 To Math.Min(n, Old.GetUpperBound(0))
                        For k As Integer = 0 To Math.Min(nSt, Old.GetUpperBound(1))
                            Qskin(i, k) = Old(i, k)
                        Next
                    Next
                End If
            End If
            Dim D As Double = 0
            Try
                If Tiebacks IsNot Nothing AndAlso Tiebacks.Length > 0 Then D = Tiebacks(0).Dfix * DS.ProjectInfo.ConvDX
            Catch ex As Exception
                D = 0
            End Try
            Dim Sx As New SlidingSurface
            Dim Gx() As Double = Nothing, Gz() As Double = Nothing
            Sx.SetGroundSurfaceArray(MyN, DS, Gx, Gz, False)
            For i As Integer = 0 To n
                Dim zt As Double = SlopeInterpY(Gx, Gz, XN(i))
                Dim So As Soil = Nothing
                Try
                    So = ModMain.SoilAt_XYZ(MyN, XN(i), ZN(i), DS, MyB, MySoils, tempUserCode, UseSlopeCodeB, UseCustomLineMode, False, False, Nothing, P3)
                Catch ex As Exception
                End Try
                If So Is Nothing OrElse ZN(i) >= zt Then
                    Qskin(i, nSt) = 0
                    Continue For
                End If
                Dim sv As Double = Sx.ColumnStress(MyN, XN(i), ZN(i), zt, DS, MyB, MySoils, tempUserCode, UseCustomLineMode, P3)
                Dim u As Double = 0
                Try
                    u = Math.Max(0, MODwater.Water_EL(MyN, XN(i), DS) - ZN(i)) * DS.Staging(0).Water.g * DS.ProjectInfo.ConvG
                Catch ex As Exception
                End Try
                Dim tau As Double
                If So.IsUndrained Then
                    tau = So.Su * DS.ProjectInfo.ConvC
                Else
                    Dim phi As Double = So.FR * Math.PI / 180
                    tau = So.C * DS.ProjectInfo.ConvC + Math.Max(sv - u, 0) * (1 - Math.Sin(phi)) * Math.Tan(phi)
                End If
                Qskin(i, nSt) = Math.PI * D * tau
            Next
        End Sub

        ''' <summary>
        ''' Envelope of the pullout force along each nail of Nails over the stages in which it is
        ''' active: at a node, the smaller of the skin friction integrated from the head and from
        ''' the tail (per nail spacing S).
        ''' </summary>
        Public Sub Calculate_Envelopes(ByRef Nails As List(Of SoilNail), ByRef DS As DesignSection, ByRef MyScratch As ScratchWriter)
            If Nails Is Nothing Then Exit Sub
            For Each N As SoilNail In Nails
                If N Is Nothing OrElse N.XN Is Nothing OrElse N.Qskin Is Nothing Then Continue For
                Dim nn As Integer = N.XN.GetUpperBound(0)
                If N.EnvMax Is Nothing OrElse N.EnvMax.Length <> nn + 1 Then ReDim N.EnvMax(nn) : ReDim N.EnvMin(nn)
                For k As Integer = 0 To N.Qskin.GetUpperBound(1)
                    If Not SlopeStageFlag(N.IsActive, k) Then Continue For
                    Dim Head(nn) As Double, Tail(nn) As Double
                    For i As Integer = 1 To nn
                        Head(i) = Head(i - 1) + 0.5 * (N.Qskin(i - 1, k) + N.Qskin(i, k)) * N.DL
                    Next
                    For i As Integer = nn - 1 To 0 Step -1
                        Tail(i) = Tail(i + 1) + 0.5 * (N.Qskin(i, k) + N.Qskin(i + 1, k)) * N.DL
                    Next
                    For i As Integer = 0 To nn
                        Dim T As Double = Math.Min(Head(i), Tail(i)) / Math.Max(N.S, 0.000001)
                        N.EnvMax(i) = Math.Max(N.EnvMax(i), T)
                    Next
                Next
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Soil nail at (" & Math.Round(N.X1, 3) & ", " & Math.Round(N.Z1, 3) & "): max. pullout force " & Math.Round(SlopeArrayMax(N.EnvMax), 3))
            Next
        End Sub

        ''' <summary>Starts the envelopes of every nail of Nails at zero (one value per node).</summary>
        Public Sub SetInitialGlobalEnvelopes(ByRef Nails As List(Of SoilNail))
            If Nails Is Nothing Then Exit Sub
            For Each N As SoilNail In Nails
                If N Is Nothing Then Continue For
                Dim nn As Integer = If(N.XN Is Nothing, -1, N.XN.GetUpperBound(0))
                If nn < 0 Then
                    N.EnvMax = New Double() {}
                    N.EnvMin = New Double() {}
                ElseIf N.EnvMax Is Nothing OrElse N.EnvMax.Length <> nn + 1 Then
                    ReDim N.EnvMax(nn)
                    ReDim N.EnvMin(nn)
                End If
            Next
        End Sub
    End Class

    ''' <summary>
    ''' Settings of a slope / wedge search: the grid of circle centres (Xc, Yc, DXX, DZZ, nX, nY, nR),
    ''' the base line (BL_PT1, BL_PT2, BL_Ndiv, Rotation), the automatic search limits of the left and
    ''' right ends of the surface (AUTO_*), the slice width DX and the tieback options.
    ''' Type: 0 manual circle, 1 automatic (wedge) search, 2 user surface, 3 poor-convergence search.
    ''' </summary>
    Public Class SlopeSearch
        Public Type As Integer
        Public DX As Double = 0.5
        Public A_act As Double
        Public A_pas As Double
        Public nR As Integer = 10
        Public Xc As Double
        Public Yc As Double
        Public DXX As Double
        Public DZZ As Double
        Public nX As Integer = 10
        Public nY As Integer = 10
        Public Rotation As Double
        Public BL_PT1 As Dpoint
        Public BL_PT2 As Dpoint
        Public BL_Ndiv As Integer = 10
        Public ForceTolerance As Double = 1
        Public AUTO_Use As Boolean
        Public AUTO_XLmin As Double
        Public AUTO_XLmax As Double
        Public AUTO_XRmin As Double
        Public AUTO_XRmax As Double
        Public AUTO_nP As Integer = 5
        Public AUTO_DXi As Double = 1
        Public AUTO_DYi As Double = 1
        Public AUTO_MaxIter As Integer = 1000
        Public MP_FSinitial As Double = 1
        Public Option_IncreaseBaseShearDueToTiebacks As Boolean
        Public IgnoreTiebackNormalAtWall As Boolean
        Public UseFactorForTiebackShear As Boolean
        Public FactorTiebackShear As Double = 1
        Public UseCustomSoilCode As Boolean
        Public SoilCode_Index As Integer
        Public SoilCode_Case As Integer
        Public IncludeWallPulloutResistance As Boolean
    End Class

    ''' <summary>
    ''' One slice of a sliding surface. Left side at Xs1 (base Zs1, top ZT1), right side at Xs2 (base
    ''' Zs2, top ZT2); FR1/FR2 friction angles (radians) and sveL/sveR effective vertical stresses at
    ''' the base of the sides; the weight W, the base strength (FRb radians, Cb), the base pore
    ''' pressure Ub, the vertical loads Qy (down positive, at XQy), the horizontal loads Qx (+X
    ''' positive, at elevation ZQx) and the water force on the sides Fwater (+X positive).
    ''' </summary>
    Public Class SlopeSlice
        Public Index As Integer
        Public Xs1 As Double
        Public Xs2 As Double
        Public Zs1 As Double
        Public Zs2 As Double
        Public ZT1 As Double
        Public ZT2 As Double
        Public FR1 As Double
        Public FR2 As Double
        Public sveL As Double
        Public sveR As Double
        Public W As Double
        Public FRb As Double
        Public Cb As Double
        Public Ub As Double
        Public Qy As Double
        Public XQy As Double
        Public Qx As Double
        Public ZQx As Double
        Public Fwater As Double
        Public Zwater As Double
        Public MXwater As Double

        Public Sub New()
        End Sub

        Public Sub New(ByVal n As Integer)
            Index = n
        End Sub

        Public Function Width() As Double
            Return Xs2 - Xs1
        End Function

        Public Function BaseLength() As Double
            Return Math.Sqrt((Xs2 - Xs1) ^ 2 + (Zs2 - Zs1) ^ 2)
        End Function

        Public Function Copy() As SlopeSlice
            Return CType(Me.MemberwiseClone(), SlopeSlice)
        End Function

        ''' <summary>
        ''' Adds a force acting at (X, Z) to the loads of the slice: FX horizontal, taken as acting
        ''' toward the side away from the wall (-DR_Side; a DR_Side of 0 counts as -1, the wall on
        ''' the right), and FZ vertical (down positive), when AddX / AddZ. The points of action
        ''' are kept as the load-weighted average of the forces added.
        ''' </summary>
        Public Sub Force_GenerateMomentsForcesXYToSlices(ByVal FX As Double, ByVal FZ As Double, ByVal X As Double, ByVal Z As Double, ByVal DR_Side As Integer, ByVal AddX As Boolean, ByVal AddZ As Boolean)
            Dim Dir As Integer = If(DR_Side > 0, -1, 1)
            If AddX AndAlso FX <> 0 Then
                Dim F As Double = FX * Dir
                If Qx + F <> 0 Then ZQx = (Qx * ZQx + F * Z) / (Qx + F) Else ZQx = Z
                Qx += F
            End If
            If AddZ AndAlso FZ <> 0 Then
                If Qy + FZ <> 0 Then XQy = (Qy * XQy + FZ * X) / (Qy + FZ) Else XQy = X
                Qy += FZ
            End If
        End Sub
    End Class

    ''' <summary>
    ''' A sliding surface cut into slices, with its safety factor. Base class of CriticalFailureSearch.
    ''' The surface runs left to right; a wedge against a wall ends at the wall base, the lower end
    ''' of the surface. DR_Side: -1 (or 0) ground retained on the left of the wall, 1 on the right.
    ''' The limit equilibrium uses horizontal forces between slices: each slice carries its weight,
    ''' loads and pore pressure, and the base strength c + (N - U) tan(phi) divided by the safety
    ''' factor; the horizontal forces of all slices balance the external horizontal loads.
    ''' </summary>
    Public Class SlidingSurface
        Public Slices() As SlopeSlice
        Public DR_Side As Integer = -1
        Public R As Double
        Public FSrot As Double
        Public FSrotExists As Boolean
        Public TypeDescribe As String = ""
        ''' <summary>Out-of-plane limits of a 3D analysis (set by SetOutOfPlane3Dlimits).</summary>
        Public YlimMIN As Double
        Public YlimMax As Double
        Public OptionIncludeWaterOnSides As Boolean
        Public OptionIncludeMomentsOnLoads As Boolean
        Public MP_CorrectionFactorUnblancedX As Double = 1
        ''' <summary>Ground surface of the last SetGroundSurfaceArray.</summary>
        Public Ground As New ModBorings.SurfaceLine
        ''' <summary>Surface of the last slices (left to right).</summary>
        Public SurfacePoints As New List(Of Dpoint)

        Public Sub SetGroundSurfaceArray(ByVal MyN As Integer, ByRef DS As DesignSection, ByRef X() As Double, ByRef Z() As Double, ByVal SetPoints As Boolean)
            Ground.SetGroundSurfaceArray(MyN, DS, X, Z, SetPoints)
        End Sub

        ''' <summary>Copies the surface settings and results of A into B (not the slices; see CopySlices).</summary>
        Public Sub Copy(ByRef A As SlidingSurface, ByRef B As SlidingSurface)
            If A Is Nothing Then Exit Sub
            If B Is Nothing Then B = New SlidingSurface
            B.DR_Side = A.DR_Side
            B.R = A.R
            B.FSrot = A.FSrot
            B.FSrotExists = A.FSrotExists
            B.TypeDescribe = A.TypeDescribe
            B.YlimMIN = A.YlimMIN
            B.YlimMax = A.YlimMax
            B.OptionIncludeWaterOnSides = A.OptionIncludeWaterOnSides
            B.OptionIncludeMomentsOnLoads = A.OptionIncludeMomentsOnLoads
            B.MP_CorrectionFactorUnblancedX = A.MP_CorrectionFactorUnblancedX
            If A.Ground IsNot Nothing Then
                Dim G As New ModBorings.SurfaceLine
                A.Ground.Copy(A.Ground, G)
                B.Ground = G
            End If
            B.SurfacePoints = New List(Of Dpoint)(A.SurfacePoints)
        End Sub

        ''' <summary>Copies the slices of A into B (new slice objects).</summary>
        Public Sub CopySlices(ByRef A As SlidingSurface, ByRef B As SlidingSurface)
            If A Is Nothing Then Exit Sub
            If B Is Nothing Then B = New SlidingSurface
            If A.Slices Is Nothing Then
                B.Slices = Nothing
                Exit Sub
            End If
            Dim S(A.Slices.GetUpperBound(0)) As SlopeSlice
            For i As Integer = 0 To S.GetUpperBound(0)
                If A.Slices(i) IsNot Nothing Then S(i) = A.Slices(i).Copy()
            Next
            B.Slices = S
        End Sub

        ''' <summary>Draws the slip surface (slice bases) and the slice sides of S.</summary>
        Public Sub Draw_SlipSurface(ByRef g As Graphics, ByRef S As SlidingSurface, ByRef MyG As MODgraphs.GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer)
            If S Is Nothing OrElse S.Slices Is Nothing OrElse S.Slices.Length = 0 Then Exit Sub
            Dim X0 As Integer = Xo, Y0 As Integer = Yo
            Dim Xmin As Double = MyG.Xmin, Ymax As Double = MyG.Ymax, Sx As Double = MyG.ScaleX, Sy As Double = MyG.ScaleY
            Dim Px = Function(x As Double) CSng(X0 + (x - Xmin) * Sx)
            Dim Py = Function(y As Double) CSng(Y0 + (Ymax - y) * Sy)
            Using Pb As New Pen(Color.Red, 2), Ps As New Pen(Color.LightCoral, 1)
                For Each Sl As SlopeSlice In S.Slices
                    If Sl Is Nothing Then Continue For
                    g.DrawLine(Ps, Px(Sl.Xs1), Py(Sl.Zs1), Px(Sl.Xs1), Py(Sl.ZT1))
                    g.DrawLine(Pb, Px(Sl.Xs1), Py(Sl.Zs1), Px(Sl.Xs2), Py(Sl.Zs2))
                Next
                Dim L As SlopeSlice = S.Slices(S.Slices.GetUpperBound(0))
                If L IsNot Nothing Then g.DrawLine(Ps, Px(L.Xs2), Py(L.Zs2), Px(L.Xs2), Py(L.ZT2))
            End Using
        End Sub

        ''' <summary>Sum of the vertical loads (Qy) of the slices.</summary>
        Public Function GetTotalQyLoad() As Double
            If Slices Is Nothing Then Return 0
            Dim T As Double = 0
            For Each Sl As SlopeSlice In Slices
                If Sl IsNot Nothing Then T += Sl.Qy
            Next
            Return T
        End Function

        ''' <summary>
        ''' Vertical load of surcharge S (stage MyN, times LF) on the slice from X1 to X2 (bases Z1,
        ''' Z2, tops ZT1, ZT2): the part of the trapezoidal load that lies over the slice. SkewA and
        ''' SkewB receive the intensities at X1 and X2.
        ''' </summary>
        Public Function Qy_StripLoad(ByRef MyN As Integer, ByRef S As Surcharge, ByVal X1 As Double, ByVal Z1 As Double, ByVal X2 As Double, ByVal Z2 As Double, ByVal ZT1 As Double, ByVal ZT2 As Double,
                                     ByRef DS As DesignSection, ByRef SkewA As Double, ByRef SkewB As Double, ByVal LF As Double, ByRef P3 As Project3D_Deep) As Double
            SkewA = 0 : SkewB = 0
            If S Is Nothing OrElse S.IsOnWall OrElse Not SlopeStageFlag(S.IsActive, MyN) Then Return 0
            Dim a As Double, b As Double, qa As Double, qb As Double
            If Not SurchargeExtent(S, MyN, a, b, qa, qb) Then Return 0
            Dim lo As Double = Math.Max(Math.Min(X1, X2), a), hi As Double = Math.Min(Math.Max(X1, X2), b)
            If hi <= lo Then Return 0
            Dim q = Function(x As Double) If(b > a, qa + (qb - qa) * (x - a) / (b - a), qa)
            SkewA = q(lo) * LF
            SkewB = q(hi) * LF
            Return 0.5 * (SkewA + SkewB) * (hi - lo)
        End Function

        ''' <summary>Puts the vertical load Pz (stage MyN, times LF) of line load L on the slice of this surface below it.</summary>
        Public Sub Qy_LineLoad(ByRef MyN As Integer, ByRef L As MOD_LineLoads.LineLoad, ByRef DS As DesignSection, ByRef inS As SlidingSurface, ByVal LF As Double, ByRef P3 As Project3D_Deep)
            If L Is Nothing OrElse Slices Is Nothing OrElse L.IsOnWall Then Exit Sub
            If Not SlopeStageFlag(L.IsActive, MyN) Then Exit Sub
            Dim Pz As Double = SlopeStageValue(L.Pz, MyN) * LF
            If Pz = 0 Then Exit Sub
            For Each Sl As SlopeSlice In Slices
                If Sl Is Nothing Then Continue For
                If L.X >= Sl.Xs1 AndAlso L.X <= Sl.Xs2 Then
                    Sl.Force_GenerateMomentsForcesXYToSlices(0, Pz, L.X, SlopeStageValue(L.Z, MyN), DR_Side, False, True)
                    Exit For
                End If
            Next
        End Sub

        ''' <summary>
        ''' Horizontal force on a wall from the soil mass above CustomSurface (a wedge whose lower end
        ''' is at the wall base) at limit equilibrium, per unit width. IsActive: the force the wall
        ''' must give to hold the mass sliding toward it (active thrust); else the force the wall
        ''' must give to push the mass away (passive resistance). TanD: wall friction, its vertical
        ''' share returned in FZfriction. OptIncludeWaterOnSidesB: the water force on the wall face
        ''' is returned in FwaterX (at ZwaterX) and taken out of the soil force. OptUseEQK adds the
        ''' stage's horizontal seismic force (EQ_ax times the weight) toward the wall. OptIs3D with
        ''' Width3D: the side shear of a mass of that width reduces the force per unit width.
        ''' The slices of the wedge are left in Slices.
        ''' </summary>
        Public Function CustomSurface_HorizontalForce(ByRef ForceIsOnLeft As Boolean, ByRef IsActive As Boolean, ByRef TanD As Double, ByRef MyN As Integer, ByRef DS As DesignSection,
                                                      ByRef tempUserCode As General_SoilCode, ByRef MyB As Boring, ByRef MySoils() As Soil, ByRef SS As SlopeSearch, ByRef SLP As SlopePoint,
                                                      ByRef rc As Double, ByRef Windex As Integer, ByRef UserSoilCase1 As Integer, ByRef Xground() As Double, ByRef Zground() As Double,
                                                      ByRef UseCustomLineMode As Boolean, ByRef CustomSurface As ModBorings.SurfaceLine, ByRef UseSlopeCodeB As Boolean,
                                                      ByRef y3Dmin As Double, ByRef y3Dmax As Double, ByRef OptUseEQK As Boolean, ByRef OptB1 As Boolean, ByRef OptB2 As Boolean,
                                                      ByRef FZfriction As Double, ByRef FwaterX As Double, ByRef ZwaterX As Double, ByRef OptIncludeWaterOnSidesB As Boolean,
                                                      ByRef OptB3 As Boolean, ByRef OptIs3D As Boolean, ByRef Width3D As Double, ByRef UseSVE3DLimit As Boolean, ByRef SVE3Dmax As Double,
                                                      ByRef RCfactor As Double, ByRef IncludeNailsInRes As Boolean, ByRef P3 As Project3D_Deep) As Double
            FZfriction = 0 : FwaterX = 0
            Dim DXs As Double = If(SS IsNot Nothing AndAlso SS.DX > 0, SS.DX, 0)
            If Not BuildSlices(MyN, DS, MyB, MySoils, tempUserCode, UseSlopeCodeB, UseCustomLineMode, CustomSurface, Xground, Zground, DXs, P3) Then Return 0
            AddSurfaceLoads(MyN, DS, y3Dmin, y3Dmax, P3)

            Dim n As Integer = Slices.GetUpperBound(0)
            ' The wall is at the lower end of the wedge (DR_Side decides a level surface).
            Dim WallAtRight As Boolean
            If Math.Abs(Slices(n).Zs2 - Slices(0).Zs1) > 0.000001 Then
                WallAtRight = Slices(n).Zs2 < Slices(0).Zs1
            Else
                WallAtRight = DR_Side <= 0
            End If
            Dim iWall As Integer = If(WallAtRight, n, 0)
            Dim TowardWall As Integer = If(WallAtRight, 1, -1)
            Dim d As Integer = If(IsActive, TowardWall, -TowardWall)

            ' Water on the wall face, from the base of the wedge up to the ground.
            Dim Xw As Double = If(WallAtRight, Slices(n).Xs2, Slices(0).Xs1)
            Dim Zb As Double = If(WallAtRight, Slices(n).Zs2, Slices(0).Zs1)
            Dim Zt As Double = If(WallAtRight, Slices(n).ZT2, Slices(0).ZT1)
            Dim Uw As Double = 0
            If OptIncludeWaterOnSidesB Then
                Uw = WaterForceOnVertical(MyN, DS, Xw, Zb, Zt, ZwaterX)
                FwaterX = Uw
            End If

            ' Horizontal seismic force toward the wall.
            If OptUseEQK Then
                Dim ax As Double = 0
                Try
                    Dim ST As Stage = DS.Staging(0).S(MyN)
                    If ST.EQ_Use Then ax = ST.EQ_ax
                Catch ex As Exception
                    ax = 0
                End Try
                If ax <> 0 Then
                    For Each Sl As SlopeSlice In Slices
                        Dim F As Double = ax * Sl.W * TowardWall
                        Dim Zc As Double = 0.25 * (Sl.Zs1 + Sl.Zs2 + Sl.ZT1 + Sl.ZT2)
                        If Sl.Qx + F <> 0 Then Sl.ZQx = (Sl.Qx * Sl.ZQx + F * Zc) / (Sl.Qx + F)
                        Sl.Qx += F
                    Next
                End If
            End If

            ' Force of the wall on the mass (in direction -d for an active wedge, d for a passive
            ' one): the horizontal balance at a safety factor of 1, with the wall friction on the
            ' wall slice found by repeating the balance.
            Dim Pd As Double = 0, P As Double = 0
            Dim Fv As Double = 0
            For it As Integer = 0 To 50
                Dim Sum As Double = HorizontalBalance(1.0, d, iWall, Fv)
                ' Sum: net horizontal force of the mass in direction d that the wall must take.
                Dim Pnew As Double = If(IsActive, Sum, -Sum)
                ' Friction on the mass: up for an active wedge (it moves down along the wall),
                ' down for a passive one.
                Dim FvNew As Double = If(IsActive, -1, 1) * Pnew * TanD
                If TanD = 0 OrElse Math.Abs(Pnew - P) <= 0.0000001 * Math.Max(1, Math.Abs(Pnew)) Then
                    P = Pnew : Fv = FvNew
                    Exit For
                End If
                P = Pnew : Fv = FvNew
            Next
            FZfriction = P * TanD

            ' Side shear of a mass of finite width (3D), per unit width.
            If OptIs3D AndAlso Width3D > 0 Then
                Dim Side As Double = SideShear(MyN, DS, MyB, MySoils, tempUserCode, UseCustomLineMode, P3)
                If IsActive Then P -= 2 * Side / Width3D Else P += 2 * Side / Width3D
                If IsActive Then P = Math.Max(P, 0)
            End If

            ' The water pressure on the wall face is part of the force of the wall; the rest is the soil's.
            P -= Uw

            FSrot = 1.0
            FSrotExists = True
            SLP.FSrot = 1.0
            SLP.FSrotExists = True
            SLP.X = 0.5 * (Slices(0).Xs1 + Slices(n).Xs2)
            SLP.Y = Math.Max(Slices(0).ZT1, Slices(n).ZT2)
            Return P
        End Function

        ''' <summary>
        ''' Net horizontal force in direction d (+1 toward +X) of the mass at safety factor F: for
        ''' each slice the base normal force from the vertical balance and the horizontal force its
        ''' weight and loads give beyond the mobilised base strength, plus the horizontal loads.
        ''' FvWall (down positive) is an extra vertical force on slice iWall.
        ''' </summary>
        Private Function HorizontalBalance(ByVal F As Double, ByVal d As Integer, ByVal iWall As Integer, ByVal FvWall As Double) As Double
            Dim Sum As Double = 0
            For i As Integer = 0 To Slices.GetUpperBound(0)
                Dim Sl As SlopeSlice = Slices(i)
                Dim dx As Double = Sl.Xs2 - Sl.Xs1
                If dx <= 0 Then Continue For
                ' Base inclination, positive where the base descends in direction d.
                Dim a As Double = Math.Atan2(-(Sl.Zs2 - Sl.Zs1) * d, dx)
                Dim l As Double = Sl.BaseLength()
                Dim tf As Double = Math.Tan(Sl.FRb) / F
                Dim cf As Double = Sl.Cb * l / F
                Dim U As Double = Sl.Ub * l
                Dim Wv As Double = Sl.W + Sl.Qy + If(i = iWall, FvWall, 0)
                Dim ma As Double = Math.Cos(a) + tf * Math.Sin(a)
                If ma < 0.2 Then ma = 0.2
                Dim N As Double = (Wv - cf * Math.Sin(a) + U * tf * Math.Sin(a)) / ma
                If N < U Then N = U
                Dim T As Double = cf + (N - U) * tf
                Sum += N * Math.Sin(a) - T * Math.Cos(a)
                Sum += (Sl.Qx + Sl.Fwater) * d
            Next
            Return Sum
        End Function

        ''' <summary>Shear on one vertical side of the mass: K0 times the effective vertical stress times tan(phi), plus c, over the side area.</summary>
        Private Function SideShear(ByVal MyN As Integer, ByRef DS As DesignSection, ByRef MyB As Boring, ByRef MySoils() As Soil, ByRef tempUserCode As General_SoilCode, ByVal UseCustomLineMode As Boolean, ByRef P3 As Project3D_Deep) As Double
            Dim T As Double = 0
            For Each Sl As SlopeSlice In Slices
                Dim xm As Double = 0.5 * (Sl.Xs1 + Sl.Xs2)
                Dim zb As Double = 0.5 * (Sl.Zs1 + Sl.Zs2), zt As Double = 0.5 * (Sl.ZT1 + Sl.ZT2)
                If zt <= zb Then Continue For
                Const nz As Integer = 6
                Dim dz As Double = (zt - zb) / nz
                For k As Integer = 0 To nz - 1
                    Dim z As Double = zt - (k + 0.5) * dz
                    Dim So As Soil = SoilAt(MyN, xm, z, DS, MyB, MySoils, tempUserCode, False, UseCustomLineMode, P3)
                    If So Is Nothing Then Continue For
                    Dim phi As Double, c As Double
                    Strength(So, DS, phi, c)
                    Dim sv As Double = ColumnStress(MyN, xm, z, zt, DS, MyB, MySoils, tempUserCode, UseCustomLineMode, P3) - PorePressure(MyN, DS, xm, z)
                    T += ((1 - Math.Sin(phi)) * Math.Max(sv, 0) * Math.Tan(phi) + c) * dz * (Sl.Xs2 - Sl.Xs1)
                Next
            Next
            Return T
        End Function

        ''' <summary>
        ''' Out-of-plane limits of the mass of a 3D search: the wall's Y plus and minus half its
        ''' width (the excavation length); both 0 for a 2D search or without a length.
        ''' </summary>
        Public Sub SetOutOfPlane3Dlimits(ByRef MyN As Integer, ByRef MyW As WallInstance, ByRef DS As DesignSection, ByRef SS As SlopeSearch, ByRef P3 As Project3D_Deep)
            YlimMIN = 0 : YlimMax = 0
            If DS Is Nothing OrElse MyW Is Nothing Then Exit Sub
            Dim C As MOD_SlopeActivePassive.CriticalFailureSearch = TryCast(Me, MOD_SlopeActivePassive.CriticalFailureSearch)
            If C Is Nothing OrElse Not C.Is3D Then Exit Sub
            Dim Wd As Double = If(C.Width3D > 0, C.Width3D, DS.ExcavationLength)
            If Wd > 0 Then
                YlimMIN = MyW.Y - Wd / 2
                YlimMax = MyW.Y + Wd / 2
            End If
        End Sub

        ''' <summary>
        ''' Cuts the surface CustomFailureSurface (or, when it has fewer than two points, the circle
        ''' of radius R about SLP) into slices under the ground of stage MyN.
        ''' </summary>
        Public Sub SetSlicesCustomLimits(ByRef MyN As Integer, ByRef DR_Side As Integer, ByRef DS As DesignSection, ByRef MyB As Boring, ByRef MySoils() As Soil, ByRef SS As SlopeSearch,
                                         ByRef SLP As SlopePoint, ByRef R As Double, ByRef Windex As Integer, ByRef tempUserCode As General_SoilCode, ByRef IncludeWaterOnSides As Boolean,
                                         ByRef Xground() As Double, ByRef Zground() As Double, ByRef UseCustomLineMode As Boolean, ByRef CustomFailureSurface As ModBorings.SurfaceLine,
                                         ByRef UseSlopeCodeB As Boolean, ByVal OptIs3D As Boolean, ByVal Width3D As Double, ByRef OptForceCustomSurface As Boolean, ByRef P3 As Project3D_Deep,
                                         ByVal OptAllowTensionCrack As Boolean)
            Me.DR_Side = DR_Side
            Dim Surf As ModBorings.SurfaceLine = CustomFailureSurface
            If Surf Is Nothing OrElse Surf.PT Is Nothing OrElse Surf.PT.Length < 2 Then
                Surf = CircleSurface(MyN, DS, SLP, R, Xground, Zground)
            End If
            Dim DXs As Double = If(SS IsNot Nothing AndAlso SS.DX > 0, SS.DX, 0)
            If Not BuildSlices(MyN, DS, MyB, MySoils, tempUserCode, UseSlopeCodeB, UseCustomLineMode, Surf, Xground, Zground, DXs, P3) Then Slices = Nothing
        End Sub

        ''' <summary>The soil code case used for the slope analysis: the search's own code when it has one, else case 0 of tempUserCode. WaterOK: the water pressures are taken as they are.</summary>
        Public Function ReturnSlopeCodeCase(ByRef MyN As Integer, ByRef tempUserCode As General_SoilCode, ByRef UserSoilCase1 As Integer, ByRef DS As DesignSection, ByRef SS As SlopeSearch, ByRef WaterOK As Boolean) As SoilCodeCase
            WaterOK = True
            Try
                If SS IsNot Nothing AndAlso SS.UseCustomSoilCode AndAlso MOD_SoilCodes.SoilCodes IsNot Nothing Then
                    Return MOD_SoilCodes.SoilCodes(SS.SoilCode_Index).S(SS.SoilCode_Case)
                End If
                If tempUserCode.S IsNot Nothing AndAlso tempUserCode.S.Length > 0 Then Return tempUserCode.S(0)
            Catch ex As Exception
            End Try
            Dim C As New SoilCodeCase
            Return C
        End Function

        ''' <summary>Base pore pressures of the slices of S and the loads of the surcharges, line loads and footings of stage MyN on them.</summary>
        Public Sub Qy_Slice(ByRef MyN As Integer, ByRef y3Dmin As Double, ByRef y3Dmax As Double, ByRef S As SlidingSurface, ByRef SS As SlopeSearch, ByRef DS As DesignSection,
                            ByRef SL0 As General_SoilCode, ByRef DR_Side As Integer, ByRef iCase As Integer, ByVal OptIs3D As Boolean, ByVal Width3D As Double, ByRef WaterOK As Boolean,
                            ByRef SLP As SlopePoint, ByRef P3 As Project3D_Deep)
            If S Is Nothing OrElse S.Slices Is Nothing Then Exit Sub
            For Each Sl As SlopeSlice In S.Slices
                Sl.Qy = 0 : Sl.XQy = 0
            Next
            S.AddSurfaceLoads(MyN, DS, y3Dmin, y3Dmax, P3)
        End Sub

        ''' <summary>Vertical loads on the slices from the surcharges, surface line loads and footings of stage MyN.</summary>
        Friend Sub AddSurfaceLoads(ByVal MyN As Integer, ByRef DS As DesignSection, ByVal y3Dmin As Double, ByVal y3Dmax As Double, ByRef P3 As Project3D_Deep)
            If Slices Is Nothing OrElse DS Is Nothing Then Exit Sub
            For Each Sl As SlopeSlice In Slices
                If DS.Surcharges IsNot Nothing Then
                    For Each Su As Surcharge In DS.Surcharges
                        Dim qa As Double, qb As Double
                        Dim Q As Double = Qy_StripLoad(MyN, Su, Sl.Xs1, Sl.Zs1, Sl.Xs2, Sl.Zs2, Sl.ZT1, Sl.ZT2, DS, qa, qb, 1.0, P3)
                        If Q <> 0 Then Sl.Force_GenerateMomentsForcesXYToSlices(0, Q, 0.5 * (Sl.Xs1 + Sl.Xs2), 0.5 * (Sl.ZT1 + Sl.ZT2), DR_Side, False, True)
                    Next
                End If
                If P3 IsNot Nothing AndAlso P3.Footings IsNot Nothing Then
                    For Each Ft As MOD_Footings.Footing In P3.Footings
                        Dim Q As Double = P_FootingWithinSlice(Ft, MyN, y3Dmin, y3Dmax, Sl.Xs1, Sl.Xs2, DS, Sl.Zs1, Sl.Zs2, P3)
                        If Q <> 0 Then Sl.Force_GenerateMomentsForcesXYToSlices(0, Q, 0.5 * (Sl.Xs1 + Sl.Xs2), SlopeStageValue(Ft.Z, MyN), DR_Side, False, True)
                    Next
                End If
            Next
            If DS.LineLoads IsNot Nothing Then
                For Each L As MOD_LineLoads.LineLoad In DS.LineLoads
                    Qy_LineLoad(MyN, L, DS, Me, 1.0, P3)
                Next
            End If
        End Sub

        ''' <summary>Water forces on the end sides of the slices of S (the water standing against the first and last side) and their moments about the base.</summary>
        Public Sub MP_CalculateMXwater(ByRef S As SlidingSurface)
            If S Is Nothing OrElse S.Slices Is Nothing OrElse S.Slices.Length = 0 Then Exit Sub
            For Each Sl As SlopeSlice In S.Slices
                Sl.Fwater = 0 : Sl.MXwater = 0
            Next
            If Not S.OptionIncludeWaterOnSides Then Exit Sub
            Dim gw As Double = S.mGammaW
            If gw <= 0 Then Exit Sub
            Dim F0 As SlopeSlice = S.Slices(0), Fn As SlopeSlice = S.Slices(S.Slices.GetUpperBound(0))
            ' Water pressure at the base of an end side is Ub; it acts over the height of water it stands for.
            Dim H0 As Double = Math.Min(F0.Ub / gw, F0.ZT1 - F0.Zs1)
            Dim Hn As Double = Math.Min(Fn.Ub / gw, Fn.ZT2 - Fn.Zs2)
            If H0 > 0 Then
                F0.Fwater += 0.5 * gw * H0 * H0
                F0.Zwater = F0.Zs1 + H0 / 3
                F0.MXwater = F0.Fwater * H0 / 3
            End If
            If Hn > 0 Then
                Fn.Fwater -= 0.5 * gw * Hn * Hn
                Fn.Zwater = Fn.Zs2 + Hn / 3
                Fn.MXwater = Fn.Fwater * Hn / 3
            End If
        End Sub

        ''' <summary>Horizontal loads on the slices: the horizontal line loads and surcharges (qX) of stage MyN acting over them.</summary>
        Public Sub MP_LoadsAddQX_MFX(ByRef MyN As Integer, ByRef DR_Side As Integer, ByRef LineLoads As List(Of MOD_LineLoads.LineLoad), ByRef Surcharges As List(Of Surcharge),
                                     ByRef Slices() As SlopeSlice, ByRef DS As DesignSection, ByRef SL0 As General_SoilCode, ByRef WaterOK As Boolean, ByVal iCase As Integer,
                                     ByRef SLP As SlopePoint, ByRef y3Dmin As Double, ByRef y3Dmax As Double, ByRef Footings As List(Of MOD_Footings.Footing), ByRef P3 As Project3D_Deep)
            If Slices Is Nothing Then Exit Sub
            For Each Sl As SlopeSlice In Slices
                Sl.Qx = 0 : Sl.ZQx = 0
            Next
            If LineLoads IsNot Nothing Then
                For Each L As MOD_LineLoads.LineLoad In LineLoads
                    If L Is Nothing OrElse L.IsOnWall OrElse Not SlopeStageFlag(L.IsActive, MyN) Then Continue For
                    Dim Px As Double = SlopeStageValue(L.Px, MyN)
                    If Px = 0 Then Continue For
                    For Each Sl As SlopeSlice In Slices
                        If L.X >= Sl.Xs1 AndAlso L.X <= Sl.Xs2 Then
                            Dim F As Double = Px
                            If Sl.Qx + F <> 0 Then Sl.ZQx = (Sl.Qx * Sl.ZQx + F * SlopeStageValue(L.Z, MyN)) / (Sl.Qx + F)
                            Sl.Qx += F
                            Exit For
                        End If
                    Next
                Next
            End If
            If Surcharges IsNot Nothing Then
                For Each Su As Surcharge In Surcharges
                    If Su Is Nothing OrElse Su.IsOnWall OrElse Not SlopeStageFlag(Su.IsActive, MyN) OrElse Su.qX Is Nothing Then Continue For
                    Dim a As Double = Math.Min(Su.X(0), Su.X(1)), b As Double = Math.Max(Su.X(0), Su.X(1))
                    Dim qa As Double = Su.qX(0, MyN), qb As Double = Su.qX(1, MyN)
                    If Su.X(0) > Su.X(1) Then qa = Su.qX(1, MyN) : qb = Su.qX(0, MyN)
                    If qa = 0 AndAlso qb = 0 Then Continue For
                    For Each Sl As SlopeSlice In Slices
                        Dim lo As Double = Math.Max(Sl.Xs1, a), hi As Double = Math.Min(Sl.Xs2, b)
                        If hi <= lo Then Continue For
                        Dim q = Function(x As Double) If(b > a, qa + (qb - qa) * (x - a) / (b - a), qa)
                        Dim F As Double = 0.5 * (q(lo) + q(hi)) * (hi - lo)
                        Dim Zs As Double = 0.5 * (Sl.ZT1 + Sl.ZT2)
                        If Sl.Qx + F <> 0 Then Sl.ZQx = (Sl.Qx * Sl.ZQx + F * Zs) / (Sl.Qx + F)
                        Sl.Qx += F
                    Next
                Next
            End If
        End Sub

        ''' <summary>Divides the base strength of the slices by the resistance factor F_RES of the code case (when it is above 0).</summary>
        Public Sub ReduceSliceBaseParametersForCombinationFS_RES(ByRef Slices() As SlopeSlice, ByRef DS As DesignSection, ByRef MyN As Integer, ByRef tempUserCode As General_SoilCode, ByRef WaterOK As Boolean, ByRef SL0 As General_SoilCode)
            If Slices Is Nothing OrElse SL0.S Is Nothing OrElse SL0.S.Length = 0 Then Exit Sub
            Dim Fr As Double = SL0.S(0).F_RES
            If Fr <= 0 OrElse Fr = 1 Then Exit Sub
            For Each Sl As SlopeSlice In Slices
                Sl.FRb = Math.Atan(Math.Tan(Sl.FRb) / Fr)
                Sl.Cb /= Fr
            Next
        End Sub

        ''' <summary>
        ''' Puts the active thrust of every other wall whose face lies within the surface (its
        ''' calculated active search force FX at its elevation Zact) on the slice at that wall.
        ''' </summary>
        Public Sub MP_PlaceActiveWallFxFyMXY(ByRef S As SlidingSurface, ByRef DS As DesignSection, ByRef MyN As Integer, ByRef tempUserCode As General_SoilCode, ByRef MySoils() As Soil,
                                             ByRef MyB As Boring, ByRef SS As SlopeSearch, ByRef SLP As SlopePoint, ByRef UseSlopeCodeB As Boolean, ByRef MyScratch As ScratchWriter,
                                             ByRef OptRecordScratch As Boolean, ByRef P3 As Project3D_Deep)
            If S Is Nothing OrElse S.Slices Is Nothing OrElse S.Slices.Length = 0 OrElse DS Is Nothing Then Exit Sub
            Dim X0 As Double = S.Slices(0).Xs1, X1 As Double = S.Slices(S.Slices.GetUpperBound(0)).Xs2
            For w As Integer = 0 To DS.GetNumberOfWalls()
                Dim AP As ActivePassivePressureCalculator = DS.Staging(w).S(MyN).ActiveCFS
                If AP Is Nothing OrElse AP.MyCFS Is Nothing Then Continue For
                ' The deepest calculated search of the wall gives its whole thrust.
                Dim C As CriticalFailureSearch = Nothing
                For Each Ci As CriticalFailureSearch In AP.MyCFS
                    If Ci Is Nothing OrElse Not Ci.ThrustIsCalculated OrElse Ci.FX = 0 Then Continue For
                    If C Is Nothing OrElse Ci.PTbase.Y < C.PTbase.Y Then C = Ci
                Next
                If C Is Nothing OrElse C Is S Then Continue For
                Dim Xw As Double = C.PTbase.X
                If Xw <= X0 OrElse Xw >= X1 Then Continue For
                For Each Sl As SlopeSlice In S.Slices
                    If Xw >= Sl.Xs1 AndAlso Xw <= Sl.Xs2 Then
                        Dim Dir As Integer = If(C.DR_Side > 0, -1, 1)
                        Dim F As Double = C.FX * Dir
                        If Sl.Qx + F <> 0 Then Sl.ZQx = (Sl.Qx * Sl.ZQx + F * C.Zact) / (Sl.Qx + F)
                        Sl.Qx += F
                        Exit For
                    End If
                Next
                If OptRecordScratch AndAlso MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Active thrust of wall " & w & " placed on the slip surface: " & Math.Round(C.FX, 3))
            Next
        End Sub

        ''' <summary>
        ''' Safety factor of the mass of S (FSrot, FSrotExists): the factor on the strength at which
        ''' the horizontal forces of the slices (weights and loads) balance, the mass sliding toward
        ''' the lower end of the surface (Morgenstern-Price with horizontal forces between slices).
        ''' </summary>
        Public Sub Slope_MorgensternPrice(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef S As SlidingSurface, ByRef SS As SlopeSearch, ByRef MyB As Boring, ByRef DR_Side As Integer,
                                          ByRef SLP As SlopePoint, ByRef y3Dmin As Double, ByRef y3Dmax As Double, ByVal UnitSystem As Integer, ByRef MySoils() As Soil,
                                          ByRef tempUserCode As General_SoilCode, ByVal ThereIsPoorIssue As Boolean)
            S.FSrotExists = False
            If S.Slices Is Nothing OrElse S.Slices.Length = 0 Then Exit Sub
            Dim n As Integer = S.Slices.GetUpperBound(0)
            Dim d As Integer
            If Math.Abs(S.Slices(0).Zs1 - S.Slices(n).Zs2) > 0.000001 Then
                d = If(S.Slices(n).Zs2 < S.Slices(0).Zs1, 1, -1)
            Else
                d = If(DR_Side > 0, -1, 1)
            End If
            ' G(F): net horizontal force in the sliding direction; it rises with F.
            Dim Sx As SlidingSurface = S
            Dim Cf As Double = MP_CorrectionFactorUnblancedX
            Dim Gf = Function(F As Double) Sx.HorizontalBalance(F, d, -1, 0) * Cf
            Dim Flo As Double = 0.01, Fhi As Double = 100.0
            Dim Glo As Double = Gf(Flo), Ghi As Double = Gf(Fhi)
            If Glo > 0 Then Exit Sub            ' fails even with a factor of 0.01
            If Ghi < 0 Then
                S.FSrot = Fhi : S.FSrotExists = True
            Else
                For it As Integer = 0 To 100
                    Dim Fm As Double = 0.5 * (Flo + Fhi)
                    If Gf(Fm) > 0 Then Fhi = Fm Else Flo = Fm
                    If Fhi - Flo < 0.00001 Then Exit For
                Next
                S.FSrot = 0.5 * (Flo + Fhi)
                S.FSrotExists = True
            End If
            SLP.FSrot = S.FSrot
            SLP.FSrotExists = True
        End Sub

        Public Function TimeFromStartExceedsLimit(ByVal StartTime As Date, ByVal LimitSeconds As Integer) As Boolean
            Return (Date.Now - StartTime).TotalSeconds > LimitSeconds
        End Function

        ''' <summary>
        ''' First step of n steps that grow by Ratio each (step k = first x Ratio^(k-1)) and add up to
        ''' 1: 1 / (1 + Ratio + ... + Ratio^(n-1)).
        ''' </summary>
        Public Function ExponentialSegmentFactorLength(ByVal n As Integer, ByVal Ratio As Double) As Double
            If n <= 0 Then Return 1
            Dim S As Double = 0
            For k As Integer = 0 To n - 1
                S += Ratio ^ k
            Next
            Return 1 / S
        End Function

        ''' <summary>
        ''' Starts the surface at the base of a tension crack: at the ground end of the surface (away
        ''' from the wall) the end point drops to the crack depth 2c / (gamma sqrt(Ka)) of the soil
        ''' there (not below the next point). Cohesionless soil has no crack.
        ''' </summary>
        Public Sub TensionCrack_AdjustSurface(ByRef X() As Double, ByRef Y() As Double, ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef MyB As Boring, ByRef MyN As Integer,
                                              ByRef MySoils() As Soil, ByRef SS As SlopeSearch, ByRef DR_Side As Integer, ByVal UseCustomLineMode As Boolean, ByVal OptB As Boolean, ByRef P3 As Project3D_Deep)
            If X Is Nothing OrElse Y Is Nothing OrElse X.Length < 2 Then Exit Sub
            Dim n As Integer = X.GetUpperBound(0)
            Dim iEnd As Integer = If(DR_Side <= 0, 0, n)
            Dim iNext As Integer = If(DR_Side <= 0, 1, n - 1)
            Dim So As Soil = SoilAt(MyN, X(iEnd), Y(iEnd) - 0.01, DS, MyB, MySoils, tempUserCode, False, UseCustomLineMode, P3)
            If So Is Nothing Then Exit Sub
            Dim phi As Double, c As Double
            Strength(So, DS, phi, c)
            If c <= 0 Then Exit Sub
            Dim g As Double = UnitWeight(So, DS, False)
            If g <= 0 Then Exit Sub
            Dim zc As Double = 2 * c / (g * Math.Sqrt(Rankine_Ka(phi, True)))
            Y(iEnd) = Math.Max(Y(iEnd) - zc, Y(iNext))
        End Sub

        ''' <summary>Magnitude of a search step: the absolute value, at least 1/1000 of a length unit.</summary>
        Public Function AUTO_ReturnNormalDelta(ByVal D As Double) As Double
            Return Math.Max(Math.Abs(D), 0.001)
        End Function

        ''' <summary>
        ''' The nine moves of a surface point tried in turn (step 0 to 8): the X and Y directions
        ''' (-1, 0, 1) of the eight neighbours of the point, then no move.
        ''' </summary>
        Public Sub AUTO_SetDirectionVectors(ByRef DirA() As Integer, ByRef DirB() As Integer)
            Dim ax() As Integer = {1, -1, 0, 0, 1, 1, -1, -1, 0}
            Dim ay() As Integer = {0, 0, 1, -1, 1, -1, 1, -1, 0}
            If DirA Is Nothing OrElse DirA.Length < 9 Then ReDim DirA(8)
            If DirB Is Nothing OrElse DirB.Length < 9 Then ReDim DirB(8)
            For i As Integer = 0 To 8
                DirA(i) = ax(i)
                DirB(i) = ay(i)
            Next
        End Sub

        ''' <summary>The starting X and Y steps of every surface point: the search's AUTO_DXi and AUTO_DYi (1 when not set).</summary>
        Public Sub AUTO_PassInitialDeltas(ByRef DX() As Double, ByRef DY() As Double, ByRef SS As SlopeSearch)
            Dim dxi As Double = If(SS IsNot Nothing AndAlso SS.AUTO_DXi > 0, SS.AUTO_DXi, 1.0)
            Dim dyi As Double = If(SS IsNot Nothing AndAlso SS.AUTO_DYi > 0, SS.AUTO_DYi, dxi)
            If DX IsNot Nothing Then
                For i As Integer = 0 To DX.GetUpperBound(0)
                    DX(i) = dxi
                Next
            End If
            If DY IsNot Nothing Then
                For i As Integer = 0 To DY.GetUpperBound(0)
                    DY(i) = dyi
                Next
            End If
        End Sub

        ''' <summary>
        ''' Extends the change from S1 to S2 once more: S3 = S2 + (S2 - S1) point by point, its end
        ''' points kept on the ground. False when the lines differ in size or S3 leaves the ground.
        ''' </summary>
        Public Function AUTO_ExtrapolateSurface(ByRef S1 As ModBorings.SurfaceLine, ByRef S2 As ModBorings.SurfaceLine, ByRef S3 As ModBorings.SurfaceLine, ByRef Xground() As Double, ByRef Zground() As Double) As Boolean
            If S1 Is Nothing OrElse S2 Is Nothing OrElse S1.PT Is Nothing OrElse S2.PT Is Nothing Then Return False
            If S1.PT.Length <> S2.PT.Length OrElse S2.PT.Length < 2 Then Return False
            Dim n As Integer = S2.PT.GetUpperBound(0)
            If S3 Is Nothing Then S3 = New ModBorings.SurfaceLine
            Dim P(n) As Dpoint
            Dim Changed As Boolean = False
            For i As Integer = 0 To n
                P(i).X = 2 * S2.PT(i).X - S1.PT(i).X
                P(i).Y = 2 * S2.PT(i).Y - S1.PT(i).Y
                If Math.Abs(P(i).X - S2.PT(i).X) > 0.000001 OrElse Math.Abs(P(i).Y - S2.PT(i).Y) > 0.000001 Then Changed = True
            Next
            If Not Changed Then Return False
            For i As Integer = 1 To n
                If P(i).X <= P(i - 1).X Then Return False
            Next
            Dim HasGround As Boolean = Xground IsNot Nothing AndAlso Zground IsNot Nothing AndAlso Xground.Length > 1
            If HasGround Then
                For i As Integer = 1 To n - 1
                    If P(i).Y > SlopeInterpY(Xground, Zground, P(i).X) Then Return False
                Next
            End If
            S3.PT = P
            Return True
        End Function

        ''' <summary>True when every step of the search has come down to Tol (or below).</summary>
        Public Function AUTO_DXiCheckTolerance(ByRef DX() As Double, ByRef DY() As Double, ByVal Tol As Double) As Boolean
            Dim t As Double = Math.Max(Tol, 0.001)
            If DX IsNot Nothing Then
                For i As Integer = 0 To DX.GetUpperBound(0)
                    If Math.Abs(DX(i)) > t Then Return False
                Next
            End If
            If DY IsNot Nothing Then
                For i As Integer = 0 To DY.GetUpperBound(0)
                    If Math.Abs(DY(i)) > t Then Return False
                Next
            End If
            Return True
        End Function

        ''' <summary>
        ''' Moves point iP of the surface by one of the nine trial moves (DirA(CallNumber) x D1,
        ''' DirB(CallNumber) x D2), the end points along the ground; NewMove is True when the moved
        ''' surface is valid (it stays under the ground, X increasing, not below the base limit
        ''' Ybase), and CallNumber goes to the next move.
        ''' </summary>
        Public Sub AUTO_MovePointsFollowSurface(ByRef S As ModBorings.SurfaceLine, ByRef DS As DesignSection, ByRef MyN As Integer, ByRef iP As Integer, ByRef D1 As Double, ByRef D2 As Double,
                                                ByRef SS As SlopeSearch, ByRef DirA() As Integer, ByRef DirB() As Integer, ByRef CallNumber As Integer, ByRef NewMove As Boolean,
                                                ByRef Xground() As Double, ByRef Zground() As Double, ByRef CriticalPointDZ As Dpoint, ByRef Refined As Boolean, ByVal Ybase As Double,
                                                ByRef UseRefined As Boolean, ByVal Ybase2 As Double)
            NewMove = False
            If S Is Nothing OrElse S.PT Is Nothing OrElse iP < 0 OrElse iP > S.PT.GetUpperBound(0) Then Exit Sub
            If CallNumber < 0 Then CallNumber = 0
            If CallNumber > 8 Then Exit Sub
            Dim k As Integer = CallNumber
            CallNumber += 1
            Dim f As Double = If(Refined AndAlso UseRefined, 0.5, 1.0)
            Dim P As Dpoint = S.PT(iP)
            P.X += DirA(k) * D1 * f
            P.Y += DirB(k) * D2 * f
            NewMove = TryPlacePoint(S, iP, P, Xground, Zground, Math.Min(Ybase, Ybase2))
            If NewMove Then
                CriticalPointDZ.X = P.X - CriticalPointDZ.X
                CriticalPointDZ.Y = P.Y
            End If
        End Sub

        ''' <summary>
        ''' Moves point iP of the surface by trial move StepNumber (DirA x D1, DirB x D2); the end
        ''' points stay on the ground and the point at the wall base (the lower end) stays where it
        ''' is. Precrit is True when the move gives no valid surface (the point is put back), and
        ''' StepNumber goes to the next move.
        ''' </summary>
        Public Sub AUTO_MovePoints(ByRef S As ModBorings.SurfaceLine, ByRef DS As DesignSection, ByRef MyN As Integer, ByRef iP As Integer, ByRef D1 As Double, ByRef D2 As Double,
                                   ByRef SS As SlopeSearch, ByRef DirA() As Integer, ByRef DirB() As Integer, ByRef StepNumber As Integer, ByRef Precrit As Boolean,
                                   ByRef Xground() As Double, ByRef Zground() As Double, ByRef InitialDelta As Dpoint, ByRef DirRight As Boolean, ByVal YbaseR As Double,
                                   ByRef DirLeft As Boolean, ByVal YbaseL As Double, ByRef P3 As Project3D_Deep)
            Precrit = True
            If S Is Nothing OrElse S.PT Is Nothing OrElse iP < 0 OrElse iP > S.PT.GetUpperBound(0) Then
                StepNumber = 8
                Exit Sub
            End If
            If StepNumber < 0 Then StepNumber = 0
            If StepNumber > 8 Then StepNumber = 8
            Dim k As Integer = StepNumber
            StepNumber += 1
            Dim n As Integer = S.PT.GetUpperBound(0)
            ' The wall end is fixed.
            Dim iFixed As Integer = If(S.PT(n).Y <= S.PT(0).Y, n, 0)
            If iP = iFixed Then Exit Sub
            Dim P As Dpoint = InitialDelta
            P.X += DirA(k) * D1
            P.Y += DirB(k) * D2
            Dim Keep As Dpoint = S.PT(iP)
            If TryPlacePoint(S, iP, P, Xground, Zground, Math.Min(YbaseR, YbaseL)) Then
                Precrit = False
            Else
                S.PT(iP) = Keep
            End If
        End Sub

        ''' <summary>Puts P at point iP of S when the surface stays valid: X increasing, inner points below the ground, end points on it, nothing below Ymin - (the depth of the surface).</summary>
        Private Function TryPlacePoint(ByRef S As ModBorings.SurfaceLine, ByVal iP As Integer, ByVal P As Dpoint, ByRef Xground() As Double, ByRef Zground() As Double, ByVal Ybase As Double) As Boolean
            Dim n As Integer = S.PT.GetUpperBound(0)
            Dim HasGround As Boolean = Xground IsNot Nothing AndAlso Zground IsNot Nothing AndAlso Xground.Length > 1
            If iP > 0 AndAlso P.X <= S.PT(iP - 1).X Then Return False
            If iP < n AndAlso P.X >= S.PT(iP + 1).X Then Return False
            If HasGround Then
                Dim G As Double = SlopeInterpY(Xground, Zground, P.X)
                If iP = 0 OrElse iP = n Then
                    P.Y = G
                ElseIf P.Y >= G Then
                    Return False
                End If
            End If
            Dim Depth As Double = 0
            For i As Integer = 0 To n
                Depth = Math.Max(Depth, Math.Abs(S.PT(i).Y - Ybase))
            Next
            If P.Y < Ybase - Math.Max(Depth, 1) Then Return False
            S.PT(iP) = P
            Return True
        End Function

        ' ---------------------------------------------------------------- slices

        ''' <summary>Unit weight of water of the last slices (force / length^3).</summary>
        Friend mGammaW As Double
        Private mBor As Boring, mBorFrom As Boring, mBorN As Integer, mBorX As Double
        Private mGx() As Double
        Private mGz() As Double

        ''' <summary>
        ''' Cuts the polyline Surf (left to right) into slices under the ground (Xground, Zground, or
        ''' the ground of stage MyN when not given): at every vertex of the surface and the ground,
        ''' and at most DXmax wide (1/40 of the width when 0). Each slice gets its weight (dry unit
        ''' weight above the water, total below), the base strength and pore pressure, and the
        ''' friction and effective vertical stress at the base of its sides. False when the surface
        ''' has no part below the ground.
        ''' </summary>
        Friend Function BuildSlices(ByVal MyN As Integer, ByRef DS As DesignSection, ByRef MyB As Boring, ByRef MySoils() As Soil, ByRef tempUserCode As General_SoilCode,
                                    ByVal ApplyCode As Boolean, ByVal UseCustomLineMode As Boolean, ByRef Surf As ModBorings.SurfaceLine, ByRef Xground() As Double,
                                    ByRef Zground() As Double, ByVal DXmax As Double, ByRef P3 As Project3D_Deep) As Boolean
            Slices = Nothing
            mBor = Nothing
            If Surf Is Nothing OrElse Surf.PT Is Nothing OrElse Surf.PT.Length < 2 Then Return False
            Dim Pts As New List(Of Dpoint)(Surf.PT)
            Pts.Sort(Function(p1, p2) p1.X.CompareTo(p2.X))
            SurfacePoints = Pts
            If Xground IsNot Nothing AndAlso Zground IsNot Nothing AndAlso Xground.Length > 1 Then
                mGx = Xground : mGz = Zground
            Else
                Dim gx() As Double = Nothing, gz() As Double = Nothing
                Ground.SetGroundSurfaceArray(MyN, DS, gx, gz, True)
                mGx = gx : mGz = gz
            End If
            mGammaW = 0
            Try
                mGammaW = DS.Staging(0).Water.g * DS.ProjectInfo.ConvG
            Catch ex As Exception
            End Try
            If mGammaW <= 0 Then
                Try
                    mGammaW = 62.4 * DS.ProjectInfo.ConvG
                    If DS.ProjectInfo.UnitSystem > 1 Then mGammaW = 9.81 * DS.ProjectInfo.ConvG
                Catch ex As Exception
                    mGammaW = 9.81
                End Try
            End If

            Dim X0 As Double = Pts(0).X, X1 As Double = Pts(Pts.Count - 1).X
            If X1 <= X0 Then Return False
            Dim Cuts As New SortedSet(Of Double)
            For Each P As Dpoint In Pts
                Cuts.Add(P.X)
            Next
            If mGx IsNot Nothing Then
                For Each x As Double In mGx
                    If x > X0 AndAlso x < X1 Then Cuts.Add(x)
                Next
            End If
            Dim dmax As Double = If(DXmax > 0, DXmax, (X1 - X0) / 40)
            dmax = Math.Max(dmax, (X1 - X0) / 400)
            Dim Xs As New List(Of Double)
            Dim Prev As Double = Double.NaN
            For Each x As Double In Cuts
                If Not Double.IsNaN(Prev) Then
                    Dim m As Integer = Math.Max(1, CInt(Math.Ceiling((x - Prev) / dmax - 0.000001)))
                    For k As Integer = 1 To m - 1
                        Xs.Add(Prev + (x - Prev) * k / m)
                    Next
                End If
                Xs.Add(x)
                Prev = x
            Next

            ' Column stresses at the slice sides (each side shared by two slices).
            Dim nX As Integer = Xs.Count - 1
            Dim Zb(nX) As Double, Zt(nX) As Double, Col(nX) As Double
            For i As Integer = 0 To nX
                Zb(i) = SlopeInterpY(Pts, Xs(i))
                Zt(i) = Math.Max(GroundAt(Xs(i), Zb(i)), Zb(i))
                Col(i) = ColumnStress(MyN, Xs(i), Zb(i), Zt(i), DS, MyB, MySoils, tempUserCode, UseCustomLineMode, P3)
            Next
            Dim L As New List(Of SlopeSlice)
            For i As Integer = 0 To nX - 1
                Dim xa As Double = Xs(i), xb As Double = Xs(i + 1)
                If xb - xa < 0.0000001 Then Continue For
                Dim Sl As New SlopeSlice(L.Count)
                Sl.Xs1 = xa : Sl.Xs2 = xb
                Sl.Zs1 = Zb(i) : Sl.Zs2 = Zb(i + 1)
                Sl.ZT1 = Zt(i) : Sl.ZT2 = Zt(i + 1)
                ' Base and top are straight within a slice, so the weight is the mean of the side columns.
                Sl.W = 0.5 * (Col(i) + Col(i + 1)) * (xb - xa)
                Dim xm As Double = 0.5 * (xa + xb)
                Dim zb0 As Double = 0.5 * (Sl.Zs1 + Sl.Zs2)
                Dim So As Soil = SoilAt(MyN, xm, zb0 + 0.001, DS, MyB, MySoils, tempUserCode, ApplyCode, UseCustomLineMode, P3)
                If So IsNot Nothing Then Strength(So, DS, Sl.FRb, Sl.Cb)
                Sl.FR1 = Sl.FRb : Sl.FR2 = Sl.FRb
                Sl.Ub = PorePressure(MyN, DS, xm, zb0)
                Sl.sveL = Col(i) - PorePressure(MyN, DS, xa, Sl.Zs1)
                Sl.sveR = Col(i + 1) - PorePressure(MyN, DS, xb, Sl.Zs2)
                L.Add(Sl)
            Next
            ' Slices wholly above the ground carry nothing; keep the surface from the first to the last slice with soil above it.
            Dim iA As Integer = 0, iB As Integer = L.Count - 1
            While iA <= iB AndAlso L(iA).ZT1 - L(iA).Zs1 <= 0.000001 AndAlso L(iA).ZT2 - L(iA).Zs2 <= 0.000001
                iA += 1
            End While
            While iB >= iA AndAlso L(iB).ZT1 - L(iB).Zs1 <= 0.000001 AndAlso L(iB).ZT2 - L(iB).Zs2 <= 0.000001
                iB -= 1
            End While
            If iB < iA Then Return False
            Dim A(iB - iA) As SlopeSlice
            For i As Integer = iA To iB
                A(i - iA) = L(i)
                A(i - iA).Index = i - iA
            Next
            Slices = A
            Return True
        End Function

        ''' <summary>Total vertical stress at elevation zb of the column at x up to ztop: dry unit weight above the water, total below.</summary>
        Friend Function ColumnStress(ByVal MyN As Integer, ByVal x As Double, ByVal zb As Double, ByVal ztop As Double, ByRef DS As DesignSection, ByRef MyB As Boring,
                                     ByRef MySoils() As Soil, ByRef tempUserCode As General_SoilCode, ByVal UseCustomLineMode As Boolean, ByRef P3 As Project3D_Deep) As Double
            If ztop <= zb Then Return 0
            Dim Zw As Double = WaterLevel(MyN, DS, x)
            Dim Lev As New List(Of Double) From {zb, ztop}
            If Zw > zb AndAlso Zw < ztop Then Lev.Add(Zw)
            Lev.Sort()
            Dim S As Double = 0
            For j As Integer = 0 To Lev.Count - 2
                Dim a As Double = Lev(j), b As Double = Lev(j + 1)
                Const nz As Integer = 4
                Dim dz As Double = (b - a) / nz
                For k As Integer = 0 To nz - 1
                    Dim z As Double = a + (k + 0.5) * dz
                    Dim So As Soil = SoilAt(MyN, x, z, DS, MyB, MySoils, tempUserCode, False, UseCustomLineMode, P3)
                    If So Is Nothing Then Continue For
                    S += UnitWeight(So, DS, z < Zw) * dz
                Next
            Next
            Return S
        End Function

        Private Function SoilAt(ByVal MyN As Integer, ByVal x As Double, ByVal z As Double, ByRef DS As DesignSection, ByRef MyB As Boring, ByRef MySoils() As Soil,
                                ByRef tempUserCode As General_SoilCode, ByVal ApplyCode As Boolean, ByVal UseCustomLineMode As Boolean, ByRef P3 As Project3D_Deep) As Soil
            Try
                ' The slices only read the soil: without code factors the soil itself, not a copy (a search asks
                ' for it many thousand times).
                If Not ApplyCode AndAlso MySoils IsNot Nothing AndAlso MySoils.Length > 0 Then
                    ' The boring (at x where layer lines or soil zones make it vary) is kept for the next points (cleared with
                    ' each new set of slices).
                    Dim AtX As Boolean = UseCustomLineMode OrElse (DS IsNot Nothing AndAlso DS.SoilZones IsNot Nothing AndAlso DS.SoilZones.Count > 0)
                    If mBor Is Nothing OrElse mBorN <> MyN OrElse (AtX AndAlso mBorX <> x) OrElse mBorFrom IsNot MyB Then
                        mBor = ModMain.BoringAtX(MyN, x, MyB, DS, UseCustomLineMode, MySoils, P3)
                        mBorN = MyN : mBorX = x : mBorFrom = MyB
                    End If
                    Dim i As Integer = If(mBor.MyLayers.Count < 2, 1, mBor.MyLayers(Math.Max(1, mBor.LayerIndexAtEL(z))).LayerIndx)
                    Return MySoils(Math.Max(0, Math.Min(i, MySoils.GetUpperBound(0))))
                End If
                Return ModMain.SoilAt_XYZ(MyN, x, z, DS, MyB, MySoils, tempUserCode, ApplyCode, UseCustomLineMode, False, False, Nothing, P3)
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>Unit weight of a soil in force / length^3: total (Gt) below the water, dry (Gd) above.</summary>
        Private Shared Function UnitWeight(ByRef So As Soil, ByRef DS As DesignSection, ByVal BelowWater As Boolean) As Double
            Dim g As Double = If(BelowWater, So.Gt, So.Gd)
            If g <= 0 Then g = So.Gt
            Dim cg As Double = 1
            Try
                cg = DS.ProjectInfo.ConvG
            Catch ex As Exception
            End Try
            Return g * cg
        End Function

        ''' <summary>Friction angle (radians) and cohesion (stress) of a soil; undrained soil has phi 0 and c = Su.</summary>
        Private Shared Sub Strength(ByRef So As Soil, ByRef DS As DesignSection, ByRef Phi As Double, ByRef C As Double)
            Dim cc As Double = 1
            Try
                cc = DS.ProjectInfo.ConvC
            Catch ex As Exception
            End Try
            If So.IsUndrained Then
                Phi = 0
                C = So.Su * cc
            Else
                Phi = So.FR * Math.PI / 180
                C = So.C * cc
            End If
        End Sub

        Private Function WaterLevel(ByVal MyN As Integer, ByRef DS As DesignSection, ByVal x As Double) As Double
            Try
                Return MODwater.Water_EL(MyN, x, DS)
            Catch ex As Exception
                Return Double.MinValue
            End Try
        End Function

        Private Function PorePressure(ByVal MyN As Integer, ByRef DS As DesignSection, ByVal x As Double, ByVal z As Double) As Double
            Dim Zw As Double = WaterLevel(MyN, DS, x)
            If Zw <= z Then Return 0
            Return (Zw - z) * mGammaW
        End Function

        ''' <summary>Hydrostatic water force on the vertical at x from zb up to zt; Zw receives the elevation where it acts.</summary>
        Private Function WaterForceOnVertical(ByVal MyN As Integer, ByRef DS As DesignSection, ByVal x As Double, ByVal zb As Double, ByVal zt As Double, ByRef Zw As Double) As Double
            Dim Lw As Double = WaterLevel(MyN, DS, x)
            Dim top As Double = Math.Min(Lw, zt)
            Zw = zb
            If top <= zb Then Return 0
            Dim H As Double = top - zb
            Zw = zb + H / 3
            Return 0.5 * mGammaW * H * H + mGammaW * Math.Max(Lw - zt, 0) * H
        End Function

        Private Function GroundAt(ByVal x As Double, ByVal Fallback As Double) As Double
            If mGx Is Nothing OrElse mGz Is Nothing OrElse mGx.Length = 0 Then Return Fallback
            Return SlopeInterpY(mGx, mGz, x)
        End Function

        ''' <summary>The circle of radius R about SLP as a polyline of 41 points between its crossings with the ground.</summary>
        Private Function CircleSurface(ByVal MyN As Integer, ByRef DS As DesignSection, ByRef SLP As SlopePoint, ByVal R As Double, ByRef Xground() As Double, ByRef Zground() As Double) As ModBorings.SurfaceLine
            Dim S As New ModBorings.SurfaceLine
            If R <= 0 Then Return S
            Dim gx() As Double = Xground, gz() As Double = Zground
            If gx Is Nothing OrElse gx.Length < 2 Then Ground.SetGroundSurfaceArray(MyN, DS, gx, gz, True)
            Dim xa As Double = SLP.X - R, xb As Double = SLP.X + R
            ' Crossings of the lower half circle with the ground.
            Const n As Integer = 400
            Dim First As Double = Double.NaN, Last As Double = Double.NaN
            For k As Integer = 0 To n
                Dim x As Double = xa + (xb - xa) * k / n
                Dim y As Double = SLP.Y - Math.Sqrt(Math.Max(R * R - (x - SLP.X) ^ 2, 0))
                If y < SlopeInterpY(gx, gz, x) Then
                    If Double.IsNaN(First) Then First = x
                    Last = x
                End If
            Next
            If Double.IsNaN(First) OrElse Last <= First Then Return S
            Dim P(40) As Dpoint
            For k As Integer = 0 To 40
                Dim x As Double = First + (Last - First) * k / 40
                P(k).X = x
                P(k).Y = SLP.Y - Math.Sqrt(Math.Max(R * R - (x - SLP.X) ^ 2, 0))
            Next
            S.PT = P
            Return S
        End Function
    End Class

    ''' <summary>Y of the polyline (X sorted) at x; the end values outside.</summary>
    Friend Function SlopeInterpY(ByRef X() As Double, ByRef Y() As Double, ByVal x0 As Double) As Double
        If X Is Nothing OrElse Y Is Nothing OrElse X.Length = 0 Then Return 0
        Dim n As Integer = Math.Min(X.GetUpperBound(0), Y.GetUpperBound(0))
        If x0 <= X(0) Then Return Y(0)
        If x0 >= X(n) Then Return Y(n)
        For i As Integer = 0 To n - 1
            If x0 >= X(i) AndAlso x0 <= X(i + 1) Then
                If X(i + 1) = X(i) Then Return Math.Max(Y(i), Y(i + 1))
                Return Y(i) + (Y(i + 1) - Y(i)) * (x0 - X(i)) / (X(i + 1) - X(i))
            End If
        Next
        Return Y(n)
    End Function

    Friend Function SlopeInterpY(ByRef P As List(Of Dpoint), ByVal x0 As Double) As Double
        Dim X(P.Count - 1) As Double, Y(P.Count - 1) As Double
        For i As Integer = 0 To P.Count - 1
            X(i) = P(i).X : Y(i) = P(i).Y
        Next
        Return SlopeInterpY(X, Y, x0)
    End Function

    ''' <summary>The value of a per-stage array at stage MyN (the last value past its end).</summary>
    Friend Function SlopeStageValue(ByRef A() As Double, ByVal MyN As Integer) As Double
        If A Is Nothing OrElse A.Length = 0 Then Return 0
        Return A(Math.Max(0, Math.Min(MyN, A.GetUpperBound(0))))
    End Function

    Friend Function SlopeStageFlag(ByRef A() As Boolean, ByVal MyN As Integer) As Boolean
        If A Is Nothing OrElse A.Length = 0 Then Return False
        Return A(Math.Max(0, Math.Min(MyN, A.GetUpperBound(0))))
    End Function

    ''' <summary>X extent a..b of surcharge S and its vertical intensities qa, qb at a and b in stage MyN (a field surcharge extends without end).</summary>
    Friend Function SurchargeExtent(ByRef S As Surcharge, ByVal MyN As Integer, ByRef a As Double, ByRef b As Double, ByRef qa As Double, ByRef qb As Double) As Boolean
        If S.X Is Nothing OrElse S.X.Length < 2 OrElse S.qZ Is Nothing Then Return False
        Dim n As Integer = Math.Min(MyN, S.qZ.GetUpperBound(1))
        a = Math.Min(S.X(0), S.X(1)) : b = Math.Max(S.X(0), S.X(1))
        qa = S.qZ(0, n) : qb = S.qZ(1, n)
        If S.X(0) > S.X(1) Then qa = S.qZ(1, n) : qb = S.qZ(0, n)
        If S.IsFieldSurcharge Then a = -1.0E+30 : b = 1.0E+30 : qb = qa
        If qa = 0 AndAlso qb = 0 Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Vertical load of strip surcharge S (stage MyN) spread down to the segment (X1, Y1)-(X2, Y2)
    ''' below the ground (YS1, YS2 above its ends), at 1H:2V from the strip edges; Q1 and Q2 receive
    ''' the intensities at the segment ends, and the total (times the load factor Gammaf) is returned.
    ''' </summary>
    Public Function Qy_StripLoad(ByVal MyN As Integer, ByRef S As Surcharge, ByVal X1 As Double, ByVal Y1 As Double, ByVal X2 As Double, ByVal Y2 As Double, ByVal YS1 As Double, ByVal YS2 As Double,
                                 ByRef ST As Stage, ByRef MyW As WallInstance, ByRef Q1 As Double, ByRef Q2 As Double, ByVal Gammaf As Double, ByRef P3 As Project3D_Deep) As Double
        Q1 = 0 : Q2 = 0
        If S Is Nothing OrElse S.IsOnWall OrElse Not SlopeStageFlag(S.IsActive, MyN) Then Return 0
        Dim a As Double, b As Double, qa As Double, qb As Double
        If Not SurchargeExtent(S, MyN, a, b, qa, qb) Then Return 0
        Q1 = SpreadIntensity(a, b, qa, qb, X1, Math.Max(YS1 - Y1, 0)) * Gammaf
        Q2 = SpreadIntensity(a, b, qa, qb, X2, Math.Max(YS2 - Y2, 0)) * Gammaf
        Return 0.5 * (Q1 + Q2) * Math.Abs(X2 - X1)
    End Function

    ''' <summary>Vertical stress at depth h below a strip load (a..b, qa..qb) at x, the load spread at 1H:1V on each side.</summary>
    Private Function SpreadIntensity(ByVal a As Double, ByVal b As Double, ByVal qa As Double, ByVal qb As Double, ByVal x As Double, ByVal h As Double) As Double
        If x < a - h OrElse x > b + h Then Return 0
        If b - a > 1.0E+20 Then Return qa
        Dim B0 As Double = b - a
        Dim qm As Double = 0.5 * (qa + qb)
        If B0 + 2 * h <= 0 Then Return 0
        Return qm * B0 / (B0 + 2 * h)
    End Function

    ''' <summary>Largest value of an array (0 when empty).</summary>
    Friend Function SlopeArrayMax(ByRef A() As Double) As Double
        If A Is Nothing OrElse A.Length = 0 Then Return 0
        Return A.Max()
    End Function

    ''' <summary>Clears the intermediate slope surfaces of every stage (kept only while searching).</summary>
    Public Sub EraseIntermediateSlopeSurfaces(ByRef DS As DesignSection)
        If DS Is Nothing OrElse DS.Staging Is Nothing Then Exit Sub
        For Each H In DS.Staging
            If H Is Nothing OrElse H.S Is Nothing Then Continue For
            For Each ST As Stage In H.S
                If ST IsNot Nothing Then ST.SlopeSurfaceIntermediate = Nothing
            Next
        Next
    End Sub

    ''' <summary>
    ''' Vertical load of footing F (stage MyN) that falls on the slice between X1 and X2 (base Z1-Z2),
    ''' within the out-of-plane limits y3Dmin..y3Dmax when they differ.
    ''' </summary>
    Public Function P_FootingWithinSlice(ByRef F As MOD_Footings.Footing, ByRef MyN As Integer, ByVal y3Dmin As Double, ByVal y3Dmax As Double, ByVal X1 As Double, ByVal X2 As Double,
                                         ByRef DS As DesignSection, ByVal Z1 As Double, ByVal Z2 As Double, ByRef P3 As Project3D_Deep) As Double
        If F Is Nothing OrElse Not SlopeStageFlag(F.IsActive, MyN) Then Return 0
        Dim P As Double = SlopeStageValue(F.P, MyN)
        If P = 0 OrElse F.Bx <= 0 OrElse F.By <= 0 Then Return 0
        ' The footing in the section's coordinates: its centre projected on the section axis.
        Dim Xc As Double = F.X
        Try
            Xc = DS.GetProjectedXCoordinateToDSlocalXaxis(F.X, F.Y)
        Catch ex As Exception
            Xc = F.X
        End Try
        Dim th As Double = F.THETA * Math.PI / 180
        Dim Wx As Double = Math.Abs(F.Bx * Math.Cos(th)) + Math.Abs(F.By * Math.Sin(th))
        Dim Wy As Double = Math.Abs(F.Bx * Math.Sin(th)) + Math.Abs(F.By * Math.Cos(th))
        Dim lo As Double = Math.Max(Math.Min(X1, X2), Xc - Wx / 2), hi As Double = Math.Min(Math.Max(X1, X2), Xc + Wx / 2)
        If hi <= lo Then Return 0
        Dim Fx As Double = (hi - lo) / Wx
        ' Per unit length of the section: over the out-of-plane limits when given, else over the footing width.
        If y3Dmax > y3Dmin Then
            Dim ylo As Double = Math.Max(y3Dmin, F.Y - Wy / 2), yhi As Double = Math.Min(y3Dmax, F.Y + Wy / 2)
            If yhi <= ylo Then Return 0
            Return P * Fx * (yhi - ylo) / Wy / (y3Dmax - y3Dmin)
        End If
        Return P * Fx / Wy
    End Function

End Module
