' Validates the wizard's support and excavation-stage text boxes as the user leaves each one,
' using WinForms Validating and Validated pairs. Each Validating handler parses the box and
' applies two kinds of checks. Hard limits show a message and then throw. "Typical range" checks
' ask Yes/No and may overwrite the text with the nearest bound. Any exception inside the Try sets
' e.Cancel, so focus stays in the box and ErrorProvider1 shows the message; the matching Validated
' handler clears that error once the value is accepted. Limits switch between feet and metres on
' the unit system flag, and some boxes cross-check each other: first support depth against
' cantilever depth, and vertical spacing h against temporary subgrade h2.
Imports VALRANO.MOD_3D_STR
Imports VALRANO.MOD_2D_Sections
Imports System.ComponentModel
Imports DeepExLinkCsharp
Imports GMap.NET
Imports GMap.NET.WindowsForms
Imports GMap.NET.WindowsForms.Markers
Imports GMap.NET.MapProviders
Imports GeometryLibNET
Partial Public Class FRM_Wizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Rejects excavation widths below 4 ft (unit system 1) or 1 m (any other value). A value equal
    ''' to the minimum passes because the test is a strict less-than. Example: 0.8 m shows the
    ''' warning, throws, and the Catch keeps focus in the box with the same text as its error.
    ''' </summary>
    Private Sub TXT_LB_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_Lb.Validating
        Try
            ' Runs before the conversion, and any exception it raises lands in the same Catch and
            ' cancels validation.
            ValidatePositiveNumber(sender)
            ' sender is Object, so .Text is late-bound; CType converts with the current culture
            ' and throws on non-numeric text, which also cancels.
            Dim doValue As Double = CType(sender.Text, Double)
            Dim doMinValue As Double
            Dim sUnit As String
            Dim sMyMsg As String
            If (Project3D.GeneralInfo.UnitSystem = 1) Then
                doMinValue = 4
                sUnit = "ft"
            Else
                doMinValue = 1
                sUnit = "m"
            End If
            If doValue < doMinValue Then
                sMyMsg = "The minimum excavation width must be greater than " & doMinValue & " " & sUnit
                MsgBox(sMyMsg, MsgBoxStyle.OkOnly, Title:="DEEP Warning:")
                ' Throwing after the message box turns the warning into a hard rejection: the
                ' Catch sets e.Cancel and records the same text on ErrorProvider1.
                Throw New Exception(sMyMsg)
            End If
        Catch ex As Exception
            ' Cancelling keeps focus in the box and suppresses the Validated event, so the error
            ' icon stays until an acceptable value is entered.
            e.Cancel = True
            Me.ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Runs only after Validating finished without cancelling; setting an empty error string
    ''' removes the ErrorProvider icon.
    ''' </summary>
    Private Sub TXT_Lfix_Validated(sender As Object, e As EventArgs) Handles TXT_Lfix.Validated
        Me.ErrorProvider1.SetError(sender, "")
        Dim nAns As Integer
    End Sub

    ''' <summary>
    ''' Advisory check of the tieback fixed length, applied only when CBX_Support index 0 is
    ''' selected. It never rejects a value by itself: a short length only prompts to replace it with
    ''' 15 ft or 5 m.
    ''' </summary>
    Private Sub TXT_Lfix_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_Lfix.Validating
        Try
            ValidatePositiveNumber(sender)
            Dim doValue As Double = CType(sender.Text, Double)
            Dim sMyMsg As String
            Dim sWarnTitle As String
            ' Title and prompt text switch to Italian when LangNumber is 1; any other value keeps
            ' English.
            sWarnTitle = MyProgName & ":  Warning"
            If LangNumber = 1 Then sWarnTitle = MyProgName & ":  Avviso"
            Dim nAns As Integer
            ' Unlike the other handlers here, the unit system comes from the design section
            ' indexed by nSectionCur rather than from Project3D.GeneralInfo, so that index must be
            ' valid when this runs.
            If Project3D.DesignSections(nSectionCur).MyInfo.UnitSystem = 1 Then
                If doValue < 15 And CBX_Support.SelectedIndex = 0 Then
                    sMyMsg = "NOTE: Typical Tieback fixed lengths >= 15 ft " & vbCrLf
                    sMyMsg += "Do you want to use 15 ft?"
                    If LangNumber = 1 Then
                        sMyMsg = "Normalmente la lunghezza del bulbo è >= 15 ft" & vbCrLf
                        sMyMsg += "Si vuole impostare 15 ft?"
                    End If
                    nAns = MsgBox(sMyMsg, MsgBoxStyle.YesNo, sWarnTitle)
                    If nAns = MsgBoxResult.Yes Then
                        ' Assigning a number to the late-bound Text stores its string form.
                        ' Setting Text does not raise Validating again, so the replacement is
                        ' accepted without re-checking.
                        sender.Text = 15
                    End If
                End If
            Else
                ' Example: metric, tieback, 3 entered → prompt appears. Yes writes "5"; No keeps
                ' 3, and validation still succeeds.
                If doValue < 5 And CBX_Support.SelectedIndex = 0 Then
                    sMyMsg = "NOTE: Typical Tieback fixed lengths >= 5 m " & vbCrLf
                    sMyMsg += "Do you want to use 5 m?"
                    If LangNumber = 1 Then
                        sMyMsg = "Normalmente la lunghezza del bulbo è >= 5 m" & vbCrLf
                        sMyMsg += "Si vuole impostare 5 m?"
                    End If
                    nAns = MsgBox(sMyMsg, MsgBoxStyle.YesNo, sWarnTitle)
                    If nAns = MsgBoxResult.Yes Then
                        sender.Text = 5
                    End If
                End If
            End If
        Catch ex As Exception
            e.Cancel = True
            Me.ErrorProvider1.SetError(sender, ex.Message)
        End Try

    End Sub

    Private Sub TXT_Angle_Validated(sender As Object, e As EventArgs) Handles TXT_Angle.Validated
        Me.ErrorProvider1.SetError(sender, "")
        Dim nAns As Integer
    End Sub

    ''' <summary>
    ''' Hard range of 0 to 65 degrees inclusive. ValidateNumber is used here rather than the
    ''' positive-number variant, so 0 reaches the range test.
    ''' </summary>
    Private Sub TXT_Angle_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_Angle.Validating
        Const dblAngleMin As Double = 0.0
        Const dblAngleMax As Double = 65.0

        Try
            ValidateNumber(sender)
            Dim doValue As Double = CType(sender.Text, Double)
            Dim sMyMsg As String
            ' Example: 70 fails the upper bound and -1 fails the lower bound, while 65 itself
            ' passes; either failure shows the message and cancels.
            If doValue < dblAngleMin Or doValue > dblAngleMax Then
                sMyMsg = "NOTE: Angle has to be between " & dblAngleMin & " deg " & dblAngleMax & " deg"
                MsgBox(sMyMsg, MsgBoxStyle.OkOnly, MyProgName & ": INVALID ANGLE")
                Throw New Exception(sMyMsg)
            End If
        Catch ex As Exception
            e.Cancel = True
            Me.ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    Private Sub TXT_AngleB_Validated(sender As Object, e As EventArgs) Handles TXT_AngleB.Validated
        Me.ErrorProvider1.SetError(sender, "")
        Dim nAns As Integer
    End Sub

    ''' <summary>
    ''' Same scheme as TXT_Angle_Validating, but with a 60 degree ceiling.
    ''' </summary>
    Private Sub TXT_AngleB_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_AngleB.Validating
        Const dblAngleMin As Double = 0.0
        Const dblAngleMax As Double = 60.0

        Try
            ValidateNumber(sender)
            Dim doValue As Double = CType(sender.Text, Double)
            Dim sMyMsg As String
            If doValue < dblAngleMin Or doValue > dblAngleMax Then
                sMyMsg = "NOTE: Angle has to be between " & dblAngleMin & " deg " & dblAngleMax & " deg"
                MsgBox(sMyMsg, MsgBoxStyle.OkOnly, MyProgName & ": INVALID ANGLE")
                Throw New Exception(sMyMsg)
            End If
        Catch ex As Exception
            e.Cancel = True
            Me.ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub


    Private Sub TXT_S_Validated(sender As Object, e As EventArgs) Handles TXT_S.Validated
        Me.ErrorProvider1.SetError(sender, "")
        Dim nAns As Integer
        Dim sVal As String
        sVal = sender.text
    End Sub

    ''' <summary>
    ''' Checks horizontal support spacing against a typical range that depends on CBX_Support. Index
    ''' 0 (Tieback) uses 3–12 ft or 1–4 m; index 1 (Strut) uses 8–25 ft or 2–7 m. Any other index
    ''' leaves bCheck False, so only the positive-number check applies.
    ''' </summary>
    Private Sub TXT_S_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_S.Validating
        Dim doNewValue As Double
        Dim doMinValue As Double
        Dim doMaxValue As Double
        Dim sType As String
        Dim sMyMsg As String
        Dim sUnit As String
        Dim nAns As Integer
        Dim doAnchorSpacing As Double
        Dim bCheck As Boolean = False

        Try
            ValidatePositiveNumber(sender)
            ' Implicit late-bound conversion of the text to Double; a non-numeric string throws
            ' here and cancels.
            doAnchorSpacing = sender.Text
            If CBX_Support.SelectedIndex = 0 Then
                sType = "Tieback"
                bCheck = True
                If Project3D.GeneralInfo.UnitSystem = 1 Then
                    doMinValue = 3
                    doMaxValue = 12
                    sUnit = "ft"
                Else
                    doMinValue = 1
                    sUnit = "m"
                    doMaxValue = 4
                End If
            End If
            If CBX_Support.SelectedIndex = 1 Then
                sType = "Strut"
                bCheck = True
                If Project3D.GeneralInfo.UnitSystem = 1 Then
                    doMinValue = 8
                    doMaxValue = 25
                    sUnit = "ft"
                Else
                    doMinValue = 2
                    sUnit = "m"
                    doMaxValue = 7
                End If
            End If
            ' An out-of-range spacing is only advisory. Nothing is thrown, so answering No keeps
            ' the typed value.
            If bCheck Then
                If doAnchorSpacing < doMinValue Or doAnchorSpacing > doMaxValue Then
                    sMyMsg = "Typical " & sType & " spacing is between " & doMinValue & " " & sUnit & " and " & doMaxValue & " " & sUnit
                    sMyMsg += vbCrLf
                    ' The bound offered is the one that was crossed. Example: a metric strut at 9
                    ' m exceeds 7, so the prompt asks about 7 m, and Yes writes 7.
                    If doAnchorSpacing > doMaxValue Then
                        sMyMsg += "Do you want to use " & doMaxValue & " " & sUnit & " ?"
                        doNewValue = doMaxValue
                    Else
                        sMyMsg += "Do you want to use " & doMinValue & " " & sUnit & " ?"
                        doNewValue = doMinValue
                    End If
                    nAns = MsgBox(sMyMsg, MsgBoxStyle.YesNo, Title:="DEEP Warning:")
                    If nAns = MsgBoxResult.Yes Then
                        sender.Text = doNewValue
                    End If
                End If
            End If
        Catch ex As Exception
            e.Cancel = True
            Me.ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub


    Private Sub TXT_K_Validated(sender As Object, e As EventArgs) Handles TXT_K.Validated
        Me.ErrorProvider1.SetError(sender, "")
        Dim nAns As Integer
    End Sub

    ''' <summary>
    ''' Only requires a positive number; assigning the text to doKValue forces a conversion, so
    ''' non-numeric text throws and cancels.
    ''' </summary>
    Private Sub TXT_K_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_K.Validating
        Dim doKValue As Double

        Try
            ValidatePositiveNumber(sender)
            doKValue = sender.Text
        Catch ex As Exception
            e.Cancel = True
            Me.ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Once the cantilever depth is accepted, pulls the first support depth up if it now lies
    ''' deeper. Example: CantD 10 with D1 at 12 → D1 becomes Round(0.9 × 10, 2) = 9.
    ''' </summary>
    Private Sub TXT_CantD_Validated(sender As Object, e As EventArgs) Handles TXT_CantD.Validated
        Me.ErrorProvider1.SetError(sender, "")
        Dim sVal As String = sender.text
        Dim doCant_D As Double = sender.text

        'Cross Check
        Dim dD1 As Double = CDbl(TXT_D1.Text)
        ' Precondition: TXT_D1 must already contain a number, since its text was converted with
        ' CDbl without a Try.
        If (dD1 > doCant_D) Then
            doCant_D = Math.Round(0.9 * doCant_D, 2)
            ' Only TXT_D1 changes; the reduced value is written straight into its text without
            ' passing through TXT_D1's own Validating.
            TXT_D1.Text = CStr(doCant_D)
        End If
    End Sub

    ''' <summary>
    ''' Advisory range for the cantilever excavation depth: 3–12 ft or 1–4 m. bCheck is a constant
    ''' True, so the range test always runs after the numeric check.
    ''' </summary>
    Private Sub TXT_CantD_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles TXT_CantD.Validating
        Dim doNewValue As Double
        Dim doMinValue As Double
        Dim doMaxValue As Double
        Dim sMyMsg As String
        Dim sUnit As String
        Dim nAns As Integer
        Dim doCantD As Double
        Const bCheck As Boolean = True

        Try
            ValidateNumber(sender)
            If Project3D.GeneralInfo.UnitSystem = 1 Then
                doMinValue = 3
                doMaxValue = 12
                sUnit = "ft"
            Else
                doMinValue = 1
                sUnit = "m"
                doMaxValue = 4
            End If
            doCantD = sender.Text
            If bCheck Then
                ' Example: imperial 2 ft is below 3, so 3 ft is offered; imperial 20 ft is offered
                ' 12 ft instead.
                If doCantD < doMinValue Or doCantD > doMaxValue Then
                    sMyMsg = "Typical cantilever excavation is between " & doMinValue & " " & sUnit & " and " & doMaxValue & " " & sUnit
                    sMyMsg += vbCrLf
                    If doCantD > doMaxValue Then
                        sMyMsg += "Do you want to use " & doMaxValue & " " & sUnit & " ?"
                        doNewValue = doMaxValue
                    Else
                        sMyMsg += "Do you want to use " & doMinValue & " " & sUnit & " ?"
                        doNewValue = doMinValue
                    End If
                    nAns = MsgBox(sMyMsg, MsgBoxStyle.YesNo, Title:="DEEP Warning:")
                    If nAns = MsgBoxResult.Yes Then
                        sender.Text = doNewValue
                    End If
                End If
            End If
        Catch ex As Exception
            e.Cancel = True
            Me.ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors the cross-check in TXT_CantD_Validated from the D1 side: a D1 deeper than the
    ''' cantilever depth is reset to 90% of that depth, rounded to two decimals.
    ''' </summary>
    Private Sub TXT_D1_Validated(sender As Object, e As EventArgs) Handles TXT_D1.Validated
        Me.ErrorProvider1.SetError(sender, "")
        Dim sVal As String = sender.text
        Dim doD1 As Double = sender.text

        'Cross Check
        Dim dD_Cant As Double = CDbl(TXT_CantD.Text)
        ' Reached when a snapped bound exceeds CantD. Example: metric CantD kept at 0.8 and D1
        ' typed 0.5 → the range prompt offers 1. Answering Yes makes D1 = 1, which exceeds 0.8, so
        ' D1 here becomes Round(0.9 × 0.8, 2) = 0.72.
        If (doD1 > dD_Cant) Then
            doD1 = Math.Round(0.9 * dD_Cant, 2)
            TXT_D1.Text = CStr(doD1)
        End If
    End Sub

    ''' <summary>
    ''' First support depth: a hard rule that it cannot lie deeper than the value in TXT_CantD,
    ''' followed by an advisory 3–12 ft or 1–4 m range.
    ''' </summary>
    Private Sub TXT_D1_Validating(sender As Object, e As CancelEventArgs) Handles TXT_D1.Validating
        Dim doNewValue As Double
        Dim doMinValue As Double
        Dim doMaxValue As Double
        Dim sMyMsg As String
        Dim sUnit As String
        Dim nAns As Integer
        Dim dD1 As Double
        Const bCheck As Boolean = True

        Try
            ValidatePositiveNumber(sender)
            If Project3D.GeneralInfo.UnitSystem = 1 Then
                doMinValue = 3
                doMaxValue = 12
                sUnit = "ft"
            Else
                doMinValue = 1
                sUnit = "m"
                doMaxValue = 4
            End If
            dD1 = sender.Text
            Dim doCantD As Double
            ' TXT_CantD must hold numeric text; otherwise CDbl throws, and this box is cancelled
            ' with that conversion message.
            doCantD = CDbl(TXT_CantD.Text)
            'Cross Check
            If (dD1 > doCantD) Then
                ' Equal depths pass; only a strictly deeper first support is rejected. Example:
                ' CantD 3 m with D1 at 3.5 m → warning and cancel.
                sMyMsg = "First Support level can not be below cantilever excavation of " & CStr(doCantD) & " " & sUnit

                MsgBox(sMyMsg, MsgBoxStyle.OkOnly, Title:="DEEP Warning:")
                Throw New Exception(sMyMsg)
            End If
            ' The hard check runs first, so the range prompt only sees depths not below the
            ' cantilever level. A snapped bound can still exceed it, and TXT_D1_Validated corrects
            ' that case.
            If bCheck Then
                If dD1 < doMinValue Or dD1 > doMaxValue Then
                    sMyMsg = "Typical  first support " & doMinValue & " " & sUnit & " and " & doMaxValue & " " & sUnit
                    sMyMsg += vbCrLf
                    If dD1 > doMaxValue Then
                        sMyMsg += "Do you want to use " & doMaxValue & " " & sUnit & " ?"
                        doNewValue = doMaxValue
                    Else
                        sMyMsg += "Do you want to use " & doMinValue & " " & sUnit & " ?"
                        doNewValue = doMinValue
                    End If
                    nAns = MsgBox(sMyMsg, MsgBoxStyle.YesNo, Title:="DEEP Warning:")
                    If nAns = MsgBoxResult.Yes Then
                        sender.Text = doNewValue
                    End If
                End If
            End If
        Catch ex As Exception
            e.Cancel = True
            Me.ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    Private Sub TXT_h_Validated(sender As Object, e As EventArgs) Handles TXT_h.Validated
        Me.ErrorProvider1.SetError(sender, "")
        Dim sVal As String = sender.text
        Dim dh As Double = sender.text
    End Sub

    ''' <summary>
    ''' Vertical support spacing h: a hard rule that h is at least h2 from TXT_h2, then an advisory
    ''' range of 6–15 ft or 2–5 m.
    ''' </summary>
    Private Sub TXT_h_Validating(sender As Object, e As CancelEventArgs) Handles TXT_h.Validating
        Dim doNewValue As Double
        Dim doMinValue As Double
        Dim doMaxValue As Double
        Dim sMyMsg As String
        Dim sUnit As String
        Dim nAns As Integer
        Dim Ddh As Double
        Const bCheck As Boolean = True

        Try
            ValidateNumber(sender)
            If Project3D.GeneralInfo.UnitSystem = 1 Then
                doMinValue = 6
                doMaxValue = 15
                sUnit = "ft"
            Else
                doMinValue = 2
                sUnit = "m"
                doMaxValue = 5
            End If
            Ddh = sender.Text
            Dim doh2 As Double
            ' TXT_h2 must be numeric here, since a conversion failure cancels this box instead.
            doh2 = CDbl(TXT_h2.Text)
            'Cross Check
            If (Ddh < doh2) Then
                ' Equal values pass. Example: h2 at 1 m with h at 0.5 m → rejected.
                sMyMsg = "Support vertical spacing can not be smaller than h2 " & CStr(doh2) & " " & sUnit
                MsgBox(sMyMsg, MsgBoxStyle.OkOnly, Title:="DEEP Warning:")
                Throw New Exception(sMyMsg)
            End If
            If bCheck Then
                If Ddh < doMinValue Or Ddh > doMaxValue Then
                    sMyMsg = "Typical vertical support spacing is between " & doMinValue & " " & sUnit & " and " & doMaxValue & " " & sUnit
                    sMyMsg += vbCrLf
                    ' Example: metric 6 m is offered 5 m, and 1.5 m is offered 2 m.
                    If Ddh > doMaxValue Then
                        sMyMsg += "Do you want to use " & doMaxValue & " " & sUnit & " ?"
                        doNewValue = doMaxValue
                    Else
                        sMyMsg += "Do you want to use " & doMinValue & " " & sUnit & " ?"
                        doNewValue = doMinValue
                    End If
                    nAns = MsgBox(sMyMsg, MsgBoxStyle.YesNo, Title:="DEEP Warning:")
                    If nAns = MsgBoxResult.Yes Then
                        sender.Text = doNewValue
                    End If
                End If
            End If
        Catch ex As Exception
            e.Cancel = True
            Me.ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    Private Sub TXT_h2_Validated(sender As Object, e As EventArgs) Handles TXT_h2.Validated
        Me.ErrorProvider1.SetError(sender, "")
        Dim nAns As Integer
        Dim sVal As String = sender.text
        Dim doh2 As Double = sender.text
        Dim doh As Double = CDbl(TXT_h2.Text)
    End Sub

    ''' <summary>
    ''' Temporary subgrade h2 gets a hard cap: the smaller of the unit maximum (4 ft or 1 m) and
    ''' half of h, rounded to two decimals. An advisory range starting at 0 follows.
    ''' </summary>
    Private Sub TXT_h2_Validating(sender As Object, e As CancelEventArgs) Handles TXT_h2.Validating
        Dim doNewValue As Double
        Dim doMinValue As Double
        Dim doMaxValue As Double
        Dim sMyMsg As String
        Dim sUnit As String
        Dim nAns As Integer
        Dim Ddh As Double
        Dim doH_Cant As Double
        Const bCheck As Boolean = True

        Try
            ValidateNumber(sender)
            If Project3D.GeneralInfo.UnitSystem = 1 Then
                doMinValue = 0
                doMaxValue = 4
                sUnit = "ft"
            Else
                doMinValue = 0
                sUnit = "m"
                doMaxValue = 1
            End If
            Ddh = sender.Text 'THIS is H2
            ' Reads TXT_h, the spacing validated above; it must be numeric, or the conversion
            ' cancels this box.
            doH_Cant = CDbl(TXT_h.Text)

            'Cross Check
            Dim doH2_Max As Double = Math.Min(doMaxValue, Math.Round(doH_Cant / 2, 2))
            ' Example: metric h of 1.5 → cap Min(1, 0.75) = 0.75, so 0.9 is rejected. With h at 4,
            ' the cap is Min(1, 2) = 1.
            If (Ddh > doH2_Max) Then
                sMyMsg = "Temporary subgrade can not be greaten than  " & doH2_Max & " " & sUnit
                MsgBox(sMyMsg, MsgBoxStyle.OkOnly, Title:=MyProgName & ":  Warning:")
                Throw New Exception(sMyMsg)
            End If
            ' Because the cap never exceeds doMaxValue, any value above the maximum has already
            ' thrown. This prompt is therefore reached only for values below 0, and it offers 0.
            If bCheck Then
                If Ddh < doMinValue Or Ddh > doMaxValue Then
                    sMyMsg = "Temporary subgrade is between " & doMinValue & " " & sUnit & " and " & doMaxValue & " " & sUnit
                    sMyMsg += vbCrLf
                    If Ddh > doMaxValue Then
                        sMyMsg += "Do you want to use " & doMaxValue & " " & sUnit & " ?"
                        doNewValue = doMaxValue
                    Else
                        sMyMsg += "Do you want to use " & doMinValue & " " & sUnit & " ?"
                        doNewValue = doMinValue
                    End If
                    nAns = MsgBox(sMyMsg, MsgBoxStyle.YesNo, Title:=MyProgName & ":  Warning:")
                    If nAns = MsgBoxResult.Yes Then
                        sender.Text = doNewValue
                    End If
                End If
            End If
        Catch ex As Exception
            e.Cancel = True
            Me.ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Accepting the count truncates it with Int, e.g. 3.7 becomes 3. Negative values were already
    ''' rejected during Validating.
    ''' </summary>
    Private Sub TXT_Nsup_Validated(sender As Object, e As EventArgs)
        Me.ErrorProvider1.SetError(sender, "")
        Dim sVal As String = sender.text
        Dim doNSup As Double = sender.text
        sender.Text = Int(doNSup)
    End Sub

    ''' <summary>
    ''' Number of supports: negatives are rejected outright, and more than 10 prompts to use 10.
    ''' </summary>
    Private Sub TXT_NSup_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        Dim doNewValue As Double
        Dim doMinValue As Double
        Dim doMaxValue As Double
        Dim sMyMsg As String
        Dim sUnit As String
        Dim nAns As Integer
        Dim Ddh As Double
        Dim doH_Cant As Double
        Const bCheck As Boolean = True

        Try
            ValidateNumber(sender)
            doMinValue = 0
            doMaxValue = 10
            sUnit = " supports "
            Ddh = sender.Text

            'Cross Check
            Dim doMaxSupports As Double = Math.Min(doMaxValue, Math.Round(doH_Cant / 2, 2))
            ' Only values below 0 throw here; 0 itself is accepted.
            If (Ddh < 0) Then
                sMyMsg = "Number of supports  must be greater than 0."
                MsgBox(sMyMsg, MsgBoxStyle.OkOnly, Title:="DEEP Warning:")
                Throw New Exception(sMyMsg)
            End If
            If bCheck Then
                ' Negative counts have already thrown, so this prompt only fires for counts above
                ' 10.
                If Ddh < doMinValue Or Ddh > doMaxValue Then
                    sMyMsg = "Most excavation have between " & doMinValue & " " & sUnit & " and " & doMaxValue & " " & sUnit
                    sMyMsg += vbCrLf
                    If Ddh > doMaxValue Then
                        sMyMsg += "Do you want to use " & doMaxValue & " " & sUnit & " ?"
                        doNewValue = doMaxValue
                    Else
                        sMyMsg += "Do you want to use " & doMinValue & " " & sUnit & " ?"
                        doNewValue = doMinValue
                    End If
                    nAns = MsgBox(sMyMsg, MsgBoxStyle.YesNo, Title:="DEEP Warning:")
                    If nAns = MsgBoxResult.Yes Then
                        sender.Text = doNewValue
                    End If
                End If
            End If
        Catch ex As Exception
            e.Cancel = True
            Me.ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    Private Sub TXT_q_Validated(sender As Object, e As EventArgs)
        Me.ErrorProvider1.SetError(sender, "")
        Dim sVal As String = sender.text
    End Sub

    ''' <summary>
    ''' Surcharge q has a minimum of 0 in both unit systems, labelled ksf or kPa. Negative values
    ''' are rejected, and 0 is allowed.
    ''' </summary>
    Private Sub TXT_q_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs)
        Dim doValue As Double

        Try
            ValidateNumber(sender)
            doValue = sender.Text
            Dim doMinValue As Double
            Dim sUnit As String
            Dim sMyMsg As String
            If Project3D.GeneralInfo.UnitSystem = 1 Then
                doMinValue = 0
                sUnit = "ksf"
            Else
                doMinValue = 0
                sUnit = "kPa"
            End If
            If doValue < doMinValue Then
                sMyMsg = "The minimum surcharge must be >= " & doMinValue & " " & sUnit
                MsgBox(sMyMsg, MsgBoxStyle.OkOnly, Title:="DEEP Warning:")
                Throw New Exception(sMyMsg)
            End If
        Catch ex As Exception
            e.Cancel = True
            Me.ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

End Class
