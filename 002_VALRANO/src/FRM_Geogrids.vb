' Edits the project's geogrid list in a modal dialog that works on a private copy. The main
' constructor copies each project GeoGrid into MySS1, fills the list box and unit labels, then
' blocks in ShowDialog. While the dialog is open, the list selection drives UpdateSSform, and each
' text box's Validating/Validated pair writes its checked text into MySS1 at the selected index.
' When OK hides the form with GetValues set, GetSteelStripValues copies MySS1 back over the
' project list and the section bitmaps are refreshed. Cancel drops every edit.
Imports System.ComponentModel
Imports VALRANO.MOD_Geogrids

Public Class FRM_Geogrids
    ''' <summary>
    ''' Set True only by the OK button (after any reset prompt) and False by Cancel; after
    ''' ShowDialog returns, the constructor copies edits back only when it is True.
    ''' </summary>
    Private GetValues As Boolean = False
    ''' <summary>
    ''' Working copy of the geogrid list, Nothing until the project has entries or one is added;
    ''' MySS1(k) always pairs with list box item k.
    ''' </summary>
    Dim MySS1() As GeoGrid
    ''' <summary>
    ''' Design section whose unit labels are shown and whose calculated flags OK clears.
    ''' </summary>
    Dim nSectionCur As Integer
    ''' <summary>
    ''' Builds the form only so AddControlFormToXml can record its controls under node in xDoc; no
    ''' dialog is shown.
    ''' </summary>
    Sub New(ByRef xDoc As Xml.XmlDocument, ByRef node As Xml.XmlElement)
        InitializeComponent()
        InitFormLocale()
        AddControlFormToXml(Me, xDoc, node)
    End Sub
    ''' <summary>
    ''' Runs the whole edit session inside the constructor, so callers just create the form;
    ''' nGSindex picks the entry selected at start.
    ''' </summary>
    Sub New(ByRef MyN As Integer, ByRef NsectionCur1 As Integer, nGSindex As Integer)
        InitializeComponent()
        InitFormLocale()
        nSectionCur = NsectionCur1

        With Project3D

            If (GeoGrids Is Nothing) Then
                Enable_form(False)
            Else
                Enable_form(True)

                ' ReDim Preserve on a Nothing array simply creates one of kmax+1 slots, each
                ' filled with a new GeoGrid so edits do not touch the project entries until OK.
                Dim kmax As Integer = GeoGrids.GetUpperBound(0)
                ReDim Preserve MySS1(kmax)
                Dim k As Integer
                For k = 0 To kmax
                    MySS1(k) = New GeoGrid()
                    CopyGeoGrid(GeoGrids(k), MySS1(k))
                Next


            End If

            ' Length and dimension labels follow the current section's units, so the same geogrid
            ' reads differently per section.
            Call UpdateMyUnits(.DesignSections(nSectionCur).MyInfo)

            If MySS1 Is Nothing Then
            Else
                Call UpdateSSlist(MySS1)

            End If

            Try
                ' An index past the list end throws and is swallowed, leaving no selection; a
                ' valid index fires SelectedIndexChanged, which fills the fields.
                LST_Geosynthetics.SelectedIndex = nGSindex
            Catch ex As Exception

            End Try

            ' The selected entry, or the first when none is selected, decides the starting picture and panel. ImageList2 image 1 is the
            ' uniaxial picture and image 0 the SS picture. Panel2 holds the aperture and rib
            ' fields, and Panel3 holds roll weight and junction strength; only one of them is
            ' shown at a time.
            If MySS1 Is Nothing Then
            Else
                ' UpdateSSform only switches panels through the radio CheckedChanged handlers,
                ' which run only when Checked actually changes, so the panels are set here
                ' directly. The radio is set only with a real selection because those handlers
                ' index MySS1 by SelectedIndex, and -1 would throw.
                Dim kFirst As Integer = Math.Max(LST_Geosynthetics.SelectedIndex, 0)
                If LST_Geosynthetics.SelectedIndex >= 0 Then Rbtn_Steel_Grid.Checked = MySS1(kFirst).Is_Unixial
                If MySS1(kFirst).Is_Unixial Then
                    PictureBox1.Image = ImageList2.Images(1)
                    Panel2.Visible = False
                    Panel3.Visible = True
                Else
                    PictureBox1.Image = ImageList2.Images(0)
                    Panel2.Visible = True
                    Panel3.Visible = False
                End If
            End If

            ' Blocks until OK or Cancel calls Hide; the form stays alive so MySS1 and GetValues
            ' can still be read below.
            Me.ShowDialog()

            If GetValues = True AndAlso MySS1 IsNot Nothing Then
                GetSteelStripValues()
                ' Runs only after GetSteelStripValues has replaced the project list.
                Call UpdateBitmapsNow(.DesignSections, True, 0)
            End If

            ' Hide does not free the form, so it is released here once the results are read.
            Me.Dispose()
        End With

    End Sub
    Private Sub InitFormLocale()
        MOD_Localization.InitFormLocale(Me)
    End Sub
    ''' <summary>
    ''' The New button is left enabled so a first entry can still be added to an empty list.
    ''' </summary>
    Private Sub Enable_form(ByRef Enable As Boolean)
        TabControl1.Enabled = Enable

        RBTN_Delete1.Enabled = Enable
        LST_Geosynthetics.Enabled = Enable

    End Sub

    Private Sub UpdateMyUnits(ByVal MyI As ProjectInformation)

        Dim uD As String = MyI.UnitD
        ' Force per length, e.g. UnitF "kN" and UnitL "m" give "kN/m" for the strength label.
        Dim uF As String = MyI.UnitF + "/" + MyI.UnitL
        Dim uL As String = MyI.UnitL
        Dim us As String = MyI.UnitS
        Dim uFy As String = MyI.UnitFy
        LAB_LL.Text = uL
        LAB_LW.Text = uL
        LAB_AL.Text = uD
        LAB_AT.Text = uD
        LAB_WLR.Text = uD
        LAB_WTR.Text = uD
        LAB_TJ.Text = uD
        LAB_TLR.Text = uD
        LAB_TTR.Text = uD
        ' Weight labels depend only on the project-wide unit system, not on the section's units.
        If Project3D.GeneralInfo.UnitSystem = eUNIT_SYSTEM.US Then
            LAB_Rweight.Text = "lbs"

            LAB_Uweight.Text = "lbs/ft2"
        Else
            LAB_Uweight.Text = "kg/m2"

            LAB_Rweight.Text = "kg"
        End If

        LAB_ULS.Text = uF

    End Sub
    ''' <summary>
    ''' Rebuilds the list in array order, which sets up the index pairing that add, delete and
    ''' import then keep one item at a time.
    ''' </summary>
    Private Sub UpdateSSlist(ByVal MySS1() As GeoGrid)
        Dim kmax As Integer
        Dim k As Integer
        kmax = MySS1.GetUpperBound(0)
        LST_Geosynthetics.Items.Clear()
        For k = 0 To kmax
            Call LST_Geosynthetics.Items.Add(MySS1(k).Name)
        Next
    End Sub

    ''' <summary>
    ''' Setting a radio button here fires its CheckedChanged handler, which also writes Is_Unixial
    ''' and switches panels for the selected entry.
    ''' </summary>
    Private Sub UpdateSSform(ByVal MyS As GeoGrid)
        TXT_Name.Text = MyS.Name
        Txt_LL.Text = MyS.LL
        Txt_LW.Text = MyS.LW
        Txt_AL.Text = MyS.AL
        Txt_AT.Text = MyS.AT
        Txt_WLR.Text = MyS.WLR
        Txt_WTR.Text = MyS.WTR
        Txt_TJ.Text = MyS.TJ
        Txt_TLR.Text = MyS.TLR
        Txt_TTR.Text = MyS.TTR

        Txt_carbon.Text = MyS.carbon

        If MyS.Is_Unixial = True Then
            Rbtn_Steel_Grid.Checked = True
            PictureBox1.Image = ImageList2.Images(1)
        Else
            Rbtn_Steel_Strip.Checked = True
            PictureBox1.Image = ImageList2.Images(0)
        End If
        Txt_Uweight.Text = MyS.Uweight
        Txt_Polymer.Text = MyS.Polymer
        Txt_Rweight.Text = MyS.Rweight
        Txt_Jstr.Text = MyS.Jstr
        Txt_UL.Text = MyS.ULS

    End Sub
    ''' <summary>
    ''' Reverse of UpdateSSform for the text fields; Is_Unixial is left to the radio handlers.
    ''' </summary>
    Private Sub GetSSform(ByRef MyS As GeoGrid)
        MyS.Name = TXT_Name.Text
        MyS.LL = Txt_LL.Text
        MyS.LW = Txt_LW.Text
        MyS.AL = Txt_AL.Text
        MyS.AT = Txt_AT.Text
        MyS.WLR = Txt_WLR.Text
        MyS.WTR = Txt_WTR.Text
        MyS.TJ = Txt_TJ.Text
        MyS.TLR = Txt_TLR.Text
        MyS.TTR = Txt_TTR.Text
        MyS.carbon = Txt_carbon.Text
        MyS.Uweight = Txt_Uweight.Text
        MyS.Polymer = Txt_Polymer.Text
        MyS.Rweight = Txt_Rweight.Text
        MyS.Jstr = Txt_Jstr.Text
        MyS.ULS = Txt_UL.Text
    End Sub

    Private Sub BTNOk_Click(sender As Object, e As EventArgs) Handles BTNOk.Click
        Dim msg As String
        ' Changing geogrids invalidates earlier results, so the user must confirm before GetValues
        ' is set.
        If IsCalculated Then

            Dim answer As MsgBoxResult
            If LangNumber = 1 Then
                msg = "Questa azione cancellerà i risultati dell' analisi precedente." & vbCrLf
                msg = msg + "Si desidera procedere?"
                answer = MsgBox(msg, MsgBoxStyle.OkCancel, MyProgName & ":  Avviso")
            Else
                msg = "This action will reset project results." + vbCrLf
                msg = msg + "Do you want to proceed?"
                answer = MsgBox(msg, MsgBoxStyle.OkCancel, MyProgName & ": WARNING")
            End If


            ' Cancel on the prompt still hides the form below, and with GetValues left False the
            ' edits are dropped.
            If answer = MsgBoxResult.Ok Then

                GetValues = True
                With Project3D
                    ' Both the section and its current stage are marked as not calculated.
                    .DesignSections(nSectionCur).IsCalculated = False
                    .DesignSections(nSectionCur).Stages(.DesignSections(nSectionCur).StageCur).IsCalculated = False
                End With
                'if user responds no, do nothing and get out
            End If
        Else

            GetValues = True
        End If

        ' Hide ends ShowDialog and returns control to the constructor.
        Me.Hide()
    End Sub

    Private Sub BTNCancel_Click(sender As Object, e As EventArgs) Handles BTNCancel.Click
        GetValues = False
        Me.Hide()
    End Sub
    ''' <summary>
    ''' Replaces the project list with fresh GeoGrids copied from MySS1 in the same order.
    ''' </summary>
    Private Sub GetSteelStripValues()
        Dim kmax, k As Integer


        kmax = MySS1.GetUpperBound(0)

        ' Resizes the project list to match the working copy, e.g. 5 project entries and 3 in
        ' MySS1 leave 3.
        ReDim Preserve GeoGrids(kmax)

        For k = 0 To kmax
            GeoGrids(k) = New GeoGrid
            CopyGeoGrid(MySS1(k), GeoGrids(k))

        Next


    End Sub
    Private Sub BTNNew_Click(sender As Object, e As EventArgs) Handles RBTN_New1.Click
        Dim kmax As Integer = 0

        Try
            'if this is the first entry in our data set, then redim array to 0
            If MySS1 Is Nothing Then
            Else
                ' The new entry goes one past the current end, or at index 0 for an empty list.
                kmax = MySS1.GetUpperBound(0) + 1

            End If

            ReDim Preserve MySS1(kmax)
            MySS1(kmax) = New GeoGrid
            ' The + binds before &, so with 3 entries kmax is 3 and the name is "Geogrid 4".
            MySS1(kmax).Name = "Geogrid " & kmax + 1
            Call LST_Geosynthetics.Items.Add(MySS1(kmax).Name)
            ' Selecting the new item fires SelectedIndexChanged, which loads its blank fields into
            ' the form.
            LST_Geosynthetics.SelectedIndex = kmax

            Call Enable_form(True)


        Catch ex As Exception

        End Try

    End Sub

    Private Sub RBTN_Delete_Click(sender As Object, e As EventArgs) Handles RBTN_Delete1.Click
        Try
            Dim kSelected As Integer = LST_Geosynthetics.SelectedIndex
            Dim k As Integer

            Dim kmax As Integer = MySS1.GetUpperBound(0)
            Dim answer As Integer
            Dim msg As String
            ' Only asked and acted on when more than one entry exists.
            If kmax > 0 Then
                msg = "This action will erase this section." + vbCrLf
                msg = msg + "Would you like to proceed?"
                answer = MsgBox(msg, MsgBoxStyle.YesNo, "WARNING: DELETE SECTION?")

                If answer = MsgBoxResult.Yes Then
                    If kmax = 0 Then
                        Call Enable_form(False)
                    End If
                    ' Deleting the last entry needs no shifting; the array is cut by one and the
                    ' previous entry becomes selected.
                    If kSelected = kmax Then

                        kmax -= 1
                        ReDim Preserve MySS1(kmax)
                        LST_Geosynthetics.Items.RemoveAt(kSelected)
                        LST_Geosynthetics.SelectedIndex = kmax

                        Exit Sub

                    Else

                        ' Entries after the deleted one move down one slot. With 4 entries (kmax
                        ' 3) and index 1 deleted, slots 2 and 3 move to 1 and 2, kmax becomes 2,
                        ' and the last entry ends up selected rather than the neighbour.
                        For k = kSelected To kmax - 1
                            MySS1(k) = MySS1(k + 1)
                        Next k

                        kmax -= 1
                        ReDim Preserve MySS1(kmax)
                        LST_Geosynthetics.Items.RemoveAt(kSelected)
                        LST_Geosynthetics.SelectedIndex = kmax

                        Exit Sub

                    End If

                End If
            End If


        Catch ex As Exception

        End Try

    End Sub


    ''' <summary>
    ''' Loads the selected entry into the form; with no selection, MySS1(-1) throws and is
    ''' swallowed, so the fields keep their old text.
    ''' </summary>
    Private Sub LST_Tiebacks_SelectedIndexChanged_1(sender As Object, e As EventArgs) Handles LST_Geosynthetics.SelectedIndexChanged
        Try
            Dim k As Integer = LST_Geosynthetics.SelectedIndex
            Call UpdateSSform(MySS1(k))

        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' FRM_GeogridData supplies an imported geogrid when PassValues is True; PassToGeotextile fills
    ''' the target GeoGrid from it.
    ''' </summary>
    Private Sub BTN_Import_Click(sender As Object, e As EventArgs) Handles BTN_Import.Click
        Dim MyForm As New FRM_GeogridData
        If MyForm.PassValues Then
            Dim msg As String = "Select YES to replace the current section with the imported section." & vbCrLf
            msg += "Select No to add the imported section as a new section." & vbCrLf
            ' -1 for an empty list, so appending below lands at index 0.
            Dim kmax As Integer = If(MySS1 Is Nothing, -1, MySS1.GetUpperBound(0))
            Dim Response As MsgBoxResult = MsgBox(msg, MsgBoxStyle.YesNo, "Warning: Replace section?")
            ' With no selection, a Yes answer still appends, because there is nothing to replace.
            If Response = MsgBoxResult.Yes AndAlso LST_Geosynthetics.SelectedIndex >= 0 Then
                kmax = LST_Geosynthetics.SelectedIndex
                MyForm.PassToGeotextile(MySS1(kmax))
                ' The list text is refreshed because the import can change the name.
                LST_Geosynthetics.Items(kmax) = MySS1(kmax).Name
            Else
                kmax += 1
                ReDim Preserve MySS1(kmax)
                MySS1(kmax) = New GeoGrid
                MyForm.PassToGeotextile(MySS1(kmax))
                LST_Geosynthetics.Items.Add(MySS1(kmax).Name)
            End If
            LST_Geosynthetics.SelectedIndex = kmax
            Call UpdateSSform(MySS1(kmax))
            ' Setting the radio runs its handler so the picture, panels and Is_Unixial follow the
            ' imported entry.
            Rbtn_Steel_Grid.Checked = MySS1(kmax).Is_Unixial

        End If

    End Sub
    ''' <summary>
    ''' Empty, non-numeric and negative text all throw. The message is shown by the caller's
    ''' ErrorProvider. Zero passes. CDbl keeps the fraction, so "-0.4" fails the sign check. Sender is late bound, so it needs any control with
    ''' a Text property.
    ''' </summary>
    Private Sub ValidatePositiveNumber(sender As Object)
        If sender.Text.Length = 0 Then
            Throw New Exception("This is a required field")
        End If
        Dim Num As Double
        Dim sN As String = CStr(sender.Text)
        Dim TextIsNum As Boolean = IsNumeric(sN)
        If Not TextIsNum Then
            Throw New Exception("Enter a numeric value")
        Else
            Num = CDbl(sender.Text)
            If Num < 0 Then
                Throw New Exception("Enter a positive value")
            End If
        End If
    End Sub
    ''' <summary>
    ''' Unlike ValidatePositiveNumber, empty text becomes "0" instead of an error, and negative
    ''' values pass.
    ''' </summary>
    Private Sub ValidateNumber(sender As Object)
        Dim Num As Long
        If sender.Text.Length = 0 Then
            sender.Text = "0"
        Else
            Dim sN As String = CStr(sender.Text)
            Dim TextIsNum As Boolean = IsNumeric(sN)
            If Not TextIsNum Then
                Throw New Exception("Enter a numeric value")
            End If
        End If
    End Sub
    ''' <summary>
    ''' Runs after Validating passed, then repeats the duplicate check before committing the name.
    ''' </summary>
    Private Sub TXT_name_Validated(sender As Object, e As EventArgs) Handles TXT_Name.Validated
        ErrorProvider2.SetError(sender, "")
        Dim nsIndex As Integer
        Dim k As Integer

        Dim s As String = CStr(sender.text)
        nsIndex = LST_Geosynthetics.SelectedIndex
        Dim Gname As String

        Try

            ' The selected item is skipped so keeping its own name is not a duplicate; text
            ' compare ignores case.
            For k = 0 To LST_Geosynthetics.Items.Count - 1
                Gname = CStr(LST_Geosynthetics.Items(k))
                If k <> nsIndex AndAlso StrComp(s, Gname, vbTextCompare) = 0 Then
                    Throw New Exception("This geogrid name already exists. Enter another name.")
                End If
            Next
            'BUG 10-31-2017, change the name on the list box with user changes to the textbox
            LST_Geosynthetics.Items(nsIndex) = s
            ' Re-selects the entry so the form stays on it after its list text has been replaced.
            LST_Geosynthetics.SelectedIndex = nsIndex

            TXT_Name.Text = s
            ' The list text and MySS1 name are updated together, keeping the list and the array
            ' paired.
            MySS1(nsIndex).Name = s

        Catch ex As Exception
            ErrorProvider2.SetError(sender, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Cancelling keeps focus in the name box until the name differs, ignoring case, from every
    ''' other entry.
    ''' </summary>
    Private Sub TXT_name_Validating(sender As Object, e As CancelEventArgs) Handles TXT_Name.Validating
        'no duplicate for the same type

        Dim lastrow As Integer = LST_Geosynthetics.Items.Count
        Dim k As Integer
        Dim nsIndex As Integer = LST_Geosynthetics.SelectedIndex
        Try

            Dim str1 As String = CStr(sender.Text)
            Dim str2 As String

            ' The loop runs 1-based over the item count, so the item and the selected index are
            ' compared at k-1.
            For k = 1 To lastrow

                str2 = CStr(LST_Geosynthetics.Items.Item(k - 1))
                If StrComp(str1.ToUpper, str2.ToUpper, vbTextCompare) = 0 And
                                     nsIndex <> k - 1 Then
                    Throw New Exception("Geogrid name must be unique.")

                End If
            Next


        Catch ex As Exception
            e.Cancel = True
            ErrorProvider2.SetError(sender, ex.Message)

        End Try
    End Sub

    ''' <summary>
    ''' Runs only after TXT_LL_Validating passed; the text is assigned as typed to the selected
    ''' entry's LL.
    ''' </summary>
    Private Sub TXT_LL_Validated(sender As Object, e As EventArgs) Handles Txt_LL.Validated
        ErrorProvider2.SetError(sender, "")
        Dim k As Integer
        Dim s As String = CStr(sender.text)
        k = LST_Geosynthetics.SelectedIndex

        MySS1(k).LL = sender.Text
    End Sub

    ''' <summary>
    ''' A thrown message cancels leaving the box and shows beside it; Validated then clears the
    ''' error.
    ''' </summary>
    Private Sub TXT_LL_Validating(sender As Object, e As CancelEventArgs) Handles Txt_LL.Validating
        Try
            Call ValidatePositiveNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider2.SetError(sender, ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Same Validating/Validated pair as LL, for LW.
    ''' </summary>
    Private Sub TXT_LW_Validated(sender As Object, e As EventArgs) Handles Txt_LW.Validated
        ErrorProvider2.SetError(sender, "")
        Dim k As Integer
        Dim s As String = CStr(sender.text)
        k = LST_Geosynthetics.SelectedIndex

        MySS1(k).LW = sender.Text
    End Sub

    Private Sub TXT_LW_Validating(sender As Object, e As CancelEventArgs) Handles Txt_LW.Validating
        Try
            Call ValidatePositiveNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider2.SetError(sender, ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Same pair as LL, for AL.
    ''' </summary>
    Private Sub TXT_AL_Validated(sender As Object, e As EventArgs) Handles Txt_AL.Validated
        ErrorProvider2.SetError(sender, "")
        Dim k As Integer
        Dim s As String = CStr(sender.text)
        k = LST_Geosynthetics.SelectedIndex

        MySS1(k).AL = sender.Text
    End Sub

    Private Sub TXT_AL_Validating(sender As Object, e As CancelEventArgs) Handles Txt_AL.Validating
        Try
            Call ValidatePositiveNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider2.SetError(sender, ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Same pair as LL, for AT.
    ''' </summary>
    Private Sub TXT_AT_Validated(sender As Object, e As EventArgs) Handles Txt_AT.Validated
        ErrorProvider2.SetError(sender, "")
        Dim k As Integer
        Dim s As String = CStr(sender.text)
        k = LST_Geosynthetics.SelectedIndex

        MySS1(k).AT = sender.Text
    End Sub

    Private Sub TXT_AT_Validating(sender As Object, e As CancelEventArgs) Handles Txt_AT.Validating
        Try
            Call ValidatePositiveNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider2.SetError(sender, ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Same pair as LL, for WLR.
    ''' </summary>
    Private Sub TXT_WLR_Validated(sender As Object, e As EventArgs) Handles Txt_WLR.Validated
        ErrorProvider2.SetError(sender, "")
        Dim k As Integer
        Dim s As String = CStr(sender.text)
        k = LST_Geosynthetics.SelectedIndex

        MySS1(k).WLR = sender.Text
    End Sub

    Private Sub TXT_WLR_Validating(sender As Object, e As CancelEventArgs) Handles Txt_WLR.Validating
        Try
            Call ValidatePositiveNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider2.SetError(sender, ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Same pair as LL, for WTR.
    ''' </summary>
    Private Sub TXT_WTR_Validated(sender As Object, e As EventArgs) Handles Txt_WTR.Validated
        ErrorProvider2.SetError(sender, "")
        Dim k As Integer
        Dim s As String = CStr(sender.text)
        k = LST_Geosynthetics.SelectedIndex

        MySS1(k).WTR = sender.Text
    End Sub

    Private Sub TXT_WTR_Validating(sender As Object, e As CancelEventArgs) Handles Txt_WTR.Validating
        Try
            Call ValidatePositiveNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider2.SetError(sender, ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Same pair as LL, for TJ.
    ''' </summary>
    Private Sub TXT_TJ_Validated(sender As Object, e As EventArgs) Handles Txt_TJ.Validated
        ErrorProvider2.SetError(sender, "")
        Dim k As Integer
        Dim s As String = CStr(sender.text)
        k = LST_Geosynthetics.SelectedIndex

        MySS1(k).TJ = sender.Text
    End Sub

    Private Sub TXT_TJ_Validating(sender As Object, e As CancelEventArgs) Handles Txt_TJ.Validating
        Try
            Call ValidatePositiveNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider2.SetError(sender, ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Same pair as LL, for TLR.
    ''' </summary>
    Private Sub TXT_TLR_Validated(sender As Object, e As EventArgs) Handles Txt_TLR.Validated
        ErrorProvider2.SetError(sender, "")
        Dim k As Integer
        Dim s As String = CStr(sender.text)
        k = LST_Geosynthetics.SelectedIndex

        MySS1(k).TLR = sender.Text
    End Sub

    Private Sub TXT_TLR_Validating(sender As Object, e As CancelEventArgs) Handles Txt_TLR.Validating
        Try
            Call ValidatePositiveNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider2.SetError(sender, ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Same pair as LL, for TTR.
    ''' </summary>
    Private Sub TXT_TTR_Validated(sender As Object, e As EventArgs) Handles Txt_TTR.Validated
        ErrorProvider2.SetError(sender, "")
        Dim k As Integer
        Dim s As String = CStr(sender.text)
        k = LST_Geosynthetics.SelectedIndex

        MySS1(k).TTR = sender.Text
    End Sub

    Private Sub TXT_TTR_Validating(sender As Object, e As CancelEventArgs) Handles Txt_TTR.Validating
        Try
            Call ValidatePositiveNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider2.SetError(sender, ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Same pair as LL, for carbon, which is also held to a required, non-negative number.
    ''' </summary>
    Private Sub TXT_carbon_Validated(sender As Object, e As EventArgs) Handles Txt_carbon.Validated
        ErrorProvider2.SetError(sender, "")
        Dim k As Integer
        Dim s As String = CStr(sender.text)
        k = LST_Geosynthetics.SelectedIndex

        MySS1(k).carbon = sender.Text
    End Sub

    Private Sub TXT_carbon_Validating(sender As Object, e As CancelEventArgs) Handles Txt_carbon.Validating
        Try
            Call ValidatePositiveNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider2.SetError(sender, ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Same pair as LL, for unit weight.
    ''' </summary>
    Private Sub TXT_Uweight_Validated(sender As Object, e As EventArgs) Handles Txt_Uweight.Validated
        ErrorProvider2.SetError(sender, "")
        Dim k As Integer
        Dim s As String = CStr(sender.text)
        k = LST_Geosynthetics.SelectedIndex

        MySS1(k).Uweight = sender.Text
    End Sub

    Private Sub TXT_Uweight_Validating(sender As Object, e As CancelEventArgs) Handles Txt_Uweight.Validating
        Try
            Call ValidatePositiveNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider2.SetError(sender, ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Same pair as LL, for roll weight.
    ''' </summary>
    Private Sub TXT_Rweight_Validated(sender As Object, e As EventArgs) Handles Txt_Rweight.Validated
        ErrorProvider2.SetError(sender, "")
        Dim k As Integer
        Dim s As String = CStr(sender.text)
        k = LST_Geosynthetics.SelectedIndex

        MySS1(k).Rweight = sender.Text
    End Sub

    Private Sub TXT_Rweight_Validating(sender As Object, e As CancelEventArgs) Handles Txt_Rweight.Validating
        Try
            Call ValidatePositiveNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider2.SetError(sender, ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Polymer is free text: any value, including empty, is stored on the selected entry.
    ''' </summary>
    Private Sub TXT_Polymer_Validated(sender As Object, e As EventArgs) Handles Txt_Polymer.Validated
        ErrorProvider2.SetError(sender, "")
        Dim k As Integer
        Dim kk As Integer
        Dim s As String = CStr(sender.text)
        k = LST_Geosynthetics.SelectedIndex
        Try
            MySS1(k).Polymer = s
        Catch ex As Exception
            ErrorProvider2.SetError(sender, ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Only the text conversion can throw here, so the polymer field accepts any text.
    ''' </summary>
    Private Sub TXT_Polymer_Validating(sender As Object, e As CancelEventArgs) Handles Txt_Polymer.Validating
        Dim lastrow As Integer = LST_Geosynthetics.Items.Count
        Dim k As Integer
        Dim kselected As Integer = LST_Geosynthetics.SelectedIndex
        Dim userNewname As String
        Dim nsRock As String
        Try
            userNewname = CStr(sender.Text)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider2.SetError(sender, ex.Message)
        End Try


    End Sub
    ''' <summary>
    ''' Same pair as LL, for Jstr.
    ''' </summary>
    Private Sub TXT_Jstr_Validated(sender As Object, e As EventArgs) Handles Txt_Jstr.Validated
        ErrorProvider2.SetError(sender, "")
        Dim k As Integer
        Dim s As String = CStr(sender.text)
        k = LST_Geosynthetics.SelectedIndex

        MySS1(k).Jstr = sender.Text
    End Sub

    Private Sub TXT_Jstr_Validating(sender As Object, e As CancelEventArgs) Handles Txt_Jstr.Validating
        Try
            Call ValidatePositiveNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider2.SetError(sender, ex.Message)
        End Try

    End Sub
    ''' <summary>
    ''' Same pattern as LL, for ULS.
    ''' </summary>
    Private Sub TXT_ULS_Validated(sender As Object, e As EventArgs)
        ErrorProvider2.SetError(sender, "")
        Dim k As Integer
        Dim s As String = CStr(sender.text)
        k = LST_Geosynthetics.SelectedIndex

        MySS1(k).ULS = sender.Text
    End Sub

    Private Sub TXT_ULS_Validating(sender As Object, e As CancelEventArgs)
        Try
            Call ValidatePositiveNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider2.SetError(sender, ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Mirrors Rbtn_Steel_Grid's handler in reverse, so either button yields the same picture,
    ''' panels and Is_Unixial for the selected entry.
    ''' </summary>
    Private Sub Rbtn_Steel_Strip_CheckedChanged(sender As Object, e As EventArgs) Handles Rbtn_Steel_Strip.CheckedChanged
        Dim k As Integer = LST_Geosynthetics.SelectedIndex
        If Rbtn_Steel_Strip.Checked Then
            PictureBox1.Image = ImageList2.Images(0)
            MySS1(k).Is_Unixial = False
            Panel2.Visible = True
            Panel3.Visible = False
        Else
            PictureBox1.Image = ImageList2.Images(1)

            MySS1(k).Is_Unixial = True
            Panel2.Visible = False
            Panel3.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Checked means uniaxial: image 1 with Panel3, otherwise image 0 with Panel2.
    ''' </summary>
    Private Sub Rbtn_Steel_Grid_CheckedChanged(sender As Object, e As EventArgs) Handles Rbtn_Steel_Grid.CheckedChanged
        Dim k As Integer = LST_Geosynthetics.SelectedIndex
        If Rbtn_Steel_Grid.Checked Then
            PictureBox1.Image = ImageList2.Images(1)

            MySS1(k).Is_Unixial = True
            Panel2.Visible = False
            Panel3.Visible = True
        Else
            PictureBox1.Image = ImageList2.Images(0)
            MySS1(k).Is_Unixial = False
            Panel2.Visible = True
            Panel3.Visible = False
        End If
    End Sub
    ''' <summary>
    ''' VoiceOffForForm stays True from load until the form is hidden.
    ''' </summary>
    Sub Form_loading(sender As Object, e As EventArgs) Handles Me.Load
        VoiceOffForForm = True
    End Sub


    Sub Form_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        ' OK and Cancel both hide the form, which clears the flag before the constructor
        ' continues.
        If Me.Visible = False Then
            VoiceOffForForm = False
        End If
    End Sub
End Class
