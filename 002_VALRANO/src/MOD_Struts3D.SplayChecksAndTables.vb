' Derives structural checks and report tables for 3D struts, mostly for a main strut that has
' splayed struts ending on it. The beam-check routine and VerticalReactionAtEnds start the same
' way. They locate this strut's end nodes, then collect each splay that is active at the stage,
' whose EndConnectionItemTag equals this strut's Tag, and whose offset falls strictly inside the
' plan length. From those points the beam-check routine builds axial forces, vertical and lateral
' moments and one Beam_Check per segment, while the reaction routine splits splay weights between
' the two ends by the lever rule. The table routines fill string grids from MySupport results,
' either per stage or per strut, and Explode_All splits steel struts that are not unique until
' none remain.
Option Explicit On
Imports VALRANO.MOD_MATH

Partial Module MOD_Struts3D

    Partial Public Class Strut3DD

        ''' <summary>
        ''' Returns the structural safety factor for stage MyN. A service code gives 1. Otherwise
        ''' the result is 1 unless the stage's wall factor or the user soil code's wall factor is
        ''' enabled; when both are enabled the soil code's value wins because it is assigned last.
        ''' </summary>
        Public Function Return_STR_SafetyFactor(ByRef MyN As Integer, ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef MyC As MOD_SteelCodes.Steel_Code) As Double


            Dim FS_STR As Double = 1
            '''''''''''''''''''''''''''''
            If MyC.IsService Then Return FS_STR '     ''''
            '''''''''''''''''''''''''''''
            Dim Fs_STR2 As Double = 1
            '
            'check and compare with soil design code


            Dim tempC As MOD_SoilCodes.General_SoilCode
            ' tempC is reset before DS.Return_TempUserCode fills it, so it starts from a known
            ' state whatever the previous call left.
            MOD_SoilCodes.Reset_SoilCode(tempC)


            ' Clamps the stage to the section's stage count, so a larger MyN reads the last stage
            ' entry; e.g. MyN = 7 with a count of 5 reads S(5).
            Dim MyStage_S As Integer = Math.Min(MyN, DS.GetNumberOfStages)

            ' Only Staging(0) is read; when enabled, the stage's own wall factor replaces the
            ' default of 1.
            If DS.Staging(0).S(MyStage_S).UseWallFS = True Then
                FS_STR = DS.Staging(0).S(MyStage_S).FS_STR_Wall
            End If

            '
            '
            If DS.Staging(0).S(0).UseMultipleCodes Or DS.Staging(0).S(MyStage_S).SoilCode_Use Then
                '
                '
                Dim U_STR As Boolean = False
                ' The multiple-codes flag is read from stage 0 and the soil-code flag from the
                ' clamped stage; either one routes the factor through the user's soil code.
                Dim Soil_F As Double = 0
                '
                Dim MyUserCode As Integer = DS.Return_CurrentUserSoilCode
                '
                DS.Return_TempUserCode(MyStage_S, MyUserCode, tempC)
                '
                U_STR = tempC.S(0).UseWallFS

                Soil_F = tempC.S(0).F_Wall

                ' A zero or negative soil wall factor falls back to 1, so it can neither zero the
                ' result nor flip its sign.
                If Soil_F <= 0 Then Soil_F = 1
                If U_STR = True Then
                    FS_STR = Soil_F
                End If
                '
            End If




            Return FS_STR
            '
        End Function
        '
        '
        '

        Public Function SplaysAreConnected(ByRef MyN1 As Integer, ByRef SL As List(Of Strut3DD))

            ' Returns True as soon as one splay in SL that is active at the stage ends on this
            ' strut; otherwise returns False. Each stage index is clamped to the bound of the
            ' strut being read, so a strut with fewer stage entries reports its last one.
            Dim i_n As Integer = Math.Min(MyN1, IsActive.GetUpperBound(0))

            For Each MySpl In SL

                'check stage
                Dim i_S As Integer = Math.Min(i_n, MySpl.IsActive.GetUpperBound(0))

                If MySpl.IsActive(i_S) Then

                    ' GENERALTYPE 2 marks a splay; entries of any other type in SL are ignored.
                    If MySpl.GENERALTYPE = 2 Then ' Is Splay Then

                        If MySpl.EndConnectionItemTag = Me.Tag Then Return True

                    End If

                End If

            Next
            '
            Return False
        End Function


        ''' <summary>
        ''' Fills bm and MyL with one Beam_Check and one BeamLoad per segment of this strut between
        ''' splay connection points at stage MyN1. It builds three parallel lists: POfLoads
        ''' (position from the start node), iStr (index into SL, -1 for the ends) and AnglesFromX
        ''' (splay angle relative to this strut). These are sorted together and then turned into
        ''' axial loads, vertical moments, an optional midspan check and lateral Myy moments.
        ''' </summary>
        Public Sub SetupSplayedStrutBeamChecksCompleteLoad(ByRef MyN1 As Integer, ByRef SL As List(Of Strut3DD),
                                                   ByRef NN() As NODE, ByRef MyI As ProjectInformation, ByRef WP As List(Of WallPerimeter), ByRef WLS As List(Of WaleSegment),
                                                   ByRef bm As List(Of Beam_Check), ByRef MyL As List(Of BeamLoad), ByRef P3 As Project3D_Deep)

            ' Both output lists are cleared first, so when no splay connects they are left empty
            ' by the early exit below.
            bm.Clear()
            MyL.Clear()

            Dim i_n As Integer = Math.Min(MyN1, IsActive.GetUpperBound(0))
            '
            '
            Dim POfLoads As New List(Of Double)
            Dim iStr As New List(Of Integer)
            Dim MySubIndex As Integer = -1
            '
            '
            '
            Dim StartNode As NODE = Nothing
            Dim EndNode As NODE = Nothing
            '
            Dim ZincNodes As Double, ZincWales As Double
            '
            Dim L1 As Boolean = False
            Dim L2 As Boolean = False
            ' The plan length and the angle measured from StartNode to EndNode are the reference
            ' for every splay position and angle below.
            SetStartAndEndNodes(StartNode, EndNode, NN, ZincNodes, ZincWales, WP, WLS, False, P3, L1, L2)
            '
            '
            Dim MainStrutAngle As Double = FindAnglefromX(StartNode, EndNode)
            '
            Dim DistanceFromNodes As Double = Node_DistancePlan(StartNode, EndNode)

            '
            'AnAsin na
            '
            Dim AnglesFromX As New List(Of Double) ' based on start node

            ' Index 0 is the start node, with position 0, angle 0 and iStr -1; the sort below
            ' starts at index 1, so this entry stays first.
            POfLoads.Add(0)
            AnglesFromX.Add(0)
            iStr.Add(-1)

            '
            'check on multiple cases
            '


            MySupport.Lfree = DistanceFromNodes

            For Each Spl In SL
                MySubIndex += 1

                Dim i_s As Integer = Math.Min(i_n, Spl.IsActive.GetUpperBound(0))

                If Spl.IsActive(i_s) Then
                    '
                    If Spl.GENERALTYPE = 2 Then 'splayed
                        '
                        If Spl.EndConnectionItemTag = Me.Tag Then

                            Dim XofNode As Double

                            ' OFFset2 is measured from this strut's end when OffsetFromEnd is set;
                            ' e.g. L = 10 and OFFset2 = 3 give XofNode = 7, otherwise 3.
                            If Spl.OffsetFromEnd Then
                                XofNode = DistanceFromNodes - Spl.OFFset2
                            Else
                                XofNode = Spl.OFFset2
                            End If


                            ' Only points strictly inside the span become load points; a splay at
                            ' 0, at L or beyond is dropped.
                            If XofNode > 0 And XofNode < DistanceFromNodes Then

                                iStr.Add(MySubIndex)
                                POfLoads.Add(XofNode)

                                Dim StartNodeSpl As NODE
                                Dim EndNodeSpl As NODE


                                Spl.SetStartAndEndNodes(StartNodeSpl, EndNodeSpl, NN, ZincNodes, ZincWales, WP, WLS, False, P3, False, False)

                                ' The splay angle runs from its end node back to its start and is
                                ' made relative to this strut. Its cosine then gives the component
                                ' along this strut's axis and its sine the lateral component used
                                ' further down.
                                Dim SplayAngle As Double = FindAnglefromX(EndNodeSpl, StartNodeSpl)
                                SplayAngle = SplayAngle - MainStrutAngle

                                AnglesFromX.Add(SplayAngle)


                            End If

                        End If
                    End If
                End If


            Next

            '
            'points of load and an anglesI
            '
            If POfLoads.Count = 1 Then
                'no splayed
                Exit Sub

            End If


            'sort all array based on poLoads
            If POfLoads.Count > 2 Then

                ' Exchange sort on position from index 1. Each swap also moves iStr and
                ' AnglesFromX, so the three lists stay aligned index by index; e.g. positions 0,
                ' 6, 2 become 0, 2, 6.
                For i = 1 To POfLoads.Count - 2

                    For k = i + 1 To POfLoads.Count - 1

                        If POfLoads(k) < POfLoads(i) Then
                            SwapValues(POfLoads(k), POfLoads(i))
                            SwapValues(iStr(k), iStr(i))
                            SwapValues(AnglesFromX(k), AnglesFromX(i))
                        End If

                    Next

                Next

            End If
            '
            POfLoads.Add(DistanceFromNodes)
            ' The end node closes the lists with angle 0 and iStr -1, so the last index is always
            ' the end at L.
            AnglesFromX.Add(0)
            iStr.Add(-1)

            '
            'add the end and the start
            '
            'set the loads

            Dim V As New List(Of Double)

            Dim LoadI As New List(Of Double)
            ' LoadI(k) is the axial force in the segment that begins at point k; it starts from
            ' this strut's force at its start.
            LoadI.Add(MySupport.FxST(i_n))

            Dim V0 As Double = MySupport.FxST(i_n)


            ' V(k) is the vertical point load at point k; the start and end entries carry none.
            V.Add(0)

            For i = 1 To iStr.Count - 2

                If iStr(i) >= 0 Then

                    Dim SS As Strut3DD = SL(iStr(i))

                    Dim i_ss As Integer = Math.Min(i_n, SS.IsActive.GetUpperBound(0))

                    ' Each splay removes its force component along this strut, FxST*cos(angle);
                    ' e.g. a main force of 100 and a splay of 40 at 60 degrees leave 100 - 20 = 80
                    ' past that point.
                    Dim DV As Double = -SS.MySupport.FxST(i_ss) * Math.Cos(AnglesFromX(i))
                    V0 = V0 + DV

                    LoadI.Add(V0)

                    ' Half of the splay's weight, in force units, is taken to rest on this strut
                    ' at the connection point.
                    Dim Wii As Double = SS.Return_Weight_ForceUnits(P3) / 2
                    V.Add(Wii)

                End If

            Next

            ' The end force FxEND is subtracted to form the final entry, so LoadI has one entry
            ' per point, one more than the number of segments.
            V0 = V0 + (-MySupport.FxEND(i_n))

            '
            LoadI.Add(V0)
            V.Add(0)
            '
            '
            '
            Dim MyNloads As Integer = POfLoads.Count - 1

            'myV loads

            Dim MassB As New List(Of Double)
            ' MassB(k) holds the vertical bending moment at point k; the two ends stay 0, as on a
            ' simply supported span.
            For i = 0 To MyNloads
                MassB.Add(0)
            Next

            ' Moment at point x from each point load V on a simple span of length L: a load at a
            ' <= x gives V*a*(L-x)/L and one beyond x gives V*(L-a)*x/L. E.g. L = 10 with V = 2 at
            ' a = 4 gives 2*4*6/10 = 4.8 at x = 4.
            For i = 1 To MyNloads - 1
                '
                '
                Dim MyP As Double = POfLoads(i)
                '
                Dim A As Double = MyP
                Dim B As Double = DistanceFromNodes - MyP
                '

                MassB(i) = MassB(i) + V(i) * MyP * B / DistanceFromNodes
                '
                For ii = 1 To MyNloads - 1
                    '
                    If i <> ii Then
                        '
                        If POfLoads(ii) <= POfLoads(i) Then
                            '
                            MassB(i) = MassB(i) + V(ii) * POfLoads(ii) * B / DistanceFromNodes
                            '
                        Else
                            '
                            Dim Def As Double = DistanceFromNodes - POfLoads(ii)
                            MassB(i) = MassB(i) + V(ii) * Def * A / DistanceFromNodes
                            '
                        End If
                        '
                    End If


                Next
                '
            Next
            ' STRweight is this strut's weight per unit plan length; its uniform-load moment
            ' w*x*(L-x)/2 is added at each interior point.
            Dim STRweight As Double = Return_Weight_ForceUnits(P3) / DistanceFromNodes

            For i = 1 To MyNloads - 1
                MassB(i) = MassB(i) + 0.5 * STRweight * POfLoads(i) * (DistanceFromNodes - POfLoads(i))
            Next

            '
            'summary
            '
            For i = 1 To MyNloads
                '
                Dim MyBCheck As Beam_Check = Nothing
                '
                '
                Dim LbX As Double = POfLoads(i) - POfLoads(i - 1)
                ''''''''
                MyBCheck = SetBasicBeamCheck(LbX, DistanceFromNodes, P3)
                ''''''''
                bm.Add(MyBCheck)
                '
                Dim MyBLoad As New BeamLoad
                ' Segment i runs from point i-1 to point i. It takes the axial force that starts
                ' at i-1 and the moment at its far point, so the last segment takes MassB at the
                ' end, which is 0.
                MyBLoad.P = LoadI(i - 1)
                MyBLoad.Mx = MassB(i)

                MyL.Add(MyBLoad)

            Next

            '
            'add
            '

            Dim halfL = DistanceFromNodes / 2

            ' Adds one extra check for the segment that strictly contains midspan L/2; if L/2
            ' lands exactly on a load point, no extra check is made.
            For i = 1 To MyNloads
                '
                Dim BasePos As Double = POfLoads(i - 1)
                '
                '
                Dim EndPos As Double = POfLoads(i)
                '
                If halfL > BasePos And halfL < EndPos Then
                    'moment
                    Dim Line2Load As Double = Math.Max(LoadI(i - 1), LoadI(i))

                    ' The midspan moment is the value Find_VALinBetweenX gives between the
                    ' segment's end moments, plus the uniform weight moment at L/2. Its axial
                    ' force is the larger of the segment's two LoadI values.
                    Dim midMoment As Double

                    ''''''
                    midMoment = Find_VALinBetweenX(halfL, POfLoads(i - 1), MassB(i - 1), POfLoads(i), MassB(i))
                    ''''''

                    midMoment = midMoment + 0.5 * STRweight * halfL * (DistanceFromNodes - halfL)


                    Dim MyBCheck1 As Beam_Check = Nothing
                    '
                    Dim A As Double = POfLoads(i) - POfLoads(i - 1)
                    ''''''''
                    MyBCheck1 = SetBasicBeamCheck(A, DistanceFromNodes, P3)
                    '''''''
                    bm.Insert(i, MyBCheck1)
                    '
                    Dim MyBLoad1 As New BeamLoad
                    MyBLoad1.P = Line2Load
                    MyBLoad1.Mx = midMoment
                    ' The extra check and load are inserted at index i, just after the entry of
                    ' the segment holding midspan (which sits at i-1). AnglesFromX and iStr get a
                    ' zero angle and -1 at the same index, and Exit For limits this to one
                    ' insertion.
                    MyL.Insert(i, MyBLoad1)
                    '
                    AnglesFromX.Insert(i, 0)
                    iStr.Insert(i, -1)
                    '
                    Exit For
                End If

            Next

            ' Lateral moments: at a point holding a single splay, the splay's sideways component
            ' is spread as Myy over the points between the nearest base positions on either side.
            For i = 1 To MyNloads

                Dim MySameP As New List(Of Integer)
                MySameP = ListSameValueIndexes(POfLoads, POfLoads(i), 2)


                '

                Dim DoAngle As Boolean

                ' Two or more entries at one position are treated as paired splays, or a splay
                ' against a flat support, and add no lateral moment. A single splay point adds
                ' one, and end entries (iStr -1) never do.
                If MySameP.Count > 1 Then
                    'consider just the first
                    'cases -> 1 sid 1 splayed | 2 indentical splayed (1 per side) 
                    DoAngle = False
                Else
                    DoAngle = True
                    If iStr(i) < 0 Then
                        DoAngle = False
                    End If

                End If

                '
                'special case -> 1 side flat and 1 splayed

                If DoAngle Then

                    ' The nearest shared positions before and after act as lateral supports; where
                    ' there is none, the start (index 0) or the end (last index) is used instead.
                    Dim PrevPos As Integer = PreviousBasePosition(i, POfLoads)

                    Dim NextPos As Integer = NextBasePosition(i, POfLoads)


                    'FORZA A UN APPOGGIO



                    Dim Hlocal As Double
                    Dim MySS As Strut3DD = SL(iStr(i))

                    Dim i_ss As Integer = Math.Min(i_n, MySS.IsActive.GetUpperBound(0))
                    '
                    Dim TotalH As Double = MySS.MySupport.FxST(i_ss)

                    ' Hlocal is the splay force component normal to this strut.
                    Hlocal = TotalH * Math.Sin(AnglesFromX(i))
                    '
                    '
                    ''special case alway local the splay over

                    Dim Ldef As Double = POfLoads(NextPos) - POfLoads(PrevPos)
                    ' Lb is the distance from the previous base to the splay point. Each point
                    ' strictly between the two bases gets dM added to its Myy, and the Dx <= Lb
                    ' test decides which side of the splay the point lies on.
                    Dim Lb As Double = POfLoads(i) - POfLoads(PrevPos)
                    Dim La As Double = DistanceFromNodes - Lb

                    For k = PrevPos + 1 To NextPos - 1

                        Dim Dx As Double = POfLoads(k) - POfLoads(PrevPos)

                        Dim dM As Double

                        If Dx <= Lb Then
                            '
                            dM = Hlocal * POfLoads(k) * La / Ldef
                        Else
                            '
                            dM = Hlocal * (Ldef - POfLoads(k)) * Lb / Ldef
                        End If
                        '
                        'add the load
                        AddBeamLoadMyy(MyL(k), dM)

                    Next
                    '
                End If

            Next
            '

        End Sub

        ''' <summary>
        ''' Adds a lateral moment to an existing BeamLoad's Myy, so contributions from several
        ''' splays accumulate on the same load.
        ''' </summary>
        Public Sub AddBeamLoadMyy(ByRef myL As BeamLoad, ByRef Myy1 As Double)
            myL.Myy += Myy1
        End Sub

        ''' <summary>
        ''' Walks down from i-1 to 1 and returns the first index whose position differs from L(i) at
        ''' 2 decimals and that ListSameValueIndexes reports more than once. It returns 0, the
        ''' start, if there is none. E.g. positions 0, 2, 5, 5, 8, 10 with i = 4 return 3.
        ''' </summary>
        Public Function PreviousBasePosition(ByRef i As Integer, ByRef L As List(Of Double)) As Integer
            '
            Dim SameBaseP As Double = L(i)

            For ii = i - 1 To 1 Step -1

                If Not Math.Round(L(ii), 2) = Math.Round(SameBaseP, 2) Then
                    '
                    Dim MySameP As New List(Of Integer)
                    MySameP = ListSameValueIndexes(L, L(ii), 2)
                    If MySameP.Count > 1 Then
                        Return ii
                    End If
                    '
                End If
            Next
            Return 0

        End Function
        ''' <summary>
        ''' Mirrors PreviousBasePosition going up to L.Count - 2, so the last entry is never tested,
        ''' and returns L.Count - 1, the end, if there is none. With the same positions and i = 1 it
        ''' returns 2.
        ''' </summary>
        Public Function NextBasePosition(ByRef i As Integer, ByRef L As List(Of Double)) As Integer
            Dim SameBaseP As Double = L(i)

            For ii = i + 1 To L.Count - 2

                If Not Math.Round(L(ii), 2) = Math.Round(SameBaseP, 2) Then
                    '
                    Dim MySameP As New List(Of Integer)
                    MySameP = ListSameValueIndexes(L, L(ii), 2)
                    If MySameP.Count > 1 Then
                        Return ii
                    End If
                    '
                End If
            Next
            Return L.Count - 1
        End Function
        ''' <summary>
        ''' Builds a Beam_Check with unit Cb, Cm and K factors. Lb and Ly take the segment length
        ''' and Lx the whole length, so minor-axis checks use the segment and major-axis checks the
        ''' full strut. Weight is excluded because the caller already includes it in the moments.
        ''' </summary>
        Public Function SetBasicBeamCheck(ByRef Lfree As Double, ByRef Ltot As Double, ByRef P3 As Project3D_Deep) As Beam_Check

            Dim BC As New Beam_Check
            Dim BcLb As Double = Lfree

            BC.AnA = 0
            BC.AnB = 0 'To be set

            BC.Cb = 1
            BC.CmX = 1
            BC.CmY = 1
            BC.Kx = 1
            BC.Ky = 1
            BC.Lb = BcLb
            BC.Lx = Ltot
            BC.Ly = BcLb
            BC.Ltotal = Ltot
            BC.UseAngleA = True
            BC.IncludeWeight = False

            ' AnB is 90 only for a steel strut (type 0) whose round pipe, solid bar or solid round
            ' section is flagged IsFlat; every other case leaves it at 0.
            If StrutSectionType = 0 Then
                '
                Dim BMstr As Strut = P3.Struts(SP_Index)
                '
                If BMstr.BM.Type = SegmentType.RoundPipe Or BMstr.BM.Type = SegmentType.SolidBar Or
                   BMstr.BM.Type = SegmentType.SolidRound Then
                    '
                    If BMstr.BM.IsFlat Then
                        BC.AnB = 90
                    Else
                        BC.AnB = 0
                    End If
                    '
                Else
                    BC.AnB = 0
                End If
                '
            ElseIf StrutSectionType = 1 Then
                'SteelHYD_Strut
                BC.AnB = 0 'To be set
            ElseIf StrutSectionType = 2 Then
                'buryed
                BC.AnB = 0

            End If


            Return BC

        End Function


        ''' <summary>
        ''' Returns the vertical reactions at the start and end, in that order. Half of each
        ''' connected splay's weight is placed at its connection point, and half of this strut's
        ''' weight goes to each end. Splays are selected by the same tests as in the beam-check
        ''' routine, and MySupport.Lfree is updated here too.
        ''' </summary>
        Public Function VerticalReactionAtEnds(ByRef MyN1 As Integer, ByRef SL As List(Of Strut3DD),
                                                   ByRef NN() As NODE, ByRef MyI As ProjectInformation, ByRef WP As List(Of WallPerimeter), ByRef WLS As List(Of WaleSegment),
                            ByRef P3 As Project3D_Deep) As List(Of Double)

            '
            Dim i_n As Integer = Math.Min(MyN1, IsActive.GetUpperBound(0))
            '
            '
            Dim POfLoads As New List(Of Double)
            Dim iStr As New List(Of Integer)
            Dim MySubIndex As Integer = -1
            '
            '
            '
            Dim StartNode As NODE = Nothing
            Dim EndNode As NODE = Nothing
            '
            Dim ZincNodes As Double, ZincWales As Double
            '
            Dim L1 As Boolean = False
            Dim L2 As Boolean = False
            SetStartAndEndNodes(StartNode, EndNode, NN, ZincNodes, ZincWales, WP, WLS, False, P3, L1, L2)
            '
            '
            Dim MainStrutAngle As Double = FindAnglefromX(StartNode, EndNode)
            '
            Dim DistanceFromNodes As Double = Node_DistancePlan(StartNode, EndNode)

            '
            'AnAsin na
            '
            Dim AnglesFromX As New List(Of Double) ' based on start node

            POfLoads.Add(0)
            AnglesFromX.Add(0)
            iStr.Add(-1)

            '
            'check on multiple cases
            '


            MySupport.Lfree = DistanceFromNodes

            Dim VA1 As Double = 0
            Dim VB1 As Double = 0

            For Each Spl In SL
                MySubIndex += 1

                Dim i_s As Integer = Math.Min(i_n, Spl.IsActive.GetUpperBound(0))

                If Spl.IsActive(i_s) Then
                    '
                    If Spl.GENERALTYPE = 2 Then 'splayed
                        '
                        If Spl.EndConnectionItemTag = Me.Tag Then

                            Dim XofNode As Double

                            If Spl.OffsetFromEnd Then
                                XofNode = DistanceFromNodes - Spl.OFFset2
                            Else
                                XofNode = Spl.OFFset2
                            End If


                            If XofNode > 0 And XofNode < DistanceFromNodes Then

                                iStr.Add(MySubIndex)
                                POfLoads.Add(XofNode)

                                Dim StartNodeSpl As NODE
                                Dim EndNodeSpl As NODE


                                Spl.SetStartAndEndNodes(StartNodeSpl, EndNodeSpl, NN, ZincNodes, ZincWales, WP, WLS, False, P3, False, False)

                                ' Lever rule for a point load P = W/2 at x: the start takes
                                ' P*(L-x)/L and the end takes P*x/L. E.g. L = 10 with a splay
                                ' weight of 4 at x = 2 gives P = 2, start 1.6 and end 0.4.
                                VA1 = VA1 + 0.5 * Spl.Return_Weight(P3) * (DistanceFromNodes - XofNode) / DistanceFromNodes
                                VB1 = VB1 + 0.5 * Spl.Return_Weight(P3) * XofNode / DistanceFromNodes


                            End If


                        End If
                    End If
                End If


            Next
            ''''''''''''''''''''''''''
            Dim Main As Double = Me.Return_Weight(P3) / 2 'Assumed

            ' This strut's own weight is split equally between the two ends.
            VA1 = VA1 + Main
            VB1 = VB1 + Main

            Dim RA As New List(Of Double)
            RA.Add(VA1)
            RA.Add(VB1)
            '
            Return RA


        End Function

        '
        Public Sub GenerateSummaryTable(ByRef S(,) As String, ByRef OptHeaderB As Boolean, ByRef MyI As ProjectInformation)

            ' Builds a per-stage grid with 5 columns: stage, free length, axial force, moment and
            ' stress check, all read from MySupport. With OptHeaderB, two header rows (titles,
            ' then units) come first, so stage i lands at row i + 2; otherwise it lands at row i.
            Dim i_N As Integer = Me.IsActive.GetUpperBound(0)
            Dim Row As Integer
            Dim HeaderN As Integer

            If OptHeaderB Then HeaderN = 2

            ReDim S(4, i_N + HeaderN)
            '

            If OptHeaderB Then

                Row = 0
                S(0, Row) = "Stage"
                S(1, Row) = "Length"
                S(2, Row) = "Axial force" ' Fx"
                S(3, Row) = "Moment" ' My
                S(4, Row) = "RAT" ' R.A.T."

                Row = 1
                S(0, Row) = "Number"
                S(1, Row) = "(" & MyI.UnitL & ")"
                S(2, Row) = "(" & MyI.UnitF & ")"
                S(3, Row) = "(" & MyI.UnitM & ")"
                S(4, Row) = "-"

            End If
            '
            Dim i As Integer

            For i = 0 To i_N

                Row = i + HeaderN
                S(0, Row) = "Stage " & i

                'is the beam active
                If Me.IsActive(i) Then

                    ' Lfree has no stage index, so every active row shows the same length; the
                    ' rounded numbers are stored as text in the string grid.
                    S(1, Row) = Math.Round(MySupport.Lfree, 3)
                    S(2, Row) = Math.Round(MySupport.Fx(i), MyI.RoundF)
                    S(3, Row) = Math.Round(MySupport.M(i), MyI.RoundM)
                    S(4, Row) = Math.Round(MySupport.StressCheck(i), 3)

                Else

                    ' Inactive stages show a dash in every column except the stage label.
                    For k = 1 To S.GetUpperBound(0)
                        S(k, Row) = "-"
                    Next

                End If

            Next

        End Sub
        ''' <summary>
        ''' Shared version with one row per strut. OptShowAll lists every strut; otherwise only
        ''' struts with a used wale, at either end, whose Z lies within Tolerance of Zlowest are
        ''' listed. Each row shows the largest moment and axial force over the stages, the largest
        ''' stress check, the weight in force units and the section description.
        ''' </summary>
        Public Shared Sub GenerateSummaryTable(ByRef S(,) As String, ByRef OptHeaderB As Boolean, ByRef STR3D As List(Of Strut3DD), ByRef OptShowAll As Boolean, ByRef Zlowest As Double, ByRef P3 As Project3D_Deep)
            '
            If STR3D Is Nothing Then Exit Sub

            Dim L As Integer
            Dim i_N As Integer
            Dim X_N As Integer
            Dim HeaderN As Integer
            Dim Temp_V As Double
            '
            '
            Dim i As Integer
            '
            If OptShowAll Then
                '
                'just complete
                '
                If OptHeaderB Then HeaderN = 2

                i_N = STR3D.Count - 1

                ReDim S(6, i_N + HeaderN)
                '
                '
                If OptHeaderB Then

                    L = 0
                    S(0, L) = "Strut"
                    S(1, L) = "Length"
                    S(2, L) = "Moment" ' My
                    S(3, L) = "Axial force" ' Fx"
                    S(4, L) = "RAT" ' R.A.T."
                    S(5, L) = "Weight" ' Weight

                    S(6, L) = "Section"  'Number as name

                    L = 1
                    S(0, L) = "Name"

                    S(1, L) = "(" & P3.GeneralInfo.UnitL & ")"
                    S(2, L) = "(" & P3.GeneralInfo.UnitM & ")"
                    S(3, L) = "(" & P3.GeneralInfo.UnitF & ")"
                    S(4, L) = "-"
                    S(5, L) = "(" & P3.GeneralInfo.UnitF & ")"

                    S(6, L) = "Name"

                End If
                '
                For i = 0 To i_N

                    L = i + HeaderN
                    S(0, L) = STR3D(i).Name

                    S(1, L) = Math.Round(STR3D(i).MySupport.Lfree, 3)

                    ' Array_FindMax supplies the value reported across all stages for this strut.
                    Temp_V = Array_FindMax(STR3D(i).MySupport.M)
                    S(2, L) = Math.Round(Temp_V, P3.GeneralInfo.RoundM)

                    Temp_V = Array_FindMax(STR3D(i).MySupport.Fx)
                    S(3, L) = Math.Round(Temp_V, P3.GeneralInfo.RoundF)
                    S(4, L) = Math.Round(STR3D(i).MySupport.StressCheckMax, 3)

                    '
                    'weight
                    S(5, L) = Math.Round(STR3D(i).Return_Weight_ForceUnits(P3), P3.GeneralInfo.RoundF + 2)
                    S(6, L) = STR3D(i).ReturnDescription(P3) ' WLS.Profile
                    '
                Next
                '
            Else
                '
                'walewise
                '
                X_N = -1
                i_N = STR3D.Count - 1
                '

                Dim Create_S_B As Boolean
                ' Tolerance is compared against wale Z in the same units as Zlowest; e.g. a wale
                ' at Z = -5.7 passes for Zlowest = -6.
                Dim Tolerance As Double = 0.5


                ' This first pass only counts the qualifying struts so the grid can be sized; X_N
                ' ends as the zero-based last data index.
                For i = 0 To i_N
                    Create_S_B = False

                    If STR3D(i).UseWaleN1 Then
                        If VAL_IsWithinTolerance(P3.WaleSegments(STR3D(i).WL1_Index).Z, Zlowest, Tolerance) Then Create_S_B = True
                    End If

                    If STR3D(i).UseWaleN2 Then
                        If VAL_IsWithinTolerance(P3.WaleSegments(STR3D(i).WL2_Index).Z, Zlowest, Tolerance) Then Create_S_B = True
                    End If
                    '
                    If Create_S_B Then
                        X_N = X_N + 1
                    End If

                Next
                '
                If OptHeaderB Then HeaderN = 2

                ReDim S(6, X_N + HeaderN)
                '
                L = -1
                '
                If OptHeaderB Then

                    L = 0
                    S(0, L) = "Strut"
                    S(1, L) = "Length"
                    S(2, L) = "Moment" ' My
                    S(3, L) = "Axial force" ' Fx"
                    S(4, L) = "RAT" ' R.A.T."
                    S(5, L) = "Weight"

                    S(6, L) = "Section"   'Number as name

                    L = 1

                    S(0, L) = "Name"
                    S(1, L) = "(" & P3.GeneralInfo.UnitL & ")"
                    S(2, L) = "(" & P3.GeneralInfo.UnitM & ")"
                    S(3, L) = "(" & P3.GeneralInfo.UnitF & ")"
                    S(4, L) = "-"
                    S(5, L) = "(" & P3.GeneralInfo.UnitF & ")"
                    S(6, L) = "Name"

                End If
                '
                For i = 0 To STR3D.Count - 1
                    '
                    Create_S_B = False
                    ' Uses the same wale test as the counting pass, so the rows written match the
                    ' rows sized.
                    If STR3D(i).UseWaleN1 Then
                        If VAL_IsWithinTolerance(P3.WaleSegments(STR3D(i).WL1_Index).Z, Zlowest, Tolerance) Then Create_S_B = True
                    End If
                    If STR3D(i).UseWaleN2 Then
                        If VAL_IsWithinTolerance(P3.WaleSegments(STR3D(i).WL2_Index).Z, Zlowest, Tolerance) Then Create_S_B = True
                    End If
                    '
                    If Create_S_B Then
                        'ok create
                        L = L + 1
                        ' L is incremented before each write: starting from -1 the first data row
                        ' is 0 without headers, and starting from 1 it is 2 with them.
                        S(0, L) = STR3D(i).Name
                        S(1, L) = Math.Round(STR3D(i).MySupport.Lfree, 3)

                        Temp_V = Array_FindMax(STR3D(i).MySupport.M)
                        S(2, L) = Math.Round(Temp_V, P3.GeneralInfo.RoundM)

                        Temp_V = Array_FindMax(STR3D(i).MySupport.Fx)
                        S(3, L) = Math.Round(Temp_V, P3.GeneralInfo.RoundF)
                        S(4, L) = Math.Round(STR3D(i).MySupport.StressCheckMax, 3)
                        S(5, L) = Math.Round(STR3D(i).Return_Weight_ForceUnits(P3), P3.GeneralInfo.RoundF + 2)
                        S(6, L) = STR3D(i).ReturnDescription(P3) 'WLS.Profile

                    End If
                Next
                '
            End If

        End Sub


        ''' <summary>
        ''' Strut type, section name and lengths grid: two header rows, then one row per strut at
        ''' row i + 2.
        ''' </summary>
        Public Shared Sub GenerateHYDstrutLengths(ByRef S(,) As String, ByRef STR3D As List(Of Strut3DD), ByRef P3 As Project3D_Deep)
            Dim i_N As Integer = STR3D.Count - 1
            ReDim S(3, i_N + 2)

            S(0, 0) = "Strut"
            S(0, 1) = "Name"

            S(1, 0) = "Type"
            S(1, 1) = " "

            S(2, 0) = "Section"
            S(2, 1) = "Name"

            S(3, 0) = "Segment lengths"
            S(3, 1) = "(" & P3.GeneralInfo.UnitL & ")"

            Dim Row As Integer

            For i = 0 To i_N
                Row = i + 2
                S(0, Row) = STR3D(i).Name


                '
                'note hydraulic have more than 1 sheathing...
                '

                If Not STR3D(i).StrutSectionType = 0 Then


                    ' Non-steel struts (section type other than 0) are looked up in
                    ' HydraulicStruts by SP_Index; JackType 0 reads as hydraulic, and any other
                    ' value as mechanical.
                    If P3.HydraulicStruts(STR3D(i).SP_Index).JackType = 0 Then
                        'jack
                        S(1, Row) = "Hydraulic"
                    Else
                        'mech
                        S(1, Row) = "Mechanical"
                    End If
                Else
                    S(1, Row) = "Steel"
                End If


                If Not STR3D(i).StrutSectionType = 0 Then

                    S(2, Row) = P3.HydraulicStruts(STR3D(i).SP_Index).Name
                    ' Non-steel rows show the free length with its unit, followed by each
                    ' component's length when there is more than one component.
                    S(3, Row) = "L= " & Math.Round(STR3D(i).MySupport.Lfree, 3) & P3.GeneralInfo.UnitL

                    If STR3D(i).HYDcomponents.Count > 1 Then
                        Dim stringText As String = STR3D(i).GenHYDcomponentsLengthString(P3.GeneralInfo)
                        S(3, Row) = S(3, Row) & " " & stringText
                    End If
                Else
                    S(2, Row) = P3.Struts(STR3D(i).SP_Index).Name
                    ' Steel rows take their name from Struts and show only the rounded free
                    ' length.
                    S(3, Row) = Math.Round(STR3D(i).MySupport.Lfree, 3)

                End If

            Next

            '
        End Sub

        ''' <summary>
        ''' Concatenates one labelled length per component of type 3 (T), 0 (M) or 1 (JACK), each
        ''' followed by a comma and a space; other types are skipped. Returns N/A when there are
        ''' fewer than two components.
        ''' </summary>
        Public Function GenHYDcomponentsLengthString(ByRef MyI As ProjectInformation) As String

            If Me.HYDcomponents.Count > 1 Then

                For p = 0 To Me.HYDcomponents.Count - 1

                    Select Case HYDcomponents(p).Type
                        Case 3
                            GenHYDcomponentsLengthString = GenHYDcomponentsLengthString & "T: " & Math.Round(HYDcomponents(p).Length, 3) & MyI.UnitL & ", "
                        Case 0
                            GenHYDcomponentsLengthString = GenHYDcomponentsLengthString & "M: " & Math.Round(HYDcomponents(p).Length, 3) & MyI.UnitL & ", "
                        Case 1
                            GenHYDcomponentsLengthString = GenHYDcomponentsLengthString & "JACK: " & Math.Round(HYDcomponents(p).Length, 3) & MyI.UnitL & ", "
                    End Select

                Next

                '
            Else
                Return "N/A"

            End If


        End Function


        ''' <summary>
        ''' Splits the first steel strut in W that is not unique with ExplodeSameStrutList, and
        ''' repeats until every strut is either non-steel or unique; MAP holds the result of the
        ''' test for each index.
        ''' </summary>
        Public Shared Sub Explode_All(ByRef W As List(Of Strut3DD), ByRef WS() As Strut, ByRef P3 As Project3D_Deep)

            If W Is Nothing Then Exit Sub

            Dim i As Integer


            Dim i_N As Integer = W.Count - 1
            If i_N < 0 Then Exit Sub

            Dim MAP(i_N) As Boolean

' W is passed to ExplodeSameStrutList, so the scan starts again from the first strut after every
' split.
LOOP_0_10:
            For i = 0 To i_N
                ' OrElse skips the IsUnique call for non-steel struts, which are never split.
                MAP(i) = W(i).StrutSectionType <> 0 OrElse W(i).IsUnique(W, i)
                If MAP(i) = False Then
                    ExplodeSameStrutList(i, W, WS)
                    GoTo LOOP_0_10
                End If
            Next

        End Sub
    End Class

End Module
