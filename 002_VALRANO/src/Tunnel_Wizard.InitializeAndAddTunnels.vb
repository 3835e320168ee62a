' Sets up the tunnel wizard's unit labels and default inputs, and builds tunnel instances from the
' form. The initialize methods fill stage combos from DSref and choose default values by
' Project3D's unit system. updateLiningSectionCombos refills the section combos from Project3D,
' and NewComboboxUpdate then clamps their selections, so the two are called in that order.
' addTunnels routes to one builder per tunnel kind. Each builder adds stages if needed, appends a
' new TunnelSection to Project3D.TunnelSections, links the instance to it by tag, generates
' regions, sets per-stage activation and stage parameters, then either keeps a clone in
' tunnelinstanceref or appends the instance to DSref.TunnelInstances.
Imports VALRANO.MOD_Tunnels
Imports VALRANO.MOD_3D_Project
Partial Public Class Tunnel_Wizard
    Inherits Form

    ''' <summary>
    ''' Every length label shows the project length unit, so the labels follow Project3D.GeneralInfo
    ''' whenever this runs.
    ''' </summary>
    Public Sub initializeUnits()
        LBL_L1.Text = Project3D.GeneralInfo.UnitL
        LBL_L2.Text = Project3D.GeneralInfo.UnitL
        LBL_L3.Text = Project3D.GeneralInfo.UnitL
        LBL_L4.Text = Project3D.GeneralInfo.UnitL
        LBL_L5.Text = Project3D.GeneralInfo.UnitL
        LBL_L6.Text = Project3D.GeneralInfo.UnitL
        LBL_L7.Text = Project3D.GeneralInfo.UnitL
        LBL_L8.Text = Project3D.GeneralInfo.UnitL
        LBL_L9.Text = Project3D.GeneralInfo.UnitL
        LBL_L10.Text = Project3D.GeneralInfo.UnitL
        LBL_L11.Text = Project3D.GeneralInfo.UnitL
        LBL_L12.Text = Project3D.GeneralInfo.UnitL
        LBL_L13.Text = Project3D.GeneralInfo.UnitL
        LBL_L14.Text = Project3D.GeneralInfo.UnitL
        LBL_L15.Text = Project3D.GeneralInfo.UnitL
        LBL_L16.Text = Project3D.GeneralInfo.UnitL
        LBL_L17.Text = Project3D.GeneralInfo.UnitL
        LBL_L18.Text = Project3D.GeneralInfo.UnitL
        LBL_L19.Text = Project3D.GeneralInfo.UnitL

        ' Stress labels combine force and squared length, so with UnitF "kN" and UnitL "m" they
        ' read "kN/m²".
        LBL_stress1.Text = Project3D.GeneralInfo.UnitF & "/" & Project3D.GeneralInfo.UnitL & "²"
        LBL_stress2.Text = Project3D.GeneralInfo.UnitF & "/" & Project3D.GeneralInfo.UnitL & "²"
        LBL_stress3.Text = Project3D.GeneralInfo.UnitF & "/" & Project3D.GeneralInfo.UnitL & "²"

        ' These labels show the reciprocal of the length unit, so with UnitL "m" they read "1/m".
        LBL_k1.Text = "1/" & Project3D.GeneralInfo.UnitL
        LBL_K2.Text = "1/" & Project3D.GeneralInfo.UnitL
        LBL_K3.Text = "1/" & Project3D.GeneralInfo.UnitL
        LBL_k4.Text = "1/" & Project3D.GeneralInfo.UnitL
        LBL_k5.Text = "1/" & Project3D.GeneralInfo.UnitL


    End Sub
    Public Sub initializeTBM()
        ' A 0 by 1 fixed item size hides the tab headers, so pages can only be switched from code.
        TAB_tbm.ItemSize = New Size(0, 1)
        TAB_tbm.SizeMode = TabSizeMode.Fixed


        ' The loop bound is inclusive, giving Nstages + 1 entries, so a combo index equals a stage
        ' index; the builders rely on this when they read SelectedIndex as a stage number.
        For i = 0 To DSref.Nstages
            CBX_TBM_startingstage.Items.Add(DSref.Stages(i).Name)
        Next
        CBX_TBM_startingstage.SelectedIndex = 0
        ' Soil loss is entered as a percentage and divided by 100 when the tunnel is built.
        TXT_TBM1_totalsoilloss.Text = 1
        CBX_TBM_constructionMethod.SelectedIndex = 0
        ' SelectedIndex = 0 on an empty ComboBox raises ArgumentOutOfRangeException, so the lining
        ' combos must be filled by updateLiningSectionCombos before this runs.
        CBX_TBM_TBMlining.SelectedIndex = 0
        TXT_stage2soilloss.Text = 0.5
        ' The default centre sits 30% of the way across from Left and halfway between Top and
        ' Bottom: Left 0, Right 100, Top 0 and Bottom -40 give 30 and -20.
        txt_tbm_xc.Text = Math.Round(DSref.ProjectInfo.Left + 0.3 * (DSref.ProjectInfo.Right - DSref.ProjectInfo.Left), 2)
        TXT_tbm_zc.Text = Math.Round((DSref.ProjectInfo.Top + DSref.ProjectInfo.Bottom) / 2, 2)
        ' UnitSystem 1 takes the first set of defaults and any other value takes the second.
        If Project3D.GeneralInfo.UnitSystem = 1 Then
            TXT_TBM_radius.Text = 10
            TXT_pgrout.Text = 3.1


        Else
            TXT_TBM_radius.Text = 3
            TXT_pgrout.Text = 150

        End If

    End Sub
    ''' <summary>
    ''' Follows the same stage-combo and centre-point pattern as initializeTBM; in both unit sets
    ''' the pilot radius is smaller than the pipe radius.
    ''' </summary>
    Public Sub initializeHDD()
        For i = 0 To DSref.Nstages
            CBX_HDD_startingstage.Items.Add(DSref.Stages(i).Name)
        Next
        CBX_HDD_startingstage.SelectedIndex = 0
        CBX_HDD_pipesection.SelectedIndex = 0

        TXT_HDD_xc.Text = Math.Round(DSref.ProjectInfo.Left + 0.3 * (DSref.ProjectInfo.Right - DSref.ProjectInfo.Left), 2)
        TXT_HDD_zc.Text = Math.Round((DSref.ProjectInfo.Top + DSref.ProjectInfo.Bottom) / 2, 2)
        If Project3D.GeneralInfo.UnitSystem = 1 Then
            TXT_HDD_pilotRadius.Text = 1
            TXT_HDD_pipeRadius.Text = 1.5

            TXT_HDD_pilotPre.Text = 2.5
            TXT_HDD_roamPress.Text = 2.5
        Else
            TXT_HDD_pilotRadius.Text = 0.3
            TXT_HDD_pipeRadius.Text = 0.45

            TXT_HDD_pilotPre.Text = 120
            TXT_HDD_roamPress.Text = 120
        End If
    End Sub
    ''' <summary>
    ''' Hides the headers of three tab strips, as in initializeTBM, then fills the stage combo and
    ''' selects the first item of every SEM combo.
    ''' </summary>
    Public Sub initializeSEM()
        TAB_SEM_constructiontype.ItemSize = New Size(0, 1)
        TAB_SEM_constructiontype.SizeMode = TabSizeMode.Fixed
        TAB_SEM_excsteps.ItemSize = New Size(0, 1)
        TAB_SEM_excsteps.SizeMode = TabSizeMode.Fixed
        TAB_SEM_shape.ItemSize = New Size(0, 1)
        TAB_SEM_shape.SizeMode = TabSizeMode.Fixed
        For i = 0 To DSref.Nstages
            CBX_SEM_startingstage.Items.Add(DSref.Stages(i).Name)
        Next
        CBX_SEM_startingstage.SelectedIndex = 0
        CBX_SEM_liningsection.SelectedIndex = 0
        CBX_SEM_rockboltsection.SelectedIndex = 0
        CBX_SEM_shape.SelectedIndex = 0

        CBX_SEM_constructiontype.SelectedIndex = 0
        CBX_SEM_SH_ExcSteps.SelectedIndex = 0

        TXT_SEM_xo.Text = Math.Round(DSref.ProjectInfo.Left + 0.3 * (DSref.ProjectInfo.Right - DSref.ProjectInfo.Left), 2)
        TXT_SEM_zo.Text = Math.Round((DSref.ProjectInfo.Top + DSref.ProjectInfo.Bottom) / 2, 2)
        TXT_SEM_partialDeact.Text = 50


        ' In the first set, the length inputs are three times those of the second set; Nrb stays
        ' 12 in both.
        If Project3D.GeneralInfo.UnitSystem = 1 Then
            TXT_SEM_HS_H.Text = 24
            TXT_SEM_HS_W.Text = 36
            TXT_SEM_HS_Wb.Text = 45
            TXT_SEM_HS_Hb.Text = 12
            ' Kb scales the opposite way to the lengths, 0.15 divided by 3, matching a
            ' reciprocal-length quantity.
            TXT_SEM_HS_Kb.Text = 0.049999999999999996
            TXT_SEM_HS_Ki.Text = 0

            TXT_SEM_Seq_s_h1.Text = 21
            TXT_SEM_Seq_s_k1.Text = 0
            TXT_SEM_Seq_d_h1.Text = 15
            TXT_SEM_Seq_d_k1.Text = 0
            TXT_SEM_Seq_d_h2.Text = 22.5
            TXT_SEM_Seq_d_k2.Text = 0
            TXT_SEM_Srb.Text = 3
            TXT_SEM_Lrb.Text = 12
            TXT_SEM_Nrb.Text = 12
            TXT_SEM_rockboltDepth.Text = 18

        Else
            TXT_SEM_HS_H.Text = 8
            TXT_SEM_HS_W.Text = 12
            TXT_SEM_HS_Wb.Text = 15
            TXT_SEM_HS_Hb.Text = 4
            TXT_SEM_HS_Kb.Text = 0.15
            TXT_SEM_HS_Ki.Text = 0

            TXT_SEM_Seq_s_h1.Text = 7
            TXT_SEM_Seq_s_k1.Text = 0
            TXT_SEM_Seq_d_h1.Text = 5
            TXT_SEM_Seq_d_k1.Text = 0
            TXT_SEM_Seq_d_h2.Text = 7.5
            TXT_SEM_Seq_d_k2.Text = 0
            TXT_SEM_Srb.Text = 1
            TXT_SEM_Lrb.Text = 4
            TXT_SEM_Nrb.Text = 12
            TXT_SEM_rockboltDepth.Text = 6
        End If

    End Sub

    ''' <summary>
    ''' Items.Clear resets each SelectedIndex to -1, so NewComboboxUpdate must follow to restore
    ''' valid selections.
    ''' </summary>
    Public Sub updateLiningSectionCombos()
        CBX_TBM_finallining.Items.Clear()
        For i = 0 To Project3D.Linings.Count - 1
            CBX_TBM_finallining.Items.Add(Project3D.Linings(i).name)
        Next
        CBX_TBM_TBMlining.Items.Clear()
        For i = 0 To Project3D.Linings.Count - 1
            CBX_TBM_TBMlining.Items.Add(Project3D.Linings(i).name)
        Next
        CBX_SEM_liningsection.Items.Clear()
        For i = 0 To Project3D.Linings.Count - 1
            CBX_SEM_liningsection.Items.Add(Project3D.Linings(i).name)
        Next
        CBX_SEM_rockboltsection.Items.Clear()
        ' The rockbolt combo lists Tiebacks up to its upper bound, while the other four combos
        ' list Linings.
        For i = 0 To Project3D.Tiebacks.GetUpperBound(0)
            CBX_SEM_rockboltsection.Items.Add(Project3D.Tiebacks(i).Name)
        Next

        CBX_HDD_pipesection.Items.Clear()
        For i = 0 To Project3D.Linings.Count - 1
            CBX_HDD_pipesection.Items.Add(Project3D.Linings(i).name)
        Next
    End Sub
    ''' <summary>
    ''' Each selection is clamped to the range 0 to last index: -1 becomes 0, and 5 with three
    ''' linings becomes 2. At least one item must exist in each combo for index 0 to be valid.
    ''' </summary>
    Public Sub NewComboboxUpdate()
        CBX_TBM_finallining.SelectedIndex = Math.Max(0, Math.Min(CBX_TBM_finallining.SelectedIndex, Project3D.Linings.Count - 1))
        CBX_TBM_TBMlining.SelectedIndex = Math.Max(0, Math.Min(CBX_TBM_TBMlining.SelectedIndex, Project3D.Linings.Count - 1))
        CBX_SEM_liningsection.SelectedIndex = Math.Max(0, Math.Min(CBX_SEM_liningsection.SelectedIndex, Project3D.Linings.Count - 1))
        CBX_SEM_rockboltsection.SelectedIndex = Math.Max(0, Math.Min(CBX_SEM_rockboltsection.SelectedIndex, Project3D.Tiebacks.GetUpperBound(0)))
        CBX_HDD_pipesection.SelectedIndex = Math.Max(0, Math.Min(CBX_HDD_pipesection.SelectedIndex, Project3D.Linings.Count - 1))

    End Sub
    ''' <summary>
    ''' Index 0 is TBM, split by construction method (0 simple, 1 complex); 1 is SEM and 2 is HDD.
    ''' Any other value adds nothing.
    ''' </summary>
    Public Sub addTunnels()
        If CBX_tunnelType.SelectedIndex = 0 Then 'tbm
            If CBX_TBM_constructionMethod.SelectedIndex = 0 Then
                AddTBMsimple()
            ElseIf CBX_TBM_constructionMethod.SelectedIndex = 1 Then
                addTBMcomplex()
            End If
        ElseIf CBX_tunnelType.SelectedIndex = 1 Then
            addSEMtunnel()
        ElseIf CBX_tunnelType.SelectedIndex = 2 Then
            addHDDtunnel()
        End If


    End Sub

    Public Sub AddTBMsimple()
        Dim SN As Integer = CBX_TBM_startingstage.SelectedIndex


        ' The For bound is evaluated once, so the loop runs the bound minus Nstages plus one
        ' times. With SN 2, Nstages 2 and MaxNumberOfStages below 3, it runs twice; it runs not at
        ' all when the difference is negative.
        For i = 0 To Math.Max(SN + 1, Project3D.MaxNumberOfStages()) - DSref.Nstages
            DSref.AddStage(Project3D)
        Next
        ' Name and tag number from the current instance count: with 3 existing instances this
        ' gives "Tunnel 4" and "TUN_4".
        Dim myname As String = "Tunnel " & DSref.TunnelInstances.Count + 1
        Dim mytag As Integer = DSref.TunnelInstances.Count + 1
        Dim tun = New MOD_Tunnels.TunnelInstance
        tun.Name = myname
        tun.Tag = "TUN_" & mytag
        tun.x = CDbl(txt_tbm_xc.Text)
        tun.z = CDbl(TXT_tbm_zc.Text)

        ' r is set before UpdateCircularAnalysisSection so the update sees the entered radius.
        Dim mysection = New MOD_Tunnels.TunnelSection(True)
        mysection.SetDefault(DSref.ProjectInfo)
        mysection.r = CDbl(TXT_TBM_radius.Text)
        mysection.LiningId_final = CBX_TBM_finallining.SelectedIndex
        MOD_Tunnels.UpdateCircularAnalysisSection(mysection)
        ' The name is built before Add, so its secid equals the index the section will occupy, the
        ' same value as secindex below.
        mysection.Name = "Circular Tunnel" & TXT_TBM_radius.Text & Project3D.GeneralInfo.UnitL & ", secid " & Project3D.TunnelSections.Count
        Project3D.TunnelSections.Add(mysection)
        Dim secindex = Project3D.TunnelSections.Count - 1
        ' The instance refers to its section by Tag rather than by list index.
        tun.SectionTag = Project3D.TunnelSections(secindex).Tag
        tun.GenerateRegions(Project3D.TunnelSections(secindex), DSref.ProjectInfo, Project3D.Linings)

        ' The tunnel is off up to and active from the stage after the chosen one, so picking stage
        ' 2 makes it appear at stage 3.
        tun.DeActivateFromStage(0, SN + 1)
        tun.ActivateFromStage(SN + 1, DSref.Nstages)


        Dim P = New MOD_Tunnels.TunnelInstanceStageProperties
        P.MyN = SN + 1
        P.ModelArea = 1
        P.hasActivateContraction = True
        ' A total soil loss of 1 is stored as 0.01.
        P.SoilLossPercent = CDbl(TXT_TBM1_totalsoilloss.Text) / 100
        tun.StageParam.Add(P)
        ' In either branch the section and any new stages have already been added to the project;
        ' only the instance's destination differs.
        If returnTunnelInstanceModel Then
            Me.tunnelinstanceref = tun.Clone(True)
        Else
            DSref.TunnelInstances.Add(tun)
        End If

    End Sub
    ''' <summary>
    ''' Builds a three-stage TBM sequence over stages SN+1 to SN+3, so the stage loop ensures stages
    ''' up to SN+3.
    ''' </summary>
    Public Sub addTBMcomplex()
        Dim SN As Integer = CBX_TBM_startingstage.SelectedIndex


        For i = 0 To SN + 3 - DSref.Nstages
            DSref.AddStage(Project3D)
        Next
        Dim myname As String = "Tunnel " & DSref.TunnelInstances.Count + 1
        Dim mytag As Integer = DSref.TunnelInstances.Count + 1
        Dim tun = New MOD_Tunnels.TunnelInstance
        tun.Name = myname
        tun.Tag = "TUN_" & mytag
        tun.x = CDbl(txt_tbm_xc.Text)
        tun.z = CDbl(TXT_tbm_zc.Text)

        Dim mysection = New MOD_Tunnels.TunnelSection(True)
        mysection.SetDefault(DSref.ProjectInfo)
        ' The complex case also records an initial lining taken from the TBM lining combo,
        ' alongside the final lining.
        mysection.HAS_INITIAL_PROP = True
        mysection.r = CDbl(TXT_TBM_radius.Text)
        mysection.LiningId_final = CBX_TBM_finallining.SelectedIndex
        mysection.LiningId_Initial = CBX_TBM_TBMlining.SelectedIndex
        MOD_Tunnels.UpdateCircularAnalysisSection(mysection)
        mysection.Name = "Circular Tunnel" & TXT_TBM_radius.Text & Project3D.GeneralInfo.UnitL & ", secid " & Project3D.TunnelSections.Count
        Project3D.TunnelSections.Add(mysection)
        Dim secindex = Project3D.TunnelSections.Count - 1
        tun.SectionTag = Project3D.TunnelSections(secindex).Tag
        tun.GenerateRegions(Project3D.TunnelSections(secindex), DSref.ProjectInfo, Project3D.Linings)

        tun.DeActivateFromStage(0, SN + 1) ' This tunnel starts at stage SN+1
        tun.ActivateFromStage(SN + 1, DSref.Nstages) 'It is Active for all subsequent stages
        ' Model 1 is switched off from SN+3 onward and model 2 from SN+1 to SN+3, so the two
        ' models cover different stage spans inside the active range.
        tun.Models(1).DeactivateFromStage(SN + 3, DSref.Nstages)
        tun.Models(2).DeactivateFromStage(SN + 1, SN + 3)


        ' Stage SN+2 applies the stage-2 soil loss as a fraction (0.5 becomes 0.005), and stage
        ' SN+3 applies the grout field as internal pressure.
        Dim P = New MOD_Tunnels.TunnelInstanceStageProperties
        P.MyN = SN + 2
        P.ModelArea = 1
        P.hasActivateContraction = True
        P.SoilLossPercent = CDbl(TXT_stage2soilloss.Text) / 100
        tun.StageParam.Add(P)

        Dim P1 = New MOD_Tunnels.TunnelInstanceStageProperties
        P1.MyN = SN + 3
        P1.ModelArea = 1
        P1.InternalPressure = CDbl(TXT_pgrout.Text)
        tun.StageParam.Add(P1)

        If returnTunnelInstanceModel Then
            Me.tunnelinstanceref = tun.Clone(True)
        Else
            DSref.TunnelInstances.Add(tun)
        End If

    End Sub
    ''' <summary>
    ''' Creates two instances on the same centre point: a pilot hole and a final hole with their own
    ''' radii and pressures.
    ''' </summary>
    Public Sub addHDDtunnel()
        Dim SN As Integer = CBX_HDD_startingstage.SelectedIndex


        For i = 0 To SN + 2 - DSref.Nstages
            DSref.AddStage(Project3D)
        Next
        Dim myname As String = "Pilot hole tid:" & DSref.TunnelInstances.Count + 1
        Dim mytag As Integer = DSref.TunnelInstances.Count + 1
        Dim tun = New MOD_Tunnels.TunnelInstance
        tun.Name = myname
        tun.Tag = "TUN_" & mytag
        tun.x = CDbl(TXT_HDD_xc.Text)
        tun.z = CDbl(TXT_HDD_zc.Text)

        Dim mysection = New MOD_Tunnels.TunnelSection(True)
        mysection.SetDefault(DSref.ProjectInfo)
        mysection.r = CDbl(TXT_HDD_pilotRadius.Text)
        mysection.LiningId_final = CBX_HDD_pipesection.SelectedIndex
        MOD_Tunnels.UpdateCircularAnalysisSection(mysection)
        mysection.Name = "Pilot Hole " & TXT_HDD_pilotRadius.Text & Project3D.GeneralInfo.UnitL & ", secid " & Project3D.TunnelSections.Count
        Project3D.TunnelSections.Add(mysection)
        Dim secindex = Project3D.TunnelSections.Count - 1
        tun.SectionTag = Project3D.TunnelSections(secindex).Tag
        tun.GenerateRegions(Project3D.TunnelSections(secindex), DSref.ProjectInfo, Project3D.Linings)

        ' Everything is switched off first, then only model 0 is turned on, for the single stage
        ' SN+1.
        tun.DeActivateFromStage(0, DSref.Nstages)
        tun.Models(0).ActivateFromStage(SN + 1, SN + 1)


        Dim P = New MOD_Tunnels.TunnelInstanceStageProperties
        P.MyN = SN + 1
        P.ModelArea = 1
        P.InternalPressure = CDbl(TXT_HDD_pilotPre.Text)
        tun.StageParam.Add(P)
        ' The pilot is appended to DSref.TunnelInstances directly, whatever
        ' returnTunnelInstanceModel says; only the final hole can go to tunnelinstanceref.
        DSref.TunnelInstances.Add(tun)
        ' The count now includes the pilot, so with 3 existing instances the pilot is tid 4 and
        ' the final hole tid 5.
        myname = "Final Hole tid:" & DSref.TunnelInstances.Count + 1
        mytag = DSref.TunnelInstances.Count + 1
        Dim tun1 = New MOD_Tunnels.TunnelInstance
        tun1.Name = myname
        tun1.Tag = "TUN_" & mytag
        tun1.x = CDbl(TXT_HDD_xc.Text)
        tun1.z = CDbl(TXT_HDD_zc.Text)

        Dim mysection1 = New MOD_Tunnels.TunnelSection(True)
        mysection1.SetDefault(DSref.ProjectInfo)
        mysection1.r = CDbl(TXT_HDD_pipeRadius.Text)
        mysection1.LiningId_final = CBX_HDD_pipesection.SelectedIndex
        MOD_Tunnels.UpdateCircularAnalysisSection(mysection1)
        mysection1.Name = "Final Hole " & TXT_HDD_pipeRadius.Text & Project3D.GeneralInfo.UnitL & ", secid " & Project3D.TunnelSections.Count
        Project3D.TunnelSections.Add(mysection1)
        Dim secindex1 = Project3D.TunnelSections.Count - 1
        tun1.SectionTag = Project3D.TunnelSections(secindex1).Tag
        tun1.GenerateRegions(Project3D.TunnelSections(secindex1), DSref.ProjectInfo, Project3D.Linings)

        ' The final hole's model 0 starts at SN+2, right after the pilot stage, and model 1 starts
        ' one stage later.
        tun1.DeActivateFromStage(0, DSref.Nstages)
        tun1.Models(0).ActivateFromStage(SN + 2, DSref.Nstages) 'It is Active for all subsequent stages
        tun1.Models(1).ActivateFromStage(SN + 3, DSref.Nstages) 'It is Active for all subsequent stages

        Dim P1 = New MOD_Tunnels.TunnelInstanceStageProperties
        P1.MyN = SN + 2
        P1.ModelArea = 1
        P1.InternalPressure = CDbl(TXT_HDD_roamPress.Text)
        tun1.StageParam.Add(P1)
        If returnTunnelInstanceModel Then
            Me.tunnelinstanceref = tun1.Clone(True)
        Else
            DSref.TunnelInstances.Add(tun1)

        End If

    End Sub
    ''' <summary>
    ''' Only shape index 0 builds a tunnel, through addSEMtunnelHS; any other shape adds nothing.
    ''' </summary>
    Public Sub addSEMtunnel()
        If CBX_SEM_shape.SelectedIndex = 0 Then
            addSEMtunnelHS()

        End If
    End Sub

End Class
