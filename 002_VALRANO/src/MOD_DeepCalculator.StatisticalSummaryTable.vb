' Draws statistical summary tables of wall analysis results onto a Graphics surface, one covering
' every stage and one covering a single chosen stage. Both routines follow the same path. They
' count failed spring rows for a warning note, then walk each per-row STAT entry to build averages
' over rows that did not fail. They take each stage's STAT_ConfidenceParameters as a separate
' extreme value, fill a 5 x 13 string array, pass it to DrawTableGR with a title, and draw a notes
' line beneath it. Stage flags decide which quantities are gathered, and a quantity with no
' contributing data is shown as N/C. The nested DeepCalculator part adds a shared list of integers
' that neither routine reads.
Partial Module MOD_DeepCalculator


    Partial Public Class DeepCalculator
        '------------------------------------------------------------------------------
        ' note: Moved into Module-Layer to avoid recursion problem:
        Public Shared ToBeCalculatedDS As New List(Of Integer)
        '------------------------------------------------------------------------------

    End Class



    ''' <summary>
    ''' Summarises every stage in ST. The Average column is the mean of each quantity over all
    ''' non-failed rows of all stages. The Confidence column holds the extreme
    ''' STAT_ConfidenceParameters value across stages whose confidence record did not fail: the
    ''' largest for Mmax, Dmax, Dvmax and Vmax, and the smallest for Mmin, Dmin and the factors of
    ''' safety. ST must hold at least one stage because ST(0) is read before any loop. g and the
    ''' fonts are only drawn with; only the local font and brush are disposed here.
    ''' </summary>
    Sub DRAW_StatisticalSummaryTable(ByRef g As Graphics, ByRef ST As List(Of Stage), ByVal ShowSupportStats As Boolean, ByVal MyU As Integer, ByVal MyXo As Integer, ByVal MyYo As Integer, ByVal tempTitleADD As String, ByRef DS As DesignSection, ByVal MyFontTitle As Font, ByVal MyFontCells As Font)



        ' Font and brush are for the notes text only; the table itself uses MyFontTitle and
        ' MyFontCells through DrawTableGR.
        Dim MyFont As New Font("Arial", 10, FontStyle.Regular)
        Dim mySolidBrush As New SolidBrush(Color.Black)
        Dim cmt As String



        Dim k As Integer
        Dim kk As Integer                                               'stage counter
        ' opt is the last index of ST(0).STAT and bounds the row loop for every stage, so each
        ' stage's STAT must have at least opt + 1 entries; e.g. an upper bound of 7 means rows 0
        ' to 7, eight rows per stage.
        Dim opt As Integer
        '----------------------------------------------------------
        Dim NumberOfFailedSpringRows As Integer = 0
        '----------------------------------------------------------


        opt = ST(0).STAT.GetUpperBound(0)


        'get data for summary table
        Dim count As Integer
        ' These running extremes start at 0, so a maximum never falls below 0 and a minimum never
        ' rises above 0.
        Dim Dmax As Double = 0
        Dim Dmin As Double = 0
        Dim DvMax As Double = 0
        Dim Mmax As Double = 0
        Dim Mmin As Double = 0
        Dim Vmax As Double = 0
        ' Running sums for the Average column; after the loops each is divided in place by its own
        ' counter, so the same variable holds the sum first and the mean afterwards.
        Dim sumDmax As Double = 0
        Dim sumDmin As Double = 0
        Dim sumDvMax As Double = 0
        Dim sumMmax As Double = 0
        Dim sumMmin As Double = 0
        Dim sumVmax As Double = 0
        ' Factor-of-safety minima start at 1000 so the first real value replaces the start value.
        Dim minFSembed As Double = 1000
        Dim minFSpass As Double = 1000
        Dim minFSrot As Double = 1000
        Dim minFSslope As Double = 1000
        Dim minFSbasal As Double = 1000
        Dim FSsumembed As Double = 0
        Dim FSsumpass As Double = 0
        Dim FSsumrot As Double = 0
        Dim FSsumbasal As Double = 0
        Dim FSsumslope As Double = 0

        ' Confidence extremes are gathered from one STAT_ConfidenceParameters record per stage,
        ' not from individual rows. Because they start at 0, a stage set whose every Mmin is
        ' positive prints MminConf as 0.
        Dim DmaxConf As Double = 0
        Dim DminConf As Double = 0
        Dim DvMaxConf As Double = 0
        Dim MmaxConf As Double = 0
        Dim MminConf As Double = 0
        Dim VmaxConf As Double = 0
        ' Confidence FS minima start at 1000 and are printed only when their counter is above
        ' zero, so 1000 appears only if every contributing stage reports 1000 or more.
        Dim minFSembedConf As Double = 1000
        Dim minFSpassConf As Double = 1000
        Dim minFSrotConf As Double = 1000
        Dim minFSslopeConf As Double = 1000
        Dim minFSbasalConf As Double = 1000

        ' Each quantity has its own counter because settlement and each factor of safety only
        ' accumulate for stages whose flag enables them; every mean is divided by its own count.
        Dim CountFSembed As Integer = 0
        Dim CountFSpass As Integer = 0
        Dim CountFSrot As Integer = 0
        Dim CountDV As Integer = 0              'count values in AVERAGE array
        Dim CountFSbasal As Integer = 0
        Dim CountFSslope As Integer = 0

        Dim CountFSembedConf As Integer = 0
        Dim CountFSpassConf As Integer = 0
        Dim CountFSrotConf As Integer = 0
        ' Number of stages whose confidence record did not fail; it decides between numbers and
        ' N/C for the moment, shear and horizontal displacement cells of the Confidence column.
        Dim CountUSEDConf As Integer = 0        'count values in CONFIDENCE array
        Dim CountDVConf As Integer = 0          'count values in CONFIDENCE array
        Dim CountFSbasalConf As Integer = 0
        Dim CountFSslopeConf As Integer = 0

        '----------
 
        If DS.UseSprings Then
            '-----------------------------------------------------------------
            For k = 0 To opt
                ' Failed rows are counted on stage 0 alone and feed only the percentage in the
                ' warning note; the averages below skip failed rows in each stage independently of
                ' this count.
                If ST(0).STAT(k).SpringHasFailed Then NumberOfFailedSpringRows = NumberOfFailedSpringRows + 1
            Next
            '-----------------------------------------------------------------
        End If


        '----------------------------------------------------------------


        'find max values of all stage stats 
        For kk = 0 To ST.Count - 1

            '--------------------------------------------------------------------------
            '--------------------------------------------------------------------------
            For k = 0 To opt

                'ignore springs that have failed

                If DS.UseSprings Then
                    ' With springs in use, a failed row contributes nothing, not even to count, so
                    ' averages cover successful rows only. Without springs every row is counted
                    ' regardless of SpringHasFailed.
                    If ST(kk).STAT(k).SpringHasFailed Then
                        'no additional margin
                        Continue For
                    End If
                End If


                ' count is the number of rows used across all stages and starts at 0 by default;
                ' e.g. 3 stages of 8 rows with 2 failed rows gives 22.
                count = count + 1

                Mmax = Math.Max(ST(kk).STAT(k).Mmax, Mmax)
                Mmin = Math.Min(ST(kk).STAT(k).Mmin, Mmin)
                Dmax = Math.Max(ST(kk).STAT(k).Dmax, Dmax)
                Dmin = Math.Min(ST(kk).STAT(k).Dmin, Dmin)

                ' Settlement is only gathered from stages with SETTL_Calc set; other stages leave
                ' DvMax unchanged.
                If ST(kk).SETTL_Calc Then
                    DvMax = Math.Max(ST(kk).STAT(k).Dvmax, DvMax)
                End If
                Vmax = Math.Max(Vmax, ST(kk).STAT(k).Vmax)

                If ST(kk).Use_FS_Embed Then
                    minFSembed = Math.Min(minFSembed, ST(kk).STAT(k).FSembed)
                End If
                If ST(kk).Use_FS_PAS Then
                    minFSpass = Math.Min(minFSpass, ST(kk).STAT(k).FSpass)
                End If
                If ST(kk).Use_FS_ROT Then
                    minFSrot = Math.Min(minFSrot, ST(kk).STAT(k).FSrot)
                End If
                '-------------------------------------------------------------
                If ST(kk).Calculate_BasalFS And ST(kk).FS_BasalIsCalculated Then
                    ' Basal FS needs both the request flag and the flag saying it was computed; a
                    ' stage with only one of them contributes nothing.
                    minFSbasal = Math.Min(minFSbasal, ST(kk).STAT(k).FSbasal)
                End If
                If ST(kk).AnalyzeSlopeStability And ST(kk).SlopeStabIsCalculated Then
                    minFSslope = Math.Min(minFSslope, ST(kk).STAT(k).FSslope)
                End If
                '-------------------------------------------------------------

                'sum of all data
                sumDmax = sumDmax + ST(kk).STAT(k).Dmax
                ' The five core quantities are summed for every counted row without any stage
                ' flag, so they share count as their divisor.
                sumDmin = sumDmin + ST(kk).STAT(k).Dmin
                sumMmax = sumMmax + ST(kk).STAT(k).Mmax
                sumMmin = sumMmin + ST(kk).STAT(k).Mmin
                sumVmax = sumVmax + ST(kk).STAT(k).Vmax

                If ST(kk).SETTL_Calc Then
                    ' CountDV moves together with sumDvMax, so the settlement mean covers
                    ' settlement-enabled stages only; e.g. rows of 1.2 and 0.8 from one enabled
                    ' stage give 1.0.
                    sumDvMax = sumDvMax + ST(kk).STAT(k).Dvmax
                    CountDV = CountDV + 1
                End If
                If ST(kk).Use_FS_Embed Then
                    FSsumembed = FSsumembed + ST(kk).STAT(k).FSembed
                    CountFSembed = CountFSembed + 1
                End If
                If ST(kk).Use_FS_PAS Then
                    FSsumpass = FSsumpass + ST(kk).STAT(k).FSpass
                    CountFSpass = CountFSpass + 1
                End If
                If ST(kk).Use_FS_ROT Then
                    FSsumrot = FSsumrot + ST(kk).STAT(k).FSrot
                    CountFSrot = CountFSrot + 1
                End If
                '-------------------------------------------------------------
                If ST(kk).Calculate_BasalFS And ST(kk).FS_BasalIsCalculated Then
                    FSsumbasal = FSsumbasal + ST(kk).STAT(k).FSbasal
                    CountFSbasal = CountFSbasal + 1
                End If
                If ST(kk).AnalyzeSlopeStability And ST(kk).SlopeStabIsCalculated Then
                    FSsumslope = FSsumslope + ST(kk).STAT(k).FSslope
                    CountFSslope = CountFSslope + 1
                End If
                '-------------------------------------------------------------

            Next

            'STATISTICS
            'max values of all stage springs - 1-time only
            If Not ST(kk).STAT_ConfidenceParameters.SpringHasFailed Then
                'confidence data available for this stage
                CountUSEDConf = CountUSEDConf + 1

                ' Confidence values are taken once per stage, outside the row loop, and
                ' DS.UseSprings does not affect them; only the record's own SpringHasFailed flag
                ' excludes a stage.
                MmaxConf = Math.Max(ST(kk).STAT_ConfidenceParameters.Mmax, MmaxConf)
                MminConf = Math.Min(ST(kk).STAT_ConfidenceParameters.Mmin, MminConf)
                DmaxConf = Math.Max(ST(kk).STAT_ConfidenceParameters.Dmax, DmaxConf)
                DminConf = Math.Min(ST(kk).STAT_ConfidenceParameters.Dmin, DminConf)
                If ST(kk).SETTL_Calc Then
                    CountDVConf = CountDVConf + 1
                    DvMaxConf = Math.Max(ST(kk).STAT_ConfidenceParameters.Dvmax, DvMaxConf)
                End If

                VmaxConf = Math.Max(VmaxConf, ST(kk).STAT_ConfidenceParameters.Vmax)

                If ST(kk).Use_FS_Embed Then
                    ' Each confidence FS counter is only tested for being above zero, which
                    ' chooses between a number and N/C.
                    CountFSembedConf = CountFSembedConf + 1
                    minFSembedConf = Math.Min(minFSembedConf, ST(kk).STAT_ConfidenceParameters.FSembed)
                End If
                If ST(kk).Use_FS_PAS Then
                    CountFSpassConf = CountFSpassConf + 1
                    minFSpassConf = Math.Min(minFSpassConf, ST(kk).STAT_ConfidenceParameters.FSpass)
                End If
                If ST(kk).Use_FS_ROT Then
                    CountFSrotConf = CountFSrotConf + 1
                    minFSrotConf = Math.Min(minFSrotConf, ST(kk).STAT_ConfidenceParameters.FSrot)
                End If
                '-------------------------------------------------------------
                If ST(kk).Calculate_BasalFS And ST(kk).FS_BasalIsCalculated Then
                    minFSbasalConf = Math.Min(minFSbasalConf, ST(kk).STAT_ConfidenceParameters.FSbasal)
                    CountFSbasalConf = CountFSbasalConf + 1
                End If
                If ST(kk).AnalyzeSlopeStability And ST(kk).SlopeStabIsCalculated Then
                    minFSslopeConf = Math.Min(minFSslopeConf, ST(kk).STAT_ConfidenceParameters.FSslope)
                    CountFSslopeConf = CountFSslopeConf + 1
                End If
                '-------------------------------------------------------------

            End If

        Next

        'average
        If count > 0 Then
            ' Means are formed only when at least one row was counted; with count 0 the sums stay
            ' 0 and the cells print N/C, so no division by zero occurs.
            sumMmax = sumMmax / count
            sumMmin = sumMmin / count
            sumDmax = sumDmax / count
            sumDmin = sumDmin / count
            sumVmax = sumVmax / count
        End If

        If CountDV > 0 Then
            sumDvMax = sumDvMax / CountDV
        End If

        If CountFSembed > 0 Then
            FSsumembed = FSsumembed / CountFSembed
        End If

        If CountFSpass > 0 Then
            FSsumpass = FSsumpass / CountFSpass
        End If

        If CountFSrot > 0 Then
            FSsumrot = FSsumrot / CountFSrot
        End If

        '---------------------------------------------------
        If CountFSbasal > 0 Then
            FSsumbasal = FSsumbasal / CountFSbasal
        End If
        If CountFSslope > 0 Then
            FSsumslope = FSsumslope / CountFSslope
        End If
        '---------------------------------------------------

        'put data for summary table into array
        Dim MyTABLE2(4, 12) As String
        'col1
        MyTABLE2(0, 0) = "Parameter"
        ' The first index selects parameter name, units, average, confidence or data count; the
        ' second index selects the row, with 0 and 1 holding the two header lines.
        MyTABLE2(1, 0) = "Units"
        MyTABLE2(2, 0) = "Average"
        MyTABLE2(3, 0) = "Confidence"
        MyTABLE2(4, 0) = "Number of"


        'col2
        MyTABLE2(0, 1) = "Description"
        MyTABLE2(1, 1) = " - "
        MyTABLE2(2, 1) = "Value"
        ' The header shows the confidence percentage rounded to one decimal, e.g. a
        ' DS.STAT_Confidence of 97.54 gives Level 97.5%.
        MyTABLE2(3, 1) = "Level " & Math.Round(DS.STAT_Confidence, 1) & "%"
        MyTABLE2(4, 1) = "Data"

        'col3
        MyTABLE2(0, 2) = "Max + Wall M"
        MyTABLE2(0, 3) = "Max - Wall M"
        MyTABLE2(0, 4) = "Max Shear V"
        MyTABLE2(0, 5) = "Max + Wall dx"
        MyTABLE2(0, 6) = "Max - Wall dx"
        MyTABLE2(0, 7) = "Max Settlement dv"
        MyTABLE2(0, 8) = "Toe FS Embedment"
        MyTABLE2(0, 9) = "Toe FS Passive"
        MyTABLE2(0, 10) = "Toe FS Rotation"
        MyTABLE2(0, 11) = "Basal FS Index"
        MyTABLE2(0, 12) = "Slope Stab. FS"

        'col4
        Select Case MyU
            ' MyU 1 gives kip and inch labels and MyU 2 gives kN, metre and centimetre labels. Any
            ' other value leaves the unit cells for rows 2 to 10 unassigned, while rows 11 and 12
            ' are always set below.
            Case 1
                MyTABLE2(1, 2) = "k-ft/ft"
                MyTABLE2(1, 3) = "k-ft/ft"
                MyTABLE2(1, 4) = "k/ft"
                MyTABLE2(1, 5) = "inch"
                MyTABLE2(1, 6) = "inch"
                MyTABLE2(1, 7) = "inch"
                MyTABLE2(1, 8) = " - "
                MyTABLE2(1, 9) = " - "
                MyTABLE2(1, 10) = " - "
            Case 2
                MyTABLE2(1, 2) = "kN-m/m"
                MyTABLE2(1, 3) = "kN-m/m"
                MyTABLE2(1, 4) = "kN/m"
                MyTABLE2(1, 5) = "cm"
                MyTABLE2(1, 6) = "cm"
                MyTABLE2(1, 7) = "cm"
                MyTABLE2(1, 8) = " - "
                MyTABLE2(1, 9) = " - "
                MyTABLE2(1, 10) = " - "
        End Select
        MyTABLE2(1, 11) = " - "
        MyTABLE2(1, 12) = " - "

        'col5
        'average values

        If count > 0 Then
            ' Math.Round returns a Double that is converted to String on assignment, e.g. a mean
            ' of 12.3456 is stored as 12.35; factors of safety use three decimals.
            MyTABLE2(2, 2) = Math.Round(sumMmax, 2)
            MyTABLE2(2, 3) = Math.Round(sumMmin, 2)
            MyTABLE2(2, 4) = Math.Round(sumVmax, 2)
            MyTABLE2(2, 5) = Math.Round(sumDmax, 2)
            MyTABLE2(2, 6) = Math.Round(sumDmin, 2)
        Else
            MyTABLE2(2, 2) = "N/C"
            MyTABLE2(2, 3) = "N/C"
            MyTABLE2(2, 4) = "N/C"
            MyTABLE2(2, 5) = "N/C"
            MyTABLE2(2, 6) = "N/C"
        End If

        If CountDV > 0 Then
            MyTABLE2(2, 7) = Math.Round(sumDvMax, 2)
        Else
            MyTABLE2(2, 7) = "N/C"
        End If
        If CountFSembed > 0 Then
            MyTABLE2(2, 8) = Math.Round(FSsumembed, 3)
        Else
            MyTABLE2(2, 8) = "N/C"
        End If
        If CountFSpass > 0 Then
            MyTABLE2(2, 9) = Math.Round(FSsumpass, 3)
        Else
            MyTABLE2(2, 9) = "N/C"
        End If
        If CountFSrot > 0 Then
            MyTABLE2(2, 10) = Math.Round(FSsumrot, 3)
        Else
            MyTABLE2(2, 10) = "N/C"
        End If

        '------------------------------------------
        If CountFSbasal > 0 Then
            MyTABLE2(2, 11) = Math.Round(FSsumbasal, 3)
        Else
            MyTABLE2(2, 11) = "N/C"
        End If

        If CountFSslope > 0 Then
            MyTABLE2(2, 12) = Math.Round(FSsumslope, 3)
        Else
            MyTABLE2(2, 12) = "N/C"
        End If
        '------------------------------------------

        If CountUSEDConf > 0 Then

            ' Confidence cells print the single extreme stage value found above, not a mean.
            MyTABLE2(3, 2) = Math.Round(MmaxConf, 2)
            MyTABLE2(3, 3) = Math.Round(MminConf, 2)
            MyTABLE2(3, 4) = Math.Round(VmaxConf, 2)
            MyTABLE2(3, 5) = Math.Round(DmaxConf, 2)
            MyTABLE2(3, 6) = Math.Round(DminConf, 2)

        Else
            MyTABLE2(3, 2) = "N/C"
            MyTABLE2(3, 3) = "N/C"
            MyTABLE2(3, 4) = "N/C"
            MyTABLE2(3, 5) = "N/C"
            MyTABLE2(3, 6) = "N/C"
        End If

        ' Settlement and each factor of safety have their own confidence counter, so a quantity
        ' enabled in no eligible stage prints N/C even when CountUSEDConf is positive.
        If CountDVConf > 0 Then
            MyTABLE2(3, 7) = Math.Round(DvMaxConf, 2)
        Else
            MyTABLE2(3, 7) = "N/C"
        End If
        If CountFSembedConf > 0 Then
            MyTABLE2(3, 8) = Math.Round(minFSembedConf, 3)
        Else
            MyTABLE2(3, 8) = "N/C"
        End If
        If CountFSpassConf > 0 Then
            MyTABLE2(3, 9) = Math.Round(minFSpassConf, 3)
        Else
            MyTABLE2(3, 9) = "N/C"
        End If
        If CountFSrotConf > 0 Then
            MyTABLE2(3, 10) = Math.Round(minFSrotConf, 3)
        Else
            MyTABLE2(3, 10) = "N/C"
        End If

        '--------------------------------------------------------
        If CountFSbasalConf > 0 Then
            MyTABLE2(3, 11) = Math.Round(minFSbasalConf, 3)
        Else
            MyTABLE2(3, 11) = "N/C"
        End If
        If CountFSslopeConf > 0 Then
            MyTABLE2(3, 12) = Math.Round(minFSslopeConf, 3)
        Else
            MyTABLE2(3, 12) = "N/C"
        End If
        '--------------------------------------------------------


        MyTABLE2(4, 2) = count
        ' The Data column reports how many values fed each average, and each count is converted to
        ' text on assignment.
        MyTABLE2(4, 3) = count
        MyTABLE2(4, 4) = count
        MyTABLE2(4, 5) = count
        MyTABLE2(4, 6) = count
        MyTABLE2(4, 7) = CountDV
        MyTABLE2(4, 8) = CountFSembed
        MyTABLE2(4, 9) = CountFSpass
        MyTABLE2(4, 10) = CountFSrot

        '-------------------------------------
        MyTABLE2(4, 11) = CountFSbasal
        MyTABLE2(4, 12) = CountFSslope
        '-------------------------------------

        cmt = "Statistical Analysis Results for All Stages " & tempTitleADD

        ' DrawTableGR renders MyTABLE2 with the title in cmt at MyXo, MyYo using the caller's
        ' fonts; the remaining arguments are literals.
        DrawTableGR(g, True, 2, 10, 1, MyXo, MyYo, MyTABLE2, True, cmt, 10, 640, MyFontTitle, MyFontCells, False)


        'add note
        cmt = "Notes: N/C= Not Calculated"
        If NumberOfFailedSpringRows > 0 Then
            cmt = cmt & vbCrLf
            ' The percentage is failed rows of stage 0 over rows per stage; e.g. 2 failed of opt +
            ' 1 = 8 gives 2 * 100 / 8 = 25, shown as 25% after rounding to one decimal.
            cmt = cmt & "Warning: Above Results do not include " & Math.Round((NumberOfFailedSpringRows * 100) / (opt + 1), 1) & "% Model Failure" & vbCrLf
            cmt = cmt & "Where results could not be obtained."
        End If

        ' The notes start below the table: with a second-dimension upper bound of 12, the offset
        ' is (12 + 1) * 20 + 30 = 290 units under MyYo.
        g.DrawString(cmt, MyFont, mySolidBrush, MyXo, MyYo + (MyTABLE2.GetUpperBound(1) + 1) * 20 + 30)
        MyFont.Dispose()
        mySolidBrush.Dispose()


    End Sub


    ''' <summary>
    ''' Draws the same summary for the single stage at index MyN in ST. Averages run over that
    ''' stage's non-failed rows. The Confidence column holds that stage's own
    ''' STAT_ConfidenceParameters values compared only with the starting values, so each confidence
    ''' counter ends at 0 or 1. Unit labels come from DS.ProjectInfo rather than MyU. ST(0) must
    ''' still exist because the row bound comes from it, and MyN must be a valid index into ST.
    ''' </summary>
    Sub DRAW_StatisticalSummaryTableStage(ByVal MyN As Integer, ByRef g As Graphics, ByRef ST As List(Of Stage), ByVal ShowSupportStats As Boolean, ByVal MyU As Integer, ByVal MyXo As Integer, ByVal MyYo As Integer, ByVal tempTitleADD As String, ByRef DS As DesignSection, ByVal MyFontTitle As Font, ByVal MyFontCells As Font)


        ' Same notes font and brush as in the all-stages routine; both are disposed after the
        ' notes are drawn.
        Dim MyFont As New Font("Arial", 10, FontStyle.Regular)
        Dim mySolidBrush As New SolidBrush(Color.Black)
        Dim cmt As String



        Dim k As Integer
        Dim kk As Integer                                               'stage counter
        ' opt is read from ST(0) even though only stage MyN is summarised, so stage MyN must have
        ' at least as many STAT entries as stage 0.
        Dim opt As Integer
        '----------------------------------------------------------
        Dim NumberOfFailedSpringRows As Integer = 0
        '----------------------------------------------------------


        opt = ST(0).STAT.GetUpperBound(0)


        'get data for summary table
        Dim count As Integer
        Dim Dmax As Double = 0
        Dim Dmin As Double = 0
        Dim DvMax As Double = 0
        Dim Mmax As Double = 0
        Dim Mmin As Double = 0
        Dim Vmax As Double = 0
        Dim sumDmax As Double = 0
        Dim sumDmin As Double = 0
        Dim sumDvMax As Double = 0
        Dim sumMmax As Double = 0
        Dim sumMmin As Double = 0
        Dim sumVmax As Double = 0
        Dim minFSembed As Double = 1000
        Dim minFSpass As Double = 1000
        Dim minFSrot As Double = 1000
        Dim minFSslope As Double = 1000
        Dim minFSbasal As Double = 1000
        Dim FSsumembed As Double = 0
        Dim FSsumpass As Double = 0
        Dim FSsumrot As Double = 0
        Dim FSsumbasal As Double = 0
        Dim FSsumslope As Double = 0

        Dim DmaxConf As Double = 0
        Dim DminConf As Double = 0
        Dim DvMaxConf As Double = 0
        Dim MmaxConf As Double = 0
        Dim MminConf As Double = 0
        Dim VmaxConf As Double = 0
        Dim minFSembedConf As Double = 1000
        Dim minFSpassConf As Double = 1000
        Dim minFSrotConf As Double = 1000
        Dim minFSslopeConf As Double = 1000
        Dim minFSbasalConf As Double = 1000

        Dim CountFSembed As Integer = 0
        Dim CountFSpass As Integer = 0
        Dim CountFSrot As Integer = 0
        Dim CountDV As Integer = 0              'count values in AVERAGE array
        Dim CountFSbasal As Integer = 0
        Dim CountFSslope As Integer = 0

        Dim CountFSembedConf As Integer = 0
        Dim CountFSpassConf As Integer = 0
        Dim CountFSrotConf As Integer = 0
        Dim CountUSEDConf As Integer = 0        'count values in CONFIDENCE array
        Dim CountDVConf As Integer = 0          'count values in CONFIDENCE array
        Dim CountFSbasalConf As Integer = 0
        Dim CountFSslopeConf As Integer = 0

        '----------

        If DS.UseSprings Then
            '-----------------------------------------------------------------
            For k = 0 To opt
                ' The failure count and the warning percentage come from stage MyN, the stage
                ' shown in this table.
                If ST(MyN).STAT(k).SpringHasFailed Then NumberOfFailedSpringRows = NumberOfFailedSpringRows + 1
            Next
            '-----------------------------------------------------------------
        End If


        '----------------------------------------------------------------


        '--------------------------------------------------------------------------
        'find max values of all stage stats 
        kk = MyN

        '--------------------------------------------------------------------------
        For k = 0 To opt

            'ignore springs that have failed
            If DS.UseSprings Then
                ' kk is fixed to MyN, so this loop covers one stage only; e.g. 8 rows with 1
                ' failure while springs are in use give count 7.
                If ST(kk).STAT(k).SpringHasFailed Then
                    'no additional margin
                    Continue For
                End If
            End If


            count = count + 1

            Mmax = Math.Max(ST(kk).STAT(k).Mmax, Mmax)
            Mmin = Math.Min(ST(kk).STAT(k).Mmin, Mmin)
            Dmax = Math.Max(ST(kk).STAT(k).Dmax, Dmax)
            Dmin = Math.Min(ST(kk).STAT(k).Dmin, Dmin)

            ' Settlement and factors of safety are accumulated only when this stage enables them;
            ' otherwise their counters stay 0 and the table prints N/C.
            If ST(kk).SETTL_Calc Then
                DvMax = Math.Max(ST(kk).STAT(k).Dvmax, DvMax)
            End If
            Vmax = Math.Max(Vmax, ST(kk).STAT(k).Vmax)

            If ST(kk).Use_FS_Embed Then
                minFSembed = Math.Min(minFSembed, ST(kk).STAT(k).FSembed)
            End If
            If ST(kk).Use_FS_PAS Then
                minFSpass = Math.Min(minFSpass, ST(kk).STAT(k).FSpass)
            End If
            If ST(kk).Use_FS_ROT Then
                minFSrot = Math.Min(minFSrot, ST(kk).STAT(k).FSrot)
            End If
            '-------------------------------------------------------------
            If ST(kk).Calculate_BasalFS And ST(kk).FS_BasalIsCalculated Then
                minFSbasal = Math.Min(minFSbasal, ST(kk).STAT(k).FSbasal)
            End If
            If ST(kk).AnalyzeSlopeStability And ST(kk).SlopeStabIsCalculated Then
                minFSslope = Math.Min(minFSslope, ST(kk).STAT(k).FSslope)
            End If
            '-------------------------------------------------------------

            'sum of all data
            sumDmax = sumDmax + ST(kk).STAT(k).Dmax
            ' These sums cover a single stage and are divided by count below to give the row mean.
            sumDmin = sumDmin + ST(kk).STAT(k).Dmin
            sumMmax = sumMmax + ST(kk).STAT(k).Mmax
            sumMmin = sumMmin + ST(kk).STAT(k).Mmin
            sumVmax = sumVmax + ST(kk).STAT(k).Vmax

            If ST(kk).SETTL_Calc Then
                sumDvMax = sumDvMax + ST(kk).STAT(k).Dvmax
                CountDV = CountDV + 1
            End If
            If ST(kk).Use_FS_Embed Then
                FSsumembed = FSsumembed + ST(kk).STAT(k).FSembed
                CountFSembed = CountFSembed + 1
            End If
            If ST(kk).Use_FS_PAS Then
                FSsumpass = FSsumpass + ST(kk).STAT(k).FSpass
                CountFSpass = CountFSpass + 1
            End If
            If ST(kk).Use_FS_ROT Then
                FSsumrot = FSsumrot + ST(kk).STAT(k).FSrot
                CountFSrot = CountFSrot + 1
            End If
            '-------------------------------------------------------------
            If ST(kk).Calculate_BasalFS And ST(kk).FS_BasalIsCalculated Then
                FSsumbasal = FSsumbasal + ST(kk).STAT(k).FSbasal
                CountFSbasal = CountFSbasal + 1
            End If
            If ST(kk).AnalyzeSlopeStability And ST(kk).SlopeStabIsCalculated Then
                FSsumslope = FSsumslope + ST(kk).STAT(k).FSslope
                CountFSslope = CountFSslope + 1
            End If
            '-------------------------------------------------------------

        Next

        'STATISTICS
        'max values of all stage springs - 1-time only
        If Not ST(kk).STAT_ConfidenceParameters.SpringHasFailed Then
            'confidence data available for this stage
            CountUSEDConf = CountUSEDConf + 1

            ' Only one confidence record exists here, so each Math.Max or Math.Min compares it
            ' with the starting 0, or 1000 for factors of safety; the result is the stage value
            ' limited by that start value.
            MmaxConf = Math.Max(ST(kk).STAT_ConfidenceParameters.Mmax, MmaxConf)
            MminConf = Math.Min(ST(kk).STAT_ConfidenceParameters.Mmin, MminConf)
            DmaxConf = Math.Max(ST(kk).STAT_ConfidenceParameters.Dmax, DmaxConf)
            DminConf = Math.Min(ST(kk).STAT_ConfidenceParameters.Dmin, DminConf)
            If ST(kk).SETTL_Calc Then
                CountDVConf = CountDVConf + 1
                DvMaxConf = Math.Max(ST(kk).STAT_ConfidenceParameters.Dvmax, DvMaxConf)
            End If

            VmaxConf = Math.Max(VmaxConf, ST(kk).STAT_ConfidenceParameters.Vmax)

            If ST(kk).Use_FS_Embed Then
                CountFSembedConf = CountFSembedConf + 1
                minFSembedConf = Math.Min(minFSembedConf, ST(kk).STAT_ConfidenceParameters.FSembed)
            End If
            If ST(kk).Use_FS_PAS Then
                CountFSpassConf = CountFSpassConf + 1
                minFSpassConf = Math.Min(minFSpassConf, ST(kk).STAT_ConfidenceParameters.FSpass)
            End If
            If ST(kk).Use_FS_ROT Then
                CountFSrotConf = CountFSrotConf + 1
                minFSrotConf = Math.Min(minFSrotConf, ST(kk).STAT_ConfidenceParameters.FSrot)
            End If
            '-------------------------------------------------------------
            If ST(kk).Calculate_BasalFS And ST(kk).FS_BasalIsCalculated Then
                minFSbasalConf = Math.Min(minFSbasalConf, ST(kk).STAT_ConfidenceParameters.FSbasal)
                CountFSbasalConf = CountFSbasalConf + 1
            End If
            If ST(kk).AnalyzeSlopeStability And ST(kk).SlopeStabIsCalculated Then
                minFSslopeConf = Math.Min(minFSslopeConf, ST(kk).STAT_ConfidenceParameters.FSslope)
                CountFSslopeConf = CountFSslopeConf + 1
            End If
            '-------------------------------------------------------------

        End If


        'average
        If count > 0 Then
            ' The division is guarded; if every row failed, count is 0 and rows 2 to 6 of the
            ' Average column print N/C.
            sumMmax = sumMmax / count
            sumMmin = sumMmin / count
            sumDmax = sumDmax / count
            sumDmin = sumDmin / count
            sumVmax = sumVmax / count
        End If

        If CountDV > 0 Then
            sumDvMax = sumDvMax / CountDV
        End If

        If CountFSembed > 0 Then
            FSsumembed = FSsumembed / CountFSembed
        End If

        If CountFSpass > 0 Then
            FSsumpass = FSsumpass / CountFSpass
        End If

        If CountFSrot > 0 Then
            FSsumrot = FSsumrot / CountFSrot
        End If

        '---------------------------------------------------
        If CountFSbasal > 0 Then
            FSsumbasal = FSsumbasal / CountFSbasal
        End If
        If CountFSslope > 0 Then
            FSsumslope = FSsumslope / CountFSslope
        End If
        '---------------------------------------------------

        'put data for summary table into array
        Dim MyTABLE2(4, 12) As String
        'col1
        MyTABLE2(0, 0) = "Parameter"
        ' Header cells and parameter names are identical to the all-stages table.
        MyTABLE2(1, 0) = "Units"
        MyTABLE2(2, 0) = "Average"
        MyTABLE2(3, 0) = "Confidence"
        MyTABLE2(4, 0) = "Number of"


        'col2
        MyTABLE2(0, 1) = "Description"
        MyTABLE2(1, 1) = " - "
        MyTABLE2(2, 1) = "Value"
        MyTABLE2(3, 1) = "Level " & Math.Round(DS.STAT_Confidence, 1) & "%"
        MyTABLE2(4, 1) = "Data"

        'col3
        MyTABLE2(0, 2) = "Max + Wall M"
        MyTABLE2(0, 3) = "Max - Wall M"
        MyTABLE2(0, 4) = "Max Shear V"
        MyTABLE2(0, 5) = "Max + Wall dx"
        MyTABLE2(0, 6) = "Max - Wall dx"
        MyTABLE2(0, 7) = "Max Settlement dv"
        MyTABLE2(0, 8) = "Toe FS Embedment"
        MyTABLE2(0, 9) = "Toe FS Passive"
        MyTABLE2(0, 10) = "Toe FS Rotation"
        MyTABLE2(0, 11) = "Basal FS Index"
        MyTABLE2(0, 12) = "Slope Stab. FS"

        'col4
        MyTABLE2(1, 2) = DS.ProjectInfo.UnitF & "-" & DS.ProjectInfo.UnitL & "/" & DS.ProjectInfo.UnitL
        ' Units are built from the project's unit strings; e.g. UnitF kN and UnitL m give kN-m/m
        ' for moments and kN/m for shear, and UnitD labels the three displacement rows.
        MyTABLE2(1, 3) = DS.ProjectInfo.UnitF & "-" & DS.ProjectInfo.UnitL & "/" & DS.ProjectInfo.UnitL
        MyTABLE2(1, 4) = DS.ProjectInfo.UnitF & "/" & DS.ProjectInfo.UnitL
        MyTABLE2(1, 5) = DS.ProjectInfo.UnitD
        MyTABLE2(1, 6) = DS.ProjectInfo.UnitD
        MyTABLE2(1, 7) = DS.ProjectInfo.UnitD
        MyTABLE2(1, 8) = " - "
        MyTABLE2(1, 9) = " - "
        MyTABLE2(1, 10) = " - "
        MyTABLE2(1, 11) = " - "
        MyTABLE2(1, 12) = " - "

        'col5
        'average values

        If count > 0 Then
            ' Averages are rounded to two decimals for forces and displacements and three for
            ' factors of safety, as in the all-stages table.
            MyTABLE2(2, 2) = Math.Round(sumMmax, 2)
            MyTABLE2(2, 3) = Math.Round(sumMmin, 2)
            MyTABLE2(2, 4) = Math.Round(sumVmax, 2)
            MyTABLE2(2, 5) = Math.Round(sumDmax, 2)
            MyTABLE2(2, 6) = Math.Round(sumDmin, 2)
        Else
            MyTABLE2(2, 2) = "N/C"
            MyTABLE2(2, 3) = "N/C"
            MyTABLE2(2, 4) = "N/C"
            MyTABLE2(2, 5) = "N/C"
            MyTABLE2(2, 6) = "N/C"
        End If

        If CountDV > 0 Then
            MyTABLE2(2, 7) = Math.Round(sumDvMax, 2)
        Else
            MyTABLE2(2, 7) = "N/C"
        End If
        If CountFSembed > 0 Then
            MyTABLE2(2, 8) = Math.Round(FSsumembed, 3)
        Else
            MyTABLE2(2, 8) = "N/C"
        End If
        If CountFSpass > 0 Then
            MyTABLE2(2, 9) = Math.Round(FSsumpass, 3)
        Else
            MyTABLE2(2, 9) = "N/C"
        End If
        If CountFSrot > 0 Then
            MyTABLE2(2, 10) = Math.Round(FSsumrot, 3)
        Else
            MyTABLE2(2, 10) = "N/C"
        End If

        '------------------------------------------
        If CountFSbasal > 0 Then
            MyTABLE2(2, 11) = Math.Round(FSsumbasal, 3)
        Else
            MyTABLE2(2, 11) = "N/C"
        End If

        If CountFSslope > 0 Then
            MyTABLE2(2, 12) = Math.Round(FSsumslope, 3)
        Else
            MyTABLE2(2, 12) = "N/C"
        End If
        '------------------------------------------

        If CountUSEDConf > 0 Then

            ' For one stage, each Confidence cell is that stage's own confidence record value
            ' rather than the extreme over several stages.
            MyTABLE2(3, 2) = Math.Round(MmaxConf, 2)
            MyTABLE2(3, 3) = Math.Round(MminConf, 2)
            MyTABLE2(3, 4) = Math.Round(VmaxConf, 2)
            MyTABLE2(3, 5) = Math.Round(DmaxConf, 2)
            MyTABLE2(3, 6) = Math.Round(DminConf, 2)

        Else
            MyTABLE2(3, 2) = "N/C"
            MyTABLE2(3, 3) = "N/C"
            MyTABLE2(3, 4) = "N/C"
            MyTABLE2(3, 5) = "N/C"
            MyTABLE2(3, 6) = "N/C"
        End If

        If CountDVConf > 0 Then
            MyTABLE2(3, 7) = Math.Round(DvMaxConf, 2)
        Else
            MyTABLE2(3, 7) = "N/C"
        End If
        If CountFSembedConf > 0 Then
            MyTABLE2(3, 8) = Math.Round(minFSembedConf, 3)
        Else
            MyTABLE2(3, 8) = "N/C"
        End If
        If CountFSpassConf > 0 Then
            MyTABLE2(3, 9) = Math.Round(minFSpassConf, 3)
        Else
            MyTABLE2(3, 9) = "N/C"
        End If
        If CountFSrotConf > 0 Then
            MyTABLE2(3, 10) = Math.Round(minFSrotConf, 3)
        Else
            MyTABLE2(3, 10) = "N/C"
        End If

        '--------------------------------------------------------
        If CountFSbasalConf > 0 Then
            MyTABLE2(3, 11) = Math.Round(minFSbasalConf, 3)
        Else
            MyTABLE2(3, 11) = "N/C"
        End If
        If CountFSslopeConf > 0 Then
            MyTABLE2(3, 12) = Math.Round(minFSslopeConf, 3)
        Else
            MyTABLE2(3, 12) = "N/C"
        End If
        '--------------------------------------------------------


        MyTABLE2(4, 2) = count
        ' Counts here are rows of stage MyN only, so they never exceed opt + 1.
        MyTABLE2(4, 3) = count
        MyTABLE2(4, 4) = count
        MyTABLE2(4, 5) = count
        MyTABLE2(4, 6) = count
        MyTABLE2(4, 7) = CountDV
        MyTABLE2(4, 8) = CountFSembed
        MyTABLE2(4, 9) = CountFSpass
        MyTABLE2(4, 10) = CountFSrot

        '-------------------------------------
        MyTABLE2(4, 11) = CountFSbasal
        MyTABLE2(4, 12) = CountFSslope
        '-------------------------------------

        cmt = "Statistical Analysis Results for Stage " & MyN & " " & tempTitleADD

        ' The title shows the raw index MyN, e.g. MyN 0 gives Stage 0; the third argument is 12
        ' here, where the all-stages call passes 10.
        DrawTableGR(g, True, 2, 12, 1, MyXo, MyYo, MyTABLE2, True, cmt, 10, 640, MyFontTitle, MyFontCells, False)

        'add note
        cmt = "Notes: N/C= Not Calculated"
        If NumberOfFailedSpringRows > 0 Then
            cmt = cmt & vbCrLf
            ' The percentage uses failed rows of stage MyN over opt + 1, e.g. 1 failed row of 8
            ' gives 12.5%.
            cmt = cmt & "Warning: Above Results do not include " & Math.Round((NumberOfFailedSpringRows * 100) / (opt + 1), 1) & "% Model Failure" & vbCrLf
            cmt = cmt & "Where results could not be obtained."
        End If

        ' The notes sit at MyYo + 290, just under the thirteen-row array, matching the all-stages
        ' routine.
        g.DrawString(cmt, MyFont, mySolidBrush, MyXo, MyYo + (MyTABLE2.GetUpperBound(1) + 1) * 20 + 30)
        MyFont.Dispose()
        mySolidBrush.Dispose()


    End Sub


End Module
