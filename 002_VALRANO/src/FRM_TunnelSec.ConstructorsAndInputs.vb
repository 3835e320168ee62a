' Edits a list of tunnel cross-sections in a modal dialog. The constructor clones the caller's
' sections into L and lists their names in LST, then shows the form; only when OK was pressed does
' it replace the caller's list with clones of L. Selecting an entry in LST calls UpdateFRM, which
' copies that section into the controls, and each validating or selection handler writes one
' edited value back into L at LST.SelectedIndex, so L and LST.Items must stay aligned by index.
' The shape combo picks one of five tab pages, and the lining combos are filled from
' Project3D.Linings, so a combo index equals a lining id. IsUpdating keeps the shape handler from
' acting while UpdateFRM loads values.
Imports Elegant.Ui
Imports System.ComponentModel
Imports System.Math

Partial Public Class FRM_TunnelSec
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Working copies of the sections being edited; index k here matches LST.Items(k), and every
    ''' handler reaches the current section as L(LST.SelectedIndex).
    ''' </summary>
    Dim L As New List(Of TunnelSection)
    Dim Cadwindow As New CADwindowTunnel      ' finestra per visualizzazione 2D dei distruttori e dei list
    Dim fire_linings As Boolean = False
    Private WithEvents Button2N As Elegant.Ui.Button

    ''' <summary>
    ''' Loads no sections and never shows the dialog: it only initialises the components and the
    ''' locale and passes the form's controls to AddControlFormToXml with the given document and
    ''' node.
    ''' </summary>
    Public Sub New(ByRef xDoc As Xml.XmlDocument, ByRef node As Xml.XmlElement)
        InitializeComponent()
        '// controllo che ci siano tutti gli elementi
        InitFormLocale(Me)
        AddControlFormToXml(Me, xDoc, node)
    End Sub

    ''' <summary>
    ''' o is used late-bound as a list of TunnelSection (enumerated, cleared, added to, counted) and
    ''' n as the index to preselect; a negative n selects the first section.
    ''' </summary>
    Public Sub New(ByRef o As Object, ByRef n As Object)
        InitializeComponent()

        InitFormLocale(Me)
        ' Remembered so that Cancel can put the shared tag counter back to its value from before
        ' the dialog opened.
        InitialTagNumber = TunnelSection.NextTagNumber
        ' A one-pixel item height with fixed sizing leaves the tab headers practically invisible,
        ' so pages change only through UpdateBoxes.
        TAB_sections.ItemSize = New System.Drawing.Size(0, 1)
        TAB_sections.SizeMode = TabSizeMode.Fixed
        ' Units and lining combos are set before any section is selected, because selecting an
        ' entry in LST below runs UpdateFRM, which clamps lining ids against the combo item
        ' counts.
        UpdateUnits(Project3D.GeneralInfo)
        '' popola cmboBox sezione galleria iniziale e finale
        updateLiningSectionCombos()
        '' carica sez di scavo in lista

        For Each item As TunnelSection In o
            ' Cloned so that edits in the dialog touch only copies; the caller's list stays
            ' unchanged unless OK is pressed.
            L.Add(item.Clone(True))
            LST.Items.Add(item.Name)
        Next
        '' aggiorna form a active section
        If n >= 0 Then
            ' Setting SelectedIndex raises LST_SelectedIndexChanged, which loads that section into
            ' the controls through UpdateFRM.
            If L.Count > 0 Then LST.SelectedIndex = n
        Else
            If L.Count > 0 Then LST.SelectedIndex = 0
        End If

        '' start render
        RenderTimer.Interval = 50
        ' Started before ShowDialog, the timer ticks every 50 ms, about 20 times a second, while
        ' the dialog is open.
        RenderTimer.Start()

        PAN_MAIN.Enabled = True

        ' An empty input still opens with one default section, so there is always a section
        ' selected to edit.
        If L.Count = 0 Then
            Dim ls As New TunnelSection(True)
            ls.SetDefault(Project3D.GeneralInfo)
            L.Add(ls)
            LST.Items.Add(ls.Name)
            LST.SelectedIndex = L.Count - 1
            RBTN_Delete1.Enabled = True
            BTN_CLONE.Enabled = True
        End If
        ' Modal; the code below runs only after OK or Cancel ends the dialog (DialogResult, which hides
        ' it without validating the fields or disposing it, and gives the main window back), so L can
        ' still be read.
        Me.ShowDialog()
        ' In this code GetVals becomes True only in BTNOk_Click; closing the dialog any other way
        ' takes the Else branch.
        If GetVals Then
            ' The caller's list is emptied and refilled with fresh clones, so the working copies
            ' in L are never handed out; updategenericsection runs on each new element right after
            ' it is added.
            o.Clear()
            For Each item As TunnelSection In L
                o.Add(item.Clone(True))
                updategenericsection(o(o.count - 1))
            Next
        Else
            ' Cancel undoes any advance of the shared tag counter made while the dialog was open.
            TunnelSection.NextTagNumber = InitialTagNumber
        End If
        Me.Close()
    End Sub


    ''' <summary>
    ''' Each enumTunnelType value handled here maps to a fixed tab page, 0 to 4 in the order
    ''' Rectangular, Circular, HorseShoe, Oval, Generic; any other index leaves the current page as
    ''' it is.
    ''' </summary>
    Private Sub UpdateBoxes()
        Select Case CBX_SHAPE_TYPE.SelectedIndex
            Case enumTunnelType.Rectangular
                TAB_sections.SelectedIndex = 0

            Case enumTunnelType.Circular
                TAB_sections.SelectedIndex = 1

            Case enumTunnelType.HorseShoe
                TAB_sections.SelectedIndex = 2

            Case enumTunnelType.Oval
                TAB_sections.SelectedIndex = 3

            Case enumTunnelType.Generic
                TAB_sections.SelectedIndex = 4

        End Select
    End Sub

    Private Sub UpdateFRM(ByRef s As TunnelSection)
        ' IsUpdating stops CBX_SHAPE_TYPE_SelectedIndexChanged, raised by the assignment below,
        ' from writing the shape back and calling UpdateFRM again; it is reset at the end.
        IsUpdating = True

        TXT_Name.Text = s.Name
        CBX_SHAPE_TYPE.SelectedIndex = s.SHAPE_TYPE
        TXT_Permeability.Text = s.Permeability

        Select Case s.SHAPE_TYPE
            Case enumTunnelType.Rectangular
                ' Zero dimensions are replaced by defaults in the section itself, not only in the
                ' text boxes; for example, a rectangular section with b = 0 and H = 0 becomes 20
                ' by 10.
                If s.b = 0 Then s.b = 20.0
                If s.H = 0 Then s.H = 10.0

                TXT_Rec_B.Text = s.b
                TXT_Rec_H.Text = s.H

                ' Min clamps a stored lining id to the last combo item: with 3 linings an id of 5
                ' selects index 2, and with no linings Count - 1 gives -1.
                CBX_RecLiningRoof.SelectedIndex = Min(CBX_RecLiningRoof.Items.Count - 1, s.LiningId_roof)
                CBX_RecLiningWall.SelectedIndex = Min(CBX_RecLiningWall.Items.Count - 1, s.LiningId_wall)
                CBX_RecLiningBase.SelectedIndex = Min(CBX_RecLiningBase.Items.Count - 1, s.LiningId_base)

            Case enumTunnelType.Circular
                If s.r = 0 Then s.r = 20.0
                TXT_CirR.Text = s.r
                ' When the value changes, this raises CHK_CircHasInitialLining_CheckedChanged,
                ' which also sets the group's visibility and writes the same flag back.
                CHK_CircHasInitialLining.Checked = s.HAS_INITIAL_PROP

                ' A change of selection here raises CBX_cirFinalLining_SelectedIndexChanged, so a
                ' clamped id is stored back into LiningId_final.
                CBX_cirFinalLining.SelectedIndex = Min(CBX_cirFinalLining.Items.Count - 1, s.LiningId_final)
                If (s.HAS_INITIAL_PROP) Then
                    GRP_circ_InitialLining.Visible = True
                    CBX_cirInitialLining.SelectedIndex = Min(CBX_cirInitialLining.Items.Count - 1, s.LiningId_Initial)
                Else
                    GRP_circ_InitialLining.Visible = False
                End If

            Case enumTunnelType.HorseShoe
                If s.b = 0 Then s.b = 20.0
                If s.H = 0 Then s.H = 10.0

                TXT_HS_B.Text = s.b
                TXT_HS_H.Text = s.H
                ' Unlike b and H, r gets no default in this case.
                TXT_HS_r.Text = s.r

                CBX_HSLiningRoof.SelectedIndex = Min(CBX_HSLiningRoof.Items.Count - 1, s.LiningId_roof)
                CBX_HSLiningWall.SelectedIndex = Min(CBX_HSLiningWall.Items.Count - 1, s.LiningId_wall)
                CBX_HSLiningBase.SelectedIndex = Min(CBX_HSLiningBase.Items.Count - 1, s.LiningId_base)

            Case enumTunnelType.Oval
                If s.H = 0 Then s.H = 8.0
                If s.rH = 0 Then s.rH = 10.0
                If s.rV = 0 Then s.rV = 5.0

                TXT_Oval_H.Text = s.H
                TXT_OVAL_rH.Text = s.rH
                TXT_OVAL_rV.Text = s.rV

                CBX_OVALLiningWall.SelectedIndex = Min(CBX_OVALLiningWall.Items.Count - 1, s.LiningId_wall)
                CBX_OVALLiningBase.SelectedIndex = Min(CBX_OVALLiningBase.Items.Count - 1, s.LiningId_base)

            Case enumTunnelType.Generic
                ' A generic section that has not been generated yet has its segments, areas and
                ' user polylines emptied before usersectionToForm shows it.
                If Not s.GenericSection.SectionIsGenerated Then
                    s.GenericSection.ControlableSegmentsEx.Clear()
                    s.GenericSection.ControlableSegmentsIn.Clear()
                    s.GenericSection.Areas.Clear()
                    s.GenericSection.ExPolUser.pointlist.Clear()
                    s.GenericSection.IntPolUser.Clear()
                End If

        End Select

        ' Runs for every shape type, not only Generic.
        usersectionToForm(s.GenericSection)
        IsUpdating = False
    End Sub

    Private Sub UpdateUnits(ByRef MyI As MODprojectInfo.ProjectInformation)
        LAB_L3.Text = MyI.UnitL
        LAB_L4.Text = MyI.UnitL
        LAB_L5.Text = MyI.UnitL
        LAB_L6.Text = MyI.UnitL
        LAB_L7.Text = MyI.UnitL
        LAB_L8.Text = MyI.UnitL
        LAB_L9.Text = MyI.UnitL
        LAB_L10.Text = MyI.UnitL
        LAB_L11.Text = MyI.UnitL

        ' The length unit per second; for example, a length unit of m gives m/sec.
        LAB_KX1.Text = MyI.UnitL & "/sec"
    End Sub
    ''' <summary>
    ''' Rebuilds each lining combo from Project3D.Linings in the same order, so an item index is the
    ''' index of the lining; with no linings every combo is left empty. Clearing drops the current
    ''' selections, which the edit buttons restore through NewComboboxUpdate.
    ''' </summary>
    Public Sub updateLiningSectionCombos()

        Dim n As Integer, i As Integer

        '' galleria iniziale
        CBX_cirInitialLining.Items.Clear()
        CBX_cirFinalLining.Items.Clear()
        n = Project3D.Linings.Count - 1
        For i = 0 To n
            CBX_cirInitialLining.Items.Add(Project3D.Linings(i).name)
            CBX_cirFinalLining.Items.Add(Project3D.Linings(i).name)
        Next
        '' rettangolare
        CBX_RecLiningRoof.Items.Clear()
        CBX_RecLiningWall.Items.Clear()
        CBX_RecLiningBase.Items.Clear()
        n = Project3D.Linings.Count - 1

        For i = 0 To n
            CBX_RecLiningRoof.Items.Add(Project3D.Linings(i).name)
            CBX_RecLiningWall.Items.Add(Project3D.Linings(i).name)
            CBX_RecLiningBase.Items.Add(Project3D.Linings(i).name)
        Next
        '' cmbobox sez galleria a ferro cavallo
        CBX_HSLiningRoof.Items.Clear()
        CBX_HSLiningWall.Items.Clear()
        CBX_HSLiningBase.Items.Clear()
        n = Project3D.Linings.Count - 1

        For i = 0 To n
            CBX_HSLiningRoof.Items.Add(Project3D.Linings(i).name)
            CBX_HSLiningWall.Items.Add(Project3D.Linings(i).name)
            CBX_HSLiningBase.Items.Add(Project3D.Linings(i).name)
        Next

        CBX_OVALLiningWall.Items.Clear()
        CBX_OVALLiningBase.Items.Clear()
        n = Project3D.Linings.Count - 1
        For i = 0 To n
            CBX_OVALLiningWall.Items.Add(Project3D.Linings(i).name)
            CBX_OVALLiningBase.Items.Add(Project3D.Linings(i).name)
        Next

        ' The user-section grid gets the same lining names in the same order.
        DGV_USER_SECTION.Items.Clear()
        n = Project3D.Linings.Count - 1
        For i = 0 To n
            DGV_USER_SECTION.Items.Add(Project3D.Linings(i).name)
        Next

    End Sub


    ''' <summary>
    ''' Renames the selected section in both L and LST; any exception, such as index -1 when nothing
    ''' is selected, is swallowed and the rename is dropped.
    ''' </summary>
    Private Sub TXT_Name_Validated(sender As Object, e As EventArgs) Handles TXT_Name.Validated
        Try
            ErrorProvider1.SetError(sender, "")
            L(LST.SelectedIndex).Name = sender.Text
            LST.Items(LST.SelectedIndex) = sender.Text
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Any exception from ValidatePositiveNumber or from the implicit String to Double conversion
    ''' sets e.Cancel, which keeps focus in the box, and shows the message on the error provider;
    ''' nothing is then written to the section.
    ''' </summary>
    Private Sub TXT_r_Validating(sender As Object, e As CancelEventArgs) Handles TXT_CirR.Validating
        Try
            ValidatePositiveNumber(sender)
            Dim val As Double = sender.Text
            If LST.SelectedIndex > -1 Then L(LST.SelectedIndex).r = val

        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    Private Sub TXT_rec_b_Validating(sender As Object, e As CancelEventArgs) Handles TXT_Rec_B.Validating
        Try
            ValidatePositiveNumber(sender)
            Dim val As Double = sender.Text
            If LST.SelectedIndex > -1 Then L(LST.SelectedIndex).b = val

        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    Private Sub TXT_rec_H_Validating(sender As Object, e As CancelEventArgs) Handles TXT_Rec_H.Validating
        Try
            ValidatePositiveNumber(sender)
            Dim val As Double = sender.Text
            If LST.SelectedIndex > -1 Then L(LST.SelectedIndex).H = val

        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' The horseshoe boxes write into the same b, H and r fields as the rectangular and circular
    ''' boxes, so these shapes share those values.
    ''' </summary>
    Private Sub TXT_HS_b_Validating(sender As Object, e As CancelEventArgs) Handles TXT_HS_B.Validating
        Try
            ValidatePositiveNumber(sender)
            Dim val As Double = sender.Text
            If LST.SelectedIndex > -1 Then L(LST.SelectedIndex).b = val

        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    Private Sub TXT_HS_H_Validating(sender As Object, e As CancelEventArgs) Handles TXT_HS_H.Validating
        Try
            ValidatePositiveNumber(sender)
            Dim val As Double = sender.Text
            If LST.SelectedIndex > -1 Then L(LST.SelectedIndex).H = val

        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    Private Sub TXT_hs_r_Validating(sender As Object, e As CancelEventArgs) Handles TXT_HS_r.Validating
        Try
            ValidatePositiveNumber(sender)
            Dim val As Double = sender.Text
            If LST.SelectedIndex > -1 Then L(LST.SelectedIndex).r = val

        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    Private Sub TXT_OVAL_rH_Validating(sender As Object, e As CancelEventArgs) Handles TXT_OVAL_rH.Validating
        Try
            ValidatePositiveNumber(sender)
            Dim val As Double = sender.Text
            If LST.SelectedIndex > -1 Then L(LST.SelectedIndex).rH = val

        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try

    End Sub

    Private Sub TXT_OVAL_rV_Validating(sender As Object, e As CancelEventArgs) Handles TXT_OVAL_rV.Validating
        Try
            ValidatePositiveNumber(sender)
            Dim val As Double = sender.Text
            If LST.SelectedIndex > -1 Then L(LST.SelectedIndex).rV = val

        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Oval H writes the same H field used by the rectangular and horseshoe sections.
    ''' </summary>
    Private Sub TXT_Oval_H_Validating(sender As Object, e As CancelEventArgs) Handles TXT_Oval_H.Validating
        Try
            ValidatePositiveNumber(sender)
            Dim val As Double = sender.Text
            If LST.SelectedIndex > -1 Then L(LST.SelectedIndex).H = val

        Catch ex As Exception
            e.Cancel = True
            ErrorProvider1.SetError(sender, ex.Message)
        End Try
    End Sub

    Private Sub CBX_SHAPE_TYPE_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_SHAPE_TYPE.SelectedIndexChanged
        ' UpdateBoxes runs even during UpdateFRM so the page follows the loaded shape; otherwise
        ' the new shape is stored and the form reloaded so that shape's defaults are applied.
        UpdateBoxes()
        If IsUpdating Then Return
        Dim i As Integer = LST.SelectedIndex
        If i < 0 Then Return
        L(i).SHAPE_TYPE = CBX_SHAPE_TYPE.SelectedIndex
        UpdateFRM(L(i))
    End Sub

    Private Sub BTNOk_Click(sender As Object, e As EventArgs) Handles BTNOk.Click
        ' DialogResult OK ends ShowDialog in the constructor, which then copies L back to the
        ' caller.
        GetVals = True
        Me.DialogResult = DialogResult.OK
    End Sub

    Private Sub LST_SelectedIndexChanged(sender As Object, e As EventArgs) Handles LST.SelectedIndexChanged
        Dim i As Integer = LST.SelectedIndex
        ' Index -1 occurs while items are removed or when the list is empty, and is ignored.
        If i < 0 Then Return
        UpdateFRM(L(i))
    End Sub

    Private Sub BTNCancel_Click(sender As Object, e As EventArgs) Handles BTNCancel.Click
        Me.DialogResult = DialogResult.Cancel
    End Sub

    Private Sub New_TunnelSection_Click(sender As Object, e As EventArgs) Handles RBTN_New1.Click
        PAN_MAIN.Enabled = True

        Dim ls As New TunnelSection(True)
        ls.SetDefault(Project3D.GeneralInfo)
        ' & binds more loosely than +, so with two sections the name is "Tunnel section 3"; the
        ' number comes from the count, not from existing names.
        ls.Name = "Tunnel section " & L.Count + 1
        L.Add(ls)
        LST.Items.Add(ls.Name)
        LST.SelectedIndex = L.Count - 1
        LST.Enabled = True
        RBTN_Delete1.Enabled = True
        BTN_CLONE.Enabled = True
    End Sub

    Private Sub RBTN_Delete_TunnelSection_Click(sender As Object, e As EventArgs) Handles RBTN_Delete1.Click
        Dim i As Integer = LST.SelectedIndex
        If i < 0 Then Return
        ' Removes at the same index from L and LST to keep them aligned; once the list is empty,
        ' the list and the delete and clone buttons stay disabled until New enables them again.
        L.RemoveAt(i)
        LST.Items.RemoveAt(i)
        If L.Count = 0 Then
            LST.Enabled = False
            RBTN_Delete1.Enabled = False
            BTN_CLONE.Enabled = False
        End If
    End Sub

    Private Sub BTN_CLONE_TunnelSexction_Click(sender As Object, e As EventArgs) Handles BTN_CLONE.Click

        Dim i As Integer = LST.SelectedIndex

        If i < 0 Then Return

        Dim ls As New TunnelSection(True)
        ' Uses Clone(False), unlike the Clone(True) used when loading and returning; the copy is
        ' appended and selected, which loads it through UpdateFRM.
        ls = L(i).Clone(False)
        ls.Name = "Clone " & L(i).Name
        L.Add(ls)
        LST.Items.Add(ls.Name)
        LST.SelectedIndex = L.Count - 1

    End Sub

    Private Sub CHK_CircHasInitialLining_CheckedChanged(sender As Object, e As EventArgs) Handles CHK_CircHasInitialLining.CheckedChanged

        ' The initial-lining group is shown only while the box is checked, and the flag is stored
        ' on the selected section.
        GRP_circ_InitialLining.Visible = CHK_CircHasInitialLining.Checked
        If LST.SelectedIndex > -1 Then
            L(LST.SelectedIndex).HAS_INITIAL_PROP = CHK_CircHasInitialLining.Checked
        End If
    End Sub

    Private Sub CBX_cirFinalLining_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_cirFinalLining.SelectedIndexChanged
        If LST.SelectedIndex > -1 Then
            L(LST.SelectedIndex).LiningId_final = CBX_cirFinalLining.SelectedIndex
        End If

    End Sub

    Private Sub CBX_cirInitialLining_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_cirInitialLining.SelectedIndexChanged
        If LST.SelectedIndex > -1 Then
            L(LST.SelectedIndex).LiningId_Initial = CBX_cirInitialLining.SelectedIndex
        End If
    End Sub

    Private Sub BTN_editLiningSections_Click(sender As Object, e As EventArgs) Handles BTN_Circ_edit_Final_I.Click
        ' Max turns no selection (-1) into 0 before the lining editor opens at that index;
        ' afterwards the combos are rebuilt, since the linings may have changed, and the section's
        ' ids are clamped back in.
        Dim I As Integer = Max(0, CBX_cirFinalLining.SelectedIndex)
        '' controllo non dia nothing
        Dim frm As New FRM_liningSections(I)
        frm.ShowDialog()
        frm.Dispose()

        updateLiningSectionCombos()
        NewComboboxUpdate()
    End Sub

    Private Sub BTN_Circ_edit_Final_L_Click(sender As Object, e As EventArgs) Handles BTN_Circ_edit_Final_L.Click
        ' Same steps as BTN_editLiningSections_Click, also starting from the final-lining index.
        Dim I As Integer = Max(0, CBX_cirFinalLining.SelectedIndex)
        '' controllo non dia nothing
        Dim frm As New FRM_liningSections(I)
        frm.ShowDialog()
        frm.Dispose()

        updateLiningSectionCombos()
        NewComboboxUpdate()
    End Sub

    Public Sub NewComboboxUpdate()
        ' Clamps each lining id of the selected section into 0 to Count - 1, writes it back and
        ' selects it: with 2 linings an id of 4 becomes 1 and -1 becomes 0. The early return
        ' avoids selecting index 0 in empty combos, which would throw.
        If LST.SelectedIndex < 0 OrElse Project3D.Linings.Count = 0 Then Return
        L(LST.SelectedIndex).LiningId_Initial = Max(0, Min(L(LST.SelectedIndex).LiningId_Initial, Project3D.Linings.Count - 1))
        CBX_cirInitialLining.SelectedIndex = L(LST.SelectedIndex).LiningId_Initial
        L(LST.SelectedIndex).LiningId_final = Max(0, Min(L(LST.SelectedIndex).LiningId_final, Project3D.Linings.Count - 1))
        CBX_cirFinalLining.SelectedIndex = L(LST.SelectedIndex).LiningId_final
        L(LST.SelectedIndex).LiningId_wall = Max(0, Min(L(LST.SelectedIndex).LiningId_wall, Project3D.Linings.Count - 1))
        CBX_RecLiningWall.SelectedIndex = L(LST.SelectedIndex).LiningId_wall
        L(LST.SelectedIndex).LiningId_roof = Max(0, Min(L(LST.SelectedIndex).LiningId_roof, Project3D.Linings.Count - 1))
        CBX_RecLiningRoof.SelectedIndex = L(LST.SelectedIndex).LiningId_roof
        L(LST.SelectedIndex).LiningId_base = Max(0, Min(L(LST.SelectedIndex).LiningId_base, Project3D.Linings.Count - 1))
        CBX_RecLiningBase.SelectedIndex = L(LST.SelectedIndex).LiningId_base

        '' cmbobox sez galleria a ferro cavallo
        CBX_HSLiningWall.SelectedIndex = L(LST.SelectedIndex).LiningId_wall
        ' Horseshoe and oval combos reuse the wall, roof and base ids clamped above, because all
        ' shapes share these fields.
        CBX_HSLiningRoof.SelectedIndex = L(LST.SelectedIndex).LiningId_roof
        CBX_HSLiningBase.SelectedIndex = L(LST.SelectedIndex).LiningId_base

        CBX_OVALLiningWall.SelectedIndex = L(LST.SelectedIndex).LiningId_wall
        CBX_OVALLiningBase.SelectedIndex = L(LST.SelectedIndex).LiningId_base

    End Sub

End Class
