' Builds a two-column label/value table of the partial factors of one soil code case, and copies
' or removes entries in arrays of soil codes. The table routine first counts the rows its flags
' will produce and sizes the array exactly. It then fills rows in the same order under the same
' conditions, so the counting block and the filling blocks must change together. CopySoilCode
' copies one element and is used both by CopySoilCodes, which copies a whole array, and by
' EraseSoilCode, which deletes by shifting later elements down. Each copy and erase routine runs
' inside a Try with an empty Catch, so any exception ends the work silently wherever it occurs.
Option Explicit On
Imports VALRANO.Mod_Math

Partial Module MOD_SoilCodes
    ''' <summary>
    ''' Used below as the base upper index of the table: 16 is the index of the last of the 17 rows
    ''' that are always written, which run from the seismic multiplier through the wall STR factor.
    ''' </summary>
    Public Const CANADIAN_CASE_3 As Integer = 16

    ''' <summary>
    ''' Fills s(0, row) with labels and s(1, row) with values. The labels are Italian when
    ''' LangNumber = 1 and English otherwise. The Boolean ByRef arguments are only read.
    ''' </summary>
    Public Sub GenerateSoilCodeCaseTableVertical_AASHTODES(ByRef s(,) As String, ByRef SC As SoilCodeCase, IncludeHeaderB As Boolean, CodeNameS As String, ByRef IncludeNailsB As Boolean, ByRef ShowNailSkinB As Boolean, ByRef ShowNailSkinTestB As Boolean, ByRef IncludeGravB As Boolean, ByRef ForceKaFactorBelowEXC As Boolean)
        ' Starts at -1 because every row is written as "ii += 1" followed by the assignment, so
        ' the first row lands at index 0.
        Dim ii As Integer = -1
        Dim n As Integer
        n = CANADIAN_CASE_3
        ' Each increment here matches exactly one conditional row written further down. For
        ' example, with no header, no nails, no gravity and every optional factor off except
        ' AllowFSgeoUSER = False, n becomes 17 and rows 0..17 are filled.
        If Not SC.AllowFSgeoUSER Then n += 1
        If IncludeNailsB Then
            n += 4
            If ShowNailSkinB Then n += 1
            If ShowNailSkinTestB Then n += 1
        End If
        If IncludeGravB Then n += 1
        If SC.FS_SNOW.ValMax <> 1.0# Then n += 1
        ' Crane rows need a factor that is both different from 1 and positive, while the snow row
        ' above only needs it to differ from 1. The fill code at the end repeats these exact
        ' tests.
        If SC.FS_CRANE_DL.ValMax <> 1.0# And SC.FS_CRANE_DL.ValMax > 0.0# Then n += 1
        If SC.FS_CRANE_LL.ValMax <> 1.0# And SC.FS_CRANE_LL.ValMax > 0.0# Then n += 1
        If SC.UseCustomFS_DriveActive Then
            If SC.UseActiveFactorBelowExcavation Or ForceKaFactorBelowEXC Then n += 1
        End If
        If Not IncludeHeaderB Then
            ReDim s(1, n)
        Else
            ' The header adds three rows (code, case, parameter) ahead of the factor rows, so the
            ' upper bound grows by 3.
            ReDim s(1, n + 3)
            If LangNumber = 1 Then
                ii += 1 : s(0, ii) = "Codice" : s(1, ii) = CodeNameS
                ii += 1 : s(0, ii) = "Caso" : s(1, ii) = SC.Name
                ii += 1 : s(0, ii) = "Parametro" : s(1, ii) = "FS"
            Else
                ii += 1 : s(0, ii) = "Code" : s(1, ii) = CodeNameS
                ii += 1 : s(0, ii) = "Case" : s(1, ii) = SC.Name
                ii += 1 : s(0, ii) = "Parameter" : s(1, ii) = "Safety Factor"
            End If
        End If
        ' The "Ka Below exc." row comes before the language-specific block, directly after any
        ' header.
        If SC.UseCustomFS_DriveActive Then
            If SC.UseActiveFactorBelowExcavation Or ForceKaFactorBelowEXC Then
                ii += 1 : s(0, ii) = "Ka Below exc." : s(1, ii) = CStr(SC.FS_DriveActive)
            End If
        End If
        If LangNumber = 1 Then
            ii += 1 : s(0, ii) = "Moltiplicatore sismico" : s(1, ii) = CStr(SC.F_EQ)
            ii += 1 : s(0, ii) = "Carichi variabili" : s(1, ii) = CStr(SC.F_LV)
            ii += 1 : s(0, ii) = "Carichi permanenti" : s(1, ii) = CStr(SC.F_LP)
            ii += 1 : s(0, ii) = "Tiranti temporanei" : s(1, ii) = CStr(SC.F_ANCH_T)
            ii += 1 : s(0, ii) = "Tiranti permanenti" : s(1, ii) = CStr(SC.F_ANCH_P)
            ii += 1 : s(0, ii) = "tan(angolo d'attrito)" : s(1, ii) = CStr(SC.F_Fr)
            ii += 1 : s(0, ii) = "Coesione c'" : s(1, ii) = CStr(SC.F_C)
            ii += 1 : s(0, ii) = "Non drenata Su" : s(1, ii) = CStr(SC.F_Su)
            ii += 1 : s(0, ii) = "Terreno sfavorevole" : s(1, ii) = CStr(SC.F_DriveEarth)
            ' Appends the custom active and at-rest earth factors to the unfavorable-earth value
            ' only when they differ from F_DriveEarth, so the row can read "1.35, F_kA= 1.5
            ' (STR)".
            If SC.UseCustomFS_DriveActive Then
                If SC.FS_DriveActive <> SC.F_DriveEarth Then
                    s(1, ii) = s(1, ii) + ", F_kA= " + CStr(SC.FS_DriveActive)
                End If
            End If
            If SC.UseCustomFS_DriveActive Then
                If SC.FS_DriveAtRest <> SC.F_DriveEarth Then
                    s(1, ii) = s(1, ii) + ", F_Ko= " + CStr(SC.FS_DriveAtRest)
                End If
            End If
            If SC.UseGlobalMultiplierInParatie Then
                s(1, ii) = s(1, ii) + " (STR)"
            End If
            ' The Italian branch prints F_RES and the other favorable factors as stored. The
            ' English branch prints their reciprocals instead.
            ii += 1 : s(0, ii) = "Terreno favorevole" : s(1, ii) = CStr(SC.F_RES)
            If SC.UseGlobalMultiplierInParatie And SC.DivideRatEnd Then
                s(1, ii) = s(1, ii) + " (GEO)"
            End If
            ii += 1 : s(0, ii) = "Acqua sfavorevole" : s(1, ii) = CStr(SC.F_WaterDR)
            ii += 1 : s(0, ii) = "Acqua favorevole" : s(1, ii) = CStr(SC.F_WaterRES)
            ii += 1 : s(0, ii) = "HYD sfavorevole" : s(1, ii) = CStr(SC.F_HYDgDST)
            ii += 1 : s(0, ii) = "HYD favorevole" : s(1, ii) = CStr(SC.F_HYDgSTAB)
            ii += 1 : s(0, ii) = "UPL sfavorevole" : s(1, ii) = CStr(SC.F_gDSTAB)
            ii += 1 : s(0, ii) = "UPL favorevole" : s(1, ii) = CStr(SC.F_gSTAB)
            ' A single-line If governs all of its colon-separated statements, so the row index
            ' only advances when IncludeGravB is True. That keeps it consistent with the count
            ' above.
            If IncludeGravB Then ii += 1 : s(0, ii) = "Bearing " + GREEK_PHI + ".bear" : s(1, ii) = CStr(Math.Round(1.0# / SC.F_Bearing, 3))
            ii += 1 : s(0, ii) = "FS paratia STR"
            If SC.UseWallFS Then
                s(1, ii) = CStr(SC.F_Wall)
            Else
                s(1, ii) = "Servizio"
            End If
            ' The anchor skin factor row is written only when user GEO factors are not allowed,
            ' which matches the n += 1 made under the same condition.
            If Not SC.AllowFSgeoUSER Then
                ii += 1 : s(0, ii) = "FS tiranti" : s(1, ii) = CStr(SC.F_Qskin) & "x R_tirante"
            End If
            If IncludeNailsB Then
                If ShowNailSkinB Then
                    ii += 1 : s(0, ii) = "Nails qS" : s(1, ii) = CStr(SC.F_QskinNails)
                End If
                If ShowNailSkinTestB Then
                    ii += 1 : s(0, ii) = "Nails qS(Tests)" : s(1, ii) = CStr(SC.F_QskinNailsTests)
                End If
                ii += 1 : s(0, ii) = "Pressiometro PL" : s(1, ii) = CStr(SC.F_PL)
                ii += 1 : s(0, ii) = "tan(ang.attrito) ter. rinforzato" : s(1, ii) = CStr(SC.F_FrNailM)
                ii += 1 : s(0, ii) = "Coesione c' (ter. rinforzato)" : s(1, ii) = CStr(SC.F_CnailM)
                ii += 1 : s(0, ii) = "Non drenata Su (ter. rinforzato)" : s(1, ii) = CStr(SC.F_SuNailM)
            End If
        Else
            ii += 1 : s(0, ii) = "Seismic multiplier EQ" : s(1, ii) = CStr(SC.F_EQ)
            ii += 1 : s(0, ii) = "Variable loads γ.LL" : s(1, ii) = CStr(SC.F_LV)
            ii += 1 : s(0, ii) = "Permanent loads γp.DL" : s(1, ii) = CStr(SC.F_LP)
            ii += 1 : s(0, ii) = "Temporary anchors" : s(1, ii) = CStr(SC.F_ANCH_T)
            ii += 1 : s(0, ii) = "Permanent anchors" : s(1, ii) = CStr(SC.F_ANCH_P)
            ii += 1 : s(0, ii) = "tan(friction angle)" : s(1, ii) = CStr(SC.F_Fr)
            ii += 1 : s(0, ii) = "Eff. cohesion c'" : s(1, ii) = CStr(SC.F_C)
            ii += 1 : s(0, ii) = "Shear strength Su" : s(1, ii) = CStr(SC.F_Su)
            ii += 1 : s(0, ii) = "Earth unfavorable γp.EH" : s(1, ii) = CStr(SC.F_DriveEarth)
            If SC.UseCustomFS_DriveActive Then
                If SC.FS_DriveActive <> SC.F_DriveEarth Then
                    s(1, ii) = s(1, ii) + ", F_kA= " + CStr(SC.FS_DriveActive)
                End If
            End If
            If SC.UseCustomFS_DriveActive Then
                If SC.FS_DriveAtRest <> SC.F_DriveEarth Then
                    s(1, ii) = s(1, ii) + ", F_Ko= " + CStr(SC.FS_DriveAtRest)
                End If
            End If
            If SC.UseGlobalMultiplierInParatie Then
                s(1, ii) = s(1, ii) + " (STR)"
            End If
            ' The English favorable factors are shown as 1/F rounded. For example, F_RES = 1.25 is
            ' shown as 0.8.
            ii += 1 : s(0, ii) = "Earth favorable " & Chr(216) & "p.EH" : s(1, ii) = CStr(Math.Round(1.0# / SC.F_RES, 2))
            If SC.UseGlobalMultiplierInParatie And SC.DivideRatEnd Then
                s(1, ii) = s(1, ii) + " (GEO)"
            End If
            ii += 1 : s(0, ii) = "Water unfavorable γ.WA" : s(1, ii) = CStr(SC.F_WaterDR)
            ii += 1 : s(0, ii) = "Water favorable" & Chr(216) & ".WA" : s(1, ii) = CStr(Math.Round(1.0# / SC.F_WaterRES, 3))
            ii += 1 : s(0, ii) = "HYDraulic unfavorable γ.HYD" : s(1, ii) = CStr(SC.F_HYDgDST)
            ii += 1 : s(0, ii) = "HYDraulic favorable" & Chr(216) & ".HYD" : s(1, ii) = CStr(Math.Round(1.0# / SC.F_HYDgSTAB, 3))
            ii += 1 : s(0, ii) = "UPLift unfavorable γ.UP" : s(1, ii) = CStr(SC.F_gDSTAB)
            ii += 1 : s(0, ii) = "UPLift favorable " & Chr(216) & ".UP" : s(1, ii) = CStr(Math.Round(1.0# / SC.F_gSTAB, 3))
            If IncludeGravB Then ii += 1 : s(0, ii) = "Bearing " + GREEK_PHI + ".bear" : s(1, ii) = CStr(Math.Round(1.0# / SC.F_Bearing, 3))
            ii += 1 : s(0, ii) = "Used FS wall STR"
            If SC.UseWallFS Then
                s(1, ii) = CStr(SC.F_Wall)
            Else
                s(1, ii) = "Service"
            End If
            ' Shows the reciprocal of F_Qskin followed by "/ R_anchor". For example, 1.25 is shown
            ' as "0.8/ R_anchor", while the Italian row shows the factor itself as "1.25x
            ' R_tirante".
            If Not SC.AllowFSgeoUSER Then ii += 1 : s(0, ii) = "Qskin anchors " & Chr(216) & ".q" : s(1, ii) = CStr(Math.Round(1.0# / SC.F_Qskin, 3)) & "/ R_anchor"
            If IncludeNailsB Then
                If ShowNailSkinB Then
                    ii += 1 : s(0, ii) = "Nails qS" & Chr(216) & ".qNails" : s(1, ii) = CStr(Math.Round(1.0# / SC.F_QskinNails, 3))
                End If
                If ShowNailSkinTestB Then
                    ii += 1 : s(0, ii) = "Nails qS(Tests) " & Chr(216) & ".qNails" : s(1, ii) = CStr(Math.Round(1.0# / SC.F_QskinNailsTests, 3))
                End If
                ii += 1 : s(0, ii) = "Pressuremeter PL" : s(1, ii) = CStr(SC.F_PL)
                ii += 1 : s(0, ii) = "tan(friction angle) nail mass" : s(1, ii) = CStr(SC.F_FrNailM)
                ii += 1 : s(0, ii) = "Cohesion c' (nail mass)" : s(1, ii) = CStr(SC.F_CnailM)
                ii += 1 : s(0, ii) = "Undrained Su (nail mass)" : s(1, ii) = CStr(SC.F_SuNailM)
            End If
        End If
        ' These trailing rows are appended after either language block, in the same order and
        ' under the same tests used when n was computed.
        If SC.FS_SNOW.ValMax <> 1.0# Then
            ii += 1 : s(0, ii) = "Snow " & Chr(216) & ".SN" : s(1, ii) = CStr(Math.Round(SC.FS_SNOW.ValMax, 3))
        End If
        If SC.FS_CRANE_DL.ValMax <> 1.0# And SC.FS_CRANE_DL.ValMax > 0.0# Then
            ii += 1 : s(0, ii) = "Crane " & Chr(216) & ".C.DL" : s(1, ii) = CStr(Math.Round(SC.FS_CRANE_DL.ValMax, 3))
        End If
        If SC.FS_CRANE_LL.ValMax <> 1.0# And SC.FS_CRANE_LL.ValMax > 0.0# Then
            ii += 1 : s(0, ii) = "Crane " & Chr(216) & ".C(DL+LL)" : s(1, ii) = CStr(Math.Round(SC.FS_CRANE_LL.ValMax, 3))
        End If

    End Sub

    ''' <summary>
    ''' Copies UC1 into UC2. Name and each element of S are assigned directly. Each PileR entry is
    ''' rebuilt as a new PileResistanceFactors, and its name and gamma arrays are cloned, so UC2
    ''' does not share those arrays with UC1.
    ''' </summary>
    Public Sub CopySoilCode(ByRef UC1 As General_SoilCode, ByRef UC2 As General_SoilCode)
        Try
            Dim ii As Integer
            ' If UC1.S is Nothing this call throws, the empty Catch ends the routine, and UC2 is
            ' left unchanged.
            Dim nlayer0 As Integer = UC1.S.GetUpperBound(0)
            ReDim UC2.S(nlayer0)
            UC2.Name = UC1.Name
            ReDim UC2.S(nlayer0)
            For ii = 0 To nlayer0
                UC2.S(ii) = UC1.S(ii)
            Next
            Dim nlayer1 As Integer = UC1.PileR.GetUpperBound(0)
            ReDim UC2.PileR(nlayer1)
            For ii = 0 To nlayer1
                ' Sizes the new entry from UC1's GammaB upper bound. The gamma arrays assigned
                ' after it are Clone copies, which are shallow for any reference-type elements.
                UC2.PileR(ii) = New PileResistanceFactors(UC1.PileR(ii).GammaB.GetUpperBound(0))
                UC2.PileR(ii).Name = UC1.PileR(ii).Name
                UC2.PileR(ii).NameR = UC1.PileR(ii).NameR.Clone()
                UC2.PileR(ii).GammaB = UC1.PileR(ii).GammaB.Clone()
                UC2.PileR(ii).GammaS = UC1.PileR(ii).GammaS.Clone()
                UC2.PileR(ii).GammaT = UC1.PileR(ii).GammaT.Clone()
                UC2.PileR(ii).GammaST = UC1.PileR(ii).GammaST.Clone()
                UC2.PileR(ii).OptionUseSoilTypeSet = UC1.PileR(ii).OptionUseSoilTypeSet
                UC2.PileR(ii).PileType = UC1.PileR(ii).PileType
            Next

        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Resizes UC2 to UC1's upper bound and copies each element with CopySoilCode. An exception
    ''' partway through leaves the later elements of UC2 at their default values.
    ''' </summary>
    Public Sub CopySoilCodes(ByRef UC1() As General_SoilCode, ByRef UC2() As General_SoilCode)
        Try
            Dim ii As Integer
            Dim n As Integer
            n = UC1.GetUpperBound(0)
            ReDim UC2(n)
            For ii = 0 To n
                Call CopySoilCode(UC1(ii), UC2(ii))
            Next
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Removes element nDEL from UC by shifting later elements down one slot and shrinking the
    ''' array. If UC is Nothing, GetUpperBound throws and the Catch leaves UC untouched.
    ''' </summary>
    Public Sub EraseSoilCode(ByRef UC() As General_SoilCode, ByRef nDEL As Integer)
        Try
            Dim ii, n As Integer
            n = UC.GetUpperBound(0)
            ' Deleting the last of two or more elements only needs the array trimmed, so no
            ' copying is done.
            If nDEL = n And n > 0 Then
                ReDim Preserve UC(n - 1)
                Exit Sub
            End If
            ' With a single element (upper bound 0), UC becomes Nothing whatever nDEL is. The
            ' callers and CopySoilCodes then see Nothing rather than an empty array.
            If n = 0 Then
                UC = Nothing
                Exit Sub
            End If
            ' Each slot from nDEL up takes a copy of its successor. For example, with upper bound
            ' 3 and nDEL = 1, element 2 goes to 1 and element 3 goes to 2, and the final ReDim
            ' drops index 3.
            For ii = nDEL To n - 1
                Call CopySoilCode(UC(ii + 1), UC(ii))
            Next
            ReDim Preserve UC(n - 1)
        Catch ex As Exception

        End Try
    End Sub


End Module
