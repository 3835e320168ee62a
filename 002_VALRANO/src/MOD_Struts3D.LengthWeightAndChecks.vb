' Handles one strut's length-side data and its check results. It rescales stored lengths to other
' units and appends copies of the strut as new struts or splays. It finds where each end sits on
' its wale, the member's plan and vertical angles, and its net length once wale offsets, wale
' width and connectors are applied. From the section type and length it gives a weight. Stage by
' stage it runs the structural checks and then sums up the maximum forces and stress ratios, and
' it picks a display colour. The per-stage arrays in MySupport must be sized to cover every index
' of IsActive before the force and summary loops run over them.
Partial Module MOD_Struts3D

    Partial Public Class Strut3DD

        ''' <summary>
        ''' Multiplies the strut length S and both wale offsets by the length factor U.L, so 2.5
        ''' with a factor of 1000 becomes 2500; rounding to U.rL digits, when asked for, touches
        ''' only these three values.
        ''' </summary>
        Public Sub Modify_Units(ByRef U As UnitConversion, ByRef DoRound As Boolean)
            S *= U.L
            OFFset1 *= U.L
            OFFset2 *= U.L
            If DoRound Then
                S = Math.Round(S, U.rL)
                OFFset1 = Math.Round(OFFset1, U.rL)
                OFFset2 = Math.Round(OFFset2, U.rL)
            End If
            ' Hydraulic components scale their length, extended length and both range limits by
            ' the same factor but are never rounded, so they can keep more digits than the strut
            ' values.
            If HYDcomponents.Count > 0 Then
                For i = 0 To HYDcomponents.Count - 1
                    HYDcomponents(i).Length *= U.L
                    HYDcomponents(i).LengthOut *= U.L
                    HYDcomponents(i).rangeMax *= U.L
                    HYDcomponents(i).rangeMin *= U.L
                Next
            End If
        End Sub

        ''' <summary>
        ''' Appends a fresh strut and copies this one's data into it. It then re-creates IsActive
        ''' with indices 0..nST, which replaces any copied activity, and turns on only stages
        ''' iST..nST. Earlier stages stay False.
        ''' </summary>
        Public Sub Add_NewStrut3D(ByRef S As List(Of Strut3DD), ByRef iST As Integer, ByVal nST As Integer, ByRef P3 As Project3D_Deep)
            Dim nStr As Integer = -1
            S.Add(New Strut3DD(True, P3))
            nStr = S.Count - 1
            CopyTo(S(nStr), False)
            ReDim S(nStr).IsActive(nST)
            For i = iST To nST
                S(nStr).IsActive(i) = True
            Next
            ' The name uses the 1-based list position: with four struts already listed, the new
            ' one sits at index 4 and is named "Strut 5".
            S(nStr).Name = "Strut " & CStr(nStr + 1)
        End Sub
        ''' <summary>
        ''' Works like Add_NewStrut3D, but also marks the copy as a splay and records the tag of the
        ''' item its far end connects to.
        ''' </summary>
        Public Sub Add_NewStrutSplay3D(ByRef S As List(Of Strut3DD), ByRef iST As Integer, ByVal nST As Integer, ByRef TagToConnect1 As String, ByRef P3 As Project3D_Deep)
            Dim nStr As Integer = -1
            S.Add(New Strut3DD(True, P3))
            nStr = S.Count - 1
            CopyTo(S(nStr), False)
            ReDim S(nStr).IsActive(nST)
            For i = iST To nST
                S(nStr).IsActive(i) = True
            Next
            S(nStr).Name = "Splay " & CStr(nStr + 1)

            S(nStr).GENERALTYPE = GT_.SPLAY

            S(nStr).EndConnectionItemTag = TagToConnect1

        End Sub

        ''' <summary>
        ''' Gives the distance along wale W from the wale's start node to this strut's end.
        ''' OptStartPT selects end 1 (N1, OFFset1) or end 2 (N2, OFFset2). When the selected end is
        ''' not flagged as lying on a wale, DIST is never assigned and 0 is returned.
        ''' </summary>
        Public Function DistanceFromStartWaleNode(ByRef W As WaleSegment, OptStartPT As Boolean, ByRef NN() As NODE, ByRef NV() As NODE_VAR, ByRef WP As List(Of WallPerimeter)) As Double
            Dim L1 As Double = W.ReturnLength(NN, NV, WP)
            Dim IStartWALE As Integer
            Dim DIST As Double
            If OptStartPT Then
                If UseWaleN1 Then

                    IStartWALE = W.GetStartNodeIndex(WP(W.WP_Index).SEGS(W.WS_Index))
                    ' The offset is measured from the wale node the strut end shares, so it is
                    ' taken directly when that node is the wale's start and mirrored otherwise.
                    ' With a wale 10 long and OFFset1 = 3 at the far node, the result is 10 - 3 =
                    ' 7.
                    If N1 = IStartWALE Then
                        DIST = OFFset1
                    Else
                        DIST = L1 - OFFset1
                    End If
                End If
            Else
                If UseWaleN2 Then

                    IStartWALE = W.GetStartNodeIndex(WP(W.WP_Index).SEGS(W.WS_Index))
                    If N2 = IStartWALE Then
                        DIST = OFFset2
                    Else
                        DIST = L1 - OFFset2
                    End If
                End If
            End If
            Return DIST
        End Function

        '----RETURNS THE PLAN ANGLE OF THE MEMBER
        Public Function MyAngle(ByRef NN() As NODE, ByRef WLS As List(Of WaleSegment), ByRef OptRefStart As Boolean, ByRef WP As List(Of WallPerimeter), ByRef P3 As Project3D_Deep) As Double
            ' The local NODE variables N1 and NEND hide the class's N1 index inside this method,
            ' so from here on N1 means the resolved start point and not an index.
            Try
                Dim NEND As NODE
                Dim N1 As NODE
                Dim dx As Double
                Dim dy As Double
                Dim ai As Double

                SetStartAndEndNodes(N1, NEND, NN, dx, dy, WP, WLS, False, P3, False, False)

                ' The same two points are passed to FindAnglefromX in opposite orders, so the
                ' option decides which end the direction is measured from.
                If OptRefStart Then
                    'Nstart as a Reference
                    ai = FindAnglefromX(NEND.X, NEND.Y, N1.X, N1.Y)
                Else
                    'Nend as a Reference
                    ai = FindAnglefromX(N1.X, N1.Y, NEND.X, NEND.Y)
                End If
                ' Any exception here is swallowed, and the function then returns the Double
                ' default of 0.
                Return ai
            Catch ex As Exception

            End Try

        End Function

        Public Function MyAngleZ(ByRef NN() As NODE, ByRef WLS As List(Of WaleSegment), ByRef OptRefStart As Boolean, ByRef WP As List(Of WallPerimeter), ByRef P3 As Project3D_Deep) As Double
            ' Returns the member's inclination in radians as Asin(height difference / length).
            ' With N1.Z = 2, NEND.Z = 0 and length 4, the start-referenced result is Asin(0.5) ≈
            ' 0.5236, and the end-referenced result is its negative.
            Try
                Dim NEND As NODE
                Dim N1 As NODE
                Dim dx As Double
                Dim dy As Double
                Dim ai As Double

                SetStartAndEndNodes(N1, NEND, NN, dx, dy, WP, WLS, False, P3, False, False)

                Dim L1 As Double = Node_Distance(N1, NEND)
                ' A zero-length member would divide by zero in Asin's argument, so it returns 0
                ' instead.
                If L1 <= 0 Then Return 0
                If OptRefStart Then
                    'Nstart as a Reference
                    ai = Math.Asin((N1.Z - NEND.Z) / L1)

                Else
                    'Nend as a Reference
                    ai = Math.Asin((NEND.Z - N1.Z) / L1)
                End If

                Return ai

            Catch ex As Exception

            End Try

        End Function


        '----RETURNS THE PLAN ANGLE OF THE MEMBER
        Public Function MyAngle(ByRef NN() As NODE, ByRef WLS As List(Of WaleSegment), ByRef OptRefStart As Boolean, ByRef NNapply As NODE, ByRef WP As List(Of WallPerimeter), ByRef P3 As Project3D_Deep) As Double
            Try
                Dim NEND As NODE
                Dim N1 As NODE
                Dim dx As Double
                Dim dy As Double
                Dim ai As Double

                SetStartAndEndNodes(N1, NEND, NN, dx, dy, WP, WLS, False, P3, False, False)

                If OptRefStart Then
                    'Nstart as a Reference
                    ai = FindAnglefromX(NEND.X, NEND.Y, N1.X, N1.Y)
                    NNapply.X = N1.X
                    NNapply.Y = N1.Y
                Else

                    'Nend as a Reference
                    ai = FindAnglefromX(N1.X, N1.Y, NEND.X, NEND.Y)
                    NNapply.X = NEND.X
                    NNapply.Y = NEND.Y
                End If

                Return ai
            Catch ex As Exception

            End Try

        End Function
        ''' <summary>
        ''' Sizes the support's stage arrays for stages 0..nST. The order matters:
        ''' Pass_Fx_AndMaxMinVals and SetMaxMinStressChecks index these arrays up to IsActive's
        ''' upper bound.
        ''' </summary>
        Public Sub Reset_Support_Results(ByVal nST As Integer)
            Redim_Support_Nstages(MySupport, nST, 0)
            ' The result arrays too (Fx, the checks), as an anchor's ResetResults sizes them.
            REDIM_Support_Results(nST, MySupport, False, Nothing, Nothing)
            ' ReDim without Preserve zeroes every start and end axial force for the new stage
            ' count.
            ReDim MySupport.FxEND(nST)
            ReDim MySupport.FxST(nST)
        End Sub
        ''' <summary>
        ''' For each stage, the governing force is the larger magnitude of the two end forces; FxST
        ''' = -120 and FxEND = 95 give Fx = 120. Inactive stages are included.
        ''' </summary>
        Public Sub Pass_Fx_AndMaxMinVals(Optional PassToEndReactions As Boolean = False)
            For i = 0 To IsActive.GetUpperBound(0)
                MySupport.Fx(i) = Math.Max(Math.Abs((MySupport.FxST(i))), Math.Abs(MySupport.FxEND(i)))
            Next
            ' When asked, both end reactions are overwritten with that envelope value, so either
            ' end then reports the governing force.
            If PassToEndReactions Then
                For i = 0 To IsActive.GetUpperBound(0)
                    MySupport.FxST(i) = MySupport.Fx(i)
                    MySupport.FxEND(i) = MySupport.Fx(i)
                Next
            End If
        End Sub
        ''' <summary>
        ''' The return value starts at 0, so the result is never negative. If Fx is missing or an
        ''' index fails, On Error jumps to L0 and the maximum found so far (possibly 0) is returned.
        ''' </summary>
        Public Function Return_MaxFX() As Double
            On Error GoTo L0
            For i = 0 To MySupport.Fx.GetUpperBound(0)
                Return_MaxFX = Math.Max(Return_MaxFX, MySupport.Fx(i))
            Next
L0:
        End Function
        ''' <summary>
        ''' Gives the largest governing force over all listed struts, or 0 for Nothing or an empty
        ''' list.
        ''' </summary>
        Public Shared Function Return_MaxFX(ByRef S3 As List(Of Strut3DD)) As Double
            Dim FXMAX As Double
            Dim FX As Double
            If S3 IsNot Nothing Then
                For i = 0 To S3.Count - 1
                    FX = S3(i).Return_MaxFX()
                    ' A NaN is skipped, because Math.Max returns NaN whenever one argument is NaN
                    ' and that would wipe out the maximum.
                    If Not Double.IsNaN(FX) Then
                        FXMAX = Math.Max(FXMAX, FX)
                    End If
                Next
            End If
            Return FXMAX
        End Function
        ''' <summary>
        ''' Gives the 3D distance between the strut's two end points after each end on a wale is
        ''' moved along that wale by its offset. Ends not on a wale keep the positions of nodes N1
        ''' and N2. If anything throws, the function returns 0.
        ''' </summary>
        Public Function Return_NetLength(ByRef NN() As NODE, ByRef MyI As ProjectInformation, ByRef BETA As Double, ByRef C_Off As Double, ByRef AutoC_off As Boolean, ByRef WLS As List(Of WaleSegment), ByRef P3 As Project3D_Deep) As Double
            Dim SB As Integer

            Dim aa As NODE
            Dim BB As NODE
            Dim UA As Integer
            Dim IN1 As Integer
            Dim IN2 As Integer
            Dim AL1 As Double
            Dim AL2 As Double
            Dim US As SteelBeam
            Dim UB As Integer
            Dim UC As Integer
            Try
                SB = SP_Index
                aa = NN(N1)
                BB = NN(N2)
                AL1 = 0
                AL2 = 0
                Dim OFF1WLS As Double = 0.0
                Dim OFF2WLS As Double = 0.0
                If UseWaleN1 Then
                    OFF1WLS = OFFset1
                End If
                If UseWaleN2 Then
                    OFF2WLS = OFFset2
                End If

                Dim StartNPT1 As NODE
                Dim EndNPT1 As NODE
                If UseWaleN1 Then
                    ' For a wale tied to a bracing line, the wale's end points come from
                    ' GetStartEndNodes rather than its node indices. Their order is swapped so
                    ' that EndNPT1 is the end matching the strut's node.
                    If WLS(WL1_Index).ConnectToBracingLine Then
                        Dim StartEndNodes = WLS(WL1_Index).GetStartEndNodes(NN, P3.NODES_VAR, P3.WallPerimeters)
                        If StartEndNodes.Count = 2 Then
                            If N1 = WLS(WL1_Index).N1 Then
                                EndNPT1 = StartEndNodes(0)
                                StartNPT1 = StartEndNodes(1)
                            Else
                                EndNPT1 = StartEndNodes(1)
                                StartNPT1 = StartEndNodes(0)
                            End If
                        End If

                    Else

                        ' EndNPT1 becomes wale node N1 only when the strut's N1 equals it; in
                        ' every other case wale node N2 is the point the offset is measured from.
                        If N1 = WLS(WL1_Index).N1 Then
                            IN1 = WLS(WL1_Index).N1
                        Else
                            IN1 = WLS(WL1_Index).N2
                        End If

                        If IN1 = WLS(WL1_Index).N1 Then
                            EndNPT1 = NN(WLS(WL1_Index).N1)
                            StartNPT1 = NN(WLS(WL1_Index).N2)
                        Else
                            EndNPT1 = NN(WLS(WL1_Index).N2)
                            StartNPT1 = NN(WLS(WL1_Index).N1)
                        End If
                    End If

                    Dim l1 As Double = Math.Sqrt((StartNPT1.X - EndNPT1.X) ^ 2.0 + (StartNPT1.Y - EndNPT1.Y) ^ 2.0 + (StartNPT1.Z - EndNPT1.Z) ^ 2.0)
                    Dim LL As Double

                    ' The plan direction is divided by the 3D wale length, so it is a unit vector
                    ' only for a level wale. With EndNPT1 at (0,0), StartNPT1 at (10,0) and an
                    ' offset of 3, the end point moves to (3,0).
                    Dim CX As Double = (StartNPT1.X - EndNPT1.X) / l1
                    Dim CY As Double = (StartNPT1.Y - EndNPT1.Y) / l1

                    aa.X = EndNPT1.X + OFF1WLS * CX
                    aa.Y = EndNPT1.Y + OFF1WLS * CY

                    ' The end takes the wale's stored level, not the level of the strut node.
                    aa.Z = WLS(WL1_Index).Z


                End If


                ' End 2 repeats the same steps with N2, OFFset2 and the second wale. It reuses
                ' StartNPT1 and EndNPT1, which is harmless because aa has already been fixed.
                If UseWaleN2 Then
                    If WLS(WL2_Index).ConnectToBracingLine Then
                        Dim StartEndNodes = WLS(WL2_Index).GetStartEndNodes(NN, P3.NODES_VAR, P3.WallPerimeters)
                        If StartEndNodes.Count = 2 Then
                            If N2 = WLS(WL2_Index).N1 Then
                                EndNPT1 = StartEndNodes(0)
                                StartNPT1 = StartEndNodes(1)
                            Else
                                EndNPT1 = StartEndNodes(1)
                                StartNPT1 = StartEndNodes(0)
                            End If
                        End If

                    Else
                        If N2 = WLS(WL2_Index).N1 Then
                            IN2 = WLS(WL2_Index).N1
                        Else
                            IN2 = WLS(WL2_Index).N2
                        End If

                        If IN2 = WLS(WL2_Index).N1 Then
                            EndNPT1 = NN(WLS(WL2_Index).N1)
                            StartNPT1 = NN(WLS(WL2_Index).N2)
                        Else
                            EndNPT1 = NN(WLS(WL2_Index).N2)
                            StartNPT1 = NN(WLS(WL2_Index).N1)
                        End If
                    End If

                    Dim l2 As Double = Math.Sqrt((StartNPT1.X - EndNPT1.X) ^ 2.0 + (StartNPT1.Y - EndNPT1.Y) ^ 2.0 + (StartNPT1.Z - EndNPT1.Z) ^ 2.0)
                    Dim LL As Double
                    Dim CX As Double = (StartNPT1.X - EndNPT1.X) / l2
                    Dim CY As Double = (StartNPT1.Y - EndNPT1.Y) / l2
                    BB.X = EndNPT1.X + OFF2WLS * CX
                    BB.Y = EndNPT1.Y + OFF2WLS * CY
                    BB.Z = WLS(WL2_Index).Z
                End If


                If UseWaleN1 Then
                    AL1 = FindAngle_From3Points(aa.X, aa.Y, BB.X, BB.Y, NN(IN1).X, NN(IN1).Y) * 180.0 / Math.PI
                    AL1 -= 90
                End If
                If UseWaleN2 Then
                    AL2 = FindAngle_From3Points(BB.X, BB.Y, aa.X, aa.Y, NN(IN2).X, NN(IN2).Y) * 180.0 / Math.PI
                    AL2 -= 90
                End If
                ' Straight-line distance between the two adjusted end points.
                Return Math.Sqrt((BB.X - aa.X) ^ 2.0 + (BB.Y - aa.Y) ^ 2.0 + (BB.Z - aa.Z) ^ 2.0)

            Catch ex As Exception

            End Try

        End Function


        'NEW TO ADD USE OF CONECTORS ON PLAN FOR WALE_STRUT PLAN 
        Public Function Return_NetLengthMinusWalersAndConnectors(ByRef NN() As NODE, ByRef MyI As ProjectInformation, ByRef BETA As Double, ByRef C_Off As Double, ByRef AutoC_off As Boolean, ByRef WLS As List(Of WaleSegment), ByRef Lconnector As Double, ByRef P3 As Project3D_Deep) As Double
            Dim SB As Integer

            Dim aa As NODE
            Dim BB As NODE
            Dim UA As Integer
            Dim IN1 As Integer
            Dim IN2 As Integer
            Dim AL1 As Double
            Dim AL2 As Double
            Dim US As SteelBeam
            Dim UB As Integer
            Dim UC As Integer
            Dim PlanSegmentAngle As Double
            Dim MyWale1_PlanAngle As Double = 0.0
            Dim MyWale2_PlanAngle As Double = 0.0
            Dim RD As Integer = 1
            Dim RW As Integer = 1
            Try
                SB = SP_Index
                aa = NN(N1)
                BB = NN(N2)
                AL1 = 0
                AL2 = 0
                Dim OFF1WLS As Double = 0.0
                Dim OFF2WLS As Double = 0.0
                If UseWaleN1 Then
                    OFF1WLS = OFFset1
                End If
                If UseWaleN2 Then
                    OFF2WLS = OFFset2
                End If

                Dim StartNPT1 As NODE
                Dim EndNPT1 As NODE
                If UseWaleN1 Then

                    ' RD (and RW for end 2) is -1 when the strut end sits on wale node N1 and +1
                    ' otherwise. The measured direction reverses between those cases, so the sign
                    ' flip always turns the N1→N2 direction by a negative quarter turn, and the
                    ' push lands on the same side of the wale.
                    If N1 = WLS(WL1_Index).N1 Then
                        IN1 = WLS(WL1_Index).N1
                        RD = -1
                    Else
                        IN1 = WLS(WL1_Index).N2
                    End If

                    If IN1 = WLS(WL1_Index).N1 Then
                        EndNPT1 = NN(WLS(WL1_Index).N1)
                        StartNPT1 = NN(WLS(WL1_Index).N2)
                    Else
                        EndNPT1 = NN(WLS(WL1_Index).N2)
                        StartNPT1 = NN(WLS(WL1_Index).N1)
                    End If

                    Dim l1 As Double = Math.Sqrt((StartNPT1.X - EndNPT1.X) ^ 2.0 + (StartNPT1.Y - EndNPT1.Y) ^ 2.0 + (StartNPT1.Z - EndNPT1.Z) ^ 2.0)

                    ' This angle is later fed to Cos and Sin after adding a quarter turn in
                    ' radians, so it is treated as radians.
                    MyWale1_PlanAngle = FindAnglefromX(EndNPT1, StartNPT1)
                    Dim CX As Double = (StartNPT1.X - EndNPT1.X) / l1
                    Dim CY As Double = (StartNPT1.Y - EndNPT1.Y) / l1

                    aa.X = EndNPT1.X + OFF1WLS * CX
                    aa.Y = EndNPT1.Y + OFF1WLS * CY

                    aa.Z = WLS(WL1_Index).Z


                End If


                If UseWaleN2 Then
                    If N2 = WLS(WL2_Index).N1 Then
                        IN2 = WLS(WL2_Index).N1
                        RW = -1
                    Else
                        IN2 = WLS(WL2_Index).N2
                    End If

                    If IN2 = WLS(WL2_Index).N1 Then
                        EndNPT1 = NN(WLS(WL2_Index).N1)
                        StartNPT1 = NN(WLS(WL2_Index).N2)
                    Else
                        EndNPT1 = NN(WLS(WL2_Index).N2)
                        StartNPT1 = NN(WLS(WL2_Index).N1)
                    End If

                    Dim l2 As Double = Math.Sqrt((StartNPT1.X - EndNPT1.X) ^ 2.0 + (StartNPT1.Y - EndNPT1.Y) ^ 2.0 + (StartNPT1.Z - EndNPT1.Z) ^ 2.0)
                    MyWale2_PlanAngle = FindAnglefromX(EndNPT1, StartNPT1)
                    Dim CX As Double = (StartNPT1.X - EndNPT1.X) / l2
                    Dim CY As Double = (StartNPT1.Y - EndNPT1.Y) / l2
                    BB.X = EndNPT1.X + OFF2WLS * CX
                    BB.Y = EndNPT1.Y + OFF2WLS * CY
                    BB.Z = WLS(WL2_Index).Z
                End If


                If UseWaleN1 Then
                    AL1 = FindAngle_From3Points(aa.X, aa.Y, BB.X, BB.Y, NN(IN1).X, NN(IN1).Y) * 180.0 / Math.PI
                    ' The wale's plan width is scaled by ConvDX before being added to the
                    ' connector length for the sideways push.
                    Dim dx1 As Double = WLS(WL1_Index).WaleSegment_PlanWidth(P3.WaleSections, P3.DesignSections, P3.WallPerimeters, P3.HydraulicWalers, P3.TimberWalerSections, P3) * P3.GeneralInfo.ConvDX
                    MyWale1_PlanAngle += RD * Math.PI / 2
                    ' For a wale running along +X with RD = 1, the angle becomes π/2, so the end
                    ' point moves by dx1 + Lconnector in +Y.
                    aa.X += (dx1 + Lconnector) * Math.Cos(MyWale1_PlanAngle)
                    aa.Y += (dx1 + Lconnector) * Math.Sin(MyWale1_PlanAngle)
                    AL1 -= 90
                End If

                If UseWaleN2 Then
                    AL2 = FindAngle_From3Points(BB.X, BB.Y, aa.X, aa.Y, NN(IN2).X, NN(IN2).Y) * 180.0 / Math.PI
                    Dim dx2 As Double = WLS(WL2_Index).WaleSegment_PlanWidth(P3.WaleSections, P3.DesignSections, P3.WallPerimeters, P3.HydraulicWalers, P3.TimberWalerSections, P3) * P3.GeneralInfo.ConvDX
                    MyWale2_PlanAngle += RW * Math.PI / 2
                    BB.X += (dx2 + Lconnector) * Math.Cos(MyWale2_PlanAngle)
                    BB.Y += (dx2 + Lconnector) * Math.Sin(MyWale2_PlanAngle)
                    AL2 -= 90
                End If
                Dim NetL As Double = Math.Sqrt((BB.X - aa.X) ^ 2.0 + (BB.Y - aa.Y) ^ 2.0 + (BB.Z - aa.Z) ^ 2.0)
                ' The connector at each end is taken off the length. Points 10 apart with
                ' Lconnector = 0.5 give 9.
                NetL -= Lconnector * 2.0
                Return NetL

            Catch ex As Exception

            End Try

        End Function
        ''' <summary>
        ''' Uses the stored free length when a support exists. Otherwise it uses the distance
        ''' between the start and end nodes returned for stage 0. The weight formula is then chosen
        ''' by section type, and a type not listed gives 0.
        ''' </summary>
        Public Function Return_Weight(ByRef P3 As Project3D_Deep) As Double
            Dim MyL As Double
            If MySupport Is Nothing Then
                Dim StartEndNodes As List(Of NODE) = GetStartEndNodes(0, P3.NODES, P3.GeneralInfo, P3.WaleSegments, False, P3, False, False)
                MyL = Node_Distance(StartEndNodes(0), StartEndNodes(1))
            Else
                MyL = MySupport.Lfree
            End If

            Select Case StrutSectionType
                Case STStrutSectionType.Strut
                    Return Return_Weight(P3.GeneralInfo, P3.Struts(SP_Index), MyL)
                Case STStrutSectionType.Hyrdualic
                    Return Return_Weight(P3.GeneralInfo, P3.HydraulicStruts(SP_Index).MainStrutSection, MyL)
                Case STStrutSectionType.Wood
                    Return MyL * P3.TimberStrutSections(SP_Index).GetWeight(P3.Timber, P3.GeneralInfo)
                Case STStrutSectionType.Slab
                    Return MyL * P3.Slabs(SP_Index).W
            End Select

        End Function

        ''' <summary>
        ''' Weight is length × section area × ConvDX² × unit weight, doubled for double members. For
        ''' example, L = 10 and A = 0.01 with ConvDX = 1 and 7.85 give 0.785.
        ''' </summary>
        Public Function Return_Weight(ByRef MyI As ProjectInformation, ByRef STR1 As Strut, ByRef Ltot As Double) As Double
            Dim gamma1 As Double = 7.85 '7.85 TN/M3
            If MyI.UnitSystem = eUNIT_SYSTEM.US Then
                gamma1 = 0.245
            End If
            Dim W1 As Double = (Ltot * STR1.BM.A * (MyI.ConvDX ^ 2.0) * gamma1)
            If STR1.IsDoubleMember Then
                W1 *= 2.0
            End If
            Return W1
        End Function

        ''' <summary>
        ''' Weight per length × free length, which needs MySupport to exist. Only the steel and
        ''' hydraulic weights pass through ConvWLtoF; the timber and slab values are used as
        ''' returned. Only steel struts are doubled for double members.
        ''' </summary>
        Public Function Return_Weight_ForceUnits(ByRef p3 As Project3D_Deep) As Double
            Dim L As Double = MySupport.Lfree
            Dim W As Double
            Select Case StrutSectionType
                Case STStrutSectionType.Strut
                    W = p3.Struts(SP_Index).BM.W
                    If p3.Struts(SP_Index).IsDoubleMember Then W *= 2.0
                    W *= p3.GeneralInfo.ConvWLtoF
                Case STStrutSectionType.Hyrdualic
                    W = p3.HydraulicStruts(SP_Index).MainStrutSection.BM.W
                    W *= p3.GeneralInfo.ConvWLtoF
                Case STStrutSectionType.Wood
                    W = p3.TimberStrutSections(SP_Index).GetWeight(p3.Timber, p3.GeneralInfo)
                Case STStrutSectionType.Slab
                    W = p3.Slabs(SP_Index).W
            End Select
            Return L * W
        End Function

        ''' <summary>
        ''' Creates a report for every stage, then sets the unbraced lengths. Each active stage is
        ''' then checked and the maxima are summarised afterwards, so the summary sees every stage's
        ''' results.
        ''' </summary>
        Public Sub PerformStructuralChecks(ByRef DS As DesignSection, ByRef MyIndex As Integer, ByRef P3 As Project3D_Deep)
            Dim DesignApproachFSTRStructures As Double = 1.0
            Dim CodeCheckActive As Boolean
            Dim iST As Integer
            Dim STC As General_SoilCode
            Reset_SoilCode(STC)
            ReDim MySupport.MyXML(IsActive.GetUpperBound(0))

            SetSupportUnbracedLengthsForLengthPoints()

            For i = 0 To IsActive.GetUpperBound(0)
                If IsActive(i) Then
                    CodeCheckActive = False
                    ' The stage used to read soil-code data is capped, so a stage beyond the
                    ' design section's count uses the last available value; stage 7 with a cap of
                    ' 5 reads stage 5.
                    iST = Math.Min(i, DS.GetNumberOfStages)
                    If DS.Staging(0).S(0).UseMultipleCodes Or DS.Staging(0).S(iST).SoilCode_Use Then
                        Dim CodeIndex = DS.Return_CurrentUserSoilCode()
                        DS.Return_TempUserCode(iST, CodeIndex, STC)
                        CodeCheckActive = STC.S(0).UseWallFS
                        DesignApproachFSTRStructures = STC.S(0).F_Wall
                        ' A zero or negative factor from the code settings is treated as 1.0, so
                        ' the check results are never scaled by zero or flipped in sign.
                        If DesignApproachFSTRStructures <= 0 Then DesignApproachFSTRStructures = 1.0
                    End If

                    MySupport.MyXML(i) = New MyXML_Result
                    PerformStructuralChecks(i, DS, MyIndex, CodeCheckActive, DesignApproachFSTRStructures, P3)

                End If
            Next

            SetMaxMinStressChecks()


        End Sub


        ''' <summary>
        ''' Checks one stage. Connected splays are checked as one combined beam, with loads gathered
        ''' from all of them; otherwise the free length is set from the plan distance between the
        ''' end points before the standard checks run.
        ''' </summary>
        Public Sub PerformStructuralChecks(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef MyIndex As Integer, ByVal UseDA_FS_STR As Boolean, ByVal MyDesignApproachFSTR As Double, ByRef P3 As Project3D_Deep)
            Dim Str1 As New Support_New
            MySupport.Index = SP_Index


            With MySupport.MyXML(MyN)
                Dim mytxt = "Calculations for 3D strut " & Name & ", for stage " & CStr(MyN)
                .Add_SimpleText(mytxt)
            End With

            MySupport.StrutSectionType = StrutSectionType
            If SplaysAreConnected(MyN, P3.Struts3D) Then
                Dim beam_Checks_SplayCombination As List(Of Beam_Check)
                Dim MyLoads As List(Of BeamLoad)
                beam_Checks_SplayCombination = New List(Of Beam_Check)
                MyLoads = New List(Of BeamLoad)
                SetupSplayedStrutBeamChecksCompleteLoad(MyN, P3.Struts3D, P3.NODES, DS.ProjectInfo, P3.WallPerimeters, P3.WaleSegments, beam_Checks_SplayCombination, MyLoads, P3)
                Str1.PerformStrutSTRchecks(MySupport, MyN, MyIndex, DS, UseDA_FS_STR, MyDesignApproachFSTR, beam_Checks_SplayCombination, MyLoads, P3)

            Else

                Dim NSTART As NODE
                Dim NEND As NODE
                Dim dx As Double
                Dim dy As Double


                SetStartAndEndNodes(NSTART, NEND, P3.NODES, dx, dy, P3.WallPerimeters, P3.WaleSegments, False, P3, False, False)

                MySupport.Lfree = Node_DistancePlan(NSTART, NEND)
                Str1.PerformStrutSTRchecks(MySupport, MyN, MyIndex, DS, UseDA_FS_STR, MyDesignApproachFSTR, P3)

            End If
        End Sub

        ''' <summary>
        ''' Takes the maxima over every stage, active or not. The stage recorded is the first to
        ''' reach the strict maximum; because the maxima start at 0, all-zero or negative ratios
        ''' give stage 0 and a maximum of 0.
        ''' </summary>
        Public Sub SetMaxMinStressChecks()
            Dim iSTmaxCHK As Integer = 0
            Dim MaxS As Double
            Dim MaxSTT As Double
            Dim MaxSTTs As Double
            For i = 0 To IsActive.GetUpperBound(0)
                If MySupport.StressCheck(i) > MaxS Then iSTmaxCHK = i
                MaxS = Math.Max(MySupport.StressCheck(i), MaxS)
                MaxSTT = Math.Max(MySupport.StressCheckSTR(i), MaxSTT)
                MaxSTTs = Math.Max(MySupport.StressCheckSTR(i), MaxSTTs)
            Next
            MySupport.iSTmaxCHK = iSTmaxCHK
            MySupport.StressCheckMax = MaxS
            MySupport.StressCheckMaxSTR = MaxSTT
            ' Both of these maxima are read from StressCheckSTR.
            MySupport.StressCheckMaxGEO = MaxSTTs

        End Sub

        ''' <summary>
        ''' Starts from a colour set by section type, or white for black-and-white drawing. Results
        ''' are shown only when display flag 25 is on and the frame has been calculated. Global
        ''' envelopes take precedence over plain envelopes when both are set.
        ''' </summary>
        Public Function Return_StressCheckColor(ByRef MyN As Integer, ByRef MyDrawMyResults() As Boolean, ByRef OptDrawBlackWhite As Boolean, ByRef Frame3DIsCalculated As Boolean, ByRef HydraulicStruts As List(Of HydraulicStrut)) As Color
            Dim RO As Integer = 0
            Dim ShowMyResult As Boolean
            Select Case StrutSectionType
                Case STStrutSectionType.Hyrdualic
                    Return_StressCheckColor = HydraulicStruts(SP_Index).MainStrutSection.MyColor
                Case STStrutSectionType.Strut
                    Return_StressCheckColor = Color.Crimson
                Case STStrutSectionType.Wood
                    Return_StressCheckColor = Color.BurlyWood
            End Select

            If OptDrawBlackWhite Then Return_StressCheckColor = Color.White

            Try
                ShowMyResult = False
                If MyDrawMyResults(25) = False Then
                ElseIf Frame3DIsCalculated Then
                    ShowMyResult = True

                    If Show_Envelopes Then RO = 1
                    If Show_GlobalEnvelopes Then RO = 2

                End If
                ' The overload begins again from Crimson or White, so the section-type colour
                ' above survives only if an exception skips this assignment.
                Return_StressCheckColor = Return_StressCheckColor(MyN, ShowMyResult, RO, OptDrawBlackWhite, Frame3DIsCalculated)
            Catch ex As Exception
            End Try

        End Function

        Public Function Return_StressCheckColor(ByRef MyN As Integer, ByRef ShowStressCheckB As Boolean, ByRef ResultOptionB As Integer, ByRef OptDrawBlackWhite As Boolean, ByRef Frame3DIsCalculated As Boolean) As Color
            Dim NSTR As Integer

            Return_StressCheckColor = Color.Crimson
            If OptDrawBlackWhite Then Return_StressCheckColor = Color.White

            If Frame3DIsCalculated And ShowStressCheckB Then

                ' The stage is capped at IsActive's upper bound, so asking for stage 9 of a strut
                ' with stages 0..6 colours it by stage 6.
                NSTR = Math.Min(MyN, IsActive.GetUpperBound(0))
                Return_StressCheckColor = DrawDeepEX2D.SupportStressColor(MySupport, NSTR, 0, ResultOptionB)
            End If
        End Function
    End Class
End Module
