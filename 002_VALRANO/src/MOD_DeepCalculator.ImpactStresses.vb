' Recomputes excavation stages when a wall section is influenced by a neighbouring wall. The first
' overload walks the wall indices listed in WallN and passes each one, paired with its left
' neighbour and with its right neighbour, to the second overload. For each stage, the second
' overload asks SteppedWalls_ImpactFactor whether one wall of the pair affects the other and in
' which direction. It then reruns CalculateStage on the affected wall, passing the index of the
' influencing wall. Both overloads share the caller's DesignSection, whose stage results they
' overwrite, and the ImpactWindex1 array, which each pair call rebuilds.
Imports VB = Microsoft.VisualBasic
Imports System.Math
Imports ZedGraph
Imports VALRANO.MODCommon
Imports VALRANO.MOD_DataTypes

Partial Module MOD_DeepCalculator
    Partial Public Class DeepCalculator
        ''' <summary>
        ''' Pairs are formed only between consecutive wall indices; for example, with WallN = {2}
        ''' and four walls the pairs (1,2) and (2,3) are evaluated, while a listed wall 0 yields
        ''' only (0,1).
        ''' </summary>
        Public Shared Sub CalculateImpactStresses(ByVal nCurrentCode As Integer, ByRef MySP As List(Of Support),
                                                  ByRef tempSoils() As Soil, ByRef tempInfo As ProjectInformation,
                                                  ByRef tempUserCode As General_SoilCode,
                                                  ByRef DS As DesignSection, ByRef TXT_Up As TextBox,
                                                  ByRef ImpactWindex1() As Integer, ByRef DSindex As Integer,
                                                  ByRef TXT_MSG As TextBox, ByRef PBAR As ProgressBar, ByRef PBARbase As Integer,
                                                  ByRef UseCustomLineMode As Boolean, ByRef MySpaceS As String, ByRef MyFRM As FormMainNew,
                                                  ByRef OptRecalcWaterAndSoilStressesB As Boolean, ByRef OptUseDistributionAngle As Integer, ByRef WallN As List(Of Integer),
                                                  ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep)


            'This sub calculates the influence (impact) of two adjacent walls on an excavation face

            Dim m1 As Integer = DS.GetNumberOfWalls()
            Dim ImpactCalc(m1) As Boolean
            Dim WL As Integer
            WL = -1
            ' WL starts at -1 so that the first increment reads WallN(0); the loop ends when WallN
            ' is exhausted or when WL passes the wall count.
            Do While WL <= m1
                WL = WL + 1
                ' Leaves the whole sub, not only the loop, once every entry of WallN has been
                ' handled, so WallN may be shorter than the wall count.
                If WL > WallN.Count - 1 Then Exit Sub
                Dim m2 As Integer = WallN(WL)
                ImpactCalc(m2) = True ' m2 = wall index in question
                Dim WL_1 As Integer = m2 - 1
                Dim WL1 As Integer = m2 + 1
                ' The left neighbour goes in as WindexL and the listed wall as WindexR, keeping
                ' the pair in left-to-right order; if both walls of a pair are listed in WallN,
                ' that pair is evaluated once from each side.
                If WL_1 >= 0 Then CalculateImpactStresses(nCurrentCode, MySP, tempSoils, tempInfo, tempUserCode,
                                                          DS, TXT_Up, ImpactWindex1, DSindex,
                                                          TXT_MSG, PBAR, PBARbase,
                                                          UseCustomLineMode, MySpaceS, MyFRM,
                                                          OptRecalcWaterAndSoilStressesB, OptUseDistributionAngle, WL_1, m2, MyScratch, P3)
                ' The right neighbour is paired the same way, now with the listed wall as WindexL.
                If WL1 <= m1 Then CalculateImpactStresses(nCurrentCode, MySP, tempSoils, tempInfo, tempUserCode,
                                                          DS, TXT_Up, ImpactWindex1, DSindex,
                                                          TXT_MSG, PBAR, PBARbase,
                                                          UseCustomLineMode, MySpaceS, MyFRM,
                                                          OptRecalcWaterAndSoilStressesB, OptUseDistributionAngle, m2, WL1, MyScratch, P3)
            Loop

        End Sub

        ''' <summary>
        ''' For one ordered pair of walls, loops over every stage from 0 to GetNumberOfStages and
        ''' recomputes at most one of the two walls per stage.
        ''' </summary>
        Public Shared Sub CalculateImpactStresses(ByVal nCurrentCode As Integer, ByRef MySP As List(Of Support),
                                                  ByRef tempSoils() As Soil, ByRef tempInfo As ProjectInformation,
                                                  ByRef tempUserCode As General_SoilCode,
                                                  ByRef DS As DesignSection, ByRef TXT_Up As TextBox,
                                                  ByRef ImpactWindex1() As Integer, ByRef DSindex As Integer,
                                                  ByRef TXT_MSG As TextBox, ByRef PBAR As ProgressBar, ByRef PBARbase As Integer,
                                                  ByRef UseCustomLineMode As Boolean, ByRef MySpaceS As String, ByRef MyFRM As FormMainNew,
                                                  ByRef OptRecalcWaterAndSoilStressesB As Boolean, ByRef OptUseDistributionAngle As Integer, ByVal WindexL As Integer, ByVal WindexR As Integer, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep)
            'this sub add the impact of the adjacent wall (on location WIndex) onto that wall ( = WIndex-1)

            Dim i As Integer
            Dim bPosImpact As Boolean

            Dim ImpactFactor As Double = 0
            Dim d As Double

            ' ImpactWindex1 gets one slot per stage and is rebuilt on every call, so after the
            ' outer loop it holds only the entries of the last pair handled; -1 marks a stage with
            ' no impact.
            ReDim ImpactWindex1(DS.GetNumberOfStages())

            ' A single result object is shared by all stages of this pair.
            Dim newMyXML_Result As New MyXML_Result
            For i = 0 To DS.GetNumberOfStages()
                ImpactWindex1(i) = -1
                ImpactFactor = 0
                bPosImpact = True
                ' bPosImpact and msg are reset for each stage before SteppedWalls_ImpactFactor is
                ' called with them; True is the default, and it selects the branch that recomputes
                ' the right wall.
                Dim msg As String = vbCrLf
                ' A factor of zero or less leaves the stage untouched for both walls.
                ImpactFactor = SteppedWalls_ImpactFactor(i,
                                                         DS.Staging(WindexL).MyWall, DS.Staging(WindexR).MyWall,
                                                         DS.Staging(WindexL).S(i), DS.Staging(WindexR).S(i),
                                                         bPosImpact, msg, MySpaceS, False, newMyXML_Result, P3.GeneralInfo)

                ' Right wall affected: its stage is recomputed with the left wall recorded as the
                ' impacting wall.
                If bPosImpact = True And ImpactFactor > 0 Then

                    If Not MyScratch Is Nothing Then MyScratch.WriteMSG(msg)

                    ImpactWindex1(i) = WindexL

                    ' Cleared before CalculateStage so that this stage's spring state counts as
                    ' not yet calculated.
                    DS.Staging(WindexR).S(i).SpringIsCalculated = False
                    ' d carries the affected wall index into CalculateStage as a Double.
                    d = WindexR

                    ' ImpactWindex1(i), now equal to WindexL, tells CalculateStage which wall
                    ' exerts the impact.
                    CalculateStage(i, DS.Staging(WindexR).Wres,
                                   DS.Staging(WindexR).S(i),
                                   DS.Supports,
                                   DS.Water(WindexR, i), P3.Borings(DS.BoringIndex),
                                   tempInfo, d, tempSoils, tempUserCode, DS, TXT_Up, ImpactWindex1(i), DSindex,
                                   TXT_MSG, PBAR, PBARbase, UseCustomLineMode,
                                   MyFRM, OptRecalcWaterAndSoilStressesB, OptUseDistributionAngle,
                                   DS.Staging(WindexR).MyWall, DS.GetWallSection(WindexR, P3), MyScratch, P3)


                    ' With multiple codes, the current code's inclusion flag is set after the
                    ' recalculation: off for spring analysis, on for conventional analysis; if
                    ' neither mode is set, the flag keeps its value.
                    If DS.Staging(WindexR).S(i).UseMultipleCodes = True Then
                        If DS.UseSprings Then
                            DS.Staging(WindexR).S(i).Mult_CodesIsIncluded(nCurrentCode) = False
                        ElseIf DS.UseConventional Then
                            DS.Staging(WindexR).S(i).Mult_CodesIsIncluded(nCurrentCode) = True
                        End If
                    End If

                End If
                ' Left wall affected: mirrors the branch above with the roles swapped; only one of
                ' the two branches can run, since bPosImpact is either True or False.
                If bPosImpact = False And ImpactFactor > 0 Then

                    If Not MyScratch Is Nothing Then MyScratch.WriteMSG(msg)

                    DS.Staging(WindexL).S(i).SpringIsCalculated = False
                    d = WindexL

                    ImpactWindex1(i) = WindexR

                    ' WindexR is passed directly as the impacting wall, the same value just stored
                    ' in ImpactWindex1(i).
                    CalculateStage(i, DS.Staging(WindexL).Wres,
                                   DS.Staging(WindexL).S(i),
                                   DS.Supports, DS.Water(WindexL, i),
                                   P3.Borings(DS.BoringIndex),
                                   tempInfo, d, tempSoils, tempUserCode, DS, TXT_Up, WindexR,
                                   DSindex,
                                   TXT_MSG, PBAR, PBARbase, UseCustomLineMode, MyFRM,
                                   OptRecalcWaterAndSoilStressesB, OptUseDistributionAngle,
                                   DS.Staging(WindexL).MyWall, DS.GetWallSection(WindexL, P3), MyScratch, P3)
                    ' Same multiple-code flag update as for the right wall.
                    If DS.Staging(WindexL).S(i).UseMultipleCodes = True Then
                        If DS.UseSprings Then
                            DS.Staging(WindexL).S(i).Mult_CodesIsIncluded(nCurrentCode) = False
                        ElseIf DS.UseConventional Then
                            DS.Staging(WindexL).S(i).Mult_CodesIsIncluded(nCurrentCode) = True
                        End If
                    End If

                End If
            Next i
        End Sub

    End Class

End Module
