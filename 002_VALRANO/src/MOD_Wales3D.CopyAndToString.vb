' Copies one wale segment's settings into another, writes them out as delimited text lines whose
' layout grows with a version number, and fills a loading pattern from XML child elements. CopyTo
' and ToString cover largely the same fields but list them separately, so a field added to the
' class must be added to both. ToString's version-gated blocks must stay in ascending threshold
' order for anything that reads the text back. Both methods may rewrite an empty Tag on the source
' object as a single space.
Imports System.Xml
Imports GeometryLibNet.Algebra
Imports Networker

Partial Module MOD_Wales3D

    Partial Public Class WaleSegment

        Public Sub CopyTo(ByRef WS2 As WaleSegment, OptionCopyTag As Boolean, ByRef P3 As Project3D_Deep)


            ' The source itself is changed here, so after any copy its Tag is never empty.
            If (Tag = "") Then Tag = " "
            ' With OptionCopyTag, whatever WS2 referred to is replaced by a fresh segment built
            ' with False, and the tag is copied. Otherwise an existing WS2 is reused and keeps its
            ' own Tag, and only Nothing gets a new segment built with True.
            If (OptionCopyTag) Then
                WS2 = New WaleSegment(False, P3)
                WS2.Tag = Tag
            Else

                If (WS2 Is Nothing) Then WS2 = New WaleSegment(True, P3)

            End If


            Dim i As Integer
            Dim n As Integer
            Dim e As Exception

            ' GetUpperBound throws when IsActive is Nothing, and the catch maps that to -1 for "no
            ' elements". For example, a 4-element array gives 3.
            Try
                n = IsActive.GetUpperBound(0)
            Catch e
                n = -1
            End Try

            If (n >= 0) Then


                ' Resizing to the source's bound (3 gives indices 0..3) also drops any extra
                ' entries the reused target had.
                ReDim Preserve WS2.IsActive(n)
                For i = 0 To n
                    WS2.IsActive(i) = IsActive(i)
                Next
            Else
                ' Without a source array the target ends with exactly one element, which keeps its
                ' old first value through Preserve or takes the default.
                ReDim Preserve WS2.IsActive(0)
            End If



            WS2.Name = Me.Name

            WS2.WP_Index = Me.WP_Index
            WS2.SP_Index = Me.SP_Index
            WS2.WS_Index = Me.WS_Index


            WS2.ConnectionTypeToEndWaler = Me.ConnectionTypeToEndWaler
            WS2.ConnectionTypeToStartWaler = Me.ConnectionTypeToStartWaler


            WS2.WL_Index = Me.WL_Index
            WS2.UseWallSegment = Me.UseWallSegment

            WS2.Z = Me.Z

            WS2.AutoZ = Me.AutoZ


            WS2.N1 = Me.N1
            WS2.N2 = Me.N2

            WS2.RM1 = Me.RM1
            WS2.RV1 = Me.RV1
            WS2.RP1 = Me.RP1


            WS2.RM2 = Me.RM2
            WS2.RV2 = Me.RV2
            WS2.RP2 = Me.RP2


            WS2.IsVar1 = Me.IsVar1
            WS2.IsVar2 = Me.IsVar2

            WS2.UserActive = Me.UserActive

            WS2.nNodes = Me.nNodes
            WS2.StartWalerIndex = Me.StartWalerIndex
            WS2.EndWalerIndex = Me.EndWalerIndex


            WS2.LoadAnalysisMode = Me.LoadAnalysisMode

            WS2.VerticalSpacingOption = Me.VerticalSpacingOption
            WS2.VerticalSpacingUser = Me.VerticalSpacingUser
            WS2.LpinOffsetStart = Me.LpinOffsetStart
            WS2.LpinOffsetEnd = Me.LpinOffsetEnd

            WS2.UseLoadingPatters = Me.UseLoadingPatters
            ' The target list is cleared first, so copying repeatedly into the same WS2 does not
            ' pile up patterns.
            WS2.LoadingPatterns.Clear()
            Dim wl As WaleLoadingPattern, wl2 As WaleLoadingPattern

            If (Me.LoadingPatterns Is Nothing) Then

            Else
                n = Me.LoadingPatterns.Count - 1
                ' Each pattern is rebuilt field by field as a new object, so editing the copy's
                ' patterns leaves the source's untouched.
                For Each wl In Me.LoadingPatterns
                    wl2 = New WaleLoadingPattern()
                    wl2.DSindex = wl.DSindex
                    wl2.L1 = wl.L1
                    wl2.L2 = wl.L2
                    wl2.SPindex = wl.SPindex
                    WS2.LoadingPatterns.Add(wl2)
                Next
            End If


            WS2.WalerSectionType = Me.WalerSectionType

            WS2.IsCapBeam = Me.IsCapBeam

            WS2.HYDcomponents.Clear()
            ' Components are added through clone() rather than shared between the two segments.
            For Each h In Me.HYDcomponents
                WS2.HYDcomponents.Add(h.clone())
            Next

            WS2.EndJointUseMainType = Me.EndJointUseMainType
            WS2.FrictionReductionMode = Me.FrictionReductionMode
            WS2.deltaInterface = Me.deltaInterface
            ' The target list is emptied, then refilled with the source entries in the same order.
            WS2.MC_L.Clear()
            If (Not Me.MC_L Is Nothing) Then WS2.MC_L.AddRange(Me.MC_L)

            WS2.ConnectToBracingLine = Me.ConnectToBracingLine
            WS2.ConnectedBracingLineTag = Me.ConnectedBracingLineTag
            Copy_Node3D(Me.X_END, WS2.X_END)
            Copy_Node3D(Me.X_START, WS2.X_START)


            WS2.UseCustomAngle = Me.UseCustomAngle
            WS2.CustomAngle = Me.CustomAngle

            WS2.StartFixPointType = Me.StartFixPointType
            WS2.EndFixPointType = Me.EndFixPointType

            WS2.EndConnectionIsLoadedFromPreviousWaler = Me.EndConnectionIsLoadedFromPreviousWaler
            WS2.StartConnectionIsLoadedFromPreviousWaler = Me.StartConnectionIsLoadedFromPreviousWaler

        End Sub
        ''' <summary>
        ''' Builds the text by appending lines, each ending in vbCrLf, with fields inside a line
        ''' joined by DIVS. MyVER is only compared against thresholds, so a lower MyVER yields a
        ''' shorter record containing just the older blocks.
        ''' </summary>
        Public Function ToString(DIVS As String, ByRef MyVER As Double) As String

            Dim s As String

            ' The first line holds 15 values in this exact order, which differs from the order
            ' CopyTo uses.
            s = Name & DIVS & Z & DIVS & Me.UseWallSegment & DIVS & Me.SP_Index & DIVS & Me.WL_Index & DIVS & Me.WP_Index & DIVS & Me.WS_Index & DIVS
            s = s & Me.AutoZ & DIVS & Me.N1 & DIVS & Me.N2 & DIVS

            s = s & RM1 & DIVS & RM2 & DIVS & RP1 & DIVS & RV1 & DIVS & RV2 & vbCrLf

            s = s & Me.UserActive & vbCrLf

            Dim i, n As Integer
            Try
                n = IsActive.GetUpperBound(0)
            Catch ex As Exception
                n = -1
            End Try

            ' The upper bound, not the count, is written before the element lines: three elements
            ' write 2 followed by three lines, and a missing array writes -1 and nothing more.
            s = s & n & vbCrLf

            If (n >= 0) Then

                For i = 0 To n
                    s = s & Me.IsActive(i) & vbCrLf
                Next
            End If

            ' Each gated block is appended only when MyVER reaches its threshold, and the
            ' thresholds rise down the method, so the block order matches the version order.
            If (MyVER >= 11.003) Then s = s & Me.StartWalerIndex & DIVS & Me.EndWalerIndex & vbCrLf



            If (MyVER >= 11.004) Then
                If (MyVER >= 11.004) Then
                    s = s & UseLoadingPatters & vbCrLf
                    n = -1
                    If (Not LoadingPatterns Is Nothing) Then
                        n = Me.LoadingPatterns.Count - 1
                    End If
                    ' Same bound convention as IsActive, where a missing list writes -1.
                    s = s & n & vbCrLf
                    If (n >= 0) Then
                        For i = 0 To n
                            ' One line per pattern, in the order DSindex, L1, L2, SPindex.
                            s = s & Me.LoadingPatterns(i).DSindex & DIVS & Me.LoadingPatterns(i).L1 & DIVS & Me.LoadingPatterns(i).L2 & DIVS & Me.LoadingPatterns(i).SPindex & vbCrLf
                        Next
                    End If
                End If

            End If
            If (MyVER >= 11.008) Then s = s & Me.VerticalSpacingOption & DIVS & Me.VerticalSpacingUser & vbCrLf


            If (MyVER >= 12.43) Then

                s = s & Me.WalerSectionType & vbCrLf
                n = -1
                If (Not Me.HYDcomponents Is Nothing) Then
                    n = Me.HYDcomponents.Count - 1
                End If
                s = s & n & vbCrLf
                If (n >= 0) Then
                    For i = 0 To n
                        ' Each component writes its own text using the same version and separator.
                        s += Me.HYDcomponents(i).ToString(MyVER, DIVS)
                    Next
                End If
            End If


            If (MyVER >= 12.45) Then s = s & Me.LpinOffsetEnd & DIVS & Me.LpinOffsetStart & vbCrLf

            If (MyVER >= 12.51) Then s = s & Me.EndJointUseMainType & vbCrLf
            If (MyVER >= 12.55) Then s = s & Me.IsCapBeam & vbCrLf
            If (MyVER >= 12.62) Then
                ' Unlike the earlier lists, this writes the count itself, so an empty list writes
                ' 0.
                s = s & Me.MC_L.Count & vbCrLf
                If (Me.MC_L.Count > 0) Then
                    For i = 0 To MC_L.Count - 1
                        s = s & Me.MC_L(i) & vbCrLf
                    Next
                End If


            End If

            If (MyVER >= 17.03) Then s = s & Me.FrictionReductionMode & DIVS & Me.deltaInterface & vbCrLf
            If (MyVER >= 17.07) Then s = s & Me.LoadAnalysisMode & vbCrLf
            If (MyVER >= 17.12) Then
                s = s & Me.ConnectToBracingLine & vbCrLf

                ' An empty tag is replaced on the object itself before writing, so the tag line is
                ' never blank.
                If (Me.ConnectedBracingLineTag = "") Then Me.ConnectedBracingLineTag = " "
                s = s & Me.ConnectedBracingLineTag & vbCrLf
                s = s & D3_NodeToString(X_START, DIVS)
                s = s & D3_NodeToString(X_END, DIVS)
            End If

            If (MyVER >= 17.15) Then
                ' Same replacement for Tag, done only when the version includes this line.
                If (Tag = "") Then Tag = " "
                s = s & Tag & vbCrLf
            End If

            If (MyVER >= 17.18) Then s = s & Me.UseCustomAngle & DIVS & Me.CustomAngle & vbCrLf

            If (MyVER >= 17.2) Then s = s & Me.ConnectionTypeToStartWaler & DIVS & Me.ConnectionTypeToEndWaler & vbCrLf

            If (MyVER >= 20.06) Then s = s & Me.StartFixPointType & DIVS & Me.EndFixPointType & vbCrLf


            Return s


        End Function
        ''' <summary>
        ''' Walks the given nodes and assigns each recognised element's text to the matching field
        ''' of hs through implicit conversion to that field's type. Unrecognised names are ignored,
        ''' and fields without a matching element keep their current values.
        ''' </summary>
        Public Shared Sub ReadWaleLoadingPatternXML(ByRef wn As XmlNodeList, ByRef hs As WaleLoadingPattern)
            Dim WP1 As XmlNode

            For Each WP1 In wn
                Select Case WP1.LocalName
                    Case "DSindex"

                        hs.DSindex = WP1.InnerText
                    Case "SPindex"
                        hs.SPindex = WP1.InnerText
                    Case "L1"

                        hs.L1 = WP1.InnerText
                    Case "L2"

                        hs.L2 = WP1.InnerText

                End Select


            Next

        End Sub
    End Class
End Module
