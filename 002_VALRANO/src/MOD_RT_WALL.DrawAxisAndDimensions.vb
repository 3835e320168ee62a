' Builds and draws the result axes stacked above a wall section view, and separately draws
' dimension lines around an RT_Wall outline. Draw_MyXaxis_RT_Wall reads the global DrawMyResults
' flags to decide which result axes exist: pressure-type, moment, shear, deformation and
' axial/hoop. It records each axis kind in AxType and sizes MyG to match. It then scans the stored
' results of one wall or all walls to set each axis range, grid, title and pixel scale, and hands
' each axis to DrawXAxis with its zero on the wall's pixel x. RT_Wall_DrawDimensions converts an
' outline's vertices to pixels and labels each horizontal and vertical edge length.
Imports GMap.NET.WindowsForms
Imports GMap.NET
Imports GMap.NET.MapProviders
Imports System.Runtime.InteropServices
Imports DeepEx2.clsXTOD
Imports DevExpress.XtraPrinting.Export.Pdf
Imports DevExpress.XtraReports.Templates

Partial Module MOD_RT_WALL

    ''' <summary>
    ''' AxType and MyG are resized here to NA+1 entries and, on return, hold one axis kind and one
    ''' GraphSetting per axis. MyGS supplies the shared drawing scale and vertical range, and Xo/Yo
    ''' give the pixel origin. With CheckALL the ranges cover walls 0 through DS.GetNumberOfWalls
    ''' inclusive; otherwise they cover only Windex. When no result flag is set, nothing is drawn
    ''' and both arrays are left untouched.
    ''' </summary>
    Sub Draw_MyXaxis_RT_Wall(ByRef g As System.Drawing.Graphics, ByVal MyN As Integer, ByRef MyG() As MODgraphs.GraphSetting, ByVal MyGS As MODgraphs.GraphSetting, ByRef AxType() As Integer, ByVal Xo As Integer, ByVal Yo As Integer, ByVal CheckALL As Boolean, ByVal Windex As Integer, ByRef MyInfo As MODprojectInfo.ProjectInformation, ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef MyFontTitle As System.Drawing.Font, ByRef MyFont As System.Drawing.Font, Optional ByVal ForceScaleX As Boolean = False, Optional ByRef MyGRB() As MODgraphs.GraphSetting = Nothing)

        Dim i, j, NA, Imin, Imax, M As Integer
        Dim Rmin As Double = 0
        Dim Rmax As Double = 0
        Dim SVi, SVf As Double
        Dim Temp As String

        Imin = Windex
        Imax = Windex
        Temp = " "
        Dim ScaleX As Double = MyGS.ScaleX
        Dim ScaleY As Double = MyGS.ScaleY
        Dim Xt, Yb, Xc, Xtest As Integer
        Dim BrushB As New SolidBrush(Color.Black)

        ' Pixel x of the wall line; each axis is later shifted so that its zero value lands here.
        Xt = CInt(Xo + (DS.Staging(Windex).MyWall.X - MyGS.Xmin) * ScaleX)
        Dim Xmax As Double
        Dim Ytop As Double = DS.Staging(Windex).MyWall.Top
        ' With a custom result-axis elevation, the axes are stacked from the shifted top instead
        ' of the wall top.
        If DS.UseCustomResultAxisElevation Then Ytop += DS.CustomAxisElevationDifference
        ' Screen y grows downward, so MyGS.Ymax maps to Yo and higher elevations give smaller
        ' pixel values.
        Yb = CInt(Yo + (MyGS.Ymax - Ytop) * ScaleY)
        Yb = CInt(Yo + (MyGS.Ymax - Ytop) * ScaleY)

        ' Xc is the right-hand pixel limit for the positive side of each axis; it bounds SVf in
        ' the scale calculation near the end of the loop.
        Xc = CInt(Xo + (DS.Staging(Windex).S(0).GetRightXLimit - DS.Staging(Windex).S(0).SurfaceL(0).X) * ScaleX)
        If CheckALL Then
            If DS.GetNumberOfWalls > 0 Then
                Select Case Windex
                    Case 0
                        ' When all walls are shown, the first wall's axes may not reach past two
                        ' thirds of the gap to the second wall; for example, walls at x=0 and x=6
                        ' cap Xc at the pixel for x=4.
                        Xc = Math.Min(Xc, Xo + (DS.Staging(0).MyWall.X + (DS.Staging(1).MyWall.X - DS.Staging(0).MyWall.X) * 2 / 3 - MyGS.Xmin) * ScaleX)

                    Case 1

                End Select
            End If
        End If

        ' NA is the highest axis index, and -1 means there is no axis. All pressure-type flags
        ' share the single axis 0.
        NA = -1

        ' These flags go to Set_RT_Wall_ResultScale for RT walls: TensionL for results 1 and 2,
        ' TensionP for 6, and CloseL for 49.
        Dim TensionP, TensionL, CloseL As Boolean

        If DrawMyResults(0) Then
            NA = 0 'pressures 0
        End If

        If DrawMyResults(1) Then
            NA = 0
            TensionL = True
        End If

        If DrawMyResults(2) Then
            NA = 0
            TensionL = True
        End If

        If DrawMyResults(6) Then
            NA = 0
            TensionP = True
        End If

        If DrawMyResults(7) Then
            NA = 0
        End If

        If DrawMyResults(23) Then
            NA = 0
        End If

        If DrawMyResults(49) Then
            NA = 0
            CloseL = True
        End If

        If Not NA < 0 Then
            ReDim Preserve AxType(NA)
            AxType(NA) = 0
        End If

        ' Flags 8, 9 and 10 add axis kinds 1 (moment), 2 (shear) and 3 (deformation). If no
        ' pressure flag was set, the first of these becomes axis 0.
        For i = 8 To 10
            If (DrawMyResults(i) And i <> 23) Then
                NA = NA + 1
                ReDim Preserve AxType(NA)
                AxType(NA) = i - 7
            End If
        Next

        ' Axial and hoop results share one axis of kind 4.
        If DrawMyResults(28) Or DrawMyResults(35) Then
            NA = NA + 1
            ReDim Preserve AxType(NA)
            AxType(NA) = 4
        End If
        ' DoneResAx marks axes whose unit-based starting range, grid and title are already set, so
        ' later walls only widen the range.
        Dim DoneResAx(NA) As Boolean
        For i = 0 To NA
            DoneResAx(i) = False
        Next

        If CheckALL Then
            Imin = 0
            ' Imax is inclusive, so Staging must hold GetNumberOfWalls+1 entries.
            Imax = DS.GetNumberOfWalls
        Else
            Imin = Windex
            Imax = Windex
        End If

        If NA < 0 Then
            Exit Sub
        Else
            ' MyG is resized to one setting per axis while existing settings are kept, so fields
            ' not assigned below keep their earlier values.
            ReDim Preserve MyG(NA)
        End If

        ' Rmin and Rmax carry over from wall to wall within one axis, so the range covers every
        ' active wall. They are reset to 0 only after the walls of that axis are done. ScaleX is
        ' recomputed for each active wall, so the last active wall sets it.
        For i = 0 To NA
            For j = Imin To Imax
                ' A wall with no active wall in stage MyN contributes nothing and does not mark
                ' the axis as done.
                If Not DS.Staging(j).S(MyN).AnyWallIsActive Then GoTo NEXTJ
                With MyG(i)
                    Select Case AxType(i)
                        Case 0 'pressures
                            ' The starting values give the axis a minimum span even when all
                            ' results are small.
                            If Not DoneResAx(i) Then
                                Select Case MyInfo.UnitSystem
                                    Case 1
                                        Rmin = 1
                                        Rmax = 1
                                        .MajorGridX = 1
                                        .MinorGridX = 0.25
                                        Temp = "(ksf)"
                                    Case 4
                                        Rmin = 1
                                        Rmax = 1
                                        .MajorGridX = 5
                                        .MinorGridX = 1
                                        Temp = "(" & MyInfo.UnitS & ")"
                                    Case Else
                                        Rmin = 10
                                        Rmax = 10
                                        .MajorGridX = 50
                                        .MinorGridX = 10
                                        Temp = "(" & MyInfo.UnitS & ")"
                                End Select
                                ' LangNumber 1 selects Italian titles; any other value gives
                                ' English.
                                If LangNumber <> 1 Then
                                    Temp = "Pressures " & Temp
                                Else
                                    Temp = "Pressioni " & Temp
                                End If
                            End If

                            ' For pressure-type results, Rmin collects the largest left-side value
                            ' as a positive magnitude, which is turned negative after the Select.
                            ' Example with the metric defaults of 10/10: left values peaking at 35
                            ' and right values at 20 give Rmin=35 and Rmax=20 before negation.
                            For M = 0 To DS.Staging(j).Wres.Nd
                                If DrawMyResults(0) Then
                                    SVi = DS.Staging(j).Wres.SpLI(M).R(MyN)
                                    Rmin = Math.Max(SVi, Rmin)
                                    SVi = DS.Staging(j).Wres.SpLJ(M).R(MyN)
                                    Rmin = Math.Max(SVi, Rmin)
                                    SVf = DS.Staging(j).Wres.SpRI(M).R(MyN)
                                    Rmax = Math.Max(SVf, Rmax)
                                    SVf = DS.Staging(j).Wres.SpRJ(M).R(MyN)
                                    Rmax = Math.Max(SVf, Rmax)
                                End If

                                If DrawMyResults(1) Then
                                    SVi = DS.Staging(j).Wres.SvTL(M, MyN)
                                    Rmin = Math.Max(SVi, Rmin)
                                    SVf = DS.Staging(j).Wres.SvTR(M, MyN)
                                    Rmax = Math.Max(SVf, Rmax)
                                End If

                                If DrawMyResults(2) Then
                                    SVi = DS.Staging(j).Wres.SvL(M, MyN)
                                    Rmin = Math.Max(SVi, Rmin)
                                    SVf = DS.Staging(j).Wres.SvR(M, MyN)
                                    Rmax = Math.Max(SVf, Rmax)
                                End If

                                If DrawMyResults(6) Then
                                    SVi = DS.Staging(j).Wres.WpresL(M, MyN)
                                    Rmin = Math.Max(SVi, Rmin)
                                    SVf = DS.Staging(j).Wres.WpresR(M, MyN)
                                    Rmax = Math.Max(SVf, Rmax)
                                End If

                                If DrawMyResults(7) Then
                                    SVi = DS.Staging(j).Wres.QpresI(M, MyN)
                                    SVf = DS.Staging(j).Wres.QpresJ(M, MyN)
                                    ' The absolute value widens the left magnitude and the signed
                                    ' value widens the right side, so values of either sign fit on
                                    ' the axis.
                                    Rmin = Math.Max(Math.Abs(-SVi), Rmin)
                                    Rmin = Math.Max(Math.Abs(-SVf), Rmin)
                                    Rmax = Math.Max(SVi, Rmax)
                                    Rmax = Math.Max(SVf, Rmax)
                                End If

                                If DrawMyResults(23) Then
                                    SVi = DS.Staging(j).Wres.EQI(M, MyN)
                                    SVf = DS.Staging(j).Wres.EQJ(M, MyN)
                                    Rmin = Math.Max(Math.Abs(-SVi), Rmin)
                                    Rmin = Math.Max(Math.Abs(-SVf), Rmin)
                                    Rmax = Math.Max(SVi, Rmax)
                                    Rmax = Math.Max(SVf, Rmax)
                                End If

                                ' Unlike the other pressure results, wave values use Math.Min for
                                ' Rmin, so a negative wave value enters the lower bound directly.
                                If DrawMyResults(49) Then
                                    SVi = DS.Staging(j).Wres.uWaveL(M, MyN)
                                    Rmin = Math.Min(SVi, Rmin)
                                    SVf = DS.Staging(j).Wres.uWaveL(M, MyN)
                                    Rmax = Math.Max(SVf, Rmax)

                                    SVi = DS.Staging(j).Wres.uWaveR(M, MyN)
                                    Rmin = Math.Min(SVi, Rmin)
                                    SVf = DS.Staging(j).Wres.uWaveR(M, MyN)
                                    Rmax = Math.Max(SVf, Rmax)
                                End If

                            Next
                            ' On an RT wall the range is made symmetric about zero. Xmax keeps the
                            ' scale limit returned by Set_RT_Wall_ResultScale for use after ScaleX
                            ' is computed.
                            If DS.Staging(j).MyWall.UseRT_Wall Then
                                With DS.Staging(j)
                                    Xmax = Set_RT_Wall_ResultScale(MyN, .RT_Wal, .S(MyN), MyGS, MyInfo, Rmax, TensionP, TensionL, CloseL)
                                End With
                                Rmin = -Rmax
                            End If


                        Case 1 'moment
                            If Not DoneResAx(i) Then
                                Select Case MyInfo.UnitSystem
                                    Case 1
                                        Rmin = 10
                                        Rmax = 10
                                        Temp = "(k-ft/ft)"
                                        .MajorGridX = 50
                                        .MinorGridX = 10
                                    Case 4
                                        Rmin = 10
                                        Rmax = 2
                                        Temp = "(" & MyInfo.UnitM & "/" & MyInfo.UnitL & ")"
                                        .MajorGridX = 10
                                        .MinorGridX = 2.5
                                    Case Else
                                        Rmin = 100
                                        Rmax = 25
                                        Temp = "(" & MyInfo.UnitM & "/" & MyInfo.UnitL & ")"
                                        .MajorGridX = 50
                                        .MinorGridX = 10
                                End Select
                            End If
                            .UseMinorGridX = True
                            For M = 0 To DS.Staging(j).Wres.Nd
                                ' Moments are divided by Wres.S and sign-flipped, so positive
                                ' stored moments plot on the left side.
                                SVi = -(DS.Staging(j).Wres.M(M, MyN) / DS.Staging(j).Wres.S)
                                Rmin = Math.Min(SVi, Rmin)

                                If Show_CapacityM Then
                                    ' Capacity curves widen both sides; without Show_CapacityM,
                                    ' Rmax keeps only its starting value for this axis.
                                    Rmin = Math.Min(Rmin, -DS.Staging(j).Wres.MultL(M, MyN) / DS.Staging(j).Wres.S)
                                    Rmax = Math.Max(SVi, Rmax)
                                    Rmax = Math.Max(Rmax, DS.Staging(j).Wres.MultR(M, MyN) / DS.Staging(j).Wres.S)
                                End If
                            Next

                            ' Envelopes replace, rather than widen, the range gathered so far.
                            If Show_Envelopes Then
                                Rmin = -DS.Staging(j).Wres.MmaxP / DS.Staging(j).Wres.S
                                Rmax = -DS.Staging(j).Wres.MmaxN / DS.Staging(j).Wres.S
                            End If
                            If Not DoneResAx(i) Then
                                If LangNumber <> 1 Then
                                    Temp = "Moment " & Temp
                                Else
                                    Temp = "Momento " & Temp
                                End If
                            End If

                        Case 2 'shear
                            If Not DoneResAx(i) Then
                                ' Only unit system 1 and systems 2 or higher set starting values
                                ' here; any other value keeps Rmin and Rmax from before, which is
                                ' 0 at the first wall.
                                Select Case MyInfo.UnitSystem
                                    Case 1
                                        Rmin = 10
                                        Rmax = 10
                                        Temp = "(k/ft)"
                                        .MajorGridX = 10
                                        .MinorGridX = 5
                                    Case Is >= 2
                                        Rmin = 50
                                        Rmax = 10
                                        Temp = "(" & MyInfo.UnitF & "/" & MyInfo.UnitL & ")"
                                        .MajorGridX = 50
                                        .MinorGridX = 10
                                End Select
                            End If
                            ' The stage maximum and minimum shear may each be of either sign, so
                            ' each one widens both bounds.
                            SVi = DS.Staging(j).Wres.VmaxST(MyN) / DS.Staging(j).Wres.S
                            Rmin = Math.Min(SVi, Rmin)
                            Rmax = Math.Max(SVi, Rmax)
                            SVf = DS.Staging(j).Wres.VminST(MyN) / DS.Staging(j).Wres.S
                            Rmin = Math.Min(SVf, Rmin)
                            Rmax = Math.Max(SVf, Rmax)

                            If Show_Envelopes Then
                                Rmax = Math.Max(Rmax, DS.Staging(j).Wres.VmaxP / DS.Staging(j).Wres.S)
                                Rmin = Math.Min(Rmin, DS.Staging(j).Wres.VmaxN / DS.Staging(j).Wres.S)
                            End If
                            If Show_GlobalEnvelopes Then
                                Rmax = Math.Max(Rmax, DS.Staging(j).Wres.VmaxGlobal / DS.Staging(j).Wres.S)
                                Rmin = Math.Min(Rmin, DS.Staging(j).Wres.VminGlobal / DS.Staging(j).Wres.S)
                            End If

                            If Show_CapacityV Then
                                ' NaN capacity rows are skipped. Each remaining row widens the
                                ' left side by the negated left capacity and the right side by the
                                ' right capacity, both divided by Wres.S.
                                For M = 0 To DS.Staging(j).Wres.VultL.GetUpperBound(0)
                                    If Not Double.IsNaN(DS.Staging(j).Wres.VultL(M, MyN)) Then
                                        Rmin = Math.Min(Rmin, -DS.Staging(j).Wres.VultL(M, MyN) / DS.Staging(j).Wres.S)
                                        Rmax = Math.Max(SVi, Rmax)
                                        Rmax = Math.Max(Rmax, DS.Staging(j).Wres.VultR(M, MyN) / DS.Staging(j).Wres.S)
                                    End If
                                Next
                            End If


                            If Not DoneResAx(i) Then
                                If LangNumber <> 1 Then
                                    Temp = "Shear " & Temp
                                Else
                                    Temp = "Taglio " & Temp
                                End If
                            End If

                        Case 3 'deformation
                            If Not DoneResAx(i) Then
                                Select Case MyInfo.UnitSystem
                                    Case 1
                                        Rmin = 1
                                        Rmax = 1
                                        Temp = "(inch)"
                                        .MajorGridX = 1
                                        .MinorGridX = 0.25
                                    Case Is >= 2
                                        Rmin = 2
                                        Rmax = 0.5
                                        ' Unlike the other axes, this title is the bare unit, with
                                        ' no language prefix and no parentheses.
                                        Temp = MyInfo.UnitD
                                        .MajorGridX = 2
                                        .MinorGridX = 0.5
                                End Select

                            End If
                            ' Every row of column MyN in Wres.dx widens the range, with no
                            ' division by Wres.S.
                            For M = 0 To DS.Staging(j).Wres.dx.GetUpperBound(0)
                                SVi = DS.Staging(j).Wres.dx(M, MyN)
                                Rmin = Math.Min(SVi, Rmin)
                                Rmax = Math.Max(SVi, Rmax)
                            Next
                            ' Large deformations coarsen the grid. The 30 test runs second and
                            ' overrides the 10 case, so a peak of 45 ends with major 30 and minor
                            ' 5.
                            If Math.Abs(Rmin) > 10 Or Math.Abs(Rmax) > 10 Then
                                .MajorGridX = 10
                                .MinorGridX = 1
                            End If
                            If Math.Abs(Rmin) > 30 Or Math.Abs(Rmax) > 30 Then
                                .MajorGridX = 30
                                .MinorGridX = 5
                            End If

                        Case 4
                            If Not DoneResAx(i) Then
                                Select Case MyInfo.UnitSystem
                                    Case 1
                                        Rmin = 10
                                        Rmax = 10
                                        Temp = "(k/ft)"
                                        .MajorGridX = 10
                                        .MinorGridX = 5
                                    Case Is >= 2
                                        Rmin = 50
                                        Rmax = 50
                                        Temp = "(" & MyInfo.UnitF & "/" & MyInfo.UnitL & ")"
                                        .MajorGridX = 50
                                        .MinorGridX = 10
                                End Select


                                ' If both the axial and hoop flags apply, both prefixes are added,
                                ' with the hoop prefix first.
                                If DrawMyResults(28) Then 'axial
                                    If LangNumber <> 1 Then
                                        Temp = "Axial " & Temp
                                    Else
                                        Temp = "Azione assiale " & Temp
                                    End If
                                End If
                                If DrawMyResults(35) And DS.ShapeType = 2 Then 'hoop
                                    If LangNumber <> 1 Then
                                        Temp = "Hoop force " & Temp
                                    Else
                                        Temp = "Azione radiale " & Temp
                                    End If
                                End If
                            End If

                            SVi = DS.Staging(j).Wres.PminST(MyN) / DS.Staging(j).Wres.S
                            Rmin = Math.Min(SVi, Rmin)
                            SVf = DS.Staging(j).Wres.PmaxST(MyN) / DS.Staging(j).Wres.S
                            Rmax = Math.Max(SVf, Rmax)

                            ' Hoop extremes are compared without dividing by Wres.S.
                            Rmin = Math.Min(DS.Staging(j).Wres.HoopMin(MyN), Rmin)
                            Rmax = Math.Max(DS.Staging(j).Wres.HoopMax(MyN), Rmax)

                            ' Envelopes replace the stage range with the overall axial extremes,
                            ' then widen them by the hoop extremes of all stages when hoop results
                            ' are shown on shape type 2.
                            If Show_Envelopes Then
                                Rmax = DS.Staging(j).Wres.Pmax / DS.Staging(j).Wres.S
                                Rmin = DS.Staging(j).Wres.Pmin / DS.Staging(j).Wres.S
                                If (DrawMyResults(35) And DS.ShapeType = 2) Then
                                    Rmax = Math.Max(DS.Staging(j).Wres.HoopMaxALL, Rmax)
                                    Rmin = Math.Min(DS.Staging(j).Wres.HoopMinAll, Rmin)
                                End If

                            End If
                            If DS.Staging(j).S(MyN).AxialGeoIsCalculated Then
                                ' Compression capacity comes from the last row and tension
                                ' capacity from row 0, negated onto the left side.
                                Rmax = Math.Max(Rmax, DS.Staging(j).Wres.PaxialCapCompressionGEO(DS.Staging(j).Wres.PaxialCapCompressionGEO.GetUpperBound(0), MyN) / DS.Staging(j).Wres.S)
                                Rmin = Math.Min(Rmin, -DS.Staging(j).Wres.PaxialCapTensionGEO(0, MyN) / DS.Staging(j).Wres.S)
                            End If

                    End Select

                    ' When both bounds fit within one minor step, the grid is refined: major
                    ' becomes the old minor and minor becomes a quarter of it, so 50/10 becomes
                    ' 10/2.5.
                    If Math.Abs(Rmin) <= .MinorGridX And Math.Abs(Rmax) <= .MinorGridX Then
                        .MajorGridX = .MinorGridX
                        .MinorGridX *= 0.25
                    End If

                    ' A positive Rmin here is a left-side magnitude, so it is mirrored onto the
                    ' negative side.
                    If (Rmin > 0) Then
                        Rmin = -Rmin
                    End If

                    ' Rmin is pushed outward to a major multiple. With major 10, -37 gives
                    ' -Int(3.7)*10 = -30, which differs from -37, so it becomes -40; -30 stays
                    ' -30.
                    If (-Int(Math.Abs(Rmin / .MajorGridX)) * .MajorGridX = Rmin) Then
                        Rmin = -Int(Math.Abs(Rmin / .MajorGridX)) * .MajorGridX
                    Else
                        Rmin = -Int(Math.Abs(Rmin / .MajorGridX)) * .MajorGridX - .MajorGridX
                    End If
                    ' Int floors, so Rmax moves up to the next major multiple: with major 10, 37
                    ' becomes 40 and -5 becomes 0.
                    If (Int(Rmax / .MajorGridX) * .MajorGridX = Rmax) Then
                        Rmax = Int(Rmax / .MajorGridX) * .MajorGridX
                    Else
                        Rmax = Int(Rmax / .MajorGridX) * .MajorGridX + .MajorGridX
                    End If

                    ' Keeps the axis to at most 10 major steps by doubling both grid sizes and
                    ' rounding again. For example, -40..120 with major 10 is 16 steps, so major
                    ' becomes 20 and the range stays -40..120 in 8 steps.
                    If (Rmax - Rmin) / .MajorGridX > 10 Then
                        Do While (Rmax - Rmin) / .MajorGridX > 10
                            .MajorGridX *= 2
                            .MinorGridX *= 2
                            If (-Int(Math.Abs(Rmin / .MajorGridX)) * .MajorGridX = Rmin) Then
                                Rmin = -Int(Math.Abs(Rmin / .MajorGridX)) * .MajorGridX
                            Else
                                Rmin = -Int(Math.Abs(Rmin / .MajorGridX)) * .MajorGridX - .MajorGridX
                            End If
                            If (Int(Rmax / .MajorGridX) * .MajorGridX = Rmax) Then
                                Rmax = Int(Rmax / .MajorGridX) * .MajorGridX
                            Else
                                Rmax = Int(Rmax / .MajorGridX) * .MajorGridX + .MajorGridX
                            End If
                        Loop
                    End If

                    .Xmax = Rmax
                    .Xmin = Rmin

                    ' Only unit systems 1 and 2 set the vertical grid and title; other systems
                    ' keep the values already in the setting.
                    Select Case MyInfo.UnitSystem
                        Case 1
                            .MajorGridY = 10
                            .MinorGridY = 2
                            .Ytitle = "Z(ft)"
                        Case 2
                            .MajorGridY = 2
                            .MinorGridY = 0.5
                            .Ytitle = "Z(m)"
                    End Select
                    .XaxisPen = New Pen(Color.Black)
                    .XaxisPen.Width = 1
                    .UseAutoScale = False

                    .MajorGridPenX = New Pen(Color.DarkGray)
                    .MajorGridPenX.Width = 1
                    .MajorGridPenY = New Pen(Color.LightGray)
                    .MajorGridPenY.Width = 1
                    .MinorGridPenX = New Pen(Color.LightGray)
                    .MinorGridPenX.Width = 1
                    .MinorGridPenY = New Pen(Color.DarkGray)
                    .MinorGridPenY.Width = 1

                    .LegendLocate = 3
                    .ShowLegend = True

                    .TickSizeX = 8
                    .TickSizeY = 10

                    .UseMajorGridX = True
                    .UseMajorGridY = True
                    .UseMajorTickX = True
                    .UseMajorTickY = True
                    ' Minor X grid lines are off for each axis here, while minor X ticks stay on.
                    .UseMinorGridX = False
                    .UseMinorGridY = False
                    .UseMinorTickX = True
                    .UseMinorTickY = False
                    .Xtitle = Temp

                    ' The axis shares the section's vertical scale and range, so its Y grid lines
                    ' up with the drawing.
                    .ScaleY = ScaleY
                    .UseAutoScale = False
                    .ReverseX = False

                    .Ymax = MyGS.Ymax
                    .Ymin = MyGS.Ymin


                    ' Pixels per result unit are found separately for the left span (from the left
                    ' surface to the wall, divided by |Rmin|) and the right span (from the wall to
                    ' Xc, divided by |Rmax|). The smaller value is used, with a 25% margin.
                    ' Example: 300 px over 40 gives 7.5 and 200 px over 40 gives 5, so ScaleX is
                    ' 3.75.
                    Try
                        Dim X0 As Integer = CInt(Xo + (DS.Staging(Windex).S(MyN).SurfaceL(0).X - MyGS.Xmin) * MyGS.ScaleX)
                        SVi = (Xt - X0) / Math.Abs(Rmin)
                        SVf = (Xc - Xt) / Math.Abs(Rmax)
                    Catch ex As Exception
                        SVi = 10
                        SVf = 10
                    End Try
                    .ScaleX = Math.Min(SVi, SVf) * 0.75

                    ' For a pressure axis on an RT wall, the scale may not exceed the limit from
                    ' Set_RT_Wall_ResultScale.
                    If AxType(i) = 0 And DS.Staging(j).MyWall.UseRT_Wall Then
                        .ScaleX = Math.Min(.ScaleX, Xmax)
                    End If
                    DoneResAx(i) = True
                End With

NEXTJ:
            Next
            Rmin = 0
            Rmax = 0
        Next

        ' When ForceScaleX is True, MyGRB must hold at least NA+1 settings. Their scales replace
        ' the computed ones, while the ranges and grids stay as computed.
        If ForceScaleX Then

            For i = 0 To NA
                MyG(i).ScaleX = MyGRB(i).ScaleX
            Next

        End If

        ' Axes sit above the wall top: 50 extra pixels leave room for dimensions, and 20 more
        ' pixels are always added.
        If Show_Dimensions Then Yb += -50

        Yb -= 20

        For i = 0 To NA
            ' Shifts the axis start left by the negative part of the range so that its zero falls
            ' on Xt; for example, Xt 400, Xmin -40 and ScaleX 3.75 give 250.
            Xtest = CInt(Xt - Math.Abs(MyG(i).Xmin) * MyG(i).ScaleX)
            DrawXAxis(g, Xtest, Yb, MyG(i), MyFontTitle, MyFont)

            ' Each further axis is stacked 50 pixels higher than the one before.
            Yb += -50

        Next

    End Sub



    ''' <summary>
    ''' Labels each horizontal and vertical edge of outline R in red, 20 pixels outside its bounding
    ''' box. Horizontal edges go above or below the outline and vertical edges go to its left or
    ''' right. R.x and R.y are paired vertex coordinates and need at least one entry; with a single
    ''' vertex nothing is drawn. Xo/Zo give the pixel origin, and MyG gives the scale and the
    ''' Xmin/Ymax reference.
    ''' </summary>
    Sub RT_Wall_DrawDimensions(ByRef g As System.Drawing.Graphics, ByRef MyF As Font, ByRef MyG As MODgraphs.GraphSetting, ByRef R As RT_Wall, ByRef Xo As Integer, ByRef Zo As Integer, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef MyFont As Font)
        Dim BrushB As New SolidBrush(Color.Black)
        Dim MyPen As New Pen(Color.Black)
        Dim Yi, Yj, Xi, Xj, Xtest As Integer
        Dim INSETmin As Single
        Dim Temp As String
        Dim i, j As Integer
        Dim dx As Double
        Dim ScaleX As Double = MyG.ScaleX
        Dim ScaleY As Double = MyG.ScaleY
        ' Edges run between consecutive vertices up to index j; the outline is not closed back to
        ' vertex 0.
        j = R.x.GetUpperBound(0)

        ' Bounding box of the vertices in model units.
        Dim Xmin As Double = R.x(0)
        Dim XMax As Double = R.x(0)
        Dim Ymin As Double = R.y(0)
        Dim Ymax As Double = R.y(0)
        For i = 1 To j
            Xmin = Math.Min(Xmin, R.x(i))
            XMax = Math.Max(XMax, R.x(i))
            Ymin = Math.Min(Ymin, R.y(i))
            Ymax = Math.Max(Ymax, R.y(i))
        Next
        Dim Yei, Yef As Double
        ' Screen y grows downward, so Yei is the pixel of the lowest point and Yef the pixel of
        ' the highest.
        Yei = Zo + (MyG.Ymax - Ymin) * ScaleY
        Yef = Zo + (MyG.Ymax - Ymax) * ScaleY

        Dim Xsx, Xdx As Double
        Xsx = Xo + (Xmin - MyG.Xmin) * ScaleX
        Xdx = Xo + (XMax - MyG.Xmin) * ScaleX

        ' Dimension lines sit 20 pixels outside the box on every side.
        Dim Dimsx As Double = Xsx - 20
        Dim Dimdx As Double = Xdx + 20
        Dim YeiDIM As Double = Yei + 20
        Dim YefDIM As Double = Yef - 20
        For i = 0 To j - 1
            ' Coordinates are compared at 3 decimals, so near-equal values count as having no
            ' horizontal run.
            If Math.Round(R.x(i), 3) <> Math.Round(R.x(i + 1), 3) Then
                ' The side is chosen against the first vertex's elevation, not the current edge: a
                ' run whose end lies above R.y(0) is dimensioned along the top, and any other run
                ' along the bottom.
                If R.y(i + 1) > R.y(0) Then
                    Xi = CInt(Xo + (R.x(i) - MyG.Xmin) * ScaleX)
                    Xj = CInt(Xo + (R.x(i + 1) - MyG.Xmin) * ScaleX)
                    dx = Math.Abs(R.x(i) - R.x(i + 1))
                    ' The label is the run length rounded to 2 decimals, followed by MyI.UnitL.
                    Temp = CStr(Math.Round(dx, 2)) & " " & MyI.UnitL
                    DrawDimension(g, Xj, YefDIM, Xi, YefDIM, 10, -1, Temp, Color.Red, MyFont)
                Else

                    Xi = CInt(Xo + (R.x(i) - MyG.Xmin) * ScaleX)
                    Xj = CInt(Xo + (R.x(i + 1) - MyG.Xmin) * ScaleX)
                    dx = Math.Abs(R.x(i) - R.x(i + 1))
                    Temp = CStr(Math.Round(dx, 2)) & " " & MyI.UnitL
                    DrawDimension(g, Xi, YeiDIM, Xj, YeiDIM, 10, 0, Temp, Color.Red, MyFont)
                End If
            End If
            ' Rising edges are dimensioned on the left line Dimsx and falling edges on the right
            ' line Dimdx.
            If Math.Round(R.y(i), 3) <> Math.Round(R.y(i + 1), 3) Then
                If R.y(i + 1) > R.y(i) Then
                    Yi = CInt(Zo + (MyG.Ymax - R.y(i)) * ScaleY)
                    Yj = CInt(Zo + (MyG.Ymax - R.y(i + 1)) * ScaleY)
                    dx = Math.Abs(R.y(i) - R.y(i + 1))
                    Temp = CStr(Math.Round(dx, 2)) & " " & MyI.UnitL
                    DrawDimension(g, Dimsx, Yi, Dimsx, Yj, 10, 0, Temp, Color.Red, MyFont)
                Else
                    Yi = CInt(Zo + (MyG.Ymax - R.y(i)) * ScaleY)
                    Yj = CInt(Zo + (MyG.Ymax - R.y(i + 1)) * ScaleY)
                    dx = Math.Abs(R.y(i) - R.y(i + 1))
                    Temp = CStr(Math.Round(dx, 2)) & " " & MyI.UnitL
                    DrawDimension(g, Dimdx, Yi, Dimdx, Yj, 10, -1, Temp, Color.Red, MyFont)
                End If
            End If
        Next
        ' Only the brush and pen created here are disposed; the Graphics and fonts come from the
        ' caller.
        BrushB.Dispose()
        MyPen.Dispose()

    End Sub

End Module
