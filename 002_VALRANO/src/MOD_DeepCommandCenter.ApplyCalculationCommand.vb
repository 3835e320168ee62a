' SETS CALCULATION OPTIONS ON DESIGN SECTIONS AND ON THEIR SETTINGS FOR EACH WALL AND STAGE,
' DRIVEN BY NUMERIC COMMAND CODES. THE ARRAY-LEVEL PILE ROUTINES FIRST FIND THE PARENT OF THE
' CHOSEN SECTION AND SETTLE A STAGE RANGE. THEY WRITE THE VALUE INTO THE PARENT THROUGH A
' SINGLE-SECTION OVERLOAD, THEN REPEAT FOR EVERY SECTION LINKED TO THAT PARENT, RESETTING EACH ONE
' AFTER ITS CHANGE. APPLY_CALCULATIONCOMMAND TURNS ONE CODE INTO FIELD WRITES ON THE LEFT WALL
' (STAGING 0), THE RIGHT WALL (STAGING 1) OR BOTH, FOR ONE STAGE OR FOR ALL OF THEM. THE WALL
' FRICTION ROUTINES EDIT WALL INSTANCES DIRECTLY, AND THE HANDLE ROUTINES CHECK THE REASON CODES
' OF A VOICE COMMAND RESULT TO DECIDE WHICH OPTIMIZATION TO RUN.
Imports System.Windows.Forms
Imports System.Math

Partial Module MOD_DeepCommandCenter

    Partial Public Class DeepCommandCenters

        ''' <summary>
        ''' APPLIES THE SHAFT SAFETY FACTOR TO THE PARENT OF THE SELECTED SECTION AND TO EVERY OTHER
        ''' SECTION LINKED TO THAT PARENT. THE STAGE RANGE STARTS AS THE SINGLE STAGE IST.
        ''' </summary>
        Sub ApplyPileFSshaft(ByRef DS() As DesignSection, ByRef DSindex As Integer, ByRef MyChoice As Double, ByRef iST As Integer, ByVal OptAskApplyToAllStages As Boolean)
            'APPLIES TO ALL BASED ON THE PARENT FOR WHICH THE SELECTED DESIGN SECTION IS LINKED TO:
            'CHECK IF A STAGE NUMBER IS CHOSEN:
            Dim MyN1 As Integer = iST, MyN2 As Integer = iST
            ' THE RESOLVED PARENT INDEX, NOT DSINDEX, IS BOTH THE FIRST SECTION WRITTEN AND THE
            ' KEY THAT LINKED SECTIONS ARE MATCHED AGAINST. SO PICKING A LINKED CHILD STILL
            ' UPDATES THE WHOLE GROUP.
            Dim MyIndex As Integer = GetMyDSparent(DS, DSindex)
            ' THE STAGE COUNT COMES FROM THE PARENT ONLY; EVERY LINKED SECTION RECEIVES THE SAME
            ' MYN1..MYN2 RANGE, WHATEVER ITS OWN STAGE COUNT.
            Dim nST As Integer = DS(MyIndex).GetNumberOfStages
            If OptAskApplyToAllStages Then
                Dim OptAskApplyToAllStagesWalls As Boolean = False
                ' MYN1 AND MYN2 ARE HANDED OVER TOGETHER WITH NST; IF THE CALL LEAVES THEM AS THEY
                ' ARE, ONLY STAGE IST IS WRITTEN.
                AskApplyToAllStages(OptAskApplyToAllStages, OptAskApplyToAllStagesWalls, iST, MyN1, MyN2, nST)
            End If
            ' THE PARENT IS WRITTEN FIRST, AND THE LINKED SECTIONS FOLLOW IN ARRAY ORDER.
            ApplyPileFSshaft(DS(MyIndex), MyChoice, MyN1, MyN2)
            ' THE RESET COMES RIGHT AFTER EACH WRITE, SO EVERY SECTION WHOSE VALUE CHANGED ALSO
            ' PASSES THROUGH RESETCALCULATEDDESIGNSECTION.
            ResetCalculatedDesignSection(DS(MyIndex), False)
            ' ONLY DIRECT LINKS COUNT: A SECTION WHOSE LINKINDEX POINTS AT ANOTHER CHILD, AND NOT
            ' AT THE PARENT, IS LEFT UNTOUCHED.
            For i As Integer = 0 To DS.GetUpperBound(0)
                ' THE PARENT IS SKIPPED HERE BECAUSE IT WAS ALREADY SET AND RESET ABOVE. LINKED
                ' SECTIONS ARE MATCHED AGAINST MYINDEX, THE PARENT OF DSINDEX.
                If i <> MyIndex Then
                    If DS(i).LinkToDesignSection = True Then
                        If DS(i).LinkIndex = MyIndex Then
                            ApplyPileFSshaft(DS(i), MyChoice, MyN1, MyN2)
                            ResetCalculatedDesignSection(DS(i), False)
                        End If
                    End If
                End If
            Next
        End Sub
        ''' <summary>
        ''' WRITES MYCHOICE TO EVERY WALL J FROM 0 TO GETNUMBEROFWALLS FOR EVERY STAGE FROM MYN1 TO
        ''' MYN2 INCLUSIVE, WITHOUT CHECKING USERIGHTWALL. FOR EXAMPLE, MYN1 = 2, MYN2 = 4 AND
        ''' GETNUMBEROFWALLS = 1 GIVE 3 STAGES TIMES 2 WALLS = 6 WRITES. IF MYN1 IS GREATER THAN
        ''' MYN2, NOTHING IS WRITTEN.
        ''' </summary>
        Sub ApplyPileFSshaft(ByRef DS As DesignSection, ByRef MyChoice As Double, ByRef MyN1 As Integer, ByRef MyN2 As Integer)
            For i As Integer = MyN1 To MyN2
                For j As Integer = 0 To DS.GetNumberOfWalls
                    DS.Staging(j).S(i).FS_PILE_SHAFT = MyChoice
                Next
            Next
        End Sub
        ''' <summary>
        ''' FOLLOWS THE SAME FLOW AS THE SHAFT VERSION ABOVE: THE PARENT FIRST, THEN EVERY SECTION
        ''' LINKED DIRECTLY TO IT, EACH RESET AFTER ITS WRITE. THE VALUE GOES TO FS_PILE_BEARING
        ''' INSTEAD.
        ''' </summary>
        Sub ApplyPileFSbearing(ByRef DS() As DesignSection, ByRef DSindex As Integer, ByRef MyChoice As Double, ByRef iST As Integer, ByVal OptAskApplyToAllStages As Boolean)
            'APPLIES TO ALL BASED ON THE PARENT FOR WHICH THE SELECTED DESIGN SECTION IS LINKED TO:
            'CHECK IF A STAGE NUMBER IS CHOSEN:
            Dim MyN1 As Integer = iST, MyN2 As Integer = iST
            Dim MyIndex As Integer = GetMyDSparent(DS, DSindex)
            Dim nST As Integer = DS(MyIndex).GetNumberOfStages
            If OptAskApplyToAllStages Then
                Dim OptAskApplyToAllStagesWalls As Boolean = False
                AskApplyToAllStages(OptAskApplyToAllStages, OptAskApplyToAllStagesWalls, iST, MyN1, MyN2, nST)
            End If
            ApplyPileFSbearing(DS(MyIndex), MyChoice, MyN1, MyN2)
            ResetCalculatedDesignSection(DS(MyIndex), False)
            For i As Integer = 0 To DS.GetUpperBound(0)
                If i <> MyIndex Then
                    If DS(i).LinkToDesignSection = True Then
                        If DS(i).LinkIndex = MyIndex Then
                            ApplyPileFSbearing(DS(i), MyChoice, MyN1, MyN2)
                            ResetCalculatedDesignSection(DS(i), False)
                        End If
                    End If
                End If
            Next
        End Sub
        ''' <summary>
        ''' FILLS FS_PILE_BEARING OVER THE SAME WALL AND STAGE GRID AS THE SHAFT OVERLOAD, SO THE
        ''' RANGE RULES AND THE EMPTY-RANGE CASE ARE THE SAME.
        ''' </summary>
        Sub ApplyPileFSbearing(ByRef DS As DesignSection, ByRef MyChoice As Double, ByRef MyN1 As Integer, ByRef MyN2 As Integer)
            For i As Integer = MyN1 To MyN2
                For j As Integer = 0 To DS.GetNumberOfWalls
                    DS.Staging(j).S(i).FS_PILE_BEARING = MyChoice
                Next
            Next
        End Sub
        ''' <summary>
        ''' THE CHOICE ARRIVES AS A DOUBLE BUT IS STORED AS AN INTEGER CODE ON EVERY WALL AND STAGE
        ''' IN THE RANGE.
        ''' </summary>
        Sub ApplyPileSTRcode(ByRef DS As DesignSection, ByRef MyChoice As Double, ByRef MyN1 As Integer, ByRef MyN2 As Integer)
            For i As Integer = MyN1 To MyN2
                For j As Integer = 0 To DS.GetNumberOfWalls
                    ' CINT ROUNDS HALVES TO THE NEAREST EVEN NUMBER, SO 2.5 BECOMES 2 AND 3.5
                    ' BECOMES 4. VALUES OUTSIDE THE INTEGER RANGE RAISE AN OVERFLOW EXCEPTION.
                    DS.Staging(j).S(i).PileSTRcode = CInt(MyChoice)
                Next
            Next
        End Sub
        ''' <summary>
        ''' THE INTEGER ENTRY POINT FOR THE PILE STRUCTURAL CODE. IT FOLLOWS THE SAME ORDER AS THE
        ''' FACTOR OF SAFETY ROUTINES, PARENT FIRST AND THEN LINKED SECTIONS, AND PASSES ITS INTEGER
        ''' CHOICE TO THE DOUBLE OVERLOAD ABOVE, WHICH CONVERTS IT BACK WITH CINT.
        ''' </summary>
        Sub ApplyPileSTRcode(ByRef DS() As DesignSection, ByRef DSindex As Integer, ByRef MyChoice As Integer, ByRef iST As Integer, ByVal OptAskApplyToAllStages As Boolean)
            Dim MyN1 As Integer = iST, MyN2 As Integer = iST
            Dim MyIndex As Integer = GetMyDSparent(DS, DSindex)

            Dim nST As Integer = DS(MyIndex).GetNumberOfStages
            If OptAskApplyToAllStages Then
                Dim OptAskApplyToAllStagesWalls As Boolean = False
                AskApplyToAllStages(OptAskApplyToAllStages, OptAskApplyToAllStagesWalls, iST, MyN1, MyN2, nST)
            End If
            ApplyPileSTRcode(DS(MyIndex), MyChoice, MyN1, MyN2)
            ResetCalculatedDesignSection(DS(MyIndex), False)
            For i As Integer = 0 To DS.GetUpperBound(0)
                If i <> MyIndex Then
                    If DS(i).LinkToDesignSection = True Then
                        If DS(i).LinkIndex = MyIndex Then
                            ApplyPileSTRcode(DS(i), MyChoice, MyN1, MyN2)
                            ResetCalculatedDesignSection(DS(i), False)
                        End If
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' WINDEX SELECTS THE WALL: 0 FOR LEFT, 1 FOR RIGHT, -1 FOR BOTH. THE RIGHT WALL IS WRITTEN
        ''' ONLY WHEN USERIGHTWALL IS SET, SO WINDEX = -1 ON A SINGLE-WALL SECTION UPDATES
        ''' STAGING(0) ALONE. ANY OTHER WINDEX VALUE CHANGES NOTHING.
        ''' </summary>
        Sub Apply_WallAnalysisLEMmethod(ByRef DS As DesignSection, ByRef MyChoice As Integer, ByRef MyN1 As Integer, ByRef MyN2 As Integer, ByRef Windex As Integer)
            If Windex = 0 Or Windex = -1 Then
                For i As Integer = MyN1 To MyN2
                    Apply_WallAnalysisLEMmethod(DS.Staging(0).S(i), MyChoice)
                Next
            End If
            If DS.UseRightWall Then
                If Windex = 1 Or Windex = -1 Then
                    For i As Integer = MyN1 To MyN2
                        Apply_WallAnalysisLEMmethod(DS.Staging(1).S(i), MyChoice)
                    Next
                End If
            End If
        End Sub
        ''' <summary>
        ''' TRANSLATES A COMMAND CODE INTO THE STAGE'S WALLBEAMANALYSISTYPE (1100-1103 GIVE 0-3, AND
        ''' 1063 GIVES 4). A CODE NOT LISTED, SUCH AS 1104, LEAVES THE CURRENT TYPE UNCHANGED.
        ''' </summary>
        Sub Apply_WallAnalysisLEMmethod(ByRef ST As Stage, ByRef MyChoice As Integer)
            Select Case MyChoice
                Case 1100
                    ST.WallBeamAnalysisType = 0                         'SOLDIER PILE
                Case 1101
                    ST.WallBeamAnalysisType = 1                         'SHEET PILE
                Case 1102
                    ST.WallBeamAnalysisType = 2                         'DIAPHRAGM WALL
                Case 1103
                    ST.WallBeamAnalysisType = 3                         'NONE
                Case 1063
                    ST.WallBeamAnalysisType = 4                         'STRUTS
            End Select
        End Sub


        ''' <summary>
        ''' NB IS THE COMMAND CODE, VALID IS THE ON/OFF FLAG FOR SWITCH CODES, AND
        ''' VALUEPARAMETERINTEGER CARRIES THE VALUE FOR CODES 37 AND 38. MYSIDE PICKS THE WALL FOR
        ''' SIDE-SPECIFIC CODES (0 LEFT, 1 RIGHT, 2 BOTH). WALLNUMBER AND APPLYTOALLWALLSB GATE ONLY
        ''' CODES 33 AND 34, PLUS 36 AND 37 ON THE RIGHT WALL.
        ''' </summary>
        Sub Apply_CalculationCommand(ByRef DS As DesignSection, ByVal MyN1 As Integer, ByVal nB As Integer, ByVal VALID As Boolean, ByVal MySIDE As Integer, ByVal ApplyToAllStagesB As Boolean, ByVal ApplyToAllWallsB As Boolean, ByVal WallNumber As Integer, ByRef ValueParameterInteger As Integer)
            Dim iB, nE, i, j, nWalls As Integer, higherWaterEL As Double
            iB = MyN1
            nE = MyN1
            i = MyN1
            ' WITHOUT APPLYTOALLSTAGESB THE LOOP RUNS ONCE, FOR STAGE MYN1. WITH IT, STAGES 0
            ' THROUGH GETNUMBEROFSTAGES INCLUSIVE ARE WRITTEN AND MYN1 IS IGNORED.
            If ApplyToAllStagesB Then
                iB = 0
                nE = DS.GetNumberOfStages
            End If
            For i = iB To nE
                ' CODES 33 AND 34 ARE GATED BY WALLNUMBER AND APPLYTOALLWALLSB, NOT BY MYSIDE, SO
                ' THEY REACH THE LEFT WALL EVEN WHEN MYSIDE = 1.
                If WallNumber = 0 Or ApplyToAllWallsB Then
                    Select Case nB
                        Case 33
                            DS.Staging(0).S(i).UseWallKaC = VALID
                        Case 34
                            DS.Staging(0).S(i).UseWallKpC = VALID
                    End Select
                End If
                ' MYSIDE 0 OR 2 SENDS THE SIDE-SPECIFIC CODES TO STAGING(0); MYSIDE 1 SKIPS THIS
                ' WHOLE BLOCK.
                If MySIDE = 0 Or MySIDE = 2 Then
                    'LEFT WALL:
                    If (nB >= 0 And nB <= 6) Or nB = 70 Or nB = 75 Then
                        Select Case nB
                            Case 0
                                DS.Staging(0).S(i).Drive_PressureMethod = 0
                            Case 1
                                DS.Staging(0).S(i).Drive_PressureMethod = 1
                            Case 2
                                DS.Staging(0).S(i).Drive_PressureMethod = 2
                            Case 3
                                DS.Staging(0).S(i).Drive_PressureMethod = 3
                            Case 4
                                DS.Staging(0).S(i).Drive_PressureMethod = 5
                            Case 5
                                DS.Staging(0).S(i).Drive_PressureMethod = 4
                            Case 6
                                DS.Staging(0).S(i).Drive_PressureMethod = 6
                            Case 70
                                DS.Staging(0).S(i).Drive_PressureMethod = 8
                            Case 75
                                DS.Staging(0).S(i).Drive_PressureMethod = 9
                        End Select
                    End If
                    If nB = 60 Then DS.Staging(0).S(i).Drive_PressureMethod = 7
                    If nB = 7 Then DS.Staging(0).S(i).UseWallFRA = VALID
                    ' CODES 8 AND 9 SWAP: 8 GIVES RESIST METHOD 1 AND 9 GIVES 0. CODES 10, 11, 61
                    ' AND 62 GIVE METHODS 2, 3, 4 AND 5.
                    If nB >= 8 And nB <= 11 Then
                        Select Case nB
                            Case 8
                                DS.Staging(0).S(i).Resist_PressureMethod = 1
                            Case 9
                                DS.Staging(0).S(i).Resist_PressureMethod = 0
                            Case 10
                                DS.Staging(0).S(i).Resist_PressureMethod = 2
                            Case 11
                                DS.Staging(0).S(i).Resist_PressureMethod = 3
                        End Select
                    End If
                    If nB = 61 Then DS.Staging(0).S(i).Resist_PressureMethod = 4
                    If nB = 62 Then DS.Staging(0).S(i).Resist_PressureMethod = 5
                    If nB = 63 Then DS.Staging(0).S(i).ArchingSettingsNL.ConsiderArching = VALID
                    If nB = 64 Then DS.Staging(0).S(i).UseRowesMomentReduction = VALID
                    If nB = 73 Then DS.Staging(0).S(i).Drive_Use3D = VALID
                    If nB = 74 Then DS.Staging(0).S(i).RES_Use3D = VALID
                    ' TURNING FRP OFF ALSO CLEARS THE KP EQUATION CHOICE THAT CODES 29 AND 30 SET.
                    ' TURNING IT ON LEAVES THAT CHOICE AS IT IS.
                    If nB = 12 Then
                        DS.Staging(0).S(i).UseWallFRP = VALID
                        If VALID = False Then DS.Staging(0).S(i).RESIST_KP_EQUATION_DFR = 0
                    End If
                    ' THE WATER MODE IS STORED FOR EACH STAGE ON WATER(0, I). CODES 13-16 GIVE
                    ' MODES 1-4, AND CODES 72 AND 76 GIVE MODES 5 AND 6.
                    If (nB >= 13 And nB <= 16) Or nB = 72 Or nB = 76 Then
                        Select Case nB
                            Case 13
                                DS.Water(0, i).Mode = 1
                            Case 14
                                DS.Water(0, i).Mode = 2
                            Case 15
                                DS.Water(0, i).Mode = 3
                            Case 16
                                DS.Water(0, i).Mode = 4
                            Case 72
                                DS.Water(0, i).Mode = 5
                            Case 76
                                DS.Water(0, i).Mode = 6
                        End Select
                        If DS.UseRightWall And DS.GetNumberOfWalls > 0 Then
                            DS.Water(1, i).Mode = DS.Water(0, i).Mode    'SET FOR BOTH WALLS.
                        End If
                    End If

                    If nB = 77 Then DS.Staging(0).S(i).UseNetWaterForceMethod = VALID
                    If nB = 78 Then DS.Staging(0).S(i).EQ_UseAutoActiveSearchFX_EQ = VALID
                    If nB = 79 Then DS.Staging(0).S(i).EQ_MO_TO_ROCK = VALID
                    If nB = 80 Then DS.Staging(0).S(i).CALTRANS_Settings.UseCantileverDeflectionMethod = VALID
                    If nB = 81 Then DS.Staging(0).S(i).Drive_PressureMethod = 15

                    ' CODE 17 FROM THE LEFT SIDE ALSO SETS EQ_USE ON THE RIGHT WALL WHEN ONE
                    ' EXISTS. FROM THE RIGHT SIDE, ONLY THE RIGHT WALL IS SET.
                    If nB = 17 Then
                        DS.Staging(0).S(i).EQ_Use = VALID
                        If DS.UseRightWall And DS.GetNumberOfWalls > 0 Then DS.Staging(1).S(i).EQ_Use = VALID
                    End If
                    If nB = 18 Then DS.Staging(0).S(i).AnalyzeSlopeStability = VALID
                    ' CODE 19 IS A SECTION-WIDE FLAG, SO EXTRA LOOP PASSES ONLY REWRITE THE SAME
                    ' VALUE.
                    If nB = 19 Then DS.Auto_Redesign_Supports = VALID
                    ' NWALLS IS REUSED HERE AS THE BASE CODE 26, NOT AS A WALL COUNT. CODE 26
                    ' GIVES 0, 27 GIVES 2 AND 28 GIVES 1, AND CODE 39 BELOW GIVES 3.
                    nWalls = 26
                    If nB >= nWalls And nB <= nWalls + 2 Then
                        Select Case nB
                            Case nWalls
                                DS.Staging(0).S(i).DriveType_PressuresBelowGrade = 0
                            Case nWalls + 1
                                DS.Staging(0).S(i).DriveType_PressuresBelowGrade = 2
                            Case nWalls + 2
                                DS.Staging(0).S(i).DriveType_PressuresBelowGrade = 1
                        End Select
                    End If
                    If nB = 39 Then DS.Staging(0).S(i).DriveType_PressuresBelowGrade = 3
                    ' CODES 29 AND 30 SHARE RESIST_KP_EQUATION_DFR. TURNING ONE ON SETS 1 OR 3;
                    ' TURNING ONE OFF SETS 0, WHICHEVER OF THE TWO WAS ACTIVE. SO SWITCHING 30 OFF
                    ' ALSO CLEARS A 1 LEFT BY CODE 29.
                    If nB = 29 Then
                        If VALID = True Then
                            DS.Staging(0).S(i).RESIST_KP_EQUATION_DFR = 1
                        Else
                            DS.Staging(0).S(i).RESIST_KP_EQUATION_DFR = 0
                        End If
                    End If
                    If nB = 30 Then
                        If VALID = True Then
                            DS.Staging(0).S(i).RESIST_KP_EQUATION_DFR = 3
                        Else
                            DS.Staging(0).S(i).RESIST_KP_EQUATION_DFR = 0
                        End If
                    End If
                    If nB = 31 Then DS.Staging(0).S(i).Use_UserTiebackGEOFS = VALID
                    ' CODE 38, LIKE CODE 37, TAKES ITS VALUE FROM VALUEPARAMETERINTEGER, NOT FROM
                    ' VALID.
                    If nB = 38 Then DS.Staging(0).S(i).TiebackSTRmode = ValueParameterInteger
                    ' CODES 50-53 SET THE SAME FIELD AS APPLY_WALLANALYSISLEMMETHOD, WITH TYPES
                    ' 0-3, BUT THEY OFFER NO TYPE 4.
                    Select Case nB
                        Case 50
                            DS.Staging(0).S(i).WallBeamAnalysisType = 0
                        Case 51
                            DS.Staging(0).S(i).WallBeamAnalysisType = 1
                        Case 52
                            DS.Staging(0).S(i).WallBeamAnalysisType = 2
                        Case 53
                            DS.Staging(0).S(i).WallBeamAnalysisType = 3
                    End Select
                End If
                ' CODE 20 SITS OUTSIDE THE SIDE CHECK AND IS SECTION-WIDE, SO IT APPLIES FOR ANY
                ' MYSIDE.
                If nB = 20 Then DS.DEEP_RED.Use_Toe_FS = VALID

                ' CODE 21 IGNORES THE STAGE RANGE AND SETS USECOST ON EVERY STAGE, REUSING NWALLS
                ' AS THE STAGE COUNT. WHEN THE OUTER LOOP COVERS SEVERAL STAGES, THE SAME WRITES
                ' REPEAT AND GIVE THE SAME RESULT.
                If nB = 21 Then
                    nWalls = DS.GetNumberOfStages
                    For j = 0 To nWalls
                        DS.Staging(0).S(j).UseCost = VALID
                        If DS.UseRightWall And DS.GetNumberOfWalls > 0 Then DS.Staging(1).S(j).UseCost = DS.Staging(0).S(j).UseCost
                    Next
                End If
                ' CODES 22 AND 23-25 TARGET DS.STAGECUR, NOT THE LOOP STAGE I, SO
                ' APPLYTOALLSTAGESB DOES NOT SPREAD THEM TO OTHER STAGES.
                If nB = 22 Then
                    j = DS.StageCur
                    DS.Staging(0).S(j).UseAutoSchedule = VALID
                    If DS.UseRightWall And DS.GetNumberOfWalls > 0 Then DS.Staging(1).S(j).UseAutoSchedule = DS.Staging(0).S(j).UseAutoSchedule
                End If
                If (nB >= 23 And nB <= 25) Then
                    j = DS.StageCur
                    Select Case nB
                        Case 23
                            DS.Staging(0).S(j).UndrainedAnalysis = 0
                        Case 24
                            DS.Staging(0).S(j).UndrainedAnalysis = 1
                        Case 25
                            DS.Staging(0).S(j).UndrainedAnalysis = 2
                    End Select
                    If DS.UseRightWall And DS.GetNumberOfWalls > 0 Then DS.Staging(1).S(j).UndrainedAnalysis = DS.Staging(0).S(j).UndrainedAnalysis
                    ' WHEN ISCALCULATED IS SET, A CHANGE OF UNDRAINED MODE PASSES THE LEFT WALL'S
                    ' STAGE ARRAY TO RESETCALCULATED.
                    If IsCalculated Then ResetCalculated(DS.Staging(0).S, 0, True)
                End If

                If nB = 32 Then DS.Staging(0).S(i).WedgeSettings.UseWedgeOptimization = VALID
                ' CODE 35 ACTS ON WATER(0, I) FOR ANY MYSIDE, AND IT SETS THE TYPE TO 2 WHETHER
                ' VALID IS TRUE OR FALSE.
                If nB = 35 Then
                    DS.Water(0, i).UseLining = VALID
                    ' BOTH LEVELS ARE RAISED TO THE HIGHER ONE: ZEXC = 10 AND Z = 12 LEAVE BOTH AT
                    ' 12.
                    higherWaterEL = Max(DS.Water(0, i).Zexc, DS.Water(0, i).Z)
                    DS.Water(0, i).Zexc = higherWaterEL
                    DS.Water(0, i).Z = higherWaterEL
                    DS.Water(0, i).Type = 2
                End If
                If nB = 36 Then DS.Staging(0).S(i).IncludeWallFrictionForClays = VALID

                If nB = 37 Then DS.Staging(0).S(i).SlopeCharacterize = ValueParameterInteger

                'WALL 2:
                If DS.UseRightWall Then
                    ' ON THE RIGHT WALL THIS GATE ALSO COVERS CODES 36 AND 37, WHICH ARE APPLIED
                    ' TO THE LEFT WALL WITH NO SUCH GATE.
                    If WallNumber = 0 Or ApplyToAllWallsB Then
                        Select Case nB
                            Case 33
                                DS.Staging(1).S(i).UseWallKaC = VALID
                            Case 34
                                DS.Staging(1).S(i).UseWallKpC = VALID
                            Case 36
                                DS.Staging(1).S(i).IncludeWallFrictionForClays = VALID
                            Case 37
                                DS.Staging(1).S(i).SlopeCharacterize = ValueParameterInteger
                        End Select
                    End If
                    If MySIDE = 1 Or MySIDE = 2 Then
                        'RIGHT:
                        If (nB >= 0 And nB <= 6) Or nB = 70 Or nB = 75 Then
                            Select Case nB
                                Case 0
                                    DS.Staging(1).S(i).Drive_PressureMethod = 0
                                Case 1
                                    DS.Staging(1).S(i).Drive_PressureMethod = 1
                                Case 2
                                    DS.Staging(1).S(i).Drive_PressureMethod = 2
                                Case 3
                                    DS.Staging(1).S(i).Drive_PressureMethod = 3
                                Case 4
                                    DS.Staging(1).S(i).Drive_PressureMethod = 5
                                Case 5
                                    DS.Staging(1).S(i).Drive_PressureMethod = 4
                                Case 6
                                    DS.Staging(1).S(i).Drive_PressureMethod = 6
                                Case 70
                                    DS.Staging(1).S(i).Drive_PressureMethod = 8
                                Case 75
                                    DS.Staging(1).S(i).Drive_PressureMethod = 9
                            End Select
                        End If
                        If nB = 60 Then DS.Staging(1).S(i).Drive_PressureMethod = 7
                        If nB = 7 Then DS.Staging(1).S(i).UseWallFRA = VALID
                        If nB >= 8 And nB <= 11 Then
                            Select Case nB
                                Case 8
                                    DS.Staging(1).S(i).Resist_PressureMethod = 1
                                Case 9
                                    DS.Staging(1).S(i).Resist_PressureMethod = 0
                                Case 10
                                    DS.Staging(1).S(i).Resist_PressureMethod = 2
                                Case 11
                                    DS.Staging(1).S(i).Resist_PressureMethod = 3
                            End Select
                        End If
                        If nB = 61 Then DS.Staging(1).S(i).Resist_PressureMethod = 4
                        If nB = 62 Then DS.Staging(1).S(i).Resist_PressureMethod = 5
                        If nB = 63 Then DS.Staging(1).S(i).ArchingSettingsNL.ConsiderArching = VALID
                        If nB = 64 Then DS.Staging(1).S(i).UseRowesMomentReduction = VALID
                        If nB = 73 Then DS.Staging(1).S(i).Drive_Use3D = VALID
                        If nB = 74 Then DS.Staging(1).S(i).RES_Use3D = VALID
                        If nB = 12 Then
                            DS.Staging(1).S(i).UseWallFRP = VALID
                            If VALID = False Then DS.Staging(1).S(i).RESIST_KP_EQUATION_DFR = 0
                        End If
                        ' AS ON THE LEFT SIDE, THE MODE IS WRITTEN TO WATER(0, I) AND THEN
                        ' MIRRORED TO WATER(1, I), SO BOTH ENTRIES END EQUAL WHICHEVER SIDE WAS
                        ' CHOSEN.
                        If (nB >= 13 And nB <= 16) Or nB = 72 Or nB = 76 Then
                            Select Case nB
                                Case 13
                                    DS.Water(0, i).Mode = 1
                                Case 14
                                    DS.Water(0, i).Mode = 2
                                Case 15
                                    DS.Water(0, i).Mode = 3
                                Case 16
                                    DS.Water(0, i).Mode = 4
                                Case 72
                                    DS.Water(0, i).Mode = 5
                                Case 76
                                    DS.Water(0, i).Mode = 6

                            End Select
                            If DS.UseRightWall And DS.GetNumberOfWalls > 0 Then
                                DS.Water(1, i).Mode = DS.Water(0, i).Mode    'SET FOR BOTH WALLS.
                            End If
                        End If

                        If nB = 77 Then DS.Staging(1).S(i).UseNetWaterForceMethod = VALID
                        If nB = 78 Then DS.Staging(1).S(i).EQ_UseAutoActiveSearchFX_EQ = VALID
                        If nB = 79 Then DS.Staging(1).S(i).EQ_MO_TO_ROCK = VALID
                        If nB = 80 Then DS.Staging(1).S(i).CALTRANS_Settings.UseCantileverDeflectionMethod = VALID
                        If nB = 81 Then DS.Staging(1).S(i).Drive_PressureMethod = 15

                        If nB = 17 Then DS.Staging(1).S(i).EQ_Use = VALID
                        ' CODE 18 CHOSEN ON THE RIGHT SIDE ALSO SETS THE LEFT WALL, SO SLOPE
                        ' STABILITY STAYS THE SAME ON BOTH WALLS.
                        If nB = 18 Then
                            DS.Staging(1).S(i).AnalyzeSlopeStability = VALID
                            DS.Staging(0).S(i).AnalyzeSlopeStability = VALID
                        End If
                        If nB = 19 Then DS.Auto_Redesign_Supports = VALID

                        ' WITH MYSIDE 1 OR 2, CODE 20 IS WRITTEN A SECOND TIME, WITH THE SAME
                        ' VALUE, AFTER THE SECTION-WIDE WRITE ABOVE.
                        If nB = 20 Then DS.DEEP_RED.Use_Toe_FS = VALID
                        nWalls = 26
                        If nB >= nWalls And nB <= nWalls + 2 Then
                            Select Case nB
                                Case nWalls
                                    DS.Staging(1).S(i).DriveType_PressuresBelowGrade = 0
                                Case nWalls + 1
                                    DS.Staging(1).S(i).DriveType_PressuresBelowGrade = 2
                                Case nWalls + 2
                                    DS.Staging(1).S(i).DriveType_PressuresBelowGrade = 1
                            End Select
                        End If
                        If nB = 39 Then DS.Staging(1).S(i).DriveType_PressuresBelowGrade = 3
                        If nB = 29 Then
                            If VALID = True Then
                                DS.Staging(1).S(i).RESIST_KP_EQUATION_DFR = 1
                            Else
                                DS.Staging(1).S(i).RESIST_KP_EQUATION_DFR = 0
                            End If
                        End If
                        If nB = 30 Then
                            If VALID = True Then
                                DS.Staging(1).S(i).RESIST_KP_EQUATION_DFR = 3
                            Else
                                DS.Staging(1).S(i).RESIST_KP_EQUATION_DFR = 0
                            End If
                        End If
                        If nB = 31 Then DS.Staging(1).S(i).Use_UserTiebackGEOFS = VALID
                        If nB = 38 Then DS.Staging(1).S(i).TiebackSTRmode = ValueParameterInteger
                        Select Case nB
                            Case 50
                                DS.Staging(1).S(i).WallBeamAnalysisType = 0
                            Case 51
                                DS.Staging(1).S(i).WallBeamAnalysisType = 1
                            Case 52
                                DS.Staging(1).S(i).WallBeamAnalysisType = 2
                            Case 53
                                DS.Staging(1).S(i).WallBeamAnalysisType = 3
                        End Select
                    End If

                    ' CODES 32 AND 35 ON THE RIGHT WALL ARE OUTSIDE THE MYSIDE CHECK, SO ANY SIDE
                    ' UPDATES BOTH WALLS WHEN A RIGHT WALL EXISTS.
                    If nB = 32 Then DS.Staging(1).S(i).WedgeSettings.UseWedgeOptimization = VALID
                    If nB = 35 Then
                        DS.Water(1, i).UseLining = VALID
                        higherWaterEL = Max(DS.Water(1, i).Zexc, DS.Water(1, i).Z)
                        DS.Water(1, i).Zexc = higherWaterEL
                        DS.Water(1, i).Z = higherWaterEL
                        DS.Water(1, i).Type = 2
                        ' IF THE LEFT EXCAVATION LEVEL ALREADY EQUALS THE RIGHT LEVEL, NOTHING
                        ' MORE CHANGES. OTHERWISE BOTH TAKE THE HIGHER VALUE: LEFT ZEXC = 12 AND
                        ' RIGHT Z = 9 LEAVE BOTH AT 12.
                        If DS.Water(0, i).Zexc = DS.Water(1, i).Z Then

                        Else
                            higherWaterEL = Max(DS.Water(0, i).Zexc, DS.Water(1, i).Z)
                            DS.Water(0, i).Zexc = higherWaterEL
                            DS.Water(1, i).Z = higherWaterEL
                        End If
                    End If
                End If
                ' THIS STEP AND THE CODE 22-25 STEPS BELOW RUN OUTSIDE THE USERIGHTWALL CHECK.
                ' THEY WRITE STAGING(1) DIRECTLY AND COPY THE VALUE BACK TO STAGING(0) ONLY WHEN A
                ' RIGHT WALL EXISTS.
                If nB = 21 Then
                    nWalls = DS.GetNumberOfStages
                    For j = 0 To nWalls
                        DS.Staging(1).S(j).UseCost = VALID
                        If DS.UseRightWall And DS.GetNumberOfWalls > 0 Then DS.Staging(0).S(j).UseCost = DS.Staging(1).S(j).UseCost
                    Next
                End If
                If nB = 22 Then
                    j = DS.StageCur
                    DS.Staging(1).S(j).UseAutoSchedule = VALID
                    If DS.UseRightWall And DS.GetNumberOfWalls > 0 Then DS.Staging(0).S(j).UseAutoSchedule = DS.Staging(1).S(j).UseAutoSchedule
                End If
                If nB >= 23 And nB <= 25 Then
                    j = DS.StageCur
                    Select Case nB
                        Case 23
                            DS.Staging(1).S(j).UndrainedAnalysis = 0
                        Case 24
                            DS.Staging(1).S(j).UndrainedAnalysis = 1
                        Case 25
                            DS.Staging(1).S(j).UndrainedAnalysis = 2
                    End Select
                    If DS.UseRightWall And DS.GetNumberOfWalls > 0 Then DS.Staging(0).S(j).UndrainedAnalysis = DS.Staging(1).S(j).UndrainedAnalysis
                    ' THE RESET AGAIN TARGETS THE LEFT WALL'S STAGES, SO WITH ISCALCULATED SET IT
                    ' RUNS TWICE PER LOOP PASS FOR CODES 23-25.
                    If IsCalculated Then ResetCalculated(DS.Staging(0).S, 0, True)
                End If
            Next
        End Sub

        ''' <summary>
        ''' CLEARS THE FRICTION TYPE ON EACH WALL INDEX FROM 0 TO GETNUMBEROFWALLS; THE NEXT
        ''' OVERLOAD DOES THE SAME FOR ONE WALL INSTANCE.
        ''' </summary>
        Sub Apply_WallFrictionToZero(ByRef DS As DesignSection)
            For i As Integer = 0 To DS.GetNumberOfWalls
                DS.Staging(i).MyWall.DFrictionType = 0
            Next
        End Sub
        Sub Apply_WallFrictionToZero(ByRef MyW As WallInstance)
            MyW.DFrictionType = 0
        End Sub
        ''' <summary>
        ''' WITH OPTCHECKIFAPPLICABLE FALSE, EVERY WALL WITH A NONZERO FRICTION TYPE SWITCHES TO
        ''' TYPE 1, WITH DFR_AP = 0 AND A SEPARATE ACTIVE DELTA. WITH IT TRUE, THE CHANGE ALSO NEEDS
        ''' USECONVENTIONAL AND A STAGE USING DRIVE METHOD 14. WALLS WITH TYPE 0 ARE NEVER CHANGED.
        ''' </summary>
        Sub Apply_AASHTO17_GSBTW2_WallFriction(ByRef DS As DesignSection, ByVal OptCheckIfApplicable As Boolean)
            If OptCheckIfApplicable Then
                If DS.UseConventional = False Then Exit Sub
                Dim nWalls As Integer = DS.GetNumberOfWalls
                ' METHODSAME IS DECLARED OUTSIDE THE WALL LOOP, SO ONCE ONE WALL HAS A STAGE WITH
                ' METHOD 14, IT STAYS TRUE FOR THE WALLS AFTER IT.
                Dim METHODSAME As Boolean
                For i As Integer = 0 To nWalls
                    For j As Integer = 0 To DS.GetNumberOfStages
                        ' EXIT FOR LEAVES ONLY THE STAGE LOOP; THE WALL LOOP CONTINUES WITH THE
                        ' FRICTION CHECK.
                        If DS.Staging(i).S(j).Drive_PressureMethod = 14 Then METHODSAME = True : Exit For
                    Next
                    If DS.Staging(i).MyWall.DFrictionType > 0 And METHODSAME Then
                        DS.Staging(i).MyWall.DFrictionType = 1
                        DS.Staging(i).MyWall.DFR_AP = 0
                        DS.Staging(i).MyWall.OptUseDifferentActiveDelta = True
                    End If
                Next
            Else
                Dim nWalls As Integer = DS.GetNumberOfWalls
                For i As Integer = 0 To nWalls
                    If DS.Staging(i).MyWall.DFrictionType > 0 Then
                        DS.Staging(i).MyWall.DFrictionType = 1
                        DS.Staging(i).MyWall.DFR_AP = 0
                        DS.Staging(i).MyWall.OptUseDifferentActiveDelta = True
                    End If
                Next
            End If
        End Sub

        ''' <summary>
        ''' ONLY REASON CODE -98 IS ACTED ON; ANY OTHER RESULT RETURNS WITHOUT CHANGING THE
        ''' SECTIONS.
        ''' </summary>
        Sub HandlePerformCommands(ByRef MyVC As MyVoiceCommandActionResult, ByRef DS() As DesignSection, ByRef DSindex As Integer, ByRef MyN As Integer, ByRef P3 As Project3D_Deep)
            If MyVC.MyReasonActs.Contains(-98) Then
                HandleOptimize(MyVC, DS, DSindex, P3)
                Exit Sub
            End If
        End Sub

        ''' <summary>
        ''' REASON CODE -50 NARROWS THE OPTIMIZATION TO WALL EMBEDMENT. WITHOUT IT,
        ''' OPTIMIZEDESIGNSECTIONS RUNS ON THE SAME SECTIONS, INDEX AND PROJECT.
        ''' </summary>
        Sub HandleOptimize(ByRef MyVC As MyVoiceCommandActionResult, ByRef DS() As DesignSection, ByRef DSindex As Integer, ByRef P3 As Project3D_Deep)
            If MyVC.MyReasonActs.Contains(-50) Then
                HandleOptimizeWallEmbedment(MyVC, DS, DSindex, P3)
                Exit Sub
            End If
            OptimizeDesignSections(DS, DSindex, P3)
        End Sub


    End Class
End Module
