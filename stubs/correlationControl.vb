' Stand-in for correlationControl (the maker's CorrelationValuePicker UserControl and GraphCurve), which can't be had: draws the curves with ZedGraph and reads a value off the chosen curve where the user clicks.
Imports ZedGraph

Namespace correlationControl

    ''' <summary>A named curve of points (X(i), Y(i)) drawn in one colour.</summary>
    Public Class GraphCurve
        Public Sub New(name As String, color As System.Drawing.Color, x As Double(), y As Double())
            Me.Name = name
            Me.Color = color
            Me.X = If(x, New Double() {})
            Me.Y = If(y, New Double() {})
        End Sub
        Public ReadOnly Property Name As String
        Public ReadOnly Property Color As System.Drawing.Color
        Public ReadOnly Property X As Double()
        Public ReadOnly Property Y As Double()

        ''' <summary>Y on the curve at x, by straight lines between the points that bracket it; NaN when none does.</summary>
        Friend Function ValueAt(xv As Double) As Double
            Dim n As Integer = Math.Min(X.Length, Y.Length)
            For i As Integer = 0 To n - 2
                Dim x0 = X(i), x1 = X(i + 1)
                If (xv >= x0 AndAlso xv <= x1) OrElse (xv <= x0 AndAlso xv >= x1) Then
                    If x1 = x0 Then Return Y(i)
                    Return Y(i) + (Y(i + 1) - Y(i)) * (xv - x0) / (x1 - x0)
                End If
            Next
            Return Double.NaN
        End Function
    End Class

    ''' <summary>
    ''' A graph of correlation curves with a title, axis titles and a curve selector. A click on the graph
    ''' reads the value of the selected curve at the clicked X (or the clicked point where the curve has
    ''' none there) and shows it under the graph.
    ''' </summary>
    Public Class CorrelationValuePicker
        Inherits System.Windows.Forms.UserControl

        Private ReadOnly titleBox As New System.Windows.Forms.TextBox With {.Dock = System.Windows.Forms.DockStyle.Top}
        Private ReadOnly curveSelector As New System.Windows.Forms.ComboBox With {.Dock = System.Windows.Forms.DockStyle.Top, .DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList}
        Private ReadOnly graph As New ZedGraphControl With {.Dock = System.Windows.Forms.DockStyle.Fill, .IsShowPointValues = True}
        Private ReadOnly valueLabel As New System.Windows.Forms.Label With {.Dock = System.Windows.Forms.DockStyle.Bottom, .Height = 20, .TextAlign = System.Drawing.ContentAlignment.MiddleLeft}
        Private ReadOnly curves As New List(Of GraphCurve)
        Private _symbolSize As Single = 4
        Private marker As LineItem

        Public Sub New()
            Controls.Add(graph)
            Controls.Add(valueLabel)
            Controls.Add(curveSelector)
            Controls.Add(titleBox)
            graph.GraphPane.Title.Text = ""
            graph.GraphPane.XAxis.MajorGrid.IsVisible = True
            graph.GraphPane.YAxis.MajorGrid.IsVisible = True
            AddHandler titleBox.TextChanged, AddressOf TitleEdited
            AddHandler curveSelector.SelectedIndexChanged, AddressOf CurveChosen
            AddHandler graph.MouseClick, AddressOf GraphClicked
        End Sub

        Public Property GraphTitle As String
            Get
                Return graph.GraphPane.Title.Text
            End Get
            Set(value As String)
                titleBox.Text = If(value, "")
                graph.GraphPane.Title.Text = If(value, "")
                graph.Invalidate()
            End Set
        End Property

        ''' <summary>True stops the user from editing the title.</summary>
        Public Property titleReadOnly As Boolean
            Get
                Return titleBox.ReadOnly
            End Get
            Set(value As Boolean)
                titleBox.ReadOnly = value
            End Set
        End Property

        Public Property XAxisTitle As String
            Get
                Return graph.GraphPane.XAxis.Title.Text
            End Get
            Set(value As String)
                graph.GraphPane.XAxis.Title.Text = value
                graph.Invalidate()
            End Set
        End Property

        Public Property YAxisTitle As String
            Get
                Return graph.GraphPane.YAxis.Title.Text
            End Get
            Set(value As String)
                graph.GraphPane.YAxis.Title.Text = value
                graph.Invalidate()
            End Set
        End Property

        Public Property CurveSelectorVisible As Boolean
            Get
                Return curveSelector.Visible
            End Get
            Set(value As Boolean)
                curveSelector.Visible = value
            End Set
        End Property

        ''' <summary>Size of the point symbols of every curve.</summary>
        Public Property SymbolSize As Single
            Get
                Return _symbolSize
            End Get
            Set(value As Single)
                _symbolSize = value
                For Each c As CurveItem In graph.GraphPane.CurveList
                    Dim li = TryCast(c, LineItem)
                    If li IsNot Nothing Then li.Symbol.Size = value
                Next
                graph.Invalidate()
            End Set
        End Property

        Public Sub clearCurves()
            curves.Clear()
            curveSelector.Items.Clear()
            graph.GraphPane.CurveList.Clear()
            marker = Nothing
            valueLabel.Text = ""
            graph.AxisChange()
            graph.Invalidate()
        End Sub

        Public Sub addCurve(curve As GraphCurve)
            If curve Is Nothing Then Return
            curves.Add(curve)
            Dim n As Integer = Math.Min(curve.X.Length, curve.Y.Length)
            Dim li = graph.GraphPane.AddCurve(curve.Name, curve.X.Take(n).ToArray(), curve.Y.Take(n).ToArray(), curve.Color, SymbolType.Circle)
            li.Symbol.Size = _symbolSize
            curveSelector.Items.Add(curve.Name)
            If curveSelector.SelectedIndex < 0 Then curveSelector.SelectedIndex = 0
            graph.AxisChange()
            graph.Invalidate()
        End Sub

        Private Sub TitleEdited(sender As Object, e As EventArgs)
            graph.GraphPane.Title.Text = titleBox.Text
            graph.Invalidate()
        End Sub

        Private Sub CurveChosen(sender As Object, e As EventArgs)
            valueLabel.Text = ""
        End Sub

        Private Sub GraphClicked(sender As Object, e As System.Windows.Forms.MouseEventArgs)
            Dim pane = graph.GraphPane
            If Not pane.Chart.Rect.Contains(e.Location) Then Return
            Dim x As Double, y As Double
            pane.ReverseTransform(New System.Drawing.PointF(e.X, e.Y), x, y)
            Dim i As Integer = Math.Max(0, curveSelector.SelectedIndex)
            If i < curves.Count Then
                Dim v = curves(i).ValueAt(x)
                If Not Double.IsNaN(v) Then y = v
            End If
            valueLabel.Text = String.Format("X = {0:G6}   Y = {1:G6}", x, y)
            If marker IsNot Nothing Then pane.CurveList.Remove(marker)
            marker = pane.AddCurve("", New Double() {x}, New Double() {y}, System.Drawing.Color.Black, SymbolType.Plus)
            marker.Symbol.Size = Math.Max(8, _symbolSize * 2)
            marker.Line.IsVisible = False
            marker.Label.IsVisible = False
            graph.Invalidate()
        End Sub
    End Class

End Namespace
