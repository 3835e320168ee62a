Partial Module MOD_Warnings
    ''' <summary>
    ''' Check Soil parameters.
    ''' </summary>
    ''' <param name="S">Soil object.</param>
    ''' <param name="W">List of warnings (where a warning is added is necessary).</param>
    ''' <param name="SoilIndex">Soil index (to say which soil in the prject or in the stratigraphy caused the problem).</param>
    Public Sub Warnings_Soil(ByRef S As MODsoils.Soil, ByRef W As List(Of Warning), ByRef STW() As Warning, ByRef UseClassic As Boolean, ByRef UseSprings As Boolean, ByRef DS_Index As Integer, ByRef SoilIndex As Integer)
        'Prepare descriptions of unused variables.
        Dim Description As String
        Dim LastIndex As Integer = -1
        Dim Index As Integer = -1
        ' SoilRef is passed as both description and subject so that each warning names the soil it
        ' came from.
        Dim SoilRef As String = " (Soil: " & S.Name & ")"
        'Prepare variables for comparison.
        Dim V As Double
        Dim compare As Boolean
        'Index is referred to the standard warning type. If the value is beyond a standard warning, then a warning is written in tab "warning" of the soil parameters.
        'Note: class "STANDARD_WARNINGS.vb" contains the list of warnings. To add a new warning, from the list of warnings in tab "warning" of the soil parameters. 
        'From warning in tab "warning", change Warning_index from the GlobalWarnings class and add a new warnings to "STANDARD_WARNINGS.vb".
        LastIndex = W.Count - 1
        ' SoilType 1 is clay. Every other type takes this branch, including those with no
        ' unit-weight block below.
        If S.SoilType <> 1 Then ' Not a clay. 'Warnings.
            V = S.FR
            Index = 26 'Frcv: critical state friction angle (ABOVE SAFE RANGE > ALLOWED RANGE => ERROR)
            ' A True result adds a warning built from the standard entry STW(Index). STW must hold
            ' every index used in this routine, up to 77.
            compare = STW(Index).CompareToValue(STW(Index), V)
            If compare Then STW(Index).AddFromStandardWarning(W, STW(Index), DS_Index, -1, -1, SoilIndex, SoilRef, V, SoilRef)
            V = S.FR
            Index = 27  'Frcv: critical state friction angle (BELOW SAFE RANGE > NON-ALLOWED RANGE => ERROR)
            compare = STW(Index).CompareToValue(STW(Index), V)
            If compare Then STW(Index).AddFromStandardWarning(W, STW(Index), DS_Index, -1, -1, SoilIndex, SoilRef, V, SoilRef)
            V = S.c
            ' For non-clay soils, c goes through CompareToValue on entry 31. Under springs, clay c
            ' uses the plain c > 0 test on the same entry.
            Index = 31 'There is a non-zero value of cohesion for a not-a-clay soil => WARNING
            compare = STW(Index).CompareToValue(STW(Index), V)
            If compare Then STW(Index).AddFromStandardWarning(W, STW(Index), DS_Index, -1, -1, SoilIndex, SoilRef, V, SoilRef)
        Else ' Clay.
            V = S.FR
            Index = 28 'Frcv: critical state friction angle (ABOVE SAFE RANGE > ALLOWED RANGE => ERROR)
            compare = STW(Index).CompareToValue(STW(Index), V)
            If compare Then STW(Index).AddFromStandardWarning(W, STW(Index), DS_Index, -1, -1, SoilIndex, SoilRef, V, SoilRef)
            V = S.FR
            Index = 29 'Frcv: critical state friction angle (BELOW SAFE RANGE > NON-ALLOWED RANGE => ERROR)
            compare = STW(Index).CompareToValue(STW(Index), V)
            If compare Then STW(Index).AddFromStandardWarning(W, STW(Index), DS_Index, -1, -1, SoilIndex, SoilRef, V, SoilRef)
            ' MinSh is checked only when UseClassic is set.
            If UseClassic Then
                V = S.MinSh
                Index = 51
                compare = STW(Index).CompareToValue(STW(Index), V)
                If compare Then STW(Index).AddFromStandardWarning(W, STW(Index), DS_Index, -1, -1, SoilIndex, SoilRef, V, SoilRef)
            End If
            If UseSprings Then
                ' Under springs, FRcv and FRpeak are tested against the same entries 28/29 as FR.
                ' One soil can therefore add several warnings from the same entry.
                V = S.FRcv
                Index = 28 'Frcv: critical state friction angle (ABOVE SAFE RANGE > ALLOWED RANGE => ERROR)
                compare = STW(Index).CompareToValue(STW(Index), V)
                If compare Then STW(Index).AddFromStandardWarning(W, STW(Index), DS_Index, -1, -1, SoilIndex, SoilRef, V, SoilRef)
                V = S.FRcv
                Index = 29 'Frcv: critical state friction angle (BELOW SAFE RANGE > NON-ALLOWED RANGE => ERROR)
                compare = STW(Index).CompareToValue(STW(Index), V)
                If compare Then STW(Index).AddFromStandardWarning(W, STW(Index), DS_Index, -1, -1, SoilIndex, SoilRef, V, SoilRef)
                V = S.FRpeak
                Index = 28 'Frcv: critical state friction angle (ABOVE SAFE RANGE > ALLOWED RANGE => ERROR)
                compare = STW(Index).CompareToValue(STW(Index), V)
                If compare Then STW(Index).AddFromStandardWarning(W, STW(Index), DS_Index, -1, -1, SoilIndex, SoilRef, V, SoilRef)
                V = S.FRpeak
                Index = 29  'Frcv: critical state friction angle (BELOW SAFE RANGE > NON-ALLOWED RANGE => ERROR)
                compare = STW(Index).CompareToValue(STW(Index), V)
                If compare Then STW(Index).AddFromStandardWarning(W, STW(Index), DS_Index, -1, -1, SoilIndex, SoilRef, V, SoilRef)
                'The only availabe relationship (sand or clay) is Njt=(45+frcv/2)=45+frpeak/2.
                If S.FRcv < S.FRpeak Then
                    'warning
                    Index = 30
                    ' Entry 30 is raised directly when FRcv < FRpeak, without CompareToValue.
                    ' Equal angles give no warning. The description lists both angles so the user
                    ' can see the pair.
                    V = S.FRcv
                    Description = SoilRef & ", FRpeak= " & S.FRpeak & " deg., FRcv = " & S.FRcv & " deg."
                    STW(Index).AddFromStandardWarning(W, STW(Index), DS_Index, -1, -1, SoilIndex, Description, V, SoilRef)
                End If
                'Warning: do not use c' for sheaiar clays
                V = S.c
                Index = 31
                compare = False
                ' Any positive c raises entry 31 regardless of its stored range. Zero or negative
                ' c adds nothing.
                If S.c > 0 Then
                    compare = True
                End If
                If compare = True Then
                    STW(Index).AddFromStandardWarning(W, STW(Index), DS_Index, -1, -1, SoilIndex, SoilRef, V, SoilRef)
                    ' This overwrites W(W.Count - 1), so the call above must have appended its
                    ' warning as the last item of W. Any step placed between the two would
                    ' retarget the edit.
                    W(W.Count - 1).Description = "Soil type: " & SoilRef & ", c' not used in Paratie analysis for clays. Only used for classical analysis."
                    W(W.Count - 1).Subject = "Soil type: " & SoilRef & ", clay effective cohesion."
                End If
            End If
            ' Su is checked for clay only, whatever analysis is selected.
            V = S.Su
            Index = 33 'Undrained shear strength .GT. upper bound; GT => ERROR.
            compare = STW(Index).CompareToValue(STW(Index), V)
            If compare Then STW(Index).AddFromStandardWarning(W, STW(Index), DS_Index, -1, -1, SoilIndex, SoilRef, V, SoilRef)
            V = S.Su
            Index = 34 'Su (undrained shear strength): below safe reange => WARNING
            compare = STW(Index).CompareToValue(STW(Index), V)
            If compare Then STW(Index).AddFromStandardWarning(W, STW(Index), DS_Index, -1, -1, SoilIndex, SoilRef, V, SoilRef)
        End If
        ' Unit-weight checks run only for SoilType 0, 1, 2 and 5. Any other type adds no gt/gd
        ' warning.
        If S.SoilType = 0 Then 'Ground
            ' Each soil type uses its own four entries for gt and gd. Changing the order of the
            ' standard list means updating these indices.
            V = S.gt
            Index = 35 ' Gamma tress
            compare = STW(Index).CompareToValue(STW(Index), V)
            If compare Then STW(Index).AddFromStandardWarning(W, STW(Index), DS_Index, -1, -1, SoilIndex, SoilRef, V, SoilRef)

            V = S.gd
            Index = 36 ' Gamma dry
            compare = STW(Index).CompareToValue(STW(Index), V)
            If compare Then STW(Index).AddFromStandardWarning(W, STW(Index), DS_Index, -1, -1, SoilIndex, SoilRef, V, SoilRef)

            V = S.gt
            Index = 37 ' Gamma tress
            compare = STW(Index).CompareToValue(STW(Index), V)
            If compare Then STW(Index).AddFromStandardWarning(W, STW(Index), DS_Index, -1, -1, SoilIndex, SoilRef, V, SoilRef)

            V = S.gd
            Index = 38 ' Gamma dry
            compare = STW(Index).CompareToValue(STW(Index), V)
            If compare Then STW(Index).AddFromStandardWarning(W, STW(Index), DS_Index, -1, -1, SoilIndex, SoilRef, V, SoilRef)
        End If

        If S.SoilType = 1 Then 'clay
            V = S.gt
            Index = 39 ' Gamma tress
            compare = STW(Index).CompareToValue(STW(Index), V)
            If compare Then STW(Index).AddFromStandardWarning(W, STW(Index), DS_Index, -1, -1, SoilIndex, SoilRef, V, SoilRef)

            V = S.gd
            Index = 40 ' Gamma dry
            compare = STW(Index).CompareToValue(STW(Index), V)
            If compare Then STW(Index).AddFromStandardWarning(W, STW(Index), DS_Index, -1, -1, SoilIndex, SoilRef, V, SoilRef)

            V = S.gt
            Index = 41 ' Gamma tress
            compare = STW(Index).CompareToValue(STW(Index), V)
            If compare Then STW(Index).AddFromStandardWarning(W, STW(Index), DS_Index, -1, -1, SoilIndex, SoilRef, V, SoilRef)

            V = S.gd
            Index = 42 ' Gamma dry
            compare = STW(Index).CompareToValue(STW(Index), V)
            If compare Then STW(Index).AddFromStandardWarning(W, STW(Index), DS_Index, -1, -1, SoilIndex, SoilRef, V, SoilRef)
        End If

        If S.SoilType = 2 Then 'silt
            V = S.gt
            Index = 43 ' Gamma tress
            compare = STW(Index).CompareToValue(STW(Index), V)
            If compare Then STW(Index).AddFromStandardWarning(W, STW(Index), DS_Index, -1, -1, SoilIndex, SoilRef, V, SoilRef)

            V = S.gd
            Index = 44 ' Gamma dry
            compare = STW(Index).CompareToValue(STW(Index), V)
            If compare Then STW(Index).AddFromStandardWarning(W, STW(Index), DS_Index, -1, -1, SoilIndex, SoilRef, V, SoilRef)

            V = S.gt
            Index = 45 ' Gamma tress
            compare = STW(Index).CompareToValue(STW(Index), V)
            If compare Then STW(Index).AddFromStandardWarning(W, STW(Index), DS_Index, -1, -1, SoilIndex, SoilRef, V, SoilRef)

            V = S.gd
            Index = 46 ' Gamma dry
            compare = STW(Index).CompareToValue(STW(Index), V)
            If compare Then STW(Index).AddFromStandardWarning(W, STW(Index), DS_Index, -1, -1, SoilIndex, SoilRef, V, SoilRef)
        End If

        If S.SoilType = 5 Then 'CemGround
            V = S.gt
            Index = 47 ' Gamma tress
            compare = STW(Index).CompareToValue(STW(Index), V)
            If compare Then STW(Index).AddFromStandardWarning(W, STW(Index), DS_Index, -1, -1, SoilIndex, SoilRef, V, SoilRef)

            V = S.gd
            Index = 48 ' Gamma dry
            compare = STW(Index).CompareToValue(STW(Index), V)
            If compare Then STW(Index).AddFromStandardWarning(W, STW(Index), DS_Index, -1, -1, SoilIndex, SoilRef, V, SoilRef)

            V = S.gt
            Index = 49 ' Gamma tress
            compare = STW(Index).CompareToValue(STW(Index), V)
            If compare Then STW(Index).AddFromStandardWarning(W, STW(Index), DS_Index, -1, -1, SoilIndex, SoilRef, V, SoilRef)

            V = S.gd
            Index = 50 ' Gamma dry
            compare = STW(Index).CompareToValue(STW(Index), V)
            If compare Then STW(Index).AddFromStandardWarning(W, STW(Index), DS_Index, -1, -1, SoilIndex, SoilRef, V, SoilRef)
        End If

        ' The K checks run only for spring analysis. They compare the coefficients stored on the
        ' soil with values recomputed from its friction angles.
        If UseSprings Then

            Dim KpR, KaR As Double

            ' This uses the same clay/non-clay split as the range checks above. Types 0, 2 and 5
            ' all take this branch.
            If S.SoilType <> 1 Then ' Not a clay.
                ' Compute Kp, Ka (FR).
                KpR = MODsoils.Rankine_Kp(S.FR, False)
                KaR = MODsoils.Rankine_Ka(S.FR, False)
                'Warning: check Kp sand
                If Math.Round(KpR, 3) <> Math.Round(S.KpP, 3) Then
                    Index = 75
                    STW(Index).AddFromStandardWarning(W, STW(Index), DS_Index, -1, -1, SoilIndex, SoilRef, S.KpP, SoilRef)
                    ' ValueRec carries the recomputed value, rounded like the comparison, so the
                    ' warning can show what the coefficient would be. Both sides are rounded to 3
                    ' decimals before comparing. For example, 3.0004 against 2.9996 gives 3.000
                    ' both ways and no warning.
                    W(W.Count - 1).ValueRec = Math.Round(KpR, 3)
                End If
                If Math.Round(KaR, 3) <> Math.Round(S.KaP, 3) Then
                    Index = 77
                    STW(Index).AddFromStandardWarning(W, STW(Index), DS_Index, -1, -1, SoilIndex, SoilRef, S.KaP, SoilRef)
                    W(W.Count - 1).ValueRec = Math.Round(KaR, 3)
                End If
            Else 'Clay
                ' Clay checks KpP/KaP against FRpeak and KpCV/KaCV against FRcv. Non-clay soils
                ' check only KpP/KaP, against FR.
                KpR = MODsoils.Rankine_Kp(S.FRpeak, False)
                KaR = MODsoils.Rankine_Ka(S.FRpeak, False)
                If Math.Round(KpR, 3) <> Math.Round(S.KpP, 3) Then
                    Index = 75
                    STW(Index).AddFromStandardWarning(W, STW(Index), DS_Index, -1, -1, SoilIndex, SoilRef, S.KpP, SoilRef)
                    W(W.Count - 1).ValueRec = Math.Round(KpR, 3)
                End If
                If Math.Round(KaR, 3) <> Math.Round(S.KaP, 3) Then
                    Index = 77
                    STW(Index).AddFromStandardWarning(W, STW(Index), DS_Index, -1, -1, SoilIndex, SoilRef, S.KaP, SoilRef)
                    W(W.Count - 1).ValueRec = Math.Round(KaR, 3)
                End If


                ' Compute Kp, Ka at the end of phase (FRcv)
                KpR = MODsoils.Rankine_Kp(S.FRcv, False)
                KaR = MODsoils.Rankine_Ka(S.FRcv, False)

                'Warning: check Kp clay
                If Math.Round(KpR, 3) <> Math.Round(S.KpCV, 3) Then
                    Index = 74
                    STW(Index).AddFromStandardWarning(W, STW(Index), DS_Index, -1, -1, SoilIndex, SoilRef, S.KpCV, SoilRef)
                    W(W.Count - 1).ValueRec = Math.Round(KpR, 3)
                End If
                'Warning: check Ka clay
                If Math.Round(KaR, 3) <> Math.Round(S.KaCV, 3) Then
                    Index = 76
                    STW(Index).AddFromStandardWarning(W, STW(Index), DS_Index, -1, -1, SoilIndex, SoilRef, S.KaCV, SoilRef)
                    W(W.Count - 1).ValueRec = Math.Round(KaR, 3)
                End If
            End If
        End If
    End Sub
End Module
