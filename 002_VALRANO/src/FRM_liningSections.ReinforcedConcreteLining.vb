' Copies a reinforced concrete lining section between its late-bound object and the form's
' controls, and switches a section among lining variants. Three flags (hasLatticebeam, hasrib,
' HasSprayin) map to gallery items 0 to 4: none, lattice, lattice with spray-in, rib, and rib with
' spray-in. LoadReinConcreteToForm reads the flags to pick the gallery item and fills the lattice
' or rib editors and the two-layer mesh fields. loadformtosectionReinforced does the reverse and
' then calls calculateStyp. The Change methods set the flags to match one gallery item, replacing
' the section when its type is not 0.
Imports VALRANO.MOD_concrete
Imports VALRANO.MOD_ConcreteSections

Partial Class FRM_liningSections
    Inherits System.Windows.Forms.Form

    Private WithEvents CBX_ConcMat As Elegant.Ui.ComboBox
    Private WithEvents CBX_RebarMat As Elegant.Ui.ComboBox
    Private WithEvents TXT_wc As Elegant.Ui.TextBox
    Private WithEvents TXT_Ws As Elegant.Ui.TextBox
    Private WithEvents CBX_latticeMat As Elegant.Ui.ComboBox
    Private WithEvents CBX_latticeType As Elegant.Ui.ComboBox
    Private WithEvents CBX_ribMat As Elegant.Ui.ComboBox

    ''' <summary>
    ''' Members of section are resolved at run time, so a missing member fails only when it is
    ''' reached. Lattice is tested before rib, so a section with both flags set shows as a lattice
    ''' item.
    ''' </summary>
    Public Sub LoadReinConcreteToForm(ByRef section As Object)
        TXT_wc.Text = section.Wc
        If section.hasLatticebeam Then
            CBX_latticeType.SelectedIndex = section.LatticeBeam.type
            CBX_latticeMat.SelectedIndex = section.LatticeBeam.MatId
            loadSectiontoFormLattice(section)
            If section.HasSprayin Then
                GAL_Linings.SelectedItem = GAL_Linings.Items(2)
                TXT_Ws.Text = section.Ws
            Else
                GAL_Linings.SelectedItem = GAL_Linings.Items(1)
            End If
        ElseIf section.hasrib Then
            CBX_BEAM_TYPE.SelectedIndex = section.rib.BM.type
            CBX_ribMat.SelectedIndex = section.steelribid
            loadSectiontoFormRib(section)
            If section.HasSprayin Then
                GAL_Linings.SelectedItem = GAL_Linings.Items(4)
                TXT_Ws.Text = section.Ws
            Else
                GAL_Linings.SelectedItem = GAL_Linings.Items(3)
            End If
        Else
            GAL_Linings.SelectedItem = GAL_Linings.Items(0)
        End If
        ' getWireMesh is read with index 0 as the top layer and index 1 as the bottom, the order
        ' in which loadformtosectionReinforced adds them.
        If section.conventional2layer Then
            Dim g As Object = section.getWireMesh
            CBX_Rbot.Text = g(1).R.Name
            CBX_Rtop.Text = g(0).R.Name
            TXT_Sbot.Text = g(1).Space
            TXT_Stop.Text = g(0).Space
            TXT_AsBot.Text = g(1).R.Ast
            TXT_AsTop.Text = g(0).R.Ast
            TXT_Cbot.Text = g(1).C
            TXT_Ctop.Text = g(0).C
        End If
        ' An id at or beyond the list count falls back to item 0; a negative id is not caught by
        ' this test.
        If section.concId < CBX_ConcMat.Items.Count Then
            CBX_ConcMat.SelectedIndex = section.concId
        Else
            CBX_ConcMat.SelectedIndex = 0
        End If
        If section.steelrebarId < CBX_RebarMat.Items.Count Then
            CBX_RebarMat.SelectedIndex = section.steelrebarId
        Else
            CBX_RebarMat.SelectedIndex = 0
        End If
    End Sub

    ''' <summary>
    ''' The gallery tooltip is captured first and decides the variant below. Wc is written before
    ''' the CDbl conversions, so empty or non-numeric cover, area or spacing text throws after Wc
    ''' has already changed.
    ''' </summary>
    Public Sub loadformtosectionReinforced(ByRef section As Object)
        Dim a As String = GAL_Linings.SelectedItem.TooltipText.ToString()
        section.Wc = TXT_wc.Text
        section.conventional2layer = True
        Dim b As New ReinforcementSet
        b.R = RebarFrom(Rebars, CBX_Rbot.Text)
        b.C = CDbl(TXT_Cbot.Text)
        b.Ast = CDbl(TXT_AsBot.Text)
        b.Space = CDbl(TXT_Sbot.Text)
        Dim c As New ReinforcementSet
        c.R = RebarFrom(Rebars, CBX_Rtop.Text)
        c.C = CDbl(TXT_Ctop.Text)
        c.Ast = CDbl(TXT_AsTop.Text)
        c.Space = CDbl(TXT_Stop.Text)
        ' Top goes in first so it becomes index 0, matching how LoadReinConcreteToForm reads the
        ' mesh back.
        Dim d As New List(Of ReinforcementSet)
        d.Add(c)
        d.Add(b)
        section.addReinrforcement(d)
        ' The variant is matched by tooltip text, not by index. If two items share a tooltip, the
        ' earlier branch wins. If none match, the flags keep their old values.
        If a = GAL_Linings.Items(0).TooltipText.ToString() Then
            section.hasLatticebeam = False
            section.hasrib = False
            section.HasSprayin = False
        ElseIf a = GAL_Linings.Items(1).TooltipText.ToString() Then
            section.hasLatticebeam = True
            section.hasrib = False
            section.HasSprayin = False
            loadformToSectionLattice(section)
        ElseIf a = GAL_Linings.Items(2).TooltipText.ToString() Then
            section.hasLatticebeam = True
            section.hasrib = False
            section.HasSprayin = True
            section.Ws = TXT_Ws.Text
            loadformToSectionLattice(section)
        ElseIf a = GAL_Linings.Items(3).TooltipText.ToString() Then
            section.hasLatticebeam = False
            section.hasrib = True
            section.HasSprayin = False
            loadformToSectionRib(section)
        ElseIf a = GAL_Linings.Items(4).TooltipText.ToString() Then
            section.hasLatticebeam = False
            section.hasrib = True
            section.HasSprayin = True
            section.Ws = TXT_Ws.Text
            loadformToSectionRib(section)
        End If
        section.concId = CBX_ConcMat.SelectedIndex
        section.steelrebarId = CBX_RebarMat.SelectedIndex
        ' All four material ids are stored whatever the variant, so the lattice and rib ids
        ' persist even when unused.
        section.steellatticeid = CBX_latticeMat.SelectedIndex
        section.steelribid = CBX_ribMat.SelectedIndex
        ' Runs last, after the flags, mesh and material ids are in place.
        section.calculateStyp()
    End Sub

    ''' <summary>
    ''' When type is 0 only the flags change and the existing data is kept. Otherwise the section is
    ''' replaced by a new reinforcedConcreteLining that carries over only the name, dropping all
    ''' other data. ByRef lets the caller see the replacement.
    ''' </summary>
    Public Sub ChangeReinforceLining(ByRef liningsec As Object)
        If liningsec.type = 0 Then
            liningsec.hasrib = False
            liningsec.hasLatticebeam = False
            liningsec.HasSprayin = False
        Else
            liningsec = New reinforcedConcreteLining(CStr(liningsec.name))
            liningsec.hasrib = False
            liningsec.hasLatticebeam = False
            liningsec.HasSprayin = False
        End If
    End Sub

    ''' <summary>
    ''' Same pattern, giving the lattice-only variant shown as gallery item 1.
    ''' </summary>
    Public Sub ChangeLattice(ByRef liningsec As Object)
        If liningsec.type = 0 Then
            liningsec.hasrib = False
            liningsec.hasLatticebeam = True
            liningsec.HasSprayin = False
        Else
            liningsec = New reinforcedConcreteLining(CStr(liningsec.name))
            liningsec.hasrib = False
            liningsec.hasLatticebeam = True
            liningsec.HasSprayin = False
        End If
    End Sub

    ''' <summary>
    ''' Lattice with spray-in, gallery item 2.
    ''' </summary>
    Public Sub ChangeLatticeSpray(ByRef liningsec As Object)
        If liningsec.type = 0 Then
            liningsec.hasrib = False
            liningsec.hasLatticebeam = True
            liningsec.HasSprayin = True
        Else
            liningsec = New reinforcedConcreteLining(CStr(liningsec.name))
            liningsec.hasrib = False
            liningsec.hasLatticebeam = True
            liningsec.HasSprayin = True
        End If
    End Sub

    ''' <summary>
    ''' Rib without spray-in, gallery item 3.
    ''' </summary>
    Public Sub ChangeRib(ByRef liningsec As Object)
        If liningsec.type = 0 Then
            liningsec.hasrib = True
            liningsec.hasLatticebeam = False
            liningsec.HasSprayin = False
        Else
            liningsec = New reinforcedConcreteLining(CStr(liningsec.name))
            liningsec.hasrib = True
            liningsec.hasLatticebeam = False
            liningsec.HasSprayin = False
        End If
    End Sub

    ''' <summary>
    ''' Rib with spray-in, gallery item 4.
    ''' </summary>
    Public Sub ChangeRibspray(ByRef liningsec As Object)
        If liningsec.type = 0 Then
            liningsec.hasrib = True
            liningsec.hasLatticebeam = False
            liningsec.HasSprayin = True
        Else
            liningsec = New reinforcedConcreteLining(CStr(liningsec.name))
            liningsec.hasrib = True
            liningsec.hasLatticebeam = False
            liningsec.HasSprayin = True
        End If
    End Sub

    ''' <summary>
    ''' Only the type changes. The flags and the object itself are left untouched, so a later Change
    ''' call will see a type other than 0 and rebuild the section.
    ''' </summary>
    Public Sub ChangeSteelRib(ByRef liningsec As Object)
        liningsec.type = 5
    End Sub
End Class
