' Draws plan-view graphics onto a GDI+ Graphics surface: spring supports, wale segments, the lines
' and support positions from the waler generation wizard, waler-to-waler connections and 3D
' struts. Most routines pick which items to draw and then hand each one to that object's own
' DrawPlan or to a shared drawing helper. Items are filtered by whether they are active at stage
' MyN. Unless OptShowAll is set, they are also filtered by whether their elevation lies within a
' tolerance of Zlowest: 1.5, or 5 when UnitSystem is 1. World coordinates map to pixels as origin
' plus (coordinate minus graph minimum) times scale. The list loops catch and discard exceptions,
' so one failing item silently stops the rest of that loop.
Option Explicit On
Imports System.Windows.Forms
Imports ZedGraph

Partial Module MOD_3D_ProjectDraw

    Partial Class ProjectPlanDraw

        ''' <summary>
        ''' Draws one support as a small zigzag spring ending in a vertical bar, with a circle at
        ''' the support point. When the support is prestressed at this stage it also adds a text
        ''' label. An inactive support is drawn in gray, and its spring is dashed.
        ''' </summary>
        Public Shared Sub DrawPlan_SpringSupport(ByRef g As Graphics,
                                             ByRef MySP As MOD_Supports.Support,
                                             ByRef MyStage As Integer,
                                             ByRef Xo As Integer, ByRef Yo As Integer, ByRef Ycoord As Double,
                                             ByRef MyG As MODgraphs.GraphSetting,
                                             ByRef MyI As MODprojectInfo.ProjectInformation, ByRef DS As MOD_DesignSectionClass.DesignSection,
                                             ByRef Xcoord As Double,
                                             ByRef THETArad As Double)

            ' --- SUPPORT SPRING LOOK
            Dim x1, y1, x2, y2, RD, w As Integer
            ' RD is the circle's diameter in pixels, and q is both the horizontal step and the
            ' vertical swing of the zigzag.
            RD = 8
            w = 18
            Dim q As Integer = 4
            Dim pn As New Pen(Color.DimGray)
            Dim sb_gr As New SolidBrush(Color.Red)
            Dim sf As Single, strcost As Single

            Dim SCLx As Double = MyG.ScaleX
            Dim SCLy As Double = MyG.ScaleY

            Dim XREV As Integer, YREV As Integer
            Dim XMIN As Double, YMIN As Double

            Dim MySupX As Double = MySP.X
            If (THETArad <> Math.PI) Or (THETArad <> 0) Then MySupX = Xcoord

            'Find scale factor for Reverse Graph and Coordinates
            If MyG.ReverseX = False Then
                ' A normal axis measures from its minimum with a positive sign; a reversed axis
                ' measures from its maximum with a negative sign. Example: Xo=50, Xmin=0,
                ' ScaleX=10, X=3 gives 50+3*10=80; reversed with Xmax=10 gives
                ' 50+(3-10)*(-1)*10=120.
                XREV = 1
                XMIN = MyG.Xmin
            Else
                XREV = -1
                XMIN = MyG.Xmax
            End If
            If MyG.ReverseY = False Then
                YREV = 1
                YMIN = MyG.Ymin
            Else
                YREV = -1
                YMIN = MyG.Ymax
            End If

            pn.Width = 1
            ' Assigning the Double result to an Integer rounds it to the nearest pixel.
            x1 = Xo + (MySupX - XMIN) * XREV * SCLx
            y1 = Yo + (Ycoord - YMIN) * YREV * SCLy

            pn.Color = Color.DarkBlue
            ' Pen and brush start with the active colors; inactive supports switch to gray and a
            ' dashed pen.
            If MySP.IsActive(MyStage) = False Then
                pn.Color = Color.DimGray
                sb_gr.Color = Color.DimGray
                pn.DashStyle = Drawing2D.DashStyle.Dash
            End If

            ' --- horizontal line spring
            Dim myPath As New Drawing2D.GraphicsPath
            ' Starting at the support point, the path makes five diagonal strokes, each advancing
            ' q pixels and alternating between y1+q and y1-q. It then closes with a vertical bar
            ' at x1+20 spanning y1-4 to y1+4, since q=4. xspr and y2 keep their final values for
            ' placing the label.
            x2 = x1 : y2 = y1
            Dim xspr As Integer = x2 + q
            Dim yspr As Integer = y1 + q
            myPath.AddLine(x2, y2, xspr, yspr)
            x2 = xspr + q
            y2 = y1 - q
            myPath.AddLine(xspr, yspr, x2, y2)
            xspr = x2 + q
            yspr = y1 + q
            myPath.AddLine(x2, y2, xspr, yspr)
            x2 = xspr + q
            y2 = y1 - q
            myPath.AddLine(xspr, yspr, x2, y2)
            xspr = x2 + q
            yspr = y1 + q
            myPath.AddLine(x2, y2, xspr, yspr)
            y2 = y1 - q
            myPath.AddLine(xspr, yspr, xspr, y2)

            ' The spring is drawn before the circle, so the filled circle covers the spring's
            ' starting point.
            g.DrawPath(pn, myPath)

            ' FillEllipse and DrawEllipse take a top-left corner, so shifting by RD/2 (4 px)
            ' centers the 8 px circle on the support point.
            x1 = x1 - (RD / 2)
            y1 = y1 - (RD / 2)

            ' The circle gets a white fill and a solid outline even when the spring was dashed;
            ' for an inactive support, both fill and outline become gray.
            sb_gr.Color = Color.White
            pn.DashStyle = Drawing2D.DashStyle.Solid
            If MySP.IsActive(MyStage) = False Then
                pn.Color = Color.DimGray
                sb_gr.Color = Color.DimGray
            End If

            g.FillEllipse(sb_gr, x1, y1, RD, RD)
            g.DrawEllipse(pn, x1, y1, RD, RD)

            ' The label shows the stage prestress divided by MySP.S, rounded to a whole number.
            ' UnitSystem 1 selects k/ft; any other value selects kN/m.
            If MySP.IsPrestressed(MyStage) = True Then

                Dim TS As String
                Dim myFont = New Font("Arial", 12, FontStyle.Bold)

                If DS.MyInfo.UnitSystem = 1 Then
                    TS = "p " & Math.Round(MySP.Prestress(MyStage) / MySP.S) & " k/ft"
                Else
                    TS = "p " & Math.Round(MySP.Prestress(MyStage) / MySP.S) & " kN/m"
                End If
                ' The text starts 2 px right of the end bar and 10 px above its top (y1-q). For
                ' example, it sits at x1+22, y1-14 relative to the support point.
                sf = xspr + 2
                strcost = y2 - 10
                sb_gr.Color = Color.Black
                g.DrawString(TS, myFont, sb_gr, sf, strcost)
                myFont.Dispose()
            End If
            ' The pen, brush and path are created per call and disposed here; the font was already
            ' disposed inside the prestress branch.
            myPath.Dispose()
            pn.Dispose()
            sb_gr.Dispose()

        End Sub

        ''' <summary>
        ''' Draws every wale segment that passes the stage and elevation filters. For each one, it
        ''' resolves the segment's two end nodes and its section angle, then delegates the drawing
        ''' to the segment's DrawPlan.
        ''' </summary>
        Public Shared Sub DrawPlan_Wales(ByRef g As Graphics, ByRef MyN As Integer, ByRef WS As List(Of MOD_Wales3D.WaleSegment),
                                     ByRef WSEC() As MOD_Wales.WaleSection, ByRef WP As List(Of MOD_WallPerimeters.WallPerimeter),
                                     ByRef DS() As MOD_DesignSectionClass.DesignSection,
                                     ByRef NN() As MOD_Draw2DPlan.NODE,
                                     ByRef MyG As MODgraphs.GraphSetting,
                                     ByRef MyI As MODprojectInfo.ProjectInformation,
                                     ByRef MyHeight As Integer, ByRef MyWidth As Integer,
                                     ByRef Xo As Double, ByRef Yo As Double, ByRef SCLP As Double, ByRef SCL As Double,
                                     ByRef NV() As MOD_Draw2DPlan.NODE_VAR, ByRef OptShowAll As Boolean, ByRef Zlowest As Double,
                                     ByRef OptDrawBlackWhite As Boolean, ByRef OptShowNames As Boolean, ByRef OptShowSections As Boolean,
                                     ByRef P3 As MOD_3D_Project.Project3D_Deep)

            ' ---------------------------------------------------------
            ' Draw WALES
            ' --------------------------------------------------------
            If WS.Count = 0 Then Exit Sub
            Dim i, UB As Integer
            Dim N1, N2 As MOD_Draw2DPlan.NODE
            Dim C_AG As Double, C_WS As Double
            Dim InsulLevel, SuppID As Integer
            Dim ShowWale As Boolean

            ' The elevation tolerance is in project units: 1.5, or 5 when UnitSystem is 1.
            Dim MyMinLevel As Double = 1.5
            If P3.GeneralInfo.UnitSystem = 1 Then MyMinLevel = 5
            Dim StartIndex As Integer
            Dim SecondPass As Boolean
            Try
                ' Draw the even-indexed segments first, then the odd-indexed ones
                UB = WS.Count - 1
                ' Two passes over the list: the first draws indices 0, 2, 4 and so on, and the
                ' second draws 1, 3, 5 and so on. Odd segments therefore paint over even ones
                ' where they overlap. With five segments the order is 0, 2, 4, 1, 3.
                Do
                    For i = StartIndex To UB Step 2

                        ' Only segments with UserActive set are tested against the stage; all
                        ' others stay visible. The stage is clamped to the upper bound of
                        ' IsActive, so a stage past the last stored entry uses the last entry.
                        ShowWale = True
                        If WS(i).UserActive Then
                            If WS(i).IsActive(Math.Min(MyN, WS(i).IsActive.GetUpperBound(0))) Then
                                ShowWale = True
                            Else
                                ShowWale = False
                            End If
                        End If
                        If Not ShowWale Then Continue For

                        If OptShowAll = False Then
                            ' Unless OptShowAll is set, only segments whose Z lies within
                            ' MyMinLevel of Zlowest are drawn.
                            If VAL_IsWithinTolerance(WS(i).Z, Zlowest, MyMinLevel) = True Then
                            Else
                                Continue For
                            End If
                        End If

                        C_AG = 90
                        InsulLevel = WS(i).WL_Index
                        SuppID = WS(i).SP_Index

                        Dim myNODES As New List(Of MOD_Draw2DPlan.NODE)
                        ' GetStartEndNodes returns the start node at index 0 and the end node at
                        ' index 1.
                        myNODES = WS(i).GetStartEndNodes(NN, NV, WP)
                        N1 = myNODES(0)
                        N2 = myNODES(1)

                        ' The section angle replaces the default of 90 set above and is passed to
                        ' DrawPlan as C_AG.
                        C_AG = WS(i).Return_WalerSectionAngle(DS, WP, WSEC)

                        C_WS = -1
                        WS(i).DrawPlan(True, MyN, g, WSEC, N1, N2, MyG, MyI, Xo, Yo, SCLP, SCL, C_AG, C_WS, True, OptDrawBlackWhite, OptShowNames, P3.HydraulicWalers, P3, OptShowSections)

                    Next
                    ' After the odd-index pass the loop ends; otherwise it switches StartIndex to
                    ' 1 for the second pass.
                    If SecondPass Then Exit Do
                    SecondPass = True
                    StartIndex = 1
                Loop

            Catch ex As Exception
            End Try


        End Sub

        ''' <summary>
        ''' Draws a single wale segment the same way as one iteration of DrawPlan_Wales. It applies
        ''' no stage or elevation filter and has no exception handler, so errors reach the caller.
        ''' </summary>
        Public Shared Sub DrawPlan_WaleBasic(ByRef g As Graphics, ByRef MyN As Integer, ByRef WS As MOD_Wales3D.WaleSegment,
                                     ByRef WSEC() As MOD_Wales.WaleSection, ByRef WP As List(Of MOD_WallPerimeters.WallPerimeter),
                                     ByRef DS() As MOD_DesignSectionClass.DesignSection,
                                     ByRef NN() As MOD_Draw2DPlan.NODE,
                                     ByRef MyG As MODgraphs.GraphSetting,
                                     ByRef MyI As MODprojectInfo.ProjectInformation,
                                     ByRef MyHeight As Integer, ByRef MyWidth As Integer,
                                     ByRef Xo As Double, ByRef Yo As Double, ByRef SCLP As Double, ByRef SCL As Double,
                                     ByRef NV() As MOD_Draw2DPlan.NODE_VAR, ByRef OptDrawBlackWhite As Boolean,
                                     ByRef OptShowNames As Boolean, ByRef OptShowSections As Boolean,
                                     ByRef P3 As MOD_3D_Project.Project3D_Deep)

            ' ---
            ' ---  DRAW WALES
            ' ---

            Dim C_AG As Double, C_WS As Double
            Dim InsulLevel As Integer

            C_AG = 90
            InsulLevel = WS.WL_Index
            Dim N1, N2 As MOD_Draw2DPlan.NODE
            Dim myNODES As New List(Of MOD_Draw2DPlan.NODE)
            myNODES = WS.GetStartEndNodes(NN, NV, WP)
            N1 = myNODES(0)
            N2 = myNODES(1)

            C_AG = WS.Return_WalerSectionAngle(DS, WP, WSEC)

            C_WS = -1
            WS.DrawPlan(True, MyN, g, WSEC, N1, N2, MyG, MyI, Xo, Yo, SCLP, SCL, C_AG, C_WS, True, OptDrawBlackWhite, OptShowNames, P3.HydraulicWalers, P3, OptShowSections)

        End Sub

        ''' <summary>
        ''' Draws the waler generation wizard's temporary lines in blue, each end labeled in red
        ''' with the waler name and offset. It then draws each generated support position as a node.
        ''' The Y mapping uses Ymax minus Y and ignores the reverse-axis flags, so larger world Y
        ''' appears higher on screen.
        ''' </summary>
        Public Shared Sub DrawPlan_WalerGenWiz(ByRef g As Graphics,
                                     ByRef P3 As MOD_3D_Project.Project3D_Deep,
                                     ByRef MyG As MODgraphs.GraphSetting,
                                     ByRef Xo As Integer, ByRef Yo As Integer)

            Dim myPen As New Pen(Color.Blue)

            Dim X1, X2, Y1, Y2 As Integer

            For Each myL As MOD_Perimeters3D.LineSegment In P3.tempLines
                X1 = Xo + (myL.N1.X - MyG.Xmin) * MyG.ScaleX
                X2 = Xo + (myL.N2.X - MyG.Xmin) * MyG.ScaleX
                Y1 = Yo + (MyG.Ymax - myL.N1.Y) * MyG.ScaleY
                Y2 = Yo + (MyG.Ymax - myL.N2.Y) * MyG.ScaleY
                g.DrawLine(myPen, X1, Y1, X2, Y2)
                ' Labels sit 10 px below each line end. Offsets are rounded to three decimals.
                g.DrawString(P3.WaleSegments(myL.Waler1).Name & ": " & Math.Round(myL.Offset1, 3), MOD_DrawDeepEX2D.MyFontLarge, Brushes.Red, X1, Y1 + 10)
                g.DrawString(P3.WaleSegments(myL.Waler2).Name & ": " & Math.Round(myL.Offset2, 3), MOD_DrawDeepEX2D.MyFontLarge, Brushes.Red, X2, Y2 + 10)
            Next
            ' Only the pen created here is disposed; Pens.Green and Brushes.LightGray are shared
            ' system objects.
            myPen.Dispose()

            ' Position lists whose POS is Nothing are skipped.
            For Each myWL As MOD_3D_Wizard.WalerSupportPosList In P3.waleGenPOS
                If myWL.POS IsNot Nothing Then
                    For Each mySP As MOD_3D_Wizard.WalerSupportPos In myWL.POS

                        ' The node name is set to the position index, the waler name and the
                        ' offset rounded to one decimal before DrawNode3D draws it.
                        mySP.N.Name = mySP.MyIndex & ": " & P3.WaleSegments(mySP.WalerIndex).Name & ", " & Math.Round(mySP.Offset, 1)
                        DrawNode3D(mySP.N, g, MyG, Xo, Yo, Pens.Green, Brushes.LightGray)


                    Next
                End If

            Next

        End Sub

        ''' <summary>
        ''' Draws steel connections whose STRUT_TAG_TYPE is Waler. Both tags must resolve to
        ''' segments in WS, and both segments must be active at stage MyN. In filtered mode, only
        ''' the segment found by WALER_TAG is checked against the elevation tolerance.
        ''' </summary>
        Public Shared Sub DrawPlan_ConnectionsWalerToWaler(ByRef g As Graphics, ByRef MyN As Integer,
                                     ByRef CL As List(Of MOD_SteelConnectionInstance.SteelConnectionInstance),
                                     ByRef WS As List(Of MOD_Wales3D.WaleSegment),
                                      ByRef MyG As MODgraphs.GraphSetting, ByRef Xo As Double, ByRef Yo As Double,
                                     ByRef OptShowAll As Boolean, ByRef Zlowest As Double,
                                     ByRef OptDrawBlackWhite As Boolean,
                                      ByRef Frame3DisCalculated As Boolean)


            If CL.Count = 0 Then Exit Sub

            ' The DrawMyResults flag is read once and passed to every connection drawn.
            Dim DrawRes As Boolean = DrawMyResults(25)

            Try
                If OptShowAll = True Then
                    ' DRAW WALER - STRUT CONNECTIONS 
                    For Each cn As MOD_SteelConnectionInstance.SteelConnectionInstance In CL
                        If cn.STRUT_TAG_TYPE = MOD_AnchorsInPerimeters.ItemType.Waler Then
                            Dim W1 As MOD_Wales3D.WaleSegment = MOD_Wales3D.WaleSegment.ReturnFromTag(WS, cn.WALER_TAG)
                            Dim S1 As MOD_Wales3D.WaleSegment = MOD_Wales3D.WaleSegment.ReturnFromTag(WS, cn.STRUT_TAG)
                            ' A connection is skipped when either tag has no matching segment.
                            If W1 Is Nothing Or S1 Is Nothing Then
                            Else
                                If W1.ReturnIsActive(MyN) And S1.ReturnIsActive(MyN) Then
                                    Dim connectionIsActive As Boolean = True
                                    MOD_SteelConnectionInstance.SteelConnectionDraw.DrawConnectionPlan(cn, connectionIsActive, g, MyG, Xo, Yo, MyN, DrawRes, Frame3DisCalculated)
                                End If
                            End If
                        End If
                    Next
                Else

                    Dim ztol As Double = 1.5
                    ' The tolerance reads the unit system from the module-level Project3D, not
                    ' from an argument.
                    If Project3D.GeneralInfo.UnitSystem = 1 Then ztol = 5
                    ' DRAW WALER - STRUT CONNECTIONS 
                    For Each cn As MOD_SteelConnectionInstance.SteelConnectionInstance In CL
                        If cn.STRUT_TAG_TYPE = MOD_AnchorsInPerimeters.ItemType.Waler Then

                            Dim W1 As MOD_Wales3D.WaleSegment = MOD_Wales3D.WaleSegment.ReturnFromTag(WS, cn.WALER_TAG)
                            Dim S1 As MOD_Wales3D.WaleSegment = MOD_Wales3D.WaleSegment.ReturnFromTag(WS, cn.STRUT_TAG)
                            If W1 Is Nothing Or S1 Is Nothing Then
                            Else
                                If W1.ReturnIsActive(MyN) And S1.ReturnIsActive(MyN) Then

                                    If VAL_IsWithinTolerance(W1.Z, Zlowest, ztol) = True Then
                                        Dim connectionIsActive As Boolean = True
                                        MOD_SteelConnectionInstance.SteelConnectionDraw.DrawConnectionPlan(cn, connectionIsActive, g, MyG, Xo, Yo, MyN, DrawRes, Frame3DisCalculated)
                                    End If
                                End If
                            End If

                        End If
                    Next

                End If

            Catch ex As Exception


            End Try


        End Sub

        ''' <summary>
        ''' Draws 3D struts through each strut's own DrawPlan. With OptShowAll, every strut is
        ''' passed on with no stage or elevation check here. Otherwise a strut must be active at the
        ''' clamped stage and have at least one wale end within tolerance of Zlowest.
        ''' </summary>
        Public Shared Sub DrawPlan_3DStruts(ByRef g As Graphics, ByRef MyN As Integer, ByRef STR3D As List(Of MOD_Struts3D.Strut3DD),
                                          ByRef NN() As MOD_Draw2DPlan.NODE,
                                          ByRef MyG As MODgraphs.GraphSetting,
                                          ByRef MyI As MODprojectInfo.ProjectInformation,
                                          ByRef MyHeight As Integer, ByRef MyWidth As Integer,
                                          ByRef Xo As Double, ByRef Yo As Double, ByRef SCLP As Double, ByRef SCL As Double,
                                          ByRef WLS As List(Of MOD_Wales3D.WaleSegment), ByRef WP As List(Of MOD_WallPerimeters.WallPerimeter),
                                          ByRef PER As List(Of MOD_Perimeters3D.Perimeter3D),
                                          ByRef NV() As MOD_Draw2DPlan.NODE_VAR, ByRef OptShowAll As Boolean, ByRef Zlowest As Double,
                                          ByRef MyDrawResults() As Boolean,
                                          ByRef OptDrawBlackWhite As Boolean,
                                          ByRef OptShowName As Boolean,
                                          ByRef OptShowSTRsec As Boolean, ByRef P3 As MOD_3D_Project.Project3D_Deep)

            Dim MyVal As Double
            Dim MyDraw As Boolean
            Dim i As Integer

            ' ---------------------------------------------------------
            ' Draw STRUTS
            ' --------------------------------------------------------

            ' --- DESIGN
            Dim MyMinLevel As Double = 1.5
            ' The tolerance is 1.5, or 5 when UnitSystem is 1, as for the wales.
            If P3.GeneralInfo.UnitSystem = 1 Then MyMinLevel = 5
            If OptShowAll = True Then
                Try
                    For i = 0 To STR3D.Count - 1
                        STR3D(i).DrawPlan(MyN, MyVal, g, NN, MyG, MyI, MyHeight, MyWidth, Xo, Yo, SCLP, SCL, MyVal, 0, True, WLS, WP, PER, NV,
                                          MyDrawResults, OptDrawBlackWhite, OptShowName, OptShowSTRsec, P3)
                    Next
                Catch ex As Exception
                End Try
            Else
                Try
                    Dim myAct As Integer
                    For i = 0 To STR3D.Count - 1
                        ' The stage is clamped to the upper bound of IsActive, so stages beyond
                        ' the stored ones use the last entry.
                        myAct = Math.Min(MyN, STR3D(i).IsActive.GetUpperBound(0))
                        If STR3D(i).IsActive(myAct) = False Then Continue For
                        ' A strut is drawn if either end that uses a wale has that wale's Z within
                        ' tolerance. A strut with neither UseWaleN1 nor UseWaleN2 set is never
                        ' drawn in this mode.
                        MyDraw = False
                        If STR3D(i).UseWaleN1 = True Then
                            If VAL_IsWithinTolerance(P3.WaleSegments(STR3D(i).WL1_Index).Z, Zlowest, MyMinLevel) = True Then MyDraw = True
                        End If
                        If STR3D(i).UseWaleN2 = True Then
                            If VAL_IsWithinTolerance(P3.WaleSegments(STR3D(i).WL2_Index).Z, Zlowest, MyMinLevel) = True Then MyDraw = True
                        End If
                        If MyDraw = True Then
                            STR3D(i).DrawPlan(MyN, MyVal, g, NN, MyG, MyI, MyHeight, MyWidth, Xo, Yo, SCLP, SCL, MyVal, 0, True, WLS, WP, PER, NV, MyDrawResults,
                                              OptDrawBlackWhite, OptShowName, OptShowSTRsec, P3)
                        End If
                    Next
                Catch ex As Exception
                End Try
            End If

        End Sub

    End Class


End Module
