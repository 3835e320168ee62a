' Factors earth pressures on the driving side of a wall. It also decides whether a sloping ground
' surface near the wall needs a wedge or thrust analysis instead of a level-ground solution, and
' which side of the wall drives. DrivingSide and DrivingSideBasic return -1 for the left side, 1
' for the right side and 0 for neither, and that side code is what the other routines take as
' DR_Side or R_Side. Conventional_MultiplDrivingPressuresBelowNode changes the pressure arrays of
' WallResults in place for one stage index MyN. The two Check_Slope routines test the surface
' polylines of a Stage against the wall and then hand off to wedge routines or to the stage's
' ActiveCFS/PassiveCFS objects, whose 3D flags and width they set first.
Imports VALRANO.MOD_WallTemplate
Imports VALRANO.MOD_SlopeActivePassive
Imports VALRANO.MOD_SlopeSolver
Imports VALRANO.MOD_StageClass
Imports VALRANO.MOD_XmlResults
Imports VALRANO.MOD_DesignSectionClass

Partial Module MOD_DeepCalculator
    ''' <summary>
    ''' Scales the stage MyN pressure values from node i1 down to the last node on the driving side
    ''' only. For example, FS_Drive 1.35 with DR_Side -1 turns a left pressure of 20 into 27 and
    ''' leaves the right side alone. With OptRecordXML set, it also writes the factored values to
    ''' MyXML.
    ''' </summary>
    Public Sub Conventional_MultiplDrivingPressuresBelowNode(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef DR_Side As Integer, ByRef FS_Drive As Double, ByRef i1 As Integer, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation)
        ' Both factors start at 1, so the side that is not driving is multiplied by 1 and stays
        ' unchanged, and a DR_Side of 0 changes nothing.
        Dim FSL As Double = 1
        Dim FSR As Double = 1
        Dim i As Integer
        Select Case DR_Side
            Case -1
                FSL = FS_Drive
                If OptRecordXML Then
                    ' The note is recorded only when the factor actually changes the pressures.
                    If FS_Drive <> 1 Then
                        MyXML.Add_SimpleEqual("Multiply earth pressures on left side by m", "earth", Math.Round(FS_Drive, 3), " (load combination or design approach)")
                    End If
                End If
            Case 1
                FSR = FS_Drive
                If OptRecordXML Then
                    If FS_Drive <> 1 Then
                        MyXML.Add_SimpleEqual("Multiply earth pressures on right side by m", "earth", Math.Round(FS_Drive, 3), " (load combination or design approach)")
                    End If
                End If
        End Select
        Try
            ' The bound of the left arrays is also used to index the right arrays.
            Dim i_N As Integer = MyW.SpLI.GetUpperBound(0)
            ' When i1 is already the last node or beyond it, nothing is scaled or recorded.
            If i1 < i_N Then
                Dim iSoil As Integer = -1
                Dim iSoilR As Integer = -1
                ' Without recording, both the SpRI/SpRJ (or SpLI/SpLJ) values of every node from
                ' i1 onward are scaled. Any DR_Side not above zero falls to the left branch, where
                ' FSL is 1 unless DR_Side was -1.
                If OptRecordXML = False Then
                    Select Case DR_Side
                        Case Is > 0
                            For i = i1 To i_N
                                MyW.SpRI(i).R(MyN) *= FSR
                                MyW.SpRJ(i).R(MyN) *= FSR
                            Next
                        Case Else
                            For i = i1 To i_N
                                MyW.SpLI(i).R(MyN) *= FSL
                                MyW.SpLJ(i).R(MyN) *= FSL
                            Next
                    End Select
                Else
                    ' The recording path first reports the SpLJ value at i1 as it stands, then
                    ' scales from i1 + 1 onward. Only DR_Side values up to 0 or exactly 1 are
                    ' handled here, so another positive value scales nothing in this mode.
                    Select Case DR_Side
                        Case Is <= 0
                            i = i1
                            MyXML.Add_TwoParameterMultiply(Mod_Math.GREEK_Sigma, "h.eff.L@EL(" & Math.Round(MyW.EL(i), 3) & ")", Mod_Math.GREEK_Sigma, "h.eff", Math.Round(FSL, 3), "", Math.Round(MyW.SpLJ(i).R(MyN), 3), MyI.UnitS & " (on left wall side)")
                            ' iSoil holds the soil of the last reported value, so that a new XML
                            ' line appears only where the soil changes.
                            iSoil = MyW.SpLJ(i).SoilIndex(MyN)
                            For i = i1 + 1 To i_N
                                MyW.SpLI(i).R(MyN) *= FSL
                                MyW.SpLJ(i).R(MyN) *= FSL
                                If FSL <> 1 Then
                                    ' In Visual Basic, And binds tighter than Or, so this reads as
                                    ' (soil differs And SvL > 0) Or last node. The last node is
                                    ' therefore always reported when the factor differs from 1.
                                    If MyW.SpLI(i).SoilIndex(MyN) <> iSoil And MyW.SvL(i, MyN) > 0 Or i = i_N Then
                                        MyXML.Add_TwoParameterMultiply(Mod_Math.GREEK_Sigma, "h.eff.L@EL(" & Math.Round(MyW.EL(i), 3) & ")", Mod_Math.GREEK_Sigma, "h.eff", Math.Round(FSL, 3), "", Math.Round(MyW.SpLI(i).R(MyN), 3), MyI.UnitS & " (on left wall side)")
                                        iSoil = MyW.SpLI(i).SoilIndex(MyN)
                                    End If
                                    ' The J value is checked on its own, so that a soil change
                                    ' between the two values of the same node also gets its own
                                    ' line.
                                    If MyW.SpLJ(i).SoilIndex(MyN) <> iSoil And MyW.SvL(i, MyN) > 0 Then
                                        MyXML.Add_TwoParameterMultiply(Mod_Math.GREEK_Sigma, "h.eff.L@EL(" & Math.Round(MyW.EL(i), 3) & ")", Mod_Math.GREEK_Sigma, "h.eff", Math.Round(FSL, 3), "", Math.Round(MyW.SpLJ(i).R(MyN), 3), MyI.UnitS & " (on left wall side)")
                                        iSoil = MyW.SpLJ(i).SoilIndex(MyN)
                                    End If
                                End If
                            Next
                        Case 1
                            i = i1
                            MyXML.Add_TwoParameterMultiply(Mod_Math.GREEK_Sigma, "h.eff.R@EL(" & Math.Round(MyW.EL(i), 3) & ")", Mod_Math.GREEK_Sigma, "h.eff.unfactored", Math.Round(FSR, 3), "", Math.Round(MyW.SpRJ(i).R(MyN), 3), MyI.UnitS & " (on left wall side)")
                            ' iSoilR plays the same role for the right side as iSoil does for the
                            ' left.
                            iSoilR = MyW.SpRI(i).SoilIndex(MyN)
                            For i = i1 + 1 To i_N
                                MyW.SpRI(i).R(MyN) *= FSR
                                MyW.SpRJ(i).R(MyN) *= FSR
                                If FSR <> 1 Then
                                    If MyW.SpRI(i).SoilIndex(MyN) <> iSoilR And MyW.SvR(i, MyN) > 0 Or i = i_N Then
                                        MyXML.Add_TwoParameterMultiply(Mod_Math.GREEK_Sigma, "h.eff.R@EL(" & Math.Round(MyW.EL(i), 3) & ")", Mod_Math.GREEK_Sigma, "h.eff.unfactored", Math.Round(FSR, 3), "", Math.Round(MyW.SpRI(i).R(MyN), 3), MyI.UnitS & " (on left wall side)")
                                        iSoilR = MyW.SpRI(i).SoilIndex(MyN)
                                    End If
                                    If MyW.SpRJ(i).SoilIndex(MyN) <> iSoilR And MyW.SvR(i, MyN) > 0 Then
                                        MyXML.Add_TwoParameterMultiply(Mod_Math.GREEK_Sigma, "h.eff.R@EL(" & Math.Round(MyW.EL(i), 3) & ")", Mod_Math.GREEK_Sigma, "h.eff.unfactored", Math.Round(FSR, 3), "", Math.Round(MyW.SpRJ(i).R(MyN), 3), MyI.UnitS & " (on left wall side)")
                                        iSoilR = MyW.SpRI(i).SoilIndex(MyN)
                                    End If
                                End If
                            Next
                    End Select
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Decides whether the resisting-side ground is sloped near enough to the wall to matter. If it
    ''' is, it runs a passive wedge or thrust analysis. R_Side picks the right (1) or left (-1)
    ''' surface, and the results go into the stage and wall objects.
    ''' </summary>
    Public Sub Check_Slope_Passive_Solution(ByVal MyN As Integer, ByRef myW As WallResults, ByRef GWT As GroundWaterStageData, ByVal Amult As Double, ByRef MyST As Stage, ByRef MySTF As Stage, ByVal R_Side As Int32, ByVal i_Exc1 As Integer, ByRef MyU As Integer, ByRef MySoils() As Soil, ByRef tempUserCode As General_SoilCode, ByRef DS As DesignSection, ByRef UseCustomLineMode As Boolean, ByRef TXT_UP As TextBox, ByRef MyFRM As FormMainNew, ByRef OptShowInFRM As Boolean, ByRef MyWi As WallInstance, ByRef P3 As Project3D_Deep)
        Dim CloseToSlope As Boolean = False

        ' Depth from the excavation node down to the bottom node. For example, EL 10 at i_Exc1 and
        ' -5 at Nd give 15, and with Amult 2 a surface point within 30 counts as near.
        Dim DEPTH_Pavement As Double = myW.EL(i_Exc1) - myW.EL(myW.Nd)
        'check that wall is within distance of slope to care
        Dim x_left As Double
        Dim d_diff As Double
        Dim UL_EL As Double

        ' The right surface starts at index 0 beside the wall, so its first Y is the ground level
        ' at the wall. Ground at or below the wall tip (Top - L) needs no slope check.
        If R_Side = 1 Then
            UL_EL = MyST.SurfaceR(0).Y
            If UL_EL <= MyWi.Top - MyWi.L Then
                CloseToSlope = False
            Else
                'check that wall is within distance of slope to care
                Dim i_N As Integer = MyST.SurfaceR.GetUpperBound(0)
                For i = 0 To i_N
                    ' Horizontal distance from the wall's right face (X + W) to each surface
                    ' point. A point sets the flag when it lies within Amult times the depth and
                    ' at a level different from the ground at the wall.
                    d_diff = MyST.SurfaceR(i).X - MyWi.X - MyWi.W
                    If d_diff <= Amult * DEPTH_Pavement And MyST.SurfaceR(i).Y <> UL_EL Then CloseToSlope = True
                Next
            End If
        End If
        If R_Side = -1 Then
            ' The left surface is mirrored: its last point sits beside the wall, and distances are
            ' measured from MyWi.X.
            Dim i_N As Integer = MyST.SurfaceL.GetUpperBound(0)
            UL_EL = MyST.SurfaceL(i_N).Y
            If UL_EL <= myW.Top - myW.L Then
                CloseToSlope = False
            Else
                For i = i_N To 0 Step -1
                    d_diff = MyWi.X - MyST.SurfaceL(i).X
                    If d_diff <= Amult * DEPTH_Pavement And MyST.SurfaceL(i).Y <> UL_EL Then CloseToSlope = True
                Next
            End If
        End If

        ' A 3D resisting analysis always goes ahead, whatever the geometry.
        If MyST.RES_Use3D Then CloseToSlope = True

        ' z_ROOT has one entry per node, 0 to Nd, and is handed to the wedge routines.
        Dim z_ROOT(myW.Nd) As Double
        If CloseToSlope Then
            If MyST.RES_Use3D Then
            Else
                ' Type 0 runs the wedge routine, either the plain one or the optimising one chosen
                ' by UseWedgeOptimization, and returns. Type 1 falls through to the thrust
                ' analysis below. Any other type leaves with nothing done.
                Select Case MyST.WedgeSettings.WedgeAnalysisType
                    Case 0
                        If MyST.WedgeSettings.UseWedgeOptimization = False Then
                            Calculate_PassiveP_Slope_Wall(MyN, R_Side, myW, GWT, MyST, MySTF, P3.Borings(DS.BoringIndex), False, z_ROOT, MyU, MySoils, tempUserCode, DS, MyST.WedgeSettings.UseWedgeOptimization, UseCustomLineMode, MyWi, P3)
                        Else
                            Calculate_PassiveP_Slope_Wall_NewtonRapsonOpt(MyN, R_Side, myW, GWT, MyST, MySTF, P3.Borings(DS.BoringIndex), False, z_ROOT, MyU, MySoils, tempUserCode, DS, MyST.WedgeSettings.UseWedgeOptimization, UseCustomLineMode, MyWi, P3)
                        End If
                        Exit Sub
                    Case 1
                    Case Else
                        Exit Sub
                End Select
            End If

            ' The 3D flag follows RES_Use3D but is forced off for ConsTrench shapes. A Trench
            ' shape takes the excavation length as the 3D width.
            MyST.PassiveCFS.Is3D = MyST.RES_Use3D
            If DS.ShapeType = DesignSection.ExcShape.ConsTrench Then
                MyST.PassiveCFS.Is3D = False
            End If
            If DS.ShapeType = DesignSection.ExcShape.Trench Then
                MyST.PassiveCFS.Width3D = DS.ExcavationLength
            End If

            MyST.PassiveCFS.AnalyzeWallThrustsPassive(MyN, myW, R_Side, MyST, DS, P3.Borings(DS.BoringIndex), MySoils, TXT_UP, MyFRM, True, OptShowInFRM, MyST.EQ_Use, P3)

        End If

    End Sub
    ''' <summary>
    ''' Returns True when the driving-side surface is judged near a slope and an active analysis was
    ''' started. It returns False when the surface is treated as level ground, in which case the
    ''' stage and wall are left untouched.
    ''' </summary>
    Public Function Check_Slope_Active_Solution(ByVal MyN As Integer, ByRef myW As WallResults, ByRef GWT As GroundWaterStageData, ByVal Amult As Double, ByRef MyST As Stage, ByRef MySTF As Stage, ByVal DR_Side As Int32, ByVal i_Exc1 As Integer, ByRef MyU As Integer, ByRef MySoils() As Soil, ByRef tempUserCode As General_SoilCode, ByRef DS As DesignSection, ByRef TXT_Up As TextBox, ByRef UseCustomLineMode As Boolean, ByRef MyFRM As FormMainNew, ByRef OptShowInFRM As Boolean, ByRef OptAllow3D As Boolean, ByRef Winst As WallInstance, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep, ByRef Windex As Integer)
        Dim CloseToSlope As Boolean = False

        Dim DEPTH_Pavement As Double = myW.EL(0) - myW.EL(i_Exc1)
        'check that wall is within distance of slope to care
        Dim x_LEFT As Double
        Dim d_diff As Double
        Dim UL_EL As Double

        Dim EX As Double = 1
        Dim int As Boolean = False
        Dim xint As Double
        Dim yint As Double
        Dim i As Integer
        Dim i_N As Integer
        Dim inslope As Boolean = False
        If DR_Side = 1 Then
            UL_EL = MyST.SurfaceR(0).Y
            i_N = MyST.SurfaceR.GetUpperBound(0)
            ' On the right side the reference point is at twice the wall x, at the elevation of
            ' the bottom node.
            Dim maxW As Double = myW.x + myW.x
            Dim EL_Ex As Double = myW.EL(myW.Nd)
            If UL_EL <= myW.Top - myW.L Then
                CloseToSlope = False
            Else
                ' EX is passed with the point (maxW, EL_Ex) to LinesIntersect against each surface
                ' segment. For example, Amult 2 gives 0.5 here and -0.5 on the left side.
                EX = 1 / Amult
                For i = 0 To i_N - 1
                    Dim slope_X1 As Double = MyST.SurfaceR(i).X
                    Dim slope_X2 As Double = MyST.SurfaceR(i + 1).X
                    Dim slope_y1 As Double = MyST.SurfaceR(i).Y
                    Dim slope_y2 As Double = MyST.SurfaceR(i + 1).Y
                    inslope = LinesIntersect(maxW, EL_Ex, EX, slope_X1, slope_y1, slope_X2, slope_y2, xint, yint)

                    ' Segments lying wholly at the wall-side ground level are ignored. On the
                    ' right side, a non-level segment that starts or ends within maxW + L also
                    ' counts, even without an intersection.
                    If slope_y1 <> UL_EL Or slope_y2 <> UL_EL Then
                        If inslope Then
                            CloseToSlope = True
                        ElseIf slope_X1 <= maxW + myW.L Or slope_X2 <= maxW + myW.L Then
                            CloseToSlope = True 'curved slope close to yes but no interstion with wall
                        End If
                    End If
                Next
                ' inslope keeps only the result for the last segment. When that is False, this
                ' second pass marks the surface as near as soon as any segment is non-level.
                If inslope = False Then
                    For i = 0 To i_N - 1
                        Dim slope_y1 As Double = MyST.SurfaceR(i).Y
                        Dim slope_y2 As Double = MyST.SurfaceR(i + 1).Y
                        If slope_y1 <> slope_y2 Then
                            CloseToSlope = True
                            Exit For
                        End If
                    Next
                End If

            End If
        End If
        If DR_Side = -1 Then
            i_N = MyST.SurfaceL.GetUpperBound(0)
            UL_EL = MyST.SurfaceL(i_N).Y
            If UL_EL <= myW.Top - myW.L Then
                CloseToSlope = False
            Else
                ' The left side mirrors the right, with the reference point at the wall x and a
                ' negative EX. There is no distance-only test here, so a segment counts only
                ' through an intersection.
                Dim maxW As Double = myW.x
                Dim EL_Ex As Double = myW.EL(myW.Nd)
                EX = -1 / Amult

                For i = 0 To i_N - 1
                    Dim slope_X1 As Double = MyST.SurfaceL(i).X
                    Dim slope_X2 As Double = MyST.SurfaceL(i + 1).X
                    Dim slope_y1 As Double = MyST.SurfaceL(i).Y
                    Dim slope_y2 As Double = MyST.SurfaceL(i + 1).Y
                    inslope = LinesIntersect(maxW, EL_Ex, EX, slope_X1, slope_y1, slope_X2, slope_y2, xint, yint)

                    If slope_y1 <> UL_EL Or slope_y2 <> UL_EL Then
                        If inslope Then
                            CloseToSlope = True
                        End If
                    End If
                Next
                If inslope = False Then
                    For i = 0 To i_N - 1
                        Dim slope_y1 As Double = MyST.SurfaceL(i).Y
                        Dim slope_y2 As Double = MyST.SurfaceL(i + 1).Y
                        If slope_y1 <> slope_y2 Then
                            CloseToSlope = True
                            Exit For
                        End If
                    Next
                End If
            End If
        End If

        Dim z_ROOT(myW.Nd) As Double
        If CloseToSlope Then

            ' The distribution-angle option takes priority over the wedge type and runs the
            ' vertical-stress Ka approach.
            If MyST.WedgeSettings.UseDistributionAngleActive Then
                MyST.ActiveCFS.CheckSlopeActive_VerticalStressKaApproach(MyN, DR_Side, myW, GWT, MyST, P3.Borings(DS.BoringIndex), MySoils, tempUserCode, 0, DS, Winst, P3)
            Else
                Select Case MyST.WedgeSettings.WedgeAnalysisType
                    Case 0
                        Calculate_ActiveP_Slope_Wall(MyN, DR_Side, myW, GWT, MyST, MySTF, P3.Borings(DS.BoringIndex), False, z_ROOT, MyU, MySoils, tempUserCode, DS, MyST.WedgeSettings.UseWedgeOptimization, TXT_Up, UseCustomLineMode, Winst, MyScratch, P3)
                    Case 1
                        ' The 3D flag follows Drive_Use3D and is cleared for ConsTrench.
                        ' OptAllow3D is applied last, so a False value always wins over the shape
                        ' settings.
                        MyST.ActiveCFS.Is3D = MyST.Drive_Use3D
                        If DS.ShapeType = DesignSection.ExcShape.ConsTrench Then
                            MyST.ActiveCFS.Is3D = False
                        End If
                        If DS.ShapeType = DesignSection.ExcShape.Trench Then
                            MyST.ActiveCFS.Width3D = DS.ExcavationLength
                        End If
                        If OptAllow3D = False Then MyST.ActiveCFS.Is3D = False
                        MyST.ActiveCFS.AnalyzeWallThrustsActive(MyN, myW, DR_Side, MyST, DS, P3.Borings(DS.BoringIndex), MySoils, TXT_Up, MyFRM, True, OptShowInFRM, MyST.EQ_Use, True, MyScratch, False, P3, Windex)


                End Select
            End If

            ' True is returned even when the wedge type is neither 0 nor 1 and no analysis ran.
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Uses the same segment intersection tests as Check_Slope_Active_Solution but without the
    ''' wall-tip guard or the second non-level pass. It returns True when a non-level segment is
    ''' judged near the wall and False otherwise.
    ''' </summary>
    Public Function CheckIsLevel(ByRef MyST As Stage, ByRef MyW As WallResults, ByVal n_SIDE As Integer, ByVal Amult As Double, ByVal i_EXC1 As Integer) As Boolean
        Dim CloseToSlope As Boolean = False

        Dim DEPTH_Pavement As Double = MyW.EL(0) - MyW.EL(i_EXC1)
        'check that wall is within distance of slope to care
        Dim x_LEFT As Double


        Dim d_diff As Double
        Dim UL_EL As Double

        Dim EX As Double = 1
        Dim int As Boolean = False
        Dim xint As Double
        Dim yint As Double
        Dim i As Integer
        Dim i_N As Integer
        Dim inslope As Boolean = False
        If n_SIDE = 1 Then
            UL_EL = MyST.SurfaceR(0).Y
            i_N = MyST.SurfaceR.GetUpperBound(0)
            Dim maxW As Double = MyW.x + MyW.x
            Dim EL_Ex As Double = MyW.EL(MyW.Nd)
            ' Amult sets the EX slope exactly as in the active check, so both routines judge the
            ' same geometry alike.
            EX = 1 / Amult
            For i = 0 To i_N - 1
                Dim slope_X1 As Double = MyST.SurfaceR(i).X
                Dim slope_X2 As Double = MyST.SurfaceR(i + 1).X
                Dim slope_y1 As Double = MyST.SurfaceR(i).Y
                Dim slope_y2 As Double = MyST.SurfaceR(i + 1).Y
                inslope = LinesIntersect(maxW, EL_Ex, EX, slope_X1, slope_y1, slope_X2, slope_y2, xint, yint)

                If slope_y1 <> UL_EL Or slope_y2 <> UL_EL Then
                    If inslope Then
                        CloseToSlope = True
                    ElseIf slope_X1 <= maxW + MyW.L + slope_X2 <= maxW + MyW.L Then
                        CloseToSlope = True 'curved slope close to yes but no interstion with wall
                    End If
                End If
            Next
        End If
        If n_SIDE = -1 Then
            i_N = MyST.SurfaceL.GetUpperBound(0)
            UL_EL = MyST.SurfaceL(i_N).Y
            Dim maxW As Double = MyW.x
            Dim EL_Ex As Double = MyW.EL(MyW.Nd)
            EX = -1 / Amult
            For i = 0 To i_N - 1
                Dim slope_X1 As Double = MyST.SurfaceL(i).X
                Dim slope_X2 As Double = MyST.SurfaceL(i + 1).X
                Dim slope_y1 As Double = MyST.SurfaceL(i).Y
                Dim slope_y2 As Double = MyST.SurfaceL(i + 1).Y
                inslope = LinesIntersect(maxW, EL_Ex, EX, slope_X1, slope_y1, slope_X2, slope_y2, xint, yint)

                If slope_y1 <> UL_EL Or slope_y2 <> UL_EL Then
                    If inslope Then
                        CloseToSlope = True
                    End If

                End If
            Next

        End If


        Return CloseToSlope
    End Function

    ''' <summary>
    ''' Returns True only when every point shares the same Y. An empty or single-point array skips
    ''' the loop and also gives True. An exception, such as a Nothing array, leaves the result
    ''' False.
    ''' </summary>
    Public Function CheckSurfaceIsLevel(ByRef S() As Dpoint) As Boolean
        Dim bRES As Boolean = False

        Try
            For i = 1 To S.GetUpperBound(0)
                If S(i).Y <> S(i - 1).Y Then Return bRES
            Next
            bRES = True
        Catch ex As Exception

        End Try

        Return bRES
    End Function

    ''' <summary>
    ''' Takes the stage of wall 0 or wall 1 and finds its basic side. Any other Windex leaves 0. The
    ''' value is then passed to PARATIE_DrivingSide, whose return value is the final result.
    ''' </summary>
    Public Function DrivingSideBasic(ByRef DS As DesignSection, ByRef Windex As Integer, ByRef MyN As Integer) As Integer
        Dim iSide As Integer
        Select Case Windex
            Case 0
                iSide = DrivingSideBasic(DS.Staging(0).S(MyN))
            Case 1
                iSide = DrivingSideBasic(DS.Staging(1).S(MyN))
        End Select
        iSide = PARATIE_DrivingSide(Windex, DS, iSide)
        Return iSide
    End Function

    ''' <summary>
    ''' Compares the ground beside the wall on each side, using the last left point and the first
    ''' right point. The higher side drives: left 10 against right 6 gives -1, and equal levels give
    ''' 0.
    ''' </summary>
    Public Function DrivingSideBasic(ByRef ST As Stage) As Integer
        DrivingSideBasic = 0
        If ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y > ST.SurfaceR(0).Y Then
            DrivingSideBasic = -1
        ElseIf ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y < ST.SurfaceR(0).Y Then
            DrivingSideBasic = 1
        End If

    End Function
    ''' <summary>
    ''' Checks the rules in order and the first decisive one wins. First comes PARATIE_DrivingSide,
    ''' then the ground levels at the wall, then the water levels. After that it looks ahead at
    ''' later stages. With a right wall and equal water levels, it compares the levels across both
    ''' walls instead.
    ''' </summary>
    Public Function DrivingSide(ByVal MyN As Integer, ByRef MyW As WallResults, ByRef myST As Stage, ByRef MySTF As Stage, ByRef GWT As GroundWaterStageData, ByRef MyB As Boring, ByRef MyU As Integer, ByRef MySoils() As Soil, ByRef tempUserCode As General_SoilCode, ByRef DS As DesignSection, ByRef Windex As Integer, ByRef UseCustomLineMode As Boolean, ByRef Winst As WallInstance, ByRef p3 As Project3D_Deep) As Integer
        Dim ist2 As Integer
        DrivingSide = 0
        Dim iSTART As Integer = myST.SurfaceL.GetUpperBound(0)

        Try
            DrivingSide = PARATIE_DrivingSide(Windex, DS, DrivingSide)
            ' A nonzero answer from PARATIE_DrivingSide overrides every geometric rule below.
            If DrivingSide <> 0 Then Exit Function
            If myST.SurfaceL(iSTART).Y <> myST.SurfaceR(0).Y Then
                If myST.SurfaceL(iSTART).Y > myST.SurfaceR(0).Y Then
                    DrivingSide = -1
                Else
                    DrivingSide = 1
                End If
            ElseIf myST.SurfaceL(iSTART).Y = myST.SurfaceR(0).Y Then
                ' Water levels are compared rounded to one decimal, so 5.04 and 4.96 both count as
                ' 5.0. With a right wall, equal water skips straight to the two-wall comparison.
                If DS.UseRightWall AndAlso Math.Round(myST.Water.Z, 1) = Math.Round(myST.Water.Zexc, 1) Then

                Else
                    ' The side with the higher water drives, but only when that water stands above
                    ' WallBottomActive. Otherwise the later stages decide.
                    If myST.Water.Z > myST.Water.Zexc Then
                        If myST.Water.Z > myST.WallBottomActive Then
                            DrivingSide = -1
                            Exit Function
                        End If
                    ElseIf myST.Water.Z < myST.Water.Zexc Then
                        If myST.Water.Zexc > myST.WallBottomActive Then
                            DrivingSide = 1
                            Exit Function
                        End If
                    End If
                    ' Scans later stages of the same wall, from MyN + 1 through the last stage.
                    ' The first stage with a difference at the wall, or else in average surface
                    ' elevation, decides the side. When none differs, the function leaves with 0.
                    If Windex = 0 And MyN < DS.GetNumberOfStages() Then
                        Dim tempEL_LAT As Double
                        For ist2 = MyN + 1 To DS.GetNumberOfStages
                            iSTART = DS.Staging(0).S(ist2).SurfaceL.GetUpperBound(0)
                            If DS.Staging(0).S(ist2).SurfaceL(iSTART).Y > DS.Staging(0).S(ist2).SurfaceR(0).Y Then
                                DrivingSide = -1
                                Exit Function
                            ElseIf DS.Staging(0).S(ist2).SurfaceL(iSTART).Y < DS.Staging(0).S(ist2).SurfaceR(0).Y Then
                                DrivingSide = 1
                                Exit Function
                            Else
                                Dim elL As Double = AverageStageSurfaceEL(DS.Staging(0).S(ist2).SurfaceL)
                                Dim elR As Double = AverageStageSurfaceEL(DS.Staging(0).S(ist2).SurfaceR)
                                If elL > elR Then
                                    DrivingSide = -1
                                    Exit Function
                                ElseIf elL < elR Then
                                    DrivingSide = 1
                                    Exit Function
                                End If
                            End If
                        Next
                        'use average stage EL

                    ElseIf Windex = 1 And MyN < DS.GetNumberOfStages() Then
                        For ist2 = MyN + 1 To DS.GetNumberOfStages
                            iSTART = DS.Staging(1).S(ist2).SurfaceL.GetUpperBound(0)

                            If DS.Staging(1).S(ist2).SurfaceL(iSTART).Y > DS.Staging(1).S(ist2).SurfaceR(0).Y Then
                                DrivingSide = -1
                                Exit Function
                            ElseIf DS.Staging(1).S(ist2).SurfaceL(iSTART).Y < DS.Staging(1).S(ist2).SurfaceR(0).Y Then
                                DrivingSide = 1
                                Exit Function
                            Else
                                Dim elL As Double = AverageStageSurfaceEL(DS.Staging(1).S(ist2).SurfaceL)
                                Dim elR As Double = AverageStageSurfaceEL(DS.Staging(1).S(ist2).SurfaceR)
                                If elL > elR Then
                                    DrivingSide = -1
                                    Exit Function
                                ElseIf elL < elR Then
                                    DrivingSide = 1
                                    Exit Function
                                End If

                            End If
                        Next
                    Else
                        DrivingSide = -1 'arbitrary case
                        Dim elL As Double = AverageStageSurfaceEL(DS.Staging(0).S(ist2).SurfaceL)
                        Dim elR As Double = AverageStageSurfaceEL(DS.Staging(0).S(ist2).SurfaceR)
                        If elL > elR Then
                            DrivingSide = -1
                            Exit Function
                        ElseIf elL < elR Then
                            DrivingSide = 1
                            Exit Function
                        End If
                    End If
                    Exit Function
                End If
                ' Two-wall case. Wall 0 drives from the left when its left ground is above the
                ' right ground of wall 1's stage; for example, 12 against 8 gives -1. Wall 1
                ' drives from the right when wall 0's left level is below both wall 0's right
                ' level and the current left level.
                If DS.UseRightWall Then
                    Dim EPN As Double
                    Select Case Windex
                        Case 0
                            EPN = DS.Staging(1).S(MyN).SurfaceR(0).Y
                            If DS.Staging(0).S(MyN).SurfaceL(DS.Staging(0).S(MyN).SurfaceL.GetUpperBound(0)).Y > EPN Then
                                DrivingSide = -1
                            End If
                        Case 1
                            EPN = DS.Staging(0).S(MyN).SurfaceL(DS.Staging(0).S(MyN).SurfaceL.GetUpperBound(0)).Y
                            If EPN < DS.Staging(0).S(MyN).SurfaceR(0).Y And EPN < myST.SurfaceL(iSTART).Y Then
                                DrivingSide = 1
                            End If
                    End Select
                Else
                    ' No driving side
                End If

            End If

        Catch ex As Exception
            ' On any error the result falls back to the plain comparison of the ground levels
            ' beside the wall.
            DrivingSide = 0
            If myST.SurfaceL(iSTART).Y > myST.SurfaceR(0).Y Then
                DrivingSide = -1
            ElseIf myST.SurfaceL(iSTART).Y < myST.SurfaceR(0).Y Then
                DrivingSide = 1
            End If
        End Try
    End Function

End Module
