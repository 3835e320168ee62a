Option Strict Off
Option Explicit On
Imports System.Windows.Forms
Partial Module MOD_Surcharges
    '**************************************************************************
    '****** Uniform surcharge, in general
    '**************************************************************************

    '*********************
    '*****  TECPLOT
    '*********************
    Sub UniformSurcharge_Draw_SpecifiedX1X2(ByRef MyN1 As Integer, ByRef g As Graphics, ByRef MySU As UniformAreaSurcharge, ByRef Yint As Double, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As GraphSetting, ByVal MyI As ProjectInformation, ByVal SCLload As Double, ByRef MyFont As Font, ByRef x1 As Double, ByRef x2 As Double)
        'this version allows x1 and x2 to define the length of surcharge in xSect local coordinates
        'MyN1... Calc stage
        'g ....... graph window
        'MySU.... surcharge class containing data for the surcharge(s) being drawn
        'Yint.... not used
        'Xo...... screen coord of x origin
        'Yo...... screen coord of y origin
        'MyG..... the particular graph being presently drawn
        'MyI..... Project
        'SCLload   the scale factor for displaying the surcharge
        Dim ii, i1, i2, I, K, Q, P, n As Integer
        Dim ScrnY As Integer
        Dim qSCL As Double
        Dim LBL$()
        Dim LBLindex As Integer
        Dim MyF As Pen
        Dim Redbrush As SolidBrush
        Dim ScaleX As Double
        Dim ScaleY As Double

        'for surcharge
        Dim nLbl As Integer
        Dim SCLqx As Single
        Dim DRAWscl As Integer

        DRAWscl = 8
        qSCL = SCLload 'scale factor so that the painted surcharge is scaled

        LBLindex = 8 'segment spacing in the paintbrush function
        ScaleX = MyG.ScaleX
        ScaleY = MyG.ScaleY

        Dim XaxisP As Integer
        Dim XaxisQ As Integer
        Dim XaxisO As Double
        Dim YaxisO As Double
        Dim j As Integer = 0
        Dim V As Double
        Dim qText As Double


        '*******************************************************************************************

        Dim abortTF As Boolean
        Dim iU As Integer
        'Set up coordinate system
        iU = Math.Min(MyN1, MySU.IsActive.GetUpperBound(0))
        '*******************************************************************************************
        Dim iW As Integer
        Dim jW As Integer
        Dim Xint(1) As Double
        Xint(0) = x1
        Xint(1) = x2
        If Xint.GetUpperBound(0) < 1 Then Exit Sub '*********************************************
        abortTF = False
        ' A surcharge whose elevation is outside [Ymin, Ymax) is not drawn. Exactly Ymax counts as
        ' outside.
        If MySU.Z(iU) >= MyG.Ymax Or MySU.Z(iU) < MyG.Ymin Then Exit Sub
        iW = Xint.GetUpperBound(0) '*******************************************************************

        ' Skips the drawing when both ends lie past the same X limit of the graph.
        If Xint(0) <= MyG.Xmin And Xint(iW) <= MyG.Xmin Then Exit Sub
        If Xint(0) >= MyG.Xmax And Xint(iW) >= MyG.Xmax Then Exit Sub

        If MyG.ReverseX = False Then
            XaxisP = 1
            XaxisO = MyG.Xmin
        Else
            XaxisP = -1
            XaxisO = MyG.Xmax
        End If

        If MyG.ReverseY = False Then
            XaxisQ = 1
            YaxisO = MyG.Ymin
        Else
            XaxisQ = -1
            YaxisO = MyG.Ymax
        End If

        MyF = New Pen(Color.DimGray)
        Redbrush = New SolidBrush(Color.Red)
        MyF.Width = 1.0!

        ' This maps model X to screen X from the graph origin. For example, Xmin = 0, ScaleX = 20,
        ' Xo = 50 and x = 3 give 110. ReverseX measures from Xmax with the sign flipped.
        n = CInt(Xo + (Xint(0) - XaxisO) * XaxisP * ScaleX) 'initialize the screen X,Y coordinates
        ScrnY = CInt(Yo + (MySU.Z(iU) - YaxisO) * XaxisQ * ScaleY)
        MyF.Color = MySU.MyColor
        '************************
        If MySU.IsActive(iU) = True Then
            MyF.Color = MySU.MyColor
            MyF.Width = 2.0
            MyF.DashStyle = Drawing2D.DashStyle.Solid
            Redbrush.Color = Color.DimGray

        Else
            MyF.Color = Color.DimGray
            MyF.Width = 1.0
            MyF.DashStyle = Drawing2D.DashStyle.Dash
        End If


        '************************
        qText = Math.Round(MySU.qZ(iU), 3)
        ' qZ is rounded to 3 decimals before scaling, so the drawn height matches the printed
        ' label.
        V = Math.Round(MySU.qZ(iU), 3) * qSCL


        ' Q is the top edge of the load block, V pixels above the surcharge line because GDI+ Y
        ' grows downward. For example, qZ = 2.5 and qSCL = 10 put Q 25 pixels above ScrnY.
        Q = CInt(ScrnY - V)

        ' Xint holds start/end pairs, so each pass draws one segment between Xint(I) and
        ' Xint(I+1).
        For I = 0 To Xint.GetUpperBound(0) Step 2
            n = CInt(Xo + (Xint(I) - XaxisO) * XaxisP * ScaleX)
            K = CInt(Xo + (Xint(I + 1) - XaxisO) * XaxisP * ScaleX)

            DrawLeader(g, n, ScrnY, V, Math.PI / 2, DRAWscl, 0, qText, MyF, MyFont)
            DrawLeader(g, K, ScrnY, V, Math.PI / 2, DRAWscl, 0, qText, MyF, MyFont)

            ' Arrows are always drawn at both ends. Spans wider than 50 pixels also get arrows
            ' every 50 pixels, starting from the left end.
            If Math.Abs(K - n) > 50 Then 'Make a smaller spacing between arrows
                For j = Math.Min(n, K) To Math.Max(n, K) Step 50
                    DrawLeader(g, j, ScrnY, V, Math.PI / 2, DRAWscl, 0, qText, MyF, MyFont)
                Next
            End If
            g.DrawLine(MyF, n, Q, K, Q)
            g.DrawLine(MyF, n, ScrnY, K, ScrnY)
        Next
        MyF.Dispose()
        Redbrush.Dispose()
    End Sub

    Sub UniformSurcharge_PlaceToWall(ByRef MyN1 As Integer, ByRef U As UniformAreaSurcharge, ByRef ST As Stage, ByRef MyW As WallResults, ByRef Windex As Integer, ByRef MyU As Integer, ByRef tempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, ByRef MyIndex As Integer, ByRef DS As DesignSection, ByRef DR_Side As Integer, ByRef EchoString As String, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef P3 As Project3D_Deep)
        'used to place uniform surcharges to a wall
        Dim I As Integer
        Dim i1 As Integer
        Dim i2 As Integer
        Dim i3 As Integer
        Dim Xproject() As Double
        Dim Yproject() As Double
        Dim qX() As Double
        Dim qY() As Double
        Dim NU() As Double
        Dim NV() As Double
        Dim EL() As Double
        Dim MyU1 As Integer
        Dim Fac As Double
        Dim ElevP As Double
        Dim ElevQ As Double
        Dim xWall As Double
        Dim yWall As Double
        Dim xSect As Double
        Dim DRsign As Integer
        Dim DS_Index As Integer

        Dim W As Double
        Dim y As Double
        Dim QR As Double = 1.0
        Dim abortC As Boolean
        Dim ABConfac As Double = 1.0
        abortC = False
        If True Then
            'make sure that Windex is either = to U.Windex, or that a default value has not been set yet.
            If Windex = U.Windex Or U.Windex = -1 Then
            Else
                Exit Sub 'abort the subroutine
            End If
        End If
        Dim ii As Integer
        ii = Math.Min(MyN1, U.IsActive.GetUpperBound(0))
        'If the surcharge is not active, exit sub
        If U.IsActive(ii) = False Then Exit Sub
        '****************************************************
        Dim ElevationL As Double = Math.Min(ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y, U.Z(ii))
        Dim ElevationR As Double = Math.Min(ST.SurfaceR(0).Y, U.Z(ii))

        Dim SurchargeLoadFactor As Double
        SurchargeLoadFactor = 1.0
        SurchargeLoadFactor = LoadFactor_UniformAreaSurcharge(ii, U, MyIndex, DS, ST, tempUserCode, SoilCase1, EchoString, DR_Side, UseStandardFactorB, StandardFactor)
        ' The design load factor is scaled by the stage's elastic-load multiplier.
        SurchargeLoadFactor *= ST.mElasticLoads '11/21/2022

        Fac = 1.0
        Dim nX As Integer = 5 'default number of segments
        ' The segment length stays 1.0 for MyU below 2. Otherwise it is 0.25 converted from unit
        ' set 1 into the current unit set.
        If MyU >= 2 Then Fac = 0.25 * UnitConvert(1).L / UnitConvert(MyU - 1).L

        '****************************** U is applied * Cos(theta)*************************************
        '*** if the wall X occurs earlier than the user global X, an iterative process is applied

        '****************************************  It applies uniform loads to the WALL!
        'Note uniform surcharge based on XSection Coordinates, but WALL place on global coordinates

        '******* Transform points of Design Section Local Coordinates to this same location, but in DS global coordinates
        Dim XU(0) As Double
        Dim YU(0) As Double
        XU(0) = U.X(0)
        YU(0) = U.Y(0)
        xWall = MyW.x
        yWall = MyW.y
        ' For an angled design section, wall positions after the first are moved along the section
        ' angle. The surcharge point is rotated by minus that angle about the first-stage wall.
        If DS.AngleFromY <> 0.0 Then
            If Windex > 0 Then
                xWall = DS.Staging(0).MyWall.X + (MyW.x - DS.Staging(0).MyWall.X) * Math.Cos(RAD(DS.AngleFromY))
                yWall = DS.Staging(0).MyWall.Y + (MyW.x - DS.Staging(0).MyWall.X) * Math.Sin(RAD(DS.AngleFromY))
            End If

            Rotate_Coordinates(XU(0), YU(0), DS.Staging(0).MyWall.X, DS.Staging(0).MyWall.Y, -RAD(DS.AngleFromY))
        End If


        Try
            ' The side is chosen from the surcharge's first outline point only. At or left of the
            ' wall X it acts from the left (DRsign -1). Otherwise it acts from the right, and the
            ' position is moved across the wall section width.
            If XU(0) <= MyW.x Then
                'the uniform load covers the wall, find elev where iw force = 0.0
                'find surcharges closest to the wall
                'find the wall elevation just below eliw = 0.0
                i3 = Find_iAtEL(MyW, ElevationL)
                xSect = xWall
                DRsign = -1
            Else
                'the uniform load covers the backfill, find elev where iw force = 0.0
                'find surcharges closest to the wall
                'find the wall elevation just below eliw = 0.0
                i3 = Find_iAtEL(MyW, ElevationR) 'find the wall elevation just below eliw = 0.0
                If DS.AngleFromY = 0.0 Then
                    xSect = MyW.x + DS.GetWallSection(Windex, P3).GetSectionWidth()
                Else
                    xSect = xWall + DS.GetWallSection(Windex, P3).GetSectionWidth() * Math.Cos(RAD(DS.AngleFromY))
                    yWall += DS.GetWallSection(Windex, P3).GetSectionWidth() * Math.Sin(RAD(DS.AngleFromY))
                End If
                DRsign = +1
            End If

            ' If the start node is at or past the last wall node, nothing lies below to load.
            If i3 >= MyW.QpresI.GetUpperBound(0) Then Exit Sub
            ' There are i2+1 nodes, from i3 down to the last node. For example, with 40 as the
            ' upper bound and i3 = 30, there are 11 nodes.
            i2 = MyW.QpresI.GetUpperBound(0) - i3

            ReDim qX(i2)
            ReDim qY(i2)
            ReDim NU(i2)
            ReDim NV(i2)
            ReDim EL(i2)
            ReDim Xproject(i2)
            ReDim Yproject(i2)
            'Populate the wall with uniform load that considers class2 boundary conditions

            For I = 0 To i2
                'graph coordinates for this one stage
                i1 = I + i3
                EL(I) = MyW.EL(i1)
                Xproject(I) = xSect
                Yproject(I) = yWall
                NU(I) = MyW.nPoissonI(i1)
                NV(I) = MyW.nPoissonJ(i1)
            Next I
            ' The I-side and J-side pressures come from the same projected points and differ only
            ' in the Poisson ratios passed.
            CALC_UniformAreaSurchargeQx(ii, qX, Xproject, Yproject, EL, NU, U, Fac, nX, SurchargeLoadFactor, RAD(DS.AngleFromY))
            CALC_UniformAreaSurchargeQx(ii, qY, Xproject, Yproject, EL, NV, U, Fac, nX, SurchargeLoadFactor, RAD(DS.AngleFromY))


            ' Loads that come out negative are dropped, so a surcharge never pulls on the wall.
            ' Left-side loads are kept positive and right-side loads are negated, so the two sides
            ' push the wall in opposite directions.
            For I = 0 To i2
                i1 = I + i3
                If DRsign = -1 Then
                    qX(I) = Math.Max(qX(I), 0.0#)
                    qY(I) = Math.Max(qY(I), 0.0#)
                ElseIf DRsign = +1 Then
                    qX(I) = -Math.Max(qX(I), 0.0#)
                    qY(I) = -Math.Max(qY(I), 0.0#)
                End If
                ' This adds to the existing stage column MyN1, so several surcharges sum at each
                ' node. The caller must clear the column before the first surcharge is placed.
                MyW.QpresI(i1, MyN1) += qX(I)
                MyW.QpresJ(i1, MyN1) += qY(I)
            Next I

        Catch EX As Exception
        End Try

    End Sub

    Public Sub UniformSurcharge_PlaceToWallBLDG(ByRef MyN1 As Integer, ByRef U As UniformAreaSurcharge, ByRef ST As Stage, ByRef MyW As WallResults, ByRef MyU As Integer, ByVal LoadFactorM As Double, ByRef MyWi As WallInstance, ByRef THETAdeg As Double)
        'used to place uniform surcharges to a wall
        'NOTE: this SUB IS only for use with LOCALWALL BASED CALCS ( NOT DS BASED).
        Dim I As Integer
        Dim i1 As Integer
        Dim i2 As Integer
        Dim i3 As Integer
        Dim Xproject() As Double
        Dim Yproject() As Double
        Dim qX() As Double
        Dim qY() As Double
        Dim NU() As Double
        Dim NV() As Double
        Dim EL() As Double
        Dim MyU1 As Integer
 
        Dim ElevP As Double
        Dim ElevQ As Double
        Dim xWall As Double
        Dim yWall As Double
        Dim xSect As Double
        Dim DRsign As Integer
       
        Dim W As Double
        Dim y As Double
        Dim QR As Double = 1.0
        Dim ii As Integer
        ii = Math.Min(MyN1, U.IsActive.GetUpperBound(0))
        'If the surcharge is not active, exit sub
        If U.IsActive(ii) = False Then Exit Sub
        '*******************************************************************************************
        'Set up coordinate system
        Dim abortC As Boolean
        Dim ABConfac As Double = 1.0
        abortC = False
        '****************************************************
        Dim ElevationL As Double = Math.Min(ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y, U.Z(ii))
        Dim ElevationR As Double = Math.Min(ST.SurfaceR(0).Y, U.Z(ii))

        Dim Fac As Double
        ' LoadFactorM is passed ByVal, so this scaling does not reach the caller.
        LoadFactorM *= ST.mElasticLoads '11/21/2022
        Fac = 1.0
        Dim nX As Integer = 5 'default number of segments
        If MyU >= 2 Then Fac = 0.25 * UnitConvert(1).L / UnitConvert(MyU - 1).L

        '****************************** U is applied * Cos(theta)*************************************
        '*** if the wall X occurs earlier than the user global X, an iterative process is applied

        '****************************************  It applies uniform loads to the WALL!
        'Note uniform surcharge based on XSection Coordinates, but WALL place on global coordinates

        '******* Transform points of Design Section Local Coordinates to this same location, but in DS global coordinates

        Try
            'transform user coordinates from the BLDG defined coordinates to the design section based coordinates
            '                       BUT NOTE, UNIFORM SURCHARGE IS ONLY WORRIED ABOUT THE X coordinate, not preservation of distance
            Dim XU() As Double
            Dim YU() As Double
            Dim THETArad As Double
            ' Only the X offset matters here. With THETAdeg nonzero, the first outline point is
            ' transformed about the wall instance before the side test.
            Dim XoffsetToPlace As Double = U.X(0)
            If THETAdeg <> 0.0 Then
                ReDim XU(0)
                ReDim YU(0)
                XU(0) = U.X(0)
                YU(0) = U.Y(0)
                Mod_Math.TransformCoordinatesXref(XU, YU, MyWi.X, MyWi.Y, THETAdeg, False)
                XoffsetToPlace = XU(0)
            End If

            If XoffsetToPlace <= MyW.x Then
                'the uniform load covers the wall, find elev where iw force = 0.0
                'find surcharges closest to the wall
                'find the wall elevation just below eliw = 0.0
                i1 = Find_iAtEL(MyW, ElevationL) 'find the wall elevation just below eliw = 0.0
                xSect = MyW.x
                DRsign = -1
            Else
                'the uniform load covers the backfill, find elev where iw force = 0.0
                'find surcharges closest to the wall
                'find the wall elevation just below eliw = 0.0
                i1 = Find_iAtEL(MyW, ElevationR) 'find the wall elevation just below eliw = 0.0
                ' On the right side, the evaluation X is the wall instance X plus its width.
                xSect = MyWi.X + MyWi.W() 'herewe pick up the X coordinate along the BLDG.
                DRsign = +1
            End If

            If i1 >= MyW.QpresI.GetUpperBound(0) Then Exit Sub


            Dim THeTArdn As Double
            THeTArdn = RAD(THETAdeg) 'in radians

            i2 = MyW.QpresI.GetUpperBound(0) - i1
            ReDim qX(i2)
            ReDim qY(i2)
            ReDim NU(i2)
            ReDim NV(i2)
            ReDim EL(i2)
            ReDim Xproject(i2)
            ReDim Yproject(i2)
            'Populate the wall with uniform load that considers class2 boundary conditions

            For I = 0 To i2
                'graph coordinates for this one stage
                i3 = I + i1
                EL(I) = MyW.EL(i3)
                Xproject(I) = xSect
                Yproject(I) = MyW.y
                NU(I) = MyW.nPoissonI(i3)
                NV(I) = MyW.nPoissonJ(i3)
            Next I
            ' The I-side and J-side pressures come from the same projected points and differ only
            ' in the Poisson ratios passed.
            CALC_UniformAreaSurchargeQx(ii, qX, Xproject, Yproject, EL, NU, U, Fac, nX, LoadFactorM, THeTArdn)
            CALC_UniformAreaSurchargeQx(ii, qY, Xproject, Yproject, EL, NV, U, Fac, nX, LoadFactorM, THeTArdn)


            ' Uses the same sign rule as UniformSurcharge_PlaceToWall: negative results are
            ' dropped, and right-side loads are negated before being added to stage column MyN1.
            For I = 0 To i2
                i3 = I + i1
                If DRsign = -1 Then
                    qX(I) = Math.Max(qX(I), 0.0#)
                    qY(I) = Math.Max(qY(I), 0.0#)
                ElseIf DRsign = +1 Then
                    qX(I) = -Math.Max(qX(I), 0.0#)
                    qY(I) = -Math.Max(qY(I), 0.0#)
                End If
                MyW.QpresI(i3, MyN1) += qX(I) '11/22/2022
                MyW.QpresJ(i3, MyN1) += qY(I) '11/22/2022
            Next I

        Catch EX As Exception
        End Try

    End Sub

    Public Function Detect_UniformSurcharge_AtXYZ(ByRef U As UniformAreaSurcharge, ByVal MyN1 As Integer, ByVal X As Double, ByVal Z As Double, ByRef Yint As Double, ByRef MyU As Integer) As Boolean
        'Yint ..... returns with a Grade or a Soil Code
        Dim J As Integer
        Dim K As Integer
        Dim ii As Integer
        Dim Zmin As Double
        Dim Zmax As Double
        Dim TestVal As Double
        Dim e As Double = 1.0 'default - initialize
        Dim Xint() As Double
        Dim yPath() As Double
        Dim I As Integer
        Dim IsIntGood As Boolean
        Dim Tfac As Double 'tolerance factor
        ' The elevation tolerance is 1.0 for MyU below 2 and 0.3 for MyU = 2. Above 2, it is 0.3
        ' converted from unit set 1.
        If MyU = 2 Then
            e = 0.3 'elevation difference
        ElseIf MyU > 2 Then
            e = 0.3 * UnitConvert(1).L / UnitConvert(MyU - 1).L
        End If
        '**************************
        Detect_UniformSurcharge_AtXYZ = False
        Try
            ii = Math.Min(MyN1, U.IsActive.GetUpperBound(0))
        Catch Ex As Exception
            'this is an abort
            GoTo ExitLine
        End Try

        ' Only points within ±e of the surcharge elevation are tested. For example, Z(ii) = 10 and
        ' e = 0.3 accept Z from 9.7 to 10.3.
        If Z > U.Z(ii) + e Or Z < U.Z(ii) - e Then Detect_UniformSurcharge_AtXYZ = False : GoTo ExitLine
        'IF the point in question (Z) is at an elevation of a uniform pressure, then check to see if x,z is within the pattern.
        Try
            ' The outline crossings at Yint come back in yPath and are read in pairs as covered X
            ' intervals.
            IsIntGood = Inter_ClosedPath_MultiYatX(U.Y, U.X, yPath, Yint, True, True)
        Catch EX As Exception
            IsIntGood = False
        End Try
        If IsIntGood = True Then
            I = yPath.GetUpperBound(0)
            ' Fewer than two crossings cannot form an interval, so the result is False.
            If I < 1 Then GoTo ExitLine
        End If
        ' Any exception in this loop, including one from unusable yPath data, leaves the result
        ' False.
        Try
            For K = 0 To I Step 2
                ' Interval ends are inclusive, so a point on the outline counts as inside.
                If X >= Math.Min(yPath(K), yPath(K + 1)) And X <= Math.Max(yPath(K), yPath(K + 1)) Then Detect_UniformSurcharge_AtXYZ = True : GoTo ExitLine
            Next K
        Catch EX As Exception
        End Try
ExitLine:
    End Function

    Public Function Detect_UniformSurcharges(ByRef U() As UniformAreaSurcharge, ByVal MyN1 As Integer, ByVal X As Double, ByVal Z As Double, ByRef Yint As Double, ByRef MyU As Integer) As Integer
        'calculate the intersection of a gridline at Z with grade U(.),
        'Yint ..... returns with a Grade or a Soil Code
        Dim I As Integer
        Dim Testbool As Boolean

        '**************************
        'Returns with the I of a GRADE (or surcharge index) that IS AT Z and X
        Detect_UniformSurcharges = -1

        ' Returns the first matching surcharge index, or -1 when none match or U is Nothing. Yint
        ' is passed through to every test unchanged by this loop.
        Try
            'check to see if this grade is continuous...
            For I = 0 To U.GetUpperBound(0)
                Testbool = Detect_UniformSurcharge_AtXYZ(U(I), MyN1, X, Z, Yint, MyU)
                If Testbool = True Then
                    Detect_UniformSurcharges = I
                    GoTo ExitLine
                End If
            Next I
        Catch Ex As Exception
            GoTo ExitLine
        End Try
ExitLine:
    End Function



    '**********************************************************************
    '**********************************************************************
    '************        POINT LOAD
    '**********************************************************************
    '**********************************************************************
    Sub PointLoad_Add(ByRef U() As PointLoad, ByRef MyN As Integer, ByRef Z1() As Double, ByRef X1 As Double, ByRef Y1 As Double)
        Dim a1 As Integer
        Dim a2 As Integer
        Dim GUI As Integer
        Dim I As Integer
        Dim P1 As Integer
        '**********************************************************************
        '***** point load, in general
        '**********************************************************************
        Try
            ' An unallocated array gives an upper bound of -1, so the first load added gets index
            ' 0.
            a2 = U.GetUpperBound(0)
        Catch Ex As Exception
            a2 = -1
        End Try
        '**********************
        Try
            a2 += 1
            ReDim Preserve U(a2)
            P1 = Z1.GetUpperBound(0)
            If a2 = 0 Then
                '************************************************************************
                'Initialize the struct if it is the first point load that is being added
                U(a2) = New PointLoad(MyN, "Point load " & CStr(a2))
            Else
                ' CopyTo is called on the previous load with the new entry as target. The name is
                ' set again afterwards so it carries its own index, for example "Point load 3" for
                ' the fourth load.
                U(a2) = New PointLoad(MyN, "Point load " & CStr(a2))
                U(a2 - 1).CopyTo(U(a2))
                U(a2).Name = "Point load " & CStr(a2)
            End If

        Catch Ex As Exception
        End Try
    End Sub
    Sub PointLoad_Delete(ByRef U() As PointLoad, ByRef MyN As Integer)
        '**********************************************************************
        '***** point load, in general
        '**********************************************************************
        Dim GUI As Integer
        Dim I As Integer
        Dim a2 As Integer
        Try
            a2 = U.GetUpperBound(0)
        Catch Ex As Exception
            a2 = -1
        End Try

        '**********************************************************************
        Try
            ' Deleting when only one load exists clears the whole array, whatever MyN is.
            If a2 = 0 Then
                '************************************************************************
                U = Nothing
            ElseIf a2 > 0 Then
                ' If MyN is greater than the last index, the loop below runs zero times and the
                ' last load is dropped.
                If a2 = MyN Then
                    ReDim Preserve U(a2 - 1)
                Else
                    'Shift everything below i down by 1
                    '********************************************************
                    For I = MyN + 1 To a2
                        U(I).CopyTo(U(I - 1))
                    Next I
                    ReDim Preserve U(a2 - 1)
                End If

            End If
        Catch Ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' This adds the lateral Boussinesq stress of one point load at each point into qX. The caller
    ''' must size and zero qX, and Y, Z and v must be at least as long as X.
    ''' </summary>
    Sub CALC_PointLoadQx(ByRef MyN1 As Integer, ByRef qX() As Double, ByRef X() As Double, ByRef Y() As Double, ByRef Z() As Double, ByRef v() As Double, ByRef U As PointLoad, ByRef LF As Double)
        'calculate Qx for the surcharge member provided for point points X(.),Y(.),Z(.) que
        Dim I As Integer
        Dim I1 As Integer
        I1 = X.GetUpperBound(0)
        Dim ii As Integer
        Dim qXtemp As Double
        ii = Math.Min(MyN1, U.IsActive.GetUpperBound(0))
        If U.IsActive(ii) = False Then Exit Sub
        Dim Pz As Double
        Dim x0 As Double
        Dim Y0 As Double
        Pz = U.Pz(ii)
        x0 = U.X
        Y0 = U.Y

        For I = 0 To I1
            Try
                qXtemp = 0.0#
                qXtemp = Point_Load_Boussinesq_Sx_3D(Pz, x0, Y0, U.Z(ii), X(I), Y(I), Z(I), v(I), 0.0#)
            Catch ex As Exception
                qXtemp = 0.0
            End Try
            qX(I) += qXtemp * LF
        Next

    End Sub

    ''' <summary>
    ''' Same as CALC_PointLoadQx, but it adds the vertical stress into qZ.
    ''' </summary>
    Sub CALC_PointLoadQz(ByRef MyN1 As Integer, ByRef qZ() As Double, ByRef X() As Double, ByRef Y() As Double, ByRef Z() As Double, ByRef v() As Double, ByRef U As PointLoad, ByRef LF As Double)
        'calculate Qz for the surcharge member provided for point points X(.),Y(.),Z(.) que
        Dim I As Integer
        Dim I1 As Integer
        I1 = X.GetUpperBound(0)
        Dim ii As Integer
        Dim qZtemp As Double
        ii = Math.Min(MyN1, U.IsActive.GetUpperBound(0))
        If U.IsActive(ii) = False Then Exit Sub
        Dim Pz As Double
        Dim x0 As Double
        Dim Y0 As Double
        Pz = U.Pz(ii)
        x0 = U.X
        Y0 = U.Y
        For I = 0 To I1
            Try
                qZtemp = 0.0#
                qZtemp = Point_Load_Boussinesq_Sz_3D(Pz, x0, Y0, U.Z(ii), X(I), Y(I), Z(I), v(I), 0.0#)
            Catch ex As Exception
                qZtemp = 0.0
            End Try
            qZ(I) += qZtemp * LF
        Next

    End Sub
    ''' <summary>
    ''' Same as CALC_PointLoadQz, over a two-dimensional grid of points. qZ, Y, Z and v must have at
    ''' least the bounds of X in both dimensions.
    ''' </summary>
    Sub CALC_PointLoadQzArray(ByRef MyN1 As Integer, ByRef qZ(,) As Double, ByRef X(,) As Double, ByRef Y(,) As Double, ByRef Z(,) As Double, ByRef v(,) As Double, ByRef U As PointLoad, ByRef LF As Double)
        'calculate Qz for the surcharge member provided for point points X(.,.),Y(.,.),Z(.,.) que
        Dim ii As Integer
        Dim jj As Integer
        Dim I1 As Integer
        Dim J1 As Integer
        I1 = X.GetUpperBound(0)
        J1 = X.GetUpperBound(1)
        Dim ID As Integer
        Dim qZtemp As Double
        ID = Math.Min(MyN1, U.IsActive.GetUpperBound(0))
        If U.IsActive(ID) = False Then Exit Sub
        Dim Pz As Double
        Dim x0 As Double
        Dim Y0 As Double
        Pz = U.Pz(ID)
        x0 = U.X
        Y0 = U.Y
        For ii = 0 To I1
            For jj = 0 To J1
                Try
                    qZtemp = 0.0#
                    qZtemp = Point_Load_Boussinesq_Sz_3D(Pz, x0, Y0, U.Z(ID), X(ii, jj), Y(ii, jj), Z(ii, jj), v(ii, jj), 0.0#)
                Catch ex As Exception
                    qZtemp = 0.0
                End Try
                qZ(ii, jj) += qZtemp * LF
            Next jj
        Next ii

    End Sub
    Sub PointLoad_PlaceToWall(ByRef MyN1 As Integer, ByRef U As PointLoad, ByRef ST As Stage, ByRef MyW As WallResults, ByRef Windex As Integer, ByRef MyU As Integer, ByRef tempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, ByRef DS As DesignSection, ByRef DR_Side As Integer, ByRef EchoString As String, ByRef MyIndex As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef P3 As Project3D_Deep)
        'used to place uniform surcharges to a wall
        Dim I As Integer
        Dim i1 As Integer
        Dim i2 As Integer
        Dim i3 As Integer
        Dim Xproject() As Double
        Dim Yproject() As Double
        Dim qX() As Double
        Dim qY() As Double
        Dim NU() As Double
        Dim NV() As Double
        Dim EL() As Double
        Dim ElevP As Double
        Dim ElevQ As Double
        Dim xSect As Double
        Dim DRsign As Integer
        Dim W As Double
        Dim y As Double
        Dim QR As Double = 1.0
        Dim ii As Integer
        ii = Math.Min(MyN1, U.IsActive.GetUpperBound(0))
        'If the surcharge is not active, exit sub
        If U.IsActive(ii) = False Then Exit Sub

        ' A point load reaches this wall only if the design section lists the wall at the load's
        ' projected X for this stage.
        Dim XprojectedDS As Double = DS.GetProjectedXCoordinateToDSlocalXaxis(U.X, U.Y)
        Dim WallsAtX As List(Of Integer) = DS.ListOfWallsAtX(XprojectedDS, ii)
        If Not WallsAtX.Contains(Windex) Then Exit Sub

        Dim ElevationL As Double = Math.Min(ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y, U.Z(ii))
        Dim ElevationR As Double = Math.Min(ST.SurfaceR(0).Y, U.Z(ii))
        Dim SurchargeLoadFactor As Double
        SurchargeLoadFactor = 1.0
        SurchargeLoadFactor = LoadFactor_PointLoad(ii, U, MyIndex, DS, ST, tempUserCode, SoilCase1, EchoString, DR_Side, UseStandardFactorB, StandardFactor)
        SurchargeLoadFactor *= ST.mElasticLoads '11/21/2022

        Dim Fac As Double = 1.0
        Dim nX As Integer = 5 'default number of segments
        If MyU >= 2 Then Fac = 0.25 * UnitConvert(1).L / UnitConvert(MyU - 1).L

        '****************************** U is applied * Cos(theta)*************************************
        Try
            '****************************************  It applies uniform loads to the WALL!
            If U.X <= MyW.x Then
                'the uniform load covers the wall, find elev where iw force = 0.0
                'find surcharges closest to the wall
                'find the wall elevation just below eliw = 0.0
                i2 = Find_iAtEL(MyW, ElevationL) 'find the wall elevation just below eliw = 0.0
                xSect = MyW.x
                DRsign = -1
            Else
                'the uniform load covers the backfill, find elev where iw force = 0.0
                'find surcharges closest to the wall
                'find the wall elevation just below eliw = 0.0
                i2 = Find_iAtEL(MyW, ElevationR) 'find the wall elevation just below eliw = 0.0
                xSect = MyW.x + DS.GetWallSection(Windex, P3).GetSectionWidth()
                DRsign = +1
            End If

            ' If the start node is at or past the last wall node, nothing lies below to load.
            If i2 >= MyW.QpresI.GetUpperBound(0) Then Exit Sub
            i3 = MyW.QpresI.GetUpperBound(0) - i2

            ReDim qX(i3)
            ReDim qY(i3)
            ReDim NU(i3)
            ReDim NV(i3)
            ReDim EL(i3)
            ReDim Xproject(i3)
            ReDim Yproject(i3)
            'Populate the wall with uniform load that considers class2 boundary conditions

            For I = 0 To i3
                'graph coordinates for this one stage
                i1 = I + i2
                EL(I) = MyW.EL(i1)
                Xproject(I) = xSect
                Yproject(I) = MyW.y
                NU(I) = MyW.nPoissonI(i1)
                NV(I) = MyW.nPoissonJ(i1)
            Next I

            CALC_PointLoadQx(ii, qX, Xproject, Yproject, EL, NU, U, SurchargeLoadFactor)
            CALC_PointLoadQx(ii, qY, Xproject, Yproject, EL, NV, U, SurchargeLoadFactor)

            ' Uses the same sign rule as the uniform surcharge: negatives are dropped, right-side
            ' values are negated, and the results accumulate into column MyN1.
            For I = 0 To i3
                i1 = I + i2
                If DRsign = -1 Then
                    qX(I) = Math.Max(qX(I), 0.0#)
                    qY(I) = Math.Max(qY(I), 0.0#)
                ElseIf DRsign = +1 Then
                    qX(I) = -Math.Max(qX(I), 0.0#)
                    qY(I) = -Math.Max(qY(I), 0.0#)
                End If
                MyW.QpresI(i1, MyN1) += qX(I)
                MyW.QpresJ(i1, MyN1) += qY(I)
            Next I

        Catch EX As Exception
        End Try

    End Sub


    Function PointLoads_ToString(ByRef U() As PointLoad, ByRef DIVs As String) As String
        Dim s As String
        Dim I As Integer
        Dim I1 As Integer
        Dim sTEMP As String
        '**********************************************************************
        '********************** Point loads, in general ***********************
        '**********************************************************************
        s = ""
        Try
            s += "**** START POINT LOAD DATA****" & CHR(13) & CHR(10)
            I1 = U.GetUpperBound(0)
        Catch Ex As Exception
            I1 = -1
        End Try
        ' The count written is the upper bound, so three loads write 2 and no loads write -1.
        ' PointLoads_FromString expects this same value.
        s += I1 & CHR(13) & CHR(10)
        If I1 >= 0 Then
            Try
                For I = 0 To U.GetUpperBound(0)
                    sTEMP = U(I).ToString(DIVs)
                    s += sTEMP
                Next I
            Catch Ex As Exception
                Throw
            End Try
        End If
        ' The reader skips this line without checking its text.
        s += "**** END SURCHARGE GRID DATA****" & CHR(13) & CHR(10)

        Return s
    End Function

    Sub PointLoads_FromString(ByRef e As String, ByRef n As Integer, ByRef U() As PointLoad, ByRef DIVS As String, ByRef MyVER As Double)
        Dim s As String
        Dim Index As Integer
        Dim I As Integer
        Dim I1 As Integer
        Dim GUI As Integer
        '**********************************************************************
        '**********************************************************************
        '**********************************************************************
        Dim temp As String
        '**********************************************************************
        '**********************************************************************
        Index = e.IndexOf(CHR(13) & CHR(10), n)
        temp = e.Substring(n, Index - n) '** start surcharge
        ' n is a cursor that moves past each line and its two-character CRLF.
        n += temp.Length + 2
        Index = e.IndexOf(CHR(13) & CHR(10), n)
        temp = e.Substring(n, Index - n) '*** I2 Traffic
        I1 = CInt(temp)
        n += temp.Length + 2
        Try
            If I1 < 0 Then
                U = Nothing
            Else
                ' Every slot is replaced by a new PointLoad, so preserved contents are not kept.
                ReDim Preserve U(I1)
                Dim DUM(0) As Double
                For I = 0 To I1
                    U(I) = New PointLoad(0, CStr(I))
                Next
            End If
        Catch Ex As Exception
            ' A failed allocation is treated as an empty list, and reading skips to the end line.
            I1 = -1
        End Try
        If I1 < 0 Then GoTo LineA
        Try
            For I = 0 To I1
                ' Each load reads from n. The next load starts wherever this call leaves n.
                U(I).FromString(n, e, MyVER, DIVS)
            Next I
        Catch Ex As Exception
            Throw
        End Try
LineA:
        'end point load
        Index = e.IndexOf(CHR(13) & CHR(10), n)
        temp = e.Substring(n, Index - n) '** END surcharge
        n += temp.Length + 2
    End Sub

End Module
