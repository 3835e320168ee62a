' Builds and maintains wall sections. It fills a Wall with default geometry and materials, decides
' whether a wall type carries reinforced concrete along with its shear steel area, and reshapes
' displacement profiles for CALTRANS cantilevered and anchored walls. It also traces a steel pile
' outline for drawing, and derives spacing, lagging thickness, bending stiffness, section IDs and
' the secondary pile section. Most routines read the same Wall fields (WallType, W, Beam,
' Diaphragm, UseReinforcement, UsePlainConcrete), and they scale by ProjectInformation factors
' such as ConvDX and ConvLD. Diaphragm(0) must exist before WallUsesRConcrete's first overload or
' SetSecondaryPileSection reads it, and SetUpDefaultWall guarantees that. ExamineWallSectionIDs
' depends on GetMaxWallSectionID to number unassigned walls.
Partial Module MOD_Walls


    ''' <summary>
    ''' MyW is ByRef, so a Nothing argument is replaced by a new Wall that the caller receives.
    ''' Every material value is copied from the first entry of P3's Concrete, Steel and RebarSteel
    ''' tables, so those tables must hold at least one entry. Each call also asks P3 for a fresh
    ''' wall section tag.
    ''' </summary>
    Public Sub SetUpDefaultWall(ByRef MyW As Wall, ByRef MyI As ProjectInformation, ByVal nST As Integer, ByRef P3 As Project3D_Deep)

        ' Scale factors stay 1 for unit systems 0 and 1. C1 scales lengths and C2 scales section
        ' dimensions.
        Dim C1 As Double = 1.0#
        Dim C2 As Double = 1.0#

        If MyW Is Nothing Then MyW = New Wall()

        MyW.W = 1.0#
        ' For unit system 2 or higher, each factor is the ratio of UnitConvert entry 0 to entry
        ' UnitSystem-1, taken from the L field for C1 and the Dx field for C2. The default width
        ' also drops from 1.0 to 0.5.
        If MyI.UnitSystem >= 2 Then
            '2. US
            '3. BR
            C1 = UnitConvert(0).L / UnitConvert(MyI.UnitSystem - 1).L
            C2 = UnitConvert(0).Dx / UnitConvert(MyI.UnitSystem - 1).Dx
            MyW.W = 0.5
        End If

        MyW.Name = "Wall 1"
        ' The tag names the wall's template for the 3D model (walls generated from a perimeter).
        MyW.Tag = P3.SetNextWallSectionTag()
        ' Type 1 is the sheet pile case in WallUsesRConcrete, so a default wall is never reported
        ' as reinforced concrete.
        MyW.WallType = 1 'midwest default to nothing... different from section
        MyW.WallTypeClassIndex = 7


        MyW.S = 1.0#
        MyW.Sact = 1.0#
        MyW.Spass = 1.0#
        MyW.Swater = 1.0#


        MyW.UsePileOffset = False
        MyW.PileOffset = 0.0#   'horiz. offset from anchor for pile wall actual wall to anchor
        MyW.PileOffsetStiffnessFactor = 0.0#        'percent where the offset stiffness is present... typically assume rigid member for stiffness to pile and anchors using the moment of inertia of the member
        MyW.PileOffsetRigidBehavior = False
        MyW.Secant_NemptyPiles = 1

        ' The wall's own material fields are filled before the Beam fields, because Beam.E and
        ' Beam.Fy below copy Esteel and FySteel.
        MyW.Econc = P3.Concrete(0).E
        MyW.Fc = P3.Concrete(0).Fc
        MyW.FcTP = P3.Concrete(0).FcTP
        MyW.FyRebar = P3.RebarSteel(0).Ft(0)
        MyW.FySteel = P3.Steel(0).Ft(0)
        MyW.Esteel = P3.Steel(0).E


        MyW.Beam.A = 1.0#
        MyW.Beam.bf = MyI.ConvLD
        ' The beam depth scales with C2, so it is 12 when C2 is 1. The flange width bf takes the
        ' raw ConvLD factor.
        MyW.Beam.D = 12.0# * C2
        MyW.Beam.DES = "CUSTOM"
        MyW.Beam.Ixx = 1.0#
        MyW.Beam.Iyy = 1.0#
        MyW.Beam.k = 2.0#
        MyW.Beam.Sxx = 1.0#
        MyW.Beam.Syy = 1.0#
        MyW.Beam.T = 10.0#
        MyW.Beam.tf = 1.0#
        MyW.Beam.tw = 1.0#
        MyW.Beam.Type = BeamType.WSection
        MyW.Beam.IsComposite = False
        MyW.Beam.IsCustom = False
        MyW.Beam.IsFlat = False
        MyW.Beam.E = MyW.Esteel
        MyW.Beam.Fy = MyW.FySteel


        MyW.LxUnbraced_Subgrade = 5.0#


        ' The value is rounded to one decimal after scaling. With C1 = 1 it stays 3.0.
        MyW.Lb = Math.Round(3.0# * C1, 1) 'unbraced length of timber sheet button

        ' The area scales with C2 squared while the widths scale linearly. With C2 = 0.5, for
        ' example, the area becomes 2.5 and b becomes 12.
        MyW.Sheet.A = Math.Round(10.0# * C2 ^ 2, 1)
        MyW.Sheet.b = Math.Round(24.0# * C2, 2)
        MyW.Sheet.Country = "USA"
        MyW.Sheet.Designation = "CUSTOM"
        MyW.Sheet.h = Math.Round(24.0# * C2, 2)
        MyW.Sheet.HotRolled = "HR"
        MyW.Sheet.Interlock = " "
        MyW.Sheet.Ixx = 100.0#
        MyW.Sheet.Manufacturer = " "
        MyW.Sheet.Shape = "Z"
        MyW.Sheet.Sxx = 50.0#
        MyW.Sheet.Sxx = 50.0#
        MyW.Sheet.Tf = Math.Round(0.5# * C2, 2)
        MyW.Sheet.Tw = Math.Round(0.5# * C2, 2)
        MyW.Sheet.W = 1.0#
        MyW.Sheet.Alpha = 45.0#


        ' ReDim without Preserve throws away any existing diaphragm sections and leaves exactly
        ' one new one at index 0.
        ReDim MyW.Diaphragm(0)
        MyW.Diaphragm(0) = New ConcreteSection(0)
        ' The RSbot(0) and RStop(0) writes below need the layer arrays to keep an element 0 after
        ' this reset.
        SlabResetReinforcementLayers(MyW.Diaphragm(0), 0, 0)
        MyW.Diaphragm(0).nLtop = 0
        MyW.Diaphragm(0).nLbot = 0

        MyW.Diaphragm(0).UseMultipleLayers = False
        MyW.UnreinforcedConcMatIndex = -1

        MyW.UseMultipleSlabs = False
        ReDim MyW.Lslabsection(0)
        MyW.Lslabsection(0) = 20.0#

        MyW.Diaphragm(0).H = Math.Round(24.0# * C2, 2)
        MyW.Diaphragm(0).Bf = MyI.ConvLD
        ' The area is the rounded height times ConvLD. For example, with H = 24 and ConvLD = 12
        ' the area is 288.
        MyW.Diaphragm(0).A = Math.Round(MyW.Diaphragm(0).H * MyW.Diaphragm(0).Bf, 2)

        MyW.Diaphragm(0).RSbot(0).Ast = 1.0#

        MyW.Diaphragm(0).RStop(0).Ast = 1.0#
        MyW.Diaphragm(0).Tw = MyI.ConvLD

        MyW.Diaphragm(0).RSbot(0).C = Math.Round(3.0# * C2, 2)
        MyW.Diaphragm(0).RStop(0).C = Math.Round(3.0# * C2, 2)

        MyW.Diaphragm(0).E = P3.Concrete(0).E
        MyW.Diaphragm(0).Fall = 0.0#
        MyW.Diaphragm(0).Fc = P3.Concrete(0).Fc
        MyW.Diaphragm(0).Fmax = 0.0#
        MyW.Diaphragm(0).Fy = P3.RebarSteel(0).Ft(0)
        MyW.Diaphragm(0).Type = ConcreteSectionType.Rectangle
        ' Ixx follows the scaled Bf and H and is rounded to a whole number. Iyy always uses the
        ' fixed 24 by 12 rectangle, whatever the unit system.
        MyW.Diaphragm(0).Ixx = Math.Round(I_rect(MyW.Diaphragm(0).Bf, MyW.Diaphragm(0).H), 0)
        MyW.Diaphragm(0).Iyy = Math.Round(I_rect(24.0#, 12.0#), 0)
        MyW.Diaphragm(0).Mmax = 0.0#
        MyW.Diaphragm(0).Name = "CUSTOM"
        MyW.Diaphragm(0).RSbot(0).N = 2.0#
        MyW.Diaphragm(0).RStop(0).N = 2.0#
        ' Both faces default to two bars of Rebars(6).
        MyW.Diaphragm(0).RSbot(0).R = Rebars(6)
        MyW.Diaphragm(0).RStop(0).R = Rebars(6)
        MyW.Diaphragm(0).Section = "CUSTOM"
        MyW.Diaphragm(0).Tf = Math.Round(24.0# * C2, 1)
        MyW.Diaphragm(0).Tw = 0.0#
        MyW.Diaphragm(0).W = 0.3

        MyW.gConc = P3.Concrete(0).g
        MyW.gSteel = P3.Steel(0).g
        MyW.FcTP = P3.Concrete(0).FcTP
        ' With both flags False, WallUsesRConcrete returns False for types 0, 2 and 3. TrimWall
        ' may still trim type 0 and type 2 walls.
        MyW.UseReinforcement = False
        MyW.UsePlainConcrete = False


        MyW.LagPositionUser = 0.0#
        MyW.LagIndex_Conc = 0
        MyW.LagIndex_Timber = 0
        ' LagType 0 makes WallLaggingThick read TimberLaggingSections(LagIndex_Timber), which is
        ' entry 0 here.
        MyW.LagType = 0

        MyW.LagPosition = 0

        ' New objects replace any lagging settings and box sheet pile data the wall already held.
        MyW.Lag_Settings = New LaggingAnalysisSettings


        MyW.MyBoxSheet = New BoxSheetPile

    End Sub
    ''' <summary>
    ''' The result is True for types 0, 2 and 3 only when UseReinforcement is True and
    ''' UsePlainConcrete is False. It is always True for type 4, and False for types 1 and 5 and any
    ''' other value. In the reinforced cases Ashear = 2·Ast/(Sv·ConvDX); for example Ast 0.2, Sv 6
    ''' and ConvDX 1 give about 0.0667. A missing diaphragm or Rv makes the Catch return 0. A zero
    ''' Sv does not throw under Double division, so it gives infinity instead.
    ''' </summary>
    Public Function WallUsesRConcrete(ByRef MyW As Wall, ByRef IsRect As Boolean, ByRef Ashear As Double, ByRef MyI As ProjectInformation) As Boolean

        ''Returns whether or not the Wall type defines reinforced concrete...
        WallUsesRConcrete = False
        IsRect = True
        Ashear = 0.0#
        Select Case MyW.WallType
            Case 0  'TP IP SET

                If MyW.UseReinforcement And Not MyW.UsePlainConcrete Then
                    WallUsesRConcrete = True
                    IsRect = False
                    Try
                        Ashear = 2.0# * MyW.Diaphragm(0).Rv.Ast / (MyW.Diaphragm(0).Sv * MyI.ConvDX)
                    Catch ex As Exception
                        Ashear = 0.0#
                    End Try
                End If
            Case 1  'SHEET PILES

                WallUsesRConcrete = False
            Case 2  'SLURRY

                If MyW.UseReinforcement And Not MyW.UsePlainConcrete Then
                    WallUsesRConcrete = True
                    IsRect = False
                    Try
                        Ashear = 2.0# * MyW.Diaphragm(0).Rv.Ast / (MyW.Diaphragm(0).Sv * MyI.ConvDX)
                    Catch ex As Exception
                        Ashear = 0.0#
                    End Try
                End If
            Case 3  'DRILLED SHAFTS
                If MyW.UseReinforcement And Not MyW.UsePlainConcrete Then
                    WallUsesRConcrete = True
                    IsRect = False
                    Try
                        Ashear = 2.0# * MyW.Diaphragm(0).Rv.Ast / (MyW.Diaphragm(0).Sv * MyI.ConvDX)
                    Catch ex As Exception
                        Ashear = 0.0#
                    End Try
                End If
            Case 4  'LAGGING BOARD WALL

                WallUsesRConcrete = True
                IsRect = True
                Try
                    ' VB evaluates this left to right as ((Bf/Sh)·Ast)/(Sv·ConvDX). With Bf 12, Sh
                    ' 6, Ast 0.2, Sv 6 and ConvDX 1 the result is about 0.0667.
                    Ashear = MyW.Diaphragm(0).Bf / MyW.Diaphragm(0).Sh * MyW.Diaphragm(0).Rv.Ast / (MyW.Diaphragm(0).Sv * MyI.ConvDX)
                Catch ex As Exception
                    Ashear = 0.0#
                End Try


            Case 5  'CIP TRENCH 
                WallUsesRConcrete = False
        End Select
    End Function
    ''' <summary>
    ''' This overload follows the same rules but reads diaphragm iSLB. If iSLB is out of range, the
    ''' Catch sets Ashear to 0, yet the return value has already been set to True.
    ''' </summary>
    Public Function WallUsesRConcrete(ByRef MyW As Wall, ByRef IsRect As Boolean, ByRef Ashear As Double, ByRef MyI As ProjectInformation, ByRef iSLB As Integer) As Boolean

        ''Returns whether or not the Wall type defines reinforced concrete...
        WallUsesRConcrete = False
        IsRect = True
        Ashear = 0.0#
        Select Case MyW.WallType
            Case 0  'TP IP SET

                If MyW.UseReinforcement And Not MyW.UsePlainConcrete Then
                    WallUsesRConcrete = True
                    IsRect = False
                    Try
                        Ashear = 2.0# * MyW.Diaphragm(iSLB).Rv.Ast / (MyW.Diaphragm(iSLB).Sv * MyI.ConvDX)
                    Catch ex As Exception
                        Ashear = 0.0#
                    End Try
                End If

            Case 1  'SHEET PILES

                WallUsesRConcrete = False
            Case 2  'SLURRY

                If MyW.UseReinforcement And Not MyW.UsePlainConcrete Then
                    WallUsesRConcrete = True
                    IsRect = False
                    Try
                        Ashear = 2.0# * MyW.Diaphragm(iSLB).Rv.Ast / (MyW.Diaphragm(iSLB).Sv * MyI.ConvDX)
                    Catch ex As Exception
                        Ashear = 0.0#
                    End Try
                End If
            Case 3  'DRILLED SHAFTS
                If MyW.UseReinforcement And Not MyW.UsePlainConcrete Then
                    WallUsesRConcrete = True
                    IsRect = False
                    Try
                        Ashear = 2.0# * MyW.Diaphragm(iSLB).Rv.Ast / (MyW.Diaphragm(iSLB).Sv * MyI.ConvDX)
                    Catch ex As Exception
                        Ashear = 0.0#
                    End Try
                End If
            Case 4  'LAGGING BOARD WALL

                WallUsesRConcrete = True
                IsRect = True
                Try
                    Ashear = MyW.Diaphragm(iSLB).Bf / MyW.Diaphragm(iSLB).Sh * MyW.Diaphragm(iSLB).Rv.Ast / (MyW.Diaphragm(iSLB).Sv * MyI.ConvDX)
                Catch ex As Exception
                    Ashear = 0.0#
                End Try


            Case 5  'CIP TRENCH 
                WallUsesRConcrete = False
        End Select
    End Function
    ''' <summary>
    ''' Rewrites displacement column MyN in place. The toe starts at the excavation elevation
    ''' EL(iExc(MyN)) and extends ReqToe below it. For example, excavation 100, ReqToe 20 and a fix
    ''' percent of 75 give a bottom of 80, a fix start of 80 + 20·25/100 = 85 and a midpoint of
    ''' 82.5.
    ''' </summary>
    Public Sub CALTRANS_AdjustCantileverWallDisplacements(ByRef MyST As Stage, ByRef MyW As WallResults, ByRef DR_Side As Integer, ByRef MyN As Integer)


        Dim iDW As Integer
        Dim iFixFrom As Integer
        Dim iFixTo As Integer
        Dim iWL As Integer = MyW.iExc(MyN)
        Dim WallEL_Top As Double = MyW.EL(iWL)
        Dim WallEL_Bot As Double
        Dim ELFixFrom As Double
        Dim ELFixTo As Double
        Dim WallEL_Mid As Double
        Dim MyInc As Integer
        Dim MyI As Integer
        Dim i As Integer

        WallEL_Bot = MyW.EL(iWL) - MyST.ReqToe
        iDW = Find_iAtEL(MyW, WallEL_Bot)
        ' The routine leaves the displacements unchanged when no node sits at the toe bottom.
        If iDW < 0 Then Exit Sub

        'Setting start point
        ELFixFrom = WallEL_Bot + MyST.ReqToe * (100 - MyST.CALTRANS_Settings.DoFixDepthPercent) / 100
        iFixFrom = Find_iAtEL(MyW, ELFixFrom)
        WallEL_Mid = (ELFixFrom + WallEL_Bot) / 2.0#
        iFixTo = Find_iAtEL(MyW, WallEL_Mid)
        Dim DX() As Double
        Dim savedDxAtFixTo As Double
        MyInc = MyW.EL.GetUpperBound(0)
        ReDim DX(MyInc)
        For MyI = 0 To MyInc
            DX(MyI) = MyW.dx(MyI, MyN)
        Next
        ' The first realignment may change the value at iFixTo, so the value is saved here and
        ' restored before the second realignment uses iFixTo as its anchor.
        savedDxAtFixTo = DX(iFixTo)
        Reallign_DX(MyN, MyW, iFixTo, iFixFrom, DX, 0.0, 0.0, False, True, False)
        DX(iFixTo) = savedDxAtFixTo
        Reallign_DX(MyN, MyW, iDW, iFixTo, DX, 0.0, 0.0, False, False, False)

        ' The sign flip covers indices iFixTo through iDW and is skipped when iFixTo is greater
        ' than iDW.
        For i = iFixTo To iDW
            DX(i) *= -1.0#
        Next


        'save to iMyI disp
        For MyI = 0 To MyInc
            MyW.dx(MyI, MyN) = DX(MyI)
        Next

    End Sub
    ''' <summary>
    ''' Same toe geometry as the cantilever case. With the example numbers the fix start is again
    ''' elevation 85. The profile is realigned between that node and the anchor node iSP, and every
    ''' index past the toe node iDW is then set to 0.
    ''' </summary>
    Public Sub CALTRANS_AdjustAnchWallDisplacements(ByRef MyST As Stage, ByRef MyW As WallResults, ByRef DR_Side As Integer, ByRef iSP As Integer, ByRef MyN As Integer)


        Dim iDW As Integer
        Dim iFixFrom As Integer
        Dim iFixTo As Integer
        Dim iWL As Integer = MyW.iExc(MyN)
        Dim WallEL_Top As Double = MyW.EL(iWL)

        Dim WallEL_Bot As Double = MyW.EL(iWL) - MyST.ReqToe
        iDW = Find_iAtEL(MyW, WallEL_Bot)
        'Setting start point
        Dim ELFixFrom As Double = WallEL_Bot + MyST.ReqToe * (100 - MyST.CALTRANS_Settings.DoFixDepthPercent) / 100
        iFixFrom = Find_iAtEL(MyW, ELFixFrom)

        Dim DX() As Double
        Dim MyInc As Integer = MyW.EL.GetUpperBound(0)
        ReDim DX(MyInc)
        Dim i As Integer
        For i = 0 To MyInc
            DX(i) = MyW.dx(i, MyN)
        Next
        Reallign_DX_AtTwoPoints(MyN, MyW, iFixFrom, iSP, DX)
        ' Zeroing runs only when the toe node was found and is not the last index.
        If iDW >= 0 AndAlso iDW < DX.GetUpperBound(0) Then
            For i = iDW + 1 To DX.GetUpperBound(0)
                DX(i) = 0.0#
            Next
        End If

        'save to iMyI disp
        For i = 0 To MyInc
            MyW.dx(i, MyN) = DX(i)
        Next

    End Sub

    ''' <summary>
    ''' Traces an eight-vertex outline at Xdraw. Above the ground line the pile is drawn at the beam
    ''' depth, centred on the wall width; below it the pile narrows to the wall width W. The ground
    ''' lines come from the last left surface point and the first right surface point, each clamped
    ''' to the range Top-L to Top.
    ''' </summary>
    Public Sub SteelPileWall_GenGRP(ByRef GRP As System.Drawing.Drawing2D.GraphicsPath, ByRef MyW As WallInstance, ByRef ST As Stage, ByRef DS As DesignSection, ByRef Xdraw As Double, ByRef MyG As GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, ByRef Wsec As Wall)
        Dim S_Bf As Double = Wsec.Beam.D * DS.ProjectInfo.ConvDX
        Dim S_Tw As Double = Wsec.W
        Dim sDepth As Double
        Dim c1 As Double
        Dim MyX() As Double
        Dim MyY() As Double
        ReDim MyX(7)
        ReDim MyY(7)

        MyX(0) = Xdraw + 0.5 * (S_Tw - S_Bf)
        MyY(0) = MyW.Top

        MyX(7) = Xdraw + 0.5 * (S_Tw + S_Bf)
        MyY(7) = MyW.Top


        ' Clearing the path first leaves only this wall's polygon in GRP.
        GRP.Reset()

        ''COMPUTE PILE WALL STEEL ELEVATIONS
        c1 = ST.SurfaceR(0).Y
        sDepth = ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y
        c1 = Math.Min(c1, MyW.Top)
        c1 = Math.Max(c1, MyW.Top - MyW.L)
        sDepth = Math.Min(sDepth, MyW.Top)
        sDepth = Math.Max(sDepth, MyW.Top - MyW.L)

        MyY(1) = sDepth
        ' If the left ground lies at the top or above it, no wide segment is shown, and the vertex
        ' collapses onto Xdraw.
        If sDepth < MyW.Top Then MyX(1) = MyX(0) Else MyX(1) = Xdraw

        MyX(2) = Xdraw
        MyY(2) = sDepth

        MyX(3) = Xdraw
        MyY(3) = MyW.Top - MyW.L

        MyX(4) = Xdraw + Wsec.W
        MyY(4) = MyY(3)

        MyX(5) = MyX(4)
        MyY(5) = c1

        ' Example: Top 0, L 30 and a right surface at +5 clamp c1 to 0. Vertex 6 then stays at
        ' X(4), so no step out is drawn on the right.
        If c1 < MyW.Top Then MyX(6) = MyX(7) Else MyX(6) = MyX(4)
        MyY(6) = c1

        ' Both arrays hold eight entries, matching the eight coordinates.
        Dim MyPTF(7) As PointF
        GenPointsF(MyPTF, MyX, MyY, Xo, Yo, MyG)

        GRP.AddPolygon(MyPTF)


    End Sub


    ''' <summary>
    ''' Returns True only for unreinforced, non-plain type 0 or type 2 walls whose width exceeds the
    ''' converted beam depth after rounding to three decimals. Type 0 then always returns True and
    ''' type 2 returns CutWallFace; for example, W 2.0 against a depth of 1.5 qualifies. Every other
    ''' case leaves the default False.
    ''' </summary>
    Public Function TrimWall(ByRef MyWW As Wall, ByRef MyI As ProjectInformation) As Boolean
        If MyWW.WallType = 0 Or MyWW.WallType = 2 Then
            'TP in active nodes get trimmed to the diameter
            If Not MyWW.UseReinforcement And Not MyWW.UsePlainConcrete Then
                If Math.Round(MyWW.W, 3) > Math.Round(MyWW.Beam.D * MyI.ConvDX, 3) Then
                    If MyWW.WallType = 0 Then
                        'TP_In active nodes
                        TrimWall = True
                    ElseIf MyWW.WallType = 2 Then
                        'SIP
                        TrimWall = MyWW.CutWallFace
                    End If
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Only type 0 walls get a computed spacing; every other type returns S. The width bf is the
    ''' beam flange when the converted beam depth is at least W; otherwise, or for concrete, bf is W
    ''' and the section counts as rectangular.
    ''' </summary>
    Public Function SetPassiveWallSpacing_CN_CODE(ByRef MyW As Wall, ByRef MyI As ProjectInformation) As Double
        ''This routine calculates the clear spacing between elements



        SetPassiveWallSpacing_CN_CODE = MyW.S
        'default spacing value... center to center
        If MyW.WallType = 0 Then
            Dim ClearSpace As Double
            Dim R As Double
            Dim bf As Double
            Dim IsRectangular As Boolean
            ClearSpace = MyW.W
            If Not MyW.UseReinforcement Then
                'STEEL SECTION

                R = MyW.Beam.D * MyI.ConvDX


                If Math.Round(R, 3) >= Math.Round(ClearSpace, 3) Then
                    'STEEL SECTION AT LEAST AS WIDE AS TOP TP
                    bf = MyW.Beam.bf * MyI.ConvDX
                Else
                    bf = ClearSpace
                    IsRectangular = True
                End If
            Else
                ''CONCRETE SECTION
                bf = ClearSpace
                IsRectangular = True
            End If

            'OTHERWISE
            Dim MyOpening As Double
            Dim MyConSpace As Double
            MyOpening = 1.0#
            MyConSpace = 5.0#
            ' In unit system 1 both the opening limit and the added clearance are scaled by the
            ' same factor.
            If MyI.UnitSystem = 1 Then MyOpening *= 3.280839895013123 : MyConSpace *= 3.280839895013123
            ' Example with bf 0.8 outside unit system 1: 1.5·0.8 + 5 = 6.2, and the rectangular
            ' factor gives 5.58. A bf of 2 gives 7. The result is never larger than S.
            If bf <= MyOpening Then
                'CONSTRAINED SPACING
                SetPassiveWallSpacing_CN_CODE = 1.5 * bf + MyConSpace
            Else
                'MIN SPACING
                SetPassiveWallSpacing_CN_CODE = bf + MyConSpace
            End If
            If IsRectangular Then SetPassiveWallSpacing_CN_CODE *= 0.9
            SetPassiveWallSpacing_CN_CODE = Math.Min(SetPassiveWallSpacing_CN_CODE, MyW.S)
        End If
    End Function
    ''' <summary>
    ''' Active spacing is always the center to center spacing S.
    ''' </summary>
    Public Function SetActiveWallSpacing_CN_CODE(ByRef MyW As Wall, ByRef MyI As ProjectInformation) As Double

        SetActiveWallSpacing_CN_CODE = MyW.S

    End Function

    Public Sub ResetConcLaggingMinMaxRchecks(ByRef C As ConcreteLagging_MinMaxReinforcement)
        C.IsApplicable = False
        C.AsMax = 0.0#
        C.AsMin = 0.0#
        C.AsCurrent = 0.0#
        C.MeetsMaxReinf = False
        C.MeetsMinReinf = False
    End Sub
    ''' <summary>
    ''' LagType selects the source: 0 uses the timber section thickness, 1 the concrete lagging slab
    ''' height, 2 the steel thickness Lag_SteelT. Any other value returns 0.
    ''' </summary>
    Public Function WallLaggingThick(ByRef W As Wall, ByRef P3 As Project3D_Deep) As Double

        WallLaggingThick = 0.0#
        Select Case W.LagType
            Case 0
                WallLaggingThick = P3.TimberLaggingSections(W.LagIndex_Timber).Thick
            Case 1
                WallLaggingThick = P3.ConcreteLaggingSections(W.LagIndex_Conc).MySlab.H
            Case 2
                WallLaggingThick = W.Lag_SteelT
        End Select

    End Function
    ''' <summary>
    ''' Only concrete lagging (type 1) has an arching angle; every other type returns 0.
    ''' </summary>
    Public Function WallLaggingArchingAngle(ByRef W As Wall, ByRef ConcreteLaggingSections() As ConcreteLagging) As Double

        WallLaggingArchingAngle = 0.0#
        Select Case W.LagType
            Case 1
                WallLaggingArchingAngle = ConcreteLaggingSections(W.LagIndex_Conc).ArchAngle
        End Select

    End Function
    ''' <summary>
    ''' Returns -1 for an empty array, because its upper bound is -1 and the loop never runs. It
    ''' also returns -1 when every ID is -1.
    ''' </summary>
    Public Function GetMaxWallSectionID(ByRef W() As Wall) As Integer
        ''Find the max wall section index
        Dim i As Integer
        GetMaxWallSectionID = -1
        For i = 0 To W.GetUpperBound(0)
            GetMaxWallSectionID = Math.Max(GetMaxWallSectionID, W(i).ID)
        Next
    End Function
    ''' <summary>
    ''' Each wall with ID -1 gets the next number after the current maximum, in array order; other
    ''' negative IDs are left alone. For example, IDs {3,-1,5,-1} become {3,6,5,7}.
    ''' </summary>
    Public Sub ExamineWallSectionIDs(ByRef W() As Wall)
        ''Find the max wall section index
        Dim MaxID As Integer = GetMaxWallSectionID(W)
        Dim i As Integer
        For i = 0 To W.GetUpperBound(0)
            If W(i).ID = -1 Then
                MaxID += 1
                W(i).ID = MaxID
            End If
        Next
    End Sub
    ''' <summary>
    ''' The EI is per unit width, Bn·TW³/12, where Bn comes back ByRef from
    ''' WINPARA_SetDefaultWallMaterial. For example, a scaled Bn of 1 and TW of 2 give 8/12 ≈ 0.667.
    ''' A wall type that reaches an empty branch, or matches no branch, keeps TW at 0 and so gets EI
    ''' 0.
    ''' </summary>
    Public Function GetWallEI(ByRef P3 As Project3D_Deep, ByRef MyW As Wall, ByRef Windex As Integer, ByRef MC() As StructuralMaterial, ByRef MST() As StructuralMaterial, ByRef DS As DesignSection, Optional ByRef UseKingPile As Boolean = False) As Double
        'Get the wall EI based on it's current section properties

        Dim Bn As Double

        Dim LabelW As String
        Dim TW As Double
        Dim sHW As String
        Dim sOut As String

        Call WINPARA_SetDefaultWallMaterial(MyW, Windex, LabelW, Bn, MC, MST, DS.ShapeType, P3.Timber, P3.RebarSteel)


        sHW = "   "

        ' Only the sheet pile branch passes UseKingPile; the first branch always passes False.
        If MyW.WallType < E_WallType.ConcreteDiaphragm Or MyW.WallType = E_WallType.HP_1 Then
            TW = PAR_GEN_WALL_TH(MyW, Bn, DS.ProjectInfo.UnitSystem, DS.ProjectInfo, sOut, sHW, False, DS.ShapeType, DS.Staging(Windex).MyWall, P3)

        ElseIf MyW.WallType = E_WallType.ConcreteDiaphragm Then

        ElseIf MyW.WallType = E_WallType.WoodSheets Then

        ElseIf MyW.WallType = E_WallType.Sheetpile Then
            TW = PAR_GEN_WALL_TH(MyW, Bn, DS.ProjectInfo.UnitSystem, DS.ProjectInfo, sOut, sHW, UseKingPile, DS.ShapeType, DS.Staging(Windex).MyWall, P3)

        End If
        ' Bn is scaled only after the material call has set it.
        Bn *= (DS.ProjectInfo.ConvFY) * (DS.ProjectInfo.ConvLD) ^ 2

        GetWallEI = Bn * (TW ^ 3) / 12.0#

    End Function
    ''' <summary>
    ''' The name is set only when the section is created, so an existing name is kept. The diameter
    ''' comes from Diaphragm(0).H, or from Secant_EmptyPile_Size·ConvLD rounded to RoundDX places
    ''' when the empty pile size differs. The area is πH²/4, so a 24 diameter gives about 452.4.
    ''' </summary>
    Public Sub SetSecondaryPileSection(ByRef W As Wall, ByRef MyI As ProjectInformation)
        'Sets up data for the secondary pile reinforcement
        If W.SecondaryPile Is Nothing Then
            W.SecondaryPile = New ConcreteSection(0)
            W.SecondaryPile.Name = "Secondary pile reinforcement"
        End If
        W.SecondaryPile.Type = ConcreteSectionType.Circular

        'SET THE SECTION PROPERTIES TO THE PILE DIAMETER
        W.SecondaryPile.H = W.Diaphragm(0).H
        If W.Secant_EmptyPile_Different Then
            W.SecondaryPile.H = Math.Round(W.Secant_EmptyPile_Size * MyI.ConvLD, MyI.RoundDX)
        End If

        'Area of concrete
        W.SecondaryPile.A = W.SecondaryPile.H ^ 2 * Math.PI / 4.0

    End Sub

End Module
