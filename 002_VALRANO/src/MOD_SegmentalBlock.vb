''' <summary>Segmental (stacked) block walls: the blocks of a gravity wall and their per-stage results.</summary>
Module MOD_SegmentalBlock

    ''' <summary>A rectangular notch b1 x h1 (section units) cut out of one corner of a block.</summary>
    Public Class BlockCope
        Public HasCope As Boolean
        Public b1 As Double
        Public h1 As Double

        Public Function Clone() As BlockCope
            Return CType(Me.MemberwiseClone(), BlockCope)
        End Function
    End Class

    ''' <summary>
    ''' One block of a stacked wall: height h and bottom width b (length units), top width Btop,
    ''' Offset from the block below and OffsetTop (slant of the left face over the block height) in
    ''' section units (times ConvDX gives length), unit weight gamma, interface friction angle PHI
    ''' (degrees) and shear key capacity ShearKeyCap (force per length). PT is the block outline once
    ''' positioned (PositionBlockList), closed, clockwise from the bottom-left corner.
    ''' </summary>
    Public Class SegmentalBlock
        Public Name As String = ""
        Public h As Double = 1
        Public b As Double = 1
        Public Btop As Double = 1
        Public Offset As Double
        Public OffsetTop As Double
        Public gamma As Double
        Public PHI As Double = 30
        Public ShearKeyCap As Double
        Public CopeTopR As New BlockCope
        Public CopeBottomL As New BlockCope
        Public CopeBottomR As New BlockCope
        Public PT As New List(Of Dpoint)

        Public Function Clone() As SegmentalBlock
            Dim B As SegmentalBlock = CType(Me.MemberwiseClone(), SegmentalBlock)
            B.CopeTopR = CopeTopR.Clone()
            B.CopeBottomL = CopeBottomL.Clone()
            B.CopeBottomR = CopeBottomR.Clone()
            B.PT = New List(Of Dpoint)(PT)
            Return B
        End Function

        Public Sub ModifyUnits(ByRef U As ModMain.UnitConversion, ByVal DoRound As Boolean)
            h *= U.L : b *= U.L : Btop *= U.L
            Offset *= U.Dx : OffsetTop *= U.Dx
            For Each C As BlockCope In {CopeTopR, CopeBottomL, CopeBottomR}
                C.b1 *= U.Dx : C.h1 *= U.Dx
            Next
            gamma *= U.D
            ShearKeyCap *= U.F
            If DoRound Then
                h = Math.Round(h, U.rL) : b = Math.Round(b, U.rL) : Btop = Math.Round(Btop, U.rL)
                Offset = Math.Round(Offset, U.rDx) : OffsetTop = Math.Round(OffsetTop, U.rDx)
                gamma = Math.Round(gamma, U.rD) : ShearKeyCap = Math.Round(ShearKeyCap, U.rF)
            End If
            For i As Integer = 0 To PT.Count - 1
                PT(i) = New Dpoint With {.X = PT(i).X * U.L, .Y = PT(i).Y * U.L}
            Next
        End Sub

        Public ReadOnly Property RightSideXmin As Double
            Get
                ' The smallest X of the right face (the points right of the block's middle).
                If PT Is Nothing OrElse PT.Count = 0 Then Return b
                Dim xm As Double = 0
                For Each P As Dpoint In PT
                    xm += P.X
                Next
                xm /= PT.Count
                Dim R As Double = Double.MaxValue
                For Each P As Dpoint In PT
                    If P.X > xm Then R = Math.Min(R, P.X)
                Next
                If R = Double.MaxValue Then Return PT.Max(Function(q) q.X)
                Return R
            End Get
        End Property

        Public Sub RotateCoordinates(ByVal Xc As Double, ByVal Yc As Double, ByVal Theta As Double)
            For i As Integer = 0 To PT.Count - 1
                Dim x As Double = PT(i).X, y As Double = PT(i).Y
                Mod_Math.Rotate_Coordinates(x, y, Xc, Yc, Theta)
                PT(i) = New Dpoint With {.X = x, .Y = y}
            Next
        End Sub

        Public Sub Draw(ByRef g As Graphics, ByRef P As Pen, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As MODgraphs.GraphSetting)
            If PT Is Nothing OrElse PT.Count < 3 Then Exit Sub
            Dim Pts(PT.Count - 1) As PointF
            For i As Integer = 0 To PT.Count - 1
                Pts(i) = New PointF(CSng(Xo + (PT(i).X - MyG.Xmin) * MyG.ScaleX), CSng(Yo + (MyG.Ymax - PT(i).Y) * MyG.ScaleY))
            Next
            g.DrawPolygon(P, Pts)
        End Sub

        ''' <summary>Weight per unit width of the block's material on the vertical at x above elevation y.</summary>
        Public Function WnetBlock(ByVal x As Double, ByVal y As Double) As Double
            If PT Is Nothing OrElse PT.Count < 3 Then Return 0
            Dim Ys() As Double = Nothing
            If Not Mod_Math.Inter_ClosedPath_MultiYatX(PT, Ys, x) OrElse Ys Is Nothing Then Return 0
            Array.Sort(Ys)
            Dim H As Double = 0
            For i As Integer = 0 To Ys.GetUpperBound(0) - 1 Step 2
                Dim a As Double = Math.Max(Ys(i), y), c As Double = Ys(i + 1)
                If c > a Then H += c - a
            Next
            Return H * gamma
        End Function

        Public Shared Function AssemblePointsFromStack(ByRef L As List(Of SegmentalBlock), ByVal Xo As Double, ByVal Yo As Double, ByVal Theta As Double, ByRef MyI As ProjectInformation, ByVal TopEL As Double) As List(Of Dpoint)
            ' The outline of the stack: up the left faces of the blocks from the bottom-left corner,
            ' across the top, down the right faces to the bottom-right corner, closed at the start.
            Dim R As New List(Of Dpoint)
            If L Is Nothing OrElse L.Count = 0 Then Return R
            PositionBlockList(L, Xo, Yo, Theta, MyI)
            Dim Sides As New List(Of List(Of Dpoint)), RightSides As New List(Of List(Of Dpoint))
            For Each B As SegmentalBlock In L
                Dim Lf As New List(Of Dpoint), Rt As New List(Of Dpoint)
                B.SplitFaces(Lf, Rt)
                Sides.Add(Lf) : RightSides.Add(Rt)
            Next
            For Each Lf As List(Of Dpoint) In Sides
                R.AddRange(Lf)
            Next
            For k As Integer = RightSides.Count - 1 To 0 Step -1
                R.AddRange(RightSides(k))
            Next
            ' The top lies at TopEL (the block heights summed from Yo can miss it by a rounding).
            For i As Integer = 0 To R.Count - 1
                If Math.Abs(R(i).Y - TopEL) < 0.000001 Then R(i) = New Dpoint With {.X = R(i).X, .Y = TopEL}
            Next
            If R.Count > 0 Then R.Add(R(0))
            Return R
        End Function

        ''' <summary>The left face of the positioned block (bottom to top) and its right face (top to bottom).</summary>
        Friend Sub SplitFaces(ByRef Lf As List(Of Dpoint), ByRef Rt As List(Of Dpoint))
            ' PT is clockwise from the bottom-left: left-face points first, then the top-right and
            ' right-face points; the split is at the top-left corner (index mLeftCount - 1).
            For i As Integer = 0 To PT.Count - 2
                If i < mLeftCount Then Lf.Add(PT(i)) Else Rt.Add(PT(i))
            Next
        End Sub

        Private mLeftCount As Integer

        ''' <summary>Places the block with its bottom-left corner at (x0, y0) (length units) and sets its outline PT.</summary>
        Friend Sub Place(ByVal x0 As Double, ByVal y0 As Double, ByRef MyI As ProjectInformation)
            Dim cv As Double = If(MyI.ConvDX > 0, MyI.ConvDX, 1)
            Dim bt As Double = If(Btop > 0, Btop, b)
            Dim xTL As Double = x0 + OffsetTop * cv
            Dim xTR As Double = xTL + bt
            Dim xBR As Double = x0 + b
            Dim xl = Function(z As Double) x0 + (xTL - x0) * z / h
            Dim xr = Function(z As Double) xBR + (xTR - xBR) * z / h
            PT = New List(Of Dpoint)
            ' left face, bottom to top
            If CopeBottomL.HasCope AndAlso CopeBottomL.b1 > 0 AndAlso CopeBottomL.h1 > 0 Then
                Dim cb As Double = CopeBottomL.b1 * cv, ch As Double = Math.Min(CopeBottomL.h1 * cv, h)
                PT.Add(New Dpoint With {.X = x0 + cb, .Y = y0})
                PT.Add(New Dpoint With {.X = xl(ch) + cb, .Y = y0 + ch})
                PT.Add(New Dpoint With {.X = xl(ch), .Y = y0 + ch})
            Else
                PT.Add(New Dpoint With {.X = x0, .Y = y0})
            End If
            PT.Add(New Dpoint With {.X = xTL, .Y = y0 + h})
            mLeftCount = PT.Count
            ' top right, then the right face down
            If CopeTopR.HasCope AndAlso CopeTopR.b1 > 0 AndAlso CopeTopR.h1 > 0 Then
                Dim cb As Double = CopeTopR.b1 * cv, ch As Double = Math.Min(CopeTopR.h1 * cv, h)
                PT.Add(New Dpoint With {.X = xTR - cb, .Y = y0 + h})
                PT.Add(New Dpoint With {.X = xr(h - ch) - cb, .Y = y0 + h - ch})
                PT.Add(New Dpoint With {.X = xr(h - ch), .Y = y0 + h - ch})
            Else
                PT.Add(New Dpoint With {.X = xTR, .Y = y0 + h})
            End If
            If CopeBottomR.HasCope AndAlso CopeBottomR.b1 > 0 AndAlso CopeBottomR.h1 > 0 Then
                Dim cb As Double = CopeBottomR.b1 * cv, ch As Double = Math.Min(CopeBottomR.h1 * cv, h)
                PT.Add(New Dpoint With {.X = xr(ch), .Y = y0 + ch})
                PT.Add(New Dpoint With {.X = xBR - cb, .Y = y0 + ch})
                PT.Add(New Dpoint With {.X = xBR - cb, .Y = y0})
            Else
                PT.Add(New Dpoint With {.X = xBR, .Y = y0})
            End If
            PT.Add(PT(0))
        End Sub

        ''' <summary>Area of the positioned block and its centroid.</summary>
        Friend Function AreaCentroid(ByRef Xc As Double, ByRef Yc As Double) As Double
            Dim n As Integer = PT.Count - 1
            If n < 2 Then Return 0
            Dim X(n) As Double, Y(n) As Double
            For i As Integer = 0 To n
                X(i) = PT(i).X : Y(i) = PT(i).Y
            Next
            Dim A As Double = Mod_Math.Region_Area(X, Y)
            Mod_Math.Region_Area_Centroid(X, Y, A, Xc, Yc)
            Return Math.Abs(A)
        End Function

        Public Shared Sub PositionBlockList(ByRef L As List(Of SegmentalBlock), ByVal Xo As Double, ByVal Yo As Double, ByVal Theta As Double, ByRef MyI As ProjectInformation)
            ' Block 0 sits at (Xo, Yo); each next block on top of it, set back Offset (section units) to -X.
            If L Is Nothing Then Exit Sub
            Dim cv As Double = If(MyI.ConvDX > 0, MyI.ConvDX, 1)
            Dim x As Double = Xo, y As Double = Yo
            For k As Integer = 0 To L.Count - 1
                If k > 0 Then x -= L(k).Offset * cv
                L(k).Place(x, y, MyI)
                y += L(k).h
            Next
            If Theta <> 0 Then
                For Each B As SegmentalBlock In L
                    B.RotateCoordinates(Xo, Yo, Theta)
                Next
            End If
        End Sub

        Public Shared Function WeightAndCentroid(ByRef L As List(Of SegmentalBlock), ByRef Xc As Double, ByRef Yc As Double, ByRef MyI As ProjectInformation) As Double
            ' Weight of the positioned blocks (area times unit weight, in force units with ConvG
            ' beyond the first unit system) and its centre.
            Dim W As Double = 0, Mx As Double = 0, My As Double = 0
            If L Is Nothing Then Return 0
            Dim cg As Double = If(MyI.UnitSystem >= 2, MyI.ConvG, 1)
            For Each B As SegmentalBlock In L
                Dim x As Double, y As Double
                Dim A As Double = B.AreaCentroid(x, y)
                Dim wb As Double = A * B.gamma * cg
                W += wb : Mx += wb * x : My += wb * y
            Next
            If W <> 0 Then Xc = Mx / W : Yc = My / W
            Return W
        End Function

        Public Shared Sub WriteXMLlist(ByRef w As System.Xml.XmlWriter, ByRef L As List(Of SegmentalBlock), ByVal ElementName As String)
            w.WriteStartElement(ElementName)
            If L IsNot Nothing Then
                For Each B As SegmentalBlock In L
                    w.WriteStartElement("SegmentalBlock")
                    MOD_Footings.WriteFieldsXML(w, B)
                    For Each Nm As String In {"CopeTopR", "CopeBottomL", "CopeBottomR"}
                        w.WriteStartElement(Nm)
                        MOD_Footings.WriteFieldsXML(w, B.GetType().GetField(Nm).GetValue(B))
                        w.WriteEndElement()
                    Next
                    w.WriteEndElement()
                Next
            End If
            w.WriteEndElement()
        End Sub

        Public Shared Sub ReadXMLlist(ByRef xn As System.Xml.XmlNode, ByRef L As List(Of SegmentalBlock))
            If L Is Nothing Then L = New List(Of SegmentalBlock) Else L.Clear()
            If xn Is Nothing Then Exit Sub
            For Each c As System.Xml.XmlNode In xn.ChildNodes
                If c.LocalName <> "SegmentalBlock" Then Continue For
                Dim B As New SegmentalBlock
                For Each f As System.Xml.XmlNode In c.ChildNodes
                    Select Case f.LocalName
                        Case "CopeTopR", "CopeBottomL", "CopeBottomR"
                            Dim Cp As Object = B.GetType().GetField(f.LocalName).GetValue(B)
                            For Each g As System.Xml.XmlNode In f.ChildNodes
                                MOD_Footings.ReadFieldXML(g, Cp)
                            Next
                        Case Else
                            MOD_Footings.ReadFieldXML(f, B)
                    End Select
                Next
                L.Add(B)
            Next
        End Sub

        Public Shared Function WriteSegmentBlockXMLstring(ByRef L As List(Of SegmentalBlock)) As String
            Dim sb As New Text.StringBuilder
            Using w As System.Xml.XmlWriter = System.Xml.XmlWriter.Create(sb, New System.Xml.XmlWriterSettings With {.OmitXmlDeclaration = True})
                WriteXMLlist(w, L, "SegmentBlocks")
            End Using
            Return sb.ToString()
        End Function

        Public Shared Sub readXMLStringSegmentBlocks(ByVal s As String, ByRef L As List(Of SegmentalBlock))
            Dim D As New System.Xml.XmlDocument
            D.LoadXml(s.Trim())
            ReadXMLlist(D.DocumentElement, L)
        End Sub
    End Class

    ''' <summary>Stability results of the wall above one block, for one stage.</summary>
    Public Structure BlockStageResult
        Public FSrot As Double
        Public FSslide As Double
        Public q_L As Double
        Public q_R As Double
    End Structure

    ''' <summary>Results of the wall above one block, by stage (RES(stage)).</summary>
    Public Class BlockStageGroupResults
        Public RES() As BlockStageResult = {}

        Public Sub Resize(ByVal n As Integer)
            ReDim Preserve RES(n)
        End Sub

        ''' <summary>Keeps the stability results of stage MyN of the wall above this block: the overturning and sliding factors of ST and the base pressures of R.</summary>
        Public Sub PassFromStage(ByRef ST As Stage, ByRef R As RT_Wall, ByVal MyN As Integer)
            If RES Is Nothing OrElse RES.GetUpperBound(0) < MyN Then Resize(MyN)
            RES(MyN).FSrot = ST.ToeFSrot
            RES(MyN).FSslide = ST.ToeFSpas
            Try
                RES(MyN).q_L = R.MyResults.qMax(MyN)
                RES(MyN).q_R = R.MyResults.qMin(MyN)
            Catch ex As Exception
                RES(MyN).q_L = 0 : RES(MyN).q_R = 0
            End Try
        End Sub
    End Class

End Module
