Imports System.Math

Partial Module MOD_DeepCalculator

    Public Sub Multi_DistributeF(ByRef MyN As Integer, ByRef MyST As Stage, ByRef MySP As List(Of Support), ByRef MyW As WallResults, _
                                     ByRef MyGWT As GroundWaterStageData, ByVal DR_Side As Integer, ByRef MyL As List(Of LineLoad), ByVal Windex As Integer, _
                                     ByRef DS As DesignSection, ByRef MyB As Boring, ByRef TempUserCode As General_SoilCode, _
                                     ByRef SoilCase1 As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, _
                                     ByRef EchoString As String, ByRef MySpaceS As String, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result, ByVal FSeffectActions As Double, ByRef MySoils() As MODsoils.Soil, ByRef MyWi As WallInstance, byref P3 as Project3D_Deep)
        Dim i, m, j, i_Exc, N_SP(), I_sp_array_Index(), NtSup_SP(), Ntribut_elevation() As Integer
        Dim j_Exc, N_SP_array(), NSP_end As Integer
        Dim N_SP_matrix(,) As Double
        Dim NsupportsOnWall As Integer, Ntper_support As Integer
        Dim EL_exc As Double, TempVal As Double, Va1 As Double
        Dim Freact_array() As Double, Freact_subgrade As Double
        Dim S_text As String
        Dim Index_Ntper_support As Integer
        Dim ForceSign As Double
        Dim USE_NWM, useTotalStress As Boolean
        Dim MRes As MOD_ToeBaseResistance.ToeBaseResistanceCalculator
        Dim Exc_ToeRes As Double

        EchoString = EchoString & vbNewLine & MySpaceS & "* Support reactions calculated with tributary area method." & vbNewLine
        ' -1 means no support has been collected yet. It ends as the last valid index.
        NSP_end = -1
        ' useTotalStress stays False unless UndrainedAnalysis is 3.
        If MyST.UndrainedAnalysis = 3 Then useTotalStress = True
        If OptRecordXML = True Then
            MyXML.Add_SimpleText(" ")
            MyXML.Add_SimpleText("Calculate support reactions using tributary area method for stage: " & MyST.Name)
        End If
        ' Every segment force is divided by the value returned for the wall's inclination.
        ForceSign = 1.0# / ReturnWallInclinedCosSine(MyWi)

        For i = 0 To MySP.Count - 1
            If MySP(i).IsActive(MyN) Then 'Only for active support
                If MySP(i).WallIndex = Windex Or MySP(i).WallIndexEnd = Windex Then 'Only for support on current wall
                    ' The test is strict, so a support exactly at excavation level gets no
                    ' tributary zone and is left out.
                    If MySP(i).Z > MyW.EL(MyW.iExc(MyN)) Then 'support is above excavation level
                        'It is active at this stage. (It has trib. area)
                        NSP_end = NSP_end + 1
                        ReDim Preserve I_sp_array_Index(NSP_end)
                        'If it is active! We can find the wall index also.
                        ReDim Preserve N_SP_array(NSP_end)
                        I_sp_array_Index(NSP_end) = Find_iAtEL(MyW, MySP(i).Z)
                        'This is the matrix of EL-InputIndex. Every row contains the wall index at EL_sp of this row.
                        EL_exc = MyW.EL(I_sp_array_Index(NSP_end))
                        N_SP_array(NSP_end) = i
                        S_text = S_text & i & " ," & I_sp_array_Index(NSP_end) & vbNewLine
                    End If
                End If
            End If
        Next

        ReDim N_SP(NSP_end)
        For i = 0 To NSP_end
            N_SP(i) = I_sp_array_Index(i)
        Next

        ' Removes repeated wall node indices so each node appears once. After each removal the
        ' scan restarts from the top, and the first occurrence is the one kept.
        Loop1:
        j_Exc = N_SP.GetUpperBound(0)
        For i = 0 To j_Exc - 1
            For m = i + 1 To j_Exc
                If N_SP(i) = N_SP(m) Then
                    For j = m To j_Exc - 1
                        N_SP(j) = N_SP(j + 1)
                    Next
                    ReDim Preserve N_SP(j_Exc - 1)
                    GoTo Loop1
                End If
            Next m
        Next
        j_Exc = N_SP.GetUpperBound(0)
        'Find the number of supports assigned to each element.
        ReDim NtSup_SP(j_Exc)
        For i = 0 To j_Exc
            ' Starts at -1, so after counting it holds the number of extra supports sharing the
            ' node, and 0 means a single support. It stays -1 everywhere when no node is shared.
            NtSup_SP(i) = -1
        Next
        'Here we make a loop for how many supports we have in one element
        If j_Exc < NSP_end Then
            For i = 0 To j_Exc
                'Number of supports of each element.
                For m = 0 To NSP_end
                    If N_SP(i) = I_sp_array_Index(m) Then NtSup_SP(i) += 1
                Next
            Next i

            Ntper_support = 0

            For i = 0 To j_Exc
                If NtSup_SP(i) > Ntper_support Then
                    Ntper_support = NtSup_SP(i)
                End If
            Next

            ' Each row holds the support list indices that share one node, with column 0 the first
            ' one found. The array is Double, so entries are read back through CInt.
            ReDim N_SP_matrix(j_Exc, Ntper_support)

            For i = 0 To j_Exc
                m = 0
                For j = 0 To NSP_end
                    If N_SP(i) = I_sp_array_Index(j) Then
                        N_SP_matrix(i, m) = N_SP_array(j)
                        m += 1
                    End If
                Next
            Next
            ' From here on the arrays keep one entry per node, pointing at the first support
            ' there. The other supports at that node are placed from N_SP_matrix further down.
            ReDim I_sp_array_Index(j_Exc)
            ReDim N_SP_array(j_Exc)
            For i = 0 To j_Exc
                I_sp_array_Index(i) = N_SP(i)
                N_SP_array(i) = CInt(N_SP_matrix(i, 0))
            Next
            NSP_end = j_Exc
        End If
        'Re-arragement of support elevations and indicies from bottom to top
        For i = 0 To NSP_end
            For j = i To NSP_end
                ' Sorts ascending by wall node index and moves the support list index along with
                ' it, so each pair stays matched. After this the last entry is the support with
                ' the largest node index.
                If I_sp_array_Index(i) > I_sp_array_Index(j) Then
                    j_Exc = I_sp_array_Index(i)
                    m = N_SP_array(i)
                    I_sp_array_Index(i) = I_sp_array_Index(j)
                    N_SP_array(i) = N_SP_array(j)
                    I_sp_array_Index(j) = j_Exc
                    N_SP_array(j) = m
                End If

            Next
        Next
        'In case we have more than one support on the wall, find the middle point between excavation and each support
        ReDim Ntribut_elevation(NSP_end + 1)
        Ntribut_elevation(0) = 0
        For i = 0 To NSP_end - 1
            ' Zone boundaries are the node indices midway between neighbouring supports. The
            ' Double result is rounded into an Integer with banker's rounding: nodes 4 and 9 give
            ' 6.5, stored as 6, while nodes 5 and 10 give 7.5, stored as 8.
            Ntribut_elevation(i + 1) = ((I_sp_array_Index(i) + I_sp_array_Index(i + 1)) / 2)
            EchoString = EchoString & MySpaceS & "* support " & i & " tributary elevations and area taken from El.top= " & Round(MyW.EL(Ntribut_elevation(i)), 3) & " to El.bot= " & Round(MyW.EL(Ntribut_elevation(i + 1)), 3) & vbNewLine

            If OptRecordXML = True Then
                MyXML.Add_SimpleText("Support " & i & " tributary area from EL.top= " & Round(MyW.EL(Ntribut_elevation(i)), 3) & " to EL.bottom= " & Round(MyW.EL(Ntribut_elevation(i + 1)), 3))
            End If
        Next
        'Looking for tributary load for the the lowest support to the excavation
        'The solution is modified for the situtation that elevations of excavation and the toe become very close
        Ntribut_elevation(NSP_end + 1) = ((I_sp_array_Index(NSP_end) + MyW.iExc(MyN)) / 2)

        ' Ntribut_elevation(NSP_end + 1), set just above, ends the lowest support's zone midway
        ' between its node and the excavation node, with the same rounding as the other
        ' boundaries.
        If NSP_end > 0 Then
            i = NSP_end
            EchoString = EchoString & MySpaceS & "* support " & i & " tributary elevations and area taken from El.top= " & Round(MyW.EL(Ntribut_elevation(i)), 3) & " to El.bot= " & Round(MyW.EL(Ntribut_elevation(i + 1)), 3) & vbNewLine

            If OptRecordXML = True Then
                MyXML.Add_SimpleText("Support " & i & " tributary area from EL.top= " & Round(MyW.EL(Ntribut_elevation(i)), 3) & " to EL.bottom= " & Round(MyW.EL(Ntribut_elevation(i + 1)), 3))
            End If
        End If

        EchoString = EchoString & MySpaceS & "* For load below lowest support to excavation base El.top= " & Round(MyW.EL(Ntribut_elevation(NSP_end + 1)), 3) & " to El.excavation = " & Round(MyW.EL(MyW.iExc(MyN)), 3) & vbNewLine
        If OptRecordXML = True Then
            MyXML.Add_SimpleText("Load below lowest support to excavation base taken from El.top= " & Round(MyW.EL(Ntribut_elevation(NSP_end + 1)), 3) & " to El.excavation = " & Round(MyW.EL(MyW.iExc(MyN)), 3))
        End If
        For i = 0 To NSP_end + 1
            TempVal = MyW.EL(Ntribut_elevation(i))
        Next

        ReDim Freact_array(NSP_end)
        'Find the total tributary load of support's
        For i = 0 To NSP_end
            i_Exc = Ntribut_elevation(i)
            ' Stops one node above the next boundary because each step spans nodes j and j+1, so
            ' no segment is summed into two adjacent zones.
            j_Exc = Ntribut_elevation(i + 1) - 1
            'Please don't change the structure of this part of the code it is used for fNumProc=1 and it is sensitive and dependent to other sections of code

            For j = i_Exc To j_Exc 'This loop is added because of using numerical protection
                'Right and left sides are caculated here excluding loads and residual water pressure.
                If DR_Side = -1 Then TempVal = 0.5 * ForceSign * (MyW.EL(j) - MyW.EL(j + 1)) * (MyW.EQI(j + 1, MyN) + MyW.EQJ(j, MyN) + MyW.SpLJ(j).R(MyN) + MyW.WpresL(j, MyN) - MyW.WpresR(j, MyN) + MyW.QpresJ(j, MyN) * (-DR_Side) + MyW.SpLI(j + 1).R(MyN) + MyW.WpresL(j + 1, MyN) - MyW.WpresR(j + 1, MyN) + MyW.QpresI(j + 1, MyN) * (-DR_Side))
                ' Trapezoid over one segment: half the height difference times the sum of the
                ' pressures at both ends. The side is picked by DR_Side, and the other side's
                ' water pressure is subtracted. With ForceSign 1, EL 10 to 9 and end pressures 20
                ' and 30 give 0.5 * 1 * 50 = 25 per unit length.
                If DR_Side = 1 Then TempVal = 0.5 * ForceSign * (MyW.EL(j) - MyW.EL(j + 1)) * (MyW.EQI(j + 1, MyN) + MyW.EQJ(j, MyN) + MyW.SpRJ(j).R(MyN) + MyW.WpresR(j, MyN) - MyW.WpresL(j, MyN) + MyW.QpresJ(j, MyN) * (-DR_Side) + MyW.SpRI(j + 1).R(MyN) + MyW.WpresR(j + 1, MyN) - MyW.WpresL(j + 1, MyN) + MyW.QpresI(j + 1, MyN) * (-DR_Side))
                Freact_array(i) += TempVal
            Next
        Next

        ' Same trapezoid sum, run from the lowest support's lower zone boundary down to the
        ' excavation node.
        For j = Ntribut_elevation(NSP_end + 1) To MyW.iExc(MyN) - 1
            If DR_Side = -1 Then TempVal = 0.5 * ForceSign * (MyW.EL(j) - MyW.EL(j + 1)) * (MyW.EQI(j + 1, MyN) + MyW.EQJ(j, MyN) + MyW.SpLJ(j).R(MyN) + MyW.WpresL(j, MyN) - MyW.WpresR(j, MyN) + MyW.QpresJ(j, MyN) * (-DR_Side) + MyW.SpLI(j + 1).R(MyN) + MyW.WpresL(j + 1, MyN) - MyW.WpresR(j + 1, MyN) + MyW.QpresI(j + 1, MyN) * (-DR_Side))
            If DR_Side = 1 Then TempVal = 0.5 * ForceSign * (MyW.EL(j) - MyW.EL(j + 1)) * (MyW.EQI(j + 1, MyN) + MyW.EQJ(j, MyN) + MyW.SpRJ(j).R(MyN) + MyW.WpresR(j, MyN) - MyW.WpresL(j, MyN) + MyW.QpresJ(j, MyN) * (-DR_Side) + MyW.SpRI(j + 1).R(MyN) + MyW.WpresR(j + 1, MyN) - MyW.WpresL(j + 1, MyN) + MyW.QpresI(j + 1, MyN) * (-DR_Side))
            Freact_subgrade += TempVal
        Next j
        'At this point we have NtSup_SP which is the number of supports that affect each line element. if this number
        'is one then there is no problem but if it is 2 then the line load that is in the middle of the upper and
        'lower tributary area of these two suports should be divide by 2. we need the load and Z.
        'it is calculated for the above blocks automatically. the second turn over the active soil is mainly for this.
        'any return to calculating the tributry are of each particular element is not reasonable.
        ' We have to go through lineLoads here first one by one and detect if they are active and if so if they are loaded here
        'And if they are loaded here which one is loaded on the top line of support and which one is in the middle of tributary area
        'of two adjacent support the calculated load should be divided by 2. The sloution can be a little time consuming.

        'Consider half of the line load assigned to element boundaries
        Try
            ' An exception anywhere in this block stops the remaining line loads from being added,
            ' but the sums made so far are kept.
            If MyL.Count <> 0 Then
                j_Exc = MyL.Count - 1
                For i = 0 To NSP_end
                    For j = 0 To j_Exc
                        If (MyL(j).IsActive(MyN) And MyL(j).IsOnWall = True) Then
                            If MyL(j).WallIndex = Windex Then
                                If MyL(j).Z(MyN) < MyW.EL(Ntribut_elevation(i)) And MyW.L > MyW.EL(Ntribut_elevation(i + 1)) Then
                                    ' Loads inside the zone are added in full, scaled by the load
                                    ' factor and signed by -DR_Side like the surcharge terms.
                                    Va1 = LoadFactor_LineLoad(MyN, MyL(j), j, DS, MyST, TempUserCode, SoilCase1, EchoString, DR_Side, UseStandardFactorB, StandardFactor, MySpaceS)
                                    Freact_array(i) += MyL(j).Px(MyN) * (-DR_Side) * Va1
                                End If
                            End If
                        End If
                    Next
                Next
                For i = 0 To NSP_end
                    For j = 0 To j_Exc
                        If (MyL(j).IsActive(MyN) And MyL(j).IsOnWall = True) Then
                            If MyL(j).WallIndex = Windex Then
                                ' Boundary loads below are matched with = on Double, so a load
                                ' counts only when its Z equals the node elevation exactly.
                                If i = 0 Then
                                    'LineLoads in the top of the wall
                                    If MyL(j).Z(MyN) = MyW.EL(Ntribut_elevation(0)) Then
                                        Va1 = LoadFactor_LineLoad(MyN, MyL(j), j, DS, MyST, TempUserCode, SoilCase1, EchoString, DR_Side, UseStandardFactorB, StandardFactor, MySpaceS)
                                        Freact_array(i) += (-DR_Side) * MyL(j).Px(MyN) * Va1
                                    End If
                                End If
                                If Ntribut_elevation(i) > 0 And i < NSP_end Then
                                    'LineLoads in the middle top other than the top and bottom lines of the wall
                                    'for all the elements except the top one
                                    If MyL(j).Z(MyN) = MyW.EL(Ntribut_elevation(i)) Then
                                        'Line loads in the top line
                                        Va1 = LoadFactor_LineLoad(MyN, MyL(j), j, DS, MyST, TempUserCode, SoilCase1, EchoString, DR_Side, UseStandardFactorB, StandardFactor, MySpaceS)
                                        ' A load on an interior boundary is split in halves
                                        ' between supports i-1 and i, so in total it is counted
                                        ' once.
                                        Freact_array(i - 1) += (-DR_Side * MyL(j).Px(MyN) / 2 * Va1)
                                        Freact_array(i) += (-DR_Side) * MyL(j).Px(MyN) / 2 * Va1
                                    End If
                                End If
                                If Ntribut_elevation(i) > 0 And i = NSP_end Then 'This for line loads at the bottom of the wall
                                    If MyL(j).Z(MyN) = MyW.EL(Ntribut_elevation(i)) Then
                                        'Line loads in the bottom line of the wall
                                        Va1 = LoadFactor_LineLoad(MyN, MyL(j), j, DS, MyST, TempUserCode, SoilCase1, EchoString, DR_Side, UseStandardFactorB, StandardFactor, MySpaceS)
                                        Freact_array(i) += (-DR_Side) * MyL(j).Px(MyN) * Va1
                                    End If
                                End If
                            End If
                        End If
                    Next
                Next
            End If
        Catch ex As Exception

        End Try

        Try
            If MyL.Count <> 0 Then
                j_Exc = MyL.Count - 1
                For j = 0 To j_Exc
                    If (MyL(j).IsActive(MyN) And MyL(j).IsOnWall = True) Then
                        If MyL(j).WallIndex = Windex Then
                            ' Line loads below the lowest support's zone go to the subgrade sum.
                            If MyL(j).Z(MyN) < MyW.EL(Ntribut_elevation(NSP_end + 1)) And MyW.L >= MyW.EL(I_sp_array_Index(NSP_end)) Then
                                Va1 = LoadFactor_LineLoad(MyN, MyL(j), j, DS, MyST, TempUserCode, SoilCase1, EchoString, DR_Side, UseStandardFactorB, StandardFactor, MySpaceS)
                                'Reaction due to line load below the lowest support
                                Freact_subgrade += MyL(j).Px(MyN) * (-DR_Side) * Va1

                            End If
                        End If
                    End If
                Next
            End If
        Catch ex As Exception

        End Try

        If OptRecordXML = True Then
            MyXML.Add_SimpleEqual("Horizontal wall spacing S", "wall", Round(MyW.S, 3), P3.GeneralInfo.UnitL)
        End If
        For i = 0 To NSP_end
            If OptRecordXML = True Then
                MyXML.Add_SimpleEqual("Tributary load for support " & i & " F", "h.trib1." & i, Round(Freact_array(i), P3.GeneralInfo.RoundF), P3.GeneralInfo.UnitF & " per " & P3.GeneralInfo.UnitL)
            End If
            ' Values so far are per unit length of wall, and multiplying by the spacing gives the
            ' force per support. For example, 25 per unit length with S = 2.5 gives 62.5.
            Freact_array(i) *= MyW.S
            If OptRecordXML = True Then
                MyXML.Add_TwoParameterMultiply("Tributary load for support " & i & " F", "h.trib." & i, "F", "h.trib1." & i, "S", "wall", Round(Freact_array(i), P3.GeneralInfo.RoundF), P3.GeneralInfo.UnitF)
            End If
        Next

        If OptRecordXML = True Then
            ' Here i is NSP_end + 1, left over from the loop above, so the label and key carry
            ' that number.
            MyXML.Add_SimpleEqual("Tributary load to be applied on subgrade " & i & " F", "h.bot1." & i, Round(Freact_subgrade, P3.GeneralInfo.RoundF), P3.GeneralInfo.UnitF & " per " & P3.GeneralInfo.UnitL)
        End If
        Freact_subgrade *= MyW.S
        If OptRecordXML = True Then
            MyXML.Add_TwoParameterMultiply("Tributary load to be applied on subgrade " & i & " F", "h.bot." & i, "F", "h.bot1." & i, "S", "wall", Round(Freact_subgrade, P3.GeneralInfo.RoundF), P3.GeneralInfo.UnitF)
        End If
        ' Runs on the spacing-scaled values, before the side sign is applied below.
        RedistributeSharedReactions(N_SP_array, MySP, Freact_array)

        'Deploy the F of each support
        For i = 0 To NSP_end
            If DR_Side <> 0 Then
                ' Flips the sign by side: with DR_Side = 1 a positive sum becomes negative, and
                ' with -1 it stays positive. DR_Side = 0 leaves the value unchanged.
                Freact_array(i) = (-Freact_array(i)) * DR_Side
            End If
            Call Place_SupportReaction(MyN, MySP(N_SP_array(i)), MyW.S, Freact_array(i), DR_Side, Windex, OptRecordXML, MyXML, FSeffectActions, MyWi, DS.ProjectInfo)
        Next

        'Check if more than one support was located on an element.

        j = N_SP.GetUpperBound(0)
        NSP_end = -1
        ' Counts active supports on every wall and at every level, not only the ones gathered
        ' above, and compares that count with the number of distinct nodes.
        NsupportsOnWall = MySP.Count - 1
        For i = 0 To NsupportsOnWall
            If MySP(i).IsActive(MyN) Then
                NSP_end = NSP_end + 1
            End If
        Next

        If NSP_end > j Then
            For i = 0 To j
                EL_exc = MyW.EL(I_sp_array_Index(i))
                ' Places an equal share on every support at a shared node, and m = 0 is the same
                ' support already placed in the loop above. Three supports (NtSup_SP = 2) with F =
                ' 90 give 30 each. When NtSup_SP is -1 this loop does not run, so N_SP_matrix is
                ' not read.
                i_Exc = Array.IndexOf(N_SP, I_sp_array_Index(i))
                For m = 0 To NtSup_SP(i_Exc)
                    TempVal = Freact_array(i) / (NtSup_SP(i_Exc) + 1)
                    If OptRecordXML = True Then
                        If NtSup_SP(i_Exc) > 0 Then
                            MyXML.Add_SimpleText(CStr((NtSup_SP(i_Exc) + 1)) & " active supports are encountered at EL. " & Round(MyW.EL(I_sp_array_Index(i)), 3) & " " & P3.GeneralInfo.UnitL)
                            MyXML.Add_TwoParameterFraction("Tributary load per support F", "h.trib." & N_SP_matrix(i_Exc, m), Round(Freact_array(i), P3.GeneralInfo.RoundF), "", CStr(NtSup_SP(i_Exc) + 1), "", Round(TempVal, P3.GeneralInfo.RoundF), P3.GeneralInfo.UnitF)
                        End If
                    End If
                    Call Place_SupportReaction(MyN, MySP(CInt(N_SP_matrix(i_Exc, m))), MyW.S, TempVal, DR_Side, Windex, OptRecordXML, MyXML, FSeffectActions, MyWi, DS.ProjectInfo)
                Next
            Next
        End If

        'Distribution of residual water pressure and total line load at the end of the wall/excavated side
        Try
            If MyST.Use_FS_PAS = True Then
                ' Toe stability is checked only when there is load below the lowest support.
                If Freact_subgrade <> 0 Then
                    Dim QDrop1(MyW.Nd) As Double
                    Index_Ntper_support = I_sp_array_Index.GetUpperBound(0)
                    ' Elevation of the lowest support, which is the last entry after the ascending
                    ' sort.
                    TempVal = MyW.EL(I_sp_array_Index(Index_Ntper_support))

                    USE_NWM = UseNetWaterMethod(MyST, TempUserCode.S(SoilCase1))
                    'Add minimum lineload condition for Toe stability
                    Place_LineLoadQ(MyN, QDrop1, MyW, MyST, MyGWT, MyB, TempVal, DR_Side, Windex, DS, TempUserCode, SoilCase1, UseStandardFactorB, StandardFactor, EchoString, MySpaceS)
                    EchoString = EchoString & MySpaceS & "* Load on subgrade below the lowest support Farea.bottom= " & Round(Freact_subgrade, 3) & vbNewLine
                    If MyST.UseBaseResistanceInToeFS = True Then
                        MRes = New MOD_ToeBaseResistance.ToeBaseResistanceCalculator
                        ' When base resistance is not used, Exc_ToeRes keeps its default of 0.
                        Exc_ToeRes = MRes.BaseResistance(MyN, MyST, MyW, DS, MyB, Windex, MySoils, TempUserCode, MyXML, True, MyWi, P3)
                    End If
                    MyST.ToeFSpas = FS_Toe_MULTI_PAS_DISTRIBUTED(MyN, MyW, MyST, DR_Side, I_sp_array_Index(Index_Ntper_support), QDrop1, EL_exc, Ntribut_elevation(Index_Ntper_support + 1), TempVal, TempUserCode.S(SoilCase1).F_WaterDR, TempUserCode.S(SoilCase1).F_WaterRES, USE_NWM, MyST.ToeFSpas_Fdr, MyST.ToeFSpas_Fres, EchoString, MySpaceS, OptRecordXML, MyXML, useTotalStress, Exc_ToeRes, MyWi, DS.ProjectInfo)
                    ' A negative factor is stored as its magnitude and ReqToe is left unchanged.
                    ' Otherwise ReqToe keeps the larger of its current value and TempVal.
                    If MyST.ToeFSpas < 0 Then
                        MyST.ToeFSpas = Abs(MyST.ToeFSpas)
                    Else
                        MyST.ReqToe = Max(MyST.ReqToe, TempVal)
                    End If
                End If
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Returns the last index filled in N_SP, which is the count minus one, or -1 when no active
    ''' support lies on the wall. N_SP is left as passed in when nothing is found. An exception ends
    ''' the scan and returns what was gathered so far.
    ''' </summary>
    Public Function GetActiveSupportsOnWall(ByRef Windex As Integer, ByRef MyN As Integer, ByRef MySP As List(Of Support), ByRef N_SP() As Integer) As Integer

        Dim i As Integer
        Dim NupdateSpArr As Integer

        NupdateSpArr = -1
        If MySP.Count = 0 Then Return -1
        Try
            For i = 0 To MySP.Count - 1
                If MySP(i).IsActive(MyN) Then
                    If MySP(i).WallIndex = Windex Or MySP(i).WallIndexEnd = Windex Then
                        NupdateSpArr += 1
                        ReDim Preserve N_SP(NupdateSpArr)
                        N_SP(NupdateSpArr) = i
                    End If
                End If
            Next
        Catch ex As Exception

        End Try
        Return NupdateSpArr
    End Function

    Public Function GetActiveSupportsOnWall(ByRef Windex As Integer, ByRef MyN As Integer, ByRef MySP As List(Of Support), ByRef N_SP() As Integer, ByRef OptAboveExc As Boolean, ByRef ELexc As Double) As Integer

        Dim i As Integer
        Dim NupdateSpArr As Integer

        NupdateSpArr = -1
        If MySP Is Nothing Then Return -1
        Try
            For i = 0 To MySP.Count - 1
                If MySP(i).IsActive(MyN) Then
                    If MySP(i).WallIndex = Windex Or MySP(i).WallIndexEnd = Windex Then
                        If OptAboveExc = True Then
                            ' Supports below ELexc are skipped, but one exactly at ELexc is kept,
                            ' unlike the strict test in Multi_DistributeF.
                            If MySP(i).Z < ELexc Then Continue For
                        End If

                        NupdateSpArr += 1
                        ReDim Preserve N_SP(NupdateSpArr)
                        N_SP(NupdateSpArr) = i
                    End If
                End If
            Next
        Catch ex As Exception

        End Try
        Return NupdateSpArr
    End Function

    Public Function GetActiveSupportsOnWall(ByRef Windex As Integer, ByRef MyN As Integer, ByRef MySP As List(Of Support), ByRef N_SP() As Integer, ByRef OptAboveExc As Boolean, ByRef ELexc As Double, ByRef EL_SP() As Double) As Integer

        Dim i As Integer
        Dim NupdateSpArr As Integer

        ' Both output arrays are cleared first, so with no match they come back as Nothing rather
        ' than holding earlier data.
        EL_SP = Nothing
        N_SP = Nothing
        NupdateSpArr = -1
        If MySP.Count = 0 Then Return -1
        Try
            For i = 0 To MySP.Count - 1
                If MySP(i).IsActive(MyN) Then
                    If MySP(i).WallIndex = Windex Or MySP(i).WallIndexEnd = Windex Then
                        If OptAboveExc = True Then
                            If MySP(i).Z < ELexc Then Continue For
                        End If

                        NupdateSpArr += 1
                        ReDim Preserve N_SP(NupdateSpArr)
                        ReDim Preserve EL_SP(NupdateSpArr)
                        N_SP(NupdateSpArr) = i
                        EL_SP(NupdateSpArr) = MySP(i).Z

                    End If
                End If
            Next
        Catch ex As Exception

        End Try
        Return NupdateSpArr
    End Function

End Module
