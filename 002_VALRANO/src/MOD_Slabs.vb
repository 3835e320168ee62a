''' <summary>Plan drawing of floor-slab supports of a design section.</summary>
Module MOD_Slabs

    ''' <summary>
    ''' Floor-slab symbol in plan: a hatched band 6 px wide along the wall at the support's X, one
    ''' support spacing long around Ycoord (screen X = Xo + (X - Xmin)·ScaleX, Y = Yo + (Ycoord - Ymin)·ScaleY,
    ''' measured from the max end when the axis is reversed), grey at stages where the slab is inactive.
    ''' </summary>
    Public Sub DrawPlan_FloorSlab(ByRef g As Graphics, ByRef MySP As MOD_Supports.Support, ByRef MySlab As MOD_ConcreteSections.ConcreteSection, ByRef MyStage As Integer, ByVal Xo As Integer, ByVal Yo As Integer, ByRef Ycoord As Double, ByRef MyG As MODgraphs.GraphSetting, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef SCLLOAD As Double, ByRef Xcoord As Double, ByRef THETArad As Double, ByRef P3 As MOD_3D_Project.Project3D_Deep)
        Dim X As Double = MySP.X
        If THETArad <> Math.PI AndAlso THETArad <> 0 Then X = Xcoord
        Dim iX As Integer = If(MyG.ReverseX, -1, 1), jY As Integer = If(MyG.ReverseY, -1, 1)
        Dim MaxX As Double = If(MyG.ReverseX, MyG.Xmax, MyG.Xmin), MaxY As Double = If(MyG.ReverseY, MyG.Ymax, MyG.Ymin)
        Dim X1 As Single = CSng(Xo + (X - MaxX) * iX * MyG.ScaleX)
        Dim Y1 As Single = CSng(Yo + (Ycoord - MaxY) * jY * MyG.ScaleY)
        Dim Hpx As Single = CSng(Math.Max(4, Math.Abs(MySP.S * MyG.ScaleY)))
        Dim C As Color = If(MySP.IsActive(MyStage), Color.SteelBlue, Color.DimGray)
        Dim R As New RectangleF(X1 - 3, Y1 - Hpx / 2, 6, Hpx)
        Using B As New Drawing2D.HatchBrush(Drawing2D.HatchStyle.BackwardDiagonal, C, Color.White)
            g.FillRectangle(B, R)
        End Using
        Using Pn As New Pen(C)
            g.DrawRectangle(Pn, R.X, R.Y, R.Width, R.Height)
        End Using
    End Sub

End Module
