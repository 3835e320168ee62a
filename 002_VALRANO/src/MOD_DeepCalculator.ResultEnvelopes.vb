' Prepares and post-processes per-stage results for a retaining wall analysis. It starts the
' driving-side (active) pressure calculation for a stage and scales earth and water pressures by
' load-combination factors. It also folds stage results into envelopes: support forces and
' stress-check ratios per support, and wall moment, shears and displacement per stage over a
' shared elevation grid that grows when the wall reaches past it. The caller-owned envelope arrays
' only move toward larger magnitudes, so repeated calls, such as one per load combination,
' accumulate extremes. Stages that use springs whose springs are not yet calculated are left out
' of the reaction and wall envelopes.
Imports System.Windows.Forms
Imports VALRANO.FileIO
Imports System.Math
Imports VALRANO.Mod_FEM
Imports VALRANO.Mod_RakersAnchors
Imports VALRANO.MOD_4NodesProgressBar
Imports VALRANO.MOD_CSV_FILES
Imports VALRANO.MOD_DEEPEX_Plots
Imports VALRANO.Mod_FLOWNET
Imports VALRANO.MODGantryCrane
Imports VALRANO.MOD_DesignSectionClass
Imports VALRANO.MOD_WallTemplate
Imports VALRANO.Mod_Excav_Bottom
Imports VALRANO.MOD_3DDeep_Forces
Imports VALRANO.Mod_Transform_GEO
Imports VALRANO.DRIVE_NET
Imports VALRANO.MOD_UnitSystem
Imports VALRANO.MOD_Tools
Imports VALRANO.MOD_WallLateral_Spring
Imports VALRANO.MODprojectInfo
Imports VALRANO.MOD_ALL_PHASES_NET
Imports VALRANO.Mod_Math
Imports VALRANO.MODETABS
Imports VALRANO.MODGeneralTools
Imports GMap.NET
Imports VALRANO.MOD_XmlResults
Imports VALRANO.MOD_3D_Project
Imports VALRANO.MOD_Supports
Imports VALRANO.MOD_PileGroup
Imports VALRANO.MODsoils
Imports VALRANO.MOD_RT_WALL
Imports VALRANO.MOD_StageClass
Imports VALRANO.MOD_DockSide3D
Imports VALRANO.QuickCalc.UI
Imports VALRANO._quickCalc.UI
Imports VALRANO.MOD_ScratchWriter

Partial Module MOD_DeepCalculator

    ''' <summary>
    ''' Runs the driving-side pressure setup for stage MyN in a fixed order: base Ka values first,
    ''' then an optional wall-friction or RT-wall recalculation, and finally the wall spring update.
    ''' The spring update always runs last, so it sees whichever pressures the branches left behind.
    ''' </summary>
    Public Sub SetupActiveEarthPressuresInitial(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef Dr_Side As Integer, ByRef MyW As WallResults,
                                                ByRef MyST As Stage, ByRef EchoString As String, ByRef MySpaceS As String,
                                                ByRef MyXML As MyXML_Result,
                                                ByRef MyWinst As WallInstance, ByRef Windex As Integer, ByRef TXT_Up As TextBox, ByRef MySoils() As Soil,
                                                ByRef MyScratch As ScratchWriter, ByRef Soils() As Soil)

        ' Calc_Message is module-level and is overwritten here, not appended to, so it only
        ' carries this stage's heading.
        Calc_Message = "Stage " & MyN & " Calculations " & vbNewLine
        Calc_Message &= "Conventional: Active Driving Pressure Calculations" & vbNewLine

        ' Progress output is best effort: a failure to update the text box or the scratch file is
        ' swallowed and does not stop the calculation.
        Try
            Update_TXTbox(TXT_Up, Calc_Message)
            If MyScratch IsNot Nothing Then
                MyScratch.WriteMSG(MySpaceS & "Conventional: Active Driving Pressure Calculations")
            End If
        Catch ex As Exception
        End Try

        ' Drive_Ka is called before any branch, so both the friction recalculations and the spring
        ' update start from its results.
        Drive_Ka(MyN, MyW, Dr_Side)
        ' The RT-wall flag takes precedence; the stage's wall-friction option and the
        ' inclined-wall path are only looked at when it is off.
        If MyWinst.UseRT_Wall = False Then
            ' An inclined wall goes through the friction recalculation even when the stage has
            ' wall friction switched off.
            If MyST.UseWallFRA = True Or MyWinst.WallIsInclined Then
                If MyWinst.WallIsInclined = True Then
                    MyXML.Add_SimpleText("Wall friction is used on the driving side. Recalculate driving lateral soil pressures for vertical wall:")
                    Drive_ReCALC_WallFriction_With_Bwall(MyN, Dr_Side, MyW, MyST, False, True, EchoString, MySpaceS & vbTab, MyWinst, Soils)
                    If MyScratch IsNot Nothing Then
                        MyScratch.WriteMSG(EchoString)
                    End If
                Else
                    MyXML.Add_SimpleText("Wall friction is used on the driving side. Recalculate driving lateral soil pressures for vertical wall:")
                    ' EchoString is cleared only on this path, so the recalculation writes into an
                    ' empty buffer before it is copied to the scratch file.
                    EchoString = ""
                    Drive_ReCALC_WallFriction(MyN, Dr_Side, MyW, MyST, EchoString, MySpaceS & vbTab, True, MyXML, MyWinst, Soils, DS.ProjectInfo)
                    If MyScratch IsNot Nothing Then
                        MyScratch.WriteMSG(EchoString)
                    End If
                End If

            End If
        ElseIf MyWinst.UseRT_Wall = True Then
            EchoString = ""
            ' The RT-wall angles are read from the staging entry at Windex and must be set on MyW
            ' before the recalculation below uses them.
            Set_RT_Wall_Angles(DS.Staging(Windex).RT_Wal, MyW, MyWinst)
            Drive_ReCALC_WallFriction_With_Bwall(MyN, Dr_Side, MyW, MyST, False, True, EchoString, MySpaceS & vbTab, MyWinst, Soils)
            If MyScratch IsNot Nothing Then
                MyScratch.WriteMSG(EchoString)
            End If
            ' Clearing EchoString here stops the RT-wall text from being returned to the caller by
            ' reference.
            EchoString = ""
        End If

        ' The final argument 1 and the True flag are passed the same way on every path through
        ' this routine.
        MODIFY_WALLsprings_ChangeKa(Windex, MyW, MyN, DS.Soil_Changes, MyST, DS.ProjectInfo.UnitSystem, MySoils, DS.ProjectInfo, True, MyWinst, 1)

    End Sub
    ''' <summary>
    ''' With ResetAll the module-wide IsCalculated flag and the five flags of every stage are
    ''' cleared. Otherwise only stage MyN is cleared, MyN must be a valid index, and the module flag
    ''' is left as it is.
    ''' </summary>
    Public Sub ResetCalculated(ByRef MyST As List(Of Stage), ByVal MyN As Integer, ByVal ResetAll As Boolean)
        Dim I As Integer
        If ResetAll = True Then
            IsCalculated = False
            For I = 0 To MyST.Count - 1
                MyST(I).IsCalculated = False
                MyST(I).SpringIsCalculated = False
                MyST(I).FlowNetIsCalculated = False
                MyST(I).FEM_IsCalculated = False
                MyST(I).FEM_ResultsAvailable = False
            Next
        Else
            MyST(MyN).IsCalculated = False
            MyST(MyN).SpringIsCalculated = False
            MyST(MyN).FlowNetIsCalculated = False
            MyST(MyN).FEM_IsCalculated = False
            MyST(MyN).FEM_ResultsAvailable = False
        End If
    End Sub
    ''' <summary>
    ''' Recomputes each support's reaction range and its largest stress-check ratios over the stages
    ''' where the support is active. It also raises DS.STRmax, which is never lowered here, so it
    ''' keeps the largest check seen across calls.
    ''' </summary>
    Public Sub Calculate_RsupportEnvelopes(ByRef SP As List(Of Support), ByRef DS As DesignSection, ByRef MyScratch As ScratchWriter)
        Dim I As Integer
        ' An empty list skips everything, including the reads of SP(0) below.
        If SP.Count - 1 >= 0 Then
            For I = 0 To SP.Count - 1
                ' Rmax and Rmin restart at zero, so the range always includes zero. For example,
                ' with Fx of 50 and 80 in the active stages, the result is Rmax = 80 and Rmin = 0.
                SP(I).Rmax = 0
                SP(I).Rmin = 0
            Next
            Dim J As Integer
            ' The stage count is taken from the first support, so every support is expected to
            ' have IsActive, Fx and the stress-check arrays at least this long.
            Dim K As Integer = SP(0).IsActive.GetUpperBound(0)
            For I = 0 To SP.Count - 1
                SP(I).StressCheckMax = 0
                SP(I).StressCheckMaxGEO = 0
                SP(I).StressCheckMaxSTR = 0
                For J = 0 To K
                    If SP(I).IsActive(J) = True Then
                        SP(I).Rmax = Math.Max(SP(I).Rmax, SP(I).Fx(J))
                        SP(I).Rmin = Math.Min(SP(I).Rmin, SP(I).Fx(J))
                        ' Because the test is >=, a tie moves the stored stage index to the later
                        ' stage. The maxima start at 0, so when no active stage has a value of at
                        ' least 0, the index fields keep whatever they held before.
                        If SP(I).StressCheck(J) >= SP(I).StressCheckMax Then
                            SP(I).StressCheckMax = Math.Max(SP(I).StressCheckMax, SP(I).StressCheck(J))
                            SP(I).iSTmaxCHK = J
                        End If
                        If SP(I).StressCheckGEO(J) >= SP(I).StressCheckMaxGEO Then
                            SP(I).StressCheckMaxGEO = Math.Max(SP(I).StressCheckMaxGEO, SP(I).StressCheckGEO(J))
                            SP(I).iSTmaxGEO = J
                        End If
                        If SP(I).StressCheckSTR(J) >= SP(I).StressCheckMaxSTR Then
                            SP(I).StressCheckMaxSTR = Math.Max(SP(I).StressCheckMaxSTR, SP(I).StressCheckSTR(J))
                            SP(I).iSTmaxSTR = J
                        End If

                    End If
                Next
                DS.STRmax = Math.Max(DS.STRmax, SP(I).StressCheckMax)
                If MyScratch IsNot Nothing Then
                    MyScratch.WriteMSG("        examine max stress check bending and supports")
                End If
                If MyScratch IsNot Nothing Then
                    MyScratch.WriteMSG("        Max stress check: STRmax= " & DS.STRmax)
                End If
            Next
        End If

    End Sub
    ''' <summary>
    ''' Accumulates reaction extremes into caller-owned arrays indexed (support, stage) for three
    ''' force series: Fx, FxST and FxEND. The arrays are compared with their current contents and
    ''' are not reset, so the caller must size and initialise them, and repeated calls envelope
    ''' several load cases.
    ''' </summary>
    Public Sub Calculate_RsupportMaxMin(ByRef SP As List(Of Support), ByRef ST As List(Of Stage), ByRef Rmax(,) As Double, ByRef Rmin(,) As Double,
                                        ByRef RmaxST(,) As Double, ByRef RminST(,) As Double,
                                        ByRef RmaxEND(,) As Double, ByRef RminEND(,) As Double, ByRef UseSprings As Boolean)
        If SP.Count = 0 Then
            Exit Sub
        End If
        Try
            Dim J, K, I As Integer
            Dim VAL As Double
            Dim I1 As Integer


            I1 = SP.Count - 1
            ' The stage range comes from the first support's IsActive array, and ST must have at
            ' least that many entries.
            K = SP(0).IsActive.GetUpperBound(0)
            For J = 0 To I1
                For I = 0 To K
                    If SP(J).IsActive(I) = True Then
                        ' The empty Then branch skips any stage whose springs are required but not
                        ' yet calculated, so its forces never enter the envelope.
                        If ST(I).SpringIsCalculated = False And UseSprings = True Then
                        Else
                            Rmax(J, I) = Math.Max(Rmax(J, I), SP(J).Fx(I))
                            Rmin(J, I) = Math.Min(Rmin(J, I), SP(J).Fx(I))
                            RmaxST(J, I) = Math.Max(RmaxST(J, I), SP(J).FxST(I))
                            RminST(J, I) = Math.Min(RminST(J, I), SP(J).FxST(I))
                            RmaxEND(J, I) = Math.Max(RmaxEND(J, I), SP(J).FxEND(I))
                            RminEND(J, I) = Math.Min(RminEND(J, I), SP(J).FxEND(I))
                        End If
                    End If
                Next

            Next


        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Envelopes the wall's moment, shears and displacement into arrays indexed (stage, elevation)
    ''' and keeps per-stage minimum safety factors. The wall's own arrays are indexed (elevation,
    ''' stage), so the values are transposed here. If CopyBackToWallB is set, the results are
    ''' written back to the stages and the wall.
    ''' </summary>
    Public Sub Calculate_CompositeWallEnvelopes(ByRef MyW As WallResults, ByRef M(,) As Double, ByRef VI(,) As Double, ByRef VJ(,) As Double, ByRef EL() As Double,
                                                ByRef Dx(,) As Double, CopyBackToWallB As Boolean,
                                                ByRef FS_ROT1() As Double, ByRef FS_PAS1() As Double, ByRef FS_EMBED1() As Double, ByRef FS_BAS1() As Double, ByRef ST As List(Of Stage), ByRef DS As DesignSection,
                                                ByRef Windex As Integer, ByRef Winst As WallInstance,
                                                ByRef P3 As Project3D_Deep)
        Dim I, K, I6 As Integer, J As Integer
        ' I9 is the last stage index, taken from the first left spring's IsActive array, and I7 is
        ' the last wall elevation index.
        Dim I9 As Integer = MyW.SpLI(0).IsActive.GetUpperBound(0)
        Dim I7 As Integer = MyW.EL.GetUpperBound(0)
        Dim I8 As Integer
        Dim VL, VAL As Double
        ' A missing or empty EL array sends control to the Catch block, which builds fresh
        ' envelope arrays. An existing EL means the arrays from an earlier call are reused and
        ' extended.
        Try
            I6 = EL.GetUpperBound(0)
            If I6 < 0 Then
                Throw New Exception
            End If
        Catch ex As Exception
            ReDim M(I9, I7)
            ReDim VI(I9, I7)
            ReDim EL(I7)
            ReDim VJ(I9, I7)
            ReDim Dx(I9, I7)
            ReDim FS_EMBED1(I9)
            ReDim FS_PAS1(I9)
            ReDim FS_ROT1(I9)
            ReDim FS_BAS1(I9)
            For I = 0 To I9
                ' 1000 is the starting value for every factor of safety, so the first Min against
                ' a real stage value replaces it.
                FS_EMBED1(I) = 1000
                FS_ROT1(I) = 1000
                FS_PAS1(I) = 1000
                FS_BAS1(I) = 1000
            Next
            For I = 0 To I7
                EL(I) = MyW.EL(I)
            Next

        End Try
        ' These per-stage work vectors hold one column of wall results at a time, so the
        ' interpolation routines can treat them as 1-D profiles along ELvec.
        Dim ML() As Double = New Double(I7) {}
        Dim VIL() As Double = New Double(I7) {}
        Dim VJL() As Double = New Double(I7) {}
        Dim dxL() As Double = New Double(I7) {}
        Dim ELvec() As Double = New Double(I7) {}
        Dim IL As Integer = 0
        K = ELvec.GetUpperBound(0)
        For I = 0 To K
            ELvec(I) = MyW.EL(I)
        Next

        ' Only the EL entries up to I6, the bound found before any reallocation, set this range.
        ' Wall elevations outside it are appended as extra envelope points further down.
        Dim ZbottomLast As Double = 1.0E+100
        Dim ZtopLast As Double = -1.0E+100
        For I = 0 To I6
            ZbottomLast = Math.Min(ZbottomLast, EL(I))
            ZtopLast = Math.Max(ZtopLast, EL(I))
        Next


        ' I8 is the envelope's last stage row, so only stages that are present both on the wall
        ' and in the envelope arrays are processed.
        I8 = M.GetUpperBound(0)
        For I = 0 To Math.Min(I9, I8)
            ' The factor-of-safety minima are taken before the spring check below, so a stage
            ' skipped for uncalculated springs still contributes its safety factors.
            If ST(I).Use_FS_Embed = True Then
                FS_EMBED1(I) = Math.Min(FS_EMBED1(I), ST(I).ToeFSembed)
            End If
            If ST(I).Use_FS_PAS = True Then
                FS_PAS1(I) = Math.Min(FS_PAS1(I), ST(I).ToeFSpas)
            End If
            If ST(I).Use_FS_ROT = True Then
                FS_ROT1(I) = Math.Min(FS_ROT1(I), ST(I).ToeFSrot)
            End If
            If ST(I).Calculate_BasalFS = True And ST(I).FS_BasalIsCalculated = True Then
                FS_BAS1(I) = Math.Min(FS_BAS1(I), ST(I).FS_BasalStability)
            End If
            K = ELvec.GetUpperBound(0)
            For J = 0 To K
                ML(J) = MyW.M(J, I)
                VIL(J) = MyW.VI(J, I)
                VJL(J) = MyW.VJ(J, I)
                dxL(J) = MyW.dx(J, I)
            Next
            If ST(I).SpringIsCalculated = False And DS.UseSprings = True Then
                Continue For
            End If
            IL = 0
            For K = 0 To EL.GetUpperBound(0)

                ' Find_VALatX gives the moment at envelope elevation EL(K) and sets IL to the wall
                ' segment used. VI, VJ and dx are then interpolated linearly between ELvec(IL) and
                ' ELvec(IL+1).
                If Find_VALatX(ELvec, ML, EL(K), VAL, IL) = True Then
                    ' Values are compared by magnitude but stored with their sign. For example,
                    ' with a stored -120, a new 90 keeps -120 and a new -150 replaces it.
                    If Math.Abs(VAL) > Math.Abs(M(I, K)) Then

                        M(I, K) = VAL
                    End If

                    VL = EL(K)
                    VAL = Find_VALinBetweenX(VL, ELvec(IL), VIL(IL), ELvec(IL + 1), VIL(IL + 1))
                    If Math.Abs(VAL) > Math.Abs(VI(I, K)) Then
                        VI(I, K) = VAL
                    End If
                    VL = EL(K)
                    VAL = Find_VALinBetweenX(VL, ELvec(IL), VJL(IL), ELvec(IL + 1), VJL(IL + 1))
                    If Math.Abs(VAL) > Math.Abs(VJ(I, K)) Then
                        VJ(I, K) = VAL
                    End If


                    VL = EL(K)
                    VAL = Find_VALinBetweenX(VL, ELvec(IL), dxL(IL), ELvec(IL + 1), dxL(IL + 1))
                    If Math.Abs(VAL) > Math.Abs(Dx(I, K)) Then
                        Dx(I, K) = VAL
                    End If
                End If
            Next
        Next
        'Is out of bounds; add Extra ELevations
        Dim ISExtra As Boolean = False
        Dim NEW_NP As Integer
        Dim NPold As Integer = I6
        ' ReDim Preserve can only resize the last dimension of an array. Keeping elevation as the
        ' second index lets each out-of-range wall elevation be appended as a new column.
        For I = 0 To ELvec.GetUpperBound(0)
            If ELvec(I) > ZtopLast Or ELvec(I) < ZbottomLast Then
                NPold = NPold + 1
                ISExtra = True
                ReDim Preserve EL(NPold)
                ReDim Preserve M(I8, NPold)
                ReDim Preserve VI(I8, NPold)
                ReDim Preserve VJ(I8, NPold)
                ReDim Preserve Dx(I8, NPold)
                EL(NPold) = ELvec(I)
                K = Math.Min(I9, I8)
                ' An appended column takes the wall's values at that elevation directly for each
                ' shared stage, without the spring check or the magnitude comparison.
                For J = 0 To K
                    M(J, NPold) = MyW.M(I, J)
                    VI(J, NPold) = MyW.VI(I, J)
                    VJ(J, NPold) = MyW.VJ(I, J)
                    Dx(J, NPold) = MyW.dx(I, J)
                Next
            End If
        Next
        If ISExtra Then
            ' This exchange sort puts EL in descending order and swaps the matching columns of M,
            ' VI, VJ and Dx so rows stay aligned. For example, EL = {10, 5, 0, 12} becomes {12,
            ' 10, 5, 0}. It runs only when points were appended, so an existing EL is taken to be
            ' already in this order.
            For I = 0 To EL.GetUpperBound(0) - 1

                For K = I + 1 To EL.GetUpperBound(0)
                    If EL(I) < EL(K) Then
                        SwapValues(EL(I), EL(K))
                        For J = 0 To M.GetUpperBound(0)
                            SwapValues(M(J, I), M(J, K))
                            SwapValues(VI(J, I), VI(J, K))
                            SwapValues(VJ(J, I), VJ(J, K))
                            SwapValues(Dx(J, I), Dx(J, K))
                        Next
                    End If
                Next
            Next
        End If
        ' The safety factors go back to the stages before the wall results are copied, using the
        ' same enabling flags as the accumulation above.
        If CopyBackToWallB = True Then
            Copy_Results_ToStageFS(ST, FS_BAS1, FS_EMBED1, FS_ROT1, FS_PAS1)
            Copy_Results_ToWall(MyW, M, EL, VI, VJ, Dx, True, ST, False, DS, Windex, Winst, P3)
        End If
    End Sub

    ''' <summary>
    ''' Writes enveloped factors of safety back onto the stages, and only for the checks each stage
    ''' has enabled.
    ''' </summary>
    Public Sub Copy_Results_ToStageFS(ByRef ST As List(Of Stage), ByRef FS_BAS() As Double, ByRef FS_EMBED() As Double, ByRef FS_ROT() As Double, ByRef FS_PAS() As Double)
        Dim I, K As Integer
        K = ST.Count - 1
        ' The loop is bounded by the shorter of the stage list and FS_EMBED, so FS_BAS, FS_ROT and
        ' FS_PAS must be at least as long as FS_EMBED.
        K = Min(K, FS_EMBED.GetUpperBound(0))
        For I = 0 To K

            If ST(I).Use_FS_Embed = True Then
                ST(I).ToeFSembed = FS_EMBED(I)
            End If
            If ST(I).Use_FS_PAS = True Then
                ST(I).ToeFSpas = FS_PAS(I)
            End If
            If ST(I).Use_FS_ROT = True Then
                ST(I).ToeFSrot = FS_ROT(I)
            End If
            If ST(I).Calculate_BasalFS = True And ST(I).FS_BasalIsCalculated = True Then
                ST(I).FS_BasalStability = FS_BAS(I)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Scales the stage-MyN earth pressures (R on the four spring sets) and water pressures on both
    ''' wall sides in place, so calling it twice for one stage applies the factors twice. DR_Side
    ''' picks which side is driving.
    ''' </summary>
    Public Sub Conventional_ApplyActionToEarthPressures(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef DR_Side As Integer, ByRef FS_Drive As Double, ByRef FS_Resist As Double, ByRef FS_WAT_DR As Double, ByRef FS_WAT_RES As Double,
                                                        ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation)
        ' All four factors start at 1, so a DR_Side other than -1 or 1 leaves every pressure
        ' unchanged.
        Dim DrFS As Double = 1
        Dim ReFS As Double = 1

        Dim WDrFS As Double
        Dim WrefS As Double = 1

        WDrFS = 1

        Select Case DR_Side
            Case -1   'The left
                DrFS = FS_Drive
                ReFS = FS_Resist
                WDrFS = FS_WAT_DR
                WrefS = FS_WAT_RES
                If OptRecordXML = True Then
                    If FS_Drive <> 1 Then
                        MyXML.Add_SimpleEqual("Multiply earth pressures on left side by FS", "earth", Math.Round(FS_Drive, 3), " (load combination or design approach)")
                    End If
                    If FS_Resist <> 1 Then
                        MyXML.Add_SimpleEqual("Multiply earth pressures on right side by " & GREEK_PHI, "resist", Math.Round(FS_Resist, 3), " (load combination or design approach)")
                    End If
                    If FS_WAT_DR <> 1 Then
                        MyXML.Add_SimpleEqual("Multiply water pressures on left side by FS", "water.Drive", Math.Round(FS_WAT_DR, 3), " (load combination or design approach)")
                    End If
                    If FS_WAT_RES <> 1 Then
                        MyXML.Add_SimpleEqual("Multiply water pressures on right side by FS", "earth", Math.Round(FS_WAT_RES, 3), " (load combination or design approach)")
                    End If
                End If
            ' With the driving side on the right, the factors are mirrored. For example, FS_Drive
            ' = 1.35 multiplies the right-side earth pressures by 1.35, and FS_Resist multiplies
            ' the left side.
            Case 1  'The right
                ReFS = FS_Drive
                DrFS = FS_Resist
                WrefS = FS_WAT_DR
                WDrFS = FS_WAT_RES
                If OptRecordXML = True Then
                    If FS_Drive <> 1 Then
                        MyXML.Add_SimpleEqual("Multiply earth pressures on right side by FS", "earth", Math.Round(FS_Drive, 3), " (load combination or design approach)")
                    End If
                    If FS_Resist <> 1 Then
                        MyXML.Add_SimpleEqual("Multiply earth pressures on left side by " & GREEK_PHI, "resist", Math.Round(FS_Resist, 3), " (load combination or design approach)")
                    End If
                    If FS_WAT_DR <> 1 Then
                        MyXML.Add_SimpleEqual("Multiply water pressures on right side by FS", "water.Drive", Math.Round(FS_WAT_DR, 3), " (load combination or design approach)")
                    End If
                    If FS_WAT_RES <> 1 Then
                        MyXML.Add_SimpleEqual("Multiply water pressures on left side by FS", "earth", Math.Round(FS_WAT_RES, 3), " (load combination or design approach)")
                    End If
                End If
        End Select
        ' One bound, taken from SpLI, is used for all four spring sets and both water arrays. Any
        ' index error is swallowed, which can leave the stage only partly factored.
        Try
            Dim K, I9 As Integer
            Dim I As Integer
            Dim I2, I3 As Integer
            I9 = MyW.SpLI.GetUpperBound(0)
            I2 = -1
            I3 = -1
            If OptRecordXML = False Then
                For I = 0 To I9
                    ' Without XML recording, the same factors are applied row by row with no
                    ' logging.
                    MyW.SpLI(I).R(MyN) *= DrFS
                    MyW.SpLJ(I).R(MyN) *= DrFS
                    MyW.SpRI(I).R(MyN) *= ReFS
                    MyW.SpRJ(I).R(MyN) *= ReFS

                    MyW.WpresL(I, MyN) *= WDrFS
                    MyW.WpresR(I, MyN) *= WrefS
                Next

            Else

                For I = 0 To I9
                    MyW.SpLI(I).R(MyN) *= DrFS
                    MyW.SpLJ(I).R(MyN) *= DrFS
                    If DrFS <> 1 Then
                        ' And binds tighter than Or, so a row is logged when its soil index
                        ' differs from the last logged one and the left vertical stress is
                        ' positive, or when it is the last row. This gives about one entry per
                        ' soil layer plus the bottom, and the value logged is the already factored
                        ' pressure.
                        If MyW.SpLI(I).SoilIndex(MyN) <> I2 And MyW.SvL(I, MyN) > 0 Or I = I9 Then
                            MyXML.Add_TwoParameterMultiply(GREEK_Sigma, "h.eff.L@EL(" & Math.Round(MyW.EL(I), 3) & ")", GREEK_Sigma, "h.eff.unfactored", Math.Round(DrFS, 3), "", Math.Round(MyW.SpLI(I).R(MyN), 3), MyI.UnitS & " (on left wall side)")
                            I2 = MyW.SpLI(I).SoilIndex(MyN)
                        End If
                        If MyW.SpLJ(I).SoilIndex(MyN) <> I2 And MyW.SvL(I, MyN) > 0 Then
                            MyXML.Add_TwoParameterMultiply(GREEK_Sigma, "h.eff.L@EL(" & Math.Round(MyW.EL(I), 3) & ")", GREEK_Sigma, "h.eff.unfactored", Math.Round(DrFS, 3), "", Math.Round(MyW.SpLJ(I).R(MyN), 3), MyI.UnitS & " (on left wall side)")
                            I2 = MyW.SpLJ(I).SoilIndex(MyN)
                        End If
                    End If

                    MyW.SpRI(I).R(MyN) *= ReFS
                    MyW.SpRJ(I).R(MyN) *= ReFS
                    If ReFS <> 1 Then
                        ' The right side uses its own last-logged soil index, I3, so layer changes
                        ' on the two sides are tracked separately.
                        If MyW.SpRI(I).SoilIndex(MyN) <> I3 And MyW.SvR(I, MyN) > 0 Or I = I9 Then
                            MyXML.Add_TwoParameterMultiply(GREEK_Sigma, "h.eff.R@EL(" & Math.Round(MyW.EL(I), 3) & ")", GREEK_Sigma, "h.eff.unfactored", Math.Round(ReFS, 3), "", Math.Round(MyW.SpRI(I).R(MyN), 3), MyI.UnitS & " (on right wall side)")
                            I3 = MyW.SpRI(I).SoilIndex(MyN)
                        End If

                        If MyW.SpRJ(I).SoilIndex(MyN) <> I3 And MyW.SvR(I, MyN) > 0 Then
                            MyXML.Add_TwoParameterMultiply(GREEK_Sigma, "h.eff.R@EL(" & Math.Round(MyW.EL(I), 3) & ")", GREEK_Sigma, "h.eff.unfactored", Math.Round(ReFS, 3), "", Math.Round(MyW.SpRJ(I).R(MyN), 3), MyI.UnitS & " (on right wall side)")
                            I3 = MyW.SpRJ(I).SoilIndex(MyN)
                        End If
                    End If


                    ' Water pressures are factored on every row whether or not recording is on,
                    ' and they are never logged per row.
                    MyW.WpresL(I, MyN) *= WDrFS
                    MyW.WpresR(I, MyN) *= WrefS
                Next
            End If
        Catch ex As Exception
        End Try
    End Sub

End Module
