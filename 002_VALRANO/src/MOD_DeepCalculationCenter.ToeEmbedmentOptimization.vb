Imports System.Math

Partial Module MOD_DeepCalculationCenter

    Partial Public Class DeepCalculationManager

        ''' <summary>
        ''' Toe embedment of a supported wall: the critical stage MyN is first calculated with its
        ''' supports; while its toe FS is below the required value the wall bottom is lowered by
        ''' MyR.Toe_DL (rounded down to the length increment) and the stage is recalculated. Returns
        ''' True when the required toe FS is reached, False when the pass limit or the minimum
        ''' embedment above the model bottom stops the search first.
        ''' </summary>
        Private Function Optimize_ToeEmbedment_withSupports(ByRef MyN As Integer,
                                                            ByRef MyW As WallResults,
                                                            ByRef ST As List(Of Stage),
                                                            ByRef GWT As GroundWater,
                                                            ByRef MyB As Boring,
                                                            ByRef MySP As List(Of Support),
                                                            ByRef MyR As DEEP_Redesign,
                                                            ByVal MyI As ProjectInformation,
                                                            ByVal Windex As Integer,
                                                            ByRef MySoils() As Soil,
                                                            ByRef tempUserCode As General_SoilCode,
                                                            ByRef DS As DesignSection,
                                                            ByRef TXT_Up As TextBox,
                                                            ByVal ImpactFromWindex1 As Integer,
                                                            ByVal DSindex As Integer,
                                                            ByRef TXT_MSG As TextBox,
                                                            ByRef PBAR As ProgressBar,
                                                            ByRef PBARBASE As Integer,
                                                            ByRef UseCustomLineMode As Boolean,
                                                            ByRef MyFRM As FormMainNew,
                                                            ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep) As Boolean
            ' Caps the number of lowering passes; on the 101st pass the loop exits before the wall
            ' is changed again.
            Dim MaxIter As Integer = 100
            ' The minimum embedment and the length increment both depend on the project unit
            ' system: 1.0 and 0.25 for UnitSystem 2 and above, and 5.0 and 0.5 below that.
            Dim MinimumEmbedment As Double = If(MyI.UnitSystem >= 2, 1.0R, 5.0R)
            Dim arcinc As Double = If(MyI.UnitSystem > 1, 0.25R, 0.5R)
            Dim WT As Double = MyR.Toe_DL
            ' A non-positive step could never lower the wall, so the search ends before any
            ' calculation is made.
            If WT <= 0 Then Return False
            ' A wall without supports is a cantilever: the caller's cantilever search takes it.
            If MySP.Count = 0 Then Throw New InvalidOperationException("The wall has no supports.")

            ' the supported stage as it stands
            Dim tempPBAR As Integer = PBARBASE
            MOD_DeepCalculator.DeepCalculator.CalculateStage(MyN, MyW, ST(MyN), MySP, ST(MyN).Water, MyB, MyI, Windex, MySoils, tempUserCode, DS, TXT_Up, ImpactFromWindex1, DSindex, TXT_MSG, PBAR, PBARBASE, UseCustomLineMode, MyFRM, False, DS.OptUseDistributionSurchargeApproachLEM, DS.Staging(Windex).MyWall, DS.GetWallSection(Windex, P3), MyScratch, P3)
            ' CalculateStage moves PBARBASE by reference, so it is restored after the call and
            ' each calculation starts the progress bar from the same base.
            PBARBASE = tempPBAR
            ' The supported wall is checked against the same required toe FS as the cantilever
            ' search; if the wall passes here, its length is left as it was.
            If ST(MyN).ToeFS >= MyR.Toe_FS_Cantilever Then Return True

            ' AL is the bottom elevation of the wall. Example: Top 100 and L 12 give 88.
            Dim AL As Double = MyW.Top - MyW.L
            Dim iter As Integer = 0
            While ST(MyN).ToeFS < MyR.Toe_FS_Cantilever
                iter += 1
                If iter > MaxIter Then Exit While
                ' Each pass lowers the bottom by at least one length increment. Example: Top 100,
                ' L 12, WT 0.7 and arcinc 0.5 give AL 87.3 and L 12.7; L then rounds down to 12.5,
                ' so AL snaps back to 87.5.
                AL = Round(AL - Max(WT, arcinc), 2)
                MyW.L = Round(Int(Round(MyW.Top - AL, 3) / arcinc) * arcinc, 3)
                AL = MyW.Top - MyW.L
                ' The stage bottom is set before the limit test, so the stage carries this bottom
                ' even when the search stops on the embedment limit.
                ST(MyN).WallBottomActive = AL
                ' The search stops once the bottom would sit less than MinimumEmbedment above the
                ' model bottom.
                If AL < MyI.Bottom + MinimumEmbedment Then Exit While
                Try
                    ' If the elevations cannot be set up for the new length, the search ends and
                    ' the function returns False.
                    SetUpWallElevationsNew(MySP, DS.Staging(Windex), MyB, DS, Windex, True, P3)
                Catch ex As Exception
                    Exit While
                End Try
                ' The wall arrays, water levels, pressures and springs are rebuilt in this order
                ' for the lengthened wall, so the stage is recalculated on the new geometry.
                RedimensionWallParameters(MyW, ST.Count - 1, DS, False, -1, Windex, DS.Staging(Windex).MyWall, P3)
                Try
                    ' A failure while setting water levels is ignored, and the pass goes on with
                    ' the water levels already held.
                    Set_GroundWaterEL(DS.Staging(0).Water, 1, DS.GetNumberOfStages, DS, 0)
                Catch ex As Exception
                End Try
                MOD_DeepCalculator.DeepCalculator.CalculateLEM_WaterPressuresAndVerticalStresses(MyN, MyW, DS, ST(MyN), GWT, MyB, MySoils, tempUserCode, UseCustomLineMode, Windex, MyI, DS.Staging(Windex).MyWall, MyScratch, P3)
                SetUp_SoilSpringStrengths(MyB, MyW, ST, GWT, MySoils, tempUserCode, DS, True, Windex, UseCustomLineMode, True, DS.Staging(Windex).MyWall, MyScratch, P3.Borings, P3.Soils, P3.SPT_Records, P3.CPTlogs, P3)
                SetUp_SoilSprings_AtRest(0, MyW)
                Reset_SoilSprings(0, MyW)

                Calc_Message = "Optimizing toe embedment of the supported wall for Stage " & CStr(MyN) & vbNewLine &
                               "Iteration " & CStr(iter) & ", Wall bottom EL= " & CStr(Round(AL, 3)) & vbNewLine
                ' Each pass writes the stage, the pass count and the trial bottom elevation to the
                ' scratch output when one is given.
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG(Calc_Message)

                tempPBAR = PBARBASE
                MOD_DeepCalculator.DeepCalculator.CalculateStage(MyN, MyW, ST(MyN), MySP, ST(MyN).Water, MyB, MyI, Windex, MySoils, tempUserCode, DS, TXT_Up, ImpactFromWindex1, DSindex, TXT_MSG, PBAR, PBARBASE, UseCustomLineMode, MyFRM, False, DS.OptUseDistributionSurchargeApproachLEM, DS.Staging(Windex).MyWall, DS.GetWallSection(Windex, P3), MyScratch, P3)
                PBARBASE = tempPBAR
                If ST(MyN).ToeFS >= MyR.Toe_FS_Cantilever Then
                    ' Only a success found inside the loop copies the new length back to the wall
                    ' instance of the design section.
                    DS.Staging(Windex).MyWall.L = MyW.L
                    Return True
                End If
            End While
            ' Reached when the pass limit, the embedment limit or a failed elevation setup ends
            ' the loop.
            Return False
        End Function

    End Class

End Module
