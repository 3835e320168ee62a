' Rewrites the friction angle (Fr) and cohesion (c) of the four spring sets SpLI, SpRI, SpLJ and
' SpRJ of one wall, for each node and stage, from the soil-change records that pass
' SoilChangeIsApplicableToWindex. Each stage gets a side sign, MiS, from the ground heights on its
' two sides. Each record's TYPE combines with that sign to pick the side that is written, and
' every pass repeats the same selection. Soils of type 1 are tracked in U_L and U_R. Four flag
' arrays carry the drained/undrained state from the VAR 11/12 pass into the strength passes, so
' those flags must be settled before Su is written. SL, ST, MyI and the soil arrays are only read;
' all results land in MyW.
Imports VALRANO.MOD_ANALYSIS
Imports VALRANO.MOD_ACL
Imports System.Data.OleDb
Imports System.Math
Imports VALRANO.MOD_GetCode
Imports VALRANO.MODfiniteElement
Imports VALRANO.MOD_OPTECS
Imports VALRANO.MOD_ResistanceFunction
Imports VALRANO.MOD_Triangle


Partial Module MOD_DeepCalculator

    ''' <summary>
    ''' Applies the stage soil-change records in SL to the soil springs of wall MyW, writing into
    ''' MyW in place. The order is fixed: friction (VAR 4), then cohesion (VAR 3), then
    ''' drained/undrained flags (VAR 11, 12), then factored undrained strength for all undrained
    ''' springs, then user undrained strength (VAR 12, then VAR 8). Any exception ends the routine,
    ''' keeps whatever was already written and goes on to the caller, which reports it.
    ''' </summary>
    Public Sub MODIFY_WALLsprings_Change(ByRef Windex As Integer, ByRef MyW As MOD_WallTemplate.WallResults, ByRef SL As List(Of MOD_PARATIE.SOIL_CHANGE), ByRef ST As List(Of MOD_StageClass.Stage), ByRef MyU As Integer, ByRef MySoils() As MODsoils.Soil, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef Soils() As MODsoils.Soil)
        ' With no records the routine returns before touching MyW, so the factored
        ' undrained-strength pass further down does not run for this wall either.
        If SL.Count = 0 Then Exit Sub

        ' MaxS counts stages from the stage list and sizes U_L and U_R. The spring arrays are
        ' bounded separately by MaxU below.
        Dim MaxS As Integer = ST.Count - 1
        'Note, some soil change will switch drained/undrained properties.
        Dim U_L(MyW.Nd, MaxS) As Boolean
        ' U_L marks the (node, stage) cells whose SpLI soil is type 1, and U_R does the same for
        ' SpLJ's soil. U_R therefore governs the SpLJ/SpRJ pair, not the right-hand springs.
        Dim U_R(MyW.Nd, MaxS) As Boolean

        ' The Try block writes straight into MyW, so values already written by an earlier pass
        ' stay in place if a later step throws.
        Try

            Dim maxSL As Integer = SL.Count - 1
            If maxSL < 0 Then Exit Sub
            ' MaxU is the last stage index of the spring arrays, read from node 0's IsActive.
            ' Every stage loop that writes springs stops at it. The loop over MiS indexes ST up to
            ' MaxU, and the flag setup indexes the IsUnDrained arrays up to ST.Count - 1, so the
            ' two bounds must agree or an IndexOutOfRangeException reaches the caller.
            Dim MaxU As Integer = MyW.SpLI(0).IsActive.GetUpperBound(0)
            Dim YL, YR, phi, pom1, pm As Double
            ' MiS(stage) is -1 when the left ground (last point of SurfaceL) is higher than the
            ' right (first point of SurfaceR), 1 when the right is higher and 0 when they are
            ' level.
            Dim MiS(MaxU) As Integer
            ' The 1000 is overwritten at once by MyI.ConvC. Every cohesion and undrained strength
            ' written below, whether from a record or from a soil, is multiplied by that factor.
            Dim MyFC As Double = 1000
            ' The L/R flags say whether the SpLI/SpRI springs at (node, stage) are treated as
            ' undrained. The L1/R1 flags do the same for SpLJ/SpRJ. All start False.
            Dim IsUnDrained_L(MyW.Nd, MaxU) As Boolean
            Dim IsUnDrained_L1(MyW.Nd, MaxU) As Boolean
            Dim IsUnDrained_R(MyW.Nd, MaxU) As Boolean
            Dim IsUnDrained_R1(MyW.Nd, MaxU) As Boolean
            MyFC = MyI.ConvC

            For i As Integer = 0 To MaxU
                ' Example: at stage 2, SurfaceL ends at Y = 0 and SurfaceR starts at Y = -4, so YL
                ' > YR and MiS(2) = -1. A TYPE -1 record then writes only the left-hand springs at
                ' that stage.
                YL = ST(i).SurfaceL(ST(i).SurfaceL.GetUpperBound(0)).Y
                YR = ST(i).SurfaceR(0).Y
                If YL > YR Then
                    MiS(i) = -1
                ElseIf YL < YR Then
                    MiS(i) = 1
                Else
                    MiS(i) = 0
                End If
            Next

            'Following code segment Initializes the Values of the arrays
            For i As Integer = 0 To MaxS
                ' Only soils with SoilType = 1 set a flag; every other cell keeps the default
                ' False. Unmarked cells are skipped by the flag pass, by the factored-Su pass and
                ' by the VAR 12 and VAR 8 passes.
                For j As Integer = 0 To MyW.Nd
                    ' SoilIndex is indexed per stage, so the same spring can be type 1 in one
                    ' stage and not in another if its soil index changes.
                    If MySoils(MyW.SpLI(j).SoilIndex(i)).SoilType = 1 Then
                        U_L(j, i) = True
                    End If
                    If MySoils(MyW.SpLJ(j).SoilIndex(i)).SoilType = 1 Then
                        U_R(j, i) = True
                    End If
                Next
            Next
            ' First pass: friction changes (VAR 4). They run before the undrained passes, which
            ' later reset Fr to 0 on any spring flagged undrained, so a VAR 4 value survives only
            ' on drained springs.
            For i As Integer = 0 To maxSL
                ' Records that do not apply to this wall index are skipped in every pass by the
                ' same test.
                If SoilChangeIsApplicableToWindex(Windex, SL(i)) = False Then Continue For
                If SL(i).VAR = 4 Then
                    For r As Integer = 0 To MaxS
                        For j As Integer = 0 To MyW.Nd
                            ' A record matches a spring either by soil index or, when
                            ' IsAppliedToLayer is set, by layer index. Here the match is tested at
                            ' stage r.
                            If Not SL(i).IsAppliedToLayer Then
                                ' A mismatch skips only the SpLI/SpRI pair and falls through to
                                ' the SpLJ/SpRJ test at label 10, so the two pairs of one node are
                                ' matched on their own.
                                If SL(i).Soil_Index <> MyW.SpLI(j).SoilIndex(r) Then GoTo 10
                            Else
                                If SL(i).nLayer <> MyW.SpLI(j).LayerIndex(r) Then GoTo 10
                            End If
                            ' The stage range runs from nACT to nFIN clipped to MaxU. Example:
                            ' nACT = 2, nFIN = 10, MaxU = 5 gives stages 2..5. If nACT is above
                            ' the clipped end, the loop does nothing.
                            Dim MGT As Integer = SL(i).nACT
                            Dim MLT As Integer = Min(SL(i).nFIN, MaxU)
                            'Type
                            For sig As Integer = MGT To MLT
                                ' TYPE -1 writes the side whose ground Y is higher, TYPE 1 the
                                ' side whose ground Y is lower, and TYPE 0 both sides. When MiS is
                                ' 0 the ground is level, so both sides are written for every TYPE.
                                Select Case SL(i).TYPE
                                    Case -1
                                        ' The right-hand friction is saved in pom1 and put back,
                                        ' so this branch changes only SpLI.
                                        If MiS(sig) = -1 Then
                                            pom1 = MyW.SpRI(j).Fr(sig)
                                            ' VAL is in degrees and Fr is stored in radians.
                                            ' Example: VAL = 30 gives 30 * PI / 180 ≈ 0.5236.
                                            MyW.SpLI(j).Fr(sig) = SL(i).VAL * PI / 180
                                            MyW.SpRI(j).Fr(sig) = pom1
                                        ElseIf MiS(sig) = 0 Then
                                            MyW.SpLI(j).Fr(sig) = SL(i).VAL * PI / 180
                                            MyW.SpRI(j).Fr(sig) = SL(i).VAL * PI / 180
                                        ElseIf MiS(sig) = 1 Then
                                            pom1 = MyW.SpLI(j).Fr(sig)
                                            MyW.SpRI(j).Fr(sig) = SL(i).VAL * PI / 180
                                            MyW.SpLI(j).Fr(sig) = pom1
                                        End If
                                    Case 0
                                        MyW.SpLI(j).Fr(sig) = SL(i).VAL * PI / 180
                                        MyW.SpRI(j).Fr(sig) = SL(i).VAL * PI / 180
                                    ' With TYPE 1 and MiS = -1 the left ground is higher, so only
                                    ' SpRI is written. pom1 just carries the converted angle.
                                    Case 1
                                        If MiS(sig) = -1 Then
                                            pom1 = SL(i).VAL * PI / 180
                                            pm = MyW.SpLI(j).Fr(sig)
                                            MyW.SpRI(j).Fr(sig) = pom1
                                        ElseIf MiS(sig) = 0 Then
                                            MyW.SpLI(j).Fr(sig) = SL(i).VAL * PI / 180
                                            MyW.SpRI(j).Fr(sig) = SL(i).VAL * PI / 180
                                        ElseIf MiS(sig) = 1 Then
                                            pom1 = SL(i).VAL * PI / 180
                                            pm = MyW.SpRI(j).Fr(sig)
                                            MyW.SpLI(j).Fr(sig) = pom1
                                        End If
                                End Select
                            Next sig
10:
                            ' The SpLJ/SpRJ pair is tested against SpLJ's own soil or layer at
                            ' stage r, independently of the SpLI result above.
                            If Not SL(i).IsAppliedToLayer Then
                                If SL(i).Soil_Index <> MyW.SpLJ(j).SoilIndex(r) Then GoTo 20
                            Else
                                If SL(i).nLayer <> MyW.SpLJ(j).LayerIndex(r) Then GoTo 20
                            End If
                            ' The same stage range as the SpLI pair is used, clipped to MaxU.
                            Dim firstStage As Integer = SL(i).nACT
                            Dim Lt As Integer = Min(SL(i).nFIN, MaxU)
                            'Type
                            For sig As Integer = firstStage To Lt
                                Select Case SL(i).TYPE
                                    Case -1
                                        ' Same side selection as the SpLI block: MiS -1 writes
                                        ' SpLJ, 1 writes SpRJ, 0 both. The pom1 save and restore
                                        ' keeps the untouched side as it was.
                                        Select Case MiS(sig)
                                            Case -1
                                                pom1 = MyW.SpRJ(j).Fr(sig)
                                                MyW.SpLJ(j).Fr(sig) = SL(i).VAL * PI / 180
                                                MyW.SpRJ(j).Fr(sig) = pom1
                                            Case 0
                                                MyW.SpLJ(j).Fr(sig) = SL(i).VAL * PI / 180
                                                MyW.SpRJ(j).Fr(sig) = SL(i).VAL * PI / 180
                                            Case 1
                                                pom1 = MyW.SpLJ(j).Fr(sig)
                                                MyW.SpRJ(j).Fr(sig) = SL(i).VAL * PI / 180
                                                MyW.SpLJ(j).Fr(sig) = pom1
                                        End Select
                                    Case 0
                                        MyW.SpLJ(j).Fr(sig) = SL(i).VAL * PI / 180
                                        MyW.SpRJ(j).Fr(sig) = SL(i).VAL * PI / 180
                                    Case 1
                                        ' TYPE 1 picks the side with the lower ground: SpRJ when
                                        ' MiS = -1, SpLJ when MiS = 1.
                                        Select Case MiS(sig)
                                            Case -1
                                                pom1 = MyW.SpLJ(j).Fr(sig)
                                                MyW.SpRJ(j).Fr(sig) = SL(i).VAL * PI / 180
                                                MyW.SpLJ(j).Fr(sig) = pom1
                                            Case 0
                                                MyW.SpLJ(j).Fr(sig) = SL(i).VAL * PI / 180
                                                MyW.SpRJ(j).Fr(sig) = SL(i).VAL * PI / 180
                                            Case 1
                                                pom1 = MyW.SpRJ(j).Fr(sig)
                                                MyW.SpLJ(j).Fr(sig) = SL(i).VAL * PI / 180
                                                MyW.SpRJ(j).Fr(sig) = pom1
                                        End Select
                                End Select
                            Next sig
20:
                        Next j
                    Next r
                End If
            Next i

            ' Second pass: cohesion changes (VAR 3). It uses the same matching, stage range and
            ' side selection as the friction pass, and stores VAL scaled by MyFC.
            For i As Integer = 0 To maxSL
                If SoilChangeIsApplicableToWindex(Windex, SL(i)) = False Then Continue For
                If SL(i).VAR = 3 Then
                    For r As Integer = 0 To MaxS
                        For j As Integer = 0 To MyW.Nd
                            If Not SL(i).IsAppliedToLayer Then
                                ' As in the friction pass, a mismatch on SpLI only skips to the
                                ' SpLJ test at label 220.
                                If SL(i).Soil_Index <> MyW.SpLI(j).SoilIndex(r) Then GoTo 220
                            Else
                                If SL(i).nLayer <> MyW.SpLI(j).LayerIndex(r) Then GoTo 220
                            End If
                            Dim MGT As Integer = SL(i).nACT
                            Dim MLT As Integer = Min(SL(i).nFIN, MaxU)
                            'Type
                            For sig As Integer = MGT To MLT
                                Select Case SL(i).TYPE
                                    Case -1
                                        Select Case MiS(sig)
                                            Case -1
                                                ' Example: VAL = 20 with MyFC = 1000 stores c =
                                                ' 20000 on the left spring only, because the left
                                                ' ground is higher.
                                                MyW.SpLI(j).c(sig) = SL(i).VAL * MyFC
                                            Case 0
                                                MyW.SpLI(j).c(sig) = SL(i).VAL * MyFC
                                                MyW.SpRI(j).c(sig) = SL(i).VAL * MyFC
                                            Case 1
                                                MyW.SpRI(j).c(sig) = SL(i).VAL * MyFC
                                        End Select
                                    Case 0
                                        MyW.SpLI(j).c(sig) = SL(i).VAL * MyFC
                                        MyW.SpRI(j).c(sig) = SL(i).VAL * MyFC
                                    Case 1
                                        Select Case MiS(sig)
                                            Case -1
                                                MyW.SpRI(j).c(sig) = SL(i).VAL * MyFC
                                            Case 0
                                                MyW.SpLI(j).c(sig) = SL(i).VAL * MyFC
                                                MyW.SpRI(j).c(sig) = SL(i).VAL * MyFC
                                            Case 1
                                                MyW.SpLI(j).c(sig) = SL(i).VAL * MyFC
                                        End Select
                                End Select
                            Next sig
220:
                            ' The SpLJ/SpRJ pair is matched on SpLJ's soil or layer at stage r. A
                            ' mismatch jumps to label 200, the next node.
                            If Not SL(i).IsAppliedToLayer Then
                                If SL(i).Soil_Index <> MyW.SpLJ(j).SoilIndex(r) Then GoTo 200
                            Else
                                If SL(i).nLayer <> MyW.SpLJ(j).LayerIndex(r) Then GoTo 200
                            End If
                            Dim firstStage As Integer = SL(i).nACT
                            Dim Lt As Integer = Min(SL(i).nFIN, MaxU)
                            'Type
                            For sig As Integer = firstStage To Lt
                                ' Side selection mirrors the SpLI block. An undrained spring's
                                ' cohesion is replaced later by the factored Su, so these values
                                ' last only on drained springs.
                                Select Case SL(i).TYPE
                                    Case -1
                                        Select Case MiS(sig)
                                            Case -1
                                                MyW.SpLJ(j).c(sig) = SL(i).VAL * MyFC
                                            Case 0
                                                MyW.SpLJ(j).c(sig) = SL(i).VAL * MyFC
                                                MyW.SpRJ(j).c(sig) = SL(i).VAL * MyFC
                                            Case 1
                                                MyW.SpRJ(j).c(sig) = SL(i).VAL * MyFC
                                        End Select
                                    Case 0
                                        MyW.SpLJ(j).c(sig) = SL(i).VAL * MyFC
                                        MyW.SpRJ(j).c(sig) = SL(i).VAL * MyFC
                                    Case 1
                                        Select Case MiS(sig)
                                            Case -1
                                                MyW.SpRJ(j).c(sig) = SL(i).VAL * MyFC
                                            Case 0
                                                MyW.SpLJ(j).c(sig) = SL(i).VAL * MyFC
                                                MyW.SpRJ(j).c(sig) = SL(i).VAL * MyFC
                                            Case 1
                                                MyW.SpLJ(j).c(sig) = SL(i).VAL * MyFC
                                        End Select
                                End Select
                            Next sig
200:
                        Next j
                    Next r


                End If
            Next i

            ' Starting drained/undrained state of each type-1 spring from the stage setting.
            ' UndrainedAnalysis 1 makes both sides undrained. 2 copies the soil's own IsUndrained
            ' flag to both sides. Any other value leaves them drained. This runs even when no VAR
            ' 11/12 record exists.
            For r As Integer = 0 To ST.Count - 1
                For j As Integer = 0 To MyW.Nd
                    If U_L(j, r) Then
                        Select Case ST(r).UndrainedAnalysis
                            Case 1
                                IsUnDrained_L(j, r) = True
                                IsUnDrained_R(j, r) = True
                            Case 2
                                ' With setting 2 the flag comes from the SpLI soil and is copied
                                ' to the SpRI side, so both springs of the pair start out alike.
                                IsUnDrained_L(j, r) = MySoils(MyW.SpLI(j).SoilIndex(r)).IsUndrained
                                IsUnDrained_R(j, r) = IsUnDrained_L(j, r)
                        End Select
                    End If
                    If U_R(j, r) Then
                        Select Case ST(r).UndrainedAnalysis
                            Case 1
                                IsUnDrained_L1(j, r) = True
                                IsUnDrained_R1(j, r) = True
                            Case 2
                                ' The SpLJ/SpRJ pair takes its flag from SpLJ's soil at the same
                                ' stage.
                                IsUnDrained_L1(j, r) = MySoils(MyW.SpLJ(j).SoilIndex(r)).IsUndrained
                                IsUnDrained_R1(j, r) = IsUnDrained_L1(j, r)
                        End Select
                    End If
                Next
            Next r

            ' u is the state a record imposes: False (drained) for VAR 11, True (undrained) for
            ' VAR 12.
            Dim u As Boolean
            For i As Integer = 0 To maxSL
                ' Third pass: drained/undrained switches (VAR 11, 12). Only the flags change here;
                ' spring values are written later from them. A later record overrides an earlier
                ' one on the same cell.
                If SL(i).VAR = 11 Or SL(i).VAR = 12 Then
                    If SoilChangeIsApplicableToWindex(Windex, SL(i)) = False Then Continue For
                    ' Unlike the friction and cohesion passes, this pass tests the match at each
                    ' stage in the range, so only stages where the spring holds the record's soil
                    ' (or layer) are switched.
                    If Not SL(i).IsAppliedToLayer Then
                        Select Case SL(i).VAR
                            Case 11
                                u = False
                            Case 12
                                u = True
                        End Select
                        ' Same clipped stage range nACT..min(nFIN, MaxU) as the other passes.
                        Dim MGT As Integer = SL(i).nACT
                        Dim MLT As Integer = Min(SL(i).nFIN, MaxU)
                        'Type
                        For sig As Integer = MGT To MLT
                            Select Case SL(i).TYPE
                                Case -1
                                    ' Side selection as before: with TYPE -1, MiS -1 switches the
                                    ' left flags (L and L1), 1 switches the right flags (R and
                                    ' R1), and 0 switches all four.
                                    Select Case MiS(sig)
                                        Case -1
                                            For r As Integer = 0 To MyW.Nd
                                                ' In this block r is the node index and sig the
                                                ' stage. A cell is switched only if its soil is type
                                                ' 1 (U_L or U_R) and the soil index matches at that
                                                ' stage.
                                                If U_L(r, sig) And MyW.SpLI(r).SoilIndex(sig) = SL(i).Soil_Index Then IsUnDrained_L(r, sig) = u
                                                If U_R(r, sig) And MyW.SpLJ(r).SoilIndex(sig) = SL(i).Soil_Index Then IsUnDrained_L1(r, sig) = u
                                            Next r
                                        Case 0
                                            For r As Integer = 0 To MyW.Nd
                                                If U_L(r, sig) And MyW.SpLI(r).SoilIndex(sig) = SL(i).Soil_Index Then IsUnDrained_L(r, sig) = u : IsUnDrained_R(r, sig) = u
                                                If U_R(r, sig) And MyW.SpLJ(r).SoilIndex(sig) = SL(i).Soil_Index Then IsUnDrained_L1(r, sig) = u : IsUnDrained_R1(r, sig) = u
                                            Next r
                                        Case 1
                                            For r As Integer = 0 To MyW.Nd
                                                If U_L(r, sig) And MyW.SpLI(r).SoilIndex(sig) = SL(i).Soil_Index Then IsUnDrained_R(r, sig) = u
                                                If U_R(r, sig) And MyW.SpLJ(r).SoilIndex(sig) = SL(i).Soil_Index Then IsUnDrained_R1(r, sig) = u
                                            Next r
                                    End Select
                                ' TYPE 0 switches both sides of both pairs, whatever the ground
                                ' heights.
                                Case 0
                                    For r As Integer = 0 To MyW.Nd
                                        If U_L(r, sig) And MyW.SpLI(r).SoilIndex(sig) = SL(i).Soil_Index Then IsUnDrained_L(r, sig) = u : IsUnDrained_R(r, sig) = u
                                        If U_R(r, sig) And MyW.SpLJ(r).SoilIndex(sig) = SL(i).Soil_Index Then IsUnDrained_L1(r, sig) = u : IsUnDrained_R1(r, sig) = u
                                    Next r
                                Case 1
                                    ' TYPE 1 picks the side with the lower ground: right flags
                                    ' when MiS = -1, left flags when MiS = 1.
                                    Select Case MiS(sig)
                                        Case -1
                                            For r As Integer = 0 To MyW.Nd
                                                If U_L(r, sig) And MyW.SpLI(r).SoilIndex(sig) = SL(i).Soil_Index Then IsUnDrained_R(r, sig) = u
                                                If U_R(r, sig) And MyW.SpLJ(r).SoilIndex(sig) = SL(i).Soil_Index Then IsUnDrained_R1(r, sig) = u
                                            Next r
                                        Case 0
                                            For r As Integer = 0 To MyW.Nd
                                                If U_L(r, sig) And MyW.SpLI(r).SoilIndex(sig) = SL(i).Soil_Index Then IsUnDrained_L(r, sig) = u : IsUnDrained_R(r, sig) = u
                                                If U_R(r, sig) And MyW.SpLJ(r).SoilIndex(sig) = SL(i).Soil_Index Then IsUnDrained_L1(r, sig) = u : IsUnDrained_R1(r, sig) = u
                                            Next r
                                        Case 1
                                            For r As Integer = 0 To MyW.Nd
                                                If U_L(r, sig) And MyW.SpLI(r).SoilIndex(sig) = SL(i).Soil_Index Then IsUnDrained_L(r, sig) = u
                                                If U_R(r, sig) And MyW.SpLJ(r).SoilIndex(sig) = SL(i).Soil_Index Then IsUnDrained_L1(r, sig) = u
                                            Next r
                                    End Select
                            End Select
                        Next sig
                    Else
                        ' Layer variant of the same switch: the match is on LayerIndex at each
                        ' stage against nLayer, with the same u and the same side selection.
                        Select Case SL(i).VAR
                            Case 11
                                u = False
                            Case 12
                                u = True
                        End Select
                        Dim firstStage As Integer = SL(i).nACT
                        Dim Lt As Integer = Min(SL(i).nFIN, MaxU)
                        'Type
                        For sig As Integer = firstStage To Lt
                            Select Case SL(i).TYPE
                                Case -1
                                    Select Case MiS(sig)
                                        Case -1
                                            For r As Integer = 0 To MyW.Nd
                                                ' Only the left flags change here; the right flags
                                                ' keep their value from the stage setup or from an
                                                ' earlier record.
                                                If U_L(r, sig) And MyW.SpLI(r).LayerIndex(sig) = SL(i).nLayer Then IsUnDrained_L(r, sig) = u
                                                If U_R(r, sig) And MyW.SpLJ(r).LayerIndex(sig) = SL(i).nLayer Then IsUnDrained_L1(r, sig) = u
                                            Next r
                                        Case 0
                                            For r As Integer = 0 To MyW.Nd
                                                If U_L(r, sig) And MyW.SpLI(r).LayerIndex(sig) = SL(i).nLayer Then IsUnDrained_L(r, sig) = u : IsUnDrained_R(r, sig) = u
                                                If U_R(r, sig) And MyW.SpLJ(r).LayerIndex(sig) = SL(i).nLayer Then IsUnDrained_L1(r, sig) = u : IsUnDrained_R1(r, sig) = u
                                            Next r
                                        Case 1
                                            For r As Integer = 0 To MyW.Nd
                                                If U_L(r, sig) And MyW.SpLI(r).LayerIndex(sig) = SL(i).nLayer Then IsUnDrained_R(r, sig) = u
                                                If U_R(r, sig) And MyW.SpLJ(r).LayerIndex(sig) = SL(i).nLayer Then IsUnDrained_R1(r, sig) = u
                                            Next r
                                    End Select
                                Case 0
                                    For r As Integer = 0 To MyW.Nd
                                        If U_L(r, sig) And MyW.SpLI(r).LayerIndex(sig) = SL(i).nLayer Then IsUnDrained_L(r, sig) = u : IsUnDrained_R(r, sig) = u
                                        If U_R(r, sig) And MyW.SpLJ(r).LayerIndex(sig) = SL(i).nLayer Then IsUnDrained_L1(r, sig) = u : IsUnDrained_R1(r, sig) = u
                                    Next r
                                Case 1
                                    Select Case MiS(sig)
                                        Case -1
                                            For r As Integer = 0 To MyW.Nd
                                                If U_L(r, sig) And MyW.SpLI(r).LayerIndex(sig) = SL(i).nLayer Then IsUnDrained_R(r, sig) = u
                                                If U_R(r, sig) And MyW.SpLJ(r).LayerIndex(sig) = SL(i).nLayer Then IsUnDrained_R1(r, sig) = u
                                            Next r
                                        Case 0
                                            For r As Integer = 0 To MyW.Nd
                                                If U_L(r, sig) And MyW.SpLI(r).LayerIndex(sig) = SL(i).nLayer Then IsUnDrained_L(r, sig) = u : IsUnDrained_R(r, sig) = u
                                                If U_R(r, sig) And MyW.SpLJ(r).LayerIndex(sig) = SL(i).nLayer Then IsUnDrained_L1(r, sig) = u : IsUnDrained_R1(r, sig) = u
                                            Next r
                                        Case 1
                                            For r As Integer = 0 To MyW.Nd
                                                If U_L(r, sig) And MyW.SpLI(r).LayerIndex(sig) = SL(i).nLayer Then IsUnDrained_L(r, sig) = u
                                                If U_R(r, sig) And MyW.SpLJ(r).LayerIndex(sig) = SL(i).nLayer Then IsUnDrained_L1(r, sig) = u
                                            Next r
                                    End Select
                            End Select
                        Next sig
                    End If
                End If
            Next i

            ' fb and fb1 hold the factored undrained strength per node and stage for the SpLI/SpRI
            ' pair and for the SpLJ/SpRJ pair. They are written only for type-1 cells and stay 0
            ' elsewhere.
            Dim fb(MyW.Nd, MaxU) As Double
            Dim fb1(MyW.Nd, MaxU) As Double

            ' Fourth pass, over every stage and node rather than per record. Undrained springs get
            ' the soil's factored Su with zero friction. Drained springs with zero friction get
            ' the soil's factored friction and cohesion back.
            For sig As Integer = 0 To MaxU
                Dim fU As Double = 1
                Dim fPhi As Double = 1
                Dim fC As Double = 1
                For i As Integer = 0 To MyW.Nd

                    ' The factors are reset for each node, so code factors from the previous node
                    ' do not carry over to a soil that is not in variation.
                    fU = 1
                    fPhi = 1
                    fC = 1

                    If U_L(i, sig) Then
                        ' Su and c are factored only when the stage uses a soil code and the SpLI
                        ' soil has UseInVariation. The factors come from the selected code and
                        ' case. Otherwise fU and fC stay 1.
                        If ST(sig).SoilCode_Use = True And MySoils(MyW.SpLI(i).SoilIndex(sig)).UseInVariation Then fU = SoilCodes(ST(sig).SoilCode_Index).S(ST(sig).SoilCode_Case).F_Su : fC = SoilCodes(ST(sig).SoilCode_Index).S(ST(sig).SoilCode_Case).F_C
                        ' Example: Su = 40, MyFC = 1000, fU = 1.25 gives fb = 40 * 1000 / 1.25 =
                        ' 32000.
                        fb(i, sig) = MySoils(MyW.SpLI(i).SoilIndex(sig)).Su * MyFC / fU
                        ' An undrained spring always ends with c = fb and Fr = 0. This replaces
                        ' any VAR 3 or VAR 4 value written to it in the first two passes.
                        If IsUnDrained_L(i, sig) Then
                            MyW.SpLI(i).c(sig) = fb(i, sig)
                            MyW.SpLI(i).Fr(sig) = 0
                        Else
                            ' Fr = 0 on a drained spring is taken to mean it still holds undrained
                            ' values, so friction is restored from the soil. A VAR 4 change to 0
                            ' degrees on a drained spring is therefore replaced here.
                            If MyW.SpLI(i).Fr(sig) = 0 Then
                                ' The code factor divides tan(phi), not the angle. Example: FR =
                                ' 30 and F_Fr = 1.25 give atan(0.5774 / 1.25) = atan(0.4619) ≈
                                ' 0.433 rad, about 24.8 degrees.
                                If ST(sig).SoilCode_Use = True And MySoils(MyW.SpLI(i).SoilIndex(sig)).UseInVariation Then fPhi = SoilCodes(ST(sig).SoilCode_Index).S(ST(sig).SoilCode_Case).F_Fr : phi = Atan(Tan(MySoils(MyW.SpLI(i).SoilIndex(sig)).FR * PI / 180) / fPhi) Else phi = MySoils(MyW.SpLI(i).SoilIndex(sig)).FR * PI / 180
                                MyW.SpLI(i).Fr(sig) = phi
                                ' Cohesion is restored only when it still equals fb exactly. Any
                                ' other cohesion, such as one set by a VAR 3 record, is kept.
                                If MyW.SpLI(i).c(sig) = fb(i, sig) Then MyW.SpLI(i).c(sig) = MySoils(MyW.SpLI(i).SoilIndex(sig)).c * MyFC / fC
                            End If
                        End If
                        fPhi = 1


                        ' SpRI uses the same fb from SpLI's soil and the fC chosen by SpLI's
                        ' UseInVariation test. Its friction restore reads SpRI's own soil index.
                        If IsUnDrained_R(i, sig) Then
                            MyW.SpRI(i).c(sig) = fb(i, sig)
                            MyW.SpRI(i).Fr(sig) = 0
                        Else
                            If MyW.SpRI(i).Fr(sig) = 0 Then
                                If ST(sig).SoilCode_Use = True And MySoils(MyW.SpRI(i).SoilIndex(sig)).UseInVariation Then fPhi = SoilCodes(ST(sig).SoilCode_Index).S(ST(sig).SoilCode_Case).F_Fr : phi = Atan(Tan(Soils(MyW.SpRI(i).SoilIndex(sig)).FR * PI / 180) / fPhi) Else phi = MySoils(MyW.SpRI(i).SoilIndex(sig)).FR * PI / 180
                                MyW.SpRI(i).Fr(sig) = phi
                                If MyW.SpRI(i).c(sig) = fb(i, sig) Then MyW.SpRI(i).c(sig) = MySoils(MyW.SpRI(i).SoilIndex(sig)).c * MyFC / fC
                            End If
                        End If
                    End If

                    fU = 1
                    fPhi = 1
                    fC = 1

                    ' The SpLJ/SpRJ pair repeats the same steps with factors reset, driven by U_R,
                    ' the L1/R1 flags and fb1.
                    If U_R(i, sig) Then

                        ' The code-factor test here uses SpLJ's soil, so the two pairs of one node
                        ' can be factored differently.
                        If ST(sig).SoilCode_Use = True And MySoils(MyW.SpLJ(i).SoilIndex(sig)).UseInVariation Then fU = SoilCodes(ST(sig).SoilCode_Index).S(ST(sig).SoilCode_Case).F_Su : fC = SoilCodes(ST(sig).SoilCode_Index).S(ST(sig).SoilCode_Case).F_C
                        ' fb1 is SpLJ's Su scaled by MyFC and divided by fU, and it is shared with
                        ' SpRJ below.
                        fb1(i, sig) = MySoils(MyW.SpLJ(i).SoilIndex(sig)).Su * MyFC / fU
                        If IsUnDrained_L1(i, sig) Then
                            MyW.SpLJ(i).c(sig) = fb1(i, sig)
                            MyW.SpLJ(i).Fr(sig) = 0
                        Else
                            If MyW.SpLJ(i).Fr(sig) = 0 Then
                                If ST(sig).SoilCode_Use = True And MySoils(MyW.SpLJ(i).SoilIndex(sig)).UseInVariation Then fPhi = SoilCodes(ST(sig).SoilCode_Index).S(ST(sig).SoilCode_Case).F_Fr : phi = Atan(Tan(MySoils(MyW.SpLJ(i).SoilIndex(sig)).FR * PI / 180) / fPhi) Else phi = MySoils(MyW.SpLJ(i).SoilIndex(sig)).FR * PI / 180
                                MyW.SpLJ(i).Fr(sig) = phi
                                ' As on the SpLI side, the cohesion goes back to the soil's
                                ' factored c only if it still equals fb1.
                                If MyW.SpLJ(i).c(sig) = fb1(i, sig) Then MyW.SpLJ(i).c(sig) = MySoils(MyW.SpLJ(i).SoilIndex(sig)).c * MyFC / fC
                            End If
                        End If
                        fPhi = 1


                        ' SpRJ takes fb1 when R1 is set. When it is not, SpRJ restores friction
                        ' from its own soil index.
                        If IsUnDrained_R1(i, sig) Then
                            MyW.SpRJ(i).c(sig) = fb1(i, sig)
                            MyW.SpRJ(i).Fr(sig) = 0
                        Else
                            If MyW.SpRJ(i).Fr(sig) = 0 Then
                                If ST(sig).SoilCode_Use = True And MySoils(MyW.SpRJ(i).SoilIndex(sig)).UseInVariation Then fPhi = SoilCodes(ST(sig).SoilCode_Index).S(ST(sig).SoilCode_Case).F_Fr : phi = Atan(Tan(MySoils(MyW.SpRJ(i).SoilIndex(sig)).FR * PI / 180) / fPhi) Else phi = MySoils(MyW.SpRJ(i).SoilIndex(sig)).FR * PI / 180
                                MyW.SpRJ(i).Fr(sig) = phi
                                If MyW.SpRJ(i).c(sig) = fb1(i, sig) Then MyW.SpRJ(i).c(sig) = MySoils(MyW.SpRJ(i).SoilIndex(sig)).c * MyFC / fC
                            End If
                        End If
                    End If
                Next i
            Next sig

            ' Fifth pass: a VAR 12 record also sets an explicit undrained strength. This strength
            ' replaces the factored fb or fb1 on the matching undrained springs, because this pass
            ' runs after the factored pass.
            For i As Integer = 0 To maxSL
                If SL(i).VAR = 12 Then
                    If SoilChangeIsApplicableToWindex(Windex, SL(i)) = False Then Continue For
                    ' The record's value is scaled by MyFC but not divided by any code factor.
                    ' Example: VAL = 25 with MyFC = 1000 gives c = 25000.
                    Dim su As Double = SL(i).VAL * MyFC
                    For j As Integer = 0 To MyW.Nd
                        For r As Integer = 0 To MaxS
                            ' A (node, stage r) pair is skipped only when neither SpLI nor SpLJ
                            ' matches. The nested single-line If continues the loop only when both
                            ' tests fail.
                            If Not SL(i).IsAppliedToLayer Then
                                If SL(i).Soil_Index <> MyW.SpLI(j).SoilIndex(r) Then If SL(i).Soil_Index <> MyW.SpLJ(j).SoilIndex(r) Then Continue For
                            Else
                                If SL(i).nLayer <> MyW.SpLI(j).LayerIndex(r) Then If SL(i).nLayer <> MyW.SpLJ(j).LayerIndex(r) Then Continue For
                            End If
                            Dim MGT As Integer = SL(i).nACT
                            Dim MLT As Integer = Min(SL(i).nFIN, MaxU)
                            'Type
                            For sig As Integer = MGT To MLT
                                ' The match is re-tested at each stage of the range for each pair,
                                ' so a stage where the soil or layer differs is left alone even if
                                ' stage r matched. The writes repeat for each matching r and give
                                ' the same values.
                                Dim mL As Boolean = If(SL(i).IsAppliedToLayer, MyW.SpLI(j).LayerIndex(sig) = SL(i).nLayer, MyW.SpLI(j).SoilIndex(sig) = SL(i).Soil_Index)
                                Dim mR As Boolean = If(SL(i).IsAppliedToLayer, MyW.SpLJ(j).LayerIndex(sig) = SL(i).nLayer, MyW.SpLJ(j).SoilIndex(sig) = SL(i).Soil_Index)
                                ' A spring is written only if it is type 1, matches, and carries
                                ' the undrained flag for its side after the VAR 11/12 pass, so a
                                ' later VAR 11 record on the same soil blocks this value.
                                Select Case SL(i).TYPE
                                    Case -1
                                        Select Case MiS(sig)
                                            Case -1
                                                ' With the left ground higher, TYPE -1 sets only the
                                                ' left springs (SpLI, SpLJ) to c = su and Fr = 0.
                                                If U_L(j, sig) And mL Then If IsUnDrained_L(j, sig) Then MyW.SpLI(j).Fr(sig) = 0 : MyW.SpLI(j).c(sig) = su
                                                If U_R(j, sig) And mR Then If IsUnDrained_L1(j, sig) Then MyW.SpLJ(j).Fr(sig) = 0 : MyW.SpLJ(j).c(sig) = su
                                            Case 0
                                                If U_L(j, sig) And mL Then
                                                    If IsUnDrained_L(j, sig) Then MyW.SpLI(j).Fr(sig) = 0 : MyW.SpLI(j).c(sig) = su
                                                    If IsUnDrained_R(j, sig) Then MyW.SpRI(j).Fr(sig) = 0 : MyW.SpRI(j).c(sig) = su
                                                End If
                                                If U_R(j, sig) And mR Then
                                                    If IsUnDrained_L1(j, sig) Then MyW.SpLJ(j).Fr(sig) = 0 : MyW.SpLJ(j).c(sig) = su
                                                    If IsUnDrained_R1(j, sig) Then MyW.SpRJ(j).Fr(sig) = 0 : MyW.SpRJ(j).c(sig) = su
                                                End If
                                            Case 1
                                                If U_L(j, sig) And mL Then If IsUnDrained_R(j, sig) Then MyW.SpRI(j).Fr(sig) = 0 : MyW.SpRI(j).c(sig) = su
                                                If U_R(j, sig) And mR Then If IsUnDrained_R1(j, sig) Then MyW.SpRJ(j).Fr(sig) = 0 : MyW.SpRJ(j).c(sig) = su

                                        End Select
                                    ' TYPE 0 writes both sides of each matching pair, each gated
                                    ' by its own flag.
                                    Case 0
                                        If U_L(j, sig) And mL Then
                                            If IsUnDrained_L(j, sig) Then MyW.SpLI(j).Fr(sig) = 0 : MyW.SpLI(j).c(sig) = su
                                            If IsUnDrained_R(j, sig) Then MyW.SpRI(j).Fr(sig) = 0 : MyW.SpRI(j).c(sig) = su
                                        End If
                                        If U_R(j, sig) And mR Then
                                            If IsUnDrained_L1(j, sig) Then MyW.SpLJ(j).Fr(sig) = 0 : MyW.SpLJ(j).c(sig) = su
                                            If IsUnDrained_R1(j, sig) Then MyW.SpRJ(j).Fr(sig) = 0 : MyW.SpRJ(j).c(sig) = su
                                        End If
                                    ' TYPE 1 selects the lower-ground side, so the right springs
                                    ' are written when MiS = -1 and the left springs when MiS = 1.
                                    Case 1
                                        Select Case MiS(sig)
                                            Case -1
                                                If U_L(j, sig) And mL Then If IsUnDrained_R(j, sig) Then MyW.SpRI(j).Fr(sig) = 0 : MyW.SpRI(j).c(sig) = su
                                                If U_R(j, sig) And mR Then If IsUnDrained_R1(j, sig) Then MyW.SpRJ(j).Fr(sig) = 0 : MyW.SpRJ(j).c(sig) = su
                                            Case 0
                                                If U_L(j, sig) And mL Then
                                                    If IsUnDrained_L(j, sig) Then MyW.SpLI(j).Fr(sig) = 0 : MyW.SpLI(j).c(sig) = su
                                                    If IsUnDrained_R(j, sig) Then MyW.SpRI(j).Fr(sig) = 0 : MyW.SpRI(j).c(sig) = su
                                                End If
                                                If U_R(j, sig) And mR Then
                                                    If IsUnDrained_L1(j, sig) Then MyW.SpLJ(j).Fr(sig) = 0 : MyW.SpLJ(j).c(sig) = su
                                                    If IsUnDrained_R1(j, sig) Then MyW.SpRJ(j).Fr(sig) = 0 : MyW.SpRJ(j).c(sig) = su
                                                End If
                                            Case 1
                                                If U_L(j, sig) And mL Then If IsUnDrained_L(j, sig) Then MyW.SpLI(j).Fr(sig) = 0 : MyW.SpLI(j).c(sig) = su
                                                If U_R(j, sig) And mR Then If IsUnDrained_L1(j, sig) Then MyW.SpLJ(j).Fr(sig) = 0 : MyW.SpLJ(j).c(sig) = su
                                        End Select
                                End Select
                            Next sig
                        Next r
                    Next j
                End If
            Next i


            ' Last pass: VAR 8 sets an undrained strength the same way as VAR 12 but leaves the
            ' flags alone. Because it runs last, a VAR 8 value wins over a VAR 12 value or the
            ' factored Su on the same spring and stage.
            For i As Integer = 0 To maxSL
                If SL(i).VAR = 8 Then
                    If SoilChangeIsApplicableToWindex(Windex, SL(i)) = False Then Continue For
                    ' As with VAR 12, su is the record's value times MyFC with no code factor
                    ' applied.
                    Dim su As Double = SL(i).VAL * MyFC
                    For j As Integer = 0 To MyW.Nd
                        For R1 As Integer = 0 To MaxS
                            If Not SL(i).IsAppliedToLayer Then
                                ' Same pre-filter as the VAR 12 pass: a stage R1 is skipped only
                                ' when neither SpLI nor SpLJ matches the soil or layer there.
                                If SL(i).Soil_Index <> MyW.SpLI(j).SoilIndex(R1) Then If SL(i).Soil_Index <> MyW.SpLJ(j).SoilIndex(R1) Then Continue For
                            Else
                                If SL(i).nLayer <> MyW.SpLI(j).LayerIndex(R1) Then If SL(i).nLayer <> MyW.SpLJ(j).LayerIndex(R1) Then Continue For
                            End If
                            Dim MGT As Integer = SL(i).nACT
                            Dim MLT As Integer = Min(SL(i).nFIN, MaxU)
                            'Type
                            For sig As Integer = MGT To MLT
                                ' mL and mR test the match at each stage of the range, so only
                                ' stages where the spring holds the record's soil or layer are
                                ' written.
                                Dim mL As Boolean = If(SL(i).IsAppliedToLayer, MyW.SpLI(j).LayerIndex(sig) = SL(i).nLayer, MyW.SpLI(j).SoilIndex(sig) = SL(i).Soil_Index)
                                Dim mR As Boolean = If(SL(i).IsAppliedToLayer, MyW.SpLJ(j).LayerIndex(sig) = SL(i).nLayer, MyW.SpLJ(j).SoilIndex(sig) = SL(i).Soil_Index)
                                ' Only springs of a type-1 soil that are flagged undrained on the
                                ' chosen side take su. Drained springs keep the friction and
                                ' cohesion from the earlier passes.
                                Select Case SL(i).TYPE
                                    Case -1
                                        Select Case MiS(sig)
                                            Case -1
                                                If U_L(j, sig) And mL Then If IsUnDrained_L(j, sig) Then MyW.SpLI(j).Fr(sig) = 0 : MyW.SpLI(j).c(sig) = su
                                                If U_R(j, sig) And mR Then If IsUnDrained_L1(j, sig) Then MyW.SpLJ(j).Fr(sig) = 0 : MyW.SpLJ(j).c(sig) = su
                                            Case 0
                                                If U_L(j, sig) And mL Then
                                                    If IsUnDrained_L(j, sig) Then MyW.SpLI(j).Fr(sig) = 0 : MyW.SpLI(j).c(sig) = su
                                                    If IsUnDrained_R(j, sig) Then MyW.SpRI(j).Fr(sig) = 0 : MyW.SpRI(j).c(sig) = su
                                                End If
                                                If U_R(j, sig) And mR Then
                                                    If IsUnDrained_L1(j, sig) Then MyW.SpLJ(j).Fr(sig) = 0 : MyW.SpLJ(j).c(sig) = su
                                                    If IsUnDrained_R1(j, sig) Then MyW.SpRJ(j).Fr(sig) = 0 : MyW.SpRJ(j).c(sig) = su
                                                End If
                                            Case 1
                                                If U_L(j, sig) And mL Then If IsUnDrained_R(j, sig) Then MyW.SpRI(j).Fr(sig) = 0 : MyW.SpRI(j).c(sig) = su
                                                If U_R(j, sig) And mR Then If IsUnDrained_R1(j, sig) Then MyW.SpRJ(j).Fr(sig) = 0 : MyW.SpRJ(j).c(sig) = su

                                        End Select
                                    Case 0
                                        If U_L(j, sig) And mL Then
                                            If IsUnDrained_L(j, sig) Then MyW.SpLI(j).Fr(sig) = 0 : MyW.SpLI(j).c(sig) = su
                                            If IsUnDrained_R(j, sig) Then MyW.SpRI(j).Fr(sig) = 0 : MyW.SpRI(j).c(sig) = su
                                        End If
                                        If U_R(j, sig) And mR Then
                                            If IsUnDrained_L1(j, sig) Then MyW.SpLJ(j).Fr(sig) = 0 : MyW.SpLJ(j).c(sig) = su
                                            If IsUnDrained_R1(j, sig) Then MyW.SpRJ(j).Fr(sig) = 0 : MyW.SpRJ(j).c(sig) = su
                                        End If
                                    Case 1
                                        Select Case MiS(sig)
                                            Case -1
                                                If U_L(j, sig) And mL Then If IsUnDrained_R(j, sig) Then MyW.SpRI(j).Fr(sig) = 0 : MyW.SpRI(j).c(sig) = su
                                                If U_R(j, sig) And mR Then If IsUnDrained_R1(j, sig) Then MyW.SpRJ(j).Fr(sig) = 0 : MyW.SpRJ(j).c(sig) = su
                                            Case 0
                                                If U_L(j, sig) And mL Then
                                                    If IsUnDrained_L(j, sig) Then MyW.SpLI(j).Fr(sig) = 0 : MyW.SpLI(j).c(sig) = su
                                                    If IsUnDrained_R(j, sig) Then MyW.SpRI(j).Fr(sig) = 0 : MyW.SpRI(j).c(sig) = su
                                                End If
                                                If U_R(j, sig) And mR Then
                                                    If IsUnDrained_L1(j, sig) Then MyW.SpLJ(j).Fr(sig) = 0 : MyW.SpLJ(j).c(sig) = su
                                                    If IsUnDrained_R1(j, sig) Then MyW.SpRJ(j).Fr(sig) = 0 : MyW.SpRJ(j).c(sig) = su
                                                End If
                                            Case 1
                                                ' With the right ground higher, TYPE 1 writes the
                                                ' left springs, the side with the lower ground.
                                                If U_L(j, sig) And mL Then If IsUnDrained_L(j, sig) Then MyW.SpLI(j).Fr(sig) = 0 : MyW.SpLI(j).c(sig) = su
                                                If U_R(j, sig) And mR Then If IsUnDrained_L1(j, sig) Then MyW.SpLJ(j).Fr(sig) = 0 : MyW.SpLJ(j).c(sig) = su
                                        End Select
                                End Select
                            Next sig
                        Next R1
                    Next j
                End If
            Next i


        Catch ex As Exception
            ' Throw with no argument rethrows the same exception with its original stack trace.
            Throw
        End Try

    End Sub

End Module
