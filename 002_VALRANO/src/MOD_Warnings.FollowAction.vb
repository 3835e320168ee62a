' Applies the corrective action attached to a design warning. The warning's BaseID decides which
' input value is overwritten with the warning's recommended value. When the caller asks for it,
' BaseID also decides which editing form is built for the affected object. WLindex is first turned
' into left, right and both flags, which steer stage-level edits to the left stage list, the right
' stage list or both. Targets are found through the warning's DSindex, Index, WLindex and StageNo
' fields in the soil, tieback and design-section arrays passed in. Most data-changing branches
' finish by marking the warning resolved.
Option Explicit On

Partial Module MOD_Warnings

    Partial Class Warning

        ''' <summary>
        ''' Position of the item a warning points at. FollowAction reads it as a soil index, tieback
        ''' index, support index or wall-element index depending on BaseID, and hands it to
        ''' FRM_ModSupport as its first argument.
        ''' </summary>
        Public Index As Integer

        ''' <summary>
        ''' Acts on the warning passed as W, not on Me. DS is ByVal, but an array is a reference
        ''' type, so writes to DS(...) land in the caller's array. With LaunchFormB False, only data
        ''' is changed and no form object is created.
        ''' </summary>
        Public Function FollowAction(ByRef W As Warning,
                                     ByVal DS() As DesignSection,
                                     ByRef SL() As Soil,
                                     ByRef STR() As Strut,
                                     ByRef SLB() As ConcreteSection,
                                     ByRef TB() As Tieback,
                                     ByRef LaunchFormB As Boolean,
                                     ByRef tempBwallEdited As Boolean,
                                     ByRef P3 As Project3D_Deep) As Boolean

            ' Side flags come from WLindex: -1 sets all three, 0 sets only the left flag, and 1
            ' sets only the right flag. Any other value leaves all three False, so the stage-level
            ' cases below write nothing yet still mark the warning resolved.
            Dim LaunchL As Boolean = False
            Dim LaunchR As Boolean = False
            Dim LaunchBoth As Boolean = False
            Select Case W.WLindex
                Case Is = -1
                    LaunchL = True
                    LaunchR = True
                    LaunchBoth = True
                Case Is = 0
                    LaunchL = True
                    LaunchR = False
                Case Is = 1
                    LaunchL = False
                    LaunchR = True
            End Select

            ' now based on the warning update data and launch specific forms
            Select Case W.BaseID
                ' BaseIDs 0 to 16 change no data and never set IsResolved. They only construct a
                ' form when LaunchFormB is True.
                Case Is = 0
                    ' The form is constructed and then disposed without ShowDialog, so whatever it
                    ' does happens inside its constructor.
                    If LaunchFormB = True Then Dim FP0 As New FRM_Wall(False, DS(W.DSindex).MyWallIndex(W.WLindex), tempBwallEdited) : FP0.Dispose()
                Case Is = 1
                    If LaunchFormB = True Then Dim FP1 As New FRM_Wall(False, DS(W.DSindex).MyWallIndex(W.WLindex), tempBwallEdited) : FP1.Dispose()
                Case Is = 2
                    If LaunchFormB = True Then Dim FP2 As New FRM_Wall(False, DS(W.DSindex).MyWallIndex(W.WLindex), tempBwallEdited) : FP2.Dispose()
                Case Is = 3
                    If LaunchFormB = True Then Dim FP3 As New FRM_Wall(False, DS(W.DSindex).MyWallIndex(W.WLindex), tempBwallEdited) : FP3.Dispose()
                Case Is = 4
                    ' Unlike cases 0 to 3, the FRM_Wall instances for BaseIDs 4 and 5 are not
                    ' disposed here.
                    If LaunchFormB = True Then Dim FP4 As New FRM_Wall(False, DS(W.DSindex).MyWallIndex(W.WLindex), tempBwallEdited)
                Case Is = 5
                    If LaunchFormB = True Then Dim FP5 As New FRM_Wall(False, DS(W.DSindex).MyWallIndex(W.WLindex), tempBwallEdited)
                Case Is = 6
                    ' FRM_ModSupport receives the warning's Index, StageNo and DSindex, and is
                    ' disposed straight after construction, as in the wall cases.
                    If LaunchFormB = True Then Dim FM0 As New FRM_ModSupport(W.Index, W.StageNo, W.DSindex, tempBwallEdited) : FM0.Dispose()
                Case Is = 7
                    If LaunchFormB = True Then Dim FM1 As New FRM_ModSupport(W.Index, W.StageNo, W.DSindex, tempBwallEdited) : FM1.Dispose()
                Case Is = 8
                    If LaunchFormB = True Then Dim FM2 As New FRM_ModSupport(W.Index, W.StageNo, W.DSindex, tempBwallEdited) : FM2.Dispose()
                Case Is = 9
                    If LaunchFormB = True Then Dim FM3 As New FRM_ModSupport(W.Index, W.StageNo, W.DSindex, tempBwallEdited) : FM3.Dispose()
                Case Is = 10
                    If LaunchFormB = True Then Dim FM4 As New FRM_ModSupport(W.Index, W.StageNo, W.DSindex, tempBwallEdited) : FM4.Dispose()
                Case Is = 11
                    If LaunchFormB = True Then Dim FQW0 As New FRM_QuickWall(W.DSindex, W.WLindex, tempBwallEdited, False) : FQW0.Dispose()
                Case Is = 12
                    If LaunchFormB = True Then Dim FQW1 As New FRM_QuickWall(W.DSindex, W.WLindex, tempBwallEdited, False) : FQW1.Dispose()
                Case Is = 13
                    If LaunchFormB = True Then Dim FQW2 As New FRM_QuickWall(W.DSindex, W.WLindex, tempBwallEdited, False) : FQW2.Dispose()
                Case Is = 14
                    If LaunchFormB = True Then Dim FQW3 As New FRM_QuickWall(W.DSindex, W.WLindex, tempBwallEdited, False) : FQW3.Dispose()
                ' BaseIDs 15 and 16, like 20 to 25, 52, 59, 61 and 68, have no statements, so the
                ' warning stays unresolved and nothing is written.
                Case Is = 15
                Case Is = 16
                Case Is = 17
                    ' The value is written before the dialog opens, so the form sees the
                    ' recommended value. ShowDialog blocks until the form closes, and IsResolved
                    ' is set afterwards whatever the user did there. If ValueRec cannot be
                    ' converted, CDbl throws before IsResolved is reached.
                    DS(W.DSindex).MyWall(W.WLindex).DFRP = CDbl(W.ValueRec)
                    If LaunchFormB = True Then Dim FQW17 As New FRM_QuickWall(W.DSindex, W.WLindex, tempBwallEdited, False) : FQW17.ShowDialog() : FQW17.Dispose()
                    W.IsResolved = True
                Case Is = 18
                    DS(W.DSindex).MyWall(W.WLindex).DFR = CDbl(W.ValueRec)
                    If LaunchFormB = True Then Dim FQW18 As New FRM_QuickWall(W.DSindex, W.WLindex, tempBwallEdited, False) : FQW18.ShowDialog() : FQW18.Dispose()
                    W.IsResolved = True

                Case Is = 19
                    ' Soil cases index SL with W.Index; DSindex is only passed on to the SoilData
                    ' form. Here the form is disposed after ShowDialog, while from case 26 on the
                    ' soil forms are shown but not disposed in this method.
                    SL(W.Index).KpP = CDbl(W.ValueRec)
                    If LaunchFormB = True Then Dim FS19 As New SoilData(W.DSindex, W.Index, True) : FS19.ShowDialog() : FS19.Dispose()
                    W.IsResolved = True
                Case Is = 20
                Case Is = 21
                Case Is = 22
                Case Is = 23
                Case Is = 24
                Case Is = 25
                Case Is = 26
                    SL(W.Index).FR = CDbl(W.ValueRec)
                    If LaunchFormB = True Then Dim FS26 As New SoilData(W.DSindex, W.Index, True) : FS26.ShowDialog()
                    W.IsResolved = True

                Case Is = 27
                    SL(W.Index).FR = CDbl(W.ValueRec)
                    If LaunchFormB = True Then Dim FS27 As New SoilData(W.DSindex, W.Index, True) : FS27.ShowDialog()
                    W.IsResolved = True
                ' Case 28 writes no value. It only opens the soil form and marks the warning
                ' resolved, even when LaunchFormB is False.
                Case Is = 28
                    If LaunchFormB = True Then Dim FS28 As New SoilData(W.DSindex, W.Index, True) : FS28.ShowDialog()
                    W.IsResolved = True
                Case Is = 29
                    SL(W.Index).FR = CDbl(W.ValueRec)
                    If LaunchFormB = True Then Dim FS29 As New SoilData(W.DSindex, W.Index, True) : FS29.ShowDialog()
                    W.IsResolved = True
                Case Is = 30
                    ' Case 30 ignores ValueRec and copies the soil's FRcv into FRpeak, so the two
                    ' are equal afterwards.
                    SL(W.Index).FRpeak = SL(W.Index).FRcv
                    If LaunchFormB = True Then Dim FS30 As New SoilData(W.DSindex, W.Index, True) : FS30.ShowDialog()
                    W.IsResolved = True
                Case Is = 31
                    SL(W.Index).c = CDbl(W.ValueRec)
                    If LaunchFormB = True Then Dim FS31 As New SoilData(W.DSindex, W.Index, True) : FS31.ShowDialog()
                    W.IsResolved = True
                Case Is = 32
                    SL(W.Index).c = CDbl(W.ValueRec)
                    If LaunchFormB = True Then Dim FS32 As New SoilData(W.DSindex, W.Index, True) : FS32.ShowDialog()
                    W.IsResolved = True
                Case Is = 33
                    SL(W.Index).Su = CDbl(W.ValueRec)
                    If LaunchFormB = True Then Dim FS33 As New SoilData(W.DSindex, W.Index, True) : FS33.ShowDialog()
                    W.IsResolved = True
                Case Is = 34
                    SL(W.Index).Su = CDbl(W.ValueRec)
                    If LaunchFormB = True Then Dim FS34 As New SoilData(W.DSindex, W.Index, True) : FS34.ShowDialog()
                    W.IsResolved = True
                ' Cases 35 to 50 alternate: odd BaseIDs write gt and even ones write gd, each from
                ' ValueRec, so pairs such as 35/36 update both unit weights of the indexed soil.
                Case Is = 35
                    SL(W.Index).gt = CDbl(W.ValueRec)
                    If LaunchFormB = True Then Dim FS35 As New SoilData(W.DSindex, W.Index, True) : FS35.ShowDialog()
                    W.IsResolved = True
                Case Is = 36
                    SL(W.Index).gd = CDbl(W.ValueRec)
                    If LaunchFormB = True Then Dim FS36 As New SoilData(W.DSindex, W.Index, True) : FS36.ShowDialog()
                    W.IsResolved = True
                Case Is = 37
                    SL(W.Index).gt = CDbl(W.ValueRec)
                    If LaunchFormB = True Then Dim FS37 As New SoilData(W.DSindex, W.Index, True) : FS37.ShowDialog()
                    W.IsResolved = True
                Case Is = 38
                    SL(W.Index).gd = CDbl(W.ValueRec)
                    If LaunchFormB = True Then Dim FS38 As New SoilData(W.DSindex, W.Index, True) : FS38.ShowDialog()
                    W.IsResolved = True
                Case Is = 39
                    SL(W.Index).gt = CDbl(W.ValueRec)
                    If LaunchFormB = True Then Dim FS39 As New SoilData(W.DSindex, W.Index, True) : FS39.ShowDialog()
                    W.IsResolved = True
                Case Is = 40
                    SL(W.Index).gd = CDbl(W.ValueRec)
                    If LaunchFormB = True Then Dim FS40 As New SoilData(W.DSindex, W.Index, True) : FS40.ShowDialog()
                    W.IsResolved = True
                Case Is = 41
                    SL(W.Index).gt = CDbl(W.ValueRec)
                    If LaunchFormB = True Then Dim FS41 As New SoilData(W.DSindex, W.Index, True) : FS41.ShowDialog()
                    W.IsResolved = True
                Case Is = 42
                    SL(W.Index).gd = CDbl(W.ValueRec)
                    If LaunchFormB = True Then Dim FS42 As New SoilData(W.DSindex, W.Index, True) : FS42.ShowDialog()
                    W.IsResolved = True
                Case Is = 43
                    SL(W.Index).gt = CDbl(W.ValueRec)
                    If LaunchFormB = True Then Dim FS43 As New SoilData(W.DSindex, W.Index, True) : FS43.ShowDialog()
                    W.IsResolved = True
                Case Is = 44
                    SL(W.Index).gd = CDbl(W.ValueRec)
                    If LaunchFormB = True Then Dim FS44 As New SoilData(W.DSindex, W.Index, True) : FS44.ShowDialog()
                    W.IsResolved = True
                Case Is = 45
                    SL(W.Index).gt = CDbl(W.ValueRec)
                    If LaunchFormB = True Then Dim FS45 As New SoilData(W.DSindex, W.Index, True) : FS45.ShowDialog()
                    W.IsResolved = True
                Case Is = 46
                    SL(W.Index).gd = CDbl(W.ValueRec)
                    If LaunchFormB = True Then Dim FS46 As New SoilData(W.DSindex, W.Index, True) : FS46.ShowDialog()
                    W.IsResolved = True
                Case Is = 47
                    SL(W.Index).gt = CDbl(W.ValueRec)
                    If LaunchFormB = True Then Dim FS47 As New SoilData(W.DSindex, W.Index, True) : FS47.ShowDialog()
                    W.IsResolved = True
                Case Is = 48
                    SL(W.Index).gd = CDbl(W.ValueRec)
                    If LaunchFormB = True Then Dim FS48 As New SoilData(W.DSindex, W.Index, True) : FS48.ShowDialog()
                    W.IsResolved = True
                Case Is = 49
                    SL(W.Index).gt = CDbl(W.ValueRec)
                    If LaunchFormB = True Then Dim FS49 As New SoilData(W.DSindex, W.Index, True) : FS49.ShowDialog()
                    W.IsResolved = True
                Case Is = 50
                    SL(W.Index).gd = CDbl(W.ValueRec)
                    If LaunchFormB = True Then Dim FS50 As New SoilData(W.DSindex, W.Index, True) : FS50.ShowDialog()
                    W.IsResolved = True
                ' MinSh of the soil at W.Index takes the recommended value; the form flow matches
                ' the other soil cases.
                Case Is = 51
                    SL(W.Index).MinSh = CDbl(W.ValueRec)
                    If LaunchFormB = True Then Dim FS51 As New SoilData(W.DSindex, W.Index, True) : FS51.ShowDialog()
                    W.IsResolved = True
                Case Is = 52
                Case Is = 53
                    ' Stage-level cases write the left stage Stages(StageNo) when LaunchL is set.
                    ' They write the right stage StagesR(StageNo) only when LaunchR is set and the
                    ' section uses a right wall. Example: WLindex -1 with UseRightWall False
                    ' updates only the left stage.
                    If LaunchL = True Then DS(W.DSindex).Stages(W.StageNo).Drive_Ka_Mult = CDbl(W.ValueRec)
                    ' The nested single-line If means both conditions must hold; a right-side
                    ' warning on a section without a right wall changes nothing but is still
                    ' resolved.
                    If LaunchR = True Then If DS(W.DSindex).UseRightWall Then DS(W.DSindex).StagesR(W.StageNo).Drive_Ka_Mult = CDbl(W.ValueRec)
                    ' FRM_QuickCalcOptions receives LaunchR and LaunchBoth plus a trailing integer
                    ' that differs between cases (0, 2 or 4). The instance is neither shown nor
                    ' disposed here.
                    If LaunchFormB = True Then Dim FQC53 As New FRM_QuickCalcOptions(W.StageNo, LaunchR, LaunchBoth, W.DSindex, 0)
                    W.IsResolved = True
                Case Is = 54
                    If LaunchL = True Then DS(W.DSindex).Stages(W.StageNo).Drive_Ka_Mult = CDbl(W.ValueRec)
                    If LaunchR = True Then If DS(W.DSindex).UseRightWall Then DS(W.DSindex).StagesR(W.StageNo).Drive_Ka_Mult = CDbl(W.ValueRec)
                    If LaunchFormB = True Then Dim FQC54 As New FRM_QuickCalcOptions(W.StageNo, LaunchR, LaunchBoth, W.DSindex, 0)
                    W.IsResolved = True
                Case Is = 55
                    If LaunchL = True Then DS(W.DSindex).Stages(W.StageNo).Drive_Ka_Htri = CDbl(W.ValueRec)
                    If LaunchR = True Then If DS(W.DSindex).UseRightWall Then DS(W.DSindex).StagesR(W.StageNo).Drive_Ka_Htri = CDbl(W.ValueRec)
                    If LaunchFormB = True Then Dim FQC55 As New FRM_QuickCalcOptions(W.StageNo, LaunchR, LaunchBoth, W.DSindex, 0)
                    W.IsResolved = True
                Case Is = 56
                    If LaunchL = True Then DS(W.DSindex).Stages(W.StageNo).Drive_Ka_HtriBot = CDbl(W.ValueRec)
                    If LaunchR = True Then If DS(W.DSindex).UseRightWall Then DS(W.DSindex).StagesR(W.StageNo).Drive_Ka_HtriBot = CDbl(W.ValueRec)
                    If LaunchFormB = True Then Dim FQC56 As New FRM_QuickCalcOptions(W.StageNo, LaunchR, LaunchBoth, W.DSindex, 0)
                    W.IsResolved = True
                Case Is = 57
                    If LaunchL = True Then DS(W.DSindex).Stages(W.StageNo).Drive_Ka_Mult = CDbl(W.ValueRec)
                    If LaunchR = True Then If DS(W.DSindex).UseRightWall Then DS(W.DSindex).StagesR(W.StageNo).Drive_Ka_Mult = CDbl(W.ValueRec)
                    ' Same write of Drive_Ka_Mult as cases 53 and 54; only the trailing form
                    ' argument differs, 2 instead of 0.
                    If LaunchFormB = True Then Dim FQC57 As New FRM_QuickCalcOptions(W.StageNo, LaunchR, LaunchBoth, W.DSindex, 2)
                    W.IsResolved = True
                Case Is = 58
                    If LaunchL = True Then DS(W.DSindex).Stages(W.StageNo).Drive_Ka_Mult = CDbl(W.ValueRec)
                    If LaunchR = True Then If DS(W.DSindex).UseRightWall Then DS(W.DSindex).StagesR(W.StageNo).Drive_Ka_Mult = CDbl(W.ValueRec)
                    If LaunchFormB = True Then Dim FQC58 As New FRM_QuickCalcOptions(W.StageNo, LaunchR, LaunchBoth, W.DSindex, 2)
                    W.IsResolved = True
                Case Is = 59
                Case Is = 60
                    ' A fixed method code of 3 is written instead of ValueRec, so the warning's
                    ' recommended value is not used.
                    If LaunchL = True Then DS(W.DSindex).Stages(W.StageNo).Drive_PressureMethod = 3    '^^#.1
                    If LaunchR = True Then If DS(W.DSindex).UseRightWall Then DS(W.DSindex).StagesR(W.StageNo).Drive_PressureMethod = 3
                    If LaunchFormB = True Then Dim FQC60 As New FRM_QuickCalcOptions(W.StageNo, LaunchR, LaunchBoth, W.DSindex, 0)
                    W.IsResolved = True
                Case Is = 61
                Case Is = 62
                    ' The below-grade pressure type is reset to 0 on the chosen sides, and no form
                    ' is created for this case.
                    If LaunchL = True Then DS(W.DSindex).Stages(W.StageNo).DriveType_PressuresBelowGrade = 0  '_#.2
                    If LaunchR = True Then If DS(W.DSindex).UseRightWall Then DS(W.DSindex).StagesR(W.StageNo).DriveType_PressuresBelowGrade = 0
                    W.IsResolved = True
                Case Is = 63
                    ' Cases 63 and 64 write resistance-side stage values and pass 4 as the form's
                    ' trailing argument.
                    If LaunchL = True Then DS(W.DSindex).Stages(W.StageNo).Resist_Ko_M = CDbl(W.ValueRec)   'M-OCR_#.1
                    If LaunchR = True Then If DS(W.DSindex).UseRightWall Then DS(W.DSindex).StagesR(W.StageNo).Resist_Ko_M = CDbl(W.ValueRec)
                    If LaunchFormB = True Then Dim FQC63 As New FRM_QuickCalcOptions(W.StageNo, LaunchR, LaunchBoth, W.DSindex, 4)
                    W.IsResolved = True
                Case Is = 64
                    If LaunchL = True Then DS(W.DSindex).Stages(W.StageNo).Resist_KpDIV = CDbl(W.ValueRec)   'Kp-Divisor_#.2
                    If LaunchR = True Then If DS(W.DSindex).UseRightWall Then DS(W.DSindex).StagesR(W.StageNo).Resist_KpDIV = CDbl(W.ValueRec)
                    If LaunchFormB = True Then Dim FQC64 As New FRM_QuickCalcOptions(W.StageNo, LaunchR, LaunchBoth, W.DSindex, 4)
                    W.IsResolved = True
                Case Is = 65
                    ' Case 65 ignores the side flags. Water row 0 and rows 1 to GetNumberOfWalls
                    ' at StageNo all get Mode 3. With 2 walls, rows 0, 1 and 2 change; with none,
                    ' only row 0 changes.
                    DS(W.DSindex).Water(0, W.StageNo).Mode = 3
                    If DS(W.DSindex).GetNumberOfWalls > 0 Then  'dry the strip of water for top wall
                        For i = 1 To DS(W.DSindex).GetNumberOfWalls
                            DS(W.DSindex).Water(i, W.StageNo).Mode = 3  '#.3
                        Next
                    End If
                    ' WaterData receives LaunchR, WLindex and the main form MyMainForm; the
                    ' instance is not shown or disposed here.
                    If LaunchFormB = True Then Dim FW65 As New WaterData(LaunchR, W.WLindex, W.DSindex, W.StageNo, MyMainForm)
                    W.IsResolved = True
                Case Is = 66
                    ' Clough_Factors is switched on for the selected stages, with no form and no
                    ' use of ValueRec.
                    If LaunchL = True Then DS(W.DSindex).Stages(W.StageNo).Clough_Factors = True ' 66#.1
                    If LaunchR = True Then If DS(W.DSindex).UseRightWall Then DS(W.DSindex).StagesR(W.StageNo).Clough_Factors = True 'R-wall ' 66..R
                    W.IsResolved = True
                Case Is = 67
                    ' Case 67 sets a section-wide flag and, unlike its neighbours, does not set
                    ' IsResolved.
                    DS(W.DSindex).UseSlopeFSforClough = True
                Case Is = 68
                Case Is = 69
                    ' CInt rounds to the nearest integer with halves going to even, so a ValueRec
                    ' of 2.5 gives 2 and 3.5 gives 4. A value that cannot be converted throws
                    ' before IsResolved is set.
                    DS(W.DSindex).MyWall(W.WLindex).Nd = CInt(W.ValueRec)
                    If LaunchFormB = True Then Dim FP17 As New FRM_QuickWall(W.DSindex, W.WLindex, tempBwallEdited, False)
                    W.IsResolved = True
                Case Is = 70
                    DS(W.DSindex).MyWall(W.WLindex).Nd = CInt(W.ValueRec)
                    If LaunchFormB = True Then Dim FP18 As New FRM_QuickWall(W.DSindex, W.WLindex, tempBwallEdited, False) : FP18.Dispose()
                    W.IsResolved = True
                Case Is = 71
                    ' Math.Max maps WLindex -1 to wall 0, so a both-sides warning edits and
                    ' measures the first wall.
                    DS(W.DSindex).MyWall(Math.Max(W.WLindex, 0)).Nd = CInt(W.ValueRec)
                    ' Mesh size is wall length over the new element count, rounded to three
                    ' decimals. For example, L 12 and Nd 7 give 1.714. The result is stored
                    ' section-wide in PARATIE_Mesh.
                    Dim meshSize As Double = Math.Round(DS(W.DSindex).MyWall(Math.Max(W.WLindex, 0)).L / DS(W.DSindex).MyWall(Math.Max(W.WLindex, 0)).Nd, 3)
                    DS(W.DSindex).PARATIE_Mesh = meshSize
                    If LaunchFormB = True Then Dim FP18 As New FRM_QuickWall(W.DSindex, W.WLindex, tempBwallEdited, False) : FP18.Dispose()
                    W.IsResolved = True
                Case Is = 72
                    ' Cases 72 and 73 write Nd into Staging(0)'s wall, and into Staging(1)'s when
                    ' a right wall is used. They then take the mesh from MyWall(Max(WLindex, 0))
                    ' as case 71 does, and create no form.
                    DS(W.DSindex).Staging(0).MyWall.Nd = CInt(W.ValueRec)
                    If DS(W.DSindex).UseRightWall Then DS(W.DSindex).Staging(1).MyWall.Nd = CInt(W.ValueRec)
                    Dim meshSize As Double = Math.Round(DS(W.DSindex).MyWall(Math.Max(W.WLindex, 0)).L / DS(W.DSindex).MyWall(Math.Max(W.WLindex, 0)).Nd, 3)
                    DS(W.DSindex).PARATIE_Mesh = meshSize
                    W.IsResolved = True
                Case Is = 73
                    DS(W.DSindex).Staging(0).MyWall.Nd = CInt(W.ValueRec)
                    If DS(W.DSindex).UseRightWall Then DS(W.DSindex).Staging(1).MyWall.Nd = CInt(W.ValueRec)
                    Dim meshSize As Double = Math.Round(DS(W.DSindex).MyWall(Math.Max(W.WLindex, 0)).L / DS(W.DSindex).MyWall(Math.Max(W.WLindex, 0)).Nd, 3)
                    DS(W.DSindex).PARATIE_Mesh = meshSize
                    W.IsResolved = True
                Case Is = 74
                    SL(W.Index).KpCV = CDbl(W.ValueRec)
                    If LaunchFormB = True Then Dim FS74 As New SoilData(W.DSindex, W.Index, True) : FS74.ShowDialog()
                    W.IsResolved = True
                Case Is = 75
                    SL(W.Index).KpP = CDbl(W.ValueRec)
                    If LaunchFormB = True Then Dim FS75 As New SoilData(W.DSindex, W.Index, True) : FS75.ShowDialog()
                    W.IsResolved = True
                Case Is = 76
                    SL(W.Index).KaCV = CDbl(W.ValueRec)
                    If LaunchFormB = True Then Dim FS76 As New SoilData(W.DSindex, W.Index, True) : FS76.ShowDialog()
                    W.IsResolved = True
                Case Is = 77
                    SL(W.Index).KaP = CDbl(W.ValueRec)
                    If LaunchFormB = True Then Dim FS77 As New SoilData(W.DSindex, W.Index, True) : FS77.ShowDialog()
                    W.IsResolved = True
                ' Tieback cases 78 to 83 index TB with W.Index. 78 and 79 write Dfix, 80 and 81
                ' write FSgeo, and 82 and 83 write AllSTR. The FRM_Tiebacks instance is neither
                ' shown nor disposed here.
                Case Is = 78 '5001
                    TB(W.Index).Dfix = CDbl(W.ValueRec)   'D
                    If LaunchFormB = True Then Dim FT78 As New FRM_Tiebacks(0, W.DSindex, W.Index)
                    W.IsResolved = True
                Case Is = 79 '5002
                    TB(W.Index).Dfix = CDbl(W.ValueRec)   'D
                    If LaunchFormB = True Then Dim FT79 As New FRM_Tiebacks(0, W.DSindex, W.Index)
                    W.IsResolved = True
                Case Is = 80 '5003
                    TB(W.Index).FSgeo = CDbl(W.ValueRec)  'FS
                    If LaunchFormB = True Then Dim FT80 As New FRM_Tiebacks(0, W.DSindex, W.Index)
                    W.IsResolved = True
                Case Is = 81 '5004
                    TB(W.Index).FSgeo = CDbl(W.ValueRec)  'FS
                    If LaunchFormB = True Then Dim FT81 As New FRM_Tiebacks(0, W.DSindex, W.Index)
                    W.IsResolved = True
                Case Is = 82 '5005
                    TB(W.Index).AllSTR = CDbl(W.ValueRec) 'Pa
                    If LaunchFormB = True Then Dim FT82 As New FRM_Tiebacks(0, W.DSindex, W.Index)
                    W.IsResolved = True
                Case Is = 83 '5006
                    TB(W.Index).AllSTR = CDbl(W.ValueRec) 'allow %strength
                    If LaunchFormB = True Then Dim FT83 As New FRM_Tiebacks(0, W.DSindex, W.Index)
                    W.IsResolved = True
                Case Is = 84 '5007
                    ' The support's free length is written through DS(W.DSindex).Supports rather
                    ' than through any array argument, and the support form gets the same
                    ' arguments as cases 6 to 10.
                    DS(W.DSindex).Supports(W.Index).Lfree = CDbl(W.ValueRec)
                    If LaunchFormB = True Then Dim FS84 As New FRM_ModSupport(W.Index, W.StageNo, W.DSindex, tempBwallEdited)
                    W.IsResolved = True

                ' Cases 88 to 92 act only when LaunchFormB is True and never set IsResolved.
                ' BaseIDs 85 to 87 and above 92 match no case, so nothing happens for them.
                Case 88 To 92 '5010 to 5014
                    If LaunchFormB = True Then
                        ' The wall element's WallProperty entry for this stage gives the
                        ' wall-section number used to pick the entry from P3.WallSections that the
                        ' form opens on.
                        Dim Iwall As Integer = DS(W.DSindex).WallElements(W.Index).WallProperty(W.StageNo)
                        Dim FWp1 As New FRM_Wall(False, P3.WallSections(Iwall), tempBwallEdited)
                    End If

            End Select
        End Function

    End Class


End Module
