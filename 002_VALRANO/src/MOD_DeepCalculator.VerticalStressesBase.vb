' Builds profiles of total and effective vertical stress along the nodes of a wall for one stage
' column MyN. The BASE routine does both sides at once and the second routine does the left side
' alone. Each side starts at node 0 with any soil surcharge above the wall top from SVE. It then
' adds unit weight times thickness node by node below that side's ground surface, switching from
' dry to total unit weight below the water elevation and moving down through the boring layers.
' Ponded water, slab loads and a plugged lining then adjust the totals, and effective stress is
' the total minus the water pressures already in WpresL and WpresR, which these routines read but
' do not compute.
Option Strict Off
Option Explicit On

Imports VALRANO.MOD_3D_Project
Imports VALRANO.MODwater
Imports System.Math
Imports VALRANO.MODsoils
Imports VALRANO.MOD_XmlResults
Imports VALRANO.MOD_WallTemplate
Imports VALRANO.MOD_BoringClass
Imports VALRANO.MOD_StageClass
Imports VALRANO.MOD_DesignSectionClass
Imports VALRANO.MOD_ConcreteSections
Imports DEEPEXLink.MOD_SoilCodes
Imports VALRANO.MODprojectInfo


Partial Module MOD_DeepCalculator

    ''' <summary>
    ''' Fills SvTL, SvTR, SvL and SvR for column MyN. The depth steps and the layer search both
    ''' assume that MyW.EL decreases with index, from node 0 at the top to node Nd at the bottom.
    ''' </summary>
    Public Sub Calculate_VerticalStresses_Soil_BASE(ByVal MyN As Integer,
                                       ByRef MyW As WallResults,
                                       ByVal MyB As Boring,
                                       ByVal MyST As Stage,
                                       ByVal MyGWT As GroundWater,
                                       ByRef MyU As Integer,
                                       ByRef MySoils() As Soil,
                                       ByRef MyI As MODprojectInfo.ProjectInformation,
                                       ByRef DS As DesignSection,
                                       ByRef Windex As Integer,
                                       ByRef UseCustomLineMode As Boolean,
                                       ByRef tempUserCode As General_SoilCode,
                                       ByRef IncludeSlabsB As Boolean,
                                       ByRef MyXML As MyXML_Result,
                                       ByRef MyWinst As WallInstance,
                                       ByRef P3 As Project3D_Deep)
        Dim i As Integer
        Dim j As Integer
        Dim c As Integer
        Dim sl As Integer = 1
        ' lsj and rsj first select surface points: the last point of SurfaceL for the left side
        ' and the first point of SurfaceR for the right. In the final loop both are reused to hold
        ' the soil index last reported.
        Dim lsj As Integer
        Dim rsj As Integer

        Dim gam As Double
        Dim addstress As Double
        Dim Pconv As Double = 1000.0#
        ' Defaults to the instance top and is refined below from the first wall element.
        Dim wallTopEL As Double = MyWinst.Top

        Dim waterleftzone As Double
        Dim waterrightzone As Double


        ' Any failure here, including a bad element index, falls back to the instance top, so wallTopEL
        ' is always set.
        Try 'Determine the wall's top elevation since user brings excavation side above the wall top.
            If DS.WallElements IsNot Nothing Then 'this is coming blank for some reason.
                c = DS.WallElements.Count - 1
                wallTopEL = DS.WallElements(0).WallElementsTopEL(MyWinst, DS.WallElements, Windex)
            End If
        Catch ex As Exception
            wallTopEL = MyWinst.Top
        End Try

        ' Only column MyN is cleared, on both sides, so results stored for other stages stay in
        ' place.
        For i = 0 To MyW.EL.GetUpperBound(0)
            MyW.SvTL(i, MyN) = 0.0#
            MyW.SvTR(i, MyN) = 0.0#

            MyW.SvL(i, MyN) = 0.0#
            MyW.SvR(i, MyN) = 0.0#
        Next

        ' Dividing by Pconv multiplies by ConvG, so gt / Pconv equals gt * ConvG. For example,
        ' ConvG = 0.5 gives Pconv = 2, and a unit weight of 20 becomes 10.
        Pconv = 1 / MyI.ConvG

        lsj = MyST.SurfaceL.GetUpperBound(0)
        rsj = 0
        ' Flat water elevations: Water.Z for the left side and Water.Zexc for the right. Both are
        ' replaced just below when a custom water surface is used.
        waterleftzone = MyST.Water.Z
        waterrightzone = MyST.Water.Zexc


        ' The custom water surface is sampled at the wall's x for the left side and at the x of
        ' the first right surface point for the right side.
        If MyST.Water.UseCustomSurface Then
            waterleftzone = MyST.Water.CustomSurface.Y_Surface(MyW.x)
            waterrightzone = MyST.Water.CustomSurface.Y_Surface(MyST.SurfaceR(0).X)
        End If
        MyW.SvTL(0, MyN) = 0.0#
        MyW.SvTL(0, MyN) = 0.0#

        ' When the wall top lies below the left ground surface, the soil above the wall top loads
        ' node 0. SVE returns that stress at the wall's x and top elevation, using the left water
        ' elevation, and it becomes the starting value of the left integration.
        If wallTopEL < MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).Y Then
            addstress = Mod_DeepCalculator.SVE(P3.Slabs, MyN, MyW.x, wallTopEL, waterleftzone, 0, MyST, MyB, MyWinst, True, MyU, MySoils, DS, False, UseCustomLineMode, SoilCodes(0), False, P3)
            MyW.SvTL(0, MyN) += addstress
        End If


        Select Case MyB.Nlayers
            Case 1
                sl = 1

                ' With a single layer, layer 1 supplies both unit weights: gt at or below the
                ' water elevation and gd above it.
                For i = 1 To MyW.SvTL.GetUpperBound(0)
                    MyW.SvTL(i, MyN) = 0.0#
                    If MyW.EL(i) <= waterleftzone Then
                        gam = MySoils(MyB.MyLayers(sl).LayerIndx).gt / Pconv
                    Else
                        gam = MySoils(MyB.MyLayers(sl).LayerIndx).gd / Pconv
                    End If

                    ' Nodes above the surface keep zero. A node below adds gam times the depth
                    ' between it and the lower of the previous node and the surface. Example:
                    ' surface 10, nodes at 11, 9, 8 and gam 20 give 0, then 0 + 20*(10-9) = 20,
                    ' then 20 + 20*(9-8) = 40.
                    If MyW.EL(i) < MyST.SurfaceL(lsj).Y Then
                        MyW.SvTL(i, MyN) = MyW.SvTL(i - 1, MyN) + gam * (Min(MyW.EL(i - 1), MyST.SurfaceL(lsj).Y) - MyW.EL(i))
                    End If
                Next
            Case Is > 1
                sl = 1

                ' With several layers, the unit weight comes from the layer holding the node,
                ' found by the search below. A node exactly at a layer top stays in the upper
                ' layer because the test is strict.
                For i = 1 To MyW.SvTL.GetUpperBound(0)

                    ' The layer index moves down past every layer top above the node and never
                    ' past Nlayers.
                    Do While sl + 1 <= MyB.Nlayers AndAlso MyW.EL(i) < MyB.MyLayers(sl + 1).EL
                        sl = sl + 1
                    Loop
                    sl = Min(sl, MyB.Nlayers)

                    If MyW.EL(i) <= waterleftzone Then
                        gam = MySoils(MyB.MyLayers(sl).LayerIndx).gt / Pconv
                    Else
                        gam = MySoils(MyB.MyLayers(sl).LayerIndx).gd / Pconv
                    End If

                    If MyW.EL(i) < MyST.SurfaceL(lsj).Y Then
                        ' The whole interval from the previous node uses the unit weight chosen
                        ' for the lower node, so a step that crosses a layer top or the water
                        ' elevation is weighed with the lower value.
                        MyW.SvTL(i, MyN) = MyW.SvTL(i - 1, MyN) + gam * (Min(MyW.EL(i - 1), MyST.SurfaceL(lsj).Y) - MyW.EL(i))
                    End If
                Next
        End Select

        ' When water stands above the left ground surface, its weight becomes a surcharge.
        ' Example: water at 12, surface at 10, g = 10 and ConvG = 1 give addstress = 2 * 10 = 20.
        If waterleftzone > MyST.SurfaceL(lsj).Y Then
            For i = 0 To MyW.EL.GetUpperBound(0)
                If MyW.EL(i) <= waterleftzone Then
                    addstress = (waterleftzone - MyST.SurfaceL(lsj).Y) * MyGWT.g / Pconv
                    ' From the first node at or below the water line downward, nodes at or above
                    ' the surface take the water pressure as their total stress. Nodes below the
                    ' surface gain the ponded surcharge on top of the soil weight.
                    For j = i To MyW.Nd
                        If MyW.EL(j) >= MyST.SurfaceL(lsj).Y Then
                            MyW.SvTL(j, MyN) = MyW.WpresL(j, MyN)
                        ElseIf MyW.EL(j) < MyST.SurfaceL(lsj).Y Then
                            MyW.SvTL(j, MyN) = MyW.SvTL(j, MyN) + addstress
                        End If
                    Next

                    ' Leaving here makes the pass run once, starting from the first submerged
                    ' node.
                    Exit For
                End If
            Next
        End If

        MyW.SvTR(0, MyN) = 0.0#

        ' The right surcharge is taken at the x of the first right surface point and with the
        ' right water elevation. Otherwise node 0 stays at the zero set just above.
        If wallTopEL < MyST.SurfaceR(0).Y Then
            addstress = Mod_DeepCalculator.SVE(P3.Slabs, MyN, MyST.SurfaceR(0).X, wallTopEL, waterrightzone, 0, MyST, MyB, MyWinst, True, MyU, MySoils, DS, False, UseCustomLineMode, SoilCodes(0), False, P3)
            MyW.SvTR(0, MyN) += addstress
        End If
        Select Case MyB.Nlayers
            Case 1
                sl = 1

                ' The right side repeats the left integration, but it loops to MyW.Nd and measures
                ' depth from the first right surface point.
                For i = 1 To MyW.Nd
                    MyW.SvTR(i, MyN) = 0.0#
                    If MyW.EL(i) <= waterrightzone Then
                        gam = MySoils(MyB.MyLayers(sl).LayerIndx).gt / Pconv
                    Else
                        gam = MySoils(MyB.MyLayers(sl).LayerIndx).gd / Pconv
                    End If
                    If MyW.EL(i) < MyST.SurfaceR(rsj).Y Then
                        MyW.SvTR(i, MyN) = MyW.SvTR(i - 1, MyN) + gam * (Min(MyW.EL(i - 1), MyST.SurfaceR(rsj).Y) - MyW.EL(i))
                    End If
                Next
            Case Is > 1
                sl = 1

                For i = 1 To MyW.Nd
                    MyW.SvTR(i, MyN) = 0.0#
                    Do While sl + 1 <= MyB.Nlayers AndAlso MyW.EL(i) < MyB.MyLayers(sl + 1).EL
                        sl = sl + 1
                    Loop
                    sl = Min(sl, MyB.Nlayers)
                    If MyW.EL(i) <= waterrightzone Then
                        gam = MySoils(MyB.MyLayers(sl).LayerIndx).gt / Pconv
                    Else
                        gam = MySoils(MyB.MyLayers(sl).LayerIndx).gd / Pconv
                    End If
                    If MyW.EL(i) < MyST.SurfaceR(rsj).Y Then
                        MyW.SvTR(i, MyN) = MyW.SvTR(i - 1, MyN) + gam * (Min(MyW.EL(i - 1), MyST.SurfaceR(rsj).Y) - MyW.EL(i))
                    End If
                Next
        End Select

        ' This is the same ponded-water step for the right side. This search starts at node 0,
        ' as the left one does.
        If waterrightzone > MyST.SurfaceR(rsj).Y Then
            For i = 0 To MyW.Nd
                If MyW.EL(i) <= waterrightzone Then
                    addstress = (waterrightzone - MyST.SurfaceR(rsj).Y) * MyGWT.g / Pconv
                    For j = i To MyW.Nd
                        If MyW.EL(j) >= MyST.SurfaceR(rsj).Y Then
                            MyW.SvTR(j, MyN) = MyW.WpresR(j, MyN)
                        ElseIf MyW.EL(j) < MyST.SurfaceR(rsj).Y Then
                            MyW.SvTR(j, MyN) = MyW.SvTR(j, MyN) + addstress
                        End If
                    Next

                    Exit For
                End If
            Next
        End If

        ' Slab loads are evaluated at the same two x positions used for the sides, the wall's x
        ' and the first right surface point, and are added to the totals at every node.
        If IncludeSlabsB = True Then
            Dim stressLeft As Double
            Dim stressRight As Double
            For i = 0 To MyW.Nd
                stressLeft = Slab_VerticalStressAtXZ(MyN, MyW.x, MyW.EL(i), DS, tempUserCode, P3.Slabs)
                stressRight = Slab_VerticalStressAtXZ(MyN, MyST.SurfaceR(0).X, MyW.EL(i), DS, tempUserCode, P3.Slabs)
                MyW.SvTL(i, MyN) += stressLeft
                MyW.SvTR(i, MyN) += stressRight
            Next
            ' After the loop, stressLeft and stressRight hold the values at node Nd, hence the
            ' wording about the wall bottom. A zero there writes nothing, even if upper nodes
            ' received slab stress.
            If stressLeft > 0.0 Then
                MyXML.Add_SimpleEqual("Slab weight at wall bottom on left side added to vertical stress, q", "slabs", Math.Round(stressLeft, 3), DS.ProjectInfo.UnitS)
            End If
            If stressRight > 0.0 Then
                MyXML.Add_SimpleEqual("Slab weight at wall bottom on right side added to vertical stress, q", "slabs", Math.Round(stressRight, 3), DS.ProjectInfo.UnitS)
            End If
        End If

        'if there is lining but push technology only
        If MyST.Water.UseLining Then
            ' With a lining, a plugged side has the weight of water standing above its ground
            ' surface taken back out of the total stress below that surface.
            MyXML.Add_SimpleText("Lining is used (excavation side does not permit water to pass).")
            If MyST.WaterIsPluggedLeft Then
                MyXML.Add_SimpleText("Left excavation side is plugged.")
                Dim tempSurfE As Double = MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).Y
                ' This is the head of water above the last left surface point, floored at zero.
                ' Multiplied by g and ConvG, it equals the ponded surcharge. Example: water 12,
                ' surface 10, g = 10 and ConvG = 1 give 20 subtracted.
                addstress = waterleftzone - tempSurfE
                addstress = Max(addstress, 0.0)
                addstress = addstress * MyGWT.g * MyI.ConvG
                If addstress > 0.0 Then
                    For i = 0 To MyW.Nd
                        ' Only nodes at or below both the water elevation and the ground surface
                        ' lose the stress.
                        If MyW.EL(i) <= waterleftzone And MyW.EL(i) <= tempSurfE Then
                            MyW.SvTL(i, MyN) += -addstress
                        End If
                    Next
                End If
            End If
            If MyST.WaterIsPluggedRight Then
                MyXML.Add_SimpleText("Right excavation side is plugged.")
                ' The right side uses the first right surface point and the right water elevation.
                Dim tempSurfE As Double = MyST.SurfaceR(0).Y
                addstress = waterrightzone - tempSurfE
                addstress = Max(addstress, 0.0)
                addstress = addstress * MyGWT.g * MyI.ConvG
                If addstress > 0.0 Then
                    For i = 0 To MyW.Nd
                        If MyW.EL(i) <= waterrightzone And MyW.EL(i) <= tempSurfE Then
                            MyW.SvTR(i, MyN) += -addstress
                        End If
                    Next
                End If
            End If
        End If

        i = 0
        Dim rpL As Integer = MyW.SpLI(i).SoilIndex(MyN)
        Dim rpR As Integer = MyW.SpRI(i).SoilIndex(MyN)

        ' Effective stress is total minus water pressure on each side. Nothing clamps it, so it is
        ' negative wherever the water pressure exceeds the total.
        For i = 0 To MyW.Nd
            MyW.SvL(i, MyN) = MyW.SvTL(i, MyN) - MyW.WpresL(i, MyN)
            MyW.SvR(i, MyN) = MyW.SvTR(i, MyN) - MyW.WpresR(i, MyN)
            ' A sample calculation is logged for a node whose soil index differs from the last one
            ' tracked, or for the last node, and only when its effective stress is nonzero. On the
            ' first pass, lsj still holds the surface point index from above.
            If Not MyW.SpLJ(i).SoilIndex(MyN) = lsj Or i = MyW.Nd Then
                If Not MyW.SvL(i, MyN) = 0.0 Then
                    MyXML.Add_SimpleText("Sample vertical effective stress calculation on left wall side at El. " _
                           & Math.Round(MyW.EL(i), 3) & " " & DS.ProjectInfo.UnitL)

                    MyXML.Add_SimpleEqual("Total vertical stress on left side " & GREEK_Sigma, "v.total.L", Math.Round(MyW.SvTL(i, MyN), 3), DS.ProjectInfo.UnitS)
                    MyXML.Add_SimpleEqual("Water pressure on left side at point u", "water.L", Math.Round(MyW.WpresL(i, MyN), 3), DS.ProjectInfo.UnitS)
                    MyXML.Add_TwoParameterSubtract(GREEK_Sigma, "v.eff", GREEK_Sigma, "v.total.L", "u", "water.L", Math.Round(MyW.SvL(i, MyN), 3), DS.ProjectInfo.UnitS)
                End If
                ' lsj is updated even when nothing was logged, so a change found at a node with
                ' zero effective stress is not reported again at the next node.
                lsj = MyW.SpLJ(i).SoilIndex(MyN)
            End If
            ' The right side follows the same reporting rule, and rsj starts at 0 from the surface
            ' choice above.
            If Not MyW.SpRJ(i).SoilIndex(MyN) = rsj Or i = MyW.Nd Then
                If Not MyW.SvR(i, MyN) = 0.0 Then
                    MyXML.Add_SimpleText("Sample vertical effective stress calculation on right wall side at El. " _
                           & Math.Round(MyW.EL(i), 3) & " " & DS.ProjectInfo.UnitL)
                    MyXML.Add_SimpleEqual("Total vertical stress on right side " & GREEK_Sigma, "v.total.R", Math.Round(MyW.SvTR(i, MyN), 3), DS.ProjectInfo.UnitS)
                    MyXML.Add_SimpleEqual("Water pressure on right side at point u", "water.R", Math.Round(MyW.WpresR(i, MyN), 3), DS.ProjectInfo.UnitS)
                    MyXML.Add_TwoParameterSubtract(GREEK_Sigma, "v.eff", GREEK_Sigma, "v.total.R", "u", "water.R", Math.Round(MyW.SvR(i, MyN), 3), DS.ProjectInfo.UnitS)
                End If
                rsj = MyW.SpRJ(i).SoilIndex(MyN)
            End If

        Next

    End Sub

    ''' <summary>
    ''' Left-side-only form of the routine above. It fills SvTL and SvL for column MyN with the same
    ''' surcharge, integration, ponded water, slab and lining steps, and it never touches the
    ''' right-side arrays.
    ''' </summary>
    Public Sub Calculate_VerticalStresses_SoilLeftSide(ByVal MyN As Integer,
                                   ByRef MyW As WallResults,
                                   ByRef MyB As Boring,
                                   ByRef MyST As Stage,
                                   ByRef MyGWT As GroundWater,
                                   ByRef MyU As Integer,
                                   ByRef MySoils() As Soil,
                                   ByRef MyI As ProjectInformation,
                                   ByRef DS As DesignSection,
                                   ByRef Windex As Integer,
                                   ByRef UseCustomLineMode As Boolean,
                                   ByRef tempUserCode As General_SoilCode,
                                   ByRef IncludeSlabsB As Boolean,
                                   ByRef MyXML As MyXML_Result,
                                   ByRef MyWinst As WallInstance,
                                   ByRef P3 As Project3D_Deep)
        Dim i As Integer
        Dim j As Integer
        Dim c As Integer
        Dim sl As Integer = 1
        Dim lsj As Integer
        Dim rsj As Integer
        Dim gam As Double
        Dim addstress As Double
        Dim Pconv As Double = 1000.0#
        Dim wallTopEL As Double = MyWinst.Top

        Dim waterleftzone As Double

        Dim tempSurfE As Double

        ' There is no Nothing check here, so a missing WallElements raises inside the Try and the
        ' Catch falls back to the instance top.
        Try 'Determine the wall's top elevation since user brings excavation side above the wall top.
            c = DS.WallElements.Count - 1
            wallTopEL = DS.WallElements(0).WallElementsTopEL(MyWinst, DS.WallElements, Windex)
        Catch ex As Exception
            wallTopEL = MyWinst.Top
        End Try

        ' Only the left arrays of column MyN are cleared, since the right side is not computed
        ' here.
        For i = 0 To MyW.EL.GetUpperBound(0)
            MyW.SvTL(i, MyN) = 0.0#
            MyW.SvL(i, MyN) = 0.0#
        Next

        Pconv = 1 / MyI.ConvG

        lsj = MyST.SurfaceL.GetUpperBound(0)
        rsj = 0
        ' Only the left water elevation is needed. Zexc and the right surface are not read.
        waterleftzone = MyST.Water.Z

        If MyST.Water.UseCustomSurface Then
            waterleftzone = MyST.Water.CustomSurface.Y_Surface(MyW.x)
        End If
        MyW.SvTL(0, MyN) = 0.0#
        MyW.SvTL(0, MyN) = 0.0#

        ' This adds the same top-of-wall surcharge from SVE as on the left side of the BASE
        ' routine.
        If wallTopEL < MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).Y Then
            addstress = Mod_DeepCalculator.SVE(P3.Slabs, MyN, MyW.x, wallTopEL, waterleftzone, 0, MyST, MyB, MyWinst, True, MyU, MySoils, DS, False, UseCustomLineMode, SoilCodes(0), False, P3)
            MyW.SvTL(0, MyN) += addstress
        End If

        Select Case MyB.Nlayers
            Case 1
                sl = 1

                For i = 1 To MyW.SvTL.GetUpperBound(0)
                    MyW.SvTL(i, MyN) = 0.0#
                    If MyW.EL(i) <= waterleftzone Then
                        gam = MySoils(MyB.MyLayers(sl).LayerIndx).gt / Pconv
                    Else
                        gam = MySoils(MyB.MyLayers(sl).LayerIndx).gd / Pconv
                    End If

                    If MyW.EL(i) < MyST.SurfaceL(lsj).Y Then
                        ' Depth is measured from the lower of the previous node and the last left
                        ' surface point, with the unit weight of the current node.
                        MyW.SvTL(i, MyN) = MyW.SvTL(i - 1, MyN) + gam * (Min(MyW.EL(i - 1), MyST.SurfaceL(lsj).Y) - MyW.EL(i))
                    End If
                Next
            Case Is > 1
                sl = 1

                ' The layer index only moves down and is clamped at Nlayers.
                For i = 1 To MyW.SvTL.GetUpperBound(0)

                    Do While sl + 1 <= MyB.Nlayers AndAlso MyW.EL(i) < MyB.MyLayers(sl + 1).EL
                        sl = sl + 1
                    Loop
                    sl = Min(sl, MyB.Nlayers)

                    If MyW.EL(i) <= waterleftzone Then
                        gam = MySoils(MyB.MyLayers(sl).LayerIndx).gt / Pconv
                    Else
                        gam = MySoils(MyB.MyLayers(sl).LayerIndx).gd / Pconv
                    End If

                    If MyW.EL(i) < MyST.SurfaceL(lsj).Y Then
                        MyW.SvTL(i, MyN) = MyW.SvTL(i - 1, MyN) + gam * (Min(MyW.EL(i - 1), MyST.SurfaceL(lsj).Y) - MyW.EL(i))
                    End If
                Next
        End Select

        ' Ponded water is handled as in the BASE routine. With g = 10 and ConvG = 1, water
        ' standing 1 above the surface adds 10 to nodes below the surface.
        If waterleftzone > MyST.SurfaceL(lsj).Y Then
            For i = 0 To MyW.EL.GetUpperBound(0)
                If MyW.EL(i) <= waterleftzone Then
                    addstress = (waterleftzone - MyST.SurfaceL(lsj).Y) * MyGWT.g / Pconv
                    For j = i To MyW.Nd
                        If MyW.EL(j) >= MyST.SurfaceL(lsj).Y Then
                            MyW.SvTL(j, MyN) = MyW.WpresL(j, MyN)
                        ElseIf MyW.EL(j) < MyST.SurfaceL(lsj).Y Then
                            MyW.SvTL(j, MyN) = MyW.SvTL(j, MyN) + addstress
                        End If
                    Next

                    Exit For
                End If
            Next
        End If


        If IncludeSlabsB = True Then
            Dim stressLeft As Double
            ' Slab stress at the wall's x is added at every node, and the value logged below is
            ' the one from node Nd.
            For i = 0 To MyW.Nd
                stressLeft = Slab_VerticalStressAtXZ(MyN, MyW.x, MyW.EL(i), DS, tempUserCode, P3.Slabs)
                MyW.SvTL(i, MyN) += stressLeft
            Next
            If stressLeft > 0.0 Then
                MyXML.Add_SimpleEqual("Slab weight at wall bottom on left side added to vertical stress, q", "slabs", Math.Round(stressLeft, 3), DS.ProjectInfo.UnitS)
            End If
        End If

        'if there is lining but push technology only
        If MyST.Water.UseLining Then
            MyXML.Add_SimpleText("Lining is used (excavation side does not permit water to pass).")
            ' A plugged left side under a lining removes the ponded surcharge from nodes at or
            ' below both the water and the last left surface point.
            If MyST.WaterIsPluggedLeft Then
                MyXML.Add_SimpleText("Left excavation side is plugged.")
                tempSurfE = MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).Y
                addstress = waterleftzone - tempSurfE
                addstress = Max(addstress, 0.0)
                addstress = addstress * MyGWT.g * MyI.ConvG
                If addstress > 0.0 Then
                    For i = 0 To MyW.Nd
                        If MyW.EL(i) <= waterleftzone And MyW.EL(i) <= tempSurfE Then
                            MyW.SvTL(i, MyN) += -addstress
                        End If
                    Next
                End If
            End If
        End If


        i = 0
        Dim rpL As Integer = MyW.SpLI(i).SoilIndex(MyN)

        ' Effective stress and sample logging follow the left half of the BASE routine's final
        ' loop, with lsj again starting from the surface index.
        For i = 0 To MyW.Nd
            MyW.SvL(i, MyN) = MyW.SvTL(i, MyN) - MyW.WpresL(i, MyN)
            If Not MyW.SpLJ(i).SoilIndex(MyN) = lsj Or i = MyW.Nd Then
                If Not MyW.SvL(i, MyN) = 0.0 Then
                    MyXML.Add_SimpleText("Sample vertical effective stress calculation on left wall side at El. " _
                           & Math.Round(MyW.EL(i), 3) & " " & DS.ProjectInfo.UnitL)

                    MyXML.Add_SimpleEqual("Total vertical stress on left side " & GREEK_Sigma, "v.total.L", Math.Round(MyW.SvTL(i, MyN), 3), DS.ProjectInfo.UnitS)
                    MyXML.Add_SimpleEqual("Water pressure on left side at point u", "water.L", Math.Round(MyW.WpresL(i, MyN), 3), DS.ProjectInfo.UnitS)
                    MyXML.Add_TwoParameterSubtract(GREEK_Sigma, "v.eff", GREEK_Sigma, "v.total.L", "u", "water.L", Math.Round(MyW.SvL(i, MyN), 3), DS.ProjectInfo.UnitS)
                End If
                lsj = MyW.SpLJ(i).SoilIndex(MyN)
            End If
        Next
    End Sub


End Module
