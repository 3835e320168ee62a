' Draws utility line segments as tunnel-section strips on a GDI+ Graphics, either in plan (x, y)
' or in a section view unrolled along cumulative plan distance with Z vertical. In the plan view,
' DrawUtilityPlans hands each network to DrawUtilityPlan, which picks a brush and calls
' DrawUtilityLinePlan once per segment. Both views map world coordinates to pixels as x = xo +
' (value - Xmin)·ScaleX and y = yo + (Ymax - value)·ScaleY, so world Y grows upward on screen.
' Each drawing routine disposes and rebuilds a GraphicsPath on the segment, MyDP in plan or
' MyDPsection in section, and appends every quad it draws to it. IsActiveGeneral(MyN, p1, p2)
' chooses a filled, solid-outlined quad or a dashed outline only.
Imports VALRANO.MOD_3D_Project
Imports System.Drawing.Drawing2D
Module MOD_DrawUtilityLines


    ''' <summary>
    ''' Color.FromArgb takes an Integer alpha, so the Double is rounded on conversion and must end
    ''' up within 0–255 or FromArgb throws.
    ''' </summary>
    Function GetTransparentColor(ByRef TransParentLevel As Double, ByRef C As Color) As Color
        Return Color.FromArgb(TransParentLevel, C.R, C.G, C.B)
    End Function


    Public Class DrawUtilityLinesPlan
        ''' <summary>
        ''' MyB starts as Nothing, so DrawUtilityPlan always takes its branch that builds a
        ''' translucent brush for each item.
        ''' </summary>
        Public Shared Sub DrawUtilityPlans(ByRef g As Graphics, ByRef UL As List(Of UtilityNetwork), ByRef MyG As MODgraphs.GraphSetting, ByRef xo As Integer, ByRef yo As Integer, ByRef MyN As Integer)
            Dim MyB As SolidBrush = Nothing
            For Each U In UL
                DrawUtilityPlan(g, U, MyG, xo, yo, MyB, MyN)
            Next

        End Sub


        ''' <summary>
        ''' A non-null MyB fills every item of the network; otherwise each item is filled with its
        ''' own MyColor at alpha 150 of 255.
        ''' </summary>
        Public Shared Sub DrawUtilityPlan(ByRef g As Graphics, ByRef U As UtilityNetwork, ByRef MyG As MODgraphs.GraphSetting, ByRef xo As Integer, ByRef yo As Integer, ByRef MyB As Brush, ByRef MyN As Integer)
            If MyB IsNot Nothing Then
                For Each i In U.Items
                    DrawUtilityLinePlan(g, i, MyG, xo, yo, MyB, MyN)
                Next
            Else

                For Each i In U.Items
                    Dim transp As Double = 150
                    Dim NewColor As Color = GetTransparentColor(transp, i.MyColor)
                    ' The brush is created and disposed for each item, so none outlives the call
                    ' that uses it.
                    Dim NewBrush As SolidBrush = New SolidBrush(NewColor)
                    DrawUtilityLinePlan(g, i, MyG, xo, yo, NewBrush, MyN)
                    NewBrush.Dispose()
                Next
            End If


        End Sub

        Public Shared Sub DrawUtilityLinePlan(ByRef g As Graphics, ByRef U As ItemLineSegment, ByRef MyG As MODgraphs.GraphSetting, ByRef xo As Integer, ByRef yo As Integer, ByRef MyB As Brush, ByRef MyN As Integer)
            Dim myP As Pen = New Pen(Color.Black)
            Dim myPnoActive As Pen = New Pen(Color.Black)
            myPnoActive.DashStyle = Drawing.Drawing2D.DashStyle.Dash
            ' Fine inner edges are drawn only when ScaleX exceeds this threshold: 3 normally, 3/6
            ' = 0.5 under the US unit system.
            Dim scaleMax As Double = 3
            If Project3D.GeneralInfo.UnitSystem = eUNIT_SYSTEM.US Then
                scaleMax = scaleMax / 6
            End If
            ' Pixel extent of the plot area, used with 0 as the other bound to cull segments lying
            ' wholly off one side.
            Dim xend As Integer = xo + MyG.ScaleX * (MyG.Xmax - MyG.Xmin)
            Dim yend As Integer = yo + MyG.ScaleY * (MyG.Ymax - MyG.Ymin)


            Dim myP4(3) As Point
            If U.MyDP.GRP IsNot Nothing Then U.MyDP.GRP.Dispose()
            ' Rebuilt on every call, so after the call it holds only the quads drawn now, active
            ' and inactive alike.
            U.MyDP.GRP = New Drawing2D.GraphicsPath
            Dim myPlinksec As New Pen(Color.Yellow, 10)
            For k = 0 To U.Items.Count - 2
                If Mod_Math.IsEven(k) Then
                    myPlinksec.Color = Color.Yellow
                Else
                    myPlinksec.Color = Color.Green
                End If

                Dim p1 As ItemLinePoint = U.Items(k)
                Dim p2 As ItemLinePoint = U.Items(k + 1)
                ' Double results are rounded to Integer; e.g. xo=10, Xmin=100, ScaleX=2, x=105
                ' gives 10 + 5·2 = 20, and yo=10, Ymax=50, ScaleY=2, y=45 gives 20.
                Dim xs1 As Integer = xo + (p1.N1.x - MyG.Xmin) * MyG.ScaleX
                Dim ys1 As Integer = yo + (MyG.Ymax - p1.N1.y) * MyG.ScaleY
                Dim xs2 As Integer = xo + (p2.N1.x - MyG.Xmin) * MyG.ScaleX
                Dim ys2 As Integer = yo + (MyG.Ymax - p2.N1.y) * MyG.ScaleY
                Dim drawSegment As Boolean = True
                ' A segment is skipped only when both ends lie past the same edge; one crossing
                ' the view is still drawn.
                If xs1 < 0 And xs2 < 0 Then drawSegment = False Else If xs1 > xend And xs2 > xend Then drawSegment = False
                If ys2 < 0 And ys1 < 0 Then drawSegment = False Else If ys1 > yend And ys2 > yend Then drawSegment = False
                If drawSegment Then
                    ' p2.Sections is read with the same index as p1.Sections, so p2 needs at least
                    ' as many sections as p1.
                    For ns = 0 To p1.Sections.Count - 1
                        Dim s1 As MOD_Tunnels.SectionForExtraction = p1.Sections(ns)
                        Dim s2 As MOD_Tunnels.SectionForExtraction = p2.Sections(ns)



                        ' Only section pairs whose far end is marked intersec are drawn; the type
                        ' of p1's section plays no part.
                        If p2.Sections(ns).Type = MOD_Tunnels.TypeIntersection.intersec Then
                            'disegno la tunnelsezione in termini di outer polygon
                            myP4(0).X = xo + (s1.outer.PT(s1.outer.iXMin).X - MyG.Xmin) * MyG.ScaleX
                            ' The quad runs across s1 from its min-X to its max-X outer vertex,
                            ' then back across s2 from max-X to min-X, so its edges do not cross.
                            myP4(0).Y = yo + (MyG.Ymax - s1.outer.PT(s1.outer.iXMin).Y) * MyG.ScaleY
                            myP4(1).X = xo + (s1.outer.PT(s1.outer.iXMax).X - MyG.Xmin) * MyG.ScaleX
                            myP4(1).Y = yo + (MyG.Ymax - s1.outer.PT(s1.outer.iXMax).Y) * MyG.ScaleY
                            myP4(2).X = xo + (s2.outer.PT(s2.outer.iXMax).X - MyG.Xmin) * MyG.ScaleX
                            myP4(2).Y = yo + (MyG.Ymax - s2.outer.PT(s2.outer.iXMax).Y) * MyG.ScaleY
                            myP4(3).X = xo + (s2.outer.PT(s2.outer.iXMin).X - MyG.Xmin) * MyG.ScaleX
                            myP4(3).Y = yo + (MyG.Ymax - s2.outer.PT(s2.outer.iXMin).Y) * MyG.ScaleY
                            Dim GRP As New Drawing2D.GraphicsPath
                            GRP.AddLines(myP4)
                            GRP.CloseFigure()
                            If U.IsActiveGeneral(MyN, p1, p2) Then
                                g.FillPath(MyB, GRP)
                                g.DrawPath(myP, GRP)
                                Dim fc(1) As Point
                                ' Each outer vertex kk of s1 is joined to vertex kk of s2 with a
                                ' dashed line, which relies on s2's outer polygon having at least
                                ' as many points as s1's.
                                If MyG.ScaleX > scaleMax Then
                                    For kk = 0 To s1.outer.PT.Count - 1
                                        fc(0).X = xo + (s1.outer.PT(kk).X - MyG.Xmin) * MyG.ScaleX
                                        fc(0).Y = yo + (MyG.Ymax - s1.outer.PT(kk).Y) * MyG.ScaleY
                                        fc(1).X = xo + (s2.outer.PT(kk).X - MyG.Xmin) * MyG.ScaleX
                                        fc(1).Y = yo + (MyG.Ymax - s2.outer.PT(kk).Y) * MyG.ScaleY
                                        g.DrawLines(myPnoActive, fc)
                                    Next
                                End If
                            Else
                                g.DrawPath(myPnoActive, GRP)
                            End If

                            U.MyDP.GRP.AddPath(GRP, False)
                            GRP.Dispose()
                        End If

                    Next
                End If
            Next
            myP.Dispose()
            myPnoActive.Dispose()
            myPlinksec.Dispose()

        End Sub

        ''' <summary>
        ''' Unrolls the segments into one horizontal axis of plan distance: x1 starts at XposStart
        ''' plus the plan distance from NodeStart to the first point, and each segment continues
        ''' from where the previous one ended.
        ''' </summary>
        Public Shared Sub DrawUtilityNetworkLineSectionView(ByRef g As Graphics, ByRef L As List(Of ItemLineSegment), ByRef XposStart As Double, ByRef NodeStart As sNodeCl, ByRef MyG As MODgraphs.GraphSetting, ByRef xo As Integer, ByRef yo As Integer, ByRef MyB As Brush, ByRef MyN As Integer)
            Dim myP As Pen = New Pen(Color.Black)
            Dim myPnoActive As Pen = New Pen(Color.Black)
            myPnoActive.DashStyle = Drawing.Drawing2D.DashStyle.Dash
            ' Pens are disposed on both early exits as well as at the end.
            If L Is Nothing Then myP.Dispose() : myPnoActive.Dispose() : Exit Sub
            If L.Count = 0 Then myP.Dispose() : myPnoActive.Dispose() : Exit Sub
            Dim x1 As Double = XposStart
            Dim myP4(3) As Point
            Dim scaleMax As Double = 3
            Dim myd As Double
            If Project3D.GeneralInfo.UnitSystem = eUNIT_SYSTEM.US Then
                scaleMax = scaleMax / 6
            End If
            ' Every segment must have at least one item, since Items(0) is read here and in the
            ' loop.
            Dim n0 As New sNodeCl With {.x = L(0).Items(0).N1.x, .y = (L(0).Items(0).N1.y)}
            x1 = x1 + Mod_Math.Node_DistancePlan(NodeStart, n0)
            For Each i In L
                Dim mydist As New List(Of Double)
                ' The gap from the previous segment's end node to this segment's first point is
                ' added, so unconnected segments keep their spacing; for the first segment n0 is
                ' that point and the gap is 0.
                mydist.Add(x1 + Mod_Math.Node_DistancePlan(n0, i.Items(0).N1))
                If i.MyDPsection.GRP IsNot Nothing Then i.MyDPsection.GRP.Dispose()
                i.MyDPsection.GRP = New Drawing2D.GraphicsPath
                For k = 1 To i.Items.Count - 1
                    myd = Mod_Math.Node_DistancePlan(i.Items(k - 1).N1, i.Items(k).N1)
                    ' mydist(k) is the cumulative position of point k; e.g. XposStart=0, NodeStart
                    ' (0,0), first point (3,4) and a 10-unit step give mydist = 5, 15.
                    mydist.Add(mydist(k - 1) + myd)


                    Dim p1 As ItemLinePoint = i.Items(k - 1)
                    Dim p2 As ItemLinePoint = i.Items(k)
                    For ns = 0 To p1.Sections.Count - 1
                        Dim s1 As MOD_Tunnels.SectionForExtraction = p1.Sections(ns)
                        Dim s2 As MOD_Tunnels.SectionForExtraction = p2.Sections(ns)
                        ' iYMIN below 0 means the extremes are not yet computed; SetMinYminYmax
                        ' fills iYMIN and iYMAX before they are used as indices.
                        If s1.outer.iYMIN < 0 Then s1.outer.SetMinYminYmax()
                        If s2.outer.iYMIN < 0 Then s2.outer.SetMinYminYmax()
                        If p2.Sections(ns).Type = MOD_Tunnels.TypeIntersection.intersec Then

                            'disegno la tunnelsezione in termini di outer polygon

                            myP4(0).X = xo + (mydist(k - 1) - MyG.Xmin) * MyG.ScaleX
                            ' The quad has vertical sides at the two cumulative distances,
                            ' spanning the Z of the outer vertices at iYMIN and iYMAX of s1 and
                            ' then of s2.
                            myP4(0).Y = yo + (MyG.Ymax - (s1.outer.PT(s1.outer.iYMIN).Z)) * MyG.ScaleY
                            myP4(1).X = xo + (mydist(k - 1) - MyG.Xmin) * MyG.ScaleX
                            myP4(1).Y = yo + (MyG.Ymax - s1.outer.PT(s1.outer.iYMAX).Z) * MyG.ScaleY

                            myP4(2).X = xo + (mydist(k) - MyG.Xmin) * MyG.ScaleX
                            myP4(2).Y = yo + (MyG.Ymax - s2.outer.PT(s2.outer.iYMAX).Z) * MyG.ScaleY
                            myP4(3).X = xo + (mydist(k) - MyG.Xmin) * MyG.ScaleX
                            myP4(3).Y = yo + (MyG.Ymax - s2.outer.PT(s2.outer.iYMIN).Z) * MyG.ScaleY

                            Dim GRP As New Drawing2D.GraphicsPath
                            GRP.AddLines(myP4)
                            GRP.CloseFigure()
                            If i.IsActiveGeneral(MyN, p1, p2) Then
                                g.FillPath(MyB, GRP)
                                g.DrawPath(myP, GRP)
                                Dim fc(1) As Point
                                If MyG.ScaleX > scaleMax Then
                                    For kk = 0 To s1.outer.PT.Count - 1
                                        fc(0).X = xo + (mydist(k - 1) - MyG.Xmin) * MyG.ScaleX
                                        fc(0).Y = yo + (MyG.Ymax - s1.outer.PT(kk).Z) * MyG.ScaleY
                                        fc(1).X = xo + (mydist(k) - MyG.Xmin) * MyG.ScaleX
                                        fc(1).Y = yo + (MyG.Ymax - s2.outer.PT(kk).Z) * MyG.ScaleY
                                        g.DrawLines(myPnoActive, fc)
                                    Next
                                End If
                            Else
                                g.DrawPath(myPnoActive, GRP)
                            End If

                            i.MyDPsection.GRP.AddPath(GRP, False)
                            GRP.Dispose()
                        End If
                    Next
                Next
                ' Carrying the last node and distance forward makes the next segment's first
                ' mydist include the gap measured from here.
                n0 = i.Items(i.Items.Count - 1).N1.clone
                x1 = mydist(mydist.Count - 1)
            Next
            myP.Dispose()
            myPnoActive.Dispose()


        End Sub


    End Class

End Module
