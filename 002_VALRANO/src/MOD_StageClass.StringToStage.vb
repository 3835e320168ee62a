' Reads one stage record out of a long text buffer and fills a Stage, plus a few DesignSection
' switches, field by field in the exact order the record was written. Each field runs up to either
' the separator DIVS or a CRLF, and the running index st is moved past the field and its delimiter
' before the next read. Nearly every group of fields is guarded by a file version test: newer
' files carry the field, and older ones get a fixed default or a value derived from other fields.
' Options that older formats stored as separate booleans are held in locals and collapsed near the
' end into single method codes. The returned index is where whatever follows the stage record
' begins.
Imports VALRANO.MODmain

Partial Module MOD_StageClass


    Partial Public Class Stage
        ''' <summary>
        ''' Parses from position nST in e and returns the index just past the last field consumed. S
        ''' receives most values. DS receives the three analysis switches and supplies wall
        ''' geometry, unit system and project info for defaults. MyVER is the version of the file
        ''' being read and is compared as a decimal, so 8.0741 sorts between 8.074 and 8.075. Values
        ''' are converted by implicit String-to-type assignment, so a token that cannot convert to
        ''' its target type throws and ends the parse.
        ''' </summary>
        Public Function StringToStage(ByRef e As String, ByVal nST As Integer, ByRef S As Stage, ByVal MyVER As Double,
                                      ByRef DIVS As String, ByRef DS As DesignSection) As Integer
            Dim n As Integer
            Dim tempS As String

            ' Running read position. Every step below must leave it on the first character of the
            ' next field, because the next read starts exactly there.
            Dim st As Integer
            Dim iFind As Integer
            ' Ltop through PassiveSlopeFlag hold options from older layouts. Lbot only sets
            ' TiebackSTRmode. The others are used only to derive Drive_PressureMethod,
            ' Resist_PressureMethod or RESIST_KP_EQUATION_DFR when the file predates those stored
            ' codes.
            Dim Ltop As Boolean
            Dim Lbot As Boolean
            Dim UseTwoStepEXCAV As Boolean
            Dim UseSpecialSurcharge As Boolean
            Dim AdaptiveFlag As Boolean
            Dim TipWedgeFlag As Boolean
            Dim FixedEarthFlag As Boolean
            Dim FreeEarthFlag As Boolean
            Dim IgnorePassiveFlag As Boolean
            Dim PassiveSlopeFlag As Boolean

            ' Index of the last character, passed to GetTextToChar as the upper bound of each
            ' search. An empty buffer gives -1.
            Dim L As Integer = e.Length - 1

            st = nST
            ' Files from 8.02 on open with a header: the stage name on its own line, then Ltop and
            ' mClay on the next line. Older files have no header, so the name becomes a single
            ' space, mClay 0.3 and Ltop False.
            If MyVER >= 8.02 Then
                tempS = GetTextToChar(e, st, L, vbCrLf, True)
                S.Name = tempS
                ' A CRLF-terminated field moves st by its length plus 2 and a DIVS-terminated
                ' field by its length plus 1. The plus 1 assumes DIVS is a single character.
                st = st + tempS.Length + 2

                tempS = GetTextToChar(e, st, L, DIVS, True)
                Ltop = tempS
                st = st + tempS.Length + 1

                tempS = GetTextToChar(e, st, L, vbCrLf, True)
                S.mClay = tempS
                st = st + tempS.Length + 2
            Else
                S.Name = " "
                S.mClay = 0.3
                Ltop = False
            End If
            ' Covers both branches: a stored zero or negative mClay ends at 0.3, the same value
            ' older files get.
            If S.mClay <= 0 Then
                S.mClay = 0.3
            End If


            ' From here through FlowNetIsCalculated the fields exist in every version. Each token
            ' is assigned to its typed target, and the step is computed from that target's
            ' ToString. The step therefore matches the stored token only when the file wrote the
            ' value with the same text, for example True or False for a Boolean.
            tempS = GetTextToChar(e, st, L, DIVS, True)
            S.Converge = tempS
            tempS = S.Converge.ToString
            st = st + tempS.Length + 1

            tempS = GetTextToChar(e, st, L, DIVS, True)
            DS.UseConventional = tempS
            tempS = DS.UseConventional.ToString
            st = st + tempS.Length + 1


            tempS = GetTextToChar(e, st, L, DIVS, True)
            DS.UseSprings = tempS
            tempS = DS.UseSprings.ToString
            st = st + tempS.Length + 1

            tempS = GetTextToChar(e, st, L, DIVS, True)
            DS.UseFE = tempS
            tempS = DS.UseFE.ToString
            st = st + tempS.Length + 1

            ' Ccton, Cksoil, CTank and CHtri are legacy driving-pressure options kept only in
            ' locals. They matter only when the file is older than 12.19 and Drive_PressureMethod
            ' has to be derived from them.
            Dim Ccton As Boolean = GetTextToChar(e, st, L, DIVS, True)
            tempS = Ccton.ToString
            st = st + tempS.Length + 1

            Dim Cksoil As Boolean = GetTextToChar(e, st, L, DIVS, True)
            tempS = Cksoil.ToString
            st = st + tempS.Length + 1

            Dim CTank As Boolean = GetTextToChar(e, st, L, DIVS, True)
            tempS = CTank.ToString
            st = st + tempS.Length + 1

            Dim CHtri As Boolean = GetTextToChar(e, st, L, DIVS, True)
            tempS = CHtri.ToString
            st = st + tempS.Length + 1

            ' Drive_Ka_Mult and Drive_Ka_Htri are stored directly on the stage in every version,
            ' between the legacy flags.
            S.Drive_Ka_Mult = GetTextToChar(e, st, L, DIVS, True)
            tempS = S.Drive_Ka_Mult.ToString
            st = st + tempS.Length + 1

            S.Drive_Ka_Htri = GetTextToChar(e, st, L, DIVS, True)
            tempS = S.Drive_Ka_Htri.ToString
            st = st + tempS.Length + 1

            ' CFret, CFloff, LOSR and Cfdown are the legacy resisting-side options. They are used
            ' only to derive Resist_PressureMethod for files older than 12.83.
            Dim CFret As Boolean = GetTextToChar(e, st, L, DIVS, True)
            tempS = CFret.ToString
            st = st + tempS.Length + 1

            Dim CFloff As Boolean = GetTextToChar(e, st, L, DIVS, True)
            tempS = CFloff.ToString
            st = st + tempS.Length + 1

            Dim LOSR As Boolean = GetTextToChar(e, st, L, DIVS, True)
            tempS = LOSR.ToString
            st = st + tempS.Length + 1

            S.Resist_Ko_M = GetTextToChar(e, st, L, DIVS, True)
            tempS = S.Resist_Ko_M.ToString
            st = st + tempS.Length + 1

            Dim Cfdown As Boolean = GetTextToChar(e, st, L, DIVS, True)
            tempS = Cfdown.ToString
            st = st + tempS.Length + 1

            S.Resist_KpDIV = GetTextToChar(e, st, L, DIVS, True)
            tempS = S.Resist_KpDIV.ToString
            st = st + tempS.Length + 1

            S.UseWallFRA = GetTextToChar(e, st, L, DIVS, True)
            tempS = S.UseWallFRA.ToString
            st = st + tempS.Length + 1

            S.UseWallFRP = GetTextToChar(e, st, L, DIVS, True)
            tempS = S.UseWallFRP.ToString
            st = st + tempS.Length + 1

            S.FreeEarth = GetTextToChar(e, st, L, DIVS, True)
            tempS = S.FreeEarth.ToString
            st = st + tempS.Length + 1

            S.FixedEarth = GetTextToChar(e, st, L, DIVS, True)
            tempS = S.FixedEarth.ToString
            st = st + tempS.Length + 1

            S.Multi_Auto = GetTextToChar(e, st, L, DIVS, True)
            tempS = S.Multi_Auto.ToString
            st = st + tempS.Length + 1

            S.Multi_Fixed = GetTextToChar(e, st, L, DIVS, True)
            tempS = S.Multi_Fixed.ToString
            st = st + tempS.Length + 1

            S.Mutli_PreviousDx = GetTextToChar(e, st, L, DIVS, True)
            tempS = S.Mutli_PreviousDx.ToString
            st = st + tempS.Length + 1

            S.UseWallAxial = GetTextToChar(e, st, L, DIVS, True)
            tempS = S.UseWallAxial.ToString
            st = st + tempS.Length + 1

            S.UseWallFS = GetTextToChar(e, st, L, DIVS, True)
            tempS = S.UseWallFS.ToString
            st = st + tempS.Length + 1

            S.FS_STR_Wall = GetTextToChar(e, st, L, DIVS, True)
            tempS = S.FS_STR_Wall.ToString
            st = st + tempS.Length + 1

            ' Versions above 2 insert two factor-of-safety switches here, and 5.1 and later add
            ' one more. An older file goes straight on to HasFailed, so the same position holds
            ' different fields depending on MyVER.
            If MyVER > 2 Then
                S.Use_FS_PAS = GetTextToChar(e, st, L, DIVS, True)
                tempS = S.Use_FS_PAS.ToString
                st = st + tempS.Length + 1

                S.Use_FS_ROT = GetTextToChar(e, st, L, DIVS, True)
                tempS = S.Use_FS_ROT.ToString
                st = st + tempS.Length + 1

            End If
            If MyVER >= 5.1 Then
                S.Use_FS_Embed = GetTextToChar(e, st, L, DIVS, True)
                tempS = S.Use_FS_Embed.ToString
                st = st + tempS.Length + 1
            End If
            S.HasFailed = GetTextToChar(e, st, L, DIVS, True)
            tempS = S.HasFailed.ToString
            st = st + tempS.Length + 1

            S.ReqToe = GetTextToChar(e, st, L, DIVS, True)
            tempS = S.ReqToe.ToString
            st = st + tempS.Length + 1

            ' FlowNetIsCalculated closes the first line of the record, so it is read up to CRLF
            ' and the step is its length plus 2.
            S.FlowNetIsCalculated = GetTextToChar(e, st, L, vbCrLf, True)
            tempS = S.FlowNetIsCalculated.ToString
            st = st + tempS.Length + 2

            ' From 4.0 a short line follows with the bottom triangle height and the distribution
            ' flag.
            If MyVER >= 4.0 Then
                tempS = GetTextToChar(e, st, L, DIVS, True)
                S.Drive_Ka_HtriBot = tempS
                st = st + tempS.Length + 1

                tempS = GetTextToChar(e, st, L, vbCrLf, True)
                S.Multi_DistributeF = tempS
                st = st + tempS.Length + 2
            End If

            If MyVER >= 4.1 Then
                Dim D As Double
                Dim tDATE As DateTime
                tempS = GetTextToChar(e, st, L, DIVS, True)
                ' Dates are stored as OLE Automation day numbers. CDbl followed by
                ' DateTime.FromOADate turns the text back into a DateTime. The step uses the raw
                ' token, so it does not depend on how a date would be formatted.
                D = CDbl(tempS)
                tDATE = DateTime.FromOADate(D)
                S.Stage_StartDate = tDATE
                st = st + tempS.Length + 1

                tempS = GetTextToChar(e, st, L, DIVS, True)
                D = CDbl(tempS)
                tDATE = DateTime.FromOADate(D)
                S.Stage_EndDate = tDATE
                st = st + tempS.Length + 1

                tempS = GetTextToChar(e, st, L, DIVS, True)
                S.Stage_Overlap = tempS
                st = st + tempS.Length + 1

                ' Stage_Duration ends the schedule line, and UseCost sits on a line of its own.
                tempS = GetTextToChar(e, st, L, vbCrLf, True)
                S.Stage_Duration = tempS
                st = st + tempS.Length + 2

                tempS = GetTextToChar(e, st, L, vbCrLf, True)
                S.UseCost = tempS
                st = st + tempS.Length + 2
            End If
            ' From 4.3 a six-field seismic line follows, ending in EQ_Use.
            If MyVER >= 4.3 Then
                tempS = GetTextToChar(e, st, L, DIVS, True)
                S.EQ_ax = tempS
                st = st + tempS.Length + 1

                tempS = GetTextToChar(e, st, L, DIVS, True)
                S.EQ_ay = tempS
                st = st + tempS.Length + 1

                tempS = GetTextToChar(e, st, L, DIVS, True)
                S.EQ_CodeIndex = tempS
                st = st + tempS.Length + 1

                tempS = GetTextToChar(e, st, L, DIVS, True)
                S.EQ_Method = tempS
                st = st + tempS.Length + 1
                ' A method code of 1 read from the file is held as 5, so a stage loaded here never
                ' keeps 1 in EQ_Method.
                If S.EQ_Method = 1 Then
                    S.EQ_Method = 5
                End If

                tempS = GetTextToChar(e, st, L, DIVS, True)
                S.EQ_B = tempS
                st = st + tempS.Length + 1

                tempS = GetTextToChar(e, st, L, vbCrLf, True)
                S.EQ_Use = tempS
                st = st + tempS.Length + 2
            End If

            ' The 5.12 field is read before the 5.11 pair because that is its order in the record.
            ' All blocks follow write order, not version order, and moving one would shift every
            ' later field.
            If MyVER >= 5.12 Then
                tempS = GetTextToChar(e, st, L, vbCrLf, True)
                S.EQ_Hexc = tempS
                st = st + tempS.Length + 2

            End If
            If MyVER >= 5.11 Then
                tempS = GetTextToChar(e, st, L, DIVS, True)
                S.Clough_Calculate = tempS
                st = st + tempS.Length + 1

                tempS = GetTextToChar(e, st, L, vbCrLf, True)
                S.Calculate_BasalFS = tempS
                st = st + tempS.Length + 2
            End If

            ' Left surface. The first line holds the last point index, not the point count, so a
            ' stored 3 is followed by four lines of X DIVS Y. A stored -1 gives an empty array and
            ' no point lines are read.
            iFind = GetTextToChar(e, st, L, vbCrLf, True)
            ' The step comes from the number re-printed, so a count line "3" advances st by 1 plus
            ' 2.
            tempS = iFind.ToString
            st = st + tempS.Length + 2

            ReDim Preserve S.SurfaceL(iFind)
            For n = 0 To iFind
                S.SurfaceL(n).X = CDbl(GetTextToChar(e, st, L, DIVS, True))
                tempS = S.SurfaceL(n).X.ToString
                st = st + tempS.Length + 1

                S.SurfaceL(n).Y = CDbl(GetTextToChar(e, st, L, vbCrLf, True))
                tempS = S.SurfaceL(n).Y.ToString
                st = st + tempS.Length + 2
            Next

            iFind = GetTextToChar(e, st, L, vbCrLf, True)
            tempS = iFind.ToString
            st = st + tempS.Length + 2

            ' The right surface uses the same last-index line followed by X DIVS Y point lines.
            ReDim Preserve S.SurfaceR(iFind)
            For n = 0 To iFind
                S.SurfaceR(n).X = CDbl(GetTextToChar(e, st, L, DIVS, True))
                tempS = S.SurfaceR(n).X.ToString
                st = st + tempS.Length + 1

                S.SurfaceR(n).Y = CDbl(GetTextToChar(e, st, L, vbCrLf, True))
                tempS = S.SurfaceR(n).Y.ToString
                st = st + tempS.Length + 2
            Next
            ' Auto-schedule flag, on its own line from 4.2.
            If MyVER >= 4.2 Then
                tempS = GetTextToChar(e, st, L, vbCrLf, True)
                S.UseAutoSchedule = tempS
                st = st + tempS.Length + 2
            End If
            ' The 4.5 block spans two lines. UseTwoStepEXCAV and UseSpecialSurcharge are kept only
            ' for the later Drive_PressureMethod derivation. The last two fields are read only to
            ' move st, and their values are dropped.
            If MyVER >= 4.5 Then
                tempS = GetTextToChar(e, st, L, DIVS, True)
                UseTwoStepEXCAV = tempS
                st = st + tempS.Length + 1

                tempS = GetTextToChar(e, st, L, DIVS, True)
                S.Drive_TwoStep_RM1 = tempS
                st = st + tempS.Length + 1

                tempS = GetTextToChar(e, st, L, vbCrLf, True)
                S.Drive_TwoStep_RM2 = tempS
                st = st + tempS.Length + 2

                tempS = GetTextToChar(e, st, L, DIVS, True)
                UseSpecialSurcharge = tempS
                st = st + tempS.Length + 1

                tempS = GetTextToChar(e, st, L, DIVS, True)
                st = st + tempS.Length + 1

                tempS = GetTextToChar(e, st, L, vbCrLf, True)
                st = st + tempS.Length + 2
            End If
            ' This 11.13 field sits between the 4.5 and 4.6 blocks because that is where it
            ' appears in the record. No step follows GetTextToCharNew calls, so from here on the
            ' parse relies on that helper moving st past the field and its delimiter itself.
            If MyVER >= 11.13 Then
                S.DriveType_PressuresBelowGrade = GetTextToCharNew(e, st, vbCrLf)
            End If
            ' Driving pressure profile: a last-index line, then pairs of elevation Y and pressure
            ' P, one pair per line.
            If MyVER >= 4.6 Then
                tempS = GetTextToChar(e, st, L, vbCrLf, True)
                iFind = tempS
                st = st + tempS.Length + 2

                ReDim Preserve S.DR_PRESS.Y(iFind)
                ReDim Preserve S.DR_PRESS.P(iFind)

                For n = 0 To iFind
                    tempS = GetTextToChar(e, st, L, DIVS, True)
                    S.DR_PRESS.Y(n) = tempS
                    st = st + tempS.Length + 1

                    tempS = GetTextToChar(e, st, L, vbCrLf, True)
                    S.DR_PRESS.P(n) = tempS
                    st = st + tempS.Length + 2
                Next
            Else
                ' Older files get a two-point profile from the top of the first staging's wall
                ' down to its top minus its length. For example, Top 10 and L 25 give Y values 10
                ' and -15. P is only resized, not filled. DS.Staging must already hold element 0
                ' with its wall.
                ReDim Preserve S.DR_PRESS.Y(1)
                ReDim Preserve S.DR_PRESS.P(1)
                S.DR_PRESS.Y(0) = DS.Staging(0).MyWall.Top
                S.DR_PRESS.Y(1) = DS.Staging(0).MyWall.Top - DS.Staging(0).MyWall.L

            End If
            ' Undrained analysis flag from 6, then from 6.12 a line with soil code use, index and
            ' case.
            If MyVER >= 6 Then
                tempS = GetTextToChar(e, st, L, vbCrLf, True)
                S.UndrainedAnalysis = tempS
                st = st + tempS.Length + 2
            End If
            If MyVER >= 6.12 Then
                tempS = GetTextToChar(e, st, L, DIVS, True)
                S.SoilCode_Use = tempS
                st = st + tempS.Length + 1

                tempS = GetTextToChar(e, st, L, DIVS, True)
                S.SoilCode_Index = tempS
                st = st + tempS.Length + 1

                tempS = GetTextToChar(e, st, L, vbCrLf, True)
                S.SoilCode_Case = tempS
                st = st + tempS.Length + 2
            End If
            ' Clough_Factors is read before the 7.01 settlement block because it comes first in
            ' the record.
            If MyVER >= 8.0741 Then
                tempS = GetTextToChar(e, st, L, DIVS, True)
                S.Clough_Factors = tempS
                st = st + tempS.Length + 1
            End If
            ' From 7.01 the six settlement settings fill one line, ending with
            ' SETTL_Spring_Clough.
            If MyVER >= 7.01 Then
                tempS = GetTextToChar(e, st, L, DIVS, True)
                S.SETTL_Calc = tempS
                st = st + tempS.Length + 1

                tempS = GetTextToChar(e, st, L, DIVS, True)
                S.SETTL_DcminF = tempS
                st = st + tempS.Length + 1

                tempS = GetTextToChar(e, st, L, DIVS, True)
                S.SETTL_DsF = tempS
                st = st + tempS.Length + 1

                tempS = GetTextToChar(e, st, L, DIVS, True)
                S.SETTL_nD = tempS
                st = st + tempS.Length + 1

                tempS = GetTextToChar(e, st, L, DIVS, True)
                S.SETTL_iFP = tempS
                st = st + tempS.Length + 1

                tempS = GetTextToChar(e, st, L, vbCrLf, True)
                S.SETTL_Spring_Clough = tempS
                st = st + tempS.Length + 2
            Else
                ' Files before 7.01 get the standard settlement defaults, and Clough_Factors is
                ' cleared.
                S.SETTL_Calc = True
                S.SETTL_DcminF = 0.35
                S.SETTL_DsF = 1.35
                S.SETTL_nD = 20
                S.SETTL_iFP = 4.5
                S.SETTL_Spring_Clough = False
                S.Clough_Factors = False
            End If
            ' Files up to 8.072 have their settlement settings reset to the same defaults even
            ' after the 7.01 block read them. Stored values from 7.01 through 8.072 are therefore
            ' consumed only to keep st aligned.
            If MyVER <= 8.072 Then
                S.SETTL_Calc = True
                S.SETTL_DcminF = 0.35
                S.SETTL_DsF = 1.35
                S.SETTL_nD = 20
                S.SETTL_iFP = 4.5
                S.SETTL_Spring_Clough = False
            End If

            ' A missing permanent-supports flag means False.
            If MyVER >= 9.055 Then
                tempS = GetTextToChar(e, st, L, vbCrLf, True)
                S.SETTL_SupportsArePermanent = tempS
                st = st + tempS.Length + 2
            Else
                S.SETTL_SupportsArePermanent = False
            End If


            ' The left-side profile uses the same layout as the driving profile, a last-index line
            ' followed by Y DIVS P lines. Before 7.01 it gets the same two-point wall-top-to-base
            ' default.
            If MyVER >= 7.01 Then
                tempS = GetTextToChar(e, st, L, vbCrLf, True)
                iFind = tempS
                st = st + tempS.Length + 2

                ReDim Preserve S.UPRESSL.Y(iFind)
                ReDim Preserve S.UPRESSL.P(iFind)

                For n = 0 To iFind
                    tempS = GetTextToChar(e, st, L, DIVS, True)
                    S.UPRESSL.Y(n) = tempS
                    st = st + tempS.Length + 1

                    tempS = GetTextToChar(e, st, L, vbCrLf, True)
                    S.UPRESSL.P(n) = tempS
                    st = st + tempS.Length + 2
                Next
            Else
                ReDim Preserve S.UPRESSL.Y(1)
                ReDim Preserve S.UPRESSL.P(1)
                S.UPRESSL.Y(0) = DS.Staging(0).MyWall.Top
                S.UPRESSL.Y(1) = DS.Staging(0).MyWall.Top - DS.Staging(0).MyWall.L
            End If

            ' The right-side profile has an identical layout and an identical two-point default.
            If MyVER >= 7.01 Then
                tempS = GetTextToChar(e, st, L, vbCrLf, True)
                iFind = tempS
                st = st + tempS.Length + 2

                ReDim Preserve S.UPRESSR.Y(iFind)
                ReDim Preserve S.UPRESSR.P(iFind)

                For n = 0 To iFind
                    tempS = GetTextToChar(e, st, L, DIVS, True)
                    S.UPRESSR.Y(n) = tempS
                    st = st + tempS.Length + 1

                    tempS = GetTextToChar(e, st, L, vbCrLf, True)
                    S.UPRESSR.P(n) = tempS
                    st = st + tempS.Length + 2
                Next
            Else
                ReDim Preserve S.UPRESSR.Y(1)
                ReDim Preserve S.UPRESSR.P(1)
                S.UPRESSR.Y(0) = DS.Staging(0).MyWall.Top
                S.UPRESSR.Y(1) = DS.Staging(0).MyWall.Top - DS.Staging(0).MyWall.L
            End If
            ' Five seismic values on one line from 7.02. Older files get 0 for all five.
            If MyVER >= 7.02 Then
                tempS = GetTextToChar(e, st, L, DIVS, True)
                S.EQ_Ru = tempS
                st = st + tempS.Length + 1

                tempS = GetTextToChar(e, st, L, DIVS, True)
                S.EQ_Ubot = tempS
                st = st + tempS.Length + 1

                tempS = GetTextToChar(e, st, L, DIVS, True)
                S.EQ_Utop = tempS
                st = st + tempS.Length + 1

                tempS = GetTextToChar(e, st, L, DIVS, True)
                S.EQ_Zbot = tempS
                st = st + tempS.Length + 1

                tempS = GetTextToChar(e, st, L, vbCrLf, True)
                S.EQ_Ztop = tempS
                st = st + tempS.Length + 2
            Else
                S.EQ_Ru = 0R
                S.EQ_Ubot = 0R
                S.EQ_Utop = 0R
                S.EQ_Zbot = 0R
                S.EQ_Ztop = 0R

            End If
            ' The strip option and its angle come from 7.03. Older files get False and 45, and the
            ' strip flag may still be forced on later for files up to 8.145.
            If MyVER >= 7.03 Then
                tempS = GetTextToChar(e, st, L, DIVS, True)
                S.STRIP_UseParatie = tempS
                st = st + tempS.Length + 1

                tempS = GetTextToChar(e, st, L, vbCrLf, True)
                S.STRIP_BETA = tempS
                st = st + tempS.Length + 2
            Else
                S.STRIP_UseParatie = False
                S.STRIP_BETA = 45
            End If


            ' Before 7.1, one code slot is created and marked True. From 7.1 the flag is followed
            ' by a last-index line and then one line per code. Each line's value goes into both
            ' Mult_Codes and Mult_CodesIsIncluded.
            If MyVER < 7.1 Then
                S.UseMultipleCodes = False
                ReDim S.Mult_Codes(0)
                S.Mult_Codes(0) = True
            Else
                tempS = GetTextToChar(e, st, L, DIVS, True)
                S.UseMultipleCodes = tempS
                st = st + tempS.Length + 1

                tempS = GetTextToChar(e, st, L, vbCrLf, True)
                iFind = tempS
                st = st + tempS.Length + 2

                ReDim S.Mult_Codes(iFind)
                ReDim S.Mult_CodesIsIncluded(iFind)
                For n = 0 To iFind
                    tempS = GetTextToChar(e, st, L, vbCrLf, True)
                    S.Mult_Codes(n) = tempS
                    S.Mult_CodesIsIncluded(n) = tempS
                    st = st + tempS.Length + 2
                Next

                ' With a single code slot that is False, the multiple-codes option is switched
                ' off. With iFind 0 and Mult_Codes(0) True, it stays on.
                If iFind = 0 And S.UseMultipleCodes = True Then
                    If S.Mult_Codes(0) = False Then
                        S.UseMultipleCodes = False
                    End If
                End If

            End If
            ' When Enable2008Parameters is False, these three features are switched off after
            ' their tokens were consumed, so the read position is unaffected.
            If Enable2008Parameters = False Then
                S.SETTL_Calc = False
                S.Clough_Factors = False
                S.UseMultipleCodes = False
            End If

            ' Elastic-load setting from 8.064. It is otherwise 2, and a stored zero or negative
            ' value also becomes 2.
            If MyVER >= 8.064 Then
                tempS = GetTextToChar(e, st, L, vbCrLf, True)
                S.mElasticLoads = tempS
                st = st + tempS.Length + 2

            Else
                S.mElasticLoads = 2
            End If
            If S.mElasticLoads <= 0 Then
                S.mElasticLoads = 2
            End If

            If MyVER >= 8.092 Then
                tempS = GetTextToChar(e, st, L, DIVS, True)
                S.Use_Zcut = tempS
                st = st + tempS.Length + 1

                tempS = GetTextToChar(e, st, L, vbCrLf, True)
                S.Zcut = tempS
                st = st + tempS.Length + 2
            Else
                S.Use_Zcut = False
                S.Zcut = 0R
            End If

            ' TipWedgeFlag is a legacy option used only to derive RESIST_KP_EQUATION_DFR for files
            ' before 17.1.
            If MyVER >= 8.093 Then
                tempS = GetTextToChar(e, st, L, vbCrLf, True)
                TipWedgeFlag = tempS
                st = st + tempS.Length + 2

            Else
                TipWedgeFlag = False
            End If


            ' From 8.095 fields are cut directly with IndexOf and Substring, and the step uses the
            ' raw token length, so it no longer depends on how the value would print. If a
            ' delimiter is missing, IndexOf returns -1 and Substring throws, ending the parse.
            If MyVER >= 8.095 Then
                tempS = GetTextToChar(e, st, L, vbCrLf, True)
                S.EQ_UseCodeAx = tempS
                st = st + tempS.Length + 2

                tempS = GetTextToChar(e, st, L, vbCrLf, True)
                FixedEarthFlag = tempS
                st = st + tempS.Length + 2

                ' EQ_AutoDisplacement through EQ_Fo share one DIVS-separated line that EQ_vMax
                ' closes with CRLF.
                iFind = e.IndexOf(DIVS, st)
                tempS = e.Substring(st, iFind - st)
                S.EQ_AutoDisplacement = tempS
                st = st + tempS.Length + 1

                iFind = e.IndexOf(DIVS, st)
                tempS = e.Substring(st, iFind - st)
                S.EQ_aHbase = tempS
                st = st + tempS.Length + 1

                iFind = e.IndexOf(DIVS, st)
                tempS = e.Substring(st, iFind - st)
                S.EQ_S = tempS
                st = st + tempS.Length + 1

                iFind = e.IndexOf(DIVS, st)
                tempS = e.Substring(st, iFind - st)
                S.EQ_R = tempS
                st = st + tempS.Length + 1

                iFind = e.IndexOf(DIVS, st)
                tempS = e.Substring(st, iFind - st)
                S.EQ_Gamma = tempS
                st = st + tempS.Length + 1

                iFind = e.IndexOf(DIVS, st)
                tempS = e.Substring(st, iFind - st)
                S.EQ_kH = tempS
                st = st + tempS.Length + 1

                iFind = e.IndexOf(DIVS, st)
                tempS = e.Substring(st, iFind - st)
                S.EQ_Kv_UH = tempS
                st = st + tempS.Length + 1

                iFind = e.IndexOf(DIVS, st)
                tempS = e.Substring(st, iFind - st)
                S.EQ_Kv_DH = tempS
                st = st + tempS.Length + 1

                iFind = e.IndexOf(DIVS, st)
                tempS = e.Substring(st, iFind - st)
                S.EQ_ZS = tempS
                st = st + tempS.Length + 1

                iFind = e.IndexOf(DIVS, st)
                tempS = e.Substring(st, iFind - st)
                S.EQ_DXallowDes = tempS
                st = st + tempS.Length + 1

                iFind = e.IndexOf(DIVS, st)
                tempS = e.Substring(st, iFind - st)
                S.EQ_VmaxByAmax = tempS
                st = st + tempS.Length + 1

                iFind = e.IndexOf(DIVS, st)
                tempS = e.Substring(st, iFind - st)
                S.EQ_aMax = tempS
                st = st + tempS.Length + 1

                iFind = e.IndexOf(DIVS, st)
                tempS = e.Substring(st, iFind - st)
                S.EQ_Tc = tempS
                st = st + tempS.Length + 1

                iFind = e.IndexOf(DIVS, st)
                tempS = e.Substring(st, iFind - st)
                S.EQ_Fo = tempS
                st = st + tempS.Length + 1

                iFind = e.IndexOf(vbCrLf, st)
                tempS = e.Substring(st, iFind - st)
                S.EQ_vMax = tempS
                st = st + tempS.Length + 2

            Else
                ' Older files get neutral seismic values: S, R and Gamma of 1, and everything else
                ' 0 or False.
                S.EQ_UseCodeAx = False
                FixedEarthFlag = False
                S.EQ_AutoDisplacement = False
                S.EQ_aHbase = 0
                S.EQ_S = 1
                S.EQ_R = 1
                S.EQ_Gamma = 1
                S.EQ_kH = 0
                S.EQ_Kv_UH = 0
                S.EQ_Kv_DH = 0
                S.EQ_ZS = 0
                S.EQ_DXallowDes = 0
                S.EQ_VmaxByAmax = 0
                S.EQ_aMax = 0
                S.EQ_Tc = 0
                S.EQ_Fo = 0
                S.EQ_vMax = 0
            End If
            If MyVER >= 8.096 Then
                iFind = e.IndexOf(vbCrLf, st)
                tempS = e.Substring(st, iFind - st)
                S.EQ_SoilType = tempS
                st = st + tempS.Length + 2
            Else
                ' Besides the soil type default, files before 8.096 have EQ_CodeIndex reset to 0,
                ' overriding the value read in the 4.3 block.
                S.EQ_CodeIndex = 0
                S.EQ_SoilType = "None"
            End If
            If MyVER >= 8.097 Then
                iFind = e.IndexOf(vbCrLf, st)
                tempS = e.Substring(st, iFind - st)
                S.EQ_St = tempS
                st = st + tempS.Length + 2
            Else
                S.EQ_St = 1
            End If

            ' Net water force method and the 50 percent stiffness limit each take one line and
            ' default to True when absent.
            If MyVER >= 8.103 Then
                iFind = e.IndexOf(vbCrLf, st)
                tempS = e.Substring(st, iFind - st)
                S.UseNetWaterForceMethod = tempS
                st = st + tempS.Length + 2
            Else
                S.UseNetWaterForceMethod = True
            End If
            If MyVER >= 8.104 Then
                iFind = e.IndexOf(vbCrLf, st)
                tempS = e.Substring(st, iFind - st)
                S.Use50PerCentLimitStiffProfiles = tempS
                st = st + tempS.Length + 2
            Else
                S.Use50PerCentLimitStiffProfiles = True
            End If


            ' The 8.107 block spans two lines: rigidity and three factors plus EQ_ITA_Us on the
            ' first, and wall inertia and custom height on the second.
            If MyVER >= 8.107 Then
                iFind = e.IndexOf(DIVS, st)
                tempS = e.Substring(st, iFind - st)
                S.EQ_WallIsRigid = tempS
                st = st + tempS.Length + 1

                iFind = e.IndexOf(DIVS, st)
                tempS = e.Substring(st, iFind - st)
                S.EQ_Rmethod = tempS
                st = st + tempS.Length + 1

                iFind = e.IndexOf(DIVS, st)
                tempS = e.Substring(st, iFind - st)
                S.EQ_ITA_alpha = tempS
                st = st + tempS.Length + 1

                iFind = e.IndexOf(DIVS, st)
                tempS = e.Substring(st, iFind - st)
                S.EQ_ITA_beta = tempS
                st = st + tempS.Length + 1

                iFind = e.IndexOf(vbCrLf, st)
                tempS = e.Substring(st, iFind - st)
                S.EQ_ITA_Us = tempS
                st = st + tempS.Length + 2

                iFind = e.IndexOf(DIVS, st)
                tempS = e.Substring(st, iFind - st)
                S.EQ_UseWallInertia = tempS
                st = st + tempS.Length + 1

                iFind = e.IndexOf(DIVS, st)
                tempS = e.Substring(st, iFind - st)
                S.EQ_UseCustomHwall = tempS
                st = st + tempS.Length + 1

                iFind = e.IndexOf(vbCrLf, st)
                tempS = e.Substring(st, iFind - st)
                S.EQ_Hwall = tempS
                st = st + tempS.Length + 2
            Else
                S.EQ_WallIsRigid = False


                S.EQ_Rmethod = 0
                S.EQ_ITA_alpha = 0
                S.EQ_ITA_beta = 0
                S.EQ_ITA_Us = 0
                S.EQ_UseWallInertia = False
                S.EQ_UseCustomHwall = False
                S.EQ_Hwall = 1

            End If


            ' A stage from before 8.109 is included in the report by default.
            If MyVER >= 8.109 Then
                iFind = e.IndexOf(vbCrLf, st)
                tempS = e.Substring(st, iFind - st)
                S.IncludeInReport = tempS
                st = st + tempS.Length + 2
            Else
                S.IncludeInReport = True
            End If


            ' User tieback factor of safety switch and value from 8.112. The value otherwise
            ' defaults to 2.
            If MyVER >= 8.112 Then
                iFind = e.IndexOf(DIVS, st)
                tempS = e.Substring(st, iFind - st)
                S.Use_UserTiebackGEOFS = tempS
                st = st + tempS.Length + 1

                iFind = e.IndexOf(vbCrLf, st)
                tempS = e.Substring(st, iFind - st)
                S.FS_TiebackGEO = tempS
                st = st + tempS.Length + 2
            Else
                S.Use_UserTiebackGEOFS = False
                S.FS_TiebackGEO = 2
            End If

            ' From 8.123 one line carries the elasticity option and the passive pressure cap with
            ' its on/off switch.
            If MyVER >= 8.123 Then
                iFind = e.IndexOf(DIVS, st)
                tempS = e.Substring(st, iFind - st)
                S.UseElasticityRigidityEquations = tempS
                st = st + tempS.Length + 1

                iFind = e.IndexOf(DIVS, st)
                tempS = e.Substring(st, iFind - st)
                S.UseMaxPassivePressure = tempS
                st = st + tempS.Length + 1

                iFind = e.IndexOf(vbCrLf, st)
                tempS = e.Substring(st, iFind - st)
                S.PassiveMaxPressure = tempS
                st = st + tempS.Length + 2
            Else
                S.UseElasticityRigidityEquations = False
                S.UseMaxPassivePressure = False
                ' The cap default is 3 for unit system 1. Other systems start from 150 and scale
                ' it by the ratio of UnitConvert(1).S to the entry for their own system. For unit
                ' system 2 both indices are 1, the ratio is 1 and the cap stays 150.
                If DS.ProjectInfo.UnitSystem = 1 Then
                    S.PassiveMaxPressure = 3
                Else
                    S.PassiveMaxPressure = 150
                    Try
                        S.PassiveMaxPressure *= (UnitConvert(1).S / UnitConvert(DS.ProjectInfo.UnitSystem - 1).S)
                    Catch ex As Exception
                        S.PassiveMaxPressure = 150
                    End Try
                End If
            End If

            ' A missing EQ_kFlag is held as -1.
            If MyVER >= 8.124 Then
                iFind = e.IndexOf(vbCrLf, st)
                tempS = e.Substring(st, iFind - st)
                S.EQ_kFlag = tempS
                st = st + tempS.Length + 2
            Else
                S.EQ_kFlag = -1
            End If

            If MyVER >= 8.129 Then
                tempS = GetTextToChar(e, st, L, vbCrLf, True)
                S.PARATIE_UseConventionalFS = tempS
                st = st + tempS.Length + 2
            Else
                S.PARATIE_UseConventionalFS = False
            End If
            ' Whatever the 8.129 field held, PARATIE_UseConventionalFS ends False. The read above
            ' still consumes its line.
            S.PARATIE_UseConventionalFS = False

            ' Three settlement ratios on one line from 8.135. Older files get 1, 0.85 and 1.1.
            If MyVER >= 8.135 Then
                iFind = e.IndexOf(DIVS, st)
                tempS = e.Substring(st, iFind - st)
                S.SETTL_RAT_CANT = tempS
                st = st + tempS.Length + 1

                iFind = e.IndexOf(DIVS, st)
                tempS = e.Substring(st, iFind - st)
                S.SETTL_RAT_SUP_INPLACE = tempS
                st = st + tempS.Length + 1

                iFind = e.IndexOf(vbCrLf, st)
                tempS = e.Substring(st, iFind - st)
                S.SETTL_RAT_SUP_REMOVED = tempS
                st = st + tempS.Length + 2
            Else
                S.SETTL_RAT_CANT = 1
                S.SETTL_RAT_SUP_INPLACE = 0.85
                S.SETTL_RAT_SUP_REMOVED = 1.1
            End If

            If MyVER >= 8.138 Then
                iFind = e.IndexOf(vbCrLf, st)
                tempS = e.Substring(st, iFind - st)
                S.UseLongTermConditions = tempS
                st = st + tempS.Length + 2
            Else
                S.UseLongTermConditions = False
            End If


            ' FreeEarthFlag, like FixedEarthFlag, is kept only to derive RESIST_KP_EQUATION_DFR
            ' for files before 17.1.
            If MyVER >= 8.139 Then
                iFind = e.IndexOf(vbCrLf, st)
                tempS = e.Substring(st, iFind - st)
                FreeEarthFlag = tempS
                st = st + tempS.Length + 2
            Else
                FreeEarthFlag = False
            End If

            If MyVER >= 8.143 Then
                iFind = e.IndexOf(vbCrLf, st)
                tempS = e.Substring(st, iFind - st)
                S.WedgeSettings.UseWedgeOptimization = tempS
                st = st + tempS.Length + 2
            Else
                S.WedgeSettings.UseWedgeOptimization = True
            End If
            ' Both wall-adhesion options share one line from 8.145 and otherwise default to False.
            If MyVER >= 8.145 Then
                iFind = e.IndexOf(DIVS, st)
                tempS = e.Substring(st, iFind - st)
                S.UseWallKaC = tempS
                st = st + tempS.Length + 1

                iFind = e.IndexOf(vbCrLf, st)
                tempS = e.Substring(st, iFind - st)
                S.UseWallKpC = tempS
                st = st + tempS.Length + 2
            Else
                S.UseWallKaC = False
                S.UseWallKpC = False
            End If

            ' A STRIP_BETA of 0, whether read or left from the default path, falls back to 45.
            If S.STRIP_BETA = 0 Then
                S.STRIP_BETA = 45.0#
            End If
            ' For files up to 8.145, an elastic-load setting of 2 becomes 1, including a 2 set by
            ' the default or by the non-positive check. An 8.0 file therefore ends with 1, while a
            ' 9.0 file storing 2 keeps 2.
            If S.mElasticLoads = 2 And MyVER <= 8.145 Then
                S.mElasticLoads = 1
            End If
            ' Files up to 8.145 always have the strip option on, overriding both the stored value
            ' and the default.
            If MyVER <= 8.145 Then
                S.STRIP_UseParatie = True
            End If


            ' Eight wedge settings on one line from 8.163: two force switches, then step, maximum
            ' and minimum for the active side and then for the passive side.
            If MyVER >= 8.163 Then
                iFind = e.IndexOf(DIVS, st)
                tempS = e.Substring(st, iFind - st)
                S.WedgeSettings.Wedge_ForceACT = tempS
                st = st + tempS.Length + 1

                iFind = e.IndexOf(DIVS, st)
                tempS = e.Substring(st, iFind - st)
                S.WedgeSettings.Wedge_ForcePAS = tempS
                st = st + tempS.Length + 1

                iFind = e.IndexOf(DIVS, st)
                tempS = e.Substring(st, iFind - st)
                S.WedgeSettings.Wedge_ACT_DX = tempS
                st = st + tempS.Length + 1
                iFind = e.IndexOf(DIVS, st)
                tempS = e.Substring(st, iFind - st)
                S.WedgeSettings.Wedge_ACTmax = tempS
                st = st + tempS.Length + 1
                iFind = e.IndexOf(DIVS, st)
                tempS = e.Substring(st, iFind - st)
                S.WedgeSettings.Wedge_ACTmin = tempS
                st = st + tempS.Length + 1

                iFind = e.IndexOf(DIVS, st)
                tempS = e.Substring(st, iFind - st)
                S.WedgeSettings.Wedge_PAS_DX = tempS
                st = st + tempS.Length + 1
                iFind = e.IndexOf(DIVS, st)
                tempS = e.Substring(st, iFind - st)
                S.WedgeSettings.Wedge_PASmax = tempS
                st = st + tempS.Length + 1
                iFind = e.IndexOf(vbCrLf, st)
                tempS = e.Substring(st, iFind - st)
                S.WedgeSettings.Wedge_PASmin = tempS
                st = st + tempS.Length + 2

            Else
                ' Older files get a search from 0.75 to 1.25 in steps of 0.25 on both sides, with
                ' limit adjustment on.
                S.WedgeSettings.Wedge_ForceACT = False
                S.WedgeSettings.Wedge_ForcePAS = False

                S.WedgeSettings.WEDGE_ADJUST_FOR_LIMITS = True
                S.WedgeSettings.Wedge_ACT_DX = 0.25
                S.WedgeSettings.Wedge_ACTmax = 1.25
                S.WedgeSettings.Wedge_ACTmin = 0.75
                S.WedgeSettings.Wedge_PAS_DX = 0.25
                S.WedgeSettings.Wedge_PASmax = 1.25
                S.WedgeSettings.Wedge_PASmin = 0.75
            End If

            ' These wedge reads belong to later versions yet come before the 8.164 field, matching
            ' the record order. The 12.54 block takes two lines.
            If MyVER >= 11.16 Then
                S.WedgeSettings.WedgeAnalysisType = GetTextToCharNew(e, st, vbCrLf)
            Else
                S.WedgeSettings.WedgeAnalysisType = 0
            End If
            If MyVER >= 12.24 Then
                S.WedgeSettings.UsePressureRatingMethod = GetTextToCharNew(e, st, vbCrLf)
            Else
                S.WedgeSettings.UsePressureRatingMethod = False
            End If
            If MyVER >= 12.54 Then
                S.WedgeSettings.UseDistributionAngleActive = GetTextToCharNew(e, st, vbCrLf)
                S.WedgeSettings.THETA = GetTextToCharNew(e, st, vbCrLf)
            Else
                S.WedgeSettings.UseDistributionAngleActive = False
                S.WedgeSettings.THETA = 45
            End If
            If MyVER >= 8.164 Then
                iFind = e.IndexOf(vbCrLf, st)
                tempS = e.Substring(st, iFind - st)
                S.UseDifferentCenterWaterEL = tempS
                st = st + tempS.Length + 2
            Else
                S.UseDifferentCenterWaterEL = False
            End If

            ' Storing intermediate slopes defaults to False before 8.175.
            If MyVER >= 8.175 Then
                iFind = e.IndexOf(vbCrLf, st)
                tempS = e.Substring(st, iFind - st)
                S.OptionStoreIntermediateSlopes = tempS
                st = st + tempS.Length + 2
            Else
                S.OptionStoreIntermediateSlopes = False
            End If

            ' Only files before 8.168 have slope stability analysis cleared. Newer files leave
            ' AnalyzeSlopeStability as it stood, since no field for it is read here.
            If MyVER < 8.168 Then
                S.AnalyzeSlopeStability = False
            End If
            If MyVER >= 8.187 Then
                iFind = e.IndexOf(vbCrLf, st)
                tempS = e.Substring(st, iFind - st)
                S.IncludeWallFrictionForClays = tempS
                st = st + tempS.Length + 2
            Else
                S.IncludeWallFrictionForClays = False
            End If
            If MyVER >= 8.19 Then
                iFind = e.IndexOf(DIVS, st)
                tempS = e.Substring(st, iFind - st)
                S.SlopeCharacterize = tempS
                st = st + tempS.Length + 1

                iFind = e.IndexOf(vbCrLf, st)
                tempS = e.Substring(st, iFind - st)
                S.FSslopeMinSuggested = tempS
                st = st + tempS.Length + 2

            Else
                S.SlopeCharacterize = 0
                S.FSslopeMinSuggested = -1
            End If

            ' From 9.05 the first token picks TiebackSTRmode, 1 when True and 0 otherwise, and the
            ' second is the structural factor of safety. Older files take that factor from the
            ' first tieback of Project3D. TiebackSTRmode can still be replaced from 12.72.
            If MyVER >= 9.05 Then
                iFind = e.IndexOf(DIVS, st)
                tempS = e.Substring(st, iFind - st)
                Lbot = tempS
                st = st + tempS.Length + 1
                S.TiebackSTRmode = 0
                If Lbot = True Then
                    S.TiebackSTRmode = 1
                End If

                iFind = e.IndexOf(vbCrLf, st)
                tempS = e.Substring(st, iFind - st)
                S.FS_TiebackSTR = tempS
                st = st + tempS.Length + 2

            Else
                Lbot = False
                S.FS_TiebackSTR = Project3D.Tiebacks(0).AllSTR
                S.TiebackSTRmode = 0
            End If

            ' Up to 9.051 nothing is read. From there through 11.01 a two-field line follows, and
            ' its Boolean second field maps to WallBeamAnalysisType 1 or 0. After 11.01 only
            ' Calculate_AxialGEO is read here, and WallBeamAnalysisType comes from its own 11.02
            ' field.
            If MyVER <= 9.051 Then
                S.Calculate_AxialGEO = False
                S.AxialGeoIsCalculated = False
                S.WallBeamAnalysisType = 0
            Else
                If MyVER <= 11.01 Then
                    iFind = e.IndexOf(DIVS, st)
                    tempS = e.Substring(st, iFind - st)
                    S.Calculate_AxialGEO = tempS
                    st = st + tempS.Length + 1

                    iFind = e.IndexOf(vbCrLf, st)
                    tempS = e.Substring(st, iFind - st)
                    Dim M As Boolean = tempS
                    If M Then
                        S.WallBeamAnalysisType = 1
                    Else
                        S.WallBeamAnalysisType = 0
                    End If

                    st = st + tempS.Length + 2

                Else
                    S.Calculate_AxialGEO = GetTextToCharNew(e, st, vbCrLf)
                End If

            End If

            ' Custom trapezoid switch and top percent from 10.003. The default percent of 200/3 is
            ' about 66.67.
            If MyVER >= 10.003 Then
                S.EQ_UseCustomTrapezoid = GetTextToCharNew(e, st, DIVS)
                S.EQ_TrapTopPercent = GetTextToCharNew(e, st, vbCrLf)
            Else
                S.EQ_UseCustomTrapezoid = False
                S.EQ_TrapTopPercent = 200 / 3
            End If

            If MyVER >= 10.101 Then
                S.Drive_KaTrap_UseHdefinition = GetTextToCharNew(e, st, vbCrLf)
            Else
                ' Files before 10.101 have the legacy CHtri flag cleared, so it cannot select
                ' driving method 3 later.
                CHtri = False
            End If

            If MyVER >= 10.102 Then
                S.WedgeSettings.WEDGE_ADJUST_FOR_LIMITS = GetTextToCharNew(e, st, vbCrLf)
            Else
                S.WedgeSettings.WEDGE_ADJUST_FOR_LIMITS = True
            End If

            ' Two hydrodynamic options on separate lines from 11.006, both False otherwise.
            If MyVER >= 11.006 Then
                S.EQ_HydroDynamic_UsePressures = GetTextToCharNew(e, st, vbCrLf)
                S.EQ_IgnoreFreeWaterHydrodynamic = GetTextToCharNew(e, st, vbCrLf)
            Else
                S.EQ_HydroDynamic_UsePressures = False
                S.EQ_IgnoreFreeWaterHydrodynamic = False
            End If

            ' From 11.02 the beam type and negative moment percent are read. The percent otherwise
            ' defaults to 20.
            If MyVER >= 11.02 Then
                S.WallBeamAnalysisType = GetTextToCharNew(e, st, vbCrLf)
                S.WallBeam_NegativeMomentPercent = GetTextToCharNew(e, st, vbCrLf)
            Else
                S.WallBeam_NegativeMomentPercent = 20
            End If


            ' The adaptive block takes three lines from 11.03. AdaptiveFlag is kept only for the
            ' legacy driving-method derivation.
            If MyVER >= 11.03 Then
                AdaptiveFlag = GetTextToCharNew(e, st, DIVS)
                S.Drive_AdaptiveApparent_HtriangType = GetTextToCharNew(e, st, DIVS)
                S.Drive_AdaptiveApparent_HsupBot = GetTextToCharNew(e, st, DIVS)
                S.Drive_AdaptiveApparent_HsupTop = GetTextToCharNew(e, st, vbCrLf)
                S.Drive_AdaptiveApparent_PressureMethod = GetTextToCharNew(e, st, vbCrLf)
                S.Drive_AdaptiveApparent_mKa = GetTextToCharNew(e, st, vbCrLf)
            Else
                AdaptiveFlag = False
                S.Drive_AdaptiveApparent_HtriangType = 1
                ' Math.Round of 2/3 to three places gives 0.667 for both support height ratios.
                S.Drive_AdaptiveApparent_HsupTop = Math.Round((2 / 3), 3)
                S.Drive_AdaptiveApparent_HsupBot = Math.Round((2 / 3), 3)
                S.Drive_AdaptiveApparent_PressureMethod = 0
                S.Drive_AdaptiveApparent_mKa = 1.3
            End If

            If MyVER >= 11.19 Then
                S.Drive_AdaptiveApparent_UsePeckForSu = GetTextToCharNew(e, st, vbCrLf)
            Else
                S.Drive_AdaptiveApparent_UsePeckForSu = False
            End If

            If MyVER >= 12.32 Then
                S.Drive_AdaptiveApparent_mHthrust = GetTextToCharNew(e, st, vbCrLf)
            Else
                ' Without a stored value, the thrust multiplier copies whatever Drive_TwoStep_RM1
                ' holds at this point, which is the 4.5 value when that block was read.
                S.Drive_AdaptiveApparent_mHthrust = S.Drive_TwoStep_RM1
            End If

            ' The embedment option and its depth share one line. IgnorePassiveFlag follows on its
            ' own line and feeds the legacy resisting-method derivation. The default depth is 2,
            ' or 0.5 when the unit system is above 1.
            If MyVER >= 11.05 Then
                S.Resist_IgnorePassiveForEmbedmentDepth = GetTextToCharNew(e, st, DIVS)
                S.Resist_IgnorePasssiveDepth = GetTextToCharNew(e, st, vbCrLf)
                IgnorePassiveFlag = GetTextToCharNew(e, st, vbCrLf)
            Else
                S.Resist_IgnorePassiveForEmbedmentDepth = False
                S.Resist_IgnorePasssiveDepth = 2
                IgnorePassiveFlag = False
                If DS.ProjectInfo.UnitSystem > 1 Then
                    S.Resist_IgnorePasssiveDepth = 1 / 2
                End If
            End If

            ' Resisting pressure profile from 11.05, with the same last-index and Y DIVS P layout.
            ' Older files get the two-point wall default.
            If MyVER >= 11.05 Then

                tempS = GetTextToCharNew(e, st, vbCrLf)
                iFind = tempS

                ReDim Preserve S.RES_PRESS.Y(iFind)
                ReDim Preserve S.RES_PRESS.P(iFind)

                For n = 0 To iFind
                    S.RES_PRESS.Y(n) = GetTextToCharNew(e, st, DIVS)

                    S.RES_PRESS.P(n) = GetTextToCharNew(e, st, vbCrLf)
                Next
            Else
                ReDim Preserve S.RES_PRESS.Y(1)
                ReDim Preserve S.RES_PRESS.P(1)
                S.RES_PRESS.Y(0) = DS.Staging(0).MyWall.Top
                S.RES_PRESS.Y(1) = DS.Staging(0).MyWall.Top - DS.Staging(0).MyWall.L

            End If

            If MyVER >= 11.06 Then
                ' PassiveSlopeFlag is on its own line, then four passive slope settings share the
                ' next line.
                PassiveSlopeFlag = GetTextToCharNew(e, st, vbCrLf)
                S.RES_PassiveSlopeSettings.DepthToStart = GetTextToCharNew(e, st, DIVS)
                S.RES_PassiveSlopeSettings.PressureStart = GetTextToCharNew(e, st, DIVS)
                S.RES_PassiveSlopeSettings.PassiveSlope = GetTextToCharNew(e, st, DIVS)
                S.RES_PassiveSlopeSettings.PassiveSlopeBelowGWT = GetTextToCharNew(e, st, vbCrLf)
            Else
                PassiveSlopeFlag = False
                S.RES_PassiveSlopeSettings.DepthToStart = 0
                S.RES_PassiveSlopeSettings.PressureStart = 0
                S.RES_PassiveSlopeSettings.PassiveSlope = 0
                S.RES_PassiveSlopeSettings.PassiveSlopeBelowGWT = 0
            End If
            ' Active slope settings below grade from 11.13, with UseH and mH added from 12.32.
            ' Without a stored value, mH copies Drive_TwoStep_RM1 like the adaptive thrust
            ' multiplier.
            If MyVER >= 11.13 Then
                S.Drive_ActiveSlopeSettingsBelowGrade.PressureStart = GetTextToCharNew(e, st, DIVS)
                S.Drive_ActiveSlopeSettingsBelowGrade.ActiveSlope = GetTextToCharNew(e, st, DIVS)
                S.Drive_ActiveSlopeSettingsBelowGrade.ActiveSlopeBelowGWT = GetTextToCharNew(e, st, vbCrLf)
            Else
                S.Drive_ActiveSlopeSettingsBelowGrade.PressureStart = 0
                S.Drive_ActiveSlopeSettingsBelowGrade.ActiveSlope = 0
                S.Drive_ActiveSlopeSettingsBelowGrade.ActiveSlopeBelowGWT = 0

            End If
            If MyVER >= 12.32 Then
                S.Drive_ActiveSlopeSettingsBelowGrade.UseH = GetTextToCharNew(e, st, DIVS)
                S.Drive_ActiveSlopeSettingsBelowGrade.mH = GetTextToCharNew(e, st, vbCrLf)
            Else
                S.Drive_ActiveSlopeSettingsBelowGrade.UseH = False
                S.Drive_ActiveSlopeSettingsBelowGrade.mH = S.Drive_TwoStep_RM1
            End If

            ' The CALTRANS line from 11.14 is followed, from 12.65, by a second line with the
            ' water-level option and value. Older files get 1.15, 15 and 8 as defaults.
            If MyVER >= 11.14 Then
                S.CALTRANS_Settings.AssumeNegativeDisplacementAtBase = GetTextToCharNew(e, st, DIVS)
                S.CALTRANS_Settings.mTopStrut = GetTextToCharNew(e, st, DIVS)
                S.CALTRANS_Settings.MultiplyTopStrutForce = GetTextToCharNew(e, st, DIVS)
                S.CALTRANS_Settings.NegPercentDX = GetTextToCharNew(e, st, vbCrLf)
                If MyVER >= 12.65 Then
                    S.CALTRANS_Settings.OptModifyWL2 = GetTextToCharNew(e, st, DIVS)
                    S.CALTRANS_Settings.WLbyVAL = GetTextToCharNew(e, st, vbCrLf)
                Else
                    S.CALTRANS_Settings.OptModifyWL2 = False
                    S.CALTRANS_Settings.WLbyVAL = 8
                End If

            Else
                S.CALTRANS_Settings.AssumeNegativeDisplacementAtBase = False
                S.CALTRANS_Settings.mTopStrut = 1.15
                S.CALTRANS_Settings.MultiplyTopStrutForce = False
                S.CALTRANS_Settings.NegPercentDX = 15.0#
                S.CALTRANS_Settings.OptModifyWL2 = False
                S.CALTRANS_Settings.WLbyVAL = 8
            End If
            ' The cantilever deflection option and the fix-depth percent come from 11.17,
            ' defaulting to False and 25.
            If MyVER >= 11.17 Then
                S.CALTRANS_Settings.UseCantileverDeflectionMethod = GetTextToCharNew(e, st, DIVS)
                S.CALTRANS_Settings.DoFixDepthPercent = GetTextToCharNew(e, st, vbCrLf)
            Else
                S.CALTRANS_Settings.UseCantileverDeflectionMethod = False
                S.CALTRANS_Settings.DoFixDepthPercent = 25
            End If

            ' Both calculators are created fresh for every stage, the second with the extra True
            ' argument. From 11.16 each reads its own settings from the shared position, active
            ' first, so the two calls must stay in this order.
            S.ActiveCFS = New ActivePassivePressureCalculator(DS.ProjectInfo)
            S.PassiveCFS = New ActivePassivePressureCalculator(DS.ProjectInfo, True)
            If MyVER >= 11.16 Then
                S.ActiveCFS.FromString(e, st, DIVS, MyVER, DS.ProjectInfo)
                S.PassiveCFS.FromString(e, st, DIVS, MyVER, DS.ProjectInfo)
            End If
            ' A fresh arching object is made each time. Its reader takes the position first and
            ' the text second, unlike the other FromString calls here.
            S.ArchingSettingsNL = New ArchingEquationsLEM
            If MyVER >= 12.05 Then
                S.ArchingSettingsNL.FromString(st, e, DIVS, MyVER)
            End If
            ' Set to False first so an older file does not keep a value already in S. The same
            ' pattern is used for the circular factor of safety and its slope method below.
            S.UseRowesMomentReduction = False

            If MyVER >= 12.07 Then
                S.UseRowesMomentReduction = GetTextToCharNew(e, st, vbCrLf)
            End If
            If MyVER >= 12.08 Then
                ' From 12.08 the corrosion settings are read from the record. Older files get an
                ' instance built for the project's unit system.
                S.SheetPileCorrosionSettings = New SheetPileCorrosion
                S.SheetPileCorrosionSettings.FromString(e, MyVER, DIVS, st)
            Else
                S.SheetPileCorrosionSettings = New SheetPileCorrosion(DS.ProjectInfo.UnitSystem)
            End If

            ' Files before 12.19 derive the driving method from the legacy flags. Each later test
            ' overrides the earlier ones, so the priority is CHtri 3, two-step 5, CTank 2, Ltop 6,
            ' special surcharge 4, adaptive 7, Cksoil 1, else 0. For example, Cksoil and CTank
            ' both True give 2.
            If MyVER >= 12.19 Then
                S.Drive_PressureMethod = GetTextToCharNew(e, st, vbCrLf)
            Else
                S.Drive_PressureMethod = 0
                If Ccton = True Then
                    S.Drive_PressureMethod = 0
                End If
                If Cksoil = True Then
                    S.Drive_PressureMethod = 1
                End If
                If AdaptiveFlag = True Then
                    S.Drive_PressureMethod = 7
                End If
                If UseSpecialSurcharge = True Then
                    S.Drive_PressureMethod = 4
                End If
                If Ltop = True Then
                    S.Drive_PressureMethod = 6
                End If
                If CTank = True Then
                    S.Drive_PressureMethod = 2
                End If
                If UseTwoStepEXCAV = True Then
                    S.Drive_PressureMethod = 5
                End If
                If CHtri = True Then
                    S.Drive_PressureMethod = 3
                End If

            End If
            ' The ratio is read only for versions strictly above 12.2. Otherwise it is 0.5.
            If MyVER > 12.2 Then
                S.Drive_KaKoRat = GetTextToCharNew(e, st, vbCrLf)
            Else
                S.Drive_KaKoRat = 0.5
            End If

            ' Seismic pressure profile from 12.25, with the same layout as the other profiles and
            ' the same two-point wall default.
            If MyVER >= 12.25 Then
                tempS = GetTextToCharNew(e, st, vbCrLf)
                iFind = tempS

                ReDim Preserve S.EQ_Press.Y(iFind)
                ReDim Preserve S.EQ_Press.P(iFind)

                For n = 0 To iFind
                    S.EQ_Press.Y(n) = GetTextToCharNew(e, st, DIVS)

                    S.EQ_Press.P(n) = GetTextToCharNew(e, st, vbCrLf)
                Next
            Else
                ReDim Preserve S.EQ_Press.Y(1)
                ReDim Preserve S.EQ_Press.P(1)
                S.EQ_Press.Y(0) = DS.Staging(0).MyWall.Top
                S.EQ_Press.Y(1) = DS.Staging(0).MyWall.Top - DS.Staging(0).MyWall.L

            End If
            ' Separate 3D switches for the driving and resisting sides from 12.26. The simple
            ' wedge option from 12.27 defaults to True.
            If MyVER >= 12.26 Then
                S.Drive_Use3D = GetTextToCharNew(e, st, DIVS)
                S.RES_Use3D = GetTextToCharNew(e, st, vbCrLf)
            Else
                S.Drive_Use3D = False
                S.RES_Use3D = False
            End If
            If MyVER >= 12.27 Then
                S.Drive_3DUseSimpleWedge = GetTextToCharNew(e, st, vbCrLf)
            Else
                S.Drive_3DUseSimpleWedge = True
            End If
            If MyVER >= 12.61 Then
                ' From 12.61 a single equation index is stored. -1 leaves the list empty, and any
                ' other value becomes one method.
                Dim BFmethod As Integer = GetTextToCharNew(e, st, vbCrLf)
                S.BasalFS_Methods.Clear()
                If BFmethod = -1 Then
                Else
                    S.BasalFS_Methods.Add(New BasalFSmethod(0))
                    S.BasalFS_Methods(0).BasalFS_equation = BFmethod
                End If
            Else
                ' Older files add one method with equation 0. The list is not cleared first, so it
                ' must arrive empty for the stage to end with exactly one method.
                S.BasalFS_Methods.Add(New BasalFSmethod(0))
                S.BasalFS_Methods(0).BasalFS_equation = 0
            End If
            If MyVER >= 12.72 Then
                S.TiebackSTRmode = GetTextToCharNew(e, st, vbCrLf)
            End If
            S.Use_FS_Circular = False
            If MyVER >= 12.78 Then
                S.Use_FS_Circular = GetTextToCharNew(e, st, vbCrLf)
            End If
            S.CircularFS_SlopeMethod = 0
            If MyVER >= 12.8 Then
                S.CircularFS_SlopeMethod = GetTextToCharNew(e, st, vbCrLf)
            End If
            ' Files before 12.83 derive the resisting method with later tests overriding earlier
            ' ones: Cfdown 3, then IgnorePassiveFlag 4, PassiveSlopeFlag 5, LOSR 2, CFret 0,
            ' CFloff 1. If none is True, Resist_PressureMethod keeps the value it already had.
            If MyVER >= 12.83 Then
                S.Resist_PressureMethod = GetTextToCharNew(e, st, vbCrLf)
            Else
                If CFloff = True Then
                    S.Resist_PressureMethod = 1
                End If
                If CFret = True Then
                    S.Resist_PressureMethod = 0
                End If
                If LOSR = True Then
                    S.Resist_PressureMethod = 2
                End If
                If PassiveSlopeFlag = True Then
                    S.Resist_PressureMethod = 5
                End If
                If IgnorePassiveFlag = True Then
                    S.Resist_PressureMethod = 4
                End If
                If Cfdown = True Then
                    S.Resist_PressureMethod = 3
                End If
            End If
            ' From 12.85 the list is rebuilt from a last-index line, and each method reads its own
            ' fields. A count of 1 gives two methods, and a negative value leaves the list empty,
            ' replacing the 12.61 result.
            If MyVER >= 12.85 Then
                Dim num2 As Integer = GetTextToCharNew(e, st, vbCrLf)
                S.BasalFS_Methods.Clear()
                If num2 >= 0 Then
                    For i As Integer = 0 To num2
                        Dim M As New BasalFSmethod(0)
                        M.FromString(e, st, DIVS, MyVER)
                        S.BasalFS_Methods.Add(M)
                    Next

                End If

            End If
            If MyVER >= 17.02 Then
                S.UseBaseResistanceInToeFS = GetTextToCharNew(e, st, vbCrLf)
            Else
                S.UseBaseResistanceInToeFS = False
            End If
            If MyVER >= 17.06 Then
                S.IncludeWallWeight = GetTextToCharNew(e, st, vbCrLf)
            Else
                S.IncludeWallWeight = False
            End If
            ' Cleared first so files before 17.1 end with the tip wedge check off.
            S.Use_FS_TipWedge = False
            If MyVER >= 17.1 Then
                ' From 17.1 the Kp equation and the tip wedge switch are stored on two lines.
                S.RESIST_KP_EQUATION_DFR = GetTextToCharNew(e, st, vbCrLf)
                S.Use_FS_TipWedge = GetTextToCharNew(e, st, vbCrLf)
            Else
                S.RESIST_KP_EQUATION_DFR = 0
                ' For older files, FreeEarthFlag alone gives 1, both earth flags give 2, and
                ' TipWedgeFlag overrides either with 3. FixedEarthFlag alone leaves 0.
                If FreeEarthFlag = True Then
                    If FixedEarthFlag = True Then
                        S.RESIST_KP_EQUATION_DFR = 2

                    Else
                        S.RESIST_KP_EQUATION_DFR = 1
                    End If
                End If
                If TipWedgeFlag = True Then
                    S.RESIST_KP_EQUATION_DFR = 3
                End If

            End If

            ' There is no default branch, so files before 17.19 keep whatever interaction settings
            ' S already held.
            If MyVER >= 17.19 Then
                S.UsePassiveInteractionFactor = GetTextToCharNew(e, st, DIVS)
                S.DeadManInteractionFactor = GetTextToCharNew(e, st, vbCrLf)
            End If
            If MyVER >= 17.21 Then
                S.EQ_UseAutoActiveSearchFX_EQ = GetTextToCharNew(e, st, vbCrLf)
            Else
                S.EQ_UseAutoActiveSearchFX_EQ = True
            End If
            ' From 17.22 the start-surface switch is followed by the surface's own fields. Older
            ' files get an empty SurfaceLine.
            If MyVER >= 17.22 Then
                S.UseSlopeAutoSearchStartSurface = GetTextToCharNew(e, st, vbCrLf)
                S.SlopeAutoSearchStart.FromString(e, DIVS, st, MyVER)
            Else
                S.UseSlopeAutoSearchStartSurface = False
                S.SlopeAutoSearchStart = New SurfaceLine
            End If
            If MyVER >= 17.23 Then
                S.EQ_MO_TO_ROCK = GetTextToCharNew(e, st, vbCrLf)
            Else
                S.EQ_MO_TO_ROCK = False
            End If

            ' Replaced for every stage and filled from the record only from 17.24, so older files
            ' keep the constructor's values.
            S.MinPressureOpts = New MinDrivingPressures
            If MyVER >= 17.24 Then
                S.MinPressureOpts.FromString(e, MyVER, DIVS, st)
            End If
            ' Net-method rotation check is off unless the file is 18.09 or later.
            S.Use_FS_ROT_NETMETHOD = False

            If MyVER >= 18.09 Then
                S.Use_FS_ROT_NETMETHOD = GetTextToCharNew(e, st, vbCrLf)
            End If
            ' RES_UsePassiveSofteningCohesion and the settings after it are written without the S.
            ' prefix. They go to whatever this name resolves to here, which is S only when the
            ' method is called on S itself. The default depth is 2, or 1 when the unit system is
            ' above 1.
            If MyVER >= 18.1 Then
                RES_UsePassiveSofteningCohesion = GetTextToCharNew(e, st, vbCrLf)
                RES_PassiveSofteningDepth = GetTextToCharNew(e, st, vbCrLf)
            Else
                RES_UsePassiveSofteningCohesion = False
                RES_PassiveSofteningDepth = 2
                If DS.ProjectInfo.UnitSystem > 1 Then
                    RES_PassiveSofteningDepth = 1
                End If

            End If
            ' The roller list is emptied and refilled for every stage. RollerListFromString runs
            ' for all versions and receives MyVER, and a Nothing result leaves the list empty.
            RollerCompact.Clear()

            Dim list As List(Of RollerLoad) = RollerLoad.RollerListFromString(e, st, MyVER, DIVS)
            If list IsNot Nothing Then
                RollerCompact.AddRange(list)
            End If


            ' The arc-length and tolerance switches share a line with the convergence tolerance,
            ' defaulting to True, False and 0.03.
            If MyVER >= 19.03 Then

                UseArcLengthControl = GetTextToCharNew(e, st, DIVS)

                UseCustomFEtolerance = GetTextToCharNew(e, st, DIVS)


                FE_ConvergeTolerance = GetTextToCharNew(e, st, vbCrLf)
            Else

                UseArcLengthControl = True

                UseCustomFEtolerance = False


                FE_ConvergeTolerance = 0.03
            End If

            ' Sub-step settings share one line from 19.08, defaulting to 0.1 and 0.03.
            If MyVER >= 19.08 Then
                FE_InitialSubStepIncrement = GetTextToCharNew(e, st, DIVS)

                FE_SubStepRelativeTolerance = GetTextToCharNew(e, st, vbCrLf)
            Else
                FE_InitialSubStepIncrement = 0.1

                FE_SubStepRelativeTolerance = 0.03
            End If

            ' The two-step percent defaults to 50, wall conditions to 0 and consolidation to False
            ' for files older than their versions.
            If MyVER >= 19.1 Then
                Drive_TwoStep_PERCENT = GetTextToCharNew(e, st, vbCrLf)
            Else
                Drive_TwoStep_PERCENT = 50
            End If


            If MyVER >= 19.12 Then

                WallConditions = GetTextToCharNew(e, st, vbCrLf)
            Else

                WallConditions = 0
            End If

            If MyVER >= 19.21 Then

                PerformConsolidation = GetTextToCharNew(e, st, vbCrLf)
            Else

                PerformConsolidation = False
            End If
            If MyVER >= 20.1 Then
                ' The wave options run up to a DAGGER_SYMBOL or, failing that, through the closing
                ' WaveAnalysisOptions tag. With st 100 and the symbol at 150, characters 100 to
                ' 148 are passed on and st becomes 152. With the 22-character tag at 200 instead,
                ' characters 100 to 221 are passed on and st becomes 224.
                Dim startIndex As Integer = st
                Dim endIndex As Integer
                Dim carrotIndex As Integer = e.IndexOf(DAGGER_SYMBOL, startIndex)
                ' If neither marker is found, IndexOf gives -1, the end index falls before the
                ' start and Substring throws.
                If carrotIndex < 0 Then
                    carrotIndex = e.IndexOf("</WaveAnalysisOptions>", startIndex)
                    carrotIndex += "</WaveAnalysisOptions>".Length
                    endIndex = carrotIndex
                Else
                    endIndex = carrotIndex - 1
                End If
                tempS = e.Substring(startIndex, endIndex - startIndex)
                WaveSettings.readXMLString(tempS)
                st = carrotIndex + 2
            End If
            ' Bearing capacity equation from 20.15 has no default here, so older files keep the
            ' existing value.
            If MyVER >= 20.15 Then
                Bearing_Capacity_Equation = GetTextToCharNew(e, st, vbCrLf)
            End If

            ' Pile settings take four lines from 20.18. Older files get custom factors on, 3 for
            ' shaft and bearing, and code -1.
            If MyVER >= 20.18 Then
                UseCustomFSpiles = GetTextToCharNew(e, st, vbCrLf)
                FS_PILE_SHAFT = GetTextToCharNew(e, st, vbCrLf)
                FS_PILE_BEARING = GetTextToCharNew(e, st, vbCrLf)
                PileSTRcode = GetTextToCharNew(e, st, vbCrLf)
            Else
                UseCustomFSpiles = True
                FS_PILE_SHAFT = 3

                FS_PILE_BEARING = 3
                PileSTRcode = -1
            End If

            ''ALWAYS AT END !!!
            If MyVER >= 11.05 Then


                ' This must stay the last read. Files from 11.05 end the stage record with one
                ' more CRLF-terminated field whose value is dropped, and consuming it puts st on
                ' whatever follows.
                tempS = GetTextToCharNew(e, st, vbCrLf)

            End If


            ' The caller resumes parsing from this index, so it must point past everything this
            ' stage consumed.
            Return st

        End Function
    End Class
End Module
