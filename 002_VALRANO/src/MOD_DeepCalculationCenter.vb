' Finds a wall bottom elevation that meets the required cantilever toe factor of safety for one
' wall of a design section. Optimize_ToeEmbedment picks the stage with the lowest toe FS and runs
' the supported routine; if that throws, it falls back to the no-support routine. The no-support
' routine first runs a free-standing conventional calculation. It then lowers the wall bottom in
' rounded steps, rebuilding elevations, water pressures and soil springs each time, and
' recalculates the stage until the FS target is met, 100 iterations pass or the bottom limit is
' reached.
Option Strict Off
Option Explicit On
Imports System.Math
Module MOD_DeepCalculationCenter

    Partial Public Class DeepCalculationManager

        Public Function Optimize_ToeEmbedment(ByRef MyB As Boring,
                                              ByRef MyR As DEEP_Redesign,
                                              ByVal Windex As Integer,
                                              ByRef MySoils() As Soil,
                                              ByRef tempUserCode As General_SoilCode,
                                              ByRef DS As DesignSection,
                                              ByRef TXT_Up As TextBox,
                                              ByVal ImpactIndex As Integer,
                                              ByRef DSindex As Integer,
                                              ByRef TXT_MSG As TextBox,
                                              ByRef PBAR As ProgressBar,
                                              ByRef PBARbase As Integer,
                                              ByRef UseCustomLineMode As Boolean,
                                              ByRef MyFRM As FormMainNew,
                                              ByRef ImpactFromWindex() As Integer,
                                              ByRef tempsoils() As Soil,
                                              ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep) As Boolean

            'its purpose is to roll back the wall from its cantilever toe elevation, until the critical toe factor of safety equals the required value
            Dim MyI As ProjectInformation = DS.ProjectInfo

            ' Only used in the scratch message below; the routines called later read the target
            ' from DEEP_RED themselves.
            Dim ToeFS As Double = DS.DEEP_RED.Toe_FS_Cantilever

            Dim CriticalSTindex As Integer
            ' Stage with the lowest current toe FS; its index is also used to pick the matching
            ' ImpactFromWindex entry.
            CriticalSTindex = StageCriticalToeFS(DS, Windex)

            Dim NSupports As Integer

            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Use a Toe FS= " & ToeFS)


            ' Any exception in this block, whether from reading Supports.Count or from inside the
            ' supported routine, sends control to the no-support routine in the Catch.
            Try
                NSupports = DS.Supports.Count - 1
                Return Optimize_ToeEmbedment_withSupports(CriticalSTindex,
                                                      DS.Staging(Windex).Wres,
                                                      DS.Staging(Windex).S,
                                                      DS.Staging(Windex).Water,
                                                      P3.Borings(DS.BoringIndex),
                                                      DS.Supports,
                                                      DS.DEEP_RED,
                                                      MyI,
                                                      Windex,
                                                      tempsoils,
                                                      tempUserCode, DS, TXT_Up, ImpactFromWindex(CriticalSTindex), DSindex, TXT_MSG, PBAR, PBARbase, DS.UseCustomLineMode, MyFRM, MyScratch, P3)
            Catch ex As Exception
                ' The argument order differs from the supported call: UseCustomLineMode comes
                ' before TXT_MSG here.
                Return Optimize_ToeEmbedment_NoSupports(CriticalSTindex,
                                                        DS.Staging(Windex).Wres,
                                                        DS.Staging(Windex).S,
                                                        DS.Staging(Windex).Water,
                                                        P3.Borings(DS.BoringIndex),
                                                        DS.DEEP_RED,
                                                        MyI,
                                                        Windex,
                                                        tempsoils,
                                                        tempUserCode, DS, TXT_Up, ImpactFromWindex(CriticalSTindex), DSindex, DS.UseCustomLineMode, TXT_MSG, PBAR, PBARbase, MyFRM, MyScratch, P3)
            End Try
        End Function

        ''' <summary>
        ''' Returns True only when a recalculated stage reaches Toe_FS_Cantilever, and in that case
        ''' also copies the found length to the stage's wall.
        ''' </summary>
        Private Function Optimize_ToeEmbedment_NoSupports(ByRef MyN As Integer,
                                                                  ByRef MyW As WallResults,
                                                                  ByRef ST As List(Of Stage),
                                                                  ByRef GWT As GroundWater,
                                                                  ByRef MyB As Boring,
                                                                  ByRef MyR As DEEP_Redesign,
                                                                  ByVal MyI As ProjectInformation,
                                                                  ByVal Windex As Integer,
                                                                  ByRef MySoils() As Soil,
                                                                  ByRef tempUserCode As General_SoilCode,
                                                                  ByRef DS As DesignSection,
                                                                  ByRef TXT_Up As TextBox,
                                                                  ByVal ImpactFromWindex1 As Integer,
                                                                  ByVal DSindex As Integer,
                                                                  ByRef UseCustomLineMode As Boolean,
                                                                  ByRef TXT_MSG As TextBox,
                                                                  ByRef PBAR As ProgressBar,
                                                                  ByRef PBARBASE As Integer,
                                                                  ByRef MyFRM As FormMainNew,
                                                                  ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep) As Boolean

            'its purpose is to roll back the wall from its cantilever toe elevation, until the critical toe factor of safety equals the required value
            Dim iter As Double
            Dim AL, WT As Double
            ' Caps the search so a target that is never reached cannot loop forever.
            Dim MaxIter As Integer = 100
            Dim foundToeElevation As Boolean = False
            ' Minimum clearance above the project bottom: 5.0 for UnitSystem below 2, otherwise
            ' 1.0.
            Dim MinimumEmbedment As Double = 5.0R

            Dim tinc As Integer = 0
            If MyI.UnitSystem >= 2 Then
                MinimumEmbedment = 1.0R
            End If

            ' Toe_DL is the step per iteration. A positive value is raised to at least arcinc,
            ' while zero or negative values are subtracted as they are, so zero leaves AL in
            ' place.
            WT = MyR.Toe_DL

            'all we need to do here is to check that the toe elevation is satisfied

            'this will run a free standing calculation without any support
            'after this the wall elevations will be redimensioned to reflect the toe reallocation
            MOD_DeepCalculator.Conventional_Method(MyN,
                                                   MyW,
                                                   ST(MyN),
                                                   DS.Supports,
                                                   ST(MyN).Water,
                                                   MyB,
                                                   MyI,
                                                   Windex,
                                                   MySoils,
                                                   tempUserCode,
                                                   DS,
                                                   TXT_Up,
                                                   ImpactFromWindex1,
                                                   DSindex,
                                                   tinc,
                                                   Nothing,
                                                   UseCustomLineMode,
                                                   ST(MyN).MyXML,
                                                   MyFRM,
                                                   DS.Staging(Windex).MyWall, DS.GetWallSection(Windex, P3), MyScratch, P3)

            'now check the minimum toe
            'initially the toe FS will be the minimum assuming the minimum EMBEDMENT
            If ST(MyN).ToeFS >= 1 Then
                ' Starting bottom elevation: if the free-standing run already gives FS of at least
                ' 1, start at the excavation elevation less the required toe; otherwise start at
                ' the excavation elevation itself.
                AL = MyW.EL(MyW.iExc(MyN)) - ST(MyN).ReqToe
            Else
                AL = MyW.EL(MyW.iExc(MyN))
            End If
            Dim arcinc As Double = 0.5R
            ' Step grid for wall length: 0.5, or 0.25 when UnitSystem is above 1.
            If DS.ProjectInfo.UnitSystem > 1 Then arcinc = 0.25R

            'this is now a cantilever analysis

            ST(MyN).ToeFS = 1
            ' ToeFS was just forced to 1, so the loop always runs when the target is above 1 and
            ' is skipped when the target is 1 or less.
            While ST(MyN).ToeFS < MyR.Toe_FS_Cantilever
                iter = iter + 1.0R
                If iter > MaxIter Then Exit While

                ' Example: AL = -10.0, WT = 0.3, arcinc = 0.5 gives a step of Max(0.3, 0.5) = 0.5,
                ' so AL = -10.5.
                AL = Round(AL - If(WT > 0, Max(WT, arcinc), WT), 2)

                MyW.L = Round((MyW.Top - AL), 3)

                ' Snaps the length down to the grid, which moves AL up. Example: Top = 0, AL =
                ' -10.6 gives L = 10.6 and Int(21.2) = 21, so L = 10.5 and AL = -10.5.
                MyW.L = Round(Int(MyW.L / arcinc) * arcinc, 3)  'round down to the increment
                AL = MyW.Top - MyW.L

                ' Records the trial bottom on the stage so the elevation setup below uses it.
                ST(MyN).WallBottomActive = AL

                ' Once the trial bottom falls below project bottom plus MinimumEmbedment, the
                ' search stops unsuccessfully.
                If AL >= MyI.Bottom + MinimumEmbedment Then
                    Try
                        ' A failure to rebuild elevations ends the search with foundToeElevation
                        ' still False.
                        SetUpWallElevationsNew(DS.Supports, DS.Staging(Windex), MyB, DS, Windex, True, P3)
                    Catch ex As Exception
                        Exit While
                    End Try
                    ' Passes the last stage index so the wall height is rebuilt across all stages.
                    RedimensionWallParameters(MyW, ST.Count - 1, DS, False, -1, Windex, DS.Staging(Windex).MyWall, P3) 'obtains the height of the wall
                    Try
                        ' Errors while resetting water elevations are swallowed, and the loop
                        ' continues with whatever elevations were set.
                        Set_GroundWaterEL(DS.Staging(0).Water, 1, DS.GetNumberOfStages, DS, 0) 'fix the Water Elevations based on the staging
                    Catch ex As Exception

                    End Try
                    'since the wall bottom elevation just changed the water pressures need to be recomputed

                    MOD_DeepCalculator.DeepCalculator.CalculateLEM_WaterPressuresAndVerticalStresses(MyN, MyW, DS, ST(MyN), GWT, MyB, MySoils, tempUserCode, UseCustomLineMode, Windex, MyI, DS.Staging(Windex).MyWall, MyScratch, P3)

                    ' Must follow the pressure recalculation, because spring strengths depend on
                    ' the updated vertical stresses.
                    SetUp_SoilSpringStrengths(MyB, MyW, ST, GWT, MySoils, tempUserCode, DS, True, Windex, UseCustomLineMode, True, DS.Staging(Windex).MyWall, MyScratch, P3.Borings, P3.Soils, P3.SPT_Records, P3.CPTlogs, P3)
                    'this is important step - it resets the SPT/LOAD/STRENGTH/INTERPOLATION and re-establishes the k_min, this is necessary to recompute the at-rest pressures

                    SetUp_SoilSprings_AtRest(0, MyW)

                    ' Runs after the at-rest setup so the springs start the stage calculation from
                    ' the at-rest state.
                    Reset_SoilSprings(0, MyW)

                    ' Calc_Message is shared outside this method. The "previous iteration" FS
                    ' shown is the value left by the last CalculateStage, or 1 on the first pass.
                    Calc_Message = "Optimizing toe embedment for Stage " & CStr(MyN) & vbNewLine
                    Calc_Message = Calc_Message & "Previous Iteration " & "" & CStr(iter - 1.0R) & ", Wall bottom EL= " & CStr(Round(MyW.Top - MyW.L, 3)) & ", FS= " & CStr(Round(ST(MyN).ToeFS, 3)) & vbNewLine
                    Calc_Message = Calc_Message & "Performing iteration " & CStr(iter)

                    Try
                        ' Progress display failures are ignored so they cannot stop the
                        ' optimization.
                        MyMainForm.TXT_Anal_PRG.Text = MyMainForm.TXT_Anal_PRG.Text & Calc_Message
                    Catch ex As Exception
                    End Try

                    ' CalculateStage takes PBARBASE by reference and may move it; saving and
                    ' restoring it makes every iteration start the progress bar from the same
                    ' base.
                    Dim tempPBAR As Integer = PBARBASE
                    MOD_DeepCalculator.DeepCalculator.CalculateStage(MyN, MyW, ST(MyN), DS.Supports, DS.Staging(Windex).S(MyN).Water, MyB, MyI, Windex, MySoils, tempUserCode, DS, TXT_Up, ImpactFromWindex1, DSindex, TXT_MSG, PBAR, PBARBASE, UseCustomLineMode, MyFRM, False, DS.OptUseDistributionSurchargeApproachLEM, DS.Staging(Windex).MyWall, DS.GetWallSection(Windex, P3), MyScratch, P3)
                    PBARBASE = tempPBAR
                    ' Success path: the stage wall takes the trial length, so later calculations
                    ' use the optimized embedment.
                    If ST(MyN).ToeFS >= MyR.Toe_FS_Cantilever Then
                        foundToeElevation = True
                        DS.Staging(Windex).MyWall.L = MyW.L
                        Exit While
                    End If
                Else
                    Exit While
                End If
            End While
            ' False when the cap, the bottom limit or an elevation setup failure ends the loop
            ' first.
            Return foundToeElevation
            'through a loop we will reduce toe elevation and ensure that cantilever toe of safety is satisfied
        End Function


        'wall x-section staging
        Public Function StageCriticalToeFS(ByRef DS As DesignSection, ByRef Windex As Integer) As Integer
            ' Picks the stage list of the given wall and uses the list overload below.
            Return StageCriticalToeFS(DS.Staging(Windex).S)  'WALL STAGE
        End Function

        Public Function StageCriticalToeFS(ByRef ST As List(Of Stage)) As Integer

            ' Large starting value, so the first stage always replaces it.
            Dim ToeFS As Double = 1000000000
            Dim GgIndex As Integer = 0

            For I = 0 To ST.Count - 1

                ' Using <= sends ties to the later stage. An empty list returns 0.
                If ST(I).ToeFS <= ToeFS Then
                    GgIndex = I
                    ToeFS = ST(I).ToeFS
                End If

            Next

            Return GgIndex

        End Function

    End Class

End Module
