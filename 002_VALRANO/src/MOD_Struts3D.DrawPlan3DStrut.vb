' Draws strut-type members in plan view on a Graphics surface and fills the strut's DetectPath,
' and its steel connections' paths, with the outlines drawn. DrawPlan_3DStrut gets the member's
' end points from SetStartAndEndNodes, which resolves them against wales and wall perimeters. It
' then picks a colour from stress results and dispatches on the section type to steel, hydraulic,
' timber or concrete drawing routines. After that it adds ratio, length-point and name labels. For
' a generated multiple it repeats this for copies of the strut spaced S apart along both wales,
' while DrawPlan_3DStrut_Temporary draws a single member in a fixed colour from the first node to
' a point the caller supplies.
Imports System.Drawing.Drawing2D
Imports VALRANO.MOD_Draw2DPlan
Imports VALRANO.MOD_DrawDeepEX2D
Imports VALRANO.Mod_Math
Imports VALRANO.MOD_HydraulicStruts
Imports VALRANO.MOD_StrutLengthPoint
Imports VALRANO.MOD_SlopeStabl
Imports VALRANO.MOD_SteelConnectionInstance
Imports VALRANO.MOD_SteelBeams
Imports VALRANO.MODgraphs
Imports VALRANO.MOD_NewDrawingFunctions
Imports VALRANO.MOD_3D_Project
Imports VALRANO.MOD_Supports
Partial Module MOD_Struts3D

    Partial Public Class Strut3DD


        ''' <summary>
        ''' Draws this strut and every repeat of a generated multiple. BETA is overwritten (0, or 90
        ''' for a flat steel beam) and the caller sees the last value set. SP_Index selects the
        ''' section from whichever project list matches StrutSectionType: Struts for steel,
        ''' HydraulicStruts, TimberStrutSections or Slabs.
        ''' </summary>
        Public Sub DrawPlan_3DStrut(ByRef g As Graphics,
                             ByRef NN() As NODE,
                             ByRef MyG As GraphSetting,
                             ByRef MyI As ProjectInformation,
                             ByRef MyHeight As Integer, ByRef MyWidth As Integer,
                             ByRef Xo As Double, ByRef Yo As Double,
                             ByRef SCLP As Double,
                             ByRef SCL As Double,
                             ByRef BETA As Double, ByRef C_Off As Double, ByRef AutoC_off As Boolean,
                             ByRef WLS As List(Of MOD_Wales3D.WaleSegment), ByRef MyN As Integer, ByRef MyDrawResults() As Boolean,
                             ByRef OptDrawBlackWhite As Boolean,
                             ByRef OptShowName As Boolean, ByRef WP As List(Of WallPerimeter), ByRef OptShowSTRsection As Boolean,
                             ByRef P3 As Project3D_Deep)


            ' Any exception, such as an out-of-range index or a connection that cannot be matched,
            ' ends the drawing at that point without a message; whatever was already drawn stays
            ' on g.
            Try
                ' A strut read from a file or copied back by its dialog has no path until the plan's
                ' detection makes one; the members are drawn into it.
                If Me.DetectPath Is Nothing Then Me.DetectPath = New DetectionPath(0, 0, 0, 0)
                With Me
                    Dim inda As Integer = .SP_Index
                    Dim NODE1 As NODE = NN(.N1)
                    Dim NODE2 As NODE = NN(.N2)

                    Dim dN1 As Double = 0
                    Dim dN2 As Double = 0
                    Dim dist1 As Double = 0
                    Dim dist2 As Double = 0
                    ' These running offsets start at the first member's offsets and grow by S for
                    ' each further member of a multiple; they only change anything when that end
                    ' rests on a wale.
                    If .UseWaleN1 Then dist1 = .OFFset1
                    If .UseWaleN2 Then dist2 = .OFFset2
                    Dim AngN1, AngN2 As Double
                    Dim Len1, Len2 As Double
                    Dim i As Integer
                    Dim totalmember As Integer
                    ' The strut whose ends are drawn: this one, then a copy of it at dist1/dist2
                    ' for each further member of a multiple.
                    Dim M As Strut3DD = Me

                    ' Each pass draws one member. The With block still refers to Me, so section
                    ' data, flags and DetectPath come from this strut, while only the end geometry
                    ' comes from M.
                    Do
                        Dim DrawLine1, DrawLine2 As Boolean
                        Dim NODE1ex, NODE2ex As NODE
                        ' With True it fills NODE1, NODE2, the end angles AngN1/AngN2 (in radians,
                        ' as the degree conversions below show) and the DrawLine flags; a set flag
                        ' means that end is drawn with a connection stub instead of a plate.
                        M.SetStartAndEndNodes(NODE1, NODE2, NN, AngN1, AngN2, WP, WLS, True, P3, DrawLine1, DrawLine2)

                        Dim BearingPlateDir2 As Double = MOD_Math.FindAnglefromX(NODE2, NODE1) 'The direction that the bearing plate is attached in respect to the strut
                        If DrawLine1 = True Or DrawLine2 = True Then
                            ' Called again with False, only when a stub is needed, to get the
                            ' alternative end points NODE1ex/NODE2ex from which the connector
                            ' stubs start.
                            M.SetStartAndEndNodes(NODE1ex, NODE2ex, NN, AngN1, AngN2, WP, WLS, False, P3, False, False)
                        End If

                        If .UseWaleN1 Then
                            ' dN1 is the end cut angle in degrees: the end angle plus 180 minus
                            ' the strut's bearing. For example, an end angle of 90° and a bearing
                            ' of 0° give dN1 = 270. When left at 0, the end is drawn square.
                            dN1 = MOD_Math.FindAnglefromX(NODE1, NODE2) * 180 / PI
                            dN1 = AngN1 * 180 / PI + 180 - dN1
                        End If
                        ' Braces always get a cut at the second end; struts get one only when that
                        ' end bears on a wale.
                        Select Case .GENERALTYPE
                            Case 0 'struts

                                If .UseWaleN2 Then
                                    BearingPlateDir2 = MOD_Math.FindAnglefromX(NODE2, NODE1)
                                    dN2 = BearingPlateDir2 * 180 / PI
                                    dN2 = AngN2 * 180 / PI + 180 - dN2

                                End If
                            Case 2 'braces
                                BearingPlateDir2 = MOD_Math.FindAnglefromX(NODE2, NODE1)
                                dN2 = BearingPlateDir2 * 180 / PI
                                dN2 = AngN2 * 180 / PI + 180 - dN2


                        End Select

                        ' Reset on each pass so that 90 from a flat steel section does not carry
                        ' into another member or branch.
                        BETA = 0
                        ' This brush fills the steel branch; the timber branch replaces it, and
                        ' the hydraulic and concrete branches do not use it.
                        Dim colfc As Color = Return_StressCheckColor(MyN, MyDrawResults, OptDrawBlackWhite, P3.Frame3DisCalculated, P3.HydraulicStruts)
                        Dim mybrush As Brush = New SolidBrush(colfc)
                        Dim L_BMElev As SteelBeam

                        Select Case .StrutSectionType
                            Case 0 'beam
                                Pass_Strut_To_Beam(P3.Struts(inda), L_BMElev)
                                ' A flat beam is drawn turned 90 degrees about its axis.
                                If P3.Struts(inda).BM.IsFlat Then BETA = 90
                                If P3.Struts(inda).IsDoubleMember Then

                                    ' A double member is two parallel beams whose axes lie
                                    ' Hspace/2 either side of the centre line NODE1–NODE2.
                                    Dim hsp As Double = P3.Struts(inda).Hspace / 2

                                    Dim termA As Double = AngN1 + 0.5 * PI
                                    Dim termB As Double = AngN2 + 0.5 * PI
                                    Dim BEAr As Double = MOD_Math.FindAnglefromX(NODE1, NODE2)

                                    ' Each end is shifted along AngN + 90°. The part of that shift
                                    ' perpendicular to the strut is its length times |cos(BEAr −
                                    ' AngN)|, so dividing hsp by this cosine keeps each axis
                                    ' exactly hsp from the centre line. For example, hsp 0.5 with
                                    ' the strut 30° off AngN1 gives a shift of 0.5/0.866 ≈ 0.577.
                                    Dim CosTermA As Double = System.Math.Abs(System.Math.Cos(BEAr - AngN1))
                                    Dim CosTermB As Double = System.Math.Abs(System.Math.Cos(BEAr - AngN2))

                                    Dim P1B, P2B As NODE
                                    P1B.X = NODE1.X + hsp * System.Math.Cos(termA) / CosTermA
                                    P1B.Y = NODE1.Y + hsp * System.Math.Sin(termA) / CosTermA

                                    ' The signs are reversed at the second end compared with the
                                    ' first; P1B–P2B and P1D–P2D each form one of the two members.
                                    P2B.X = NODE2.X - hsp * System.Math.Cos(termB) / CosTermB
                                    P2B.Y = NODE2.Y - hsp * System.Math.Sin(termB) / CosTermB

                                    Dim P1D, P2D As NODE
                                    P1D.X = NODE1.X - hsp * System.Math.Cos(termA) / CosTermA
                                    P1D.Y = NODE1.Y - hsp * System.Math.Sin(termA) / CosTermA

                                    P2D.X = NODE2.X + hsp * System.Math.Cos(termB) / CosTermB
                                    P2D.Y = NODE2.Y + hsp * System.Math.Sin(termB) / CosTermB

                                    Dim T_ST As New GraphicsPath
                                    Dim B_ST As New GraphicsPath

                                    ' Each member is drawn into its own path so that both can be
                                    ' merged into the detection path afterwards.
                                    DrawPlan_Beam(g, L_BMElev, Xo, Yo, MyG, SCLP, SCL, P1B, P2B,
                                                            BETA, C_Off, AutoC_off, dN1, dN2, T_ST, mybrush, True)
                                    DrawPlan_Beam(g, L_BMElev, Xo, Yo, MyG, SCLP, SCL, P1D, P2D,
                                                                BETA, C_Off, AutoC_off, dN1, dN2, B_ST, mybrush, True)

                                    ' Reset first so outlines from an earlier draw or pass are
                                    ' dropped; the second path is added unconnected, so the two
                                    ' beams stay separate figures.
                                    .DetectPath.GRP.Reset()
                                    .DetectPath.GRP.AddPath(T_ST, True)
                                    .DetectPath.GRP.AddPath(B_ST, False)


                                    'Draw Bracing and Flanges
                                    If P3.Struts(inda).FlangeIsBraced Then

                                        ' The bracing takes the four member corner points, so it
                                        ' has to come after P1B, P1D, P2B and P2D are computed.
                                        DrawPlan_FlangeBraces(g, P1B, P1D, P2B, P2D, MyG, P3.Struts(inda), SCLP, Xo, Yo, MyI)

                                    End If

                                Else
                                    'LOOK TO SEE IF ITS EMBEDDED

                                    If Not DrawLine1 And Not DrawLine2 Then
                                        Dim GrPth1, GrPth2 As New GraphicsPath
                                        Dim EmbeddedDepth1 As Double
                                        Dim EmbeddedDepth2 As Double
                                        'DrawEmbeddment lines if needed
                                        DrawStartPlate(g, MyG, Xo, Yo, NODE1, AngN1 + PI / 2, EmbeddedDepth1, GrPth1, P3.BearingPlates, P3.GeneralInfo)
                                        ' Both plates are drawn at their end angle plus 90° and
                                        ' hand back a depth (EmbeddedDepth) and the plate outline.
                                        DrawEndPlate(g, MyG, Xo, Yo, NODE2, AngN2 + PI / 2, EmbeddedDepth2, GrPth2, P3.BearingPlates, P3.GeneralInfo)

                                        Dim MID_ANG As Double = MOD_Math.FindAnglefromX(NODE1, NODE2)
                                        ' Where that depth is positive, the node is moved by it
                                        ' before the beam is drawn, so the member ends at the
                                        ' shifted point.
                                        If EmbeddedDepth1 > 0 Then
                                            'we need to draw the supportline and the wale line
                                            MID_ANG = RAD(AngN1 - 90)
                                            NODE1 = MOD_Math.OffSetNodeObj(NODE1, EmbeddedDepth1, MID_ANG, 0)

                                        End If
                                        If EmbeddedDepth2 > 0 Then
                                            'we need to draw the supportline and the wale line
                                            MID_ANG = RAD(AngN2 - 90)
                                            NODE2 = MOD_Math.OffSetNodeObj(NODE2, EmbeddedDepth2, MID_ANG, 0)


                                        End If
                                        ' Drawn straight into the strut's detection path; the
                                        ' plate outlines are appended only for ends with a
                                        ' positive depth.
                                        DrawPlan_Beam(g, L_BMElev, Xo, Yo, MyG, SCLP, SCL, NODE1, NODE2,
                                                      BETA, C_Off, AutoC_off, dN1, dN2, .DetectPath.GRP, mybrush, True)

                                        If EmbeddedDepth1 > 0 Then .DetectPath.GRP.AddPath(GrPth1, False)
                                        If EmbeddedDepth2 > 0 Then .DetectPath.GRP.AddPath(GrPth2, False)

                                    Else
                                        ' Plan length of the member, used to turn the stub length
                                        ' into a fraction of NODE1–NODE2.
                                        Dim dLength As Double = MOD_Math.Node_DistancePlan(NODE1, NODE2)
                                        'we need to create a new grpath to feedb ack to the wales calling 
                                        ' NOTE IN THIS CASE ONLY DETECTPATH IS USED
                                        .DetectPath.GRP = New GraphicsPath

                                        If DrawLine1 Then
                                            'Connection 1
                                            Dim CONNECTION1 = MOD_SteelConnectionInstance.SteelConnectionInstance.ReturnMatch(P3.SteelConnections, .Tag, WLS(.WL1_Index).Tag)
                                            ' The connection is found by pairing the strut's Tag
                                            ' with the first wale's Tag; the stub gets its own
                                            ' stress colour, derived from the strut colour.
                                            Dim StubcolBr As SolidBrush = CONNECTION1.ReturnStubStressColor(colfc, MyN, MyDrawResults, P3.Frame3DisCalculated)
                                            Dim StubEnd1 As NODE

                                            ' For ConnectionBeamType 3 the stub end is the strut
                                            ' end itself. Otherwise the stub end lies
                                            ' Stub_L·ConvDX from NODE1 toward NODE2; for example,
                                            ' NODE1 (0,0), NODE2 (10,0), Stub_L 2 and ConvDX 1
                                            ' give (2,0).
                                            If CONNECTION1.ConnectionBeamType = 3 Then
                                                StubEnd1.X = NODE1.X 'C4
                                                StubEnd1.Y = NODE1.Y 'C4
                                            Else
                                                StubEnd1.X = NODE1.X + CONNECTION1.Stub_L * MyI.ConvDX / dLength * (NODE2.X - NODE1.X) 'C4
                                                StubEnd1.Y = NODE1.Y + CONNECTION1.Stub_L * MyI.ConvDX / dLength * (NODE2.Y - NODE1.Y)
                                            End If


                                            ' Each connection gets a fresh path, so its stub and
                                            ' cover plate are kept apart from the strut's outline.
                                            CONNECTION1.DetectPath.GRP = New GraphicsPath
                                            ' The stub runs from the alternative end NODE1ex to
                                            ' the stub end, always turned 90, with end cut dN1 at
                                            ' its start and a square far end.
                                            DrawPlan_Beam(g, CONNECTION1.ConnectorBeam, Xo, Yo, MyG, SCLP, SCL, NODE1ex, StubEnd1, 90,
                                                C_Off, AutoC_off, dN1, 0, CONNECTION1.DetectPath.GRP, StubcolBr, False)
                                            'plate two here onnection 1
                                            If CONNECTION1.ConnectionBeamType = 3 Then
                                                ' Type 3 connections also show a cover plate looked
                                                ' up by tag; if no plate matches, nothing more is
                                                ' drawn for it.
                                                Dim MyPlateA As BearingPlate = BearingPlate.ReturnPlateBasedOnTag(P3.BearingPlates, CONNECTION1.CoverPlateTag)
                                                If MyPlateA IsNot Nothing Then

                                                    Dim GpNth As New GraphicsPath
                                                    MyPlateA.DrawPlan(g, StubEnd1, MyG, Xo, Yo, MyI, BearingPlateDir2 + PI / 2, StubcolBr.Color, GpNth)

                                                    CONNECTION1.DetectPath.GRP.AddPath(GpNth, False)
                                                End If


                                            End If

                                            ' Once the stub carries the end cut, the strut's own
                                            ' end is drawn square.
                                            dN1 = 0
                                        End If
                                        If DrawLine2 Then
                                            'Connection 2
                                            Dim CONNECTION2 = MOD_SteelConnectionInstance.SteelConnectionInstance.ReturnMatch(P3.SteelConnections, .Tag, WLS(.WL2_Index).Tag)
                                            ' Same steps as the first end, matched against the
                                            ' second wale's Tag.
                                            Dim StubcolBr As SolidBrush = CONNECTION2.ReturnStubStressColor(colfc, MyN, MyDrawResults, P3.Frame3DisCalculated)
                                            Dim StubEnd2 As NODE

                                            If CONNECTION2.ConnectionBeamType = 3 Then
                                                StubEnd2.X = NODE2.X 'C4
                                                StubEnd2.Y = NODE2.Y 'C4
                                            Else
                                                ' Same as the first end, measured from NODE2 toward
                                                ' NODE1.
                                                StubEnd2.X = NODE2.X + CONNECTION2.Stub_L * MyI.ConvDX / dLength * (NODE1.X - NODE2.X) 'C4
                                                StubEnd2.Y = NODE2.Y + CONNECTION2.Stub_L * MyI.ConvDX / dLength * (NODE1.Y - NODE2.Y)
                                            End If
                                            CONNECTION2.DetectPath.GRP = New GraphicsPath
                                            DrawPlan_Beam(g, CONNECTION2.ConnectorBeam, Xo, Yo, MyG, SCLP, SCL, NODE2ex, StubEnd2, 90,
                                                C_Off, AutoC_off, dN2, 0, CONNECTION2.DetectPath.GRP, StubcolBr, False)

                                            If CONNECTION2.ConnectionBeamType = 3 Then
                                                'plate two here
                                                Dim MyPlateA As BearingPlate = BearingPlate.ReturnPlateBasedOnTag(P3.BearingPlates, CONNECTION2.CoverPlateTag)
                                                If MyPlateA IsNot Nothing Then

                                                    Dim GpNth As New GraphicsPath
                                                    ' This plate is turned the opposite way (−PI/2) from
                                                    ' the first end's plate, as both take their
                                                    ' direction from BearingPlateDir2.
                                                    MyPlateA.DrawPlan(g, StubEnd2, MyG, Xo, Yo, MyI, BearingPlateDir2 - PI / 2, StubcolBr.Color, GpNth)

                                                    CONNECTION2.DetectPath.GRP.AddPath(GpNth, False)
                                                End If
                                            End If
                                            dN2 = 0
                                        End If
                                        ' The strut is drawn between its own end nodes after the
                                        ' stubs, with the cut cleared at any end that has a stub.
                                        DrawPlan_Beam(g, L_BMElev, Xo, Yo, MyG, SCLP, SCL, NODE1, NODE2,
                                                                   BETA, C_Off, AutoC_off, dN1, dN2, .DetectPath.GRP, mybrush, False)

                                    End If


                                End If

                            Case 1 'hydraulic

                                ' Hydraulic struts take their colour from their main section.
                                ' Black-and-white mode turns it white, and when results are
                                ' calculated and MyDrawResults(25) is set, the stress colour
                                ' overrides both.
                                colfc = P3.HydraulicStruts(.SP_Index).MainStrutSection.MyColor
                                If OptDrawBlackWhite Then colfc = Color.White
                                If P3.Frame3DisCalculated And MyDrawResults(25) Then colfc = Return_StressCheckColor(MyN, MyDrawResults, OptDrawBlackWhite, P3.Frame3DisCalculated, P3.HydraulicStruts)

                                ' Drawing is handed to the hydraulic strut, which receives the end
                                ' points, end angles and this strut, and writes into DetectPath.
                                P3.HydraulicStruts(.SP_Index).DrawStrut2D_PLAN(g, NODE1.X, NODE1.Y, NODE2.X, NODE2.Y, True, AngN1, AngN2, Xo, Yo, MyG, MyI, colfc, .DetectPath.GRP, Me)

                            Case 2 'timber
                                ' Timber uses a fixed colour with the same overrides as the
                                ' hydraulic case.
                                colfc = Color.BurlyWood
                                If OptDrawBlackWhite Then colfc = Color.White
                                If P3.Frame3DisCalculated And MyDrawResults(25) Then colfc = Return_StressCheckColor(MyN, MyDrawResults, OptDrawBlackWhite, P3.Frame3DisCalculated, P3.HydraulicStruts)
                                ' The earlier brush is released and replaced so the timber member
                                ' is filled with the colour just chosen.
                                mybrush.Dispose()
                                mybrush = New SolidBrush(colfc)
                                BETA = 0
                                ' The timber section is drawn as a type 2 beam, with only depth
                                ' and width taken from the timber section.
                                L_BMElev.D = P3.TimberStrutSections(inda).D
                                L_BMElev.bf = P3.TimberStrutSections(inda).b
                                L_BMElev.Type = 2


                                DrawPlan_Beam(g, L_BMElev, Xo, Yo, MyG, SCLP, SCL, NODE1, NODE2,
                                              BETA, C_Off, AutoC_off, dN1, dN2, .DetectPath.GRP, mybrush, True)


                            Case 3
                                BETA = 0
                                ' Concrete members are drawn from the matching slab entry in light
                                ' grey, with no stress colouring.
                                DrawPlan_ConcreteBeam(g, P3.Slabs(inda), Xo, Yo, MyG, SCLP, SCL, NODE1, NODE2,
                                            BETA, C_Off, AutoC_off, dN1, dN2, .DetectPath.GRP, Brushes.LightGray)


                        End Select
                        ' Released here for every section type; when the timber branch runs, its
                        ' replacement brush is the one released.
                        mybrush.Dispose()
                        ' The ratio label is shown only when results exist, min/max display is on
                        ' and result option 25 is selected.
                        If P3.Frame3DisCalculated And Show_MinMax = True Then
                            If MyDrawResults(25) = True Then

                                Dim Xt As Integer, Yt As Integer


                                Dim XC1 As Double = 0.5 * (NODE1.X + NODE2.X)
                                Dim XC2 As Double = 0.5 * (NODE2.Y + NODE1.Y)

                                ' Converts the plan midpoint to screen coordinates: X is measured
                                ' from Xmin and Y from Ymax, so screen Y runs downward.
                                Xt = Xo + (XC1 - MyG.Xmin) * MyG.ScaleX
                                Yt = Yo + (MyG.Ymax - XC2) * MyG.ScaleY

                                Dim TXT As String = "RAT= " & System.Math.Round(.MySupport.StressCheck(MyN), 3)
                                ' a is the bearing from the second node to the first.
                                Dim a As Double = MOD_Math.FindAnglefromX(NODE2.X, NODE2.Y, NODE1.X, NODE1.Y)
                                Dim TW As Double = g.MeasureString(TXT, myfontLarge).Width
                                Dim TH As Double = g.MeasureString(TXT, myfontLarge).Height
                                ' Unless cos(a) rounds to 0 at two places (the strut is nearly
                                ' vertical), the angle is mirrored for the downward screen Y. It
                                ' is then turned by π when it would point left, so the text never
                                ' reads upside down; for example, 135° becomes 225° and then 45°.
                                If System.Math.Round(System.Math.Cos(a), 2) <> 0 Then
                                    a = 2 * PI - a
                                    If System.Math.Cos(a) < 0 Then
                                        a += -PI
                                    End If
                                    ' Moves the text origin back by half its width along the strut
                                    ' and half its height across it, which centres the text on the
                                    ' midpoint.
                                    Xt += (-TW) * System.Math.Cos(a) * 0.5 - TH * System.Math.Sin(a) * 0.5
                                    Yt += (-TW) * System.Math.Sin(a) * 0.5 - TH * System.Math.Cos(a) * 0.5
                                    ' The ratio is pushed three more text heights along the strut,
                                    ' clear of the name label, which uses the same centring
                                    ' without this shift.
                                    Xt += -3 * TH * System.Math.Cos(a)
                                    Yt += -3 * TH * System.Math.Sin(a)
                                    a *= 180 / PI

                                Else
                                    ' A nearly vertical strut keeps its angle and is centred only
                                    ' along its length.
                                    Xt += -TW * System.Math.Cos(a) * 0.5
                                    Yt += -TW * System.Math.Sin(a) * 0.5
                                    a *= 180 / PI

                                End If

                                RotateString(g, TXT, a, Xt, Yt, myfontLarge)
                            End If
                        End If

                        ' Each length point is drawn along the NODE1-to-NODE2 bearing with its own
                        ' pen, which is released after use.
                        If .LengthPTS.Count > 0 Then

                            For ii As Integer = 0 To .LengthPTS.Count - 1
                                Dim ANG_st As Double = MOD_Math.FindAnglefromX(NODE1, NODE2)

                                Dim LengthPen As New Pen(Color.DarkGreen, 3)

                                .LengthPTS(ii).DrawPlan(g, SCLP, MyG, ANG_st, LengthPen, 10, Xo, Yo)
                                LengthPen.Dispose()

                            Next
                        End If


                        ' Names are shown only when SmallThrsh plan units span more than 15
                        ' pixels, which means ScaleX above 5 normally and above 1.5 when
                        ' UnitSystem is 1.
                        Dim SmallThrsh As Double = 3
                        If P3.GeneralInfo.UnitSystem = 1 Then SmallThrsh = 10

                        If MyG.ScaleX * SmallThrsh > 15 Then
                            If OptShowName = True Then

                                Dim Xt As Integer, Yt As Integer


                                Dim XC1 As Double = 0.5 * (NODE1.X + NODE2.X)
                                Dim XC2 As Double = 0.5 * (NODE2.Y + NODE1.Y)

                                Xt = Xo + (XC1 - MyG.Xmin) * MyG.ScaleX
                                Yt = Yo + (MyG.Ymax - XC2) * MyG.ScaleY

                                Dim TXT As String = .Name
                                Dim a As Double = MOD_Math.FindAnglefromX(NODE2.X, NODE2.Y, NODE1.X, NODE1.Y)
                                Dim TW As Double = g.MeasureString(TXT, myfontLarge).Width
                                Dim TH As Double = g.MeasureString(TXT, myfontLarge).Height
                                If System.Math.Round(System.Math.Cos(a), 2) <> 0 Then
                                    a = 2 * PI - a
                                    If System.Math.Cos(a) < 0 Then
                                        a += -PI
                                    End If
                                    Xt += (-TW) * System.Math.Cos(a) * 0.5 - TH * System.Math.Sin(a) * 0.5
                                    Yt += (-TW) * System.Math.Sin(a) * 0.5 - TH * System.Math.Cos(a) * 0.5

                                    a *= 180 / PI

                                Else
                                    Xt += -TW * System.Math.Cos(a) * 0.5
                                    Yt += -TW * System.Math.Sin(a) * 0.5
                                    a *= 180 / PI

                                End If

                                ' The section description is appended after the offsets were
                                ' measured from the name alone.
                                If OptShowSTRsection = True Then
                                    TXT = TXT & ": " & ReturnQuickDescription(P3)
                                End If
                                RotateString(g, TXT, a, Xt, Yt, myfontLarge)
                            End If

                        End If

                        ' Only a generated multiple with both ends on wales repeats; otherwise a
                        ' single member is drawn.
                        If Not (.GenMultiple And .UseWaleN1 And .UseWaleN2) Then Exit Do

                        ' The members repeat every S along both wales as far as both reach.
                        Len1 = WLS(.WL1_Index).ReturnLength(NN, P3.NODES_VAR, WP)
                        Len2 = WLS(.WL2_Index).ReturnLength(NN, P3.NODES_VAR, WP)
                        ' On each wale the count is how many whole steps of S fit in the length
                        ' left after the offset, and the smaller count wins. For example, Len1 20,
                        ' OFFset1 2 and S 5 give 3, while Len2 18 and OFFset2 1 also give 3, so 4
                        ' members sit at wale-1 offsets 2, 7, 12 and 17. S must be positive for
                        ' the count to be finite.
                        totalmember = Int((Len1 - .OFFset1) / .S)
                        totalmember = Math.Min(totalmember, Int((Len2 - .OFFset2) / .S))
                        totalmember += 1
                        ' i counts the members drawn so far; if the count comes out zero or
                        ' negative, the loop still ends after the first member.
                        i += 1
                        If i >= totalmember Then Exit Do
                        dist1 += .S
                        dist2 += .S
                        ' Each further member is a fresh copy of this strut with only its offsets
                        ' advanced, so the next pass's SetStartAndEndNodes places it further along
                        ' the wales.
                        M = New Strut3DD
                        CopyTo(M, True)
                        M.OFFset1 = dist1
                        M.OFFset2 = dist2

                    Loop
                End With

            Catch myerror As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Draws one member from the first node to NN2, with no labels, multiples, connection stubs
        ''' or stress colours.
        ''' </summary>
        Public Sub DrawPlan_3DStrut_Temporary(ByRef g As Graphics,
                             ByRef NN() As NODE,
                             ByRef MyG As GraphSetting,
                             ByRef MyI As ProjectInformation,
                             ByRef Xo As Double, ByRef Yo As Double,
                             ByRef SCLP As Double,
                             ByRef SCL As Double,
                             ByRef BETA As Double, ByRef C_Off As Double, ByRef AutoC_off As Boolean,
                              ByRef WLS As List(Of MOD_Wales3D.WaleSegment), ByRef NN2 As NODE,
                             ByRef P3 As Project3D_Deep)


            Try
                With Me
                    Dim inda As Integer = .SP_Index
                    Dim NODE1 As NODE = NN(.N1)

                    Dim dN1 As Double = 0
                    Dim dN2 As Double = 0
                    Dim dist1 As Double = 0
                    Dim dist2 As Double = 0

                    Dim AngN1, AngN2 As Double
                    Dim NODE2 As NODE
                    ' Called with False, the same form used for the stub ends in DrawPlan_3DStrut;
                    ' only the second node is wanted here.
                    SetStartAndEndNodes(NODE1, NODE2, NN, AngN1, AngN2, P3.WallPerimeters, WLS, False, P3, False, False)
                    'THE ONE WE NEED IS NODE 2 (TEMPORARY)

                    Copy_Node3D(NN2, NODE2)

                    ' Only the first end gets a cut angle; the end at NN2 stays square because dN2
                    ' stays 0.
                    If .UseWaleN1 Then
                        dN1 = MOD_Math.FindAnglefromX(NODE1, NN2) * 180 / PI
                        dN1 = AngN1 * 180 / PI + 180 - dN1
                    End If

                    ' Created before either branch, since both draw into it.
                    If .DetectPath Is Nothing Then .DetectPath = New DetectionPath(0, 0, 0, 0)
                    ' The choice here is only between steel and concrete, made by IsConcrete
                    ' rather than StrutSectionType.
                    Select Case .IsConcrete

                        Case False
                            'STEEL "BEAM ELEVATION"
                            Dim L_Beam As SteelBeam
                            Pass_Strut_To_Beam(P3.Struts(inda), L_Beam)
                            ' Unlike the main drawing, the steel member takes the section's own
                            ' Rotation as BETA and is filled crimson.
                            BETA = P3.Struts(inda).BM.Rotation
                            DrawPlan_Beam(g, L_Beam, Xo, Yo, MyG, SCLP, SCL, NODE1, NN2, BETA, C_Off, AutoC_off, dN1, dN2, .DetectPath.GRP, Brushes.Crimson, True)

                        Case True
                            BETA = 0
                            ' Concrete uses the matching slab entry in light grey, as in the main
                            ' drawing.
                            DrawPlan_ConcreteBeam(g, P3.Slabs(inda), Xo, Yo, MyG, SCLP, SCL, NODE1, NN2, BETA, C_Off, AutoC_off, dN1, dN2, .DetectPath.GRP, Brushes.LightGray)

                    End Select
                End With

            Catch myerror As Exception

            End Try

        End Sub
    End Class

End Module
