' Event handlers behind the shaft-property inputs of the helical anchor form. Each input's
' Validating handler checks the typed text and, on failure, cancels the focus change and shows the
' message through ErrorProvider1. Its Validated handler, which WinForms runs only when validation
' was not cancelled, clears that message and writes the value into the Htemp record at
' LST_Tiebacks.SelectedIndex. The list and Htemp must therefore stay index-aligned. Changes to
' diameter or wall thickness can also recompute area, moment of inertia, radius of gyration and
' section modulus, and push them back into their text boxes.
Imports VALRANO.MOD_DesignSections
Imports System.ComponentModel
Partial Public Class FRM_Helical
    Inherits System.Windows.Forms.Form

#Region "To store temporarily the tieback information"
#End Region
#Region "Name"
    Private Sub TXT_name_Validated(sender As Object, e As EventArgs) _
        Handles TXT_Name.Validated
        ' Clears any message left by the Validating handler, since reaching Validated means that
        ' check passed.
        ErrorProvider1.SetError(sender, "")
        Dim I, J As Integer
        Dim NewName As String = sender.text
        I = LST_Tiebacks.SelectedIndex
        Dim AnchorName As String
        Try
            For J = 0 To LST_Tiebacks.Items.Count - 1
                AnchorName = LST_Tiebacks.Items(J)
                ' The comparison is case-insensitive and skips the selected entry itself, so
                ' keeping an anchor's own name is allowed. With items "H1","H2" and index 0
                ' selected, typing "h2" throws; typing "H1" passes.
                If StrComp(NewName, AnchorName, vbTextCompare) = 0 And I <> J Then
                    Throw New Exception("This helical anchor name already exists. Enter another name.")
                End If
            Next
            ' The name goes into the list item, the text box and the Htemp record at the same
            ' index I, so all three describe the same anchor afterwards.
            LST_Tiebacks.Items(I) = NewName
            LST_Tiebacks.SelectedIndex = I
            TXT_Name.Text = NewName
            Htemp(I).Name = NewName
        Catch ex As Exception
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    Private Sub TXT_name_Validating(sender As Object, e As CancelEventArgs) _
        Handles TXT_Name.Validating
        Dim NoAnchors As Integer = LST_Tiebacks.Items.Count
        Dim J As Integer
        Dim I As Integer = LST_Tiebacks.SelectedIndex
        Dim NewName As String
        Dim AnchorName As String

        Try
            NewName = sender.Text

            'General checking
            For J = 1 To NoAnchors
                AnchorName = LST_Tiebacks.Items(J - 1)
                ' J runs from 1 to the count, so J - 1 is the zero-based list index. With no
                ' anchors the loop does nothing and any name is accepted.
                If StrComp(NewName.ToUpper, AnchorName.ToUpper, vbTextCompare) = 0 And I <> J - 1 Then
                    Throw New Exception("Helical anchor name must be unique.")
                End If
            Next

        Catch ex As Exception
            ' Cancelling keeps focus in the name box and stops TXT_name_Validated from running, so
            ' a duplicate name never reaches the list or Htemp.
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub
#End Region
#Region "MA and Manufacturer name"
    Private Sub TXT_MAN_Validated(sender As Object, e As EventArgs) _
        Handles TXT_MAN.Validated
        ErrorProvider1.SetError(sender, "")
        Dim I As Integer
        Dim MAn As String = sender.text
        I = LST_Tiebacks.SelectedIndex
        Try
            ' An empty entry is stored as a single space, so MAN never holds an empty string.
            If MAn = "" Then MAn = " "
            Htemp(I).MAN = MAn
        Catch ex As Exception
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub


    ''' <summary>
    ''' Shared by the manufacturer, telephone and web boxes. Writing " " back into the control means
    ''' the matching Validated handler reads a space rather than empty text.
    ''' </summary>
    Private Sub TXT_MAN_Validating(sender As Object, e As CancelEventArgs) _
        Handles TXT_WEB.Validating, TXT_TEL.Validating, TXT_MAN.Validating
        Dim TMP As String
        Try
            TMP = sender.Text
            If TMP = "" Then
                TMP = " "
                sender.text = TMP
            End If

        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub


    Private Sub TXT_TEL_Validated(sender As Object, e As EventArgs) _
        Handles TXT_TEL.Validated
        ErrorProvider1.SetError(sender, "")
        Dim I As Integer
        Dim TMP As String = sender.text
        I = LST_Tiebacks.SelectedIndex
        Try
            If TMP = "" Then TMP = " "
            Htemp(I).TEL = TMP
        Catch ex As Exception
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    Private Sub TXT_WEB_Validated(sender As Object, e As EventArgs) _
        Handles TXT_WEB.Validated
        ErrorProvider1.SetError(sender, "")
        Dim I As Integer
        Dim TMP As String = sender.text
        I = LST_Tiebacks.SelectedIndex
        Try
            If TMP = "" Then TMP = " "
            Htemp(I).WEB = TMP
        Catch ex As Exception
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

#End Region

#Region "Grade"
    Private Sub CBX_Fy_Validated(sender As Object, e As EventArgs) _
    Handles CBX_fy.Validated
        ErrorProvider1.SetError(sender, "")
        Dim I As Integer
        Dim temp As Double
        Dim OldFy As String = sender.text
        I = LST_Tiebacks.SelectedIndex
        temp = Htemp(I).Fy
        ' The text is converted to Double on assignment. This relies on CBX_Fy_Validating having
        ' already accepted it as a positive number. The old value is kept only to decide whether
        ' to prompt.
        Htemp(I).Fy = sender.Text
        If temp <> Htemp(I).Fy Then
            Dim message As String = "Yield strengh changed. Would you like to recalculate other properties?"
            ' The prompt appears only when the stored value actually changed. Neither answer
            ' alters the Fy value just stored.
            Dim MsgResult As MsgBoxResult = MsgBox(message, vbYesNo, "Option: Evaluate property?")
            Select Case MsgResult
                Case MsgBoxResult.Yes
                Case MsgBoxResult.No
            End Select

        End If
    End Sub

    Private Sub CBX_Fu_Validated(sender As Object, e As EventArgs) _
    Handles CBX_Fu.Validated
        ErrorProvider1.SetError(sender, "")
        Dim I As Integer
        Dim OldFu As String = sender.text
        I = LST_Tiebacks.SelectedIndex
        Dim temp As Double
        temp = Htemp(I).Fu
        ' Mirrors the Fy handler: store the converted text, then prompt only if the value differs
        ' from the previous Fu.
        Htemp(I).Fu = sender.Text
        If temp <> Htemp(I).Fu Then
            Dim message As String = "Utlimate steel strengh changed. Would you like to recalculate other properties?"
            Dim MsgResult As MsgBoxResult = MsgBox(message, vbYesNo, "Option: Evaluate property?")
            Select Case MsgResult
                Case MsgBoxResult.Yes
                Case MsgBoxResult.No

            End Select
        End If
    End Sub

    ''' <summary>
    ''' Validates cbx_Fy.validating
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub CBX_Fy_Validating(sender As Object, e As CancelEventArgs) _
    Handles CBX_fy.Validating, CBX_Fu.Validating
        Try
            Dim I As Integer = LST_Tiebacks.SelectedIndex  'Tieback selected
            ' Shared by the Fy and Fu combo boxes. Any exception from ValidatePositiveNumber is
            ' caught below, and the handler then cancels validation and shows the message.
            ValidatePositiveNumber(sender) 'CBX_Fy.validating
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub
#End Region

#Region "GUI : Tieback general information"

#Region "Ap"
    Private Sub TXT_A_Validated(sender As Object, e As EventArgs) _
    Handles TXT_Apipe.Validated
        ErrorProvider1.SetError(sender, "")
        Dim I As Integer
        Dim NewZ As String = sender.text
        I = LST_Tiebacks.SelectedIndex
        ' TXT_Apipe_Validated also handles this same event; it stores A and compares the new
        ' value against the previous one.
    End Sub

    Private Sub TXT_A_Validating(sender As Object, e As CancelEventArgs) _
    Handles TXT_Apipe.Validating
        Try
            ' Checks only that the area is a positive number. Storing the value and the change
            ' prompt happen in TXT_Apipe_Validated.
            ValidatePositiveNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub
#End Region

#Region "D"
    Private Sub TXT_Dp_Validated(sender As Object, e As EventArgs) _
    Handles TXT_Dp.Validated

        ErrorProvider1.SetError(sender, "")
        Dim I As Integer
        Dim TMP As String = sender.text
        I = LST_Tiebacks.SelectedIndex
        Dim temp As Double = Htemp(I).Dp
        ' The new diameter is stored before clamping, so the clamp uses it.
        Htemp(I).Dp = sender.Text
        'reduce tp to Dp/2
        Dim tempTp As Double = Htemp(I).Dp / 2
        ' Keeps the wall thickness at most the radius, so the inner diameter Dp - 2*Tp cannot go
        ' negative. For example, Dp = 2 with Tp = 1.5 gives Tp = min(1, 1.5) = 1. This runs
        ' whatever the user answers below.
        tempTp = Math.Min(tempTp, Htemp(I).Tp)
        Htemp(I).Tp = tempTp

        If temp <> Htemp(I).Dp Then
            Dim message As String = "Shaft diameter changed. Would you like to recalculate the shaft area and other properties?"
            Dim MsgResult As MsgBoxResult = MsgBox(message, vbYesNo, "Option: Evaluate property?")
            Select Case MsgResult
                Case MsgBoxResult.Yes
                    ' Annulus area from outer diameter Dp and inner diameter Dp - 2*Tp. With Dp =
                    ' 4 and Tp = 0.5 the inner diameter is 3, so A = pi/4*(16 - 9) ≈ 5.498,
                    ' rounded to RoundA digits.
                    temp = Math.PI / 4 * (Htemp(I).Dp ^ 2 - (Htemp(I).Dp - 2 * Htemp(I).Tp) ^ 2)
                    Htemp(I).A = Math.Round(temp, Project3D.GeneralInfo.RoundA)
                    TXT_Apipe.Text = Htemp(I).A
                    ' The text box shows the possibly clamped Tp only in this Yes branch.
                    TXT_Tp.Text = Htemp(I).Tp 'Refresh updated tp
                    'Re-evaluate I
                    temp = Math.PI * (Htemp(I).Dp ^ 4 - (Htemp(I).Dp - 2 * Htemp(I).Tp) ^ 4) / 64
                    Htemp(I).I = Math.Round(temp, Project3D.GeneralInfo.RoundIX)
                    TXT_Ixx.Text = Htemp(I).I
                    'Re-evaluate r
                    temp = Math.Round(Math.Sqrt(Htemp(I).I / Htemp(I).A), Project3D.GeneralInfo.RoundDX)
                    Htemp(I).r = temp
                    TXT_rX.Text = Htemp(I).r
                    'Re-evaluate Sxx
                    temp = Math.PI * (Htemp(I).Dp ^ 4 - (Htemp(I).Dp - 2 * Htemp(I).Tp) ^ 4) / (32 * Htemp(I).Dp)
                    Htemp(I).Sxx = Math.Round(temp, Project3D.GeneralInfo.RoundIX)
                    TXT_Sxx.Text = Htemp(I).Sxx
                Case MsgBoxResult.No

            End Select
        End If
    End Sub

    Private Sub TXT_Dp_Validating(sender As Object, e As CancelEventArgs) _
    Handles TXT_Dp.Validating
        Try

            ' Only positivity is checked here. Thickness is limited against the diameter
            ' afterwards in the Validated handler.
            ValidatePositiveNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub
#End Region

#Region "tp"
    Private Sub TXT_tp_Validated(sender As Object, e As EventArgs) _
    Handles TXT_Tp.Validated

        ErrorProvider1.SetError(sender, "")
        Dim I As Integer
        Dim OldTP As String = sender.text
        I = LST_Tiebacks.SelectedIndex
        Dim temp As Double = Htemp(I).Tp
        ' No clamp is needed here, because TXT_tp_Validating already rejects a thickness above
        ' half of the stored Dp.
        Htemp(I).Tp = sender.Text
        If temp <> Htemp(I).Tp Then
            Dim message As String = "Shaft thickness changed. Would you like to recalculate the shaft area and other properties?"
            Dim MsgResult As MsgBoxResult
            MsgResult = MsgBox(message, vbYesNo, "Option: Evaluate property?")
            Select Case MsgResult
                'Redo all calculation
                Case MsgBoxResult.Yes
                    ' Same formulas as in the diameter handler, using the current Dp and the newly
                    ' entered Tp. The results overwrite any values the user typed earlier into the
                    ' area, inertia, r and Sxx boxes.
                    temp = Math.PI / 4 * (Htemp(I).Dp ^ 2 - (Htemp(I).Dp - 2 * Htemp(I).Tp) ^ 2)
                    Htemp(I).A = Math.Round(temp, Project3D.GeneralInfo.RoundA)
                    TXT_Apipe.Text = Htemp(I).A
                    'Fill tp
                    TXT_Tp.Text = Htemp(I).Tp
                    'Re-evaluate I
                    temp = Math.PI * (Htemp(I).Dp ^ 4 - (Htemp(I).Dp - 2 * Htemp(I).Tp) ^ 4) / 64
                    Htemp(I).I = Math.Round(temp, Project3D.GeneralInfo.RoundIX)
                    TXT_Ixx.Text = Htemp(I).I
                    'Re-evaluate r
                    temp = Math.Round(Math.Sqrt(Htemp(I).I / Htemp(I).A), Project3D.GeneralInfo.RoundDX)
                    Htemp(I).r = temp
                    TXT_rX.Text = Htemp(I).r
                    'Re-evaluate Sxx
                    temp = Math.PI * (Htemp(I).Dp ^ 4 - (Htemp(I).Dp - 2 * Htemp(I).Tp) ^ 4) / (32 * Htemp(I).Dp)
                    Htemp(I).Sxx = Math.Round(temp, Project3D.GeneralInfo.RoundIX)
                    TXT_Sxx.Text = Htemp(I).Sxx
                Case MsgBoxResult.No
            End Select
        End If
    End Sub

    Private Sub TXT_tp_Validating(sender As Object, e As CancelEventArgs) _
    Handles TXT_Tp.Validating
        Try
            Dim I As Integer = LST_Tiebacks.SelectedIndex  'Tieback selected
            ' Thickness must lie between 0.0001 and half the current diameter; for Dp = 4 that is
            ' 0.0001 to 2. The upper bound uses Htemp's Dp, so a diameter change must already be
            ' validated for this check to reflect it.
            ValidateNumber(sender, 0.0001, 0.5 * Htemp(I).Dp, Project3D.GeneralInfo.UnitD)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

#End Region

#Region "Apipe"
    Private Sub TXT_Apipe_Validated(sender As Object, e As EventArgs) _
    Handles TXT_Apipe.Validated
        ErrorProvider1.SetError(sender, "")
        Dim I As Integer
        Dim tempA As Double
        Dim OldA As String = sender.text
        I = LST_Tiebacks.SelectedIndex
        tempA = Htemp(I).A
        ' A typed area is stored as entered and is not derived from Dp and Tp, so it may differ
        ' from the annulus area until a diameter or thickness recalculation overwrites it.
        Htemp(I).A = sender.Text
        If tempA <> Htemp(I).A Then
            Dim message As String = "Shaft cross sectional area changed. Re-evaluate capacities?"
            Dim MsgResult As MsgBoxResult = MsgBox(message, vbYesNo, "Option: Evaluate property?")
            Select Case MsgResult
                Case MsgBoxResult.Yes
                Case MsgBoxResult.No
            End Select
        End If
    End Sub

    Private Sub TXT_Apipe_Validating(sender As Object, e As CancelEventArgs) _
    Handles TXT_Apipe.Validating
        Try
            Dim I As Integer = LST_Tiebacks.SelectedIndex  'Tieback selected
            ValidatePositiveNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub
#End Region

#Region "Dgrouted"
    ''' <summary>
    ''' Validates shaft diameter of the grouting when user changes it on screen
    ''' </summary>
    ''' <param name="sender">Dgrout : text box</param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub TXT_Dgrouted_Validated(sender As Object, e As EventArgs) _
    Handles TXT_Dgrout.Validated
        ErrorProvider1.SetError(sender, "")
        Dim I As Integer
        Dim NewZ As String = sender.text
        Dim tempA As Double
        I = LST_Tiebacks.SelectedIndex

        tempA = Htemp(I).ShaftGroutDiameter
        ' The grout diameter is stored as entered. Its range was enforced by
        ' TXT_Dgrout_Validating.
        Htemp(I).ShaftGroutDiameter = sender.Text
    End Sub

    ''' <summary>
    ''' Validates shaft diameter of the grouting when user changes it on screen
    ''' </summary>
    ''' <param name="sender">Dgrout : text box</param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub TXT_Dgrout_Validating(sender As Object, e As CancelEventArgs) _
    Handles TXT_Dgrout.Validating
        Try
            Dim I As Integer = LST_Tiebacks.SelectedIndex  'Tieback selected
            ' Grout diameter must lie between the shaft diameter and twenty times it; for Dp = 4
            ' that is 4 to 80.
            ValidateNumber(sender, Htemp(I).Dp, 20 * Htemp(I).Dp, Project3D.GeneralInfo.UnitD)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    Private Sub CHK_IsGrouted_Click(sender As Object, e As EventArgs) _
    Handles CHK_IsGrouted.Click
        ' CInt of a Boolean yields -1 for True and 0 for False, so ShaftIsGrouted holds -1 or 0,
        ' not 1 or 0.
        Dim tempValue As Integer = CInt(CHK_IsGrouted.Checked)
        Dim I As Integer = LST_Tiebacks.SelectedIndex
        ' After the flag changes, EnableItems receives the updated record so the controls can be
        ' set to match the grouted state.
        Htemp(I).ShaftIsGrouted = tempValue
        'Reset all possibly edited values
        EnableItems(Htemp(I))
    End Sub

#End Region

#Region "Ixx"
    Private Sub TXT_Ixx_Validated(sender As Object, e As EventArgs) _
    Handles TXT_Ixx.Validated
        ErrorProvider1.SetError(sender, "")
        Dim I As Integer
        Dim OldIx As String = sender.text
        I = LST_Tiebacks.SelectedIndex

        Dim tempI As Double = Htemp(I).I
        ' A typed moment of inertia replaces the stored one directly. r and Sxx are not recomputed
        ' from it here, whatever the answer to the prompt.
        Htemp(I).I = sender.Text

        If tempI <> Htemp(I).I Then
            Dim message As String = "Shaft moment of inertia area changed. Re-evaluate r?"
            Dim MsgResult As MsgBoxResult = MsgBox(message, vbYesNo, "Option: Evaluate property?")
            Select Case MsgResult
                Case MsgBoxResult.Yes
                Case MsgBoxResult.No
            End Select
        End If
    End Sub

    ''' <summary>
    ''' One positivity check shared by the Ixx, Sxx, Zxx, J, r and E boxes. Each box's Validated
    ''' handler stores its own field.
    ''' </summary>
    Private Sub TXT_Ixx_Validating(sender As Object, e As CancelEventArgs) _
    Handles TXT_Ixx.Validating, TXT_Sxx.Validating, TXT_Zxx.Validating, TXT_J.Validating, _
        TXT_rX.Validating, TXT_Efree.Validating
        Try
            Dim I As Integer = LST_Tiebacks.SelectedIndex  'Tieback selected
            ValidatePositiveNumber(sender)

        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub
#End Region

#Region "E"
    Private Sub TXT_Efree_Validated(sender As Object, e As EventArgs) _
    Handles TXT_Efree.Validated
        ErrorProvider1.SetError(sender, "")
        Dim I As Integer
        Dim NewZ As String = sender.text
        I = LST_Tiebacks.SelectedIndex
        ' The modulus typed into TXT_Efree is stored in the E field.
        Htemp(I).E = sender.Text
    End Sub
#End Region


#End Region

#Region "GUI : Tieback Properties"

#Region "Sxx"
    Private Sub TXT_Sxx_Validated(sender As Object, e As EventArgs) _
    Handles TXT_Sxx.Validated
        ErrorProvider1.SetError(sender, "")
        Dim I As Integer
        Dim NewZ As String = sender.text
        I = LST_Tiebacks.SelectedIndex
        ' A manual Sxx stays in place until a diameter or thickness recalculation answered Yes
        ' overwrites it.
        Htemp(I).Sxx = sender.Text
    End Sub

#End Region

#Region "Zxx"
    Private Sub TXT_Zxx_Validated(sender As Object, e As EventArgs) _
    Handles TXT_Zxx.Validated
        ErrorProvider1.SetError(sender, "")
        Dim I As Integer
        Dim NewZ As String = sender.text
        I = LST_Tiebacks.SelectedIndex
        ' Zxx is only stored from the box. No handler in this class computes it from the shaft
        ' geometry.
        Htemp(I).Zxx = sender.Text
    End Sub

#End Region

#Region "J"
    Private Sub TXT_J_Validated(sender As Object, e As EventArgs) _
    Handles TXT_J.Validated
        ErrorProvider1.SetError(sender, "")
        Dim I As Integer
        Dim OldJ As String = sender.text
        I = LST_Tiebacks.SelectedIndex
        Dim temp As Double = Htemp(I).J
        ' The prompt appears only when the new J differs from the stored one. The answer does not
        ' alter the stored value.
        Htemp(I).J = sender.Text
        If temp <> Htemp(I).J Then
            Dim message As String = "Torsional moment of inertia changed. Re-evaluate torsional capacities?"
            Dim MsgResult As MsgBoxResult = MsgBox(message, vbYesNo, "Option: Evaluate property?")
            Select Case MsgResult
                Case MsgBoxResult.Yes
                Case MsgBoxResult.No
            End Select
        End If
    End Sub
#End Region

#Region "r"
    Private Sub TXT_r_Validated(sender As Object, e As EventArgs) _
    Handles TXT_rX.Validated
        ErrorProvider1.SetError(sender, "")
        Dim I As Integer
        Dim OldJ As String = sender.text
        I = LST_Tiebacks.SelectedIndex
        Htemp(I).r = sender.Text
    End Sub
#End Region

#Region "Telastic"
    Private Sub TXT_Telastic_Validated(sender As Object, e As EventArgs) _
    Handles TXT_Telastic.Validated
        ErrorProvider1.SetError(sender, "")
        Dim I As Integer
        Dim tempZy As Double
        Dim OldZy As String = sender.text
        I = LST_Tiebacks.SelectedIndex
        tempZy = Htemp(I).Ty
        ' The value from the Telastic box is stored in the Ty field.
        Htemp(I).Ty = sender.Text
    End Sub

    Private Sub TXT_Ty_Validating(sender As Object, e As CancelEventArgs) _
       Handles TXT_Telastic.Validating, TXT_Tplastic.Validating
        Try
            Dim I As Integer = LST_Tiebacks.SelectedIndex  'Tieback selected
            ' Shared positivity check for the elastic and plastic torsion boxes, which store Ty
            ' and Tplastic respectively.
            ValidatePositiveNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

#End Region

#Region "Tplastic"
    Private Sub TXT_Tplastic_Validated(sender As Object, e As EventArgs) _
    Handles TXT_Tplastic.Validated
        ErrorProvider1.SetError(sender, "")
        Dim I As Integer
        Dim tempTp As Double
        Dim OldTp As String = sender.text
        I = LST_Tiebacks.SelectedIndex
        tempTp = Htemp(I).Tplastic
        ' The plastic torsion value is stored as entered, after TXT_Ty_Validating accepted it as
        ' positive.
        Htemp(I).Tplastic = sender.Text
    End Sub

#End Region

#Region "Qshaft"
    'User changed

    Private Sub TXT_Qtension_Validated(sender As Object, e As EventArgs) _
   Handles TXT_Qshaft.Validated
        ErrorProvider1.SetError(sender, "")
        Dim I As Integer
        Dim oldQshaft As Double
        Dim typedQshaft As String = sender.text
        I = LST_Tiebacks.SelectedIndex
        oldQshaft = Htemp(I).Qshaft
        ' The typed text is converted to Double on assignment into Qshaft. No Validating handler
        ' for TXT_Qshaft appears among these handlers.
        Htemp(I).Qshaft = sender.Text
    End Sub

#End Region

#End Region

End Class
