''' <summary>
''' The data tables that ship with the program in TXTdata, read by the screens as a user reaches them.
''' </summary>
Public Class DataTableTests

    Private Shared Function Find(Of T As Control)(ByVal F As Form, ByVal Name As String) As T
        Return CType(F.Controls.Find(Name, True).Single(), T)
    End Function

    ' Job: a lattice-girder lining from the shipped table. In Lining sections... (as the main window
    ' opens it) the user makes lining 1 "concrete with lattice beams", picks the 3-bar type and the
    ' second girder of TXTdata\latticeGirders\3bar.txt (LG3-115-20-25: H 11.5, B 16, Ixx 208.3 cm4,
    ' chords Φ20 and Φ25); OK stores the lining with that girder, and its bending stiffness per metre
    ' takes the girder's Ixx over its spacing on top of the concrete's t^3/12.
    <Fact>
    Public Sub LatticeLiningTakesTheGirderFromTheShippedTable()
        Dim P3 = TestProjects.SandProject()
        MyRCsolver.CreateDefaultProject(eUNIT_SYSTEM.SI, P3)
        P3.Linings.Clear()
        P3.Linings.Add(New MOD_Tunnels.reinforcedConcreteLining("Lining 1"))
        FormTests.OnDialog(Of FRM_liningSections)(Sub(F)
                                                      Dim G = Find(Of Elegant.Ui.Gallery)(F, "GAL_Linings")
                                                      G.SelectedItem = G.Items(1)
                                                      Find(Of Elegant.Ui.ComboBox)(F, "CBX_latticeType").SelectedIndex = 0
                                                      Dim List = Find(Of Elegant.Ui.ComboBox)(F, "CBX_latticeDatabase")
                                                      Assert.Equal({"LG3-95-20-25", "LG3-115-20-25", "LG3-130-22-28", "LG3-150-25-32"}, List.Items.Cast(Of Object).Select(Function(o) CStr(o)))
                                                      List.SelectedIndex = 1
                                                      Find(Of Button)(F, "BTNOk").PerformClick()
                                                  End Sub, Sub() Call New FRM_liningSections(0).ShowDialog())
        Dim L = CType(P3.Linings(0), MOD_Tunnels.reinforcedConcreteLining)
        Assert.True(L.hasLatticebeam)
        Assert.Equal("LG3-115-20-25", L.LatticeBeam.name)
        Assert.Equal(11.5, L.LatticeBeam.H)
        Assert.Equal(208.3, L.LatticeBeam.Ixx)
        Assert.Equal("Φ25", L.LatticeBeam.d2.Name)
        Dim t = L.Wc * P3.GeneralInfo.ConvDX
        Assert.True(L.Ieq > t ^ 3 / 12)
    End Sub

    ' Job: a steel-rib lining. In Lining sections... the user makes lining 1 "concrete with steel
    ' ribs", types a rib spacing of 1.5, picks another bottom bar, goes on to lining 2 and presses
    ' OK (closing the form shows "Use numerical value." notes, answered OK): lining 1 keeps the
    ' spacing.
    <Fact>
    Public Sub RibLiningKeepsTheRibSpacingTypedIn()
        Dim P3 = TestProjects.SandProject()
        MyRCsolver.CreateDefaultProject(eUNIT_SYSTEM.SI, P3)
        P3.Linings.Clear()
        P3.Linings.Add(New MOD_Tunnels.reinforcedConcreteLining("Lining 1"))
        P3.Linings.Add(New MOD_Tunnels.reinforcedConcreteLining("Lining 2"))
        Dim Ok = Answer("OK")
        FormTests.OnDialog(Of FRM_liningSections)(Sub(F)
                                                      Dim G = Find(Of Elegant.Ui.Gallery)(F, "GAL_Linings")
                                                      G.SelectedItem = G.Items(3)
                                                      Find(Of Elegant.Ui.TextBox)(F, "TXT_RibS").Text = "1.5"
                                                      Find(Of ComboBox)(F, "CBX_Rbot").SelectedIndex = 2
                                                      Find(Of ListBox)(F, "LST").SelectedIndex = 1
                                                      Find(Of Button)(F, "BTNOk").PerformClick()
                                                  End Sub, Sub() Call New FRM_liningSections(0).ShowDialog())
        Ok.Dispose()
        Dim L = CType(P3.Linings(0), MOD_Tunnels.reinforcedConcreteLining)
        Assert.True(L.hasrib)
        Assert.Equal(1.5, L.Srib)
    End Sub

    ' Presses the button of a message box on the way (Mono's message box is a form with buttons).
    Friend Shared Function Answer(ByVal Text As String) As Timer
        Dim Tm As New Timer With {.Interval = 100}
        AddHandler Tm.Tick, Sub()
                                For Each F As Form In Application.OpenForms.Cast(Of Form).ToList
                                    If F.Visible AndAlso F.GetType.Name.Contains("MessageBox") Then
                                        F.Controls.OfType(Of Button).First(Function(B) B.Text = Text).PerformClick()
                                    End If
                                Next
                            End Sub
        Tm.Start()
        Return Tm
    End Function

    ' Job: the user soil-code library of Soil codes and factors... The user's combinations are saved
    ' to TXTdata\SoilCodeDatabase.txt (answering OK), and Import database (answering Yes to replace
    ' them) reads back the same combinations.
    <Fact>
    Public Sub UserSoilCodeLibrarySavesAndLoads()
        Dim P3 = TestProjects.SandProject()
        MOD_SoilCodes.Set_DefaultSoilCodes(MOD_SoilCodes.SoilCodes)
        Dim Names As List(Of String) = Nothing, Back As List(Of String) = Nothing
        FormTests.OnDialog(Of FRM_SoilCodeSummary)(Sub(F)
                                                       Dim G = Find(Of DataGridView)(F, "DGR")
                                                       Names = G.Rows.Cast(Of DataGridViewRow).Where(Function(r) Not r.IsNewRow).Select(Function(r) CStr(r.Cells(0).Value)).ToList()
                                                       Using Answer("OK")
                                                           Find(Of Button)(F, "BTN_SaveDatabase").PerformClick()
                                                       End Using
                                                       G.Rows.Clear()
                                                       Using Answer("Yes")
                                                           Find(Of Button)(F, "BTN_ImportDatabase").PerformClick()
                                                       End Using
                                                       Back = G.Rows.Cast(Of DataGridViewRow).Where(Function(r) Not r.IsNewRow).Select(Function(r) CStr(r.Cells(0).Value)).ToList()
                                                       F.Close()
                                                   End Sub, Sub()
                                                                Dim F As New FRM_SoilCodeSummary(0, True)
                                                            End Sub)
        Assert.NotEmpty(Names)
        Assert.Equal(Names, Back)
    End Sub

End Class
