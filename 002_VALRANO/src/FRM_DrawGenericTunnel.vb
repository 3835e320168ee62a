''' <summary>
''' Draws and edits the exterior outline of a generic tunnel section: its points (x, y; an arc to
''' the point through x2, y2 when the type is "3points") in the grid, the outline shown above. On
''' OK the outline is written back and the section's outlines and segments are rebuilt.
''' </summary>
Public Class FRM_DrawGenericTunnel
    Friend G As MOD_Tunnels.genericTunnelSection
    Public GetVals As Boolean
    Private WithEvents PB As New PictureBox With {.Dock = DockStyle.Fill, .BackColor = Color.White}

    ''' <summary>
    ''' Columns are added in the order x, y, x2, y2, type, and ReadOutline reads cells by index 0 to
    ''' 4, so the two must stay in step.
    ''' </summary>
    Friend Sub New(ByRef Section As MOD_Tunnels.genericTunnelSection)
        InitializeComponent()
        G = Section
        PNL_Top.Controls.Add(PB)
        For Each c In {"x", "y", "x2", "y2", "type"}
            DGV.Columns.Add(c, c)
        Next
        If G IsNot Nothing Then
            For Each s In G.ExPolUser.pointlist
                DGV.Rows.Add(s.x, s.y, s.x2, s.y2, s.type)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Builds a new outline from the grid on each call. An empty cell counts as 0, and an empty
    ''' type counts as "line". A row with any unparsable number among its first four cells is
    ''' skipped whole.
    ''' </summary>
    Private Function ReadOutline() As UserPolyline
        Dim U As New UserPolyline("exterior")
        For Each R As DataGridViewRow In DGV.Rows
            If R.IsNewRow Then Continue For
            Dim v(3) As Double
            Dim ok As Boolean = True
            For k = 0 To 3
                If Not Double.TryParse(CStr(If(R.Cells(k).Value, "0")), v(k)) Then ok = False
            Next
            If Not ok Then Continue For
            Dim typ As String = CStr(If(R.Cells(4).Value, "line"))
            If typ = "" Then typ = "line"
            U.pointlist.Add(New MOD_Tunnels.userSegment(v(0), v(1), v(2), v(3), typ))
        Next
        Return U
    End Function

    ''' <summary>
    ''' Paints from the grid rather than from G, so unsaved edits show at once. Scale is 90% of the
    ''' tighter fit ratio, and the 0.000001 floor stops division by zero for a flat outline. Y is
    ''' negated because screen y grows downward.
    ''' </summary>
    Private Sub PB_Paint(sender As Object, e As PaintEventArgs) Handles PB.Paint
        Dim P As MeshPolySegment = MOD_Tunnels.genericTunnelSection.UserPolylineToPoly(ReadOutline())
        ' DrawLines needs at least two points.
        If P.n.Count < 2 Then Exit Sub
        Dim xmin As Double = P.n.Min(Function(q) q.x), xmax As Double = P.n.Max(Function(q) q.x)
        Dim ymin As Double = P.n.Min(Function(q) q.y), ymax As Double = P.n.Max(Function(q) q.y)
        Dim sc As Double = 0.9 * Math.Min(PB.Width / Math.Max(xmax - xmin, 0.000001), PB.Height / Math.Max(ymax - ymin, 0.000001))
        Dim cx As Double = (xmin + xmax) / 2, cy As Double = (ymin + ymax) / 2
        Dim pts() As PointF = P.n.Select(Function(q) New PointF(CSng(PB.Width / 2 + (q.x - cx) * sc), CSng(PB.Height / 2 - (q.y - cy) * sc))).ToArray
        e.Graphics.DrawLines(Pens.Black, pts)
    End Sub
    Private Sub DGV_CellValueChanged(sender As Object, e As DataGridViewCellEventArgs) Handles DGV.CellValueChanged
        PB.Invalidate()
    End Sub

    ''' <summary>
    ''' G changes only here. The rebuild must follow the write so that it uses the new outline.
    ''' Cancel leaves G and GetVals untouched.
    ''' </summary>
    Private Sub BTN_OK_Click(sender As Object, e As EventArgs) Handles BTN_OK.Click
        If G IsNot Nothing Then
            G.ExPolUser = ReadOutline()
            G.CreateExternalInternalPolys()
        End If
        GetVals = True
        Me.Close()
    End Sub
    Private Sub BTN_Cancel_Click(sender As Object, e As EventArgs) Handles BTN_Cancel.Click
        Me.Close()
    End Sub
End Class
