Partial Public Class FormMainNew

    ''' <summary>
    ''' The plan's subway context menu (elevation profile): a window with the vertical cross section of subway line i
    ''' along its chainage, the ground and the alignment's elevations, and the tunnel stretches and station items that
    ''' the 3D wizard generates for the line, each between its top and bottom elevations. The window's Tag holds the items.
    ''' </summary>
    Public Sub AddSubwayLineCrossSectionTab(ByVal i As Integer)
        If i < 0 OrElse i >= Project3D.SubwayLines.Count Then Exit Sub
        Dim U As MOD_SubwayAlignment.SubwayAlignment = Project3D.SubwayLines(i)
        Dim V As List(Of MOD_SubwayAlignment.SubwayVerticalViewItem) = MOD_3D_Wizard.WizardDeepEX3D.GenerateVerticalCrossSectionViewFromSubwayLine(U, 0, 0, Project3D)
        V.AddRange(MOD_3D_Wizard.WizardDeepEX3D.GenerateVerticalCrossSectionStationItemsViewFromSubwayLine(U, 0, 0, Project3D))
        Dim F As New Form With {.Text = U.Name & ": vertical cross section", .ClientSize = New Size(900, 360), .Tag = V}
        Dim PIC As New PictureBox With {.Dock = DockStyle.Fill, .BackColor = Color.White}
        AddHandler PIC.Paint, Sub(s, e) DrawSubwayVerticalView(e.Graphics, PIC.ClientSize, U, V)
        AddHandler PIC.Resize, Sub(s, e) PIC.Invalidate()
        F.Controls.Add(PIC)
        F.Show(Me)
    End Sub

    ''' <summary>Chainage across, elevation up: ground (green), alignment (blue), tunnel items (grey) and station items (orange) with their names.</summary>
    Private Shared Sub DrawSubwayVerticalView(ByVal g As Graphics, ByVal Sz As Size, ByVal U As MOD_SubwayAlignment.SubwayAlignment, ByVal V As List(Of MOD_SubwayAlignment.SubwayVerticalViewItem))
        U.SetStationXatPoints()
        Dim X As New List(Of Double), Z As New List(Of Double)
        For Each N In U.Points
            X.Add(N.StationX) : Z.Add(N.Point.Z) : Z.Add(N.GroundEL)
        Next
        For Each I In V
            X.AddRange(I.Xpos) : Z.AddRange(I.TOPZ) : Z.AddRange(I.BOTZ)
        Next
        If X.Count = 0 Then Exit Sub
        Dim x0 As Double = X.Min, dx As Double = Math.Max(X.Max - x0, 1), z0 As Double = Z.Min, dz As Double = Math.Max(Z.Max - z0, 1)
        Dim m As Integer = 30
        Dim P As Func(Of Double, Double, PointF) = Function(xx, zz) New PointF(CSng(m + (xx - x0) / dx * (Sz.Width - 2 * m)), CSng(Sz.Height - m - (zz - z0) / dz * (Sz.Height - 2 * m)))
        For Each I In V
            If I.Xpos.Count < 2 Then Continue For
            Dim PTS As New List(Of PointF)
            For k = 0 To I.Xpos.Count - 1
                PTS.Add(P(I.Xpos(k), I.TOPZ(k)))
            Next
            For k = I.Xpos.Count - 1 To 0 Step -1
                PTS.Add(P(I.Xpos(k), I.BOTZ(k)))
            Next
            g.FillPolygon(If(I.STATION_TAG = "", Brushes.LightGray, Brushes.Orange), PTS.ToArray)
            g.DrawPolygon(Pens.Black, PTS.ToArray)
            g.DrawString(I.Name, SystemFonts.DefaultFont, Brushes.Black, PTS(0))
        Next
        If U.Points.Count > 1 Then
            g.DrawLines(Pens.Green, U.Points.Select(Function(N) P(N.StationX, N.GroundEL)).ToArray)
            g.DrawLines(Pens.Blue, U.Points.Select(Function(N) P(N.StationX, N.Point.Z)).ToArray)
        End If
        g.DrawString("chainage " & Math.Round(x0, 2) & " to " & Math.Round(x0 + dx, 2) & ", elevation " & Math.Round(z0, 2) & " to " & Math.Round(z0 + dz, 2), SystemFonts.DefaultFont, Brushes.Black, m, 5)
    End Sub

End Class
