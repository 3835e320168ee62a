' Moves the soil code table between the DGR grid, a tab-separated text file and in-memory arrays.
' Each grid row is one code, and its columns 0 to 46 map to fixed fields in the same order in all
' three methods, so adding or moving a column means editing each of them. SaveExternalUserCodes
' turns the rows into file text. GetUserMultipleCodesOnly turns the rows into General_SoilCode
' entries. GetUserMultipleCodes does the same and then sizes and fills the per-stage code lists of
' every design section, including right-wall stages. Every method catches its own exceptions and
' shows them in a message box instead of passing them on.
Imports VALRANO.MOD_SoilCodes

Partial Public Class FRM_SoilCodeSummary
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds the whole file text in memory first and opens the file only after every row has been
    ''' read. A cell that fails to convert throws into the Catch before FileOpen, so the
    ''' existing file is left as it was and the error is shown.
    ''' </summary>
    Private Sub SaveExternalUserCodes(ByVal FileLocation1 As String)
        Try
            Dim I As Integer
            Dim J As Integer
            Dim A, B, C As String

            ' The Integer and Double locals take the cell Objects through late-bound conversion. A
            ' Nothing cell becomes 0 and a ticked Boolean becomes -1, so a ticked column 2 is
            ' saved as -1, not 1. DBNull or non-numeric text throws.
            Dim CaseService As Integer


            Dim FR As Double
            Dim CC As Double
            Dim Su As Double
            Dim Fwall As Double
            Dim FLV As Double
            Dim FLP As Double
            Dim F_Anch_T As Double
            Dim F_Anch_P As Double
            Dim EQ As Double
            Dim FgDstab As Double
            Dim FgStab As Double
            Dim Fres As Double
            Dim ActEarth As Double
            Dim F_Drive_Water As Double
            Dim Fres_Water As Double
            Dim FHYDstab As Double
            Dim FHYDdstab As Double
            Dim MultInParatie As Integer
            Dim UseFwallSTR As Integer
            Dim Use_F_Qskin As Integer
            Dim FS_Qskin As Double
            Dim QskinNails As Double
            Dim F_PL As Double
            Dim FRnailM As Double
            Dim CnailM As Double
            Dim SuNailM As Double
            Dim USE_FSTR_NAILS As Double
            Dim FS_STR_NAILS As Double
            Dim DivEndStr As Double
            Dim UseFS_STR_SoinNailFacing As Double
            Dim FS_STR_SoilNailFacing As Double
            Dim FS_STR_SoilNailFacingPermanent As Double
            Dim UseSoilReinf_FS As Double
            Dim FS_SteelStrip_Static As Double
            Dim FS_SteelStrip_Eq As Double
            Dim FS_SteelGrid_Static As Double
            Dim FS_SteelGrid_Eq As Double
            Dim FS_Geosynthetics_Static As Double
            Dim FS_Geosynthetics_Eq As Double

            Dim qr As Double
            Dim qskin As Double




            '****************
            'determine where to save data 
            Dim IsInArray As Integer = -1

            Dim IN_FRTable As Integer = -1
            '****************
            A = "'CODE" & vbTab & "CASE    SLS    FR" & vbTab & "c'" & vbTab & "Su" & vbTab & "Wall LoadT" & vbTab & "LoadP" & vbTab & "AnchT" & vbTab & "AnchP   EQ  FgDstab FgStab  FearthRes   FdrEarth FdriveWater FresWater  FHYDstab    FHYDdstab   MultInParatie   UseFwallSTR Use_F_Qskin FS_Qskin "
            A = A & " QskinNails  F_PL  FRnailM   CnailM   SuNailM  USE_FSTR_NAILS FS_STR_NAILS 'LINE IGNORED " & vbNewLine

            ' Rows are read in grid order, so the file keeps the order of the displayed table. An
            ' empty grid gives a file that holds only the header.
            For I = 0 To DGR.Rows.Count - 1

                ' Column 0 goes into C and column 1 into B, and C is written first, so the code
                ' name leads each line.
                C = DGR.Item(0, I).Value
                B = DGR.Item(1, I).Value
                CaseService = DGR.Item(2, I).Value
                FR = DGR.Item(3, I).Value
                CC = DGR.Item(4, I).Value
                Su = DGR.Item(5, I).Value
                Fwall = DGR.Item(6, I).Value
                FLV = DGR.Item(7, I).Value
                FLP = DGR.Item(8, I).Value
                F_Anch_T = DGR.Item(9, I).Value
                F_Anch_P = DGR.Item(10, I).Value
                EQ = DGR.Item(11, I).Value
                FgDstab = DGR.Item(12, I).Value
                FgStab = DGR.Item(13, I).Value
                Fres = DGR.Item(14, I).Value
                ActEarth = DGR.Item(15, I).Value
                F_Drive_Water = DGR.Item(16, I).Value
                Fres_Water = DGR.Item(17, I).Value
                FHYDstab = DGR.Item(18, I).Value
                FHYDdstab = DGR.Item(19, I).Value
                MultInParatie = DGR.Item(20, I).Value
                UseFwallSTR = DGR.Item(21, I).Value
                Use_F_Qskin = DGR.Item(22, I).Value
                FS_Qskin = DGR.Item(23, I).Value
                QskinNails = DGR.Item(24, I).Value
                F_PL = DGR.Item(25, I).Value
                FRnailM = DGR.Item(26, I).Value
                CnailM = DGR.Item(27, I).Value
                SuNailM = DGR.Item(28, I).Value
                USE_FSTR_NAILS = DGR.Item(29, I).Value
                FS_STR_NAILS = DGR.Item(30, I).Value
                ' Columns 31 to 41 are held in Double locals even where they are Use flags. A flag
                ' holding a Boolean is therefore written as -1 when ticked and 0 when not.
                DivEndStr = DGR.Item(31, I).Value
                UseFS_STR_SoinNailFacing = DGR.Item(32, I).Value
                FS_STR_SoilNailFacing = DGR.Item(33, I).Value
                FS_STR_SoilNailFacingPermanent = DGR.Item(34, I).Value
                UseSoilReinf_FS = DGR.Item(35, I).Value
                FS_SteelStrip_Static = DGR.Item(36, I).Value
                FS_SteelStrip_Eq = DGR.Item(37, I).Value
                FS_SteelGrid_Static = DGR.Item(38, I).Value
                FS_SteelGrid_Eq = DGR.Item(39, I).Value
                FS_Geosynthetics_Static = DGR.Item(40, I).Value
                FS_Geosynthetics_Eq = DGR.Item(41, I).Value


                ' Each row writes grid columns 0 to 46 in order, 47 tab-separated fields. Doubles
                ' are turned into text with the current culture, so the decimal separator depends
                ' on the machine's regional settings.
                A = A & C & vbTab & B & vbTab & CaseService & vbTab & FR & vbTab & CC & vbTab & Su & vbTab & Fwall & vbTab & FLV & vbTab
                A = A & FLP & vbTab & F_Anch_T & vbTab & F_Anch_P & vbTab & EQ & vbTab & FgDstab & vbTab & FgStab & vbTab & Fres & vbTab
                A = A & ActEarth & vbTab & F_Drive_Water & vbTab & Fres_Water & vbTab & FHYDstab & vbTab & FHYDdstab & vbTab & MultInParatie & vbTab & UseFwallSTR & vbTab
                A = A & Use_F_Qskin & vbTab & FS_Qskin & vbTab
                A = A & QskinNails & vbTab & F_PL & vbTab & FRnailM & vbTab & CnailM & vbTab & SuNailM & vbTab & USE_FSTR_NAILS & vbTab & FS_STR_NAILS & vbTab
                A = A & DivEndStr & vbTab & UseFS_STR_SoinNailFacing & vbTab & FS_STR_SoilNailFacing & vbTab & FS_STR_SoilNailFacingPermanent & vbTab & UseSoilReinf_FS & vbTab
                A = A & FS_SteelStrip_Static & vbTab & FS_SteelStrip_Eq & vbTab & FS_SteelGrid_Static & vbTab & FS_SteelGrid_Eq & vbTab & FS_Geosynthetics_Static & vbTab & FS_Geosynthetics_Eq & vbTab
                ' Columns 42 to 46 skip the locals and go through CDbl directly. Column 42, which
                ' the two Get methods read as the net water flag, becomes -1 or 0 when it holds a
                ' Boolean.
                A = A & CDbl(DGR.Item(42, I).Value) & vbTab & CDbl(DGR.Item(43, I).Value) & vbTab & CDbl(DGR.Item(44, I).Value) & vbTab & CDbl(DGR.Item(45, I).Value) & vbTab & CDbl(DGR.Item(46, I).Value) & vbNewLine

            Next

            ' OpenMode.Output creates the file or truncates an existing one. This is why the call
            ' waits until the whole text has been built without error.
            FileOpen(6, FileLocation1, OpenMode.Output)
            Try
                ' PrintLine adds its own line end, and A already ends with vbNewLine, so the file
                ' ends with one empty line.
                PrintLine(6, A)
            Finally
                ' The Finally frees file number 6 even when writing fails, and the error still
                ' reaches the outer Catch.
                FileClose(6)
            End Try

        Catch ex As Exception
            ' The error is only displayed, so the caller gets no signal of whether the save
            ' happened.
            MsgBox(ex.Message)

        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds SL from the grid, then writes each code row's selection into every stage of every
    ''' section, and into the right-wall stages when a section has one. Any exception stops the work
    ''' and is shown, leaving SL and DS partly updated.
    ''' </summary>
    Private Sub GetUserMultipleCodes(ByRef DS() As MOD_DesignSectionClass.DesignSection, ByRef SL() As General_SoilCode)
        Dim Area As Integer
        ' NumRows is the last row index, not the count. With 3 rows it is 2 and SL gets 3 entries.
        ' An empty grid gives -1, which makes SL and every Mult_Codes array below empty.
        Dim NumRows As Integer = DGR.Rows.Count - 1
        Try
            ' ReDim without Preserve drops every entry SL held before, so SL ends up with exactly
            ' one entry per grid row.
            ReDim SL(NumRows)

            For Area = 0 To NumRows
                ' Each code gets exactly one sub-entry, S(0), and every factor from the row is
                ' stored there.
                ReDim Preserve SL(Area).S(0)
                SL(Area).Name = DGR.Item(0, Area).Value
                SL(Area).S(0).Name = DGR.Item(1, Area).Value

                ' CBool counts any nonzero number, the text "1" or "True" as ticked. A Nothing
                ' cell counts as unticked.
                If CBool(DGR.Item(2, Area).Value) Then
                    SL(Area).S(0).IsService = True
                Else
                    SL(Area).S(0).IsService = False
                End If

                SL(Area).S(0).F_Fr = DGR.Item(3, Area).Value
                SL(Area).S(0).F_C = DGR.Item(4, Area).Value
                SL(Area).S(0).F_Su = DGR.Item(5, Area).Value
                SL(Area).S(0).F_Wall = DGR.Item(6, Area).Value
                SL(Area).S(0).F_LV = DGR.Item(7, Area).Value
                SL(Area).S(0).F_LP = DGR.Item(8, Area).Value
                SL(Area).S(0).F_ANCH_T = DGR.Item(9, Area).Value
                SL(Area).S(0).F_ANCH_P = DGR.Item(10, Area).Value
                SL(Area).S(0).F_EQ = DGR.Item(11, Area).Value
                SL(Area).S(0).F_gDSTAB = DGR.Item(12, Area).Value
                SL(Area).S(0).F_gSTAB = DGR.Item(13, Area).Value
                SL(Area).S(0).F_RES = DGR.Item(14, Area).Value
                SL(Area).S(0).F_DriveEarth = DGR.Item(15, Area).Value
                SL(Area).S(0).F_WaterDR = DGR.Item(16, Area).Value
                SL(Area).S(0).F_WaterRES = DGR.Item(17, Area).Value
                SL(Area).S(0).F_HYDgSTAB = DGR.Item(18, Area).Value
                SL(Area).S(0).F_HYDgDST = DGR.Item(19, Area).Value

                ' Only the exact text "1" or "True" sets this flag; "-1", "0" or anything else
                ' gives False. A Nothing cell throws at ToString, which ends the whole method in
                ' the Catch.
                Select Case DGR.Item(20, Area).Value.ToString
                    Case "1", "True"
                        SL(Area).S(0).UseGlobalMultiplierInParatie = True
                    Case Else
                        SL(Area).S(0).UseGlobalMultiplierInParatie = False
                End Select

                Select Case DGR.Item(21, Area).Value.ToString 'use walls in stability
                    Case "1", "True"
                        SL(Area).S(0).UseWallFS = True
                    Case Else
                        SL(Area).S(0).UseWallFS = False
                End Select

                ' Inverted: an unticked column 22 means external user factors are allowed.
                If Not CBool(DGR.Item(22, Area).Value) Then 'allow external
                    SL(Area).S(0).AllowFSgeoUSER = True
                Else
                    SL(Area).S(0).AllowFSgeoUSER = False
                End If

                SL(Area).S(0).F_Qskin = DGR.Item(23, Area).Value
                SL(Area).S(0).F_QskinNails = DGR.Item(24, Area).Value
                SL(Area).S(0).F_PL = DGR.Item(25, Area).Value
                SL(Area).S(0).F_FrNailM = DGR.Item(26, Area).Value
                SL(Area).S(0).F_CnailM = DGR.Item(27, Area).Value
                SL(Area).S(0).F_SuNailM = DGR.Item(28, Area).Value
                SL(Area).S(0).UseFS_STR_Nails = DGR.Item(29, Area).Value
                SL(Area).S(0).FS_STR_NAILS = DGR.Item(30, Area).Value
                SL(Area).S(0).DivideRatEnd = DGR.Item(31, Area).Value
                SL(Area).S(0).UseFS_STR_SoinNailFacing = DGR.Item(32, Area).Value
                SL(Area).S(0).FS_STR_SoilNailFacing = DGR.Item(33, Area).Value
                SL(Area).S(0).FS_STR_SoilNailFacingPermanent = DGR.Item(34, Area).Value
                SL(Area).S(0).UseSoilReinf_FS = DGR.Item(35, Area).Value
                SL(Area).S(0).FS_SteelStrip_Static = DGR.Item(36, Area).Value
                SL(Area).S(0).FS_SteelStrip_Eq = DGR.Item(37, Area).Value
                SL(Area).S(0).FS_SteelGrid_Static = DGR.Item(38, Area).Value
                SL(Area).S(0).FS_SteelGrid_Eq = DGR.Item(39, Area).Value
                SL(Area).S(0).FS_Geosynthetics_Static = DGR.Item(40, Area).Value
                SL(Area).S(0).FS_Geosynthetics_Eq = DGR.Item(41, Area).Value

                ' Column 42 holds the opposite sense of DoNotUseNetWaterMethod: unticked leaves the
                ' net water method in use.
                If Not CBool(DGR.Item(42, Area).Value) Then
                    SL(Area).S(0).DoNotUseNetWaterMethod = False
                Else
                    SL(Area).S(0).DoNotUseNetWaterMethod = True
                End If
                SL(Area).S(0).F_Bearing = DGR.Item(43, Area).Value
                SL(Area).S(0).F_Sliding = DGR.Item(44, Area).Value
                SL(Area).S(0).F_LVfavor = DGR.Item(45, Area).Value
                SL(Area).S(0).F_LPfavor = DGR.Item(46, Area).Value

            Next
            Dim DSI As Integer
            Dim I As Integer
            ' Second pass: each design section gets one slot per code row in every stage. The slot
            ' uses the same index as the row in SL, so Mult_Codes(Area) lines up with SL(Area).
            For DSI = 0 To DS.GetUpperBound(0)
                ' Staging(0), and Staging(1) when there is a right wall, are resized without
                ' Preserve. Their code lists come back as fresh default arrays and are not filled
                ' here.
                ReDim DS(DSI).Staging(0).S(0).Mult_Codes(NumRows)
                ReDim DS(DSI).Staging(0).S(0).Mult_CodesIsIncluded(NumRows)
                If DS(DSI).UseRightWall = True Then
                    ReDim DS(DSI).Staging(1).S(0).Mult_Codes(NumRows)
                    ReDim DS(DSI).Staging(1).S(0).Mult_CodesIsIncluded(NumRows)
                End If
                ' The Area loop is outside the stage loop, so each stage is resized once per code.
                ' Preserve keeps the values already set for earlier codes; only the first resize
                ' changes the length.
                For Area = 0 To NumRows
                    ' The stage loop runs to GetNumberOfStages inclusive. Stages, and StagesR with
                    ' a right wall, must therefore have at least that many plus one elements.
                    For I = 0 To DS(DSI).GetNumberOfStages
                        ReDim Preserve DS(DSI).Stages(I).Mult_Codes(NumRows)
                        ReDim Preserve DS(DSI).Stages(I).Mult_CodesIsIncluded(NumRows)
                        ' DSuseMulti(DSI) and DSuserCodeUsage(DSI, Area) hold the per-section
                        ' choices. They must be sized for every section and code row; otherwise
                        ' indexing throws and DS is left half filled.
                        DS(DSI).Stages(I).UseMultipleCodes = DSuseMulti(DSI)

                        DS(DSI).Stages(I).Mult_Codes(Area) = DSuserCodeUsage(DSI, Area)

                        ' SoilCode_Use is switched off only when multiple codes are in use.
                        ' Otherwise it keeps whatever value it had.
                        If DSuseMulti(DSI) Then DS(DSI).Stages(I).SoilCode_Use = False

                        ' The inclusion flag starts as a copy of the usage choice for the same
                        ' code.
                        DS(DSI).Stages(I).Mult_CodesIsIncluded(Area) = DS(DSI).Stages(I).Mult_Codes(Area)

                        If DS(DSI).UseRightWall = True Then
                            ReDim Preserve DS(DSI).StagesR(I).Mult_Codes(NumRows)
                            ReDim Preserve DS(DSI).StagesR(I).Mult_CodesIsIncluded(NumRows)
                            DS(DSI).StagesR(I).UseMultipleCodes = DSuseMulti(DSI)
                            If DSuseMulti(DSI) Then DS(DSI).StagesR(I).SoilCode_Use = False
                            DS(DSI).StagesR(I).Mult_Codes(Area) = DS(DSI).Stages(I).Mult_Codes(Area)
                            DS(DSI).StagesR(I).Mult_CodesIsIncluded(Area) = DS(DSI).Stages(I).Mult_CodesIsIncluded(Area)
                        End If
                    Next
                Next
            Next
        Catch ex As Exception
            MsgBox(ex.Message)

        End Try
    End Sub

    ''' <summary>
    ''' Fills SL from the grid without touching any design section. It reads columns 0 to 46,
    ''' including F_LVfavor and F_LPfavor. A failure part way through leaves
    ''' later rows unfilled, and the error is shown.
    ''' </summary>
    Private Sub GetUserMultipleCodesOnly(ByRef SL() As General_SoilCode)
        Dim Area As Integer
        Dim NumRows As Integer = DGR.Rows.Count - 1
        Try
            ' SL is rebuilt from scratch here as well. With an empty grid it becomes an empty
            ' array, and the loop does not run.
            ReDim SL(NumRows)
            For Area = 0 To NumRows
                ReDim Preserve SL(Area).S(0)
                SL(Area).Name = DGR.Item(0, Area).Value
                SL(Area).S(0).Name = DGR.Item(1, Area).Value
                If CBool(DGR.Item(2, Area).Value) Then
                    SL(Area).S(0).IsService = True
                Else
                    SL(Area).S(0).IsService = False
                End If
                SL(Area).S(0).F_Fr = DGR.Item(3, Area).Value
                SL(Area).S(0).F_C = DGR.Item(4, Area).Value
                SL(Area).S(0).F_Su = DGR.Item(5, Area).Value
                SL(Area).S(0).F_Wall = DGR.Item(6, Area).Value
                SL(Area).S(0).F_LV = DGR.Item(7, Area).Value
                SL(Area).S(0).F_LP = DGR.Item(8, Area).Value
                SL(Area).S(0).F_ANCH_T = DGR.Item(9, Area).Value
                SL(Area).S(0).F_ANCH_P = DGR.Item(10, Area).Value
                SL(Area).S(0).F_EQ = DGR.Item(11, Area).Value
                SL(Area).S(0).F_gDSTAB = DGR.Item(12, Area).Value
                SL(Area).S(0).F_gSTAB = DGR.Item(13, Area).Value
                SL(Area).S(0).F_RES = DGR.Item(14, Area).Value
                SL(Area).S(0).F_DriveEarth = DGR.Item(15, Area).Value
                SL(Area).S(0).F_WaterDR = DGR.Item(16, Area).Value
                SL(Area).S(0).F_WaterRES = DGR.Item(17, Area).Value
                SL(Area).S(0).F_HYDgSTAB = DGR.Item(18, Area).Value
                SL(Area).S(0).F_HYDgDST = DGR.Item(19, Area).Value
                ' Columns 20 and 21 go through CBool here, so "1", "-1", "True" or any nonzero
                ' number counts as ticked and a Nothing cell as unticked. GetUserMultipleCodes
                ' instead accepts only the text "1" or "True".
                If CBool(DGR.Item(20, Area).Value) Then  'use it in Paratie
                    SL(Area).S(0).UseGlobalMultiplierInParatie = True
                Else
                    SL(Area).S(0).UseGlobalMultiplierInParatie = False
                End If

                If CBool(DGR.Item(21, Area).Value) Then  'use walls in Stability
                    SL(Area).S(0).UseWallFS = True
                Else
                    SL(Area).S(0).UseWallFS = False
                End If

                ' Inverted as in GetUserMultipleCodes: unticked allows external user factors.
                If Not CBool(DGR.Item(22, Area).Value) Then  'allow external
                    SL(Area).S(0).AllowFSgeoUSER = True
                Else
                    SL(Area).S(0).AllowFSgeoUSER = False
                End If
                SL(Area).S(0).F_Qskin = DGR.Item(23, Area).Value
                SL(Area).S(0).F_QskinNails = DGR.Item(24, Area).Value
                SL(Area).S(0).F_PL = DGR.Item(25, Area).Value
                SL(Area).S(0).F_FrNailM = DGR.Item(26, Area).Value
                SL(Area).S(0).F_CnailM = DGR.Item(27, Area).Value
                SL(Area).S(0).F_SuNailM = DGR.Item(28, Area).Value
                SL(Area).S(0).UseFS_STR_Nails = DGR.Item(29, Area).Value
                SL(Area).S(0).FS_STR_NAILS = DGR.Item(30, Area).Value
                SL(Area).S(0).DivideRatEnd = DGR.Item(31, Area).Value
                SL(Area).S(0).UseFS_STR_SoinNailFacing = DGR.Item(32, Area).Value
                SL(Area).S(0).FS_STR_SoilNailFacing = DGR.Item(33, Area).Value
                SL(Area).S(0).FS_STR_SoilNailFacingPermanent = DGR.Item(34, Area).Value
                SL(Area).S(0).UseSoilReinf_FS = DGR.Item(35, Area).Value
                SL(Area).S(0).FS_SteelStrip_Static = DGR.Item(36, Area).Value
                SL(Area).S(0).FS_SteelStrip_Eq = DGR.Item(37, Area).Value
                SL(Area).S(0).FS_SteelGrid_Static = DGR.Item(38, Area).Value
                SL(Area).S(0).FS_SteelGrid_Eq = DGR.Item(39, Area).Value
                SL(Area).S(0).FS_Geosynthetics_Static = DGR.Item(40, Area).Value
                SL(Area).S(0).FS_Geosynthetics_Eq = DGR.Item(41, Area).Value
                ' Same sense as in GetUserMultipleCodes: a ticked column 42 turns the net water
                ' method off.
                If Not CBool(DGR.Item(42, Area).Value) Then
                    SL(Area).S(0).DoNotUseNetWaterMethod = False
                Else
                    SL(Area).S(0).DoNotUseNetWaterMethod = True
                End If
                ' Columns 43 to 46 are copied directly to the four factors. SaveExternalUserCodes
                ' writes these columns, with column 42, as the last five fields of each line.
                SL(Area).S(0).F_Bearing = DGR.Item(43, Area).Value
                SL(Area).S(0).F_Sliding = DGR.Item(44, Area).Value
                SL(Area).S(0).F_LVfavor = DGR.Item(45, Area).Value
                SL(Area).S(0).F_LPfavor = DGR.Item(46, Area).Value
            Next


        Catch ex As Exception
            ' Rows before the failing one stay filled. SL already has its full length, so the
            ' later entries keep default values.
            MsgBox(ex.Message)

        End Try
    End Sub
End Class
