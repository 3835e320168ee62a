Imports VALRANO.MOD_ConcreteSections
Imports VALRANO.MOD_RCsolver_Calculations

''' <summary>
''' Rules the RC solver's column design and its section editor rest on: the editor's gross area and
''' stirrup legs, the ACI phi on the chart design, the circular chart's steel grade in any units, and
''' the code named in the report.
''' </summary>
Public Class RcSolverRuleTests

    ' The start's RC project (SI, ACI 318-11), as ModMain.Main makes it.
    Private Shared Function NewRcProject() As MOD_3D_Project.Project3D_Deep
        Dim P3 As New MOD_3D_Project.Project3D_Deep
        MOD_3D_Project.Project3D = P3
        ModMain.ResetProjectInfo(P3.GeneralInfo, eUNIT_SYSTEM.SI)
        MyRCsolver = New RCsolver
        MyRCsolver.CreateDefaultProject(eUNIT_SYSTEM.SI, P3)
        Return P3
    End Function

    <Fact>
    Public Sub EditorKeepsTheAreaOfTheEditedColumnAndAsksNoLegsForIt()
        ' The two 40 x 40 columns with 3 legs, the first widened to 45 in the editor before the second is
        ' chosen: A = 45 * 40 = 1800 cm2 (so the ACI minimum is 18 cm2), and 0.45 m asks for 3 legs, so the
        ' editor asks nothing (centimetres against metre limits asked for 4).
        Dim P3 = NewRcProject()
        P3.DesignSections = {New MOD_DesignSectionClass.DesignSection}
        For Each C As ConcreteSection In MOD_ConcreteElements.Sections_Columns
            C.N_stirrup_legs = 3
        Next
        Dim Shown As Boolean = False, Asked As String = Nothing
        Dim Tm As New System.Windows.Forms.Timer With {.Interval = 100}
        AddHandler Tm.Tick, Sub()
                                For Each F As System.Windows.Forms.Form In System.Windows.Forms.Application.OpenForms.Cast(Of System.Windows.Forms.Form).ToList()
                                    Dim E As FRM_ConcreteSectionsOld = TryCast(F, FRM_ConcreteSectionsOld)
                                    If E Is Nothing Then
                                        If F.Visible Then Asked = F.Text : F.Close()
                                    ElseIf E.Visible AndAlso Not Shown Then
                                        Shown = True
                                        E.TXT_Bw.Focus()
                                        E.TXT_Bw.Text = "45"
                                        E.LST_ConcreteSections.Focus()
                                        E.LST_ConcreteSections.SelectedIndex = 1
                                        E.BTNOk.PerformClick()
                                    End If
                                Next
                            End Sub
        Tm.Start()
        FormTests.OnDialog(Of Form)(Nothing, Sub()
                                                 Dim Editor As New FRM_ConcreteSectionsOld(1, 0)
                                             End Sub)
        Tm.Stop()

        Assert.True(Shown)
        Assert.Null(Asked)
        Dim S As ConcreteSection = MOD_ConcreteElements.Sections_Columns(0)
        Assert.Equal(1800, S.A, 3)
        Assert.Equal(3, S.N_stirrup_legs)
        Assert.Equal(18, MyRCsolver.ACI_Column_MinimumReinforcement(S, New MOD_XmlResults.MyXML_Result, P3.GeneralInfo), 3)
    End Sub

    ' Job: the editor's drawing toggles. Pressing the single-bar toggle after the line toggle leaves the
    ' single-bar command on (releasing the line toggle cleared it), and one click on the drawing places
    ' one bar, listed as a user group.
    <Fact>
    Public Sub EditorPlacesASingleBarAfterSwitchingFromTheLineToggle()
        Dim P3 = NewRcProject()
        P3.DesignSections = {New MOD_DesignSectionClass.DesignSection}
        Dim Shown As Boolean = False, Groups As Integer = -1
        Dim Tm As New System.Windows.Forms.Timer With {.Interval = 100}
        AddHandler Tm.Tick, Sub()
                                For Each F As System.Windows.Forms.Form In System.Windows.Forms.Application.OpenForms.Cast(Of System.Windows.Forms.Form).ToList()
                                    Dim E As FRM_ConcreteSectionsOld = TryCast(F, FRM_ConcreteSectionsOld)
                                    If E Is Nothing Then
                                        If F.Visible Then F.Close()
                                    ElseIf E.Visible AndAlso Not Shown Then
                                        Shown = True
                                        E.TOG_Add_Line.Pressed = True
                                        E.TOG_Add_Single.Pressed = True
                                        Dim Click As New System.Windows.Forms.MouseEventArgs(System.Windows.Forms.MouseButtons.Left, 1, 40, 40, 0)
                                        FormTests.OnDialog(Of FRM_ReinforcementLayerEdit)(Sub(D) D.Close(), Sub() GetType(FRM_ConcreteSectionsOld).GetMethod("PIC_Draw1_MouseClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(E, {E.PIC_Draw1, Click}))
                                        Groups = E.DGV_User.Rows.Cast(Of System.Windows.Forms.DataGridViewRow).Count(Function(R) Not R.IsNewRow)
                                        E.BTNOk.PerformClick()
                                    End If
                                Next
                            End Sub
        Tm.Start()
        FormTests.OnDialog(Of Form)(Nothing, Sub()
                                                 Dim Editor As New FRM_ConcreteSectionsOld(1, 0)
                                             End Sub)
        Tm.Stop()
        Assert.Equal(1, Groups)
    End Sub

    ' Job: the editor's user groups of 1, 2 and 3 bars; the user deletes the last row of the grid (the
    ' grid takes it out and raises UserDeletedRow, as on Delete): the 3-bar group goes, the others stay.
    <Fact>
    Public Sub EditorDeletesTheUserGroupOfTheDeletedRow()
        Dim P3 = NewRcProject()
        P3.DesignSections = {New MOD_DesignSectionClass.DesignSection}
        MyRCsolver.GeneralMode = 1 ' user reinforcement layout
        Dim S As ConcreteSection = MOD_ConcreteElements.Sections_Columns(0)
        S.UseUserRebars = True
        S.UserRebars = Enumerable.Range(1, 3).Select(Function(n) New ReinforcementLayer With {.R = S.RStop(0).R, .nBars = n}).ToList
        Dim Shown As Boolean = False
        Dim Tm As New System.Windows.Forms.Timer With {.Interval = 100}
        AddHandler Tm.Tick, Sub()
                                For Each F As System.Windows.Forms.Form In System.Windows.Forms.Application.OpenForms.Cast(Of System.Windows.Forms.Form).ToList()
                                    Dim E As FRM_ConcreteSectionsOld = TryCast(F, FRM_ConcreteSectionsOld)
                                    If E Is Nothing Then
                                        If F.Visible Then F.Close()
                                    ElseIf E.Visible AndAlso Not Shown Then
                                        Shown = True
                                        E.DGV_User.CurrentCell = E.DGV_User(0, 2)
                                        Dim Row = E.DGV_User.Rows(2)
                                        E.DGV_User.Rows.Remove(Row)
                                        GetType(System.Windows.Forms.DataGridView).GetMethod("OnUserDeletedRow", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(E.DGV_User, {New System.Windows.Forms.DataGridViewRowEventArgs(Row)})
                                        E.BTNOk.PerformClick()
                                    End If
                                Next
                            End Sub
        Tm.Start()
        FormTests.OnDialog(Of Form)(Nothing, Sub()
                                                 Dim Editor As New FRM_ConcreteSectionsOld(1, 0)
                                             End Sub)
        Tm.Stop()
        Assert.True(Shown)
        Assert.Equal({1.0, 2.0}, MOD_ConcreteElements.Sections_Columns(0).UserRebars.Select(Function(L) L.nBars))
    End Sub

    <Fact>
    Public Sub AciColumnFromTheChartsCarriesItsLoadWithPhi()
        ' 45 x 40 cm (bending over the 40), bars at the four corners 4 cm in (d1/h 0.10), f'c 30, fy 500,
        ' Pu 1500 kN, Mu 200 kNm. ACI: phi 0.65 (tied) on 0.85 f'c and fy, so nu = 1.5 / (0.45 * 0.40 *
        ' 16.575) = 0.503, mu = 0.2 / (0.45 * 0.16 * 16.575) = 0.168; the area read off the chart gives
        ' phi Mn at Pu from the program's own ACI envelope (phi from the strain, cap 0.80 phi P0) of at
        ' least Mu (without phi the chart gives the nominal design, phi Mn about 0.65 Mu).
        Dim P3 = NewRcProject()
        Dim CC As MOD_Concrete.ConcreteCode = MOD_Concrete.ConcreteCodes(RCsolver.Code_ACI_318)
        Dim S As New ConcreteSection(0)
        S.Type = ConcreteSectionType.Rectangle : S.H = 40 : S.Tw = 45 : S.Bf = 45 : S.A = 1800 : S.Fc = 30 : S.Fy = 500
        S.RStop(0).C = 4 : S.RSbot(0).C = 4
        Dim Area As Double, Resulted As Boolean, Log As String = ""
        MyRCsolver.Calc_As_col_req(S, Area, Log, P3.GeneralInfo, CC, Resulted, New MOD_XmlResults.MyXML_Result, 1500.0, 0.0, 300.0, 0)
        Assert.True(Resulted, Log)
        Assert.True(Area > 18, Log)

        Dim Bar As New MOD_Concrete.Rebar With {.Name = "As/4", .Ast = Area / 4, .D = Math.Sqrt(Area / Math.PI), .Standard = 2}
        S.RStop(0) = New ReinforcementSet With {.R = Bar, .C = 4, .N = 2, .Ast = Area / 2}
        S.RSbot(0) = S.RStop(0)
        Dim Env As New MOD_ConcreteDetailSection.ConcreteDetailedSection
        Env.SetFromConcreteSection(S, 0, True, True, True, 0, False, 1, Nothing, Nothing, P3.GeneralInfo)
        Env.GenerateEnvelope(Nothing, Nothing, S, CC, 1.0, P3.GeneralInfo)
        Dim Mpos As Double, Mneg As Double
        Env.DetermineAllowableMomentsFromEnvelope(Mpos, Mneg, 1500.0, True)
        Assert.InRange(Mpos, 300 * 0.98, 300 * 1.15)
    End Sub

    <Fact>
    Public Sub CircularChartSteelGradeIsTheSameInAnyUnits()
        ' B500 steel read in ksi (72.52) takes the S500 chart as 500 MPa does: the same omega at
        ' nu -0.8, mu 0.15, d1/r 0.15 (the S400 chart gives another).
        Dim O(1) As Double
        For k As Integer = 0 To 1
            Dim MyI As New MODprojectInfo.ProjectInformation
            ModMain.ResetProjectInfo(MyI, If(k = 0, eUNIT_SYSTEM.SI, eUNIT_SYSTEM.US))
            Dim S As New ConcreteSection(0)
            S.Type = ConcreteSectionType.Circular : S.Fy = If(k = 0, 500, 72.52)
            Assert.True(MyRCsolver.Return_Graph_Omega(S, 0, 0.15, 0.0, -0.8, 0.15, O(k), "", MyI))
        Next
        Assert.Equal(O(0), O(1), 3)
    End Sub

    <Fact>
    Public Sub AciColumnDesignReportNamesTheCodeThatRuns()
        Dim P3 = NewRcProject()
        MyRCsolver.Problem_Type = RCsolver.Problem_Type_Columns
        Dim C As MOD_ConcreteElements.ConcreteElement = MOD_ConcreteElements.Elements_Columns(0)
        For k As Integer = 0 To 2
            C.Load_Max(k).N = 1500 : C.Load_Max(k).Mxx = 150 : C.Load_Max(k).Myy = 50
            C.Load_Min(k) = C.Load_Max(k)
        Next
        Dim X As New MOD_XmlResults.MyXML_Result, OK As Boolean

        MyRCsolver.AnalyzeConcreteElementsForAllItems(False, True, OK, X, P3.Concrete, P3.RebarSteel, P3.GeneralInfo)

        Dim Rows As String = String.Join(vbLf, X.MyRow)
        Assert.Contains("Design code: ACI 318-11", Rows)
        Assert.DoesNotContain("Eurocode", Rows)
    End Sub

    ' The start's column made a hollow round section, 40 cm across with a 10 cm void, designed by ACI:
    ' the shear design takes the ring's area, pi (40^2 - 10^2) / 4 = 1178.1 cm2.
    <Fact>
    Public Sub AciHollowRoundColumnShearTakesTheRingArea()
        Dim P3 = NewRcProject()
        MyRCsolver.Problem_Type = RCsolver.Problem_Type_Columns
        Dim C As MOD_ConcreteElements.ConcreteElement = MOD_ConcreteElements.Elements_Columns(0)
        With MOD_ConcreteElements.Sections_Columns(C.Sec_Index)
            Assert.Equal(40, .H, 6)
            .Type = ConcreteSectionType.Round : .Dinside = 10
        End With
        For k As Integer = 0 To 2
            C.Load_Max(k).N = 1500 : C.Load_Max(k).Mxx = 150 : C.Load_Max(k).Myy = 50 : C.Load_Max(k).Vxx = 200
            C.Load_Min(k) = C.Load_Max(k)
        Next
        Dim X As New MOD_XmlResults.MyXML_Result, OK As Boolean

        MyRCsolver.AnalyzeConcreteElementsForAllItems(False, True, OK, X, P3.Concrete, P3.RebarSteel, P3.GeneralInfo)

        Dim Row As String = X.MyRow.First(Function(R) R.Contains("'Area for shear A'"))
        Assert.Contains("(Diam-Di)", Row)
        Assert.Contains(" = 1178.1cm2", Row)
    End Sub

    ' The start's column widened to 80 x 80 cm under ACI: d/2 = 38 cm, but its ties may be no farther
    ' apart than 16 longitudinal bar diameters (16 x 1.6 = 25.6 cm), so both ends take that spacing.
    <Fact>
    Public Sub AciWideColumnTiesKeepTheTieSpacingLimit()
        Dim P3 = NewRcProject()
        MyRCsolver.Problem_Type = RCsolver.Problem_Type_Columns
        Dim C As MOD_ConcreteElements.ConcreteElement = MOD_ConcreteElements.Elements_Columns(0)
        With MOD_ConcreteElements.Sections_Columns(C.Sec_Index)
            .H = 80 : .Tw = 80 : .Bf = 80 : .A = 6400
        End With
        For k As Integer = 0 To 2
            C.Load_Max(k).N = 1500 : C.Load_Max(k).Mxx = 150 : C.Load_Max(k).Myy = 50 : C.Load_Max(k).Vxx = 200
            C.Load_Min(k) = C.Load_Max(k)
        Next
        Dim X As New MOD_XmlResults.MyXML_Result, OK As Boolean

        MyRCsolver.AnalyzeConcreteElementsForAllItems(False, True, OK, X, P3.Concrete, P3.RebarSteel, P3.GeneralInfo)

        For k As Integer = 0 To 1
            Dim S As ConcreteSection = C.Sections(k)
            Dim Smax As Double = MyRCsolver.ACI_Column_ShearTies_MaxSpacing(S, S.Rv, New MOD_XmlResults.MyXML_Result, P3.GeneralInfo)
            Assert.True(Smax < 38)
            Assert.True(S.Sh <= Smax, S.Sh & " > " & Smax)
        Next
    End Sub

    ' The start's 20 cm two-way slab (ACI 318-11, f'c 30: capacity 105.7 kN/m in the report) with a
    ' shear of -300 kN/m at the x start: the shear check takes its size and finds the slab short.
    <Fact>
    Public Sub AciSlabShearCheckTakesTheSizeOfANegativeShear()
        Dim P3 = NewRcProject()
        MyRCsolver.Problem_Type = RCsolver.Problem_Type_Slabs
        MOD_ConcreteElements.Elements_Slabs(0).Vx(0) = -300
        Dim X As New MOD_XmlResults.MyXML_Result, OK As Boolean

        MyRCsolver.AnalyzeConcreteElementsForAllItems(False, True, OK, X, P3.Concrete, P3.RebarSteel, P3.GeneralInfo)

        Dim Rows As String = String.Join(vbLf, X.MyRow)
        Assert.Contains("Slab is not adequate for shear.", Rows)
    End Sub

End Class
