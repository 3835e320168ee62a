' Builds, resets and exports the soil design-code data: a General_SoilCode holds a name, an array
' S of SoilCodeCase factor sets and a PileR array. The two Reset_SoilCode overloads bring either a
' whole code list or one code back to a single neutral case whose factors are 1. Set_SoilCodeCase
' fills one case the same way but puts a caller's FS on the load, water-drive and earth-drive
' factors. Draw_UserDesignCodesG turns the first case of each code selected in the stage into a
' table drawn on a Graphics surface. SoilCodesToString writes every code and case as delimited
' text whose field set grows with the version number passed in.
Imports System.Windows.Forms
Imports System.Math
Imports TOPO_MAPS
Imports UNSAFE_GEO

Partial Module MOD_SoilCodes

    ''' <summary>
    ''' Replaces the whole list with a single code, so indices above 0 into the old list no longer
    ''' exist afterwards; fields of the case not assigned below keep whatever value the new element
    ''' starts with.
    ''' </summary>
    Public Sub Reset_SoilCode(ByRef S1() As General_SoilCode)
        ReDim S1(0)
        ' S ends up with exactly one case, at index 0, which every assignment below fills.
        ReDim Preserve S1(0).S(0)

        S1(0).Name = "Default"
        S1(0).S(0).Name = "Service Factors"
        ' Every factor below is set to 1 and every Use/Has/Is flag is cleared, except
        ' AllowFSgeoUSER, which is left on.
        S1(0).S(0).F_C = 1.0#
        S1(0).S(0).F_Fr = 1.0#
        S1(0).S(0).F_Su = 1.0#
        S1(0).S(0).F_EQ = 1.0#
        S1(0).S(0).F_LP = 1.0#
        S1(0).S(0).F_LV = 1.0#
        S1(0).S(0).F_ANCH_P = 1.0#
        S1(0).S(0).F_ANCH_T = 1.0#
        S1(0).S(0).F_gDSTAB = 1.0#
        S1(0).S(0).F_gSTAB = 1.0#
        S1(0).S(0).F_RES = 1.0#
        S1(0).S(0).F_WaterDR = 1.0#
        S1(0).S(0).F_WaterRES = 1.0#
        S1(0).S(0).F_HYDgDST = 1.0#
        S1(0).S(0).F_HYDgSTAB = 1.0#
        S1(0).S(0).F_DriveEarth = 1.0#
        S1(0).S(0).UseGlobalMultiplierInParatie = False
        S1(0).S(0).F_LPfavor = 1.0#
        S1(0).S(0).F_LVfavor = 1.0#
        S1(0).S(0).F_Wall = 1.0#
        S1(0).S(0).UseWallFS = False
        S1(0).S(0).AllowFSgeoUSER = True
        S1(0).S(0).IsService = False
        S1(0).S(0).F_Qskin = 1.0#
        S1(0).S(0).F_QskinNails = 1.0#
        S1(0).S(0).F_Slope = 1.0#
        S1(0).S(0).F_Bearing = 1.0#
        S1(0).S(0).F_Sliding = 1.0#
        S1(0).S(0).F_CnailM = 1.0#
        S1(0).S(0).F_FrNailM = 1.0#
        S1(0).S(0).F_SuNailM = 1.0#
        S1(0).S(0).F_PL = 1.0#
        S1(0).S(0).F_EksB = 1.0#
        S1(0).S(0).F_QskinNailsTests = 1.0#
        S1(0).S(0).UseFS_STR_Nails = False
        S1(0).S(0).FS_STR_NAILS = 1.0#
        S1(0).S(0).UseCustomFS_DriveActive = False
        S1(0).S(0).FS_DriveActive = 1.0#
        S1(0).S(0).UseCustomFS_DriveAtRest = False
        S1(0).S(0).FS_DriveAtRest = 1.0#
        S1(0).S(0).HasFSslopeRequirements = False
        S1(0).S(0).UseSoilReinf_FS = False
        S1(0).S(0).FS_SteelStrip_Static = 1.0#
        S1(0).S(0).FS_SteelStrip_Eq = 1.0#
        S1(0).S(0).FS_SteelGrid_Static = 1.0#
        S1(0).S(0).FS_SteelGrid_Eq = 1.0#
        S1(0).S(0).FS_Geosynthetics_Static = 1.0#
        S1(0).S(0).FS_Geosynthetics_Eq = 1.0#

        ' PileR is rebuilt with three entries (indices 0 to 2), each a new PileResistanceFactors
        ' built with the argument 3, so any earlier pile factors are dropped.
        ReDim S1(0).PileR(2)
        Dim A As Integer
        For A = 0 To 2
            S1(0).PileR(A) = New PileResistanceFactors(3)
        Next A
        S1(0).S(0).DivideRatEnd = False
        S1(0).S(0).FS_STR_SoilNailFacing = 1.0#
        S1(0).S(0).FS_STR_SoilNailFacingPermanent = 1.0#
        S1(0).S(0).UseFS_STR_SoinNailFacing = False
        S1(0).S(0).UseCustomGravityWallFactors = False
        S1(0).S(0).F_gWall_Bearing = 1.0#
        S1(0).S(0).F_gWall_Sliding = 1.0#
        S1(0).S(0).F_gBackFill_Bearing = 1.0#
        S1(0).S(0).F_gBackFill_Sliding = 1.0#
    End Sub

    ''' <summary>
    ''' Resets a single code in place. ReDim Preserve trims S to its first case and keeps that
    ''' case's existing values, so fields not assigned below (such as DoNotUseNetWaterMethod)
    ''' keep their old values.
    ''' </summary>
    Public Sub Reset_SoilCode(ByRef S1 As General_SoilCode)
        ReDim Preserve S1.S(0)

        S1.Name = "Default"
        S1.S(0).Name = "Service Factors"
        S1.S(0).F_C = 1.0#
        S1.S(0).F_Fr = 1.0#
        S1.S(0).F_Su = 1.0#
        S1.S(0).F_EQ = 1.0#
        S1.S(0).F_LP = 1.0#
        S1.S(0).F_LV = 1.0#
        S1.S(0).F_ANCH_P = 1.0#
        S1.S(0).F_ANCH_T = 1.0#
        S1.S(0).F_gDSTAB = 1.0#
        S1.S(0).F_gSTAB = 1.0#
        S1.S(0).F_RES = 1.0#
        S1.S(0).F_WaterDR = 1.0#
        S1.S(0).F_WaterRES = 1.0#
        S1.S(0).F_HYDgDST = 1.0#
        S1.S(0).F_HYDgSTAB = 1.0#
        S1.S(0).F_DriveEarth = 1.0#
        S1.S(0).UseGlobalMultiplierInParatie = False
        S1.S(0).F_LPfavor = 1.0#
        S1.S(0).F_LVfavor = 1.0#
        S1.S(0).F_Wall = 1.0#
        S1.S(0).UseWallFS = False
        S1.S(0).AllowFSgeoUSER = True
        S1.S(0).IsService = False
        S1.S(0).F_CnailM = 1.0#
        S1.S(0).F_FrNailM = 1.0#
        S1.S(0).F_SuNailM = 1.0#
        S1.S(0).F_PL = 1.0#
        S1.S(0).F_EksB = 1.0#
        S1.S(0).F_Qskin = 1.0#
        S1.S(0).F_QskinNails = 1.0#
        S1.S(0).F_Slope = 1.0#
        S1.S(0).F_Bearing = 1.0#
        S1.S(0).F_Sliding = 1.0#
        S1.S(0).F_QskinNailsTests = 1.0#
        S1.S(0).UseFS_STR_Nails = False
        S1.S(0).FS_STR_NAILS = 1.0#
        S1.S(0).UseOnlyInSlope = False
        S1.S(0).UseCustomFS_DriveActive = False
        S1.S(0).FS_DriveActive = 1.0#
        S1.S(0).UseCustomFS_DriveAtRest = False
        S1.S(0).FS_DriveAtRest = 1.0#
        S1.S(0).HasFSslopeRequirements = False
        S1.S(0).DivideRatEnd = False
        S1.S(0).FS_STR_SoilNailFacing = 1.0#
        S1.S(0).FS_STR_SoilNailFacingPermanent = 1.0#
        S1.S(0).UseFS_STR_SoinNailFacing = False
        S1.S(0).UseSoilReinf_FS = False
        S1.S(0).FS_SteelStrip_Static = 1.0#
        S1.S(0).FS_SteelStrip_Eq = 1.0#
        S1.S(0).FS_SteelGrid_Static = 1.0#
        S1.S(0).FS_SteelGrid_Eq = 1.0#
        S1.S(0).FS_Geosynthetics_Static = 1.0#
        S1.S(0).FS_Geosynthetics_Eq = 1.0#

        ' As in the list overload, the pile factors are replaced by three new entries, while the
        ' cases are only trimmed with Preserve.
        ReDim S1.PileR(2)
        Dim A As Integer
        For A = 0 To 2
            S1.PileR(A) = New PileResistanceFactors(3)
        Next A
        S1.S(0).UseCustomGravityWallFactors = False
        S1.S(0).F_gWall_Bearing = 1.0#
        S1.S(0).F_gWall_Sliding = 1.0#
        S1.S(0).F_gBackFill_Bearing = 1.0#
        S1.S(0).F_gBackFill_Sliding = 1.0#
        S1.S(0).UseSlopeFactorForTiebackShear = False
        S1.S(0).SlopeFactorForTiebackShear = 1.0#

    End Sub

    ''' <summary>
    ''' Fills one case in place; PileR and the other cases of the owning code are untouched. FS goes
    ''' to the permanent and temporary load factors, their favorable counterparts, the water-drive
    ''' factor and the earth-drive factor, so FS = 1.35 sets those six to 1.35 while every other
    ''' factor stays 1. FS is only read, even though it is passed by reference.
    ''' </summary>
    Public Sub Set_SoilCodeCase(ByRef S As SoilCodeCase,
                                   ByRef FS As Double,
                                   ByRef StandardizeParatieB As Boolean)


        S.Name = "Service Factors"
        S.F_C = 1.0#
        S.F_Fr = 1.0#
        S.F_Su = 1.0#
        S.F_EQ = 1.0#
        S.F_LP = FS
        S.F_LV = FS
        S.F_ANCH_P = 1.0#
        S.F_ANCH_T = 1.0#
        S.F_gDSTAB = 1.0#
        S.F_gSTAB = 1.0#
        S.F_RES = 1.0#
        S.F_WaterDR = FS
        S.F_WaterRES = 1.0#
        S.F_HYDgDST = 1.0#
        S.F_HYDgSTAB = 1.0#
        S.F_DriveEarth = FS
        ' StandardizeParatieB is copied straight into UseGlobalMultiplierInParatie; no other field
        ' depends on it.
        S.UseGlobalMultiplierInParatie = StandardizeParatieB
        S.F_LPfavor = FS
        S.F_LVfavor = FS
        S.F_Wall = 1.0#
        S.UseWallFS = False
        S.AllowFSgeoUSER = True
        S.IsService = False
        S.F_Qskin = 1.0#
        S.F_QskinNails = 1.0#
        S.F_Slope = 1.0#
        S.F_Bearing = 1.0#
        S.F_Sliding = 1.0#
        S.F_QskinNailsTests = 1.0#
        S.F_CnailM = 1.0#
        S.F_FrNailM = 1.0#
        S.F_SuNailM = 1.0#
        S.F_PL = 1.0#
        S.F_EksB = 1.0#
        S.UseFS_STR_Nails = False
        S.FS_STR_NAILS = 1.0#
        S.UseOnlyInSlope = False
        S.UseCustomFS_DriveActive = False
        S.FS_DriveActive = 1.0#
        S.UseCustomFS_DriveAtRest = False
        S.FS_DriveAtRest = 1.0#
        S.HasFSslopeRequirements = False
        S.DivideRatEnd = False
        S.FS_STR_SoilNailFacing = 1.0#
        S.FS_STR_SoilNailFacingPermanent = 1.0#
        S.UseFS_STR_SoinNailFacing = False
        S.UseSoilReinf_FS = False
        S.FS_SteelStrip_Static = 1.0#
        S.FS_SteelStrip_Eq = 1.0#
        S.FS_SteelGrid_Static = 1.0#
        S.FS_SteelGrid_Eq = 1.0#
        S.FS_Geosynthetics_Static = 1.0#
        S.FS_Geosynthetics_Eq = 1.0#
        S.UseCustomGravityWallFactors = False
        S.F_gWall_Bearing = 1.0#
        S.F_gWall_Sliding = 1.0#
        S.F_gBackFill_Bearing = 1.0#
        S.F_gBackFill_Sliding = 1.0#
        S.UseSlopeFactorForTiebackShear = False
        S.SlopeFactorForTiebackShear = 1.0#
    End Sub
    Public Sub Draw_UserDesignCodesG(ByRef g As Drawing.Graphics, ByRef ST As Stage, ByRef U() As General_SoilCode, ByVal MyFsize As Integer, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyPGwidth As Integer, ByVal MyFontTitle As Font, MyFontCells As Font)
        ' Draws nothing unless the stage uses multiple codes; ST.Mult_Codes is then read with the
        ' same index as U, so it needs at least as many entries as U.
        If Not ST.UseMultipleCodes Then Exit Sub
        Dim I, Y As Integer
        Dim X1 As Integer = U.GetUpperBound(0)
        ' TXT is laid out as TXT(column, row): twelve columns, rows 0 and 1 are the two header
        ' lines, and each selected code adds a row from 2 on. AASHTO_2010_ServiceIII and
        ' AASHTO_2010_ServiceIV serve as the column indices of the two anchor columns, so they
        ' must fall within 0 to 11.
        Dim TXT(11, 1) As String
        TXT(0, 0) = "Comb."
        TXT(1, 0) = "  Design Code  "
        TXT(2, 0) = "  Design Case  "
        TXT(3, 0) = "FS"
        TXT(4, 0) = "FS"
        TXT(5, 0) = "FS"
        TXT(6, 0) = "FS EQ"
        TXT(7, 0) = "x Loads"
        TXT(8, 0) = "x Loads"
        TXT(9, 0) = "FS"
        TXT(AASHTO_2010_ServiceIII, 0) = "FS Anch"
        TXT(AASHTO_2010_ServiceIV, 0) = "FS Anch"

        TXT(0, 1) = "Number"
        TXT(1, 1) = " - "
        TXT(2, 1) = " - "
        TXT(3, 1) = "tanFR"
        TXT(4, 1) = "c'"
        TXT(5, 1) = "Su"
        TXT(6, 1) = " - "
        TXT(7, 1) = "Perm."
        TXT(8, 1) = "Temp."
        TXT(9, 1) = "Wall"
        TXT(AASHTO_2010_ServiceIII, 1) = "Perm."
        TXT(AASHTO_2010_ServiceIV, 1) = "Temp."
        ' Y counts selected codes from -1, so after the loop it is the selected count minus 1 and
        ' the last data row is Y + 2; with none selected Y stays -1 and only the headers remain.
        Y = -1
        For I = 0 To X1
            If ST.Mult_Codes(I) Then
                Y += 1
                ' ReDim Preserve may only change the last dimension, which is why rows are the
                ' second index. Example: with codes 0 and 3 selected they fill rows 2 and 3, and
                ' the first column shows 0 and 3, the code numbers rather than row positions.
                ReDim Preserve TXT(11, Y + 2)
                TXT(0, Y + 2) = I
                TXT(1, Y + 2) = U(I).Name
                TXT(2, Y + 2) = U(I).S(0).Name
                ' Only the first case S(0) of each code is shown; numbers become text through
                ' implicit conversion with default formatting.
                TXT(3, Y + 2) = U(I).S(0).F_Fr
                TXT(4, Y + 2) = U(I).S(0).F_C
                TXT(5, Y + 2) = U(I).S(0).F_Su
                TXT(6, Y + 2) = U(I).S(0).F_EQ
                TXT(7, Y + 2) = U(I).S(0).F_LP
                TXT(8, Y + 2) = U(I).S(0).F_LV
                TXT(9, Y + 2) = U(I).S(0).F_Wall
                TXT(AASHTO_2010_ServiceIII, Y + 2) = U(I).S(0).F_ANCH_P
                TXT(AASHTO_2010_ServiceIV, Y + 2) = U(I).S(0).F_ANCH_T
            End If
        Next


        ' Any exception from the table routine is swallowed, so a failed draw leaves the page
        ' without this table and the caller is not told.
        Try
            DrawTableGR(g, True, 0, Y, 1, Xo, Yo, TXT, True,
                        "Multiple/Strength Design Codes",
                        MyFsize, MyPGwidth, MyFontTitle, MyFontCells, False)
        Catch
        End Try
    End Sub
    ''' <summary>
    ''' The text starts with the upper bound of U rather than its count, and each code line ends
    ''' with the upper bound of its S array; one code with one case therefore writes 0, then Name,
    ''' DIVS, 0. Any reader of this text has to follow the same field order and version thresholds.
    ''' </summary>
    Public Function SoilCodesToString(ByRef U() As General_SoilCode, ByVal DIVS As String, ByRef MyVER As Double) As String
        Dim A2 As Integer
        Dim I As Integer
        Dim X As Integer = U.GetUpperBound(0)
        ' The function's return variable starts as Nothing, which & treats as an empty string.
        SoilCodesToString = SoilCodesToString & X & vbCrLf

        For A2 = 0 To X
            I = U(A2).S.GetUpperBound(0)
            SoilCodesToString = SoilCodesToString & U(A2).Name & DIVS & I & vbCrLf

            For I = 0 To U(A2).S.GetUpperBound(0)
                SoilCodesToString = SoilCodesToString & U(A2).S(I).Name & DIVS & U(A2).S(I).F_ANCH_P & DIVS & U(A2).S(I).F_ANCH_T & DIVS & U(A2).S(I).F_C & DIVS
                SoilCodesToString = SoilCodesToString & U(A2).S(I).F_EQ & DIVS & U(A2).S(I).F_Fr & DIVS & U(A2).S(I).F_LP & DIVS & U(A2).S(I).F_LV & DIVS
                ' Before 8.0785 the first case line ends with F_Su then F_Wall; from that version
                ' F_gDSTAB, F_gSTAB and F_RES sit between them, so MyVER shifts where F_Wall falls
                ' on the line.
                If MyVER < 8.0785 Then
                    SoilCodesToString = SoilCodesToString & U(A2).S(I).F_Su & DIVS & U(A2).S(I).F_Wall & vbCrLf
                Else
                    SoilCodesToString = SoilCodesToString & U(A2).S(I).F_Su & DIVS & U(A2).S(I).F_gDSTAB & DIVS & U(A2).S(I).F_gSTAB & DIVS & U(A2).S(I).F_RES & DIVS & U(A2).S(I).F_Wall & vbCrLf
                End If
                ' Each further block is appended only once MyVER reaches its threshold, and the
                ' blocks add up: MyVER 8.12 adds the drive/hydraulic line, the favorable-load
                ' line, UseWallFS and AllowFSgeoUSER, but not IsService or anything later.
                If MyVER >= 8.103 Then SoilCodesToString = SoilCodesToString & U(A2).S(I).F_DriveEarth & DIVS & U(A2).S(I).F_HYDgDST & DIVS & U(A2).S(I).F_HYDgSTAB & DIVS & U(A2).S(I).F_WaterDR & DIVS & U(A2).S(I).F_WaterRES & vbCrLf
                If MyVER >= 8.108 Then SoilCodesToString = SoilCodesToString & U(A2).S(I).F_LPfavor & DIVS & U(A2).S(I).F_LVfavor & vbCrLf
                ' Booleans are written in their text form, True or False, each on its own line
                ' here.
                If MyVER >= 8.116 Then SoilCodesToString = SoilCodesToString & U(A2).S(I).UseWallFS & vbCrLf
                If MyVER >= 8.12 Then SoilCodesToString = SoilCodesToString & U(A2).S(I).AllowFSgeoUSER & vbCrLf
                If MyVER >= 8.125 Then SoilCodesToString = SoilCodesToString & U(A2).S(I).IsService & vbCrLf
                If MyVER >= 8.134 Then SoilCodesToString = SoilCodesToString & U(A2).S(I).F_Qskin & vbCrLf
                If MyVER >= 8.15 Then
                    SoilCodesToString = SoilCodesToString & U(A2).S(I).F_Bearing & DIVS & U(A2).S(I).F_Sliding & DIVS & U(A2).S(I).F_Slope & vbCrLf
                End If

                If MyVER >= 8.18 Then 'Qskin Nails
                    SoilCodesToString = SoilCodesToString & U(A2).S(I).F_QskinNails & vbCrLf
                End If
                If MyVER >= 8.182 Then
                    ' From 8.182 the nail-related factors share one line, split across two
                    ' statements but ended by a single line break.
                    SoilCodesToString = SoilCodesToString & U(A2).S(I).F_PL & DIVS & U(A2).S(I).F_EksB & DIVS & U(A2).S(I).F_FrNailM & DIVS
                    SoilCodesToString = SoilCodesToString & U(A2).S(I).F_CnailM & DIVS & U(A2).S(I).F_SuNailM & vbCrLf
                End If
                If MyVER >= 8.189 Then
                    SoilCodesToString = SoilCodesToString & U(A2).S(I).UseFS_STR_Nails & DIVS & U(A2).S(I).FS_STR_NAILS & vbCrLf
                End If

                If MyVER >= 8.19 Then
                    SoilCodesToString = SoilCodesToString & U(A2).S(I).UseCustomFS_DriveActive & DIVS & U(A2).S(I).UseCustomFS_DriveAtRest & DIVS & U(A2).S(I).FS_DriveActive & DIVS & U(A2).S(I).FS_DriveAtRest & vbCrLf
                End If
                If MyVER >= 9.042 Then
                    ' From 9.042 this block is one line holding three flags and eight factor
                    ' values, again split over two statements.
                    SoilCodesToString = SoilCodesToString & U(A2).S(I).DivideRatEnd & DIVS & U(A2).S(I).UseFS_STR_SoinNailFacing & DIVS & U(A2).S(I).FS_STR_SoilNailFacing & DIVS & U(A2).S(I).FS_STR_SoilNailFacingPermanent & DIVS & U(A2).S(I).UseSoilReinf_FS & DIVS
                    SoilCodesToString = SoilCodesToString & U(A2).S(I).FS_SteelStrip_Static & DIVS & U(A2).S(I).FS_SteelStrip_Eq & DIVS & U(A2).S(I).FS_SteelGrid_Static & DIVS & U(A2).S(I).FS_SteelGrid_Eq & DIVS & U(A2).S(I).FS_Geosynthetics_Static & DIVS & U(A2).S(I).FS_Geosynthetics_Eq & vbCrLf

                End If

                ' This value ends with DIVS and no line break, so from 12.6 it shares a line with
                ' the Paratie flag written next; because this check runs before the 9.044 one, the
                ' newer field comes first on that line.
                If MyVER >= 12.6 Then SoilCodesToString = SoilCodesToString & U(A2).S(I).DoNotUseNetWaterMethod & DIVS

                ' From 9.044 up to below 12.6 this flag stands alone on its line.
                If MyVER >= 9.044 Then 'Multiplier in Paratie
                    SoilCodesToString = SoilCodesToString & U(A2).S(I).UseGlobalMultiplierInParatie & vbCrLf

                End If
            Next I
        Next A2
    End Function


End Module
