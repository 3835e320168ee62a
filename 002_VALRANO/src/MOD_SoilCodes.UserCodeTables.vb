' Builds fixed-layout tables of load and resistance factors for user-defined soil codes, ties user
' factors to design sections, and supplies some minimum safety factor sets. The table builders
' place labels in row 0 and one code per row below it. The field index runs across the second
' dimension, so the array must be sized before any row is written.
' GenerateUserCodesFromFactorArray first gives each design section's per-stage Mult_Codes and
' Mult_CodesIsIncluded arrays one slot per user code through RedimDesignSectionMultipleUserSelect.
' It then switches individual slots through UserSoilCodeApplyIndexToDesignSection, so slots must
' exist before they are set.
Option Strict Off
Option Explicit On

Imports VALRANO.ModMain
Imports VALRANO.clsINI_FileClass
Imports VALRANO.MOD_2D_XS_drawing
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports VALRANO.MOD_GeneralSoilFuntions
Imports VALRANO.MOD_LAMELLA_2D
Imports System.Drawing
Imports System.Drawing.Drawing2D

Partial Module MOD_SoilCodes
    ''' <summary>
    ''' Its value of 17 is the last field index written for one code without header, gravity or nail
    ''' rows: 16 factor rows plus the wall and anchor rows fill indices 0 to 17.
    ''' </summary>
    Public Const CANADIAN_CASE_4 As Integer = 17

    'export
#Region "Export"

    ''' <summary>
    ''' Fills s with one row per included code, taken from that code's first case S(0), and one
    ''' column per factor, with labels in row 0. IncludeHeaderB, IncludeNailsB and IncludeGravB each
    ''' add fields to every row, and the array bounds follow the same rule.
    ''' </summary>
    Public Sub GenerateUserSoilCodeCaseTableVertical(ByRef s As String(,), ByRef SCODE() As General_SoilCode, ByRef IncludeB() As Boolean, ByVal IncludeHeaderB As Boolean, ByVal IncludeNailsB As Boolean, ByVal IncludeGravB As Boolean)
        Dim i As Integer = -1
        Dim nI As Integer
        Dim nL As Integer
        Dim nLines As Integer
        Dim j As Integer
        Dim iCode As Integer
        Dim S_i As SoilCodeCase

        ' Counts the included codes. If IncludeB cannot be read, the exception is swallowed and
        ' nLines stays 0, so s keeps only the label row.
        Try
            'numLines
            nI = IncludeB.GetUpperBound(0)
            i = 0
            Do While i <= nI
                If IncludeB(i) Then nLines += 1
                i += 1
            Loop
        Catch ex As Exception
        End Try

        ' Sets the last field index. For example, with nails and gravity rows this is 17 + 5 + 2 =
        ' 24, and the header adds 3 more, giving 27.
        nL = CANADIAN_CASE_4
        If IncludeNailsB Then nL += 5
        If IncludeGravB Then nL += 2

        ' Data rows run from 1 to nLines because row 0 holds the labels. ReDim discards anything
        ' already in s.
        If IncludeHeaderB = False Then
            ReDim s(nLines, nL)
        Else
            ReDim s(nLines, nL + 3)
        End If

        j = 0
        ' Both branches write the same fields in the same order. Only the label text differs:
        ' Italian when LangNumber is 1, English otherwise.
        If ModMain.LangNumber <> 1 Then
            nI = IncludeB.GetUpperBound(0)
            For iCode = 0 To nI
                If IncludeB(iCode) = False Then
                    GoTo nexti
                End If
                ' The field index restarts for each code. The same labels are written into row 0
                ' again each time, so the label row matches every data row.
                i = -1

                ' j advances only for included codes. For example, with IncludeB = {True, False,
                ' True}, code 0 goes to row 1 and code 2 goes to row 2.
                j = j + 1

                ' Only the first case of each code is exported. Any further cases in
                ' SCODE(iCode).S are not shown in this table.
                S_i = SCODE(iCode).S(0)

                ' The three header fields take indices 0 to 2, which the nL + 3 bound reserves.
                If IncludeHeaderB = True Then
                    i += 1
                    s(0, i) = "User Approach"
                    s(j, i) = SCODE(iCode).Name
                    i += 1
                    s(0, i) = "Case"
                    s(j, i) = SCODE(iCode).S(0).Name
                    i += 1
                    s(0, i) = "Mode"
                    s(j, i) = "ULS"
                    If SCODE(iCode).S(0).IsService = True Then s(j, i) = "SLS"
                End If

                i += 1
                s(0, i) = "Seismic Multiplier"
                s(j, i) = CStr(S_i.F_EQ)

                i += 1
                s(0, i) = "Variable Loads"
                s(j, i) = CStr(S_i.F_LV)

                i += 1
                s(0, i) = "Permanent Loads"
                s(j, i) = CStr(S_i.F_LP)

                i += 1
                s(0, i) = "Temporary Anchors"
                s(j, i) = CStr(S_i.F_ANCH_T)

                i += 1
                s(0, i) = "Permanent Anchors"
                s(j, i) = CStr(S_i.F_ANCH_P)

                i += 1
                s(0, i) = "tan(Friction Angle)"
                s(j, i) = CStr(S_i.F_Fr)

                i += 1
                s(0, i) = "Eff. Cohesion c'"
                s(j, i) = CStr(S_i.F_C)

                i += 1
                s(0, i) = "Shear Strength Su"
                s(j, i) = CStr(S_i.F_Su)

                i += 1
                s(0, i) = "Earth Unfavorable"
                s(j, i) = CStr(S_i.F_DriveEarth)

                i += 1
                s(0, i) = "Earth Favorable"
                s(j, i) = CStr(S_i.F_RES)

                i += 1
                s(0, i) = "Water Unfavorable"
                s(j, i) = CStr(S_i.F_WaterDR)

                i += 1
                s(0, i) = "Water Favorable"
                s(j, i) = CStr(S_i.F_WaterRES)

                i += 1
                s(0, i) = "HYDraulic Unfavorable"
                s(j, i) = CStr(S_i.F_HYDgDST)

                i += 1
                s(0, i) = "HYDraulic Favorable"
                s(j, i) = CStr(S_i.F_HYDgSTAB)

                i += 1
                s(0, i) = "UPLift Unfavorable"
                s(j, i) = CStr(S_i.F_gDSTAB)

                i += 1
                s(0, i) = "UPLift Favorable"
                s(j, i) = CStr(S_i.F_gSTAB)

                ' These two rows come before the wall row, so turning gravity rows on shifts the
                ' indices of every later field by 2.
                If IncludeGravB = True Then

                    i += 1
                    s(0, i) = "Bearing FS"
                    s(j, i) = CStr(S_i.F_Bearing)

                    i += 1
                    s(0, i) = "Sliding FS"
                    s(j, i) = CStr(S_i.F_Sliding)

                End If

                ' The wall cell shows the structural factor only when UseWallFS is set, and
                ' "Service" otherwise.
                i += 1
                s(0, i) = "Use FS Wall STR"
                If S_i.UseWallFS = True Then
                    s(j, i) = CStr(S_i.F_Wall)
                Else
                    s(j, i) = "Service"
                End If

                ' A service case overrides whatever was just written in the wall cell, so an SLS
                ' case always shows "1 (SLS)" there.
                If S_i.IsService = True Then
                    s(j, i) = "1 (SLS)"
                End If

                i += 1
                s(0, i) = "FS Anchor Qskin"
                ' AllowFSgeoUSER decides whether the cell shows the skin-friction factor with its
                ' multiplier text or just marks the value as user-defined.
                If S_i.AllowFSgeoUSER = False Then
                    s(j, i) = CStr(S_i.F_Qskin) + "x R_anchor"
                Else
                    s(j, i) = "User"
                End If

                ' The five nail-mass fields come last, which is why they fit exactly inside the
                ' extra 5 columns.
                If IncludeNailsB = True Then
                    i += 1
                    s(0, i) = "Skin qSnails"
                    s(j, i) = CStr(S_i.F_QskinNails)

                    i += 1
                    s(0, i) = "Pressuremeter PL"
                    s(j, i) = CStr(S_i.F_PL)

                    i += 1
                    s(0, i) = "tan(friction angle) nail mass"
                    s(j, i) = CStr(S_i.F_FrNailM)

                    i += 1
                    s(0, i) = "Cohesion c' (nail mass)"
                    s(j, i) = CStr(S_i.F_CnailM)

                    i += 1
                    s(0, i) = "Undrained Su (nail mass)"
                    s(j, i) = CStr(S_i.F_SuNailM)
                End If

nexti:
            Next iCode

        Else
            ' Italian branch. It mirrors the English one field by field, so any field added to one
            ' branch must also be added to the other to keep the column count in step with nL.
            nI = IncludeB.GetUpperBound(0)
            For iCode = 0 To nI
                If IncludeB(iCode) = False Then
                    GoTo nexti_I
                End If
                i = -1

                j = j + 1

                S_i = SCODE(iCode).S(0)

                If IncludeHeaderB = True Then
                    i += 1
                    s(0, i) = "Approccio personaliz."
                    s(j, i) = SCODE(iCode).Name
                    i += 1
                    s(0, i) = "Caso"
                    s(j, i) = SCODE(iCode).S(0).Name
                    i += 1
                    s(0, i) = "Tipo"
                    s(j, i) = "ULS"
                    If SCODE(iCode).S(0).IsService = True Then s(j, i) = "SLS"
                End If

                i += 1
                s(0, i) = "Moltiplicatore sismico"
                s(j, i) = CStr(S_i.F_EQ)

                i += 1
                s(0, i) = "Carichi variabili"
                s(j, i) = CStr(S_i.F_LV)

                i += 1
                s(0, i) = "Carichi permanenti"
                s(j, i) = CStr(S_i.F_LP)

                i += 1
                s(0, i) = "Tiranti temporanei"
                s(j, i) = CStr(S_i.F_ANCH_T)

                i += 1
                s(0, i) = "Tiranti permanenti"
                s(j, i) = CStr(S_i.F_ANCH_P)

                i += 1
                s(0, i) = "tan(angolo d'attrito)"
                s(j, i) = CStr(S_i.F_Fr)

                i += 1
                s(0, i) = "Coesione c'"
                s(j, i) = CStr(S_i.F_C)

                i += 1
                s(0, i) = "Non drenata Su"
                s(j, i) = CStr(S_i.F_Su)

                i += 1
                s(0, i) = "Terreno sfavorevole"
                s(j, i) = CStr(S_i.F_DriveEarth)

                i += 1
                s(0, i) = "Terreno favorevole"
                s(j, i) = CStr(S_i.F_RES)

                i += 1
                s(0, i) = "Acqua sfavorevole"
                s(j, i) = CStr(S_i.F_WaterDR)

                i += 1
                s(0, i) = "Acqua favorevole"
                s(j, i) = CStr(S_i.F_WaterRES)

                i += 1
                s(0, i) = "HYD sfavorevole"
                s(j, i) = CStr(S_i.F_HYDgDST)

                i += 1
                s(0, i) = "HYD favorevole"
                s(j, i) = CStr(S_i.F_HYDgSTAB)

                i += 1
                s(0, i) = "UPL sfavorevole"
                s(j, i) = CStr(S_i.F_gDSTAB)

                i += 1
                s(0, i) = "UPL favorevole"
                s(j, i) = CStr(S_i.F_gSTAB)

                If IncludeGravB = True Then

                    i += 1
                    s(0, i) = "Qbearing FS"
                    s(j, i) = CStr(S_i.F_Bearing)

                    i += 1
                    s(0, i) = "Qsliding FS"
                    s(j, i) = CStr(S_i.F_Sliding)

                End If

                i += 1
                s(0, i) = "FS paratia STR"
                If S_i.UseWallFS = True Then
                    s(j, i) = CStr(S_i.F_Wall)
                Else
                    s(j, i) = "Servizio"
                End If

                If S_i.IsService = True Then
                    s(j, i) = "1 (SLS)"
                End If

                i += 1
                s(0, i) = "FS Qskin tiranti"
                If S_i.AllowFSgeoUSER = False Then
                    s(j, i) = CStr(S_i.F_Qskin) + "x R_tirante"
                Else
                    s(j, i) = "Utente"
                End If

                If IncludeNailsB = True Then

                    i += 1
                    s(0, i) = "Nails qS"
                    s(j, i) = CStr(S_i.F_QskinNails)

                    i += 1
                    s(0, i) = "Pressiometro PL"
                    s(j, i) = CStr(S_i.F_PL)

                    i += 1
                    s(0, i) = "tan(ang.attrito) ter. rinforzato"
                    s(j, i) = CStr(S_i.F_FrNailM)

                    i += 1
                    s(0, i) = "Coesione c' (ter. rinforzato)"
                    s(j, i) = CStr(S_i.F_CnailM)

                    i += 1
                    s(0, i) = "Non drenata Su (ter. rinforzato)"
                    s(j, i) = CStr(S_i.F_SuNailM)
                End If

nexti_I:
            Next iCode
        End If

    End Sub


#End Region
    ''' <summary>
    ''' UseCombB and UseFactorF are indexed by design section. Each selected section gets its own
    ''' user code holding its factor, placed in the matching slot of every section's stage arrays. U
    ''' is cleared first, and any exception leaves U and DS partly updated without reporting it.
    ''' </summary>
    Public Sub GenerateUserCodesFromFactorArray(ByRef DS() As DesignSection, ByRef U() As General_SoilCode, ByRef UseCombB() As Boolean, ByRef UseFactorF() As Double,
                                                ByRef P3 As Project3D_Deep)

        Dim inc As Integer
        Dim idss As Integer
        Dim iU As Integer
        Dim i As Integer = 0
        Dim stage As Integer = 0
        Dim IncludeSoil As Boolean = False
        Dim includeWall As Boolean = False
        Dim itemp() As Integer
        Call Reset_SoilCode(U)
        Try
            ' Collects the indices of the selected design sections into itemp. inc ends as the
            ' number selected minus one, so -1 means none were selected.
            inc = -1
            For idss = 0 To UseCombB.GetUpperBound(0)
                If UseCombB(idss) = True Then
                    inc += 1
                    ReDim Preserve itemp(inc)
                    itemp(inc) = idss
                End If
            Next idss

            ' When nothing is selected, each section is reduced to one code slot (index 0), and
            ' that slot is switched on for every stage.
            If inc < 0 Then
                'non messo nulla: lasciao fare il sistema
                IncludeSoil = False
                includeWall = False
                stage = 0
                i = 0
                For idss = 0 To DS.GetUpperBound(0)
                    ' The stage loop is inclusive of GetNumberOfStages. Each pass clears one
                    ' stage's arrays, and the later apply call sets slot 0 to True again for all
                    ' stages, so every stage ends with slot 0 on.
                    For iU = 0 To DS(idss).GetNumberOfStages()
                        ReDim DS(idss).Staging(0).S(iU).Mult_Codes(0)
                        ReDim DS(idss).Staging(0).S(iU).Mult_CodesIsIncluded(0)
                        If DS(idss).UseRightWall = True Then
                            ReDim DS(idss).Staging(1).S(iU).Mult_Codes(0)
                            ReDim DS(idss).Staging(1).S(iU).Mult_CodesIsIncluded(0)
                        End If
                        ' The selection is run on the current design section of P3, chosen by
                        ' ModMain.nDesignSection, with the soil and wall flags both off.
                        P3.DesignSections(ModMain.nDesignSection).AnalisysCodeSelection(i, stage, 6, IncludeSoil, includeWall)
                        Call UserSoilCodeApplyIndexToDesignSection(DS(idss), 0, True)
                    Next iU
                Next idss
                Exit Sub
            End If

            'manage case 0.
            For idss = 0 To DS.GetUpperBound(0)
                ' Every section, selected or not, gets inc + 1 slots, so any user code index from
                ' 0 to inc is a valid index in every section.
                Call RedimDesignSectionMultipleUserSelect(DS(idss), inc)
#Region "set multmatrix"


                ' Switches every slot off before any of them is turned on.
                For iU = 0 To inc
                    Call UserSoilCodeApplyIndexToDesignSection(DS(idss), iU, False)

                    ' An unselected section has slot 0 switched back on. This check needs UseCombB
                    ' to be at least as long as DS.
                    If UseCombB(idss) = False Then
                        'disable user comb, no factor in this case
                        Call UserSoilCodeApplyIndexToDesignSection(DS(idss), 0, True)
                    End If
                Next iU

#End Region

            Next idss


            ' One user code per selected section. For example, UseCombB = {False, True, True}
            ' gives inc = 1 and itemp = {1, 2}.
            ReDim Preserve U(inc)

            ' Continuing that example with factors 1.3 and 1.5 at sections 1 and 2: U(0) holds 1.3
            ' and is switched on in section 1 slot 0, and U(1) holds 1.5 and is switched on in
            ' section 2 slot 1.
            For i = 0 To inc
                Call Reset_SoilCode(U(i))
                U(i).Name = "From Paratie"
                U(i).S(0).Name = "User FS= " & UseFactorF(itemp(i))
                Call Set_SoilCodeCase(U(i).S(0), UseFactorF(itemp(i)), True)
                ' The case name is assigned again after Set_SoilCodeCase, so the "User FS=" name
                ' is what remains after that call.
                U(i).S(0).Name = "User FS= " & UseFactorF(itemp(i))
                Call UserSoilCodeApplyIndexToDesignSection(DS(itemp(i)), i, True)
                ' The selection is then run on the section itself, with the soil flag off and the
                ' wall flag on.
                DS(itemp(i)).AnalisysCodeSelection(0, 0, 6, False, True)
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Resizes both per-stage arrays to upper bound nU, that is nU + 1 slots, for every stage
    ''' including the last one. The right-wall staging is resized only when UseRightWall is set.
    ''' ReDim without Preserve resets every slot to False.
    ''' </summary>
    Public Sub RedimDesignSectionMultipleUserSelect(ByRef DS As DesignSection, ByRef nU As Integer)
        Dim iStage As Integer

        For iStage = 0 To DS.GetNumberOfStages()
            ReDim DS.Staging(0).S(iStage).Mult_Codes(nU)
            ReDim DS.Staging(0).S(iStage).Mult_CodesIsIncluded(nU)

            If DS.UseRightWall = True Then
                ReDim DS.Staging(1).S(iStage).Mult_Codes(nU)
                ReDim DS.Staging(1).S(iStage).Mult_CodesIsIncluded(nU)
            End If
        Next iStage
    End Sub


    ''' <summary>
    ''' Sets slot iU of both per-stage arrays to ValB for every stage, and on the right wall as well
    ''' when one is used. iU must lie within the bounds set by RedimDesignSectionMultipleUserSelect,
    ''' or the index is out of range.
    ''' </summary>
    Public Sub UserSoilCodeApplyIndexToDesignSection(ByRef DS As DesignSection, ByRef iU As Integer,
                                                      ByRef ValB As Boolean)
        Dim iStage As Integer
        Dim CU As Integer


        For iStage = 0 To DS.GetNumberOfStages()
            CU = DS.Staging(0).S(iStage).Mult_Codes.GetUpperBound(0)
            DS.Staging(0).S(iStage).Mult_Codes(iU) = ValB
            DS.Staging(0).S(iStage).Mult_CodesIsIncluded(iU) = ValB

            If DS.UseRightWall = True Then
                DS.Staging(1).S(iStage).Mult_Codes(iU) = ValB
                DS.Staging(1).S(iStage).Mult_CodesIsIncluded(iU) = ValB
            End If

        Next iStage

    End Sub
    ''' <summary>
    ''' Builds the factor table for case codeIndex of tempCode and adds it to myXML under a fixed
    ''' title. On Error Resume Next means a failure in either step is passed over without notice.
    ''' </summary>
    Public Sub GenerateSoilCode_toXML(ByRef tempCode As General_SoilCode, ByVal codeIndex As Integer, ByRef myXML As MyXML_Result)
        On Error Resume Next

        Dim s As String(,)
        Call GenerateSoilCodeCaseTableVertical(s, tempCode.S(codeIndex), True, tempCode.Name, True, True, True, True, False)
        Call myXML.Add_Table(s, "Table: Load and resistance factors")
    End Sub
    ''' <summary>
    ''' Returns a case whose action-side factors are each divided by FS_EffectActionsLEM, so the
    ''' load effects carry no global action factor. Resistance factors are left as they are. For
    ''' example, F_LP = 1.3 with FS_EffectActionsLEM = 1.3 becomes 1.0.
    ''' </summary>
    Public Function AdjustSoilCaseForEffectOfActions(ByRef S As SoilCodeCase) As SoilCodeCase

        Dim Ss As SoilCodeCase = S

        'Reduce all the global factors of the FSeffect of actions.
        'This is required for anchors because it is used by the program to estimate the net diameter HyperJet and other
        '  parameters that in Italy would be not allowable.
        'In Canada the ANCHOR design is calibrated in a way to not exceed the QSKIN with kb=SAFF

        Ss.FS_DriveActive /= S.FS_EffectActionsLEM
        Ss.FS_DriveAtRest /= S.FS_EffectActionsLEM
        Ss.F_DriveEarth /= S.FS_EffectActionsLEM
        Ss.F_EQ /= S.FS_EffectActionsLEM
        Ss.F_LPfavor /= S.FS_EffectActionsLEM
        Ss.F_LVfavor /= S.FS_EffectActionsLEM
        Ss.F_LP /= S.FS_EffectActionsLEM
        Ss.F_LV /= S.FS_EffectActionsLEM
        ' The unfavourable water factor is divided only when it differs from 1.0, so an unfactored
        ' water load stays at exactly 1.
        If Ss.F_WaterDR <> 1.0 Then Ss.F_WaterDR = S.F_WaterDR / S.FS_EffectActionsLEM

        Return Ss
    End Function

    ''' <summary>
    ''' Returns the minimum safety factors for level 1, 2 or 3, with every requirement marked
    ''' available. For each check the values fall as the level rises, for example toe 1.25, 1.2 and
    ''' 1.15. Any other Lev returns FS_req as declared, with nothing set.
    ''' </summary>
    Public Function SetCN_minFSrequirements(Lev As Integer) As FS_Requirements
        Dim FS_req As FS_Requirements
        Select Case Lev
            Case 1
                FS_req.FS_toe.IsAvailable = True
                FS_req.FS_toe.FSval = 1.25        'toe
                FS_req.FS_toe_Cantilever.IsAvailable = True
                FS_req.FS_toe_Cantilever.FSval = 1.5        'toe Cantilever
                FS_req.FS_toe_Cantilever_L.IsAvailable = True
                FS_req.FS_toe_Cantilever_L.FSval = 1.4      'toe Limite Cantilever
                FS_req.FS_toe_Passive.IsAvailable = True
                FS_req.FS_toe_Passive.FSval = 1.25         'toe Passive
                FS_req.FS_toe_Passive.IsAvailable = True
                FS_req.FS_toe_Passive.FSval = 1.25         'toe Passive Servizio
                FS_req.FS_toe_Circular.IsAvailable = True
                FS_req.FS_toe_Circular.FSval = 2.2        'toe Circular
                FS_req.FS_HYD.IsAvailable = True
                FS_req.FS_HYD.FSval = 1.6       'HYD (assumed 1.6)
                FS_req.FS_Basal.IsAvailable = True
                FS_req.FS_Basal.FSval = 1.8       'Basal
                FS_req.FS_Basal_PrandtlCN.IsAvailable = True
                FS_req.FS_Basal_PrandtlCN.FSval = 1.8  'Basal net method
                FS_req.FS_Basal_Circular.IsAvailable = True
                FS_req.FS_Basal_Circular.FSval = 2.2   'Basal  circular heave
                FS_req.FS_toe_Rotation.IsAvailable = True
                FS_req.FS_toe_Rotation.FSval = 1.25    'toe rule of thumb
                FS_req.FS_toe_Length.IsAvailable = True
                FS_req.FS_toe_Length.FSval = 1.25      'toe rule of thumb length
            Case 2
                FS_req.FS_toe.IsAvailable = True
                FS_req.FS_toe.FSval = 1.2         'toe
                FS_req.FS_toe_Cantilever.IsAvailable = True
                FS_req.FS_toe_Cantilever.FSval = 1.4         'toe Cantilever
                FS_req.FS_toe_Cantilever_L.IsAvailable = True
                FS_req.FS_toe_Cantilever_L.FSval = 1.35       'toe Limite Cantilever
                FS_req.FS_toe_Passive.IsAvailable = True
                FS_req.FS_toe_Passive.FSval = 1.2          'toe Passive
                FS_req.FS_toe_Passive.IsAvailable = True
                FS_req.FS_toe_Passive.FSval = 1.2          'toe Passive Servizio
                FS_req.FS_toe_Circular.IsAvailable = True
                FS_req.FS_toe_Circular.FSval = 1.9         'toe Circular
                FS_req.FS_HYD.IsAvailable = True
                FS_req.FS_HYD.FSval = 1.5         'HYD  (assumed 1.5)
                FS_req.FS_Basal.IsAvailable = True
                FS_req.FS_Basal.FSval = 1.6        'Basal
                FS_req.FS_Basal_PrandtlCN.IsAvailable = True
                FS_req.FS_Basal_PrandtlCN.FSval = 1.6   'Basal net method
                FS_req.FS_Basal_Circular.IsAvailable = True
                FS_req.FS_Basal_Circular.FSval = 1.9    'Basal  circular heave
                FS_req.FS_toe_Rotation.IsAvailable = True
                FS_req.FS_toe_Rotation.FSval = 1.2     'toe rule of thumb
                FS_req.FS_toe_Length.IsAvailable = True
                FS_req.FS_toe_Length.FSval = 1.2     'toe rule of thumb

            Case 3
                FS_req.FS_toe.IsAvailable = True
                FS_req.FS_toe.FSval = 1.15         'toe
                FS_req.FS_toe_Cantilever.IsAvailable = True
                FS_req.FS_toe_Cantilever.FSval = 1.3      'toe Cantilever
                FS_req.FS_toe_Cantilever_L.IsAvailable = True
                FS_req.FS_toe_Cantilever_L.FSval = 1.25     'toe Limite Cantilever
                FS_req.FS_toe_Passive.IsAvailable = True
                FS_req.FS_toe_Passive.FSval = 1.15        'toe Passive
                FS_req.FS_toe_Passive.IsAvailable = True
                FS_req.FS_toe_Passive.FSval = 1.15       'toe Passive Servizio
                FS_req.FS_toe_Circular.IsAvailable = True
                FS_req.FS_toe_Circular.FSval = 1.7      'toe Circular
                FS_req.FS_HYD.IsAvailable = True
                FS_req.FS_HYD.FSval = 1.4      'HYD (assumed 1.4)
                FS_req.FS_Basal.IsAvailable = True
                FS_req.FS_Basal.FSval = 1.4     'Basal
                FS_req.FS_Basal_PrandtlCN.IsAvailable = True
                FS_req.FS_Basal_PrandtlCN.FSval = 1.4   'Basal net method
                FS_req.FS_Basal_Circular.IsAvailable = True
                FS_req.FS_Basal_Circular.FSval = 1.7  'Basal  circular heave
                FS_req.FS_toe_Rotation.IsAvailable = True
                FS_req.FS_toe_Rotation.FSval = 1.15  'toe rule of thumb
                FS_req.FS_toe_Length.IsAvailable = True
                FS_req.FS_toe_Length.FSval = 1.15  'toe rule of thumb
        End Select
        SetCN_minFSrequirements = FS_req
    End Function

    ''' <summary>
    ''' Replaces PR with three new factor sets in a fixed order: driven piles at index 0, drilled
    ''' piles at 1 and micropiles at 2. Callers that read by index rely on this order.
    ''' </summary>
    Public Sub SetUpCanadian_NBCC_PileResistanceFactors_2005(ByRef PR() As Pile_ResistaceFactorsAASHTO)
        ReDim PR(2)
        PR(0) = New Pile_ResistaceFactorsAASHTO
        PR(1) = New Pile_ResistaceFactorsAASHTO
        PR(2) = New Pile_ResistaceFactorsAASHTO

        Call PR(0).SetCanadian_Driven_NBCC2005()
        Call PR(1).SetCanadian_DrilledPile_NBCC2005()
        Call PR(2).SetCANADIAN_Micropile_NBCC2005()
    End Sub

End Module
