''' <summary>
''' Project areas: closed (or open) point perimeters in plan, in project coordinates (PT) and, when
''' drawn on a map, in longitude/latitude (PT_GLOBAL).
''' </summary>
Module MOD_ProjectAreas

    Public Const ProjectAreaSimple As Integer = 0
    Public Const ProjectAreaFromGoogleMap As Integer = 1

    Public Enum enumPerimeterType
        General = 0
        ProjectArea = 1
        GeoSectionPath = 2
        BuildingFootprint = 3
    End Enum

    ''' <summary>A perimeter of points: project coordinates PT, longitude (x) / latitude (y) PT_GLOBAL.</summary>
    Public Class PointPerimeter
        Public Name As String
        Public Type As Integer
        Public IsOpen As Boolean
        Public PT As New List(Of sNodeCl)
        Public PT_GLOBAL As New List(Of sNodeCl)
        Public DetectPath As New DetectionPath

        ''' <summary>PT from PT_GLOBAL through the project map reference.</summary>
        Public Sub SetLocalCoordinatesFromGlobal(ByRef MyI As ProjectInformation)
            ' Rebuilds PT from scratch out of PT_GLOBAL, so any local points already in PT are
            ' discarded. Offsets are measured from the shared Project3D map reference point (RefX,
            ' RefY at RefLongitude, RefLatitude).
            Dim MR As MOD_MapReferences.MapReference = MOD_3D_Project.Project3D.MapRef
            PT.Clear()
            For Each G In PT_GLOBAL
                Dim n As New sNodeCl
                ' The longitude difference is converted to a length at the point's own latitude
                ' G.y.
                n.x = MR.RefX + MOD_MapReferences.MapReference.LongitudeToLength(G.x - MR.RefLongitude, MyI, G.y)
                ' Northing is the difference of the two latitude lengths, added to RefY.
                n.y = MR.RefY + MOD_MapReferences.MapReference.LatitudeToLength(G.y, MyI) - MOD_MapReferences.MapReference.LatitudeToLength(MR.RefLatitude, MyI)
                n.z = G.z
                PT.Add(n)
            Next
        End Sub
        ''' <summary>
        ''' Even-odd ray casting over PT only: each edge crossing the horizontal line through Y to
        ''' the right of X toggles the result. The perimeter is treated as closed even when IsOpen,
        ''' and an empty PT returns False. For example, the square (0,0),(10,0),(10,10),(0,10) and
        ''' the point (5,5) toggle once, on the x=10 edge, giving True.
        ''' </summary>
        Public Function ContainsPoint(ByVal X As Double, ByVal Y As Double) As Boolean
            Dim inside As Boolean = False
            Dim n As Integer = PT.Count
            Dim j As Integer = n - 1
            For i = 0 To n - 1
                ' The division runs only when the edge's two y values straddle Y, so the divisor
                ' is never zero.
                If ((PT(i).y > Y) <> (PT(j).y > Y)) AndAlso (X < (PT(j).x - PT(i).x) * (Y - PT(i).y) / (PT(j).y - PT(i).y) + PT(i).x) Then inside = Not inside
                j = i
            Next
            Return inside
        End Function
    End Class

    ''' <summary>A named project area (project limits, building footprint ...).</summary>
    Public Class ProjectArea
        Public Name As String
        Public Type As Integer
        Public Perimeter As New PointPerimeter

        ''' <summary>Reads "x y" (or "x,y") pairs, one per line, into the perimeter.</summary>
        Public Sub ReadFromTextFile(ByVal FileName As String)
            ' Lines without two parseable numbers are skipped. Because parsing uses the invariant
            ' culture, a comma acts as a separator, not a decimal mark. A failed third value
            ' leaves z at 0.
            Perimeter.PT.Clear()
            For Each line In IO.File.ReadAllLines(FileName)
                Dim p() As String = line.Split(New Char() {" "c, ","c, ";"c, vbTab}, StringSplitOptions.RemoveEmptyEntries)
                Dim x, y As Double
                If p.Length >= 2 AndAlso Double.TryParse(p(0), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, x) AndAlso Double.TryParse(p(1), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, y) Then
                    Dim n As New sNodeCl
                    n.x = x : n.y = y
                    If p.Length >= 3 Then Double.TryParse(p(2), Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, n.z)
                    Perimeter.PT.Add(n)
                End If
            Next
        End Sub
        ''' <summary>
        ''' Detection hits whatever GRP the last DrawPlan stored. IsSelected is overwritten on every
        ''' call, so a miss clears an earlier selection.
        ''' </summary>
        Public Shared Function DetectProjectArea(ByRef P As ProjectArea, ByVal X As Double, ByVal Y As Double, ByVal OnlyInFront As Boolean) As Boolean
            If P Is Nothing Then Return False
            If P.Perimeter.DetectPath Is Nothing Then Return False
            Dim hit As Boolean = P.Perimeter.DetectPath.IsDetected(CSng(X), CSng(Y))
            P.Perimeter.DetectPath.IsSelected = hit
            Return hit
        End Function
        ''' <summary>
        ''' This overload maps y upward from Ymin, as Yo - (y - Ymin)·ScaleY. The GMap overload maps
        ''' y from Ymax. Fewer than two points draws nothing.
        ''' </summary>
        Public Sub DrawPlan(ByRef g As Graphics, ByVal C As Color, ByVal MyN As Integer, ByRef MyG As GraphSetting, ByVal Xo As Double, ByVal Yo As Double, ByVal SCLP As Double, ByVal ShowLoads As Boolean, ByVal ShowName As Boolean, ByRef MyI As ProjectInformation, ByRef P3 As Project3D_Deep)
            If Perimeter.PT.Count < 2 Then Exit Sub
            Dim pts(Perimeter.PT.Count - 1) As PointF
            For i = 0 To Perimeter.PT.Count - 1
                ' For example, Yo 500, Ymin 0, ScaleY 2 and y 10 give pixel row 480.
                pts(i) = New PointF(CSng(Xo + (Perimeter.PT(i).x - MyG.Xmin) * MyG.ScaleX), CSng(Yo - (Perimeter.PT(i).y - MyG.Ymin) * MyG.ScaleY))
            Next
            Dim GRP As New Drawing2D.GraphicsPath
            If Perimeter.IsOpen Then GRP.AddLines(pts) Else GRP.AddPolygon(pts)
            ' Kept so that DetectProjectArea can hit-test the area as last drawn.
            Perimeter.DetectPath.GRP = GRP
            Using b As New SolidBrush(C)
                If Not Perimeter.IsOpen Then g.FillPath(b, GRP)
            End Using
            g.DrawPath(Pens.Black, GRP)
            If ShowName AndAlso Name <> "" Then g.DrawString(Name, SystemFonts.DefaultFont, Brushes.Black, pts(0))
        End Sub
    End Class

End Module
