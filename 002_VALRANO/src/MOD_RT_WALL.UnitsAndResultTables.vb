' Converts a gravity-type retaining wall between unit systems, reports its per-stage stability and
' bearing results in two grids, and handles water and soil stresses at its faces and base.
' ModifyUnits_RetainingWall scales lengths, rebar sizes, infill zones and segmental blocks in
' place, and can round them afterwards. Rt_Wall_PassResultsToGrid calls
' RT_wall_GenerateResultTable to build two string tables from R.MyResults, then copies them into
' two DataGridViews. For stage MyN, the stress and pressure routines read water levels from the
' stage surfaces and write into the WallResults arrays or the face lines' up arrays.
' RT_Wall_RecalSVE_BaseCustomLine subtracts water pressures that are already stored in MyW.
Option Strict Off
Imports VALRANO.MODprojectInfo
Imports VALRANO.ModMain
Imports VALRANO.ModBorings
Imports VALRANO.MOD_3D_Project
Imports VALRANO.MOD_Concrete
Imports VALRANO.MODsoils
Imports VALRANO.MOD_DeepCalculator
Imports VALRANO.MOD_StageClass
Imports VALRANO.MOD_QuayWallOptions
Imports VALRANO.MOD_DesignSectionClass
Partial Module MOD_RT_WALL

    ''' <summary>
    ''' Multiplies every length by U.L. Rebar diameters, cover and spacing are multiplied by U.Dx,
    ''' and rebar areas by U.Dx squared, so a factor of 2 turns an area of 3 into 12. With DoRound
    ''' set, lengths are then rounded to U.rL decimals, areas to U.rA and rebar lengths to U.rDx.
    ''' Arrays that are still Nothing make their Try block skip silently.
    ''' </summary>
    Public Sub ModifyUnits_RetainingWall(ByRef R As RT_Wall, ByVal U As UnitConversion, ByVal DoRound As Boolean)



        Dim i As Integer
        Dim j As Integer
        Dim n As Integer


        R.B = R.B * U.L
        R.H = R.H * U.L

        R.Th = R.Th * U.L
        R.Tk = R.Tk * U.L
        R.Ts = R.Ts * U.L
        R.Tt = R.Tt * U.L

        R.Xh = R.Xh * U.L
        R.Xk = R.Xk * U.L
        R.Xs = R.Xs * U.L
        R.Xt = R.Xt * U.L

        R.Yk = R.Yk * U.L
        R.Ys = R.Ys * U.L

        R.AbutmentWidth = R.AbutmentWidth * U.L

        ' y is indexed with x's upper bound, so it must be at least as long as x. If x is Nothing,
        ' GetUpperBound throws and the points are left unscaled.
        Try
            n = R.x.GetUpperBound(0)
            For i = 0 To n
                R.x(i) = R.x(i) * U.L
                R.y(i) = R.y(i) * U.L
            Next i
        Catch ex As Exception

        End Try

        ' A single Try covers the shrinkage bar and the bar loop. If REB_Shrink or REB is Nothing,
        ' nothing after it in this block is scaled. REB_Ast, REB_C and REB_S are indexed with
        ' REB's bound, so they must be at least as long as REB.
        Try ' now try again for rebars
            R.REB_Shrink.Ast = R.REB_Shrink.Ast * (U.Dx ^ 2.0#)
            R.REB_Shrink.D = R.REB_Shrink.D * U.Dx
            R.REB_ShrinkS = R.REB_ShrinkS * U.Dx


            n = R.REB.GetUpperBound(0)
            For i = 0 To n

                R.REB(i).Ast = R.REB(i).Ast * (U.Dx ^ 2.0#)
                R.REB(i).D = R.REB(i).D * U.Dx

                R.REB_Ast(i) = R.REB_Ast(i) * (U.Dx ^ 2)
                R.REB_C(i) = R.REB_C(i) * U.Dx
                R.REB_S(i) = R.REB_S(i) * U.Dx
            Next i
        Catch ex As Exception

        End Try

        ' Each face line's xp and yp are scaled pairwise, so yp must be at least as long as xp. A
        ' line without points throws and stops the remaining lines.
        Try ' now try again for RT FACES
            n = R.RL.GetUpperBound(0)
            For i = 0 To n
                Dim Nj As Integer = R.RL(i).xp.GetUpperBound(0)
                For j = 0 To Nj
                    R.RL(i).xp(j) = R.RL(i).xp(j) * U.L
                    R.RL(i).yp(j) = R.RL(i).yp(j) * U.L
                Next


            Next i
        Catch ex As Exception

        End Try

        ' then quay wall options
        R.Spass = R.Spass * U.L
        R.WidthH = R.WidthH * U.L
        R.Sact = R.Sact * U.L
        R.SpaceH = R.SpaceH * U.L

        ' The quay wall thicknesses are scaled for every wall type, so their defaults of 4 and 3
        ' stay consistent with the rest of the geometry.
        R.Quay_TwallExternal = R.Quay_TwallExternal * U.L
        R.Quay_TwallInternal = R.Quay_TwallInternal * U.L
        R.Quay_Tceiling = R.Quay_Tceiling * U.L
        R.Quay_Tfloor = R.Quay_Tfloor * U.L



        ' The pier cap and cope dimensions are lengths too. Their defaults are converted here
        ' along with the other dimensions.
        R.h1_cap = R.h1_cap * U.L
        R.h2_cap = R.h2_cap * U.L
        R.L1_cap = R.L1_cap * U.L
        R.L2_cap = R.L2_cap * U.L
        R.Hcope = R.Hcope * U.L

        ' Math.Round rounds half to even, so 2.5 rounded to 0 decimals gives 2. The number of
        ' decimals comes from the conversion object.
        If DoRound Then ' then round them...
            R.B = Math.Round(R.B, U.rL)

            R.H = Math.Round(R.H, U.rL)

            R.Th = Math.Round(R.Th, U.rL)
            R.Tk = Math.Round(R.Tk, U.rL)
            R.Ts = Math.Round(R.Ts, U.rL)
            R.Tt = Math.Round(R.Tt, U.rL)

            R.Xh = Math.Round(R.Xh, U.rL)
            R.Xk = Math.Round(R.Xk, U.rL)
            R.Xs = Math.Round(R.Xs, U.rL)
            R.Xt = Math.Round(R.Xt, U.rL)

            R.Yk = Math.Round(R.Yk, U.rL)
            R.Ys = Math.Round(R.Ys, U.rL)

            R.AbutmentWidth = Math.Round(R.AbutmentWidth, U.rL)

            R.Spass = Math.Round(R.Spass, U.rL)
            R.WidthH = Math.Round(R.WidthH, U.rL)
            R.Sact = Math.Round(R.Sact, U.rL)
            R.SpaceH = Math.Round(R.SpaceH, U.rL)


            R.h1_cap = Math.Round(R.h1_cap, U.rL)
            R.h2_cap = Math.Round(R.h2_cap, U.rL)
            R.L1_cap = Math.Round(R.L1_cap, U.rL)
            R.L2_cap = Math.Round(R.L2_cap, U.rL)
            R.Hcope = Math.Round(R.Hcope, U.rL)

            Try
                n = R.x.GetUpperBound(0)
                For i = 0 To n
                    R.x(i) = Math.Round(R.x(i), U.rL)
                    R.y(i) = Math.Round(R.y(i), U.rL)
                Next i
            Catch ex As Exception

            End Try

            Try ' now try again for rebars

                ' Areas use U.rA, while diameters, cover and spacing use U.rDx, matching the
                ' factors they were scaled by above.
                n = R.REB.GetUpperBound(0)
                For i = 0 To n

                    R.REB(i).Ast = Math.Round(R.REB(i).Ast, U.rA)
                    R.REB(i).D = Math.Round(R.REB(i).D, U.rDx)

                    R.REB_Ast(i) = Math.Round(R.REB_Ast(i), U.rA)
                    R.REB_C(i) = Math.Round(R.REB_C(i), U.rDx)
                    R.REB_S(i) = Math.Round(R.REB_S(i), U.rDx)
                Next i
            Catch ex As Exception

            End Try

            Try ' now try again for RT FACES
                n = R.RL.GetUpperBound(0)
                For i = 0 To n
                    Dim Nj As Integer = R.RL(i).xp.GetUpperBound(0)
                    For j = 0 To Nj
                        R.RL(i).xp(j) = Math.Round(R.RL(i).xp(j), U.rL)
                        R.RL(i).yp(j) = Math.Round(R.RL(i).yp(j), U.rL)
                    Next

                Next i
            Catch ex As Exception

            End Try

        End If

        ' Infill zones and segmental blocks convert themselves with the same factors and rounding
        ' flag, whether or not DoRound is set.
        For Each IZ As InfillZone In R.InfillZones
            IZ.ModifyUnits(U, DoRound)
        Next

        For Each P As MOD_SegmentalBlock.SegmentalBlock In R.Blocks
            P.ModifyUnits(U, DoRound)
        Next
    End Sub

    ''' <summary>
    ''' Builds the stability table S (12 columns) and the bearing table S_BC (9 columns). Row 0
    ''' holds the headers, row 1 the units, and rows 2 to nst + 2 hold stages 0 to nst, so nst is
    ''' the highest stage index. With nst = 2, S has rows 0 to 4. The result arrays and
    ''' DS.Staging(0).S need at least nst + 1 entries.
    ''' </summary>
    Public Sub RT_wall_GenerateResultTable(ByRef S(,) As String, ByRef S_BC(,) As String,
                                           ByRef MyI As ProjectInformation,
                                           ByRef DS As DesignSection,
                                           ByRef nst As Integer, ByRef R As RT_Wall)

        Dim Ns As Integer
        Dim nrow As Integer
        Ns = nst
        nrow = 0
        ' ReDim replaces whatever array the caller passed. Because S is ByRef, the caller receives
        ' the new table.
        ReDim S(Ns + 2, 11)
        S(0, 0) = " "
        S(0, 1) = "Nbase"
        S(0, 2) = "FXres"
        S(0, 3) = "FxDR"
        S(0, 4) = "MresTotal"
        S(0, 5) = "Mdr"
        S(0, 6) = "Mnet"
        S(0, 7) = "qmax"
        S(0, 8) = "FSrot"
        S(0, 9) = "FSpas"
        S(0, 10) = "Qu"
        S(0, 11) = "FSbear"


        nrow = 1

        ' Forces and moments are per unit length, so units such as "kN" and "m" give "kN/m".
        ' Pressure columns use UnitS, and the factors of safety are dimensionless and left blank.
        Dim unitF As String = MyI.UnitF + "/" + MyI.UnitL
        Dim unitM As String = MyI.UnitM + "/" + MyI.UnitL
        S(nrow, 0) = "Units"
        S(nrow, 1) = unitF
        S(nrow, 2) = unitF
        S(nrow, 3) = unitF
        S(nrow, 4) = unitM
        S(nrow, 5) = unitM
        S(nrow, 6) = unitM
        S(nrow, 7) = MyI.UnitS
        S(nrow, 8) = " "
        S(nrow, 9) = " "
        S(nrow, 10) = MyI.UnitS
        S(nrow, 11) = " "

        Ns = nst
        nrow = 0
        ' The bearing table repeats the stage rows with the bearing-specific results, including
        ' base width B and eccentricity eXX in length units.
        ReDim S_BC(Ns + 2, 8)
        S_BC(0, 0) = " "
        S_BC(0, 1) = "Nbase"
        S_BC(0, 2) = "MresTotal"
        S_BC(0, 3) = "Mdr"
        S_BC(0, 4) = "B"
        S_BC(0, 5) = "eXX"
        S_BC(0, 6) = "qMax"
        S_BC(0, 7) = "Qu"
        S_BC(0, 8) = "FSbear"


        nrow = 1

        unitF = MyI.UnitF + "/" + MyI.UnitL
        unitM = MyI.UnitM + "/" + MyI.UnitL
        S_BC(nrow, 0) = "Units"
        S_BC(nrow, 1) = unitF
        S_BC(nrow, 2) = unitM
        S_BC(nrow, 3) = unitM
        S_BC(nrow, 4) = MyI.UnitL
        S_BC(nrow, 5) = MyI.UnitL
        S_BC(nrow, 6) = MyI.UnitS
        S_BC(nrow, 7) = MyI.UnitS
        S_BC(nrow, 8) = " "

        ' nc starts at -1 and is incremented first, so nc = nrow - 2. Table row 2 therefore shows
        ' stage 0. Stage names come from the first staging set, and every value is rounded to 3
        ' decimals.
        Dim nc As Integer = -1
        For nrow = 2 To Ns + 2
            nc = nc + 1
            S(nrow, 0) = CStr(nc) + ": " + DS.Staging(0).S(nc).Name
            S(nrow, 1) = CStr(Math.Round(R.MyResults.Nbase(nc), 3))
            S(nrow, 2) = CStr(Math.Round(R.MyResults.FXres(nc), 3))
            S(nrow, 3) = CStr(Math.Round(R.MyResults.FxDR(nc), 3))
            S(nrow, 4) = CStr(Math.Round(R.MyResults.MresTotal(nc), 3))
            S(nrow, 5) = CStr(Math.Round(R.MyResults.Mdr(nc), 3))
            S(nrow, 6) = CStr(Math.Round(R.MyResults.Mnet(nc), 3))
            S(nrow, 7) = CStr(Math.Round(R.MyResults.qMax(nc), 3))
            S(nrow, 8) = CStr(Math.Round(R.MyResults.FSrot(nc), 3))
            S(nrow, 9) = CStr(Math.Round(R.MyResults.FSpas(nc), 3))
            S(nrow, 10) = CStr(Math.Round(R.MyResults.Qu(nc), 3))
            S(nrow, 11) = CStr(Math.Round(R.MyResults.FSbear(nc), 3))

            S_BC(nrow, 0) = CStr(nc) + ": " + DS.Staging(0).S(nc).Name
            S_BC(nrow, 1) = CStr(Math.Round(R.MyResults.Nbase_BC(nc), 3))
            S_BC(nrow, 2) = CStr(Math.Round(R.MyResults.MresTotal_BC(nc), 3))
            S_BC(nrow, 3) = CStr(Math.Round(R.MyResults.Mdr_BC(nc), 3))
            S_BC(nrow, 4) = CStr(Math.Round(R.MyResults.B_BC(nc), 3))
            S_BC(nrow, 5) = CStr(Math.Round(R.MyResults.eXX_BC(nc), 3))
            S_BC(nrow, 6) = CStr(Math.Round(R.MyResults.qMax_BC(nc), 3))
            S_BC(nrow, 7) = CStr(Math.Round(R.MyResults.Qu_BC(nc), 3))
            S_BC(nrow, 8) = CStr(Math.Round(R.MyResults.FSbear_BC(nc), 3))
        Next
    End Sub

    ''' <summary>
    ''' Each table's column 0 becomes the grid row headers, its row 0 becomes the column headers,
    ''' and its rows from 1 on (the units row included) become grid rows. Columns are appended
    ''' without clearing, so the grids should be empty on entry. If table generation throws, the
    ''' exception is swallowed. An S left as Nothing then makes that grid's Try block skip entirely.
    ''' </summary>
    Public Sub Rt_Wall_PassResultsToGrid(ByRef D1 As DataGridView, ByRef D2 As DataGridView,
                                         ByRef MyI As ProjectInformation, ByRef DS As DesignSection,
                                         ByRef R As RT_Wall)

        Dim S(,) As String
        Dim S_BC(,) As String
        Dim Ns As Integer = DS.GetNumberOfStages()
        Dim ncol As Integer
        Dim nrow As Integer
        Dim i As Integer

        D1.RowHeadersWidth = 220
        D2.RowHeadersWidth = 220

        Try
            RT_wall_GenerateResultTable(S, S_BC, MyI, DS, Ns, R)

        Catch ex As Exception

        End Try

        Try
            nrow = S.GetUpperBound(0)
            ncol = S.GetUpperBound(1)

            ' Table column i maps to grid column i - 1 because column 0 holds row labels. Columns
            ' are fixed at 50 wide and cannot be sorted, which keeps the stage order.
            For i = 1 To ncol

                D1.Columns.Add("COL" + CStr(i), S(0, i))
                D1.Columns(i - 1).Width = 50
                D1.Columns(i - 1).SortMode = DataGridViewColumnSortMode.NotSortable
            Next

            ' One buffer is reused for every row. Rows.Add copies the values into new cells, so
            ' overwriting SS on the next row does not change rows already added.
            Dim SS(ncol - 1) As String

            For r1 As Integer = 1 To nrow

                For c1 As Integer = 1 To ncol

                    i = c1 - 1
                    SS(i) = S(r1, c1)
                Next

                D1.Rows.Add(SS)
                ' Table row r1 lands in grid row r1 - 1, so the units row is the first grid row
                ' and carries the header "Units".
                D1.Rows(r1 - 1).HeaderCell.Value = S(r1, 0)
            Next
        Catch ex As Exception

        End Try

        ' Once filled, the row header column is narrowed and the user can no longer add, delete or
        ' reorder rows or columns.
        D1.RowHeadersWidth = 80
        D1.AllowUserToAddRows = False
        D1.AllowUserToDeleteRows = False
        D1.AllowUserToOrderColumns = False
        Try
            nrow = S_BC.GetUpperBound(0)
            ncol = S_BC.GetUpperBound(1)

            For i = 1 To ncol

                D2.Columns.Add("COL" + CStr(i), S_BC(0, i))
                D2.Columns(i - 1).Width = 50
                D2.Columns(i - 1).SortMode = DataGridViewColumnSortMode.NotSortable
            Next

            Dim SS(ncol - 1) As String

            For r1 As Integer = 1 To nrow

                For c1 As Integer = 1 To ncol

                    i = c1 - 1
                    SS(i) = S_BC(r1, c1)
                Next

                D2.Rows.Add(SS)
                D2.Rows(r1 - 1).HeaderCell.Value = S_BC(r1, 0)
            Next
        Catch ex As Exception

        End Try

        D2.RowHeadersWidth = 80
        D2.AllowUserToAddRows = False
        D2.AllowUserToDeleteRows = False
        D2.AllowUserToOrderColumns = False
    End Sub


    ''' <summary>
    ''' For each elevation in MyW.EL, finds the wall's horizontal extent and takes the total
    ''' vertical stress just beyond both faces for stage MyN. The effective stress is then the total
    ''' minus the stored water pressure. The left water level is taken at the wall instance X and
    ''' the right one at the first right-surface point. The left surface elevation is the last
    ''' left-surface point and the right one is the first right-surface point.
    ''' </summary>
    Public Sub RT_Wall_RecalSVE_BaseCustomLine(ByRef R As RT_Wall, ByRef MyW As WallResults, ByRef MySoils() As Soil, ByRef MyN As Integer, ByRef ST As Stage,
                                               ByRef DS As DesignSection, ByRef Windex As Integer, ByRef MyWinst As WallInstance, ByRef P3 As Project3D_Deep)

        Dim i As Integer
        Dim Nelev As Integer
        Nelev = MyW.EL.GetUpperBound(0)
        Dim xBott As Double
        Dim xTop As Double
        Dim MySL As SurfaceLine
        Dim WAT_R As Double
        Dim WAT_L As Double
        Dim SurfElevL As Double
        Dim SurfElevR As Double

        Dim Ncode As Integer

        WAT_L = Water_EL(MyN, MyWinst.X, DS, Ncode)
        WAT_R = Water_EL(MyN, ST.SurfaceR(0).X, DS, Ncode)
        SurfElevL = ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y
        SurfElevR = ST.SurfaceR(0).Y
        Dim MyBL As Boring
        Dim MyBR As Boring
        For i = 0 To Nelev
            Find_RT_Xlimits_AtEL(R, MyW.EL(i), xBott, xTop)
            ' Stepping 0.01 length units outside the wall limits takes the stresses just beyond
            ' the concrete. If the wall spans 2 to 5 at this elevation, stresses are taken at 1.99
            ' and 5.01. The left side is taken no further right than the wall X, where the left
            ' surface ends (the faces of a block stack set back from its top lie right of it).
            xBott = Math.Min(xBott, MyWinst.X) - 0.01
            xTop = xTop + 0.01


            ' A fresh SurfaceLine per elevation builds the left and right equivalent borings at
            ' the stepped positions, each with its own side's surface elevation. Each boring is
            ' then handed to SVE_BASE for that same side.
            MySL = New SurfaceLine
            MySL.GenerateEquivalentBoringAtX_SpecificEL(MyN, xBott, DS, MyBL, MySoils, SurfElevL)
            MySL.GenerateEquivalentBoringAtX_SpecificEL(MyN, xTop, DS, MyBR, MySoils, SurfElevR)
            MyW.SvTL(i, MyN) = SVE_BASE(MyN, xBott, MyW.EL(i), WAT_L, 0.0#, ST, MyBL, MyWinst, True, DS.ProjectInfo.UnitSystem, MySoils, DS, True, P3)

            ' WpresL and WpresR must already hold this elevation and stage. A total stress of 120
            ' with a water pressure of 40 gives 80.
            MyW.SvL(i, MyN) = MyW.SvTL(i, MyN) - MyW.WpresL(i, MyN)
            MyW.SvTR(i, MyN) = SVE_BASE(MyN, xTop, MyW.EL(i), WAT_R, 0.0#, ST, MyBR, MyWinst, True, DS.ProjectInfo.UnitSystem, MySoils, DS, True, P3)
            MyW.SvR(i, MyN) = MyW.SvTR(i, MyN) - MyW.WpresR(i, MyN)
        Next
    End Sub

    ''' <summary>
    ''' Returns the uplift force per unit length from a difference in water level across the base
    ''' and sets MtidalUplift to its moment about Xc. The base elevation is R.y(0), and the triangle
    ''' starts at R.x(0) with width R.B. When left is higher, say levels 5 and 3, B = 6, water unit
    ''' weight 10 and ConvG 1: Mult is 1 and the force is 60. The force acts at x(0) + 2 and gives a
    ''' moment of 60 about Xc = x(0) + 3.
    ''' </summary>
    Public Function CALC_RT_WALL_TidalUpliftAndMoment(ByRef MyN As Integer, ByRef ST As Stage, ByRef R As RT_Wall, ByRef DS As DesignSection, ByRef Xc As Double, ByRef MtidalUplift As Double) As Double

        ' Returns the unbalanced head resilting in a tidal lift, N the Moment about Xc
        Dim B As Double
        B = R.B
        MtidalUplift = 0.0#
        Dim xbott As Double
        Dim WAT_L As Double
        Dim WAT_R As Double
        Dim Ncod As Integer
        Dim Hd As Double ' pressure head difference
        Dim Hw As Double ' weight of water
        Dim Xhw As Double
        Dim Mult As Double
        xbott = R.y(0)
        WAT_L = Water_EL(MyN, ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).X, DS, Ncod)
        WAT_R = Water_EL(MyN, ST.SurfaceR(0).X, DS, Ncod)
        ' Equal levels return at once, with MtidalUplift already zeroed.
        If WAT_L = WAT_R Then Return 0.0#
        If WAT_L >= xbott And WAT_R >= xbott Then
            If WAT_L > WAT_R Then
                Hd = (WAT_L - WAT_R)
                Hw = 0.0#
                Xhw = R.x(0) + B / 3.0#
            Else
                ' When the right level is higher, the difference stays negative. The force and its
                ' moment are therefore negative, and the centroid sits at two thirds of B from
                ' x(0).
                Hw = (WAT_L - WAT_R)
                Hd = 0.0#
                Xhw = R.x(0) + 2.0# * B / 3.0#
            End If
            Mult = 0.5 * (Hd + Hw)
            Hd = Mult * B * DS.Staging(0).Water.g * DS.ProjectInfo.ConvG
            ' The lever arm is an absolute distance, so the moment's sign follows the force.
            MtidalUplift = Math.Abs(Xc - Xhw) * Hd
            Return Hd
        Else
            Return 0.0#
        End If
    End Function
    ''' <summary>
    ''' Writes base pore pressures for stage MyN into up(j, MyN) of every face line flagged
    ''' IsAtBot(0). Edge pressures H1 at x(0) and H2 at x(0) + B are head above the base times water
    ''' unit weight and ConvG, clamped at zero. With levels 4 and 2, base 0 and unit weight 10,
    ''' these are 40 and 20. Each point is passed to Find_VALinBetweenX with its x and the two edge
    ''' pairs. Equal levels or both levels below the base exit early and leave up unchanged.
    ''' </summary>
    Public Sub Calc_RT_wall_PlaceBasePressureHydrostatic(ByRef MyN As Integer, ByRef R As RT_Wall, ByRef ST As Stage, ByRef DS As DesignSection)
        ' for each node at the base....
        Dim xbott As Double
        Dim WAT_L As Double
        Dim WAT_R As Double
        Dim Ncod As Integer
        Dim H1 As Double
        Dim H2 As Double
        Dim xa As Double
        Dim xb As Double


        xbott = R.y(0)
        WAT_L = Water_EL(MyN, ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).X, DS, Ncod)
        WAT_R = Water_EL(MyN, ST.SurfaceR(0).X, DS, Ncod)
        If WAT_L = WAT_R Then Exit Sub

        H1 = Math.Max(WAT_L - xbott, 0.0#) * DS.Staging(0).Water.g * DS.ProjectInfo.ConvG
        H2 = Math.Max(WAT_R - xbott, 0.0#) * DS.Staging(0).Water.g * DS.ProjectInfo.ConvG
        If H1 = 0.0# And H2 = 0.0# Then Exit Sub

        ' generic case WAT>BASE


        xa = R.x(0)

        ' Compute for each base node the uw value

        xb = xa + R.B
        ' Each line has its own Try, so a line with missing flags or arrays is skipped and the
        ' remaining lines still get pressures.
        For i As Integer = 0 To R.RL.GetUpperBound(0)
            Try
                If R.RL(i).IsAtBot(0) Then
                    For j As Integer = 0 To R.RL(i).up.GetUpperBound(0)
                        R.RL(i).up(j, MyN) = Find_VALinBetweenX(R.RL(i).xp(j), xa, H1, xb, H2)
                    Next

                End If
            Catch ex As Exception
                i = i
            End Try

        Next

    End Sub

    ''' <summary>
    ''' Acts only on RT walls that are inclined with a nonzero BetaWall. For each elevation it
    ''' replaces NaN in the four face pressure series for stage MyN with 0, since any later sum
    ''' including NaN would also be NaN.
    ''' </summary>
    Public Sub RT_Wall_SetNanToZero(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef W As WallInstance)

        If W.UseRT_Wall = True Then
            If W.WallIsInclined And Not (W.BetaWall = 0.0#) Then

                Dim Nel As Integer = MyW.EL.GetUpperBound(0)


                For i As Integer = 0 To Nel

                    If Double.IsNaN(MyW.SpLJ(i).R(MyN)) Then MyW.SpLJ(i).R(MyN) = 0.0#
                    If Double.IsNaN(MyW.SpLI(i).R(MyN)) Then MyW.SpLI(i).R(MyN) = 0.0#
                    If Double.IsNaN(MyW.SpRI(i).R(MyN)) Then MyW.SpRI(i).R(MyN) = 0.0#
                    If Double.IsNaN(MyW.SpRJ(i).R(MyN)) Then MyW.SpRJ(i).R(MyN) = 0.0#

                Next


            End If
        End If

    End Sub

    Partial Public Class RT_Wall
        Public Name As String
        Public H As Double
        ''' <summary>
        ''' Base width. The pressure and uplift routines measure it from x(0).
        ''' </summary>
        Public B As Double
        ' faces
        Public UseBackSlope As Boolean

        Public UseFrontSlope As Boolean

        'BASE
        Public Xs As Double
        Public Ys As Double
        Public Ts As Double
        Public UseKey As Boolean
        Public Xk As Double  ' offset of the key in the FRONT side - width of the key
        Public Yk As Double  ' ofsset of the key in the front side - depth of the key

        Public Tk As Double

        ' HEEL

        Public Xh As Double

        Public Th As Double

        ' Top
        Public Xt As Double

        Public Tt As Double ' only vertical variations allowed on the top

        ''' <summary>
        ''' Outline points of the wall section. Point 0 is used as the base's left corner and base
        ''' elevation, and FindMinX, FindMaxX and FindXcenter scan x.
        ''' </summary>
        Public x() As Double
        Public y() As Double
        ''' <summary>
        ''' Face lines with xp and yp points, the IsAtBot flags and the up pressure array indexed by
        ''' point and stage.
        ''' </summary>
        Public RL() As RT_Line

        ' Rebars
        Public REB_Use() As Boolean
        ''' <summary>
        ''' REB_S, REB_C and REB_Ast are parallel to REB and are indexed with REB's bounds during
        ''' unit conversion.
        ''' </summary>
        Public REB() As Rebar
        Public REB_S() As Double    ' Spacing
        Public REB_C() As Double    ' CONCRETE COVER
        ''' <summary>
        ''' A count, so unit conversion leaves it unscaled.
        ''' </summary>
        Public REB_N() As Double    ' NUMBER OF REBAR per spacing( e g 2, alternating layers
        Public REB_Ast() As Double  ' distribute Ast along width
        Public REB_Shrink As Rebar  ' Shrinkage and steel reinforcement
        Public REB_ShrinkS As Double
        Public REB_ShrinkAS As Double ' required steel are per APPLICABLE code
        Public REB_ShrX() As RT_ShrinkageRline
        ' locations of various key nodes

        Public iTopL As Integer  ' node in the back side for the External Top side if only concrete is used
        Public iTopR As Integer
        Public IboTR As Integer
        Public iKey1 As Integer
        Public iKey2 As Integer
        Public UseStem As Boolean
        Public UseToe As Boolean
        Public UseHeel As Boolean
        Public DrainBackFace As Boolean

        Public UseDriveAtBackEdge As Boolean

        Public Mtoe() As Double
        Public Mheel() As Double
        Public Vtoe() As Double
        Public Vheel() As Double
        Public McapHeel() As Double
        Public MCapToe() As Double
        Public VcapHeel() As Double
        Public VcapToe() As Double

        Public AsShrinkageMin As Double
        Public nRshrink As Integer
        ' Capacity results
        Public Mres() As Double
        Public Mdr() As Double
        Public FXdr() As Double
        Public FXres_SUP() As Double
        Public FXres() As Double
        Public FXres_Key() As Double
        Public FXres_Piles() As Double

        Public BaseShear() As Double
        Public Nres() As Double
        Public Nrbase() As Double
        Public Wwall As Double
        Public tBase() As Double
        Public Qmax() As Double
        Public QbaseMax() As Double
        Public QbaseMin() As Double
        Public Nc() As Double
        Public Nq() As Double
        Public Ng() As Double
        Public Fcs() As Double
        Public Fqs() As Double
        Public Fgs() As Double
        Public Fcd() As Double
        Public Fqd() As Double
        Public Fgd() As Double
        Public Fci() As Double
        Public Fqi() As Double
        Public Fgi() As Double

        Public Mres_FU() As Double
        Public Nrbase_FU() As Double
        Public Qmax_FU() As Double
        Public Wsoil() As Double
        Public ConcMatIndex As Integer
        Public ConcSteelIndex As Integer
        Public UseGFRP As Boolean
        Public GFRPmatIndex As Integer
        Public Type As Integer

        ''' <summary>
        ''' Holds per-stage result arrays indexed by stage number, which RT_wall_GenerateResultTable
        ''' reads.
        ''' </summary>
        Public MyResults As RT_Wall_Results
        Public MyBlockResults() As BlockStageGroupResults
        Public SpaceH As Double 'Horiz. spacing of header blocks
        Public WidthH As Double 'Width of header blocks

        Public Spass As Double
        Public Sact As Double
        Public useUserPTS As Boolean
        Public UserPT As New List(Of Dpoint)

        Public GeneralType As Integer ' 0 - gravity wall, 1 -  pier, 2- Abutment, 3 = QuayWall, 4 = Segmental block wall - nonreinforced
        Public Const Type_GravityWall As Integer = 0
        Public Const Type_Pier As Integer = 1
        Public Const Type_Abutment As Integer = 2
        Public Const Type_QuayWall As Integer = 3
        Public Const Type_SegmentalBlock As Integer = 4
        Public Piles As New List(Of FootingPile)
        Public PilesAreFixed As Boolean

        ' END piles

        Public AbutmentWidth As Double
        'quay wall options
        Public InfillZones As New List(Of InfillZone)
        ' default values
        Public Quay_Nx As Integer = 3
        ''' <summary>
        ''' These defaults are in whatever length unit the wall is in, and ModifyUnits_RetainingWall
        ''' converts the thicknesses with the rest.
        ''' </summary>
        Public Quay_Ny As Integer = 6
        Public Quay_TwallExternal As Double = 4.0#
        Public Quay_TwallInternal As Double = 3.0#
        Public Quay_Tceiling As Double = 3.0#
        Public Quay_Tfloor As Double = 3.0#

        ' piers
        Public UseCap As Boolean
        Public h1_cap As Double = 3.0#
        Public h2_cap As Double = 3.0#
        Public L1_cap As Double = 10.0#
        Public L2_cap As Double = 5.0#
        Public CopeTop As Boolean
        Public Hcope As Double
        ''' <summary>
        ''' Left unchanged by ModifyUnits_RetainingWall, unlike the cap lengths.
        ''' </summary>
        Public AngleCope As Double = 45.0#

        Public Blocks As New List(Of MOD_SegmentalBlock.SegmentalBlock)
        ''' <summary>
        ''' Only the name is set. The geometry, rebar and face arrays stay Nothing until filled,
        ''' which the Try blocks in unit conversion tolerate.
        ''' </summary>
        Public Sub New()
            Name = "New Gravity Wall"

        End Sub

        Public Function FindMaxX() As Double
            Return Array_FindMax(x)
        End Function
        Public Function FindMinX() As Double
            Return Array_FindMin(x)
        End Function
        ''' <summary>
        ''' Midpoint of the outline's horizontal extent, so xmin 2 and xmax 8 give 5.
        ''' </summary>
        Public Function FindXcenter() As Double
            Dim xmin As Double = FindMinX()
            Dim xmax As Double = FindMaxX()
            Return 0.5 * (xmin + xmax)
        End Function
    End Class

End Module
