' Builds the wizard form from a design section using either of two constructors, both in the
' "Deprecated" region. Each constructor runs the designer setup, resolves the working section
' index, copies the stage-0 wall into MyW1, fills the soil, boring, tieback and wall-section
' lists, and sets defaults from the section's stored options. Each then applies the problem type,
' supports and dimensions before calling GenerateMyWizardModel and ExamineAllLinks. The first
' constructor takes a depth, a support count and a type code. The second takes elevations, a list
' of support elevations and an embedment. An exception anywhere in the outer Try is shown in a
' message box, and the form keeps whatever state it had reached.
Imports VALRANO.ModMain
Imports VALRANO.MOD_SoilCodes
Imports VALRANO.MOD_WallTemplate
Imports VALRANO.MOD_Walls
Partial Public Class FRM_Wizard
    Inherits System.Windows.Forms.Form

#Region "Deprecated"

    ''' <summary>
    ''' TypeSupports selects MyProblemType: 0 gives 0, or 1 when UseRightWall is set; 1 gives 2; 2
    ''' gives 3; -1 gives 9 with the circular-shaft option. Any other value leaves 0. The default
    ''' ExcWidth of -1 means no width is written.
    ''' </summary>
    Public Sub New(ByVal nsectionCur1 As Integer, ByVal ExcavationDepth As Double, ByVal NoSupports As Integer, ByVal TypeSupports As Integer, ByVal UseRightWall As Boolean, Optional ByVal ExcWidth As Double = -1.0)

        'This call is required by the Windows Form Designer.
        Try

            InitializeComponent()

            'Add any initialization after the InitializeComponent() 'call

            InitFormLocale()

            nSectionCur = nsectionCur1
            ' The section index passed in is replaced by the one GetMyDSparent returns, and most
            ' later reads go through that resolved index.
            nSectionCur = GetMyDSparent(Project3D.DesignSections, nSectionCur)

            GRB_StrutOpt.Dock = System.Windows.Forms.DockStyle.Fill
            GRB_2.Dock = System.Windows.Forms.DockStyle.Fill

            ' Only this constructor refreshes the shape lists; the second one skips this call.
            UpdateShapeLists()


            Project3D.DesignSections(nSectionCur).Staging(0).MyWall.Copy(MyW1, True, True, True, True, True)

            ' The section's unit system drives Initialize_Wiz here, while Me_Convert_Units further
            ' down uses Project3D.GeneralInfo.UnitSystem.
            MyUnitSystem0 = Project3D.DesignSections(nSectionCur).ProjectInfo.UnitSystem

            Initialize_Wiz(MyUnitSystem0, ExcavationDepth)
            UpdateAllSoilsLists()
            Update_BoringListElegant(CBX_Borings, Project3D.Borings)
            UpdateSPTlist(Project3D.DesignSections(nSectionCur).SPTindex + 1)

            ' BoringIndex is handled as one-based: a value of 1 selects item 0, and 0 gives -1,
            ' which leaves the combo box with no selection.
            CBX_Borings.SelectedIndex = Project3D.DesignSections(nSectionCur).BoringIndex - 1
            CBX_StrutType.SelectedIndex = 0

            ' Only one flag set picks a single analysis type; when both flags are true or both are
            ' false, the combined option is chosen.
            If Project3D.DesignSections(nSectionCur).UseConventional = True And Project3D.DesignSections(nSectionCur).UseSprings = False Then
                RB_Conventional.Checked = True
            ElseIf Project3D.DesignSections(nSectionCur).UseConventional = False And Project3D.DesignSections(nSectionCur).UseSprings = True Then
                RB_Paratie.Checked = True
            Else
                RB_AnalysisBoth.Checked = True
            End If

            ' Any value other than 1 leaves the check box as the designer set it.
            If Project3D.DesignSections(nSectionCur).NL_ANALYSIS_TYPE = 1 Then
                CHK_NL_USE_LEM.Checked = True
            End If


            ' When LangNumber is 1, the caption is replaced with fixed text.
            If LangNumber = 1 Then
                GRB_Toe.Text = "Ottimizza infissione paratia (solo per analisi all'Equilibrio Limite e paratia singola)"
            End If


            LAB_AdaptKaKo.Text = GREEK_Sigma + ".dr = " + GREEK_Sigma + "h.Ka + m (" + GREEK_Sigma + "h.Ko - " + GREEK_Sigma + ".h.Ka)"
            CBX_Classical.SelectedIndex = 0

            CBX_MIN_PRESSURE_TYPE.SelectedIndex = 0

            ' The number is stored as text, 0.5 by default or 2 when the section's unit system is
            ' 1.
            TXT_h2B.Text = 0.5
            If Project3D.DesignSections(nSectionCur).ProjectInfo.UnitSystem = 1 Then
                TXT_h2B.Text = 2
            End If

            ' Seeds one grid row with 2 and 2.5; a failure here is ignored.
            Try
                DGR.Rows.Add(1)
                DGR.Item(0, 0).Value = 2
                DGR.Item(1, 0).Value = 2.5

            Catch ex As Exception

            End Try

            Dim i As Integer
            For i = 0 To SoilCodes.GetUpperBound(0)
                CBX_SoilCode.Items.Add(SoilCodes(i).Name)
            Next i
            ' Selecting index 2 needs at least three soil codes; with fewer, the exception reaches
            ' the outer handler and stops the rest of the setup.
            CBX_SoilCode.SelectedIndex = 2


            If TBC_Wizard.TabPages.Contains(TabPage3) Then
                TBC_Wizard.TabPages.Remove(TabPage3)
            End If


            ' If the tieback array has no entries, setting SelectedIndex to 0 throws and the error
            ' is swallowed, leaving the list empty.
            Try
                Dim j As Integer

                j = Project3D.Tiebacks.GetUpperBound(0)
                CBX_Index.Items.Clear()
                For i = 0 To j
                    CBX_Index.Items.Add(Project3D.Tiebacks(i).Name)
                Next i
                CBX_Index.SelectedIndex = 0
            Catch ex As Exception

            End Try

            Try

                CBX_TiebackFreeLength.SelectedIndex = 0

                ' AutoTiebackMethod 0 maps to item 1 and 1 maps to item 2; any other value keeps
                ' item 0.
                If Project3D.DesignSections(nSectionCur).AutoTiebackMethod = 0 Or Project3D.DesignSections(nSectionCur).AutoTiebackMethod = 1 Then
                    CBX_TiebackFreeLength.SelectedIndex = Project3D.DesignSections(nSectionCur).AutoTiebackMethod + 1
                End If

            Catch ex As Exception

            End Try

            ' The stored option is used directly as a list position, so it must lie within the
            ' list's range or the outer handler takes over.
            CBX_DistributionApproach.SelectedIndex = Project3D.DesignSections(nSectionCur).OptUseDistributionSurchargeApproachLEM
            TXT_STRIP_BETA.Text = Project3D.DesignSections(nSectionCur).Staging(0).S(0).STRIP_BETA


            ' In code mode, two option groups are locked.
            If UseCodeMode = True Then
                EfgGroupBox4.Enabled = False
                EfgGroupBox3.Enabled = False
            End If
            ' If reading the wall sections or selecting MyWallIndex fails, the whole wall-section
            ' group is disabled instead of aborting the form.
            Try

                Dim k As Integer = Project3D.WallSections.GetUpperBound(0)

                For i = 0 To k
                    CBX_WallSections.Items.Add(Project3D.WallSections(i).Name)
                Next i
                CBX_WallSections.SelectedIndex = Project3D.DesignSections(nSectionCur).MyWallIndex()

            Catch ex As Exception
                GRB_WallSections.Enabled = False
            End Try

            If LangNumber = 1 Then
                RB_Cantilever.Text = "Mensola"
            End If

            ' The selections from here on are made after FormIsUpdating has been cleared.
            FormIsUpdating = False

            ' This sets item 2 after the choice made from AutoTiebackMethod above, so the earlier
            ' choice does not survive.
            CBX_TiebackFreeLength.SelectedIndex = 2
            CBX_LEM_BeamSupportAnalysis.SelectedIndex = 5

            Me_Convert_Units(Project3D.GeneralInfo.UnitSystem)
            If IsBasicSPW = True Then
                SetUpSPWbasic()
            End If
            MyProblemType = 0

            ' The chosen MyProblemType is applied to the controls by ChangeProblemTypeParameters
            ' once the Select ends.
            Select Case TypeSupports

                Case 0
                    MyProblemType = 0
                    If UseRightWall = True Then
                        MyProblemType = 1
                    End If

                    CHK_UseRight.Checked = UseRightWall
                Case 1
                    MyProblemType = 2
                    CHK_UseRight.Checked = True
                Case 2
                    MyProblemType = 3
                ' The circular shaft turns on ring walers when there is at least one support and
                ' defaults to a steel ring with the first list entry.
                Case -1
                    RB_CircularShaft.Checked = True
                    MyProblemType = 9
                    If NoSupports > 0 Then
                        CHK_CircularWalers.Checked = True
                    End If
                    RB_CircWaler_Steel.Checked = True
                    CBX_RING_SteelSection.SelectedIndex = 0

                    ' Picks the first type-0 wale whose designation matches a list entry, ignoring
                    ' case. Any match, including one at entry 0, stops the loop.
                    Dim RingFound As Boolean = False
                    For ws = 0 To Project3D.WaleSections.GetUpperBound(0)
                        If Project3D.WaleSections(ws).Type = 0 Then
                            Dim locvar As String = Project3D.WaleSections(ws).BM.DES.ToUpper
                            For i = 0 To CBX_RING_SteelSection.Items.Count - 1
                                If CBX_RING_SteelSection.Items(i).ToString.ToUpper = locvar Then
                                    CBX_RING_SteelSection.SelectedIndex = i
                                    RingFound = True
                                    Exit For
                                End If
                            Next i

                            If RingFound Then
                                Exit For
                            End If
                        End If
                    Next ws
            End Select

            ' This must follow the Select, because it reads the final MyProblemType.
            ChangeProblemTypeParameters(MyProblemType)

            TXT_Nsupports.Text = NoSupports
            ' A count of 0 or less switches to the cantilever layout; the count is still written
            ' to the text box.
            If NoSupports < 1 Then
                RB_Cantilever.Checked = True
            End If
            RB_SUP_EL1.Checked = True

            CHK_EquallySpace.Checked = True

            RB_Q_Strip.Checked = True
            CBX_WaterMethod.SelectedIndex = 1

            ' A width is written only when it is positive; otherwise the text box keeps its
            ' existing value.
            If ExcWidth > 0 Then
                TXT_B.Text = ExcWidth
            End If


            TXT_D.Text = ExcavationDepth
            ' The wall height comes from the first wall of the section as passed in
            ' (nsectionCur1), not from the resolved nSectionCur.
            TXT_Hwall.Text = Project3D.DesignSections(nsectionCur1).MyWall(0).L
            ' The model is built only after every field above is filled, and links are checked
            ' against the index as passed in.
            GenerateMyWizardModel()
            ExamineAllLinks(nsectionCur1, Project3D.DesignSections)
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub
    Dim nHYDselect As Integer = 0
    ''' <summary>
    ''' This constructor always uses problem type 0 without the right wall, and it derives the
    ''' support count from ELsup. The ByRef arguments are only read here; nothing is written back to
    ''' the caller.
    ''' </summary>
    Public Sub New(ByVal nsectionCur1 As Integer, ByRef ELground As Double, ByRef ELexc As Double,
                    ByRef Elwater As Double, ByRef ELsup As List(Of Double), ByRef SUPP_HOR_SPACE As Double,
                    ByRef Hembed As Double, Optional ByVal ExcWidth As Double = -1.0)
        'This call is required by the Windows Form Designer.
        Try
            InitializeComponent()

            'Add any initialization after the InitializeComponent() 'call

            InitFormLocale()

            nSectionCur = nsectionCur1
            nSectionCur = GetMyDSparent(Project3D.DesignSections, nSectionCur)

            GRB_StrutOpt.Dock = System.Windows.Forms.DockStyle.Fill
            GRB_2.Dock = System.Windows.Forms.DockStyle.Fill

            Project3D.DesignSections(nSectionCur).Staging(0).MyWall.Copy(MyW1, True, True, True, True, True)

            MyUnitSystem0 = Project3D.DesignSections(nSectionCur).ProjectInfo.UnitSystem

            ' For example, a ground level of 10 and an excavation level of 4 give a depth of 6.
            Dim ExcavationDepth = ELground - ELexc
            Initialize_Wiz(MyUnitSystem0, ExcavationDepth)
            UpdateAllSoilsLists()
            Update_BoringListElegant(CBX_Borings, Project3D.Borings)
            UpdateSPTlist(Project3D.DesignSections(nSectionCur).SPTindex + 1)

            CBX_Borings.SelectedIndex = Project3D.DesignSections(nSectionCur).BoringIndex - 1
            CBX_StrutType.SelectedIndex = 0

            If Project3D.DesignSections(nSectionCur).UseConventional = True And Project3D.DesignSections(nSectionCur).UseSprings = False Then
                RB_Conventional.Checked = True
            ElseIf Project3D.DesignSections(nSectionCur).UseConventional = False And Project3D.DesignSections(nSectionCur).UseSprings = True Then
                RB_Paratie.Checked = True
            Else
                RB_AnalysisBoth.Checked = True
            End If

            If Project3D.DesignSections(nSectionCur).NL_ANALYSIS_TYPE = 1 Then
                CHK_NL_USE_LEM.Checked = True
            End If


            If LangNumber = 1 Then
                GRB_Toe.Text = "Ottimizza infissione paratia (solo per analisi all'Equilibrio Limite e paratia singola)"
            End If


            LAB_AdaptKaKo.Text = GREEK_Sigma + ".dr = " + GREEK_Sigma + "h.Ka + m (" + GREEK_Sigma + "h.Ko - " + GREEK_Sigma + ".h.Ka)"
            CBX_Classical.SelectedIndex = 0

            CBX_MIN_PRESSURE_TYPE.SelectedIndex = 0

            TXT_h2B.Text = 0.5
            If Project3D.DesignSections(nSectionCur).ProjectInfo.UnitSystem = 1 Then
                TXT_h2B.Text = 2
            End If
            ' Reads the default back from the text box (0.5, or 2 in unit system 1) for use in the
            ' support rows below.
            Dim h2B As Double = TXT_h2B.Text

            Try
                DGR.Rows.Add(1)
                DGR.Item(0, 0).Value = 2
                DGR.Item(1, 0).Value = 2.5

            Catch ex As Exception

            End Try


            ' Ground and water elevations go straight into their text boxes.
            TXT_Top.Text = ELground
            TXT_GWT.Text = Elwater
            Dim i As Integer
            For i = 0 To SoilCodes.GetUpperBound(0)
                CBX_SoilCode.Items.Add(SoilCodes(i).Name)
            Next i
            CBX_SoilCode.SelectedIndex = 2


            If TBC_Wizard.TabPages.Contains(TabPage3) Then
                TBC_Wizard.TabPages.Remove(TabPage3)
            End If


            Try
                Dim j As Integer

                j = Project3D.Tiebacks.GetUpperBound(0)
                CBX_Index.Items.Clear()
                For i = 0 To j
                    CBX_Index.Items.Add(Project3D.Tiebacks(i).Name)
                Next i
                CBX_Index.SelectedIndex = 0
            Catch ex As Exception

            End Try

            Try

                CBX_TiebackFreeLength.SelectedIndex = 0

                If Project3D.DesignSections(nSectionCur).AutoTiebackMethod = 0 Or Project3D.DesignSections(nSectionCur).AutoTiebackMethod = 1 Then
                    CBX_TiebackFreeLength.SelectedIndex = Project3D.DesignSections(nSectionCur).AutoTiebackMethod + 1
                End If

            Catch ex As Exception

            End Try

            CBX_DistributionApproach.SelectedIndex = Project3D.DesignSections(nSectionCur).OptUseDistributionSurchargeApproachLEM
            TXT_STRIP_BETA.Text = Project3D.DesignSections(nSectionCur).Staging(0).S(0).STRIP_BETA


            If UseCodeMode = True Then
                EfgGroupBox4.Enabled = False
                EfgGroupBox3.Enabled = False
            End If
            Try
                Dim k As Integer = Project3D.WallSections.GetUpperBound(0)

                For i = 0 To k
                    CBX_WallSections.Items.Add(Project3D.WallSections(i).Name)
                Next i
                CBX_WallSections.SelectedIndex = Project3D.DesignSections(nSectionCur).MyWallIndex()
            Catch ex As Exception
                GRB_WallSections.Enabled = False
            End Try

            If LangNumber = 1 Then
                RB_Cantilever.Text = "Mensola"
            End If

            FormIsUpdating = False

            CBX_TiebackFreeLength.SelectedIndex = 2
            CBX_LEM_BeamSupportAnalysis.SelectedIndex = 5

            Me_Convert_Units(Project3D.GeneralInfo.UnitSystem)
            If IsBasicSPW = True Then
                SetUpSPWbasic()
            End If
            MyProblemType = 0

            MyProblemType = 0

            CHK_UseRight.Checked = False


            ' A Nothing list throws here and ends the setup through the outer handler.
            Dim nSup As Integer = ELsup.Count

            ChangeProblemTypeParameters(MyProblemType)

            TXT_Nsupports.Text = nSup
            If nSup < 1 Then
                RB_Cantilever.Checked = True
            Else

                RB_SUP_EL2.Checked = True
                Dim s As Double
                Dim kR As Integer = -1
                ' Clears the seeded row first, so the grid holds exactly one row per support
                ' elevation.
                DGR.Rows.Clear()
                For Each s In ELsup
                    DGR.Rows.Add()
                    kR = kR + 1
                    ' Column 0 is the depth below ground, column 1 adds h2B, and column 2 is the
                    ' elevation itself. With ground at 10, a support at 7 and h2B of 0.5, the row
                    ' is 3, 3.5, 7.
                    DGR.Item(0, kR).Value = ELground - s
                    DGR.Item(1, kR).Value = ELground - s + h2B
                    DGR.Item(2, kR).Value = s
                Next

            End If

            TXT_D.Text = ELground - ELexc
            ' Without an explicit width, the width is six times the depth, rounded, with a minimum of 8. A depth of 12 gives
            ' 72, and a depth of 1 gives 6, raised to 8.
            TXT_B.Text = Math.Max(Math.Round(6 * (ELground - ELexc), 0), 8)
            ' An explicit positive width overrides the computed default.
            If ExcWidth > 0 Then
                TXT_B.Text = ExcWidth
            End If


            CHK_EquallySpace.Checked = True
            RB_Q_Strip.Checked = True
            CBX_WaterMethod.SelectedIndex = 1


            ' The wall height is the depth plus the embedment, rounded to whole units. A depth of
            ' 6 with 3.4 of embedment gives 9; Math.Round rounds halves to even, so 8.5 gives 8.
            TXT_Hwall.Text = Math.Round(ELground - ELexc + Hembed, 0)
            GenerateMyWizardModel()
            ExamineAllLinks(nsectionCur1, Project3D.DesignSections)
        Catch ex As Exception
            MsgBox(ex.ToString)
        End Try
    End Sub
    'FORM overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Components are released only on an explicit dispose, and the base form is always
        ' disposed afterwards.
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer

#End Region

End Class
