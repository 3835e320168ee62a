' Draws the plan view of struts and the waler result diagrams for one construction stage. The
' strut routine turns a support's start point, free length, plan direction and inclination into
' one or two beam outlines. For a strut drawn at an angle of exactly pi it also adds
' unbraced-length marks and a prestress label. Each waler result routine divides a unit-based
' length by the largest result over all segments to get a scale. It then asks each segment that is
' active at the stage to draw itself, either every segment or only those near the lowest level.
' Runtime errors in the result routines end drawing without a message.
Imports DeepEx
Imports ZedGraph
Imports System.Drawing.Drawing2D
Imports VALRANO.MOD_3D_Project
Partial Module MOD_3D_ProjectDraw

    Partial Class ProjectPlanDraw


        ''' <summary>
        ''' Draws one strut in plan for stage MyStage, starting at the world point (Xcoord, Ycoord)
        ''' and heading in direction THETArad. Beams are drawn from P3.Struts(MySP.Index). The
        ''' section sizes for the orthogonal detail come from MyStrut.BM.
        ''' </summary>
        Public Shared Sub DrawPlan_Strut(ByRef g As Graphics, ByRef MySP As Support, ByRef MyStrut As Strut, ByRef MyStage As Integer, ByVal Xo As Integer, ByVal Yo As Integer, ByRef Ycoord As Double, ByRef MyG As GraphSetting, ByRef MyI As ProjectInformation, _
                                    ByRef DS As DesignSection, ByRef Xcoord As Double, ByRef THETArad As Double, ByRef P3 As Project3D_Deep)

            Dim StrutIndex As Integer = MySP.Index

            Dim MyPenPL As New Pen(Color.DimGray)
            Dim MyPenCJ As New Pen(Color.DimGray)

            Dim ScaleX = MyG.ScaleX
            Dim ScaleY = MyG.ScaleY

            Dim OrX As Integer
            Dim OrY As Integer
            Dim Xmin As Double
            Dim Ymin As Double


            Dim Label As String
            Dim XLABEL As Single
            Dim YLABEL As Single
            Dim LBrush As SolidBrush
            LBrush = New SolidBrush(Color.LightGray)

            ' A reversed axis measures from the maximum and flips the sign. For example, with
            ' Xmin=0, Xmax=100, reversed, and X=30, the screen X is Xo + (30-100)*-1*ScaleX = Xo +
            ' 70*ScaleX.
            If Not MyG.ReverseX Then
                OrX = 1
                Xmin = MyG.Xmin
            Else
                OrX = -1
                Xmin = MyG.Xmax
            End If

            If Not MyG.ReverseY Then
                OrY = 1
                Ymin = MyG.Ymin
            Else
                OrY = -1
                Ymin = MyG.Ymax
            End If

            Dim XCo() As Double
            Dim YCo() As Double
            Dim MyGP As New System.Drawing.Drawing2D.GraphicsPath

            Dim H As Double
            Dim BF As Double


            Dim MyBM As SteelBeam

            ' Beams are drawn only when the support is active at this stage. An inactive support
            ' gets only the orthogonal detail further down, if THETArad is pi.
            If MySP.IsActive(MyStage) Then

                Dim MyP1 As NODE
                Dim MyP2 As NODE
                Dim MyP3 As NODE
                Dim MyP4 As NODE

                Dim FUnscale As Double = MyI.ConvDX

                MyP1.X = Xcoord
                MyP1.Y = Ycoord

                Dim Scale As Double = MyG.ScaleX
                ' FScale combines the plot scale with the project's ConvDX factor, and
                ' DrawPlan_Beam receives both values.
                Dim FScale As Double = Scale * FUnscale

                ' MyBM is not assigned anywhere else in this method, so the beam drawn below is
                ' whatever this call builds from the strut.
                Pass_Strut_To_Beam(P3.Struts(StrutIndex), MyBM)
                Dim RotationBEAM As Double = P3.Struts(StrutIndex).BM.Rotation

                If Not P3.Struts(StrutIndex).IsDoubleMember Then

                    ' The end point lies Lfree along THETArad, shortened by the cosine of the
                    ' inclination Angle (in degrees) to give its plan length. For example, with
                    ' Lfree=10, Angle=30 and THETArad=0, P2 = (Xcoord+8.66, Ycoord).
                    MyP2.X = Xcoord + MySP.Lfree * Math.Cos(THETArad) * Math.Cos(MySP.Angle * Math.PI / 180)
                    MyP2.Y = Ycoord + MySP.Lfree * Math.Sin(THETArad) * Math.Cos(MySP.Angle * Math.PI / 180)

                    DrawPlan_Beam(g, MyBM, Xo, Yo, MyG, Scale, FScale, MyP1, MyP2, RotationBEAM, 0, False, 0, 0, Nothing, Brushes.Crimson, True)

                Else

                    ' A double member becomes two parallel beams offset by half of Hspace on
                    ' either side of the centreline, along the perpendicular (sin, -cos). For
                    ' example, with THETArad=0 and Hspace=2, the two lines run at Ycoord-1 and
                    ' Ycoord+1.
                    MyP1.X = Xcoord + P3.Struts(StrutIndex).Hspace / 2 * Math.Sin(THETArad)
                    MyP1.Y = Ycoord - P3.Struts(StrutIndex).Hspace / 2 * Math.Cos(THETArad)

                    MyP2.X = Xcoord + MySP.Lfree * Math.Cos(THETArad) * Math.Cos(MySP.Angle * Math.PI / 180) + P3.Struts(StrutIndex).Hspace / 2 * Math.Sin(THETArad)
                    MyP2.Y = Ycoord + MySP.Lfree * Math.Sin(THETArad) * Math.Cos(MySP.Angle * Math.PI / 180) - P3.Struts(StrutIndex).Hspace / 2 * Math.Cos(THETArad)

                    DrawPlan_Beam(g, MyBM, Xo, Yo, MyG, Scale, FScale, MyP1, MyP2, RotationBEAM, 0, False, 0, 0, Nothing, Brushes.Crimson, True)

                    MyP3.X = Xcoord - P3.Struts(StrutIndex).Hspace / 2 * Math.Sin(THETArad)
                    MyP3.Y = Ycoord + P3.Struts(StrutIndex).Hspace / 2 * Math.Cos(THETArad)

                    MyP4.X = Xcoord + MySP.Lfree * Math.Cos(THETArad) * Math.Cos(MySP.Angle * Math.PI / 180) - P3.Struts(StrutIndex).Hspace / 2 * Math.Sin(THETArad)
                    MyP4.Y = Ycoord + MySP.Lfree * Math.Sin(THETArad) * Math.Cos(MySP.Angle * Math.PI / 180) + P3.Struts(StrutIndex).Hspace / 2 * Math.Cos(THETArad)
                    DrawPlan_Beam(g, MyBM, Xo, Yo, MyG, Scale, FScale, MyP3, MyP4, RotationBEAM, 0, False, 0, 0, Nothing, Brushes.Crimson, True)

                    ' The flange braces need all four corners so that they can be placed between
                    ' the two parallel members.
                    DrawPlan_StrutFlangeBracesDoubleStrut(g, P3.Struts(StrutIndex), Xo, Yo, MyG, Scale, FScale, MyP1, MyP2, MyP3, MyP4)

                End If

            End If

            ' only for ortogonal do next code
            If THETArad = Math.PI Then
                Dim LX1, LX2 As Integer
                ' These screen positions use MySP.X and Lfree directly, with no angle, so the
                ' strut is treated as running along X. For example, with Xo=50, MySP.X=2, Xmin=0,
                ' ScaleX=10 and Lfree=5, LX1=70 and LX2=120.
                LX1 = CInt(Xo + (MySP.X - Xmin) * OrX * ScaleX)
                Dim LY As Integer = CInt(Yo + (Ycoord - Ymin) * OrY * ScaleY)
                LX2 = CInt(Xo + (MySP.X + MySP.Lfree - Xmin) * OrX * ScaleX)
                Dim ry1 As Integer = LY
                Dim X, Y As Integer
                Dim I As Integer

                ' H and BF are the outline depth and inner width. A flat W section uses its depth
                ' and the depth minus both flanges, with a solid pen. Otherwise a W section uses
                ' flange width and web thickness, with a dashed pen. A U channel uses depth minus
                ' two tP. Any other beam type leaves both at zero.
                If MyStrut.BM.Type = BeamType.WSection Then
                    If MyStrut.BM.IsFlat Then
                        H = MyStrut.BM.D
                        BF = MyStrut.BM.D - 2 * MyStrut.BM.tf
                        MyPenCJ.DashStyle = Drawing2D.DashStyle.Solid
                    Else
                        H = MyStrut.BM.bf
                        BF = MyStrut.BM.tw
                        MyPenCJ.DashStyle = Drawing2D.DashStyle.Dash
                    End If

                ElseIf MyStrut.BM.Type = BeamType.UChannel Then
                    H = MyStrut.BM.D
                    BF = MyStrut.BM.D - 2 * MyStrut.BM.tP
                    MyPenCJ.DashStyle = Drawing2D.DashStyle.Dash

                End If

                MyPenPL.Color = Color.DimGray
                MyPenPL.DashStyle = Drawing2D.DashStyle.Dash

                If MySP.IsActive(MyStage) Then
                    MyPenPL.DashStyle = Drawing2D.DashStyle.Solid
                    MyPenPL.Color = Color.Black
                    MyPenCJ.Color = Color.Black
                    LBrush.Color = Color.LightGray

                    MyPenPL.Width = 1
                    ' Half sizes in pixels. These use ScaleY even for the width term.
                    X = CInt((BF) * MyI.ConvDX / 2 * ScaleY)
                    Y = CInt((H) * MyI.ConvDX / 2 * ScaleY)
                Else
                    ' An inactive support gets a dashed grey pen, two pixels thinner but never
                    ' below one.
                    MyPenPL.Width = Math.Max(MyPenPL.Width - 2, 1)
                End If

                If MySP.IsActive(MyStage) Then
                    MyPenPL.Width = 1
                    MyPenPL.Color = Color.White
                    ' With custom unbraced lengths, paired short strokes mark every LuV along the
                    ' strut and small circles mark every LuH. Lengths under 1 are treated as 1,
                    ' and a step is at least one pixel. For example, LuV=4 with ScaleX=10 puts a
                    ' tick every 40 px.
                    If MySP.UseCustomUnbraced Then
                        MyPenPL.Color = Color.Green
                        MyPenPL.Width = 2
                        Dim XV As Double
                        Dim XH As Double

                        ' The steps take the sign of the strut's screen direction, so that each
                        ' For loop walks from LX1 toward LX2 on a reversed axis too.
                        If LX2 > LX1 Then
                            XV = Math.Max(Math.Max(MySP.LuV, 1) * ScaleX, 1)
                            XH = Math.Max(Math.Max(MySP.LuH, 1) * ScaleX, 1)
                        Else
                            XV = -Math.Max(Math.Max(MySP.LuV, 1) * ScaleX, 1)
                            XH = -Math.Max(Math.Max(MySP.LuH, 1) * ScaleX, 1)
                        End If
                        Dim YY1 As Single
                        Dim YY2 As Single

                        ' X and Y are reused here as row positions. The ticks cover LY-6 to LY-2
                        ' and LY+2 to LY+6, which leaves a gap around the strut line.
                        Y = LY - 6
                        X = LY - 2
                        YY1 = LY + 2
                        YY2 = LY + 6
                        For I = LX1 To LX2 Step XV
                            g.DrawLine(MyPenPL, I, Y, I, X)
                            g.DrawLine(MyPenPL, I, YY1, I, YY2)
                        Next
                        For I = LX1 To LX2 Step XH
                            g.DrawEllipse(MyPenPL, I - 2, LY - 2, 4, 4)
                        Next
                    End If
                End If

                ' The label shows the stage prestress divided by spacing S, rounded, with units
                ' chosen by the design section's unit system. For example, a prestress of 120 with
                ' S=4 gives "p 30 kN/m" in SI.
                If MySP.IsPrestressed(MyStage) Then

                    Dim Lfont As New Font("Arial", 12, FontStyle.Bold)

                    If DS.MyInfo.UnitSystem <> eUNIT_SYSTEM.SI Then
                        Label = "p " & CStr(Math.Round(MySP.Prestress(MyStage) / MySP.S)) & " k/ft"
                    Else
                        Label = "p " & CStr(Math.Round(MySP.Prestress(MyStage) / MySP.S)) & " kN/m"
                    End If

                    ' The text is centred by allowing about 10 px per character. Because ry1
                    ' equals LY, it sits 12 px above the strut line.
                    XLABEL = (LX1 + LX2) / 2 - Label.Length * 5
                    Y = CInt((LY + ry1) / 2 - 12)

                    g.DrawString(Label, Lfont, LBrush, XLABEL, Y)
                    Lfont.Dispose()
                End If


                MyPenPL.Width = 2
                MyPenPL.Color = Color.DimGray
            End If
            ' The pens, brush and path created in this method are released here.
            MyPenPL.Dispose()
            MyPenCJ.Dispose()
            LBrush.Dispose()
            MyGP.Dispose()
        End Sub

        ''' <summary>
        ''' Draws the waler reaction-per-row line loads for stage MyN and, when the view is filtered
        ''' to the lowest level, the point loads as well. Both use scales derived from the largest
        ''' values across WL3.
        ''' </summary>
        Public Shared Sub DrawPlan_Results_LineLoad(ByRef MyN As Integer, ByRef g As Graphics, ByRef WL3 As List(Of WaleSegment), ByRef MyG As GraphSetting, ByRef MyI As ProjectInformation, _
                                                     ByRef MyXo As Integer, ByRef MyYo As Integer, ByRef MyOffset As Double, ByRef OptShowAll As Boolean, _
                                                    ByRef MyCurrentLevel As Integer, ByRef p3 As Project3D_Deep, ByRef ShowMinMax As Boolean)

            ' Any runtime error jumps to END_Sub and stops the rest of the drawing without a
            ' message. That includes reading WL3(0) from an empty list.
            On Error GoTo END_Sub:
            ' Both scales default to 1 when WL3 is Nothing. WalerDisplacement holds the point-load
            ' scale, not a displacement.
            Dim WaleMaxQline As Double = 1
            Dim WalerDisplacement As Double = 1
            Dim I As Integer
            If WL3 IsNot Nothing Then
                WaleMaxQline = WL3(0).ReturnMaxLineLoad(WL3)

                WalerDisplacement = WL3(0).ReturnMaxPointoad(WL3)

            End If

            Dim Factor As Double = 3
            ' The Factor is 3 for non-SI units and 10 for SI units. For example, in SI with
            ' ScaleX=20 and a largest line load of 50, the scale becomes 0.5*10*20/50 = 2.
            If MyI.UnitSystem = eUNIT_SYSTEM.SI Then Factor = 10

            ' A zero maximum is left at zero instead of being divided by. A zero scale also
            ' suppresses the point-load pass below.
            If WaleMaxQline <> 0 Then WaleMaxQline = (0.5 * Factor * MyG.ScaleX) / WaleMaxQline

            ' The point-load scale uses half the numerator of the line-load scale.
            If WalerDisplacement <> 0 Then WalerDisplacement = (0.5 * 0.5 * Factor * MyG.ScaleX) / WalerDisplacement

            Dim IX As Integer

            If OptShowAll Then


                If WL3 IsNot Nothing Then
                    For W = 0 To WL3.Count - 1
                        ' The stage is clamped to the last entry of the segment's IsActive array,
                        ' so later stages reuse its final flag. For example, MyN=7 with an upper
                        ' bound of 4 reads IsActive(4).
                        IX = Math.Min(WL3(W).IsActive.GetUpperBound(0), MyN)

                        If WL3(W).IsActive(IX) Then
                            WL3(W).Draw_Waler_LineLoad(g, IX, WL3(W).MyWaler, MyG, WaleMaxQline, MyXo, MyYo, DrawResultsSettings(eDeepExWalerRESULTS._ReactionPerRow).MyFillBrush, MyOffset, p3.GeneralInfo, ShowMinMax)
                        End If

                    Next
                End If
            Else
                ' In the filtered view, only segments whose Z lies within ZTOL of the lowest level
                ' found for MyCurrentLevel are drawn. ZTOL is 1.5 in non-SI units and 5 in SI.
                Dim ZTOL As Double = 1.5
                If p3.GeneralInfo.UnitSystem = eUNIT_SYSTEM.SI Then ZTOL = 5
                Dim zLowestLevel As Double = MOD_3D_Project.Project3D_Deep.Return_3D_LowestLevel(MyN, p3.WaleSegments, MyCurrentLevel, p3)
                If WL3 IsNot Nothing Then
                    For W = 0 To WL3.Count - 1
                        IX = Math.Min(WL3(W).IsActive.GetUpperBound(0), MyN)

                        If WL3(W).IsActive(IX) Then
                            If VAL_IsWithinTolerance(WL3(W).Z, zLowestLevel, ZTOL) Then
                                WL3(W).Draw_Waler_LineLoad(g, IX, WL3(W).MyWaler, MyG, WaleMaxQline, MyXo, MyYo, DrawResultsSettings(eDeepExWalerRESULTS._ReactionPerRow).MyFillBrush, MyOffset, p3.GeneralInfo, ShowMinMax)
                            End If
                        End If

                    Next
                End If
            End If
            ' Point loads are drawn only in the filtered view, after and on top of the line loads,
            ' in red.
            If Not OptShowAll And WalerDisplacement <> 0 Then
                Dim ZTOL As Double = 1.5
                If p3.GeneralInfo.UnitSystem = eUNIT_SYSTEM.SI Then ZTOL = 5
                Dim zLowestLevel As Double = MOD_3D_Project.Project3D_Deep.Return_3D_LowestLevel(MyN, p3.WaleSegments, MyCurrentLevel, p3)
                If WL3 IsNot Nothing Then
                    For W = 0 To WL3.Count - 1
                        IX = Math.Min(WL3(W).IsActive.GetUpperBound(0), MyN)

                        If WL3(W).IsActive(IX) Then
                            If VAL_IsWithinTolerance(WL3(W).Z, zLowestLevel, ZTOL) Then

                                WL3(W).Draw_Waler_PointLoads(g, IX, WL3(W).MyWaler, MyG, WalerDisplacement, MyXo, MyYo, Pens.Red, MyOffset, p3.GeneralInfo)
                            End If
                        End If

                    Next
                End If
            End If


' Both labels fall through to End Sub. They exist only as On Error targets.
MSGBOX_LBL:
END_Sub:
        End Sub

        ''' <summary>
        ''' Draws waler displacement diagrams for stage MyN in green, using the same filtering as
        ''' the line-load routine.
        ''' </summary>
        Public Shared Sub DrawPlan_Results_Displacements(ByRef MyN As Integer, ByRef g As Graphics, ByRef WL3 As List(Of WaleSegment), ByRef MyG As GraphSetting, ByRef MyI As ProjectInformation, _
                                                     ByRef MyXo As Integer, ByRef MyYo As Integer, ByRef MyOffset As Double, ByRef OptShowAll As Boolean, _
                                                    ByRef MyCurrentLevel As Integer, ByRef P3 As Project3D_Deep, ByRef ShowMinMax As Boolean)

            On Error GoTo END_Sub:
            Dim WalerDisplacement As Double = 1
            Dim I As Integer

            If WL3 IsNot Nothing Then
                WalerDisplacement = WL3(0).ReturnMaxDisplacements(WL3)
            End If
            Dim Factor As Double = 3
            If MyI.UnitSystem = eUNIT_SYSTEM.SI Then Factor = 10

            ' The negated scale makes the displacement diagram plot on the opposite side from the
            ' other results. For example, with non-SI units, ScaleX=10 and a largest displacement
            ' of 3, the scale is -5.
            If WalerDisplacement <> 0 Then WalerDisplacement = (-(0.5 * Factor * MyG.ScaleX)) / WalerDisplacement
            Dim IX As Integer

            If OptShowAll Then

                If WL3 IsNot Nothing Then
                    For W = 0 To WL3.Count - 1
                        IX = Math.Min(WL3(W).IsActive.GetUpperBound(0), MyN)
                        If WL3(W).IsActive(IX) Then
                            WL3(W).Draw_Waler_Displacements(g, IX, WL3(W).MyWaler, MyG, WalerDisplacement, MyXo, MyYo, Brushes.Green, MyOffset, P3.GeneralInfo, ShowMinMax)
                        End If

                    Next
                End If
            Else

                Dim zLowestLevel As Double = MOD_3D_Project.Project3D_Deep.Return_3D_LowestLevel(MyN, P3.WaleSegments, MyCurrentLevel, P3)
                Dim ZTOL As Double = 1.5
                If P3.GeneralInfo.UnitSystem = eUNIT_SYSTEM.SI Then ZTOL = 5
                If WL3 IsNot Nothing Then
                    For W = 0 To WL3.Count - 1
                        IX = Math.Min(WL3(W).IsActive.GetUpperBound(0), MyN)

                        If WL3(W).IsActive(IX) Then
                            If VAL_IsWithinTolerance(WL3(W).Z, zLowestLevel, ZTOL) Then
                                WL3(W).Draw_Waler_Displacements(g, IX, WL3(W).MyWaler, MyG, WalerDisplacement, MyXo, MyYo, Brushes.Green, MyOffset, P3.GeneralInfo, ShowMinMax)
                            End If
                        End If

                    Next
                End If

            End If

MSGBOX_LBL:
END_Sub:
        End Sub
        ''' <summary>
        ''' Draws waler bending-moment diagrams in green. The scale is half of Factor times ScaleX,
        ''' divided by the largest moment.
        ''' </summary>
        Public Shared Sub DrawPlan_Results_Moments(ByRef MyN As Integer, ByRef g As Graphics, ByRef WL3 As List(Of WaleSegment), ByRef MyG As GraphSetting, ByRef MyI As ProjectInformation, _
                                                   ByRef MyXo As Integer, ByRef MyYo As Integer, ByRef MyOffset As Double, ByRef OptShowAll As Boolean, _
                                                   ByRef MyCurrentLevel As Integer, ByRef P3 As Project3D_Deep, ByRef ShowMinMax As Boolean)

            On Error GoTo END_Sub:
            Dim WallerMaxMoment As Double = 1
            Dim IX As Integer
            If WL3 IsNot Nothing Then
                WallerMaxMoment = WL3(0).ReturnMaxMoments(WL3)
            End If
            Dim Factor As Double = 3
            If MyI.UnitSystem = eUNIT_SYSTEM.SI Then Factor = 10

            If WallerMaxMoment <> 0 Then WallerMaxMoment = (0.5 * Factor * MyG.ScaleX) / WallerMaxMoment

            If OptShowAll Then


                If WL3 IsNot Nothing Then
                    For W = 0 To WL3.Count - 1
                        IX = Math.Min(WL3(W).IsActive.GetUpperBound(0), MyN)

                        If WL3(W).IsActive(IX) Then
                            WL3(W).Draw_Waler_Moments(g, IX, WL3(W).MyWaler, MyG, WallerMaxMoment, MyXo, MyYo, Brushes.Green, MyOffset, P3.GeneralInfo, ShowMinMax)
                        End If
                    Next
                End If
            Else
                Dim ZTOL As Double = 1.5
                If P3.GeneralInfo.UnitSystem = eUNIT_SYSTEM.SI Then ZTOL = 5
                Dim zLowestLevel As Double = MOD_3D_Project.Project3D_Deep.Return_3D_LowestLevel(MyN, P3.WaleSegments, MyCurrentLevel, P3)
                If WL3 IsNot Nothing Then
                    For W = 0 To WL3.Count - 1
                        IX = Math.Min(WL3(W).IsActive.GetUpperBound(0), MyN)

                        If WL3(W).IsActive(IX) Then
                            If VAL_IsWithinTolerance(WL3(W).Z, zLowestLevel, ZTOL) Then
                                WL3(W).Draw_Waler_Moments(g, IX, WL3(W).MyWaler, MyG, WallerMaxMoment, MyXo, MyYo, Brushes.Green, MyOffset, P3.GeneralInfo, ShowMinMax)
                            End If
                        End If

                    Next
                End If
            End If
MSGBOX_LBL:
END_Sub:
        End Sub
        ''' <summary>
        ''' Draws waler shear diagrams with the fill brush from the shear result settings, scaled
        ''' and filtered like the moments.
        ''' </summary>
        Public Shared Sub DrawPlan_Results_Shears(ByRef MyN As Integer, ByRef g As Graphics, ByRef WL3 As List(Of WaleSegment), ByRef MyG As GraphSetting, ByRef MyI As ProjectInformation, _
                                                  ByRef MyXo As Integer, ByRef MyYo As Integer, ByRef MyOffset As Double, ByRef OptShowAll As Boolean, _
                                                   ByRef MyCurrentLevel As Integer, ByRef P3 As Project3D_Deep, ByRef ShowMinMax As Boolean)

            On Error GoTo END_Sub:


            Dim WallerMaxShear As Double = 1
            Dim IX As Integer

            If WL3 IsNot Nothing Then
                WallerMaxShear = WL3(0).ReturnMaxShears(WL3)
            End If


            Dim Factor As Double = 3
            If MyI.UnitSystem = eUNIT_SYSTEM.SI Then Factor = 10

            If WallerMaxShear <> 0 Then WallerMaxShear = (0.5 * Factor * MyG.ScaleX) / WallerMaxShear
            If OptShowAll Then

                If WL3 IsNot Nothing Then
                    For W = 0 To WL3.Count - 1
                        IX = Math.Min(WL3(W).IsActive.GetUpperBound(0), MyN)

                        If WL3(W).IsActive(IX) Then
                            WL3(W).Draw_Waler_Shears(g, IX, WL3(W).MyWaler, MyG, WallerMaxShear, MyXo, MyYo, DrawResultsSettings(eDeepExWalerRESULTS._shearS).MyFillBrush, MyOffset, P3.GeneralInfo, ShowMinMax)
                        End If
                    Next
                End If
            Else

                ' In this routine the tolerance and lowest level are computed only when WL3
                ' exists.
                If WL3 IsNot Nothing Then
                    Dim ZTOL As Double = 1.5
                    If P3.GeneralInfo.UnitSystem = eUNIT_SYSTEM.SI Then ZTOL = 5
                    Dim zLowestLevel As Double = MOD_3D_Project.Project3D_Deep.Return_3D_LowestLevel(MyN, P3.WaleSegments, MyCurrentLevel, P3)
                    For W = 0 To WL3.Count - 1
                        IX = Math.Min(WL3(W).IsActive.GetUpperBound(0), MyN)

                        If WL3(W).IsActive(IX) Then
                            If VAL_IsWithinTolerance(WL3(W).Z, zLowestLevel, ZTOL) Then
                                WL3(W).Draw_Waler_Shears(g, IX, WL3(W).MyWaler, MyG, WallerMaxShear, MyXo, MyYo, DrawResultsSettings(eDeepExWalerRESULTS._shearS).MyFillBrush, MyOffset, P3.GeneralInfo, ShowMinMax)
                            End If
                        End If
                    Next
                End If

            End If

MSGBOX_LBL:
END_Sub:


        End Sub

        ''' <summary>
        ''' Draws waler axial-force diagrams with the fill brush from the axial result settings.
        ''' </summary>
        Public Shared Sub DrawPlan_Results_Axial(ByRef MyN As Integer, ByRef g As Graphics, ByRef WL3 As List(Of WaleSegment), ByRef MyG As GraphSetting, ByRef MyI As ProjectInformation, _
                                               ByRef MyXo As Integer, ByRef MyYo As Integer, ByRef MyOffset As Double, ByRef OptShowAll As Boolean, _
                                                ByRef MyCurrentLevel As Integer, ByRef P3 As Project3D_Deep, ByRef ShowMinMax As Boolean)

            On Error GoTo END_Sub:
            Dim IX As Integer
            Dim WallerMaxAxial As Double = 1

            If WL3 IsNot Nothing Then
                ' The maximum is raised by half, so axial diagrams come out at two thirds of the
                ' size the other results get. For example, a largest axial force of 100 is scaled
                ' as if it were 150.
                WallerMaxAxial = WL3(0).ReturnMaxAxial(WL3) * 1.5
            End If


            Dim Factor As Double = 3
            If MyI.UnitSystem = eUNIT_SYSTEM.SI Then Factor = 10

            If WallerMaxAxial <> 0 Then WallerMaxAxial = (0.5 * Factor * MyG.ScaleX) / WallerMaxAxial
            If OptShowAll Then

                If WL3 IsNot Nothing Then
                    For W = 0 To WL3.Count - 1
                        IX = Math.Min(WL3(W).IsActive.GetUpperBound(0), MyN)

                        If WL3(W).IsActive(IX) Then
                            WL3(W).Draw_Waler_Axial(g, IX, WL3(W).MyWaler, MyG, WallerMaxAxial, MyXo, MyYo, DrawResultsSettings(eDeepExWalerRESULTS._axial).MyFillBrush, MyOffset, P3.GeneralInfo, ShowMinMax)
                        End If
                    Next
                End If
            Else

                If WL3 IsNot Nothing Then
                    Dim ZTOL As Double = 1.5
                    If P3.GeneralInfo.UnitSystem = eUNIT_SYSTEM.SI Then ZTOL = 5
                    Dim zLowestLevel As Double = MOD_3D_Project.Project3D_Deep.Return_3D_LowestLevel(MyN, P3.WaleSegments, MyCurrentLevel, P3)
                    For W = 0 To WL3.Count - 1
                        IX = Math.Min(WL3(W).IsActive.GetUpperBound(0), MyN)

                        If WL3(W).IsActive(IX) Then
                            If VAL_IsWithinTolerance(WL3(W).Z, zLowestLevel, ZTOL) Then
                                WL3(W).Draw_Waler_Axial(g, IX, WL3(W).MyWaler, MyG, WallerMaxAxial, MyXo, MyYo, DrawResultsSettings(eDeepExWalerRESULTS._axial).MyFillBrush, MyOffset, P3.GeneralInfo, ShowMinMax)
                            End If
                        End If
                    Next
                End If

            End If

MSGBOX_LBL:
END_Sub:


        End Sub

        ''' <summary>
        ''' Returns the larger of the largest strut force and the largest anchor force. If the
        ''' anchor lookup fails, the strut value is returned. If the strut lookup fails, FX1 keeps
        ''' its default of 0.
        ''' </summary>
        Public Shared Function DrawPlan_MaxSupportReaction(ByRef S3 As List(Of Strut3DD), ByRef A3 As List(Of Anchor3D)) As Double
            On Error GoTo END_Sub:

            Dim FX1 As Double = Strut3DD.Return_MaxFX(S3)
            FX1 = Math.Max(FX1, Anchor3D.Return_MaxFX(A3))
MSGBOX_LBL:
END_Sub:
            Return FX1


        End Function

        ''' <summary>
        ''' Draws the stress-check display of each waler segment that is active at stage MyN. Unlike
        ''' the activity test, the stage passed to DrawStressCheck is not clamped.
        ''' </summary>
        Public Shared Sub DrawPlan_WalerStressChecks(ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef MyI As ProjectInformation, _
                                                     ByRef W3 As List(Of WaleSegment), ByRef MyN As Integer, ByRef DS() As DesignSection, ByRef Xo As Integer, ByRef Yo As Integer, _
                                                     ByRef OptShowAll As Boolean, ByRef MyCurrentLevel As Integer, ByRef P3 As Project3D_Deep)


            Dim IX As Integer

            ' In this branch an exception from DrawStressCheck reaches the caller. The filtered
            ' branch below catches and ignores exceptions instead.
            If OptShowAll Then
                For I = 0 To W3.Count - 1
                    IX = Math.Min(W3(I).IsActive.GetUpperBound(0), MyN)
                    If W3(I).IsActive(IX) Then
                        W3(I).DrawStressCheck(g, MyN, P3.WaleSections, P3.WallPerimeters, P3.NODES, MyG, MyI, Xo, Yo, P3.NODES_VAR, P3.HydraulicWalers, P3)
                    End If
                Next
            Else
                Dim ZTOL As Double = 1.5
                If P3.GeneralInfo.UnitSystem = eUNIT_SYSTEM.SI Then ZTOL = 5
                Try

                    Dim HasPoint As Boolean
                    ' The lowest level is computed once and compared with each active segment's Z
                    ' within ZTOL.
                    Dim ZP As Double = MOD_3D_Project.Project3D_Deep.Return_3D_LowestLevel(MyN, P3.WaleSegments, MyCurrentLevel, P3)
                    For I = 0 To W3.Count - 1
                        IX = Math.Min(MyN, W3(I).IsActive.GetUpperBound(0))
                        If W3(I).IsActive(IX) Then
                            HasPoint = False
                            If VAL_IsWithinTolerance(W3(I).Z, ZP, ZTOL) Then HasPoint = True

                            If HasPoint Then W3(I).DrawStressCheck(g, MyN, P3.WaleSections, P3.WallPerimeters, P3.NODES, MyG, MyI, Xo, Yo, P3.NODES_VAR, P3.HydraulicWalers, P3)
                        End If
                    Next
                Catch ex As Exception

                End Try
            End If

        End Sub


    End Class


End Module
