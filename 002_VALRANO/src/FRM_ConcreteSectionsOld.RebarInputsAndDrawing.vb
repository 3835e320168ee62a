' Handles the rebar inputs and the drawing pane of a concrete-section editor form. Each handler
' works on the MyC1 entry picked by LST_ConcreteSections.SelectedIndex. Validating handlers check
' the text and cancel with an ErrorProvider1 message, and their Validated partners then convert
' the text without checking. Most edits end in ResetDetailedSection, which rebuilds the matching
' DetailSec entry and invalidates PIC_Draw1. The Paint handler sets SCL on each paint, and the
' mouse handlers use it with ClickIs, Spos1, Spos2, tempBars and COMM_Current to preview and then
' commit user rebar lines or single bars.
Imports System.ComponentModel
Imports System.Drawing.Drawing2D
Imports DeepEx

Partial Public Class FRM_ConcreteSectionsOld
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Accepts the typed text only if it matches a combo item ignoring case (CompareMethod.Text). A
    ''' match jumps to jmp1, past the throw. Otherwise the thrown message goes to ErrorProvider1 and
    ''' e.Cancel keeps focus in the box. With no items the loop runs 0 To -1 and never iterates, so
    ''' any text is rejected.
    ''' </summary>
    Private Sub CBX_Rbot_Validating(ByVal sender As Object, ByVal e As CancelEventArgs) Handles CBX_Rbot.Validating
        Try
            Dim i As Integer
            Dim stp As String
            Dim nUpper As Integer
            stp = sender.Text
            nUpper = CBX_Rbot.Items.Count - 1
            For i = 0 To nUpper
                If StrComp(stp, CBX_Rbot.Items(i), CompareMethod.Text) = 0 Then GoTo jmp1
            Next i
            stp = "Rebar Designation is not available." & vbNewLine
            stp = "Enter Appropriate Rebar Designation."
            Throw New System.Exception(stp)
jmp1:
        Catch dr As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, dr.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Looks up the typed designation in Rebars and stores it as the top layer's bar. The layer
    ''' area is then count times single-bar area, rounded to 3 decimals: N = 4 and bar area 113.097
    ''' give 452.388. Lookup failures are swallowed, but the section is still rebuilt and the form
    ''' repainted.
    ''' </summary>
    Private Sub CBX_RTop_Validated(ByVal sender As Object, ByVal e As EventArgs)
        Dim i As Integer
        Dim st As String
        ErrorProvider1.SetError(sender, "")
        st = sender.text
        i = Me.LST_ConcreteSections.SelectedIndex

        Try
            Me.MyC1(i).RStop(0).R = RebarFrom(Rebars, st)
            Me.MyC1(i).RStop(0).Ast = Math.Round(Me.MyC1(i).RStop(0).N * MyC1(i).RStop(0).R.Ast, 3)
            ' With nWgeneral equal to 1 the whole top layer is assigned to the bottom layer, so
            ' both carry the same bar, count and area.
            If nWgeneral = 1 Then
                Me.MyC1(i).RSbot(0) = Me.MyC1(i).RStop(0)
            End If
        Catch
        End Try

        ResetDetailedSection(Me.LST_ConcreteSections.SelectedIndex)
        Me.Invalidate()

    End Sub

    ''' <summary>
    ''' Same membership check as the bottom-bar validator, run against the CBX_Rtop items.
    ''' </summary>
    Private Sub CBX_RTop_Validating(ByVal sender As Object, ByVal e As CancelEventArgs)
        Try
            Dim i As Integer
            Dim st As String
            Dim stp As String
            Dim nUpper As Integer
            stp = sender.Text
            nUpper = CBX_Rtop.Items.Count - 1
            For i = 0 To nUpper
                st = CBX_Rtop.Items(i)
                If StrComp(stp, st, CompareMethod.Text) = 0 Then GoTo jmp1
            Next i
            stp = "Rebar Designation is not available." & vbNewLine
            stp = "Enter Appropriate Rebar Designation."
            Throw New System.Exception(stp)
jmp1:
        Catch dr As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, dr.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Stores the looked-up bar in Rv and rounds its area to 3 decimals. Unlike the top and bottom
    ''' handlers it does not call ResetDetailedSection; it only repaints the form.
    ''' </summary>
    Private Sub CBX_Rv_Validated(ByVal sender As Object, ByVal e As EventArgs)
        Dim i As Integer
        Dim st As String
        ErrorProvider1.SetError(sender, "")
        st = sender.text
        i = Me.LST_ConcreteSections.SelectedIndex
        Try
            Me.MyC1(i).Rv = RebarFrom(Rebars, st)
            Me.MyC1(i).Rv.Ast = Math.Round(Me.MyC1(i).Rv.Ast, 3)
        Catch
        End Try
        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Same jump-to-jmp1 pattern: the loop's end comes from CBX_Rv.Items.Count and each item is
    ''' read from CBX_Rtop.
    ''' </summary>
    Private Sub CBX_Rv_Validating(ByVal sender As Object, ByVal e As CancelEventArgs) Handles CBX_Rv.Validating
        Try
            Dim i As Integer
            Dim st As String
            Dim stp As String
            Dim nUpper As Integer
            stp = sender.Text
            nUpper = CBX_Rv.Items.Count - 1
            For i = 0 To nUpper
                st = CBX_Rtop.Items(i)
                If StrComp(stp, st, CompareMethod.Text) = 0 Then GoTo jmp1
            Next i
            stp = "Rebar Designation is not available." & vbNewLine
            stp = "Enter Appropriate Rebar Designation."
            Throw New System.Exception(stp)
jmp1:
        Catch dr As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, dr.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the text into Sh through an implicit numeric conversion, relying on the Validating
    ''' step having already accepted it.
    ''' </summary>
    Private Sub TXT_RVsH_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles TXT_RV_sH.Validated
        Dim i As Integer
        Dim st As String
        ErrorProvider1.SetError(sender, "")
        st = sender.text
        i = Me.LST_ConcreteSections.SelectedIndex
        Me.MyC1(i).Sh = sender.Text
        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Same as the Sh handler, but writes into Sv.
    ''' </summary>
    Private Sub TXT_RVsV_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles TXT_RV_sV.Validated
        Dim i As Integer
        Dim st As String
        ErrorProvider1.SetError(sender, "")
        st = sender.text
        i = Me.LST_ConcreteSections.SelectedIndex
        Me.MyC1(i).Sv = sender.Text
        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Any exception ValidatePositiveNumber raises cancels the edit and becomes the ErrorProvider1
    ''' message.
    ''' </summary>
    Private Sub TXT_RVsH_Validating(sender As Object, e As CancelEventArgs)
        Try
            ValidatePositiveNumber(sender)
        Catch dr As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, dr.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Stores the typed area in Rv and derives an equivalent round-bar diameter from the circle
    ''' area, D = sqrt(4A/π). An area of 201.06 gives D ≈ 16.0.
    ''' </summary>
    Private Sub TXT_RV_As_Validated(sender As Object, e As EventArgs)
        Dim i As Integer
        Dim st As String
        ErrorProvider1.SetError(sender, "")
        st = sender.text
        i = Me.LST_ConcreteSections.SelectedIndex
        Me.MyC1(i).Rv.Ast = sender.text
        Dim dia As Double
        dia = Math.Sqrt(4 * Me.MyC1(i).Rv.Ast / Math.PI)
        Me.MyC1(i).Rv.D = dia
        Me.Invalidate()

    End Sub

    ''' <summary>
    ''' Zero passes; only values below zero are refused. The refusal shows lstr(21) in a message box
    ''' titled lstr(20), then throws the same text so ErrorProvider1 displays it as well.
    ''' </summary>
    Private Sub TXT_RV_As_Validating(sender As Object, e As CancelEventArgs)
        Try
            Dim st As String
            Dim Value As Double
            Dim valuemin As Double
            ValidateNumber(sender)
            Value = sender.Text
            valuemin = 0.0
            If Value < valuemin Then
                st = lstr(21)
                MsgBox(st, 0, lstr(20))
                Throw New System.Exception(st)
            End If
        Catch dr As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, dr.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Stores only the top-layer bar count and rebuilds the section; the layer area Ast is left as
    ''' it was.
    ''' </summary>
    Private Sub TXT_Nrtop_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles TXT_NRtop.Validated
        Dim i As Integer
        Dim st As String
        ErrorProvider1.SetError(sender, "")
        st = sender.text
        i = Me.LST_ConcreteSections.SelectedIndex
        Me.MyC1(i).RStop(0).N = sender.Text
        ResetDetailedSection(i)
        Me.Invalidate()
    End Sub

    ''' <summary>
    ''' Bottom-layer counterpart: stores the count in RSbot(0).N and rebuilds.
    ''' </summary>
    Private Sub TXT_Nrbot_Validated(ByVal sender As Object, ByVal e As EventArgs) Handles TXT_NRbot.Validated
        Dim i As Integer
        Dim st As String
        ErrorProvider1.SetError(sender, "")
        st = sender.text
        i = Me.LST_ConcreteSections.SelectedIndex
        Me.MyC1(i).RSbot(0).N = sender.Text
        ResetDetailedSection(i)
        Me.Invalidate()

    End Sub

    ''' <summary>
    ''' After the positivity check, counts below 2 are raised to 2 in the box itself, so the
    ''' Validated handler stores at least 2. Entering 1 displays and stores 2.
    ''' </summary>
    Private Sub TXT_nRtop_Validating(ByVal sender As Object, ByVal e As CancelEventArgs) Handles TXT_NRtop.Validating
        Try
            ValidatePositiveNumber(sender)
            Dim n As Integer
            n = sender.text
            If n < 2 Then
                n = 2
                sender.text = n
            End If
        Catch dr As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, dr.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds DetailSec(n) from MyC1(n); the argument is only read, despite ByRef. The norm flag
    ''' passed on is False when the section uses user-placed rebars. DetailSec is grown with ReDim
    ''' Preserve whenever MyC1 has more entries, so index n exists, and its entry is created on
    ''' first use.
    ''' </summary>
    Private Sub ResetDetailedSection(ByRef n As Integer)
        Dim norm As Boolean
        norm = True
        If Me.MyC1(n).UseUserRebars Then
            norm = False
        End If
        Dim nUpper As Integer
        If DetailSec.GetUpperBound(0) < MyC1.GetUpperBound(0) Then
            nUpper = MyC1.GetUpperBound(0)
            ReDim Preserve DetailSec(nUpper)
        End If
        If DetailSec(n) Is Nothing Then
            DetailSec(n) = New ConcreteDetailedSection
        End If
        ' An edited dimension gives the section its gross area (a rectangle's width is its web width).
        If MyC1(n).Type = ConcreteSectionType.Rectangle Then MyC1(n).Bf = MyC1(n).Tw
        ' Area is recomputed before SetFromConcreteSection so the detailed section is built from
        ' the current dimensions.
        MyC1(n).A = MyC1(n).Return_Area(False, GeneralInfo)
        DetailSec(n).SetFromConcreteSection(MyC1(n), 0.0R, norm, False, False, 0, isBeam, MyRCsolver.GeneralMode)
        ' Invalidating the pane makes the Paint handler redraw the rebuilt section and recompute
        ' SCL.
        PIC_Draw1.Invalidate()
    End Sub

    ''' <summary>
    ''' On Error Resume Next skips only a failing statement and continues, so ResetDetailedSection
    ''' still runs. The k &gt;= 0 guard skips the update when nothing is selected (SelectedIndex =
    ''' -1). N is re-read from TXT_NRtop so the area matches the count now shown.
    ''' </summary>
    Private Sub CBX_Rtop_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_Rtop.SelectedIndexChanged
        On Error Resume Next
        Dim n As Integer
        Dim k As Integer
        Dim sdt As String

        n = Me.LST_ConcreteSections.SelectedIndex
        k = Me.CBX_Rtop.SelectedIndex
        sdt = Me.CBX_Rtop.SelectedItem
        If k >= 0 Then
            Me.MyC1(n).RStop(0).R = RebarFrom(Rebars, sdt)
            Me.MyC1(n).RStop(0).N = TXT_NRtop.Text
            Me.MyC1(n).RStop(0).Ast = Math.Round((Me.MyC1(n).RStop(0).R.Ast * Me.MyC1(n).RStop(0).N), 3)
            ' Here only the bar type is copied to the bottom layer; its count and area stay as
            ' they were.
            If nWgeneral = 1 Then
                Me.MyC1(n).RSbot(0).R = MyC1(n).RStop(0).R
            End If
        End If

        ResetDetailedSection(n)
    End Sub

    ''' <summary>
    ''' Bottom-layer version of the selection handler, with no link back to the top layer.
    ''' </summary>
    Private Sub CBX_Rbot_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_Rbot.SelectedIndexChanged
        On Error Resume Next
        Dim n As Integer
        Dim k As Integer
        Dim sdt As String

        n = Me.LST_ConcreteSections.SelectedIndex
        k = Me.CBX_Rbot.SelectedIndex
        sdt = Me.CBX_Rbot.SelectedItem
        If k >= 0 Then
            Me.MyC1(n).RSbot(0).R = RebarFrom(Rebars, sdt)
            Me.MyC1(n).RSbot(0).N = TXT_NRbot.Text
            Me.MyC1(n).RSbot(0).Ast = Math.Round((Me.MyC1(n).RSbot(0).R.Ast * Me.MyC1(n).RSbot(0).N), 3)
        End If

        ResetDetailedSection(n)
    End Sub

    ''' <summary>
    ''' Stores the chosen bar in Rv and rounds its area. It does not rebuild the detailed section or
    ''' repaint.
    ''' </summary>
    Private Sub CBX_Rv_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_Rv.SelectedIndexChanged
        Dim n As Integer
        Dim k As Integer
        Dim sdt As String

        n = Me.LST_ConcreteSections.SelectedIndex
        k = Me.CBX_Rv.SelectedIndex
        sdt = Me.CBX_Rv.SelectedItem
        If k >= 0 Then
            Me.MyC1(n).Rv = RebarFrom(Rebars, sdt)
            Me.MyC1(n).Rv.Ast = Math.Round(Me.MyC1(n).Rv.Ast, 3)
        End If
    End Sub

    ''' <summary>
    ''' Blank text or a single space counts as 0; other text goes through CDbl, which raises on
    ''' non-numeric input. Whatever bef holds after the estimate form is constructed is written to
    ''' TXT_Bf and to the section's Bf, then the section is rebuilt.
    ''' </summary>
    Private Sub BTN_EST_Beff_Click(sender As Object, e As EventArgs) Handles BTN_EST_Beff.Click
        Dim n As Integer
        Dim bef As Double
        n = Me.LST_ConcreteSections.SelectedIndex
        If TXT_Bf.Text = "" Or TXT_Bf.Text = " " Then
            bef = 0.0#
        Else
            bef = CDbl(TXT_Bf.Text)
        End If
        Dim frm As FRM_Estimate_Beff
        frm = New FRM_Estimate_Beff(0, n, bef)
        TXT_Bf.Text = bef
        Me.MyC1(n).Bf = bef
        ResetDetailedSection(n)
    End Sub


    ''' <summary>
    ''' ntop comes from CBX_Rtop and nbot from CBX_Rv. These indices and the cover value go to the
    ''' clearance form.
    ''' </summary>
    Private Sub BTN_EST_Clearance_Click(sender As Object, e As EventArgs) Handles BTN_EST_Clearance.Click

        Dim n As Integer
        Dim nbot As Integer
        Dim ntop As Integer

        Dim ci As Double
        n = Me.LST_ConcreteSections.SelectedIndex
        ntop = Me.CBX_Rtop.SelectedIndex
        nbot = Me.CBX_Rv.SelectedIndex
        If TXT_C.Text = "" Or TXT_C.Text = " " Then
            ci = 0.0#
        Else
            ci = CDbl(TXT_C.Text)
        End If

        Dim frm As FRM_ClearenceCalculations
        frm = New FRM_ClearenceCalculations(ntop, nbot, ci, n)

        ' The resulting cover is copied into the general, top and bottom cover boxes alike.
        TXT_C.Text = ci
        TXT_Ctop.Text = ci
        TXT_Cbot.Text = ci

        ' Both combo selections are set back from the indices after the clearance form is
        ' constructed.
        Me.CBX_Rtop.SelectedIndex = ntop
        Me.CBX_Rv.SelectedIndex = nbot

    End Sub


    ''' <summary>
    ''' Shared by all five shape buttons; each button's Tag holds the type code. For codes 1 to 3,
    ''' zero dimensions get defaults rounded to 3 decimals: Tf = H/4, Bf = 3·Tw, Tw = Bf/3. H = 600,
    ''' Tw = 250, Bf = 0 gives Tf = 150, Bf = 750. Bf is filled from Tw before Tw from Bf, so if
    ''' both are zero both stay zero. Codes 0 and 4 keep their dimensions.
    ''' </summary>
    Private Sub BTN_Type_Rect_Click(sender As Object, e As EventArgs) Handles BTN_Type_Rect.Click, BTN_Type_T_section.Click, BTN_Type_ReverseT.Click, BTN_Type_Gamma.Click, BTN_Type_Circular.Click
        On Error Resume Next

        Me.MyC1(Me.LST_ConcreteSections.SelectedIndex).Type = sender.tag
        Select Case Me.MyC1(Me.LST_ConcreteSections.SelectedIndex).Type
            Case 0
            Case 1
                If Me.MyC1(Me.LST_ConcreteSections.SelectedIndex).Tf = 0.0# Then Me.MyC1(Me.LST_ConcreteSections.SelectedIndex).Tf = Math.Round(Me.MyC1(Me.LST_ConcreteSections.SelectedIndex).H / 4, 3)
                If Me.MyC1(Me.LST_ConcreteSections.SelectedIndex).Bf = 0.0# Then Me.MyC1(Me.LST_ConcreteSections.SelectedIndex).Bf = Math.Round(Me.MyC1(Me.LST_ConcreteSections.SelectedIndex).Tw * 3, 3)
                If Me.MyC1(Me.LST_ConcreteSections.SelectedIndex).Tw = 0.0# Then Me.MyC1(Me.LST_ConcreteSections.SelectedIndex).Tw = Math.Round(Me.MyC1(Me.LST_ConcreteSections.SelectedIndex).Bf / 3, 3)
            Case 2
                If Me.MyC1(Me.LST_ConcreteSections.SelectedIndex).Tf = 0.0# Then Me.MyC1(Me.LST_ConcreteSections.SelectedIndex).Tf = Math.Round(Me.MyC1(Me.LST_ConcreteSections.SelectedIndex).H / 4, 3)
                If Me.MyC1(Me.LST_ConcreteSections.SelectedIndex).Bf = 0.0# Then Me.MyC1(Me.LST_ConcreteSections.SelectedIndex).Bf = Math.Round(Me.MyC1(Me.LST_ConcreteSections.SelectedIndex).Tw * 3, 3)
                If Me.MyC1(Me.LST_ConcreteSections.SelectedIndex).Tw = 0.0# Then Me.MyC1(Me.LST_ConcreteSections.SelectedIndex).Tw = Math.Round(Me.MyC1(Me.LST_ConcreteSections.SelectedIndex).Bf / 3, 3)
            Case 3
                If Me.MyC1(Me.LST_ConcreteSections.SelectedIndex).Tf = 0.0# Then Me.MyC1(Me.LST_ConcreteSections.SelectedIndex).Tf = Math.Round(Me.MyC1(Me.LST_ConcreteSections.SelectedIndex).H / 4, 3)
                If Me.MyC1(Me.LST_ConcreteSections.SelectedIndex).Bf = 0.0# Then Me.MyC1(Me.LST_ConcreteSections.SelectedIndex).Bf = Math.Round(Me.MyC1(Me.LST_ConcreteSections.SelectedIndex).Tw * 3, 3)
                If Me.MyC1(Me.LST_ConcreteSections.SelectedIndex).Tw = 0.0# Then Me.MyC1(Me.LST_ConcreteSections.SelectedIndex).Tw = Math.Round(Me.MyC1(Me.LST_ConcreteSections.SelectedIndex).Bf / 3, 3)
            Case 4
        End Select
        ' After the scale is cleared, the image options, detailed section and wale form are all
        ' refreshed for the new shape before repainting.
        SCL = 0.0#
        UpdateSectionImageOptions(MyC1(LST_ConcreteSections.SelectedIndex))
        ResetDetailedSection(Me.LST_ConcreteSections.SelectedIndex)

        UpdateMyWaleForm(MyC1(LST_ConcreteSections.SelectedIndex))
        Me.PIC_Draw1.Invalidate()
        Me.Invalidate()
    End Sub


    ''' <summary>
    ''' SCL is recomputed from the pane height and width on every paint and kept in the form field,
    ''' which the mouse handlers use to turn pixels into section coordinates. Any error, such as no
    ''' section selected, jumps to L0 and leaves the paint unfinished.
    ''' </summary>
    Private Sub PIC1_Paint(sender As Object, e As PaintEventArgs) Handles PIC_Draw1.Paint
        On Error GoTo L0
        Dim n As Integer
        Dim rb As MOD_ConcreteSections.ReinforcementLayer

        n = Me.LST_ConcreteSections.SelectedIndex

        SCL = DetailSec(n).SetDrawScale(0, 0, Me.PIC_Draw1.Height, Me.PIC_Draw1.Width, Me.LocalInfo)
        DetailSec(n).Draw(e.Graphics, False, True, SCL, 0, 0, Me.LocalInfo, DetailSec(n).GRP, CUR_SEC_VIEW, False, True)
        DetailSec(n).DrawSelectedDetectionPaths(e.Graphics)
        ' Preview bars held in tempBars are drawn only while COMM_Current is 1 or more. Their
        ' drawn size is max(SCL, 1) × 10.
        If COMM_Current >= 1 Then
            DetailSec(n).DrawPositionedRebars(e.Graphics, Me.tempBars, False, 0, 0, SCL, Math.Max(SCL, 1.0R) * 10, LocalInfo, Color.Black)
        End If

L0:
    End Sub

    ''' <summary>
    ''' Pixels map to section millimetres as x = Left + px/SCL and y = Top − py/SCL, since screen y
    ''' grows downward. With Left = -150, SCL = 2 and e.X = 100, x = -100. Errors are ignored, so a
    ''' missing selection leaves the labels unchanged.
    ''' </summary>
    Sub PIC1_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs)
        On Error Resume Next
        Dim n As Integer
        Dim xd As Double
        Dim yd As Double
        n = Me.LST_ConcreteSections.SelectedIndex
        Dim st As String
        ' Detection states are updated before the repaint so the paint shows the highlight under
        ' the cursor.
        DetailSec(n).SetDetectionStates(e.X, e.Y)
        Me.PIC_Draw1.Invalidate()
        xd = Math.Round(LocalInfo.Left + (e.X / SCL), 0)
        yd = Math.Round(LocalInfo.Top - (e.Y / SCL), 0)
        LAB_X.Text = "x: " & xd & " mm"
        LAB_Y.Text = "y: " & yd & " mm"
        st = DetailSec(n).ReturnRebarDetectionString
        Select Case COMM_Current
            Case COMM_Draw_RebarLine

                ' Before the first click the line command only prompts. After it, a 4-bar preview
                ' from Spos1 to the cursor is rebuilt into tempBars on every move, using the top
                ' layer's bar type.
                If (ClickIs < 1) Then
                    st = "Select 1st point for rebar line"
                End If
                If (ClickIs = 1) Then
                    st = "Select 2nd point for rebar line"
                    Dim rb As New ReinforcementLayer
                    Spos2.x = xd
                    Spos2.y = yd
                    tempBars = Nothing
                    rb.X1 = Spos1.x
                    rb.Y1 = Spos1.y
                    rb.X2 = Spos2.x
                    rb.Y2 = Spos2.y
                    rb.nBars = 4
                    rb.R = Me.MyC1(n).RStop(0).R
                    rb.Placement = CUR_SEC_VIEW
                    tempBars = Nothing
                    DetailSec(n).Add_ReinforcementLine(rb, "temp", tempBars)
                End If
            Case COMM_Draw_RebarSingle
                st = "Select point to add rebar"
                Dim rb As New ReinforcementLayer
                ' For single bars the preview follows the cursor until a click, and Spos1 tracks
                ' the pointer.
                If (ClickIs < 1) Then
                    Spos1.x = xd
                    Spos1.y = yd

                    rb.X1 = Spos1.x
                    rb.Y1 = Spos1.y
                    rb.nBars = 1
                    rb.R = Me.MyC1(n).RStop(0).R
                    rb.Placement = CUR_SEC_VIEW
                    tempBars = Nothing
                    DetailSec(n).Add_ReinforcementLine(rb, "temp", tempBars)
                End If
        End Select
        TXT_Detect.Text = st
    End Sub
    ''' <summary>
    ''' The line command needs two clicks. The first stores Spos1 and exits. The second builds a
    ''' 4-bar layer, passes it to FRM_ReinforcementLayerEdit, and stores a copy in the section. The
    ''' single-bar command commits on its first click. Both commands then rebuild, refresh DGV_User,
    ''' reset ClickIs and clear the active command.
    ''' </summary>
    Private Sub PIC_Draw1_MouseClick(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles PIC_Draw1.MouseClick
        On Error Resume Next
        Dim xd As Double
        Dim yd As Double
        xd = Math.Round(LocalInfo.Left + (e.X / SCL), 0)
        yd = Math.Round(LocalInfo.Top - (e.Y / SCL), 0)
        Select Case COMM_Current
            Case COMM_Draw_RebarLine
                ClickIs += 1
                If ClickIs = 1 Then
                    Spos1.x = xd
                    Spos1.y = yd
                    Me.PIC_Draw1.Invalidate()
                    Exit Sub
                End If
                If (ClickIs = 2) Then
                    Dim rb As New ReinforcementLayer
                    Spos2.x = xd
                    Spos2.y = yd
                    rb.X1 = Spos1.x
                    rb.Y1 = Spos1.y
                    rb.X2 = Spos2.x
                    rb.Y2 = Spos2.y
                    rb.nBars = 4
                    Dim nx As Integer
                    nx = Me.LST_ConcreteSections.SelectedIndex
                    rb.R = Me.MyC1(nx).RStop(0).R
                    Dim frm As FRM_ReinforcementLayerEdit
                    frm = New FRM_ReinforcementLayerEdit(rb)
                    MyC1(nx).AddReinforcementLine()
                    Dim nd As Integer
                    ' The copy goes into the last UserRebars slot, after AddReinforcementLine is
                    ' called for the section.
                    nd = MyC1(nx).UserRebars.Count - 1
                    MyC1(nx).UserRebars(nd) = copyReinforcmentLayer(rb)
                    ResetDetailedSection(nx)

                    UpdateUserGrid(MyC1(nx), DGV_User)
                    ClickIs = 0 : ResetAddCommands()
                    Me.Invalidate()
                    Me.PIC_Draw1.Invalidate()
                End If
            Case COMM_Draw_RebarSingle
                ClickIs += 1
                If ClickIs >= 1 Then
                    Dim rb As New ReinforcementLayer
                    Spos1.x = xd
                    Spos1.y = yd

                    rb.X1 = Spos1.x
                    rb.Y1 = Spos1.y
                    ' X2 and Y2 take whatever Spos2 currently holds; a single bar uses only its
                    ' first point for placement here.
                    rb.X2 = Spos2.x
                    rb.Y2 = Spos2.y
                    rb.nBars = 1
                    Dim nx As Integer
                    nx = Me.LST_ConcreteSections.SelectedIndex
                    rb.R = Me.MyC1(nx).RStop(0).R
                    Dim frm As FRM_ReinforcementLayerEdit
                    frm = New FRM_ReinforcementLayerEdit(rb)
                    MyC1(nx).AddReinforcementLine()
                    Dim nd As Integer
                    nd = MyC1(nx).UserRebars.Count - 1
                    MyC1(nx).UserRebars(nd) = copyReinforcmentLayer(rb)


                    ResetDetailedSection(nx)

                    UpdateUserGrid(MyC1(nx), DGV_User)
                    ClickIs = 0 : ResetAddCommands()
                    Me.Invalidate()
                    Me.PIC_Draw1.Invalidate()
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Passes the selected detailed section to Handle_DoubleClick. Errors, such as no selection,
    ''' are ignored.
    ''' </summary>
    Private Sub PIC_Draw1_MouseDoubleClick(sender As Object, e As MouseEventArgs) Handles PIC_Draw1.DoubleClick
        On Error Resume Next
        Dim n As Integer
        Dim nx As Integer
        nx = Me.LST_ConcreteSections.SelectedIndex
        Handle_DoubleClick(DetailSec(nx))
    End Sub


End Class
