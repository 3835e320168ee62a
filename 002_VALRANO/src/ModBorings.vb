' Surface lines (layer lines, custom water surfaces, drawn plan lines) and layer look-up in borings.
Module ModBorings

    ''' <summary>
    ''' Index of the boring layer that holds elevation EL: the lowest layer (1..Nlayers) whose top
    ''' is at or above EL; 0 when EL lies above the top of layer 1.
    ''' </summary>
    Public Function LayerIndexAtEL(ByRef B As Boring, ByVal EL As Double) As Integer
        If B Is Nothing Then Return 0
        Return B.LayerIndexAtEL(EL)
    End Function

    Private Function D2S(ByVal V As Double) As String
        Return V.ToString("R", Globalization.CultureInfo.InvariantCulture)
    End Function

    Private Function S2D(ByVal T As String) As Double
        Dim V As Double
        If Double.TryParse(T, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, V) Then Return V
        Return Val(T)
    End Function

    ''' <summary>
    ''' A polyline of points PT (X along the section, Y elevation). As a layer line, Index is the
    ''' soil below it.
    ''' </summary>
    Public Class SurfaceLine
        Public PT() As Dpoint
        Public Index As Integer
        Public GeneralType As Integer

        Public Sub New()
            ReDim PT(0)
        End Sub

        ''' <summary>Writes every line of L inside element ElementName.</summary>
        Public Shared Sub WriteListToXML(ByRef w As System.Xml.XmlWriter, ByRef L As List(Of SurfaceLine), ByVal ElementName As String, ByVal ID As String)
            w.WriteStartElement(ElementName)
            w.WriteAttributeString("ID", ID)
            If L IsNot Nothing Then
                For i As Integer = 0 To L.Count - 1
                    If L(i) IsNot Nothing Then L(i).WriteToXML(w, "SurfaceLine", CStr(i))
                Next
            End If
            w.WriteEndElement()
        End Sub

        ''' <summary>Reads the SurfaceLine elements of xl into L (cleared first).</summary>
        Public Shared Sub ReadXMLlist(ByRef xl As System.Xml.XmlNodeList, ByRef L As List(Of SurfaceLine))
            If L Is Nothing Then L = New List(Of SurfaceLine) Else L.Clear()
            If xl Is Nothing Then Exit Sub
            For Each x As System.Xml.XmlNode In xl
                If x.LocalName = "SurfaceLine" Then
                    Dim S As New SurfaceLine
                    S.ReadFromXML(x)
                    L.Add(S)
                End If
            Next
        End Sub

        ''' <summary>
        ''' Extends the line to the right boundary of the section (DS.ProjectInfo.Right), past the
        ''' second wall, at the elevation of its last point.
        ''' </summary>
        Public Sub AddPointsFor2ndWall(ByRef DS As DesignSection)
            If PT Is Nothing OrElse PT.Length = 0 Then Exit Sub
            Dim n As Integer = PT.GetUpperBound(0)
            Dim XR As Double = DS.ProjectInfo.Right
            If XR > PT(n).X Then
                ReDim Preserve PT(n + 1)
                PT(n + 1) = New Dpoint With {.X = XR, .Y = PT(n).Y}
            End If
        End Sub

        ''' <summary>Copies every point, the index and the type of A into B (a new line).</summary>
        Public Sub Copy(ByRef A As SurfaceLine, ByRef B As SurfaceLine)
            If A Is Nothing Then B = Nothing : Exit Sub
            Dim C As New SurfaceLine
            If A.PT Is Nothing Then C.PT = Nothing Else C.PT = CType(A.PT.Clone(), Dpoint())
            C.Index = A.Index
            C.GeneralType = A.GeneralType
            B = C
        End Sub

        ''' <summary>Copies this line into B (a new line).</summary>
        Public Sub Copy(ByRef B As SurfaceLine)
            Copy(Me, B)
        End Sub

        ''' <summary>
        ''' Elevation of the line at X, linear between points, flat beyond its ends; on a vertical
        ''' step at X the higher point.
        ''' </summary>
        Public Function Y_Surface(ByVal X As Double) As Double
            If PT Is Nothing OrElse PT.Length = 0 Then Return 0
            Dim n As Integer = PT.GetUpperBound(0)
            Dim iFirst As Integer = 0, iLast As Integer = n
            If PT(n).X < PT(0).X Then iFirst = n : iLast = 0
            If X <= PT(iFirst).X Then Return PT(iFirst).Y
            If X >= PT(iLast).X Then Return PT(iLast).Y
            Dim found As Boolean = False
            Dim Y As Double = Double.MinValue
            For i As Integer = 0 To n - 1
                Dim x1 As Double = PT(i).X, x2 As Double = PT(i + 1).X
                If x1 = x2 Then
                    If x1 = X Then Y = Math.Max(Y, Math.Max(PT(i).Y, PT(i + 1).Y)) : found = True
                ElseIf X >= Math.Min(x1, x2) AndAlso X <= Math.Max(x1, x2) Then
                    Y = Math.Max(Y, PT(i).Y + (PT(i + 1).Y - PT(i).Y) * (X - x1) / (x2 - x1))
                    found = True
                End If
            Next
            If found Then Return Y
            Return PT(iLast).Y
        End Function

        ''' <summary>Makes the line n + 1 points long; KeepPoints keeps the points it has.</summary>
        Public Sub ResetPoints(Optional ByVal n As Integer = 0, Optional ByVal KeepPoints As Boolean = False)
            If KeepPoints AndAlso PT IsNot Nothing Then
                ReDim Preserve PT(Math.Max(n, 0))
            Else
                ReDim PT(Math.Max(n, 0))
            End If
        End Sub

        ''' <summary>
        ''' Adds the clicked point (X, Y) of a line drawn on the plan: the last point, the end that
        ''' follows the mouse, is fixed at (X, Y) and a new last point starts there.
        ''' </summary>
        Public Sub AddPoint(ByVal X As Double, ByVal Y As Double)
            Dim n As Integer = If(PT Is Nothing, -1, PT.GetUpperBound(0))
            If n >= 0 Then PT(n) = New Dpoint With {.X = X, .Y = Y}
            ReDim Preserve PT(n + 1)
            PT(n + 1) = New Dpoint With {.X = X, .Y = Y}
        End Sub

        ''' <summary>True when (X, Y) lies within Tol of the first point of a line of three points or more.</summary>
        Public Function PointIsCloseToStart(ByVal X As Double, ByVal Y As Double, ByVal Tol As Double) As Boolean
            If PT Is Nothing OrElse PT.Length < 3 Then Return False
            Return Math.Sqrt((PT(0).X - X) ^ 2 + (PT(0).Y - Y) ^ 2) <= Tol
        End Function

        Public Sub Move(ByVal DX As Double, ByVal DY As Double)
            If PT Is Nothing Then Exit Sub
            For i As Integer = 0 To PT.GetUpperBound(0)
                PT(i).X += DX
                PT(i).Y += DY
            Next
        End Sub

        ''' <summary>Draws the line on a plan or section view with pen P.</summary>
        Public Sub Draw(ByRef g As Graphics, ByVal MyXo As Integer, ByVal MyYo As Integer, ByRef MyG As GraphSetting, ByRef P As Pen)
            If PT Is Nothing OrElse PT.Length < 2 Then Exit Sub
            Dim pts(PT.GetUpperBound(0)) As PointF
            For i As Integer = 0 To PT.GetUpperBound(0)
                pts(i) = New PointF(CSng(MyXo + (PT(i).X - MyG.Xmin) * MyG.ScaleX), CSng(MyYo + (MyG.Ymax - PT(i).Y) * MyG.ScaleY))
            Next
            g.DrawLines(P, pts)
        End Sub

        ''' <summary>Sets the points from X() and Y() shifted by DX, DY; Reverse takes them from the last.</summary>
        Public Sub GenerateFromXYvalues(ByRef X() As Double, ByRef Y() As Double, ByVal Reverse As Boolean, ByVal DX As Double, ByVal DY As Double)
            If X Is Nothing OrElse Y Is Nothing Then Exit Sub
            Dim n As Integer = Math.Min(X.GetUpperBound(0), Y.GetUpperBound(0))
            ReDim PT(n)
            For i As Integer = 0 To n
                Dim j As Integer = If(Reverse, n - i, i)
                PT(i).X = X(j) + DX
                PT(i).Y = Y(j) + DY
            Next
        End Sub

        ''' <summary>
        ''' The ground surface of stage MyN across the section, left to right: the surface left of
        ''' the first wall, then right of each wall. SetPoints also makes it this line's points.
        ''' </summary>
        Public Sub SetGroundSurfaceArray(ByVal MyN As Integer, ByRef DS As DesignSection, ByRef X() As Double, ByRef Z() As Double, ByVal SetPoints As Boolean)
            Dim L As New List(Of Dpoint)
            Dim ST = DS.Staging(0).S(MyN)
            If ST.SurfaceL IsNot Nothing Then L.AddRange(ST.SurfaceL)
            For w As Integer = 0 To DS.GetNumberOfWalls()
                Dim SR = DS.Staging(w).S(MyN).SurfaceR
                If SR Is Nothing Then Continue For
                For Each p In SR
                    If L.Count = 0 OrElse p.X >= L(L.Count - 1).X Then L.Add(p)
                Next
            Next
            Dim n As Integer = L.Count - 1
            ReDim X(Math.Max(n, 0)), Z(Math.Max(n, 0))
            For i As Integer = 0 To n
                X(i) = L(i).X
                Z(i) = L(i).Y
            Next
            If SetPoints AndAlso n >= 0 Then PT = L.ToArray
        End Sub

        ''' <summary>
        ''' Makes S the straight line from (X, Y) at Angle (radians from the horizontal) up to the
        ''' ground given by Xground, Zground (or 1000 units long when no ground is given).
        ''' </summary>
        Public Sub Generate_SurfaceFromAngleAndPoint(ByRef S As SurfaceLine, ByVal Angle As Double, ByVal X As Double, ByVal Y As Double,
                                                     ByRef Xground() As Double, ByRef Zground() As Double)
            If S Is Nothing Then S = New SurfaceLine
            Dim X2 As Double = X + 1000.0 * Math.Cos(Angle)
            Dim Y2 As Double = Y + 1000.0 * Math.Sin(Angle)
            If Xground IsNot Nothing AndAlso Zground IsNot Nothing AndAlso Xground.Length > 1 Then
                Dim best As Double = Double.MaxValue
                For i As Integer = 0 To Math.Min(Xground.GetUpperBound(0), Zground.GetUpperBound(0)) - 1
                    Dim P As Dpoint
                    If SegmentIntersect(X, Y, X2, Y2, Xground(i), Zground(i), Xground(i + 1), Zground(i + 1), P) Then
                        Dim d As Double = (P.X - X) ^ 2 + (P.Y - Y) ^ 2
                        If d > 0.0000000001 AndAlso d < best Then best = d : X2 = P.X : Y2 = P.Y
                    End If
                Next
            End If
            ReDim S.PT(1)
            S.PT(0) = New Dpoint With {.X = X, .Y = Y}
            S.PT(1) = New Dpoint With {.X = X2, .Y = Y2}
        End Sub

        Private Shared Function SegmentIntersect(ByVal ax As Double, ByVal ay As Double, ByVal bx As Double, ByVal by As Double,
                                                 ByVal cx As Double, ByVal cy As Double, ByVal dx As Double, ByVal dy As Double, ByRef P As Dpoint) As Boolean
            Dim den As Double = (bx - ax) * (dy - cy) - (by - ay) * (dx - cx)
            If Math.Abs(den) < 1.0E-12 Then Return False
            Dim t As Double = ((cx - ax) * (dy - cy) - (cy - ay) * (dx - cx)) / den
            Dim u As Double = ((cx - ax) * (by - ay) - (cy - ay) * (bx - ax)) / den
            If t < 0 OrElse t > 1 OrElse u < 0 OrElse u > 1 Then Return False
            P.X = ax + t * (bx - ax)
            P.Y = ay + t * (by - ay)
            Return True
        End Function

        ''' <summary>
        ''' Points where the line crosses the ground polyline away from its own ends; IL gets, for
        ''' each, the index of the segment of this line that crosses.
        ''' </summary>
        Public Function InternalPointsIntersect(ByRef Xground() As Double, ByRef Zground() As Double, ByRef IL As List(Of Integer)) As List(Of Dpoint)
            Dim R As New List(Of Dpoint)
            If IL Is Nothing Then IL = New List(Of Integer) Else IL.Clear()
            If PT Is Nothing OrElse PT.Length < 2 OrElse Xground Is Nothing OrElse Zground Is Nothing Then Return R
            Dim nG As Integer = Math.Min(Xground.GetUpperBound(0), Zground.GetUpperBound(0))
            Dim n As Integer = PT.GetUpperBound(0)
            Const TOL As Double = 0.000001
            For i As Integer = 0 To n - 1
                For j As Integer = 0 To nG - 1
                    Dim P As Dpoint
                    If SegmentIntersect(PT(i).X, PT(i).Y, PT(i + 1).X, PT(i + 1).Y, Xground(j), Zground(j), Xground(j + 1), Zground(j + 1), P) Then
                        Dim atStart As Boolean = Math.Abs(P.X - PT(0).X) < TOL AndAlso Math.Abs(P.Y - PT(0).Y) < TOL
                        Dim atEnd As Boolean = Math.Abs(P.X - PT(n).X) < TOL AndAlso Math.Abs(P.Y - PT(n).Y) < TOL
                        If atStart OrElse atEnd Then Continue For
                        Dim dup As Boolean = False
                        For Each q In R
                            If Math.Abs(q.X - P.X) < TOL AndAlso Math.Abs(q.Y - P.Y) < TOL Then dup = True
                        Next
                        If Not dup Then R.Add(P) : IL.Add(i)
                    End If
                Next
            Next
            Return R
        End Function

        ''' <summary>
        ''' Puts the internal crossing points PTX into the line (after the segments IL) and brings
        ''' every point between them that lies above the ground down onto the ground, taken as the
        ''' line through the crossing points. DXi and DYi follow the new point count.
        ''' </summary>
        Public Sub AdjustLineForInternalIntersectionPoints(ByRef PTX As List(Of Dpoint), ByRef IL As List(Of Integer), ByVal RS_Side As Integer,
                                                           ByRef DXi() As Double, ByRef DYi() As Double)
            If PTX Is Nothing OrElse PTX.Count = 0 OrElse PT Is Nothing Then Exit Sub
            Dim L As New List(Of Dpoint)(PT)
            Dim ins As New List(Of Integer)
            ' insert from the last segment backwards so earlier indexes stay valid
            Dim segs As List(Of Integer) = IL, pts As List(Of Dpoint) = PTX
            Dim order = Enumerable.Range(0, pts.Count).OrderByDescending(Function(k) segs(k)).ThenByDescending(Function(k) pts(k).X * RS_Side).ToList()
            For Each k In order
                L.Insert(IL(k) + 1, PTX(k))
            Next
            ' the crossing points in the new list, by position
            Dim idx As New List(Of Integer)
            For i As Integer = 0 To L.Count - 1
                For Each q In PTX
                    If q.X = L(i).X AndAlso q.Y = L(i).Y Then idx.Add(i) : Exit For
                Next
            Next
            For k As Integer = 0 To idx.Count - 2
                Dim a As Dpoint = L(idx(k)), b As Dpoint = L(idx(k + 1))
                For i As Integer = idx(k) + 1 To idx(k + 1) - 1
                    Dim yG As Double = a.Y
                    If b.X <> a.X Then yG = a.Y + (b.Y - a.Y) * (L(i).X - a.X) / (b.X - a.X)
                    If L(i).Y > yG Then L(i) = New Dpoint With {.X = L(i).X, .Y = yG}
                Next
            Next
            PT = L.ToArray
            Dim n As Integer = PT.GetUpperBound(0)
            If DXi Is Nothing Then ReDim DXi(n) Else ReDim Preserve DXi(n)
            If DYi Is Nothing Then ReDim DYi(n) Else ReDim Preserve DYi(n)
        End Sub

        ''' <summary>
        ''' The boring that the layer lines of DS make at X: the ground at X (Y_SurfaceGeneral) is
        ''' the top, and every layer line that reaches X starts a layer of its soil (Index).
        ''' </summary>
        Public Sub GenerateEquivalentBoringAtX(ByVal MyN As Integer, ByVal X As Double, ByRef DS As DesignSection, ByRef B As Boring,
                                               ByRef MySoils() As Soil, ByRef P3 As Project3D_Deep)
            Dim ySurf As Double = Y_SurfaceGeneral(MyN, X, DS, P3)
            BuildBoringAtX(X, DS, B, MySoils, ySurf)
        End Sub

        ''' <summary>As GenerateEquivalentBoringAtX, with the ground at elevation SurfEL.</summary>
        Public Sub GenerateEquivalentBoringAtX_SpecificEL(ByVal MyN As Integer, ByVal X As Double, ByRef DS As DesignSection, ByRef B As Boring,
                                                        ByRef MySoils() As Soil, ByVal SurfEL As Double)
            BuildBoringAtX(X, DS, B, MySoils, SurfEL)
        End Sub

        Private Shared Sub BuildBoringAtX(ByVal X As Double, ByRef DS As DesignSection, ByRef B As Boring, ByRef MySoils() As Soil, ByVal ySurf As Double)
            Dim Lines As List(Of SurfaceLine) = DS.LayerLines
            Dim tops As New List(Of KeyValuePair(Of Double, Integer))
            If Lines IsNot Nothing Then
                For Each L In Lines
                    If L Is Nothing OrElse L.PT Is Nothing OrElse L.PT.Length = 0 Then Continue For
                    Dim xmin As Double = L.PT.Min(Function(p) p.X), xmax As Double = L.PT.Max(Function(p) p.X)
                    If Lines.Count > 1 AndAlso (X < xmin - 0.000001 OrElse X > xmax + 0.000001) Then Continue For
                    tops.Add(New KeyValuePair(Of Double, Integer)(L.Y_Surface(X), L.Index))
                Next
            End If
            ' highest first; of lines meeting at one elevation the one listed last wins
            tops = tops.Select(Function(t, k) New With {t, k}).OrderByDescending(Function(a) a.t.Key).ThenByDescending(Function(a) a.k).Select(Function(a) a.t).ToList()
            B = New Boring(True)
            B.X = X
            B.MyLayers.Add(New SoilLayer)
            Dim lastEL As Double = Double.MaxValue
            For Each t In tops
                If Math.Abs(t.Key - lastEL) < 0.000001 Then Continue For
                Dim SL As New SoilLayer With {.EL = t.Key, .LayerIndx = t.Value}
                If MySoils IsNot Nothing AndAlso t.Value >= 0 AndAlso t.Value <= MySoils.GetUpperBound(0) AndAlso MySoils(t.Value) IsNot Nothing Then
                    SL.OCR = Math.Max(MySoils(t.Value).OCR, 1.0)
                    SL.Ko = Ko_nOCR(MySoils(t.Value), SL.OCR)
                End If
                B.MyLayers.Add(SL)
                lastEL = t.Key
            Next
            If B.MyLayers.Count = 1 Then B.MyLayers.Add(New SoilLayer With {.EL = ySurf, .LayerIndx = 1})
            ' the top layer reaches up to the ground
            If B.MyLayers(1).EL < ySurf Then B.MyLayers(1).EL = ySurf
        End Sub

        ''' <summary>Index, point count and the points, separated by DIVS, on one line.</summary>
        Public Overloads Function ToString(ByRef DIVS As String, ByRef MyVER As Double) As String
            Dim n As Integer = If(PT Is Nothing, 0, PT.Length)
            Dim s As New Text.StringBuilder
            s.Append(CStr(Index)).Append(DIVS).Append(CStr(n))
            For i As Integer = 0 To n - 1
                s.Append(DIVS).Append(D2S(PT(i).X)).Append(DIVS).Append(D2S(PT(i).Y))
            Next
            s.Append(vbCrLf)
            Return s.ToString
        End Function

        ''' <summary>Reads what ToString wrote, from position n of e.</summary>
        Public Sub FromString(ByRef e As String, ByRef DIVS As String, ByRef n As Integer, ByRef MyVER As Double)
            Dim last As Boolean
            Index = CInt(S2D(ReadField(e, n, DIVS, last)))
            Dim cnt As Integer = If(last, 0, CInt(S2D(ReadField(e, n, DIVS, last))))
            If cnt <= 0 Then
                ReDim PT(0)
                Exit Sub
            End If
            ReDim PT(cnt - 1)
            For i As Integer = 0 To cnt - 1
                PT(i).X = S2D(ReadField(e, n, DIVS, last))
                PT(i).Y = S2D(ReadField(e, n, DIVS, last))
            Next
        End Sub

        ''' <summary>The text from n to the next DIVS or line end; n moves past the separator.</summary>
        Private Shared Function ReadField(ByRef e As String, ByRef n As Integer, ByVal DIVS As String, ByRef AtLineEnd As Boolean) As String
            If n < 1 Then n = 1
            Dim iD As Integer = InStr(n, e, DIVS)
            Dim iL As Integer = InStr(n, e, vbCr)
            Dim stopAt As Integer
            AtLineEnd = False
            If iL > 0 AndAlso (iD = 0 OrElse iL < iD) Then
                stopAt = iL : AtLineEnd = True
            ElseIf iD > 0 Then
                stopAt = iD
            Else
                stopAt = Len(e) + 1 : AtLineEnd = True
            End If
            Dim r As String = Mid(e, n, stopAt - n)
            If AtLineEnd AndAlso stopAt <= Len(e) Then
                n = stopAt + 1
                If n <= Len(e) AndAlso Mid(e, n, 1) = vbLf Then n += 1
            Else
                n = stopAt + Len(DIVS)
            End If
            Return r
        End Function

        Public Sub WriteToXML(ByRef w As System.Xml.XmlWriter, ByVal ElementName As String, ByVal ID As String)
            w.WriteStartElement(ElementName)
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("Index", CStr(Index))
            w.WriteElementString("GeneralType", CStr(GeneralType))
            If PT IsNot Nothing Then
                For i As Integer = 0 To PT.GetUpperBound(0)
                    w.WriteStartElement("PT")
                    w.WriteElementString("X", D2S(PT(i).X))
                    w.WriteElementString("Y", D2S(PT(i).Y))
                    w.WriteEndElement()
                Next
            End If
            w.WriteEndElement()
        End Sub

        ''' <summary>Reads the line from its element xn (as WriteToXML wrote it).</summary>
        Public Sub ReadFromXML(ByRef xn As System.Xml.XmlNode)
            If xn Is Nothing Then Exit Sub
            Dim L As New List(Of Dpoint)
            For Each c As System.Xml.XmlNode In xn.ChildNodes
                Select Case c.LocalName
                    Case "Index" : Index = CInt(S2D(c.InnerText))
                    Case "GeneralType" : GeneralType = CInt(S2D(c.InnerText))
                    Case "PT"
                        Dim P As Dpoint
                        For Each v As System.Xml.XmlNode In c.ChildNodes
                            If v.LocalName = "X" Then P.X = S2D(v.InnerText)
                            If v.LocalName = "Y" Then P.Y = S2D(v.InnerText)
                        Next
                        L.Add(P)
                End Select
            Next
            If L.Count > 0 Then PT = L.ToArray Else ReDim PT(0)
        End Sub
    End Class

End Module
