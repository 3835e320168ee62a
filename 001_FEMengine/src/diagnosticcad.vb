Imports System.Drawing
Imports System.Windows.Forms

''' <summary>
''' Maps drawing units to pixels around a view centre (xc, yc) at scale pixels per drawing unit,
''' with drawing y pointing up and screen y pointing down.
''' </summary>
Public Class diagnosticCad
    Public xc As Double                   'variable that stores the x coordinate of the center in memory
    Public yc As Double                     'variable that stores the y coordinate of the center in memory
    Public scale As Double                  'variable that stores the current scale in memory
    Public midwidthc As Double
    Public midheightc As Double
    Public femSolver As FemSolver
    ''' <summary>
    ''' Centres on the mean node position, not the bounding box. With no nodes, the Double division
    ''' gives 0/0, so xc and yc become NaN.
    ''' </summary>
    Public Sub centerView()
        Dim nodes As List(Of node2d) = femSolver.getNodes()
        Dim xsum As Double
        Dim ysum As Double
        For i = 0 To nodes.Count - 1
            xsum = xsum + nodes(i).x
            ysum = ysum + nodes(i).y
        Next
        xc = xsum / nodes.Count
        yc = ysum / nodes.Count

    End Sub
    ''' <summary>
    ''' Keeps the drawing point under the pointer fixed on screen while the scale changes. A
    ''' rotation of 0 leaves scale and centre unchanged.
    ''' </summary>
    Public Sub ZoomInOut(ByRef midwidth As Integer, ByRef midheight As Integer, ByRef xpix As Integer, ByRef ypix As Integer, _
                         ByRef wheelrotation As Integer)
        'zoom in and out of form according to mouse press

        'find x,y point on drawing to centre on before zooming
        Dim xcBefore As Double = ((xpix - midwidth) / scale) + xc 'convert to drawing units
        ' Dividing by -scale flips the axis because pixel y grows downward.
        Dim ycBefore As Double = ((ypix - midheight) / -scale) + yc

        'zoom in and out using mousewheel
        If wheelrotation > 0 Then
            ' One wheel notch of 120 multiplies scale by 1.1 (10 becomes 11). Zooming out divides
            ' by the same factor, so one notch in then one out restores the scale.
            scale = (1 + (wheelrotation / 1200)) * scale
        ElseIf wheelrotation < 0 Then
            scale = scale / (1 + (Math.Abs(wheelrotation) / 1200))
        End If

        'translate so mouse press point remains in the centre 
        xc = xcBefore - ((xpix - midwidth) / scale)
        ' Re-solves the centre with the new scale so that xpix, ypix maps back to xcBefore,
        ' ycBefore.
        yc = ycBefore - ((ypix - midheight) / -scale)
    End Sub
    ''' <summary>
    ''' The offsets are added to the centre as drawing units with no division by scale. Pixel
    ''' offsets must be converted first.
    ''' </summary>
    Public Sub move(ByRef xpix As Double, ByRef ypix As Double)
        'a function that moves the view of the window
        xc = xc + xpix
        yc = yc + ypix

    End Sub

#Region "draw"
    ''' <summary>
    ''' Type 0 draws the plastic view and 1 the flow view. Any other value renders only the cleared
    ''' background.
    ''' </summary>
    Public Sub draw(ByRef illustration As PictureBox, ByRef graphics As Graphics, ByVal stage As Integer, ByVal type As Integer)
        Dim context As BufferedGraphicsContext = BufferedGraphicsManager.Current
        Dim targetGraphics As System.Drawing.Graphics = illustration.CreateGraphics()
        Dim mybuffer As BufferedGraphics = context.Allocate(targetGraphics, _
                                 illustration.DisplayRectangle)

        mybuffer.Graphics.Clear(illustration.BackColor) 'Clear the buffer
        mybuffer.Graphics.SmoothingMode = Drawing2D.SmoothingMode.AntiAlias  'smooth the image

        If type = 0 Then
            drawFEMplastic(illustration, mybuffer, stage)
        ElseIf type = 1 Then
            drawFEMflow(illustration, mybuffer, stage)
        End If

        ' Everything is composed off-screen and copied once, so partial frames never show.
        mybuffer.Render(graphics)
        mybuffer.Dispose()
        targetGraphics.Dispose()

    End Sub
    ''' <summary>
    ''' Draw order sets the visible colour: plain nodes first, then restrained (purple), then
    ''' deactivated (red). A node in several lists shows the last colour drawn.
    ''' </summary>
    Public Sub drawFEMplastic(ByRef window As PictureBox, ByRef mybuffer As BufferedGraphics, ByRef stg As Integer)
        'display the elements
        femSolver.StageUpdate(stg)
        ' Runs after StageUpdate so the element and node lists read below reflect stage stg.
        femSolver.preprocessingSubroutines()
        Dim elementsList As List(Of Element) = femSolver.getElements()
        For i = 0 To elementsList.Count - 1
            If elementsList(i).isElementOn = True Then
                elementsList(i).drawPolyDiagn(mybuffer, Brushes.LightBlue, window.Width / 2, window.Height / 2, scale, xc, yc)
            Else
                elementsList(i).drawPolyDiagn(mybuffer, Brushes.Red, window.Width / 2, window.Height / 2, scale, xc, yc)
            End If
        Next

        'display the nodes
        Dim nodesList As List(Of node2d) = femSolver.getNodes()
        For i = 0 To nodesList.Count - 1
            ' 8 / scale drawing units always comes out as 8 pixels at any zoom. Width / 2 is
            ' converted to the Integer parameter with round-half-to-even, so 301 gives 150.
            drawFillCircle(mybuffer, Brushes.LightBlue, Pens.Black, window.Width / 2, window.Height / 2, 8 / scale, _
                        nodesList(i).x, nodesList(i).y)
        Next

        Dim allteamRestrainNodes As List(Of node2d) = femSolver.getrestrainedNodes()
        For i = 0 To allteamRestrainNodes.Count - 1
            drawFillCircle(mybuffer, Brushes.Purple, Pens.Black, window.Width / 2, window.Height / 2, 8 / scale, allteamRestrainNodes(i).x, allteamRestrainNodes(i).y)
        Next
        'Display the deactivated plastic nodes
        Dim allDeactivateNodes As List(Of node2d) = femSolver.getDeactivateNodes()
        For i = 0 To allDeactivateNodes.Count - 1
            drawFillCircle(mybuffer, Brushes.Red, Pens.Black, window.Width / 2, window.Height / 2, 8 / scale, allDeactivateNodes(i).x, allDeactivateNodes(i).y)
        Next
    End Sub
    Public Sub drawFEMflow(ByRef window As PictureBox, ByRef mybuffer As BufferedGraphics, ByRef stg As Integer)
        'display the elements
        femSolver.StageUpdate(stg)
        femSolver.preprocessingSubroutines()
        Dim elementsList As List(Of Element) = femSolver.getElements()
        For i = 0 To elementsList.Count - 1
            If elementsList(i).isElementOnFlow = True Then
                elementsList(i).drawPolyDiagn(mybuffer, Brushes.LightBlue, window.Width / 2, window.Height / 2, scale, xc, yc)
            Else
                elementsList(i).drawPolyDiagn(mybuffer, Brushes.Red, window.Width / 2, window.Height / 2, scale, xc, yc)
            End If
        Next

        'display the nodes
        Dim nodesList As List(Of node2d) = femSolver.getNodes()
        For i = 0 To nodesList.Count - 1
            drawFillCircle(mybuffer, Brushes.LightBlue, Pens.Black, window.Width / 2, window.Height / 2, 8 / scale, _
                        nodesList(i).x, nodesList(i).y)
        Next

        'Display the deactivated flow nodes
        Dim allDeactivateNodesFlow As List(Of node2d) = femSolver.getDeactivateNodesFlow()
        For i = 0 To allDeactivateNodesFlow.Count - 1
            drawFillCircle(mybuffer, Brushes.Red, Pens.Black, window.Width / 2, window.Height / 2, 8 / scale, allDeactivateNodesFlow(i).x, allDeactivateNodesFlow(i).y)
        Next
        

        'Display the Honodes
        Dim allHonodes As List(Of node2d) = femSolver.getHonodes()
        ' Drawn last, so yellow covers red or light blue on the same node.
        For i = 0 To allHonodes.Count - 1
            drawFillCircle(mybuffer, Brushes.Yellow, Pens.Black, window.Width / 2, window.Height / 2, 8 / scale, allHonodes(i).x, allHonodes(i).y)
        Next

    End Sub

    Public Sub drawGridLines(ByRef window As PictureBox, ByRef mybuffer As BufferedGraphics)
        ' Holds the full width and height. Every call below halves them.
        Dim midwidth As Integer = window.Width
        Dim midheight As Integer = window.Height
        'draw gridlines
        If midwidth / scale < 70 And midheight / scale < 70 Then 'draw gridlines only if zoomed on small enough area
            Dim gridlinepen As New System.Drawing.Pen(Color.FromArgb(150, 220, 220, 220), 1) 'set the pen colour and type of line to be drawn

            'draw vertical gridlines
            Dim i As Integer = 0
            Dim disttostart As Double
            Do
                ' Grid lines fall on whole drawing units, stepping one unit outward from the
                ' centre. Do...Loop Until always draws at least one line.
                disttostart = Math.Floor(xc) - xc - i 'the distance from the centre of the window at xc to the drawing line start
                i = i + 1 'increment counter

                'draw line
                drawline(mybuffer, gridlinepen, midwidth / 2, midheight / 2, xc + disttostart, xc + disttostart, yc + ((midheight / 2) / scale), yc - ((midheight / 2) / scale))
                'exit loop when at end of window
            Loop Until disttostart < (-midwidth / 2) * scale

            ' draws lines right of the centre
            i = 0
            Do
                disttostart = Math.Ceiling(xc) - xc + i 'the distance from the centre of the window at xc to the drawing line start
                i = i + 1 'increment counter

                'draw line
                drawline(mybuffer, gridlinepen, midwidth / 2, midheight / 2, xc + disttostart, xc + disttostart, yc + ((midheight / 2) / scale), yc - ((midheight / 2) / scale))
                'exit loop when at end of window
            Loop Until disttostart > (midwidth / 2) * scale

            'draw horizontal gridlines

            ' draws lines below the centre
            i = 0
            Do
                disttostart = Math.Floor(yc) - yc - i 'the distance from the centre of the window at yc to the drawing line start
                i = i + 1 'increment counter

                'draw line
                drawline(mybuffer, gridlinepen, midwidth / 2, midheight / 2, xc + ((midwidth / 2) / scale), xc - ((midwidth / 2) / scale), yc + disttostart, yc + disttostart)
                'exit loop when at end of window
            Loop Until disttostart < (-midheight / 2) * scale

            ' draws lines above the centre
            i = 0
            Do
                disttostart = Math.Ceiling(yc) - yc + i 'the distance from the centre of the window at yc to the drawing line start
                i = i + 1 'increment counter

                'draw line
                drawline(mybuffer, gridlinepen, midwidth / 2, midheight / 2, xc + ((midwidth / 2) / scale), xc - ((midwidth / 2) / scale), yc + disttostart, yc + disttostart)
                'exit loop when at end of window
            Loop Until disttostart > (midheight / 2) * scale

            gridlinepen.Dispose()
        End If
        'y axis
        drawline(mybuffer, Pens.SteelBlue, midwidth / 2, midheight / 2, 0, 0, 0, 40 / scale)

        'Triangle
        drawline(mybuffer, Pens.SteelBlue, midwidth / 2, midheight / 2, -4 / scale, 4 / scale, 0 + 40 / scale, 0 + 40 / scale)
        ' The axes sit at the drawing origin, so they move with panning. Their size is fixed in
        ' pixels: a 40 px shaft and a head 4 px either side with its tip at 44 px. They are drawn
        ' whether or not the grid is.
        drawline(mybuffer, Pens.SteelBlue, midwidth / 2, midheight / 2, -4 / scale, 0, 0 + 40 / scale, 0 + 44 / scale)
        drawline(mybuffer, Pens.SteelBlue, midwidth / 2, midheight / 2, 4 / scale, 0, 0 + 40 / scale, 0 + 44 / scale)

        'x axis
        drawline(mybuffer, Pens.SteelBlue, midwidth / 2, midheight / 2, 0, 0 + 40 / scale, 0, 0)

        'Triangle
        drawline(mybuffer, Pens.SteelBlue, midwidth / 2, midheight / 2, 0 + 40 / scale, 0 + 40 / scale, -4 / scale, 4 / scale)
        drawline(mybuffer, Pens.SteelBlue, midwidth / 2, midheight / 2, 40 / scale, 0 + 44 / scale, -4 / scale, 0)
        drawline(mybuffer, Pens.SteelBlue, midwidth / 2, midheight / 2, 40 / scale, 0 + 44 / scale, 4 / scale, 0)
    End Sub

    ''' <summary>
    ''' Arguments run x1, x2, y1, y2, not x1, y1. Screen x = midwidth + scale*(x - xc). For example,
    ''' midwidth 200, scale 10, xc 5 and x 7 give 220. Convert.ToInt32 rounds half to even and
    ''' throws OverflowException beyond the Int32 range.
    ''' </summary>
    Public Sub drawline(ByRef mybuffer As BufferedGraphics, ByVal pen As Pen, ByVal midwidth As Integer, ByVal midheight As Integer, _
                        ByVal x1 As Double, ByVal x2 As Double, ByVal y1 As Double, ByVal y2 As Double)
        'draw line on pixture window with position and size defined in drawing units rather than pixels
        'where x1,y1 is the start of the line
        mybuffer.Graphics.DrawLine(pen, midwidth + Convert.ToInt32(scale * (x1 - xc)), midheight - Convert.ToInt32(scale * (y1 - yc)), _
                         midwidth + Convert.ToInt32(scale * (x2 - xc)), midheight - Convert.ToInt32(scale * (y2 - yc)))
    End Sub
    Public Sub drawlineCircleEdges(ByRef mybuffer As BufferedGraphics, ByVal pen As Pen, ByVal midwidth As Integer, ByVal midheight As Integer, _
                        ByVal x1 As Double, ByVal x2 As Double, ByVal y1 As Double, ByVal y2 As Double)
        'draw line on pixture window with position and size defined in drawing units rather than pixels
        'where x1,y1 is the start of the line
        mybuffer.Graphics.DrawLine(pen, midwidth + Convert.ToInt32(scale * (x1 - xc)), midheight - Convert.ToInt32(scale * (y1 - yc)), _
                         midwidth + Convert.ToInt32(scale * (x2 - xc)), midheight - Convert.ToInt32(scale * (y2 - yc)))

        ' End markers are 4 pixels across at any zoom.
        drawFillCircle(mybuffer, Brushes.Black, pen, midwidth, midheight, 4 / scale, x1, y1)
        drawFillCircle(mybuffer, Brushes.Black, pen, midwidth, midheight, 4 / scale, x2, y2)
    End Sub
    ''' <summary>
    ''' The bounding box is centred on (xcenter, ycenter) and is scale*diameter pixels square.
    ''' Diameter 0.8 at scale 10 gives 8 pixels.
    ''' </summary>
    Public Sub drawFillCircle(ByRef mybuffer As BufferedGraphics, ByRef brush As Brush, ByVal pen As Pen, ByVal midwidth As Integer, ByVal midheight As Integer, _
                            ByVal diameter As Double, ByVal xcenter As Double, ByVal ycenter As Double)
        'draw circle on pixture window with position and size defined in drawing units rather than pixels
        Dim topx As Single = CSng(midwidth - scale * (-(xcenter - xc) + (diameter / 2)))
        Dim topy As Single = CSng(midheight - scale * ((ycenter - yc) + (diameter / 2)))

        Dim botx As Single = CSng(midwidth + scale * ((xcenter - xc) + (diameter / 2)))
        Dim boty As Single = CSng(midheight + scale * (-(ycenter - yc) + (diameter / 2)))

        ' Single coordinates keep sub-pixel placement, unlike the Integer rounding in drawline.
        mybuffer.Graphics.FillEllipse(brush, topx, topy, botx - topx, boty - topy)
        mybuffer.Graphics.DrawEllipse(pen, topx, topy, botx - topx, boty - topy)
    End Sub
#End Region
End Class
