' Builds and updates the geometry the 3D wizard works with: closed rectangular and circular
' perimeters made of nodes, wale segments that follow each side of a wall perimeter, and offset
' positions along one wale. Both perimeter generators first compute point coordinates. They then
' either append fresh nodes to NN, or move the nodes the perimeter already references and add new
' nodes when it has too few. Gen3D_FullWalesForWall appends one WaleSegment per wall segment to
' the shared list and links the first and last into a loop. The two offset routines read a wale's
' end nodes from NN or NV, as its IsVar flags choose, and fill OFF with distances measured from
' the first end.
Partial Module MOD_3D_Wizard

    Partial Public Class WizardDeepEX3D

        ''' <summary>
        ''' Corners run (X,Y), (X,Y+DY), (X+DX,Y+DY), (X+DX,Y), all at height Z, and are rotated
        ''' about (X,Y) by THETA degrees; for example X=0, Y=0, DX=10, DY=5 gives (0,0), (0,5),
        ''' (10,5), (10,0) in that order.
        ''' </summary>
        Public Shared Sub Gen3D_WizardRectPerimeter(ByRef PER As Perimeter3D, ByRef NN() As NODE, ByRef NV() As NODE_VAR, ByRef X As Double, ByRef Y As Double, ByRef Z As Double, ByRef DX As Double, ByRef DY As Double, ByRef THETA As Double, ByVal GenNewNodesB As Boolean)
            Dim uN, i, j As Integer
            Dim AX(3), AY(3), AZ(3) As Double
            AX(0) = X
            AX(1) = X
            AX(2) = X + DX
            AX(3) = AX(2)
            AY(0) = Y
            AY(1) = Y + DY
            AY(2) = AY(1)
            AY(3) = AY(0)
            For i = 0 To 3
                AZ(i) = Z
            Next
            ' A zero angle skips the rotation call, so unrotated corners keep their exact input
            ' values.
            Dim THETArad As Double = THETA * Math.PI / 180.0#
            If THETArad <> 0 Then
                Call Rotate_CoordinatesMult(AX, AY, X, Y, THETArad)
            End If
            ' Asking for the bound of an N1 array that does not exist yet throws; -1 marks the
            ' perimeter as empty, which forces the new-node branch below.
            Try
                uN = PER.N1.GetUpperBound(0)
            Catch ex As Exception
                uN = -1
            End Try
            ' Preserve keeps the node references already stored, so the update branch can still
            ' reach the old nodes after the arrays are cut or grown to exactly four corners.
            ReDim Preserve PER.N1(3), PER.IsVAR(3), PER.OFF(3)
            PER.IsOpen = False
            Dim uNV As Integer
            Dim uNN As Integer
            Try
                uNN = NN.GetUpperBound(0)
            Catch ex As Exception
                uNN = -1
            End Try
            Try
                uNV = NV.GetUpperBound(0)
            Catch ex As Exception
                uNV = -11
            End Try
            ' New nodes go after the current end of NN and are named and indexed by their array
            ' position; with NN ending at 9, nodes 10 to 13 become corners 0 to 3.
            If GenNewNodesB Or uN < 0 Then
                ReDim Preserve NN(uNN + 4)
                For i = uNN + 1 To uNN + 4
                    j = i - uNN - 1
                    NN(i).Name = "NN" & i
                    NN(i).Index = i
                    NN(i).X = AX(j)
                    NN(i).Y = AY(j)
                    NN(i).Z = AZ(j)
                    NN(i).IsSurface = 0
                    PER.N1(j) = i
                    PER.IsVAR(j) = 0
                    PER.OFF(j) = 0.0#
                Next
            Else
                ' The existing nodes are moved in place, and a corner flagged IsVAR is written
                ' into NV, where only the first Z level is set; Min keeps the loop within the four
                ' corners.
                For i = 0 To Math.Min(uN, 3)
                    If Not PER.IsVAR(i) Then
                        NN(PER.N1(i)).X = AX(i)
                        NN(PER.N1(i)).Y = AY(i)
                        NN(PER.N1(i)).Z = AZ(i)
                    Else
                        NV(PER.N1(i)).X = AX(i)
                        NV(PER.N1(i)).Y = AY(i)
                        NV(PER.N1(i)).Z(0) = AZ(i)
                    End If
                Next
                ' Only corners the old perimeter lacked get new nodes; with uN=1 and NN ending at
                ' 9, NN grows to 11 and nodes 10 and 11 map to corners j = 10-9+1 = 2 and 3.
                If uN < 3 Then
                    ReDim Preserve NN(uNN + 3 - uN)
                    For i = uNN + 1 To uNN + 3 - uN
                        j = i - uNN + uN
                        NN(i).Name = "NN" & i
                        NN(i).Index = i
                        NN(i).X = AX(j)
                        NN(i).Y = AY(j)
                        NN(i).Z = AZ(j)
                        NN(i).IsSurface = 0
                        PER.N1(j) = i
                        PER.IsVAR(j) = 0
                        PER.OFF(j) = 0.0#
                    Next
                End If
            End If
        End Sub

        ''' <summary>
        ''' Point i lies at angle i*2π/nSegs, starting at (X-R, Y) and running through (X, Y+R);
        ''' nSegs=4 and R=2 about the origin give about (-2,0), (0,2), (2,0), (0,-2), and nSegs must
        ''' be at least 1.
        ''' </summary>
        Public Shared Sub Gen3D_WizardCircularPerimeter(ByRef PER As Perimeter3D, ByRef NN() As NODE, ByRef NV() As NODE_VAR, ByRef X As Double, ByRef Y As Double, ByRef Z As Double, ByRef R As Double, ByVal nSegs As Integer, ByVal GenNewNodesB As Boolean)
            Dim uN, i, j As Integer
            Dim N11 As Integer = nSegs - 1
            Dim AX(N11), AY(N11), AZ(N11) As Double
            Dim THETAstep As Double = 2 * Math.PI / nSegs
            For i = 0 To N11
                AX(i) = X - R * Math.Cos(i * THETAstep)
                AY(i) = Y + R * Math.Sin(i * THETAstep)
            Next
            For i = 0 To N11
                AZ(i) = Z
            Next
            Try
                uN = PER.N1.GetUpperBound(0)
            Catch ex As Exception
                uN = -1
            End Try
            ' Perimeter arrays are sized to exactly nSegs points, keeping the old references for
            ' reuse.
            ReDim Preserve PER.N1(N11), PER.IsVAR(N11), PER.OFF(N11)
            PER.IsOpen = False
            Dim uNV As Integer
            Dim uNN As Integer
            Try
                uNN = NN.GetUpperBound(0)
            Catch ex As Exception
                uNN = -1
            End Try
            Try
                uNV = NV.GetUpperBound(0)
            Catch ex As Exception
                uNV = -11
            End Try
            ' Same append scheme as the rectangle, but the new nodes are named with the "N"
            ' prefix.
            If GenNewNodesB Or uN < 0 Then
                ReDim Preserve NN(uNN + N11 + 1)
                For i = uNN + 1 To uNN + N11 + 1
                    j = i - uNN - 1
                    NN(i).Name = "N" & i
                    NN(i).Index = i
                    NN(i).X = AX(j)
                    NN(i).Y = AY(j)
                    NN(i).Z = AZ(j)
                    NN(i).IsSurface = 0
                    PER.N1(j) = i
                    PER.IsVAR(j) = 0
                    PER.OFF(j) = 0.0#
                Next
            Else
                ' NN grows by the number of points the old perimeter lacks, or by nothing when it
                ' already had enough.
                ReDim Preserve NN(uNN + Math.Max(N11 - uN, 0))
                ' Besides moving each existing node, this rewrites its IsVAR flag as 0 or 1 to
                ' match the array written, and clears its offset.
                For i = 0 To Math.Min(uN, N11)
                    If Not PER.IsVAR(i) Then
                        NN(PER.N1(i)).X = AX(i)
                        NN(PER.N1(i)).Y = AY(i)
                        NN(PER.N1(i)).Z = AZ(i)
                        PER.IsVAR(i) = 0
                    Else
                        NV(PER.N1(i)).X = AX(i)
                        NV(PER.N1(i)).Y = AY(i)
                        NV(PER.N1(i)).Z(0) = AZ(i)
                        PER.IsVAR(i) = 1
                    End If
                    PER.OFF(i) = 0.0#
                Next
                ' Missing points get new nodes, with index j = i - uNN + uN just as in the
                ' rectangle case.
                If uN < N11 Then
                    ReDim Preserve NN(uNN + N11 - uN)
                    For i = uNN + 1 To uNN + N11 - uN
                        j = i - uNN + uN
                        NN(i).Name = "N" & i
                        NN(i).Index = i
                        NN(i).X = AX(j)
                        NN(i).Y = AY(j)
                        NN(i).Z = AZ(j)
                        NN(i).IsSurface = 0
                        PER.N1(j) = i
                        PER.IsVAR(j) = 0
                        PER.OFF(j) = 0.0#
                    Next
                End If
            End If
            i = i
        End Sub


        ''' <summary>
        ''' Each wall segment becomes a WaleSegment named tempA followed by consecutive numbers from
        ''' iName, and copies the segment's end nodes and IsVar flags. Neighbours are linked as i-1
        ''' and i+1, and the ends are then wrapped so the new wales form a loop. For example, with 3
        ''' wales already in WLS and 4 wall segments, items 3 to 6 are added, item 6 ends at 3, and
        ''' item 3 starts at 6.
        ''' </summary>
        Public Shared Sub Gen3D_FullWalesForWall(ByRef WL As WallPerimeter, ByRef WLS As List(Of WaleSegment), ByRef Z As Double, ByRef iWaleSection As Integer, ByRef iWP As Integer, ByRef iSP As Double, ByRef nST As Integer, ByRef MyN0 As Integer, ByRef IsActive() As Boolean, ByRef tempA As String, ByVal iName As Integer, ByRef UseHYDwale As Boolean, ByRef iHYDwale As Integer, ByRef P3 As Project3D_Deep)
            Dim N0, NS, nseg, sname, i, j, ifor As Integer
            Dim hr As Double
            Try
                ' Reading Count on a missing list throws; N0 then becomes -1, so NS, the index of
                ' the first wale added, is 0.
                N0 = WLS.Count - 1
            Catch ex As Exception
                N0 = -1
            End Try
            NS = N0 + 1

            Dim uF As Integer
            uF = IsActive.GetUpperBound(0)
            nseg = WL.SEGS.Count - 1
            ' The default vertical spacing is 14, and any unit system above US in the enum
            ' switches it to 5.
            hr = 14.0#
            If P3.GeneralInfo.UnitSystem > eUNIT_SYSTEM.US Then hr = 5.0#
            Dim b As Integer = 0
            ' A wall with no segments adds nothing and links nothing.
            If nseg >= 0 Then
                sname = iName - 1
                For j = 0 To nseg
                    i = j + NS
                    sname = sname + 1
                    WLS.Add(New WaleSegment(True, P3))
                    ' The index comes from the list's real end after Add, so the fields below go
                    ' to the wale just created.
                    i = WLS.Count - 1
                    WLS(i).Name = tempA & sname
                    WLS(i).StartWalerIndex = i - 1
                    WLS(i).EndWalerIndex = i + 1
                    WLS(i).VerticalSpacingOption = 0
                    WLS(i).VerticalSpacingUser = hr
                    WLS(i).AutoZ = True
                    WLS(i).N1 = WL.SEGS(j).N1
                    WLS(i).IsVar1 = WL.SEGS(j).IsVar1
                    WLS(i).N2 = WL.SEGS(j).N2
                    WLS(i).IsVar2 = WL.SEGS(j).IsVar2
                    WLS(i).UserActive = True
                    WLS(i).SP_Index = iSP
                    WLS(i).WP_Index = iWP
                    WLS(i).WS_Index = j
                    WLS(i).WL_Index = iWaleSection
                    WLS(i).Z = Z
                    WLS(i).SP_Index = iSP
                    WLS(i).WalerSectionType = WaleSectionType.Normal
                    ' Connection types alternate 0, 1, 0, 1 along the loop.
                    WLS(i).ConnectionTypeToStartWaler = b
                    WLS(i).ConnectionTypeToEndWaler = b
                    b = b + 1
                    If b > 1 Then b = 0
                    ' WL_Index is replaced by iHYDwale, which also picks the HydraulicWalers
                    ' entry. The segment length is computed first because it feeds
                    ' autoCompleteHydWale.
                    If UseHYDwale Then
                        WLS(i).WL_Index = iHYDwale
                        WLS(i).WalerSectionType = WaleSectionType.Hydraulic
                        Dim HYDsegL As Double = WLS(i).HYDwaleSegmentLength(P3)
                        WLS(i).HYDcomponents = WLS(i).autoCompleteHydWale(HYDsegL, P3.HydraulicWalers(WLS(i).WL_Index))
                        WLS(i).HYDsegs = WLS(i).generateHydWaleSegList(P3)
                    End If
                    ' The wale's activity flags shift right by MyN0; with MyN0=2 and uF=3, entries
                    ' 0 and 1 are False and entries 2 to 5 copy IsActive(0 to 3).
                    ReDim Preserve WLS(i).IsActive(uF + MyN0)
                    For ifor = 0 To uF

                        WLS(i).IsActive(ifor + MyN0) = IsActive(ifor)
                    Next
                    If MyN0 > 0 Then
                        For ifor = 0 To MyN0 - 1
                            WLS(i).IsActive(ifor) = False
                        Next
                    End If
                Next
                ' The closing links rely on NS being the first index added, which holds because N0
                ' was read before any Add.
                i = nseg + NS
                'AutoConnect
                WLS(i).EndWalerIndex = NS
                i = NS
                WLS(i).StartWalerIndex = nseg + NS
            End If
        End Sub

        ''' <summary>
        ''' Offsets are built from the plan length between the wale's end nodes. The interval search
        ''' is retried with a shorter step when it yields an odd point count. The result is then
        ''' reshaped to quarter points or to an even spread between the two end clearances Xoff. On
        ''' success OFF is replaced; otherwise OFF is left untouched.
        ''' </summary>
        Public Shared Function Gen3D_DetermineOffsetPointsAlongWale(ByRef WLS As WaleSegment, ByRef NN() As NODE, ByRef NV() As NODE_VAR, ByRef Xoff As Double, ByRef S As Double, ByRef OFF() As Double) As Boolean
            Dim AX(1), AY(1) As Double
            Dim b As Boolean
            Dim XR(), YR(), RES() As Double
            Dim L As Double
            Dim i, uA As Integer
            Dim A() As Double
            Dim offsetsFound As Boolean = False
            Try
                If Not WLS.IsVar1 Then
                    AX(0) = NN(WLS.N1).X
                    AY(0) = NN(WLS.N1).Y
                Else
                    AX(0) = NV(WLS.N1).X
                    AY(0) = NV(WLS.N1).Y
                End If
                If Not WLS.IsVar2 Then
                    AX(1) = NN(WLS.N2).X
                    AY(1) = NN(WLS.N2).Y
                Else
                    AX(1) = NV(WLS.N2).X
                    AY(1) = NV(WLS.N2).Y
                End If
                L = Math.Sqrt((AX(1) - AX(0)) ^ 2 + (AY(1) - AY(0)) ^ 2)
                ' A wale no longer than twice the end clearance has no room for offsets, and the
                ' result stays False.
                L = L - 2.0# * Xoff
                If L <= 0.0# Then
                Else
                    b = Find_PathIntervalPoints(AX, AY, Xoff, S, XR, YR, RES, False)
                    If b = True Then
                        uA = XR.GetUpperBound(0)
                        ' An even upper bound means an odd number of points, so the step shrinks
                        ' by uA/(uA+1) and the search is repeated; S=3 with uA=4 gives Spn =
                        ' round(2.4, 3).
                        If IsEven(uA) Then
                            Dim Spn As Double = Math.Round(S * uA / (uA + 1), 3)
                            XR = Nothing
                            YR = Nothing
                            Call Find_PathIntervalPoints(AX, AY, Xoff, Spn, XR, YR, RES, False)
                            uA = XR.GetUpperBound(0)
                        End If
                        ReDim Preserve A(uA)
                        For i = 0 To uA
                            A(i) = Math.Sqrt((XR(i) - AX(0)) ^ 2 + (YR(i) - AY(0)) ^ 2)
                        Next
                        ' The full end-to-end length is restored here, since L was cut by the two
                        ' clearances only for the room test.
                        L = Math.Sqrt((AX(1) - AX(0)) ^ 2 + (AY(1) - AY(0)) ^ 2)
                        If uA > 1 Then
                            If IsEven(uA) Then
                                '2019 Mar 26 -->
                                For i = uA To 2 Step -1
                                    ' Scanning downward, from the last point to index 2, keeps
                                    ' removals from shifting the entries still to be checked;
                                    ' points past the far clearance are dropped.
                                    If A(i) > L - Xoff Then
                                        Array_RemoveItem(A, i)
                                    End If
                                Next
                                '2019 Mar 26 <--
                            End If
                        End If
                        uA = A.GetUpperBound(0)
                        ' Two points become the quarter and three-quarter points; with more, the
                        ' first and last points sit at Xoff and L-Xoff and the rest are evenly
                        ' spaced, so L=10, Xoff=1 and uA=3 give 1, 3.667, 6.333, 9.
                        If uA = 1 Then
                            A(0) = 0.25 * L
                            A(1) = 0.75 * L
                            offsetsFound = True
                        ElseIf uA > 1 Then
                            A(0) = Xoff
                            A(uA) = L - Xoff
                            For i = 1 To uA - 1
                                A(i) = A(0) + (A(uA) - A(0)) * i / uA
                            Next
                            offsetsFound = True
                        End If
                    End If
                End If
            Catch ex As Exception

            End Try
            ' A single point or a failed search leaves offsetsFound False, so the result is False.
            If offsetsFound = True Then
                ' OFF is resized to the final count before the copy, so no earlier entries remain.
                uA = A.GetUpperBound(0)
                ReDim OFF(uA)
                For i = 0 To uA
                    OFF(i) = A(i)
                Next
            End If
            Return offsetsFound
        End Function

        ''' <summary>
        ''' Splits the wale's plan length into nSUP+1 equal spans and puts one offset at the middle
        ''' of each, so OFF(i) = (i+0.5)*Span rounded to 2 decimals; for example L=12 and nSUP=2
        ''' give 2, 6, 10. With nSUP = -1 the divisor is held at 1 and OFF becomes empty.
        ''' </summary>
        Public Shared Sub Gen3D_RespaceOffsetsForBracingBetweenTwoSidesOnly(ByRef WLS As WaleSegment, ByRef NN() As NODE, ByRef NV() As NODE_VAR, ByRef S As Double, ByRef OFF() As Double, ByRef nSUP As Integer)
            Dim AX(1), AY(1), L, Span, Xoff As Double
            Dim i As Integer
            Dim KEEPROL As Boolean = False
            Try
                If Not WLS.IsVar1 Then
                    AX(0) = NN(WLS.N1).X
                    AY(0) = NN(WLS.N1).Y
                Else
                    AX(0) = NV(WLS.N1).X
                    AY(0) = NV(WLS.N1).Y
                End If
                If Not WLS.IsVar2 Then
                    AX(1) = NN(WLS.N2).X
                    AY(1) = NN(WLS.N2).Y
                Else
                    AX(1) = NV(WLS.N2).X
                    AY(1) = NV(WLS.N2).Y
                End If
                L = Math.Sqrt((AX(1) - AX(0)) ^ 2 + (AY(1) - AY(0)) ^ 2)
                Span = L / Math.Max(nSUP + 1, 1)
                Xoff = -Span / 2.0#
                ReDim OFF(nSUP)
                For i = 0 To nSUP
                    OFF(i) = Math.Round(Xoff + (i + 1) * Span, 2)
                Next
            Catch ex As Exception

            End Try

        End Sub


    End Class
End Module
