' Sizes a waler beam for its governing stage and draws a one-page stacked report of its results.
' The optimizers pick the stage with the largest stress check, then the element with the largest
' check in that stage. They take the larger absolute end moment and axial force there, factor
' them, and hand them with unbraced lengths to a steel or timber section optimizer. The report's
' entry overload fixes the drawing limits and one pixel-per-model-unit scale, then calls the
' worker overload. The worker draws the plan, result diagrams in bands stacked downward, the
' stress graph, dimensions and support reactions, using the scale helpers and the description
' builder.
Partial Module MOD_Wales3D

    Partial Public Class WaleSegment
        ''' <summary>
        ''' Returns the outcome of Optimize_Steel_Beam for the critical stage and element. When
        ''' several beams share the waler, loads are reduced per beam. They are also already
        ''' multiplied by the structural factor, so the optimizer itself receives a factor of 1.0.
        ''' </summary>
        Public Function OptimizeWaler(ByRef MyIndex As Integer, ByRef WLS As WaleSection, ByRef STLcodeIndex As Integer, _
                                  keepSameDepth As Boolean, KeepWithinLimits As Boolean, ByRef Dplus As Double, ByRef Dminus As Double, _
                                  ByRef Dmin As Double, ByRef Dmax As Double, ByRef DR As Double, ByRef Tmin As Double, ByRef Tmax As Double, ByRef DT As Double, _
                                  ByRef DS As DesignSection, ByRef P3 As Project3D_Deep) As Boolean
            'optimize the WALE design
            Dim MystageIndex As Integer = CriticalStage()
            ' Structural safety factor for the critical stage; a service-level steel code replaces
            ' it with 1.0 so the loads stay unfactored.
            Dim Constant_Fs_All As Double = GetFS_Structural(MystageIndex, DS)
            If SteelCodes(DS.MySteelCode).IsService Then Constant_Fs_All = 1.0

            Dim NSEGs As Integer = -1
            Dim NCs(), NDs() As Integer, Ls() As Double
            Dim N1, N2 As Integer()
            Dim SG2(), SG3() As Double


            ' Fills the per-element unbraced-length arrays for this segment at the critical stage;
            ' SG2 and SG3 are read below at the critical element index.
            GenerateUnbracedLengthsAndIndexes(Ls, N1, N2, NDs, NCs, NSEGs, MystageIndex, MyIndex, SG2, SG3, P3)


            ' Unit effective-length factors Kx and Ky, unit CmX, CmY and Cb, and angle AnB taken
            ' from the section's Beta, so a Beta of 90 gives an AnB of 0.
            Dim MyBeamCheckParams As Beam_Check = New Beam_Check
            MyBeamCheckParams.Kx = 1
            MyBeamCheckParams.Ky = 1
            MyBeamCheckParams.CmX = 1
            MyBeamCheckParams.CmY = 1
            MyBeamCheckParams.Cb = 1
            MyBeamCheckParams.AnA = 0.0
            MyBeamCheckParams.AnB = 0.0
            MyBeamCheckParams.Cb = 1
            MyBeamCheckParams.CmX = 1
            MyBeamCheckParams.CmY = 1
            MyBeamCheckParams.Kx = 1
            MyBeamCheckParams.Ky = 1
            MyBeamCheckParams.UseAngleA = True
            MyBeamCheckParams.AnB = 90 - WLS.Beta
            MyBeamCheckParams.IncludeWeight = True

            Dim MyPrefSizeIndex As Integer = P3.DesignSections(0).SizeStandard
            Dim Mymultiplier As Double = 1
            Dim MyScale As Double = 1

            ' Identical beams share the load equally: with nBeams = 2, each beam is checked for
            ' half the moment and half the axial force.
            If WLS.UseMultipleBeams Then
                Mymultiplier = WLS.nBeams
                MyScale = 1 / WLS.nBeams
            End If


            ' The elastic modulus and the first Ft entry of the selected steel material are
            ' written into the beam before it is optimized.
            WLS.BM.E = P3.Steel(WLS.SteelMatIndex).E
            WLS.BM.Fy = P3.Steel(WLS.SteelMatIndex).Ft(0)

            ' Element with the highest stress check at the critical stage; its lengths set Lb and
            ' Ly from SG2, and Lx and Ltotal from SG3.
            Dim jIndex As Integer = ReturnCriticalStressPoint(MystageIndex)
            MyBeamCheckParams.Lb = SG2(jIndex)
            MyBeamCheckParams.Lx = SG3(jIndex)
            MyBeamCheckParams.Ly = SG2(jIndex)
            MyBeamCheckParams.Ltotal = SG3(jIndex)

            Dim Mloads As BeamLoad
            Dim OutcomeStr As String
            Dim ConstantFs As Double = 1.0

            'set critical load Combination
            With MyWaler
                ' Larger absolute end value of element jIndex, per beam, times the safety factor.
                ' Example: MI = -120, MJ = 80, nBeams = 2 and factor 1.5 give 120 x 0.5 x 1.5 =
                ' 90.
                Mloads.Mx = Math.Max(Math.Abs(.RES(MystageIndex).MI(jIndex)), Math.Abs(.RES(MystageIndex).MJ(jIndex))) * MyScale * Constant_Fs_All
                Mloads.P = Math.Max(Math.Abs(.RES(MystageIndex).PI(jIndex)), Math.Abs(.RES(MystageIndex).PJ(jIndex))) * MyScale * Constant_Fs_All
            End With

            Dim MyMsg5 As String = "Optimize waler beam " & Name & " at El. " & Math.Round(Z, 3) & P3.GeneralInfo.UnitL
            ' ConstantFs stays 1.0 because the safety factor was already applied to the loads
            ' above.
            OptimizeWaler = Optimize_Steel_Beam(WLS.BM, Mloads, MyBeamCheckParams, OutcomeStr, SteelCodes(STLcodeIndex), _
                                                keepSameDepth, KeepWithinLimits, Dplus, Dminus, P3.GeneralInfo.UnitSystem, P3.GeneralInfo, MyPrefSizeIndex, WLS.SteelMatIndex, ConstantFs, MyIndex, MyMsg5, P3.Steel)



        End Function
        ''' <summary>
        ''' Timber counterpart of OptimizeWaler, with the same stage, element and load selection but
        ''' no multiple-beam split and a fixed AnB of 90. The result is whatever
        ''' TimberDesign.Optimize returns when choosing among P3.TimberWalerSections.
        ''' </summary>
        Public Function OptimizeWalerTimber(ByRef MyIndex As Integer, ByRef WLS As TimberSection, ByRef TimbCodeIndex As Integer, _
                                  ByRef DS As DesignSection, ByRef P3 As Project3D_Deep) As Integer
            'optimize the WALE design
            OptimizeWalerTimber = -1

            Dim MystageIndex As Integer = CriticalStage()
            Dim Constant_Fs_All As Double = GetFS_Structural(MystageIndex, DS)
            ' With a service timber code the loads are left unfactored.
            If TimberCodes(TimbCodeIndex).IsService Then Constant_Fs_All = 1.0
            Dim NSEGs As Integer = -1
            Dim NCs(), NDs() As Integer, Ls() As Double
            Dim N1, N2 As Integer()
            Dim SG2(), SG3() As Double


            GenerateUnbracedLengthsAndIndexes(Ls, N1, N2, NDs, NCs, NSEGs, MystageIndex, MyIndex, SG2, SG3, P3)


            Dim MyBeamCheckParams As Beam_Check = New Beam_Check
            MyBeamCheckParams.Kx = 1
            MyBeamCheckParams.Ky = 1
            MyBeamCheckParams.CmX = 1
            MyBeamCheckParams.CmY = 1
            MyBeamCheckParams.Cb = 1
            MyBeamCheckParams.AnA = 0.0
            MyBeamCheckParams.AnB = 0.0
            MyBeamCheckParams.Cb = 1
            MyBeamCheckParams.CmX = 1
            MyBeamCheckParams.CmY = 1
            MyBeamCheckParams.Kx = 1
            MyBeamCheckParams.Ky = 1
            MyBeamCheckParams.UseAngleA = True
            MyBeamCheckParams.AnB = 90
            MyBeamCheckParams.IncludeWeight = True

            Dim MyPrefSizeIndex As Integer = P3.DesignSections(0).SizeStandard
            Dim Mymultiplier As Double = 1
            Dim MyScale As Double = 1


            Dim jIndex As Integer = ReturnCriticalStressPoint(MystageIndex)
            MyBeamCheckParams.Lb = SG2(jIndex)
            MyBeamCheckParams.Lx = SG3(jIndex)
            MyBeamCheckParams.Ly = SG2(jIndex)
            MyBeamCheckParams.Ltotal = SG3(jIndex)

            Dim Mloads As BeamLoad
            Dim ConstantFs As Double = 1.0

            'set critical load Combination
            With MyWaler
                ' MyScale is fixed at 1 here, so moment and axial force are the larger absolute
                ' end values at the critical element times the safety factor only.
                Mloads.Mx = Math.Max(Math.Abs(.RES(MystageIndex).MI(jIndex)), Math.Abs(.RES(MystageIndex).MJ(jIndex))) * MyScale * Constant_Fs_All
                Mloads.P = Math.Max(Math.Abs(.RES(MystageIndex).PI(jIndex)), Math.Abs(.RES(MystageIndex).PJ(jIndex))) * MyScale * Constant_Fs_All
            End With

            Dim MyMsg5 As String = "Optimize timber waler beam " & Name & " at El. " & Math.Round(Z, 3) & P3.GeneralInfo.UnitL
            Dim TimberDesign As New TimberPileSTRdesign
            ' A ConstantFs of 1.0 again keeps the safety factor from being applied twice.
            OptimizeWalerTimber = TimberDesign.Optimize(P3.TimberWalerSections, WLS, Mloads, MyBeamCheckParams, P3.GeneralInfo, _
                                                               TimberCodes(TimbCodeIndex), ConstantFs, "Timber strut optimization from existing sections", True, False, True, P3.Timber)

        End Function

        ''' <summary>
        ''' Scans stage indices up to the upper bound of IsActive and keeps the first stage with the
        ''' strictly largest StressCheckMax. If no stage exceeds 0, the default 0 is returned and
        ''' stage 0 is used.
        ''' </summary>
        Public Function CriticalStage() As Integer
            'find the most critical stage based on stress checks
            Dim MaxStr As Double = 0.0
            For i = 0 To IsActive.GetUpperBound(0)
                If MyWaler.RES(i).StressCheckMax > MaxStr Then
                    MaxStr = MyWaler.RES(i).StressCheckMax
                    CriticalStage = i
                End If
            Next
        End Function
        ''' <summary>
        ''' Index of the first element in stage MyN whose stress check is strictly largest; it
        ''' returns 0 when every check is 0 or less. The optimizers use this index for both the
        ''' forces and the unbraced lengths.
        ''' </summary>
        Public Function ReturnCriticalStressPoint(ByRef MyN As Integer) As Integer
            Dim MaxStr As Double = 0.0
            For i = 0 To MyWaler.RES(MyN).StressCheck.GetUpperBound(0)
                If MyWaler.RES(MyN).StressCheck(i) > MaxStr Then
                    MaxStr = MyWaler.RES(MyN).StressCheck(i)
                    ReturnCriticalStressPoint = i
                End If
            Next
        End Function

        ''' <summary>
        ''' Entry overload: derives the drawing limits and one common scale for the report, then
        ''' delegates to the worker overload with a view angle of 90, zero offset and no automatic
        ''' offset.
        ''' </summary>
        Public Sub DrawHorizontalStackReport(ByRef g As Graphics, ByRef MyN As Integer, ByRef WSG() As WaleSection, _
ByRef MyHeight As Integer, ByRef MyWidth As Integer, ByRef Xo As Double, ByRef Yo As Double, _
ByRef OptDrawBlackWhite As Boolean, ByRef MyDrawResults() As Boolean, _
ByRef MyIndex As Integer, ByRef HWSG As List(Of HydraulicWale), ByRef NN() As NODE, ByRef NV() As NODE_VAR, ByRef WP As List(Of WallPerimeter), ByRef P3 As Project3D_Deep)


            Dim MyG As New GraphSetting
            Dim MyI As New ProjectInformation
            'SCLP = scale paper / model
            'SCL, scale scrren, model

            'searh limits of the waler stack
            Dim MyPlanWidth As Double = ReturnLength(NN, NV, WP)
            Dim ConvSCL, MySCL As Double

            MyI.UnitSystem = P3.GeneralInfo.UnitSystem
            Dim y0, stackHeight As Double
            'compute Y0 for sections
            Dim LHpiles As Double = -15.0
            Dim LHwales As Double = -15.0

            If MyI.UnitSystem > 1 Then
                LHpiles = -4
                LHwales = LHpiles
            End If
            Dim MyBottom As Double = LHpiles
            Dim nItems As Integer
            ' Counts the selected diagrams; each MyDrawResults index has the same meaning in the
            ' worker overload and in DrawResultsSettings.
            If MyDrawResults(3) Then nItems += 1 'line load
            If MyDrawResults(8) Then nItems += 1 'moments
            If MyDrawResults(9) Then nItems += 1 'shears
            If MyDrawResults(28) Then nItems += 1 'axial
            If MyDrawResults(10) Then nItems += 1 'displacement


            stackHeight = (Math.Abs(LHpiles) + nItems * Math.Abs(LHwales))
            ' Left and right margins of half a band. Example: a band of 15 and a plan width of 20
            ' give Left = -8 and Right = 28 after rounding, a span of 36.
            MyI.Left = -Math.Round(Math.Abs(MyBottom / 2), 0)
            MyI.Right = Math.Round(MyPlanWidth + Math.Abs(MyBottom / 2), 0)
            MyI.Top = Math.Round(stackHeight + Math.Abs(MyBottom / 2), 0)
            MyI.Bottom = MyBottom

            'now we know the size of top plan
            Dim MyWidth2 As Double = MyWidth / (MyI.Right - MyI.Left)
            MyI.Top = MyI.Bottom + MyHeight / MyWidth2
            'adjust actual dimensions WITH RULE
            ResetProjectInfo(MyI, P3.GeneralInfo.UnitSystem)
            MyI.Right = MyI.Left + MyWidth / MyWidth2
            MyI.Top = MyI.Bottom + MyHeight / MyWidth2

            'now we know the limits
            'and size of top plan
            MyG.Xmin = MyI.Left
            MyG.Xmax = MyI.Right
            MyG.Ymax = MyI.Top
            MyG.Ymin = MyI.Bottom
            MyG.ScaleX = MyWidth2 : MyG.ScaleY = MyWidth2 : MyG.SameScales = True

            Dim beta As Double = 90.0
            MySCL = MyG.ScaleX
            ' ConvSCL combines the project's display-unit conversion with the screen scale.
            ConvSCL = P3.GeneralInfo.ConvDX * MySCL

            DrawHorizontalStackReport(g, MyN, WSG, MyG, MyI, MyHeight, MyWidth, Xo, Yo, MySCL, ConvSCL, OptDrawBlackWhite, _
MyDrawResults, beta, 0, False, MyIndex, HWSG, NN, NV, WP, P3)


        End Sub
        ''' <summary>
        ''' Worker overload. P0 stays at the origin and P1 lies on X at the developed plan length,
        ''' so the waler is drawn straight. Diagrams are stacked below the plan in bands of height
        ''' LHwales, and each step moves LHpiles further negative.
        ''' </summary>
        Public Sub DrawHorizontalStackReport(ByRef g As Graphics, ByRef MyN As Integer, ByRef WSG() As WaleSection, ByRef MyG As GraphSetting, _
                                      ByRef MyI As ProjectInformation, ByRef MyHeight As Integer, ByRef MyWidth As Integer, ByRef Xo As Double, ByRef Yo As Double, ByRef SCLP As Double, ByRef SCL As Double, ByRef OptDrawBlackWhite As Boolean, _
                                       ByRef MyDrawResults() As Boolean, ByRef BETA As Double, ByRef C_Off As Double, ByRef AutoC_off As Boolean, _
                                       ByRef MyIndex As Integer, ByRef HWSG As List(Of HydraulicWale), ByRef NN() As NODE, ByRef NV() As NODE_VAR, ByRef WP As List(Of WallPerimeter), ByRef P3 As Project3D_Deep)

            Dim OptTransformedDraw As Boolean = True


            'draw from angle BETA with COFF
            'draw left along X +


            Dim MyPlanWidth As Double = ReturnLength(NN, NV, WP)

            Dim DimX0, DimY0, DimX1, DimY1, ScaleII As Double
            Dim P0, P1 As NODE
            Dim nItems As Integer = MyWaler.x.GetUpperBound(0)


            P1.X = MyPlanWidth
            Dim LHpiles As Double = -15.0
            Dim LHwales As Double = -15.0
            If MyI.UnitSystem > 1 Then
                LHpiles = -4
                LHwales = LHpiles
            End If

            'reset to plan view
            nItems = 0
            If MyDrawResults(3) Then nItems += 1 'line load
            If MyDrawResults(8) Then nItems += 1 'moments
            If MyDrawResults(9) Then nItems += 1 'shears
            If MyDrawResults(28) Then nItems += 1 'axial
            If MyDrawResults(10) Then nItems += 1 'displacement


            If nItems > 1 Then '
                ' With more than one diagram, the band height is refitted so the picture height
                ' below the bottom limit splits into nItems + 3 bands. Example: MyHeight 600,
                ' Bottom -15, ScaleX 20 and two diagrams give (600 + 300) / (5 x 20) = 9.
                LHpiles = -(MyHeight - MyI.Bottom * MyG.ScaleX) / ((nItems + 3) * MyG.ScaleX)
                LHwales = LHpiles
            End If

            'start drawing
            'select here what mode to draw
            Dim Hm1, Hm2 As Double
            If WalerSectionType = WaleSectionType.Hydraulic Then

                ' A hydraulic waler is drawn from a copy whose hydraulic segments are regenerated
                ' between P0 and P1. The offset passed is minus the main section depth in display
                ' units, with automatic offset switched on.
                Dim PlanDraw As New WaleSegment(False, P3)
                CopyTo(PlanDraw, True, P3)
                If PlanDraw.HYDsegs IsNot Nothing Then
                    PlanDraw.HYDsegs = PlanDraw.generateHydWaleSegList(P0, P1) 'udpate segments for plan view
                End If
                Hm1 = -HWSG(WL_Index).MainSection.D * P3.GeneralInfo.ConvDX
                PlanDraw.DrawPlan(True, MyN, g, WSG, P0, P1, MyG, MyI, Xo, Yo, SCLP, SCL, BETA, Hm1, True, OptDrawBlackWhite, False, HWSG, P3, False)
            Else
                DrawPlan(True, MyN, g, WSG, P0, P1, MyG, MyI, Xo, Yo, SCLP, SCL, BETA, C_Off, AutoC_off, OptDrawBlackWhite, False, HWSG, P3, False)
            End If

            ' Model-to-screen transform: X is shifted by Xmin, and Y is measured down from Ymax
            ' because screen Y grows downward.
            DimX0 = Xo + (P0.X - MyG.Xmin) * SCLP
            DimY0 = Yo + (MyG.Ymax - P0.Y) * SCLP
            DimX1 = Xo + (P1.X - MyG.Xmin) * SCLP
            DimY1 = Yo + (MyG.Ymax - P1.Y) * SCLP
            ' MySCL sets the extra room around the line load band, the height of the stress graph
            ' line, the dimension offset and the reaction baseline below.
            Dim MySCL As Double = Return_MyPlanWidth(WSG, HWSG, WL_Index, P3)

            LHwales = LHpiles
            Dim MyRes As WalerBeamResults
            'convert results into mini results
            Dim NL As Integer = MyWaler.l.GetUpperBound(0)
            ' Builds a one-stage copy of the results for stage MyN, which is why the drawing
            ' routines below are called with stage 0.
            resetBasicWalerResults(MyRes, NL)
            'reset to stage 0 for plan presentation
            ReDim MyRes.RES(0)
            CopyWalerBeamStageResults(MyWaler.RES(MyN), MyRes.RES(0))

            ReDim MyRes.x(NL)
            ReDim MyRes.y(NL)
            ReDim MyRes.l(NL)
            ' Both x and l take the waler's l values, so the diagrams are plotted along the same
            ' straight length as the plan.
            For i = 0 To NL
                MyRes.x(i) = MyWaler.l(i)
                MyRes.l(i) = MyWaler.l(i)
            Next


            Dim YP As Double
            ' Draws the waler names at the start (Y 0) and at the end; a failure while drawing a
            ' name is swallowed so the rest of the report still draws.
            If StartWalerIndex >= 0 Then
                Try
                    'draw waler number at start, middle or end
                    DrawAxisNoteVertical(g, Xo, Yo, 0, 0, MyG, "Waler: " & P3.WaleSegments(StartWalerIndex).Name, Brushes.Black, MyFontLarge)
                Catch ex As Exception

                End Try
            End If

            If EndWalerIndex >= 0 Then
                Try
                    ' Converting the font height to model units pushes the end label just past the
                    ' plan length.
                    YP = MyPlanWidth + MyFontLarge.Height / MyG.ScaleX
                    DrawAxisNoteVertical(g, Xo, Yo, YP, 0, MyG, "Waler: " & P3.WaleSegments(EndWalerIndex).Name, Brushes.Black, MyFontLarge)
                Catch ex As Exception

                End Try
            End If

            LHwales = LHpiles

            'from the top, to the
            Dim YD As Double = Math.Abs(LHwales * 0.75)
            ' YD, three quarters of a band, is handed to the scale helpers as the reference
            ' amplitude, and the first diagram baseline starts half a band lower.
            LHpiles += 1.0 * 0.5 * LHwales
            If MyDrawResults(3) Then

                ' The line load band gets extra room of 2 x MySCL. It is subtracted before drawing
                ' and added back afterwards, so the next band still advances by exactly one band
                ' height.
                Dim EXTRAH As Double = MySCL * 2
                LHpiles += -EXTRAH
                ScaleII = DrawScale_LineLoad(P3.WaleSegments, MyI, MyG, YD)
                Draw_Waler_LineLoad(g, 0, MyRes, MyG, ScaleII, Xo, Yo, DrawResultsSettings(3).MyFillBrush, LHpiles, P3.GeneralInfo, OptTransformedDraw)
                DrawAxisNoteVertical(g, Xo, Yo, 0, -LHpiles, MyG, "Line load", Brushes.Black, MyFontLarge)
                DrawHorizontalDSloadingAssume(g, MyN, P3.WallPerimeters(WP_Index), Xo, Yo, P3.DesignSections, -LHpiles, MyG, P3.GeneralInfo)

                LHpiles += LHwales + EXTRAH
            End If
            'MOMENTS
            If MyDrawResults(8) Then
                ' Each following diagram uses the current LHpiles as its baseline and labels it at
                ' -LHpiles. The order is line load, moment, shear, displacement, then axial,
                ' regardless of the counting order above.
                ScaleII = DrawScale_Moment(P3.WaleSegments, MyI, MyG, YD)
                Draw_Waler_Moments(g, 0, MyRes, MyG, ScaleII, Xo, Yo, DrawResultsSettings(8).MyFillBrush, LHpiles, P3.GeneralInfo, OptTransformedDraw)
                DrawAxisNoteVertical(g, Xo, Yo, 0, -LHpiles, MyG, "Moment M", Brushes.Black, MyFontLarge)
                LHpiles += LHwales
            End If
            If MyDrawResults(9) Then
                ScaleII = DrawScale_Shears(P3.WaleSegments, MyI, MyG, YD)
                Draw_Waler_Shears(g, 0, MyRes, MyG, ScaleII, Xo, Yo, DrawResultsSettings(9).MyFillBrush, LHpiles, P3.GeneralInfo, OptTransformedDraw)
                DrawAxisNoteVertical(g, Xo, Yo, 0, -LHpiles, MyG, "Shear V", Brushes.Black, MyFontLarge)
                LHpiles += LHwales
            End If
            'DISPLACEMENTS
            If MyDrawResults(10) Then
                ScaleII = DrawScale_Displacement(P3.WaleSegments, MyI, MyG, YD)
                Draw_Waler_Displacements(g, 0, MyRes, MyG, ScaleII, Xo, Yo, DrawResultsSettings(10).MyFillBrush, LHpiles, P3.GeneralInfo, OptTransformedDraw)
                DrawAxisNoteVertical(g, Xo, Yo, 0, -LHpiles, MyG, "Displacement DY", Brushes.Black, MyFontLarge)
                LHpiles += LHwales
            End If
            'AXIALS
            If MyDrawResults(28) Then
                ScaleII = DrawScale_axial(P3.WaleSegments, MyI, MyG, YD)
                Draw_Waler_Axial(g, 0, MyRes, MyG, ScaleII, Xo, Yo, DrawResultsSettings(28).MyFillBrush, LHpiles, P3.GeneralInfo, OptTransformedDraw)
                DrawAxisNoteVertical(g, Xo, Yo, 0, -LHpiles, MyG, "Axial P", Brushes.Black, MyFontLarge)
                LHpiles += LHwales
            End If
            ' Height of the stress graph line: 2 x MySCL plus half a band, less 10 pixels
            ' converted to model units. Every y takes this value, so the graph is drawn as a
            ' horizontal line.
            MyRes.y(0) = 2 * MySCL + Math.Abs(LHwales) / 2 - 10 / MyG.ScaleX
            For i = 0 To MyRes.y.GetUpperBound(0) : MyRes.y(i) = MyRes.y(0) : Next

            'draw stress graph
            DrawStressGradient(g, MyN, MyRes, P3.WaleSections, Xo, Yo, P0, P1, MyG, 0, P3.HydraulicWalers, WL_Index, P3)

            'dimensions
            Dim MM As Integer = MySCL * MyG.ScaleX
            ' Dimension text: the length to three decimals and the full section description. The
            ' waler angle, measured from 90 degrees, is added only when it differs from 0.
            Dim Msg As String = "L= " & Math.Round(MyPlanWidth, 3) & P3.GeneralInfo.UnitL
            Msg = Msg & " " & ReturnWaleDescription(P3.WaleSections(WL_Index), True, P3)
            Dim Walealpha As Double = WaleSegment_AzAngle(P3.WaleSections, P3.DesignSections, P3.WallPerimeters) - 90

            If Walealpha <> 0 Then
                Msg = Msg & ", " & GREEK_ALPHA & ".waler = " & Math.Round(Walealpha, 1) & "deg."
            End If

            ' The dimension line is offset by MySCL converted to whole pixels.
            DrawDimension(g, DimX0, DimY0, DimX1, DimY1, 15, -MM, Msg, Color.Black, MyFontMedium)

            ' The dimension helper receives endpoints at the height of the stress graph line.
            P0.Y = MyRes.y(0)
            P1.Y = P0.Y

            DrawMyDimensions(g, MyG, Xo, Yo, MyN, MyIndex, P0, P1, P3)


            'DRAW SUPPORT REACTIONS
            Dim reactionScale As Double = 0.4
            ' Reaction arrows are scaled so the largest strut or anchor reaction spans 40% of a
            ' band in pixels. Example: a band of 9, ScaleX 20 and a largest reaction of 360 give
            ' 0.4 x 9 x 20 / 360 = 0.2 pixels per force unit. With no reactions the fixed 0.4 is
            ' kept.
            Dim MMax As Double = ProjectPlanDraw.DrawPlan_MaxSupportReaction(P3.Struts3D, P3.Anchors3D)
            If MMax <> 0 Then reactionScale = 0.4 * Math.Abs(LHwales) * MyG.ScaleX / Math.Abs(MMax)

            ' Reactions are drawn on a baseline half of MySCL below zero.
            DrawHorizontalStack_SupportReactions(g, MyN, MyIndex, P3.Struts3D, P3.Anchors3D, Xo, Yo, MyG, -MySCL / 2, reactionScale, NN, NV, WP, P3)

        End Sub

        ''' <summary>
        ''' Scale for the line load diagram. Each scale helper takes the maximum over the whole
        ''' segment list, so all segments share one scale, and maps the largest value to half of
        ''' VALL in pixels. Unlike the other helpers, this one returns 0 when the list is Nothing or
        ''' the maximum is 0.
        ''' </summary>
        Public Function DrawScale_LineLoad(ByRef WL3 As List(Of WaleSegment), ByRef MyI As ProjectInformation, ByRef MyG As GraphSetting, ByRef VALL As Double) As Double
            Dim MyMax As Double
            If WL3 IsNot Nothing Then MyMax = WL3(0).ReturnMaxLineLoad(WL3)
            If MyMax <> 0 Then
                DrawScale_LineLoad = 0.5 * VALL * MyG.ScaleX / MyMax
            End If
        End Function
        ''' <summary>
        ''' Defaults to 1 when no nonzero maximum is found, so no division by zero occurs.
        ''' </summary>
        Public Function DrawScale_Displacement(ByRef WL3 As List(Of WaleSegment), ByRef MyI As ProjectInformation, ByRef MyG As GraphSetting, ByRef VALL As Double) As Double
            Dim MyMax As Double
            DrawScale_Displacement = 1
            If WL3 IsNot Nothing Then MyMax = WL3(0).ReturnMaxDisplacements(WL3)
            If MyMax <> 0 Then
                DrawScale_Displacement = 0.5 * VALL * MyG.ScaleX / MyMax
            End If
        End Function
        Public Function DrawScale_Moment(ByRef WL3 As List(Of WaleSegment), ByRef MyI As ProjectInformation, ByRef MyG As GraphSetting, ByRef VALL As Double) As Double
            Dim MyMax As Double
            DrawScale_Moment = 1
            If WL3 IsNot Nothing Then MyMax = WL3(0).ReturnMaxMoments(WL3)
            If MyMax <> 0 Then
                DrawScale_Moment = 0.5 * VALL * MyG.ScaleX / MyMax
            End If
        End Function
        Public Function DrawScale_Shears(ByRef WL3 As List(Of WaleSegment), ByRef MyI As ProjectInformation, ByRef MyG As GraphSetting, ByRef VALL As Double) As Double
            Dim MyMax As Double
            DrawScale_Shears = 1
            If WL3 IsNot Nothing Then MyMax = WL3(0).ReturnMaxShears(WL3)
            If MyMax <> 0 Then
                DrawScale_Shears = 0.5 * VALL * MyG.ScaleX / MyMax
            End If
        End Function
        Public Function DrawScale_axial(ByRef WL3 As List(Of WaleSegment), ByRef MyI As ProjectInformation, ByRef MyG As GraphSetting, ByRef VALL As Double) As Double
            Dim MyMax As Double
            DrawScale_axial = 1
            ' The axial maximum is inflated by 1.5, so the largest axial force reaches one third
            ' of VALL rather than half.
            If WL3 IsNot Nothing Then MyMax = WL3(0).ReturnMaxAxial(WL3) * 1.5
            If MyMax <> 0 Then
                DrawScale_axial = 0.5 * VALL * MyG.ScaleX / MyMax
            End If


        End Function


        ''' <summary>
        ''' Describes the section at WL_Index in the given array.
        ''' </summary>
        Public Function ReturnWaleDescription(optFull As Boolean, ByRef WaleSections() As WaleSection, ByRef p3 As Project3D_Deep) As String
            Return ReturnWaleDescription(WaleSections(WL_Index), optFull, p3)
        End Function
        Public Function ReturnWaleDescription(ByRef WSEC As WaleSection, optFull As Boolean, ByRef P3 As Project3D_Deep) As String
            ' Any runtime error jumps to the end and returns whatever text was built so far.
            On Error GoTo Err_
            ' Section types not listed here return no text.
            Select Case WalerSectionType
                Case WaleSectionType.SteelSection
                    Select Case WSEC.Type
                        Case WaleTypes.Steel_Beam
                            ' With two beams the steel description starts with 2x before the
                            ' designation; Fy and the section name follow when optFull is set.
                            If WSEC.UseMultipleBeams Then ReturnWaleDescription = WSEC.nBeams & "x"
                            ReturnWaleDescription = ReturnWaleDescription & WSEC.BM.DES
                            If optFull Then
                                ReturnWaleDescription = ReturnWaleDescription & "/Fy= " & Math.Round(P3.Steel(WSEC.SteelMatIndex).Ft(0), 3) & P3.GeneralInfo.UnitFy
                                ReturnWaleDescription = ReturnWaleDescription & " (Section: " & WSEC.Name & ")"
                            End If
                        Case WaleTypes.Concrete_Beam
                            ' Concrete beams are described by width Bf and height H, followed by
                            ' the concrete and rebar strengths when optFull is set.
                            ReturnWaleDescription = ReturnWaleDescription & WSEC.SL.Bf & "x" & WSEC.SL.H
                            If optFull Then
                                ReturnWaleDescription = ReturnWaleDescription & "/Fc= " & Math.Round(P3.Concrete(WSEC.ConcMatIndex).Fb, 3) & P3.GeneralInfo.UnitFy
                                ReturnWaleDescription = ReturnWaleDescription & "/Fy= " & Math.Round(P3.RebarSteel(WSEC.RebarMatIndex).Fb, 3) & P3.GeneralInfo.UnitFy
                                ReturnWaleDescription = ReturnWaleDescription & " (Section: " & WSEC.Name & ")"
                            End If
                    End Select
                ' Hydraulic and timber walers are described by the entry at WL_Index in their own
                ' project list, not by WSEC, and they ignore optFull.
                Case WaleSectionType.Hydraulic
                    ReturnWaleDescription = "Hydraulic waler: " & P3.HydraulicWalers(WL_Index).Name & " by " & P3.HydraulicWalers(WL_Index).Manufacturer
                Case WaleSectionType.Timber
                    ReturnWaleDescription = "Timber waler: " & P3.TimberWalerSections(WL_Index).Name
            End Select
Err_:
        End Function

    End Class


End Module
