''' <summary>
''' The monitoring site's plan symbols over the map: inclinometers as circles, sensors as squares,
''' each with its name; the symbols become the items' detection paths.
''' </summary>
Module MOD_DrawSiteMasterPlan

    Public Class DrawSiteMasterPlan

        ''' <summary>Symbol half-size in pixels.</summary>
        Public Const SymbolSize As Single = 5.0F

        ''' <summary>
        ''' Draws the site S on the plan graph MyG (model X, Y to screen through MyG) as the filter F
        ''' allows; with DrawNames each symbol gets its name. Checked items are filled.
        ''' </summary>
        Public Shared Sub DrawOnGMAP(ByRef g As Graphics, ByRef gmp As GMap.NET.WindowsForms.GMapControl, ByRef S As Saite, ByVal DrawNames As Boolean, ByRef MyG As MODgraphs.GraphSetting, ByRef F As SensorFilterOptions)
            If S Is Nothing OrElse g Is Nothing Then Exit Sub
            If F Is Nothing Then F = New SensorFilterOptions
            If F.ShowInclinometers Then
                For Each I In S.Inclinometers
                    Dim P As PointF = ToScreen(I.X, I.Y, MyG)
                    I.DetectPath = New MOD_TiltMeter.CheckableDetectionPath With {.IsChecked = I.DetectPath IsNot Nothing AndAlso I.DetectPath.IsChecked}
                    I.DetectPath.GRP.AddEllipse(P.X - SymbolSize, P.Y - SymbolSize, 2 * SymbolSize, 2 * SymbolSize)
                    If I.DetectPath.IsChecked Then g.FillEllipse(Brushes.Orange, P.X - SymbolSize, P.Y - SymbolSize, 2 * SymbolSize, 2 * SymbolSize)
                    g.DrawEllipse(Pens.DarkGreen, P.X - SymbolSize, P.Y - SymbolSize, 2 * SymbolSize, 2 * SymbolSize)
                    If DrawNames Then g.DrawString(I.Name, MOD_DrawDeepEX2D.MyFontSmall, Brushes.DarkGreen, P.X + SymbolSize, P.Y - SymbolSize)
                Next
            End If
            If F.ShowSensors Then
                For Each Sn In S.Sensors
                    Dim P As PointF = ToScreen(Sn.X, Sn.Y, MyG)
                    Sn.DetectPath = New MOD_TiltMeter.CheckableDetectionPath With {.IsChecked = Sn.DetectPath IsNot Nothing AndAlso Sn.DetectPath.IsChecked}
                    Sn.DetectPath.GRP.AddRectangle(New RectangleF(P.X - SymbolSize, P.Y - SymbolSize, 2 * SymbolSize, 2 * SymbolSize))
                    If Sn.DetectPath.IsChecked Then g.FillRectangle(Brushes.Orange, P.X - SymbolSize, P.Y - SymbolSize, 2 * SymbolSize, 2 * SymbolSize)
                    g.DrawRectangle(Pens.Purple, P.X - SymbolSize, P.Y - SymbolSize, 2 * SymbolSize, 2 * SymbolSize)
                    If DrawNames Then g.DrawString(Sn.Name, MOD_DrawDeepEX2D.MyFontSmall, Brushes.Purple, P.X + SymbolSize, P.Y - SymbolSize)
                Next
            End If
            If F.ShowTopo Then
                For Each T In S.TopoDetection
                    If T.DetectPath IsNot Nothing AndAlso T.DetectPath.GRP.PointCount > 0 Then T.DetectPath.Draw(g, If(T.DetectPath.IsChecked, Color.Orange, Color.Brown))
                Next
            End If
        End Sub

        Private Shared Function ToScreen(ByVal X As Double, ByVal Y As Double, ByRef MyG As MODgraphs.GraphSetting) As PointF
            Return New PointF(CSng((X - MyG.Xmin) * MyG.ScaleX), CSng((MyG.Ymax - Y) * MyG.ScaleY))
        End Function
    End Class

End Module
