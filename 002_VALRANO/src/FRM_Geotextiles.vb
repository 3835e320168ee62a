' Provides a modal editor for the list of geotextile records used by the project. The second
' constructor copies the Geotextiles array into the working array MySS1, fills the list box and
' shows the dialog. Each text box writes its value into the selected MySS1 record through a
' Validating/Validated handler pair. When OK is pressed, the constructor copies MySS1 back into
' Geotextiles after ShowDialog returns; Cancel leaves Geotextiles as it was. List box index i and
' MySS1(i) stand for the same record, so every add, delete and import changes both together.
Imports System.Xml
Imports VALRANO.MOD_Geogrids

Public Class FRM_Geotextiles
    ''' <summary>
    ''' Set to True only by OK, after the user confirms if results exist; the constructor reads it
    ''' after ShowDialog to decide whether MySS1 is copied back.
    ''' </summary>
    Dim GetValues As Boolean = False
    ' temporary geotextile objects (to allow user 
    '  to esc from form w/o keeping changes
    Dim MySS1() As Geotextile

    ' current section number
    Dim nSectionCur As Integer
    ''' <summary>
    ''' This constructor shows no dialog: it localizes the controls and passes the form to
    ''' AddControlFormToXml with the given document and node, leaving MySS1 as Nothing and
    ''' nSectionCur at 0.
    ''' </summary>
    Public Sub New(ByRef xDoc As XmlDocument, ByRef node As XmlElement)
        InitializeComponent()

        'add any initialization after the InitializeComponent() call.
        InitFormLocale()

        AddControlFormToXml(Me, xDoc, node)
    End Sub
    ''' <summary>
    ''' Creates a new instance of FRM_Geotextiles and shows it as a dialog
    ''' </summary>
    ''' <remarks></remarks>
    Sub New(ByRef MyN As Integer, ByRef NsectionCur1 As Integer, nGSindex As Integer)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        'add any initialization after the InitializeComponent() call.
        InitFormLocale()

        ' set current section number
        nSectionCur = NsectionCur1

        'copy Geotextiles() to MySS1() if any exist

        With Project3D
            ' With no existing geotextiles MySS1 stays Nothing and the editing controls are
            ' disabled until New adds a first record.
            If Geotextiles Is Nothing Then
                Enable_form(False)
            Else
                Enable_form(True)
                ' GetUpperBound(0) is the last index, not the count: three records give 2, and
                ' ReDim MySS1(2) makes three slots.
                Dim SS_nElem = Geotextiles.GetUpperBound(0)
                ReDim MySS1(SS_nElem)

                For i As Integer = 0 To SS_nElem
                    ' Each slot gets its own new Geotextile filled by CopyGeoTextile instead of
                    ' holding the object from Geotextiles.
                    MySS1(i) = New Geotextile
                    CopyGeoTextile(Geotextiles(i), MySS1(i))
                Next
            End If
            'update units based on user's preferences
            UpdateMyUnits(.DesignSections(nSectionCur).MyInfo)
            'populate the listbox of section names
            If MySS1 Is Nothing Then

            Else
                ' Items are added in array order, so the list position of each name matches its
                ' MySS1 index.
                UpdateSSlist(MySS1)
            End If

            ' default selected
            Try
                ' Setting SelectedIndex raises SelectedIndexChanged, which loads that record into
                ' the text boxes; an index beyond the list throws and is ignored, leaving no
                ' record shown.
                LST_Geosynthetics.SelectedIndex = nGSindex
            Catch ex As Exception

            End Try
           
            ' Blocks until OK or Cancel hides the form or it is closed; everything after this line
            ' runs once the edit session ends.
            ShowDialog()

            ' GetSteelStripValues copies the working list into Geotextiles, and UpdateBitmapsNow
            ' then redraws the design sections with the committed data.
            If GetValues = True Then
                GetSteelStripValues()
                UpdateBitmapsNow(.DesignSections, True, 0)
            End If
        End With
        ' The form is disposed before New returns, so the whole edit session happens inside the
        ' constructor call.
        Me.Dispose()
    End Sub

    Private Sub InitFormLocale()

        MOD_Localization.InitFormLocale(Me)
    End Sub

    ''' <summary>
    ''' The New button is not included here, so it stays usable and can create the first record when
    ''' the form starts disabled.
    ''' </summary>
    Private Sub Enable_form(ByRef Enable As Boolean)

        TabControl1.Enabled = Enable
        RBTN_Delete1.Enabled = Enable
        LST_Geosynthetics.Enabled = Enable

    End Sub


    ''' <summary>
    ''' Force labels combine the force and length units, for example "kN" and "m" give "kN/m". The
    ''' unit weight label depends only on UnitSystem: 1 gives lbs/ft2 and any other value gives
    ''' kg/m2.
    ''' </summary>
    Private Sub UpdateMyUnits(ByVal MyI As MODprojectInfo.ProjectInformation)
        Dim MyD, MyL, MyF, MyFY, MyWDL As String
        MyD = MyI.UnitD
        MyL = MyI.UnitL
        MyF = MyI.UnitF & "/" & MyI.UnitL
        MyFY = MyI.UnitFy
        MyWDL = MyI.UnitWDL
        LAB_LL.Text = MyL
        LAB_LW.Text = MyL
        If Project3D.GeneralInfo.UnitSystem = 1 Then
            LAB_Uweight.Text = "lbs/ft2"
        Else
            LAB_Uweight.Text = "kg/m2"
        End If
        LAB_Creep.Text = MyF
        LAB_LTS.Text = MyF
        LAB_TTS.Text = MyF
    End Sub
    ''' <summary>
    ''' Clears and rebuilds the list from the given array, which must not be Nothing; the parameter
    ''' hides the MySS1 field of the same name.
    ''' </summary>
    Private Sub UpdateSSlist(ByVal MySS1 As Geotextile())
        Dim N = MySS1.GetUpperBound(0)
        ' use the listbox to select section.
        ' fill the listbox with section names
        LST_Geosynthetics.Items.Clear()
        For i = 0 To N
            LST_Geosynthetics.Items.Add(MySS1(i).Name)
        Next
    End Sub
    ''' <summary>
    ''' Copies every field of one record into its text box as is; text box edits flow back only
    ''' through the Validated handlers below.
    ''' </summary>
    Private Sub UpdateSSform(ByVal MyS As Geotextile)

        ' name
        TXT_Name.Text = MyS.Name
        'dimension
        Txt_LL.Text = MyS.LL
        Txt_LW.Text = MyS.LW

        Txt_Uweight.Text = MyS.Uweight
        Txt_Polymer.Text = MyS.Polymer
        Txt_Strain.Text = MyS.Strain
        Txt_creep.Text = MyS.Creep
        Txt_LTS.Text = MyS.LTS
        Txt_TTS.Text = MyS.TTS

    End Sub
    ''' <summary>
    ''' Reverse of UpdateSSform: reads every text box into the passed record.
    ''' </summary>
    Private Sub GetSSform(ByRef MyS As Geotextile)

        MyS.Name = TXT_Name.Text
        'dimension
        MyS.LL = Txt_LL.Text
        MyS.LW = Txt_LW.Text

        MyS.Uweight = Txt_Uweight.Text
        MyS.Polymer = Txt_Polymer.Text
        MyS.Strain = Txt_Strain.Text
        MyS.Creep = Txt_creep.Text
        MyS.LTS = Txt_LTS.Text
        MyS.TTS = Txt_TTS.Text


    End Sub

    ''' <summary>
    ''' When the IsCalculated flag is set, OK asks for confirmation, in Italian when LangNumber is
    ''' 1. Choosing Cancel in that box still hides the form with GetValues False, so the edits are
    ''' dropped.
    ''' </summary>
    Private Sub BTNOk_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTNOk.Click
        If IsCalculated = True Then
            Dim MyResponse As Integer
            Dim Msg = ""
            If LangNumber = 1 Then
                Msg = "Questa azione cancellerà i risultati dell' analisi precedente." & vbCrLf
                Msg &= "Si desidera procedere?"
                ' Displays MsgBox with several options.
                MyResponse = MsgBox(Msg, MsgBoxStyle.OkCancel, MyProgName & ":  Avviso")
            Else
                Msg = "This action will reset project results." & vbCrLf
                Msg &= "Do you want to proceed?"
                ' Displays MsgBox with several options.
                MyResponse = MsgBox(Msg, MsgBoxStyle.OkCancel, MyProgName & ": WARNING")
            End If

            ' Confirming clears the calculated flag both on the current design section and on its
            ' current stage before the new geotextile data is committed.
            If MyResponse = MsgBoxResult.Ok Then
                GetValues = True
                'Erase project results
                With Project3D
                    .DesignSections(nSectionCur).IsCalculated = False
                    'Erase project results
                    'Erase stage results
                    .DesignSections(nSectionCur).Stages(.DesignSections(nSectionCur).StageCur).IsCalculated = False
                End With
            End If
        Else
            GetValues = True
        End If
        ' Hide rather than Close lets ShowDialog return to the constructor, which then commits or
        ' discards and disposes the form.
        Me.Hide()
    End Sub

    Private Sub BTNCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BTNCancel.Click
        GetValues = False
        Me.Hide()
    End Sub

    ''' <summary>
    ''' Resizes Geotextiles to the working count and fills each slot with a new object copied from
    ''' MySS1. If every record was deleted, MySS1 is an empty array with upper bound -1, so
    ''' Geotextiles becomes empty too. If MySS1 is Nothing, Geotextiles is left unchanged.
    ''' </summary>
    Private Sub GetSteelStripValues()
        Dim nIndex As Integer

        If MySS1 Is Nothing Then Exit Sub
        nIndex = MySS1.GetUpperBound(0)
        ReDim Preserve Geotextiles(nIndex)
        For i = 0 To nIndex
            Geotextiles(i) = New Geotextile
            CopyGeoTextile(MySS1(i), Geotextiles(i))
        Next i
    End Sub


    ''' <summary>
    ''' The new index is 0 when MySS1 is Nothing, otherwise the upper bound plus 1. With three
    ''' records the bound is 2, so the new record goes in slot 3 and is named "Geotextile 4".
    ''' </summary>
    Private Sub BTNNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RBTN_New1.Click
        Dim nIndex As Integer = 0
        Try
            ' add a blank geotextile to the end of the list
            If MySS1 Is Nothing Then

            Else
                'increment the upper bound of MySS1
                nIndex = MySS1.GetUpperBound(0)
                nIndex = nIndex + 1
            End If

            ' ReDim Preserve keeps existing records; when MySS1 was Nothing it creates a one-slot
            ' array.
            ReDim Preserve MySS1(nIndex)
            MySS1(nIndex) = New Geotextile
            MySS1(nIndex).Name = "Geotextile " & (nIndex + 1)

            ' add to the listbox
            LST_Geosynthetics.Items.Add(MySS1(nIndex).Name)
            ' set focus to the new geotextile
            LST_Geosynthetics.SelectedIndex = nIndex

            ' activate form
            Enable_form(True)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Removes the selected record from MySS1 and the list after a Yes/No prompt; any exception,
    ''' such as MySS1 being Nothing, is swallowed.
    ''' </summary>
    Private Sub RBTN_Delete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles RBTN_Delete1.Click
        Try
            Dim i, index, NN As Integer
            Dim n As Integer
            Dim Prompt = ""
            index = LST_Geosynthetics.SelectedIndex
            n = MySS1.GetUpperBound(0)
            If n >= 0 Then
                Prompt = "This action will erase this section." & vbCrLf
                Prompt &= "Would you like to proceed?"
                NN = MsgBox(Prompt, vbYesNo, "WARNING: DELETE SECTION?")
                If NN <> vbYes Then Exit Sub
                ' n = 0 means the only record is being deleted; the array then shrinks to bound -1
                ' (empty), and New can start again from index 0.
                If n = 0 Then Enable_form(False)
                ' Deleting the last slot only truncates; after removal the new last record, index
                ' n, is selected, or no record is selected when n is -1.
                If index = n Then
                    'remove last geotextile
                    n -= 1
                    ReDim Preserve MySS1(n)
                    ' delete from the listbox
                    LST_Geosynthetics.Items.RemoveAt(index)
                    ' set focus to the last geotextile
                    LST_Geosynthetics.SelectedIndex = n
                Else
                    ' shift all geotextiles forward one (i.e., replace deleted index with index+1
                    For i = index To n - 1
                        ' Example with three records and index 0: slot 1 moves to 0 and slot 2
                        ' moves to 1, then the array is cut to bound 1.
                        MySS1(i) = MySS1(i + 1)
                    Next i
                    ' reduce array to 1 less than total
                    n -= 1
                    ReDim Preserve MySS1(n)
                    ' delete from the listbox
                    LST_Geosynthetics.Items.RemoveAt(index)
                    ' set focus to the last geotextile
                    LST_Geosynthetics.SelectedIndex = n
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Loads the selected record into the text boxes; with no selection, MySS1(-1) throws and is
    ''' ignored, so the boxes keep their previous values.
    ''' </summary>
    Private Sub LST_Tiebacks_SelectedIndexChanged_1(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles LST_Geosynthetics.SelectedIndexChanged
        Try
            Dim index As Integer

            ' determine selected geotextile
            index = LST_Geosynthetics.SelectedIndex

            UpdateSSform(MySS1(index))
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' PassValues is read right after FRM_GeotextileDatabase is constructed; only when it is True
    ''' is anything imported.
    ''' </summary>
    Private Sub BTN_Import_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BTN_Import.Click
        Dim myFRM As FRM_GeotextileDatabase
        Dim MyResponse As Integer
        Dim Msg = ""
        Dim n As Integer
        myFRM = New FRM_GeotextileDatabase
        If myFRM.PassValues = True Then

            Msg = "Select YES to replace the current section with the imported section." & vbCrLf
            Msg &= "Select No to add the imported section as a new section." & vbCrLf
            ' n starts at -1 when there are no records, so the append branch below puts the first
            ' import in slot 0.
            If MySS1 Is Nothing Then n = -1 Else n = MySS1.GetUpperBound(0)
            MyResponse = MsgBox(Msg, MsgBoxStyle.YesNo, "Warning: Replace section?")
            ' Yes replaces the selected record in place; Yes with nothing selected, or No, appends
            ' a new record instead.
            If MyResponse = vbYes And LST_Geosynthetics.SelectedIndex >= 0 Then
                n = LST_Geosynthetics.SelectedIndex
                myFRM.PassToGeotextile(MySS1(n))
                LST_Geosynthetics.Items(n) = MySS1(n).Name
            Else
                n += 1
                ReDim Preserve MySS1(n)
                MySS1(n) = New Geotextile
                myFRM.PassToGeotextile(MySS1(n))
                LST_Geosynthetics.Items.Add(MySS1(n).Name)

            End If
            ' Selecting n shows the imported values in the text boxes, whether the record was
            ' replaced or appended.
            LST_Geosynthetics.SelectedIndex() = n
        End If
    End Sub
#Region "Form Validation"

    ''' <summary>
    ''' Throws with a message for the user: empty text, non-numeric text, or a value below zero.
    ''' Zero is accepted. Callers catch the exception, cancel the focus change and show the message.
    ''' </summary>
    Private Sub ValidatePositiveNumber(ByVal sender As Object)
        If sender.Text.Length = 0 Then
            Throw New Exception("This is a required field")
        End If
        Dim Txt As String = sender.Text
        Dim Ty As Boolean = IsNumeric(Txt)
        If Ty = False Then
            Throw New Exception("Enter a numeric value")
        Else
            If Ty = True Then
                ' Text that cannot be converted throws on this conversion, and the Validating handler
                ' shows that exception's message.
                Dim A As Double = sender.Text
                If A < 0 Then Throw New Exception("Enter a positive value")
            End If
        End If
    End Sub
    ''' <summary>
    ''' Empty text is turned into "0" instead of failing; only non-numeric text throws.
    ''' </summary>
    Private Sub ValidateNumber(ByVal sender As Object)

        If sender.Text.Length = 0 Then
            sender.Text = "0"
        Else
            Dim Txt As String = sender.Text
            Dim Ty As Boolean = IsNumeric(Txt)
            If Ty = False Then
                Throw New Exception("Enter a numeric value")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Runs only after TXT_name_Validating lets focus leave. Duplicates are checked again
    ''' case-insensitively, skipping the record's own position. A match shows an error and leaves
    ''' the list and record unchanged. Otherwise the list item and MySS1 name are updated, and the
    ''' same index is selected again so the edited record stays current.
    ''' </summary>
    Private Sub TXT_name_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles TXT_Name.Validated
        Dim Txt As String
        Dim Index As Integer
        Dim A As String
        Dim i, n As Integer
        ErrorProvider1.SetError(sender, "")
        Txt = sender.text
        Index = LST_Geosynthetics.SelectedIndex
        Try
            n = LST_Geosynthetics.Items.Count - 1
            For i = 0 To n
                A = LST_Geosynthetics.Items(i)
                If StrComp(Txt, A, CompareMethod.Text) = 0 And i <> Index Then
                    Throw New Exception("This geotextile name already exists. Enter another name.")
                End If
            Next
            LST_Geosynthetics.Items(Index) = Txt
            LST_Geosynthetics.SelectedIndex() = Index
            TXT_Name.Text = Txt
            MySS1(Index).Name = Txt
        Catch ex As Exception
            ErrorProvider1.SetError(sender, ex.Message())
        End Try
    End Sub

    ''' <summary>
    ''' Rejects a name that matches another item's name regardless of case and keeps focus in the
    ''' box. The loop runs from 1 to the item count and reads item i - 1. A successful check does
    ''' not clear the error icon; the Validated handler does that.
    ''' </summary>
    Private Sub TXT_name_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TXT_Name.Validating
        Dim Txt As String
        Dim N1 As String
        Dim N As Integer = LST_Geosynthetics.Items.Count
        Dim i As Integer
        Dim n_current As Integer
        n_current = LST_Geosynthetics.SelectedIndex
        Try
            Txt = sender.Text
            For i = 1 To N
                N1 = LST_Geosynthetics.Items(i - 1)
                If (StrComp(Txt.ToUpper, N1.ToUpper, CompareMethod.Text) = 0) And (n_current <> i - 1) Then
                    Throw New Exception("Geotextile name must be unique.")
                End If
            Next
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message())
        End Try

    End Sub
    ''' <summary>
    ''' The LL, LW, Uweight, Strain, Creep, LTS and TTS boxes all follow this pattern: Validating
    ''' checks the text, and Validated then clears the error and stores the raw text into the
    ''' selected record.
    ''' </summary>
    Private Sub TXT_LL_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Txt_LL.Validated
        Dim Txt As String
        Dim Index As Integer

        ErrorProvider1.SetError(sender, "")
        Txt = sender.text
        Index = LST_Geosynthetics.SelectedIndex
        MySS1(Index).LL = sender.Text

    End Sub
    ''' <summary>
    ''' Cancelling keeps focus in the box, so Validated and the store into MySS1 do not run for
    ''' invalid text.
    ''' </summary>
    Private Sub TXT_LL_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Txt_LL.Validating
        Try
            ValidatePositiveNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message())
        End Try
    End Sub

    Private Sub TXT_LW_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Txt_LW.Validated
        Dim Txt As String
        Dim Index As Integer

        ErrorProvider1.SetError(sender, "")
        Txt = sender.text
        Index = LST_Geosynthetics.SelectedIndex
        MySS1(Index).LW = sender.Text

    End Sub
    Private Sub TXT_LW_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Txt_LW.Validating
        Try
            ValidatePositiveNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message())
        End Try
    End Sub


    Private Sub TXT_Uweight_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Txt_Uweight.Validated
        Dim Txt As String
        Dim Index As Integer

        ErrorProvider1.SetError(sender, "")
        Txt = sender.text
        Index = LST_Geosynthetics.SelectedIndex

        MySS1(Index).Uweight = sender.Text

    End Sub
    Private Sub TXT_Uweight_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Txt_Uweight.Validating
        Try
            ValidatePositiveNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message())
        End Try
    End Sub


    Private Sub TXT_Strain_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Txt_Strain.Validated
        Dim Txt As String
        Dim Index As Integer

        ErrorProvider1.SetError(sender, "")
        Txt = sender.text
        Index = LST_Geosynthetics.SelectedIndex

        MySS1(Index).Strain = sender.Text

    End Sub
    Private Sub TXT_Strain_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Txt_Strain.Validating
        Try
            ValidatePositiveNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message())
        End Try
    End Sub


    ''' <summary>
    ''' Polymer is free text with no numeric check; the store is wrapped in Try so an error here
    ''' shows on the box.
    ''' </summary>
    Private Sub TXT_Polymer_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Txt_Polymer.Validated
        Dim Txt As String
        Dim Index, i As Integer

        ErrorProvider1.SetError(sender, "")
        Txt = sender.text
        Index = LST_Geosynthetics.SelectedIndex

        Try
            MySS1(Index).Polymer = Txt
        Catch ex As Exception
            ErrorProvider1.SetError(sender, ex.Message())
        End Try
    End Sub
    ''' <summary>
    ''' Reads the text inside a Try but applies no rule, so this handler lets any text through.
    ''' </summary>
    Private Sub TXT_Polymer_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Txt_Polymer.Validating
        Dim N As Integer
        Dim Txt As String
        Dim i, N1, N2 As Integer

        N = LST_Geosynthetics.Items.Count
        N2 = LST_Geosynthetics.SelectedIndex
        Try
            Txt = sender.Text

        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message())
        End Try
    End Sub


    Private Sub TXT_Creep_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Txt_creep.Validated
        Dim Txt As String
        Dim Index As Integer

        ErrorProvider1.SetError(sender, "")
        Txt = sender.text
        Index = LST_Geosynthetics.SelectedIndex

        MySS1(Index).Creep = sender.Text
    End Sub
    Private Sub TXT_Creep_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Txt_creep.Validating
        Try
            ValidatePositiveNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message())
        End Try
    End Sub


    Private Sub TXT_LTS_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Txt_LTS.Validated
        Dim Txt As String
        Dim Index As Integer

        ErrorProvider1.SetError(sender, "")
        Txt = sender.text
        Index = LST_Geosynthetics.SelectedIndex

        MySS1(Index).LTS = sender.Text
    End Sub
    Private Sub TXT_LTS_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Txt_LTS.Validating
        Try
            ValidatePositiveNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message())
        End Try
    End Sub

    Private Sub TXT_TTS_Validated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Txt_TTS.Validated
        Dim Txt As String
        Dim Index As Integer

        ErrorProvider1.SetError(sender, "")
        Txt = sender.text
        Index = LST_Geosynthetics.SelectedIndex

        MySS1(Index).TTS = sender.Text
    End Sub
    Private Sub TXT_TTS_Validating(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Txt_TTS.Validating
        Try
            ValidatePositiveNumber(sender)
        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message())
        End Try
    End Sub
#End Region

    ''' <summary>
    ''' The VoiceOffForForm flag is set while the form is loaded and cleared by Form_VisibleChanged
    ''' when OK or Cancel hides it.
    ''' </summary>
    Public Sub Form_loading(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        VoiceOffForForm = True
    End Sub
    Public Sub Form_VisibleChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.VisibleChanged

        ' Only the hide transition resets the flag; becoming visible leaves it as Form_loading set
        ' it.
        If Me.Visible = False Then
            VoiceOffForForm = False
        End If
    End Sub

End Class
