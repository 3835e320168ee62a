' Searches for critical wedge failure surfaces behind a wall and turns their horizontal thrusts
' into lateral soil pressures on the wall springs. AnalyzeWallThrustsActive builds a high-to-low
' list of trial base elevations from the boring layers, the spacing limit DZ and the water table.
' It then creates one CriticalFailureSearch per elevation, with x limits scaled by the height
' above that base, and runs every search. If asked, it sets Rankine active pressures on the
' springs and rescales each interval so it carries the thrust increment between consecutive bases.
' MyCFS is the shared state, so ResetSearchSurfaces must run before AnalyzeCriticalSurfaces and
' before the pressure adjustment routines.
Imports System.Drawing.Drawing2D

Partial Module MOD_SlopeActivePassive


    Partial Public Class CriticalFailureSearch
        Inherits MOD_SlopeStabl.SlidingSurface


        ''' <summary>
        ''' Builds a trial passive wedge between xsl1 and xsr1 and computes its horizontal force
        ''' with CustomSurface_HorizontalForce. The function returns True, and passes the trial line
        ''' to Copy with CustomSL1, only when that force is strictly below tempFS1. If the wedge
        ''' cannot be generated, it returns False and tempFX2 is left untouched.
        ''' </summary>
        Public Function ExamineSlidingSurfaceToExistingAutoPassive(ByRef MyN As Integer, _
         ByRef tempFS1 As Double, _
         ByRef CustomSL1 As SurfaceLine, _
         ByRef xsl1 As Double, ByRef xsr1 As Double, _
         ByRef DS As DesignSection, _
         ByRef tempUserCode As General_SoilCode, _
        ByRef DR_Side As Integer, _
        ByRef MyB As Boring, _
        ByRef MySoils() As Soil, _
        ByRef SL As SlopeSearch, _
        ByRef Windex As Integer, _
        ByRef UserSoilCase1 As Integer, _
        ByRef UseCustomLineMode As Boolean, _
        ByRef Xground() As Double, ByRef Zground() As Double, _
        ByRef UseSlopeCodeB As Boolean, ByRef y3Dmin As Double, ByRef y3Dmax As Double, _
        ByRef SLPt As MOD_SlopeStabl.SlopePoint, ByRef rc As Double, ByRef PwedgeLT As Dpoint, ByRef PwedgeRT As Dpoint, _
        ByRef AngleACT As Double, ByRef AnglePAS As Double, _
        ByRef NailsAreIntersectedB As Boolean, _
        ByRef RPTL As Dpoint, ByRef UseRPTL As Boolean, ByRef ForceIsOnLeftB As Boolean, _
        ByRef tempFX2 As Double, _
        ByRef RS_Side As Integer, ByRef OptUseEQK As Boolean, _
        ByRef OptIncludeWaterOnSidesB As Boolean, _
        ByRef OptIs3D As Boolean, ByRef MyWidth3D As Double, ByRef P3 As Project3D_Deep) As Boolean

            Dim tempSLlineActive As New SurfaceLine

            ' TempFS is the force to beat. Because the test below is strict, a trial with an equal
            ' force does not replace the current surface.
            Dim TempFS As Double = tempFS1
            Dim IsYes As Boolean

            IsYes = GenerateReasonableTrialCustomSurfacePassiveWedge(MyN, DS, xsl1, xsr1, tempSLlineActive, SL.AUTO_nP, RS_Side, tempUserCode, MyB, MySoils, SL, False, P3)


            If IsYes = True Then

                ' Passes the complement of RC_Side into the force calculation. For example, the
                ' 0.33 default set by Reset3D gives 0.67.
                Dim RCside As Double = 1 - RC_Side

                Dim FD As Boolean
                Dim XC As Double

                Dim FN As Double

                XC = 0.0#

                ' FD and XC are ByRef outputs of the force call and are initialised first. Neither
                ' is read again in this method.
                FD = False
                FN = CustomSurface_HorizontalForce(ForceIsOnLeftB, FD, XC, MyN, DS, tempUserCode, _
                                                           MyB, MySoils, SL, SLPt, rc, Windex, UserSoilCase1, Xground, Zground, UseCustomLineMode, tempSLlineActive, UseSlopeCodeB, y3Dmin, y3Dmax, OptUseEQK, _
                                                           False, False, 0.0#, 0.0#, 0.0#, OptIncludeWaterOnSidesB, _
                                                           True, OptIs3D, MyWidth3D, UseSVE3DLimit, SVE3Dmax, RCside, IncludeNailsInRes, P3)


                ' tempFX2 receives the force of every generated trial, not only a winning one.
                tempFX2 = FN

                If FN <= 0.0# Then ExamineSlidingSurfaceToExistingAutoPassive = ExamineSlidingSurfaceToExistingAutoPassive


                ' Example: with TempFS 120, FN 95 is accepted and FN 120 is not. With a positive
                ' TempFS, a zero or negative FN also passes this test.
                If FN < TempFS Then
                    ExamineSlidingSurfaceToExistingAutoPassive = True
                    tempSLlineActive.Copy(tempSLlineActive, CustomSL1)
                End If

            End If


        End Function
        ''' <summary>
        ''' Draws the slip surface, then rebuilds the detection path from the same surface at the
        ''' same origin. MyDetect is created on the first draw if it does not exist yet.
        ''' </summary>
        Public Sub Draw(ByRef g As Drawing.Graphics, ByRef MyG As MODgraphs.GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer)

            MySurface.Draw_SlipSurface(g, MySurface, MyG, Xo, Yo)

            If MyDetect Is Nothing Then MyDetect = New DetectionPath(0, 0, 0, 0)
            MyDetect.GenerateFromSlopeSurfaceDirect(MySurface, 0, Xo, Yo, MyG, 0, MyDetect)

        End Sub
        ''' <summary>
        ''' Builds a one-line label with the base point rounded to 3 decimals, for example "Base
        ''' (x,z) = 12.346, -4.5". Fx is rounded by the project's RoundF and followed by its unit.
        ''' The earthquake part is added only when FX_EQ is nonzero.
        ''' </summary>
        Public Function ReturnQuickDescription(ByRef MyI As MODprojectInfo.ProjectInformation) As String
            ReturnQuickDescription = "Base (x,z) = " & Math.Round(PTbase.X, 3) & ", " & Math.Round(PTbase.Y, 3)
            If ThrustIsCalculated = True Then
                ReturnQuickDescription = ReturnQuickDescription & " Fx= " & Math.Round(FX, MyI.RoundF) & MyI.UnitF
                If FX_EQ <> 0.0# Then
                    ReturnQuickDescription = ReturnQuickDescription & ", FX_eq.= " & Math.Round(FX_EQ, MyI.RoundF) & MyI.UnitF
                End If
            Else
                ReturnQuickDescription = ReturnQuickDescription & " Fx = no calc."
            End If
        End Function
        ''' <summary>
        ''' Passes this search as the source and MySL as the target of CopySlices.
        ''' </summary>
        Public Sub CopySlicesToCriticalStageSurface(ByRef MySL As MOD_SlopeStabl.SlidingSurface)

            Call Me.CopySlices(Me, MySL)
        End Sub
    End Class
    Partial Public Class ActivePassivePressureCalculator


        ''' <summary>
        ''' DZ is the largest allowed vertical gap between trial base elevations;
        ''' CheckElevationSpacings fills in any larger gaps.
        ''' </summary>
        Public nDIV As Integer '=2
        Public DZ As Double

        ''' <summary>
        ''' nP becomes each search's nPoints and also sizes its starting step MyDXstart.
        ''' </summary>
        Public nP As Integer '=4
        Public DXstart As Double ' = 1#
        ''' <summary>
        ''' DXtol is an upper bound only; each search uses the smaller of this value and its own
        ''' start step divided by 20.
        ''' </summary>
        Public DXtol As Double 'max death from target surface, when reached stop trial surfaces

        ''' <summary>
        ''' mMin and mMax multiply the height above a base to give the horizontal window in which
        ''' that search looks for its wedge.
        ''' </summary>
        Public mMin As Double '= 0.25
        Public mMax As Double '= 4

        ''' <summary>
        ''' Holds one search per trial base elevation, with index 0 at the top and the highest index
        ''' at the wall bottom.
        ''' </summary>
        Public MyCFS() As CriticalFailureSearch

        Public IsCalculated As Boolean

        Public Is3D As Boolean
        Public Width3D As Double
        ''' <summary>
        ''' RC_Side is copied into each search; ExamineSlidingSurfaceToExistingAutoPassive then uses
        ''' 1 - RC_Side.
        ''' </summary>
        Public RC_Side As Double
        Public UseLimitSVE3D, UseHwall3D As Boolean
        Public Limit3DHP As Double
        ''' <summary>
        ''' SVEmaxLIM3D is recomputed by MaxLimitingSVE3D only when Is3D is set; otherwise it keeps
        ''' its earlier value.
        ''' </summary>
        Public SVEmaxLIM3D As Double
        Public IncludeNailsInRes As Boolean

        ''' <summary>
        ''' These increment settings are handed to each search unchanged in AnalyzeCriticalSurfaces.
        ''' </summary>
        Public InitialIncrementType As Integer = InitialIncrement_Exponential
        Public Const InitialIncrement_Equal As Integer = 0
        Public Const InitialIncrement_Exponential As Integer = 1
        Public StepIncrement As Double = 1.25

        ''' <summary>
        ''' The default constructor sets only the search settings. The 3D fields keep their type
        ''' defaults because Reset3D is not called here.
        ''' </summary>
        Sub New()
            nDIV = 2
            DZ = 5
            nP = 4

            DXstart = 1
            DXtol = 0.1
            mMin = 0.25
            mMax = 4
        End Sub
        ''' <summary>
        ''' When UnitSystem is above 1, it uses the smaller values DZ 2, DXstart 0.5 and DXtol 0.05.
        ''' It then restores the 3D defaults through Reset3D.
        ''' </summary>
        Sub New(ByRef MyI As MODprojectInfo.ProjectInformation)
            nDIV = 2
            DZ = 5
            nP = 4

            DXstart = 1
            DXtol = 0.1
            mMin = 0.25
            mMax = 4

            If MyI.UnitSystem > 1 Then
                DZ = 2
                DXstart = 0.5
                DXtol = 0.05
            End If

            Reset3D(MyI)

        End Sub
        ''' <summary>
        ''' Passive mode widens the ratio window to 0.9 to 5 times the height. This constructor does
        ''' not call Reset3D.
        ''' </summary>
        Sub New(ByRef MyI As MODprojectInfo.ProjectInformation, ByVal IsPassiveB As Boolean)
            nDIV = 2
            DZ = 5
            nP = 4

            DXstart = 1
            DXtol = 0.1
            mMin = 0.25
            mMax = 4

            If MyI.UnitSystem > 1 Then
                DZ = 2
                DXstart = 0.5
                DXtol = 0.05
            End If
            If IsPassiveB = True Then
                mMin = 0.9
                mMax = 5
            End If

        End Sub

        ''' <summary>
        ''' Restores the search and 3D defaults and clears MyCFS. UseLimitSVE3D and IsCalculated are
        ''' not changed here.
        ''' </summary>
        Public Sub Reset(ByRef MyI As MODprojectInfo.ProjectInformation)
            nDIV = 2
            DZ = 5
            nP = 4

            DXstart = 1
            DXtol = 0.1
            mMin = 0.25
            mMax = 4
            Is3D = False
            Width3D = 100
            RC_Side = 0.33
            UseHwall3D = False
            Limit3DHP = 0.5

            If MyI.UnitSystem > 1 Then
                DZ = 2
                DXstart = 0.5
                DXtol = 0.05
                Width3D = 50
            End If

            MyCFS = Nothing

        End Sub
        ''' <summary>
        ''' UseLimitSVE3D defaults to True here. Width3D is 100, or 50 when UnitSystem is above 1.
        ''' </summary>
        Sub Reset3D(ByRef MyI As MODprojectInfo.ProjectInformation)
            Is3D = False
            Width3D = 100
            RC_Side = 0.33
            UseHwall3D = False
            UseLimitSVE3D = True
            Limit3DHP = 0.5
            If MyI.UnitSystem > 1 Then
                Width3D = 50
            End If
        End Sub

        ''' <summary>
        ''' The active side comes from DR_SIDE: zero or below uses the last left surface point, and
        ''' above zero uses the first right surface point. The routine builds the elevations, runs
        ''' one search per elevation and, if requested, writes pressures to MyW.
        ''' </summary>
        Public Sub AnalyzeWallThrustsActive(ByRef MyN As Integer, ByRef MyW As WallResults,
                                            ByRef DR_SIDE As Integer, ByRef ST As Stage, ByRef DS As DesignSection, _
                                ByRef MyB As Boring, ByRef MySoils() As Soil, ByRef TXT_Up As TextBox, ByRef MyFRM As FormMainNew, _
                                ByRef OptAllowTensionCrack As Boolean, ByRef OptRefreshForm As Boolean, ByRef OptUseEQK As Boolean,
                                ByRef OptSetWallPressures As Boolean, ByRef MyScratch As ScratchWriter, ByRef OptRecordScratch As Boolean, ByRef P3 As Project3D_Deep, _
                                ByRef Windex As Integer)

            ' Cleared first so that an early return leaves the result marked as not calculated.
            IsCalculated = False

            Dim iTOP, iBOT, iTOPsurface As Integer

            Dim ELsurfaceActive As Double

            If DR_SIDE <= 0 Then ELsurfaceActive = ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y Else ELsurfaceActive = ST.SurfaceR(0).Y

            iTOP = Find_iAtEL(MyW, ST.WallTopActive)
            iBOT = Find_iAtEL(MyW, ST.WallBottomActive)
            iTOPsurface = Find_iAtEL(MyW, ELsurfaceActive)
            ' The larger index is the lower elevation, since wall node elevations fall with index
            ' (IntegrateWallForce treats EL(i) - EL(i+1) as a height). The top is therefore the
            ' lower of the wall top and the ground surface.
            iTOP = Math.Max(iTOP, iTOPsurface)


            Dim HH As Double = MyW.EL(iTOP) - MyW.EL(iBOT)

            ' With no retained height, no search runs and IsCalculated stays False.
            If HH <= 0 Then Return


            Dim MyXS As Double

            Dim ELwtMax As Double

            Dim MyB2 As New Boring(False)

            MyXS = MyW.x
            ' On the right side, the searches start from the first right surface point instead of
            ' the wall x.
            If DR_SIDE > 0 Then MyXS = ST.SurfaceR(0).X

            ' The water elevation at MyXS is later inserted as its own trial base if it lies
            ' within the wall zone.
            ELwtMax = Water_EL(MyN, MyXS, DS, 0)

            Dim AL() As Double
            ' Later steps read layers only from MyB2. In custom line mode, MyB2 is an equivalent
            ' boring built at MyXS; otherwise it is a copy of MyB.
            If DS.UseCustomLineMode = True Then
                DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, MyXS, DS, MyB2, MySoils, P3)
            Else
                MyB.CopyTo(MyB2, False, False)
            End If

            Dim TempB As Double
            ' The analysed zone starts at the lower of the wall top and the ground surface.
            Dim TempT As Double = Math.Min(ST.WallTopActive, ELsurfaceActive)

            AL = Nothing
            TempB = ST.WallBottomActive

            ' The order matters. Layer boundaries and their midpoints come first, the spacing is
            ' then capped at DZ, and the water table is inserted last. AL stays sorted high to low
            ' and ends at the wall bottom.
            Call SplitLayerElevationsInActiveWall(TempT, TempB, AL, MyB2, True)
            Call CheckElevationSpacings(AL, DZ, TempT)
            Call InsertGWTpointEL(AL, ELwtMax, TempT, TempB)

            Call ResetSearchSurfaces(AL, TempT, DR_SIDE, MyXS, DS.ProjectInfo)

            ' Computed before the searches run, because AnalyzeCriticalSurfaces copies SVEmaxLIM3D
            ' into each one.
            If Is3D Then SVEmaxLIM3D = MaxLimitingSVE3D(MyW, ST, MyN)

            Call AnalyzeCriticalSurfaces(MyN, DS, MyB2, MySoils, TXT_Up, MyFRM, _
                                         OptAllowTensionCrack, OptRefreshForm, OptUseEQK, MyScratch, OptRecordScratch, P3, Windex)

            ' Rankine pressures are set first so that each interval already has a spring force for
            ' the active search adjustment to scale.
            If OptSetWallPressures = True Then
                Call SetUpLateralSoilPressuresActive(MyN, MyW, DR_SIDE, ST)
                Call AdjustPressuresOnWallActiveSearch(MyN, MyW, iTOP, DR_SIDE, True, ST, DS)
            End If

            IsCalculated = True

        End Sub

        ''' <summary>
        ''' Example: TopEL 10, BotEL 0 and one boundary at 6 give [8, 6, 3, 0] with midpoints, or
        ''' [6, 0] without them. Only boundaries strictly between the two limits count, and layers
        ''' are read from index 1. BotEL is always appended, so the result is never empty.
        ''' </summary>
        Private Sub SplitLayerElevationsInActiveWall(ByRef TopEL As Double, ByRef BotEL As Double, ByRef EL() As Double, ByRef MyB As Boring, _
                                                     ByRef OptInsertMiddlePTS As Boolean)
            'returned EL() is sorted hight to low
            Dim i As Integer

            Dim TempT As Double = TopEL
            EL = Nothing

            Dim n As Integer = -1

            Dim NL As Integer = MyB.Nlayers


            For i = 1 To NL

                If MyB.MyLayers(i).EL < TopEL And MyB.MyLayers(i).EL > BotEL Then
                    If OptInsertMiddlePTS = False Then
                        n += 1
                        ReDim Preserve EL(n)
                        EL(n) = MyB.MyLayers(i).EL

                    Else


                        ' Each boundary is preceded by the midpoint between it and the previous
                        ' boundary, or TopEL for the first one.
                        n += 2
                        ReDim Preserve EL(n)
                        EL(n - 1) = MyB.MyLayers(i).EL + (TempT - MyB.MyLayers(i).EL) / 2.0#
                        EL(n) = MyB.MyLayers(i).EL

                        TempT = MyB.MyLayers(i).EL

                    End If
                End If
            Next

            If OptInsertMiddlePTS = False Then
                n += 1
                ReDim Preserve EL(n)
                EL(n) = BotEL

            Else

                n += 2
                ReDim Preserve EL(n)
                EL(n - 1) = BotEL + (TempT - BotEL) / 2.0#
                EL(n) = BotEL
            End If


        End Sub

        ''' <summary>
        ''' The first gap is measured from Eltop down to EL(0), and later gaps between neighbouring
        ''' entries. N is re-read after every insertion so that new points are also checked.
        ''' </summary>
        Private Sub CheckElevationSpacings(ByRef EL() As Double, ByRef DZmax As Double, ByVal Eltop As Double)
            Dim i As Integer
            Dim DZ As Double

            Dim N As Integer = EL.GetUpperBound(0)

            N = EL.GetUpperBound(0)
            Dim TempT As Double

            i = 0
            ' Max(N - 1, 0) lets a single-entry array still get its top gap checked.
            Do While i <= Math.Max(N - 1, 0)

                If i = 0 Then
                    TempT = Eltop
                    DZ = TempT - EL(i)
                    If DZ > DZmax Then Call InsertPointsEL(EL, TempT, DZmax, i)
                    N = EL.GetUpperBound(0)
                End If
                If i < N Then
                    TempT = EL(i)
                    DZ = EL(i) - EL(i + 1)

                    ' New points go at index i + 1, between EL(i) and EL(i + 1).
                    If DZ > DZmax Then Call InsertPointsEL(EL, TempT, DZmax, CInt(i + 1))
                    N = EL.GetUpperBound(0)
                End If
                i += 1
            Loop
        End Sub

        ''' <summary>
        ''' Example: TopEL 10, EL(iIns) -2.5, DZZ 5 gives CInt(2.5) = 2 and dz 6.25. Since 6.25
        ''' exceeds 5, Nins becomes 3 and dz 4.167. Nins - 1 points are added, here 5.833 and 1.667.
        ''' </summary>
        Private Sub InsertPointsEL(ByRef EL() As Double, ByRef TopEL As Double, ByRef DZZ As Double, ByRef iIns As Integer)
            Dim i As Integer

            Dim Nins As Integer = CInt((TopEL - EL(iIns)) / DZZ)


            Dim dz As Double = (TopEL - EL(iIns)) / Nins
            If dz > DZZ Then
                Nins += 1
                dz = (TopEL - EL(iIns)) / Nins
            End If

            ' The loop inserts the lowest new elevation first, each at the same index iIns. If
            ' Array_InsertPoint places values at that index, the array stays high to low.
            For i = Nins - 1 To 1 Step -1
                Dim tempEL As Double
                tempEL = TopEL - i * dz
                Call Array_InsertPoint(EL, tempEL, iIns)
            Next

        End Sub

        ''' <summary>
        ''' The water level is added only if it lies strictly between the top and bottom and is not
        ''' already present. It goes before the first lower entry; for example, 4 in [8, 6, 3, 0]
        ''' gives [8, 6, 4, 3, 0].
        ''' </summary>
        Private Sub InsertGWTpointEL(ByRef EL() As Double, ByRef Elgwt As Double, ByRef ELtop As Double, ByRef ELbot As Double)
            Dim i As Integer

            If Elgwt >= ELtop Then Return
            If Elgwt <= ELbot Then Return

            Dim iMAX As Integer = EL.GetUpperBound(0)

            For i = 0 To iMAX
                ' Matching to 3 decimals avoids adding a near-duplicate base where a layer
                ' boundary already sits at the water level.
                If Math.Round(Elgwt, 3) = Math.Round(EL(i), 3) Then Return
                If Elgwt > EL(i) Then Call Array_InsertPoint(EL, Elgwt, i) : Exit For
            Next
        End Sub

        ''' <summary>
        ''' Replaces any earlier searches with one fresh search per elevation, in the same
        ''' high-to-low order.
        ''' </summary>
        Private Sub ResetSearchSurfaces(ByRef EL() As Double, ByRef ELtop As Double, ByRef My_Side As Integer, ByRef MyX As Double, ByRef MyI As MODprojectInfo.ProjectInformation)
            Dim i As Integer

            Dim iMAX As Integer = EL.GetUpperBound(0)
            ReDim MyCFS(iMAX)

            For i = 0 To iMAX
                MyCFS(i) = New CriticalFailureSearch
                SetCriticalSearchSettings(MyCFS(i), EL(i), ELtop, My_Side, MyX, MyI)
            Next

        End Sub

        ''' <summary>
        ''' Example: ELtop 10, EL 4, left side, MyX 0 and the default ratios give HH 6. That makes
        ''' the x window -24 to -1.5, MyDXstart 6/25 = 0.24, MyDXtol min(0.1, 0.012) = 0.012 and
        ''' DXslice min(5, 0.3) = 0.3. Side 0 is treated as left.
        ''' </summary>
        Private Sub SetCriticalSearchSettings(ByRef CF As CriticalFailureSearch, ByRef EL As Double, ByRef ELtop As Double, _
                                              ByRef MySide As Integer, ByRef MyX As Double, ByRef MyI As MODprojectInfo.ProjectInformation)

            Dim HH As Double = ELtop - EL

            If MySide <= 0 Then ' left
                CF.XlimitMIN = MyX - HH * mMax
                CF.XlimitMAX = MyX - HH * mMin

            ElseIf MySide > 0 Then 'right
                CF.XlimitMIN = MyX + HH * mMin
                CF.XlimitMAX = MyX + HH * mMax

            End If

            CF.MyDXstart = HH / ((nP + 1) * 5)
            CF.MyDXtol = Math.Min(DXtol, (CF.MyDXstart) / 20)

            CF.PTbase.X = MyX
            CF.PTbase.Y = EL

            CF.DXslice = 5

            If MyI.UnitSystem > 1 Then CF.DXslice = 1.5

            ' The slice width is capped at one fifth of the nearest allowed wedge width, so short
            ' wedges near the top still get several slices.
            CF.DXslice = Math.Min(CF.DXslice, HH * mMin / 5)

            CF.nPoints = nP

            CF.DR_Side = MySide

        End Sub


        ''' <summary>
        ''' Returns the vertical stress at a limiting depth below the active surface, read on the
        ''' side given by ST.DR_Side. Example: surfaces at 10 and 4 with the wall top at 12 give
        ''' Hslope 6. With Limit3DHP 0.5 and UseHwall3D off, the depth is 3, so stress is read at
        ''' elevation 7.
        ''' </summary>
        Public Function MaxLimitingSVE3D(ByRef MyW As WallResults, ByRef ST As Stage, ByRef MyN As Integer) As Double

            Dim ELsurfaceActive As Double = Math.Max(ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y, ST.SurfaceR(0).Y)
            ' The higher of the two surfaces is used, capped at the wall top.
            ELsurfaceActive = Math.Min(ELsurfaceActive, ST.WallTopActive)

            Dim HwallActive As Double = ELsurfaceActive - ST.WallBottomActive
            Dim HslopeActive As Double = ELsurfaceActive - Math.Min(ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y, ST.SurfaceR(0).Y)

            Dim LengthConsider As Double

            If UseHwall3D = True Then
                LengthConsider = HwallActive * Limit3DHP
            Else
                LengthConsider = HslopeActive * Limit3DHP
            End If

            ' A Width3D of 0 means no width cap, so 10000 is used in its place.
            LengthConsider = Math.Min(LengthConsider, If(Width3D = 0, 10000.0#, Width3D))

            Dim ELw As Double = ELsurfaceActive - LengthConsider

            Dim iLimit As Integer = Find_iAtEL(MyW, ELw)

            ' The index is clamped to the node range in case the limiting elevation lies outside
            ' the wall.
            iLimit = Math.Min(iLimit, MyW.EL.GetUpperBound(0))
            iLimit = Math.Max(iLimit, 0)

            If ST.DR_Side <= 0 Then
                MaxLimitingSVE3D = MyW.SvL(iLimit, MyN)
            Else
                MaxLimitingSVE3D = MyW.SvR(iLimit, MyN)
            End If

        End Function

        ''' <summary>
        ''' Each search gets a new SlidingSurface plus the shared 3D, nail and increment settings,
        ''' and runs in order from top to bottom. If any search throws, a message box is shown and
        ''' the remaining searches are not run. The caller still continues afterwards.
        ''' </summary>
        Private Sub AnalyzeCriticalSurfaces(ByRef MyN As Integer, ByRef DS As DesignSection, _
                ByRef MyB As Boring, ByRef MySoils() As Soil, ByRef TXT_Up As TextBox, ByRef MyFRM As FormMainNew, _
                ByRef OptAllowTensionCrack As Boolean, ByRef OptRefreshForm As Boolean, ByRef OptUseEQK As Boolean, _
                ByRef MyScratch As ScratchWriter, ByRef OptRecordScratch As Boolean, ByRef P3 As Project3D_Deep, _
                ByRef Windex As Integer)
            If MyN = 4 Then
                MyN = MyN
            End If
            Dim MAX As Integer = MyCFS.GetUpperBound(0)

            Dim i As Integer

            Try
                For i = 0 To MAX
                    MyCFS(i).MySurface = New SlidingSurface
                    MyCFS(i).Is3D = Is3D
                    MyCFS(i).RC_Side = RC_Side
                    MyCFS(i).SVE3Dmax = SVEmaxLIM3D
                    MyCFS(i).UseSVE3DLimit = UseLimitSVE3D
                    MyCFS(i).Width3D = Width3D
                    ' Zero width again stands for no 3D width limit.
                    If MyCFS(i).Width3D = 0 Then MyCFS(i).Width3D = 10000.0#
                    MyCFS(i).IncludeNailsInRes = IncludeNailsInRes

                    MyCFS(i).InitialIncrementType = InitialIncrementType
                    MyCFS(i).StepIncrement = StepIncrement

                    MyCFS(i).AnalyzeActiveSurfaceAutoIteration(MyN, DS, MyB, MySoils, MyCFS(i).MySurface, TXT_Up, MyFRM, _
                     OptAllowTensionCrack, OptRefreshForm, OptUseEQK, False, MyScratch, OptRecordScratch, P3, Windex)
                Next
            Catch ex As Exception
                MsgBox(ex.ToString)
            End Try


        End Sub


        Private Sub SetUpLateralSoilPressuresActive(ByRef MyN As Integer, ByRef MyW As WallResults, ByRef MySIDE As Integer, ByRef ST As Stage)

            Dim i1, i2, i As Integer


            Dim ELsurfaceActive As Double

            If MySIDE <= 0 Then ELsurfaceActive = ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y Else ELsurfaceActive = ST.SurfaceR(0).Y

            i1 = Find_iAtEL(MyW, ST.WallTopActive)
            i2 = Find_iAtEL(MyW, ST.WallBottomActive)

            Select Case MySIDE
                Case -1
                    For i = 0 To MyW.EL.GetUpperBound(0)
                        SetSpringKaRankine(MyW.SpLI(i), MyN, MyW.SvL(i, MyN))
                        SetSpringKaRankine(MyW.SpLJ(i), MyN, MyW.SvL(i, MyN))
                    Next

                Case 1
                    For i = 0 To MyW.EL.GetUpperBound(0)
                        SetSpringKaRankine(MyW.SpRI(i), MyN, MyW.SvR(i, MyN))
                        SetSpringKaRankine(MyW.SpRJ(i), MyN, MyW.SvR(i, MyN))
                    Next
            End Select

        End Sub

        ''' <summary>
        ''' Sa = Ka·σv − 2c·√Ka, floored at zero, with R set equal to it. Example: Ka 1/3, σv 60 and
        ''' c 5 give 14.23, while c 20 gives a negative value and so 0. Inactive springs are
        ''' skipped.
        ''' </summary>
        Private Sub SetSpringKaRankine(ByRef SP As SoilSpring, ByRef MyN As Integer, ByRef MySVE As Double)
            'to prevent active pressures > at vo

            If SP.IsActive(MyN) = False Then Return

            Dim Ka As Double = Rankine_Ka(SP.Fr(MyN), True)

            SP.Sa(MyN) = Ka * MySVE - 2 * SP.c(MyN) * Math.Sqrt(Ka)
            SP.Sa(MyN) = Math.Max(SP.Sa(MyN), 0.0#)

            SP.R(MyN) = SP.Sa(MyN)

        End Sub

        Private Function IntegrateWallForce(ByRef MyN As Integer, ByRef MyW As WallResults, ByRef i1 As Integer, ByRef i2 As Integer, ByRef MySide As Integer) As Double
            'value returned is positive Force for spring elements numbers i1 to i2-1
            Dim i As Integer
            Select Case MySide
                Case -1

                    For i = i1 To i2 - 1

                        IntegrateWallForce += (MyW.SpLJ(i).R(MyN) + MyW.SpLI(i + 1).R(MyN)) * 0.5 * (MyW.EL(i) - MyW.EL(i + 1))
                    Next

                Case 1
                    For i = i1 To i2 - 1

                        IntegrateWallForce += (MyW.SpRJ(i).R(MyN) + MyW.SpRI(i + 1).R(MyN)) * 0.5 * (MyW.EL(i) - MyW.EL(i + 1))
                    Next
            End Select
        End Function



        ''' <summary>
        ''' Scales each interval, from the top down to each search base, to that search's cumulative
        ''' FX rather than the increment. The springs at each base node are then reconciled.
        ''' </summary>
        Private Sub AdjustPressuresOnWall(ByRef MyN As Integer, ByRef MyW As WallResults, ByRef iTOP As Integer, ByRef MySide As Integer, _
                                          ByRef IsActiveB As Boolean)
            Dim MAX As Integer = MyCFS.GetUpperBound(0)
            Dim i As Integer
            Dim i1, i2 As Integer

            For i = 0 To MAX
                If i = 0 Then
                    i1 = iTOP
                    i2 = Find_iAtEL(MyW, MyCFS(i).PTbase.Y)
                Else
                    i2 = Find_iAtEL(MyW, MyCFS(i).PTbase.Y)
                End If
                Call AdjustPressuresOnInterval(MyN, i1, i2, MyW, MySide, iTOP, IsActiveB, MyCFS(i).FX)

                i1 = i2

            Next

            ' After the loop, i2 is the deepest base node. Zeroing its J end makes the segment
            ' below that base start from no pressure.
            Select Case MySide
                Case -1
                    MyW.SpLJ(i2).R(MyN) = 0

                Case 1
                    MyW.SpRJ(i2).R(MyN) = 0
            End Select


            For i = 0 To MAX
                i2 = Find_iAtEL(MyW, MyCFS(i).PTbase.Y)
                'While forces are dumping to the wall behind, wall behind need to adjust if current wall layer elevations differ from stage
                Call AdjustNodePointPressures(MyN, MyW, MySide, i2)

            Next

        End Sub

        ''' <summary>
        ''' Like AdjustPressuresOnWall, but each interval gets only the thrust increment between
        ''' consecutive bases, together with the flag RCi1 and the stage and section data.
        ''' </summary>
        Private Sub AdjustPressuresOnWallActiveSearch(ByRef MyN As Integer, ByRef MyW As WallResults, ByRef iTOP As Integer, ByRef MySide As Integer, _
                                          ByRef IsActiveB As Boolean, ByRef ST As Stage, ByRef DS As DesignSection)

            Dim MAX As Integer = MyCFS.GetUpperBound(0)
            Dim i As Integer
            Dim i1, i2 As Integer

            Dim RCi1 As Double = 1
            Dim TempT As Double

            ' RCi1 becomes 0 if any point on the active-side surface lies more than 0.25 below
            ' that side's surface elevation. It stays 1 for ground that is level within that
            ' tolerance.
            Select Case MySide
                Case -1, 0
                    TempT = ST.GetSurfaceELleft
                    For i = 0 To ST.SurfaceL.GetUpperBound(0)
                        If ST.SurfaceL(i).Y < TempT - 0.25 Then RCi1 = 0 : Exit For
                    Next

                Case 1
                    TempT = ST.GetSurfaceELright
                    For i = 0 To ST.SurfaceR.GetUpperBound(0)
                        If ST.SurfaceR(i).Y < TempT - 0.25 Then RCi1 = 0 : Exit For
                    Next

            End Select


            For i = 0 To MAX
                Dim tempFX As Double
                If i = 0 Then
                    i1 = iTOP
                    i2 = Find_iAtEL(MyW, MyCFS(i).PTbase.Y)
                    tempFX = MyCFS(i).FX
                Else
                    i2 = Find_iAtEL(MyW, MyCFS(i).PTbase.Y)
                    ' Example: cumulative FX values of 20, 45 and 80 give interval forces of 20,
                    ' 25 and 35.
                    tempFX = MyCFS(i).FX - MyCFS(i - 1).FX

                End If
                Call AdjustPressuresOnIntervalActive(MyN, i1, i2, MyW, MySide, iTOP, IsActiveB, MyCFS(i).FX, ST, DS, tempFX, RCi1)

                i1 = i2

            Next

            Select Case MySide
                Case -1
                    MyW.SpLJ(i2).R(MyN) = 0

                Case 1
                    MyW.SpRJ(i2).R(MyN) = 0
            End Select


            For i = 0 To MAX
                i2 = Find_iAtEL(MyW, MyCFS(i).PTbase.Y)
                'While forces are dumping to the wall behind, wall behind need to adjust if current wall layer elevations differ from stage
                Call AdjustNodePointPressures(MyN, MyW, MySide, i2)

            Next

        End Sub

        ''' <summary>
        ''' Walks upward from the deepest search. Wherever an upper search's FX is at least the FX
        ''' below it, FX is rescaled as (Hi/Hj)^1.25 times the lower force. Example: top 10, bases
        ''' at 6 and 2, FX 50 and 40 give 0.5^1.25·40 = 16.8. Corrected values feed the next
        ''' comparison up.
        ''' </summary>
        Private Sub AdjustPassiveWedgeForceForLowerForce(ByRef MyN As Integer, ByRef MyW As WallResults, ByVal iTOP As Integer)
            'elevation increases from MAX to zero

            Dim MAX As Integer = MyCFS.GetUpperBound(0)
            If MAX = 0 Then Return

            Dim i As Integer

            Dim Ei As Double = MyW.EL(iTOP)
            Dim Hi, Hj, tR As Double
            Dim kk As Double = 1.25

            For i = MAX - 1 To 0 Step -1

                If MyCFS(i).FX >= MyCFS(i + 1).FX Then
                    Hi = Ei - MyCFS(i).PTbase.Y
                    Hj = Ei - MyCFS(i + 1).PTbase.Y

                    MyCFS(i).FX = (Hi / Hj) ^ kk * MyCFS(i + 1).FX
                End If
            Next
        End Sub
        ''' <summary>
        ''' Compares the force now carried by springs i1 to i2 with the wedge force from
        ''' NetForceBetweelElevations. MyCFS_FORCE is used only for its sign.
        ''' </summary>
        Private Sub AdjustPressuresOnInterval(ByRef MyN As Integer, ByRef i1 As Integer, ByRef i2 As Integer, ByRef MyW As WallResults, ByRef MySide As Integer, _
                                              ByRef iTOP As Integer, ByRef IsActiveB As Boolean, ByRef MyCFS_FORCE As Double)

            Dim IntegratedForce, WedgeForce As Double

            IntegratedForce = IntegrateWallForce(MyN, MyW, i1, i2, MySide)

            WedgeForce = NetForceBetweelElevations(MyW.EL(i1), MyW.EL(i2), iTOP, MyW)

            If IsActiveB = False And MyCFS_FORCE < 0.0# Then

                ' A negative passive search force clears the interval's pressures.
                Call MultiplyPressuresByFactor(MyN, 0.0#, i1, i2, MyW, MySide, IsActiveB)

            Else

                ' A negative wedge force leaves the interval as it is.
                If WedgeForce < 0.0# Then Return


                If i1 > iTOP And IsActiveB = False Then
                    ' For passive intervals below the top, the previous segment's pressures may
                    ' already settle the interval, in which case no scaling is done.
                    If AdjustPressuresOnSegFromPrevious(MyN, MyW, MySide, i1, i2, WedgeForce, IsActiveB) = True Then Return
                End If

                ' Example: springs integrating to 30 and a wedge force of 45 give a factor of 1.5.
                ' With no existing force, the wedge force is spread by vertical stress.
                If IntegratedForce > 0.0# Then
                    'prevously calculated value
                    Call MultiplyPressuresByFactor(MyN, WedgeForce / IntegratedForce, i1, i2, MyW, MySide, IsActiveB)


                Else
                    Call AdjustPressuresOnSegmentBySVE(MyN, WedgeForce, i1, i2, MyW, MySide, IsActiveB)

                End If

            End If

        End Sub

    End Class


End Module
