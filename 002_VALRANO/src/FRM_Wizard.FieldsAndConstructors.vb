' Defines the wizard form's shared state and its two constructors. One constructor builds the form
' and hands it, with the given XML document and node, to AddControlFormToXml. The other loads one
' design section into the controls, sets defaults, then shows the form modally and disposes it
' once the dialog closes, so the whole wizard session runs inside that constructor. FormIsUpdating
' starts True and is cleared only after most controls are filled.
Imports Newtonsoft.Json
Imports dxSectionTriangulator.Mod_TriangleNetDT
Imports dxSectionTriangulator.Triangle

Partial Public Class FRM_Wizard
    Inherits System.Windows.Forms.Form


    Dim MyW1 As New WallInstance 'acces  to time 0 to create walls
    ''' <summary>
    ''' One-element array, since the upper bound in the declaration is zero.
    ''' </summary>
    Dim MyW11(0) As Wall

#Region " Wizard Variables"
    '----------------------Wizard
    Dim InitVals As Boolean = True
    Dim MySPIndex As Integer = 0
    Dim SheetPileChanged As Boolean = False
    Dim GridsAreUpdatingB As Boolean = False
    Dim FormIsUpdating As Boolean = True

    '-----the problem that you are solving
    'wall analysis from float to fix ties 
    'wall analysis from float to reinforced slot 
    'wall analysis to failure by increasing loads
    'wall analysis from float to top decking
    'wall analysis rigid block loaded by a PTG with ties
    'wall analysis rigid block using mooring bits
    'wall analysis rigid block using mooring bits with force limit
    'wall analysis rigid block using tension Gauges
    Dim MyProblemType As Integer = 0
#End Region

#Region " Wizard Forms"

    Public Sub New(ByRef xDoc As Xml.XmlDocument, ByRef node As Xml.XmlElement)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        InitFormLocale()
        AddControlFormToXml(Me, xDoc, node)

    End Sub


    Public Sub New(nsectionCur1 As Integer)

        Try
            InitializeComponent()
            InitFormLocale()

            nSectionCur = nsectionCur1
            ' Resolves to the parent design section. Later reads use this resolved index.
            nSectionCur = GetMyDSparent(Project3D.DesignSections, nSectionCur)

            '----------------------Initializations
            GRB_StrutOpt.Dock = DockStyle.Fill
            GRB_2.Dock = DockStyle.Fill
            UpdateShapeLists()
            ' Hands MyW1 to the Copy method of the first stage's wall, before the unit system is
            ' read and Initialize_Wiz runs.
            Project3D.DesignSections(nSectionCur).Staging(0).MyWall.Copy(MyW1, True, True, True, True, False)
            MyUnitSystem0 = Project3D.DesignSections(nSectionCur).ProjectInfo.UnitSystem
            Initialize_Wiz(MyUnitSystem0)
            Update_BoringListElegant(CBX_Borings, Project3D.Borings)
            UpdateAllSoilsLists()
            ' BoringIndex is one-based and SelectedIndex is zero-based, so a BoringIndex of 3
            ' selects the third boring.
            CBX_Borings.SelectedIndex = Project3D.DesignSections(nSectionCur).BoringIndex - 1
            CBX_MIN_PRESSURE_TYPE.SelectedIndex = 0
            CBX_StrutType.SelectedIndex = 0
            ' Only the two exclusive flag pairs pick a single method; both True or both False fall
            ' through to the combined option.
            If Project3D.DesignSections(nSectionCur).UseConventional = True And Project3D.DesignSections(nSectionCur).UseSprings = False Then
                RB_Conventional.Checked = True
            ElseIf Project3D.DesignSections(nSectionCur).UseConventional = False And Project3D.DesignSections(nSectionCur).UseSprings = True Then
                RB_Paratie.Checked = True
            Else
                RB_AnalysisBoth.Checked = True
            End If

            ' Runs after the section's own choice, so in this version it overrides that choice and
            ' locks the other two options.
            If VersionIsLimitedToLEMfixed Then
                RB_Conventional.Checked = True
                RB_Paratie.Enabled = False
                RB_AnalysisBoth.Enabled = False
            End If

            If Project3D.DesignSections(nSectionCur).NL_ANALYSIS_TYPE = 1 Then CHK_NL_USE_LEM.Checked = True
            If LangNumber = 1 Then GRB_Toe.Text = "Ottimizza infissione paratia (solo per analisi all'Equilibrio Limite e paratia singola)"
            LAB_AdaptKaKo.Text = GREEK_Sigma & ".dr = " & GREEK_Sigma & "h.Ka + m (" & GREEK_Sigma & "h.Ko - " & GREEK_Sigma & ".h.Ka)"
            CBX_Classical.SelectedIndex = 0
            TXT_h2B.Text = 0.5
            ' Unit system 1 gets 2 in place of the default 0.5.
            If Project3D.DesignSections(nSectionCur).ProjectInfo.UnitSystem = 1 Then TXT_h2B.Text = 2

            ' A failure while seeding the grid is swallowed, so setup goes on without the default
            ' row.
            Try
                DGR.Rows.Add(1)
                DGR.Item(0, 0).Value = 2.0#
                DGR.Item(1, 0).Value = 2.5

            Catch ex As Exception
            End Try
            Dim i As Integer

            For i = 0 To SoilCodes.GetUpperBound(0)
                CBX_SoilCode.Items.Add(SoilCodes(i).Name)
            Next
            ' Needs at least three soil codes; with fewer, the exception jumps to the outer
            ' handler and the dialog never opens.
            CBX_SoilCode.SelectedIndex = 2

            If TBC_Wizard.TabPages.Contains(TabPage3) Then TBC_Wizard.TabPages.Remove(TabPage3)

            Dim tieUB As Integer
            ' A missing or empty tieback array makes GetUpperBound or the index-0 selection throw,
            ' which is caught and leaves the list partly or wholly empty.
            Try
                tieUB = Project3D.Tiebacks.GetUpperBound(0)
                CBX_Index.Items.Clear()
                For i = 0 To tieUB
                    CBX_Index.Items.Add(Project3D.Tiebacks(i).Name)
                Next
                CBX_Index.SelectedIndex = 0
            Catch ex As Exception
            End Try

            Try
                CBX_TiebackFreeLength.SelectedIndex = 0
                ' Method 0 maps to item 1 and method 1 to item 2; any other value keeps item 0.
                If Project3D.DesignSections(nSectionCur).AutoTiebackMethod = 0 Or
                   Project3D.DesignSections(nSectionCur).AutoTiebackMethod = 1 Then
                    CBX_TiebackFreeLength.SelectedIndex = Project3D.DesignSections(nSectionCur).AutoTiebackMethod + 1
                End If
            Catch ex As Exception
            End Try

            CBX_DistributionApproach.SelectedIndex = Project3D.DesignSections(nSectionCur).OptUseDistributionSurchargeApproachLEM
            TXT_STRIP_BETA.Text = Project3D.DesignSections(nSectionCur).Staging(0).S(0).STRIP_BETA

            If UseCodeMode Then
                EfgGroupBox4.Enabled = False
                EfgGroupBox3.Enabled = False
            End If
            ' If the wall sections can't be listed or the stored index is out of range, the group
            ' is disabled instead of aborting the wizard.
            Try
                Dim nWallSections_UB As Integer = Project3D.WallSections.GetUpperBound(0)
                For i = 0 To nWallSections_UB
                    CBX_WallSections.Items.Add(Project3D.WallSections(i).Name)
                Next
                CBX_WallSections.SelectedIndex = Project3D.DesignSections(nSectionCur).MyWallIndex(0)
            Catch ex As Exception
                GRB_WallSections.Enabled = False
            End Try

            Try
                For i = 0 To Project3D.RT_WallSections.Count - 1
                    CBX_RT_WALL.Items.Add(Project3D.RT_WallSections(i).Name)
                Next
                CBX_RT_WALL.SelectedIndex = 0
            Catch ex As Exception
            End Try

            If LangNumber = 1 Then RB_Cantilever.Text = "Mensola"

            ' Passes the stored SPT index plus one to UpdateSPTlist.
            UpdateSPTlist(Project3D.DesignSections(nSectionCur).SPTindex + 1)
            ' Cleared here, so the selections made from this point on happen with the flag already
            ' False.
            FormIsUpdating = False
            CBX_TiebackFreeLength.SelectedIndex = 2
            CBX_LEM_BeamSupportAnalysis.SelectedIndex = 4

            Me_Convert_Units(Project3D.GeneralInfo.UnitSystem)        'Evita l errore nei cad

            If IsBasicSPW Then SetUpSPWbasic()
            If VersionIsQuayWallOnly Then QuayWallOnlyHideItems()
            CBX_WaterMethod.SelectedIndex = 1
            ' Blocks until the user closes the wizard, so the caller gets back a form that is
            ' already disposed.
            Me.ShowDialog()
            MyBase.Dispose()
        Catch ex As Exception
            ' Any setup failure not caught earlier shows the full exception text and skips the
            ' dialog.
            MsgBox(ex.ToString)
        End Try

    End Sub

#End Region


End Class
