' Holds wall perimeters, each an ordered chain of WallSegment objects that each join two nodes,
' plus point hit testing and path clipping used while drawing them. A perimeter draws its segments
' into a Graphics view, reads and writes itself as delimited text and as XML, and keeps walers,
' struts, anchors, bracing lines and its linked Perimeters3D entry in step when a segment is split
' or removed, or a node is deleted. Tags are the shared key: a segment finds its WallSegmentDx
' through its Tag, and walers find bracing lines by tag. Walers and anchors store positions in
' SEGS, so every insertion or removal is paired with a raise or lowering of those stored indices.
Imports DeepExLink
Imports DeepExLink.Utilities
''' <summary>
''' Module-level helpers serve both classes below: WallPerimeter uses DetectWallSegments3D for hit
''' testing and Perimeter3D_InsertNode when a split must also change its linked perimeter.
''' </summary>
Module MOD_WallPerimeters
    ''' <summary>
    ''' Hit-tests the screen point (MyX, MyY) against each segment's detection path and returns the
    ''' ascending indices of the segments hit. As a side effect it rewrites every IsSelected flag to
    ''' match the hits, and ReturnDetectedSegmentIndex reads those flags later. It returns Nothing,
    ''' not an empty list, when STR is Nothing, when STR is empty, or when nothing was hit.
    ''' </summary>
    Public Function DetectWallSegments3D(ByRef STR As List(Of WallSegment), ByRef MyX As Integer, ByRef MyY As Integer, ByRef ChangeHasOccured As Boolean) As List(Of Integer)
        Dim rVal As New List(Of Integer)
        If STR Is Nothing Then Return Nothing
        If STR.Count = 0 Then Return Nothing
        Dim i As Integer
        ' vCur snapshots each segment's IsSelected before the flags are cleared, so the last loop
        ' can tell whether this test changed the selection.
        Dim vCur(STR.Count - 1) As Boolean
        Dim iLast As Integer = -1
        For i = 0 To STR.Count - 1
            ' A segment that has never been drawn may have no detection path. Giving it an empty
            ' one lets every loop below read IsSelected without a null check.
            If STR(i).MyDetect Is Nothing Then STR(i).MyDetect = New DetectionPath(0, 0, 0, 0)
            vCur(i) = STR(i).MyDetect.IsSelected
            ' All flags are cleared first, so a segment picked by an earlier test stays selected
            ' only if this point hits it again.
            STR(i).MyDetect.IsSelected = False
        Next
        For i = 0 To STR.Count - 1
            ' An exception from IsDetected is swallowed, so that segment counts as not hit and the
            ' remaining segments are still tested.
            Try
                If STR(i).MyDetect.IsDetected(MyX, MyY) Then
                    rVal.Add(i)
                    STR(i).MyDetect.IsSelected = True
                End If
            Catch ex As Exception
            End Try
        Next
        ' Stops at the first flag that differs from its snapshot. ChangeHasOccured is only ever
        ' set to True here, never reset. A caller that tests several perimeters in a row therefore
        ' sees True if any of them changed, and it must clear the flag itself before the first
        ' call.
        For i = 0 To STR.Count - 1
            If vCur(i) <> STR(i).MyDetect.IsSelected Then
                ChangeHasOccured = True
                Exit For
            End If
        Next
        ' IsDetected and ReturnDetectedBraceLineTagAtElevation check for Nothing before reading
        ' Count, which matches this return.
        If rVal.Count = 0 Then Return Nothing
        Return rVal
    End Function
    ''' <summary>
    ''' Returns the part of input that lies inside outerCutter but outside innerCutter. The result
    ''' is a path built from region scan rectangles rather than from the original outline. When
    ''' every point of input already lies inside innerCutter, the result is an empty path and
    ''' nothing is left to draw.
    ''' </summary>
    Public Function ReturnIntersectedGraphicsPath(ByRef input As Drawing2D.GraphicsPath, ByRef outerCutter As Drawing2D.GraphicsPath, ByRef innerCutter As Drawing2D.GraphicsPath) As Drawing2D.GraphicsPath
        Dim rPath As New Drawing2D.GraphicsPath
        ' The empty Then branch is the early case: an input wholly inside the inner cutter leaves
        ' rPath empty.
        If GraphicsPathIsInternalToGraphicsPath(input, innerCutter) Then
        Else
            ' AddPath changes outerCutter itself, so the caller's path still holds the inner
            ' figure after this call. Under the default alternate fill mode, an inner figure lying
            ' inside the outer one becomes a hole in the region built next.
            outerCutter.AddPath(innerCutter, False)
            Using reg As New Region(outerCutter), mtx As New Drawing2D.Matrix
                ' Intersecting with input keeps only the part of input that falls inside the
                ' outer-minus-inner band.
                reg.Intersect(input)
                ' GetRegionScans with an identity matrix returns the region as a set of
                ' rectangles. Adding them as figures turns the clipped area back into a path that
                ' can be filled.
                rPath.AddRectangles(reg.GetRegionScans(mtx))
            End Using
            rPath.CloseAllFigures()
        End If
        Return rPath
    End Function
    ''' <summary>
    ''' Tests only the stored points of input, not the edges between them. It returns False at the
    ''' first point not inside InnerCutter and True when every point is inside. An input with no
    ''' points counts as internal and gives True.
    ''' </summary>
    Public Function GraphicsPathIsInternalToGraphicsPath(ByRef input As Drawing2D.GraphicsPath, ByRef InnerCutter As Drawing2D.GraphicsPath) As Boolean
        Dim rVal As Boolean = True
        If input.PointCount = 0 Then
        Else
            Dim i As Integer
            For i = 0 To input.PathPoints.GetUpperBound(0)
                If Not InnerCutter.IsVisible(input.PathPoints(i).X, input.PathPoints(i).Y) Then
                    rVal = False
                    Exit For
                End If
            Next
        End If
        Return rVal
    End Function
    ''' <summary>
    ''' An ordered chain of WallSegment objects drawn with one default design section and wall. SEGS
    ''' order matters because walers and anchors store positions in it, and the split and removal
    ''' methods shift those stored positions whenever a segment is inserted or removed. IsActive
    ''' holds one flag per stage. DS_Index and W_Index give the section and wall for segments
    ''' without their own. PER_Index names the Perimeters3D entry used to build drawing cutters and,
    ''' when UsePerimeterOnly is set, kept in step on splits.
    ''' </summary>
    Public Class WallPerimeter
        Public Name As String
        Public Tag As String
        Public SEGS As List(Of WallSegment) 'TOE ARRAY
        Public DS_Index As Integer
        Public W_Index As Integer
        Public UserActive As Boolean
        Public IsActive() As Boolean
        Public UsePerimeterOnly As Boolean
        Public PER_Index As Integer
        ''' <summary>
        ''' Next number handed out for a segment tag. Adding segments raises it and removing one
        ''' does not lower it, so GetNextAvailableSegmentIndex does not hand out a freed number
        ''' again.
        ''' </summary>
        Public CounterNextSegmentIndex As Integer
        ''' <summary>
        ''' A Tag of a single space is the placeholder for "not yet tagged"; StringToWallPerimeter
        ''' and SetFromPerimeter test for it and assign a real tag. With OptionSetTag the tag comes
        ''' from P3.GetNextAvailablePerimeterIndex at once, so P3 must not be Nothing. CopyTo and
        ''' ReadXMLlist pass False with Nothing and set the tag afterwards.
        ''' </summary>
        Sub New(OptionSetTag As Boolean, ByRef P3 As Project3D_Deep)
            Name = "New Wall Perimeter"
            Tag = " "
            If OptionSetTag Then Tag = cl_HololensExporterDeep.DeepExLinkUtils.GetWallPerimeterTagByIndex(P3.GetNextAvailablePerimeterIndex())
            SEGS = New List(Of WallSegment)
            CounterNextSegmentIndex = 0
        End Sub
        ''' <summary>
        ''' Returns the counter's current value and then advances it, so a counter at 3 gives 3 and
        ''' leaves 4. Each call uses up one index even if the caller discards the result.
        ''' </summary>
        Public Function GetNextAvailableSegmentIndex() As Integer
            GetNextAvailableSegmentIndex = CounterNextSegmentIndex
            CounterNextSegmentIndex += 1
        End Function
        ''' <summary>
        ''' The segment tag is derived from whatever Tag holds at the time of the call, so Tag must
        ''' be set first.
        ''' </summary>
        Public Function GetNextAvailableSegmentTag() As String
            Return cl_HololensExporterDeep.DeepExLinkUtils.GetWallSegmentTagByIndex(Tag, GetNextAvailableSegmentIndex())
        End Function
        ''' <summary>
        ''' Replaces the perimeter tag with one for the next perimeter index and leaves existing
        ''' segment tags as they are. For that reason StringToWallPerimeter retags every segment
        ''' right after calling it.
        ''' </summary>
        Public Sub SetFromNextAvailableTag(ByRef P3 As Project3D_Deep)
            Me.Tag = cl_HololensExporterDeep.DeepExLinkUtils.GetWallPerimeterTagByIndex(P3.GetNextAvailablePerimeterIndex())
        End Sub
        ''' <summary>
        ''' Creates a segment with a fresh tag, appends it to SEGS and returns that same object, so
        ''' changes made through the returned reference are changes to the stored segment.
        ''' </summary>
        Public Function AddNewSegment() As WallSegment
            AddNewSegment = New WallSegment(GetNextAvailableSegmentTag())
            Me.SEGS.Add(AddNewSegment)
        End Function
        ''' <summary>
        ''' Draws every segment of this perimeter into g. For each segment it reads both end nodes
        ''' and takes the wall and thickness from the segment's own design section or from MyW. It
        ''' then decides whether the segment touches the MyG window, has the segment draw its plan
        ''' elements clipped by two paths built from Perimeters3D(PER_Index), and draws a dashed
        ''' line between the nodes with a mark at each end. TempUP carries over from one segment to
        ''' the next.
        ''' </summary>
        Public Sub Draw(ByRef g As Graphics, ByRef MyW As Wall, ByRef NN() As NODE, ByRef NV() As NODE_VAR, ByRef MyG As GraphSetting, ByRef MyI As ProjectInformation, ByRef MyHeight As Integer, ByRef MyWidth As Integer, ByRef MyXo As Integer, ByRef MyYo As Integer, ByRef Xc As Double, ByRef Yc As Double, ByRef SCLP As Double, ByRef SCL As Double, ByRef OptDrawBlackWhite As Boolean, ByRef P3 As Project3D_Deep)
            Dim MyColor As Drawing.Color = Color.LightGray
            Dim TempUP As Boolean
            Dim MyFillBrush As SolidBrush = New SolidBrush(MyColor)
            Dim MyPen As Pen = New Pen(Color.LightGray)
            MyPen.DashStyle = Drawing2D.DashStyle.Dash
            Dim conv_I As Double = MyI.ConvDX
            MyPen.Width = 2
            Dim i As Integer
            Dim X1 As Double, Y1 As Double, X2 As Double, Y2 As Double
            Dim XT1 As Integer, YT1 As Integer, XT2 As Integer, YT2 As Integer
            Dim MyMarkStyle As DataSeriesSettings
            ' Endpoint marks are red circles of size 5 on white. They are drawn after the wall
            ' elements of the same segment, so they sit on top of them.
            MyMarkStyle.MarkStyle = MarkStyle.CIRCLE : MyMarkStyle.MarkSize = 5 : MyMarkStyle.ForeColor = Color.Red : MyMarkStyle.BackColor = Color.White
            Dim minX As Double, MY_X0 As Double, minY As Double
            Dim DRAW_SEGMENT As Boolean = False
            ' myBasePATH is built once per call and passed as the inner cutter of every segment.
            ' myPATH is rebuilt per segment because its last GenerateGraphicsPath argument depends
            ' on that segment's wall thickness.
            Dim myPATH As New Drawing2D.GraphicsPath
            Dim myBasePATH As New Drawing2D.GraphicsPath
            Dim MyWALLTHICKNESS As Double = MyW.W
            ' The base path gets 0 as its last argument, while the per-segment calls below pass
            ' three times the wall thickness; a thickness of 0.6 gives 1.8.
            P3.Perimeters3D(PER_Index).GenerateGraphicsPath(P3.NODES, P3.NODES_VAR, MyG, MyI, MyXo, MyYo, SCLP, myBasePATH, 0)
            Dim nIN As Integer
            For i = 0 To Me.SEGS.Count - 1
                DRAW_SEGMENT = False
                ' Each endpoint comes from NN when its IsVar flag is False and from NV when it is
                ' True. The same rule recurs in every method here that reads segment nodes.
                If Not SEGS(i).IsVar1 Then
                    X1 = NN(SEGS(i).N1).X : Y1 = NN(SEGS(i).N1).Y
                Else
                    X1 = NV(SEGS(i).N1).X : Y1 = NV(SEGS(i).N1).Y
                End If
                If Not SEGS(i).IsVar2 Then
                    X2 = NN(SEGS(i).N2).X : Y2 = NN(SEGS(i).N2).Y
                Else
                    X2 = NV(SEGS(i).N2).X : Y2 = NV(SEGS(i).N2).Y
                End If
                ' MY_X0 and minY are the segment midpoint and serve only the visibility test. minX
                ' is minus half the wall width and is passed to DrawPlan as the sideways offset
                ' C_Off; for example, W 0.8 gives -0.4.
                MY_X0 = (0.5 * (X1 + X2))
                minY = (0.5 * (Y1 + Y2))
                minX = -MyW.W / 2
                'ALTERNATE DESIGN SECTIONS
                If SEGS(i).UseCustomDS Then
                    Dim WII As Integer = Me.SEGS(i).WallIndex
                    WII = Math.Min(WII, P3.DesignSections(SEGS(i).DSindex).GetNumberOfWalls())
                    nIN = P3.DesignSections(SEGS(i).DSindex).MyWallIndex(WII)
                    minX = -P3.WallSections(nIN).W / 2
                    myPATH = New Drawing2D.GraphicsPath
                    MyWALLTHICKNESS = P3.DesignSections(SEGS(i).DSindex).Staging(WII).MyWall.W()
                    P3.Perimeters3D(PER_Index).GenerateGraphicsPath(P3.NODES, P3.NODES_VAR, MyG, MyI, MyXo, MyYo, SCLP, myPATH, 3 * MyWALLTHICKNESS)
                Else
                    ' Without a custom section the thickness is set back to MyW.W, so a custom
                    ' value from an earlier segment does not carry into this one.
                    myPATH = New Drawing2D.GraphicsPath
                    MyWALLTHICKNESS = MyW.W
                    P3.Perimeters3D(PER_Index).GenerateGraphicsPath(P3.NODES, P3.NODES_VAR, MyG, MyI, MyXo, MyYo, SCLP, myPATH, 3 * MyWALLTHICKNESS)
                End If
                'CONNECTION TO PREVIOUS SEGMENTS
                If i >= 1 Then
                    If SEGS(i).N1 = SEGS(i - 1).N2 Then
                    Else
                        TempUP = False
                    End If
                End If
                'CONTROLS VISUALIZATION ON CURRENT MYG
                If MY_X0 >= MyG.Xmin And MY_X0 <= MyG.Xmax Then
                    If minY >= MyG.Ymin And minY <= MyG.Ymax Then DRAW_SEGMENT = True
                End If
                If X1 >= MyG.Xmin And X1 <= MyG.Xmax Then
                    If Y1 >= MyG.Ymin And Y1 <= MyG.Ymax Then DRAW_SEGMENT = True
                End If
                If X2 >= MyG.Xmin And X2 <= MyG.Xmax Then
                    If Y2 >= MyG.Ymin And Y2 <= MyG.Ymax Then DRAW_SEGMENT = True
                End If
                'INTERSECTION CONTROLS
                If Not DRAW_SEGMENT Then
                    ' The edge tests read the endpoints from P3.NODES and P3.NODES_VAR through the
                    ' segment, not from NN and NV.
                    Dim cA As NODE = SEGS(i).GetStartVertexDX(P3.NODES, P3.NODES_VAR)
                    Dim cB As NODE = SEGS(i).GetEndVertexDX(P3.NODES, P3.NODES_VAR)
                    Dim C1 As NODE = New NODE
                    Dim C2 As NODE = New NODE
                    Dim INT As NODE = New NODE
                    'TOP SIDE
                    C1.X = MyG.Xmin : C1.Y = MyG.Ymax
                    C2.X = MyG.Xmax : C2.Y = MyG.Ymax
                    DRAW_SEGMENT = LineSegmentsIntesect(cA, cB, C1, C2, INT)
                    If Not DRAW_SEGMENT Then
                        'BOTTOM SIDE
                        C1.X = MyG.Xmin : C1.Y = MyG.Ymin
                        C2.X = MyG.Xmax : C2.Y = MyG.Ymin
                        DRAW_SEGMENT = LineSegmentsIntesect(cA, cB, C1, C2, INT)
                        If Not DRAW_SEGMENT Then
                            'LEFT SIDE
                            C1.X = MyG.Xmin : C1.Y = MyG.Ymin
                            C2.X = MyG.Xmin : C2.Y = MyG.Ymax
                            DRAW_SEGMENT = LineSegmentsIntesect(cA, cB, C1, C2, INT)
                            If Not DRAW_SEGMENT Then
                                'RIGHT SIDE
                                C1.X = MyG.Xmax : C1.Y = MyG.Ymin
                                C2.X = MyG.Xmax : C2.Y = MyG.Ymax
                                DRAW_SEGMENT = LineSegmentsIntesect(cA, cB, C1, C2, INT)
                            End If
                        End If
                    End If
                End If
                'DRAW WALL SEGMENT
                Dim Go_Ahead As Boolean = True
                ' A failing DrawPlan is swallowed so one bad segment does not stop the rest. Its
                ' dashed line and marks below are still drawn.
                Try
                    If DRAW_SEGMENT Then
                        If SEGS(i).UseCustomDS Then
                            ' A custom section draws with WallSections(nIN) found above, and every
                            ' other segment draws with MyW. Both calls pass Go_Ahead, which is
                            ' True, as OptUseCutter, with myPATH as the outer cutter and
                            ' myBasePATH as the inner one.
                            SEGS(i).DrawPlan(g, P3.WallSections(nIN), NN, NV, MyG, MyI, MyHeight, MyWidth, MyXo, MyYo, SCLP, SCL, minX, TempUP, OptDrawBlackWhite, Go_Ahead, myPATH, myBasePATH, i, P3)
                        Else
                            SEGS(i).DrawPlan(g, MyW, NN, NV, MyG, MyI, MyHeight, MyWidth, MyXo, MyYo, SCLP, SCL, minX, TempUP, OptDrawBlackWhite, Go_Ahead, myPATH, myBasePATH, i, P3)
                        End If
                    End If
                Catch ex As Exception
                End Try
                'DRAW MARKS
                If DRAW_SEGMENT Then
                    ' World to screen: x grows from Xmin and y is flipped from Ymax. For example,
                    ' MyXo 50, Xmin 0, ScaleX 10 and X1 2 give 70, and MyYo 20, Ymax 10, ScaleY 10
                    ' and Y1 4 give 80. Assigning to Integer rounds the result.
                    XT1 = MyXo + (X1 - MyG.Xmin) * MyG.ScaleX
                    YT1 = MyYo + (MyG.Ymax - Y1) * MyG.ScaleY
                    XT2 = MyXo + (X2 - MyG.Xmin) * MyG.ScaleX
                    YT2 = MyYo + (MyG.Ymax - Y2) * MyG.ScaleY
                    g.DrawLine(MyPen, XT1, YT1, XT2, YT2)
                    DrawMark(g, XT1, YT1, MyMarkStyle)
                    DrawMark(g, XT2, YT2, MyMarkStyle)
                End If
            Next
            ' The pen and brush created at the start are disposed here.
            MyPen.Dispose()
            MyFillBrush.Dispose()
        End Sub
        ''' <summary>
        ''' Reads one perimeter from the text e starting at position n and leaves n just past it, so
        ''' the caller can read the next record from the same string. The layout must match ToString
        ''' written with the same MyVER: fields are split by DIVS, lines end with CRLF, and version
        ''' checks decide which optional lines exist. Each field is cut with IndexOf and Substring.
        ''' A missing separator makes IndexOf return -1, and Substring then throws.
        ''' </summary>
        Public Sub StringToWallPerimeter(ByRef e As String, ByRef n As Integer, ByRef DIVS As String, ByRef MyVER As Double, ByRef P3 As Project3D_Deep)
            ' The +1 after each DIVS field assumes DIVS is one character long. Fields that end a
            ' line advance n by 2 for CRLF.
            Dim ind As Integer = e.IndexOf(DIVS, n)
            Dim TXT As String = e.Substring(n, ind - n)
            Me.Name = TXT : n += TXT.Length + 1
            '-----------------------------------------------
            ind = e.IndexOf(DIVS, n)
            TXT = e.Substring(n, ind - n)
            ' Text is assigned straight to Integer and Boolean fields through Visual Basic's
            ' implicit conversion. Values such as "5" or "True" are therefore required, and
            ' anything that does not convert throws.
            Me.DS_Index = TXT : n += TXT.Length + 1
            '----------------------------------------------------------------
            ind = e.IndexOf(DIVS, n)
            TXT = e.Substring(n, ind - n)
            Me.UserActive = TXT : n += TXT.Length + 1
            '-------------------
            ind = e.IndexOf(vbCrLf, n)
            TXT = e.Substring(n, ind - n)
            Me.W_Index = TXT : n += TXT.Length + 2
            '--------------------------------------------------------------------------------------------------
            If MyVER >= 8.071 Then
                ind = e.IndexOf(DIVS, n)
                TXT = e.Substring(n, ind - n)
                Me.UsePerimeterOnly = TXT : n += TXT.Length + 1
                ind = e.IndexOf(vbCrLf, n)
                TXT = e.Substring(n, ind - n)
                Me.PER_Index = TXT : n += TXT.Length + 2
            Else
                Me.UsePerimeterOnly = False
                Me.PER_Index = 0
            End If
            '--------------------------------------------------------------------------------------------------
            'SEGMENTS
            '----------------------------------------------------------------
            Dim i As Integer, NUM As Integer
            ' This line holds the upper index, not the count: "2" means three segments and -1
            ' means none.
            ind = e.IndexOf(vbCrLf, n)
            TXT = e.Substring(n, ind - n)
            NUM = TXT : n += TXT.Length + 2
            ' SEGS is emptied so that reading into an existing perimeter replaces its segments.
            ' AddNewSegment advances CounterNextSegmentIndex once for every segment read. From
            ' version 17.08 the stored counter overwrites that value later.
            SEGS.Clear()
            If NUM < 0 Then
            Else
                For i = 0 To NUM
                    Me.AddNewSegment()
                    ' Each segment reads its own record and moves n past it, so segments must be
                    ' read in the order ToString wrote them.
                    Me.SEGS(i).StringToWallSegment(e, n, DIVS, MyVER, P3)
                Next i
            End If
            '----------------------------------------------------------------
            ind = e.IndexOf(vbCrLf, n)
            TXT = e.Substring(n, ind - n) : n += TXT.Length + 2
            '----------------------------------------------------------------
            ind = e.IndexOf(vbCrLf, n)
            TXT = e.Substring(n, ind - n)
            NUM = TXT : n += TXT.Length + 2
            '----------------------------------------------------------------
            If NUM < 0 Then
                ReDim IsActive(0)
                IsActive(0) = True
            Else
                ReDim IsActive(NUM)
                ' One flag per line; an upper index of 3 reads four lines, for stages 0 to 3.
                For i = 0 To NUM
                    ind = e.IndexOf(vbCrLf, n)
                    TXT = e.Substring(n, ind - n)
                    Me.IsActive(i) = TXT : n += TXT.Length + 2
                Next i
            End If
            'UPDATING TAGS
            If MyVER >= 17.08 Then
                Me.Tag = GetTextToCharNew(e, n, CChar(vbCr))
                Me.CounterNextSegmentIndex = GetTextToCharNew(e, n, CChar(vbCr))
            End If
            ' A perimeter still holding the single-space placeholder, such as one read from older
            ' data, gets a fresh perimeter tag. Every segment is then retagged from that tag by
            ' its position, so three segments get the tags for indices 0, 1 and 2.
            If Me.Tag = " " Then
                SetFromNextAvailableTag(P3)
                For i = 0 To SEGS.Count - 1
                    SEGS(i).SetTag(Me.Tag, i)
                Next
            End If
        End Sub
        ''' <summary>
        ''' Writes the layout that StringToWallPerimeter reads. It holds a header line, a
        ''' UsePerimeterOnly and PER_Index line, the segment upper index followed by each segment's
        ''' own text, a fixed header line, and the activation upper index with one flag per line.
        ''' From version 17.08 the Tag and CounterNextSegmentIndex follow.
        ''' </summary>
        Overloads Function ToString(ByVal DIVS As String, ByRef MyVER As Double, ByRef P3 As Project3D_Deep)
            Dim retSTR As String
            retSTR = Me.Name & DIVS & Me.DS_Index & DIVS & Me.UserActive & DIVS & Me.W_Index & vbCrLf
            retSTR = retSTR & Me.UsePerimeterOnly & DIVS & Me.PER_Index & vbCrLf
            'SEGMENTS TO STRING
            Dim j As Integer, NUM As Integer
            Dim retSeg As String
            ' An exception here, such as SEGS being Nothing, becomes -1. The record then still
            ' carries a count, and the reader creates no segments from it.
            Try
                NUM = Me.SEGS.Count - 1
            Catch ex As Exception
                NUM = -1
            End Try
            retSTR = retSTR & NUM & vbCrLf
            If NUM < 0 Then
            Else
                For j = 0 To NUM
                    retSeg = Me.SEGS(j).ToString(DIVS, MyVER, P3)
                    retSTR += retSeg
                Next
            End If
            retSTR += "** WALL PERIMETER ACTIVATIONS **" & vbCrLf
            'ACTIVATIONS TO STRING
            Try
                NUM = Me.IsActive.GetUpperBound(0)
            Catch ex As Exception
                NUM = -1
            End Try
            retSTR = retSTR & NUM & vbCrLf
            If NUM < 0 Then
            Else
                For j = 0 To NUM
                    retSTR += Me.IsActive(j) & vbCrLf
                Next
            End If
            If MyVER >= 17.08 Then
                retSTR += Me.Tag & vbCrLf
                retSTR += Me.CounterNextSegmentIndex & vbCrLf
            End If
            Return retSTR
        End Function
        ''' <summary>
        ''' Unit conversion reaches only the segments, since the perimeter itself stores no lengths.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As UnitConversion, ByRef DoRound As Boolean)
            If Me.SEGS Is Nothing Then
            Else
                Dim i As Integer
                For i = 0 To Me.SEGS.Count - 1
                    Me.SEGS(i).ModifyUnits(U, DoRound)
                Next
            End If
        End Sub
        ''' <summary>
        ''' Fills WP2 from this perimeter. With OptionCopyTag, WP2 is always replaced by a new
        ''' perimeter that carries this Tag, and an empty Tag is first turned into the placeholder
        ''' space on this perimeter as well. Without OptionCopyTag, an existing WP2 keeps its own
        ''' tag, and only a missing WP2 is created with a fresh tag from P3.
        ''' </summary>
        Public Sub CopyTo(ByRef WP2 As WallPerimeter, OptionCopyTag As Boolean, ByRef nDSMAX As Integer, ByRef P3 As Project3D_Deep)
            If OptionCopyTag Then
                WP2 = New WallPerimeter(False, Nothing)
                If Me.Tag = "" Then Me.Tag = " "
                WP2.Tag = Me.Tag
            Else
                If WP2 Is Nothing Then WP2 = New WallPerimeter(True, P3)
            End If
            With WP2
                ' Because of the outer Try, a failure part way leaves WP2 filled only up to the
                ' failing field, and no error reaches the caller.
                Try
                    .Name = Name
                    ' DS_Index is capped at nDSMAX for the copy: DS_Index 7 with nDSMAX 4 gives 4,
                    ' and any value below nDSMAX is copied unchanged.
                    If DS_Index < nDSMAX Then
                        .DS_Index = DS_Index
                    Else
                        .DS_Index = nDSMAX
                    End If
                    .W_Index = W_Index
                    .UserActive = UserActive
                    .PER_Index = PER_Index
                    .UsePerimeterOnly = UsePerimeterOnly
                    .SEGS.Clear()
                    ' AddRange puts the same WallSegment objects into WP2, not copies. Both
                    ' perimeters therefore share their segments, and a change made through one
                    ' shows in the other.
                    .SEGS.AddRange(SEGS)
                    Dim i As Integer
                    Try
                        ' IsActive is resized to this perimeter's upper bound and copied flag by
                        ' flag. If this IsActive is Nothing, the inner Try leaves WP2's array as
                        ' it was.
                        Dim lastStage As Integer = Me.IsActive.GetUpperBound(0)
                        ReDim Preserve .IsActive(lastStage)
                        For i = 0 To lastStage
                            .IsActive(i) = IsActive(i)
                        Next i
                    Catch ex As Exception
                    End Try
                    .CounterNextSegmentIndex = CounterNextSegmentIndex
                Catch ex As Exception
                End Try
            End With
        End Sub
        ''' <summary>
        ''' Clears the walers, and the items attached to them, from every segment without removing
        ''' the segments themselves. Segments are visited from last to first because each pass
        ''' lowers the WS_Index of walers above the visited index, so those shifts only touch
        ''' indices already handled. The model update runs even when the loop throws.
        ''' </summary>
        Public Sub RemoveAllItemsAttached(ByRef iPER As Integer, ByRef P3 As Project3D_Deep)
            Try
                If SEGS Is Nothing Then Exit Sub
                If SEGS.Count = 0 Then Exit Sub
                Dim i As Integer
                For i = SEGS.Count - 1 To 0 Step -1
                    Me.RemoveItemsRelatedToSegmentIndex(i, iPER, P3)
                    Me.ResetWalersForDeletedSegmentIndex(P3.WaleSegments, iPER, i)
                Next
            Catch ex As Exception
            End Try
            P3.UpdateWallPerimetersInModel()
        End Sub
        ''' <summary>
        ''' Deletes segment nRemove and what hangs on it, in this order: the segment leaves SEGS,
        ''' walers recorded on nRemove are deleted with their items, walers on higher indices move
        ''' down by one, and anchors left without an attachment are removed. Shifting before
        ''' deleting would move the next segment's walers onto nRemove, and they would be deleted
        ''' too. Steel connections are regenerated and the model is updated even if a step throws.
        ''' </summary>
        Public Sub RemoveSegment3D(ByRef nRemove As Integer, ByRef iPER As Integer, ByRef P3 As Project3D_Deep)
            Try
                Dim N As Integer = SEGS.Count - 1
                SEGS.RemoveAt(nRemove)
                RemoveItemsRelatedToSegmentIndex(nRemove, iPER, P3)
                ResetWalersForDeletedSegmentIndex(P3.WaleSegments, iPER, nRemove)
                Anchor3D.RemoveAnchorsThatAreNotAttached(P3.Anchors3D, P3)
            Catch ex As Exception
            End Try

            SteelConnectionGenerator.RegenAll(False, P3)
            P3.UpdateWallPerimetersInModel()
        End Sub
        ''' <summary>
        ''' True when the point hits any segment; the IsSelected flags are updated on the way. With
        ''' SEGS Nothing it returns False without touching ChangeHasOccured.
        ''' </summary>
        Public Function IsDetected(ByRef MyX As Integer, ByRef MyY As Integer, ByRef ChangeHasOccured As Boolean) As Boolean
            If SEGS Is Nothing Then Exit Function
            Dim RET As List(Of Integer) = DetectWallSegments3D(SEGS, MyX, MyY, ChangeHasOccured)
            If RET Is Nothing Then Return False
            If RET.Count > 0 Then Return True
            Return False
        End Function
        ''' <summary>
        ''' Reads the IsSelected flags left by the last hit test and returns the first selected
        ''' index, or -1 if none is selected. If reading a flag throws, for instance on a segment
        ''' without a detection path, On Error jumps to the return with the value found so far.
        ''' </summary>
        Public Function ReturnDetectedSegmentIndex() As Integer
            On Error GoTo L0
            Dim RET As Integer = -1
            If SEGS Is Nothing Then Return -1
            Dim i As Integer
            For i = 0 To SEGS.Count - 1
                If SEGS(i).MyDetect.IsSelected Then
                    RET = i
                    Exit For
                End If
            Next
L0:
            Return RET
        End Function
        ''' <summary>
        ''' Finds the bracing line at height Z under the cursor. It takes the first segment hit at
        ''' (MyX, MyY), which is the lowest index hit, and gets the distance cLEN of the world point
        ''' (xCUR, yCUR) along that segment from DistanceFromStartAtProjection. It then compares
        ''' each bracing line's elevation at cLEN with Z. The result is the tag of the first line
        ''' within TOL_DZ, or Nothing when there is no hit, no bracing line, or no line close
        ''' enough.
        ''' </summary>
        Public Function ReturnDetectedBraceLineTagAtElevation(ByRef Z As Double, ByRef TOL_DZ As Double, ByRef MyX As Integer, ByRef MyY As Integer, ByRef ChangeHasOccured As Boolean, ByRef xCUR As Double, ByRef yCUR As Double, ByRef P3 As Project3D_Deep) As String
            If SEGS Is Nothing Then Exit Function
            Dim RET As List(Of Integer) = DetectWallSegments3D(SEGS, MyX, MyY, ChangeHasOccured)
            If RET Is Nothing Then Exit Function
            If RET.Count = 0 Then Exit Function
            If SEGS(RET(0)).BracingLines.Count = 0 Then Return Nothing
            Dim cLEN As Double = SEGS(RET(0)).DistanceFromStartAtProjection(xCUR, yCUR, P3.NODES, P3.NODES_VAR)
            Dim i As Integer
            For i = 0 To SEGS(RET(0)).BracingLines.Count - 1
                Dim zCUR As Double = SEGS(RET(0)).BracingLines(i).GetElevationAtL(cLEN, False)
                If VAL_IsWithinTolerance(zCUR, Z, TOL_DZ) Then Return SEGS(RET(0)).BracingLines(i).Tag
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' Splits segment iSEG at the cursor position. A new node is appended to NN, and the
        ''' segment becomes two parts joined at that node. Bracing lines are cut at the split
        ''' distance L1, walers on the segment are split with their struts and anchors reassigned,
        ''' and the linked perimeter gains the node when UsePerimeterOnly is set. NN is ByRef and is
        ''' enlarged with ReDim Preserve, so the caller's array is replaced.
        ''' </summary>
        Public Sub SplitSegment(ByRef iSEG As Integer, ByRef MyXcur As Double, ByRef MyYcur As Double, ByRef NN() As NODE, ByRef NV() As NODE_VAR, ByRef MyWallPerimeterIndex As Integer, ByRef WP As List(Of WallPerimeter), ByRef P3 As Project3D_Deep)
            Dim N1 As NODE, N2 As NODE, NN0 As NODE
            Dim L1 As Double, L2 As Double
            With SEGS(iSEG)
                If Not SEGS(iSEG).IsVar1 Then
                    N1.X = NN(SEGS(iSEG).N1).X : N1.Y = NN(SEGS(iSEG).N1).Y
                Else
                    N1.X = NV(SEGS(iSEG).N1).X : N1.Y = NV(SEGS(iSEG).N1).Y
                End If
                If Not SEGS(iSEG).IsVar2 Then
                    N2.X = NN(SEGS(iSEG).N2).X : N2.Y = NN(SEGS(iSEG).N2).Y
                Else
                    N2.X = NV(SEGS(iSEG).N2).X : N2.Y = NV(SEGS(iSEG).N2).Y
                End If
                ' NN0 is set by Projection_PointToLine from the cursor and the two end nodes. L1
                ' and L2 are its distances to the start node and to the end node, and L1 is the
                ' distance at which everything else is cut.
                Projection_PointToLine(N1.X, N1.Y, N2.X, N2.Y, MyXcur, MyYcur, NN0.X, NN0.Y)
                L1 = Node_Distance(N1, NN0)
                L2 = Node_Distance(N2, NN0)
            End With
            'ADDING A NODE
            Dim iNP As Integer = NN.GetUpperBound(0)
            iNP += 1
            ReDim Preserve NN(iNP)
            With NN(iNP)
                .X = NN0.X
                .Y = NN0.Y
                .Name = "N" & iNP
            End With
            '-------------------------------------------------------------------------------------------------------
            'ADDING A NEW WALL SEGMENT
            '-------------------------------------------------------------------------------------------------------
            Dim nTag As String = Me.SEGS(iSEG).Tag
            ' A blank segment is inserted at iSEG, which moves the original to iSEGNEW. Copy is
            ' then called on the original with SEGS(iSEG) passed ByRef, and it replaces that
            ' argument with a new object that Visual Basic writes back into the list slot. As a
            ' result, iSEG holds a copy that keeps the original tag and becomes the first part.
            ' The original object at iSEGNEW becomes the second part and receives a new tag.
            Me.SEGS.Insert(iSEG, New WallSegment(nTag))
            Dim iSEGNEW As Integer = iSEG + 1
            Me.SEGS(iSEGNEW).Copy(Me.SEGS(iSEG), True, nTag, P3)
            Me.SEGS(iSEGNEW).Tag = Me.GetNextAvailableSegmentTag
            Dim OrigTAgs As New List(Of String)
            ' OrigTAgs gathers the second part's bracing line tags in line order before they are
            ' replaced, so each old tag can be paired with the line at the same position.
            Me.SEGS(iSEGNEW).ResetBracingLineTags(OrigTAgs, P3)
            Dim LastSegIndex As Integer = Me.SEGS.Count - 1
            ' The first part now ends at the new node and the second part starts there. Since the
            ' node lives in NN, both IsVar flags are False. The second part gets an empty
            ' detection path until it is drawn again.
            Me.SEGS(iSEG).N2 = iNP
            Me.SEGS(iSEG).IsVar2 = False
            Me.SEGS(iSEGNEW).N1 = iNP
            Me.SEGS(iSEGNEW).IsVar1 = False
            Me.SEGS(iSEGNEW).MyDetect = New DetectionPath(0, 0, 0, 0)
            ' The name is taken from the last index after the insertion, so a perimeter that now
            ' has five segments gives "WS4".
            Me.SEGS(iSEGNEW).Name = "WS" & LastSegIndex
            ReassignWalersConnectedByTagDueToSplit(OrigTAgs, L1, P3.WaleSegments, Me.SEGS(iSEGNEW))
            '------------------------------------------------------------------------------------------------------------------------------
            'BRACE LINES
            '------------------------------------------------------------------------------------------------------------------------------
            If Me.SEGS(iSEG).BracingLines.Count > 0 Then
                Dim tagI As Integer
                For tagI = 0 To Me.SEGS(iSEG).BracingLines.Count - 1
                    Dim SPLIT As New List(Of BracingLine3D)
                    SPLIT = Me.SEGS(iSEG).BracingLines(tagI).SplitBracingLine(L1)
                    SPLIT(0).CopyTo(Me.SEGS(iSEG).BracingLines(tagI), True)
                    SPLIT(1).CopyTo(Me.SEGS(iSEGNEW).BracingLines(tagI), True)
                Next
                Me.SEGS(iSEG).ResetBracingLineCoordinates(P3)
                Me.SEGS(iSEGNEW).ResetBracingLineCoordinates(P3)
            End If
            '------------------------------------------------------------------------------------------------------
            'WALE SEGMENTS
            '-----------------------------------------------------------------------------------------------------
            SplitWalersBelongingToSegment(iSEG, P3.WaleSegments, MyWallPerimeterIndex, L1, L2, iNP, iSEGNEW, NN, NV, WP, P3)
            ' When the perimeter is built from Perimeters3D, the new node is inserted there at
            ' position iSEG + 1. That keeps perimeter nodes i and i + 1 as the ends of segment i,
            ' which is how SetFromPerimeter lays segments out.
            If Me.UsePerimeterOnly Then
                Perimeter3D_InsertNode(P3.Perimeters3D(Me.PER_Index), iSEG + 1, iNP, False, 0)
            End If
            '-------------------------------------------------------------------------------------------------
            Dim SEGN As New List(Of WallSegment)
            SEGN.Add(Me.SEGS(iSEG))
            SEGN.Add(Me.SEGS(iSEGNEW))
            P3.UpdateAllInModel(True)
        End Sub
        ''' <summary>
        ''' Splits every waler on segment iSEG, except walers tied to a bracing line, at the new
        ''' node. For each such waler j it records the supports on j, appends a copy k, cuts j to
        ''' end at iNP and starts k at iNP on the new part. It then rewires the waler chain and
        ''' moves each strut or anchor to k or leaves it on j, depending on where it lies relative
        ''' to L1.
        ''' </summary>
        Private Sub SplitWalersBelongingToSegment(ByRef iSEG As Integer, ByRef WL3 As List(Of MOD_Wales3D.WaleSegment), ByRef MyWallPerimeterIndex As Integer, ByRef L1 As Double, ByRef L2 As Double, ByRef iNP As Integer, ByVal iSEGNEW As Integer, ByRef NN() As NODE, ByRef NV() As NODE_VAR, ByRef WP As List(Of WallPerimeter), ByRef P3 As Project3D_Deep)
            ' Must run before the walers are collected. It raises walers above iSEG by one;
            ' otherwise walers that were on iSEG + 1 would point at the new second part.
            PushWaleWallSegmentIndexesUp(WL3, iSEG, MyWallPerimeterIndex)
            Dim myWD As New ArrayList
            myWD = GenerateWalerSegmentArray(WL3, MyWallPerimeterIndex, iSEG)
            If myWD.Count = 0 Then Exit Sub
            Dim i As Integer, j As Integer, k As Integer, m As Integer
            Dim Lstart As Double, Xo As Double, sType As Integer, L As Double
            For i = 0 To myWD.Count - 1
                j = myWD(i)
                Lstart = WL3(j).ReturnLength(NN, NV, WP)
                L = Lstart
                Dim elev() As Double = Nothing
                Dim myTAG() As Integer = Nothing
                Dim myWL() As Integer = Nothing
                Dim myIN() As Integer = Nothing
                ' As used below, the four arrays run in parallel with one entry per support. myTAG
                ' is 0 for a strut and 1 for an anchor, myWL is 0 or 1 for the support end tied to
                ' this waler, myIN indexes Struts3D or Anchors3D, and elev is the distance
                ' compared with L1.
                WL3(j).PositionStrutArrays(P3.Struts3D, 0, elev, myTAG, myWL, j, myIN, True, NN, NV, WP)
                WL3(j).PositionAnchorArrays(P3.Anchors3D, 0, elev, myTAG, myWL, j, myIN, Lstart, True, NN, NV, WP)
                ' The new waler is appended and then overwritten from j by CopyTo, so k starts as
                ' a copy of j before its ends are changed.
                AddWalerSegment(WL3, True, P3)
                k = WL3.Count - 1
                WL3(j).CopyTo(WL3(k), False, P3)
                WL3(k).Name = WL3(k).Name & "-" & k
                WL3(j).N2 = iNP
                WL3(k).WS_Index = iSEGNEW 'NEW SEGMENT
                WL3(k).N1 = iNP
                ' If j led into another waler, links that pointed at j are redirected to k where
                ' the nodes match. A waler jj that started after j and begins at k's end node now
                ' starts after k, and k ends into jj. A jj that recorded j as its end waler and
                ' shares k's end node now records k.
                If WL3(j).EndWalerIndex >= 0 Then
                    Dim jj As Integer
                    For jj = 0 To k - 1
                        If jj <> j Then
                            If WL3(jj).StartWalerIndex = j Then
                                If WL3(jj).N1 = WL3(k).N2 Then
                                    WL3(jj).StartWalerIndex = k 'SO K IS FOLLOWING JJ
                                    WL3(k).EndWalerIndex = jj
                                End If
                            End If
                            If WL3(jj).EndWalerIndex = j Then
                                If WL3(jj).N2 = WL3(k).N2 Then WL3(jj).EndWalerIndex = k
                            End If
                        End If
                    Next
                End If
                ' j and k are then chained to each other: j ends into k, and k starts after j.
                WL3(j).EndWalerIndex = k 'UPDATING EXISTING ONE
                WL3(k).StartWalerIndex = j 'UPDATING WITH NEW ONE
                If elev Is Nothing Then
                Else
                    For m = 0 To elev.GetUpperBound(0)
                        sType = myIN(m)
                        ' Supports beyond L1 move to k with offset L - elev, measured back from
                        ' the new part's end node. For example, a waler length of 10, a support at
                        ' 7 and an L1 of 4 give an offset of 3 on k. Supports at or before L1 stay
                        ' on j with offset elev from the first part's start node. Each moved strut
                        ' or anchor is set UserActive, and tag 2 is left unchanged.
                        If elev(m) > L1 Then
                            Select Case myTAG(m)
                                Case 0
                                    P3.Struts3D(sType).UserActive = True
                                    Select Case myWL(m)
                                        Case 0
                                            P3.Struts3D(sType).WL1_Index = k
                                            P3.Struts3D(sType).N1 = Me.SEGS(iSEGNEW).N2
                                            P3.Struts3D(sType).OFFset1 = L - elev(m)
                                        Case 1
                                            P3.Struts3D(sType).WL2_Index = k
                                            P3.Struts3D(sType).N2 = Me.SEGS(iSEGNEW).N2
                                            P3.Struts3D(sType).OFFset2 = L - elev(m)
                                    End Select
                                Case 1
                                    P3.Anchors3D(sType).UserActive = True
                                    Select Case myWL(m)
                                        Case 0
                                            P3.Anchors3D(sType).WS_Index1 = k
                                            P3.Anchors3D(sType).N1 = Me.SEGS(iSEGNEW).N2
                                            P3.Anchors3D(sType).Xoff1 = L - elev(m)
                                        Case 1
                                            P3.Anchors3D(sType).WS_Index2 = k
                                            P3.Anchors3D(sType).N2 = Me.SEGS(iSEGNEW).N2
                                            P3.Anchors3D(sType).Xoff2 = L - elev(m)
                                    End Select
                                Case 2
                            End Select
                        Else
                            Select Case myTAG(m)
                                Case 0
                                    P3.Struts3D(sType).UserActive = True
                                    Select Case myWL(m)
                                        Case 0
                                            P3.Struts3D(sType).WL1_Index = j
                                            P3.Struts3D(sType).N1 = Me.SEGS(iSEG).N1
                                            P3.Struts3D(sType).OFFset1 = elev(m)
                                        Case 1
                                            P3.Struts3D(sType).WL2_Index = j
                                            P3.Struts3D(sType).N2 = Me.SEGS(iSEG).N1
                                            P3.Struts3D(sType).OFFset2 = elev(m)
                                    End Select
                                Case 1
                                    P3.Anchors3D(sType).UserActive = True
                                    Select Case myWL(m)
                                        Case 0
                                            P3.Anchors3D(sType).WS_Index1 = j
                                            P3.Anchors3D(sType).N1 = Me.SEGS(iSEG).N1
                                            P3.Anchors3D(sType).Xoff1 = elev(m)
                                        Case 1
                                            P3.Anchors3D(sType).WS_Index2 = j
                                            P3.Anchors3D(sType).N2 = Me.SEGS(iSEG).N1
                                            P3.Anchors3D(sType).Xoff2 = elev(m)
                                    End Select
                            End Select
                        End If
                    Next
                End If
            Next
        End Sub
        ''' <summary>
        ''' Moves walers tied to bracing lines onto the second part when they lie past the split. A
        ''' waler matches when its bracing line tag equals one of the old tags, ignoring case. If
        ''' its start X is at or beyond L1, it takes the tag of the line at the same position on
        ''' WallSeg, and both X ends move back by L1, so with L1 4 a waler from 6 to 9 becomes 2 to
        ''' 5. A waler starting before L1 keeps its old tag.
        ''' </summary>
        Private Sub ReassignWalersConnectedByTagDueToSplit(ByRef OrigTag As List(Of String), ByRef L1 As Double, ByRef WL As List(Of WaleSegment), ByRef WallSeg As WallSegment)
            If WL.Count = 0 Then Exit Sub
            Dim i As Integer, j As Integer
            For i = 0 To WL.Count - 1
                If WL(i).ConnectToBracingLine Then
                    For j = 0 To OrigTag.Count - 1
                        If OrigTag(j).ToUpper = WL(i).ConnectedBracingLineTag.ToUpper Then
                            If WL(i).X_START.X >= L1 Then
                                WL(i).ConnectedBracingLineTag = WallSeg.BracingLines(j).Tag
                                WL(i).X_START.X -= L1
                                WL(i).X_END.X -= L1
                            End If
                        End If
                    Next
                End If
            Next
        End Sub
        ''' <summary>
        ''' Collects, in list order, the indices of walers on this perimeter index and on segment
        ''' iSEG, leaving out walers tied to a bracing line. Returns an empty list when WL3 is
        ''' Nothing.
        ''' </summary>
        Public Function GenerateWalerSegmentArray(ByRef WL3 As List(Of MOD_Wales3D.WaleSegment), ByRef MyWallPerimeterIndex As Integer, ByRef iSEG As Integer) As ArrayList
            GenerateWalerSegmentArray = New ArrayList
            If WL3 Is Nothing Then
            Else
                Dim i As Integer
                For i = 0 To WL3.Count - 1
                    If WL3(i).WP_Index = MyWallPerimeterIndex And Not WL3(i).ConnectToBracingLine Then
                        If WL3(i).WS_Index = iSEG Then
                            GenerateWalerSegmentArray.Add(i)
                        End If
                    End If
                Next
            End If
        End Function
        ''' <summary>
        ''' Makes room for a segment inserted at iSEG + 1: walers on this perimeter with WS_Index
        ''' above iSEG move up one. With iSEG 2, walers on 3 and 4 move to 4 and 5, and those on 2
        ''' stay. Walers tied to bracing lines are skipped.
        ''' </summary>
        Public Sub PushWaleWallSegmentIndexesUp(ByRef WL3 As List(Of WaleSegment), ByRef iSEG As Integer, ByRef MyWallPerimeterIndex As Integer)
            If WL3 Is Nothing Then
            Else
                Dim i As Integer, j As Integer
                For i = 0 To WL3.Count - 1
                    If WL3(i).WP_Index = MyWallPerimeterIndex And Not WL3(i).ConnectToBracingLine Then
                        If WL3(i).WS_Index > iSEG Then
                            WL3(i).WS_Index += 1
                        End If
                    End If
                Next
            End If
        End Sub
        ''' <summary>
        ''' Applies the same shift to anchors that refer to walers by index. WS_Index1 or WS_Index2
        ''' above iWale moves up one, but only for the ends whose UseWale flag is set.
        ''' </summary>
        Public Sub PushWaleAnchor3DSegmentIndexesUp(ByRef A3() As Anchor3D, ByRef iWale As Integer)
            If A3 Is Nothing Then
            Else
                Dim i As Integer, j As Integer
                For i = 0 To A3.GetUpperBound(0)
                    If A3(i).UseWale1 Then
                        If A3(i).WS_Index1 > iWale Then
                            A3(i).WS_Index1 += 1
                        End If
                    End If
                    If A3(i).UseWale2 Then
                        If A3(i).WS_Index2 > iWale Then
                            A3(i).WS_Index2 += 1
                        End If
                    End If
                Next
            End If
        End Sub
        ''' <summary>
        ''' Appends a waler with an empty detection path, active in every stage of the perimeter's section. With OptCopyLast, and at least one waler
        ''' already present, the new waler starts as a copy of the previous last one.
        ''' </summary>
        Public Sub AddWalerSegment(ByRef WL3 As List(Of WaleSegment), ByRef OptCopyLast As Boolean, ByRef P3 As Project3D_Deep)
            Dim iADD As Integer = -1
            ' IsActive gets GetNumberOfStages + 1 entries, for stage indices 0 through that count,
            ' so 4 stages give 5 flags. This perimeter's DS_Index decides the count.
            WL3.Add(New WaleSegment(True, P3) With {.IsActive = Enumerable.Repeat(True, P3.DesignSections(DS_Index).GetNumberOfStages + 1).ToArray})
            iADD = WL3.Count - 1
            WL3(iADD).DetectPath = New DetectionPath(0, 0, 0, 0)
            If iADD > 0 And OptCopyLast Then
                WL3(iADD - 1).CopyTo(WL3(iADD), False, P3)
            End If
        End Sub
        ''' <summary>
        ''' Removes every segment of this perimeter that uses the given node. The indices are sorted
        ''' and removed from highest to lowest, so each removal leaves the remaining lower indices
        ''' valid; segments 1 and 3 are removed as 3 and then 1.
        ''' </summary>
        Public Sub DeleteWallSegmentsAndItemsAttachedToNode(ByRef indxNodeDel As Integer, ByRef IsVAR As Boolean, ByRef NN() As NODE, ByRef NV() As NODE_VAR, ByRef MyPERindex As Integer, ByRef P3 As Project3D_Deep)
            Dim WLD1 As New ArrayList
            Dim WLD2 As New ArrayList
            Dim i As Integer, j As Integer
            WLD1 = Me.ReturnWallSegmentsConnectedToNodeIndx(indxNodeDel, IsVAR)
            WLD1.Sort()
            For i = WLD1.Count - 1 To 0 Step -1
                j = CInt(WLD1(i))
                Me.RemoveSegment3D(j, MyPERindex, P3)
            Next
        End Sub
        ''' <summary>
        ''' Deletes every waler recorded on segment iDEL of perimeter MyPERindex, along with the
        ''' anchors and struts attached to it. The found indices are sorted and handled in ascending
        ''' order. Subtracting k keeps them aimed at the same walers when each deletion removes one
        ''' entry below the next, so walers 2 and 5 are deleted at 2 and then 4. The search repeats
        ''' until it finds nothing.
        ''' </summary>
        Public Sub RemoveItemsRelatedToSegmentIndex(ByRef iDEL As Integer, ByRef MyPERindex As Integer, ByRef P3 As Project3D_Deep)
            If P3.WaleSegments Is Nothing Then Exit Sub
            'DELETE WALERS CONNECTED TO SEGMENT ------------------------------------------------
            Dim WL3I As New ArrayList
            ' W3 is a placeholder instance used only to reach the delete methods.
            Dim W3 As New WaleSegment(False, Nothing)
            Do
                WL3I = ReturnWalersConnectedToSegment(P3.WaleSegments, iDEL, MyPERindex, P3)
                WL3I.Sort()
                If WL3I.Count > 0 Then
                    Dim j As Integer, k As Integer
                    For k = 0 To WL3I.Count - 1
                        j = WL3I(k) - k
                        W3.DeleteItemsConnectedToWaleIndex(j, P3.Anchors3D, P3.Struts3D, False, P3)
                        W3.Delete_WaleSegment3D(P3.WaleSegments, j, False, P3)
                    Next
                Else
                    Exit Do
                End If
                WL3I.Clear()
            Loop
            '---------------------------------------------------------------------------------------------
        End Sub
        ''' <summary>
        ''' Lists the walers whose GetWallPerimeterIndex reports this perimeter and whose segment
        ''' index, returned through cSEG, equals iSEG.
        ''' </summary>
        Public Function ReturnWalersConnectedToSegment(ByRef WL3 As List(Of WaleSegment), ByRef iSEG As Integer, ByRef MyPERindex As Integer, ByRef P3 As Project3D_Deep) As ArrayList
            ReturnWalersConnectedToSegment = New ArrayList
            If WL3 Is Nothing Then Exit Function
            Dim i As Integer
            Dim CPER As Integer
            Dim cSEG As Integer
            For i = 0 To WL3.Count - 1
                CPER = WL3(i).GetWallPerimeterIndex(cSEG, P3.WallPerimeters)
                If CPER = MyPERindex Then
                    If cSEG = iSEG Then
                        ReturnWalersConnectedToSegment.Add(i)
                    End If
                End If
            Next
        End Function
        Public Function ReturnWallSegmentsConnectedToNodeIndx(ByRef indxNodeDel As Integer, ByRef IsVAR As Boolean) As ArrayList
            ReturnWallSegmentsConnectedToNodeIndx = New ArrayList
            If SEGS Is Nothing Then Exit Function
            Dim i As Integer
            For i = 0 To SEGS.Count - 1
                If SEGS(i).IsConnectedToNodeIndex(indxNodeDel, IsVAR) Then
                    ReturnWallSegmentsConnectedToNodeIndx.Add(i)
                End If
            Next
        End Function
        ''' <summary>
        ''' Closes the gap after segment iSEG is removed: walers of perimeter iPER on higher
        ''' segments move down one. After deleting 2, walers on 3 and 4 move to 2 and 3.
        ''' </summary>
        Public Sub ResetWalersForDeletedSegmentIndex(ByRef WL3 As List(Of WaleSegment), ByRef iPER As Integer, ByRef iSEG As Integer)
            If WL3 Is Nothing Then Exit Sub
            Dim i As Integer
            For i = 0 To WL3.Count - 1
                If WL3(i).IsConnectedToWallPerimeter(iPER) Then
                    If WL3(i).WS_Index > iSEG Then
                        WL3(i).WS_Index -= 1
                    End If
                End If
            Next
        End Sub
        ''' <summary>
        ''' Removes a node from every perimeter. Perimeters using the node first lose the segments
        ''' that touch it. Only afterwards are node indices above the deleted one lowered in every
        ''' perimeter, so the first step still matches on the old index. Anchors, struts and walers
        ''' are adjusted last through their own methods.
        ''' </summary>
        Public Sub DeleteWallPerimeterItemsConnectedToNode(ByRef NodeIndexDEL As Integer, ByRef IsVAR As Boolean, ByRef WP As List(Of WallPerimeter), ByRef P3 As Project3D_Deep)
            Dim A3I As Anchor3D
            Dim W3 As WaleSegment
            Dim i As Integer, ii As Integer
            If WP Is Nothing Then
            Else
                For i = 0 To WP.Count - 1
                    If WP(i).IsConnectedToNode(NodeIndexDEL, IsVAR) Then
                        WP(i).DeleteWallSegmentsAndItemsAttachedToNode(NodeIndexDEL, IsVAR, P3.NODES, P3.NODES_VAR, i, P3)
                    End If
                Next
                For ii = 0 To WP.Count - 1
                    WP(ii).ResetSegmentNodeIndexes(NodeIndexDEL, IsVAR)
                Next
            End If
            A3I = New Anchor3D(False, P3)
            A3I.ReadjustForDeletedNode(NodeIndexDEL, IsVAR, P3.WaleSegments, P3.Anchors3D)
            Strut3DD.ReadjustForDeletedNode(NodeIndexDEL, IsVAR, P3.WaleSegments, P3.Struts3D)
            W3 = New WaleSegment(False, Nothing)
            W3.ResetWalerNodesForDeletedNodes(NodeIndexDEL, IsVAR, P3.WaleSegments)
        End Sub
        ''' <summary>
        ''' True at the first segment that uses the node with the matching IsVar kind; Exit Function
        ''' and the end of the loop both return False.
        ''' </summary>
        Public Function IsConnectedToNode(ByVal NodeIndex1 As Integer, ByRef IsVar As Boolean) As Boolean
            If SEGS Is Nothing Then Exit Function
            Dim i As Integer
            For i = 0 To SEGS.Count - 1
                If SEGS(i).IsConnectedToNodeIndex(NodeIndex1, IsVar) Then
                    Return True
                End If
            Next
        End Function
        Public Sub ResetSegmentNodeIndexes(ByRef NodeIndexDel As Integer, ByRef IsVAR As Boolean)
            If SEGS Is Nothing Then Exit Sub
            Dim i As Integer
            For i = 0 To SEGS.Count - 1
                SEGS(i).ResetNodesForDeletedNode(NodeIndexDel, IsVAR)
            Next
        End Sub
        ''' <summary>
        ''' Refreshes stage activations for every perimeter, then copies activations into anchors
        ''' from their first waler and into struts from the waler at their first end. The perimeter
        ''' pass runs first because it sets the waler activations that anchors and struts then copy.
        ''' </summary>
        Public Shared Sub RefreshStagesForConnectedItems(ByRef DS() As DesignSection, ByRef WL As List(Of MOD_Wales3D.WaleSegment), ByRef A3 As List(Of Anchor3D), ByRef S3 As List(Of Strut3DD), ByRef SUR As List(Of MOD_Surfaces3D.Surface3D), ByRef PER As List(Of MOD_Perimeters3D.Perimeter3D), ByRef WP As List(Of WallPerimeter))
            Dim i As Integer, j As Integer
            If WP Is Nothing Then
            Else
                For i = 0 To WP.Count - 1
                    WP(i).RefreshStagesForConnectedItems(DS, WL, A3, S3, SUR, PER, i)
                Next
            End If
            '___________________________________________________________________________________________
            'RESET ANCHORS
            '___________________________________________________________________________________________
            If A3 Is Nothing Then
            Else
                For i = 0 To A3.Count - 1
                    If A3(i).UseWale1 Then
                        A3(i).ResetActivationsFromWaler(WL(A3(i).WS_Index1))
                    End If
                Next
            End If
            '___________________________________________________________________________________________
            'RESET STRUTS
            '___________________________________________________________________________________________
            If S3 Is Nothing Then
            Else
                For i = 0 To S3.Count - 1
                    If S3(i).UseWaleN1 Then
                        S3(i).ResetActivationsFromWaler(WL(S3(i).WL1_Index))
                    End If
                Next
            End If
            '___________________________________________________________________________________________

        End Sub
        '___________________________________________________________________________________________
        'RESET WALE SEGMENTS FOR EACH WALER
        '___________________________________________________________________________________________
        Public Sub RefreshStagesForConnectedItems(ByRef DS() As DesignSection, ByRef WL As List(Of MOD_Wales3D.WaleSegment), ByRef A3 As List(Of Anchor3D), ByRef S3 As List(Of Strut3DD), ByRef SUR As List(Of MOD_Surfaces3D.Surface3D), ByRef PER As List(Of MOD_Perimeters3D.Perimeter3D), ByRef MyIndex As Integer)
            ' Gathers every design section this perimeter touches: its own DS_Index, each custom
            ' segment section and those reported by its walers, with duplicates removed. The
            ' largest stage count among them sizes IsActive, which is reset to all True, and the
            ' perimeter is made UserActive. A perimeter built from Perimeters3D also rewrites its
            ' excavation surface levels. Each waler on this perimeter then resets its activations
            ' for MaxStages.
            Dim AA As New ArrayList
            SetDesignSectionArray(AA)
            SetWaleSegmentDesignSectionArray(AA, WL, MyIndex)
            ArrayList_RemoveDuplicates(AA)
            Dim MaxStages As Integer = ReturnMaxStagesFromDS(DS, AA)
            UserActive = True
            ResetActivations(MaxStages)
            If UsePerimeterOnly Then
                Dim iSURx As Integer = ReturnRelatedExcavationSurfaceIndex(SUR)
                If iSURx >= 0 Then
                    ResetExcavationStagesFromDS(DS(DS_Index), SUR(iSURx))
                End If
            End If
            If WL Is Nothing Then
            Else
                Dim i As Integer
                For i = 0 To WL.Count - 1
                    If WL(i).WP_Index = MyIndex Then
                        WL(i).SetActivationsFromDesignSections(DS, Me, MaxStages)
                    End If
                Next
            End If


        End Sub
        ''' <summary>
        ''' Starts the list with DS_Index and adds each custom segment section, so duplicates can
        ''' occur; the caller removes them.
        ''' </summary>
        Private Sub SetDesignSectionArray(ByRef AA As ArrayList)
            AA.Add(DS_Index)
            If SEGS Is Nothing Then
            Else
                Dim i As Integer
                For i = 0 To SEGS.Count - 1
                    If SEGS(i).UseCustomDS Then
                        AA.Add(SEGS(i).DSindex)
                    End If
                Next
            End If
        End Sub
        ''' <summary>
        ''' Earliest stage in which a base wall of this perimeter becomes active, taken over the
        ''' main wall and each custom segment wall. The 100000 start value is replaced right away by
        ''' the main wall's stage.
        ''' </summary>
        Private Function ReturnStartActivationStage(ByRef DS() As DesignSection) As Integer
            ReturnStartActivationStage = 100000
            ReturnStartActivationStage = ReturnMinActivationStageForWall(DS(DS_Index).Staging(W_Index))
            If SEGS Is Nothing Then
            Else
                Dim i As Integer
                For i = 0 To SEGS.Count - 1
                    If SEGS(i).UseCustomDS Then
                        Dim cACT As Integer = ReturnMinActivationStageForWall(DS(SEGS(i).DSindex).Staging(SEGS(i).WallIndex))
                        ReturnStartActivationStage = Math.Min(ReturnStartActivationStage, cACT)
                    End If
                Next
            End If
        End Function
        ''' <summary>
        ''' Returns the first stage index whose BaseWallIsActive is set; flags False, False, True
        ''' give 2. With no stage list the result is 0, and with no active stage it stays 10000.
        ''' </summary>
        Private Function ReturnMinActivationStageForWall(ByRef S As StageHolder) As Integer
            ReturnMinActivationStageForWall = 10000
            If S.S Is Nothing Then
                ReturnMinActivationStageForWall = 0
            Else
                Dim s0 As Integer
                For s0 = 0 To S.S.Count - 1
                    If S.S(s0).BaseWallIsActive Then
                        ReturnMinActivationStageForWall = Math.Min(ReturnMinActivationStageForWall, s0)
                        Exit Function
                    End If
                Next
            End If
        End Function
        Private Sub SetWaleSegmentDesignSectionArray(ByRef AA As ArrayList, ByRef WL As List(Of MOD_Wales3D.WaleSegment), ByRef MyIndex As Integer)
            If WL Is Nothing Then
            Else
                Dim i As Integer
                For i = 0 To WL.Count - 1
                    WL(i).SetWaleSegmentDesignSectionArray(AA, MyIndex)
                Next
            End If
        End Sub
        ''' <summary>
        ''' Largest GetNumberOfStages among the listed sections; an empty list leaves the function's
        ''' default of 0.
        ''' </summary>
        Private Function ReturnMaxStagesFromDS(ByRef DS() As DesignSection, ByRef AA As ArrayList) As Integer
            If AA.Count > 0 Then
                Dim i As Integer
                Dim j As Integer
                For i = 0 To AA.Count - 1
                    j = AA(i)
                    ReturnMaxStagesFromDS = Math.Max(ReturnMaxStagesFromDS, DS(j).GetNumberOfStages)
                Next
            End If
        End Function
        ''' <summary>
        ''' ReDim creates nST + 1 flags, all False, and then sets stages Nact through nST to True.
        ''' For example, nST 4 and Nact 2 give False, False, True, True, True. With Nact above nST
        ''' every flag stays False.
        ''' </summary>
        Public Sub ResetActivations(ByRef nST As Integer, Optional ByRef Nact As Integer = 0)
            ReDim IsActive(nST)
            If Nact > nST Then
            Else
                Dim i As Integer
                For i = Nact To nST
                    IsActive(i) = True
                Next
            End If
        End Sub
        ''' <summary>
        ''' Finds the first excavation surface whose iPER equals this perimeter's PER_Index, or -1
        ''' when there is none.
        ''' </summary>
        Private Function ReturnRelatedExcavationSurfaceIndex(ByRef SUR As List(Of MOD_Surfaces3D.Surface3D)) As Integer
            Dim iFound As Integer = -1
            If SUR Is Nothing Then
            Else
                Dim i As Integer
                For i = 0 To SUR.Count - 1
                    If SUR(i).Type = MOD_Surfaces3D.Surface3D.Type_Excavation Then
                        If SUR(i).iPER = PER_Index Then
                            iFound = i
                            Exit For
                        End If
                    End If
                Next
            End If
            Return iFound
        End Function
        ''' <summary>
        ''' Resizes the surface's Zuser and IsActive to one entry per stage, which leaves every
        ''' IsActive entry False. Each stage's Zuser becomes the lower of the first right surface
        ''' point's Y and the last left surface point's Y. With UseRightWall, W_Index 0 or 1 chooses
        ''' which staging is read; otherwise staging 0 is used.
        ''' </summary>
        Private Sub ResetExcavationStagesFromDS(ByRef DS As DesignSection, ByRef SUR As MOD_Surfaces3D.Surface3D)
            Dim nST As Integer = DS.GetNumberOfStages
            ReDim SUR.Zuser(nST)
            ReDim SUR.IsActive(nST)
            Dim i As Integer
            For i = 0 To nST
                If DS.UseRightWall Then
                    If W_Index = 0 Then
                        SUR.Zuser(i) = Math.Min(DS.Staging(0).S(i).SurfaceR(0).Y, DS.Staging(0).S(i).SurfaceL(DS.Staging(0).S(i).SurfaceL.GetUpperBound(0)).Y)
                    ElseIf W_Index = 1 Then
                        SUR.Zuser(i) = Math.Min(DS.Staging(1).S(i).SurfaceR(0).Y, DS.Staging(1).S(i).SurfaceL(DS.Staging(1).S(i).SurfaceL.GetUpperBound(0)).Y)
                    End If
                Else
                    SUR.Zuser(i) = Math.Min(DS.Staging(0).S(i).SurfaceR(0).Y, DS.Staging(0).S(i).SurfaceL(DS.Staging(0).S(i).SurfaceL.GetUpperBound(0)).Y)
                End If
            Next
        End Sub
        ''' <summary>
        ''' Rebuilds the wall items of every segment from its design section wall, each with its
        ''' first item and without its last. An empty SEGS does nothing.
        ''' </summary>
        Public Sub ResetWallPerimeterIndividualItems3D(ByRef DS() As DesignSection, ByRef NN() As NODE, ByRef NV() As NODE_VAR, ByRef MyI As ProjectInformation, ByRef P3 As Project3D_Deep)
            Dim lastSegment As Integer = SEGS.Count - 1
            Dim i As Integer
            For i = 0 To lastSegment - 1
                ResetSegmentItems(SEGS(i), DS, NN, NV, MyI, P3)
            Next
            If lastSegment >= 0 Then
                ResetSegmentItems(SEGS(lastSegment), DS, NN, NV, MyI, P3, True, False)
            End If
        End Sub
        ''' <summary>
        ''' Uses the perimeter's design section and wall unless the segment has its own. It then
        ''' passes that wall section and its MyWallIndex value to ResetItemsFromDSwall.
        ''' </summary>
        Public Sub ResetSegmentItems(ByRef S As WallSegment, ByRef DS() As DesignSection, ByRef NN() As NODE, ByRef NV() As NODE_VAR, ByRef MyI As ProjectInformation, ByRef P3 As Project3D_Deep, Optional ByVal Set1st As Boolean = True, Optional ByVal SetLast As Boolean = False)
            Dim ii As Integer = DS_Index
            Dim MyW As Integer = W_Index
            If S.UseCustomDS Then
                ii = S.DSindex
                MyW = S.WallIndex
            End If
            Dim WI As Integer = DS(ii).MyWallIndex(MyW)
            S.ResetItemsFromDSwall(DS(ii).GetWallSection(MyW, P3), NN, NV, MyI, Set1st, SetLast, WI)
        End Sub
        ''' <summary>
        ''' Wall section index for W1: the perimeter's default found through MyWallIndex, replaced
        ''' by the segment's own when UseCustomDS is set.
        ''' </summary>
        Public Function ReturnWallSegmentWallSectionIndex(ByRef W1 As WallSegment, ByRef DS() As DesignSection) As Integer
            ReturnWallSegmentWallSectionIndex = DS(DS_Index).MyWallIndex(W_Index)
            If W1.UseCustomDS Then ReturnWallSegmentWallSectionIndex = DS(W1.DSindex).MyWallIndex(W1.WallIndex)
        End Function
        ''' <summary>
        ''' Compares node indices only and ignores the IsVar flags, so a node from NN and a node
        ''' from NV with the same index both match.
        ''' </summary>
        Public Function WallSegIsConnectedToNode(ByRef S As WallSegment, ByRef myND1 As Integer) As Boolean
            If S.N1 = myND1 Or S.N2 = myND1 Then Return True
            Return False
        End Function
        Public Function GenerateListOfConnectedWallSegments(ByRef myND1 As Integer) As List(Of Integer)
            GenerateListOfConnectedWallSegments = New List(Of Integer)
            If Me.SEGS.Count > 0 Then
                Dim i As Integer, j As Integer
                For i = 0 To Me.SEGS.Count - 1
                    If Me.WallSegIsConnectedToNode(Me.SEGS(i), myND1) Then
                        GenerateListOfConnectedWallSegments.Add(i)
                    End If
                Next
            End If
        End Function
        ''' <summary>
        ''' Recomputes the drawing points of every segment's bracing lines from that segment's
        ''' current end nodes.
        ''' </summary>
        Public Sub ResetBracingLines(ByRef P3 As Project3D_Deep)
            If Me.SEGS.Count = 0 Then Exit Sub
            Dim i As Integer
            For i = 0 To Me.SEGS.Count - 1
                Me.SEGS(i).ResetBracingLineCoordinates(P3)
            Next
        End Sub
        ''' <summary>
        ''' Builds one segment per edge of PER: segment i joins node i to node i + 1 and copies each
        ''' node's IsVAR flag. A closed perimeter also gets a last segment from the final node back
        ''' to node 0, so four nodes give three segments, or four when closed. A placeholder tag is
        ''' replaced first so the new segment tags derive from a real one. Stages MyN0 through Nst
        ''' are marked active.
        ''' </summary>
        Public Sub SetFromPerimeter(ByRef PER As MOD_Perimeters3D.Perimeter3D, ByRef iPER As Integer, ByRef DS_Index1 As Integer, ByRef iWall As Integer, ByRef Nst As Integer, ByRef MyN0 As Integer, ByRef P3 As Project3D_Deep)
            If Tag = " " Or Tag = "" Then
                SetFromNextAvailableTag(P3)
            End If
            UsePerimeterOnly = True
            DS_Index = DS_Index1
            W_Index = iWall
            PER_Index = iPER
            UserActive = True
            ReDim IsActive(Nst)
            Dim i As Integer
            For i = MyN0 To IsActive.GetUpperBound(0)
                IsActive(i) = True
            Next
            Try
                Dim n As Integer = PER.N1.GetUpperBound(0)
                SEGS.Clear()
                For i = 0 To n - 1
                    Me.AddNewSegment()
                    Me.SEGS(i).Name = "WN" & i
                    Me.SEGS(i).N1 = PER.N1(i)
                    Me.SEGS(i).IsVar1 = PER.IsVAR(i)
                    Me.SEGS(i).N2 = PER.N1(i + 1)
                    Me.SEGS(i).IsVar2 = PER.IsVAR(i + 1)
                    SEGS(i).ToeType = 0
                Next i
                'IS CLOSED POLYGON
                If Not P3.Perimeters3D(PER_Index).IsOpen Then
                    i = n
                    AddNewSegment()
                    Me.SEGS(i).Name = "WN" & i
                    Me.SEGS(i).N1 = PER.N1(n)
                    Me.SEGS(i).IsVar1 = PER.IsVAR(n)
                    Me.SEGS(i).N2 = PER.N1(0)
                    Me.SEGS(i).IsVar2 = PER.IsVAR(0)
                    SEGS(i).ToeType = 0
                End If
            Catch ex As Exception
            End Try
        End Sub
        ''' <summary>
        ''' Same as the overload above, but builds only the edges from node iPT1 up to iPT2 and
        ''' never closes the chain. For example, iPT1 1 and iPT2 4 give three segments named WN1,
        ''' WN2 and WN3. If either point index is beyond the last node, it returns early and SEGS is
        ''' left untouched.
        ''' </summary>
        Public Sub SetFromPerimeter(ByRef PER As MOD_Perimeters3D.Perimeter3D, ByRef iPER As Integer, ByRef DS_Index1 As Integer, ByRef iWall As Integer, ByRef Nst As Integer, ByRef MyN0 As Integer, ByRef P3 As Project3D_Deep, ByRef iPT1 As Integer, ByRef iPT2 As Integer)
            If Tag = " " Or Tag = "" Then
                SetFromNextAvailableTag(P3)
            End If
            UsePerimeterOnly = True
            DS_Index = DS_Index1
            W_Index = iWall
            PER_Index = iPER
            UserActive = True
            ReDim IsActive(Nst)
            Dim i As Integer
            For i = MyN0 To IsActive.GetUpperBound(0)
                IsActive(i) = True
            Next
            Try
                Dim n As Integer = PER.N1.GetUpperBound(0)
                If iPT2 > n Then Exit Sub
                If iPT1 > n Then Exit Sub
                Me.SEGS.Clear()
                Dim j As Integer
                For i = iPT1 To iPT2 - 1
                    Me.AddNewSegment()
                    j = Me.SEGS.Count - 1
                    Me.SEGS(j).Name = "WN" & i
                    Me.SEGS(j).N1 = PER.N1(i)
                    Me.SEGS(j).IsVar1 = PER.IsVAR(i)
                    Me.SEGS(j).N2 = PER.N1(i + 1)
                    Me.SEGS(j).IsVar2 = PER.IsVAR(i + 1)
                    SEGS(j).ToeType = 0
                Next
            Catch ex As Exception
            End Try
        End Sub
        '---------------------------------------------------------------------------------------------------------------
        'READ WRITE TO XML
        '--------------------------------------------------------------------------------------------------------------
        Public Shared Sub WriteXMLlist(ByRef wn As System.Xml.XmlWriter, ByRef GENNAME As String, ByRef ID As String, ByRef v As List(Of WallPerimeter), ByRef P3 As Project3D_Deep)
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", ID)
            Dim i As Integer
            If v Is Nothing Then
            Else
                For Each vv In v
                    i = i + 1
                    vv.WriteToXML(wn, "WallPerimeter", i, P3)
                Next
            End If
            wn.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Replaces the contents of v with the WallPerimeter children of the node list and ignores
        ''' other child names. Each perimeter is created untagged and takes its stored Tag while it
        ''' is read.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wn As System.Xml.XmlNodeList, ByRef v As List(Of WallPerimeter), ByRef P3 As Project3D_Deep)
            v.Clear()
            For Each node As System.Xml.XmlNode In wn
                Select Case node.LocalName
                    Case "WallPerimeter"
                        Dim vv As New WallPerimeter(False, Nothing)
                        vv.ReadXML(node.ChildNodes, P3)
                        v.Add(vv)
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Tag is written before SEGS, and ReadXML handles elements in document order, so the
        ''' perimeter's tag is already set when its segments are read.
        ''' </summary>
        Public Sub WriteToXML(ByRef wn As System.Xml.XmlWriter, ByRef GENNAME As String, ByRef ID As String, ByRef P3 As Project3D_Deep)
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", ID)
            wn.WriteElementString("Name", Me.Name)
            wn.WriteElementString("Tag", Me.Tag)
            WallSegment.WriteXMLlist(wn, "SEGS", "segments", SEGS, P3)
            wn.WriteElementString("DS_Index", Me.DS_Index)
            wn.WriteElementString("W_Index", Me.W_Index)
            wn.WriteElementString("UserActive", Me.UserActive)
            WriteBooleanArrayToXM(wn, "IsActive", IsActive, "array")
            wn.WriteElementString("UsePerimeterOnly", Me.UsePerimeterOnly)
            wn.WriteElementString("PER_Index", Me.PER_Index)
            wn.WriteElementString("CounterNextSegmentIndex", Me.CounterNextSegmentIndex)
            wn.WriteEndElement()
        End Sub
        ''' <summary>
        ''' The order of these fields does not matter. A missing element leaves its field at the
        ''' constructed value, so Tag stays the placeholder space and CounterNextSegmentIndex stays
        ''' 0.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As System.Xml.XmlNodeList, ByRef P3 As Project3D_Deep)
            For Each node As System.Xml.XmlNode In wn
                Select Case node.LocalName
                    Case "Name"
                        Me.Name = node.InnerText
                    Case "Tag"
                        Me.Tag = node.InnerText
                    Case "SEGS"
                        WallSegment.ReadXMLlist(node.ChildNodes, SEGS, P3)
                    Case "DS_Index"
                        Me.DS_Index = node.InnerText
                    Case "W_Index"
                        Me.W_Index = node.InnerText
                    Case "UserActive"
                        Me.UserActive = node.InnerText
                    Case "IsActive"
                        ReadBooleanArrayFromXML(node, IsActive)
                    Case "UsePerimeterOnly"
                        Me.UsePerimeterOnly = node.InnerText
                    Case "PER_Index"
                        Me.PER_Index = node.InnerText
                    Case "CounterNextSegmentIndex"
                        Me.CounterNextSegmentIndex = node.InnerText
                End Select
            Next
        End Sub
    End Class
    ''' <summary>
    ''' One straight wall run from node N1 to node N2, each read from NN or NV according to IsVar1
    ''' and IsVar2. Its Tag is the key used to find the linked WallSegmentDx, and its bracing lines
    ''' carry support levels along the run. UseCustomDS, together with DSindex and WallIndex,
    ''' overrides the owning perimeter's design section and wall.
    ''' </summary>
    Public Class WallSegment
        Public Name As String
        Public Tag As String
        Public N1 As Integer 'NODE 1
        Public IsVar1 As Boolean
        Public N2 As Integer 'NODE 2
        Public IsVar2 As Boolean
        Public L1 As Double  'CUTS AT L1
        Public L2 As Double
        Public ToeType As Integer
        Public UseCustomDS As Boolean
        Public DSindex As Integer
        Public WallIndex As Integer
        '-----------------------------------
        Public MyDetect As DetectionPath
        Public UseIndividualElements As Boolean

        ''' <summary>
        ''' Filled by ResetItemsFromDSwall. Drawing and saving use the WallSegmentDx found by Tag
        ''' instead.
        ''' </summary>
        Public Items As New WallSegmentDx

        Public BracingLines As New List(Of BracingLine3D)

        ''' <summary>
        ''' Takes one of the ArchMode_ constants below; 0 means ignore.
        ''' </summary>
        Public ArchMode As Integer = 0
        Public Const ArchMode_Ignore As Integer = 0
        Public Const ArchMode_EAB_FlexibleCorners As Integer = 1
        Public Const ArchMode_EAB_RigidCorners As Integer = 2
        Public Const ArchMode_User_ReduceCorners As Integer = 3
        Public Const ArchMode_User_ReduceCenter As Integer = 4
        Public ConsiderArchOnStart As Boolean
        Public ConsiderArchOnEnd As Boolean
        Public ArchPercentAtCorner As Double = 50
        Public ArchPercentAtCenter As Double = 100
        Public ArchUser_aByH As Double = 0.35
        Public LinkedDSpassWorstLoad As Boolean = True

        ''' <summary>
        ''' The tag is given at creation. ReadXMLlist passes the placeholder " " until the stored
        ''' tag is read.
        ''' </summary>
        Sub New(segmentTag As String)
            Name = "New wall segment"
            Tag = segmentTag
        End Sub

        ''' <summary>
        ''' Looks up by Tag, so the result follows any change to Tag. It may return Nothing, which
        ''' the methods below test for.
        ''' </summary>
        Public Function GetSegmentDx(ByRef P3 As Project3D_Deep) As WallSegmentDx
            Return P3.GetSegmentDxByTag(Me.Tag)
        End Function

        Public Function GetItemList(ByRef P3 As Project3D_Deep) As List(Of WallItemDx)
            Dim seg As WallSegmentDx = GetSegmentDx(P3)
            If seg IsNot Nothing Then
                Return seg.GetItemList()
            Else
                Return New List(Of WallItemDx)
            End If
        End Function

        ''' <summary>
        ''' Returns Nothing when no WallSegmentDx matches the tag; ToString then writes nothing
        ''' between its two markers.
        ''' </summary>
        Public Function GetSegmentDxAsXMLstring(ByRef P3 As Project3D_Deep) As String
            Dim seg As WallSegmentDx = GetSegmentDx(P3)
            If seg IsNot Nothing Then
                Return DeepExLink.Utilities.XML.ExportToSingleLineXmlString(seg)
            End If
        End Function

        ''' <summary>
        ''' Applies saved XML to the linked WallSegmentDx and returns True. When no WallSegmentDx
        ''' exists yet for this tag, the string is kept in cachedSaveString for
        ''' UpdateSegmentFromCachedString, and the result is False. A string that does not import
        ''' also returns False and is not cached.
        ''' </summary>
        Public Function UpdateSegmentDxFromXMLstring(savedString As String, OptKeepBraceLines As Boolean, ByRef P3 As Project3D_Deep) As Boolean
            Dim seg As WallSegmentDx = GetSegmentDx(P3)
            If seg IsNot Nothing Then
                Dim item As WallSegmentDx = DeepExLink.Utilities.XML.ImportFromXMLString(Of WallSegmentDx)(savedString)
                If item IsNot Nothing Then
                    seg.UpdatePropertiesFrom(item, True, False, OptKeepBraceLines)
                    Return True
                End If
            Else
                cachedSaveString = savedString
            End If
            Return False
        End Function

        Dim cachedSaveString As String

        ''' <summary>
        ''' Applies the cached XML to seg once and then clears the cache. With nothing cached, or
        ''' when the import fails, it returns False and the cache is kept.
        ''' </summary>
        Public Function UpdateSegmentFromCachedString(seg As WallSegmentDx, OptKeepBraceLines As Boolean) As Boolean
            If String.IsNullOrEmpty(cachedSaveString) Then Return False
            Dim item As WallSegmentDx = DeepExLink.Utilities.XML.ImportFromXMLString(Of WallSegmentDx)(cachedSaveString)
            If item IsNot Nothing Then
                seg.UpdatePropertiesFrom(item, True, False, OptKeepBraceLines)
                cachedSaveString = Nothing
                Return True
            End If
            Return False
        End Function

        Public Sub ResetCashedSaveString()
            cachedSaveString = Nothing
        End Sub

        Public Function GetSegmentItemListAsXMLstring(ByRef P3 As Project3D_Deep) As String
            Dim seg As WallSegmentDx = GetSegmentDx(P3)
            If seg IsNot Nothing Then
                Dim lst As List(Of WallItemDx) = seg.GetItemList()
                Return DeepExLink.Utilities.XML.ExportToSingleLineXmlString(lst)
            End If
        End Function

        ''' <summary>
        ''' Writes the text read by StringToWallSegment: Name, L1, L2, N1, N2 and ToeType on one
        ''' line, then the custom section line from 11.004 and Tag from 17.08. From 17.11 come the
        ''' bracing line upper index and each line's text, from 19.07 the arch settings, and from
        ''' 17.17 the WallSegmentDx XML between #WALLSEGDX and #ENDWALLSEGDX. The arch line comes
        ''' before the XML block despite its higher version, and the reader keeps the same order.
        ''' </summary>
        Overloads Function ToString(ByVal DIVS As String, ByRef MyVER As Double, ByRef P3 As Project3D_Deep) As String
            Dim retSTR As String
            retSTR = retSTR & Me.Name & DIVS
            retSTR = retSTR & Me.L1 & DIVS & Me.L2 & DIVS
            retSTR = retSTR & Me.N1 & DIVS & Me.N2 & DIVS & Me.ToeType & vbCrLf
            If MyVER >= 11.004 Then retSTR = retSTR & Me.UseCustomDS & DIVS & Me.WallIndex & DIVS & Me.DSindex & vbCrLf
            If MyVER >= 17.08 Then retSTR = retSTR & Me.Tag & vbCrLf
            If MyVER >= 17.11 Then
                Dim nC As Integer = Me.BracingLines.Count - 1
                retSTR = retSTR & nC & vbCrLf
                If nC < 0 Then
                Else
                    Dim i As Integer
                    For i = 0 To nC
                        retSTR = retSTR & BracingLines(i).ToString(DIVS, MyVER)
                    Next
                End If
            End If
            If MyVER >= 19.07 Then
                retSTR = retSTR & Me.ArchMode & DIVS & Me.ConsiderArchOnStart & DIVS & Me.ArchPercentAtCenter & DIVS & Me.ArchPercentAtCorner & DIVS & Me.ArchUser_aByH & DIVS & Me.ConsiderArchOnEnd & vbCrLf
            End If
            If MyVER >= 17.17 Then
                retSTR = retSTR & "#WALLSEGDX" & vbCrLf
                retSTR = retSTR & Me.GetSegmentDxAsXMLstring(P3)
                retSTR = retSTR & "#ENDWALLSEGDX" & vbCrLf
            End If
            Return retSTR
        End Function
        ''' <summary>
        ''' Reads a segment written by ToString with the same MyVER and leaves n just past it.
        ''' Fields are cut at DIVS or CRLF and converted implicitly. Older versions fall back to no
        ''' custom section, an unchanged Tag and no bracing lines.
        ''' </summary>
        Public Sub StringToWallSegment(ByRef e As String, ByRef n As Integer, ByRef DIVS As String, ByRef MyVER As Double, ByRef P3 As Project3D_Deep)
            Dim ind As Integer = e.IndexOf(DIVS, n)
            Dim TXT As String = e.Substring(n, ind - n)
            Me.Name = TXT : n += TXT.Length + 1
            '----------------------------------------------------------------
            ind = e.IndexOf(DIVS, n)
            TXT = e.Substring(n, ind - n)
            Me.L1 = TXT : n += TXT.Length + 1
            '------
            ind = e.IndexOf(DIVS, n)
            TXT = e.Substring(n, ind - n)
            Me.L2 = TXT : n += TXT.Length + 1
            '-------------------
            ind = e.IndexOf(DIVS, n)
            TXT = e.Substring(n, ind - n)
            Me.N1 = TXT : n += TXT.Length + 1
            '-------------------
            ind = e.IndexOf(DIVS, n)
            TXT = e.Substring(n, ind - n)
            Me.N2 = TXT : n += TXT.Length + 1
            '-------------------
            ind = e.IndexOf(vbCrLf, n)
            TXT = e.Substring(n, ind - n)
            Me.ToeType = TXT : n += TXT.Length + 2
            If MyVER >= 11.004 Then
                UseCustomDS = GetTextToCharNew(e, n, DIVS)
                WallIndex = GetTextToCharNew(e, n, DIVS)
                DSindex = GetTextToCharNew(e, n, CChar(vbCr))
            Else
                UseCustomDS = False : WallIndex = 0 : DSindex = 0
            End If
            Me.UseIndividualElements = False
            If MyVER >= 17.08 Then Me.Tag = GetTextToCharNew(e, n, CChar(vbCr))
            Me.BracingLines.Clear()
            If MyVER >= 17.11 Then
                ' The bracing line count is an upper index, so 1 reads two lines and -1 reads
                ' none.
                ind = GetTextToCharNew(e, n, CChar(vbCr))
                If ind < 0 Then
                Else
                    Dim i As Integer
                    For i = 0 To ind
                        Dim BL As New BracingLine3D
                        BL.FromString(e, MyVER, DIVS, n)
                        Me.BracingLines.Add(BL)
                    Next
                End If
            End If
            If MyVER >= 19.07 Then
                Me.ArchMode = GetTextToCharNew(e, n, DIVS)
                Me.ConsiderArchOnStart = GetTextToCharNew(e, n, DIVS)
                Me.ArchPercentAtCenter = GetTextToCharNew(e, n, DIVS)
                Me.ArchPercentAtCorner = GetTextToCharNew(e, n, DIVS)
                Me.ArchUser_aByH = GetTextToCharNew(e, n, DIVS)
                Me.ConsiderArchOnEnd = GetTextToCharNew(e, n, CChar(vbCr))
            End If
            ' The first read takes in the #WALLSEGDX marker line. The XML is everything up to
            ' "#ENDWALLSEGDX" plus CRLF, and n skips that marker by 15, its 13 characters plus
            ' CRLF. If no WallSegmentDx exists yet, UpdateSegmentDxFromXMLstring caches the XML.
            If MyVER >= 17.17 Then
                Dim xml As String = GetTextToCharNew(e, n, CChar(vbCr))
                Dim indc As Integer = e.IndexOf("#ENDWALLSEGDX" & vbCrLf, n)
                xml = e.Substring(n, indc - n)
                Me.UpdateSegmentDxFromXMLstring(xml, False, P3)
                n = indc + 15
            End If
        End Sub
        ''' <summary>
        ''' Scales L1 and L2 by U.L and, when asked, rounds them to U.rL decimals. Both point lists
        ''' of every bracing line are converted too. N1 and N2 are indices and are left unchanged.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As UnitConversion, ByRef doround As Boolean)
            Me.L1 *= U.L
            Me.L2 *= U.L
            If doround Then
                Me.L1 = Math.Round(Me.L1, U.rL)
                Me.L2 = Math.Round(Me.L2, U.rL)
            End If
            Dim BL As BracingLine3D
            For Each BL In BracingLines
                NodeList_ModifyUnits(BL.PT, U, doround)
                NodeList_ModifyUnits(BL.PTdraw, U, doround)
            Next
        End Sub
        ''' <summary>
        ''' Replaces SEG2 with a new segment instead of changing the object passed in, so other
        ''' references to the old object keep its values. The tag is the source tag when keepTag is
        ''' set and newTag otherwise. Bracing lines are copied into new BracingLine3D objects, and
        ''' with DoNotSetTagForBraceLines left True no new tags are drawn for them. MyDetect, Items
        ''' and UseIndividualElements are not copied.
        ''' </summary>
        Public Sub Copy(ByRef SEG2 As WallSegment, keepTag As Boolean, newTag As String, ByRef P3 As Project3D_Deep, Optional ByVal DoNotSetTagForBraceLines As Boolean = True)
            SEG2 = New WallSegment(Me.Tag & "c")
            If keepTag Then
                SEG2.Tag = Me.Tag
            Else
                SEG2.Tag = newTag
            End If
            SEG2.L1 = Me.L1
            SEG2.L2 = Me.L2
            SEG2.N1 = Me.N1
            SEG2.N2 = Me.N2
            SEG2.IsVar1 = Me.IsVar1
            SEG2.IsVar2 = Me.IsVar2
            SEG2.Name = Me.Name
            SEG2.ToeType = Me.ToeType
            SEG2.DSindex = Me.DSindex
            SEG2.UseCustomDS = Me.UseCustomDS
            SEG2.WallIndex = Me.WallIndex
            SEG2.ArchMode = Me.ArchMode
            SEG2.ConsiderArchOnStart = Me.ConsiderArchOnStart
            SEG2.ConsiderArchOnEnd = Me.ConsiderArchOnEnd
            SEG2.ArchPercentAtCenter = Me.ArchPercentAtCenter
            SEG2.ArchPercentAtCorner = Me.ArchPercentAtCorner
            SEG2.ArchUser_aByH = Me.ArchUser_aByH
            SEG2.LinkedDSpassWorstLoad = Me.LinkedDSpassWorstLoad
            SEG2.BracingLines.Clear()
            If Me.BracingLines.Count > 0 Then
                Dim i As Integer
                For i = 0 To Me.BracingLines.Count - 1
                    Dim bL2 As New BracingLine3D
                    Me.BracingLines(i).CopyTo(bL2, False)
                    SEG2.AddBracingLine(P3, bL2, DoNotSetTagForBraceLines)
                Next
            End If
        End Sub
        ''' <summary>
        ''' Chooses how to draw from the linked WallSegmentDx. With useSingleSection, elements of
        ''' MyW are repeated along the line; otherwise each stored item is drawn at its own place.
        ''' With no linked WallSegmentDx, reading the property throws, and the Try in Draw catches
        ''' it.
        ''' </summary>
        Public Sub DrawPlan(ByRef g As Graphics, ByRef MyW As Wall, ByRef NN() As NODE, ByRef NV() As NODE_VAR, ByRef MyG As GraphSetting, ByRef MyI As ProjectInformation, ByRef MyHeight As Integer, ByRef MyWidth As Integer, ByRef Xo As Double, ByRef Yo As Double, ByRef SCLP As Double, ByRef SCL As Double, ByRef C_Off As Double, ByRef TempUP As Boolean, ByRef OptDrawBlackWhite As Boolean, ByRef OptUseCutter As Boolean, ByRef OuterCutterPath As Drawing2D.GraphicsPath, ByRef InnerCutterPath As Drawing2D.GraphicsPath, ByRef SegmentIndex As Integer, ByRef p3 As Project3D_Deep)
            Dim TAG As String = Me.Tag
            Dim refP As List(Of Vertex) = p3.DxLinkWrap.GetSegmentReferencePoints(TAG, Nothing, False, 0, False)
            If Me.GetSegmentDx(p3).useSingleSection Then
                DrawPlan_BASE(g, MyW, NN, NV, MyG, MyI, MyHeight, MyWidth, Xo, Yo, SCLP, SCL, C_Off, TempUP, OptDrawBlackWhite, OptUseCutter, OuterCutterPath, InnerCutterPath, p3)
            Else
                DrawPlan_FromItems(g, NN, NV, MyG, MyI, MyHeight, MyWidth, Xo, Yo, SCLP, SCL, C_Off, TempUP, OptDrawBlackWhite, OptUseCutter, OuterCutterPath, InnerCutterPath, SegmentIndex, p3)
            End If
        End Sub

        ''' <summary>
        ''' Draws the segment as elements of MyW repeated along it. The spacing dX and the start
        ''' offset Width depend on WallType, and NACT, the last element index, comes from length
        ''' over spacing. Element kk sits kk * dX + Width along the segment and C_Off to its side,
        ''' rotated by ANGD. WallType 0 also gets lagging panels. Any exception, including the one
        ''' thrown for a zero-length segment, ends the drawing silently.
        ''' </summary>
        Public Sub DrawPlan_BASE(ByRef g As Graphics, ByRef MyW As Wall, ByRef NN() As NODE, ByRef NV() As NODE_VAR, ByRef MyG As GraphSetting, ByRef MyI As ProjectInformation, ByRef MyHeight As Integer, ByRef MyWidth As Integer, ByRef Xo As Double, ByRef Yo As Double, ByRef SCLP As Double, ByRef SCL As Double, ByRef C_Off As Double, ByRef TempUP As Boolean, ByRef OptDrawBlackWhite As Boolean, ByRef OptUseCutter As Boolean, ByRef OuterCutterPath As Drawing2D.GraphicsPath, ByRef InnerCutterPath As Drawing2D.GraphicsPath, ByRef P3 As Project3D_Deep)
            Dim ANGD As Double
            Dim ANGV As Double
            Dim x1 As Double, y1 As Double, x2 As Double, y2 As Double
            Dim XT1 As Integer, YT1 As Integer
            Dim dX As Double
            Dim NSEG As Integer
            Dim kk As Integer
            Dim tPLANK As Double
            Dim MyColor As Drawing.Color = Color.Empty
            Dim Width As Double
            Dim xTI As Double, yTI As Double, XTF As Double, YTF As Double
            Dim origOFF As Double
            Dim InitializedXY As Boolean = False
            Try
                If Not IsVar1 Then
                    x1 = NN(N1).X : y1 = NN(N1).Y
                Else
                    x1 = NV(N1).X : y1 = NV(N1).Y
                End If
                If Not IsVar2 Then
                    x2 = NN(N2).X : y2 = NN(N2).Y
                Else
                    x2 = NV(N2).X : y2 = NV(N2).Y
                End If
                If x1 = x2 And y1 = y2 Then Throw New Exception
                Dim MyL As Double = Math.Sqrt((x2 - x1) ^ 2 + (y2 - y1) ^ 2)
                dX = MyW.S
                ANGV = Mod_Math.FindAnglefromX(x2, y2, x1, y1)
                ' ANGD is the segment direction in degrees plus 90, the rotation handed to the
                ' element drawer.
                ANGD = ANGV * 180 / Math.PI + 90
                Select Case MyW.WallType
                    Case 0 : Width = 0
                    ' Sheet types use the sheet width, scaled by SCL / SCLP, both as the spacing
                    ' and as the start offset, so the first sheet sits one width from the start.
                    Case 1, 11 : dX = MyW.Sheet.b * SCL / SCLP : Width = dX
                    Case 2 : dX = MyW.S / 2 : Width = 0
                    Case 3 : Width = 0 * MyW.S / 2
                    Case 4 : Width = 0
                    Case 5 : Width = 0
                End Select
                ' Assigning to Integer rounds MyL / dX, and the loop runs from 0 to NACT. WallType
                ' 0 spreads elements evenly: MyL 10 and S 3 give NACT 3 and dX 3.333, which is
                ' four elements ending at 10. WallType 1 subtracts one, so MyL 10 with width 2
                ' gives NACT 4. Other types add one for any remainder: MyL 10 and dX 3 give NACT
                ' 4.
                Dim NACT As Integer = MyL / dX
                Dim DECT As Double = MyL / dX
                Select Case MyW.WallType
                    Case 0
                        dX = MyL / NACT
                        DECT = MyL / dX
                    Case 1
                        NACT = MyL / dX - 1
                        DECT = MyL / dX - 1
                End Select
                If MyW.WallType = 4 Then
                Else
                    If Math.Round(DECT, 3) > NACT Then NACT = NACT + 1
                End If
                Dim C_Off1 As Double = C_Off * 2
                ' The detection polygon uses twice the drawing offset, so with C_Off -0.4 it
                ' reaches 0.8 to one side of the node line.
                SetDetectionPath(x1, y1, x2, y2, ANGV, C_Off1, MyG, Xo, Yo)
                Dim kCum As Double
                For kk = 0 To NACT
                    XT1 = Xo + MyG.ScaleX * (x1 + C_Off * Math.Sin(ANGV) + (kk * dX + Width) * Math.Cos(ANGV) - MyG.Xmin)
                    YT1 = Yo + MyG.ScaleY * (MyG.Ymax - y1 - (kk * dX + Width) * Math.Sin(ANGV) + C_Off * Math.Cos(ANGV))
                    If MyW.WallType <> 2 Then
                        ProjectPlanDraw.DrawPlan_WallSingle(g, MyW, ANGD, XT1, YT1, TempUP, SCL, SCLP, MyColor, OptDrawBlackWhite, OptUseCutter, OuterCutterPath, InnerCutterPath, P3)
                    Else
                        If MyW.Secant_MultipleEmptyPiles And MyW.Secant_NemptyPiles > 1 Then
                            ' Secant walls with several empty piles draw extra piles at every
                            ' position where TempUP is False. A count of 2 draws piles at minus
                            ' and plus OFF around the position, and a count of 3 draws the centre
                            ' pile plus both offsets.
                            If Not TempUP Then
                                Dim OFF As Double = SecantWall_MultiplePilesOffset(MyW, 0.5 * dX, origOFF)
                                Select Case MyW.Secant_NemptyPiles
                                    Case 2
                                        XT1 = Xo + MyG.ScaleX * (x1 + C_Off * Math.Sin(ANGV) + (kk * dX + Width - OFF) * Math.Cos(ANGV) - MyG.Xmin)
                                        YT1 = Yo + MyG.ScaleY * (MyG.Ymax - y1 - (kk * dX + Width - OFF) * Math.Sin(ANGV) + C_Off * Math.Cos(ANGV))
                                        ProjectPlanDraw.DrawPlan_WallSingle(g, MyW, ANGD, XT1, YT1, TempUP, SCL, SCLP, MyColor, OptDrawBlackWhite, OptUseCutter, OuterCutterPath, InnerCutterPath, P3)
                                        XT1 = Xo + MyG.ScaleX * (x1 + C_Off * Math.Sin(ANGV) + (kk * dX + Width + OFF) * Math.Cos(ANGV) - MyG.Xmin)
                                        YT1 = Yo + MyG.ScaleY * (MyG.Ymax - y1 - (kk * dX + Width + OFF) * Math.Sin(ANGV) + C_Off * Math.Cos(ANGV))
                                        ProjectPlanDraw.DrawPlan_WallSingle(g, MyW, ANGD, XT1, YT1, TempUP, SCL, SCLP, MyColor, OptDrawBlackWhite, OptUseCutter, OuterCutterPath, InnerCutterPath, P3)
                                    Case 3
                                        ProjectPlanDraw.DrawPlan_WallSingle(g, MyW, ANGD, XT1, YT1, TempUP, SCL, SCLP, MyColor, OptDrawBlackWhite, OptUseCutter, OuterCutterPath, InnerCutterPath, P3)
                                        XT1 = Xo + MyG.ScaleX * (x1 + C_Off * Math.Sin(ANGV) + (kk * dX + Width - OFF) * Math.Cos(ANGV) - MyG.Xmin)
                                        YT1 = Yo + MyG.ScaleY * (MyG.Ymax - y1 - (kk * dX + Width - OFF) * Math.Sin(ANGV) + C_Off * Math.Cos(ANGV))
                                        ProjectPlanDraw.DrawPlan_WallSingle(g, MyW, ANGD, XT1, YT1, TempUP, SCL, SCLP, MyColor, OptDrawBlackWhite, OptUseCutter, OuterCutterPath, InnerCutterPath, P3)
                                        XT1 = Xo + MyG.ScaleX * (x1 + C_Off * Math.Sin(ANGV) + (kk * dX + Width + OFF) * Math.Cos(ANGV) - MyG.Xmin)
                                        YT1 = Yo + MyG.ScaleY * (MyG.Ymax - y1 - (kk * dX + Width + OFF) * Math.Sin(ANGV) + C_Off * Math.Cos(ANGV))
                                        ProjectPlanDraw.DrawPlan_WallSingle(g, MyW, ANGD, XT1, YT1, TempUP, SCL, SCLP, MyColor, OptDrawBlackWhite, OptUseCutter, OuterCutterPath, InnerCutterPath, P3)
                                End Select
                            Else
                                ProjectPlanDraw.DrawPlan_WallSingle(g, MyW, ANGD, XT1, YT1, TempUP, SCL, SCLP, MyColor, OptDrawBlackWhite, OptUseCutter, OuterCutterPath, InnerCutterPath, P3)
                            End If
                        Else
                            ProjectPlanDraw.DrawPlan_WallSingle(g, MyW, ANGD, XT1, YT1, TempUP, SCL, SCLP, MyColor, OptDrawBlackWhite, OptUseCutter, OuterCutterPath, InnerCutterPath, P3)
                        End If
                    End If
                    If MyW.WallType = 0 Then
                    End If
                    ' TempUP flips after every element and is ByRef, so the caller sees its state
                    ' after the last element.
                    If Not TempUP Then
                        TempUP = True
                    Else
                        TempUP = False
                    End If
                Next
                tPLANK = Width
                ' Lagging for WallType 0: the direction is turned half a turn, and panel kk is
                ' centred S / 2 + kk * S along the line, so NACT panels fill the gaps between the
                ' elements. LagThick comes from the timber section for LagType 0 and from the
                ' concrete section for LagType 1, scaled by ConvDX.
                If MyW.WallType = 0 Then
                    ANGD = ANGD + 180
                    Dim ANGVR As Double = ANGD * Math.PI / 180
                    ANGV = ANGD + 90
                    ANGV = ANGV * Math.PI / 180
                    kk = 0
                    xTI = x1 + C_Off * Math.Sin(ANGV) + (kk * dX + Width) * Math.Cos(ANGV)
                    yTI = -(-y1 - (kk * dX + Width) * Math.Sin(ANGV) + C_Off * Math.Cos(ANGV))
                    Dim LagThick As Double
                    Dim ArcAngle As Double
                    If MyW.LagType = 0 Then
                        LagThick = P3.TimberLaggingSections(MyW.LagIndex_Timber).Thick * P3.GeneralInfo.ConvDX
                    ElseIf MyW.LagType = 1 Then
                        LagThick = P3.ConcreteLaggingSections(MyW.LagIndex_Conc).MySlab.H * P3.GeneralInfo.ConvDX
                        ArcAngle = P3.ConcreteLaggingSections(MyW.LagIndex_Conc).ArchAngle
                    End If
                    XTF = xTI + tPLANK * Math.Cos(ANGVR) + (MyW.Beam.D - MyW.Beam.tf) * SCL / SCLP
                    ' kCum, the panel length passed to the drawers, is S less two Beam.tw scaled
                    ' by SCL / SCLP. For example, S 2, tw 0.01 and a scale of 1 give 1.98.
                    kCum = MyW.S - MyW.Beam.tw * 2 * SCL / SCLP
                    For kk = 0 To NACT - 1
                        XTF = x1 + C_Off * Math.Sin(ANGV) + (kk * dX + Width) * Math.Cos(ANGV)
                        y1 = yTI + tPLANK * Math.Sin(ANGVR) + (MyW.S / 2 + kk * MyW.S - MyW.Beam.tw * SCL / SCLP) * Math.Sin(ANGV) + (MyW.Beam.D - MyW.Beam.tf) * SCL / SCLP * Math.Sin(ANGV - Math.PI / 2)
                        ' LagPosition sets how far across the line each panel sits: -2 adds
                        ' nothing, -1 adds LagThick plus Beam.tf, 0 adds half of LagThick plus
                        ' half of D - tf, 1 adds D - tf, and 2 adds LagThick plus D. Any other
                        ' value keeps the point computed just above.
                        Select Case MyW.LagPosition

                            Case -2
                                XTF = xTI + tPLANK * Math.Cos(ANGVR) - 0 * Math.Cos(ANGV - Math.PI / 2) + (MyW.S / 2 + kk * MyW.S) * Math.Cos(ANGV)
                            Case -1
                                XTF = xTI + tPLANK * Math.Cos(ANGVR) + (LagThick + MyW.Beam.tf * SCL / SCLP) * Math.Cos(ANGV - Math.PI / 2) + (MyW.S / 2 + kk * MyW.S) * Math.Cos(ANGV)
                            Case 0
                                XTF = xTI + tPLANK * Math.Cos(ANGVR) + (LagThick * 0.5 + 0.5 * (MyW.Beam.D - MyW.Beam.tf) * SCL / SCLP) * Math.Cos(ANGV - Math.PI / 2) + (MyW.S / 2 + kk * MyW.S) * Math.Cos(ANGV)
                            Case 1
                                XTF = xTI + tPLANK * Math.Cos(ANGVR) + (MyW.Beam.D - MyW.Beam.tf) * SCL / SCLP * Math.Cos(ANGV - Math.PI / 2) + (MyW.S / 2 + kk * MyW.S) * Math.Cos(ANGV)
                            Case 2
                                XTF = xTI + tPLANK * Math.Cos(ANGVR) + (LagThick + MyW.Beam.D * SCL / SCLP) * Math.Cos(ANGV - Math.PI / 2) + (MyW.S / 2 + kk * MyW.S) * Math.Cos(ANGV)
                        End Select
                        ' Only panels whose reference point falls inside the MyG window are drawn.
                        ' LagType 2 uses the timber drawer with different colours.
                        If y1 <= MyG.Ymax And y1 >= MyG.Ymin Then
                            If XTF >= MyG.Xmin And XTF <= MyG.Xmax Then
                                Select Case MyW.LagType
                                    Case 0
                                        DrawTopViewDeepEX.DrawPlan_TimberLagging(g, MyG, LagThick, XTF, y1, kCum, ANGD, Xo, Yo, Color.Brown, SCLP, Color.Orange)
                                    Case 1
                                        DrawTopViewDeepEX.DrawPlan_ConcreteLagging(g, MyG, LagThick, XTF, y1, kCum, ANGD, Xo, Yo, Color.Brown, SCLP, ArcAngle)
                                    Case 2
                                        DrawTopViewDeepEX.DrawPlan_TimberLagging(g, MyG, LagThick, XTF, y1, kCum, ANGD, Xo, Yo, Color.Crimson, SCLP, Color.DarkRed)
                                End Select
                            End If
                        End If
                    Next
                End If
            Catch ex As Exception
            End Try
        End Sub
        ''' <summary>
        ''' Draws each stored item of the linked WallSegmentDx at its own place. An item's point is
        ''' its local position plus its wall section's reference point, shifted by a type-dependent
        ''' share of its Dimension. The WallSegmentDx turns that point into world coordinates, which
        ''' are then mapped to the screen. An item whose section tag is not found draws with
        ''' WallSections(0).
        ''' </summary>
        Public Sub DrawPlan_FromItems(ByRef g As Graphics, ByRef NN() As NODE, ByRef NV() As NODE_VAR, ByRef MyG As GraphSetting, ByRef MyI As ProjectInformation, ByRef MyHeight As Integer, ByRef MyWidth As Integer, ByRef Xo As Double, ByRef Yo As Double, ByRef SCLP As Double, ByRef SCL As Double, ByRef C_Off1 As Double, ByRef TempUP As Boolean, ByRef OptDrawBlackWhite As Boolean, ByRef OptUseCutter As Boolean, ByRef OuterCutterPath As Drawing2D.GraphicsPath, ByRef InnerCutterPath As Drawing2D.GraphicsPath, ByRef SegmentIndex As Integer, ByRef P3 As Project3D_Deep)
            Dim ANGD As Double
            Dim ANGV As Double
            Dim x1 As Double, y1 As Double, x2 As Double, y2 As Double
            Dim XT1 As Integer, YT1 As Integer
            Dim dX As Double
            Dim NSEG As Integer
            Dim kk As Integer
            Dim Width As Double
            Dim MyColor As Drawing.Color = Color.Empty
            Dim InitializedXY As Boolean = False
            Try
                If Not IsVar1 Then
                    x1 = NN(N1).X : y1 = NN(N1).Y
                Else
                    x1 = NV(N1).X : y1 = NV(N1).Y
                End If
                If Not IsVar2 Then
                    x2 = NN(N2).X : y2 = NN(N2).Y
                Else
                    x2 = NV(N2).X : y2 = NV(N2).Y
                End If
                If x1 = x2 And y1 = y2 Then Throw New Exception
                Dim L As Double = Math.Sqrt((x2 - x1) ^ 2 + (y2 - y1) ^ 2)
                ANGV = Mod_Math.FindAnglefromX(x2, y2, x1, y1)
                ANGD = ANGV * 180 / Math.PI + 90
                '-----------------------------------------------------------------------------------------
                SetDetectionPath(x1, y1, x2, y2, ANGV, C_Off1 * 2, MyG, Xo, Yo)
                Dim ITEMS As List(Of WallItemDx) = Me.GetItemList(P3)
                Dim SEGM As WallSegmentDx = Me.GetSegmentDx(P3)
                For kk = 0 To ITEMS.Count - 1
                    Dim Cnew As Double = C_Off1
                    Dim SectionTag As String = ITEMS(kk).GetSectionTag
                    Dim Vrel As Vertex = ITEMS(kk).Transform.Position
                    Dim Vsec As Vertex = ITEMS(kk).GetWallSection.GetReferencePoint()
                    Dim vBase As Vertex = Vrel.Clone
                    vBase += Vsec
                    Dim Ns As Integer = MOD_Walls.GetWallSectionIndexByTag(P3.WallSections, SectionTag)
                    Ns = Math.Max(Ns, 0)
                    Dim MyW As Wall = P3.WallSections(Ns)
                    Cnew = 0
                    Dim MyL0 As Double
                    ' TempUP per type: WallType 0 is always True, sheets follow isAlternate, 5 is
                    ' always False, and 2 follows the template index below. Types 3 and 4 keep the
                    ' value left by the previous item or by the caller.
                    Select Case MyW.WallType
                        Case 0
                            dX = 0
                            TempUP = True
                        Case 1
                            TempUP = ITEMS(kk).isAlternate
                            MyL0 = MyW.Sheet.b * SCL / SCLP : dX = MyL0
                            vBase.x += ITEMS(kk).Dimension.x
                        Case 2 : MyL0 = MyW.S / 2 : dX = 0
                        Case 3
                            dX = 0 * MyW.S / 2
                        Case 4 : dX = 0
                            vBase.x += ITEMS(kk).Dimension.x / 2
                            vBase.y += ITEMS(kk).Dimension.y / 2
                        Case 5
                            dX = 0 : TempUP = False
                            vBase.y += ITEMS(kk).Dimension.y / 2
                    End Select
                    vBase = SEGM.TransformLocalCoordsToWorld(vBase)
                    Dim Xt As Double = vBase.x
                    Dim Yt As Double = vBase.y

                    XT1 = Xo + MyG.ScaleX * (Xt - MyG.Xmin)
                    YT1 = Yo + MyG.ScaleY * (MyG.Ymax - Yt)
                    If MyW.WallType <> 2 Then
                        ProjectPlanDraw.DrawPlan_WallSingle(g, MyW, ANGD, XT1, YT1, TempUP, SCL, SCLP, MyColor, OptDrawBlackWhite, OptUseCutter, OuterCutterPath, InnerCutterPath, P3)
                    Else
                        ' A secant item with a template index above 0 draws with TempUP False;
                        ' every other secant item draws with True.
                        Dim ntemp As Integer = ITEMS(kk).GetTemplateIndex
                        If ntemp > 0 Then
                            TempUP = False
                        Else
                            TempUP = True
                        End If
                        ProjectPlanDraw.DrawPlan_WallSingle(g, MyW, ANGD, XT1, YT1, TempUP, SCL, SCLP, MyColor, OptDrawBlackWhite, OptUseCutter, OuterCutterPath, InnerCutterPath, P3)
                    End If
                Next
            Catch ex As Exception
            End Try
        End Sub


        ''' <summary>
        ''' Builds the hit-test polygon in screen pixels from the node line, a parallel line at
        ''' distance C_OFF and the two short sides that close it. The offset uses the same sine and
        ''' cosine terms as the element placement in DrawPlan, so the band lies on the same side as
        ''' the drawn wall. The old path is disposed before it is replaced.
        ''' </summary>
        Public Sub SetDetectionPath(ByRef X1 As Double, ByRef Y1 As Double, ByRef X2 As Double, ByRef Y2 As Double, ByRef ThetaRAD As Double, ByRef C_OFF As Double, ByRef MyG As GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer)
            If MyDetect Is Nothing Then MyDetect = New DetectionPath(0, 0, 0, 0)
            Dim xp1 As Integer = Xo + MyG.ScaleX * (X1 - MyG.Xmin)
            Dim yp1 As Integer = Yo + MyG.ScaleY * (MyG.Ymax - Y1)
            Dim xp2 As Integer = Xo + MyG.ScaleX * (X2 - MyG.Xmin)
            Dim yp2 As Integer = Yo + MyG.ScaleY * (MyG.Ymax - Y2)
            Dim XT2, YT2 As Integer
            XT2 = Xo + MyG.ScaleX * (X1 + C_OFF * Math.Sin(ThetaRAD) - MyG.Xmin)
            YT2 = Yo + MyG.ScaleY * (MyG.Ymax - Y1 + C_OFF * Math.Cos(ThetaRAD))
            Dim XT3, YT3 As Integer
            XT3 = Xo + MyG.ScaleX * (X2 + C_OFF * Math.Sin(ThetaRAD) - MyG.Xmin)
            YT3 = Yo + MyG.ScaleY * (MyG.Ymax - Y2 + C_OFF * Math.Cos(ThetaRAD))
            If MyDetect.GRP IsNot Nothing Then MyDetect.GRP.Dispose()
            MyDetect.GRP = New Drawing2D.GraphicsPath
            MyDetect.GRP.AddLine(xp1, yp1, xp2, yp2)
            MyDetect.GRP.AddLine(xp2, yp2, XT3, YT3)
            MyDetect.GRP.AddLine(XT3, YT3, XT2, YT2)
            MyDetect.GRP.CloseFigure()
        End Sub
        ''' <summary>
        ''' Matches an end only when its IsVar flag equals IsVar, so NN index 3 and NV index 3 are
        ''' different nodes. Returns False when neither end matches.
        ''' </summary>
        Public Function IsConnectedToNodeIndex(ByRef Nindex As Integer, ByRef IsVar As Boolean) As Boolean
            If Me.IsVar1 = IsVar Then
                If Me.N1 = Nindex Then
                    Return True
                End If
            End If
            If Me.IsVar2 = IsVar Then
                If Me.N2 = Nindex Then
                    Return True
                End If
            End If
        End Function
        ''' <summary>
        ''' After a node of the given kind is deleted, end indices above it move down one, so
        ''' deleting 4 turns 6 into 5. An end equal to the deleted index is left unchanged;
        ''' DeleteWallPerimeterItemsConnectedToNode removes such segments before calling this.
        ''' Returns Nothing.
        ''' </summary>
        Public Function ResetNodesForDeletedNode(ByRef NodeDelIndx1 As Integer, ByRef IsVAR As Boolean)
            If Me.IsVar1 = IsVAR Then
                If Me.N1 > NodeDelIndx1 Then
                    Me.N1 -= 1
                End If
            End If
            If Me.IsVar2 = IsVAR Then
                If Me.N2 > NodeDelIndx1 Then
                    Me.N2 -= 1
                End If
            End If
        End Function
        ''' <summary>
        ''' Rebuilds Items as evenly spaced wall items along the segment. The spacing starts at
        ''' MyW.S, or at the sheet width times ConvDX for WallType 1. NSEG is the rounded length
        ''' over spacing, raised by one when the resulting gap would exceed the spacing. Items sit
        ''' at nK * MyL / NSEG. For example, MyL 10 and spacing 3 give NSEG 4 and a gap of 2.5, so
        ''' with the first item and without the last, items sit at 0, 2.5, 5 and 7.5.
        ''' </summary>
        Public Sub ResetItemsFromDSwall(ByRef MyW As Wall, ByRef NN() As NODE, ByRef NV() As NODE_VAR, ByRef MyI As ProjectInformation, ByVal OptSet1stElement As Boolean, ByRef OptSetLastElement As Boolean, ByRef WallSectionIndex As Integer)
            Dim X1, Y1, X2, Y2, Z1, Z2 As Double
            If Not Me.IsVar1 Then
                X1 = NN(N1).X
                Y1 = NN(N1).Y
                Z1 = NN(N1).Z
            Else
                X1 = NV(N1).X
                Y1 = NV(N1).Y
                Z1 = NV(N1).Z(0)
            End If
            If Not Me.IsVar2 Then
                X2 = NN(N2).X
                Y2 = NN(N2).Y
                Z2 = NN(N2).Z
            Else
                X2 = NV(N2).X
                Y2 = NV(N2).Y
                Z2 = NV(N2).Z(0)
            End If
            If (X1 = X2 And Y1 = Y2) Then Exit Sub
            '
            Dim MyL As Double = Math.Sqrt((X2 - X1) ^ 2 + (Y2 - Y1) ^ 2)
            '
            Dim NSEG As Integer
            Dim dX As Double = MyW.S
            If MyW.WallType = 1 Then dX = MyW.Sheet.b * MyI.ConvDX
            If MyW.WallType = 9 Then
            End If
            ' A segment shorter than half the spacing rounds NSEG to 0. MyL / 0 is then infinite
            ' in Double arithmetic, which passes the check below and makes NSEG 1, so MyL 1 with
            ' spacing 3 gives a single gap of 1.
            NSEG = MyL / dX
            Dim DECT As Double = MyL / NSEG
            If Math.Round(DECT, 3) > Math.Round(dX, 3) Then
                NSEG = NSEG + 1
                DECT = MyL / NSEG
            End If
            '
            'VISUALIZATION -----------------------------------------------------------------------
            Dim ANGV As Double = Mod_Math.FindAnglefromX(X1, Y1, X2, Y2)
            ANGV *= 180 / Math.PI
            Me.Items.Transform.Position.x = X1
            Me.Items.Transform.Position.y = Y1
            Me.Items.Transform.Position.z = Z1
            Me.Items.Transform.Rotation.z = ANGV
            Dim kmin As Integer = 0
            Dim KMax As Integer = NSEG
            If Not OptSet1stElement Then kmin = 1
            If Not OptSetLastElement Then KMax = NSEG - 1
            Dim L3 As Double = Z2 - Z1
            Dim nK As Integer
            Me.Items.ItemList.Clear()
            For nK = kmin To KMax
                Dim wiNEW As New WallItemDx
                wiNEW.Name = Me.Name & "_" & nK
                ' The section tag is the wall section index followed by "_MAIN", for example
                ' "3_MAIN".
                wiNEW.SectionTag = WallSectionIndex & "_" & "MAIN"
                wiNEW.Transform.Position.x = nK * MyL / NSEG
                Me.Items.ItemList.Add(wiNEW)
            Next
        End Sub
        ''' <summary>
        ''' Start point from NN or NV according to IsVar1; for NV the first Z entry is used.
        ''' </summary>
        Public Function GetStartVertexDX(ByRef NN() As NODE, ByRef NV() As NODE_VAR) As NODE
            If Not Me.IsVar1 Then
                GetStartVertexDX.X = NN(N1).X
                GetStartVertexDX.Y = NN(N1).Y
                GetStartVertexDX.Z = NN(N1).Z
            Else
                GetStartVertexDX.X = NV(N1).X
                GetStartVertexDX.Y = NV(N1).Y
                GetStartVertexDX.Z = NV(N1).Z(0)
            End If

        End Function
        Public Function GetEndVertexDX(ByRef NN() As NODE, ByRef NV() As NODE_VAR) As NODE
            If Not Me.IsVar2 Then
                GetEndVertexDX.X = NN(N2).X
                GetEndVertexDX.Y = NN(N2).Y
                GetEndVertexDX.Z = NN(N2).Z
            Else
                GetEndVertexDX.X = NV(N2).X
                GetEndVertexDX.Y = NV(N2).Y
                GetEndVertexDX.Z = NV(N2).Z(0)
            End If
        End Function
        ''' <summary>
        ''' Distance from the start node to the point NP that Projection_PointToLine returns for the
        ''' cursor. If NP lands at (3,0) with the start at (0,0), the result is 3. The square root
        ''' keeps the result non-negative.
        ''' </summary>
        Public Function DistanceFromStartAtProjection(ByRef myXcur As Double, ByRef MyYcur As Double, ByRef NN() As NODE, ByRef NV() As NODE_VAR) As Double
            Dim NP As NODE
            Dim ND1 As NODE = GetStartVertexDX(NN, NV)
            Dim ND2 As NODE = GetEndVertexDX(NN, NV)
            Projection_PointToLine(ND1.X, ND1.Y, ND2.X, ND2.Y, myXcur, MyYcur, NP.X, NP.Y)
            Return Math.Sqrt((NP.X - ND1.X) ^ 2 + (NP.Y - ND1.Y) ^ 2)
        End Function
        Public Function ReturnWallSegmentWallSectionIndex(ByRef WP As WallPerimeter, ByRef DS() As DesignSection) As Integer
            ReturnWallSegmentWallSectionIndex = DS(WP.DS_Index).MyWallIndex(WP.W_Index)
            If Me.UseCustomDS Then ReturnWallSegmentWallSectionIndex = DS(Me.DSindex).MyWallIndex(Me.WallIndex)
        End Function
        ''' <summary>
        ''' Uses the custom section's staging wall when UseCustomDS is set, otherwise the
        ''' perimeter's section wall.
        ''' </summary>
        Public Function ReturnBaseWallLength(ByRef WP As WallPerimeter, ByRef DS() As DesignSection) As Double
            If Me.UseCustomDS Then
                ReturnBaseWallLength = DS(Me.DSindex).Staging(Me.WallIndex).MyWall.L
            Else
                ReturnBaseWallLength = DS(WP.DS_Index).MyWall(WP.W_Index).L
            End If
        End Function
        ''' <summary>
        ''' A negative W_Index on WP is corrected to 0, and the correction stays on WP after the
        ''' call.
        ''' </summary>
        Public Function ReturnBaseWallWidth(ByRef WP As WallPerimeter, ByRef DS() As DesignSection) As Double
            If Me.UseCustomDS Then
                ReturnBaseWallWidth = DS(Me.DSindex).Staging(Me.WallIndex).MyWall.W
            Else
                If WP.W_Index < 0 Then WP.W_Index = 0
                ReturnBaseWallWidth = DS(WP.DS_Index).MyWall(WP.W_Index).W
            End If
        End Function
        ''' <summary>
        ''' Length in plan only; the Z values of the nodes play no part.
        ''' </summary>
        Public Function ReturnSegmentPlanLength(ByRef NN() As NODE, ByRef NV() As NODE_VAR) As Double
            Dim ND1 As NODE = GetStartVertexDX(NN, NV)
            Dim ND2 As NODE = GetEndVertexDX(NN, NV)
            ReturnSegmentPlanLength = Math.Sqrt((ND1.X - ND2.X) ^ 2 + (ND1.Y - ND2.Y) ^ 2)
        End Function
        Public Function GetAngleFromXrad(ByRef NN() As NODE, ByRef NV() As NODE_VAR) As Double
            Dim ND1 As NODE = GetStartVertexDX(NN, NV)
            Dim ND2 As NODE = GetEndVertexDX(NN, NV)
            GetAngleFromXrad = FindAnglefromX(ND1, ND2)
        End Function
        ''' <summary>
        ''' The tag is derived from the perimeter tag and the given index, with the arguments
        ''' converted by CStr and CInt.
        ''' </summary>
        Public Sub SetTag(perimeterTag As Object, segmentIndex As Object)
            Me.Tag = cl_HololensExporterDeep.DeepExLinkUtils.GetWallSegmentTagByIndex(CStr(perimeterTag), CInt(segmentIndex))
        End Sub
        ''' <summary>
        ''' Returns the x of each reference point found for this tag, in the order given, or an
        ''' empty list when none come back. The overloads below also pass an elevation EL, and the
        ''' last one a list of wall types, to the same lookup.
        ''' </summary>
        Public Function GetPositionOfSingleWallItems(ByRef P3 As Project3D_Deep) As List(Of Double)
            Dim rVal As New List(Of Double)
            Dim TAG As String = Me.Tag
            Dim refP As List(Of Vertex) = P3.DxLinkWrap.GetSegmentReferencePoints(TAG, Nothing, False, 0, False)
            If refP IsNot Nothing Then
                For Each v In refP
                    rVal.Add(v.x)
                Next
            End If
            Return rVal
        End Function
        Public Function GetPositionOfSingleWallItems(ByRef EL As Double, ByRef p3 As Project3D_Deep) As List(Of Double)
            Dim rVal As New List(Of Double)
            Dim TAG As String = Me.Tag
            Dim refP As List(Of Vertex) = p3.DxLinkWrap.GetSegmentReferencePoints(TAG, Nothing, True, EL, False)
            If refP IsNot Nothing Then
                For Each v In refP
                    rVal.Add(v.x)
                Next
            End If
            Return rVal
        End Function
        Public Function GetPositionOfSingleWallItems(EL As Double, ByRef IncludedWallTypes As List(Of Integer), ByRef P3 As Project3D_Deep) As List(Of Double)
            Dim retVal As New List(Of Double)
            Dim refP As List(Of Vertex) = P3.DxLinkWrap.GetSegmentReferencePoints(Me.Tag, IncludedWallTypes, True, EL, False)
            If refP IsNot Nothing Then
                For Each v In refP
                    retVal.Add(v.x)
                Next
            End If
            Return retVal
        End Function
        ''' <summary>
        ''' The segment's own value wins when UseCustomDS is set; GetWallindex below follows the
        ''' same rule.
        ''' </summary>
        Public Function GetDSindex(ByRef WP As WallPerimeter) As Integer
            If Me.UseCustomDS Then Return Me.DSindex
            Return WP.DS_Index
        End Function
        Public Function GetWallindex(ByRef WP As WallPerimeter) As Integer
            If Me.UseCustomDS Then Return Me.WallIndex
            Return WP.W_Index
        End Function
        ''' <summary>
        ''' Clears this segment's bracing lines and rebuilds them from the supports of its effective
        ''' design section and wall.
        ''' </summary>
        Public Sub SetBracingLinesFromDS(ByRef WP As WallPerimeter, ByRef DS() As DesignSection, ByRef NN() As NODE, ByRef NV() As NODE_VAR, ByRef P3 As Project3D_Deep)
            'SELECT DESIGN SECTION
            Dim ID As Integer = GetDSindex(WP)
            Dim iW As Integer = GetWallindex(WP)
            'RESET
            Me.BracingLines.Clear()
            'ADD LINES
            SetBracingLinesFromDS(WP, DS(ID), NN, NV, iW, P3)
        End Sub
        Public Sub SetAnchorCoordinatesFromBracingLines(ByRef P3 As Project3D_Deep)
            If Me.BracingLines.Count = 0 Then Exit Sub
            For i = 0 To Me.BracingLines.Count - 1
                Project3D_Utilities.BracingLineUtilities.BraceLineAdjustSupportElevationOnLine(Me.BracingLines(i), P3.Anchors3D, P3.Struts3D)
            Next
        End Sub
        ''' <summary>
        ''' Adds one bracing line per support at wall Windex, named by order and rounded elevation,
        ''' such as "LEVEL 1: Elev. -3.5". Each gets a new tag from P3.CounterNextBracingLine. With
        ''' no supports, the list is left as it is.
        ''' </summary>
        Public Sub SetBracingLinesFromDS(ByRef WP As WallPerimeter, ByRef DS As DesignSection, ByRef NN() As NODE, ByRef NV() As NODE_VAR, ByRef Windex As Integer, ByRef P3 As Project3D_Deep)
            'SELECT ALL
            Dim myWS As New List(Of Integer)
            myWS = DS.ListOfSupportsAtWallWithoutStages(Windex, True)
            'RETURN
            If myWS.Count > 0 Then
                For i = 0 To myWS.Count - 1
                    Dim BL As New BracingLine3D
                    BL = SetBracingLineBasic(DS.Supports(myWS(i)).Z, NN, NV, myWS(i))
                    BL.Name = "LEVEL " & i + 1 & ": Elev. " & Math.Round(DS.Supports(myWS(i)).Z, 3)
                    AddBracingLine(P3, BL, False)
                Next
            End If
        End Sub
        ''' <summary>
        ''' With DoNotSetTag left False, the line takes a new tag from P3.CounterNextBracingLine
        ''' before it is added; Copy passes True so copied tags are kept.
        ''' </summary>
        Public Sub AddBracingLine(ByRef P3 As Project3D_Deep, ByRef val As BracingLine3D, Optional ByVal DoNotSetTag As Boolean = False)
            If Not DoNotSetTag Then
                val.SetTag(P3.CounterNextBracingLine, False)
            End If
            BracingLines.Add(val)
        End Sub
        Public Sub AddBracingLine(ByRef P3 As Project3D_Deep, ByVal ElevZ As Double, ByVal MyName As String, ByRef NN() As NODE, ByRef NV() As NODE_VAR)
            Dim NewBL As New BracingLine3D
            NewBL = SetBracingLineBasic(ElevZ, NN, NV, -1)
            NewBL.Name = MyName
            AddBracingLine(P3, NewBL)
        End Sub
        ''' <summary>
        ''' Makes a bracing line along the segment at Elev. A support index of 0 or more also sets
        ''' the line's wale loading pattern from this segment's DSindex and that support. The -1
        ''' passed by the named overload skips that step.
        ''' </summary>
        Public Function SetBracingLineBasic(ByRef Elev As Double, ByRef NN() As NODE, ByRef NV() As NODE_VAR, ByRef SPindex As Integer) As BracingLine3D
            Dim ND1 As NODE = GetStartVertexDX(NN, NV)
            Dim ND2 As NODE = GetEndVertexDX(NN, NV)
            SetBracingLineBasic = New BracingLine3D
            SetBracingLineBasic.SetFromTwoNodes(ND1, ND2, Elev)
            If SPindex >= 0 Then SetBracingLineBasic.SetWaleLoadingPatternFromOne(Me.DSindex, SPindex, ND1, ND2, True)
        End Function
        ''' <summary>
        ''' Recomputes each line's drawing points from the current end nodes, so it must follow any
        ''' change to N1 or N2, as in SplitSegment.
        ''' </summary>
        Public Sub ResetBracingLineCoordinates(ByRef P3 As Project3D_Deep)
            If Me.BracingLines.Count = 0 Then Exit Sub
            Dim ND1 As NODE = Me.GetStartVertexDX(P3.NODES, P3.NODES_VAR)
            Dim ND2 As NODE = Me.GetEndVertexDX(P3.NODES, P3.NODES_VAR)
            Dim i As Integer
            For i = 0 To BracingLines.Count - 1
                BracingLines(i).SetPTdrawCoordinatesFromPoints(ND1, ND2)
            Next
        End Sub
        Public Sub ResetBracingLineTags(ByRef p3 As Project3D_Deep)
            If Me.BracingLines.Count = 0 Then Exit Sub
            Dim i As Integer
            For i = 0 To BracingLines.Count - 1
                BracingLines(i).SetTag(p3.CounterNextBracingLine, False)
            Next
        End Sub
        ''' <summary>
        ''' Records each old tag in OrigList before replacing it, so OrigList(j) belongs to
        ''' BracingLines(j); SplitSegment relies on that pairing.
        ''' </summary>
        Public Sub ResetBracingLineTags(ByRef OrigList As List(Of String), ByRef P3 As Project3D_Deep)
            If Me.BracingLines.Count = 0 Then Exit Sub
            Dim i As Integer
            For i = 0 To BracingLines.Count - 1
                OrigList.Add(BracingLines(i).Tag)
                BracingLines(i).SetTag(P3.CounterNextBracingLine, False)
            Next
        End Sub

        ''' <summary>
        ''' Exact, case-sensitive tag match; returns the first line found, or Nothing.
        ''' </summary>
        Public Function ReturnMathingBracingLine(ByRef tagToMatch As String) As BracingLine3D
            If Me.BracingLines Is Nothing Then Return Nothing
            For Each BL In Me.BracingLines
                If BL.Tag = tagToMatch Then Return BL
            Next
            Return Nothing
        End Function

        ''' <summary>
        ''' True when either end uses one of PER's nodes of the same kind. False when none match,
        ''' including when PER has no nodes.
        ''' </summary>
        Public Function SegmentMatchesPerimeterNodes(ByRef PER As MOD_Perimeters3D.Perimeter3D) As Boolean
            Dim i As Integer
            For i = 0 To PER.N1.GetUpperBound(0)
                If PER.IsVAR(i) = Me.IsVar1 Then
                    If PER.N1(i) = Me.N1 Then Return True
                End If
                If PER.IsVAR(i) = IsVar2 Then
                    If PER.N1(i) = N2 Then Return True
                End If
            Next
        End Function

        ''' <summary>
        ''' Item position plus its wall section reference point, which is the same base
        ''' DrawPlan_FromItems starts from.
        ''' </summary>
        Public Function GetWallItemDXRelativePosition(ByRef wItm As WallItemDx) As DeepExLink.Vertex
            Dim ptBase As Vertex = wItm.Transform.Position
            Dim WallSecRef As Vertex = wItm.GetWallSection().GetReferencePoint()
            Dim Vrel As Vertex = ptBase.Clone
            Vrel += WallSecRef
            Return Vrel
        End Function
        '-----------------------------------------------
        'READ WRITE TO XML
        '-------------------------------
        Public Shared Sub WriteXMLlist(ByRef wn As System.Xml.XmlWriter, ByRef GENNAME As String, ByRef ID As String, ByRef v As List(Of WallSegment), ByRef P3 As Project3D_Deep)
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", ID)
            Dim cnt As Integer = -1
            If v IsNot Nothing Then
                For Each vv In v
                    cnt = cnt + 1
                    vv.WriteToXML(wn, "WallSegment", cnt, P3)
                Next
            End If
            wn.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Clears v and adds one segment per WallSegment child. Each starts with the placeholder
        ''' tag " " until its Tag element is read.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wn As System.Xml.XmlNodeList, ByRef v As List(Of WallSegment), ByRef P3 As Project3D_Deep)
            v.Clear()
            For Each node As System.Xml.XmlNode In wn
                Select Case node.LocalName
                    Case "WallSegment"
                        Dim vv As New WallSegment(" ")
                        vv.ReadXML(node.ChildNodes, P3)
                        v.Add(vv)
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Tag is written before Items, so ReadXML, reading in order, already holds the tag when it
        ''' looks up the WallSegmentDx for the stored items. Items are written only when that
        ''' WallSegmentDx exists.
        ''' </summary>
        Public Sub WriteToXML(ByRef wn As System.Xml.XmlWriter, ByRef GENNAME As String, ByRef ID As String, ByRef P3 As Project3D_Deep)
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", ID)
            wn.WriteElementString("Name", Me.Name)
            wn.WriteElementString("Tag", Me.Tag)
            wn.WriteElementString("N1", Me.N1)
            wn.WriteElementString("IsVar1", Me.IsVar1)
            wn.WriteElementString("N2", Me.N2)
            wn.WriteElementString("IsVar2", Me.IsVar2)
            wn.WriteElementString("L1", Me.L1)
            wn.WriteElementString("L2", Me.L2)
            wn.WriteElementString("ToeType", Me.ToeType)
            wn.WriteElementString("UseCustomDS", Me.UseCustomDS)
            wn.WriteElementString("DSindex", Me.DSindex)
            wn.WriteElementString("WallIndex", Me.WallIndex)
            wn.WriteElementString("UseIndividualElements", Me.UseIndividualElements)
            Dim seg As WallSegmentDx = GetSegmentDx(P3)
            If seg IsNot Nothing Then
                WriteWallSegmentDXtoXML(wn, seg, "Items", "WallSegmentDX")
            End If
            BracingLine3D.WriteXMLlist(wn, "BracingLines", "list", Me.BracingLines)
            wn.WriteElementString("ArchMode", Me.ArchMode)
            wn.WriteElementString("ConsiderArchOnStart", Me.ConsiderArchOnStart)
            wn.WriteElementString("ConsiderArchOnEnd", Me.ConsiderArchOnEnd)
            wn.WriteElementString("ArchPercentAtCorner", Me.ArchPercentAtCorner)
            wn.WriteElementString("ArchPercentAtCenter", Me.ArchPercentAtCenter)
            wn.WriteElementString("ArchUser_aByH", Me.ArchUser_aByH)
            wn.WriteElementString("LinkedDSpassWorstLoad", Me.LinkedDSpassWorstLoad)
            wn.WriteEndElement()
        End Sub

        Public Sub ReadXML(ByRef wn1 As System.Xml.XmlNodeList, ByRef P3 As Project3D_Deep)
            For Each node As System.Xml.XmlNode In wn1
                Select Case node.LocalName
                    Case "Name"
                        Me.Name = node.InnerText
                    Case "Tag"
                        Me.Tag = node.InnerText
                    Case "N1"
                        Me.N1 = node.InnerText
                    Case "IsVar1"
                        Me.IsVar1 = node.InnerText
                    Case "N2"
                        Me.N2 = node.InnerText
                    Case "IsVar2"
                        Me.IsVar2 = node.InnerText
                    Case "L1"
                        Me.L1 = node.InnerText
                    Case "L2"
                        Me.L2 = node.InnerText
                    Case "ToeType"
                        Me.ToeType = node.InnerText
                    Case "UseCustomDS"
                        Me.UseCustomDS = node.InnerText
                    Case "DSindex"
                        Me.DSindex = node.InnerText
                    Case "WallIndex"
                        Me.WallIndex = node.InnerText
                    Case "UseIndividualElements"
                        Me.UseIndividualElements = node.InnerText
                    Case "Items"
                        ' The stored XML is applied to the WallSegmentDx found by the current Tag,
                        ' or cached when none exists yet.
                        ReadWallSegmentDXtoXML(node.ChildNodes, Me, P3)
                    Case "BracingLines"
                        BracingLine3D.ReadXMLlist(node.ChildNodes, Me.BracingLines)
                    Case "ArchMode"
                        Me.ArchMode = node.InnerText
                    Case "ConsiderArchOnStart"
                        Me.ConsiderArchOnStart = node.InnerText
                    Case "ConsiderArchOnEnd"
                        Me.ConsiderArchOnEnd = node.InnerText
                    Case "ArchPercentAtCorner"
                        Me.ArchPercentAtCorner = node.InnerText
                    Case "ArchPercentAtCenter"
                        Me.ArchPercentAtCenter = node.InnerText
                    Case "ArchUser_aByH"
                        Me.ArchUser_aByH = node.InnerText
                    Case "LinkedDSpassWorstLoad"
                        Me.LinkedDSpassWorstLoad = node.InnerText
                End Select
            Next
        End Sub
        '---------------------------------------------------
        Public Shared Sub WriteWallSegmentDXtoXML(ByRef wn As System.Xml.XmlWriter, ByRef wi As WallSegmentDx, ByRef GENNAME As String, ByRef ID As String)
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", ID)
            Dim retstring As String = DeepExLink.Utilities.XML.ExportToSingleLineXmlString(wi)
            wn.WriteElementString("retstring", retstring)
            wn.WriteEndElement()
        End Sub
        Public Shared Sub ReadWallSegmentDXtoXML(ByRef wn As System.Xml.XmlNodeList, ByRef SEG As WallSegment, ByRef P3 As Project3D_Deep)
            For Each node As System.Xml.XmlNode In wn
                Select Case node.LocalName
                    Case "retstring"
                        Dim retstring As String = node.InnerText
                        SEG.UpdateSegmentDxFromXMLstring(retstring, False, P3)
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Writes each item field as its own element, with the three vertices as nested x, y, z
        ''' groups. ReadWallItemDXtoXML reads the same element names back.
        ''' </summary>
        Public Shared Sub WriteWallItemDXtoXML(ByRef wn As System.Xml.XmlWriter, ByRef wi As WallItemDx, ByRef GENNAME As String, ByRef ID As String)
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", ID)
            WriteVertexDXtoXML(wn, wi.Dimension, "Dimension", "dim")
            WriteVertexDXtoXML(wn, wi.RelativePosition, "RelativePosition", "dim")
            WriteVertexDXtoXML(wn, wi.InitialOffsetFromReference, "InitialOffsetFromReference", "dim")
            wn.WriteElementString("IsAlternate", wi.isAlternate)
            wn.WriteElementString("IsDisabled", wi.isDisabled)
            wn.WriteElementString("IsLast", wi.isLast)
            wn.WriteElementString("IsManuallyModified", wi.isManuallyModified)
            wn.WriteElementString("IsRelativeTo", wi.isRelativeTo)
            wn.WriteElementString("LayerTag", wi.LayerTag)
            wn.WriteElementString("LocalIndex", wi.LocalIndex)
            wn.WriteElementString("UseLocalDef", wi.useLocalDef)
            wn.WriteElementString("Name", wi.Name)
            wn.WriteElementString("RelativeItemTag", wi.RelativeItemTag)
            wn.WriteElementString("SingleTemplateIndex", wi.SingleTemplateIndex)
            wn.WriteElementString("Tag", wi.Tag)
            wn.WriteEndElement()
        End Sub

        Public Shared Sub ReadWallItemDXtoXML(ByRef wn1 As System.Xml.XmlNodeList, ByRef wi As WallItemDx)
            For Each node As System.Xml.XmlNode In wn1
                Select Case node.LocalName
                    Case "Dimension"
                        ReadVertexDXtoXML(node.ChildNodes, wi.Dimension)
                    Case "RelativePosition"
                        ReadVertexDXtoXML(node.ChildNodes, wi.RelativePosition)
                    Case "InitialOffsetFromReference"
                        ReadVertexDXtoXML(node.ChildNodes, wi.InitialOffsetFromReference)
                    Case "IsAlternate"
                        wi.isAlternate = node.InnerText
                    Case "IsDisabled"
                        wi.isDisabled = node.InnerText
                    Case "IsLast"
                        wi.isLast = node.InnerText
                    Case "IsManuallyModified"
                        wi.isManuallyModified = node.InnerText
                    Case "IsRelativeTo"
                        wi.isRelativeTo = node.InnerText
                    Case "LayerTag"
                        wi.LayerTag = node.InnerText
                    Case "LocalIndex"
                        wi.LocalIndex = node.InnerText
                    Case "UseLocalDef"
                        wi.useLocalDef = node.InnerText
                    Case "Name"
                        wi.Name = node.InnerText
                    Case "RelativeItemTag"
                        wi.RelativeItemTag = node.InnerText
                    Case "SingleTemplateIndex"
                        wi.SingleTemplateIndex = node.InnerText
                    Case "Tag"
                        wi.Tag = node.InnerText
                End Select
            Next
        End Sub
        Public Shared Sub WriteVertexDXtoXML(ByRef wn As System.Xml.XmlWriter, ByRef wi As DeepExLink.Vertex, ByRef GENNAME As String, ByRef ID As String)
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", ID)
            wn.WriteElementString("x", wi.x)
            wn.WriteElementString("y", wi.y)
            wn.WriteElementString("z", wi.z)
            wn.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Creates the vertex when it is Nothing before filling it; because wi is ByRef, the new
        ''' object reaches the caller.
        ''' </summary>
        Public Shared Sub ReadVertexDXtoXML(ByRef wn As System.Xml.XmlNodeList, ByRef wi As DeepExLink.Vertex)
            If wi Is Nothing Then wi = New DeepExLink.Vertex
            For Each node As System.Xml.XmlNode In wn
                Select Case node.LocalName
                    Case "x"
                        wi.x = node.InnerText
                    Case "y"
                        wi.y = node.InnerText
                    Case "z"
                        wi.z = node.InnerText
                End Select
            Next
        End Sub
    End Class

    ''' <summary>
    ''' Inserts node nI at position i into IsVAR, N1 and OFF together, so the three arrays stay
    ''' aligned entry for entry.
    ''' </summary>
    Public Sub Perimeter3D_InsertNode(ByRef P3 As MOD_Perimeters3D.Perimeter3D, ByRef i As Integer, ByRef nI As Integer, ByVal isVAR As Boolean, ByRef MyOFF As Double)
        Array_InsertPoint(P3.IsVAR, isVAR, i)
        Array_InsertPoint(P3.N1, nI, i)
        Array_InsertPoint(P3.OFF, MyOFF, i)
    End Sub
End Module
