' Draws plan-view result overlays and support symbols: anchor reactions, waler dimensions, result
' diagrams along wale segments, natural 3D surfaces, 3D slabs, the supports of a design section,
' and the fixed-support glyph. Most loops pick the stage index by clamping MyN to the upper bound
' of each element's IsActive array, so elements with shorter arrays use their last entry. When
' OptShowAll is off, wale-based items are kept only if their elevation lies within 0.5 of the
' level from Project3D_Deep.Return_3D_LowestLevel. DrawPlan_Results sets the order of the result
' diagrams and their stacked label offsets, and DrawPlan_Supports sends each support to a drawer
' by its type, DrawPlan_FixedSupport among them. Several loops sit inside Try blocks whose Catch
' is empty.
Imports VALRANO.MOD_Draw2DPlan
Imports VALRANO.MODprojectInfo
Imports VALRANO.MODgraphs
Imports VALRANO.MOD_Anchors3D

Imports VALRANO.ProjectMain.ProjectPlan
Imports VALRANO.MOD_Wales3D
Imports VALRANO.MOD_Surfaces3D

Imports VALRANO.MOD_Draw_Shapes

Partial Module MOD_3D_ProjectDraw
    Partial Public Class ProjectPlanDraw

#Region "Results"

        ''' <summary>
        ''' Draws the reaction of each active anchor, either all of them or only those tied to the
        ''' current level, with one force scale shared by every anchor so their arrows can be
        ''' compared.
        ''' </summary>
        Public Shared Sub DrawPlan_Anchor_Reactions(ByRef MyN As Integer, ByRef g As Graphics,
                                               ByRef S3 As List(Of Anchor3D),
                                               ByRef MyG As GraphSetting,
                                               ByRef MyI As ProjectInformation,
                                               ByRef WLS As List(Of WaleSegment),
                                               ByRef MyXo As Integer, ByRef MyYo As Integer,
                                               ByRef OptShowAll As Boolean,
                                               ByRef MyCurrentLevel As Int32,
                                               ByRef WP As List(Of WallPerimeter),
                                               ByRef STR3 As List(Of Strut3DD), ByRef P3 As Project3D_Deep)

            ' Stays 0 when FmaxSupports is 0, so Draw_Reaction then receives a zero scale.
            Dim Fscale As Double
            ' Reference length in model units: 3 by default, or 10 for the US unit system. Its
            ' on-screen size decides both the visibility cutoff and the force scale.
            Dim NominalLength As Double = 3
            If MyI.UnitSystem = eUNIT_SYSTEM.US Then
                NominalLength = 10
            End If
            ' Skips the whole drawing when the reference length covers under 30 pixels. For
            ' example, 3 × ScaleX 8 = 24 pixels exits, while 3 × 12 = 36 pixels continues.
            If NominalLength * MyG.ScaleX < 30 Then Exit Sub
            Dim Fmax As Double
            Fmax = P3.FmaxSupports
            If Fmax <> 0 Then
                ' The largest support force maps to half the reference length in pixels. For
                ' example, metric with ScaleX 20 gives 60 px, and Fmax 300 gives Fscale 0.1, so a
                ' 300 reaction is drawn 30 px long and a 150 reaction 15 px.
                Fscale = 0.5 * (NominalLength * MyG.ScaleX) / Math.Abs(Fmax)
            End If


            Dim WallNo As Integer
            If OptShowAll Then
                If S3 IsNot Nothing Then
                    Dim ListCount As Integer = S3.Count - 1
                    For n = 0 To ListCount
                        ' Clamping keeps the index valid when MyN is past the anchor's last stage.
                        ' With MyN 5 and IsActive(0..3), stage 3 is used.
                        WallNo = Math.Min(MyN, S3(n).IsActive.GetUpperBound(0))
                        If S3(n).IsActive(WallNo) Then
                            S3(n).Draw_Reaction(g, P3.DesignSections, P3.NODES, 0, WLS, MyN, MyXo, MyYo, MyG, MyI,
                                                Fscale, WP, P3)
                        End If
                    Next
                End If
            Else
                Dim CurrentLevel As Double
                Dim DoThis As Boolean
                ' Elevation tolerance in model units for matching an anchor or waler to the
                ' current level.
                Dim Xtol As Double = 0.5
                ' Any exception here, including S3 being Nothing, ends the loop and the remaining
                ' anchors are not drawn.
                Try
                    ' The level that anchors are compared against is taken from the wale segments,
                    ' the stage and MyCurrentLevel.
                    CurrentLevel = Project3D_Deep.Return_3D_LowestLevel(MyN, P3.WaleSegments, MyCurrentLevel, P3)
                    Dim un As Integer
                    For un = 0 To S3.Count - 1
                        WallNo = Math.Min(MyN, S3(un).IsActive.GetUpperBound(0))
                        If Not S3(un).IsActive(WallNo) Then Continue For
                        DoThis = False
                        ' An anchor attached to its first waler is matched by that waler's Z;
                        ' otherwise its own start point Z is used.
                        If S3(un).UseWale1 Then
                            If VAL_IsWithinTolerance(P3.WaleSegments(S3(un).WS_Index1).Z, CurrentLevel, Xtol) Then DoThis = True
                        Else
                            If VAL_IsWithinTolerance(S3(un).X_START.Z, CurrentLevel, Xtol) Then DoThis = True
                        End If
                        ' A second waler at the current level also selects the anchor, even when
                        ' the first end did not match.
                        If S3(un).UseWale2 Then
                            If VAL_IsWithinTolerance(P3.WaleSegments(S3(un).WS_Index2).Z, CurrentLevel, Xtol) Then
                                DoThis = True
                            End If
                        End If
                        If DoThis Then
                            'Did not succeed in drawing anchors twice if both walers are at the same elevation
                            Dim yy As Integer
                            ' This loop runs exactly once, for index un, so an anchor matched at
                            ' both ends is still drawn a single time.
                            For yy = un To un
                                S3(yy).Draw_Reaction(g, P3.DesignSections, P3.NODES, 0, WLS, MyN, MyXo, MyYo, MyG,
                                                       MyI, Fscale, WP, P3)
                            Next
                        End If
                    Next
                Catch ex As Exception

                End Try


            End If
        End Sub


        ''' <summary>
        ''' Draws dimension annotations for active wale segments, either all of them or only those
        ''' within 0.5 of the current level.
        ''' </summary>
        Public Shared Sub DrawPlan_WalerDimensions(ByRef MyN As Integer, ByRef g As Graphics, ByRef MyG As GraphSetting,
                                               ByRef W3 As List(Of WaleSegment),
                                               ByRef Xo As Integer, ByRef Yo As Integer,
                                               ByRef OptShowAll As Boolean,
                                               ByRef MyCurrentLevel As Int32,
                                               ByRef MyDrawResults() As Boolean, ByRef P3 As Project3D_Deep)
            ' Below 1.5 pixels per model unit the dimensions are skipped entirely.
            If MyG.ScaleX < 1.5 Then Exit Sub
            ' Once results exist, dimensions are left out whenever the moment (8), shear (9) or
            ' axial (28) diagram is switched on. These are the same flags DrawPlan_Results reads
            ' for those diagrams.
            If P3.Frame3DisCalculated Then
                If MyDrawResults(8) Then Exit Sub
                If MyDrawResults(9) Then Exit Sub
                If MyDrawResults(28) Then Exit Sub
            End If


            If W3 IsNot Nothing Then

                ' Show-all mode draws every segment active at its clamped stage, passing the
                ' clamped stage and the list index to DrawMyDimensions.
                If OptShowAll Then
                    For n = 0 To W3.Count - 1
                        Dim WallNo As Integer
                        WallNo = Math.Min(MyN, W3(n).IsActive.GetUpperBound(0))
                        If W3(n).IsActive(WallNo) Then
                            W3(n).DrawMyDimensions(g, MyG, Xo, Yo, WallNo, n, P3)
                        End If
                    Next
                Else
                    Dim CurrentLevel As Double
                    ' In level mode the level is worked out once, and each segment's Z must lie
                    ' within 0.5 of it.
                    CurrentLevel = Project3D_Deep.Return_3D_LowestLevel(MyN, P3.WaleSegments, MyCurrentLevel, P3)
                    Dim un As Integer
                    For un = 0 To W3.Count - 1
                        Dim WallNo As Integer
                        WallNo = Math.Min(W3(un).IsActive.GetUpperBound(0), MyN)
                        If Not W3(un).IsActive(WallNo) Then Continue For
                        If Not Mod_Math.VAL_IsWithinTolerance(W3(un).Z, CurrentLevel, 0.5) Then Continue For
                        W3(un).DrawMyDimensions(g, MyG, Xo, Yo, WallNo, un, P3)
                    Next
                End If

            End If
        End Sub


        ''' <summary>
        ''' Entry point for the result overlays. It draws nothing unless the 3D frame has been
        ''' calculated, then draws stress checks, the enabled diagrams in a fixed order, and finally
        ''' support reactions.
        ''' </summary>
        Public Shared Sub DrawPlan_Results(ByRef MyN As Integer, ByRef g As Graphics,
                                                    ByRef WL3 As List(Of WaleSegment), ByRef MyG As GraphSetting,
                                                    ByRef MyI As ProjectInformation, ByRef MyXo As Integer, ByRef MyYo As Integer,
                                                    ByRef MyDrawResults() As Boolean,
                                                    ByRef OptShowAll As Boolean, ByRef MyCurrentLevel As Int32,
                                                    ByRef P3 As Project3D_Deep)

            ' LabelLevel is the vertical offset handed to each diagram for its labels. It starts
            ' at 0 and moves by PageDown after each diagram that is drawn, so labels stack instead
            ' of overlapping.
            Dim LabelLevel As Double = 0
            Dim PageDown As Double = -15
            ' Unit systems whose enum value is above US use a step of -4; the rest use -15.
            If MyI.UnitSystem > eUNIT_SYSTEM.US Then PageDown = -4

            Dim DoStressChecks As Boolean
            ' Stress checks depend only on the three ratio flags, and they are drawn before the
            ' size checks below, so they still appear when the diagrams are skipped for being too
            ' small.
            If P3.Frame3DisCalculated Then
                '3.Stress checks
                If Show_Ratio_Combined Or Show_Ratio_Moment Or Show_Ratio_Shear Then DoStressChecks = True

                If DoStressChecks Then
                    DrawPlan_WalerStressChecks(g, MyG, MyI, WL3,
                                                        MyN,
                                                        P3.DesignSections, MyXo, MyYo, OptShowAll, MyCurrentLevel, P3)
                End If
            Else
                Exit Sub
            End If
            Dim OptMinMax As Boolean = Show_MinMax
            ' Min/max labels need at least 50 pixels per label step. For example, a step of 15 at
            ' ScaleX 3 gives 45 px, so they are turned off.
            If Math.Abs(PageDown) * MyG.ScaleX < 50 Then OptMinMax = False

            ' Under 20 pixels per step no diagrams are drawn. For example, 15 × 1.2 = 18 px exits
            ' here, while 15 × 2 = 30 px draws diagrams without min/max labels.
            If Math.Abs(PageDown) * MyG.ScaleX < 20 Then
                'Too small
                Exit Sub
            End If
            '4.Moments
            If MyDrawResults(8) Then
                ' Diagram order sets the label offsets. With moments and shears both on, moments
                ' use 0 and shears -15, or -4 for the other unit systems.
                DrawPlan_Results_Moments(MyN, g, P3.WaleSegments, MyG,
                                         MyI, MyXo, MyYo, LabelLevel, OptShowAll,
                                         MyCurrentLevel, P3, OptMinMax)
                LabelLevel += PageDown
            End If
            '4.Line Loads
            If MyDrawResults(3) Then
                DrawPlan_Results_LineLoad(MyN, g, P3.WaleSegments, MyG, MyI,
                                          MyXo,
                                          MyYo, LabelLevel, OptShowAll, MyCurrentLevel, P3, OptMinMax)
                LabelLevel += PageDown
            End If
            '5.Axials
            If MyDrawResults(28) Then
                DrawPlan_Results_Axial(MyN, g, P3.WaleSegments, MyG, MyI, MyXo,
                                       MyYo, LabelLevel, OptShowAll, MyCurrentLevel, P3, OptMinMax)
                LabelLevel += PageDown
            End If

            '6.Shears
            If MyDrawResults(9) Then
                DrawPlan_Results_Shears(MyN, g, P3.WaleSegments, MyG, MyI,
                                        MyXo,
                                        MyYo, LabelLevel, OptShowAll, MyCurrentLevel, P3, OptMinMax)
                LabelLevel += PageDown
            End If
            '7.Displacements
            If MyDrawResults(10) Then
                DrawPlan_Results_Displacements(MyN, g, P3.WaleSegments,
                                               MyG, MyI,
                                               MyXo,
                                               MyYo, LabelLevel, OptShowAll, MyCurrentLevel, P3, OptMinMax)
                LabelLevel += PageDown

            End If
            If MyDrawResults(13) Then
                ' Support reactions come last. They do not use LabelLevel and do not move it.
                DrawPlan_Support_Reactions(MyN, g, P3.Struts3D, P3.Anchors3D, MyG, MyI, P3.WaleSegments,
                                                    MyXo,
                                                    MyYo, OptShowAll, MyCurrentLevel, P3.WallPerimeters, P3)

            End If
        End Sub


        ''' <summary>
        ''' Draws, in plan, every surface of natural type that is active at the clamped stage. Other
        ''' surface types are skipped.
        ''' </summary>
        Public Shared Sub DrawPlan_3Dsurfaces(ByRef MyN As Integer, ByRef g As Graphics,
                                      ByRef NN() As NODE, ByRef NV() As NODE_VAR,
                                      ByRef PER As List(Of Perimeter3D),
                                      ByRef SUR3D As List(Of Surface3D),
                                      ByRef Xo As Integer, ByRef Yo As Integer,
                                      ByRef MyG As GraphSetting,
                                      ByRef MyI As ProjectInformation, ByRef SCLP As Double)

            Dim i As Integer
            Dim SurfaceListCount, WallIndex As Integer
            Dim OKtoDraw As Boolean = False
            ' A Nothing list or any failure in DrawPlan stops the loop silently, and the surfaces
            ' after that point are not drawn.
            Try
                SurfaceListCount = SUR3D.Count - 1
                For i = 0 To SurfaceListCount
                    WallIndex = Math.Min(MyN, SUR3D(i).IsActive.GetUpperBound(0))
                    OKtoDraw = SUR3D(i).IsActive(WallIndex)
                    '  Draw Surfaces which run with Z orientation
                    If OKtoDraw Then
                        If SUR3D(i).Type = Surface3D.Type_Natural Then
                            SUR3D(i).DrawPlan(g, NN, NV, PER, Xo, Yo, MyG, MyI, SCLP)
                        End If
                    End If
                Next
            Catch ex As Exception
            End Try

        End Sub

        ''' <summary>
        ''' Draws the 3D slabs in plan. Whether a slab is active depends on its UserActive flag, on
        ''' a linked design-section support, or on its underlying surface.
        ''' </summary>
        Public Shared Sub DrawPlan_3DSlabs(ByRef g As Graphics, ByRef MyN As Integer,
                                                    ByRef SL3 As List(Of Slab3D),
                                                    ByRef NN() As NODE, ByRef NV() As NODE_VAR,
                                                    ByRef PER As List(Of Perimeter3D),
                                                    ByRef SUR3D As List(Of Surface3D),
                                                    ByRef Xo As Integer, ByRef Yo As Integer,
                                                    ByRef MyG As GraphSetting,
                                                    ByRef MyI As ProjectInformation, ByRef SCLP As Double, ByRef P3 As Project3D_Deep)
            If SL3 Is Nothing Then Exit Sub
            Dim i As Integer
            Dim ListCount, WallNo As Integer
            Dim SlabIsActive As Boolean = False
            Try
                ListCount = SL3.Count - 1
                ' Slabs are drawn from the last index to the first, so earlier slabs are painted
                ' over later ones wherever they overlap.
                For i = ListCount To 0 Step -1

                    ' Without UserActive, activity is inherited. It starts True and is only
                    ' changed by a linked support or surface.
                    If Not SL3(i).UserActive Then
                        Dim DesSecNo As Integer = SL3(i).DS_Index
                        Dim SupNo As Integer = SL3(i).SL_Index
                        SlabIsActive = True
                        '8/13/2015 I should only check for anti-dupliation and relation to horizontal spacing is SLA is a slab in a design section
                        If SL3(i).RelateToDS And SupNo >= 0 Then
                            WallNo = Math.Min(MyN, P3.DesignSections(DesSecNo).Supports(SupNo).IsActive.GetUpperBound(0))
                            SlabIsActive = P3.DesignSections(DesSecNo).Supports(SupNo).IsActive(WallNo)
                        Else
                            'The slab is a 3D only slab, and should be drawn only if the underlying surface is active
                            If SL3(i).ACT_SUR Then
                                WallNo = Math.Min(MyN, SUR3D(SL3(i).SUR_Index).IsActive.GetUpperBound(0))
                                SlabIsActive = SUR3D(SL3(i).SUR_Index).IsActive(WallNo)
                            End If
                        End If

                    Else
                        ' With UserActive set, the slab's own IsActive array decides, again
                        ' clamped to its upper bound.
                        WallNo = Math.Min(MyN, SL3(i).IsActive.GetUpperBound(0))
                        SlabIsActive = SL3(i).IsActive(WallNo)
                    End If
                    '  Draw Slabs which run with Z orientation
                    If SlabIsActive Then
                        SL3(i).DrawPlan(g, NN, NV, PER, SUR3D, Xo, Yo, MyG, MyI, SCLP)
                    End If
                Next
            Catch ex As Exception
            End Try

        End Sub


        ''' <summary>
        ''' Draws the supports of one design section, repeated at each support's spacing S along the
        ''' wall. A wall at zero angle takes a simple path in Y; a rotated wall steps along its
        ''' rotated direction.
        ''' </summary>
        Public Shared Sub DrawPlan_Supports(ByRef g As Graphics,
                               ByRef MyN As Integer,
                               ByRef MySP As List(Of Support),
                               ByRef MyG As GraphSetting,
                               ByRef MyI As ProjectInformation,
                               ByRef MyXo As Integer, ByRef MyYo As Integer,
                               ByRef SCLLOAD As Double,
                               ByRef Ystart As Double,
                               ByRef DS As DesignSection,
                               ByRef P3 As Project3D_Deep)
            Dim n As Integer
            Dim LoopStart, LoopEnd As Integer
            Dim NoSupports As Integer = MySP.Count - 1
            Dim Ycoord As Double
            Dim i As Integer

            ' At zero angle the repetitions run along Y from Ystart, with plan angle π passed to
            ' every drawer.
            If DS.AngleFromY = 0 Then
                For n = NoSupports To 0 Step -1
                    ' The index range covers the visible Y window in steps of S; the division
                    ' result is rounded when stored as an Integer. For example, Ystart 0, S 3,
                    ' Ymin -10, Ymax 20 gives -3 to 7, so Y runs from -9 to 21.
                    LoopStart = (MyG.Ymin - Ystart) / MySP(n).S
                    LoopEnd = (MyG.Ymax - Ystart) / MySP(n).S

                    'TUrn off all supports if they are not part of the active wall

                    For i = LoopStart To LoopEnd
                        Ycoord = Ystart + MySP(n).S * i
                        ' The rounding can produce one step beyond the window, which this check
                        ' drops. In the example above, Y 21 exceeds Ymax 20 and is not drawn.
                        If Ycoord <= MyG.Ymax And Ycoord >= MyG.Ymin Then
                            ' MyN indexes IsActive directly here, without the clamping used
                            ' elsewhere in this file.
                            If MySP(n).IsActive(MyN) Then
                                ' Struts and rakers both read their data from P3.Struts, tiebacks
                                ' from P3.Tiebacks and slabs from P3.Slabs, each through the
                                ' support's Index. Fixed and spring supports need no extra data.
                                Select Case MySP(n).Type
                                    Case supportType.Tieback
                                        MOD_Tiebacks.DrawPlan_Tieback(g, MySP(n), P3.Tiebacks(MySP(n).Index), MyN, MyXo, MyYo, Ycoord, MyG, MyI, MySP(n).X, Math.PI)
                                    Case supportType.Strut
                                        DrawPlan_Strut(g, MySP(n), P3.Struts(MySP(n).Index), MyN, MyXo, MyYo, Ycoord, MyG, MyI, DS, MySP(n).X, Math.PI, P3)
                                    Case supportType.Raker
                                        DrawPlan_Raker(g, MySP(n), P3.Struts(MySP(n).Index), MyN, MyXo, MyYo, Ycoord, MyG, MyI, DS, MySP(n).X, Math.PI, P3)
                                    Case supportType.Slab
                                        MOD_Slabs.DrawPlan_FloorSlab(g, MySP(n), P3.Slabs(MySP(n).Index), MyN, MyXo, MyYo, Ycoord, MyG, MyI, SCLLOAD, MySP(n).X, Math.PI, P3)
                                    Case supportType.FixedSupport
                                        DrawPlan_FixedSupport(g, MySP(n), MyN, MyXo, MyYo, Ycoord, MyG, MyI, MySP(n).X, Math.PI)
                                    Case supportType.Spring
                                        DrawPlan_SpringSupport(g, MySP(n), MyN, MyXo, MyYo, Ycoord, MyG, MyI, DS, MySP(n).X, Math.PI)
                                End Select
                            End If
                        End If
                    Next
                Next
            Else
                'Compute the line along the center of the wall -
                'find the endpoint of the offset center line (along the center of the wall) 
                Dim AA As Double = DS.AngleFromY * Math.PI / 180 + (Math.PI / 2)
                ' AA is the wall angle from Y in radians plus π/2, the direction used below for
                ' stepping supports along the rotated wall.
                Dim InB1, InB2 As Boolean
                Dim InRight1, InRight2 As Boolean
                Dim CenterLineX1, CenterLineY1, CenterLineX2, CenterLineY2 As Double
                Dim CenterLineX3, CenterLineY3, CenterLineX4, CenterLineY4 As Double
                Dim OKtoDraw, OKtoDraw2 As Boolean
                Dim SupportX1, SupportY1, SupportX2 As Double

                ' The returned flag decides whether left-wall supports are drawn at all. The two
                ' output points become the ends of the stepping range for wall 0.
                InB1 = Mod_Math.ArrowBoxIntersect(DS.Staging(0).MyWall.X, DS.Staging(0).MyWall.Y, AA,
                       MyG.Xmin, MyG.Xmax, MyG.Ymax, MyG.Ymin, CenterLineX1, CenterLineY1, InB2, CenterLineX2, CenterLineY2, OKtoDraw)
                ' Right-wall points are computed only when a right wall is in use. Otherwise
                ' InRight1 stays False and wall-1 supports are skipped.
                If DS.UseRightWall And DS.GetNumberOfWalls > 0 Then
                    InRight1 = Mod_Math.ArrowBoxIntersect(DS.Staging(1).MyWall.X, DS.Staging(1).MyWall.Y, AA,
                   MyG.Xmin, MyG.Xmax, MyG.Ymax, MyG.Ymin, CenterLineX3, CenterLineY3, InRight2, CenterLineX4, CenterLineY4, OKtoDraw2)
                End If
                ' Supports are handled from the last to the first, and inactive ones at stage MyN
                ' are skipped before any geometry is computed.
                For n = NoSupports To 0 Step -1
                    If MySP(n).IsActive(MyN) Then
                        If MySP(n).WallIndex = 0 Then
                            If InB1 Then
                                ' Each end of the range is the distance from the wall point to a
                                ' boundary point, measured in spacings. For example, 12 units with
                                ' S 4 gives 3 steps.
                                LoopEnd = Math.Sqrt((CenterLineX2 - DS.Staging(0).MyWall.X) ^ 2 + (CenterLineY2 - DS.Staging(0).MyWall.Y) ^ 2) / MySP(n).S
                                LoopStart = Math.Sqrt((CenterLineX1 - DS.Staging(0).MyWall.X) ^ 2 + (CenterLineY1 - DS.Staging(0).MyWall.Y) ^ 2) / MySP(n).S
                                'Check if the center line is pointing up  or down
                                Dim X As Double = Mod_Math.FindAnglefromX(CenterLineX2, CenterLineY2, DS.Staging(0).MyWall.X, DS.Staging(0).MyWall.Y)
                                ' Distances are always positive, so the sign is restored from the
                                ' direction. An angle outside 0 to π means the point lies on the
                                ' negative side, and the step count is negated.
                                If X >= 0 And X <= Math.PI Then
                                    'pointing up
                                Else
                                    LoopEnd *= -1
                                End If
                                ' The reference for LoopStart's direction test is the wall point
                                ' moved by the wall's W value along AA.
                                SupportX1 = DS.Staging(0).MyWall.X + DS.Staging(0).MyWall.W() * Math.Cos(AA)
                                SupportY1 = DS.Staging(0).MyWall.Y + DS.Staging(0).MyWall.W() * Math.Sin(AA)
                                X = Mod_Math.FindAnglefromX(CenterLineX1, CenterLineY1, SupportX1, SupportY1)
                                If X >= 0 And X <= Math.PI Then
                                    'pointing up
                                Else
                                    LoopStart *= -1
                                End If
                                SupportX1 = DS.Staging(0).MyWall.X + DS.Staging(0).MyWall.W() * Math.Cos(AA)
                                SupportY1 = DS.Staging(0).MyWall.Y + DS.Staging(0).MyWall.W() * Math.Sin(AA)
                            Else
                                Continue For
                            End If
                        ElseIf MySP(n).WallIndex = 1 Then
                            ' The right wall follows the same rules, but both direction tests use
                            ' the wall point itself, and stepping starts from that point.
                            If InRight1 Then
                                LoopEnd = Math.Sqrt((CenterLineX4 - DS.Staging(1).MyWall.X) ^ 2 + (CenterLineY4 - DS.Staging(1).MyWall.Y) ^ 2) / MySP(n).S
                                LoopStart = Math.Sqrt((CenterLineX3 - DS.Staging(1).MyWall.X) ^ 2 + (CenterLineY3 - DS.Staging(1).MyWall.Y) ^ 2) / MySP(n).S
                                'Check if the center line is pointing up  or down
                                Dim X As Double = Mod_Math.FindAnglefromX(CenterLineX4, CenterLineY4, DS.Staging(1).MyWall.X, DS.Staging(1).MyWall.Y)
                                If X >= 0 And X <= Math.PI Then
                                    'pointing up
                                Else
                                    LoopEnd *= -1
                                End If
                                X = Mod_Math.FindAnglefromX(CenterLineX3, CenterLineY3, DS.Staging(1).MyWall.X, DS.Staging(1).MyWall.Y)
                                If X >= 0 And X <= Math.PI Then
                                    'pointing up
                                Else
                                    LoopStart *= -1
                                End If
                                SupportX1 = DS.Staging(1).MyWall.X
                                SupportY1 = DS.Staging(1).MyWall.Y
                            Else
                                Continue For
                            End If
                        End If


                        'Draw supports
                        Dim SupportAngle As Double = DS.AngleFromY * Math.PI / 180 + Math.PI
                        ' The X base is shifted once more by W × sin(AA), using the first
                        ' staging's wall for both walls.
                        SupportX1 += DS.Staging(0).MyWall.W * Math.Sin(AA)
                        ' Min and Max make the loop run upward whatever the signs after the
                        ' direction tests. For example, LoopStart 3 and LoopEnd -2 run from -2 to
                        ' 3.
                        For i = Math.Min(LoopStart, LoopEnd) To Math.Max(LoopEnd, LoopStart)
                            ' Each position is i spacings along AA from the base point. Unlike the
                            ' zero-angle path, positions are not filtered against the view window
                            ' here.
                            SupportX2 = SupportX1 + i * MySP(n).S * Math.Cos(AA)
                            Ycoord = SupportY1 + i * MySP(n).S * Math.Sin(AA)
                            Select Case MySP(n).Type
                                Case supportType.Tieback
                                    MOD_Tiebacks.DrawPlan_Tieback(g, MySP(n), P3.Tiebacks(MySP(n).Index), MyN, MyXo, MyYo, Ycoord, MyG, MyI, SupportX2, SupportAngle)
                                Case supportType.Strut
                                    DrawPlan_Strut(g, MySP(n), P3.Struts(MySP(n).Index), MyN, MyXo, MyYo, Ycoord, MyG, MyI, DS, SupportX2, SupportAngle, P3)

                                Case supportType.Raker
                                    DrawPlan_Raker(g, MySP(n), P3.Struts(MySP(n).Index), MyN, MyXo, MyYo, Ycoord, MyG, MyI, DS, SupportX2, SupportAngle, P3)
                                Case supportType.Slab
                                    MOD_Slabs.DrawPlan_FloorSlab(g, MySP(n), P3.Slabs(MySP(n).Index), MyN, MyXo, MyYo, Ycoord, MyG, MyI, SCLLOAD, SupportX2, SupportAngle, P3)
                                Case supportType.FixedSupport
                                    DrawPlan_FixedSupport(g, MySP(n), MyN, MyXo, MyYo, Ycoord, MyG, MyI, SupportX2, SupportAngle)
                                Case supportType.Spring
                                    DrawPlan_SpringSupport(g, MySP(n), MyN, MyXo, MyYo, Ycoord, MyG, MyI, DS, SupportX2, SupportAngle)
                            End Select
                        Next
                    End If
                Next


            End If


        End Sub
        ''' <summary>
        ''' Draws the fixed-support glyph at one plan position: two flat rectangles either side of a
        ''' small circle, blue outlined and red filled when active, all grey when inactive.
        ''' </summary>
        Public Shared Sub DrawPlan_FixedSupport(ByRef g As Graphics,
                                           ByRef MySP As MOD_Supports.Support,
                                           ByRef MyStage As Integer, ByRef Xo As Integer, ByRef Yo As Integer,
                                           ByRef Ycoord As Double,
                                           ByRef MyG As GraphSetting, ByVal MyI As MODprojectInfo.ProjectInformation,
                                           ByRef Xcoord As Double, ByRef THETArad As Double)

            Dim X1, X2, Y1, Y2, RectW, RectH As Integer
            Dim w As Integer = 8
            Dim w2 As Integer = 18
            Dim h As Integer = 4
            Dim Rpen As Pen = New Pen(Color.DimGray)
            Dim Rbrush As SolidBrush = New SolidBrush(Color.Red)
            Dim Xscale, Yscale As Double
            Dim i, j As Integer
            Xscale = MyG.ScaleX
            Yscale = MyG.ScaleY
            Dim MaxX, MaxY As Double
            Dim X As Double = MySP.X
            If Not THETArad = Math.PI Or Not THETArad = 0 Then
                X = Xcoord
            End If

            ' i and j flip the axes when the view is reversed, and the origin becomes the opposite
            ' limit so the same formula fits both cases.
            If Not MyG.ReverseX Then
                i = 1
                MaxX = MyG.Xmin
            Else
                i = -1
                MaxX = MyG.Xmax
            End If

            If Not MyG.ReverseY Then
                j = 1
                MaxY = MyG.Ymin
            Else
                j = -1
                MaxY = MyG.Ymax
            End If


            Rpen.Width = 1
            ' Model to pixel conversion. For example, Xo 50, Xmin 0, X 10, ScaleX 5 gives 100;
            ' reversed with Xmax 40 it gives 50 + (10 − 40) × −1 × 5 = 200.
            X1 = Xo + (X - MaxX) * i * Xscale
            Y1 = Yo + (Ycoord - MaxY) * j * Yscale
            Rpen.Color = Color.DarkBlue
            ' The empty True branch keeps the blue outline and red fill; only an inactive stage
            ' switches both to grey.
            If MySP.IsActive(MyStage) Then
            Else
                Rpen.Color = Color.DimGray
                Rbrush.Color = Color.DimGray
            End If

            'The West wing
            X2 = X1 - w2 / 2 - w / 2 - 1
            ' The west wing is a 9 by 4 rectangle ending 5 pixels left of centre, which leaves a 1
            ' pixel gap before the 8 pixel circle.
            Y2 = Y1 - h / 2
            RectW = w2 / 2
            RectH = h
            g.FillRectangle(Rbrush, X2, Y2, RectW, RectH)
            g.DrawRectangle(Rpen, X2, Y2, RectW, RectH)

            'The East wing
            X2 = X1 + w / 2 + 1
            ' The east wing mirrors the west wing, starting 5 pixels right of centre.
            Y2 = Y1 - h / 2
            g.FillRectangle(Rbrush, X2, Y2, RectW, RectH)
            g.DrawRectangle(Rpen, X2, Y2, RectW, RectH)

            'The center
            X1 = X1 - w / 2
            ' The circle's bounding box is moved up and left by half its 8 pixel diameter so the
            ' circle is centred on the support point.
            Y1 = Y1 - w / 2
            Rbrush.Color = Color.White
            If MySP.IsActive(MyStage) Then
            Else
                Rpen.Color = Color.DimGray
                Rbrush.Color = Color.DimGray
            End If
            ' The circle is filled white when active, so the wings' red fill does not carry into
            ' the centre.
            g.FillEllipse(Rbrush, X1, Y1, w, w)
            g.DrawEllipse(Rpen, X1, Y1, w, w)
            ' The pen and brush are created in this method and released here, once all shapes are
            ' drawn.
            Rpen.Dispose()
            Rbrush.Dispose()


        End Sub

#End Region
    End Class
End Module
