' Keeps a list box in step with the working collection liningstemp and shows the selected lining
' section. Selecting an item loads that section into the form and redraws it. Add, clone and
' delete change liningstemp and then call updateListBox, whose new selection fires that same
' load-and-redraw path. Other helpers convert user-entered equivalent properties into project
' units, fill the steel-rib controls, and plot an M-N envelope per unit length.
Imports VALRANO.MOD_3D_Project
Imports correlationControl

Partial Class FRM_liningSections
    Inherits System.Windows.Forms.Form

    Private WithEvents TXT_EAlining As Elegant.Ui.TextBox
    Private WithEvents TXT_EIlining As Elegant.Ui.TextBox
    Private WithEvents TXT_ribYc As Elegant.Ui.TextBox
    Private WithEvents TXT_RibS As Elegant.Ui.TextBox
    Private WithEvents TXT_user_E As Elegant.Ui.TextBox
    Private WithEvents TXT_user_I As Elegant.Ui.TextBox
    Private WithEvents TXT_user_A As Elegant.Ui.TextBox
    Private WithEvents TXT_user_Th As Elegant.Ui.TextBox
    Private WithEvents TXT_Luy As Elegant.Ui.TextBox

    Private Sub LST_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles LST.SelectedIndexChanged
        ' Index -1 means no selection, for example right after Items.Clear in updateListBox, so
        ' the guard keeps liningstemp from being read at -1.
        If LST.SelectedIndex > -1 Then
            LoadSectionToForm(liningstemp(LST.SelectedIndex))
            updateGraphics()
        End If
    End Sub

    Private Sub AddSection_Click(sender As Object, e As System.EventArgs) Handles RBTN_New1.Click
        ' Searches upward from 1 for the first "New section N" name not yet in the list; with "New
        ' section 1" and "New section 2" present, the loop stops at cont = 3.
        Dim cont = 1

        While True
            Dim name = "New section " & cont

            Dim ok = True
            For i As Integer = 0 To LST.Items.Count - 1
                If name = LST.Items(i) Then
                    ok = False
                    Exit For
                End If
            Next
            If ok Then
                Exit While
            End If
            cont += 1
        End While


        liningstemp.Add(New reinforcedConcreteLining("New section " & cont))

        ' Rebuilding selects the new last item, which fires LST_SelectedIndexChanged and loads the
        ' section into the form.
        updateListBox(liningstemp.Count - 1)

    End Sub

    Private Sub CHK_UseLagging_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles CHK_UseLagging.CheckedChanged
        Me.Panel3LAG.Visible = CHK_UseLagging.Checked
    End Sub

    Private Sub BTN_CLONE_Click(sender As System.Object, e As System.EventArgs) Handles BTN_CLONE.Click


        If Me.LST.SelectedIndex > -1 Then
            liningstemp.Add(liningstemp(Me.LST.SelectedIndex).copyme)
            updateListBox(liningstemp.Count - 1)
        Else
            MsgBox("select a Lining to clone.")
        End If

    End Sub

    Private Sub DeleteSection_Click(sender As System.Object, e As System.EventArgs) Handles RBTN_Delete1.Click

        ' This check runs before the selection check, so the last remaining section can never be
        ' removed here.
        If liningstemp.Count = 1 Then
            MsgBox("Section list cannot be empty!", MsgBoxStyle.Critical)

            Exit Sub
        End If

        If LST.SelectedIndex < 0 Then
            MsgBox("select a Lining to delete.")
            Exit Sub
        End If

        liningstemp.RemoveAt(LST.SelectedIndex)

        ' After a delete the selection returns to the first section, not to the neighbour of the
        ' removed one.
        updateListBox(0)

    End Sub



    ''' <summary>
    ''' index must be -1 or a valid position in the rebuilt list; ListBox rejects any other value
    ''' with an ArgumentOutOfRangeException.
    ''' </summary>
    Public Sub updateListBox(index)
        LST.Items.Clear()
        For i As Integer = 0 To liningstemp.Count - 1
            LST.Items.Add(liningstemp(i).name)
        Next

        LST.SelectedIndex = index


    End Sub

    ''' <summary>
    ''' section is late-bound, so heq, Aeq, Ieq and Eeq are resolved at run time. Texts scale by
    ''' ConvDX to the power of their length dimension; with ConvDX = 0.001, an area of 2000 becomes
    ''' 0.002.
    ''' </summary>
    Public Sub loadformtosectionUser(ByRef section As Object)

        section.heq = TXT_user_Th.Text * Project3D.GeneralInfo.ConvDX
        section.Aeq = TXT_user_A.Text * Project3D.GeneralInfo.ConvDX ^ 2
        section.Ieq = TXT_user_I.Text * Project3D.GeneralInfo.ConvDX ^ 4
        section.Eeq = TXT_user_E.Text
        ' Whichever branch runs overwrites the raw value from the line above. In unit system 1 or
        ' with millimetre section units, E is divided by ConvDX squared; otherwise it is
        ' multiplied by ConvE.
        If Project3D.GeneralInfo.UnitSystem = 1 Or Project3D.GeneralInfo.UnitD = Project3D.GeneralInfo.UnitMM Then
            section.Eeq = TXT_user_E.Text / (Project3D.GeneralInfo.ConvDX ^ 2)
        Else
            section.Eeq = TXT_user_E.Text * Project3D.GeneralInfo.ConvE
        End If


    End Sub

    Public Sub LoadSteelRibSectionToForm(ByRef section As Object)


        Me.CBX_BEAM_TYPE.SelectedIndex = section.rib.BM.type
        Me.CBX_ribMat.SelectedIndex = section.steelribid


        Me.TXT_AngleRib.Text = section.rib.BM.Rotation
        TXT_ribYc.Text = section.rib.x
        TXT_RibS.Text = section.Srib
        CBX_SteelSection.Text = section.rib.BM.DES


        section.calculateStyp()

        Me.GRB_UnbracedL.Visible = True
        Me.GRB_Lagging.Visible = True
        Me.GAL_Linings.SelectedItem = GAL_Linings.Items(8)

        ' section must really be a steelRibClassLining; any other lining type makes this
        ' conversion throw InvalidCastException.
        Dim tempsect As steelRibClassLining = section

        Me.CBX_LengthRib.SelectedIndex = tempsect.UnbracedLengthType


        TXT_Lub.Text = (tempsect.Lub)
        TXT_Lux.Text = (tempsect.Lux)
        TXT_Luy.Text = (tempsect.Luy)

        Me.CHK_UseLagging.Checked = tempsect.HasLagging
        TXT_Tlagging.Text = tempsect.lag.Thick
        'MAT
        Me.CBX_MatTimber.SelectedIndex = Math.Min(tempsect.lag.TimberMat_Index, Project3D.Timber.GetUpperBound(0))


        ' LagPosition is used directly as a combo index, so it must lie within the combo's items.
        Me.CBX_LagPos.SelectedIndex = tempsect.LagPosition



    End Sub

    ''' <summary>
    ''' The Graphics object is disposed after drawing, so the image lasts only until the next
    ''' repaint, which DrawWindow_Paint redraws. EI and EA are written to both the general and the
    ''' rib text boxes.
    ''' </summary>
    Public Sub updateGraphics()

        If LST.SelectedIndex > -1 Then
            Using g As System.Drawing.Graphics = DrawWindow.CreateGraphics
                liningstemp(LST.SelectedIndex).draw2DSection(DrawWindow, g)
            End Using

            TXT_EIlining.Text = liningstemp(LST.SelectedIndex).Eeq * liningstemp(LST.SelectedIndex).Ieq
            TXT_EAlining.Text = liningstemp(LST.SelectedIndex).Eeq * liningstemp(LST.SelectedIndex).Aeq

            Me.TXT_rib_EIlining.Text = liningstemp(LST.SelectedIndex).Eeq * liningstemp(LST.SelectedIndex).Ieq
            Me.TXT_rib_EAlining.Text = liningstemp(LST.SelectedIndex).Eeq * liningstemp(LST.SelectedIndex).Aeq
        End If

    End Sub

    Public Sub updateGraphicsRib()

        ' Unlike updateGraphics, this has no selection guard, so calling it with nothing selected
        ' fails on index -1.
        Using g As System.Drawing.Graphics = PCBX_rib.CreateGraphics
            liningstemp(LST.SelectedIndex).draw2DSectionRib(PCBX_rib, g)
        End Using

    End Sub


    Private Sub DrawWindow_Paint(sender As System.Object, e As System.Windows.Forms.PaintEventArgs) Handles DrawWindow.Paint
        If LST.SelectedIndex > -1 Then
            liningstemp(LST.SelectedIndex).draw2DSection(DrawWindow, e.Graphics)
        End If
    End Sub

    Private Sub BTN_GenerateEnvelope_Click(sender As System.Object, e As System.EventArgs) Handles BTN_GenerateEnvelope.Click
        ' Any exception is swallowed. Because the curves were already cleared, a failure leaves an
        ' empty chart with no message.
        Try

            CVP.clearCurves()

            Dim dsec As New MOD_ConcreteDetailSection.ConcreteDetailedSection

            Dim bng = liningstemp(LST.SelectedIndex).getconcreteSection

            ' The concrete code always comes from the first design section, whichever lining is
            ' selected.
            Dim ind = Project3D.DesignSections(0).ConcCodeIndex

            bng.SetFcFy(Project3D.Concrete, Project3D.RebarSteel)
            bng.Pass_Fcd_Fyd(MOD_Concrete.ConcreteCodes(ind))
            dsec.SetFromConcreteSection(bng, 0, True, True, True, 0, True, 1, Project3D.Concrete, Project3D.RebarSteel, Project3D.GeneralInfo)
            dsec.GenerateEnvelope(Project3D.RebarSteel, Project3D.Concrete, bng, MOD_Concrete.ConcreteCodes(Project3D.DesignSections(0).ConcCodeIndex), 1, Project3D.GeneralInfo)

            For i As Integer = 0 To dsec.Menv.GetUpperBound(0)
                ' Dividing by the converted width gives values per unit length, matching the axis
                ' titles; with Bf × ConvDX = 2, a moment of 100 becomes 50.
                dsec.Menv(i) = dsec.Menv(i) / (bng.Bf * Project3D.GeneralInfo.ConvDX)
                dsec.Nenv(i) = dsec.Nenv(i) / (bng.Bf * Project3D.GeneralInfo.ConvDX)

            Next

            Me.CVP.XAxisTitle = "Moment M (" & Project3D.GeneralInfo.UnitM & "/" & Project3D.GeneralInfo.UnitL & ")"
            Me.CVP.YAxisTitle = "Axial Load N(" & Project3D.GeneralInfo.UnitF & "/" & Project3D.GeneralInfo.UnitL & ")"

            Me.CVP.addCurve(New correlationControl.GraphCurve("M-N", System.Drawing.Color.Red, dsec.Menv, dsec.Nenv))

        Catch ex As Exception

        End Try

    End Sub

    Private Sub LBL_dx1_Click(sender As System.Object, e As System.EventArgs)

    End Sub

    Private Sub DrawWindow_Click(sender As System.Object, e As System.EventArgs)

    End Sub


    Private Sub CBX_LengthRib_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles CBX_LengthRib.SelectedIndexChanged
        ' Only index 1 shows PAN_LU and jumps past the hide. Index 0, -1 and any other index fall
        ' through and hide it. The lagging group then copies the panel's visibility.
        Select Case Me.CBX_LengthRib.SelectedIndex
            Case 0
            Case 1
                Me.PAN_LU.Visible = True
                GoTo JUMP1
        End Select

        Me.PAN_LU.Visible = False

JUMP1:
        GRB_Lagging.Visible = Me.PAN_LU.Visible

    End Sub
End Class
