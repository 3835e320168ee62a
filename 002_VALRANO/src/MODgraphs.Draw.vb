Partial Module MODgraphs

    ''' <summary>How a graph container's X, Y are read: model (world) units, screen pixels, or percent of the view.</summary>
    Public Enum EnumGraphPosition
        xposres = 0
        pixel = 1
        percent = 2
    End Enum

    ''' <summary>How a graph container's width and height are read: screen pixels or model units.</summary>
    Public Enum EnumGraphDimension
        pixel = 0
        world = 1
    End Enum

    ''' <summary>The kind of values on a result graph's axis: 0 pressures, 1 moments, 2 shears, 3 lateral displacements, 4 axial / pile group forces.</summary>
    Public Enum AxisTypes
        Pressure = 0
        Moment = 1
        Shear = 2
        DispX = 3
        Pgroup = 4
    End Enum

    ''' <summary>
    ''' Report and print options of a design section (ReportForm edits them): the report sections
    ''' in print order, the result details, each result graph with its titles and curves, and how
    ''' the slope forces are printed (0 every surface, 1 the critical surface only).
    ''' </summary>
    Public Structure PrintReport
        Public Structure ReportGraph
            Public Line1 As String
            Public Line2 As String
            Public IncludedGR() As Integer
        End Structure
        Public Sections() As Integer
        Public Detail() As Integer
        Public graph() As ReportGraph
        Public printGraph() As Boolean
        Public PrintSlopeDetail As Integer
        Public nSTEP As Integer
    End Structure

    ''' <summary>
    ''' Draws an arrow from (X1, Y1) to its head at (X2, Y2) in pixels. With ShowText the value is
    ''' written at the tail, on a box filled with TextBrush.
    ''' </summary>
    Public Sub Draw_Arrow_FromTo(ByRef g As Graphics, ByVal X1 As Double, ByVal Y1 As Double, ByVal X2 As Double, ByVal Y2 As Double, ByVal Value As Object, ByVal ShowText As Boolean, ByVal MyColor As Color, ByVal MyFont As Font, Optional ByVal TextBrush As Brush = Nothing)
        Using P As New Pen(MyColor, 1)
            g.DrawLine(P, CSng(X1), CSng(Y1), CSng(X2), CSng(Y2))
            Dim L As Double = Math.Sqrt((X2 - X1) ^ 2 + (Y2 - Y1) ^ 2)
            If L > 0.5 Then
                Dim H As Double = Math.Min(8.0#, L / 2)
                Dim a As Double = Math.Atan2(Y2 - Y1, X2 - X1)
                Dim Head() As PointF = {New PointF(CSng(X2), CSng(Y2)),
                    New PointF(CSng(X2 - H * Math.Cos(a - Math.PI / 8)), CSng(Y2 - H * Math.Sin(a - Math.PI / 8))),
                    New PointF(CSng(X2 - H * Math.Cos(a + Math.PI / 8)), CSng(Y2 - H * Math.Sin(a + Math.PI / 8)))}
                Using B As New SolidBrush(MyColor)
                    g.FillPolygon(B, Head)
                End Using
            End If
        End Using
        If ShowText AndAlso MyFont IsNot Nothing Then
            Dim T As String = CStr(Value)
            Dim SZ As SizeF = g.MeasureString(T, MyFont)
            If TextBrush IsNot Nothing Then g.FillRectangle(TextBrush, CSng(X1), CSng(Y1 - SZ.Height / 2), SZ.Width, SZ.Height)
            Using TB As New SolidBrush(MyColor)
                g.DrawString(T, MyFont, TB, CSng(X1), CSng(Y1 - SZ.Height / 2))
            End Using
        End If
    End Sub

    ''' <summary>Writes Text centred on XCenter with its top at Y, on a box filled with BackBrush (when given).</summary>
    Public Sub DrawCenterTextAt(ByRef g As Graphics, ByVal Text As String, ByVal MyFont As Font, ByVal TextBrush As Brush, ByVal XCenter As Double, ByVal Y As Double, Optional ByVal BackBrush As Brush = Nothing)
        Dim SZ As SizeF = g.MeasureString(Text, MyFont)
        Dim X As Single = CSng(XCenter - SZ.Width / 2)
        If BackBrush IsNot Nothing Then g.FillRectangle(BackBrush, X, CSng(Y), SZ.Width, SZ.Height)
        g.DrawString(Text, MyFont, TextBrush, X, CSng(Y))
    End Sub

End Module
