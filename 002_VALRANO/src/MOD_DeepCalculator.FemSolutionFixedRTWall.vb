Partial Module MOD_DeepCalculator
    Public Sub FEM_Solution_Fixed_RT_wall(MyN As Integer, ByRef MyW As MOD_WallTemplate.WallResults, ByRef MyST As MOD_StageClass.Stage, ByRef MySP As List(Of MOD_Supports.Support), ByRef MyGWT As MODwater.GroundWaterStageData, ByRef MyB As MOD_BoringClass.Boring, DR_Side As Integer, RS_Side As Integer, iStem As Integer, ByRef MyU As Integer, Windex As Integer, ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef TempUserCode As MOD_SoilCodes.General_SoilCode, ByRef SoilCase1 As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef EchoString As String, ByRef MySpaceS As String, ByRef OptRecordXML As Boolean, ByRef MyXML As MOD_XmlResults.MyXML_Result, FSeffectActions As Double, ByRef MyWi As MOD_WallTemplate.WallInstance, ByRef P3 As MOD_3D_Project.Project3D_Deep)
        Dim UseNetWater As Boolean = UseNetWaterMethod(MyST, TempUserCode.S(SoilCase1))
        Dim iSP() As Integer, iTiedowns() As Integer, NTS As Integer = -1
        Dim i As Integer, j As Integer, k As Integer, utemp As Integer, ltemp As Integer
        Dim Mtemp As Double
        Dim IgnoreSupR As Boolean, IgnoreSupD As Boolean
        Dim QL_Surcharge As Double, YbaseToe As Double
        Dim iSTEMinc As Integer
        Dim VI_lshape() As Double, VJ_lSHAPE() As Double, Q_L_total() As Double
        Dim VI_rshape() As Double, VJ_rSHAPE() As Double, M_rshape() As Double, ReactionSups() As Double
        Dim WallTheta_R() As Double
        Dim DX_cantilever() As Double, Theta_cantilever() As Double
        Dim FixAtTop As Boolean

        '0. First Find how many tie backs are below the bottom of wall
        For i = 0 To MySP.Count - 1
            ' Piles, tiedowns, supports inactive at stage MyN, and supports not attached to wall
            ' Windex are all left out of the span model.
            IgnoreSupR = MOD_RT_WALL.SupportIsPile(MyN, DS.Staging(Windex).RT_Wal, Windex, MySP(i), False)
            If Not IgnoreSupR Then
                IgnoreSupD = MOD_RT_WALL.SupportIsTiedown(MyN, DS.Staging(Windex).RT_Wal, Windex, MySP(i), False)
                If Not IgnoreSupD Then
                    'active supports:
                    If MySP(i).IsActive(MyN) Then
                        If (MySP(i).WallIndex = Windex Or MySP(i).WallIndexEnd = Windex) Then
                            NTS = NTS + 1 'number of possible tie downs"!!!
                            ReDim Preserve iTiedowns(NTS)
                            ReDim Preserve iSP(NTS)
                            iTiedowns(NTS) = Find_iAtEL(MyW, MySP(i).Z)
                            iSP(NTS) = i
                        End If
                    End If
                End If
            End If
        Next i
        'sort lowest elevation is last index
        For j = 0 To NTS
            ' Selection sort by node index. Node elevation falls as the index rises, so the lowest
            ' support ends up last. iSP is swapped along with the node index to keep each pair
            ' matched.
            For k = j To NTS
                If iTiedowns(j) > iTiedowns(k) Then 'and is lower
                    ltemp = iTiedowns(j)
                    utemp = iSP(j)
                    iTiedowns(j) = iTiedowns(k)
                    iSP(j) = iSP(k)
                    iTiedowns(k) = ltemp
                    iSP(k) = utemp
                End If
            Next k
        Next j
        '2. establish active staging
        'if not a concentrated load then find on top of QL set
        'otherwise we are allowing sliding.
        j = MyST.SurfaceL.GetUpperBound(0)
        ' The surcharge level is the lower of the left surface's last point and the right
        ' surface's first point, further capped by ELpass when that option is set.
        QL_Surcharge = Math.Min(MyST.SurfaceL(j).Y, MyST.SurfaceR(0).Y)
        If MyWi.UseElPass Then
            QL_Surcharge = Math.Min(QL_Surcharge, MyWi.ELpass)
        End If
        'so the length of the active surcharge becomes the elevation of the centroid
        'of the line loads, anything above this elevation is a passive surcharge
        '3.0 calc initial EI about elevation of each support. 
        'For example, in the case of a cantilever EI doesn't starts as 0 at top of Retained side
        'but rather at the elevation of the top of the Retained Side Wall. 
        'Became initial EI is different above exposed pour (zero), this change works assuming the active staging length is
        'greater than the next excavation level.
        'Calculates EI BTM ( And ignores parts of the wall Above
        'Set Active Staging
        '3.1 Calculate Qloads, Qsurcharge
        Dim N As Integer = MyW.Nd
        ReDim VI_rshape(N), VJ_rSHAPE(N), VI_lshape(N), VJ_lSHAPE(N), Q_L_total(N), ReactionSups(N)
        ReDim M_rshape(N), WallTheta_R(N), DX_cantilever(N), Theta_cantilever(N)
        FixAtTop = False
        '5. 'Find the seepage corrected lateral pressures
        '4.1 Calc Qload
        Place_LineLoadQ(MyN, Q_L_total, MyW, MyST, MyGWT, MyB, QL_Surcharge, DR_Side, Windex, DS, TempUserCode, SoilCase1, UseStandardFactorB, StandardFactor, EchoString, MySpaceS)
        Dim AllowCohesion As Boolean
        If MyST.UndrainedAnalysis = Stage.Undrained_type.Undrained_FS Then AllowCohesion = True
        '4.2 Calc Total Pressures  And  Build Surcharge layer
        Place_TotalPres(MyN, MyW, VI_lshape, VJ_lSHAPE, QL_Surcharge, DR_Side, TempUserCode.S(SoilCase1).F_WaterDR, TempUserCode.S(SoilCase1).F_WaterRES, UseNetWater, AllowCohesion)
        Pass_WL_ToWall(MyW, MyN, VI_lshape, VJ_lSHAPE)
        '4.3 establish active staging
        Dim ytoe As Double
        If DR_Side = -1 Then
            'for exterior evaluations, first try and get toe at DI off the highest layer.f
            For i = MyW.iExc(MyN) To N
                ' The toe search starts at the excavation node and takes the first node where the
                ' net pressure turns non-positive. Of the two nodes around the sign change, it
                ' keeps the one with the smaller pressure magnitude. The node N itself is never
                ' chosen.
                If (VJ_lSHAPE(i) <= 0 And i < N) Then
                    If Math.Abs(VJ_lSHAPE(i)) <= Math.Abs(VI_lshape(i - 1)) Then
                        iSTEMinc = i
                        ytoe = MyW.EL(iSTEMinc)
                    Else
                        iSTEMinc = i - 1
                        ytoe = MyW.EL(iSTEMinc)
                    End If
                    GoTo 25
                End If
            Next i
        End If
        If DR_Side = 1 Then
            For i = MyW.iExc(MyN) To N
                If (VJ_lSHAPE(i) >= 0 And i < N) Then
                    If Math.Abs(VJ_lSHAPE(i)) <= Math.Abs(VI_lshape(i - 1)) Then
                        iSTEMinc = i
                    Else
                        iSTEMinc = i - 1
                    End If
                    GoTo 25
                End If
            Next i
        End If
        FixAtTop = True
        iSTEMinc = MyW.Nd
25:
        ' The stem point is never taken below node iStem.
        iSTEMinc = Math.Min(iStem, iSTEMinc)
        FixAtTop = False
        'check for closest support below:
        For i = 0 To NTS
            If iTiedowns(i) > iSTEMinc Then
                NTS = i - 1
                ReDim Preserve iTiedowns(NTS)
                ReDim Preserve iSP(NTS)
                Exit For
            End If
        Next i

        'if iSTEM is a support then do not NTS stays the same as lowest support is a point of
        'contraflexture
        'if my INstance is a BW ignore tiedowns below the toe of the wall (point of fixity)
        Dim Lowest_Tie As Integer
        ' If the lowest support sits on the stem point, that support closes the last span.
        ' Otherwise the stem point is added as an extra end node with iSP = -1, which means it has
        ' no support object.
        If iTiedowns(NTS) = iSTEMinc Then
            Lowest_Tie = NTS
        ElseIf iTiedowns(NTS) < iSTEMinc And Not FixAtTop Then
            Lowest_Tie = NTS + 1
            ReDim Preserve iTiedowns(NTS + 1)
            ReDim Preserve iSP(NTS + 1)
            iTiedowns(NTS + 1) = iSTEMinc
            iSP(NTS + 1) = -1
        End If
        If FixAtTop Then Lowest_Tie = NTS

        Dim Dh(NTS) As Double, C_LMATRIX(Lowest_Tie) As Double, Theta(Lowest_Tie) As Double
        Dim M0_TOTAL(Lowest_Tie) As Double, M1_TIES_ONLY(Lowest_Tie) As Double
        Dim ZSUP(Lowest_Tie) As Double
        Dim M2_TOTAL(Lowest_Tie) As Double, M_RE_L(Lowest_Tie) As Double, M_RE_R(Lowest_Tie) As Double, X_Re_L(Lowest_Tie) As Double, X_re_MATCHSUP(Lowest_Tie) As Double
        Dim xi(Lowest_Tie) As Double, xj(Lowest_Tie) As Double, Reaction_No_CancelR(Lowest_Tie) As Double, Reaction_No_CancelL(Lowest_Tie) As Double
        Dim TestD As Double
        For i = 0 To Lowest_Tie
            ' Support elevations are taken exactly from the wall nodes, so span lengths Dh
            ' match the elevations used for the moments.
            ZSUP(i) = MyW.EL(iTiedowns(i))
        Next i
        For i = 1 To Lowest_Tie
            Dh(i - 1) = ZSUP(i - 1) - ZSUP(i)
        Next i
        'calc dy,ys,dh
        C_LMATRIX(0) = 0
        Theta(0) = 1
        For i = 0 To NTS
            If (i > 0) Then
                ' Distribution factors from span stiffness 1/L on each side of support i;
                ' C_LMATRIX takes the share for the span above and Theta the share for the span
                ' below, and the two add to 1. For example, Dh(i-1) = 10 and Dh(i) = 5 give
                ' 0.1/0.3 = 1/3 and 0.2/0.3 = 2/3.
                C_LMATRIX(i) = (1 / (Dh(i - 1)) / ((1 / Dh(i - 1)) + (1 / Dh(i))))
                Theta(i) = (1 / Dh(i)) / (1 / Dh(i - 1) + (1 / Dh(i)))
            End If
        Next i


        If FixAtTop Then
            C_LMATRIX(NTS) = 0
            Theta(NTS) = 0
        Else
            ' The last node gets zero factors, so no moment is balanced there and it acts as a
            ' free or pinned end.
            C_LMATRIX(Lowest_Tie) = 0
            Theta(Lowest_Tie) = 0
        End If
        Try
            ' Moment of the load above the first support; any failure is taken as no cantilever
            ' moment.
            M0_TOTAL(0) = Mtop_about_i(iTiedowns(0), 0, MyW, Q_L_total, VI_lshape, VJ_lSHAPE, 0, DR_Side, MyWi)
        Catch ex As Exception
            M0_TOTAL(0) = 0
        End Try

        'need to calculate the M(i) and M(i-1)
        If Not FixAtTop Then
            For i = 0 To Lowest_Tie - 1
                Dim Ybelow As Double = MyW.EL(iTiedowns(i))
                Dim Yabove As Double = MyW.EL(iTiedowns(i + 1))
                Dim Vbelow As Double = VJ_lSHAPE(iTiedowns(i))
                Dim Vabove As Double = VI_lshape(iTiedowns(i + 1))
                M1_TIES_ONLY(i) = FX_M1N(MyN, VI_lshape, VJ_lSHAPE, Q_L_total, iTiedowns(i), iTiedowns(i + 1), MyW)
                Mtemp = FX_M1(MyN, VI_lshape, VJ_lSHAPE, Q_L_total, iTiedowns(i), iTiedowns(i + 1), MyW, MyWi)
            Next i
        Else
            For i = 0 To NTS - 1
                M1_TIES_ONLY(i) = FX_M1N(MyN, VI_lshape, VJ_lSHAPE, Q_L_total, iTiedowns(i), iTiedowns(i + 1), MyW)
                Mtemp = FX_M1(MyN, VI_lshape, VJ_lSHAPE, Q_L_total, iTiedowns(i), iTiedowns(i + 1), MyW, MyWi)
            Next i
        End If
        If Not FixAtTop Then
            M1_TIES_ONLY(Lowest_Tie) = 0 'always free at top
        Else
            Try
                M1_TIES_ONLY(Lowest_Tie) = Mbot_about_i(iTiedowns(Lowest_Tie), MyW.Nd, MyW, Q_L_total, VI_lshape, VJ_lSHAPE, 0, DR_Side, MyWi)
                Mtemp = Mbot_about_i(iTiedowns(Lowest_Tie), MyW.Nd, MyW, Q_L_total, VI_lshape, VJ_lSHAPE, 0, DR_Side, MyWi)
            Catch ex As Exception
            End Try
        End If
        For i = 1 To Lowest_Tie
            M0_TOTAL(i) = FX_M2N(MyN, VI_lshape, VJ_lSHAPE, Q_L_total, iTiedowns(i - 1), iTiedowns(i), MyW)
            Mtemp = FX_M2(MyN, VI_lshape, VJ_lSHAPE, Q_L_total, iTiedowns(i - 1), iTiedowns(i), MyW)
        Next i  'record cast_in_moment
        'set up matrix N=2
        'first we calculate the shape end degrees of the fixed condition!!!
        'RECORD FIXITY M
        For i = 0 To Lowest_Tie
            ' First balancing round: the unbalanced moment at each support is the sum of the
            ' moments from the spans above and below. It is removed by adding back its negative,
            ' split by the distribution factors.
            TestD = M0_TOTAL(i) + M1_TIES_ONLY(i)
            M_RE_L(i) = -C_LMATRIX(i) * TestD
            M_RE_R(i) = -Theta(i) * TestD
            M0_TOTAL(i) = M0_TOTAL(i) + M_RE_L(i)
            M1_TIES_ONLY(i) = M1_TIES_ONLY(i) + M_RE_R(i)
        Next i

        'now for the subconditions!!!
        If Not FixAtTop Then
            j = 1
            Do
                For i = 0 To Lowest_Tie - 1
                    ' Carry-over of one half of each balancing moment to the far end of its span.
                    ' The rounds run a fixed 80 times with no convergence test, so the result
                    ' depends on that count.
                    X_Re_L(i + 1) = M_RE_R(i) / 2  'we can explode this by making it a vector as long as our reaction.
                    X_re_MATCHSUP(i) = M_RE_L(i + 1) / 2
                    M0_TOTAL(i + 1) = M0_TOTAL(i + 1) + X_Re_L(i + 1)
                    M1_TIES_ONLY(i) = M1_TIES_ONLY(i) + X_re_MATCHSUP(i)
                Next i
                For i = 0 To Lowest_Tie
                    ' After the first round, only the carried-over moments are unbalanced at a
                    ' node, so only they are redistributed.
                    TestD = X_Re_L(i) + X_re_MATCHSUP(i)
                    M_RE_L(i) = -C_LMATRIX(i) * TestD
                    M_RE_R(i) = -Theta(i) * TestD
                    M0_TOTAL(i) = M0_TOTAL(i) + M_RE_L(i)
                    M1_TIES_ONLY(i) = M1_TIES_ONLY(i) + M_RE_R(i)
                Next i
                j = j + 1
            Loop While j <= 80
        End If
        If FixAtTop Then
            j = 1
            Do
                For i = 0 To NTS - 1
                    X_Re_L(i + 1) = M_RE_R(i) / 2  'we can explode this by making it a vector as long as our reaction.
                    X_re_MATCHSUP(i) = M_RE_L(i + 1) / 2
                    M0_TOTAL(i + 1) = M0_TOTAL(i + 1) + X_Re_L(i + 1)
                    M1_TIES_ONLY(i) = M1_TIES_ONLY(i) + X_re_MATCHSUP(i)
                Next i
                For i = 0 To NTS
                    TestD = X_Re_L(i) + X_re_MATCHSUP(i)
                    M_RE_L(i) = -C_LMATRIX(i) * TestD
                    M_RE_R(i) = -Theta(i) * TestD
                    M0_TOTAL(i) = M0_TOTAL(i) + M_RE_L(i)
                    M1_TIES_ONLY(i) = M1_TIES_ONLY(i) + M_RE_R(i)
                Next i
                j = j + 1
            Loop While j <= 50
        End If
        'convert unit values of connections to actual values for fixity moments.
        Try
            For i = 0 To iTiedowns(0) - 1
                ' Load above the first support: for each element, the trapezoid area of pressure
                ' plus its line load. For example, pressures 100 and 200 over a 2-unit element
                ' give (100+200)*2/2 = 300. Any failure is treated as no load above.
                xi(0) = xi(0) + ((VJ_lSHAPE(i) + VI_lshape(i + 1)) * (MyW.EL(i) - MyW.EL(i + 1))) / 2 + Q_L_total(i)
            Next i
            xi(0) = xi(0) + Q_L_total(iTiedowns(0))
        Catch ex As Exception
            xi(0) = 0
        End Try
        If Not FixAtTop Then
            'no delta ot
        Else
            Try
                For i = iTiedowns(NTS) To MyW.Nd - 1
                    xj(NTS) = xj(NTS) + ((VJ_lSHAPE(i) + VI_lshape(i + 1)) * (MyW.EL(i) - MyW.EL(i + 1))) / 2 + Q_L_total(i)
                Next i
                xj(0) = xj(0) + Q_L_total(iTiedowns(NTS))
            Catch ex As Exception
            End Try
        End If

        For N = 1 To Lowest_Tie
            Dim Deltao As Double = 0
            Dim BeamLength As Double = 0
            ' Simple-span statics for the span between supports N-1 and N. BeamLength is the total
            ' load, taken as pressure trapezoids plus line loads, and Deltao is its moment about
            ' the lower support.
            For i = iTiedowns(N - 1) To iTiedowns(N) - 1
                BeamLength += ((VJ_lSHAPE(i) + VI_lshape(i + 1)) * (MyW.EL(i) - MyW.EL(i + 1))) / 2 + Q_L_total(i)
                Dim Slope_above_Beam As Double = (VJ_lSHAPE(i) - VI_lshape(i + 1)) / (MyW.EL(i) - MyW.EL(i + 1))
                Dim Z1 As Double = MyW.EL(i) - MyW.EL(iTiedowns(N))
                Dim Z2 As Double = MyW.EL(i + 1) - MyW.EL(iTiedowns(N))
                Deltao += VI_lshape(i + 1) * ((Z1 ^ 2) / 2 - (Z2 ^ 2) / 2) _
                  + Slope_above_Beam * (Z1 ^ 3 / 3 - Z2 ^ 3 / 3) - Slope_above_Beam * (Z2 * Z1 ^ 2 / 2 - Z2 * Z2 ^ 2 / 2)
                Deltao += Q_L_total(i) * Z1  'fixed shape units
            Next i
            ' The upper support takes moment/span and the lower support takes the rest of the span
            ' load, so the span total is kept.
            xj(N - 1) = Deltao / Dh(N - 1)
            xi(N) = BeamLength - xj(N - 1)  'pass to teh next stage
        Next N
        'assume the C1mtrx is 0 and cl = 1
        'fixity M relief is done, determine remaining reaction, Reaction matching XSup(j) is done
        If Not FixAtTop Then
            For i = 0 To Lowest_Tie - 1
                TestD = M1_TIES_ONLY(i) + M0_TOTAL(i + 1)
                ' The end moments add an equal and opposite couple (M1+M0)/L at the two ends of
                ' the span. This shifts load between the supports without changing the span total.
                Reaction_No_CancelL(i) = -TestD / Dh(i)
                Reaction_No_CancelR(i + 1) = TestD / Dh(i)
            Next i
        Else
            For i = 0 To NTS - 1
                TestD = M1_TIES_ONLY(i) + M0_TOTAL(i + 1)
                Reaction_No_CancelL(i) = -TestD / Dh(i)
                Reaction_No_CancelR(i + 1) = TestD / Dh(i)
            Next i
        End If
        'sum all reactions
        Dim ReactionAtSup(Lowest_Tie) As Double
        For i = 0 To Lowest_Tie
            ' Each support's total is the simple-span share from the span above (xi), the share
            ' from the span below (xj), and the moment corrections on both sides.
            ReactionAtSup(i) = xi(i) + xj(i) + Reaction_No_CancelL(i) + Reaction_No_CancelR(i)
        Next i
        'dx
        For i = 0 To Lowest_Tie
            ' The sign is reversed when the reaction is stored per node, which is the form the
            ' shear routine reads.
            ReactionSups(iTiedowns(i)) = -ReactionAtSup(i)
        Next i
        'guarda reaction
        RedistributeSharedReactions(iSP, MySP, ReactionAtSup)

        ' Only indexes up to NTS are placed, so the stem-point node, which has no support, gets no
        ' recorded reaction. Its reaction is used by the passive toe check instead.
        For i = 0 To NTS
            Call Place_SupportReaction(MyN, MySP(iSP(i)), MyW.S, ReactionAtSup(i), DR_Side, Windex, OptRecordXML, MyXML, FSeffectActions, MyWi, DS.ProjectInfo)
        Next i

        ' Order matters: shear uses the node reactions, moment uses the shear, and the wall EI is
        ' set from the moment.
        Place_Shear(MyN, MyW, VI_rshape, VJ_rSHAPE, VI_lshape, VJ_lSHAPE, Q_L_total, ReactionSups, MyWi)
        Place_Moment(MyN, MyW, M_rshape, VI_rshape, VJ_rSHAPE, VI_lshape, VJ_lSHAPE, Q_L_total, MyWi)
        SetUpWallEI(MyW, MyN, M_rshape, MyU, DS, DS.GetWallSection(Windex, P3), DS.UseRT_Wall(Windex), Windex, P3)


        If Not FixAtTop Then
            'Do free body diagrams once along the bottom
            If (iSTEMinc + 1) < MyW.Nd Then
                VJ_lSHAPE(iSTEMinc) = 0
                VJ_rSHAPE(iSTEMinc) = 0
                'Get DJ for cantilever set up!!!
                For i = iSTEMinc + 1 To MyW.Nd
                    VI_lshape(i) = 0
                    VJ_lSHAPE(i) = 0
                    VI_rshape(i) = 0
                    VJ_rSHAPE(i) = 0
                    Q_L_total(i) = 0
                    M_rshape(i) = 0
                Next i
            End If
            Place_CantSlope(MyN, MyW, WallTheta_R, M_rshape, VI_rshape, VJ_rSHAPE, VI_lshape, VJ_lSHAPE, Q_L_total, DS.ProjectInfo, MyWi)
            Place_CantDeflections(MyN, MyW, DX_cantilever, Theta_cantilever, WallTheta_R, M_rshape, VI_rshape, VJ_rSHAPE, VI_lshape, VJ_lSHAPE, Q_L_total, DS.ProjectInfo, MyWi)
            ' With zero targets, each call shifts and tilts the deflections so both named nodes
            ' end at zero. The shift is also applied to all nodes above. The calls run bottom span
            ' first, so every support ends with zero deflection.
            Reallign_DX(MyN, MyW, iSTEMinc, iTiedowns(NTS), DX_cantilever, 0, 0, False, True, False)
            'Set the dx of the exposed portion.
            For i = NTS To 1 Step -1
                Reallign_DX(MyN, MyW, iTiedowns(i), iTiedowns(i - 1), DX_cantilever, 0, 0, False, True, False)
            Next i
        Else
            Place_CantSlope(MyN, MyW, WallTheta_R, M_rshape, VI_rshape, VJ_rSHAPE, VI_lshape, VJ_lSHAPE, Q_L_total, DS.ProjectInfo, MyWi)
            Place_CantDeflections(MyN, MyW, DX_cantilever, Theta_cantilever, WallTheta_R, M_rshape, VI_rshape, VJ_rSHAPE, VI_lshape, VJ_lSHAPE, Q_L_total, DS.ProjectInfo, MyWi)
            Reallign_DX(MyN, MyW, iTiedowns(Lowest_Tie), iTiedowns(NTS - 1), DX_cantilever, 0, 0, False, True, True)
            If NTS - 1 > 1 Then
                For i = NTS - 1 To 1 Step -1
                    Try
                        Reallign_DX(MyN, MyW, iTiedowns(i), iTiedowns(i - 1), DX_cantilever, 0, 0, False, True, False)
                    Catch ex As Exception
                        MsgBox(ex.ToString)
                    End Try
                Next i
            End If
        End If
        'IS and FS ar calculated according to the fixity point!
        'Now check for overturning!
        Try
            Dim YisFS As Double
            If MyST.Use_FS_ROT = True Then
                MyST.ToeFSrot = FS_Toe_MULTI(MyN, MyW, MyST, DR_Side, iTiedowns(NTS), Q_L_total, MyW.EL(MyW.iExc(MyN)), YisFS, TempUserCode.S(SoilCase1).F_WaterDR, TempUserCode.S(SoilCase1).F_WaterRES, UseNetWater, MyST.ToeFSrot_Mdr, MyST.ToeFSrot_Mres, 0, EchoString, MySpaceS, OptRecordXML, MyXML, AllowCohesion, MyWi, DS.ProjectInfo)
            End If
            If Not FixAtTop Then 'if not fixed at top calculate the pas!!!!!!
                If MyST.Use_FS_PAS = True Then
                    MyST.ToeFSpas = FS_Toe_MULTI_PAS(MyN, MyW, MyST, DR_Side, iTiedowns(NTS), Q_L_total, MyW.EL(MyW.iExc(MyN)), ReactionAtSup(Lowest_Tie), iTiedowns(Lowest_Tie), YbaseToe, TempUserCode.S(SoilCase1).F_WaterDR, TempUserCode.S(SoilCase1).F_WaterRES, UseNetWater, MyST.ToeFSpas_Fdr, MyST.ToeFSpas_Fres, EchoString, MySpaceS, OptRecordXML, MyXML, AllowCohesion, 0, MyWi, DS.ProjectInfo)
                End If
            Else 'solve pas by balance
                If MyST.Use_FS_PAS = True Then
                    ' Int applies to the sum, and CInt then rounds the half to even. For example,
                    ' 30 + 15 gives 22.5, which becomes node 22.
                    i = CInt(Int(iTiedowns(NTS) + MyW.iExc(MyN)) / 2)
                    MyST.ToeFSpas = FS_Toe_MULTI_PAS(MyN, MyW, MyST, DR_Side, iTiedowns(NTS), Q_L_total, MyW.EL(MyW.iExc(MyN)), 0, i, YbaseToe, TempUserCode.S(SoilCase1).F_WaterDR, TempUserCode.S(SoilCase1).F_WaterRES, UseNetWater, MyST.ToeFSpas_Fdr, MyST.ToeFSpas_Fres, EchoString, MySpaceS, OptRecordXML, MyXML, AllowCohesion, 0, MyWi, DS.ProjectInfo) 'need to adjust for fixed condition at T vs 0
                End If
            End If
            ' When neither check is enabled, ToeFS and ReqToe keep the values they already had.
            If MyST.Use_FS_PAS = True And MyST.Use_FS_ROT = True Then
                MyST.ToeFS = Math.Min(MyST.ToeFSpas, MyST.ToeFSrot)
                MyST.ReqToe = Math.Max(YbaseToe, YisFS)
            End If
            If MyST.Use_FS_PAS = True And MyST.Use_FS_ROT = False Then
                MyST.ToeFS = MyST.ToeFSpas
                MyST.ReqToe = YbaseToe
            End If
            If MyST.Use_FS_PAS = False And MyST.Use_FS_ROT = True Then
                MyST.ToeFS = MyST.ToeFSrot
                MyST.ReqToe = YisFS
            End If

            If MyST.ToeFS < 1 Then
                MyST.HasFailed = True
            Else
                MyST.HasFailed = False
            End If
        Catch ex As Exception
            ' Any error during the toe checks marks the stage as failed, with FS set to 1.
            MyST.ToeFS = 1
            MyST.HasFailed = True
        End Try

        'need to set top and bottom values to zero and check for interpolation error
        If Not FixAtTop Then
            ' Moment and end shear are forced to zero from the lowest support node to the base,
            ' and start shear from the node after it.
            Set_Value(0, iTiedowns(Lowest_Tie), MyW.Nd, M_rshape)
            Set_Value(0, iTiedowns(Lowest_Tie), MyW.Nd, VJ_rSHAPE)
            Try
                Set_Value(0, iTiedowns(Lowest_Tie) + 1, MyW.Nd, VI_rshape)
            Catch ex As Exception
            End Try
            'Redefine shape and DX below bottom tieback
        End If 'what if slope increase after 
        ' Results are stored in column MyN, one column per stage.
        For i = 0 To MyW.Nd
            MyW.VI(i, MyN) = VI_rshape(i)
            MyW.VJ(i, MyN) = VJ_rSHAPE(i)
            MyW.M(i, MyN) = M_rshape(i)
            MyW.dx(i, MyN) = DX_cantilever(i)
        Next i

    End Sub
    Public Sub CALC_WallDX(MyN As Integer, ByRef MyW As MOD_WallTemplate.WallResults, ByRef wt() As Double, ByRef wb() As Double, ByRef QL() As Double, ByRef VI() As Double, ByRef VJ() As Double, ByRef M1() As Double, BaseD As Double, ByRef DX() As Double, iST As Integer)
        'convert to shape function to calculate Dx and resitant moments for tieback determination.
        Dim i As Integer
        Dim slopeD_LB As Double, EI_ft As Double, dtheta As Double, FIXED_Base_Moment As Double, Dh As Double, a1 As Double, q0 As Double, q1 As Double
        Dim a0, DCalculated, a, b
        Dim DModeled As Double
        ' Integrates upward from node iST to the top, starting from the DX(iST) passed in. Values
        ' are in feet until they are multiplied by 12.
        For i = iST To 1 Step -1
            Dh = MyW.EL(i - 1) - MyW.EL(i)

            q0 = wt(i)  'convert to fit program
            q1 = wb(i - 1)
            a1 = (q0 - q1) / Dh
            a0 = -VJ(i)   'multiply by factor from first given shape function
            DCalculated = MyW.M(i - 1, MyN) - MyW.M(i, MyN) _
                - (q1 * Dh ^ 2 / 2 + a1 * Dh ^ 3 / 6 + a0 * Dh)
            a = 0 'loading is excluded
            b = 0 'loading is excluded
            DModeled = DCalculated + (q1 * Dh ^ 2 / 2 + a1 * Dh ^ 3 / 6 + a0 * Dh) 'Model of the M(i-1)
            FIXED_Base_Moment = M1(i - 1)
            ' Dividing by 144 (12 squared) puts EI in foot-squared units to match the element
            ' lengths.
            EI_ft = MyW.EI(i, MyN) / 144
            dtheta = ((q1 * Dh ^ 4 / 24) + a1 * Dh ^ 5 / 120 + a0 * Dh ^ 3 / 6 + DCalculated * Dh ^ 2 / 2 + a * Dh + b) / EI_ft

            FIXED_Base_Moment = (M1(i - 1) - M1(i)) / Dh
            slopeD_LB = (M1(i) * Dh ^ 2 / 2 + FIXED_Base_Moment * Dh ^ 3 / 6.0) / EI_ft
            'need to adjust back to D-LB, assuming wt is at D-LB coordinates!!!
            DX(i - 1) = DX(i) + dtheta
        Next i
        For i = iST To 0 Step -1
            DX(i) = DX(i) * 12 'convert to inches
        Next i
        ' Nodes below iST get zero deflection; an index past the array end is ignored.
        For i = iST + 1 To MyW.Nd
            Try
                DX(i) = 0
            Catch ex As Exception
            End Try
        Next i
    End Sub

    ''' <summary>
    ''' Shifts DX so node iBOT equals DxB, then removes a linear tilt about iBOT. With DxB = DxT =
    ''' 0, both iBOT and iTOP end at zero. The flags choose whether nodes above iTOP and below iBOT
    ''' move with the span.
    ''' </summary>
    Public Sub Reallign_DX(MyN As Integer, ByRef MyW As MOD_WallTemplate.WallResults, iBOT As Integer, iTOP As Integer, ByRef DX() As Double, DxB As Double, DxT As Double, UseCons_DXbelowIst As Boolean, IncludeAboveItop As Boolean, IncludeBelowBot As Boolean)
        ' Equal nodes would make the tilt divide by zero.
        If iBOT = iTOP Then Exit Sub

        Dim i As Integer
        Dim Da As Double, ms As Double
        Da = DX(iBOT) - DxB
        If IncludeAboveItop And iTOP > 0 Then
            For i = iTOP - 1 To 0 Step -1
                DX(i) = DX(i) - Da
            Next i
        End If
        If IncludeBelowBot And iBOT < MyW.Nd Then
            For i = iBOT + 1 To MyW.Nd
                DX(i) = DX(i) - Da
            Next i
        End If
        ' iTOP has the smaller index, so the span is walked from iBOT upward in elevation.
        For i = iBOT To iTOP Step -1
            DX(i) = DX(i) - Da
        Next i
        'for all those in between adjust tipwise, 
        ms = (DX(iTOP) - DxT - DX(iBOT)) / (MyW.EL(iTOP) - MyW.EL(iBOT))
        For i = iBOT To iTOP Step -1
            DX(i) = DX(i) - ms * (MyW.EL(i) - MyW.EL(iBOT))
        Next i
        If IncludeAboveItop And iTOP > 0 Then
            For i = iTOP - 1 To 0 Step -1
                DX(i) = DX(i) - ms * (MyW.EL(i) - MyW.EL(iBOT))
            Next i
        End If
        If IncludeBelowBot And iBOT < MyW.Nd Then
            For i = iBOT + 1 To MyW.Nd
                DX(i) = DX(i) - ms * (MyW.EL(i) - MyW.EL(iBOT))
            Next i
        End If

        ' This replaces every value from iBOT down to the base with the constant DxB.
        If UseCons_DXbelowIst Then
            For i = iBOT To MyW.Nd
                DX(i) = DxB
            Next i
        End If

    End Sub

End Module
