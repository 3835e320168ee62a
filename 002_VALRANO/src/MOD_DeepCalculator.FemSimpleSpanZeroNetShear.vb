' Solves one wall reach at one stage as a chain of simple spans between supports, down to a
' virtual base below the excavation, and writes shear, moment and deflection back into the wall
' results. Active supports on the reach are gathered, merged when several land on the same node,
' sorted by node index, and cut off below the virtual base that the pressure pass finds. Pressures
' and line loads go into per-node scratch arrays. Span reactions come from statics plus a
' moment-distribution step that releases only the top joint (and the deepest one on an uneven
' wall), and these reactions are handed to the supports. Shear, moment, slope and deflection are
' then integrated node by node and realigned at the fixed points, after which toe safety factors
' are computed and stored on the stage.
Imports VALRANO.MOD_Walls
Imports VALRANO.MOD_Supports
Imports VALRANO.MODsoils
Imports VALRANO.MOD_DesignSectionClass
Imports VALRANO.MOD_SoilCodes
Imports VALRANO.MOD_WallTemplate
Imports VALRANO.MOD_Files
Imports VALRANO.MODwater
Imports VALRANO.MOD_StageClass
Imports VALRANO.MOD_Messages
Imports VALRANO.MOD_BoringClass
Imports VALRANO.MOD_STM_model
Imports VALRANO.Mod_Math
Imports VALRANO.Mod_Stage2Calc

Partial Module MOD_DeepCalculator


    ''' <summary>
    ''' Results leave only through side effects: column MyN of MyW's shear, moment and deflection
    ''' arrays, the toe factors and HasFailed on MyST, and reactions placed on supports in MySP.
    ''' Windex selects which supports and wall section belong to this reach, and DR_Side sets which
    ''' sign counts when the peak span moment is picked.
    ''' </summary>
    Public Sub FEM_Solution_Fixed_SimpleSpanToZeroNetShear(ByVal MyN As Integer, ByRef MyW As WallResults, ByRef MyST As Stage, ByRef MySP As List(Of Support), ByRef MyGWT As GroundWaterStageData, ByRef MyB As Boring, ByVal DR_Side As Integer, ByVal RS_Side As Integer, ByRef MyU As Integer, ByVal Windex As Integer, ByRef DS As DesignSection, ByRef TempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef EchoString As String, ByRef MySpaceS As String, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result, ByRef NegativeMomentPercent As Double, ByVal FSeffectActions As Double, ByRef MySoils() As Soil, ByRef MyWinst As WallInstance, ByRef P3 As Project3D_Deep)
        Dim Y0 As Integer
        Dim FirstSupportNodeARRAY(), FirstSupportARRAY() As Integer
        Dim ReqToeRot As Double
        Dim NewNegativeSupportAssociationARRAY(,) As Double
        Dim iLastSupportARRAY As Integer = -1
        Dim jCheck, iCheck, iCheck1, i, j, k, I6 As Integer

        Dim StageWasUnderWater As Boolean
        ' Worked out once and passed to both the pressure placement and the toe checks, so both
        ' see the same water treatment.
        StageWasUnderWater = UseNetWaterMethod(MyST, TempUserCode.S(SoilCase1))
        'find all of the supports which are active at this stage
        MyST.ToeFSpas = 1000
        MyST.ToeFSrot = 1000
        MyST.ToeFSembed = 1000
        MyST.ToeFS = 1000
        For I6 = 0 To MySP.Count - 1
            'don't consider a horizontal brace in a simple span.. could change this to
            'consider it but it destroys the simplicity of the solution. (we assume
            'the horizontal is just continuous.. no shear transfer to the wall at that elevation)
            If MySP(I6).Angle >= 80 And MySP(I6).Angle <= 100 Then GoTo Next_J
            'for each support active at this stage
            If MySP(I6).IsActive(MyN) Then
                'if the support is on the active reach
                If MySP(I6).WallIndex = Windex Or MySP(I6).WallIndexEnd = Windex Then
                    ' The two arrays stay parallel: the node nearest the support's elevation, and
                    ' the support's position in MySP. A support belongs to the reach if either its
                    ' start or its end wall index matches.
                    iLastSupportARRAY += 1
                    ReDim Preserve FirstSupportNodeARRAY(iLastSupportARRAY)
                    ReDim Preserve FirstSupportARRAY(iLastSupportARRAY)
                    FirstSupportNodeARRAY(iLastSupportARRAY) = Find_iAtEL(MyW, MySP(I6).Z)
                    ' ReqToeRot holds this node's elevation only until the span loop further down
                    ' overwrites it with a span load.
                    ReqToeRot = MyW.EL(FirstSupportNodeARRAY(iLastSupportARRAY))
                    FirstSupportARRAY(iLastSupportARRAY) = I6
                End If
            End If
            'get next support
Next_J:
        Next I6
        ' This copy is deduplicated in place, while the original keeps one entry per support so
        ' that supports per node can be counted against it.
        Dim iFirstSupportNodeARRAY((iLastSupportARRAY)) As Integer
        For I6 = 0 To (iLastSupportARRAY)
            iFirstSupportNodeARRAY(I6) = FirstSupportNodeARRAY(I6)
        Next

Rescan:
        ' Duplicate node indices are removed by shifting later entries down and shrinking the
        ' array by one, and the scan then restarts. For example, nodes 5, 12, 5 become 5, 12,
        ' keeping order of first appearance.
        jCheck = iFirstSupportNodeARRAY.GetUpperBound(0)
        For I6 = 0 To jCheck - 1
            For j = I6 + 1 To jCheck
                If iFirstSupportNodeARRAY(I6) = iFirstSupportNodeARRAY(j) Then
                    For k = j To jCheck - 1
                        iFirstSupportNodeARRAY(k) = iFirstSupportNodeARRAY(k + 1)
                    Next
                    ReDim Preserve iFirstSupportNodeARRAY(jCheck - 1)
                    GoTo Rescan
                End If
            Next
        Next
        jCheck = iFirstSupportNodeARRAY.GetUpperBound(0)
        ' NegativeMomentLengthL(i) ends as the number of extra supports sharing unique node i. It
        ' starts at -1 and gains one per matching support, so a node with two supports holds 1 and
        ' a lone support holds 0.
        Dim NegativeMomentLengthL(jCheck) As Integer

        For I6 = 0 To jCheck
            NegativeMomentLengthL(I6) = -1
        Next


        ' True only when at least one node carries more than one support.
        If jCheck < iLastSupportARRAY Then
            'then there are more than one internal support on the same element.. consolidate them
            For I6 = 0 To jCheck
                For j = 0 To iLastSupportARRAY
                    If iFirstSupportNodeARRAY(I6) = FirstSupportNodeARRAY(j) Then NegativeMomentLengthL(I6) += 1
                Next
            Next
            Dim MaxNegativeMomentLengthL As Integer = 0
            For I6 = 0 To jCheck
                If NegativeMomentLengthL(I6) > MaxNegativeMomentLengthL Then
                    MaxNegativeMomentLengthL = NegativeMomentLengthL(I6)
                End If
            Next
            ' Row i lists the MySP indices of every support on unique node i, in gathering order,
            ' and is as wide as the largest group. For nodes 5, 12, 5 from supports 0, 1, 2, row 0
            ' holds 0 and 2, and row 1 holds 1.
            ReDim NewNegativeSupportAssociationARRAY(jCheck, MaxNegativeMomentLengthL)
            For I6 = 0 To jCheck
                i = 0
                For j = 0 To iLastSupportARRAY
                    If iFirstSupportNodeARRAY(I6) = FirstSupportNodeARRAY(j) Then
                        NewNegativeSupportAssociationARRAY(I6, i) = FirstSupportARRAY(j)
                        i += 1
                    End If
                Next
            Next
            ' From here the solver works with one entry per node, represented by the first support
            ' in its group. The other supports in a group get their share of the reaction at the
            ' very end.
            ReDim FirstSupportNodeARRAY((jCheck))
            ReDim FirstSupportARRAY((jCheck))
            For I6 = 0 To jCheck
                FirstSupportNodeARRAY(I6) = iFirstSupportNodeARRAY(I6)
                FirstSupportARRAY(I6) = CInt(NewNegativeSupportAssociationARRAY(I6, 0))
            Next
            iLastSupportARRAY = jCheck
        End If

        '
        'sort the supports in order from lowest to highest on the wall.
        '
        For j = 0 To iLastSupportARRAY
            ' Swap sort by node index. Node index grows down the wall here, since spans are the
            ' upper node's EL minus the lower node's EL. Entry 0 therefore becomes the top support
            ' and the last entry the deepest one.
            For k = j To iLastSupportARRAY
                If FirstSupportNodeARRAY(j) > FirstSupportNodeARRAY(k) Then
                    'swap these two entries so that the lowest
                    'support is first in the array.
                    iCheck1 = FirstSupportNodeARRAY(j)
                    iCheck = FirstSupportARRAY(j)
                    FirstSupportNodeARRAY(j) = FirstSupportNodeARRAY(k)
                    FirstSupportARRAY(j) = FirstSupportARRAY(k)
                    FirstSupportNodeARRAY(k) = iCheck1
                    FirstSupportARRAY(k) = iCheck
                End If
            Next
        Next

        '
        'top of the moment range  (for the simple span case.. find the excavation elevation)
        '
        I6 = MyST.SurfaceL.GetUpperBound(0)
        Dim MoveL As Double
        ' Takes the lower of the last left-surface point and the first right-surface point,
        ' optionally capped by the wall instance's pass elevation. This level is handed to the
        ' line-load and pressure placement.
        MoveL = Math.Min(MyST.SurfaceL(I6).Y, MyST.SurfaceR(0).Y)
        If MyWinst.UseElPass Then MoveL = Math.Min(MoveL, MyWinst.ELpass)
        Dim iMergeL As Integer = 0
        Dim TempN As Integer : TempN = MyW.Nd()
        ' Every scratch array has one slot per wall node, 0 to Nd.
        Dim Xtotal(TempN), Xsolid(TempN), MoveXtotal(TempN), MoveYtotal(TempN), MoveLine(TempN), NodeReaction(TempN), M(TempN), CantSlope(TempN), Dx(TempN), MoveAtotal(TempN) As Double
        Dim UnevenWall As Boolean = False

        Place_LineLoadQ(MyN, MoveLine, MyW, MyST, MyGWT, MyB, MoveL, DR_Side, Windex, DS, TempUserCode, SoilCase1, UseStandardFactorB, StandardFactor, EchoString, MySpaceS)
        Dim UndrainedNoDSA As Boolean


        ' Undrained mode 3 is passed on as a flag to the pressure placement and to the passive toe
        ' checks.
        If MyST.UndrainedAnalysis = 3 Then UndrainedNoDSA = True

        Place_TotalPres(MyN, MyW, MoveXtotal, MoveYtotal, MoveL, DR_Side, TempUserCode.S(SoilCase1).F_WaterDR, TempUserCode.S(SoilCase1).F_WaterRES, StageWasUnderWater, UndrainedNoDSA)

        Pass_WL_ToWall(MyW, MyN, MoveXtotal, MoveYtotal)


        ' Pressures are rounded to four decimals before the virtual base search, and every later
        ' step reads the rounded values.
        For I6 = 0 To MyW.Nd
            MoveXtotal(I6) = Math.Round(MoveXtotal(I6), 4)
            MoveYtotal(I6) = Math.Round(MoveYtotal(I6), 4)
        Next I6

        ' iVirtualBase is the node used as the bottom fixed point. UnevenWall is also passed in
        ' this call and selects between the two solution paths below.
        Dim iVirtualBase As Integer = Find_VirtualBaseBelowExcavation(MyW, MyN, DR_Side, TempN, MoveXtotal, MoveYtotal, MyXML, OptRecordXML, UnevenWall, DS.ProjectInfo)

        '
        ' changed 050727
        '
        For I6 = 0 To iLastSupportARRAY
            ' The list is sorted by node, so the first support deeper than the virtual base cuts
            ' off both itself and everything after it.
            If FirstSupportNodeARRAY(I6) > iVirtualBase Then
                iLastSupportARRAY = I6 - 1
                ReDim Preserve FirstSupportNodeARRAY(iLastSupportARRAY)
                ReDim Preserve FirstSupportARRAY(iLastSupportARRAY)
                Exit For
            End If
        Next I6
        ' With no support left there is no span to solve, so the routine returns without writing
        ' results for this stage.
        If iLastSupportARRAY < 0 Then Exit Sub


        ' Chooses Y0, the index of the bottom fixed point. If the deepest support sits exactly on
        ' the virtual base, Y0 is that support and iMergeL is 1. If it lies above the base on an
        ' even wall, the base node is appended as an extra fixed point, giving Y0 =
        ' iLastSupportARRAY + 1 with iMergeL 0. In both cases iLastSupportARRAY - iMergeL equals
        ' Y0 - 1, the last span.
        If FirstSupportNodeARRAY(iLastSupportARRAY) = iVirtualBase Then
            If UnevenWall = False Then
                If iVirtualBase < MyW.Nd Then
                    Y0 = iLastSupportARRAY
                    iMergeL = 1
                Else
                    'we are only fixing at the base of the wall
                    Y0 = iLastSupportARRAY
                    iMergeL = 1
                End If
            Else
                Y0 = iLastSupportARRAY
            End If
        ElseIf FirstSupportNodeARRAY(iLastSupportARRAY) < iVirtualBase And UnevenWall = False Then
            ' Added 3/23/2011
            ' If they have placed a support on EL 4 on a piling with tips
            ' at EL -40, and they wish to model a virtual base at -60, then
            ' this code corrects for that by adding an arbitrary element to
            ' the wall. Otherwise, the base reaction is not properly captured
            ' in the support.
            Y0 = iLastSupportARRAY + 1
            ReDim Preserve FirstSupportNodeARRAY(Y0)
            ReDim Preserve FirstSupportARRAY(Y0)
            FirstSupportNodeARRAY(Y0) = iVirtualBase
            ' The appended entry sits past iLastSupportARRAY, so the loops that place reactions on
            ' MySP never reach this -1.
            FirstSupportARRAY(Y0) = -1 'this is an arbitrary new support
            ' End of edit 3/23/2011
        End If
        ' On an uneven wall the bottom fixed point is always the deepest real support, whatever
        ' the branches above set.
        If UnevenWall = True Then Y0 = iLastSupportARRAY

        '
        'set up the spans between the supports.
        '
        Dim SpanL(iLastSupportARRAY), DistF2(Y0), DistF1(Y0), M2(Y0), M1(Y0), ELel(Y0), Dist2(Y0), Dist1(Y0), Carry2(Y0), Carry1(Y0), Vk1(Y0), Vk2(Y0), VkR2(Y0), VkR1(Y0), Vk0(Y0) As Double
        Dim InclineFactor, dTemp, M1temp, M2temp As Double
        Dim iSpan As Integer

        For I6 = 0 To Y0
            ELel(I6) = MyW.EL(FirstSupportNodeARRAY(I6))
        Next
        For I6 = 1 To Y0
            ' Example: fixed points at EL 10 and EL 4 give SpanL(0) = 6.
            SpanL(I6 - 1) = ELel(I6 - 1) - ELel(I6)
        Next
        InclineFactor = 1
        If MyWinst.WallIsInclined Then
            ' On an inclined wall, spans are stretched by 1 / ReturnWallInclinedCosSine so they
            ' are measured along the wall. The same factor scales the pressure resultants below.
            InclineFactor = 1 / ReturnWallInclinedCosSine(MyWinst)
            For I6 = 1 To Y0
                SpanL(I6 - 1) *= InclineFactor
            Next
        End If

        'distribution factors at each support
        DistF2(0) = 0
        DistF1(0) = 1
        For I6 = 1 To iLastSupportARRAY
            DistF2(I6) = 0
            DistF1(I6) = 0
        Next
        If UnevenWall Then
            DistF2(iLastSupportARRAY) = 1
            DistF1(iLastSupportARRAY) = 0
        Else
            DistF2(Y0) = 0
            DistF1(Y0) = 0
        End If

        'fixed end moments
        Try
            ' M2(0) is the moment of all load from node 0 down to the top support, i.e. the
            ' cantilever above it. Any exception counts it as zero.
            M2(0) = Mtop_about_i(FirstSupportNodeARRAY(0), 0, MyW, MoveLine, MoveXtotal, MoveYtotal, 0, DR_Side, MyWinst)
        Catch ex As Exception
            M2(0) = 0
        End Try

        If Not UnevenWall Then
            Try
                ' Fixed-end moment at the upper end of each span. FX_M1N's result is replaced by
                ' FX_M1, which also takes the wall instance. If the loop throws, it is rerun over
                ' one span fewer.
                For I6 = 0 To iLastSupportARRAY - iMergeL
                    M1(I6) = FX_M1N(MyN, MoveXtotal, MoveYtotal, MoveLine, FirstSupportNodeARRAY(I6), FirstSupportNodeARRAY(I6 + 1), MyW)
                    M1temp = FX_M1(MyN, MoveXtotal, MoveYtotal, MoveLine, FirstSupportNodeARRAY(I6), FirstSupportNodeARRAY(I6 + 1), MyW, MyWinst)
                    M1(I6) = M1temp
                Next
            Catch ex As Exception
                For I6 = 0 To iLastSupportARRAY - 1
                    M1(I6) = FX_M1N(MyN, MoveXtotal, MoveYtotal, MoveLine, FirstSupportNodeARRAY(I6), FirstSupportNodeARRAY(I6 + 1), MyW)
                    M1temp = FX_M1(MyN, MoveXtotal, MoveYtotal, MoveLine, FirstSupportNodeARRAY(I6), FirstSupportNodeARRAY(I6 + 1), MyW, MyWinst)
                    M1(I6) = M1temp
                Next
            End Try
        Else
            For I6 = 0 To iLastSupportARRAY - 1
                M1(I6) = FX_M1N(MyN, MoveXtotal, MoveYtotal, MoveLine, FirstSupportNodeARRAY(I6), FirstSupportNodeARRAY(I6 + 1), MyW)
                M1temp = FX_M1(MyN, MoveXtotal, MoveYtotal, MoveLine, FirstSupportNodeARRAY(I6), FirstSupportNodeARRAY(I6 + 1), MyW, MyWinst)
                M1(I6) = M1temp
            Next
        End If

        If Not UnevenWall Then
            ' On an even wall nothing is carried below the bottom fixed point. On an uneven wall,
            ' the load between the deepest support and the wall foot acts there as a cantilever
            ' moment.
            M1(Y0) = 0
        Else
            Try
                M1(Y0) = Mbot_about_i(FirstSupportNodeARRAY(Y0), MyW.Nd, MyW, MoveLine, MoveXtotal, MoveYtotal, 0, DR_Side, MyWinst)
                M1temp = Mbot_about_i(FirstSupportNodeARRAY(Y0), MyW.Nd, MyW, MoveLine, MoveXtotal, MoveYtotal, 0, DR_Side, MyWinst)
            Catch ex As Exception
            End Try
        End If

        For I6 = 1 To Y0
            M2(I6) = FX_M2N(MyN, MoveXtotal, MoveYtotal, MoveLine, FirstSupportNodeARRAY(I6 - 1), FirstSupportNodeARRAY(I6), MyW)
            M2temp = FX_M2(MyN, MoveXtotal, MoveYtotal, MoveLine, FirstSupportNodeARRAY(I6 - 1), FirstSupportNodeARRAY(I6), MyW)
            M2(I6) = M2temp
        Next
        ' Zeroing the lower-end moment of the top span treats it as pinned at support 1.
        If Y0 > 0 Then M2(1) = 0

        'moment distribution
        For I6 = 0 To Y0
            dTemp = M2(I6) + M1(I6)
            Dist2(I6) = -DistF2(I6) * dTemp
            Dist1(I6) = -DistF1(I6) * dTemp
            M2(I6) = M2(I6) + Dist2(I6)
            M1(I6) = M1(I6) + Dist1(I6)
        Next

        If Not UnevenWall Then
            ' Each pass carries half of every distributed moment to the far end of its span, then
            ' rebalances. Every joint except the top has a zero factor, so nothing is
            ' redistributed after the first carry-over and the later passes add nothing.
            For j = 1 To 150
                For I6 = 0 To iLastSupportARRAY - iMergeL
                    Carry2(I6 + 1) = Dist1(I6) / 2
                    Carry1(I6) = Dist2(I6 + 1) / 2
                    M2(I6 + 1) = M2(I6 + 1) + Carry2(I6 + 1)
                    M1(I6) = M1(I6) + Carry1(I6)
                Next
                For I6 = 0 To Y0
                    dTemp = Carry2(I6) + Carry1(I6)
                    Dist2(I6) = -DistF2(I6) * dTemp
                    Dist1(I6) = -DistF1(I6) * dTemp
                    M2(I6) = M2(I6) + Dist2(I6)
                    M1(I6) = M1(I6) + Dist1(I6)
                Next
            Next
        End If
        If UnevenWall Then
            ' Here the top and deepest joints are both released, so moments carried between them
            ' keep being rebalanced. A fixed 50 passes are run.
            For j = 1 To 50
                For I6 = 0 To iLastSupportARRAY - 1
                    Carry2(I6 + 1) = Dist1(I6) / 2
                    Carry1(I6) = Dist2(I6 + 1) / 2
                    M2(I6 + 1) = M2(I6 + 1) + Carry2(I6 + 1)
                    M1(I6) = M1(I6) + Carry1(I6)
                Next
                For I6 = 0 To iLastSupportARRAY
                    dTemp = Carry2(I6) + Carry1(I6)
                    Dist2(I6) = -DistF2(I6) * dTemp
                    Dist1(I6) = -DistF1(I6) * dTemp
                    M2(I6) = M2(I6) + Dist2(I6)
                    M1(I6) = M1(I6) + Dist1(I6)
                Next
            Next
        End If

        'reaction at the top support from the load above it
        Try
            For I6 = 0 To FirstSupportNodeARRAY(0) - 1
                ' Resultant over each element above the top support: the two bounding pressure
                ' values averaged, times the element length along the wall, plus the node's line
                ' load. For example, pressures 2 and 4 over a 1.5 element give 4.5. With a single
                ' fixed point on an even wall, the line load at the support node is added as well.
                Vk1(0) = Vk1(0) + (MoveYtotal(I6) + MoveXtotal(I6 + 1)) * InclineFactor * (MyW.EL(I6) - MyW.EL(I6 + 1)) / 2 + MoveLine(I6)
            Next
            If Y0 = 0 And Not UnevenWall Then Vk1(0) = Vk1(0) + MoveLine(FirstSupportNodeARRAY(0))
        Catch ex As Exception
            Vk1(0) = 0
        End Try

        If UnevenWall Then
            Try
                For I6 = FirstSupportNodeARRAY(iLastSupportARRAY) To MyW.Nd - 1
                    ' On an uneven wall, the load from the deepest support down to the wall foot
                    ' also goes to that support.
                    Vk2(iLastSupportARRAY) = Vk2(iLastSupportARRAY) + (MoveYtotal(I6) + MoveXtotal(I6 + 1)) * InclineFactor * (MyW.EL(I6) - MyW.EL(I6 + 1)) / 2 + MoveLine(I6)
                Next
            Catch ex As Exception
            End Try
        End If

        'simple span reactions
        For iSpan = 1 To Y0
            dTemp = 0
            ReqToeRot = 0
            ' Each span is solved as simply supported. ReqToeRot collects the span's total load,
            ' and the load's moment about the lower support divided by the span gives the upper
            ' reaction. The rest goes to the lower support: load 30, moment 120 and span 6 give 20
            ' above and 10 below. After the loop, ReqToeRot holds the deepest span's load.
            For I6 = FirstSupportNodeARRAY(iSpan - 1) To FirstSupportNodeARRAY(iSpan) - 1
                ReqToeRot = ReqToeRot + (MoveYtotal(I6) + MoveXtotal(I6 + 1)) * InclineFactor * (MyW.EL(I6) - MyW.EL(I6 + 1)) / 2 + MoveLine(I6)
            Next
            dTemp = Mtop_about_i(FirstSupportNodeARRAY(iSpan), FirstSupportNodeARRAY(iSpan - 1), MyW, MoveLine, MoveXtotal, MoveYtotal, 0, DR_Side, MyWinst)
            Vk2(iSpan - 1) = dTemp / SpanL(iSpan - 1)
            Vk1(iSpan) = ReqToeRot - Vk2(iSpan - 1)
        Next

        'reactions from the end moments
        If Not UnevenWall Then
            ' The distributed moments at the lower joints are discarded, leaving only M1(0), which
            ' equals -M2(0) after balancing. That moment becomes a couple on the top span: with
            ' M2(0) = 20 and SpanL(0) = 10, VkR1(0) = 2 and VkR2(1) = -2, while every other span
            ' adds zero.
            For I6 = 1 To Y0
                M2(I6) = 0
                M1(I6) = 0
            Next
            Try
                For I6 = 0 To iLastSupportARRAY
                    dTemp = M1(I6) + M2(I6 + 1)
                    VkR1(I6) = -dTemp / SpanL(I6)
                    VkR2(I6 + 1) = dTemp / SpanL(I6)
                Next
            Catch ex As Exception
                For I6 = 0 To iLastSupportARRAY - 1
                    dTemp = M1(I6) + M2(I6 + 1)
                    VkR1(I6) = -dTemp / SpanL(I6)
                    VkR2(I6 + 1) = dTemp / SpanL(I6)
                Next
            End Try
        Else
            ' An uneven wall keeps the end moments at the top and deepest joints, so both released
            ' ends feed couples into their adjacent spans.
            For I6 = 1 To iLastSupportARRAY - 1
                M2(I6) = 0
                M1(I6) = 0
            Next
            For I6 = 0 To iLastSupportARRAY - 1
                dTemp = M1(I6) + M2(I6 + 1)
                VkR1(I6) = -dTemp / SpanL(I6)
                VkR2(I6 + 1) = dTemp / SpanL(I6)
            Next
        End If

        'total support reactions
        For I6 = 0 To Y0
            ' Total reaction at each fixed point, from span statics plus end-moment couples. The
            ' top point has no span above it, so its VkR2 term is left out.
            Vk0(I6) = Vk1(I6) + Vk2(I6) + VkR1(I6) + VkR2(I6)
        Next
        I6 = 0
        Vk0(I6) = Vk1(I6) + Vk2(I6) + VkR1(I6)

        For I6 = 0 To Y0
            ' Stored negated as a point load at the support node for the shear integration.
            NodeReaction(FirstSupportNodeARRAY(I6)) = -Vk0(I6)
        Next
        ' Reactions are then placed on each real support in node order. An appended virtual base
        ' lies past iLastSupportARRAY and is not placed.
        RedistributeSharedReactions(FirstSupportARRAY, MySP, Vk0)
        For I6 = 0 To iLastSupportARRAY
            Place_SupportReaction(MyN, MySP(FirstSupportARRAY(I6)), MyW.S, Vk0(I6), DR_Side, Windex, OptRecordXML, MyXML, FSeffectActions, MyWinst, DS.ProjectInfo)
        Next

        Place_Shear(MyN, MyW, Xtotal, Xsolid, MoveXtotal, MoveYtotal, MoveLine, NodeReaction, MyWinst)

        'moments along the wall
        Place_MomentFromNodeToNode(MyN, MyW, M, Xtotal, Xsolid, MoveXtotal, MoveYtotal, MoveLine, 0, FirstSupportNodeARRAY(0), MyWinst)
        ' The top support's moment is saved before the next span is integrated and written back
        ' afterwards. Each later span's lower end is forced to zero, so only the top support keeps
        ' a nonzero support moment.
        dTemp = M(FirstSupportNodeARRAY(0))
        If FirstSupportNodeARRAY.GetUpperBound(0) > 0 Then
            Place_MomentFromNodeToNode(MyN, MyW, M, Xtotal, Xsolid, MoveXtotal, MoveYtotal, MoveLine, FirstSupportNodeARRAY(0), FirstSupportNodeARRAY(1), MyWinst)
            M(FirstSupportNodeARRAY(1)) = 0
        End If
        M(FirstSupportNodeARRAY(0)) = dTemp
        If FirstSupportNodeARRAY.GetUpperBound(0) > 1 Then
            For I6 = 1 To FirstSupportNodeARRAY.GetUpperBound(0) - 1
                Place_MomentFromNodeToNode(MyN, MyW, M, Xtotal, Xsolid, MoveXtotal, MoveYtotal, MoveLine, FirstSupportNodeARRAY(I6), FirstSupportNodeARRAY(I6 + 1), MyWinst)
                M(FirstSupportNodeARRAY(I6 + 1)) = 0
            Next
        End If
        For I6 = 0 To MyW.EL.GetUpperBound(0)
            ' The whole diagram's sign is flipped before section stiffness is set up and the curve
            ' is integrated.
            M(I6) *= -1
        Next

        SetUpWallEI(MyW, MyN, M, MyU, DS, DS.GetWallSection(Windex, P3), DS.UseRT_Wall(Windex), Windex, P3)

        If UnevenWall = False Then
            '
            'so this is the standard case
            '
            If iVirtualBase + 1 < MyW.Nd Then
                ' Below the virtual base the wall is treated as unloaded. Pressures, shears, line
                ' loads and moments there are cleared before slope and deflection are integrated.
                MoveYtotal(iVirtualBase) = 0
                Xsolid(iVirtualBase) = 0

                For I6 = iVirtualBase + 1 To MyW.Nd
                    MoveXtotal(I6) = 0
                    MoveYtotal(I6) = 0
                    Xtotal(I6) = 0
                    Xsolid(I6) = 0
                    MoveLine(I6) = 0
                    M(I6) = 0
                Next I6
            End If


            Place_CantSlope(MyN, MyW, CantSlope, M, Xtotal, Xsolid,
                            MoveXtotal, MoveYtotal, MoveLine, DS.ProjectInfo, MyWinst)

            Place_CantDeflections(MyN, MyW, Dx, MoveAtotal, CantSlope,
                                  M, Xtotal, Xsolid, MoveXtotal, MoveYtotal, MoveLine, DS.ProjectInfo, MyWinst)

            ' Deflections are realigned first between the virtual base and the top support, then
            ' between the virtual base and the deepest support, then for each adjacent pair of
            ' supports from the bottom up.
            Reallign_DX_AtTwoPoints(MyN, MyW, iVirtualBase, FirstSupportNodeARRAY(0), Dx)
            Reallign_DX_AtTwoPoints(MyN, MyW, iVirtualBase, FirstSupportNodeARRAY(iLastSupportARRAY), Dx)


            'subsequent fixed points
            For I6 = iLastSupportARRAY To 1 Step -1
                Reallign_DX_AtTwoPoints(MyN, MyW, FirstSupportNodeARRAY(I6), FirstSupportNodeARRAY(I6 - 1), Dx)
            Next I6


            'now lets align the moment diagram.
            Dim AbsMax(iLastSupportARRAY), ReAlign(iLastSupportARRAY + 1) As Double
            ' Working bottom up, AbsMax is each span's largest moment on the DR_Side side. It
            ' starts from 0, so opposite-sign values are ignored. ReAlign is the negative
            ' percentage of that peak: DR_Side 1, peak 50 and percent 20 give -10.
            For I6 = Y0 - 1 To 0 Step -1
                For j = FirstSupportNodeARRAY(I6 + 1) To FirstSupportNodeARRAY(I6) Step -1
                    AbsMax(I6) = Math.Max(M(j) * DR_Side, AbsMax(I6))
                Next
                AbsMax(I6) *= DR_Side
                ReAlign(I6) = -MyST.WallBeam_NegativeMomentPercent * AbsMax(I6) / 100
            Next
            ' The top fixed point keeps its actual cantilever moment. ReAlign(Y0) is never set and
            ' stays 0, so the bottom fixed point is aligned to zero moment.
            ReAlign(0) = M(FirstSupportNodeARRAY(0))

            Dim MomentCopy() As Double
            Array_Copy(M, MomentCopy, -1)
            For I6 = Y0 - 1 To 0 Step -1
                ' Each span is realigned on the copy between its two end values and copied back.
                ' The copy is then zeroed at the span's upper support, so the next span up starts
                ' from zero there.
                Reallign_M(MyN, MyW, FirstSupportNodeARRAY(I6 + 1), FirstSupportNodeARRAY(I6), MomentCopy, ReAlign(I6 + 1), ReAlign(I6))
                For j = FirstSupportNodeARRAY(I6 + 1) To FirstSupportNodeARRAY(I6) Step -1
                    M(j) = MomentCopy(j)
                Next
                If I6 > 0 Then MomentCopy(FirstSupportNodeARRAY(I6)) = 0
            Next

        Else
            '
            'so this is the Uneven Wall case.
            '
            Place_MomentFromNodeToNode(MyN, MyW, M, Xtotal, Xsolid, MoveXtotal, MoveYtotal, MoveLine, MyW.Nd, FirstSupportNodeARRAY(iLastSupportARRAY), MyWinst)

            ' With the foot-to-deepest-support moment added above, slope and deflection are
            ' integrated over the whole wall.
            Place_CantSlope(MyN, MyW, CantSlope, M, Xtotal, Xsolid, MoveXtotal, MoveYtotal, MoveLine, DS.ProjectInfo, MyWinst)

            Place_CantDeflections(MyN, MyW, Dx, MoveAtotal, CantSlope, M, Xtotal, Xsolid, MoveXtotal, MoveYtotal, MoveLine, DS.ProjectInfo, MyWinst)

            ' Deflections are realigned between the two deepest supports, then for each pair
            ' upward. An exception in a pair is shown in a message box and the loop carries on.
            If iLastSupportARRAY > 0 Then Reallign_DX(MyN, MyW, FirstSupportNodeARRAY(Y0), FirstSupportNodeARRAY(iLastSupportARRAY - 1), Dx, 0, 0, False, True, True)

            If iLastSupportARRAY - 1 >= 1 Then
                'subsequent fixed points
                For I6 = iLastSupportARRAY - 1 To 1 Step -1
                    'let's try a check here.  that should keep the
                    'simple span with an embedded overlap from
                    'creating 3 contra flexures.
                    Try
                        Reallign_DX_AtTwoPoints(MyN, MyW, FirstSupportNodeARRAY(I6), FirstSupportNodeARRAY(I6 - 1), Dx)
                    Catch ex As Exception
                        MsgBox(ex.ToString)
                    End Try
                Next I6
            End If

        End If

        Dim BaseResist As Double
        ' Base resistance is computed only when the stage asks for it; otherwise 0 goes to the
        ' passive check.
        If MyST.UseBaseResistanceInToeFS = True Then
            Dim ToeBaseResistance As New ToeBaseResistanceCalculator
            BaseResist = ToeBaseResistance.BaseResistance(MyN, MyST, MyW, DS, MyB, Windex, MySoils, TempUserCode, MyXML, True, MyWinst, P3)
        End If


        Try

            If MyST.Use_FS_ROT Then
                ' Rotation check at the deepest support, using the excavation node's elevation and
                ' ReqToeRot as the load to resist.
                MyST.ToeFSrot = FS_Toe_MULTI(MyN, MyW, MyST, DR_Side, FirstSupportNodeARRAY(iLastSupportARRAY), MoveLine, MyW.EL(MyW.iExc(MyN)), ReqToeRot, TempUserCode.S(SoilCase1).F_WaterDR, TempUserCode.S(SoilCase1).F_WaterRES, StageWasUnderWater, MyST.ToeFSrot_Mdr, MyST.ToeFSrot_Mres, 0, EchoString, MySpaceS, OptRecordXML, MyXML, UndrainedNoDSA, MyWinst, DS.ProjectInfo)
            End If

            If UnevenWall = False Then

                ' Skipped when the bottom fixed point carries no reaction.
                If MyST.Use_FS_PAS And Vk0(Y0) <> 0 Then
                    MyST.ToeFSpas = FS_Toe_MULTI_PAS(MyN, MyW, MyST, DR_Side, FirstSupportNodeARRAY(iLastSupportARRAY), MoveLine, MyW.EL(MyW.iExc(MyN)), Vk0(Y0), FirstSupportNodeARRAY(Y0), dTemp, TempUserCode.S(SoilCase1).F_WaterDR, TempUserCode.S(SoilCase1).F_WaterRES, StageWasUnderWater, MyST.ToeFSpas_Fdr, MyST.ToeFSpas_Fres, EchoString, MySpaceS, OptRecordXML, MyXML, UndrainedNoDSA, BaseResist, MyWinst, DS.ProjectInfo)
                End If

            Else 'UnevenWall = True Then
                If MyST.Use_FS_PAS Then
                    ' On an uneven wall, a node midway between the deepest support and the
                    ' excavation node is passed in. CInt rounds halves to even, so nodes 7 and 12
                    ' give 10, while 5 and 12 give 8.
                    I6 = CInt(Int(FirstSupportNodeARRAY(iLastSupportARRAY) + MyW.iExc(MyN)) / 2)
                    MyST.ToeFSpas = FS_Toe_MULTI_PAS_TOTAL(MyN, MyW, MyST, DR_Side, FirstSupportNodeARRAY(iLastSupportARRAY), MoveLine, MyW.EL(MyW.iExc(MyN)), I6, dTemp, TempUserCode.S(SoilCase1).F_WaterDR, TempUserCode.S(SoilCase1).F_WaterRES, StageWasUnderWater, MyST.ToeFSpas_Fdr, MyST.ToeFSpas_Fres, EchoString, MySpaceS, OptRecordXML, MyXML, UndrainedNoDSA, BaseResist, MyWinst, DS.ProjectInfo)
                End If
            End If

            ' With both checks on, the smaller factor governs and the larger required toe is kept.
            ' The passive value is read from dTemp as it stands after the passive call. With
            ' neither check on, ToeFS stays 1000 and the stage is not marked failed.
            If MyST.Use_FS_PAS And MyST.Use_FS_ROT Then
                MyST.ToeFS = Math.Min(MyST.ToeFSpas, MyST.ToeFSrot)
                MyST.ReqToe = Math.Max(dTemp, ReqToeRot)
            End If
            If MyST.Use_FS_PAS And Not MyST.Use_FS_ROT Then
                MyST.ToeFS = MyST.ToeFSpas
                MyST.ReqToe = dTemp
            End If

            If Not MyST.Use_FS_PAS And MyST.Use_FS_ROT Then
                MyST.ToeFS = MyST.ToeFSrot
                MyST.ReqToe = ReqToeRot
            End If
            If MyST.ToeFS < 1 Then
                MyST.HasFailed = True
            Else
                MyST.HasFailed = False
            End If
        Catch ex As Exception
            ' Any exception in the checks marks the stage failed with a factor of 1.
            MyST.ToeFS = 1
            MyST.HasFailed = True
        End Try


        If UnevenWall = False Then
            ' On an even wall, moment and Xsolid from the bottom fixed point down, and Xtotal from
            ' the node below it, are set to 0.
            Set_Value(0, FirstSupportNodeARRAY(Y0), MyW.Nd, M)

            Set_Value(0, FirstSupportNodeARRAY(Y0), MyW.Nd, Xsolid)
            Try
                Set_Value(0, FirstSupportNodeARRAY(Y0) + 1, MyW.Nd, Xtotal)
            Catch ex As Exception
                'do nothing. We did not need to set it to 0.
            End Try

        End If

        For I6 = 0 To MyW.Nd

            ' Each stage's profile is written into its own column MyN.
            MyW.VI(I6, MyN) = Xtotal(I6)

            MyW.VJ(I6, MyN) = Xsolid(I6)

            MyW.M(I6, MyN) = M(I6)

            MyW.dx(I6, MyN) = Dx(I6)


        Next I6


        jCheck = iFirstSupportNodeARRAY.GetUpperBound(0)

        'count all of the supports active at this stage
        iLastSupportARRAY = -1
        ' This count covers every active support at every angle on every reach. It is compared
        ' with the number of distinct support nodes to decide whether reactions must be shared.
        For I6 = 0 To MySP.Count - 1
            If MySP(I6).IsActive(MyN) Then
                iLastSupportARRAY += 1
            End If
        Next

        If iLastSupportARRAY > jCheck Then
            'then there are more than one internal support on the same element.. share the reaction between them
            For I6 = 0 To jCheck
                ' The sorted list can differ in order from the deduplicated one, so the node is
                ' looked up by value. A node cut off below the virtual base is not found and is
                ' skipped.
                k = Array.IndexOf(FirstSupportNodeARRAY, iFirstSupportNodeARRAY(I6))
                If k < 0 Then Continue For
                For j = 0 To NegativeMomentLengthL(I6)
                    ' The node's reaction is split evenly, NegativeMomentLengthL + 1 being the
                    ' group size. For example, 12 at a node with three supports gives 4 to each,
                    ' and each share is placed on its support.
                    dTemp = Vk0(k) / (NegativeMomentLengthL(I6) + 1)
                    Place_SupportReaction(MyN, MySP(CInt(NewNegativeSupportAssociationARRAY(I6, j))), MyW.S, dTemp, DR_Side, Windex, OptRecordXML, MyXML, FSeffectActions, MyWinst, DS.ProjectInfo)

                Next
            Next
        End If


    End Sub
End Module
