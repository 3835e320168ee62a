' Models one stage of a waler as a continuous beam on pinned supports, solves it by finite
' elements, and stores shear, moment and deflection at each station before passing the support
' reactions on. Strut and anchor positions are collected into parallel arrays, sorted by
' coordinate, mapped to station indices and grouped where several supports share one station. Beam
' nodes are the distinct support coordinates plus a midpoint in each span. Each end is pinned or
' left free according to startindex, endindex and whether a support already lies there. Station
' loads from RES_MyN are applied as trapezoidal and point loads, and results and reactions are
' written only when the solve succeeds.
Partial Module MOD_Wales3D
    Partial Public Class WaleSegment

        Private Sub FEM_SolutionFreeEnds(MyN As Integer, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result, ByRef MyIndex As Integer, ByRef startindex As Integer, ByRef endindex As Integer, ByRef RES_MyN As WalerBeamStageResults, ByRef P3 As Project3D_Deep, Optional ByVal AddToExistingLoads As Boolean = False)
            Dim j As Integer
            Dim k As Integer
            Dim totalsupports As Integer

            Dim iA As Integer = -1
            Dim Vel_MatN(,) As Double
            Dim Conn_MatVN(,) As Integer
            Dim Conn_MatVInodeN(,) As Integer
            Dim dis1 As Integer

            Dim reactionIndex As Integer
            Dim BB As Integer

            Dim i As Integer
            Dim Beam() As Integer
            Dim XA2() As Integer
            Dim VEI2() As Integer
            Dim NC() As Integer

            Dim jj As Integer
            Dim jjA As Integer
            Dim Npoints As Integer
            Dim u As Integer
            Dim lastStation As Integer
            Dim PYFF As Object

            Dim Iposition As Integer
            Dim XML_DESC As String

            Dim WaleNodes() As Integer
            Dim NodeI() As Integer
            Dim WaleNodesCoor() As Double

            Dim wiA(), wjA(), VI2(), VJ2(), MI2(), MJ2(), DYI2(), DYJ2(), DXI2(), DXJ2() As Double

            ' Descriptive lines go to the XML record only when recording is on; they do not affect
            ' the analysis.
            If OptRecordXML Then
                XML_DESC = " " : MyXML.Add_SimpleText(XML_DESC)
                XML_DESC = "Perform wale beam analysis for stage: " & MyN : MyXML.Add_SimpleText(XML_DESC)
                XML_DESC = "Pin reactions assumed at each horizontal support along waler beam." : MyXML.Add_SimpleText(XML_DESC)
            End If

            ' A non-negative startindex seeds the support arrays with one entry at coordinate 0
            ' with node type 2, so the start end counts as a support before struts and anchors are
            ' added.
            If startindex >= 0 Then
                ReDim WaleNodesCoor(0)
                ReDim WaleNodes(0)
                ReDim NodeI(0)
                ReDim NC(0)
                WaleNodes(0) = 2
            End If

            ' A startindex of -4 also seeds an entry at coordinate 0, but with node type -1.
            If startindex = -4 Then
                ReDim WaleNodesCoor(0)
                ReDim WaleNodes(0)
                ReDim NodeI(0)
                ReDim NC(0)
                WaleNodes(0) = -1
            End If
            Dim LastL As Double
            ' LastL is the coordinate of the last station, the far end of the beam.
            LastL = MyWaler.l(MyWaler.l.GetUpperBound(0))

            ' Struts are positioned first and anchors second, and both use the same parallel
            ' arrays and MyIndex.
            PositionStrutArrays(P3.Struts3D, MyN, WaleNodesCoor, WaleNodes, NodeI, MyIndex, NC, P3.NODES, P3.NODES_VAR, P3.WallPerimeters)
            PositionAnchorArrays(P3.Anchors3D, MyN, WaleNodesCoor, WaleNodes, NodeI, MyIndex, NC, LastL, P3.NODES, P3.NODES_VAR, P3.WallPerimeters)

            ' With endindex = -4, an entry of type -1 is appended at the far end before the end
            ' checks below, so endA becomes True.
            If endindex = -4 Then
                iA = WaleNodesCoor.GetUpperBound(0) + 1
                ReDim Preserve WaleNodesCoor(iA)
                ReDim Preserve WaleNodes(iA)
                ReDim Preserve NodeI(iA)
                ReDim Preserve NC(iA)
                WaleNodesCoor(iA) = MyWaler.l(MyWaler.l.GetUpperBound(0))
                WaleNodes(iA) = -1
            End If

            ' startA and endA record whether any support lies at 0 or at LastL, compared to 6
            ' decimals. They decide whether a free end node must be added later.
            Dim startA As Boolean = False
            Dim endA As Boolean = False
            For jj = 0 To WaleNodesCoor.GetUpperBound(0)
                If Math.Round(WaleNodesCoor(jj), 6) = 0 Then startA = True
                If Math.Round(WaleNodesCoor(jj), 6) = Math.Round(LastL, 6) Then endA = True
            Next
            If startindex = -4 Then startA = True
            If endindex = -4 Then endA = True

            ' A non-negative endindex appends a type 2 entry at LastL. Otherwise iA is just the
            ' last index of what was collected.
            If endindex >= 0 Then
                iA = WaleNodesCoor.GetUpperBound(0) + 1
                ReDim Preserve WaleNodesCoor(iA)
                ReDim Preserve WaleNodes(iA)
                ReDim Preserve NodeI(iA)
                ReDim Preserve NC(iA)
                WaleNodesCoor(iA) = MyWaler.l(MyWaler.l.GetUpperBound(0))
                WaleNodes(iA) = 2
            Else
                iA = WaleNodesCoor.GetUpperBound(0)
            End If

            ReDim XA2(iA)

            ' Exchange sort on coordinate that swaps all four parallel arrays together, so each
            ' support keeps its node data.
            For j = 0 To WaleNodesCoor.GetUpperBound(0) - 1
                For k = j + 1 To WaleNodesCoor.GetUpperBound(0)
                    If WaleNodesCoor(k) <= WaleNodesCoor(j) Then
                        SwapValues(WaleNodesCoor(k), WaleNodesCoor(j))
                        SwapValues(WaleNodes(k), WaleNodes(j))
                        SwapValues(NodeI(k), NodeI(j))
                        SwapValues(NC(k), NC(j))
                    End If
                Next k
            Next j

            ' XA2 holds the station index of each support, in sorted order.
            For i = 0 To iA
                XA2(i) = Find_iAtX(WaleNodesCoor(i))
            Next
            i = iA
            XA2(i) = Find_iAtX(WaleNodesCoor(i))

            ReDim Beam(iA)
            For i = 0 To iA
                Beam(i) = XA2(i)
            Next
' Removes repeated station indices from Beam and restarts the scan after each removal. For
' example, stations 3,5,5,9 become 3,5,9, keeping the sorted order.
Lo:
            lastStation = Beam.GetUpperBound(0)
            For i = 0 To lastStation - 1
                For j = i + 1 To lastStation
                    If Beam(i) = Beam(j) Then
                        For k = j To lastStation - 1
                            Beam(k) = Beam(k + 1)
                        Next
                        ReDim Preserve Beam(lastStation - 1)
                        GoTo Lo
                    End If
                Next
            Next
            lastStation = Beam.GetUpperBound(0)

            ' VEI2 starts at -1 for each unique station. After counting it holds the number of
            ' extra supports at that station, so 0 means one support.
            ReDim VEI2(lastStation)

            For i = 0 To lastStation : VEI2(i) = -1 : Next

            ' This grouping runs only when duplicates were removed. Otherwise VEI2 stays -1 and
            ' the three grouping matrices stay unallocated.
            If lastStation < iA Then
                For i = 0 To lastStation
                    For j = 0 To iA
                        If Beam(i) = XA2(j) Then VEI2(i) += 1
                    Next
                Next
                ' dis1 is the largest extra count, so each matrix row has dis1 + 1 columns. For
                ' example, supports at stations 5,5,9 give VEI2 = 1,0, dis1 = 1, and row 0 lists
                ' both supports at station 5.
                dis1 = 0
                For i = 0 To lastStation
                    If VEI2(i) > dis1 Then dis1 = VEI2(i)
                Next
                ReDim Vel_MatN(lastStation, dis1)
                ReDim Conn_MatVN(lastStation, dis1)
                ReDim Conn_MatVInodeN(lastStation, dis1)
                For i = 0 To lastStation
                    u = 0
                    For j = 0 To iA
                        If Beam(i) = XA2(j) Then
                            Vel_MatN(i, u) = NC(j)
                            Conn_MatVN(i, u) = WaleNodes(j)
                            Conn_MatVInodeN(i, u) = NodeI(j)
                            u = u + 1
                        End If
                    Next
                Next
                ' The working arrays are cut down to one entry per unique station, taken from
                ' column 0 of each group. iA becomes the last unique index.
                ReDim XA2(lastStation)
                ReDim NC(lastStation)
                ReDim WaleNodes(lastStation)
                ReDim NodeI(lastStation)
                For i = 0 To lastStation
                    XA2(i) = Beam(i)
                    NC(i) = CInt(Vel_MatN(i, 0))
                    WaleNodes(i) = Conn_MatVN(i, 0)
                    NodeI(i) = Conn_MatVInodeN(i, 0)
                Next
                iA = lastStation
            End If

            Npoints = 0
            Iposition = MyWaler.x.GetUpperBound(0)

            ReDim VI2(Iposition)
            ReDim VJ2(Iposition)
            ReDim wiA(Iposition)
            ReDim wjA(Iposition)
            ReDim MI2(Iposition)
            ReDim MJ2(Iposition)
            ReDim DYI2(Iposition)
            ReDim DYJ2(Iposition)
            ReDim DXI2(Iposition)
            ReDim DXJ2(Iposition)

            For i = 0 To Iposition
                wiA(i) = RES_MyN.wi(i)
                wjA(i) = RES_MyN.wj(i)
            Next

            ' totalsupports is an upper index, not a count; the reaction array below has
            ' totalsupports + 1 entries.
            totalsupports = iA
            Npoints = 1

            ' HA holds the distinct support coordinates starting from 0. VH1 holds whether each
            ' one is pinned, and VV1 carries the element flag for each.
            Dim HA As List(Of Double) = New List(Of Double)
            Dim HB As List(Of Double) = New List(Of Double)

            Dim VH1 As List(Of Boolean) = New List(Of Boolean)
            Dim VH2 As List(Of Boolean) = New List(Of Boolean)
            Dim VV1 As List(Of Boolean) = New List(Of Boolean)
            Dim VV2 As List(Of Boolean) = New List(Of Boolean)
            Dim Hstart As Integer
            ' The start node is pinned unless startindex is negative and no support lies at 0. BB
            ' counts the end nodes added under a negative index.
            HA.Add(0) : If startindex < 0 Then VH1.Add(startA) : BB += 1 Else VH1.Add(True)
            ' A support exactly at 0 is skipped because HA already starts at 0. Later coordinates
            ' are added only if they differ from the last entry to 6 decimals.
            Hstart = 0 : If WaleNodesCoor(0) = 0 Then Hstart = 1
            VV1.Add(False)
            For i = Hstart To WaleNodesCoor.Length - 1
                If Math.Round(WaleNodesCoor(i), 6) <> Math.Round(HA(HA.Count - 1), 6) Then HA.Add(WaleNodesCoor(i)) : VH1.Add(True) : VV1.Add(False)
            Next
            ' With a negative endindex and no support at LastL, a free node is added at the far
            ' end. Here endA is False, so that node is not pinned.
            If endindex < 0 Then If Not endA Then HA.Add(MyWaler.l(MyWaler.l.GetUpperBound(0))) : BB = BB + 1 : VH1.Add(endA) : VV1.Add(False)

            ' HB puts an unpinned node at the midpoint of each span. For example, HA = 0, 4, 10
            ' gives HB = 0, 2, 4, 7, 10.
            For i = 1 To HA.Count - 1
                HB.Add(HA(i - 1)) : VH2.Add(VH1(i - 1)) : VV2.Add(VV1(i - 1))
                HB.Add((HA(i - 1) + HA(i)) / 2) : VH2.Add(False) : VV2.Add(False)
            Next
            HB.Add(HA(HA.Count - 1)) : VH2.Add(VH1(HA.Count - 1)) : VV2.Add(VV1(HA.Count - 1))

            Dim FE_MODEL As New FEManalysis
            ' Nodes are numbered from 1. FixNode fixes the first two freedoms and leaves the third
            ' free, which gives the pin described in the record text.
            For i = 1 To HB.Count : FE_MODEL.AddNewNode(HB(i - 1), 0, i) : If VH2(i - 1) Then FE_MODEL.FixNode(i, True, True, False)
            Next

            ' One element joins each pair of adjacent nodes. All elements use the project's E and
            ' I.
            For i = 1 To HB.Count - 1
                If VV2(i - 1) Then
                    FE_MODEL.AddNewElements(i, i, i + 1, 1, Return_E(P3), Return_I(P3), True, False, False)
                Else
                    FE_MODEL.AddNewElements(i, i, i + 1, 1, Return_E(P3), Return_I(P3), False, False, False)
                End If
            Next

            ' Each station interval carries a trapezoid that runs from wj at its start to wi at
            ' its end. The load is negated for the model's sign convention.
            For i = 0 To MyWaler.l.GetUpperBound(0) - 1
                For jjA = 1 To HB.Count - 1
                    ' An interval that lies wholly within an element is loaded in local
                    ' coordinates measured from the element's start node.
                    If Math.Round(MyWaler.l(i), 5) >= Math.Round(HB(jjA - 1), 5) And Math.Round(MyWaler.l(i + 1), 5) <= Math.Round(HB(jjA), 5) Then
                        FE_MODEL.elementlist(jjA - 1).inputDistributedLoad(MyWaler.l(i) - HB(jjA - 1), MyWaler.l(i + 1) - HB(jjA - 1), -RES_MyN.wj(i), -RES_MyN.wi(i + 1))
                        Exit For
                    ElseIf Math.Round(MyWaler.l(i), 5) >= Math.Round(HB(jjA - 1), 5) And Math.Round(MyWaler.l(i), 5) < Math.Round(HB(jjA), 5) And Math.Round(MyWaler.l(i + 1), 5) > Math.Round(HB(jjA), 5) Then
                        ' The trapezoidal load is split where the station interval crosses an
                        ' element end, and the load there is found by linear interpolation.
                        ' For example, wj(i) = 10 and wi(i + 1) = 20 over 3 to 5 with a boundary at 4
                        ' gives 15.
                        PYFF = RES_MyN.wj(i) + (RES_MyN.wi(i + 1) - RES_MyN.wj(i)) * (HB(jjA) - MyWaler.l(i)) / (MyWaler.l(i + 1) - MyWaler.l(i))
                        FE_MODEL.elementlist(jjA - 1).inputDistributedLoad(MyWaler.l(i) - HB(jjA - 1), HB(jjA) - HB(jjA - 1), -RES_MyN.wj(i), -PYFF)
                        ' Any exception while loading the following element is discarded. The
                        ' first part stays applied.
                        Try
                            FE_MODEL.elementlist(jjA).inputDistributedLoad(0, MyWaler.l(i + 1) - HB(jjA), -PYFF, -RES_MyN.wi(i + 1))
                        Catch ex As Exception
                        End Try
                        Exit For
                    End If
                Next
            Next

            For i = 0 To MyWaler.l.GetUpperBound(0)
                For jjA = 1 To HB.Count - 1
                    ' The first element that contains the station takes the point load. A station
                    ' on an interior node therefore loads the end of the element to its left.
                    If MyWaler.l(i) >= HB(jjA - 1) And MyWaler.l(i) <= HB(jjA) Then
                        If RES_MyN.QL(i) <> 0 Then FE_MODEL.elementlist(jjA - 1).inputPointLoad(MyWaler.l(i) - HB(jjA - 1), -RES_MyN.QL(i))
                        Exit For
                    End If
                Next
            Next

            ' solve returns False when the model cannot be solved. In that case RES_MyN and the
            ' supports are left unchanged.
            Dim FEAnalysisDone As Boolean = FE_MODEL.solve


            If FEAnalysisDone Then

                ' Each deflection is divided by ConvDX before it is stored.
                Dim UC As Single = P3.GeneralInfo.ConvDX

                For i = 0 To DYI2.GetUpperBound(0)
                    For jjA = 1 To HB.Count - 1
                        ' Inside an element, VI comes from GetNQMi and VJ from GetNQM, each read
                        ' at row 2 of column 1. Both moments are taken from row 3 of the GetNQMi
                        ' result.
                        If (MyWaler.l(i) > HB(jjA - 1) And MyWaler.l(i) < HB(jjA)) Then
                            Dim tempVARI(,) As Single = FE_MODEL.elementlist(jjA - 1).GetNQMi(MyWaler.l(i) - HB(jjA - 1))
                            RES_MyN.VI(i) = tempVARI(2, 1)
                            Dim tempVARj(,) As Single = FE_MODEL.elementlist(jjA - 1).GetNQM(MyWaler.l(i) - HB(jjA - 1))
                            RES_MyN.VJ(i) = tempVARj(2, 1)
                            RES_MyN.MI(i) = tempVARI(3, 1) : RES_MyN.MJ(i) = tempVARI(3, 1)
                            RES_MyN.DYI(i) = FE_MODEL.elementlist(jjA - 1).GetU(MyWaler.l(i) - HB(jjA - 1)) / UC : RES_MyN.DYJ(i) = RES_MyN.DYI(i)
                        Else
                            If MyWaler.l(i) = HB(jjA - 1) Then
                                Dim TempVarJ1(,) As Single = FE_MODEL.elementlist(jjA - 1).GetNQM(0.0001)
                                RES_MyN.VJ(i) = TempVarJ1(2, 1) : RES_MyN.MJ(i) = TempVarJ1(3, 1)
                                RES_MyN.DYJ(i) = FE_MODEL.elementlist(jjA - 1).GetU(0.0001) / UC
                            End If
                            If MyWaler.l(i) = HB(jjA) Then
                                Dim nqm(,) As Single = FE_MODEL.elementlist(jjA - 1).GetNQM(0.9999 * (MyWaler.l(i) - HB(jjA - 1)))
                                RES_MyN.VI(i) = nqm(2, 1) : RES_MyN.MI(i) = nqm(3, 1)
                                RES_MyN.DYI(i) = FE_MODEL.elementlist(jjA - 1).GetU(MyWaler.l(i) - HB(jjA - 1)) / UC
                            End If
                        End If
                    Next
                Next

                Dim FINALREACTIONS1(totalsupports) As Double
                Dim tempRX(,) As Single = FE_MODEL.ReturnReactions
                If startindex < 0 Then FINALREACTIONS1(reactionIndex) = 0 : reactionIndex += 1

                reactionIndex = 0
                ' Together these reset BB whenever endindex is negative. BB stays nonzero only for
                ' a negative startindex with a non-negative endindex, where it is 1 and shortens
                ' the loop by one.
                If startindex < 0 And endindex < 0 Then BB = 0
                If startindex >= 0 And endindex < 0 Then BB = 0

                ' Reaction i is read from row 2*i + 2, column 1; for example, i = 0 reads row 2
                ' and i = 1 reads row 4.
                For i = 0 To totalsupports - BB
                    FINALREACTIONS1(reactionIndex) = tempRX(2 * i + 2, 1) : reactionIndex += 1
                Next
                ' The reactions are adjusted to horizontal in place before any support receives
                ' them.
                AdjustReactionsToHorizontal(FINALREACTIONS1, P3.DesignSections, P3.WallPerimeters, P3.WaleSections)
                ' The grouped matrices and VEI2 let PassLoadToSupports share a station's reaction
                ' among all supports at that station. AddToExistingLoads is passed through
                ' unchanged.
                PassLoadToSupports(MyN, NC, WaleNodes, NodeI, VEI2, Vel_MatN, Conn_MatVN, Conn_MatVInodeN, P3.Struts3D, FINALREACTIONS1, P3.Anchors3D, P3, AddToExistingLoads)
            Else
                ' A failed solve only shows this message and skips writing results and reactions.
                MsgBox("Frame analysis not converged: the system is statically underdetermined.", MsgBoxStyle.Critical)
            End If

        End Sub

    End Class

End Module
