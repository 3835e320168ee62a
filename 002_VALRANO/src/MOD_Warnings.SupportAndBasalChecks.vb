' Builds design-check warnings for one design section by comparing computed results with limits
' and appending entries to the shared list W. Each entry is created from a template in the STW
' array, picked by a fixed index. The checks cover support forces against allowable and ultimate
' capacities, the minimum seepage factor of safety over a flownet, basal stability per wall and
' per method, wall shear reinforcement, and wall element moment and shear demand-to-capacity
' ratios. Several routines edit W(W.Count - 1).Recommend right after AddFromStandardWarning, so
' they depend on that call appending at the end of W.
Imports VALRANO.MOD_SoilCodes
Imports VALRANO.MOD_StageClass
Imports VALRANO.MOD_WallTemplate
Imports VALRANO.MOD_DiaphragmForces

Partial Module MOD_Warnings
#Region "Supports"
    ''' <summary>
    ''' Stage loops here run 0 To N inclusive, so per-case arrays such as StressCheck, Fx and the
    ''' capacity arrays need N + 1 entries. A support is examined for a case only when its
    ''' StressCheck exceeds 1.
    ''' </summary>
    Public Sub Warnings_SupportResults(ByRef DS As DesignSection, ByRef DS_Index As Integer, ByRef W As List(Of Warning), ByRef STW() As Warning, ByRef P3 As Project3D_Deep)
        Try
            Dim iBelement As Integer
            Dim N As Integer = DS.GetNumberOfStages
            Dim ICASE As Integer
            Dim Wtype As Integer
            Dim Recommend As String
            Dim Belement As String
            Dim IS_REQUIREMENT As Boolean
            Dim ElementIsValidIfRequired As Boolean
            Dim V As Double
            For iBelement = 0 To DS.Supports.Count - 1
                For ICASE = 0 To N
                    ' This is the gate for every support warning: with StressCheck at exactly 1,
                    ' nothing is reported even if |Fx| exceeds PallSTR.
                    If DS.Supports(iBelement).StressCheck(ICASE) > 1 Then
                        Belement = ""
                        Recommend = ""
                        ' Flags and labels are reset for each support and case so values never
                        ' carry over from the previous iteration.
                        IS_REQUIREMENT = False
                        ElementIsValidIfRequired = False
                        Select Case DS.Supports(iBelement).Type
                            Case Is = 0 'Tieback
                                ElementIsValidIfRequired = True
                                ' A tieback with both WallIndex and WallIndexEnd non-negative gets
                                ' only the structural check, and its element label stays empty.
                                If DS.Supports(iBelement).WallIndex >= 0 And DS.Supports(iBelement).WallIndexEnd >= 0 Then

                                Else
                                    ' Only a tieback can switch on the geotechnical check; every
                                    ' other type skips the IS_REQUIREMENT block.
                                    IS_REQUIREMENT = True
                                    Belement = " Tieback @ EL. " & Math.Round(DS.Supports(iBelement).Z, 3) & " " & P3.GeneralInfo.UnitL
                                End If
                            Case Is = 1 'Strut
                                ElementIsValidIfRequired = True
                                Belement = " Strut @ EL. " & Math.Round(DS.Supports(iBelement).Z, 3) & " " & P3.GeneralInfo.UnitL
                            Case Is = 2 'Raker
                                ElementIsValidIfRequired = True
                                Belement = " Raker @ EL. " & Math.Round(DS.Supports(iBelement).Z, 3) & " " & P3.GeneralInfo.UnitL
                            Case Is = 3 'Slab
                                ElementIsValidIfRequired = True
                                Belement = " Slab @ EL. " & Math.Round(DS.Supports(iBelement).Z, 3) & " " & P3.GeneralInfo.UnitL
                            ' Type 4, and any type not listed, leaves both flags False, so it adds
                            ' no warnings in this routine.
                            Case Is = 4 'Ground Anchor
                        End Select

                        ' The geotechnical check runs before the structural one, so for the same
                        ' case a GEO warning appears in W ahead of the STR warning.
                        If IS_REQUIREMENT Then
                            ' The ultimate limit is tested first, so a force above PultGEO yields
                            ' only template 7, and a force in the band (PallGEO, PultGEO] yields
                            ' template 9. For example, with PallGEO 100 and PultGEO 150, Fx = -120
                            ' gives |Fx| 120 and template 9, while Fx = 160 gives template 7.
                            If Math.Abs(DS.Supports(iBelement).Fx(ICASE)) > DS.Supports(iBelement).PultGEO(ICASE) Then  'Design check GEO
                                Wtype = 7
                                V = Math.Abs(Math.Round(DS.Supports(iBelement).Fx(ICASE), 3))
                                STW(Wtype).AddFromStandardWarning(W, STW(Wtype), DS_Index, DS.Supports(iBelement).WallIndex, ICASE, iBelement, Recommend, V, Belement)
                                ' Recommend is passed as an empty string, so the allowable
                                ' capacity text is appended afterwards to the entry just added at
                                ' the end of W.
                                W(W.Count - 1).Recommend = W(W.Count - 1).Recommend + ". PallGEO= " & Math.Round(DS.Supports(iBelement).PallGEO(ICASE), 3) & " " & P3.GeneralInfo.UnitF
                            ElseIf Math.Abs(DS.Supports(iBelement).Fx(ICASE)) > DS.Supports(iBelement).PallGEO(ICASE) And
                                   Math.Abs(DS.Supports(iBelement).Fx(ICASE)) <= DS.Supports(iBelement).PultGEO(ICASE) Then
                                Wtype = 9
                                V = Math.Abs(Math.Round(DS.Supports(iBelement).Fx(ICASE), 3))
                                STW(Wtype).AddFromStandardWarning(W, STW(Wtype), DS_Index, DS.Supports(iBelement).WallIndex, ICASE, iBelement, Recommend, V, Belement)
                                W(W.Count - 1).Recommend = W(W.Count - 1).Recommend + ". PallGEO= " & Math.Round(DS.Supports(iBelement).PallGEO(ICASE), 3)
                            End If
                        End If

                        ' Struts, rakers, slabs and tiebacks all reach the structural check; the
                        ' GEO block above does not affect it.
                        If ElementIsValidIfRequired Then
                            ' Same two-band logic as the GEO check, using PultSTR and PallSTR:
                            ' above ultimate gives template 6, and between allowable and ultimate
                            ' gives template 8.
                            If Math.Abs(DS.Supports(iBelement).Fx(ICASE)) > DS.Supports(iBelement).PultSTR(ICASE) Then  'Design check Structural
                                Wtype = 6
                                V = Math.Abs(Math.Round(DS.Supports(iBelement).Fx(ICASE), 3))
                                STW(Wtype).AddFromStandardWarning(W, STW(Wtype), DS_Index, DS.Supports(iBelement).WallIndex, ICASE, iBelement, Recommend, V, Belement)
                                W(W.Count - 1).Recommend = W(W.Count - 1).Recommend + ". PallSTR= " & Math.Round(DS.Supports(iBelement).PallSTR(ICASE), 3) & " " & P3.GeneralInfo.UnitF
                            ElseIf Math.Abs(DS.Supports(iBelement).Fx(ICASE)) > DS.Supports(iBelement).PallSTR(ICASE) And
                               Math.Abs(DS.Supports(iBelement).Fx(ICASE)) <= DS.Supports(iBelement).PultSTR(ICASE) Then
                                Wtype = 8
                                V = Math.Abs(Math.Round(DS.Supports(iBelement).Fx(ICASE), 3))
                                STW(Wtype).AddFromStandardWarning(W, STW(Wtype), DS_Index, DS.Supports(iBelement).WallIndex, ICASE, iBelement, Recommend, V, Belement)
                                W(W.Count - 1).Recommend = W(W.Count - 1).Recommend + ". PallSTR= " & Math.Round(DS.Supports(iBelement).PallSTR(ICASE), 3) & " " & P3.GeneralInfo.UnitF
                            End If

                            ' A slab gets an extra template 6 entry whose value is the StressCheck
                            ' ratio, not the force. A slab whose force also exceeds PultSTR
                            ' therefore receives two template 6 entries for the same case.
                            If DS.Supports(iBelement).Type = 3 Then 'Slab
                                Wtype = 6
                                V = Math.Abs(Math.Round(DS.Supports(iBelement).StressCheck(ICASE), 3))
                                STW(Wtype).AddFromStandardWarning(W, STW(Wtype), DS_Index, DS.Supports(iBelement).WallIndex, ICASE, iBelement, Recommend, V, Belement)
                                W(W.Count - 1).Recommend = W(W.Count - 1).Recommend + ". Moment reinforcement may have to be increased"
                            End If
                        End If
                    End If
                Next
            Next
        Catch myerror As Exception

        End Try
    End Sub
#End Region
#Region "GroundWaterFlow"
    ''' <summary>
    ''' Only the left wall's staging (Staging(0)) is read, and only stages whose water mode is
    ''' Flownet are checked; other stages add nothing.
    ''' </summary>
    Public Sub Warnings_GroundWaterFlow(ByRef DS As DesignSection, ByRef DS_Index As Integer, ByRef W As List(Of Warning), ByRef STW() As Warning)
        Dim iR As Integer
        Dim N As Integer
        Dim ICASE As Integer
        Dim ia As Integer
        Dim WarningNumber As Integer
        Dim V As Double
        ' Starts at 1000 so any real pore-pressure factor of safety will be lower. If no grid
        ' point qualifies, 1000 itself is what gets compared.
        Dim FS_GW As Double = 1000
        Dim I As Boolean
        Try
            N = DS.GetNumberOfStages

            For ICASE = 0 To N
                ' Reset for each stage so a low value in one stage does not carry into the next.
                FS_GW = 1000
                If DS.Staging(0).S(ICASE).Water.Mode = enumWaterMode.Flownet Then
                    Try
                        For iR = 0 To DS.Staging(0).S(ICASE).Pwp.GetUpperBound(0)
                            For ia = 0 To DS.Staging(0).S(ICASE).Pwp.GetUpperBound(1)
                                ' Points that are inactive or have FS at or below zero are
                                ' skipped, so they can never become the minimum.
                                If DS.Staging(0).S(ICASE).Pwp(iR, ia).IsActive And DS.Staging(0).S(ICASE).Pwp(iR, ia).FS > 0 Then
                                    FS_GW = Math.Min(DS.Staging(0).S(ICASE).Pwp(iR, ia).FS, FS_GW)
                                End If
                            Next
                        Next
                    Catch ex As Exception
                        ' If reading the grid fails, for example when the array is missing, the
                        ' factor is forced to 1 and still goes through the comparison below.
                        FS_GW = 1

                    End Try
                    WarningNumber = 16 'Min FS Ground Water Seepage
                    V = FS_GW
                    ' The template decides whether V breaches its limit; a warning is added only
                    ' when CompareToValue returns True.
                    I = STW(WarningNumber).CompareToValue(STW(WarningNumber), V)
                    If I Then
                        ' Wall index -1 marks a section-wide entry; the stage number is passed
                        ' both as the case and as the element index.
                        STW(WarningNumber).AddFromStandardWarning(W, STW(WarningNumber), DS_Index, -1, ICASE, ICASE, "", V, "")
                    End If
                Else

                End If
            Next
        Catch ex As Exception

        End Try
    End Sub
#End Region
#Region "Basal Stability"
    ''' <summary>
    ''' For each stage, the basal factor of safety is read from the left wall and, if UseRightWall
    ''' is set, from the right wall. The lower available value is compared with the required level,
    ''' and then each individual basal method is reported through AddBasalFSWarningFromRequirements.
    ''' </summary>
    Public Sub Warnings_BasalStability(ByRef DS As DesignSection, ByRef DS_Index As Integer, ByRef W As List(Of Warning), ByRef STW() As Warning)
        Dim iR As Integer
        Dim iSTR As Integer
        Dim N As Integer
        Dim ICASE As Integer
        Dim IsCalculateStage As Boolean
        Dim FS_Basal As Double
        Dim FS_BasalW0 As Double
        Dim FS_BasalW1 As Double
        Dim WallElementIsActive As Boolean
        Dim str As String
        Dim index As Integer = -1
        Try
            N = DS.GetNumberOfStages
            For ICASE = 0 To N
                IsCalculateStage = False
                If DS.Staging(0).S(ICASE).Calculate_BasalFS = True And
                DS.Staging(0).S(ICASE).FS_BasalIsCalculated Then
                    FS_BasalW0 = DS.Staging(0).S(ICASE).FS_BasalStability
                    IsCalculateStage = True
                Else
                    ' -2 marks a wall with no usable result for this stage; the tests below use >
                    ' -2 to tell the cases apart.
                    FS_BasalW0 = -2
                End If
                ' Set before the UseRightWall test so a single-wall section always treats the
                ' right wall as unavailable.
                FS_BasalW1 = -2
                If DS.UseRightWall Then
                    If DS.Staging(1).S(ICASE).Calculate_BasalFS = True And
                    DS.Staging(1).S(ICASE).FS_BasalIsCalculated Then
                        IsCalculateStage = True
                        FS_BasalW1 = DS.Staging(1).S(ICASE).FS_BasalStability
                    Else
                        FS_BasalW1 = -2
                    End If
                End If
                ' The lower of the two available values wins. With W0 = 1.4 and W1 = 1.2, index
                ' becomes 1 and FS_Basal is 1.2. With W0 = -2 and W1 = 1.3, the right wall is used
                ' directly.
                If IsCalculateStage = True Then
                    If FS_BasalW0 > -2 Then
                        FS_Basal = FS_BasalW0
                        index = 0
                    End If
                    If FS_BasalW1 > -2 Then
                        If FS_BasalW0 > -2 Then
                            ' A strict comparison means that on a tie the left wall (index 0) is
                            ' kept.
                            If FS_BasalW1 < FS_BasalW0 Then
                                index = 1
                                FS_Basal = FS_BasalW1
                            End If
                        Else
                            FS_Basal = FS_BasalW1
                            index = 1
                        End If
                    End If
                    If IsCalculateStage = True Then
                        iR = 20 'Basal Stability
                        ' Comparison is set on the shared STW(20) template before comparing and
                        ' stays set afterwards; AddBasalFSWarningFromRequirements sets it the same
                        ' way.
                        STW(iR).Comparison = -1

                        ' The required level always comes from the left wall's stage, even when
                        ' the governing value belongs to the right wall.
                        WallElementIsActive = STW(iR).CompareToValue(STW(iR), FS_Basal, DS.Staging(0).S(ICASE).ToeFS_required.FS_Basal)
                        If WallElementIsActive Then
                            str = " 1st wall"
                            ' The wall label and the wall index passed on both follow index, so
                            ' the entry names the wall that governs.
                            If index = 1 Then str = " Right wall"
                            STW(iR).AddFromStandardWarning(W, STW(iR), DS_Index, index, ICASE, ICASE, "", FS_Basal, str, DS.Staging(0).S(ICASE).ToeFS_required.FS_Basal)
                        End If
                    End If

                    ' Per-method checks run only for stages where an overall basal value was
                    ' calculated, and each method can add its own warning, separate from the
                    ' governing one above.
                    If DS.Staging(0).S(ICASE).BasalFS_Methods.Count >= 1 Then
                        For iSTR = 0 To DS.Staging(0).S(ICASE).BasalFS_Methods.Count - 1
                            AddBasalFSWarningFromRequirements(W, STW, DS.Staging(0).S(ICASE), DS.Staging(0).S(ICASE).BasalFS_Methods(iSTR), 0, ICASE, DS_Index)
                        Next
                    End If
                    If DS.UseRightWall Then
                        If DS.Staging(1).S(ICASE).BasalFS_Methods.Count >= 1 Then
                            For iSTR = 0 To DS.Staging(1).S(ICASE).BasalFS_Methods.Count - 1
                                AddBasalFSWarningFromRequirements(W, STW, DS.Staging(1).S(ICASE), DS.Staging(1).S(ICASE).BasalFS_Methods(iSTR), 1, ICASE, DS_Index)
                            Next
                        End If
                    End If
                End If
            Next
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Maps the method's BasalFS_equation code to a label and to the matching required-FS option.
    ''' Code 0 is standard, 1 is Prandtl CN, 2 is circular and 3 is Prandtl. It then compares the
    ''' method's FSbasal with that option through template 20.
    ''' </summary>
    Public Sub AddBasalFSWarningFromRequirements(ByRef W As List(Of Warning), ByRef STW() As Warning, ByRef MyST As Stage, ByRef MyBasalFSmethod As BasalFSmethod, ByRef nW As Integer, ByRef i1 As Integer, ByRef DS_Index As Integer)
        Dim FS_level As Double = -1
        Dim type As String
        Dim str As String = " 1st wall"
        If nW = 1 Then str = " Right wall"
        Dim Iw As Integer = 20 'Basal Stability
        ' Sets the same comparison mode as Warnings_BasalStability, so this routine gives the same
        ' result whichever caller runs first.
        STW(Iw).Comparison = -1
        Dim FS As Double = MyBasalFSmethod.FSbasal
        Dim FSopt As FS_option
        Select Case MyBasalFSmethod.BasalFS_equation
            Case 0
                type = "Basal standard"
                FS_level = MyST.ToeFSvalWarning(MyST.ToeFS_required.FS_Basal, FS_level)
                FSopt = MyST.ToeFS_required.FS_Basal
            Case 3
                type = "Basal Prandtl"
                FS_level = MyST.ToeFSvalWarning(MyST.ToeFS_required.FS_Basal_Prandtl, FS_level)
                FSopt = MyST.ToeFS_required.FS_Basal_Prandtl
            Case 1
                type = "Basal Prandtl CN"
                FS_level = MyST.ToeFSvalWarning(MyST.ToeFS_required.FS_Basal_PrandtlCN, FS_level)
                FSopt = MyST.ToeFS_required.FS_Basal_PrandtlCN
            Case 2
                type = "Basal circular"
                FS_level = MyST.ToeFSvalWarning(MyST.ToeFS_required.FS_Basal_Circular, FS_level)
                FSopt = MyST.ToeFS_required.FS_Basal_Circular
        End Select
        If STW(Iw).CompareToValue(STW(Iw), FS, FSopt) Then
            ' nW is passed as the wall index and i1 as both case and element. Because str starts
            ' with a space, the detail text reads, for example, ", Basal circular  Right wall".
            STW(Iw).AddFromStandardWarning(W, STW(Iw), DS_Index, nW, i1, i1, "", FS, ", " & type & " " & str, FSopt)
        End If
    End Sub
#End Region
    ''' <summary>
    ''' Adds up MyWarnings.Count over the design sections marked calculated. If an exception occurs,
    ''' the total gathered so far is returned; if the array itself is missing, the result is 0.
    ''' </summary>
    Public Function WarningNumbers(ByRef DS() As DesignSection) As Integer
        Dim iDS As Integer
        Dim N As Integer
        Dim Total As Integer
        Try
            For iDS = 0 To DS.GetUpperBound(0)
                If DS(iDS).IsCalculated Then
                    N = DS(iDS).MyWarnings.Count
                    Total = Total + N
                End If
            Next
        Catch ex As Exception

        End Try
        Return Total
    End Function
#Region "Wall Reinforcement"
    ''' <summary>
    ''' Runs only when shear reinforcement was checked for this wall. It reports too little shear
    ''' area (template 85), and spacing of the first diaphragm above the maximum (86) or below the
    ''' minimum (87).
    ''' </summary>
    Public Sub Warnings_WallReinforcement(ByRef WL As WallResults, ByRef W As List(Of Warning), ByRef STW() As Warning, ByRef DS_Index As Integer, ByRef iW As Integer, ByRef WLsec As Wall)
        Dim iR As Integer
        Dim IsValid As Boolean
        Dim V As Double
        If WL.Shear_ReinforcementIsChecked Then
            iR = 85
            IsValid = WL.Shear_MeetsMinArea
            ' The minimum-area warning needs a known code minimum; a negative
            ' Shear_MinShearAreaCode suppresses it even when the area check failed.
            If IsValid = False And WL.Shear_MinShearAreaCode >= 0 Then
                ' Wall numbers in the text are 1-based, so iW = 0 reads "(1 Wall)". The current
                ' value is the shear area the wall provides.
                V = Math.Round(WL.Shear_ShearAreaProvided, 5)
                STW(iR).AddFromStandardWarning(W, STW(iR), DS_Index, 0, -1, iW, " (" & iW + 1 & " Wall)", V, " (" & iW + 1 & " Wall)")
                ' Recommend is replaced, not appended to, with the required minimum area rounded
                ' to 5 places and converted to text.
                W(W.Count - 1).Recommend = Math.Round(WL.Shear_MinShearAreaCode, 5)
            End If
            IsValid = WL.Shear_MeetsSpacing
            ' Both spacing tests run only when the combined spacing check failed, and each limit
            ' takes part only if it is positive.
            If IsValid = False Then
                iR = 86
                ' Example: Sv 0.30 against Shear_MaxSpaceV 0.25 adds template 86 with value 0.3
                ' and Recommend "0.25".
                If WLsec.Diaphragm(0).Sv > WL.Shear_MaxSpaceV And WL.Shear_MaxSpaceV > 0 Then
                    V = Math.Round(WLsec.Diaphragm(0).Sv, 5)
                    STW(iR).AddFromStandardWarning(W, STW(iR), DS_Index, 0, -1, iW, " (" & iW + 1 & " Wall)", V, " (" & iW + 1 & " Wall)")
                    W(W.Count - 1).Recommend = Math.Round(WL.Shear_MaxSpaceV, 5)
                End If
                iR = 87
                ' Both 86 and 87 can fire for the same wall only when the minimum spacing exceeds
                ' the maximum.
                If WLsec.Diaphragm(0).Sv < WL.Shear_MinSpaceV And WL.Shear_MinSpaceV > 0 Then
                    V = Math.Round(WLsec.Diaphragm(0).Sv, 5)
                    STW(iR).AddFromStandardWarning(W, STW(iR), DS_Index, 0, -1, iW, " (" & iW + 1 & " Wall)", V, " (" & iW + 1 & " Wall)")
                    W(W.Count - 1).Recommend = Math.Round(WL.Shear_MinSpaceV, 5)
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' For each active case i, every row j is scanned for demand-to-capacity ratios at both element
    ''' ends. Negative moments are measured against MultR and positive ones against MultL; positive
    ''' shears against VultR and negative ones against VultL. The largest ratio in each of the four
    ''' groups is kept together with the demand that produced it, and any ratio above 1 is reported
    ''' as templates 88 to 91.
    ''' </summary>
    Public Sub Warnings_WallElementCapacity(ByRef MyW As WallElement, ByRef DS_Index As Integer, ByRef Windex As Integer, ByRef W As List(Of Warning), ByRef STW() As Warning, ByRef iELEM As Integer)
        Dim iR As Integer
        Dim i As Integer
        Dim j As Integer
        Dim M1 As Double
        Dim My As Double
        Dim Vy As Double
        Dim MomentCapacity As Double
        Dim Myd As Double
        Dim Mzd As Double
        Dim Vt As Double
        Dim Vyd As Double
        Dim Vzd As Double
        Dim iwlr As Integer
        Dim iwlrM As Integer
        Dim iwlrVt As Integer
        Dim iwlrV As Integer
        Dim I_active As Integer
        Try
            ' The first dimension of IsActive and the second index of MI, MJ, VI and VJ are the
            ' case; the first index runs over the rows of EL.
            For i = 0 To MyW.IsActive.GetUpperBound(0)
                If Not MyW.IsActive(i) Then
                    Continue For
                End If
                ' The maxima are reset for each case, so every active case can add up to four
                ' warnings of its own.
                M1 = 0
                Myd = 0 ' Designing Moment
                Mzd = 0 ' Designing Moment
                Vt = 0
                My = 0 'MAX
                Vy = 0

                For j = 0 To MyW.EL.GetUpperBound(0)
                    MomentCapacity = 0
                    Try
                        If MyW.MI(j, i) < 0 Then
                            I_active = 1
                            If MyW.MultR(j, i) > 0 Then
                                ' A capacity of zero or less gives a ratio of 1000, which always
                                ' exceeds 1 and so is reported.
                                MomentCapacity = Math.Abs(MyW.MI(j, i) / MyW.MultR(j, i))
                            Else
                                MomentCapacity = 1000
                            End If
                            ' The strict < keeps the first row that reaches the largest ratio, and
                            ' Mzd holds that row's demand. Example: MI -50 with MultR 40 gives
                            ' 1.25; a later MI -30 with MultR 20 gives 1.5 and replaces it,
                            ' setting Mzd to 30.
                            If My < MomentCapacity Then
                                iwlrM = i
                                My = Math.Max(My, MomentCapacity)
                                Mzd = Math.Abs(MyW.MI(j, i))
                            End If
                        ElseIf MyW.MI(j, i) > 0 Then
                            I_active = -1
                            If MyW.MultL(j, i) > 0 Then
                                MomentCapacity = Math.Abs(MyW.MI(j, i) / MyW.MultL(j, i))
                            Else
                                MomentCapacity = 1000
                            End If
                            If M1 < MomentCapacity Then
                                iwlr = i
                                M1 = Math.Max(M1, MomentCapacity)
                                Myd = Math.Abs(MyW.MI(j, i))
                            End If
                        End If

                        If MyW.MJ(j, i) <> MyW.MI(j, i) Then
                            If MyW.MJ(j, i) < 0 Then
                                I_active = 1
                                If MyW.MultR(j, i) > 0 Then
                                    MomentCapacity = Math.Abs(MyW.MJ(j, i) / MyW.MultR(j, i))
                                Else
                                    MomentCapacity = 1000
                                End If
                                If My < MomentCapacity Then
                                    iwlrM = i
                                    My = Math.Max(My, MomentCapacity)
                                    Mzd = Math.Abs(MyW.MJ(j, i))
                                End If
                            ElseIf MyW.MJ(j, i) > 0 Then
                                I_active = -1
                                If MyW.MultL(j, i) > 0 Then
                                    MomentCapacity = Math.Abs(MyW.MJ(j, i) / MyW.MultL(j, i))
                                Else
                                    MomentCapacity = 1000
                                End If
                                If M1 < MomentCapacity Then
                                    iwlr = i
                                    M1 = Math.Max(M1, MomentCapacity)
                                    Myd = Math.Abs(MyW.MJ(j, i))
                                End If
                            End If
                        End If
                    Catch ex As Exception

                    End Try
                    ' Shear at each end sits in its own Try, so a failure while reading moments or
                    ' one shear end does not skip the others.
                    Try
                        If MyW.VI(j, i) > 0 Then
                            I_active = 1
                            If MyW.VultR(j, i) > 0 Then
                                MomentCapacity = Math.Abs(MyW.VI(j, i) / MyW.VultR(j, i))
                            Else
                                MomentCapacity = 1000
                            End If
                            If Vy < MomentCapacity Then
                                iwlrV = i
                                Vy = Math.Max(Vy, MomentCapacity)
                                Vzd = Math.Abs(MyW.VI(j, i))
                            End If
                        ElseIf MyW.VI(j, i) < 0 Then
                            I_active = -1
                            If MyW.VultL(j, i) > 0 Then
                                MomentCapacity = Math.Abs(MyW.VI(j, i) / MyW.VultL(j, i))
                            Else
                                MomentCapacity = 1000
                            End If
                            ' Negative shear feeds Vt and Vyd, while positive shear feeds Vy and
                            ' Vzd; the two stay separate and go to different templates below.
                            If Vt < MomentCapacity Then
                                iwlrVt = i
                                Vt = Math.Max(Vt, MomentCapacity)
                                Vyd = Math.Abs(MyW.VI(j, i))
                            End If
                        End If
                    Catch ex As Exception

                    End Try

                    MomentCapacity = 0
                    Try
                        If MyW.VJ(j, i) > 0 Then
                            I_active = 1
                            If MyW.VultR(j, i) > 0 Then
                                MomentCapacity = Math.Abs(MyW.VJ(j, i) / MyW.VultR(j, i))
                            Else
                                MomentCapacity = 1000
                            End If
                            If Vy < MomentCapacity Then
                                iwlrV = i
                                Vy = Math.Max(Vy, MomentCapacity)
                                Vzd = Math.Abs(MyW.VJ(j, i))
                            End If
                        ElseIf MyW.VJ(j, i) < 0 Then
                            I_active = -1
                            If MyW.VultL(j, i) > 0 Then
                                MomentCapacity = Math.Abs(MyW.VJ(j, i) / MyW.VultL(j, i))
                            Else
                                MomentCapacity = 1000
                            End If
                            If Vt < MomentCapacity Then
                                iwlrVt = i
                                Vt = Math.Max(Vt, MomentCapacity)
                                Vyd = Math.Abs(MyW.VJ(j, i))
                            End If
                        End If
                    Catch ex As Exception

                    End Try

                Next
                ' A warning is reported with the design demand, not the ratio. Because M1 was
                ' reset for this case, iwlr here is always the current case.
                If M1 > 1 Then
                    iR = 88
                    STW(iR).AddFromStandardWarning(W, STW(iR), DS_Index, Windex, iwlr, iELEM, "", Math.Round(Myd, 3), "")
                End If
                ' Same rule for negative moments: the governing demand Mzd is reported under
                ' template 89, along with the case that produced it.
                If My > 1 Then
                    iR = 89
                    STW(iR).AddFromStandardWarning(W, STW(iR), DS_Index, Windex, iwlrM, iELEM, "", Math.Round(Mzd, 3), "")
                End If
                If Vt > 1 Then
                    iR = 90
                    STW(iR).AddFromStandardWarning(W, STW(iR), DS_Index, Windex, iwlrVt, iELEM, "", Math.Round(Vyd, 3), "")
                End If
                ' Positive shear above capacity goes to template 91, carrying the demand Vzd from
                ' the row with the largest ratio.
                If Vy > 1 Then
                    iR = 91
                    STW(iR).AddFromStandardWarning(W, STW(iR), DS_Index, Windex, iwlrV, iELEM, "", Math.Round(Vzd, 3), "")
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub
#End Region
End Module
