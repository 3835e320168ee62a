''' <summary>
''' Edits the statistical settings of each project soil on a working array, MySoils, and writes them
''' back to Project3D only when OK is accepted. The settings are a standard deviation, a lower limit
''' and an upper limit for seven parameters, a flag per parameter saying whether it varies, and a
''' percentage flag. The parameterless constructor copies Project3D.Soils into MySoils, fills
''' SoilsList, loads soil 1 into the controls and then shows itself modally. List position k
''' corresponds to soil k + 1, because slot 0 of the soil arrays is not listed, and every handler
''' finds the soil it reads or writes through SelectedIndex + 1. Text boxes store their value in
''' their Validated handler after their Validating handler has checked the text, while checkboxes
''' store their flag at once. OK compares the working soils with the project's, asks before analysis
''' results are reset, and GetSoilStats then replaces Project3D.Soils with the working array.
''' </summary>
Public Class FRM_SoilStatistics

    ''' <summary>
    ''' Number of working soils, taken from the upper bound of the project array; the soils sit in
    ''' slots 1 to MyNsoils.
    ''' </summary>
    Dim MyNsoils As Integer
    ''' <summary>
    ''' Working copy that every handler edits, indexed like Project3D.Soils with slot 0 not shown in
    ''' the list; only GetSoilStats puts it back into the project.
    ''' </summary>
    Dim MySoils() As MODsoils.Soil

#Region "New()"

    ''' <summary>
    ''' Used for localization: it builds the controls and records them in xDoc under node, but loads
    ''' no soils and does not show the form.
    ''' </summary>
    Public Sub New(ByRef xDoc As System.Xml.XmlDocument, ByRef node As System.Xml.XmlElement)
        InitializeComponent()
        InitFormLocale()
        MOD_Localization.AddControlFormToXml(Me, xDoc, node)
    End Sub

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        InitFormLocale()

        ' Example: a project array with bounds 0..3 gives MyNsoils = 3 and MySoils(0..3), and the
        ' loop hands soils 1 to 3 to CopyTo; slot 0 is left out.
        MyNsoils = Project3D.Soils.GetUpperBound(0)
        ReDim MySoils(MyNsoils)
        Dim i As Integer
        For i = 1 To MyNsoils
            Project3D.Soils(i).CopyTo(MySoils(i))
        Next


        ' UpdateSoilsForm fills the list and rebuilds the working array again from Nsoils. Each of
        ' these three steps has its own Try, so a failure in one step does not stop the others or
        ' the dialog from opening, for example UpdateForm(1) indexing past the array when there
        ' are no soils.
        Try
            UpdateSoilsForm(1)
        Catch ex As Exception
        End Try
        Try
            UpdateForm(1)
        Catch ex As Exception

        End Try
        Try
            ' Selecting item 0 raises SelectedIndexChanged, which loads soil 1 again and makes
            ' SelectedIndex + 1 point at soil 1 for every handler; with an empty list the
            ' assignment throws and is ignored.
            SoilsList.SelectedIndex = 0
        Catch ex As Exception
        End Try
        ' The constructor itself shows the dialog modally, so New() returns only after OK or
        ' Cancel has closed the form. Any reading of MySoils or Project3D by the caller happens
        ' after that.
        ' the Monte Carlo analysis of the current design section (a project without sections has none)
        CHK_STAT_Use.Enabled = Project3D.DesignSections IsNot Nothing AndAlso nDesignSection >= 0 AndAlso nDesignSection <= Project3D.DesignSections.GetUpperBound(0)
        ' STAT_Use belongs to the design section nDesignSection, not to a soil, and is written
        ' back only in BTNOk_Click.
        If CHK_STAT_Use.Enabled Then CHK_STAT_Use.Checked = Project3D.DesignSections(nDesignSection).STAT_Use
        ShowDialog()


    End Sub

#End Region

#Region "Form and Properties (Column Data) - Update"

    ''' <summary>
    ''' Clears and refills SoilsList with the project soil names and recreates MySoils from
    ''' Project3D.Soils, so edits not yet written back are lost. The parameter i is reused as the
    ''' loop counter, so the value passed has no effect. The count comes from the shared Nsoils, and
    ''' MyNsoils is set to the same value.
    ''' </summary>
    Public Sub UpdateSoilsForm(ByVal i As Integer)
        Dim NumSoils As Integer = Nsoils
        SoilsList.Items.Clear()
        ReDim MySoils(NumSoils)
        MyNsoils = Nsoils
        For i = 1 To NumSoils
            ' Soil k's name becomes list item k - 1, which sets up the SelectedIndex + 1 mapping
            ' used by every handler.
            SoilsList.Items.Add(Project3D.Soils(i).Name)
            Project3D.Soils(i).CopyTo(MySoils(i))
        Next

    End Sub

    ''' <summary>
    ''' Shows working soil i in every control, where i is the 1-based soil number, so callers pass
    ''' SelectedIndex + 1. Numeric fields become text through Visual Basic's implicit conversion. An
    ''' index past the array throws, and every shown caller catches that.
    ''' </summary>
    Public Sub UpdateForm(ByVal i As Integer)

        TXT_STD_c.Text = MySoils(i).STD_c
        TXT_STD_fr.Text = MySoils(i).STD_Fr
        TXT_STD_Su.Text = MySoils(i).STD_Su
        TXT_STD_E.Text = MySoils(i).STD_E
        TXT_STD_K.Text = MySoils(i).STD_K
        TXT_STD_mE.Text = MySoils(i).STD_mE
        TXT_STD_Rur.Text = MySoils(i).STD_Rur

        TXT_LIMmD_c.Text = MySoils(i).LIMmD_c
        TXT_LIMmD_fr.Text = MySoils(i).LIMmD_Fr
        TXT_LIMmD_Su.Text = MySoils(i).LIMmD_Su
        TXT_LIMmD_E.Text = MySoils(i).LIMmD_E
        TXT_LIMmD_K.Text = MySoils(i).LIMmD_K
        TXT_LIMmD_mE.Text = MySoils(i).LIMmD_mE
        TXT_LIMmD_Rur.Text = MySoils(i).LIMmD_Rur

        TXT_LIMmU_c.Text = MySoils(i).LIMmU_c
        TXT_LIMmU_fr.Text = MySoils(i).LIMmU_Fr
        TXT_LIMmU_Su.Text = MySoils(i).LIMmU_Su
        TXT_LIMmU_E.Text = MySoils(i).LIMmU_E
        TXT_LIMmU_K.Text = MySoils(i).LIMmU_K
        TXT_LIMmU_mE.Text = MySoils(i).LIMmU_mE
        TXT_LIMmU_Rur.Text = MySoils(i).LIMmU_Rur

        'column data Use_Percentages (True or False)
        'column data VAR_ - ( True or false )
        TXT_STD_c.Text = MySoils(i).STD_c
        TXT_STD_fr.Text = MySoils(i).STD_Fr
        TXT_STD_Su.Text = MySoils(i).STD_Su
        TXT_STD_E.Text = MySoils(i).STD_E
        TXT_STD_K.Text = MySoils(i).STD_K
        TXT_STD_mE.Text = MySoils(i).STD_mE
        TXT_STD_Rur.Text = MySoils(i).STD_Rur

        ' Setting Checked raises the matching CheckedChanged handler only when the value actually
        ' changes. That handler toggles the boxes and stores the flag on the soil at SelectedIndex
        ' + 1, and for CHK_PerCent it also shows or hides LAB_PER.
        CHK_PerCent.Checked = MySoils(i).Use_Percentages
        CHK_c.Checked = MySoils(i).VAR_C
        CHK_Fr.Checked = MySoils(i).VAR_FR
        CHK_Su.Checked = MySoils(i).VAR_Su
        CHK_E.Checked = MySoils(i).VAR_E
        CHK_K.Checked = MySoils(i).VAR_K
        CHK_mE.Checked = MySoils(i).VAR_mE
        CHK_Rur.Checked = MySoils(i).VAR_Rur


        Dim VARD As Boolean

        ' Enabled is set here directly, instead of relying only on the CheckedChanged handlers, so
        ' the boxes follow the loaded soil's flags even when loading raises no event because
        ' Checked kept its value.
        If CHK_Fr.Checked Then VARD = True Else VARD = False
        TXT_STD_fr.Enabled = VARD
        TXT_LIMmD_fr.Enabled = VARD
        TXT_LIMmU_fr.Enabled = VARD
        If CHK_c.Checked Then VARD = True Else VARD = False
        TXT_STD_c.Enabled = VARD
        TXT_LIMmD_c.Enabled = VARD
        TXT_LIMmU_c.Enabled = VARD
        If CHK_Su.Checked Then VARD = True Else VARD = False
        TXT_STD_Su.Enabled = VARD
        TXT_LIMmD_Su.Enabled = VARD
        TXT_LIMmU_Su.Enabled = VARD
        If CHK_E.Checked Then VARD = True Else VARD = False
        TXT_STD_E.Enabled = VARD
        TXT_LIMmD_E.Enabled = VARD
        TXT_LIMmU_E.Enabled = VARD
        If CHK_K.Checked Then VARD = True Else VARD = False
        TXT_STD_K.Enabled = VARD
        TXT_LIMmD_K.Enabled = VARD
        TXT_LIMmU_K.Enabled = VARD
        If CHK_mE.Checked Then VARD = True Else VARD = False
        TXT_STD_mE.Enabled = VARD
        TXT_LIMmD_mE.Enabled = VARD
        TXT_LIMmU_mE.Enabled = VARD
        If CHK_Rur.Checked Then VARD = True Else VARD = False
        TXT_STD_Rur.Enabled = VARD
        TXT_LIMmD_Rur.Enabled = VARD
        TXT_LIMmU_Rur.Enabled = VARD


    End Sub

#End Region

#Region "Form and Properties (Column Data) - Validate"

    ''' <summary>
    ''' Throws with a message for the user when the text is empty, not numeric or negative; the
    ''' Validating handlers show that message through ErrorProvider1. Zero passes. Example: "-2"
    ''' passes IsNumeric, converts to -2 and throws "Enter a positive value", while "1.5" returns
    ''' normally. sender is late-bound, so it must be a control with a Text property.
    ''' </summary>
    Private Sub ValidatePositiveNumber(ByVal sender As Object)
        If sender.Text.Length = 0 Then
            Throw New Exception("This is a required field")
        End If
        Dim MyValue As Double
        Dim S As String
        S = sender.Text
        ' IsNumeric must pass before the assignment to the Double, so the conversion does not throw
        ' for text like "abc".
        If Not IsNumeric(S) Then
            Throw New Exception("Enter a numeric value")
        Else
            MyValue = sender.Text
            If MyValue < 0 Then Throw New Exception("Enter a positive value")
        End If

    End Sub

    ''' <summary>
    ''' Used for the lower and upper limits. Empty text is replaced by "0" in the box itself, so the
    ''' Validated handler that follows stores 0. Any numeric text passes, negatives included.
    ''' Example: "" becomes "0" and passes, "-3" passes, and "x" throws "Enter a numeric value".
    ''' </summary>
    Private Sub ValidateNumber(ByVal sender As Object)
        Dim MyValue As Long
        If sender.Text.Length = 0 Then
            sender.Text = "0"
        Else
            Dim S As String
            S = sender.Text
            If Not IsNumeric(S) Then
                Throw New Exception("Enter a numeric value")
            End If

        End If

    End Sub

#Region "Soil parameter - STD angle Fr"

    ''' <summary>
    ''' Runs only when Validating did not cancel, so the text has passed ValidatePositiveNumber. It
    ''' clears the box's error and stores the text, converted implicitly, on the soil currently
    ''' selected in SoilsList. Each Validated handler below follows the same steps for its own
    ''' field.
    ''' </summary>
    Private Sub TXT_fr_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_STD_fr.Validated
        ErrorProvider1.SetError(sender, "")
        Dim S As String = sender.text
        Dim I As Integer = SoilsList.SelectedIndex + 1
        MySoils(I).STD_Fr = sender.Text
    End Sub
    ''' <summary>
    ''' Setting e.Cancel keeps focus in the box until the text passes, and ErrorProvider1 shows the
    ''' message beside it. The Validating handlers below do the same; the standard deviation boxes
    ''' use ValidatePositiveNumber and the limit boxes use ValidateNumber.
    ''' </summary>
    Private Sub TXT_fr_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_STD_fr.Validating
        Try
            ValidatePositiveNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try

    End Sub

#End Region
#Region "Soil parameter - STD cohesion c"
    Private Sub TXT_c_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_STD_c.Validated
        ErrorProvider1.SetError(sender, "")
        Dim S As String = sender.text
        Dim I As Integer = SoilsList.SelectedIndex + 1
        MySoils(I).STD_c = sender.Text
    End Sub
    ''' <summary>
    ''' An empty standard deviation is rejected as required, unlike the limit boxes, where empty
    ''' text becomes 0.
    ''' </summary>
    Private Sub TXT_c_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_STD_c.Validating
        Try
            ValidatePositiveNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

#End Region
#Region "Soil parameter - STD undrained strength Su"
    Private Sub TXT_Su_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_STD_Su.Validated
        ErrorProvider1.SetError(sender, "")
        Dim S As String = sender.text
        Dim I As Integer = SoilsList.SelectedIndex + 1
        ' The value goes only into MySoils; Project3D.Soils is unchanged until OK runs
        ' GetSoilStats.
        MySoils(I).STD_Su = sender.Text

    End Sub
    Private Sub TXT_Su_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_STD_Su.Validating
        Try
            ValidatePositiveNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

#End Region
#Region "Soil parameter - STD Modulus E"

    Private Sub TXT_E_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_STD_E.Validated
        ErrorProvider1.SetError(sender, "")
        Dim S As String = sender.text
        Dim I As Integer = SoilsList.SelectedIndex + 1
        MySoils(I).STD_E = sender.Text
    End Sub
    Private Sub TXT_E_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_STD_E.Validating
        Try
            ValidatePositiveNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

#End Region
#Region "Soil parameter - STD Subgrade modulus K"

    Private Sub TXT_K_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_STD_K.Validated
        ErrorProvider1.SetError(sender, "")
        Dim S As String = sender.text
        Dim I As Integer = SoilsList.SelectedIndex + 1
        MySoils(I).STD_K = sender.Text
    End Sub
    Private Sub TXT_K_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_STD_K.Validating
        Try
            ValidatePositiveNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

#End Region
#Region "Soil parameter - STD exponent of modulus E with depth"

    Private Sub TXT_mE_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_STD_mE.Validated
        ErrorProvider1.SetError(sender, "")
        Dim S As String = sender.text
        Dim I As Integer = SoilsList.SelectedIndex + 1
        ' Example: "0" is stored as 0, because ValidatePositiveNumber rejects only values below
        ' zero.
        MySoils(I).STD_mE = sender.Text
    End Sub
    Private Sub TXT_mE_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_STD_mE.Validating
        Try
            ValidatePositiveNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

#End Region
#Region "Soil parameter - STD Ratio Eur/Eload"

    Private Sub TXT_Rur_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_STD_Rur.Validated
        ErrorProvider1.SetError(sender, "")
        Dim S As String = sender.text
        Dim I As Integer = SoilsList.SelectedIndex + 1
        ' This is the last standard deviation box; the lower limit boxes that follow accept
        ' negative values.
        MySoils(I).STD_Rur = sender.Text
    End Sub
    Private Sub TXT_Rur_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_STD_Rur.Validating
        Try
            ValidatePositiveNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

#End Region
#Region "Soil parameter - Lower Limit of friction"
    ''' <summary>
    ''' Runs after ValidateNumber, which may already have changed an empty box to "0", so the stored
    ''' value can differ from what was typed.
    ''' </summary>
    Private Sub TXT_LIMmD_fr_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_LIMmD_fr.Validated
        ErrorProvider1.SetError(sender, "")
        Dim S As String = sender.text
        Dim I As Integer = SoilsList.SelectedIndex + 1
        MySoils(I).LIMmD_Fr = sender.Text
    End Sub
    ''' <summary>
    ''' ValidateNumber can rewrite the box during validation, and then only a non-numeric text
    ''' cancels.
    ''' </summary>
    Private Sub TXT_LIMmD_fr_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_LIMmD_fr.Validating
        Try
            ValidateNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

#End Region
#Region "Soil parameter - Lower Limit of cohesion c"
    Private Sub TXT_LIMmD_c_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_LIMmD_c.Validated
        ErrorProvider1.SetError(sender, "")
        Dim S As String = sender.text
        Dim I As Integer = SoilsList.SelectedIndex + 1
        MySoils(I).LIMmD_c = sender.Text
    End Sub
    Private Sub TXT_LIMmD_c_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_LIMmD_c.Validating
        Try
            ValidateNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

#End Region
#Region "Soil parameter - Lower Limit of undrained strength Su"
    Private Sub TXT_LIMmD_Su_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_LIMmD_Su.Validated
        ErrorProvider1.SetError(sender, "")
        Dim S As String = sender.text
        Dim I As Integer = SoilsList.SelectedIndex + 1
        MySoils(I).LIMmD_Su = sender.Text
    End Sub
    Private Sub TXT_LIMmD_Su_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_LIMmD_Su.Validating
        Try
            ValidateNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

#End Region
#Region "Soil parameter - Lower Limit of Modulus E"
    Private Sub TXT_LIMmD_E_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_LIMmD_E.Validated
        ErrorProvider1.SetError(sender, "")
        Dim S As String = sender.text
        Dim I As Integer = SoilsList.SelectedIndex + 1
        ' Example: typing "-5" stores -5, because limits accept any number.
        MySoils(I).LIMmD_E = sender.Text

    End Sub
    Private Sub TXT_LIMmD_E_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_LIMmD_E.Validating
        Try
            ValidateNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

#End Region
#Region "Soil parameter - Lower Limit of Subgrade modulus K"
    Private Sub TXT_LIMmD_K_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_LIMmD_K.Validated
        ErrorProvider1.SetError(sender, "")
        Dim S As String = sender.text
        Dim I As Integer = SoilsList.SelectedIndex + 1
        MySoils(I).LIMmD_K = sender.Text

    End Sub
    Private Sub TXT_LIMmD_K_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_LIMmD_K.Validating
        Try
            ValidateNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

#End Region
#Region "Soil parameter - Lower Limit of exponent of modulus E"

    Private Sub TXT_LIMmD_mE_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_LIMmD_mE.Validated
        ErrorProvider1.SetError(sender, "")
        Dim S As String = sender.text
        Dim I As Integer = SoilsList.SelectedIndex + 1
        MySoils(I).LIMmD_mE = sender.Text
    End Sub
    Private Sub TXT_LIMmD_mE_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_LIMmD_mE.Validating
        Try
            ValidateNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

#End Region
#Region "Soil parameter - Lower Ratio Eur/ Eload"
    Private Sub TXT_LIMmD_Rur_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_LIMmD_Rur.Validated
        ErrorProvider1.SetError(sender, "")
        Dim S As String = sender.text
        Dim I As Integer = SoilsList.SelectedIndex + 1
        MySoils(I).LIMmD_Rur = sender.Text

    End Sub

    Private Sub TXT_LIMmD_Rur_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_LIMmD_Rur.Validating
        Try
            ValidateNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub
#End Region
#Region "Soil parameter - Upper Limit of friction angle Fr"
    ''' <summary>
    ''' Each upper limit box is validated on its own, with no check against its lower limit in this
    ''' form.
    ''' </summary>
    Private Sub TXT_LIMmU_fr_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_LIMmU_fr.Validated
        ErrorProvider1.SetError(sender, "")
        Dim S As String = sender.text
        Dim I As Integer = SoilsList.SelectedIndex + 1
        ' Stored on the selected soil, like every other box.
        MySoils(I).LIMmU_Fr = sender.Text

    End Sub
    Private Sub TXT_LIMmU_fr_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_LIMmU_fr.Validating
        Try
            ValidateNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

#End Region
#Region "Soil parameter - Upper Limit of effective Cohesion"
    Private Sub TXT_LIMmU_c_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_LIMmU_c.Validated
        ErrorProvider1.SetError(sender, "")
        Dim S As String = sender.text
        Dim I As Integer = SoilsList.SelectedIndex + 1
        MySoils(I).LIMmU_c = sender.Text

    End Sub
    Private Sub TXT_LIMmU_c_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_LIMmU_c.Validating
        Try
            ValidateNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

#End Region
#Region "Soil parameter - Upper Limit of undrained Strength Su"
    Private Sub TXT_LIMmU_Su_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_LIMmU_Su.Validated
        ErrorProvider1.SetError(sender, "")
        Dim S As String = sender.text
        Dim I As Integer = SoilsList.SelectedIndex + 1
        MySoils(I).LIMmU_Su = sender.Text

    End Sub
    Private Sub TXT_LIMmU_Su_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_LIMmU_Su.Validating
        Try
            ValidateNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

#End Region
#Region "Soil parameter - Upper Limit of Modulus E"
    Private Sub TXT_LIMmU_E_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_LIMmU_E.Validated
        ErrorProvider1.SetError(sender, "")
        Dim S As String = sender.text
        Dim I As Integer = SoilsList.SelectedIndex + 1
        ' Emptying this box stores 0, just as for the lower limits.
        MySoils(I).LIMmU_E = sender.Text

    End Sub
    Private Sub TXT_LIMmU_E_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_LIMmU_E.Validating
        Try
            ValidateNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

#End Region
#Region "Soil parameter - Upper Limit of Subgarde Modulus K"
    Private Sub TXT_LIMmU_K_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_LIMmU_K.Validated
        ErrorProvider1.SetError(sender, "")
        Dim S As String = sender.text
        Dim I As Integer = SoilsList.SelectedIndex + 1
        MySoils(I).LIMmU_K = sender.Text

    End Sub
    Private Sub TXT_LIMmU_K_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_LIMmU_K.Validating
        Try
            ValidateNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

#End Region
#Region "Soil parameter - Upper Limit of exponent of Modulus E"
    Private Sub TXT_LIMmU_mE_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_LIMmU_mE.Validated
        ErrorProvider1.SetError(sender, "")
        Dim S As String = sender.text
        Dim I As Integer = SoilsList.SelectedIndex + 1
        MySoils(I).LIMmU_mE = sender.Text

    End Sub
    Private Sub TXT_LIMmU_mE_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_LIMmU_mE.Validating
        Try
            ValidateNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

#End Region
#Region "Soil parameter - Upper Limit of Ratio Eur/Eload"
    Private Sub TXT_LIMmU_Rur_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_LIMmU_Rur.Validated
        ErrorProvider1.SetError(sender, "")
        Dim S As String = sender.text
        Dim I As Integer = SoilsList.SelectedIndex + 1
        ' This is the last limit box; LIMmL_Rur, which Button1_Click also copies, has no box in
        ' this form.
        MySoils(I).LIMmU_Rur = sender.Text

    End Sub

    Private Sub TXT_LIMmU_Rur_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_LIMmU_Rur.Validating
        Try
            ValidateNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

#End Region

#End Region

#Region "Apply Settings to All Soils"

    ''' <summary>
    ''' Copies every statistical field from the selected soil J to each other soil 1..N, where N is
    ''' the list count; names and other soil data stay unchanged. The soil on screen is the source,
    ''' so the controls need no refresh. The copies stay in MySoils until OK.
    ''' </summary>
    Private Sub Button1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim i As Integer
        Dim N As Integer
        N = SoilsList.Items.Count
        Dim J As Integer = SoilsList.SelectedIndex + 1
        For i = 1 To N
            If Not i = J Then


                MySoils(i).STD_Fr = MySoils(J).STD_Fr
                MySoils(i).STD_c = MySoils(J).STD_c
                MySoils(i).STD_Su = MySoils(J).STD_Su
                MySoils(i).STD_E = MySoils(J).STD_E
                MySoils(i).STD_mE = MySoils(J).STD_mE
                MySoils(i).STD_K = MySoils(J).STD_K
                MySoils(i).STD_Rur = MySoils(J).STD_Rur

                MySoils(i).LIMmD_Fr = MySoils(J).LIMmD_Fr
                MySoils(i).LIMmU_Fr = MySoils(J).LIMmU_Fr
                MySoils(i).LIMmD_c = MySoils(J).LIMmD_c
                MySoils(i).LIMmU_c = MySoils(J).LIMmU_c
                MySoils(i).LIMmD_Su = MySoils(J).LIMmD_Su
                MySoils(i).LIMmU_Su = MySoils(J).LIMmU_Su
                MySoils(i).LIMmD_E = MySoils(J).LIMmD_E
                MySoils(i).LIMmU_E = MySoils(J).LIMmU_E
                MySoils(i).LIMmD_K = MySoils(J).LIMmD_K
                MySoils(i).LIMmU_K = MySoils(J).LIMmU_K
                MySoils(i).LIMmD_mE = MySoils(J).LIMmD_mE
                MySoils(i).LIMmU_mE = MySoils(J).LIMmU_mE
                ' LIMmL_Rur has no box on this form, but it is carried across with the other
                ' limits.
                MySoils(i).LIMmL_Rur = MySoils(J).LIMmL_Rur
                MySoils(i).LIMmD_Rur = MySoils(J).LIMmD_Rur
                MySoils(i).LIMmU_Rur = MySoils(J).LIMmU_Rur

                'Column data - variables
                MySoils(i).VAR_FR = MySoils(J).VAR_FR
                MySoils(i).VAR_C = MySoils(J).VAR_C
                MySoils(i).VAR_Su = MySoils(J).VAR_Su
                MySoils(i).VAR_E = MySoils(J).VAR_E
                MySoils(i).VAR_K = MySoils(J).VAR_K
                MySoils(i).VAR_mE = MySoils(J).VAR_mE
                MySoils(i).VAR_Rur = MySoils(J).VAR_Rur
                MySoils(i).Use_Percentages = MySoils(J).Use_Percentages


            End If

        Next
    End Sub

    ''' <summary>
    ''' Enables or disables the three boxes for friction and stores VAR_FR on the selected soil.
    ''' Values in disabled boxes stay in MySoils and are still written back on OK. The handlers
    ''' below follow the same steps for their own parameters.
    ''' </summary>
    Private Sub CHK_Fr_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CHK_Fr.CheckedChanged
        Dim VARD As Boolean
        If CHK_Fr.Checked Then VARD = True Else VARD = False
        TXT_STD_fr.Enabled = VARD
        TXT_LIMmD_fr.Enabled = VARD
        TXT_LIMmU_fr.Enabled = VARD
        Dim I As Integer = SoilsList.SelectedIndex + 1
        MySoils(I).VAR_FR = VARD
    End Sub

    Private Sub CHK_c_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CHK_c.CheckedChanged
        Dim VARD As Boolean
        If CHK_c.Checked Then VARD = True Else VARD = False
        TXT_STD_c.Enabled = VARD
        TXT_LIMmD_c.Enabled = VARD
        TXT_LIMmU_c.Enabled = VARD
        Dim I As Integer = SoilsList.SelectedIndex + 1
        MySoils(I).VAR_C = VARD
    End Sub

    Private Sub CHK_Su_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CHK_Su.CheckedChanged
        Dim VARD As Boolean
        If CHK_Su.Checked Then VARD = True Else VARD = False
        TXT_STD_Su.Enabled = VARD
        TXT_LIMmD_Su.Enabled = VARD
        TXT_LIMmU_Su.Enabled = VARD
        Dim I As Integer = SoilsList.SelectedIndex + 1
        MySoils(I).VAR_Su = VARD
    End Sub

    Private Sub CHK_E_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CHK_E.CheckedChanged
        Dim VARD As Boolean
        If CHK_E.Checked Then VARD = True Else VARD = False
        TXT_STD_E.Enabled = VARD
        TXT_LIMmD_E.Enabled = VARD
        TXT_LIMmU_E.Enabled = VARD
        Dim I As Integer = SoilsList.SelectedIndex + 1
        MySoils(I).VAR_E = VARD
    End Sub

    Private Sub CHK_K_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CHK_K.CheckedChanged
        Dim VARD As Boolean
        If CHK_K.Checked Then VARD = True Else VARD = False
        TXT_STD_K.Enabled = VARD
        TXT_LIMmD_K.Enabled = VARD
        TXT_LIMmU_K.Enabled = VARD
        Dim I As Integer = SoilsList.SelectedIndex + 1
        MySoils(I).VAR_K = VARD
    End Sub

    Private Sub CHK_mE_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CHK_mE.CheckedChanged
        Dim VARD As Boolean
        If CHK_mE.Checked Then VARD = True Else VARD = False
        TXT_STD_mE.Enabled = VARD
        TXT_LIMmD_mE.Enabled = VARD
        TXT_LIMmU_mE.Enabled = VARD
        Dim I As Integer = SoilsList.SelectedIndex + 1
        MySoils(I).VAR_mE = VARD
    End Sub

    ''' <summary>
    ''' These handlers also run when UpdateForm sets Checked while loading a soil; at that point
    ''' they store back the value that was just read.
    ''' </summary>
    Private Sub CHK_Rur_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CHK_Rur.CheckedChanged
        Dim VARD As Boolean
        If CHK_Rur.Checked Then VARD = True Else VARD = False
        TXT_STD_Rur.Enabled = VARD
        TXT_LIMmD_Rur.Enabled = VARD
        TXT_LIMmU_Rur.Enabled = VARD
        Dim I As Integer = SoilsList.SelectedIndex + 1
        MySoils(I).VAR_Rur = VARD
    End Sub

    Private Sub CHK_PerCent_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CHK_PerCent.CheckedChanged
        ' The "(%)" label follows this box, and the Use_Percentages flag is stored on the
        ' selected soil.
        If CHK_PerCent.Checked Then LAB_PER.Visible = True Else LAB_PER.Visible = False
        Dim I As Integer = SoilsList.SelectedIndex + 1
        MySoils(I).Use_Percentages = CHK_PerCent.Checked

    End Sub

#End Region

    ''' <summary>
    ''' SelectedIndex is -1 while nothing is selected, for example after Items.Clear in
    ''' UpdateSoilsForm, which gives S = 0; that case is skipped, and any failure inside UpdateForm
    ''' is ignored.
    ''' </summary>
    Private Sub SoilsList_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SoilsList.SelectedIndexChanged
        Dim S As Integer = SoilsList.SelectedIndex + 1
        Try
            If Not S < 1 Then UpdateForm(S)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Detects whether any soil changed, asks before analysis results are reset, writes the working
    ''' soils and the STAT_Use setting to the project, and closes.
    ''' </summary>
    Private Sub BTNOk_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BTNOk.Click
        Dim SoilsNotChanged As Boolean = True
        Dim I As Integer
        Try
            ' The loop runs up to the shared Nsoils. An exception, such as a soil missing from
            ' either array, counts as a change, so the user is still asked.
            For I = 1 To Nsoils
                If Not CompareSoils(MySoils(I), Project3D.Soils(I)) Then SoilsNotChanged = False
            Next
        Catch ex As Exception
            SoilsNotChanged = False
        End Try

        Dim MSG As String
        Dim AnswerMSG As Integer
        Dim ANS As Boolean = True

        ' ANS is True on every path that reaches this test, so SoilsNotChanged alone decides
        ' whether the prompt appears.
        If SoilsNotChanged = False And ANS Then

            MSG = "New soil information on existing layers has been entered." & vbCrLf
            MSG &= "This will reset analysis results. " & vbCrLf
            MSG &= "Do you want to proceed?"
            AnswerMSG = MsgBox(MSG, MsgBoxStyle.OkCancel)
            If AnswerMSG = MsgBoxResult.Ok Then
                ANS = False
                ' Accepting marks every stage of every design section as not calculated before the
                ' soils are written back (a project without sections has none).
                MOD_DesignSections.ResetCalculatedDesignSection(Project3D.DesignSections, False)
            Else
                ' Choosing Cancel in the message box closes the form without calling GetSoilStats,
                ' so no edits reach Project3D.
                Me.Close()
                Exit Sub
            End If
        End If

        ' Reached when no soil changed or the user chose OK. STAT_Use is not part of the soil
        ' comparison, so changing only that box is saved without a prompt.
        GetSoilStats(1)
        ' Uses the same guard as the constructor, so a project without a valid current design
        ' section is left untouched.
        If CHK_STAT_Use.Enabled Then Project3D.DesignSections(nDesignSection).STAT_Use = CHK_STAT_Use.Checked

        Me.Close()

    End Sub

    ''' <summary>
    ''' Closes without calling GetSoilStats.
    ''' </summary>
    Private Sub BTNCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BTNCancel.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Replaces Project3D.Soils with a new array sized from the list count, puts the working soils
    ''' into slots 1..Ns and updates the shared Nsoils. The parameter i is reused as the loop
    ''' counter, so the value passed has no effect. Example: three listed soils give bounds 0..3 and
    ''' Nsoils = 3.
    ''' </summary>
    Public Sub GetSoilStats(ByVal i As Integer)

        Dim Ns As Integer = SoilsList.Items.Count
        ReDim Project3D.Soils(Ns)
        Nsoils = Ns
        For i = 1 To Nsoils
            Project3D.Soils(i) = MySoils(i)
        Next
        ' Slot 0 is not filled by the loop: a new soil with the colour of soil 1.
        Project3D.Soils(0) = New MODsoils.Soil
        ' With no soils there is no slot 1 to take the colour from, so slot 0 keeps a new soil's
        ' default colour.
        If Nsoils > 0 Then Project3D.Soils(0).Color = Project3D.Soils(1).Color

    End Sub

#Region "Localization"

    ''' <summary>
    ''' Initializes form locale.
    ''' </summary>
    Private Sub InitFormLocale()
        MOD_Localization.InitFormLocale(Me)
    End Sub

    ''' <summary>
    ''' VoiceOffForForm is raised when the form loads and cleared in Form_VisibleChanged once the
    ''' form is hidden, so it stays set only while this dialog is visible.
    ''' </summary>
    Public Sub Form_loading(sender As Object, e As EventArgs) Handles MyBase.Load
        VoiceOffForForm = True
    End Sub

    Public Sub Form_VisibleChanged(sender As Object, e As EventArgs) Handles MyBase.VisibleChanged
        ' Only the change to hidden matters here; becoming visible leaves the flag as Form_loading
        ' set it.
        If Me.Visible = False Then
            VoiceOffForForm = False
        End If
    End Sub





#End Region


End Class
