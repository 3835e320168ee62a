' Draws result values as text labels beside a waler, builds string tables of per-stage and
' per-segment results and input, and reassigns section indexes so that segments can stop sharing
' one section. The explode routines change WL_Index on the segments and grow the ByRef section
' array with copies named "WL" plus their new index. ReturnSameWalerIndexes and
' ReturnWalerListAtElevation supply the index lists they loop over. OptimizeWalers groups segments
' that share a section and runs OptimizeWaler once per group; that method lets the member with the
' highest StressCheckMax drive the redesign. The table builders fill a 2-D string array whose
' first index is the column and second the row, with two optional header rows ahead of the data.
Imports System.Drawing.Drawing2D
Imports VALRANO.MODprojectInfo
Imports VALRANO.MOD_Wales

Imports System.Math

Partial Module MOD_Wales3D
    Partial Public Class WaleSegment


        ''' <summary>
        ''' Each label is placed by mapping the waler point to the screen (x from Xmin times ScaleX,
        ''' y flipped from Ymax times ScaleY) and then moving along the rotated normal by the value
        ''' times SCLDraw plus Offset times the axis scale. With OptTypeValSwitch False only
        ''' interior local peaks of VALI are labelled. With it True, VALJ is labelled at the first
        ''' point, VALI at the last, and both at interior points where they differ. An exception
        ''' stops the remaining labels and is not reported.
        ''' </summary>
        Public Sub PlotValuesLocalMaximaMin(ByRef g As Graphics, ByRef W As WalerBeamResults, MyG As GraphSetting, SCLDraw As Double, Xo As Double, Yo As Double, _
                                            ByRef MyFillBrush As SolidBrush, MyPen As Pen, ByRef Offset As Double, ByRef VALI() As Double, ByRef VALJ() As Double, iR As Integer, ByRef MyUnit As String, ByRef OptTypeValSwitch As Boolean)

            Dim i As Integer, J As Integer
            Dim x As Integer, Y As Integer
            Dim nSTR As String
            Dim Mult, theta As Double
            Dim X1, X2, Y1, Y2 As Integer
            Dim ScaleX, ScaleY As Double
            ScaleX = MyG.ScaleX
            ScaleY = MyG.ScaleY
            Try


                ' J is the last point index taken from W.y, and W.x is read with the same indexes,
                ' so both arrays need at least J+1 entries.
                J = W.y.GetUpperBound(0)
                theta = FindAnglefromX(W.x(J), W.y(J), W.x(0), W.y(0))
                ' Adding a right angle turns the direction of the waler, taken from start to end,
                ' into its normal, which is the direction the values are plotted.
                theta = theta + PI / 2


                If Not OptTypeValSwitch Then
                    For i = 1 To J - 1
                        ' Strict comparisons on absolute values: for VALI = {2, -5, 3}, point 1 is
                        ' labelled "-5" because 5 > 2 and 5 > 3. Flat plateaus and both end points
                        ' are never labelled in this mode.
                        If (Abs(VALI(i)) > Abs(VALI(i - 1)) And Abs(VALI(i)) > Abs(VALI(i + 1))) Then
                            ' SCLDraw turns the value straight into pixels, while Offset is first
                            ' scaled by ScaleY (or ScaleX below), so Offset is in model units. For
                            ' a horizontal waler theta becomes PI/2, giving Sin = 1 and Cos near
                            ' 0, so the label moves down the screen by the value and offset and x
                            ' barely changes.
                            Y = CInt(Yo + (MyG.Ymax - W.Y(i)) * ScaleY + VALI(i) * SCLDraw * Sin(theta) + Offset * Sin(theta) * ScaleY)
                            x = CInt(Xo + (W.x(i) - MyG.Xmin) * ScaleX - VALI(i) * SCLDraw * Cos(theta) - Offset * Cos(theta) * ScaleX)
                            ' The text is rounded to iR decimals and the unit is appended with no
                            ' space between.
                            nSTR = CStr(Math.Round(VALI(i), iR)) & MyUnit
                            g.DrawString(nSTR, MyFontSmall, Brushes.Black, x, Y)
                        End If
                    Next i
                Else
                    ' The first point shows only VALJ and the last point only VALI, whatever the
                    ' two arrays hold there.
                    i = 0
                    Y = CInt(Yo + (MyG.Ymax - W.Y(i)) * ScaleY + VALJ(i) * SCLDraw * Sin(theta) + Offset * Sin(theta) * ScaleY)
                    x = CInt(Xo + (W.x(i) - MyG.Xmin) * ScaleX - VALJ(i) * SCLDraw * Cos(theta) - Offset * Cos(theta) * ScaleX)
                    nSTR = CStr(Math.Round(VALJ(i), iR)) & MyUnit
                    g.DrawString(nSTR, MyFontSmall, Brushes.Black, x, Y)

                    For i = 1 To J - 1

                        ' Where the two arrays agree, the point gets no label. Where they differ,
                        ' both labels sit at the same model point but are pushed different
                        ' distances along the normal by their own values.
                        If Not (VALI(i) = VALJ(i)) Then

                            Y = CInt(Yo + (MyG.Ymax - W.Y(i)) * ScaleY + VALI(i) * SCLDraw * Sin(theta) + Offset * Sin(theta) * ScaleY)
                            x = CInt(Xo + (W.x(i) - MyG.Xmin) * ScaleX - VALI(i) * SCLDraw * Cos(theta) - Offset * Cos(theta) * ScaleX)
                            nSTR = CStr(Math.Round(VALI(i), iR)) & MyUnit
                            g.DrawString(nSTR, MyFontSmall, Brushes.Black, x, Y)


                            Y = CInt(Yo + (MyG.Ymax - W.Y(i)) * ScaleY + VALJ(i) * SCLDraw * Sin(theta) + Offset * Sin(theta) * ScaleY)
                            x = CInt(Xo + (W.x(i) - MyG.Xmin) * ScaleX - VALJ(i) * SCLDraw * Cos(theta) - Offset * Cos(theta) * ScaleX)
                            nSTR = CStr(Math.Round(VALJ(i), iR)) & MyUnit
                            g.DrawString(nSTR, MyFontSmall, Brushes.Black, x, Y)
                        End If
                    Next i

                    i = J
                    Y = CInt(Yo + (MyG.Ymax - W.Y(i)) * ScaleY + VALI(i) * SCLDraw * Sin(theta) + Offset * Sin(theta) * ScaleY)
                    x = CInt(Xo + (W.x(i) - MyG.Xmin) * ScaleX - VALI(i) * SCLDraw * Cos(theta) - Offset * Cos(theta) * ScaleX)
                    nSTR = CStr(Math.Round(VALI(i), iR)) & MyUnit
                    g.DrawString(nSTR, MyFontSmall, Brushes.Black, x, Y)

                End If
            Catch ex As Exception

            End Try


        End Sub
        ''' <summary>
        ''' WL_Index is kept only if it appears in LST; otherwise it is reset to 0, and the same
        ''' happens when LST is Nothing. For example, with LST = {2, 5}, an index of 5 stays and an
        ''' index of 3 becomes 0.
        ''' </summary>
        Public Sub CheckWaleSectionIndex(ByRef LST() As Integer, ByRef WLS() As WaleSection)
            Dim i As Integer
            If Not LST Is Nothing Then

                For i = 0 To LST.GetUpperBound(0)
                    If LST(i) = WL_Index Then
                        WL_Index = LST(i)
                        Exit Sub
                    End If
                Next i
            End If
            WL_Index = 0
        End Sub
        ''' <summary>
        ''' Applies the single-segment check to every segment in W3; a Nothing list leaves all
        ''' indexes unchanged.
        ''' </summary>
        Public Sub CheckWaleSectionIndex(ByRef LST() As Integer, ByRef WLS() As WaleSection, ByRef W3 As List(Of WaleSegment))
            Dim i As Integer
            If Not W3 Is Nothing Then

                For i = 0 To W3.Count - 1
                    W3(i).CheckWaleSectionIndex(LST, WLS)
                Next i
            End If
        End Sub

        ''' <summary>
        ''' WalerSectionType chooses the source: 0 reads the WaleSection array through the overload
        ''' below, 1 reads the Name of the hydraulic list entry, and 2 reads the Name of the timber
        ''' list entry. Only type 0 clamps the index. Any other type leaves the String result as
        ''' Nothing.
        ''' </summary>
        Public Function GetSectionDescription(WSEC() As WaleSection, ByRef HydraulicWalers As List(Of MOD_HydraulicWales.HydraulicWale), ByRef TimberWalerSections As List(Of MOD_TimberSections.TimberSection), ByRef MyI As ProjectInformation) As String


            Dim zWL_Index As Integer
            zWL_Index = WL_Index
            Select Case WalerSectionType
                Case 0
                    ' Only the local copy is clamped: with WL_Index 7 and WSEC upper bound 4,
                    ' WSEC(4) is described and WL_Index itself stays 7.
                    zWL_Index = Math.Min(zWL_Index, WSEC.GetUpperBound(0))
                    GetSectionDescription = GetSectionDescription(WSEC(zWL_Index), MyI)
                Case 1
                    GetSectionDescription = HydraulicWalers(zWL_Index).Name
                Case 2
                    GetSectionDescription = TimberWalerSections(zWL_Index).Name
            End Select

        End Function
        ''' <summary>
        ''' For Type 0 the description is the beam section text, prefixed by the count when multiple
        ''' beams are used, so nBeams 2 gives "2x" plus the section. For Type 1 it is "RE" followed
        ''' by H and Bf, each rounded to RoundDX decimals. Any other Type returns Nothing.
        ''' </summary>
        Public Function GetSectionDescription(ByRef Wsec As WaleSection, ByRef MyI As ProjectInformation) As String
            Select Case Wsec.Type
                Case 0
                    GetSectionDescription = Wsec.BM.Section
                    If Wsec.UseMultipleBeams And Wsec.nBeams > 1 Then GetSectionDescription = CStr(Wsec.nBeams) & "x" & GetSectionDescription
                Case 1
                    GetSectionDescription = "RE" & Math.Round(Wsec.SL.H, MyI.RoundDX) & "x" & Math.Round(Wsec.SL.Bf, MyI.RoundDX)
            End Select

        End Function
        ''' <summary>
        ''' Builds one row per entry of IsActive for this segment, with seven columns. MyWaler.RES
        ''' is read at the same stage index, so it needs at least as many entries as IsActive.
        ''' Numeric cells are set through implicit Double-to-String conversion.
        ''' </summary>
        Public Sub GenerateSummaryTable(ByRef S(,) As String, ByRef OptHeaderB As Boolean, ByRef MyI As ProjectInformation)

            Dim nAS As Integer
            Dim j, i0 As Integer
            nAS = IsActive.GetUpperBound(0)
            If OptHeaderB Then
                i0 = 2
            Else
                i0 = 0
            End If
            ' For three stages (nAS = 2) with headers, i0 = 2 gives rows 0 to 4: two header rows
            ' followed by the stage rows.
            ReDim S(6, nAS + i0)

            If OptHeaderB Then
                j = 0
                S(0, j) = "Stage"
                S(1, j) = "Moment"
                S(2, j) = "Shear"
                S(3, j) = "Axial"
                S(4, j) = "RAT"
                S(5, j) = "RAT M"
                S(6, j) = "RAT V"

                j = 1
                S(0, j) = "Number"
                S(1, j) = "(" & MyI.UnitM & ")"
                S(2, j) = "(" & MyI.UnitF & ")"
                S(3, j) = "(" & MyI.UnitF & ")"
                S(4, j) = "-"
                S(5, j) = "-"
                S(6, j) = "-"

            End If

            Dim i As Integer
            For i = 0 To nAS
                j = i + i0
                S(0, j) = "Stage " & i
                If IsActive(i) Then
                    S(1, j) = Math.Round(MyWaler.RES(i).Mmax, MyI.RoundM)
                    S(2, j) = Math.Round(MyWaler.RES(i).Vmax, MyI.RoundF)
                    S(3, j) = Math.Round(MyWaler.RES(i).Pmax, MyI.RoundF)
                    ' The ratio columns always use 3 decimals, whatever the project rounding
                    ' settings are.
                    S(4, j) = Math.Round(MyWaler.RES(i).StressCheckMax, 3)
                    S(5, j) = Math.Round(MyWaler.RES(i).StressCheckMaxM, 3)
                    S(6, j) = Math.Round(MyWaler.RES(i).StressCheckMaxV, 3)
                Else
                    Dim K As Integer
                    ' S.GetUpperBound(0) is 6 here, so an inactive stage keeps its "Stage n" label
                    ' and gets "-" in columns 1 to 6.
                    For K = 1 To S.GetUpperBound(0)
                        S(K, j) = "-"
                    Next K
                End If
            Next i

        End Sub
        ''' <summary>
        ''' Builds one 11-column row per segment. OptShowAll True lists every segment; otherwise
        ''' only segments whose Z passes the 0.5 tolerance test against Zlowest are listed. S is
        ''' cleared first, so a Nothing or empty list leaves the caller holding Nothing.
        ''' </summary>
        Public Sub GenerateSummaryTable(ByRef S(,) As String, ByRef OptHeaderB As Boolean, ByRef W As List(Of WaleSegment), ByRef OptShowAll As Boolean, ByRef Zlowest As Double, ByRef P3 As Project3D_Deep)
            Dim i, j, n1, i0 As Integer
            Dim TOL As Double
            S = Nothing
            If OptHeaderB Then
                i0 = 2
            Else
                i0 = 0
            End If
            If W Is Nothing Then Exit Sub
            If W.Count = 0 Then Exit Sub
            If OptShowAll Then

                n1 = W.Count - 1
                ReDim S(10, n1 + i0)

                If OptHeaderB Then
                    j = 0
                    S(0, j) = "Waler"
                    S(1, j) = "Elev."
                    S(2, j) = "Moment"
                    S(3, j) = "Shear"
                    S(4, j) = "Axial"
                    S(5, j) = "RAT"
                    S(6, j) = "RAT M"
                    S(7, j) = "RAT V"
                    S(8, j) = "Length"
                    S(9, j) = "Weight"
                    S(10, j) = "Section"

                    j = 1
                    S(0, j) = "Name"
                    S(1, j) = "(" & P3.GeneralInfo.UnitL & ")"
                    S(2, j) = "(" & P3.GeneralInfo.UnitM & ")"
                    S(3, j) = "(" & P3.GeneralInfo.UnitF & ")"
                    S(4, j) = "(" & P3.GeneralInfo.UnitF & ")"
                    S(5, j) = "-"
                    S(6, j) = "-"
                    S(7, j) = "-"
                    S(8, j) = "(" & P3.GeneralInfo.UnitL & ")"
                    S(9, j) = "(" & P3.GeneralInfo.UnitF & ")"
                    S(10, j) = " "

                End If

                For i = 0 To n1
                    j = i + i0
                    S(0, j) = W.Item(i).Name
                    S(1, j) = Math.Round(W.Item(i).Z, 3)
                    S(2, j) = Math.Round(W.Item(i).MyWaler.MMax, P3.GeneralInfo.RoundM)
                    S(3, j) = Math.Round(W.Item(i).MyWaler.Vmax, P3.GeneralInfo.RoundF)
                    S(4, j) = Math.Round(W.Item(i).MyWaler.Pmax, P3.GeneralInfo.RoundF)
                    S(5, j) = Math.Round(W.Item(i).MyWaler.StressCheckMax, 3)
                    S(6, j) = Math.Round(W.Item(i).MyWaler.StressCheckMaxM, 3)
                    S(7, j) = Math.Round(W.Item(i).MyWaler.StressCheckMaxV, 3)
                    S(8, j) = Math.Round(W.Item(i).ReturnLength(P3.NODES, P3.NODES_VAR, P3.WallPerimeters), 3)
                    ' Weight is TotalWeight times ConvWLtoF, rounded to two more decimals than
                    ' forces use.
                    S(9, j) = Math.Round(W.Item(i).TotalWeight(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, P3.WaleSections, P3.Timber, P3.HydraulicWalers, P3.TimberWalerSections, P3.GeneralInfo) * CDbl(P3.GeneralInfo.ConvWLtoF), P3.GeneralInfo.RoundF + 2) 'Alias F = kb...F*WL
                    S(10, j) = W.Item(i).GetSectionDescription(P3.WaleSections, P3.HydraulicWalers, P3.TimberWalerSections, P3.GeneralInfo)
                Next i
            Else

                ' The counting pass and the filling pass below use the same test and TOL, so the
                ' array holds exactly as many rows as are filled. n1 starts at -1, so when nothing
                ' matches, only the header rows exist, or no rows at all without headers.
                TOL = 0.5
                n1 = -1
                For i = 0 To W.Count - 1
                    If VAL_IsWithinTolerance(W.Item(i).Z, Zlowest, TOL) Then n1 = n1 + 1
                Next i

                ReDim S(10, n1 + i0)
                ' Starting at -1 puts the first match in row 0 when there is no header; the header
                ' block leaves j at 1, so data then starts at row 2.
                j = -1
                If OptHeaderB Then
                    j = 0
                    S(0, j) = "Waler"
                    S(1, j) = "Elev."
                    S(2, j) = "Moment"
                    S(3, j) = "Shear"
                    S(4, j) = "Axial"
                    S(5, j) = "RAT"
                    S(6, j) = "RAT M"
                    S(7, j) = "RAT V"
                    S(8, j) = "Length"
                    S(9, j) = "Weight"
                    S(10, j) = "Section"


                    j = 1
                    S(0, j) = "Name"
                    S(1, j) = "(" & P3.GeneralInfo.UnitL & ")"
                    S(2, j) = "(" & P3.GeneralInfo.UnitM & ")"
                    S(3, j) = "(" & P3.GeneralInfo.UnitF & ")"
                    S(4, j) = "(" & P3.GeneralInfo.UnitF & ")"
                    S(5, j) = "-"
                    S(6, j) = "-"
                    S(7, j) = "-"
                    S(8, j) = "(" & P3.GeneralInfo.UnitL & ")"
                    S(9, j) = "(" & P3.GeneralInfo.UnitF & ")"
                    S(10, j) = " "

                End If

                For i = 0 To W.Count - 1
                    If VAL_IsWithinTolerance(W.Item(i).Z, Zlowest, TOL) Then
                        j = j + 1
                        S(0, j) = W.Item(i).Name
                        S(1, j) = Math.Round(W.Item(i).Z, 3)
                        S(2, j) = Math.Round(W.Item(i).MyWaler.MMax, P3.GeneralInfo.RoundM)
                        S(3, j) = Math.Round(W.Item(i).MyWaler.Vmax, P3.GeneralInfo.RoundF)
                        S(4, j) = Math.Round(W.Item(i).MyWaler.Pmax, P3.GeneralInfo.RoundF)
                        S(5, j) = Math.Round(W.Item(i).MyWaler.StressCheckMax, 3)
                        S(6, j) = Math.Round(W.Item(i).MyWaler.StressCheckMaxM, 3)
                        S(7, j) = Math.Round(W.Item(i).MyWaler.StressCheckMaxV, 3)
                        S(8, j) = Math.Round(W.Item(i).ReturnLength(P3.NODES, P3.NODES_VAR, P3.WallPerimeters), 3)
                        S(9, j) = Math.Round(W.Item(i).TotalWeight(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, P3.WaleSections, P3.Timber, P3.HydraulicWalers, P3.TimberWalerSections, P3.GeneralInfo) * CDbl(P3.GeneralInfo.ConvWLtoF), P3.GeneralInfo.RoundF + 2) 'Alias F = kb...F*WL
                        ' Here a type-0 segment shows the Name of WaleSections(WL_Index) directly,
                        ' with no clamping and no beam-count prefix, unlike the show-all branch,
                        ' which goes through GetSectionDescription.
                        If W.Item(i).WalerSectionType <> 0 Then
                            S(10, j) = W.Item(i).GetSectionDescription(P3.WaleSections, P3.HydraulicWalers, P3.TimberWalerSections, P3.GeneralInfo)
                        Else
                            S(10, j) = P3.WaleSections(W.Item(i).WL_Index).Name
                        End If
                    End If
                Next i
            End If

        End Sub
        ''' <summary>
        ''' Always writes two header rows followed by one 9-column row per segment. The node,
        ''' wall-perimeter and start/end waler columns turn stored indexes into names. A negative
        ''' start or end waler index is shown as "N/A", and the support index is written as a
        ''' number.
        ''' </summary>
        Public Sub GenerateInputTable(ByRef S(,) As String, ByRef W As List(Of WaleSegment), ByRef P3 As Project3D_Deep)
            Dim i, j As Integer
            S = Nothing
            If W Is Nothing Then Exit Sub
            If W.Count = 0 Then Exit Sub

            j = W.Count - 1
            ReDim S(8, j + 2)

            i = 0
            S(0, i) = "Wale"
            S(1, i) = "Elev."
            S(2, i) = "Wale"
            S(3, i) = "From"
            S(4, i) = "To"
            S(5, i) = "Wall"
            S(6, i) = "Support"
            S(7, i) = "Start"
            S(8, i) = "End"


            i = 1
            S(0, i) = "Name"
            S(1, i) = "(" & P3.GeneralInfo.UnitL & ")"
            S(2, i) = "Section"
            S(3, i) = "Node"
            S(4, i) = "Node"
            S(5, i) = "Perimeter"
            S(6, i) = "Index"
            S(7, i) = "Waler"
            S(8, i) = "Waler"

            For i = 0 To j
                With W.Item(i)
                    S(0, 2 + i) = .Name
                    S(1, 2 + i) = Math.Round(.Z, 3)
                    ' The section column uses the same rule as the filtered summary: the raw
                    ' WaleSections name for type 0 and GetSectionDescription for the other types.
                    S(2, 2 + i) = If(.WalerSectionType = 0, P3.WaleSections(.WL_Index).Name, .GetSectionDescription(P3.WaleSections, P3.HydraulicWalers, P3.TimberWalerSections, P3.GeneralInfo))
                    S(3, 2 + i) = P3.NODES(.N1).Name
                    S(4, 2 + i) = P3.NODES(.N2).Name
                    S(5, 2 + i) = P3.WallPerimeters(.WP_Index).Name
                    S(6, 2 + i) = CStr(.SP_Index)
                    If .StartWalerIndex >= 0 Then
                        S(7, 2 + i) = W(.StartWalerIndex).Name
                    Else
                        S(7, 2 + i) = "N/A"
                    End If
                    If .EndWalerIndex >= 0 Then
                        S(8, 2 + i) = W(.EndWalerIndex).Name
                    Else
                        S(8, 2 + i) = "N/A"
                    End If
                End With
            Next i

        End Sub

        ''' <summary>
        ''' Leaves every type-0 segment with its own section index, appending copies to WS as
        ''' needed. Nothing or an empty list does nothing.
        ''' </summary>
        Public Sub Explode_All(ByRef W As List(Of WaleSegment), ByRef WS() As WaleSection)
            Dim i As Integer
            If W Is Nothing Then
            ElseIf W.Count = 0 Then
            Else
                Dim n1 As Integer
                n1 = W.Count - 1
                ' Done is rebuilt on every pass. A pass that splits a group exits early, leaving
                ' later entries unchecked, so the Loop Until test can only succeed after a full
                ' pass with no split.
                Dim Done(n1) As Boolean

                ' Each pass splits the first shared section found and then rescans from the start,
                ' because the split changes WL_Index values already checked. The loop ends only
                ' after a pass in which every steel segment is unique (only steel ones are split).
                Do
                    For i = 0 To n1
                        ' OrElse short-circuits, so IsUnique runs only for type-0 segments; every
                        ' other type counts as done at once.
                        Done(i) = W(i).WalerSectionType <> 0 OrElse W(i).IsUnique(W, i)
                        If Not Done(i) Then
                            ' After this call each member of the group that W(i) belonged to holds
                            ' its own index, so a later pass finds them all unique.
                            ExplodeSameWalerList(i, W, WS, 0)
                            Exit For
                        End If
                    Next i
                Loop Until Array.IndexOf(Done, False) < 0 'if all true then done!
            End If
        End Sub
        ''' <summary>
        ''' Compares every other entry against this instance's own WL_Index and skips only position
        ''' MyIndx, so the answer concerns W(MyIndx) only when this instance is that element.
        ''' Section type is compared too, so equal indexes into different section lists do not count
        ''' as shared.
        ''' </summary>
        Private Function IsUnique(ByRef W As List(Of WaleSegment), ByRef MyIndx As Integer) As Boolean
            Dim i As Integer
            IsUnique = True 'default
            For i = 0 To W.Count - 1
                If Not i = MyIndx Then
                    ' An empty list, or one holding only MyIndx, returns True.
                    If W(i).WL_Index = WL_Index And W(i).WalerSectionType = WalerSectionType Then
                        'If the waler section is used by another seg, then thir segment is not unique!
                        IsUnique = False
                        Exit Function
                    End If
                End If
            Next i

        End Function
        ''' <summary>
        ''' MyIndx keeps its original section. Each other segment with the same WL_Index and type
        ''' isHYD gets a new slot at the end of WS, filled as a copy of the original and named "WL"
        ''' plus the slot index. Example: WS upper bound 3, and segments 0, 2 and 5 share index 1
        ''' with MyIndx 2, so segment 0 gets slot 4 ("WL4") and segment 5 gets slot 5 ("WL5").
        ''' </summary>
        Private Sub ExplodeSameWalerList(ByRef MyIndx As Integer, ByRef W As List(Of WaleSegment), ByRef WS() As WaleSection, ByRef isHYD As Integer)
            Dim LST() As Integer
            Dim i As Integer
            Dim NewWLIndex As Integer

            ReturnSameWalerIndexes(W(MyIndx).WL_Index, W, LST, isHYD)
            NewWLIndex = WS.GetUpperBound(0)

            For i = 0 To LST.GetUpperBound(0)

                If Not (LST(i) = MyIndx) Then
                    NewWLIndex = NewWLIndex + 1
                    ReDim Preserve WS(NewWLIndex)
                    ' W(MyIndx).WL_Index never changes inside this loop because MyIndx is skipped,
                    ' so every copy comes from the same original section.
                    WaleSection_Copy(WS(W(MyIndx).WL_Index), WS(NewWLIndex))
                    WS(NewWLIndex).Name = "WL" & CStr(NewWLIndex)
                    W(LST(i)).WL_Index = NewWLIndex
                End If

            Next i

        End Sub
        ''' <summary>
        ''' Collects, in ascending order, the positions whose WL_Index equals iWaleSec and whose
        ''' WalerSectionType equals isHYD. LST stays Nothing when nothing matches.
        ''' </summary>
        Private Sub ReturnSameWalerIndexes(ByRef iWaleSec As Integer, ByRef W As List(Of WaleSegment), ByRef LST() As Integer, ByRef isHYD As Integer)
            Dim i, n1 As Integer
            LST = Nothing
            n1 = -1
            For i = 0 To W.Count - 1
                If W(i).WL_Index = iWaleSec And W(i).WalerSectionType = isHYD Then
                    n1 = n1 + 1
                    ReDim Preserve LST(n1)
                    LST(n1) = i
                End If
            Next i

        End Sub
        Public Sub Explode_ByLength(ByRef W As List(Of WaleSegment))
            'separate reactions...
            'sort by distance?
            Dim nWales As Integer
            nWales = W.Count - 1
            Dim MyLengths(nWales) As Double
            Dim i As Integer
            For i = 0 To nWales
            Next i

        End Sub
        ''' <summary>
        ''' Returns, in ascending order, the positions in the array whose Z passes the 0.5 tolerance
        ''' test against W(MyIndex).Z. LST is Nothing when none pass.
        ''' </summary>
        Public Sub ReturnSameElevationWalerList(ByRef W() As WaleSegment, ByRef MyIndex As Integer, ByRef LST() As Integer)

            Dim i, n1 As Integer
            LST = Nothing
            n1 = -1
            Dim Z As Double
            Dim TOL As Double
            TOL = 0.5
            Z = W(MyIndex).Z

            For i = 0 To W.GetUpperBound(0)

                If VAL_IsWithinTolerance(W(i).Z, Z, TOL) Then
                    n1 = n1 + 1
                    ReDim Preserve LST(n1)
                    LST(n1) = i
                End If

            Next i

        End Sub
        ''' <summary>
        ''' For each elevation, makes every segment found there share one section index. If one of
        ''' them is already unique, the others take its index. Otherwise the section of the first
        ''' segment is reused when no segment elsewhere uses it, or copied to a new slot when others
        ''' do. nws1 is read once before the loop and keeps growing across elevations, so each copy
        ''' gets a fresh slot.
        ''' </summary>
        Public Sub Exlode_ByElevations(ByRef W As List(Of WaleSegment), ByRef ELs() As Double, ByRef WSEC() As WaleSection)

            If W Is Nothing Then Exit Sub
            If ELs Is Nothing Then Exit Sub
            Dim LST1(), LST2() As Integer
            Dim j, i, m1, m2, MyIndex As Integer
            Dim UNQ() As Boolean
            Dim HAS_UNQ As Boolean = False
            Dim nws1 As Integer = WSEC.GetUpperBound(0)

            m2 = ELs.GetUpperBound(0)
            For j = 0 To m2
                'find all walers at this elevation:
                ReturnWalerListAtElevation(W, LST1, ELs(j))
                If Not LST1 Is Nothing Then
                    m1 = LST1.GetUpperBound(0)
                    ReDim UNQ(m1)
                    HAS_UNQ = False
                    For i = 0 To m1
                        ' IsUnique is called on the element itself with its own position, which is
                        ' the case its comparison is written for.
                        UNQ(i) = W(LST1(i)).IsUnique(W, LST1(i))
                        If UNQ(i) Then
                            'FIRST WALER, RECORRECT THE WL_Sec INDEX OF OTHERS...
                            HAS_UNQ = True
                            MyIndex = LST1(i)
                            Exit For
                        End If
                    Next i 'FIND FIRST UNIQUE WALER
                    If HAS_UNQ Then
                        'CORRECT INDEX
                        For i = 0 To m1
                            W(LST1(i)).WL_Index = W(MyIndex).WL_Index
                        Next i
                    Else
                        'TAKE THE FIRST SIMILAR WALER AND EXPLODE IT FOR ALL OTHERS
                        'FIND ALL WITH THE SAME WL INDEX:
                        ReturnSameWalerIndexes(W(LST1(0)).WL_Index, W, LST2, 0)
                        ' m2 is reused here, but the For over j fixed its end value on entry, so
                        ' this does not change how many elevations are visited.
                        m2 = LST2.GetUpperBound(0)
                        ' LST2 counts type-0 segments anywhere that use the first segment's index.
                        ' If that count equals the count at this elevation (for example 3 and 3),
                        ' and given that IsUnique found every one of them shared, no other segment
                        ' holds the section, so it can be kept.
                        If m2 = m1 Then
                            'NOTHING TO EXPLODE, ALL THE SAME...
                            For i = 0 To m1
                                W(LST1(i)).WL_Index = W(LST1(0)).WL_Index
                            Next i
                        Else
                            'EXPLODE TO UNQ...
                            nws1 = nws1 + 1
                            ReDim Preserve WSEC(nws1)
                            WaleSection_Copy(WSEC(W(LST1(0)).WL_Index), WSEC(nws1))
                            WSEC(nws1).Name = "WL" & CStr(nws1)
                            W(LST1(0)).WL_Index = nws1
                            For i = 0 To m1
                                W(LST1(i)).WL_Index = nws1
                            Next i
                        End If
                    End If
                End If

            Next j

        End Sub
        ''' <summary>
        ''' Returns, in ascending order, the positions in the list whose Z passes the 0.5 tolerance
        ''' test against MyZ. LST stays Nothing when none pass.
        ''' </summary>
        Public Sub ReturnWalerListAtElevation(ByRef W As List(Of WaleSegment), ByRef LST() As Integer, ByRef MyZ As Double)
            Dim i, n1 As Integer
            LST = Nothing
            n1 = -1
            Dim TOL As Double
            TOL = 0.5

            For i = 0 To W.Count - 1

                If VAL_IsWithinTolerance(W(i).Z, MyZ, TOL) Then
                    n1 = n1 + 1
                    ReDim Preserve LST(n1)
                    LST(n1) = i
                End If

            Next i

        End Sub

        ''' <summary>
        ''' The first loop marks in PREQCOMP each pair of type-0 segments that share a section. The
        ''' second loop optimizes each type-0 segment not yet done and then marks all segments
        ''' sharing its index as done, so a shared section is optimized once. Done persists across
        ''' the outer loop, so a handled segment is never handled again. Any exception is shown in a
        ''' message box titled with the program name.
        ''' </summary>
        Public Sub OptimizeWalers(ByRef W As List(Of WaleSegment), ByRef WLS() As WaleSection, ByRef MyR As DEEP_Redesign, ByRef DS As DesignSection, ByRef P3 As Project3D_Deep)

            Try

                If W.Count = 0 Then Exit Sub
                Dim iWale, i, jWale, I_OPT As Integer
                iWale = W.Count - 1
                Dim Done(iWale) As Boolean
                Dim LST() As Integer
                Dim PREQCOMP(iWale, iWale) As Boolean

                For i = 0 To iWale
                    LST = Nothing
                    If W(i).WalerSectionType = 0 Then
                        W(i).ReturnSameWalerIndexes(W(i).WL_Index, W, LST, 0)
                        For jWale = 0 To LST.GetUpperBound(0)
                            I_OPT = LST(jWale)
                            PREQCOMP(i, I_OPT) = True

                        Next
                    End If
                Next
                For i = 0 To iWale
                    For jWale = 0 To iWale

                        If Not Done(jWale) Then
                            If W(jWale).WalerSectionType = 0 Then
                                W(jWale).OptimizeWaler(W, WLS, jWale, MyR, DS, P3)
                                Done(jWale) = True
                                ' The group is read again after OptimizeWaler returns, using the
                                ' index the segment holds at that point.
                                W(jWale).ReturnSameWalerIndexes(W(jWale).WL_Index, W, LST, 0)
                                For I_OPT = 0 To LST.GetUpperBound(0)
                                    Done(LST(I_OPT)) = True
                                Next
                            End If
                        End If
                    Next jWale
                Next
            Catch ex As Exception

                MsgBox(ex.ToString, MsgBoxStyle.OkOnly, ModMain.MyProgName & ":  Error in optimization")
            End Try
        End Sub
        ''' <summary>
        ''' Collects the segments sharing this segment's index and type and picks the one with the
        ''' highest StressCheckMax. For type 0 it hands that segment and the shared WaleSection to
        ''' the per-segment overload, with limits from MyR. Example: LST {3, 6, 7} with checks {0.8,
        ''' 1.2, 0.9} gives I_OPT = 6.
        ''' </summary>
        Public Function OptimizeWaler(ByRef W As List(Of WaleSegment), ByRef WLS() As WaleSection, ByRef MyIndex As Integer, ByRef MyR As DEEP_Redesign, ByRef DS As DesignSection, ByRef P3 As Project3D_Deep) As Boolean

            ' For type 1 the function exits with its default result of False.
            If W(MyIndex).WalerSectionType = 1 Then Exit Function
            Dim iWalerSection As Integer, i As Integer, iWale As Integer
            Dim LST() As Integer, VALS() As Double
            'first find the waler with the max stress check:
            iWalerSection = W(MyIndex).WL_Index
            W(MyIndex).ReturnSameWalerIndexes(iWalerSection, W, LST, W(MyIndex).WalerSectionType)
            If LST Is Nothing Then Return False
            Dim I_OPT, i2 As Integer

            Dim MaxVal As Double
            i2 = LST.GetUpperBound(0)

            ReDim VALS(i2)
            I_OPT = LST(0)


            For i = 0 To i2
                VALS(i) = W(LST(i)).MyWaler.StressCheckMax
                ' MaxVal starts at 0 and the comparison is strict, so ties keep the earlier
                ' segment, and if no check is positive I_OPT stays LST(0).
                If VALS(i) > MaxVal Then
                    I_OPT = LST(i)
                    MaxVal = VALS(i)
                End If
            Next i


            Select Case W(MyIndex).WalerSectionType
                Case 0
                    ' The steel code index always comes from the first entry of P3.DesignSections,
                    ' not from DS.
                    Dim SteelSectionIndex As Integer = P3.DesignSections(0).SteelCodeIndex
                    OptimizeWaler = W(I_OPT).OptimizeWaler(I_OPT, WLS(iWalerSection), SteelSectionIndex, MyR.STR_KeepSame, MyR.STR_KeepSame, _
                        MyR.STR_Dplus, MyR.STR_Dminus, MyR.STR_DPmin, MyR.STR_DPmax, MyR.STR_DPs, MyR.STR_Tpmax, MyR.STR_Tpmin, MyR.STR_TP_DT, DS, P3)
                Case 1
                    Dim iBeam3 As Integer
                    iBeam3 = W(I_OPT).OptimizeWalerTimber(I_OPT, P3.TimberWalerSections(W(I_OPT).WL_Index), DS.TimberCodeIndex, DS, P3)
                    ' A non-negative result from OptimizeWalerTimber counts as success, and that
                    ' value is written as WL_Index.
                    If iBeam3 >= 0 Then
                        OptimizeWaler = True
                        For i = 0 To i2
                            W(i).WL_Index = iBeam3
                        Next i

                    End If

            End Select

        End Function

    End Class
End Module
