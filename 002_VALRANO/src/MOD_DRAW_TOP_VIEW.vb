Imports System.Drawing.Drawing2D

Module MOD_DRAW_TOP_VIEW

    ''' <summary>
    ''' The top (plan) view of a 2D design section: the wall elements repeated along the wall line
    ''' (through ProjectPlanDraw.DrawPlan_WallSingle), the supports active in the stage, the
    ''' footings and buildings of the project, and the lagging between soldier piles.
    ''' Model coordinates go to the screen as Xo + (X − Xmin)·ScaleX, Yo + (Ymax − Y)·ScaleY.
    ''' </summary>
    Public Class DrawTopViewDeepEX

        Private Shared Function ScrX(ByRef MyG As MODgraphs.GraphSetting, ByVal Xo As Double, ByVal X As Double) As Single
            Return CSng(Xo + (X - MyG.Xmin) * MyG.ScaleX)
        End Function

        Private Shared Function ScrY(ByRef MyG As MODgraphs.GraphSetting, ByVal Yo As Double, ByVal Y As Double) As Single
            Return CSng(Yo + (MyG.Ymax - Y) * MyG.ScaleY)
        End Function

        ''' <summary>
        ''' Plan of the section at stage MyN in a Width × Height box at (Xo, Yo), centred on (Xc, Yc)
        ''' at SCLP pixels per length unit (SCL pixels per section unit).
        ''' </summary>
        Public Shared Sub DrawPlan(ByRef g As Graphics, ByRef MyG As MODgraphs.GraphSetting, ByVal MyN As Integer, ByRef MyWall As MOD_WallTemplate.WallInstance,
                                   ByRef Buildings As List(Of Building), ByRef Footings As List(Of Footing), ByRef MyST As Object, ByRef MyWater As Object,
                                   ByRef Supports As Object, ByVal Xc As Double, ByVal Yc As Double, ByVal SCLP As Double, ByVal SCL As Double,
                                   ByRef MyI As ProjectInformation, ByVal Xo As Integer, ByVal Yo As Integer, ByVal MyWidth As Integer, ByVal MyHeight As Integer,
                                   ByVal ShowNames As Boolean, ByVal ShowLoads As Boolean, ByRef DS As MOD_DesignSectionClass.DesignSection,
                                   ByVal OptDrawBlackWhite As Boolean, ByRef Wsec As Wall, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            If SCLP <= 0 Then Exit Sub
            Plan_Scales(MyG, Xc, Yc, SCLP, MyWidth, MyHeight)

            ' footings and buildings of the project
            If Footings IsNot Nothing Then
                For Each F In Footings
                    Try
                        If F.x >= MyG.Xmin AndAlso F.x <= MyG.Xmax AndAlso F.y >= MyG.Ymin AndAlso F.y <= MyG.Ymax Then
                            F.DrawPlan(g, Color.LightGray, MyN, MyG, Xo, Yo, SCLP, ShowLoads, ShowNames, MyI, P3)
                        End If
                    Catch ex As Exception
                    End Try
                Next
            End If
            If Buildings IsNot Nothing Then
                For Each B In Buildings
                    Try
                        B.DrawPlan(g, MyN, MyG, Xo, Yo, SCLP, MyI, ShowNames, Xc, Yc, P3)
                    Catch ex As Exception
                    End Try
                Next
            End If

            ' every wall of the section
            If DS IsNot Nothing Then
                For iw As Integer = 0 To DS.GetNumberOfWalls
                    Dim Wi As MOD_WallTemplate.WallInstance = DS.Staging(iw).MyWall
                    Dim Ws As Wall = If(iw = 0 AndAlso Wsec IsNot Nothing, Wsec, DS.GetWallSection(iw, P3))
                    If Wi Is Nothing OrElse Ws Is Nothing Then Continue For
                    DrawPlan_WallALL(g, Wi, Ws, MyG, SCLP, SCL, Xo, Yo, Color.White, MyI, 0.0, 0.0, Wi.X, Wi.Y, OptDrawBlackWhite, , , Nothing, ShowNames, Nothing, False, P3)
                Next
            ElseIf MyWall IsNot Nothing AndAlso Wsec IsNot Nothing Then
                DrawPlan_WallALL(g, MyWall, Wsec, MyG, SCLP, SCL, Xo, Yo, Color.White, MyI, 0.0, 0.0, MyWall.X, MyWall.Y, OptDrawBlackWhite, , , Nothing, ShowNames, Nothing, False, P3)
            End If

            ' supports active in the stage: a line in plan from the wall along their length, one per spacing
            If Supports Is Nothing Then Exit Sub
            Dim DrSide As Integer = -1
            Try
                If MyST IsNot Nothing Then DrSide = MyST.DR_Side
            Catch ex As Exception
            End Try
            Using Pn As New Pen(If(OptDrawBlackWhite, Color.Black, Color.DarkBlue), 2)
                For Each SP As MOD_Supports.Support In Supports
                    If SP.IsActive Is Nothing OrElse MyN < 0 OrElse MyN > SP.IsActive.GetUpperBound(0) OrElse Not SP.IsActive(MyN) Then Continue For
                    Dim X1 As Double = SP.X, X2 As Double
                    If DS IsNot Nothing AndAlso SP.WallIndexEnd >= 0 AndAlso SP.WallIndexEnd <= DS.GetNumberOfWalls AndAlso SP.WallIndexEnd <> SP.WallIndex Then
                        X2 = DS.Staging(SP.WallIndexEnd).MyWall.X
                    Else
                        X2 = X1 + If(DrSide = 1, 1, -1) * (SP.Lfree + SP.Lfix) * Math.Cos(SP.Angle * Math.PI / 180)
                    End If
                    Dim S As Double = If(SP.S > 0, SP.S, 1)
                    Dim y As Double = Math.Floor(MyG.Ymin / S) * S
                    While y <= MyG.Ymax
                        g.DrawLine(Pn, ScrX(MyG, Xo, X1), ScrY(MyG, Yo, y), ScrX(MyG, Xo, X2), ScrY(MyG, Yo, y))
                        y += S
                    End While
                Next
            End Using
        End Sub

        ''' <summary>
        ''' Draws the elements of wall section Wsec along the wall line through (Xw + Offset·cos, Yw),
        ''' turned ANGD degrees from the plan y axis, one every spacing S over the view.
        ''' </summary>
        Public Shared Sub DrawPlan_WallALL(ByRef g As Graphics, ByRef MyWi As MOD_WallTemplate.WallInstance, ByRef Wsec As Wall, ByRef MyG As MODgraphs.GraphSetting,
                                           ByVal SCLP As Double, ByVal SCL As Double, ByVal Xo As Double, ByVal Yo As Double, ByVal BackColor As Color,
                                           ByRef MyI As ProjectInformation, ByVal ANGD As Double, ByVal Offset As Double, ByVal Xw As Double, ByVal Yw As Double,
                                           ByVal OptDrawBlackWhite As Boolean, Optional ByVal nFrom As Integer = 0, Optional ByVal nTo As Integer = 0,
                                           Optional ByRef MyFont As Font = Nothing, Optional ByVal OptShowNames As Boolean = False,
                                           Optional ByRef CuttingPath As GraphicsPath = Nothing, Optional ByVal OptConsiderBounds As Boolean = False,
                                           Optional ByRef P3 As MOD_3D_Project.Project3D_Deep = Nothing)
            If Wsec Is Nothing Then Exit Sub
            Dim S As Double = If(Wsec.S > 0, Wsec.S, 1)
            Dim a As Double = ANGD * Math.PI / 180
            ' along the wall: the plan y axis turned by ANGD
            Dim ux As Double = -Math.Sin(a), uy As Double = Math.Cos(a)
            Dim x0 As Double = Xw + Offset * uy, y0 As Double = Yw - Offset * ux
            Dim kMin As Integer, kMax As Integer
            If nFrom <> 0 OrElse nTo <> 0 Then
                kMin = nFrom : kMax = nTo
            Else
                Dim Span As Double = Math.Max(MyG.Xmax - MyG.Xmin, MyG.Ymax - MyG.Ymin)
                kMax = CInt(Math.Ceiling(Span / S)) + 1 : kMin = -kMax
            End If
            Dim Up As Boolean = True
            Dim Inner As GraphicsPath = Nothing
            For k As Integer = kMin To kMax
                Dim x As Double = x0 + k * S * ux, y As Double = y0 + k * S * uy
                If x < MyG.Xmin - S OrElse x > MyG.Xmax + S OrElse y < MyG.Ymin - S OrElse y > MyG.Ymax + S Then Continue For
                Dim xi As Integer = CInt(ScrX(MyG, Xo, x)), yi As Integer = CInt(ScrY(MyG, Yo, y))
                Dim Th As Double = 90 + ANGD
                Try
                    ProjectPlanDraw.DrawPlan_WallSingle(g, Wsec, Th, xi, yi, Up, SCL, SCLP, Color.LightGray, OptDrawBlackWhite, OptConsiderBounds, CuttingPath, Inner, P3)
                Catch ex As Exception
                    Draw_CustomSection(g, Wsec, Th, xi, yi, SCLP, Color.LightGray, MyI)
                End Try
                Up = Not Up
            Next
            If OptShowNames AndAlso MyWi IsNot Nothing Then
                Using F As New Font("Arial", 8)
                    g.DrawString(MyWi.Name, If(MyFont, F), Brushes.Black, ScrX(MyG, Xo, x0) + 4, ScrY(MyG, Yo, y0) + 4)
                End Using
            End If
        End Sub

        ''' <summary>A wall element of custom section: a W × S rectangle (lengths) centred at (x1, y1) on screen, turned THETA degrees.</summary>
        Public Shared Sub Draw_CustomSection(ByRef g As Graphics, ByRef MyW As Wall, ByVal THETA As Double, ByVal x1 As Double, ByVal y1 As Double,
                                             ByVal SCLP As Double, ByVal FillColor As Color, ByRef MyI As ProjectInformation)
            If MyW Is Nothing Then Exit Sub
            Dim hw As Double = 0.5 * MyW.W * SCLP, hs As Double = 0.45 * If(MyW.S > 0, MyW.S, MyW.W) * SCLP
            Dim a As Double = -THETA * Math.PI / 180
            Dim c As Double = Math.Cos(a), s As Double = Math.Sin(a)
            Dim P(3) As PointF
            Dim cx() As Double = {-hs, hs, hs, -hs}, cy() As Double = {-hw, -hw, hw, hw}
            For i As Integer = 0 To 3
                P(i) = New PointF(CSng(x1 + cx(i) * c - cy(i) * s), CSng(y1 + cx(i) * s + cy(i) * c))
            Next
            Using B As New SolidBrush(FillColor)
                g.FillPolygon(B, P)
            End Using
            g.DrawPolygon(Pens.Black, P)
        End Sub

        ''' <summary>
        ''' One timber lagging board at (X, Y) (model), Length long along the direction ANGD + 90°
        ''' and Thick thick, drawn in FillColor with an edge of EdgeColor.
        ''' </summary>
        Public Shared Sub DrawPlan_TimberLagging(ByRef g As Graphics, ByRef MyG As MODgraphs.GraphSetting, ByVal Thick As Double, ByVal X As Double, ByVal Y As Double,
                                                 ByVal Length As Double, ByVal ANGD As Double, ByVal Xo As Double, ByVal Yo As Double, ByVal EdgeColor As Color,
                                                 ByVal SCLP As Double, ByVal FillColor As Color)
            Dim P() As PointF = BoardCorners(MyG, Thick, X, Y, Length, ANGD, Xo, Yo)
            Using B As New SolidBrush(FillColor)
                g.FillPolygon(B, P)
            End Using
            Using Pn As New Pen(EdgeColor)
                g.DrawPolygon(Pn, P)
            End Using
        End Sub

        ''' <summary>
        ''' One concrete lagging panel at (X, Y): a board as in timber lagging, bent to an arch of
        ''' ArcAngle degrees over its length (straight for 0).
        ''' </summary>
        Public Shared Sub DrawPlan_ConcreteLagging(ByRef g As Graphics, ByRef MyG As MODgraphs.GraphSetting, ByVal Thick As Double, ByVal X As Double, ByVal Y As Double,
                                                   ByVal Length As Double, ByVal ANGD As Double, ByVal Xo As Double, ByVal Yo As Double, ByVal EdgeColor As Color,
                                                   ByVal SCLP As Double, ByVal ArcAngle As Double)
            If Math.Abs(ArcAngle) < 0.001 Then
                Dim P() As PointF = BoardCorners(MyG, Thick, X, Y, Length, ANGD, Xo, Yo)
                g.FillPolygon(Brushes.LightGray, P)
                Using Pn As New Pen(EdgeColor)
                    g.DrawPolygon(Pn, P)
                End Using
                Exit Sub
            End If
            ' arch through both ends of the chord, its crown R·(1 − cos(θ/2)) off the chord towards ANGD
            Dim a As Double = (ANGD + 90) * Math.PI / 180, n As Double = ANGD * Math.PI / 180
            Dim th As Double = Math.Abs(ArcAngle) * Math.PI / 180
            Dim R As Double = Length / (2 * Math.Sin(th / 2))
            Const nSeg As Integer = 12
            Dim P2(nSeg) As PointF
            For i As Integer = 0 To nSeg
                Dim t As Double = -th / 2 + th * i / nSeg
                Dim along As Double = R * Math.Sin(t), across As Double = R * Math.Cos(t) - R * Math.Cos(th / 2)
                Dim px As Double = X + along * Math.Cos(a) + across * Math.Cos(n)
                Dim py As Double = Y + along * Math.Sin(a) + across * Math.Sin(n)
                P2(i) = New PointF(ScrX(MyG, Xo, px), ScrY(MyG, Yo, py))
            Next
            Using Pn As New Pen(EdgeColor, CSng(Math.Max(1, Thick * MyG.ScaleX)))
                g.DrawLines(Pn, P2)
            End Using
        End Sub

        Private Shared Function BoardCorners(ByRef MyG As MODgraphs.GraphSetting, ByVal Thick As Double, ByVal X As Double, ByVal Y As Double,
                                             ByVal Length As Double, ByVal ANGD As Double, ByVal Xo As Double, ByVal Yo As Double) As PointF()
            Dim a As Double = (ANGD + 90) * Math.PI / 180, n As Double = ANGD * Math.PI / 180
            Dim hl As Double = Length / 2, ht As Double = Thick / 2
            Dim P(3) As PointF
            Dim sl() As Double = {-hl, hl, hl, -hl}, st() As Double = {-ht, -ht, ht, ht}
            For i As Integer = 0 To 3
                Dim px As Double = X + sl(i) * Math.Cos(a) + st(i) * Math.Cos(n)
                Dim py As Double = Y + sl(i) * Math.Sin(a) + st(i) * Math.Sin(n)
                P(i) = New PointF(ScrX(MyG, Xo, px), ScrY(MyG, Yo, py))
            Next
            Return P
        End Function

    End Class

End Module
