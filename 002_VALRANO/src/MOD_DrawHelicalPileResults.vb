' Draws computed pile results on a GDI+ canvas: soil reaction, moment, shear, displacement, axial
' and side-shear diagrams laid beside each pile, stress-ratio colouring of the shaft,
' capacity-versus-depth and load-settlement graphs, axial reaction arrows and a depth-capacity
' text table. The entry routines pick the piles and stage MyN, then pass each pile's
' HelicalPileResults to a per-pile routine. That routine sizes every diagram from the ReturnMaxMin
' helpers and hands value arrays to Draw_Along_Points, which builds the outline path and can label
' extremes through PlotValuesLocalMaximaMin. Consecutive diagrams of one pile share a running
' offset in model units. Colours, pens, visibility flags, fonts and transparency come from shared
' globals such as DrawResultsSettings, DrawMyResults, the Show_ flags and MyFontSmall, which must
' be set before any call.
Option Strict Off
Option Explicit On
Imports System.Math

''' <summary>
''' Holds only the DrawHelicalPileResults class, whose routines are all Shared, so callers use them
''' without an instance and all state passes through parameters or module-level globals.
''' </summary>
Module MOD_DrawHelicalPileResults
    'MODULE TO DRAW DETAILED RESULTS

    ''DRAW PILE FORCE DIAGRAMS
    Public Class DrawHelicalPileResults

        ''' <summary>
        ''' Entry point for pile-type support elements of a design section at stage MyN. It draws
        ''' nothing until both the section and stage MyN of Staging(0) are marked calculated, then
        ''' draws every element whose Type is SupportElement.Type_Pile through
        ''' Draw_AnalysisResults_SupportElement. Every pile uses GR(0).MyGR for axis matching, so GR
        ''' needs at least one entry. The optional scale arguments are forwarded as given.
        ''' </summary>
        Public Shared Sub Draw_SupportElement_Pile(ByRef MyI As ProjectInformation, ByRef g As Drawing.Graphics, ByRef MyN As Integer, ByRef MyDrawResults() As Boolean, ByRef MyG As GraphSetting,
                                    ByRef MyXo As Integer, ByRef MyYo As Integer, ByRef Width1 As Double, ByRef OffX As Double, ByRef DS As DesignSection, ByRef GR As List(Of GraphSettingArrays), ByRef AxType() As Integer, ByRef yMIND3D As Double, ByRef yMAX3D As Double, Optional SCLMOMENT As Double = 0, Optional SCLSHEAR As Double = 0, Optional SCLDISP As Double = 0)

            If DS.IsCalculated = False Then Exit Sub
            ' S(MyN) must exist in Staging(0) for this test to be evaluated at all.
            If DS.Staging(0).S(MyN).IsCalculated = False Then Exit Sub

            Dim drawLoadScale As Boolean

            ' Non-pile support elements are skipped, so a section that mixes element types draws
            ' only its piles here.
            For i As Integer = 0 To DS.SupportElements.Count - 1
                If DS.SupportElements(i).Type = SupportElement.Type_Pile Then
                    Draw_AnalysisResults_SupportElement(MyI, g, MyN, MyDrawResults, MyG, MyXo, MyYo, Width1, OffX, DS.SupportElements(i).MyPile.Pile, DS.SupportElements(i).MyRes, GR(0).MyGR, AxType, SCLMOMENT,
                                                       SCLSHEAR, SCLDISP)
                End If
            Next

            If MyDrawResults(13) = True And drawLoadScale = True Then
                Dim RX As Double
                RX = DetermineLoadDrawingScale(DS, MyN, MyG)
            End If

        End Sub

        ''' <summary>
        ''' Draws the selected result diagrams for one pile at stage MyN, placed one after another
        ''' along the pile normal. Each enabled MyDrawResults flag (0 soil reaction, 8 moment, 9
        ''' shear, 10 displacement, 28 axial, 44 and 48 side shear and Su or c) gets its own scale
        ''' that fits the diagram's value range into Width1 pixels. The local DS carries the running
        ''' offset in model units, so each diagram starts beyond the one before. A non-zero
        ''' SCLMOMENT fixes the moment scale so several piles can be drawn at one moment scale.
        ''' </summary>
        Public Shared Sub Draw_AnalysisResults_SupportElement(ByRef MyI As ProjectInformation, ByRef g As Drawing.Graphics, ByRef MyN As Integer, ByRef MyDrawResults() As Boolean, ByRef MyG As GraphSetting,
                                                       ByRef MyXo As Integer, ByRef MyYo As Integer, ByRef Width1 As Double, ByRef OffX As Double, ByRef SP As Helical_Pile, ByRef RES As HelicalPileResults, ByRef MyGR() As GraphSetting, ByRef AxType() As Integer, Optional SCLMOMENT As Double = 0, Optional SCLSHEAR As Double = 0, Optional SCLDISP As Double = 0)

            ' Scales are pixels per result unit. The fitted ones are -Width1 divided by the value
            ' range, so the whole range of one diagram spans Width1 pixels.
            Dim SCLMom, SCLDX, SCLPX As Double

            ' Gap inserted ahead of the next diagram: zero before the first one, then 20 pixels
            ' expressed in model units as 20 / ScaleX once any diagram has been drawn.
            Dim sPenWidth As Double = 0.0

            ' DS here is a Double holding the running offset in model units, not a DesignSection;
            ' it starts at 0. Each R*min and R*max pair is filled by a ReturnMaxMin helper.
            Dim RYmax, RYmin, DS, RMmax, RMmin, RVmax, RVmin As Double
            Dim RDXmax, RDXmin, RPmax, RPmin, tfMax, tfMin, ResetZero As Double
            ' Set to 1 once the soil-reaction, moment, displacement or axial diagram has been
            ' drawn. Later diagrams multiply their leading shift by it, so a diagram that comes
            ' first is not pushed out by its own maximum.
            Dim numberOfDrawnLoadPiles As Integer = 0

            ' Stress-ratio colouring is painted before the diagrams, so the diagrams drawn
            ' afterwards lie over it; combined and moment ratios share one routine, the shear
            ' ratio uses its own.
            If Show_Ratio_Combined = True Or Show_Ratio_Moment = True Then
                Draw_StressRatioOnPile(g, MyN, SP, RES, MyG, MyXo, MyYo, MyFontSmall, MyI)
            End If

            If Show_Ratio_Shear = True Then
                Draw_StressRatioOnPileShear(g, MyN, SP, RES, MyG, MyXo, MyYo, MyFontSmall, MyI)
            End If

            ' Flag 25 writes the GEO and STR note block under the last stress point: XC and YC
            ' convert that point's X and Z to pixels, and 5 extra pixels push the text below it.
            If MyDrawResults(25) = True Then
                'draw ratio notes
                Dim indexMax As Integer
                Dim XC, YC As Integer
                ' The last index of Z is used to read X as well, so X must be at least as long as
                ' Z.
                indexMax = RES.StressPoints(MyN).Z.GetUpperBound(0)
                XC = MyXo + (RES.StressPoints(MyN).X(indexMax) - MyG.Xmin) * MyG.ScaleX
                YC = MyYo + (MyG.Ymax - RES.StressPoints(MyN).Z(indexMax)) * MyG.ScaleY + 5
                Draw_StressRatioGEONotes(g, RES, MyN, SP, XC, YC, MyFontSmall, System.Drawing.Brushes.Black, MyI)
            End If

            ' Flag 0 draws the lateral soil reaction diagram first, at the starting offset.
            If MyDrawResults(0) = True Then 'LATERAL SOIL REACTIONS
                'EVALUATE MINIMUM AND MAXIMUM FORCE
                ReturnMaxMinHreact(MyN, RYmin, RYmax, RES.StressPoints(MyN))
                'evaluate scale
                If (RYmax - RYmin) <> 0 Then
                    ' Worked scale: reactions from -20 to 30 with Width1 = 100 give SCLPX = -100 /
                    ' 50 = -2 pixels per unit. A zero range falls back to -1 so the division never
                    ' sees zero.
                    SCLPX = -Width1 / (RYmax - RYmin)
                Else
                    SCLPX = -1
                End If
                'draw force/moment/shear along the pile
                Draw_Pile_LateralSoilReactions(g, MyN, RES.StressPoints(MyN), MyG, SCLPX, MyXo, MyYo, DrawResultsSettings(0).MyFillBrush, DS, MyI)
                'UPDATE OFFSET FOR NEXT DIAGRAM

                DS = DS - System.Math.Abs(RYmin) * SCLPX / MyG.ScaleX + sPenWidth
                ' The line before advanced DS past the negative lobe: with RYmin = -20 and SCLPX =
                ' -2 it moved 40 pixels, divided by ScaleX to turn pixels back into model units.
                ' The 20-pixel gap set here is added before the next diagram.
                sPenWidth = 20.0# / MyG.ScaleX

                numberOfDrawnLoadPiles = 1
            End If

            ' Flag 8 draws bending moments, with optional capacity outlines on the same scale.
            If MyDrawResults(8) = True Then 'MOMENTS
                'EVALUATE MINIMUM AND MAXIMUM MOMENT
                ReturnMaxMinMoment(MyN, RMmin, RMmax, RES.StressPoints(MyN), Show_CapacityM)

                'evaluate scale
                If (RMmax - RMmin) <> 0 Then
                    ' Example: moments from -15 to 45 with Width1 = 120 give SCLMom = -120 / 60 =
                    ' -2 pixels per unit.
                    SCLMom = -Width1 / (RMmax - RMmin)
                Else
                    SCLMom = -1
                End If

                ' A caller-supplied SCLMOMENT replaces the fitted scale with its negated value,
                ' keeping the sign convention of the fitted scales.
                If SCLMOMENT <> 0 Then SCLMom = -SCLMOMENT

                'UPDATED Jan 14, 2013 to fix problem with plots extending beyond Width1
                If MyDrawResults(0) = True Then DS = DS + System.Math.Abs(RMmax * SCLMom / MyG.ScaleX)

                'draw force/moment/shear along the pile
                Draw_Pile_Moments(g, MyN, RES.StressPoints(MyN), MyG, SCLMom, MyXo, MyYo, DrawResultsSettings(8).MyFillBrush, DS, MyI)

                ' Capacity outlines reuse SCLMom and DS, so they line up with the moment diagram;
                ' ReturnMaxMinMoment has already widened the range to McapR and -|McapL| when
                ' Show_CapacityM is on, which keeps them inside Width1.
                If Show_CapacityM Then
                    Draw_PileCap_Moment(g, MyN, RES.StressPoints(MyN), MyG, SCLMom, MyXo, MyYo, Brushes.Red, DS, MyI)
                End If

                ' Advance past the negative lobe: with a negative scale, RMmin = -15 and SCLMom =
                ' -2 add 30 pixels, converted to model units by ScaleX.
                DS = DS + RMmin * SCLMom / MyG.ScaleX
                sPenWidth = 20.0# / MyG.ScaleX
                numberOfDrawnLoadPiles = 1
            End If

            ' Flag 9 draws shear, optionally with capacity lines.
            If MyDrawResults(9) = True Then 'SHEARS
                ReturnMaxMinShear(MyN, RVmin, RVmax, RES.StressPoints(MyN))
                If Show_CapacityV = True Then
                    ' With capacity shown, the range is widened to plus and minus VcapTOP of the
                    ' first PYpileRES entry, which are the values of the capacity lines drawn by
                    ' Draw_Pile_Shears.
                    RVmax = Math.Max(RES.StressPoints(MyN).PYpileRES(0).VcapTOP, RVmax)
                    RVmin = Math.Min(-RES.StressPoints(MyN).PYpileRES(0).VcapTOP, RVmin)
                End If
                'evaluate scale
                If (RVmax - RVmin) <> 0 Then
                    ' SCLShear here is the optional SCLSHEAR parameter, because Visual Basic names
                    ' ignore case; the computed scale replaces whatever value the caller passed.
                    SCLShear = -Width1 / (RVmax - RVmin)
                Else
                    SCLShear = -1
                End If

                ' Leading shift: when an earlier diagram set numberOfDrawnLoadPiles to 1, DS moves
                ' by |RVmax| times the scale so the positive lobe clears it, plus the pen gap. For
                ' example RVmax = 10 with SCLShear = -3 moves 30 pixels. For a first diagram only
                ' the gap, still zero, is added.
                DS += (-numberOfDrawnLoadPiles) * Math.Abs(RVmax) * SCLShear / MyG.ScaleX + sPenWidth
                'draw force/moment/shear along the pile
                Draw_Pile_Shears(g, MyN, RES.StressPoints(MyN), MyG, SCLShear, MyXo, MyYo, DrawResultsSettings(9).MyFillBrush, DS, MyI)

                ' Advance past the negative lobe before the next diagram; the shear block leaves
                ' numberOfDrawnLoadPiles as it was.
                DS += RVmin * SCLShear / MyG.ScaleX

                sPenWidth = 20.0# / MyG.ScaleX
            End If

            ' Flag 10 draws lateral displacement.
            If MyDrawResults(10) = True Then 'LATERAL DISPLACEMENTS
                'evaluate minimum and Maximum displacement
                ReturnMaxMinDX(MyN, RDXmin, RDXmax, RES.StressPoints(MyN))

                ' When graph settings are supplied, the range is widened to cover every companion
                ' axis whose AxType is AxisTypes.DispX, so the diagram matches the extent shown on
                ' that graph. AxType and MyGR are read at the same index, so MyGR needs at least
                ' as many entries as AxType.
                If MyGR Is Nothing = False Then
                    For i As Integer = 0 To AxType.GetUpperBound(0)
                        If AxType(i) = AxisTypes.DispX Then
                            Dim Dindex As Integer
                            Dindex = i
                            RDXmax = System.Math.Max(RDXmax, MyGR(i).Xmax)
                            RDXmin = System.Math.Min(RDXmin, MyGR(i).Xmin)
                        End If
                    Next i
                End If

                'evaluate scale
                If (RDXmax - RDXmin) <> 0 Then
                    SCLDX = -Width1 / (RDXmax - RDXmin)
                Else
                    ' A zero displacement range falls back to +1, unlike the -1 used for forces
                    ' and moments.
                    SCLDX = 1
                End If

                ' Same leading shift as the shear diagram, using the largest displacement.
                DS += -numberOfDrawnLoadPiles * Math.Abs(RDXmax) * SCLDX / MyG.ScaleX + sPenWidth

                'draw force/moment/shear along the pile
                Draw_Pile_LateralDisplacements(g, MyN, RES.StressPoints(MyN), MyG, SCLDX, MyXo, MyYo, DrawResultsSettings(10).MyFillBrush, DS, MyI)
                ' Advance past the negative lobe of the displacement diagram.
                DS += RDXmin * SCLDX / MyG.ScaleX

                sPenWidth = 20.0# / MyG.ScaleX
                numberOfDrawnLoadPiles = 1
            End If

            ' Flag 28 draws axial load distribution; flag 37 also adds the axial capacity to the
            ' range and to the drawing.
            If MyDrawResults(28) = True Then  'LATERAL PILE GROUP REACTIONS           'LATERAL PILE GROUP REACTIONS In X
                'evaluate minimum and Maximum
                ReturnMaxMinP(MyN, RPmin, RPmax, RES.StressPoints(MyN), MyDrawResults(37))
                ' Widens the range to any companion axis of type AxisTypes.Pgroup, read at the
                ' same index in MyGR.
                If MyGR Is Nothing = False Then
                    For i As Integer = 0 To AxType.GetUpperBound(0)
                        If AxType(i) = AxisTypes.Pgroup Then
                            Dim Dindex As Integer
                            Dindex = i
                            RPmax = System.Math.Max(RPmax, MyGR(i).Xmax)
                            RPmin = System.Math.Min(RPmin, MyGR(i).Xmin)
                        End If
                    Next i
                End If

                'evaluate scale
                If (RPmax - RPmin) <> 0 Then
                    SCLPX = -Width1 / (RPmax - RPmin)
                Else
                    ' A zero range falls back to +1, as for displacement.
                    SCLPX = 1
                End If

                ' Leading shift by the largest axial force, as for shear.
                DS += (-numberOfDrawnLoadPiles) * Math.Abs(RPmax) * SCLPX / MyG.ScaleX + sPenWidth

                'draw force/moment/shear along the pile
                Draw_Pile_AxialLoadDistribution(g, MyN, RES.StressPoints(MyN), MyG, SCLPX, MyXo, MyYo, DrawResultsSettings(42).MyFillBrush, DS, MyDrawResults(37), MyI)
                ' No trailing advance by RPmin follows this diagram, so only the pen gap separates
                ' it from the next one.
                sPenWidth = 20.0# / MyG.ScaleX
                numberOfDrawnLoadPiles = 1
            End If

            ' Flags 44 (unfactored side shear) and 48 (Su or c) share one scale and one offset.
            If (MyDrawResults(44) = True Or MyDrawResults(48) = True) Then
                'evaluate minimum and Maximum Unfactored Side Shear in X
                If (MyDrawResults(44) = True) Then ReturnMaxMinSideShear(MyN, tfMin, tfMax, RES.StressPoints(MyN))
                ' tfMin and tfMax start at zero, so when only flag 48 is set the Su or c range is
                ' merged with 0.
                If (MyDrawResults(48) = True) Then
                    'find min and max c if Su exists
                    Dim tfMinSu, tfMaxSu As Double
                    ReturnMaxMinSuOrC(MyN, tfMinSu, tfMaxSu, RES.StressPoints(MyN))
                    tfMin = System.Math.Min(tfMin, tfMinSu)
                    tfMax = System.Math.Max(tfMax, tfMaxSu)
                End If
                ' Adds 25 % headroom to the maximum: shaft friction from 0 to 40 gives tfMax = 50,
                ' and Width1 = 100 then gives ResetZero = 100 / 50 = 2 pixels per unit.
                tfMax = tfMax * 1.25

                'evaluate SCLM
                If tfMax - tfMin <> 0 Then
                    ' ResetZero is positive, unlike the fitted scales above, so positive values
                    ' here plot to the opposite side of the normal from positive values drawn with
                    ' a negative scale.
                    ResetZero = Width1 / (tfMax - tfMin)
                Else
                    ResetZero = 1
                End If

                ' Both diagrams are drawn at this same DS and scale, so Su or c and side shear
                ' overlay each other.
                DS += sPenWidth

                'draw su-or-c
                If MyDrawResults(48) = True Then Draw_Pile_SuOrC(g, MyN, RES.StressPoints(MyN), MyG, ResetZero, MyXo, MyYo, DrawResultsSettings(48).MyFillBrush, DS, MyI)

                'draw unfactored side shear
                If MyDrawResults(44) = True Then Draw_Pile_SideShear(g, MyN, RES.StressPoints(MyN), MyG, ResetZero, MyXo, MyYo, DrawResultsSettings(44).MyFillBrush, DS, MyI)

                ' Advances by the full fitted span, which is Width1 pixels whenever the range is
                ' non-zero, converted to model units.
                DS += Math.Abs(tfMax - tfMin) * ResetZero / MyG.ScaleX
                sPenWidth = 20.0# / MyG.ScaleX

            End If
        End Sub


        ''' <summary>
        ''' Entry point for retaining-wall piles. For each wall index from 0 through
        ''' GetNumberOfWalls inclusive that uses an RT wall and is active in stage MyN, it draws the
        ''' pile diagrams through the overload below with that wall's own GraphSettingArrays. When
        ''' flag 13 is set and at least one wall was drawn, one load scale is computed over all
        ''' those walls and axial reaction arrows are drawn with it, so arrow lengths compare across
        ''' walls.
        ''' </summary>
        Public Shared Sub DrawLateralAnalysisResultsRT_Wall(ByRef g As Drawing.Graphics, ByRef MyN As Integer, ByRef MyDrawResults() As Boolean, ByRef MyG As GraphSetting,
                                    ByRef MyXo As Integer, ByRef MyYo As Integer, ByRef Width1 As Double, ByRef OffX As Double, ByRef DS As DesignSection, ByRef GR As List(Of GraphSettingArrays), ByRef AxType() As Integer, ByRef yMIND3D As Double, ByRef yMAX3D As Double)

            If DS.IsCalculated = False Then Exit Sub
            If DS.Staging(0).S(MyN).IsCalculated = False Then Exit Sub

            ' Records whether any wall qualified; it gates the reaction-arrow pass.
            Dim drawLoadScale As Boolean

            For i As Integer = 0 To DS.GetNumberOfWalls
                If DS.UseRT_Wall(i) = True And DS.WallIsActive(MyN, i) = True Then
                    drawLoadScale = True
                    ' GR is indexed by wall, so it needs an entry for each wall index up to
                    ' GetNumberOfWalls.
                    DrawLateralAnalysisResultsRT_Wall(g, MyN, MyDrawResults, MyG, MyXo, MyYo, Width1, OffX, DS.Staging(i).RT_Wal, DS.Staging(i), GR(i).MyGR, AxType, yMIND3D, yMAX3D, DS.ProjectInfo)
                End If
            Next

            If MyDrawResults(13) = True And drawLoadScale = True Then
                Dim RX As Double
                RX = DetermineLoadDrawingScale(DS, MyN, MyG)
                ' The second loop repeats the same wall filter, so arrows appear only for walls
                ' whose diagrams were drawn.
                For i As Integer = 0 To DS.GetNumberOfWalls
                    If DS.UseRT_Wall(i) = True And DS.WallIsActive(MyN, i) = True Then
                        DrawAxialLoadReaction(g, MyN, MyG, MyXo, MyYo, DS.Staging(i).RT_Wal, DS.Staging(i), RX, yMIND3D, yMAX3D, DS.ProjectInfo)
                    End If
                Next
            End If

        End Sub


        ''' <summary>
        ''' Draws the diagrams for each pile of one RT wall. Only walls whose GeneralType is 2 and
        ''' whose base wall is active in stage MyN are handled. Among their piles only those with Y
        ''' between yMIND3D and yMAX3D inclusive are drawn. Pile i is paired with
        ''' R.MyResults.PileRES(i), so the pile list and the result list share indices.
        ''' </summary>
        Public Shared Sub DrawLateralAnalysisResultsRT_Wall(ByRef g As Drawing.Graphics, ByRef MyN As Integer, ByRef MyDrawResults() As Boolean, ByRef MyG As GraphSetting,
                                    ByRef MyXo As Integer, ByRef MyYo As Integer, ByRef Width1 As Double, ByRef OffX As Double, ByRef R As RT_Wall, ByRef S As StageHolder, ByRef MyGR() As GraphSetting, ByRef AxType() As Integer, ByRef yMIND3D As Double, ByRef yMAX3D As Double, ByRef MyI As ProjectInformation)

            If R.GeneralType <> 2 Then Exit Sub

            If S.S(MyN).BaseWallIsActive = False Then Exit Sub

            For i As Integer = 0 To R.Piles.Count - 1
                If R.Piles(i).Pile.Y >= yMIND3D And R.Piles(i).Pile.Y <= yMAX3D Then

                    DrawLateralAnalysisResults(g, MyN, MyDrawResults, MyG, MyXo, MyYo, Width1, OffX, R.Piles(i).Pile, R.MyResults.PileRES(i), MyGR, AxType, MyI)
                End If
            Next

        End Sub


        ''' <summary>
        ''' Same diagram sequence and offset bookkeeping as Draw_AnalysisResults_SupportElement, but
        ''' the moment, shear and displacement scales are always fitted to the data, with no caller
        ''' override; SCLShear is a local variable here.
        ''' </summary>
        Public Shared Sub DrawLateralAnalysisResults(ByRef g As Drawing.Graphics, ByRef MyN As Integer, ByRef MyDrawResults() As Boolean, ByRef MyG As GraphSetting,
                                                       ByRef MyXo As Integer, ByRef MyYo As Integer, ByRef Width1 As Double, ByRef OffX As Double, ByRef SP As Helical_Pile, ByRef RES As HelicalPileResults, ByRef MyGR() As GraphSetting, ByRef AxType() As Integer, ByRef MyI As ProjectInformation)

            Dim SCLMom, SCLShear, SCLDX, SCLPX As Double

            Dim sPenWidth As Double = 0.0

            Dim RYmax, RYmin, DS, RMmax, RMmin, RVmax, RVmin As Double
            Dim RDXmax, RDXmin, RPmax, RPmin, tfMax, tfMin, ResetZero As Double
            Dim numberOfDrawnLoadPiles As Integer = 0

            If Show_Ratio_Combined = True Or Show_Ratio_Moment = True Then
                Draw_StressRatioOnPile(g, MyN, SP, RES, MyG, MyXo, MyYo, MyFontSmall, MyI)
            End If

            If Show_Ratio_Shear = True Then
                Draw_StressRatioOnPileShear(g, MyN, SP, RES, MyG, MyXo, MyYo, MyFontSmall, MyI)
            End If

            If MyDrawResults(25) = True Then
                'draw ratio notes
                Dim indexMax As Integer
                Dim XC, YC As Integer
                indexMax = RES.StressPoints(MyN).Z.GetUpperBound(0)
                XC = MyXo + (RES.StressPoints(MyN).X(indexMax) - MyG.Xmin) * MyG.ScaleX
                YC = MyYo + (MyG.Ymax - RES.StressPoints(MyN).Z(indexMax)) * MyG.ScaleY + 5
                Draw_StressRatioGEONotes(g, RES, MyN, SP, XC, YC, MyFontSmall, System.Drawing.Brushes.Black, MyI)
            End If

            ' Soil reactions come first at offset 0; the scale is -Width1 over the reaction range,
            ' or -1 for a zero range.
            If MyDrawResults(0) = True Then 'LATERAL SOIL REACTIONS
                'EVALUATE MINIMUM AND MAXIMUM FORCE
                ReturnMaxMinHreact(MyN, RYmin, RYmax, RES.StressPoints(MyN))
                'evaluate scale
                If (RYmax - RYmin) <> 0 Then
                    SCLPX = -Width1 / (RYmax - RYmin)
                Else
                    SCLPX = -1
                End If
                'draw force/moment/shear along the pile
                Draw_Pile_LateralSoilReactions(g, MyN, RES.StressPoints(MyN), MyG, SCLPX, MyXo, MyYo, DrawResultsSettings(0).MyFillBrush, DS, MyI)
                'UPDATE OFFSET FOR NEXT DIAGRAM

                DS = DS - System.Math.Abs(RYmin) * SCLPX / MyG.ScaleX + sPenWidth
                ' 20 pixels in model units, added before the next diagram.
                sPenWidth = 20.0# / MyG.ScaleX

                numberOfDrawnLoadPiles = 1
            End If

            ' Moment diagram; when soil reactions were drawn, DS first moves past the positive
            ' moment lobe.
            If MyDrawResults(8) = True Then 'MOMENTS
                'EVALUATE MINIMUM AND MAXIMUM MOMENT
                ReturnMaxMinMoment(MyN, RMmin, RMmax, RES.StressPoints(MyN), Show_CapacityM)

                'evaluate scale
                If (RMmax - RMmin) <> 0 Then
                    SCLMom = -Width1 / (RMmax - RMmin)
                Else
                    SCLMom = -1
                End If

                'UPDATED Jan 14, 2013 to fix problem with plots extending beyond Width1
                If MyDrawResults(0) = True Then DS = DS + System.Math.Abs(RMmax * SCLMom / MyG.ScaleX)

                'draw force/moment/shear along the pile
                Draw_Pile_Moments(g, MyN, RES.StressPoints(MyN), MyG, SCLMom, MyXo, MyYo, DrawResultsSettings(8).MyFillBrush, DS, MyI)
                If Show_CapacityM Then
                    Draw_PileCap_Moment(g, MyN, RES.StressPoints(MyN), MyG, SCLMom, MyXo, MyYo, Brushes.Red, DS, MyI)
                End If
                ' Moves past the negative moment lobe; RMmin is never above zero, and the fitted
                ' scale is negative here, so DS grows.
                DS = DS + RMmin * SCLMom / MyG.ScaleX
                sPenWidth = 20.0# / MyG.ScaleX
                numberOfDrawnLoadPiles = 1
            End If

            If MyDrawResults(9) = True Then 'SHEARS
                ReturnMaxMinShear(MyN, RVmin, RVmax, RES.StressPoints(MyN))
                ' Capacity lines at plus and minus VcapTOP of the first entry widen the shear
                ' range so they stay inside Width1.
                If Show_CapacityV = True Then
                    RVmax = Math.Max(RES.StressPoints(MyN).PYpileRES(0).VcapTOP, RVmax)
                    RVmin = Math.Min(-RES.StressPoints(MyN).PYpileRES(0).VcapTOP, RVmin)
                End If
                'evaluate scale
                If (RVmax - RVmin) <> 0 Then
                    SCLShear = -Width1 / (RVmax - RVmin)
                Else
                    SCLShear = -1
                End If

                ' The leading shift applies only after a diagram has set numberOfDrawnLoadPiles;
                ' for a first diagram only the (zero) gap is added.
                DS += (-numberOfDrawnLoadPiles) * Math.Abs(RVmax) * SCLShear / MyG.ScaleX + sPenWidth
                'draw force/moment/shear along the pile
                Draw_Pile_Shears(g, MyN, RES.StressPoints(MyN), MyG, SCLShear, MyXo, MyYo, DrawResultsSettings(9).MyFillBrush, DS, MyI)

                DS += RVmin * SCLShear / MyG.ScaleX

                sPenWidth = 20.0# / MyG.ScaleX
            End If

            If MyDrawResults(10) = True Then 'LATERAL DISPLACEMENTS
                'evaluate minimum and Maximum displacement
                ReturnMaxMinDX(MyN, RDXmin, RDXmax, RES.StressPoints(MyN))

                ' Companion DispX axes widen the displacement range so it matches the graph beside
                ' the drawing.
                If MyGR Is Nothing = False Then
                    For i As Integer = 0 To AxType.GetUpperBound(0)
                        If AxType(i) = AxisTypes.DispX Then
                            Dim Dindex As Integer
                            Dindex = i
                            RDXmax = System.Math.Max(RDXmax, MyGR(i).Xmax)
                            RDXmin = System.Math.Min(RDXmin, MyGR(i).Xmin)
                        End If
                    Next i
                End If

                'evaluate scale
                If (RDXmax - RDXmin) <> 0 Then
                    SCLDX = -Width1 / (RDXmax - RDXmin)
                Else
                    SCLDX = 1
                End If

                DS += -numberOfDrawnLoadPiles * Math.Abs(RDXmax) * SCLDX / MyG.ScaleX + sPenWidth

                'draw force/moment/shear along the pile
                Draw_Pile_LateralDisplacements(g, MyN, RES.StressPoints(MyN), MyG, SCLDX, MyXo, MyYo, DrawResultsSettings(10).MyFillBrush, DS, MyI)
                DS += RDXmin * SCLDX / MyG.ScaleX

                sPenWidth = 20.0# / MyG.ScaleX
                numberOfDrawnLoadPiles = 1
            End If

            ' Axial distribution, with the capacity outline when flag 37 is set; only the pen gap
            ' follows it.
            If MyDrawResults(28) = True Then  'LATERAL PILE GROUP REACTIONS           'LATERAL PILE GROUP REACTIONS In X
                'evaluate minimum and Maximum
                ReturnMaxMinP(MyN, RPmin, RPmax, RES.StressPoints(MyN), MyDrawResults(37))
                If MyGR Is Nothing = False Then
                    For i As Integer = 0 To AxType.GetUpperBound(0)
                        If AxType(i) = AxisTypes.Pgroup Then
                            Dim Dindex As Integer
                            Dindex = i
                            RPmax = System.Math.Max(RPmax, MyGR(i).Xmax)
                            RPmin = System.Math.Min(RPmin, MyGR(i).Xmin)
                        End If
                    Next i
                End If

                'evaluate scale
                If (RPmax - RPmin) <> 0 Then
                    SCLPX = -Width1 / (RPmax - RPmin)
                Else
                    SCLPX = 1
                End If

                DS += (-numberOfDrawnLoadPiles) * Math.Abs(RPmax) * SCLPX / MyG.ScaleX + sPenWidth

                'draw force/moment/shear along the pile
                Draw_Pile_AxialLoadDistribution(g, MyN, RES.StressPoints(MyN), MyG, SCLPX, MyXo, MyYo, DrawResultsSettings(42).MyFillBrush, DS, MyDrawResults(37), MyI)
                sPenWidth = 20.0# / MyG.ScaleX
                numberOfDrawnLoadPiles = 1
            End If

            If (MyDrawResults(44) = True Or MyDrawResults(48) = True) Then
                'evaluate minimum and Maximum Unfactored Side Shear in X
                If (MyDrawResults(44) = True) Then ReturnMaxMinSideShear(MyN, tfMin, tfMax, RES.StressPoints(MyN))
                If (MyDrawResults(48) = True) Then
                    'find min and max c if Su exists
                    Dim tfMinSu, tfMaxSu As Double
                    ReturnMaxMinSuOrC(MyN, tfMinSu, tfMaxSu, RES.StressPoints(MyN))
                    tfMin = System.Math.Min(tfMin, tfMinSu)
                    tfMax = System.Math.Max(tfMax, tfMaxSu)
                End If
                ' 25 % headroom on the maximum before fitting the span into Width1.
                tfMax = tfMax * 1.25

                'evaluate SCLM
                If tfMax - tfMin <> 0 Then
                    ResetZero = Width1 / (tfMax - tfMin)
                Else
                    ResetZero = 1
                End If

                DS += sPenWidth

                'draw su-or-c
                If MyDrawResults(48) = True Then Draw_Pile_SuOrC(g, MyN, RES.StressPoints(MyN), MyG, ResetZero, MyXo, MyYo, DrawResultsSettings(48).MyFillBrush, DS, MyI)

                'draw unfactored side shear
                If MyDrawResults(44) = True Then Draw_Pile_SideShear(g, MyN, RES.StressPoints(MyN), MyG, ResetZero, MyXo, MyYo, DrawResultsSettings(44).MyFillBrush, DS, MyI)

                ' Leaves DS past the shared side-shear and Su or c span.
                DS += Math.Abs(tfMax - tfMin) * ResetZero / MyG.ScaleX
                sPenWidth = 20.0# / MyG.ScaleX

            End If

        End Sub


        ''' <summary>
        ''' Draws one pile and a single result diagram beside it for stage StageCur, then optional
        ''' dimensions. Helical piles draw with the Helical_Anchor at MySP.Index, others with the
        ''' non-helical section list. OptResultIntg picks the diagram: 0 displacement, 1 moment, 2
        ''' shear, 3 lateral soil reaction; any other value draws the pile only. The diagram starts
        ''' at offset 0 and is fitted to myGRAPHwidth pixels.
        ''' </summary>
        Public Shared Sub DrawPileAndLateralResult(ByRef g As System.Drawing.Graphics, ByVal MySP As Helical_Pile, ByRef MyG As GraphSetting, ByVal MyI As ProjectInformation, ByVal MyXo As Integer, ByVal MyYo As Integer, ByVal SCLLOAD As Double, ByRef StageCur As Integer, ByRef ShowTransparentB As Boolean, ByRef TranLevel1 As Integer, ByRef ShowStressCheckB As Boolean,
                                      ByRef ResultOptionB As Integer, ByRef MyFont As System.Drawing.Font, ByRef DS As DesignSection, ByRef OptShowOnlyCriticalFailureB As Boolean, ByRef OptShow_AllGEOvalues As Boolean,
                                      ByRef OptResultIntg As Integer, ByRef myGRAPHwidth As Integer, ByRef RES As HelicalPileResults, ByRef HelicalAnchors As Helical_Anchor(), ByRef NonHelicalSections As List(Of Object))


            Dim MinDraw As Integer = 0
            Dim ShowTransparentLevel As Double

            ' Transparency is at least ShowTransparentMinSupports; paper style overrides it with
            ' 150 and also hides piles that are inactive in the current stage.
            ShowTransparentLevel = Math.Max(ShowTransparentMinSupports, TranLevel1)

            If OptionDrawPaperStyle Then
                ShowTransparentLevel = 150
                If MySP.IsActive(StageCur) = False Then Exit Sub
            End If


            ' HelicalAnchors must hold an entry at MySP.Index for helical piles.
            If MySP.isHelical Then
                MySP.Draw(g, HelicalAnchors(MySP.Index), StageCur, MyXo, MyYo, MyG, MyI, ShowTransparentB, ShowTransparentLevel, ShowStressCheckB, ResultOptionB, MyFont)
            Else
                MySP.drawNH(g, NonHelicalSections, StageCur, MyXo, MyYo, MyG, MyI, ShowTransparentB, ShowTransparentLevel, ShowStressCheckB, ResultOptionB, MyFont, True, False)
            End If


            'draw plots of actual pile results
            Dim Rmin, Rmax, SCLM, SCLS, SCLU, SCLF As Double
            Select Case OptResultIntg

                Case 0  'Deflection
                    Call ReturnMaxMinDX(StageCur, Rmin, Rmax, RES.StressPoints(StageCur))
                    If (Rmax - Rmin) <> 0 Then
                        SCLU = -myGRAPHwidth / (Rmax - Rmin)
                    Else
                        ' Displacement falls back to +1 on a zero range and the other cases to -1,
                        ' as in the stacked routines.
                        SCLU = 1
                    End If
                    Call Draw_Pile_LateralDisplacements(g, StageCur, RES.StressPoints(StageCur), MyG, SCLU, MyXo, MyYo, DrawResultsSettings(10).MyFillBrush, MinDraw, MyI)
                Case 1  'Moment
                    Call ReturnMaxMinMoment(StageCur, Rmin, Rmax, RES.StressPoints(StageCur), Show_CapacityM)
                    If (Rmax - Rmin) <> 0 Then
                        SCLM = -myGRAPHwidth / (Rmax - Rmin)
                    Else
                        SCLM = -1
                    End If
                    Call Draw_Pile_Moments(g, StageCur, RES.StressPoints(StageCur), MyG, SCLM, MyXo, MyYo, DrawResultsSettings(8).MyFillBrush, MinDraw, MyI)
                Case 2  'Shear
                    Call ReturnMaxMinShear(StageCur, Rmin, Rmax, RES.StressPoints(StageCur))
                    If (Rmax - Rmin) <> 0 Then
                        SCLS = -myGRAPHwidth / (Rmax - Rmin)
                    Else
                        SCLS = -1
                    End If
                    Call Draw_Pile_Shears(g, StageCur, RES.StressPoints(StageCur), MyG, SCLS, MyXo, MyYo, DrawResultsSettings(9).MyFillBrush, MinDraw, MyI)
                Case 3  'Lateral Soil Reactions
                    Call ReturnMaxMinHreact(StageCur, Rmin, Rmax, RES.StressPoints(StageCur))

                    If (Rmax - Rmin) <> 0 Then
                        SCLF = -myGRAPHwidth / (Rmax - Rmin)
                    Else
                        SCLF = -1
                    End If

                    Call Draw_Pile_LateralSoilReactions(g, StageCur, RES.StressPoints(StageCur), MyG, SCLF, MyXo, MyYo, DrawResultsSettings(0).MyFillBrush, MinDraw, MyI)
            End Select

            ' Dimensions are drawn after the diagram, so they lie on top of it.
            If Show_Dimensions Then
                If MySP.isHelical Then
                    MySP.DrawDimensions(g, HelicalAnchors(MySP.Index), StageCur, MyXo, MyYo, MyG, MyI, ShowTransparentB, ShowTransparentLevel, ShowStressCheckB, ResultOptionB, MyFont)
                Else
                    MySP.drawdimensionsNH(g, NonHelicalSections, StageCur, MyXo, MyYo, MyG, MyI, ShowTransparentB, ShowTransparentLevel, ShowStressCheckB, ResultOptionB, MyFont)
                End If

            End If

        End Sub

        Public Shared Function DetermineLoadDrawingScale(ByRef DS As DesignSection, ByRef MyN As Integer, ByRef MyG As GraphSetting) As Double

            'Purpose: Determine load diagram scale based on max lateral load,
            '         graph scale of deformed structure, and
            '         maximum pile length in structure

            'Inputs:  DS: Design Section
            '         MyN: GeoStage Number
            '        MyG: Mygraph

            'Outputs: Function Result in force:length units

            Dim LoadMax, PileLengthMax, RetVal As Double

            'initialize
            RetVal = 0.1

            ' Walls are scanned as in the drawing loop: index 0 through GetNumberOfWalls
            ' inclusive, RT walls active in stage MyN only. LoadMax and PileLengthMax start at
            ' zero and end as the largest |Fx(MyN)| and the longest pile.
            For iWall As Integer = 0 To DS.GetNumberOfWalls
                If DS.UseRT_Wall(iWall) = True And DS.WallIsActive(MyN, iWall) = True Then
                    If DS.Staging(iWall).RT_Wal.Piles.Count > 0 Then
                        For i As Integer = 0 To DS.Staging(iWall).RT_Wal.Piles.Count - 1
                            LoadMax = System.Math.Max(LoadMax, System.Math.Abs(DS.Staging(iWall).RT_Wal.MyResults.PileRES(i).Fx(MyN)))
                            PileLengthMax = System.Math.Max(PileLengthMax, DS.Staging(iWall).RT_Wal.Piles(i).Pile.GetLength)
                        Next
                    End If
                End If
            Next

            ' With no piles found the length falls back to 10, so the scale formula stays
            ' positive.
            If PileLengthMax = 0 Then PileLengthMax = 10.0#

            If LoadMax <> 0 Then
                ' The largest load is drawn as the greater of a quarter of the longest pile in
                ' pixels and 30 pixels. Example: length 20 with ScaleY = 5 gives 25, raised to 30;
                ' LoadMax = 150 then gives 0.2 pixels per force unit. Zero load keeps the initial
                ' 0.1.
                RetVal = System.Math.Max(0.25 * PileLengthMax * MyG.ScaleY, 30) / LoadMax
            End If

            'determine result
            DetermineLoadDrawingScale = RetVal

        End Function


        ''' <summary>
        ''' Draws the capacity-versus-depth graph beside the pile: axial capacity curves,
        ''' compression when Fx(MyN) is at least 0 and tension otherwise, plotted against elevation,
        ''' plus vertical lines for the applied load and structural capacities. The load axis is
        ''' sized from the largest value to be drawn and snapped to grid steps, and its right end
        ''' sits 30 pixels left of the project's right edge in MyGS. The vertical scale SCLy and the
        ''' Y limits come from the main pile drawing, so depths line up with it.
        ''' </summary>
        Public Shared Sub DrawDepthCapGraph(ByRef MyN As Integer, ByRef g As System.Drawing.Graphics, ByVal MyInfo As ProjectInformation, ByRef SCLy As Double, ByRef Ymax As Double, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyFontTitle As Font, ByRef MyFont As Font, ByRef MyWidth As Integer, ByRef MyGS As GraphSetting,
                             ByRef DS As DesignSection, ByRef HP As Helical_Pile, ByRef RES As HelicalPileResults)

            ' Any run-time error jumps to L0, where the constant load lines are still attempted once the
            ' depth array is set. A
            ' further error after that jump is not caught here and passes to the caller. Without
            ' an error the code falls through to L0.
            On Error GoTo L0

            Dim MyG As GraphSetting
            Dim I1 As Double                                     'MAX RELATED DRAW DISTANCE
            Dim Xmin As Double                                   'SCALE
            Dim Xstart, Ystart As Integer                      'START POSITION FOR DRAW
            Dim xtitle1 As String = "Comp. GEO Cap."

            ' I1 collects the largest value any curve or line of the graph will reach, so the axis
            ' covers them all; in compression the ultimate curve counts only when flag 41 will
            ' draw it.
            If RES.Fx(MyN) >= 0 Then
                I1 = Mod_Math.Array_FindMax(RES.FdepthCOMP)
                I1 = System.Math.Max(I1, RES.PultGEO(MyN))

                If DrawMyResults(41) = True Then
                    I1 = System.Math.Max(I1, Mod_Math.Array_FindMax(RES.FdepthCOMP_ULT))
                End If

                I1 = System.Math.Max(I1, RES.Fx(MyN))
            Else
                I1 = Mod_Math.Array_FindMax(RES.FdepthTEN)
                I1 = System.Math.Max(I1, RES.PultGEOtension(MyN))

                I1 = System.Math.Max(I1, System.Math.Abs(RES.Fx(MyN)))
                xtitle1 = "Tension GEO Cap."
            End If


            'factor in P-Y data
            If RES.PYresponse Is Nothing = False Then
                If RES.PYresponse(MyN).P Is Nothing = False Then
                    Dim Ytemp As Double
                    Ytemp = Mod_Math.Array_FindMax(RES.PYresponse(MyN).P)
                    I1 = System.Math.Max(I1, Ytemp)
                End If
            End If

            ' Structural capacity lines widen the axis only when flags 37 or 38 will draw them.
            If DrawMyResults(37) = True Then
                I1 = System.Math.Max(I1, RES.PallSTR(MyN))
            End If
            If DrawMyResults(38) = True Then
                I1 = System.Math.Max(I1, RES.PultSTR(MyN))
            End If

            MyG.Xmax = I1
            MyG.Xmin = 0
            MyG.MajorGridX = 10
            MyG.MinorGridX = 5

            ' SI starts with major and minor steps of 10 and 5 load units; any unit system at or
            ' above US starts with 50 and 10. The axis minimum stays 0 throughout.
            Select Case MyInfo.UnitSystem
                Case Is = eUNIT_SYSTEM.SI
                    Xmin = 0
                    MyG.MajorGridX = 10
                    MyG.MinorGridX = 5

                Case Is >= eUNIT_SYSTEM.US
                    Xmin = 0
                    MyG.MajorGridX = 50
                    MyG.MinorGridX = 10
            End Select
            ' Xmax is rounded up to the next minor step: I1 = 733 with a step of 10 gives
            ' Int(73.3) * 10 = 730, which is below I1, so 740.
            MyG.Xmax = Int(I1 / MyG.MinorGridX) * MyG.MinorGridX
            If MyG.Xmax < I1 Then MyG.Xmax += MyG.MinorGridX
            ' Doubles both grid steps until the axis holds at most five major steps, rounding I1
            ' up to a multiple of the new major step on each pass; with Xmin at 0 its branch keeps
            ' it at 0. Trace for US and I1 = 733: 14.66 steps of 50 give steps 100 and 20 and I1 =
            ' 800; 8 steps give 200 and 40 with I1 still 800; 4 steps end the loop.
            Do While (I1 - Xmin) / MyG.MajorGridX > 5
                MyG.MajorGridX *= 2
                MyG.MinorGridX *= 2
                If (-Int(System.Math.Abs(Xmin / MyG.MajorGridX))) * MyG.MajorGridX <> Xmin Then
                    Xmin = (-Int(System.Math.Abs(Xmin / MyG.MajorGridX))) * MyG.MajorGridX - MyG.MajorGridX
                Else
                    Xmin = (-Int(System.Math.Abs(Xmin / MyG.MajorGridX))) * MyG.MajorGridX
                End If
                If (Int(I1 / MyG.MajorGridX) * MyG.MajorGridX) <> I1 Then
                    I1 = Int(I1 / MyG.MajorGridX) * MyG.MajorGridX + MyG.MajorGridX
                Else
                    I1 = Int(I1 / MyG.MajorGridX) * MyG.MajorGridX
                End If
            Loop

            ' Extends Xmax by the fractional part of (Xmax - Xmin) / MajorGridX, times the major
            ' step. Continuing the trace, 740 / 200 = 3.7, so Xmax becomes 0.7 * 200 + 740 = 880.
            MyG.Xmax = (System.Math.Abs((MyG.Xmax - MyG.Xmin) / MyG.MajorGridX) - Int((MyG.Xmax - MyG.Xmin) / MyG.MajorGridX)) * MyG.MajorGridX + MyG.Xmax

            ' Axis styling for the local MyG: major grids on both axes, minor ticks on X only,
            ' legend shown.
            MyG.XaxisPen = New Pen(Color.Black)
            MyG.XaxisPen.Width = 1
            MyG.UseAutoScale = False
            MyG.MajorGridPenX = New Pen(Color.DarkGray)
            MyG.MajorGridPenX.Width = 1
            MyG.MajorGridPenY = New Pen(Color.LightGray)
            MyG.MajorGridPenY.Width = 1
            MyG.MinorGridPenX = New Pen(Color.LightGray)
            MyG.MinorGridPenX.Width = 1
            MyG.MinorGridPenY = New Pen(Color.DarkGray)
            MyG.MinorGridPenY.Width = 1
            MyG.LegendLocate = 3
            MyG.ShowLegend = True
            MyG.TickSizeX = 8    'was2
            MyG.TickSizeY = 10
            MyG.UseMajorGridX = True
            MyG.UseMajorGridY = True
            MyG.UseMajorTickX = True
            MyG.UseMajorTickY = True
            MyG.UseMinorGridX = False
            MyG.UseMinorGridY = False
            MyG.UseMinorTickX = True
            MyG.UseMinorTickY = False
            MyG.ReverseY = True
            MyG.Xtitle = xtitle1 & MyInfo.UnitF
            ' ScaleY comes from the caller's SCLy and the Y limits from MyGS, so the depth axis
            ' matches the pile drawing pixel for pixel.
            MyG.ScaleY = SCLy
            MyG.UseAutoScale = False
            MyG.ReverseX = False
            MyG.Ymax = MyGS.Ymax
            MyG.Ymin = MyGS.Ymin

            MyG.CustomLocateZeroX = True

            ' Places the graph's left edge MyWidth pixels plus a 30-pixel margin left of the
            ' project's right edge, converted to pixels with the main graph's scale.
            Xstart = Xo + (DS.ProjectInfo.Right - MyGS.Xmin) * MyGS.ScaleX - 30.0#
            'adjust for width of table
            Xstart -= MyWidth
            ' Ystart is the pile-top elevation HP.Z measured down from MyInfo.Top in SCLy pixels.
            Ystart = Yo + (MyInfo.Top - HP.Z) * SCLy
            MyG.CustomLocation.X = Xstart
            MyG.CustomLocation.Y = Ystart

            'set depth parameters
            Dim AxOffset As Double
            AxOffset = (MyGS.Xmin + (Xstart - Xo) / MyGS.ScaleX)
            ' Fits the snapped span into MyWidth pixels: 880 units over 220 pixels gives 0.25
            ' pixel per unit.
            MyG.ScaleX = MyWidth / (MyG.Xmax - MyG.Xmin)
            ' Note_Justification is a shared global, so this setting also applies to any note
            ' drawn after this routine.
            Note_Justification = 1

            If RES.Fx(MyN) < 0 Then
                MyG.Xtitle = "Tension GEO Cap." & MyInfo.UnitF
            End If

            ' The load axis is drawn 20 pixels above the pile top.
            DrawXAxis(g, Xstart, Ystart - 20, MyG, MyFontTitle, MyFont)


            Dim ZadjustX As Double()

            ' ZadjustX mirrors Zdepth one to one; its last entry also sets the lower end of the
            ' constant lines after L0.
            Dim upBound As Integer = RES.Zdepth.GetUpperBound(0)
            ReDim ZadjustX(upBound)

            'adjust z-depth values

            For i As Integer = 0 To upBound
                ' Converts distance along the pile to elevation: Z minus depth times the sine of
                ' the angle in degrees. At 90° a depth of 6 drops 6 units; at 30° it drops 3.
                ZadjustX(i) = HP.Z - RES.Zdepth(i) * System.Math.Sin(HP.Angle * Math.PI / 180)
            Next

            'create plot of load results

            If RES.Fx(MyN) >= 0 Then
                ' The ultimate curve is drawn before the design curve, so the design curve lies on
                ' top.
                If DrawMyResults(41) = True Then
                    Draw_NewSingleArrayGraph(g, RES.FdepthCOMP_ULT, ZadjustX, 1, MyG, DrawResultsSettings(41), MyG.ScaleX, Xstart, Xo, Yo, False, "", 2, DrawResultsSettings(41).MyFillBrush, False, MyG, 2, MyFont)
                End If
                Draw_NewSingleArrayGraph(g, RES.FdepthCOMP, ZadjustX, 1, MyG, DrawResultsSettings(28), MyG.ScaleX, Xstart, Xo, Yo, False, "", 2, DrawResultsSettings(28).MyFillBrush, False, MyG, 2, MyFont)
            Else
                If DrawMyResults(41) = True Then
                    Draw_NewSingleArrayGraph(g, RES.FdepthTEN_ULT, ZadjustX, 1, MyG, DrawResultsSettings(41), MyG.ScaleX, Xstart, Xo, Yo, False, "", 2, DrawResultsSettings(41).MyFillBrush, False, MyG, 2, MyFont)
                End If
                Draw_NewSingleArrayGraph(g, RES.FdepthTEN, ZadjustX, 1, MyG, DrawResultsSettings(28), MyG.ScaleX, Xstart, Xo, Yo, False, "", 2, DrawResultsSettings(28).MyFillBrush, False, MyG, 2, MyFont)
            End If



' L0 is reached both normally and from the error handler. The lines below read ZadjustX and
' Xstart, which are set above; nothing is drawn here if ZadjustX was never set.
L0:
            If ZadjustX Is Nothing Then Exit Sub
            'draw Fx horizontal force as line
            '--------------------------------
            Dim YDx(1), XDx(1) As Double
            ' Each constant line runs from the pile-top elevation to the deepest adjusted point,
            ' with both X ends at the same load, giving a vertical line.
            YDx(0) = HP.Z
            YDx(1) = ZadjustX(upBound)
            If DrawMyResults(26) = True Then
                ' Absolute values are plotted because the axis starts at 0 for both tension and
                ' compression.
                XDx(0) = System.Math.Abs(RES.Fx(MyN))
                XDx(1) = XDx(0)
                Draw_NewSingleArrayGraph(g, XDx, YDx, 1, MyG, DrawResultsSettings(26), MyG.ScaleX, Xstart, Xo, Yo, True, "", 2, Brushes.LightBlue, False, MyG, 2, MyFont)
            End If

            If DrawMyResults(37) = True Then
                XDx(0) = System.Math.Abs(RES.PallSTR(MyN))
                XDx(1) = XDx(0)
                Draw_NewSingleArrayGraph(g, XDx, YDx, 1, MyG, DrawResultsSettings(37), MyG.ScaleX, Xstart, Xo, Yo, True, "", 2, Brushes.LightBlue, False, MyG, 2, MyFont)
            End If

            If DrawMyResults(38) = True Then
                XDx(0) = System.Math.Abs(RES.PultSTR(MyN))
                XDx(1) = XDx(0)
                Draw_NewSingleArrayGraph(g, XDx, YDx, 1, MyG, DrawResultsSettings(38), MyG.ScaleX, Xstart, Xo, Yo, True, "", 2, Brushes.LightBlue, False, MyG, 2, MyFont)
            End If

        End Sub

        ''' <summary>
        ''' Draws a load-settlement graph in the space beside the pile: settlement criteria curves
        ''' from the global PileSettlementCriteria, their ultimate markers, a design capacity
        ''' marker, the pile's own P-y response and optional structural capacity lines. The load
        ''' axis is fitted and snapped as in DrawDepthCapGraph, while settlement runs from 0 to
        ''' SettlementMax over MyHeight pixels. Any run-time error jumps to L0 and ends drawing
        ''' without notice. MyHeight is ByRef and is left holding the pile length in pixels at SCLy.
        ''' </summary>
        Public Shared Sub DrawSettlementPY_Graph(ByRef MyN As Integer, ByRef g As System.Drawing.Graphics, ByVal MyInfo As ProjectInformation, ByRef SCLy As Double, ByRef Ymax As Double, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyFontTitle As Font, ByRef MyFont As Font, ByRef MyWidth As Integer, ByRef MyGS As GraphSetting,
                             ByRef DS As DesignSection, ByRef MyHeight As Integer, ByVal AddYtitle As Integer, ByRef HP As Helical_Pile, ByRef RES As HelicalPileResults)

            On Error GoTo L0

            Dim MyG As GraphSetting
            Dim I1 As Double                                     'MAX RELATED DRAW DISTANCE
            Dim Xmin As Double                                   'SCALE
            Dim Xstart, Ystart As Integer                      'START POSITION FOR DRAW
            Dim xtitle1 As String = "Compression P"
            Dim sY As New DataSeriesSettings

            Dim SettlementMax As Double = 4
            Dim SCLgraph As Double

            ' SettlementPY_ReturnYmax starts from 4 and only raises it, so taking the minimum with
            ' 4 caps the settlement axis at 4 distance units.
            SettlementMax = System.Math.Min(SettlementPY_ReturnYmax(MyN, DS, RES), SettlementMax)

            ' MM1 keeps the peak P-y load; the scaled I1 is replaced in both branches below, so
            ' only 1.25 * MM1 survives, as a ceiling.
            I1 = Mod_Math.Array_FindMax(RES.PYresponse(MyN).P)
            Dim MM1 As Double = I1
            I1 *= 1.25

            If RES.Fx(MyN) >= 0 Then
                I1 = Mod_Math.Array_FindMax(RES.FdepthCOMP)
                I1 = Math.Max(I1, RES.PultGEO(MyN))
                ' The geotechnical capacity is clipped to 125 % of the P-y peak, keeping the axis
                ' near the response curve: a P-y peak of 200 and a capacity of 400 give I1 = 250.
                If I1 >= 1.25 * MM1 Then
                    I1 = 1.25 * MM1
                End If
                ' The ultimate compression curve widens the axis only when flags 41 and 28 are
                ' both set.
                If DrawMyResults(41) = True And DrawMyResults(28) = True Then
                    I1 = System.Math.Max(I1, Mod_Math.Array_FindMax(RES.FdepthCOMP_ULT))
                End If

                I1 = System.Math.Max(I1, RES.Fx(MyN))
            Else
                xtitle1 = "Tension T"
                I1 = Mod_Math.Array_FindMax(RES.FdepthTEN)
                I1 = System.Math.Min(I1, 1.25 * MM1)

                I1 = System.Math.Max(I1, System.Math.Abs(RES.Fx(MyN)))
            End If


            ' The P-y peak is merged again, so the axis never ends below the response curve after
            ' clipping.
            I1 = System.Math.Max(I1, Mod_Math.Array_FindMax(RES.PYresponse(MyN).P))


            If DrawMyResults(37) = True Then
                I1 = System.Math.Max(I1, RES.PallSTR(MyN))
            End If

            If DrawMyResults(38) = True Then
                I1 = System.Math.Max(I1, RES.PultSTR(MyN))
            End If

            MyG.Xmax = I1
            MyG.Xmin = 0
            MyG.MajorGridX = 10
            MyG.MinorGridX = 5

            Select Case MyInfo.UnitSystem
                Case Is = eUNIT_SYSTEM.SI
                    Xmin = 0
                    MyG.MajorGridX = 10
                    MyG.MinorGridX = 5
                    MyG.MinorGridY = 0.25
                    MyG.MajorGridY = 1

                Case Is >= eUNIT_SYSTEM.US
                    Xmin = 0
                    MyG.MajorGridX = 50
                    MyG.MinorGridX = 10
                    ' unitDiv is the ratio of the US distance factor to the active system's factor
                    ' in UnitConvert, which is indexed by enum value minus 1.
                    Dim unitDiv As Double = UnitConvert(eUNIT_SYSTEM.US - 1).Dx / UnitConvert(MyInfo.UnitSystem - 1).Dx
                    MyG.MajorGridY = 2.5 * unitDiv
                    MyG.UseMinorGridY = IIf(0.5 * unitDiv = 0, False, True)
                    MyG.MinorGridY = 0.5
                    MyG.MajorGridY = 1
            End Select
            MyG.Xmax = Int(I1 / MyG.MinorGridX) * MyG.MinorGridX
            If MyG.Xmax < I1 Then MyG.Xmax += MyG.MinorGridX
            ' MyHeight grows to at least the free plus fixed pile length in main-graph pixels
            ' before it sets the settlement scale.
            MyHeight = System.Math.Max(MyHeight, (HP.Lfree + HP.Lfix) * MyGS.ScaleY)
            ' Same grid doubling as in DrawDepthCapGraph, skipped entirely when the axis already
            ' has five major steps or fewer.
            If (I1 - Xmin) / MyG.MajorGridX > 5 Then
                Do While (I1 - Xmin) / MyG.MajorGridX > 5
                    MyG.MajorGridX *= 2
                    MyG.MinorGridX *= 2
                    If (-Int(System.Math.Abs(Xmin / MyG.MajorGridX))) * MyG.MajorGridX <> Xmin Then
                        Xmin = (-Int(System.Math.Abs(Xmin / MyG.MajorGridX))) * MyG.MajorGridX - MyG.MajorGridX
                    Else
                        Xmin = (-Int(System.Math.Abs(Xmin / MyG.MajorGridX))) * MyG.MajorGridX
                    End If
                    If (Int(I1 / MyG.MajorGridX) * MyG.MajorGridX) <> I1 Then
                        I1 = Int(I1 / MyG.MajorGridX) * MyG.MajorGridX + MyG.MajorGridX
                    Else
                        I1 = Int(I1 / MyG.MajorGridX) * MyG.MajorGridX
                    End If
                Loop
            End If

            ' Same fractional extension of Xmax by the major step as in DrawDepthCapGraph.
            MyG.Xmax = (System.Math.Abs((MyG.Xmax - MyG.Xmin) / MyG.MajorGridX) - Int((MyG.Xmax - MyG.Xmin) / MyG.MajorGridX)) * MyG.MajorGridX + MyG.Xmax

            MyG.XaxisPen = New Pen(Color.Black)
            MyG.XaxisPen.Width = 1
            MyG.UseAutoScale = False
            MyG.MajorGridPenX = New Pen(Color.DarkGray)
            MyG.MajorGridPenX.Width = 1
            MyG.MajorGridPenY = New Pen(Color.LightGray)
            MyG.MajorGridPenY.Width = 1
            MyG.MinorGridPenX = New Pen(Color.LightGray)
            MyG.MinorGridPenX.Width = 1
            MyG.MinorGridPenY = New Pen(Color.DarkGray)
            MyG.MinorGridPenY.Width = 1
            MyG.LegendLocate = 3
            MyG.ShowLegend = True
            MyG.TickSizeX = 8    'was2
            MyG.TickSizeY = 10
            MyG.UseMajorGridX = True
            MyG.UseMajorGridY = True
            MyG.UseMajorTickX = True
            MyG.UseMajorTickY = True
            MyG.UseMinorGridX = False
            MyG.UseMinorGridY = False
            MyG.UseMinorTickX = True
            MyG.UseMinorTickY = True
            MyG.ReverseY = True
            MyG.Xtitle = xtitle1 & " (" & MyInfo.UnitF & ")"
            'vertical scale of the settlement graph is automated
            SCLgraph = MyHeight / SettlementMax
            ' Settlement scale: MyHeight = 400 pixels with SettlementMax = 4 gives 100 pixels per
            ' distance unit.
            MyG.ScaleY = SCLgraph
            MyG.UseAutoScale = False
            MyG.ReverseX = False
            MyG.Ymax = SettlementMax
            MyG.Ymin = 0
            MyG.CustomLocateZeroX = True
            MyG.Ytitle = "Settlement (" & MyInfo.UnitD & ")"

            ' Horizontal placement matches the depth-capacity graph, ending 30 pixels left of the
            ' project's right edge.
            Xstart = Xo + (DS.ProjectInfo.Right - MyGS.Xmin) * MyGS.ScaleX - 30.0#
            'adjust for width of table
            MyHeight = (HP.Lfix + HP.Lfree) * SCLy
            ' MyHeight was reassigned on the line before to the pile length at SCLy after the
            ' scale was taken, so the caller receives that value, not the one used for scaling.
            Xstart -= MyWidth
            Ystart = Yo + (MyInfo.Top - HP.Z) * SCLy
            MyG.CustomLocation.X = Xstart
            MyG.CustomLocation.Y = Ystart
            ' ReverseY is cleared here, replacing the earlier setting before any axis is drawn.
            MyG.ReverseY = False
            'set depth parameters
            MyG.ScaleX = MyWidth / (MyG.Xmax - MyG.Xmin)
            Note_Justification = 1

            ' The X axis sits 20 pixels plus AddYtitle above the pile top, leaving room for the Y
            ' title.
            DrawXAxis(g, Xstart, Ystart - 20 - AddYtitle, MyG, MyFontTitle, MyFont)
            DrawYAxis(g, Xstart, Ystart, MyG, MyFontTitle, MyFont, 2)
            ' Criteria curves are drawn only when results exist for this stage.
            If RES.PYcriteria Is Nothing = False Then
                If RES.PYcriteria(MyN).PY Is Nothing = False Then
                    sY.MarkStyle = 0
                    sY.UseLine = True
                    'create y-depth value
                    For i As Integer = 0 To RES.PYcriteria(MyN).PY.GetUpperBound(0)

                        ' PileSettlementCriteria is indexed in step with PYcriteria(MyN).PY, so it
                        ' needs at least as many entries and the same order.
                        If PileSettlementCriteria(i).IsVisible = True And PileSettlementCriteria(i).IsActive = True Then

                            ' Each criterion is drawn as an unfilled curve in its own colour,
                            ' without markers.
                            DefaultSingleDataSeriesSettings(sY, PileSettlementCriteria(i).MyColor)
                            sY.MarkStyle = 0
                            sY.ForeColor = PileSettlementCriteria(i).MyColor
                            sY.MyPen.Color = PileSettlementCriteria(i).MyColor
                            sY.FillSeries = False
                            sY.CustomType = DataSeriesSettings.CurveTypeEnum.Curve
                            Draw_NewSingleArrayGraph(g, RES.PYcriteria(MyN).PY(i).P, RES.PYcriteria(MyN).PY(i).y, 1, MyG, sY, MyG.ScaleX, Xstart, Xo, Ystart, False, "", 2, Brushes.LightBlue, False, MyG, 2, MyFont)

                            ' Criteria with an ultimate point also get a marker at (Pult, yUlt),
                            ' labelled with the criterion name between line breaks.
                            If RES.PYcriteria(MyN).HasPult(i) = True Then
                                sY.MarkStyle = 3
                                sY.MarkSize = 5
                                Dim MyL As String
                                MyL = vbCrLf & PileSettlementCriteria(i).Name & vbCrLf
                                Draw_NewSingleMarker(g, RES.PYcriteria(MyN).Pult(i), RES.PYcriteria(MyN).yUlt(i), 1, MyG, sY, MyG.ScaleX, Xstart, Xo, Ystart, False, MyInfo.UnitF, 0, MyInfo.UnitD, MyG, 2, MyFont, True, MyL)
                            End If

                        End If
                    Next

                    'plot HP design
                    If RES.PYcriteria(MyN).PallGEO > 0 Then

                        ' The design capacity marker is drawn only for a positive PallGEO, using
                        ' the style of the last criterion drawn.
                        Dim MyL As String
                        MyL = vbCrLf & "      Design capacity"
                        Draw_NewSingleMarker(g, RES.PYcriteria(MyN).PallGEO, RES.PYcriteria(MyN).yALLGEO, 1, MyG, sY, MyG.ScaleX, Xstart, Xo, Ystart, False, MyInfo.UnitF, 0, MyInfo.UnitD, MyG, 2, MyFont, True, MyL)

                    End If

                End If
            End If
            ' The pile's own response is drawn last, over the criteria curves.
            Draw_NewSingleArrayGraph(g, RES.PYresponse(MyN).P, RES.PYresponse(MyN).y, 1, MyG, DrawResultsSettings(24), MyG.ScaleX, Xstart, Xo, Ystart, False, "", 2, Brushes.LightBlue, False, MyG, 2, MyFont)
            Dim MinorHeightInterval As Integer
            MinorHeightInterval = Ystart - MyG.ScaleY * MyG.Ymax

            ' YDx(0) stays 0, so each structural line runs from zero settlement to the last
            ' settlement of the response curve at a constant load.
            Dim YDx(1), XDx(1) As Double
            If DrawMyResults(37) = True Then
                XDx(0) = System.Math.Abs(RES.PallSTR(MyN)) : XDx(1) = XDx(0)
                YDx(1) = RES.PYresponse(MyN).y(RES.PYresponse(MyN).y.GetUpperBound(0))
                Draw_NewSingleArrayGraph(g, XDx, YDx, 1, MyG, DrawResultsSettings(37), MyG.ScaleX, Xstart, Xo, Ystart, False, "", 0, Brushes.LightBlue, False, MyG, 2, MyFont)
            End If

            If DrawMyResults(38) = True Then
                XDx(0) = System.Math.Abs(RES.PultSTR(MyN)) : XDx(1) = XDx(0)
                YDx(1) = RES.PYresponse(MyN).y(RES.PYresponse(MyN).y.GetUpperBound(0))
                Draw_NewSingleArrayGraph(g, XDx, YDx, 1, MyG, DrawResultsSettings(38), MyG.ScaleX, Xstart, Xo, Ystart, False, "", 0, Brushes.LightBlue, False, MyG, 2, MyFont)
            End If

L0:
        End Sub

        ''' <summary>
        ''' Standalone load-settlement graph filling the box from (Xo, Yo) to (MyWidth, MyHeight),
        ''' which are absolute coordinates; it draws the axes and the pile's P-y response only. The
        ''' settlement axis uses the full SettlementPY_ReturnYmax value without the cap of 4, and
        ''' the load axis is snapped like the other graphs but without the final extension of Xmax.
        ''' Errors jump to L0 and end drawing.
        ''' </summary>
        Public Shared Sub DrawSettlementPY_GraphOnly(ByRef MyN As Integer, ByRef g As System.Drawing.Graphics, ByVal MyInfo As ProjectInformation, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyFontTitle As Font, ByRef MyFont As Font, ByRef MyWidth As Integer, ByRef MyHeight As Integer,
                             ByRef DS As DesignSection, ByVal AddYtitle As Integer, ByRef HP As Helical_Pile, ByRef RES As HelicalPileResults)

            On Error GoTo L0

            Dim MyG As GraphSetting
            Dim I1 As Double                                     'MAX RELATED DRAW DISTANCE
            Dim Xmin As Double                                   'SCALE
            Dim Ymax As Double = 4
            Dim SCLY As Double


            Ymax = SettlementPY_ReturnYmax(MyN, DS, RES)
            ' This P-y peak is overwritten in both branches, so the load axis is sized from
            ' capacity and applied load.
            I1 = Mod_Math.Array_FindMax(RES.PYresponse(MyN).P)

            If RES.Fx(MyN) >= 0 Then
                I1 = Mod_Math.Array_FindMax(RES.FdepthCOMP)
                I1 = System.Math.Max(I1, RES.PultGEO(MyN))
                I1 = System.Math.Max(I1, RES.Fx(MyN))

            Else
                I1 = Mod_Math.Array_FindMax(RES.FdepthTEN)
                I1 = System.Math.Max(I1, RES.PultGEOtension(MyN))
                I1 = System.Math.Max(I1, System.Math.Abs(RES.Fx(MyN)))

            End If

            MyG.Xmax = I1
            MyG.Xmin = 0
            MyG.MajorGridX = 10
            MyG.MinorGridX = 5

            Select Case MyInfo.UnitSystem
                Case Is = eUNIT_SYSTEM.SI
                    Xmin = 0
                    MyG.MajorGridX = 10
                    MyG.MinorGridX = 5
                    MyG.MinorGridY = 0.25
                    MyG.MajorGridY = 1

                Case Is >= eUNIT_SYSTEM.US
                    Xmin = 0
                    MyG.MajorGridX = 50
                    MyG.MinorGridX = 10
                    Dim unitDiv As Double = UnitConvert(eUNIT_SYSTEM.US - 1).Dx / UnitConvert(MyInfo.UnitSystem - 1).Dx
                    MyG.MajorGridY = 2.5 * unitDiv
                    MyG.UseMinorGridY = IIf(0.5 * unitDiv = 0, False, True)
            End Select
            MyG.Xmax = Int(I1 / MyG.MinorGridX) * MyG.MinorGridX
            If MyG.Xmax < I1 Then MyG.Xmax += MyG.MinorGridX
            If (I1 - Xmin) / MyG.MajorGridX > 5 Then
                Do While (I1 - Xmin) / MyG.MajorGridX > 5
                    MyG.MajorGridX *= 2
                    MyG.MinorGridX *= 2
                    If (-Int(System.Math.Abs(Xmin / MyG.MajorGridX))) * MyG.MajorGridX <> Xmin Then
                        Xmin = (-Int(System.Math.Abs(Xmin / MyG.MajorGridX))) * MyG.MajorGridX - MyG.MajorGridX
                    Else
                        Xmin = (-Int(System.Math.Abs(Xmin / MyG.MajorGridX))) * MyG.MajorGridX
                    End If
                    If (Int(I1 / MyG.MajorGridX) * MyG.MajorGridX) <> I1 Then
                        I1 = Int(I1 / MyG.MajorGridX) * MyG.MajorGridX + MyG.MajorGridX
                    Else
                        I1 = Int(I1 / MyG.MajorGridX) * MyG.MajorGridX
                    End If
                Loop
            End If

            MyG.XaxisPen = New Pen(Color.Black)
            MyG.XaxisPen.Width = 1
            MyG.UseAutoScale = False
            MyG.MajorGridPenX = New Pen(Color.DarkGray)
            MyG.MajorGridPenX.Width = 1
            MyG.MajorGridPenY = New Pen(Color.LightGray)
            MyG.MajorGridPenY.Width = 1
            MyG.MinorGridPenX = New Pen(Color.LightGray)
            MyG.MinorGridPenX.Width = 1
            MyG.MinorGridPenY = New Pen(Color.DarkGray)
            MyG.MinorGridPenY.Width = 1
            MyG.LegendLocate = 3
            MyG.ShowLegend = True
            MyG.TickSizeX = 8    'was2
            MyG.TickSizeY = 10
            MyG.UseMajorGridX = True
            MyG.UseMajorGridY = True
            MyG.UseMajorTickX = True
            MyG.UseMajorTickY = True
            MyG.UseMinorGridX = False
            MyG.UseMinorGridY = False
            MyG.UseMinorTickX = True
            MyG.UseMinorTickY = False
            MyG.ReverseY = True
            MyG.Xtitle = "Compression load P" & " (" & MyInfo.UnitF & ")"
            ' Example: MyHeight = 500, Yo = 100 and Ymax = 4 give 100 pixels per settlement unit.
            SCLY = (MyHeight - Yo) / Ymax
            MyG.ScaleY = SCLY
            MyG.UseAutoScale = False
            MyG.ReverseX = False
            MyG.Ymax = Ymax
            MyG.Ymin = 0
            MyG.CustomLocateZeroX = True
            MyG.Ytitle = "Settlement (" & MyInfo.UnitD & ")"

            'set depth parameters
            Dim Xstart, Ystart As Integer

            ' Both the axes and the custom location start at the box corner (Xo, Yo).
            Xstart = Xo                     'Position of x-axis data
            Ystart = Yo

            MyG.CustomLocation.X = Xstart
            MyG.CustomLocation.Y = Ystart
            MyG.ReverseY = False

            'set depth parameters

            MyG.ScaleX = (MyWidth - Xo) / (MyG.Xmax - MyG.Xmin)
            Note_Justification = 1

            DrawXAxis(g, Xstart, Ystart - AddYtitle, MyG, MyFontTitle, MyFont)
            DrawYAxis(g, Xstart, Ystart, MyG, MyFontTitle, MyFont, 2)

            ' Drawn with the style in DrawResultsSettings(24), as in DrawSettlementPY_Graph.
            Draw_NewSingleArrayGraph(g, RES.PYresponse(MyN).P, RES.PYresponse(MyN).y, 1, MyG, DrawResultsSettings(24), MyG.ScaleX, Xstart, Xo, Yo, False, "", 2, Brushes.LightBlue, False, MyG, 2, MyFont)

L0:
        End Sub

        ''' <summary>
        ''' Splits the pixel width between the first support and the project's right edge into
        ''' diagram widths. TotalWidth loses 120 pixels of margins; Width1 takes the rest minus 40,
        ''' at least 70. When flag 39 is set and a calculated helical pile has torque results,
        ''' Width1 and Width2 become half and 30 % of TotalWidth, each minus 25, with floors of 70
        ''' and 50; otherwise Width2 keeps its value. A TotalWidth of 500 after margins gives 225
        ''' and 125.
        ''' </summary>
        Public Shared Sub SetGraphPositionsFromRight(ByRef DS As DesignSection, ByRef MyGS As GraphSetting, ByRef Width1 As Integer, ByRef Width2 As Integer, ByRef MyDR() As Boolean, ByRef HP As Helical_Pile, ByRef RES As HelicalPileResults)

            Dim TotalWidth As Integer
            ' Supports(0) must exist; its X is the left reference of the span.
            TotalWidth = ((DS.ProjectInfo.Right - DS.Supports(0).X) * MyGS.ScaleX)
            TotalWidth -= (2.0# * 60.0#)

            Width1 = TotalWidth - 40
            Width1 = System.Math.Max(Width1, 70)

            If MyDR(39) = True And DS.IsCalculated = True Then
                If HP.isHelical = True Then
                    If RES.TorqueIsCalculated = True Then
                        Width1 = (0.5 * TotalWidth - 25.0#)
                        Width2 = 0.3 * TotalWidth - 25.0#

                        Width1 = System.Math.Max(Width1, 70)
                        Width2 = System.Math.Max(Width2, 50)
                    End If
                End If
            End If

        End Sub
        ''' <summary>
        ''' Returns the largest second settlement value y(1) over the settlement criteria curves of
        ''' stage MyN, and at least 4. Each curve needs at least two y entries. Missing PYcriteria
        ''' or PY arrays leave the result at 4.
        ''' </summary>
        Public Shared Function SettlementPY_ReturnYmax(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef RES As HelicalPileResults) As Double

            Dim Ymax As Double = 4

            If RES.PYcriteria Is Nothing = False Then
                If RES.PYcriteria(MyN).PY Is Nothing = False Then
                    For i As Integer = 0 To RES.PYcriteria(MyN).PY.GetUpperBound(0)
                        Ymax = System.Math.Max(Ymax, RES.PYcriteria(MyN).PY(i).y(1))
                    Next
                End If
            End If

            SettlementPY_ReturnYmax = Ymax

        End Function


        ''' <summary>
        ''' Builds a string grid S(column, row) of capacity against depth for display. Rows 0 and 1
        ''' hold column names and units, and data start at row 2, one row per Zdepth entry. Helical
        ''' piles get a sixth column with torque interpolated at each depth. With no depth data S is
        ''' left Nothing.
        ''' </summary>
        Public Shared Sub GenerateDepthCapacityTable(ByRef S(,) As String, ByRef HP As Helical_Pile, ByRef RES As HelicalPileResults, ByRef MyI As ProjectInformation)

            S = Nothing
            If RES.Zdepth Is Nothing Then Exit Sub

            ' Upper row bound is the depth count plus one: 10 depth points (upper bound 9) give
            ' rows 0 through 11.
            Dim Nrows As Integer = RES.Zdepth.GetUpperBound(0)
            Nrows += 2
            If HP.isHelical Then
                ReDim S(5, Nrows)
            Else
                ReDim S(4, Nrows)
            End If
            Dim R As Integer = 0
            S(0, R) = "Z"
            S(0, R + 1) = "(" & MyI.UnitL & ")"
            S(1, R) = "Q.Comp.Des" : S(1, R + 1) = "(" & MyI.UnitF & ")"
            S(2, R) = "Q.Comp.Ult" : S(2, R + 1) = "(" & MyI.UnitF & ")"
            S(3, R) = "Q.Tension.Des" : S(3, R + 1) = "(" & MyI.UnitF & ")"
            S(4, R) = "Q.Tension.Ult" : S(4, R + 1) = "(" & MyI.UnitF & ")"

            If HP.isHelical Then

                S(5, R) = "Est. Torque" : S(5, R + 1) = "(" & MyI.UnitM & ")"

                For i As Integer = 0 To RES.Zdepth.GetUpperBound(0)
                    R = i + 2
                    ' Rounded numbers are stored in the String grid through implicit conversion,
                    ' allowed by Option Strict Off; the capacity arrays must be at least as long
                    ' as Zdepth.
                    S(0, R) = Math.Round(RES.Zdepth(i), 3)
                    S(1, R) = Math.Round(RES.FdepthCOMP(i), MyI.RoundF)
                    S(2, R) = Math.Round(RES.FdepthCOMP_ULT(i), MyI.RoundF)
                    S(3, R) = Math.Round(RES.FdepthTEN(i), MyI.RoundF)
                    S(4, R) = Math.Round(RES.FdepthTEN_ULT(i), MyI.RoundF)

                    Dim iTorque As Double
                    ' Find_VALatX reads the torque at this depth from the Ztorque and TtorqueCalc
                    ' pair; when it reports failure the cell shows N/A.
                    If Find_VALatX(RES.Ztorque, RES.TtorqueCalc, RES.Zdepth(i), iTorque, 0) Then
                        S(5, R) = System.Math.Round(iTorque, MyI.RoundM)
                    Else
                        S(5, R) = "N/A"
                    End If

                Next
            Else
                For i As Integer = 0 To RES.Zdepth.GetUpperBound(0)
                    R = i + 2
                    S(0, R) = Math.Round(RES.Zdepth(i), 3)
                    S(1, R) = Math.Round(RES.FdepthCOMP(i), MyI.RoundF)
                    S(2, R) = Math.Round(RES.FdepthCOMP_ULT(i), MyI.RoundF)
                    S(3, R) = Math.Round(RES.FdepthTEN(i), MyI.RoundF)
                    S(4, R) = Math.Round(RES.FdepthTEN_ULT(i), MyI.RoundF)
                Next
            End If


        End Sub


        ''' <summary>
        ''' Starts both limits at zero, so the range always contains 0 and a diagram's baseline
        ''' stays inside Width1: reactions from 5 to 20 return 0 and 20.
        ''' </summary>
        Public Shared Sub ReturnMaxMinHreact(ByRef MyN As Integer, ByRef MyRYmin As Double, ByRef MyRYmax As Double, ByRef S As StressPoint)

            MyRYmin = 0
            MyRYmax = 0
            For iW As Integer = 0 To S.PYpileRES.GetUpperBound(0)
                MyRYmax = System.Math.Max(MyRYmax, S.PYpileRES(iW).HReaction)
                MyRYmin = System.Math.Min(MyRYmin, S.PYpileRES(iW).HReaction)
            Next

        End Sub

        ''' <summary>
        ''' Takes both segment-end moments of every node; with OptConsiderCAP the positive capacity
        ''' McapR widens the maximum and the negated magnitude of McapL widens the minimum.
        ''' </summary>
        Public Shared Sub ReturnMaxMinMoment(ByRef MyN As Integer, ByRef MyMmin As Double, ByRef MyMmax As Double, ByRef S As StressPoint, ByVal OptConsiderCAP As Boolean)

            MyMmin = 0 : MyMmax = 0
            For iW As Integer = 0 To S.PYpileRES.GetUpperBound(0)
                MyMmax = System.Math.Max(MyMmax, S.PYpileRES(iW).MBOT)
                MyMmax = System.Math.Max(MyMmax, S.PYpileRES(iW).MTOP)
                MyMmin = System.Math.Min(MyMmin, S.PYpileRES(iW).MBOT)
                MyMmin = System.Math.Min(MyMmin, S.PYpileRES(iW).MTOP)
            Next

            If OptConsiderCAP = True Then
                For i As Integer = 0 To S.PYpileRES.GetUpperBound(0)
                    MyMmax = System.Math.Max(MyMmax, S.PYpileRES(i).McapR)
                    MyMmin = System.Math.Min(MyMmin, -System.Math.Abs(S.PYpileRES(i).McapL))
                Next
            End If

        End Sub

        ''' <summary>
        ''' Takes both segment-end shears of every node, starting from zero like the other helpers.
        ''' </summary>
        Public Shared Sub ReturnMaxMinShear(ByRef MyN As Integer, ByRef MyVmin As Double, ByRef MyVmax As Double, ByRef S As StressPoint)

            MyVmin = 0 : MyVmax = 0
            For iW As Integer = 0 To S.PYpileRES.GetUpperBound(0)
                MyVmax = System.Math.Max(MyVmax, S.PYpileRES(iW).VBOT)
                MyVmax = System.Math.Max(MyVmax, S.PYpileRES(iW).VTOP)

                MyVmin = System.Math.Min(MyVmin, S.PYpileRES(iW).VBOT)
                MyVmin = System.Math.Min(MyVmin, S.PYpileRES(iW).VTOP)
            Next

        End Sub

        ''' <summary>
        ''' Displacement extremes, starting from zero so the range includes the undeflected line.
        ''' </summary>
        Public Shared Sub ReturnMaxMinDX(ByRef MyN As Integer, ByRef MyDXmin As Double, ByRef MyDXmax As Double, ByRef S As StressPoint)

            MyDXmin = 0 : MyDXmax = 0
            For iW As Integer = 0 To S.PYpileRES.GetUpperBound(0)
                MyDXmax = System.Math.Max(MyDXmax, S.PYpileRES(iW).DX)
                MyDXmin = System.Math.Min(MyDXmin, S.PYpileRES(iW).DX)
            Next

        End Sub

        ''' <summary>
        ''' The maximum uses the top axial force and the minimum the bottom axial force of each
        ''' node. With the capacity option, Pcap widens the side matching the sign of Paxial: a
        ''' positive Paxial can raise the maximum to Pcap, a negative one lower the minimum to
        ''' -Pcap.
        ''' </summary>
        Public Shared Sub ReturnMaxMinP(ByRef MyN As Integer, ByRef MyPmin As Double, ByRef MyPmax As Double, ByRef S As StressPoint, ByVal OptConsiderCap As Boolean)

            MyPmin = 0 : MyPmax = 0
            If OptConsiderCap = True Then
                For iW As Integer = 0 To S.PYpileRES.GetUpperBound(0)
                    MyPmax = System.Math.Max(MyPmax, S.PYpileRES(iW).Paxial)
                    MyPmin = System.Math.Min(MyPmin, S.PYpileRES(iW).PaxialBot)

                    If S.PYpileRES(iW).Paxial >= 0 Then
                        MyPmax = System.Math.Max(MyPmax, S.PYpileRES(iW).Pcap)
                    Else
                        MyPmin = System.Math.Min(MyPmin, -S.PYpileRES(iW).Pcap)
                    End If
                Next
            Else
                For iW As Integer = 0 To S.PYpileRES.GetUpperBound(0)
                    MyPmax = System.Math.Max(MyPmax, S.PYpileRES(iW).Paxial)
                    MyPmin = System.Math.Min(MyPmin, S.PYpileRES(iW).PaxialBot)
                Next
            End If

        End Sub

        ''' <summary>
        ''' Unlike the helpers above, the extremes come straight from the array, so the range need
        ''' not include zero.
        ''' </summary>
        Public Shared Sub ReturnMaxMinSideShear(ByRef MyN As Integer, ByRef MyMmin As Double, ByRef MyMmax As Double, ByRef S As StressPoint)

            MyMmin = Mod_Math.Array_FindMin(S.tf_shaft)
            MyMmax = Mod_Math.Array_FindMax(S.tf_shaft)


        End Sub

        ''' <summary>
        ''' Extremes of the c array, taken without forcing zero into the range.
        ''' </summary>
        Public Shared Sub ReturnMaxMinSuOrC(ByRef MyN As Integer, ByRef MyMmin As Double, ByRef MyMmax As Double, ByRef S As StressPoint)

            MyMmin = Mod_Math.Array_FindMin(S.c)
            MyMmax = Mod_Math.Array_FindMax(S.c)


        End Sub


        ''' <summary>
        ''' Draws the bending moment diagram: each node contributes its top and bottom moment,
        ''' negated before plotting. Any error jumps to L0 and the diagram is left out.
        ''' </summary>
        Public Shared Sub Draw_Pile_Moments(ByRef g As System.Drawing.Graphics, ByVal MyN As Integer, ByRef W As StressPoint, ByVal MyG As GraphSetting, ByVal SCLDraw As Double, ByVal Xo As Double, ByVal Yo As Double, ByRef MyFillBrush As SolidBrush, ByRef Offset As Double, ByRef MyI As ProjectInformation)
            On Error GoTo L0

            Dim TempsngArray1() As Double, TempsngArray2() As Double
            Dim i As Integer

            ReDim TempsngArray1(W.PYpileRES.GetUpperBound(0))
            ReDim TempsngArray2(W.PYpileRES.GetUpperBound(0))
            For i = 0 To W.PYpileRES.GetUpperBound(0)
                TempsngArray1(i) = -W.PYpileRES(i).MTOP
                TempsngArray2(i) = -W.PYpileRES(i).MBOT
            Next
            Draw_Along_Points(g, W, MyG, SCLDraw, Xo, Yo, MyFillBrush, System.Drawing.Pens.Black, Offset, TempsngArray1, TempsngArray2, MyI.RoundM, MyI.UnitM, False, True)

L0:
        End Sub


        ''' <summary>
        ''' Draws moment capacity as two unfilled red outlines, one at McapR and one at -McapL, on
        ''' the moment diagram's scale and offset. The pen is disposed at L0 on both the normal and
        ''' the error path.
        ''' </summary>
        Public Shared Sub Draw_PileCap_Moment(ByRef g As System.Drawing.Graphics, ByVal MyN As Integer, ByRef W As StressPoint, ByVal MyG As GraphSetting, ByVal SCLDraw As Double, ByVal Xo As Double, ByVal Yo As Double, ByRef MyFillBrush As SolidBrush, ByRef Offset As Double, ByRef MyI As ProjectInformation)
            On Error GoTo L0

            Dim TempsngArray1() As Double, TempsngArray2() As Double
            Dim i As Integer
            Dim newPen As System.Drawing.Pen
            newPen = New System.Drawing.Pen(Brushes.Red, 2)
            '--------------------------------------

            ReDim TempsngArray1(W.PYpileRES.GetUpperBound(0))
            ReDim TempsngArray2(W.PYpileRES.GetUpperBound(0))
            For i = 0 To W.PYpileRES.GetUpperBound(0)
                TempsngArray1(i) = W.PYpileRES(i).McapR
                TempsngArray2(i) = W.PYpileRES(i).McapR
            Next

            Draw_Along_Points(g, W, MyG, SCLDraw, Xo, Yo, MyFillBrush, newPen, Offset, TempsngArray1, TempsngArray2, MyI.RoundM, MyI.UnitM, False, True, False)

            For i = 0 To W.PYpileRES.GetUpperBound(0)
                TempsngArray1(i) = -W.PYpileRES(i).McapL
                TempsngArray2(i) = -W.PYpileRES(i).McapL
            Next
            Draw_Along_Points(g, W, MyG, SCLDraw, Xo, Yo, MyFillBrush, newPen, Offset, TempsngArray1, TempsngArray2, MyI.RoundM, MyI.UnitM, False, True, False)
            '-----------------------------------------------------------------------------------------

L0:
            If newPen IsNot Nothing Then newPen.Dispose()
        End Sub

        ''' <summary>
        ''' Per-unit-length variant: both capacities are divided by Hspace and labelled in moment
        ''' units per length unit.
        ''' </summary>
        Public Shared Sub Draw_PileCap_Moment(ByRef g As System.Drawing.Graphics, ByVal MyN As Integer, ByRef W As StressPoint, ByVal MyG As GraphSetting, ByVal SCLDraw As Double, ByVal Xo As Double, ByVal Yo As Double, ByRef MyFillBrush As SolidBrush, ByRef Offset As Double, ByRef Hspace As Double, ByRef MyI As ProjectInformation)
            On Error GoTo L0

            Dim TempsngArray1() As Double, TempsngArray2() As Double
            Dim i As Integer
            Dim newPen As System.Drawing.Pen
            newPen = New System.Drawing.Pen(Brushes.Red, 2)
            '--------------------------------------

            ReDim TempsngArray1(W.PYpileRES.GetUpperBound(0))
            ReDim TempsngArray2(W.PYpileRES.GetUpperBound(0))
            For i = 0 To W.PYpileRES.GetUpperBound(0)
                TempsngArray1(i) = W.PYpileRES(i).McapR / Hspace
                TempsngArray2(i) = W.PYpileRES(i).McapR / Hspace
            Next

            Draw_Along_Points(g, W, MyG, SCLDraw, Xo, Yo, MyFillBrush, newPen, Offset, TempsngArray1, TempsngArray2, MyI.RoundM, MyI.UnitM & "/" & MyI.UnitL, False, True, False)

            For i = 0 To W.PYpileRES.GetUpperBound(0)
                TempsngArray1(i) = -W.PYpileRES(i).McapL / Hspace
                TempsngArray2(i) = -W.PYpileRES(i).McapL / Hspace
            Next
            Draw_Along_Points(g, W, MyG, SCLDraw, Xo, Yo, MyFillBrush, newPen, Offset, TempsngArray1, TempsngArray2, MyI.RoundM, MyI.UnitM & "/" & MyI.UnitL, False, True, False)
            '-----------------------------------------------------------------------------------------

L0:
            If newPen IsNot Nothing Then newPen.Dispose()
        End Sub


        ''' <summary>
        ''' Draws the shear diagram from top and bottom shears, so a jump at a node shows as a step,
        ''' with optional capacity lines in a crimson pen.
        ''' </summary>
        Public Shared Sub Draw_Pile_Shears(ByRef g As System.Drawing.Graphics, ByVal MyN As Integer, ByRef W As StressPoint, ByVal MyG As GraphSetting, ByVal SCLDraw As Double, ByVal Xo As Double, ByVal Yo As Double, ByRef MyFillBrush As SolidBrush, ByRef Offset As Double, ByRef MyI As ProjectInformation)
            On Error GoTo L0

            Dim TempsngArray1() As Double, TempsngArray2() As Double
            Dim i As Integer

            Dim newPen As System.Drawing.Pen
            newPen = New System.Drawing.Pen(Brushes.Crimson, 2)
            '--------------------------------------

            ReDim TempsngArray1(W.PYpileRES.GetUpperBound(0))
            ReDim TempsngArray2(W.PYpileRES.GetUpperBound(0))

            For i = 0 To W.PYpileRES.GetUpperBound(0)
                TempsngArray1(i) = W.PYpileRES(i).VTOP
                TempsngArray2(i) = W.PYpileRES(i).VBOT
            Next

            Draw_Along_Points(g, W, MyG, SCLDraw, Xo, Yo, MyFillBrush, System.Drawing.Pens.Black, Offset, TempsngArray1, TempsngArray2, MyI.RoundF, MyI.UnitF, False, True)

            ' Capacity lines at minus and plus VcapTOP are open outlines on the same scale and
            ' offset as the shear diagram.
            If Show_CapacityV = True Then
                For i = 0 To W.PYpileRES.GetUpperBound(0)
                    TempsngArray1(i) = -W.PYpileRES(i).VcapTOP
                    TempsngArray2(i) = -W.PYpileRES(i).VcapTOP
                Next
                Draw_Along_Points(g, W, MyG, SCLDraw, Xo, Yo, MyFillBrush, newPen, Offset, TempsngArray1, TempsngArray2, MyI.RoundF, MyI.UnitF, False, True, False)

                For i = 0 To W.PYpileRES.GetUpperBound(0)
                    TempsngArray1(i) = W.PYpileRES(i).VcapTOP
                    TempsngArray2(i) = W.PYpileRES(i).VcapTOP
                Next
                Draw_Along_Points(g, W, MyG, SCLDraw, Xo, Yo, MyFillBrush, newPen, Offset, TempsngArray1, TempsngArray2, MyI.RoundF, MyI.UnitF, False, True, False)

            End If

L0:
            If newPen IsNot Nothing Then newPen.Dispose()
        End Sub

        ''' <summary>
        ''' Both value arrays hold the same reaction, so the outline passes through one point per
        ''' node instead of stepping.
        ''' </summary>
        Public Shared Sub Draw_Pile_LateralSoilReactions(ByRef g As System.Drawing.Graphics, ByVal MyN As Integer, ByRef W As StressPoint, ByVal MyG As GraphSetting, ByVal SCLDraw As Double, ByVal Xo As Double, ByVal Yo As Double, ByRef MyFillBrush As SolidBrush, ByRef Offset As Double, ByRef MyI As ProjectInformation)
            On Error GoTo L0

            Dim TempsngArray1() As Double, TempsngArray2() As Double
            Dim i As Integer

            ReDim TempsngArray1(W.PYpileRES.GetUpperBound(0))
            ReDim TempsngArray2(W.PYpileRES.GetUpperBound(0))

            For i = 0 To W.PYpileRES.GetUpperBound(0)
                TempsngArray1(i) = W.PYpileRES(i).HReaction
                TempsngArray2(i) = W.PYpileRES(i).HReaction
            Next
            Draw_Along_Points(g, W, MyG, SCLDraw, Xo, Yo, MyFillBrush, System.Drawing.Pens.Black, Offset, TempsngArray1, TempsngArray2, MyI.RoundF, MyI.UnitF, False, True)

L0:
        End Sub


        ''' <summary>
        ''' Draws the axial load distribution from Paxial at the top and PaxialBot at the bottom of
        ''' each node; with OptShowCap the capacity is drawn first as an orange-filled outline in a
        ''' red pen, under the diagram.
        ''' </summary>
        Public Shared Sub Draw_Pile_AxialLoadDistribution(ByRef g As System.Drawing.Graphics, ByVal MyN As Integer, ByRef W As StressPoint, ByVal MyG As GraphSetting, ByVal SCLDraw As Double, ByVal Xo As Double, ByVal Yo As Double, ByRef MyFillBrush As SolidBrush, ByRef Offset As Double, ByRef OptShowCap As Boolean, ByRef MyI As ProjectInformation)
            On Error GoTo L0

            Dim TempsngArray1() As Double, TempsngArray2() As Double
            Dim i As Integer

            ReDim TempsngArray1(W.PYpileRES.GetUpperBound(0))
            ReDim TempsngArray2(W.PYpileRES.GetUpperBound(0))
            If OptShowCap = True Then
                For i = 0 To W.PYpileRES.GetUpperBound(0)
                    TempsngArray1(i) = W.PYpileRES(i).Pcap
                    TempsngArray2(i) = W.PYpileRES(i).Pcap
                Next


                Dim newPen As System.Drawing.Pen
                newPen = New System.Drawing.Pen(Drawing.Color.Red, 2)


                Draw_Along_Points(g, W, MyG, SCLDraw, Xo, Yo, System.Drawing.Brushes.Orange, newPen, Offset, TempsngArray1, TempsngArray2, MyI.RoundF, MyI.UnitF, False, True)
                ' This pen is disposed only on the normal path, since the error path jumps past
                ' this line.
                newPen.Dispose()
            End If

            For i = 0 To W.PYpileRES.GetUpperBound(0)
                TempsngArray1(i) = W.PYpileRES(i).Paxial
                TempsngArray2(i) = W.PYpileRES(i).PaxialBot
            Next
            Draw_Along_Points(g, W, MyG, SCLDraw, Xo, Yo, MyFillBrush, System.Drawing.Pens.Black, Offset, TempsngArray1, TempsngArray2, MyI.RoundF, MyI.UnitF, False, True)


L0:
        End Sub

        ''' <summary>
        ''' Displacement diagram, one value per node, labelled with the displacement rounding and
        ''' distance unit.
        ''' </summary>
        Public Shared Sub Draw_Pile_LateralDisplacements(ByRef g As System.Drawing.Graphics, ByVal MyN As Integer, ByRef W As StressPoint, ByVal MyG As GraphSetting, ByVal SCLDraw As Double, ByVal Xo As Double, ByVal Yo As Double, ByRef MyFillBrush As SolidBrush, ByRef Offset As Double, ByRef MyI As ProjectInformation)

            On Error GoTo L0

            Dim TempsngArray1() As Double, TempsngArray2() As Double
            Dim i As Integer

            ReDim TempsngArray1(W.PYpileRES.GetUpperBound(0))
            ReDim TempsngArray2(W.PYpileRES.GetUpperBound(0))
            For i = 0 To W.PYpileRES.GetUpperBound(0)
                TempsngArray1(i) = W.PYpileRES(i).DX
                TempsngArray2(i) = W.PYpileRES(i).DX
            Next
            Draw_Along_Points(g, W, MyG, SCLDraw, Xo, Yo, MyFillBrush, System.Drawing.Pens.Black, Offset, TempsngArray1, TempsngArray2, MyI.RoundDX, MyI.UnitD, False, True)

L0:
        End Sub

        ''' <summary>
        ''' Side shear diagram from tf_shaft, outlined with the pen in DrawResultsSettings(44).
        ''' </summary>
        Public Shared Sub Draw_Pile_SideShear(ByRef g As System.Drawing.Graphics, ByVal MyN As Integer, ByRef W As StressPoint, ByVal MyG As GraphSetting, ByVal SCLDraw As Double, ByVal Xo As Double, ByVal Yo As Double, ByRef MyFillBrush As SolidBrush, ByRef Offset As Double, ByRef MyI As ProjectInformation)
            On Error GoTo L0

            Dim TempsngArray1() As Double, TempsngArray2() As Double
            Dim i As Integer

            ReDim TempsngArray1(W.tf_shaft.GetUpperBound(0))
            ReDim TempsngArray2(W.tf_shaft.GetUpperBound(0))
            For i = 0 To W.tf_shaft.GetUpperBound(0)
                TempsngArray1(i) = W.tf_shaft(i)
                TempsngArray2(i) = W.tf_shaft(i)
            Next
            Draw_Along_Points(g, W, MyG, SCLDraw, Xo, Yo, MyFillBrush, DrawResultsSettings(44).MyPen, Offset, TempsngArray1, TempsngArray2, MyI.RoundF, MyI.UnitS, False, True)


L0:
        End Sub

        ''' <summary>
        ''' Array sizes come from tf_shaft while the values come from c, so c needs at least as many
        ''' entries as tf_shaft.
        ''' </summary>
        Public Shared Sub Draw_Pile_SuOrC(ByRef g As System.Drawing.Graphics, ByVal MyN As Integer, ByRef W As StressPoint, ByVal MyG As GraphSetting, ByVal SCLDraw As Double, ByVal Xo As Double, ByVal Yo As Double, ByRef MyFillBrush As SolidBrush, ByRef Offset As Double, ByRef MyI As ProjectInformation)

            On Error GoTo L0

            Dim TempsngArray1() As Double, TempsngArray2() As Double
            Dim i As Integer

            ReDim TempsngArray1(W.tf_shaft.GetUpperBound(0))
            ReDim TempsngArray2(W.tf_shaft.GetUpperBound(0))

            For i = 0 To W.tf_shaft.GetUpperBound(0)
                TempsngArray1(i) = W.c(i)
                TempsngArray2(i) = W.c(i)
            Next

            Draw_Along_Points(g, W, MyG, SCLDraw, Xo, Yo, MyFillBrush, DrawResultsSettings(48).MyPen, Offset, TempsngArray1, TempsngArray2, MyI.RoundF, MyI.UnitS, False, True)

L0:
        End Sub

        ''' <summary>
        ''' Builds and fills a closed outline of values along the pile. Each node's base point is
        ''' its X and Z in pixels, moved along the TotalAngle direction by Offset model units times
        ''' the scale and by the value times SCLDraw pixels. Each node adds two vertices, VALI then
        ''' VALJ, so a difference between a segment's top and bottom value shows as a step. The
        ''' outline starts and ends on the offset baseline and is closed, so the fill lies between
        ''' baseline and diagram.
        ''' </summary>
        Public Shared Sub Draw_Along_Points(ByRef g As System.Drawing.Graphics, ByRef W As StressPoint, ByVal MyG As GraphSetting, ByVal SCLDraw As Double, ByVal Xo As Double, ByVal Yo As Double, ByRef MyFillBrush As SolidBrush, ByVal MyPen As System.Drawing.Pen, ByRef Offset As Double, ByRef VALI() As Double, ByRef VALJ() As Double, ByVal iR As Integer, ByVal MyUnit As _
        String, ByRef OptTypeValSwitch As Boolean, ByRef Show_MinMaxB As Boolean)

            Dim MyFont As New Font("Arial", 8, FontStyle.Regular)
            Dim MyBrush As New SolidBrush(Color.Black)
            Dim BlackBrush As New SolidBrush(Color.Black)
            Dim IP As Integer, IC As Integer, MinIntervalX As Double
            Dim Xtemp, Ytemp, TempYint As Integer
            Dim SCX, SCY As Double

            SCX = MyG.ScaleX
            SCY = MyG.ScaleY
            Dim myPath1 As New Drawing2D.GraphicsPath()

            Try

                ' VALI sets the node count; W.X, W.Z and VALJ need at least as many entries.
                IP = VALI.GetUpperBound(0)

                Dim TotalAngle As Double
                ' TotalAngle is the angle Mod_Math.FindAnglefromX reports between the last and
                ' first node, plus 90°, so offsets and values move across the pile's chord rather
                ' than along it.
                TotalAngle = Mod_Math.FindAnglefromX(W.X(IP), W.Z(IP), W.X(0), W.Z(0))
                TotalAngle += 90.0# * Math.PI / 180.0#
                IC = 0
                ' Baseline start at node 0: Offset = 10 model units with SCX = 4 moves 40 pixels
                ' along the TotalAngle direction.
                Ytemp = Yo + (MyG.Ymax - W.Z(IC)) * SCY + Offset * Math.Sin(TotalAngle) * SCY
                Xtemp = Xo + (W.X(IC) - MyG.Xmin) * SCX - Offset * Math.Cos(TotalAngle) * SCX

                Dim X1, Y1, Y2, X2 As Integer
                For IC = 0 To IP
                    ' A value of 5 with SCLDraw = -2 adds -10 pixels along the same direction; the
                    ' results land in Integer variables, so coordinates are rounded to whole
                    ' pixels.
                    Y1 = Yo + (MyG.Ymax - W.Z(IC)) * SCY + VALI(IC) * SCLDraw * Math.Sin(TotalAngle) + Offset * Math.Sin(TotalAngle) * SCY    'compute X and Y values for point i+1
                    X1 = Xo + (W.X(IC) - MyG.Xmin) * SCX - VALI(IC) * SCLDraw * Math.Cos(TotalAngle) - Offset * Math.Cos(TotalAngle) * SCX
                    myPath1.AddLine(Xtemp, Ytemp, X1, Y1)

                    Y2 = Yo + (MyG.Ymax - W.Z(IC)) * SCY + VALJ(IC) * SCLDraw * Math.Sin(TotalAngle) + Offset * Math.Sin(TotalAngle) * SCY    'compute X and Y values for point i+1
                    X2 = Xo + (W.X(IC) - MyG.Xmin) * SCX - VALJ(IC) * SCLDraw * Math.Cos(TotalAngle) - Offset * Math.Cos(TotalAngle) * SCX
                    myPath1.AddLine(X1, Y1, X2, Y2)
                    Xtemp = X2 : Ytemp = Y2
                Next IC
                'add back line to start
                IC = IP
                ' Returns to the baseline at the last node; CloseFigure then runs back along the
                ' baseline to the start.
                Ytemp = Yo + (MyG.Ymax - W.Z(IC)) * SCY + Offset * Math.Sin(TotalAngle) * SCY    'compute X and Y values for point i+1
                Xtemp = Xo + (W.X(IC) - MyG.Xmin) * SCX - Offset * Math.Cos(TotalAngle) * SCX
                myPath1.AddLine(X2, Y2, Xtemp, Ytemp)
                myPath1.CloseFigure()


                Dim ShowTranLevel1 As Integer
                ' Fill transparency is at least 25, whatever the global ShowTransparentLevel, with
                ' the colour built by ReturnColor from the caller's brush.
                ShowTranLevel1 = System.Math.Max(ShowTransparentLevel, 25.0#)
                BlackBrush.Color = ReturnColor(ShowTransparentModel, ShowTranLevel1, MyFillBrush.Color)

                'fill pile result
                g.FillPath(BlackBrush, myPath1)

                'draw the pile result
                g.DrawPath(MyPen, myPath1)

            Catch exc As Exception

            End Try
            ' These objects are released after the Try, so they are disposed even when building or
            ' drawing the path fails; such failures are swallowed and drawing stops where they
            ' occurred.
            myPath1.Dispose()
            BlackBrush.Dispose()
            MyBrush.Dispose()
            MyFont.Dispose()

            'show max and min if requested
            If Show_MinMaxB = True Then
                ' Labels reuse the same value arrays, scale and offset as the outline.
                Call PlotValuesLocalMaximaMin(g, W, MyG, SCLDraw, Xo, Yo, MyFillBrush, MyPen, Offset, VALI, VALJ, iR, MyUnit, OptTypeValSwitch)
            End If

        End Sub


        ''' <summary>
        ''' Same geometry as the overload above. With OptFill False the outline is open and
        ''' unfilled: it starts at node 1's VALI point and has no baseline return, so at least two
        ''' nodes are needed.
        ''' </summary>
        Public Shared Sub Draw_Along_Points(ByRef g As System.Drawing.Graphics, ByRef W As StressPoint, ByVal MyG As GraphSetting, ByVal SCLDraw As Double, ByVal Xo As Double, ByVal Yo As Double, ByRef MyFillBrush As SolidBrush, ByVal MyPen As System.Drawing.Pen, ByRef Offset As Double, ByRef VALI() As Double, ByRef VALJ() As Double, ByVal iR As Integer, ByVal MyUnit As _
        String, ByRef OptTypeValSwitch As Boolean, ByRef Show_MinMaxB As Boolean, ByVal OptFill As Boolean)

            Dim MyFont As New Font("Arial", 8, FontStyle.Regular)
            Dim MyBrush As New SolidBrush(Color.Black)
            Dim BlackBrush As New SolidBrush(Color.Black)
            Dim IP As Integer, IC As Integer, MinIntervalX As Double
            Dim Xtemp, Ytemp, TempYint As Integer
            Dim SCX, SCY As Double

            SCX = MyG.ScaleX
            SCY = MyG.ScaleY

            Dim myPath1 As New Drawing2D.GraphicsPath()
            Try

                IP = VALI.GetUpperBound(0)

                Dim TotalAngle As Double
                TotalAngle = Mod_Math.FindAnglefromX(W.X(IP), W.Z(IP), W.X(0), W.Z(0))
                TotalAngle += 90.0# * Math.PI / 180.0#
                If OptFill = True Then
                    IC = 0
                    Ytemp = Yo + (MyG.Ymax - W.Z(IC)) * SCY + Offset * Math.Sin(TotalAngle) * SCY
                    Xtemp = Xo + (W.X(IC) - MyG.Xmin) * SCX - Offset * Math.Cos(TotalAngle) * SCX
                Else
                    ' The first segment then runs from node 1's point back to node 0's point
                    ' before the loop walks forward.
                    IC = 1
                    Ytemp = Yo + (MyG.Ymax - W.Z(IC)) * SCY + VALI(IC) * SCLDraw * Math.Sin(TotalAngle) + Offset * Math.Sin(TotalAngle) * SCY
                    Xtemp = Xo + (W.X(IC) - MyG.Xmin) * SCX - VALI(IC) * SCLDraw * Math.Cos(TotalAngle) - Offset * Math.Cos(TotalAngle) * SCX
                End If

                Dim X1, Y1, Y2, X2 As Integer                   'compute X and Y values for point i+1
                For IC = 0 To IP
                    Y1 = Yo + (MyG.Ymax - W.Z(IC)) * SCY + VALI(IC) * SCLDraw * Math.Sin(TotalAngle) + Offset * Math.Sin(TotalAngle) * SCY    'compute X and Y values for point i+1
                    X1 = Xo + (W.X(IC) - MyG.Xmin) * SCX - VALI(IC) * SCLDraw * Math.Cos(TotalAngle) - Offset * Math.Cos(TotalAngle) * SCX
                    myPath1.AddLine(Xtemp, Ytemp, X1, Y1)

                    Y2 = Yo + (MyG.Ymax - W.Z(IC)) * SCY + VALJ(IC) * SCLDraw * Math.Sin(TotalAngle) + Offset * Math.Sin(TotalAngle) * SCY    'compute X and Y values for point i+1
                    X2 = Xo + (W.X(IC) - MyG.Xmin) * SCX - VALJ(IC) * SCLDraw * Math.Cos(TotalAngle) - Offset * Math.Cos(TotalAngle) * SCX
                    myPath1.AddLine(X1, Y1, X2, Y2)
                    Xtemp = X2 : Ytemp = Y2
                Next IC
                'add back line to start
                '-----------------------------------------------------------------
                If OptFill = True Then
                    IC = IP
                    Ytemp = Yo + (MyG.Ymax - W.Z(IC)) * SCY + Offset * Math.Sin(TotalAngle) * SCY    'compute X and Y values for point i+1
                    Xtemp = Xo + (W.X(IC) - MyG.Xmin) * SCX - Offset * Math.Cos(TotalAngle) * SCX
                    myPath1.AddLine(X2, Y2, Xtemp, Ytemp)
                End If
                If OptFill = True Then
                    myPath1.CloseFigure()
                End If

                If OptFill = True Then
                    Dim ShowTranLevel1 As Integer
                    ShowTranLevel1 = System.Math.Max(ShowTransparentLevel, 25.0#)
                    BlackBrush.Color = ReturnColor(ShowTransparentModel, ShowTranLevel1, MyFillBrush.Color)

                    'fill pile result
                    g.FillPath(BlackBrush, myPath1)
                End If

                'draw the pile result
                g.DrawPath(MyPen, myPath1)


            Catch exc As Exception
            End Try
            myPath1.Dispose()
            BlackBrush.Dispose()
            MyBrush.Dispose()
            MyFont.Dispose()

            'show max and min if requested
            If Show_MinMaxB = True Then
                Call PlotValuesLocalMaximaMin(g, W, MyG, SCLDraw, Xo, Yo, MyFillBrush, MyPen, Offset, VALI, VALJ, iR, MyUnit, OptTypeValSwitch)
            End If

        End Sub


        Public Shared Sub PlotValuesLocalMaximaMin(ByRef g As System.Drawing.Graphics, ByRef W As StressPoint, ByVal MyG As GraphSetting, ByVal SCLDraw As Double, ByVal Xo As Double, ByVal Yo As Double, ByRef MyFillBrush As SolidBrush, ByVal MyPen As System.Drawing.Pen, ByRef Offset As Double, ByRef VALI() As Double, ByRef VALJ() As Double, ByVal iR As Integer, ByRef MyUnit As String, ByRef OptTypeValSwitch As Boolean)

            Dim SCX As Double, SCY As Double
            Dim IC As Integer, IP As Integer
            Dim Xstart As Integer, Ystart As Integer
            Dim Res As String
            Dim FXI As Boolean

            SCX = MyG.ScaleX
            SCY = MyG.ScaleY

            Try
                ' Node count comes from W.Z here, not VALI, so VALI and VALJ need as many entries
                ' as W.Z.
                IP = W.Z.GetUpperBound(0)    'find integer number of data points

                Dim TotalAngle As Double
                TotalAngle = Mod_Math.FindAnglefromX(W.X(IP), W.Z(IP), W.X(0), W.Z(0))
                TotalAngle += 90.0# * Math.PI / 180.0#
                ' Mode False labels each interior node whose |VALI| is strictly greater than both
                ' neighbours: values 1, 3, 2, 5, 4 get labels at 3 and 5.
                If OptTypeValSwitch = False Then
                    For IC = 1 To IP - 1
                        If System.Math.Abs(VALI(IC)) > System.Math.Abs(VALI(IC - 1)) And System.Math.Abs(VALI(IC)) > System.Math.Abs(VALI(IC + 1)) Then
                            Ystart = Yo + (MyG.Ymax - W.Z(IC)) * SCY + VALI(IC) * SCLDraw * Math.Sin(TotalAngle) + Offset * Math.Sin(TotalAngle) * SCY
                            Xstart = Xo + (W.X(IC) - MyG.Xmin) * SCX - VALI(IC) * SCLDraw * Math.Cos(TotalAngle) - Offset * Math.Cos(TotalAngle) * SCX
                            Res = System.Math.Round(VALI(IC), iR) & MyUnit
                            g.DrawString(Res, MyFontSmall, Brushes.Black, Xstart, Ystart)
                            FXI = True
                        End If
                    Next IC
                    ' With no local maximum, the VALJ values at the first and last node are
                    ' labelled instead, skipping zeros.
                    If FXI = False Then          'just draw end valJ values
                        IC = 0
                        Ystart = Yo + (MyG.Ymax - W.Z(IC)) * SCY + VALJ(IC) * SCLDraw * Math.Sin(TotalAngle) + Offset * Math.Sin(TotalAngle) * SCY
                        Xstart = Xo + (W.X(IC) - MyG.Xmin) * SCX - VALJ(IC) * SCLDraw * Math.Cos(TotalAngle) - Offset * Math.Cos(TotalAngle) * SCX
                        If VALJ(IC) <> 0 Then
                            Res = System.Math.Round(VALJ(IC), iR) & MyUnit
                            g.DrawString(Res, MyFontSmall, Brushes.Black, Xstart, Ystart)
                        End If
                        IC = IP
                        Ystart = Yo + (MyG.Ymax - W.Z(IC)) * SCY + VALJ(IC) * SCLDraw * Math.Sin(TotalAngle) + Offset * Math.Sin(TotalAngle) * SCY
                        Xstart = Xo + (W.X(IC) - MyG.Xmin) * SCX - VALJ(IC) * SCLDraw * Math.Cos(TotalAngle) - Offset * Math.Cos(TotalAngle) * SCX
                        If VALJ(IC) <> 0 Then
                            Res = System.Math.Round(VALJ(IC), iR) & MyUnit
                            g.DrawString(Res, MyFontSmall, Brushes.Black, Xstart, Ystart)
                        End If
                    Else        'one or more value I detected
                        ' With at least one local maximum, the first node is labelled only when
                        ' VALI there is non-zero, and the last node when its VALJ is non-zero.
                        If VALI(0) <> 0 Then        'just draw end valJ values
                            IC = 0
                            Ystart = Yo + (MyG.Ymax - W.Z(IC)) * SCY + VALJ(IC) * SCLDraw * Math.Sin(TotalAngle) + Offset * Math.Sin(TotalAngle) * SCY
                            Xstart = Xo + (W.X(IC) - MyG.Xmin) * SCX - VALJ(IC) * SCLDraw * Math.Cos(TotalAngle) - Offset * Math.Cos(TotalAngle) * SCX
                            Res = System.Math.Round(VALJ(IC), iR) & MyUnit
                            g.DrawString(Res, MyFontSmall, Brushes.Black, Xstart, Ystart)
                        End If
                        IC = IP
                        Ystart = Yo + (MyG.Ymax - W.Z(IC)) * SCY + VALJ(IC) * SCLDraw * Math.Sin(TotalAngle) + Offset * Math.Sin(TotalAngle) * SCY
                        Xstart = Xo + (W.X(IC) - MyG.Xmin) * SCX - VALJ(IC) * SCLDraw * Math.Cos(TotalAngle) - Offset * Math.Cos(TotalAngle) * SCX
                        If VALJ(IC) <> 0 Then
                            Res = System.Math.Round(VALJ(IC), iR) & MyUnit
                            g.DrawString(Res, MyFontSmall, Brushes.Black, Xstart, Ystart)
                        End If
                    End If
                Else        'just draw end valJ values
                    ' Mode True labels the first VALJ, both values at every interior node where
                    ' VALI and VALJ differ, and the last VALI, marking each jump.
                    IC = 0
                    Ystart = Yo + (MyG.Ymax - W.Z(IC)) * SCY + VALJ(IC) * SCLDraw * Math.Sin(TotalAngle) + Offset * Math.Sin(TotalAngle) * SCY
                    Xstart = Xo + (W.X(IC) - MyG.Xmin) * SCX - VALJ(IC) * SCLDraw * Math.Cos(TotalAngle) - Offset * Math.Cos(TotalAngle) * SCX
                    Res = System.Math.Round(VALJ(IC), iR) & MyUnit
                    g.DrawString(Res, MyFontSmall, Brushes.Black, Xstart, Ystart)
                    For IC = 1 To IP - 1
                        If VALI(IC) <> VALJ(IC) Then
                            Ystart = Yo + (MyG.Ymax - W.Z(IC)) * SCY + VALI(IC) * SCLDraw * Math.Sin(TotalAngle) + Offset * Math.Sin(TotalAngle) * SCY
                            Xstart = Xo + (W.X(IC) - MyG.Xmin) * SCX - VALI(IC) * SCLDraw * Math.Cos(TotalAngle) - Offset * Math.Cos(TotalAngle) * SCX
                            Res = System.Math.Round(VALI(IC), iR) & MyUnit
                            g.DrawString(Res, MyFontSmall, Brushes.Black, Xstart, Ystart)
                            Ystart = Yo + (MyG.Ymax - W.Z(IC)) * SCY + VALJ(IC) * SCLDraw * Math.Sin(TotalAngle) + Offset * Math.Sin(TotalAngle) * SCY
                            Xstart = Xo + (W.X(IC) - MyG.Xmin) * SCX - VALJ(IC) * SCLDraw * Math.Cos(TotalAngle) - Offset * Math.Cos(TotalAngle) * SCX
                            Res = System.Math.Round(VALJ(IC), iR) & MyUnit
                            g.DrawString(Res, MyFontSmall, Brushes.Black, Xstart, Ystart)
                        End If
                    Next IC
                    IC = IP
                    Ystart = Yo + (MyG.Ymax - W.Z(IC)) * SCY + VALI(IC) * SCLDraw * Math.Sin(TotalAngle) + Offset * Math.Sin(TotalAngle) * SCY
                    Xstart = Xo + (W.X(IC) - MyG.Xmin) * SCX - VALI(IC) * SCLDraw * Math.Cos(TotalAngle) - Offset * Math.Cos(TotalAngle) * SCX
                    Res = System.Math.Round(VALI(IC), iR) & MyUnit
                    g.DrawString(Res, MyFontSmall, Brushes.Black, Xstart, Ystart)
                End If

            Catch exc As Exception
            End Try

        End Sub

        ''' <summary>
        ''' Fills a stress point with synthetic results: one full sine of amplitude 40 for moment,
        ''' shear falling linearly from IP / 2 to -IP / 2, and displacement falling from 2 to 0.
        ''' With IP = 4 the moments are 0, 40, 0, -40, 0, shears 2, 1, 0, -1, -2 and displacements
        ''' 2, 1.5, 1, 0.5, 0.
        ''' </summary>
        Public Shared Sub PassSampleDataToMomentShearDX(ByRef W As StressPoint)

            Dim IP, IC As Integer

            IP = W.PYpileRES.GetUpperBound(0)
            For IC = 0 To IP
                W.PYpileRES(IC).MTOP = 40.0# * Math.Sin(IC / IP * 2.0# * Math.PI)
                W.PYpileRES(IC).MBOT = W.PYpileRES(IC).MTOP
                W.PYpileRES(IC).VTOP = (IP / 2.0#) - IC
                W.PYpileRES(IC).VBOT = W.PYpileRES(IC).VTOP
                W.PYpileRES(IC).DX = 2.0# - 2 * IC / (IP)
            Next

        End Sub


        ''' <summary>
        ''' Draws an axial reaction arrow with its value at the top of each RT wall pile inside the
        ''' yMIN3D to yMAX3D band, scaled by SCCLOAD.
        ''' </summary>
        Public Shared Sub DrawAxialLoadReaction(ByRef g As System.Drawing.Graphics, ByRef MyN As Integer, ByRef MyG As GraphSetting,
                                ByRef MyXo As Integer, ByRef MyYo As Integer, ByRef R As RT_Wall, ByRef S As StageHolder,
                                ByRef SCCLOAD As Double, ByRef yMIN3D As Double, ByRef yMAX3D As Double, ByRef MyI As ProjectInformation)

            'draw reaction forces at end of piles.

            If R.Piles.Count = 0 Then Exit Sub

            Dim xo As Double, yo As Double
            Dim FX As Double, zTheta As Double

            Dim myPenDraw As New Drawing.Pen(Drawing.Color.DarkGreen, 2)

            For i As Integer = 0 To R.Piles.Count - 1
                If R.Piles(i).Pile.Y >= yMIN3D And R.Piles(i).Pile.Y <= yMAX3D Then

                    ' The arrow's base is the pile's X and Z in pixels.
                    xo = MyXo + (R.Piles(i).Pile.X - MyG.Xmin) * MyG.ScaleX
                    yo = MyYo + (MyG.Ymax - R.Piles(i).Pile.Z) * MyG.ScaleY

                    FX = R.MyResults.PileRES(i).Fx(MyN) * SCCLOAD

                    ' zTheta starts from the pile angle passed through RAD; adding π further down
                    ' reverses the arrow.
                    zTheta = RAD(R.Piles(i).Pile.Angle)
                    'adjust for negative values
                    Dim str As String

                    ' Tension wins when its magnitude exceeds the compression force: Fx = 50 with
                    ' FxTension = -80 draws a reversed arrow of length 80 * SCCLOAD labelled 80,
                    ' while FxTension = -30 keeps the compression arrow labelled 50.
                    If R.MyResults.PileRES(i).FxTension(MyN) < -R.MyResults.PileRES(i).Fx(MyN) Then
                        FX = Math.Abs(R.MyResults.PileRES(i).FxTension(MyN) * SCCLOAD)
                        zTheta = zTheta + 180.0# / 180.0# * Math.PI
                        str = Math.Round(Math.Abs(R.MyResults.PileRES(i).FxTension(MyN)), MyI.RoundF) & MyI.UnitF
                    Else
                        str = Math.Round(R.MyResults.PileRES(i).Fx(MyN), MyI.RoundF) & MyI.UnitF
                    End If

                    DrawLeaderTo(g, xo, yo, FX, zTheta, 10, 0, str, myPenDraw, MyFontSmall, 0)

                End If

            Next
            ' The pen is disposed once, after all arrows.
            myPenDraw.Dispose()

        End Sub

        ''' <summary>
        ''' Colours the pile shaft by its combined or moment stress ratio, segment by segment;
        ''' nothing is drawn unless MyG.ReverseY is true. Each segment between node i and i + 1
        ''' becomes a quadrilateral whose half-widths are the shaft diameters at both ends times
        ''' MyI.ConvDX, halved. With Show_MinMax the largest ratio is written next to the shaft.
        ''' </summary>
        Public Shared Sub Draw_StressRatioOnPile(ByRef g As Drawing.Graphics, ByVal MyN As Integer, ByRef MySP As Helical_Pile, ByRef RES As HelicalPileResults, ByVal MyG As GraphSetting, ByVal Xo As Double, ByVal Yo As _
        Double, ByRef MyFont As Font, ByRef MyI As ProjectInformation)

            'for lateral, draw stress check ratio based on section capacities
            '------------------------------------------------------------------------------

            Dim YC As Integer, XC As Integer, i As Integer
            Dim MyBrush As New SolidBrush(Color.Black)
            Dim BlackBrush As New SolidBrush(Color.Black)
            Dim ScaleXtemp As Double = MyG.ScaleX
            Dim ScaleYtemp As Double = MyG.ScaleY
            Dim newBrush As New SolidBrush(Color.Blue)
            Dim Ratio As Double
            Dim D_Start As Double

            If MyG.ReverseY = True Then
                Dim myPathG1 As New Drawing2D.GraphicsPath()

                D_Start = RES.StressPoints(MyN).D_Shaft(0)
                Dim LX(3), LY(3) As Double 'array to store corners of pile shape
                Dim BetaXY As Double
                Dim SCLT As Double = MyI.ConvDX

                ' Rotation is by Angle - 90 degrees about node i; a pile at 90° needs none, so the
                ' rotate call is skipped.
                BetaXY = RAD(MySP.Angle - 90.0#)
                XC = Xo + (RES.StressPoints(MyN).X(0) - MyG.Xmin) * ScaleXtemp
                For i = 0 To RES.StressPoints(MyN).Z.GetUpperBound(0) - 1
                    LX(0) = RES.StressPoints(MyN).X(i) - RES.StressPoints(MyN).D_Shaft(i) * SCLT / 2.0#
                    LX(1) = RES.StressPoints(MyN).X(i) + RES.StressPoints(MyN).D_Shaft(i) * SCLT / 2.0#
                    LX(2) = RES.StressPoints(MyN).X(i) + RES.StressPoints(MyN).D_Shaft(i + 1) * SCLT / 2.0#
                    LX(3) = RES.StressPoints(MyN).X(i) - RES.StressPoints(MyN).D_Shaft(i + 1) * SCLT / 2.0#
                    LY(0) = RES.StressPoints(MyN).Z(i)
                    LY(1) = LY(0)
                    LY(2) = RES.StressPoints(MyN).Z(i + 1)
                    LY(3) = LY(2)
                    If BetaXY <> 0 Then Call Rotate_CoordinatesMult(LX, LY, RES.StressPoints(MyN).X(i), RES.StressPoints(MyN).Z(i), BetaXY)
                    Try
                        ' The ratio rounded to one decimal picks the colour through
                        ' interpolatedColor; any failure paints the segment red.
                        Ratio = System.Math.Round(RES.StressPoints(MyN).PYpileRES(i).StressCheck, 1)
                        newBrush.Color = interpolatedColor(Ratio)
                    Catch exc As Exception
                        newBrush.Color = Color.Red
                    End Try
                    DrawFillPath(g, LX, LY, MyG, Xo, Yo, newBrush, Nothing)
                Next

                'Show values
                '-------------------------------------------
                If Show_MinMax = True Then
                    ' Finds the node with the largest ratio above 0; if none is above 0 the label
                    ' shows 0 at the first elevation with DX left at zero.
                    Dim MaxRatio, RatC, DX As Double
                    MaxRatio = RES.StressPoints(MyN).Z(0)
                    RatC = 0
                    For i = 0 To RES.StressPoints(MyN).Z.GetUpperBound(0)
                        If RES.StressPoints(MyN).PYpileRES(i).StressCheck > RatC Then
                            MaxRatio = RES.StressPoints(MyN).Z(i)
                            DX = RES.StressPoints(MyN).X(i) + RES.StressPoints(MyN).D_Shaft(i) * SCLT / 2.0#
                            RatC = RES.StressPoints(MyN).PYpileRES(i).StressCheck
                        End If
                    Next
                    ' The label goes 5 pixels right of the shaft edge and 5 pixels above the node.
                    YC = Yo + (MyG.Ymax - MaxRatio) * ScaleYtemp - 5
                    XC = Xo + (DX - MyG.Xmin) * ScaleXtemp + 5
                    g.DrawString(Math.Round(RatC, 3), MyFont, MyBrush, XC, YC)
                End If
            End If

        End Sub

        ''' <summary>
        ''' Same segment colouring as Draw_StressRatioOnPile, driven by the shear ratio
        ''' StressCheckV, and drawn only when MyG.ReverseY is true.
        ''' </summary>
        Public Shared Sub Draw_StressRatioOnPileShear(ByRef g As Drawing.Graphics, ByVal MyN As Integer, ByRef MySP As Helical_Pile, ByRef RES As HelicalPileResults, ByVal MyG As GraphSetting, ByVal Xo As Double, ByVal Yo As _
     Double, ByRef MyFont As Font, ByRef MyI As ProjectInformation)

            'for shear, draw stress check ratio based on section capacities
            '-------------------------------------------

            Dim YC As Integer, XC As Integer, i As Integer
            Dim MyBrush As New SolidBrush(Color.Black)
            Dim BlackBrush As New SolidBrush(Color.Black)
            Dim ScaleXtemp As Double = MyG.ScaleX
            Dim ScaleYtemp As Double = MyG.ScaleY
            Dim newBrush As New SolidBrush(Color.Blue)
            Dim Ratio As Double
            Dim D_Start As Double

            If MyG.ReverseY = True Then
                Dim myPathG1 As New Drawing2D.GraphicsPath()

                D_Start = RES.StressPoints(MyN).D_Shaft(0)
                Dim LX(3), LY(3) As Double 'array to store corners of pile shape
                Dim BetaXY As Double
                Dim SCLT As Double = MyI.ConvDX

                BetaXY = RAD(MySP.Angle - 90.0#)
                XC = Xo + (RES.StressPoints(MyN).X(0) - MyG.Xmin) * ScaleXtemp
                For i = 0 To RES.StressPoints(MyN).Z.GetUpperBound(0) - 1
                    LX(0) = RES.StressPoints(MyN).X(i) - RES.StressPoints(MyN).D_Shaft(i) * SCLT / 2.0#
                    LX(1) = RES.StressPoints(MyN).X(i) + RES.StressPoints(MyN).D_Shaft(i) * SCLT / 2.0#
                    LX(2) = RES.StressPoints(MyN).X(i) + RES.StressPoints(MyN).D_Shaft(i + 1) * SCLT / 2.0#
                    LX(3) = RES.StressPoints(MyN).X(i) - RES.StressPoints(MyN).D_Shaft(i + 1) * SCLT / 2.0#
                    LY(0) = RES.StressPoints(MyN).Z(i)
                    LY(1) = LY(0)
                    LY(2) = RES.StressPoints(MyN).Z(i + 1)
                    LY(3) = LY(2)
                    If BetaXY <> 0 Then Call Rotate_CoordinatesMult(LX, LY, RES.StressPoints(MyN).X(i), RES.StressPoints(MyN).Z(i), BetaXY)
                    Try
                        ' The shear ratio rounded to one decimal picks the colour; any failure
                        ' paints the segment red.
                        Ratio = System.Math.Round(RES.StressPoints(MyN).PYpileRES(i).StressCheckV, 1)
                        newBrush.Color = interpolatedColor(Ratio)
                    Catch exc As Exception
                        newBrush.Color = Color.Red
                    End Try
                    DrawFillPath(g, LX, LY, MyG, Xo, Yo, newBrush, Nothing)
                Next

                'Show values
                '-------------------------------------------
                If Show_MinMax = True Then
                    ' Same search for the largest shear ratio above 0 and the same label placement
                    ' as the moment version.
                    Dim MaxRatio, RatC, DX As Double
                    MaxRatio = RES.StressPoints(MyN).Z(0)
                    RatC = 0
                    For i = 0 To RES.StressPoints(MyN).Z.GetUpperBound(0)
                        If RES.StressPoints(MyN).PYpileRES(i).StressCheckV > RatC Then
                            MaxRatio = RES.StressPoints(MyN).Z(i)
                            DX = RES.StressPoints(MyN).X(i) + RES.StressPoints(MyN).D_Shaft(i) * SCLT / 2.0#
                            RatC = RES.StressPoints(MyN).PYpileRES(i).StressCheckV
                        End If
                    Next
                    YC = Yo + (MyG.Ymax - MaxRatio) * ScaleYtemp - 5
                    XC = Xo + (DX - MyG.Xmin) * ScaleXtemp + 5
                    g.DrawString(Math.Round(RatC, 3), MyFont, MyBrush, XC, YC)
                End If
            End If

        End Sub

        ''' <summary>
        ''' Writes a multi-line note with the GEO and STR stress ratios and the design and ultimate
        ''' capacities of stage MyStage, centred horizontally on MyX.
        ''' </summary>
        Public Shared Sub Draw_StressRatioGEONotes(ByRef g As Drawing.Graphics, ByRef RES As HelicalPileResults, ByRef MyStage As Integer, ByRef SP As Helical_Pile, ByRef MyX As Integer, ByRef MyY As Integer, ByRef MyFont As Drawing.Font, ByRef MyBrush As Drawing.Brush, ByRef MyI As ProjectInformation)

            Dim txt1 As String = Math.Round(RES.StressCheckGEO(MyStage), 3)
            ' The envelope and global envelope flags are applied in order, so with both set the
            ' global envelope value wins.
            If Show_Envelopes = True Then txt1 = Math.Round(RES.StressCheckMaxGEO, 3)
            If Show_GlobalEnvelopes = True Then txt1 = Math.Round(RES.StressCheckMaxGEOGlobal, 3)
            txt1 = "GEO= " & txt1

            Dim txt2 As String = Math.Round(RES.StressCheckSTR(MyStage), 3)
            If Show_Envelopes = True Then txt2 = Math.Round(RES.StressCheckMaxSTR, 3)
            If Show_GlobalEnvelopes = True Then txt2 = Math.Round(RES.StressCheckMaxSTRGlobal, 3)
            txt2 = "STR= " & txt2

            Dim txt3 As String = "P.des.GEO.comp= " & Math.Round(RES.PallGEO(MyStage), MyI.RoundF) & MyI.UnitF
            Dim txt4 As String = "P.des.GEO.ten= " & Math.Round(RES.PallGEOtension(MyStage), MyI.RoundF) & MyI.UnitF

            ' Lines so far: both ratios, then design compression and tension GEO capacities;
            ' ultimate GEO and then structural values follow.
            Dim txt As String = txt1 & vbCrLf & txt2 & vbCrLf & txt3 & vbCrLf & txt4 & vbCrLf


            txt3 = "P.ult.GEO.comp= " & Math.Round(RES.PultGEO(MyStage), MyI.RoundF) & MyI.UnitF
            txt4 = "P.ult.GEO.ten= " & Math.Round(RES.PultGEOtension(MyStage), MyI.RoundF) & MyI.UnitF

            txt = txt & txt3 & vbCrLf & txt4


            'add str and ult to output
            txt4 = "P.des.STR= " & Math.Round(RES.PallSTR(MyStage), MyI.RoundF) & MyI.UnitF
            txt3 = "P.ult.STR.comp= " & Math.Round(RES.PultSTR(MyStage), MyI.RoundF) & MyI.UnitF

            txt &= vbCrLf & txt4 & vbCrLf & txt3

            'angle of pile in degrees
            Dim c2 As Double = (System.Math.Cos((SP.Angle * Math.PI) / 180)) / System.Math.Abs(System.Math.Cos((SP.Angle * Math.PI) / 180))
            If c2 < 0 Then c2 = 0.0#

            ' Centring uses the text width measured with a 200-pixel layout width: a block 160
            ' pixels wide starts 80 pixels left of MyX.
            Dim xx As Integer = MyX - g.MeasureString(txt, MyFont, 200).ToSize.Width * 0.5
            Dim yy As Integer = MyY
            g.DrawString(txt, MyFont, MyBrush, xx, yy)

        End Sub

    End Class


End Module
