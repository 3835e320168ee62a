''' <summary>
''' Edits one pile-setting record through a modal dialog, and can also describe its own controls
''' into an XML document. The index constructor copies PileSettings(MyIndex) into the controls,
''' shows the form modally, and copies the controls back only when OK set GetVals. It then calls
''' Project3D.ResetALLDesignSections. Each text box has a Validating handler that rejects or
''' questions the entry, cancelling the focus change and showing the reason through ErrorProvider1.
''' A matching Validated handler clears that error. Checkbox and combo handlers show or hide the
''' inputs that depend on them.
''' </summary>
Public Class FRM_PileSettings
    ''' <summary>
    ''' Set by the OK and Cancel buttons and read by the index constructor after ShowDialog returns;
    ''' closing the window any other way leaves it False, so nothing is written back.
    ''' </summary>
    Public GetVals As Boolean = False

    ''' <summary>
    ''' Builds the form only to record its controls in the XML node; the dialog is never shown and
    ''' no pile setting is loaded.
    ''' </summary>
    Sub New(ByRef xDoc As Xml.XmlDocument, ByRef node As Xml.XmlElement)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        InitFormLocale()

        AddControlFormToXml(Me, xDoc, node)

    End Sub

    ''' <summary>
    ''' Runs the whole edit cycle inside the constructor, so a caller only has to construct the form
    ''' with the index of the setting to edit; MyIndex is only read.
    ''' </summary>
    Sub New(ByRef MyIndex As Integer)

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        InitFormLocale()

        ' Filled before the dialog opens, so the Validating handlers that compare two boxes (Clim1
        ' against Clim2) see the stored values from the start.
        UpdatePileForm(PileSettings(MyIndex))

        'only MY units
        LAB_L1.Text = Project3D.GeneralInfo.UnitL

        ' Blocks until BTNok or BTNcancel hides the form, which ends the modal loop and returns
        ' here.
        Me.ShowDialog()

        If GetVals = True Then

            ' Copies the controls onto the stored setting, and only then resets the design
            ' sections, so a cancelled dialog leaves both untouched.
            GetPileSettings(PileSettings(MyIndex))
            Project3D.ResetALLDesignSections()
        End If

        Me.Hide()
    End Sub


    ''' <summary>
    ''' Numbers are assigned straight to Text and are converted implicitly to strings. If any line
    ''' throws, the full exception text is shown and every control after that line keeps its
    ''' designer value.
    ''' </summary>
    Private Sub UpdatePileForm(ByVal MyT As PileSetting)
        Try
            'safety factors
            TXT_FSall.Text = MyT.FSallow
            TXT_FSeq.Text = MyT.FSeq
            TXT_FSbear.Text = MyT.FSbear
            ' The setting is a fraction of compression skin friction; the box shows it in percent.
            TXT_TensionPR.Text = MyT.TensionRP * 100
            'skin friction limit
            CHK_LimitSkin.Checked = MyT.LimitSkinFriction
            TXT_mLIM.Text = MyT.mSkin
            'end bearing
            CHK_PlugPipes.Checked = MyT.PlugInPipes
            CHK_UseEndBearing.Checked = MyT.IncludeEndBearing
            CHK_UseHbeamHead.Checked = MyT.UseFullTip
            'soil to soil
            CHK_UseSoilBonds.Checked = MyT.UseBonds


            'settings for Safety input
            TXT_Ca1.Text = MyT.aC1
            TXT_Ca2.Text = MyT.aC2
            TXT_Cdens.Text = MyT.Cmult
            TXT_DFR_dens.Text = MyT.DFRmult

            TXT_Clim1.Text = MyT.Clim1
            TXT_Clim2.Text = MyT.Clim2

            CHK_Cdens.Checked = MyT.UseC_mult
            CHK_FRdens.Checked = MyT.UseDFR_mult
            CHK_UseAdhesion.Checked = MyT.UseAdhesionFactors

            TXT_DFRPconc.Text = MyT.DFRPconc
            TXT_DFRPsteel.Text = MyT.DFRPsteel

            TXT_DFR_dens.Text = MyT.DFRmult
            TXT_Cdens.Text = MyT.Cmult

            ' The stored integer is used as the combo index; setting it raises
            ' SelectedIndexChanged, which shows the depth box for index 3.
            CBX_IgnoreDriveResType.SelectedIndex = MyT.IgnoreResistanceAboveEXC_TYPE
            TXT_DepthIgnore.Text = MyT.DepthIgnoreRES
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try


    End Sub

    ''' <summary>
    ''' Hiding rather than closing ends ShowDialog while keeping the controls readable for
    ''' GetPileSettings.
    ''' </summary>
    Private Sub BTNOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTNok.Click
        GetVals = True
        Me.Hide()
    End Sub

    Private Sub BTNCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTNcancel.Click
        GetVals = False
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Shared check for the bounded boxes; sender is late-bound, so it works on any control with
    ''' Text. Blank, non-numeric and negative input each throws an exception whose message the
    ''' caller puts on ErrorProvider1; zero passes. Example: "-2" is numeric but fails with "Enter a
    ''' positive value".
    ''' </summary>
    Private Sub ValidatePositiveNumber(ByVal sender As Object)

        If sender.Text.Length = 0 Then
            Throw New Exception("This is a required field")
        End If

        Dim MyString As String
        MyString = sender.Text
        Dim myNumberisValid As Boolean = IsNumeric(MyString)
        If Not myNumberisValid Then
            Throw New Exception("Enter a numeric value")
        End If


        If myNumberisValid Then
            Dim MyNumber As Double
            ' Safe to convert here because IsNumeric has already passed.
            MyNumber = sender.Text

            If MyNumber < 0 Then
                Throw New Exception("Enter a positive value")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Looser check for boxes that may be negative: a blank box is filled with "0" instead of being
    ''' rejected, and any numeric text passes.
    ''' </summary>
    Private Sub ValidateNumber(ByVal sender As Object)

        If sender.Text.Length = 0 Then
            sender.Text = "0"
        Else
            Dim MyString As String
            MyString = sender.Text
            Dim myNumberisValid As Boolean = IsNumeric(MyString)
            If Not myNumberisValid Then
                Throw New Exception("Enter a numeric value")
            End If
        End If


    End Sub


    ''' <summary>
    ''' Clears the message left by a failed earlier attempt once the box validates.
    ''' </summary>
    Private Sub TXT_CA1_Validated(sender As Object, e As EventArgs) Handles TXT_Ca1.Validated
        ErrorProvider1.SetError(sender, "")
    End Sub

    ''' <summary>
    ''' Adhesion factor must lie from 0 to 1 inclusive; 1.0 passes and 1.01 is rejected. Cancelling
    ''' keeps the focus in the box until it is corrected.
    ''' </summary>
    Private Sub TXT_CA1_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles TXT_Ca1.Validating

        Try
            ValidatePositiveNumber(sender)

            Dim MyNumber As Double
            MyNumber = sender.Text

            If MyNumber > 1.0 Then
                Dim mymsg As String = "Adhesion factor has to be smaller than 1"
                Throw New Exception(mymsg)
            End If
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    Private Sub TXT_CA2_Validated(sender As Object, e As EventArgs) Handles TXT_Ca2.Validated
        ErrorProvider1.SetError(sender, "")
    End Sub

    Private Sub TXT_CA2_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles TXT_Ca2.Validating

        Try
            ValidatePositiveNumber(sender)

            Dim MyNumber As Double
            MyNumber = sender.Text

            If MyNumber > 1.0 Then
                Dim mymsg As String = "Adhesion factor has to be smaller than 1"
                Throw New Exception(mymsg)
            End If
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    Private Sub TXT_DFRDENS_Validated(sender As Object, e As EventArgs) Handles TXT_DFR_dens.Validated
        ErrorProvider1.SetError(sender, "")
    End Sub

    ''' <summary>
    ''' Values above 1.5 are not rejected outright: the user is asked, OK keeps the value, and
    ''' Cancel turns the question text into the error shown on the box.
    ''' </summary>
    Private Sub TXT_DFRDENS_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles TXT_DFR_dens.Validating

        Try
            ValidatePositiveNumber(sender)

            Dim MyNumber As Double
            MyNumber = sender.Text

            If MyNumber > 1.5 Then
                Dim mymsg As String = "Typical densification factors are less than 1.5" & vbNewLine
                Dim ansval As Integer
                mymsg = mymsg & "Do you want to keep " & MyNumber & "?"
                ansval = MsgBox(mymsg, MsgBoxStyle.OkCancel, MyProgName & ": Unreasonable densification factor")
                If ansval = MsgBoxResult.Ok Then
                    'ok keep the value
                Else
                    Throw New Exception(mymsg)
                End If

            End If

        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try

    End Sub

    Private Sub TXT_CDENS_Validated(sender As Object, e As EventArgs) Handles TXT_Cdens.Validated
        ErrorProvider1.SetError(sender, "")
    End Sub

    Private Sub TXT_CDENS_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles TXT_Cdens.Validating
        Try
            ValidatePositiveNumber(sender)

            Dim MyNumber As Double
            MyNumber = sender.Text

            If MyNumber > 1.5 Then
                Dim mymsg As String = "Typical densification factors are less than 1.5" & vbNewLine
                Dim ansval As Integer
                mymsg = mymsg & "Do you want to keep " & MyNumber & "?"
                ansval = MsgBox(mymsg, MsgBoxStyle.OkCancel, MyProgName & ": Unreasonable densification factor")
                If ansval = MsgBoxResult.Ok Then
                    'ok keep the value
                Else
                    Throw New Exception(mymsg)
                End If

            End If

        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    Private Sub TXT_Clim1_Validated(sender As Object, e As EventArgs) Handles TXT_Clim1.Validated
        ErrorProvider1.SetError(sender, "")
    End Sub

    ''' <summary>
    ''' Clim2 is converted before this box is checked, so a non-numeric Clim2 makes this box fail
    ''' with the conversion message. Equal limits pass; Clim1 = 5 with Clim2 = 3 is rejected.
    ''' </summary>
    Private Sub TXT_Clim1_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles TXT_Clim1.Validating
        Try

            Dim Number2 As Double
            Number2 = TXT_Clim2.Text


            ValidatePositiveNumber(sender)

            Dim MyNumber As Double
            MyNumber = sender.Text

            If MyNumber > Number2 Then
                Dim mymsg As String = "Limite Clim1 must be smaller than " & Number2
                Throw New Exception(mymsg)

            End If

        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    Private Sub TXT_Clim2_Validated(sender As Object, e As EventArgs) Handles TXT_Clim2.Validated
        ErrorProvider1.SetError(sender, "")
    End Sub

    ''' <summary>
    ''' Mirror of the Clim1 check: Clim2 may equal Clim1 but not be smaller, and a non-numeric Clim1
    ''' makes this box fail.
    ''' </summary>
    Private Sub TXT_Clim2_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles TXT_Clim2.Validating
        Try
            Dim Number1 As Double
            Number1 = TXT_Clim1.Text

            ValidatePositiveNumber(sender)

            Dim MyNumber As Double
            MyNumber = sender.Text

            If MyNumber < Number1 Then
                Dim mymsg As String = "Limit Clim2 must be greater than " & Number1
                Throw New Exception(mymsg)

            End If

        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' One Validated handler clears the error for all three safety-factor boxes, while their
    ''' Validating checks are split by threshold.
    ''' </summary>
    Private Sub TXT_FSgeo_Validated(sender As Object, e As EventArgs) Handles TXT_FSall.Validated, TXT_FSbear.Validated, TXT_FSeq.Validated
        ErrorProvider1.SetError(sender, "")
    End Sub

    ''' <summary>
    ''' Operating safety factors below 3 need confirmation; for example 2.5 raises the prompt, and
    ''' Cancel keeps the box invalid.
    ''' </summary>
    Private Sub TXT_FSgeo_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles TXT_FSall.Validating, TXT_FSbear.Validating
        Try
            ValidatePositiveNumber(sender)

            Dim MyNumber As Double
            MyNumber = sender.Text

            If MyNumber < 3 Then
                Dim mymsg As String = "Typical safety factors for operating conditions are 3 or greater" & vbNewLine
                Dim ansval As Integer
                mymsg = mymsg & "Do you want to keep " & MyNumber & "?"
                ansval = MsgBox(mymsg, MsgBoxStyle.OkCancel, MyProgName & ": Warning Allowable Pile Safety Factor")
                If ansval = MsgBoxResult.Ok Then
                    'ok keep the value
                Else
                    Throw New Exception(mymsg)
                End If

            End If

        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The earthquake box uses the lower threshold of 2, so 2.5 passes without a prompt here.
    ''' </summary>
    Private Sub TXT_FSgeoEQ_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles TXT_FSeq.Validating
        Try
            ValidatePositiveNumber(sender)

            Dim MyNumber As Double
            MyNumber = sender.Text

            If MyNumber < 2 Then
                Dim mymsg As String = "Typical safety factors for EARTHQUAKE conditions are 2 or greater" & vbNewLine
                Dim ansval As Integer
                mymsg = mymsg & "Do you want to keep " & MyNumber & "?"
                ansval = MsgBox(mymsg, MsgBoxStyle.OkCancel, MyProgName & ": Warning Earthquake Pile Safety Factor")
                If ansval = MsgBoxResult.Ok Then
                    'ok keep the value
                Else
                    Throw New Exception(mymsg)
                End If

            End If

        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    Private Sub TXT_mSkin_Validated(sender As Object, e As EventArgs) Handles TXT_mLIM.Validated
        ErrorProvider1.SetError(sender, "")
    End Sub

    ''' <summary>
    ''' Values outside 10 to 20 need confirmation; both 10 and 20 themselves pass silently.
    ''' </summary>
    Private Sub TXT_mLIM_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles TXT_mLIM.Validating
        Try
            ValidatePositiveNumber(sender)

            Dim MyNumber As Double
            MyNumber = sender.Text

            If MyNumber > 20 Or MyNumber < 10 Then
                Dim mymsg As String = "Typical safety factors for operating conditions are between 10 to 20 x pile diameters." & vbNewLine
                Dim ansval As Integer
                mymsg = mymsg & "Do you want to keep " & MyNumber & "?"
                ansval = MsgBox(mymsg, MsgBoxStyle.OkCancel, MyProgName & ": Suggested theory values/limitations")
                If ansval = MsgBoxResult.Ok Then
                    'ok keep the value
                Else
                    Throw New Exception(mymsg)
                End If

            End If

        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try

    End Sub

    Private Sub TXT_TPR_Validated(sender As Object, e As EventArgs) Handles TXT_TensionPR.Validated
        ErrorProvider1.SetError(sender, "")
    End Sub

    ''' <summary>
    ''' Two tiers on a percent value: above 100 a message is shown and the entry is rejected
    ''' whatever button is pressed; above 50 up to 100 the user may keep it. Example: 75 prompts,
    ''' 120 is refused.
    ''' </summary>
    Private Sub TXT_TPR_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles TXT_TensionPR.Validating
        Try
            ValidatePositiveNumber(sender)
            Dim MyNumber As Double
            MyNumber = sender.Text

            If MyNumber > 100 Then
                Dim mymsg As String = "Typical pile resistance from shaft in tension must be 100% or smaller." & vbNewLine
                Dim ansval As Integer
                ansval = MsgBox(mymsg, MsgBoxStyle.OkCancel, MyProgName & ": Warning")
                Throw New Exception(mymsg)

            End If

            If MyNumber > 50 Then
                Dim mymsg As String = "Typical pile resistance from shaft in tension is usually taken as 50% of compression." & vbNewLine
                Dim ansval As Integer
                mymsg = mymsg & "Do you want to keep " & MyNumber & "% ?"
                ansval = MsgBox(mymsg, MsgBoxStyle.OkCancel, MyProgName & ": Warning")
                If ansval = MsgBoxResult.Ok Then
                    'ok keep the value
                Else
                    Throw New Exception(mymsg)
                End If

            End If

        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    Private Sub TXT_Num_Validated(sender As Object, e As EventArgs) Handles TXT_DFRPconc.Validated, TXT_DFRPsteel.Validated, TXT_DepthIgnore.Validated
        ErrorProvider1.SetError(sender, "")
    End Sub

    ''' <summary>
    ''' These three boxes accept negative numbers, and a blank entry becomes 0 rather than an error.
    ''' </summary>
    Private Sub TXT_Num_Validating(sender As Object, e As System.ComponentModel.CancelEventArgs) Handles TXT_DFRPconc.Validating, TXT_DFRPsteel.Validating, TXT_DepthIgnore.Validating
        Try
            ValidateNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Converts every box with CDbl, including boxes hidden by their checkboxes, so it relies on
    ''' each box still holding numeric text. The tension box is divided back into a fraction, e.g.
    ''' 50 becomes 0.5.
    ''' </summary>
    Private Sub GetPileSettings(ByVal myT As PileSetting)

        'safety factors
        myT.FSallow = CDbl(TXT_FSall.Text)
        myT.FSeq = CDbl(TXT_FSeq.Text)
        myT.FSbear = CDbl(TXT_FSbear.Text)
        myT.TensionRP = CDbl(TXT_TensionPR.Text) / 100
        'skin friction limit
        myT.LimitSkinFriction = CHK_LimitSkin.Checked
        myT.mSkin = CDbl(TXT_mLIM.Text)
        'end bearing
        myT.PlugInPipes = CHK_PlugPipes.Checked
        myT.IncludeEndBearing = CHK_UseEndBearing.Checked
        myT.UseFullTip = CHK_UseHbeamHead.Checked
        'soil to soil
        myT.UseBonds = CHK_UseSoilBonds.Checked


        'settings for Safety input
        myT.aC1 = CDbl(TXT_Ca1.Text)
        myT.aC2 = CDbl(TXT_Ca2.Text)
        myT.Cmult = CDbl(TXT_Cdens.Text)
        myT.DFRmult = CDbl(TXT_DFR_dens.Text)

        myT.Clim1 = CDbl(TXT_Clim1.Text)
        myT.Clim2 = CDbl(TXT_Clim2.Text)


        myT.UseC_mult = CHK_Cdens.Checked
        myT.UseDFR_mult = CHK_FRdens.Checked
        myT.UseAdhesionFactors = CHK_UseAdhesion.Checked

        myT.DFRmult = CDbl(TXT_DFR_dens.Text)
        myT.Cmult = CDbl(TXT_Cdens.Text)

        myT.DFRPconc = CDbl(TXT_DFRPconc.Text)
        myT.DFRPsteel = CDbl(TXT_DFRPsteel.Text)

        myT.IgnoreResistanceAboveEXC_TYPE = CBX_IgnoreDriveResType.SelectedIndex
        myT.DepthIgnoreRES = CDbl(TXT_DepthIgnore.Text)

    End Sub

    'locale
    Private Sub InitFormLocale()
        ' Delegates to the module routine of the same name, passing the whole form.
        MOD_Localization.InitFormLocale(Me)
    End Sub

    ''' <summary>
    ''' CheckedChanged fires only when the value actually changes, so loading a stored value equal
    ''' to the designer default leaves visibility as the designer set it.
    ''' </summary>
    Private Sub CHK_LimitSkin_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_LimitSkin.CheckedChanged
        TXT_mLIM.Visible = CHK_LimitSkin.Checked
        Label1.Visible = CHK_LimitSkin.Checked
    End Sub

    ''' <summary>
    ''' Only the box is toggled; its value is still read and saved when hidden.
    ''' </summary>
    Private Sub CHK_FRdens_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_FRdens.CheckedChanged
        TXT_DFR_dens.Visible = CHK_FRdens.Checked
    End Sub

    Private Sub CHK_Cdens_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_Cdens.CheckedChanged
        TXT_Cdens.Visible = CHK_Cdens.Checked
    End Sub

    ''' <summary>
    ''' Hides the whole adhesion panel, but the adhesion boxes are still read and saved.
    ''' </summary>
    Private Sub CHK_UseAdhesion_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_UseAdhesion.CheckedChanged
        PAN_Adhesion.Visible = CHK_UseAdhesion.Checked
    End Sub


    ''' <summary>
    ''' Only index 3 shows the depth input; every other choice hides it, though its value is still
    ''' saved.
    ''' </summary>
    Private Sub CBX_IgnoreDriveResType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_IgnoreDriveResType.SelectedIndexChanged
        If CBX_IgnoreDriveResType.SelectedIndex = 3 Then
            PAN_DepthIgnore.Visible = True
        Else
            PAN_DepthIgnore.Visible = False
        End If
    End Sub


End Class
