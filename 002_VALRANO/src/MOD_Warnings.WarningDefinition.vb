' Reads warning definitions from a tab-separated table and checks wall element shear
' reinforcement, slope stability and wale beam stress against them. LoadWarnings reads the
' language-specific table into an array of templates, parses each data row with
' GetWarningFromLine, then rescales limits to the project units through ModifyUnitsForAll. Each
' check routine picks a template by its fixed array position, and AddFromStandardWarning appends a
' copy of it to the shared warning list, tagged with section, wall, stage and index and carrying
' the current value. The caller then adjusts that last entry, such as its Recommend text or its
' limit. CompareToValue decides whether a value trips a template, using its Comparison code.
Partial Module MOD_Warnings
    Partial Public Class Warning
        ''' <summary>
        ''' BaseID -1 and the "N/A" texts mark a field that was never filled. The loader fills
        ''' BaseID, Subject, Vital and the other columns it reads, while Name, Type and Critical
        ''' keep these defaults unless a template supplies them.
        ''' </summary>
        Public BaseID As Integer = -1
        Public Type As Integer = -1
        Public Name As String = "N/A"
        Public Subject As String = "N/A"
        Public SubjectType As Double = 0.0#
        Public AnalysisType As Integer = 0
        Public Description As String = "N/A"
        Public Recommend As String = "N/A"
        Public ActionDirection As Double = 0.0#
        ''' <summary>
        ''' MyU is the 1-based unit system that the limit in ValueRec is written in. Zero or below
        ''' means ModifyUnit attempts no conversion.
        ''' </summary>
        Public MyU As Integer = 0
        ''' <summary>
        ''' ValueRec holds the limit as text. Numeric code converts it implicitly, so arithmetic on
        ''' it throws at run time when it holds "N/A" or other non-numeric text.
        ''' </summary>
        Public ValueRec As String = "N/A"
        Public UnitType As String = "N/A"
        ''' <summary>
        ''' CompareToValue matches Comparison against the exact strings "-1", "0" or "1". Any other
        ''' text never activates the warning.
        ''' </summary>
        Public Comparison As String = "N/A"
        Public ActionLauches As String = "N/A"
        Public DSindex As Integer = 0
        Public WLindex As Integer = 0
        Public StageNo As Integer = 0
        ''' <summary>
        ''' Value holds the current value of the checked quantity as text, set by
        ''' AddFromStandardWarning from CurrentVal.
        ''' </summary>
        Public Value As String = "N/A"
        Public Critical As Boolean = False
        ''' <summary>
        ''' Vital has no initializer and so starts False.
        ''' </summary>
        Public Vital As Boolean
        Public IsResolved As Boolean = False
        ''' <summary>
        ''' The first line of the file is treated as a header, so rows 1 to nlines become W(0) to
        ''' W(nlines-1); a file of 11 lines gives 10 warnings. W is replaced, not extended, and any
        ''' error reaches the caller only after the file handle is released.
        ''' </summary>
        Public Sub LoadWarnings(ByRef LanguageN As Integer, ByRef W() As Warning, ByRef MyUnits As Integer, ByRef U() As UnitConversion)

            ' LanguageN 1 selects the ITA table, and any other value selects the English one.
            Dim myfile As String = ParentDirectory & "TXTdata\Warnings\"
            If LanguageN = 1 Then
                myfile &= "Warnings_Tab_ITA.txt"
            Else
                myfile &= "Warnings_Tab_English.txt"
            End If
            Dim MyStringLines(-1) As String
            Dim nlines As Integer
            Dim Nwar As Integer

            ' File number 115 is fixed, so it is closed first in case an earlier failed load left
            ' it open. The error raised when nothing is open is ignored.
            Dim imyfile As Integer = 115
            Dim loadError As Exception = Nothing

            Try
                FileClose(imyfile)
            Catch ex As Exception

            End Try

            Try

                FileOpen(imyfile, myfile, OpenMode.Input)

                nlines = -1
                Do Until EOF(imyfile)
                    nlines = nlines + 1
                    ReDim Preserve MyStringLines(nlines)
                    ' The appended tab gives the last column a closing delimiter, because
                    ' GetWarningFromLine reads each field up to the next tab.
                    MyStringLines(nlines) = LineInput(imyfile) & vbTab
                Loop

                ' With only a header, nlines is 0 and W becomes empty, so W(0) below throws. An
                ' empty file makes this ReDim throw. Both cases end in the Catch, and the error is
                ' raised again once the file is closed.
                ReDim W(0 To nlines - 1)
                For i = 1 To nlines
                    Nwar = i - 1
                    W(Nwar) = New Warning
                    ' GetWarningFromLine is called on the new instance but fills the object passed
                    ' as its second argument.
                    W(Nwar).GetWarningFromLine(MyStringLines(i), W(Nwar))
                Next
                'If the warnings have a different set of units, activate the unit conversion procedure
                W(0).ModifyUnitsForAll(W, MyUnits, U)
            Catch ex As Exception
                ' Keeping the exception lets the next Try close the file before the exception is
                ' rethrown at the end.
                loadError = ex

            End Try

            Try
                FileClose(imyfile)
            Catch ex As Exception

            End Try

            If loadError IsNot Nothing Then Throw loadError

        End Sub
        ''' <summary>
        ''' Thirteen tab-separated columns are read strictly left to right: BaseID, Subject,
        ''' SubjectType, AnalysisType, Description, Recommend, ActionDirection, MyU, ValueRec,
        ''' UnitType, Comparison, ActionLauches, Vital. Numeric and Boolean fields are converted
        ''' implicitly from the text. A missing tab or text that will not convert throws, and the
        ''' Catch stops parsing. Fields already set stay, later ones keep their defaults, and no
        ''' error reaches the caller.
        ''' </summary>
        Private Sub GetWarningFromLine(ByRef e As String, ByRef W As Warning)
            Dim StartIndex As Integer
            Dim Endindex As Integer
            Dim SubStr As String
            Dim del As String = vbTab
            StartIndex = 0 'Start from the first cell
            Try
                Endindex = e.IndexOf(del, StartIndex)
                SubStr = e.Substring(StartIndex, Endindex - StartIndex)
                W.BaseID = SubStr
                ' Advancing by the field length plus one skips the tab just found. With "12" then
                ' a tab then "Wall", StartIndex goes from 0 to 3, the start of "Wall".
                StartIndex += SubStr.Length + 1

                Endindex = e.IndexOf(del, StartIndex)
                SubStr = e.Substring(StartIndex, Endindex - StartIndex)
                W.Subject = SubStr
                StartIndex += SubStr.Length + 1

                Endindex = e.IndexOf(del, StartIndex)
                SubStr = e.Substring(StartIndex, Endindex - StartIndex)
                W.SubjectType = SubStr
                StartIndex += SubStr.Length + 1

                Endindex = e.IndexOf(del, StartIndex)
                SubStr = e.Substring(StartIndex, Endindex - StartIndex)
                W.AnalysisType = SubStr
                StartIndex += SubStr.Length + 1

                Endindex = e.IndexOf(del, StartIndex)
                SubStr = e.Substring(StartIndex, Endindex - StartIndex)
                W.Description = SubStr
                StartIndex += SubStr.Length + 1

                Endindex = e.IndexOf(del, StartIndex)
                SubStr = e.Substring(StartIndex, Endindex - StartIndex)
                W.Recommend = SubStr
                StartIndex += SubStr.Length + 1

                Endindex = e.IndexOf(del, StartIndex)
                SubStr = e.Substring(StartIndex, Endindex - StartIndex)
                W.ActionDirection = SubStr
                StartIndex += SubStr.Length + 1

                Endindex = e.IndexOf(del, StartIndex)
                SubStr = e.Substring(StartIndex, Endindex - StartIndex)
                W.MyU = SubStr
                StartIndex += SubStr.Length + 1

                Endindex = e.IndexOf(del, StartIndex)
                SubStr = e.Substring(StartIndex, Endindex - StartIndex)
                Dim decimalSeparator As String = "."
                ' The recommended value passes through Smart_DecimalStringReplace with "." as the
                ' separator before it is stored.
                Smart_DecimalStringReplace(SubStr, decimalSeparator)
                W.ValueRec = SubStr
                StartIndex += SubStr.Length + 1

                Endindex = e.IndexOf(del, StartIndex)
                SubStr = e.Substring(StartIndex, Endindex - StartIndex)
                W.UnitType = SubStr
                StartIndex += SubStr.Length + 1

                Endindex = e.IndexOf(del, StartIndex)
                SubStr = e.Substring(StartIndex, Endindex - StartIndex)
                W.Comparison = SubStr
                StartIndex += SubStr.Length + 1

                Endindex = e.IndexOf(del, StartIndex)
                SubStr = e.Substring(StartIndex, Endindex - StartIndex)
                W.ActionLauches = SubStr
                StartIndex += SubStr.Length + 1

                Endindex = e.IndexOf(del, StartIndex)
                SubStr = e.Substring(StartIndex, Endindex - StartIndex)
                ' Vital is converted from the column text, so the column must hold text that
                ' converts to a Boolean, such as True, False or a number.
                W.Vital = SubStr
                StartIndex += SubStr.Length + 1
            Catch ex As Exception

            End Try

        End Sub
        ''' <summary>
        ''' Converts W.ValueRec from unit system W.MyU to MyU, both 1-based indexes into U. The
        ''' factor is the warning system's unit value divided by the target system's, and the result
        ''' is rounded to the target system's decimal count for that quantity, or 1 decimal for
        ''' length. For example, stress values of 1000 and 1 with an rS of 2 turn a limit of "5"
        ''' into "5000". An unknown UnitType leaves the value unchanged.
        ''' </summary>
        Public Sub ModifyUnit(ByRef W As Warning, ByRef MyU As Integer, ByRef U() As UnitConversion)
            If W.MyU < 1 Then Exit Sub
            If W.MyU = MyU Then Exit Sub

            Dim MyConv As Double
            Dim nConv As Integer


            Select Case W.UnitType.ToUpper
                Case "DISPLACEMENT"
                    MyConv = U(W.MyU - 1).Dx / U(MyU - 1).Dx
                    nConv = U(MyU - 1).rDx
                Case "STRESS"
                    MyConv = U(W.MyU - 1).S / U(MyU - 1).S
                    nConv = U(MyU - 1).rS
                Case "DENSITY"
                    MyConv = U(W.MyU - 1).g / U(MyU - 1).g
                    nConv = U(MyU - 1).rD
                Case "LENGTH"
                    MyConv = U(W.MyU - 1).L / U(MyU - 1).L
                    nConv = 1
                Case Else
                    Exit Sub
            End Select
            ' ValueRec is text, so the multiplication converts it to Double and stores the product
            ' back as text before rounding. A non-numeric limit throws here and leaves the value
            ' unchanged.
            W.ValueRec *= MyConv
            Dim newValue As Double = W.ValueRec
            W.ValueRec = Math.Round(newValue, nConv)
        End Sub
        Public Sub ModifyUnitsForAll(ByRef W() As Warning, ByRef MyUnit As Integer, ByRef U() As UnitConversion)
            ' Each warning is converted in its own Try, so one that throws does not stop the
            ' later warnings from being converted.
            Try
                ' If W is Nothing, GetUpperBound throws and the outer Catch ends the routine
                ' without converting anything. An empty array runs no iterations.
                For i = 0 To W.GetUpperBound(0)
                    Try
                        W(i).ModifyUnit(W(i), MyUnit, U)
                    Catch exW As Exception

                    End Try
                Next
            Catch ex As Exception

            End Try
        End Sub
        ''' <summary>
        ''' Returns True when MyVal crosses the stored limit in the direction Comparison gives: "-1"
        ''' trips below the limit, "1" above it, and "0" only on exact equality. For example,
        ''' ValueRec "1.5" with comparison "-1" and MyVal 1.2 returns True. A non-numeric limit
        ''' throws inside the Try, and the result stays False.
        ''' </summary>
        Public Function CompareToValue(ByRef W As Warning, ByRef MyVal As Double) As Boolean
            'Returns true if a warning is activated, false otherwise
            CompareToValue = False

            Try
                Select Case W.Comparison
                    Case "-1"
                        'comparison is desired value is greater than the limit
                        If MyVal < W.ValueRec Then
                            CompareToValue = True
                        End If
                    Case "0"
                        'comparison is strictly equal to
                        If MyVal = W.ValueRec Then
                            CompareToValue = True
                        End If
                    Case "1"
                        'comparison is desired value is smaller than the limit
                        If MyVal > W.ValueRec Then
                            CompareToValue = True
                        End If
                End Select
            Catch ex As Exception

            End Try

            Return CompareToValue


        End Function
        ''' <summary>
        ''' Runs the same test as the two-argument overload, but takes the limit from FS when
        ''' FS.IsAvailable is True, otherwise from ValueRec if it reads as numeric. With neither,
        ''' the result is False. For example, FSval 1.3 with comparison "-1" makes MyVal 1.25 return
        ''' True whatever ValueRec holds.
        ''' </summary>
        Public Function CompareToValue(ByRef W As Warning, ByRef MyVal As Double, ByRef FS As FS_option) As Boolean
            'Returns true if a warning is activated, false otherwise
            CompareToValue = False

            Dim fsval As Double

            Try

                If FS.IsAvailable = True Then
                    fsval = FS.FSval
                ElseIf IsNumeric(W.ValueRec) Then

                    fsval = W.ValueRec
                Else
                    'No available FS value
                    Exit Function
                End If
                Select Case W.Comparison
                    Case "-1"
                        'comparison is desired value is greater than the limit
                        If MyVal < fsval Then
                            CompareToValue = True
                        End If
                    Case "0"
                        'comparison is strictly equal to
                        If MyVal = fsval Then
                            CompareToValue = True
                        End If
                    Case "1"
                        'comparison is desired value is smaller than the limit
                        If MyVal > fsval Then
                            CompareToValue = True
                        End If
                End Select
            Catch ex As Exception

            End Try

            Return CompareToValue


        End Function
        ''' <summary>
        ''' Appends a copy of template STW to W, adding AdditionalDescription to its description and
        ''' AdditionalTitle to its subject. It records the section index, wall index, stage number,
        ''' caller index and current value, and IsResolved starts False. Callers read the new entry
        ''' back as W(W.Count - 1) to adjust it. CurrentVal is a String, so numeric current values
        ''' passed by callers arrive as text.
        ''' </summary>
        Public Sub AddFromStandardWarning(ByRef W As List(Of Warning), ByRef STW As Warning, ByRef DS_Index As Integer, ByRef nWall As Integer, ByRef nST As Integer, ByRef Index As Integer, ByRef AdditionalDescription As String, ByRef CurrentVal As String, ByRef AdditionalTitle As String)
            'Warnings Autonumerations
            Dim newIndex As Integer = -1
            If W IsNot Nothing Then newIndex = W.Count - 1
            ' newIndex ends equal to the count before Add, which is the index the new entry
            ' takes.
            newIndex += 1
            W.Add(New Warning)
            W(newIndex).Description = STW.Description.ToString
            W(newIndex).AnalysisType = STW.AnalysisType
            W(newIndex).ActionLauches = STW.ActionLauches
            W(newIndex).ActionDirection = STW.ActionDirection
            W(newIndex).BaseID = STW.BaseID
            W(newIndex).Comparison = STW.Comparison
            W(newIndex).Critical = STW.Critical
            W(newIndex).Description = STW.Description & AdditionalDescription
            W(newIndex).MyU = STW.MyU
            W(newIndex).Name = STW.Name
            W(newIndex).Recommend = STW.Recommend
            W(newIndex).UnitType = STW.UnitType
            W(newIndex).Subject = STW.Subject & AdditionalTitle
            W(newIndex).SubjectType = STW.SubjectType
            W(newIndex).Type = STW.Type
            W(newIndex).DSindex = DS_Index
            W(newIndex).WLindex = nWall
            W(newIndex).StageNo = nST
            W(newIndex).Index = Index
            W(newIndex).ValueRec = STW.ValueRec
            W(newIndex).Value = CurrentVal
            W(newIndex).Vital = STW.Vital
        End Sub
        ''' <summary>
        ''' Works like the other overload, except that FS.FSval replaces the limit when
        ''' FS.IsAvailable is True. The new index is read after Add, so it is the last position.
        ''' </summary>
        Public Sub AddFromStandardWarning(ByRef W As List(Of Warning), ByRef STW As Warning, ByRef DS_Index As Integer, ByRef nWall As Integer, ByRef nST As Integer, ByRef Index As Integer, ByRef AdditionalDescription As String, ByRef CurrentVal As String, ByRef AdditionalTitle As String, ByRef FS As FS_option)
            'Warnings Autonumerations
            Dim newIndex As Integer = -1
            W.Add(New Warning)
            newIndex = W.Count - 1
            W(newIndex).Description = STW.Description.ToString
            W(newIndex).AnalysisType = STW.AnalysisType
            W(newIndex).ActionLauches = STW.ActionLauches
            W(newIndex).ActionDirection = STW.ActionDirection
            W(newIndex).BaseID = STW.BaseID
            W(newIndex).Comparison = STW.Comparison
            W(newIndex).Critical = STW.Critical
            W(newIndex).Description = STW.Description & AdditionalDescription
            W(newIndex).MyU = STW.MyU
            W(newIndex).Name = STW.Name
            W(newIndex).Recommend = STW.Recommend
            W(newIndex).UnitType = STW.UnitType
            W(newIndex).Subject = STW.Subject & AdditionalTitle
            W(newIndex).SubjectType = STW.SubjectType
            W(newIndex).Type = STW.Type
            W(newIndex).DSindex = DS_Index
            W(newIndex).WLindex = nWall
            W(newIndex).StageNo = nST
            W(newIndex).Index = Index
            W(newIndex).ValueRec = STW.ValueRec
            ' The factor of safety from FS takes precedence over the template limit, matching the
            ' FS overload of CompareToValue.
            If FS.IsAvailable = True Then W(newIndex).ValueRec = FS.FSval
            W(newIndex).Value = CurrentVal
            W(newIndex).Vital = STW.Vital
        End Sub


    End Class


    ''' <summary>
    ''' For each active combination of the wall element, checks shear reinforcement against STW
    ''' templates 85 (minimum area), 86 (maximum vertical spacing) and 87 (minimum vertical
    ''' spacing), and appends a warning for each failure. Spacing is read from the first diaphragm
    ''' of the wall section that WallProperty selects for that combination. Each warning gets wall
    ''' index 0, stage -1 and caller index iW.
    ''' </summary>
    Public Sub Warnings_WallElementReinforcement(ByRef WL As WallElement, ByRef W As List(Of Warning), ByRef STW() As Warning, ByRef DS_Index As Integer, _
                                                    ByRef iW As Integer, ByRef WSEC() As Wall, ByVal iWEL As Integer)

        Dim Icomb As Integer
        Dim iWself As Integer
        Dim indx As Integer
        Dim val1 As Boolean
        Dim curstate As Double

        For Icomb = 0 To WL.IsActive.GetUpperBound(0)
            ' Icomb indexes every per-combination array of WL, so those arrays are read up to the
            ' upper bound of IsActive.
            If WL.IsActive(Icomb) = False Then Continue For
                iWself = WL.WallProperty(Icomb)

                If WL.Shear_ReinforcementIsChecked(Icomb) = True Then
                    indx = 85
                    val1 = WL.Shear_MeetsMinArea(Icomb)
                    ' The area warning needs both a failed minimum-area check and a code minimum
                    ' of zero or more, so a negative minimum suppresses it.
                    If val1 = False And WL.Shear_MinShearAreaCode(Icomb) >= 0.0# Then
                        ' The wall number is shown 1-based, and stage -1 ties the warning to no
                        ' stage. The current value is the shear area the element provides.
                        curstate = Math.Round(WL.Shear_ShearAreaProvided(Icomb), 5)
                        STW(indx).AddFromStandardWarning(W, STW(indx), DS_Index, 0, -1, iW, " (" & iW + 1 & " Wall)", _
                                                               curstate, " (" & iWEL & " Wall element)")
                        ' The required minimum area, rounded to 5 decimals and stored as text,
                        ' replaces the template recommendation on the entry just appended.
                        W(W.Count - 1).Recommend = Math.Round(WL.Shear_MinShearAreaCode(Icomb), 5)
                    End If
                    val1 = WL.Shear_MeetsSpacing(Icomb)
                    ' Spacing bounds are tested only when the element reports failed spacing. A
                    ' bound of zero or less counts as absent and raises no warning.
                    If val1 = False Then

                        'Has now to check that:
                        ' 1-Maximum spacing is still OK
                        indx = 86
                        ' For example, Sv 0.3 against a maximum of 0.25 adds a warning that shows
                        ' 0.3 and recommends 0.25.
                        If WSEC(iWself).Diaphragm(0).Sv > WL.Shear_MaxSpaceV(Icomb) And WL.Shear_MaxSpaceV(Icomb) > 0 Then
                            curstate = Math.Round(WSEC(iWself).Diaphragm(0).Sv, 5)
                            STW(indx).AddFromStandardWarning(W, STW(indx), DS_Index, 0, -1, iW, " (" & iW + 1 & " Wall)", _
                                                                   curstate, " (" & iWEL & " Wall element)")
                            W(W.Count - 1).Recommend = Math.Round(WL.Shear_MaxSpaceV(Icomb), 5)
                        End If
                        ' 2-Minimum spacing is still OK
                        indx = 87
                        If WSEC(iWself).Diaphragm(0).Sv < WL.Shear_MinSpaceV(Icomb) And WL.Shear_MinSpaceV(Icomb) > 0 Then
                            curstate = Math.Round(WSEC(iWself).Diaphragm(0).Sv, 5)
                            STW(indx).AddFromStandardWarning(W, STW(indx), DS_Index, 0, -1, iW, " (" & iW + 1 & " Wall)", _
                                                               curstate, " (" & iWEL & " Wall element)")
                            W(W.Count - 1).Recommend = Math.Round(WL.Shear_MinSpaceV(Icomb), 5)
                        End If


                    End If
                End If
            Next
    End Sub
    ''' <summary>
    ''' For each stage whose slope stability was computed, compares the critical rotational factor
    ''' of safety with a threshold and appends a warning from template 21 when the factor falls
    ''' short. The threshold is 1.0 unless the stage gives a positive suggested minimum, which then
    ''' also becomes the limit and goes into the description. For example, a suggested 1.3 with
    ''' FSrot 1.25 adds a warning with value 1.25 and limit 1.3.
    ''' </summary>
    Public Sub Warnings_SlopeStability(ByRef DS As DesignSection, ByRef DS_Index As Integer, ByRef Windex As Integer, ByRef W As List(Of Warning),
                                        ByRef STW() As Warning)
        Dim mystr As String
        ' Any run-time error jumps to ExitPoint and ends the routine silently, keeping the
        ' warnings added for earlier stages.
        On Error GoTo ExitPoint

        Dim I As Integer
        Dim MinSF As Double
        MinSF = 1.0#
        Dim curChecked As Warning

        ' One working object serves all stages. At the start of each computed stage it is passed
        ' with template STW(21) to Copy, before its limit, description and Vital flag are set.
        curChecked = New Warning
        Dim nWarn As Integer
        nWarn = 21
        ' The loop treats the value returned by GetNumberOfStages as a stage index too, and reads
        ' stages only from Staging(0).
        For I = 0 To DS.GetNumberOfStages
            If DS.Staging(0).S(I).SlopeStabIsCalculated = True Then
                curChecked.Copy(STW(nWarn), curChecked)
                ' MinSF is reset for each stage so that one stage's suggested minimum does not
                ' carry into the next.
                MinSF = 1.0#
                If DS.Staging(0).S(I).FSslopeMinSuggested > 0.0# Then
                    curChecked.ValueRec = DS.Staging(0).S(I).FSslopeMinSuggested
                    MinSF = DS.Staging(0).S(I).FSslopeMinSuggested
                    curChecked.Description = "Current Slope FS appears to be smaller than suggested slope FS depends on the conditions examined. " & _
                                              "Current code may have more than one suggested minimum value of global FS= " & DS.Staging(0).S(I).FSslopeMinSuggested
                End If
                curChecked.Vital = True
                If DS.Staging(0).S(I).SLPcrit.FSrot < MinSF Then
                    curChecked.AddFromStandardWarning(W, curChecked, DS_Index, 0, I, 21, mystr, Math.Round(DS.Staging(0).S(I).SLPcrit.FSrot, 3), " ")
                End If
            End If
        Next

ExitPoint:
    End Sub
    Public Sub Warnings_WaleBeams(ByRef DS As DesignSection, ByRef DS_Index As Integer, ByRef W As List(Of Warning),
                                 ByRef STW() As Warning)
        If DS.WaleBeams.Count = 0 Then Exit Sub
        ' Any exception stops the remaining beams and indexes, keeping the warnings already added.
        Try
            Dim I As Integer
            Dim J As Integer
            Dim nstages As Integer = DS.GetNumberOfStages

            Dim nWarn As Integer
            Dim myval As Double
            Dim myDescr As String
            Dim mySubject As String
            For I = 0 To DS.WaleBeams.Count - 1
                For J = 0 To DS.WaleBeams.Item(I).IsActive.GetUpperBound(0)
                    ' The test uses the signed check value, while the reported value is its
                    ' absolute value rounded to 3 decimals, so 1.23456 is reported as 1.235.
                    If DS.WaleBeams(I).StressCheck(J) > 1 Then
                        mySubject = ""
                        myDescr = ""
                        myDescr = "Wale beam at El. " & Math.Round(DS.WaleBeams(I).z, 3) & DS.ProjectInfo.UnitL & ", x= " & Math.Round(DS.WaleBeams(I).x, 3)
                        myDescr &= ", on support index: " & DS.WaleBeams(I).Supportindex
                        nWarn = 93
                        myval = Math.Abs(Math.Round(DS.WaleBeams(I).StressCheck(J), 3))
                        STW(nWarn).AddFromStandardWarning(W, STW(nWarn), DS_Index, DS.WaleBeams(I).Wallindex, J, I, myDescr, myval, mySubject)
                        W(W.Count - 1).Recommend &= ". Increase wale section properties, area, moment of inertia or reinforcement."
                        ' The limit is set to 1 after the copy, replacing the template value, so
                        ' the reported check value is compared with unity.
                        W(W.Count - 1).ValueRec = 1
                    End If
                Next

            Next

        Catch ex As Exception


        End Try
    End Sub

End Module
