' Event handlers for a dialog that edits a working list of tunnel lining sections, `liningstemp`,
' one entry at a time. The entry being edited is always the one at `LST.SelectedIndex`. Nearly
' every input handler follows the same pipeline: check the value, copy the form fields into that
' section, call `CalculatePropertieS`, then call `updateGraphics`. Picking a gallery item changes
' the kind of section and rebuilds the option tabs to suit it. OK recalculates every section and
' hands the list to `Project3D.Linings`, while Cancel only closes the form.
Imports Elegant.Ui
Imports DeepEx.DeepExMath
Imports Networker
Partial Friend Class FRM_liningSections
    Inherits System.Windows.Forms.Form

    Private WithEvents TXT_Name As Elegant.Ui.TextBox
    Private WithEvents GAL_Linings As Elegant.Ui.Gallery
    Private WithEvents CBX_plateSteelMat As Elegant.Ui.ComboBox
    Private WithEvents TXT_tp As Elegant.Ui.TextBox

    ''' <summary>
    ''' Runs when the name box loses focus. The typed name is compared with every other entry in the
    ''' list. Example: with names A and B and B selected, typing A matches entry 0, so the box
    ''' reverts to B. The `LST` row is rewritten in both outcomes, so the list always shows the name
    ''' that was kept.
    ''' </summary>
    Private Sub TXT_Name_TextChanged(sender As Object, e As EventArgs) Handles TXT_Name.Validated
        Dim ok As Boolean = True

        For i As Integer = 0 To liningstemp.Count - 1

            If TXT_Name.Text = liningstemp.Item(i).name And i <> LST.SelectedIndex Then
                ok = False
            End If

        Next
        If ok = False Then

            MsgBox("Name exists on another lining section!", MsgBoxStyle.Critical)
            TXT_Name.Text = liningstemp.Item(LST.SelectedIndex).name
        Else
            liningstemp.Item(LST.SelectedIndex).name = TXT_Name.Text
        End If

        LST.Items.Item(LST.SelectedIndex) = TXT_Name.Text
    End Sub

    ''' <summary>
    ''' This is the shared numeric check for the geometry fields. Text that is not a number, such as
    ''' "abc", and negative numbers, such as "-5", are replaced by 0. Zero itself is accepted. The
    ''' `&lt; 0` test runs only after `IsNumeric` has passed, so the late-bound comparison always
    ''' gets numeric text.
    ''' </summary>
    Private Sub TXT_TextChanged(sender As Object, e As EventArgs) Handles TXT_wc.Validated, TXT_Ws.Validated, TXT_Cbot.Validated, TXT_Ctop.Validated, TXT_Sbot.Validated, TXT_Stop.Validated

        If Not IsNumeric(sender.text) Then
            MsgBox("Use numerical value.")

            sender.text = 0

        ElseIf sender.text < 0 Then
            MsgBox("Use positive value.")
            sender.text = 0
        End If

        ' The field has already been corrected at this point, so the section never receives the
        ' rejected text.
        loadFormToSection()

        liningstemp(LST.SelectedIndex).CalculatePropertieS()
        updateGraphics()
    End Sub

    ''' <summary>
    ''' This handler has no `Handles` clause, so it runs only when it is attached with `AddHandler`.
    ''' It copies the form into the lattice fields of the selected section.
    ''' </summary>
    Private Sub TXT_latticeYc_TextChanged(sender As Object, e As EventArgs)
        If Not IsNumeric(sender.text) Then
            MsgBox("Use numerical value.")

            sender.text = 0

        ElseIf sender.text < 0 Then
            MsgBox("Use positive value.")
            sender.text = 0
        End If
        loadformToSectionLattice(liningstemp(LST.SelectedIndex))
        liningstemp(LST.SelectedIndex).CalculatePropertieS()
        updateGraphics()
    End Sub

    ''' <summary>
    ''' A list selection cannot be non-numeric, so this handler skips the check and goes straight to
    ''' copy, recalculate and redraw.
    ''' </summary>
    Private Sub cbx_lattice_TextChanged(sender As Object, e As EventArgs)
        loadformToSectionLattice(liningstemp(LST.SelectedIndex))
        liningstemp(LST.SelectedIndex).CalculatePropertieS()
        updateGraphics()
    End Sub


    ''' <summary>
    ''' Rib inputs are shared by two section kinds. The combo boxes in this list go through the same
    ''' numeric check as the text boxes.
    ''' </summary>
    Private Sub TXT_ribYc_TextChanged(sender As Object, e As EventArgs) Handles TXT_Lux.Validated, TXT_Lub.Validated, CBX_LengthRib.Validated, CBX_MatTimber.Validated, TXT_Tlagging.Validated, CBX_LagPos.Validated

        If Not IsNumeric(sender.text) Then
            MsgBox("Use numerical value.")
            sender.text = 0

        ElseIf sender.text < 0 Then
            MsgBox("Use positive value.")
            sender.text = 0
        End If


        ' The section type decides which loader reads the rib fields. For any other type nothing
        ' is copied, but the section is still recalculated and redrawn.
        If liningstemp.Item(LST.SelectedIndex).type = lining_types.reinforced_concrete Then
            loadformToSectionRib(liningstemp(LST.SelectedIndex))
        ElseIf liningstemp.Item(LST.SelectedIndex).type = lining_types.steelRibclass Then
            loadformToSectionSteelRibClassLining(liningstemp(LST.SelectedIndex))
        End If

        liningstemp(LST.SelectedIndex).CalculatePropertieS()
        updateGraphics()
    End Sub

    Private Sub cbx_rib_TextChanged(sender As Object, e As EventArgs)

        If liningstemp.Item(LST.SelectedIndex).type = lining_types.reinforced_concrete Then

            loadformToSectionRib(liningstemp(LST.SelectedIndex))

        ElseIf liningstemp.Item(LST.SelectedIndex).type = lining_types.steelRibclass Then

            loadformToSectionSteelRibClassLining(liningstemp(LST.SelectedIndex))

        End If

        liningstemp(LST.SelectedIndex).CalculatePropertieS()
        updateGraphics()
    End Sub

    ''' <summary>
    ''' Handles steel plate thickness with the same check, copy, recalculate and redraw sequence as
    ''' the geometry fields.
    ''' </summary>
    Private Sub TXT_tp_TextChanged(sender As Object, e As EventArgs) Handles TXT_tp.Validated
        If Not IsNumeric(sender.text) Then
            MsgBox("Use numerical value.")

            sender.text = 0

        ElseIf sender.text < 0 Then
            MsgBox("Use positive value.")
            sender.text = 0
        End If

        loadFormToSection()

        liningstemp(LST.SelectedIndex).CalculatePropertieS()
        updateGraphics()

    End Sub


    ''' <summary>
    ''' Handles the directly entered properties of a user-defined section (E, I, A, Th), which are
    ''' also limited to zero or more.
    ''' </summary>
    Private Sub TXT_user_TextChanged(sender As Object, e As EventArgs) Handles TXT_user_E.Validated, TXT_user_I.Validated, TXT_user_A.Validated, TXT_user_Th.Validated
        If Not IsNumeric(sender.text) Then
            MsgBox("Use numerical value.")

            sender.text = 0

        ElseIf sender.text < 0 Then
            MsgBox("Use positive value.")
            sender.text = 0
        End If

        loadFormToSection()

        liningstemp(LST.SelectedIndex).CalculatePropertieS()
        updateGraphics()
    End Sub

    ''' <summary>
    ''' The selected item is identified by comparing its tooltip text with the tooltips at fixed
    ''' gallery positions 0 to 8. The order of the gallery items therefore decides which kind each
    ''' one means. If two items share a tooltip, the first matching case wins.
    ''' </summary>
    Private Sub click_GAL_Linings(sender As Object, e As GallerySelectedItemChangedEventArgs) Handles GAL_Linings.SelectedItemChanged
        Dim txt As String = sender.SelectedItem.TooltipText.ToString()
        Dim catName As String = sender.SelectedItem.CategoryName.ToString()

        Select Case txt
            Case GAL_Linings.Items.Item(0).TooltipText.ToString
                TABCL_sections.SelectedIndex = 0
                ' Only the first option tab page is kept; the tabs for the chosen kind are added
                ' after it.
                clearTabsUntilzero()
                TABCL_options.TabPages.Add(tabDesign)
                GRP_sprayin.Visible = False

                ' Cases 0 to 4 pass the existing section to a `Change` routine. Cases 5 to 8
                ' replace it with a new object.
                ChangeReinforceLining(liningstemp(LST.SelectedIndex))


            Case GAL_Linings.Items.Item(1).TooltipText.ToString 'lattice girder
                TABCL_sections.SelectedIndex = 0
                clearTabsUntilzero()
                TABCL_options.TabPages.Add(tabLattice)
                TABCL_options.TabPages.Add(tabDesign)
                GRP_sprayin.Visible = False

                ChangeLattice(liningstemp(LST.SelectedIndex))

            Case GAL_Linings.Items.Item(2).TooltipText.ToString 'lattice girder spray-in
                TABCL_sections.SelectedIndex = 0
                clearTabsUntilzero()
                TABCL_options.TabPages.Add(tabLattice)
                TABCL_options.TabPages.Add(tabDesign)
                GRP_sprayin.Visible = True
                ChangeLatticeSpray(liningstemp(LST.SelectedIndex))
            Case GAL_Linings.Items.Item(3).TooltipText.ToString 'ribs
                TABCL_sections.SelectedIndex = 0
                clearTabsUntilzero()
                TABCL_options.TabPages.Add(tabRib)
                TABCL_options.TabPages.Add(tabDesign)
                GRP_sprayin.Visible = False


                ChangeRib(liningstemp(LST.SelectedIndex))

            Case GAL_Linings.Items.Item(4).TooltipText.ToString 'ribs-spray
                TABCL_sections.SelectedIndex = 0
                clearTabsUntilzero()
                TABCL_options.TabPages.Add(tabRib)
                TABCL_options.TabPages.Add(tabDesign)
                GRP_sprayin.Visible = True
                ChangeRibspray(liningstemp(LST.SelectedIndex))

            Case GAL_Linings.Items.Item(5).TooltipText.ToString 'shotcrete-unreinforced
                TABCL_sections.SelectedIndex = 1
                clearTabsUntilzero()
                TABCL_options.TabPages.Add(tabDesign)

                ' The replacement keeps only the old name, so every other value entered earlier
                ' for this section is dropped.
                liningstemp.Item(LST.SelectedIndex) = New LiningSection(liningstemp.Item(LST.SelectedIndex).name)

            Case GAL_Linings.Items.Item(6).TooltipText.ToString 'user defined
                TABCL_sections.SelectedIndex = 3
                clearTabsUntilzero()

                liningstemp.Item(LST.SelectedIndex) = New UserDefinedLining(liningstemp.Item(LST.SelectedIndex).name)


            Case GAL_Linings.Items.Item(7).TooltipText.ToString 'steel plate
                TABCL_sections.SelectedIndex = 2
                clearTabsUntilzero()
                TABCL_options.TabPages.Add(tabDesign)

                liningstemp.Item(LST.SelectedIndex) = New steelplateLining(liningstemp.Item(LST.SelectedIndex).name)

            Case GAL_Linings.Items.Item(8).TooltipText.ToString 'steel rib classes
                TABCL_sections.SelectedIndex = 4
                clearTabsUntilzero()
                TABCL_options.TabPages.Add(tabRib)

                GRP_sprayin.Visible = False
                liningstemp.Item(LST.SelectedIndex) = New steelRibClassLining(liningstemp.Item(LST.SelectedIndex).name)
                ' The type is set explicitly so that the rib handlers send this section to
                ' `loadformToSectionSteelRibClassLining`.
                liningstemp.Item(LST.SelectedIndex).type = lining_types.steelRibclass

        End Select

        ' This runs even when no case matched. The form is refreshed from the section, which may
        ' be new, before its properties are recalculated.
        LoadSectionToForm(liningstemp(LST.SelectedIndex))
        liningstemp(LST.SelectedIndex).CalculatePropertieS()

        updateGraphics()

    End Sub
    ''' <summary>
    ''' Pages are removed from the end until one page is left. With zero or one page the loop does
    ''' nothing.
    ''' </summary>
    Sub clearTabsUntilzero()
        While TABCL_options.TabPages.Count > 1
            TABCL_options.TabPages.RemoveAt(TABCL_options.TabPages.Count - 1)
        End While
    End Sub
    ''' <summary>
    ''' Every section is recalculated, not only the selected one, so all sections are up to date
    ''' before the list is stored in the project.
    ''' </summary>
    Private Sub BTNOk_Click(sender As Object, e As EventArgs) Handles BTNOk.Click
        For i As Integer = 0 To liningstemp.Count - 1
            liningstemp(i).CalculatePropertieS()
        Next


        Project3D.Linings = liningstemp
        Me.Close()
    End Sub
    Private Sub BTNCancel_Click(sender As Object, e As EventArgs) Handles BTNCancel.Click

        Me.Close()

    End Sub
    ''' <summary>
    ''' The parameter is untyped, so `tp` and `steelId` are looked up at run time. A material index
    ''' past the end of the combo falls back to the first entry. For example, with three materials a
    ''' `steelId` of 5 selects index 0.
    ''' </summary>
    Sub LoadsteelplatesectionToForm(ByRef section)
        TXT_tp.Text = section.tp
        If section.steelId < CBX_plateSteelMat.Items.Count Then
            CBX_plateSteelMat.SelectedIndex = section.steelId
        Else
            CBX_plateSteelMat.SelectedIndex = 0
        End If
    End Sub
    ''' <summary>
    ''' Stores the raw thickness text and the selected material index, then calls `calculateStyp`
    ''' once both values are set.
    ''' </summary>
    Sub loadformtosectionSteelPlate(ByRef section)
        Dim txt As String = GAL_Linings.SelectedItem.TooltipText.ToString()
        section.tp = TXT_tp.Text
        section.steelId = CBX_plateSteelMat.SelectedIndex
        section.calculateStyp()
    End Sub

    ''' <summary>
    ''' Opens the material editor on the current steel index. If `GetVals` returns true, the combo
    ''' is reloaded from `Project3D.Steel`.
    ''' </summary>
    Private Sub BTN_steelplatye_Edit_Click(sender As Object, e As EventArgs) Handles Button5.Click
        Dim ind As Integer = sender.tag
        Dim steelplateid As Integer = CBX_plateSteelMat.SelectedIndex
        With New FRM_StructuralMaterials(steelplateid, 0, False, True)
            If .GetVals Then

                UpdateMaterialList(CBX_plateSteelMat,
                                    Project3D.Steel)

                ' The previous index is clamped to the new upper bound, because the edit may have
                ' removed materials. For example, index 4 with three materials left becomes 2.
                steelplateid = Math.Min(steelplateid, Project3D.Steel.GetUpperBound(0))
                CBX_plateSteelMat.SelectedIndex = steelplateid
            End If
        End With
    End Sub

End Class
