' Turns numbered load-combination cases into factor pairs, reads one pair per load type, and
' writes soil-code data to XML. SetAASHTOcaseFactors and SetCanadianCaseFactors fill the
' ValMax/ValMin pairs and F_* fields of a SoilCodeCase passed ByRef. Both use the shared helpers
' SetAASHTO_OtherLoads, the two permanent-factor setters and SetAASHTO_TransientLoads. The order
' of those calls matters, because later writes overwrite earlier ones on the same fields.
' SetSoilCaseLoadFactors then reads back an unfavourable and a favourable factor for one load
' type, so a case setter has to run before it to give that combination's values.
' WriteGeneralSoilCodeArrayToXML and WriteGeneralSoilCodeToXML serialise nested arrays, storing
' each count as an upper bound.
Partial Module MOD_SoilCodes
    ''' <summary>
    ''' Writes its result into the ByRef MyFS (taken from a max field) and MyFSfavor (taken from a
    ''' min field). A MyLoadType that no branch matches, such as a negative value, leaves both
    ''' arguments as the caller passed them.
    ''' </summary>
    Public Sub SetSoilCaseLoadFactors(ByRef MyLoadType As Integer, ByRef S As SoilCodeCase, ByRef MyFS As Double, ByRef MyFSfavor As Double)
        ' In simple mode only three sources exist. Types 0 and 3-11 read the F_LP pair, types 1
        ' and 12-26 read the F_LV pair, and type 2 reads F_EQ. Types above 26 match nothing here
        ' and are handled further down.
        If S.UseExtendedAASHTOdefinitions = False Then
            Select Case MyLoadType
                Case 0 ': "Dead Load (DD1 and DD2)"
                    MyFS = S.F_LP
                    MyFSfavor = S.F_LPfavor
                Case 1 ': "Live Load", 
                    MyFS = S.F_LV
                    MyFSfavor = S.F_LVfavor
                Case 2 ': "Earthquake effects (EQ)"
                    MyFS = S.F_EQ
                    ' Earthquake gets no favourable factor in simple mode: it is forced to 0
                    ' instead of being read from S.
                    MyFSfavor = 0
                Case 3 ': "Creep (CR) "
                    MyFS = S.F_LP
                    MyFSfavor = S.F_LPfavor
                Case 4 ': "Downdrag (DD)"
                    MyFS = S.F_LP
                    MyFSfavor = S.F_LPfavor
                Case 5 ': "Locked-in lateral stress (DD1)"
                    MyFS = S.F_LP
                    MyFSfavor = S.F_LPfavor
                Case 6 ': "Earth pressure (EH)"
                    MyFS = S.F_LP
                    MyFSfavor = S.F_LPfavor
                Case 7 ': "Earth surcharge load (ES) "
                    MyFS = S.F_LP
                    MyFSfavor = S.F_LPfavor
                Case 8 ': "Vertical earth pressure load (EV)  "
                    MyFS = S.F_LP
                    MyFSfavor = S.F_LPfavor
                Case 9 ': "Earth pressure parallel to reinforced wall face(E')"
                    MyFS = S.F_LP
                    MyFSfavor = S.F_LPfavor
                Case 10 ': "Post stressing (PS)"
                    MyFS = S.F_LP
                    MyFSfavor = S.F_LPfavor
                Case 11 ': "Shrinkage (SH)"
                    MyFS = S.F_LP
                    MyFSfavor = S.F_LPfavor
                Case 12 ': Braking forces (BR)
                    MyFS = S.F_LV
                    MyFSfavor = S.F_LVfavor
                Case 13 ': Centrifugal forces (CE)
                    MyFS = S.F_LV
                    MyFSfavor = S.F_LVfavor
                Case 14 ': Collision force of a vehicle  (CT)
                    MyFS = S.F_LV
                    MyFSfavor = S.F_LVfavor
                Case 15 ': Collision force of a vessel   (CV)
                    MyFS = S.F_LV
                    MyFSfavor = S.F_LVfavor
                Case 16 ': Friction load (FR)
                    MyFS = S.F_LV
                    MyFSfavor = S.F_LVfavor
                Case 17 ': Effect of creep of coated live load 
                    MyFS = S.F_LV
                    MyFSfavor = S.F_LVfavor
                Case 18 ': Dynamic load allowance (IM)
                    MyFS = S.F_LV
                    MyFSfavor = S.F_LVfavor
                Case 19 ': Longitudinal restraint force (LS)
                    MyFS = S.F_LV
                    MyFSfavor = S.F_LVfavor
                Case 20 ': New : Stream pressure (WA), second element
                    MyFS = S.F_LV
                    MyFSfavor = S.F_LVfavor
                Case 21 ': wave loads (WL)  (new to 2016)
                    MyFS = S.F_LV
                    MyFSfavor = S.F_LVfavor
                Case 22 ': live load surcharge (LS)
                    MyFS = S.F_LV
                    MyFSfavor = S.F_LVfavor
                Case 23 ': Difference in settlement (SE)
                    MyFS = S.F_LV
                    MyFSfavor = S.F_LVfavor
                Case 24 ': Vehicular braking force    (TG)
                    MyFS = S.F_LV
                    MyFSfavor = S.F_LVfavor
                Case 25 ': Temperature gradient effects (TU)
                    MyFS = S.F_LV
                    MyFSfavor = S.F_LVfavor
                Case 26 ': Water load and stream pressure (WA)
                    MyFS = S.F_LV
                    MyFSfavor = S.F_LVfavor
            End Select
        Else
            ' In extended mode each type reads its own FS_* pair. Go by the field each case reads,
            ' not by the label in its comment.
            Select Case MyLoadType
                Case 0 ': "Dead Load (DD1 and DD2)"
                    MyFS = S.FS_DeadLoad.ValMax
                    MyFSfavor = S.FS_DeadLoad.ValMin
                Case 1 ': "Live Load", 
                    MyFS = S.FS_LiveLoad.ValMax
                    MyFSfavor = S.FS_LiveLoad.ValMin
                Case 2 ': "Earthquake effects (EQ)"
                    MyFS = S.FS_EQ.ValMax
                    MyFSfavor = S.FS_EQ.ValMin
                Case 3 ': "Creep (CR) "
                    MyFS = S.FS_CR.ValMax
                    MyFSfavor = S.FS_CR.ValMin
                Case 4 ': "Downdrag (DD)"
                    MyFS = S.FS_DW.ValMax
                    MyFSfavor = S.FS_DW.ValMin
                Case 5 ': "Locked-in lateral stress (DD1)"
                    MyFS = S.FS_DDRAG.ValMax
                    MyFSfavor = S.FS_DDRAG.ValMin
                Case 6 ': "Earth pressure (EH)"
                    MyFS = S.FS_EH.ValMax
                    MyFSfavor = S.FS_EH.ValMin
                Case 7 ': "Earth surcharge load (ES) "
                    MyFS = S.FS_EL.ValMax
                    MyFSfavor = S.FS_EL.ValMin
                Case 8 ': "Vertical earth pressure load (EV)  "
                    MyFS = S.FS_ES.ValMax
                    MyFSfavor = S.FS_ES.ValMin
                Case 9 ': "Earth pressure parallel to reinforced wall face(E')"
                    MyFS = S.FS_EV.ValMax
                    MyFSfavor = S.FS_EV.ValMin
                Case 10 ': "Post stressing (PS)"
                    MyFS = S.FS_PS.ValMax
                    MyFSfavor = S.FS_PS.ValMin
                Case 11 ': "Shrinkage (SH)"
                    MyFS = S.FS_SH.ValMax
                    MyFSfavor = S.FS_SH.ValMin
                Case 12 ': Braking forces (BR)
                    MyFS = S.FS_BR.ValMax
                    MyFSfavor = S.FS_BR.ValMin
                Case 13 ': Centrifugal forces (CE)
                    MyFS = S.FS_CE.ValMax
                    MyFSfavor = S.FS_CE.ValMin
                Case 14 ': Collision force of a vehicle  (CT)
                    MyFS = S.FS_CT.ValMax
                    MyFSfavor = S.FS_CT.ValMin
                Case 15 ': Collision force of a vessel   (CV)
                    MyFS = S.FS_CV.ValMax
                    MyFSfavor = S.FS_CV.ValMin
                Case 16 ': Friction load (FR)
                    MyFS = S.FS_FR.ValMax
                    MyFSfavor = S.FS_FR.ValMin
                Case 17 ': Effect of creep of coated live load 
                    MyFS = S.FS_IC.ValMax
                    MyFSfavor = S.FS_IC.ValMin
                Case 18 ': Dynamic load allowance (IM)
                    MyFS = S.FS_IM.ValMax
                    MyFSfavor = S.FS_IM.ValMin
                Case 19 ': Longitudinal restraint force (LS)
                    MyFS = S.FS_LS.ValMax
                    MyFSfavor = S.FS_LS.ValMin
                ' Case 20 is the only extended-mode case that still reads the simple
                ' F_LV/F_LVfavor pair rather than an FS_* field.
                Case 20 ': New : Stream pressure (WA), second element
                    MyFS = S.F_LV
                    MyFSfavor = S.F_LVfavor
                Case 21 ': wave loads (WL)  (new to 2016)
                    MyFS = S.FS_SE.ValMax
                    MyFSfavor = S.FS_SE.ValMin
                Case 22 ': live load surcharge (LS)
                    MyFS = S.FS_TG.ValMax
                    MyFSfavor = S.FS_TG.ValMin
                Case 23 ': Difference in settlement (SE)
                    MyFS = S.FS_TU.ValMax
                    MyFSfavor = S.FS_TU.ValMin
                Case 24 ': Vehicular braking force    (TG)
                    MyFS = S.FS_WA.ValMax
                    MyFSfavor = S.FS_WA.ValMin
                Case 25 ': Temperature gradient effects (TU)
                    MyFS = S.FS_WL.ValMax
                    MyFSfavor = S.FS_WL.ValMin
                Case 26 ': Water load and stream pressure (WA)
                    MyFS = S.FS_WS.ValMax
                    MyFSfavor = S.FS_WS.ValMin
            End Select

        End If
        ' Runs after either mode block. Types 0-26 never enter here, so their result from above
        ' stands.
        If MyLoadType > 26 Then
            ' With the BS 6349 flag, types 27-39 each read their own pair. A type above 39 matches
            ' no case and keeps the caller's values.
            If S.HasExtendedBS_6349_definitions Then
                Select Case MyLoadType
                    Case 27 ' wind load on structure (WT)"
                        MyFS = S.FS_WT.ValMax
                        MyFSfavor = S.FS_WT.ValMin
                    Case 28
                        MyFS = S.FS_WV.ValMax
                        MyFSfavor = S.FS_WV.ValMin
                    Case 29
                        MyFS = S.FS_FA_T.ValMax
                        MyFSfavor = S.FS_FA_T.ValMin
                    Case 30
                        MyFS = S.FS_FA_C.ValMax
                        MyFSfavor = S.FS_FA_C.ValMin
                    Case 31
                        MyFS = S.FS_FA_L.ValMax
                        MyFSfavor = S.FS_FA_L.ValMin
                    Case 32
                        MyFS = S.FS_FA_B.ValMax
                        MyFSfavor = S.FS_FA_B.ValMin
                    Case 33
                        MyFS = S.FS_BT_D.ValMax
                        MyFSfavor = S.FS_BT_D.ValMin
                    Case 34
                        MyFS = S.FS_MR.ValMax
                        MyFSfavor = S.FS_MR.ValMin
                    Case 35
                        MyFS = S.FS_MR_E.ValMax
                        MyFSfavor = S.FS_MR_E.ValMin
                    Case 36
                        MyFS = S.FS_TH.ValMax
                        MyFSfavor = S.FS_TH.ValMin
                    Case 37
                        MyFS = S.FS_SNOW.ValMax
                        MyFSfavor = S.FS_SNOW.ValMin
                    Case 38
                        MyFS = S.FS_CRANE_LL.ValMax
                        MyFSfavor = S.FS_CRANE_LL.ValMin
                    Case 39
                        MyFS = S.FS_CRANE_DL.ValMax
                        MyFSfavor = S.FS_CRANE_DL.ValMin
                End Select
            Else
                ' Without the BS 6349 flag, every type above 26 first falls back to the live-load
                ' pair of the active mode. For example, type 30 gets FS_LiveLoad in extended mode
                ' or F_LV/F_LVfavor in simple mode.
                If S.UseExtendedAASHTOdefinitions Then
                    MyFS = S.FS_LiveLoad.ValMax
                    MyFSfavor = S.FS_LiveLoad.ValMin
                Else
                    MyFS = S.F_LV
                    MyFSfavor = S.F_LVfavor
                End If
                ' Snow (37) and the two crane types (38, 39) replace that fallback with their own
                ' pairs even when the BS 6349 flag is off.
                Select Case MyLoadType
                    Case 37
                        MyFS = S.FS_SNOW.ValMax
                        MyFSfavor = S.FS_SNOW.ValMin
                    Case 38
                        MyFS = S.FS_CRANE_LL.ValMax
                        MyFSfavor = S.FS_CRANE_LL.ValMin
                    Case 39
                        MyFS = S.FS_CRANE_DL.ValMax
                        MyFSfavor = S.FS_CRANE_DL.ValMin
                End Select
            End If
        End If
    End Sub
    ''' <summary>
    ''' Builds one AASHTO combination in S. It zeroes the miscellaneous loads, applies the
    ''' case-specific overrides, then sets the permanent factors, and finally sets the transient
    ''' factors from ImaxBRAKE/IminBRAKE.
    ''' </summary>
    Public Sub SetAASHTOcaseFactors(ByRef S As SoilCodeCase, ByRef LCASE As Integer) 'LCASE goes from 0 to 13
        'setting the AASHTO FACTORS

        Dim F1 As Double = 1.0#
        ' Stays False for cases 1-7, which therefore get the fixed table values from
        ' SetAASHTO_PermanentFactorsTable3_4_1_2and3.
        Dim permanentToValue As Boolean
        Dim PVAL As Double = 1#
        ' These two become the max/min of every transient pair in SetAASHTO_TransientLoads. The
        ' 1.0 defaults hold only for case 0 and for an LCASE outside 0-13.
        Dim ImaxBRAKE As Double = 1.0#
        Dim IminBRAKE As Double = 1.0#
        ' Zeroes the miscellaneous loads so that only the loads a case raises below are active.
        ' Even after this call, FS_TG.ValMax and FS_WA.ValMin end up at 1.0, because
        ' SetAASHTO_OtherLoads hard-codes them.
        SetAASHTO_OtherLoads(S, 0, 0)
        ' Water (WA) and friction (FR) are put back to 1.0 on both bounds after the zeroing. They
        ' stay at 1.0 for every case except 12 and 13, which zero them again.
        S.FS_WA.ValMax = 1.0#
        S.FS_WA.ValMin = 1.0#
        S.FS_FR.ValMax = 1.0#
        S.FS_FR.ValMin = 1.0#

        ' An LCASE outside 0-13 matches no case. It ends with the table permanent factors,
        ' transient factors of 1.0/1.0, and other loads at zero except WA, FR and TG.ValMax.
        Select Case LCASE
            Case 0
                permanentToValue = True
                PVAL = 1.0#
                ImaxBRAKE = 1.0#
                IminBRAKE = 1.0#
                ' Case 0 is the unfactored combination. Permanent factors are 1.0, transient
                ' factors are 1.0/1.0, and every miscellaneous load is 1.0/1.0.
                SetAASHTO_OtherLoads(S, 1.0#, 1.0#)
            Case 1 'design truck
                ' A transient minimum of 0 means a favourable transient load contributes nothing.
                ' Only the maximum, here 1.75, is applied.
                ImaxBRAKE = 1.75# : IminBRAKE = 0#
            Case 2 ' design lane  
                ImaxBRAKE = 1.35# : IminBRAKE = 0#
            Case 3 ' wind Q40
                ImaxBRAKE = 0.0# : IminBRAKE = 0#
                ' Wind (WS) must be set after the zeroing call above to survive. Only cases 3, 5,
                ' 8 and 11 give it a nonzero maximum: 1.4, 0.4, 0.3 and 0.7 respectively.
                S.FS_WS.ValMax = 1.4#
                S.FS_WS.ValMin = 0.0#
            Case 4 ' wind q40
                ' Case 4 sets no transient and no wind factor, so every transient and
                ' miscellaneous load except WA, FR and TG.ValMax stays at zero.
                ImaxBRAKE = 0.0# : IminBRAKE = 0#

            Case 5 ' wind Q40
                ImaxBRAKE = 1.35# : IminBRAKE = 0#
                S.FS_WS.ValMax = 0.4#
                S.FS_WS.ValMin = 0.0#
            Case 6 'EQ case
                ' Earthquake is active only in case 6; every other case keeps the 0 from the
                ' zeroing call.
                S.FS_EQ.ValMax = 1.0#
                S.FS_EQ.ValMin = 1.0#
            Case 7 ' sliding
                ImaxBRAKE = 0.5# : IminBRAKE = 0#
            Case 8 'construction
                ' Cases 8-13 replace the table with one constant for all permanent loads. That
                ' constant is 1.0 for cases 8-11 and 0.0 for cases 12 and 13.
                permanentToValue = True
                ImaxBRAKE = 1# : IminBRAKE = 0#
                S.FS_WS.ValMax = 0.3#
                S.FS_WS.ValMin = 0.0#
            Case 9 'unconstructed
                permanentToValue = True
                ImaxBRAKE = 1.3# : IminBRAKE = 0#

            Case 10 'unconstructed
                permanentToValue = True
                ImaxBRAKE = 0.8# : IminBRAKE = 0#

            Case 11 ' construction
                permanentToValue = True
                ImaxBRAKE = 0.0# : IminBRAKE = 0#
                S.FS_WS.ValMax = 0.7#
                S.FS_WS.ValMin = 0.0#

            Case 12 ' STRENGTH IV  DEad load
                permanentToValue = True
                ' PVAL 0 zeroes every permanent pair, so only the 1.5 transient maximum and the
                ' other active loads remain. WA and FR are also turned off below.
                PVAL = 0.0# : ImaxBRAKE = 1.5# : IminBRAKE = 0.0#
                S.FS_WA.ValMax = 0.0
                S.FS_WA.ValMin = 0.0
                S.FS_FR.ValMax = 0.0
                S.FS_FR.ValMin = 0.0

            Case 13 ' STRENGTH IV  DEad load
                permanentToValue = True
                PVAL = 0.0# : ImaxBRAKE = 0.75# : IminBRAKE = 0.0#
                S.FS_WA.ValMax = 0.0
                S.FS_WA.ValMin = 0.0
                S.FS_FR.ValMax = 0.0
                S.FS_FR.ValMin = 0.0

        End Select

        ' Exactly one of the two permanent setters runs, so every permanent pair is overwritten on
        ' each call.
        If permanentToValue Then
            SetAASHTO_PermanentfactorsToValue(S, PVAL)
        Else
            SetAASHTO_PermanentFactorsTable3_4_1_2and3(S)
        End If
        ' Runs last, so it overwrites every transient pair, including the BS 6349, snow and crane
        ' entries, with the case's ImaxBRAKE/IminBRAKE.
        SetAASHTO_TransientLoads(S, ImaxBRAKE, IminBRAKE)

    End Sub

    ''' <summary>
    ''' Gives max and min the same value, so favourable and unfavourable permanent loads are
    ''' factored alike. For example, VAL 0 removes all ten permanent loads.
    ''' </summary>
    Public Sub SetAASHTO_PermanentfactorsToValue(ByRef S As SoilCodeCase, ByRef VAL As Double)
        ' + constant factor
        S.FS_DeadLoad.ValMax = VAL : S.FS_DeadLoad.ValMin = VAL
        S.FS_CR.ValMax = VAL : S.FS_CR.ValMin = VAL
        S.FS_DW.ValMax = VAL : S.FS_DW.ValMin = VAL
        S.FS_DDRAG.ValMax = VAL : S.FS_DDRAG.ValMin = VAL
        S.FS_EH.ValMax = VAL : S.FS_EH.ValMin = VAL
        S.FS_EL.ValMax = VAL : S.FS_EL.ValMin = VAL
        S.FS_ES.ValMax = VAL : S.FS_ES.ValMin = VAL
        S.FS_EV.ValMax = VAL : S.FS_EV.ValMin = VAL
        S.FS_PS.ValMax = VAL : S.FS_PS.ValMin = VAL
        S.FS_SH.ValMax = VAL : S.FS_SH.ValMin = VAL
    End Sub
    ''' <summary>
    ''' Fixed table factors, with ValMax at or above ValMin in every pair. For example, dead load is
    ''' 1.25 unfavourable and 0.9 favourable.
    ''' </summary>
    Public Sub SetAASHTO_PermanentFactorsTable3_4_1_2and3(ByRef s As SoilCodeCase)
        'AASHTO table 3.4.1.2 and 3.4.1.3
        s.FS_DeadLoad.ValMax = 1.25 : s.FS_DeadLoad.ValMin = 0.9

        s.FS_CR.ValMax = 1.0 : s.FS_CR.ValMin = 0.0

        s.FS_DW.ValMax = 1.5 : s.FS_DW.ValMin = 0.65

        s.FS_DDRAG.ValMax = 1.4 : s.FS_DDRAG.ValMin = 0.0

        s.FS_EH.ValMax = 1.5 : s.FS_EH.ValMin = 0.9

        s.FS_EL.ValMax = 1.0 : s.FS_EL.ValMin = 1.0

        s.FS_ES.ValMax = 1.5 : s.FS_ES.ValMin = 0.75

        s.FS_EV.ValMax = 1.95 : s.FS_EV.ValMin = 0.9
        'follows Aash st 7th edition 2014 page 30
        s.FS_PS.ValMax = 1.0 : s.FS_PS.ValMin = 1.0
        s.FS_SH.ValMax = 1.0 : s.FS_SH.ValMin = 1.0

    End Sub
    ''' <summary>
    ''' Copies one max/min pair into every transient field listed here. A caller that needs a
    ''' different pair for one of them, such as snow or earthquake, must overwrite it after this
    ''' call.
    ''' </summary>
    Public Sub SetAASHTO_TransientLoads(ByRef s As SoilCodeCase, ByRef f1max As Double, ByRef f1min As Double)
        s.FS_LiveLoad.ValMax = f1max : s.FS_LiveLoad.ValMin = f1min
        s.FS_IM.ValMax = f1max : s.FS_IM.ValMin = f1min
        s.FS_CE.ValMax = f1max : s.FS_CE.ValMin = f1min
        s.FS_BR.ValMax = f1max : s.FS_BR.ValMin = f1min
        s.FS_PL.ValMax = f1max : s.FS_PL.ValMin = f1min
        s.FS_LS.ValMax = f1max : s.FS_LS.ValMin = f1min
        s.FS_WT.ValMax = f1max
        s.FS_WV.ValMax = f1max
        s.FS_FA_T.ValMax = f1max
        s.FS_FA_C.ValMax = f1max
        s.FS_FA_L.ValMax = f1max
        s.FS_FA_B.ValMax = f1max
        s.FS_BT_D.ValMax = f1max
        s.FS_MR.ValMax = f1max
        s.FS_MR_E.ValMax = f1max
        s.FS_TH.ValMax = f1max
        s.FS_WT.ValMin = f1min
        s.FS_WV.ValMin = f1min
        s.FS_FA_T.ValMin = f1min
        s.FS_FA_C.ValMin = f1min
        s.FS_FA_L.ValMin = f1min
        s.FS_FA_B.ValMin = f1min
        s.FS_BT_D.ValMin = f1min
        s.FS_MR.ValMin = f1min
        s.FS_MR_E.ValMin = f1min
        s.FS_TH.ValMin = f1min
        s.FS_SNOW.ValMax = f1max
        s.FS_SNOW.ValMin = f1min
        s.FS_CRANE_DL.ValMax = f1max
        s.FS_CRANE_DL.ValMin = f1min
        s.FS_CRANE_LL.ValMax = f1max
        s.FS_CRANE_LL.ValMin = f1min
    End Sub

    ''' <summary>
    ''' The minimum comes before the maximum in the parameter order. Every call shown passes equal
    ''' values, so the order has no effect there.
    ''' </summary>
    Public Sub SetAASHTO_OtherLoads(ByRef S As SoilCodeCase, ByRef Fmin As Double, ByRef Fmax As Double)
        S.FS_FR.ValMax = Fmax : S.FS_FR.ValMin = Fmin
        S.FS_EQ.ValMax = Fmax : S.FS_EQ.ValMin = Fmin
        S.FS_IC.ValMax = Fmax : S.FS_IC.ValMin = Fmin
        S.FS_CT.ValMax = Fmax : S.FS_CT.ValMin = Fmin
        S.FS_CV.ValMax = Fmax : S.FS_CV.ValMin = Fmin
        S.FS_TU.ValMax = Fmax : S.FS_TU.ValMin = Fmin
        ' FS_TG.ValMax is always 1.0, whatever Fmax is, so a zeroing call does not turn it off.
        S.FS_TG.ValMax = 1.0 : S.FS_TG.ValMin = Fmin
        S.FS_SE.ValMax = Fmax : S.FS_SE.ValMin = Fmin
        ' FS_WA.ValMin is fixed at 1.0, so water keeps a favourable factor of 1 even when Fmin is
        ' 0.
        S.FS_WA.ValMax = Fmax : S.FS_WA.ValMin = 1.0# 'wave always increases risk
        S.FS_WL.ValMax = Fmax : S.FS_WL.ValMin = Fmin
        S.FS_WS.ValMax = Fmax : S.FS_WS.ValMin = Fmin
    End Sub

    ''' <summary>
    ''' Builds one Canadian combination for LCASE 0 or 14-24; any other value keeps the defaults
    ''' declared below. Besides the FS_* pairs, it writes the simple F_* fields and the drive and
    ''' resistance factors, so both modes of SetSoilCaseLoadFactors see this case's values.
    ''' </summary>
    Public Sub SetCanadianCaseFactors(ByRef S As SoilCodeCase, ByRef LCASE As Integer)
        Dim F1 As Double = 1.0#
        Dim permanentToValue As Boolean
        Dim PVAL As Double = 1#
        Dim ImaxBRAKE As Double = 1.0#
        Dim IminBRAKE As Double = 1.0#

        'setting the AASHTO FACTORS
        SetAASHTO_OtherLoads(S, 0, 0) 'others are 0
        ' As in the AASHTO setter, water and friction are restored to 1.0 after the zeroing call.
        S.FS_WA.ValMax = 1.0#
        S.FS_WA.ValMin = 1.0#
        S.FS_FR.ValMax = 1.0#
        S.FS_FR.ValMin = 1.0#

        ' Every combination factor starts at 0, so a load that a case does not mention stays
        ' switched off. Only the driving factors default to 1.5/0.9.
        Dim ImaxCRANE As Double = 0.0
        Dim ImaxPRE_SNOW_ICE_CT As Double = 0.0
        Dim IminPRE_SNOW_ICE_CT As Double = 0.0
        Dim Idrag_ws_LLactive As Double = 0.0
        Dim ImaxSNOW As Double = 0.0
        Dim DRAG_WS_WL As Double = 0.0
        Dim ImaxEQ As Double = 0.0
        Dim ImaxCrane_live As Double = 0.0
        Dim ImaxCraneDL As Double = 0.0
        Dim ImaxCT As Double = 0.0
        Dim ImaxDRIVE As Double = 1.5
        Dim IminDRIVE As Double = 0.9
        ' When False, the crane and CT pairs are not set explicitly. They keep ImaxCRANE/0 from
        ' SetAASHTO_TransientLoads and 0/0 from the zeroing call.
        Dim useCrane As Boolean

        Select Case LCASE
            Case 0
                permanentToValue = True
                PVAL = 1.0#
                ImaxBRAKE = 1.0#
                IminBRAKE = 1.0#
                ' Case 0 is unfactored, as in the AASHTO setter. Permanent factors are 1,
                ' miscellaneous loads are 1/1, and the driving factors are 1, which makes F_RES
                ' exactly 1.
                SetAASHTO_OtherLoads(S, 1, 1)
                ImaxDRIVE = 1.0
                IminDRIVE = 1.0
            Case 14 ' STRENGTH 1 GROUP 14a is not avaiable ' check  factors with 18L-03 Tab 16.6.2.1-1
                ' ImaxCRANE stays 0 here, so every transient pair is 0. Only permanent loads act,
                ' at 1.4 on both bounds.
                ImaxBRAKE = 0# : IminBRAKE = 0# : ImaxPRE_SNOW_ICE_CT = 1.4# : IminPRE_SNOW_ICE_CT = 1.4#
            Case 15 ' STRENGTH 2 GROUP14b
                ImaxPRE_SNOW_ICE_CT = 1.25# : IminPRE_SNOW_ICE_CT = 0.9# : Idrag_ws_LLactive = 1.0# : DRAG_WS_WL = 0.4#
            Case 16 ' STRENGTH 3a  GROUP14c
                ImaxPRE_SNOW_ICE_CT = 1.25# : IminPRE_SNOW_ICE_CT = 0.9# : ImaxCRANE = 1.0# : DRAG_WS_WL = 0.4#
            Case 17
                ImaxPRE_SNOW_ICE_CT = 1.25# : IminPRE_SNOW_ICE_CT = 0.9# : ImaxCRANE = 0.5# : Idrag_ws_LLactive = 0.5# : DRAG_WS_WL = 1.4#
            Case 18 'STRENGTH 4 construction
                ImaxPRE_SNOW_ICE_CT = 1.0# : IminPRE_SNOW_ICE_CT = 1.0# : ImaxEQ = 1.0# : ImaxCRANE = 0.5# : Idrag_ws_LLactive = 0.25#
            Case 19 ' design truck
                ImaxBRAKE = 0# : IminBRAKE = 0# : ImaxPRE_SNOW_ICE_CT = 1.25# : IminPRE_SNOW_ICE_CT = 0.9# : ImaxCrane_live = 1.5# : ImaxCRANE = 1.0# : ImaxCraneDL = 0.0# : Idrag_ws_LLactive = 1.0# : DRAG_WS_WL = 0.4#
                useCrane = True
            Case 20 'design tandem
                ImaxPRE_SNOW_ICE_CT = 1.25# : IminPRE_SNOW_ICE_CT = 0.9# : Idrag_ws_LLactive = 1.0# : DRAG_WS_WL = 0.4#
                ' Idrag_ws_LLactive and DRAG_WS_WL are assigned again with the same values. This
                ' case's transient maximum becomes 1.5.
                ImaxCRANE = 1.5# : ImaxCrane_live = 1.0# : ImaxCraneDL = 0.0# : Idrag_ws_LLactive = 1.0# : DRAG_WS_WL = 0.4#
                useCrane = True
            Case 21 'design lane
                ' DRAG_WS_WL is not set, so wind (WS) and WL stay at 0 for this case, while snow
                ' gets 1.5.
                ImaxPRE_SNOW_ICE_CT = 1.25# : IminPRE_SNOW_ICE_CT = 0.9# : ImaxCRANE = 1.0# : ImaxCrane_live = 1.0# : ImaxCRANE = 1.0# : ImaxCraneDL = 0.0# : Idrag_ws_LLactive = 1.5#
                useCrane = True
            Case 22 ' tuck followed by lane
                ImaxPRE_SNOW_ICE_CT = 1.25# : IminPRE_SNOW_ICE_CT = 0.9# : ImaxCRANE = 0.5# : Idrag_ws_LLactive = 0.5# : DRAG_WS_WL = 1.4#
                ImaxCrane_live = 1.0# : ImaxCraneDL = 0.0#
                useCrane = True
            Case 23 ' snow
                ' Only the CT maximum becomes nonzero through useCrane. The crane factors stay 0
                ' because this case does not set ImaxCrane_live or ImaxCraneDL.
                ImaxPRE_SNOW_ICE_CT = 1.25# : IminPRE_SNOW_ICE_CT = 0.9# : ImaxCT = 1.0#
                useCrane = True
            Case 24 'design tuck followed by snow
                ImaxPRE_SNOW_ICE_CT = 1.0# : IminPRE_SNOW_ICE_CT = 1.0# : ImaxEQ = 1.0# : ImaxCrane_live = 0.5# : ImaxCraneDL = 1.0# : Idrag_ws_LLactive = 0.25#
                useCrane = True
        End Select

        ' Only case 0 fixes the permanent factors to a constant. Every other case gets the
        ' explicit permanent values in the If Not block below.
        If permanentToValue Then SetAASHTO_PermanentfactorsToValue(S, PVAL)
        ' active earth pressure
        S.F_DriveEarth = ImaxDRIVE

        ' at rest earth pressure
        S.FS_DriveAtRest = ImaxDRIVE
        ' active earth pressure
        S.FS_DriveActive = ImaxDRIVE
        ' Resistance factor is the inverse of the favourable driving factor, for example 1/0.9 ≈
        ' 1.111, or 1.0 for case 0. IminDRIVE must stay nonzero: Double division by zero gives
        ' Infinity, not an error.
        S.F_RES = 1.0# / IminDRIVE

        ' Water, at-rest, active and F_DriveEarth all share the unfavourable driving factor: 1.5
        ' by default, 1.0 in case 0.
        S.F_WaterDR = ImaxDRIVE ' load factor water
        ' The simple-mode permanent pair equals the dead-load pair set below. For example, case 15
        ' gives F_LP 1.25 and F_LPfavor 0.9.
        S.F_LP = ImaxPRE_SNOW_ICE_CT ' load factor pressure
        S.F_LPfavor = IminPRE_SNOW_ICE_CT ' load factor pressure
        ' The simple-mode live-load maximum equals the transient maximum. Its favourable factor is
        ' always 0, so simple mode never credits a favourable live load.
        S.F_LV = ImaxCRANE

        S.F_LVfavor = 0.0#
        S.UseCustomFS_DriveActive = False
        S.UseCustomFS_DriveAtRest = False  ' this is to force the found to use this value instead to load the value from the book
        S.UseGlobalMultiplierInParatie = True

        ' The permanent maximum and minimum of the case drive dead load and DW, while DDRAG gets
        ' that maximum with a minimum of 0. For example, case 14 gives DeadLoad 1.4/1.4 and DDRAG
        ' 1.4/0.
        If Not permanentToValue Then
            S.FS_DeadLoad.ValMax = ImaxPRE_SNOW_ICE_CT : S.FS_DeadLoad.ValMin = IminPRE_SNOW_ICE_CT
            S.FS_CR.ValMax = 1.0# : S.FS_CR.ValMin = 0.0#
            S.FS_DW.ValMax = ImaxPRE_SNOW_ICE_CT : S.FS_DW.ValMin = IminPRE_SNOW_ICE_CT
            S.FS_DDRAG.ValMax = ImaxPRE_SNOW_ICE_CT : S.FS_DDRAG.ValMin = 0.0#
            ' This EH pair does not last, because the driving factors overwrite EH further down.
            S.FS_EH.ValMax = 1.5 : S.FS_EH.ValMin = 0.9
            S.FS_EL.ValMax = 1.0# : S.FS_EL.ValMin = 1.0#
            S.FS_ES.ValMax = 1.5 : S.FS_ES.ValMin = 0.9
            S.FS_EV.ValMax = 1.5 : S.FS_EV.ValMin = 0.9
            S.FS_PS.ValMax = 1.0# : S.FS_PS.ValMin = 1.0#
            S.FS_SH.ValMax = 1.0# : S.FS_SH.ValMin = 1.0#
        End If
        ' The transient minimum is always 0 here. EQ, snow, WL and WS are written after this call
        ' on purpose, because this call would otherwise leave snow at ImaxCRANE.
        SetAASHTO_TransientLoads(S, ImaxCRANE, 0)
        S.FS_EQ.ValMax = ImaxEQ : S.FS_EQ.ValMin = 0.0# 'now it seems 0 and 1 increases giving the failure mode at the maximum Dragge force in previous configuration it used to give a jump
        S.FS_SNOW.ValMax = Idrag_ws_LLactive : S.FS_SNOW.ValMin = 0.0# ' now it seems 0 and 1 increases giving the failure mode at the maximum Dragge force in previous configuration it used to give a jump
        ' WL and WS share one factor with a minimum of 0. For example, case 17 makes both 1.4, and
        ' cases without DRAG_WS_WL leave both at 0.
        S.FS_WL.ValMax = DRAG_WS_WL : S.FS_WL.ValMin = 0.0#
        S.FS_WS.ValMax = DRAG_WS_WL : S.FS_WS.ValMin = 0.0#

        ' Overrides EH from both the table block and the permanent constant. For example, case 15
        ' ends with EH at 1.5/0.9, and case 0 ends with 1.0/1.0.
        S.FS_EH.ValMax = ImaxDRIVE : S.FS_EH.ValMin = IminDRIVE

        ' Cases 19-24 set the crane and CT pairs directly with minimums of 0. For example, case 19
        ' gives crane live 1.5 and crane dead 0.
        If useCrane Then
            S.FS_CRANE_DL.ValMax = ImaxCraneDL : S.FS_CRANE_DL.ValMin = 0.0#
            S.FS_CRANE_LL.ValMax = ImaxCrane_live : S.FS_CRANE_LL.ValMin = 0.0#
            S.FS_CT.ValMax = ImaxCT : S.FS_CT.ValMin = 0.0#
        End If


    End Sub

    ''' <summary>
    ''' Writes the array as one element. "Number" holds the upper bound, not the count, so a reader
    ''' must add 1: three entries are written as 2.
    ''' </summary>
    Public Sub WriteGeneralSoilCodeArrayToXML(ByRef w As System.Xml.XmlWriter, ByRef G() As General_SoilCode, ByRef GENNAME As String)
        w.WriteStartElement(GENNAME)
        w.WriteAttributeString("ID", "array")
        Dim I As Integer
        Dim N As Integer = -1
        ' A Nothing array and a zero-length array both give -1, and in either case no child
        ' elements are written.
        If G IsNot Nothing Then N = G.GetUpperBound(0)
        w.WriteElementString("Number", CStr(N))

        If N >= 0 Then
            For I = 0 To N
                ' The Integer index is converted to the String ID parameter, so the children get
                ' IDs "0", "1" and so on.
                WriteGeneralSoilCodeToXML(w, G(I), "General_SoilCode", I)
            Next
        End If
        w.WriteEndElement() 'arrayNAME

    End Sub
    ''' <summary>
    ''' Writes the name and mode flags, then three nested lists. Each list stores its upper bound in
    ''' a "Cases" child, and -1 means the array is Nothing or empty.
    ''' </summary>
    Public Sub WriteGeneralSoilCodeToXML(ByRef w As System.Xml.XmlWriter, ByRef S As General_SoilCode, ByRef GENNAME As String, ByRef ID As String)
        Dim I As Integer
        w.WriteStartElement(GENNAME)
        w.WriteAttributeString("ID", ID)
        w.WriteElementString("Name", S.Name)

        ' CStr on a Boolean writes "True" or "False".
        w.WriteElementString("HasAASHTOfefs", CStr(S.HasAASHTOdefs))
        w.WriteElementString("HasGeneralCodeMode", CStr(S.HasGeneralCodeMode))
        w.WriteElementString("GeneralCodeMode", CStr(S.GeneralCodeMode))
        w.WriteStartElement("SoilCodeCases")
        w.WriteAttributeString("ID", "all")
        Dim N As Integer = -1
        If S.S IsNot Nothing Then
            N = S.S.GetUpperBound(0)
        End If
        w.WriteElementString("Cases", CStr(N))
        If N >= 0 Then
            For I = 0 To N
                ' Each soil code case is written by WriteSoilCodeCaseToXML with its array index as
                ' the ID.
                WriteSoilCodeCaseToXML(w, S.S(I), I)
            Next I
        End If
        w.WriteEndElement() 'SoilCodeCases

        N = -1
        If S.PileR IsNot Nothing Then
            N = S.PileR.GetUpperBound(0)
        End If
        w.WriteStartElement("PileResistanceFactorSet")
        w.WriteAttributeString("ID", "all")
        w.WriteElementString("Cases", CStr(N))
        If N >= 0 Then
            For I = 0 To N
                ' Each pile resistance factor set writes its own element through its WriteToXML
                ' method, receiving its index.
                S.PileR(I).WriteToXML(w, I)
            Next I
        End If
        w.WriteEndElement() 'PileResistanceFactorSet

        N = -1
        If S.PileR_AASHTO IsNot Nothing Then
            N = S.PileR_AASHTO.GetUpperBound(0)
        End If

        w.WriteStartElement("PileResistanceFactorSetAASHTO")
        w.WriteAttributeString("ID", "all")
        w.WriteElementString("Cases", CStr(N))
        If N >= 0 Then
            For I = 0 To N
                S.PileR_AASHTO(I).WriteToXML(w, I)
            Next I
        End If
        w.WriteEndElement() 'PileResistanceFactorSetAASHTO


        ' Closes the element opened with GENNAME. Every WriteStartElement in this method is
        ' matched by one WriteEndElement, so the writer's nesting stays balanced for the caller.
        w.WriteEndElement() 'GENNAME



    End Sub

End Module
