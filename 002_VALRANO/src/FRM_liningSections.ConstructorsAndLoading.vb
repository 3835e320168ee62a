' Edits a working list of lining sections in this form. The numbered constructor fills the
' material and rebar lists, sets unit labels, stores the result of copyme for each project lining
' in liningstemp and lists their names in LST. It then loads the chosen section into the tabs by
' its type. loadFormToSection writes the gallery choice back into the selected working section.
' The flag RunAfterInitialization makes combobox changes during setup do nothing. Once it is set,
' each change writes the form back, recalculates and redraws.
Option Strict Off
Imports System.IO
Imports GeometryLibNet

Partial Class FRM_liningSections
    Inherits System.Windows.Forms.Form

    Private WithEvents TXT_Lux As Elegant.Ui.TextBox
    Private WithEvents TXT_Lub As Elegant.Ui.TextBox
    Private WithEvents TXT_Tlagging As Elegant.Ui.TextBox

    Private WithEvents TXT_rib_EAlining As Elegant.Ui.TextBox
    Private WithEvents TXT_rib_EIlining As Elegant.Ui.TextBox

    ''' <summary>
    ''' Holds the result of copyme for each project lining, in the same order as the names in LST.
    ''' LST.SelectedIndex indexes both.
    ''' </summary>
    Dim liningstemp As New List(Of LiningSection)

    ''' <summary>
    ''' These two flags are set to False only around the reinforced-concrete and steel-rib loads in
    ''' LoadSectionToForm, and set back to True afterwards.
    ''' </summary>
    Dim LoadLatticeSection As Boolean = True
    Dim LoadRibSection As Boolean = True

    ''' <summary>
    ''' Filling the comboboxes raises SelectedIndexChanged, because UpdateMaterialList selects index
    ''' 0. This flag stays False until the first section is loaded, so cbxchanges ignores those
    ''' events.
    ''' </summary>
    Dim RunAfterInitialization As Boolean = False

    Public Sub New(ByRef xDoc As Xml.XmlDocument, ByRef node As Xml.XmlElement)
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Call InitFormLocale(Me)
        ' This constructor registers the form's controls in the given XML node and loads no
        ' lining.
        AddControlFormToXml(Me, xDoc, node)

    End Sub

    ''' <summary>
    ''' LiningId picks which lining is shown first. The value itself is not changed here.
    ''' </summary>
    Public Sub New(ByRef LiningId As Integer)
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Call InitFormLocale(Me)
        ' The lists and unit labels are filled before any section is loaded, so the section's
        ' values have lists and labels to land in.
        updateComboboxes(Project3D)
        UpdateMyUnits(Project3D.GeneralInfo)

        ' These tabs are taken by position, so they depend on the page order set in the designer.
        tabLattice = TABCL_options.TabPages(1)
        tabRib = TABCL_options.TabPages(2)
        tabUserRein = TABCL_options.TabPages(3)
        tabDesign = TABCL_options.TabPages(4)

        ' A 0 by 1 item size in Fixed mode shrinks the tab headers to nothing. Pages then change
        ' only through SelectedIndex set in code.
        TABCL_sections.ItemSize = New Size(0, 1)
        TABCL_sections.SizeMode = TabSizeMode.Fixed

        For i = 0 To Project3D.Linings.Count - 1
            liningstemp.Add(Project3D.Linings(i).copyme)
        Next
        For i = 0 To liningstemp.Count - 1
            LST.Items.Add(liningstemp(i).name)
        Next

        ' An id past the end falls back to the first lining. For example, LiningId 5 with 3
        ' linings selects index 0.
        If LiningId < LST.Items.Count Then LST.SelectedIndex = LiningId Else LST.SelectedIndex = 0

        LoadSectionToForm(liningstemp(LST.SelectedIndex))

        ' Set last, after the first section has been loaded.
        RunAfterInitialization = True

    End Sub

    ''' <summary>
    ''' Both groups are hidden for every type before the per-type branch runs. The branch picks the
    ''' hidden page and, for most types, the gallery item: SheetPile uses page 1 and item 5,
    ''' SteelPlate page 2 and item 7, UserDefined page 3 and item 6. RiBrc uses page 0 and SteelRib
    ''' page 4, without touching the gallery here.
    ''' </summary>
    Public Sub LoadSectionToForm(ByRef section As LiningSection)

        GRB_UnbracedL.Visible = False
        GRB_Lagging.Visible = False

        TXT_Name.Text = section.name

        ' A type not listed below only gets its name shown.
        Select Case section.type

            Case LiningSection.SectionType.RiBrc

                TABCL_sections.SelectedIndex = 0
                LoadLatticeSection = False
                LoadRibSection = False
                LoadReinConcreteToForm(section)
                LoadRibSection = True
                LoadLatticeSection = True

            Case LiningSection.SectionType.SheetPile

                TABCL_sections.SelectedIndex = 1
                'PSPprofiles section
                GAL_Linings.SelectedItem = GAL_Linings.Items(5)
            Case LiningSection.SectionType.UserDefined

                TABCL_sections.SelectedIndex = 3
                GAL_Linings.SelectedItem = GAL_Linings.Items(6)
                LoadusersectionToForm(section)

            Case LiningSection.SectionType.SteelPlate

                TABCL_sections.SelectedIndex = 2

                GAL_Linings.SelectedItem = GAL_Linings.Items(7)
                LoadsteelplatesectionToForm(section)

            Case LiningSection.SectionType.SteelRib

                TABCL_sections.SelectedIndex = 4
                LoadRibSection = False
                LoadSteelRibSectionToForm(section)
                LoadRibSection = True


        End Select

    End Sub
    ''' <summary>
    ''' Picks the writer by comparing the selected item's tooltip with the tooltips of items 0 to 7.
    ''' Select Case takes the first match, so items sharing a tooltip resolve to the lower index.
    ''' Items 0 to 4 all use the reinforced writer, and item 5, sheet pile, writes nothing.
    ''' </summary>
    Public Sub loadFormToSection()

        'Update name and type
        If IsNothing(GAL_Linings.SelectedItem) Then Exit Sub

        Dim tpl$ = GAL_Linings.SelectedItem.TooltipText.ToString
        Dim cat$ = GAL_Linings.SelectedItem.CategoryName.ToString

        Select Case tpl

            'Reinforced
            Case GAL_Linings.Items(0).TooltipText.ToString()
                loadformtosectionReinforced(liningstemp(LST.SelectedIndex))

            Case GAL_Linings.Items(1).TooltipText.ToString()
                loadformtosectionReinforced(liningstemp(LST.SelectedIndex))

            Case GAL_Linings.Items(2).TooltipText.ToString()
                loadformtosectionReinforced(liningstemp(LST.SelectedIndex))

            Case GAL_Linings.Items(3).TooltipText.ToString()
                loadformtosectionReinforced(liningstemp(LST.SelectedIndex))

            Case GAL_Linings.Items(4).TooltipText.ToString()
                loadformtosectionReinforced(liningstemp(LST.SelectedIndex))
                'PSPprofiles section
            Case GAL_Linings.Items(5).TooltipText.ToString()

            Case GAL_Linings.Items(6).TooltipText.ToString()
                loadformtosectionUser(liningstemp(LST.SelectedIndex))

            Case GAL_Linings.Items(7).TooltipText.ToString()
                loadformtosectionSteelPlate(liningstemp(LST.SelectedIndex))

        End Select

    End Sub

    ''' <summary>
    ''' Lattice, rib and plate steel all list the same P3.Steel materials. The bottom and top bar
    ''' sizes use design section 0, while the vertical bar size uses design section nDesignSection.
    ''' </summary>
    Public Sub updateComboboxes(ByRef P3 As Project3D_Deep)

        'Update Concrete
        UpdateMaterialList(CBX_ConcMat, P3.Concrete)
        UpdateMaterialList(CBX_RebarMat, P3.RebarSteel)
        UpdateMaterialList(CBX_latticeMat, P3.Steel)
        UpdateMaterialList(CBX_ribMat, P3.Steel)
        UpdateMaterialList(CBX_plateSteelMat, P3.Steel)
        UpdateMaterialList(CBX_MatTimber, P3.Timber)

        Dim nDecimal As Integer = 0

        'Update RebarSize
        UploadARebarCBX(CBX_Rbot, Rebars, Project3D.DesignSections(0).SizeStandard, nDecimal)
        UploadARebarCBX(CBX_Rtop, Rebars, Project3D.DesignSections(0).SizeStandard, nDecimal)
        UploadARebarCBX(CBX_Rv, Rebars, Project3D.DesignSections(nDesignSection).SizeStandard, nDecimal)

    End Sub

    ''' <summary>
    ''' LBL_I4 is set twice, and the per-length text set later is what remains.
    ''' </summary>
    Private Sub UpdateMyUnits(ByVal MyI As MODprojectInfo.ProjectInformation)

        Dim unitD As String = MyI.UnitD
        Dim unitI1 As String = MyI.UnitI
        Dim unitSxx As String = MyI.UnitSxx
        Dim unitA As String = MyI.UnitA
        Dim unitfy As String = MyI.UnitFy
        Dim unitE As String = MyI.UnitE

        LAB_L1.Text = MyI.UnitL
        LAB_L2.Text = MyI.UnitL
        LAB_L3.Text = MyI.UnitL

        LAB_DX1.Text = MyI.UnitD
        LAB_I1.Text = unitI1
        LAB_I2.Text = unitI1
        LBL_I1.Text = unitI1
        LBL_I2.Text = unitI1
        LBL_I4.Text = unitI1

        LAB_SX1.Text = unitSxx
        LAB_SX2.Text = unitSxx
        LAB_SX3.Text = unitSxx
        LAB_SX4.Text = unitSxx

        LAB_A1.Text = unitA
        LAB_A2.Text = unitA
        LAB_A3.Text = unitA
        LAB_A6.Text = unitA

        LAB_D1.Text = unitD
        LAB_D2.Text = unitD
        LAB_D3.Text = unitD
        LAB_D4.Text = unitD
        LAB_D5.Text = unitD
        LAB_D6.Text = unitD
        LAB_D7.Text = unitD
        LAB_D8.Text = unitD
        LBL_dx1.Text = unitD
        LBL_dx2.Text = unitD
        LBL_dx3.Text = unitD
        LBL_dx4.Text = unitD
        LBL_dx5.Text = unitD
        LBL_dx6.Text = unitD
        LBL_dx7.Text = unitD
        LBL_dx8.Text = unitD
        LBL_dx9.Text = unitD
        LBL_dx10.Text = unitD
        LBL_dx11.Text = unitD
        LBL_dx12.Text = unitD
        LBL_dx13.Text = unitD
        LBL_dx14.Text = unitD
        LBL_dx15.Text = unitD
        LBL_dx16.Text = unitD
        LBL_dx18.Text = unitD
        LBL_dx20.Text = unitD

        LBL_dx19.Text = MyI.UnitD

        LBL_A7.Text = MyI.UnitD & "^2 /" & MyI.UnitL
        LBL_I4.Text = MyI.UnitD & "^4 /" & MyI.UnitL

        LBL_E1.Text = unitE
        LBL_EA.Text = MyI.UnitF & "/" & MyI.UnitL
        LBL_EI.Text = MyI.UnitF & " " & unitA & "/" & MyI.UnitL
        LBL_EA1.Text = MyI.UnitF & "/" & MyI.UnitL
        LBL_EI1.Text = MyI.UnitF & " " & unitA & "/" & MyI.UnitL

    End Sub

    ''' <summary>
    ''' L is late-bound, so any control with an Items collection works. A failed Clear is ignored.
    ''' An empty array gives an upper bound of -1, so nothing is added. A missing array makes
    ''' GetUpperBound throw, which is caught and leaves the list empty.
    ''' </summary>
    Friend Sub UpdateMaterialList(ByRef L As Object, ByRef M() As StructuralMaterial)
        Dim i As Integer, numberOfmateriales As Integer

        Try
            L.Items.Clear()
        Catch ex As Exception
        End Try

        Try
            numberOfmateriales = M.GetUpperBound(0)
            For i = 0 To numberOfmateriales
                L.Items.add(M(i).Name)
            Next

            If L.items.count > 0 Then
                'setting the selection of the combo to the first position
                L.selectedindex = 0
            End If
        Catch ex As Exception

            Exit Try

        End Try
    End Sub

    ''' <summary>
    ''' An is3bar value of 0 reads the 3-bar file, and any other value reads the 4-bar file.
    ''' ParentDirectory has to end with a path separator for the concatenation to give a valid path.
    ''' </summary>
    Public Sub updateLatticeGirderList(ByRef target As Object, ByRef is3bar As Integer)
        Dim firstline As Boolean = True
        Dim values As String()
        Dim fname As String

        If is3bar = 0 Then
            fname = ParentDirectory & "TXTdata\latticeGirders\3bar.txt"
        Else
            fname = ParentDirectory & "TXTdata\latticeGirders\4bar.txt"
        End If


        Try
            target.Items.Clear()
        Catch ex As Exception
        End Try

        Try
            Using objReader As New StreamReader(fname)

            Do Until objReader.EndOfStream
                ' On the first pass the first line is read and discarded, and the second line is
                ' used. Every line after that adds its first space- or tab-separated token.
                If firstline Then
                    values = objReader.ReadLine.Split(New String() {" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
                    values = objReader.ReadLine.Split(New String() {" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
                    firstline = False
                Else
                    values = objReader.ReadLine.Split(New String() {" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
                End If

                ' A blank line leaves values empty, so values(0) throws. The Catch then stops the
                ' loading and keeps the items added so far.
                target.Items.add(values(0))

            Loop
            End Using
        Catch ex As Exception
            Exit Try
        End Try

    End Sub


    ''' <summary>
    ''' Handles four comboboxes. After setup, each change writes the form into the selected working
    ''' section, recalculates its properties and redraws.
    ''' </summary>
    Private Sub cbxchanges(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CBX_ConcMat.SelectedIndexChanged, CBX_RebarMat.SelectedIndexChanged, CBX_Rbot.SelectedIndexChanged, CBX_Rtop.SelectedIndexChanged
        If RunAfterInitialization Then
            loadFormToSection()
            liningstemp(LST.SelectedIndex).CalculatePropertieS()
            updateGraphics()
        End If
    End Sub

End Class
