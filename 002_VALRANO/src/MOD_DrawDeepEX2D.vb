''' <summary>
''' The drawing options and helpers of the section and result views: which results are shown
''' (DrawMyResults, the Show_* options), how each result curve is drawn (DrawResultsSettings), the
''' fonts, and the primitives (arrows, leaders, dimensions, marks, axes, tables, sections) the
''' drawing routines call. Screen points are pixels; model points go to the screen as
''' Xo + (x - Xmin)·ScaleX, Yo + (Ymax - y)·ScaleY.
''' </summary>
Module MOD_DrawDeepEX2D

    Public MyFontSmall As New Font("Arial", 7, FontStyle.Regular)
    Public MyFontMedium As New Font("Arial", 8, FontStyle.Regular)
    Public MyFontLarge As New Font("Arial", 10, FontStyle.Regular)

    ''' <summary>Which result diagrams are drawn, by result index (0 lateral pressures, 8 moments, 9 shears, 10 displacements, 25 stress-check colours ...).</summary>
    Public DrawMyResults(99) As Boolean
    ''' <summary>How each result diagram is drawn, by the same index as DrawMyResults.</summary>
    Public DrawResultsSettings() As DataSeriesSettings = DefaultDrawResultsSettings()

    ''' <summary>Indices of the waler result diagrams in DrawResultsSettings (line load per row, shears, axial forces).</summary>
    Public Enum eDeepExWalerRESULTS
        _ReactionPerRow = 3
        _shearS = 9
        _axial = 28
    End Enum

    Public Show_MinMax As Boolean = True
    ''' <summary>Coordinate axes along the edges of the plan view.</summary>
    Public ShowAxes As Boolean
    Public Show_Dimensions As Boolean
    Public Show_Envelopes As Boolean
    Public Show_GlobalEnvelopes As Boolean
    Public Show_CapacityM As Boolean
    Public Show_CapacityV As Boolean
    Public Show_Ratio_Combined As Boolean
    Public Show_Ratio_Moment As Boolean
    Public Show_Ratio_Shear As Boolean
    Public Show_Assumptions As Boolean
    Public Show_XY As Boolean
    Public Show_Reinforcement As Boolean = True
    ''' <summary>Warn when soil springs are not level (cleared after the first warning of a run).</summary>
    Public Show_SpringNONLEVEL As Boolean = True
    Public Auto_SoilKP_Caquot As Boolean
    ''' <summary>Fills are drawn see-through when ShowTransparentModel is set, with opacity ShowTransparentLevel (0 to 255).</summary>
    Public ShowTransparentModel As Boolean
    Public ShowTransparentLevel As Integer = 120
    ''' <summary>The lowest opacity supports are drawn with, however see-through the model is.</summary>
    Public ShowTransparentMinSupports As Integer = 60
    ''' <summary>Paper style: drawings as for print (fixed see-through level, inactive items left out).</summary>
    Public OptionDrawPaperStyle As Boolean
    ''' <summary>Index of the wall whose results are shown (0 left, 1 right; negative: all).</summary>
    Public nWINDEX As Integer
    ''' <summary>Axis labels: 0 centred on the tick, 1 left-aligned after the tick, 2 right-aligned before it.</summary>
    Public Note_Justification As Integer

    Private ReadOnly SystemColors() As Color = {Color.Khaki, Color.SandyBrown, Color.LightSteelBlue, Color.DarkKhaki, Color.Tan,
        Color.LightGreen, Color.Plum, Color.LightSalmon, Color.Wheat, Color.PaleTurquoise, Color.BurlyWood, Color.Thistle,
        Color.PaleGoldenrod, Color.LightSkyBlue, Color.Peru, Color.MediumAquamarine}

#Region "Settings and colours"

    Private Function DefaultDrawResultsSettings() As DataSeriesSettings()
        Dim S(99) As DataSeriesSettings
        Dim C() As Color = {Color.Red, Color.Blue, Color.Green, Color.DarkOrange, Color.Purple, Color.Brown, Color.Teal, Color.Magenta, Color.Crimson, Color.RoyalBlue}
        For i As Integer = 0 To S.GetUpperBound(0)
            DefaultSingleDataSeriesSettings(S(i), C(i Mod C.Length))
        Next
        ' The titles of the wall diagrams: soil pressures, moments, shears, deflections, support reactions.
        S(0).ShortTitle = "Pressures" : S(8).ShortTitle = "Moment" : S(9).ShortTitle = "Shear" : S(10).ShortTitle = "Deflection" : S(13).ShortTitle = "Reactions"
        Return S
    End Function

    ''' <summary>A plain series in colour C: a line of width 1, no marks, filled see-through in the same colour.</summary>
    Public Sub DefaultSingleDataSeriesSettings(ByRef S As DataSeriesSettings, ByVal C As Color)
        S.ForeColor = C
        S.BackColor = Color.White
        S.UseBackColor = False
        S.MarkSize = 4
        S.MarkStyle = 0
        S.MyPen = New Pen(C, 1)
        S.MyFillBrush = New SolidBrush(Color.FromArgb(90, C))
        S.UseLine = True
        S.AutoLine = True
        S.FillSeries = False
        S.ShowArrows = False
        S.ShortTitle = ""
        S.CustomType = DataSeriesSettings.CurveTypeEnum.Curve
    End Sub

    ''' <summary>C with opacity Level (0 to 255) when Transparent, else C unchanged.</summary>
    Public Function ReturnColor(ByVal Transparent As Boolean, ByVal Level As Double, ByVal C As Color) As Color
        If Not Transparent Then Return C
        Return Color.FromArgb(CInt(Math.Max(0, Math.Min(255, Level))), C.R, C.G, C.B)
    End Function

    ''' <summary>A colour of the program's palette for item Index (soils ...), repeating after the last.</summary>
    Public Function GetSystemColor(ByVal Index As Integer) As Color
        Return SystemColors(Math.Abs(Index) Mod SystemColors.Length)
    End Function

    ''' <summary>The AutoCAD colour index (1 to 255 but 7, as text) whose colour is nearest to C.</summary>
    Public Function getClosestDXFcolorByRGB(ByVal C As Color) As String
        Dim Best As Integer = 8, BestD As Double = Double.MaxValue
        For i As Integer = 1 To 255
            ' 7 is drawn black or white by the viewer's background, so it matches no fill colour
            If i = 7 Then Continue For
            Dim A As Color = CalnotoCad.sEntityGeneric.aciToColor(i)
            Dim D As Double = (CInt(A.R) - C.R) ^ 2 + (CInt(A.G) - C.G) ^ 2 + (CInt(A.B) - C.B) ^ 2
            If D < BestD Then
                BestD = D
                Best = i
            End If
        Next
        Return CStr(Best)
    End Function

#End Region

#Region "Text"

    ''' <summary>Text turned by Angle degrees (clockwise on the screen) about its upper left corner at (X, Y).</summary>
    Public Sub RotateString(ByRef g As Graphics, ByVal Text As Object, ByVal Angle As Double, ByVal X As Double, ByVal Y As Double, ByVal MyFont As Font, Optional ByVal MyBrush As Brush = Nothing)
        Dim S As Drawing2D.GraphicsState = g.Save()
        g.TranslateTransform(CSng(X), CSng(Y))
        g.RotateTransform(CSng(Angle))
        g.DrawString(CStr(Text), MyFont, If(MyBrush, Brushes.Black), 0, 0)
        g.Restore(S)
    End Sub

    ''' <summary>Text turned by Angle degrees about its centre at (X, Y); with ClearBack on a white box.</summary>
    Public Sub RotateStringCentered(ByRef g As Graphics, ByVal Text As Object, ByVal Angle As Double, ByVal X As Double, ByVal Y As Double, ByVal MyFont As Font, ByVal ClearBack As Boolean)
        Dim T As String = CStr(Text)
        Dim SZ As SizeF = g.MeasureString(T, MyFont)
        Dim S As Drawing2D.GraphicsState = g.Save()
        g.TranslateTransform(CSng(X), CSng(Y))
        g.RotateTransform(CSng(Angle))
        If ClearBack Then g.FillRectangle(Brushes.White, -SZ.Width / 2, -SZ.Height / 2, SZ.Width, SZ.Height)
        g.DrawString(T, MyFont, Brushes.Black, -SZ.Width / 2, -SZ.Height / 2)
        g.Restore(S)
    End Sub

    ''' <summary>Text centred on (X, Y), turned by Angle degrees.</summary>
    Public Sub DrawRotatedText(ByRef g As Graphics, ByVal Text As Object, ByVal Angle As Double, ByVal X As Double, ByVal Y As Double, ByVal MyFont As Font, ByVal MyBrush As Brush)
        Dim T As String = CStr(Text)
        Dim SZ As SizeF = g.MeasureString(T, MyFont)
        Dim S As Drawing2D.GraphicsState = g.Save()
        g.TranslateTransform(CSng(X), CSng(Y))
        g.RotateTransform(CSng(Angle))
        g.DrawString(T, MyFont, MyBrush, -SZ.Width / 2, -SZ.Height / 2)
        g.Restore(S)
    End Sub

#End Region

#Region "Arrows, leaders, marks"

    Private Sub ArrowHead(ByRef g As Graphics, ByVal Tip As PointF, ByVal FromPt As PointF, ByVal Size As Double, ByVal C As Color)
        Dim L As Double = Math.Sqrt((Tip.X - FromPt.X) ^ 2 + (Tip.Y - FromPt.Y) ^ 2)
        If L < 0.5 Or Size <= 0 Then Exit Sub
        Size = Math.Min(Size, L)
        Dim a As Double = Math.Atan2(Tip.Y - FromPt.Y, Tip.X - FromPt.X)
        Dim H() As PointF = {Tip,
            New PointF(CSng(Tip.X - Size * Math.Cos(a - Math.PI / 8)), CSng(Tip.Y - Size * Math.Sin(a - Math.PI / 8))),
            New PointF(CSng(Tip.X - Size * Math.Cos(a + Math.PI / 8)), CSng(Tip.Y - Size * Math.Sin(a + Math.PI / 8)))}
        Using B As New SolidBrush(C)
            g.FillPolygon(B, H)
        End Using
    End Sub

    ''' <summary>
    ''' A load arrow with its head at (X, Y) and its tail Length pixels back along the screen
    ''' direction Angle (radians, PI/2 points down): tail = (X - Length·cos, Y - Length·sin). A
    ''' negative Length puts the tail on the other side. HeadSize is the head's length in pixels;
    ''' Text is written at the tail, turned by TextAngle degrees.
    ''' </summary>
    Public Sub DrawLeader(ByRef g As Graphics, ByVal X As Double, ByVal Y As Double, ByVal Length As Double, ByVal Angle As Double, ByVal HeadSize As Double, ByVal TextAngle As Double, ByVal Text As Object, ByVal MyPen As Pen, ByVal MyFont As Font)
        Dim Tip As New PointF(CSng(X), CSng(Y))
        Dim Tail As New PointF(CSng(X - Length * Math.Cos(Angle)), CSng(Y - Length * Math.Sin(Angle)))
        g.DrawLine(MyPen, Tail, Tip)
        ArrowHead(g, Tip, Tail, HeadSize, MyPen.Color)
        Dim T As String = CStr(Text)
        If T <> "" AndAlso MyFont IsNot Nothing Then
            Using B As New SolidBrush(MyPen.Color)
                Dim SZ As SizeF = g.MeasureString(T, MyFont)
                ' the text goes just beyond the tail
                Dim tx As Double = Tail.X - Math.Sign(Length) * Math.Cos(Angle) * SZ.Width / 2 - SZ.Width / 2
                Dim ty As Double = Tail.Y - Math.Sign(Length) * Math.Sin(Angle) * SZ.Height / 2 - SZ.Height / 2
                If TextAngle = 0 Then
                    g.DrawString(T, MyFont, B, CSng(tx), CSng(ty))
                Else
                    RotateString(g, T, TextAngle, tx, ty, MyFont, B)
                End If
            End Using
        End If
    End Sub

    ''' <summary>
    ''' An arrow pointing to (X, Y), Length pixels long, coming from the model direction Angle
    ''' (radians, counter-clockwise from x, y up): tail = (X + Length·cos, Y - Length·sin). The
    ''' text goes at the tail, TextOffset pixels further out.
    ''' </summary>
    Public Sub DrawLeaderTo(ByRef g As Graphics, ByVal X As Double, ByVal Y As Double, ByVal Length As Double, ByVal Angle As Double, ByVal HeadSize As Double, ByVal TextAngle As Double, ByVal Text As Object, ByVal MyPen As Pen, ByVal MyFont As Font, ByVal TextOffset As Double)
        Dim Tip As New PointF(CSng(X), CSng(Y))
        Dim Tail As New PointF(CSng(X + Length * Math.Cos(Angle)), CSng(Y - Length * Math.Sin(Angle)))
        g.DrawLine(MyPen, Tail, Tip)
        ArrowHead(g, Tip, Tail, HeadSize, MyPen.Color)
        Dim T As String = CStr(Text)
        If T <> "" AndAlso MyFont IsNot Nothing Then
            Dim d As Double = Math.Sign(Length) * TextOffset
            Dim tx As Double = Tail.X + d * Math.Cos(Angle)
            Dim ty As Double = Tail.Y - d * Math.Sin(Angle)
            Using B As New SolidBrush(MyPen.Color)
                RotateString(g, T, TextAngle, tx, ty, MyFont, B)
            End Using
        End If
    End Sub

    ''' <summary>
    ''' A curved arrow: an arc of Radius pixels about (X, Y) from AngleStart to AngleEnd (radians,
    ''' counter-clockwise, y up) with its head at AngleEnd, and Text beside the head.
    ''' </summary>
    Public Sub DrawLeaderAngle(ByRef g As Graphics, ByVal X As Double, ByVal Y As Double, ByVal AngleStart As Double, ByVal AngleEnd As Double, ByVal PenWidth As Double, ByVal HeadSize As Double, ByVal Radius As Double, ByVal Text As Object, ByVal MyColor As Color, Optional ByVal MyFont As Font = Nothing)
        If MyFont Is Nothing Then MyFont = MyFontSmall
        Using P As New Pen(MyColor, CSng(PenWidth))
            ' GDI angles are degrees clockwise on the screen
            Dim a0 As Single = CSng(-AngleStart * 180 / Math.PI)
            Dim sweep As Single = CSng(-(AngleEnd - AngleStart) * 180 / Math.PI)
            If Math.Abs(sweep) > 0.01 Then g.DrawArc(P, CSng(X - Radius), CSng(Y - Radius), CSng(2 * Radius), CSng(2 * Radius), a0, sweep)
            Dim Tip As New PointF(CSng(X + Radius * Math.Cos(AngleEnd)), CSng(Y - Radius * Math.Sin(AngleEnd)))
            ' the head points along the arc's tangent at its end
            Dim s As Double = Math.Sign(AngleEnd - AngleStart)
            Dim Back As New PointF(CSng(Tip.X + s * HeadSize * Math.Sin(AngleEnd)), CSng(Tip.Y + s * HeadSize * Math.Cos(AngleEnd)))
            ArrowHead(g, Tip, Back, HeadSize, MyColor)
            Using B As New SolidBrush(MyColor)
                g.DrawString(CStr(Text), MyFont, B, Tip.X + 2, Tip.Y)
            End Using
        End Using
    End Sub

    ''' <summary>An arrow with its head at (X2, Y2), drawn with a pen of PenWidth and a head of HeadSize pixels; with ShowText the text at the tail.</summary>
    Public Sub Draw_Arrow_FromToGR(ByRef g As Graphics, ByVal PenWidth As Double, ByVal HeadSize As Double, ByVal X1 As Double, ByVal Y1 As Double, ByVal X2 As Double, ByVal Y2 As Double, ByVal Text As Object, ByVal ShowText As Boolean, ByVal MyColor As Color, ByVal MyFont As Font)
        Using P As New Pen(MyColor, CSng(PenWidth))
            g.DrawLine(P, CSng(X1), CSng(Y1), CSng(X2), CSng(Y2))
        End Using
        ArrowHead(g, New PointF(CSng(X2), CSng(Y2)), New PointF(CSng(X1), CSng(Y1)), HeadSize, MyColor)
        If ShowText AndAlso CStr(Text) <> "" Then
            Using B As New SolidBrush(MyColor)
                g.DrawString(CStr(Text), MyFont, B, CSng(X1), CSng(Y1))
            End Using
        End If
    End Sub

    ''' <summary>
    ''' An arrow from (X, Y) Length pixels along the model direction Angle (radians, y up), with a
    ''' head of HeadSize pixels at its far end; with ShowText the value beside the head.
    ''' </summary>
    Public Sub Draw_Arrow_From(ByRef g As Graphics, ByVal HeadSize As Double, ByVal X As Double, ByVal Y As Double, ByVal Length As Double, ByVal Angle As Double, ByVal Value As Object, ByVal ShowText As Boolean, ByVal MyPen As Pen, ByVal MyFont As Font)
        Dim X2 As Double = X + Length * Math.Cos(Angle)
        Dim Y2 As Double = Y - Length * Math.Sin(Angle)
        g.DrawLine(MyPen, CSng(X), CSng(Y), CSng(X2), CSng(Y2))
        ArrowHead(g, New PointF(CSng(X2), CSng(Y2)), New PointF(CSng(X), CSng(Y)), HeadSize, MyPen.Color)
        If ShowText Then
            Using B As New SolidBrush(MyPen.Color)
                g.DrawString(CStr(Value), MyFont, B, CSng(X2), CSng(Y2))
            End Using
        End If
    End Sub

    ''' <summary>The outline of a mark of Style (0 circle, 1 square, 2 triangle, 3 diamond, 4 cross, 5 x) and Size pixels about (X, Y).</summary>
    Private Function MarkPath(ByVal Style As Integer, ByVal X As Single, ByVal Y As Single, ByVal Size As Single) As Drawing2D.GraphicsPath
        Dim P As New Drawing2D.GraphicsPath
        Dim h As Single = Size / 2
        Select Case Style
            Case 1
                P.AddRectangle(New RectangleF(X - h, Y - h, Size, Size))
            Case 2
                P.AddPolygon({New PointF(X, Y - h), New PointF(X + h, Y + h), New PointF(X - h, Y + h)})
            Case 3
                P.AddPolygon({New PointF(X, Y - h), New PointF(X + h, Y), New PointF(X, Y + h), New PointF(X - h, Y)})
            Case 4
                P.AddLine(X - h, Y, X + h, Y)
                P.StartFigure()
                P.AddLine(X, Y - h, X, Y + h)
            Case 5
                P.AddLine(X - h, Y - h, X + h, Y + h)
                P.StartFigure()
                P.AddLine(X - h, Y + h, X + h, Y - h)
            Case Else
                P.AddEllipse(X - h, Y - h, Size, Size)
        End Select
        Return P
    End Function

    ''' <summary>A mark of the series' MarkStyle and MarkSize at (X, Y): outlined in ForeColor, filled with BackColor when UseBackColor.</summary>
    Public Sub DrawMark(ByRef g As Graphics, ByVal X As Double, ByVal Y As Double, ByVal S As DataSeriesSettings)
        Dim Size As Single = CSng(If(S.MarkSize > 0, S.MarkSize, 4)) * 2
        Using P As Drawing2D.GraphicsPath = MarkPath(S.MarkStyle, CSng(X), CSng(Y), Size), Pn As New Pen(S.ForeColor)
            If S.UseBackColor Then
                Using B As New SolidBrush(S.BackColor)
                    g.FillPath(B, P)
                End Using
            End If
            g.DrawPath(Pn, P)
        End Using
    End Sub

    ''' <summary>
    ''' A mark of Style and Size pixels at (X, Y), filled when Filled. With GRP, the mark's outline
    ''' is added to that detection path.
    ''' </summary>
    Public Sub DrawSimpleMark(ByRef g As Graphics, ByVal X As Double, ByVal Y As Double, ByVal Style As Integer, ByVal Filled As Boolean, ByVal Size As Double, Optional ByVal MyPen As Pen = Nothing, Optional ByVal MyBrush As Brush = Nothing, Optional ByRef GRP As Drawing2D.GraphicsPath = Nothing)
        Using P As Drawing2D.GraphicsPath = MarkPath(Style, CSng(X), CSng(Y), CSng(Size))
            If Filled Then g.FillPath(If(MyBrush, Brushes.Black), P)
            g.DrawPath(If(MyPen, Pens.Black), P)
            If GRP IsNot Nothing Then GRP.AddPath(P, False)
        End Using
    End Sub

    ''' <summary>The water-table symbol: a triangle pointing down at (X, Y), with level lines under it when WithLines.</summary>
    Public Sub DrawWaterMark(ByRef g As Graphics, ByVal X As Double, ByVal Y As Double, ByVal WithLines As Boolean, ByVal Opacity As Integer)
        Dim a As Integer = Math.Max(60, Math.Min(255, Opacity))
        Dim x0 As Single = CSng(X), y0 As Single = CSng(Y)
        Using B As New SolidBrush(Color.FromArgb(a, Color.DodgerBlue)), P As New Pen(Color.Blue)
            Dim T() As PointF = {New PointF(x0, y0), New PointF(x0 - 6, y0 - 10), New PointF(x0 + 6, y0 - 10)}
            g.FillPolygon(B, T)
            g.DrawPolygon(P, T)
            If WithLines Then
                g.DrawLine(P, x0 - 10, y0 + 3, x0 + 10, y0 + 3)
                g.DrawLine(P, x0 - 6, y0 + 6, x0 + 6, y0 + 6)
                g.DrawLine(P, x0 - 3, y0 + 9, x0 + 3, y0 + 9)
            End If
        End Using
    End Sub

#End Region

#Region "Dimensions"

    ''' <summary>
    ''' A dimension between the screen points (X1, Y1) and (X2, Y2): the dimension line drawn
    ''' Offset pixels to the left of the direction 1 to 2 (right when negative), extension lines
    ''' ExtLength pixels beyond it, ticks at both ends and Text at the middle.
    ''' </summary>
    Public Sub DrawDimension(ByRef g As Graphics, ByVal X1 As Double, ByVal Y1 As Double, ByVal X2 As Double, ByVal Y2 As Double, ByVal ExtLength As Double, ByVal Offset As Double, ByVal Text As Object, ByVal MyColor As Color, ByVal MyFont As Font)
        Dim L As Double = Math.Sqrt((X2 - X1) ^ 2 + (Y2 - Y1) ^ 2)
        If L < 0.001 Then Exit Sub
        ' unit normal to the left of 1 -> 2 on the screen
        Dim nx As Double = (Y2 - Y1) / L, ny As Double = -(X2 - X1) / L
        Dim a1 As New PointF(CSng(X1 + nx * Offset), CSng(Y1 + ny * Offset))
        Dim a2 As New PointF(CSng(X2 + nx * Offset), CSng(Y2 + ny * Offset))
        Dim s As Double = If(Offset < 0, -1, 1)
        Using P As New Pen(MyColor), B As New SolidBrush(MyColor)
            g.DrawLine(P, CSng(X1), CSng(Y1), CSng(a1.X + nx * s * ExtLength / 2), CSng(a1.Y + ny * s * ExtLength / 2))
            g.DrawLine(P, CSng(X2), CSng(Y2), CSng(a2.X + nx * s * ExtLength / 2), CSng(a2.Y + ny * s * ExtLength / 2))
            g.DrawLine(P, a1, a2)
            ArrowHead(g, a1, a2, 6, MyColor)
            ArrowHead(g, a2, a1, 6, MyColor)
            Dim T As String = CStr(Text)
            Dim ang As Double = Math.Atan2(Y2 - Y1, X2 - X1) * 180 / Math.PI
            If ang > 90 Then ang -= 180
            If ang < -90 Then ang += 180
            Dim SZ As SizeF = g.MeasureString(T, MyFont)
            Dim cx As Double = (a1.X + a2.X) / 2 + nx * s * SZ.Height / 2
            Dim cy As Double = (a1.Y + a2.Y) / 2 + ny * s * SZ.Height / 2
            Dim St As Drawing2D.GraphicsState = g.Save()
            g.TranslateTransform(CSng(cx), CSng(cy))
            g.RotateTransform(CSng(ang))
            g.DrawString(T, MyFont, B, -SZ.Width / 2, -SZ.Height / 2)
            g.Restore(St)
        End Using
    End Sub

    ''' <summary>A dimension between two model points (X, Y), drawn at the plan's scale: Xo + (x - Xmin)·ScaleX, Yo + (Ymax - y)·ScaleY.</summary>
    Public Sub DrawDimensionNodes(ByRef g As Graphics, ByVal P1 As MOD_Draw2DPlan.NODE, ByVal P2 As MOD_Draw2DPlan.NODE, ByVal ExtLength As Double, ByVal Offset As Double, ByVal Text As Object, ByVal MyColor As Color, ByVal MyFont As Font, ByVal Xo As Double, ByVal Yo As Double, ByVal SCLP As Double, ByRef MyG As GraphSetting)
        Dim sx As Double = If(MyG.ScaleX <> 0, MyG.ScaleX, SCLP), sy As Double = If(MyG.ScaleY <> 0, MyG.ScaleY, SCLP)
        DrawDimension(g, Xo + (P1.X - MyG.Xmin) * sx, Yo + (MyG.Ymax - P1.Y) * sy, Xo + (P2.X - MyG.Xmin) * sx, Yo + (MyG.Ymax - P2.Y) * sy, ExtLength, Offset, Text, MyColor, MyFont)
    End Sub

#End Region

#Region "Graphs"

    ''' <summary>Screen x of the value X on a graph whose axis starts at Xstart (Xmax at the start when ReverseX).</summary>
    Private Function GraphX(ByVal X As Double, ByRef MyG As GraphSetting, ByVal ScaleX As Double, ByVal Xstart As Double) As Single
        If MyG.ReverseX Then Return CSng(Xstart + (MyG.Xmax - X) * ScaleX)
        Return CSng(Xstart + (X - MyG.Xmin) * ScaleX)
    End Function

    ''' <summary>Screen y of the value Y on a graph whose top is at Ytop: Ymax at the top, or Ymin at the top when ReverseY.</summary>
    Private Function GraphY(ByVal Y As Double, ByRef MyG As GraphSetting, ByVal Ytop As Double) As Single
        If MyG.ReverseY Then Return CSng(Ytop + (Y - MyG.Ymin) * MyG.ScaleY)
        Return CSng(Ytop + (MyG.Ymax - Y) * MyG.ScaleY)
    End Function

    Private Function NiceStep(ByVal Range As Double) As Double
        If Range <= 0 Or Double.IsNaN(Range) Or Double.IsInfinity(Range) Then Return 1
        Dim Raw As Double = Range / 5
        Dim M As Double = 10 ^ Math.Floor(Math.Log10(Raw))
        For Each f As Double In {1.0#, 2.0#, 2.5#, 5.0#, 10.0#}
            If f * M >= Raw Then Return f * M
        Next
        Return 10 * M
    End Function

    Private Sub DrawLabel(ByRef g As Graphics, ByVal T As String, ByVal F As Font, ByVal X As Single, ByVal Y As Single)
        Dim SZ As SizeF = g.MeasureString(T, F)
        Select Case Note_Justification
            Case 1 : g.DrawString(T, F, Brushes.Black, X + 1, Y)
            Case 2 : g.DrawString(T, F, Brushes.Black, X - SZ.Width - 1, Y)
            Case Else : g.DrawString(T, F, Brushes.Black, X - SZ.Width / 2, Y)
        End Select
    End Sub

    ''' <summary>
    ''' A horizontal value axis at height Y, starting at Xstart and running (Xmax - Xmin)·ScaleX
    ''' pixels: major ticks every MajorGridX (a round step when 0) with their values above the axis,
    ''' minor ticks every MinorGridX when UseMinorTickX, and Xtitle above the values.
    ''' </summary>
    Public Sub DrawXAxis(ByRef g As Graphics, ByVal Xstart As Double, ByVal Y As Double, ByRef MyG As GraphSetting, ByVal FontTitle As Font, ByVal MyFont As Font)
        Dim Len As Double = (MyG.Xmax - MyG.Xmin) * MyG.ScaleX
        If Double.IsNaN(Len) Or Double.IsInfinity(Len) Then Exit Sub
        Dim P As Pen = If(MyG.XaxisPen, Pens.Black)
        g.DrawLine(P, CSng(Xstart), CSng(Y), CSng(Xstart + Len), CSng(Y))
        Dim Stp As Double = If(MyG.MajorGridX > 0, MyG.MajorGridX, NiceStep(MyG.Xmax - MyG.Xmin))
        Dim TS As Integer = If(MyG.TickSizeX > 0, MyG.TickSizeX, 5)
        If MyG.UseMinorTickX And MyG.MinorGridX > 0 Then
            Dim TSm As Integer = If(MyG.TickSizeXmin > 0, MyG.TickSizeXmin, 3)
            For v As Double = Math.Ceiling(MyG.Xmin / MyG.MinorGridX) * MyG.MinorGridX To MyG.Xmax + MyG.MinorGridX / 1000 Step MyG.MinorGridX
                Dim sx As Single = GraphX(v, MyG, MyG.ScaleX, Xstart)
                g.DrawLine(P, sx, CSng(Y), sx, CSng(Y - TSm))
            Next
        End If
        Dim LabelH As Single = MyFont.GetHeight(g)
        For v As Double = Math.Ceiling(MyG.Xmin / Stp - 0.000001) * Stp To MyG.Xmax + Stp / 1000 Step Stp
            Dim sx As Single = GraphX(v, MyG, MyG.ScaleX, Xstart)
            g.DrawLine(P, sx, CSng(Y), sx, CSng(Y - TS))
            DrawLabel(g, CStr(Math.Round(v, 6)), MyFont, sx, CSng(Y - TS - LabelH))
        Next
        If MyG.Xtitle <> "" Then
            Dim SZ As SizeF = g.MeasureString(MyG.Xtitle, FontTitle)
            g.DrawString(MyG.Xtitle, FontTitle, Brushes.Black, CSng(Xstart + Len / 2 - SZ.Width / 2), CSng(Y - TS - LabelH - SZ.Height))
        End If
    End Sub

    ''' <summary>
    ''' A vertical value axis at X, its top at Ytop, running (Ymax - Ymin)·ScaleY pixels down
    ''' (Ymax at the top, Ymin when ReverseY), with ticks every MajorGridY and values to the left
    ''' rounded to Digits, and Ytitle above it.
    ''' </summary>
    Public Sub DrawYAxis(ByRef g As Graphics, ByVal X As Double, ByVal Ytop As Double, ByRef MyG As GraphSetting, ByVal FontTitle As Font, ByVal MyFont As Font, Optional ByVal Digits As Integer = 2)
        Dim Len As Double = (MyG.Ymax - MyG.Ymin) * MyG.ScaleY
        If Double.IsNaN(Len) Or Double.IsInfinity(Len) Then Exit Sub
        Dim P As Pen = If(MyG.YaxisPen, Pens.Black)
        g.DrawLine(P, CSng(X), CSng(Ytop), CSng(X), CSng(Ytop + Len))
        Dim Stp As Double = If(MyG.MajorGridY > 0, MyG.MajorGridY, NiceStep(MyG.Ymax - MyG.Ymin))
        Dim TS As Integer = If(MyG.TickSizeY > 0, MyG.TickSizeY, 5)
        Dim LabelH As Single = MyFont.GetHeight(g)
        For v As Double = Math.Ceiling(MyG.Ymin / Stp - 0.000001) * Stp To MyG.Ymax + Stp / 1000 Step Stp
            Dim sy As Single = GraphY(v, MyG, Ytop)
            g.DrawLine(P, CSng(X), sy, CSng(X - TS), sy)
            Dim T As String = CStr(Math.Round(v, Math.Max(0, Digits)))
            Dim SZ As SizeF = g.MeasureString(T, MyFont)
            g.DrawString(T, MyFont, Brushes.Black, CSng(X - TS - SZ.Width), sy - LabelH / 2)
        Next
        If MyG.Ytitle <> "" Then
            RotateString(g, MyG.Ytitle, -90, X - TS - 40 - FontTitle.GetHeight(g), Ytop + Len / 2 + g.MeasureString(MyG.Ytitle, FontTitle).Width / 2, FontTitle)
        End If
    End Sub

    ''' <summary>
    ''' The axes of a plan or section view along the picture's left and top edges: ticks and
    ''' values every MajorGridX / MajorGridY (round steps when 0) of the model coordinates shown.
    ''' </summary>
    Public Sub DrawGraphAxesGR(ByRef g As Graphics, ByVal Width As Integer, ByVal Height As Integer, ByVal Xo As Double, ByVal Yo As Double, ByRef MyG As GraphSetting, ByVal FontX As Font, ByVal FontY As Font)
        If MyG.ScaleX <= 0 Or MyG.ScaleY <= 0 Then Exit Sub
        Dim x0 As Double = MyG.Xmin + (0 - Xo) / MyG.ScaleX, x1 As Double = MyG.Xmin + (Width - Xo) / MyG.ScaleX
        Dim y1 As Double = MyG.Ymax - (0 - Yo) / MyG.ScaleY, y0 As Double = MyG.Ymax - (Height - Yo) / MyG.ScaleY
        Dim Sx As Double = If(MyG.MajorGridX > 0, MyG.MajorGridX, NiceStep(x1 - x0))
        Dim Sy As Double = If(MyG.MajorGridY > 0, MyG.MajorGridY, NiceStep(y1 - y0))
        If (x1 - x0) / Sx > 200 Then Sx = NiceStep(x1 - x0)
        If (y1 - y0) / Sy > 200 Then Sy = NiceStep(y1 - y0)
        Dim P As Pen = If(MyG.XaxisPen, Pens.Gray)
        g.DrawLine(P, 0, 0, Width, 0)
        g.DrawLine(P, 0, 0, 0, Height)
        For v As Double = Math.Ceiling(x0 / Sx) * Sx To x1 Step Sx
            Dim sx1 As Single = CSng(Xo + (v - MyG.Xmin) * MyG.ScaleX)
            g.DrawLine(P, sx1, 0, sx1, 6)
            g.DrawString(CStr(Math.Round(v, 6)), FontX, Brushes.Black, sx1 + 1, 6)
        Next
        For v As Double = Math.Ceiling(y0 / Sy) * Sy To y1 Step Sy
            Dim sy1 As Single = CSng(Yo + (MyG.Ymax - v) * MyG.ScaleY)
            g.DrawLine(P, 0, sy1, 6, sy1)
            g.DrawString(CStr(Math.Round(v, 6)), FontY, Brushes.Black, 7, sy1 - FontY.GetHeight(g) / 2)
        Next
    End Sub

    ''' <summary>
    ''' One data series X(i), Y(i) (times Factor) drawn on a graph: x from Xstart at ScaleX pixels
    ''' a unit, y from Ytop by MyG's vertical settings. The series' pen draws the line (UseLine),
    ''' FillSeries fills between the curve and the zero value with FillBrush, and a mark of
    ''' MarkStyle is drawn at each point when MarkStyle &gt; 0. With ShowText the end values are
    ''' written, rounded to Digits.
    ''' </summary>
    Public Sub Draw_NewSingleArrayGraph(ByRef g As Graphics, ByVal X As IList(Of Double), ByVal Y As IList(Of Double), ByVal Factor As Double, ByRef MyG As GraphSetting, ByVal S As DataSeriesSettings, ByVal ScaleX As Double, ByVal Xstart As Double, ByVal Xo As Double, ByVal Ytop As Double, ByVal ShowText As Boolean, ByVal Unit As String, ByVal Digits As Integer, ByVal FillBrush As Brush, ByVal ShowTitle As Boolean, ByRef MyGS As GraphSetting, ByVal PenWidth As Double, ByVal MyFont As Font)
        If X Is Nothing OrElse Y Is Nothing Then Exit Sub
        Dim n As Integer = Math.Min(X.Count, Y.Count)
        If n = 0 Then Exit Sub
        Dim Pts(n - 1) As PointF
        For i As Integer = 0 To n - 1
            Pts(i) = New PointF(GraphX(X(i) * Factor, MyG, ScaleX, Xstart), GraphY(Y(i), MyG, Ytop))
        Next
        If S.FillSeries AndAlso n > 1 Then
            Dim x0 As Single = GraphX(0, MyG, ScaleX, Xstart)
            Dim Poly As New List(Of PointF)
            Poly.Add(New PointF(x0, Pts(0).Y))
            Poly.AddRange(Pts)
            Poly.Add(New PointF(x0, Pts(n - 1).Y))
            g.FillPolygon(If(FillBrush, If(CType(S.MyFillBrush, Brush), Brushes.LightBlue)), Poly.ToArray)
        End If
        Dim C As Color = If(S.MyPen IsNot Nothing, S.MyPen.Color, S.ForeColor)
        If (S.UseLine Or S.MarkStyle <= 0) AndAlso n > 1 Then
            Using P As New Pen(C, CSng(Math.Max(1, If(S.MyPen IsNot Nothing, Math.Max(S.MyPen.Width, PenWidth), PenWidth))))
                If S.MyPen IsNot Nothing Then P.DashStyle = S.MyPen.DashStyle
                g.DrawLines(P, Pts)
            End Using
        End If
        If S.MarkStyle > 0 Then
            For i As Integer = 0 To n - 1
                DrawMark(g, Pts(i).X, Pts(i).Y, S)
            Next
        End If
        If ShowText AndAlso MyFont IsNot Nothing Then
            Using B As New SolidBrush(C)
                For Each i As Integer In {0, n - 1}
                    g.DrawString(Math.Round(X(i) * Factor, Math.Max(0, Digits)) & Unit, MyFont, B, Pts(i).X + 2, Pts(i).Y)
                    If n = 1 Then Exit For
                Next
            End Using
        End If
        If ShowTitle AndAlso S.ShortTitle <> "" AndAlso MyFont IsNot Nothing Then
            Using B As New SolidBrush(C)
                g.DrawString(S.ShortTitle, MyFont, B, Pts(n - 1).X + 2, Pts(n - 1).Y - MyFont.GetHeight(g))
            End Using
        End If
    End Sub

    ''' <summary>
    ''' One point (X, Y) of a graph drawn as a mark of the series, placed as in
    ''' Draw_NewSingleArrayGraph; with ShowText its values (X UnitX, Y UnitY, rounded to Digits)
    ''' and Note are written beside it.
    ''' </summary>
    Public Sub Draw_NewSingleMarker(ByRef g As Graphics, ByVal X As Double, ByVal Y As Double, ByVal Factor As Double, ByRef MyG As GraphSetting, ByVal S As DataSeriesSettings, ByVal ScaleX As Double, ByVal Xstart As Double, ByVal Xo As Double, ByVal Ytop As Double, ByVal Unused As Boolean, ByVal UnitX As String, ByVal NoteOffset As Double, ByVal UnitY As String, ByRef MyGS As GraphSetting, ByVal Digits As Integer, ByVal MyFont As Font, ByVal ShowText As Boolean, Optional ByVal Note As String = "")
        Dim px As Single = GraphX(X * Factor, MyG, ScaleX, Xstart), py As Single = GraphY(Y, MyG, Ytop)
        Dim M As DataSeriesSettings = S
        If M.MarkStyle <= 0 Then M.MarkStyle = 0
        DrawMark(g, px, py, M)
        If ShowText AndAlso MyFont IsNot Nothing Then
            Dim T As String = "(" & Math.Round(X * Factor, Math.Max(0, Digits)) & " " & UnitX & ", " & Math.Round(Y, Math.Max(0, Digits)) & " " & UnitY & ")" & Note
            Using B As New SolidBrush(S.ForeColor)
                g.DrawString(T, MyFont, B, CSng(px + 4 + NoteOffset), py)
            End Using
        End If
    End Sub

    ''' <summary>The closed polygon of the model points LX, LY on the screen, filled with MyBrush and outlined with MyPen (either may be Nothing).</summary>
    Public Sub DrawFillPath(ByRef g As Graphics, ByVal LX As IList(Of Double), ByVal LY As IList(Of Double), ByRef MyG As GraphSetting, ByVal Xo As Double, ByVal Yo As Double, ByVal MyBrush As Brush, ByVal MyPen As Pen)
        If LX Is Nothing OrElse LY Is Nothing Then Exit Sub
        Dim n As Integer = Math.Min(LX.Count, LY.Count)
        If n < 2 Then Exit Sub
        Dim Pts(n - 1) As PointF
        For i As Integer = 0 To n - 1
            Pts(i) = New PointF(CSng(Xo + (LX(i) - MyG.Xmin) * MyG.ScaleX), CSng(Yo + (MyG.Ymax - LY(i)) * MyG.ScaleY))
        Next
        Using P As New Drawing2D.GraphicsPath
            P.AddPolygon(Pts)
            If MyBrush IsNot Nothing Then g.FillPath(MyBrush, P)
            If MyPen IsNot Nothing Then g.DrawPath(MyPen, P)
        End Using
    End Sub

    ''' <summary>
    ''' Shades the part of a grid cell whose value lies between VMin and VMax. The cell's four model
    ''' corners XX, YY carry values VV; the value is taken as linear over the two triangles 0-1-2
    ''' and 0-2-3, and each triangle is cut to the band before it is filled with MyColor.
    ''' </summary>
    Public Sub Draw_GridShade(ByRef g As Graphics, ByVal VMin As Double, ByVal VMax As Double, ByVal XX() As Double, ByVal YY() As Double, ByVal VV() As Double, ByVal Xo As Double, ByVal Yo As Double, ByRef MyG As GraphSetting, ByVal MyColor As Color)
        Using B As New SolidBrush(MyColor)
            For Each Tri As Integer() In {New Integer() {0, 1, 2}, New Integer() {0, 2, 3}}
                Dim Poly As New List(Of Double())
                For Each k As Integer In Tri
                    Poly.Add(New Double() {XX(k), YY(k), VV(k)})
                Next
                Poly = ClipByValue(Poly, VMin, True)
                Poly = ClipByValue(Poly, VMax, False)
                If Poly.Count < 3 Then Continue For
                Dim Pts(Poly.Count - 1) As PointF
                For i As Integer = 0 To Poly.Count - 1
                    Pts(i) = New PointF(CSng(Xo + (Poly(i)(0) - MyG.Xmin) * MyG.ScaleX), CSng(Yo + (MyG.Ymax - Poly(i)(1)) * MyG.ScaleY))
                Next
                g.FillPolygon(B, Pts)
            Next
        End Using
    End Sub

    ''' <summary>Keeps the part of the polygon (x, y, value) with value &gt;= Level (KeepAbove) or &lt;= Level.</summary>
    Private Function ClipByValue(ByVal Poly As List(Of Double()), ByVal Level As Double, ByVal KeepAbove As Boolean) As List(Of Double())
        Dim R As New List(Of Double())
        Dim n As Integer = Poly.Count
        For i As Integer = 0 To n - 1
            Dim A As Double() = Poly(i), B As Double() = Poly((i + 1) Mod n)
            Dim InA As Boolean = If(KeepAbove, A(2) >= Level, A(2) <= Level)
            Dim InB As Boolean = If(KeepAbove, B(2) >= Level, B(2) <= Level)
            If InA Then R.Add(A)
            If InA <> InB AndAlso B(2) <> A(2) Then
                Dim t As Double = (Level - A(2)) / (B(2) - A(2))
                R.Add(New Double() {A(0) + t * (B(0) - A(0)), A(1) + t * (B(1) - A(1)), Level})
            End If
        Next
        Return R
    End Function

#End Region

#Region "Tables"

    ''' <summary>
    ''' Draws the table TXT(column, row) with its upper left corner at (Xo, Yo): Title first (when
    ''' UseTitle), then rows of 20 pixels, the first two rows as a shaded header when HasHeader,
    ''' columns as wide as their widest cell (narrowed together to fit PageWidth), and cell lines
    ''' when DrawGrid. Justification 0 left-aligns the cells, 1 centres them and 2 right-aligns them.
    ''' </summary>
    Public Sub DrawTableGR(ByRef g As Graphics, ByVal DrawGrid As Boolean, ByVal Justification As Integer, ByVal nRowsHint As Integer, ByVal LineWidth As Integer, ByVal Xo As Double, ByVal Yo As Double, ByVal TXT(,) As String, ByVal HasHeader As Boolean, ByVal Title As String, ByVal FontSize As Double, ByVal PageWidth As Double, ByVal FontTitle As Font, ByVal FontCells As Font, ByVal UseTitle As Boolean)
        If TXT Is Nothing Then Exit Sub
        Dim nC As Integer = TXT.GetUpperBound(0), nR As Integer = TXT.GetUpperBound(1)
        Const RowH As Single = 20
        Dim y As Single = CSng(Yo)
        If Title <> "" Then
            g.DrawString(Title, FontTitle, Brushes.Black, CSng(Xo), y)
            y += FontTitle.GetHeight(g) + 5
        End If
        Dim W(nC) As Single, Total As Single
        For c As Integer = 0 To nC
            W(c) = 20
            For r As Integer = 0 To nR
                W(c) = Math.Max(W(c), g.MeasureString(If(TXT(c, r), ""), FontCells).Width + 6)
            Next
            Total += W(c)
        Next
        If PageWidth > 0 AndAlso Total > PageWidth Then
            For c As Integer = 0 To nC
                W(c) = CSng(W(c) * PageWidth / Total)
            Next
        End If
        Using P As New Pen(Color.Black, Math.Max(1, LineWidth)), HB As New SolidBrush(Color.FromArgb(230, 230, 230))
            For r As Integer = 0 To nR
                Dim x As Single = CSng(Xo)
                For c As Integer = 0 To nC
                    Dim Cell As New RectangleF(x, y, W(c), RowH)
                    If HasHeader AndAlso r <= 1 Then g.FillRectangle(HB, Cell)
                    If DrawGrid Then g.DrawRectangle(P, Cell.X, Cell.Y, Cell.Width, Cell.Height)
                    Dim T As String = If(TXT(c, r), "")
                    Dim SZ As SizeF = g.MeasureString(T, FontCells)
                    Dim tx As Single = x + 3
                    If Justification = 1 Then tx = x + (W(c) - SZ.Width) / 2
                    If Justification = 2 Then tx = x + W(c) - SZ.Width - 3
                    g.DrawString(T, FontCells, Brushes.Black, New RectangleF(tx, y + (RowH - SZ.Height) / 2, W(c) - 2, RowH))
                    x += W(c)
                Next
                y += RowH
            Next
        End Using
    End Sub

#End Region

#Region "Sections"

    ''' <summary>The four corners of a W x H rectangle centred on (0, dy), turned by Theta degrees and moved to (X, Y), in pixels at SCL a unit.</summary>
    Private Function Rect(ByVal W As Double, ByVal H As Double, ByVal dx As Double, ByVal dy As Double, ByVal Theta As Double, ByVal X As Double, ByVal Y As Double, ByVal SCL As Double) As PointF()
        Dim P() As PointF = New PointF(3) {}
        Dim c As Double = Math.Cos(Theta * Math.PI / 180), s As Double = Math.Sin(Theta * Math.PI / 180)
        Dim xs() As Double = {-W / 2, W / 2, W / 2, -W / 2}, ys() As Double = {-H / 2, -H / 2, H / 2, H / 2}
        For i As Integer = 0 To 3
            Dim u As Double = (xs(i) + dx) * SCL, v As Double = (ys(i) + dy) * SCL
            P(i) = New PointF(CSng(X + u * c - v * s), CSng(Y + u * s + v * c))
        Next
        Return P
    End Function

    Private Sub FillOutline(ByRef g As Graphics, ByVal Pts() As PointF, ByVal Fill As Color, ByVal Line As Color)
        If Fill <> Color.Empty Then
            Using B As New SolidBrush(Fill)
                g.FillPolygon(B, Pts)
            End Using
        End If
        Using P As New Pen(Line)
            g.DrawPolygon(P, Pts)
        End Using
    End Sub

    ''' <summary>
    ''' A steel beam's cross-section in plan at (X, Y), turned by Theta degrees: flanges bf x tf and
    ''' a web of depth D and thickness tw, in pixels at SCL a section unit. A double channel draws
    ''' two webs ChannelOffset apart. Pipes (IsFlat false and bf = 0) are drawn as rings.
    ''' </summary>
    Public Sub Draw_SteelBeamSection(ByRef B As MOD_SteelBeams.SteelBeam, ByVal Theta As Double, ByRef g As Graphics, ByVal SCL As Double, ByVal X As Double, ByVal Y As Double, ByVal LineColor As Color, ByVal FillColor As Color, ByVal UseDoubleChannel As Boolean, ByVal ChannelOffset As Double, ByVal Unused As Boolean, ByVal OutlineColor As Color)
        Dim Fill As Color = If(FillColor = Color.Empty, Color.White, FillColor)
        If B.bf <= 0 Then
            Dim R As Double = B.D / 2 * SCL
            Using Br As New SolidBrush(Fill), P As New Pen(LineColor)
                g.FillEllipse(Br, CSng(X - R), CSng(Y - R), CSng(2 * R), CSng(2 * R))
                g.DrawEllipse(P, CSng(X - R), CSng(Y - R), CSng(2 * R), CSng(2 * R))
            End Using
            Exit Sub
        End If
        Dim Offsets() As Double = If(UseDoubleChannel, New Double() {-ChannelOffset / 2 - B.bf / 2, ChannelOffset / 2 + B.bf / 2}, New Double() {0})
        For Each dx As Double In Offsets
            ' flanges across the depth direction, web between them
            FillOutline(g, Rect(B.bf, B.tf, dx, -(B.D - B.tf) / 2, Theta, X, Y, SCL), Fill, LineColor)
            FillOutline(g, Rect(B.bf, B.tf, dx, (B.D - B.tf) / 2, Theta, X, Y, SCL), Fill, LineColor)
            FillOutline(g, Rect(Math.Max(B.tw, B.tf / 2), Math.Max(0, B.D - 2 * B.tf), dx, 0, Theta, X, Y, SCL), Fill, OutlineColor)
        Next
    End Sub

    ''' <summary>A rectangular slab/panel section in plan: Bf (or W) wide along the wall and H thick, at (X, Y) turned by Theta degrees.</summary>
    Public Sub Draw_SlabSection(ByRef g As Graphics, ByRef S As MOD_ConcreteSections.ConcreteSection, ByVal Theta As Double, ByVal X As Double, ByVal Y As Double, ByVal SCL As Double, ByVal FillColor As Color, ByRef MyI As ProjectInformation)
        If S Is Nothing Then Exit Sub
        Dim W As Double = If(S.Bf > 0, S.Bf, If(S.W > 0, S.W, S.H))
        FillOutline(g, Rect(W, S.H, 0, 0, Theta, X, Y, SCL), FillColor, Color.Black)
    End Sub

    ''' <summary>A T section in plan: the flange Bf x Tf on the retained side (y up) and the web Tw x (H - Tf) below it.</summary>
    Public Sub Draw_TSlabSection(ByRef g As Graphics, ByRef S As MOD_ConcreteSections.ConcreteSection, ByVal Theta As Double, ByVal X As Double, ByVal Y As Double, ByVal SCL As Double, ByVal FillColor As Color, ByRef MyI As ProjectInformation)
        DrawT(g, S, Theta, X, Y, SCL, FillColor, 1)
    End Sub

    ''' <summary>The T section of Draw_TSlabSection turned over: the flange on the excavated side.</summary>
    Public Sub Draw_TSlabSectionReversed(ByRef g As Graphics, ByRef S As MOD_ConcreteSections.ConcreteSection, ByVal Theta As Double, ByVal X As Double, ByVal Y As Double, ByVal SCL As Double, ByVal FillColor As Color, ByRef MyI As ProjectInformation)
        DrawT(g, S, Theta, X, Y, SCL, FillColor, -1)
    End Sub

    Private Sub DrawT(ByRef g As Graphics, ByRef S As MOD_ConcreteSections.ConcreteSection, ByVal Theta As Double, ByVal X As Double, ByVal Y As Double, ByVal SCL As Double, ByVal FillColor As Color, ByVal Side As Integer)
        If S Is Nothing Then Exit Sub
        Dim Tf As Double = Math.Min(S.Tf, S.H)
        FillOutline(g, Rect(S.Bf, Tf, 0, -Side * (S.H - Tf) / 2, Theta, X, Y, SCL), FillColor, Color.Black)
        FillOutline(g, Rect(S.Tw, S.H - Tf, 0, Side * Tf / 2, Theta, X, Y, SCL), FillColor, Color.Black)
    End Sub

    ''' <summary>A reinforcing bar at (X, Y): a filled circle of the bar's diameter D times SCL pixels (at least 2 pixels).</summary>
    Public Sub Draw_Rebar(ByRef g As Graphics, ByRef R As MOD_Concrete.Rebar, ByVal X As Double, ByVal Y As Double, ByVal SCL As Double, ByVal MyColor As Color)
        Dim Px As Single = CSng(Math.Max(2, R.D * SCL))
        Using B As New SolidBrush(MyColor)
            g.FillEllipse(B, CSng(X - Px / 2), CSng(Y - Px / 2), Px, Px)
        End Using
    End Sub

#End Region

    ''' <summary>
    ''' Drawing of the support items of a section and of a command's preview: the support's
    ''' colour by its stress check, tiebacks, rakers and the outline of an area being picked.
    ''' </summary>
    Public Class DrawDeepEX2D
        ''' <summary>True while a command takes its points from clicks on the view (the first click sets it).</summary>
        Public Shared UseClickedXY As Boolean

        ''' <summary>
        ''' The colour of a support's stress check (green 0, yellow 0.5, red 1 and above): Type 0
        ''' combined, 1 structural, 2 geotechnical; ResultOption 0 the stage's check, 1 the
        ''' envelope of the section, 2 the global envelope.
        ''' </summary>
        Public Shared Function SupportStressColor(ByRef S As MOD_Supports.Support, ByVal MyN As Integer, ByVal Type As Integer, ByVal ResultOption As Integer) As Color
            Dim Ratio As Double = 0
            Try
                Select Case ResultOption
                    Case 1, 2
                        Select Case Type
                            Case 1 : Ratio = If(ResultOption = 2, S.StressCheckMaxSTRGlobal, S.StressCheckMaxSTR)
                            Case 2 : Ratio = If(ResultOption = 2, S.StressCheckMaxGEOGlobal, S.StressCheckMaxGEO)
                            Case Else : Ratio = If(ResultOption = 2, Math.Max(S.StressCheckMaxSTRGlobal, S.StressCheckMaxGEOGlobal), S.StressCheckMax)
                        End Select
                    Case Else
                        Dim A() As Double
                        Select Case Type
                            Case 1 : A = S.StressCheckSTR
                            Case 2 : A = S.StressCheckGEO
                            Case Else : A = S.StressCheck
                        End Select
                        If A Is Nothing OrElse A.Length = 0 Then Return interpolatedColor(0)
                        Ratio = A(Math.Max(0, Math.Min(MyN, A.GetUpperBound(0))))
                End Select
            Catch ex As Exception
                Ratio = Double.NaN
            End Try
            Return interpolatedColor(Ratio)
        End Function

        Private Shared Function Screen(ByVal X As Double, ByVal Z As Double, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As GraphSetting) As PointF
            Return New PointF(CSng(Xo + (X - MyG.Xmin) * MyG.ScaleX), CSng(Yo + (MyG.Ymax - Z) * MyG.ScaleY))
        End Function

        ''' <summary>
        ''' Unit direction (x, z) of a support from its head to its far end. Angle is the support's
        ''' direction as the program stores it: 25 runs to the left and down, 155 to the right and
        ''' down, so the end is at head + L·(-cos, -sin).
        ''' </summary>
        Private Shared Function Direction(ByRef S As MOD_Supports.Support) As Double()
            Dim a As Double = S.Angle * Math.PI / 180
            Return {-Math.Cos(a), -Math.Sin(a)}
        End Function

        ''' <summary>
        ''' A tieback from its head at (X, Z): the free length Lfree in the strand colour, then the
        ''' bond length Lfix as a thick grout body in the fixed-zone colour, coloured by the stress
        ''' check when asked; with dimensions the two lengths are written along it.
        ''' </summary>
        Public Shared Sub DrawTieback(ByRef g As Graphics, ByRef S As MOD_Supports.Support, ByRef T As MOD_Tiebacks.Tieback, ByVal MyN As Integer, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As GraphSetting, ByRef MyI As ProjectInformation, ByVal ShowTransparent As Boolean, ByVal TranLevel As Integer, ByVal ShowStressCheck As Boolean, ByVal ResultOption As Integer, ByVal MyFont As Font, ByVal ShowDims As Boolean, ByRef DS As MOD_DesignSectionClass.DesignSection)
            If S Is Nothing Then Exit Sub
            Dim D() As Double = Direction(S)
            Dim Lf As Double = S.Lfree, Lb As Double = S.Lfix
            Dim P0 As PointF = Screen(S.X, S.Z, Xo, Yo, MyG)
            Dim P1 As PointF = Screen(S.X + D(0) * Lf, S.Z + D(1) * Lf, Xo, Yo, MyG)
            Dim P2 As PointF = Screen(S.X + D(0) * (Lf + Lb), S.Z + D(1) * (Lf + Lb), Xo, Yo, MyG)
            Dim CStrand As Color = If(T.StrandColor.IsEmpty, Color.Black, T.StrandColor)
            Dim CFix As Color = If(T.FixColor.IsEmpty, Color.Gray, T.FixColor)
            If ShowStressCheck Then
                CStrand = SupportStressColor(S, MyN, 1, ResultOption)
                CFix = SupportStressColor(S, MyN, 2, ResultOption)
            End If
            CStrand = ReturnColor(ShowTransparent, TranLevel, CStrand)
            CFix = ReturnColor(ShowTransparent, TranLevel, CFix)
            Using P As New Pen(CStrand, 2)
                g.DrawLine(P, P0, P1)
            End Using
            Dim Wb As Single = 6
            If T.Dfix > 0 Then Wb = CSng(Math.Max(4, T.Dfix * MyI.ConvDX * MyG.ScaleX))
            Using P As New Pen(CFix, Wb)
                g.DrawLine(P, P1, P2)
            End Using
            If ShowDims AndAlso MyFont IsNot Nothing Then
                g.DrawString("Lf=" & Math.Round(Lf, 2) & MyI.UnitL, MyFont, Brushes.Black, (P0.X + P1.X) / 2, (P0.Y + P1.Y) / 2)
                g.DrawString("Lb=" & Math.Round(Lb, 2) & MyI.UnitL, MyFont, Brushes.Black, (P1.X + P2.X) / 2, (P1.Y + P2.Y) / 2)
            End If
        End Sub

        ''' <summary>A raker from its head at (X, Z) along its direction, Lfree + Lfix long, ending on a footing block; coloured by the stress check when asked.</summary>
        Public Shared Sub DrawRaker(ByRef g As Graphics, ByRef S As MOD_Supports.Support, ByRef St As MOD_Struts.Strut, ByVal MyN As Integer, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As GraphSetting, ByRef MyI As ProjectInformation, ByVal ShowTransparent As Boolean, ByVal TranLevel As Integer, ByVal ShowStressCheck As Boolean, ByVal ResultOption As Integer, ByVal MyFont As Font, ByRef DS As MOD_DesignSectionClass.DesignSection)
            If S Is Nothing Then Exit Sub
            Dim D() As Double = Direction(S)
            Dim L As Double = S.Lfree + S.Lfix
            If L <= 0 Then L = 1
            Dim P0 As PointF = Screen(S.X, S.Z, Xo, Yo, MyG)
            Dim P1 As PointF = Screen(S.X + D(0) * L, S.Z + D(1) * L, Xo, Yo, MyG)
            Dim C As Color = Color.DarkSlateGray
            If ShowStressCheck Then C = SupportStressColor(S, MyN, 0, ResultOption)
            C = ReturnColor(ShowTransparent, TranLevel, C)
            Using P As New Pen(C, 4)
                g.DrawLine(P, P0, P1)
            End Using
            Using B As New SolidBrush(C)
                g.FillRectangle(B, P1.X - 5, P1.Y - 2, 10, 4)
            End Using
        End Sub

        ''' <summary>
        ''' The preview of an area being picked on the view: the clicked model points X(i), Y(i)
        ''' joined in order and closed back to the first, in MyColor with a see-through fill.
        ''' </summary>
        Public Shared Sub DrawExcavate(ByRef g As Graphics, ByVal X() As Double, ByVal Y() As Double, ByVal MyN As Integer, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As GraphSetting, ByRef MyI As ProjectInformation, ByRef DS As MOD_DesignSectionClass.DesignSection, ByVal MyColor As Color)
            If X Is Nothing OrElse Y Is Nothing Then Exit Sub
            Dim n As Integer = Math.Min(X.Length, Y.Length)
            If n = 0 Then Exit Sub
            Dim Pts(n - 1) As PointF
            For i As Integer = 0 To n - 1
                Pts(i) = Screen(X(i), Y(i), Xo, Yo, MyG)
            Next
            Using P As New Pen(MyColor, 1), B As New SolidBrush(Color.FromArgb(60, MyColor))
                P.DashStyle = Drawing2D.DashStyle.Dash
                If n >= 3 Then g.FillPolygon(B, Pts)
                If n >= 2 Then g.DrawPolygon(P, Pts)
                For Each Pt As PointF In Pts
                    g.DrawRectangle(Pens.Black, Pt.X - 2, Pt.Y - 2, 4, 4)
                Next
            End Using
        End Sub
    End Class

End Module
