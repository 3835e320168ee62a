' Works out the extra lateral pressure that one retaining wall's loaded lines and base bearing
' pressure put on a wall, and the flexural capacity of the wall stem. Each strip load is packed
' into a two-point Surcharge and passed to MOD_DeepCalculator.SH_StripLoad against a working Stage
' copied from the current stage. The first overload adds the result to the WallResults pressure
' arrays, and the second adds it to the line loads of another RT_Wall. Mcapacity_RetainingWall
' rebuilds a one-strip concrete section at each wall node through RT_Wall_GetSlabAtZ. It then
' stores the right-face and left-face moment capacities for stage MyN.
Option Explicit On
Imports System.Runtime.InteropServices
Imports System.Windows.Forms

Partial Module MOD_RT_WALL

    ''' <summary>
    ''' Adds to MyW.QpresI and MyW.QpresJ, at every wall node, the lateral pressure from R's loaded
    ''' lines and then from R's base pressure, for stage MyN only. Values are added, so the caller
    ''' must reset the arrays before the first wall.
    ''' </summary>
    Public Sub CALC_RT_Wall_ImpactSurchargeBearing(ByVal MyN As Integer, ByRef R As RT_Wall, ByRef MyW As WallResults, ByRef MyST2 As Stage, ByVal Windex As Integer, ByRef DS As DesignSection, ByRef MyWi As WallInstance, ByRef P3 As Project3D_Deep)

        Dim prevX As Double, prevY As Double
        Dim Wp As DPoint
        Dim temp_S As MOD_StripSurcharges.Surcharge
        Dim iDiv As Integer, jDiv As Integer, jAtSurface As Integer, jSurface As Integer
        Dim ns As Integer, iAddition As Integer
        Dim iWx As Double
        ' These Poisson defaults are replaced from MyW.nPoissonI and MyW.nPoissonJ at each node
        ' before use.
        Dim nPoissonBarBarI As Double = 0.35
        Dim nPoissonBarBarJ As Double = 0.35
        ' The factor stays 1.0 unless the stage uses a soil code, in which case it takes F_LV from
        ' the selected code case.
        Dim use_IBC16_Factor As Boolean, iBC16_Factor As Double = 1.0
        Dim STemp As Stage, STemp2 As Stage
        Dim IsBackRCW As Boolean

        Dim qSurcharge As Double
        Dim qPressure As Double
        Dim SBase As Double
        Dim ByBoundary As Boolean

        use_IBC16_Factor = MyST2.SoilCode_Use
        If use_IBC16_Factor Then iBC16_Factor = SoilCodes(MyST2.SoilCode_Index).S(MyST2.SoilCode_Case).F_LV
        ' Surface elevations lowered further down are written into STemp, the stage filled from
        ' MyST2, so each lowering carries over to the next loaded line.
        STemp = New Stage
        STemp2 = MyST2
        STemp2.Copy_Methods(STemp, True, False, False, False)
        STemp2.CopyStage_Surfaces(STemp, True, False)

        Try
            ' If R.RL is not set, GetUpperBound throws and the sub returns without adding any
            ' pressure.
            ns = R.RL.GetUpperBound(0)
        Catch
            Exit Sub
        End Try
        'CREATE SURFACE FOR 2D ANALYSIS
        iAddition = DS.GetNumberOfStages()
        ' The surcharge has two end points, and its Z, qX and qZ arrays have one column per stage.
        ' Only column MyN is filled here.
        ReDim temp_S.X(1)
        ReDim temp_S.Z(1, iAddition)
        ReDim temp_S.IsActive(iAddition)
        ReDim temp_S.qX(1, iAddition)
        ReDim temp_S.qZ(1, iAddition)
        temp_S.WallIndex = Windex

        For iDiv = 0 To ns Step 1

            If R.RL(iDiv).IsAtBot Is Nothing Then Continue For
            ' Only lines flagged as at the bottom or as a key at their first point are treated as
            ' loads.
            If R.RL(iDiv).IsAtBot(0) Or R.RL(iDiv).IsKey(0) Then

                jSurface = R.RL(iDiv).xp.GetUpperBound(0)
                temp_S.X(0) = R.RL(iDiv).xp(0)
                temp_S.X(1) = R.RL(iDiv).xp(jSurface)
                temp_S.Z(0, MyN) = R.RL(iDiv).yp(0)
                temp_S.Z(1, MyN) = R.RL(iDiv).yp(jSurface)
                temp_S.qZ(0, MyN) = R.RL(iDiv).sy(0, MyN)
                temp_S.qZ(1, MyN) = R.RL(iDiv).sy(jSurface, MyN)
                ' The horizontal stress at each end is the larger of sxi and sxj.
                temp_S.qX(0, MyN) = Math.Max(R.RL(iDiv).sxi(0, MyN), R.RL(iDiv).sxj(0, MyN))
                temp_S.qX(1, MyN) = Math.Max(R.RL(iDiv).sxi(jSurface, MyN), R.RL(iDiv).sxj(jSurface, MyN))
                temp_S.IsSurface = True

                ' A horizontal line keeps only its vertical stress.
                If R.RL(iDiv).yp(0) = R.RL(iDiv).yp(jSurface) Then
                    temp_S.qX(0, MyN) = 0
                    temp_S.qX(1, MyN) = 0
                    temp_S.IsSurface = True
                End If
                ' A vertical line keeps only its horizontal stress and is marked as not a surface.
                If R.RL(iDiv).xp(0) <> R.RL(iDiv).xp(jSurface) Then
                Else
                    temp_S.qZ(0, MyN) = 0
                    temp_S.qZ(1, MyN) = 0
                    temp_S.IsSurface = False
                End If

                'skip lines that carry no load
                If (temp_S.qZ(0, MyN) = 0) And (temp_S.qZ(1, MyN) = 0) Then
                    ' A line whose four end stresses are all zero adds nothing, so it is skipped.
                    If (temp_S.qX(0, MyN) = 0) And (temp_S.qX(1, MyN) = 0) Then
                        Continue For
                    End If
                End If

                'establish left or right wall
                If temp_S.X(0) <= MyWi.X Then 'back of wall = left wall
                    prevX = MyWi.X
                    jAtSurface = STemp.SurfaceL.GetUpperBound(0)
                    ' The surface is lowered to the line start when that start is lower. For
                    ' example, with the surface at 10 and the line at 8, prevY and the stored
                    ' surface become 8.
                    prevY = Math.Min(STemp.SurfaceL(jAtSurface).Y, R.RL(iDiv).yp(0))
                    STemp.SurfaceL(jAtSurface).Y = prevY
                    iWx = 1
                ElseIf temp_S.X(0) >= MyWi.X + MyWi.W() Then 'back of wall = right wall
                    prevX = MyWi.X + MyWi.W()
                    jAtSurface = 0
                    prevY = Math.Min(STemp.SurfaceR(0).Y, R.RL(iDiv).yp(0))
                    STemp.SurfaceR(0).Y = prevY
                    iWx = 1
                End If

                Wp.X = prevX

                IsBackRCW = temp_S.IsSurface

                ' Pressure is added only at nodes at or below prevY. Nodes above the line or
                ' surface get nothing.
                For jDiv = 0 To MyW.Nd

                    Wp.Y = MyW.EL(jDiv)

                    If MyW.EL(jDiv) <= prevY Then
                        nPoissonBarBarI = MyW.nPoissonI(jDiv)
                        qSurcharge = MOD_DeepCalculator.SH_StripLoad(temp_S, MyN, Wp, nPoissonBarBarI, IsBackRCW, STemp, MyWi, DS, False, temp_S.CutOffAboveElevation, P3) * iWx * iBC16_Factor

                        nPoissonBarBarJ = MyW.nPoissonJ(jDiv)
                        qPressure = MOD_DeepCalculator.SH_StripLoad(temp_S, MyN, Wp, nPoissonBarBarJ, IsBackRCW, STemp, MyWi, DS, False, temp_S.CutOffAboveElevation, P3) * iWx * iBC16_Factor

                        MyW.QpresI(jDiv, MyN) = MyW.QpresI(jDiv, MyN) + qSurcharge
                        MyW.QpresJ(jDiv, MyN) = MyW.QpresJ(jDiv, MyN) + qPressure

                    End If

                Next jDiv
            End If


        Next iDiv

        ' A wall on piles adds no base-pressure surcharge.
        If R.Piles.Count > 0 Then Exit Sub
        'Add Surcharge due to Base Pressure
        'CREATE SURFACE FOR 2D ANALYSIS
        temp_S.X(0) = R.x(0)
        ' The base is modelled as a horizontal strip of width R.B at the footing bottom R.y(0).
        temp_S.X(1) = R.x(0) + R.B
        temp_S.Z(0, MyN) = R.y(0)
        temp_S.Z(1, MyN) = R.y(0)
        temp_S.qZ(0, MyN) = 0
        temp_S.qZ(1, MyN) = 0
        ' The mean bearing pressure is the base force over the width. For example, 2000 over a
        ' width of 10 gives 200.
        qSurcharge = R.tBase(MyN) / R.B
        qPressure = qSurcharge
        SBase = temp_S.X(0)

        If SBase <= MyWi.X Then 'back of wall = left wall
            prevX = MyW.X
            jAtSurface = STemp.SurfaceL.GetUpperBound(0)
            prevY = STemp.SurfaceL(jAtSurface).Y
            iWx = 1
            qSurcharge = qSurcharge * 1.0
        ElseIf SBase >= MyWi.X + MyWi.W() Then 'back of wall = right wall
            prevX = MyWi.X + MyWi.W()
            jAtSurface = 0
            prevY = STemp.SurfaceR(0).Y
            iWx = 1
            ' On a right-hand wall the surcharge end takes a negative sign, while the pressure end
            ' stays positive.
            qSurcharge = qSurcharge * -1.0
        End If


        ByBoundary = False
        ' For the left wall, ByBoundary depends on DR_Side of staging 1, and for the right wall on
        ' DR_Side of staging 0. Any other Windex leaves it False.
        Select Case Windex
            Case 0 'Left Wall
                If (DS.Staging(1).S(MyN).DR_Side <= 0) Then
                    ByBoundary = True
                End If
            Case 1 'Right Wall
                If (DS.Staging(0).S(MyN).DR_Side <= 0) Then
                    ByBoundary = True
                End If
        End Select

        ' The uniform value becomes a trapezoid whose two ends still average to the mean. For
        ' example, with qMax 150, qMin 50 and mean 100, the factors are 0.5 and 1.5, giving 50 and
        ' 150. ByBoundary swaps which end takes qMax.
        If R.MyResults.qMax(MyN) > 0 Then
            If ByBoundary Then
                qSurcharge = qSurcharge * (2 * R.MyResults.qMin(MyN) / (R.MyResults.qMax(MyN) + R.MyResults.qMin(MyN)))
                qPressure = qPressure * (2 * R.MyResults.qMax(MyN) / (R.MyResults.qMax(MyN) + R.MyResults.qMin(MyN)))
            Else
                qPressure = qPressure * (2 * R.MyResults.qMin(MyN) / (R.MyResults.qMax(MyN) + R.MyResults.qMin(MyN)))
                qSurcharge = qSurcharge * (2 * R.MyResults.qMax(MyN) / (R.MyResults.qMax(MyN) + R.MyResults.qMin(MyN)))
            End If
        End If

        'assign factor on active side
        temp_S.qX(0, MyN) = qSurcharge
        ' The two end values of the base pressure are placed in the horizontal load slots of the
        ' strip.
        temp_S.qX(1, MyN) = qPressure

        Wp.X = prevX

        temp_S.IsSurface = True

        ' IsBackRCW keeps the value set for the last loaded line, or False if there was none.
        For jDiv = 0 To MyW.Nd
            Wp.Y = MyW.EL(jDiv)

            If MyW.EL(jDiv) <= prevY Then

                nPoissonBarBarI = MyW.nPoissonI(jDiv)
                qSurcharge = MOD_DeepCalculator.SH_StripLoad(temp_S, MyN, Wp, nPoissonBarBarI, IsBackRCW, STemp, MyWi, DS, False, temp_S.CutOffAboveElevation, P3) * iWx * iBC16_Factor

                nPoissonBarBarJ = MyW.nPoissonJ(jDiv)
                qPressure = MOD_DeepCalculator.SH_StripLoad(temp_S, MyN, Wp, nPoissonBarBarJ, IsBackRCW, STemp, MyWi, DS, False, temp_S.CutOffAboveElevation, P3) * iWx * iBC16_Factor

                MyW.QpresI(jDiv, MyN) = MyW.QpresI(jDiv, MyN) + qSurcharge
                MyW.QpresJ(jDiv, MyN) = MyW.QpresJ(jDiv, MyN) + qPressure


            End If
        Next jDiv


    End Sub


    ''' <summary>
    ''' Works like the first overload, but the pressure goes into the qx values of RT's lines at
    ''' their own points instead of into MyW's nodes. Only the J Poisson ratio is used.
    ''' </summary>
    Public Sub CALC_RT_Wall_ImpactSurchargeBearing(ByVal MyN As Integer, ByRef R As RT_Wall, ByRef MyW As WallResults, ByRef MyST2 As Stage, ByVal Windex As Integer, ByRef DS As DesignSection, ByRef RT As RT_Wall, ByRef MyWi As WallInstance, ByRef P3 As Project3D_Deep)
        ' Adds the surcharges of this wall and the pressure under its base to the lines of the wall RT

        Dim prevX As Double, prevY As Double
        Dim Wp As DPoint
        Dim temp_S As MOD_StripSurcharges.Surcharge
        Dim iDiv As Integer, jDiv As Integer, jAtSurface As Integer, jSurface As Integer
        Dim ns As Integer, iAddition As Integer
        Dim iWx As Double
        Dim iDivS As Integer
        Dim kDisp As Integer
        Dim iEL As Integer
        Dim nPoissonBarBarI As Double = 0.35
        Dim use_IBC16_Factor As Boolean, iBC16_Factor As Double = 1.0
        Dim STemp As Stage, STemp2 As Stage
        Dim IsBackRCW As Boolean

        Dim qSurcharge As Double
        Dim qPressure As Double
        Dim SBase As Double
        Dim CutOff_Active As Boolean = False

        Dim ByBoundary As Boolean

        use_IBC16_Factor = MyST2.SoilCode_Use
        If use_IBC16_Factor Then iBC16_Factor = SoilCodes(MyST2.SoilCode_Index).S(MyST2.SoilCode_Case).F_LV
        STemp = New Stage
        STemp2 = MyST2
        STemp2.Copy_Methods(STemp, True, False, False, False)
        STemp2.CopyStage_Surfaces(STemp, True, False)

        Try
            ns = R.RL.GetUpperBound(0)
        Catch
            Exit Sub
        End Try
        'CREATE SURFACE FOR 2D ANALYSIS
        iAddition = DS.GetNumberOfStages()
        ReDim temp_S.X(1)
        ReDim temp_S.Z(1, iAddition)
        ReDim temp_S.IsActive(iAddition)
        ReDim temp_S.qX(1, iAddition)
        ReDim temp_S.qZ(1, iAddition)
        temp_S.WallIndex = Windex

        ' The side is chosen by comparing the x centres of the two walls, so every line takes the
        ' same side. If R's centre is at or left of RT's, the left surface is used and RT lines
        ' facing +1 are loaded.
        Dim CenterA As Double = R.FindXcenter()
        Dim CenterP As Double = RT.FindXcenter()
        If CenterA <= CenterP Then CutOff_Active = True


        For iDiv = 0 To ns Step 1

            If R.RL(iDiv).IsAtBot Is Nothing Then Continue For
            If R.RL(iDiv).IsAtBot(0) Or R.RL(iDiv).IsKey(0) Then

                jSurface = R.RL(iDiv).xp.GetUpperBound(0)
                temp_S.X(0) = R.RL(iDiv).xp(0)
                temp_S.X(1) = R.RL(iDiv).xp(jSurface)
                temp_S.Z(0, MyN) = R.RL(iDiv).yp(0)
                temp_S.Z(1, MyN) = R.RL(iDiv).yp(jSurface)
                temp_S.qZ(0, MyN) = R.RL(iDiv).sy(0, MyN)
                temp_S.qZ(1, MyN) = R.RL(iDiv).sy(jSurface, MyN)
                temp_S.qX(0, MyN) = Math.Max(R.RL(iDiv).sxi(0, MyN), R.RL(iDiv).sxj(0, MyN))
                temp_S.qX(1, MyN) = Math.Max(R.RL(iDiv).sxi(jSurface, MyN), R.RL(iDiv).sxj(jSurface, MyN))
                temp_S.IsSurface = True

                If R.RL(iDiv).yp(0) = R.RL(iDiv).yp(jSurface) Then
                    temp_S.qX(0, MyN) = 0
                    temp_S.qX(1, MyN) = 0
                    temp_S.IsSurface = True
                End If
                If R.RL(iDiv).xp(0) <> R.RL(iDiv).xp(jSurface) Then
                Else
                    temp_S.qZ(0, MyN) = 0
                    temp_S.qZ(1, MyN) = 0
                    temp_S.IsSurface = False
                End If

                'establish left or right wall
                If CutOff_Active Then 'back of wall = left wall
                    jAtSurface = STemp.SurfaceL.GetUpperBound(0)
                    prevY = Math.Min(STemp.SurfaceL(jAtSurface).Y, R.RL(iDiv).yp(0))
                    STemp.SurfaceL(jAtSurface).Y = prevY
                    iWx = 1
                    kDisp = 1
                Else 'back of wall = right wall
                    jAtSurface = 0
                    prevY = Math.Min(STemp.SurfaceR(0).Y, R.RL(iDiv).yp(0))
                    STemp.SurfaceR(0).Y = prevY
                    iWx = 1
                    kDisp = -1
                End If

                Wp.X = prevX
                IsBackRCW = temp_S.IsSurface

                ' RT lines with no points, lines flagged at the bottom, and lines facing the other
                ' way are skipped.
                For jDiv = 0 To RT.RL.GetUpperBound(0)

                    If RT.RL(jDiv).xp Is Nothing Then Continue For

                    If RT.RL(jDiv).IsAtBot(0) Then Continue For
                    If RT.RL(jDiv).xDir(0) <> kDisp Then Continue For

                    Dim L_Index As Integer = RT.RL(jDiv).xp.GetUpperBound(0)

                    For iDivS = 0 To L_Index

                        Wp.Y = RT.RL(jDiv).yp(iDivS)
                        Wp.X = RT.RL(jDiv).xp(iDivS)

                        If Wp.Y <= prevY Then
                            ' The Poisson ratio comes from the MyW node that Find_iAtEL returns
                            ' for this point's elevation.
                            iEL = Find_iAtEL(MyW.EL, Wp.Y)

                            nPoissonBarBarI = MyW.nPoissonJ(iEL)

                            qSurcharge = MOD_DeepCalculator.SH_StripLoad(temp_S, MyN, Wp, nPoissonBarBarI, IsBackRCW, STemp, MyWi, DS, False, temp_S.CutOffAboveElevation, P3) * iWx * iBC16_Factor

                            ' Values are added, so loads from several walls or lines build up in
                            ' RT's qx for stage MyN.
                            RT.RL(jDiv).qx(iDivS, MyN) += qSurcharge
                        End If
                    Next iDivS

                Next jDiv
            End If
        Next iDiv


        'Add Surcharge due to Base Pressure
        'CREATE SURFACE FOR 2D ANALYSIS
        temp_S.X(0) = R.x(0)
        temp_S.X(1) = R.x(0) + R.B
        temp_S.Z(0, MyN) = R.y(0)
        temp_S.Z(1, MyN) = R.y(0)
        temp_S.qZ(0, MyN) = 0
        temp_S.qZ(1, MyN) = 0
        qSurcharge = R.tBase(MyN) / R.B
        qPressure = qSurcharge
        SBase = temp_S.X(0)

        ' The two conditions cover every SBase, so one branch always sets prevX, prevY and the
        ' sign.
        If SBase <= MyWi.X Then 'back of wall = left wall
            prevX = MyWi.X
            jAtSurface = STemp.SurfaceL.GetUpperBound(0)
            prevY = STemp.SurfaceL(jAtSurface).Y
            iWx = 1
            qSurcharge = qSurcharge * 1.0
        ElseIf SBase > MyWi.X Then 'back of wall = right wall
            prevX = MyWi.X + MyWi.W()
            jAtSurface = 0
            prevY = STemp.SurfaceR(0).Y
            iWx = 1
            qSurcharge = qSurcharge * -1.0
        End If


        ByBoundary = False
        Select Case Windex
            Case 0 'Left Wall
                If (DS.Staging(1).S(MyN).DR_Side <= 0) Then
                    ByBoundary = True
                End If
            Case 1 'Right Wall
                If (DS.Staging(0).S(MyN).DR_Side <= 0) Then
                    ByBoundary = True
                End If

        End Select


        If R.MyResults.qMax(MyN) > 0 Then
            If ByBoundary Then
                qSurcharge = qSurcharge * (2 * R.MyResults.qMin(MyN) / (R.MyResults.qMax(MyN) + R.MyResults.qMin(MyN)))
                qPressure = qPressure * (2 * R.MyResults.qMax(MyN) / (R.MyResults.qMax(MyN) + R.MyResults.qMin(MyN)))
            Else
                qPressure = qPressure * (2 * R.MyResults.qMin(MyN) / (R.MyResults.qMax(MyN) + R.MyResults.qMin(MyN)))
                qSurcharge = qSurcharge * (2 * R.MyResults.qMax(MyN) / (R.MyResults.qMax(MyN) + R.MyResults.qMin(MyN)))
            End If
        End If

        'assign factor on active side
        temp_S.qX(0, MyN) = qSurcharge
        temp_S.qX(1, MyN) = qPressure

        Wp.X = prevX

        temp_S.IsSurface = True

        ' kDisp and IsBackRCW hold the values from the last loaded line processed above. If there
        ' was none, kDisp is 0.
        For jDiv = 0 To RT.RL.GetUpperBound(0)

            If RT.RL(jDiv).xp Is Nothing Then Continue For

            If RT.RL(jDiv).IsAtBot(0) Then Continue For
            If RT.RL(jDiv).xDir(0) <> kDisp Then Continue For

            Dim L_Index As Integer = RT.RL(jDiv).xp.GetUpperBound(0)

            For iDivS = 0 To L_Index

                Wp.Y = RT.RL(jDiv).yp(iDivS)
                Wp.X = RT.RL(jDiv).xp(iDivS)

                If Wp.Y <= prevY Then
                    iEL = Find_iAtEL(MyW.EL, Wp.Y)

                    nPoissonBarBarI = MyW.nPoissonJ(iEL)

                    qSurcharge = MOD_DeepCalculator.SH_StripLoad(temp_S, MyN, Wp, nPoissonBarBarI, IsBackRCW, STemp, MyWi, DS, False, temp_S.CutOffAboveElevation, P3) * iWx * iBC16_Factor

                    RT.RL(jDiv).qx(iDivS, MyN) += qSurcharge
                End If
            Next iDivS
        Next jDiv

    End Sub


    ' this sub finds the nominal moment capacity for flexure in the wall (strip)
    Public Sub Mcapacity_RetainingWall(ByRef MyW As WallResults, ByRef MyP() As Double, ByVal MyN As Integer, ByRef MyU As Integer, ByRef DS As DesignSection, ByRef R As RT_Wall, ByRef MyWsec As Wall)
        'MyN = stage index
        Dim MySL As ConcreteSection
        Dim i As Integer

        'CHECK FOR SHRINKAGE/TEMPERATURE REINFORCEMENT (Minimum AST)
        If MyN = 0 Then
            Try
                'a two stage wall with top of footing above footing bottom can fail here
                ShrinkageAsMin_RT_Wal(R, MyWsec.Fc, MyWsec.FyRebar, MyU, DS.ConcCodeIndex, DS.ProjectInfo)
            Catch ex As Exception

            End Try

        End If

        'CREATE THE REINFORCED CONCRETE SECTION OBJECT
        MySL = New ConcreteSection(0)
        ' The section starts with its reinforcement layers reset, and RT_Wall_GetSlabAtZ then
        ' fills one top and one bottom layer at each node.
        SlabResetReinforcementLayers(MySL, 0, 0)

        'FILL IN THE SLAB DATA FOR THIS STAGE
        If R.useUserPTS Then
            ' When user-defined points are in use, both capacities are zero at every node for this
            ' stage.
            For i = 0 To MyW.Nd
                'Setting values to zero to go by user defined reinforcing
                MyW.MultR(i, MyN) = 0
                MyW.MultL(i, MyN) = 0
            Next i
        Else
            For i = 0 To MyW.Nd

                ' MySL is refilled for each node's elevation, so nothing from an earlier node
                ' carries over.
                Call RT_Wall_GetSlabAtZ(R, MyW.EL(i), MySL, DS.ProjectInfo.UnitSystem, MyWsec.Fc, MyWsec.FyRebar, MyWsec.Econc, MyWsec.Esteel, DS.ProjectInfo)

                If Not DS.Staging(0).S(MyN).UseWallAxial Then
                    ' Without axial load, Mn_Conc_Rect gives MultR with False and MultL with True.
                    ' Mu_RectConc below uses the opposite flags, True for MultR and False for
                    ' MultL.
                    MyW.MultR(i, MyN) = Mn_Conc_Rect(MySL, False, ConcreteCodes(DS.ConcCodeIndex).Fb, MyU)
                    MyW.MultR(i, MyN) = Mn_Conc_Rect(MySL, False, ConcreteCodes(DS.ConcCodeIndex).Fb, MyU)
                    MyW.MultL(i, MyN) = Mn_Conc_Rect(MySL, True, ConcreteCodes(DS.ConcCodeIndex).Fb, MyU)
                    MyW.MultL(i, MyN) = Mn_Conc_Rect(MySL, True, ConcreteCodes(DS.ConcCodeIndex).Fb, MyU)
                End If

                If DS.Staging(0).S(MyN).UseWallAxial Then
                    MyW.MultR(i, MyN) = Mu_RectConc(MySL, MyP(i), True, MyU, ConcreteCodes(DS.ConcCodeIndex).Fb)
                    MyW.MultL(i, MyN) = Mu_RectConc(MySL, MyP(i), False, MyU, ConcreteCodes(DS.ConcCodeIndex).Fb)

                End If
            Next i

            ' The second pass repeats the first. In the axial case it replaces the values only for
            ' a T-section diaphragm, so other sections keep the first pass results.
            For i = 0 To MyW.Nd

                Call RT_Wall_GetSlabAtZ(R, MyW.EL(i), MySL, DS.ProjectInfo.UnitSystem, MyWsec.Fc, MyWsec.FyRebar, MyWsec.Econc, MyWsec.Esteel, DS.ProjectInfo)

                If Not DS.Staging(0).S(MyN).UseWallAxial Then
                    MyW.MultR(i, MyN) = Mn_Conc_Rect(MySL, False, ConcreteCodes(DS.ConcCodeIndex).Fb, MyU)
                    MyW.MultR(i, MyN) = Mn_Conc_Rect(MySL, False, ConcreteCodes(DS.ConcCodeIndex).Fb, MyU)
                    MyW.MultL(i, MyN) = Mn_Conc_Rect(MySL, True, ConcreteCodes(DS.ConcCodeIndex).Fb, MyU)
                    MyW.MultL(i, MyN) = Mn_Conc_Rect(MySL, True, ConcreteCodes(DS.ConcCodeIndex).Fb, MyU)
                End If

                If DS.Staging(0).S(MyN).UseWallAxial Then
                    If MyWsec.Diaphragm(0).Type = ConcreteSectionType.Tsection Then MyW.MultR(i, MyN) = Mu_RectConc(MySL, MyP(i), True, MyU, ConcreteCodes(DS.ConcCodeIndex).Fb)
                    If MyWsec.Diaphragm(0).Type = ConcreteSectionType.Tsection Then MyW.MultL(i, MyN) = Mu_RectConc(MySL, MyP(i), False, MyU, ConcreteCodes(DS.ConcCodeIndex).Fb)

                End If
            Next i

        End If

    End Sub

    ''' <summary>
    ''' Fills MySL with a rectangular section of unit-strip width for the stem at elevation Z. The
    ''' left-face bars become the top layer and the right-face bars the bottom layer.
    ''' </summary>
    Public Sub RT_Wall_GetSlabAtZ(ByRef R As RT_Wall, ByRef Z As Double, ByRef MySL As ConcreteSection, ByRef MyU As Integer, ByRef Fc As Double, ByRef Fy As Double, ByRef Econc As Double, ByRef Esteel As Double, ByRef MyI As ProjectInformation)

        Dim limitsFound As Boolean
        Dim A As Double, B As Double, C As Double
        Dim MyZ As Double = Z
        Dim i As Integer, j As Integer
        Dim DF As Double = 12.0
        Dim Wh As Double
        Dim AF_Smear As Double
        Dim slope As Double
        Dim Cap As Double
        Dim c1 As Double
        Dim CoverL As Double, CoverR As Double
        Dim iL As Integer, iR As Integer
        Dim AngleL As Double, AngleR As Double

        ' DF scales both the strip width and the wall thickness. It is 12 unless MyU is 2 or more,
        ' in which case it comes from the project's ConvLD.
        If MyU >= 2 Then DF = MyI.ConvLD

        ' A and B become the highest and lowest outline elevations among R's points.
        j = R.x.GetUpperBound(0)
        A = R.y(0)
        B = R.y(0)

        For i = 0 To j
            A = Math.Max(A, R.y(i))
            B = Math.Min(B, R.y(i))
        Next i
        ' C is the higher of the two footing tops measured from R.y(0), using Th and Tt.
        C = Math.Max(R.y(0) + R.Th, R.y(0) + R.Tt)
        ' The elevation is clamped just inside the stem. For example, with C = 2 and A = 12, Z = 1
        ' becomes 2 + 1e-10 and Z = 15 becomes 12 - 1e-10.
        MyZ = Math.Max(MyZ, C + 0.0000000001)
        MyZ = Math.Min(MyZ, A - 0.0000000001)

        Dim L_X As Double = 0.0
        Dim R_x As Double = 0.0
        AngleL = 0.0
        AngleR = 0.0
        'find the left and right faces of the wall at this elevation
        limitsFound = Find_RT_Xlimits_AtEL(R, MyZ, L_X, R_x)
        AF_Smear = 1.0
        slope = 0.0
        Cap = 0.1
        ' The thickness is scaled by DF. For example, faces 1.5 apart with DF 12 give Wh = 18.
        Wh = (R_x - L_X) * DF
        AF_Smear = DF

        For i = 0 To R.REB.GetUpperBound(0)
            ' Rebar segment i runs between outline points i and i+1, so R.x and R.y need one more
            ' entry than R.REB. Horizontal segments are skipped.
            If R.y(i) <> R.y(i + 1) Then
                If MyZ <= Math.Max(R.y(i), R.y(i + 1)) And MyZ >= Math.Min(R.y(i), R.y(i + 1)) Then
                    If R.x(i) = R.x(i + 1) Then
                        c1 = R.x(i)
                    Else
                        ' The segment's x is interpolated at MyZ. For example, from (0,0) to
                        ' (1,10) the slope is 10, and at MyZ = 5 this gives c1 = 0.5.
                        slope = (R.y(i + 1) - R.y(i)) / (R.x(i + 1) - R.x(i))
                        c1 = R.x(i) + (MyZ - R.y(i)) / slope
                    End If

                    ' A segment counts as a face only when its x at MyZ lies within Cap (0.1) of
                    ' that face. The left face is tested first.
                    If c1 <= L_X + Cap And c1 >= L_X - Cap Then
                        'rebar on the left face
                        CoverL = R.REB_C(i)
                        iL = i
                        AngleL = Math.Abs(R.RL(i).an(0))
                    ElseIf c1 <= R_x + Cap And c1 >= R_x - Cap Then
                        'rebar on the right face
                        CoverR = R.REB_C(i)
                        iR = i
                        AngleR = Math.Abs(R.RL(i).an(0))
                    End If
                End If
            End If
        Next i

        ' If no segment matched a face, iL or iR stays 0, so segment 0's bars are used.
        If R.REB_Use(iL) Then
            MySL.RStop(0).N = AF_Smear / R.REB_S(iL)
            ' The bar count is strip width over spacing, and the area is scaled by the sine of the
            ' bar angle in radians. For example, DF 12 with spacing 6 gives N = 2, and a 0.31 bar
            ' at π/2 gives Ast = 0.62.
            MySL.RStop(0).Ast = R.REB_Ast(iL) * MySL.RStop(0).N * Math.Abs(Math.Sin(AngleL))
            MySL.RStop(0).R = R.REB(iL)
            MySL.RStop(0).C = R.REB_C(iL)
        Else
            MySL.RStop(0).Ast = 0
        End If

        If R.REB_Use(iR) Then
            MySL.RSbot(0).N = AF_Smear / R.REB_S(iR)
            MySL.RSbot(0).Ast = R.REB_Ast(iR) * MySL.RSbot(0).N * Math.Abs(Math.Sin(AngleR))
            MySL.RSbot(0).R = R.REB(iR)
            MySL.RSbot(0).C = R.REB_C(iR)
        Else
            MySL.RSbot(0).Ast = 0
        End If

        ' Bf is the strip width. Tw is set to the strip width here and then replaced by Wh at the
        ' end.
        MySL.Bf = AF_Smear
        MySL.Tw = AF_Smear

        MySL.H = Wh
        MySL.Type = ConcreteSectionType.Rectangle
        MySL.IsSpiral = False
        MySL.E = Econc
        MySL.Fc = Fc
        MySL.Fy = Fy
        ' The gross area is strip width times scaled thickness.
        MySL.A = AF_Smear * Wh


        MySL.Name = "TEMP_RTWALL"


        'web thickness and width for a rectangular section
        MySL.W = 0
        ' For the rectangle, flange and web thickness both equal the full thickness Wh, and W is
        ' 0.
        MySL.Tf = Wh
        MySL.Tw = Wh
    End Sub

End Module
