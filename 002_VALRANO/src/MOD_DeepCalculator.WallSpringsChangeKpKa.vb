Option Strict Off
Option Explicit On

Imports VALRANO.ModMain
Imports VALRANO.Utility
Imports System.Collections.Generic
Imports System.Linq
Imports VALRANO.LimitEquilibriumMethod
Imports VALRANO.MOD_XmlResults
Partial Module MOD_DeepCalculator

    ''' <summary>
    ''' Applies passive-coefficient changes (SOIL_CHANGE records with VAR = 6) to the springs of
    ''' wall Windex at stage MyN. Each matching change value is passed as ChgVal to
    ''' SoilSpringPressuresKp, together with the chosen side's spring, its SvL/SvR vertical stress
    ''' and its SvTL/SvTR total stress. FS_PASS is forwarded unchanged and defaults to 1.
    ''' </summary>
    Sub MODIFY_WALLsprings_ChangeKp(ByRef Windex As Integer, ByRef MyW As WallResults, ByRef MyN As Integer, ByRef SL As List(Of SOIL_CHANGE), ByRef ST As Stage, ByRef MyU As Integer, ByRef MySoils() As Soil, ByRef MyI As ProjectInformation, PassToSpringReactions As Boolean, ByRef Winst As WallInstance, Optional FS_PASS As Double = 1)
        '   DEEPEX'**********************************'
        '   DEEPEX'* Purpose: to modify Yield Spring characteristics (position and Resistance) '
        '   DEEPEX'* according to changes in soil characteristics (Cu, delta, Phi, Su)      *'  
        '   DEEPEX'* at a given wall segment under the effect of a given construction phase    *'  
        '   DEEPEX'**********************************'

        '   DEEPEX'----------------------------'
        Dim i As Integer
        '   DEEPEX'----------------------------'

        Dim myKp As Boolean

        ' An empty change list leaves every spring untouched; checking before the Try avoids
        ' building any arrays.
        If SL.Count = 0 Then Exit Sub
        '   DEEPEX'----------------------------'
        'now start with active condition and pass side'
        Dim ATropSL(MyW.Nd()) As Boolean
        ' VB array bounds are upper indices, so these arrays hold Nd()+1 entries; for Nd() = 3
        ' they cover nodes 0 to 3, matching the DL loop below.
        Dim PTropSL(MyW.Nd()) As Boolean
        ' Any exception inside this block ends the whole routine without a report. Calls already
        ' made for earlier nodes or changes keep whatever effect they had.
        Try
            Dim MAXchg As Integer
            MAXchg = SL.Count - 1
            If MAXchg < 0 Then Exit Sub
            Dim MAXSPI As Integer
            ' The second dimension of the per-node arrays comes from node 0's IsActive bound, so
            ' the wall must have a node 0 spring.
            MAXSPI = MyW.SpLI(0).IsActive.GetUpperBound(0)
            Dim DL As Integer
            myKp = False
            ' Pre-scan so a stage whose changes hold no VAR = 6 record exits before any per-node
            ' work.
            For i = 0 To MAXchg
                If SL(i).VAR = 6 Then
                    myKp = True
                    Exit For
                End If
            Next
            If myKp = False Then Exit Sub
            Dim SuAdhesion As Double
            ' adhesionPerSu is a percentage; 50 becomes 0.5 here before being handed to every
            ' pressure call.
            SuAdhesion = Winst.adhesionPerSu / 100.0
            Dim ConvFactor As Double = 1000.0
            Dim IsPluged(MyW.Nd(), MAXSPI) As Boolean
            Dim IS_Failed(MyW.Nd(), MAXSPI) As Boolean
            Dim IsPluged_Pass(MyW.Nd(), MAXSPI) As Boolean
            Dim IS_Failed_Pass(MyW.Nd(), MAXSPI) As Boolean
            ConvFactor = MyI.ConvC
            For i = 0 To MyW.Nd()
                If MySoils(MyW.SpLI(i).SoilIndex(MyN)).SoilType = SoilType.ROCK Then ATropSL(i) = True
                If MySoils(MyW.SpLJ(i).SoilIndex(MyN)).SoilType = SoilType.ROCK Then PTropSL(i) = True
            Next
            For i = 0 To MAXchg
                If SL(i).VAR = 6 Then
                    ' A VAR = 6 record that SoilChangeIsApplicableToWindex rejects for this wall
                    ' is skipped entirely, for all nodes.
                    If Not SoilChangeIsApplicableToWindex(Windex, SL(i)) Then Continue For
                    'first apply to active side; either sxl(dl, mtr) or sxr(dr, mtr) as sxl is passive for soil 1 and active for soil 2; and vice versa
                    For DL = 0 To MyW.Nd()
                        ' With IsAppliedToLayer false the change targets a soil index, otherwise a
                        ' layer index; both are read for the current stage MyN. A mismatch jumps
                        ' to nextone1, so the J spring of the same node is still tested.
                        If SL(i).IsAppliedToLayer = False Then
                            If SL(i).Soil_Index <> MyW.SpLI(DL).SoilIndex(MyN) Then
                                GoTo nextone1
                            End If
                        Else
                            If SL(i).nLayer <> MyW.SpLI(DL).LayerIndex(MyN) Then
                                GoTo nextone1
                            End If
                        End If

                        ' The stage window is inclusive at both ends: with nACT = 2 and nFIN = 4
                        ' the change acts at stages 2, 3 and 4 only.
                        If MyN >= SL(i).nACT And MyN <= SL(i).nFIN Then
                            Dim ChgVal As Double = SL(i).VAL
                            ' TYPE picks the side. -1 follows the stage's driving side, 0 always
                            ' does both sides, and 1 takes the side opposite the driving side. For
                            ' -1 and 1, a DR_Side of NONE updates both.
                            Select Case SL(i).TYPE
                                ' TYPE -1: the left springs are recomputed when the driving side
                                ' is LEFT, the right springs when it is RIGHT.
                                Case -1
                                    If ST.DR_Side = DR_direction.LEFT Then
                                        SoilSpringPressuresKp(MyN, MyW.SpLI(DL), MyW.SvL(DL, MyN), ST, SuAdhesion, False, Nothing, ChgVal, PassToSpringReactions, MyW.SvTL(DL, MyN), MyI, FS_PASS)
                                    ElseIf ST.DR_Side = DR_direction.NONE Then
                                        SoilSpringPressuresKp(MyN, MyW.SpLI(DL), MyW.SvL(DL, MyN), ST, SuAdhesion, False, Nothing, ChgVal, PassToSpringReactions, MyW.SvTL(DL, MyN), MyI, FS_PASS)
                                        SoilSpringPressuresKp(MyN, MyW.SpRI(DL), MyW.SvR(DL, MyN), ST, SuAdhesion, False, Nothing, ChgVal, PassToSpringReactions, MyW.SvTR(DL, MyN), MyI, FS_PASS)
                                    ElseIf ST.DR_Side = DR_direction.RIGHT Then
                                        SoilSpringPressuresKp(MyN, MyW.SpRI(DL), MyW.SvR(DL, MyN), ST, SuAdhesion, False, Nothing, ChgVal, PassToSpringReactions, MyW.SvTR(DL, MyN), MyI, FS_PASS)
                                    End If

                                Case 0
                                    SoilSpringPressuresKp(MyN, MyW.SpLI(DL), MyW.SvL(DL, MyN), ST, SuAdhesion, False, Nothing, ChgVal, PassToSpringReactions, MyW.SvTL(DL, MyN), MyI, FS_PASS)
                                    SoilSpringPressuresKp(MyN, MyW.SpRI(DL), MyW.SvR(DL, MyN), ST, SuAdhesion, False, Nothing, ChgVal, PassToSpringReactions, MyW.SvTR(DL, MyN), MyI, FS_PASS)

                                ' TYPE 1 mirrors TYPE -1: a LEFT driving side recomputes the right
                                ' spring and a RIGHT driving side the left one.
                                Case 1
                                    If ST.DR_Side = DR_direction.LEFT Then
                                        SoilSpringPressuresKp(MyN, MyW.SpRI(DL), MyW.SvR(DL, MyN), ST, SuAdhesion, False, Nothing, ChgVal, PassToSpringReactions, MyW.SvTR(DL, MyN), MyI, FS_PASS)
                                    ElseIf ST.DR_Side = DR_direction.NONE Then
                                        SoilSpringPressuresKp(MyN, MyW.SpLI(DL), MyW.SvL(DL, MyN), ST, SuAdhesion, False, Nothing, ChgVal, PassToSpringReactions, MyW.SvTL(DL, MyN), MyI, FS_PASS)
                                        SoilSpringPressuresKp(MyN, MyW.SpRI(DL), MyW.SvR(DL, MyN), ST, SuAdhesion, False, Nothing, ChgVal, PassToSpringReactions, MyW.SvTR(DL, MyN), MyI, FS_PASS)
                                    ElseIf ST.DR_Side = DR_direction.RIGHT Then
                                        SoilSpringPressuresKp(MyN, MyW.SpLI(DL), MyW.SvL(DL, MyN), ST, SuAdhesion, False, Nothing, ChgVal, PassToSpringReactions, MyW.SvTL(DL, MyN), MyI, FS_PASS)
                                    End If

                            End Select

                        End If
' The J springs get the same test independently. A node can therefore be updated through I,
' through J, through both, or not at all, depending on each spring's own soil or layer index.
nextone1:
                        If SL(i).IsAppliedToLayer = False Then
                            If SL(i).Soil_Index <> MyW.SpLJ(DL).SoilIndex(MyN) Then
                                GoTo nextone2
                            End If
                        Else
                            If SL(i).nLayer <> MyW.SpLJ(DL).LayerIndex(MyN) Then
                                GoTo nextone2
                            End If
                        End If

                        If MyN >= SL(i).nACT And MyN <= SL(i).nFIN Then
                            Dim ChgVal As Double = SL(i).VAL
                            Select Case SL(i).TYPE
                                Case -1
                                    If ST.DR_Side = DR_direction.LEFT Then
                                        SoilSpringPressuresKp(MyN, MyW.SpLJ(DL), MyW.SvL(DL, MyN), ST, SuAdhesion, False, Nothing, ChgVal, PassToSpringReactions, MyW.SvTL(DL, MyN), MyI, FS_PASS)
                                    ElseIf ST.DR_Side = DR_direction.NONE Then
                                        SoilSpringPressuresKp(MyN, MyW.SpLJ(DL), MyW.SvL(DL, MyN), ST, SuAdhesion, False, Nothing, ChgVal, PassToSpringReactions, MyW.SvTL(DL, MyN), MyI, FS_PASS)

                                        SoilSpringPressuresKp(MyN, MyW.SpRJ(DL), MyW.SvR(DL, MyN), ST, SuAdhesion, False, Nothing, ChgVal, PassToSpringReactions, MyW.SvTR(DL, MyN), MyI, FS_PASS)
                                    ElseIf ST.DR_Side = DR_direction.RIGHT Then
                                        SoilSpringPressuresKp(MyN, MyW.SpRJ(DL), MyW.SvR(DL, MyN), ST, SuAdhesion, False, Nothing, ChgVal, PassToSpringReactions, MyW.SvTR(DL, MyN), MyI, FS_PASS)
                                    End If

                                Case 0
                                    SoilSpringPressuresKp(MyN, MyW.SpLJ(DL), MyW.SvL(DL, MyN), ST, SuAdhesion, False, Nothing, ChgVal, PassToSpringReactions, MyW.SvTL(DL, MyN), MyI, FS_PASS)
                                    SoilSpringPressuresKp(MyN, MyW.SpRJ(DL), MyW.SvR(DL, MyN), ST, SuAdhesion, False, Nothing, ChgVal, PassToSpringReactions, MyW.SvTR(DL, MyN), MyI, FS_PASS)

                                Case 1
                                    If ST.DR_Side = DR_direction.LEFT Then
                                        SoilSpringPressuresKp(MyN, MyW.SpRJ(DL), MyW.SvR(DL, MyN), ST, SuAdhesion, False, Nothing, ChgVal, PassToSpringReactions, MyW.SvTR(DL, MyN), MyI, FS_PASS)
                                    ElseIf ST.DR_Side = DR_direction.NONE Then
                                        SoilSpringPressuresKp(MyN, MyW.SpLJ(DL), MyW.SvL(DL, MyN), ST, SuAdhesion, False, Nothing, ChgVal, PassToSpringReactions, MyW.SvTL(DL, MyN), MyI, FS_PASS)
                                        SoilSpringPressuresKp(MyN, MyW.SpRJ(DL), MyW.SvR(DL, MyN), ST, SuAdhesion, False, Nothing, ChgVal, PassToSpringReactions, MyW.SvTR(DL, MyN), MyI, FS_PASS)
                                    ElseIf ST.DR_Side = DR_direction.RIGHT Then
                                        SoilSpringPressuresKp(MyN, MyW.SpLJ(DL), MyW.SvL(DL, MyN), ST, SuAdhesion, False, Nothing, ChgVal, PassToSpringReactions, MyW.SvTL(DL, MyN), MyI, FS_PASS)
                                    End If

                            End Select

                        End If
' End of the node's work; reached either after the J spring update or by the jump when the J
' spring does not match.
nextone2:
                    Next
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Counterpart of the Kp routine for the active coefficient. It acts only on records with VAR =
    ''' 5, calls SoilSpringPressuresKa, and forwards FS_DRIVE instead of FS_PASS. Matching, stage
    ''' window and side choice are the same.
    ''' </summary>
    Sub MODIFY_WALLsprings_ChangeKa(ByRef Windex As Integer, ByRef MyW As WallResults, ByRef MyN As Integer, ByRef SL As List(Of SOIL_CHANGE), ByRef ST As Stage, ByRef MyU As Integer, ByRef MySoils() As Soil, ByRef MyI As ProjectInformation, PassToSpringReactions As Boolean, ByRef MyWinst As WallInstance, Optional FS_DRIVE As Double = 1)
        '   DEEPEX'**********************************'
        '   DEEPEX'* Purpose: to modify Yield Spring characteristics (position and Resistance) '
        '   DEEPEX'* according to changes in soil characteristics (Cu, delta, Phi, Su)      *'  
        '   DEEPEX'* at a given wall segment under the effect of a given construction phase    *'  
        '   DEEPEX'**********************************'

        '   DEEPEX'----------------------------'
        Dim i As Integer
        '   DEEPEX'----------------------------'

        Dim myKp As Boolean
        ' No changes means no spring is touched.
        If SL.Count = 0 Then Exit Sub
        '   DEEPEX'----------------------------'
        'now start with active condition and pass side'
        Dim ATropSL(MyW.Nd()) As Boolean
        Dim PTropSL(MyW.Nd()) As Boolean
        Try
            Dim MAXchg As Integer
            MAXchg = SL.Count - 1
            If MAXchg < 0 Then Exit Sub
            Dim MAXSPI As Integer
            MAXSPI = MyW.SpLI(0).IsActive.GetUpperBound(0)
            Dim DL As Integer
            myKp = False
            For i = 0 To MAXchg
                ' The routine leaves early unless at least one record carries VAR = 5; records
                ' with other codes are ignored below.
                If SL(i).VAR = 5 Then
                    myKp = True
                    Exit For
                End If
            Next
            If myKp = False Then Exit Sub
            Dim SuAdhesion As Double
            ' The percentage is turned into a fraction exactly as in the Kp routine, e.g. 30
            ' becomes 0.3.
            SuAdhesion = MyWinst.adhesionPerSu / 100.0
            Dim ConvFactor As Double = 1000.0
            Dim IsPluged(MyW.Nd(), MAXSPI) As Boolean
            Dim IS_Failed(MyW.Nd(), MAXSPI) As Boolean
            Dim IsPluged_Pass(MyW.Nd(), MAXSPI) As Boolean
            Dim IS_Failed_Pass(MyW.Nd(), MAXSPI) As Boolean
            ConvFactor = MyI.ConvC
            For i = 0 To MyW.Nd()
                If MySoils(MyW.SpLI(i).SoilIndex(MyN)).SoilType = SoilType.ROCK Then ATropSL(i) = True
                If MySoils(MyW.SpLJ(i).SoilIndex(MyN)).SoilType = SoilType.ROCK Then PTropSL(i) = True
            Next
            For i = 0 To MAXchg
                If SL(i).VAR = 5 Then
                    ' The per-wall filter runs before the node loop, so a rejected change costs no
                    ' node work.
                    If Not SoilChangeIsApplicableToWindex(Windex, SL(i)) Then Continue For
                    'first apply to active side; either sxl(dl, mtr) or sxr(dr, mtr) as sxl is passive for soil 1 and active for soil 2; and vice versa
                    For DL = 0 To MyW.Nd()
                        ' Matching is by soil index, or by layer index when IsAppliedToLayer is
                        ' set, both taken for stage MyN. A mismatch falls through to the J spring
                        ' test at nextone1.
                        If SL(i).IsAppliedToLayer = False Then
                            If SL(i).Soil_Index <> MyW.SpLI(DL).SoilIndex(MyN) Then
                                GoTo nextone1
                            End If
                        Else
                            If SL(i).nLayer <> MyW.SpLI(DL).LayerIndex(MyN) Then
                                GoTo nextone1
                            End If
                        End If

                        ' Inclusive stage window, e.g. nACT = 1, nFIN = 1 limits the change to
                        ' stage 1.
                        If MyN >= SL(i).nACT And MyN <= SL(i).nFIN Then
                            Dim ChgVal As Double = SL(i).VAL
                            ' -1 is the driving side, 0 is both sides, 1 is the side opposite the
                            ' driving side. When DR_Side is NONE both sides are done for -1 and 1.
                            ' Any other DR_Side value does nothing for those two types.
                            Select Case SL(i).TYPE
                                Case -1
                                    If ST.DR_Side = DR_direction.LEFT Then
                                        SoilSpringPressuresKa(MyN, MyW.SpLI(DL), MyW.SvL(DL, MyN), ST, SuAdhesion, False, Nothing, ChgVal, PassToSpringReactions, MyW.SvTL(DL, MyN), MyI, FS_DRIVE)
                                    ElseIf ST.DR_Side = DR_direction.NONE Then
                                        SoilSpringPressuresKa(MyN, MyW.SpLI(DL), MyW.SvL(DL, MyN), ST, SuAdhesion, False, Nothing, ChgVal, PassToSpringReactions, MyW.SvTL(DL, MyN), MyI, FS_DRIVE)
                                        SoilSpringPressuresKa(MyN, MyW.SpRI(DL), MyW.SvR(DL, MyN), ST, SuAdhesion, False, Nothing, ChgVal, PassToSpringReactions, MyW.SvTR(DL, MyN), MyI, FS_DRIVE)
                                    ElseIf ST.DR_Side = DR_direction.RIGHT Then
                                        SoilSpringPressuresKa(MyN, MyW.SpRI(DL), MyW.SvR(DL, MyN), ST, SuAdhesion, False, Nothing, ChgVal, PassToSpringReactions, MyW.SvTR(DL, MyN), MyI, FS_DRIVE)
                                    End If

                                Case 0
                                    SoilSpringPressuresKa(MyN, MyW.SpLI(DL), MyW.SvL(DL, MyN), ST, SuAdhesion, False, Nothing, ChgVal, PassToSpringReactions, MyW.SvTL(DL, MyN), MyI, FS_DRIVE)
                                    SoilSpringPressuresKa(MyN, MyW.SpRI(DL), MyW.SvR(DL, MyN), ST, SuAdhesion, False, Nothing, ChgVal, PassToSpringReactions, MyW.SvTR(DL, MyN), MyI, FS_DRIVE)

                                Case 1
                                    If ST.DR_Side = DR_direction.LEFT Then
                                        SoilSpringPressuresKa(MyN, MyW.SpRI(DL), MyW.SvR(DL, MyN), ST, SuAdhesion, False, Nothing, ChgVal, PassToSpringReactions, MyW.SvTR(DL, MyN), MyI, FS_DRIVE)
                                    ElseIf ST.DR_Side = DR_direction.NONE Then
                                        SoilSpringPressuresKa(MyN, MyW.SpLI(DL), MyW.SvL(DL, MyN), ST, SuAdhesion, False, Nothing, ChgVal, PassToSpringReactions, MyW.SvTL(DL, MyN), MyI, FS_DRIVE)
                                        SoilSpringPressuresKa(MyN, MyW.SpRI(DL), MyW.SvR(DL, MyN), ST, SuAdhesion, False, Nothing, ChgVal, PassToSpringReactions, MyW.SvTR(DL, MyN), MyI, FS_DRIVE)
                                    ElseIf ST.DR_Side = DR_direction.RIGHT Then
                                        SoilSpringPressuresKa(MyN, MyW.SpLI(DL), MyW.SvL(DL, MyN), ST, SuAdhesion, False, Nothing, ChgVal, PassToSpringReactions, MyW.SvTL(DL, MyN), MyI, FS_DRIVE)
                                    End If

                            End Select
                        End If

nextone1:
                        If SL(i).IsAppliedToLayer = False Then
                            If SL(i).Soil_Index <> MyW.SpLJ(DL).SoilIndex(MyN) Then
                                GoTo nextone2
                            End If
                        Else
                            If SL(i).nLayer <> MyW.SpLJ(DL).LayerIndex(MyN) Then
                                GoTo nextone2
                            End If
                        End If

                        If MyN >= SL(i).nACT And MyN <= SL(i).nFIN Then
                            Dim ChgVal As Double = SL(i).VAL
                            Select Case SL(i).TYPE
                                Case -1
                                    If ST.DR_Side = DR_direction.LEFT Then
                                        SoilSpringPressuresKa(MyN, MyW.SpLJ(DL), MyW.SvL(DL, MyN), ST, SuAdhesion, False, Nothing, ChgVal, PassToSpringReactions, MyW.SvTL(DL, MyN), MyI, FS_DRIVE)
                                    ElseIf ST.DR_Side = DR_direction.NONE Then
                                        SoilSpringPressuresKa(MyN, MyW.SpLJ(DL), MyW.SvL(DL, MyN), ST, SuAdhesion, False, Nothing, ChgVal, PassToSpringReactions, MyW.SvTL(DL, MyN), MyI, FS_DRIVE)

                                        SoilSpringPressuresKa(MyN, MyW.SpRJ(DL), MyW.SvR(DL, MyN), ST, SuAdhesion, False, Nothing, ChgVal, PassToSpringReactions, MyW.SvTR(DL, MyN), MyI, FS_DRIVE)
                                    ElseIf ST.DR_Side = DR_direction.RIGHT Then
                                        SoilSpringPressuresKa(MyN, MyW.SpRJ(DL), MyW.SvR(DL, MyN), ST, SuAdhesion, False, Nothing, ChgVal, PassToSpringReactions, MyW.SvTR(DL, MyN), MyI, FS_DRIVE)
                                    End If

                                Case 0
                                    SoilSpringPressuresKa(MyN, MyW.SpLJ(DL), MyW.SvL(DL, MyN), ST, SuAdhesion, False, Nothing, ChgVal, PassToSpringReactions, MyW.SvTL(DL, MyN), MyI, FS_DRIVE)
                                    SoilSpringPressuresKa(MyN, MyW.SpRJ(DL), MyW.SvR(DL, MyN), ST, SuAdhesion, False, Nothing, ChgVal, PassToSpringReactions, MyW.SvTR(DL, MyN), MyI, FS_DRIVE)

                                Case 1
                                    If ST.DR_Side = DR_direction.LEFT Then
                                        SoilSpringPressuresKa(MyN, MyW.SpRJ(DL), MyW.SvR(DL, MyN), ST, SuAdhesion, False, Nothing, ChgVal, PassToSpringReactions, MyW.SvTR(DL, MyN), MyI, FS_DRIVE)
                                    ElseIf ST.DR_Side = DR_direction.NONE Then
                                        SoilSpringPressuresKa(MyN, MyW.SpLJ(DL), MyW.SvL(DL, MyN), ST, SuAdhesion, False, Nothing, ChgVal, PassToSpringReactions, MyW.SvTL(DL, MyN), MyI, FS_DRIVE)
                                        SoilSpringPressuresKa(MyN, MyW.SpRJ(DL), MyW.SvR(DL, MyN), ST, SuAdhesion, False, Nothing, ChgVal, PassToSpringReactions, MyW.SvTR(DL, MyN), MyI, FS_DRIVE)
                                    ElseIf ST.DR_Side = DR_direction.RIGHT Then
                                        SoilSpringPressuresKa(MyN, MyW.SpLJ(DL), MyW.SvL(DL, MyN), ST, SuAdhesion, False, Nothing, ChgVal, PassToSpringReactions, MyW.SvTL(DL, MyN), MyI, FS_DRIVE)
                                    End If

                            End Select

                        End If
' Reached after the J update or by the jump when the J spring does not match the change.
nextone2:
                    Next
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Sets the spring angle on one wall side from the excavation node down to the last node, then
    ''' calls Drive_Ka_BelowSubgrade. DR_SIDE chooses the side. AlphaSUR and a final 0.0 are
    ''' forwarded to SetSpringSactOnly for every node.
    ''' </summary>
    Sub SetActBelowExcNYCDEP(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef AlphaSUR As Double, ByRef DR_SIDE As Integer, ByRef ST As Stage, ByRef MyWinst As WallInstance)

        Dim AlphaSAct, AlphaSPas As Double
        Dim iExc As Integer
        ' Find_iExc gives the first node index this routine works on.
        iExc = Find_iExc(MyW, ST)
        ' With no node found (0 or less) nothing is set and Drive_Ka_BelowSubgrade is not called
        ' either.
        If iExc <= 0 Then Exit Sub

        ' Both angles start at 0.5·π radians, i.e. 90 degrees, which is the value used for a wall
        ' that is not inclined.
        AlphaSAct = 0.5 * Math.PI
        AlphaSPas = 0.5 * Math.PI
        If MyWinst.WallIsInclined Then
            ' BetaWall is in degrees and converted to radians. The two angles move in opposite
            ' directions: for BetaWall = 10 the first becomes 100° (about 1.745 rad) and the
            ' second 80° (about 1.396 rad).
            AlphaSAct = AlphaSAct + MyWinst.BetaWall * Math.PI / 180
            AlphaSPas = AlphaSPas + -MyWinst.BetaWall * Math.PI / 180
        End If

        If DR_SIDE <= 0 Then
            For ii = iExc To MyW.Nd()
                SetSpringSactOnly(MyN, MyW.SpLI(ii), MyW.SvR(ii, MyN), AlphaSAct, AlphaSUR, 0.0)

                SetSpringSactOnly(MyN, MyW.SpLJ(ii), MyW.SvR(ii, MyN), AlphaSAct, AlphaSUR, 0.0)

            Next ii
        Else
            For ii = iExc To MyW.Nd()
                SetSpringSactOnly(MyN, MyW.SpRI(ii), MyW.SvL(ii, MyN), AlphaSPas, AlphaSUR, 0.0)
                SetSpringSactOnly(MyN, MyW.SpRJ(ii), MyW.SvL(ii, MyN), AlphaSPas, AlphaSUR, 0.0)

            Next ii
        End If

        ' Runs after either branch, with the same DR_SIDE, once the angles from iExc down are in
        ' place.
        Drive_Ka_BelowSubgrade(MyN, DR_SIDE, MyW)

    End Sub

End Module
