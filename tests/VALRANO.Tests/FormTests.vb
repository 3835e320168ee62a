Imports VALRANO.MOD_DesignSectionClass

' The dialogs that the program's code opens: each is opened as its caller opens it, the
' test acts on it while it shows (a timer in its message loop), and then reads what came back.
Public Class FormTests

    ' A design section made by the wizard without its dialog (as in DesignSectionTests): ground at
    ' 100, excavation to 88, water at 95, tiebacks at 97 and 93, 6 of embedment; the built-in soil codes.
    Private Shared Function NewSection() As MOD_3D_Project.Project3D_Deep
        Dim P3 As New MOD_3D_Project.Project3D_Deep
        MOD_3D_Project.Project3D = P3
        ModMain.nDesignSection = 0
        ModMain.ResetProjectInfo(P3.GeneralInfo, 2)
        ModMain.SetDefaultMaterials(2, P3)
        ReDim P3.WallSections(0)
        MOD_Walls.SetUpDefaultWall(P3.WallSections(0), P3.GeneralInfo, 0, P3)
        ReDim P3.Tiebacks(0)
        P3.Tiebacks(0) = New MOD_Tiebacks.Tieback With {.Name = "Tieback 0"}
        ReDim P3.Struts(0)
        P3.Struts(0) = New MOD_Struts.Strut With {.Name = "Strut 0"}
        ReDim P3.Soils(1)
        P3.Soils(0) = New MODsoils.Soil
        P3.Soils(1) = New MODsoils.Soil With {.Name = "Sand", .FR = 32, .gt = 20, .gd = 19}
        P3.Borings.Add(New MOD_BoringClass.Boring(True))
        Dim B As New MOD_BoringClass.Boring(False)
        B.MyLayers(1).EL = 100
        P3.Borings.Add(B)
        MOD_SoilCodes.Set_DefaultSoilCodes(MOD_SoilCodes.SoilCodes)
        MOD_SoilCodes.Reset_SoilCode(MOD_SoilCodes.UserSoilCodes)
        MOD_DesignSections.ADD_DesignSectionEmpty(P3.DesignSections, False, P3)
        OnDialog(Of System.Windows.Forms.Form)(Nothing, Sub()
                                                            Dim Wiz As New FRM_Wizard(0, 100.0, 88.0, 95.0, New List(Of Double) From {97.0, 93.0}, 2.5, 6.0)
                                                        End Sub)
        Return P3
    End Function

    ' Runs Open; when a form of type T shows, Act is done on it once (Act closes it). A form or message
    ' box still open after 30 s is closed, and the test fails instead of hanging.
    Friend Shared Sub OnDialog(Of T As System.Windows.Forms.Form)(ByVal Act As Action(Of T), ByVal Open As Action)
        Dim Done As Boolean = False, Late As Boolean = False, Failure As Exception = Nothing
        Dim Deadline As Date = Now.AddSeconds(30)
        Dim Tm As New System.Windows.Forms.Timer With {.Interval = 50}
        AddHandler Tm.Tick, Sub()
                                If Now > Deadline Then
                                    Late = True
                                    For Each F As System.Windows.Forms.Form In System.Windows.Forms.Application.OpenForms.Cast(Of System.Windows.Forms.Form).ToList()
                                        F.Close()
                                    Next
                                End If
                                If Done Or Act Is Nothing Then Exit Sub
                                For Each F As System.Windows.Forms.Form In System.Windows.Forms.Application.OpenForms
                                    Dim D As T = TryCast(F, T)
                                    If D IsNot Nothing AndAlso D.Visible Then
                                        Done = True
                                        Try
                                            Act(D)
                                        Catch ex As Exception
                                            Failure = ex
                                            D.Close()
                                        End Try
                                        Exit For
                                    End If
                                Next
                            End Sub
        Tm.Start()
        Try
            Open()
        Finally
            Tm.Stop()
            Tm.Dispose()
        End Try
        If Failure IsNot Nothing Then System.Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(Failure).Throw()
        Assert.False(Late, "a dialog or message box was still open after 30 s")
        Assert.True(Done Or Act Is Nothing, GetType(T).Name & " did not show")
    End Sub

    Private Shared Function Row(ByVal G As System.Windows.Forms.DataGridView, ByVal Name As String) As System.Windows.Forms.DataGridViewRow
        Return G.Rows.Cast(Of System.Windows.Forms.DataGridViewRow).First(Function(r) CStr(r.Cells(0).Value) = Name)
    End Function

    ' Job: the support editor that the command center and the warnings open. It shows the support's
    ' values and the prestress of the stage handed in; OK writes the edits back and flags the change,
    ' Cancel leaves the support as it was.
    <Fact>
    Public Sub SupportEditorShowsTheSupportAndWritesBackOnOkOnly()
        Dim P3 = NewSection()
        Dim Sp = P3.DesignSections(0).Supports(0)
        Dim N As Integer = Sp.Prestress.GetUpperBound(0)
        Dim L0 As Double = Sp.Lfree
        Dim Shown As String = Nothing, Changed As Boolean = False
        OnDialog(Of FRM_ModSupport)(Sub(F)
                                        Shown = CStr(Row(F.DGV, "Lfree").Cells(1).Value)
                                        Row(F.DGV, "Lfree").Cells(1).Value = "7.5"
                                        Row(F.DGV, "Prestress(" & N & ")").Cells(1).Value = "123"
                                        F.BTN_OK.PerformClick()
                                    End Sub, Sub()
                                            Dim M As New FRM_ModSupport(0, N, 0, Changed)
                                        End Sub)
        Assert.Equal(CStr(L0), Shown)
        Assert.Equal(7.5, Sp.Lfree)
        Assert.Equal(123.0, CDbl(Sp.Prestress(N)))
        Assert.True(Changed)

        Changed = False
        OnDialog(Of FRM_ModSupport)(Sub(F)
                                        Row(F.DGV, "Lfree").Cells(1).Value = "1"
                                        F.BTN_Cancel.PerformClick()
                                    End Sub, Sub()
                                            Dim M As New FRM_ModSupport(0, N, 0, Changed)
                                        End Sub)
        Assert.Equal(7.5, Sp.Lfree)
        Assert.False(Changed)
    End Sub

    ' Job: the soil code summary. DGV1 lists section, stage, code and case; Apply gives the rows
    ' selected the code and case picked, and OK writes them into the stages of the section.
    <Fact>
    Public Sub SoilCodeSummaryAppliesTheCodePickedToTheSelectedRows()
        Dim P3 = NewSection()
        MOD_SoilCodes.SoilCodes(1).Name = "Second code"
        OnDialog(Of FRM_SoilCodeSummary)(Sub(F)
                                             Assert.Equal(4, F.DGV1.ColumnCount)
                                             Assert.Equal(P3.DesignSections(0).Name, CStr(F.DGV1(0, 0).Value))
                                             F.DGV1.ClearSelection()
                                             F.DGV1.Rows(0).Selected = True
                                             F.CBX_SoilCode.SelectedIndex = 1
                                             F.CBX_SoilCodeCase.SelectedIndex = 0
                                             F.BTN_Apply.PerformClick()
                                             Assert.Equal("Second code", CStr(F.DGV1(2, 0).Value))
                                             F.BTNok.PerformClick()
                                         End Sub, Sub()
                                                 Dim S As New FRM_SoilCodeSummary(0, False)
                                             End Sub)
        Dim St = P3.DesignSections(0).Staging(0).S(0)
        Assert.True(St.SoilCode_Use)
        Assert.Equal(1, CInt(St.SoilCode_Index))
    End Sub

    ' Job: a library editor opened on an empty list (a new project has no SPT records): New adds
    ' one and shows it, OK keeps it, Cancel gives the list back as it was.
    <Fact>
    Public Sub SptEditorOnAnEmptyListAddsARecordOnOkOnly()
        Dim P3 = NewSection()
        P3.SPT_Records.Clear()
        Dim E As FRM_SPT = Nothing
        OnDialog(Of FRM_SPT)(Sub(F)
                                 F.BTN_New.PerformClick()
                                 Row(F.DGV, "Name").Cells(1).Value = "B-1"
                                 F.BTN_OK.PerformClick()
                             End Sub, Sub() E = New FRM_SPT(0, -1))
        Assert.True(E.GetValues)
        Assert.Equal("B-1", P3.SPT_Records.Single().Name)

        OnDialog(Of FRM_SPT)(Sub(F)
                                 F.BTN_New.PerformClick()
                                 F.BTN_Cancel.PerformClick()
                             End Sub, Sub() E = New FRM_SPT(0, 0))
        Assert.False(E.GetValues)
        Assert.Equal(1, P3.SPT_Records.Count)
    End Sub

    ' Fault: a section stored as a structure (strut sections are) must keep what the editor wrote;
    ' Visual Basic copies a boxed structure when it is handed on as Object.
    <Fact>
    Public Sub StrutSectionEditorKeepsTheEditsOfAStructure()
        Dim P3 = NewSection()
        Dim E As FRM_Struts = Nothing
        OnDialog(Of FRM_Struts)(Sub(F)
                                    Row(F.DGV, "Hspace").Cells(1).Value = "2.5"
                                    F.BTN_OK.PerformClick()
                                End Sub, Sub() E = New FRM_Struts(0))
        Assert.True(E.GetValues)
        Assert.Equal(2.5, P3.Struts(0).Hspace)
    End Sub

    ' Fault: the pile settings dialog (Design section, Pile settings) shows the share of skin
    ' friction taken in tension as a percentage of the setting (0.3 is 30) and OK keeps the
    ' percentage typed (40 gives 0.4).
    <Fact>
    Public Sub PileSettingsShowAndKeepTheTensionPercentage()
        Dim P3 = NewSection()
        MOD_Piles.Reset_PileSettings(2)
        MOD_Piles.PileSettings(0).TensionRP = 0.3
        Dim Shown As String = Nothing
        OnDialog(Of FRM_PileSettings)(Sub(F)
                                          Shown = F.TXT_TensionPR.Text
                                          F.TXT_TensionPR.Text = "40"
                                          F.BTNok.PerformClick()
                                      End Sub, Sub()
                                              Dim D As New FRM_PileSettings(0)
                                          End Sub)
        Assert.Equal("30", Shown)
        Assert.Equal(0.4, MOD_Piles.PileSettings(0).TensionRP, 9)
    End Sub

    ' Job: picking one of the sections an optimization found. MyVAL is the position picked; a
    ' cancelled pick keeps the position handed in.
    <Fact>
    Public Sub OptimizationPickReturnsThePositionPickedOrTheOneHandedIn()
        Dim Ix() As Integer = {4, 7, 9}, V() As Double = {1.0, 2.0, 3.0}, D() As String = {"A", "B", "C"}
        Dim Picked As FRM_OptimizeSlabsSelect = Nothing
        OnDialog(Of FRM_OptimizeSlabsSelect)(Sub(F)
                                                 Assert.Equal(1, F.LST_List.SelectedIndex)
                                                 F.LST_List.SelectedIndex = 2
                                                 F.BTN_OK.PerformClick()
                                             End Sub, Sub() Picked = New FRM_OptimizeSlabsSelect(Ix, V, D, 1, "Pick"))
        Assert.Equal(9, Ix(Picked.MyVAL))
        OnDialog(Of FRM_OptimizeSlabsSelect)(Sub(F) F.BTN_Cancel.PerformClick(),
                                             Sub() Picked = New FRM_OptimizeSlabsSelect(Ix, V, D, 1, "Pick"))
        Assert.Equal(1, Picked.MyVAL)
    End Sub

End Class
