' Turns calculation-method codes, held in a voice-command result's MyReasonActs list, into
' settings on design sections, their per-wall stages and walls. It also splits boring layers at
' given elevations and estimates SPT and permeability values from description codes.
' HandleCalculationMethods chooses the wall scope and an inclusive stage range MyN1..MyN2, then
' sends each code to Apply_CalculationMethod. That method dispatches by code group to setters,
' which loop over walls and stages and write one field on each. The tidal, bearing-capacity and
' pile-FS entry points write to the parent section and to every section linked directly to it,
' resetting each one's calculated results after the write.
Option Strict Off
Option Explicit On

Imports System.Math
Imports DeepEx
Imports DeepEx.SpeechControl

Partial Module MOD_DeepCommandCenter
    Partial Public Class DeepCommandCenters

        ''' <summary>
        ''' Makes sure layer boundaries exist at EL1 and EL2, then gives the soil index iSL, an OCR
        ''' of at least 1 and a Ko value to the layers from the EL1 boundary up to, but not
        ''' including, the EL2 boundary. The loop runs again after each insert, and Exit Do at the
        ''' end is its only way out.
        ''' </summary>
        Public Sub InsertLayerWithTwoElevations(ByRef EL1 As Double, ByRef EL2 As Double, ByRef B As MOD_BoringClass.Boring, ByRef MySL As MODsoils.Soil, ByRef iSL As Integer, ByRef DS As MOD_DesignSectionClass.DesignSection)

            'check EL1 and EL2 exist
            Do
                Dim A As Integer = ModBorings.LayerIndexAtEL(B, EL1)
                Dim C As Integer = ModBorings.LayerIndexAtEL(B, EL2)

                ' The elevations and the layer elevation are each rounded to a whole number before
                ' they are compared.
                ' After any insert the loop restarts, so both A and C are looked up again in the
                ' changed layer list before anything is assigned.
                If Not Math.Round(EL1) = Math.Round(B.MyLayers(A).EL) Then
                    ' Inserting a layer changes the layer list, so an index C found before this
                    ' point may be stale; that is why the loop restarts instead of going on to
                    ' check EL2. Example: EL1 = 12.4 with the layer at A at EL 12.0 gives Round 12
                    ' = 12, so nothing is inserted; EL1 = 12.6 gives 13 and 12, so a layer is
                    ' inserted.
                    B.BoringInsertLayer(A, EL1)
                    'A is now == EL1
                    Continue Do
                End If

                If Not Math.Round(EL2) = Math.Round(B.MyLayers(C).EL) Then
                    B.BoringInsertLayer(C, EL2)
                    'C is now == EL2
                    Continue Do
                End If

                ' C itself is left out because it is the layer that starts at EL2. If C is not
                ' greater than A, the loop does not run and no layer is changed.
                For s As Integer = A To C - 1
                    With B.MyLayers(s)
                        .LayerIndx = iSL
                        ' Max keeps the stored OCR at 1.0 or higher; a soil OCR of 0.8 is stored
                        ' as 1.0.
                        .OCR = Max(1.0, MySL.OCR)
                        .Ko = MODsoils.Ko_MayneKullhawy_1982_Sands(MySL.OCR, MySL.FR, 0) 'consolidation model is default
                    End With
                Next
                Exit Do
            Loop
        End Sub
        ''' <summary>
        ''' Unlike the two-elevation version, this one compares without rounding and inserts only
        ''' when EL1 is below the found layer's EL. It then gives the soil to every layer from the
        ''' EL1 layer to the end of the list.
        ''' </summary>
        Public Sub InsertLayerFromElevation(ByRef EL1 As Double, ByRef B As MOD_BoringClass.Boring, ByRef MySL As MODsoils.Soil, ByRef iSL As Integer, ByRef DS As MOD_DesignSectionClass.DesignSection)

            'check EL1 exists
            Dim A As Integer = LayerIndexAtEL(B, EL1)

            'make layer at EL1
            If EL1 < B.MyLayers(A).EL Then
                B.BoringInsertLayer(A, EL1)
                'A is now == EL1
            End If

            'we want all layers to elevation

            A = LayerIndexAtEL(B, EL1)

            ' The index is looked up again just before this loop because an insert may have moved
            ' the layer that starts at EL1.
            For s As Integer = A To B.MyLayers.Count - 1
                With B.MyLayers(s)
                    .LayerIndx = iSL
                    .OCR = Max(1.0, MySL.OCR)
                    .Ko = MODsoils.Ko_MayneKullhawy_1982_Sands(MySL.OCR, MySL.FR, 0) 'consolidation model is default
                End With
            Next
        End Sub
        ''' <summary>
        ''' Maps a sand description code to an SPT value, for example 2011 to 19. Any code not
        ''' listed returns the starting value of 0.
        ''' </summary>
        Public Function EstimateSPTfromSandCharacterization(ByRef DesInt As Integer) As Double
            Dim SPTval As Double = 0

            Select Case DesInt
                Case 2009 'loose'
                    SPTval = 1.0
                Case 2010 ' soft
                    SPTval = 6
                Case 2011 ' medium
                    SPTval = 19

                Case 2012 'hard
                    SPTval = 40
                Case 2013 'very hard
                    SPTval = 60

            End Select

            Return SPTval
        End Function
        ''' <summary>
        ''' Uses codes 2011 to 2013, as the sand map does, but returns lower values: 8, 20 and 40
        ''' against 19, 40 and 60. Codes 2020 and 2021 are clay-only, and unlisted codes return 0.
        ''' </summary>
        Public Function EstimateSPTfromClayCharacterization(ByRef DesInt As Integer) As Double
            Dim SPTval As Double = 0

            Select Case DesInt
                Case 2020 'very soft'
                    SPTval = 0.5
                Case 2021 'soft
                    SPTval = 2
                Case 2011 ' medium
                    SPTval = 8

                Case 2012 'hard
                    SPTval = 20
                Case 2013 'very hard
                    SPTval = 40

            End Select

            Return SPTval
        End Function
        ''' <summary>
        ''' Picks a base conductivity from the codes in MyReasonActs, scales it by K_Li_multiplier,
        ''' converts it to the project's length unit when UnitSystem is not 2, and rounds it. When
        ''' several codes are present, the last matching check wins, in the order 2002, 2000, 2001,
        ''' 2003, 1999, 2005, 2004.
        ''' </summary>
        Public Function EstimatePermeability(ByRef MyVC As MOD_DeepSpeech.MyVoiceCommandActionResult, ByRef MyI As MODprojectInfo.ProjectInformation) As Double
            'K_li_hydraulic_conductivity_normal_units (m/day) = 86400 * K_Li(m)

            Dim K_Li_multiplier As Double = 0.01
            ' Default used when none of the checked codes is present: 0.1 × 0.01 returns 0.001 in
            ' the unit system 2 case.
            Dim K_li As Double = 0.1

            'Table 8.1 
            If MyVC.MyReasonActs.Contains(2002) Then
                K_li = 0.00000001
            End If

            If MyVC.MyReasonActs.Contains(2000) Then
                K_li = 0.01
            End If

            If MyVC.MyReasonActs.Contains(2001) Then
                K_li = 0.00001
            End If

            If MyVC.MyReasonActs.Contains(2003) Then
                K_li = 0.1
            End If

            If MyVC.MyReasonActs.Contains(1999) Then
                K_li = 0.01
            End If


            If MyVC.MyReasonActs.Contains(2005) Then
                K_li = 0.00001
            End If
            If MyVC.MyReasonActs.Contains(2004) Then
                K_li = 0.00001
            End If


            ' Example: with only code 2001, 0.00001 × 0.01 gives 1E-07; with 2002, 1E-08 × 0.01
            ' gives 1E-10.
            K_li = K_Li_multiplier * K_li '(m/day)

            ' The factor is UnitConvert(1).L divided by UnitConvert(UnitSystem - 1).L. For
            ' UnitSystem 2 both indexes would be 1 and the ratio 1, so skipping it there changes
            ' nothing.
            If Not MyI.UnitSystem = 2 Then
                K_li = K_li * UnitConvert(1).L / UnitConvert(MyI.UnitSystem - 1).L '(ft/day)
            End If

            ' Twelve decimals still keep values as small as 1E-10 while removing floating-point
            ' noise left by the multiply and the unit division.
            K_li = Math.Round(K_li, 12)

            Return K_li

        End Function
        ''' <summary>
        ''' Collects indexes into DS.Supports, filtered by type when SupportType is zero or more.
        ''' When the design uses a right wall, it also keeps only supports whose WallIndex or
        ''' WallIndexEnd equals Windx. Single-wall designs ignore Windx. It returns an empty list
        ''' when nothing matches.
        ''' </summary>
        Public Function GenerateOrderedSupportList(ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef Windx As Integer, Optional SupportType As Integer = -1) As List(Of Integer)
            ' this function returns a list of support indexes sorted from highest to lowest elevation for the supports in the DS

            Dim ListOfOrderedSupports As New List(Of Integer)
            Dim VeryBottom As Integer

            VeryBottom = DS.Supports.Count - 1
            ' Each entry pairs a support's Z with its original index, so after sorting by
            ' elevation the result still points back into DS.Supports.
            Dim ListOfOrderedSupportsByEl As New List(Of Support_EL_Index)

            If Not DS.UseRightWall Then
                If SupportType < 0 Then ' all supports
                    For j As Integer = 0 To VeryBottom
                        Dim NewVal As Support_EL_Index
                        NewVal.EL = DS.Supports(j).Z
                        NewVal.iSP = j
                        ListOfOrderedSupportsByEl.Add(NewVal)
                    Next
                Else ' only supports of specific type
                    ' all supports
                    For j As Integer = 0 To VeryBottom
                        ' Receive only those supports of specified type
                        If SupportType = DS.Supports(j).Type Then
                            Dim NewVal As Support_EL_Index
                            NewVal.EL = DS.Supports(j).Z
                            NewVal.iSP = j
                            ListOfOrderedSupportsByEl.Add(NewVal)
                        End If
                    Next
                End If
            Else ' both walls
                If SupportType < 0 Then ' all supports
                    For j As Integer = 0 To VeryBottom
                        ' A support whose start and end wall indexes differ can pass for either
                        ' wall, so it appears in both walls' lists.
                        If DS.Supports(j).WallIndex = Windx Or DS.Supports(j).WallIndexEnd = Windx Then
                            Dim NewVal As Support_EL_Index
                            NewVal.EL = DS.Supports(j).Z
                            NewVal.iSP = j
                            ListOfOrderedSupportsByEl.Add(NewVal)
                        End If
                    Next
                Else ' only supports of specific type
                    ' all supports
                    For j As Integer = 0 To VeryBottom
                        ' Receive only those supports of specified type
                        If SupportType = DS.Supports(j).Type Then
                            ' for both walls
                            If DS.Supports(j).WallIndex = Windx Or DS.Supports(j).WallIndexEnd = Windx Then
                                Dim NewVal As Support_EL_Index
                                NewVal.EL = DS.Supports(j).Z
                                NewVal.iSP = j
                                ListOfOrderedSupportsByEl.Add(NewVal)
                            End If
                        End If
                    Next
                End If
            End If

            ' sort by eLev descending
            If ListOfOrderedSupportsByEl.Count > 1 Then
                ' An exchange sort: each pass i swaps in any later entry with a strictly higher
                ' EL, so position i ends up with the highest remaining value. Ties keep no fixed
                ' order. Example: Z values 5, 8, 8 at indexes 0, 1, 2 end as indexes 1, 2, 0.
                For i As Integer = 0 To ListOfOrderedSupportsByEl.Count - 2
                    For j As Integer = i + 1 To ListOfOrderedSupportsByEl.Count - 1
                        If ListOfOrderedSupportsByEl(j).EL > ListOfOrderedSupportsByEl(i).EL Then
                            Dim SwapVal As Support_EL_Index = ListOfOrderedSupportsByEl(j)
                            ListOfOrderedSupportsByEl(j) = ListOfOrderedSupportsByEl(i)
                            ListOfOrderedSupportsByEl(i) = SwapVal
                        End If
                    Next
                Next
            End If

            ' VeryBottom is reused as the last index of the filtered list. It is -1 when the list
            ' is empty, and then the copy loop is skipped.
            VeryBottom = ListOfOrderedSupportsByEl.Count - 1
            If VeryBottom >= 0 Then
                For m As Integer = 0 To VeryBottom
                    ListOfOrderedSupports.Add(ListOfOrderedSupportsByEl(m).iSP)
                Next
            End If

            Return ListOfOrderedSupports
        End Function

        ''' <summary>
        ''' Sets the wall scope to 0, or to -1 (both walls) when a right wall is used, and the stage
        ''' range to the single stage MyN. Each code is then applied in list order, so a later code
        ''' that writes the same field overwrites an earlier one.
        ''' </summary>
        Public Sub HandleCalculationMethods(ByRef MyVC As MOD_DeepSpeech.MyVoiceCommandActionResult, ByRef DS() As MOD_DesignSectionClass.DesignSection, ByRef DSindex As Integer, ByRef MyN As Integer)

            ' Returning on an empty list means DS and DSindex are never read.
            If MyVC.MyReasonActs.Count = 0 Then
                Exit Sub
            End If

            Dim iWall As Integer = 0
            If DS(DSindex).UseRightWall Then
                iWall = -1
            End If

            Dim MyN1 As Integer = MyN
            Dim MyN2 As Integer = MyN
            If MyVC.MyReasonActs.Contains(-10) Then
                MyN1 = 0
                ' Code -10 widens the range to 0 through GetNumberOfStages inclusive. The code
                ' itself matches no case in Apply_CalculationMethod, so it changes nothing else.
                MyN2 = DS(DSindex).GetNumberOfStages
            End If

            For i As Integer = 0 To MyVC.MyReasonActs.Count - 1
                Apply_CalculationMethod(MyVC.MyReasonActs(i), DS(DSindex), iWall, MyN1, MyN2)
            Next

        End Sub
        ''' <summary>
        ''' Routes a code to the setter for its group; codes outside every case do nothing. The
        ''' analysis mode applies to the whole section with no stage range, and water codes cover
        ''' all walls whatever Windex is. 1504 and 1505 are presets that call several setters one
        ''' after another.
        ''' </summary>
        Public Sub Apply_CalculationMethod(ByRef MyChoice As Integer, ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef Windex As Integer, ByRef MyN1 As Integer, ByRef MyN2 As Integer)

            Select Case MyChoice
                Case 900, 901, 902
                    Apply_AnalysisMode(DS, MyChoice)

                Case 1000, 1001, 1002, 1003, 1004, 1005, 1006, 1012, 1060, 1075, 1078, 1079, 1080, 1081, 1082
                    Apply_DrivingPressureMethods(DS, MyChoice, MyN1, MyN2, Windex)

                Case 1008, 1009, 1010, 1011, 1061, 1062
                    Apply_ResistingPressureMethods(DS, MyChoice, MyN1, MyN2, Windex)

                Case 1100, 1101, 1102, 1103
                    Apply_WallAnalysisLEMmethod(DS, MyChoice, MyN1, MyN2, Windex)
                Case 11, 12, 13
                    ApplyWaterAnalysisMethod(DS, MyChoice, MyN1, MyN2)

                Case 1504
                    Apply_DrivingPressureMethods(DS, 1079, MyN1, MyN2, Windex)
                    ' Code 1063 sets resisting method 3 and also sets Resist_KpDIV to 1.5, which
                    ' code 1011 alone does not do.
                    Apply_ResistingPressureMethods(DS, 1063, MyN1, MyN2, Windex)
                    Apply_WallAnalysisLEMmethod(DS, 1104, MyN1, MyN2, Windex)

                    Apply_WallFrictionToZero(DS)

                Case 1505
                    Apply_DrivingPressureMethods(DS, 1081, MyN1, MyN2, Windex)
                    Apply_WallAnalysisLEMmethod(DS, 1103, MyN1, MyN2, Windex)

                    ' These three calls pass -1, so they write to every wall from 0 to
                    ' GetNumberOfWalls even when Windex selects a single wall.
                    Apply_MinDrivingPressureMethod(DS, 7, MyN1, MyN2, -1)
                    Apply_NegativeMomentPercent(DS, 20, MyN1, MyN2, -1)
                    Apply_MaxPassiveDeltaPercent(DS, 25, MyN1, MyN2, -1)

                    DS.OptUseDistributionSurchargeApproachLEM = 0

                    ' Apply_mElastic ignores MyN1 and MyN2 and sets every stage of every wall.
                    Apply_mElastic(DS, 2.0)


            End Select

        End Sub
        ''' <summary>
        ''' Applies the code to wall 0, then to wall 1 for right-wall designs. Preset parts that
        ''' already cover all walls run in both passes and write the same values again.
        ''' </summary>
        Public Sub Apply_CalculationMethod(ByRef MyChoice As Integer, ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef MyN1 As Integer, ByRef MyN2 As Integer)

            Apply_CalculationMethod(MyChoice, DS, 0, MyN1, MyN2)

            If DS.UseRightWall Then 'only for right wall designs
                Apply_CalculationMethod(MyChoice, DS, 1, MyN1, MyN2)
            End If

        End Sub
        ''' <summary>
        ''' Sets the same mode on every section, from index 0 to the array's upper bound.
        ''' </summary>
        Public Sub Apply_AnalysisMode(ByRef DS() As MOD_DesignSectionClass.DesignSection, ByRef MyChoice As Integer)

            For i As Integer = 0 To DS.GetUpperBound(0)
                Apply_AnalysisMode(DS(i), MyChoice)
            Next

        End Sub
        ''' <summary>
        ''' Each handled code turns exactly one of the three flags on and the other two off. Any
        ''' other code leaves all three unchanged.
        ''' </summary>
        Public Sub Apply_AnalysisMode(ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef MyChoice As Integer)

            Select Case MyChoice

                Case 900
                    DS.UseConventional = True
                    DS.UseSprings = False
                    DS.UseFE = False
                Case 901
                    DS.UseConventional = False
                    DS.UseSprings = True
                    DS.UseFE = False

                Case 902
                    DS.UseConventional = False
                    DS.UseSprings = False
                    DS.UseFE = True

            End Select

        End Sub
        ''' <summary>
        ''' Windex 0 or -1 selects wall 0. Windex 1 or -1 selects wall 1, but only in right-wall
        ''' designs. Each selected wall's stages MyN1..MyN2 get the mapped method.
        ''' </summary>
        Public Sub Apply_DrivingPressureMethods(ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef MyChoice As Integer, ByRef MyN1 As Integer, ByRef MyN2 As Integer, ByRef Windex As Integer)

            If Windex = 0 Or Windex = -1 Then
                For k As Integer = MyN1 To MyN2
                    Apply_DrivingPressureMethods(DS.Staging(0).S(k), MyChoice)
                Next
            End If

            If DS.UseRightWall Then 'only for right wall designs
                If Windex = 1 Or Windex = -1 Then
                    For k As Integer = MyN1 To MyN2
                        Apply_DrivingPressureMethods(DS.Staging(1).S(k), MyChoice)
                    Next
                End If
            End If

            ' For these four methods, every stage in the range where the wall's
            ' ListOfSupportsAtWall entry is empty is reset to method 0. Each wall is checked
            ' against its own supports.
            If MyChoice = 1002 Or MyChoice = 1006 Or MyChoice = 1003 Or MyChoice = 1060 Then

                ' With a negative Windex, walls 0 through GetNumberOfWalls are checked, each
                ' against its own support list for stage k.
                If Windex < 0 Then
                    For j As Integer = 0 To DS.GetNumberOfWalls
                        For k As Integer = MyN1 To MyN2
                            If DS.ListOfSupportsAtWall(j, k, 0, 0).Count = 0 Then
                                Apply_DrivingPressureMethods(DS.Staging(j).S(k), 1000) 'kirsch is for cohesive soils
                            End If
                        Next
                    Next
                Else
                    For k As Integer = MyN1 To MyN2
                        If DS.ListOfSupportsAtWall(Windex, k, 0, 0).Count = 0 Then
                            Apply_DrivingPressureMethods(DS.Staging(Windex).S(k), 1000) 'kirsch is for cohesive soils
                        End If
                    Next
                End If
            End If

        End Sub
        ''' <summary>
        ''' Converts a choice code to the stored Drive_PressureMethod. Codes and values do not run
        ''' in step: 1004 gives 5, 1005 gives 4, 1012 gives 14 and 1081 gives 15.
        ''' </summary>
        Public Sub Apply_DrivingPressureMethods(ByRef ST As MOD_StageClass.Stage, ByRef MyChoice As Integer)

            Select Case MyChoice
                Case 1000
                    ST.Drive_PressureMethod = 0
                Case 1001
                    ST.Drive_PressureMethod = 1
                Case 1002
                    ST.Drive_PressureMethod = 2
                Case 1003
                    ST.Drive_PressureMethod = 3
                Case 1004
                    ST.Drive_PressureMethod = 5
                Case 1005
                    ST.Drive_PressureMethod = 4
                Case 1006
                    ST.Drive_PressureMethod = 6
                Case 1012
                    ST.Drive_PressureMethod = 14
                Case 1070
                    ST.Drive_PressureMethod = 8
                Case 1075
                    ST.Drive_PressureMethod = 9
                Case 1060
                    ST.Drive_PressureMethod = 7
                Case 1078
                    ST.Drive_PressureMethod = 10
                Case 1079
                    ST.Drive_PressureMethod = 11
                Case 1080
                    ST.Drive_PressureMethod = 13
                Case 1081
                    ST.Drive_PressureMethod = 15
                Case 1082
                    ST.Drive_PressureMethod = 16
                ' These codes are matched on purpose but leave the stage unchanged. Unlisted codes
                ' have the same effect.
                Case 1007

                Case 1008

                Case 1009

                Case 1010

                Case 1011

                Case 1071

                Case 1072

                Case 1073

                Case 1074

                Case 1076

                Case 1077

            End Select

        End Sub

        ''' <summary>
        ''' Windex -1 sets every wall's stages in the range. Otherwise 0 sets wall 0, and a value of
        ''' 1 or more sets Staging(Windex) only in right-wall designs.
        ''' </summary>
        Public Sub Apply_MinDrivingPressureMethod(ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef MyChoice As Integer, ByRef MyN1 As Integer, ByRef MyN2 As Integer, ByRef Windex As Integer)

            If Windex = -1 Then 'force to apply both
                For j As Integer = 0 To DS.GetNumberOfWalls
                    For k As Integer = MyN1 To MyN2
                        Apply_MinDrivingPressureMethod(DS.Staging(j).S(k), MyChoice)
                    Next
                Next
            Else
                If Windex = 0 Or Windex = -1 Then
                    For k As Integer = MyN1 To MyN2
                        Apply_MinDrivingPressureMethod(DS.Staging(0).S(k), MyChoice)
                    Next
                End If

                If DS.UseRightWall Then 'only for right wall designs
                    If Windex >= 1 Or Windex = -1 Then
                        For k As Integer = MyN1 To MyN2
                            Apply_MinDrivingPressureMethod(DS.Staging(Windex).S(k), MyChoice)

                        Next
                    End If
                End If
            End If

        End Sub

        ''' <summary>
        ''' The code is stored as the type value as given; preset 1505 passes 7.
        ''' </summary>
        Public Sub Apply_MinDrivingPressureMethod(ByRef ST As MOD_StageClass.Stage, ByRef MyChoice As Integer)
            ST.MinPressureOpts.Type = MyChoice
        End Sub
        ''' <summary>
        ''' Uses the same wall selection as Apply_MinDrivingPressureMethod and writes the percent to
        ''' each stage in the range. Preset 1505 passes 20.
        ''' </summary>
        Public Sub Apply_NegativeMomentPercent(ByRef DS As MOD_DesignSectionClass.DesignSection, ByVal NegPercent As Double, ByRef MyN1 As Integer, ByRef MyN2 As Integer, ByRef Windex As Integer)

            If Windex = -1 Then 'force to apply both
                For j As Integer = 0 To DS.GetNumberOfWalls
                    For k As Integer = MyN1 To MyN2
                        DS.Staging(j).S(k).WallBeam_NegativeMomentPercent = NegPercent
                    Next
                Next
            Else
                If Windex = 0 Or Windex = -1 Then
                    For k As Integer = MyN1 To MyN2
                        DS.Staging(0).S(k).WallBeam_NegativeMomentPercent = NegPercent
                    Next
                End If

                If DS.UseRightWall Then 'only for right wall designs
                    If Windex >= 1 Or Windex = -1 Then
                        For k As Integer = MyN1 To MyN2
                            DS.Staging(Windex).S(k).WallBeam_NegativeMomentPercent = NegPercent
                        Next
                    End If
                End If
            End If

        End Sub
        ''' <summary>
        ''' Only lowers the wall's DFRP, never raises it: DFRP 30 with MaxPercent 25 becomes 25, and
        ''' DFRP 10 stays 10. DFRP belongs to the wall, not to a stage, so repeating the Min for
        ''' each k gives the same result as doing it once.
        ''' </summary>
        Public Sub Apply_MaxPassiveDeltaPercent(ByRef DS As MOD_DesignSectionClass.DesignSection, ByVal MaxPercent As Double, ByRef MyN1 As Integer, ByRef MyN2 As Integer, ByRef Windex As Integer)

            If Windex = -1 Then 'force to apply both
                For j As Integer = 0 To DS.GetNumberOfWalls
                    For k As Integer = MyN1 To MyN2
                        DS.Staging(j).MyWall.DFRP = Min(DS.Staging(j).MyWall.DFRP, MaxPercent)
                    Next
                Next
            Else
                If Windex = 0 Or Windex = -1 Then
                    For k As Integer = MyN1 To MyN2
                        DS.Staging(0).MyWall.DFRP = Min(DS.Staging(0).MyWall.DFRP, MaxPercent)
                    Next
                End If

                If DS.UseRightWall Then 'only for right wall designs
                    If Windex >= 1 Or Windex = -1 Then
                        For k As Integer = MyN1 To MyN2
                            DS.Staging(Windex).MyWall.DFRP = Min(DS.Staging(Windex).MyWall.DFRP, MaxPercent)
                        Next
                    End If
                End If
            End If

        End Sub
        ''' <summary>
        ''' Covers stages 0 through GetNumberOfStages on walls 0 through GetNumberOfWalls, whatever
        ''' stage range the caller chose.
        ''' </summary>
        Public Sub Apply_mElastic(ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef m As Double)
            For DI As Integer = 0 To DS.GetNumberOfWalls
                For SI As Integer = 0 To DS.GetNumberOfStages
                    DS.Staging(DI).S(SI).mElasticLoads = m
                Next
            Next
        End Sub
        ''' <summary>
        ''' Uses the same wall selection as the driving-pressure overload, with no reset based on
        ''' supports.
        ''' </summary>
        Public Sub Apply_ResistingPressureMethods(ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef MyChoice As Integer, ByRef MyN1 As Integer, ByRef MyN2 As Integer, ByRef Windex As Integer)

            If Windex = 0 Or Windex = -1 Then
                For k As Integer = MyN1 To MyN2
                    Apply_ResistingPressureMethods(DS.Staging(0).S(k), MyChoice)
                Next
            End If

            If DS.UseRightWall Then 'only for right wall designs
                If Windex = 1 Or Windex = -1 Then
                    For k As Integer = MyN1 To MyN2
                        Apply_ResistingPressureMethods(DS.Staging(1).S(k), MyChoice)
                    Next
                End If
            End If

        End Sub
        ''' <summary>
        ''' Maps 1009 to 0, 1008 to 1, 1010 to 2, 1061 to 4 and 1062 to 5. Both 1011 and 1063 give
        ''' 3. Resist_KpDIV is written only for 1063, and every other code leaves it as it was.
        ''' </summary>
        Public Sub Apply_ResistingPressureMethods(ByRef ST As MOD_StageClass.Stage, ByRef MyChoice As Integer)

            Select Case MyChoice
                Case 1009

                    ST.Resist_PressureMethod = 0

                Case 1010

                    ST.Resist_PressureMethod = 2

                Case 1008

                    ST.Resist_PressureMethod = 1

                Case 1011

                    ST.Resist_PressureMethod = 3

                Case 1062

                    ST.Resist_PressureMethod = 5

                Case 1061

                    ST.Resist_PressureMethod = 4

                Case 1063

                    ST.Resist_PressureMethod = 3
                    ST.Resist_KpDIV = 1.5

            End Select

        End Sub
        ''' <summary>
        ''' Water mode is set for every wall in the stage range; there is no wall-index parameter.
        ''' </summary>
        Public Sub ApplyWaterAnalysisMethod(ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef MyChoice As Integer, ByRef MyN1 As Integer, ByRef MyN2 As Integer)

            For j As Integer = 0 To DS.GetNumberOfWalls
                ApplyWaterAnalysisMethod(DS.Staging(j).S, MyChoice, MyN1, MyN2)
            Next

        End Sub
        Public Sub ApplyWaterAnalysisMethod(ByRef S As List(Of MOD_StageClass.Stage), ByRef MyChoice As Integer, ByRef MyN1 As Integer, ByRef MyN2 As Integer)

            For k As Integer = MyN1 To MyN2
                ApplyWaterAnalysisMethod(S(k).Water, MyChoice)
            Next


        End Sub
        ''' <summary>
        ''' Codes 11, 12 and 13 set Mode to 1, 2 and 3. Any other code leaves Mode unchanged.
        ''' </summary>
        Public Sub ApplyWaterAnalysisMethod(ByRef W As MODwater.GroundWaterStageData, ByRef MyChoice As Integer)

            Select Case MyChoice

                Case 11
                    W.Mode = 1

                Case 12
                    W.Mode = 2

                Case 13
                    W.Mode = 3


            End Select

        End Sub
        ''' <summary>
        ''' Resolves the parent section first, so a call made through a linked section still edits
        ''' its parent. The range is the single stage iST unless AskApplyToAllStages, given the
        ''' range variables and NumStages, widens it before any write. Every edited section is reset
        ''' right after it is written.
        ''' </summary>
        Public Sub ApplyWaterTidalConditions(ByRef DS() As MOD_DesignSectionClass.DesignSection, ByRef DSindex As Integer, ByRef MyChoice As Boolean, ByRef iST As Integer, OptAskApplyToAllStages As Boolean)

            Dim MyN1 As Integer = iST
            Dim MyN2 As Integer = iST
            Dim iParent As Integer = GetMyDSparent(DS, DSindex)
            Dim NumStages As Integer = DS(iParent).GetNumberOfStages

            If OptAskApplyToAllStages Then
                AskApplyToAllStages(OptAskApplyToAllStages, False, iST, MyN1, MyN2, NumStages)
            End If
            ApplyWaterTidalConditions(DS(iParent), MyChoice, MyN1, MyN2)
            ResetCalculatedDesignSection(DS(iParent), False)

            ' Only sections whose LinkIndex equals the parent itself are updated. A section linked
            ' to some other section is not reached.
            For iC As Integer = 0 To DS.GetUpperBound(0)
                If iC <> iParent Then
                    With DS(iC)
                        If .LinkToDesignSection Then
                            ' Linked sections are matched on LinkIndex equal to iParent.
                            If .LinkIndex = iParent Then
                                ApplyWaterTidalConditions(DS(iC), MyChoice, MyN1, MyN2)
                                ResetCalculatedDesignSection(DS(iC), False)
                            End If
                        End If
                    End With
                End If
            Next


        End Sub
        ''' <summary>
        ''' Sets the flag for every wall on each stage from MyN1 to MyN2 inclusive.
        ''' </summary>
        Public Sub ApplyWaterTidalConditions(ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef MyChoice As Boolean, ByRef MyN1 As Integer, ByRef MyN2 As Integer)

            For k As Integer = MyN1 To MyN2
                For i As Integer = 0 To DS.GetNumberOfWalls
                    DS.Staging(i).S(k).Water.IsTidal = MyChoice
                Next
            Next

        End Sub

        ''' <summary>
        ''' Follows the same parent, linked-section and reset order as ApplyWaterTidalConditions,
        ''' but stores an integer equation choice.
        ''' </summary>
        Public Sub ApplyBearingCapEquation(ByRef DS() As MOD_DesignSectionClass.DesignSection, ByRef DSindex As Integer, ByRef MyChoice As Integer, ByRef iST As Integer, OptAskApplyToAllStages As Boolean)

            Dim MyN1 As Integer = iST
            Dim MyN2 As Integer = iST
            Dim iParent As Integer = GetMyDSparent(DS, DSindex)
            Dim NumStages As Integer = DS(iParent).GetNumberOfStages

            If OptAskApplyToAllStages Then
                AskApplyToAllStages(OptAskApplyToAllStages, False, iST, MyN1, MyN2, NumStages)
            End If
            ApplyBearingCapEquation(DS(iParent), MyChoice, MyN1, MyN2)
            ResetCalculatedDesignSection(DS(iParent), False)

            For iC As Integer = 0 To DS.GetUpperBound(0)
                If iC <> iParent Then
                    With DS(iC)
                        If .LinkToDesignSection Then
                            If .LinkIndex = iParent Then
                                ApplyBearingCapEquation(DS(iC), MyChoice, MyN1, MyN2)
                                ResetCalculatedDesignSection(DS(iC), False)
                            End If
                        End If
                    End With
                End If
            Next


        End Sub
        ''' <summary>
        ''' The choice is written to every wall's stages in the range without any check on its
        ''' value.
        ''' </summary>
        Public Sub ApplyBearingCapEquation(ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef MyChoice As Integer, ByRef MyN1 As Integer, ByRef MyN2 As Integer)

            For k As Integer = MyN1 To MyN2
                For i As Integer = 0 To DS.GetNumberOfWalls
                    DS.Staging(i).S(k).Bearing_Capacity_Equation = MyChoice
                Next
            Next

        End Sub

        ''' <summary>
        ''' Follows the same parent, linked-section and reset order as ApplyWaterTidalConditions for
        ''' the custom pile factor-of-safety flag.
        ''' </summary>
        Public Sub ApplyPileFScustom(ByRef DS() As MOD_DesignSectionClass.DesignSection, ByRef DSindex As Integer, ByRef MyChoice As Boolean, ByRef iST As Integer, OptAskApplyToAllStages As Boolean)

            Dim MyN1 As Integer = iST
            Dim MyN2 As Integer = iST
            Dim iParent As Integer = GetMyDSparent(DS, DSindex)
            Dim NumStages As Integer = DS(iParent).GetNumberOfStages

            If OptAskApplyToAllStages Then
                AskApplyToAllStages(OptAskApplyToAllStages, False, iST, MyN1, MyN2, NumStages)
            End If
            ApplyPileFScustom(DS(iParent), MyChoice, MyN1, MyN2)
            ResetCalculatedDesignSection(DS(iParent), False)

            For iC As Integer = 0 To DS.GetUpperBound(0)
                If iC <> iParent Then
                    With DS(iC)
                        If .LinkToDesignSection Then
                            If .LinkIndex = iParent Then
                                ApplyPileFScustom(DS(iC), MyChoice, MyN1, MyN2)
                                ResetCalculatedDesignSection(DS(iC), False)
                            End If
                        End If
                    End With
                End If
            Next


        End Sub
        ''' <summary>
        ''' Every wall's stages from MyN1 to MyN2 get the same flag value.
        ''' </summary>
        Public Sub ApplyPileFScustom(ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef MyChoice As Boolean, ByRef MyN1 As Integer, ByRef MyN2 As Integer)

            For k As Integer = MyN1 To MyN2
                For i As Integer = 0 To DS.GetNumberOfWalls
                    DS.Staging(i).S(k).UseCustomFSpiles = MyChoice
                Next
            Next

        End Sub


    End Class

End Module
