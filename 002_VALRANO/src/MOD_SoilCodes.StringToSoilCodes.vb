' Rebuilds an array of soil codes from a delimited text block, reading forward from a position
' held by the caller. Each code holds a list of entries with partial factors and flags. Every
' field ends at either the divider string or a CRLF, and the position is moved past the value and
' its terminator before the next read. The file format version decides which fields are present,
' so reads must follow exactly the order and gates in which the fields were written. Fields
' missing from older versions get fixed defaults or copies of earlier fields.
Imports VALRANO.clsMain
Imports VALRANO.MOD_General

Partial Module MOD_SoilCodes


    ''' <summary>
    ''' n is the start index into e on entry. Because it is ByRef, it is left just past the last
    ''' terminator consumed, so the caller can go on reading whatever follows. A missing terminator
    ''' makes IndexOf return -1 and Substring throw. A non-numeric token makes CInt or CDbl throw.
    ''' </summary>
    Public Sub StringToSoilCodes(ByRef e As String, ByRef n As Integer, ByRef U() As General_SoilCode, ByRef DIVS As String, ByRef MyVer As Double)
        Dim nn As Integer, id As Integer, ii As Integer, NOOFKOD As Integer, l As String, ll As Integer

        ' The first line holds the upper bound of the code array, not the count: a value of 2
        ' gives three codes, indices 0 to 2.
        ll = e.IndexOf(vbCrLf, n)
        l = e.Substring(n, ll - n)
        NOOFKOD = CInt(l)
        ' Adds 2 to skip the CRLF pair; divider skips below add 1, which assumes DIVS is a single
        ' character.
        n = n + l.Length + 2
        ' Discards any codes U held before, so U ends up holding only what this text describes.
        ReDim U(NOOFKOD)
        For id = 0 To NOOFKOD
            ' Each code starts with its name ended by the divider, then its entry upper bound
            ' ended by CRLF.
            ll = e.IndexOf(DIVS, n)
            l = e.Substring(n, ll - n)
            U(id).Name = l
            n = n + l.Length + 1
            ll = e.IndexOf(vbCrLf, n)
            l = e.Substring(n, ll - n)
            nn = CInt(l)
            n = n + l.Length + 2
            With U(id)
                ' Like the code count, nn is an upper bound, so nn = 0 still yields one entry.
                ReDim Preserve .S(nn)
            End With
            ' The nine values up to F_Su are present in every version and are read in this fixed
            ' order.
            For ii = 0 To nn
                ll = e.IndexOf(DIVS, n)
                l = e.Substring(n, ll - n)
                U(id).S(ii).Name = l
                n = n + l.Length + 1
                ll = e.IndexOf(DIVS, n)
                l = e.Substring(n, ll - n)
                U(id).S(ii).F_ANCH_P = CDbl(l)
                n = n + l.Length + 1
                ll = e.IndexOf(DIVS, n)
                l = e.Substring(n, ll - n)
                U(id).S(ii).F_ANCH_T = CDbl(l)
                n = n + l.Length + 1
                ll = e.IndexOf(DIVS, n)
                l = e.Substring(n, ll - n)
                U(id).S(ii).F_C = CDbl(l)
                n = n + l.Length + 1
                ll = e.IndexOf(DIVS, n)
                l = e.Substring(n, ll - n)
                U(id).S(ii).F_EQ = CDbl(l)
                n = n + l.Length + 1
                ll = e.IndexOf(DIVS, n)
                l = e.Substring(n, ll - n)
                U(id).S(ii).F_Fr = CDbl(l)
                n = n + l.Length + 1
                ll = e.IndexOf(DIVS, n)
                l = e.Substring(n, ll - n)
                U(id).S(ii).F_LP = CDbl(l)
                n = n + l.Length + 1
                ll = e.IndexOf(DIVS, n)
                l = e.Substring(n, ll - n)
                U(id).S(ii).F_LV = CDbl(l)
                n = n + l.Length + 1
                ll = e.IndexOf(DIVS, n)
                l = e.Substring(n, ll - n)
                U(id).S(ii).F_Su = CDbl(l)
                n = n + l.Length + 1

                ' Two version ranges carry these two factors: 8.0785 up to but not including 8.08,
                ' and 8.085 onward. A file at 8.082 falls to the Else and gets 1 for both.
                If MyVer >= 8.0785 And MyVer < 8.08 Then
                    ll = e.IndexOf(DIVS, n)
                    l = e.Substring(n, ll - n)
                    U(id).S(ii).F_gDSTAB = CDbl(l)
                    n = n + l.Length + 1
                    ll = e.IndexOf(DIVS, n)
                    l = e.Substring(n, ll - n)
                    U(id).S(ii).F_gSTAB = CDbl(l)
                    n = n + l.Length + 1
                ElseIf MyVer >= 8.085 Then
                    ll = e.IndexOf(DIVS, n)
                    l = e.Substring(n, ll - n)
                    U(id).S(ii).F_gDSTAB = CDbl(l)
                    n = n + l.Length + 1
                    ll = e.IndexOf(DIVS, n)
                    l = e.Substring(n, ll - n)
                    U(id).S(ii).F_gSTAB = CDbl(l)
                    n = n + l.Length + 1
                Else
                    U(id).S(ii).F_gDSTAB = 1
                    U(id).S(ii).F_gSTAB = 1
                End If

                ' F_RES uses its own ranges: 8.0785 to below 8.08, then 8.095 onward. A file at
                ' 8.09 therefore has the gSTAB pair but no F_RES.
                If MyVer >= 8.0785 And MyVer < 8.08 Then
                    ll = e.IndexOf(DIVS, n)
                    l = e.Substring(n, ll - n)
                    U(id).S(ii).F_RES = CDbl(l)
                    n = n + l.Length + 1
                ElseIf MyVer >= 8.095 Then
                    ll = e.IndexOf(DIVS, n)
                    l = e.Substring(n, ll - n)
                    U(id).S(ii).F_RES = CDbl(l)
                    n = n + l.Length + 1
                Else
                    U(id).S(ii).F_RES = 1
                End If
                ' F_Wall always closes the first line of each entry, whichever optional fields
                ' came before it.
                ll = e.IndexOf(vbCrLf, n)
                l = e.Substring(n, ll - n)
                U(id).S(ii).F_Wall = CDbl(l)
                n = n + l.Length + 2

                ' From 8.103 a second line with five factors follows; older files get 1 for all
                ' five.
                If MyVer >= 8.103 Then
                    ll = e.IndexOf(DIVS, n)
                    l = e.Substring(n, ll - n)
                    U(id).S(ii).F_DriveEarth = CDbl(l)
                    n = n + l.Length + 1
                    ll = e.IndexOf(DIVS, n)
                    l = e.Substring(n, ll - n)
                    U(id).S(ii).F_HYDgDST = CDbl(l)
                    n = n + l.Length + 1
                    ll = e.IndexOf(DIVS, n)
                    l = e.Substring(n, ll - n)
                    U(id).S(ii).F_HYDgSTAB = CDbl(l)
                    n = n + l.Length + 1
                    ll = e.IndexOf(DIVS, n)
                    l = e.Substring(n, ll - n)
                    U(id).S(ii).F_WaterDR = CDbl(l)
                    n = n + l.Length + 1
                    ll = e.IndexOf(vbCrLf, n)
                    l = e.Substring(n, ll - n)
                    U(id).S(ii).F_WaterRES = CDbl(l)
                    n = n + l.Length + 2
                Else
                    U(id).S(ii).F_DriveEarth = 1
                    U(id).S(ii).F_HYDgDST = 1
                    U(id).S(ii).F_HYDgSTAB = 1
                    U(id).S(ii).F_WaterDR = 1
                    U(id).S(ii).F_WaterRES = 1
                End If

                ' The comparison is strict, so a file at exactly 8.108 does not carry this pair.
                ' The defaults differ: 1 for F_LPfavor and 0 for F_LVfavor.
                If MyVer > 8.108 Then
                    ll = e.IndexOf(DIVS, n)
                    l = e.Substring(n, ll - n)
                    U(id).S(ii).F_LPfavor = CDbl(l)
                    n = n + l.Length + 1
                    ll = e.IndexOf(vbCrLf, n)
                    l = e.Substring(n, ll - n)
                    U(id).S(ii).F_LVfavor = CDbl(l)
                    n = n + l.Length + 2
                Else
                    U(id).S(ii).F_LPfavor = 1
                    U(id).S(ii).F_LVfavor = 0
                End If

                ' Each of the next three flags sits alone on its own line when present and is
                ' converted with CBool.
                If MyVer >= 8.116 Then
                    ll = e.IndexOf(vbCrLf, n)
                    l = e.Substring(n, ll - n)
                    U(id).S(ii).UseWallFS = CBool(l)
                    n = n + l.Length + 2
                Else
                    U(id).S(ii).UseWallFS = False
                End If

                If MyVer >= 8.12 Then
                    ll = e.IndexOf(vbCrLf, n)
                    l = e.Substring(n, ll - n)
                    U(id).S(ii).AllowFSgeoUSER = CBool(l)
                    n = n + l.Length + 2
                Else
                    ' Older files default this flag to True, unlike the neighbouring flags, which
                    ' default to False.
                    U(id).S(ii).AllowFSgeoUSER = True
                End If

                If MyVer >= 8.125 Then
                    ll = e.IndexOf(vbCrLf, n)
                    l = e.Substring(n, ll - n)
                    U(id).S(ii).IsService = CBool(l)
                    n = n + l.Length + 2
                Else
                    U(id).S(ii).IsService = False
                End If

                If MyVer >= 8.134 Then
                    ll = e.IndexOf(vbCrLf, n)
                    l = e.Substring(n, ll - n)
                    U(id).S(ii).F_Qskin = CDbl(l)
                    n = n + l.Length + 2
                Else
                    ' Without a stored value this copies F_Su, which was already read above.
                    U(id).S(ii).F_Qskin = U(id).S(ii).F_Su
                End If

                If MyVer >= 8.15 Then
                    ll = e.IndexOf(DIVS, n)
                    l = e.Substring(n, ll - n)
                    U(id).S(ii).F_Bearing = CDbl(l)
                    n = n + l.Length + 1
                    ll = e.IndexOf(DIVS, n)
                    l = e.Substring(n, ll - n)
                    U(id).S(ii).F_Sliding = CDbl(l)
                    n = n + l.Length + 1
                    ll = e.IndexOf(vbCrLf, n)
                    l = e.Substring(n, ll - n)
                    U(id).S(ii).F_Slope = CDbl(l)
                    n = n + l.Length + 2
                Else
                    U(id).S(ii).F_Bearing = 1
                    U(id).S(ii).F_Sliding = 1
                    U(id).S(ii).F_Slope = 1
                End If

                If MyVer >= 8.18 Then
                    ll = e.IndexOf(vbCrLf, n)
                    l = e.Substring(n, ll - n)
                    U(id).S(ii).F_QskinNails = CDbl(l)
                    n = n + l.Length + 2
                Else
                    ' Copies F_Qskin, which may itself be a copy. A file at 8.12 therefore ends
                    ' with F_Su in both F_Qskin and F_QskinNails.
                    U(id).S(ii).F_QskinNails = U(id).S(ii).F_Qskin
                End If

                ' Up to 8.181 the nail values repeat the plain friction, cohesion and Su factors.
                ' Later files store five values on one line, read in the order F_PL, F_EksB, then
                ' the three nail factors.
                If MyVer <= 8.181 Then
                    U(id).S(ii).F_FrNailM = U(id).S(ii).F_Fr
                    U(id).S(ii).F_CnailM = U(id).S(ii).F_C
                    U(id).S(ii).F_SuNailM = U(id).S(ii).F_Su
                    U(id).S(ii).F_PL = 1
                    U(id).S(ii).F_EksB = 1
                Else
                    ' From here reads go through GetTextToCharNew, passing the same text, the
                    ' position and the terminator expected after each value.
                    U(id).S(ii).F_PL = GetTextToCharNew(e, n, DIVS)
                    U(id).S(ii).F_EksB = GetTextToCharNew(e, n, DIVS)
                    U(id).S(ii).F_FrNailM = GetTextToCharNew(e, n, DIVS)
                    U(id).S(ii).F_CnailM = GetTextToCharNew(e, n, DIVS)
                    U(id).S(ii).F_SuNailM = GetTextToCharNew(e, n, vbCrLf)
                End If

                ' At exactly 8.189 this block reads stored values while the next one still applies
                ' defaults; the two comparisons overlap only at that value.
                If MyVer >= 8.189 Then
                    U(id).S(ii).UseFS_STR_Nails = GetTextToCharNew(e, n, DIVS)
                    U(id).S(ii).FS_STR_NAILS = GetTextToCharNew(e, n, vbCrLf)
                Else
                    U(id).S(ii).UseFS_STR_Nails = False
                    U(id).S(ii).FS_STR_NAILS = 1
                End If

                If MyVer <= 8.189 Then
                    ' Description is given a single space only for these older files; for newer
                    ' files it is not set here.
                    U(id).S(ii).Description = " "
                    U(id).S(ii).UseCustomFS_DriveActive = False
                    U(id).S(ii).UseCustomFS_DriveAtRest = False
                    U(id).S(ii).FS_DriveActive = 1
                    U(id).S(ii).FS_DriveAtRest = 1
                Else
                    U(id).S(ii).UseCustomFS_DriveActive = GetTextToCharNew(e, n, DIVS)
                    U(id).S(ii).UseCustomFS_DriveAtRest = GetTextToCharNew(e, n, DIVS)
                    U(id).S(ii).FS_DriveActive = GetTextToCharNew(e, n, DIVS)
                    U(id).S(ii).FS_DriveAtRest = GetTextToCharNew(e, n, vbCrLf)
                End If

                ' From 9.042 eleven reinforcement and facing values follow on one line, the last
                ' ended by CRLF.
                If MyVer < 9.042 Then
                    U(id).S(ii).DivideRatEnd = False
                    U(id).S(ii).UseFS_STR_SoinNailFacing = False
                    U(id).S(ii).FS_STR_SoilNailFacing = 1
                    U(id).S(ii).FS_STR_SoilNailFacingPermanent = 1
                    U(id).S(ii).UseSoilReinf_FS = False
                    U(id).S(ii).FS_SteelStrip_Static = 1
                    U(id).S(ii).FS_SteelStrip_Eq = 1
                    U(id).S(ii).FS_SteelGrid_Static = 1
                    U(id).S(ii).FS_SteelGrid_Eq = 1
                    U(id).S(ii).FS_Geosynthetics_Static = 1
                    U(id).S(ii).FS_Geosynthetics_Eq = 1
                Else
                    U(id).S(ii).DivideRatEnd = GetTextToCharNew(e, n, DIVS)
                    U(id).S(ii).UseFS_STR_SoinNailFacing = GetTextToCharNew(e, n, DIVS)
                    U(id).S(ii).FS_STR_SoilNailFacing = GetTextToCharNew(e, n, DIVS)
                    U(id).S(ii).FS_STR_SoilNailFacingPermanent = GetTextToCharNew(e, n, DIVS)
                    U(id).S(ii).UseSoilReinf_FS = GetTextToCharNew(e, n, DIVS)
                    U(id).S(ii).FS_SteelStrip_Static = GetTextToCharNew(e, n, DIVS)
                    U(id).S(ii).FS_SteelStrip_Eq = GetTextToCharNew(e, n, DIVS)
                    U(id).S(ii).FS_SteelGrid_Static = GetTextToCharNew(e, n, DIVS)
                    U(id).S(ii).FS_SteelGrid_Eq = GetTextToCharNew(e, n, DIVS)
                    U(id).S(ii).FS_Geosynthetics_Static = GetTextToCharNew(e, n, DIVS)
                    U(id).S(ii).FS_Geosynthetics_Eq = GetTextToCharNew(e, n, vbCrLf)
                End If

                ' From 12.6 this flag opens the final line with a divider after it, so the global
                ' multiplier that closes the line must be read next. Between 9.044 and 12.6 the
                ' multiplier stands alone on that line.
                If MyVer >= 12.6 Then
                    U(id).S(ii).DoNotUseNetWaterMethod = GetTextToCharNew(e, n, DIVS)
                Else
                    U(id).S(ii).DoNotUseNetWaterMethod = False
                End If

                If MyVer >= 9.044 Then
                    U(id).S(ii).UseGlobalMultiplierInParatie = GetTextToCharNew(e, n, vbCrLf)
                Else
                    U(id).S(ii).UseGlobalMultiplierInParatie = False
                End If

            Next

            ' Files up to 8.15 get three default pile resistance factor sets, each built with
            ' argument 0. An exception while building them is dropped, and parsing goes on with
            ' the next code.
            Try
                If MyVer <= 8.15 Then
                    ReDim U(id).PileR(2)
                    For ii = 0 To 2
                        U(id).PileR(ii) = New MOD_SoilCodes.PileResistanceFactors(0)
                    Next
                End If

            Catch ex As Exception

            End Try

        Next

    End Sub
End Module
