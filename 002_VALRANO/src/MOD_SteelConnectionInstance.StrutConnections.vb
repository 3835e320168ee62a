' Builds and updates the steel connection records where a strut meets a wale in plan. The start
' and end entry points find or create a SteelConnectionInstance in the shared list by strut and
' wale tags, and hand off to the geometry routine. That routine derives the horizontal skew
' between the strut and the wale normal, and picks stiffener positions along the wale from the
' connection beam's shape. It then sizes stiffener thickness, refreshes or regenerates welds, sets
' plan weld paths and reconciles the stiffener list as top/bottom pairs. SetStiffeners repeats the
' stiffener placement using thickness, weld and height given by the caller, and reads the skew
' stored by the geometry routine.
Option Explicit On
Option Strict On
Option Infer On

Imports ValraNo.MOD_Draw2DPlan

Imports VALRANO.MOD_Wales3D
Imports VALRANO.modPointCalculations
Imports VALRANO.MOD_SteelConnectionData
Imports VALRANO.MOD_SteelBeams
Imports VALRANO.MODprojectInfo
Imports VALRANO.MODUnits, System.Math, ValraNo.MOD_SteelConnectionInstance.SteelConnectionGenerator

Imports VALRANO.MOD_PileSelect
Imports VALRANO.MOD_3D_Project
Imports VALRANO.Mod_Math
Imports VALRANO.MOD_Struts3D
Imports VALRANO.MOD_ConcreteWall
Imports VALRANO.MOD_LinkedFiles
Imports TopoMarkMapProjections
Imports System
Imports MOD_Linking

Partial Module MOD_SteelConnectionInstance
    Partial Public Class SteelConnectionGenerator
        ''' <summary>
        ''' Connects a strut to its first wale (WL1_Index). A matching instance from CL is reused
        ''' and updated in place, while a new one is appended only after the geometry call. The
        ''' early exit below therefore leaves CL unchanged for a new pair, though a reused instance
        ''' already has its tags written.
        ''' </summary>
        Public Shared Sub SetStartStrutConnection(ByRef CL As List(Of SteelConnectionInstance), ByRef WLS As List(Of WaleSegment), ByRef S As Strut3DD, ByRef WP As List(Of WallPerimeter), ByRef MyI As ProjectInformation, ByRef NN As NODE(), ByRef NV As NODE_VAR(), ByVal OptRegenWelds As Boolean, ByRef P3 As Project3D_Deep)
            Dim Tag = WLS(S.WL1_Index).Tag
            Dim v As SteelConnectionInstance = SteelConnectionInstance.ReturnMatch(CL, S.Tag, Tag)
            Dim bNew As Boolean
            If v Is Nothing Then
                bNew = True
                v = New SteelConnectionInstance(P3.GeneralInfo)

            End If
            v.STRUT_TAG = S.Tag
            v.WALER_TAG = Tag

            Dim W = WLS(S.WL1_Index)
            ' Only when the wale uses a section from P3.WaleSections (WalerSectionType 0) and that
            ' section's Type is 1 is the connection skipped; any other waler section type always
            ' proceeds.
            If W.WalerSectionType = 0 Then
                If P3.WaleSections(W.WL_Index).Type = 1 Then
                    Exit Sub
                End If

            End If

            ' Z is copied from the wale here, before geometry; the end-side routine writes it
            ' afterwards instead.
            v.Z = W.Z
            ' IsStart True makes the geometry use the strut's start node as the connecting end;
            ' OptResetWelds is passed True.
            SetFromWalerAndStrut(v, W, S, WP, NN, NV, True, True, WLS, MyI, OptRegenWelds, P3)
            If bNew Then CL.Add(v)
        End Sub
        ''' <summary>
        ''' Mirrors SetStartStrutConnection for the second wale, but does anything only for struts
        ''' with GENERALTYPE 0 that use a second wale (UseWaleN2). Here tags and Z are written after
        ''' the geometry call rather than before.
        ''' </summary>
        Public Shared Sub SetEndStrutConnection(ByRef CL As List(Of SteelConnectionInstance), ByRef WLS As List(Of WaleSegment), ByRef S As Strut3DD, ByRef WP As List(Of WallPerimeter), ByRef MyI As ProjectInformation, ByRef NN As NODE(), ByRef NV As NODE_VAR(), ByVal OptRegenWelds As Boolean, ByRef P3 As Project3D_Deep)
            If S.GENERALTYPE = 0 Then
                If S.UseWaleN2 Then
                    Dim Tag = WLS(S.WL2_Index).Tag
                    Dim bNew As Boolean
                    Dim v As SteelConnectionInstance = SteelConnectionInstance.ReturnMatch(CL, S.Tag, Tag)
                    If v Is Nothing Then
                        bNew = True
                        v = New SteelConnectionInstance(P3.GeneralInfo)

                    End If
                    Dim W = WLS(S.WL2_Index)
                    If W.WalerSectionType = 0 Then
                        If P3.WaleSections(W.WL_Index).Type = 1 Then
                            Exit Sub
                        End If

                    End If

                    ' IsStart False selects the strut's end node for the skew angle and the
                    ' bearing plate offset.
                    SetFromWalerAndStrut(v, W, S, WP, NN, NV, False, True, WLS, MyI, OptRegenWelds, P3)
                    v.STRUT_TAG = S.Tag
                    v.WALER_TAG = Tag
                    v.Z = W.Z
                    If bNew Then CL.Add(v)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Overload that refreshes an existing instance from its stored WALER_TAG: the wale is
        ''' found by tag and the side is inferred. IsStart stays True unless the strut is
        ''' GENERALTYPE 0, uses a second wale, and that second wale's tag equals the stored one.
        ''' </summary>
        Public Shared Sub SetFromWalerAndStrut(ByRef v As SteelConnectionInstance, ByRef S3 As Strut3DD, ByVal OptRegenWelds As Boolean, ByRef P3 As Project3D_Deep)
            Dim W As WaleSegment = WaleSegment.ReturnFromTag(P3.WaleSegments, v.WALER_TAG)
            Dim IsStart As Boolean = True
            If S3.GENERALTYPE = 0 Then
                If S3.UseWaleN2 Then
                    If P3.WaleSegments(S3.WL2_Index).Tag = v.WALER_TAG Then
                        IsStart = False
                    End If
                End If

            End If

            ' The weld reset flag is False here, and project info comes from Project3D.GeneralInfo
            ' rather than from a caller argument.
            SetFromWalerAndStrut(v, W, S3, P3.WallPerimeters, P3.NODES, P3.NODES_VAR, IsStart, False, P3.WaleSegments, Project3D.GeneralInfo, OptRegenWelds, P3)
        End Sub
        ''' <summary>
        ''' Core geometry routine. Stiffeners are kept in v.Stiffeners as consecutive pairs: the _T
        ''' member at an even index and the _B member (LocationType 1) at the next odd index. The
        ''' trimming and update logic at the end relies on that layout.
        ''' </summary>
        Public Shared Sub SetFromWalerAndStrut(ByRef v As SteelConnectionInstance, ByRef W As WaleSegment, ByRef S3 As Strut3DD, ByRef WP As List(Of WallPerimeter), ByRef NN As NODE(), ByRef NV As NODE_VAR(), ByRef IsStart As Boolean, ByVal OptResetWelds As Boolean, ByRef WLS As List(Of WaleSegment), ByRef MyI As ProjectInformation, ByVal OptRegenWelds As Boolean, ByRef P3 As Project3D_Deep)
            Dim StartEnd1 As List(Of NODE) = New List(Of NODE)
            StartEnd1 = W.GetStartEndNodes(NN, NV, Wp)
            ' A name is only assigned when empty, so an existing name is kept on later calls.
            If v.NAME = "" Then v.NAME = "WALE: " & W.Name & "-STRUT: " & S3.Name


            ' Dis is the distance along the wale from its start node to the strut's connecting
            ' end; every stiffener offset is placed symmetrically about it.
            Dim Dis = S3.DistanceFromStartWaleNode(W, IsStart, NN, NV, WP)

            Dim StartEnd2 As New List(Of NODE)

            Dim AngleW, AngleS, Alpha, AngleVB As Double

            StartEnd2 = S3.GetStartEndNodes(0, NN, MOD_3D_Project.Project3D.GeneralInfo, WLs, False, P3, False, False)

            ' Wale direction in plan; AngleS, a quarter turn further, is the wale normal.
            AngleW = Mod_Math.FindAnglefromX(StartEnd1(0), StartEnd1(1))

            AngleS = AngleW + PI / 2
            ' The strut direction is taken pointing toward the connecting end: from node 1 to node
            ' 0 at the start, from 0 to 1 at the end. This makes it comparable with the wale
            ' normal on either side.
            If IsStart Then
                AngleVB = Mod_Math.FindAnglefromX(StartEnd2(1), StartEnd2(0))
            Else
                AngleVB = Mod_Math.FindAnglefromX(StartEnd2(0), StartEnd2(1))
            End If
            ' Alpha is the strut's skew from the wale normal. For example, AngleW = 0 gives AngleS
            ' = 90°, and a strut direction of 100° gives Alpha = -(90° − 100°) = 10°, so AngHOR =
            ' 10.
            Alpha = -(AngleS - AngleVB)
            v.AngHOR = Alpha * 180 / PI
            ' Degrees outside ±180 are folded back asymmetrically: -200 becomes 160 by adding 360,
            ' while 200 becomes 20 because 180 is subtracted on that side.
            If v.AngHOR < -180 Then
                v.AngHOR = 360 + v.AngHOR
            ElseIf v.AngHOR > 180 Then
                v.AngHOR = v.AngHOR - 180
            End If
            Dim WalePlanWidth = W.Return_MyPlanWidth(P3.WaleSections, P3.HydraulicWalers, W.WL_Index, P3)

            Dim WaleSection As SteelBeam = W.Return_SteelBeam(P3.WaleSections, P3.HydraulicWalers, W.WL_Index)
            ' WSH is the clear web height between flanges and becomes each new stiffener's Width.
            ' WaleCent is the flange outstand on one side of the web and becomes their Height.
            Dim WSH = WaleSection.D - 2 * WaleSection.tf
            Dim WSfT = WaleSection.tf

            Dim WaleCent = 0.5 * (WaleSection.bf - WaleSection.tw)

            Dim WSth = WaleSection.tf
            Dim WSZ = W.Z
            ' ZF sits WaleCent above the wale Z and ZW sits half a web thickness below it, both
            ' scaled by ConvDX.
            Dim ZF As Double = WSZ + (WaleCent * MyI.ConvDX)
            Dim ZW As Double = WSZ - (WaleSection.tw / 2 * MyI.ConvDX)

            Dim HWld = v.StiffenerWeld
            ' T5 starts at the wale flange thickness and is raised below to the thickness of the
            ' connection beam part that governs.
            Dim T5 As Double = WSth


            Dim stiffenerOffsets As New List(Of Double)

            ' Used only by the connector depth check under ConnectionBeamType 1.
            Dim StrutPlanWidth As Double = S3.PlanWidth(P3) * MyI.ConvLD

            Dim BP As SteelBeam = Nothing


            Dim HW2b As Double
            Dim HH As Double
            Dim HW2a As Double
            Dim HW2c As Double
            ' IsW14 marks connection beams whose Type is neither 1 nor 2; for those, welds on side
            ' 0 are dropped further down.
            Dim IsW14 As Boolean

            ' ConnectionBeamType must be 0 to 3, or BP stays Nothing when its Type is read. Strut
            ' section type 1 adds no positions, so stiffenerOffsets stays empty and every existing stiffener is
            ' removed below.
            Select Case S3.StrutSectionType

                Case 0
                    Select Case v.ConnectionBeamType
                        Case 0
                            ' Type 0 uses the strut's own section, so its IsFlat flag is left as
                            ' stored.
                            BP = P3.Struts(S3.SP_Index).BM
                        Case 1
                            ' The connector depth is raised to at least the strut plan width plus
                            ' ten times the connector weld, rounded to one fewer decimal than
                            ' RoundDX; a deeper connector is left alone.
                            If v.ConnectorBeam.D <= StrutPlanWidth + v.ConnectorWeld * 10 Then
                                v.ConnectorBeam.D = Math.Round(StrutPlanWidth + v.ConnectorWeld * 10, MyI.RoundDX - 1)
                            End If
                            BP = v.ConnectorBeam
                            ' Connector beams are always treated as flat, which selects the flat
                            ' branches of the Type 2 and other cases.
                            BP.IsFlat = True

                        Case 2, 3

                            BP = v.ConnectorBeam
                            BP.IsFlat = True


                    End Select

                    ' Each case adds positions symmetric about Dis. The half spacing is divided by
                    ' |cos Alpha| so the footprint on the wale widens when the strut is skewed,
                    ' then rounded to RoundDX decimals and scaled by ConvDX.
                    Select Case BP.Type
                        Case 1
                            ' Example with ConvDX 1: D = 12 and Alpha = 0 give 0.9 × 6 = 5.4, so
                            ' stiffeners go at Dis − 5.4 and Dis + 5.4; at Alpha = 60° the cosine
                            ' of 0.5 doubles this to 10.8.
                            HW2a = Math.Round(0.9 * BP.D / 2 / Math.Abs(Math.Cos(Alpha)), MyI.RoundDX) * MyI.ConvDX
                            stiffenerOffsets.Add(Dis - HW2a)
                            stiffenerOffsets.Add(Dis + HW2a)
                            T5 = Math.Max(T5, BP.tP)
                        Case 2

                            ' Non-flat Type 2 is spaced by flange width less plate thickness, flat
                            ' Type 2 by depth less plate thickness; both raise T5 to tP.
                            If BP.IsFlat = False Then
                                'the plate is flat and lays on the steel wale
                                HW2b = Math.Round((BP.bf - BP.tP) / 2 / Math.Abs(Math.Cos(Alpha)), MyI.RoundDX) * MyI.ConvDX

                                stiffenerOffsets.Add(Dis - HW2b)
                                stiffenerOffsets.Add(Dis + HW2b)
                                T5 = Math.Max(T5, BP.tP)
                            Else
                                'the plate is flat and lays on the steel strut
                                'NOTE the web is perpendicular to the strut section here
                                Dim HWW As Double = Math.Round((BP.D - BP.tP) / 2 / Math.Abs(Math.Cos(Alpha)), MyI.RoundDX) * MyI.ConvDX

                                stiffenerOffsets.Add(Dis - HWW)
                                stiffenerOffsets.Add(Dis + HWW)
                                T5 = Math.Max(T5, BP.tP)
                            End If
                        Case Else
                            IsW14 = True

                            ' Flat sections get a pair spaced by depth less flange thickness and
                            ' raise T5 to tf. Non-flat ones get a single stiffener exactly at Dis
                            ' and raise T5 to the web thickness.
                            If BP.IsFlat Then
                                'the plate is flat and lays on the steel wale
                                Dim HWW As Double = Math.Round((BP.D - BP.tf) / 2 / Math.Abs(Math.Cos(Alpha)), MyI.RoundDX) * MyI.ConvDX

                                stiffenerOffsets.Add(Dis - HWW)
                                stiffenerOffsets.Add(Dis + HWW)
                                T5 = Math.Max(T5, BP.tf)

                            Else
                                T5 = Math.Max(T5, BP.tw)

                                stiffenerOffsets.Add(Dis)
                            End If
                    End Select
                Case 1

            End Select

            T5 *= 0.75 'this gives us a little smaller stiffener thickness, just saves space, and steel.
            Dim Step1 As Double

            ' T5 is rounded up to the next step: one eighth in UnitSystem 1, otherwise 0.0025
            ' scaled by ConvDX. A step is always added, so an exact multiple also goes up. For
            ' example, 0.4 becomes 0.3 after the 0.75 factor; Int(0.3 / 0.125) = 2 gives 0.375,
            ' while 0.5 becomes 0.375 and then 0.5.
            If MyI.UnitSystem = 1 Then
                Step1 = 0.125
                T5 = Int(T5 / Step1) * Step1 + Step1
            Else
                Step1 = 0.0025 * MyI.ConvDX
                T5 = Int(T5 / Step1) * Step1 + Step1
            End If


            ' For IsW14 connections every weld on side 0 is removed. The loop runs backward so
            ' that RemoveAt does not shift entries not yet checked.
            If IsW14 Then
                If v.IncludesWeldOnSide(0) Then
                    For ii As Integer = v.StrutWelds.Count - 1 To 0 Step -1
                        If v.StrutWelds(ii).SideIndex = 0 Then
                            v.StrutWelds.RemoveAt(ii)
                        End If
                    Next


                End If


            End If

            ' Either SetRecommendedWelds is applied, or each existing weld is passed through
            ' AdjustWeldLength; both use the same skew Alpha.
            If OptRegenWelds Then
                SetRecommendedWelds(v, S3, Alpha, P3)
            Else
                For Each ww In v.StrutWelds
                    AdjustWeldLength(S3, ww, Alpha, v, P3)
                Next

            End If

            'header above gets welds, from plate to wale

            Dim S1 As New NODE

            ' S1 keeps the strut's start node before any plate offset; SetWeldDrawingPathsPlan
            ' receives both the shifted node and this original one.
            If IsStart Then
                S1 = StartEnd2(0)

                ' A plate tag longer than two characters triggers a lookup. If a bearing plate is
                ' found, the strut end is moved by its thickness t1 in direction AngleW − 90°,
                ' perpendicular to the wale.
                If S3.AttachedStartPlateTag.Length > 2 Then
                    Dim BP0 As BearingPlate = BearingPlate.ReturnPlateBasedOnTag(P3.BearingPlates, S3.AttachedStartPlateTag)
                    If BP0 IsNot Nothing Then
                        Dim HH2 As Double = BP0.t1 * Project3D.GeneralInfo.ConvDX

                        StartEnd2(0) = OffSetNodeObj(StartEnd2(0), HH2, AngleW - PI / 2, 0)
                    End If

                End If

                SetWeldDrawingPathsPlan(v, S3, Alpha, IsStart, MyI, AngleW, StartEnd2(0), W, S1, P3)
            Else
                ' The end side uses node 1 and the end plate tag, with the same AngleW − 90° shift
                ' direction.
                Dim S2 As NODE = StartEnd2(1)
                If S3.AttachedEndPlateTag.Length > 2 Then
                    Dim BP0 As BearingPlate = BearingPlate.ReturnPlateBasedOnTag(P3.BearingPlates, S3.AttachedEndPlateTag)
                    If BP0 IsNot Nothing Then
                        Dim HH2 As Double = BP0.t1 * Project3D.GeneralInfo.ConvDX
                        StartEnd2(1) = OffSetNodeObj(StartEnd2(1), HH2, AngleW - PI / 2, 0)
                    End If
                End If

                SetWeldDrawingPathsPlan(v, S3, Alpha, IsStart, MyI, AngleW, StartEnd2(1), W, S2, P3)

            End If

            ' Reconciles stored pairs with the positions found. StiffenerNumber2 is the last
            ' existing pair index, HW4 the last needed pair index, and NeededStiffenersCount the
            ' last list index to keep.
            Dim StiffenerNumber2 As Integer = CInt(v.Stiffeners.Count / 2 - 1)
            Dim HW4 As Integer = stiffenerOffsets.Count - 1
            Dim NeededStiffenersCount As Integer = (stiffenerOffsets.Count * 2) - 1
            Dim SI2 As Integer

            ' Surplus is trimmed from the tail only. For example, 6 stored stiffeners (3 pairs)
            ' and 2 offsets give StiffenerNumber2 2 > HW4 1, so RemoveRange(4, 5 − 3) leaves 4.
            ' Missing pairs are appended by the loop instead.
            If StiffenerNumber2 > HW4 Then
                StiffenerNumber2 = v.Stiffeners.Count - 1
                v.Stiffeners.RemoveRange(NeededStiffenersCount + 1, StiffenerNumber2 - NeededStiffenersCount)
            End If
            ' Recounted after trimming so the loop knows which pair indexes already exist.
            StiffenerNumber2 = v.Stiffeners.Count \ 2 - 1

            Dim HA As Double = AngleS - PI / 2
            Dim ZFT As Double = WSfT * MyI.ConvDX
            ' The two ends of each stiffener are projected at stiffenerOffsets(i) along the wale, offset by tf
            ' and D − tf. Both pair members get the same nodes at Z = ZF and differ only by
            ' LocationType.
            Dim ZFB As Double = (WaleSection.D - WSfT) * MyI.ConvDX
            ' Pairs with i up to StiffenerNumber2 are updated in place at indexes 2i and 2i+1;
            ' higher i append new pairs, which keeps the even/odd layout.
            For i As Integer = 0 To HW4
                Dim pt1 = ProjectionNode(StartEnd1(0), StartEnd1(1), stiffenerOffsets(i), ZFT)

                pt1.Z = ZF

                Dim pt2 = ProjectionNode(StartEnd1(0), StartEnd1(1), stiffenerOffsets(i), ZFB)
                pt2.Z = ZF
                Dim pt3 = pt1
                Dim pt4 = pt2
                pt3.Z = ZW
                pt4.Z = ZW

                If i > StiffenerNumber2 Then
                    ' New stiffeners take the derived T5, the connection's StiffenerWeld, the
                    ' clear web height as Width and the flange outstand as Height.
                    Dim H As New SteelStiffener With {.T = T5, .Weld = HWld, .Width = WSH, .Height = WaleCent}

                    ' + binds tighter than &, so i = 0 yields PL1_T, and PL1_B for its partner.
                    H.Name = "PL" & i + 1 & "_T"
                    H.N1.X = pt1.X
                    H.N1.Y = pt1.Y
                    H.N1.Z = pt1.Z
                    H.N2.X = pt2.X
                    H.N2.Y = pt2.Y
                    H.N2.Z = pt2.Z


                    Dim H2 As New SteelStiffener With {.T = T5, .Weld = HWld, .Width = WSH, .Height = WaleCent}

                    H2.Name = "PL" & i + 1 & "_B"
                    H2.N1.X = pt1.X
                    H2.N1.Y = pt1.Y
                    H2.N1.Z = pt1.Z
                    H2.N2.X = pt2.X
                    H2.N2.Y = pt2.Y
                    H2.N2.Z = pt2.Z
                    H2.LocationType = 1
                    ' SetPath is called only after both end nodes are written.
                    H.SetPath(MyI)
                    H2.SetPath(MyI)

                    v.Stiffeners.Add(H)
                    v.Stiffeners.Add(H2)

                Else
                    SI2 = i * 2
                    ' Existing pairs only get new end nodes, plus LocationType on the second
                    ' member. Their T, Weld, Width and Height stay as stored, unlike in
                    ' SetStiffeners.
                    Dim H As SteelStiffener = v.Stiffeners(SI2)
                    H.N1.X = pt1.X
                    H.N1.Y = pt1.Y
                    H.N1.Z = pt1.Z
                    H.N2.X = pt2.X
                    H.N2.Y = pt2.Y
                    H.N2.Z = pt2.Z


                    Dim H2 As SteelStiffener = v.Stiffeners(SI2 + 1)
                    H2.LocationType = 1
                    H2.N1.X = pt1.X
                    H2.N1.Y = pt1.Y
                    H2.N1.Z = pt1.Z
                    H2.N2.X = pt2.X
                    H2.N2.Y = pt2.Y
                    H2.N2.Z = pt2.Z

                    H.SetPath(MyI)
                    H2.SetPath(MyI)
                End If
            Next
        End Sub


        ''' <summary>
        ''' Repositions stiffeners using thickness, weld size and height supplied by the caller. The
        ''' skew comes from the stored AngHOR, so SetFromWalerAndStrut must have set it first.
        ''' tStiff is ByRef and may come back raised to the connection beam's tP or tw. No weld or
        ''' path work is done, and existing pairs are fully overwritten, sizes included.
        ''' </summary>
        Public Shared Sub SetStiffeners(ByRef v As SteelConnectionInstance, ByRef W As WaleSegment, ByRef S3 As Strut3DD, ByRef WP As List(Of WallPerimeter), ByRef NN As NODE(), ByRef NV As NODE_VAR(), ByRef IsStart As Boolean, ByRef WLS As List(Of WaleSegment), ByRef MyI As ProjectInformation, ByRef tStiff As Double, ByRef tWeld As Double, ByRef Hstiff As Double, ByRef P3 As Project3D_Deep)
            Dim stiffenerOffsets As New List(Of Double)
            Dim AngleVB As Double
            ' AngHOR is stored in degrees and passes through RAD before its cosine is used as the
            ' skew.
            AngleVB = RAD(v.AngHOR)

            Dim StartEnd1 As List(Of NODE) = New List(Of NODE)
            StartEnd1 = W.GetStartEndNodes(NN, NV, Wp)
            If v.NAME = "" Then v.NAME = "WALE: " & W.Name & "-STRUT: " & S3.Name


            Dim Dis = S3.DistanceFromStartWaleNode(W, IsStart, NN, NV, WP)

            Dim WaleSection As SteelBeam = W.Return_SteelBeam(P3.WaleSections, P3.HydraulicWalers, W.WL_Index)

            Dim StartEnd2 As New List(Of NODE)

            Dim AngleW, AngleS, AngleStrut As Double

            StartEnd2 = S3.GetStartEndNodes(0, NN, MOD_3D_Project.Project3D.GeneralInfo, WLs, False, P3, False, False)

            AngleW = Mod_Math.FindAnglefromX(StartEnd1(0), StartEnd1(1))

            AngleS = AngleW + PI / 2
            Dim WSH = WaleSection.D - 2 * WaleSection.tf


            If IsStart Then
                AngleStrut = Mod_Math.FindAnglefromX(StartEnd2(1), StartEnd2(0))
            Else
                AngleStrut = Mod_Math.FindAnglefromX(StartEnd2(0), StartEnd2(1))
            End If


            Dim WSZ = W.Z
            ' Here ZF lifts the stiffener by the caller's Hstiff instead of by the flange
            ' outstand.
            Dim ZF As Double = WSZ + ((Hstiff) * MyI.ConvDX)
            Dim ZW As Double = WSZ - (WaleSection.tw / 2 * MyI.ConvDX)

            Select Case S3.StrutSectionType

                Case 0
                    Dim ConnectionBeam As SteelBeam
                    ' Any ConnectionBeamType other than 0 takes the connector beam, flagged flat,
                    ' and its depth is not resized here.
                    If v.ConnectionBeamType = 0 Then

                        ConnectionBeam = P3.Struts(S3.SP_Index).BM

                    Else

                        ConnectionBeam = v.ConnectorBeam
                        ConnectionBeam.IsFlat = True

                    End If

                    ' Same offset rules as in SetFromWalerAndStrut, but tStiff is raised only for
                    ' non-flat Type 2 (to tP) and non-flat other types (to tw). No 0.75 factor or
                    ' step rounding follows.
                    Select Case ConnectionBeam.Type
                        Case 1
                            Dim HW2a = Math.Round(0.9 * ConnectionBeam.D / 2 / Math.Abs(Math.Cos(AngleVB)), MyI.RoundDX) * MyI.ConvDX
                            stiffenerOffsets.Add(Dis - HW2a)
                            stiffenerOffsets.Add(Dis + HW2a)
                        Case 2

                            If ConnectionBeam.IsFlat = False Then
                                'the plate is flat and lays on the steel wale
                                Dim HW2b = Math.Round((ConnectionBeam.bf - ConnectionBeam.tP) / 2 / Math.Abs(Math.Cos(AngleVB)), MyI.RoundDX) * MyI.ConvDX

                                stiffenerOffsets.Add(Dis - HW2b)
                                stiffenerOffsets.Add(Dis + HW2b)
                                tStiff = Math.Max(tStiff, ConnectionBeam.tP)


                            Else
                                'the plate is flat and lays on the steel strut
                                'NOTE the web is perpendicular to the strut section here
                                Dim HW2c = Math.Round((ConnectionBeam.D - ConnectionBeam.tP) / 2 / Math.Abs(Math.Cos(AngleVB)), MyI.RoundDX) * MyI.ConvDX

                                stiffenerOffsets.Add(Dis - HW2c)
                                stiffenerOffsets.Add(Dis + HW2c)
                            End If
                        Case Else

                            If ConnectionBeam.IsFlat Then
                                'the plate is flat and lays on the steel wale
                                Dim HW2c = Math.Round((ConnectionBeam.D - ConnectionBeam.tf) / 2 / Math.Abs(Math.Cos(AngleVB)), MyI.RoundDX) * MyI.ConvDX

                                stiffenerOffsets.Add(Dis - HW2c)
                                stiffenerOffsets.Add(Dis + HW2c)


                            Else
                                'the plate is flat and lays on the steel strut
                                'NOTE the web is perpendicular to the strut section here
                                tStiff = Math.Max(tStiff, ConnectionBeam.tw)
                                stiffenerOffsets.Add(Dis)
                            End If

                    End Select
                ' Strut section type 1 adds no offsets, so the trim below clears the whole
                ' stiffener list.
                Case 1
            End Select


            ' Same pair reconciliation as in SetFromWalerAndStrut: surplus pairs are trimmed from
            ' the tail, then pairs are updated or appended.
            Dim StiffenerNumber2 As Integer = CInt(v.Stiffeners.Count / 2 - 1)
            Dim HW4 As Integer = stiffenerOffsets.Count - 1
            Dim NeededStiffenersCount As Integer = (stiffenerOffsets.Count * 2) - 1
            Dim SI2 As Integer

            If StiffenerNumber2 > HW4 Then
                StiffenerNumber2 = v.Stiffeners.Count - 1
                v.Stiffeners.RemoveRange(NeededStiffenersCount + 1, StiffenerNumber2 - NeededStiffenersCount)
            End If
            StiffenerNumber2 = v.Stiffeners.Count \ 2 - 1

            Dim HA As Double = AngleS - PI / 2
            ' The two ends are projected tf and D − tf across the section from the wale line, as
            ' in SetFromWalerAndStrut.
            Dim ZFT As Double = WaleSection.tf * MyI.ConvDX
            Dim ZFB As Double = (WaleSection.D - WaleSection.tf) * MyI.ConvDX
            For i As Integer = 0 To HW4
                Dim pt1 = ProjectionNode(StartEnd1(0), StartEnd1(1), stiffenerOffsets(i), ZFT)

                pt1.Z = ZF

                Dim pt2 = ProjectionNode(StartEnd1(0), StartEnd1(1), stiffenerOffsets(i), ZFB)
                pt2.Z = ZF
                Dim pt3 = pt1
                Dim pt4 = pt2
                pt3.Z = ZW
                pt4.Z = ZW

                ' New pairs use the caller's sizes, with Hstiff as Height.
                If i > StiffenerNumber2 Then
                    Dim H As New SteelStiffener With {.T = tStiff, .Weld = tWeld, .Width = WSH, .Height = Hstiff}

                    H.Name = "PL" & i + 1 & "_T"
                    H.N1.X = pt1.X
                    H.N1.Y = pt1.Y
                    H.N1.Z = pt1.Z
                    H.N2.X = pt2.X
                    H.N2.Y = pt2.Y
                    H.N2.Z = pt2.Z


                    Dim H2 As New SteelStiffener With {.T = tStiff, .Weld = tWeld, .Width = WSH, .Height = Hstiff}

                    H2.Name = "PL" & i + 1 & "_B"
                    H2.N1.X = pt1.X
                    H2.N1.Y = pt1.Y
                    H2.N1.Z = pt1.Z
                    H2.N2.X = pt2.X
                    H2.N2.Y = pt2.Y
                    H2.N2.Z = pt2.Z
                    H2.LocationType = 1
                    H.SetPath(MyI)
                    H2.SetPath(MyI)

                    v.Stiffeners.Add(H)
                    v.Stiffeners.Add(H2)

                Else
                    ' Existing pairs at 2i and 2i+1 get both sizes and nodes rewritten, so a later
                    ' call with other sizes takes effect on them as well.
                    SI2 = i * 2
                    Dim H As SteelStiffener = v.Stiffeners(SI2)
                    H.T = tStiff
                    H.Weld = tWeld
                    H.Height = Hstiff
                    H.Width = WSH
                    H.N1.X = pt1.X
                    H.N1.Y = pt1.Y
                    H.N1.Z = pt1.Z
                    H.N2.X = pt2.X
                    H.N2.Y = pt2.Y
                    H.N2.Z = pt2.Z


                    Dim H2 As SteelStiffener = v.Stiffeners(SI2 + 1)
                    H2.LocationType = 1
                    H2.T = tStiff
                    H2.Weld = tWeld
                    H2.Height = Hstiff
                    H2.Width = WSH
                    H2.N1.X = pt1.X
                    H2.N1.Y = pt1.Y
                    H2.N1.Z = pt1.Z
                    H2.N2.X = pt2.X
                    H2.N2.Y = pt2.Y
                    H2.N2.Z = pt2.Z

                    ' SetPath runs after all sizes and nodes are set.
                    H.SetPath(MyI)
                    H2.SetPath(MyI)
                End If
            Next
        End Sub
    End Class

End Module
