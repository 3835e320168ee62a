' Moves soil-code settings between the project's design sections and the form's grids. DGR holds
' the user combinations, with one row per UserSoilCodes1 entry, filled column by column from one
' case of a code. DGV1 holds summary rows; the design section, stage, code and case of each row
' sit in the parallel arrays RowDSindex, RowStageIndex, RowSoilCodeIndex and RowSoilCaseIndex.
' DGV_DSuserNew holds each design section's multiple-code tick and combination choice, which are
' read back into DSuseMulti and DSuserCodeUsage. Importing a standard code runs
' BTN_Import_Combination_Click, then CBX_SoilCode2_SelectedIndexChanged, then BTN_Okstandard_Click
' or BTN_CancelStand_Click.
Imports VALRANO.MOD_DesignSectionClass
Partial Public Class FRM_SoilCodeSummary
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Copies each DGV1 row's soil-code choice into the design section the row points to. Rows
    ''' whose code index is below zero are skipped: -1 is service and -2 is user multiple, as
    ''' DGR_DSuserValidated sets them. Any exception ends the row loop silently.
    ''' </summary>
    Private Sub GetValuesForm(ByRef DS() As DesignSection)
        Try
            Dim Ndesign = DGV1.Rows.Count - 1
            Dim DSid, stage, NumStage As Integer
            For i = 0 To Ndesign
                DSid = RowDSindex(i)
                ' A negative stage index means the row covers every stage, so the inner loop runs
                ' from stage 0 through GetNumberOfStages inclusive.
                If RowStageIndex(i) < 0 Then
                    NumStage = Project3D.DesignSections(DSid).GetNumberOfStages
                    If RowSoilCodeIndex(i) >= 0 Then
                        For stage = 0 To NumStage
                            ' The left wall, Staging(0), takes the section's multiple-code flag;
                            ' the right wall below always gets False. Math.Max turns a negative
                            ' case into 0, so code 3 with case -1 stores case 0.
                            DS(DSid).Staging(0).S(stage).SoilCode_Use = True
                            DS(DSid).Staging(0).S(stage).UseMultipleCodes = DSuseMulti(DSid)
                            DS(DSid).Staging(0).S(stage).SoilCode_Index = Math.Max(RowSoilCodeIndex(i), 0)
                            DS(DSid).Staging(0).S(stage).SoilCode_Case = Math.Max(RowSoilCaseIndex(i), 0)
                            If DS(DSid).UseRightWall = True Then
                                DS(DSid).Staging(1).S(stage).SoilCode_Use = True
                                DS(DSid).Staging(1).S(stage).UseMultipleCodes = False
                                DS(DSid).Staging(1).S(stage).SoilCode_Index = Math.Max(RowSoilCodeIndex(i), 0)
                                DS(DSid).Staging(1).S(stage).SoilCode_Case = Math.Max(RowSoilCaseIndex(i), 0)
                            End If
                        Next
                    End If

                Else
                    If RowSoilCodeIndex(i) >= 0 Then
                        ' For a single-stage row the stage comes straight from the row, so it must
                        ' lie within that Staging's S array, or the Catch ends the loop.
                        stage = RowStageIndex(i)
                        DS(DSid).Staging(0).S(stage).SoilCode_Use = True
                        DS(DSid).Staging(0).S(stage).UseMultipleCodes = DSuseMulti(DSid)
                        DS(DSid).Staging(0).S(stage).SoilCode_Index = Math.Max(RowSoilCodeIndex(i), 0)
                        DS(DSid).Staging(0).S(stage).SoilCode_Case = Math.Max(RowSoilCaseIndex(i), 0)
                        If DS(DSid).UseRightWall = True Then
                            DS(DSid).Staging(1).S(stage).SoilCode_Use = True
                            DS(DSid).Staging(1).S(stage).UseMultipleCodes = False
                            DS(DSid).Staging(1).S(stage).SoilCode_Index = Math.Max(RowSoilCodeIndex(i), 0)
                            DS(DSid).Staging(1).S(stage).SoilCode_Case = Math.Max(RowSoilCaseIndex(i), 0)
                        End If
                    End If
                End If
            Next
        Catch ex As Exception
        End Try

        Try
            ' This sits in its own Try, so the multiple-code data is still written even when the
            ' row loop above failed part way.
            GetUserMultipleCodes(DS, UserSoilCodes)
        Catch ex As Exception

        End Try


    End Sub
    ''' <summary>
    ''' Applies the localized text to this form's controls through the shared localization module.
    ''' </summary>
    Private Sub InitFormLocale()
        MOD_Localization.InitFormLocale(Me)

    End Sub
    ''' <summary>
    ''' Writes case CaseIndex1 of CB into row i of DT, one field per column from 0 to 46. The column
    ''' order matches UpdateDGRuserCodes, which fills from case 0 only, so adding or moving a field
    ''' means editing both methods. Row i must already exist, and an out-of-range row or case index
    ''' throws to the caller.
    ''' </summary>
    Private Sub UpdateROWfromCB(ByVal i As Integer, ByVal DT As DataGridView, ByVal CB As General_SoilCode, ByVal CaseIndex1 As Integer)
        Dim N As Integer
        Dim IsSpec As Boolean = True
        N = 0
        DT.Item(N, i).Value = CB.name
        DT.Item(N + 1, i).Value = CB.S(CaseIndex1).name
        DT.Item(N + 2, i).Value = CB.S(CaseIndex1).IsService
        DT.Item(N + 3, i).Value = CB.S(CaseIndex1).F_Fr
        DT.Item(N + 4, i).Value = CB.S(CaseIndex1).F_C
        DT.Item(N + 5, i).Value = CB.S(CaseIndex1).F_Su
        DT.Item(N + 6, i).Value = CB.S(CaseIndex1).F_Wall
        DT.Item(N + 7, i).Value = CB.S(CaseIndex1).F_LV
        DT.Item(N + 8, i).Value = CB.S(CaseIndex1).F_LP
        DT.Item(N + 9, i).Value = CB.S(CaseIndex1).F_ANCH_T
        DT.Item(N + 10, i).Value = CB.S(CaseIndex1).F_ANCH_P
        DT.Item(N + 11, i).Value = CB.S(CaseIndex1).F_EQ
        DT.Item(N + 12, i).Value = CB.S(CaseIndex1).F_gDSTAB
        DT.Item(N + 13, i).Value = CB.S(CaseIndex1).F_gSTAB
        DT.Item(N + 14, i).Value = CB.S(CaseIndex1).F_RES
        DT.Item(N + 15, i).Value = CB.S(CaseIndex1).F_DriveEarth
        DT.Item(N + 16, i).Value = CB.S(CaseIndex1).F_WaterDR
        DT.Item(N + 17, i).Value = CB.S(CaseIndex1).F_WaterRES
        DT.Item(N + 18, i).Value = CB.S(CaseIndex1).F_HYDgSTAB
        DT.Item(N + 19, i).Value = CB.S(CaseIndex1).F_HYDgDST

        DT.Item(N + 20, i).Value = CB.S(CaseIndex1).UseGlobalMultiplierInParatie
        DT.Item(N + 21, i).Value = CB.S(CaseIndex1).UseWallFS

        ' Because IsSpec is True, "Not IsSpec" matches False. So AllowFSgeoUSER = True writes False
        ' and False writes True, the same inverse mapping UpdateDGRuserCodes uses.
        Select Case CB.S(CaseIndex1).AllowFSgeoUSER
            Case Not IsSpec
                DT.Item(N + 22, i).Value = True
            Case IsSpec
                DT.Item(N + 22, i).Value = False
        End Select
        DT.Item(N + 23, i).Value = CB.S(CaseIndex1).F_Qskin
        DT.Item(N + 24, i).Value = CB.S(CaseIndex1).F_QskinNails
        DT.Item(N + 25, i).Value = CB.S(CaseIndex1).F_PL
        DT.Item(N + 26, i).Value = CB.S(CaseIndex1).F_FrNailM
        DT.Item(N + 27, i).Value = CB.S(CaseIndex1).F_CnailM
        DT.Item(N + 28, i).Value = CB.S(CaseIndex1).F_SuNailM

        DT.Item(N + 29, i).Value = CB.S(CaseIndex1).UseFS_STR_Nails
        DT.Item(N + 30, i).Value = CB.S(CaseIndex1).FS_STR_NAILS

        DT.Item(N + 31, i).Value = CB.S(CaseIndex1).DivideRatEnd
        DT.Item(N + 32, i).Value = CB.S(CaseIndex1).UseFS_STR_SoinNailFacing
        DT.Item(N + 33, i).Value = CB.S(CaseIndex1).FS_STR_SoilNailFacing
        DT.Item(N + 34, i).Value = CB.S(CaseIndex1).FS_STR_SoilNailFacingPermanent
        DT.Item(N + 35, i).Value = CB.S(CaseIndex1).UseSoilReinf_FS
        DT.Item(N + 36, i).Value = CB.S(CaseIndex1).FS_SteelStrip_Static
        DT.Item(N + 37, i).Value = CB.S(CaseIndex1).FS_SteelStrip_Eq
        DT.Item(N + 38, i).Value = CB.S(CaseIndex1).FS_SteelGrid_Static
        DT.Item(N + 39, i).Value = CB.S(CaseIndex1).FS_SteelGrid_Eq
        DT.Item(N + 40, i).Value = CB.S(CaseIndex1).FS_Geosynthetics_Static
        DT.Item(N + 41, i).Value = CB.S(CaseIndex1).FS_Geosynthetics_Eq
        If CB.S(CaseIndex1).DoNotUseNetWaterMethod Then
            DT.Item(N + 42, i).Value = True
        Else
            DT.Item(N + 42, i).Value = False
        End If
        DT.Item(N + 43, i).Value = CB.S(CaseIndex1).F_Bearing
        DT.Item(N + 44, i).Value = CB.S(CaseIndex1).F_Sliding
        DT.Item(N + 45, i).Value = CB.S(CaseIndex1).F_LVfavor
        DT.Item(N + 46, i).Value = CB.S(CaseIndex1).F_LPfavor

    End Sub
    ''' <summary>
    ''' Rebuilds DT from scratch with one row per code in CB, using each code's first case. Clearing
    ''' the grid first keeps row j aligned with CB(j). An empty array has upper bound -1 and leaves
    ''' the grid empty. Any exception, such as CB being Nothing, is only printed to the debug output
    ''' and keeps the rows added so far.
    ''' </summary>
    Private Sub UpdateDGRuserCodes(ByRef CB() As General_SoilCode, ByRef DT As DataGridView)
        Try
            DT.Rows.Clear()
            Dim j As Integer
            Dim Nuc1 As Integer = CB.GetUpperBound(0)
            If Nuc1 >= 0 Then
                For j = 0 To Nuc1
                    DT.Rows.Add()
                    DT.Item(0, j).Value = CB(j).name
                    DT.Item(1, j).Value = CB(j).S(0).name
                    ' The checkbox columns take Booleans: Mono's cell ticks no other value.
                    If CB(j).S(0).IsService Then
                        DT.Item(2, j).Value = True
                    Else
                        DT.Item(2, j).Value = False
                    End If
                    DT.Item(3, j).Value = CB(j).S(0).F_Fr
                    DT.Item(4, j).Value = CB(j).S(0).F_C
                    DT.Item(5, j).Value = CB(j).S(0).F_Su
                    DT.Item(6, j).Value = CB(j).S(0).F_Wall
                    DT.Item(7, j).Value = CB(j).S(0).F_LV
                    DT.Item(8, j).Value = CB(j).S(0).F_LP
                    DT.Item(9, j).Value = CB(j).S(0).F_ANCH_T
                    DT.Item(10, j).Value = CB(j).S(0).F_ANCH_P
                    DT.Item(11, j).Value = CB(j).S(0).F_EQ
                    DT.Item(12, j).Value = CB(j).S(0).F_gDSTAB
                    DT.Item(13, j).Value = CB(j).S(0).F_gSTAB
                    DT.Item(14, j).Value = CB(j).S(0).F_RES
                    DT.Item(15, j).Value = CB(j).S(0).F_DriveEarth
                    DT.Item(16, j).Value = CB(j).S(0).F_WaterDR
                    DT.Item(17, j).Value = CB(j).S(0).F_WaterRES
                    DT.Item(18, j).Value = CB(j).S(0).F_HYDgSTAB
                    DT.Item(19, j).Value = CB(j).S(0).F_HYDgDST
                    If CB(j).S(0).UseGlobalMultiplierInParatie Then
                        DT.Item(20, j).Value = True
                    Else
                        DT.Item(20, j).Value = False
                    End If
                    If CB(j).S(0).UseWallFS Then
                        DT.Item(21, j).Value = True
                    Else
                        DT.Item(21, j).Value = False
                    End If
                    ' The column stores the inverse of AllowFSgeoUSER: False when it is allowed,
                    ' True when it is not. UpdateROWfromCB writes the same mapping, so both writers
                    ' must change together.
                    If CB(j).S(0).AllowFSgeoUSER Then
                        DT.Item(22, j).Value = False
                    Else
                        DT.Item(22, j).Value = True
                    End If
                    DT.Item(23, j).Value = CB(j).S(0).F_Qskin
                    DT.Item(24, j).Value = CB(j).S(0).F_QskinNails
                    DT.Item(25, j).Value = CB(j).S(0).F_PL

                    DT.Item(26, j).Value = CB(j).S(0).F_FrNailM
                    DT.Item(27, j).Value = CB(j).S(0).F_CnailM
                    DT.Item(28, j).Value = CB(j).S(0).F_SuNailM
                    DT.Item(29, j).Value = CB(j).S(0).UseFS_STR_Nails
                    DT.Item(30, j).Value = CB(j).S(0).FS_STR_NAILS
                    DT.Item(31, j).Value = CB(j).S(0).DivideRatEnd
                    DT.Item(32, j).Value = CB(j).S(0).UseFS_STR_SoinNailFacing
                    DT.Item(33, j).Value = CB(j).S(0).FS_STR_SoilNailFacing
                    DT.Item(34, j).Value = CB(j).S(0).FS_STR_SoilNailFacingPermanent
                    DT.Item(35, j).Value = CB(j).S(0).UseSoilReinf_FS
                    DT.Item(36, j).Value = CB(j).S(0).FS_SteelStrip_Static
                    DT.Item(37, j).Value = CB(j).S(0).FS_SteelStrip_Eq
                    DT.Item(38, j).Value = CB(j).S(0).FS_SteelGrid_Static
                    DT.Item(39, j).Value = CB(j).S(0).FS_SteelGrid_Eq
                    DT.Item(40, j).Value = CB(j).S(0).FS_Geosynthetics_Static
                    DT.Item(41, j).Value = CB(j).S(0).FS_Geosynthetics_Eq


                    If CB(j).S(0).DoNotUseNetWaterMethod Then
                        DT.Item(42, j).Value = True
                    Else
                        DT.Item(42, j).Value = False
                    End If
                    DT.Item(43, j).Value = CB(j).S(0).F_Bearing
                    DT.Item(44, j).Value = CB(j).S(0).F_Sliding
                    DT.Item(45, j).Value = CB(j).S(0).F_LVfavor
                    DT.Item(46, j).Value = CB(j).S(0).F_LPfavor
                Next
            End If
        Catch ex As Exception

            Debug.Print(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' When UpdateRowsNowB is True, rebuilds one row per design section, headed "index: name", with
    ''' column 0 set to 1 or 0 from DSuseMulti. Otherwise the rows stay as they are and only the
    ''' combination columns are redone and refilled.
    ''' </summary>
    Private Sub Update_DGR_UserDS(ByRef D As DataGridView, ByRef DS() As DesignSection, ByRef UC1() As General_SoilCode, ByRef UpdateRowsNowB As Boolean)
        Dim DSi, C, Ncomb As Integer
        Dim CombStr As String
        Dim colInd As Integer

        If UpdateRowsNowB Then
            Try
                D.Rows.Clear()
            Catch ex As Exception

            End Try

            Ncomb = DS.GetUpperBound(0)
            For DSi = 0 To Ncomb
                D.Rows.Add()
                D.Rows(DSi).HeaderCell.Value = CStr(DSi) + ": " + DS(DSi).name
            Next
            Try
                For DSi = 0 To Ncomb
                    If DSuseMulti(DSi) Then
                        D.Item(0, DSi).Value = 1
                    Else
                        D.Item(0, DSi).Value = 0
                    End If
                Next
            Catch ex As Exception

            End Try
        End If


        Try
            ' Drops every column from index 2 up and keeps columns 0 and 1, so repeated calls
            ' don't stack duplicate combination columns.
            colInd = D.Columns.Count - 1
            If colInd >= 2 Then
                For C = colInd To 2 Step -1
                    D.Columns.RemoveAt(C)
                Next
            End If
        Catch ex As Exception
        End Try
        Try
            ' The column count comes from Me.UserSoilCodes1, not from UC1. Combination C is
            ' inserted at column C+1, starting at C = 1. For example, an upper bound of 2 adds
            ' "Use Combination 1" at column 2 and "Use Combination 2" at column 3.
            colInd = Me.UserSoilCodes1.GetUpperBound(0)
            Dim CHE(colInd) As DataGridViewCheckBoxColumn
            For C = 1 To colInd
                CHE(C) = New DataGridViewCheckBoxColumn

                CHE(C).FlatStyle = FlatStyle.Standard
                ' A TrueValue of 1 and a FalseValue of 0 make these cells hold integers, matching
                ' the 1 and 0 that the fill loop below writes.
                CHE(C).TrueValue = 1
                CHE(C).FalseValue = 0
                CHE(C).IndeterminateValue = -1

                CombStr = "Use Combination " + CStr(C)
                D.Columns.Insert(C + 1, CHE(C))
                D.Columns(C + 1).SortMode = DataGridViewColumnSortMode.NotSortable
                D.Columns(C + 1).HeaderText = CombStr
            Next
        Catch ex As Exception
        End Try


        Try
            ' Usage flag (DSi, C) goes to column C+1. Flag 0 therefore lands in column 1, which
            ' the removal above keeps, and flag C lands in the "Use Combination C" column. Rows
            ' are counted from Project3D.DesignSections; if the grid has fewer rows or columns
            ' than the flags array, the exception stops the remaining writes.
            For DSi = 0 To Project3D.DesignSections.GetUpperBound(0)
                For C = 0 To Me.DSuserCodeUsage.GetUpperBound(1)
                    colInd = C + 1
                    If Me.DSuserCodeUsage(DSi, C) Then
                        D.Item(colInd, DSi).Value = 1
                    Else
                        D.Item(colInd, DSi).Value = 0
                    End If
                Next
            Next
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Fills S(DSi, UCi) from each design section's Mult_Codes and Suse(DSi) from its multiple-code
    ''' flag, both read from the first stage of the left wall. S is sized as design sections by user
    ''' codes.
    ''' </summary>
    Private Sub UpdateUserCodeUsageFromDS(ByRef S(,) As Boolean, ByRef Suse() As Boolean, ByRef DS() As DesignSection, ByRef UC() As General_SoilCode)
        'THE PURPOSE OF THIS SUB IS COPY FROM YOUR DS VARIUABLES TO YOUR OUTPUT S AND OUTPUT Suse

        Try
            Dim DSi, UCi As Integer
            Dim Ncomb, Nuc As Integer
            Ncomb = DS.GetUpperBound(0)
            Nuc = UC.GetUpperBound(0)
            ' ReDim Preserve on a two-dimensional array may change only the last bound. If S
            ' already exists with a different first bound, this line throws and the outer Catch
            ' leaves both outputs unchanged. Suse is redimensioned without Preserve, so its old
            ' values are dropped.
            ReDim Preserve S(Ncomb, Nuc)
            ReDim Suse(Ncomb)
            Try
                For DSi = 0 To Ncomb
                    Suse(DSi) = DS(DSi).Staging(0).S(0).UseMultipleCodes
                    For UCi = 0 To Nuc
                        ' When Mult_Codes is shorter than the code list, for instance after a code
                        ' was added, this read throws and that entry is set to unused.
                        Try
                            S(DSi, UCi) = DS(DSi).Staging(0).S(0).Mult_Codes(UCi)
                        Catch ex As Exception
                            S(DSi, UCi) = False
                        End Try
                    Next
                Next
            Catch ex As Exception

            End Try

        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Reads DGV_DSuserNew back into form state. Column 0 goes into DSuseMulti, and the column 1
    ''' text goes through GetUserCombListVal for that design section. DSuserCodeUsage is resized
    ''' first, but DSuseMulti is not resized here, so its bounds must already cover every row.
    ''' </summary>
    Private Sub GetUserCodeUsageGrid()
        Dim DSi, Ncomb, Nuc As Integer
        Ncomb = Project3D.DesignSections.GetUpperBound(0)
        Nuc = Me.UserSoilCodes1.GetUpperBound(0)
        ReDim Preserve Me.DSuserCodeUsage(Ncomb, Nuc)
        Dim CbCase As String
        Try
            ReDim Preserve Me.DSuserCodeUsage(Ncomb, Nuc)
            For DSi = 0 To Ncomb
                ' Column 0 is a tick: Mono's True/False or .NET's "1"/"0", read alike by CBool.
                CbCase = If(CBool(DGV_DSuserNew.Item(0, DSi).Value), "1", "0")

                ' CbCase is always "1" or "0" at this point. A cell value that CBool cannot
                ' convert throws instead, and the Catch ends the loop.
                Select Case CbCase
                    Case "0"
                        DSuseMulti(DSi) = False
                    Case "1"
                        DSuseMulti(DSi) = True
                End Select

                CbCase = CStr(DGV_DSuserNew.Item(1, DSi).Value)
                GetUserCombListVal(CbCase, DSi)
            Next
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Refreshes the code and case text in DGV1 columns 2 and 3 after the usage grid changes.
    ''' RowSoilCodeIndex holds -2 for a section using multiple user codes, -1 for service, and 0 or
    ''' more as an index into SoilCodes.
    ''' </summary>
    Private Sub DGR_DSuserValidated(sender As Object, e As EventArgs)
        Dim SoilCodeStr, CaseStr As String
        Dim DSi, ri As Integer
        Try
            GetUserCodeUsageGrid()
        Catch ex As Exception
        End Try
        Try

            For DSi = 0 To Me.DSuseMulti.GetUpperBound(0)
                For ri = 0 To Me.RowDSindex.GetUpperBound(0)
                    ' Several DGV1 rows can point to the same design section, for example one per
                    ' stage, so every matching row is updated.
                    If Me.RowDSindex(ri) = DSi Then
                        If DSuseMulti(DSi) Then
                            SoilCodeStr = "User Defined Multiple"
                            CaseStr = "None"
                            ' The -2 marker is what makes GetValuesForm skip this row when it
                            ' writes per-stage codes.
                            RowSoilCaseIndex(ri) = -2
                            RowSoilCodeIndex(ri) = -2

                        Else
                            ' Index -1 shows SoilCodes(0)'s names, and 0 or more shows that code
                            ' and case. Any lower value, such as a -2 left over after the
                            ' section's multiple tick was cleared, is reset to -1 and shown as
                            ' "Service".
                            If RowSoilCodeIndex(ri) >= -1 Then
                                SoilCodeStr = SoilCodes(0).name
                                CaseStr = SoilCodes(0).S(0).name
                                If RowSoilCodeIndex(ri) >= 0 Then
                                    SoilCodeStr = SoilCodes(RowSoilCodeIndex(ri)).name
                                    CaseStr = SoilCodes(RowSoilCodeIndex(ri)).S(RowSoilCaseIndex(ri)).name
                                End If
                            Else
                                SoilCodeStr = "Service"
                                CaseStr = SoilCodes(0).S(0).name
                                RowSoilCodeIndex(ri) = -1
                                RowSoilCaseIndex(ri) = -1
                            End If
                        End If
                        DGV1.Item(2, ri).Value = SoilCodeStr
                        DGV1.Item(3, ri).Value = CaseStr
                    End If
                Next
            Next
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Works on the form fields UserSoilCodes and UserSoilCodes1; the UC1 and UC2 arguments are not
    ''' read.
    ''' </summary>
    Private Sub CopyUserCodes1(ByRef UC1() As General_SoilCode, ByRef UC2() As General_SoilCode)
        Try
            CopySoilCodes(UserSoilCodes, UserSoilCodes1)
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Labels each DGR row with its zero-based index, which is also the position of the matching
    ''' UserSoilCodes1 entry once rows and entries are added together.
    ''' </summary>
    Private Sub UpdateDGRuserRowHeaders()
        Try
            Dim r As Integer
            Dim Ncomb As Integer = DGR.Rows.Count - 1
            For r = 0 To Ncomb
                DGR.Rows(r).HeaderCell.Value = CStr(r)
            Next
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Opens the standard-code panel. Setting index 0 raises SelectedIndexChanged, which refills
    ''' the case list. If the index is already 0 no event fires, but the case list then already
    ''' belongs to code 0. All other actions are disabled, so only BTN_Okstandard and
    ''' BTN_CancelStand, which re-enable the same controls, can close the panel.
    ''' </summary>
    Private Sub BTN_Import_Combination_Click(sender As Object, e As EventArgs) Handles BTN_Import_Combination.Click

        CBX_SoilCode2.SelectedIndex = 0
        DGR.Enabled = False
        BTN_Add_Combination.Enabled = False
        BTN_Import_Combination.Enabled = False
        BTN_Exit.Enabled = False
        BTNok.Enabled = False
        BTN_ImportDatabase.Enabled = False
        BTN_ImportFromTXT.Enabled = False
        BTN_SaveDatabase.Enabled = False
        GRB_Codes2.Visible = True
        GRB_Codes2.Focus()
    End Sub

    ''' <summary>
    ''' Closes the panel and copies the chosen standard code and case over DGR's current row. With
    ''' no current cell it stops right after re-enabling the controls. The combination list is then
    ''' rebuilt, and each design section's choice in DGV_DSuserNew is kept by its list position.
    ''' </summary>
    Private Sub BTN_Okstandard_Click(sender As Object, e As EventArgs) Handles BTN_Okstandard.Click

        GRB_Codes2.Visible = False

        DGR.Enabled = True
        BTN_Add_Combination.Enabled = True
        BTN_Import_Combination.Enabled = True
        BTN_Exit.Enabled = True
        BTNok.Enabled = True
        BTN_ImportDatabase.Enabled = True
        BTN_ImportFromTXT.Enabled = True
        BTN_SaveDatabase.Enabled = True

        Dim IndexCBX1 = CBX_SoilCode2.SelectedIndex
        Dim IndexCBXcase2 = CBX_SoilCodeCase2.SelectedIndex
        If DGR.CurrentCell Is Nothing Then Exit Sub
        Dim RINDEX As Integer = DGR.CurrentCell.RowIndex

        Try
        Catch ex As Exception

        End Try

        Try
            UpdateROWfromCB(RINDEX, DGR, SoilCodes(IndexCBX1), IndexCBXcase2)
        Catch ex As Exception
        End Try


        Try
            GetUserMultipleCodesOnly(UserSoilCodes1)

        Catch ex As Exception
        End Try

        Dim SoilCodeTuple As Boolean = True
        If SoilCodeTuple Then


            Dim DSi, DSimax As Integer
            DSimax = Project3D.DesignSections.GetUpperBound(0)
            Dim DSusage As String
            Dim DSindex(DSimax) As Integer
            For DSi = 0 To DSimax
                ' Each column 1 value must contain ":"; the text before it is the list position,
                ' converted implicitly to Integer, so "2: ..." stores 2. A value without ":" makes
                ' Substring throw, and no Try here catches it.
                DSusage = DGV_DSuserNew.Item(1, DSi).Value.ToString
                DSusage = DSusage.Substring(0, DSusage.IndexOf(":"))
                DSindex(DSi) = DSusage
            Next

            Try
                UpdateUserCombList(UserSoilCodes1)
            Catch ex As Exception

            End Try
            ' After UpdateUserCombList, each cell is set to the item at its saved position, for
            ' example item 2, so the same choice is kept with the list's current text.
            For DSi = 0 To DSimax
                DGV_DSuserNew.Item(1, DSi).Value = COL_UseList.Items(DSindex(DSi)).ToString
            Next
        End If

    End Sub
    Private Sub BTN_CancelStand_Click(sender As Object, e As EventArgs) Handles BTN_CancelStand.Click

        GRB_Codes2.Visible = False
        DGR.Enabled = True
        BTN_Add_Combination.Enabled = True
        BTN_Import_Combination.Enabled = True
        BTN_Exit.Enabled = True
        BTNok.Enabled = True
        BTN_ImportDatabase.Enabled = True
        BTN_ImportFromTXT.Enabled = True
        BTN_SaveDatabase.Enabled = True
    End Sub
    ''' <summary>
    ''' Fills the case list with the names of the selected standard code's cases and selects the
    ''' first one. A SelectedIndex of -1 makes SoilCodes(-1) throw, and the case list stays empty
    ''' because it was cleared first.
    ''' </summary>
    Private Sub CBX_SoilCode2_SelectedIndexChanged(sender As Object, e As EventArgs) _
            Handles CBX_SoilCode2.SelectedIndexChanged

        Dim j As Integer
        Dim ind As Integer = CBX_SoilCode2.SelectedIndex
        Try
            CBX_SoilCodeCase2.Items.Clear()

            For j = 0 To SoilCodes(ind).S.GetUpperBound(0)
                CBX_SoilCodeCase2.Items.Add(SoilCodes(ind).S(j).name)
            Next
            CBX_SoilCodeCase2.SelectedIndex = 0
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Appends a new user combination, seeded from SoilCodes(0), as the last DGR row and the last
    ''' UserSoilCodes1 entry. It then refreshes DGV_DSuserNew through Update_DGR_UserDSnew with its
    ''' rows rebuilt, and renumbers the DGR row headers.
    ''' </summary>
    Private Sub BTN_Add_Combination_Click(sender As Object, e As EventArgs) Handles BTN_Add_Combination.Click

        DGR.Rows.Add()
        Dim CurrentRow As Integer = DGR.Rows.Count - 1
        Dim NewIndexUC As Integer
        Try
            NewIndexUC = Me.UserSoilCodes1.GetUpperBound(0)
            NewIndexUC += 1
            ReDim Preserve Me.UserSoilCodes1(NewIndexUC)
            ' Gives the new entry a one-element case array before CopySoilCode fills it from
            ' SoilCodes(0).
            ReDim Me.UserSoilCodes1(NewIndexUC).S(0)
            CopySoilCode(SoilCodes(0), Me.UserSoilCodes1(NewIndexUC))
        Catch ex As Exception
            NewIndexUC = NewIndexUC
        End Try

        Try
            ' Fills the new row from case 0 of the entry just copied. The row index Count-1 and
            ' NewIndexUC match only while DGR has exactly one row per UserSoilCodes1 entry.
            UpdateROWfromCB(CurrentRow, DGR, Me.UserSoilCodes1(NewIndexUC), 0)
        Catch ex As Exception
        End Try
        Try
            Update_DGR_UserDSnew(DGV_DSuserNew, Project3D.DesignSections, UserSoilCodes1, True)
        Catch ex As Exception

        End Try

        Try
            UpdateDGRuserRowHeaders()
        Catch ex As Exception

        End Try

    End Sub


End Class
