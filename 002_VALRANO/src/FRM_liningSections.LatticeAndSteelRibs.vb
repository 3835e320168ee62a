' Lets the user edit the lattice girder and steel rib parts of a lining section. Event handlers
' refill lists and property boxes from text files and steel section databases, and paired load
' routines copy values between the controls and the selected entry of liningstemp. A change in a
' type combo cascades: the item list is refilled and its first entry selected, and that entry's
' handler fills the fields. When LoadLatticeSection or LoadRibSection is set, the handler also
' writes the fields back into the section before recalculating and redrawing. Material buttons
' open FRM_StructuralMaterials and refresh the matching material list afterwards.
Partial Class FRM_liningSections
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The four edit buttons share this handler and are told apart by their Tag: 0 rebar, 1
    ''' concrete, 2 lattice steel, 3 rib steel. Each opens the material editor with the current
    ''' combo index and a category code (2 rebar, 1 concrete, 0 steel), and the list is reloaded
    ''' only if the editor reports GetVals.
    ''' </summary>
    Private Sub BTN_CONC_Edit_Click(sender As System.Object, e As System.EventArgs) Handles BTN_CONC_Edit.Click, BTN_REBARSTEEL_EDIT.Click, BTN_lattice_EDIT.Click, BTN_RibSTEEL_EDIT.Click

        Dim x As Integer
        Dim MatID As Integer
        Dim GetVals As Boolean
        ' The Tag must convert to 0 to 3; any other value matches no case, leaves GetVals False
        ' and changes nothing.
        x = CType(sender.tag, Integer)
        Select Case x
            Case 0
                MatID = CBX_RebarMat.SelectedIndex
                Dim GetReinforcmentMaterial =
           New FRM_StructuralMaterials(MatID, 2, False, True)
                GetVals = GetReinforcmentMaterial.GetVals

            Case 1
                x = 1 : MatID = CBX_ConcMat.SelectedIndex
                Dim GetConcreteMaterial =
               New FRM_StructuralMaterials(MatID, x, False, True)
                GetVals = GetConcreteMaterial.GetVals
            Case 2
                MatID = CBX_latticeMat.SelectedIndex
                Dim latticeMAterial =
                    New FRM_StructuralMaterials(MatID, 0, False, True)
                GetVals = latticeMAterial.GetVals
            Case 3
                MatID = CBX_ribMat.SelectedIndex
                Dim ribmaterial =
                      New FRM_StructuralMaterials(MatID, 0, False, True)
                GetVals = ribmaterial.GetVals
        End Select
        If GetVals Then
            Select Case x
                ' The old index is clamped to the new upper bound because the editor may have
                ' removed entries; for example index 4 with three materials left becomes 2. With
                ' no prior selection it stays -1 and the combo is left empty.
                Case 0 : UpdateMaterialList(CBX_RebarMat, Project3D.RebarSteel)
                    MatID = Math.Min(MatID, Project3D.RebarSteel.GetUpperBound(0))
                    CBX_RebarMat.SelectedIndex = MatID
                Case 1 : UpdateMaterialList(CBX_ConcMat, Project3D.Concrete)
                    MatID = Math.Min(MatID, Project3D.Concrete.GetUpperBound(0))
                    CBX_ConcMat.SelectedIndex = MatID
                ' Lattice and rib both draw from Project3D.Steel, so editing steel through either
                ' button refreshes only the combo whose button was pressed.
                Case 2 : UpdateMaterialList(CBX_latticeMat, Project3D.Steel)
                    MatID = Math.Min(MatID, Project3D.Steel.GetUpperBound(0))
                    CBX_latticeMat.SelectedIndex = MatID
                Case 3 : UpdateMaterialList(CBX_ribMat, Project3D.Steel)
                    MatID = Math.Min(MatID, Project3D.Steel.GetUpperBound(0))
                    CBX_ribMat.SelectedIndex = MatID
            End Select
        End If
    End Sub

    Private Sub CBX_latticeType_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles CBX_latticeType.SelectedIndexChanged
        updateLatticeGirderList(CBX_latticeDatabase, CBX_latticeType.SelectedIndex)
        ' Index 0 is the three-bar girder, which shows the triangular picture and the d2 bar. Any
        ' other type shows the rectangular picture, hides d2 and relabels the d3 box as "d2".
        If CBX_latticeType.SelectedIndex = 0 Then
            PCB_laticeTr.Visible = True
            PCB_laticeRec.Visible = False
            LBL_latticed2.Visible = True
            CBX_latticeD2.Visible = True
            LBL_latticeD3.Text = "d3"
        Else
            PCB_laticeTr.Visible = False
            PCB_laticeRec.Visible = True
            LBL_latticed2.Visible = False
            CBX_latticeD2.Visible = False
            LBL_latticeD3.Text = "d2"
        End If
        ' Selecting the first girder of the refilled list lets the database handler fill the
        ' property boxes when the index changes.
        CBX_latticeDatabase.SelectedIndex = 0
    End Sub

    Private Sub CBX_latticeDatabase_SelectedIndexChanged(sender As System.Object, e As System.EventArgs) Handles CBX_latticeDatabase.SelectedIndexChanged
        ' The fields are filled from the girder file first, so the optional copy into the section
        ' picks up the new row rather than the old values.
        loadDataLatticeInForm(CBX_latticeDatabase.SelectedItem)
        If LoadLatticeSection = True Then
            loadformToSectionLattice(liningstemp(LST.SelectedIndex))
        End If
        ' Recalculation and redraw run even when LoadLatticeSection is False, using whatever the
        ' section already holds.
        liningstemp(LST.SelectedIndex).CalculatePropertieS()
        updateGraphics()
    End Sub


    ''' <summary>
    ''' Any read or parse failure ends the routine silently, including a missing file or a matching
    ''' row with too few columns. If no row matches, the boxes keep their previous text.
    ''' </summary>
    Public Sub loadDataLatticeInForm(ByRef latticeSection As String)
        Dim filecompleteName As String
        If CBX_latticeType.SelectedIndex = 0 Then
            filecompleteName = ParentDirectory & "TXTdata\latticeGirders\3bar.txt"
        Else
            filecompleteName = ParentDirectory & "TXTdata\latticeGirders\4bar.txt"
        End If
        Try
            Using Read As New System.IO.StreamReader(filecompleteName)
            Dim line As String
            Dim line_item() As String
            line = Read.ReadLine
            line_item = line.Split(New String() {" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
            ' The first line is skipped as the header, as the girder list does. Each later line is
            ' split on spaces and tabs, and column 0 holds the girder name.
            Do Until Read.EndOfStream = True
                line = Read.ReadLine
                line_item = line.Split(New String() {" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
                If line_item(0) = latticeSection Then
                    ' The two file layouts differ. In the three-bar file columns 3, 4 and 5 give
                    ' d2, d1 and d3, columns 6 and 7 give H and B, and columns 9 and 10 give Ixx
                    ' and Iyy. In the four-bar file column 3 is d3, column 4 fills both d2 and d1,
                    ' columns 5 and 6 give H and B, and columns 7 and 8 give Ixx and Iyy.
                    If CBX_latticeType.SelectedIndex = 0 Then
                        TXT_LatticeD3.Text = line_item(5)
                        CBX_latticeD2.Text = line_item(3)
                        CBX_latticeD1.Text = line_item(4)
                        TXT_latticeB.Text = line_item(7)
                        TXT_latticeH.Text = line_item(6)
                        TXT_latticeIxx.Text = line_item(9)
                        TXT_latticeIyy.Text = line_item(10)
                    Else
                        TXT_LatticeD3.Text = line_item(3)
                        CBX_latticeD2.Text = line_item(4)
                        CBX_latticeD1.Text = line_item(4)
                        TXT_latticeB.Text = line_item(6)
                        TXT_latticeH.Text = line_item(5)
                        TXT_latticeIxx.Text = line_item(7)
                        TXT_latticeIyy.Text = line_item(8)
                    End If
                    Exit Do
                End If
            Loop
            End Using
        Catch ex As Exception
            Exit Sub
        End Try
    End Sub

    Public Sub loadSectiontoFormLattice(ByRef liningsectionew As reinforcedConcreteLining)
        ' The type is set first because changing it refills the database list and may refill the
        ' boxes. The stored values written below then replace those defaults.
        CBX_latticeType.SelectedIndex = liningsectionew.LatticeBeam.type
        CBX_latticeDatabase.Text = liningsectionew.LatticeBeam.name
        TXT_latticeYc.Text = liningsectionew.LatticeBeam.yc
        TXT_latticeS.Text = liningsectionew.LatticeBeam.S
        TXT_LatticeTheta.Text = liningsectionew.LatticeBeam.theta
        TXT_LatticeD3.Text = liningsectionew.LatticeBeam.d3
        CBX_latticeD2.Text = liningsectionew.LatticeBeam.d2.Name
        CBX_latticeD1.Text = liningsectionew.LatticeBeam.d1.Name
        TXT_latticeB.Text = liningsectionew.LatticeBeam.B
        TXT_latticeH.Text = liningsectionew.LatticeBeam.H
        TXT_latticeIxx.Text = liningsectionew.LatticeBeam.Ixx
        TXT_latticeIyy.Text = liningsectionew.LatticeBeam.Iyy
        CBX_latticeMat.SelectedIndex = liningsectionew.steellatticeid
    End Sub

    Public Sub loadformToSectionLattice(ByRef liningsectionew As reinforcedConcreteLining)

        ' CDbl throws if any box holds text that is not a number, so the section can be left
        ' partly updated.
        liningsectionew.LatticeBeam.type = CBX_latticeType.SelectedIndex
        liningsectionew.LatticeBeam.name = CBX_latticeDatabase.Text
        liningsectionew.LatticeBeam.theta = CDbl(TXT_LatticeTheta.Text)
        liningsectionew.LatticeBeam.S = CDbl(TXT_latticeS.Text)
        liningsectionew.LatticeBeam.yc = CDbl(TXT_latticeYc.Text)
        liningsectionew.LatticeBeam.d3 = CDbl(TXT_LatticeD3.Text)
        ' Bar sizes are stored as rebar entries looked up by name in Rebars, not as the numbers
        ' shown in the combos.
        liningsectionew.LatticeBeam.d2 = RebarFrom(Rebars, CBX_latticeD2.Text)
        liningsectionew.LatticeBeam.d1 = RebarFrom(Rebars, CBX_latticeD1.Text)
        liningsectionew.LatticeBeam.B = CDbl(TXT_latticeB.Text)
        liningsectionew.LatticeBeam.H = CDbl(TXT_latticeH.Text)
        liningsectionew.LatticeBeam.Ixx = CDbl(TXT_latticeIxx.Text)
        liningsectionew.LatticeBeam.Iyy = CDbl(TXT_latticeIyy.Text)
        ' A material index is stored only when one is selected, so an empty combo never writes -1
        ' into the section.
        If CBX_latticeMat.SelectedIndex > -1 Then liningsectionew.steellatticeid = CBX_latticeMat.SelectedIndex

    End Sub

    Public Sub loadSectiontoFormRib(ByRef liningsectionew As reinforcedConcreteLining)
        ' Make sure that the right angle of the beam
        ' is loaded when the beam is modified
        TXT_AngleRib.Text = liningsectionew.rib.BM.Rotation
        TXT_ribYc.Text = liningsectionew.rib.x
        TXT_RibS.Text = liningsectionew.Srib
        CBX_SteelSection.Text = liningsectionew.rib.BM.DES
        ' calculateStyp is called on the section itself, so loading it into the form can also
        ' change its derived data.
        liningsectionew.calculateStyp()
        CBX_ribMat.SelectedIndex = liningsectionew.steelribid

    End Sub

    Public Sub loadformToSectionRib(ByRef liningsectionew As reinforcedConcreteLining)
        ' Make sure the right angle of the beam is stored
        ' again in the beam database
        readsteelBeamFromData(CBX_SteelSection.Text, liningsectionew.rib.BM)
        liningsectionew.rib.BM.Rotation = CDbl(TXT_AngleRib.Text)
        liningsectionew.rib.x = CDbl(TXT_ribYc.Text)
        liningsectionew.Srib = CDbl(TXT_RibS.Text)
        If CBX_ribMat.SelectedIndex > -1 Then liningsectionew.steelribid = CBX_ribMat.SelectedIndex

    End Sub

    Public Sub loadformToSectionSteelRibClassLining(ByRef liningsectionew As steelRibClassLining)
        ' Make sure the right angle of the beam is stored
        ' again in the beam database
        readsteelBeamFromData(CBX_SteelSection.Text, liningsectionew.rib.BM)
        liningsectionew.rib.BM.Rotation = CDbl(TXT_AngleRib.Text)
        liningsectionew.rib.x = CDbl(TXT_ribYc.Text)
        liningsectionew.Srib = CDbl(TXT_RibS.Text)
        liningsectionew.HasLagging = CHK_UseLagging.Checked
        liningsectionew.LagPosition = CBX_LagPos.SelectedIndex
        liningsectionew.lag.Thick = CDbl(TXT_Tlagging.Text)
        liningsectionew.lag.TimberMat_Index = CBX_MatTimber.SelectedIndex
        ' TimberMat_Index must be stored before SetProperties, which reads the Project3D.Timber
        ' entry at that index.
        liningsectionew.lag.SetProperties(Project3D.GeneralInfo, Project3D.Timber(liningsectionew.lag.TimberMat_Index))
        liningsectionew.Lub = CDbl(TXT_Lub.Text)
        liningsectionew.Lux = CDbl(TXT_Lux.Text)
        liningsectionew.Luy = CDbl(TXT_Luy.Text)
        liningsectionew.UnbracedLengthType = CBX_LengthRib.SelectedIndex

    End Sub

    ''' <summary>
    ''' The section handler acts only when an item is selected. It loads the beam into a fresh
    ''' SteelBeam, shows its properties, and when LoadRibSection is set writes the form into the
    ''' current lining: type 0 through the concrete lining loader and type 5 through the steel rib
    ''' class loader. It then recalculates and redraws both views.
    ''' </summary>
    Private Sub CBX_SteelSection_SelectedIndexChanged(sender As System.Object, e As System.EventArgs)

        Dim newsection As String = " "
        Dim sectiontype As Integer
        Dim CurrentLiningData As Integer = LST.SelectedIndex
        ' This holds the combo's selected index, not a beam type; -1 means nothing is selected.
        Dim BMtype As Integer = CInt(sender.SelectedIndex)
        Dim MyBM As SteelBeam = Nothing
        sectiontype = 1
        If BMtype >= 0 Then newsection = sender.Text
        If BMtype >= 0 Then
            readsteelBeamFromData(newsection, MyBM)
            UpdateRibProperties(MyBM)
            CBX_SteelSection.Text = sender.text
            If LoadRibSection Then
                If liningstemp(LST.SelectedIndex).type = 0 Then
                    loadformToSectionRib(liningstemp(LST.SelectedIndex))
                ElseIf liningstemp(LST.SelectedIndex).type = 5 Then
                    loadformToSectionSteelRibClassLining(liningstemp(LST.SelectedIndex))
                End If
            End If

            liningstemp(LST.SelectedIndex).CalculatePropertieS()
            updateGraphics()
            updateGraphicsRib()
        End If
    End Sub


    Public Sub readsteelBeamFromData(ByRef MyDes As String, ByRef MyBM As SteelBeam)
        ' Indexes 0 and 3 read the same metric member database and differ only in the Type stored
        ' on the beam. Index 1 leaves MyBM untouched, and an index of -1 matches no branch.
        If CBX_BEAM_TYPE.SelectedIndex = 0 Then

            GetSteelBeamFromDataBaseNew(MyDes, MyBM, ReadMetricSteelMemberDatabase, Project3D.GeneralInfo.UnitSystem, True)
            MyBM.Type = 0


        ElseIf CBX_BEAM_TYPE.SelectedIndex = 3 Then

            GetSteelBeamFromDataBaseNew(MyDes, MyBM, ReadMetricSteelMemberDatabase, Project3D.GeneralInfo.UnitSystem, True)
            MyBM.Type = 3
        ElseIf CBX_BEAM_TYPE.SelectedIndex = 1 Then
            Exit Sub

        ElseIf CBX_BEAM_TYPE.SelectedIndex = 2 Then
            Dim tempsection As SteelBeam
            ' E and Fy are copied into the temporary beam before the HSS lookup, so a found
            ' section keeps the current material values once it replaces MyBM.
            tempsection.E = MyBM.E
            tempsection.Fy = MyBM.Fy
            Dim found As Boolean = HSS_Beam_FromDataBase(MyDes, tempsection, Project3D.DesignSections(nDesignSection).SizeStandard, Project3D.GeneralInfo.UnitSystem)
            If found Then
                MyBM = tempsection
                MyBM.Section = MyDes
                MyBM.DES = MyDes
            End If
            ' Type 2 is set even when the lookup fails, leaving the previous geometry tagged as
            ' HSS.
            MyBM.Type = 2
        End If


    End Sub

    ''' <summary>
    ''' Properties are written straight into the text boxes with implicit numeric-to-string
    ''' conversion; the caller's beam is passed by value and not changed.
    ''' </summary>
    Private Sub UpdateRibProperties(ByVal MyBM As SteelBeam)
        Dim newsection As String = " "

        TXT_Asp.Text = MyBM.A
        TXT_Bfsp.Text = MyBM.bf
        TXT_CwSP.Text = MyBM.Cw
        TXT_Dsp.Text = MyBM.D
        TXT_tfSP.Text = MyBM.tf
        TXT_TwSP.Text = MyBM.tw
        TXT_SxxSP.Text = MyBM.Sxx
        TXT_SyySP.Text = MyBM.Syy
        TXT_IxxSP.Text = MyBM.Ixx
        TXT_IyySP.Text = MyBM.Iyy
        TXT_kSP.Text = MyBM.k
        TXT_ZxxSP.Text = MyBM.Zxx
        TXT_ZyySP.Text = MyBM.Zyy
        TXT_JSP.Text = MyBM.J
        TXT_WSP.Text = MyBM.W
        TXT_rXSP.Text = MyBM.rX
        TXT_rYSP.Text = MyBM.rY
        TXT_rTSP.Text = MyBM.rT

    End Sub


    Private Sub CBX_BEAM_TYPE_SelectedIndexChanged(sender As System.Object, e As System.EventArgs)
        Dim BMtype As Integer = 0

        ' Indexes 0 to 3 keep their own code; any other index, including -1, falls back to 0 and
        ' loads the W list.
        Select Case CBX_BEAM_TYPE.SelectedIndex
            Case 0
                BMtype = 0
            Case 1
                BMtype = 1
            Case 2
                BMtype = 2
            Case 3
                BMtype = 3
        End Select

        UpdateSteelMemberCBX(BMtype)
        ' Selecting the first entry expects the refilled list to be non-empty and lets the section
        ' handler load that entry.
        CBX_SteelSection.SelectedIndex = 0

    End Sub

    Private Sub UpdateBeamTypeSelect(ByRef WS1 As WaleSection)
        ' Only types 0, 3 and 2 are synchronised; a pipe beam of type 1 leaves the combo as it is.
        Select Case WS1.BM.Type
            Case 0
                If CBX_BEAM_TYPE.SelectedIndex <> 0 Then
                    CBX_BEAM_TYPE.SelectedIndex = 0
                End If
            Case 3
                If CBX_BEAM_TYPE.SelectedIndex <> 3 Then
                    CBX_BEAM_TYPE.SelectedIndex = 3
                End If
            Case 2
                If CBX_BEAM_TYPE.SelectedIndex <> 2 Then
                    CBX_BEAM_TYPE.SelectedIndex = 2
                End If
        End Select
    End Sub

    Private Sub UpdateSteelMemberCBX(ByRef BMtype As Integer)
        Select Case BMtype
            Case 0 'W
                UpdateBeamListFromDataBase(CBX_SteelSection, Project3D.DesignSections(nDesignSection).SizeStandard, ReadMetricSteelMemberDatabase, False, False, ReadCanadianSteelMemberDatabase)
            Case 1 'HP pipes
                ' Only the pipe branch clears the combo here; the other branches leave filling the
                ' list to the routines they call.
                CBX_SteelSection.Items.Clear()
                UpdatePipeListFromDB("~", CBX_SteelSection, Project3D.DesignSections(nDesignSection).SizeStandard)
            Case 3 'L Metric size
                ' This differs from the W case only in the first Boolean passed to the list
                ' builder.
                UpdateBeamListFromDataBase(CBX_SteelSection, Project3D.DesignSections(nDesignSection).SizeStandard, ReadMetricSteelMemberDatabase, True, False, ReadCanadianSteelMemberDatabase)
            Case 2 'HSS
                UpdateHSSsecitonListFromDB(CBX_SteelSection, Project3D.GeneralInfo.UnitSystem, Project3D.DesignSections(nDesignSection).SizeStandard)
        End Select
    End Sub

    ''' <summary>
    ''' The section is late bound, so it only needs members named heq, Aeq, Ieq and Eeq. Lengths are
    ''' scaled by ConvDX to the power of their dimension; with ConvDX 1000, heq 0.25 shows as 250,
    ''' Aeq 0.25 as 250000 and Ieq 0.25 as 250000000000.
    ''' </summary>
    Public Sub LoadusersectionToForm(ByRef section As Object)
        TXT_user_Th.Text = section.heq / Project3D.GeneralInfo.ConvDX
        TXT_user_A.Text = section.Aeq / (Project3D.GeneralInfo.ConvDX ^ 2)
        TXT_user_I.Text = section.Ieq / (Project3D.GeneralInfo.ConvDX ^ 4)
        TXT_user_E.Text = section.Eeq
        ' The raw value written just above is always overwritten here. For unit system 1 or
        ' millimetre display, Eeq is multiplied by ConvDX squared; otherwise it is divided by
        ' ConvE.
        If Project3D.GeneralInfo.UnitSystem = 1 Or Project3D.GeneralInfo.UnitD = Project3D.GeneralInfo.UnitMM Then TXT_user_E.Text = section.Eeq * Project3D.GeneralInfo.ConvDX ^ 2 Else TXT_user_E.Text = section.Eeq / Project3D.GeneralInfo.ConvE
    End Sub

End Class
