' Works out tieback prestress from soil and water loads, and adds ring-waler and cap-beam sections
' to the wizard's design section. The tieback routine takes a load from SVE and spreads it over
' the left-wall supports by tributary depth, adding a water term. It sizes each tieback type for
' its largest demand, writes a scaled prestress into each support's first active stage, and copies
' that to right-wall supports at the same elevation. The ring and cap routines reuse a matching
' section or append a new one, passing results back through ByRef arrays. The reverse routines
' swap surface and water levels between the two sides in both staging sets.
Option Explicit On

Imports VALRANO.ModMain
Imports VALRANO.MOD_WaleBeams
Imports VALRANO.MOD_Wales
Imports VALRANO.MOD_SoilCodes
Imports VALRANO.Mod_Math
Imports VALRANO.MOD_DeepCalculator
Imports VALRANO.MOD_ConcreteSections
Imports VALRANO.MODsoils

Partial Public Class FRM_Wizard
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Prestress is the factored tributary load rescaled by PR1 / ULT1; with a load of 150, ULT1 =
    ''' 1.5 and PR1 = 1, a support gets a prestress of 100.
    ''' </summary>
    Private Sub Wizard_GenerateTiebackProperties_Prestress(ByRef ULT1 As Double, ByRef PR1 As Double, ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef MyN As Integer, ByRef MyB As MOD_BoringClass.Boring, ByRef OptTiebackAreaB As Boolean, ByRef OptApplyPrestressB As Boolean, ByRef MyST As List(Of MOD_StageClass.Stage), ByRef P3 As MOD_3D_Project.Project3D_Deep)
        Dim i, j, k, L As Integer
        Dim NS As Integer
        Try
            Dim OV As Double
            Dim Av As Double = 2
            Dim Zc As Double

            NS = DS.Supports.Count - 1
            If NS < 0 Then Exit Sub

            Dim MyZTOP, MyZBOT As Double
            ' The wall-side ground points are the last left-surface point and the first
            ' right-surface point; MyZTOP is the lower of the two and MyZBOT the higher.
            MyZTOP = Math.Min(MyST(MyN).SurfaceL(MyST(MyN).SurfaceL.GetUpperBound(0)).Y, MyST(MyN).SurfaceR(0).Y)
            MyZBOT = Math.Max(MyST(MyN).SurfaceL(MyST(MyN).SurfaceL.GetUpperBound(0)).Y, MyST(MyN).SurfaceR(0).Y)
            ' Zc is the higher of the two water elevations, and every water head below is measured
            ' down from it.
            Zc = Math.Max(DS.Staging(0).S(MyN).Water.Z, DS.Staging(0).S(MyN).Water.Zexc)

            Dim WGD As Double
            ' WGD is how far Zc sits above MyZTOP, floored at zero; DWH turns that into a pressure
            ' for SVE.
            WGD = Math.Max(Zc - MyZTOP, 0)

            Dim GAM As Double
            GAM = DS.Staging(0).Water.g * DS.ProjectInfo.ConvG
            Dim DWH As Double = WGD * GAM

            OV = SVE(P3.Slabs, MyN, DS.Staging(0).MyWall.X, MyZTOP, Zc, DWH, DS.Staging(0).S(MyN), MyB, DS.Staging(0).MyWall, False, DS.ProjectInfo.UnitSystem, P3.Soils, DS, False, DS.UseCustomLineMode, SoilCodes(0), False, P3)
            Dim FOV1 As Double
            Dim PropOV1() As Integer
            Dim PA1() As Double
            Dim PR(), PS(), PALFA() As Double
            Dim PN() As Integer
            ' FOV1 is the SVE result times ULT1; the tributary sums below multiply it by a depth.
            FOV1 = OV * ULT1

            L = -1
            For i = 0 To NS
                ' Only left-wall supports (WallIndex 0) are gathered. The parallel arrays keep the
                ' source index, elevation, type, spacing and angle in radians for each one.
                If DS.Supports(i).WallIndex = 0 Then
                    L = L + 1
                    ReDim Preserve PropOV1(L)
                    ReDim Preserve PA1(L)
                    ReDim Preserve PR(L)
                    ReDim Preserve PN(L)
                    ReDim Preserve PS(L)
                    ReDim Preserve PALFA(L)
                    PropOV1(L) = i
                    PA1(L) = DS.Supports(i).Z
                    PN(L) = DS.Supports(i).Type
                    PS(L) = DS.Supports(i).S
                    PALFA(L) = Math.PI * DS.Supports(i).Angle / 180
                End If
            Next
            If L < 0 Then Exit Sub
            ' A sentinel entry at MyZTOP, with index and type -1, is appended so PA1(i + 1) exists
            ' for the lowest real support. PS and PALFA are not extended because only entries
            ' below L are read.
            L = L + 1
            ReDim Preserve PropOV1(L)
            ReDim Preserve PA1(L)
            ReDim Preserve PR(L)
            ReDim Preserve PN(L)


            ReDim PR(L)
            PropOV1(L) = -1
            PA1(L) = MyZTOP
            PN(L) = -1

            i = 0
            Dim ZH As Double
            Dim DZ As Double
            ' For the top support, ZH is the height from the support up to MyZBOT and DZ is half
            ' the gap to the next level. With MyZBOT = 10, PA1(0) = 8 and PA1(1) = 4, ZH = 2, DZ =
            ' 2 and the factor is 2 + 1 + 0.5 = 3.5.
            ZH = Math.Max(MyZBOT - PA1(i), 0)
            DZ = 0.5 * (PA1(i) - PA1(i + 1))
            PR(i) = (DZ + ZH * 0.5 + ZH * 0.25) * FOV1
            Dim ZLEFT, ZRIGHT As Double
            Dim WLEFT, WRIGHT As Double

            ' Water adds a trapezoid of heads between ZLEFT and ZRIGHT, both capped at Zc, scaled
            ' by Av. If both limits lie above the water they both clip to Zc, and the term is
            ' zero.
            ZLEFT = Math.Min(PA1(i) + ZH, Zc)
            ZRIGHT = Math.Min(PA1(i) - DZ, Zc)
            WLEFT = (Zc - ZLEFT) * GAM
            WRIGHT = (Zc - ZRIGHT) * GAM
            PR(i) += Av * (WLEFT + WRIGHT) * Math.Max(ZLEFT - ZRIGHT, 0) / 2
            ' Multiplying by spacing gives the load per support, and dividing by |cos(angle)|
            ' turns it into axial force; at 15° the factor is about 1.035.
            PR(i) *= PS(i)
            PR(i) *= 1 / Math.Abs(Math.Cos(PALFA(i)))

            ' With a single real support, L is 1 and there are no interior supports to process.
            If L <= 1 Then GoTo NEXTSTEP
            For i = 1 To L - 1
                ' Each interior support carries half the span above it and half the span below it.
                ZH = 0.5 * (PA1(i - 1) - PA1(i))
                DZ = 0.5 * (PA1(i) - PA1(i + 1))
                PR(i) = (DZ + ZH) * FOV1

                ZLEFT = Math.Min(PA1(i) + ZH, Zc)
                ZRIGHT = Math.Min(PA1(i) - DZ, Zc)
                WLEFT = (Zc - ZLEFT) * GAM
                WRIGHT = (Zc - ZRIGHT) * GAM
                PR(i) += Av * (WLEFT + WRIGHT) * Math.Max(ZLEFT - ZRIGHT, 0) / 2
                PR(i) *= PS(i)
                PR(i) *= 1 / Math.Abs(Math.Cos(PALFA(i)))
            Next
NEXTSTEP:
            Dim TRValue1() As Double
            Dim NM() As Integer
            Dim PRValue1() As Double
            ' The arrays are indexed by tieback type; NM stays -1 for any type that no tieback
            ' support uses.
            ReDim TRValue1(P3.Tiebacks.GetUpperBound(0))
            ReDim NM(P3.Tiebacks.GetUpperBound(0))
            ReDim PRValue1(P3.Tiebacks.GetUpperBound(0))
            For i = 0 To NM.GetUpperBound(0)
                NM(i) = -1
            Next
            For i = 0 To L - 1
                ' Type 0 supports are tiebacks. Supports that share a tieback type keep the
                ' largest demand among them.
                If PN(i) = 0 Then
                    j = DS.Supports(PropOV1(i)).Index
                    TRValue1(j) = Math.Max(PR(i), TRValue1(j))
                    NM(j) = 1
                End If
            Next
            Dim TB1 As Double

            Dim SF1 As Double
            SF1 = 10 / 9
            For i = 0 To NM.GetUpperBound(0)
                If NM(i) > 0 Then
                    ' Each used tieback type is sized for the absolute value of its governing
                    ' demand.
                    TB1 = Tieback_Amin(P3.Tiebacks(i), Math.Abs(TRValue1(i)), OptTiebackAreaB, DS.ProjectInfo, OptTiebackAreaB, OptTiebackAreaB, True, SF1, DS.SizeStandard, DS.MySupportSteelCodeULT)
                    P3.Tiebacks(i).Name = "Section-" & i
                    If OptTiebackAreaB = True Then
                        ' Only when OptTiebackAreaB is set are Fmax and Fall recomputed, using the
                        ' steel code's Rtb and the tieback's AllSTR, each rounded to two decimals.
                        P3.Tiebacks(i).Fmax = Math.Round(MOD_Tiebacks.TiebackFmax(P3.Tiebacks(i), DS.ProjectInfo, SteelCodes(P3.DesignSections(0).MySupportSteelCodeULT).Rtb), 2)
                        P3.Tiebacks(i).Fall = Math.Round(MOD_Tiebacks.TiebackFmax(P3.Tiebacks(i), DS.ProjectInfo, P3.Tiebacks(i).AllSTR), 2)
                    End If
                    PRValue1(i) = Math.Round(TRValue1(i) * PR1 / ULT1, 0)
                End If
            Next

            Dim NSL1 As Integer
            Dim tiebackIndex As Integer
            NSL1 = DS.GetNumberOfStages()
            ' The upper bound minus one skips the sentinel entry.
            For i = 0 To PropOV1.GetUpperBound(0) - 1
                If DS.Supports(PropOV1(i)).Type = 0 Then
                    tiebackIndex = DS.Supports(PropOV1(i)).Index
                    If NM(tiebackIndex) > 0 Then
                        ' Prestress goes into only the first stage in which the support is active;
                        ' later stages are left untouched.
                        For j = 0 To NSL1
                            If DS.Supports(PropOV1(i)).IsActive(j) Then
                                DS.Supports(PropOV1(i)).IsPrestressed(j) = OptApplyPrestressB
                                DS.Supports(PropOV1(i)).Prestress(j) = Math.Round(PR(i) * PR1 / ULT1, 0)
                                Exit For
                            End If
                        Next
                    End If
                End If
            Next

        Catch ex As Exception
            ' Any exception stops the left-wall calculation silently, and the right-wall copy
            ' below still runs.
            NS = -1
        End Try
        If DS.UseRightWall = False Then Exit Sub
        If MyProblemType = 6 Then Exit Sub
        Dim N1, N2 As Integer
        N1 = DS.Supports.Count - 1
        For i = 0 To N1
            ' A right-wall support takes the index and per-stage prestress of the left-wall
            ' tieback at exactly the same Z, and is marked prestressed wherever that value is
            ' nonzero.
            If DS.Supports(i).WallIndex = 1 And DS.Supports(i).WallIndexEnd = -1 Then
                N2 = DS.Supports.Count - 1
                For j = 0 To N2
                    If DS.Supports(j).WallIndex = 0 And DS.Supports(j).WallIndexEnd = -1 Then
                        If DS.Supports(j).Type = 0 And DS.Supports(j).Z = DS.Supports(i).Z Then
                            DS.Supports(i).Index = DS.Supports(j).Index
                            For k = 0 To DS.Supports(0).IsActive.GetUpperBound(0)
                                DS.Supports(i).Prestress(k) = DS.Supports(j).Prestress(k)
                                DS.Supports(i).IsPrestressed(k) = Not DS.Supports(j).Prestress(k) = 0
                            Next
                            Exit For
                        End If
                    End If
                Next
            End If
        Next

    End Sub

    ''' <summary>
    ''' Steel sections match on name among single, non-channel type-0 sections; concrete sections
    ''' match on height and thickness. If no type-1 ring support with RadiusType 0 already uses the
    ''' match, a new section and a new support are appended. The support index comes back in
    ''' iWalerSupport.
    ''' </summary>
    Private Sub Wizard_GenerateRingWalerSection(ByRef FRM As FRM_Wizard, ByRef W As List(Of MOD_WaleBeams.WaleSupport), ByRef SEC As MOD_Wales.WaleSection(), ByRef iWalerSupport As Integer, ByRef DS As MOD_DesignSectionClass.DesignSection)
        Dim w1 As Integer = W.Count - 1
        Dim Wi As Integer = -1
        Dim AWC As Boolean
        AWC = False
        Dim Wi2 As Integer = -1
        Dim i As Integer
        If FRM.RB_CircWaler_Steel.Checked = True Then
            For i = 0 To SEC.GetUpperBound(0)
                If SEC(i).Type = 0 And SEC(i).IsChannel = False And SEC(i).UseMultipleBeams = False Then
                    If FRM.CBX_RING_SteelSection.Text = SEC(i).BM.Section Then
                        Wi = i
                        Exit For
                    End If
                End If
            Next
        Else
            Dim RBH As Double
            Dim RBT As Double

            ' The text boxes convert implicitly to Double, so a non-numeric entry throws.
            RBH = FRM.TXT_RING_H.Text
            RBT = FRM.TXT_RING_Thick.Text
            For i = 0 To SEC.GetUpperBound(0)
                If SEC(i).Type = 1 Then
                    ' A section without SL gets an empty concrete section so the comparison below
                    ' has something to read.
                    If SEC(i).SL Is Nothing Then
                        SEC(i).SL = New MOD_ConcreteSections.ConcreteSection(0)
                    End If
                    ' Bf holds the ring height and H the thickness, matching how a new section is
                    ' filled below.
                    If RBH = SEC(i).SL.Bf And RBT = SEC(i).SL.H Then
                        Wi = i
                        Exit For
                    End If
                End If
            Next

        End If
        AWC = False
        Wi2 = -1
        If Wi >= 0 Then
            For i = 0 To W.Count - 1
                If W(i).Type = 1 Then
                    If W(i).RadiusType = 0 Then
                        If W(i).SectionIndex = Wi Then
                            Wi2 = i
                            AWC = True
                            GoTo WF1
                        End If
                    End If
                End If
            Next
        End If

WF1:    If AWC = False Then
                Wi = SEC.GetUpperBound(0)
                Wi = Wi + 1
                Dim MyRNG As String = " "
                ' ReDim Preserve replaces the caller's array through ByRef, so the caller sees the
                ' added section.
                ReDim Preserve SEC(Wi)
                SEC(Wi).SL = New MOD_ConcreteSections.ConcreteSection(0)
                If FRM.RB_CircWaler_Steel.Checked = True Then
                    SEC(Wi).Type = 0
                    MyRNG = CBX_RING_SteelSection.Text
                    GetSteelBeamFromDataBaseNew(MyRNG, SEC(Wi).BM, ReadMetricSteelMemberDatabase, DS.ProjectInfo.UnitSystem, True)
                    SEC(Wi).Name = MyRNG
                Else
                    SEC(Wi).Type = 1
                    SEC(Wi).SL.H = FRM.TXT_RING_Thick.Text
                    SEC(Wi).SL.Bf = FRM.TXT_RING_H.Text
                    SEC(Wi).SL.Tw = SEC(Wi).SL.Bf
                    ' The concrete ring is treated as a solid rectangle: web width equals Bf and
                    ' area is H × Bf.
                    SEC(Wi).SL.A = SEC(Wi).SL.H * SEC(Wi).SL.Bf
                    SEC(Wi).Name = "RE" & FRM.TXT_RING_H.Text & "x" & FRM.TXT_RING_Thick.Text
                    ' Default reinforcement is six bars top and bottom. Cover is 2 and bar spacing
                    ' 8 in UnitConvert(0) units, rescaled by the Dx ratio to the project's unit
                    ' system.
                    SEC(Wi).SL.RStop(0).N = 6
                    SEC(Wi).SL.RStop(0).R = MOD_Concrete.Rebars(6)
                    SEC(Wi).SL.RStop(0).C = 2 * MOD_UnitConversions.UnitConvert(0).Dx / MOD_UnitConversions.UnitConvert(Project3D.GeneralInfo.UnitSystem - 1).Dx
                    SEC(Wi).SL.RSbot(0).N = 6
                    SEC(Wi).SL.RSbot(0).R = MOD_Concrete.Rebars(6)
                    SEC(Wi).SL.RSbot(0).C = SEC(Wi).SL.RStop(0).C
                    SEC(Wi).SL.Rv = MOD_Concrete.Rebars(1)
                    SEC(Wi).SL.Sh = 8 * MOD_UnitConversions.UnitConvert(0).Dx / MOD_UnitConversions.UnitConvert(Project3D.GeneralInfo.UnitSystem - 1).Dx
                    SEC(Wi).SL.Sv = SEC(Wi).SL.Sh

                End If
                w1 = W.Count
                W.Add(New WaleSupport)
                ' The new support copies the last existing support before its ring fields are set,
                ' so W must not be empty.
                W(w1 - 1).Copy(W(w1))
                W(w1).Type = 1
                W(w1).RadiusType = 0
                W(w1).Name = "Ring " & SEC(Wi).Name
                W(w1).SectionIndex = Wi
                Wi2 = w1
            End If
            iWalerSupport = Wi2

    End Sub


    ''' <summary>
    ''' The cap width comes from TXT_CAP_B. A type-4 wall whose width matches to three decimals is
    ''' reused; otherwise W(0) is cloned and reshaped into one. A wall element covering TXT_CAP_H
    ''' below the wall top is then added, and the top drops to its base.
    ''' </summary>
    Private Sub Wizard_GenerateRingCapBeam(ByRef FRM As FRM_Wizard, ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef W As MOD_Walls.Wall())
        Dim Wi As Integer
        Wi = -1
        Dim w1 As Integer
        Dim i As Integer
        Dim w2 As Double
        w2 = TXT_CAP_B.Text
        For w1 = 0 To W.GetUpperBound(0)
            If W(w1).WallType = 4 Then
                If Math.Round(W(w1).W, 3) = Math.Round(w2, 3) Then
                    Wi = w1
                    GoTo WF1
                End If
            End If
        Next
        w1 = W.GetUpperBound(0)
        w1 = w1 + 1
        ReDim Preserve W(w1)
        Call CopyWallSection(W(0), W(w1), False, False, False)
        W(w1).Name = "CAP BEAM"
        W(w1).WallType = 4
        W(w1).WallTypeClassIndex = 20
        W(w1).W = w2
        ' Diaphragm height is the width divided by ConvDX. Area and Ixx = Bf·H³/12 are recomputed
        ' from it, and at least one top and one bottom bar are enforced.
        W(w1).Diaphragm(0).H = w2 / Project3D.GeneralInfo.ConvDX
        W(w1).Diaphragm(0).A = W(w1).Diaphragm(0).Bf * W(w1).Diaphragm(0).H
        W(w1).Diaphragm(0).Ixx = 1 / 12 * W(w1).Diaphragm(0).Bf * W(w1).Diaphragm(0).H ^ 3
        W(w1).Diaphragm(0).RStop(0).N = Math.Max(W(w1).Diaphragm(0).RStop(0).N, 1)
        W(w1).Diaphragm(0).RSbot(0).N = Math.Max(W(w1).Diaphragm(0).RSbot(0).N, 1)
        PassMultipleDiaphragmProperties(W(w1))
        Wi = w1
WF1:    Dim ZNQ As Double
        ' ZNQ is the underside of the cap: the current wall top minus the entered cap height.
        ZNQ = DS.Staging(0).MyWall.Top - TXT_CAP_H.Text
        Call MOD_WallElements.AddNewWallElement(DS, 0, 1, 0, DS.Staging(0).MyWall.Top, ZNQ)
        w1 = DS.WallElements.Count - 1
        For i = 0 To DS.GetNumberOfStages()
            DS.WallElements(w1).WallProperty(i) = Wi
            ' The top is lowered to ZNQ, so each further call stacks another cap element below the
            ' last.
            DS.Staging(0).MyWall.Top = ZNQ
        Next

    End Sub


    ''' <summary>
    ''' Both staging sets are processed for every stage, then their water levels are swapped.
    ''' </summary>
    Private Sub Wizard_ReverseExcavationSides(ByRef DS As MOD_DesignSectionClass.DesignSection)
        Dim i, N1 As Integer
        N1 = DS.GetNumberOfStages
        For i = 0 To N1
            Wizard_ReverseStageSurfaceELs(DS.Staging(0).S(i))
            Wizard_ReverseStageSurfaceELs(DS.Staging(1).S(i))
        Next
        Wizard_ReverseWaterLevels(DS.Staging(0).S)
        Wizard_ReverseWaterLevels(DS.Staging(1).S)
    End Sub
    ''' <summary>
    ''' Only the first point on each side is read, and each side becomes flat at the other's
    ''' elevation. With left at 10 and right at 5, every left point becomes 5 and every right point
    ''' 10.
    ''' </summary>
    Private Sub Wizard_ReverseStageSurfaceELs(ByRef S As MOD_StageClass.Stage)
        Dim Z1, Z2 As Double
        Dim i As Integer
        Z1 = S.SurfaceL(0).Y
        Z2 = S.SurfaceR(0).Y
        For i = 0 To S.SurfaceL.GetUpperBound(0)
            S.SurfaceL(i).Y = Z2
        Next
        For i = 0 To S.SurfaceR.GetUpperBound(0)
            S.SurfaceR(i).Y = Z1
        Next
    End Sub
    ''' <summary>
    ''' Each stage's Water.Z and Water.Zexc are exchanged and its water type is set to 2.
    ''' </summary>
    Private Sub Wizard_ReverseWaterLevels(ByRef ST As List(Of MOD_StageClass.Stage))
        Dim i As Integer
        For i = 0 To ST.Count - 1
            Call SwapValues(ST(i).Water.Z, ST(i).Water.Zexc)
            ST(i).Water.Type = 2
        Next
    End Sub

End Class
