' Edits helical anchor definitions of the current 3D project in a modal dialog. The working
' constructor copies every project anchor into Htemp, lists the anchor names, and shows the form.
' Each list selection refills the controls from the matching Htemp entry through
' UpdateHelicalForm, which hands tieback fields to UpdateTBform, the plate grid to UpdateDGV and
' enable states to EnableItems. After the dialog closes, GetTiebackValues runs only if GetValues
' is True. Design-section bitmaps and links are then refreshed, and the form disposes itself.
Imports ZedGraph

Partial Public Class FRM_Helical
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Builds and localizes the controls, then registers them in the given XML document through
    ''' AddControlFormToXml. No anchors are loaded and no dialog is shown.
    ''' </summary>
    Public Sub New(ByRef xDoc As Xml.XmlDocument, ByRef node As Xml.XmlElement)
        Me.DGV_PlatesIsUpdating = False
        Me.GetValues = False

        InitializeComponent()
        InitFormLocale()
        Call MOD_Localization.AddControlFormToXml(Me, xDoc, node)
    End Sub
#Region "New Style: one form for different plate characteristics"
    ''' <summary>
    ''' Runs the whole editing session inside the constructor: it blocks in ShowDialog and disposes
    ''' the form before returning, so the caller gets back an instance that is already disposed.
    ''' </summary>
    Sub New(ByVal iHelix As Integer, ByVal nSectionCur1 As Integer)
        Dim i As Int32
        Me.DGV_PlatesIsUpdating = False
        Me.GetValues = False
        Call InitializeComponent()

        'Table will be copied in here
        Call InitFormLocale()
        With Project3D
            Dim nHmax As Integer = Project3D.HelicalAnchors.GetUpperBound(0)
            Me.nSectionCur = nSectionCur1
            ' The section index is replaced by its parent from GetMyDSparent, and ExamineAllLinks
            ' later receives that parent index.
            Me.nSectionCur = MOD_DesignSections.GetMyDSparent(Project3D.DesignSections, Me.nSectionCur)

            ' Htemp gets one slot per project anchor, so an upper bound of 2 gives slots 0 to 2.
            ' The slots hold Nothing until the loop fills them.
            ReDim Htemp(nHmax)
            Dim HCopier As New MOD_Helical.Helical_Anchor
            ' A failed Copy is swallowed: that slot keeps a partly filled anchor and later slots
            ' stay Nothing, so selecting one of them fails quietly in the selection handler.
            Try
                For i = 0 To nHmax
                    Htemp(i) = New MOD_Helical.Helical_Anchor
                    HCopier.Copy(Project3D.HelicalAnchors(i), Htemp(i))

                Next
            Catch ex As Exception

            End Try


            ' Unit captions are set once for the whole session because every anchor shares the
            ' project's unit system.
            Call UpdateMyUnits(Project3D.GeneralInfo)

            ' A negative index becomes 0. An index past the last list entry is not clamped, so
            ' callers must pass one below the anchor count.
            iHelix = Math.Max(0, iHelix)
            Panel_Plate_Single.Dock = DockStyle.Fill
            Try
                For i = 0 To nHmax
                    LST_Tiebacks.Items.Add(Project3D.HelicalAnchors(i).Name)
                Next
            Catch ex As Exception

            End Try


            ' Assigning SelectedIndex raises SelectedIndexChanged, which fills the form from
            ' Htemp. Both Htemp and the list must therefore be populated before this line.
            LST_Tiebacks.SelectedIndex = iHelix

            ' GetValues starts False in this constructor, so project data is written back only if
            ' it is set to True while the dialog is open.
            Me.ShowDialog()


            If Me.GetValues Then
                Call GetTiebackValues(Project3D)
                ' Bitmaps are rebuilt before ExamineAllLinks checks the links of the parent
                ' section.
                Call MOD_DesignSections.UpdateBitmapsNow(.DesignSections, True, 0)
                Call MOD_DesignSections.ExamineAllLinks(Me.nSectionCur, Project3D.DesignSections)
            End If
            Call Me.Dispose()
        End With
    End Sub

    Private Sub InitFormLocale()
        Call MOD_Localization.InitFormLocale(Me)
    End Sub

    ''' <summary>
    ''' Copies one anchor into the controls through implicit string conversions. iPlate picks which
    ''' plate feeds the single-plate fields; the selection handler passes nPlate.
    ''' </summary>
    Private Sub UpdateHelicalForm(ByRef H As MOD_Helical.Helical_Anchor, ByRef iPlate As Integer)

        Me.TXT_Name.Text = H.Name
        Me.TXT_MAN.Text = H.MAN
        Me.TXT_WEB.Text = H.WEB
        Me.TXT_TEL.Text = H.TEL

        Me.CBX_fy.Text = H.Fy
        Me.CBX_Fu.Text = H.Fu
        Me.TXT_Efree.Text = H.E
        Me.TXT_Dp.Text = H.Dp
        Me.TXT_Tp.Text = H.Tp
        Me.TXT_Apipe.Text = H.A
        Me.TXT_Ixx.Text = H.I
        Me.TXT_Sxx.Text = H.Sxx
        Me.TXT_Zxx.Text = H.Zxx
        Me.TXT_J.Text = H.J
        Me.TXT_rX.Text = H.r
        Me.TXT_Telastic.Text = H.Ty
        Me.TXT_Tplastic.Text = H.Tplastic
        Me.CHK_IsGrouted.Checked = H.ShaftIsGrouted
        Me.TXT_Dgrout.Text = H.ShaftGroutDiameter
        Me.TXT_Qshaft.Text = H.Qshaft
        Me.TXT_InitialOffset.Text = H.InitialOffset


        Me.TXT_Dhelix.Text = H.MyPlates.Item(iPlate).Dh
        Me.TXT_Th.Text = H.MyPlates.Item(iPlate).Th
        Me.TXT_Pitch.Text = H.MyPlates.Item(iPlate).Pitch
        Me.TXT_S.Text = H.MyPlates.Item(iPlate).S
        Me.TXT_Aeffect.Text = H.MyPlates.Item(iPlate).AhelixEffective
        Me.TXT_Qs.Text = H.MyPlates.Item(iPlate).Qs

        Me.TXT_Qut.Text = H.QuT
        Me.TXT_Nhelix.Text = H.Nhelix

        If H.UseTorqueRatingMethod Then
            Me.RB_Method_Torque.Checked = True
        Else
            Me.RB_Method_Resistance.Checked = True
        End If

        Me.TXT_TorqueRating.Text = H.TorqueRating
        Me.TXT_Kt.Text = H.kT


        ' Any nonzero IncludeShaftFriction ticks the box, but EnableItems tests for exactly -1. A
        ' stored 1 therefore shows as ticked while its friction groups stay disabled.
        Me.CHK_IncludeShaftFriction.Checked = (Not (H.IncludeShaftFriction = 0))
        Me.TXT_DFRC.Text = H.DFRC
        Me.TXT_DFRP.Text = H.DFRP

        Me.CHK_UseLimitSVE.Checked = H.UseLimitingEffectiveStress
        Me.TXT_SVElimit.Text = H.LimitSVE

        Me.TXT_Emod.Text = H.ElasticModification


        ' Tieback fields and the grid are filled before EnableItems, so its enable rules override
        ' the Enabled values set in UpdateTBform.
        Call UpdateTBform(H.MyTB)

        Call UpdateDGV(H)

        Me.CHK_UseDifferentPlates.Checked = H.UseDifferentPlates

        ' The plate table and the single-plate panel are always shown one at a time.
        Me.Panel_PlateTable.Visible = H.UseDifferentPlates
        If H.UseDifferentPlates Then
            Me.Panel_Plate_Single.Visible = False
        Else
            Me.Panel_Plate_Single.Visible = True
        End If

        Call Me.EnableItems(H)

    End Sub
    ''' <summary>
    ''' A2 shows the diameter unit squared and A1 the length unit squared; Label38 shows the
    ''' reciprocal of the force unit.
    ''' </summary>
    Private Sub UpdateMyUnits(ByVal MyI As MODprojectInfo.ProjectInformation)

        Me.LAB_Fc1.Text = MyI.UnitFy
        Me.LAB_Fc2.Text = MyI.UnitFy
        Me.LAB_D1.Text = MyI.UnitD
        Me.LAB_D2.Text = MyI.UnitD
        Me.LAB_D3.Text = MyI.UnitD
        Me.LAB_D4.Text = MyI.UnitD

        Me.LAB_L1.Text = MyI.UnitD
        Me.LAB_L4.Text = MyI.UnitL
        Me.LAB_L2.Text = MyI.UnitL


        Me.LAB_D5.Text = MyI.UnitD
        Me.LAB_D6.Text = MyI.UnitD
        Me.LAB_M1.Text = MyI.UnitM
        Me.LAB_M2.Text = MyI.UnitM

        Me.LAB_I1.Text = MyI.UnitI
        Me.LAB_I3.Text = MyI.UnitI
        Me.LAB_Sx1.Text = MyI.UnitSxx
        Me.LAB_Sx3.Text = MyI.UnitSxx
        Me.LAB_A2.Text = MyI.UnitD & "^2"
        Me.LAB_A1.Text = MyI.UnitL & "^2"

        Me.Label10.Text = MyI.UnitF
        Me.Label23.Text = MyI.UnitF
        Me.LAB_F1.Text = MyI.UnitF
        Me.LAB_F2.Text = MyI.UnitF
        Me.LAB_F11.Text = MyI.UnitF
        Me.LAB_Bond.Text = MyI.UnitQ
        Me.LAB_S2.Text = MyI.UnitS
        Me.LAB_S3.Text = MyI.UnitS

        Me.Label38.Text = "1/" & MyI.UnitF
        Me.Label41.Text = MyI.UnitM

    End Sub

    Private Sub UpdateTBform(ByVal MyT As MOD_Tiebacks.Tieback)
        Me.CHK_Pressure.Checked = MyT.IsPressured
        Me.TXT_Pressure.Text = MyT.Pressure

        Me.TXT_Allfactor.Text = MyT.AllSTR

        Me.BTN_FixColor.BackColor = MyT.FixColor
        Me.BTN_FreeColor.BackColor = MyT.StrandColor


        Me.TXT_FallGeo.Text = MyT.FallGEO
        Me.TXT_FmaxGeo.Text = MyT.FmaxGEO
        Me.TXT_FSgeotech.Text = MyT.FSgeo
        If MyT.UserGeoCap Then
            Me.CHK_UserGeoCap.Checked = True
            Me.TXT_FallGeo.Enabled = True
            Me.TXT_FmaxGeo.Enabled = True
        Else
            Me.CHK_UserGeoCap.Checked = False
            Me.TXT_FallGeo.Enabled = False
            Me.TXT_FmaxGeo.Enabled = False
        End If
        Me.TXT_Ca1.Text = MyT.aC1
        Me.TXT_Ca2.Text = MyT.aC2
        Me.TXT_Cdens.Text = MyT.Cmult
        Me.TXT_Clim1.Text = MyT.Clim1
        Me.TXT_Clim2.Text = MyT.Clim2
        ' The product is converted to Boolean, so any nonzero UseC_mult ticks the box (True gives
        ' -100, which reads as checked) and zero clears it.
        Me.CHK_Cdens.Checked = MyT.UseC_mult * 100


        Me.CHK_UseAdhesion.Checked = MyT.UseAdhesionFactors
        Me.CHK_UseWire.Checked = MyT.UseWire

    End Sub


    ''' <summary>
    ''' Applies the enable rules in order: the torque method disables the shaft group. In resistance
    ''' mode with friction flagged -1, soil bonds or pressure disable groups 9 and 10, and soil
    ''' bonds also lock the pressure inputs.
    ''' </summary>
    Private Sub EnableItems(ByRef H As MOD_Helical.Helical_Anchor)

        Me.TXT_Dgrout.Enabled = H.ShaftIsGrouted


        If H.UseTorqueRatingMethod Then
            Me.GRB_Shaft.Enabled = False
            Me.GRB_Torque.Enabled = True
        Else
            Me.GRB_Shaft.Enabled = True
            Me.GRB_Torque.Enabled = False
            If H.IncludeShaftFriction = -1 Then
                Me.EfgGroupBox7.Enabled = True
                Me.EfgGroupBox9.Enabled = True
                Me.EfgGroupBox10.Enabled = True
                If H.UseSoilBonds Or H.MyTB.IsPressured Then
                    Me.EfgGroupBox9.Enabled = False
                    Me.EfgGroupBox10.Enabled = False

                    If H.UseSoilBonds Then
                        Me.CHK_Pressure.Enabled = False
                        Me.TXT_Pressure.Enabled = False
                    Else
                        Me.CHK_Pressure.Enabled = True
                        Me.TXT_Pressure.Enabled = H.MyTB.IsPressured
                    End If

                Else
                    ' Without bonds or pressure, each soil input follows its own flag, for example
                    ' the adhesion boxes follow UseAdhesionFactors.
                    Me.TXT_SVElimit.Enabled = H.UseLimitingEffectiveStress
                    Me.TXT_Cdens.Enabled = H.MyTB.UseC_mult
                    Me.TXT_Clim1.Enabled = H.MyTB.UseAdhesionFactors
                    Me.TXT_Ca1.Enabled = H.MyTB.UseAdhesionFactors
                    Me.TXT_Clim2.Enabled = H.MyTB.UseAdhesionFactors
                    Me.TXT_Ca2.Enabled = H.MyTB.UseAdhesionFactors

                End If

            Else
                Me.EfgGroupBox7.Enabled = False
                Me.EfgGroupBox9.Enabled = False
                Me.EfgGroupBox10.Enabled = False

            End If

        End If

        ' Runs after the method branches, so a user geotechnical capacity disables groups 7, 9 and
        ' 10 even in torque mode and opens the manual capacity fields.
        If H.MyTB.UserGeoCap Then

            Me.EfgGroupBox7.Enabled = False
            Me.EfgGroupBox9.Enabled = False
            Me.EfgGroupBox10.Enabled = False

            Me.TXT_FallGeo.Enabled = True
            Me.TXT_FmaxGeo.Enabled = True

        Else
            Me.TXT_FallGeo.Enabled = False
            Me.TXT_FmaxGeo.Enabled = False


        End If
    End Sub

    Private Sub LST_Tiebacks_SelectedIndexChanged(sender As Object, e As EventArgs) Handles LST_Tiebacks.SelectedIndexChanged
        ' A SelectedIndex of -1 makes Htemp(-1) throw inside the Try, so clearing the selection
        ' leaves the controls unchanged.
        nLST = LST_Tiebacks.SelectedIndex
        Try
            Call UpdateHelicalForm(Htemp(nLST), nPlate)
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Rebuilds the grid with one row per plate and 1-based row headers. The columns are Dh, S, Th,
    ''' effective area and Qs.
    ''' </summary>
    Private Sub UpdateDGV(ByRef H As MOD_Helical.Helical_Anchor)
        Me.DGV_PlatesIsUpdating = True
        Try
            Dim i As Int32
            Me.DGV_Plates.Rows.Clear()
            For i = 0 To H.MyPlates.Count - 1
                Me.DGV_Plates.Rows.Add()
                Me.DGV_Plates.Rows(i).HeaderCell.Value = (i + 1).ToString
                Me.DGV_Plates.Item(0, i).Value = H.MyPlates.Item(i).Dh
                Me.DGV_Plates.Item(1, i).Value = H.MyPlates.Item(i).S
                Me.DGV_Plates.Item(2, i).Value = H.MyPlates.Item(i).Th
                Me.DGV_Plates.Item(3, i).Value = H.MyPlates.Item(i).AhelixEffective
                Me.DGV_Plates.Item(4, i).Value = H.MyPlates.Item(i).Qs
            Next

        Catch ex As Exception

        End Try
        ' The updating flag is reset after the Try block, so it drops back to False even when
        ' filling the grid throws.
        Me.DGV_PlatesIsUpdating = False
    End Sub
#End Region
End Class
