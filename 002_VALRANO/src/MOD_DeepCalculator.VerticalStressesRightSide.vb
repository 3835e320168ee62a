' Builds vertical stress profiles along a wall for one stage. The right-side routine turns soil
' layers, unit weights, ponded water, slabs and lining into total stress SvTR and effective stress
' SvR at each wall node, and logs sample steps to the XML result. Elastic_VerticalStresses adds to
' the existing SvTL and SvTR the effect of surface relief beside the wall. It slices the ground
' into strips whose load EQVS_Stress derives from the rise or drop of the surface relative to the
' elevation next to the wall. Every step needs ground elevations, which the Y_Surface overloads
' interpolate from the stage's surface polylines.
Partial Module MOD_DeepCalculator


    ''' <summary>
    ''' Calculates vertical stress on the right side of the wall
    ''' </summary>
    ''' <param name="MyN">Stage #</param>
    ''' <param name="MyW">Wall results class</param>
    ''' <param name="MyB">Boring</param>
    ''' <param name="MyST">Stage</param>
    ''' <param name="MyGWT">Ground water table</param>
    ''' <param name="MyU">Units</param>
    ''' <param name="MySoils">Soil array</param>
    ''' <param name="MyI">Project information</param>
    Public Sub Calculate_VerticalStresses_SoilRightSide(ByVal MyN As Integer, ByRef MyW As MOD_WallTemplate.WallResults, ByRef MyB As MOD_BoringClass.Boring, ByRef MyST As MOD_StageClass.Stage, ByRef MyGWT As MODwater.GroundWater,
    ByRef MyU As Integer, ByRef MySoils() As MODsoils.Soil, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef Windex As Integer, ByRef UseCustomLineMode As Boolean,
                                                        ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef IncludeSlabsB As Boolean, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef MyWinst As MOD_WallTemplate.WallInstance, ByRef P3 As MOD_3D_Project.Project3D_Deep)



        Dim i As Integer
        Dim s As Integer = 1
        Dim k As Integer
        Dim m As Integer
        Dim hs As Double
        Dim hw As Double
        Dim CC As Double
        Dim qslabl As Double
        Dim qslabr As Double
        Dim CheckB As Boolean
        Dim fact As Double = 1000
        Dim Wtop As Double = MyWinst.Top
        Dim SoilOB As General_SoilCode
        Dim Xmax As Double
        Dim yTopWall As Double
        Dim StartEl As Double
        Dim EndEl As Double
        Dim WidthToPass As Double
        Dim ElStep As Double

        Dim WidthToPass2 As Double
        Dim ElStep2 As Double
        Dim WallTop As Double


        ' The wall top comes from the design section's wall elements when they can be read; any
        ' exception falls back to the wall instance's own Top.
        Try
            m = DS.WallElements.Count - 1
            Wtop = DS.WallElements(0).WallElementsTopEL(MyWinst, DS.WallElements, Windex)
        Catch ex As Exception
            Wtop = MyWinst.Top
        End Try

        ' Both arrays are cleared for this stage column first, because later steps only add to
        ' SvTR and nodes above the ground keep the zero.
        For i = 0 To MyW.EL.GetUpperBound(0)
            MyW.SvTR(i, MyN) = 0
            MyW.SvR(i, MyN) = 0
        Next


        ' Dividing a unit weight by fact multiplies it by ConvG, so every stress term below is in
        ' the project's stress units.
        fact = 1 / MyI.ConvG

        k = 0

        Dim Zexc As Double
        Zexc = MyST.Water.Zexc
        ' With a custom water surface, the excavation water level is taken where that surface
        ' meets the first right-side surface point.
        If MyST.Water.UseCustomSurface = True Then
            Zexc = MyST.Water.CustomSurface.Y_Surface(MyST.SurfaceR(0).X)
        End If

        MyW.SvTR(0, MyN) = 0#
        ' When the wall top lies below the ground at the wall face, the soil above the top (from
        ' SVE) is the starting stress at node 0.
        If Wtop < MyST.SurfaceR(0).Y Then
            hs = SVE(P3.Slabs, MyN, MyST.SurfaceR(0).X, Wtop, Zexc, 0, MyST, MyB, MyWinst, True, MyU, MySoils, DS, False, UseCustomLineMode, MOD_SoilCodes.SoilCodes(0), False, P3)
            MyW.SvTR(0, MyN) += hs
        End If

        Select Case MyB.Nlayers
            '----1 layer, homogeneous soil conditions
            Case 1
                s = 1
                For i = 1 To MyW.Nd()
                    MyW.SvTR(i, MyN) = 0
                    ' Below the water level Zexc the total unit weight gt is used, and above it
                    ' the dry weight gd.
                    If MyW.EL(i) <= Zexc Then CC = MySoils(MyB.MyLayers(s).LayerIndx).gt / fact Else CC = MySoils(MyB.MyLayers(s).LayerIndx).gd / fact
                    ' Each node adds the weight of soil between it and the node above, clipped at
                    ' the ground: EL(i-1)=10, EL(i)=9, ground 9.5, CC=18 adds 18*0.5=9. Nodes at
                    ' or above the ground stay 0.
                    If MyW.EL(i) < MyST.SurfaceR(k).Y Then MyW.SvTR(i, MyN) = MyW.SvTR(i - 1, MyN) + CC * (Math.Min(MyW.EL(i - 1), MyST.SurfaceR(k).Y) - MyW.EL(i))
                Next
                '----More than 1 layer
            Case Is > 1
                s = 1
                ' s carries over from node to node, so each layer boundary is crossed once; it
                ' starts at layer 1 and only increases.
                For i = 1 To MyW.Nd()
                    MyW.SvTR(i, MyN) = 0
                    ' Only moves down, so elevations must fall with i.
                    Do While s + 1 <= MyB.Nlayers AndAlso MyW.EL(i) < MyB.MyLayers(s + 1).EL
                        s = s + 1
                    Loop
                    s = Math.Min(s, MyB.Nlayers)

                    If MyW.EL(i) <= Zexc Then CC = MySoils(MyB.MyLayers(s).LayerIndx).gt / fact Else CC = MySoils(MyB.MyLayers(s).LayerIndx).gd / fact

                    If MyW.EL(i) < MyST.SurfaceR(k).Y Then MyW.SvTR(i, MyN) = MyW.SvTR(i - 1, MyN) + CC * (Math.Min(MyW.EL(i - 1), MyST.SurfaceR(k).Y) - MyW.EL(i))
                Next
        End Select

        ' Water stands above the ground on the right, so its weight is added on top of the soil
        ' stress.
        If Zexc > MyST.SurfaceR(k).Y Then
            For i = 0 To MyW.Nd()

                If MyW.EL(i) <= Zexc Then
                    ' Water head from the water level down to the ground, converted the same way
                    ' as the soil weights.
                    hw = (Zexc - MyST.SurfaceR(k).Y) * MyGWT.g / fact

                    For m = i To MyW.Nd()
                        ' From the first node at or below the water level: nodes at or above the
                        ' ground take the water pressure WpresR as total stress, and nodes below
                        ' it gain the full head hw.
                        If MyW.EL(m) >= MyST.SurfaceR(k).Y Then MyW.SvTR(m, MyN) = MyW.WpresR(m, MyN) Else If MyW.EL(m) < MyST.SurfaceR(k).Y Then MyW.SvTR(m, MyN) = MyW.SvTR(m, MyN) + hw
                    Next

                    ' Only the first node under the water level starts the pass; the inner loop
                    ' already covered every node below it.
                    Exit For
                End If

            Next

        End If

        ''Slabs on the right side of the wall.
        If IncludeSlabsB = True Then
            ' Slab stress is sampled at the wall x for the left side and at the first right
            ' surface point for the right side, and added to both total stress profiles.
            For i = 0 To MyW.Nd()
                qslabl = Slab_VerticalStressAtXZ(MyN, MyW.x, MyW.EL(i), DS, tempUserCode, P3.Slabs)
                qslabr = Slab_VerticalStressAtXZ(MyN, MyST.SurfaceR(0).X, MyW.EL(i), DS, tempUserCode, P3.Slabs)
                MyW.SvTL(i, MyN) += qslabl
                MyW.SvTR(i, MyN) += qslabr
            Next

            ' After the loop, qslabl and qslabr hold the values of the last node, the wall bottom,
            ' which is what the log text reports.
            If qslabl > 0 Then
                MyXML.Add_SimpleEqual("Slab weight at wall bottom on left side added to vertical stress, q", "slabs", Math.Round(qslabl, 3), DS.ProjectInfo.UnitS)
            End If
            If qslabr > 0 Then
                MyXML.Add_SimpleEqual("Slab weight at wall bottom on right side added to vertical stress, q", "slabs", Math.Round(qslabr, 3), DS.ProjectInfo.UnitS)
            End If
        End If


        ''Deal with lining PT2 RIGHT
        If MyST.Water.UseLining = True Then
            MyXML.Add_SimpleText("Lining is used (excavation side does not permit water to pass).")
            If MyST.WaterIsPluggedRight = True Then
                MyXML.Add_SimpleText("Right excavation side is plugged.")
                ' With a plugged right side, the water head above the ground at the wall is taken
                ' back out of the total stress.
                WallTop = MyST.SurfaceR(0).Y
                hw = Zexc - WallTop
                hw = Math.Max(hw, 0)
                ' Here the head is multiplied by ConvG directly, which equals the division by fact
                ' used above. A water level below the ground gives hw = 0 and no change.
                hw = hw * MyGWT.g * MyI.ConvG
                If hw > 0 Then
                    For i = 0 To MyW.Nd()
                        If MyW.EL(i) <= Zexc And MyW.EL(i) <= WallTop Then
                            ' Only nodes that are both under the water level and under the ground
                            ' are reduced.
                            MyW.SvTR(i, MyN) = MyW.SvTR(i, MyN) + (-hw)
                        End If
                    Next
                End If
            End If
        End If


        i = 0
        s = MyW.SpRI(i).SoilIndex(MyN)

        For i = 0 To MyW.Nd()
            ' Effective stress is total stress minus the right-side water pressure at the same
            ' node.
            MyW.SvR(i, MyN) = MyW.SvTR(i, MyN) - MyW.WpresR(i, MyN)
            ' A sample calculation is logged where the right-side soil index differs from the last
            ' one recorded (k, which starts at 0), and always at the bottom node.
            If MyW.SpRJ(i).SoilIndex(MyN) <> k Or i = MyW.Nd() Then
                If MyW.SvR(i, MyN) <> 0 Then
                    MyXML.Add_SimpleText("Sample vertical effective stress calculation on left wall side at El. " & Math.Round(MyW.EL(i), 3) & " " & DS.ProjectInfo.UnitL)
                    MyXML.Add_SimpleEqual("Total vertical stress on right side " & GREEK_Sigma, "v.total.R", Math.Round(MyW.SvTR(i, MyN), 3), DS.ProjectInfo.UnitS)
                    MyXML.Add_SimpleEqual("Water pressure on right side at point u", "water.R", Math.Round(MyW.WpresR(i, MyN), 3), DS.ProjectInfo.UnitS)
                    MyXML.Add_TwoParameterSubtract(GREEK_Sigma, "v.eff", GREEK_Sigma, "v.total.R", "u", "water.R", Math.Round(MyW.SvR(i, MyN), 3), DS.ProjectInfo.UnitS)
                End If

                ' Remembering the index makes the next log entry wait for the next change of soil.
                k = MyW.SpRJ(i).SoilIndex(MyN)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Adds to SvTL and SvTR the vertical stress caused by ground beside the wall that lies above
    ''' or below the wall-side elevation. The ground on each side is cut into strips, and each strip
    ''' acts as a line load at each wall node.
    ''' </summary>
    Public Sub Elastic_VerticalStresses(ByVal MyN As Integer, ByRef MyW As MOD_WallTemplate.WallResults, ByVal MyB As MOD_BoringClass.Boring, ByRef MyST As MOD_StageClass.Stage, ByRef MyGWT As MODwater.GroundWater, ByRef MyU As Integer, ByRef MySoils() As MODsoils.Soil, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef Winst As MOD_WallTemplate.WallInstance, ByRef P3 As MOD_3D_Project.Project3D_Deep)

        Dim d As Double
        Dim k As Int32
        Dim i, j As Integer
        Dim sigma1, stot As Double
        Dim stemp, stempr As Double
        Dim sz, sx As Double
        Dim r As Double
        Dim ls, ls1 As Double
        Dim ksi As Double
        Dim xc, xstressC As Double
        Dim ytc As Double
        ' ksi is the Poisson ratio used by the line-load formula below.
        ksi = 0.25  'Poisson ratio

        k = MyW.Nd()
        Dim VarL(k) As Double
        Dim VarR(k) As Double

        For i = 0 To k
            VarL(i) = 0
            VarR(i) = 0
        Next

        j = MyST.SurfaceL.GetUpperBound(0)
        ytc = MyST.SurfaceL(j).Y
        ' The strip width equals the mean node spacing. EL(0) must lie above EL(Nd) so that d is
        ' positive and the loops below advance.
        d = (MyW.EL(0) - MyW.EL(MyW.Nd)) / MyW.Nd
        stempr = 0
        ' The left ground is walked from the point next to the wall outward to its far end, one
        ' strip of width d at a time.
        For xx = MyST.SurfaceL(j).X To MyST.SurfaceL(0).X Step -d
            sigma1 = EQVS_Stress(xx, MyN, MyST, MyB, True, Winst, MyU, MySoils, MyI, P3)
            ' Trapezoid rule: the strip load is the mean of this and the previous surface stress
            ' times d; the first strip pairs with 0.
            stemp = (stempr + sigma1) * d / 2
            ' Horizontal distance from the wall to the strip centre.
            xstressC = MyW.x - xx + d / 2
            For i = 0 To k
                ' r is the vertical distance from the node to the ground level returned for
                ' xstressC.
                r = Math.Abs(MyW.EL(i) - Y_Surface(MyN, xstressC, MyST, Winst, P3, False))
                ls = r ^ 2 + xstressC ^ 2
                If ls > 0 And stemp <> 0 Then
                    ls1 = ((3 - 2 * ksi) / 2 - xstressC ^ 2 / ls)
                    ' Example with ksi=0.25, stemp=10, r=3, x=4: ls=25, ls1=1.25-16/25=0.61,
                    ' stot=10*3/(1.5*pi*25)*0.61, about 0.155.
                    stot = stemp * r / (2 * Math.PI * (1 - ksi) * ls) * ls1
                Else
                    stot = 0
                End If
                ' Nodes at or above the ground at the wall face receive nothing.
                If MyW.EL(i) >= MyST.SurfaceL(j).Y Then stot = 0
                VarL(i) = VarL(i) + stot
            Next
            stempr = sigma1
        Next

        For i = 0 To k
            ' The strip results are gathered in VarL first and added only once all strips are
            ' done, so the existing SvTL enters no strip term.
            MyW.SvTL(i, MyN) = MyW.SvTL(i, MyN) + VarL(i)
        Next

        j = MyST.SurfaceR.GetUpperBound(0)
        ytc = MyST.SurfaceR(0).Y
        d = (MyW.EL(0) - MyW.EL(MyW.Nd)) / MyW.Nd
        sigma1 = 0
        stempr = 0
        ' The right side is walked from the point next to the wall outward, with a positive step.
        For xx = MyST.SurfaceR(0).X To MyST.SurfaceR(j).X Step d
            sigma1 = EQVS_Stress(xx, MyN, MyST, MyB, False, Winst, MyU, MySoils, MyI, P3)
            stemp = (stempr + sigma1) * d / 2
            ' Distance from the right wall face to the strip centre.
            xstressC = xx - MyST.SurfaceR(0).X + d / 2
            For i = 0 To k
                r = Math.Abs(MyW.EL(i) - Y_Surface(MyN, xstressC, MyST, Winst, P3, False))
                ls = r ^ 2 + xstressC ^ 2
                If ls > 0 And stemp <> 0 Then
                    ls1 = ((3 - 2 * ksi) / 2 - xstressC ^ 2 / ls)
                    stot = stemp * r / (2 * Math.PI * (1 - ksi) * ls) * ls1
                Else
                    stot = 0
                End If
                If MyW.EL(i) >= MyST.SurfaceR(0).Y Then stot = 0
                VarR(i) = VarR(i) + stot
            Next
            stempr = sigma1
        Next

        For i = 0 To k
            ' The right-side sum is added onto the SvTR built by the right-side routine.
            MyW.SvTR(i, MyN) = MyW.SvTR(i, MyN) + VarR(i)
        Next


        k = MyN

    End Sub

    ''' <summary>
    ''' Returns the equivalent surface stress at X: the weight of total-unit-weight soil between the
    ''' ground at X and the ground next to the wall. It is positive where the ground at X is higher
    ''' and negative where it is lower.
    ''' </summary>
    Public Function EQVS_Stress(ByVal X As Double, ByVal MyN As Int32, ByRef MyST As MOD_StageClass.Stage, ByRef MyB As MOD_BoringClass.Boring, ByVal IsAtLeft As Boolean, ByRef MyW As MOD_WallTemplate.WallInstance,
                                ByVal MyU As Int32, ByRef MySoils() As VALRANO.MODsoils.Soil, ByRef MyI As VALRANO.MODprojectInfo.ProjectInformation, ByRef P3 As MOD_3D_Project.Project3D_Deep) As Double
        Dim hs As Double
        Dim i As Integer
        Dim k As Integer
        Dim m As Double
        Dim j As Double
        Dim Zwall As Double
        Dim Zsurf As Double
        Dim sup As Integer
        Dim sexc As Double
        Dim fact As Double = 1000
        Select Case MyU
            Case 1
                fact = 1000
            Case 2
                fact = 1
        End Select

        ' This assignment overrides the MyU choice above, so fact always comes from ConvG.
        fact = 1 / MyI.ConvG

        m = MyB.Nlayers
        ' The reference is the surface point touching the wall: the last left point or the first
        ' right point.
        If IsAtLeft = True Then
            j = MyST.SurfaceL.GetUpperBound(0)
            Zwall = MyST.SurfaceL(j).Y
            Zsurf = Y_Surface(MyN, X, MyST, MyW, P3)
        End If
        If IsAtLeft = False Then
            j = 0
            Zwall = MyST.SurfaceR(j).Y
            Zsurf = Y_Surface(MyN, X, MyST, MyW, P3)
        End If

        ' Each search scans from the bottom layer upward and keeps the first layer whose top is at
        ' or above the elevation, i.e. the layer containing it; layer 1 is the default.
        If m > 1 Then
            sup = 1
            k = 1
            For i = m To 2 Step -1
                If Zwall <= MyB.MyLayers(i).EL Then
                    sup = i
                    Exit For
                End If
            Next
            For i = m To 2 Step -1
                If Zsurf <= MyB.MyLayers(i).EL Then
                    k = i
                    Exit For
                End If
            Next
        Else
            k = 1
            sup = 1
        End If

        ' Ground at X lower than at the wall gives a negative stress, built layer by layer from
        ' Zwall down to Zsurf.
        If Zsurf <= Zwall Then

            If k > sup Then
                sexc = Zwall
                For i = sup To k - 1
                    hs = hs - (sexc - MyB.MyLayers(i + 1).EL) * MySoils(MyB.MyLayers(i).LayerIndx).gt
                    sexc = MyB.MyLayers(i + 1).EL
                Next
                ' After the loop i equals k, so the last part down to Zsurf uses layer k's weight.
                hs = hs - (sexc - Zsurf) * MySoils(MyB.MyLayers(i).LayerIndx).gt
            Else
                hs = -(Zwall - Zsurf) * MySoils(MyB.MyLayers(sup).LayerIndx).gt
            End If
        Else
            If sup > k Then
                sexc = Zsurf
                For i = k To sup - 1
                    hs = hs + (sexc - MyB.MyLayers(i + 1).EL) * MySoils(MyB.MyLayers(i).LayerIndx).gt
                    sexc = MyB.MyLayers(i + 1).EL
                Next
                ' After the loop i equals sup, so the last part down to Zwall uses layer sup.
                ' Example: one layer gt=18, Zsurf=12, Zwall=10 gives 36 before scaling.
                hs = hs + (sexc - Zwall) * MySoils(MyB.MyLayers(i).LayerIndx).gt
            Else
                hs = (Zsurf - Zwall) * MySoils(MyB.MyLayers(sup).LayerIndx).gt
            End If

        End If
        ' The soil weight is converted to stress units by multiplying by ConvG.
        EQVS_Stress = hs / fact

    End Function

    ''' <summary>
    '''   Gets the ground surface at this point
    ''' </summary>
    ''' <returns>Returns ground surface Y as Double</returns>
    Public Function Y_Surface(ByRef MyN As Integer, ByRef X As Double, ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef P3 As MOD_3D_Project.Project3D_Deep) As Double
        ' Ground elevation at X from the design section, found by Y_SurfaceGeneral.
        Return Y_SurfaceGeneral(MyN, X, DS, P3)
    End Function


    ''' <summary>
    ''' Ground elevation at X from the stage surfaces. The wall width is read from the shared
    ''' Project3D wall sections.
    ''' </summary>
    Public Function Y_Surface(ByVal MyN As Integer, ByVal X As Double, ByRef MyST As VALRANO.MOD_StageClass.Stage, ByRef MyW As MOD_WallTemplate.WallInstance, ByRef P3 As MOD_3D_Project.Project3D_Deep,
                              Optional IncludeSurfaceAboveTopOfWall As Boolean = False) As Double

        Dim Y As Double
        Dim i, k As Integer
        Dim m, n, z As Integer
        Dim m1 As Double
        Dim WP() As VALRANO.ModMain.Dpoint
        Dim Yss() As Double

        ' For an ordinary wall, X is matched to the left surface, the right surface or the wall
        ' body between the faces.
        If MyW.UseRT_Wall = False Then
            If X <= MyW.X Then
                k = MyST.SurfaceL.GetUpperBound(0)
                Y = MyST.SurfaceL(0).Y
                For i = 0 To k - 1
                    ' Segments include their right end, and Y is interpolated linearly. If no
                    ' segment matches, Y stays at the first left point's elevation.
                    If X > MyST.SurfaceL(i).X And X <= MyST.SurfaceL(i + 1).X Then
                        m1 = (MyST.SurfaceL(i + 1).Y - MyST.SurfaceL(i).Y) / (MyST.SurfaceL(i + 1).X - MyST.SurfaceL(i).X)
                        Y = MyST.SurfaceL(i).Y + m1 * (X - MyST.SurfaceL(i).X)
                        Return Y
                    Else
                        ' At a vertical step exactly at X, the higher of its two ends is returned.
                        If MyST.SurfaceL(i).X = MyST.SurfaceL(i + 1).X And MyST.SurfaceL(i).X = X Then
                            If MyST.SurfaceL(i).Y <> MyST.SurfaceL(i + 1).Y Then
                                Y = Math.Max(MyST.SurfaceL(i).Y, MyST.SurfaceL(i + 1).Y)
                                Return Y
                            End If
                        End If
                    End If
                Next
            End If
            ' The right face test rounds to 3 decimals, so a point within 0.0005 of the face
            ' counts as right side.
            If Math.Round(X, 3) >= Math.Round(MyW.X + MOD_3D_Project.Project3D.WallSections(MyW.MyWallIndex).W, 3) Then
                k = MyST.SurfaceR.GetUpperBound(0)
                For i = 0 To k - 1
                    If X >= MyST.SurfaceR(i).X And X <= MyST.SurfaceR(i + 1).X Then
                        m1 = (MyST.SurfaceR(i + 1).Y - MyST.SurfaceR(i).Y) / (MyST.SurfaceR(i + 1).X - MyST.SurfaceR(i).X)
                        Y = MyST.SurfaceR(i).Y + m1 * (X - MyST.SurfaceR(i).X)
                        Return Y
                    Else
                        If MyST.SurfaceR(i).X = MyST.SurfaceR(i + 1).X And MyST.SurfaceR(i).X = X Then
                            If MyST.SurfaceR(i).Y <> MyST.SurfaceR(i + 1).Y Then
                                Y = Math.Max(MyST.SurfaceR(i).Y, MyST.SurfaceR(i + 1).Y)
                                Return Y
                            End If
                        End If
                    End If
                Next
                ' Beyond the last right point, the last right elevation is kept.
                Y = MyST.SurfaceR(k).Y

            Else
                If X > MyW.X And X < MyW.X + MOD_3D_Project.Project3D.WallSections(MyW.MyWallIndex).W Then
                    If IncludeSurfaceAboveTopOfWall = True Then
                        k = MyST.SurfaceL.GetUpperBound(0)
                        ' With IncludeSurfaceAboveTopOfWall, the wall top is used only when both
                        ' faces have the same ground level, and it is raised to that level if
                        ' lower.
                        If Math.Round(MyST.SurfaceL(k).Y, 3) = Math.Round(MyST.SurfaceR(0).Y, 3) Then
                            Y = MyW.Top
                            Y = Math.Max(Y, MyST.SurfaceR(0).Y)
                        End If
                    Else
                        Y = MyW.Top
                    End If
                End If
            End If

        ElseIf MyW.UseRT_Wall = True Then
            ' For an RT wall, the left and right surfaces are joined into one profile WP. Because
            ' X may be spanned by several segments, the highest match wins.
            Try
                ' k = -1 lets the right points start at index 0 when there is no left surface.
                k = -1
                If Not MyST.SurfaceL Is Nothing Then
                    n = MyST.SurfaceL.GetUpperBound(0)
                    ReDim WP(n)
                    For i = 0 To n
                        WP(i) = MyST.SurfaceL(i)
                    Next
                    k = WP.GetUpperBound(0)
                End If

                If Not MyST.SurfaceR Is Nothing Then
                    n = k + 1 + MyST.SurfaceR.GetUpperBound(0)
                    ReDim Preserve WP(n)

                    For i = k + 1 To n
                        WP(i) = MyST.SurfaceR(i - 1 - k)
                    Next
                End If
                n = WP.GetUpperBound(0)
                Dim Chk As Boolean = False
                z = -1
                Y = WP(0).Y

                ' Every segment spanning X contributes an interpolated or vertical-step value to
                ' Yss, not only the first one.
                For i = 0 To n - 1
                    If X > WP(i).X And X <= WP(i + 1).X Then
                        If WP(i + 1).X = WP(i).X Then

                            Y = Math.Max(WP(i).Y, WP(i + 1).Y)

                            Chk = True
                        Else
                            m1 = (WP(i + 1).Y - WP(i).Y) / (WP(i + 1).X - WP(i).X)
                            Y = WP(i).Y + m1 * (X - WP(i).X)
                            Chk = True
                        End If
                        z = z + 1

                        ReDim Preserve Yss(z)
                        Yss(z) = Y
                    End If

                Next
                ' Without any match, Y stays at the first profile point's elevation.
                If Chk = True Then
                    Y = Yss(0)
                    For i = 0 To Yss.GetUpperBound(0)
                        Y = Math.Max(Y, Yss(i))
                    Next
                End If

            Catch ex As Exception
                ' Any error is shown to the user, and the function returns whatever Y held at that
                ' point.
                Dim strerr As String = ex.ToString
                MsgBox(strerr, , lstr(5275))
            End Try

        End If
        Y_Surface = Y
    End Function

    ''' <summary>
    ''' Ground elevation at X that also takes the RT wall geometry R into account. For ordinary
    ''' walls, the wall width comes from the 3D project's wall section.
    ''' </summary>
    Public Function Y_Surface(ByVal MyN As Integer, ByVal X As Double, ByVal MyST As VALRANO.MOD_StageClass.Stage, ByRef MyW As MOD_WallTemplate.WallInstance, ByRef R As MOD_RT_WALL.RT_Wall, ByRef P3 As MOD_3D_Project.Project3D_Deep) As Double
        Dim Y As Double
        Dim i, k As Integer
        Dim m, n, z As Integer
        Dim m1 As Double
        Dim WP() As VALRANO.ModMain.Dpoint
        Dim Yss() As Double

        If MyW.UseRT_Wall = False Then

            Dim W As Double = P3.WallSections(MyW.MyWallIndex).GetSectionWidth

            If X <= MyW.X Then
                k = MyST.SurfaceL.GetUpperBound(0)
                ' If no left segment spans X, Y stays at the first left elevation, and the later
                ' tests leave it unchanged.
                Y = MyST.SurfaceL(0).Y
                For i = 0 To k - 1
                    If X > MyST.SurfaceL(i).X And X <= MyST.SurfaceL(i + 1).X Then
                        m1 = (MyST.SurfaceL(i + 1).Y - MyST.SurfaceL(i).Y) / (MyST.SurfaceL(i + 1).X - MyST.SurfaceL(i).X)
                        Y = MyST.SurfaceL(i).Y + m1 * (X - MyST.SurfaceL(i).X)
                        Return Y
                    End If
                Next
            End If

            ' Strictly between the faces the ground is the wall top.
            If X > MyW.X And X < MyW.X + W Then

                Y = MyW.Top

            Else

                If X >= MyW.X + W Then
                    k = MyST.SurfaceR.GetUpperBound(0)
                    For i = 0 To k - 1
                        If X >= MyST.SurfaceR(i).X And X <= MyST.SurfaceR(i + 1).X Then
                            m1 = (MyST.SurfaceR(i + 1).Y - MyST.SurfaceR(i).Y) / (MyST.SurfaceR(i + 1).X - MyST.SurfaceR(i).X)
                            Y = MyST.SurfaceR(i).Y + m1 * (X - MyST.SurfaceR(i).X)
                            Return Y
                        End If
                    Next
                    ' Beyond the last right point, the last right elevation is kept.
                    Y = MyST.SurfaceR(k).Y
                End If
            End If


        ElseIf MyW.UseRT_Wall = True Then

            Try

                m = MyST.SurfaceL.GetUpperBound(0)
                k = MyST.SurfaceR.GetUpperBound(0)

                ' Outside the outer ends of the surfaces, the end elevations are returned
                ' directly.
                If X >= MyST.SurfaceR(k).X Then Y = MyST.SurfaceR(k).Y : Return Y

                If X <= MyST.SurfaceL(0).X Then Y = MyST.SurfaceL(0).Y : Return Y

                ReDim WP(m)
                For i = 0 To m
                    WP(i) = MyST.SurfaceL(i)
                Next

                If R.Type <> 14 Then

                    ' When points 1 and 2 of R have equal y and point 2 lies right of the wall x,
                    ' they extend the left profile. Point 3 is added first only if it is not above
                    ' the last left point.
                    If R.y(1) = R.y(2) And R.x(2) > MyW.X Then
                        If R.y(3) <= WP(m).Y Then
                            m = m + 1
                            ReDim Preserve WP(m)
                            WP(m).X = R.x(3)
                            WP(m).Y = R.y(3)
                        End If
                        m = m + 1
                        ReDim Preserve WP(m)
                        WP(m).X = R.x(2)
                        WP(m).Y = R.y(2)

                    End If
                Else
                    ' For type 14, one point is added at the x returned by
                    ' R.Return_RightSideXminBlocks, with R's second-to-last y.
                    Dim Temp13 As Double = R.Return_RightSideXminBlocks()
                    m = m + 1
                    ReDim Preserve WP(m)
                    WP(m).X = Temp13
                    WP(m).Y = R.y(R.y.GetUpperBound(0) - 1)

                End If
                Dim L1 As Double = MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).X
                Dim R1 As Double = MyST.SurfaceR(0).X

                m = WP.GetUpperBound(0)
                For i = 0 To R.x.GetUpperBound(0)
                    ' R's points strictly between the last left and first right surface x
                    ' (3-decimal rounding) are added 0.01 lower. Their x is moved 0.001 left when
                    ' that still stays right of L1.
                    If Math.Round(R.x(i), 3) > Math.Round(L1, 3) And Math.Round(R.x(i), 3) < Math.Round(R1, 3) Then
                        m = m + 1
                        ReDim Preserve WP(m)
                        WP(m).X = R.x(i)
                        If R.x(i) - 0.001 > L1 Then WP(m).X -= 0.001
                        WP(m).Y = R.y(i) - 0.01
                    End If
                Next


                k = WP.GetUpperBound(0)
                ' The right surface is appended after all inserted points.
                n = k + 1 + MyST.SurfaceR.GetUpperBound(0)
                ReDim Preserve WP(n)

                For i = k + 1 To n
                    WP(i) = MyST.SurfaceR(i - 1 - k)
                Next

                Dim Chk As Boolean = False
                z = -1
                Y = WP(0).Y

                ' WP need not rise in x after the inserted points, so several segments may span X;
                ' each match is collected.
                For i = 0 To n - 1
                    If X > WP(i).X And X <= WP(i + 1).X Then
                        If WP(i + 1).X = WP(i).X Then
                            Y = Math.Max(WP(i).Y, WP(i + 1).Y)
                            Chk = True
                        Else
                            m1 = (WP(i + 1).Y - WP(i).Y) / (WP(i + 1).X - WP(i).X)
                            Y = WP(i).Y + m1 * (X - WP(i).X)
                            Chk = True
                        End If
                        z = z + 1
                        ReDim Preserve Yss(z)
                        Yss(z) = Y
                    End If
                Next
                ' The highest collected elevation is returned. Without a match, Y keeps the first
                ' left point's elevation.
                If Chk = True Then
                    Y = Yss(0)
                    For i = 0 To Yss.GetUpperBound(0)
                        Y = Math.Max(Y, Yss(i))
                    Next
                End If

            Catch ex As Exception
                ' Any error is shown to the user, and Y is returned as it stood.
                Dim strerr As String = ex.ToString
                MsgBox(strerr, , lstr(5275))
            End Try

        End If
        Y_Surface = Y

    End Function


End Module
