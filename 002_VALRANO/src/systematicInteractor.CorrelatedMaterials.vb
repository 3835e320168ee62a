' Writes one material-definition line to the given stream for material index i. The record type
' comes from the soil type and constitutive model stored in Mysoils(id) and from project-wide
' settings in ds. Each record is space-separated: a keyword, the index i, then stiffness, strength
' and angle values, with strength scaled by ds.ProjectInfo.ConvC and a drained or undrained tag.
' Undrained records append a computed pore stiffness term, and some records also append a tension
' flag. The method keeps no state and writes at most one line per call.
Imports System.IO
Imports System.Math

Partial Friend Class systematicInteractor


#Region "Fields"

#End Region


#Region "Methods"

    ''' <summary>
    ''' Reads only Mysoils(id) and ds. The index i is written verbatim as the record's index while
    ''' id selects the soil, so the two can differ. Output goes through WriteLine only, and the
    ''' stream is neither flushed nor closed here.
    ''' </summary>
    Sub simplifiedAnalysisCorellatedMaterials(ByVal i As Integer, ByVal id As Integer, ByVal outputfile As StreamWriter)


        Dim PoreCoeff As Double = 0.0001
        Dim CV As Double = 1
        ' Sint scales the stiffness on every ExponentialOpt record as E*2*Sint, so E = 20000 is
        ' written as 34000.
        Dim Sint As Double = 0.85

        ' ph is yAngle clamped to the range 5..FR, and FR wins when it is below 5. For example,
        ' yAngle 2 with FR 30 gives 5, yAngle 40 with FR 30 gives 30, and FR 3 gives 3. The
        ' hardening branches recompute it with a floor of 10.
        Dim ph As Double = Min(Max(5, Mysoils(id).yAngle), Mysoils(id).FR)

        ' SoilType 0 writes drained records only, and a Model outside 0 to 3 writes nothing.
        If Mysoils(id).SoilType = 0 Then 'DRAINED
            If Mysoils(id).Model = 0 Or Mysoils(id).Model = 2 Then '####DRAINED MOHR COULOMB
                outputfile.WriteLine("MohrCoulombOpt" & " " & i & " " & Mysoils(id).E & " " & Mysoils(id).v & " " & Mysoils(id).c * ds.ProjectInfo.ConvC & " " & Mysoils(id).FR & " " & ph & " " & "drained ")
            ElseIf Mysoils(id).Model = 1 Then
                ' FE_HardeningSoil_Solution = 0 selects the ExponentialOpt record. Any other value
                ' gives HardeningOpt, which lists vur instead of v and puts rEur*E second.
                If ds.FE_HardeningSoil_Solution = 0 Then
                    outputfile.WriteLine("ExponentialOpt" & " " & i & " " & Mysoils(id).E * 2 * Sint & " " & Mysoils(id).m & " " & Mysoils(id).Pref & " " & Mysoils(id).rEur * Mysoils(id).E & " " & Mysoils(id).v & " " & Mysoils(id).c * ds.ProjectInfo.ConvC & " " & Mysoils(id).FR & " " & ph & " " & "drained ")
                Else
                    ph = Min(Max(10, Mysoils(id).yAngle), Mysoils(id).FR)
                    outputfile.WriteLine("HardeningOpt " & i & " " & Mysoils(id).E & " " & Mysoils(id).rEur * Mysoils(id).E & " " & Mysoils(id).m & " " & Mysoils(id).Pref & " " & Mysoils(id).vur & " " & Mysoils(id).c * ds.ProjectInfo.ConvC & " " & Mysoils(id).FR & " " & ph & " " & "drained ")
                End If
            ElseIf Mysoils(id).Model = 3 Then
                ph = Min(Max(10, Mysoils(id).yAngle), Mysoils(id).FR)
                outputfile.WriteLine("HardeningSmallOpt" & " " & i & " " & Mysoils(id).E & " " & Mysoils(id).rEur * Mysoils(id).E & " " & Mysoils(id).Go & " " & Mysoils(id).g70 & " " & Mysoils(id).m & " " & Mysoils(id).Pref & " " & Mysoils(id).vur & " " & Mysoils(id).c * ds.ProjectInfo.ConvC & " " & Mysoils(id).FR & " " & ph & " " & "drained ")
            End If

        ElseIf Mysoils(id).SoilType = 1 Then 'UNDRAINED
            ' IsUndrained switches strength to Su*ConvC with fixed friction and dilatancy of 0.1
            ' each. Otherwise c, FR and ph are kept, but the tag still reads undrained.
            If Mysoils(id).IsUndrained Then
                ' G50 = E/3/(1-2v) and PoreCoeffHR = 300*(0.495-v)*G50/(1+v). For E 30000 and v
                ' 0.3, G50 is 25000 and PoreCoeffHR is 1125000, while v of 0.495 makes the term
                ' zero.
                Dim G50 As Object = Mysoils(id).E / 3 / (1 - 2 * Mysoils(id).v)
                Dim PoreCoeffHR = 300 * (0.495 - Mysoils(id).v) * G50 / (1 + Mysoils(id).v)
                Dim Tens As Integer
                ' Tens is 1 only when FE_TensionCutoffMode is 0. It is appended to MohrCoulombOpt
                ' and ExponentialOpt records but not to the hardening ones.
                If ds.FE_TensionCutoffMode = 0 Then Tens = 1 Else Tens = 0
                If Mysoils(id).Model = 0 Or Mysoils(id).Model = 2 Then '####UNDRAINED MOHR COULOMB
                    ' Keeps the drained MohrCoulombOpt field order, with the pore term and Tens
                    ' following the undrained tag.
                    outputfile.WriteLine("MohrCoulombOpt" & " " & i & " " & Mysoils(id).E & " " & Mysoils(id).v & " " & Mysoils(id).Su * ds.ProjectInfo.ConvC & " " & 0.1 & " " & 0.1 & " " & "undrained " & PoreCoeffHR & " " & Tens)

                ElseIf Mysoils(id).Model = 1 Then
                    If ds.FE_HardeningSoil_Solution = 0 Then
                        outputfile.WriteLine("ExponentialOpt" & " " & i & " " & Mysoils(id).E * 2 * Sint & " " & Mysoils(id).m & " " & Mysoils(id).Pref & " " & Mysoils(id).rEur * Mysoils(id).E & " " & Mysoils(id).v & " " & Mysoils(id).Su * ds.ProjectInfo.ConvC & " " & 0.1 & " " & 0.1 & " " & "undrained " & PoreCoeffHR & " " & Tens)
                    Else
                        outputfile.WriteLine("HardeningOpt " & i & " " & Mysoils(id).E & " " & Mysoils(id).rEur * Mysoils(id).E & " " & Mysoils(id).m & " " & Mysoils(id).Pref & " " & Mysoils(id).vur & " " & Mysoils(id).Su * ds.ProjectInfo.ConvC & " " & 0.1 & " " & 0.1 & " " & "undrained " & PoreCoeffHR)
                    End If
                ElseIf Mysoils(id).Model = 3 Then
                    outputfile.WriteLine("HardeningSmallOpt" & " " & i & " " & Mysoils(id).E & " " & Mysoils(id).rEur * Mysoils(id).E & " " & Mysoils(id).Go & " " & Mysoils(id).g70 & " " & Mysoils(id).m & " " & Mysoils(id).Pref & " " & Mysoils(id).vur & " " & Mysoils(id).Su * ds.ProjectInfo.ConvC & " " & 0.1 & " " & 0.1 & " " & "undrained " & PoreCoeffHR)
                End If

            Else
                Dim Tens As Integer
                If ds.FE_TensionCutoffMode = 0 Then Tens = 1 Else Tens = 0

                ' Same pore term as the Su branch, so the undrained records that keep drained
                ' strength parameters carry it too.
                Dim G50 As Object = Mysoils(id).E / 3 / (1 - 2 * Mysoils(id).v)
                Dim PoreCoeffHR = 300 * (0.495 - Mysoils(id).v) * G50 / (1 + Mysoils(id).v)
                If Mysoils(id).Model = 0 Or Mysoils(id).Model = 2 Then '####UNDRAINED MOHR COULOMB
                    outputfile.WriteLine("MohrCoulombOpt" & " " & i & " " & Mysoils(id).E & " " & Mysoils(id).v & " " & Mysoils(id).c * ds.ProjectInfo.ConvC & " " & Mysoils(id).FR & " " & ph & " " & "undrained " & PoreCoeffHR & " " & Tens)
                ElseIf Mysoils(id).Model = 1 Then
                    If ds.FE_HardeningSoil_Solution = 0 Then
                        outputfile.WriteLine("ExponentialOpt" & " " & i & " " & Mysoils(id).E * 2 * Sint & " " & Mysoils(id).m & " " & Mysoils(id).Pref & " " & Mysoils(id).rEur * Mysoils(id).E & " " & Mysoils(id).v & " " & Mysoils(id).c * ds.ProjectInfo.ConvC & " " & Mysoils(id).FR & " " & ph & " " & "undrained " & PoreCoeffHR & " " & Tens)
                    Else
                        ' ph is recomputed with a floor of 10, so yAngle 6 with FR 30 gives 10.
                        ph = Min(Max(10, Mysoils(id).yAngle), Mysoils(id).FR)
                        outputfile.WriteLine("HardeningOpt" & " " & i & " " & Mysoils(id).E & " " & Mysoils(id).rEur * Mysoils(id).E & " " & Mysoils(id).m & " " & Mysoils(id).Pref & " " & Mysoils(id).vur & " " & Mysoils(id).c * ds.ProjectInfo.ConvC & " " & Mysoils(id).FR & " " & ph & " " & "undrained " & PoreCoeffHR)
                    End If
                ElseIf Mysoils(id).Model = 3 Then
                    ph = Min(Max(10, Mysoils(id).yAngle), Mysoils(id).FR)
                    outputfile.WriteLine("HardeningSmallOpt" & " " & i & " " & Mysoils(id).E & " " & Mysoils(id).rEur * Mysoils(id).E & " " & Mysoils(id).Go & " " & Mysoils(id).g70 & " " & Mysoils(id).m & " " & Mysoils(id).Pref & " " & Mysoils(id).vur & " " & Mysoils(id).c * ds.ProjectInfo.ConvC & " " & Mysoils(id).FR & " " & ph & " " & "undrained " & PoreCoeffHR)
                End If

            End If
        Else
            ' Weathered rock with Model 4 gets a HoekBrown record built from GSI, Dhb, mi and sci
            ' using the generalized Hoek–Brown relations for a, s and mb. GSI 100 gives a = 0.5, s
            ' = 1 and mb = mi.
            If Mysoils(id).SoilType = 5 Then 'weathered rock
                If Mysoils(id).Model = 4 Then
                    'rock
                    Dim hbA As Double = 0.5 + 1 / 6.0 * (Exp(-Mysoils(id).GSI / 15) - Exp(-20 / 3))
                    Dim hbS As Double = Exp((Mysoils(id).GSI - 100) / (9 - 3 * Mysoils(id).Dhb))
                    Dim hbMb As Double = Mysoils(id).mi * Exp((Mysoils(id).GSI - 100) / (28 - 14 * Mysoils(id).Dhb))
                    Dim hbSigmaCi As Double = Mysoils(id).sci
                    outputfile.WriteLine("HoekBrown" & " " & i & " " & Mysoils(id).E & " " & Mysoils(id).v & " " & hbA & " " & hbS & " " & hbMb & " " & hbSigmaCi & " " & ph & " " & "drained ")
                    ' The early return stops the generic drained records below from adding a
                    ' second line for this material.
                    Return
                End If
            End If

            ' All other soil types, and weathered rock with any other model, fall through to
            ' drained records. Unlike SoilType 0, the MohrCoulombOpt record here carries Tens
            ' after a double space.
            Dim Tens As Integer
            If ds.FE_TensionCutoffMode = 0 Then Tens = 1 Else Tens = 0


            If Mysoils(id).Model = 0 Or Mysoils(id).Model = 2 Then '####DRAINED MOHR COULOMB
                outputfile.WriteLine("MohrCoulombOpt" & " " & i & " " & Mysoils(id).E & " " & Mysoils(id).v & " " & Mysoils(id).c * ds.ProjectInfo.ConvC & " " & Mysoils(id).FR & " " & ph & " " & "drained  " & Tens)
            ElseIf Mysoils(id).Model = 1 Then
                If ds.FE_HardeningSoil_Solution = 0 Then
                    outputfile.WriteLine("ExponentialOpt" & " " & i & " " & Mysoils(id).E * 2 * Sint & " " & Mysoils(id).m & " " & Mysoils(id).Pref & " " & Mysoils(id).rEur * Mysoils(id).E & " " & Mysoils(id).v & " " & Mysoils(id).c * ds.ProjectInfo.ConvC & " " & Mysoils(id).FR & " " & ph & " " & "drained ")
                Else
                    ph = Min(Max(10, Mysoils(id).yAngle), Mysoils(id).FR)
                    outputfile.WriteLine("HardeningOpt" & " " & i & " " & Mysoils(id).E & " " & Mysoils(id).rEur * Mysoils(id).E & " " & Mysoils(id).m & " " & Mysoils(id).Pref & " " & Mysoils(id).vur & " " & Mysoils(id).c * ds.ProjectInfo.ConvC & " " & Mysoils(id).FR & " " & ph & " " & "drained ")
                End If
            Else 'small strain behavior
                ' Any Model other than 0, 1 or 2 lands here, including 4 for non-rock soils, so
                ' this path always writes a HardeningSmallOpt record.
                ph = Min(Max(10, Mysoils(id).yAngle), Mysoils(id).FR)
                outputfile.WriteLine("HardeningSmallOpt" & " " & i & " " & Mysoils(id).E & " " & Mysoils(id).rEur * Mysoils(id).E & " " & Mysoils(id).Go & " " & Mysoils(id).g70 & " " & Mysoils(id).m & " " & Mysoils(id).Pref & " " & Mysoils(id).vur & " " & Mysoils(id).c * ds.ProjectInfo.ConvC & " " & Mysoils(id).FR & " " & ph & " " & "drained ")
            End If

        End If

    End Sub
#End Region

End Class
