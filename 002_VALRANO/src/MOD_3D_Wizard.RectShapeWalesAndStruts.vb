' Builds 3D wales around a four-sided wall perimeter and places struts between them, and
' separately enlarges a world perimeter so that it encloses a wall perimeter. In the strut
' routine, Gen3D_FullWalesForWall first appends the wales to WLS. Offset arrays are then taken for
' the left, top, right and bottom wales, in that order from the first new wale. Struts are
' appended to STR3D by pairing offsets on two wales by index, and each is named NameChar plus a
' running counter starting at 0. Each strut copies the caller's activity flags shifted up by MyN0.
' The resize routine takes the bounding box of the wall perimeter, pads and rounds it, and writes
' the four corners into the world perimeter's nodes, appending NODE_VAR entries when it has fewer
' than four.
Imports System.Math
Imports VALRANO.MOD_Draw2DPlan
Imports VALRANO.MOD_Perimeters3D
Imports VALRANO.MOD_3D_Project
Imports VALRANO.MOD_Struts3D
Imports VALRANO.MOD_Walls3D
Imports VALRANO.Mod_Math
Imports VALRANO.MOD_PointsAndPolylines
Imports VALRANO.MOD_WallPerimeters
Imports VALRANO.MOD_Wales3D


Partial Module MOD_3D_Wizard

    Partial Public Class WizardDeepEX3D

        ''' <summary>
        ''' Appends wales along WP and then corner and straight struts between the four wales. It
        ''' needs Gen3D_FullWalesForWall to append at least four wales, used as left, top, right and
        ''' bottom. When left and top have the same point count, it builds diagonal fans at each
        ''' corner; otherwise it builds matched corner groups plus straight struts across the longer
        ''' pair of sides.
        ''' </summary>
        Public Shared Sub Gen3D_RectShapeWalesAndStruts(ByRef NN() As NODE, ByRef NV() As NODE_VAR,
           ByRef WP As WallPerimeter, ByRef WLS As List(Of WaleSegment), ByRef iWL1 As Integer, ByRef iWaleSection As Integer, ByRef STR3D As List(Of Strut3DD), ByRef MyN0 As Integer, ByRef nST As Integer, ByRef Z As Double,
           ByRef iSP As Integer, ByRef iWP As Integer, ByRef Xoff As Double, ByRef Space As Double, ByRef IsActive() As Boolean, ByRef NameChar As String, ByRef iName As Integer, ByRef iSTRUTsection As Integer, ByRef StrutSectionType As Integer, ByRef UseHYDwales As Boolean, ByRef iHYDwale As Integer, ByRef ForceCustomStrutLocations As Boolean, ByRef dxUser As List(Of Double), ByRef dyUser As List(Of Double), ByRef P3 As Project3D_Deep _
    )

            'Subroutine crea gittate in 3D per un perimetro rettangolare.
            'gestisce anche perimetri poligonali iscritti in un rettangolo senza due spigoli consecutivi

            Dim I1 = -1
            Dim iWP2, ik, ikL, ikDOWN, ikUP As Integer
            Dim N1, N2, N3, N4 As Integer
            Dim nNodesWALE As Integer = WP.SEGS.Count - 1
            Dim strutName As String
            Dim I2 As Integer = IsActive.GetUpperBound(0)
            Dim DYright(), DXTop(), DYleft(), DXBottom() As Double
            Dim isBottom, isTop, isRight, isLeft As Boolean
            Dim nRight, nTop, nLeft, nBottom, nPlus, nMinus, imRight, imTop, imLeft, imBottom As Integer
            Dim i_Minus_Plus, NstrOnSideA, NstrOnSideB As Integer
            Dim SpaceX1, SpaceX2, SpaceY1, SpaceY2 As Double
            Dim nMAXw As Integer
            Try
                nMAXw = WLS.Count - 1
            Catch ex As Exception
                nMAXw = -1
            End Try
            ' WLS is cleared only when iWL1 is 0, the list has at least two wales and iWL1 is
            ' below its last index; a positive iWL1 leaves the list as it is. If WLS is Nothing,
            ' Count throws and nMAXw falls back to -1.
            If iWL1 < nMAXw And nMAXw > 0 Then
                If iWL1 > 0 Then
                ElseIf iWL1 = 0 Then
                    WLS.Clear()
                End If
            End If

            Dim oldNw As Integer
            Try
                ' oldNw is the index of the first wale appended below, so WLS(oldNw) to WLS(oldNw
                ' + 3) are read as the left, top, right and bottom wales.
                oldNw = WLS.Count
            Catch ex As Exception
                oldNw = 0
            End Try

            Call Gen3D_FullWalesForWall(WP, WLS, Z, iWaleSection, iWP, iSP, nST, MyN0, IsActive, NameChar & "_", iName, UseHYDwales, iHYDwale, P3)

            ' Each call fills an offset array for one wale from the start offset Xoff and the
            ' spacing Space, and its Boolean result marks whether that side takes struts.
            If Not ForceCustomStrutLocations Then
                ik = oldNw
                isLeft = Gen3D_DetermineOffsetPointsAlongWale(WLS(ik), NN, NV, Xoff, Space, DYleft)
                ik = ik + 1
                isTop = Gen3D_DetermineOffsetPointsAlongWale(WLS(ik), NN, NV, Xoff, Space, DXTop)
                ik = ik + 1
                isRight = Gen3D_DetermineOffsetPointsAlongWale(WLS(ik), NN, NV, Xoff, Space, DYright)
                ik = ik + 1
                isBottom = Gen3D_DetermineOffsetPointsAlongWale(WLS(ik), NN, NV, Xoff, Space, DXBottom)

            Else
                ik = oldNw
                ' In custom mode, left and right both take dyUser, and top and bottom both take
                ' dxUser. A side's flag becomes True only when its list is non-empty; otherwise it
                ' keeps its default False.
                Call List_CopyToArray(dyUser, DYleft)
                ik = ik + 1
                Call List_CopyToArray(dxUser, DXTop)
                ik = ik + 1
                Call List_CopyToArray(dyUser, DYright)
                ik = ik + 1
                Call List_CopyToArray(dxUser, DXBottom)
                dxUser.CopyTo(DXBottom)

                If dyUser.Count > 0 Then
                    isLeft = True
                    isRight = True
                End If
                If dxUser.Count > 0 Then
                    isTop = True
                    isBottom = True
                End If

            End If


            ' When only one pair of opposite sides has offsets, the left offsets are respaced
            ' along the left wale and copied onto the right side, so each straight strut meets
            ' matching offsets on both wales.
            If isLeft And Not isTop Then
                Call Gen3D_RespaceOffsetsForBracingBetweenTwoSidesOnly(WLS(oldNw), NN, NV, Space, DYleft, DYleft.GetUpperBound(0) - 1)
                Call Array_Copy(DYleft, DYright, -1)
            End If
            ' Same handling for the top/bottom pair when only top offsets exist.
            If Not isLeft And isTop Then
                Call Gen3D_RespaceOffsetsForBracingBetweenTwoSidesOnly(WLS(oldNw + 1), NN, NV, Space, DXTop, DXTop.GetUpperBound(0) - 1)
                Call Array_Copy(DXTop, DXBottom, -1)
            End If
            ' Each n-value is the last index of its offset array, one less than the number of
            ' points; a side without offsets keeps 0.
            If isLeft Then nLeft = DYleft.GetUpperBound(0)
            If isTop Then nTop = DXTop.GetUpperBound(0)
            If isRight Then nRight = DYright.GetUpperBound(0)
            If isBottom Then nBottom = DXBottom.GetUpperBound(0)

            Dim oldNs As Integer
            Try
                ' oldNs holds the index of the last strut. After every Add it is reset to
                ' STR3D.Count - 1, so the increment before it has no lasting effect.
                oldNs = STR3D.Count - 1
            Catch ex As Exception
                oldNs = -1
            End Try
            SpaceX1 = Space
            SpaceX2 = Space
            SpaceY1 = Space
            SpaceY2 = Space

            ' With equal counts, each corner gets a fan of i_Minus_Plus + 1 diagonal struts. The
            ' index on one side rises while the index on the other side falls, so the first point
            ' on one wale joins the last point on the other.
            If nLeft = nTop And nLeft >= 1 Then
                ' The -0.01 keeps CInt off an exact .5 and yields nLeft \ 2: nLeft = 4 gives 1.99,
                ' so 2; nLeft = 3 gives 1.49, so 1; nLeft = 1 gives 0.
                i_Minus_Plus = CInt(nLeft / 2 - 0.01)
                nMinus = nLeft
                For ik = 0 To i_Minus_Plus
                    oldNs = oldNs + 1
                    I1 = I1 + 1
                    ' Left point ik joins bottom point nLeft - ik. For nLeft = 4 the pairs are
                    ' (0,4), (1,3) and (2,2).
                    nMinus = nLeft - ik
                    'definisco controventi
                    STR3D.Add(New Strut3DD(False, P3))
                    oldNs = STR3D.Count - 1
                    strutName = NameChar & CStr(I1)
                    ' The wales' N1 nodes are the reference nodes here. I2 + MyN0 is passed with
                    ' the flags copied just below, which fill indices MyN0 to I2 + MyN0.
                    Call Define_Strut3D(STR3D(oldNs), strutName, DYleft(ik), DXBottom(nMinus), True, True, oldNw, oldNw + 3, iSTRUTsection, WLS(oldNw).N1, WLS(oldNw + 3).N1, Space, I2 + MyN0, StrutSectionType, True, P3)
                    ' The caller's flags 0..I2 are stored from index MyN0 onward. The first MyN0
                    ' flags are then set False through P3.Struts3D at the same index.
                    For I = 0 To I2
                        STR3D(oldNs).IsActive(I + MyN0) = IsActive(I)
                    Next
                    If MyN0 > 0 Then
                        For I = 0 To MyN0 - 1
                            P3.Struts3D(oldNs).IsActive(I) = False
                        Next
                    End If
                Next ik
                nMinus = -1
                ' Left points run downward from nLeft while top points run upward from 0. For
                ' nLeft = 4 the pairs are (4,0), (3,1) and (2,2).
                For ik = nLeft To nLeft - i_Minus_Plus Step -1
                    oldNs = oldNs + 1
                    I1 = I1 + 1
                    nMinus = nMinus + 1
                    'definisco controventi
                    STR3D.Add(New Strut3DD(False, P3))
                    oldNs = STR3D.Count - 1
                    strutName = NameChar & CStr(I1)
                    Call Define_Strut3D(STR3D(oldNs), strutName, DYleft(ik), DXTop(nMinus), True, True, oldNw, oldNw + 1, iSTRUTsection, WLS(oldNw).N1, WLS(oldNw + 1).N1, Space, I2 + MyN0, StrutSectionType, True, P3)
                    For I = 0 To I2
                        STR3D(oldNs).IsActive(I + MyN0) = IsActive(I)
                    Next
                    If MyN0 > 0 Then
                        For I = 0 To MyN0 - 1
                            P3.Struts3D(oldNs).IsActive(I) = False
                        Next
                    End If
                Next ik
                'reset indici incrociati
                For ik = 0 To i_Minus_Plus
                    oldNs = oldNs + 1
                    I1 = I1 + 1
                    nMinus = nLeft - ik
                    'definisco controventi
                    STR3D.Add(New Strut3DD(False, P3))
                    oldNs = STR3D.Count - 1
                    strutName = NameChar & CStr(I1)
                    ' Right point ik joins top point nLeft - ik, mirroring the left-bottom fan.
                    Call Define_Strut3D(STR3D(oldNs), strutName, DYright(ik), DXTop(nMinus), True, True, oldNw + 2, oldNw + 1, iSTRUTsection, WLS(oldNw + 2).N1, WLS(oldNw + 1).N1, Space, I2 + MyN0, StrutSectionType, True, P3)
                    For I = 0 To I2
                        STR3D(oldNs).IsActive(I + MyN0) = IsActive(I)
                    Next
                    If MyN0 > 0 Then
                        For I = 0 To MyN0 - 1
                            P3.Struts3D(oldNs).IsActive(I) = False
                        Next
                    End If
                Next ik
                nMinus = -1
                ' Right points from nLeft down to nLeft - i_Minus_Plus join bottom points nLeft -
                ' ik. For nLeft = 4 the pairs are (4,0), (3,1) and (2,2).
                For ik = nLeft To nLeft - i_Minus_Plus Step -1
                    oldNs = oldNs + 1
                    I1 = I1 + 1
                    nMinus = nLeft - ik
                    'definisco controventi
                    STR3D.Add(New Strut3DD(False, P3))
                    oldNs = STR3D.Count - 1
                    strutName = NameChar & CStr(I1)
                    Call Define_Strut3D(STR3D(oldNs), strutName, DYright(ik), DXBottom(nMinus), True, True, oldNw + 2, oldNw + 3, iSTRUTsection, WLS(oldNw + 2).N1, WLS(oldNw + 3).N1, Space, I2 + MyN0, StrutSectionType, True, P3)
                    For I = 0 To I2
                        STR3D(oldNs).IsActive(I + MyN0) = IsActive(I)
                    Next
                    If MyN0 > 0 Then
                        For I = 0 To MyN0 - 1
                            P3.Struts3D(oldNs).IsActive(I) = False
                        Next
                    End If
                Next ik
            ElseIf nLeft <> nTop Then
                ' With unequal counts, the corner groups use the smaller half-count. For example,
                ' nLeft = 6 and nTop = 2 give Min(3, 1) = 1, so two struts per corner.
                i_Minus_Plus = CInt(nLeft / 2 - 0.01)
                NstrOnSideA = CInt(nTop / 2 - 0.01)
                NstrOnSideA = Min(i_Minus_Plus, NstrOnSideA)
                i_Minus_Plus = NstrOnSideA
                ' CInt of a value at or above -0.01 is never negative, so for non-negative counts
                ' the corner groups below always run at least once.
                If i_Minus_Plus < 0 Then
                    i_Minus_Plus = -1
                Else
                    'stanga-alto
                    nMinus = nLeft
                    ' Each corner group runs only when both of its offset arrays exist. Unlike the
                    ' equal-count fans, both ends use the same index ik, each counted from the
                    ' node passed for its wale.
                    If Not (DYleft Is Nothing Or DXBottom Is Nothing) Then

                        For ik = 0 To i_Minus_Plus
                            oldNs = oldNs + 1
                            I1 = I1 + 1
                            nMinus = ik
                            'definisco controventi
                            STR3D.Add(New Strut3DD(False, P3))
                            oldNs = STR3D.Count - 1
                            strutName = NameChar & CStr(I1)
                            ' The left wale's N1 pairs with the bottom wale's N2, so the corner is
                            ' taken at the left start and the bottom end.
                            Call Define_Strut3D(STR3D(oldNs), strutName, DYleft(ik), DXBottom(nMinus), True, True, oldNw, oldNw + 3, iSTRUTsection, WLS(oldNw).N1, WLS(oldNw + 3).N2, Space, I2 + MyN0, StrutSectionType, True, P3)
                            For I = 0 To I2
                                STR3D(oldNs).IsActive(I + MyN0) = IsActive(I)
                            Next
                            If MyN0 > 0 Then
                                For I = 0 To MyN0 - 1
                                    P3.Struts3D(oldNs).IsActive(I) = False
                                Next
                            End If
                        Next ik
                    End If

                    'stanga-basso
                    If Not (DYleft Is Nothing Or DYright Is Nothing) Then
                        nMinus = -1
                        ' This group also requires DYright, besides DYleft and DXTop.
                        If Not DXTop Is Nothing Then

                            For ik = 0 To i_Minus_Plus
                                oldNs = oldNs + 1
                                I1 = I1 + 1
                                nMinus = ik
                                'definisco controventi
                                STR3D.Add(New Strut3DD(False, P3))
                                oldNs = STR3D.Count - 1
                                strutName = NameChar & CStr(I1)
                                ' The left wale's N2 pairs with the top wale's N1.
                                Call Define_Strut3D(STR3D(oldNs), strutName, DYleft(ik), DXTop(nMinus), True, True, oldNw, oldNw + 1, iSTRUTsection, WLS(oldNw).N2, WLS(oldNw + 1).N1, Space, I2 + MyN0, StrutSectionType, True, P3)
                                For I = 0 To I2
                                    STR3D(oldNs).IsActive(I + MyN0) = IsActive(I)
                                Next
                                If MyN0 > 0 Then
                                    For I = 0 To MyN0 - 1
                                        P3.Struts3D(oldNs).IsActive(I) = False
                                    Next
                                End If
                            Next ik
                        End If
                    End If
                    'destra-basso
                    If Not (DYright Is Nothing Or DXTop Is Nothing) Then

                        For ik = 0 To i_Minus_Plus
                            oldNs = oldNs + 1
                            I1 = I1 + 1
                            nMinus = ik
                            'definisco controventi
                            STR3D.Add(New Strut3DD(False, P3))
                            oldNs = STR3D.Count - 1
                            strutName = NameChar & CStr(I1)
                            ' The right wale's N1 pairs with the top wale's N2.
                            Call Define_Strut3D(STR3D(oldNs), strutName, DYright(ik), DXTop(nMinus), True, True, oldNw + 2, oldNw + 1, iSTRUTsection, WLS(oldNw + 2).N1, WLS(oldNw + 1).N2, Space, I2 + MyN0, StrutSectionType, True, P3)
                            For I = 0 To I2
                                STR3D(oldNs).IsActive(I + MyN0) = IsActive(I)
                            Next
                            If MyN0 > 0 Then
                                For I = 0 To MyN0 - 1
                                    P3.Struts3D(oldNs).IsActive(I) = False
                                Next
                            End If
                        Next ik
                    End If
                    'destra-alto
                    If Not (DYright Is Nothing Or DXBottom Is Nothing) Then
                        nMinus = i_Minus_Plus + 1
                        For ik = 0 To i_Minus_Plus
                            oldNs = oldNs + 1
                            I1 = I1 + 1
                            nMinus = ik
                            'definisco controventi
                            STR3D.Add(New Strut3DD(False, P3))
                            oldNs = STR3D.Count - 1
                            strutName = NameChar & CStr(I1)
                            ' The right wale's N2 pairs with the bottom wale's N1.
                            Call Define_Strut3D(STR3D(oldNs), strutName, DYright(ik), DXBottom(nMinus), True, True, oldNw + 2, oldNw + 3, iSTRUTsection, WLS(oldNw + 2).N2, WLS(oldNw + 3).N1, Space, I2 + MyN0, StrutSectionType, True, P3)
                            For I = 0 To I2
                                STR3D(oldNs).IsActive(I + MyN0) = IsActive(I)
                            Next
                            If MyN0 > 0 Then
                                For I = 0 To MyN0 - 1
                                    P3.Struts3D(oldNs).IsActive(I) = False
                                Next
                            End If
                        Next ik
                    End If
                End If

                ' The longer pair of sides then gets straight struts across the middle, skipping
                ' the indices already used by corner groups when the crossing side has offsets.
                If nLeft > nTop Then
                    If DYleft IsNot Nothing Then
                        If STR3D Is Nothing Then i_Minus_Plus = oldNs
                        NstrOnSideA = 1
                        If DXTop Is Nothing Then NstrOnSideA = 0
                        ' The range runs from i_Minus_Plus + 1 to nLeft - i_Minus_Plus - 1. For
                        ' nLeft = 6 and i_Minus_Plus = 1 that is left indices 2, 3 and 4. If DXTop
                        ' is Nothing, the range widens by one at each end.
                        For ik = i_Minus_Plus + NstrOnSideA To nLeft - i_Minus_Plus - NstrOnSideA
                            oldNs = oldNs + 1
                            I1 = I1 + 1
                            'definisco controventi
                            STR3D.Add(New Strut3DD(False, P3))
                            oldNs = STR3D.Count - 1
                            strutName = NameChar & CStr(I1)
                            ' The same offset is given at both ends, so each strut runs straight
                            ' from the left wale (N1) to the right wale (N2).
                            Call Define_Strut3D(STR3D(oldNs), strutName, DYleft(ik), DYleft(ik), True, True, oldNw, oldNw + 2, iSTRUTsection, WLS(oldNw).N1, WLS(oldNw + 2).N2, Space, I2 + MyN0, StrutSectionType, True, P3)
                            For I = 0 To I2
                                STR3D(oldNs).IsActive(I + MyN0) = IsActive(I)
                            Next
                            If MyN0 > 0 Then
                                For I = 0 To MyN0 - 1
                                    P3.Struts3D(oldNs).IsActive(I) = False
                                Next
                            End If
                        Next ik
                    End If

                Else
                    If DXTop IsNot Nothing Then
                        If STR3D Is Nothing Then i_Minus_Plus = oldNs
                        NstrOnSideA = 1
                        If DYleft Is Nothing Then NstrOnSideA = 0
                        ' Same rule along the top side. For nTop = 6 and i_Minus_Plus = 1, the
                        ' struts use top indices 2 to 4.
                        For ik = i_Minus_Plus + NstrOnSideA To nTop - i_Minus_Plus - NstrOnSideA
                            oldNs = oldNs + 1
                            I1 = I1 + 1
                            'definisco controventi
                            STR3D.Add(New Strut3DD(False, P3))
                            oldNs = STR3D.Count - 1
                            strutName = NameChar & CStr(I1)
                            ' Each strut runs straight from the top wale (N1) to the bottom wale
                            ' (N2) at one offset.
                            Call Define_Strut3D(STR3D(oldNs), strutName, DXTop(ik), DXTop(ik), True, True, oldNw + 1, oldNw + 3, iSTRUTsection, WLS(oldNw + 1).N1, WLS(oldNw + 3).N2, Space, I2 + MyN0, StrutSectionType, True, P3)
                            For I = 0 To I2
                                STR3D(oldNs).IsActive(I + MyN0) = IsActive(I)
                            Next
                            If MyN0 > 0 Then
                                For I = 0 To MyN0 - 1
                                    P3.Struts3D(oldNs).IsActive(I) = False
                                Next
                            End If
                        Next ik
                    End If
                End If
            End If

        End Sub

        ''' <summary>
        ''' Turns the world perimeter into a four-corner rectangle around every node of the wall
        ''' perimeter, moving existing nodes in NN or NV and appending NV nodes when fewer than four
        ''' exist.
        ''' </summary>
        Public Shared Sub Gen3D_ResizeWorldPerimeter(ByRef NV() As NODE_VAR, ByRef NN() As NODE, ByRef PERwall As Perimeter3D, ByRef Pworld As Perimeter3D, ByRef MyI As ProjectInformation)

            'Questa routine estende il perimetro WORLD in modo tale
            'da contenere tutto il perimetro WALL
            'e riscrive il perimetro WORLD con i nuovi limiti
            Dim X1, Y1, X2, Y2, pDOUBLE As Double
            Dim dX1, dX2, dY1, dY2 As Double
            ' A wall perimeter with no node array leaves the world perimeter unchanged.
            If PERwall.N1 Is Nothing Then Exit Sub
            Dim iMin As Integer = 0
            ' Node 0 seeds both the minimum (X1, Y1) and the maximum (dX1, dY1). The loop then
            ' widens them over nodes 1 to the last.
            Call Gen3D_SetXYCoordFromPerimeterNode(iMin, PERwall, NN, NV, X1, Y1)
            dX1 = X1
            dY1 = Y1
            iMin = PERwall.N1.GetUpperBound(0)
            If iMin > 0 Then
                For I = 1 To iMin
                    Call Gen3D_SetXYCoordFromPerimeterNode(I, PERwall, NN, NV, X2, Y2)
                    X1 = Min(X2, X1)
                    Y1 = Min(Y2, Y1)
                    dX1 = Max(X2, dX1)
                    dY1 = Max(Y2, dY1)
                Next
            End If
            ' The padding on every side is 150, or 50 when UnitSystem is above 1.
            pDOUBLE = 150
            If MyI.UnitSystem > 1 Then pDOUBLE = 50
            X1 = X1 - pDOUBLE
            dX1 = dX1 + pDOUBLE
            Y1 = Y1 - pDOUBLE
            dY1 = dY1 + pDOUBLE

            'arrotondo
            X1 = Int(X1 / 10) * 10
            ' Int rounds toward negative infinity, so both limits drop to a multiple of 10. A
            ' maximum of 237 becomes 230, and a minimum of -163 becomes -170. The padding keeps
            ' the rounded box outside the wall nodes.
            dX1 = Int(dX1 / 10) * 10
            dY1 = Int(dY1 / 10) * 10
            Y1 = Int(Y1 / 10) * 10
            ' Corners are stored in the order (minX, minY), (minX, maxY), (maxX, maxY), (maxX,
            ' minY).
            Dim X(3) As Double
            Dim Y(3) As Double
            X(0) = X1
            Y(0) = Y1
            X(1) = X1
            Y(1) = dY1
            X(2) = dX1
            Y(2) = dY1
            X(3) = dX1
            Y(3) = Y1

            ' The count of existing nodes is read before the resize. ReDim Preserve then keeps
            ' only the first four entries, dropping any extra nodes. Pworld.N1 must already exist
            ' for GetUpperBound.
            iMin = Min(Pworld.N1.GetUpperBound(0), 3)
            ReDim Preserve Pworld.IsVAR(3)
            ReDim Preserve Pworld.N1(3)
            ReDim Preserve Pworld.OFF(3)
            Pworld.Name = "World Perimeter"
            For I = 0 To iMin
                ' IsVAR picks the node store: True writes into NV, False into NN. Offsets are
                ' zeroed so that each corner sits exactly on its node.
                If Pworld.IsVAR(I) Then
                    NV(Pworld.N1(I)).X = X(I)
                    NV(Pworld.N1(I)).Y = Y(I)
                Else
                    NN(Pworld.N1(I)).X = X(I)
                    NN(Pworld.N1(I)).Y = Y(I)
                End If
                Pworld.OFF(I) = 0
            Next
            ' Missing corners become new NODE_VAR entries appended after the current last NV
            ' index. For example, with two existing nodes (iMin = 1), NV grows by two.
            If iMin < 3 Then
                'aggiungo attributi per node
                Dim iNV As Integer = NV.GetUpperBound(0)
                Dim iMax As Integer = iNV + 3 - iMin

                ' NV is passed ByRef, so the caller receives the enlarged array.
                ReDim Preserve NV(iMax)
                For I = iMin + 1 To 3
                    iNV = iNV + 1
                    Pworld.IsVAR(I) = True
                    Pworld.N1(I) = iNV
                    NV(iNV).X = X(I)
                    NV(iNV).Y = Y(I)
                    ReDim NV(iNV).Z(0)
                    ' Each new node gets a one-element Z array copied from NV(0), so NV(0) must
                    ' already have Z(0).
                    NV(iNV).Z(0) = NV(0).Z(0)
                Next
            End If

        End Sub

    End Class

End Module
