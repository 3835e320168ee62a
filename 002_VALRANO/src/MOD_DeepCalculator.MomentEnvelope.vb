' Builds per-wall result envelopes and utilization ratios, and gathers wave loads for the
' finite-element analysis. Calculate_Menvelope makes three passes over every stage and element of
' WallResults. The first folds moments, shears, displacements, pressures, hoop forces and service
' stresses into element and stage envelopes. The second divides moments by the left and right
' capacities and the third does the same for shears; both record the governing ratio, element and
' stage before the wall maxima and DS.STRmax are written. GenerateListOfLoadsForWaveAnalysisFEM
' calls GenerateListOfLoadsWaveAnalysisFEM_Base once per wall, which computes wave pressures for
' each qualifying stage before building any surcharge, and rounds the combined list.
Imports VALRANO.MOD_Walls

Partial Module MOD_DeepCalculator
    Partial Public Class DeepCalculator


        ''' <summary>
        ''' Resets every envelope maximum on MyW and re-dimensions its envelope arrays, so each call
        ''' starts from zero. The stage data M, VI, VJ, dx, P, HoopI, HoopJ, FIC, FIS, the
        ''' capacities MultL, MultR, VultL, VultR and StressCheck must already hold values for
        ''' stages 0 To NumberOfStages. StressCheck is only raised or zeroed here, never computed
        ''' from the forces.
        ''' </summary>
        Public Shared Sub Calculate_Menvelope(ByRef MyW As WallResults, ByRef DS As DesignSection, ByRef OptRecordXML As Boolean, ByVal OptCrossCheckMomentWithCombined As Boolean, ByRef ST As List(Of Stage), ByRef Wsec As Wall, ByRef MyScratch As ScratchWriter, ByRef Windex As Integer, ByRef P3 As Project3D_Deep)

            Dim i As Integer
            Dim il As Integer
            Dim NumberOfStages As Integer
            Dim NumberOfNodes As Integer
            Dim NumberOfElements As Integer
            Dim PrintScratch As Boolean = True

            ' Critical moment ratios and where they occur
            Dim MaxRatioML As Double
            Dim MaxRatioMR As Double
            ' McritL and McritR keep the capacity of the element whose ratio governed; the
            ' MaxRatio values start at zero, so a side is recorded only once some ratio on it
            ' exceeds zero.
            Dim McritL As Double
            Dim McritR As Double
            Dim iElemML As Integer
            Dim iStageML As Integer
            Dim iElemMR As Integer
            Dim iStageMR As Integer
            Dim McapL As Double
            Dim McapR As Double

            ' Critical shear ratios and where they occur
            Dim VcritL As Double
            Dim VcritR As Double
            Dim VcapSelL As Double
            Dim VcapSelR As Double
            Dim iElemVL As Integer
            Dim iStageVL As Integer
            Dim iElemVR As Integer
            Dim iStageVR As Integer
            Dim VcapL As Double
            Dim VcapR As Double
            ' Declared outside the loops, these keep their last assigned value from one element to
            ' the next.
            Dim BaselineREDL As Double
            Dim BaselineREDR As Double

            NumberOfNodes = MyW.Nd


            ' Used as the last stage index: every stage loop runs 0 To NumberOfStages inclusive
            ' and the per-stage arrays below are sized to match.
            NumberOfStages = DS.GetNumberOfStages()

            'Calculate envelope of results
            MyW.iMaxN = 0
            MyW.iMaxP = 0
            MyW.MmaxP = 0
            MyW.MmaxN = 0
            MyW.iST_MMaxN = 0
            MyW.iST_MMaxP = 0
            MyW.McapCritL = 0
            MyW.McapCritR = 0
            MyW.VcapCritL = 0
            MyW.VcapCritR = 0
            MyW.VmaxN = 0
            MyW.VmaxP = 0
            MyW.STRmax = 0
            MyW.STRmaxM = 0
            MyW.STRmaxV = 0
            MyW.iST_STRmax = 0
            MyW.iST_STRmaxM = 0
            MyW.iST_STRmaxV = 0
            MyW.i_STRmax = 0
            MyW.i_STRmaxM = 0
            MyW.i_STRmaxV = 0
            MyW.DXmax = 0
            MyW.DXmin = 0
            MyW.iST_DXmax = 0
            MyW.iST_DXmin = 0
            MyW.Pmin = 0
            MyW.Pmax = 0
            MyW.FICmaxENV = 0
            MyW.FISmaxENV = 0

            ' Element arrays take the first bound of M, so they share M's element indices; ReDim
            ' without Preserve fills them with zeros.
            NumberOfElements = MyW.M.GetUpperBound(0)
            ReDim MyW.MenvP(NumberOfElements)
            ReDim MyW.MenvN(NumberOfElements)
            ReDim MyW.VIenvP(NumberOfElements)
            ReDim MyW.VJenvP(NumberOfElements)
            ReDim MyW.VIenvN(NumberOfElements)
            ReDim MyW.VJenvN(NumberOfElements)
            ReDim MyW.DXenvP(NumberOfElements)
            ReDim MyW.DXenvN(NumberOfElements)

            ' Per-stage summaries, indexed 0 To NumberOfStages like the second dimension of M.
            ReDim MyW.MmaxST(NumberOfStages)
            ReDim MyW.MminST(NumberOfStages)
            ReDim MyW.VmaxST(NumberOfStages)
            ReDim MyW.VminST(NumberOfStages)
            ReDim MyW.PmaxST(NumberOfStages)
            ReDim MyW.PminST(NumberOfStages)
            ReDim MyW.HoopMin(NumberOfStages)
            ReDim MyW.HoopMax(NumberOfStages)
            ReDim MyW.HoopMinSigma(NumberOfStages)
            ReDim MyW.HoopMaxSigma(NumberOfStages)
            ReDim MyW.FICmaxST(NumberOfStages)
            ReDim MyW.FISmaxST(NumberOfStages)
            ReDim MyW.STRmaxST(NumberOfStages)
            ReDim MyW.STRmaxMST(NumberOfStages)
            ReDim MyW.STRmaxVST(NumberOfStages)
            ReDim MyW.HoopMax(NumberOfStages)
            ReDim MyW.HoopMin(NumberOfStages)

            ' First pass: envelopes over all stages and elements, regardless of whether the base
            ' wall is active.
            For il = 0 To NumberOfStages

                Dim SkipNodes As Boolean = False

                ' With STAT_Use and springs both on, a stage flagged as failed in Staging(0) is
                ' left out of the element loop; its Pmax, Pmin and scratch lines after the loop
                ' still run but see only the zero-filled stage values.
                If DS.STAT_Use Then
                    If DS.UseSprings And DS.Staging(0).S(il).HasFailed Then
                        SkipNodes = True
                    ElseIf DS.Staging(0).S(il).HasFailed = False Then
                        If DS.UseSprings Then
                            i = i
                        End If
                    End If
                End If

                If Not SkipNodes Then
                    For i = 0 To Math.Min(MyW.M.GetUpperBound(0), MyW.MenvP.GetUpperBound(0))
                        ' Excluded elements skip the moment and shear envelopes, but still feed
                        ' the displacement, pressure, hoop and service stress block further down.
                        If MyW.DoNotUseBaseWall(i, il) = True Then
                        Else


                            Try

                                ' MenvP keeps the largest positive moment per element, and the
                                ' overall peak is stored negated in MmaxN with its element and
                                ' stage: M = 120 gives MenvP = 120 and MmaxN = -120.
                                MyW.MenvP(i) = Math.Max(MyW.MenvP(i), MyW.M(i, il))
                                If MyW.MenvP(i) > Math.Abs(MyW.MmaxN) Then
                                    MyW.iMaxN = i
                                    MyW.MmaxN = -MyW.MenvP(i)
                                    MyW.iST_MMaxN = il
                                End If

                                ' Mirror case: M = -80 gives MenvN = -80 and MmaxP = 80, so MmaxP
                                ' and MmaxN always carry the opposite sign of the moment they
                                ' track.
                                MyW.MenvN(i) = Math.Min(MyW.MenvN(i), MyW.M(i, il))
                                If MyW.MenvN(i) < -MyW.MmaxP Then
                                    MyW.MmaxP = -MyW.MenvN(i)
                                    MyW.iMaxP = i
                                    MyW.iST_MMaxP = il
                                End If

                                MyW.DXenvP(i) = Math.Max(MyW.DXenvP(i), MyW.dx(i, il))
                                MyW.DXenvN(i) = Math.Min(MyW.DXenvN(i), MyW.dx(i, il))


                                ' Per-stage moment extremes use the same reversed sign: MmaxST is
                                ' the largest -M in the stage and MminST the smallest.
                                If MyW.MmaxST(il) < -MyW.M(i, il) Then MyW.MmaxST(il) = -MyW.M(i, il)
                                If MyW.MminST(il) > -MyW.M(i, il) Then MyW.MminST(il) = -MyW.M(i, il)
                                MyW.VIenvP(i) = Math.Max(MyW.VIenvP(i), MyW.VI(i, il))
                                MyW.VJenvP(i) = Math.Max(MyW.VJenvP(i), MyW.VJ(i, il))

                                ' VmaxP collects the largest positive shear at either element end
                                ' over all stages; VmaxN below collects the most negative.
                                If MyW.VmaxP < MyW.VIenvP(i) Or MyW.VmaxP < MyW.VJenvP(i) Then
                                    MyW.VmaxP = Math.Max(MyW.VmaxP, MyW.VJenvP(i))
                                    MyW.VmaxP = Math.Max(MyW.VmaxP, MyW.VIenvP(i))
                                End If

                                MyW.VIenvN(i) = Math.Min(MyW.VIenvN(i), MyW.VI(i, il))
                                MyW.VJenvN(i) = Math.Min(MyW.VJenvN(i), MyW.VJ(i, il))

                                If MyW.VmaxN > MyW.VIenvN(i) Or MyW.VmaxN > MyW.VJenvN(i) Then
                                    MyW.VmaxN = Math.Min(MyW.VmaxN, MyW.VJenvN(i))
                                    MyW.VmaxN = Math.Min(MyW.VmaxN, MyW.VIenvN(i))

                                End If

                                MyW.VmaxST(il) = Math.Max(MyW.VI(i, il), MyW.VmaxST(il))
                                MyW.VmaxST(il) = Math.Max(MyW.VJ(i, il), MyW.VmaxST(il))
                                MyW.VminST(il) = Math.Min(MyW.VI(i, il), MyW.VminST(il))
                                MyW.VminST(il) = Math.Min(MyW.VJ(i, il), MyW.VminST(il))
                            Catch ex As Exception


                                ' A failure is reported per element in a message box and the loop
                                ' carries on with the next element; PrintScratch is always True in
                                ' this method.
                                If PrintScratch = True Then
                                    MsgBox(ex.ToString(), vbOKOnly, lstr(5279))
                                End If

                            End Try
                        End If

                        ' The >= and <= tests let a later stage replace the recorded stage when
                        ' the same extreme value occurs again.
                        Try
                            ' Localize envelope values and stages for the displacements.
                            If MyW.dx(i, il) >= MyW.DXmax Then
                                MyW.DXmax = MyW.dx(i, il)
                                MyW.iST_DXmax = il
                            End If
                            If MyW.dx(i, il) <= MyW.DXmin Then
                                MyW.DXmin = MyW.dx(i, il)
                                MyW.iST_DXmin = il
                            End If


                            MyW.PmaxST(il) = Math.Max(MyW.P(i, il), MyW.PmaxST(il))
                            MyW.PminST(il) = Math.Min(MyW.P(i, il), MyW.PminST(il))


                            MyW.HoopMax(il) = Math.Max(MyW.HoopI(i, il), MyW.HoopMax(il))
                            MyW.HoopMin(il) = Math.Min(MyW.HoopI(i, il), MyW.HoopMin(il))
                            MyW.HoopMax(il) = Math.Max(MyW.HoopJ(i, il), MyW.HoopMax(il))
                            MyW.HoopMin(il) = Math.Min(MyW.HoopJ(i, il), MyW.HoopMin(il))

                            ' Service stresses count only when they exist and the base wall is
                            ' active in this stage; the same test guards the wall envelope after
                            ' the loop.
                            If MyW.ServiceStressesExistB And ST(il).BaseWallIsActive Then
                                MyW.FICmaxST(il) = Math.Max(MyW.FICmaxST(il), MyW.FIC(i, il))
                                MyW.FISmaxST(il) = Math.Max(MyW.FISmaxST(il), MyW.FIS(i, il))
                            End If
                        Catch ex As Exception

                            If PrintScratch = True Then

                                MsgBox(ex.ToString(), vbOKOnly, lstr(5279))


                            End If


                        End Try

                    Next
                End If


                ' Pmax and Pmin are running extremes over stages 0 to il, so the scratch lines
                ' print cumulative values, not the stage's own.
                MyW.Pmax = Math.Max(MyW.Pmax, MyW.PmaxST(il))
                MyW.Pmin = Math.Min(MyW.Pmin, MyW.PminST(il))
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        Stage " & il & " : Pmax = " & MyW.Pmax)
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        Stage " & il & " : Pmin = " & MyW.Pmin)
                If MyW.ServiceStressesExistB And ST(il).BaseWallIsActive Then
                    MyW.FICmaxENV = Math.Max(MyW.FICmaxST(il), MyW.FICmaxENV)
                    MyW.FISmaxENV = Math.Max(MyW.FISmaxST(il), MyW.FISmaxENV)
                End If

                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        Stage " & il & " : Mmax = " & MyW.MmaxST(il))
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        Stage " & il & " : Mmin = " & MyW.MminST(il))
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        Stage " & il & " : Vmax = " & MyW.VmaxST(il))
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        Stage " & il & " : Vmin = " & MyW.VminST(il) & vbNewLine)
            Next il

            i = i
            ' Second pass: moment utilization, only for stages with an active base wall and
            ' elements not excluded.
            For il = 0 To NumberOfStages
                If ST(il).BaseWallIsActive = False Then
                Else
                    For i = 0 To MyW.M.GetUpperBound(0)
                        If MyW.DoNotUseBasewall(i, il) Then
                        Else

                            ' Member forces on either side
                            Dim MP As Double = Math.Max(MyW.M(i, il), 0)
                            ' MP is the positive part of the moment and MN the magnitude of the
                            ' negative part; at most one is nonzero, so positive moments are
                            ' checked against MultL and negative ones against MultR.
                            Dim MN As Double = Math.Max(-MyW.M(i, il), 0)
                            ' Section capacity
                            McapL = MyW.MultL(i, il)
                            McapR = MyW.MultR(i, il)

                            ' Load resistance usage ratios
                            Dim LRedM As Double = 0 'in case there is none, the conditions will have to be "safe". Hence zero.
                            ' Example: M = 150 and McapL = 300 give LRedM = 0.5. A non-positive
                            ' capacity under a nonzero moment forces the ratio to 100 so that it
                            ' governs.
                            If MP <> 0 Then
                                If McapL > 0 Then
                                    LRedM = MP / McapL
                                    ' The check is written to the element's XML record only when
                                    ' OptRecordXML is set.
                                    If OptRecordXML = True Then
                                        With MyW.MyXML(i, il)
                                            .Add_TwoParameterFraction("Left side moment stress check RAT", "ML", Math.Round(MP, 3) & DS.ProjectInfo.UnitM, "", Math.Round(McapL, 3) & P3.GeneralInfo.UnitM, "", Math.Round(LRedM, 3), " ")
                                        End With
                                    End If
                                Else
                                    LRedM = 100
                                End If
                            End If

                            ' Strictly greater, so on ties the first element and stage in loop
                            ' order stays governing.
                            If LRedM > MaxRatioML Then
                                McritL = McapL 'Dieser Widerstand wird voll ausgenutzt
                                MaxRatioML = LRedM
                                iElemML = i
                                iStageML = il
                            End If

                            Dim RRedM As Double = 0
                            If MN <> 0 Then
                                If McapR > 0 Then
                                    RRedM = MN / McapR
                                    If OptRecordXML = True Then
                                        With MyW.MyXML(i, il)
                                            .Add_TwoParameterFraction("Right side moment stress check RAT", "MR", Math.Round(MN, 3) & DS.ProjectInfo.UnitM, "", Math.Round(McapR, 3) & P3.GeneralInfo.UnitM, "", Math.Round(RRedM, 3), " ")
                                        End With
                                    End If
                                Else
                                    RRedM = 100
                                End If
                            End If

                            If RRedM > MaxRatioMR Then
                                McritR = McapR
                                MaxRatioMR = RRedM
                                iElemMR = i
                                iStageMR = il
                            End If


                            Try
                                ' The element's moment ratio is the larger side, and it is zero
                                ' when the moment is zero.
                                MyW.StressCheckM(i, il) = Math.Max(Math.Abs(LRedM), Math.Abs(RRedM))

                                ' With the cross-check option, StressCheck is raised to the
                                ' moment-only ratio where that is larger: combined 0.7 and moment
                                ' 0.85 leave StressCheck = 0.85. A smaller moment ratio never
                                ' lowers it.
                                If OptCrossCheckMomentWithCombined = True Then
                                    If MyW.StressCheckM(i, il) > MyW.StressCheck(i, il) Then
                                        If OptRecordXML = True Then
                                            With MyW.MyXML(i, il)
                                                .Add_SimpleEqual("Combined stress check RAT", "MN", Math.Round(MyW.StressCheck(i, il), 3), " is smaller than moment check alone.")
                                                .Add_SimpleEqual("Set RAT", "MN", Math.Round(MyW.StressCheckM(i, il), 3), " ")
                                            End With
                                        End If
                                        MyW.StressCheck(i, il) = MyW.StressCheckM(i, il)
                                    End If
                                End If
                            Catch ex As Exception
                            End Try

                            Try
                                ' Stage maxima of the moment ratio and of the combined ratio.
                                MyW.STRmaxMST(il) = Math.Max(MyW.STRmaxMST(il), MyW.StressCheckM(i, il))
                            Catch ex As Exception

                            End Try
                            Try
                                MyW.STRmaxST(il) = Math.Max(MyW.STRmaxST(il), MyW.StressCheck(i, il))
                            Catch ex As Exception

                            End Try
                            Try
                                ' Wall-wide combined maximum with its stage and element; strictly
                                ' greater, so the first occurrence is kept.
                                If MyW.StressCheck(i, il) > MyW.STRmax Then
                                    MyW.STRmax = Math.Max(MyW.StressCheck(i, il), MyW.STRmax)
                                    MyW.iST_STRmax = il
                                    MyW.i_STRmax = i
                                End If

                            Catch ex As Exception
                                il = il
                            End Try

                        End If

                    Next
                End If
            Next

            ' The governing moment ratio is the larger side; when both sides are equal the right
            ' side's element and stage are reported, because the test is strictly less-than.
            MyW.STRmaxM = Math.Max(Math.Abs(MaxRatioMR), Math.Abs(MaxRatioML))
            If Math.Abs(MaxRatioMR) < Math.Abs(MaxRatioML) Then
                MyW.iST_STRmaxM = iStageML
                MyW.i_STRmaxM = iElemML
            Else
                MyW.iST_STRmaxM = iStageMR
                MyW.i_STRmaxM = iElemMR
            End If


            ' If no ratio on a side ever exceeded zero, the critical capacity falls back to the
            ' capacity read for the last element of the last active stage.
            If MaxRatioMR = 0 Then McritR = McapR
            If MaxRatioML = 0 Then McritL = McapL
            MyW.McapCritL = McritL
            MyW.McapCritR = McritR
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        Wall Moment Capacity Left: McritL= " & MyW.McapCritL)
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        Wall Moment Capacity Right: McritR= " & MyW.McapCritR)

            'Shear force and capacity

            For il = 0 To NumberOfStages
                ' Third pass: shear utilization, with the same stage and element filters as the
                ' moment pass.
                If ST(il).BaseWallIsActive = False Then
                Else
                    For i = 0 To MyW.M.GetUpperBound(0)
                        If MyW.DoNotUseBasewall(i, il) Then
                        Else

                            'signed shear force
                            Dim VP As Double = Math.Min(MyW.VI(i, il), MyW.VJ(i, il))
                            ' VP becomes the more negative end shear and VN the more positive,
                            ' each clipped to zero when it has the other sign: VI = -40 and VJ =
                            ' 25 give VP = -40 and VN = 25, so both sides are checked for one
                            ' element.
                            Dim VN As Double = Math.Max(MyW.VI(i, il), MyW.VJ(i, il))
                            'return only if signed force is relevant to capacity
                            VP = Math.Min(0, VP)
                            VN = Math.Max(0, VN)

                            ' Math.Min and Math.Max return NaN when either input is NaN; the
                            ' side's shear is then treated as zero and VI is reset to zero if it
                            ' is the NaN value (VJ in the block below).
                            If Double.IsNaN(VP) Then
                                VP = 0
                                If Double.IsNaN(MyW.VI(i, il)) Then MyW.VI(i, il) = 0
                            End If

                            If Double.IsNaN(VN) Then
                                VN = 0
                                If Double.IsNaN(MyW.VJ(i, il)) Then MyW.VJ(i, il) = 0
                            End If

                            VcapL = MyW.VultL(i, il)
                            VcapR = MyW.VultR(i, il)

                            ' Negative shear is checked against VultL and positive shear against
                            ' VultR; Math.Abs removes the sign, so VP = -40 with VcapL = 200 gives
                            ' 0.2, and a zero capacity gives 100.
                            If VP <> 0 Then
                                If VcapL <> 0 Then
                                    BaselineREDL = Math.Abs(VP / VcapL)
                                Else
                                    BaselineREDL = 100
                                End If
                            End If

                            ' Same strict tracking as for moments; VcapSelL records the capacity
                            ' of the governing element.
                            If BaselineREDL > VcritL Then
                                VcapSelL = VcapL 'Dieser Widerstand wird voll ausgenutzt
                                VcritL = BaselineREDL
                                iElemVL = i
                                iStageVL = il
                            End If

                            If VN <> 0 Then
                                If VcapR <> 0 Then
                                    BaselineREDR = Math.Abs(VN / VcapR)
                                Else
                                    BaselineREDR = 100
                                End If
                            End If

                            If BaselineREDR > VcritR Then
                                VcapSelR = VcapR
                                VcritR = BaselineREDR
                                iElemVR = i
                                iStageVR = il
                            End If

                            Try
                                ' A side's ratio is used only when its shear is nonzero in this
                                ' element, so a value kept in BaselineREDL or BaselineREDR from an
                                ' earlier element does not enter StressCheckV.
                                MyW.StressCheckV(i, il) = Math.Max(If(VP <> 0, BaselineREDL, 0), If(VN <> 0, BaselineREDR, 0))
                            Catch ex As Exception
                                ' On failure the element is marked fully used with 100.
                                MyW.StressCheckV(i, il) = 100
                            End Try

                            Try
                                MyW.STRmaxVST(il) = Math.Max(MyW.STRmaxVST(il), MyW.StressCheckV(i, il))
                            Catch ex As Exception

                            End Try

                        End If

                    Next
                End If
            Next

            'Find designated arching if appropriate
            If DS.Staging(Windex).MyWall.UseRT_Wall = True Then
                ' For a strutted RT wall model every moment, shear and combined check and its
                ' stage maxima are zeroed, over each element index of EL and each stage.
                If DS.Staging(Windex).RT_Wal.Type = RT_WALL.wall_solution_type.STRUTTED_MODEL Then
                    For il = 0 To NumberOfStages
                        For i = 0 To MyW.EL.GetUpperBound(0)
                            MyW.StressCheck(i, il) = 0
                            MyW.StressCheckM(i, il) = 0
                            MyW.StressCheckV(i, il) = 0
                        Next
                        MyW.STRmaxVST(il) = 0
                        MyW.STRmaxMST(il) = 0
                        MyW.STRmaxST(il) = 0

                    Next

                    ' STRmaxM set to zero here is what reaches DS.STRmax below; STRmaxV is
                    ' assigned again just after from VcritL and VcritR, whichever branch ran.
                    MyW.STRmax = 0
                    MyW.STRmaxM = 0
                    MyW.STRmaxV = 0

                End If

            Else
                ' The arching check runs only for secant pile walls without reinforcement.
                If Wsec.WallType = E_WallType.SECANT_STC_WALL And Wsec.UseReinforcement = False Then SecantPile_Wall_CheckArching(Wsec, DS, MyW, MyScratch, P3)
            End If

            'Localize Max STRESS w.r.t. shear
            MyW.STRmaxV = Math.Max(Math.Abs(VcritL), Math.Abs(VcritR))
            ' Ties go to the right side, as for moments.
            If Math.Abs(VcritR) < Math.Abs(VcritL) Then
                MyW.iST_STRmaxV = iStageVL
                MyW.i_STRmaxV = iElemVL
            Else
                MyW.iST_STRmaxV = iStageVR
                MyW.i_STRmaxV = iElemVR
            End If

            ' These fallbacks test the last assigned BaselineRED values rather than VcritL and
            ' VcritR; when such a value is zero the selected capacity becomes the last VultL or
            ' VultR read.
            If BaselineREDR = 0 Then VcapSelR = VcapR
            If BaselineREDL = 0 Then VcapSelL = VcapL

            MyW.VcapCritL = VcapSelL
            MyW.VcapCritR = VcapSelR
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        Wall Shear Capacity Left: VcritL= " & MyW.VcapCritL)
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        Wall Shear Capacity Right: VcritR= " & MyW.VcapCritR)

            ' DS.STRmax is only ever raised, so over several walls and calls it keeps the largest
            ' moment ratio; shear and combined ratios are not folded in here.
            DS.STRmax = Math.Max(DS.STRmax, MyW.STRmaxM)

            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        Stress Check: STRmax= " & DS.STRmax & vbNewLine)

            If DS.UseSprings = True Then

            End If



        End Sub



        ''' <summary>
        ''' Gathers the wave surcharges of every wall index 0 To GetNumberOfWalls into one list and
        ''' skips walls that return Nothing. It then rounds X(0), X(1) and Z(0,k), Z(1,k) of each
        ''' load to Approx decimals, for each k in the range of its IsActive array.
        ''' </summary>
        Public Shared Function GenerateListOfLoadsForWaveAnalysisFEM(ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef P3 As Project3D_Deep) As List(Of Surcharge)
            Dim SRL As New List(Of Surcharge)

            Dim Approx As Integer
            Dim ID0 As Integer
            For ID0 = 0 To DS.GetNumberOfWalls

                Dim SRLWALL As List(Of Surcharge)

                ' Each wall is passed its own result set Wres together with its index.
                SRLWALL = GenerateListOfLoadsWaveAnalysisFEM_Base(DS.Staging(ID0).Wres, DS, ID0, tempUserCode, P3)
                If SRLWALL Is Nothing Then

                Else
                    SRL.AddRange(SRLWALL)
                End If
            Next

            Approx = 7

            Dim LIST As Surcharge
            If SRL Is Nothing Then
            Else
                For Each LIST In SRL

                    ' Seven decimals: 2.123456789 becomes 2.1234568.
                    LIST.X(0) = Math.Round(LIST.X(0), Approx)
                    LIST.X(1) = Math.Round(LIST.X(1), Approx)
                    For ID3 As Integer = 0 To LIST.IsActive.GetUpperBound(0)
                        LIST.Z(0, ID3) = Math.Round(LIST.Z(0, ID3), Approx)
                        LIST.Z(1, ID3) = Math.Round(LIST.Z(1, ID3), Approx)
                    Next
                Next
            End If
            Return SRL
        End Function

        ''' <summary>
        ''' Returns the wave surcharges of one wall, or Nothing when no stage has an active wall or
        ''' no surcharge is produced. Wave pressures for the qualifying stages are computed in a
        ''' first loop, and surcharges are built only in the second loop after all of those calls.
        ''' </summary>
        Public Shared Function GenerateListOfLoadsWaveAnalysisFEM_Base(ByRef MyW As WallResults, ByRef DS As DesignSection, ByVal Windex As Integer, ByRef tempUserCode As General_SoilCode, ByRef P3 As Project3D_Deep) As List(Of Surcharge)

            Dim SRL As New List(Of Surcharge)
            Dim DoWaves As Boolean
            Dim NumberOfStages As Integer


            ' With conventional design the pressure loop is skipped, but surcharges are still
            ' collected below when some stage has an active wall.
            If DS.UseConventional = True Then

            Else
                NumberOfStages = DS.GetNumberOfStages()

                For ST As Integer = 0 To NumberOfStages
                    If DS.Staging(Windex).S(ST).AnyWallIsActive = True Then
                        ' A stage qualifies when some wall is active and its wave design method is
                        ' above zero; RT walls also get the computed pressures through
                        ' SetWavePressures.
                        If DS.Staging(Windex).S(ST).WaveSettings.DesignMethod > 0 Then
                            DoWaves = True
                            DS.Staging(Windex).S(ST).WaveSettings.CalculateWavePressures(ST, DS, Windex, DS.Staging(Windex).S(ST).MyXML, MyW, P3)
                            If DS.Staging(Windex).MyWall.UseRT_Wall = True Then

                                DS.Staging(Windex).RT_Wal.SetWavePressures(MyW, ST, DS.Staging(Windex).S(ST), DS)
                            End If

                        End If
                    End If
                Next
            End If
            ' Without a qualifying wave stage the method still continues when any stage has an
            ' active wall, and returns Nothing only when none does.
            If DoWaves = False Then
                'check if stages are at all created by checking all walls and make sure none of them is active in any stage.
                Dim NumberOfFullStages As Integer = DS.GetNumberOfStages()
                For iST As Integer = 0 To NumberOfFullStages
                    If DS.Staging(Windex).S(iST).AnyWallIsActive = True Then
                        DoWaves = True
                        Exit For
                    End If
                Next
                If DoWaves = False Then
                    Return Nothing
                End If
            End If
            'Collect load lists in each stage
            NumberOfStages = DS.GetNumberOfStages()

            ' Second loop: same stage filter as the pressure loop, now producing surcharges.
            For ST As Integer = 0 To NumberOfStages
                If DS.Staging(Windex).S(ST).AnyWallIsActive = True Then
                    If DS.Staging(Windex).S(ST).WaveSettings.DesignMethod > 0 Then
                        ''Iterate all Wall Surcharges From Stage (ST)
                        If DS.Staging(Windex).MyWall.UseRT_Wall = True Then

                            ' RT walls yield one list per RT_Line; other walls yield one list per
                            ' stage from the vertical-wall generator.
                            For Each IRTL As RT_Line In DS.Staging(Windex).RT_Wal.RL

                                Dim SI As List(Of Surcharge) = GenerateWaveLoadsOnWallSideRT(IRTL, ST, NumberOfStages, 1, Windex)

                                If Not SI Is Nothing Then SRL.AddRange(SI)

                            Next

                        Else

                            Dim SI As List(Of Surcharge) = GenerateVerticalWallWaveSurcharges(MyW, ST, DS.Staging(Windex).MyWall, NumberOfStages, DS.Staging(Windex).S(ST), Windex)

                            If Not SI Is Nothing Then SRL.AddRange(SI)


                        End If
                    End If
                End If
            Next

            ' An empty result is returned as Nothing, which the caller skips when it merges the
            ' walls.
            If SRL.Count = 0 Then
                Return Nothing
            End If

            Return SRL
        End Function

    End Class


End Module
