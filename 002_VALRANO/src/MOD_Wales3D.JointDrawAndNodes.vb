' Draws one hydraulic wale joint in plan view with GDI+ and supplies WaleSegment helpers for end
' nodes, net length, direction, active stages, node matching between wales, and line loads from
' neighbouring wall segments. drawSingleJoint chooses a steel section and colour from curType,
' builds the joint outline from the joint dimensions in model units, converts every point with
' getDeepScreenCoord, paints it with pin circles and returns the outline paths. The node helpers
' resolve a segment's two ends from wall segment vertices, from the NODE or NODE_VAR arrays chosen
' by IsVar1 and IsVar2, or from a bracing line found by tag. The angle and point-at-length helpers
' build on that result. The line-load routine starts from ends flagged -3, walks every perimeter
' active at the stage, and adds into MyWaler.RES(stage).QL at the wale's first or last point.
Option Strict Off
Option Explicit On
Imports VALRANO.calnotoCad
Imports VALRANO.MOD_GeometryOffsets
Imports VALRANO.MOD_GEO_ThreeD
Imports VALRANO.MOD_WallSupports
Imports VALRANO.MOD_ConnectPin
Imports VALRANO.MOD_StandardPointLoads
Imports VALRANO.MODBeamShapes
Imports VALRANO.modHydraulics
Imports VALRANO.MODgraphs
Imports VALRANO.MOD_SteelBeams
Imports VALRANO.MODStoreResults
Imports VALRANO.MOD_STANDARD
Imports VALRANO.MOD_Layers
Imports ValraNo.MOD_3D_Project
Imports VALRANO.MODprojectInfo
Imports VALRANO.MOD_HydraulicWales
Imports VALRANO.MOD_StoreNode3D
Imports VALRANO.MOD_WallPerimeters
Imports VALRANO.MOD_consoleGDI
Imports VALRANO.MOD_hyd3D_Class
Imports VALRANO.MOD_Draw2DPlan
Imports VALRANO.Mod_Math
Imports VALRANO.MOD_BracingLine3D

Partial Module MOD_Wales3D

    Partial Public Class WaleSegment
        'EndWalerIndex read function CheckWalerContinuity in WalesList of each line WP_Index

#Region "Single HYD Wale Joint Draw"

        ''' <summary>
        ''' Paints a joint at pBase for a wale running at azimuth (degrees) and returns the outline
        ''' paths it filled, so the caller can reuse them after painting. ssign sets which way from
        ''' pBase the joint extends. Xo, Yo and grSet are handed unchanged to every screen
        ''' conversion. Sections and MainJoint are read from hWale; wale is not read here.
        ''' </summary>
        Public Function drawSingleJoint(surf As Graphics, ByRef pBase As sVertexType, azimuth As Double,
                                    ssign As Integer, curType As Integer, ByRef wale As HydraulicWale,
                                   ByRef curJoint As JointDimensions, ByRef hWale As HydraulicWale, Xo As Double,
                                   Yo As Double, ByRef grSet As GraphSetting, ByRef MyI As ProjectInformation) As List(Of Drawing2D.GraphicsPath)

            Dim arPT As New List(Of Drawing2D.GraphicsPath)
            Dim SectionColor As Brush
            Dim curSec As SteelBeam

            ' curType chooses both the fill colour and the steel section whose depth D and flange
            ' tf size the drawing: 1 is outer, 2 is inner, 3 is transition, and any other value
            ' uses the main section.
            Select Case curType
                Case 1 ' outer HydraulicWale 
                    SectionColor = Brushes.Red
                    curSec = hWale.HYDout
                Case 2 ' inner HydraulicWale 
                    SectionColor = Brushes.Yellow
                    curSec = hWale.HYDinn
                Case 3 'Transition from inner to outer 
                    SectionColor = Brushes.Orange
                    curSec = hWale.TRANS

                Case Else 'Mid Joint isn't considered part of the wale (not shown on plan)
                    SectionColor = Brushes.Yellow
                    curSec = hWale.MainSection

            End Select

            ' Joint lengths, section depth and flange stay in model units because they only move
            ' model points. rpin and the case 0 radius r are multiplied by Scale because they are
            ' applied to points that are already in screen coordinates.
            Dim Scale As Double = grSet.ScaleX
            Dim Linner As Double = curJoint.Linner
            Dim LbaseFLange As Double = curJoint.LbaseFlange
            Dim Louter As Double = curJoint.Louter
            ' Dpin times ConvDX times ScaleX is used directly as the pin circle radius. With Dpin
            ' 0.05, ConvDX 1 and ScaleX 200, each pin is drawn with a radius of 10 screen units.
            Dim rpin As Double = Scale * curJoint.Dpin * MyI.ConvDX
            Dim sectionD As Double = curSec.D * MyI.ConvDX
            Dim tf As Double = curSec.tf * MyI.ConvDX
            Dim Web As Double = Scale * tf


            ''Start Draw Point/segment
            Select Case curJoint.Type
                ' Symmetric joint: a filled circle of radius MainJoint.Width around the point
                ' sectionD across from pBase, a flange outline running from that circle along the
                ' wale, and the pin at the circle centre.
                Case 0 'SIMMETRIC or MID Joint no width
                    Dim w As Double = hWale.MainJoint.Width
                    Dim r As Double = Scale * w
                    Dim x1 As Double = LbaseFLange
                    Dim x2 As Double = Louter
                    ' For a transition wale the base segment is cut by Ltrans. With Linner 0.2,
                    ' LbaseFlange 0.4 and Louter 0.6: Ltrans 0.1 draws nothing and returns an
                    ' empty list; Ltrans 0.3 gives x1 = x2 = 0.2; Ltrans 0.5 gives x1 = x2 = 0.4;
                    ' Ltrans 0.6 or more keeps 0.4 to 0.6. In the two middle cases the base line
                    ' shrinks to a point.
                    If curType = 3 Then
                        If hWale.Ltrans < Linner Then Return arPT 'skip
                        If hWale.Ltrans < LbaseFLange Then
                            x2 = Linner
                            x1 = Linner
                        Else
                            If hWale.Ltrans < Louter Then x2 = LbaseFLange
                        End If
                    End If
                    ' Points are built in model space. azimuth + 90 moves across the wale:
                    ' sectionD, then plus or minus the joint width, then back by tf. azimuth moves
                    ' along the wale, with ssign choosing the side for the along offsets Linner,
                    ' x1 and x2.
                    Dim p1 As sVertexType = pBase.themA_deg(azimuth + 90, sectionD)
                    Dim pOuter1 As sVertexType = pBase.themA_deg(azimuth + 90, sectionD - w)
                    Dim pOuter2 As sVertexType = pBase.themA_deg(azimuth + 90, sectionD + w)
                    Dim pIn1 As sVertexType = pOuter1.themA_deg(azimuth - 90, tf)
                    Dim pIn2 As sVertexType = pOuter1.themA_deg(azimuth, ssign * Linner)
                    Dim pIn21 As sVertexType = pIn2.themA_deg(azimuth - 90, tf)
                    Dim pBase1 As sVertexType = p1.themA_deg(azimuth, ssign * x1)
                    Dim pBase2 As sVertexType = p1.themA_deg(azimuth, ssign * x2)
                    Dim pBase11 As sVertexType = pBase1.themA_deg(azimuth - 90, tf)
                    Dim pBase22 As sVertexType = pBase2.themA_deg(azimuth - 90, tf)
                    Dim pOuter22 As sVertexType = pOuter2.themA_deg(azimuth, ssign * x2)

                    ' Every model point goes through getDeepScreenCoord with the same Xo, Yo and
                    ' grSet, so all shapes share one transform.
                    Dim P1s As sVertexType = getDeepScreenCoord(p1, Xo, Yo, grSet)
                    Dim pOuter1s As sVertexType = getDeepScreenCoord(pOuter1, Xo, Yo, grSet)
                    Dim pOuter2s As sVertexType = getDeepScreenCoord(pOuter2, Xo, Yo, grSet)
                    Dim pIn1s As sVertexType = getDeepScreenCoord(pIn1, Xo, Yo, grSet)
                    Dim pIn21s As sVertexType = getDeepScreenCoord(pIn21, Xo, Yo, grSet)
                    Dim pIn2s As sVertexType = getDeepScreenCoord(pIn2, Xo, Yo, grSet)
                    Dim pBase1s As sVertexType = getDeepScreenCoord(pBase1, Xo, Yo, grSet)
                    Dim pBase2s As sVertexType = getDeepScreenCoord(pBase2, Xo, Yo, grSet)
                    Dim pBase11s As sVertexType = getDeepScreenCoord(pBase11, Xo, Yo, grSet)
                    Dim pBase22s As sVertexType = getDeepScreenCoord(pBase22, Xo, Yo, grSet)
                    Dim pOuter22s As sVertexType = getDeepScreenCoord(pOuter22, Xo, Yo, grSet)
                    '-- 
                    Dim rect As New RectangleF(P1s.X - r, P1s.Y - r, r * 2, r * 2)
                    ' AddLine joins each new segment to the previous end, so these four calls give
                    ' one open polyline through pOuter1, pIn1, pIn21, pBase11, pBase22, pOuter22
                    ' and pOuter2. FillPath closes it implicitly when filling.
                    Dim pathinner1 As New Drawing2D.GraphicsPath
                    pathinner1.AddLine(New PointF(pOuter1s.X, pOuter1s.Y), New PointF(pIn1s.X, pIn1s.Y))
                    pathinner1.AddLine(New PointF(pIn1s.X, pIn1s.Y), New PointF(pIn21s.X, pIn21s.Y))
                    pathinner1.AddLine(New PointF(pBase11s.X, pBase11s.Y), New PointF(pBase22s.X, pBase22s.Y))
                    pathinner1.AddLine(New PointF(pOuter22s.X, pOuter22s.Y), New PointF(pOuter2s.X, pOuter2s.Y))
                    ' A second polyline through pOuter1, pIn2, pBase1 and pBase2, drawn only as an
                    ' outline over the filled shape.
                    Dim pathSection As New Drawing2D.GraphicsPath
                    pathSection.AddLine(New PointF(pOuter1s.X, pOuter1s.Y), New PointF(pIn2s.X, pIn2s.Y))
                    pathSection.AddLine(New PointF(pBase1s.X, pBase1s.Y), New PointF(pBase2s.X, pBase2s.Y))
                    '-- 
                    surf.FillEllipse(SectionColor, rect)
                    surf.DrawEllipse(Pens.Black, rect)
                    ' The path is filled after the circle so its colour covers the circle's edge
                    ' where they overlap; then the outlines are drawn in black.
                    surf.FillPath(SectionColor, pathinner1)
                    surf.DrawPath(Pens.Black, pathinner1)
                    surf.DrawPath(Pens.Black, pathSection)
                    ' Only pathinner1 is handed back, so the section line path is released here.
                    pathSection.Dispose()
                    ' CloseFigure runs after painting. The black outline on screen stays open,
                    ' while the returned path is closed.
                    pathinner1.CloseFigure()
                    arPT.Add(pathinner1)
                    ' The pin is painted last so it stays on top of the fills.
                    surf.FillEllipse(System.Drawing.Brushes.Gray, New RectangleF(P1s.X - rpin, P1s.Y - rpin, rpin * 2, rpin * 2))
                    surf.DrawEllipse(System.Drawing.Pens.Black, New RectangleF(P1s.X - rpin, P1s.Y - rpin, rpin * 2, rpin * 2))

                ' Single side joint: a plate spanning the section depth between offset copies of
                ' the depth line, with a notch in its middle third and the pin at half the section
                ' depth.
                Case 1 ' SINGLE SIDE JOINT
                    Dim pSolder As sVertexType = pBase.themA_deg(azimuth + 90, sectionD / 2)
                    Dim pSide2w As sVertexType = pBase.themA_deg(azimuth + 90, sectionD)
                    Dim pSolderS As sVertexType = getDeepScreenCoord(pSolder, Xo, Yo, grSet)

                    'inner line
                    Dim LineW2 As New slineType(pBase, pSide2w, "0", "ByLayer")
                    ' LineW2 runs across the full depth from pBase. LineBase2 is that line shifted
                    ' by LbaseFlange against ssign. LineW1 and LineW3 are shifted forward from
                    ' LineBase2 by Linner and by Louter.
                    Dim LineBase2 As slineType = LineW2.calcOffset(-LbaseFLange * ssign)
                    Dim LineW1 As slineType = LineBase2.calcOffset(Linner * ssign)
                    Dim LineW3 As slineType = LineBase2.calcOffset(Louter * ssign)
                    ' The points one third and two thirds along LineW3 form the tip of the notch.
                    Dim P2Base13 As sVertexType = LineW3.getPointAtDistanceFraction(1 / 3)
                    Dim P2Base23 As sVertexType = LineW3.getPointAtDistanceFraction(2 / 3)

                    Dim pLineBase2_0s As sVertexType = getDeepScreenCoord(LineBase2.vertex(0), Xo, Yo, grSet)
                    Dim pLineBase2_1s As sVertexType = getDeepScreenCoord(LineBase2.vertex(1), Xo, Yo, grSet)
                    Dim pLineW1_0s As sVertexType = getDeepScreenCoord(LineW1.vertex(0), Xo, Yo, grSet)
                    Dim pLineW1_1s As sVertexType = getDeepScreenCoord(LineW1.vertex(1), Xo, Yo, grSet)
                    Dim p2Base13s As sVertexType = getDeepScreenCoord(P2Base13, Xo, Yo, grSet)
                    Dim p2Base23s As sVertexType = getDeepScreenCoord(P2Base23, Xo, Yo, grSet)

                    Dim pathSection As New Drawing2D.GraphicsPath
                    ' The chained outline goes from the LineBase2 end to its start, then to the
                    ' LineW1 start, the two LineW3 points, the LineW1 end, and back to the
                    ' LineBase2 end. Because the last segment returns to the first point, the
                    ' figure ends where it began without CloseFigure.
                    pathSection.AddLine(New PointF(pLineBase2_1s.X, pLineBase2_1s.Y), New PointF(pLineBase2_0s.X, pLineBase2_0s.Y))
                    pathSection.AddLine(New PointF(pLineW1_0s.X, pLineW1_0s.Y), New PointF(p2Base13s.X, p2Base13s.Y))
                    pathSection.AddLine(New PointF(p2Base23s.X, p2Base23s.Y), New PointF(pLineW1_1s.X, pLineW1_1s.Y))
                    pathSection.AddLine(New PointF(pLineW1_1s.X, pLineW1_1s.Y), New PointF(pLineBase2_1s.X, pLineBase2_1s.Y))
                    surf.FillPath(SectionColor, pathSection)
                    surf.DrawPath(Pens.Black, pathSection)
                    surf.FillEllipse(System.Drawing.Brushes.Gray, New RectangleF(pSolderS.X - rpin, pSolderS.Y - rpin, rpin * 2, rpin * 2))
                    surf.DrawEllipse(System.Drawing.Pens.Black, New RectangleF(pSolderS.X - rpin, pSolderS.Y - rpin, rpin * 2, rpin * 2))
                    arPT.Add(pathSection)

                Case 2 ' DOUBLE SIDE JOINT with width
                    'PinOffset point at 50% pin Offset (left and right)
                    Dim PinOffSet As Double = curJoint.PinOffset
                    ' Double side joint: the plate lies beyond the section depth, across from
                    ' sectionD to sectionD + MainJoint.Width, and two pins sit on its centre line.
                    Dim HorizDims As Double = hWale.MainJoint.Width
                    Dim pSide As sVertexType = pBase.themA_deg(azimuth + 90, sectionD)
                    Dim pDPpin As sVertexType = pBase.themA_deg(azimuth + 90, sectionD + HorizDims / 2)
                    Dim pDP As sVertexType = pBase.themA_deg(azimuth + 90, sectionD + HorizDims)
                    ' The pins are PinOffset apart, centred on pDPpin and not flipped by ssign.
                    ' With PinOffset 0.3 they sit 0.15 on each side along the wale.
                    Dim PP1 As sVertexType = pDPpin.themA_deg(azimuth, PinOffSet / 2)
                    Dim PP2 As sVertexType = pDPpin.themA_deg(azimuth, -PinOffSet / 2)
                    Dim PP1s As sVertexType = getDeepScreenCoord(PP1, Xo, Yo, grSet)
                    Dim PP2s As sVertexType = getDeepScreenCoord(PP2, Xo, Yo, grSet)

                    Dim LineD As New slineType(pSide, pDP, "0", "ByLayer")
                    ' LineD spans the plate across. LineBase2 is shifted by Louter with ssign, and
                    ' W2Line and Base2Line are shifted back from it by Linner and LbaseFlange.
                    Dim LineBase2 As slineType = LineD.calcOffset(Louter * ssign)
                    Dim W2Line As slineType = LineBase2.calcOffset(-Linner * ssign)
                    Dim Base2Line As slineType = LineBase2.calcOffset(-LbaseFLange * ssign)

                    Dim BaseLine0s As sVertexType = getDeepScreenCoord(Base2Line.vertex(0), Xo, Yo, grSet)
                    Dim BaseLine1s As sVertexType = getDeepScreenCoord(Base2Line.vertex(1), Xo, Yo, grSet)
                    Dim W2Line0s As sVertexType = getDeepScreenCoord(W2Line.vertex(0), Xo, Yo, grSet)
                    Dim W2Line1s As sVertexType = getDeepScreenCoord(W2Line.vertex(1), Xo, Yo, grSet)
                    Dim LineBase2_0s As sVertexType = getDeepScreenCoord(LineBase2.vertex(0), Xo, Yo, grSet)
                    Dim LineBase2_1s As sVertexType = getDeepScreenCoord(LineBase2.vertex(1), Xo, Yo, grSet)

                    Dim pathSection As New Drawing2D.GraphicsPath
                    ' Outline from the LineBase2 start to its end, then the Base2Line end, the
                    ' W2Line start, and back to the LineBase2 start: a four-sided plate.
                    pathSection.AddLine(New PointF(LineBase2_0s.X, LineBase2_0s.Y), New PointF(LineBase2_1s.X, LineBase2_1s.Y))
                    pathSection.AddLine(New PointF(BaseLine1s.X, BaseLine1s.Y), New PointF(W2Line0s.X, W2Line0s.Y))
                    pathSection.AddLine(New PointF(W2Line0s.X, W2Line0s.Y), New PointF(LineBase2_0s.X, LineBase2_0s.Y))
                    surf.FillPath(SectionColor, pathSection)
                    surf.DrawPath(Pens.Black, pathSection)
                    pathSection.CloseFigure()
                    arPT.Add(pathSection)
                    surf.FillEllipse(System.Drawing.Brushes.Gray, New RectangleF(PP1s.X - rpin, PP1s.Y - rpin, rpin * 2, rpin * 2))
                    surf.DrawEllipse(System.Drawing.Pens.Black, New RectangleF(PP1s.X - rpin, PP1s.Y - rpin, rpin * 2, rpin * 2))
                    surf.FillEllipse(System.Drawing.Brushes.Gray, New RectangleF(PP2s.X - rpin, PP2s.Y - rpin, rpin * 2, rpin * 2))
                    surf.DrawEllipse(System.Drawing.Pens.Black, New RectangleF(PP2s.X - rpin, PP2s.Y - rpin, rpin * 2, rpin * 2))

                ' Double joint at opposite sides: here ssign multiplies the across offsets as well
                ' as the along ones, so the outline lies on the -ssign side of pBase.
                Case 4 'DOUBLE SIDE JOINT at Opposites 
                    Dim PinOffSet As Double = curJoint.PinOffset
                    ' PK is Linner less the pin offset. With Linner 0.5 and PinOffset 0.2, PK is
                    ' 0.3: P0 is 0.3 behind pBase, PP is 0.2 ahead, Q1 is 0.3 ahead and Q2 is at
                    ' Louter + 0.3.
                    Dim PK As Double = Linner - PinOffSet
                    Dim P0 As sVertexType = pBase.themA_deg(azimuth, -PK * ssign)
                    Dim PP As sVertexType = pBase.themA_deg(azimuth, PinOffSet * ssign)
                    Dim Q1 As sVertexType = pBase.themA_deg(azimuth, PK * ssign)
                    Dim Q2 As sVertexType = pBase.themA_deg(azimuth, (Louter + PK) * ssign)
                    ' The across offsets from those points are LbaseFlange at P0 and Q1, sectionD
                    ' at PP and Q2, and sectionD + Louter at SectD2 from Q1, all negated by ssign.
                    Dim BaseMinus As sVertexType = P0.themA_deg(azimuth + 90, -LbaseFLange * ssign)
                    Dim SectD1 As sVertexType = PP.themA_deg(azimuth + 90, -sectionD * ssign)
                    Dim SectD2 As sVertexType = Q1.themA_deg(azimuth + 90, -(sectionD + Louter) * ssign)
                    Dim BaseHinge1 As sVertexType = Q1.themA_deg(azimuth + 90, -LbaseFLange * ssign)
                    Dim BaseHinge2 As sVertexType = Q2.themA_deg(azimuth + 90, -sectionD * ssign)

                    Dim P0s As sVertexType = getDeepScreenCoord(P0, Xo, Yo, grSet)
                    Dim PPs As sVertexType = getDeepScreenCoord(PP, Xo, Yo, grSet)
                    Dim SectD1s As sVertexType = getDeepScreenCoord(SectD1, Xo, Yo, grSet)
                    Dim BaseHinge2s As sVertexType = getDeepScreenCoord(BaseHinge2, Xo, Yo, grSet)
                    Dim SectD2s As sVertexType = getDeepScreenCoord(SectD2, Xo, Yo, grSet)
                    Dim BaseHinge1s As sVertexType = getDeepScreenCoord(BaseHinge1, Xo, Yo, grSet)
                    Dim BaseMinuss As sVertexType = getDeepScreenCoord(BaseMinus, Xo, Yo, grSet)

                    Dim pathSection As New Drawing2D.GraphicsPath
                    ' The chained outline runs through seven points: P0, BaseMinus, BaseHinge1,
                    ' SectD2, BaseHinge2, SectD1, PP, and back to P0.
                    pathSection.AddLine(New PointF(P0s.X, P0s.Y), New PointF(BaseMinuss.X, BaseMinuss.Y))
                    pathSection.AddLine(New PointF(BaseHinge1s.X, BaseHinge1s.Y), New PointF(SectD2s.X, SectD2s.Y))
                    pathSection.AddLine(New PointF(BaseHinge2s.X, BaseHinge2s.Y), New PointF(SectD1s.X, SectD1s.Y))
                    pathSection.AddLine(New PointF(PPs.X, PPs.Y), New PointF(P0s.X, P0s.Y))
                    surf.FillPath(SectionColor, pathSection)
                    surf.DrawPath(Pens.Black, pathSection)
                    pathSection.CloseFigure()
                    arPT.Add(pathSection)
                    ' Pin drawn at curJoint.Width across from pBase, on the outline's side (-ssign).
                    Dim pSide As sVertexType = pBase.themA_deg(azimuth + 90, -curJoint.Width * ssign)
                    Dim pSides As sVertexType = getDeepScreenCoord(pSide, Xo, Yo, grSet)
                    surf.FillEllipse(System.Drawing.Brushes.Gray, New RectangleF(pSides.X - rpin, pSides.Y - rpin, rpin * 2, rpin * 2))
                    surf.DrawEllipse(System.Drawing.Pens.Black, New RectangleF(pSides.X - rpin, pSides.Y - rpin, rpin * 2, rpin * 2))

                ' Type 3 joint: one plate reaching LbaseFlange across from pBase and running along
                ' from -PinOffset to Linner - PinOffset relative to ssign, with the pin at
                ' curJoint.Width across.
                Case 3

                    Dim PinOffSet As Double = curJoint.PinOffset
                    'Width for outcrop 
                    Dim pSide As sVertexType = pBase.themA_deg(azimuth + 90, curJoint.Width)
                    'side of pilewall at base level
                    Dim pBaseLevel As sVertexType = pBase.themA_deg(azimuth + 90, LbaseFLange)

                    Dim lineD As New slineType(pBase, pBaseLevel, "0", "ByLayer")
                    ' With PinOffset 0.1, Linner 0.4 and ssign 1, Epin lies 0.1 behind pBase and
                    ' inner lies 0.3 ahead, giving a plate 0.4 long.
                    Dim Epin As slineType = lineD.calcOffset(-PinOffSet * ssign)
                    Dim inner As slineType = Epin.calcOffset(Linner * ssign)

                    Dim Epin0s As sVertexType = getDeepScreenCoord(Epin.vertex(0), Xo, Yo, grSet)
                    Dim Epin1s As sVertexType = getDeepScreenCoord(Epin.vertex(1), Xo, Yo, grSet)
                    Dim inner0s As sVertexType = getDeepScreenCoord(inner.vertex(0), Xo, Yo, grSet)
                    Dim inner1s As sVertexType = getDeepScreenCoord(inner.vertex(1), Xo, Yo, grSet)

                    Dim pathSection As New Drawing2D.GraphicsPath
                    ' The outline goes from the Epin start to its end, then the inner end, the
                    ' inner start, and back to the Epin start, forming a four-sided plate.
                    pathSection.AddLine(New PointF(Epin0s.X, Epin0s.Y), New PointF(Epin1s.X, Epin1s.Y))
                    pathSection.AddLine(New PointF(inner1s.X, inner1s.Y), New PointF(inner0s.X, inner0s.Y))
                    pathSection.AddLine(New PointF(inner0s.X, inner0s.Y), New PointF(Epin0s.X, Epin0s.Y))
                    surf.FillPath(SectionColor, pathSection)
                    surf.DrawPath(Pens.Black, pathSection)
                    pathSection.CloseFigure()
                    arPT.Add(pathSection)
                    ' Unlike type 4, the pin offset curJoint.Width is not multiplied by ssign, so
                    ' the pin stays on the same side in either direction.
                    Dim pSides As sVertexType = getDeepScreenCoord(pSide, Xo, Yo, grSet)
                    surf.FillEllipse(System.Drawing.Brushes.Gray, New RectangleF(pSides.X - rpin, pSides.Y - rpin, rpin * 2, rpin * 2))
                    surf.DrawEllipse(System.Drawing.Pens.Black, New RectangleF(pSides.X - rpin, pSides.Y - rpin, rpin * 2, rpin * 2))

            End Select
            ' Holds one path for each joint type handled above. It is empty for a transition cut
            ' off by Ltrans and for a Type outside 0 to 4. The paths are not disposed here.
            Return arPT

        End Function

#End Region


        ''' <summary>
        ''' Plan length between end nodes N1 and N2, minus the pin offsets at both ends. Z is set to
        ''' 0 on both points, so height differences do not count.
        ''' </summary>
        Public Function HYDwaleSegmentLength(ByRef p3 As Project3D_Deep) As Double

            Dim NOD1 As NODE = p3.NODES(Me.N1)
            Dim NOD2 As NODE = p3.NODES(Me.N2)
            Dim p12d As New sVertexType(NOD1.X, NOD1.Y, 0)
            Dim p22d As New sVertexType(NOD2.X, NOD2.Y, 0)
            ' Nodes at (0, 0) and (3, 4) with offsets 0.2 and 0.3 give 5 - 0.5 = 4.5. Offsets
            ' longer than the span give a negative length.
            Return p12d.distanceToVertex(p22d) - Me.LpinOffsetStart - Me.LpinOffsetEnd
        End Function


        ''' <summary>
        ''' Lists, in order, the stage indexes where IsActive is true. Nstages is the last stage
        ''' index to reach, not a count.
        ''' </summary>
        Public Function ReturnListOfActiveStages(Optional ExtendToNstages As Integer = 0,
                                                Optional Nstages As Integer = 0) As List(Of Integer)
            Dim LL As New List(Of Integer)
            Dim n As Integer = Me.IsActive.GetUpperBound(0)

            For i As Integer = 0 To n
                If Me.IsActive(i) Then LL.Add(i)
            Next

            ' When ExtendToNstages is non-zero and the last stored stage is active, stages past
            ' the array count as active. IsActive {False, True, True} with Nstages 4 returns {1,
            ' 2, 3, 4}, while {False, True, False} returns only {1}.
            If ExtendToNstages <> 0 Then
                Dim oldN As Integer = IsActive.GetUpperBound(0)
                If IsActive(oldN) And Nstages > oldN Then
                    For i As Integer = oldN + 1 To Nstages
                        LL.Add(i)
                    Next
                End If
            End If

            Return LL
        End Function


        ''' <summary>
        ''' Returns the start and end nodes, in that order, from one of three sources. The list is
        ''' empty when the wale is tied to a bracing line that GetBracingLineByTag does not find.
        ''' GetHorizontalAngleRAD and GetNodeAtLengthFromStart read items 0 and 1.
        ''' </summary>
        Public Function GetStartEndNodes(ByRef NN() As NODE, ByRef NV() As NODE_VAR, ByRef WP As List(Of WallPerimeter)) As List(Of NODE)
            Dim Anew As Boolean = False
            Dim LL As New List(Of NODE)
            Dim N01 As NODE
            Dim N02 As NODE
            If Me.ConnectToBracingLine = False Then
                If Me.UseWallSegment Then
                    ' Wall segment mode takes the start and end vertices of segment WS_Index on
                    ' perimeter WP_Index.
                    N01 = WP(Me.WP_Index).SEGS(WS_Index).GetStartVertexDX(NN, NV)
                    N02 = WP(Me.WP_Index).SEGS(WS_Index).GetEndVertexDX(NN, NV)
                Else
                    ' A set IsVar flag makes the index point into NV instead of NN, and only X and
                    ' Y are taken from NV.
                    If Me.IsVar1 Then
                        N01.X = NV(Me.N1).X
                        N01.Y = NV(Me.N1).Y
                    Else
                        N01 = NN(Me.N1)
                    End If
                    If Me.IsVar2 Then
                        N02.X = NV(Me.N2).X
                        N02.Y = NV(Me.N2).Y
                    Else
                        N02 = NN(Me.N2)
                    End If
                End If
                ' In both node modes the height is set to the wale's own Z, whatever the source
                ' node holds.
                N01.Z = Z
                N02.Z = Z
                LL.Add(N01)
                LL.Add(N02)
            Else
                ' Bracing line mode maps X_START.X and X_END.X through FindRealNodeCoordinates,
                ' and Z is not overwritten.
                Dim BL As BracingLine3D = GetBracingLineByTag(Me.ConnectedBracingLineTag, WP)
                If BL IsNot Nothing Then
                    N01 = BL.FindRealNodeCoordinates(Me.X_START.X, False)
                    N02 = BL.FindRealNodeCoordinates(Me.X_END.X, False)
                    LL.Add(N01)
                    LL.Add(N02)
                End If
            End If

            Return LL
        End Function
        ''' <summary>
        ''' Same three-way resolution as GetStartEndNodes, but for one given perimeter: WP_Index is
        ''' not used and the bracing line is searched only on that perimeter.
        ''' </summary>
        Public Function GetStartEndNodesAtWallPerimeter(ByRef NN() As NODE, ByRef NV() As NODE_VAR, ByRef WP As WallPerimeter) As List(Of NODE)
            Dim Anew As Boolean = False
            Dim LL As New List(Of NODE)
            Dim N01 As NODE
            Dim N02 As NODE
            If Me.ConnectToBracingLine = False Then
                If Me.UseWallSegment Then
                    N01 = WP.SEGS(WS_Index).GetStartVertexDX(NN, NV)
                    N02 = WP.SEGS(WS_Index).GetEndVertexDX(NN, NV)
                Else
                    If Me.IsVar1 Then
                        N01.X = NV(Me.N1).X
                        N01.Y = NV(Me.N1).Y
                    Else
                        N01 = NN(Me.N1)
                    End If
                    If Me.IsVar2 Then
                        N02.X = NV(Me.N2).X
                        N02.Y = NV(Me.N2).Y
                    Else
                        N02 = NN(Me.N2)
                    End If
                End If
                N01.Z = Z
                N02.Z = Z
                LL.Add(N01)
                LL.Add(N02)
            Else
                Dim BL As BracingLine3D = GetBracingLineByTagOnWallPerimeter(Me.ConnectedBracingLineTag, WP)
                If BL IsNot Nothing Then
                    N01 = BL.FindRealNodeCoordinates(Me.X_START.X, False)
                    N02 = BL.FindRealNodeCoordinates(Me.X_END.X, False)
                    LL.Add(N01)
                    LL.Add(N02)
                End If
            End If

            Return LL
        End Function

        ''' <summary>
        ''' Plan direction of the wale from start node to end node, in radians as returned by
        ''' FindAnglefromX.
        ''' </summary>
        Public Function GetHorizontalAngleRAD(ByRef NN() As NODE, ByRef NV() As NODE_VAR, ByRef WP As List(Of WallPerimeter), Optional IsFromEnd As Boolean = False) As Double

            Dim LL As New List(Of NODE)
            LL = GetStartEndNodes(NN, NV, WP)
            Dim angRad As Double = FindAnglefromX(LL(0), LL(1))
            ' Looking from the end adds pi to reverse the direction. No wrapping is applied, so
            ' the result can go beyond the range FindAnglefromX returns.
            If IsFromEnd Then angRad += Math.PI
            GetHorizontalAngleRAD = angRad
        End Function

        ''' <summary>
        ''' True only when both ends match in the same order, comparing each node index together
        ''' with its IsVar flag. The same wale stored reversed does not match.
        ''' </summary>
        Public Function WalesMatchPlanNodes(ByRef W2 As WaleSegment) As Boolean
            If Me.IsVar1 <> W2.IsVar1 Then Return False
            If Me.N1 <> W2.N1 Then Return False
            If Me.IsVar2 <> W2.IsVar2 Then Return False
            If Me.N2 <> W2.N2 Then Return False
            WalesMatchPlanNodes = True
        End Function

        ''' <summary>
        ''' The start index is the wale's own N1, except for a wale tied to a bracing line, which
        ''' takes N1 of the given wall segment.
        ''' </summary>
        Public Function GetStartNodeIndex(ByRef WSEG As WallSegment) As Integer
            GetStartNodeIndex = N1
            If Me.ConnectToBracingLine Then
                GetStartNodeIndex = WSEG.N1
            End If
        End Function
        ''' <summary>
        ''' Uses the wall segment at WP_Index, WS_Index.
        ''' </summary>
        Public Function GetStartNodeIndex(ByRef WP As List(Of WallPerimeter)) As Integer
            GetStartNodeIndex = GetStartNodeIndex(WP(Me.WP_Index).SEGS(Me.WS_Index))
        End Function
        ''' <summary>
        ''' End-node counterpart: N2, or the wall segment's N2 for a wale tied to a bracing line.
        ''' </summary>
        Public Function GetEndNodeIndex(ByRef WSEG As WallSegment) As Integer
            GetEndNodeIndex = N2
            If Me.ConnectToBracingLine Then
                GetEndNodeIndex = WSEG.N2
            End If
        End Function
        Public Function GetEndNodeIndex(ByRef WP As List(Of WallPerimeter)) As Integer

            GetEndNodeIndex = GetEndNodeIndex(WP(Me.WP_Index).SEGS(Me.WS_Index))
        End Function
        ''' <summary>
        ''' Finds the node LfromStart along the line from the start node to the end node and copies
        ''' it into Nval.
        ''' </summary>
        Public Function GetNodeAtLengthFromStart(ByRef LfromStart As Double, ByRef NN() As NODE, ByRef NV() As NODE_VAR,
                                            ByRef WP As List(Of WallPerimeter), ByRef Nval As NODE) As Boolean
            Dim thisN As New NODE
            Dim LL As New List(Of NODE)
            LL = GetStartEndNodes(NN, NV, WP)
            ' If Find_NodeBetweenNodes fails, the function returns False and Nval is left
            ' unchanged.
            If Find_NodeBetweenNodes(LL(0), LL(1), LfromStart, thisN, True) = False Then Return False
            Copy_Node3D(thisN, Nval)
            Return True
        End Function
        ''' <summary>
        ''' True when W2's start node, compared by index and IsVar flag, equals either end of this
        ''' wale.
        ''' </summary>
        Public Function WalesMatchW2PlanNodesOnStart(ByRef W2 As WaleSegment) As Boolean

            If Me.IsVar1 = W2.IsVar1 Then
                If Me.N1 = W2.N1 Then Return True

            End If

            If Me.IsVar2 = W2.IsVar1 Then
                If Me.N2 = W2.N1 Then Return True

            End If

            Return False

        End Function

        ''' <summary>
        ''' True when W2's end node equals either end of this wale, using the same index-and-flag
        ''' test.
        ''' </summary>
        Public Function WalesMatchW2PlanNodesOnEnd(ByRef W2 As WaleSegment) As Boolean
            If Me.IsVar1 = W2.IsVar2 Then
                If Me.N1 = W2.N2 Then Return True

            End If

            If Me.IsVar2 = W2.IsVar2 Then
                If Me.N2 = W2.N2 Then Return True

            End If

            Return False


        End Function

        ''' <summary>
        ''' Returns exactly the result of WalesMatchW2PlanNodesOnEnd, that is, whether W2 ends on
        ''' one of this wale's nodes.
        ''' </summary>
        Public Function ConnectedWaleNextEndLookAtStart(ByRef W2 As WaleSegment) As Boolean

            If WalesMatchW2PlanNodesOnEnd(W2) Then Return True

            Return False


        End Function


        ''' <summary>
        ''' Looks for connected Wall segments to MyN and calculate adjacent line loads
        ''' </summary>
        ''' <param name="MyN"></param>
        ''' <param name="WP"></param>
        ''' <param name="NN"></param>
        ''' <param name="NV"></param>
        Public Sub CalculateLineLoadsDueToAdjacentWallSegments(ByRef MyN As Integer, ByRef WP As List(Of WallPerimeter),
                                                        ByRef NN() As NODE, ByRef NV() As NODE_VAR)

            ' Only ends whose waler index is -3 receive loads from neighbouring wall segments. The
            ' node index of that end, N1 or N2, is passed on.
            If StartWalerIndex = -3 Then CalculateLineLoadDueToAdjWallSegments(MyN, N1, WP, NN, NV)

            If EndWalerIndex = -3 Then CalculateLineLoadDueToAdjWallSegments(MyN, N2, WP, NN, NV)

        End Sub


        ''' <summary>
        ''' Visits every perimeter active at stage MyN1 and every segment that perimeter lists as
        ''' connected to nodeEND1.
        ''' </summary>
        Private Sub CalculateLineLoadDueToAdjWallSegments(ByRef MyN1 As Integer, ByRef nodeEND1 As Integer, ByRef WP As List(Of WallPerimeter),
                                                      ByRef NN() As NODE, ByRef NV() As NODE_VAR)

            Dim ncurN As Integer
            For k = 0 To WP.Count - 1
                ' Stages beyond a perimeter's IsActive array reuse its last entry: MyN1 5 with an
                ' upper bound of 3 reads IsActive(3).
                ncurN = Math.Min(MyN1, WP(k).IsActive.GetUpperBound(0))
                If WP(k).IsActive(ncurN) Then
                    Dim arWSEnd1 As New List(Of Integer)
                    'look for connected Wall segments to nodeEND1
                    arWSEnd1 = WP(k).GenerateListOfConnectedWallSegments(nodeEND1)
                    If arWSEnd1.Count > 0 Then
                        For j = 0 To arWSEnd1.Count - 1
                            ' This wale's own segment (same perimeter and WS_Index) is left out.
                            If k <> Me.WP_Index OrElse arWSEnd1(j) <> Me.WS_Index Then
                                CalculateLineLoadDueToAdjWallSegment(MyN1, nodeEND1, WP, WP(k).SEGS(arWSEnd1(j)), NN, NV)
                            End If
                        Next
                    End If
                End If
            Next

        End Sub


        ''' <summary>
        ''' Adds the line load from one neighbouring segment to this wale's results at stage MyN.
        ''' </summary>
        Private Sub CalculateLineLoadDueToAdjWallSegment(ByRef MyN As Integer, ByRef nodeEND1 As Integer, ByRef WP As List(Of WallPerimeter),
                                                      ByRef SEG1 As WallSegment, ByRef NN() As NODE, ByRef NV() As NODE_VAR)

            Dim nopEND1 As Integer = 0
            ' The load goes to the first point (index 0) unless nodeEND1 is this wale's N2, in
            ' which case it goes to the last index of RES(MyN).wj.
            If Me.N2 = nodeEND1 Then nopEND1 = Me.MyWaler.RES(MyN).wj.GetUpperBound(0)
            ' The value is added to QL rather than assigned. Each connected segment adds its
            ' share, and calling again for the same stage adds the loads a second time.
            Me.MyWaler.RES(MyN).QL(nopEND1) += CalculateLineLoadDueToAdjWallSeg(MyN, WP, SEG1, NN, NV, nopEND1)

        End Sub

    End Class


End Module
