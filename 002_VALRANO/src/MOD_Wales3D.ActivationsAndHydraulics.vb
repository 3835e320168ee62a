' Draws a waler segment's support reactions and assumed design-section loads, works out in which
' construction stages the segment is active, and lays out hydraulic walers as joints and hydraulic
' units along the segment. The drawing routines convert model coordinates to pixels through the
' GraphSetting origin, Xmin/Ymax and scales. Activation routines rebuild the shared IsActive array
' from the design-section supports tied to this segment and its loading patterns. The hydraulic
' path is autoCompleteHydWale, which chooses components, then adjustHydraulics, which stretches
' them to fit, then generateHydWaleSegList, which turns HYDcomponents into HYDsegs with plan
' coordinates. adjustPinOffsets is called before lengths are measured.
Option Strict Off
Option Explicit On
Imports VALRANO.Mod_WallFEA
Imports VALRANO.MODgraphs
Imports VALRANO.calnotoCad
Partial Module MOD_Wales3D

    Partial Public Class WaleSegment





        ''' <summary>
        ''' Writes MyNote turned nearly upright beside the model point (MyX, MyY), using the same
        ''' model-to-pixel mapping as the other drawing routines.
        ''' </summary>
        Public Sub DrawAxisNoteVertical(ByRef g As Graphics, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyX As Double, ByRef MyY As Double, ByRef MyG As GraphSetting, ByRef MyNote As String, ByRef MyBrush As Brush, ByRef MyFont As Font)

            Dim xplot As Integer
            Dim yplot As Integer
            Dim ytext As Integer
            Dim xtext As Integer

            ytext = CInt(g.MeasureString(MyNote, MyFont).Height)
            xtext = CInt(g.MeasureString(MyNote, MyFont).Width)

            ' The anchor moves left by the text height and down by half the text width, because
            ' once the note is turned these are its horizontal and vertical extents.
            xplot = CInt(Xo + (MyX - MyG.Xmin) * MyG.ScaleX - ytext)
            yplot = CInt(Yo + (MyG.Ymax - MyY) * MyG.ScaleY + xtext / 2)

            RotateString(g, MyNote, -89, xplot, yplot, MyFont)

        End Sub

        ''' <summary>
        ''' Draws one leader for each strut or anchor end on this waler, at its station. Each leader
        ''' shows the reaction at stage MyN1, Rmax, the element name and the plan angle between the
        ''' support and the waler.
        ''' </summary>
        Private Sub DrawHorizontalStack_SupportReactions(ByRef g As Graphics,
                                                         ByRef MyN1 As Integer,
                                                         ByRef MyIndex As Integer,
                                                         ByRef S3 As List(Of Strut3DD),
                                                         ByRef A3 As List(Of Anchor3D),
                                                         ByRef Xo As Integer,
                                                         ByRef Yo As Integer,
                                                         ByRef MyG As GraphSetting,
                                                         ByRef MyY As Double,
                                                         ByRef SCLdraw As Double,
                                                         ByRef NN() As NODE,
                                                         ByRef NV() As NODE_VAR,
                                                         ByRef WP As List(Of WallPerimeter), ByRef P3 As Project3D_Deep)
            Dim WalerAngle As Double

            Dim SupportRmax As Double
            Dim SupportReact As Double
            Dim SupportWalerAngle As Double

            Dim Xplot As Integer
            Dim Yplot As Integer
            Dim LL As Double
            Dim TT As String
            Dim RR As Double
            Dim AA() As Double
            Dim NARRdirection() As Integer
            Dim Lstack As Double
            Dim NarrType() As Integer
            Dim NarrElementToDrawIndex() As Integer

            WalerAngle = GetHorizontalAngleRAD(NN, NV, WP, False)
            ' Rotated by 90° so that RR below measures the support direction against the waler's
            ' normal, not against its axis.
            WalerAngle = WalerAngle - (90 * Math.PI / 180)

            ' Index 0 is a placeholder with direction 2, which the loop skips. PositionStrutArrays
            ' and PositionAnchorArrays append the real entries after it, and the loop reads those
            ' entries by the same index.
            ReDim AA(0)

            ReDim NarrType(0)
            ReDim NarrElementToDrawIndex(0)

            NARRdirection = {2}

            Dim N As Integer
            N = Math.Min(MyN1, IsActive.GetUpperBound(0))

            Dim SN As String

            Lstack = ReturnLength(NN, NV, WP)

            ' The loop reads these arrays as follows: AA holds the station, NARRdirection holds 0
            ' for a strut or 1 for an anchor, NarrElementToDrawIndex holds 0 for the start end or
            ' 1 for the far end, and NarrType holds the index into S3 or A3.
            PositionStrutArrays(P3.Struts3D,
                                    N,
                                    AA,
                                    NARRdirection,
                                    NarrElementToDrawIndex,
                                    MyIndex,
                                    NarrType,
                                    NN,
                                    NV,
                                    WP)
            PositionAnchorArrays(P3.Anchors3D,
                                    N,
                                    AA,
                                    NARRdirection,
                                    NarrElementToDrawIndex,
                                    MyIndex,
                                    NarrType,
                                    Lstack,
                                    NN,
                                    NV,
                                    WP)

            If NarrType Is Nothing Then Exit Sub
            ' An upper bound of 0 means that only the placeholder is present, so there is nothing
            ' to draw.
            If NarrType.GetUpperBound(0) = 0 Then Exit Sub
            For I = 0 To NarrType.GetUpperBound(0)
                Select Case NARRdirection(I)
                    Case 0
                        ' The stage is clamped to the element's own IsActive range, so a stage
                        ' past its last entry reads the element's final result.
                        N = Math.Min(MyN1, S3(NarrType(I)).IsActive.GetUpperBound(0))
                        SN = S3(NarrType(I)).Name

                        ' The end of the strut bearing on this waler chooses both the end-specific
                        ' angle and the force array, FxST or FxEND. Rmax always comes from Fx.
                        Select Case NarrElementToDrawIndex(I)
                            Case 0
                                SupportWalerAngle = S3(NarrType(I)).MyAngle(P3.NODES, P3.WaleSegments, True, WP, P3)
                                SupportReact = S3(NarrType(I)).MySupport.FxST(N)
                            Case 1
                                SupportWalerAngle = S3(NarrType(I)).MyAngle(P3.NODES, P3.WaleSegments, False, WP, P3)
                                SupportReact = S3(NarrType(I)).MySupport.FxEND(N)
                        End Select

                        SupportRmax = S3(NarrType(I)).MySupport.Fx(N)
                    Case 1

                        N = Math.Min(MyN1, A3(NarrType(I)).IsActive.GetUpperBound(0))
                        SN = A3(NarrType(I)).Name

                        ' The anchor's plan angle at the end on this waler; its force is held in
                        ' FxST whichever end bears on the waler.
                        Select Case NarrElementToDrawIndex(I)
                            Case 0
                                SupportWalerAngle = A3(NarrType(I)).MyAngle(P3.NODES, P3.WaleSegments, True)
                                ' Only the horizontal part of an inclined anchor force acts on the
                                ' waler. For example, FxST 100 at angleZ 30° gives 100 × cos 30° ≈
                                ' 86.6.
                                SupportReact = A3(NarrType(I)).MySupport.FxST(N) * Math.Abs(Math.Cos(A3(NarrType(I)).angleZ * Math.PI / 180))
                            Case 1
                                SupportWalerAngle = A3(NarrType(I)).MyAngle(P3.NODES, P3.WaleSegments, False)
                                SupportReact = A3(NarrType(I)).MySupport.FxST(N) * Math.Abs(Math.Cos(A3(NarrType(I)).angleZ * Math.PI / 180))
                        End Select

                        SupportRmax = SupportReact

                    Case 2

                End Select

                ' Placeholder entries have no element data, so they are skipped before any
                ' plotting.
                If NARRdirection(I) = 2 Then
                    Continue For
                End If

                Xplot = CInt(Xo + (AA(I) - MyG.Xmin) * MyG.ScaleX)
                Yplot = CInt(Yo + (MyG.Ymax - MyY) * MyG.ScaleY)

                ' The arrow length scales with the reaction, so a zero reaction draws a
                ' zero-length leader that still carries its label.
                LL = SupportReact * SCLdraw
                TT = "R= " & Math.Round(SupportReact, P3.GeneralInfo.RoundF)
                TT &= vbCrLf & "Rmax= " & Math.Round(SupportRmax, P3.GeneralInfo.RoundF)
                TT &= vbCrLf & SN

                ' RR is the support's plan angle relative to the waler normal, in radians, and it
                ' sets both the leader direction and the angle arc.
                RR = SupportWalerAngle - WalerAngle
                RR += -90 * Math.PI / 180

                Dim aStart As Double = 0.0
                Dim aFinis As Double = -RR
                Dim aText As String = Math.Abs(Math.Round(RR * 180 / Math.PI, 0))

                ' When the arc would pass beyond ±90°, it is measured from 180° instead, so the
                ' acute angle is shown. For example, RR = 120° gives aFinis = -120°, whose cosine
                ' is -0.5. The arc then runs from 180° to 240°, and the label reads 60. Rounding
                ' the cosine to 3 places stops floating-point noise at exactly 90° from flipping
                ' the arc.
                If Math.Round(Math.Cos(aFinis), 3) < 0 Then
                    aStart = 180 * Math.PI / 180
                    aFinis = aStart - (RR - aStart)
                    aText = CDbl(Math.Abs(Math.Round((aFinis - aStart) * 180 / Math.PI, 0)))
                End If
                Dim sSupREacAngle As Double = Math.Round((aFinis - aStart) * 180 / Math.PI, 0)

                DrawLeaderAngle(g, Xplot, Yplot, aStart, aFinis, 1, 10, 15, aText, Color.Red)
                DrawLeaderTo(g, Xplot, Yplot, LL, RR, 10, 0, TT, Pens.Green, MyFontLarge, 10)

            Next

        End Sub

        ''' <summary>
        ''' Draws the assumed line load along the whole waler, from 0 to its last station. When
        ''' loading patterns are in use, each pattern's load is drawn over its own span on a second
        ''' row.
        ''' </summary>
        Private Sub DrawHorizontalDSloadingAssume(ByRef g As Graphics,
                                                  ByRef MyN As Integer,
                                                  ByRef WP As WallPerimeter,
                                                  ByRef Xo As Integer,
                                                  ByRef Yo As Integer,
                                                  ByRef DS() As DesignSection,
                                                  ByRef Yplot As Double,
                                                  ByRef MyG As GraphSetting,
                                                  ByRef MyI As ProjectInformation)
            Dim MyDSIndex As Integer
            Dim MySPindex As Integer
            Dim X2 As Double

            MyDSIndex = WP.DS_Index
            ' A segment with its own design section overrides the perimeter-wide one, and the same
            ' choice is made in SetActivationsFromDesignSections.
            If WP.SEGS(WS_Index).UseCustomDS Then MyDSIndex = WP.SEGS(WS_Index).DSindex
            MySPindex = SP_Index
            ' The last station of MyWaler.l is the waler length, so the base load spans the full
            ' segment.
            X2 = MyWaler.l(MyWaler.l.GetUpperBound(0))
            DrawHorizontalLoadAssume(g, Yplot, MyN, MyDSIndex, MySPindex, DS, Xo, Yo, MyG, 0, X2, MyI)

            If UseLoadingPatters = True Then
                Dim yplotJ As Double
                Dim X1 As Double

                ' Adding 40/ScaleY in model units lifts the pattern row 40 pixels above the base
                ' row. All patterns share that row.
                yplotJ = Yplot + 40 / MyG.ScaleY
                If LoadingPatterns.Count <> 0 Then
                    For i = 0 To LoadingPatterns.Count - 1
                        ' L1 and L2 may be given in either order, so they are sorted so the
                        ' dimension always runs left to right.
                        X1 = Math.Min(LoadingPatterns(i).L1, LoadingPatterns(i).L2)
                        X2 = Math.Max(LoadingPatterns(i).L1, LoadingPatterns(i).L2)
                        MyDSIndex = LoadingPatterns(i).DSindex
                        MySPindex = LoadingPatterns(i).SPindex
                        DrawHorizontalLoadAssume(g, yplotJ, MyN, MyDSIndex, MySPindex, DS, Xo, Yo, MyG, X1, X2, MyI)
                    Next
                End If
            End If


        End Sub

        ''' <summary>
        ''' Labels a dimension line between X1 and X2 with the design section, the support elevation
        ''' and the load per unit length at stage MyN1.
        ''' </summary>
        Private Sub DrawHorizontalLoadAssume(ByRef g As Graphics,
                                             ByRef Yplot As Double,
                                             ByRef MyN1 As Integer,
                                             ByRef MyDSindex As Integer,
                                             ByRef MySPindex As Integer,
                                             ByRef DS() As DesignSection,
                                             ByRef Xo As Integer,
                                             ByRef Yo As Integer,
                                             ByRef MyG As GraphSetting,
                                             ByRef X1 As Double,
                                             ByRef X2 As Double,
                                             ByRef MyI As ProjectInformation)

            ' Any runtime error, such as a DS or support index out of range, jumps to L0, so
            ' nothing is drawn for that load and the caller is not interrupted.
            On Error GoTo L0
            Dim I As Integer
            Dim Q As Double
            Dim TT As String
            Dim Xplot1 As Integer
            Dim Xplot2 As Integer
            Dim Yplot2 As Integer

            I = Math.Min(MyN1, DS(MyDSindex).Supports(MySPindex).IsActive.GetUpperBound(0))
            TT = "DS: " & CStr(MyDSindex)
            TT = TT & " Support (El. " & CStr(Math.Round(DS(MyDSindex).Supports(MySPindex).Z, 3)) & "): " & CStr(MySPindex)
            ' The support force is divided by its spacing S to give a load per unit length.
            ' Dividing by the cosine of the support angle then gives the load along the support's
            ' line. For example, Fx 200, S 2 and Angle 60° give 100 / 0.5 = 200.
            Q = DS(MyDSindex).Supports(MySPindex).Fx(I) / DS(MyDSindex).Supports(MySPindex).S
            Q = Math.Abs(Q / Math.Cos(DS(MyDSindex).Supports(MySPindex).Angle * Math.PI / 180))
            TT = TT & "= " & CStr(Math.Round(Q, 3)) & MyI.UnitF & "/" & MyI.UnitL
            Xplot1 = CInt(Xo + (X1 - MyG.Xmin) * MyG.ScaleX)
            Xplot2 = CInt(Xo + (X2 - MyG.Xmin) * MyG.ScaleX)
            Yplot2 = CInt(Yo + (MyG.Ymax - Yplot) * MyG.ScaleY)
            DrawDimension(g, Xplot1, Yplot2, Xplot2, Yplot2, 10, -10, TT, Color.Red, MyFontSmall)


L0:


        End Sub

        ''' <summary>
        ''' Reports whether stage MyN1, clamped to this segment's stages, has any moment that is not
        ''' zero after rounding to 2 decimals. It scans MI over the index range of PI, so the two
        ''' arrays are expected to be the same length.
        ''' </summary>
        Public Function HasForceMomentResult(ByRef MyN1 As Integer) As Boolean
            Dim A As Boolean
            Dim I As Integer
            Dim N As Integer

            A = False
            N = Math.Min(MyN1, IsActive.GetUpperBound(0))
            For I = 0 To MyWaler.RES(N).PI.GetUpperBound(0)
                ' Rounding to 2 decimals treats tiny moments such as 0.004 as zero, while 0.02
                ' counts as a moment.
                If Math.Round(MyWaler.RES(N).MI(I), 2) = 0 Then Continue For
                A = True
                Exit For
            Next

            Return A
        End Function
        ''' <summary>
        ''' Sizes IsActive to nST + 1 stages, all False, then sets stages Nact to nST to True. For
        ''' example, nST 5 and Nact 2 make stages 2 to 5 active.
        ''' </summary>
        Public Sub ResetActivations(ByRef nST As Integer, ByRef Nact As Integer)
            ReDim IsActive(nST)
            ' If Nact is past the last stage, the segment is left inactive in every stage.
            If Nact > nST Then Exit Sub
            For I = Nact To nST
                IsActive(I) = True
            Next
        End Sub

        ''' <summary>
        ''' Rebuilds IsActive for nMAX + 1 stages as the union of the stages in which the segment's
        ''' main support and each loading-pattern support are active.
        ''' </summary>
        Public Sub SetActivationsFromDesignSections(ByRef DS() As DesignSection, ByRef WP As WallPerimeter, ByRef nMAX As Integer)
            Dim nMAXreached As Integer
            Dim MyDSindex As Integer
            Dim MySPindex As Integer

            ReDim IsActive(nMAX)
            ' A segment not linked to a wall segment has no design section to follow, so it is
            ' active from stage 0 onward.
            If WS_Index < 0 Then
                ResetActivations(nMAX, 0)

                Exit Sub
            End If


            MyDSindex = WP.DS_Index
            If WP.SEGS(WS_Index).UseCustomDS Then MyDSindex = WP.SEGS(WS_Index).DSindex
            MySPindex = SP_Index
            ' Each call can only set stages to True, so the result is the union over all the
            ' supports read.
            SetActivationsTrueFromSupport(DS(MyDSindex).Supports(MySPindex), nMAXreached)
            If UseLoadingPatters = True Then
                If LoadingPatterns.Count <> 0 Then
                    For i = 0 To LoadingPatterns.Count - 1
                        SetActivationsTrueFromSupport(DS(LoadingPatterns(i).DSindex).Supports(LoadingPatterns(i).SPindex), nMAXreached)
                    Next
                End If
            End If


        End Sub
        ''' <summary>
        ''' Sets IsActive to True in every stage where SP is active, and records the highest such
        ''' stage in NmaxReached.
        ''' </summary>
        Private Function SetActivationsTrueFromSupport(ByRef SP As Support, ByRef NmaxReached As Integer)
            Dim SPMAX As Integer
            Dim I As Integer
            ' Only the stage range common to both arrays is compared in this first pass.
            SPMAX = Math.Min(SP.IsActive.GetUpperBound(0), IsActive.GetUpperBound(0))
            For I = 0 To SPMAX
                If SP.IsActive(I) = False Then Continue For
                IsActive(I) = True
                NmaxReached = Math.Max(NmaxReached, I)
            Next
            ' If this segment has more stages than the support and the support is still active in
            ' its last stage, the remaining stages are also set True. For example, support stages
            ' 0 to 3 with stage 3 active and segment stages 0 to 6 set stages 4 to 6.
            SPMAX = SP.IsActive.GetUpperBound(0)
            If IsActive.GetUpperBound(0) > SPMAX Then
                If SP.IsActive(SP.IsActive.GetUpperBound(0)) = False Then Exit Function
                For I = SPMAX + 1 To IsActive.GetUpperBound(0)
                    IsActive(I) = True
                Next

            End If

        End Function

        Public Sub SetWaleSegmentDesignSectionArray(ByRef AA As ArrayList, ByRef MyIndex As Integer)
            'Adds to the arraylist the indices of possible design sections that apply on this Wall Segment

            If WP_Index <> MyIndex Then Exit Sub

            ' The main design section is not added here, only the pattern ones, and duplicate
            ' indices are not filtered out.
            If UseLoadingPatters = False Then Exit Sub
            If LoadingPatterns.Count = 0 Then Exit Sub
            For i = 0 To LoadingPatterns.Count - 1
                AA.Add(LoadingPatterns(i).DSindex)
            Next


        End Sub

        ''' <summary>
        ''' Resets HYDsegs to a single type-0 piece spanning the full distance from NN1 to NN2.
        ''' </summary>
        Public Sub SetHYDwaleSegs(ByRef NN1 As NODE, ByRef NN2 As NODE)
            Dim LL As Double
            Dim S As HYDwaleSEG

            LL = Node_Distance(NN1, NN2)
            HYDsegs.Clear()
            S.L1 = 0
            S.L2 = LL
            S.Type = 0
            HYDsegs.Add(S)

        End Sub

        ''' <summary>
        ''' Splits the HYDsegs entry that contains a new pin joint. Hins gives the position from the
        ''' start, or from the end when OptLocateFromEnd is set. At present only a joint-only
        ''' insertion into a type-0 piece changes H.
        ''' </summary>
        Public Sub HYDsegInsert(ByRef Lbasic As Double, ByRef H As List(Of HYDwaleSEG), ByRef Hins As HYDwaleLocationData, ByRef HWSEC As HydraulicWale)
            Dim Lleft As Double, Lright As Double
            Dim MyIndex As Integer
            ' Measured from the end, the start point is Lbasic - xStart, and the span extends back
            ' toward the start by Lhyd.
            If Hins.OptLocateFromEnd Then

                Lleft = Lbasic - Hins.xStart
                Lright = Lleft - Hins.Lhyd
            Else
                Lleft = Hins.xStart
                Lright = Lleft + Hins.Lhyd
            End If

            ' A joint-only insertion has zero length, so both ends sit at the same point.
            If Hins.IsOnlyJoint Then
                Lright = Lleft
            End If
            ' Lleft must fall inside some entry of H, because an index of -1 cannot be used with
            ' H(MyIndex).
            MyIndex = HYDsegIndexAtLength(H, Lleft)

            Dim S1 As HYDwaleSEG
            Dim S2 As HYDwaleSEG
            If Hins.IsOnlyJoint Then

                ' The piece [L1, L2] becomes [L1, Lleft] and [Lleft, L2]. S2 keeps every other
                ' property of the original, and inserting S1 at MyIndex moves the original entry
                ' to MyIndex + 1, which is where S2 is copied.
                If H(MyIndex).Type = 0 Then
                    'Left
                    S1.L1 = H(MyIndex).L1
                    S1.L2 = Lleft
                    S1.Type = 0
                    'Right
                    copyHYDwaleSeg(H(MyIndex), S2)

                    S2.L1 = Lleft
                    'Insert left part before the right part
                    H.Insert(MyIndex, S1)
                    copyHYDwaleSeg(S2, H(MyIndex + 1))

                Else
                End If
            Else

            End If
        End Sub

        ''' <summary>
        ''' Returns the last piece whose range, in either order, contains Lx with both ends
        ''' included, or -1 if H is empty or no piece contains Lx. At a shared boundary the later
        ''' piece wins: for [0,3] and [3,7], Lx = 3 gives 1.
        ''' </summary>
        Private Function HYDsegIndexAtLength(ByRef H As List(Of HYDwaleSEG), ByRef Lx As Double) As Integer
            Dim I As Integer

            HYDsegIndexAtLength = -1
            If H.Count < 1 Then Exit Function
            For I = 0 To H.Count - 1
                If Lx >= Math.Min(H(I).L1, H(I).L2) And Lx <= Math.Max(H(I).L1, H(I).L2) Then
                    HYDsegIndexAtLength = I
                End If
            Next

        End Function

        ''' <summary>
        ''' Returns True if any segment in WL3 has WalerSectionType 1, and False for an empty list
        ''' or Nothing.
        ''' </summary>
        Public Function HYDwalersExist(ByRef WL3 As List(Of WaleSegment)) As Boolean

            If WL3 Is Nothing Then
                Exit Function
            End If


            For i = 0 To WL3.Count - 1
                If WL3.Item(i).WalerSectionType = 1 Then
                    HYDwalersExist = True
                    Exit For
                End If
            Next



        End Function

        ''' <summary>
        ''' Refits every hydraulic waler that has NDindex as one of its end nodes, for example after
        ''' that node moves.
        ''' </summary>
        Public Sub ReadjustHYDwalersAtNodeIndex(ByRef WL3 As List(Of WaleSegment), ByRef NDindex As Integer, ByRef P3 As Project3D_Deep)
            For Each wL In WL3
                If wL.WalerSectionType <> 1 Then Continue For
                If wL.N1 <> NDindex And wL.N2 <> NDindex Then Continue For

                wL.adjustPinOffsets(P3)

                ' The length left for components is the plan distance between the end nodes minus
                ' both pin offsets.
                Dim TotalLength = Node_DistancePlan(P3.NODES(wL.N1), P3.NODES(wL.N2)) - wL.LpinOffsetStart - wL.LpinOffsetEnd
                Dim IsOk = wL.adjustHydraulics(TotalLength, wL.HYDcomponents, P3.HydraulicWalers(wL.WL_Index))

                ' If stretching the existing hydraulics cannot fit the new length, the components
                ' are chosen again from scratch and stretched once more. HYDsegs is rebuilt after
                ' either outcome.
                If Not IsOk Then

                    wL.AutoGenerateHYDwale(P3)

                    wL.adjustPinOffsets(P3)
                    IsOk = wL.adjustHydraulics(TotalLength, wL.HYDcomponents, P3.HydraulicWalers(wL.WL_Index))
                    If Not IsOk Then
                    End If
                End If


                wL.HYDsegs = wL.generateHydWaleSegList(P3)
            Next
        End Sub


        ''' <summary>
        ''' Returns the stations of the free ends of the joint pieces in HYDsegs. Only type-0 pieces
        ''' are read.
        ''' </summary>
        Public Function HYDpinJointLocations() As List(Of Double)
            'List of X-Coordinates of Pin Joints (if any) within Waler Segment

            HYDpinJointLocations = New List(Of Double)

            If Me.HYDsegs.Count < 1 Then Exit Function
            For i = 0 To Me.HYDsegs.Count - 1
                If Me.HYDsegs.Item(i).Type <> 0 Then Continue For
                If Me.HYDsegs.Item(i).JointStart_Free Then HYDpinJointLocations.Add(Me.HYDsegs(i).L1)
                If Me.HYDsegs.Item(i).JointEnd_Free Then HYDpinJointLocations.Add(Me.HYDsegs(i).L2)

            Next


            ' Adjacent joints share a boundary, so a joint whose end is free next to a joint whose
            ' start is free would list the same station twice. For example, [0,3] with a free end
            ' and [3,6] with a free start both give 3, and only one is kept.
            If HYDpinJointLocations.Count > 1 Then
                ListRemoveDuplicates(HYDpinJointLocations)
            End If

        End Function

        ''' <summary>
        ''' Returns the stations where consecutive HYDcomponents meet, and also the end of the last
        ''' component, leaving out any station already in LJM. With one component or none, the list
        ''' is empty.
        ''' </summary>
        Public Function HYDpinJointLocationsnl(ByVal LJM As List(Of Double), ByRef NN() As NODE, ByRef NV() As NODE_VAR, ByRef wp As List(Of WallPerimeter)) As List(Of Double)

            'List of X-Coordinates of Pin Joints (if any) within Waler Segment

            HYDpinJointLocationsnl = New List(Of Double)

            If Me.HYDcomponents.Count <= 1 Then Exit Function
            Dim nodeList = GetStartEndNodes(NN, NV, wp)
            ' The stations start at the plan distance from the segment's start node to the first
            ' piece in HYDsegs, so HYDsegs must not be empty. For example, an offset of 0.5 with
            ' components 3 and 4 gives 3.5 and 7.5.
            Dim currentX As Double = Node_DistancePlan(nodeList(0), Me.HYDsegs(0).NN1)
            For i = 0 To Me.HYDcomponents.Count - 1

                currentX = currentX + Me.HYDcomponents(i).Length

                Dim pinxExists = False
                For j = 0 To LJM.Count - 1
                    ' Stations are compared after rounding to 7 decimals, so lengths that differ
                    ' only by accumulated floating-point error count as one station.
                    If Math.Round(LJM(j), 7) = Math.Round(currentX, 7) Then
                        pinxExists = True
                    End If
                Next

                For j = 0 To HYDpinJointLocationsnl.Count - 1
                    If Math.Round(HYDpinJointLocationsnl.Item(j), 7) = Math.Round(currentX, 7) Then
                        pinxExists = True
                    End If
                Next


                If pinxExists = False Then HYDpinJointLocationsnl.Add(currentX)


            Next

        End Function

        ''' <summary>
        ''' Replaces HYDcomponents with a new greedy layout for the segment length and rebuilds
        ''' HYDsegs. Pin offsets are set before the length is measured.
        ''' </summary>
        Public Sub AutoGenerateHYDwale(ByRef P3 As Project3D_Deep)
            Me.adjustPinOffsets(P3)
            Dim totalSegmentLength = HYDwaleSegmentLength(P3)
            Me.HYDcomponents = Me.autoCompleteHydWale(totalSegmentLength, P3.HydraulicWalers(WL_Index))
            ' Offsets are set again once HYDcomponents has been replaced, before
            ' generateHydWaleSegList reads LpinOffsetStart.
            adjustPinOffsets(P3)
            Me.HYDsegs = Me.generateHydWaleSegList(P3)
        End Sub

        ''' <summary>
        ''' Applies the per-segment generation to each hydraulic waler in WL3, skipping other
        ''' section types. A Nothing list is ignored.
        ''' </summary>
        Public Sub AutoGenerateHYDwale(ByRef WL3 As List(Of WaleSegment), ByRef P3 As Project3D_Deep)
            If IsNothing(WL3) Then
                Exit Sub
            End If

            For i = 0 To WL3.Count - 1
                If WL3(i).WalerSectionType <> 1 Then
                    'conventional wale: nothing to generate
                Else
                    WL3(i).AutoGenerateHYDwale(P3)
                End If
            Next


        End Sub

        ''' <summary>
        ''' Builds a component list greedily. It uses the longest standard joint that still leaves
        ''' more than Lmin, moves to shorter joints when none fits, and finishes with one hydraulic
        ''' unit placed first in the list. For example, STDL {2,3}, Lmin 1, Lmax 2.5 and length 8
        ''' give 8-3=5, then 5-3=2, then a hydraulic of 2 because 1 &lt; 2 &lt; 2.5. The result is
        ''' [H2, J3, J3]. A length of Lmin or less returns an empty list.
        ''' </summary>
        Public Function autoCompleteHydWale(ByVal segmentlength As Double, ByRef refWale As HydraulicWale) As List(Of HYDwaleComponent)
            Dim hydwale As New List(Of HYDwaleComponent)


            ' The hydraulic unit's allowed range includes its transition piece when it has one,
            ' the same range adjustHydraulics uses.
            Dim Lmin As Double = refWale.HYD_Lmin
            Dim Lmax As Double = refWale.HYD_Lmax
            If refWale.HasTransition Then
                Lmin = Lmin + refWale.Ltrans
                Lmax = Lmax + refWale.Ltrans
            End If

            Dim flagUseNoJoint = False
            Dim alllpins As New List(Of Double)
            ' Sorting in descending order makes the first choice the longest joint. STDL needs at
            ' least one entry, because alllpins(0) is read at once.
            alllpins.AddRange(refWale.STDL)
            alllpins.Sort()
            alllpins.Reverse()

            Dim remainingSegmentLength As Double = segmentlength
            Dim i As Integer = 0
            Dim currentJointLen As Double = alllpins(i)

            Dim flagExaustLpin = False

            hydwale.Clear()


            While remainingSegmentLength > Lmin
                'Complete with one joint lens
                If remainingSegmentLength = currentJointLen And flagUseNoJoint Then
                    Dim cmp As New HYDwaleComponent With {.Type = 0, .Length = currentJointLen}
                    hydwale.Add(cmp)
                    remainingSegmentLength -= currentJointLen
                    Exit While
                End If

                'complete with hyd comp
                If (remainingSegmentLength > Lmin) And (remainingSegmentLength < Lmax) Or flagExaustLpin Then
                    Dim cmp As New HYDwaleComponent With {.Type = 1, .LengthOut = refWale.HYDout_L, .Length = Math.Min(remainingSegmentLength, Lmax), .useTransition = refWale.HasTransition, .LengthTrans = refWale.Ltrans}
                    hydwale.Insert(0, cmp)

                    remainingSegmentLength = 0
                    Exit While
                End If

                'complete with joint
                Dim rmNow = remainingSegmentLength - currentJointLen
                ' A joint is used only if the remainder still exceeds Lmin afterwards, so there is
                ' always room for the closing hydraulic. Otherwise the next shorter joint is
                ' tried, and once the shortest has been tried the joints are marked exhausted.
                If rmNow > Lmin Then
                    Dim cmp As New HYDwaleComponent With {.Type = 0, .Length = currentJointLen}
                    hydwale.Add(cmp)
                    remainingSegmentLength -= currentJointLen
                Else
                    If i < alllpins.Count - 1 Then
                        i = i + 1
                        currentJointLen = alllpins(i)
                    Else
                        flagExaustLpin = True
                    End If

                End If
            End While
            Return hydwale

        End Function


        ''' <summary>
        ''' Counts the components of type 1, which are the hydraulic units.
        ''' </summary>
        Public Function getHydraulicsCount(ByRef segList As List(Of HYDwaleComponent)) As Integer
            Dim countHyd As Double
            For Each cmp In segList
                If cmp.Type = 1 Then countHyd += 1
            Next
            Return countHyd
        End Function

        ''' <summary>
        ''' Subtracts the component lengths from totalLength. When the flag is set, each hydraulic
        ''' counts at its rangeMin instead of its current length. For example, a total of 10, joints
        ''' of 3 and 3, and a hydraulic with rangeMin 1.5 leave 2.5.
        ''' </summary>
        Public Function getRemainingLength(ByVal totalLength As Double, ByRef segList As List(Of HYDwaleComponent), ByVal flagRemainingWithHydFullyCompressed As Boolean) As Double
            Dim addedLength As Double
            For Each cmp In segList
                If cmp.Type = 1 And flagRemainingWithHydFullyCompressed = True Then
                    addedLength += cmp.rangeMin
                Else
                    addedLength += cmp.Length
                End If

            Next
            Return totalLength - addedLength
        End Function


        ''' <summary>
        ''' Sets every hydraulic to an equal share of the leftover length, clamped to the allowed
        ''' range. It returns False if the list has no hydraulics or if any share falls outside the
        ''' range.
        ''' </summary>
        Public Function adjustHydraulics(ByVal totalLength As Double, ByRef segList As List(Of HYDwaleComponent), ByRef refWale As HydraulicWale) As Boolean
            Dim countHyd As Integer
            countHyd = getHydraulicsCount(segList)
            If countHyd = 0 Then
                Return False
            End If

            Dim flagOKadjust As Boolean = True

            Dim hydJoint_Lmin As Double = refWale.HYD_Lmin
            Dim hydJoint_Lmax As Double = refWale.HYD_Lmax
            If refWale.HasTransition Then
                hydJoint_Lmin = hydJoint_Lmin + refWale.Ltrans
                hydJoint_Lmax = hydJoint_Lmax + refWale.Ltrans
            End If
            ' The leftover is totalLength minus the joints and minus each hydraulic's rangeMin,
            ' and that amount is split evenly between the hydraulics.
            Dim remainingLength = getRemainingLength(totalLength, segList, True)
            Dim dividedLnew As Double = remainingLength / countHyd
            For Each cmp In segList
                If cmp.Type = 1 Then

                    ' For example, with Lmin 1 and Lmax 3, a share of 2.5 is used as it is, a
                    ' share of 4 is clamped to 3 and returns False, and a share of 0.5 is raised
                    ' to 1 and returns False.
                    Select Case dividedLnew
                        Case Is >= hydJoint_Lmin
                            cmp.Length = Math.Min(dividedLnew, hydJoint_Lmax)
                            If dividedLnew > hydJoint_Lmax Then
                                cmp.Length = hydJoint_Lmax
                                flagOKadjust = False
                            End If
                        Case Else
                            'Not enough length to fit all hydraulic joints
                            flagOKadjust = False
                            cmp.Length = hydJoint_Lmin
                    End Select

                End If
            Next
            Return flagOKadjust
        End Function

        ''' <summary>
        ''' Lays out this segment's components between its own two end nodes.
        ''' </summary>
        Public Function generateHydWaleSegList(ByRef P3 As Project3D_Deep) As List(Of HYDwaleSEG)
            Return generateHydWaleSegList(P3.NODES(N1), P3.NODES(N2))
        End Function
        ''' <summary>
        ''' Walks HYDcomponents from the start node and gives each one station ranges. It then maps
        ''' each range onto the 3D line between the nodes to get plan end points.
        ''' </summary>
        Public Function generateHydWaleSegList(ByRef nodeStart As NODE, ByRef NodeEnd As NODE) As List(Of HYDwaleSEG)
            Dim newWaleSegs = New List(Of HYDwaleSEG)

            Dim pinOffsetStart As Double = Me.LpinOffsetStart

            Dim vstart As New sVertexType(nodeStart.X, nodeStart.Y, nodeStart.Z)
            Dim vEnd As New sVertexType(NodeEnd.X, NodeEnd.Y, NodeEnd.Z)
            Dim segmentLen As Double = vstart.distanceToVertex(vEnd)
            Dim segLine = New slineType(vstart, vEnd, "0", "ByLayer")

            Dim currentX As Double = 0
            ' Components start after the start pin offset. A negative or zero offset starts them
            ' at the node.
            If pinOffsetStart > 0 Then
                currentX += pinOffsetStart
            End If

            ' Type 99 only moves the station forward, type 0 adds one joint piece, and type 1 adds
            ' an inner piece (2), an outer piece (1) and, if used, a transition (3). Reversed
            ' units put the transition first and the outer piece before the inner one.
            For Each cmp In Me.HYDcomponents
                Select Case cmp.Type
                    Case 99
                        'adjust
                        currentX += cmp.Length

                    Case 0
                        'JOINT
                        Dim wseg As New HYDwaleSEG
                        wseg.Type = 0
                        wseg.L1 = currentX
                        wseg.L2 = currentX + cmp.Length
                        currentX += cmp.Length
                        wseg.JointEnd_Free = cmp.JointEnd_Free
                        wseg.JointStart_Free = cmp.JointStart_Free
                        newWaleSegs.Add(wseg)

                    Case 1
                        If cmp.isReverse Then
                            Dim lhydRemaining As Double = cmp.Length
                            If cmp.useTransition Then
                                'Transition START (reversed = true) {type = 3}
                                Dim wsegTransStart As New HYDwaleSEG
                                wsegTransStart.Type = 3
                                wsegTransStart.L1 = currentX
                                wsegTransStart.L2 = currentX + cmp.LengthTrans
                                currentX += cmp.LengthTrans
                                newWaleSegs.Add(wsegTransStart)

                                lhydRemaining -= cmp.LengthTrans
                            End If

                            'Lout REVERSE {type = 1}
                            Dim wsegLout As New HYDwaleSEG
                            wsegLout.Type = 1
                            wsegLout.L1 = currentX
                            wsegLout.L2 = currentX + cmp.LengthOut
                            currentX += cmp.LengthOut
                            newWaleSegs.Add(wsegLout)

                            'Linn REVERSE {type = 2}
                            Dim wsegLinn As New HYDwaleSEG
                            Dim LinnGlob As Double
                            ' For a reversed unit the inner piece takes what is left after the
                            ' transition and the outer piece, so the unit still spans exactly
                            ' cmp.Length.
                            LinnGlob = lhydRemaining - cmp.LengthOut
                            wsegLinn.Type = 2
                            wsegLinn.L1 = currentX
                            wsegLinn.L2 = currentX + LinnGlob
                            currentX += LinnGlob
                            newWaleSegs.Add(wsegLinn)
                        Else
                            'HYDRAULIC
                            Dim Lhyd_normalised As Double = cmp.Length

                            If cmp.useTransition Then
                                Lhyd_normalised -= cmp.LengthTrans
                            End If

                            'Linn START (reversed = false)
                            Dim LinnGlob As Double
                            ' For example, a unit with Length 2.5, LengthOut 1 and LengthTrans 0.3
                            ' starting at 4 gives an inner piece [4, 5.2], an outer piece [5.2,
                            ' 6.2] and a transition [6.2, 6.5].
                            LinnGlob = Lhyd_normalised - cmp.LengthOut
                            Dim wsegLinn As New HYDwaleSEG
                            wsegLinn.Type = 2
                            wsegLinn.L1 = currentX
                            wsegLinn.L2 = currentX + LinnGlob
                            currentX += LinnGlob
                            newWaleSegs.Add(wsegLinn)

                            'Lout START(reversed = false)
                            Dim wsegLout As New HYDwaleSEG
                            wsegLout.Type = 1
                            wsegLout.L1 = currentX
                            wsegLout.L2 = currentX + cmp.LengthOut
                            currentX += cmp.LengthOut
                            newWaleSegs.Add(wsegLout)

                            If cmp.useTransition Then
                                'TRANS END (starts @ Lout ends as Global Lout)
                                Dim wsegTransEnd As New HYDwaleSEG
                                wsegTransEnd.Type = 3
                                wsegTransEnd.L1 = currentX
                                wsegTransEnd.L2 = currentX + cmp.LengthTrans
                                currentX += cmp.LengthTrans

                                newWaleSegs.Add(wsegTransEnd)
                            End If
                        End If

                End Select
            Next

            'convert x to plan
            Dim listOfHydWaleSegs = New List(Of HYDwaleSEG)
            ' Each station is divided by the 3D node distance to give a fraction along the line.
            ' Only X and Y of the resulting points are kept, and free-joint flags are carried
            ' over, which matters only for joint pieces.
            For Each hseg In newWaleSegs
                Dim verts() As sVertexType = {segLine.getPointAtDistanceFraction(hseg.L1 / segmentLen), segLine.getPointAtDistanceFraction(hseg.L2 / segmentLen)}
                Dim nn1 = New NODE
                nn1.X = verts(0).x
                nn1.Y = verts(0).y

                Dim nn2 = New NODE
                nn2.X = verts(1).x
                nn2.Y = verts(1).y

                Dim hdSegP As New HYDwaleSEG
                hdSegP.Type = hseg.Type
                hdSegP.L1 = hseg.L1
                hdSegP.L2 = hseg.L2
                hdSegP.NN1 = nn1
                hdSegP.NN2 = nn2

                hdSegP.JointEnd_Free = hseg.JointEnd_Free
                hdSegP.JointStart_Free = hseg.JointStart_Free
                listOfHydWaleSegs.Add(hdSegP)
            Next
            Return listOfHydWaleSegs
        End Function

    End Class


End Module
