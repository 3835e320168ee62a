' Fills a two-column string grid with the partial factors of one soil-code case, for display as a
' vertical table. Column 0 holds the labels and column 1 holds the values, one factor per row. The
' routine first works out how many rows the enabled options will produce and reallocates the
' caller's array to that size. It then writes the rows in a fixed order using a running row index,
' so the counting block and the writing blocks must stay in step. Labels are Italian when
' ModMain.LangNumber is 1 and English otherwise. Optional blocks add header, Ka-below-excavation,
' gravity-wall, soil-nail and marine rows.
Partial Module MOD_SoilCodes

    ''' <summary>
    ''' The row order is: up to three header rows, then the optional Ka row, the basic load and
    ''' material factors, gravity-wall rows, the wall and tieback rows, nail rows, and finally the
    ''' marine rows. s is replaced by ReDim without Preserve, so anything the caller stored in it is
    ''' discarded. The ByRef flags are only read here.
    ''' </summary>
    Public Sub GenerateSoilCodeCaseTableVertical(ByRef s(,) As String, ByRef SC As SoilCodeCase, IncludeHeaderB As Boolean, CodeNameS As String, ByRef IncludeNailsB As Boolean, ByRef ShowNailSkinB As Boolean, ByRef ShowNailSkinTestB As Boolean, ByRef IncludeGravB As Boolean, ByRef ForceKaFactorBelowExc As Boolean)
        Dim k As Integer
        Dim j As Integer

        ' k is the index of the last row written, so starting at -1 makes the first k += 1 land on
        ' row 0.
        k = -1 'row number

        ' j is the upper bound of the row dimension, not a count, because ReDim s(1, j) yields j +
        ' 1 rows. The base comes from the CANADIAN_CASE_3 constant, and each option below adds
        ' exactly the rows it writes later.
        j = CANADIAN_CASE_3
        ' When AllowFSgeoUSER is False the tieback row is written, so one more slot is reserved
        ' for it.
        If SC.AllowFSgeoUSER = False Then j += 1
        If IncludeNailsB = True Then
            ' These four nail rows are written whenever nails are included. The two skin-friction
            ' rows on the next lines each depend on their own flag.
            j += 4 'four rows: PL, tan(friction) nail mass, c' nail mass, Su nail mass
            If ShowNailSkinB = True Then j += 1
            If ShowNailSkinTestB = True Then j += 1
        End If

        ' The marine block at the end writes ten rows. The AASHTO_2010_ServiceIII amount added
        ' here has to make room for them.
        If SC.HasExtendedBS_6349_definitions = True Then
            j = j + AASHTO_2010_ServiceIII
        End If

        If IncludeGravB Then
            ' Custom factors give four rows (sliding and bearing, each for wall and backfill).
            ' Otherwise only the Bearing FS and Sliding FS rows are written.
            If SC.UseCustomGravityWallFactors Then
                j += 4
            Else
                j += 2 'Bearing, sliding
            End If
        End If
        If SC.UseCustomFS_DriveActive Then
            ' This must test the same condition as the Ka-below-excavation row written after the
            ' header. Otherwise the array size and the rows written drift apart.
            If SC.UseActiveFactorBelowExcavation Or ForceKaFactorBelowExc Then
                j += 1
            End If
        End If

        If IncludeHeaderB = False Then
            ReDim s(1, j)
        Else
            ' Three extra slots hold the Code, Case and column-heading rows. For example, with j =
            ' 20 the header version has indices 0 to 23.
            ReDim s(1, j + 3)

            ' first line: Code and Case names
            If ModMain.LangNumber = 1 Then
                k += 1
                s(0, k) = "Codice"
                s(1, k) = CodeNameS

                k += 1
                s(0, k) = "Caso"
                s(1, k) = SC.Name

                k += 1
                s(0, k) = "Parametro"
                s(1, k) = "FS"
            Else
                k += 1
                s(0, k) = "Code"
                s(1, k) = CodeNameS

                k += 1
                s(0, k) = "Case"
                s(1, k) = SC.Name

                k += 1
                s(0, k) = "Parameter"
                s(1, k) = "Safety Factor"
            End If
        End If

        ' special line if a separate Ka factor is used below excavation
        If SC.UseCustomFS_DriveActive Then
            If SC.UseActiveFactorBelowExcavation Or ForceKaFactorBelowExc Then
                k += 1
                s(0, k) = "Ka Below exc."
                ' Numeric factors assigned to the String array are converted with VB's implicit,
                ' culture-dependent number-to-string conversion, as in every value row below.
                s(1, k) = SC.FS_DriveActive
            End If
        End If

        ' other values
        If ModMain.LangNumber = 1 Then
            k = k + 1
            s(0, k) = "Moltiplicatore sismico"
            s(1, k) = SC.F_EQ

            k = k + 1
            s(0, k) = "Carichi variabili"
            s(1, k) = SC.F_LV

            k = k + 1
            s(0, k) = "Carichi permanenti"
            s(1, k) = SC.F_LP

            k = k + 1
            s(0, k) = "Tiranti temporanei"
            s(1, k) = SC.F_ANCH_T

            k = k + 1
            s(0, k) = "Tiranti permanenti"
            s(1, k) = SC.F_ANCH_P

            k = k + 1
            s(0, k) = "tan(angolo d'attrito)"
            s(1, k) = SC.F_Fr

            k = k + 1
            s(0, k) = "Coesione c'"
            s(1, k) = SC.F_C

            k = k + 1
            s(0, k) = "Non drenata Su"
            s(1, k) = SC.F_Su


            k = k + 1
            s(0, k) = "Terreno sfavorevole"
            s(1, k) = SC.F_DriveEarth
            ' Active and at-rest factors are shown only when they differ from the general factor.
            ' For example, F_DriveEarth 1.3, FS_DriveActive 1.3 and FS_DriveAtRest 1.5 give "1.3,
            ' F_Ko= 1.5".
            If SC.UseCustomFS_DriveActive Then
                If SC.FS_DriveActive <> SC.F_DriveEarth Then
                    s(1, k) = s(1, k) & ", F_kA= " & SC.FS_DriveActive
                End If
                If SC.FS_DriveAtRest <> SC.F_DriveEarth Then
                    s(1, k) = s(1, k) & ", F_Ko= " & SC.FS_DriveAtRest
                End If
            End If
            ' The STR tag is appended after any F_kA or F_Ko suffix, so it always ends the string.
            If SC.UseGlobalMultiplierInParatie Then
                s(1, k) = s(1, k) & " (STR)"
            End If

            k = k + 1
            s(0, k) = "Terreno favorevole"
            s(1, k) = SC.F_RES
            ' The GEO tag needs both UseGlobalMultiplierInParatie and DivideRatEnd, whereas the
            ' STR tag above needs only the first.
            If SC.UseGlobalMultiplierInParatie And SC.DivideRatEnd Then s(1, k) = s(1, k) & " (GEO)"

            k = k + 1
            s(0, k) = "Acqua sfavorevole"
            s(1, k) = SC.F_WaterDR

            k = k + 1
            s(0, k) = "Acqua favorevole"
            s(1, k) = SC.F_WaterRES

            k = k + 1
            s(0, k) = "HYD sfavorevole"
            s(1, k) = SC.F_HYDgDST

            k = k + 1
            s(0, k) = "HYD favorevole"
            s(1, k) = SC.F_HYDgSTAB

            k = k + 1
            s(0, k) = "UPL sfavorevole"
            s(1, k) = SC.F_gDSTAB

            k = k + 1
            s(0, k) = "UPL favorevole"
            s(1, k) = SC.F_gSTAB

            If IncludeGravB Then
                ' Custom gravity factors are rounded to three decimals before conversion, so
                ' 1.23456 shows as "1.235". The plain Bearing and Sliding values are converted
                ' unrounded.
                If SC.UseCustomGravityWallFactors = True Then
                    k = k + 1
                    s(0, k) = "Sliding " & GREEK_GAMMA & ".wall"
                    s(1, k) = Math.Round(SC.F_gWall_Sliding, 3)

                    k = k + 1
                    s(0, k) = "Sliding " & GREEK_GAMMA & ".soil"
                    s(1, k) = Math.Round(SC.F_gBackFill_Sliding, 3)

                    k = k + 1
                    s(0, k) = "Bearing " & GREEK_GAMMA & ".wall"
                    s(1, k) = Math.Round(SC.F_gWall_Bearing, 3)

                    k = k + 1
                    s(0, k) = "Bearing " & GREEK_GAMMA & ".soil"
                    s(1, k) = Math.Round(SC.F_gBackFill_Bearing, 3)
                Else

                    k = k + 1
                    s(0, k) = "Bearing FS"
                    s(1, k) = SC.F_Bearing

                    k = k + 1
                    s(0, k) = "Sliding FS"
                    s(1, k) = SC.F_Sliding

                End If
            End If

            k = k + 1
            s(0, k) = "FS paratia STR"
            ' When UseWallFS is False, column 1 holds a word instead of a number, so any code
            ' reading these values cannot assume every cell parses as numeric.
            If SC.UseWallFS = True Then
                s(1, k) = SC.F_Wall
            Else
                s(1, k) = "Servizio"
            End If
            If SC.AllowFSgeoUSER = False Then
                k = k + 1
                s(0, k) = "FS tiranti"
                ' The factor is concatenated with a text suffix, so F_Qskin 1.2 gives "1.2x
                ' R_anchor"-style text rather than a number.
                s(1, k) = SC.F_Qskin & "x R_tirante"
            End If


            If IncludeNailsB Then
                ' The optional skin-friction rows come before the four fixed nail rows, so turning
                ' a flag on shifts the row index of everything after it.
                If ShowNailSkinB Then
                    k = k + 1
                    s(0, k) = "Nails qS"
                    s(1, k) = SC.F_QskinNails
                End If
                If ShowNailSkinTestB Then
                    k = k + 1
                    s(0, k) = "Nails qS(Tests)"
                    s(1, k) = SC.F_QskinNailsTests
                End If
                k = k + 1
                s(0, k) = "Pressiometro PL"
                s(1, k) = SC.F_PL

                k = k + 1
                s(0, k) = "tan(ang.attrito) ter. rinforzato"
                s(1, k) = SC.F_FrNailM

                k = k + 1
                s(0, k) = "Coesione c' (ter. rinforzato)"
                s(1, k) = SC.F_CnailM

                k = k + 1
                s(0, k) = "Non drenata Su (ter. rinforzato)"
                s(1, k) = SC.F_SuNailM

            End If
        Else
            ' other values
            k = k + 1
            s(0, k) = "Seismic multiplier"
            s(1, k) = SC.F_EQ

            k = k + 1
            s(0, k) = "Variable loads"
            s(1, k) = SC.F_LV

            k = k + 1
            s(0, k) = "Permanent loads"
            s(1, k) = SC.F_LP

            k = k + 1
            s(0, k) = "Temporary anchors"
            s(1, k) = SC.F_ANCH_T

            k = k + 1
            s(0, k) = "Permanent anchors"
            s(1, k) = SC.F_ANCH_P

            k = k + 1
            s(0, k) = "tan(friction angle)"
            s(1, k) = SC.F_Fr

            k = k + 1
            s(0, k) = "Eff. cohesion c'"
            s(1, k) = SC.F_C

            k = k + 1
            s(0, k) = "Shear strength Su"
            s(1, k) = SC.F_Su


            k = k + 1
            s(0, k) = "Earth unfavorable"
            s(1, k) = SC.F_DriveEarth
            ' The English branch repeats the Italian suffix logic exactly, so both languages
            ' annotate the unfavourable earth row the same way.
            If SC.UseCustomFS_DriveActive Then
                If SC.FS_DriveActive <> SC.F_DriveEarth Then
                    s(1, k) = s(1, k) & ", F_kA= " & SC.FS_DriveActive
                End If
                If SC.FS_DriveAtRest <> SC.F_DriveEarth Then
                    s(1, k) = s(1, k) & ", F_Ko= " & SC.FS_DriveAtRest
                End If
            End If
            If SC.UseGlobalMultiplierInParatie Then
                s(1, k) = s(1, k) & " (STR)"
            End If

            k = k + 1
            s(0, k) = "Earth favorable"
            s(1, k) = SC.F_RES
            If SC.UseGlobalMultiplierInParatie And SC.DivideRatEnd Then s(1, k) = s(1, k) & " (GEO)"

            k = k + 1
            s(0, k) = "Water unfavorable"
            s(1, k) = SC.F_WaterDR
            ' Only the English branch appends the "(Not net)" marker. The Italian branch shows the
            ' bare value.
            If SC.DoNotUseNetWaterMethod Then s(1, k) = s(1, k) & " (Not net)"

            k = k + 1
            s(0, k) = "Water favorable"
            s(1, k) = SC.F_WaterRES

            k = k + 1
            s(0, k) = "HYDraulic unfavorable"
            s(1, k) = SC.F_HYDgDST

            k = k + 1
            s(0, k) = "HYDraulic favorable"
            s(1, k) = SC.F_HYDgSTAB

            k = k + 1
            s(0, k) = "UPLift unfavorable"
            s(1, k) = SC.F_gDSTAB

            k = k + 1
            s(0, k) = "UPLift favorable"
            s(1, k) = SC.F_gSTAB

            If IncludeGravB Then
                ' Same rounding and row order as the Italian branch, keeping the table shape
                ' identical across languages.
                If SC.UseCustomGravityWallFactors = True Then
                    k = k + 1
                    s(0, k) = "Sliding " & GREEK_GAMMA & ".wall"
                    s(1, k) = Math.Round(SC.F_gWall_Sliding, 3)

                    k = k + 1
                    s(0, k) = "Sliding " & GREEK_GAMMA & ".soil"
                    s(1, k) = Math.Round(SC.F_gBackFill_Sliding, 3)

                    k = k + 1
                    s(0, k) = "Bearing " & GREEK_GAMMA & ".wall"
                    s(1, k) = Math.Round(SC.F_gWall_Bearing, 3)

                    k = k + 1
                    s(0, k) = "Bearing " & GREEK_GAMMA & ".soil"
                    s(1, k) = Math.Round(SC.F_gBackFill_Bearing, 3)
                Else
                    k = k + 1
                    s(0, k) = "Bearing FS"
                    s(1, k) = SC.F_Bearing

                    k = k + 1
                    s(0, k) = "Sliding FS"
                    s(1, k) = SC.F_Sliding

                End If
            End If

            k = k + 1
            s(0, k) = "Used FS wall STR"
            ' English counterpart of the wall row: the word Service replaces the numeric F_Wall
            ' when UseWallFS is False.
            If SC.UseWallFS = True Then
                s(1, k) = SC.F_Wall
            Else
                s(1, k) = "Service"
            End If

            If SC.AllowFSgeoUSER = False Then
                ' Written only when AllowFSgeoUSER is False, matching the slot reserved during
                ' sizing.
                k = k + 1
                s(0, k) = "FS tiebacks"
                s(1, k) = SC.F_Qskin & "x R_anchor"
            End If


            ' Nail rows follow the same order and flags as the Italian branch, so sizing is
            ' unaffected by language.
            If IncludeNailsB Then
                If ShowNailSkinB Then
                    k = k + 1
                    s(0, k) = "Nails qS"
                    s(1, k) = SC.F_QskinNails
                End If
                If ShowNailSkinTestB Then
                    k = k + 1
                    s(0, k) = "Nails qS(Tests)"
                    s(1, k) = SC.F_QskinNailsTests
                End If
                k = k + 1
                s(0, k) = "Pressuremeter PL"
                s(1, k) = SC.F_PL

                k = k + 1
                s(0, k) = "tan(friction angle) nail mass"
                s(1, k) = SC.F_FrNailM

                k = k + 1
                s(0, k) = "Cohesion c' (nail mass)"
                s(1, k) = SC.F_CnailM

                k = k + 1
                s(0, k) = "Undrained Su (nail mass)"
                s(1, k) = SC.F_SuNailM

            End If
        End If

        ' extended marine load definitions
        If SC.HasExtendedBS_6349_definitions = True Then
            k = k + 1
            s(0, k) = "Tidal lag (max/min)"
            ' Each of these ten rows takes one of the slots reserved by the AASHTO_2010_ServiceIII
            ' amount during sizing. Adding or removing a row here means adjusting that count too.
            s(1, k) = ReportAashtoLFstring(SC.FS_WT)

            k = k + 1
            s(0, k) = "Wave forces (max/min)"
            s(1, k) = ReportAashtoLFstring(SC.FS_WV)

            k = k + 1
            s(0, k) = "Appron Traffic (max/min)"
            s(1, k) = ReportAashtoLFstring(SC.FS_FA_T)

            k = k + 1
            s(0, k) = "Appron Cargo (max/min)"
            s(1, k) = ReportAashtoLFstring(SC.FS_FA_C)

            k = k + 1
            s(0, k) = "Appron Liquid (max/min)"
            s(1, k) = ReportAashtoLFstring(SC.FS_FA_L)

            k = k + 1
            s(0, k) = "Berting Charactertistic (max/min)"
            s(1, k) = ReportAashtoLFstring(SC.FS_FA_B)

            k = k + 1
            s(0, k) = "Berthing Design (max/min)"
            s(1, k) = ReportAashtoLFstring(SC.FS_BT_D)

            k = k + 1
            s(0, k) = "Mooring normal (max/min)"
            s(1, k) = ReportAashtoLFstring(SC.FS_MR)

            k = k + 1
            s(0, k) = "Mooring extreme (max/min)"
            s(1, k) = ReportAashtoLFstring(SC.FS_MR_E)

            k = k + 1
            s(0, k) = "Thermal (max/min)"
            ' This is the last row written. With every option on, k should end equal to the upper
            ' bound passed to ReDim.
            s(1, k) = ReportAashtoLFstring(SC.FS_TH)
        End If

    End Sub

End Module
