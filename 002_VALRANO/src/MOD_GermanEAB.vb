''' <summary>
''' Adjusts the earth-pressure springs of one wall, on one side, for one stage, following the German
''' E.A.B. approach. Analyze first restores the springs and drives active pressures, either Ka or a
''' value between Ka and K0. It then applies the minimum pressure and minimum spring limits and
''' sends the wall to the soldier-pile branch or the sheet-pile branch by wall type. When the wall
''' has supports, each branch first lays down an apparent pressure diagram, then picks a case from
''' the support count and from how deep the supports sit within the height from the surcharge node
''' to excavation. A case either rescales spring reactions R over parts of that height with
''' MultiplyWallSpringR, or integrates the thrust F already on the wall and places a new envelope
''' whose peak is sized from F. All methods change the shared WallResults arrays in place, and
''' springs and R values are indexed by node and by stage MyN.
''' </summary>
Module MOD_GermanEAB


    Public Class EABmethods
        ''' <summary>
        ''' Runs once per wall, side and stage. The restore comes first because the case methods
        ''' later multiply R in place, so values from an earlier pass would otherwise be scaled
        ''' again. The minimum pressure and spring limits are set before the wall-type branch, so
        ''' they are in place when that branch places apparent pressures and integrates thrust from
        ''' them.
        ''' </summary>
        Public Sub Analyze(ByRef MyW As WallResults, ByRef Windex As Integer, ByRef MySide As Integer, ByRef MyN As Integer, _
                           ByRef DS As DesignSection, ByRef ST As Stage, ByRef tempECHO As String, ByRef UseSingleAlpha As Boolean, _
                           ByRef AlphaSurDR As Double, ByRef MyXML As MyXML_Result, ByRef MySoils() As Soil, ByRef MyWinst As WallInstance, ByRef Soils() As Soil, _
                           ByRef P3 As Project3D_Deep)
            'Reset Springs and Restore original Ka K0
            MOD_DeepCalculator.MODIFY_WALLsprings_ChangeKa(Windex, MyW, MyN, DS.Soil_Changes, ST, DS.ProjectInfo.UnitSystem, MySoils, DS.ProjectInfo, False, MyWinst, 1.0)

            'Modify Springs Ka per E.A.B.
            If ST.Drive_AdaptiveApparent_PressureMethod = 3 Then
                ' Pressure method 3 drives pressures between Ka and K0 using the stage ratio
                ' Drive_KaKoRat; any other method value drives plain Ka.
                Drive_KaKo(MyN, MyW, MySide, ST.Drive_KaKoRat)
            Else
                Drive_Ka(MyN, MyW, MySide)
            End If

            ST.MinPressureOpts.SetMinActivePressures(MyW, MyN, MySide, ST, DS, Windex, -1)
            ST.MinPressureOpts.SetSpringMinR(MyW, MyN, MySide, ST, DS, Windex)

            'Analyze based on Wall Type
            If DS.GetWallSection(Windex, P3).WallType = E_WallType.SoldierPile Then
                Analyze_SoldierPileWall(MyW, Windex, MySide, MyN, DS, ST, tempECHO, UseSingleAlpha, AlphaSurDR, MyXML, Soils)
            Else
                Analyze_SheetPileWall(MyW, Windex, MySide, MyN, DS, ST, tempECHO, UseSingleAlpha, AlphaSurDR, MyXML, Soils)
            End If

        End Sub

#Region "SoldierPile"


        ''' <summary>
        ''' The case methods read LSUP in list order: LSUP(0) is used as the first support and the
        ''' later entries as the lower ones. Apparent pressures are placed before the case dispatch
        ''' because the trapezoidal cases integrate the pressures then on the wall to get F.
        ''' </summary>
        Public Sub Analyze_SoldierPileWall(ByRef MyW As WallResults, ByRef Windex As Integer, ByRef MySide As Integer, ByRef MyN As Integer, _
                               ByRef DS As DesignSection, ByRef ST As Stage, ByRef tempECHO As String, ByRef UseSingleAlpha As Boolean, _
                               ByRef AlphaSurDR As Double, ByRef MyXML As MyXML_Result, ByRef Soils() As Soil)
            'Get List of Supports Attached to wall
            Dim LSUP As New List(Of Integer)
            LSUP = DS.ListOfSupportsAtWall(Windex, MyN, True, True)

            Dim n_sup As Integer = LSUP.Count
            ' With no supports, no apparent diagram is placed, and Case 0 leaves the Ka-driven
            ' springs as they are.
            If n_sup > 0 Then
                If ST.Drive_AdaptiveApparent_PressureMethod = 3 Then
                    SetApparentBetweenKaKo(MyW, Windex, MySide, MyN, DS, ST, tempECHO, UseSingleAlpha, AlphaSurDR, MyXML)
                Else
                    Drive_Peck(MyN, MyW, MySide, ST.mClay, ST.Use50PerCentLimitStiffProfiles, tempECHO, " ", UseSingleAlpha, AlphaSurDR, MyXML, Soils, DS.ProjectInfo, ST.FHWA_PECK_SOFT_CLAY_METHOD)
                End If
            End If

            ' Three and four supports share one method; any count of five or more goes to
            ' FiveOrMoreSupports.
            Select Case n_sup
                Case 0
                    'Do nothing
                Case 1
                    '1 Support
                    SoldierPile_SingleSupport(LSUP, MyN, MyW, MySide, Windex, DS, ST)
                Case 2
                    '2 Supports
                    SoldierPile_TwoSupports(LSUP, MyN, MyW, MySide, Windex, DS, ST)
                Case 3, 4
                    SoldierPile_ThreeFourSupports(LSUP, MyN, MyW, MySide, Windex, DS, ST)
                Case Else
                    '5 or more supports
                    SoldierPile_FiveOrMoreSupports(LSUP, MyN, MyW, MySide, Windex, DS, ST)
            End Select

        End Sub


#Region "Single Support"
        ''' <summary>
        ''' m is the depth of the support below the surcharge node divided by the height from that
        ''' node to excavation; T1 here holds the excavation elevation, not a height. Example:
        ''' surcharge node at 0, excavation at -10, support at -2.5 gives m = 0.25, so the 0.3H case
        ''' runs.
        ''' </summary>
        Public Sub SoldierPile_SingleSupport(ByRef LSUP As List(Of Integer), ByRef MyN As Integer, ByRef MyW As WallResults, ByRef MySide As Integer, ByRef Windex As Integer, _
                                      ByRef DS As DesignSection, ByRef ST As Stage)
            Dim T1 As Double = DS.GetExcavationLevel(Windex, MyN)
            Dim iExc As Integer = Find_iAtEL(MyW, T1)
            Dim iSur As Integer = Find_iSur(MyW, ST)
            Dim EL_SUR As Double = MyW.EL(iSur)
            Dim T_SUR As Double = EL_SUR - T1
            Dim m As Double = (EL_SUR - DS.Supports(LSUP(0)).Z) / T_SUR
            Dim iSP As Integer = Find_iAtEL(MyW, DS.Supports(LSUP(0)).Z)

            ' Boundaries fall to the lower case: m = 0.1 changes nothing, m = 0.2 uses the 0.2H
            ' factors, m = 0.3 uses the 0.3H factors. A negative m, from a support above the
            ' surcharge node, also changes nothing. Double division does not throw, so a zero
            ' T_SUR gives an infinite or NaN m that these comparisons route like any other value.
            If m <= 0.1 Then
                'Square Rule
                'No change in subgrade resistance -> Use Simplified Diagram as is.
            ElseIf m > 0.1 And m <= 0.2 Then
                SoldierPile_SingleSupportWithin02H(MyW, MyN, iSur, iExc, MySide)
            ElseIf m > 0.2 And m <= 0.3 Then
                SoldierPile_SingleSupportWithin03H(MyW, MyN, iSur, iExc, MySide)
            Else
                SoldierPile_SingleSupportGreater03H(MyW, MyN, iSP, iSur, iExc, MySide)
            End If


        End Sub

        ''' <summary>
        ''' Splits the height from i1 to excavation at the node found for its mid elevation.
        ''' Example: EL1 = 0 and excavation at -10 give a split at -5. Because the factors 1.2 and
        ''' 0.8 average to 1, two halves of equal resistance keep their total: 1.2·5 + 0.8·5 = 10.
        ''' The resistance is only shifted toward the upper half.
        ''' </summary>
        Public Sub SoldierPile_SingleSupportWithin02H(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef i1 As Integer, ByRef iExc As Integer, ByRef MySide As Integer)
            'factor = 1.2
            Dim EL1 As Double = MyW.EL(i1)
            Dim ELHNDL As Double = MyW.EL(iExc)
            Dim T1 As Double = EL1 - ELHNDL
            Dim iM As Integer = Find_iAtEL(MyW, EL1 - 0.5 * T1)
            MultiplyWallSpringR(1.2, MyW, i1, iM, MySide, MyN)
            MultiplyWallSpringR(0.8, MyW, iM, iExc, MySide, MyN)
        End Sub

        ''' <summary>
        ''' Same midpoint split with the stronger pair 4/3 and 2/3, which also averages to 1: 4/3·5
        ''' + 2/3·5 = 10.
        ''' </summary>
        Public Sub SoldierPile_SingleSupportWithin03H(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef i1 As Integer, ByRef iExc As Integer, ByRef MySide As Integer)
            Dim EL1 As Double = MyW.EL(i1)
            Dim ELHNDL As Double = MyW.EL(iExc)
            Dim T1 As Double = EL1 - ELHNDL
            Dim iM As Integer = Find_iAtEL(MyW, EL1 - 0.5 * T1)
            MultiplyWallSpringR(1.3333333333333333, MyW, i1, iM, MySide, MyN)
            MultiplyWallSpringR(0.6666666666666666, MyW, iM, iExc, MySide, MyN)
        End Sub

        ''' <summary>
        ''' The callers pass the support node first, then the surcharge node, then the excavation
        ''' node. When the support lies between EL1 and excavation, T_EL1_SP + T_SP_EXC = T1, so
        ''' 2F/T1 equals 2F/(2·T1 − T_EL1_SP − T_SP_EXC), the peak form used by the multi-support
        ''' cases. Example: F = 50 and T1 = 10 give P_TOP = 10.
        ''' </summary>
        Public Sub SoldierPile_SingleSupportGreater03H(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef iSP As Integer, ByRef i1 As Integer, ByRef iExc As Integer, ByRef MySide As Integer)
            Dim F As Double = Integrate_PressuresR(MyW, MyN, 0, iExc, MySide)  'Find Unit Thrust to the bottom
            Dim EL1 As Double = MyW.EL(i1)
            Dim ELHNDL As Double = MyW.EL(iExc)
            Dim T1 As Double = EL1 - ELHNDL  'T1 is Reference Height
            Dim P_TOP As Double = 2 * F / T1 'Find Qmax
            Dim T_EL1_SP As Double = EL1 - MyW.EL(iSP)
            Dim T_SP_EXC As Double = MyW.EL(iSP) - ELHNDL
            Drive_PlaceTrapezoidalPressures(MyN, MySide, MyW, i1, iExc, T1, T_EL1_SP, T_SP_EXC, P_TOP)
        End Sub
#End Region


#Region "Two Supports"
        ''' <summary>
        ''' r1 and r2 are the support depths below the surcharge node divided by the height to
        ''' excavation. Len1 is the top support's depth in project length units, limited to 1.2 (SI)
        ''' or 4.0 (US). Example: surcharge node at 0, excavation at -10, Z1 = -0.8 and Z2 = -4 give
        ''' r1 = 0.08, Len1 = 0.8 and r2 = 0.4, which selects the first case.
        ''' </summary>
        Public Sub SoldierPile_TwoSupports(ByRef LSUP As List(Of Integer), ByRef MyN As Integer, ByRef MyW As WallResults, ByRef MySide As Integer, ByRef Windex As Integer, _
                                      ByRef DS As DesignSection, ByRef ST As Stage)
            Dim T1 As Double = DS.GetExcavationLevel(Windex, MyN)
            Dim iExc As Integer = Find_iAtEL(MyW, T1)
            Dim iSur As Integer = Find_iSur(MyW, ST)
            Dim EL_SUR As Double = MyW.EL(iSur)
            Dim T_SUR As Double = EL_SUR - T1
            Dim iSP1 As Integer = Find_iAtEL(MyW, DS.Supports(LSUP(0)).Z)
            Dim iSP2 As Integer = Find_iAtEL(MyW, DS.Supports(LSUP(1)).Z)
            Dim S_LIMIT_E As Double = 1.2
            ' The length limit on the top support is 1.2 m, or 4.0 ft in US units.
            If DS.ProjectInfo.UnitSystem = eUNIT_SYSTEM.US Then S_LIMIT_E = 4.0
            Dim Z1 As Double = DS.Supports(LSUP(0)).Z
            Dim Z2 As Double = DS.Supports(LSUP(1)).Z
            Dim r1 As Double = (EL_SUR - Z1) / T_SUR
            Dim r2 As Double = (EL_SUR - Z2) / T_SUR

            Dim Len1 As Double = (EL_SUR - Z1)

            ' r2 > 0 requires the second support to sit below the surcharge node. The scaling
            ' starts from whichever of the top-support node and the surcharge node has the larger
            ' index.
            If (r1 <= 0.1) And (Len1 <= S_LIMIT_E) And (r2 <= 0.5) And (r2 > 0) Then
                '2 Top Supports are above H/2
                SoldierPile_TwoSupports_1Top_2UpperHalf(MyW, MyN, Math.Max(iSP1, iSur), iSP2, iExc, MySide)
            ElseIf iSP1 = iSur Then
                Exit Sub 'Case <- does not fall into any of the cases for 2 supports
            Else
                SoldierPile_TwoSupports_2ndCloseToMiddleHalf(MyW, MyN, iSur, iSP1, iSP2, iExc, MySide)
            End If

        End Sub

        ''' <summary>
        ''' Unlike the single-support rule, the split is at the second support rather than at
        ''' mid-height. R from the start node down to iSP2 is raised by 4/3, and R from iSP2 down to
        ''' excavation is cut to 2/3.
        ''' </summary>
        Public Sub SoldierPile_TwoSupports_1Top_2UpperHalf(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef iSP1 As Integer, ByRef iSP2 As Integer, ByRef iEXC As Integer, ByRef MySide As Integer)
            Dim EL1 As Double = MyW.EL(iSP1)
            Dim ELHNDL As Double = MyW.EL(iEXC)
            Dim T1 As Double = EL1 - ELHNDL

            MultiplyWallSpringR(1.3333333333333333, MyW, iSP1, iSP2, MySide, MyN)
            MultiplyWallSpringR(0.6666666666666666, MyW, iSP2, iEXC, MySide, MyN)
        End Sub


        ''' <summary>
        ''' a = T_EL1_SP1 and b = TSP2_EXC are the ramp lengths at the top and bottom. A trapezoid
        ''' of peak P then has area P·(T1 − a/2 − b/2), which gives the peak used here. Example: T1
        ''' = 10, a = 2, b = 3 and F = 75 give P_TOP = 150/15 = 10, and the check is 10·(10 − 1 −
        ''' 1.5) = 75.
        ''' </summary>
        Public Sub SoldierPile_TwoSupports_2ndCloseToMiddleHalf(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef i1 As Integer, ByRef iSP1 As Integer, ByRef iSP2 As Integer, ByRef iEXC As Integer, ByRef MySide As Integer)
            Dim F As Double = Integrate_PressuresR(MyW, MyN, 0, iEXC, MySide)  'Find Unit Thrust to the bottom of wall
            Dim EL1 As Double = MyW.EL(i1)
            Dim ELHNDL As Double = MyW.EL(iEXC)
            Dim T1 As Double = EL1 - ELHNDL  'T1 is Reference Height
            Dim T_EL1_SP1 As Double = EL1 - MyW.EL(iSP1)
            Dim TSP2_EXC As Double = MyW.EL(iSP2) - ELHNDL
            Dim P_TOP As Double = 2 * F / (2 * T1 - T_EL1_SP1 - TSP2_EXC) 'Find Qmax
            Drive_PlaceTrapezoidalPressures(MyN, MySide, MyW, i1, iEXC, T1, T_EL1_SP1, TSP2_EXC, P_TOP)
        End Sub
#End Region


#Region "Three Four Supports"
        ''' <summary>
        ''' T_SUR and S_LIMIT_E are computed but do not affect the envelope. The two ends come from
        ''' the first listed support below the surcharge (from the second entry on) and from a lower
        ''' support. For three supports that lower support is entry 2, the last one; for four it is
        ''' also entry 2, so the fourth support does not bound the envelope.
        ''' </summary>
        Public Sub SoldierPile_ThreeFourSupports(ByRef LSUP As List(Of Integer), ByRef MyN As Integer, ByRef MyW As WallResults, ByRef MySide As Integer, ByRef Windex As Integer, _
                              ByRef DS As DesignSection, ByRef ST As Stage)

            Dim T1 As Double = DS.GetExcavationLevel(Windex, MyN)
            Dim iExc As Integer = Find_iAtEL(MyW, T1)
            Dim iSur As Integer = Find_iSur(MyW, ST)
            Dim EL_SUR As Double = MyW.EL(iSur)
            Dim T_SUR As Double = EL_SUR - T1
            Dim S_LIMIT_E As Double = 1.2
            If DS.ProjectInfo.UnitSystem = eUNIT_SYSTEM.SI Then S_LIMIT_E = 4.0

            'Find the first support (Physically Higher) that is lower than surcharge. This is the first support that will be subjected to trapezoidal pressures.
            Dim iFirstSupportToMeasure As Integer = -1
            ' The search starts at list position 1, so LSUP(0) is never tested. It stores the
            ' support number LSUP(i), not the list position, because the result indexes
            ' DS.Supports directly. If no later support lies below the surcharge elevation, the
            ' method exits and the springs are left as they are.
            For i As Integer = 1 To LSUP.Count - 1
                If DS.Supports(LSUP(i)).Z < EL_SUR Then
                    iFirstSupportToMeasure = LSUP(i)
                    Exit For
                End If
            Next
            If iFirstSupportToMeasure < 0 Then Exit Sub

            Dim i_sp_t As Integer = LSUP.Count - 1
            If LSUP.Count = 4 Then i_sp_t = 2
            Dim Z_LOW_SP As Double = DS.Supports(LSUP(i_sp_t)).Z
            Dim i_SP_TB As Integer = Find_iAtEL(MyW, DS.Supports(iFirstSupportToMeasure).Z)
            Dim i_sp_2 As Integer = Find_iAtEL(MyW, Z_LOW_SP)

            ' The first measured support goes into the iSP_2 parameter and the lower support into
            ' iSPTB, which sets the top and bottom ramps of the trapezoid.
            SoldierPile_MultipleSupports(MyW, MyN, iSur, i_SP_TB, i_sp_2, iExc, MySide)

        End Sub
#End Region


#Region "Five or Six Supports"
        ''' <summary>
        ''' Uses the same search as the three/four case, but the lower end is the second-to-last
        ''' entry. With five supports that is LSUP(3), so the last support lies inside the bottom
        ''' ramp.
        ''' </summary>
        Public Sub SoldierPile_FiveOrMoreSupports(ByRef LSUP As List(Of Integer), ByRef MyN As Integer, ByRef MyW As WallResults, ByRef MySide As Integer, ByRef Windex As Integer, _
                              ByRef DS As DesignSection, ByRef ST As Stage)

            Dim T1 As Double = DS.GetExcavationLevel(Windex, MyN)
            Dim iExc As Integer = Find_iAtEL(MyW, T1)
            Dim iSur As Integer = Find_iSur(MyW, ST)
            Dim EL_SUR As Double = MyW.EL(iSur)
            Dim T_SUR As Double = EL_SUR - T1
            Dim S_LIMIT_E As Double = 1.2
            If DS.ProjectInfo.UnitSystem = eUNIT_SYSTEM.SI Then S_LIMIT_E = 4.0

            'Find the first support (Physically Higher) that is lower than surcharge. This is the first support that will be subjected to trapezoidal pressures.
            Dim iFirstSupportToMeasure As Integer = -1
            For i As Integer = 1 To LSUP.Count - 1
                If DS.Supports(LSUP(i)).Z < EL_SUR Then
                    iFirstSupportToMeasure = LSUP(i)
                    Exit For
                End If
            Next
            If iFirstSupportToMeasure < 0 Then Exit Sub

            Dim Z_LOW_SP As Double = DS.Supports(LSUP(LSUP.Count - 2)).Z
            Dim i_SP_TB As Integer = Find_iAtEL(MyW, DS.Supports(iFirstSupportToMeasure).Z)
            Dim i_sp_2 As Integer = Find_iAtEL(MyW, Z_LOW_SP)

            SoldierPile_MultipleSupports(MyW, MyN, iSur, i_SP_TB, i_sp_2, iExc, MySide)

        End Sub

        ''' <summary>
        ''' a is the depth from i1 down to iSP_2 and b is the height from iSPTB down to excavation.
        ''' The peak is found the same way as in the two-support trapezoid. Example: T1 = 12, a = 2,
        ''' b = 4 and F = 90 give P_TOP = 180/18 = 10.
        ''' </summary>
        Public Sub SoldierPile_MultipleSupports(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef i1 As Integer, ByRef iSP_2 As Integer, ByRef iSPTB As Integer, ByRef iEXC As Integer, ByRef MySide As Integer)
            Dim F As Double = Integrate_PressuresR(MyW, MyN, 0, iEXC, MySide)  'Find Unit Thrust to the bottom of wall
            Dim EL1 As Double = MyW.EL(i1)
            Dim ELHNDL As Double = MyW.EL(iEXC)
            Dim T1 As Double = EL1 - ELHNDL  'T1 is Reference Height
            Dim T_EL1_SP1 As Double = EL1 - MyW.EL(iSP_2)
            Dim TSP2_EXC As Double = MyW.EL(iSPTB) - ELHNDL
            Dim P_TOP As Double = 2 * F / (2 * T1 - T_EL1_SP1 - TSP2_EXC) 'Find Qmax
            Drive_PlaceTrapezoidalPressures(MyN, MySide, MyW, i1, iEXC, T1, T_EL1_SP1, TSP2_EXC, P_TOP)
        End Sub
#End Region

#End Region


#Region "Sheet Pile"

        ''' <summary>
        ''' Uses the same support list and dispatch as the soldier-pile branch. The difference lies
        ''' in the cases: milder spring factors, and explicit piecewise-linear envelopes in place of
        ''' Drive_PlaceTrapezoidalPressures.
        ''' </summary>
        Public Sub Analyze_SheetPileWall(ByRef MyW As WallResults, ByRef Windex As Integer, ByRef MySide As Integer, ByRef MyN As Integer, _
                               ByRef DS As DesignSection, ByRef ST As Stage, ByRef tempECHO As String, ByRef UseSingleAlpha As Boolean, _
                               ByRef AlphaSurDR As Double, ByRef MyXML As MyXML_Result, ByRef Soils() As Soil)

            Dim LSUP As New List(Of Integer)
            'Get List of Supports Attached to wall
            LSUP = DS.ListOfSupportsAtWall(Windex, MyN, True, True)
            Dim n_sup As Integer = LSUP.Count

            If n_sup > 0 Then
                If ST.Drive_AdaptiveApparent_PressureMethod = 3 Then
                    SetApparentBetweenKaKo(MyW, Windex, MySide, MyN, DS, ST, tempECHO, UseSingleAlpha, AlphaSurDR, MyXML)
                Else
                    Drive_Peck(MyN, MyW, MySide, ST.mClay, ST.Use50PerCentLimitStiffProfiles, tempECHO, " ", UseSingleAlpha, AlphaSurDR, MyXML, Soils, DS.ProjectInfo, ST.FHWA_PECK_SOFT_CLAY_METHOD)
                End If
            End If

            Select Case n_sup
                Case 0
                    'Do nothing
                Case 1
                    '1 Support
                    SheetPile_SingleSupport(LSUP, MyN, MyW, MySide, Windex, DS, ST)
                Case 2
                    '2 Supports
                    SheetPile_TwoSupports(LSUP, MyN, MyW, MySide, Windex, DS, ST)
                Case 3, 4
                    SheetPile_ThreeFourSupports(LSUP, MyN, MyW, MySide, Windex, DS, ST)
                Case Else
                    '5 or more supports
                    SheetPile_FiveOrMoreSupports(LSUP, MyN, MyW, MySide, Windex, DS, ST)
            End Select

        End Sub


#Region "Single Support"
        ''' <summary>
        ''' Uses the same m ranges and boundaries as the soldier-pile single support, with smaller
        ''' spring factors in the two middle cases.
        ''' </summary>
        Public Sub SheetPile_SingleSupport(ByRef LSUP As List(Of Integer), ByRef MyN As Integer, ByRef MyW As WallResults, ByRef MySide As Integer, ByRef Windex As Integer, _
                                      ByRef DS As DesignSection, ByRef ST As Stage)
            Dim T1 As Double = DS.GetExcavationLevel(Windex, MyN)
            Dim iExc As Integer = Find_iAtEL(MyW, T1)
            Dim iSur As Integer = Find_iSur(MyW, ST)
            Dim EL_SUR As Double = MyW.EL(iSur)
            Dim T_SUR As Double = EL_SUR - T1
            Dim m As Double = (EL_SUR - DS.Supports(LSUP(0)).Z) / T_SUR
            Dim iSP As Integer = Find_iAtEL(MyW, DS.Supports(LSUP(0)).Z)

            If m <= 0.1 Then
                'Square Rule
                'No change in subgrade resistance -> Use Simplified Diagram as is.
            ElseIf m > 0.1 And m <= 0.2 Then
                SheetPile_SingleSupportWithin02H(MyW, MyN, iSur, iExc, MySide)
            ElseIf m > 0.2 And m <= 0.3 Then
                SheetPile_SingleSupportWithin03H(MyW, MyN, iSur, iExc, MySide)

            Else
                SheetPile_SingleSupportGreater03H(MyW, MyN, iSP, iSur, iExc, MySide)
            End If


        End Sub

        ''' <summary>
        ''' 1.11 and 0.89 average to 1, so equal halves keep their total R: 1.11·5 + 0.89·5 = 10.
        ''' </summary>
        Public Sub SheetPile_SingleSupportWithin02H(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef i1 As Integer, ByRef iExc As Integer, ByRef MySide As Integer)
            'factor = 1.11
            Dim EL1 As Double = MyW.EL(i1)
            Dim ELHNDL As Double = MyW.EL(iExc)
            Dim T1 As Double = EL1 - ELHNDL
            Dim iM As Integer = Find_iAtEL(MyW, EL1 - 0.5 * T1)
            MultiplyWallSpringR(1.11, MyW, i1, iM, MySide, MyN)
            MultiplyWallSpringR(0.89, MyW, iM, iExc, MySide, MyN)
        End Sub

        Public Sub SheetPile_SingleSupportWithin03H(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef i1 As Integer, ByRef iExc As Integer, ByRef MySide As Integer)
            'factor = 1.2
            Dim EL1 As Double = MyW.EL(i1)
            Dim ELHNDL As Double = MyW.EL(iExc)
            Dim T1 As Double = EL1 - ELHNDL
            Dim iM As Integer = Find_iAtEL(MyW, EL1 - 0.5 * T1)
            MultiplyWallSpringR(1.2, MyW, i1, iM, MySide, MyN)
            MultiplyWallSpringR(0.8, MyW, iM, iExc, MySide, MyN)
        End Sub

        ''' <summary>
        ''' The envelope runs from 0 at EL1 to P_TOP at the support, then down to P_TOP/2 at
        ''' excavation. Its area is 0.5·a·P + b·(P + 0.5·P)/2 = P·(0.5·a + 0.75·b), with b = T1 − a,
        ''' which fixes the denominator. Example: T1 = 10, a = 2, b = 8 and F = 70 give P_TOP = 70/7
        ''' = 10.
        ''' </summary>
        Public Sub SheetPile_SingleSupportGreater03H(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef iSP As Integer, ByRef i1 As Integer, ByRef iExc As Integer, ByRef MySide As Integer)
            Dim F As Double = Integrate_PressuresR(MyW, MyN, 0, iExc, MySide)  'Find Unit Thrust to the bottom
            Dim EL1 As Double = MyW.EL(i1)
            Dim ELHNDL As Double = MyW.EL(iExc)
            Dim T1 As Double = EL1 - ELHNDL  'T1 is Reference Height
            Dim T_EL1_SP As Double = EL1 - MyW.EL(iSP)
            Dim T_SP_Exc As Double = T1 - T_EL1_SP
            Dim P_TOP As Double = F / (0.5 * T_EL1_SP + 0.75 * T_SP_Exc) 'Find Qmax

            'Rectangular Load Profile
            Dim CustRecProfile As CustomPressureEnvelope
            ' An upper bound of 2 gives three points. The structure is a fresh local, so Preserve
            ' has nothing to keep.
            ReDim Preserve CustRecProfile.Y(2)
            ReDim Preserve CustRecProfile.P(2)
            CustRecProfile.Y(0) = EL1 : CustRecProfile.P(0) = 0.0
            CustRecProfile.Y(1) = MyW.EL(iSP) : CustRecProfile.P(1) = P_TOP
            CustRecProfile.Y(2) = ELHNDL : CustRecProfile.P(2) = P_TOP * 0.5

            ' The envelope is applied only over nodes i1 through iExc, the same range F was
            ' integrated to.
            CustomPressure_ApplyToWall(MyN, MySide, MyW, CustRecProfile, i1, iExc)
        End Sub
#End Region


#Region "Two Supports"
        ''' <summary>
        ''' Shares the first two tests with the soldier-pile rule. When neither matches, it chooses
        ''' between two envelopes by how high both supports sit.
        ''' </summary>
        Public Sub SheetPile_TwoSupports(ByRef LSUP As List(Of Integer), ByRef MyN As Integer, ByRef MyW As WallResults, ByRef MySide As Integer, ByRef Windex As Integer, _
                                      ByRef DS As DesignSection, ByRef ST As Stage)
            Dim T1 As Double = DS.GetExcavationLevel(Windex, MyN)
            Dim iExc As Integer = Find_iAtEL(MyW, T1)
            Dim iSur As Integer = Find_iSur(MyW, ST)
            Dim EL_SUR As Double = MyW.EL(iSur)
            Dim T_SUR As Double = EL_SUR - T1
            Dim iSP1 As Integer = Find_iAtEL(MyW, DS.Supports(LSUP(0)).Z)
            Dim iSP2 As Integer = Find_iAtEL(MyW, DS.Supports(LSUP(1)).Z)
            Dim S_LIMIT_E As Double = 1.2
            If DS.ProjectInfo.UnitSystem = eUNIT_SYSTEM.US Then S_LIMIT_E = 4.0
            Dim Z1 As Double = DS.Supports(LSUP(0)).Z
            Dim Z2 As Double = DS.Supports(LSUP(1)).Z
            Dim r1 As Double = (EL_SUR - Z1) / T_SUR
            Dim r2 As Double = (EL_SUR - Z2) / T_SUR
            Dim Len1 As Double = (EL_SUR - Z1)

            If (r1 <= 0.1) And (Len1 <= S_LIMIT_E) And (r2 <= 0.5) And (r2 > 0) Then
                '2 Top Supports are above H/2
                SheetPile_TwoSupports_1Top_2UpperHalf(MyW, MyN, Math.Max(iSP1, iSur), iSP2, iExc, MySide)
            ElseIf iSP1 = iSur Then
                Exit Sub
            Else
                ' Example: r1 = 0.2 with r2 = 0.55 takes the middle-half envelope; r2 = 0.7, or r1
                ' = 0.35, takes the low-supports envelope.
                If (r2 <= 0.6) And (r1 <= 0.3) Then
                    SheetPile_TwoSupports_2ndCloseToMiddleHalf(MyW, MyN, iSur, iSP1, iSP2, iExc, MySide)
                Else
                    SheetPile_TwoSupports_LowSupports(MyW, MyN, iSur, iSP1, iSP2, iExc, MySide)
                End If
            End If

        End Sub

        ''' <summary>
        ''' R between the two supports is raised by 1.2, and R from the second support down to
        ''' excavation is cut to 0.8.
        ''' </summary>
        Public Sub SheetPile_TwoSupports_1Top_2UpperHalf(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef iSP1 As Integer, ByRef iSP2 As Integer, ByRef iEXC As Integer, ByRef MySide As Integer)
            Dim EL1 As Double = MyW.EL(iSP1)
            Dim ELHNDL As Double = MyW.EL(iEXC)
            Dim T1 As Double = EL1 - ELHNDL

            MultiplyWallSpringR(1.2, MyW, iSP1, iSP2, MySide, MyN)
            MultiplyWallSpringR(0.8, MyW, iSP2, iEXC, MySide, MyN)
        End Sub

        ''' <summary>
        ''' The envelope rises from 0 at EL1 to P at SP1, stays at P down to SP2, then falls to P/2
        ''' at excavation. Its area is P·(0.5·a + c + 0.75·b). Example: a = 1, c = 5, b = 4 and F =
        ''' 85 give P_TOP = 85/8.5 = 10.
        ''' </summary>
        Public Sub SheetPile_TwoSupports_2ndCloseToMiddleHalf(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef i1 As Integer, ByRef iSP1 As Integer, ByRef iSP2 As Integer, ByRef iEXC As Integer, ByRef MySide As Integer)
            Dim F As Double = Integrate_PressuresR(MyW, MyN, 0, iEXC, MySide)  'Find Unit Thrust to the bottom of wall
            Dim EL1 As Double = MyW.EL(i1)
            Dim ELHNDL As Double = MyW.EL(iEXC)
            Dim T1 As Double = EL1 - ELHNDL  'T1 is Reference Height
            Dim T_EL1_SP1 As Double = EL1 - MyW.EL(iSP1)
            Dim T_SP1_SP2 As Double = MyW.EL(iSP1) - MyW.EL(iSP2)
            Dim T_SP2_Exc As Double = MyW.EL(iSP2) - ELHNDL

            Dim P_TOP As Double = F / (0.5 * T_EL1_SP1 + T_SP1_SP2 + 0.75 * T_SP2_Exc) 'Find Qmax

            'Rectangular Load Profile
            Dim CustRecProfile As CustomPressureEnvelope
            ReDim Preserve CustRecProfile.Y(3)
            ReDim Preserve CustRecProfile.P(3)

            CustRecProfile.Y(0) = EL1 : CustRecProfile.P(0) = 0.0
            CustRecProfile.Y(1) = MyW.EL(iSP1) : CustRecProfile.P(1) = P_TOP
            CustRecProfile.Y(2) = MyW.EL(iSP2) : CustRecProfile.P(2) = P_TOP
            CustRecProfile.Y(3) = ELHNDL : CustRecProfile.P(3) = P_TOP * 0.5
            CustomPressure_ApplyToWall(MyN, MySide, MyW, CustRecProfile, i1, iEXC)
        End Sub

        Public Sub SheetPile_TwoSupports_LowSupports(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef i1 As Integer, ByRef iSP1 As Integer, ByRef iSP2 As Integer, ByRef iEXC As Integer, ByRef MySide As Integer)
            'First assume that the springs below the bottom support do not offer resistance.
            Dim F As Double = Integrate_PressuresR(MyW, MyN, 0, iEXC, MySide)  'Find Unit Thrust to the bottom of wall
            Dim EL1 As Double = MyW.EL(i1)
            Dim ELHNDL As Double = MyW.EL(iEXC)
            Dim T1 As Double = EL1 - ELHNDL  'T1 is Reference Height
            Dim T_EL1_SP1 As Double = EL1 - MyW.EL(iSP1)
            Dim T_SP1_Sp2 As Double = MyW.EL(iSP1) - MyW.EL(iSP2)
            Dim T_SP2_EXC As Double = MyW.EL(iSP2) - ELHNDL
            ' The pressure stays at P from SP1 all the way to excavation, so the area is 0.5·a·P +
            ' (T1 − a)·P = P·(T1 − a/2). Example: T1 = 10, a = 2 and F = 90 give P_TOP = 90/9 =
            ' 10.
            Dim P_TOP As Double = F / (0.5 * (2 * T1 - T_EL1_SP1))
            'Rectangular Load Profile
            Dim CustRecProfile As CustomPressureEnvelope
            ReDim Preserve CustRecProfile.Y(2)
            ReDim Preserve CustRecProfile.P(2)

            CustRecProfile.Y(0) = EL1 : CustRecProfile.P(0) = 0.0
            CustRecProfile.Y(1) = MyW.EL(iSP1) : CustRecProfile.P(1) = P_TOP
            CustRecProfile.Y(2) = ELHNDL : CustRecProfile.P(2) = P_TOP
            CustomPressure_ApplyToWall(MyN, MySide, MyW, CustRecProfile, i1, iEXC)
        End Sub
#End Region

#Region "Three Four Supports"
        ''' <summary>
        ''' Uses the same support search and the same choice of lower support as the soldier-pile
        ''' three/four case, with the sheet-pile envelope.
        ''' </summary>
        Public Sub SheetPile_ThreeFourSupports(ByRef LSUP As List(Of Integer), ByRef MyN As Integer, ByRef MyW As WallResults, ByRef MySide As Integer, ByRef Windex As Integer, _
                              ByRef DS As DesignSection, ByRef ST As Stage)

            Dim T1 As Double = DS.GetExcavationLevel(Windex, MyN)
            Dim iExc As Integer = Find_iAtEL(MyW, T1)
            Dim iSur As Integer = Find_iSur(MyW, ST)
            Dim EL_SUR As Double = MyW.EL(iSur)
            Dim T_SUR As Double = EL_SUR - T1
            Dim S_LIMIT_E As Double = 1.2
            If DS.ProjectInfo.UnitSystem = eUNIT_SYSTEM.SI Then S_LIMIT_E = 4.0

            'Find the first support (Physically Higher) that is lower than surcharge. This is the first support that will be subjected to trapezoidal pressures.
            Dim iFirstSupportToMeasure As Integer = -1
            For i As Integer = 1 To LSUP.Count - 1
                If DS.Supports(LSUP(i)).Z < EL_SUR Then
                    iFirstSupportToMeasure = LSUP(i)
                    Exit For
                End If
            Next
            If iFirstSupportToMeasure < 0 Then Exit Sub

            Dim i_sp_t As Integer = LSUP.Count - 1
            If LSUP.Count = 4 Then i_sp_t = 2
            Dim Z_LOW_SP As Double = DS.Supports(LSUP(i_sp_t)).Z
            Dim i_SP_TB As Integer = Find_iAtEL(MyW, DS.Supports(iFirstSupportToMeasure).Z)
            Dim i_sp_2 As Integer = Find_iAtEL(MyW, Z_LOW_SP)

            SheetPile_MultipleSupports(MyW, MyN, iSur, i_SP_TB, i_sp_2, iExc, MySide)

        End Sub
#End Region


#Region "Five or Six Supports"
        ''' <summary>
        ''' The lower end is the second-to-last support, as in the soldier-pile five-or-more case.
        ''' </summary>
        Public Sub SheetPile_FiveOrMoreSupports(ByRef LSUP As List(Of Integer), ByRef MyN As Integer, ByRef MyW As WallResults, ByRef MySide As Integer, ByRef Windex As Integer, _
                              ByRef DS As DesignSection, ByRef ST As Stage)

            Dim T1 As Double = DS.GetExcavationLevel(Windex, MyN)
            Dim iExc As Integer = Find_iAtEL(MyW, T1)
            Dim iSur As Integer = Find_iSur(MyW, ST)
            Dim EL_SUR As Double = MyW.EL(iSur)
            Dim T_SUR As Double = EL_SUR - T1
            Dim S_LIMIT_E As Double = 1.2
            If DS.ProjectInfo.UnitSystem = eUNIT_SYSTEM.SI Then S_LIMIT_E = 4.0

            'Find the first support (Physically Higher) that is lower than surcharge. This is the first support that will be subjected to trapezoidal pressures.
            Dim iFirstSupportToMeasure As Integer = -1
            For i As Integer = 1 To LSUP.Count - 1
                If DS.Supports(LSUP(i)).Z < EL_SUR Then
                    iFirstSupportToMeasure = LSUP(i)
                    Exit For
                End If
            Next
            If iFirstSupportToMeasure < 0 Then Exit Sub

            Dim i_sp_t As Integer = LSUP.Count - 2
            Dim Z_LOW_SP As Double = DS.Supports(LSUP(i_sp_t)).Z
            Dim i_SP_TB As Integer = Find_iAtEL(MyW, DS.Supports(iFirstSupportToMeasure).Z)
            Dim i_sp_2 As Integer = Find_iAtEL(MyW, Z_LOW_SP)

            SheetPile_MultipleSupports(MyW, MyN, iSur, i_SP_TB, i_sp_2, iExc, MySide)

        End Sub

        ''' <summary>
        ''' a runs from i1 to the first measured support and b from the lower support to excavation.
        ''' The middle term T1 − a − b equals the distance between the two supports. Example: T1 =
        ''' 12, a = 2 and b = 4 give a denominator of 1 + 6 + 3 = 10, so F = 100 gives P_TOP = 10.
        ''' </summary>
        Public Sub SheetPile_MultipleSupports(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef i1 As Integer, ByRef iSP_2 As Integer, ByRef iSPTB As Integer, ByRef iEXC As Integer, ByRef MySide As Integer)
            Dim F As Double = Integrate_PressuresR(MyW, MyN, 0, iEXC, MySide)  'Find Unit Thrust to the bottom of wall
            Dim EL1 As Double = MyW.EL(i1)
            Dim ELHNDL As Double = MyW.EL(iEXC)
            Dim T1 As Double = EL1 - ELHNDL  'T1 is Reference Height
            Dim T_EL1_SP1 As Double = EL1 - MyW.EL(iSP_2)
            Dim TSP2_EXC As Double = MyW.EL(iSPTB) - ELHNDL
            Dim P_TOP As Double = F / (0.5 * T_EL1_SP1 + (T1 - T_EL1_SP1 - TSP2_EXC) + 0.75 * TSP2_EXC) 'Find Qmax

            'Note: to be used only when this is not the first support
            'Adjust trapezoidal pressures to end at the lowest support 
            Dim CustRecProfile As CustomPressureEnvelope
            ReDim Preserve CustRecProfile.Y(3)
            ReDim Preserve CustRecProfile.P(3)

            CustRecProfile.Y(0) = EL1 : CustRecProfile.P(0) = 0.0
            CustRecProfile.Y(1) = MyW.EL(iSP_2) : CustRecProfile.P(1) = P_TOP
            CustRecProfile.Y(2) = MyW.EL(iSPTB) : CustRecProfile.P(2) = P_TOP
            CustRecProfile.Y(3) = ELHNDL : CustRecProfile.P(3) = P_TOP * 0.5
            CustomPressure_ApplyToWall(MyN, MySide, MyW, CustRecProfile, i1, iEXC)
        End Sub
#End Region

#End Region


#Region "Legacy Code"
        Public Sub MultiplyWallSpringR(ByRef LF As Double, ByRef MyW As WallResults, ByRef i1 As Integer, ByRef i2 As Integer, ByRef MySide As Integer, ByRef MyN As Integer)
            Dim i As Integer
            'LF is the multiplier factor that will be used to multiply the subgrade resistances between i1 and i2 attached to the MyW on the MySide.

            If MySide <= 0 Then
                MyW.SpLJ(i1).R(MyN) *= LF
                For i = i1 + 1 To i2 - 1
                    MyW.SpLI(i).R(MyN) *= LF
                    MyW.SpLJ(i).R(MyN) *= LF
                Next i
                MyW.SpLI(i2).R(MyN) *= LF
            Else
                MyW.SpRJ(i1).R(MyN) *= LF
                For i = i1 + 1 To i2 - 1
                    MyW.SpRI(i).R(MyN) *= LF
                    MyW.SpRJ(i).R(MyN) *= LF
                Next i
                MyW.SpRI(i2).R(MyN) *= LF
            End If

        End Sub
#End Region


#Region "Apparent Between Ka K0"
        'Modified but not verified.
        'It is implemented for 2 layer soils without wall passing in between layers.
        '3 layer soils.
        Private Sub SetApparentBetweenKaKo(ByRef MyW As WallResults, ByRef Windex As Integer, ByRef MySide As Integer, ByRef MyN As Integer, _
                                           ByRef DS As DesignSection, ByRef ST As Stage, ByRef tempECHO As String, ByRef UseSingleAlpha As Boolean, _
                                           ByRef AlphaSurDR As Double, ByRef MyXML As MyXML_Result)

            ' Runs only from the two Analyze_* branches when the stage pressure method is 3. It
            ' integrates the thrust, writes the thrust and peak to the XML result, and places a
            ' trapezoid from i_hndlrt to i_sur.
            Dim SurfaceLevel As Double
            Dim Sur As Double
            Dim ExcLevel As Double
            Dim H As Double
            Dim HNDL As Double
            Dim i_sur As Integer
            Dim i_hndlrt As Integer
            Dim F As Double
            Dim P As Double
            ' H, i_hndlrt and i_sur used below come only from this call.
            SetExcavationLevelsAndIndexes(ST, MyW, SurfaceLevel, ExcLevel, H, MySide, i_hndlrt, i_sur)
            F = Integrate_PressuresR(MyW, MyN, 0, i_sur, MySide)  'Find Unit Thrust to the bottom
            MyXML.Add_SimpleEqual("Total thrust above excavation F", "h", CStr(Math.Round(F, DS.ProjectInfo.RoundF)), DS.ProjectInfo.UnitF)
            P = 2 * F / (2 * H - Sur - HNDL)
            ' Reporting only: the peak is rounded to three places for display, while the unrounded
            ' P is passed on for placement.
            MyXML.Add_FractionOneByTwo("Max. apparent pressure q", "max.app", "2 F", "h", "", "2H - H", "tr.Top", "", " + H", "tr.Bot", "", CStr(Math.Round(P, 3)), DS.ProjectInfo.UnitS)
            Dim RatioToH As Double = P / H
            Drive_PlaceTrapezoidalPressures(MyN, MySide, MyW, i_hndlrt, i_sur, H, Sur, HNDL, P)
        End Sub

#End Region

    End Class

End Module
