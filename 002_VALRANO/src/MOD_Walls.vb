' Lays out the node elevations along each retaining wall and prepares the per-stage result arrays
' that the wall analysis fills. SetUpWallElevations first spaces nodes evenly between a top and a
' bottom elevation. It then moves single nodes onto grade levels, passive-start depths, support
' elevations, soil-layer interfaces, wall-element tops and the design toe, and finally tags each
' node with a slab index. RedimALLParameters runs the steps for each wall in a fixed order:
' elevations, then result arrays sized from the updated node count, then groundwater and soil
' springs, then support results. The remaining helpers turn elevations or grade levels into node
' indices and fill flexural stiffness by wall type.
Option Strict Off
Option Explicit On

Imports System.Math
Imports VALRANO.MODprojectInfo
Imports VALRANO.MOD_UnitConversions
Imports VALRANO.MOD_StageHolders
Imports VALRANO.MOD_StageClass
Imports VALRANO.MODsoils
Imports VALRANO.MODwater
Imports VALRANO.MOD_Supports
Imports VALRANO.MOD_BoringClass
Imports VALRANO.MOD_WallTemplate
Imports VALRANO.MOD_DesignSectionClass
Imports VALRANO.MOD_SoilCodes
Imports VALRANO.MOD_DeepCalculator
Imports VALRANO.MOD_Math
Imports VALRANO.MOD_ScratchWriter
Imports VALRANO.MOD_3D_Project

Partial Module MOD_Walls

#Region "Set Up Wall and Give Reaults a name"

    ''' <summary>
    ''' Wraps SetUpWallElevations in a handler that swallows every exception, so a failure leaves
    ''' the node elevations in whatever partial state they reached.
    ''' </summary>
    Public Sub SetUpWallElevationsNew(ByRef SP As List(Of Support), ByRef ST As StageHolder, ByRef MyB As Boring, ByRef DS As DesignSection, ByRef Windex As Integer, _
                                      ByVal OptIncludeWallElements As Boolean, ByRef P3 As Project3D_Deep)
        Try
            SetUpWallElevations(SP, ST, MyB, Windex, DS, OptIncludeWallElements, P3)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Forwards to the full overload using the stage holder's own result set and wall instance, so
    ''' both are edited in place.
    ''' </summary>
    Public Sub SetUpWallElevations(ByRef MySP As List(Of Support), ByRef MyST As StageHolder, ByRef MyB As Boring, ByVal Windex As Integer, ByRef DS As DesignSection, ByRef OptionIncludeWallElementsB As Boolean, ByRef P3 As Project3D_Deep)
        SetUpWallElevations(MySP, MyST, MyB, Windex,
                   DS, OptionIncludeWallElementsB, MyST.Wres, MyST.MyWall, P3)
    End Sub

    ''' <summary>
    ''' Builds MyWres.EL as a descending list of node elevations, with index 0 at the top. Each
    ''' snapping step below moves an existing node onto a key elevation instead of adding one. The
    ''' only steps that add nodes are the wall-element and inclined-wall insertions, and MyWall.Nd
    ''' is re-synced to the array's upper bound after them.
    ''' </summary>
    Public Sub SetUpWallElevations(ByRef MySP As List(Of Support), ByRef MyST As StageHolder, ByRef MyB As Boring, ByVal Windex As Integer, ByRef DS As DesignSection, ByRef OptionIncludeWallElementsB As Boolean,
                                    ByRef MyWres As WallResults, ByRef MyWall As WallInstance, ByRef P3 As Project3D_Deep)
        Dim i, n, nd As Integer
        Dim Top, Bot, H As Double
        Dim R11, R12, R21, R22 As Double
        Dim Ntemp, nR, nL, nT As Integer
        Dim Slope1, Slope2 As Double
        Dim temp1, temp2 As Double

        Ntemp = DS.GetNumberOfStages()

        Dim WallTop As Double = MyWall.Top
        ' Top starts at a large negative value and is replaced only by the inclined RT-wall bounds
        ' or by the wall-element options further down.
        Top = -1000000000.0
        ' The default bottom is the toe of a vertical wall of length L measured down from its top.
        Bot = MyWall.Top - MyWall.L

        ' For an RT wall, the section height sets both the bottom and the wall length, overriding
        ' the stored L.
        If MyWall.UseRT_Wall Then
            Bot = MyWall.Top - P3.RT_WallSections(MyWall.MyRT_WallIndex).H
            MyWall.L = P3.RT_WallSections(MyWall.MyRT_WallIndex).H

            'adjust EL for key
            If P3.RT_WallSections(MyWall.MyRT_WallIndex).UseKey Then
                ' A shear key lowers the bottom by Yk and lengthens the wall by the same amount,
                ' so later toe checks use the keyed length.
                Bot += -P3.RT_WallSections(MyWall.MyRT_WallIndex).Yk
                MyWall.L += P3.RT_WallSections(MyWall.MyRT_WallIndex).Yk
            End If

            ' An inclined RT wall takes its vertical span from the extreme y coordinates of its
            ' geometry for this wall index.
            If MyWall.WallIsInclined Then

                Top = MOD_Math.Array_FindMax(DS.Staging(Windex).RT_Wal.y)
                Bot = MOD_Math.Array_FindMin(DS.Staging(Windex).RT_Wal.y)


            End If
        Else
            If MyWall.WallIsInclined Then
                ' The sloped length is projected onto the vertical with BetaWall in degrees; for L
                ' = 20 and BetaWall = 10 the bottom sits about 19.70 below the top.
                Bot = MyWall.Top - MyWall.L * Cos(MyWall.BetaWall * PI / 180)
            End If
        End If

        Dim OptionWEleColumns As Boolean = False


        ' With wall elements present, the span runs from the higher of the wall top and the
        ' elements' top down to the elements' bottom. Any failure while reading them falls back to
        ' the wall top and disables the element insertion step.
        If OptionIncludeWallElementsB Then
            Try
                If DS.WallElements Is Nothing = False Then
                    nR = DS.WallElements.Count - 1
                    Top = DS.WallElements.Item(0).WallElementsTopEL(MyWall, DS.WallElements, Windex)
                    Top = Max(WallTop, Top)
                    OptionWEleColumns = True
                    Bot = DS.WallElements.Item(0).WallElementsBotEL(MyWall, DS.WallElements, Windex)
                Else
                    Top = WallTop
                    OptionWEleColumns = False
                End If
            Catch ex As Exception
                Top = WallTop
                OptionWEleColumns = False
            End Try
        End If


        temp1 = Top
        temp2 = Bot
        H = temp1 - temp2

        ' ReDim Preserve keeps the existing values, but every entry is overwritten by the loop
        ' that follows.
        ReDim Preserve MyWres.EL(MyWall.Nd)

        For nd = 0 To MyWall.Nd
            ' Even spacing; for Top = 0, Bot = -20 and Nd = 40 the nodes fall every 0.5 down to
            ' -20.
            MyWres.EL(nd) = temp1 - H * nd / MyWall.Nd
        Next nd

        If MyWall.UseRT_Wall = 7 Then
            Dim El_Is As Double
            El_Is = DS.Staging(Windex).RT_Wal.y(0) + Min(DS.Staging(Windex).RT_Wal.Th, DS.Staging(0).RT_Wal.Tt)

            If DS.Staging(Windex).RT_Wal.Type = E_WallType.TimberKingPost Then
                El_Is = DS.Staging(Windex).RT_Wal.y(0) + 0.1
            End If

            MyWres.RT_Istem = Find_iAtEL(MyWres, El_Is)

        End If

        ' Snaps the node nearest to each stage's left-side grade at the wall (the last point of
        ' SurfaceL) onto that grade. A grade strictly inside a segment moves the closer end. For
        ' nodes 0, -0.5, -1.0 and a grade of -0.6 the distances are 0.1 and 0.4, so node 1 becomes
        ' -0.6.
        For i = 0 To MyST.S.Count - 1
            n = MyST.S(i).SurfaceL.GetUpperBound(0)
            H = MyST.S(i).SurfaceL(n).Y
            For nd = 1 To MyWall.Nd
                If H < MyWres.EL(nd - 1) And H > MyWres.EL(nd) Then
                    Slope1 = Abs(MyWres.EL(nd - 1) - H)
                    Slope2 = Abs(H - MyWres.EL(nd))
                    ' Node 0 is never moved, so a grade closer to the top node than to node 1
                    ' leaves both unchanged.
                    If Slope1 < Slope2 And nd - 1 > 0 Then
                        If nd - 1 > 0 Then MyWres.EL(nd - 1) = H
                    End If
                    If Slope1 >= Slope2 Then MyWres.EL(nd) = H
                End If
                If MyWres.EL(nd) = H Then Exit For
            Next nd
        Next i

        ' Same snapping for the right-side grade, the first point of SurfaceR; the loop treats
        ' stages as indexed 0 through GetNumberOfStages inclusive.
        For i = 0 To DS.GetNumberOfStages()
            n = MyST.S(i).SurfaceL.GetUpperBound(0)
            H = MyST.S(i).SurfaceR(0).Y
            For nd = 1 To MyWall.Nd
                If H < MyWres.EL(nd - 1) And H > MyWres.EL(nd) Then
                    Slope1 = Abs(MyWres.EL(nd - 1) - H)
                    Slope2 = Abs(H - MyWres.EL(nd))
                    If Slope1 < Slope2 And nd - 1 > 0 Then
                        If nd - 1 > 0 Then MyWres.EL(nd - 1) = H
                    End If
                    If Slope1 >= Slope2 Then MyWres.EL(nd) = H
                End If
                If MyWres.EL(nd) = H Then Exit For
            Next nd
        Next i

        '==========================================================================================================================
        '=================== adjust wall Elevations for Passive Slope Calcs =======================================================
        '==========================================================================================================================

        For i = 0 To MyST.S.Count - 1
            ' For passive-slope stages with a positive start depth, a node is pinned at that depth
            ' below the lower of the two grades, so passive resistance can begin exactly at a
            ' node.
            If MyST.S(i).Resist_PressureMethod = _ResistanceMethod.PassiveSlope Then
                If MyST.S(i).RES_PassiveSlopeSettings.DepthToStart > 0.0# Then
                    H = Min(MyST.S(i).SurfaceL(MyST.S(i).SurfaceL.GetUpperBound(0)).Y, MyST.S(i).SurfaceR(0).Y)
                    H -= MyST.S(i).RES_PassiveSlopeSettings.DepthToStart
                    AdjustWallElevationsForPoint(MyWres, H)
                End If
            End If
        Next

        For i = 0 To MyST.S.Count - 1
            ' The same pinning applies to stages that ignore passive resistance over a set depth,
            ' as long as they do not use the passive-slope method.
            If MyST.S(i).Resist_PressureMethod <> _ResistanceMethod.PassiveSlope And MyST.S(i).Resist_IgnorePassiveForEmbedmentDepth Then
                If MyST.S(i).Resist_IgnorePasssiveDepth > 0.0# Then
                    H = Min(MyST.S(i).SurfaceL(MyST.S(i).SurfaceL.GetUpperBound(0)).Y, MyST.S(i).SurfaceR(0).Y)
                    H -= MyST.S(i).Resist_IgnorePasssiveDepth
                    AdjustWallElevationsForPoint(MyWres, H)
                End If
            End If
        Next

        '==========================================================================================================================
        '==========================================================================================================================
        '==========================================================================================================================    

        If (MySP.Count = 0) Then
        Else
            Dim nSP As Integer
            nSP = MySP.Count - 1
            ' One flag per support, so each support pulls at most one node even when its elevation
            ' lies on a shared segment boundary.
            Dim bulb(nSP) As Boolean
            ' i is reused as the running soil-layer counter in the interface loop below.
            i = 1

            For nd = 0 To MyWall.Nd - 1
                Try
                    For n = 0 To nSP

                        ' Only supports attached to this wall at either end are considered.
                        If MySP(n).WallIndex = Windex Or MySP(n).WallIndexEnd = Windex Then

                            If MySP(n).Z <= MyWres.EL(nd) And MySP(n).Z >= MyWres.EL(nd + 1) Then
                                If bulb(n) = False Then
                                    R11 = Abs(MyWres.EL(nd) - MySP(n).Z)
                                    R12 = Abs(MySP(n).Z - MyWres.EL(nd + 1))

                                    If R11 <= R12 Then
                                        If nd > 0 Then MyWres.EL(nd) = MySP(n).Z

                                        'Here is a special case for the case when the first stage has a support right over the top.
                                        If nd = 0 Then
                                            ' Node 0 stays at the wall top, so a support closer to
                                            ' the top moves node 1 up to the support instead,
                                            ' provided the support lies below the top.
                                            If MySP(n).Z < MyWres.EL(nd) Then
                                                MyWres.EL(nd + 1) = MySP(n).Z
                                            End If
                                        End If

                                        bulb(n) = True
                                        Exit For
                                    End If

                                    ' At most one support is snapped per segment because of Exit
                                    ' For; a second support in the same segment can still be
                                    ' caught by the next segment if it lies within it.
                                    If R11 > R12 Then
                                        MyWres.EL(nd + 1) = MySP(n).Z
                                        bulb(n) = True
                                        Exit For
                                    End If
                                End If
                            End If
                        End If

                    Next n
                Catch ex As Exception

                End Try
            Next nd
        End If

        ' Walks the boring's layer interfaces in order alongside the nodes, snapping at most one
        ' interface per segment and advancing the layer counter after each match.
        For nd = 0 To MyWall.Nd - 1
            '====================================================================
            '============== Change wall columns to matching layer interfaces ====
            If MyB.Nlayers > 1 Then
                ' nd + 1 < Nd keeps the bottom node out of reach, so the toe elevation cannot be
                ' moved onto an interface.
                If i < MyB.Nlayers And nd + 1 < MyWall.Nd Then

                    ' Top-inclusive bracket; an interface already at EL(nd) reassigns the same
                    ' value and still advances the counter.
                    If MyB.MyLayers(i + 1).EL <= MyWres.EL(nd) And MyB.MyLayers(i + 1).EL > MyWres.EL(nd + 1) Then
                        R11 = Abs(MyWres.EL(nd) - MyB.MyLayers(i + 1).EL)
                        R12 = Abs(MyB.MyLayers(i + 1).EL - MyWres.EL(nd + 1))

                        If R11 <= R12 Then MyWres.EL(nd) = MyB.MyLayers(i + 1).EL
                        If R11 > R12 Then MyWres.EL(nd + 1) = MyB.MyLayers(i + 1).EL

                        i = i + 1
                        If i > MyB.Nlayers Then i = MyB.Nlayers
                    End If
                End If
            End If

        Next nd
        '================================================================
        '=============== Insert Tops of Wall Elements Points

        Try
            ' After inserting element tops the array grows, so Nd is taken from the new upper
            ' bound to keep later loops in range.
            If OptionWEleColumns Then
                DS.WallElements.Item(0).InsertWallElementTopPointsToWall(DS.WallElements, MyWres.EL, Windex, MyWall.Top)
                MyWall.Nd = MyWres.EL.GetUpperBound(0)
            End If
        Catch ex As Exception

        End Try


        '===============================================================
        '====================================================================================================
        '=============== Insert Tops of Wall of Inclined wall every foot=====================================
        Try

            If MyWall.UseRT_Wall Then
                ' For an inclined RT wall or a timber king-post wall, each vertex elevation of the
                ' wall geometry gets its own node.
                If MyWall.WallIsInclined = True And MyWall.BetaWall <> 0 Or DS.Staging(Windex).RT_Wal.Type = E_WallType.TimberKingPost Then
                    Dim myRT = DS.Staging(Windex).RT_Wal
                    For i = 0 To myRT.y.GetUpperBound(0)
                        nd = MyWres.EL.GetUpperBound(0)
                        ' The nearest existing node is looked up first; a value is inserted next
                        ' to it only if that node is not already at the vertex elevation. Vertices
                        ' outside the node range return -1 and are skipped.
                        Dim IatB = Find_iAtEL(MyWres.EL, myRT.y(i))
                        If IatB >= 0 Then
                            If MyWres.EL(IatB) <> myRT.y(i) Then Call Array_InsertPoint(MyWres.EL, myRT.y(i), IatB)
                        End If
                    Next

                End If
            End If
        Catch ex As Exception

        End Try

        Try

            ' When the nodes extend below the design toe at Top - L, the node just above the toe
            ' is moved onto it.
            If MyWres.EL(MyWres.EL.GetUpperBound(0)) < MyWall.Top - MyWall.L Then
                temp2 = MyWall.Top - MyWall.L
                ' Walks upward from the second-to-last node and stops at the first segment holding
                ' the toe, or once the lower node is at or above the toe. For nodes -19.5 and
                ' -20.5 with a toe at -20, the -19.5 node becomes -20.
                For i = MyWres.EL.GetUpperBound(0) - 1 To 0 Step -1
                    If temp2 <= MyWres.EL(i) And temp2 > MyWres.EL(i + 1) Then
                        MyWres.EL(i) = temp2
                        Exit For
                    End If
                    If MyWres.EL(i + 1) >= temp2 Then
                        Exit For
                    End If
                Next
            End If
            ' Nd is re-synced here because the insertions above may have lengthened EL.
            MyWall.Nd = MyWres.EL.GetUpperBound(0)
        Catch ex As Exception

        End Try

        ' Slab indices depend on the final node list, so they are assigned only after every
        ' adjustment.
        AssignSlabIndexToWall(MyST, DS.GetWallSection(Windex, P3))


    End Sub


    ''' <summary>
    ''' Uses the same nearest-node snapping as the grade loops in SetUpWallElevations: node 0 is
    ''' never moved, and the loop stops at the first node equal to temp1. The array length stays the
    ''' same, and temp1 is only read.
    ''' </summary>
    Public Sub AdjustWallElevationsForPoint(ByRef MyWL As WallResults, ByRef temp1 As Double)
        'Adds a point to the wall EL that matches temp1
        Dim i As Integer
        Dim R21, R22 As Double
        '=================================================


            For i = 1 To MyWL.EL.GetUpperBound(0)
                If temp1 < MyWL.EL(i - 1) And temp1 > MyWL.EL(i) Then
                    R21 = Abs(MyWL.EL(i - 1) - temp1)
                    R22 = Abs(temp1 - MyWL.EL(i))

                    ' A target closer to the top node leaves the top node in place and moves
                    ' nothing.
                    If R21 < R22 And i - 1 > 0 Then
                        If i - 1 > 0 Then MyWL.EL(i - 1) = temp1
                    End If
                    If R21 >= R22 Then MyWL.EL(i) = temp1
                End If
                If MyWL.EL(i) = temp1 Then Exit For
            Next

    End Sub

#End Region

#Region "Redimension Parameters based on number of stages"

    ''' <summary>
    ''' Sizes the wall result arrays from W.Nd, so it must run after the elevations are final. With
    ''' RedimRTB set it also rebuilds the RT-wall lines, parameters, angles and refined elevations.
    ''' </summary>
    Public Sub RedimensionWallParameters(ByRef MyW As WallResults, ByVal MyNST As Integer, ByRef DS As DesignSection, ByRef RedimRTB As Boolean, ByVal RTwindex As Integer, ByRef Windex As Integer, ByRef W As WallInstance, ByRef P3 As Project3D_Deep)

        Dim i As Integer
        Dim nd As Integer = W.Nd

        ' Arrays are sized for MyNST stages and the current node count.
        MyW.RedimWallResults(MyNST, nd)

        MyW.x = W.X
        If W.UseRT_Wall Then
            If RedimRTB Then
                MOD_RT_WALL.Set_RT_Wall_Lines(DS.Staging(RTwindex).RT_Wal, W)

                MOD_RT_WALL.Redim_RT_Wall_Param(DS.Staging(RTwindex).RT_Wal, MyNST, True)
            End If
        End If

        If Not W.UseRT_Wall Then
            For i = 0 To nd
                ' Asin(1) is pi/2 radians, so a vertical wall gets a 90 degree face angle on both
                ' sides at every node before any inclination is applied.
                MyW.BL(i) = Asin(1)
                MyW.BR(i) = Asin(1)
            Next

            If W.WallIsInclined Then
                MOD_RT_WALL.Set_InclinedWallB(MyW, W)
            End If
        Else

            '=================================================================================
            '============ IF it is an RT_wall then set up the wall angle===========
            If RedimRTB Then
                MOD_RT_WALL.Set_RT_Wall_Angles(DS.Staging(RTwindex).RT_Wal, MyW, W)


                ' Elevation refinement always uses boring item 1 of the project, whatever the
                ' design section's own boring index.
                MOD_RT_WALL.Refine_RT_Wall_EL(DS.Staging(RTwindex).RT_Wal, P3.Borings.Item(1))
            End If
        End If

        Try
            ' Runs once per stage index 0 through MyNST so that wall-element parts above the
            ' current wall top are switched off. If no wall elements exist, the error is
            ' swallowed.
            If DS.WallElements.Count <> 0 Then
                For i = 0 To MyNST
                    DS.WallElements.Item(0).DeactivateBaseWallSTRaboveCurrentWallTop(i, MyW, DS.WallElements, Windex)
                Next i
            End If
        Catch ex As Exception

        End Try

        ' XML result storage is reset last, using the same node and stage counts as the
        ' redimension above.
        MyW.Reset_Wall_XMLresults(nd, MyNST)
    End Sub

    ''' <summary>
    ''' Rebuilds all wall-dependent data for each wall in the design section. Each step after the
    ''' elevation setup sits in its own handler, so a failing step for one wall does not stop the
    ''' later steps or the other walls.
    ''' </summary>
    Public Sub RedimALLParameters(ByRef tempUserCode As General_SoilCode, ByRef DS As DesignSection, _
                                 ByRef UseCustomLineMode As Boolean, ByRef OptResetSuSVE As Boolean, _
                                  ByVal OptPreserveSupportResults As Boolean, ByRef MyScratch As ScratchWriter,
                                  ByRef P3 As Project3D_Deep)

        Dim Ntemp, i As Integer
        Dim W As WallInstance
        Dim Temp As String

        Ntemp = DS.GetNumberOfStages()

        ' Walls are indexed 0 through GetNumberOfWalls inclusive, and each index selects the
        ' matching stage holder.
        For i = 0 To DS.GetNumberOfWalls()

            ' Elevations come first because the redimension, groundwater and spring steps all
            ' depend on the final node list and Nd.
            Call SetUpWallElevationsNew(DS.Supports, DS.Staging(i), P3.Borings.Item(DS.BoringIndex), DS, i, True, P3)

            Try
                RedimensionWallParameters(DS.Staging(i).Wres, Ntemp, DS, True, DS.Staging(i).MyWall.MyRT_WallIndex, _
                                 i, DS.Staging(i).MyWall, P3)

            Catch ex As Exception
                ' The exception text is kept only in a local variable and is not reported further.
                Temp = ex.ToString
            End Try

            '=================================================================================================

            Try

                Set_GroundWaterEL(DS.Staging(i).Water, 1, Ntemp, DS, i)


            Catch ex As Exception
                Temp = ex.ToString
            End Try


            Try

                Call SetUp_SoilSpringStrengths(P3.Borings.Item(DS.BoringIndex), DS.Staging(i).Wres, DS.Staging(i).S, _
                                        DS.Staging(i).Water, P3.Soils, _
                                        tempUserCode, DS, True, i, UseCustomLineMode, OptResetSuSVE, _
                                        DS.Staging(i).MyWall, MyScratch, P3.Borings, P3.Soils, P3.SPT_Records, P3.CPTlogs, P3)

            Catch ex As Exception
                Temp = ex.ToString
            End Try
            '=================================================================================================


            Try
                Call SetUp_SoilSprings_AtRest(0, DS.Staging(i).Wres)

            Catch ex As Exception
                Temp = ex.ToString
            End Try

            Try
                Call Reset_SoilSprings(0, DS.Staging(i).Wres)

            Catch ex As Exception
                Temp = ex.ToString
            End Try

        Next

        ' Support results are resized once, after every wall is set up, for the full stage count.
        REDIM_Support_Results(DS.GetNumberOfStages(), DS.Supports, OptPreserveSupportResults, P3.Slabs, P3.GeneralInfo)

    End Sub

    ''' <summary>
    ''' Fills Wres.SlabIndex with one entry per node. Nodes start at slab 0 (the ReDim default) and
    ''' only change when the wall section uses several slabs or the nodes rise above the wall top.
    ''' </summary>
    Public Sub AssignSlabIndexToWall(ByRef ST As StageHolder, ByRef Wsec As Wall)

        Dim a, ns, n As Integer
        Dim iSlab As Integer
        Dim NextSlabEL(), H As Double
        ReDim ST.Wres.SlabIndex(ST.Wres.EL.GetUpperBound(0))


        ' NextSlabEL holds the boundary elevations going down from the wall top. For top 0 and
        ' Lslabsection {10, 15}, the boundaries are {0, -10, -25}. Nodes above -10 get slab 0,
        ' nodes down to -25 get slab 1, and nodes from -25 down get slab 2.
        If Wsec.UseMultipleSlabs And Wsec.Diaphragm.GetUpperBound(0) > 0 Then
            n = Wsec.Diaphragm.GetUpperBound(0)
            ReDim NextSlabEL(n)
            NextSlabEL(0) = ST.MyWall.Top
            For a = 1 To n
                NextSlabEL(a) = NextSlabEL(a - 1) - Wsec.Lslabsection(a - 1)
            Next

            iSlab = 0
            ns = iSlab + 1

            For a = 0 To ST.Wres.EL.GetUpperBound(0)
                If ns <= n Then

                    ' The index rises by at most one per node, so a single node step that crosses
                    ' two boundaries advances only one slab.
                    If ST.Wres.EL(a) > NextSlabEL(ns) Then
                        ST.Wres.SlabIndex(a) = iSlab
                    Else
                        iSlab += 1
                        ns += 1
                        ST.Wres.SlabIndex(a) = iSlab
                    End If
                Else
                    ' Once every boundary has been passed, the remaining nodes take the last slab,
                    ' n.
                    ST.Wres.SlabIndex(a) = n
                End If

            Next
        End If


        ' Nodes raised above the wall top, for example by wall elements, are forced to slab 0.
        If ST.MyWall.Top < ST.Wres.EL(0) Then
            For a = 0 To ST.Wres.EL.GetUpperBound(0)
                If ST.Wres.EL(a) > ST.MyWall.Top Then
                    ST.Wres.SlabIndex(a) = 0
                End If
                If ST.Wres.EL(a) <= ST.MyWall.Top Then Exit For
            Next a
        End If
    End Sub

    ''' <summary>
    ''' Returns the index of the first node at or below the lower of the two grades at the wall,
    ''' which is the excavation side. If that grade lies below the bottom node, it returns Nd.
    ''' </summary>
    Public Function Find_iExc(ByRef MyW As WallResults, ByRef MyST As MOD_StageClass.Stage) As Integer
        Dim i, j, k, ni As Integer

        j = MyST.SurfaceL.GetUpperBound(0)
        i = 0
        ni = 0

        ' Equal grades take this branch and use the right-side grade. Since the bottom node is
        ' checked first, the loop is sure to find a node.
        If MyST.SurfaceL(j).Y >= MyST.SurfaceR(i).Y Then
            If MyST.SurfaceR(i).Y < MyW.EL(MyW.Nd) Then
                ni = MyW.Nd
                GoTo jmp1
            Else
                For k = 0 To MyW.Nd
                    If MyW.EL(k) <= MyST.SurfaceR(i).Y Then
                        ni = k
                        GoTo jmp1
                    End If
                Next
            End If
        End If

        ' The left grade is lower here, so the search uses the last point of SurfaceL.
        If MyST.SurfaceL(j).Y < MyST.SurfaceR(i).Y Then
            If MyST.SurfaceL(j).Y < MyW.EL(MyW.Nd) Then
                ni = MyW.Nd

            Else
                For k = 0 To MyW.Nd
                    If MyW.EL(k) <= MyST.SurfaceL(j).Y Then
                        ni = k
                        Exit For
                    End If
                Next

            End If
        End If

jmp1:
        Find_iExc = ni

    End Function

    ''' <summary>
    ''' Mirror of Find_iExc that returns the first node at or below the higher grade, the
    ''' retained-soil surface. If that grade lies below the bottom node, it returns Nd.
    ''' </summary>
    Public Function Find_iSur(ByRef MyW As WallResults, ByRef MyST As MOD_StageClass.Stage) As Integer
        Dim i, j, k, ni As Integer

        j = MyST.SurfaceL.GetUpperBound(0)
        i = 0
        ni = 0

        ' Equal grades use the left-side grade here, while Find_iExc uses the right-side grade for
        ' the same case.
        If MyST.SurfaceL(j).Y >= MyST.SurfaceR(i).Y Then
            If MyST.SurfaceL(j).Y < MyW.EL(MyW.Nd) Then
                ni = MyW.Nd
                GoTo jmp1
            Else
                For k = 0 To MyW.Nd
                    If MyW.EL(k) <= MyST.SurfaceL(j).Y Then
                        ni = k
                        GoTo jmp1
                    End If
                Next
            End If
        End If

        If MyST.SurfaceL(j).Y < MyST.SurfaceR(i).Y Then
            If MyST.SurfaceR(i).Y < MyW.EL(MyW.Nd) Then
                ni = MyW.Nd

            Else
                For k = 0 To MyW.Nd
                    If MyW.EL(k) <= MyST.SurfaceR(i).Y Then
                        ni = k
                        Exit For
                    End If
                Next

            End If
        End If

jmp1:
        Find_iSur = ni

    End Function

#End Region


#Region "Find center Points on wall"

    ''' <summary>
    ''' Returns the node nearest to ELtemp within the bracketing segment. It returns -1 when EL is
    ''' Nothing or ELtemp lies outside the node range.
    ''' </summary>
    Public Function Find_iAtEL(ByRef MyW As WallResults, ByVal ELtemp As Double) As Integer
        '1. Finds the right EL on the wall
        Dim S1, S2 As Double
        Dim i As Integer

        Find_iAtEL = -1
        If MyW.EL Is Nothing Then
        Else
            Dim nd = MyW.EL.GetUpperBound(0)

            For i = 0 To nd - 1
                If ELtemp <= MyW.EL(i) And ELtemp >= MyW.EL(i + 1) Then

                    S1 = MyW.EL(i) - ELtemp
                    S2 = ELtemp - MyW.EL(i + 1)

                    ' Ties go to the upper node; for nodes 0, -0.5, -1.0 and ELtemp = -0.3 the
                    ' distances are 0.3 and 0.2, so index 1 is returned.
                    If S1 <= S2 Then
                        Find_iAtEL = i
                    Else
                        Find_iAtEL = i + 1
                    End If
                    Exit Function
                End If
            Next
            ' Values a hair below the bottom node still match it after rounding to five decimals.
            If Round(ELtemp, 5) = Round(MyW.EL(nd), 5) Then Find_iAtEL = nd
        End If
    End Function

    ''' <summary>
    ''' Same nearest-node search on a bare elevation array, which must already be allocated.
    ''' </summary>
    Public Function Find_iAtEL(ByRef EL() As Double, ByVal ELtemp As Double) As Integer
        '1. Finds the right EL on the wall
        Dim S1, S2 As Double
        Dim i, nd As Integer

        Find_iAtEL = -1
        nd = EL.GetUpperBound(0)

        For i = 0 To nd - 1
            If ELtemp <= EL(i) And ELtemp >= EL(i + 1) Then

                S1 = EL(i) - ELtemp
                S2 = ELtemp - EL(i + 1)

                If S1 <= S2 Then
                    Find_iAtEL = i
                Else
                    Find_iAtEL = i + 1
                End If
                Exit Function
            End If
        Next
        If Round(ELtemp, 5) = Round(EL(nd), 5) Then Find_iAtEL = nd
    End Function

    ''' <summary>
    ''' Returns the excavation depth for a stage: wall top minus the lower grade at the wall, with
    ''' that grade not allowed below the wall toe. On any exception it returns 0.
    ''' </summary>
    Public Function Find_Hexc(ByRef nW As Integer, ByRef MyN As Integer, ByRef DS As DesignSection) As Double

        Dim Windex As Integer = 0
        Dim myNtemp As Integer

        Try
            ' The stage index is clamped to the last stage, and the wall index stays 0 unless the
            ' section uses a right wall.
            myNtemp = Min(DS.GetNumberOfStages(), MyN)
            If DS.UseRightWall Then
                Windex = nW
            End If
            Dim XL, XR As Double

            Select Case Windex
                Case 0

                    'Checks left wall
                    XL = Min(DS.Staging(0).S(myNtemp).SurfaceL(DS.Staging(0).S(myNtemp).SurfaceL.GetUpperBound(0)).Y, DS.Staging(0).S(myNtemp).SurfaceR(0).Y)
                    ' For top 0, grades -12 and 0, and L = 20, the depth is 12. If L were 10, the
                    ' toe at -10 would limit it to 10.
                    XL = Max(XL, DS.Staging(0).MyWall.Top - DS.Staging(0).MyWall.L)


                Case 1
                    XL = Min(DS.Staging(1).S(myNtemp).SurfaceL(DS.Staging(1).S(myNtemp).SurfaceL.GetUpperBound(0)).Y, DS.Staging(1).S(myNtemp).SurfaceR(0).Y)
                    XL = Max(XL, DS.Staging(1).MyWall.Top - DS.Staging(1).MyWall.L)

            End Select

            Find_Hexc = DS.Staging(Windex).MyWall.Top - XL
        Catch ex As Exception

        End Try

    End Function

#End Region

#Region "Redimension EI"

    ''' <summary>
    ''' Dispatches EI setup by wall section type for stage n. Every RT wall, whatever its stored
    ''' type, goes to the RT routine with its own wall index's geometry.
    ''' </summary>
    Public Sub SetUpWallEI(ByRef MyW As WallResults, ByVal n As Integer, ByRef M() As Double, _
                            ByRef MyU As Integer, ByRef DS As DesignSection, ByRef Wsec As Wall, _
                                ByRef UseRT_Wall As Boolean, ByRef Windex As Integer, ByRef P3 As Project3D_Deep)

        ' Select that user wall type used
        If Not UseRT_Wall Then
            Select Case Wsec.WallType
                Case E_WallType.Soldier
                    SetUpSoldierPileEI(MyW, n, M, MyU, DS.ProjectInfo, Wsec, P3)

                Case E_WallType.SheetPile
                    SetUpSheetPileEI(MyW, n, M, MyU, DS.ProjectInfo, Wsec)

                Case E_WallType.SecantPile
                    ' Secant and MSM walls share one routine over the node range 0 to Nd.
                    SetUpSecantPileEI(MyW, n, M, 0, MyW.Nd, MyU, DS.ProjectInfo, Wsec, P3.Concrete)

                Case E_WallType.MSM
                    SetUpSecantPileEI(MyW, n, M, 0, MyW.Nd, MyU, DS.ProjectInfo, Wsec, P3.Concrete)

                Case E_WallType.Slurry
                    SetUpSlurryWallEI(MyW, n, M, 0, MyW.Nd, MyU, DS.ProjectInfo, Wsec)

                Case E_WallType.PTCSpile
                    SetUpSPTCwallEI(MyW, n, M, MyU, DS.ProjectInfo, Wsec)

                Case E_WallType.CustomSection
                    SetUpCustomWallEI(MyW, n, M, MyU, DS.ProjectInfo, Wsec)

                Case E_WallType.RT_Wall
                    ' The type-based RT case reads the first wall's RT geometry, while the
                    ' UseRT_Wall path below uses the geometry for Windex.
                    MOD_RT_WALL.SetUpRT_WallEI(MyW, n, DS.Staging(0).RT_Wal, M, DS.ProjectInfo, Wsec)

                Case E_WallType.CombinedSheetPile
                    SetUpCombinedSheetPileEI(MyW, n, DS.ProjectInfo.UnitSystem, DS.ProjectInfo, Wsec)

                Case E_WallType.BoxSheetPile
                    SetUpBoxSheetPileEI(MyW, n, M, MyU, DS.ProjectInfo, Wsec)

                Case E_WallType.TimberSheetPile
                    SetUpTimberSheetPileEI(MyW, n, M, MyU, DS.ProjectInfo, Wsec, P3)

                Case E_WallType.VinylSheetPile
                    SetUpVinylSheetPileEI(MyW, n, M, MyU, DS.ProjectInfo, Wsec)

            End Select
        Else

            MOD_RT_WALL.SetUpRT_WallEI(MyW, n, DS.Staging(Windex).RT_Wal, M, DS.ProjectInfo, Wsec)
        End If



    End Sub

    ''' <summary>
    ''' Sets EI for stage n over nodes nSt through nFin from the first diaphragm's Ixx and Econc,
    ''' then replaces each value with the average over the range. The range must hold at least one
    ''' node.
    ''' </summary>
    Public Sub SetUpSlurryWallEI(ByRef MyW As WallResults, ByVal n As Integer, ByVal M() As Double, _
                                ByVal nSt As Integer, ByVal nFin As Integer, ByRef MyU As Integer, ByRef MyI As ProjectInformation, ByRef Wsec As Wall)
        '===================================================================================
        ' ================== Set Up for Slurry Walls =======================================
        '===================================================================================

        Dim Ieq, Epile As Double
        Dim k, nkp As Integer
        Dim myU2, Cv, Ca As Double
        Dim ConversionCa As UnitConversion
        '================= Slurry Wall =====================================
        '===================================================================
        Cv = 1.0#
        Ieq = 0.0#
        myU2 = 1

        ConversionCa = DetermineUnitConvertor(UnitConvert(MyU - 1), UnitConvert(MyU - 1))

        ' Unit index 2 and above rescale by ConvE / ConvEA; otherwise the factor stays 1.
        If MyU >= 2 Then myU2 = MyI.ConvE / MyI.ConvEA
        For k = nSt To nFin
            Ieq = Wsec.Diaphragm(0).Ixx
            MyW.EI(k, n) = Wsec.Econc * Ieq * myU2
        Next k

        For k = nSt To nFin
            Ca += MyW.EI(k, n)
        Next k

        ' Ca starts at the default 0, so this gives the mean of the values just written; since
        ' they are all equal, the result is that same EI.
        Ca /= (nFin - nSt + 1)

        For k = nSt To nFin
            MyW.EI(k, n) = Ca
        Next 'stage loop
    End Sub

#End Region

End Module
