Imports VALRANO.MODsoils

Partial Module MOD_DeepCalculator

    ''' <summary>
    ''' Changes are made in place on the ByRef arguments: MyW's pressure entries at stage MyN, the
    ''' TempECHO text and the MyXML report, while MySoils, MyB and ST are only read. DR_Side = -1
    ''' works on the left arrays and DR_Side = 1 on the right. Any other value leaves everything
    ''' untouched apart from the blank line added to TempECHO. CheckAboveSubgrade decides whether
    ''' nodes at or above the reference elevation Ix are included.
    ''' </summary>
    Public Sub Drive_ShMIN_Clays(ByVal MyN As Integer, ByRef MyW As MOD_WallTemplate.WallResults, ByVal DR_Side As Integer, ByRef ST As MOD_StageClass.Stage, ByRef MyB As MOD_BoringClass.Boring, ByVal CheckAboveSubgrade As Boolean, ByRef MySoils() As MODsoils.Soil, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode, ByRef TempECHO As String, ByRef MySpaceS As String, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef MyI As MODprojectInfo.ProjectInformation)
        Dim i As Integer, j As Integer
        Dim Ix As Double, sh As Double
        Dim Mult As Double = 1
        ' Holds the soil index of the last clay block written to the report. It starts at -1 so
        ' the first clay hit always reports. It is shared by the I, J and layer-boundary checks
        ' across all nodes, so a block appears only when the clay soil differs from the one
        ' reported just before. A run of nodes in one clay gives one block, while alternating
        ' soils repeat their blocks.
        Dim PrevSoilIndex As Integer = -1
        ' Separates this section from whatever text the caller already has in TempECHO; it is
        ' added even when no clay is found.
        TempECHO &= vbCrLf
        'Compute Limiting Conditions
        If DR_Side = -1 Then
            ' The reference elevation for the left side is the Y of the first point of the right
            ' surface. Nodes below it are always checked; nodes at or above it only when
            ' CheckAboveSubgrade is True.
            Ix = ST.SurfaceR(0).Y
            ' The loop bound comes from SpLI, and the same index i is used into SpLJ, EL and SvL,
            ' so those arrays must have at least as many entries.
            For i = 0 To MyW.SpLI.GetUpperBound(0)
                ' Entries inactive at stage MyN are skipped entirely, so their R is left as it is.
                If MyW.SpLI(i).IsActive(MyN) Then
                    ' This branch handles nodes at or above Ix when the caller asked for them, and
                    ' the ElseIf handles nodes below Ix. A node at or above Ix with
                    ' CheckAboveSubgrade False falls through both and is left alone. Both branches
                    ' do the same calculation.
                    If MyW.EL(i) >= Ix And CheckAboveSubgrade Then
                        If MySoils(MyW.SpLI(i).SoilIndex(MyN)).SoilType = SoilType.CLAY Then
                            ' The floor is the larger of two limits applied in turn. Example: R =
                            ' 20, MinSh = 30, SvL = 100, MinK = 0.25 gives sh = 25, so R goes to
                            ' 30 here and stays 30 on the next Max. With R = 40, neither limit
                            ' changes it.
                            MyW.SpLI(i).R(MyN) = Math.Max(MyW.SpLI(i).R(MyN), MySoils(MyW.SpLI(i).SoilIndex(MyN)).MinSh)
                            ' sh is also passed into the report below, so it must be computed
                            ' before the XML calls.
                            sh = MyW.SvL(i, MyN) * MySoils(MyW.SpLI(i).SoilIndex(MyN)).MinK
                            MyW.SpLI(i).R(MyN) = Math.Max(MyW.SpLI(i).R(MyN), sh)
                            ' The report is written only when the clay soil changes, but the
                            ' pressure itself is raised on every clay entry regardless.
                            If PrevSoilIndex <> MyW.SpLI(i).SoilIndex(MyN) Then
                                ' Values are rounded to three decimals for display only; R keeps
                                ' the unrounded result.
                                TempECHO &= MySpaceS & vbTab & "* Minimum Pressure for Clays: min sh' = " & Math.Round(MySoils(MyW.SpLI(i).SoilIndex(MyN)).MinSh, 3) & MyI.UnitS & vbCrLf
                                TempECHO &= MySpaceS & vbTab & "* Minimum ka for Clays: ka = " & Math.Round(MySoils(MyW.SpLI(i).SoilIndex(MyN)).MinK, 3) & vbCrLf
                                ' The elevation quoted is the node where this soil was first met
                                ' in the current run, not every node it covers.
                                Call MyXML.Add_SimpleText("Minimum pressures for clays at El. " & Math.Round(MyW.EL(i), 3) & MyI.UnitL & ", soil type: " & MySoils(MyW.SpLI(i).SoilIndex(MyN)).Name)
                                Call MyXML.Add_SimpleEqual("Minimum lateral pressure " & GREEK_Sigma, "min", CStr(Math.Round(MySoils(MyW.SpLI(i).SoilIndex(MyN)).MinSh, 3)), MyI.UnitS)
                                Call MyXML.Add_SimpleEqual("Minimum lateral pressure K", "a.min", CStr(Math.Round(MySoils(MyW.SpLI(i).SoilIndex(MyN)).MinK, 3)), " ")
                                ' The multiply step is reported with the unrounded sh as its
                                ' result, and with K and the vertical effective stress as rounded
                                ' text.
                                Call MyXML.Add_TwoParameterMultiply("Thus from Ka.min " & GREEK_Sigma, "h.min", "K", "h.min", GREEK_Sigma, "v.eff", sh, MyI.UnitS, CStr(Math.Round(MySoils(MyW.SpLI(i).SoilIndex(MyN)).MinK, 3)), Math.Round(MyW.SvL(i, MyN), 3) & MyI.UnitS)
                                ' This is an exact floating comparison after the Max calls, so
                                ' "controls" is written whenever the final R equals one of the two
                                ' limits, including when the incoming R already equalled it. In
                                ' the example above, R = 30 equals MinSh and "controls" is
                                ' written; with R = 40, "does not control" is written.
                                If MyW.SpLI(i).R(MyN) = sh Or MyW.SpLI(i).R(MyN) = MySoils(MyW.SpLI(i).SoilIndex(MyN)).MinSh Then
                                    Call MyXML.Add_SimpleEqual("Minimum lateral pressure controls " & GREEK_Sigma, "h", CStr(Math.Round(MyW.SpLI(i).R(MyN), 3)), MyI.UnitS)
                                Else
                                    Call MyXML.Add_SimpleEqual("Minimum lateral pressure does not control " & GREEK_Sigma, "h", CStr(Math.Round(MyW.SpLI(i).R(MyN), 3)), MyI.UnitS)
                                End If
                                PrevSoilIndex = MyW.SpLI(i).SoilIndex(MyN)
                            End If
                        End If
                    ElseIf MyW.EL(i) < Ix Then
                        ' Below Ix every active clay entry gets the floor, independent of
                        ' CheckAboveSubgrade.
                        If MySoils(MyW.SpLI(i).SoilIndex(MyN)).SoilType = SoilType.CLAY Then
                            MyW.SpLI(i).R(MyN) = Math.Max(MyW.SpLI(i).R(MyN), MySoils(MyW.SpLI(i).SoilIndex(MyN)).MinSh)
                            sh = MyW.SvL(i, MyN) * MySoils(MyW.SpLI(i).SoilIndex(MyN)).MinK
                            MyW.SpLI(i).R(MyN) = Math.Max(MyW.SpLI(i).R(MyN), sh)
                            If PrevSoilIndex <> MyW.SpLI(i).SoilIndex(MyN) Then
                                TempECHO &= MySpaceS & vbTab & "* Minimum Pressure for Clays: min sh' = " & Math.Round(MySoils(MyW.SpLI(i).SoilIndex(MyN)).MinSh, 3) & MyI.UnitS & vbCrLf
                                TempECHO &= MySpaceS & vbTab & "* Minimum ka for Clays: ka = " & Math.Round(MySoils(MyW.SpLI(i).SoilIndex(MyN)).MinK, 3) & vbCrLf
                                ' Here the index is stored before the XML lines rather than after
                                ' them; the result is the same because nothing in between reads
                                ' it.
                                PrevSoilIndex = MyW.SpLI(i).SoilIndex(MyN)
                                Call MyXML.Add_SimpleText("Minimum pressures for clays at El. " & Math.Round(MyW.EL(i), 3) & MyI.UnitL & ", soil type: " & MySoils(MyW.SpLI(i).SoilIndex(MyN)).Name)
                                Call MyXML.Add_SimpleEqual("Minimum lateral pressure " & GREEK_Sigma, "min", CStr(Math.Round(MySoils(MyW.SpLI(i).SoilIndex(MyN)).MinSh, 3)), MyI.UnitS)
                                Call MyXML.Add_SimpleEqual("Minimum lateral pressure K", "a.min", CStr(Math.Round(MySoils(MyW.SpLI(i).SoilIndex(MyN)).MinK, 3)), " ")
                                Call MyXML.Add_TwoParameterMultiply("Thus from Ka.min " & GREEK_Sigma, "h.min", "K", "h.min", GREEK_Sigma, "v.eff", sh, MyI.UnitS, CStr(Math.Round(MySoils(MyW.SpLI(i).SoilIndex(MyN)).MinK, 3)), Math.Round(MyW.SvL(i, MyN), 3) & MyI.UnitS)
                                If MyW.SpLI(i).R(MyN) = sh Or MyW.SpLI(i).R(MyN) = MySoils(MyW.SpLI(i).SoilIndex(MyN)).MinSh Then
                                    Call MyXML.Add_SimpleEqual("Minimum lateral pressure controls " & GREEK_Sigma, "h", CStr(Math.Round(MyW.SpLI(i).R(MyN), 3)), MyI.UnitS)
                                Else
                                    Call MyXML.Add_SimpleEqual("Minimum lateral pressure does not control " & GREEK_Sigma, "h", CStr(Math.Round(MyW.SpLI(i).R(MyN), 3)), MyI.UnitS)
                                End If
                            End If
                        End If
                    End If
                End If 'I IS ACTIVE
                If MyW.SpLJ(i).IsActive(MyN) Then
                    If MyW.EL(i) >= Ix And CheckAboveSubgrade Then
                        If MySoils(MyW.SpLJ(i).SoilIndex(MyN)).SoilType = SoilType.CLAY Then
                            MyW.SpLJ(i).R(MyN) = Math.Max(MyW.SpLJ(i).R(MyN), MySoils(MyW.SpLJ(i).SoilIndex(MyN)).MinSh)
                            sh = MyW.SvL(i, MyN) * MySoils(MyW.SpLJ(i).SoilIndex(MyN)).MinK
                            MyW.SpLJ(i).R(MyN) = Math.Max(MyW.SpLJ(i).R(MyN), sh)
                            If PrevSoilIndex <> MyW.SpLJ(i).SoilIndex(MyN) Then
                                TempECHO &= MySpaceS & vbTab & "* Minimum Pressure for Clays: min sh' = " & Math.Round(MySoils(MyW.SpLJ(i).SoilIndex(MyN)).MinSh, 3) & MyI.UnitS & vbCrLf
                                TempECHO &= MySpaceS & vbTab & "* Minimum ka for Clays: ka = " & Math.Round(MySoils(MyW.SpLJ(i).SoilIndex(MyN)).MinK, 3) & vbCrLf
                                PrevSoilIndex = MyW.SpLJ(i).SoilIndex(MyN)
                                Call MyXML.Add_SimpleText("Minimum pressures for clays at El. " & Math.Round(MyW.EL(i), 3) & MyI.UnitL & ", soil type: " & MySoils(MyW.SpLJ(i).SoilIndex(MyN)).Name)
                                Call MyXML.Add_SimpleEqual("Minimum lateral pressure " & GREEK_Sigma, "min", CStr(Math.Round(MySoils(MyW.SpLJ(i).SoilIndex(MyN)).MinSh, 3)), MyI.UnitS)
                                Call MyXML.Add_SimpleEqual("Minimum lateral pressure K", "a.min", CStr(Math.Round(MySoils(MyW.SpLJ(i).SoilIndex(MyN)).MinK, 3)), " ")
                                Call MyXML.Add_TwoParameterMultiply("Thus from Ka.min " & GREEK_Sigma, "h.min", "K", "h.min", GREEK_Sigma, "v.eff", sh, MyI.UnitS, CStr(Math.Round(MySoils(MyW.SpLJ(i).SoilIndex(MyN)).MinK, 3)), Math.Round(MyW.SvL(i, MyN), 3) & MyI.UnitS)
                                If MyW.SpLJ(i).R(MyN) = sh Or MyW.SpLJ(i).R(MyN) = MySoils(MyW.SpLJ(i).SoilIndex(MyN)).MinSh Then
                                    Call MyXML.Add_SimpleEqual("Minimum lateral pressure controls " & GREEK_Sigma, "h", CStr(Math.Round(MyW.SpLJ(i).R(MyN), 3)), MyI.UnitS)
                                Else
                                    Call MyXML.Add_SimpleEqual("Minimum lateral pressure does not control " & GREEK_Sigma, "h", CStr(Math.Round(MyW.SpLJ(i).R(MyN), 3)), MyI.UnitS)
                                End If
                            End If
                        End If
                    ElseIf MyW.EL(i) < Ix Then
                        If MySoils(MyW.SpLJ(i).SoilIndex(MyN)).SoilType = SoilType.CLAY Then
                            MyW.SpLJ(i).R(MyN) = Math.Max(MyW.SpLJ(i).R(MyN), MySoils(MyW.SpLJ(i).SoilIndex(MyN)).MinSh)
                            sh = MyW.SvL(i, MyN) * MySoils(MyW.SpLJ(i).SoilIndex(MyN)).MinK
                            MyW.SpLJ(i).R(MyN) = Math.Max(MyW.SpLJ(i).R(MyN), sh)
                            If PrevSoilIndex <> MyW.SpLJ(i).SoilIndex(MyN) Then
                                TempECHO &= MySpaceS & vbTab & "* Minimum Pressure for Clays: min sh' = " & Math.Round(MySoils(MyW.SpLJ(i).SoilIndex(MyN)).MinSh, 3) & MyI.UnitS & vbCrLf
                                TempECHO &= MySpaceS & vbTab & "* Minimum ka for Clays: ka = " & Math.Round(MySoils(MyW.SpLJ(i).SoilIndex(MyN)).MinK, 3) & vbCrLf
                                PrevSoilIndex = MyW.SpLJ(i).SoilIndex(MyN)
                                Call MyXML.Add_SimpleText("Minimum pressures for clays at El. " & Math.Round(MyW.EL(i), 3) & MyI.UnitL & ", soil type: " & MySoils(MyW.SpLJ(i).SoilIndex(MyN)).Name)
                                Call MyXML.Add_SimpleEqual("Minimum lateral pressure " & GREEK_Sigma, "min", CStr(Math.Round(MySoils(MyW.SpLJ(i).SoilIndex(MyN)).MinSh, 3)), MyI.UnitS)
                                Call MyXML.Add_SimpleEqual("Minimum lateral pressure K", "a.min", CStr(Math.Round(MySoils(MyW.SpLJ(i).SoilIndex(MyN)).MinK, 3)), " ")
                                Call MyXML.Add_TwoParameterMultiply("Thus from Ka.min " & GREEK_Sigma, "h.min", "K", "h.min", GREEK_Sigma, "v.eff", sh, MyI.UnitS, CStr(Math.Round(MySoils(MyW.SpLJ(i).SoilIndex(MyN)).MinK, 3)), Math.Round(MyW.SvL(i, MyN), 3) & MyI.UnitS)
                                If MyW.SpLJ(i).R(MyN) = sh Or MyW.SpLJ(i).R(MyN) = MySoils(MyW.SpLJ(i).SoilIndex(MyN)).MinSh Then
                                    Call MyXML.Add_SimpleEqual("Minimum lateral pressure controls " & GREEK_Sigma, "h", CStr(Math.Round(MyW.SpLJ(i).R(MyN), 3)), MyI.UnitS)
                                Else
                                    Call MyXML.Add_SimpleEqual("Minimum lateral pressure does not control " & GREEK_Sigma, "h", CStr(Math.Round(MyW.SpLJ(i).R(MyN), 3)), MyI.UnitS)
                                End If
                            End If
                        End If
                    End If
                End If 'J IS ACTIVE

                ' With more than one boring layer, a node whose elevation equals a layer boundary
                ' also gets the clay floor of that layer's soil on its J entry. That soil is taken
                ' from the boring rather than from the entry's own SoilIndex.
                If MyB.Nlayers > 1 Then
                    If MyW.EL(i) > Ix And Not CheckAboveSubgrade Then
                    Else
                        ' Layer 1 is never tested: only layers 2 through Nlayers are matched, and
                        ' MyLayers is read with these indexes directly.
                        For j = 2 To MyB.Nlayers
                            ' This is exact Double equality, so a boundary is matched only when
                            ' the node elevation and the layer elevation are identical values.
                            If MyW.EL(i) = MyB.MyLayers(j).EL() Then
                                If MySoils(MyB.MyLayers(j).LayerIndx()).SoilType = SoilType.CLAY Then
                                    ' The floor is applied to SpLJ(i) without looking at its
                                    ' IsActive flag, using SvL at this node and the layer's soil.
                                    ' The Max calls mean this can only raise R further.
                                    MyW.SpLJ(i).R(MyN) = Math.Max(MyW.SpLJ(i).R(MyN), MySoils(MyB.MyLayers(j).LayerIndx()).MinSh)
                                    sh = MyW.SvL(i, MyN) * MySoils(MyB.MyLayers(j).LayerIndx()).MinK
                                    MyW.SpLJ(i).R(MyN) = Math.Max(MyW.SpLJ(i).R(MyN), sh)
                                    ' The layer's soil index shares PrevSoilIndex with the entry
                                    ' checks, so no block is written when that soil was just
                                    ' reported for the J entry.
                                    If PrevSoilIndex <> MyB.MyLayers(j).LayerIndx() Then
                                        TempECHO &= MySpaceS & vbTab & "* Minimum Pressure for Clays: min sh' = " & Math.Round(MySoils(MyB.MyLayers(j).LayerIndx()).MinSh, 3) & MyI.UnitS & vbCrLf
                                        TempECHO &= MySpaceS & vbTab & "* Minimum ka for Clays: ka = " & Math.Round(MySoils(MyB.MyLayers(j).LayerIndx()).MinK, 3) & vbCrLf
                                        PrevSoilIndex = MyB.MyLayers(j).LayerIndx()
                                        Call MyXML.Add_SimpleText("Minimum pressures for clays at El. " & Math.Round(MyW.EL(i), 3) & MyI.UnitL & ", soil type: " & MySoils(MyB.MyLayers(j).LayerIndx()).Name)
                                        Call MyXML.Add_SimpleEqual("Minimum lateral pressure " & GREEK_Sigma, "min", CStr(Math.Round(MySoils(MyB.MyLayers(j).LayerIndx()).MinSh, 3)), MyI.UnitS)
                                        Call MyXML.Add_SimpleEqual("Minimum lateral pressure K", "a.min", CStr(Math.Round(MySoils(MyB.MyLayers(j).LayerIndx()).MinK, 3)), " ")
                                        Call MyXML.Add_TwoParameterMultiply("Thus from Ka.min " & GREEK_Sigma, "h.min", "K", "h.min", GREEK_Sigma, "v.eff", sh, MyI.UnitS, CStr(Math.Round(MySoils(MyB.MyLayers(j).LayerIndx()).MinK, 3)), Math.Round(MyW.SvL(i, MyN), 3) & MyI.UnitS)
                                        ' As in the entry checks, "controls" is written only when
                                        ' R ended equal to MinSh or sh. An R already raised higher
                                        ' at this node by the J check counts as not controlling.
                                        If MyW.SpLJ(i).R(MyN) = sh Or MyW.SpLJ(i).R(MyN) = MySoils(MyB.MyLayers(j).LayerIndx()).MinSh Then
                                            Call MyXML.Add_SimpleEqual("Minimum lateral pressure controls " & GREEK_Sigma, "h", CStr(Math.Round(MyW.SpLJ(i).R(MyN), 3)), MyI.UnitS)
                                        Else
                                            Call MyXML.Add_SimpleEqual("Minimum lateral pressure does not control " & GREEK_Sigma, "h", CStr(Math.Round(MyW.SpLJ(i).R(MyN), 3)), MyI.UnitS)
                                        End If
                                    End If
                                End If
                                ' The loop stops at the first layer whose elevation matches,
                                ' whether or not its soil is clay, so at most one layer boundary
                                ' is applied per node.
                                Exit For
                            End If
                        Next
                    End If
                End If
            Next i
        ElseIf DR_Side = 1 Then
            ' For the right side, the reference elevation is the Y of the last point of the left
            ' surface. The rest of this branch mirrors the left one, using SpRI, SpRJ and SvR.
            Ix = ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y
            ' The bound is taken from SpRI; SpRJ, EL and SvR are indexed with the same i.
            For i = 0 To MyW.SpRI.GetUpperBound(0)
                If MyW.SpRI(i).IsActive(MyN) Then
                    If MyW.EL(i) >= Ix And CheckAboveSubgrade Then
                        If MySoils(MyW.SpRI(i).SoilIndex(MyN)).SoilType = SoilType.CLAY Then
                            MyW.SpRI(i).R(MyN) = Math.Max(MyW.SpRI(i).R(MyN), MySoils(MyW.SpRI(i).SoilIndex(MyN)).MinSh)
                            ' This is the same floor as on the left: with SvR = 80 and MinK = 0.3,
                            ' sh = 24, and R becomes the largest of R, MinSh and 24.
                            sh = MyW.SvR(i, MyN) * MySoils(MyW.SpRI(i).SoilIndex(MyN)).MinK
                            MyW.SpRI(i).R(MyN) = Math.Max(MyW.SpRI(i).R(MyN), sh)
                            If PrevSoilIndex <> MyW.SpRI(i).SoilIndex(MyN) Then
                                TempECHO &= MySpaceS & vbTab & "* Minimum Pressure for Clays: min sh' = " & Math.Round(MySoils(MyW.SpRI(i).SoilIndex(MyN)).MinSh, 3) & MyI.UnitS & vbCrLf
                                TempECHO &= MySpaceS & vbTab & "* Minimum ka for Clays: ka = " & Math.Round(MySoils(MyW.SpRI(i).SoilIndex(MyN)).MinK, 3) & vbCrLf
                                PrevSoilIndex = MyW.SpRI(i).SoilIndex(MyN)
                                Call MyXML.Add_SimpleText("Minimum pressures for clays at El. " & Math.Round(MyW.EL(i), 3) & MyI.UnitL & ", soil type: " & MySoils(MyW.SpRI(i).SoilIndex(MyN)).Name)
                                Call MyXML.Add_SimpleEqual("Minimum lateral pressure " & GREEK_Sigma, "min", CStr(Math.Round(MySoils(MyW.SpRI(i).SoilIndex(MyN)).MinSh, 3)), MyI.UnitS)
                                Call MyXML.Add_SimpleEqual("Minimum lateral pressure K", "a.min", CStr(Math.Round(MySoils(MyW.SpRI(i).SoilIndex(MyN)).MinK, 3)), " ")
                                Call MyXML.Add_TwoParameterMultiply("Thus from Ka.min " & GREEK_Sigma, "h.min", "K", "h.min", GREEK_Sigma, "v.eff", sh, MyI.UnitS, CStr(Math.Round(MySoils(MyW.SpRI(i).SoilIndex(MyN)).MinK, 3)), Math.Round(MyW.SvR(i, MyN), 3) & MyI.UnitS)
                                If MyW.SpRI(i).R(MyN) = sh Or MyW.SpRI(i).R(MyN) = MySoils(MyW.SpRI(i).SoilIndex(MyN)).MinSh Then
                                    Call MyXML.Add_SimpleEqual("Minimum lateral pressure controls " & GREEK_Sigma, "h", CStr(Math.Round(MyW.SpRI(i).R(MyN), 3)), MyI.UnitS)
                                Else
                                    Call MyXML.Add_SimpleEqual("Minimum lateral pressure does not control " & GREEK_Sigma, "h", CStr(Math.Round(MyW.SpRI(i).R(MyN), 3)), MyI.UnitS)
                                End If
                            End If
                        End If
                    ElseIf MyW.EL(i) < Ix Then
                        ' Nodes below Ix are always checked, as on the left.
                        If MySoils(MyW.SpRI(i).SoilIndex(MyN)).SoilType = SoilType.CLAY Then
                            MyW.SpRI(i).R(MyN) = Math.Max(MyW.SpRI(i).R(MyN), MySoils(MyW.SpRI(i).SoilIndex(MyN)).MinSh)
                            sh = MyW.SvR(i, MyN) * MySoils(MyW.SpRI(i).SoilIndex(MyN)).MinK
                            MyW.SpRI(i).R(MyN) = Math.Max(MyW.SpRI(i).R(MyN), sh)
                            If PrevSoilIndex <> MyW.SpRI(i).SoilIndex(MyN) Then
                                TempECHO &= MySpaceS & vbTab & "* Minimum Pressure for Clays: min sh' = " & Math.Round(MySoils(MyW.SpRI(i).SoilIndex(MyN)).MinSh, 3) & MyI.UnitS & vbCrLf
                                TempECHO &= MySpaceS & vbTab & "* Minimum ka for Clays: ka = " & Math.Round(MySoils(MyW.SpRI(i).SoilIndex(MyN)).MinK, 3) & vbCrLf
                                PrevSoilIndex = MyW.SpRI(i).SoilIndex(MyN)
                                Call MyXML.Add_SimpleText("Minimum pressures for clays at El. " & Math.Round(MyW.EL(i), 3) & MyI.UnitL & ", soil type: " & MySoils(MyW.SpRI(i).SoilIndex(MyN)).Name)
                                Call MyXML.Add_SimpleEqual("Minimum lateral pressure " & GREEK_Sigma, "min", CStr(Math.Round(MySoils(MyW.SpRI(i).SoilIndex(MyN)).MinSh, 3)), MyI.UnitS)
                                Call MyXML.Add_SimpleEqual("Minimum lateral pressure K", "a.min", CStr(Math.Round(MySoils(MyW.SpRI(i).SoilIndex(MyN)).MinK, 3)), " ")
                                Call MyXML.Add_TwoParameterMultiply("Thus from Ka.min " & GREEK_Sigma, "h.min", "K", "h.min", GREEK_Sigma, "v.eff", sh, MyI.UnitS, CStr(Math.Round(MySoils(MyW.SpRI(i).SoilIndex(MyN)).MinK, 3)), Math.Round(MyW.SvR(i, MyN), 3) & MyI.UnitS)
                                If MyW.SpRI(i).R(MyN) = sh Or MyW.SpRI(i).R(MyN) = MySoils(MyW.SpRI(i).SoilIndex(MyN)).MinSh Then
                                    Call MyXML.Add_SimpleEqual("Minimum lateral pressure controls " & GREEK_Sigma, "h", CStr(Math.Round(MyW.SpRI(i).R(MyN), 3)), MyI.UnitS)
                                Else
                                    Call MyXML.Add_SimpleEqual("Minimum lateral pressure does not control " & GREEK_Sigma, "h", CStr(Math.Round(MyW.SpRI(i).R(MyN), 3)), MyI.UnitS)
                                End If
                            End If
                        End If
                    End If
                End If 'I IS ACTIVE
                ' The right J entry is handled like SpLJ on the left, sharing PrevSoilIndex with
                ' the SpRI check just above.
                If MyW.SpRJ(i).IsActive(MyN) Then
                    If MyW.EL(i) >= Ix And CheckAboveSubgrade Then
                        If MySoils(MyW.SpRJ(i).SoilIndex(MyN)).SoilType = SoilType.CLAY Then
                            MyW.SpRJ(i).R(MyN) = Math.Max(MyW.SpRJ(i).R(MyN), MySoils(MyW.SpRJ(i).SoilIndex(MyN)).MinSh)
                            sh = MyW.SvR(i, MyN) * MySoils(MyW.SpRJ(i).SoilIndex(MyN)).MinK
                            MyW.SpRJ(i).R(MyN) = Math.Max(MyW.SpRJ(i).R(MyN), sh)
                            If PrevSoilIndex <> MyW.SpRJ(i).SoilIndex(MyN) Then
                                TempECHO &= MySpaceS & vbTab & "* Minimum Pressure for Clays: min sh' = " & Math.Round(MySoils(MyW.SpRJ(i).SoilIndex(MyN)).MinSh, 3) & MyI.UnitS & vbCrLf
                                TempECHO &= MySpaceS & vbTab & "* Minimum ka for Clays: ka = " & Math.Round(MySoils(MyW.SpRJ(i).SoilIndex(MyN)).MinK, 3) & vbCrLf
                                PrevSoilIndex = MyW.SpRJ(i).SoilIndex(MyN)
                                Call MyXML.Add_SimpleText("Minimum pressures for clays at El. " & Math.Round(MyW.EL(i), 3) & MyI.UnitL & ", soil type: " & MySoils(MyW.SpRJ(i).SoilIndex(MyN)).Name)
                                Call MyXML.Add_SimpleEqual("Minimum lateral pressure " & GREEK_Sigma, "min", CStr(Math.Round(MySoils(MyW.SpRJ(i).SoilIndex(MyN)).MinSh, 3)), MyI.UnitS)
                                Call MyXML.Add_SimpleEqual("Minimum lateral pressure K", "a.min", CStr(Math.Round(MySoils(MyW.SpRJ(i).SoilIndex(MyN)).MinK, 3)), " ")
                                Call MyXML.Add_TwoParameterMultiply("Thus from Ka.min " & GREEK_Sigma, "h.min", "K", "h.min", GREEK_Sigma, "v.eff", sh, MyI.UnitS, CStr(Math.Round(MySoils(MyW.SpRJ(i).SoilIndex(MyN)).MinK, 3)), Math.Round(MyW.SvR(i, MyN), 3) & MyI.UnitS)
                                If MyW.SpRJ(i).R(MyN) = sh Or MyW.SpRJ(i).R(MyN) = MySoils(MyW.SpRJ(i).SoilIndex(MyN)).MinSh Then
                                    Call MyXML.Add_SimpleEqual("Minimum lateral pressure controls " & GREEK_Sigma, "h", CStr(Math.Round(MyW.SpRJ(i).R(MyN), 3)), MyI.UnitS)
                                Else
                                    Call MyXML.Add_SimpleEqual("Minimum lateral pressure does not control " & GREEK_Sigma, "h", CStr(Math.Round(MyW.SpRJ(i).R(MyN), 3)), MyI.UnitS)
                                End If
                            End If
                        End If
                    ElseIf MyW.EL(i) < Ix Then
                        If MySoils(MyW.SpRJ(i).SoilIndex(MyN)).SoilType = SoilType.CLAY Then
                            MyW.SpRJ(i).R(MyN) = Math.Max(MyW.SpRJ(i).R(MyN), MySoils(MyW.SpRJ(i).SoilIndex(MyN)).MinSh)
                            sh = MyW.SvR(i, MyN) * MySoils(MyW.SpRJ(i).SoilIndex(MyN)).MinK
                            MyW.SpRJ(i).R(MyN) = Math.Max(MyW.SpRJ(i).R(MyN), sh)
                            If PrevSoilIndex <> MyW.SpRJ(i).SoilIndex(MyN) Then
                                TempECHO &= MySpaceS & vbTab & "* Minimum Pressure for Clays: min sh' = " & Math.Round(MySoils(MyW.SpRJ(i).SoilIndex(MyN)).MinSh, 3) & MyI.UnitS & vbCrLf
                                TempECHO &= MySpaceS & vbTab & "* Minimum ka for Clays: ka = " & Math.Round(MySoils(MyW.SpRJ(i).SoilIndex(MyN)).MinK, 3) & vbCrLf
                                PrevSoilIndex = MyW.SpRJ(i).SoilIndex(MyN)
                                Call MyXML.Add_SimpleText("Minimum pressures for clays at El. " & Math.Round(MyW.EL(i), 3) & MyI.UnitL & ", soil type: " & MySoils(MyW.SpRJ(i).SoilIndex(MyN)).Name)
                                Call MyXML.Add_SimpleEqual("Minimum lateral pressure " & GREEK_Sigma, "min", CStr(Math.Round(MySoils(MyW.SpRJ(i).SoilIndex(MyN)).MinSh, 3)), MyI.UnitS)
                                Call MyXML.Add_SimpleEqual("Minimum lateral pressure K", "a.min", CStr(Math.Round(MySoils(MyW.SpRJ(i).SoilIndex(MyN)).MinK, 3)), " ")
                                Call MyXML.Add_TwoParameterMultiply("Thus from Ka.min " & GREEK_Sigma, "h.min", "K", "h.min", GREEK_Sigma, "v.eff", sh, MyI.UnitS, CStr(Math.Round(MySoils(MyW.SpRJ(i).SoilIndex(MyN)).MinK, 3)), Math.Round(MyW.SvR(i, MyN), 3) & MyI.UnitS)
                                If MyW.SpRJ(i).R(MyN) = sh Or MyW.SpRJ(i).R(MyN) = MySoils(MyW.SpRJ(i).SoilIndex(MyN)).MinSh Then
                                    Call MyXML.Add_SimpleEqual("Minimum lateral pressure controls " & GREEK_Sigma, "h", CStr(Math.Round(MyW.SpRJ(i).R(MyN), 3)), MyI.UnitS)
                                Else
                                    Call MyXML.Add_SimpleEqual("Minimum lateral pressure does not control " & GREEK_Sigma, "h", CStr(Math.Round(MyW.SpRJ(i).R(MyN), 3)), MyI.UnitS)
                                End If
                            End If
                        End If
                    End If
                End If 'J IS ACTIVE
                ' This is the layer-boundary pass for the right side, writing to SpRJ and using
                ' SvR.
                If MyB.Nlayers > 1 Then
                    ' The skip rule is the same as on the left: only nodes strictly above Ix are
                    ' excluded, and only when CheckAboveSubgrade is False.
                    If MyW.EL(i) > Ix And Not CheckAboveSubgrade Then
                    Else
                        For j = 2 To MyB.Nlayers
                            ' The elevation match is exact, against layers 2 to Nlayers, as on the
                            ' left.
                            If MyW.EL(i) = MyB.MyLayers(j).EL() Then
                                If MySoils(MyB.MyLayers(j).LayerIndx()).SoilType = SoilType.CLAY Then
                                    ' SpRJ(i) is raised here regardless of its active flag at
                                    ' stage MyN.
                                    MyW.SpRJ(i).R(MyN) = Math.Max(MyW.SpRJ(i).R(MyN), MySoils(MyB.MyLayers(j).LayerIndx()).MinSh)
                                    sh = MyW.SvR(i, MyN) * MySoils(MyB.MyLayers(j).LayerIndx()).MinK
                                    MyW.SpRJ(i).R(MyN) = Math.Max(MyW.SpRJ(i).R(MyN), sh)
                                    If PrevSoilIndex <> MyB.MyLayers(j).LayerIndx() Then
                                        TempECHO &= MySpaceS & vbTab & "* Minimum Pressure for Clays: min sh' = " & Math.Round(MySoils(MyB.MyLayers(j).LayerIndx()).MinSh, 3) & MyI.UnitS & vbCrLf
                                        TempECHO &= MySpaceS & vbTab & "* Minimum ka for Clays: ka = " & Math.Round(MySoils(MyB.MyLayers(j).LayerIndx()).MinK, 3) & vbCrLf
                                        PrevSoilIndex = MyB.MyLayers(j).LayerIndx()
                                        Call MyXML.Add_SimpleText("Minimum pressures for clays at El. " & Math.Round(MyW.EL(i), 3) & MyI.UnitL & ", soil type: " & MySoils(MyB.MyLayers(j).LayerIndx()).Name)
                                        Call MyXML.Add_SimpleEqual("Minimum lateral pressure " & GREEK_Sigma, "min", CStr(Math.Round(MySoils(MyB.MyLayers(j).LayerIndx()).MinSh, 3)), MyI.UnitS)
                                        Call MyXML.Add_SimpleEqual("Minimum lateral pressure K", "a.min", CStr(Math.Round(MySoils(MyB.MyLayers(j).LayerIndx()).MinK, 3)), " ")
                                        ' The report lines quote SvR as the vertical effective
                                        ' stress for this boundary.
                                        Call MyXML.Add_TwoParameterMultiply("Thus from Ka.min " & GREEK_Sigma, "h.min", "K", "h.min", GREEK_Sigma, "v.eff", sh, MyI.UnitS, CStr(Math.Round(MySoils(MyB.MyLayers(j).LayerIndx()).MinK, 3)), Math.Round(MyW.SvR(i, MyN), 3) & MyI.UnitS)
                                        If MyW.SpRJ(i).R(MyN) = sh Or MyW.SpRJ(i).R(MyN) = MySoils(MyB.MyLayers(j).LayerIndx()).MinSh Then
                                            Call MyXML.Add_SimpleEqual("Minimum lateral pressure controls " & GREEK_Sigma, "h", CStr(Math.Round(MyW.SpRJ(i).R(MyN), 3)), MyI.UnitS)
                                        Else
                                            Call MyXML.Add_SimpleEqual("Minimum lateral pressure does not control " & GREEK_Sigma, "h", CStr(Math.Round(MyW.SpRJ(i).R(MyN), 3)), MyI.UnitS)
                                        End If
                                    End If
                                End If
                                ' Only the first matching layer is used; later layers at the same
                                ' elevation are not checked.
                                Exit For
                            End If
                        Next
                    End If
                End If
            Next i
        End If
    End Sub

End Module
