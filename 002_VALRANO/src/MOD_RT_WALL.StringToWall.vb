' Reads one serialized retaining-wall record out of a larger text and fills an RT_Wall from it. A
' cursor walks the text, taking fields split by a caller-supplied separator within a line and by
' CRLF between lines, and each field converts to its target member on assignment. The file version
' decides which later sections exist; older files get defaults, and the bar layout of the oldest
' files is copied from the first diaphragm of a Wall. Embedded XML for piles, infill zones and
' segment blocks goes to separate readers, and the returned cursor lets the caller continue with
' the next record.
Imports VALRANO.MOD_GLOBAL_USERINTERFACE
Imports VALRANO.MOD_Section
Imports System.Runtime.Remoting.Messaging
Imports VALRANO.MOD_Concrete
Imports VALRANO.MOD_GEOMETRY2D
Imports VALRANO.MOD_GeoUtil
Imports System.Windows.Forms
Imports RenveVoLinkCsharp
Imports VALRANO.sheetToPileSection
Imports VALRANO.MOD_Mat_Brick
Imports VALRANO.MOD_Soil
Imports VALRANO.MOD_Rock

Partial Module MOD_RT_WALL


    ''' <summary>
    ''' Parses from index nST of e and returns the index just past the text consumed. Fields are
    ''' read in the order of the code below, not in ascending version order, so a writer must emit
    ''' them in that same order.
    ''' </summary>
    Function StringToRT_wall(ByRef R As RT_Wall, ByVal nST As Integer, ByRef e As String, ByRef W As WallInstance, ByRef DIVS As String, ByVal MyVER As Double, ByRef MyI As ProjectInformation, ByRef Wsec As Wall) As Integer
        Dim ST As String
        Dim si As Integer
        Dim i As Integer
        Dim nst2 As Integer
        Dim nst3 As Integer
        si = nST
        Dim Nl As Integer

        si = nST
        ST = e.Substring(nST, 50)

        ' Each field runs from si to the next DIVS, and si then moves by the field length plus
        ' one, which treats DIVS as one character. With DIVS "|" and "4.5|10|" at si = 0, IndexOf
        ' gives 3, ST is "4.5" and si becomes 4. These reads sit outside the Try block, so a
        ' missing separator or a bad value here raises to the caller.
        nst2 = e.IndexOf(DIVS, si)
        ST = e.Substring(si, nst2 - si)
        R.B = ST
        si = si + ST.Length + 1

        nst2 = e.IndexOf(DIVS, si)
        ST = e.Substring(si, nst2 - si)
        R.H = ST
        si = si + ST.Length + 1

        nst2 = e.IndexOf(DIVS, si)
        ST = e.Substring(si, nst2 - si)
        R.Th = ST
        si = si + ST.Length + 1

        nst2 = e.IndexOf(DIVS, si)
        ST = e.Substring(si, nst2 - si)
        R.Tk = ST
        si = si + ST.Length + 1

        nst2 = e.IndexOf(DIVS, si)
        ST = e.Substring(si, nst2 - si)
        R.Ts = ST
        si = si + ST.Length + 1

        nst2 = e.IndexOf(DIVS, si)
        ST = e.Substring(si, nst2 - si)
        R.Tt = ST
        si = si + ST.Length + 1

        nst2 = e.IndexOf(DIVS, si)
        ST = e.Substring(si, nst2 - si)
        R.Xh = ST
        si = si + ST.Length + 1

        nst2 = e.IndexOf(DIVS, si)
        ST = e.Substring(si, nst2 - si)
        R.Xk = ST
        si = si + ST.Length + 1

        nst2 = e.IndexOf(DIVS, si)
        ST = e.Substring(si, nst2 - si)
        R.Xs = ST
        si = si + ST.Length + 1

        nst2 = e.IndexOf(DIVS, si)
        ST = e.Substring(si, nst2 - si)
        R.Xt = ST
        si = si + ST.Length + 1

        nst2 = e.IndexOf(DIVS, si)
        ST = e.Substring(si, nst2 - si)
        R.Yk = ST
        si = si + ST.Length + 1

        ' The last field of a line ends at CRLF, so the cursor moves by the length plus two to
        ' reach the next line.
        nst2 = e.IndexOf(vbCrLf, si)
        ST = e.Substring(si, nst2 - si)
        R.Ys = ST
        si = si + ST.Length + 2




        nst2 = e.IndexOf(DIVS, si)
        ST = e.Substring(si, nst2 - si)
        R.UseBackSlope = ST
        si = si + ST.Length + 1

        nst2 = e.IndexOf(DIVS, si)
        ST = e.Substring(si, nst2 - si)
        R.UseFrontSlope = ST
        si = si + ST.Length + 1

        nst2 = e.IndexOf(vbCrLf, si)
        ST = e.Substring(si, nst2 - si)
        R.UseKey = ST
        si = si + ST.Length + 2




        nst2 = e.IndexOf(DIVS, si)
        ST = e.Substring(si, nst2 - si)
        R.IboTR = ST
        si = si + ST.Length + 1

        nst2 = e.IndexOf(DIVS, si)
        ST = e.Substring(si, nst2 - si)
        R.iKey1 = ST
        si = si + ST.Length + 1

        nst2 = e.IndexOf(DIVS, si)
        ST = e.Substring(si, nst2 - si)
        R.iKey2 = ST
        si = si + ST.Length + 1

        nst2 = e.IndexOf(DIVS, si)
        ST = e.Substring(si, nst2 - si)
        R.iTopL = ST
        si = si + ST.Length + 1

        nst2 = e.IndexOf(vbCrLf, si)
        ST = e.Substring(si, nst2 - si)
        R.iTopR = ST
        si = si + ST.Length + 2

        Try

            ' The point count is an upper bound, so 3 gives four x/y pairs, one line each as x
            ' DIVS y. A negative value reads no points and leaves the arrays as they were.
            nst2 = e.IndexOf(vbCrLf, si)
            ST = e.Substring(si, nst2 - si)
            Nl = ST
            si = si + ST.Length + 2

            If Nl >= 0 Then
                ReDim Preserve R.x(Nl)
                ReDim Preserve R.y(Nl)

                For i = 0 To Nl
                    nst2 = e.IndexOf(DIVS, si)
                    ST = e.Substring(si, nst2 - si)
                    R.x(i) = ST
                    si = si + ST.Length + 1

                    nst2 = e.IndexOf(vbCrLf, si)
                    ST = e.Substring(si, nst2 - si)
                    R.y(i) = ST
                    si = si + ST.Length + 2
                Next

            End If

            ' Files up to 8.061 carry no stem, toe and heel flags, so all three are on and drain
            ' and back-edge drive are off. From 8.062 the five flags come on one line, with drive
            ' before drain.
            If MyVER <= 8.061 Then
                R.UseStem = True
                R.UseToe = True
                R.UseHeel = True
                R.DrainBackFace = False
                R.UseDriveAtBackEdge = False
            Else
                If MyVER >= 8.062 Then
                    nst2 = e.IndexOf(DIVS, si)
                    ST = e.Substring(si, nst2 - si)
                    R.UseStem = ST
                    si = si + ST.Length + 1

                    nst2 = e.IndexOf(DIVS, si)
                    ST = e.Substring(si, nst2 - si)
                    R.UseToe = ST
                    si = si + ST.Length + 1

                    nst2 = e.IndexOf(DIVS, si)
                    ST = e.Substring(si, nst2 - si)
                    R.UseHeel = ST
                    si = si + ST.Length + 1

                    nst2 = e.IndexOf(DIVS, si)
                    ST = e.Substring(si, nst2 - si)
                    R.UseDriveAtBackEdge = ST
                    si = si + ST.Length + 1

                    nst2 = e.IndexOf(vbCrLf, si)
                    ST = e.Substring(si, nst2 - si)
                    R.DrainBackFace = ST
                    si = si + ST.Length + 2
                End If
            End If

            ' From 8.069 one line holds the shrinkage bar name, diameter, area, spacing and count.
            ' Older files get a bar named "N" with unit diameter and area, spacing 12 and count 1.
            If MyVER >= 8.069 Then

                nst2 = e.IndexOf(DIVS, si)
                ST = e.Substring(si, nst2 - si)
                R.REB_Shrink.Name = ST
                si = si + ST.Length + 1

                nst2 = e.IndexOf(DIVS, si)
                ST = e.Substring(si, nst2 - si)
                R.REB_Shrink.D = ST
                si = si + ST.Length + 1

                nst2 = e.IndexOf(DIVS, si)
                ST = e.Substring(si, nst2 - si)
                R.REB_Shrink.Ast = ST
                si = si + ST.Length + 1

                nst2 = e.IndexOf(DIVS, si)
                ST = e.Substring(si, nst2 - si)
                R.REB_ShrinkS = ST
                si = si + ST.Length + 1

                nst2 = e.IndexOf(vbCrLf, si)
                ST = e.Substring(si, nst2 - si)
                R.nRshrink = ST
                si = si + ST.Length + 2


            Else
                R.REB_Shrink.Ast = 1
                R.REB_Shrink.D = 1
                R.REB_Shrink.Name = "N"
                R.REB_ShrinkS = 12
                R.nRshrink = 1
            End If

            ' Runs once coordinates and shrinkage data are set; exceptions are swallowed so bad
            ' geometry does not stop the rest of the record. R.RL is read only after these calls.
            Try
                Set_RT_WallPath(R, W, MyI, Project3D)
                Set_RT_Wall_Lines(R, W)
            Catch ex As Exception

            End Try

            If MyVER <= 8.061 Then

                ' Oldest files hold no per-segment bars, so one bar is made per entry of R.RL, and
                ' at least one when the upper bound is zero or below.
                Nl = R.RL.GetUpperBound(0)
                If Nl <= 0 Then Nl = 0

                ' ReDim without Preserve clears every entry, so each bar is filled in the loop below
                ' from the first diaphragm's bottom reinforcement.
                ReDim R.REB(Nl)
                ReDim R.REB_C(Nl)
                ReDim R.REB_S(Nl)
                ReDim R.REB_Use(Nl)
                ReDim R.REB_N(Nl)
                ReDim R.REB_Ast(Nl)

                ReDim R.REB(Nl)


                For i = 0 To Nl
                    R.REB_Use(i) = True
                    R.REB(i) = Wsec.Diaphragm(0).RSbot(0).R
                    R.REB_C(i) = Wsec.Diaphragm(0).RSbot(0).C
                    R.REB_N(i) = 1
                    If Wsec.Diaphragm(0).RSbot(0).N >= 1 Then
                        ' Spacing is Bf over the bar count, rounded to two decimals: Bf 12 with N
                        ' 4 gives 3. A count below one falls back to 12.
                        R.REB_S(i) = Math.Round(Wsec.Diaphragm(0).Bf / Wsec.Diaphragm(0).RSbot(0).N, 2)
                    Else
                        R.REB_S(i) = 12
                    End If
                    R.REB_Ast(i) = R.REB_N(i) * R.REB(i).Ast

                Next
            Else


                If MyVER >= 8.062 Then


                    ' The bar upper bound has its own line, then one line per bar: use flag, name,
                    ' diameter, bar area, total area, cover, count, spacing.
                    nst2 = e.IndexOf(vbCrLf, si)
                    ST = e.Substring(si, nst2 - si)
                    Nl = ST
                    si = si + ST.Length + 2
                    If Nl >= 0 Then

                        ReDim R.REB(Nl)
                        ReDim R.REB_C(Nl)
                        ReDim R.REB_S(Nl)
                        ReDim R.REB_Use(Nl)
                        ReDim R.REB_N(Nl)
                        ReDim R.REB_Ast(Nl)

                        For i = 0 To Nl
                            nst2 = e.IndexOf(DIVS, si)
                            ST = e.Substring(si, nst2 - si)
                            R.REB_Use(i) = ST
                            si = si + ST.Length + 1

                            nst2 = e.IndexOf(DIVS, si)
                            ST = e.Substring(si, nst2 - si)
                            R.REB(i).Name = ST
                            si = si + ST.Length + 1

                            nst2 = e.IndexOf(DIVS, si)
                            ST = e.Substring(si, nst2 - si)
                            R.REB(i).D = ST
                            si = si + ST.Length + 1

                            nst2 = e.IndexOf(DIVS, si)
                            ST = e.Substring(si, nst2 - si)
                            R.REB(i).Ast = ST
                            si = si + ST.Length + 1

                            nst2 = e.IndexOf(DIVS, si)
                            ST = e.Substring(si, nst2 - si)
                            R.REB_Ast(i) = ST
                            si = si + ST.Length + 1

                            nst2 = e.IndexOf(DIVS, si)
                            ST = e.Substring(si, nst2 - si)
                            R.REB_C(i) = ST
                            si = si + ST.Length + 1

                            nst2 = e.IndexOf(DIVS, si)
                            ST = e.Substring(si, nst2 - si)
                            R.REB_N(i) = ST
                            si = si + ST.Length + 1

                            nst2 = e.IndexOf(vbCrLf, si)
                            ST = e.Substring(si, nst2 - si)
                            R.REB_S(i) = ST
                            si = si + ST.Length + 2


                            ' Replace swaps every D or F in the name for GREEK_PHI, not only the
                            ' leading one, so "D16" becomes phi followed by 16.
                            If R.REB(i).Name.StartsWith("D") Then R.REB(i).Name = R.REB(i).Name.Replace("D", GREEK_PHI)
                            If R.REB(i).Name.StartsWith("F") Then R.REB(i).Name = R.REB(i).Name.Replace("F", GREEK_PHI)

                        Next

                    Else
                        ' A negative bar count falls back to the oldest-file defaults. If R.RL
                        ' holds no array, the Catch yields one bar.
                        Try
                            Nl = R.RL.GetUpperBound(0)
                        Catch ex As Exception
                            Nl = 0
                        End Try


                        ReDim R.REB(Nl)
                        ReDim R.REB_C(Nl)
                        ReDim R.REB_S(Nl)
                        ReDim R.REB_Use(Nl)
                        ReDim R.REB_N(Nl)
                        ReDim R.REB_Ast(Nl)
                        For i = 0 To Nl
                            R.REB_Use(i) = True
                            R.REB(i) = Wsec.Diaphragm(0).RSbot(0).R
                            R.REB_C(i) = Wsec.Diaphragm(0).RSbot(0).C

                            R.REB_N(i) = 1
                            If Wsec.Diaphragm(0).RSbot(0).N >= 1 Then
                                R.REB_S(i) = Math.Round(Wsec.Diaphragm(0).Bf / Wsec.Diaphragm(0).RSbot(0).N, 2)
                            Else
                                R.REB_S(i) = 12

                            End If
                            R.REB_Ast(i) = R.REB_N(i) * R.REB(i).Ast
                        Next
                    End If

                End If
            End If

            ' Concrete and steel material indices share one line from 8.08 and are 0 before it.
            If MyVER >= 8.08 Then
                nst2 = e.IndexOf(DIVS, si)
                ST = e.Substring(si, nst2 - si)
                R.ConcMatIndex = ST
                si = si + ST.Length + 1


                nst2 = e.IndexOf(vbCrLf, si)
                ST = e.Substring(si, nst2 - si)
                R.ConcSteelIndex = ST
                si = si + ST.Length + 2

            Else
                R.ConcMatIndex = 0
                R.ConcSteelIndex = 0
            End If

            If MyVER >= 9.051 Then


                nst2 = e.IndexOf(vbCrLf, si)
                ST = e.Substring(si, nst2 - si)
                R.Type = ST
                si = si + ST.Length + 2


            Else
                R.Type = 0
            End If


            Dim g1 As String
            Dim isGeneral As Boolean
            If MyVER >= 12.73 Then

                ' From here most fields go through GetTextToCharNew, given the cursor and the
                ' terminator after each field. From 12.73 the first field is the general-type
                ' flag, then WidthH, SpaceH, Sact and Spass; older files use 1 for each.
                g1 = GetTextToCharNew(e, si, DIVS)
                isGeneral = g1
                R.WidthH = GetTextToCharNew(e, si, DIVS)
                R.SpaceH = GetTextToCharNew(e, si, DIVS)
                R.Sact = GetTextToCharNew(e, si, DIVS)
                R.Spass = GetTextToCharNew(e, si, vbCrLf)

            Else
                isGeneral = False
                R.WidthH = 1
                R.SpaceH = 1
                R.Sact = 1
                R.Spass = 1

            End If

            ' Files from 18.14 on read GeneralType again from its own line further down, and that
            ' value wins.
            R.GeneralType = 0
            If isGeneral = True Then R.GeneralType = 1
            ' Cleared first so points left from an earlier use of R never survive a file that has
            ' none.
            R.UserPT.Clear()
            R.useUserPTS = False

            If MyVER >= 17.27 Then
                R.Name = GetTextToCharNew(e, si, vbCrLf)
                R.useUserPTS = GetTextToCharNew(e, si, vbCrLf)
                ' Unlike the earlier upper bounds, NN is a count: 2 reads two lines of X DIVS Y,
                ' and 0 or less reads nothing.
                Dim NN As Integer = GetTextToCharNew(e, si, vbCrLf)
                Dim G2 As Dpoint
                If NN >= 1 Then
                    For i = 0 To NN - 1

                        G2.X = GetTextToCharNew(e, si, DIVS)
                        G2.Y = GetTextToCharNew(e, si, vbCrLf)
                        R.UserPT.Add(G2)
                    Next


                End If
            End If


            Dim Ires As Integer
            Ires = MyI.UnitSystem


            Try
                ' One shrinkage layout per main bar, bar i spanning points i and i+1, so bar 0
                ' runs from (x(0), y(0)) to (x(1), y(1)). Cover goes in once as given and twice
                ' negated. With fewer than bars-plus-one points, the out-of-range index ends the
                ' loop via the Catch.
                ReDim Preserve R.REB_ShrX(R.REB.GetUpperBound(0))


                For i = 0 To R.REB_ShrX.GetUpperBound(0)

                    nst3 = i + 1

                    SetNormalLine_Reinforcement(R.REB(i), R.REB_Shrink, R.REB_ShrinkS, R.REB_ShrX(i).X, R.REB_ShrX(i).Y, R.x(i), R.x(nst3), R.y(i), R.y(nst3), R.REB_C(i), -R.REB_C(i), -R.REB_C(i), Ires, MyI)
                Next

            Catch ex As Exception

            End Try


            ' Bars filled from the Wall defaults pass through this too, not only those read from
            ' text.
            If R.REB IsNot Nothing Then
                For i = 0 To R.REB.GetUpperBound(0)
                    If R.REB(i).Name.StartsWith("D") Then R.REB(i).Name = R.REB(i).Name.Replace("D", GREEK_PHI)

                Next
                If R.REB_Shrink.Name.StartsWith("D") Then R.REB_Shrink.Name = R.REB_Shrink.Name.Replace("D", GREEK_PHI)

            End If
            If R.REB_Shrink.Name.StartsWith("F") Then R.REB_Shrink.Name = R.REB_Shrink.Name.Replace("F", GREEK_PHI)


            ' From 20.09 the cap flag, two heights and two lengths each take a line. Older files
            ' in a unit system above 1 get heights 2.5, L1 as R.B minus 3 (B 12 gives 9) and L2 of
            ' 4; other unit systems keep existing values.
            If MyVER >= 20.09 Then
                R.UseCap = GetTextToCharNew(e, si, vbCrLf)
                R.h1_cap = GetTextToCharNew(e, si, vbCrLf)
                R.h2_cap = GetTextToCharNew(e, si, vbCrLf)
                R.L1_cap = GetTextToCharNew(e, si, vbCrLf)
                R.L2_cap = GetTextToCharNew(e, si, vbCrLf)

            Else
                If MyI.UnitSystem > 1 Then
                    R.h1_cap = 2.5
                    R.h2_cap = 2.5
                    R.L1_cap = R.B - 3
                    R.L2_cap = 4
                End If
            End If

            ' Cope settings exist from 20.11; older files have no top cope and keep the angle and
            ' height as they were.
            If MyVER >= 20.11 Then

                R.CopeTop = GetTextToCharNew(e, si, vbCrLf)
                R.AngleCope = GetTextToCharNew(e, si, vbCrLf)
                R.Hcope = GetTextToCharNew(e, si, vbCrLf)

            Else
                R.CopeTop = False


            End If

            ' Read after the 20.x blocks despite its lower threshold, matching the record layout.
            ' A count line follows the abutment width; a negative count means no XML block.
            If MyVER >= 18.14 Then
                R.GeneralType = GetTextToCharNew(e, si, vbCrLf)
                R.PilesAreFixed = CBool(GetTextToCharNew(e, si, vbCrLf))
                R.AbutmentWidth = CDbl(GetTextToCharNew(e, si, vbCrLf))

                Dim Nlx As Integer = GetTextToCharNew(e, si, vbCrLf)
                If Nlx >= 0 Then
                    Dim lsi As Integer = si
                    ' XML starts three characters past the cursor and stops one character before
                    ' the dagger marker, or at the end of the closing FootingPiles tag when none
                    ' is found. Reading resumes two characters past that end: a marker at 500
                    ' gives XML up to index 498 and a cursor of 502.
                    lsi += 3
                    Dim ess As Integer
                    ess = IndexOfGetDaggerSymbol(e, lsi)
                    Dim lsi1 As Integer
                    If ess < 0 Then
                        ess = e.IndexOf("</FootingPiles>", si)
                        ess = ess + "</FootingPiles>".Length

                        lsi1 = ess

                    Else
                        lsi1 = ess - 1
                    End If
                    Dim xmlText As String = e.Substring(lsi, lsi1 - lsi)
                    R.readXMLString(xmlText)

                    si = ess + 2


                End If


            End If

            ' From 20.08 the two Quay counts and four Quay_T values come one per line. Older files
            ' in a unit system above 1 get external 1.2 and internal 1.
            If MyVER >= 20.08 Then

                R.Quay_Nx = GetTextToCharNew(e, si, vbCrLf)
                R.Quay_Ny = GetTextToCharNew(e, si, vbCrLf)

                R.Quay_TwallExternal = GetTextToCharNew(e, si, vbCrLf)
                R.Quay_TwallInternal = GetTextToCharNew(e, si, vbCrLf)
                R.Quay_Tceiling = GetTextToCharNew(e, si, vbCrLf)
                R.Quay_Tfloor = GetTextToCharNew(e, si, vbCrLf)

            Else
                If MyI.UnitSystem > 1 Then
                    R.Quay_TwallExternal = 1.2
                    R.Quay_TwallInternal = 1
                End If
            End If
            ' Cleared first so a file without zones, or with a negative count, leaves R with none.
            R.InfillZones.Clear()

            ' Same layout as the piles section, ended by the dagger marker or the closing
            ' InfillZones tag.
            If MyVER >= 20.07 Then
                Dim tmpNz As Integer = GetTextToCharNew(e, si, vbCrLf)
                If tmpNz >= 0 Then
                    Dim ess As Integer
                    Dim lsi As Integer = si
                    lsi += 3
                    ess = IndexOfGetDaggerSymbol(e, lsi)
                    Dim lsi1 As Integer
                    If ess < 0 Then
                        ess = e.IndexOf("</InfillZones>", si)
                        ess = ess + "</InfillZones>".Length

                        lsi1 = ess

                    Else
                        lsi1 = ess - 1
                    End If
                    Dim xmlText As String = e.Substring(lsi, lsi1 - lsi)
                    R.readXMLStringInfillZones(xmlText)
                    si = ess + 2
                End If
            End If
            ' Segment blocks follow the same pattern from 20.16, parsed into R.Blocks, which is
            ' emptied first.
            R.Blocks.Clear()
            If MyVER >= 20.16 Then
                Dim tmpNz As Integer = GetTextToCharNew(e, si, vbCrLf)
                If tmpNz >= 0 Then
                    Dim ess As Integer
                    Dim lsi As Integer = si
                    lsi += 3
                    ess = IndexOfGetDaggerSymbol(e, lsi)
                    Dim lsi1 As Integer
                    If ess < 0 Then
                        ess = e.IndexOf("</SegmentBlocks>", si)
                        ess = ess + "</SegmentBlocks>".Length

                        lsi1 = ess

                    Else
                        lsi1 = ess - 1
                    End If
                    Dim xmlText As String = e.Substring(lsi, lsi1 - lsi)
                    SegmentalBlock.readXMLStringSegmentBlocks(xmlText, R.Blocks)
                    si = ess + 2
                End If
            End If


            nst2 = nst2

        Catch ex As Exception

        End Try

        ' Returned even after a swallowed failure, pointing to where reading stopped.
        Return si
    End Function



End Module
