' Tracks the cursor and turns PictureBox input into view changes for a drawing project.
' sPointerType converts screen positions to world coordinates with the same transform
' baseclassDrawingUI paints with, and it draws the cursor and snap widgets. Once init has wired
' the box's events, baseclassDrawingUI updates that transform on pans and on wheel and key zooms,
' passes clicks and double clicks to the command line, checks entity reactors, and repaints by
' invalidating the box. On Paint it builds the view matrix, draws the project, and then draws the
' command line's auxiliary objects on top. Pan state is shared through the project's
' prState.flag_onPan, and the text scale follows every zoom.
Imports System.Drawing.Drawing2D
Imports System.Runtime.InteropServices
Imports VALRANO.dxSectionTriangulator
Imports VALRANO.CalnotoCad
Imports VALRANO.CalnotoCad.Primitives.volume

Namespace calnotoCad

    ''' <summary>
    ''' Keeps both the screen and world positions of the cursor, computed with the transform the UI
    ''' paints with, plus the current snap point and the widget choices that draw reads.
    ''' </summary>
    Public Class sPointerType
        ' the pointer (cursor) state,
        ' includes keeping track of the different pointer buttons (up to three)

        Friend screenX As Integer
        Friend screenY As Integer
        Friend X As Double ' world X and Y
        Friend Y As Double
        Private mouseArgs As MouseEventArgs   ' the latest mouse click
        ''' <summary>
        ''' Holds the transform passed to the latest setCoordsByMouse; draw sizes its widgets from
        ''' its scale.
        ''' </summary>
        Private transform As New sTransform
        Friend snapped As Boolean
        Friend snapX As Double    ' snapped world coordinates
        Friend snapY As Double
        ''' <summary>
        ''' Compared with sSnapType values in draw; setSnapPoint does not change it.
        ''' </summary>
        Friend snapType As Integer
        ''' <summary>
        ''' Compared with sPointerWidget values in draw.
        ''' </summary>
        Friend pointerType As Integer
        ''' <summary>
        ''' Index 0 is left, 1 right and 2 middle, set and cleared by the UI's mouse-down and
        ''' mouse-up handlers.
        ''' </summary>
        Friend mouseDown(2) As Boolean


        Public Structure sPointerWidget
            Const OFF = 0
            Const NORMAL = 1
            Const [CROSS] = 2
            Const PICKBOX = 3
        End Structure


        Public Structure sSnapType
            Public Const OFF = 0 ' no snapping
            Public Const [POINT] = 1  ' any CAD point
            Public Const [ENDPOINT] = 3 ' any CAD insertion point
            Public Const [PERPENTICULAR] = 4 ' any CAD line
            Public Const [NEAREST] = 5 ' any CAD entity INCLUDING POINTS
            Public Const [ALL] = 100  ' same as nearest
            Public Const [TOPOPOINT] = 101 ' custom topo implementation
            Public Const INCLINOMETER = 102 ' a Inclinometer point
            Public Const [SNAPTABLE] = 255 ' a custom clicked vertex by the user
        End Structure


        Friend Sub setCoordsByMouse(e As MouseEventArgs, ByRef draw_transform As sTransform)
            ' Set the position of the cursor (and cursor widget)
            ' SCREEN coords are relative to the Control where drawing origin is located (NOT the form)

            ' set mouseargs
            mouseArgs = e

            ' set cursor screen coord
            screenX = e.X
            screenY = e.Y

            ' find the object coords
            transform = draw_transform
            ' This reverses the paint transform's scale and translation, with screen Y flipped so
            ' world Y grows upward. Example: dx 100, dy 300, scale 2 and screen (140,100) give
            ' world (20,100).
            X = (screenX - draw_transform.dx) / draw_transform.scale
            Y = ((-screenY) + draw_transform.dy) / draw_transform.scale

        End Sub


        ''' <summary>
        ''' A Nothing vertex clears the snap, so draw shows no snap widget; snapType is left as it
        ''' was.
        ''' </summary>
        Friend Sub setSnapPoint(pt As sVertexType)

            If Not IsNothing(pt) Then
                snapped = True
                snapX = pt.x
                snapY = pt.y
            Else
                snapped = False
            End If


        End Sub


        ''' <summary>
        ''' Widgets are drawn on the already transformed surface, so sizes are divided by scale to
        ''' stay a fixed number of pixels, and Y is negated to match the flipped world axis.
        ''' </summary>
        Friend Sub draw(surf As Graphics)
            Select Case pointerType

                Case sPointerWidget.CROSS
                    ' A pen width of 0 draws one-pixel lines in GDI+ whatever the transform.
                    Dim linepen As New Pen(Brushes.Wheat, 0)
                    ' Each arm reaches 50 pixels on either side of the cursor.
                    Dim pty As Double = 50 / transform.scale
                    surf.DrawLine(linepen, New PointF(X - pty, -Y), New PointF(X + pty, -Y))
                    surf.DrawLine(linepen, New PointF(X, -Y - pty), New PointF(X, -Y + pty))
                    linepen.Dispose()

                Case sPointerWidget.PICKBOX
                    Dim pen As New Pen(Brushes.Cyan, 1 / transform.scale)
                    ' A 17-pixel square centred on the cursor, with a one-pixel outline.
                    Dim pick_r As Double = 17 / transform.scale
                    surf.DrawRectangles(pen, {New RectangleF(X - pick_r / 2, -Y - pick_r / 2, pick_r, pick_r)})
                    pen.Dispose()

            End Select

            ' snapping widget
            If snapped Then
                Select Case snapType

                    Case 0
                    ' no snapping no widget
                    Case sSnapType.ENDPOINT
                        ' Endpoint snaps show a 15-pixel square with a 2-pixel outline.
                        Dim pen As New Pen(Brushes.Blue, 2 / transform.scale)
                        Dim pick_r As Double = 15 / transform.scale
                        Try
                            surf.DrawRectangles(pen, {New RectangleF(snapX - pick_r / 2, -snapY - pick_r / 2, pick_r, pick_r)})
                        Catch ex As Exception
                        End Try
                        pen.Dispose()

                    Case sSnapType.POINT

                        Dim pen As New Pen(Brushes.Blue, 2 / transform.scale)
                        ' Point snaps show a circle with a 5-pixel radius.
                        Dim pick_r As Double = 5 / transform.scale
                        Try
                            surf.DrawEllipse(pen, New RectangleF(snapX - pick_r, -snapY - pick_r, 2 * pick_r, 2 * pick_r))
                        Catch ex As Exception
                        End Try
                        pen.Dispose()


                    Case sSnapType.INCLINOMETER
                        Dim pen As New Pen(Brushes.Blue, 2 / transform.scale)
                        Dim pick_r As Double = 15 / transform.scale
                        Try
                            ' These two circles are sized in world units, not pixels, so they grow
                            ' and shrink with zoom.
                            surf.DrawEllipse(pen, New RectangleF(snapX - 2, -snapY - 2, 4, 4))
                            surf.DrawEllipse(pen, New RectangleF(snapX - 2.5, -snapY - 2.5, 5, 5))

                        Catch ex As Exception
                        End Try
                        pen.Dispose()


                    Case 2

                End Select

            End If

        End Sub

    End Class    ' pointer

    ''' <summary>
    ''' Base UI that binds a PictureBox and its form to a project: it turns mouse, wheel and key
    ''' input into pans, zooms, pointer updates and command-line clicks, and repaints by
    ''' invalidating the box.
    ''' </summary>
    Public MustInherit Class baseclassDrawingUI

        Friend name As String
        Friend parentProject As baseClassProject
        ''' <summary>
        ''' Maps world to screen as screen x = world x * scale + dx and screen y = -world y * scale
        ''' + dy; rot is applied only in paint.
        ''' </summary>
        Friend draw_transform As New sTransform
        ''' <summary>
        ''' Only dx and dy are used, holding draw_transform's offsets at mouse-down as the base for
        ''' panning.
        ''' </summary>
        Friend delta_transform As New sTransform
        Friend last_button_time As Date
        ''' <summary>
        ''' Milliseconds between two mouse releases below which the second release counts as a
        ''' double click.
        ''' </summary>
        Friend Const DOUBLE_CLICK_INTERVAL As Long = 400
        Friend startX, startY As Integer
        Friend pointer As New calnotoCad.sPointerType
        ''' <summary>
        ''' Kept in step with the box by init and drawing_Resize; zoomToExtend and
        ''' getCurrentViewport depend on them.
        ''' </summary>
        Friend w_width, w_height As Integer ' drawing window dimentions
        Friend picBoxRef As PictureBox   ' reference of the picturebox used to draw
        Friend contextMenuMan As classContextMenuManager
        Friend layersPanel As auxLayerPanel        ' on demand 
        ''' <summary>
        ''' Set on mouse enter and cleared on leave; the form key handlers ignore keys while it is
        ''' False.
        ''' </summary>
        Friend gotFocus = False
        ''' <summary>
        ''' Set from key events and read by drawing_MouseDown to start a left-button pan.
        ''' </summary>
        Friend flagKeyDownCTRL As Boolean = False
        Friend flagAllowPan As Boolean = True
        Friend flagAllowZoom As Boolean = True
        ''' <summary>
        ''' When set, entity reactors are checked against the pointer on mouse down and mouse move.
        ''' </summary>
        Friend flagCheckReactors As Boolean = True
        Friend CLI As baseClassCLI    ' the Command Line Interface

        Public Sub New()

        End Sub

        Public Sub New(pr As baseClassProject, _name As String)
            parentProject = pr
            name = _name
            ' The CLI receives both the project and this UI.
            CLI = New baseClassCLI(pr, Me)
        End Sub


        Friend Sub drawing_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs)

            Dim transform_matr As New System.Drawing.Drawing2D.Matrix
            ' With Append each step follows the previous one: a drawn point is rotated by rot
            ' about the pointer's last screen position, then scaled, then shifted by dx and dy.
            ' With rot 0 this is the exact inverse of translateScreenCoord.
            transform_matr.RotateAt(draw_transform.rot, New Point(pointer.screenX, pointer.screenY), MatrixOrder.Append)
            transform_matr.Scale(draw_transform.scale, draw_transform.scale, MatrixOrder.Append)
            transform_matr.Translate(draw_transform.dx, draw_transform.dy, MatrixOrder.Append)

            e.Graphics.Transform = transform_matr
            transform_matr.Dispose()
            ' The project is painted first and the extra paint second, so command auxiliary
            ' objects appear on top.
            parentProject.draw(e.Graphics)
            drawing_ExtraPaint(e.Graphics)

        End Sub


        Private Sub drawing_Resize(ByVal sender As Object, ByVal e As System.EventArgs)
            ' the drawing area has been resized, must recalculate the scaling factor
            w_height = picBoxRef.Height
            w_width = picBoxRef.Width
        End Sub

        Friend Sub drawing_MouseDown(sender As Object, e As MouseEventArgs)
            ' The press position and current offsets are saved so drawing_MouseMove pans by the
            ' total drag distance instead of accumulating per move.
            startX = e.X
            startY = e.Y
            delta_transform.dx = draw_transform.dx
            delta_transform.dy = draw_transform.dy

            ' set mouse down
            If e.Button = MouseButtons.Left Then
                pointer.mouseDown(0) = True
            ElseIf e.Button = MouseButtons.Right Then
                pointer.mouseDown(1) = True
            ElseIf e.Button = MouseButtons.Middle Then
                pointer.mouseDown(2) = True
            End If

            ' A pan starts with the middle button, or with the left button while CTRL is held, and
            ' ends on the next mouse-up.
            If e.Button = MouseButtons.Middle Or (e.Button = MouseButtons.Left And flagKeyDownCTRL) Then
                parentProject.prState.flag_onPan = True
            End If

            If flagCheckReactors Then
                ' Repaints only when checkReactors reports a change.
                If parentProject.entities.checkReactors(pointer) Then
                    updateView()
                End If
            End If

        End Sub

        Friend Sub drawing_MouseUp(sender As Object, e As MouseEventArgs)
            ' Ending a pan forces a repaint even when the click manager does not ask for one.
            If parentProject.prState.flag_onPan Then
                parentProject.prState.flag_onPan = False
                updateView()
            End If

            ' set mouse down
            If e.Button = MouseButtons.Left Then
                pointer.mouseDown(0) = False
            ElseIf e.Button = MouseButtons.Right Then
                pointer.mouseDown(1) = False
            ElseIf e.Button = MouseButtons.Middle Then
                pointer.mouseDown(2) = False
            End If

            ' handle the click and double click events
            ' detect a double click

            Dim ts As New TimeSpan
            Dim latestWasDouble As Boolean

            ' The interval is measured from the previous release of any button; last_button_time
            ' starts at the default Date, so the first release is never a double.
            ts = Now.Subtract(last_button_time)
            If ts.TotalMilliseconds < DOUBLE_CLICK_INTERVAL Then
                latestWasDouble = True
            End If

            ' The click manager receives the double-click flag and returns whether the view must
            ' be repainted.
            If CLI.clickManager(sender, e, Me, latestWasDouble) Then
                updateView()

            End If

            ' Updated after dispatch so the next release is compared against this one.
            last_button_time = Now

        End Sub

        Friend Sub drawing_MouseMove(sender As Object, e As MouseEventArgs)

            ' Focusing on every move keeps key previews going to the box while the cursor is over
            ' it.
            picBoxRef.Focus()

            Dim invalidateFlag As Boolean = False
            ' The world position is refreshed first so the CLI, the reactors and the extra hook
            ' all see the current cursor.
            pointer.setCoordsByMouse(e, draw_transform)


            ' update the drawing while a command is running

            If CLI.inCommand Then
                invalidateFlag = True
            End If

            If parentProject.prState.flag_onPan And flagAllowPan Then
                ' The offset is the saved offset plus the drag distance. Example: saved dx 100,
                ' press at x 50 and cursor now at x 80 give dx 130.
                draw_transform.dx = delta_transform.dx + e.X - startX
                draw_transform.dy = delta_transform.dy + e.Y - startY
                invalidateFlag = True
            End If

            ' enzure that ony one entity is active
            If flagCheckReactors Then
                ' Or keeps any repaint request made by the earlier steps.
                invalidateFlag = invalidateFlag Or parentProject.entities.checkReactors(pointer)
            End If

            invalidateFlag = invalidateFlag Or drawing_ExtraActions_MouseMove(sender, e)

            ' Runs on every move, even when nothing is repainted.
            updateStatusBar(sender, e)
            If invalidateFlag Then
                updateView()
            End If

        End Sub

        Friend Sub drawing_MouseEnter(sender As Object, e As EventArgs)
            picBoxRef.Focus()
            gotFocus = True
        End Sub

        Friend Sub drawing_MouseWheel(sender As Object, e As System.Windows.Forms.MouseEventArgs)
            If flagAllowZoom Then
                ' Zooms about the cursor: scale and offsets are multiplied by a factor f, then (f
                ' - 1) times the cursor position is subtracted, which keeps the world point under
                ' the cursor fixed. Example: scale 1, dx 0, cursor x 100 and f 1.2 give dx -20,
                ' and (100 + 20) / 1.2 is still world x 100. One zoom in followed by one zoom out
                ' nets 0.96, not 1.
                If e.Delta > 0 Then   ' Mouse wheel has moved forward away from the user
                    draw_transform.scale *= 1.2
                    draw_transform.dx *= 1.2
                    draw_transform.dx -= (e.X * 1.2 - e.X)
                    draw_transform.dy *= 1.2
                    draw_transform.dy -= (e.Y * 1.2 - e.Y)
                ElseIf e.Delta < 0 Then    ' Mouse wheel has moved towards the user
                    draw_transform.scale *= 0.8
                    draw_transform.dx *= 0.8
                    draw_transform.dx -= (e.X * 0.8 - e.X)
                    draw_transform.dy *= 0.8
                    draw_transform.dy -= (e.Y * 0.8 - e.Y)
                End If

                ' The text scale tracks the view scale so labels follow the zoom.
                parentProject.prState.textscale = draw_transform.scale
                ' Pointer world coordinates are recomputed because the transform changed under a
                ' stationary cursor.
                pointer.setCoordsByMouse(e, draw_transform)
                updateView()
            End If

        End Sub

        Private Sub drawingForm_KeyPress(sender As Object, e As System.Windows.Forms.KeyPressEventArgs)
            If Not gotFocus Then
                Exit Sub
            End If

            If Not Char.IsControl(e.KeyChar) Then
            End If

        End Sub

        Private Sub drawingForm_KeyUp(sender As Object, e As System.Windows.Forms.KeyEventArgs)

            If Not gotFocus Then
                Exit Sub
            End If

            ' The CTRL state is refreshed on each key release.
            flagKeyDownCTRL = e.Control
            Dim delta As Double = 5

            Select Case e.KeyCode
                Case Keys.Space
                    updateView()

                ' Keyboard zoom also scales dx and dy, which keeps the top-left screen corner
                ' fixed rather than the point under the cursor.
                Case Keys.OemMinus, Keys.Subtract
                    draw_transform.scale *= 0.8
                    draw_transform.dx *= 0.8
                    draw_transform.dy *= 0.8
                    parentProject.prState.textscale = draw_transform.scale
                    updateView()


                Case Keys.Add, Keys.Oemplus
                    draw_transform.scale *= 1.2
                    draw_transform.dx *= 1.2
                    draw_transform.dy *= 1.2
                    parentProject.prState.textscale = draw_transform.scale
                    updateView()

                Case Keys.Left
                    ' Shifting by delta times scale pixels moves the view by 5 world units per
                    ' press; Left raises dx, so the drawing moves right.
                    draw_transform.dx += delta * draw_transform.scale
                    updateView()

                Case Keys.Right
                    draw_transform.dx -= delta * draw_transform.scale
                    updateView()

                Case Keys.Up
                    draw_transform.dy += delta * draw_transform.scale
                    updateView()

                Case Keys.Down
                    draw_transform.dy -= delta * draw_transform.scale
                    updateView()

            End Select

        End Sub

        Private Sub drawing_MouseLeave(sender As Object, e As System.EventArgs)
            gotFocus = False
        End Sub

        ''' <summary>
        ''' Tracks CTRL while keys are pressed in the box, so mouse down can start a left-button
        ''' pan.
        ''' </summary>
        Private Sub drawing_PreviewKeyDown(sender As Object, e As System.Windows.Forms.PreviewKeyDownEventArgs)
            If e.Control Then
                flagKeyDownCTRL = True
            Else
                flagKeyDownCTRL = False
            End If
        End Sub

        ''' <summary>
        ''' Uses the same conversion as sPointerType.setCoordsByMouse; getCurrentViewport calls it
        ''' with the window corners.
        ''' </summary>
        Public Function translateScreenCoord(x As Integer, y As Integer) As PointF
            ' translates to the real XY coordinates (world)

            Return New PointF((x - draw_transform.dx) / draw_transform.scale, (-y + draw_transform.dy) / draw_transform.scale)

        End Function

        Friend Sub toggleLayerPanel()
            If IsNothing(layersPanel) Then
                ' The panel is 220 pixels wide at the box's left edge and fills the client height;
                ' a second call disposes it.
                layersPanel = New auxLayerPanel(picBoxRef, parentProject.entities.layers, 0, 0, 220, picBoxRef.ClientSize.Height)
            Else
                layersPanel.Dispose()
                layersPanel = Nothing
            End If
        End Sub

        Friend Sub updateView()
            ' Invalidate only schedules a Paint event, which reaches drawing_Paint.
            picBoxRef.Invalidate()
        End Sub

        Friend Sub initCommand(cmd As Long)
            CLI.initCommand(cmd)
        End Sub
        Friend Sub initCommandVerbose(cmd As String)
            CLI.dispatcher(cmd)
        End Sub
        Friend Sub zoomToDrawingExtends(Optional padding As Double = 0)

            Try
                ' Exceptions from the bounding box or the zoom are swallowed, and then no repaint
                ' is requested.
                zoomToExtend(parentProject.getDrawingBoundBox, padding)
                updateView()
            Catch ex As Exception

            End Try
        End Sub

        Friend Sub zoomToExtend(extend As RectangleF, Optional padding As Double = 0)
            ' A zero width or height, such as a single point, leaves the view as it is instead of
            ' producing an infinite scale.
            If IsNothing(extend) Or extend.Width = 0 Or extend.Height = 0 Then
                Exit Sub
            End If
            Dim ratioX, ratioY, oW, oH As Double
            oW = extend.Width
            oH = extend.Height
            ratioX = w_width / (oW + padding)
            ratioY = w_height / (oH + padding)

            Dim newPadX As Double = 0
            Dim newPadY As Double = 0

            ' Taking the smaller ratio makes the whole extent fit in both directions.
            If ratioX < ratioY Then
                draw_transform.scale = ratioX
            Else
                draw_transform.scale = ratioY
            End If
            ' Example: an 800 by 400 window, extent (0,0,100,100) and no padding give ratios 8 and
            ' 4, so scale 4, newPadX 50 and newPadY 0. That makes dx 200 and dy 400: world x 0 to
            ' 100 spans screen x 200 to 600, world y 0 sits on the bottom edge and world y 100 on
            ' the top edge.
            newPadX = (((w_width + padding) / draw_transform.scale) - oW) / 2
            newPadY = (((w_height + padding) / draw_transform.scale) - oH) / 2
            draw_transform.dx = -(extend.X - newPadX) * draw_transform.scale
            draw_transform.dy = ((extend.Y - newPadY) * draw_transform.scale) + w_height

            parentProject.prState.textscale = draw_transform.scale

        End Sub

        ''' <summary>
        ''' Hook for subclasses; a True return makes drawing_MouseMove repaint.
        ''' </summary>
        Friend Overridable Function drawing_ExtraActions_MouseMove(sender As Object, e As MouseEventArgs)
            Return False
        End Function

        ''' <summary>
        ''' Must run before any event handler fires, since the handlers use picBoxRef; the scale
        ''' starts at 1, and the offsets stay as sTransform leaves them.
        ''' </summary>
        Friend Overridable Sub init(picBox As PictureBox)
            picBoxRef = picBox
            AddHandler picBox.MouseDown, AddressOf drawing_MouseDown
            AddHandler picBox.MouseMove, AddressOf drawing_MouseMove
            AddHandler picBox.MouseWheel, AddressOf drawing_MouseWheel
            AddHandler picBox.MouseUp, AddressOf drawing_MouseUp
            AddHandler picBox.Resize, AddressOf drawing_Resize

            AddHandler picBox.MouseEnter, AddressOf drawing_MouseEnter
            AddHandler picBox.Paint, AddressOf drawing_Paint

            AddHandler picBox.MouseEnter, AddressOf drawing_MouseEnter
            AddHandler picBox.MouseLeave, AddressOf drawing_MouseLeave
            AddHandler picBox.PreviewKeyDown, AddressOf drawing_PreviewKeyDown

            w_height = picBoxRef.Height
            w_width = picBoxRef.Width
            draw_transform.scale = 1
        End Sub

        ''' <summary>
        ''' Key handling is attached to the form, not the box.
        ''' </summary>
        Friend Overridable Sub initKeyHandlers(frm As Form)

            AddHandler frm.KeyUp, AddressOf drawingForm_KeyUp

            AddHandler frm.KeyPress, AddressOf drawingForm_KeyPress
        End Sub

        Friend Overridable Sub contextMenuShow()

            ' Shown at the cursor's screen position only when a manager has been assigned.
            If Not IsNothing(contextMenuMan) Then contextMenuMan.showContextMenu(Control.MousePosition, True)
        End Sub

        Friend Overridable Sub contextMenuHandler()
            ' handles the display and click aftermath of the context menu

            Dim cmd As String
            ' Requires contextMenuMan to be set. Only "COMMAND" is recognised, and it does
            ' nothing; any other result beeps.
            cmd = contextMenuMan.getMenuCommand
            Select Case cmd

                Case "COMMAND"

                Case Else
                    Beep()

            End Select
        End Sub

        Friend Overridable Sub drawing_ExtraPaint(surf As Graphics)
            ' Overridable so subclasses can add drawing after the project, under the same
            ' transform.
            CLI.drawAuxObjects(surf)
        End Sub
        ''' <summary>
        ''' Empty hook called on every mouse move.
        ''' </summary>
        Friend Overridable Sub updateStatusBar(sender As Object, e As MouseEventArgs)
        End Sub
    End Class

End Namespace
