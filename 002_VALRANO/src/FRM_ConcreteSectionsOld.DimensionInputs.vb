' Handles the dimension and reinforcement inputs of a concrete sections dialog that edits the
' array MyC1, shown one entry per row in LST_ConcreteSections. Each text box's Validating handler
' checks the entry and writes it straight into the selected section, cancelling the focus change
' on error. Its Validated handler then clears the error and rebuilds the detailed section through
' ResetDetailedSection. UpdateSectionImageOptions sets which panels and type buttons are visible
' from the section type and El_Type, while GetForm reads every control back into a section in one
' pass. New and delete keep MyC1 and the list in step, because every handler reaches its section
' through the list's SelectedIndex.
Imports System.Math
Imports VALRANO.MOD_ConcreteSections
Imports VALRANO.Reports
Imports VALRANO.ModMain
Partial Public Class FRM_ConcreteSectionsOld
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Shows the chosen type button's text and images on DRP_Type and the matching picture, then
    ''' works out panel visibility from El_Type and the type. Image index JJ follows the type code 0
    ''' to 4, and any other code leaves JJ at 0, which shows the rectangular picture.
    ''' </summary>
    Private Sub UpdateSectionImageOptions(ByRef W1 As MOD_ConcreteSections.ConcreteSection)
        Dim JJ As Integer = 0
        Select Case W1.Type
        Case 0 's = "Rectangul"
            Me.DRP_Type.Text = BTN_Type_Rect.Text
            Me.DRP_Type.DefaultLargeImage = BTN_Type_Rect.DefaultLargeImage
            Me.DRP_Type.DefaultSmallImage = BTN_Type_Rect.DefaultSmallImage
            JJ = 0
        Case 1 's = "T Section"
            Me.DRP_Type.Text = BTN_Type_T_section.Text
            Me.DRP_Type.DefaultLargeImage = BTN_Type_T_section.DefaultLargeImage
            Me.DRP_Type.DefaultSmallImage = BTN_Type_T_section.DefaultSmallImage
            JJ = 1
        Case 2 's = "Reversed T"
            Me.DRP_Type.Text = BTN_Type_ReverseT.Text
            Me.DRP_Type.DefaultLargeImage = BTN_Type_ReverseT.DefaultLargeImage
            Me.DRP_Type.DefaultSmallImage = BTN_Type_ReverseT.DefaultSmallImage
            JJ = 2
        Case 3 's="General"
            Me.DRP_Type.Text = BTN_Type_Gamma.Text
            Me.DRP_Type.DefaultLargeImage = BTN_Type_Gamma.DefaultLargeImage
            Me.DRP_Type.DefaultSmallImage = BTN_Type_Gamma.DefaultSmallImage
            JJ = 3
        Case 4 's="Circular"
            Me.DRP_Type.Text = BTN_Type_Circular.Text
            Me.DRP_Type.DefaultLargeImage = BTN_Type_Circular.DefaultLargeImage
            Me.DRP_Type.DefaultSmallImage = BTN_Type_Circular.DefaultSmallImage
            JJ = 4
        End Select
        PBX_Sections.Image = ImageList1.Images.Item(JJ)
        Dim Rect As Boolean = False
        Dim TT As Boolean = False
        Dim CC As Boolean = False
        Dim Rv As Boolean = True
        Dim Rs As Boolean = False
        Dim RS0 As Boolean = False
        Dim RStop As Boolean = False
        Me.Panel_shear_reinf_properties.Visible = False
        ' Only the type codes listed under each element kind set a panel flag. Others, such as
        ' code 4 with El_Type 0 or codes 1 to 3 with El_Type 1, leave Rect, TT and CC False and
        ' hide all three dimension panels. El_Type 0 shows the T, reversed-T and general buttons
        ' and the bottom rebar panel, El_Type 1 shows only the circular button, and the clearance
        ' panel is shown in every case.
        Select Case El_Type 'Concrete Element type (column-beam)
            Case 0 ' Column
                Select Case W1.Type
                    Case 0 's = "Rectangul"
                        Rect = True
                        TT = False
                        CC = False
                    Case 1 's = "T Section"
                        Rect = True
                        TT = True
                        CC = False
                    Case 2 's = "Reversed T"
                        Rect = True
                        TT = True
                        CC = False
                    Case 3 's="General"
                        Rect = True
                        TT = True
                        CC = False
                End Select
                Rs = False
                RStop = True
                RS0 = True
                Me.Lbl_top_rebars.Text = lstr(151)
            Case 1 ' Beam
                Select Case W1.Type
                    Case 0 's = "Rectangul"
                        Rect = True
                        TT = False
                        CC = False
                    Case 4 's="Circular"
                        Rect = False
                        TT = False
                        CC = True
                End Select
                Rs = True
                RStop = False
                RS0 = False
                Me.Lbl_top_rebars.Text = "Rebars"
        End Select
        ' Leg counts 2, 3 and 4 map to combo positions 0, 1 and 2, and any other count leaves the
        ' current selection as it was. GetForm applies the reverse mapping.
        Select Case W1.N_stirrup_legs
            Case 2
                Me.CBX_N_of_stirrup_legs.SelectedIndex = 0
            Case 3
                Me.CBX_N_of_stirrup_legs.SelectedIndex = 1
            Case 4
                Me.CBX_N_of_stirrup_legs.SelectedIndex = 2
        End Select

        Me.Panel_Rect.Visible = Rect
        Me.Panel_T.Visible = TT
        Me.Panel_Circ.Visible = CC
        Me.Panel_Clearance.Visible = Rv
        Me.BTN_Type_Circular.Visible = Rs
        Me.BTN_Type_T_section.Visible = RStop
        Me.BTN_Type_ReverseT.Visible = RStop
        Me.BTN_Type_Gamma.Visible = RStop
        Me.Panel_Rebars_Bot.Visible = RS0
    End Sub
    ''' <summary>
    ''' Copies the whole form into W1, which is passed ByRef so the caller's variable receives the
    ''' values. The CDbl reads are not inside a Try, so non-numeric text in any dimension or cover
    ''' box raises InvalidCastException to the caller.
    ''' </summary>
    Private Sub GetForm(ByRef W1 As MOD_ConcreteSections.ConcreteSection)
        W1.Fc = CBX_Fc.Text
        W1.Fy = CBX_fyRebar.Text
        W1.Name = TXT_Name.Text
        W1.Bf = CDbl(TXT_Bf.Text)
        W1.Tw = CDbl(TXT_Bw.Text)
        W1.Tf = CDbl(TXT_tf.Text)
        ' The type tested here is the one W1 held on entry, because Type is only replaced by
        ' DRP_Type.Tag below. So H comes from the radius box when that earlier type is 4.
        If W1.Type = 4 Then
            W1.H = CDbl(TXT_R.Text)
        Else
            W1.H = CDbl(TXT_D.Text)
        End If
        W1.Type = DRP_Type.Tag
        W1.RebarMatIndex = CBX_RebarMat.SelectedIndex
        W1.ConcMatIndex = CBX_ConcMat.SelectedIndex
        ' A rectangle's width is the web box (the flange box is hidden), and the gross area follows the
        ' dimensions (the area box is only shown).
        If W1.Type = ConcreteSectionType.Rectangle Then W1.Bf = W1.Tw
        ' The area is computed after Bf has been set to Tw for rectangles, so the calculation sees
        ' the final width.
        W1.A = W1.Return_Area(False, GeneralInfo)
        ' The same cover goes to the top and bottom sets, and to the side sets only when those
        ' arrays exist.
        W1.RStop(0).C = CDbl(TXT_C.Text)
        W1.RSbot(0).C = CDbl(TXT_C.Text)
        If Not (W1.RSleft Is Nothing) Then W1.RSleft(0).C = CDbl(TXT_C.Text)
        If Not (W1.RSright Is Nothing) Then W1.RSright(0).C = CDbl(TXT_C.Text)
        Try
            ' An empty combo or a failed lookup leaves a single-space name. Only a non-empty entry
            ' replaces the whole bar through RebarFrom.
            If CBX_Rv.Text = "" Then
                W1.Rv.Name = " "
            Else
                W1.Rv.Name = CBX_Rv.Text
                W1.Rv = MOD_Concrete.RebarFrom(MOD_Concrete.Rebars, W1.Rv.Name)
            End If
        Catch ex As Exception
            W1.Rv.Name = " "
        End Try
        W1.Sv = CDbl(TXT_RV_sV.Text)
        W1.Sh = CDbl(TXT_RV_sH.Text)
        Try
            ' The top and bottom bars are set together only when the top combo is non-empty, so
            ' with it empty the bottom bar keeps its old value. Side bars, where present, take the
            ' top bar. A failure during any of these lookups blanks only the top bar's name.
            If CBX_Rtop.Text = "" Then
                W1.RStop(0).R.Name = " "
            Else
                W1.RStop(0).R.Name = CBX_Rtop.Text
                W1.RSbot(0).R.Name = CBX_Rbot.Text
                W1.RStop(0).R = MOD_Concrete.RebarFrom(MOD_Concrete.Rebars, W1.RStop(0).R.Name)
                W1.RSbot(0).R = MOD_Concrete.RebarFrom(MOD_Concrete.Rebars, W1.RSbot(0).R.Name)
                If Not (W1.RSleft Is Nothing) Then
                    W1.RSleft(0).R.Name = CBX_Rtop.Text
                    W1.RSleft(0).R = MOD_Concrete.RebarFrom(MOD_Concrete.Rebars, W1.RStop(0).R.Name)
                End If
                If Not (W1.RSright Is Nothing) Then
                    W1.RSright(0).R = MOD_Concrete.RebarFrom(MOD_Concrete.Rebars, W1.RStop(0).R.Name)
                    W1.RSright(0).R.Name = CBX_Rtop.Text
                End If
            End If
        Catch ex As Exception
            W1.RStop(0).R.Name = " "
        End Try
        Select Case CBX_N_of_stirrup_legs.SelectedIndex
            Case 0
                W1.N_stirrup_legs = 2
            Case 1
                W1.N_stirrup_legs = 3
            Case 2
                W1.N_stirrup_legs = 4
        End Select

    End Sub
    Private Sub BTNOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BTNOk.Click
        ' GetVals marks that the dialog was accepted. Closing a modal dialog keeps the form and
        ' its sections available to the caller.
        GetVals = True
        Close()
    End Sub
    Private Sub BTNCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BTNCancel.Click
        Me.Close()
    End Sub
    ''' <summary>
    ''' Requires MyC1 to hold at least one section. The array grows by one, the new slot gets a
    ''' fresh section of El_Type, and CopySections is called with the last existing section and the
    ''' new one. The name takes the new index, so with Last 2 the entry is "New-Section3" at index
    ''' 3. Selecting it keeps the list index equal to the array index used by every other handler.
    ''' </summary>
    Private Sub BTNNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RBTN_New1.Click
        Dim Last As Integer = MyC1.GetUpperBound(0)

        ReDim Preserve MyC1(Last + 1)
        MyC1(Last + 1) = MyC1(Last)
        MyC1(Last + 1) = New MOD_ConcreteSections.ConcreteSection(El_Type)
        MOD_ConcreteSections.CopySections(MyC1(Last), MyC1(Last + 1))
        MyC1(Last + 1).Name = "New-Section" + CStr(Last + 1)
        LST_ConcreteSections.Items.Add(MyC1(Last + 1).Name)
        LST_ConcreteSections.SelectedIndex = Last + 1
        UpdateMyWaleForm(MyC1(Last + 1))
        ResetDetailedSection(Last + 1)
    End Sub
    ''' <summary>
    ''' Runs only when more than one section exists and one is selected, so the last remaining
    ''' section cannot be removed. From the selected index upward, each entry's Copy is called with
    ''' the entry before it, and then the top slot is dropped. For Last 3 and idx 1 the pairs are
    ''' (2,1) and (3,2), and the array ends at index 2.
    ''' </summary>
    Private Sub BTNdelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RBTN_Delete1.Click
        Dim J, Last, idx As Integer
        Last = MyC1.GetUpperBound(0)
        idx = LST_ConcreteSections.SelectedIndex
        If Last > 0 AndAlso idx >= 0 Then
            For J = idx To Last - 1
                MyC1(J + 1).Copy(MyC1(J))
            Next J
            ReDim Preserve MyC1(Last - 1)
            LST_ConcreteSections.Items.RemoveAt(idx)
        End If
    End Sub


    Private Sub Check_Number_of_stirrup_legs(ByRef S As MOD_ConcreteSections.ConcreteSection)
        Dim n As Integer

        ' Only rectangular columns are checked. The larger of width and depth, in metres, picks the leg count:
        ' below 0.31 gives 2, 0.31 to 0.46 inclusive gives 3, above 0.46 gives 4. For example, Tw
        ' 30 and H 40 (cm) give A = 0.40, so 3 legs.
        If S.IsColumn And (S.Type = 0) Then
            Dim A As Double = Math.Max(S.Tw, S.H) * UnitConvert(GeneralInfo.UnitSystem - 1).Dx / UnitConvert(eUNIT_SYSTEM.SI - 1).Dx / 100
            Select Case A
                Case Is < 0.31
                    n = 2
                Case 0.31 To 0.46
                    n = 3
                Case Is > 0.46
                    n = 4
            End Select
            ' The count changes only when the user answers Yes; otherwise the mismatch stays and S
            ' is left unmodified.
            If Not (S.N_stirrup_legs = n) Then

                Dim Msg As String = lstr(445) + S.Name + lstr(449) + CStr(S.N_stirrup_legs) + vbCrLf
                Msg += lstr(446) + CStr(n) + vbCrLf
                Msg += lstr(447)
                Dim Result As MsgBoxResult = MsgBox(Msg, MsgBoxStyle.YesNo, lstr(448))
                If Result = MsgBoxResult.Yes Then
                    S.N_stirrup_legs = n
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Sender is late bound, so it must have a Text property. Empty text, non-numeric text and
    ''' negative values each throw with a message suited to ErrorProvider, while zero passes.
    ''' </summary>
    Private Sub ValidatePositiveNumber(ByVal sender As Object)
        Dim tb As Object = sender
        If ((tb.Text.Length = 0)) Then
            Throw New System.Exception("This is a required field")
        End If
        Dim aux As String = tb.Text
        Dim erro = Not IsNumeric(aux)
        If erro Then
            Throw New System.Exception("Enter a numeric value")
        End If
        If Not erro Then
            ' CDbl keeps the fraction, so a small negative such as -0.4 fails the sign test.
            Dim Value As Double = CDbl(tb.Text)
            If Value < 0 Then
                Throw New System.Exception("Enter a positive value")
            End If
        End If
    End Sub
    ''' <summary>
    ''' Unlike ValidatePositiveNumber, empty text is replaced by "0" in the control itself, so the
    ''' CDbl calls that follow succeed. Negative values are accepted.
    ''' </summary>
    Private Sub ValidateNumber(ByVal sender As Object)
        Dim tb As Object = sender
        If ((tb.Text.Length = 0)) Then
            tb.Text = "0"
        Else
            Dim aux As String = tb.Text
            Dim erro = Not IsNumeric(aux)
            If erro Then
                Throw New System.Exception("Enter a numeric value")
            End If
        End If
    End Sub
    ''' <summary>
    ''' Validated runs only when Validating did not cancel, so here the error is cleared and the
    ''' detailed section is rebuilt from the value already stored.
    ''' </summary>
    Private Sub TXT_Theta_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TXT_Theta.Validated
        Me.ErrorProvider1.SetError(sender, "")

        ResetDetailedSection(Me.LST_ConcreteSections.SelectedIndex)

    End Sub
    ''' <summary>
    ''' Theta is entered in degrees and converted to radians for the cotangent: 45 gives 1.000 and
    ''' 30 gives 1.732. Both sides are rounded to 3 decimals before the comparison with the current
    ''' code's cot_th limit. Going over the limit only shows a warning, and theta is still stored.
    ''' An entry of 0 is a Double division by zero, which yields Infinity rather than an exception,
    ''' so it takes the warning path.
    ''' </summary>
    Private Sub TXT_Theta_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_Theta.Validating
        Dim M_E As String
        Try
            ValidateNumber(sender)
            Dim X1 As Double = CDbl(sender.Text)
            Dim th = (CDbl(TXT_Theta.Text) * PI / 180)
            Dim Cot_Th = 1 / Math.Tan(th)
            Me.Lbl_cot_theta.Text = "= " & CStr(Math.Round(Cot_Th, 3))
            If Math.Round(Cot_Th, 3) > Math.Round(ConcreteCodes(CurrentConcreteCode).cot_th, 3) Then
                M_E = lstr(99) & ControlChars.CrLf & " Value= " & CStr(Math.Round(Cot_Th, 3)) & "> max: " & CStr(Math.Round(ConcreteCodes(CurrentConcreteCode).cot_th, 3))
                MsgBox(M_E, 0, (lstr(20)))
            End If
            MyC1(LST_ConcreteSections.SelectedIndex).Theta = CDbl(TXT_Theta.Text)
        Catch ex As Exception
            ' Cancelling keeps focus in the box until the entry is valid. A selection index of -1
            ' also ends up here, because MyC1(-1) throws.
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try

    End Sub
    Private Sub TXT_D_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TXT_D.Validated
        Me.ErrorProvider1.SetError(sender, "")
        ResetDetailedSection(Me.LST_ConcreteSections.SelectedIndex)
    End Sub
    ''' <summary>
    ''' The depth and radius boxes both write H, and which one holds the value depends on the
    ''' section type.
    ''' </summary>
    Private Sub TXT_D_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_D.Validating
        Try
            ValidateNumber(sender)
            Dim X As Double = CDbl(sender.Text)
            MyC1(LST_ConcreteSections.SelectedIndex).H = CDbl(TXT_D.Text)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub
    Private Sub TXT_Bw_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TXT_Bw.Validated
        Me.ErrorProvider1.SetError(sender, "")
        ResetDetailedSection(Me.LST_ConcreteSections.SelectedIndex)

    End Sub
    Private Sub TXT_Bw_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_Bw.Validating
        Try
            ValidateNumber(sender)
            Dim X As Double = CDbl(sender.Text)

            MyC1(LST_ConcreteSections.SelectedIndex).Tw = CDbl(Me.TXT_Bw.Text)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub
    Private Sub TXT_Bf_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TXT_Bf.Validated
        Me.ErrorProvider1.SetError(sender, "")
        ResetDetailedSection(Me.LST_ConcreteSections.SelectedIndex)

    End Sub

    Private Sub TXT_BfValidating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_Bf.Validating
        Try
            ValidateNumber(sender)
            Dim X As Double = CDbl(sender.Text)

            MyC1(LST_ConcreteSections.SelectedIndex).Bf = CDbl(Me.TXT_Bf.Text)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try

    End Sub
    Private Sub TXT_tf_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TXT_tf.Validated
        Me.ErrorProvider1.SetError(sender, "")

        ResetDetailedSection(Me.LST_ConcreteSections.SelectedIndex)

    End Sub
    Private Sub TXT_tf_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_tf.Validating
        Try
            ValidateNumber(sender)
            Dim X As Double = CDbl(sender.Text)
            MyC1(LST_ConcreteSections.SelectedIndex).Tf = CDbl(Me.TXT_tf.Text)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try

    End Sub
    Private Sub TXT_R_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TXT_R.Validated
        Me.ErrorProvider1.SetError(sender, "")
        ResetDetailedSection(Me.LST_ConcreteSections.SelectedIndex)
    End Sub
    Private Sub TXT_R_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_R.Validating
        Try
            ValidateNumber(sender)
            Dim X As Double = CDbl(sender.Text)

            MyC1(LST_ConcreteSections.SelectedIndex).H = CDbl(Me.TXT_R.Text)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub
    Private Sub TXT_C_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TXT_C.Validated
        Me.ErrorProvider1.SetError(sender, "")
        ResetDetailedSection(Me.LST_ConcreteSections.SelectedIndex)
    End Sub
    ''' <summary>
    ''' The cover is applied to each existing rebar set of the selected section, so all faces share
    ''' one value, as in GetForm.
    ''' </summary>
    Private Sub TXT_C_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_C.Validating
        Dim X As Double
        Dim I As Integer = LST_ConcreteSections.SelectedIndex
        Try
            ValidateNumber(sender)
            X = CDbl(sender.Text)
            Dim C As Double = CDbl(Me.TXT_C.Text)
            MyC1(I).RStop(0).C = C
            MyC1(I).RSbot(0).C = C
            If MyC1(I).RSleft IsNot Nothing Then MyC1(I).RSleft(0).C = C
            If MyC1(I).RSright IsNot Nothing Then MyC1(I).RSright(0).C = C
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' With no selection the form load is skipped. Any exception, such as one from the scale call,
    ''' is swallowed, and the form and drawing box are repainted either way. The draw scale is taken
    ''' with the box's height before its width.
    ''' </summary>
    Private Sub LST_ConcreteSections_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LST_ConcreteSections.SelectedIndexChanged
        Try
            Dim DD As Integer = LST_ConcreteSections.SelectedIndex
            If DD >= 0 Then UpdateMyWaleForm(MyC1(DD))
            Me.SCL = DetailSec(DD).SetDrawScale(0, 0, Me.PIC_Draw1.Height, Me.PIC_Draw1.Width, LocalInfo)
            Me.Invalidate()
        Catch ex As Exception

        End Try
        Me.Invalidate()
        Me.PIC_Draw1.Invalidate()
    End Sub
    ''' <summary>
    ''' These handlers carry no Handles clause. Their image indices follow the same type order as
    ''' UpdateSectionImageOptions, with general at 3 and circular at 4.
    ''' </summary>
    Private Sub RBTN_Rectangular_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        PBX_Sections.Image = ImageList1.Images.Item(0)
    End Sub
    Private Sub RBTN_T_Section_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        PBX_Sections.Image = ImageList1.Images.Item(1)
    End Sub
    Private Sub RBTN_Reversed_T_Section_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        PBX_Sections.Image = ImageList1.Images.Item(2)
    End Sub
    Private Sub RBTN_Circular_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        PBX_Sections.Image = ImageList1.Images.Item(4)
    End Sub
    Private Sub RBTN_G_Section_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        PBX_Sections.Image = ImageList1.Images.Item(3)
    End Sub
    ''' <summary>
    ''' Under On Error Resume Next a failing statement is skipped. With no selected section both
    ''' lines fail and the strength box keeps its text; otherwise it shows Fc of the chosen concrete
    ''' material.
    ''' </summary>
    Private Sub CBX_ConcMat_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CBX_ConcMat.SelectedIndexChanged
        On Error Resume Next
        MyC1(LST_ConcreteSections.SelectedIndex).ConcMatIndex = CBX_ConcMat.SelectedIndex
        CBX_Fc.Text = CStr(Project3D.Concrete(MyC1(LST_ConcreteSections.SelectedIndex).ConcMatIndex).Fc)
    End Sub
    ''' <summary>
    ''' Follows the same pattern, showing Fb of the chosen rebar steel in the yield box.
    ''' </summary>
    Private Sub CBX_RebarMat_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CBX_RebarMat.SelectedIndexChanged
        On Error Resume Next
        MyC1(LST_ConcreteSections.SelectedIndex).RebarMatIndex = CBX_RebarMat.SelectedIndex
        CBX_fyRebar.Text = CStr(Project3D.RebarSteel(MyC1(LST_ConcreteSections.SelectedIndex).RebarMatIndex).Fb)
    End Sub
    ''' <summary>
    ''' Runs after validation, so a failed lookup cannot hold focus; it only shows the error and
    ''' skips the redraw. The bar area is rounded to GeneralInfo.RoundA decimals, and the set area
    ''' is N times that area: 4 bars of 2.01 with RoundA 2 give 8.04.
    ''' </summary>
    Private Sub CBX_RBot_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CBX_Rbot.Validated
        Me.ErrorProvider1.SetError(sender, "")
        Dim RText As String = sender.text
        Dim I As Integer = LST_ConcreteSections.SelectedIndex
        Try
            MyC1(I).RSbot(0).R = RebarFrom(Rebars, RText)
            MyC1(I).RSbot(0).R.Ast = Math.Round(MyC1(I).RSbot(0).R.Ast, GeneralInfo.RoundA)
            MyC1(I).RSbot(0).Ast = Math.Round(MyC1(I).RSbot(0).N * MyC1(I).RSbot(0).R.Ast, GeneralInfo.RoundA)
        Catch ex As Exception
            ErrorProvider1.SetError(sender, ex.Message)
            Exit Sub
        End Try
        Me.ResetDetailedSection(Me.LST_ConcreteSections.SelectedIndex)
        Me.Invalidate()
    End Sub
End Class
