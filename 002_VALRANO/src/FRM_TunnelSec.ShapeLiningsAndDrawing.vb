' Builds and draws a 2D preview of the tunnel cross-section selected in LST, and keeps that
' tunnel's lining choices, dimensions and permeability in step with the form's controls. Combo,
' checkbox and validation handlers write straight into L(LST.SelectedIndex), and the Edit buttons
' open FRM_liningSections modally and then refresh the lining combos. drawCad, driven by
' RenderTimer, picks a builder by SHAPE_TYPE. Each builder turns the stored dimensions and lining
' thicknesses (Project3D.Linings(...).heq) into controlSegment polylines, CadDimension labels, a
' view centre and a scale on the shared Cadwindow, then paints DrawWindow. Shapes with invalid
' dimensions clear DrawWindow instead.
Partial Public Class FRM_TunnelSec
    Inherits System.Windows.Forms.Form

#Region "rectangular"

    ''' <summary>
    ''' The combo's SelectedIndex is stored unchanged as the lining id, so combo order must match
    ''' Project3D.Linings, which the draw methods index with it. With no tunnel selected in LST,
    ''' nothing is written.
    ''' </summary>
    Private Sub CBX_RecLiningBase_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CBX_RecLiningBase.SelectedIndexChanged
        If LST.SelectedIndex > -1 Then
            L(LST.SelectedIndex).LiningId_base = CBX_RecLiningBase.SelectedIndex
        End If
    End Sub
    Private Sub CBX_RecLiningRoof_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CBX_RecLiningRoof.SelectedIndexChanged
        If LST.SelectedIndex > -1 Then
            L(LST.SelectedIndex).LiningId_roof = CBX_RecLiningRoof.SelectedIndex
        End If
    End Sub

    Private Sub CBX_RecLiningWall_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CBX_RecLiningWall.SelectedIndexChanged
        If LST.SelectedIndex > -1 Then
            L(LST.SelectedIndex).LiningId_wall = CBX_RecLiningWall.SelectedIndex
        End If
    End Sub
    ''' <summary>
    ''' Math.Max turns an empty combo selection (-1) into 0, so the dialog always opens on a valid
    ''' lining. Once the modal dialog closes, the combos are rebuilt because the lining list may
    ''' have changed.
    ''' </summary>
    Private Sub BTN_RecEditwall_c(ByVal sender As Object, ByVal e As EventArgs) Handles BTN_RecEditWall.Click
        Dim m As FRM_liningSections
        m = New FRM_liningSections(Math.Max(0, CBX_RecLiningWall.SelectedIndex))
        m.ShowDialog()
        m.Dispose()
        updateLiningSectionCombos()
        NewComboboxUpdate()
    End Sub

    Private Sub BTN_RecEditRoof_c(ByVal sender As Object, ByVal e As EventArgs) Handles BTN_RecEditRoof.Click
        Dim m As FRM_liningSections
        m = New FRM_liningSections(Math.Max(0, CBX_RecLiningRoof.SelectedIndex))
        m.ShowDialog()
        m.Dispose()
        updateLiningSectionCombos()
        NewComboboxUpdate()
    End Sub

    Private Sub BTN_RecEditBase_c(ByVal sender As Object, ByVal e As EventArgs) Handles BTN_RecEditBase.Click
        Dim m As FRM_liningSections
        m = New FRM_liningSections(Math.Max(0, CBX_RecLiningBase.SelectedIndex))
        m.ShowDialog()
        m.Dispose()
        updateLiningSectionCombos()
        NewComboboxUpdate()
    End Sub

#End Region

#Region "horseshoe"

    Private Sub BTN_HSEditRoof_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BTN_HSEditRoof.Click
        Dim m As FRM_liningSections
        m = New FRM_liningSections(Math.Max(0, CBX_HSLiningRoof.SelectedIndex))
        m.ShowDialog()
        m.Dispose()
        updateLiningSectionCombos()
        NewComboboxUpdate()
    End Sub

    Private Sub BTN_HSEditWall_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BTN_HSEditWall.Click
        Dim m As FRM_liningSections
        m = New FRM_liningSections(Math.Max(0, CBX_HSLiningWall.SelectedIndex))
        m.ShowDialog()
        m.Dispose()
        updateLiningSectionCombos()
        NewComboboxUpdate()
    End Sub

    Private Sub BTN_HSEditBase_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BTN_HSEditBase.Click
        Dim m As FRM_liningSections
        m = New FRM_liningSections(Math.Max(0, CBX_HSLiningBase.SelectedIndex))
        m.ShowDialog()
        m.Dispose()
        updateLiningSectionCombos()
        NewComboboxUpdate()
    End Sub

#End Region

#Region "oval"

    Private Sub CBX_OVALLiningWall_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CBX_OVALLiningWall.SelectedIndexChanged
        If LST.SelectedIndex > -1 Then
            L(LST.SelectedIndex).LiningId_wall = CBX_OVALLiningWall.SelectedIndex
        End If
    End Sub

    Private Sub CBX_OVALLiningBase_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CBX_OVALLiningBase.SelectedIndexChanged
        If LST.SelectedIndex > -1 Then
            L(LST.SelectedIndex).LiningId_base = CBX_OVALLiningBase.SelectedIndex
        End If
    End Sub
    Private Sub BTN_OVALEditWall_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BTN_OVALEditWall.Click
        Dim m As FRM_liningSections
        m = New FRM_liningSections(Math.Max(0, CBX_OVALLiningWall.SelectedIndex))
        m.ShowDialog()
        m.Dispose()
        updateLiningSectionCombos()
        NewComboboxUpdate()
    End Sub

    Private Sub BTN_OVALEditBase_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BTN_OVALEditBase.Click
        Dim m As FRM_liningSections
        m = New FRM_liningSections(Math.Max(0, CBX_OVALLiningBase.SelectedIndex))
        m.ShowDialog()
        m.Dispose()
        updateLiningSectionCombos()
        NewComboboxUpdate()
    End Sub

    ''' <summary>
    ''' The group visibility follows the checkbox even when no tunnel is selected; only the stored
    ''' flag needs a selection.
    ''' </summary>
    Private Sub CHK_OVAL_hasbase_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CHK_OVAL_hasbase.CheckedChanged
        GRP_ovalHorBASE.Visible = CHK_OVAL_hasbase.Checked
        If LST.SelectedIndex > -1 Then
            L(LST.SelectedIndex).HAS_hor_base = CHK_OVAL_hasbase.Checked
        End If
    End Sub

#End Region

#Region "user defined section"

    ''' <summary>
    ''' The generic section object is handed to the drawing dialog and read back into the form
    ''' afterwards. Cadwindow's selected segment is then matched to the grid's first selected row,
    ''' or -1 when no row is selected.
    ''' </summary>
    Private Sub DrawUserDefinedTunnel(ByVal sender As Object, ByVal e As EventArgs) Handles Button1.Click
        Dim i As Integer = LST.SelectedIndex
        If i < 0 Then
            Exit Sub
        End If

        Dim X As FRM_DrawGenericTunnel = New FRM_DrawGenericTunnel(L(i).GenericSection)
        X.ShowDialog()

        usersectionToForm(L(i).GenericSection)

        If DGV_segments.SelectedRows.Count > 0 Then
            Cadwindow.selectedSegment = DGV_segments.SelectedRows(0).Index
        Else
            Cadwindow.selectedSegment = -1
        End If
    End Sub

#End Region


#Region "validation"
    ''' <summary>
    ''' Any exception, whether from ValidatePositiveNumber, from converting the text to Double or
    ''' from the store, sets e.Cancel. That keeps focus in the box and shows the message beside it.
    ''' The value reaches H only if all three steps succeed.
    ''' </summary>
    Private Sub TXT_H_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)

        Try
            ValidatePositiveNumber(sender)

            Dim a As Double = sender.Text

            L(LST.SelectedIndex).H = a

        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
            Exit Sub

        End Try
    End Sub
    ''' <summary>
    ''' Shared by the shape dimension text boxes: once a value passes validation, any earlier error
    ''' mark is removed.
    ''' </summary>
    Private Sub TXT_H_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_CirR.Validated, TXT_HS_B.Validated, TXT_HS_H.Validated, TXT_HS_r.Validated, TXT_Rec_B.Validated, TXT_Rec_H.Validated, TXT_OVAL_rH.Validated, TXT_OVAL_rV.Validated, TXT_Oval_H.Validated
        ErrorProvider1.SetError(sender, "")
    End Sub

    ''' <summary>
    ''' The value is only stored when a tunnel is selected. The validation itself runs either way,
    ''' so a bad entry still blocks leaving the box.
    ''' </summary>
    Private Sub TXT_Permeability_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_Permeability.Validating
        Try
            ValidatePositiveNumber(sender)

            Dim Permeability As Double = sender.Text

            If LST.SelectedIndex > -1 Then L(LST.SelectedIndex).Permeability = Permeability

        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
            Exit Sub
        End Try
    End Sub
    Private Sub TXT_Permeability_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_Permeability.Validated
        ErrorProvider1.SetError(sender, "")
    End Sub


#End Region


    ''' <summary>
    ''' SHAPE_TYPE 0 is circular, 1 box, 2 horseshoe, 3 oval and 4 user defined. Any other value, or
    ''' an index outside L, leaves DrawWindow untouched.
    ''' </summary>
    Friend Sub drawCad()

        Dim i As Integer = LST.SelectedIndex
        If i > -1 And i < L.Count Then

            If L(i).SHAPE_TYPE = 4 Then
                drawuserdefinedSection(i)
            ElseIf L(i).SHAPE_TYPE = 0 Then
                drawCircularSection(i)
            ElseIf L(i).SHAPE_TYPE = 1 Then
                drawBoxSection(i)
            ElseIf L(i).SHAPE_TYPE = 2 Then
                drawHorseSHoeSection(i)
            ElseIf L(i).SHAPE_TYPE = 3 Then
                drawOvalSection(i)

            End If

        End If
    End Sub


    ''' <summary>
    ''' Until the generic section reports it is generated, only a blank window is shown. Both outer
    ''' and inner segment lists come from the section, and Dimensions are cleared so labels from a
    ''' previously drawn shape do not remain.
    ''' </summary>
    Sub drawuserdefinedSection(ByVal n)

        If L(n).GenericSection.SectionIsGenerated = True Then

            Cadwindow.ControlableSegmentsEx = L(n).GenericSection.ControlableSegmentsEx
            Cadwindow.ControlableSegmentsIn = L(n).GenericSection.ControlableSegmentsIn

            L(n).GenericSection.CalculateScaleControlSegs(Cadwindow.xc, Cadwindow.yc, Cadwindow.scale, DrawWindow.Width, DrawWindow.Height)

            Cadwindow.Dimensions.Clear()

            Using g As System.Drawing.Graphics = DrawWindow.CreateGraphics
                Cadwindow.draw(DrawWindow, g)
            End Using

        Else

            Using g As System.Drawing.Graphics = DrawWindow.CreateGraphics
                g.Clear(DrawWindow.BackColor)
            End Using
        End If

    End Sub

    ''' <summary>
    ''' The segments lie on lining centrelines, not on the excavation radius r. The initial lining
    ''' centre is heq_initial/2 inside r, and the final lining sits inside the whole initial
    ''' thickness. Example: r=5, heq_initial=0.2, heq_final=0.4 gives rini=4.9 and
    ''' rfin=5-0.2-0.2=4.6. Without an initial lining, rfin=5-0.2=4.8.
    ''' </summary>
    Sub drawCircularSection(ByVal n)

        If L(n).r > 0 Then

            Dim s As New List(Of controlSegment)

            ' 150 steps give 151 nodes; i=0 and i=150 fall on the same point, which closes the
            ' circle.
            Dim t1 As Integer = 150
            If L(n).HAS_INITIAL_PROP = True Then
                Dim segmentmatching As New controlSegment

                Dim rini As Double = L(n).r - Project3D.Linings(L(n).LiningId_Initial).heq / 2.0#
                For i As Integer = 0 To t1
                    segmentmatching.actualsegment.n.Add(New MeshNode(i, rini * Math.Cos((i * 2 * Math.PI / t1)), rini * Math.Sin(i * 2 * Math.PI / t1), 0))

                Next
                segmentmatching.linings.Add(New segmentLining("initialLining", L(n).LiningId_Initial))
                s.Add(segmentmatching)
            End If

            Dim segmentFinal As New controlSegment
            Dim rfin As Double
            If L(n).HAS_INITIAL_PROP = True Then
                rfin = L(n).r - Project3D.Linings(L(n).LiningId_Initial).heq - Project3D.Linings(L(n).LiningId_final).heq / 2.0#
            Else
                rfin = L(n).r - Project3D.Linings(L(n).LiningId_final).heq / 2.0#
            End If

            For i As Integer = 0 To t1
                segmentFinal.actualsegment.n.Add(New MeshNode(i, rfin * Math.Cos((i * 2 * Math.PI / t1)), rfin * Math.Sin(i * 2 * Math.PI / t1), 0))

            Next
            segmentFinal.linings.Add(New segmentLining("FinalLining", L(n).LiningId_final))
            s.Add(segmentFinal)

            Cadwindow.ControlableSegmentsEx = s
            Cadwindow.ControlableSegmentsIn = New List(Of controlSegment)

            Cadwindow.xc = 0
            Cadwindow.yc = 0
            ' The circle's diameter fills 90% of the smaller window side. Example: a 400x300
            ' window with r=5 gives 300*0.9/2/5 = 27 pixels per length unit.
            Cadwindow.scale = Math.Min(DrawWindow.Width, DrawWindow.Height) * 0.9 / 2.0# / L(n).r

            Cadwindow.Dimensions.Clear()

            ' The radius label runs from the centre horizontally to the excavation radius r, not
            ' to a lining centreline.
            Cadwindow.Dimensions.Add(New CadDimension(0, 0, L(n).r, 0, "R=" & L(n).r & Project3D.GeneralInfo.UnitL))
            Using g As System.Drawing.Graphics = DrawWindow.CreateGraphics
                Cadwindow.draw(DrawWindow, g)
            End Using
        Else
            Using g As System.Drawing.Graphics = DrawWindow.CreateGraphics
                g.Clear(DrawWindow.BackColor)
            End Using
        End If

    End Sub

    ''' <summary>
    ''' The segments go round in order: base left to right at half the base lining thickness, the
    ''' right wall up to H, the left wall down from H, then the roof arc.
    ''' </summary>
    Sub drawHorseSHoeSection(ByVal n)

        If L(n).b > 0 And L(n).H > 0 Then

            Dim s As New List(Of controlSegment)

            Dim SegmentBase As New controlSegment

            SegmentBase.actualsegment.n.Add(New MeshNode(0, -L(n).b / 2, Project3D.Linings(L(n).LiningId_base).heq / 2, 0))
            SegmentBase.actualsegment.n.Add(New MeshNode(1, L(n).b / 2, Project3D.Linings(L(n).LiningId_base).heq / 2, 0))
            SegmentBase.linings.Add(New segmentLining("baseLine", L(n).LiningId_base))
            s.Add(SegmentBase)

            Dim Segmentwall1 As New controlSegment

            Segmentwall1.actualsegment.n.Add(New MeshNode(0, L(n).b / 2, Project3D.Linings(L(n).LiningId_base).heq / 2, 0))
            Segmentwall1.actualsegment.n.Add(New MeshNode(1, L(n).b / 2, L(n).H, 0))
            Segmentwall1.linings.Add(New segmentLining("wall1", L(n).LiningId_wall))
            s.Add(Segmentwall1)

            Dim Segmentwall2 As New controlSegment

            Segmentwall2.actualsegment.n.Add(New MeshNode(0, -L(n).b / 2, L(n).H, 0))
            Segmentwall2.actualsegment.n.Add(New MeshNode(1, -L(n).b / 2, Project3D.Linings(L(n).LiningId_base).heq / 2, 0))
            Segmentwall2.linings.Add(New segmentLining("wall2", L(n).LiningId_wall))
            s.Add(Segmentwall2)


            'calculate arch geometry
            Dim Segmentroof As New controlSegment

            ' r is the roof rise reduced by half the roof lining thickness. The arc spans chord b
            ' and rises r above the wall tops. rc is the radius of the circle through those three
            ' points (chord squared over 8 times the rise, plus half the rise), and yc puts the
            ' circle's top at H+r.
            Dim r As Double = L(n).r - Project3D.Linings(L(n).LiningId_roof).heq / 2.0#
            Dim b As Double = L(n).b
            Dim H As Double = L(n).H

            Dim rc As Double = b ^ 2 / (8 * r) + r / 2
            Dim xc As Double = 0
            Dim yc As Double = H + r - rc

            ' rcz is the half-angle of the arc measured from vertical. Example: b=6 and r=3 give
            ' rc=36/24+1.5=3, yc=H and rcz=pi/2, so the loop sweeps from pi to 0, a half-circle
            ' from (-3,H) to (3,H). A flatter rise gives rc>b/2 and rcz<pi/2.
            Dim rcz As Double = 1.5707963267948966 - Math.Atan2(rc - r, b / 2)

            Dim tempNoSteps As Double = 30 * 2 ' 30 nodes per half side
            Dim x0, y0 As Double
            ' 61 nodes run from the left end (angle pi/2+rcz) to the right end (pi/2-rcz), so the
            ' last node meets the top of the right wall.
            For i As Integer = 0 To tempNoSteps
                x0 = xc + rc * Math.Cos(1.5707963267948966 + rcz - (i / tempNoSteps) * (2 * rcz))
                y0 = yc + rc * Math.Sin(1.5707963267948966 + rcz - (i / tempNoSteps) * (2 * rcz))
                Segmentroof.actualsegment.n.Add(New MeshNode(1, x0, y0, 0))
            Next
            Segmentroof.linings.Add(New segmentLining("roof", L(n).LiningId_roof))
            s.Add(Segmentroof)


            Cadwindow.ControlableSegmentsEx = s
            Cadwindow.ControlableSegmentsIn = New List(Of controlSegment)

            Cadwindow.xc = 0
            ' The view is centred halfway up the full height H+r, and the scale fits both width b
            ' and height H+r into 90% of the window.
            Cadwindow.yc = (L(n).H + L(n).r) / 2
            Cadwindow.scale = Math.Min((DrawWindow.Width * 0.9) / (L(n).b), (DrawWindow.Height * 0.9) / (L(n).H + L(n).r))

            ' Dimension points are measured from the view centre rather than the floor. The floor
            ' y=0 sits at -(H+r)/2 = -(H-xcorret), the wall top at xcorret and the crown at
            ' r+xcorret. The 1.03 factors push the width and wall-height labels just outside the
            ' shape.
            Dim xcorret As Double = L(n).H - (L(n).H + L(n).r) / 2


            Cadwindow.Dimensions.Clear()
            Cadwindow.Dimensions.Add(New CadDimension(-L(n).b / 2, -1.03 * (L(n).H - xcorret), L(n).b / 2, -1.03 * (L(n).H - xcorret), "B=" & L(n).b & Project3D.GeneralInfo.UnitL))
            Cadwindow.Dimensions.Add(New CadDimension(1.03 * L(n).b / 2, -L(n).H + xcorret, 1.03 * L(n).b / 2, xcorret, "Hw=" & L(n).H & Project3D.GeneralInfo.UnitL))
            Cadwindow.Dimensions.Add(New CadDimension(0, L(n).r + xcorret, 0, xcorret, "Hr=" & L(n).r & Project3D.GeneralInfo.UnitL))
            Using g As System.Drawing.Graphics = DrawWindow.CreateGraphics
                Cadwindow.draw(DrawWindow, g)
            End Using
        Else
            Using g As System.Drawing.Graphics = DrawWindow.CreateGraphics
                g.Clear(DrawWindow.BackColor)
            End Using
        End If

    End Sub

    ''' <summary>
    ''' Walls stand at x=±b/2 and run from half the base lining thickness up to half the roof lining
    ''' thickness below H. The roof is drawn right to left, so base, right wall, roof and left wall
    ''' form one closed loop.
    ''' </summary>
    Sub drawBoxSection(ByVal n)

        If L(n).b > 0 And L(n).H > 0 Then

            Dim s As New List(Of controlSegment)

            Dim SegmentBase As New controlSegment

            SegmentBase.actualsegment.n.Add(New MeshNode(0, -L(n).b / 2, Project3D.Linings(L(n).LiningId_base).heq / 2, 0))
            SegmentBase.actualsegment.n.Add(New MeshNode(1, L(n).b / 2, Project3D.Linings(L(n).LiningId_base).heq / 2, 0))
            SegmentBase.linings.Add(New segmentLining("baseLine", L(n).LiningId_base))
            s.Add(SegmentBase)

            Dim Segmentwall1 As New controlSegment

            Segmentwall1.actualsegment.n.Add(New MeshNode(0, L(n).b / 2, Project3D.Linings(L(n).LiningId_base).heq / 2, 0))
            Segmentwall1.actualsegment.n.Add(New MeshNode(1, L(n).b / 2, L(n).H - Project3D.Linings(L(n).LiningId_roof).heq / 2, 0))
            Segmentwall1.linings.Add(New segmentLining("wall1", L(n).LiningId_wall))
            s.Add(Segmentwall1)

            Dim Segmentwall2 As New controlSegment

            Segmentwall2.actualsegment.n.Add(New MeshNode(0, -L(n).b / 2, L(n).H - Project3D.Linings(L(n).LiningId_roof).heq / 2, 0))
            Segmentwall2.actualsegment.n.Add(New MeshNode(1, -L(n).b / 2, Project3D.Linings(L(n).LiningId_base).heq / 2, 0))
            Segmentwall2.linings.Add(New segmentLining("wall2", L(n).LiningId_wall))
            s.Add(Segmentwall2)

            Dim Segmentroof As New controlSegment
            Segmentroof.actualsegment.n.Add(New MeshNode(0, L(n).b / 2, L(n).H - Project3D.Linings(L(n).LiningId_roof).heq / 2, 0))
            Segmentroof.actualsegment.n.Add(New MeshNode(1, -L(n).b / 2, L(n).H - Project3D.Linings(L(n).LiningId_roof).heq / 2, 0))
            Segmentroof.linings.Add(New segmentLining("roof", L(n).LiningId_roof))
            s.Add(Segmentroof)

            Cadwindow.ControlableSegmentsEx = s
            Cadwindow.ControlableSegmentsIn = New List(Of controlSegment)

            Cadwindow.xc = 0
            ' The view centre is at mid-height, so the dimension points below are relative to it.
            ' The floor is at -H/2, the top at H/2, and the width label sits 3% below the floor.
            Cadwindow.yc = L(n).H / 2
            Cadwindow.scale = Math.Min((DrawWindow.Width * 0.9) / (L(n).b), (DrawWindow.Height * 0.9) / (L(n).H))


            Cadwindow.Dimensions.Clear()

            Cadwindow.Dimensions.Add(New CadDimension(-L(n).b / 2, -1.03 * (L(n).H / 2), L(n).b / 2, -1.03 * (L(n).H / 2), "B=" & L(n).b & Project3D.GeneralInfo.UnitL))
            Cadwindow.Dimensions.Add(New CadDimension(1.03 * L(n).b / 2, -L(n).H / 2, 1.03 * L(n).b / 2, L(n).H / 2, "H=" & L(n).H & Project3D.GeneralInfo.UnitL))

            Using g As System.Drawing.Graphics = DrawWindow.CreateGraphics
                Cadwindow.draw(DrawWindow, g)
            End Using
        Else
            Using g As System.Drawing.Graphics = DrawWindow.CreateGraphics
                g.Clear(DrawWindow.BackColor)
            End Using
        End If

    End Sub


    ''' <summary>
    ''' Only the wall lining is drawn; the base settings are not used here. The ellipse is not
    ''' offset by any lining thickness.
    ''' </summary>
    Sub drawOvalSection(ByVal n)

        If L(n).rH > 0 And L(n).rV > 0 Then

            Dim s As New List(Of controlSegment)

            Dim t1 As Integer = 150
            Dim segmentmatching As New controlSegment

            For i As Integer = 0 To t1
                ' Polar form of an ellipse centred at the origin. Example: rH=4, rV=3 gives
                ' ri=12/sqrt(9)=4 at angle 0 and ri=12/sqrt(16)=3 at 90 degrees, matching the two
                ' semi-axes.
                Dim ri As Double = L(n).rH * L(n).rV / Math.Sqrt((L(n).rV * Math.Cos(i * 2 * Math.PI / t1)) ^ 2 + (L(n).rH * Math.Sin(i * 2 * Math.PI / t1)) ^ 2)
                segmentmatching.actualsegment.n.Add(New MeshNode(i, ri * Math.Cos((i * 2 * Math.PI / t1)), ri * Math.Sin(i * 2 * Math.PI / t1), 0))
            Next
            segmentmatching.linings.Add(New segmentLining("wall lining", L(n).LiningId_wall))
            s.Add(segmentmatching)

            Cadwindow.ControlableSegmentsEx = s
            Cadwindow.ControlableSegmentsIn = New List(Of controlSegment)

            Cadwindow.xc = 0
            Cadwindow.yc = 0
            ' The larger semi-axis sets the scale, so the whole ellipse fits within 90% of the
            ' smaller window side.
            Cadwindow.scale = Math.Min(DrawWindow.Width, DrawWindow.Height) * 0.9 / 2.0# / Math.Max(L(n).rH, L(n).rV)

            Cadwindow.Dimensions.Clear()

            Cadwindow.Dimensions.Add(New CadDimension(0, 0, L(n).rH, 0, "rH=" & L(n).rH & Project3D.GeneralInfo.UnitL))
            Cadwindow.Dimensions.Add(New CadDimension(0, 0, 0, L(n).rV, "rV=" & L(n).rV & Project3D.GeneralInfo.UnitL))
            Using g As System.Drawing.Graphics = DrawWindow.CreateGraphics
                Cadwindow.draw(DrawWindow, g)
            End Using
        Else
            Using g As System.Drawing.Graphics = DrawWindow.CreateGraphics
                g.Clear(DrawWindow.BackColor)
            End Using
        End If

    End Sub

    ''' <summary>
    ''' Every tick rebuilds the segments, dimensions and view settings from the current data, so
    ''' edits made anywhere on the form show up in the preview without an explicit redraw call.
    ''' </summary>
    Private Sub RenderTimer_Tick(sender As Object, e As EventArgs) Handles RenderTimer.Tick

        drawCad()

    End Sub
End Class
