' Rebuilds a wale segment from a saved text record, rescales its lengths to other units, and
' collects the section indices that a list of segments uses. FromString moves a shared cursor n
' through the text. The first fifteen fields are split by DIVS and the rest by CRLF. Each block is
' read only when MyVER reaches its version threshold; otherwise most blocks get defaults. Because
' n is ByRef, the caller's cursor ends just past this segment, so the read order must match the
' saved layout exactly. The GenerateList functions append WL_Index values for one section type
' into an index array.
Imports System.Windows.Forms
Imports DEEPEXLINKCSHARP
Imports netDxf
Imports netDxf.Entities
Imports VALRANO.ModMain
Imports VALRANO.MOD_Draw2DPlan
Imports VALRANO.MOD_Drawing3D_Obsolete
Imports VALRANO.MOD_3D_Project

Partial Module MOD_Wales3D

    Partial Public Class WaleSegment

        ''' <summary>
        ''' Each field is taken from n up to the next separator, assigned through implicit
        ''' conversion, and n then moves past the text and its separator. Example: with e =
        ''' "W1;0.5;…", n = 0 and DIVS = ";", m is 2, Name becomes "W1" and n becomes 3. If a
        ''' separator is absent, IndexOf returns -1 and Substring throws.
        ''' </summary>
        Public Sub FromString(ByRef e As String, ByRef n As Integer, ByRef DIVS As String, ByRef MyVER As Double, ByRef P3 As Project3D_Deep)
            Dim m As Integer = e.IndexOf(DIVS, n)
            Dim Res As String = e.Substring(n, m - n)
            Me.Name = Res

            ' Advancing by Length + 1 assumes DIVS is a single character; a longer divider would
            ' leave n inside it.
            n += Res.Length + 1

            m = e.IndexOf(DIVS, n)
            Res = e.Substring(n, m - n)
            Me.Z = Res

            n += Res.Length + 1

            m = e.IndexOf(DIVS, n)
            Res = e.Substring(n, m - n)
            Me.UseWallSegment = Res

            n += Res.Length + 1

            m = e.IndexOf(DIVS, n)
            Res = e.Substring(n, m - n)
            Me.SP_Index = Res

            n += Res.Length + 1

            m = e.IndexOf(DIVS, n)
            Res = e.Substring(n, m - n)
            Me.WL_Index = Res

            n += Res.Length + 1

            m = e.IndexOf(DIVS, n)
            Res = e.Substring(n, m - n)
            Me.WP_Index = Res

            n += Res.Length + 1

            m = e.IndexOf(DIVS, n)
            Res = e.Substring(n, m - n)
            Me.WS_Index = Res

            n += Res.Length + 1

            m = e.IndexOf(DIVS, n)
            Res = e.Substring(n, m - n)
            Me.AutoZ = Res

            n += Res.Length + 1

            m = e.IndexOf(DIVS, n)
            Res = e.Substring(n, m - n)
            Me.N1 = Res

            n += Res.Length + 1

            m = e.IndexOf(DIVS, n)
            Res = e.Substring(n, m - n)
            Me.N2 = Res

            n += Res.Length + 1
            m = e.IndexOf(DIVS, n)
            Res = e.Substring(n, m - n)
            Me.RM1 = Res

            n += Res.Length + 1

            m = e.IndexOf(DIVS, n)
            Res = e.Substring(n, m - n)
            Me.RM2 = Res

            n += Res.Length + 1

            m = e.IndexOf(DIVS, n)
            Res = e.Substring(n, m - n)
            Me.RP1 = Res

            n += Res.Length + 1

            m = e.IndexOf(DIVS, n)
            Res = e.Substring(n, m - n)
            Me.RV1 = Res

            n += Res.Length + 1


            ' RV2 closes the delimited line, so it ends at CRLF and the cursor skips two
            ' characters.
            m = e.IndexOf(vbCrLf, n)
            Res = e.Substring(n, m - n)
            Me.RV2 = Res

            n += Res.Length + 2

            m = e.IndexOf(vbCrLf, n)
            Res = e.Substring(n, m - n)
            Me.UserActive = Res

            n += Res.Length + 2

            m = e.IndexOf(vbCrLf, n)
            Res = e.Substring(n, m - n)

            ' nSIF is an upper bound, not a count: a stored 3 gives four IsActive entries, each on
            ' its own line.
            Dim nSIF = CInt(Res)
            n += Res.Length + 2
            If nSIF >= 0 Then
                ReDim IsActive(nSIF)
                Dim i As Integer
                For i = 0 To nSIF
                    m = e.IndexOf(vbCrLf, n)
                    Res = e.Substring(n, m - n)

                    IsActive(i) = Res

                    n += Res.Length + 2
                Next
            Else
                ' A negative bound still leaves IsActive with one element rather than Nothing.
                ReDim IsActive(0)
            End If

            ' The paired fields in these gated blocks use DIVS between them and CRLF after the
            ' last, following the same line layout as above.
            If MyVER >= 11.003 Then
                Me.StartWalerIndex = GetTextToCharNew(e, n, DIVS)
                Me.EndWalerIndex = GetTextToCharNew(e, n, vbCrLf)
            Else
                Me.StartWalerIndex = -1
                Me.EndWalerIndex = -1
            End If

            ' The list is cleared outside the version check, so an older record leaves it empty
            ' instead of keeping earlier patterns.
            Me.LoadingPatterns.Clear()

            If MyVER >= 11.004 Then
                Me.UseLoadingPatters = GetTextToCharNew(e, n, vbCrLf)

                ' iLP is also an upper bound: 0 reads one pattern, -1 reads none. Each pattern is
                ' one line of four fields, with SPindex last.
                Dim iLP As Integer = GetTextToCharNew(e, n, vbCrLf)
                If iLP >= 0 Then
                    Dim i As Integer
                    For i = 0 To iLP
                        Me.LoadingPatterns.Add(New WaleLoadingPattern)
                        Me.LoadingPatterns(i).DSindex = GetTextToCharNew(e, n, DIVS)
                        Me.LoadingPatterns(i).L1 = GetTextToCharNew(e, n, DIVS)
                        Me.LoadingPatterns(i).L2 = GetTextToCharNew(e, n, DIVS)
                        Me.LoadingPatterns(i).SPindex = GetTextToCharNew(e, n, vbCrLf)
                    Next
                End If
            Else
                Me.UseLoadingPatters = False
            End If


            If MyVER >= 11.008 Then
                VerticalSpacingOption = GetTextToCharNew(e, n, DIVS)
                VerticalSpacingUser = GetTextToCharNew(e, n, vbCrLf)
            Else
                VerticalSpacingOption = 0
                VerticalSpacingUser = 10
            End If

            ' Cleared before the gate, so records older than 12.43 end with no HYD components.
            Me.HYDcomponents.Clear()

            If MyVER >= 12.43 Then

                ' The type may be stored as True/False text or as a number. TRUE maps to HYD,
                ' FALSE to SingleSection, and any other text is converted as the enum's integer
                ' value, so non-numeric text throws.
                Dim txt As String = GetTextToCharNew(e, n, vbCrLf)

                If txt.ToUpper = "TRUE" Then
                    WalerSectionType = WaleSectionType.HYD
                ElseIf txt.ToUpper = "FALSE" Then
                    WalerSectionType = WaleSectionType.SingleSection
                Else
                    WalerSectionType = CInt(txt)
                End If


                Dim iCC As Integer = GetTextToCharNew(e, n, vbCrLf)
                If iCC >= 0 Then
                    For i As Integer = 0 To iCC

                        Dim CC As New HYDwaleComponent
                        ' The component reads from the same cursor and advances it past its own
                        ' data. Its argument order (n before e) differs from this method's.
                        CC.FromString(n, e, DIVS, MyVER)
                        HYDcomponents.Add(CC)

                    Next
                End If


            Else
                WalerSectionType = WaleSectionType.SingleSection
            End If

            ' There is no Else branch, so for older records the pin offsets keep whatever values
            ' the object already had.
            If MyVER >= 12.45 Then
                Me.LpinOffsetEnd = GetTextToCharNew(e, n, DIVS)
                Me.LpinOffsetStart = GetTextToCharNew(e, n, vbCrLf)
            End If

            If MyVER >= 12.51 Then
                Me.EndJointUseMainType = GetTextToCharNew(e, n, vbCrLf)
            Else
                Me.EndJointUseMainType = False
            End If

            If MyVER >= 12.55 Then
                Me.IsCapBeam = GetTextToCharNew(e, n, vbCrLf)
            Else
                Me.IsCapBeam = False
            End If
            If MyVER >= 12.62 Then
                Dim nMC = -1
                ' Unlike nSIF and iLP, nMC is a count: 3 reads three lengths, and 0 or less reads
                ' none. MC_L is cleared only inside this gate.
                nMC = GetTextToCharNew(e, n, vbCrLf)
                MC_L.Clear()
                Dim LENS As Double
                If nMC > 0 Then
                    For ix As Integer = 0 To nMC - 1
                        LENS = GetTextToCharNew(e, n, vbCrLf)
                        MC_L.Add(LENS)
                    Next
                End If

            End If
            If MyVER >= 17.03 Then
                FrictionReductionMode = GetTextToCharNew(e, n, DIVS)
                deltaInterface = GetTextToCharNew(e, n, vbCrLf)
            Else
                FrictionReductionMode = 0
                deltaInterface = 26.5
            End If
            ' LoadAnalysisMode is reset first, so records older than 17.07 end with 0.
            LoadAnalysisMode = 0
            If MyVER >= 17.07 Then
                LoadAnalysisMode = GetTextToCharNew(e, n, vbCrLf)
            End If

            If MyVER >= 17.12 Then
                Me.ConnectToBracingLine = GetTextToCharNew(e, n, vbCrLf)
                Me.ConnectedBracingLineTag = GetTextToCharNew(e, n, vbCrLf)

                ' The start node is read before the end node; swapping these calls would swap
                ' X_START and X_END.
                D3_StringToNode(e, n, X_START, DIVS)
                D3_StringToNode(e, n, X_END, DIVS)

            End If
            If MyVER >= 17.15 Then
                Tag = GetTextToCharNew(e, n, vbCrLf)
            Else
                ' Records without a stored tag get one through SetTag, from the project's
                ' CounterNextWaleSegment.
                SetTag(P3.CounterNextWaleSegment)
            End If

            If MyVER >= 17.18 Then
                Me.UseCustomAngle = GetTextToCharNew(e, n, DIVS)
                Me.CustomAngle = GetTextToCharNew(e, n, vbCrLf)
            Else
                Me.UseCustomAngle = False
                Me.CustomAngle = 0
            End If
            ' As with the pin offsets, records older than 17.2 or 20.06 leave the connection and
            ' fix-point types unchanged.
            If MyVER >= 17.2 Then
                Me.ConnectionTypeToStartWaler = GetTextToCharNew(e, n, DIVS)
                Me.ConnectionTypeToEndWaler = GetTextToCharNew(e, n, vbCrLf)
            End If

            If MyVER >= 20.06 Then
                Me.StartFixPointType = GetTextToCharNew(e, n, DIVS)
                Me.EndFixPointType = GetTextToCharNew(e, n, vbCrLf)
            End If
        End Sub



        ''' <summary>
        ''' Multiplies every length-valued field by U.L and, when DoRound is set, rounds to U.rL
        ''' decimals. Example: Z = 10 with U.L = 0.3048 gives 3.048, and with rL = 2 it becomes
        ''' 3.05. HYD component lengths are scaled but never rounded, while MC_L lengths are rounded
        ''' too.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As UnitConversion, ByRef DoRound As Boolean)

            Z *= U.L
            VerticalSpacingUser *= U.L
            LpinOffsetStart *= U.L
            LpinOffsetEnd *= U.L

            If LoadingPatterns.Count <> 0 Then
                For i = 0 To LoadingPatterns.Count - 1
                    LoadingPatterns(i).L1 *= U.L
                    LoadingPatterns(i).L2 *= U.L
                Next
            End If




            If DoRound Then
                Z = Math.Round(Z, U.rL)
                VerticalSpacingUser = Math.Round(VerticalSpacingUser, U.rL)
                LpinOffsetEnd = Math.Round(LpinOffsetEnd, U.rL)
                LpinOffsetStart = Math.Round(LpinOffsetStart, U.rL)
                If LoadingPatterns.Count <> 0 Then
                    For i = 0 To LoadingPatterns.Count - 1
                        LoadingPatterns(i).L1 = Math.Round(LoadingPatterns(i).L1, U.rL)
                        LoadingPatterns(i).L2 = Math.Round(LoadingPatterns(i).L2, U.rL)
                    Next
                End If
            End If


            ' Only HYDcomponents is checked for Nothing; the other lists are used directly.
            If HYDcomponents IsNot Nothing Then
                If HYDcomponents.Count > 0 Then
                    For i = 0 To HYDcomponents.Count - 1
                        HYDcomponents(i).Length *= U.L
                        HYDcomponents(i).LengthOut *= U.L
                        HYDcomponents(i).LengthTrans *= U.L

                        HYDcomponents(i).rangeMax *= U.L
                        HYDcomponents(i).rangeMin *= U.L


                    Next
                End If
            End If
            If MC_L.Count > 0 Then
                For ix As Integer = 0 To MC_L.Count - 1
                    MC_L(ix) *= U.L
                Next
                If DoRound Then
                    For ix As Integer = 0 To MC_L.Count - 1
                        MC_L(ix) = Math.Round(MC_L(ix), U.rL)
                    Next
                End If
            End If

        End Sub

        ''' <summary>
        ''' Appends the WL_Index of every SingleSection segment to iUsed, then passes the array
        ''' through Array_removeDuplicates and removes entries below -1. iUsed must already be an
        ''' array, because its upper bound is read without a Nothing check.
        ''' </summary>
        Public Sub GenerateListOfWaleSections(ByRef W As List(Of WaleSegment), ByRef iUsed() As Integer)
            If W Is Nothing Then Exit Sub
            If W.Count = 0 Then Exit Sub

            ' Starting from the current upper bound makes new indices go after the existing
            ' entries rather than overwrite them.
            Dim nn As Integer = iUsed.GetUpperBound(0)
            For i = 0 To W.Count - 1
                If W.Item(i).WalerSectionType = WaleSectionType.SingleSection Then

                    nn += 1
                    ReDim Preserve iUsed(nn)

                    iUsed(nn) = W(i).WL_Index
                End If

            Next


            Array_removeDuplicates(iUsed)
            If iUsed IsNot Nothing Then
                ' The array is walked from the top index down, so an entry taken out by
                ' Array_RemoveItem does not shift the indices still to be visited. A value of -1
                ' is kept.
                For i = iUsed.GetUpperBound(0) To 0 Step -1
                    If iUsed(i) < -1 Then Array_RemoveItem(iUsed, i)
                Next
            End If
        End Sub


        ''' <summary>
        ''' Same collection as above, but for HYD segments. A Nothing iUsed is allowed here: nn
        ''' starts at -1 and ReDim Preserve creates the array. The function returns True only when
        ''' iUsed is non-Nothing at the end; the early exits return the default False.
        ''' </summary>
        Public Function GenerateListOfHYDWaleSections(ByRef W As List(Of WaleSegment), ByRef iUsed() As Integer) As Boolean
            If W Is Nothing Then Exit Function
            If W.Count = 0 Then Exit Function

            Dim nn As Integer = -1
            If iUsed IsNot Nothing Then nn = iUsed.GetUpperBound(0)
            For i = 0 To W.Count - 1
                If W.Item(i).WalerSectionType = WaleSectionType.HYD Then

                    nn += 1
                    ReDim Preserve iUsed(nn)

                    iUsed(nn) = W(i).WL_Index
                End If

            Next


            Array_removeDuplicates(iUsed)
            If iUsed IsNot Nothing Then
                For i = iUsed.GetUpperBound(0) To 0 Step -1
                    If iUsed(i) < -1 Then
                        Array_RemoveItem(iUsed, i)
                    End If
                Next
                Return True
            End If
        End Function

        ''' <summary>
        ''' Timber counterpart. Like the SingleSection version, it reads iUsed's upper bound
        ''' directly, so iUsed must not be Nothing.
        ''' </summary>
        Public Function GenerateListOfWaleSectionsTimber(ByRef W As List(Of WaleSegment), ByRef iUsed() As Integer) As Boolean


            If W Is Nothing Then Exit Function

            If W.Count = 0 Then Exit Function


            Dim nn As Integer = iUsed.GetUpperBound(0)
            For i = 0 To W.Count - 1
                If W.Item(i).WalerSectionType = WaleSectionType.Timber Then

                    nn += 1
                    ReDim Preserve iUsed(nn)

                    iUsed(nn) = W(i).WL_Index
                End If

            Next


            Array_removeDuplicates(iUsed)
            If iUsed IsNot Nothing Then
                For i = iUsed.GetUpperBound(0) To 0 Step -1
                    If iUsed(i) < -1 Then Array_RemoveItem(iUsed, i)
                Next
                ' True is returned by assigning to the function name; the early exits and a
                ' Nothing result leave False.
                GenerateListOfWaleSectionsTimber = True
            End If
        End Function


    End Class

End Module
