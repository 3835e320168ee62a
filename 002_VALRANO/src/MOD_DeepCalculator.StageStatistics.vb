' Computes per-stage result statistics for a wall analysis that is repeated over several samples,
' then reduces those samples to confidence values. CALC_StageStatistics runs once per sample index
' nI and fills ST(i).STAT(nI) for every stage. It reads the wall result arrays, the stage's
' factor-of-safety and settlement results, and the support forces. CALC_ConfidenceLevels then
' walks the stages through CALC_StageConfidenceLevels, which gathers each quantity across all STAT
' slots into one array, passes it to Calculate_ConfidenceLevels and keeps one of its two outputs
' in STAT_ConfidenceParameters. Every STAT slot up to its upper bound is read, so all slots must
' be filled before the confidence pass runs. When springs are used, samples flagged
' SpringHasFailed are left out and counted instead of being used.
Partial Module MOD_DeepCalculator
    Public Sub CALC_StageStatistics(ByRef ST As List(Of Stage), ByRef MyW As WallResults, _
                                    ByRef SP As List(Of Support), ByVal nI As Integer, _
                                    ByRef UseSprings As Boolean, ByRef MyScratch As ScratchWriter)

        Dim i, j, k As Integer
        ' nj is -1 when there are no supports, which skips the anchor-force section further down.
        Dim nj As Integer = SP.Count - 1
        Dim Vmax, Vmin As Double

        ' go through all stages
        For i = 0 To ST.Count - 1
            ' Get max/min moment
            Vmax = 0.0#
            ' Both extremes start at zero, so Mmax is never below 0 and Mmin is never above 0;
            ' sign-flipped moments of {3, 5, 1} give Mmax = 5 and Mmin = 0.
            Vmin = 0.0#
            For j = 0 To MyW.M.GetUpperBound(0)
                ' Rows along the first dimension of M are scanned while column i selects the
                ' stage; each moment is negated and divided by MyW.S before it is compared.
                Vmax = Math.Max(-MyW.M(j, i) / MyW.S, Vmax)
                Vmin = Math.Min(-MyW.M(j, i) / MyW.S, Vmin)
            Next j
            ST(i).STAT(nI).Mmax = Vmax
            ST(i).STAT(nI).Mmin = Vmin
            ' Get max/min deflection
            Vmax = 0.0#
            Vmin = 0.0#
            ' This loop and the shear loop take their row count from M, so dx, VJ and VI need at
            ' least as many rows as M.
            For j = 0 To MyW.M.GetUpperBound(0)
                Vmax = Math.Max(MyW.dx(j, i), Vmax)
                Vmin = Math.Min(MyW.dx(j, i), Vmin)
            Next j
            ST(i).STAT(nI).Dmax = Vmax
            ST(i).STAT(nI).Dmin = Vmin
            ' Get max shear
            Vmax = 0.0#
            Vmin = 0.0#
            For j = 0 To MyW.M.GetUpperBound(0)
                Vmax = Math.Max(Math.Abs(MyW.VJ(j, i)) / MyW.S, Vmax)
                ' Vmin is reused here as the running maximum of |VI|/S, so both ends are covered;
                ' a largest |VJ|/S of 40 and a largest |VI|/S of 55 store Vmax = 55.
                Vmin = Math.Max(Math.Abs(MyW.VI(j, i)) / MyW.S, Vmin)
            Next j
            ST(i).STAT(nI).Vmax = Math.Max(Vmax, Vmin)

            ' Factors of Safety
            If ST(i).Use_FS_Embed Then
                ' The stage's toe factor is copied only when that check is enabled; -1 marks a
                ' check that is switched off.
                ST(i).STAT(nI).FSembed = ST(i).ToeFSembed
            Else
                ST(i).STAT(nI).FSembed = -1.0#
            End If
            If ST(i).Use_FS_PAS Then
                ST(i).STAT(nI).FSpass = ST(i).ToeFSpas
            Else
                ST(i).STAT(nI).FSpass = -1.0#
            End If
            If ST(i).Use_FS_ROT Then
                ST(i).STAT(nI).FSrot = ST(i).ToeFSrot
            Else
                ST(i).STAT(nI).FSrot = -1.0#
            End If

            ' basal
            If ST(i).Calculate_BasalFS And ST(i).FS_BasalIsCalculated Then
                ' Basal stability is recorded only when it was requested and also actually
                ' calculated; otherwise the slot holds -1.
                ST(i).STAT(nI).FSbasal = ST(i).FS_BasalStability
            Else
                ST(i).STAT(nI).FSbasal = -1.0#
            End If
            ' slope
            If ST(i).SlopeStabIsCalculated And ST(i).AnalyzeSlopeStability Then
                ' Even when the slope analysis ran, a missing rotational factor still stores -1.
                If ST(i).SlopeS.FSrotExists Then
                    ST(i).STAT(nI).FSslope = ST(i).SlopeS.FSrot
                Else
                    ST(i).STAT(nI).FSslope = -1.0#
                End If
            Else
                ST(i).STAT(nI).FSslope = -1.0#
            End If

            ' ============================================================================
            '   deformations
            ' -----------------------------------------------------------------------------
            If ST(i).SETTL_Calculated And ST(i).SETTL_Calc Then
                ' Dvmax starts at zero, so settlements that are all negative give 0. When either
                ' settlement flag is false, this slot keeps whatever Dvmax it already held.
                ST(i).STAT(nI).Dvmax = 0.0#
                For k = 0 To ST(i).SETTL_dv.GetUpperBound(0)
                    ST(i).STAT(nI).Dvmax = Math.Max(ST(i).STAT(nI).Dvmax, ST(i).SETTL_dv(k))
                Next k
            End If

            ' ============================================================================
            '   support forces
            ' -----------------------------------------------------------------------------
            ' output results to Scratch
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        Statistical Embedmened Factor of Safety: FSembed= " & ST(i).STAT(nI).FSembed)
            ' Scratch output is optional and logs only the five factors of safety for this stage
            ' and sample.
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        Statistical Passive Factor of Safety: FSpass= " & ST(i).STAT(nI).FSpass)
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        Statistical Rotation Factor of Safety: FSrot= " & ST(i).STAT(nI).FSrot)
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        Statistical Basal Factor of Safety: FSbas= " & ST(i).STAT(nI).FSbasal)
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("        Statistical Slope Factor of Safety: FSslope= " & ST(i).STAT(nI).FSslope)


            ' anchor forces
            ' ------------------------------------------
            If nj >= 0 Then

                For j = 0 To nj
                    ' IsActive is indexed by stage, so supports that are inactive in stage i keep
                    ' the Rmax/Rmin entries they already had.
                    If SP(j).IsActive(i) Then
                        ' result for max & min tendon force
                        ST(i).STAT(nI).Rmax(j) = Math.Max(ST(i).STAT(nI).Rmax(j), SP(j).Fx(i)) / SP(j).S
                        ST(i).STAT(nI).Rmin(j) = Math.Min(ST(i).STAT(nI).Rmin(j), SP(j).Fx(i)) / SP(j).S
                    End If
                Next j
            End If
            '============================================================================
            '   spring analysis
            ' ---------------------------------------------------------------------------
            If UseSprings Then
                ' SpringHasFailed is written only when springs are used; otherwise it keeps its
                ' earlier value, and the confidence pass reads it only when DS.UseSprings is set.
                If ST(i).SpringIsCalculated Then
                    ST(i).STAT(nI).SpringHasFailed = False
                Else
                    ST(i).STAT(nI).SpringHasFailed = True
                End If
            End If
            '------------------------------------------
        Next i

    End Sub
    '
    ' ---------------------------------------------------------------------------------------------
    '       computes confidence levels for one stage
    ' -----------------------------------------------------------------------------------------------------------
    '
    Public Sub CALC_StageConfidenceLevels(ByVal MyN As Integer, ByRef ST As Stage, ByRef MyW As WallResults, _
                                          ByRef SP As List(Of Support), _
                                          ByVal MyConf As Double, _
                                          ByRef DS As DesignSection)
        ' Collects one stage's values across all samples, quantity by quantity, and reduces each
        ' collection with Calculate_ConfidenceLevels. Results go to ST.STAT_ConfidenceParameters.
        Dim nj As Integer
        ' nSp stays 0 on the path without springs and is passed as the count argument; the spring
        ' path passes Ndel, the number of excluded samples, in that position.
        Dim nSp As Integer = 0
        ' nS0 is the highest sample index, for example 99 for 100 samples, and each collection
        ' gathers slots 0 through nS0.
        Dim nS0 As Integer = ST.STAT.GetUpperBound(0)
        Dim Vsort() As Double
        Dim Ndel As Integer
        Dim Mbest, Dbest As Double
        Dim check As Boolean
        Dim j, i As Integer

        '=================================================================================
        '   init
        ' ----------------------------------------------------------------------------------
        Try
            ' A failure while sizing the anchor arrays is swallowed, and the arrays are left as
            ' they were.
            nj = SP.Count - 1
            If nj >= 0 Then
                ReDim ST.STAT_ConfidenceParameters.Rmax(0 To nj)
                ReDim ST.STAT_ConfidenceParameters.Rmin(0 To nj)
            End If
        Catch ex As Exception

        End Try
        '
        '=================================================================================
        '    Calculate Bending Moment Statistics (if spring analysis is not requested
        ' ---------------------------------------------------------------------------------
        If Not DS.UseSprings Then


            '----------------------------------------------
            '   M+
            ReDim Vsort(0 To nS0)
            For i = 0 To nS0
                Vsort(i) = ST.STAT(i).Mmax
            Next i
            ' Only the Boolean from the M+ call sets SpringHasFailed on the confidence parameters;
            ' the results of the later calls are not used.
            check = Calculate_ConfidenceLevels(Vsort, nSp, MyConf, Mbest, Dbest)
            If Not check Then
                ST.STAT_ConfidenceParameters.SpringHasFailed = True
            Else
                ST.STAT_ConfidenceParameters.SpringHasFailed = False
            End If
            ' The first output is kept for Mmax, Vmax, Dmax, Dvmax and Rmax, and the second output
            ' for Mmin, Dmin, the factors of safety and Rmin.
            ST.STAT_ConfidenceParameters.Mmax = Mbest
            ' -----------------------------------------------
            '   M-
            For i = 0 To nS0
                Vsort(i) = ST.STAT(i).Mmin
            Next i
            check = Calculate_ConfidenceLevels(Vsort, nSp, MyConf, Mbest, Dbest)
            ST.STAT_ConfidenceParameters.Mmin = Dbest
            ' --------------------------------------------
            '   Vmax
            For i = 0 To nS0
                Vsort(i) = ST.STAT(i).Vmax
            Next i
            check = Calculate_ConfidenceLevels(Vsort, nSp, MyConf, Mbest, Dbest)
            ST.STAT_ConfidenceParameters.Vmax = Mbest
            ' ---------------------------------------------
            '   Dhmax
            For i = 0 To nS0
                Vsort(i) = ST.STAT(i).Dmax
            Next i
            check = Calculate_ConfidenceLevels(Vsort, nSp, MyConf, Mbest, Dbest)
            ST.STAT_ConfidenceParameters.Dmax = Mbest
            ' -----------------------------------------------
            '   Dhmin
            For i = 0 To nS0
                Vsort(i) = ST.STAT(i).Dmin
            Next i
            check = Calculate_ConfidenceLevels(Vsort, nSp, MyConf, Mbest, Dbest)
            ST.STAT_ConfidenceParameters.Dmin = Dbest
            ' ---------------------------------------------
            '   Dvmax 
            Mbest = 0.0#
            Dbest = 0.0#
            If ST.SETTL_Calculated And ST.SETTL_Calc Then
                For i = 0 To nS0
                    Vsort(i) = ST.STAT(i).Dvmax
                Next i
                check = Calculate_ConfidenceLevels(Vsort, nSp, MyConf, Mbest, Dbest)
                ST.STAT_ConfidenceParameters.Dvmax = Mbest
            End If
            ' ---------------------------------------------
            '   FSembed 
            If ST.Use_FS_Embed Then
                ' Factors are gathered only for enabled checks, so the -1 marker for a
                ' switched-off check is not mixed into these collections.
                For i = 0 To nS0
                    Vsort(i) = ST.STAT(i).FSembed
                Next i
                check = Calculate_ConfidenceLevels(Vsort, nSp, MyConf, Mbest, Dbest)
                ST.STAT_ConfidenceParameters.FSembed = Dbest
            End If
            ' ---------------------------------------------
            '   FSrot
            If ST.Use_FS_ROT Then
                For i = 0 To nS0
                    Vsort(i) = ST.STAT(i).FSrot
                Next i
                check = Calculate_ConfidenceLevels(Vsort, nSp, MyConf, Mbest, Dbest)
                ST.STAT_ConfidenceParameters.FSrot = Dbest
            End If
            ' ---------------------------------------------
            '   FSpas
            If ST.Use_FS_PAS Then
                For i = 0 To nS0
                    Vsort(i) = ST.STAT(i).FSpass
                Next i
                check = Calculate_ConfidenceLevels(Vsort, nSp, MyConf, Mbest, Dbest)
                ST.STAT_ConfidenceParameters.FSpass = Dbest
            End If

            ' -----------------------------------------------
            '   FSbasal 
            If ST.Calculate_BasalFS And ST.FS_BasalIsCalculated Then
                For i = 0 To nS0
                    Vsort(i) = ST.STAT(i).FSbasal
                Next i
                check = Calculate_ConfidenceLevels(Vsort, nSp, MyConf, Mbest, Dbest)
                ST.STAT_ConfidenceParameters.FSbasal = Dbest
            End If
            ' -----------------------------------------------
            '   FSslope 
            If ST.AnalyzeSlopeStability And ST.SlopeStabIsCalculated Then
                ' Samples where no rotational slope factor existed hold -1, and they are included
                ' in this collection.
                For i = 0 To nS0
                    Vsort(i) = ST.STAT(i).FSslope
                Next i
                check = Calculate_ConfidenceLevels(Vsort, nSp, MyConf, Mbest, Dbest)
                ST.STAT_ConfidenceParameters.FSslope = Dbest
            End If

            '----------------------------------------------------
            '   anchors
            ' ---------------------------------------------------
            Try
                ' The loop bound comes from DS.Supports, but SP and the Rmax/Rmin arrays sized
                ' from SP.Count are indexed. The counts must agree; otherwise the exception is
                ' caught and the remaining supports are left unset.
                nj = DS.Supports.Count - 1
                If nj >= 0 Then
                    For j = 0 To nj

                        ' Supports inactive in this stage (MyN) get no confidence values.
                        If SP(j).IsActive(MyN) Then
                            For i = 0 To nS0
                                Vsort(i) = ST.STAT(i).Rmax(j)
                            Next i
                            check = Calculate_ConfidenceLevels(Vsort, nSp, MyConf, Mbest, Dbest)
                            ST.STAT_ConfidenceParameters.Rmax(j) = Mbest

                            For i = 0 To nS0
                                Vsort(i) = ST.STAT(i).Rmin(j)
                            Next i
                            check = Calculate_ConfidenceLevels(Vsort, nSp, MyConf, Mbest, Dbest)
                            ST.STAT_ConfidenceParameters.Rmin(j) = Dbest

                        End If
                    Next j
                End If

            Catch ex As Exception

            End Try
        End If

        ' =============================================================================
        '   Calculate Bending Moment Statistics (IF SPRING analysis is requested
        ' -----------------------------------------------------------------------------
        If DS.UseSprings Then
            ' On the spring path, each quantity is rebuilt from only the samples whose spring
            ' analysis succeeded.
            ReDim Vsort(0 To nS0)
            nSp = -1
            Ndel = 0
            ' With five samples where sample 2 failed, Vsort ends with four values (indices 0 to
            ' 3) and Ndel = 1.
            For i = 0 To nS0
                If Not ST.STAT(i).SpringHasFailed Then
                    nSp += 1
                    ' ReDim Preserve shrinks Vsort to one element at the first kept sample, then
                    ' grows it by one per kept sample, so its length equals the number of samples
                    ' kept.
                    ReDim Preserve Vsort(0 To nSp)
                    Vsort(nSp) = ST.STAT(i).Mmax
                Else
                    Ndel += 1
                End If
            Next i

            ' --------------------------------------------------------------
            '   M+
            check = Calculate_ConfidenceLevels(Vsort, Ndel, MyConf, Mbest, Dbest)
            ' As on the path without springs, only the M+ result decides SpringHasFailed on the
            ' confidence parameters.
            If Not check Then
                ST.STAT_ConfidenceParameters.SpringHasFailed = True
            Else
                ST.STAT_ConfidenceParameters.SpringHasFailed = False
            End If
            ST.STAT_ConfidenceParameters.Mmax = Mbest
            ' ------------------------------------------------------
            '   M-
            nSp = -1
            Ndel = 0
            For i = 0 To nS0
                If Not ST.STAT(i).SpringHasFailed Then
                    nSp += 1
                    ReDim Preserve Vsort(0 To nSp)
                    Vsort(nSp) = ST.STAT(i).Mmin
                Else
                    Ndel += 1
                End If
            Next i
            ' Outputs are cleared before every call on this path.
            Dbest = 0.0#
            Mbest = 0.0#
            check = Calculate_ConfidenceLevels(Vsort, Ndel, MyConf, Mbest, Dbest)
            ST.STAT_ConfidenceParameters.Mmin = Dbest
            ' ------------------------------------------------------------
            '   V max
            nSp = -1
            Ndel = 0
            For i = 0 To nS0
                If Not ST.STAT(i).SpringHasFailed Then
                    nSp += 1
                    ReDim Preserve Vsort(0 To nSp)
                    Vsort(nSp) = ST.STAT(i).Vmax
                Else
                    Ndel += 1
                End If
            Next i
            Dbest = 0.0#
            Mbest = 0.0#
            check = Calculate_ConfidenceLevels(Vsort, Ndel, MyConf, Mbest, Dbest)
            ST.STAT_ConfidenceParameters.Vmax = Mbest
            '-------------------------------------------------------------------
            ' Dhmax
            nSp = -1
            Ndel = 0
            For i = 0 To nS0
                If Not ST.STAT(i).SpringHasFailed Then
                    nSp += 1
                    ReDim Preserve Vsort(0 To nSp)
                    Vsort(nSp) = ST.STAT(i).Dmax
                Else
                    Ndel += 1
                End If
            Next i
            Dbest = 0.0#
            Mbest = 0.0#
            check = Calculate_ConfidenceLevels(Vsort, Ndel, MyConf, Mbest, Dbest)
            ST.STAT_ConfidenceParameters.Dmax = Mbest
            '-------------------------------------------------------------------
            ' Dhmin
            nSp = -1
            Ndel = 0
            For i = 0 To nS0
                If Not ST.STAT(i).SpringHasFailed Then
                    nSp += 1
                    ReDim Preserve Vsort(0 To nSp)
                    Vsort(nSp) = ST.STAT(i).Dmin
                Else
                    Ndel += 1
                End If
            Next i
            Dbest = 0.0#
            Mbest = 0.0#
            check = Calculate_ConfidenceLevels(Vsort, Ndel, MyConf, Mbest, Dbest)
            ST.STAT_ConfidenceParameters.Dmin = Dbest

            '-------------------------------------------------------------------
            ' Dvmax
            nSp = -1
            Ndel = 0
            For i = 0 To nS0
                If Not ST.STAT(i).SpringHasFailed Then
                    ' Without settlement results nothing is collected, although failed samples are
                    ' still counted, and the call below is skipped.
                    If ST.SETTL_Calc And ST.SETTL_Calculated Then
                        nSp += 1
                        ReDim Preserve Vsort(0 To nSp)
                        Vsort(nSp) = ST.STAT(i).Dvmax
                    End If
                Else
                    Ndel += 1
                End If
            Next i
            Dbest = 0.0#
            Mbest = 0.0#
            If ST.SETTL_Calc And ST.SETTL_Calculated Then
                check = Calculate_ConfidenceLevels(Vsort, Ndel, MyConf, Mbest, Dbest)
                ' Dvmax is stored only when settlement was both requested and calculated.
                ST.STAT_ConfidenceParameters.Dvmax = Mbest
            End If

            '----------------------------------------------------------------
            '   FSemb
            If ST.Use_FS_Embed Then
                ' Factors of safety are collected only for checks enabled on this stage, with the
                ' same exclusion of failed samples.
                nSp = -1
                Ndel = 0
                For i = 0 To nS0
                    If Not ST.STAT(i).SpringHasFailed Then
                        nSp += 1
                        ReDim Preserve Vsort(0 To nSp)
                        Vsort(nSp) = ST.STAT(i).FSembed
                    Else
                        Ndel += 1
                    End If
                Next i
                Dbest = 0.0#
                Mbest = 0.0#
                check = Calculate_ConfidenceLevels(Vsort, Ndel, MyConf, Mbest, Dbest)
                ST.STAT_ConfidenceParameters.FSembed = Dbest

            End If
            '-------------------------------------------------------------------
            '   FSrot
            If ST.Use_FS_ROT Then
                nSp = -1
                Ndel = 0
                For i = 0 To nS0
                    If Not ST.STAT(i).SpringHasFailed Then
                        nSp += 1
                        ReDim Preserve Vsort(0 To nSp)
                        Vsort(nSp) = ST.STAT(i).FSrot
                    Else
                        Ndel += 1
                    End If
                Next i
                Dbest = 0.0#
                Mbest = 0.0#
                check = Calculate_ConfidenceLevels(Vsort, Ndel, MyConf, Mbest, Dbest)
                ST.STAT_ConfidenceParameters.FSrot = Dbest
            End If
            '-------------------________
            '   FSpas
            If ST.Use_FS_PAS Then
                nSp = -1
                Ndel = 0
                For i = 0 To nS0
                    If Not ST.STAT(i).SpringHasFailed Then
                        nSp += 1
                        ReDim Preserve Vsort(0 To nSp)
                        Vsort(nSp) = ST.STAT(i).FSpass
                    Else
                        Ndel += 1
                    End If
                Next i
                Dbest = 0.0#
                Mbest = 0.0#
                check = Calculate_ConfidenceLevels(Vsort, Ndel, MyConf, Mbest, Dbest)
                ST.STAT_ConfidenceParameters.FSpass = Dbest
            End If
            '----------------------------------------------------
            '   anchors
            ' ---------------------------------------------------
            Try
                ' There is no guard for zero supports here; with nj = -1 the loop simply runs zero
                ' times.
                nj = DS.Supports.Count - 1
                For j = 0 To nj
                    '=======================================================================================================================================
                    If SP(j).IsActive(MyN) Then
                        ' Each active support gets two collections of its own, for Rmax and Rmin,
                        ' and each counts its failed samples separately.
                        nSp = -1
                        Ndel = 0
                        For i = 0 To nS0
                            If Not ST.STAT(i).SpringHasFailed Then
                                nSp += 1
                                ReDim Preserve Vsort(0 To nSp)
                                Vsort(nSp) = ST.STAT(i).Rmax(j)
                            Else
                                Ndel += 1
                            End If
                        Next i
                        Dbest = 0.0#
                        Mbest = 0.0#
                        check = Calculate_ConfidenceLevels(Vsort, Ndel, MyConf, Mbest, Dbest)
                        ' The first output goes to Rmax(j) and, below, the second output goes to
                        ' Rmin(j), which keeps the same split as the path without springs.
                        ST.STAT_ConfidenceParameters.Rmax(j) = Mbest
                        ' ----------------------------
                        nSp = -1
                        Ndel = 0
                        For i = 0 To nS0
                            If Not ST.STAT(i).SpringHasFailed Then
                                nSp += 1
                                ReDim Preserve Vsort(0 To nSp)
                                Vsort(nSp) = ST.STAT(i).Rmin(j)
                            Else
                                Ndel += 1
                            End If
                        Next i
                        Dbest = 0.0#
                        Mbest = 0.0#
                        check = Calculate_ConfidenceLevels(Vsort, Ndel, MyConf, Mbest, Dbest)
                        ST.STAT_ConfidenceParameters.Rmin(j) = Dbest

                    End If
                Next j
            Catch ex As Exception

            End Try
        End If
        '*******************************************************************************************
    End Sub
    '
    ' ---------------------------------------------------------------------------------------------
    '       computes statistics for all stages 
    ' -----------------------------------------------------------------------------------------------------------
    '
    Public Sub CALC_ConfidenceLevels(ByRef ST As List(Of Stage),
                           ByRef MyW As WallResults, _
                           ByRef SP As List(Of Support),
                           ByVal MyConf As Double,
                           ByRef DS As DesignSection)
        Dim MyN As Integer
        ' Each stage is passed with its own index, which CALC_StageConfidenceLevels uses to test
        ' IsActive on the supports.
        For MyN = 0 To ST.Count - 1
            CALC_StageConfidenceLevels(MyN, ST(MyN), MyW, SP, MyConf, DS)
        Next

    End Sub

End Module
