''' <summary>
''' Builds plain-text sections of a soil estimation report as blocks of lines joined with CRLF
''' breaks, which the caller assembles. The intro and available-data blocks state how many
''' estimation sets and SPT records there are. The assumptions block lists the borings, soil types
''' and equation references selected by one SoilEstimationSet, and the distribution block appends
''' each distribution set's own summary. Borings and soil types are held in the set as indices, so
''' the boring list and soil array passed in must be the ones those indices refer to. The disclaimer
''' is fixed text.
''' </summary>
Module MOD_SoilStatisticReportGen

    Public Class SoilStatisticReportGen


        Public Function GenerateReportTextSummary(ByRef v As SoilEstimationSet) As String

        End Function

        ''' <summary>
        ''' With an empty list the generic wording is used and no count is given. In both cases a line
        ''' break comes first, and otherwise the count is stated, so 3 sets give "Estimation is examined for 3
        ''' different statistical analysis set definitions."
        ''' </summary>
        Public Function GenerateReportIntro(ByRef v As List(Of SoilEstimationSet)) As String
            Dim s As String = ""

            s &= "This section presents the procedure utilized for estimating various soil properties based on" & vbCrLf
            s &= "available soil investigation data."

            If v.Count > 0 Then
                s &= vbCrLf
                s &= "Estimation is examined for " & v.Count & " different statistical analysis set definitions." & vbCrLf
                s &= "Assumptions, references, and results for each different set are presented in the following sections." & vbCrLf
            Else
                s &= vbCrLf & "Assumptions, references, and results for each " & vbCrLf & "parameter are presented in the following sections." & vbCrLf
            End If

            Return s
        End Function

        Public Function GenerateAvailableDataInformation(ByRef MySPT() As SPT_Record) As String
            Dim s As String = ""
            Dim A As Integer = -1

            ' A Nothing array leaves A at -1, so the count reads 0; an array with upper bound 4
            ' reports 5 SPT records.
            If MySPT IsNot Nothing Then A = MySPT.GetUpperBound(0)
            s &= "The evaluation includes results from " & (A + 1) & "  SPT records." & vbCrLf

            Return s
        End Function

        Public Function GenerateReportTextAssumptions(ByRef v As SoilEstimationSet, ByRef B As List(Of Boring), ByRef MySL() As Soil,
                                                      OptionIncludeEquations As Boolean) As String
            Dim s As String = ""
            Dim tS As String

            s &= "The following section presents a list of assumptions for estimating soil properties, according" & vbCrLf
            s &= "with parameters defined in set " & v.Name & "." & vbCrLf

            ' Empty lists mean no filtering; otherwise three wordings cover borings only, borings
            ' with soil types, and soil types only.
            If v.ListOfBorings.Count = 0 And v.ListOfSoilTypes.Count = 0 Then
                s &= "The evaluation examines all available borehole records and soil types." & vbCrLf
            Else
                If v.ListOfBorings.Count > 0 Then
                    tS = " for all soil types"
                    If v.ListOfSoilTypes.Count > 0 Then tS = " and for specific soil types"
                    s &= "The evaluation examines the following borehole records" & tS & ":" & vbCrLf
                    s &= vbCrLf
                    For i = 0 To v.ListOfBorings.Count - 1
                        ' ListOfBorings holds indices into B, so B must be the boring list the set
                        ' was built from; an index out of range throws.
                        s &= "Borehole: " & B(v.ListOfBorings(i)).Name & vbCrLf
                    Next
                    If v.ListOfSoilTypes.Count > 0 Then
                        s &= vbCrLf
                        For i = 0 To v.ListOfSoilTypes.Count - 1
                            ' Soil type entries are indices into MySL, the soil array passed in.
                            s &= "Soil type: " & MySL(v.ListOfSoilTypes(i)).Name & vbCrLf
                        Next
                    End If
                Else
                    s &= "The evaluation examines the following soil types for all borehole records:" & vbCrLf
                    s &= vbCrLf
                    For i = 0 To v.ListOfSoilTypes.Count - 1
                        s &= "Soil type: " & MySL(v.ListOfSoilTypes(i)).Name & vbCrLf
                    Next
                End If
            End If

            If OptionIncludeEquations Then
                ' One counter runs through all four groups, so numbering continues across them:
                ' two density equations and one friction equation come out as Equations 1, 2 and
                ' 3.
                Dim A As Integer = 0
                ' Groups are written in the order 2, 0, 1, 4, which as numbers equal Item_Density,
                ' Item_Friction, Item_Su and Item_E; the instance check decides whether a heading
                ' appears, and the shared check picks which equations in ListEq go under it.
                If v.ContainsGeneralTypeEquation(2) Then
                    s &= vbCrLf
                    s &= "Soil density and total unit weights determined in accordance with:" & vbCrLf

                    For Each itm In v.ListEq
                        If SoilEstimationSet.ContainsGeneralTypeEquation(2, itm) Then
                            A += 1
                            s &= "Equation " & A & ": " & MOD_SoilEquationList.SoilEquationReferenceList.ReturnReferenceDescription(itm) & vbCrLf
                        End If
                    Next
                End If

                If v.ContainsGeneralTypeEquation(0) Then
                    s &= vbCrLf
                    s &= "Internal soil friction angle determined in accordance with:" & vbCrLf

                    For Each itm In v.ListEq
                        If SoilEstimationSet.ContainsGeneralTypeEquation(0, itm) Then
                            A += 1
                            s &= "Equation " & A & ": " & MOD_SoilEquationList.SoilEquationReferenceList.ReturnReferenceDescription(itm) & vbCrLf
                        End If
                    Next
                End If

                If v.ContainsGeneralTypeEquation(1) Then
                    s &= vbCrLf
                    s &= "Undrained shear strengths determined in accordance with:" & vbCrLf

                    For Each itm In v.ListEq
                        If SoilEstimationSet.ContainsGeneralTypeEquation(1, itm) Then
                            A += 1
                            s &= "Equation " & A & ": " & MOD_SoilEquationList.SoilEquationReferenceList.ReturnReferenceDescription(itm) & vbCrLf
                        End If
                    Next
                End If

                If v.ContainsGeneralTypeEquation(4) Then
                    s &= vbCrLf
                    s &= "Soil elasticity moduli determined in accordance with:" & vbCrLf

                    For Each itm In v.ListEq
                        If SoilEstimationSet.ContainsGeneralTypeEquation(4, itm) Then
                            A += 1
                            s &= "Equation " & A & ": " & MOD_SoilEquationList.SoilEquationReferenceList.ReturnReferenceDescription(itm) & vbCrLf
                        End If
                    Next
                End If
            End If

            Return s
        End Function

        Public Function GenerateReportDistributionSets(ByRef v As SoilEstimationSet, ByRef B As List(Of Boring), ByRef MySL() As Soil,
                                                       ByRef MyI As ProjectInformation) As String
            Dim s As String = ""

            ' With no distribution sets the whole section is left out, heading included.
            If v.DistributionSets.Count = 0 Then Return ""

            s &= "The following section summarizes results obtained from the statistical soil property estimation:" & vbCrLf
            For Each vItm In v.DistributionSets
                ' Each set writes its own summary from the soil types, borings and project units,
                ' and a line break follows each summary.
                s &= vItm.ReturnSummaryString(MySL, B, MyI)
                s &= vbCrLf
            Next

            Return s
        End Function

        Public Function GenerateDisclaimerSection() As String
            Dim s As String = ""

            ' Plain assignment starts the text, which begins with a space; the last sentence ends
            ' without a line break.
            s = " SPT and other included correlations produce approximate estimates of soil parameters. SPT and other correlations " & vbCrLf
            s &= "inherently carry a degree of uncertainty. Ideally, SPT and other insitu tests should be accompanied by a thorough " & vbCrLf
            s &= "geotechnical insitu and laboratory investigation program. Thus, considerable engineering judgement is required in" & vbCrLf
            s &= "proper parameters for design. As such, final selection is the sole responsibility of the design engineer."
            Return s
        End Function


    End Class

End Module
