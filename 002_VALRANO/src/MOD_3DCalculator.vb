' Runs the 3D frame analysis of a braced excavation and holds the two flags that steer its axial
' waler loads. Analyze first resets struts and anchors, then analyzes every waler over all stages
' and computes anchor loads on bracing lines. Next it passes strut and anchor end forces into the
' walers as axial loads, optionally carries unbalanced axial load along chains of connected
' walers, and reanalyzes re-entrant corners. Last come the strut, waler, anchor and steel
' connection checks, each reading results that the earlier steps wrote into the shared project
' object P3. The flags are saved and loaded as delimited text or XML, and the other helpers count
' stages, test stage activity, explode items, optimize sections and round excavation sizes up to
' whole wall-section widths.
Option Strict Off
Option Explicit On
Imports System.Math
Imports System.Xml
Module MOD_3DCalculator

    ''' <summary>
    ''' Returns True when DX or DY is not a whole multiple of the wall-section width used by wall
    ''' Windex of DS, and puts the rounded-up sizes in DXrec and DYrec. For sheet piles the width is
    ''' twice Sheet.b times ConvDX, and for steel tubes it is S. Example with width 1.2 and DX 10:
    ''' NbayX = Int(8.33) = 8, and 8 x 1.2 = 9.6 &lt; 10, so DXrec = 9.6 + 1.2 = 10.8 and the result
    ''' is True. With DX 9.6, 9.6 is not below 9.6, so DXrec stays 9.6. Any other wall type leaves
    ''' WallSectionSuitable False, and the result is False.
    ''' </summary>
    Function DifferentRectExcSizeProposed(ByRef DX As Double, ByRef DY As Double, ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef Windex As Integer,
                                ByRef DXrec As Double, ByRef DYrec As Double, ByRef P3 As MOD_3D_Project.Project3D_Deep) As Boolean
        DifferentRectExcSizeProposed = False
        Dim MyWallindex As Integer = DS.MyWallIndex(Windex)
        Dim Mywslength As Double, WallSectionSuitable As Boolean
        Select Case P3.WallSections(MyWallindex).WallType
            Case E_WallType.Sheetpile
                Mywslength = P3.WallSections(MyWallindex).Sheet.b * 2 * P3.GeneralInfo.ConvDX
                WallSectionSuitable = True
            Case E_WallType.SteelTube
                Mywslength = P3.WallSections(MyWallindex).S
                WallSectionSuitable = True
        End Select

        ' Defaults the outputs to the input sizes, so a caller gets the unchanged sizes when no
        ' change is proposed or the wall type is not handled.
        DXrec = DX : DYrec = DY
        If WallSectionSuitable Then
            Dim NbayX As Integer = Int(DX / Mywslength), NbayY As Integer = Int(DY / Mywslength)
            ' Both sides are rounded to 2 decimals, so floating noise such as 9.6000000001 against
            ' 9.6 does not add a bay. The rounded-up size is then kept to 3 decimals.
            If Round(NbayX * Mywslength, 2) < Round(DX, 2) Then
                DXrec = NbayX * Mywslength + Mywslength
                DXrec = Round(DXrec, 3)
                DifferentRectExcSizeProposed = True
            End If
            If Round(NbayY * Mywslength, 2) < Round(DY, 2) Then
                DYrec = NbayY * Mywslength + Mywslength
                DYrec = Round(DYrec, 3)
                DifferentRectExcSizeProposed = True
            End If
        End If
    End Function

    Public Class Calculator3D
        ''' <summary>
        ''' Writes the two flags, separated by DIVS and ended by a newline, only for format version
        ''' 17.25 or later; older versions get an empty string. FromString must read them back in
        ''' this same order.
        ''' </summary>
        Shared Function SaveToString(ByRef MyVER As Double, ByRef DIVS As String) As String
            SaveToString = ""
            If MyVER >= 17.25 Then SaveToString = CStr(UseMaximumAxialLoadsForWalers) + DIVS + CStr(RedistributeUnbalancedAxialWalerLoads) + vbNewLine
        End Function
        ''' <summary>
        ''' Reads the two flags in the order SaveToString wrote them: the first up to DIVS and the
        ''' second up to the newline, both from position n in e. The returned text becomes Boolean
        ''' by implicit conversion, because Option Strict is Off. Files older than 17.25 carry no
        ''' flags, so the field defaults False and True are restored instead.
        ''' </summary>
        Shared Sub FromString(ByRef e As String, ByRef MyVER As Double, ByRef DIVS As String, ByRef n As Integer)
            If MyVER >= 17.25 Then
                UseMaximumAxialLoadsForWalers = GetTextToCharNew(e, n, DIVS)
                RedistributeUnbalancedAxialWalerLoads = GetTextToCharNew(e, n, vbNewLine)
            Else
                UseMaximumAxialLoadsForWalers = False
                RedistributeUnbalancedAxialWalerLoads = True
            End If
        End Sub
        ''' <summary>
        ''' Writes one element named GENNAME with an ID attribute and a child element for each flag.
        ''' The child names must match the names ReadXML looks for.
        ''' </summary>
        Shared Sub WriteToXML(ByRef wn As XmlWriter, ByRef GENNAME As String, ByRef ID As String)
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", ID)
            wn.WriteElementString("UseMaximumAxialLoadsForWalers", CStr(UseMaximumAxialLoadsForWalers))
            wn.WriteElementString("RedistributeUnbalancedAxialWalerLoads", CStr(RedistributeUnbalancedAxialWalerLoads))
            wn.WriteEndElement() 'Calculator3D
        End Sub
        ''' <summary>
        ''' Expects the child nodes of the element that WriteToXML wrote. Unknown names are ignored,
        ''' and a missing name leaves that flag at its current value. CBool parses the
        ''' "True"/"False" text that CStr produced.
        ''' </summary>
        Shared Sub ReadXML(ByRef wn As XmlNodeList)
            For Each itm As XmlNode In wn
                Select Case itm.LocalName
                    Case "UseMaximumAxialLoadsForWalers" : UseMaximumAxialLoadsForWalers = CBool(itm.InnerText)
                    Case "RedistributeUnbalancedAxialWalerLoads" : RedistributeUnbalancedAxialWalerLoads = CBool(itm.InnerText)
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Passed to PassStrutAnchorLoads as PassSameLoadsAtEnds whenever Analyze or the re-entrant
        ''' corner pass hands strut and anchor loads to walers.
        ''' </summary>
        Public Shared UseMaximumAxialLoadsForWalers As Boolean = False
        ''' <summary>
        ''' When True, Analyze carries unbalanced axial waler loads across connected walers after
        ''' the per-waler axial loads are computed.
        ''' </summary>
        Public Shared RedistributeUnbalancedAxialWalerLoads As Boolean = True
        ''' <summary>
        ''' Full frame analysis whose step order matters, because each step reads results from the
        ''' one before it. The calculated flag and the maximum support reaction are cleared first,
        ''' so a run that exits early never leaves old results marked valid. It stops when the frame
        ''' module is disabled or any required 2D design section is not yet calculated, and the
        ''' messages are suppressed in silent mode.
        ''' </summary>
        Sub Analyze(ByRef DS() As MOD_DesignSectionClass.DesignSection, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            P3.Frame3DisCalculated = False
            P3.FmaxSupports = 0
            If EnableFrame3Dcalcs = False Then
                If RunInSilentMode = False Then MsgBox("Frame analysis module is not enabled. Please purchase module from Northwind Geotechnical Inc. to activate this feature.",, MyProgName + ":  Module not activated")
                Exit Sub
            End If
            If RequiredDScalculated(DS, P3.WallPerimeters) = False Then
                If RunInSilentMode = False Then MsgBox("Frame analysis cannot be performed because 2D design sections are not analyzed. Complete the 2D sections analysis first.",, MyProgName + ":  Warning")
                Exit Sub
            End If
            ' Supports are reset before the walers are analyzed, so their result arrays are sized
            ' to the stage count and their free lengths are current.
            ResetStruts(P3.Struts3D, P3)
            ResetAnchors(P3.Anchors3D, P3)
            ' AnalyzeWales also sets Frame3DisCalculated, so from here on OptimizeFrame treats the
            ' frame as analyzed.
            AnalyzeWales(DS, P3)
            AnalyzeAnchorsOnBracingLines(P3.Anchors3D, P3.WallPerimeters, P3.WaleSegments, P3.Struts3D, P3.NODES, DS, P3)
            Dim IWSEC0z As Integer
            ' Strut and anchor end forces must be passed on before CalculateWalerAxialLoads, which
            ' takes the walers' axial loads from these supports.
            PassStrutAnchorLoads(P3.Struts3D, P3.Anchors3D, UseMaximumAxialLoadsForWalers)
            CalculateWalerAxialLoads(P3.WaleSegments, P3.Struts3D, P3.Anchors3D, P3)
            RedistributeAxialUnbalancedLoadAllStagesSetMax(P3.WaleSegments, P3.NODES, P3.NODES_VAR, P3.WallPerimeters)
            AnalyzeReEntrantCornersAllStages(P3.WaleSegments, P3.NODES, P3.NODES_VAR, P3.WallPerimeters, P3)
            ' Waler checks use the design section of the first perimeter, with its index clamped
            ' into DS bounds. With no perimeters the index stays 0.
            If P3.WallPerimeters.Count > 0 Then IWSEC0z = P3.WallPerimeters(0).DS_Index
            IWSEC0z = Max(Min(IWSEC0z, DS.GetUpperBound(0)), 0)
            CalculateStressChecksOnStruts(P3.Struts3D, P3.WaleSegments, DS, P3.WallPerimeters, P3)
            CalculateStressChecksOnWalers(P3.WaleSegments, DS(IWSEC0z), P3)

            CalculateStressChecksOnAnchors(P3.Anchors3D, P3)

            MOD_SteelConnectionDeep.SteelConnectionDeepCalculator.PerformCalculationsForAllStages(P3)
            ' Stores the largest support reaction over all struts and anchors once every check has
            ' run.
            P3.FmaxSupports = ProjectPlanDraw.DrawPlan_MaxSupportReaction(P3.Struts3D, P3.Anchors3D)

        End Sub

        ''' <summary>
        ''' Analyzes each waler over all its stages, passing its list index so it can find itself
        ''' among the other segments. The calculated flag is set even when there are no walers.
        ''' </summary>
        Private Sub AnalyzeWales(ByRef DS() As MOD_DesignSectionClass.DesignSection, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            If P3.WaleSegments Is Nothing = False Then
                For i As Integer = 0 To P3.WaleSegments.Count - 1
                    P3.WaleSegments(i).AnalyzeWalerAllStages(DS, i, P3)
                Next
            End If
            P3.Frame3DisCalculated = True
        End Sub

        ''' <summary>
        ''' Returns True only when every design section that the perimeters reference, including
        ''' custom-segment sections, is calculated. It returns False at the first one that is not,
        ''' and an empty reference list gives True.
        ''' </summary>
        Public Function RequiredDScalculated(ByRef DS() As MOD_DesignSectionClass.DesignSection, ByRef WPL As List(Of WallPerimeter)) As Boolean
            RequiredDScalculated = False
            Dim iREQDS As New List(Of Integer)
            iREQDS = ListDS(WPL)
            For Each i In iREQDS
                If DS(i).IsCalculated = False Then Exit Function
            Next
            RequiredDScalculated = True
        End Function
        ''' <summary>
        ''' Collects each perimeter's design-section index plus the index of every segment that uses
        ''' a custom section, then removes duplicates. Example: perimeters with DS 0 and 0 and one
        ''' custom segment with DS 2 give {0, 2}.
        ''' </summary>
        Public Function ListDS(ByRef WPL As List(Of WallPerimeter)) As List(Of Integer)
            ListDS = New List(Of Integer)
            For Each WP In WPL
                ListDS.Add(WP.DS_Index)
                For Each SEG In WP.SEGS
                    If SEG.UseCustomDS Then ListDS.Add(SEG.DSindex)
                Next
            Next
            ListRemoveDuplicates(ListDS)
        End Function
        ''' <summary>
        ''' Sizes each strut's results to the last stage index of the strut or of either attached
        ''' waler, whichever is largest. Exceptions from a bad waler index are swallowed, so the
        ''' strut's own stage count is used instead. The net free length is then recomputed from the
        ''' current nodes and walers.
        ''' </summary>
        Private Sub ResetStruts(ByRef S3 As List(Of Strut3DD), ByRef P3 As MOD_3D_Project.Project3D_Deep)
            If S3 Is Nothing Then Exit Sub
            Dim iST6z As Integer
            For i = 0 To S3.Count - 1
                iST6z = S3(i).IsActive.GetUpperBound(0)
                Try
                    If S3(i).UseWaleN1 Then iST6z = Max(iST6z, P3.WaleSegments(S3(i).WL1_Index).IsActive.GetUpperBound(0))
                Catch ex As Exception
                End Try
                Try
                    If S3(i).UseWaleN2 Then iST6z = Max(iST6z, P3.WaleSegments(S3(i).WL2_Index).IsActive.GetUpperBound(0))
                Catch ex As Exception
                End Try
                S3(i).Reset_Support_Results(iST6z)
                S3(i).MySupport.Lfree = S3(i).Return_NetLength(P3.NODES, P3.GeneralInfo, 0, 0, False, P3.WaleSegments, P3)
            Next
        End Sub

        ''' <summary>
        ''' Clears each anchor's results, sized to the anchor's own last stage index.
        ''' </summary>
        Private Sub ResetAnchors(ByRef S3 As List(Of Anchor3D), ByRef P3 As MOD_3D_Project.Project3D_Deep)
            If S3 Is Nothing Then Exit Sub
            Dim iST6z As Integer
            For i = 0 To S3.Count - 1
                iST6z = S3(i).IsActive.GetUpperBound(0)
                S3(i).ResetResults(iST6z, P3)
            Next
        End Sub
        ''' <summary>
        ''' Makes every strut and anchor publish its axial force and max/min values for the later
        ''' waler steps. PassSameLoadsAtEnds reaches struts only.
        ''' </summary>
        Public Sub PassStrutAnchorLoads(ByRef S3 As List(Of Strut3DD), ByRef A3 As List(Of Anchor3D), Optional ByVal PassSameLoadsAtEnds As Boolean = False)
            If S3 IsNot Nothing Then
                For i = 0 To S3.Count - 1
                    S3(i).Pass_Fx_AndMaxMinVals(PassSameLoadsAtEnds)
                Next
            End If
            If A3 IsNot Nothing Then
                For i = 0 To A3.Count - 1
                    A3(i).Pass_Fx_AndMaxMinVals()
                Next
            End If
        End Sub


        ''' <summary>
        ''' Runs in two passes: every waler's axial loads are computed first, and only then does
        ''' each waler pick its governing axial stage. The max stage is therefore chosen after loads
        ''' from connected walers are in place.
        ''' </summary>
        Private Sub CalculateWalerAxialLoads(ByRef W3 As List(Of WaleSegment), ByRef S3 As List(Of Strut3DD), ByRef A3 As List(Of Anchor3D), ByRef P3 As MOD_3D_Project.Project3D_Deep)
            If W3 IsNot Nothing Then
                For i = 0 To W3.Count - 1
                    CalculateWalerAxialLoads(W3(i), S3, i, W3, A3, P3)
                Next
                For i = 0 To W3.Count - 1
                    W3(i).SetMaxAxialStage()
                Next
            End If
        End Sub

        ''' <summary>
        ''' Runs only when RedistributeUnbalancedAxialWalerLoads is set. The max axial stage is
        ''' picked again because redistribution changes the waler loads.
        ''' </summary>
        Private Sub RedistributeAxialUnbalancedLoadAllStagesSetMax(ByRef W3 As List(Of WaleSegment), ByRef NN() As NODE, ByRef NV() As NODE_VAR, ByRef WP As List(Of WallPerimeter))
            If RedistributeUnbalancedAxialWalerLoads Then
                RedistributeAxialUnbalancedLoadAllStages(W3, NN, NV, WP)
                For i = 0 To W3.Count - 1
                    W3(i).SetMaxAxialStage()
                Next
            End If
        End Sub
        ''' <summary>
        ''' For each stage where the waler is active, takes axial load from struts, then anchors,
        ''' then connected walers, and balances the total. In friction mode 2, a separate pass
        ''' afterwards reduces axial load for shear along the waler, but only after all stages are
        ''' balanced.
        ''' </summary>
        Private Sub CalculateWalerAxialLoads(ByRef W3 As WaleSegment, ByRef S3 As List(Of Strut3DD), ByRef MyIndex As Integer, ByRef W33 As List(Of WaleSegment), ByRef A3 As List(Of Anchor3D), ByRef P3 As MOD_3D_Project.Project3D_Deep)
            If W3 Is Nothing Then Exit Sub

            Dim MyN2 As Integer
            For MyN2 = 0 To W3.IsActive.GetUpperBound(0)
                If W3.IsActive(MyN2) Then

                    W3.PassAxialLoadFromStruts(MyN2, S3, MyIndex, P3)
                    W3.PassAxialLoadFromAnchors(MyN2, A3, MyIndex, P3)

                    W3.PassAxialLoadFromConnectedWalers(MyN2, W33, MyIndex, P3)
                    W3.BalanceOutAxial(MyN2)

                End If
            Next
            If W3.FrictionReductionMode = 2 Then
                For MyN3 = 0 To W3.IsActive.GetUpperBound(0)
                    If W3.IsActive(MyN3) Then W3.ReduceAxialForShearAlongWaler(MyN3)
                Next
            End If
        End Sub
        ''' <summary>
        ''' Checks each strut against the design section of the perimeter that owns its first waler.
        ''' Struts without a first waler are skipped.
        ''' </summary>
        Private Sub CalculateStressChecksOnStruts(ByRef S3 As List(Of Strut3DD), ByRef W3 As List(Of WaleSegment), DS() As MOD_DesignSectionClass.DesignSection, ByRef WP As List(Of WallPerimeter), ByRef P3 As MOD_3D_Project.Project3D_Deep)
            If S3 Is Nothing Then Exit Sub
            Dim iWSEC1z As Integer = 0
            For iST = 0 To S3.Count - 1
                iWSEC1z = 0
                If S3(iST).UseWaleN1 Then
                    iWSEC1z = WP(W3(S3(iST).WL1_Index).WP_Index).DS_Index
                    S3(iST).PerformStructuralChecks(DS(iWSEC1z), iST, P3)
                End If
            Next
        End Sub
        ''' <summary>
        ''' Runs capacity checks on every waler with its list index and the single design section
        ''' chosen by Analyze.
        ''' </summary>
        Private Sub CalculateStressChecksOnWalers(ByRef W3 As List(Of WaleSegment), ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            If W3 IsNot Nothing Then
                For i = 0 To W3.Count - 1
                    W3(i).PerformCapacityChecks(i, DS, P3)
                Next
            End If
        End Sub
        ''' <summary>
        ''' Runs structural checks on every anchor, passing its list index.
        ''' </summary>
        Private Sub CalculateStressChecksOnAnchors(ByRef A3 As List(Of Anchor3D), ByRef P3 As MOD_3D_Project.Project3D_Deep)
            If A3 IsNot Nothing Then
                For i = 0 To A3.Count - 1
                    A3(i).PerformStructuralChecks(i, P3)
                Next
            End If
        End Sub
        ''' <summary>
        ''' Returns the largest IsActive upper bound over walers, anchors, struts and perimeters,
        ''' which is the last stage index rather than a count. Example: walers ending at index 3 and
        ''' struts at 5 give 5. It returns 0 when every list is Nothing or empty.
        ''' </summary>
        Public Function NumberOfStages(ByRef W As List(Of WaleSegment), ByRef A3 As List(Of Anchor3D), ByRef S3 As List(Of Strut3DD), ByRef WP As List(Of WallPerimeter)) As Integer
            If W IsNot Nothing Then
                For i = 0 To W.Count - 1
                    NumberOfStages = Max(NumberOfStages, W(i).IsActive.GetUpperBound(0))
                Next
            End If
            If A3 IsNot Nothing Then
                For i = 0 To A3.Count - 1
                    NumberOfStages = Max(NumberOfStages, A3(i).IsActive.GetUpperBound(0))
                Next
            End If
            If S3 IsNot Nothing Then
                For i = 0 To S3.Count - 1
                    NumberOfStages = Max(NumberOfStages, S3(i).IsActive.GetUpperBound(0))
                Next
            End If
            If WP IsNot Nothing Then
                For i = 0 To WP.Count - 1
                    NumberOfStages = Max(NumberOfStages, WP(i).IsActive.GetUpperBound(0))
                Next
            End If
        End Function
        ''' <summary>
        ''' Returns True at the first match and False when nothing matches. The stage index is
        ''' clamped to each item's last entry, so shorter arrays use their final stage. With
        ''' OptShowAll, any active item matches. Otherwise only a waler active at this stage with Z
        ''' within 0.5 of ZL counts, reached directly or through an active anchor or strut attached
        ''' to it.
        ''' </summary>
        Public Function ItemIsActive(ByRef MyN As Integer, ByRef W As List(Of WaleSegment), ByRef A3 As List(Of Anchor3D), ByRef S3 As List(Of Strut3DD),
                    ByRef OptShowAll As Boolean, ByRef ZL As Double) As Boolean
            ItemIsActive = True
            Dim iWSEC1z As Integer
            If OptShowAll Then
                If W IsNot Nothing Then
                    For i = 0 To W.Count - 1
                        iWSEC1z = Min(MyN, W(i).IsActive.GetUpperBound(0))
                        If W(i).IsActive(iWSEC1z) Then Exit Function
                    Next
                End If
                If A3 IsNot Nothing Then
                    For i = 0 To A3.Count - 1
                        iWSEC1z = Min(MyN, A3(i).IsActive.GetUpperBound(0))
                        If A3(i).IsActive(iWSEC1z) Then Exit Function
                    Next
                End If
                If S3 IsNot Nothing Then
                    For i = 0 To S3.Count - 1
                        iWSEC1z = Min(MyN, S3(i).IsActive.GetUpperBound(0))
                        If S3(i).IsActive(iWSEC1z) Then Exit Function
                    Next
                End If
            Else
                Dim MyZTOLZ As Double = 0.5
                If W IsNot Nothing Then
                    For i = 0 To W.Count - 1
                        iWSEC1z = Min(MyN, W(i).IsActive.GetUpperBound(0))
                        If W(i).IsActive(iWSEC1z) Then
                            If VAL_IsWithinTolerance(W(i).Z, ZL, 0.5) Then Exit Function
                        End If
                    Next
                End If
                If A3 IsNot Nothing Then
                    For i = 0 To A3.Count - 1
                        iWSEC1z = Min(MyN, A3(i).IsActive.GetUpperBound(0))
                        ' Anchors count only through their first waler, and only when that waler
                        ' is active at the clamped stage and lies at the requested elevation.
                        If A3(i).IsActive(iWSEC1z) And A3(i).UseWale1() Then
                            If W(A3(i).WS_Index1).IsActive(Min(MyN, W(A3(i).WS_Index1).IsActive.GetUpperBound(0))) Then If VAL_IsWithinTolerance(W(A3(i).WS_Index1).Z, ZL, 0.5) Then Exit Function
                        End If
                    Next
                End If
                If S3 IsNot Nothing Then
                    For iST = 0 To S3.Count - 1
                        iWSEC1z = Min(MyN, S3(iST).IsActive.GetUpperBound(0))
                        If S3(iST).IsActive(iWSEC1z) Then
                            ' A strut can match through either end's waler, each tested at its own
                            ' clamped stage.
                            If S3(iST).UseWaleN1 Then
                                If W(S3(iST).WL1_Index).IsActive(Min(MyN, W(S3(iST).WL1_Index).IsActive.GetUpperBound(0))) Then If VAL_IsWithinTolerance(W(S3(iST).WL1_Index).Z, ZL, 0.5) Then Exit Function
                            End If
                            If S3(iST).UseWaleN2 Then
                                If W(S3(iST).WL2_Index).IsActive(Min(MyN, W(S3(iST).WL2_Index).IsActive.GetUpperBound(0))) Then If VAL_IsWithinTolerance(W(S3(iST).WL2_Index).Z, ZL, 0.5) Then Exit Function
                            End If

                        End If
                    Next
                End If
            End If
            ItemIsActive = False
        End Function

        ''' <summary>
        ''' Calls Explode_All on the whole waler list through a throwaway WaleSegment instance, and
        ''' on the struts through the shared Strut3DD method using the project's strut sections.
        ''' </summary>
        Sub ExplodeItems(ByRef W As List(Of WaleSegment), ByRef S3 As List(Of Strut3DD), ByRef P3 As MOD_3D_Project.Project3D_Deep)
            If W IsNot Nothing Then
                Dim Winstance As New WaleSegment(False, Nothing)
                Winstance.Explode_All(W, P3.WaleSections)
            End If
            If S3 IsNot Nothing Then
                Strut3DD.Explode_All(S3, P3.Struts, P3)
            End If
        End Sub
        ''' <summary>
        ''' Explodes walers at the elevations in ELS, using a throwaway instance as ExplodeItems
        ''' does.
        ''' </summary>
        Sub ExplodeItemsByLevel(ByRef W As List(Of WaleSegment), ByRef S3 As List(Of Strut3DD), ByRef ELS() As Double, ByRef WaleSections() As WaleSection)
            If W IsNot Nothing Then
                Dim Winstance As New WaleSegment(False, Nothing)
                Winstance.Exlode_ByElevations(W, ELS, WaleSections)
            End If
        End Sub

        ''' <summary>
        ''' Uses the design section of the first perimeter, index 0 if WallPerimeters is Nothing,
        ''' then regenerates all steel connections so they match the new sections.
        ''' </summary>
        Sub OptimizeFrame(ByRef W As List(Of WaleSegment), ByRef S3 As List(Of Strut3DD), ByRef WLS() As WaleSection, ByRef ST3() As Strut, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            Dim IWSEC0z As Integer = 0
            If P3.WallPerimeters Is Nothing = False Then IWSEC0z = P3.WallPerimeters(0).DS_Index
            OptimizeFrame(W, S3, WLS, ST3, P3.DesignSections(IWSEC0z), P3)
            MOD_SteelConnectionInstance.SteelConnectionGenerator.RegenAll(False, P3)
        End Sub
        ''' <summary>
        ''' Warns but still proceeds when the frame is not analyzed. For normal walers and for all
        ''' struts it records the section name before and after optimization, as "nBeams x section"
        ''' for multiple beams, and reports old and new names in a message box.
        ''' </summary>
        Sub OptimizeFrame(ByRef W As List(Of WaleSegment), ByRef S3 As List(Of Strut3DD), ByRef WLS() As WaleSection, ByRef ST3() As Strut, ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            If P3.Frame3DisCalculated = False Then MsgBox("Frame analysis has not been performed. Optimization is not possible",, MyProgName + ":  Warning")
            If W Is Nothing = False Then
                If W.Count > 0 Then
                    Dim w2 As New WaleSegment(False, 0, P3)
                    Dim ListOS(W.Count - 1) As String
                    Dim ListOptimized(W.Count - 1) As String
                    Dim iOS(W.Count - 1) As Boolean
                    For i = 0 To W.Count - 1
                        If W(i).WalerSectionType = WaleSectionType.Normal Then
                            ListOS(i) = WLS(W(i).WL_Index).BM.Section
                            If WLS(W(i).WL_Index).UseMultipleBeams Then ListOS(i) = WLS(W(i).WL_Index).nBeams & "x" & WLS(W(i).WL_Index).BM.Section
                        End If
                    Next
                    ' Every waler is optimized in one call, with the reduction data of design
                    ' section 0 and the given design section.
                    w2.OptimizeWalers(W, WLS, P3.DesignSections(0).DEEP_RED, DS, P3)
                    For i = 0 To W.Count - 1
                        If W(i).WalerSectionType = WaleSectionType.Normal Then
                            ListOptimized(i) = WLS(W(i).WL_Index).BM.Section
                            If WLS(W(i).WL_Index).UseMultipleBeams Then ListOptimized(i) = WLS(W(i).WL_Index).nBeams & "x" & WLS(W(i).WL_Index).BM.Section
                        End If
                    Next
                    Dim MyList(W.Count - 1) As String
                    Dim MyMsg As String
                    For i = 0 To W.Count - 1
                        If W(i).WalerSectionType = WaleSectionType.Normal Then
                            MyList(i) = "Waler: " & W(i).Name & " original section: " & ListOS(i) & ", optimized section: " & ListOptimized(i)
                            MyMsg = MyMsg & MyList(i) + vbNewLine
                        Else
                            MyList(i) = "Waler: " & W(i).Name & " is hydraulic waler, cannot be optimized"
                        End If
                    Next
                    MsgBox(MyMsg,, MyProgName + ":  Waler Optimization")
                End If
            End If
            If S3 Is Nothing = False Then
                If S3.Count > 0 Then
                    Dim ListOS(S3.Count - 1) As String
                    Dim ListOptimized(S3.Count - 1) As String
                    For i = 0 To S3.Count - 1
                        ListOS(i) = ST3(S3(i).SP_Index).BM.Section
                    Next
                    ' Struts are optimized in one shared call. The before and after names are read
                    ' through each strut's SP_Index, so struts sharing a section show the same
                    ' result.
                    Strut3DD.OptimizeAllStruts(S3, ST3, P3.DesignSections(0).DEEP_RED, DS, P3)
                    For i = 0 To S3.Count - 1
                        ListOptimized(i) = ST3(S3(i).SP_Index).BM.Section
                    Next
                    Dim MyList(S3.Count - 1) As String
                    Dim MyMsg As String
                    For i = 0 To S3.Count - 1
                        MyList(i) = "Strut: " & S3(i).Name & " original section: " & ListOS(i) & ", optimized section: " & ListOptimized(i)
                        MyMsg = MyMsg & MyList(i) + vbNewLine
                    Next
                    MsgBox(MyMsg,, MyProgName + ":  Strut Optimization")
                End If
            End If
        End Sub
        ''' <summary>
        ''' For each anchor tied to a bracing line at its start, computes its load at every stage up
        ''' to its last stage index. An empty list exits at once.
        ''' </summary>
        Public Sub AnalyzeAnchorsOnBracingLines(ByRef A3 As List(Of Anchor3D), ByRef WP As List(Of WallPerimeter), ByRef WS As List(Of WaleSegment), ByRef S3 As List(Of Strut3DD), ByRef NN() As NODE, ByRef DS() As MOD_DesignSectionClass.DesignSection, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            If A3.Count = 0 Then Exit Sub
            For i = 0 To A3.Count - 1
                If A3(i).Name = "A155" Then i = i
                If A3(i).ConnectToBracingLineStart Then
                    For MyN As Integer = 0 To A3(i).IsActive.GetUpperBound(0)
                        AnalyzeAnch3DOnBracingLine(MyN, A3(i), A3, WP, WS, S3, NN, DS, P3)
                    Next
                End If
            Next
        End Sub

        ''' <summary>
        ''' Clamps the stage to the anchor's range and, when the anchor is active, stores its load
        ''' on the bracing line as that stage's axial force. If no bracing line matches the tag, the
        ''' stored value is left unchanged.
        ''' </summary>
        Public Sub AnalyzeAnch3DOnBracingLine(ByRef MyN1 As Integer, ByRef Anch3D As Anchor3D, ByRef A3 As List(Of Anchor3D), ByRef WP As List(Of WallPerimeter), ByRef WS As List(Of WaleSegment), ByRef S3 As List(Of Strut3DD), ByRef NN() As NODE, ByRef DS() As MOD_DesignSectionClass.DesignSection, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            Dim MyN As Integer = Min(MyN1, Anch3D.IsActive.GetUpperBound(0))
            If Anch3D.IsActive(MyN) Then
                Dim BRL As BracingLine3D = Anch3D.GetBracingLineByTag(Anch3D.ConnectBracingLineTagStart, WP)
                If BRL IsNot Nothing Then
                    Anch3D.MySupport.FxST(MyN) = Anch3D.AnchorsLoadOnBracingLine(MyN, A3, BRL, NN, WP, WS, S3, DS, P3)
                End If
            End If
        End Sub
        ''' <summary>
        ''' Does nothing with two or fewer walers. The first pass reanalyzes each active stage of
        ''' each waler at any re-entrant corner. If any corner was found, strut and anchor loads are
        ''' passed again, and a second pass redistributes axial load at corner edges back to the
        ''' walers. The second pass's return values are not used.
        ''' </summary>
        Public Sub AnalyzeReEntrantCornersAllStages(ByRef W As List(Of WaleSegment), ByRef NN() As NODE, ByRef NV() As NODE_VAR, ByRef WP As List(Of WallPerimeter), ByRef P3 As MOD_3D_Project.Project3D_Deep)
            If W.Count <= 2 Then Exit Sub
            Dim Smth As Boolean, AnySmth As Boolean = False
            Dim MyN2 As Integer, iWSEC0z As Integer, iWSEC1z As Integer
            For i = 0 To W.Count - 1
                iWSEC0z = W(i).IsActive.GetUpperBound(0)
                For iST = 0 To iWSEC0z
                    If W(i).IsActive(iST) Then
                        Smth = AnalyzeReEntrantCorners(W(i), i, W, iST, NN, NV, WP, P3)
                        If Smth Then AnySmth = True
                    End If
                Next
            Next
            If AnySmth Then
                PassStrutAnchorLoads(P3.Struts3D, P3.Anchors3D, UseMaximumAxialLoadsForWalers)
                For i = 0 To W.Count - 1
                    iWSEC0z = W(i).IsActive.GetUpperBound(0)
                    For iST = 0 To iWSEC0z
                        If W(i).IsActive(iST) Then
                            Smth = AnalyzeReEntrantCornersPassbackAxialLoadsToWalers(W(i), i, W, iST, NN, NV, WP, P3)
                        End If
                    Next
                Next
            End If
        End Sub

        ''' <summary>
        ''' Returns False at once when both ends connect to other walers (index &gt;= 0) and neither
        ''' end is loaded from a previous waler. Otherwise it checks each end whose waler index is
        ''' -3 or that is loaded from a previous waler, finds the matching waler there, and keeps it
        ''' if the two form a re-entrant corner.
        ''' </summary>
        Public Function AnalyzeReEntrantCorners(ByRef WSEG As WaleSegment, ByRef WSEG_Index As Integer, ByRef W As List(Of WaleSegment), ByRef MyN1 As Integer,
                                        ByRef NN() As NODE, ByRef NV() As NODE_VAR, ByRef WP As List(Of WallPerimeter), ByRef P3 As MOD_3D_Project.Project3D_Deep) As Boolean
            AnalyzeReEntrantCorners = False
            If WSEG.EndConnectionIsLoadedFromPreviousWaler = False And WSEG.StartConnectionIsLoadedFromPreviousWaler = False Then
                If WSEG.EndWalerIndex >= 0 And WSEG.StartWalerIndex >= 0 Then Exit Function
            End If

            'not initialized, not entrant
            Dim iWList As New List(Of Integer)
            Dim WElist As New List(Of Boolean)
            Dim StrtList As New List(Of Boolean)
            Dim List2 As New List(Of Integer)

            If WSEG.EndWalerIndex = -3 Or WSEG.EndConnectionIsLoadedFromPreviousWaler Then
                'Check if last seg is entrant
                Dim EndSeg As Boolean, iEndSeg As Integer, ParallelEndSeg As Integer
                iEndSeg = WSEG.FindMatchingWaleIndex(W, False, NN, NV, WP, EndSeg, MyN1)
                If iEndSeg >= 0 Then
                    If WSEG.WallSegmentFormsReentrantCorner(W(iEndSeg), NN, NV, WP, P3, ParallelEndSeg) Then
                        iWList.Add(iEndSeg)
                        WElist.Add(EndSeg)
                        StrtList.Add(False)
                        List2.Add(ParallelEndSeg)
                    End If
                End If
            End If

            If WSEG.StartWalerIndex = -3 Or WSEG.StartConnectionIsLoadedFromPreviousWaler Then
                'First seg
                Dim StartSeg As Boolean, iStartSeg As Integer, ParallelStartSeg As Integer
                iStartSeg = WSEG.FindMatchingWaleIndex(W, True, NN, NV, WP, StartSeg, MyN1)
                If iStartSeg >= 0 Then
                    If WSEG.WallSegmentFormsReentrantCorner(W(iStartSeg), NN, NV, WP, P3, ParallelStartSeg) Then
                        iWList.Add(iStartSeg)
                        WElist.Add(StartSeg)
                        StrtList.Add(True)
                        List2.Add(ParallelStartSeg)
                    End If
                End If
            End If

            ' The parallel lists hold one entry per corner found, with the start/end flag telling
            ' ReAnalyzeEntrantWale which end is affected. True means at least one corner was
            ' reanalyzed.
            If List2.Count > 0 Then
                WSEG.ReAnalyzeEntrantWale(MyN1, WSEG_Index, W, iWList, List2, StrtList, P3)
                AnalyzeReEntrantCorners = True
            Else
                AnalyzeReEntrantCorners = False
            End If
        End Function
        ''' <summary>
        ''' Same corner search as AnalyzeReEntrantCorners, but it considers only ends whose waler
        ''' index is -3 and ignores the previous-waler flags. Each corner found has its axial load
        ''' redistributed from the matching strut at that edge.
        ''' </summary>
        Public Function AnalyzeReEntrantCornersPassbackAxialLoadsToWalers(ByRef WSEG As WaleSegment, ByRef WSEG_Index As Integer, ByRef W As List(Of WaleSegment), ByRef MyN1 As Integer,
                                        ByRef NN() As NODE, ByRef NV() As NODE_VAR, ByRef WP As List(Of WallPerimeter), ByRef P3 As MOD_3D_Project.Project3D_Deep) As Boolean
            AnalyzeReEntrantCornersPassbackAxialLoadsToWalers = False
            If WSEG.EndWalerIndex >= 0 And WSEG.StartWalerIndex >= 0 Then Exit Function
            'not initialized, not entrant
            Dim iWList As New List(Of Integer)
            Dim WElist As New List(Of Boolean)
            Dim StrtList As New List(Of Boolean)
            Dim List2 As New List(Of Integer)
            If WSEG.EndWalerIndex = -3 Then
                'Check if last seg is entrant
                Dim EndSeg As Boolean, iEndSeg As Integer, ParallelEndSeg As Integer
                iEndSeg = WSEG.FindMatchingWaleIndex(W, False, NN, NV, WP, EndSeg, MyN1)
                If iEndSeg >= 0 Then
                    If WSEG.WallSegmentFormsReentrantCorner(W(iEndSeg), NN, NV, WP, P3, ParallelEndSeg) Then
                        iWList.Add(iEndSeg)
                        WElist.Add(EndSeg)
                        StrtList.Add(False)
                        List2.Add(ParallelEndSeg)
                    End If
                End If
            End If

            If WSEG.StartWalerIndex = -3 Then
                Dim StartSeg As Boolean, iStartSeg As Integer, ParallelStartSeg As Integer
                iStartSeg = WSEG.FindMatchingWaleIndex(W, True, NN, NV, WP, StartSeg, MyN1)
                If iStartSeg >= 0 Then
                    If WSEG.WallSegmentFormsReentrantCorner(W(iStartSeg), NN, NV, WP, P3, ParallelStartSeg) Then
                        iWList.Add(iStartSeg)
                        WElist.Add(StartSeg)
                        StrtList.Add(True)
                        List2.Add(ParallelStartSeg)
                    End If
                End If
            End If
            If List2.Count > 0 Then
                WSEG.RedistributeAxialLoadFromMatchingStrutAtEdge(MyN1, WSEG_Index, W, iWList, List2, StrtList, P3)
                Return True
            Else
                Return False
            End If
        End Function
        ''' <summary>
        ''' One record per waler for the redistribution path: its largest axial edge force, whether
        ''' that force is at the start, and the waler index.
        ''' </summary>
        Public Class WaleLoadAxialPathPT
            Public Pmax As Double, LookFromStartB As Boolean, iW As Integer
            Public Sub CopyTo(ByRef W2 As WaleLoadAxialPathPT)
                W2.Pmax = Pmax
                W2.LookFromStartB = LookFromStartB
                W2.iW = iW
            End Sub
            ''' <summary>
            ''' Swaps contents through a temporary copy, so the sort exchanges values between list
            ''' slots rather than moving objects.
            ''' </summary>
            Public Sub SwitchValuesWith(ByRef W2 As WaleLoadAxialPathPT)
                Dim MyPT As New WaleLoadAxialPathPT
                Me.CopyTo(MyPT)
                W2.CopyTo(Me)
                MyPT.CopyTo(W2)
            End Sub

        End Class
        ''' <summary>
        ''' Needs at least two walers, then redistributes for every stage from 0 to the largest
        ''' last-stage index among them.
        ''' </summary>
        Public Sub RedistributeAxialUnbalancedLoadAllStages(ByRef W As List(Of WaleSegment), ByRef NN() As NODE, ByRef NV() As NODE_VAR, ByRef WP As List(Of WallPerimeter))
            If W Is Nothing Then Exit Sub
            If W.Count <= 1 Then Exit Sub
            Dim ZST As Integer
            For i = 0 To W.Count - 1
                ZST = Max(ZST, W(i).IsActive.GetUpperBound(0))
            Next
            For MyN As Integer = 0 To ZST
                RedistributeAxialUnbalancedLoad(MyN, W, NN, NV, WP)
            Next
        End Sub

        ''' <summary>
        ''' Splits the walers active at this stage into connected groups and redistributes inside
        ''' each group of more than one. The first remaining waler is always removed, so the loop
        ''' ends even when it has no connections. Example: active {0,1,2,3} with 0 connected to 1
        ''' and 2 removes that group, then 3 is handled alone.
        ''' </summary>
        Public Sub RedistributeAxialUnbalancedLoad(ByRef MyN1 As Integer, ByRef W As List(Of WaleSegment), ByRef NN() As NODE, ByRef NV() As NODE_VAR, ByRef WP As List(Of WallPerimeter))
            Dim i As Integer
            Dim iWL As New List(Of Integer)
            iWL = WaleSegment.ListOfActiveWales(W, MyN1)
            If iWL Is Nothing Then Exit Sub
            If iWL.Count <= 1 Then Exit Sub
            i = 0
            While iWL.Count > 0


                Dim ListOFConnectedWales As New List(Of Integer)

                Dim MyIndex As Integer = iWL(0)



                ListOFConnectedWales = W(iWL(0)).ListOfConnectedWales(iWL(0), W, MyN1, True)
                If ListOFConnectedWales IsNot Nothing Then
                    If ListOFConnectedWales.Count > 1 Then

                        RedistributeUnbalancedAxialLoadsOnConnectedWalers(ListOFConnectedWales, MyN1, W, NN, NV, WP)


                        For ii As Integer = 0 To ListOFConnectedWales.Count - 1
                            iWL.Remove(ListOFConnectedWales(ii))
                        Next
                    End If
                End If
                iWL.Remove(MyIndex)
            End While

        End Sub


        ''' <summary>
        ''' Builds one record per waler in the group and sorts them by Pmax from high to low.
        ''' Starting from the highest, it follows the chain of walers connected at the end carrying
        ''' that force, passing axial load from each waler to the next along the path. It then drops
        ''' every waler on the path and starts again from the highest remaining record; a record
        ''' with no connected walers is simply dropped.
        ''' </summary>
        Public Sub RedistributeUnbalancedAxialLoadsOnConnectedWalers(ByRef iW1 As List(Of Integer), ByRef MyN1 As Integer, ByRef W As List(Of WaleSegment),
                                     ByRef NN() As NODE, ByRef NV() As NODE_VAR, ByRef WP As List(Of WallPerimeter))

            Dim iWS As New List(Of Integer)

            iWS.AddRange(iW1)

            Dim MN6 As Integer = iW1.Count - 1

            Dim WLann As New List(Of Calculator3D.WaleLoadAxialPathPT)
            'Get Axial Loads at end of each beam. 
            Dim Psum As Double
            For i = 0 To MN6
                Dim WLT As New Calculator3D.WaleLoadAxialPathPT
                WLT.iW = iW1(i)
                WLT.Pmax = W(iW1(i)).ReturnMaxAxialEdgeForce(MyN1)
                WLT.LookFromStartB = W(iW1(i)).MaxAxialEdgeForceIsOnStart(MyN1)
                WLann.Add(WLT)
            Next
            Psum = 0
            ' Exchange sort, descending. Example: Pmax [5, 9, 7] becomes [9, 5, 7] after slot 0,
            ' then [9, 7, 5] after slot 1.
            For i = 0 To MN6 - 1
                For ii As Integer = i + 1 To MN6
                    If WLann(i).Pmax < WLann(ii).Pmax Then
                        WLann(i).SwitchValuesWith(WLann(ii))
                    End If
                Next
            Next
            'Follow the path from highest axial to lower axial
            Dim Wstart As New WaleSegment(False, Nothing)
            Dim ICIX As Integer = 0
            While WLann.Count > 0
                Dim ListOFConnectedWales As New List(Of Integer)
                ListOFConnectedWales = Wstart.ListOfConnectedWalesFrom(WLann(ICIX).iW, WLann(ICIX).LookFromStartB, W, MyN1, 1.413716694115407, NN, NV, WP)
                Dim iP = WLann(ICIX).iW
                If ListOFConnectedWales.Count >= 1 Then
                    For i = 0 To ListOFConnectedWales.Count - 1
                        ' Load moves one link at a time: iP passes to the next waler, which then
                        ' becomes the source for the following link.
                        W(iP).PassWalerAxialLoadToAdjacentWaler(W(ListOFConnectedWales(i)), MyN1, NN, NV, WP, True)
                        iP = ListOFConnectedWales(i)
                    Next
                    RemoveWaleLoadAxialPathPTfromList(WLann(ICIX).iW, WLann)
                    For ii As Integer = 0 To ListOFConnectedWales.Count - 1
                        RemoveWaleLoadAxialPathPTfromList(ListOFConnectedWales(ii), WLann)
                    Next
                    'count of Walerloads may be reduced, if we reach the last waler, we are done
                    If WLann.Count = 0 Then Exit Sub
                    'If at the end of one pass we reach the last waler, then we are done
                    ICIX = 0
                Else
                    RemoveWaleLoadAxialPathPTfromList(WLann(ICIX).iW, WLann)
                End If
            End While

        End Sub
        ''' <summary>
        ''' Removes every record with waler index iWL. Walking backward keeps RemoveAt from skipping
        ''' the entry after a removed one.
        ''' </summary>
        Private Sub RemoveWaleLoadAxialPathPTfromList(ByRef iWL As Integer, ByRef PT As List(Of Calculator3D.WaleLoadAxialPathPT))
            If PT.Count = 0 Then Exit Sub
            For i = PT.Count - 1 To 0 Step -1
                If PT(i).iW = iWL Then
                    PT.RemoveAt(i)
                    If PT.Count = 0 Then Exit Sub
                End If
            Next
        End Sub

        ''' <summary>
        ''' Picks a section for each strut from the available list, using the design section of its
        ''' first waler's perimeter with automatic selection. An exception on one strut is
        ''' swallowed, so the rest are still optimized. Struts without a first waler are skipped.
        ''' </summary>
        Public Sub OptimizeStrutsFromExistingSections(ByRef S3 As List(Of Strut3DD), ByRef W3 As List(Of WaleSegment), DS() As MOD_DesignSectionClass.DesignSection, ByRef WP As List(Of WallPerimeter), ByRef P3 As MOD_3D_Project.Project3D_Deep)
            If S3 Is Nothing Then Exit Sub
            Dim iWSEC1z As Integer = 0
            For iST = 0 To S3.Count - 1
                iWSEC1z = 0
                If S3(iST).UseWaleN1 Then
                    iWSEC1z = WP(W3(S3(iST).WL1_Index).WP_Index).DS_Index
                    Try
                        S3(iST).OptimizeFromAvailableSectionList(P3.Struts, iST, DS(iWSEC1z), True, MOD_SteelConnectionInstance.EnableSteelConnections, P3, 1)
                    Catch ex As Exception
                    End Try

                End If
            Next
        End Sub

        ''' <summary>
        ''' Single-strut form of OptimizeStrutsFromExistingSections that lets the caller turn off
        ''' automatic selection. Exceptions are not caught here, and nothing happens without a first
        ''' waler.
        ''' </summary>
        Public Sub OptimizeStrutFromExistingSections(ByRef S3 As Strut3DD, ByRef W3 As List(Of WaleSegment), DS() As MOD_DesignSectionClass.DesignSection, ByRef WP As List(Of WallPerimeter),
                                                     ByRef MyIndx As Integer, ByRef P3 As MOD_3D_Project.Project3D_Deep, Optional ByVal AutoSelectB As Boolean = True)
            Dim iWSEC1z As Integer = 0
            If S3.UseWaleN1 Then
                iWSEC1z = WP(W3(S3.WL1_Index).WP_Index).DS_Index
                S3.OptimizeFromAvailableSectionList(P3.Struts, MyIndx, DS(iWSEC1z), AutoSelectB, MOD_SteelConnectionInstance.EnableSteelConnections, P3, 1)
            End If
        End Sub
        ''' <summary>
        ''' Picks a waler section from the project's waler section list, passing all design sections
        ''' rather than one.
        ''' </summary>
        Public Sub OptimizeWalerFromExistingSections(ByRef W3 As WaleSegment, ByRef MyIndx As Integer, ByVal AutoSelectB As Boolean, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            W3.OptimizeFromAvailableSectionList(P3.WaleSections, MyIndx, P3.DesignSections, AutoSelectB, P3, 1)
        End Sub

    End Class
End Module
