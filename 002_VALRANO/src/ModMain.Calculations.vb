' Calculation helpers of ModMain that the calculator modules call unqualified: hydraulic and basal
' stability indexes, seismic pressures, 3D arching ratios and the stresses that building footings,
' point loads and line loads give in the ground and on the wall (elastic Boussinesq/Cerruti
' solutions). Forces are in the project units (F per unit length, stresses F/L^2); unit weights
' of soils (Gt) and of water (g) are turned into F/L^3 with ProjectInformation.ConvG.
Partial Module ModMain

    ' ---------------------------------------------------------------- small shared pieces

    ''' <summary>Elevation of the ground at the wall on the given side of stage ST (1 = left, else right). The driving side DR_Side is -1 (or 0) for the left, 1 for the right.</summary>
    Private Function GroundAtWall(ByVal ST As Object, ByVal Side As Integer) As Double
        If Side = 1 Then Return ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y
        Return ST.SurfaceR(0).Y
    End Function

    ''' <summary>Soil of the section at (X, Y) for stage MyN (unfactored).</summary>
    Private Function SoilNear(ByVal MyN As Integer, ByVal X As Double, ByVal Y As Double, ByVal MyB As Object, ByVal DS As Object, ByVal MySoils() As Soil, ByVal P3 As Object) As Soil
        If MySoils Is Nothing OrElse MySoils.Length = 0 Then Return New Soil
        Dim Custom As Boolean = False
        Try
            Custom = CBool(DS.UseCustomLineMode)
        Catch ex As Exception
        End Try
        Dim i As Integer = SoilIndexAtPoint(MyN, X, Y, TryCast(MyB, Boring), TryCast(DS, DesignSection), Custom, MySoils, TryCast(P3, Project3D_Deep))
        Return MySoils(Math.Max(0, Math.Min(i, MySoils.GetUpperBound(0))))
    End Function

    Private Function ProjectInfoOf(ByVal DS As Object, ByVal P3 As Object) As ProjectInformation
        Try
            If DS IsNot Nothing Then Return CType(DS.ProjectInfo, ProjectInformation)
        Catch ex As Exception
        End Try
        Try
            If P3 IsNot Nothing Then Return CType(P3.GeneralInfo, ProjectInformation)
        Catch ex As Exception
        End Try
        Dim I As ProjectInformation
        ResetProjectInfo(I, eUNIT_SYSTEM.US)
        Return I
    End Function

    ''' <summary>Value of a per-stage field (an array is read at MyN, a number is used as it is).</summary>
    Private Function StageValue(ByVal V As Object, ByVal MyN As Integer) As Double
        Dim A As Array = TryCast(V, Array)
        If A Is Nothing Then Return CDbl(V)
        If A.Length = 0 Then Return 0.0#
        Return CDbl(A.GetValue(Math.Max(0, Math.Min(MyN, A.Length - 1))))
    End Function

    Private Function IsActiveAt(ByVal Item As Object, ByVal MyN As Integer) As Boolean
        Try
            Dim A As Array = TryCast(Item.IsActive, Array)
            If A Is Nothing Then Return CBool(Item.IsActive)
            If MyN < 0 OrElse MyN >= A.Length Then Return False
            Return CBool(A.GetValue(MyN))
        Catch ex As Exception
            Return True
        End Try
    End Function

    ''' <summary>
    ''' Vertical stress under a uniform load q on the rectangle [x1,x2] x [y1,y2] (coordinates
    ''' relative to the point, plan), at depth d below the loaded area (Boussinesq, corner
    ''' solution by superposition).
    ''' </summary>
    Friend Function RectangleSz(ByVal q As Double, ByVal x1 As Double, ByVal x2 As Double, ByVal y1 As Double, ByVal y2 As Double, ByVal d As Double) As Double
        If d <= 0 Then
            If x1 <= 0 AndAlso x2 >= 0 AndAlso y1 <= 0 AndAlso y2 >= 0 Then Return q
            Return 0.0#
        End If
        Dim Corner = Function(a As Double, b As Double) As Double
                         ' corner influence of an a x b rectangle (signed sides)
                         Dim sa As Double = Math.Sign(a), sb As Double = Math.Sign(b)
                         a = Math.Abs(a) : b = Math.Abs(b)
                         If a = 0 OrElse b = 0 Then Return 0.0#
                         Dim R As Double = Math.Sqrt(a * a + b * b + d * d)
                         Dim I As Double = (Math.Atan(a * b / (d * R)) + a * b * d / R * (1 / (a * a + d * d) + 1 / (b * b + d * d))) / (2 * Math.PI)
                         Return sa * sb * I
                     End Function
        Return q * (Corner(x2, y2) - Corner(x1, y2) - Corner(x2, y1) + Corner(x1, y1))
    End Function

    ''' <summary>
    ''' Horizontal stress in plan direction (cos, sin) at a point at horizontal offset (dx, dy) and
    ''' depth z below a vertical point load Q on the surface (Boussinesq, Poisson's ratio nu).
    ''' </summary>
    Friend Function PointLoadSh(ByVal Q As Double, ByVal dx As Double, ByVal dy As Double, ByVal z As Double, ByVal nu As Double, ByVal cosT As Double, ByVal sinT As Double) As Double
        If z <= 0 Then Return 0.0#
        Dim r2 As Double = dx * dx + dy * dy
        Dim R As Double = Math.Sqrt(r2 + z * z)
        Dim rh As Double = Math.Sqrt(r2)
        Dim SigR As Double = Q / (2 * Math.PI) * (3 * r2 * z / R ^ 5 - (1 - 2 * nu) / (R * (R + z)))
        Dim SigT As Double = Q / (2 * Math.PI) * (1 - 2 * nu) * (1 / (R * (R + z)) - z / R ^ 3)
        If rh = 0 Then Return 0.5 * (SigR + SigT)
        Dim c As Double = (dx * cosT + dy * sinT) / rh
        Return SigR * c * c + SigT * (1 - c * c)
    End Function

    ''' <summary>
    ''' Horizontal stress (direction cosT, sinT) at point (X, Y, Z) from a rectangular footing with
    ''' centre (Xf, Yf), base elevation Zf, sides Bx, By, plan rotation Theta (deg) and pressure q,
    ''' by summing the footing as n x n point loads.
    ''' </summary>
    Friend Function FootingSh(ByVal q As Double, ByVal Xf As Double, ByVal Yf As Double, ByVal Zf As Double, ByVal Bx As Double, ByVal By As Double, ByVal ThetaDeg As Double,
                              ByVal X As Double, ByVal Y As Double, ByVal Z As Double, ByVal nu As Double, ByVal cosT As Double, ByVal sinT As Double) As Double
        Const n As Integer = 6
        Dim d As Double = Zf - Z
        If d <= 0 OrElse q = 0 OrElse Bx <= 0 OrElse By <= 0 Then Return 0.0#
        Dim c As Double = Math.Cos(ThetaDeg * Math.PI / 180), s As Double = Math.Sin(ThetaDeg * Math.PI / 180)
        Dim dQ As Double = q * Bx * By / (n * n)
        Dim Sh As Double = 0
        For i As Integer = 0 To n - 1
            For j As Integer = 0 To n - 1
                Dim u As Double = -Bx / 2 + (i + 0.5) * Bx / n, v As Double = -By / 2 + (j + 0.5) * By / n
                Dim xp As Double = Xf + u * c - v * s, yp As Double = Yf + u * s + v * c
                Sh += PointLoadSh(dQ, X - xp, Y - yp, d, nu, cosT, sinT)
            Next
        Next
        Return Sh
    End Function

    ''' <summary>Footings of a building (its Foot list, or a single footing).</summary>
    Private Function FootingsOf(ByVal B As Object) As IEnumerable
        If B Is Nothing Then Return New Object() {}
        Dim F As Object = Nothing
        Try
            F = B.Foot
        Catch ex As Exception
            Return New Object() {B}
        End Try
        If F Is Nothing Then Return New Object() {}
        Dim E As IEnumerable = TryCast(F, IEnumerable)
        If E IsNot Nothing Then Return E
        Return New Object() {F}
    End Function

    ''' <summary>Adds a lateral pressure profile p(EL) at every wall node of stage MyN to the surcharge pressures of MyW (QpresI/QpresJ).</summary>
    Private Sub AddSurchargePressure(ByVal MyW As Object, ByVal MyN As Integer, ByVal P As Func(Of Double, Double))
        Dim EL() As Double = MyW.EL
        If EL Is Nothing Then Exit Sub
        For j As Integer = 0 To EL.GetUpperBound(0) - 1
            MyW.QpresI(j, MyN) += P(EL(j))
            MyW.QpresJ(j, MyN) += P(EL(j + 1))
        Next
    End Sub

    ''' <summary>Lateral pressure on the wall (x = Xw) at elevation EL from a footing (rigid wall: twice the free-field stress).</summary>
    Private Function FootingPressureOnWall(ByVal Ft As Object, ByVal MyN As Integer, ByVal Xw As Double, ByVal Yw As Double, ByVal EL As Double, ByVal LF As Double) As Double
        If Not IsActiveAt(Ft, MyN) Then Return 0.0#
        Dim q As Double = StageValue(Ft.P, MyN) / (CDbl(Ft.Bx) * CDbl(Ft.By)) * LF
        Dim s As Double = Math.Sign(CDbl(Ft.X) - Xw)
        If s = 0 Then s = 1
        Return 2 * FootingSh(q, CDbl(Ft.X), CDbl(Ft.Y), StageValue(Ft.Z, MyN), CDbl(Ft.Bx), CDbl(Ft.By), CDbl(Ft.Theta), Xw, Yw, EL, 0.5, s, 0)
    End Function

    ' ---------------------------------------------------------------- loads on the wall

    ''' <summary>Lateral pressures on the wall of stage MyN from the footings of a building, times the load factor LF.</summary>
    Public Sub Calculate_BuildingSurchargeOnWall(ByRef MyN As Object, ByRef Building As Object, ByRef Foot As Object, ByRef MyW As Object, ByRef MyB As Object, ByRef MyST As Object,
                                                 ByRef DS As Object, ByRef LF As Object, ByRef MyWinst As Object, ByRef MyScratch As Object, ByRef P3 As Object)
        Dim N As Integer = CInt(MyN), F As Double = CDbl(LF)
        Dim Xw As Double = MyW.x, Yw As Double = MyW.y
        Dim L As IEnumerable = If(Foot IsNot Nothing, If(TryCast(Foot, IEnumerable), New Object() {Foot}), FootingsOf(Building))
        For Each Ft As Object In L
            Dim FtL As Object = Ft
            AddSurchargePressure(MyW, N, Function(EL) FootingPressureOnWall(FtL, N, Xw, Yw, EL, F))
        Next
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG(vbTab & "Building footing pressures added to the wall, load factor " & F)
    End Sub

    ''' <summary>Lateral pressures on the wall of stage MyN from one footing that rests on the ground (no piles).</summary>
    Public Sub Calculate_FootingStressesOnWallNoPiles(ByRef Footing As Object, ByRef MyW As Object, ByRef ST As Object, ByRef MyN As Object, ByRef DS As Object, ByRef TempUserCode As Object,
                                                      ByRef SoilCase1 As Object, ByRef EchoString As Object, ByRef DR_Side As Object, ByRef UseStandardFactorB As Object, ByRef StandardFactor As Object,
                                                      ByRef iFooting As Object, ByRef Windex As Object, ByRef MySoils As Object, ByRef MyWi As Object, ByRef A15 As Object, ByRef MyScratch As Object, ByRef P3 As Object)
        Dim N As Integer = CInt(MyN)
        Dim Echo As String = ""
        Dim LF As Double = SurchargeLoadFactor(CDbl(Footing.X), ST, TempUserCode, CInt(DR_Side), CBool(UseStandardFactorB), CDbl(StandardFactor), Echo, vbTab, "Footing " & CStr(iFooting))
        EchoString = CStr(EchoString) & Echo
        Dim Xw As Double = MyW.x, Yw As Double = MyW.y
        Dim Ft As Object = Footing
        AddSurchargePressure(MyW, N, Function(EL) FootingPressureOnWall(Ft, N, Xw, Yw, EL, LF))
    End Sub

    ''' <summary>
    ''' Lateral pressures on the wall from a horizontal point load (LoadX, LoadY) at (X, Y, Z) in the
    ''' ground (Cerruti, nu = 0.5, twice the free-field stress for a rigid wall), over a wall width DX.
    ''' </summary>
    Public Sub Calculate_HorPointLoad_Sx_Wall(ByRef LoadX As Object, ByRef LoadY As Object, ByRef zLev As Object, ByRef X As Object, ByRef Y As Object, ByRef Z As Object, ByRef MyN As Object,
                                              ByRef ST As Object, ByRef MyW As Object, ByRef A9 As Object, ByRef DS As Object, ByRef DX As Object)
        Dim N As Integer = CInt(MyN), Q As Double = CDbl(LoadX), W As Double = Math.Max(CDbl(DX), 0.000001)
        If Q = 0 Then Exit Sub
        Dim Xw As Double = MyW.x, Yw As Double = MyW.y
        Dim x0 As Double = Xw - CDbl(X), y0 As Double = Yw - CDbl(Y), z0 As Double = CDbl(Z)
        AddSurchargePressure(MyW, N, Function(EL)
                                         Dim dz As Double = z0 - EL
                                         Dim R As Double = Math.Sqrt(x0 * x0 + y0 * y0 + dz * dz)
                                         If R < 0.000001 Then Return 0.0#
                                         ' Cerruti (incompressible): sigma_xx = 3 Q x^3 / (2 pi R^5), a push toward the wall
                                         Return 2 * Math.Abs(3 * Q * x0 ^ 3 / (2 * Math.PI * R ^ 5)) / W
                                     End Function)
    End Sub

    ''' <summary>
    ''' Vertical stress at (x, y, z) of stage MyN from the footings of the buildings (Boussinesq
    ''' rectangles; footing load P spread over Bx By at its base elevation Z).
    ''' </summary>
    Public Function Calculate_SZ_BuildingFootings_AtPoint(ByRef MyN As Object, ByRef BLD As Object, ByRef x As Object, ByRef y As Object, ByRef z As Object, ByRef v As Object, ByRef ST As Object,
                                                          ByRef MyWall As Object, ByRef DS As Object, ByRef tempUserCode As Object, ByRef P3 As Object) As Double
        Dim N As Integer = CInt(MyN), Sz As Double = 0
        If BLD Is Nothing Then Return 0
        For Each B As Object In CType(BLD, IEnumerable)
            If Not IsActiveAt(B, N) Then Continue For
            For Each Ft As Object In FootingsOf(B)
                If Not IsActiveAt(Ft, N) Then Continue For
                Dim q As Double = StageValue(Ft.P, N) / (CDbl(Ft.Bx) * CDbl(Ft.By))
                Dim c As Double = Math.Cos(CDbl(Ft.Theta) * Math.PI / 180), s As Double = Math.Sin(CDbl(Ft.Theta) * Math.PI / 180)
                ' the point in the footing's own axes
                Dim dx As Double = CDbl(x) - CDbl(Ft.X), dy As Double = CDbl(y) - CDbl(Ft.Y)
                Dim u As Double = dx * c + dy * s, w As Double = -dx * s + dy * c
                Dim bx As Double = CDbl(Ft.Bx) / 2, by As Double = CDbl(Ft.By) / 2
                Sz += RectangleSz(q, -bx - u, bx - u, -by - w, by - w, StageValue(Ft.Z, N) - CDbl(z))
            Next
        Next
        Return Sz
    End Function

    ''' <summary>
    ''' Horizontal stress in plan direction THETArad at (X, Y, Z) of stage MyN from the building
    ''' footings, the footings of the project and the line loads of the section (Boussinesq), with
    ''' Poisson's ratio nu; the load factor of each load follows SurchargeLoadFactor.
    ''' </summary>
    Public Function Calculate_SX3D_AtPoint(ByRef MyN As Object, ByRef Buildings As Object, ByRef Footings As Object, ByRef LineLoads As Object, ByRef Surcharges As Object, ByRef X As Object, ByRef Y As Object,
                                           ByRef Z As Object, ByRef nu As Object, ByRef ST As Object, ByRef MyW As Object, ByRef DS As Object, ByRef DirB As Object, ByRef THETArad As Object,
                                           ByRef tempUserCode As Object, ByRef DR_Side As Object, ByRef SoilCase1 As Object, ByRef UseStandardFactorB As Object, ByRef StandardFactor As Object,
                                           ByRef A19 As Object, ByRef Problem As Object, ByRef P3 As Object) As Double
        Dim N As Integer = CInt(MyN)
        Dim cosTh As Double = Math.Cos(CDbl(THETArad)), sinTh As Double = Math.Sin(CDbl(THETArad))
        Dim xs As Double = CDbl(X), ys As Double = CDbl(Y), zs As Double = CDbl(Z), v As Double = CDbl(nu)
        Dim Sx As Double = 0, Echo As String = ""
        Dim AllFootings As New List(Of Object)
        If Buildings IsNot Nothing Then
            For Each B As Object In CType(Buildings, IEnumerable)
                If IsActiveAt(B, N) Then AllFootings.AddRange(FootingsOf(B).Cast(Of Object))
            Next
        End If
        If Footings IsNot Nothing Then AllFootings.AddRange(CType(Footings, IEnumerable).Cast(Of Object))
        For Each Ft As Object In AllFootings
            If Not IsActiveAt(Ft, N) Then Continue For
            Dim LF As Double = SurchargeLoadFactor(CDbl(Ft.X), ST, tempUserCode, CInt(DR_Side), CBool(UseStandardFactorB), CDbl(StandardFactor), Echo, "", "Footing")
            Sx += FootingSh(StageValue(Ft.P, N) / (CDbl(Ft.Bx) * CDbl(Ft.By)) * LF, CDbl(Ft.X), CDbl(Ft.Y), StageValue(Ft.Z, N), CDbl(Ft.Bx), CDbl(Ft.By), CDbl(Ft.Theta), xs, ys, zs, v, cosTh, sinTh)
        Next
        If LineLoads IsNot Nothing Then
            For Each L As Object In CType(LineLoads, IEnumerable)
                If Not IsActiveAt(L, N) Then Continue For
                Dim LF As Double = SurchargeLoadFactor(CDbl(L.X), ST, tempUserCode, CInt(DR_Side), CBool(UseStandardFactorB), CDbl(StandardFactor), Echo, "", "Line load")
                Dim P As Double = StageValue(L.Pz, N) * LF
                Dim d As Double = StageValue(L.Z, N) - zs
                Dim dx As Double = xs - CDbl(L.X)
                If d <= 0 Then Continue For
                ' infinite line load (plane strain): sigma_x = 2 P x^2 z / (pi R^4), taken along THETA
                Dim R2 As Double = dx * dx + d * d
                Sx += 2 * P * dx * dx * d / (Math.PI * R2 * R2) * cosTh * cosTh
            Next
        End If
        Return Sx
    End Function

    ' ---------------------------------------------------------------- gravity (RT) walls

    ''' <summary>
    ''' Building footings that rest on top of a gravity wall: their vertical load (P * Bx per unit
    ''' length, times Factor) is added to FZdown and, about the toe (Xc, Yc), to the resisting moment.
    ''' </summary>
    Public Sub Calc_RT_Wall_BuildingFootOnTop(ByRef MyN As Object, ByRef Buildings As Object, ByRef R As Object, ByRef MyW As Object, ByRef ST As Object, ByRef DR_Side As Object,
                                              ByRef Xc As Object, ByRef Yc As Object, ByRef Mres As Object, ByRef Mdr As Object, ByRef FXres As Object, ByRef FXdr As Object,
                                              ByRef FZdown As Object, ByRef FZup As Object, ByRef Factor As Object, ByRef P3 As Object)
        Dim N As Integer = CInt(MyN)
        If Buildings Is Nothing Then Exit Sub
        Dim xs() As Double = R.x
        If xs Is Nothing OrElse xs.Length = 0 Then Exit Sub
        Dim xMin As Double = xs.Min(), xMax As Double = xs.Max()
        For Each B As Object In CType(Buildings, IEnumerable)
            If Not IsActiveAt(B, N) Then Continue For
            For Each Ft As Object In FootingsOf(B)
                If Not IsActiveAt(Ft, N) Then Continue For
                Dim Xf As Double = CDbl(Ft.X)
                If Xf < xMin OrElse Xf > xMax Then Continue For
                Dim V As Double = StageValue(Ft.P, N) * CDbl(Ft.Bx) * CDbl(Factor)
                FZdown = CDbl(FZdown) + V
                Mres = CDbl(Mres) + V * Math.Abs(Xf - CDbl(Xc))
            Next
        Next
    End Sub

    ''' <summary>Lateral pressures on a gravity wall (results Wres at X) from the footings of the buildings.</summary>
    Public Sub Calc_RT_Wall_BuildingsSur(ByRef MyN As Object, ByRef Buildings As Object, ByRef R As Object, ByRef Wres As Object, ByRef X As Object, ByRef Y As Object, ByRef ST As Object,
                                         ByRef GWT As Object, ByRef MyB As Object, ByRef MyU As Object, ByRef MySoils As Object, ByRef DS As Object, ByRef TempUserCode As Object,
                                         ByRef W As Object, ByRef P3 As Object)
        Dim N As Integer = CInt(MyN), Xw As Double = CDbl(X), Yw As Double = CDbl(Y)
        If Buildings Is Nothing Then Exit Sub
        For Each B As Object In CType(Buildings, IEnumerable)
            If Not IsActiveAt(B, N) Then Continue For
            For Each Ft As Object In FootingsOf(B)
                Dim FtL As Object = Ft
                AddSurchargePressure(Wres, N, Function(EL) FootingPressureOnWall(FtL, N, Xw, Yw, EL, 1.0#))
            Next
        Next
    End Sub

    ' ---------------------------------------------------------------- stability indexes

    ''' <summary>
    ''' Hydraulic heave (HYD) and uplift (UPL) safety at the wall tip for a simple flow around the
    ''' wall: the head difference between the water behind (Z) and in the excavation (Zexc) is lost
    ''' evenly along the path down the back of the wall and up to the excavation level.
    ''' FShyd = gamma' * F_HYDgSTAB / (i * gamma_w * F_HYDgDST), FSupl = total stress at the tip *
    ''' F_gSTAB / (pore pressure at the tip * F_gDSTAB). No flow gives 100 for both.
    ''' </summary>
    Public Sub Calculate_FShyd_SimpleFlow(ByRef MyN As Object, ByRef MyST As Object, ByRef MyW As Object, ByRef MyGWT As Object, ByRef CodeCase As Object, ByRef MyI As Object,
                                          ByRef OptRecordXML As Object, ByRef MyXML As Object, ByRef Water As Object)
        Dim Inf As ProjectInformation = CType(MyI, ProjectInformation)
        Dim EL() As Double = MyW.EL
        Dim DrSide As Integer = CInt(MyST.DR_Side)
        Dim Tip As Double = EL(EL.GetUpperBound(0))
        Dim Zw As Double = CDbl(MyST.Water.Z), Zx As Double = CDbl(MyST.Water.Zexc)
        Dim ELexc As Double = GroundAtWall(MyST, If(DrSide <= 0, 0, 1))
        Dim gw As Double = CDbl(Water.g) * Inf.ConvG
        MyST.FShyd = 100.0#
        MyST.FSupl = 100.0#
        If Zw > Zx AndAlso Zw > Tip AndAlso ELexc > Tip AndAlso gw > 0 Then
            Dim Zxe As Double = Math.Min(Zx, ELexc)
            Dim L1 As Double = Zw - Tip, L2 As Double = ELexc - Tip
            Dim dH As Double = Zw - Math.Max(Zx, Tip)
            Dim i As Double = dH / (L1 + L2)
            Dim Sp As Object = If(DrSide <= 0, MyW.SpRI(EL.GetUpperBound(0)), MyW.SpLI(EL.GetUpperBound(0)))
            Dim gsat As Double = 20.0# * gw / 9.81
            Try
                gsat = CDbl(Sp.Gt) * Inf.ConvG
            Catch ex As Exception
            End Try
            Dim gEff As Double = gsat - gw
            Dim F1 As Double = 1, F2 As Double = 1, F3 As Double = 1, F4 As Double = 1
            Try
                If CDbl(CodeCase.F_HYDgSTAB) > 0 Then F1 = CodeCase.F_HYDgSTAB
                If CDbl(CodeCase.F_HYDgDST) > 0 Then F2 = CodeCase.F_HYDgDST
                If CDbl(CodeCase.F_gSTAB) > 0 Then F3 = CodeCase.F_gSTAB
                If CDbl(CodeCase.F_gDSTAB) > 0 Then F4 = CodeCase.F_gDSTAB
            Catch ex As Exception
            End Try
            If i > 0 Then MyST.FShyd = Math.Round(gEff * F1 / (i * gw * F2), 3)
            ' pore pressure at the tip from the head that is left after the path behind the wall
            Dim uTip As Double = gw * (Zw - dH * L1 / (L1 + L2) - Tip)
            Dim SigTip As Double = gsat * L2 + gw * Math.Max(0.0#, Zx - ELexc)
            If uTip > 0 Then MyST.FSupl = Math.Round(SigTip * F3 / (uTip * F4), 3)
            If CBool(OptRecordXML) AndAlso MyXML IsNot Nothing Then
                MyXML.Add_SimpleText("Hydraulic heave / uplift at the wall tip (simple flow):")
                MyXML.Add_SimpleEqual("i", "exit", CStr(Math.Round(i, 3)), "(hydraulic gradient, dH= " & Math.Round(dH, 3) & Inf.UnitL & ")")
                MyXML.Add_SimpleEqual("FS", "HYD", CStr(MyST.FShyd), "")
                MyXML.Add_SimpleEqual("FS", "UPL", CStr(MyST.FSupl), "")
            End If
        End If
        MyST.FShydIsCalculated = True
    End Sub

    ''' <summary>
    ''' Basal stability of the excavation bottom by every method of the stage (0 standard:
    ''' Bjerrum-Eide Nc*Su/(gamma*H+q); 3 Prandtl and 1 Prandtl with friction: bearing of the soil
    ''' below the wall tip against the weight of the soil behind; 2 circular about the lowest
    ''' support, see Calculate_BasalFSIndex_CircularSlope). Each FS is kept in its method; the
    ''' smallest is returned and the circular one is also given in FS_Circular. The undrained checks
    ''' (standard, Prandtl) give 1000, not applying, where the soil below has no undrained strength.
    ''' </summary>
    Public Function Calculate_BasalFSIndex(ByRef MyN As Object, ByRef MyW As Object, ByRef MyB As Object, ByRef MyST As Object, ByRef MyST0 As Object, ByRef MyGWT As Object, ByRef MyI As Object,
                                           ByRef MySoils As Object, ByRef TempUserCode As Object, ByRef DS As Object, ByRef FS_Circular As Object, ByRef UseCustomLineMode As Object,
                                           ByRef ErrorString As Object, ByRef MyUpDatum As Object, ByRef OptRecordXML As Object, ByRef MyXML As Object, ByRef Windex As Object,
                                           ByRef MyWinst As Object, ByRef P3 As Object) As Double
        Dim N As Integer = CInt(MyN)
        Dim Inf As ProjectInformation = CType(MyI, ProjectInformation)
        Dim G As BasalGeometry = BasalSetUp(N, MyW, MyB, MyST, DS, Inf, CType(MySoils, Soil()), P3)
        Dim FSmin As Double = 1000.0#
        Dim Methods As IEnumerable = MyST.BasalFS_Methods
        For Each M As Object In Methods
            Dim FS As Double
            Select Case CInt(M.BasalFS_equation)
                Case 2
                    FS = Calculate_BasalFSIndex_CircularSlope(P3, MyN, MyW, MyB, MyST, MyST0, MyGWT, MyI, MySoils, TempUserCode, DS, FS_Circular, UseCustomLineMode, ErrorString, MyUpDatum, OptRecordXML, MyXML, Windex, False)
                    FS_Circular = FS
                Case 1, 3
                    Dim Nq As Double = 1, Nc As Double = 5.14
                    Dim phi As Double = If(CInt(M.BasalFS_equation) = 1, G.PhiBelow * Math.PI / 180, 0)
                    If phi > 0 Then
                        Nq = Math.Exp(Math.PI * Math.Tan(phi)) * Math.Tan(Math.PI / 4 + phi / 2) ^ 2
                        Nc = (Nq - 1) / Math.Tan(phi)
                    End If
                    Dim Res As Double = G.GammaBelow * G.D * Nq + G.SuBelow * Nc
                    Dim Drv As Double = G.GammaBehind * (G.H + G.D) + G.q
                    FS = If(Drv > 0 AndAlso (G.Undrained OrElse phi > 0), Res / Drv, 1000.0#)
                Case Else
                    Dim B As Double = Math.Max(G.B, 0.001)
                    Dim Nc As Double = Math.Min(5.14 * (1 + 0.2 * G.H / B), 7.5)
                    Dim Drv As Double = G.GammaBehind * G.H + G.q
                    FS = If(Drv > 0 AndAlso G.Undrained, Nc * G.SuBelow / Drv, 1000.0#)
            End Select
            FS = Math.Round(FS, 3)
            M.FSbasal = FS
            FSmin = Math.Min(FSmin, FS)
            If CBool(OptRecordXML) AndAlso MyXML IsNot Nothing Then MyXML.Add_SimpleEqual("FS", "basal(" & CStr(M.BasalFS_equation) & ")", CStr(FS), "")
        Next
        Return FSmin
    End Function

    ''' <summary>Geometry and soil values of the basal stability checks.</summary>
    Private Structure BasalGeometry
        Dim H As Double             ' retained height: ground behind - excavation level
        Dim D As Double             ' embedment below the excavation level
        Dim B As Double             ' excavation width (between walls; else the retained height)
        Dim q As Double             ' surcharge behind (vertical stress at the excavation level - soil weight)
        Dim GammaBehind As Double
        Dim GammaBelow As Double
        Dim SuBelow As Double       ' Su of an undrained clay below the excavation, else c'
        Dim Undrained As Boolean    ' the soil below is a clay flagged undrained (SoilType 1)
        Dim PhiBelow As Double
        Dim ELexc As Double
        Dim ELtop As Double
        Dim Tip As Double
        Dim Xw As Double
    End Structure

    Private Function BasalSetUp(ByVal N As Integer, ByVal MyW As Object, ByVal MyB As Object, ByVal MyST As Object, ByVal DS As Object, ByVal Inf As ProjectInformation,
                                ByVal MySoils() As Soil, ByVal P3 As Object) As BasalGeometry
        Dim G As BasalGeometry
        Dim DrSide As Integer = CInt(MyST.DR_Side)
        Dim EL() As Double = MyW.EL
        G.Tip = EL(EL.GetUpperBound(0))
        G.ELtop = GroundAtWall(MyST, If(DrSide <= 0, 1, 0))
        G.ELexc = GroundAtWall(MyST, If(DrSide <= 0, 0, 1))
        G.H = Math.Max(0.0#, G.ELtop - G.ELexc)
        G.D = Math.Max(0.0#, G.ELexc - G.Tip)
        G.Xw = MyW.x
        G.B = G.H
        Try
            If DS.Staging.Count > 1 Then G.B = Math.Abs(CDbl(DS.Staging(1).MyWall.X) - CDbl(DS.Staging(0).MyWall.X))
        Catch ex As Exception
        End Try
        Dim Sb As Soil = SoilNear(N, G.Xw, G.ELtop - G.H / 2, MyB, DS, MySoils, P3)
        Dim Sx As Soil = SoilNear(N, G.Xw, G.ELexc - 0.01, MyB, DS, MySoils, P3)
        G.GammaBehind = Sb.Gt * Inf.ConvG
        G.GammaBelow = Sx.Gt * Inf.ConvG
        G.Undrained = Sx.SoilType = 1 AndAlso Sx.IsUndrained
        G.SuBelow = If(G.Undrained, Sx.Su, Sx.C) * Inf.ConvC
        G.PhiBelow = If(G.Undrained, 0.0#, Sx.FR)
        ' surcharge: the vertical stress behind the wall at the excavation level beyond the soil weight
        G.q = 0
        Try
            Dim j As Integer = 0
            For k As Integer = 0 To EL.GetUpperBound(0)
                If EL(k) >= G.ELexc Then j = k
            Next
            Dim Sv As Double = If(DrSide <= 0, MyW.SvTL(j, N), MyW.SvTR(j, N))
            G.q = Math.Max(0.0#, Sv - G.GammaBehind * G.H)
        Catch ex As Exception
        End Try
        Return G
    End Function

    ''' <summary>
    ''' Circular failure of the excavation bottom about the lowest support (or the wall top): the
    ''' soil behind the wall down to the circle (radius R = support to wall tip) turns about the
    ''' support; resisting moment Su * pi * R^2 along the half circle, driving moment
    ''' (gamma * Hs + q) * R^2 / 2. Returns FS = resisting / driving.
    ''' </summary>
    Public Function Calculate_BasalFSIndex_CircularSlope(ByRef P3 As Object, ByRef MyN As Object, ByRef MyW As Object, ByRef MyB As Object, ByRef MyST As Object, ByRef MyST0 As Object,
                                                         ByRef MyGWT As Object, ByRef MyI As Object, ByRef MySoils As Object, ByRef Code As Object, ByRef DS As Object, ByRef FS_Circular As Object,
                                                         ByRef UseCustomLineMode As Object, ByRef ErrorString As Object, ByRef MyUpDatum As Object, ByRef OptRecordXML As Object,
                                                         ByRef MyXML As Object, ByRef Windex As Object, ByRef A18 As Object) As Double
        Dim N As Integer = CInt(MyN)
        Dim Inf As ProjectInformation = CType(MyI, ProjectInformation)
        Dim G As BasalGeometry = BasalSetUp(N, MyW, MyB, MyST, DS, Inf, CType(MySoils, Soil()), P3)
        Dim Zs As Double = G.ELtop
        Try
            For Each Sp As Object In CType(DS.Supports, IEnumerable)
                If IsActiveAt(Sp, N) AndAlso CDbl(Sp.Z) > G.Tip AndAlso CDbl(Sp.Z) < Zs Then Zs = CDbl(Sp.Z)
            Next
        Catch ex As Exception
        End Try
        Dim R As Double = Zs - G.Tip
        If R <= 0 Then Return 1000.0#
        ' average undrained strength along the circle, from the undrained clays at the wall below the
        ' support (none: the check does not apply)
        Dim SuSum As Double = 0, nS As Integer = 0
        For k As Integer = 1 To 9
            Dim Sk As Soil = SoilNear(N, G.Xw, Zs - R * k / 10, MyB, DS, CType(MySoils, Soil()), P3)
            If Sk.SoilType <> 1 OrElse Not Sk.IsUndrained Then Continue For
            SuSum += Sk.Su * Inf.ConvC
            nS += 1
        Next
        If nS = 0 Then Return 1000.0#
        Dim Su As Double = SuSum / nS
        Dim Hs As Double = Math.Max(0.0#, G.ELtop - Zs)
        Dim Mdr As Double = (G.GammaBehind * Hs + G.q) * R * R / 2
        Dim Mres As Double = Su * Math.PI * R * R
        Dim FS As Double = If(Mdr > 0, Math.Round(Mres / Mdr, 3), 1000.0#)
        If CBool(OptRecordXML) AndAlso MyXML IsNot Nothing Then
            MyXML.Add_SimpleEqual("FS", "circular", CStr(FS), "(R= " & Math.Round(R, 2) & Inf.UnitL & ")")
        End If
        Return FS
    End Function

    ' ---------------------------------------------------------------- seismic and 3D

    ''' <summary>
    ''' Seismic pressures of stage MyN on the driving side: the soil increment of Seed and Whitman
    ''' (3/8 kh gamma H^2 as an inverted triangle, 0.75 kh gamma (EL - excavation) at each node over
    ''' the retained height) and the hydrodynamic water pressure of Westergaard (7/8 kh gamma_w
    ''' sqrt(Hw * zw)). Results go to EQI/EQJ (and the water part to EQIw/EQJw).
    ''' </summary>
    Public Sub Calculate_Seismic_Pres(ByRef MyN As Object, ByRef DR_SIDE As Object, ByRef MyW As Object, ByRef MyST As Object, ByRef Water As Object, ByRef MyI As Object, ByRef MyB As Object,
                                      ByRef TempUserCode As Object, ByRef OnlyHydrodynamic As Object, ByRef EchoString As Object, ByRef PassToStageResults As Object, ByRef AddWallInertia As Object,
                                      ByRef DS As Object, ByRef Windex As Object, ByRef UseCustomLineMode As Object, ByRef MySoils As Object, ByRef MySpaceS As Object, ByRef A18 As Object,
                                      ByRef MyXML As Object, ByRef MyScratch As Object, ByRef P3 As Object)
        Dim N As Integer = CInt(MyN)
        Dim Inf As ProjectInformation = CType(MyI, ProjectInformation)
        Dim kh As Double = CDbl(MyST.EQ_kH)
        If kh = 0 Then kh = CDbl(MyST.EQ_ax)
        Dim EL() As Double = MyW.EL
        Dim nN As Integer = EL.GetUpperBound(0)
        Dim DrSide As Integer = CInt(DR_SIDE)
        Dim ELtop As Double = GroundAtWall(MyST, If(DrSide <= 0, 1, 0))
        Dim ELexc As Double = GroundAtWall(MyST, If(DrSide <= 0, 0, 1))
        Dim H As Double = Math.Max(0.0#, ELtop - ELexc)
        Dim S As Soil = SoilNear(N, CDbl(MyW.x), ELtop - H / 2, MyB, DS, CType(MySoils, Soil()), P3)
        Dim gam As Double = S.Gt * Inf.ConvG
        Dim gw As Double = CDbl(Water.g) * Inf.ConvG
        Dim Zw As Double = CDbl(MyST.Water.Z)
        Dim Hw As Double = Math.Max(0.0#, Zw - EL(nN))
        Dim OnlyWater As Boolean = CBool(OnlyHydrodynamic)
        Dim Soil_p = Function(z As Double) As Double
                         If OnlyWater OrElse z < ELexc OrElse z > ELtop Then Return 0.0#
                         Return 0.75 * kh * gam * (z - ELexc)
                     End Function
        Dim Water_p = Function(z As Double) As Double
                          If z > Zw OrElse Hw <= 0 Then Return 0.0#
                          Return 7.0# / 8.0# * kh * gw * Math.Sqrt(Hw * (Zw - z))
                      End Function
        For j As Integer = 0 To nN - 1
            Dim wI As Double = Water_p(EL(j)), wJ As Double = Water_p(EL(j + 1))
            MyW.EQIw(j, N) = wI
            MyW.EQJw(j, N) = wJ
            MyW.EQI(j, N) = Soil_p(EL(j)) + wI
            MyW.EQJ(j, N) = Soil_p(EL(j + 1)) + wJ
        Next
        EchoString = CStr(EchoString) & CStr(MySpaceS) & "Seismic pressures: kh= " & kh & ", soil increment 3/8 kh gamma H^2 = " & Math.Round(0.375 * kh * gam * H * H, 3) & Inf.UnitF & vbCrLf
        If MyXML IsNot Nothing Then MyXML.Add_SimpleText("Seismic pressures with kh= " & kh & " (Seed-Whitman soil increment, Westergaard water)")
        MyST.EQ_IsCalculated = True
    End Sub

    ''' <summary>
    ''' 3D/2D ratios of the active pressures for an excavation of finite length L along the wall
    ''' (DS.ExcavationLength): at depth z below the ground behind the wall the active wedge reaches
    ''' b = (H - z) tan(45 - phi/2) behind the wall, and the shear on its two ends takes the part
    ''' Ko tan(phi) b / L of the load, so the ratio is 1 - Ko tan(phi) b / L (0.3 at least).
    ''' </summary>
    Public Sub Set3D_AnalysisRatios(ByRef MyN As Object, ByRef MyST As Object, ByRef MyW As Object, ByRef DS As Object, ByRef MySoils As Object, ByRef SA As Object, ByRef MyDrSide As Object,
                                    ByRef Opts As Object, ByRef MyB As Object, ByRef Ratios As Object, ByRef MyFRM As Object, ByRef TXT_Up As Object, ByRef DS_Index As Object,
                                    ByRef Windex As Object, ByRef MyScratch As Object, ByRef A15 As Object, ByRef P3 As Object)
        Dim N As Integer = CInt(MyN)
        Dim EL() As Double = MyW.EL
        Dim nN As Integer = EL.GetUpperBound(0)
        Dim L As Double = 0
        Try
            L = CDbl(DS.ExcavationLength)
        Catch ex As Exception
        End Try
        Dim R As Ratios2D3Darching = CType(Ratios, Ratios2D3Darching)
        ReDim R.RATI(nN) : ReDim R.RATJ(nN) : ReDim R.EL(nN)
        Dim DrSide As Integer = CInt(MyDrSide)
        Dim ELtop As Double = GroundAtWall(MyST, If(DrSide <= 0, 1, 0))
        Dim Tip As Double = EL(nN)
        Dim H As Double = ELtop - Tip
        Dim Xw As Double = CDbl(MyW.x), Bo As Object = MyB, D As Object = DS, Sl() As Soil = CType(MySoils, Soil()), Pr As Object = P3
        Dim Ratio = Function(z As Double) As Double
                        If L <= 0 OrElse z > ELtop Then Return 1.0#
                        Dim S As Soil = SoilNear(N, Xw, z, Bo, D, Sl, Pr)
                        Dim phi As Double = S.FR * Math.PI / 180
                        Dim Ko As Double = 1 - Math.Sin(phi)
                        Dim b As Double = Math.Max(0.0#, z - Tip) * Math.Tan(Math.PI / 4 - phi / 2)
                        Return Math.Max(0.3, 1 - Ko * Math.Tan(phi) * b / L)
                    End Function
        For j As Integer = 0 To nN
            R.EL(j) = EL(j)
            R.RATI(j) = Ratio(EL(j))
            R.RATJ(j) = Ratio(If(j < nN, EL(j + 1), EL(j)))
        Next
        R.IsCalculated = L > 0 AndAlso H > 0
        Ratios = R
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG(vbTab & "3D arching ratios for an excavation length of " & L)
    End Sub

    ' ---------------------------------------------------------------- anchors

    ''' <summary>
    ''' Length of the bond zone of a tieback that lies in rock: the anchor starts at elevation
    ''' Zstart, dips at AngleZ (deg below horizontal) and its bond runs from Lfree to Lfree + Lfix;
    ''' the part of the bond below the top of rock (the first rock layer of boring B) is returned.
    ''' </summary>
    Public Function Calculate_TiebackRock_L(ByRef B As Object, ByRef Lfree As Object, ByRef Lfix As Object, ByRef Zstart As Object, ByRef AngleZ As Object, ByRef MyI As Object, ByRef P3 As Object) As Double
        Dim Bor As Boring = TryCast(B, Boring)
        If Bor Is Nothing OrElse P3 Is Nothing Then Return 0.0#
        Dim Soils() As Soil = P3.Soils
        If Soils Is Nothing Then Return 0.0#
        Dim TopRock As Double = Double.NaN
        For k As Integer = 1 To Bor.MyLayers.Count - 1
            Dim si As Integer = Bor.MyLayers(k).LayerIndx
            If si >= 0 AndAlso si <= Soils.GetUpperBound(0) AndAlso IsRock(Soils(si)) Then TopRock = Bor.MyLayers(k).EL : Exit For
        Next
        If Double.IsNaN(TopRock) Then Return 0.0#
        Dim s As Double = Math.Sin(Math.Abs(CDbl(AngleZ)) * Math.PI / 180)
        Dim L1 As Double = CDbl(Lfree), L2 As Double = CDbl(Lfree) + CDbl(Lfix)
        If s <= 0 Then Return If(CDbl(Zstart) <= TopRock, CDbl(Lfix), 0.0#)
        ' distance along the anchor where it reaches the top of rock
        Dim Lr As Double = Math.Max(0.0#, (CDbl(Zstart) - TopRock) / s)
        Return Math.Max(0.0#, L2 - Math.Max(L1, Lr))
    End Function

    Private Function IsRock(ByVal S As Soil) As Boolean
        Try
            Return CBool(S.RockStrengthModel > 0)
        Catch ex As Exception
            Return False
        End Try
    End Function

End Module
