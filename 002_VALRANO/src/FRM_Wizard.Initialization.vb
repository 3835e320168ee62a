' Fills the wizard form's controls with starting values and moves wall choices between the form
' and wall objects. Initialize_Wiz reads the current design section's first stage for the start
' date, wall type and water level. It writes defaults chosen by MyU and by the project unit
' system, then lets the section's geometry override some of them through GetExcavationHeight. The
' two-argument overload runs that setup and then replaces the depth and wall height.
' UpdateMyWallForm pushes a wall's type and sizes into the controls, and GetWall reads the type
' buttons and sheet-pile text back into a wall.
Imports Elegant.Ui
Imports System.Math

Partial Public Class FRM_Wizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' MyU selects between two sets of default numbers: the values for MyU = 1 or for any other
    ''' value. Project3D, nSectionCur and MyW1 must already point at a valid section and wall before
    ''' this runs.
    ''' </summary>
    Private Sub Initialize_Wiz(ByVal MyU As Integer)
        ' If the section has no stage, or no sub-stage with a start date, the lookup throws and
        ' the picker falls back to today's date.
        Try
            DATE_1.Value = Project3D.DesignSections(nSectionCur).Staging(0).S(0).Stage_StartDate
        Catch ex As Exception
            DATE_1.Value = Today
        End Try
        If MyU > 1 Then LAB_TEMP.Text = "C"

        ' Only wall types 0 to 5 are mapped here. Any other type leaves the wall-type radio
        ' buttons as they were.
        Select Case Project3D.DesignSections(nSectionCur).Staging(0).MyWall.WallType()
            Case 0
                RB_SoldierPile.Checked = True
            Case 1
                RB_SheetPile.Checked = True
            Case 2
                RB_SecantPile.Checked = True
            Case 3
                RB_TangentPile.Checked = True
            Case 4
                RB_DiaphragmWall.Checked = True
            Case 5
                RB_SPTCWall.Checked = True
        End Select
        ' Both branches copy the wall top and the first water point's Z from the model. Only the
        ' depth, height and width defaults differ.
        If MyU = 1 Then
            TXT_D.Text = 50
            TXT_Hwall.Text = 70
            TXT_B.Text = 100
            TXT_Top.Text = MyW1.Top
            TXT_GWT.Text = Project3D.DesignSections(nSectionCur).Water(0, 0).Z
        Else
            TXT_D.Text = 15
            TXT_Hwall.Text = 20
            TXT_B.Text = 25
            TXT_Top.Text = MyW1.Top
            TXT_GWT.Text = Project3D.DesignSections(nSectionCur).Water(0, 0).Z
        End If

        TXT_Swall.Text = MyW1.S()
        TXT_Sact.Text = Project3D.WallSections(MyW1.MyWallIndex).Sact
        TXT_Spas.Text = Project3D.WallSections(MyW1.MyWallIndex).Spass
        TXT_Dwall.Text = Project3D.WallSections(MyW1.MyWallIndex).W
        If MyU = 1 Then
            TXT_Lb.Text = 15
            TXT_Lfix.Text = 25
        Else
            TXT_Lb.Text = 5
            TXT_Lfix.Text = 8
        End If

        If MyU = 1 Then
            TXT_CantD.Text = 10
            TXT_D1.Text = 8
            TXT_h.Text = 10
            TXT_h2.Text = 2
        Else
            TXT_CantD.Text = 3.5
            TXT_D1.Text = 3
            TXT_h.Text = 3.5
            TXT_h2.Text = 0.5
        End If

        If MyU = 1 Then
            TXT_q1.Text = 0.24
            TXT_q2.Text = 0.1
            TXT_Qtriang.Text = 0.3

            TXT_Q_STRIP.Text = 0.6
            TXT_Q_STRIP_L.Text = 20
            TXT_Q_Behind.Text = 2
            TXT_LQ1.Text = 10
            TXT_LQ2.Text = 10
            TXT_LQ_Triang.Text = 15
        Else
            TXT_q1.Text = 12
            TXT_q2.Text = 5
            TXT_Qtriang.Text = 15

            TXT_Q_STRIP.Text = 15
            TXT_Q_STRIP_L.Text = 6
            TXT_Q_Behind.Text = 1
            TXT_LQ1.Text = 3.5
            TXT_LQ2.Text = 3.5
            TXT_LQ_Triang.Text = 5
        End If

        If MyU = 1 Then
            TXT_S.Text = 10
        Else
            TXT_S.Text = 3
        End If

        ' When a right wall is used, the width default is replaced by the horizontal distance from
        ' the first stage's first right-surface point to the right wall. It is rounded to 3
        ' decimals, so 12.34567 becomes 12.346.
        If Project3D.DesignSections(nSectionCur).UseRightWall = True Then
            CHK_UseRight.Checked = True
            PictureBox3.Visible = False
            PictureBox2.Visible = True
            TXT_B.Text = Round(Project3D.DesignSections(nSectionCur).Staging(1).MyWall.X - Project3D.DesignSections(nSectionCur).Staging(0).S(0).SurfaceR(0).X, 3)
        End If

        ' This runs after the defaults above, so a deep enough excavation overrides both TXT_D and
        ' TXT_Hwall. With DExc = 12.5 and a wall length of 10, D becomes 12.5 and Hwall becomes
        ' Max(13.5, 10) = 13.5. At 2 or less, the MyU defaults stay.
        Dim DExc As Double
        DExc = GetExcavationHeight(Project3D.DesignSections(nSectionCur))

        If DExc > 2.0# Then
            TXT_D.Text = Round(DExc, 3)
            TXT_Hwall.Text = Max(DExc + 1.0#, Project3D.DesignSections(nSectionCur).Staging(0).MyWall.L)
        End If

        LAB_31.Text = Project3D.GeneralInfo.UNITL
        LAB_L30.Text = Project3D.GeneralInfo.UNITL
        LAB_L32.Text = Project3D.GeneralInfo.UNITL
        LAB_L24.Text = Project3D.GeneralInfo.UNITL
        LAB_L25.Text = Project3D.GeneralInfo.UNITL
        LAB_L26.Text = Project3D.GeneralInfo.UNITL
        LAB_L27.Text = Project3D.GeneralInfo.UNITL
        ' These defaults depend on GeneralInfo.UnitSystem and not on MyU. The TXT_SEG_* boxes are
        ' filled only in the Else branch.
        If Project3D.GeneralInfo.UnitSystem = 1 Then
            TXT_CAP_B.Text = 3
            TXT_CAP_H.Text = 3
            TXT_RING_H.Text = 36
            TXT_RING_Thick.Text = 36
            TXT_LinerThick.Text = 1.5
            TXT_D_TIEROD.Text = 9
            TXT_InitialGroundEL.Text = -10
            TXT_BLOCK_TOP.Text = 10
        Else
            TXT_CAP_B.Text = 1
            TXT_CAP_H.Text = 0.8
            TXT_RING_H.Text = 80
            TXT_RING_Thick.Text = 100
            TXT_LinerThick.Text = 0.6
            ' Unit system 4 shares the other branch but replaces the ring values set just above.
            If Project3D.GeneralInfo.UnitSystem = 4 Then
                TXT_RING_H.Text = 0.8
                TXT_RING_Thick.Text = 1.0
            End If
            TXT_D_TIEROD.Text = 3
            TXT_InitialGroundEL.Text = -3.5
            TXT_SEG_Embed.Text = 0.5
            TXT_SEG_Dtie.Text = 3.5 / 2
            TXT_Seg_Di.Text = 3.5
            TXT_BLOCK_TOP.Text = 4
        End If

        CBX_Support.SelectedIndex = 0
        RB_SUP_EL2.Checked = True
        EFG_SUP1.Visible = False
        EFG_SUP2.Visible = True
        ' EFG_SUP2 is moved onto EFG_SUP1's position, so the two panels take turns in the same
        ' place.
        EFG_SUP2.Location = EFG_SUP1.Location

        LAB_L43.Text = Project3D.GeneralInfo.UNITL
        LAB_L44.Text = Project3D.GeneralInfo.UNITL
        LAB_L45.Text = Project3D.GeneralInfo.UNITL

        ' The triangular check is read before RB_Q_Strip is checked on the next line. The image
        ' swap therefore depends on the button state left from earlier.
        If RB_Q_triangular.Checked = True Then
            PBX_Surcharge.Image = IMGL_Surcharges.Images(1)
        End If

        RB_Q_Strip.Checked = True

        CBX_FHWA_PECK_SOFT_CLAY_GH.SelectedIndex = 2
    End Sub

    ''' <summary>
    ''' Runs the full setup first, so the depth and height written here win. TXT_Hwall is 1.3 times
    ''' the depth rounded to a whole number, so 7.4 gives 9.62, which rounds to 10.
    ''' </summary>
    Private Sub Initialize_Wiz(ByVal MyU As Integer, ByVal ExcDepth As Double)
        Initialize_Wiz(MyU)
        TXT_D.Text = ExcDepth
        TXT_Hwall.Text = System.Math.Round(ExcDepth * 1.3, 0)
    End Sub

    ''' <summary>
    ''' Cuts the form down to the conventional analysis only. Each RemoveAt needs its index to
    ''' exist, so a second call would throw an out-of-range exception.
    ''' </summary>
    Private Sub SetUpSPWbasic()

        RB_AnalysisBoth.Enabled = False
        RB_Paratie.Enabled = False
        RB_Conventional.Checked = True
        Dim I As Integer
        ' Removing from index 10 down to 1 keeps the remaining lower indices valid during the
        ' loop. Item 0 stays, and the gallery needs at least 11 items.
        For I = 10 To 1 Step -1
            Me.GAL_PROB_TYPE.Items.RemoveAt(I)
        Next

        CBX_Classical.Items.RemoveAt(3)

        CBX_LEM_BeamSupportAnalysis.Enabled = False
        CBX_LEM_BeamSupportAnalysis.SelectedIndex = 4
        CBX_DistributionApproach.SelectedIndex = 0
        CBX_DistributionApproach.Enabled = False

        RB_Code_AllinOne.Visible = False
        RB_Code_ALLinDS.Visible = False
    End Sub
    'SURCHARGE WMATA
    Private Sub SetSurchargeWMATA(ByRef MyI As MODprojectInfo.ProjectInformation)
        Dim q1 As Double, q2 As Double, LQ12 As Double
        q1 = 0.3
        q2 = 0.1
        LQ12 = 10

        If MyI.UnitSystem <> 1 Then
            Dim myU As ModMain.UnitConversion
            myU = MOD_UnitConversions.DetermineUnitConvertor(UnitConvert(0), UnitConvert(MyI.UnitSystem - 1))
            q1 *= myU.S
            q2 *= myU.S
            LQ12 *= myU.L
            q1 = Round(q1, MyI.RoundF + 1)
            q2 = Round(q2, MyI.RoundF + 1)
            LQ12 = Round(LQ12, 3)
        End If

        TXT_q1.Text = q1
        TXT_q2.Text = q2
        TXT_LQ1.Text = LQ12
        TXT_LQ2.Text = LQ12
    End Sub

    ''' <summary>
    ''' Returns the largest drop from the first stage's wall top to the first right-surface point's
    ''' Y over stage indices 0 to n. D1 starts at zero, so the result is never negative. A wall top
    ''' of 0 with surface Y values of 0, -3 and -7 gives 7.
    ''' </summary>
    Private Function GetExcavationHeight(ByRef DS As MOD_DesignSectionClass.DesignSection) As Double
        Dim n As Integer
        Dim D1 As Double
        n = DS.GetNumberOfStages()
        For I As Integer = 0 To n
            D1 = Max(DS.Staging(0).MyWall.Top - DS.Staging(0).S(I).SurfaceR(0).Y, D1)
        Next
        Return D1
    End Function

    ''' <summary>
    ''' Type 0 is limit-equilibrium, 1 is elastoplastic, and 2 runs both. Only limit-equilibrium
    ''' enables the toe group. When LangNumber is 1, the English text is replaced by the Italian
    ''' text, and the same enable state is kept.
    ''' </summary>
    Private Sub UpdateDescribe(ByVal Type As Integer)
        Dim myTxt As String
        Select Case Type
            Case 0
                myTxt = "Walls are analyzed with the limit-equilibrium method. Supports are fixed and each stage is independent."
                myTxt += "Thus, wall deflections (and likely wall bending moments) are not realistic for cases with multiple supports."
                GRB_Toe.Enabled = True
            Case 1
                myTxt = "Walls are analyzed an elastoplastic analysis approach (Winkler springs on active and passive sides)."
                myTxt += "Initial stage is geostatic with no excavation. Displacements, wall bending, etc. depend on construction staging, soil, and support elasticity."
                GRB_Toe.Enabled = False
            Case 2
                myTxt = "In this mode, the walls are analyzed first with a limit-equilibrium approach and limit-equilibrium wall embedment safety factors are stored."
                myTxt += "Then an elastoplastic analysis is performed and all other results (wall displacements, moments, support reactions, etc) are computed."
                GRB_Toe.Enabled = False
        End Select
        If LangNumber = 1 Then
            Select Case Type
                Case 0
                    myTxt = "Calcolo all'Equilibrio Limite. I supporti sono fissi e ciascuna fase è indipendente dalle altre."
                    myTxt += "Di conseguenza, la deformata ed il momento flettente della paratia non sono realistici, se sono presenti più ordini di supporti."
                    GRB_Toe.Enabled = True
                Case 1
                    myTxt = "Analisi Non Lineare."
                    myTxt += "La fase iniziale è geostatica senza lo scavo. Gli spostamenti, i momenti flettenti, etc. dipendono dalla storia di carico, dal terreno e dalla rigidezza dei supporti."
                    GRB_Toe.Enabled = False
                Case 2
                    myTxt = "In questa modalità, viene eseguito prima il calcolo all'Equilibrio Limite, dal quale vengono ricavati i parametri per la verifica dell'infissione della paratia."
                    myTxt += "Successivamente viene lanciata l'analisi Non Lineare, dalla quale vengono ricavati tutti gli altri risultati (spostamenti, momenti, reazioni dei supporti, ecc)."
                    GRB_Toe.Enabled = False
            End Select
        End If
        LAB_Describe.Text = myTxt
    End Sub
    ''' <summary>
    ''' Entry 0 is the default placeholder, so SPT record k appears at index k with the label "k:
    ''' name". A negative iSELECT selects index 0. An index past the end sets no selection on the
    ''' cleared list.
    ''' </summary>
    Private Sub UpdateSPTlist(ByRef iSELECT As Integer)
        CBX_SPTS.Items.Clear()
        CBX_SPTS.Items.Add("Not selected/default")
        Dim I As Integer = 0
        If Project3D.SPT_Records IsNot Nothing Then
            For Each myw1 As MOD_SPT.SPT_Record In Project3D.SPT_Records
                I = I + 1
                CBX_SPTS.Items.Add(CStr(I) & ": " & myw1.Name)
            Next
        End If
        If iSELECT <= CBX_SPTS.Items.Count - 1 Then
            CBX_SPTS.SelectedIndex = System.Math.Max(iSELECT, 0)
        End If
    End Sub
    Private Sub UpdateShapeLists()
        MOD_SheetPiles.PopulateSheetPileList(CBX_SheetPile1)
        ' The soldier-pile and ring-section lists are both filled from the same size standard of
        ' the section at nDesignSection, not nSectionCur.
        MOD_SteelBeams.UpdateBeamListFromDataBase(CBX_SoldierPile1, Project3D.DesignSections(nDesignSection).SizeStandard, ReadMetricSteelMemberDatabase, False, False, ReadCanadianSteelMemberDatabase)
        MOD_SteelBeams.UpdateBeamListFromDataBase(CBX_RING_SteelSection, Project3D.DesignSections(nDesignSection).SizeStandard, ReadMetricSteelMemberDatabase, False, False, ReadCanadianSteelMemberDatabase)
    End Sub
    ''' <summary>
    ''' Unlike Initialize_Wiz, this also maps type 7 to the RT wall button. It copies the beam and
    ''' sheet designations into the combo boxes' text.
    ''' </summary>
    Private Sub UpdateMyWallForm(ByVal W1 As MOD_Walls.Wall)
        Select Case W1.WallType
            Case 0
                RB_SoldierPile.Checked = True
            Case 1
                RB_SheetPile.Checked = True
            Case 2
                RB_SecantPile.Checked = True
            Case 3
                RB_TangentPile.Checked = True
            Case 4
                RB_DiaphragmWall.Checked = True
            Case 5
                RB_SPTCWall.Checked = True
            Case 7
                RB_RT_Wall.Checked = True
        End Select

        TXT_Dwall.Text = W1.W
        TXT_Sact.Text = W1.Sact
        TXT_Spas.Text = W1.Spass
        TXT_Swall.Text = W1.S
        CBX_SoldierPile1.Text = W1.Beam.DES
        CBX_SheetPile1.Text = W1.Sheet.Designation
    End Sub
    ''' <summary>
    ''' Does nothing while InitVals is true, so filling the form cannot write back into the wall. If
    ''' no type button is checked, WallType keeps its old value. The sheet designation is always
    ''' copied from the combo text.
    ''' </summary>
    Private Sub GetWall(ByRef W1 As MOD_Walls.Wall)
        Dim Dummy As Integer = 0
        Dim Dummy2 As Integer = 0
        If InitVals = True Then Return

        If RB_SoldierPile.Checked = True Then W1.WallType = 0
        If RB_SheetPile.Checked = True Then W1.WallType = 1
        If RB_SecantPile.Checked = True Then W1.WallType = 2
        If RB_TangentPile.Checked = True Then W1.WallType = 3
        If RB_DiaphragmWall.Checked = True Then W1.WallType = 4
        If RB_SPTCWall.Checked = True Then W1.WallType = 5
        If RB_RT_Wall.Checked = True Then W1.WallType = 7

        W1.Sheet.Designation = CBX_SheetPile1.Text
    End Sub

End Class
