Imports System.Xml
''' <summary>
''' Buildings of the 3D project: a grid of footings (Foot(i, j)), the floors between them
''' (Floors(i, j, k)), columns, beams and walls; the loads they put on the ground and the data the
''' damage assessment (MOD_BuildingDamageCalculator) reads.
''' </summary>
Module MOD_Buildings

    ''' <summary>A footing of a building grid: plan position x, y; base elevation z, load P and activity per stage.</summary>
    Public Class BuildingFooting
        Public Name As String
        Public x As Double
        Public y As Double
        Public z() As Double = New Double() {0}
        Public P() As Double = New Double() {0}
        Public IsActive() As Boolean = New Boolean() {True}
        Public Bx As Double = 1
        Public By As Double = 1
        Public Theta As Double

        Public Sub RedimStages(ByVal nST As Integer)
            Dim z0 As Double = If(z.Length > 0, z(z.Length - 1), 0)
            Dim p0 As Double = If(P.Length > 0, P(P.Length - 1), 0)
            Dim a0 As Boolean = If(IsActive.Length > 0, IsActive(IsActive.Length - 1), True)
            Dim n0 As Integer = z.Length
            ReDim Preserve z(nST), P(nST), IsActive(nST)
            For i = n0 To nST
                z(i) = z0 : P(i) = p0 : IsActive(i) = a0
            Next
        End Sub
    End Class

    ''' <summary>
    ''' A floor panel of bay (i, j) at level k: corners X(0..3), Y(0..3) (0 at footing (i, j+1),
    ''' 1 at (i, j), 2 at (i+1, j), 3 at (i+1, j+1), so edge c runs from corner c to the next:
    ''' 0 left, 1 bottom, 2 right, 3 top), elevation Z, slab thickness T, level number Level_N and
    ''' the load per unit area q (dead and live).
    ''' </summary>
    Public Class BuildingFloor
        Public X(3) As Double
        Public Y(3) As Double
        Public Z As Double
        Public T As Double
        Public Level_N As Integer
        Public q As Double

        Public Function Area() As Double
            Dim a As Double = 0
            For c = 0 To 3
                Dim d As Integer = (c + 1) Mod 4
                a += X(c) * Y(d) - X(d) * Y(c)
            Next
            Return Math.Abs(a) / 2
        End Function
    End Class

    ''' <summary>A footing as a load in the ground at a single base elevation Z (for the stress routines).</summary>
    Public Class FootingLoadAtLevel
        Public Name As String
        Public X As Double
        Public Y As Double
        Public Z As Double
        Public Bx As Double
        Public By As Double
        Public Theta As Double
        Public P() As Double
        Public IsActive() As Boolean
    End Class

    ''' <summary>A column or beam section: circular (radius r) or rectangular (bx by by).</summary>
    Public Class BuildingMemberSection
        Public IsCircular As Boolean
        Public r As Double
        Public bx As Double
        Public by As Double
    End Class

    ''' <summary>Wall kind of a building: type, index of the safe-strain material group and critical tensile strain.</summary>
    Public Class BuildingWallType
        Public Type As Integer
        Public MatCritIndex As Integer
        Public eCrit As Double = 0.00075
    End Class

    ''' <summary>A wall on edge Load_Index (0 left, 1 bottom, 2 right, 3 top) of floor (Load_I, Load_J, Load_K).</summary>
    Public Class BuildingWall
        Public Type As Integer
        ''' <summary>1 exterior, 0 interior.</summary>
        Public IsLocationType As Integer
        Public Load_I As Integer
        Public Load_J As Integer
        Public Load_K As Integer
        Public Load_Index As Integer
        Public H As Double
        Public zb As Double
    End Class

    Public Class BuildingBeam
        Public Name As String
        Public Section As New BuildingMemberSection
    End Class

    ''' <summary>A footing paired with the building it belongs to.</summary>
    Public Class FootingAndBuilding
        Public BuildingIndex As Integer = -1
        Public I As Integer = -1
        Public J As Integer = -1
    End Class

    ''' <summary>Strip loads of an extruded structure in a 2D section, per stage: pressure q at elevation zo from xi to xf.</summary>
    Public Class ExtrudedBuildingLoad
        Public q() As List(Of Double)
        Public zo() As List(Of Double)
        Public xi() As List(Of Double)
        Public xf() As List(Of Double)

        Public Sub redimStgs(ByVal nST As Integer)
            ReDim q(nST), zo(nST), xi(nST), xf(nST)
            For i = 0 To nST
                q(i) = New List(Of Double)
                zo(i) = New List(Of Double)
                xi(i) = New List(Of Double)
                xf(i) = New List(Of Double)
            Next
        End Sub
    End Class

    ''' <summary>A building: footing grid, floors, walls and damage results.</summary>
    Public Class Building
        Public Name As String
        Public TAG As String
        Public X0 As Double
        Public Y0 As Double
        Public Theta As Double
        Public Xwidth As Double
        Public GradeEL As Double
        ''' <summary>Height above grade and basement depth.</summary>
        Public H As Double
        Public Hb As Double
        Public nBasement As Integer
        Public Foot(,) As BuildingFooting = New BuildingFooting(0, 0) {}
        Public Floors(,,) As BuildingFloor = New BuildingFloor(0, 0, 0) {}
        Public Walls As New List(Of BuildingWall)
        Public ColSec As New BuildingMemberSection
        Public BeamSec As New BuildingMemberSection
        Public HasBeams As Boolean
        Public ExteriorWall As New BuildingWallType
        Public InteriorWall As New BuildingWallType
        Public HasExteriorWalls As Boolean = True
        Public HasInteriorWalls As Boolean
        Public HasBasementWalls As Boolean
        Public ExteriorWallLeft_Continuous As Boolean = True
        Public ExteriorWallRight_Continuous As Boolean = True
        Public ExteriorWallTop_Continuous As Boolean = True
        Public ExteriorWallBottom_Continuous As Boolean = True
        Public IsActive() As Boolean = New Boolean() {True}
        Public UseBaseSlab As Boolean
        Public ShortVersion As Boolean
        Public IncludeReliefLoad As Boolean
        ''' <summary>0 none, 1 from the settlements of design section DSindex, 2 from the global settlements.</summary>
        Public DamageAnalysisMode As Integer
        Public DSindex As Integer
        Public WallDamageResults As New List(Of MOD_BuildingDamage.BuildingWallSettlementResults)
        Public WallDamageSummary As New MOD_BuildingDamage.Building_SettlementDamage

        Public Function IsActiveAt(ByVal MyN As Integer) As Boolean
            If IsActive Is Nothing OrElse IsActive.Length = 0 Then Return True
            Return IsActive(Math.Max(0, Math.Min(MyN, IsActive.GetUpperBound(0))))
        End Function

        ''' <summary>
        ''' The summary holds the worst value of each measure over all walls and stages; damage
        ''' indices start at -1 (none found). Each wall's largest settlement is stored on the wall.
        ''' </summary>
        Public Sub SetCriticalBuildingDamageSummary()
            Dim DamageOut As New MOD_BuildingDamage.Building_SettlementDamage
            DamageOut.DamageIndex_BoscardinCording = -1
            DamageOut.DamageIndex_Hogging = -1
            DamageOut.DamageIndex_Cr = -1
            DamageOut.DamageIndexMax = -1
            If WallDamageResults IsNot Nothing Then
                For Each W In WallDamageResults
                    DamageOut = W.SetMaxBLDGsettlementDamage(W.SetMaxBLDGsettlementDamage, DamageOut)
                Next
                DamageOut.DZmax = 0
                For Each W In WallDamageResults
                    W.DZmax = W.ReturnMaxSettlement
                    DamageOut.DZmax = Math.Max(DamageOut.DZmax, W.DZmax)
                Next
            End If
            WallDamageSummary = DamageOut
        End Sub

        ''' <summary>True when plan point (X, Y) lies on a footing active at stage MyN; I, J its grid indexes.</summary>
        Public Function DetectPlan_BuildingFootings(ByVal MyN As Integer, ByVal X As Double, ByVal Y As Double, ByRef I As Integer, ByRef J As Integer) As Boolean
            For ii = 0 To Foot.GetUpperBound(0)
                For jj = 0 To Foot.GetUpperBound(1)
                    Dim F As BuildingFooting = Foot(ii, jj)
                    If F Is Nothing Then Continue For
                    If F.IsActive IsNot Nothing AndAlso F.IsActive.Length > 0 AndAlso Not F.IsActive(Math.Max(0, Math.Min(MyN, F.IsActive.GetUpperBound(0)))) Then Continue For
                    Dim a As Double = F.Theta * Math.PI / 180
                    Dim dx As Double = X - F.x, dy As Double = Y - F.y
                    Dim u As Double = dx * Math.Cos(a) + dy * Math.Sin(a), w As Double = -dx * Math.Sin(a) + dy * Math.Cos(a)
                    If Math.Abs(u) <= F.Bx / 2 AndAlso Math.Abs(w) <= F.By / 2 Then
                        I = ii : J = jj
                        Return True
                    End If
                Next
            Next
            Return False
        End Function

        ''' <summary>After footing (I, J) was moved: the floor corners on it follow, and X0, Y0 when it is footing (0, 0).</summary>
        Public Sub MoveBuilding_Footing(ByVal I As Integer, ByVal J As Integer)
            Dim F As BuildingFooting = Foot(I, J)
            If F Is Nothing Then Exit Sub
            If I = 0 AndAlso J = 0 Then X0 = F.x : Y0 = F.y
            If Floors Is Nothing Then Exit Sub
            For bi = 0 To Floors.GetUpperBound(0)
                For bj = 0 To Floors.GetUpperBound(1)
                    For k = 0 To Floors.GetUpperBound(2)
                        Dim Fl As BuildingFloor = Floors(bi, bj, k)
                        If Fl Is Nothing Then Continue For
                        For c = 0 To 3
                            Dim fi As Integer = bi + If(c >= 2, 1, 0)
                            Dim fj As Integer = bj + If(c = 0 OrElse c = 3, 1, 0)
                            If fi = I AndAlso fj = J Then Fl.X(c) = F.x : Fl.Y(c) = F.y
                        Next
                    Next
                Next
            Next
        End Sub

        ''' <summary>A base mat: every footing takes the full tributary width of its grid bays, so the footings tile the footprint.</summary>
        Public Sub GenerateBuildingMat(ByVal Regenerate As Boolean, ByRef P3 As Project3D_Deep)
            Dim ni As Integer = Foot.GetUpperBound(0), nj As Integer = Foot.GetUpperBound(1)
            For i = 0 To ni
                For j = 0 To nj
                    Dim F As BuildingFooting = Foot(i, j)
                    If F Is Nothing Then Continue For
                    Dim wx As Double = 0, wy As Double = 0
                    If i > 0 Then wx += Dist(Foot(i - 1, j), F) / 2
                    If i < ni Then wx += Dist(Foot(i + 1, j), F) / 2
                    If j > 0 Then wy += Dist(Foot(i, j - 1), F) / 2
                    If j < nj Then wy += Dist(Foot(i, j + 1), F) / 2
                    If wx > 0 Then F.Bx = wx
                    If wy > 0 Then F.By = wy
                Next
            Next
        End Sub
        Private Shared Function Dist(ByVal A As BuildingFooting, ByVal B As BuildingFooting) As Double
            If A Is Nothing OrElse B Is Nothing Then Return 0
            Return Math.Sqrt((A.x - B.x) ^ 2 + (A.y - B.y) ^ 2)
        End Function

        ''' <summary>
        ''' Footing loads of stages 0 to nST: each floor bay carries its load q over its area, a
        ''' quarter to each corner footing; a footing inactive at a stage carries nothing then.
        ''' </summary>
        Public Sub Calc_LoadsGenMat(ByRef P3 As Project3D_Deep, ByVal nST As Integer, ByRef MyI As ProjectInformation, ByVal Regenerate As Boolean)
            Dim ni As Integer = Foot.GetUpperBound(0), nj As Integer = Foot.GetUpperBound(1)
            Dim Q(ni, nj) As Double
            If Floors IsNot Nothing Then
                For bi = 0 To Floors.GetUpperBound(0)
                    For bj = 0 To Floors.GetUpperBound(1)
                        For k = 0 To Floors.GetUpperBound(2)
                            Dim Fl As BuildingFloor = Floors(bi, bj, k)
                            If Fl Is Nothing Then Continue For
                            Dim Pq As Double = Fl.q * Fl.Area / 4
                            For c = 0 To 3
                                Dim fi As Integer = bi + If(c >= 2, 1, 0)
                                Dim fj As Integer = bj + If(c = 0 OrElse c = 3, 1, 0)
                                If fi <= ni AndAlso fj <= nj Then Q(fi, fj) += Pq
                            Next
                        Next
                    Next
                Next
            End If
            For i = 0 To ni
                For j = 0 To nj
                    Dim F As BuildingFooting = Foot(i, j)
                    If F Is Nothing Then Continue For
                    F.RedimStages(nST)
                    For n = 0 To nST
                        F.P(n) = If(F.IsActive(n), Q(i, j), 0)
                    Next
                Next
            Next
        End Sub

        ''' <summary>
        ''' The basement of depth Hb removes the weight of the soil over the footprint: each footing
        ''' gets an upward load of the soil stress at the basement base (unit weight of the soil at
        ''' mid depth of the basement) over its tributary area Bx·By, and its effect on the wall is
        ''' added through the building surcharge routine.
        ''' </summary>
        Public Sub CALC_BuildingReliefLoad(ByVal MyN As Integer, ByRef MyWinst As Object, ByRef MyST As Stage, ByRef MyB As Boring, ByRef MyGWT As Object, ByVal UnitSystem As Integer, ByRef MySoils() As Soil, ByRef DS As DesignSection, ByRef MyW As Object, ByRef MyScratch As Object, ByRef P3 As Project3D_Deep)
            If Hb <= 0 OrElse Not IsActiveAt(MyN) Then Exit Sub
            Dim L As New List(Of FootingLoadAtLevel)
            For i = 0 To Foot.GetUpperBound(0)
                For j = 0 To Foot.GetUpperBound(1)
                    Dim F As BuildingFooting = Foot(i, j)
                    If F Is Nothing Then Continue For
                    Dim xs As Double = DS.GetProjectedXCoordinateToDSlocalXaxis(F.x, F.y)
                    Dim S As Soil = SoilAt_XYZ(MyN, xs, GradeEL - Hb / 2, DS, MyB, MySoils, Nothing, False, DS.UseCustomLineMode, False, False, Nothing, P3)
                    Dim g As Double = If(S IsNot Nothing, S.Gt, 0)
                    Dim q As Double = -g * Hb * DS.ProjectInfo.ConvG
                    Dim R As New FootingLoadAtLevel With {.Name = F.Name, .X = F.x, .Y = F.y, .Z = GradeEL - Hb, .Bx = F.Bx, .By = F.By, .Theta = F.Theta}
                    ReDim R.P(MyN), R.IsActive(MyN)
                    For n = 0 To MyN
                        R.P(n) = q * F.Bx * F.By
                        R.IsActive(n) = True
                    Next
                    L.Add(R)
                Next
            Next
            Calculate_BuildingSurchargeOnWall(MyN, Me, L, MyW, MyB, MyST, DS, 1.0#, MyWinst, MyScratch, P3)
        End Sub

        ''' <summary>The footings (outlined, filled when active at MyN) and the floor outline of the first level in plan; the name at (X0, Y0).</summary>
        Public Sub DrawPlan(ByRef g As Graphics, ByVal MyN As Integer, ByRef MyG As Object, ByVal MyXo As Double, ByVal MyYo As Double, ByVal SCLP As Double, ByRef MyI As ProjectInformation, ByVal ShowName As Boolean, ByVal Xc As Double, ByVal Yc As Double, ByRef P3 As Project3D_Deep)
            Dim sx As Double = MyG.ScaleX, sy As Double = MyG.ScaleY
            Dim xmin As Double = MyG.Xmin, ymax As Double = MyG.Ymax
            Dim PX = Function(x As Double) CSng(MyXo + (x - xmin) * sx)
            Dim PY = Function(y As Double) CSng(MyYo + (ymax - y) * sy)
            If Floors IsNot Nothing AndAlso Floors.Length > 0 Then
                For bi = 0 To Floors.GetUpperBound(0)
                    For bj = 0 To Floors.GetUpperBound(1)
                        Dim Fl As BuildingFloor = Floors(bi, bj, 0)
                        If Fl Is Nothing Then Continue For
                        Dim pts(3) As PointF
                        For c = 0 To 3
                            pts(c) = New PointF(PX(Fl.X(c)), PY(Fl.Y(c)))
                        Next
                        g.DrawPolygon(Pens.Gray, pts)
                    Next
                Next
            End If
            For i = 0 To Foot.GetUpperBound(0)
                For j = 0 To Foot.GetUpperBound(1)
                    Dim F As BuildingFooting = Foot(i, j)
                    If F Is Nothing Then Continue For
                    Dim a As Double = F.Theta * Math.PI / 180
                    Dim pts(3) As PointF
                    Dim cu() As Double = {-1, 1, 1, -1}, cw() As Double = {-1, -1, 1, 1}
                    For c = 0 To 3
                        Dim u As Double = cu(c) * F.Bx / 2, w As Double = cw(c) * F.By / 2
                        pts(c) = New PointF(PX(F.x + u * Math.Cos(a) - w * Math.Sin(a)), PY(F.y + u * Math.Sin(a) + w * Math.Cos(a)))
                    Next
                    Dim act As Boolean = F.IsActive Is Nothing OrElse F.IsActive.Length = 0 OrElse F.IsActive(Math.Max(0, Math.Min(MyN, F.IsActive.GetUpperBound(0))))
                    If act AndAlso IsActiveAt(MyN) Then g.FillPolygon(Brushes.LightGray, pts)
                    g.DrawPolygon(Pens.Black, pts)
                Next
            Next
            If ShowName AndAlso Name <> "" Then g.DrawString(Name, SystemFonts.DefaultFont, Brushes.Black, PX(X0), PY(Y0))
        End Sub
    End Class

End Module
