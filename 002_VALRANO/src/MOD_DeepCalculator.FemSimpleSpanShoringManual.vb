' Computes one stage's results for a wall treated as a chain of simple spans between its active
' supports. It collects the support nodes and merges supports that share a node, then finds a
' bottom slide node that is either free or fixed. Span end moments come from a moment-distribution
' loop, and support reactions come from span statics: each span's load shared by lever arm, plus
' the couples from its end moments. Shear, moment and deflection profiles are then built node by
' node, optionally adjusted by the Caltrans settings, and written into the wall's per-stage
' arrays. Toe factors of safety are evaluated last and set the stage failure flag, and an
' exception anywhere in the body marks the stage failed with ToeFS = 1.
Imports VALRANO.Mod_Math
Imports VALRANO.MOD_3D_Project

Partial Module MOD_DeepCalculator
    ''' <summary>
    ''' MyN selects the stage, both for the support activity checks and as the column of the wall
    ''' result arrays. DR_Side multiplies moments and displacements so they are compared on one
    ''' side. MyST receives the toe factors, ReqToe and HasFailed.
    ''' </summary>
    Public Sub FEM_Solution_Fixed_SimpleSpanCT_ShoringManual(ByVal MyN As Integer, ByRef MyW As WallResults, ByRef MyST As Stage, ByRef MySP As List(Of Support), ByRef MyGWT As GroundWaterStageData, ByRef MyB As Boring, ByVal DR_Side As Integer, ByVal RS_Side As Integer, ByRef MyU As Integer, ByVal Windex As Integer, ByRef DS As DesignSection, ByRef TempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef EchoString As String, ByRef MySpaceS As String, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result, ByRef NegativeMomentPercent As Double, ByVal FSeffectActions As Double, ByRef MySoils() As Soil, ByRef MyWinst As WallInstance, ByRef P3 As Project3D_Deep)


        Try
            Dim i, j, k As Integer
            Dim xx As Integer = -1
            Dim UseNetWater As Boolean = MOD_Stages.UseNetWaterMethod(MyST, TempUserCode.S(SoilCase1))
            Dim FSrot As Double
            ' The toe factors start at 1000 so a check that is switched off cannot govern. If
            ' neither check runs, ToeFS stays 1000 and the stage is not failed.
            MyST.ToeFSpas = 1000
            MyST.ToeFSrot = 1000
            MyST.ToeFSembed = 1000
            MyST.ToeFS = 1000
            Dim Temp_SP() As Integer
            Dim Temp_El() As Integer
            Dim n_SP As Integer
            Dim m_El As Integer
            Dim Mtemp As Double
            Dim Mslope As Double
            Dim tempM As Double
            ' Gathers each support active in stage MyN whose start or end is on this wall,
            ' skipping those inclined from 80 to 100 degrees inclusive. Temp_El gets the node
            ' Find_iAtEL returns for the support's Z, and Temp_SP gets its MySP index in matching
            ' order. If none qualify, Temp_El is never allocated, so its first use below throws
            ' and the outer handler fails the stage.
            For i = 0 To MySP.Count - 1
                If MySP(i).Angle >= 80 And MySP(i).Angle <= 100 Then Continue For

                If MySP(i).IsActive(MyN) Then
                    If MySP(i).WallIndex = Windex Or MySP(i).WallIndexEnd = Windex Then
                        xx = xx + 1
                        ReDim Preserve Temp_SP(xx), Temp_El(xx)
                        Temp_El(xx) = MOD_Walls.Find_iAtEL(MyW, MySP(i).Z)
                        Mtemp = MyW.EL(Temp_El(xx))
                        Temp_SP(xx) = i
                    End If
                End If
            Next i

            ' tempSPT is a working copy of the support nodes that is reduced to distinct values,
            ' while Temp_El stays intact so it can be matched against it.
            Dim tempSPT(xx) As Integer

            For i = 0 To xx
                tempSPT(i) = Temp_El(i)
            Next i
            ' Each pass removes one duplicate by shifting later entries down and shrinking the
            ' array, then restarts through here1. The loop exits only after a full scan finds no
            ' equal pair; for example, nodes 5, 5, 9 become 5, 9.
            Do
                n_SP = tempSPT.GetUpperBound(0)
                For i = 0 To n_SP - 1
                    For j = i + 1 To n_SP
                        If tempSPT(i) = tempSPT(j) Then
                            For k = j To n_SP - 1
                                tempSPT(k) = tempSPT(k + 1)
                            Next k
                            ReDim Preserve tempSPT(n_SP - 1)
                            GoTo here1
                        End If
                    Next j
                Next i
                Exit Do
here1:
            Loop
            n_SP = tempSPT.GetUpperBound(0)
            ' StSup_Count(i) ends as the number of supports at distinct node i minus one, which is
            ' why it starts at -1: a lone support gives 0.
            Dim StSup_Count(n_SP) As Integer
            For i = 0 To n_SP
                StSup_Count(i) = -1
            Next i
            Dim m_s As Integer
            Dim StSup(,) As Double
            If n_SP < xx Then    'more than 1 support on a line of supports
                ' Builds StSup with one row per distinct node, listing the MySP indices of all
                ' supports there, then cuts Temp_El and Temp_SP to one entry per node, keeping its
                ' first support. Example: nodes 5, 5, 9 with supports 0, 1, 2 give StSup_Count 1,
                ' 0, rows {0, 1} and {2}, Temp_El 5, 9 and Temp_SP 0, 2.
                For i = 0 To n_SP
                    For j = 0 To xx
                        If tempSPT(i) = Temp_El(j) Then StSup_Count(i) = StSup_Count(i) + 1
                    Next j
                Next i
                m_s = 0
                For i = 0 To n_SP
                    If StSup_Count(i) > m_s Then m_s = StSup_Count(i)
                Next i
                ReDim StSup(n_SP, m_s)
                For i = 0 To n_SP
                    j = 0
                    For k = 0 To xx
                        If tempSPT(i) = Temp_El(k) Then
                            StSup(i, j) = Temp_SP(k)
                            j = j + 1
                        End If
                    Next k
                Next i
                ReDim Temp_El(n_SP), Temp_SP(n_SP)
                For i = 0 To n_SP
                    Temp_El(i) = tempSPT(i)
                    Temp_SP(i) = StSup(i, 0)
                Next i
                xx = n_SP
            End If
            ' Exchange sort into ascending node index; Temp_SP is swapped along with Temp_El so
            ' each support stays paired with its node, and the span loops below rely on this
            ' order.
            For i = 0 To xx
                For j = i To xx
                    If Temp_El(i) > Temp_El(j) Then
                        m_El = Temp_El(i)
                        m_s = Temp_SP(i)
                        Temp_El(i) = Temp_El(j)
                        Temp_SP(i) = Temp_SP(j)
                        Temp_El(j) = m_El
                        Temp_SP(j) = m_s
                    End If
                Next j
            Next i
            ' BaseEl is the lower of the last left-surface point and the first right-surface
            ' point, lowered further to ELpass when the wall instance uses it. It is then handed
            ' to the load and pressure routines.
            Dim BaseEl As Double = Math.Min(MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).Y, MyST.SurfaceR(0).Y)
            If MyWinst.UseElPass Then BaseEl = Math.Min(BaseEl, MyWinst.ELpass)
            Dim iSlide As Integer = 0  'this flag is set =1 since bottom reaction will not be needed
            ' Node arrays are sized to the wall's node count so they can be indexed by wall node.
            ' Temp_Q holds the nodal loads from Place_LineLoadQ, and Temp_R holds reactions at
            ' support nodes.
            Dim N = MyW.Nd()
            Dim mVI(N) As Double
            Dim mVJ(N) As Double
            Dim mEA(N) As Double
            Dim mEI(N) As Double
            Dim Temp_Q(N) As Double
            Dim Temp_R(N) As Double
            Dim mM0(N) As Double
            Dim mL(N) As Double
            Dim mX0_old(N) As Double
            Dim mY0_old(N) As Double
            Dim Fixed_at_Slide As Boolean = False
            Place_LineLoadQ(MyN, Temp_Q, MyW, MyST, MyGWT, MyB, BaseEl, DR_Side, Windex, DS, TempUserCode, SoilCase1, UseStandardFactorB, StandardFactor, EchoString, MySpaceS)

            Dim Use_undrained As Boolean = False
            If MyST.UndrainedAnalysis = 3 Then Use_undrained = True
            Place_TotalPres(MyN, MyW, mEA, mEI, BaseEl, DR_Side, TempUserCode.S(SoilCase1).F_WaterDR, TempUserCode.S(SoilCase1).F_WaterRES, UseNetWater, Use_undrained)

            Pass_WL_ToWall(MyW, MyN, mEA, mEI)   'pass to master springs

            For i = 0 To MyW.Nd()
                mEA(i) = Math.Round(mEA(i), 6)
                mEI(i) = Math.Round(mEI(i), 6)
            Next i
            Dim IE = MyW.iExc(MyN)
            Dim Slide_i_El As Integer
            Dim Slide_i As Integer
            ' i_MBot starts from the lowest support node to find the slide node. A negative result
            ' means none was found, and the chain is then treated as fixed at its lowest support.
            Slide_i_El = i_MBot(Temp_El(xx), IE, MyW, Temp_Q, mEA, mEI, 0, DR_Side)
            If Slide_i_El < 0 Then
                Fixed_at_Slide = True
            Else
                ' In the free case, supports whose node lies below the slide node are dropped from
                ' the first such support onward. If even the first support lies below it, xx
                ' becomes -1 and the routine returns without placing anything.
                For i = 0 To xx
                    If Temp_El(i) > Slide_i_El Then
                        xx = i - 1
                        ReDim Preserve Temp_El(xx), Temp_SP(xx)
                        Exit For
                    End If
                Next i
            End If
            If xx < 0 Then Exit Sub
            ' There are three outcomes. A support on the slide node sets iSlide = 1, so the span
            ' loops stop one span earlier. A slide node below the last support is appended as an
            ' extra end node with Temp_SP = -1. A fixed chain ends at its lowest support. The
            ' append does not raise xx, so xx keeps counting real supports while Slide_i indexes
            ' the chain's last node.
            If Temp_El(xx) = Slide_i_El Then
                If Fixed_at_Slide = False Then
                    If Slide_i_El < MyW.Nd() Then
                        Slide_i = xx
                        iSlide = 1
                    End If
                Else
                    Slide_i = xx
                End If
            ElseIf Temp_El(xx) < Slide_i_El And Fixed_at_Slide = False Then
                Slide_i = xx + 1
                ReDim Preserve Temp_El(xx + 1), Temp_SP(xx + 1)
                Temp_El(xx + 1) = Slide_i_El
                Temp_SP(xx + 1) = -1
            End If
            If Fixed_at_Slide = True Then Slide_i = xx
            '-----------now form matrix of slope
            Dim mH(xx) As Double
            ' mH holds span lengths and m1/m2 the distribution factors to the span above and below
            ' each node. M1p and Mfea hold each node's end moment from the span above and below,
            ' Mc1/Mc2 the latest corrections, and Mft/Mfb the carried-over moments.
            Dim m1(Slide_i) As Double
            Dim m2(Slide_i) As Double
            Dim M1p(Slide_i) As Double
            Dim Mfea(Slide_i) As Double
            Dim mYi(Slide_i) As Double
            Dim alpha(Slide_i) As Double
            Dim Mc1(Slide_i) As Double
            Dim Mc2(Slide_i) As Double
            Dim Mft(Slide_i) As Double
            Dim Mfb(Slide_i) As Double
            Dim M3p(Slide_i) As Double
            Dim M3n(Slide_i) As Double
            Dim M2p(Slide_i) As Double
            Dim M2n(Slide_i) As Double
            Dim mYEP(Slide_i) As Double
            For i = 0 To Slide_i
                mYi(i) = MyW.EL(Temp_El(i))
            Next i
            ' Example: node elevations 10, 6 and 1 give span lengths 4 and 5. On an inclined wall
            ' each length is then divided by ReturnWallInclinedCosSine's value.
            For i = 1 To Slide_i
                mH(i - 1) = (mYi(i - 1) - mYi(i))
            Next i

            Dim RSR As Double = 1
            If MyWinst.WallIsInclined Then
                RSR = 1 / ReturnWallInclinedCosSine(MyWinst)
                For i = 1 To Slide_i
                    mH(i - 1) *= RSR
                Next i
            End If

            ' The top node sends its whole unbalance into the span below (m2 = 1), and interior
            ' nodes distribute nothing. In the fixed case the lowest support sends its whole
            ' unbalance into the span above (m1 = 1); a free slide node gets 0 and 0.
            m1(0) = 0
            m2(0) = 1

            For i = 1 To xx
                m1(i) = 0
                m2(i) = 0
            Next i
            If Fixed_at_Slide = True Then
                m1(xx) = 1
                m2(xx) = 0
            Else
                m1(Slide_i) = 0
                m2(Slide_i) = 0
            End If
            ' M1p(0) is the moment of the loads above the top support about that node, and it is
            ' taken as zero if Mtop_about_i throws.
            Try
                M1p(0) = Mtop_about_i(Temp_El(0), 0, MyW, Temp_Q, mEA, mEI, 0, DR_Side, MyWinst)
            Catch ex As Exception
                M1p(0) = 0
            End Try

            'first column
            If Fixed_at_Slide = False Then
                ' Gives the FX_M1 fixed-end moment at the top of each span. If the bound runs one
                ' node past Temp_El, the out-of-range exception sends control to the Catch, which
                ' repeats the loop up to xx - 1.
                Try
                    For i = 0 To xx - iSlide

                        Mfea(i) = FX_M1N(MyN, mEA, mEI, Temp_Q, Temp_El(i), Temp_El(i + 1), MyW)
                        tempM = FX_M1(MyN, mEA, mEI, Temp_Q, Temp_El(i), Temp_El(i + 1), MyW, MyWinst)
                        Mfea(i) = tempM

                    Next i

                Catch ex As Exception
                    For i = 0 To xx - 1
                        Mfea(i) = FX_M1N(MyN, mEA, mEI, Temp_Q, Temp_El(i), Temp_El(i + 1), MyW)
                        tempM = FX_M1(MyN, mEA, mEI, Temp_Q, Temp_El(i), Temp_El(i + 1), MyW, MyWinst)
                        Mfea(i) = tempM
                    Next i
                End Try
            Else 'fixed at slide node
                For i = 0 To xx - 1
                    Mfea(i) = FX_M1N(MyN, mEA, mEI, Temp_Q, Temp_El(i), Temp_El(i + 1), MyW)
                    tempM = FX_M1(MyN, mEA, mEI, Temp_Q, Temp_El(i), Temp_El(i + 1), MyW, MyWinst)
                    Mfea(i) = tempM
                Next i
            End If

            ' A free end carries no moment. In the fixed case the lowest support's lower moment is
            ' the moment of everything below it about that node; if Mbot_about_i throws, that
            ' moment stays zero.
            If Fixed_at_Slide = False Then
                Mfea(Slide_i) = 0  'correct free end mom to zero
            Else
                Try
                    Mfea(Slide_i) = Mbot_about_i(Temp_El(Slide_i), MyW.Nd(), MyW, Temp_Q, mEA, mEI, 0, DR_Side, MyWinst)
                    tempM = Mbot_about_i(Temp_El(Slide_i), MyW.Nd(), MyW, Temp_Q, mEA, mEI, 0, DR_Side, MyWinst)
                Catch ex As Exception

                End Try
            End If

            ' M1p(i) is the FX_M2 fixed-end moment at the bottom of the span above node i. M1p(1)
            ' is then forced to zero, so the first span below the top support is pinned at its
            ' lower end.
            For i = 1 To Slide_i  'BACK CALCULATION
                M1p(i) = FX_M2N(MyN, mEA, mEI, Temp_Q, Temp_El(i - 1), Temp_El(i), MyW)
                tempM = FX_M2(MyN, mEA, mEI, Temp_Q, Temp_El(i - 1), Temp_El(i), MyW)
                M1p(i) = tempM
            Next i
            If Slide_i > 0 Then M1p(1) = 0
            ' First balancing step: at each node the unbalance M1p + Mfea is removed in the
            ' proportions m1 and m2. Example at the top node: a cantilever moment of 12 and a span
            ' moment of -5 give Mslope 7 and Mc2 = -7, so Mfea(0) becomes -12 and balances the
            ' cantilever.
            For i = 0 To Slide_i
                Mslope = M1p(i) + Mfea(i)
                Mc1(i) = -m1(i) * Mslope
                Mc2(i) = -m2(i) * Mslope
                M1p(i) = M1p(i) + Mc1(i)
                Mfea(i) = Mfea(i) + Mc2(i)
            Next i

            If Fixed_at_Slide = False Then
                ' Runs a fixed number of distribution cycles with no convergence test. Each cycle
                ' carries half of every node's last correction to the far end of the adjacent
                ' span, then rebalances the carried moments at each node with m1 and m2.
                For j = 1 To 150
                    For i = 0 To xx - iSlide
                        Mft(i + 1) = Mc2(i) / 2
                        Mfb(i) = Mc1(i + 1) / 2
                        M1p(i + 1) = M1p(i + 1) + Mft(i + 1)
                        Mfea(i) = Mfea(i) + Mfb(i)
                    Next i
                    For i = 0 To Slide_i
                        Mslope = Mft(i) + Mfb(i)
                        Mc1(i) = -m1(i) * Mslope
                        Mc2(i) = -m2(i) * Mslope
                        M1p(i) = M1p(i) + Mc1(i)
                        Mfea(i) = Mfea(i) + Mc2(i)
                    Next i
                Next j
            End If

            If Fixed_at_Slide = True Then
                ' The fixed chain runs 50 cycles over all xx spans, so the lowest support's moment
                ' also carries back up the chain.
                For j = 1 To 50
                    For i = 0 To xx - 1
                        Mft(i + 1) = Mc2(i) / 2
                        Mfb(i) = Mc1(i + 1) / 2
                        M1p(i + 1) = M1p(i + 1) + Mft(i + 1)
                        Mfea(i) = Mfea(i) + Mfb(i)
                    Next i
                    For i = 0 To xx
                        Mslope = Mft(i) + Mfb(i)
                        Mc1(i) = -m1(i) * Mslope
                        Mc2(i) = -m2(i) * Mslope
                        M1p(i) = M1p(i) + Mc1(i)
                        Mfea(i) = Mfea(i) + Mc2(i)
                    Next i
                Next j
            End If

            '-----------------------
            'calculate rotation above each node
            Try
                ' Load above the top support: each wall element adds its trapezoidal pressure
                ' resultant, the average of mEI at node i and mEA at node i+1 times the RSR-scaled
                ' element length, plus its nodal load Temp_Q. When the top support is itself the
                ' free end node, the load at that node is added as well.
                For i = 0 To Temp_El(0) - 1
                    M3p(0) = M3p(0) + (mEI(i) + mEA(i + 1)) * RSR * (MyW.EL(i) - MyW.EL(i + 1)) / 2 + Temp_Q(i)
                Next i
                If Slide_i = 0 And Not Fixed_at_Slide Then M3p(0) = M3p(0) + Temp_Q(Temp_El(0))
            Catch ex As Exception
                M3p(0) = 0
            End Try
            ' With a fixed bottom, all load from the lowest support to the wall tip is summed into
            ' M3n(xx), so that support carries it.
            If Fixed_at_Slide = True Then
                Try
                    For i = Temp_El(xx) To MyW.Nd() - 1
                        M3n(xx) = M3n(xx) + (mEI(i) + mEA(i + 1)) * RSR * (MyW.EL(i) - MyW.EL(i + 1)) / 2 + Temp_Q(i)
                    Next i
                Catch ex As Exception

                End Try
            End If
            ' Simple-span statics: Mtemp is the span's total load and Mslope its moment about the
            ' lower node. The upper node's share is M3n(i-1) = Mslope / span, and the lower node
            ' takes the rest. Example: a load of 20 over a span of 4, with a moment of 30 about
            ' the lower node, gives 7.5 up and 12.5 down.
            For i = 1 To Slide_i
                Mslope = 0
                Mtemp = 0
                For j = Temp_El(i - 1) To Temp_El(i) - 1
                    Mtemp = Mtemp + (mEI(j) + mEA(j + 1)) * RSR * (MyW.EL(j) - MyW.EL(j + 1)) / 2 + Temp_Q(j)
                Next j
                Mslope = Mtop_about_i(Temp_El(i), Temp_El(i - 1), MyW, Temp_Q, mEA, mEI, 0, DR_Side, MyWinst)
                M3n(i - 1) = Mslope / mH(i - 1)
                M3p(i) = Mtemp - M3n(i - 1)
            Next i

            ' In the free case interior end moments are cleared as for pinned spans, leaving only
            ' the top node's moment. Each span's end moments then add a couple Mslope / span,
            ' negative at its upper node and positive at its lower; for example, 12 over a span of
            ' 4 gives -3 and +3. If M1p has no entry xx + 1, the Catch repeats the loop one span
            ' shorter.
            If Fixed_at_Slide = False Then
                For i = 1 To Slide_i
                    M1p(i) = 0
                    Mfea(i) = 0
                Next i

                Try
                    For i = 0 To xx
                        Mslope = Mfea(i) + M1p(i + 1)
                        M2n(i) = -Mslope / mH(i)
                        M2p(i + 1) = Mslope / mH(i)
                    Next i

                Catch ex As Exception
                    For i = 0 To xx - 1
                        Mslope = Mfea(i) + M1p(i + 1)
                        M2n(i) = -Mslope / mH(i)
                        M2p(i + 1) = Mslope / mH(i)
                    Next i
                End Try
            Else 'fixed No short span (M2P(i)=0)
                ' Clearing interior nodes leaves the top balancing moment and the lowest support's
                ' moment M1p(xx) as the only end moments.
                For i = 1 To xx - 1
                    M1p(i) = 0
                    Mfea(i) = 0
                Next i
                For i = 0 To xx - 1
                    Mslope = Mfea(i) + M1p(i + 1)
                    M2n(i) = -Mslope / mH(i)
                    M2p(i + 1) = Mslope / mH(i)
                Next i
            End If
            ' Each node's reaction sums the load shares and moment couples from the spans above
            ' and below it. The top node has no span above, so M2p is left out there, and Temp_R
            ' stores each reaction with the opposite sign.
            For i = 0 To Slide_i
                mYEP(i) = M3p(i) + M3n(i) + M2n(i) + M2p(i)
            Next i
            i = 0
            mYEP(i) = M3p(i) + M3n(i) + M2n(i)
            For i = 0 To Slide_i
                Temp_R(Temp_El(i)) = -mYEP(i)
            Next i
            Dim Supxx As Integer

            '-----------------------
            If xx > 0 Then

                ' Only the top reaction is scaled, and only when there are at least two real
                ' supports; the force is logged before and after.
                If MyST.CALTRANS_Settings.MultiplyTopStrutForce Then
                    MyXML.Add_SimpleText("Top brace-support reaction multiplied by " & Math.Round(MyST.CALTRANS_Settings.mTopStrut, 3) & " per DM7.2-pg 103 suggestions.")
                    MyXML.Add_SimpleEqual("Original support force F", "x", Math.Round(Math.Abs(mYEP(0)), 3), P3.GeneralInfo.UnitF)
                    mYEP(0) *= MyST.CALTRANS_Settings.mTopStrut
                    MyXML.Add_SimpleEqual("Adjusted support force F", "x.adjusted", Math.Round(Math.Abs(mYEP(0)), 3), P3.GeneralInfo.UnitF)
                End If
            End If

            RedistributeSharedReactions(Temp_SP, MySP, mYEP)

            ' The loop stops at xx, so an appended slide node with Temp_SP = -1 is never used as a
            ' MySP index.
            For i = 0 To xx
                Place_SupportReaction(MyN, MySP(Temp_SP(i)), MyW.S, mYEP(i), DR_Side, Windex, OptRecordXML, MyXML, FSeffectActions, MyWinst, DS.ProjectInfo)
            Next i

            Place_Shear(MyN, MyW, mVI, mVJ, mEA, mEI, Temp_Q, Temp_R, MyWinst)

            ' Moments are built from the wall top to the first support, then span by span. The
            ' first-support value is saved in Mslope because building the next span overwrites it,
            ' and each lower support node is reset to zero as a simple-span hinge. All moments are
            ' then negated before the wall section is set up from them.
            Place_MomentFromNodeToNode(MyN, MyW, mM0, mVI, mVJ, mEA, mEI, Temp_Q, 0, Temp_El(0), MyWinst)
            Mslope = mM0(Temp_El(0))
            If Temp_El.GetUpperBound(0) > 0 Then
                Place_MomentFromNodeToNode(MyN, MyW, mM0, mVI, mVJ, mEA, mEI, Temp_Q, Temp_El(0), Temp_El(1), MyWinst)
                mM0(Temp_El(1)) = 0
            End If
            mM0(Temp_El(0)) = Mslope
            If Temp_El.GetUpperBound(0) > 1 Then
                For i = 1 To Temp_El.GetUpperBound(0) - 1
                    Place_MomentFromNodeToNode(MyN, MyW, mM0, mVI, mVJ, mEA, mEI, Temp_Q, Temp_El(i), Temp_El(i + 1), MyWinst)
                    mM0(Temp_El(i + 1)) = 0
                Next i
            End If
            For i = 0 To MyW.EL.GetUpperBound(0)
                mM0(i) = mM0(i) * -1
            Next i
            MOD_Walls.SetUpWallEI(MyW, MyN, mM0, MyU, DS, DS.GetWallSection(Windex, P3), DS.UseRT_Wall(Windex), Windex, P3)

            ' When the slide node is above the last node, the wall below it is emptied in the
            ' arrays (pressures, shears, loads and moments set to zero). Cantilever slopes and
            ' deflections are then integrated with that part unloaded.
            If Fixed_at_Slide = False Then
                If Slide_i_El + 1 < MyW.Nd() Then
                    mEI(Slide_i_El) = 0
                    mVJ(Slide_i_El) = 0
                    For i = Slide_i_El + 1 To MyW.Nd()
                        mEA(i) = 0
                        mEI(i) = 0
                        mVI(i) = 0
                        mVJ(i) = 0
                        Temp_Q(i) = 0
                        mM0(i) = 0
                    Next i
                End If
                Place_CantSlope(MyN, MyW, mL, mM0, mVI, mVJ, mEA, mEI, Temp_Q, DS.ProjectInfo, MyWinst)
                Place_CantDeflections(MyN, MyW, mX0_old, mY0_old, mL, mM0, mVI, mVJ, mEA, mEI, Temp_Q, DS.ProjectInfo, MyWinst)
                Dim DX_Copy() As Double
                Array_Copy(mX0_old, DX_Copy, -1)
                Reallign_DX(MyN, MyW, Slide_i_El, Temp_El(0), mX0_old, 0, 0, False, True, False) 'fix slide to top support node
                Reallign_DX(MyN, MyW, Slide_i_El, Temp_El(xx), mX0_old, 0, 0, False, True, False) 'fix slide to bottom support node

                ' The spans are then realigned between consecutive supports, working upward from
                ' the lowest one.
                For i = xx To 1 Step -1
                    Reallign_DX(MyN, MyW, Temp_El(i), Temp_El(i - 1), mX0_old, 0, 0, False, True, False)
                Next i

                If MyST.CALTRANS_Settings.AssumeNegativeDisplacementAtBase = True Then 'realligns displacements to match Caltrans practice
                    If MyST.CALTRANS_Settings.NegPercentDX <> 0 Then
                        ' maxX starts at 0, so only positive displacements from the lowest support
                        ' to the slide node count; it is then turned by -DR_Side and scaled by
                        ' NegPercentDX. Example: a peak of 0.5 with DR_Side 1 and 10% gives DXf =
                        ' 0.05, passed as DXf and -DXf.
                        Dim maxX As Double
                        For i = Temp_El(xx) To Slide_i_El
                            maxX = Math.Max(maxX, mX0_old(i))
                        Next i
                        maxX *= -DR_Side
                        MyXML.Add_SimpleText("Displacements at bottom span to fixity point realligned to match Caltrans practice")
                        MyXML.Add_SimpleEqual("Original simple max simple span displacement d", "span.simple", Math.Round(Math.Abs(maxX), 3), P3.GeneralInfo.UnitD)
                        Dim DXf As Double = -maxX * MyST.CALTRANS_Settings.NegPercentDX / 100
                        MyXML.Add_TwoParameterMultiply("Negative displacement at fixity point d", "neg", "d", "span.simple", Math.Round(MyST.CALTRANS_Settings.NegPercentDX, 2) & "%", "", Math.Round(Math.Abs(DXf), 3), P3.GeneralInfo.UnitD)
                        Reallign_DX(MyN, MyW, Slide_i_El, Temp_El(xx), mX0_old, DXf, -DXf, False, False, False)
                    End If
                End If
                mVI(Slide_i_El) = 0

                If MyST.CALTRANS_Settings.OptModifyWL2 = False Then

                    Dim WL2(xx) As Double 'simple span max positive moment ft-k
                    Dim WL2_D(xx + 1) As Double

                    ' Working from the bottom span up, WL2 is a span's largest moment on the
                    ' DR_Side sign, floored at zero, with its sign restored. WL2_D sets
                    ' NegativeMomentPercent of it, reversed, at the span's upper support; for
                    ' example, a peak of 100 at 20% gives -20. The first support keeps its actual
                    ' moment, and the lowest end target stays 0.
                    For i = Temp_El.GetUpperBound(0) - 1 To 0 Step -1
                        For j = Temp_El(i + 1) To Temp_El(i) Step -1
                            WL2(i) = Math.Max(mM0(j) * DR_Side, WL2(i))
                        Next j
                        WL2(i) *= DR_Side
                        WL2_D(i) = -MyST.WallBeam_NegativeMomentPercent * WL2(i) / 100
                    Next i
                    WL2_D(0) = mM0(Temp_El(0))
                    Dim P0() As Double
                    Array_Copy(mM0, P0, -1)
                    ' Each span of the working copy P0 is realigned to its end targets and copied
                    ' into mM0 over that span. Its upper node is then reset to zero in P0 before
                    ' the span above is processed.
                    For i = Temp_El.GetUpperBound(0) - 1 To 0 Step -1
                        Reallign_M(MyN, MyW, Temp_El(i + 1), Temp_El(i), P0, WL2_D(i + 1), WL2_D(i))
                        For j = Temp_El(i + 1) To Temp_El(i) Step -1
                            mM0(j) = P0(j)
                        Next j
                        If i > 0 Then P0(Temp_El(i)) = 0
                    Next i
                Else
                    Dim ValBottomVal As Double = 1 / 8
                    ' Rescales wL²/8 span moments to wL²/WLbyVAL. Example: WLbyVAL = 10 gives 8/10
                    ' = 0.8. Only the simple-span part is scaled: the top span keeps the straight
                    ' line of the cantilever moment at the first support, which falls to zero at
                    ' the second.
                    If MyST.CALTRANS_Settings.WLbyVAL > 0 Then ValBottomVal = (1 / MyST.CALTRANS_Settings.WLbyVAL) / ValBottomVal
                    MyXML.Add_SimpleEqual("Simple span moments adjusted by val", "m", Math.Round(ValBottomVal, 4), " ")
                    MyXML.Add_FractionTwoByOne("CALTRANS advanced options M", "span", "w", "", "", "L", "", "2", Math.Round(MyST.CALTRANS_Settings.WLbyVAL, 3), "", "", " adjusted simple span bending", "")
                    ' Example: with ValBottomVal 0.8, an upper support moment of -10 and a node
                    ' halfway down the span, a moment of 20 becomes 0.8·20 + 0.2·(-10)·0.5 = 15.
                    For i = Temp_El.GetUpperBound(0) - 1 To 0 Step -1
                        For j = Temp_El(i + 1) To Temp_El(i) Step -1
                            mM0(j) = ValBottomVal * mM0(j) + (1 - ValBottomVal) * mM0(Temp_El(i)) * (MyW.EL(j) - MyW.EL(Temp_El(i + 1))) / (MyW.EL(Temp_El(i)) - MyW.EL(Temp_El(i + 1)))
                        Next j
                    Next i
                End If

            Else  'fixed no need to realligh. Slide_i= i_bot
                ' In the fixed case the moments below the lowest support are also built from the
                ' wall tip up before slopes and deflections. Spans are then realigned from the
                ' lowest support upward, and a failure in one span is shown without stopping the
                ' others.
                Place_MomentFromNodeToNode(MyN, MyW, mM0, mVI, mVJ, mEA, mEI, Temp_Q, MyW.Nd(), Temp_El(xx), MyWinst)
                Place_CantSlope(MyN, MyW, mL, mM0, mVI, mVJ, mEA, mEI, Temp_Q, DS.ProjectInfo, MyWinst)
                Place_CantDeflections(MyN, MyW, mX0_old, mY0_old, mL, mM0, mVI, mVJ, mEA, mEI, Temp_Q, DS.ProjectInfo, MyWinst)
                If xx > 0 Then Reallign_DX(MyN, MyW, Temp_El(Slide_i), Temp_El(xx - 1), mX0_old, 0, 0, False, True, True)
                If xx - 1 >= 1 Then
                    For i = xx - 1 To 1 Step -1
                        Try
                            Reallign_DX(MyN, MyW, Temp_El(i), Temp_El(i - 1), mX0_old, 0, 0, False, True, False)
                        Catch ex As Exception
                            MsgBox(ex.ToString)
                        End Try

                    Next i
                End If
            End If

            ' FSrot from the base-resistance calculator is passed into both passive toe checks; if
            ' this option is off it stays 0.
            If MyST.UseBaseResistanceInToeFS = True Then
                Dim BRC As New ToeBaseResistanceCalculator
                FSrot = BRC.BaseResistance(MyN, MyST, MyW, DS, MyB, Windex, MySoils, TempUserCode, MyXML, True, MyWinst, P3)
            End If
            '--------------------------

            Try
                If MyST.Use_FS_ROT = True Then MyST.ToeFSrot = FS_Toe_MULTI(MyN, MyW, MyST, DR_Side, Temp_El(xx), Temp_Q, MyW.EL(MyW.iExc(MyN)), Mtemp, TempUserCode.S(SoilCase1).F_WaterDR, TempUserCode.S(SoilCase1).F_WaterRES, UseNetWater, MyST.ToeFSrot_Mdr, MyST.ToeFSrot_Mres, 0, EchoString, MySpaceS, OptRecordXML, MyXML, Use_undrained, MyWinst, DS.ProjectInfo)

                If Not Fixed_at_Slide Then

                    ' In the free case the passive check uses the slide node's reaction and runs
                    ' only when that reaction is nonzero. In the fixed case the total form is used
                    ' about i_el, halfway between the lowest support and the excavation node.
                    ' Example: nodes 10 and 15 give 12.5, stored as the Integer 12, and 11 and 16
                    ' give 13.5, stored as 14.
                    If MyST.Use_FS_PAS = True And mYEP(Slide_i) <> 0 Then
                        MyST.ToeFSpas = FS_Toe_MULTI_PAS(MyN, MyW, MyST, DR_Side, Temp_El(xx), Temp_Q, MyW.EL(MyW.iExc(MyN)), mYEP(Slide_i), Temp_El(Slide_i), Mslope, TempUserCode.S(SoilCase1).F_WaterDR, TempUserCode.S(SoilCase1).F_WaterRES, UseNetWater, MyST.ToeFSpas_Fdr, MyST.ToeFSpas_Fres, EchoString, MySpaceS, OptRecordXML, MyXML, Use_undrained, FSrot, MyWinst, DS.ProjectInfo)
                    End If
                Else
                    If MyST.Use_FS_PAS = True Then
                        Dim i_el As Integer = Int(Temp_El(xx) + MyW.iExc(MyN)) / 2
                        MyST.ToeFSpas = FS_Toe_MULTI_PAS_TOTAL(MyN, MyW, MyST, DR_Side, Temp_El(xx), Temp_Q, MyW.EL(MyW.iExc(MyN)), i_el, Mslope, TempUserCode.S(SoilCase1).F_WaterDR, TempUserCode.S(SoilCase1).F_WaterRES, UseNetWater, MyST.ToeFSpas_Fdr, MyST.ToeFSpas_Fres, EchoString, MySpaceS, OptRecordXML, MyXML, Use_undrained, FSrot, MyWinst, DS.ProjectInfo)
                    End If
                End If

                ' ToeFS takes the smaller result of the checks that ran. ReqToe takes the matching
                ' Mslope or Mtemp, or the larger of the two when both checks ran. A ToeFS below 1
                ' fails the stage, and an exception during the checks sets ToeFS to 1 and fails it
                ' too.
                If MyST.Use_FS_PAS = True And MyST.Use_FS_ROT = True Then
                    MyST.ToeFS = Math.Min(MyST.ToeFSpas, MyST.ToeFSrot)
                    MyST.ReqToe = Math.Max(Mslope, Mtemp)
                End If

                If MyST.Use_FS_PAS = True And MyST.Use_FS_ROT = False Then
                    MyST.ToeFS = MyST.ToeFSpas
                    MyST.ReqToe = Mslope
                End If
                If MyST.Use_FS_PAS = False And MyST.Use_FS_ROT = True Then
                    MyST.ToeFS = MyST.ToeFSrot
                    MyST.ReqToe = Mtemp
                End If
                If MyST.ToeFS < 1 Then
                    MyST.HasFailed = True
                Else
                    MyST.HasFailed = False
                End If

            Catch ex As Exception
                MyST.ToeFS = 1
                MyST.HasFailed = True

            End Try

            ' Behind a free slide node, Set_Value is given the node range from the slide node to
            ' the wall tip with value 0 for moments and shears. The mVI range starts one node
            ' lower, and an exception from it is ignored.
            If Fixed_at_Slide = False Then
                'free end
                Set_Value(0, Temp_El(Slide_i), MyW.Nd(), mM0)
                Set_Value(0, Temp_El(Slide_i), MyW.Nd(), mVJ)
                Try
                    Set_Value(0, Temp_El(Slide_i) + 1, MyW.Nd(), mVI)

                Catch ex As Exception

                End Try
            End If
            ' Copies the node results into stage column MyN of the wall's arrays.
            For i = 0 To MyW.Nd()
                MyW.VI(i, MyN) = mVI(i)
                MyW.VJ(i, MyN) = mVJ(i)
                MyW.M(i, MyN) = mM0(i)
                MyW.dx(i, MyN) = mX0_old(i)
            Next i

            ' When more supports are active in the stage than there are distinct support nodes,
            ' each node's reaction is split evenly among the supports sharing it and placed again;
            ' for example, 30 at a node with two supports gives 15 each. Supxx counts every active
            ' support in MySP, not only those on this wall. Nodes dropped by the slide cut are
            ' missing from Temp_El and skipped through IndexOf.
            n_SP = tempSPT.GetUpperBound(0)
            Supxx = -1
            For i = 0 To MySP.Count - 1
                If MySP(i).IsActive(MyN) Then Supxx = Supxx + 1
            Next i
            If Supxx > n_SP Then
                For i = 0 To n_SP
                    k = Array.IndexOf(Temp_El, tempSPT(i))
                    If k < 0 Then Continue For
                    For j = 0 To StSup_Count(i)
                        Mslope = mYEP(k) / (StSup_Count(i) + 1)
                        Place_SupportReaction(MyN, MySP(StSup(i, j)), MyW.S, Mslope, DR_Side, Windex, OptRecordXML, MyXML, FSeffectActions, MyWinst, DS.ProjectInfo)
                    Next j
                Next i
            End If

        Catch ex As Exception
            ' Any failure in the body fails the stage with ToeFS = 1 and shows the exception text
            ' under the localized caption.
            MyST.ToeFS = 1
            MyST.HasFailed = True
            Dim errorReport As String = ex.ToString
            MsgBox(errorReport, , lstr(5280))
        End Try
    End Sub

End Module
