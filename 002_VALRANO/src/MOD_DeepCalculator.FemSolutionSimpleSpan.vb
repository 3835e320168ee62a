Imports System.Math
Imports VALRANO.MOD_WallTemplate

Partial Module MOD_DeepCalculator

    Public Sub FEM_Solution_Fixed_SimpleSpan(ByVal MyN As Integer, ByRef MyW As WallResults, ByRef MyST As Stage, ByRef MySP As List(Of Support), ByRef MyGWT As GroundWaterStageData, ByRef MyB As Boring, ByVal DR_Side As Integer, ByVal RS_Side As Integer, ByRef MyU As Integer, ByVal Windex As Integer, ByRef DS As DesignSection, ByRef TempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef EchoString As String, ByRef MySpaceS As String, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result, ByVal FSeffectActions As Double, ByRef MySoils() As Soil, ByRef Winst As WallInstance, ByRef P3 As Project3D_Deep) '2319-2
        '----------------------------------------------------
        'DR_WL is the DRIVING-RESISTING water level 
        'RS_WL is the RESISTING-SEEPAGE water level
        ' IF RS = 1 THEN RS side is LEFT of wall i.e. negative X
        ' The corresponding values on RS_Side for RS_WL is used as OFFSET for displaying only , RS_WL=RS_side-RS_WL. This is not used elsewhere
        'For Strutted walls DR_WL is the GREATEST of either the left-driving, or the right-driving water level Pres. Similarly, RS_WL is the LOWEST of left-resisting and right-resisting water level pressure
        'DR_WL Is the Maximum from either the Left Driving or Right DRIVING side
        '2001-11-15--the negative reactions were causing serious problems. Therefore:
        'Incorporated Code Change to handle negative Reactions for fixed toe conditions
        '2003-Oct-01 Modified the fixed toe to have MBR as moment from the last support, to depth MBR  (added the new length MBR to Mtp = Mtop_about_i in Moment Distribution Method)
        'Converted to coupled DR_WL and RS_WL rather then the first defined.

        Dim A(), B(), C(), F() As Double
        Dim Nodearray(), Kindex() As Integer, iCount, NCount, i, j, OldI, NewI, NewNCount As Integer
        Dim Kwindex() As Integer, KW_index, BN, Fbn, iiN, kk, By1, By2, By3 As Integer
        Dim FindXXExcavation As Double
        Dim SUM(), Mi As Double
        Dim NodeString As String
        Dim ArrayII(,) As Double
        Dim toeBaseResistance As Double
        Dim NodeWP() As Integer
        Dim UseNetWaterMethod As Boolean
        Dim YT1 As Double
        Dim VI(), VJ(), Arr1(), Arr2(), Arr3(), Arr4(), Arr5(), ArrayD(), ArrayT() As Double
        Dim DL(), D1(), D2(), D3(), D4(), D5(), D6(), D7(), D8(), SUMD(), RR(), RL() As Double
        Dim Mtp, Mbp As Double

        Dim hh As Integer, iTemp As Integer
        Dim FirstBotNode As Integer

        UseNetWaterMethod = MOD_Stages.UseNetWaterMethod(MyST, TempUserCode.S(SoilCase1))

        ' The factors start at 1000, so an exit at NCount < 0, or a check that is switched off,
        ' leaves a large value.
        MyST.ToeFSpas = 1000
        MyST.ToeFSrot = 1000
        MyST.ToeFSembed = 1000
        MyST.ToeFS = 1000
        '1. FIND AND DEFINE NODE ARRAY TO APPLY FORCE
        NCount = -1
        For iCount = 0 To MySP.Count - 1
            ' Supports at 80 to 100 degrees inclusive are left out of the node list.
            If MySP(iCount).Angle >= 80 And MySP(iCount).Angle <= 100 Then Continue For
            If MySP(iCount).IsActive(MyN) Then 'Change 2018-03-23 added WallIndexEnd (fix already for shared reactions with macro)
                ' A support counts for this wall if either of its ends is on it.
                If MySP(iCount).WallIndex = Windex Or MySP(iCount).WallIndexEnd = Windex Then
                    NCount = NCount + 1
                    ReDim Preserve Nodearray(NCount)
                    ReDim Preserve Kindex(NCount)
                    '2023-09-08
                    Nodearray(NCount) = Find_iAtEL(MyW, MySP(iCount).Z)

                    FindXXExcavation = MyW.El(Nodearray(NCount)) 'this is the Y location of the support force

                    Kindex(NCount) = iCount                                                   'Change 2010-11-04
                    NodeString = NodeString & iCount & " ," & Nodearray(NCount) & vbNewLine   'Change 2010-11-04
                End If
            End If
        Next
        ReDim NodeWP(NCount)
        For iCount = 0 To NCount
            NodeWP(iCount) = Nodearray(iCount)
        Next

        'Remove any repetition of nodes from NodeWP() (It still has everything from NodeArray()
Loop_Dup:
        ' After each removal the scan restarts from the beginning. NodeWP ends up with distinct
        ' nodes in first-seen order.
        BN = NodeWP.GetUpperBound(0) 'BN=BackNode
        For iCount = 0 To BN - 1
            For iTemp = iCount + 1 To BN
                If NodeWP(iCount) = NodeWP(iTemp) Then
                    For j = iTemp To BN - 1
                        NodeWP(j) = NodeWP(j + 1)
                    Next
                    ReDim Preserve NodeWP(BN - 1)
                    GoTo Loop_Dup
                End If
            Next
        Next
        '----------------------End of Duplicate check

        'Create Kwindex that is the same size but now filled with -1s
        KW_index = NodeWP.GetUpperBound(0)
        ReDim Kwindex(KW_index)
        For iCount = 0 To KW_index : Kwindex(iCount) = -1 : Next

        ' Here several supports of this wall share a node. Kwindex counts the extra supports at
        ' each distinct node, and each row of ArrayII lists their MySP indices. Nodearray and
        ' Kindex collapse to one entry per node, with the first support as its representative.
        ' Example: supports 2 and 5 at node 12 give Kwindex 1 and an ArrayII row of 2, 5.
        If KW_index < NCount Then ' there are some spring of the same wall overlapping
            For iCount = 0 To KW_index
                For j = 0 To NCount
                    If NodeWP(iCount) = Nodearray(j) Then
                        Kwindex(iCount) += 1
                    End If
                Next
            Next

            NewNCount = 0
            For iCount = 0 To KW_index
                If Kwindex(iCount) > NewNCount Then NewNCount = Kwindex(iCount)
            Next
            ReDim ArrayII(KW_index, NewNCount)

            For iCount = 0 To KW_index
                i = 0
                For j = 0 To NCount
                    If NodeWP(iCount) = Nodearray(j) Then
                        ArrayII(iCount, i) = Kindex(j)
                        i += 1
                    End If
                Next
            Next

            ReDim Nodearray(KW_index), Kindex(KW_index)
            For iCount = 0 To KW_index
                Nodearray(iCount) = NodeWP(iCount)
                Kindex(iCount) = CInt(ArrayII(iCount, 0))
            Next
            NCount = KW_index 'reset it 
        End If


        'Bubble Sort for array a into Ascending order--
        '2. Sort Nodearray(iCount), Kindex(iCount) in ascending order by Node (Y direction) 
        For OldI = 0 To NCount
            For NewI = OldI To NCount
                If Nodearray(OldI) > Nodearray(NewI) Then
                    iTemp = Nodearray(OldI) : hh = Kindex(OldI)
                    Nodearray(OldI) = Nodearray(NewI) : Kindex(OldI) = Kindex(NewI)
                    Nodearray(NewI) = iTemp : Kindex(NewI) = hh
                End If
            Next
        Next
        'End of Bubble Sort

        '4. Find the starting node from the water level
        iTemp = MyST.SurfaceL.GetUpperBound(0)
        ' The lower of the two surface Y values next to the wall is the top of loading. ELpass can
        ' lower it further.
        YT1 = Min(MyST.SurfaceL(iTemp).Y, MyST.SurfaceR(0).Y)


        'Define user supplied water pressure as new bottomnode for analysis.  Still needs additional code to incorporate the upper most GWT from boreholes.
        If Winst.UseElPass Then
            YT1 = Min(YT1, Winst.ELpass)
        End If

        '6. Find index for last May node
        FirstBotNode = 0
        By2 = MyW.Nd
        ReDim VI(By2), VJ(By2), B(By2), C(By2), A(By2), Arr4(By2), Arr2(By2), Arr3(By2), ArrayD(By2), ArrayT(By2)

        Dim CantWallBelowExcavation As Boolean = False

        Place_LineLoadQ(MyN, A, MyW, MyST, MyGWT, MyB, YT1, DR_Side, Windex, DS, TempUserCode, SoilCase1, UseStandardFactorB, StandardFactor, EchoString, MySpaceS)

        Dim useTotalStress As Boolean = False
        If MyST.UndrainedAnalysis = 3 Then useTotalStress = True

        Place_TotalPres(MyN, MyW, B, C, YT1, DR_Side, TempUserCode.S(SoilCase1).F_WaterDR, TempUserCode.S(SoilCase1).F_WaterRES, UseNetWaterMethod, useTotalStress)

        Pass_WL_ToWall(MyW, MyN, B, C)

        For j = 0 To MyW.Nd()
            B(j) = Round(B(j), 4) : C(j) = Round(C(j), 4)
        Next

        '10. Find index for Excavation node----ALSO MAKE sure that only the structure BELOW the excavation is analysed--used for anchor tieback
        iiN = MyW.iExc(MyN)
        FindXXExcavation = MyW.El(iiN)
        ' Nodes grow downward, so supports below the excavation node are dropped and get no
        ' reaction from this analysis. If the first support is already below, NCount becomes -1
        ' and the sub exits.
        For iCount = 0 To NCount
            If Nodearray(iCount) > iiN Then ' if the node is below the Excavation Node---make the previous one the bottom node instead
                NCount = iCount - 1
                ReDim Preserve Nodearray(NCount)
                ReDim Preserve Kindex(NCount)
                Exit For
            End If
        Next

        If NCount < 0 Then Exit Sub

        ' The excavation node becomes the bottom node Fbn. If the last support sits on it,
        ' FirstBotNode = 1 shortens the distribution loops by one span. If the last support is
        ' above it, an extra node is appended with Kindex -1, meaning no support.
        If Nodearray(NCount) = iiN Then
            If Not CantWallBelowExcavation Then
                If iiN < MyW.Nd Then
                    Fbn = NCount
                    FirstBotNode = 1
                Else
                    Fbn = NCount
                    FirstBotNode = 1
                End If
            Else
                Fbn = NCount
            End If
        ElseIf Nodearray(NCount) < iiN And Not CantWallBelowExcavation Then
            Fbn = NCount + 1
            ReDim Preserve Nodearray(NCount + 1), Kindex(NCount + 1)
            Nodearray(NCount + 1) = iiN : Kindex(NCount + 1) = -1
        End If
        'set Fbn=NCount and ignore the backfill below the cant
        If CantWallBelowExcavation Then Fbn = NCount

        '11. DL is the Lever arm distance between the nodes
        ReDim DL(NCount), D1(Fbn), D2(Fbn), D4(Fbn), D3(Fbn), Arr1(Fbn), Arr5(Fbn), D5(Fbn)
        ReDim D6(Fbn), D7(Fbn), D8(Fbn), SUM(Fbn), SUMD(Fbn), RR(Fbn), RL(Fbn), F(Fbn)

        Dim NodeToNodeYL As Double
        For iTemp = 0 To Fbn
            Arr1(iTemp) = MyW.El(Nodearray(iTemp))
        Next
        For iTemp = 1 To Fbn
            DL(iTemp - 1) = Arr1(iTemp - 1) - Arr1(iTemp)
        Next
        'Modified for inclined walls:
        NodeToNodeYL = 1 'Default-vertical projection when NOT an inclined wall
        If Winst.WallIsInclined Then
            ' Span lengths are scaled by 1 / ReturnWallInclinedCosSine. A return value of 0.5
            ' doubles every span length.
            NodeToNodeYL = 1 / ReturnWallInclinedCosSine(Winst)   'add factor for finding the vertical MY along excavation in Mlat()
            'DL() is the distance along the wall only. Convert to Actual Vertical Distance
            For iTemp = 1 To Fbn
                DL(iTemp - 1) = DL(iTemp - 1) * NodeToNodeYL
            Next
        End If

        ' These are the distribution factors. Node 0 releases its whole unbalanced moment into the
        ' span below it. Every other node, including the bottom node, has factor 0 and keeps its
        ' moment, so it acts as a fixed end.
        D1(0) = 0 : D2(0) = 1  'Make Node equal to the Wall--then when support has slope, etc

        For iTemp = 1 To NCount
            D1(iTemp) = 0 : D2(iTemp) = 0
        Next
        If CantWallBelowExcavation Then
            D1(NCount) = 1 : D2(NCount) = 0
        Else
            D1(Fbn) = 0 : D2(Fbn) = 0
        End If

        Try
            D4(0) = Mtop_about_i(Nodearray(0), 0, MyW, A, B, C, 0, DR_Side, Winst)
        Catch ex As Exception
            D4(0) = 0
        End Try

        'Added FX_M1 Function 2016-10-10 for more details on the new calculation
        If Not CantWallBelowExcavation Then
            Try
                For kk = 0 To NCount - FirstBotNode
                    D3(kk) = FX_M1N(MyN, B, C, A, Nodearray(kk), Nodearray(kk + 1), MyW)  '// Change 10/Oct/2016
                    D3(kk) = FX_M1(MyN, B, C, A, Nodearray(kk), Nodearray(kk + 1), MyW, Winst)
                Next
            Catch ex As Exception
                For kk = 0 To NCount - 1 '// Change 10/Oct/2016
                    D3(kk) = FX_M1N(MyN, B, C, A, Nodearray(kk), Nodearray(kk + 1), MyW)  '// Change 10/Oct/2016
                    D3(kk) = FX_M1(MyN, B, C, A, Nodearray(kk), Nodearray(kk + 1), MyW, Winst)
                Next '// Change 10/Oct/2016
            End Try
        Else
            For kk = 0 To NCount - 1
                D3(kk) = FX_M1N(MyN, B, C, A, Nodearray(kk), Nodearray(kk + 1), MyW)
                D3(kk) = FX_M1(MyN, B, C, A, Nodearray(kk), Nodearray(kk + 1), MyW, Winst)
            Next
        End If

        If Not CantWallBelowExcavation Then
            D3(Fbn) = 0  'excavation is above the bottom node
        Else
            Try
                D3(Fbn) = Mbot_about_i(Nodearray(Fbn), MyW.Nd, MyW, A, B, C, 0, DR_Side, Winst)
                Mbp = Mbot_about_i(Nodearray(Fbn), MyW.Nd, MyW, A, B, C, 0, DR_Side, Winst)
            Catch ex As Exception
            End Try
        End If

        'Added FX_M2 Function 2016-10-10 for more details on the new calculation
        For kk = 1 To Fbn
            D4(kk) = FX_M2N(MyN, B, C, A, Nodearray(kk - 1), Nodearray(kk), MyW) '// Change 10/Oct/2016
            D4(kk) = FX_M2(MyN, B, C, A, Nodearray(kk - 1), Nodearray(kk), MyW)
        Next kk

        '4 & 5 SUPPORT CONTRIBUTION AND BOUNDARY FIXITY CONTRIBUTION TO MOMENT DISTRIBUTION
        For kk = 0 To Fbn
            Mi = D4(kk) + D3(kk)
            D5(kk) = -D1(kk) * Mi
            D6(kk) = -D2(kk) * Mi
            D4(kk) = D4(kk) + D5(kk)
            D3(kk) = D3(kk) + D6(kk)
        Next kk

        If Not CantWallBelowExcavation Then 'lots of code skip when cant bottom below excavation
            ' This runs a fixed 150 rounds with a carry-over of one half and no convergence test.
            ' With the factors above, only node 0 releases, so every round after the first adds
            ' zero.
            For iTemp = 1 To 150
                For kk = 0 To NCount - FirstBotNode '(20)
                    D7(kk + 1) = D6(kk) / 2
                    D8(kk) = D5(kk + 1) / 2
                    D4(kk + 1) = D4(kk + 1) + D7(kk + 1)
                    D3(kk) = D3(kk) + D8(kk)  '(26)
                Next kk

                For kk = 0 To Fbn  '(26)
                    Mi = D7(kk) + D8(kk)
                    D5(kk) = -D1(kk) * Mi  '(25)
                    D6(kk) = -D2(kk) * Mi
                    D4(kk) = D4(kk) + D5(kk)
                    D3(kk) = D3(kk) + D6(kk)
                Next kk
            Next
        Else 'logic does the calculations here when the Cant is below the Excavation or discontinuity
            For iTemp = 1 To 50
                For kk = 0 To NCount - 1
                    D7(kk + 1) = D6(kk) / 2
                    D8(kk) = D5(kk + 1) / 2
                    D4(kk + 1) = D4(kk + 1) + D7(kk + 1)
                    D3(kk) = D3(kk) + D8(kk)
                Next

                For kk = 0 To NCount
                    Mi = D7(kk) + D8(kk)
                    D5(kk) = -D1(kk) * Mi
                    D6(kk) = -D2(kk) * Mi
                    D4(kk) = D4(kk) + D5(kk)
                    D3(kk) = D3(kk) + D6(kk)
                Next
            Next
        End If
        'E. FIND THE LOAD ABOVE THE FIRST NODE
        Try
            For kk = 0 To Nodearray(0) - 1
                ' Each element load is the trapezoid of C at its top node and B at its bottom
                ' node, times the vertical length, plus the point load A at the node. Example: C =
                ' 10, B = 20, 0.5 apart gives 7.5.
                SUM(0) = SUM(0) + ((C(kk) + B(kk + 1)) * NodeToNodeYL * (MyW.El(kk) - MyW.El(kk + 1))) / 2 + A(kk)
            Next kk
            ' The line load sitting exactly on the first support node goes to that node when no span lies below it.
            If Fbn = 0 Then SUM(0) = SUM(0) + A(Nodearray(0))
        Catch ex As Exception
            SUM(0) = 0
        End Try

        If CantWallBelowExcavation Then
            '----Only if the CANT is below the excavation---
            Try
                For kk = Nodearray(NCount) To MyW.Nd - 1
                    SUMD(NCount) = SUMD(NCount) + (C(kk) + B(kk + 1)) * NodeToNodeYL * (MyW.El(kk) - MyW.El(kk + 1)) / 2 + A(kk)
                Next kk
                SUMD(0) = SUMD(0) + A(Nodearray(NCount))  '(20)
            Catch ex As Exception
            End Try
        End If
        '****************************************************************
        'E2.  FIND EFFECT OF DISTRIBUTED REACTIONS BETWEEN THE NODES
        '****************************************************************
        For By2 = 1 To Fbn '(23)
            Mi = 0
            ' FindXXExcavation is reused here as the span load total. After the loop it holds the
            ' last span's total, and it still holds that value when passed to FS_Toe_MULTI below.
            FindXXExcavation = 0

            For kk = Nodearray(By2 - 1) To Nodearray(By2) - 1
                FindXXExcavation = FindXXExcavation + ((C(kk) + B(kk + 1)) * NodeToNodeYL * (MyW.El(kk) - MyW.El(kk + 1))) / 2 + A(kk)
            Next kk
            Mi = Mtop_about_i(Nodearray(By2), Nodearray(By2 - 1), MyW, A, B, C, 0, DR_Side, Winst)

            ' The moment of the span load about the lower node, divided by the span length, is the
            ' share carried by the upper node. The rest goes to the lower node. Example: load 30,
            ' moment 45, span 3 gives 15 up and 15 down.
            SUMD(By2 - 1) = Mi / DL(By2 - 1)
            SUM(By2) = FindXXExcavation - SUMD(By2 - 1)
        Next By2

        ' Zeroing every moment below node 0 leaves an end-moment correction only on the span from
        ' the first support. Each lower span is then solved as simply supported.
        If Not CantWallBelowExcavation Then
            For kk = 1 To Fbn
                D4(kk) = 0
                D3(kk) = 0
            Next
            ' When Fbn equals NCount this loop reads D4(NCount + 1) past the array end. The catch
            ' then repeats the work for spans 0 to NCount - 1, giving the same values.
            Try
                For kk = 0 To NCount
                    Mi = D3(kk) + D4(kk + 1)
                    RL(kk) = -Mi / DL(kk)   'MBL/DL
                    RR(kk + 1) = Mi / DL(kk)
                Next
            Catch ex As Exception
                For kk = 0 To NCount - 1
                    Mi = D3(kk) + D4(kk + 1)
                    RL(kk) = -Mi / DL(kk)   'MBL/DL
                    RR(kk + 1) = Mi / DL(kk)
                Next
            End Try
        Else
            For kk = 1 To NCount - 1
                D4(kk) = 0
                D3(kk) = 0
            Next
            For kk = 0 To NCount - 1
                Mi = D3(kk) + D4(kk + 1)
                RL(kk) = -Mi / DL(kk)   'MBL/DL
                RR(kk + 1) = Mi / DL(kk)
            Next
        End If
        'F. CALCULATE TOTAL REACTIONS AT EACH NODE------
        For kk = 0 To Fbn
            ' The total reaction is the node's share from the span above (SUM), its share from the
            ' span below (SUMD) and the end-moment corrections RL and RR.
            F(kk) = SUM(kk) + SUMD(kk) + RL(kk) + RR(kk)
        Next kk
        kk = 0
        ' Node 0 has no span above it, so RR is left out.
        F(kk) = SUM(kk) + SUMD(kk) + RL(kk)

        'Place the reactions as point forces on the wall nodes
        For kk = 0 To Fbn
            Arr4(Nodearray(kk)) = -F(kk)
        Next kk

        RedistributeSharedReactions(Kindex, MySP, F)


        'Assign to Support as Reaction for Lateral Force
        For kk = 0 To NCount
            Place_SupportReaction(MyN, MySP(Kindex(kk)), MyW.S, F(kk), DR_Side, Windex, OptRecordXML, MyXML, FSeffectActions, Winst, DS.ProjectInfo)
        Next

        '    PROGRAM  CALCULATES SHEAR AND MOMENT
        '---------------------------------------------------------------------------------------------------------------
        Place_Shear(MyN, MyW, VI, VJ, B, C, A, Arr4, Winst)
        For kk = 0 To Fbn : Mtp = D4(kk) : Mbp = D3(kk) : Next kk
        Place_MomentFromNodeToNode(MyN, MyW, Arr2, VI, VJ, B, C, A, 0, Nodearray(0), Winst)
        Mi = Arr2(Nodearray(0))
        ' This call may overwrite the moment at the first support node. It is saved in Mi first
        ' and restored after.
        If Nodearray.GetUpperBound(0) > 0 Then
            Place_MomentFromNodeToNode(MyN, MyW, Arr2, VI, VJ, B, C, A, Nodearray(0), Nodearray(1), Winst)
            ' The moment is forced to zero at the lower support of each span, matching the simply
            ' supported spans.
            Arr2(Nodearray(1)) = 0
        End If
        Arr2(Nodearray(0)) = Mi
        If Nodearray.GetUpperBound(0) > 1 Then
            For kk = 1 To Nodearray.GetUpperBound(0) - 1
                Place_MomentFromNodeToNode(MyN, MyW, Arr2, VI, VJ, B, C, A, Nodearray(kk), Nodearray(kk + 1), Winst)
                Arr2(Nodearray(kk + 1)) = 0
            Next
        End If
        ' The moment sign is flipped for the whole wall before the section EI is set up.
        For kk = 0 To MyW.El.GetUpperBound(0) : Arr2(kk) *= -1 : Next

        MOD_Walls.SetUpWallEI(MyW, MyN, Arr2, MyU, DS, DS.GetWallSection(Windex, P3), DS.UseRT_Wall(Windex), Windex, P3)

        'Change based on geogrid issues 2013-Aug
        Mtp = Arr2(iiN)
        If iiN < MyW.Nd Then Mtp = Arr2(iiN + 1)
        ' End of change 2013

        '19. ADD TO PREVIOUS ARRAY RESULTS THE CANT CALCULATIONS
        If Not CantWallBelowExcavation Then
            'Fill in the results below the excavation with zero
            If iiN + 1 < MyW.Nd Then
                C(iiN) = 0
                VJ(iiN) = 0
                For J = iiN + 1 To MyW.Nd
                    B(J) = 0 : C(J) = 0
                    VI(J) = 0 : VJ(J) = 0 : A(J) = 0 : Arr2(J) = 0
                Next
            End If
            Call Place_CantSlope(MyN, MyW, Arr3, Arr2, VI, VJ, B, C, A, DS.ProjectInfo, Winst)  '(44)
            Call Place_CantDeflections(MyN, MyW, ArrayD, ArrayT, Arr3, Arr2, VI, VJ, B, C, A, DS.ProjectInfo, Winst)  '(45)
            '(46)  'This call realligns the Originally computed diaphragm wall to points
            '(46)  'In the line of the support by first determining the deflection associated 
            '(46)  'with any cant slopes.
            'the array always proceeds up the wall to the excavation
            Call Reallign_DX(MyN, MyW, iiN, Nodearray(0), ArrayD, 0, 0, False, True, False)
            'Change Added on Aug 4, 1999 to prevent infinite deflections along cant below excavation
            Call Reallign_DX(MyN, MyW, iiN, Nodearray(NCount), ArrayD, 0, 0, False, True, False)
            ' Deflections are realigned span by span from the bottom support upward.
            For J = NCount To 1 Step -1
                Call Reallign_DX(MyN, MyW, Nodearray(J), Nodearray(J - 1), ArrayD, 0, 0, False, True, False)
            Next
        Else
            Call Place_CantSlope(MyN, MyW, Arr3, Arr2, VI, VJ, B, C, A, DS.ProjectInfo, Winst)  '(44)
            Call Place_CantDeflections(MyN, MyW, ArrayD, ArrayT, Arr3, Arr2, VI, VJ, B, C, A, DS.ProjectInfo, Winst)  '(45)
            '(46)  'This call realligns the Originally computed diaphragm wall to points
            '(46)  'In the line of the support by first determining the deflection associated 
            '(46)  'with any cant slopes.
            Call Reallign_DX(MyN, MyW, Nodearray(Fbn), Nodearray(NCount - 1), ArrayD, 0, 0, False, True, True)
            If NCount - 1 > 1 Then
                For J = NCount - 1 To 1 Step -1
                    Try
                        Call Reallign_DX(MyN, MyW, Nodearray(J), Nodearray(J - 1), ArrayD, 0, 0, False, True, False)
                    Catch ex As Exception
                        MsgBox(ex.ToString)
                    End Try
                Next
            End If
        End If

        If MyST.UseBaseResistanceInToeFS Then
            Dim CI As New ToeBaseResistanceCalculator
            ' When base resistance is off, toeBaseResistance stays 0 for the passive check.
            toeBaseResistance = CI.BaseResistance(MyN, MyST, MyW, DS, MyB, Windex, MySoils, TempUserCode, MyXML, True, Winst, P3)
        End If

        '----------------------------------------------------------------
        Try
            If MyST.Use_FS_ROT Then
                MyST.ToeFSrot = FS_Toe_MULTI(MyN, MyW, MyST, DR_Side, Nodearray(NCount), A, MyW.El(MyW.iExc(MyN)), FindXXExcavation, _
                    TempUserCode.S(SoilCase1).F_WaterDR, TempUserCode.S(SoilCase1).F_WaterRES, UseNetWaterMethod, MyST.ToeFSrot_Mdr, _
                    MyST.ToeFSrot_Mres, False, EchoString, MySpaceS, OptRecordXML, MyXML, useTotalStress, Winst, DS.ProjectInfo)
            End If

            If Not CantWallBelowExcavation Then
                ' When the bottom reaction is zero the passive check is skipped and ToeFSpas stays
                ' 1000.
                If MyST.Use_FS_PAS And F(Fbn) <> 0 Then
                    MyST.ToeFSpas = FS_Toe_MULTI_PAS(MyN, MyW, MyST, DR_Side, Nodearray(NCount), A, MyW.El(MyW.iExc(MyN)), F(Fbn), Nodearray(Fbn), Mi, _
                        TempUserCode.S(SoilCase1).F_WaterDR, TempUserCode.S(SoilCase1).F_WaterRES, UseNetWaterMethod, MyST.ToeFSpas_Fdr, _
                        MyST.ToeFSpas_Fres, EchoString, MySpaceS, OptRecordXML, MyXML, useTotalStress, toeBaseResistance, Winst, DS.ProjectInfo)
                End If
            Else
                If MyST.Use_FS_PAS Then
                    i = (Int(Nodearray(NCount) + MyW.iExc(MyN)) / 2)
                    MyST.ToeFSpas = FS_Toe_MULTI_PAS_TOTAL(MyN, MyW, MyST, DR_Side, Nodearray(NCount), A, MyW.El(MyW.iExc(MyN)), i, Mi, _
                        TempUserCode.S(SoilCase1).F_WaterDR, TempUserCode.S(SoilCase1).F_WaterRES, UseNetWaterMethod, MyST.ToeFSpas_Fdr, _
                        MyST.ToeFSpas_Fres, EchoString, MySpaceS, OptRecordXML, MyXML, useTotalStress, toeBaseResistance, Winst, DS.ProjectInfo)
                End If
            End If

            ' With both checks on, the smaller factor governs. With neither on, ToeFS stays 1000
            ' and HasFailed is False.
            If (MyST.Use_FS_PAS And MyST.Use_FS_ROT) Then
                MyST.ToeFS = Min(MyST.ToeFSpas, MyST.ToeFSrot)
                MyST.ReqToe = Max(Mi, FindXXExcavation)
            End If
            If (MyST.Use_FS_PAS And Not MyST.Use_FS_ROT) Then MyST.ToeFS = MyST.ToeFSpas : MyST.ReqToe = Mi
            If (Not MyST.Use_FS_PAS And MyST.Use_FS_ROT) Then MyST.ToeFS = MyST.ToeFSrot : MyST.ReqToe = FindXXExcavation

            If MyST.ToeFS < 1 Then MyST.HasFailed = True Else MyST.HasFailed = False

        Catch e2 As Exception
            ' Any exception in the toe checks marks the stage as failed with ToeFS = 1.
            MyST.ToeFS = 1 : MyST.HasFailed = True
        End Try

        If Not CantWallBelowExcavation Then
            Set_Value(CDbl(0), Nodearray(Fbn), MyW.Nd, Arr2)  '(53)
            Set_Value(CDbl(0), Nodearray(Fbn), MyW.Nd, VJ)  '(54)
            Try
                Set_Value(CDbl(0), Nodearray(Fbn) + 1, MyW.Nd, VI)
            Catch e2 As Exception
            End Try
        End If

        ' Results are stored in stage column MyN for every wall node.
        For kk = 0 To MyW.Nd() '(55)
            MyW.VI(kk, MyN) = VI(kk)
            MyW.VJ(kk, MyN) = VJ(kk)
            MyW.M(kk, MyN) = Arr2(kk)
            MyW.dx(kk, MyN) = ArrayD(kk)
        Next kk

        'Shared supports: split the node reaction among the supports at the same node
        '--------------------------------------
        By1 = NodeWP.GetUpperBound(0)
        NewI = -1
        For By2 = 0 To MySP.Count - 1
            If MySP(By2).IsActive(MyN) Then
                NewI = NewI + 1
            End If
        Next

        ' The split runs only when more supports are active in the stage than there are distinct
        ' nodes. Each of the Kwindex + 1 supports at a node gets an equal share. Example: F = 90
        ' with Kwindex 2 gives 30 each.
        If NewI > By1 Then
            For By2 = 0 To NCount  '(57)
                FindXXExcavation = MyW.El(Nodearray(By2))
                iTemp = Array.IndexOf(NodeWP, Nodearray(By2))
                For By3 = 0 To Kwindex(iTemp) '(58)
                    Mi = F(By2) / (Kwindex(iTemp) + 1)
                    Place_SupportReaction(MyN, MySP(CInt(ArrayII(iTemp, By3))), MyW.S, Mi, DR_Side, Windex, OptRecordXML, MyXML, FSeffectActions, Winst, DS.ProjectInfo)
                Next
            Next
        End If

    End Sub

End Module
