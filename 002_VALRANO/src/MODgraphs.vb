Partial Module MODgraphs

    ''' <summary>
    ''' The axes of a drawn graph or plan: model X from Xmin to Xmax and Y from Ymin to Ymax, drawn at
    ''' ScaleX / ScaleY pixels a unit (screen x = (X - Xmin) ScaleX, screen y = (Ymax - Y) ScaleY, or
    ''' mirrored where ReverseX / ReverseY is set), with grid spacings, tick sizes, pens, titles and the
    ''' legend's place.
    ''' </summary>
    Public Structure GraphSetting
        Public Xmin, Xmax, Ymin, Ymax As Double
        Public ScaleX, ScaleY As Double
        Public ReverseX, ReverseY As Boolean
        Public UseAutoScale As Boolean
        Public SameScales As Boolean
        Public MajorGridX, MinorGridX, MajorGridY, MinorGridY As Double
        Public UseMajorGridX, UseMajorGridY, UseMinorGridX, UseMinorGridY As Boolean
        Public UseMajorTickX, UseMajorTickY, UseMinorTickX, UseMinorTickY As Boolean
        Public TickSizeX, TickSizeY, TickSizeXmin, TickSizeYmin As Integer
        Public MajorGridPenX, MinorGridPenX, MajorGridPenY, MinorGridPenY As Pen
        Public XaxisPen, YaxisPen As Pen
        Public Xtitle, Ytitle As String
        Public ShowLegend As Boolean
        Public LegendLocate As Integer
        Public CustomLocation As Point
        Public CustomLocateZeroX As Boolean
    End Structure

    ''' <summary>The graph settings of the diagrams of one item, drawn side by side.</summary>
    Public Class GraphSettingArrays
        Public MyGR() As GraphSetting
    End Class

    ''' <summary>How one data series is drawn: marks, colours, pen, line or fill, and its titles.</summary>
    Public Structure DataSeriesSettings
        Public Enum CurveTypeEnum
            Curve
        End Enum
        Public MarkSize As Integer
        Public MarkStyle As Integer
        Public ForeColor As Color
        Public BackColor As Color
        Public UseBackColor As Boolean
        Public MyPen As Pen
        Public MyFillBrush As SolidBrush
        Public ShortTitle As String
        Public ShowArrows As Boolean
        Public UseLine As Boolean
        Public FillSeries As Boolean
        Public AutoLine As Boolean
        Public CustomType As CurveTypeEnum
    End Structure

End Module
