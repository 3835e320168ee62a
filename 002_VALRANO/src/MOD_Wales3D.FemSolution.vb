Imports System.Math

Imports VALRANO.MOD_3D_Utilitites
Imports VALRANO.MOD_WALLS3D

Imports info.lundin.math


Partial Module MOD_Wales3D


    Partial Public Class WaleSegment

        Private Sub FEM_Solution(ByVal MyN As Integer,
                               ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result,
                               ByRef MyIndex As Integer, ByRef p3 As Project3D_Deep)

            '이시방향 해석
            Dim i, j, k As Integer
            Dim NewArr1() As Double
            Dim NewArrK() As Integer
            Dim NewArrL() As Integer
            Dim NewArrD() As Integer
            Dim NewArr2(,) As Double
            Dim NewArr2K(,) As Integer
            Dim NewArr2L(,) As Integer

            Dim ArrLast_Index As Integer = -1


            Dim IPointLoad() As Integer

            Dim LN8 As Double

            Dim Ik1 As Integer

            Dim Nint(), Nout() As Integer
            Dim nMax, iElem, iElemLast, KMax As Integer
            Dim XP(), xi(), xj(), yi(), yj(), LELEM(), DRC(), D14DR(), D14P(), OffsetToFace() As Double
            Dim WX As List(Of Double)
            Dim ID As List(Of Boolean)
            Dim IDR As List(Of Boolean)
            Dim IDPT As List(Of Boolean)
            Dim IDRPT As List(Of Boolean)
            Dim checkPoint As List(Of Double)

            Dim [iS], iPointReset As Integer

            Dim StructModel As FEManalysis

            Dim blSolved As Boolean


            If OptRecordXML = True Then
                MyXML.Add_SimpleText(" ")
                MyXML.Add_SimpleText("Perform wale beam analysis for stage: " & MyN)
                MyXML.Add_SimpleText("Pin reactions assumed at each horizontal support along waler beam.")
            End If

            ' A joined start contributes a support at x=0 (the default of ReDim) with type 2.
            If Me.StartWalerIndex >= 0 Then
                ReDim NewArr1(0)
                ReDim NewArrK(0)
                ReDim NewArrL(0)
                ReDim NewArrD(0)
                NewArrK(0) = 2
            Else
                i = i                                   'dummy statement for a breakpoint
            End If

            ' The last l value is the waler length, passed on to place the anchors.
            LN8 = MyWaler.l(MyWaler.l.GetUpperBound(0))

            PositionStrutArrays(p3.Struts3D, MyN, NewArr1, NewArrK, NewArrL, MyIndex, NewArrD, p3.NODES, p3.NODES_VAR, p3.WallPerimeters)
            PositionAnchorArrays(p3.Anchors3D, MyN, NewArr1, NewArrK, NewArrL, MyIndex, NewArrD, LN8, p3.NODES, p3.NODES_VAR, p3.WallPerimeters)

            ' A joined end contributes a support at the waler's last l position with type 2.
            If Me.EndWalerIndex >= 0 Then
                ArrLast_Index = NewArr1.GetUpperBound(0) + 1
                ReDim Preserve NewArr1(ArrLast_Index)
                ReDim Preserve NewArrK(ArrLast_Index)
                ReDim Preserve NewArrL(ArrLast_Index)
                ReDim Preserve NewArrD(ArrLast_Index)
                NewArr1(ArrLast_Index) = MyWaler.l(MyWaler.l.GetUpperBound(0))
                NewArrK(ArrLast_Index) = 2
            Else
                ArrLast_Index = NewArr1.GetUpperBound(0)
            End If


            ReDim IPointLoad(ArrLast_Index)

            ' Every swap is applied to all four arrays so they stay aligned by position. Because
            ' the test is <=, entries at equal positions are exchanged, so their order among ties
            ' is not their input order.
            For j = 0 To NewArr1.GetUpperBound(0) - 1
                For i = j + 1 To NewArr1.GetUpperBound(0)
                    If NewArr1(i) <= NewArr1(j) Then
                        SwapValues(NewArr1(i), NewArr1(j))
                        SwapValues(NewArrK(i), NewArrK(j))
                        SwapValues(NewArrL(i), NewArrL(j))
                        SwapValues(NewArrD(i), NewArrD(j))
                    End If
                Next
            Next

            For i = 0 To ArrLast_Index
                IPointLoad(i) = Find_iAtX(NewArr1(i))
            Next
            i = ArrLast_Index
            IPointLoad(i) = Find_iAtX(NewArr1(i))

            ReDim Nint(ArrLast_Index)
            For i = 0 To ArrLast_Index
                Nint(i) = IPointLoad(i)
            Next

            ' Removes repeated node indices, keeping the first occurrence. After every removal the
            ' scan restarts from the top, and the loop ends only when a full pass finds no repeat.
            Do
                nMax = Nint.GetUpperBound(0)
                For i = 0 To nMax - 1
                    For j = i + 1 To nMax
                        If Nint(i) = Nint(j) Then
                            For k = j To nMax - 1
                                Nint(k) = Nint(k + 1)  'remove repeats
                            Next
                            ReDim Preserve Nint(nMax - 1)
                            GoTo L0
                        End If
                    Next
                Next
                Exit Do
L0:
            Loop

            ' Nout starts at -1, so after counting it holds the occurrences minus one. For
            ' example, node indices 3,7,7,12 give Nint 3,7,12, Nout 0,1,0 and iS 1. When there are
            ' no repeats, Nout stays -1 and NewArr2, NewArr2K and NewArr2L are never allocated
            ' before being passed on.
            nMax = Nint.GetUpperBound(0)
            ReDim Nout(nMax)
            For i = 0 To nMax
                Nout(i) = -1
            Next

            ' IPointLoad and NewArrD/K/L are rebuilt without Preserve, so each node keeps only the
            ' first support listed for it in NewArr2/K/L. ArrLast_Index then becomes the number of
            ' distinct support nodes minus one.
            If nMax < ArrLast_Index Then 'then generate the new permutaiton
                For i = 0 To nMax
                    For j = 0 To ArrLast_Index
                        If Nint(i) = IPointLoad(j) Then Nout(i) += 1
                    Next
                Next

                [iS] = 0                                'initial value of iS needs to be 0.
                For i = 0 To nMax
                    If Nout(i) > [iS] Then [iS] = Nout(i)   'find array size
                Next
                ' The second dimension is [iS], which gives iS+1 slots. That is the largest number
                ' of supports sharing one node.
                ReDim NewArr2(nMax, [iS])
                ReDim NewArr2K(nMax, [iS])
                ReDim NewArr2L(nMax, [iS])
                For i = 0 To nMax
                    Ik1 = 0
                    For j = 0 To ArrLast_Index
                        If Nint(i) = IPointLoad(j) Then
                            NewArr2(i, Ik1) = NewArrD(j)
                            NewArr2K(i, Ik1) = NewArrK(j)
                            NewArr2L(i, Ik1) = NewArrL(j)
                            Ik1 += 1                    'keep track
                        End If
                    Next
                Next


                ReDim IPointLoad(nMax)
                ReDim NewArrD(nMax)
                ReDim NewArrK(nMax)
                ReDim NewArrL(nMax)
                For i = 0 To nMax
                    IPointLoad(i) = Nint(i)             'Update Point Load Arrays
                    NewArrD(i) = NewArr2(i, 0)
                    NewArrK(i) = NewArr2K(i, 0)
                    NewArrL(i) = NewArr2L(i, 0)
                Next
                ArrLast_Index = nMax
            End If

            iElem = 0
            KMax = MyWaler.x.GetUpperBound(0)


            ReDim XP(KMax)
            ReDim xi(KMax)
            ReDim xj(KMax)
            ReDim yi(KMax)
            ReDim yj(KMax)
            ReDim LELEM(KMax)
            ReDim DRC(KMax)

            ReDim D14DR(KMax)
            ReDim D14P(KMax)
            ReDim OffsetToFace(KMax)


            For i = 0 To KMax
                xi(i) = MyWaler.RES(MyN).wi(i)
                yj(i) = MyWaler.RES(MyN).wj(i)
            Next

            ' Captured after the repeats are collapsed, so reactions are sized per distinct
            ' support node.
            iElemLast = ArrLast_Index

            iElem = 1

            WX = New List(Of Double)
            checkPoint = New List(Of Double)
            ID = New List(Of Boolean)
            IDR = New List(Of Boolean)
            IDPT = New List(Of Boolean)
            IDRPT = New List(Of Boolean)

            ' The first support position is always 0.0, and the last is the final entry of NewArr1.
            ' Inner positions are taken from NewArr1(1) up to its second-to-last entry, skipping those on a node already taken.
            WX.Add(0.0)
            ID.Add(True)
            IDR.Add(False)                                              'assume released end = False

            For i = 1 To NewArr1.Length - 2
                If Find_iAtX(NewArr1(i)) <> Find_iAtX(WX(WX.Count - 1)) And Find_iAtX(NewArr1(i)) <> Find_iAtX(NewArr1(NewArr1.GetUpperBound(0))) Then
                    WX.Add(NewArr1(i))
                    ID.Add(True)
                    IDR.Add(False)                                          'assume released end = False
                End If
            Next

            WX.Add(NewArr1(NewArr1.GetUpperBound(0)))
            ID.Add(True)
            IDR.Add(False)                                              'assume released end = False

            ' Adds a free node midway between each pair of supports. For example, WX 0,4,10 gives
            ' check points 0,2,4,7,10, with IDPT True,False,True,False,True.
            For i = 1 To WX.Count - 1

                'this gets each pair
                checkPoint.Add(WX(i - 1))
                IDPT.Add(ID(i - 1))
                IDRPT.Add(IDR(i - 1))

                checkPoint.Add((WX(i - 1) + WX(i)) / 2)
                IDPT.Add(False)
                IDRPT.Add(False)

            Next

            checkPoint.Add(WX(WX.Count - 1))

            IDPT.Add(ID(WX.Count - 1))
            IDRPT.Add(IDR(WX.Count - 1))

            ' The corner pin is placed inside the beam, at half the adjoining plan width (type 1)
            ' or at the full width (type 2). For example, width 0.6 with type 1 puts it at 0.3.
            ' The node at x=0 is then freed, so the stub from 0 to the pin is a cantilever. The
            ' list stays ordered only while this distance is below the first midpoint.
            If StartFixPointType > 0 And StartWalerIndex >= 0 Then

                With p3.WaleSegments(StartWalerIndex)
                    Dim xuniquePoint As Double
                    xuniquePoint = .ReturnCornerPointPinDistanceFromStart(StartFixPointType, p3)

                    checkPoint.Insert(1, xuniquePoint)

                    Dim Rich_xUnique_PtNum As Integer = 1

                    IDPT(0) = False
                    IDRPT(0) = False

                    IDPT.Insert(Rich_xUnique_PtNum, True)             'Because we cannot have any released loads on fixed pin corner to element   2013-11-05
                    IDRPT.Insert(Rich_xUnique_PtNum, False)             'With released end = False


                End With

            End If


            ' The end pin is inserted before the last point, and the last point is freed, so the
            ' beam overhangs past the pin. For example, length 12, width 0.6 and type 2 put the
            ' pin at 11.4.
            If EndFixPointType > 0 And EndWalerIndex >= 0 Then

                With p3.WaleSegments(EndWalerIndex)

                    Dim xuniquePoint As Double
                    xuniquePoint = .ReturnCornerPointPinDistanceEndFromStart(EndFixPointType, Me, p3)

                    Dim ixPtUnique As Integer = checkPoint.Count - 1
                    checkPoint.Insert(ixPtUnique, xuniquePoint)

                    IDPT.Insert(ixPtUnique, True)             'Because we cannot have any released loads on fixed pin corner to element   2013-11-05
                    IDRPT.Insert(ixPtUnique, False)             'With released end = False

                    Dim Rich_xUnique_PtNum As Integer = checkPoint.Count - 1
                    IDPT(Rich_xUnique_PtNum) = False
                    IDRPT(Rich_xUnique_PtNum) = False


                End With

            End If

            'Set the structural model

            StructModel = New FEManalysis

            ' Nodes are numbered from 1, and node i lies at checkPoint(i-1). Fixed nodes restrain
            ' both translations but not rotation, so each support acts as a pin.
            For i = 1 To checkPoint.Count
                StructModel.AddNewNode(checkPoint(i - 1), 0, i)

                If IDPT(i - 1) = True Then
                    StructModel.FixNode(i, True, True, False)
                End If

            Next

            ' Element i joins nodes i and i+1, which makes elementlist(i-1) the span from
            ' checkPoint(i-1) to checkPoint(i).
            For i = 1 To checkPoint.Count - 1

                ' IDRPT is set False for every point above, so every element is built with this
                ' flag False.
                If IDRPT(i - 1) = True Then
                    StructModel.AddNewElements(i, i, i + 1, 1,
                                               Return_E(p3), Return_I(p3), True, False, False)
                Else
                    StructModel.AddNewElements(i, i, i + 1, 1,
                                               Return_E(p3), Return_I(p3), False, False, False)
                End If

            Next


            ' Each waler segment's linear load is placed on the finite element covering it, in
            ' element-local coordinates measured from that element's start node.
            For i = 0 To MyWaler.l.GetUpperBound(0) - 1                     'check element to element

                Dim xele1, xele2 As Double
                Dim w1, w2 As Double
                xele1 = MyWaler.l(i)
                xele2 = MyWaler.l(i + 1)
                w1 = MyWaler.RES(MyN).wj(i)
                w2 = MyWaler.RES(MyN).wi(i + 1)

                For iPointReset = 1 To checkPoint.Count - 1                 'check each point

                    Dim xunique1, xunique2 As Double

                    xunique1 = checkPoint(iPointReset - 1)
                    xunique2 = checkPoint(iPointReset)

                    'Check if line is to be divided
                    If Round(xele1, 5) >= Round(xunique1, 5) And Round(xele2, 5) <= Round(xunique2, 5) Then
                        'elements within points

                        With StructModel.elementlist(iPointReset - 1)                   'elements start index at 0
                            .inputDistributedLoad(xele1 - xunique1, xele2 - xunique1,   'localx1, localx2, load1, load2
                                                      -w1, -w2)                         'signs need to be switched from + uplift to + downforce

                        End With

                        Exit For                                                        'if the loading is already acting within the segment, exit for and check next element.

                    ElseIf Round(xele1, 5) >= Round(xunique1, 5) And Round(xele1, 5) < Round(xunique2, 5) And Round(xele2, 5) > Round(xunique2, 5) Then
                        'xele1 is inside one element, and xele2 is either in another element or at beyond the last point

                        Dim w2Alt As Object = w1 + (w2 - w1) * (xunique2 - xele1) / (xele2 - xele1)

                        ' The load is split at xunique2 using the linearly interpolated intensity
                        ' w2Alt. For example, w1=10, w2=20, xele1=3, xele2=5 and xunique2=4 give
                        ' w2Alt=15.
                        With StructModel.elementlist(iPointReset - 1)
                            .inputDistributedLoad(xele1 - xunique1, xunique2 - xunique1,   'localx1, localx2, load1, load2
                                                      -w1, -w2Alt)                         'signs need to be switched from + uplift to + downforce

                        End With

                        ' Past the last check point there is no next element. The exception is
                        ' caught, and the portion beyond that point is not applied.
                        Try
                            With StructModel.elementlist(iPointReset)
                                .inputDistributedLoad(0, xele2 - xunique2,   'localx1, localx2, load1, load2
                                                      -w2Alt, -w2)                         'signs need to be switched from + uplift to + downforce

                            End With
                        Catch ex As Exception
                            i = i                           'dummy line for a breakpoint
                        End Try


                        Exit For                                                        'if the loading is already acting within the segment, exit for and check next element.

                    End If
                Next

            Next

            For i = 0 To MyWaler.l.GetUpperBound(0)                    'Add Anchor Point Load each strut

                For iPointReset = 1 To checkPoint.Count - 1
                    ' Both bounds are inclusive, so a load sitting on a check point goes to the
                    ' element that ends there. The exception is x=0, which goes to the first
                    ' element. The loop exits on the first match even when QL is zero.
                    If MyWaler.l(i) >= checkPoint(iPointReset - 1) And MyWaler.l(i) <= checkPoint(iPointReset) Then
                        If MyWaler.RES(MyN).QL(i) <> 0 Then

                            With StructModel.elementlist(iPointReset - 1)
                                .inputPointLoad(MyWaler.l(i) - checkPoint(iPointReset - 1),
                                              -MyWaler.RES(MyN).QL(i))
                            End With

                        End If
                        Exit For
                    End If
                Next

            Next

            blSolved = StructModel.solve

            If blSolved = True Then

                Dim iStep As Single = p3.GeneralInfo.ConvDX
                Dim results As Single(,)


                'post process results


                'MEMBER DESIGN AND STORE INTO ARRAY
                For i = 0 To LELEM.GetUpperBound(0)
                    For k = 1 To checkPoint.Count - 1
                        ' Strictly inside an element, moment and deflection are continuous, so
                        ' both sides are given the same value.
                        If MyWaler.l(i) > checkPoint(k - 1) And MyWaler.l(i) < checkPoint(k) Then

                            With StructModel.elementlist(k - 1)

                                Dim ResOut As Single(,)
                                Dim ResOutG As Single(,)

                                ' Row 2 of the returned matrix is stored as shear and row 3 as
                                ' moment.
                                ResOut = .GetNQMi(MyWaler.l(i) - checkPoint(k - 1))
                                MyWaler.RES(MyN).VI(i) = ResOut(2, 1)

                                ResOutG = .GetNQM(MyWaler.l(i) - checkPoint(k - 1))
                                MyWaler.RES(MyN).VJ(i) = ResOutG(2, 1)

                                MyWaler.RES(MyN).MI(i) = ResOut(3, 1)
                                MyWaler.RES(MyN).MJ(i) = ResOut(3, 1)
                                ' Deflections are divided by ConvDX before being stored.
                                MyWaler.RES(MyN).DYI(i) = .GetU(MyWaler.l(i) - checkPoint(k - 1)) / iStep
                                MyWaler.RES(MyN).DYJ(i) = MyWaler.RES(MyN).DYI(i)


                            End With

                        Else

                            If MyWaler.l(i) = checkPoint(k - 1) Then

                                With StructModel.elementlist(k - 1)
                                    Dim ResOutG As Single(,)
                                    ResOutG = .GetNQM(0.0001)
                                    MyWaler.RES(MyN).VJ(i) = ResOutG(2, 1)
                                    MyWaler.RES(MyN).MJ(i) = ResOutG(3, 1)
                                    MyWaler.RES(MyN).DYJ(i) = .GetU(0.0001) / iStep
                                End With

                            End If

                            If MyWaler.l(i) = checkPoint(k) Then

                                With StructModel.elementlist(k - 1)
                                    Dim ResOut As Single(,)
                                    ' 0.9999 of the local distance reads the values just before
                                    ' the element end, so the support's jump in shear is not
                                    ' averaged. For example, an element from 4 to 7 with the node
                                    ' at 7 is read at 2.9997.
                                    ResOut = .GetNQM(0.9999 * (MyWaler.l(i) - checkPoint(k - 1)))
                                    MyWaler.RES(MyN).VI(i) = ResOut(2, 1)
                                    MyWaler.RES(MyN).MI(i) = ResOut(3, 1)
                                    MyWaler.RES(MyN).DYI(i) = .GetU(MyWaler.l(i) - checkPoint(k - 1)) / iStep
                                End With

                            End If

                        End If
                    Next
                Next




                'Pull reactions and add back in support loads

                Dim RXAll() As Double
                ' One reaction per distinct support node, iElemLast+1 values in all, read from
                ' column 1 at rows 2, 4, 6 and so on.
                RXAll = New Double(iElemLast) {}

                results = StructModel.ReturnReactions

                For i = 0 To iElemLast
                    RXAll(i) = (results(2 * i + 2, 1))
                Next

                'add a check to fix reactions if not perpedicular
                AdjustReactionsToHorizontal(RXAll, p3.DesignSections, p3.WallPerimeters, p3.WaleSections)

                'Design the strut loads passed on from walers
                PassLoadToSupports(MyN, NewArrD, NewArrK, NewArrL, Nout, NewArr2, NewArr2K, NewArr2L,
                                       p3.Struts3D, RXAll, p3.Anchors3D, p3, False)

                'end of results

            Else
                ' The results arrays are left as they were when the model does not solve.
                MsgBox("Frame analysis not converged: the system is statically underdetermined.", vbCritical)

            End If


        End Sub

        ''' <summary>
        ''' Type 1 returns half the plan width and type 2 the full width. Any other type falls
        ''' through and returns 0. The width is taken from the segment at this object's
        ''' StartWalerIndex.
        ''' </summary>
        Private Function ReturnCornerPointPinDistanceFromStart(ByRef MyStartFixPointType As Integer,
                                                              ByRef P3 As Project3D_Deep) As Double

            Dim indexWaleSeg As Integer = P3.WaleSegments(Me.StartWalerIndex).WL_Index

            Dim BeamWidth As Double = P3.WaleSegments(Me.StartWalerIndex).Return_MyPlanWidth(
                P3.WaleSections, P3.HydraulicWalers, indexWaleSeg, P3)

            Select Case MyStartFixPointType
                Case 1
                    Return BeamWidth / 2
                Case 2
                    Return BeamWidth
            End Select

        End Function

        ''' <summary>
        ''' Returns BaseWaleSeg's length minus half or all of the plan width of the segment at this
        ''' object's EndWalerIndex. Types other than 1 and 2 return 0.
        ''' </summary>
        Public Function ReturnCornerPointPinDistanceEndFromStart(ByRef MyEndFixPointType As Integer,
                                                                 ByRef BaseWaleSeg As WaleSegment,
                                                                 ByRef P3 As Project3D_Deep) As Double
            'gets the distance from x=0 to start where fix point is located on wale seg.
            Dim indexWaleSeg As Integer = P3.WaleSegments(Me.EndWalerIndex).WL_Index

            Dim BeamWidth As Double = P3.WaleSegments(Me.EndWalerIndex).Return_MyPlanWidth(
                P3.WaleSections, P3.HydraulicWalers, indexWaleSeg, P3)

            Dim MyLength As Double = BaseWaleSeg.ReturnLength(P3.NODES, P3.NODES_VAR, P3.WallPerimeters)

            Select Case MyEndFixPointType
                Case 1
                    Return MyLength - BeamWidth / 2
                Case 2
                    Return MyLength - BeamWidth
            End Select

        End Function

        ''' <summary>
        ''' Sums the moment about node iSP of the loads on nodes i0 to iSP-1, starting from Mtop. It
        ''' returns Mtop when i0 &gt;= iSP. QL(iSP) itself is excluded.
        ''' </summary>
        Public Function Mtop_about_i(ByVal iSP As Integer, ByVal i0 As Integer, ByRef QL() As Double, ByRef wi() As Double, ByVal wj() As Double, ByVal Mtop As Double, ByVal DR_Side As Integer) As Double
            Dim i, ni As Integer
            Dim dx As Double, dMtop As Double, wL As Double
            Dim iYPlotModelCount As Integer = -1
            ' Find positive moment about i =iSP at left of Point load
            ni = wi.GetUpperBound(0)
            Mtop_about_i = Mtop                     'initial loading at support
            For i = i0 To iSP - 1                           'For all loading LHS of Point Load
                ''     Moment effect of Point Load on left of Pile
                dx = MyWaler.l(iSP) - MyWaler.l(i)                                    'moment arm  (+ve)
                wL = MyWaler.l(i + 1) - MyWaler.l(i)           'length of segment
                ' The trapezoid is split into a rectangle at wL/2 and a triangle at 2wL/3 from its
                ' left end. For example, wj=3, wi=5, wL=2 and dx=2 give 6*1 + 2*(2/3) = 7.33,
                ' which matches integrating (3+x)(2-x) over 0 to 2.
                dMtop = wL * wj(i) * (dx - wL / 2) + (1 / 2) * (wi(i + 1) - wj(i)) * wL * (dx - 2 * wL / 3)
                Mtop_about_i = Mtop_about_i + dMtop

                Mtop_about_i = Mtop_about_i + QL(i) * dx
                'Moment due to lateral point loads (+ve)
            Next
        End Function

        ''' <summary>
        ''' Sums the loads on nodes iSP to i0-1 and the segments to their right, with each arm
        ''' measured from node iSP to the load's position. It returns Mtop when i0 &lt;= iSP.
        ''' </summary>
        Public Function Mbot_about_i(ByVal iSP As Integer, ByVal i0 As Integer, ByRef QL() As Double, ByRef wi() As Double, ByVal wj() As Double, ByVal Mtop As Double, ByVal DR_Side As Integer) As Double
            Dim i, ni As Integer
            Dim dx As Double, dMtop As Double, wL As Double
            Dim iYPlotModelCount As Integer = -1
            ' Find positive moment about i =iSP at left of Point load
            ni = wi.GetUpperBound(0)
            Mbot_about_i = Mtop                     'initial loading at support
            For i = iSP To i0 - 1                           'For all loading LHS of Point Load
                ''     Moment effect of Point Load on left of Pile
                dx = MyWaler.l(i + 1) - MyWaler.l(iSP)                                    'moment arm  (+ve)
                wL = MyWaler.l(i + 1) - MyWaler.l(i)           'length of segment
                dMtop = wL * wj(i) * (dx - wL / 2) + (1 / 2) * (wi(i + 1) - wj(i)) * wL * (dx - wL / 3)
                Mbot_about_i = Mbot_about_i + dMtop

                Mbot_about_i = Mbot_about_i + QL(i) * (MyWaler.l(i) - MyWaler.l(iSP))
                'Moment due to lateral point loads (+ve)
            Next
        End Function


        ''' <summary>
        ''' Fixed-end moment at the left end of the span nStart to nFinish, built by integrating
        ''' q*x*(L-x)^2/L^2. W2(i-1) is the intensity at the left end of each sub-segment and W1(i)
        ''' at its right end. It returns 0 when the span length is not positive.
        ''' </summary>
        Private Function FX_M1N(ByVal MyN As Integer, ByRef W1 As Double(), ByRef W2 As Double(), ByRef QL As Double(),
                                ByVal nStart As Integer, ByVal nFinish As Integer) As Double

            'This functions gets the M1 at a line distribution. It assumes a start x=0 point at the
            'nStart of the waler. It also assumes that the load does not extend past the simply supported ends.
            'In many cases, Waler beams are designed to react as a "through beam" with multiple span of redistributed
            'loading. However, this is very complicated to calculate, because it is an indeterminant structure.
            'It may be worth using numerical solutions.
            'Another important item to discuss is that the maximum equivilent constant distributed moment is limited to half the
            'maximum computed moment. This follows a graph of equivilent pressure as a factor of the maximum moment.

            Dim i As Double
            Dim x1, x2, dx As Double
            Dim q1, q2 As Double
            Dim LengthOverall As Double

            Dim M1, M2 As Double
            Dim mPartial1, mPartial2 As Double
            Dim integralAtX2, integralAtX1 As Double

            M1 = 0.0#
            M2 = 0.0#
            FX_M1N = 0.0#

            LengthOverall = MyWaler.l(nFinish) - MyWaler.l(nStart)


            If LengthOverall > 0 Then

                For i = nStart + 1 To nFinish

                    x1 = MyWaler.l(i - 1) - MyWaler.l(nStart)
                    x2 = MyWaler.l(i) - MyWaler.l(nStart)

                    dx = x2 - x1

                    If dx > 0 Then                          'use a trapazoid

                        q2 = W2(i - 1)

                        ' This is the integral of x(L-x)^2/L^2. For a uniform load q over the
                        ' whole span it gives L^2/12, so M1 = -qL^2/12.
                        integralAtX2 = x2 * x2 / 2 - 2 * x2 * x2 * x2 / (3 * LengthOverall) + x2 * x2 * x2 * x2 / (4 * LengthOverall * LengthOverall)
                        integralAtX1 = (x1 ^ 2 / 2 - 2 * x1 ^ 3 / (3 * LengthOverall) + x1 ^ 4 / (4 * LengthOverall * LengthOverall))

                        'Add up all sevtions in the x directions
                        M1 = M1 - q2 * (integralAtX2 - integralAtX1)

                        ' Slope of the linear part of the load. The part is integrated as
                        ' q1*(x-x1), which gives the x^2 integral minus x1 times the x integral.
                        q1 = (W1(i) - W2(i - 1)) / dx            'reset 22-01-21

                        integralAtX2 = x2 ^ 3 / 3 - 2 * x2 ^ 4 / (4 * LengthOverall) + x2 ^ 5 / (5 * LengthOverall * LengthOverall)
                        integralAtX1 = x1 ^ 3 / 3 - 2 * x1 ^ 4 / (4 * LengthOverall) + x1 ^ 5 / (5 * LengthOverall * LengthOverall)

                        mPartial1 = x1 * (x2 ^ 2 / 2 - 2 * x2 ^ 3 / (3 * LengthOverall) + x2 ^ 4 / (4 * LengthOverall * LengthOverall))
                        mPartial2 = x1 * (x1 ^ 2 / 2 - 2 * x1 ^ 3 / (3 * LengthOverall) + x1 ^ 4 / (4 * LengthOverall * LengthOverall))

                        'Add up all sevtions in the x directions
                        M2 = M2 - (q1 * integralAtX2 - q1 * integralAtX1 - (q1 * mPartial1 - q1 * mPartial2))

                    End If

                    'uniformly spread load moment reduction
                    Dim alpha, beta As Double
                    alpha = x2 / LengthOverall
                    beta = (LengthOverall - x2) / LengthOverall

                    ' A point load P at a = alpha*L gives P*a*b^2/L^2, which equals
                    ' P*alpha*beta^2*L. Point loads are added even on zero-length sub-segments.
                    mPartial1 = QL(i) * alpha * beta * beta * LengthOverall    'reduction at midpoint

                    M1 = M1 - mPartial1

                Next

            End If

            FX_M1N = M1 + M2

        End Function

        ''' <summary>
        ''' Fixed-end moment at the right end, using q*x^2*(L-x)/L^2. With a uniform q over the span
        ''' it returns +qL^2/12, the opposite sign to FX_M1N.
        ''' </summary>
        Private Function FX_M2N(ByVal MyN As Integer, ByRef W1 As Double(), ByRef W2 As Double(), ByRef QL As Double(),
                                ByVal nStart As Integer, ByVal nFinish As Integer) As Double

            'This functions gets the M2 at a line distribution. It assumes a start x=0 point at the
            'nStart of the waler. It also assumes that the load does not extend past the simply supported ends.
            'In many cases, Waler beams are designed to react as a "through beam" with multiple span of redistributed
            'loading. However, this is very complicated to calculate, because it is an indeterminant structure.
            'It may be worth using numerical solutions.
            'Another important item to discuss is that the maximum equivilent constant distributed moment is limited to half the
            'maximum computed moment. This follows a graph of equivilent pressure as a factor of the maximum moment.

            Dim i As Double
            Dim x1, x2, dx As Double
            Dim q1, q2 As Double
            Dim LengthOverall As Double

            Dim M1, M2 As Double

            M2 = 0
            M1 = 0
            FX_M2N = 0

            LengthOverall = MyWaler.l(nFinish) - MyWaler.l(nStart)

            If LengthOverall > 0 Then

                For i = nStart + 1 To nFinish

                    x1 = MyWaler.l(i - 1) - MyWaler.l(nStart)
                    x2 = MyWaler.l(i) - MyWaler.l(nStart)
                    dx = x2 - x1

                    Dim Mj As Double

                    If dx > 0 Then                          'use a trapazoid
                        q2 = W2(i - 1)

                        Mj = (q2 * (LengthOverall * x2 ^ 3 / 3 - x2 ^ 4 / 4)) / (LengthOverall * LengthOverall)
                        Dim Mi As Double
                        Mi = (q2 * (LengthOverall * (x1 ^ 3) / 3 - (x1 ^ 4) / 4)) / (LengthOverall * LengthOverall)
                        M2 = M2 - (Mj - Mi)

                        ' Expanding q1*(x-x1)*x^2*(L-x) and integrating gives the x^5, x^4 and x^3
                        ' terms below.
                        q1 = (W1(i) - W2(i - 1)) / dx           'reset 22-01-21 from dx'

                        Mj = q1 / (LengthOverall * LengthOverall) * (-x2 ^ 5 / 5 + (LengthOverall + x1) * x2 ^ 4 / 4 - x1 * LengthOverall * x2 ^ 3 / 3)
                        Mi = q1 / (LengthOverall * LengthOverall) * (-x1 ^ 5 / 5 + (LengthOverall + x1) * x1 ^ 4 / 4 - x1 * LengthOverall * x1 ^ 3 / 3)
                        M1 = M1 + (Mj - Mi)

                    End If

                    'uniformly spread load moment reduction
                    Dim alpha, beta As Double
                    alpha = x2 / LengthOverall
                    beta = (LengthOverall - x2) / LengthOverall

                    ' P*a^2*b/L^2 written with alpha and beta.
                    Mj = QL(i) * alpha * alpha * beta * LengthOverall    'reduction at midpoint
                    M2 = M2 - Mj

                Next

            End If

            FX_M2N = -M2 + M1

        End Function

        ''' <summary>
        ''' Right fixed-end moment using the linear load wj(i) to wi(i+1) on each sub-segment. With
        ''' q uniform over the span it gives b3=-q/4 and a3=qL/3, which is a result of qL^2/12.
        ''' </summary>
        Private Function FX_M2(ByVal MyN As Integer, ByVal wi As Double(), ByVal wj As Double(), ByVal QL As Double(),
                                ByVal nStart As Integer, ByVal nFinish As Integer) As Double
            Dim i As Integer
            Dim termX5, x1, x2 As Double
            Dim M2 As Double = 0.0#
            Dim distToEnd As Double
            Dim LengthOverall As Double
            Dim q1, q2 As Double
            Dim M1 As Double
            Dim Moment1 As Double

            FX_M2 = 0.0#

            LengthOverall = MyWaler.l(nFinish) - MyWaler.l(nStart)

            For i = nStart To nFinish - 1           'for each sub segment, increment M1 and M2 (01-15-21)
                x1 = MyWaler.l(i) - MyWaler.l(nStart)                                   'local x measured from 0 = start (01-15-21)
                x2 = MyWaler.l(i + 1) - MyWaler.l(nStart)                               'local x measured from 0 = start (01-15-21)

                q1 = wj(i)
                q2 = wi(i + 1)

                Try
                    ' Zero-length sub-segments are skipped so the slope m is never taken over a
                    ' zero width.
                    If x2 <> x1 Then
                        Dim m As Double
                        m = (q2 - q1) / (x2 - x1)

                        Dim a5, b3, a3, termX4, termX3 As Double

                        a5 = -m / 5
                        b3 = (LengthOverall * m + m * x1 - q1) / 4
                        a3 = (q1 * LengthOverall - LengthOverall * m * x1) / 3

                        termX5 = a5 * (x2 ^ 5 - x1 ^ 5)
                        termX4 = b3 * (x2 ^ 4 - x1 ^ 4)
                        termX3 = a3 * (x2 ^ 3 - x1 ^ 3)
                        Moment1 = (termX5 + termX4 + termX3) / (LengthOverall ^ 2)
                    Else
                        Moment1 = 0.0#                              'end = start
                    End If
                Catch ex As Exception
                    Moment1 = 0.0#
                End Try

                M1 = M1 + Moment1

            Next

            M2 = 0.0#

            For i = nStart To nFinish - 1
                Dim distFromStart As Double
                distFromStart = MyWaler.l(i + 1) - MyWaler.l(nStart)
                distToEnd = LengthOverall - distFromStart
                ' The point load at node i+1 uses a^2*b/L^2, so a load at nFinish, where b=0, adds
                ' nothing.
                M2 = M2 + QL(i + 1) * distToEnd * distFromStart * distFromStart / LengthOverall ^ 2
            Next

            M1 = M1 + M2                                   'moment is DUE TO POINT LOADS

            FX_M2 = M1

        End Function

        ''' <summary>
        ''' Left fixed-end moment, with distances measured from the right end of the span. The
        ''' result is negated, giving the same sign convention as FX_M1N.
        ''' </summary>
        Private Function FX_M1(ByVal MyN As Integer, ByVal wi As Double(), ByVal wj As Double(), ByVal QL As Double(),
                                ByVal nStart As Integer, ByVal nFinish As Integer) As Double

            Dim i As Integer
            Dim distFromStart As Double
            Dim distToEnd As Double
            Dim segmentMoment, x1, x2 As Double
            Dim M2 As Double
            Dim LengthOverall As Double
            Dim q1, q2 As Double
            Dim M1 As Double

            FX_M1 = 0.0#


            M1 = 0.0#
            M2 = 0.0#

            LengthOverall = MyWaler.l(nFinish) - MyWaler.l(nStart)

            For i = nStart To nFinish - 1           'for each sub segment, increment M1 and not M2 (07-23-20)
                x1 = LengthOverall - (MyWaler.l(i) - MyWaler.l(nStart))  'reversed for FX_M1 or M1 - M2
                x2 = LengthOverall - (MyWaler.l(i + 1) - MyWaler.l(nStart))  'reversed for FX_M1 or M1 - M2

                q1 = wj(i)
                q2 = wi(i + 1)

                Try
                    If x2 <> x1 Then
                        'moment about FRHS
                        Dim FX_MDUM As Double = 0.0#
                        segmentMoment = MOD_DeepCalculator.FX_M_TRAPEZOID_RIGHT(q1, q2, x1, x2, FX_MDUM, LengthOverall)
                    Else
                        segmentMoment = 0.0#
                    End If
                Catch ex As Exception
                    segmentMoment = 0.0#
                End Try

                M1 = M1 + segmentMoment

            Next

            M2 = 0.0#

            For i = nStart To nFinish - 1
                distFromStart = MyWaler.l(i + 1) - MyWaler.l(nStart)
                distToEnd = LengthOverall - distFromStart   '= DISTANCE FROM RHS
                ' P*b^2*a/L^2 with b measured from the right end.
                M2 = M2 + QL(i + 1) * distToEnd * distToEnd * distFromStart / LengthOverall ^ 2
            Next


            M1 = M1 + M2
            FX_M1 = -M1

        End Function


#Region "Retired Functions"

        Private Function Mleft_about_i(ByVal iSP As Integer, ByVal i0 As Integer, ByRef QL As Double(), ByRef wi As Double(),
                                       ByVal wj As Double(), ByVal Mtop As Double, ByRef L1 As Double()) As Double
            Dim i, ni As Integer
            Dim dx As Double, dMtop As Double, wL As Double
            Dim iYPlotModelCount As Integer = -1
            ' Find positive moment about i =iSP at left of Point load
            ni = wi.GetUpperBound(0)
            Mleft_about_i = Mtop                     'initial loading at support
            For i = i0 To iSP - 1                           'For all loading LHS of Point Load
                dx = L1(iSP) - L1(i)                                    'moment arm  (+ve)
                wL = System.Math.Abs(L1(i) - L1(i + 1))           'length of segment
                dMtop = wL * wj(i) * (dx - wL / 2) + (1 / 2) * (wi(i + 1) - wj(i)) * wL * (dx - 2 * wL / 3)
                Mleft_about_i = Mleft_about_i + dMtop

                Mleft_about_i = Mleft_about_i + QL(i) * dx
                'Moment due to lateral point loads (+ve)
            Next
        End Function

        ''' <summary>
        ''' The arm L1(iSP)-L1(i) is negative wherever L1(i) exceeds L1(iSP). Segment lengths are
        ''' taken as absolute values.
        ''' </summary>
        Private Function Mright_about_i(ByVal iSP As Integer, ByVal i0 As Integer, ByRef QL As Double(), ByRef wi As Double(),
                                        ByVal wj As Double(), ByVal Mtop As Double, ByRef L1 As Double()) As Double
            Dim i, ni As Integer
            Dim dx As Double, wL As Double
            Dim iYPlotModelCount As Integer = -1
            ni = wi.GetUpperBound(0)
            Mright_about_i = Mtop                     'initial loading at support
            For i = iSP To i0 - 1
                dx = L1(iSP) - L1(i)                                    'moment arm
                wL = System.Math.Abs(L1(i) - L1(i + 1))           'length of segment
                Mright_about_i = Mright_about_i + (wj(i) * wL * (dx - wL / 2) + (wi(i + 1) - wj(i)) * wL / 2 * (dx - 2 * wL / 3))
                Mright_about_i = Mright_about_i + QL(i) * dx
                'Moment due to lateral point loads
            Next
        End Function

#End Region

    End Class
End Module
