' Builds supporting geometry for a 3D excavation wizard: a rectangular world boundary around a set
' of perimeters, and rows of anchors or struts placed along wales generated for a wall. The world
' routine reads each perimeter node's X/Y through Gen3D_SetXYCoordFromPerimeterNode, which picks
' the fixed node array NN or the variable node array NV by the perimeter's IsVAR flag, and writes
' the four corners back into those same arrays. The wale routine first appends wales to WLS, then
' samples offset points along each new wale, and finally passes each point to Define_Anchor3D or
' Define_Strut3D to fill in a new support. Wales, supports and stage-activity arrays are linked by
' index, so a support refers to its wale by its position in WLS.
Option Explicit On

Imports DeepExLinkCsharp
Partial Friend Module MOD_3D_Wizard

    Partial Public Class WizardDeepEX3D
        ''' <summary>
        ''' Fits a four-corner world perimeter around the bounding box of all given perimeters,
        ''' padded and snapped to multiples of 10. A single perimeter is passed to the
        ''' single-perimeter overload; with more, corners are written into the nodes Pworld already
        ''' has, and any missing corners become new entries appended to NV.
        ''' </summary>
        Public Shared Sub Gen3D_ResizeWorldPerimeter(ByRef NV() As NODE_VAR,
                                                 ByRef NN() As NODE,
                                             ByRef PERS As List(Of Perimeter3D),
                                              ByRef Pworld As Perimeter3D,
                                             ByRef MyI As ProjectInformation)
            If PERS Is Nothing Then Exit Sub
            Dim i, iP1, N1, ui As Integer
            Dim xmin, ymin, xmax, ymax, offS As Double
            Dim xOUT As Double
            Dim yOUT As Double
            ' Count - 1 = 0 means exactly one perimeter; the call resolves to the overload taking
            ' one Perimeter3D, not to this method.
            If PERS.Count - 1 = 0 Then

                Call WizardDeepEX3D.Gen3D_ResizeWorldPerimeter(NV, NN,
                                               PERS(0), Pworld, MyI)
                Exit Sub

            Else
                ' Bounds are seeded from node 0 of PERS(0), then widened over every perimeter.
                Call WizardDeepEX3D.Gen3D_SetXYCoordFromPerimeterNode(0, PERS(0), NN, NV, xmin, ymin)

                xmax = xmin : ymax = ymin
                For iP1 = 0 To PERS.Count - 1
                    If PERS(iP1).N1 IsNot Nothing Then
                        N1 = PERS(iP1).N1.GetUpperBound(0)
                        ' Perimeters with no node array, or whose node array has upper bound 0 (a
                        ' single node), do not widen the bounds.
                        If N1 > 0 Then

                            For i = 0 To N1
                                Call WizardDeepEX3D.Gen3D_SetXYCoordFromPerimeterNode(i, PERS(iP1), NN, NV, xOUT, yOUT)

                                xmin = Math.Min(xOUT, xmin)
                                ymin = Math.Min(yOUT, ymin)
                                xmax = Math.Max(xOUT, xmax)
                                ymax = Math.Max(yOUT, ymax)
                            Next i

                        End If
                    End If
                Next iP1

                ' Padding is 150 coordinate units, reduced to 50 when UnitSystem is above 1.
                offS = 150
                If MyI.UnitSystem > 1 Then offS = 50
                xmin = xmin - offS
                xmax = xmax + offS
                ymin = ymin - offS
                ymax = ymax + offS
                ' Int floors toward negative infinity, so every bound snaps down to a multiple of
                ' 10; for example xmin -127 becomes -130 and xmax 635 becomes 630, so the max side
                ' can lose up to 9 units of padding.
                xmin = Int(xmin / 10) * 10
                xmax = Int(xmax / 10) * 10
                ymax = Int(ymax / 10) * 10
                ymin = Int(ymin / 10) * 10


                ' Corners run (xmin,ymin), (xmin,ymax), (xmax,ymax), (xmax,ymin), going round the
                ' box in that order.
                Dim xCorn(3) As Double
                Dim yCorn(3) As Double
                xCorn(0) = xmin : yCorn(0) = ymin
                xCorn(1) = xmin : yCorn(1) = ymax
                xCorn(2) = xmax : yCorn(2) = ymax
                xCorn(3) = xmax : yCorn(3) = ymin
                ' At most four of Pworld's existing nodes are reused, and GetUpperBound requires
                ' Pworld.N1 to be allocated; the ReDim Preserve lines then fix all three arrays at
                ' four entries, dropping any beyond the fourth and filling new ones with 0 or
                ' False.
                N1 = Math.Min(Pworld.N1.GetUpperBound(0), 3)
                ReDim Preserve Pworld.IsVAR(3)
                ReDim Preserve Pworld.N1(3)
                ReDim Preserve Pworld.OFF(3)
                Pworld.Name = "World Perimeter"
                For i = 0 To N1
                    ' IsVAR picks which node array owns the corner, matching the lookup in
                    ' Gen3D_SetXYCoordFromPerimeterNode.
                    If Pworld.IsVAR(i) Then
                        NV(Pworld.N1(i)).X = xCorn(i)
                        NV(Pworld.N1(i)).Y = yCorn(i)
                    Else
                        NN(Pworld.N1(i)).X = xCorn(i)
                        NN(Pworld.N1(i)).Y = yCorn(i)
                    End If
                    Pworld.OFF(i) = 0.0
                Next i
                ' Example: if Pworld had two nodes (N1 = 1), NV grows by two and corners 2 and 3
                ' become new variable nodes at the old upper bound plus 1 and plus 2.
                If N1 < 3 Then
                    ui = 3
                    Dim iUB As Integer = NV.GetUpperBound(0)
                    ReDim Preserve NV(iUB + 3 - N1)
                    For i = N1 + 1 To 3
                        iUB += 1
                        Pworld.IsVAR(i) = True
                        Pworld.N1(i) = iUB
                        NV(iUB).X = xCorn(i)
                        NV(iUB).Y = yCorn(i)
                        ' Each new node gets a one-element Z array copied from NV(0).Z(0), so
                        ' NV(0) must exist with a non-empty Z.
                        NV(iUB).Z = New Double(0) {}
                        NV(iUB).Z(0) = NV(0).Z(0)
                    Next i

                End If
            End If

        End Sub
        ''' <summary>
        ''' Returns X and Y of node iNode of PER through x and y, reading NV when IsVAR(iNode) is
        ''' set and NN otherwise; PER.N1 holds the index into whichever array applies.
        ''' </summary>
        Public Shared Sub Gen3D_SetXYCoordFromPerimeterNode(ByRef iNode As Integer, ByRef PER As Perimeter3D, ByRef NN() As NODE, ByRef NV() As NODE_VAR, ByRef x As Double, ByRef y As Double)
            ' Errors such as an out-of-range index are suppressed instead of raised, so callers
            ' get no signal and x and y may keep the values they came in with.
            On Error Resume Next
            If PER.IsVAR(iNode) Then
                x = NV(PER.N1(iNode)).X
                y = NV(PER.N1(iNode)).Y

            Else
                x = NN(PER.N1(iNode)).X
                y = NN(PER.N1(iNode)).Y

            End If

        End Sub
        ''' <summary>
        ''' Replaces S with a newly constructed Strut3DD and copies the offsets, wale and support
        ''' indices and node numbers onto it. Since S is ByRef, the caller's variable ends up
        ''' holding the new object; when a list element is passed, VB writes the new object back
        ''' into the list.
        ''' </summary>
        Public Shared Sub Define_Strut3D(ByRef S As Strut3DD,
                         ByRef Name As String,
                         ByRef OFF1 As Double, ByRef OFF2 As Double,
                         ByRef UseWale1 As Boolean, ByRef UseWale2 As Boolean,
                         ByRef WL1 As Integer, ByRef WL2 As Integer,
                         ByRef SP_Index As Integer,
                         ByRef N1 As Integer, ByRef N2 As Integer, ByRef MySpace As Double,
                         ByRef nST As Integer, ByRef IsSectionType As Integer, ByRef OptSetTag As Boolean, ByRef P3 As Project3D_Deep)
            S = New Strut3DD(OptSetTag, P3)
            S.Name = Name
            S.OFFset1 = OFF1
            S.OFFset2 = OFF2
            S.SP_Index = SP_Index
            S.UseWaleN1 = UseWale1
            S.UseWaleN2 = UseWale2
            S.N1 = N1
            S.N2 = N2
            S.WL1_Index = WL1
            S.WL2_Index = WL2
            S.S = MySpace
            S.StrutSectionType = IsSectionType


            ' IsActive ends with nST + 1 entries, one per stage index 0 to nST; callers fill it
            ' afterwards.
            ReDim Preserve S.IsActive(nST)



        End Sub
        ''' <summary>
        ''' Unlike Define_Strut3D, fills in the anchor it is given without creating one, so S must
        ''' already be an instance.
        ''' </summary>
        Public Shared Sub Define_Anchor3D(ByRef S As Anchor3D,
                           ByRef Name As String,
                           ByRef OFF1 As Double, ByRef OFF2 As Double,
                           ByRef ConnectToTypeStart1 As Integer, ByRef ConnectToTypeEnd1 As Integer,
                           ByRef WL1 As Integer, ByRef WL2 As Integer,
                           ByRef SP_Index As Integer,
                           ByRef N1 As Integer, ByRef N2 As Integer, ByRef AutoGenB As Boolean, ByRef nST As Integer, ByVal OptionSetTAg As Boolean)
            S.Name = Name
            ' The tag comes from the shared counter Project3D.CounterNextAnchor3D only when
            ' OptionSetTAg is True.
            If OptionSetTAg Then S.SetTag(Project3D.CounterNextAnchor3D)
            S.Xoff1 = OFF1
            S.Xoff2 = OFF2
            S.TB_Index = SP_Index
            S.ConnectedAtStartType = ConnectToTypeStart1
            S.ConnectedAtEndType = ConnectToTypeEnd1
            S.N1 = N1
            S.N2 = N2
            S.WS_Index1 = WL1
            S.WS_Index2 = WL2
            S.AutoGEN = AutoGenB
            ReDim Preserve S.IsActive(nST)

        End Sub

        ''' <summary>
        ''' Adds wales for wall WP at level Z, then places a support at each offset point found
        ''' along each new wale: anchors for SUPtype 0, struts for 3, and none for 6 or any other
        ''' value. Supports are named NameChar followed by a running number and follow the IsActive
        ''' stage pattern from stage MyN0 onward.
        ''' </summary>
        Public Shared Sub Gen3D_FullShapeWalesAndSupports(ByRef NN() As NODE, ByRef NV() As NODE_VAR,
                                                        ByRef WP As WallPerimeter,
                                                        ByRef WLS As List(Of WaleSegment),
                                                        ByRef iWL1 As Integer,
                                                        ByRef iWaleSection As Integer,
                                                        ByRef STR3D As List(Of Strut3DD),
                                                        ByRef A3D As List(Of Anchor3D),
                                                        ByRef SUPtype As Integer, ByRef MyN0 As Integer,
                                                        ByRef nST As Integer,
                                                        ByRef Z As Double,
                                                        ByRef iSP As Integer,
                                                        ByRef iWP As Integer,
                                                        ByRef Xoff As Double, ByRef Space As Double,
                                                        ByRef IsActive As Boolean(),
                                                        ByRef NameChar As String, ByRef Lfree As Double, ByRef Lfix As Double, ByRef Az As Double,
                                                        ByRef iName As Integer,
                                                ByRef DS As DesignSection,
                                                        ByRef StrutSectionType As Integer, ByRef UseHYDwale As Boolean, ByRef iHYDwale As Integer, ByRef P3 As Project3D_Deep)
            Dim iw, i As Integer 'increm
            Dim IDS, ii, iwnumber, iwnumberPre, nST0, iW0 As Integer
            Dim SectiON_D(,) As Double
            Dim SectiON_DIR() As Integer
            Dim SectiON_ZO() As Double
            Dim itotW, itotPoints As Integer
            Dim iJump As Integer = -1
            iW0 = WP.SEGS.Count - 1
            ' nST0 is the last index of IsActive; each support's stage array is sized MyN0 + nST0
            ' so the copied pattern fits after MyN0 leading stages.
            nST0 = IsActive.GetUpperBound(0)
            Dim offsetP(,) As Double
            Dim mSupportin As Integer
            Dim mAnchor3dIn As Integer
            Dim Ok As Boolean
            ' A Nothing list raises here, which is treated as having no earlier wales.
            Try
                iwnumberPre = WLS.Count - 1 ' Wale unmber of previous Step
            Catch ex As Exception
                iwnumberPre = -1
            End Try
            ' When a lower wale index is requested and the list holds more than one wale, iWL1 = 0
            ' discards all earlier wales so new ones start at index 0; for iWL1 above 0 the list
            ' is left unchanged.
            If iWL1 < iwnumberPre And iwnumberPre > 0 Then

                If iWL1 > 0 Then

                ElseIf iWL1 = 0 Then
                    WLS.Clear()
                End If
            End If
            ' offWSprevious is the count before generation; WLS entries from this index on are
            ' treated as the wales just created, and the SectiON_* rows are numbered relative to
            ' it.
            Dim offWSprevious As Integer
            Try
                offWSprevious = WLS.Count
            Catch ex As Exception
                offWSprevious = 0
            End Try
            Call WizardDeepEX3D.Gen3D_FullWalesForWall(WP, WLS, Z, iWaleSection, iWP, iSP, nST, MyN0, IsActive, NameChar & "_", iName, UseHYDwale, iHYDwale, P3)
            iwnumber = WLS.Count - 1 - offWSprevious
            ' SUPtype 6 stops after the wales, creating no supports.
            If SUPtype = 6 Then Exit Sub
            ReDim Preserve SectiON_DIR(iwnumber)
            ' The first pass records, for each new wale, the last index of its offset points (or
            ' -1 when none could be found), and the largest such index over all wales.
            itotPoints = -1
            For iw = offWSprevious To WLS.Count - 1
                SectiON_DIR(iw - offWSprevious) = -1
                Ok = False
                Ok = WizardDeepEX3D.Gen3D_DetermineOffsetPointsAlongWale(WLS(iw), NN, NV, Xoff, Space, SectiON_ZO)
                If Ok Then
                    SectiON_DIR(iw - offWSprevious) = SectiON_ZO.GetUpperBound(0)

                    itotPoints = Math.Max(itotPoints, SectiON_DIR(iw - offWSprevious))

                End If
            Next iw
            ' No wale produced points, so nothing is placed.
            If itotPoints < 0 Then Exit Sub
            itotW = WLS.Count - 1 - offWSprevious
            ' Rows are new wales and columns are point indices; shorter rows leave trailing zeros,
            ' which the SectiON_DIR bounds keep from being read.
            ReDim SectiON_D(itotW, itotPoints)

            For iw = offWSprevious To WLS.Count - 1
                If SectiON_DIR(iw - offWSprevious) < 0 Then Continue For
                ' The second pass recomputes the points with the same arguments to copy them into
                ' the fixed-size matrix.
                Ok = WizardDeepEX3D.Gen3D_DetermineOffsetPointsAlongWale(WLS(iw), NN, NV, Xoff, Space, SectiON_ZO)
                If Ok Then
                    Dim iMx As Integer = SectiON_DIR(iw - offWSprevious)
                    For i = 0 To iMx
                        SectiON_D(iw - offWSprevious, i) = SectiON_ZO(i)
                    Next i

                End If
            Next iw
            Try
                mSupportin = STR3D.Count - 1
            Catch ex As Exception
                mSupportin = -1
            End Try
            Try
                mAnchor3dIn = A3D.Count - 1
            Catch ex As Exception
                mAnchor3dIn = -1
            End Try
            ' iJump runs across all wales, so names are unique within this call; for example
            ' NameChar "A" gives A0, A1, A2 even when the points lie on different wales.
            iJump = -1
            For iw = 0 To SectiON_D.GetUpperBound(0)
                If SectiON_DIR(iw) < 0 Then Continue For
                For i = 0 To SectiON_DIR(iw)
                    If SectiON_DIR(iw) < 0 Then Continue For
                    Select Case SUPtype

                        Case 0 ' ANCHORS
                            mAnchor3dIn += 1
                            iJump += 1
                            A3D.Add(New Anchor3D(False, P3))
                            mAnchor3dIn = A3D.Count - 1
                            ' Each anchor starts at point i and takes the wale's first point as
                            ' its second offset; both ends refer to the same wale (absolute index
                            ' offWSprevious + iw) and its N1 node, with start type 1 and end type
                            ' 0.
                            Call WizardDeepEX3D.Define_Anchor3D(A3D(mAnchor3dIn), NameChar & iJump, SectiON_D(iw, i), SectiON_D(iw, 0), 1, 0, offWSprevious + iw, offWSprevious + iw, iSP, WLS(offWSprevious + iw).N1, WLS(offWSprevious + iw).N1, False, MyN0 + nST0, True)
                            With A3D(mAnchor3dIn)
                                .Lfree = Lfree
                                .Lfix = Lfree
                                .Lfix = Lfree
                                .angleZ = Az
                                .AutoAngle = True
                                .UserActive = True
                                ' The final Lfix comes from support iSP of the design section,
                                ' overriding the earlier assignments.
                                .Lfix = DS.Supports(iSP).Lfix
                                ' Example: MyN0 = 2 and nST0 = 3 give stage flags 0 to 5; flags 2
                                ' to 5 copy IsActive(0 to 3), and the loop below sets 0 and 1 to
                                ' False.
                                For ii = 0 To nST0
                                    .IsActive(ii + MyN0) = IsActive(ii)
                                Next ii
                                If MyN0 > 0 Then
                                    For ii = 0 To MyN0 - 1
                                        .IsActive(ii) = False
                                    Next ii
                                End If
                            End With
                        Case 3 ' STRUT
                            mSupportin += 1
                            iJump += 1
                            STR3D.Add(New Strut3DD(False, P3))
                            mSupportin = STR3D.Count - 1
                            ' The strut is rebuilt inside Define_Strut3D, replacing the object
                            ' just added at the end of STR3D; only its first end is tied to the
                            ' wale, and Space is stored in its S field.
                            Call WizardDeepEX3D.Define_Strut3D(STR3D(mSupportin), NameChar & iJump, SectiON_D(iw, i), SectiON_D(iw, 0), True, False, offWSprevious + iw, offWSprevious + iw, iSP, WLS(offWSprevious + iw).N1, WLS(offWSprevious + iw).N1, Space, MyN0 + nST0, StrutSectionType, True, P3)
                            With STR3D(mSupportin)
                                .GENERALTYPE = 0
                                .Luser = Lfree

                                .AngleZ = Az
                                .UserActive = True
                                For ii = 0 To nST0
                                    .IsActive(ii + MyN0) = IsActive(ii)
                                Next ii
                                If MyN0 > 0 Then
                                    For ii = 0 To MyN0 - 1
                                        .IsActive(ii) = False
                                    Next ii
                                End If
                            End With

                    End Select
                Next i
            Next iw
        End Sub

    End Class
End Module
