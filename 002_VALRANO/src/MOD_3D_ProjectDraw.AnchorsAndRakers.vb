' Draws anchors and rakers in plan view onto a GDI+ surface. DrawPlan_3DAnchors goes through the
' 3D anchor list and keeps only anchors that are active at the stage and, unless every anchor is
' shown, that sit near the lowest elevation. For each kept anchor it draws one of three things:
' tendons between two perimeters, repeated copies along a wale or along perimeter segments, or a
' single anchor. DrawPlan_Raker draws a raker's member or members in plan and then a line for it
' with unbraced-length marks and a prestress label. DrawPlan_StrutFlangeBracesDoubleStrut draws
' the zigzag lacing between the two members of a double raker.
Option Strict Off
Option Explicit On
Imports VALRANO.Mod_Math
Imports VALRANO.MOD_DesignSectionClass

Partial Module MOD_3D_ProjectDraw

    Partial Public Class ProjectPlanDraw

        ''' <summary>
        ''' Draws every anchor in MySP for stage MyN. Each anchor has its own Try, so an exception
        ''' skips only that anchor, and the outer Try hides any failure in the loop itself. Nothing
        ''' is returned; the only effect is drawing on g.
        ''' </summary>
        Public Shared Sub DrawPlan_3DAnchors(ByRef g As System.Drawing.Graphics, ByRef MyN As Integer, ByRef MySP As List(Of MOD_Anchors3D.Anchor3D), ByRef MyTBS() As MOD_Tiebacks.Tieback, ByRef DS() As MOD_DesignSectionClass.DesignSection, ByRef WP As List(Of MOD_WallPerimeters.WallPerimeter), ByRef WS As List(Of MOD_Wales3D.WaleSegment), ByVal NN() As MOD_Draw2DPlan.NODE, ByRef MyStage As Integer, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyG As MODgraphs.GraphSetting, ByVal MyI As MODprojectInfo.ProjectInformation, ByRef NV() As MOD_Draw2DPlan.NODE_VAR, ByRef MyDrawResults() As Boolean, ByRef OptShowAll As Boolean, ByRef Zlowest As Double, ByRef P3 As MOD_3D_Project.Project3D_Deep)



            Dim i, j, Ntb, MyDS, myWP, n1, n2, Nstart, Nmax2, NtbIndex As Integer, ND1, ND2, ND3, ND4 As MOD_Draw2DPlan.NODE
            Dim Draw_OK As Boolean

            ' ZTOL is the elevation band used to match an anchor's start Z to Zlowest. Unit system
            ' 1 widens it from 1.5 to 5.
            Dim DX1, DX2, Spacing As Double, ZTOL As Double = 1.5
            If (P3.GeneralInfo.UnitSystem = 1) Then ZTOL = 5

            Dim Xpath1(), Ypath1(), Zpath1(), Xpath2(), Ypath2(), Zpath2(), Xproj1(), Yproj1(), zWale1(), DX(), Xproj2(), Yproj2() As Double, BR As MOD_Concrete.Rebar

            Try

                Dim myN2 As Integer = MySP.Count - 1

                For i = 0 To myN2

                    If MySP(i).Name = "A100" Then
                        i = i
                    End If

                    Draw_OK = True

                    ' This result replaces the True set just above, so activity at stage MyN alone
                    ' decides whether the anchor is drawn.
                    Draw_OK = MySP(i).SupportIsActive(MyN, WP, WS, DS)
                    If Draw_OK = False Then Continue For 'The support is not installed at stage MyN, should not be drawn

                    ' With OptShowAll off, only anchors whose start elevation is within ZTOL of
                    ' Zlowest are drawn. VAL_IsWithinTolerance makes that comparison.
                    If OptShowAll = False Then
                        If VAL_IsWithinTolerance(MySP(i).X_START.Z, Zlowest, ZTOL) = True Then
                            Draw_OK = True
                        Else
                            Continue For
                        End If
                    End If

                    Try

                        Dim zWale2() As Double

                        If MySP(i).UseWale1() = True And MySP(i).UseWale2() = True And MySP(i).AutoGEN = True Then

                            If MySP(i).WS_Index1 = MySP(i).WS_Index2 Then
                            ElseIf WS(MySP(i).WS_Index1).UseWallSegment = False Or WS(MySP(i).WS_Index2).UseWallSegment = False Then
                            ElseIf WP(WS(MySP(i).WS_Index1).WP_Index).UsePerimeterOnly = False Or WP(WS(MySP(i).WS_Index2).WP_Index).UsePerimeterOnly = False Then
                            ElseIf WP(WS(MySP(i).WS_Index1).WP_Index).PER_Index = WP(WS(MySP(i).WS_Index2).WP_Index).PER_Index Then
                            Else

                                ' Each perimeter is turned into point paths for stage MyN. The
                                ' points are written into the ByRef Xpath, Ypath and Zpath arrays.
                                MOD_Draw2DPlan.PassPerimeter3D_ToPoints(MyN, P3.Perimeters3D(WP(WS(MySP(i).WS_Index1).WP_Index).PER_Index), NN, NV, Xpath1, Ypath1, Zpath1)
                                MOD_Draw2DPlan.PassPerimeter3D_ToPoints(MyN, P3.Perimeters3D(WP(WS(MySP(i).WS_Index2).WP_Index).PER_Index), NN, NV, Xpath2, Ypath2, Zpath2)

                                myWP = WS(MySP(i).WS_Index1).WP_Index
                                MyDS = WP(myWP).DS_Index
                                Ntb = WS(MySP(i).WS_Index1).SP_Index
                                ' The bar diameter is the strand diameter times the number of
                                ' strands, so 4 strands of 15 give a drawn diameter of 60.
                                BR.D = P3.Tiebacks(MySP(i).TB_Index).Dstrand * P3.Tiebacks(MySP(i).TB_Index).Nstrands
                                ' If looking up the design section or its support throws, for
                                ' example because SP_Index is out of range, the spacing falls back
                                ' to 1 so the tendons can still be placed.
                                Try
                                    Spacing = DS(MyDS).Supports(Ntb).S
                                Catch ex As Exception
                                    Spacing = 1
                                End Try

                                n1 = Xpath1.GetUpperBound(0)
                                n2 = Ypath1.GetUpperBound(0)

                                ' Both paths are sampled with the same Spacing, each starting from
                                ' its own offset. The final flag differs between the two calls. DX
                                ' is shared, so only what the second call writes remains in it.
                                Find_PathIntervalPoints(Xpath1, Ypath1, MySP(i).Xoff1, Spacing, Xproj1, Yproj1, DX, False)
                                Find_PathIntervalPoints(Xpath2, Ypath2, MySP(i).Xoff2, Spacing, Xproj2, Yproj2, DX, True)

                                ReDim zWale1(Xproj1.GetUpperBound(0))
                                ReDim zWale2(Xproj2.GetUpperBound(0))

                                ' Points are paired by index, so the shorter list sets the number
                                ' of tendons. For example, 7 points on one path and 5 on the other
                                ' give j = 0 to 4, which is 5 tendons.
                                Dim mymin0 As Integer = Math.Min(Xproj1.GetUpperBound(0), Xproj2.GetUpperBound(0))

                                For j = 0 To mymin0

                                    zWale1(j) = WS(MySP(i).WS_Index1).Z
                                    zWale2(j) = WS(MySP(i).WS_Index2).Z

                                    ' Each tendon is a straight reinforcement line from point j on
                                    ' the first path to point j on the second.
                                    MOD_RT_WALL.Draw_Reinforcement(g, MyG, BR, Xproj1(j), Xproj2(j), Yproj1(j), Yproj2(j), 0, 0, 0, Xo, Yo, MyI.UnitSystem, MyI)


                                Next

                                ' Skips the single-wale and single-anchor drawing for this anchor,
                                ' because its tendons are already drawn.
                                Continue For

                            End If
                        End If

                        If MySP(i).UseWale1() = True And MySP(i).AutoGEN = True Then

                            ' When the wale is not on a wall segment, its ends are the fixed nodes
                            ' NN(N1) and NN(N2).
                            If WS(MySP(i).WS_Index1).UseWallSegment = False Then

                                n1 = WS(MySP(i).WS_Index1).N1
                                n2 = WS(MySP(i).WS_Index1).N2
                                ' DX1 is the plan length of the wale minus the start offset Xoff1,
                                ' which is the length left for copies.
                                DX1 = Math.Sqrt((NN(n2).X - NN(n1).X) ^ 2 + (NN(n2).Y - NN(n1).Y) ^ 2) - MySP(i).Xoff1

                                myWP = WS(MySP(i).WS_Index1).WP_Index
                                MyDS = WP(myWP).DS_Index
                                Ntb = WS(MySP(i).WS_Index1).SP_Index
                                ' Only support type 0 is repeated at spacing. Every other type,
                                ' and a negative support index, draws copy 0 alone.
                                If Ntb >= 0 AndAlso DS(MyDS).Supports(Ntb).Type = 0 Then


                                    Spacing = DS(MyDS).Supports(Ntb).S
                                    Nstart = 0

                                    ' MyDS is reused here as the last copy index. CInt rounds to
                                    ' the nearest whole number, so DX1 = 11 and Spacing = 3 give
                                    ' 3.67, which rounds to 4. Because 4 × 3 = 12 ≥ 11, the next
                                    ' line lowers it to 3, which keeps j × Spacing below DX1.
                                    MyDS = CInt(DX1 / Spacing) 'DO NOT COMMENT! - >We want to make sure that the tendons don't stick to much inside the excavation !

                                    If MyDS * Spacing >= DX1 Then MyDS = MyDS - 1

                                    ' When the anchor also uses a second node and wale, the copy
                                    ' count is capped by that wale's length. DX2 = 8 with Spacing
                                    ' 3 gives CInt(1.67) = 2, and the smaller of the two counts is
                                    ' kept.
                                    If MySP(i).UseNode2() = True And MySP(i).UseWale2() = True Then

                                        n1 = WS(MySP(i).WS_Index2).N1
                                        n2 = WS(MySP(i).WS_Index2).N2
                                        DX2 = Math.Sqrt((NN(n2).X - NN(n1).X) ^ 2 + (NN(n2).Y - NN(n1).Y) ^ 2) - MySP(i).Xoff2

                                        Nmax2 = CInt(DX2 / Spacing - 1)
                                        MyDS = Math.Min(MyDS, Nmax2)


                                    End If
                                Else
                                    ' For non-type-0 supports the spacing is still read when a
                                    ' support index exists, but MyDS = 0 means only copy 0 is
                                    ' drawn.
                                    If Ntb >= 0 Then Spacing = DS(MyDS).Supports(Ntb).S
                                    Nstart = 0

                                    MyDS = 0
                                End If
                                ' Clamping to zero ensures copy 0 is still drawn when the usable
                                ' length is shorter than one spacing or is negative.
                                Nstart = Math.Max(Nstart, 0)
                                MyDS = Math.Max(MyDS, 0)
                                NtbIndex = MySP(i).TB_Index

                                ' The stage number is capped at the last index of the anchor's
                                ' IsActive array before it is passed to DrawPlan.
                                Dim myNumActive As Integer = Math.Min(MyN, MySP(i).IsActive.GetUpperBound(0))

                                ' Each copy index j goes to the anchor's own DrawPlan, which
                                ' positions and draws that copy.
                                For j = Nstart To MyDS

                                    MySP(i).DrawPlan(g, MyTBS, DS, NN, j, WS, MyN, Xo, Yo, MyG, MyI, myNumActive, MyDrawResults, WP, P3)
                                Next
                            Else

                                ' On a wall segment, the anchor is repeated on each segment of the
                                ' wale's perimeter, with the count worked out again per segment.
                                ' An exception stops the remaining segments for this anchor only.
                                Try

                                    Dim Ns, WPseg, Nx, Nseg As Integer

                                    Ns = MySP(i).WS_Index1
                                    WPseg = WS(Ns).WP_Index

                                    Nx = WP(WPseg).SEGS.Count - 1

                                    For Nseg = 0 To Nx

                                        n1 = WP(WPseg).SEGS(Nseg).N1
                                        n2 = WP(WPseg).SEGS(Nseg).N2

                                        ' A segment end comes from NN unless it is flagged as
                                        ' variable. In that case X and Y come from NV and Z is the
                                        ' wale's elevation.
                                        If WP(WPseg).SEGS(Nseg).IsVar1 = False Then
                                            ND1 = NN(n1)
                                        Else
                                            ND1.X = NV(n1).X
                                            ND1.Y = NV(n1).Y
                                            ND1.Z = WS(Ns).Z
                                        End If

                                        If WP(WPseg).SEGS(Nseg).IsVar2 = False Then
                                            ND2 = NN(n2)
                                        Else
                                            ND2.X = NV(n2).X
                                            ND2.Y = NV(n2).Y
                                            ND2.Z = WS(Ns).Z
                                        End If

                                        ' DX1 here is the length of this one segment minus Xoff1,
                                        ' so each segment gets its own copy count.
                                        DX1 = Math.Sqrt((ND2.X - ND1.X) ^ 2 + (ND2.Y - ND1.Y) ^ 2) - MySP(i).Xoff1

                                        myWP = WS(Ns).WP_Index
                                        MyDS = WP(myWP).DS_Index
                                        Ntb = WS(Ns).SP_Index
                                        If Ntb >= 0 AndAlso DS(MyDS).Supports(Ntb).Type = 0 Then

                                            Spacing = DS(MyDS).Supports(Ntb).S
                                            Nstart = 0
                                            MyDS = CInt(DX1 / Spacing)
                                            If MyDS * Spacing >= DX1 Then MyDS = MyDS - 1

                                            If MySP(i).UseNode2() = True And MySP(i).UseWale2() = True Then

                                                n1 = WS(MySP(i).WS_Index2).N1
                                                n2 = WS(MySP(i).WS_Index2).N2
                                                ' The ends of the second wale are found the same
                                                ' way, using its own IsVar flags, before its length
                                                ' limits the count.
                                                If WS(MySP(i).WS_Index2).IsVar1 = False Then
                                                    ND3 = NN(n1)
                                                Else
                                                    ND3.X = NV(n1).X
                                                    ND3.Y = NV(n1).Y
                                                    ND3.Z = WS(MySP(i).WS_Index2).Z
                                                End If

                                                If WS(MySP(i).WS_Index2).IsVar2 = False Then
                                                    ND4 = NN(n2)
                                                Else
                                                    ND4.X = NV(n2).X
                                                    ND4.Y = NV(n2).Y
                                                    ND4.Z = WS(MySP(i).WS_Index2).Z
                                                End If

                                                DX2 = Math.Sqrt((ND4.X - ND3.X) ^ 2 + (ND4.Y - ND3.Y) ^ 2) - MySP(i).Xoff2

                                                Nmax2 = CInt(DX2 / Spacing - 1)
                                                MyDS = Math.Min(MyDS, Nmax2)

                                            End If
                                        Else
                                            If Ntb >= 0 Then Spacing = DS(MyDS).Supports(Ntb).S
                                            Nstart = 0
                                            MyDS = 0
                                        End If
                                        Nstart = Math.Max(Nstart, 0)
                                        MyDS = Math.Max(MyDS, 0)

                                        NtbIndex = MySP(i).TB_Index

                                        For j = Nstart To MyDS


                                            ' DrawPlan_Single receives this segment's resolved
                                            ' ends ND1 and ND2 directly, rather than reading node
                                            ' arrays.
                                            MySP(i).DrawPlan_Single(g, MyTBS, DS, ND1, ND2, j, WS, MyN, Xo, Yo, MyG, MyI, P3)


                                        Next


                                    Next

                                Catch ex As Exception

                                End Try


                            End If
                        Else

                            Dim myNumActive As Integer = Math.Min(MyN, MySP(i).IsActive.GetUpperBound(0))

                            MySP(i).DrawPlan(g, MyTBS, DS, NN, 0, WS, MyN, Xo, Yo, MyG, MyI, myNumActive, MyDrawResults, WP, P3)

                        End If

                    Catch ex As Exception

                    End Try


                Next

            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' Draws zigzag lacing between two parallel members, from NN1A to NN1B and from NN2A
        ''' onward. It returns at once unless the strut is a double member with braced flanges.
        ''' </summary>
        Public Shared Sub DrawPlan_StrutFlangeBracesDoubleStrut(ByRef g As System.Drawing.Graphics, ByRef ST As MOD_Struts.Strut, _
                   ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As MODgraphs.GraphSetting, ByRef SCLP As Double, ByRef SCL As Double, _
                       ByRef NN1A As MOD_Draw2DPlan.NODE, ByRef NN1B As MOD_Draw2DPlan.NODE, ByRef NN2A As MOD_Draw2DPlan.NODE, ByRef NN2B As MOD_Draw2DPlan.NODE)

            ' Any run-time error jumps to L0, where the pen is disposed. A zero Lb makes the
            ' division infinite, so CInt overflows and execution ends up there.
            On Error GoTo L0

            If ST.IsDoubleMember = False Then Exit Sub
            If ST.FlangeIsBraced = False Then Exit Sub

            ' The pen width is a quarter of the scaled flange width, with a minimum of 1 pixel.
            ' The caller passes the section scale as SCL and the plan scale as SCLP.
            Dim W As Single = Math.Max(0.25 * ST.BM.bf * SCL, 1)

            Dim DS As Double = Math.Sqrt((NN1A.X - NN1B.X) ^ 2 + (NN1A.Y - NN1B.Y) ^ 2)
            ' N is the number of bays, each about Lb long. A 12-long member with Lb 3 gives N = 4,
            ' and each step is a quarter of the span. If N is 0 the loop does not run.
            Dim N As Integer = CInt(DS / ST.Lb)
            Dim i As Integer
            Dim DX As Double = (NN1B.X - NN1A.X) / N
            Dim DY As Double = (NN1B.Y - NN1A.Y) / N
            Dim X1 As Double = NN1A.X
            ' The second member's points are shifted by half a bay, so each pair of lines forms a
            ' V between the members.
            Dim X2 As Double = NN2A.X + DX / 2
            Dim Y1 As Double = NN1A.Y
            Dim Y2 As Double = NN2A.Y + DY / 2

            Dim P1, P2 As Point
            Dim myPen1 As New Pen(Color.DarkOrange, W)

            For i = 0 To N - 1
                ' World-to-pixel mapping: X is measured from Xmin, and Y is measured down from
                ' Ymax, so larger Y values are drawn higher.
                P1.X = CInt(Xo + (X1 - MyG.Xmin) * SCLP)
                P1.Y = CInt(Yo + (MyG.Ymax - Y1) * SCLP)
                P2.X = CInt(Xo + (X2 - MyG.Xmin) * SCLP)
                P2.Y = CInt(Yo + (MyG.Ymax - Y2) * SCLP)
                g.DrawLine(myPen1, P1, P2)
                X1 = X1 + DX
                Y1 = Y1 + DY
                P1.X = CInt(Xo + (X1 - MyG.Xmin) * SCLP)
                P1.Y = CInt(Yo + (MyG.Ymax - Y1) * SCLP)
                g.DrawLine(myPen1, P2, P1)
                X2 = X2 + DX
                Y2 = Y2 + DY
            Next

' L0 is reached both after a normal finish and after an error, so the pen is disposed either way.
L0:
            If myPen1 IsNot Nothing Then myPen1.Dispose()

        End Sub

        ''' <summary>
        ''' Draws a raker. When it is active at the stage, its member or members are drawn in plan
        ''' along THETArad. It then draws a line from the support X toward its horizontal
        ''' free-length projection, with unbraced-length marks and a prestress label.
        ''' </summary>
        Public Shared Sub DrawPlan_Raker(ByRef g As System.Drawing.Graphics, ByRef MySP As MOD_Supports.Support, ByRef MyStrut As MOD_Struts.Strut, _
                                         ByRef MyStage As Integer, ByVal Xo As Integer, ByVal Yo As Integer, ByRef Ycoord As Double, _
                                         ByRef MyG As MODgraphs.GraphSetting, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef DS As MOD_DesignSectionClass.DesignSection, _
                                         ByRef Xcoord As Double, ByRef THETArad As Double, ByRef P3 As MOD_3D_Project.Project3D_Deep)

            Dim j, X1, Y1, X2, Y2, I1 As Integer
            Dim MyPen1 As New Pen(Color.DimGray), MyPen2 As New Pen(Color.DimGray), SCL As Double, B1, B2 As Double
            SCL = MyG.ScaleX
            Dim SCLy As Double = MyG.ScaleY, J2, J3 As Integer, BX, BY2 As Double, str1 As String
            Dim SS, TT, UU As Single, grayBrush As New SolidBrush(Color.LightGray)

            ' The reverse flags choose the reference edge and the sign. Normal axes measure from
            ' Xmin or Ymin with +1; reversed axes measure from Xmax or Ymax with -1.
            If MyG.ReverseX = False Then
                J2 = 1
                BX = MyG.Xmin
            Else
                J2 = -1
                BX = MyG.Xmax
            End If

            If MyG.ReverseY = False Then
                J3 = 1
                BY2 = MyG.Ymin
            Else
                J3 = -1
                BY2 = MyG.Ymax
            End If

            X1 = CInt(Xo + (MySP.X - BX) * J2 * SCL)
            Y1 = CInt(Yo + (Ycoord - BY2) * J3 * SCLy)

            ' X2 is set back by the horizontal projection of the free length. Lfree 10 at an Angle
            ' of 60 degrees gives 5. Y2 equals Y1, so the line is horizontal.
            X2 = CInt(Xo + (MySP.X - MySP.Lfree * Math.Cos(MySP.Angle * Math.PI / 180) - BX) * J2 * SCL)
            Y2 = Y1

            Dim ux As Double = MyI.ConvDX
            Dim DV As Double = Nothing, DP As Double = Nothing
            Dim BM8 As MOD_SteelBeams.SteelBeam

            If MySP.IsActive(MyStage) = True Then

                Dim A1 As New MOD_Draw2DPlan.NODE, a2 As New MOD_Draw2DPlan.NODE, a3 As New MOD_Draw2DPlan.NODE, a4 As New MOD_Draw2DPlan.NODE
                A1.X = Xcoord
                A1.Y = Ycoord
                Dim SCL5 As Double = MyG.ScaleX
                ' The member section is drawn at the plan X scale multiplied by the unit
                ' conversion factor ConvDX.
                Dim SCLYxx As Double = SCL5 * ux

                MOD_Struts.Pass_Strut_To_Beam(MyStrut, BM8)
                Dim THETA As Double = MyStrut.BM.Rotation

                If MyStrut.IsDoubleMember = False Then

                    a2.X = Xcoord + MySP.Lfree * Math.Cos(THETArad) * Math.Cos(MySP.Angle * Math.PI / 180)
                    a2.Y = Ycoord + MySP.Lfree * Math.Sin(THETArad) * Math.Cos(MySP.Angle * Math.PI / 180)

                    MOD_Draw2DPlan.DrawPlan_Beam(g, BM8, Xo, Yo, MyG, SCL5, SCLYxx, A1, a2, THETA, 0, False, 0, 0, Nothing, Brushes.Crimson, True)

                Else

                    ' Double members are offset by ±Hspace/2 along the perpendicular (sin θ, −cos
                    ' θ). With THETArad 0, the first member sits at Ycoord − Hspace/2 and the
                    ' second at Ycoord + Hspace/2.
                    A1.X = Xcoord + (MyStrut.Hspace / 2) * Math.Sin(THETArad)
                    A1.Y = Ycoord - (MyStrut.Hspace / 2) * Math.Cos(THETArad)

                    a2.X = Xcoord + MySP.Lfree * Math.Cos(THETArad) * Math.Cos(MySP.Angle * Math.PI / 180) + (MyStrut.Hspace / 2) * Math.Sin(THETArad)
                    a2.Y = Ycoord + MySP.Lfree * Math.Sin(THETArad) * Math.Cos(MySP.Angle * Math.PI / 180) - (MyStrut.Hspace / 2) * Math.Cos(THETArad)

                    MOD_Draw2DPlan.DrawPlan_Beam(g, BM8, Xo, Yo, MyG, SCL5, SCLYxx, A1, a2, THETA, 0, False, 0, 0, Nothing, Brushes.Crimson, True)

                    a3.X = Xcoord - (MyStrut.Hspace / 2) * Math.Sin(THETArad)
                    a3.Y = Ycoord + (MyStrut.Hspace / 2) * Math.Cos(THETArad)

                    a4.X = Xcoord + MySP.Lfree * Math.Cos(THETArad) * Math.Cos(MySP.Angle * Math.PI / 180) - (MyStrut.Hspace / 2) * Math.Sin(THETArad)
                    a4.Y = Ycoord + MySP.Lfree * Math.Sin(THETArad) * Math.Cos(MySP.Angle * Math.PI / 180) + (MyStrut.Hspace / 2) * Math.Cos(THETArad)

                    MOD_Draw2DPlan.DrawPlan_Beam(g, BM8, Xo, Yo, MyG, SCL5, SCLYxx, a3, a4, THETA, 0, False, 0, 0, Nothing, Brushes.Crimson, True)

                    ' The lacing runs between the two offset members, using the same plan and
                    ' section scales they were drawn with.
                    DrawPlan_StrutFlangeBracesDoubleStrut(g, MyStrut, Xo, Yo, MyG, SCL5, SCLYxx, A1, a2, a3, a4)

                End If

            End If

            ' An angle of exactly π ends the routine after the plan drawing. The line and label
            ' are skipped, and the pens and brush are disposed first.
            If THETArad = Math.PI Then
                MyPen1.Dispose()
                MyPen2.Dispose()
                grayBrush.Dispose()
                Exit Sub
            End If

            ' B1 and B2 come from the section type. Type 0 flat sections use D and D − 2tf, other
            ' type 0 sections use bf and tw, and type 1 uses D and D − 2tP. Any other type leaves
            ' both at 0.
            If MyStrut.BM.Type = 0 Then
                If MyStrut.BM.IsFlat = True Then
                    B1 = MyStrut.BM.D
                    B2 = MyStrut.BM.D - 2 * MyStrut.BM.tf
                Else
                    B1 = MyStrut.BM.bf
                    B2 = MyStrut.BM.tw
                End If
            ElseIf MyStrut.BM.Type = 1 Then
                B1 = MyStrut.BM.D
                B2 = MyStrut.BM.D - 2 * MyStrut.BM.tP
            End If


            Dim Circle1 As New Drawing2D.GraphicsPath, myW As Integer, myD As Integer

            ' The default is a dashed gray line. An active raker switches to solid black with a
            ' width of B1, which is used unscaled as pixels.
            MyPen1.Color = Color.DimGray
            MyPen1.DashStyle = Drawing2D.DashStyle.Dash
            If MySP.IsActive(MyStage) = True Then
                MyPen1.DashStyle = Drawing2D.DashStyle.Solid
                MyPen2.DashStyle = Drawing2D.DashStyle.Dash
                MyPen1.Color = Color.Black
                MyPen2.Color = Color.Black
                MyPen1.Width = CSng(B1)
                g.DrawLine(MyPen1, X1, Y1, X2, Y2)

                myD = CInt(B2 * ux / 2 * SCLy)

                myW = CInt(B1 * ux / 2 * SCLy)

            Else
                ' For an inactive raker, the pen starts at width 1, so the width stays at 1.
                MyPen1.Width = CSng(Math.Max(MyPen1.Width - 2, 1))
                g.DrawLine(MyPen1, X1, Y1, X2, Y2)
            End If


            If MySP.IsActive(MyStage) = True Then

                ' A 1-pixel white line drawn over the black one marks its centerline.
                MyPen1.Width = 1
                MyPen1.Color = Color.White
                g.DrawLine(MyPen1, X1, Y1, X2, Y2)

                If MySP.UseCustomUnbraced = True Then

                    MyPen1.Color = Color.Green
                    MyPen1.Width = 2

                    ' The step sign follows the direction from X1 to X2 so the For loops move
                    ' toward X2. LuV 2 at scale 20 gives ticks every 40 pixels, and LuH sets the
                    ' spacing of the circles the same way.
                    If X2 > X1 Then
                        DV = Math.Max(Math.Max(MySP.LuV, 1) * SCL, 1) 'If this is zero, the loop below goes to infinity, hence making the application crash
                        DP = Math.Max(Math.Max(MySP.LuH, 1) * SCL, 1)
                    Else
                        DV = (-Math.Max(Math.Max(MySP.LuV, 1) * SCL, 1)) 'If this is zero, the loop below goes to infinity, hence making the application crash
                        DP = (-Math.Max(Math.Max(MySP.LuH, 1) * SCL, 1))
                    End If

                    ' The ticks run from Y1 − 6 to Y1 − 2 and from Y1 + 2 to Y1 + 6, leaving a
                    ' 4-pixel gap across the line. The variables myD, myW, TT and UU are reused
                    ' here as these coordinates.
                    myD = Y1 - 6
                    myW = Y1 - 2
                    TT = Y1 + 2
                    UU = Y1 + 6

                    For I1 = X1 To X2 Step CInt(DV)
                        g.DrawLine(MyPen1, I1, myD, I1, myW)
                        g.DrawLine(MyPen1, I1, TT, I1, UU)
                    Next

                    For I1 = X1 To X2 Step CInt(DP)
                        g.DrawEllipse(MyPen1, I1 - 2, Y1 - 2, 4, 4)
                    Next
                End If

            End If

            ' The label shows the prestress at this stage divided by the spacing S, rounded. Unit
            ' system 1 labels it k/ft and any other system kN/m.
            If MySP.IsPrestressed(MyStage) = True Then

                Dim drawFont As New Font("Arial", 12, FontStyle.Bold)


                If DS.MyInfo.UnitSystem = 1 Then
                    str1 = "p " & Math.Round(MySP.Prestress(MyStage) / MySP.S) & " k/ft"
                Else
                    str1 = "p " & Math.Round(MySP.Prestress(MyStage) / MySP.S) & " kN/m"
                End If

                ' The text is centered roughly by allowing 5 pixels per character, and placed 12
                ' pixels above the line.
                SS = CSng((X1 + X2) / 2 - str1.Length * 5)
                myW = CInt((Y1 + Y2) / 2 - 12)

                g.DrawString(str1, drawFont, grayBrush, SS, myW)
                drawFont.Dispose()

            End If

            MyPen1.Dispose()
            MyPen2.Dispose()
            grayBrush.Dispose()
            Circle1.Dispose()

        End Sub

    End Class

End Module
