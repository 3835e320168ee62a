''' <summary>
''' Window over a built model: a diagnosticCad draws the mesh of the chosen stage, mechanical view
''' (deactivated elements and nodes red, restrained nodes purple) or flow view (imposed heads
''' yellow). The wheel zooms about the pointer, a drag with the left button moves the view.
''' </summary>
Public Class Diagnostic
    Dim cad As New diagnosticCad
    Dim lastMouse As Point
    Dim dragging As Boolean = False

    Public Sub New(ByVal solver As FemSolver)
        InitializeComponent()
        cad.femSolver = solver
        Dim nstages As Integer = solver.getNstages()
        For i = 0 To nstages - 1
            StageBox.Items.Add("Stage " & i)
        Next
        If nstages > 0 Then StageBox.SelectedIndex = 0
        ViewBox.SelectedIndex = 0
        fitView()
    End Sub

    ''' <summary>
    ''' Centres on the nodes and sets the scale so the whole mesh fits in the picture.
    ''' </summary>
    Private Sub fitView()
        Dim nodes As List(Of node2d) = cad.femSolver.getNodes()
        cad.scale = 1
        If nodes.Count = 0 Then
            cad.xc = 0
            cad.yc = 0
            Return
        End If
        cad.centerView()
        Dim w As Double = 0, h As Double = 0
        For Each n In nodes
            w = Math.Max(w, 2 * Math.Abs(n.x - cad.xc))
            h = Math.Max(h, 2 * Math.Abs(n.y - cad.yc))
        Next
        Dim sx As Double = If(w > 0, 0.9 * Picture.Width / w, Double.MaxValue)
        Dim sy As Double = If(h > 0, 0.9 * Picture.Height / h, Double.MaxValue)
        cad.scale = Math.Min(sx, sy)
        If Double.IsInfinity(cad.scale) Or cad.scale = Double.MaxValue Then cad.scale = 1
    End Sub

    Private Sub Picture_Paint(sender As Object, e As PaintEventArgs) Handles Picture.Paint
        If StageBox.SelectedIndex < 0 Then Return
        cad.draw(Picture, e.Graphics, StageBox.SelectedIndex, ViewBox.SelectedIndex)
    End Sub

    Private Sub Selection_Changed(sender As Object, e As EventArgs) Handles StageBox.SelectedIndexChanged, ViewBox.SelectedIndexChanged
        Picture.Invalidate()
    End Sub

    Private Sub Picture_MouseWheel(sender As Object, e As MouseEventArgs) Handles Picture.MouseWheel
        cad.ZoomInOut(Picture.Width \ 2, Picture.Height \ 2, e.X, e.Y, e.Delta)
        Picture.Invalidate()
    End Sub

    Private Sub Picture_MouseDown(sender As Object, e As MouseEventArgs) Handles Picture.MouseDown
        Picture.Focus()
        dragging = e.Button = MouseButtons.Left
        lastMouse = e.Location
    End Sub

    Private Sub Picture_MouseMove(sender As Object, e As MouseEventArgs) Handles Picture.MouseMove
        If Not dragging Then Return
        ' Pixels to drawing units; screen y points down.
        Dim dx As Double = -(e.X - lastMouse.X) / cad.scale
        Dim dy As Double = (e.Y - lastMouse.Y) / cad.scale
        cad.move(dx, dy)
        lastMouse = e.Location
        Picture.Invalidate()
    End Sub

    Private Sub Picture_MouseUp(sender As Object, e As MouseEventArgs) Handles Picture.MouseUp
        dragging = False
    End Sub

    Private Sub FitButton_Click(sender As Object, e As EventArgs) Handles FitButton.Click
        fitView()
        Picture.Invalidate()
    End Sub
End Class
