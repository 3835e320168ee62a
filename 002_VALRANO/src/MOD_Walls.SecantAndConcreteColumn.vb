' Geometry and strength helpers for secant-pile and concrete-column walls. Two functions work on
' section geometry alone: one rescales a pile offset and cover from the count of empty piles, and
' the other sums pile areas minus their overlaps. FindMaxTotalLateralStress scans the wall results
' for the largest left-right net lateral pressure, either for one stage or over all stages.
' CONCCOLWALL_Mcapacity and WallUnbraced share one procedure: gather the active supports on wall
' Windex, sort them by node, cut them at the excavation node iExc, and turn the gaps between them
' into per-node lengths. The first then writes CIRCOL_MultCONV results into MultL and MultR, and
' the second returns the lengths through its arrays.
Partial Module MOD_Walls

    Public Function SecantWall_MultiplePilesOffset(ByRef MyW As Wall, ByRef tempSP As Double, ByRef tempCOVER As Double) As Double

        Dim MyNewSP As Double
        Dim MyNewCOVER As Double

        ' Only 2 or 3 empty piles are handled; any other count leaves both values at zero, so
        ' tempCOVER becomes 0 and 0 is returned. The pile size used is Secant_EmptyPile_Size when
        ' Secant_EmptyPile_Different is set, otherwise W.
        Select Case MyW.Secant_NemptyPiles
            Case 2
                If MyW.Secant_EmptyPile_Different Then
                    MyNewCOVER = (2 * MyW.Secant_EmptyPile_Size - (2 * tempSP - MyW.W)) / 3
                    MyNewSP = MyW.Secant_EmptyPile_Size / 2 - MyNewCOVER / 2
                Else
                    ' Example: W = 1 and tempSP = 0.8 give 2*0.8 - 1 = 0.6, a cover of (2 - 0.6)/3
                    ' ≈ 0.467 and SP = 0.5 - 0.233 ≈ 0.267.
                    MyNewCOVER = (2 * MyW.W - (2 * tempSP - MyW.W)) / 3
                    MyNewSP = MyW.W / 2 - MyNewCOVER / 2
                End If

            Case 3
                If MyW.Secant_EmptyPile_Different Then
                    MyNewCOVER = (3 * MyW.Secant_EmptyPile_Size - (2 * tempSP - MyW.W)) / 4
                    MyNewSP = MyW.Secant_EmptyPile_Size - MyNewCOVER
                Else
                    MyNewCOVER = (3 * MyW.W - (2 * tempSP - MyW.W)) / 4
                    MyNewSP = MyW.W - MyNewCOVER
                End If

        End Select

        ' tempCOVER is an output only: its input value is never read and is replaced here.
        tempCOVER = MyNewCOVER
        Return MyNewSP

    End Function

    Public Function SecantWall_Area(ByRef D1 As Double, ByRef D2 As Double, ByRef S As Double, ByRef nPILES As Integer) As Double

        Dim Atot As Double

        ' The row of one D1 pile and nPILES D2 piles overlaps when S minus D1 does not exceed the
        ' combined D2 width.
        If S - D1 <= D2 * nPILES Then

            Atot = Math.PI * D1 ^ 2 / 4 + nPILES * Math.PI * D2 ^ 2 / 4

            ' interasezioni con tubi centrali
            Dim dx0 As Double = (D1 + nPILES * D2 - S) / (nPILES + 1)
            ' dx0 spreads the total overlap D1 + nPILES*D2 - S evenly over nPILES+1 joints, and
            ' each circle pair is placed at its tangent distance minus dx0. Example: D1 = D2 = 1,
            ' S = 2.5 and nPILES = 2 give dx0 = 0.5/3 ≈ 0.167 and a centre distance of 0.833; two
            ' D1-D2 lenses and one D2-D2 lens are then removed.
            Atot += -2 * Area_InteresectionCircles(D1, D2, 0.5 * (D1 + D2) - dx0)

            ' interasezioni con tubi esterni
            Atot += -(nPILES - 1) * Area_InteresectionCircles(D2, D2, D2 - dx0)

        Else

            ' Without overlap the result is the plain sum of the circle areas.
            Atot = Math.PI * D1 ^ 2 / 4 + nPILES * Math.PI * D2 ^ 2 / 4

        End If

        Return Atot

    End Function

    ''' <summary>
    ''' Takes the maximum over every stage index of BaseWallIsActive. The result starts at 0, so it
    ''' is never negative and is 0 when the array is empty.
    ''' </summary>
    Public Function FindMaxTotalLateralStress(ByRef MyW As WallResults) As Double

        Dim MyMaxL As Double

        For myYU As Integer = 0 To MyW.BaseWallIsActive.GetUpperBound(0)
            MyMaxL = FindMaxTotalLateralStress(MyW, myYU)

            FindMaxTotalLateralStress = Math.Max(FindMaxTotalLateralStress, MyMaxL)
        Next

    End Function

    Public Function FindMaxTotalLateralStress(ByRef MyW As WallResults, ByRef MyN As Integer) As Double

        ' With On Error Resume Next, any failing statement is skipped, so an error leaves the
        ' running maximum as it was instead of raising.
        On Error Resume Next

        FindMaxTotalLateralStress = New Double

        ' An inactive stage returns 0.
        If MyW.BaseWallIsActive(MyN) = False Then
            '' NOTHING TO DO
        Else

            Dim i As Integer
            Dim tTop As Double
            Dim myDiffL, myDiffR As Double
            ' Only nodes from Top down to Top - L are scanned.
            tTop = MyW.Top - MyW.L
            For i = 0 To MyW.EL.GetUpperBound(0)
                If MyW.EL(i) <= MyW.Top And MyW.EL(i) >= tTop Then
                    ' Positive EQI and QpresI add to the left side, and negative ones add to the
                    ' right side by magnitude, so each load acts on one side only. Example: EQI =
                    ' -5 adds 0 to the left and 5 to the right.
                    myDiffL = MyW.SpLI(i).R(MyN) + MyW.WpresL(i, MyN) + Math.Max(MyW.EQI(i, MyN), 0) + Math.Max(MyW.QpresI(i, MyN), 0)
                    myDiffR = MyW.SpRI(i).R(MyN) + MyW.WpresR(i, MyN) + Math.Abs(Math.Min(MyW.EQI(i, MyN), 0)) + Math.Abs(Math.Min(MyW.QpresI(i, MyN), 0))

                    ' The sign of the difference is dropped, so the largest magnitude wins.
                    FindMaxTotalLateralStress = Math.Max(FindMaxTotalLateralStress, Math.Abs(myDiffL - myDiffR))
                End If
            Next

        End If

    End Function

    ''' <summary>
    ''' Fills per-node lengths l_x and l_b from the support layout of stage MyN, then writes the
    ''' CIRCOL_MultCONV value for each usable node into MultL and MultR.
    ''' </summary>
    Public Sub CONCCOLWALL_Mcapacity(ByVal MyN As Integer, ByRef MyW As WallResults, ByRef MyST As Stage, ByRef MySP As List(Of Support), _
                                     ByVal MyP() As Double, ByRef MyU As Integer, ByRef Windex As Integer, ByRef MCONC() As StructuralMaterial, _
                                     ByRef MREB() As StructuralMaterial, ByRef MyI As ProjectInformation, ByRef MyWsec As Wall)
        Dim i, j, k, myNs As Integer
        Dim myE() As Integer = Nothing
        Dim mySj() As Integer = Nothing
        Dim myBC As Beam_Check

        ' ITERAZIONE PRELIMINARE
        myNs = -1
        Try
            ' Collects each support that is active in stage MyN and starts or ends on wall Windex.
            ' myE holds its node from Find_iAtEL at elevation Z, and mySj holds its index in MySP.
            ' If anything throws, myNs is reset to -1 and the wall is treated as having no
            ' supports.
            For j = 0 To MySP.Count - 1
                If MySP(j).IsActive(MyN) = True Then
                    If MySP(j).WallIndex = Windex Or MySP(j).WallIndexEnd = Windex Then

                        myNs += 1
                        ReDim Preserve myE(myNs)
                        ReDim Preserve mySj(myNs)

                        myE(myNs) = Find_iAtEL(MyW, MySP(j).Z)
                        mySj(myNs) = j

                    End If
                End If
            Next
        Catch ex As Exception
            myNs = -1
        End Try

        Dim l_x() As Double, l_b() As Double
        Dim myN_ As Integer = MyW.Nd
        ReDim l_x(myN_), l_b(myN_)
        Dim myELend As Double

        Try
            ' With no supports, nodes at or above myELend (the lower of the last left and first
            ' right surface points) all take the free height Top - myELend, at least 1; lower
            ' nodes get 1.
            If myNs < 0 Then

                j = MyST.SurfaceL.GetUpperBound(0)
                myELend = Math.Min(MyST.SurfaceL(j).Y, MyST.SurfaceR(0).Y)

                With MyW
                    For i = 0 To .Nd
                        If .EL(i) >= myELend Then
                            l_x(i) = Math.Max(.Top - myELend, 1)
                            l_b(i) = MyWsec.Lb
                        Else
                            l_x(i) = 1
                            l_b(i) = 1
                        End If
                    Next
                End With
                GoTo CALCOLO_FINALE
            End If
        Catch ex As Exception
        End Try

        ' Exchange sort in ascending node order, keeping mySj paired with myE.
        For j = 0 To myNs
            For k = j To myNs
                If myE(j) > myE(k) Then

                    Dim _temp As Integer = myE(j)
                    Dim _temp2 As Integer = mySj(j)
                    myE(j) = myE(k)
                    mySj(j) = mySj(k)
                    myE(k) = _temp
                    mySj(k) = _temp2

                End If
            Next
        Next

        Dim iExc As Integer = MyW.iExc(MyN)
        ' Supports below the excavation node are dropped. If the first one already lies below it,
        ' myNs becomes -1 and both arrays are emptied.
        For j = 0 To myNs
            If myE(j) > iExc Then

                myNs = j - 1
                ReDim Preserve myE(myNs)
                ReDim Preserve mySj(myNs)
                Exit For

            End If
        Next

        ' The excavation node is appended as the last boundary, so myE always has at least one
        ' entry; mySj is not extended.
        myNs += 1
        ReDim Preserve myE(myNs)
        myE(myNs) = MyW.iExc(MyN)

        Dim myLsupp As Double
        j = MyST.SurfaceL.GetUpperBound(0)
        myELend = Math.Min(MyST.SurfaceL(j).Y, MyST.SurfaceR(0).Y)

        Dim z As Integer
        Try
            ' Each node up to iExc gets the current span, and the span moves on only after a node
            ' past the current boundary has been assigned. Example: with EL falling 0.5 per node
            ' and myE = {3, 7, 10}, nodes 0–4 get 1.5, nodes 5–8 get 2.0 and nodes 9–10 get 1.5;
            ' nodes below iExc get 1.
            myLsupp = MyW.EL(0) - MyW.EL(myE(0)) : z = 0
            For i = 0 To MyW.Nd
                If i <= MyW.iExc(MyN) Then
                    l_x(i) = myLsupp
                    l_b(i) = MyWsec.Lb
                    If i > myE(z) And myNs > 0 Then
                        z += 1
                        myLsupp = MyW.EL(myE(z - 1)) - MyW.EL(myE(z))
                    End If
                Else
                    l_x(i) = 1
                    l_b(i) = 1
                End If
            Next
        Catch ex As Exception
            ' On any error, the fallback is one span from the top to the excavation node.
            myLsupp = MyW.EL(0) - MyW.EL(MyW.iExc(MyN))
            For i = 0 To MyW.Nd
                If i <= MyW.iExc(MyN) Then
                    l_x(i) = myLsupp
                    l_b(i) = MyWsec.Lb
                Else
                    l_x(i) = 1
                    l_b(i) = 1
                End If
            Next
        End Try

        '' CALCOLO FINALE
CALCOLO_FINALE:
        ' All buckling and moment factors are fixed at 1.
        myBC.Kx = 1 : myBC.Ky = 1
        myBC.CmX = 1 : myBC.CmY = 1
        myBC.Cb = 1

        With MyW

            For i = 0 To .Nd
                ' Nodes flagged DoNotUseBaseWall for this stage keep their previous MultL and
                ' MultR.
                If .DoNotUseBaseWall(i, MyN) = True Then
                    GoTo nextEL_I
                End If

                myBC.Lb = l_b(i)
                myBC.Lx = l_x(i)
                myBC.Ly = l_b(i)
                Dim myMult As Double
                ' The section comes from the node's SlabIndex into MyWsec.Diaphragm, with Ft(0) of
                ' the ConcSteelIndex reinforcement material; the same value is written to both
                ' faces.
                myMult = MOD_Concrete.CIRCOL_MultCONV(MyWsec.Diaphragm(.SlabIndex(i)), 0, MyU, False, MREB(MyWsec.ConcSteelIndex).Ft(0), 0, MCONC, MREB, MyI)

                .MultL(i, MyN) = myMult
                .MultR(i, MyN) = myMult
nextEL_I:
            Next
        End With

    End Sub


    ''' <summary>
    ''' Follows the same support and span procedure as CONCCOLWALL_Mcapacity but returns the
    ''' lengths: LuX, Lb and LuY are resized to Nd+1 entries, LuX and Lb are filled, and LuY ends as
    ''' a copy of Lb.
    ''' </summary>
    Public Sub WallUnbraced(ByVal MyN As Integer, ByRef MyW As WallResults, ByRef MyST As Stage, ByRef MySP As List(Of Support), _
                                     ByRef LuX() As Double, ByRef Lb() As Double, ByRef LuY() As Double, ByRef LbBasic As Double, _
                                     ByRef Windex As Integer,
                               ByRef MyWsec As Wall)
        Dim i, j, k, myNs As Integer
        Dim myE() As Integer = Nothing
        Dim mySj() As Integer = Nothing

        ' ITERAZIONE PRELIMINARE
        myNs = -1
        Try
            For j = 0 To MySP.Count - 1
                If MySP(j).IsActive(MyN) = True Then
                    If MySP(j).WallIndex = Windex Or MySP(j).WallIndexEnd = Windex Then

                        myNs += 1
                        ReDim Preserve myE(myNs)
                        ReDim Preserve mySj(myNs)

                        myE(myNs) = Find_iAtEL(MyW, MySP(j).Z)
                        mySj(myNs) = j

                    End If
                End If
            Next
        Catch ex As Exception
            myNs = -1
        End Try

        Dim myN_ As Integer = MyW.Nd
        ReDim LuX(myN_), Lb(myN_), LuY(myN_)

        Dim myLsub As Double = 0
        ' myLsub is W times LxUnbraced_Subgrade for wall types 0–3 without reinforcement and for
        ' type 5, and 0 otherwise. It lengthens the span that ends at the excavation.
        Select Case MyWsec.WallType
            Case 0 To 3
                If Not MyWsec.UseReinforcement Then myLsub = MyWsec.W * MyWsec.LxUnbraced_Subgrade
            Case 5
                myLsub = MyWsec.W * MyWsec.LxUnbraced_Subgrade
        End Select

        Dim myELend As Double

        Try
            If myNs < 0 Then

                j = MyST.SurfaceL.GetUpperBound(0)
                myELend = Math.Min(MyST.SurfaceL(j).Y, MyST.SurfaceR(0).Y)

                With MyW
                    For i = 0 To .Nd
                        If .EL(i) >= myELend Then
                            ' With no supports, nodes take the free height plus myLsub, at least
                            ' 1.
                            LuX(i) = Math.Max(myLsub + .Top - myELend, 1)
                            Lb(i) = LbBasic
                        Else
                            LuX(i) = 1
                            Lb(i) = 1
                        End If
                    Next
                End With
                GoTo LUNGHEZZE_Y
            End If
        Catch ex As Exception
        End Try

        For j = 0 To myNs
            For k = j To myNs
                If myE(j) > myE(k) Then

                    Dim _temp As Integer = myE(j)
                    Dim _temp2 As Integer = mySj(j)
                    myE(j) = myE(k)
                    mySj(j) = mySj(k)
                    myE(k) = _temp
                    mySj(k) = _temp2

                End If
            Next
        Next

        Dim iExc As Integer = MyW.iExc(MyN)
        For j = 0 To myNs
            If myE(j) > iExc Then

                myNs = j - 1
                ReDim Preserve myE(myNs)
                ReDim Preserve mySj(myNs)
                Exit For

            End If
        Next

        myNs += 1
        ReDim Preserve myE(myNs)
        myE(myNs) = MyW.iExc(MyN)

        Dim myLsupp As Double
        j = MyST.SurfaceL.GetUpperBound(0)
        myELend = Math.Min(MyST.SurfaceL(j).Y, MyST.SurfaceR(0).Y)

        Dim z As Integer
        Try
            myLsupp = MyW.EL(0) - MyW.EL(myE(0)) : z = 0
            For i = 0 To MyW.Nd
                If i <= MyW.iExc(MyN) Then
                    LuX(i) = myLsupp
                    Lb(i) = LbBasic
                    If i > myE(z) And myNs > 0 Then
                        z += 1
                        myLsupp = MyW.EL(myE(z - 1)) - MyW.EL(myE(z))
                    End If
                    ' Once past the second-last boundary, the span for the following nodes becomes
                    ' the last gap plus myLsub. When every support lies below the excavation, myNs
                    ' is 0 here, so the single span from the top carries no myLsub.
                    If myNs > 0 AndAlso i > myE(myNs - 1) Then
                        If i <= myE(myNs) Then
                            myLsupp = MyW.EL(myE(myNs - 1)) - MyW.EL(myE(myNs)) + myLsub
                        End If
                    End If
                Else
                    LuX(i) = 1
                    Lb(i) = 1
                End If
            Next
        Catch ex As Exception
            ' This fallback single span does include myLsub.
            myLsupp = myLsub + MyW.EL(0) - MyW.EL(MyW.iExc(MyN))
            For i = 0 To MyW.Nd
                If i <= MyW.iExc(MyN) Then
                    LuX(i) = myLsupp
                    Lb(i) = LbBasic
                Else
                    LuX(i) = 1
                    Lb(i) = 1
                End If
            Next
        End Try

LUNGHEZZE_Y:
        ' Both paths reach this point, including the no-support GoTo, so LuY always mirrors Lb.
        For i = 0 To MyW.Nd
            LuY(i) = Lb(i)
        Next

    End Sub


End Module
