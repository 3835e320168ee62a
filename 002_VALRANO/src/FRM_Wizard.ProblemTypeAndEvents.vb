' Configures the wizard form for a chosen problem type and handles the form's soil, boring, strut,
' waler, pressure-method and tiered-wall events. ChangeProblemTypeParameters works in two phases.
' A Select on the problem type sets local flags, a geometry type and a support type, and then
' those values are pushed onto panels, group boxes, combo boxes and the tab page set before
' MyProblemType is stored. The event handlers mostly open modal editors for Project3D collections
' and, when the editor reports success, refill the matching combo lists and restore the selection.
' The tier handlers fill DGV_Tiers with default rows, either one at a time or by splitting the
' total wall height into tiers.
Imports VALRANO.MOD_Wales3D
Imports VALRANO.MOD_3D_Project
Partial Public Class FRM_Wizard
    Inherits System.Windows.Forms.Form

#Region "Subroutines"
    ''' <summary>
    ''' The flags left undeclared start as False, so a case only lists what it shows and everything
    ''' else ends up hidden. PTYPE is ByRef because case 11 rewrites it to 0, which also changes the
    ''' caller's variable. An unlisted PTYPE keeps GEO_TYPE 0 and SUP_TYPE -1, so the half-model
    ''' layout applies, the support combo is left alone and most optional panels are hidden.
    ''' </summary>
    Private Sub ChangeProblemTypeParameters(ByRef PTYPE As Integer)
        ' Support dimensions are shown by default and are hidden only for case 9 and the retaining
        ' cases 14 to 16.
        Dim ENABLE_SUPPORT_DIMENSIONS As Boolean = True

        Dim ENABLE_ANGLE As Boolean
        Dim ENABLE_HORIZONTAL_SPACING As Boolean
        Dim ENABLE_L_FIX As Boolean
        Dim ENABLE_RAKERS_TO_SAME_POINT As Boolean
        Dim ENABLE_FREE_LENGTH As Boolean
        Dim ENABLE_SUP_GEO As Boolean
        Dim ENABLE_Hwall2 As Boolean
        Dim ENABLE_B2 As Boolean
        Dim ENABLE_HYD_WALES As Boolean

        ' Strut options stay visible except for the retaining cases 14 to 16.
        Dim ENABLE_STRUTS_OPTIONS As Boolean = True

        ' GEO_TYPE drives the checkbox and tab-page handling in the second Select: 0 checks
        ' CHK_ModelHalf, 1 checks CHK_UseRight, 2 switches to the circular shaft, 3 selects the
        ' cantilever quay, and 4 removes TabPage3 and TabPage4.
        Dim GEO_TYPE As Integer = 0
        ' A value of -1 means CBX_Support and CBX_Index are not touched further down. This applies
        ' to cases 11 and 14 to 16 and to any unlisted type.
        Dim SUP_TYPE As Integer = -1

        CBX_WallSections.Visible = True
        Dim ENABLE_PAN_QUAY As Boolean
        Dim ENABLE_PAN_CANTILEVER As Boolean
        Dim ENABLE_PAN_BLOCK As Boolean
        Dim ENABLE_PAN_GRV_TOP_GRV As Boolean
        ' Cases 12 and 13 share case 0's flags here. They are set apart only in the later Select
        ' on MyProblemType.
        Select Case PTYPE
            Case 0, 12, 13
                SUP_TYPE = 0
                ENABLE_ANGLE = True
                ENABLE_HORIZONTAL_SPACING = True
                ENABLE_L_FIX = True
                ENABLE_FREE_LENGTH = True
                ENABLE_SUP_GEO = True

            Case 1
                GEO_TYPE = 1
                SUP_TYPE = 0
                ENABLE_ANGLE = True
                ENABLE_HORIZONTAL_SPACING = True
                ENABLE_L_FIX = True
                ENABLE_FREE_LENGTH = True
                ENABLE_SUP_GEO = True

            Case 2
                GEO_TYPE = 1
                SUP_TYPE = 1
                ENABLE_HORIZONTAL_SPACING = True
                ENABLE_SUP_GEO = True

            Case 3
                GEO_TYPE = 0
                SUP_TYPE = 2
                ENABLE_ANGLE = True
                ENABLE_HORIZONTAL_SPACING = True
                ENABLE_SUP_GEO = True
                ENABLE_RAKERS_TO_SAME_POINT = True

            Case 4
                GEO_TYPE = 0
                SUP_TYPE = 2
                ENABLE_ANGLE = True
                ENABLE_HORIZONTAL_SPACING = True
                ENABLE_SUP_GEO = True
                ENABLE_RAKERS_TO_SAME_POINT = True

            Case 5
                GEO_TYPE = 1
                SUP_TYPE = 0
                ENABLE_HORIZONTAL_SPACING = True
                ENABLE_SUP_GEO = True
                ENABLE_Hwall2 = True

            Case 6
                GEO_TYPE = 1
                SUP_TYPE = 0
                ENABLE_HORIZONTAL_SPACING = True
                ENABLE_SUP_GEO = True

            Case 7
                GEO_TYPE = 0
                SUP_TYPE = 6
                ENABLE_SUP_GEO = True
                ENABLE_B2 = True
                ENABLE_HYD_WALES = True

            Case 8
                GEO_TYPE = 1
                SUP_TYPE = 1
                ENABLE_B2 = True
                ENABLE_HORIZONTAL_SPACING = True
                ENABLE_SUP_GEO = True
                ENABLE_HYD_WALES = True

            Case 9
                GEO_TYPE = 2
                SUP_TYPE = 0
                ENABLE_SUPPORT_DIMENSIONS = False

            Case 10
                GEO_TYPE = 1
                SUP_TYPE = 3
                ENABLE_HORIZONTAL_SPACING = True
                ENABLE_SUP_GEO = True

            Case 11
                GEO_TYPE = 3  'Quay FEM
                ' Because PTYPE becomes 0, the PTYPE = 5 test and the 12/13 Select further down
                ' see 0, and MyProblemType is stored as 0, not 11.
                PTYPE = 0
            Case 14
                GEO_TYPE = 4  'Retaining 
                ENABLE_SUPPORT_DIMENSIONS = False
                ENABLE_PAN_QUAY = True
                ' The retaining cases reset groundwater to 0 and default the top to 2.5 when
                ' LAB_L1 shows "m", otherwise to 10. The numbers are converted implicitly to text.
                TXT_GWT.Text = 0
                If LAB_L1.Text = "m" Then
                    TXT_Top.Text = 2.5
                Else
                    TXT_Top.Text = 10
                End If
                ENABLE_PAN_CANTILEVER = True
                ENABLE_STRUTS_OPTIONS = False
            Case 15
                GEO_TYPE = 4  'Retaining 
                ENABLE_SUPPORT_DIMENSIONS = False
                ENABLE_PAN_QUAY = True
                TXT_GWT.Text = 0
                If LAB_L1.Text = "m" Then
                    TXT_Top.Text = 2.5
                Else
                    TXT_Top.Text = 10
                End If
                ENABLE_PAN_CANTILEVER = True
                ENABLE_PAN_BLOCK = True
                ENABLE_STRUTS_OPTIONS = False
            Case 16
                GEO_TYPE = 4  'Retaining 
                ENABLE_SUPPORT_DIMENSIONS = False
                ENABLE_PAN_QUAY = True
                TXT_GWT.Text = 0
                If LAB_L1.Text = "m" Then
                    TXT_Top.Text = 2.5
                Else
                    TXT_Top.Text = 10
                End If
                ENABLE_PAN_CANTILEVER = True
                ENABLE_PAN_BLOCK = True
                ENABLE_PAN_GRV_TOP_GRV = True
                ENABLE_STRUTS_OPTIONS = False
        End Select
        ' This method only ever hides the classical group. It never sets it visible.
        If ENABLE_PAN_QUAY Then
            GRB_ClassicalMethods.Visible = False  'Deactivate classical solutions in Mooring approach(Quay wall)
        End If
        Select Case GEO_TYPE
            Case 0
                CHK_ModelHalf.Checked = True
                EnableCircularShaftItems(False)
                If TBC_Wizard.TabPages.Contains(TabPage3) Then
                    TBC_Wizard.TabPages.Remove(TabPage3)
                End If
            Case 1
                CHK_UseRight.Checked = True
                EnableCircularShaftItems(False)
                If TBC_Wizard.TabPages.Contains(TabPage3) Then
                    TBC_Wizard.TabPages.Remove(TabPage3)
                End If
                ' Type 5 drops TabPage4. Every other GEO_TYPE 1 type needs that page, so the page
                ' set is rebuilt when it is missing.
                If PTYPE = 5 Then
                    If TBC_Wizard.TabPages.Contains(TabPage4) Then
                        TBC_Wizard.TabPages.Remove(TabPage4)
                    End If
                Else
                    If Not TBC_Wizard.TabPages.Contains(TabPage4) Then
                        ' The pages are cleared and re-added because Add always appends. Re-adding
                        ' only TabPage4 would put it after TabPage7 instead of in its usual place.
                        TBC_Wizard.TabPages.Clear()
                        TBC_Wizard.TabPages.Add(TabPage1)
                        TBC_Wizard.TabPages.Add(TabPage2)
                        TBC_Wizard.TabPages.Add(TabPageSoils)
                        TBC_Wizard.TabPages.Add(TabPage6)
                        TBC_Wizard.TabPages.Add(TabPage4)
                        TBC_Wizard.TabPages.Add(TabPage5)
                        TBC_Wizard.TabPages.Add(TabPage7)
                        TBC_Wizard.SelectedTab = TabPage2
                    End If
                End If
            Case 2
                RB_CircularShaft.Checked = True
                EnableCircularShaftItems(True)
                ' The circular shaft layout needs TabPage3, which sits between TabPage6 and
                ' TabPage4. If it is missing, the whole ordered set is rebuilt and the wizard
                ' jumps to TabPage2.
                If Not TBC_Wizard.TabPages.Contains(TabPage3) Then
                    TBC_Wizard.TabPages.Clear()
                    TBC_Wizard.TabPages.Add(TabPage1)
                    TBC_Wizard.TabPages.Add(TabPage2)
                    TBC_Wizard.TabPages.Add(TabPageSoils)
                    TBC_Wizard.TabPages.Add(TabPage6)
                    TBC_Wizard.TabPages.Add(TabPage3)
                    TBC_Wizard.TabPages.Add(TabPage4)
                    TBC_Wizard.TabPages.Add(TabPage5)
                    TBC_Wizard.TabPages.Add(TabPage7)
                    TBC_Wizard.SelectedTab = TabPage2
                End If

            Case 3   'Quay FEM
                CHK_ModelHalf.Checked = True
                RB_Cantilever.Checked = True

                EnableCircularShaftItems(False)
                If TBC_Wizard.TabPages.Contains(TabPage3) Then
                    TBC_Wizard.TabPages.Remove(TabPage3)
                End If

            ' The retaining layout removes both TabPage3 and TabPage4. It changes no model
            ' checkboxes.
            Case 4
                If TBC_Wizard.TabPages.Contains(TabPage3) Then
                    TBC_Wizard.TabPages.Remove(TabPage3)
                End If
                If TBC_Wizard.TabPages.Contains(TabPage4) Then
                    TBC_Wizard.TabPages.Remove(TabPage4)
                End If
        End Select
        ' This is stored after the case 11 rewrite, so the Select on MyProblemType below works on
        ' the final value.
        MyProblemType = PTYPE

        ' Whenever a support type is applied, the section index is reset to its first entry.
        If Not SUP_TYPE < 0 Then
            CBX_Support.SelectedIndex = SUP_TYPE
            CBX_Index.SelectedIndex = 0
        End If

        PAN_HYD_WALERS.Visible = ENABLE_HYD_WALES

        GRB_SUPPORT_DIMENSIONS.Visible = ENABLE_SUPPORT_DIMENSIONS
        GRB_Angles.Visible = ENABLE_ANGLE

        PAN_HORIZONTAL_SPACING.Visible = ENABLE_HORIZONTAL_SPACING
        PAN_LFIX.Visible = ENABLE_L_FIX
        CHK_RakersToSamePoint.Visible = ENABLE_RAKERS_TO_SAME_POINT
        GRB_FREE_LENGTH.Visible = ENABLE_FREE_LENGTH
        GRB_SUP_SECTIONS.Visible = ENABLE_SUP_GEO
        PAN_Hwall2.Visible = ENABLE_Hwall2
        PAN_B2.Visible = ENABLE_B2

        PAN_BLOCKS.Visible = ENABLE_PAN_BLOCK
        PAN_GRV_TOP.Visible = ENABLE_PAN_GRV_TOP_GRV

        ' The stages panel is re-enabled and RB_TIERED hidden on every call, so only types 12 and
        ' 13 end up changing them.
        PAN_SUP_STAGES.Enabled = True
        RB_TIERED.Visible = False
        Select Case MyProblemType
            Case 12
                RB_SegmentedWall.Checked = True
                PAN_SUP_STAGES.Enabled = False
                EFG_SUP2.Visible = False
            Case 13
                RB_TIERED.Checked = True
                RB_TIERED.Visible = True
                PAN_SUP_STAGES.Enabled = False
                EFG_SUP2.Visible = False
        End Select

        GRB_StrutOpt.Visible = ENABLE_STRUTS_OPTIONS
        PAN_QUAY.Visible = ENABLE_PAN_QUAY

        PAN_RT_WALL.Visible = ENABLE_PAN_CANTILEVER
        PAN_QUAY_SOILS.Visible = ENABLE_PAN_QUAY

        ' The wall-section combo is hidden exactly for the cantilever retaining types 14 to 16.
        CBX_WallSections.Visible = Not ENABLE_PAN_CANTILEVER
        GRB_Mooring_Loads.Visible = ENABLE_PAN_QUAY
        ' The wall section is redrawn only for the quay types, after all their panels have been
        ' made visible.
        If ENABLE_PAN_QUAY Then
            DrawWallSec()
        End If
    End Sub
    Private Sub BTN_EDIT_SOIL_TYPES_Click(sender As Object, e As EventArgs) Handles BTN_EDIT_SOIL_TYPES.Click
        ' This opens the soil editor modally for the current design section. Its result is not
        ' checked.
        Dim f As New SoilData(nDesignSection, 0, False)
        f.ShowDialog()

    End Sub
    Private Sub BTN_BORINGS_Click(sender As Object, e As EventArgs) Handles BTN_BORINGS.Click
        Dim nProf As Integer = 1
        Dim oSectId As Integer = nDesignSection
        ' Borings are indexed from 1. With no selection, SelectedIndex is -1, so nProf becomes 0
        ' and Max raises it to 1.
        nProf = CBX_Borings.SelectedIndex + 1
        nProf = Math.Max(nProf, 1)
        ' CType throws if TXT_Top does not hold a number, before any prompt is shown.
        Dim Ztop = CType(TXT_Top.Text, Double)
        Dim myMessage As String

        If LangNumber = 1 Then
            'ITALIAN
            myMessage = "Si desidera aggiornare la stratigrafia?"
            If MsgBox(myMessage, MsgBoxStyle.YesNo, MyProgName & ":  Avviso") = MsgBoxResult.Yes Then
                ' A boring with a single layer gets that layer's elevation set to the wall top
                ' before the layer editor opens.
                If Project3D.Borings(nProf).Nlayers = 1 Then
                    Project3D.Borings(nProf).MyLayers(1).EL = Ztop
                End If

                Dim stratigFrm As New LayerData(nProf, oSectId, True, True)

                ' Only a confirmed edit refreshes the boring combo and resets its selection to the
                ' first boring.
                If stratigFrm.GetVals Then
                    Update_BoringListElegant(CBX_Borings, Project3D.Borings)
                    CBX_Borings.SelectedIndex = 0
                End If
            End If

        Else
            'ENGLISH

            myMessage = "Would you like to readjust the soil layer elevations?"
            ' The English branch repeats the Italian logic. Only the message and the title differ.
            If MsgBox(myMessage, MsgBoxStyle.YesNo, "Option: Adjust Boring?") = MsgBoxResult.Yes Then
                If Project3D.Borings(nProf).Nlayers = 1 Then
                    Project3D.Borings(nProf).MyLayers(1).EL = Ztop
                End If
                Dim stratigFrm As New LayerData(nProf, oSectId, True, True)
                If stratigFrm.GetVals Then
                    Update_BoringListElegant(CBX_Borings, Project3D.Borings)
                    CBX_Borings.SelectedIndex = 0
                End If
            End If
        End If
        ' This runs whatever the user answered, so the soil lists are refreshed even when nothing
        ' was edited.
        UpdateAllSoilsLists()

    End Sub
    Private Sub CBX_StrutType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_StrutType.SelectedIndexChanged

        ' The section list is rebuilt for the new strut type, and CBX_Index's current position is
        ' passed along as the index to keep.
        UpdateStrutSections(CBX_StrutType.SelectedIndex, CBX_Index, CBX_Index.SelectedIndex)
    End Sub
    Private Sub RB_Q_doNotUse_CheckedChanged(sender As Object, e As EventArgs) Handles RB_Q_doNotUse.CheckedChanged
        ' Only checking clears the surcharge picture. Unchecking does not restore one.
        If RB_Q_doNotUse.Checked Then
            PBX_Surcharge.Image = Nothing
        End If

    End Sub
    Private Sub CBX_DistributionApproach_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_DistributionApproach.SelectedIndexChanged
        'Pressure distribution approach parameters
        Dim PAN_STRIP_BETA_Enable As Boolean 'Enable parameter for  interaction of strip and Beta load
        'check if strip load interactions with Beta - DND Method is to be used
        Select Case CBX_DistributionApproach.SelectedIndex
            Case 0
                ' ACTIVE FAILURE WEDGE + Kai
            Case 1
                ' Only approaches 1 and 2 show the strip/beta interaction panel. Every other
                ' index, including 0 and 3, leaves the flag False and hides it.
                PAN_STRIP_BETA_Enable = True
            Case 2
                PAN_STRIP_BETA_Enable = True
            Case 3
                ' ACTIVE FAILURE WEDGE + Kai
        End Select

        PAN_STRIP_BETA.Visible = PAN_STRIP_BETA_Enable
        ' The picture is taken from IMGL_SUR at the combo's own index, so the image list order has
        ' to follow the combo item order.
        PBX_SUR_MODEL.Image = IMGL_SUR.Images(CBX_DistributionApproach.SelectedIndex)
    End Sub


#End Region

#Region "FormEvents"
    Private Sub BTN_EditHYDwale_Click(sender As Object, e As EventArgs) Handles BTN_EditHYDwale.Click
        Dim hydFrm As FRM_HydraulicWaler
        Dim nSel As Integer = 0
        ' The editor opens with index 0 preselected. On confirm, the chosen walers are stored in
        ' nHYDselect and Project3D.WaleSegments is regenerated through a throwaway WaleSegment.
        hydFrm = New FRM_HydraulicWaler(nSel)
        If hydFrm.GetValues Then
            nHYDselect = hydFrm.nSelected
            Dim nWaleSeg As New WaleSegment(False, Nothing)
            nWaleSeg.AutoGenerateHYDwale(Project3D.WaleSegments, Project3D)
        End If

    End Sub
    Private Sub BTN_EditSTR_Click(sender As Object, e As EventArgs) Handles BTN_EditSTR.Click


        ' Each strut type clamps the current index to its collection, opens that type's editor
        ' and, on confirm, refills CBX_Index with the names and reselects the clamped index if it
        ' still exists, otherwise index 0.
        Dim nSect As Integer = CBX_Index.SelectedIndex
        Dim KOUNT As Integer
        Dim maxKount As Integer
        Dim myStrutForm As FRM_HydraulicStruts
        Dim myForm As FRM_Struts
        Dim SelListForm As FRM_TimberSection
        Select Case CBX_StrutType.SelectedIndex
            Case 1
                ' For example, index 5 with three hydraulic struts is clamped to 2 before the
                ' editor opens.
                nSect = Math.Min(nSect, Project3D.HydraulicStruts.Count - 1)
                myStrutForm = New FRM_HydraulicStruts(nSect)
                If myStrutForm.GetVals Then
                    CBX_Index.Items.Clear()
                    maxKount = Project3D.HydraulicStruts.Count - 1
                    For KOUNT = 0 To maxKount
                        CBX_Index.Items.Add(Project3D.HydraulicStruts(KOUNT).Name)
                    Next
                    ' The editor may have removed entries, so the clamped index is checked again
                    ' against the new upper bound.
                    If nSect <= maxKount Then
                        CBX_Index.SelectedIndex = nSect
                    Else
                        CBX_Index.SelectedIndex = 0
                    End If
                End If

            Case 0
                ' Struts is an array, so its last index comes from GetUpperBound, not from Count -
                ' 1.
                nSect = Math.Min(nSect, Project3D.Struts.GetUpperBound(0))
                myForm = New FRM_Struts(nSect)
                If myForm.GetValues Then
                    CBX_Index.Items.Clear()
                    maxKount = Project3D.Struts.GetUpperBound(0)
                    For KOUNT = 0 To maxKount
                        CBX_Index.Items.Add(Project3D.Struts(KOUNT).Name)
                    Next
                    If nSect <= maxKount Then
                        CBX_Index.SelectedIndex = nSect
                    Else
                        CBX_Index.SelectedIndex = 0
                    End If
                End If

            Case 2
                nSect = Math.Min(nSect, Project3D.TimberStrutSections.Count - 1)

                ' Timber sections are copied into a List(Of Object) for the generic editor.
                ' PassFromObjectToList writes the edited items back into
                ' Project3D.TimberStrutSections.
                Dim SECTION_List As New List(Of Object)
                For Each sec As TimberSection In Project3D.TimberStrutSections
                    SECTION_List.Add(sec)
                Next

                SelListForm = New FRM_TimberSection(SECTION_List, "Timber strut sections")
                If SelListForm.GetVals Then
                    If SelListForm.GetVals Then
                        TimberSection.PassFromObjectToList(SECTION_List, Project3D.TimberStrutSections)
                    End If
                    CBX_Index.Items.Clear()
                    maxKount = Project3D.TimberStrutSections.Count - 1
                    For KOUNT = 0 To maxKount
                        CBX_Index.Items.Add(Project3D.TimberStrutSections(KOUNT).Name)
                    Next
                    If nSect <= maxKount Then
                        CBX_Index.SelectedIndex = nSect
                    Else
                        CBX_Index.SelectedIndex = 0
                    End If
                End If
        End Select
    End Sub
    Private Sub CHK_DefineSoilsFromText_Clicked(sender As Object, e As EventArgs) Handles CHK_DefineSoilsFromText.Click


        ' The erase flag and the description text are read from the FRM_SoilsFromTextDescribe
        ' instance into EraseExistSoils and TextSoilsDescribe.
        Dim frmTextSoils As New FRM_SoilsFromTextDescribe(True)
        EraseExistSoils = frmTextSoils.EraseExistSoilsB
        TextSoilsDescribe = frmTextSoils.TXT.Text

    End Sub
    Public Sub Form_loading(sender As Object, e As EventArgs) Handles MyBase.Load
        ' VoiceOffForForm is set while the form is loaded and cleared once it is hidden.
        VoiceOffForForm = True
    End Sub
    Public Sub Form_VisibleChanged(sender As Object, e As EventArgs) Handles Me.VisibleChanged
        If Not Visible Then
            VoiceOffForForm = False
        End If
    End Sub
    ''' <summary>
    ''' Index 4 or 6 shows the Ka/Ko panel, and 4, 6 and 7 may switch the beam analysis method after
    ''' a Yes/No prompt. Indices 7, 8 and 10 also preset other controls. Setting
    ''' CBX_DistributionApproach here fires its handler, so the strip/beta panel and surcharge
    ''' picture follow at once. Unlisted indices only hide the Ka/Ko panel.
    ''' </summary>
    Private Sub CBX_Classical_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CBX_Classical.SelectedIndexChanged
        Dim PAN_AdaptKaKo_EN As Boolean
        Select Case CBX_Classical.SelectedIndex
            Case 0, 1, 2, 3
                'classical Active or at Rest
            Case 4, 6
                'EAB 2012 , 2002
                PAN_AdaptKaKo_EN = True
                ' The prompt appears only when Blum (beam analysis index 0) is not already chosen.
                ' Answering No keeps the current method.
                If Not CBX_LEM_BeamSupportAnalysis.SelectedIndex = 0 Then
                    Dim MSG As String = "German EAB document is typically applied with Blum's method." &
                        "In some cases/stages though, Blum results in unrealistic or negative support reactions. " &
                        "Would you like to use Blum's wall analysis method?"
                    If MsgBox(MSG, MsgBoxStyle.YesNo, MyProgName & ":  EAB methods") = MsgBoxResult.Yes Then
                        CBX_LEM_BeamSupportAnalysis.SelectedIndex = 0
                    End If
                End If
            Case 7
                'WMATA - 2009
                If Not CBX_LEM_BeamSupportAnalysis.SelectedIndex = 6 Then
                    Dim MSG As String = "WMATA pressures methods are typically applied with a continuous beam method fixed at subgrade" &
                        "In some cases/stages though this might result in unrealistic or negative support reactions. " &
                        "Would you like to use the WMATA wall analysis method?"
                    If MsgBox(MSG, MsgBoxStyle.YesNo, MyProgName & ":  WMATA methods") = MsgBoxResult.Yes Then
                        CBX_LEM_BeamSupportAnalysis.SelectedIndex = 6
                    End If
                End If
                ' WMATA forces two-step surcharge, applies the WMATA surcharge to GeneralInfo,
                ' sets both toe safety factors to 1.2 and selects distribution approach 6.
                RB_Q_twoStep.Checked = True
                SetSurchargeWMATA(Project3D.GeneralInfo)
                TXT_ToeMinFS.Text = 1.2
                TXT_ToeMinFS_CANT.Text = 1.2
                CBX_DistributionApproach.SelectedIndex = 6


            ' Checking RB_Q_doNotUse fires its handler, which clears the surcharge picture. Both
            ' toe safety factors become 1.3 and approach 7 is selected.
            Case 8
                'TMH7 - 1992
                RB_Q_doNotUse.Checked = True
                TXT_ToeMinFS.Text = 1.3
                TXT_ToeMinFS_CANT.Text = 1.3
                CBX_DistributionApproach.SelectedIndex = 7


            ' UAS sets its values without asking: beam analysis 5, minimum pressure type 7 and
            ' distribution approach 0.
            Case 10
                'UAS Method

                CBX_LEM_BeamSupportAnalysis.SelectedIndex = 5
                CBX_MIN_PRESSURE_TYPE.SelectedIndex = 7
                CBX_DistributionApproach.SelectedIndex = 0


        End Select

        PAN_AdaptKaKo.Visible = PAN_AdaptKaKo_EN
    End Sub

    Private Sub CHK_IsHYD_CheckedChanged(sender As Object, e As EventArgs)

    End Sub
    Private Sub RB_FEM_CheckedChanged(sender As Object, e As EventArgs) Handles RB_FEM.CheckedChanged
        ' Checking FEM disables both the classical group and GroupBox4. Unchecking re-enables only
        ' GroupBox4.
        If RB_FEM.Checked Then
            GRB_ClassicalMethods.Enabled = False
            GroupBox4.Enabled = False
        Else
            GroupBox4.Enabled = True
        End If

    End Sub
    Private Sub RB_SegmentedWall_CheckedChanged(sender As Object, e As EventArgs) Handles RB_SegmentedWall.CheckedChanged


        ' The segmented group follows the radio button. EFG_SUP2 is hidden on check and is not
        ' shown again here.
        GRB_Segmented.Visible = RB_SegmentedWall.Checked
        If RB_SegmentedWall.Checked Then
            EFG_SUP2.Visible = False
        End If
    End Sub
    Private Sub BTN_AddTier_Click(sender As Object, e As EventArgs) Handles BTN_AddTier.Click
        ' These are the metric defaults. UnitSystem 1 swaps in the other set, for example 50 in
        ' place of 16 for the tier height.
        Dim val1stDef As Double = 16
        Dim valEmbDef As Double = 2
        Dim valStpDef As Double = 3.5
        Dim valStp1stDef As Double = 2.5
        Dim xOffsetDef As Double = 1.5


        If Project3D.GeneralInfo.UnitSystem = 1 Then
            val1stDef = 50
            valEmbDef = 6
            valStp1stDef = 8
            valStpDef = 10
            xOffsetDef = 5
        End If
        DGV_Tiers.Rows.Add()
        Dim rowIndex As Integer = DGV_Tiers.Rows.Count - 1
        ' The new row is assumed to be the last one. valStpDef and valStp1stDef are passed in the
        ' order the helper expects, so column 3 gets the first-step value and column 4 the regular
        ' step.
        UpdateDGVtierRow(DGV_Tiers, rowIndex, val1stDef, valEmbDef, xOffsetDef, valStpDef, valStp1stDef)
    End Sub
    ''' <summary>
    ''' Columns are written in a fixed layout: 0 valExc, 1 valEmb, 2 xOff, 3 val1st, 4 valStp. The
    ''' argument order differs from the column order for the last two.
    ''' </summary>
    Private Sub UpdateDGVtierRow(ByRef D As DataGridView, ByRef i As Integer, ByRef valExc As Double, ByRef valEmb As Double, ByRef xOff As Double, ByRef valStp As Double, ByRef val1st As Double)
        D(0, i).Value = valExc
        D(1, i).Value = valEmb
        D(2, i).Value = xOff
        D(3, i).Value = val1st
        D(4, i).Value = valStp
    End Sub
    Private Sub BTN_TIERS_AUTO_GEN_Click(sender As Object, e As EventArgs) Handles BTN_TIERS_AUTO_GEN.Click


        DGV_Tiers.Rows.Clear()
        ' CDbl throws on non-numeric wall height text before the cleared grid is refilled.
        Dim totalWallHeight As Double = CDbl(TXT_D.Text)
        Dim val1stDef As Double = 16
        Dim valEmbDef As Double = 2
        Dim valStpDef As Double = 3.5
        Dim valStp1stDef As Double = 2.5
        Dim xOffsetDef As Double = 1.5

        If Project3D.GeneralInfo.UnitSystem = 1 Then
            val1stDef = 50
            valEmbDef = 6
            valStp1stDef = 8
            valStpDef = 10
            xOffsetDef = 5
        End If
        ' CInt rounds to the nearest integer, halves to even, with a floor of 1. For example, 40 /
        ' 16 = 2.5 gives 2 tiers, and 24 / 16 = 1.5 gives 2.
        Dim N As Integer = CInt(Math.Max(totalWallHeight / val1stDef, 1))

        Dim tierHs As New List(Of Double)
        Dim tierZ As New List(Of Double)

        Dim Z2go As Double
        Dim Zdefault As Double
        ' Tiers are stacked at the default height, and tierZ holds each tier's cumulative bottom
        ' depth.
        For i = 0 To N - 1
            tierHs.Add(val1stDef)
            Z2go += val1stDef
            tierZ.Add(Z2go)
        Next

        ' Scanning from the bottom, a tier ending below the wall is trimmed to the remaining
        ' height once the tier above ends inside the wall. For example, H = 44 gives depths 16,
        ' 32, 48, and the last tier becomes 12. Tier 0 is never trimmed here.
        For i = tierHs.Count - 1 To 0 Step -1
            If tierZ(i) > totalWallHeight Then
                If i > 0 Then
                    If tierZ(i - 1) < totalWallHeight Then
                        Dim fixH As Double = totalWallHeight - tierZ(i - 1)
                        tierHs(i) = fixH
                        Exit For
                    Else
                        tierHs.RemoveAt(i)
                        tierZ.RemoveAt(i)
                    End If
                End If
            End If
        Next
        ' tierZ is not updated when a height is trimmed, so it can exceed the wall height and skip
        ' this step. For H = 40, depths end at 32 and an 8 tier is appended, giving 16, 16, 8.
        Zdefault = tierZ(tierZ.Count - 1)
        If Zdefault < totalWallHeight Then
            tierHs.Add(totalWallHeight - Zdefault)
        End If
        ' A single tier always takes the full wall height. For example, H = 10 gives one 10 tier
        ' instead of 16.
        If tierHs.Count = 1 Then
            tierHs(0) = totalWallHeight
        End If

        ' The grid was cleared, so row i is the row just added and gets tier height i along with
        ' the shared defaults.
        For i = 0 To tierHs.Count - 1
            DGV_Tiers.Rows.Add()
            UpdateDGVtierRow(DGV_Tiers, i, tierHs(i), valEmbDef, xOffsetDef, valStpDef, valStp1stDef)
        Next

    End Sub
    Private Sub RB_TIERED_CheckedChanged(sender As Object, e As EventArgs) Handles RB_TIERED.CheckedChanged
        ' The tier grid group is shown only while the tiered option is checked.
        GRB_TIERS.Visible = RB_TIERED.Checked
    End Sub
#End Region

End Class
