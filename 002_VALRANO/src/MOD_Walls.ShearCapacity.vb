' Computes the shear capacity of a wall at each result node and then the shear demand-to-capacity
' ratio. Update_WallCapacity_V chooses a capacity routine from the wall type. It then divides the
' capacities by a factor of safety through Vcap_DIVIDE, optionally runs the minimum-reinforcement
' and stirrup-spacing checks, and finally fills StressCheckV. Results live in WallResults arrays
' indexed by node and by the MyN column. VultL is used against non-positive shear and VultR
' against positive shear. FS_Wall_Shear_GFRP and FS_Wall_Moment_GFRP adjust safety factors for
' GFRP walls, while Vcapacity_SlurryWall, VSPtimber_Wall and Tall_Steel compute capacities or
' design stresses for specific materials.
Imports VALRANO.Mod_Math
Imports VALRANO.ModMain
Imports Networker
Partial Module MOD_Walls
#Region "    --- Calculation of wall shear capacity ---"

    ''' <summary>
    ''' Fills Wres.VultL and Wres.VultR for column MyN and then Wres.StressCheckV. When UseRT_Wall
    ''' is True, the retaining-wall path runs no matter what MyW.WallType is. Capacities must be
    ''' written before the division and the ratio loop, because both read them.
    ''' </summary>
    Public Sub Update_WallCapacity_V(ByRef MyW As Wall, ByRef MyP() As Double, ByVal MyN As Integer, ByVal MyU As Integer, ByRef DS As DesignSection, ByVal Windex As Integer, ByRef UseWallFS As Boolean, ByVal FSwall As Double, ByRef ConcCodeIndex1 As Integer, ByRef Wres As WallResults, ByRef UseRT_Wall As Boolean, ByRef P3 As Project3D_Deep)
        Dim MyS As General_SoilCode
        Dim TEMP_Min_WPV As Double
        Dim a As Integer
        Dim CheckConcShearSpacing As Boolean = False
        Dim TEMP_HighSeismicRegion As Boolean = False
        ' MyS is filled by Return_TempUserCode. Its first entry's IsService flag is later handed
        ' to the concrete, secant and GFRP routines.
        DS.Return_TempUserCode(MyN, MyS)
        Dim IsService As Boolean = MyS.S(0).IsService
        Dim FS_USE As Double
        ' The factor is taken from FSwall and passed through the GFRP rule before the capacity is
        ' computed. Vcap_DIVIDE then divides the finished capacities.
        If UseRT_Wall Then
            FS_USE = FSwall
            FS_USE = FS_Wall_Shear_GFRP(MyW, FS_USE, IsService)
            MOD_RT_WALL.Vcapacity_RetainingWall(Wres, MyP, MyN, MyU, DS, DS.Staging(Windex).RT_Wal, Concretecodes(DS.ConcCodeIndex), P3)
            If UseWallFS Then
                ' The division is skipped when the factor is exactly 1, which includes GFRP walls
                ' for which FS_Wall_Shear_GFRP returned 1.
                If Not FS_USE = 1.0# Then
                    Vcap_DIVIDE(MyN, Wres, FS_USE, True, P3.GeneralInfo)
                End If
            End If
        Else
            ' The seismic check reads staging entry 0 when Windex is 0 and staging entry 1 for any
            ' other Windex. Some concrete cases below overwrite the flag with True.
            If Windex = 0 Then
                TEMP_HighSeismicRegion = Concretecodes(ConcCodeIndex1).ExamineIfHighSeismicApplies(DS, DS.Staging(0).S(MyN))
            Else
                TEMP_HighSeismicRegion = Concretecodes(ConcCodeIndex1).ExamineIfHighSeismicApplies(DS, DS.Staging(1).S(MyN))
            End If
            ' In the steel, vinyl and timber cases the factor is applied only when the governing
            ' steel or timber code is not a service code. The reinforced-concrete cases apply
            ' FS_USE whenever UseWallFS is set.
            Select Case MyW.WallType
                Case E_WallType.CombinedSheetPile
                    VCombinedSheetPile_Wall(MyW, MyN, MyU, DS, Wres, DS.Staging(Windex).MyWall)
                    If UseWallFS Then
                        If Not SteelCodes(DS.MySteelCode).IsService Then
                            If Not FSwall = 1.0# Then
                                Vcap_DIVIDE(MyN, Wres, FSwall, True, P3.GeneralInfo)
                            End If
                        End If
                    End If
                Case E_WallType.BoxSheetPile
                    VBoxSheetPile_Wall(MyW, MyN, MyU, DS, Wres)
                    If UseWallFS Then
                        If Not SteelCodes(DS.MySteelCode).IsService Then
                            If Not FSwall = 1.0# Then
                                Vcap_DIVIDE(MyN, Wres, FSwall, True, P3.GeneralInfo)
                            End If
                        End If
                    End If
                Case E_WallType.SteelSheetPile
                    VSheetPile_Wall(MyW, MyN, MyU, DS, Wres)
                    If UseWallFS Then
                        If Not SteelCodes(DS.MySteelCode).IsService Then
                            If Not FSwall = 1.0# Then
                                Vcap_DIVIDE(MyN, Wres, FSwall, True, P3.GeneralInfo)
                            End If
                        End If
                    End If
                ' The vinyl routine receives its factor as an argument instead of being divided
                ' afterwards. FS_USE stays 1 when UseWallFS is off or when the steel code is a
                ' service code.
                Case E_WallType.VinylSheetPile
                    FS_USE = 1.0#
                    If UseWallFS Then
                        If Not SteelCodes(DS.MySteelCode).IsService Then FS_USE = FSwall
                    End If
                    VvinylSheetPile_Wall(MyW, MyN, MyU, DS, Wres, True, FS_USE)
                Case E_WallType.ContiguousPile
                    ' An unreinforced contiguous pile takes the steel-section capacity first, then
                    ' optional secondary secant capacity, then the steel-code factor.
                    If Not MyW.UseReinforcement Then
                        VSP_Wall(Wres, MyN, MyU, DS, False, MyW)
                        If MyW.HasReinforcedSecondaryPile Then
                            VSP_SECANT_SECONDARY(MyW, MyN, DS.ProjectInfo, Concretecodes(DS.ConcCodeIndex), False, Wres, IsService)
                        End If
                        If UseWallFS Then
                            If Not SteelCodes(DS.MySteelCode).IsService Then
                                If Not FSwall = 1.0# Then
                                    Vcap_DIVIDE(MyN, Wres, FSwall, True, P3.GeneralInfo)
                                End If
                            End If
                        End If
                        ' Without a reinforced secondary pile, the plain-pile routine runs after
                        ' the division above and gets its own factor, which is 1 when UseWallFS is
                        ' off. The different-material routine runs only when
                        ' UnreinforcedConcMatIndex is 0 or more.
                        If MyW.HasReinforcedSecondaryPile = False Then
                            FS_USE = FSwall
                            If Not UseWallFS Then FS_USE = 1.0#
                            Vcapacity_PlainPileWall(MyN, MyW, MyU, DS.ProjectInfo, True, FS_USE, Wres)
                            If MyW.UnreinforcedConcMatIndex >= 0 Then
                                Vcapacity_PlainPileWall_DifferentUnreinforcedPile(MyN, MyW, MyU, DS.ProjectInfo, True, FS_USE, MyW.UnreinforcedConcMatIndex, Wres, P3)
                            End If
                        End If
                    Else
                        FS_USE = FSwall
                        If Not MyW.UsePlainConcrete Then
                            VSP_CIRCOL_NEW(Wres, MyN, DS.ProjectInfo, Concretecodes(DS.ConcCodeIndex), DS.Staging(0).S(MyN).UseWallAxial, MyW, IsService)
                            ' A reinforced concrete pile forces the minimum-reinforcement and
                            ' spacing checks below, whatever ExamineIfHighSeismicApplies returned.
                            TEMP_HighSeismicRegion = True
                            FS_USE = FS_Wall_Shear_GFRP(MyW, FS_USE, IsService)
                            If MyW.HasReinforcedSecondaryPile Then
                                VSP_SECANT_SECONDARY(MyW, MyN, DS.ProjectInfo, Concretecodes(DS.ConcCodeIndex), False, Wres, IsService)
                            Else
                                If MyW.UnreinforcedConcMatIndex >= 0 Then
                                    ' A factor of 1 is passed here because FS_USE is applied to
                                    ' the whole column afterwards by Vcap_DIVIDE.
                                    Vcapacity_PlainPileWall_DifferentUnreinforcedPile(MyN, MyW, MyU, DS.ProjectInfo, True, 1.0#, MyW.UnreinforcedConcMatIndex, Wres, P3)
                                End If
                            End If
                        Else
                            ' This shorter overload is used for plain-concrete piles, and no GFRP
                            ' adjustment is made on this branch.
                            Vcapacity_PlainPileWall(MyN, MyW, MyU, DS.ProjectInfo, Wres)
                        End If
                        If UseWallFS Then
                            If Not FS_USE = 1.0# Then
                                Vcap_DIVIDE(MyN, Wres, FS_USE, True, P3.GeneralInfo)
                            End If
                        End If
                    End If
                Case E_WallType.SoldierPile
                    If Not MyW.UseReinforcement Then
                        VSP_Wall(Wres, MyN, MyU, DS, False, MyW)
                        If UseWallFS Then
                            If Not SteelCodes(DS.MySteelCode).IsService Then
                                If Not FSwall = 1.0# Then
                                    Vcap_DIVIDE(MyN, Wres, FSwall, True, P3.GeneralInfo)
                                End If
                            End If
                        End If
                    Else
                        FS_USE = FSwall
                        If Not MyW.UsePlainConcrete Then
                            VSP_CIRCOL_NEW(Wres, MyN, DS.ProjectInfo, Concretecodes(DS.ConcCodeIndex), DS.Staging(0).S(MyN).UseWallAxial, MyW, IsService)
                            FS_USE = FS_Wall_Shear_GFRP(MyW, FS_USE, IsService)
                            TEMP_HighSeismicRegion = True
                        Else
                            Vcapacity_PlainPileWall(MyN, MyW, MyU, DS.ProjectInfo, Wres)
                        End If
                        If UseWallFS Then
                            If Not FS_USE = 1.0# Then
                                Vcap_DIVIDE(MyN, Wres, FS_USE, True, P3.GeneralInfo)
                            End If
                        End If
                    End If
                Case E_WallType.ColumnPile
                    FS_USE = FSwall
                    FS_USE = FS_Wall_Shear_GFRP(MyW, FS_USE, IsService)
                    ' Column piles always go through the rectangular diaphragm routine and always
                    ' trigger the seismic checks, set after the division.
                    VSP_DIAPHRAGM_RECT(MyW, MyN, DS.ProjectInfo, Concretecodes(DS.ConcCodeIndex), DS.Staging(0).S(MyN).UseWallAxial, Wres, IsService)
                    If UseWallFS Then
                        If Not FS_USE = 1.0# Then
                            Vcap_DIVIDE(MyN, Wres, FS_USE, True, P3.GeneralInfo)
                        End If
                    End If
                    TEMP_HighSeismicRegion = True
                Case E_WallType.PlainPile
                    ' When WallTypeClassIndex equals 33, a plain pile is checked with the timber
                    ' routine using the circular area (IsRect False) and the timber code's service
                    ' flag.
                    If MyW.WallTypeClassIndex = 33 Then
                        VSPtimber_Wall(P3, Wres, MyN, MyU, DS, False, MyW, False)
                        If UseWallFS Then
                            If Not TimberCodes(DS.TimberCodeIndex).IsService Then
                                If Not FSwall = 1.0# Then
                                    Vcap_DIVIDE(MyN, Wres, FSwall, True, P3.GeneralInfo)
                                End If
                            End If
                        End If
                    Else
                        If Not MyW.UseReinforcement Then
                            VSP_Wall(Wres, MyN, MyU, DS, False, MyW)
                            If UseWallFS Then
                                If Not SteelCodes(DS.MySteelCode).IsService Then
                                    If Not FSwall = 1.0# Then
                                        Vcap_DIVIDE(MyN, Wres, FSwall, True, P3.GeneralInfo)
                                    End If
                                End If
                            End If
                        Else
                            FS_USE = FSwall
                            If Not MyW.UsePlainConcrete Then
                                VSP_CIRCOL_NEW(Wres, MyN, DS.ProjectInfo, Concretecodes(DS.ConcCodeIndex), DS.Staging(0).S(MyN).UseWallAxial, MyW, IsService)
                                TEMP_HighSeismicRegion = True
                                FS_USE = FS_Wall_Shear_GFRP(MyW, FS_USE, IsService)
                            Else
                                Vcapacity_PlainPileWall(MyN, MyW, MyU, DS.ProjectInfo, Wres)
                            End If
                            If UseWallFS Then
                                If Not FS_USE = 1.0# Then
                                    Vcap_DIVIDE(MyN, Wres, FS_USE, True, P3.GeneralInfo)
                                End If
                            End If
                        End If
                    End If
                Case E_WallType.SteelPile
                    VSP_Wall(Wres, MyN, MyU, DS, False, MyW)
                    If UseWallFS Then
                        If Not SteelCodes(DS.MySteelCode).IsService Then
                            If Not FSwall = 1.0# Then
                                Vcap_DIVIDE(MyN, Wres, FSwall, True, P3.GeneralInfo)
                            End If
                        End If
                    End If
                Case E_WallType.RetainingWall
                    FS_USE = FSwall
                    FS_USE = FS_Wall_Shear_GFRP(MyW, FS_USE, IsService)
                    MOD_RT_WALL.Vcapacity_RetainingWall(Wres, MyP, MyN, MyU, DS, DS.Staging(Windex).RT_Wal, Concretecodes(DS.ConcCodeIndex), P3)
                    If UseWallFS Then
                        If Not FS_USE = 1.0# Then
                            Vcap_DIVIDE(MyN, Wres, FS_USE, True, P3.GeneralInfo)
                        End If
                    End If
                Case E_WallType.Timber
                    ' Timber walls use the rectangular area (IsRect True) in VSPtimber_Wall.
                    VSPtimber_Wall(P3, Wres, MyN, MyU, DS, False, MyW, True)
                    If UseWallFS Then
                        If Not TimberCodes(DS.TimberCodeIndex).IsService Then
                            If Not FSwall = 1.0# Then
                                Vcap_DIVIDE(MyN, Wres, FSwall, True, P3.GeneralInfo)
                            End If
                        End If
                    End If
            End Select

        End If
        ' The checks run only when the flag is set. Any exception from them is swallowed so that
        ' the ratio loop still runs. TEMP_Min_WPV is passed at its default of 0.
        Try
            If TEMP_HighSeismicRegion Then
                ShearCap_ExamineMinReinforcement(MyW, TEMP_Min_WPV, DS.ProjectInfo, Wres)
                Concretecodes(ConcCodeIndex1).ExamineWallShearSpacing(MyW, DS.ProjectInfo, CheckConcShearSpacing, Concretecodes(DS.ConcCodeIndex), Wres)
            End If

        Catch ex As Exception
        End Try
        Try

            ' For each node the ratio picks the capacity side from the sign of the end shear. For
            ' example, VI=-40 with VultL=100 gives 0.4, and VJ=30 with VultR=60 gives 0.5, so
            ' StressCheckV is 0.5.
            For a = 0 To Wres.Nd
                ' Both values start at -1, so an end whose shear matches neither branch (a NaN
                ' shear) counts as having no ratio.
                Dim V1 As Double = -1
                Dim V2 As Double = -1
                Try
                    If Wres.VI(a, MyN) <= 0 Then
                        V1 = Math.Abs(Wres.VI(a, MyN) / Wres.VultL(a, MyN))
                    ElseIf Wres.VI(a, MyN) > 0 Then
                        V1 = Math.Abs(Wres.VI(a, MyN) / Wres.VultR(a, MyN))
                    End If
                    If Wres.VJ(a, MyN) <= 0 Then
                        V2 = Math.Abs(Wres.VJ(a, MyN) / Wres.VultL(a, MyN))
                    ElseIf Wres.VJ(a, MyN) > 0 Then
                        V2 = Math.Abs(Wres.VJ(a, MyN) / Wres.VultR(a, MyN))
                    End If
                    ' Double division by zero does not throw. A nonzero shear over zero capacity
                    ' gives Infinity, which passes the test. A zero shear over zero capacity gives
                    ' NaN, which fails it, so the fallback below handles that end.
                    If V2 >= 0 And V1 >= 0 Then
                        Wres.StressCheckV(a, MyN) = Math.Max(V1, V2)
                    Else
                        If V2 >= 0 Then
                            Wres.StressCheckV(a, MyN) = V2
                        ElseIf V1 >= 0 Then
                            Wres.StressCheckV(a, MyN) = V1
                        Else
                            ' A node with no usable ratio is marked 100 inside the wall extent. It
                            ' gets 0 when its elevation is above Top or below Top minus L.
                            Wres.StressCheckV(a, MyN) = 100.0#
                            If Wres.EL(a) > DS.Staging(Windex).MyWall.Top Or Wres.EL(a) < DS.Staging(Windex).MyWall.Top - DS.Staging(Windex).MyWall.L Then
                                Wres.StressCheckV(a, MyN) = 0.0#
                            End If
                        End If
                    End If

                Catch ex As Exception
                    ' Any exception for a node, such as an out-of-range index, marks that node's
                    ' ratio as 100 and the loop continues.
                    Wres.StressCheckV(a, MyN) = 100
                End Try
            Next
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Returns FS_WALL_INITIAL unchanged unless the wall uses GFRP and the first diaphragm section
    ''' has no steel beams. In that case it returns 1, so the callers skip Vcap_DIVIDE. IsSLS is not
    ''' read.
    ''' </summary>
    Public Function FS_Wall_Shear_GFRP(ByRef MyW As Wall, ByRef FS_WALL_INITIAL As Double, ByRef IsSLS As Double) As Double
        FS_Wall_Shear_GFRP = FS_WALL_INITIAL
        If Not MyW.Diaphragm(0).HasSteelBeams And MyW.UseGFRP Then  'IF steel beams exist they do not add shear capacity
            FS_Wall_Shear_GFRP = 1
        End If
    End Function
    ''' <summary>
    ''' Non-GFRP walls keep the initial factor. GFRP walls get 1.33 when IsSLS is 0 (ultimate) and 1
    ''' for any other IsSLS value.
    ''' </summary>
    Public Function FS_Wall_Moment_GFRP(ByRef MyW As Wall, ByRef FS_WALL_INITIAL As Double, ByRef IsSLS As Double) As Double
        FS_Wall_Moment_GFRP = FS_WALL_INITIAL
        If MyW.UseGFRP Then
            FS_Wall_Moment_GFRP = 1.0#
            If IsSLS = 0 Then '//ULTIMATE
                FS_Wall_Moment_GFRP = 1.33
            End If
        End If
    End Function

    ''' <summary>
    ''' Divides both capacity sides of column MyN at nodes 0 to Nd by FS. An FS of 0 gives infinite
    ''' capacities rather than an exception.
    ''' </summary>
    Public Sub Vcap_DIVIDE(ByVal MyN As Integer, ByRef MyW As WallResults, ByVal FS As Double)        'NOTE: THESE ARE NOT ULTIMATE VALUES!!!
        For a = 0 To MyW.Nd
            MyW.VultL(a, MyN) = MyW.VultL(a, MyN) / FS
            MyW.VultR(a, MyN) = MyW.VultR(a, MyN) / FS
        Next
    End Sub
    ''' <summary>
    ''' Behaves like the three-argument overload. When OptUseXML is set it also writes each node's
    ''' calculation line to the report.
    ''' </summary>
    Public Sub Vcap_DIVIDE(ByVal MyN As Integer, ByRef MyW As WallResults, ByVal FS As Double, ByRef OptUseXML As Boolean, ByRef MyI As ProjectInformation)
        If OptUseXML Then
            Dim nu As Integer = MyW.VultL.GetUpperBound(0)
            Dim TEMP_BM As Double
            For a = 0 To MyW.Nd
                ' The capacity is saved before division so the report can show the undivided value
                ' next to the factor.
                TEMP_BM = MyW.VultL(a, MyN)
                MyW.VultL(a, MyN) = MyW.VultL(a, MyN) / FS
                MyW.VultR(a, MyN) = MyW.VultR(a, MyN) / FS
                ' Records the divided design capacity, the undivided value and FS rounded to 3
                ' decimals, with the first two rounded to RoundF.
                MyW.MyXML(a, MyN).Add_TwoParameterFractionExtended("Design shear capacity V", "cap.des", "V", "cap.ult", "", "FS", "", "", Math.Round(MyW.VultL(a, MyN), MyI.RoundF), MyI.UnitF, Math.Round(TEMP_BM, MyI.RoundF), 1, 1, Math.Round(FS, 3))
            Next
        Else
            Vcap_DIVIDE(MyN, MyW, FS)
        End If
    End Sub

    ''' <summary>
    ''' Computes concrete shear capacity per node from the diaphragm section that applies there. The
    ''' governing end shear and the node's moment and axial load feed either the slab formula or the
    ''' rectangular-section formula. FS and MyP are not used.
    ''' </summary>
    Public Sub Vcapacity_SlurryWall(ByRef MyW As WallResults, ByVal MyP() As Double, ByVal MyN As Integer, ByVal FS As Double, ByVal MyU As Integer, ByVal IncludeAxialB As Boolean, ByRef CC As ConcreteCode, ByRef MyWsec As Wall)
        Dim f, z As Double
        Dim MyConvertor As UnitConversion

        ' Conc_Z is a working copy of the section, so the unit conversion below does not change
        ' MyWsec.
        Dim Conc_Z As New ConcreteSection(0)
        Dim Conc_F As Double = 1
        Dim Conc_L As Double = 1
        Dim Conc_M As Double = 1
        Dim Conc_M2 As Double = 1
        Dim PHI_V As Double = CC.Fv   'NOMINAL

        MyWsec.Diaphragm(0).Copy(Conc_Z)
        ' For a unit system index of 2 or more, the section is converted to the base system.
        ' Forces are multiplied by Conc_M and moments by Conc_M2 going in, and the result is
        ' scaled back by Conc_F (1/F). For index 0 or 1 all three stay 1.
        If MyU >= 2 Then
            MyConvertor = DetermineUnitConvertor(UnitConvert(MyU - 1), UnitConvert(0))
            Conc_Z.ModifyUnits(MyConvertor, False)
            Conc_F = 1 / MyConvertor.F
            Conc_M = MyConvertor.F
            Conc_M2 = MyConvertor.M
        End If
        Dim Ash As Double
        ' Ash is computed as Rv.Ast times Bf divided by Sh. It stays 0 when the spacing Sh is 0 or
        ' negative, which avoids a division by zero.
        If Conc_Z.Sh > 0 Then Ash = Conc_Z.Rv.Ast * Conc_Z.Bf / Conc_Z.Sh
        Dim SV As Double = Conc_Z.Sv
        Dim TEMP_Slab_I As Integer = MyW.SlabIndex(0)

        For a = 0 To MyW.Nd
            If MyW.DoNotUseBaseWall(a, MyN) Then Continue For
            ' Takes the larger end shear with its sign. For example, VI=-50 and VJ=30 give V=50,
            ' f1=1 and f=-50. When both are zero, f is 0.
            Dim V As Double = Math.Max(Math.Abs(MyW.VI(a, MyN)), Math.Abs(MyW.VJ(a, MyN)))
            Dim f1, f2 As Double
            If V > 0 Then
                f1 = Math.Abs(MyW.VI(a, MyN)) / V
                f2 = Math.Abs(MyW.VJ(a, MyN)) / V
                If f1 = 1 Then
                    f = MyW.VI(a, MyN)
                Else
                    f = MyW.VJ(a, MyN)
                End If
            Else
                f = 0.0#
            End If
            z = MyW.M(a, MyN)
            Dim P As Double = MyW.P(a, MyN)
            ' When the node falls in a different diaphragm section, that section is re-copied,
            ' re-converted and Ash and SV are recomputed. Nodes are expected to be grouped by
            ' SlabIndex.
            If MyW.SlabIndex(a) <> TEMP_Slab_I Then
                TEMP_Slab_I = MyW.SlabIndex(a)
                MyWsec.Diaphragm(TEMP_Slab_I).Copy(Conc_Z)
                If MyU >= 2 Then Conc_Z.ModifyUnits(MyConvertor, False)
                Ash = 0.0#
                If Conc_Z.Sh > 0 Then
                    Ash = Conc_Z.Rv.Ast * Conc_Z.Bf / Conc_Z.Sh
                End If
                SV = Conc_Z.Sv
            End If
            ' Without axial load, the slab formula takes only the shear. Otherwise the rectangular
            ' formula also takes the moment and the axial force. In both cases left and right
            ' capacities are identical.
            If IncludeAxialB = False Then
                MyW.VultL(a, MyN) = PHI_V * Conc_F * Vconc_Cap_Slab(Conc_Z, Ash, SV, Conc_M * f)
                MyW.VultR(a, MyN) = PHI_V * Conc_F * Vconc_Cap_Slab(Conc_Z, Ash, SV, Conc_M * f)
            Else
                MyW.VultL(a, MyN) = PHI_V * Conc_F * Vconc_Cap_Rect(Conc_Z, Ash, SV, z * Conc_M2, Conc_M * f, Conc_M * P, True, False)
                MyW.VultR(a, MyN) = PHI_V * Conc_F * Vconc_Cap_Rect(Conc_Z, Ash, SV, z * Conc_M2, Conc_M * f, Conc_M * P, True, False)
            End If
        Next
    End Sub
    ''' <summary>
    ''' Timber pile shear capacity uses one area and one design shear strength for all nodes. It
    ''' either sets the capacity or lowers an existing one. FS is fixed at 1.
    ''' </summary>
    Public Function VSPtimber_Wall(ByRef P3 As Project3D_Deep, ByRef MyW As WallResults, ByVal MyN As Integer, ByVal MyU As Integer, ByRef DS As DesignSection, ByVal OptionExamineWithExistingCap As Boolean, ByRef MyWsec As Wall, Optional IsRect As Boolean = False)
        Dim FS As Double = 1
        Dim V As Double
        Dim TempAsh As Double
        ' The default area is circular with diameter W converted by ConvLD. The rectangular case
        ' uses W times ConvLD squared times S.
        Dim Ai As Double = (Math.PI / 4) * (MyWsec.W * DS.ProjectInfo.ConvLD) ^ 2
        If IsRect = True Then
            Ai = MyWsec.W * DS.ProjectInfo.ConvLD ^ 2 * MyWsec.S
        End If
        ' The design shear strength is the timber material's Fv scaled by the timber code's PHI_V.
        Dim fvs As Double = P3.Timber(MyWsec.TimberMatIndex).Fv * TimberCodes(DS.TimberCodeIndex).PHI_V
        Dim TimberPile As New TimberPileSTRdesign
        Dim a As Integer
        ' With OptionExamineWithExistingCap False, the capacity is simply assigned. Otherwise each
        ' side keeps the smaller of the new and existing values, and the report shows both.
        If OptionExamineWithExistingCap = False Then
            For a = 0 To MyW.Nd
                If MyW.DoNotUseBaseWall(a, MyN) Then Continue For
                MyW.MyXML(a, MyN).Add_SimpleText("Examine wall shear capacity at El. " & Math.Round(MyW.EL(a), 3))
                V = TimberPile.Vn(Ai, fvs, DS.ProjectInfo)
                MyW.VultL(a, MyN) = FS * V
                MyW.MyXML(a, MyN).Add_TwoParameterMultiply("Design timber pile shear capacity V", "cap.des", Math.Round(FS, 3), "", V, "", Math.Round(MyW.VultL(a, MyN), P3.GeneralInfo.RoundF), P3.GeneralInfo.UnitF)
                MyW.VultR(a, MyN) = MyW.VultL(a, MyN)
            Next
        Else
            For a = 0 To MyW.Nd
                If MyW.DoNotUseBaseWall(a, MyN) Then Continue For
                MyW.MyXML(a, MyN).Add_SimpleText("Examine wall shear capacity at El. " & Math.Round(MyW.EL(a), 3))
                TempAsh = TimberPile.Vn(Ai, fvs, DS.ProjectInfo)
                V = FS * TempAsh
                MyW.MyXML(a, MyN).Add_TwoParameterMultiply("Design timber pile shear capacity V", "ult", Math.Round(FS, 3), "", TempAsh, "", Math.Round(V, P3.GeneralInfo.RoundF), P3.GeneralInfo.UnitF)
                MyW.MyXML(a, MyN).Add_TwoParameterMinComma("Design shear capacity smaller than current value V", "cap.des", Math.Round(V, P3.GeneralInfo.RoundF), "", Math.Round(V, P3.GeneralInfo.RoundF), "", Math.Round(Math.Min(V, MyW.VultL(a, MyN)), P3.GeneralInfo.RoundF), P3.GeneralInfo.UnitF)
                MyW.VultL(a, MyN) = Math.Min(V, MyW.VultL(a, MyN))
                MyW.VultR(a, MyN) = Math.Min(V, MyW.VultR(a, MyN))
            Next
        End If
    End Function
    ''' <summary>
    ''' Returns a design shear stress for the steel code whose index is MyN, and writes the matching
    ''' step to MyXML. Here MyN is a steel code index, not a result column.
    ''' </summary>
    Public Function Tall_Steel(ByVal MyN As Integer, ByVal Fy As Double, ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation) As Double
        Dim MinRed As Double = 1
        Dim Av As Double = SteelCodes(MyN).Rv
        ' The shear reduction factor depends on the code index. Codes 5 and any unlisted index
        ' keep 1. It is used only on the non-EC3 path.
        Select Case MyN
            Case 0
                MinRed = 1
            Case 1
                MinRed = 0.9
            Case 2
                MinRed = 0.9
            Case 3
                MinRed = 1
            Case 4
                MinRed = 0.85
            Case 6, 24
                MinRed = 0.9
            Case 5
        End Select
        Dim TEMP_T As Double
        ' EC3 codes use Fy divided by root 3 times GammaM0. For example, Fy=355 and GammaM0=1.0
        ' give about 205.0.
        If SteelCodes(MyN).IsEC3code Then
            TEMP_T = Fy / (Math.Sqrt(3) * SteelCodes(MyN).GammaM0)
            MyXML.Add_FractionOneByTwo("Design shear stress t", "des", "F", "y", "", "3", "", "0.5", GREEK_GAMMA, "M0", "", Math.Round(TEMP_T, MyI.RoundF), MyI.UnitFy)
        Else
            ' Other codes multiply Fy by the reduction factor and by the code's Rv. For example,
            ' Fy=345, factor 0.9 and Rv 0.6 give 186.3.
            TEMP_T = Fy * MinRed * Av
            MyXML.Add_SimpleEqual("Reduction factor for shear " & GREEK_PHI, "v", Math.Round(MinRed, 3), " ")
            MyXML.Add_TwoParameterMultiply("Design shear stress t", "des", GREEK_PHI & " F", "y", Math.Round(Av, 3), "", Math.Round(TEMP_T, MyI.RoundF), MyI.UnitFy)
        End If
        Return TEMP_T
    End Function
#End Region
End Module
