Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Interaction

Imports System.Math
Partial Module MOD_DeepCalculator

    Public Sub KP_calculation_RecordXML(ByRef tempECHO As String, ByRef MySpaceS As String, ByRef MyW As MOD_WallTemplate.WallResults, ByRef MyST As MOD_StageClass.Stage, ByRef EQ_No As Integer, ByRef i As Integer, ByRef MyN As Integer, ByRef SP As ModMain.SoilSpring, ByRef SVEatSpring As Double, ByRef SHpassive As Double, ByRef Kp As Double, ByRef Ax As Double, ByRef Ay As Double, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef ALPHArad As Double, ByRef DFR As Double, ByRef GetToHorizontal As Boolean, ByRef Bwall As Double, ByRef Soils() As MODsoils.Soil, ByRef MyI As MODprojectInfo.ProjectInformation)
        'comparing Kp methods
        tempECHO = tempECHO + MySpaceS + "* Sample resisting pressure calculations Elevation: " + Round(MyW.EL(i), 3).ToString + MyI.UnitL + ControlChars.NewLine
        ' Angles are held in radians and converted for display, so 0.5236 rad shows as 30 deg.
        tempECHO = tempECHO + MySpaceS + "*     Soil: " + Soils(SP.SoilIndex(MyN)).Name + ", Soil Friction= " + Round(SP.Fr(MyN) * 180.0# / PI, 2).ToString + "deg, Surface angle= " + Round(ALPHArad * 180.0# / PI, 2).ToString + "deg, wall friction DFR= " + Round(DFR * 180.0# / PI, 2).ToString + "deg" + ControlChars.NewLine
        '
        MyXML.Add_SimpleText("Sample resisting pressure calculations at El. " + Round(MyW.EL(i), 3).ToString + MyI.UnitL + ", soil type: " + Soils(SP.SoilIndex(MyN)).Name)
        MyXML.Add_SimpleEqual("Soil friction angle " + Mod_Math.GREEK_PHI, "", Round(SP.Fr(MyN) * 180.0# / PI, 2).ToString, "deg.")
        MyXML.Add_SimpleEqual("Surface angle " + Mod_Math.GREEK_ALPHA, "surface", Round(ALPHArad * 180.0# / PI, 2).ToString, "deg.")
        MyXML.Add_SimpleEqual("Wall friction angle " + Mod_Math.GREEK_DELTA, "", Round(DFR * 180.0# / PI, 2).ToString, "deg.")
        If Ax <> 0 Or Ay <> 0 Then
            tempECHO = tempECHO + MySpaceS + "*     Seismic Ax= " + Round(Ax, 3).ToString + "g, Az= " + Round(Ay, 3).ToString + "g" + ControlChars.NewLine
        End If
        Dim AddHorizontal As String = ""
        ' The suffix marks the printed Kp as its horizontal component.
        If GetToHorizontal = True Then AddHorizontal = ".Horizontal"
        ' A frictionless soil under a sloped surface uses the approximate clay wedge instead of
        ' the selected method.
        If SP.Fr(MyN) = 0 And ALPHArad <> 0 Then
            tempECHO = tempECHO + MySpaceS + "*     Approximate solution: Soil likely a clay, with surface angle Kp = wedge area 45 degrees/ theoretical wedge area zero degrees => Kp= " + Round(Kp, 3).ToString + ControlChars.NewLine
            MyXML.Add_SimpleText("Approximate solution: Soil likely a clay, with surface angle Kp = wedge area 45 degrees divided by theoretical wedge area for horizontal ground.")
            MyXML.Add_SimpleEqual("K", "p", Round(Kp, 3).ToString, " approximate clay wedge")
            If Ax <> 0 Or Ay <> 0 Then
                tempECHO = tempECHO + MySpaceS + "*     IMPORTANT: EQUATION DOES NOT INCLUDE REDUCTION FOR SEISMIC EFFECTS." + ControlChars.NewLine
                MyXML.Add_SimpleText("Note: Kp approximation does not include reductions for seismic effects.")
            End If
        Else
            Dim MyCoulomb_Kp As Double
            Select Case EQ_No
                Case 0
                    ' Every echo line prints the caller's Kp, whichever method is named.
                    tempECHO = tempECHO + MySpaceS + "*     Coulomb method: Kp" + AddHorizontal + " = " + Round(Kp, 3).ToString + ControlChars.NewLine
                    MyCoulomb_Kp = MODsoils.Coulomb_Kp(SP.Fr(MyN), ALPHArad, Bwall, DFR, True, GetToHorizontal, Ax, Ay, MyXML)
                Case 1
                    tempECHO = tempECHO + MySpaceS + "*     Buttee table interpolate (Caquot-Kerisel) Kp" + AddHorizontal + " = " + Round(Kp, 3).ToString + ControlChars.NewLine
                    MyXML.Add_SimpleEqual("K", "p.Caquot", Round(Kp, 3).ToString, " from Caquot tabulated values.,")
                    If Ax <> 0 Or Ay <> 0 Then
                        tempECHO = tempECHO + MySpaceS + "*     IMPORTANT: EQUATION DOES NOT INCLUDE REDUCTION FOR SEISMIC EFFECTS." + ControlChars.NewLine
                        MyXML.Add_SimpleText("Note: Caquot-Kerisel tables do not include reduction for seismic effects.")
                    End If
                Case 2
                    tempECHO = tempECHO + MySpaceS + "*     DM7.2 Fig. 6: Kp" + AddHorizontal + " = " + Round(Kp, 3).ToString + ControlChars.NewLine
                    MyXML.Add_SimpleEqual("K", "p.DM7.2", Round(Kp, 3).ToString, " from fitted equations NAVFAC Fig. 6,")
                    If Ax <> 0 Or Ay <> 0 Then
                        tempECHO = tempECHO + MySpaceS + "*     IMPORTANT: EQUATION DOES NOT INCLUDE REDUCTION FOR SEISMIC EFFECTS." + ControlChars.NewLine
                        MyXML.Add_SimpleText("Note: Caquot-Kerisel tables do not include reduction for seismic effects.")
                    End If
                Case 3
                    MyXML.Add_SimpleText("Determine Kp according to Lancellotta:")
                    tempECHO = tempECHO + MySpaceS + "*     Lancellota equation (includes seismic) Kp" + AddHorizontal + " = " + Round(Kp, 3).ToString + ControlChars.NewLine
                    MyCoulomb_Kp = MODsoils.Lancellota_Kp(SP.Fr(MyN), ALPHArad, DFR, True, True, Ax, Ay, MyXML)
                Case 4
                    MyXML.Add_SimpleText("Determine Kp according to EC7:")
                    tempECHO = tempECHO + MySpaceS + "*     EC7 analytical method: Kp" + AddHorizontal + " = " + Round(Kp, 3).ToString + ControlChars.NewLine
                    tempECHO = tempECHO + MySpaceS + "*     IMPORTANT: EQUATION DOES NOT INCLUDE REDUCTION FOR SEISMIC EFFECTS." + ControlChars.NewLine
                    MyCoulomb_Kp = MODsoils.EC7_Kp(SP.Fr(MyN), ALPHArad, Bwall, DFR, True, True, MyXML)
                Case 5
                    MyXML.Add_SimpleText("Determine Kp according to EC7 as modified by Orr 2017:")
                    tempECHO = tempECHO + MySpaceS + "*     EC7.Orr : Kp" + AddHorizontal + " = " + Round(Kp, 3).ToString + ControlChars.NewLine
                    tempECHO = tempECHO + MySpaceS + "*     IMPORTANT: EQUATION DOES NOT INCLUDE REDUCTION FOR SEISMIC EFFECTS." + ControlChars.NewLine
                    MyCoulomb_Kp = MODsoils.EC7_Kp_Orr(SP.Fr(MyN), ALPHArad, Bwall, DFR, True, True, MyXML)
            End Select
        End If
        ' SHpassive is printed as supplied and is not recomputed here. Example: Kp=4, sv'=50,
        ' c'=10 gives 4x50 + 2x10x2 = 240.
        tempECHO = tempECHO + MySpaceS + "*  sh.passive = kP.hor x sv' + 2 x c' (kP.hor)^0.5 = " + Round(Kp, 3).ToString + " x " + Round(SVEatSpring, 3).ToString + " + 2 x " + Round(SP.c(MyN), 3).ToString + " x (" + Round(Kp, 3).ToString + ")^0.5 = " + Round(SHpassive, 3).ToString + " " + MyI.UnitS + ControlChars.NewLine
        tempECHO = tempECHO + ControlChars.NewLine
    End Sub

    Public Sub Resist_Kp_IgnorePassiveOverDepth(ByRef MyW As MOD_WallTemplate.WallResults, ByRef MyN As Integer, ByRef DR_SIDE As Integer, ByRef ST As MOD_StageClass.Stage, ByRef DepthIgnore As Double, ByRef OptRecordXML As Boolean, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef MyI As MODprojectInfo.ProjectInformation)  '3 release 2019
        'This routine finds the elevation withdepth from top and ignores the fully mobilized part of the wall resistance
        '7+ release 38 set this to ignore only the part over depth, not everything above
        '3 release 2019
        On Error GoTo l0
        Dim Y1 As Double
        ' A side of zero or below uses the right surface (first point); otherwise the last point
        ' of the left surface is used.
        If DR_SIDE <= 0 Then Y1 = ST.SurfaceR(0).Y Else Y1 = ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y
        ' Example: surface at 10 and an ignore depth of 2 give ELignore=8. A depth of 15 would
        ' give -5, which is clamped to the active wall bottom.
        Dim ELignore As Double = Max(Y1 - DepthIgnore, ST.WallBottomActive)
        Dim Nj As Integer = Find_iAtEL(MyW, ELignore)
        ' Since DepthIgnore is subtracted, this exits only when the active wall bottom is above
        ' the surface.
        If ELignore > Y1 Then Exit Sub         'wall level is higher than elevation where we ignore resistance, so just exit
        Dim Ni As Integer
        If DR_SIDE <= 0 Then
            If OptRecordXML = True Then
                MyXML.Add_SimpleText("Ignore passive resistance for a depth of " + Round(DepthIgnore, 3).ToString + MyI.UnitL + " on right side.")
            End If
            ' Both ends of every spring from the excavation node down to Nj-1 lose stiffness and
            ' resistance.
            For Ni = MyW.iExc(MyN) To Nj - 1           'Nj is the last spring included
                MyW.SpRI(Ni).Sp(MyN) = 0.0#
                MyW.SpRJ(Ni).Sp(MyN) = 0.0#
                '
                MyW.SpRI(Ni).R(MyN) = 0.0#                  'put resistance as 0 to get negative passive out of the way
                MyW.SpRJ(Ni).R(MyN) = 0.0#                  'put resistance as 0 to get negative passive out of the way
            Next
            Ni = Nj
            MyW.SpRI(Ni).Sp(MyN) = 0.0#                    'part of this spring is out the ignore of passive over depth
            MyW.SpRI(Ni).R(MyN) = 0.0#                  'put resistance as 0 to get negative passive out of the way

        Else
            If OptRecordXML = True Then
                MyXML.Add_SimpleText("Ignore passive resistance for a depth of " + Round(DepthIgnore, 3).ToString + MyI.UnitL + " on left side.")
            End If
            For Ni = MyW.iExc(MyN) To Nj - 1           'Nj is the last spring included
                MyW.SpLI(Ni).Sp(MyN) = 0.0#
                MyW.SpLJ(Ni).Sp(MyN) = 0.0#
                '
                MyW.SpLI(Ni).R(MyN) = 0.0#                  'put resistance as 0 to get negative passive out of the way
                MyW.SpLJ(Ni).R(MyN) = 0.0#                  'put resistance as 0 to get negative passive out of the way
            Next
            Ni = Nj
            MyW.SpLI(Ni).Sp(MyN) = 0.0#                    'part of this spring is out the ignore of passive over depth
            MyW.SpLI(Ni).R(MyN) = 0.0#                  'put resistance as 0 to get negative passive out of the way

        End If
l0:
    End Sub


    Public Sub Resist_Passive_SofteningCohesion(ByRef MyW As MOD_WallTemplate.WallResults, ByRef MyN As Integer, ByRef RS_SIDE As Integer,
                                                ByRef ST As MOD_StageClass.Stage,
                                                ByRef MyWinst As MOD_WallTemplate.WallInstance, ByRef MyI As MODprojectInfo.ProjectInformation)  '3 release 2019
        'This routine finds the elevation withdepth from top and softens the cohesion by multiplying c by a factor that goes from zero at the surface to 1.00 at the depth
        'this also softens the adhesion term
        Dim Y1 As Double
        ' Here a positive side selects the right surface (first point); otherwise the last point
        ' of the left surface is used.
        If RS_SIDE > 0 Then Y1 = ST.SurfaceR(0).Y Else Y1 = ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y
        Dim Nj As Integer = Find_iAtEL(MyW.EL, Y1)             'Nj is the node above the surface, at or above the wall top
        If Nj < 0 Then Exit Sub
        ' Exiting on zero or negative depth also keeps the factor division below from dividing by
        ' zero.
        If ST.RES_PassiveSofteningDepth <= 0 Then Exit Sub
        Dim ELignore As Double = Y1 - ST.RES_PassiveSofteningDepth 'only do if there is soft change in c in depth
        Dim LocalCohesionFactor As Double
        ' adhesionPerSu is a percentage, so 50 becomes 0.5.
        Dim adhesionFraction As Double = MyWinst.adhesionPerSu / 100
        Dim Ni As Integer
        If RS_SIDE = 1 Then
            'right side
            For Ni = Nj To MyW.Nd()
                ' Example: with Y1=10, softening depth 4 and a node at EL 9, the factor is
                ' (10-9)/4 = 0.25. A node exactly at EL 6 gets 1.0 and is still processed.
                LocalCohesionFactor = (Y1 - MyW.EL(Ni)) / ST.RES_PassiveSofteningDepth
                ' Nodes are visited top-down, so the first node deeper than the softening depth
                ' ends the routine and every lower node keeps its full c.
                If LocalCohesionFactor > 1.0 Then Exit Sub
                ' The in-place multiply compounds, so running this twice in a stage softens
                ' cohesion twice. At the surface node the factor is 0, so c there becomes zero.
                MyW.SpRI(Ni).c(MyN) *= LocalCohesionFactor
                MyW.SpRJ(Ni).c(MyN) *= LocalCohesionFactor
                ' Pressures are recomputed after c changes so that the spring resistance and
                ' adhesion reflect the softened cohesion.
                SoilSpringPressuresKpBase(MyN, MyW.SvR(Ni, MyN), MyW.SpRI(Ni), ST, adhesionFraction, False, Nothing, MyW.SvTR(Ni, MyN), MyI)
                SoilSpringPressuresKpBase(MyN, MyW.SvR(Ni, MyN), MyW.SpRJ(Ni), ST, adhesionFraction, False, Nothing, MyW.SvTR(Ni, MyN), MyI)
            Next
        Else
            ' RS_SIDE is passed ByRef, so any value other than 1 is reset to -1 and the caller
            ' sees -1 after the call.
            RS_SIDE = -1
            For Ni = Nj To MyW.Nd()
                LocalCohesionFactor = (Y1 - MyW.EL(Ni)) / ST.RES_PassiveSofteningDepth
                If LocalCohesionFactor > 1.0 Then Exit Sub
                MyW.SpLI(Ni).c(MyN) *= LocalCohesionFactor
                MyW.SpLJ(Ni).c(MyN) *= LocalCohesionFactor
                SoilSpringPressuresKpBase(MyN, MyW.SvL(Ni, MyN), MyW.SpLI(Ni), ST, adhesionFraction, False, Nothing, MyW.SvTL(Ni, MyN), MyI)
                SoilSpringPressuresKpBase(MyN, MyW.SvL(Ni, MyN), MyW.SpLJ(Ni), ST, adhesionFraction, False, Nothing, MyW.SvTL(Ni, MyN), MyI)
            Next

        End If
    End Sub

    Public Sub Resist_Custom(ByRef MyN As Integer, ByRef RS_Side As Integer, ByRef MyW As MOD_WallTemplate.WallResults, ByRef ST As MOD_StageClass.Stage)  '2
        Dim i As Integer
        'first record the wall bottom as 0 and the EL1 and EL2 of the soil springs
        Dim NWalls As Integer = MyW.Nd()
        Dim iw0 As Integer

        Dim Nj As Integer
        Dim slope, PressNow As Double
        ' U holds the I-end pressure and V the J-end pressure for nodes 0..Nd. Nodes outside the
        ' profile stay zero.
        Dim U(NWalls) As Double
        Dim V(NWalls) As Double
        Nj = ST.RES_PRESS.Y.GetUpperBound(0)
        If Nj > 0 Then
            For iw0 = 0 To Nj - 1
                If ST.RES_PRESS.Y(iw0 + 1) < ST.RES_PRESS.Y(iw0) Then
                    Try
                        ' Example: a segment from Y 10 down to 6 with P 0 to 40 gives slope
                        ' 40/(6-10) = -10. A node at EL 8 then gets 0 + (-10)(8-10) = 20.
                        slope = (ST.RES_PRESS.P(iw0 + 1) - ST.RES_PRESS.P(iw0)) / (ST.RES_PRESS.Y(iw0 + 1) - ST.RES_PRESS.Y(iw0))
                    Catch ex As Exception
                    End Try
                    For i = 0 To MyW.Nd()
                        ' A node sitting on a shared segment end is written by both segments, and
                        ' the lower segment's value wins.
                        If MyW.EL(i) <= ST.RES_PRESS.Y(iw0) And MyW.EL(i) >= ST.RES_PRESS.Y(iw0 + 1) Then
                            'this one goes into this range
                            PressNow = ST.RES_PRESS.P(iw0) + slope * (MyW.EL(i) - ST.RES_PRESS.Y(iw0))
                            U(i) = PressNow
                            V(i) = PressNow
                        End If
                        ' Wall nodes run top-down, so once a node drops below this segment no
                        ' later node can fall inside it.
                        If MyW.EL(i) < ST.RES_PRESS.Y(iw0 + 1) Then Exit For        'we have reached the end of this line
                    Next
                ElseIf ST.RES_PRESS.Y(iw0) = ST.RES_PRESS.Y(iw0 + 1) Then
                    For i = 0 To MyW.Nd() - 1
                        If ST.RES_PRESS.Y(iw0) <= MyW.EL(i) And ST.RES_PRESS.Y(iw0) > MyW.EL(i + 1) Then
                            U(i) = ST.RES_PRESS.P(iw0)
                            V(i) = ST.RES_PRESS.P(iw0 + 1)
                        End If

                    Next
                End If
            Next iw0
            'fix level of stage at top of levels
            iw0 = Find_iAtEL(MyW, ST.RES_PRESS.Y(0))        'find the i level at EL of top of surcharge
            If iw0 >= 0 Then U(iw0) = 0.0#

        ElseIf Nj = 0 Then       'it has only one entry for the pressure at current level
            PressNow = ST.RES_PRESS.P(0)
            For i = 0 To MyW.Nd()
                If MyW.EL(i) < ST.RES_PRESS.Y(0) Then U(i) = PressNow : V(i) = PressNow
                If MyW.EL(i) = ST.RES_PRESS.Y(0) Then U(i) = 0.0# : V(i) = PressNow
            Next
        End If
        ' The J end of the bottom node has no element below it, so it carries nothing.
        V(MyW.Nd()) = 0.0#     'set the active force at wall bottom to zero
        'now save the data to Sr
        If RS_Side = -1 Then
            For i = 0 To MyW.Nd()
                MyW.SpLI(i).R(MyN) = U(i)
                MyW.SpLJ(i).R(MyN) = V(i)
            Next i
        ElseIf RS_Side = 1 Then
            For i = 0 To MyW.Nd()
                MyW.SpRI(i).R(MyN) = U(i)
                MyW.SpRJ(i).R(MyN) = V(i)
            Next i
        End If

    End Sub ' end resist_Custom


End Module
