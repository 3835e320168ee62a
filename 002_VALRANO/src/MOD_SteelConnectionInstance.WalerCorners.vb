' Builds the plan geometry for a corner where two waler segments meet: a reference point beside
' the joint, four stiffener plates, and the weld seams drawn around the joint. Corner detection
' works by comparing segment end coordinates rounded to three decimals, and that test decides
' which end of the first waler is the base point. Stiffener and weld outlines are first laid out
' in a local frame where X runs along the base waler. They are then rotated about the origin by
' the waler angle and moved onto a plan point, in that order. Weld recommendations and weld
' drawing paths use the same side indices, so a weld keyed by a side index can be given its
' outline later.
Imports DeepEx2
Imports System.Windows.Forms
Imports netDxf.Header
Imports netDxf.Tables
Imports netDxf
Imports netDxf.Tables.TextStyle
Imports netDxf.Entities
Imports GMap.NET
Imports Microsoft.Win32
Imports System.Linq
Imports stdole
Imports DeepExCloud
Imports DevExpress.XtraReports.VisualBasic

Partial Module MOD_SteelConnectionInstance
    Partial Public Class SteelConnectionGenerator

#Region "Walers"
#Region "Corners"
#Region "Generators"
#Region "Specialized  Welds"
        ''' <summary>
        ''' Returns a plan point offset from the corner of W1 and W2. It is pushed half of W2's plan
        ''' width along W1 and then W1's plan width along W2's direction, and both distances are
        ''' stretched by 1/|cos(AngDiff)| to allow for the skew between the walers. Only the
        ''' returned node matters to callers; v and the Z of the base node pass through unchanged.
        ''' </summary>
        Public Shared Function WalerToWalerReferenceNode(ByRef W1 As MOD_Wales3D.WaleSegment, ByRef W2 As MOD_Wales3D.WaleSegment, ByRef v As MOD_SteelConnectionInstance.SteelConnectionInstance, ByRef NN() As MOD_Draw2DPlan.NODE, ByRef NV() As MOD_Draw2DPlan.NODE_VAR, ByRef WP As List(Of MOD_WallPerimeters.WallPerimeter), ByRef WLS() As MOD_Wales.WaleSection, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef P3 As MOD_3D_Project.Project3D_Deep) As MOD_Draw2DPlan.NODE



            ' Index 0 of each list is the segment start and index 1 its end, so the angles below
            ' run from start to end.
            Dim NLIST1 As List(Of MOD_Draw2DPlan.NODE) = W1.GetStartEndNodes(NN, NV, WP)
            Dim NLIST2 As List(Of MOD_Draw2DPlan.NODE) = W2.GetStartEndNodes(NN, NV, WP)
            Dim bCoA As Boolean
            Dim bCoB As Boolean
            Dim AngA As Double = FindAnglefromX(NLIST1(0), NLIST1(1))
            Dim AngB As Double = FindAnglefromX(NLIST2(0), NLIST2(1))

            ' bCoA becomes true when W1's start lies on either end of W2, after rounding to three
            ' decimals, so near-equal floating coordinates still count as touching.
            If Math.Round(NLIST1(0).X, 3) = Math.Round(NLIST2(0).X, 3) And Math.Round(NLIST1(0).Y, 3) = Math.Round(NLIST2(0).Y, 3) Then bCoA = True
            If Math.Round(NLIST1(0).X, 3) = Math.Round(NLIST2(1).X, 3) And Math.Round(NLIST1(0).Y, 3) = Math.Round(NLIST2(1).Y, 3) Then bCoA = True

            ' bCoB does the same test for W1's end. Both flags may stay false if the segments do
            ' not share an end, and the code then falls into the non-start branches.
            If Math.Round(NLIST1(1).X, 3) = Math.Round(NLIST2(0).X, 3) And Math.Round(NLIST1(1).Y, 3) = Math.Round(NLIST2(0).Y, 3) Then bCoB = True
            If Math.Round(NLIST1(1).X, 3) = Math.Round(NLIST2(1).X, 3) And Math.Round(NLIST1(1).Y, 3) = Math.Round(NLIST2(1).Y, 3) Then bCoB = True
            Dim MyPlanWidthA As Double = W1.Return_MyPlanWidth(WLS, P3.HydraulicWalers, W1.WL_Index, P3)
            Dim MyPlanWidthB As Double = W2.Return_MyPlanWidth(WLS, P3.HydraulicWalers, W2.WL_Index, P3)
            Dim ScaleA As Double = 1.0

            Dim AngDiff As Double
            ' When W1's end does not touch W2, W2's direction is flipped to run end to start and
            ' compared with W1 turned back a quarter turn. Otherwise it keeps its own direction
            ' and is compared with W1 turned 1.5π. Only cos(AngDiff) is used afterwards, so an
            ' offset of 2π does not change any result.
            If bCoB = False Then
                Dim AngC As Double = FindAnglefromX(NLIST2(1), NLIST2(0))
                AngB = AngC
                AngDiff = AngB - (AngA - 0.5 * Math.PI)
            Else
                AngDiff = AngB - (AngA + 1.5 * Math.PI)
                ' Folds very negative differences back by one full turn. This keeps the value in
                ' the same range as the other branch.
                If AngDiff < -1.5 * Math.PI Then AngDiff = 2 * Math.PI + AngDiff
            End If

            Dim EarlyCrossBeamA As MOD_SteelBeams.SteelBeam = WLS(W1.WL_Index).BM
            Dim ASteelBeamBottomFlangeThickness As Double = EarlyCrossBeamA.tf * MyI.ConvDX
            Dim ASteelBeamHeight As Double = EarlyCrossBeamA.D * MyI.ConvDX
            Dim NL0CB_EXA As Double = (EarlyCrossBeamA.D - EarlyCrossBeamA.tf) * MyI.ConvDX / Math.Abs(Math.Cos(AngDiff))

            Dim LSteelBeamB As MOD_SteelBeams.SteelBeam = WLS(W2.WL_Index).BM
            Dim BSteelBeamBottomFlangeThickness As Double = LSteelBeamB.tf / 2.0 / Math.Abs(Math.Cos(AngDiff))
            Dim BSteelBeamTopFlangeThickness As Double = (LSteelBeamB.D - LSteelBeamB.tf / 2) / Math.Abs(Math.Cos(AngDiff))
            Dim BSteelBeamHeight As Double = LSteelBeamB.D * MyI.ConvDX / Math.Abs(Math.Cos(AngDiff))

            Dim PathA As New List(Of MOD_RC_Slab.Node3D)
            Dim PathB As New List(Of MOD_RC_Slab.Node3D)


            ' A skew of a quarter turn makes cos(AngDiff) zero and every 1/|cos| factor infinite.
            ' The walers therefore must meet at an angle and not run in line.
            Dim DirectionLength As Double = MyPlanWidthB * 0.5 / Math.Abs(Math.Cos(AngDiff))
            Dim BaseNode As MOD_Draw2DPlan.NODE
            Dim ReferenceNode As MOD_Draw2DPlan.NODE
            ' When W1 starts at the corner, the start node itself is the base. The reference point
            ' moves forward along W1 by DirectionLength.
            If bCoA = True Then
                BaseNode = NLIST1(0)
                ReferenceNode.X = BaseNode.X
                ReferenceNode.Y = BaseNode.Y
                ReferenceNode.Z = BaseNode.Z
                ReferenceNode.X += DirectionLength * Math.Cos(AngA)

                ReferenceNode.Y += DirectionLength * Math.Sin(AngA)
            Else
                ' When W1 ends at the corner, the base is taken back from W1's end by W2's skewed
                ' beam height. The forward step along W1 then follows as in the other branch.
                BaseNode = MOD_Math.OffSetNodeObj(NLIST1(1), -BSteelBeamHeight, AngA, 0.0)
                ReferenceNode.X = BaseNode.X
                ReferenceNode.Y = BaseNode.Y
                ReferenceNode.Z = BaseNode.Z

                ReferenceNode.X += DirectionLength * Math.Cos(AngA)

                ReferenceNode.Y += DirectionLength * Math.Sin(AngA)
            End If
            ' Example, taking FindAnglefromX as the direction from its first node to its second.
            ' W1 runs (0,0)→(10,0) and W2 runs (0,0)→(0,10). W2 is reversed to point down and
            ' cos(AngDiff)=1. With plan widths WA=0.3 and WB=0.4, the point goes to (0.2,0) and
            ' then to (0.2,-0.3).
            ReferenceNode.X += MyPlanWidthA / Math.Abs(Math.Cos(AngDiff)) * Math.Cos(AngB)
            ReferenceNode.Y += MyPlanWidthA / Math.Abs(Math.Cos(AngDiff)) * Math.Sin(AngB)
            Return ReferenceNode

        End Function
        ''' <summary>
        ''' Rebuilds exactly four stiffener plates in v.Stiffeners for a waler-to-waler corner. Two
        ''' plates lie at one end of W2's depth and two at the other, at two heights. The skew used
        ''' here is v.AngHOR, not the angle computed from the nodes.
        ''' </summary>
        Public Shared Sub SetStiffenersWalerToWaler(ByRef W1 As MOD_Wales3D.WaleSegment, ByRef W2 As MOD_Wales3D.WaleSegment, ByRef v As MOD_SteelConnectionInstance.SteelConnectionInstance, ByRef NN() As MOD_Draw2DPlan.NODE, ByRef NV() As MOD_Draw2DPlan.NODE_VAR, ByRef WP As List(Of MOD_WallPerimeters.WallPerimeter), ByRef WLS() As MOD_Wales.WaleSection, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef tStiff As Double, ByRef tBaseWeld As Double, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            Dim NLIST1 As List(Of MOD_Draw2DPlan.NODE) = W1.GetStartEndNodes(NN, NV, WP)
            Dim NLIST2 As List(Of MOD_Draw2DPlan.NODE) = W2.GetStartEndNodes(NN, NV, WP)
            Dim bCoA As Boolean
            Dim bCoB As Boolean
            Dim AngA As Double = FindAnglefromX(NLIST1(0), NLIST1(1))
            Dim AngB As Double = FindAnglefromX(NLIST2(0), NLIST2(1))

            If Math.Round(NLIST1(0).X, 3) = Math.Round(NLIST2(0).X, 3) And Math.Round(NLIST1(0).Y, 3) = Math.Round(NLIST2(0).Y, 3) Then bCoA = True
            If Math.Round(NLIST1(0).X, 3) = Math.Round(NLIST2(1).X, 3) And Math.Round(NLIST1(0).Y, 3) = Math.Round(NLIST2(1).Y, 3) Then bCoA = True

            If Math.Round(NLIST1(1).X, 3) = Math.Round(NLIST2(0).X, 3) And Math.Round(NLIST1(1).Y, 3) = Math.Round(NLIST2(0).Y, 3) Then bCoB = True
            If Math.Round(NLIST1(1).X, 3) = Math.Round(NLIST2(1).X, 3) And Math.Round(NLIST1(1).Y, 3) = Math.Round(NLIST2(1).Y, 3) Then bCoB = True
            Dim MyPlanWidthW1 As Double = W1.Return_MyPlanWidth(WLS, P3.HydraulicWalers, W1.WL_Index, P3)
            Dim MyPlanWidthW2 As Double = W2.Return_MyPlanWidth(WLS, P3.HydraulicWalers, W2.WL_Index, P3)

            Dim ScaleA As Double = 1.0

            ' v.AngHOR is in degrees. ABR replaces the node-derived AngDiff of
            ' WalerToWalerReferenceNode in every 1/|cos| stretch below.
            Dim ABR As Double = MOD_Math.RAD(v.AngHOR)
            ' Only AngB is flipped here. It feeds the reference point, while the plate outlines
            ' depend on AngA, ABR and BaseNode.
            If bCoB = False Then
                Dim AngC As Double = FindAnglefromX(NLIST2(1), NLIST2(0))
                AngB = AngC
            End If

            Dim EarlyCrossBeamA As MOD_SteelBeams.SteelBeam = WLS(W1.WL_Index).BM
            Dim ASteelBeamBottomFlangeThickness As Double = EarlyCrossBeamA.tf * MyI.ConvDX
            Dim ASteelBeamHeight As Double = EarlyCrossBeamA.D * MyI.ConvDX
            Dim NL0CB_EXA As Double = (EarlyCrossBeamA.D - EarlyCrossBeamA.tf) * MyI.ConvDX / Math.Abs(Math.Cos(ABR))

            Dim LSteelBeamB As MOD_SteelBeams.SteelBeam = WLS(W2.WL_Index).BM
            Dim BSteelBeamBottomFlangeThickness As Double = LSteelBeamB.tf / 2.0 / Math.Abs(Math.Cos(ABR))
            Dim BSteelBeamTopFlangeThickness As Double = (LSteelBeamB.D - LSteelBeamB.tf / 2) / Math.Abs(Math.Cos(ABR))
            ' Plate thickness measured along W1, stretched by the skew. With tStiff=10,
            ' ConvDX=0.001 and ABR=0 this is 0.010.
            Dim L_StiffA As Double = tStiff * MyI.ConvDX / Math.Abs(Math.Cos(ABR))
            Dim BSteelBeamHeight As Double = LSteelBeamB.D * MyI.ConvDX / Math.Abs(Math.Cos(ABR))

            Dim PathA As New List(Of MOD_RC_Slab.Node3D)
            Dim PathAB As New List(Of MOD_RC_Slab.Node3D)

            Dim BaseNode As MOD_Draw2DPlan.NODE
            Dim ReferenceNode As MOD_Draw2DPlan.NODE
            Dim DirectionLength As Double = MyPlanWidthW2 * 0.5 / Math.Abs(Math.Cos(ABR))
            ' BaseNode chosen by this test is the plan origin that both plate outlines are moved
            ' to after rotation.
            If bCoA = True Then
                BaseNode = NLIST1(0)
                ReferenceNode.X = BaseNode.X
                ReferenceNode.Y = BaseNode.Y
                ReferenceNode.Z = BaseNode.Z
                ReferenceNode.X += DirectionLength * Math.Cos(AngA)
                ReferenceNode.Y += DirectionLength * Math.Sin(AngA)
            Else
                BaseNode = MOD_Math.OffSetNodeObj(NLIST1(1), -BSteelBeamHeight, AngA, 0.0)
                ReferenceNode.X = BaseNode.X
                ReferenceNode.Y = BaseNode.Y
                ReferenceNode.Z = BaseNode.Z
                ReferenceNode.X += DirectionLength * Math.Cos(AngA)
                ReferenceNode.Y += DirectionLength * Math.Sin(AngA)
            End If

            ReferenceNode.X += MyPlanWidthW1 / Math.Abs(Math.Cos(ABR)) * Math.Cos(AngB)
            ReferenceNode.Y += MyPlanWidthW1 / Math.Abs(Math.Cos(ABR)) * Math.Sin(AngB)

            ' In the local frame X runs along W1. Point 0 is one flange thickness below the origin
            ' and point 1 is at D - tf, both on the line skewed by ABR. With D=300, tf=14,
            ' ConvDX=0.001 and ABR=0 the points are (0, -0.014) and (0, -0.286).
            PathA.Add(New MOD_RC_Slab.Node3D With {.X = 0 + (ASteelBeamBottomFlangeThickness) / Math.Abs(Math.Cos(ABR)) * Math.Sin(ABR),
                                                  .Y = 0 - (ASteelBeamBottomFlangeThickness) / Math.Abs(Math.Cos(ABR)) * Math.Cos(ABR),
                                                  .Z = W1.Z})

            PathA.Add(New MOD_RC_Slab.Node3D With {.X = 0 + (NL0CB_EXA) * Math.Sin(ABR),
                                                  .Y = 0 - (NL0CB_EXA) * Math.Cos(ABR),
                                                  .Z = W1.Z})
            ' Points 2 and 3 repeat points 1 and 0 one plate thickness further along X. The four
            ' points close a rectangle, or a parallelogram when ABR is not zero.
            PathA.Add(New MOD_RC_Slab.Node3D With {.X = PathA(1).X + L_StiffA,
                                                  .Y = PathA(1).Y,
                                                  .Z = W1.Z})
            PathA.Add(New MOD_RC_Slab.Node3D With {.X = PathA(0).X + L_StiffA,
                                                  .Y = PathA(0).Y,
                                                  .Z = W1.Z})
            ' W2's skewed height loses one flange thickness here, and that flange is not divided
            ' by cos(ABR). With D=300, tf=14 and ABR=0 the shift is 0.300-0.014=0.286.
            BSteelBeamHeight += -LSteelBeamB.tf * MyI.ConvDX
            ' PathAB is PathA shifted by that distance along X. Continuing the example, PathA
            ' point 0 (0,-0.014) becomes (0.286,-0.014) in PathAB.
            For I = 0 To 3
                PathAB.Add(New MOD_RC_Slab.Node3D)
                PathAB(I).X = PathA(I).X + BSteelBeamHeight
                PathAB(I).Y = PathA(I).Y
                PathAB(I).Z = PathA(I).Z
            Next


            ' Rotation is about (0,0) and must come before the move. Moving first would swing the
            ' outlines around the plan origin instead of around BaseNode.
            Call Rotate_CoordinatesMult(PathA, 0, 0, AngA)
            Call Rotate_CoordinatesMult(PathAB, 0, 0, AngA)
            Call MOD_RC_Slab.Node3D.MoveList(PathA, BaseNode.X, BaseNode.Y, 0)
            Call MOD_RC_Slab.Node3D.MoveList(PathAB, BaseNode.X, BaseNode.Y, 0)


            ' IZZ is half the W1 section depth above W1.Z and IZW is half the web thickness below
            ' it. These are the two plate heights.
            Dim IZZ As Double = W1.Z + EarlyCrossBeamA.D / 2 * MyI.ConvDX
            Dim IZW As Double = W1.Z - EarlyCrossBeamA.tw / 2 * MyI.ConvDX
            ' BAR is the flange outstand (bf-tw)/2. BB is the clear web depth between flanges
            ' stretched by the skew. Both stay in section units and are not scaled by ConvDX.
            Dim BAR As Double = (EarlyCrossBeamA.bf - EarlyCrossBeamA.tw) * 0.5
            Dim BB As Double = (EarlyCrossBeamA.D - 2 * EarlyCrossBeamA.tf) / Math.Abs(Math.Cos(ABR))

            ' The count is read once before the loop. Because plates are appended in order J=0..3,
            ' each added plate lands at index J even when the list starts empty (iCount=-1).
            Dim iCount As Integer = v.Stiffeners.Count - 1
            Dim ZH As Double
            For J = 0 To 3
                Select Case J
                    Case 0
                        ZH = IZW
                    Case 1
                        ZH = IZW
                    Case 2
                        ZH = IZZ
                    Case 3
                        ZH = IZZ
                End Select
                ' Missing plates are created with thickness, size and base weld. Plates that
                ' already exist keep their T and Weld, and only Width and Height are refreshed
                ' below.
                If J > iCount Then v.Stiffeners.Add(New SteelStiffener With {.Name = "PL" & J, .T = tStiff, .Height = BAR, .Width = BB, .Weld = tBaseWeld})
                With v.Stiffeners(J)
                    ' The path is cleared before refilling, so repeated calls do not pile up
                    ' outline points.
                    .Path.Clear()
                    ' Odd J uses the shifted PathAB outline. N1 is the midpoint of the edge at the
                    ' flange (points 0 and 3), and N2 is the midpoint of the inner edge (points 1
                    ' and 2).
                    .N1 = MOD_RC_Slab.Node3D.NodeMiddle(If(J Mod 2 = 1, PathAB(0), PathA(0)), If(J Mod 2 = 1, PathAB(3), PathA(3)))
                    .N2 = MOD_RC_Slab.Node3D.NodeMiddle(If(J Mod 2 = 1, PathAB(1), PathA(1)), If(J Mod 2 = 1, PathAB(2), PathA(2)))
                    .Width = BB
                    .Height = BAR
                    Select Case J
                        Case 0
                            ' Plates 0 and 2 share the PathA outline and plates 1 and 3 share
                            ' PathAB. LocationType 1 or 0 separates the pairs, and every path is
                            ' set to its plate's ZH.
                            .Path.AddRange(MOD_RC_Slab.Node3D.CloneList(PathA))
                            .LocationType = 1
                            Call MOD_RC_Slab.Node3D.SetZ(.Path, ZH)
                        Case 1
                            .Path.AddRange(MOD_RC_Slab.Node3D.CloneList(PathAB))
                            .LocationType = 1
                            Call MOD_RC_Slab.Node3D.SetZ(.Path, ZH)
                        Case 2
                            .Path.AddRange(MOD_RC_Slab.Node3D.CloneList(PathA))
                            .LocationType = 0
                            Call MOD_RC_Slab.Node3D.SetZ(.Path, ZH)
                        Case 3
                            .Path.AddRange(MOD_RC_Slab.Node3D.CloneList(PathAB))
                            .LocationType = 0
                            Call MOD_RC_Slab.Node3D.SetZ(.Path, ZH)
                    End Select
                End With
            Next



            ' Any plates past the fourth are dropped, so the list always ends with exactly four
            ' plates.
            If v.Stiffeners.Count > 4 Then v.Stiffeners.RemoveRange(4, v.Stiffeners.Count - 4)

        End Sub
        ''' <summary>
        ''' Adds or adjusts the recommended welds for a corner waler by side index. This happens
        ''' only for section type 0 with beam type 0; other types leave v unchanged.
        ''' </summary>
        Public Shared Sub SetRecommendedWeldsOnCornerWaler(ByRef v As MOD_SteelConnectionInstance.SteelConnectionInstance, ByRef S3 As MOD_Wales3D.WaleSegment, ByRef AngDIF As Double, ByVal IsStartB As Boolean, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            Select Case S3.WalerSectionType
                Case 0      'standard wave walers HEA
                    ' The beam is read from P3.WaleSections through the segment's WL_Index, which
                    ' must be a valid index into that array.
                    Dim W As MOD_SteelBeams.SteelBeam = P3.WaleSections(S3.WL_Index).BM
                    W.IsFlat = True
                    Select Case W.Type
                        Case 0  'HEA
                            Dim L As Double
                            L = W.bf

                            ' A full-flange-width weld goes on side 1 when the corner is at the
                            ' start and on side 7 otherwise.
                            If IsStartB Then
                                Call v.AddOrAdjustMatchingWeld(L, 1, False)
                            Else
                                Call v.AddOrAdjustMatchingWeld(L, 7, False)
                            End If

                            ' Side 10 spans the web between the root fillets, stretched by the
                            ' skew. With D=290, k=27 and AngDIF=0, L=236.
                            L = (W.D - 2 * W.k) / Math.Abs(Math.Cos(AngDIF))
                            Call v.AddOrAdjustMatchingWeld(L, 10, False)
                            ' Sides 11 and 9 each take half the flange minus the root radius. With
                            ' bf=300 and k=27 this gives 123.
                            L = W.bf / 2 - W.k
                            Call v.AddOrAdjustMatchingWeld(L, 11, False)
                            Call v.AddOrAdjustMatchingWeld(L, 9, False)
                    End Select
                ' ZIP walers get no recommended welds.
                Case 1  'new wave walers ZIP
            End Select
        End Sub
        ''' <summary>
        ''' Rebuilds each strut weld path as a small outline in a local frame, where X points away
        ''' from the joint face and Y runs across the section. Each outline is then rotated by
        ''' AngRadWaler - AngDIF and moved onto NSTR.
        ''' </summary>
        Public Shared Sub SetWeldDrawingPathsPlanWaler(ByRef v As MOD_SteelConnectionInstance.SteelConnectionInstance, ByRef S3 As MOD_Wales3D.WaleSegment, ByRef AngDIF As Double, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef AngRadWaler As Double, ByRef NSTR As MOD_Draw2DPlan.NODE, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            Dim DrawAngle As Double
            ' Every path is emptied first. Welds whose side index or section type has no case
            ' below are left empty and are skipped by the final rotate-and-move.
            For Each ASW As Weld In v.StrutWelds
                ASW.Path.Clear()
            Next
            Select Case S3.WalerSectionType
                Case 0      'standard wave walers HEA
                    Dim W As MOD_SteelBeams.SteelBeam = P3.WaleSections(S3.WL_Index).BM
                    W.IsFlat = True

                    Select Case W.Type
                        Case 0
                            ' D1 is the full section depth and DTF the clear depth between
                            ' flanges. Both are skewed and scaled to drawing units.
                            Dim D1 As Double = W.D / Math.Abs(Math.Cos(AngDIF)) * MyI.ConvDX
                            Dim DTF As Double = (W.D - 2 * W.tf) / Math.Abs(Math.Cos(AngDIF)) * MyI.ConvDX


                            For Each ASW As Weld In v.StrutWelds
                                ' W5 and W4 give the weld's offset from the face. W5 uses |cos| so
                                ' it always points away from the face, while W4 keeps the sign of
                                ' sin(AngDIF) so the far edge slides with the skew.
                                Dim W5 As Double = ASW.t * Math.Abs(Math.Cos(AngDIF)) * MyI.ConvDX
                                Dim W4 As Double = ASW.t * Math.Sin(AngDIF) * MyI.ConvDX
                                Select Case ASW.SideIndex
                                    ' A quadrilateral spans the whole depth widened by the throat
                                    ' on each side. With D=290, t=6, ConvDX=0.001 and AngDIF=0 the
                                    ' points are (0,±0.151) and (0.006,∓0.145).
                                    Case 0 'SOB
                                        Dim D2 As Double = D1 + 2 * ASW.t * MyI.ConvDX
                                        Dim WeldPath As New List(Of MOD_RC_Slab.Node3D)
                                        WeldPath.Add(New MOD_RC_Slab.Node3D With {.X = 0, .Y = 0.5 * D2})
                                        WeldPath.Add(New MOD_RC_Slab.Node3D With {.X = 0, .Y = -0.5 * D2})
                                        WeldPath.Add(New MOD_RC_Slab.Node3D With {.X = W5, .Y = W4 - 0.5 * D1})
                                        WeldPath.Add(New MOD_RC_Slab.Node3D With {.X = W5, .Y = W4 + 0.5 * D1})
                                        ASW.Path.AddRange(WeldPath)
                                    ' Triangular fillets sit at one flange tip: the negative side
                                    ' for side 7 and the positive side for side 1.
                                    Case 7 'EOB

                                        Dim WeldPath As New List(Of MOD_RC_Slab.Node3D)
                                        Dim D2 As Double = D1 + 2 * ASW.t * MyI.ConvDX
                                        WeldPath.Add(New MOD_RC_Slab.Node3D With {.X = 0, .Y = -0.5 * D1})
                                        WeldPath.Add(New MOD_RC_Slab.Node3D With {.X = 0, .Y = -0.5 * D2})
                                        WeldPath.Add(New MOD_RC_Slab.Node3D With {.X = W5, .Y = W4 - 0.5 * D1})
                                        ASW.Path.AddRange(WeldPath)
                                    ' Sides 9 and 11 are triangles at the inner flange faces
                                    ' (±DTF/2), pointing toward the web.
                                    Case 9 'SOF
                                        Dim WeldPath As New List(Of MOD_RC_Slab.Node3D)
                                        Dim D2 As Double = DTF - 2 * ASW.t * MyI.ConvDX
                                        WeldPath.Add(New MOD_RC_Slab.Node3D With {.X = 0, .Y = -0.5 * DTF})
                                        WeldPath.Add(New MOD_RC_Slab.Node3D With {.X = 0, .Y = -0.5 * D2})
                                        WeldPath.Add(New MOD_RC_Slab.Node3D With {.X = W5, .Y = W4 - 0.5 * DTF})
                                        ASW.Path.AddRange(WeldPath)
                                    Case 11 'EOF
                                        Dim WeldPath As New List(Of MOD_RC_Slab.Node3D)
                                        Dim D2 As Double = DTF - 2 * ASW.t * MyI.ConvDX
                                        WeldPath.Add(New MOD_RC_Slab.Node3D With {.X = 0, .Y = 0.5 * DTF})
                                        WeldPath.Add(New MOD_RC_Slab.Node3D With {.X = 0, .Y = 0.5 * D2})
                                        WeldPath.Add(New MOD_RC_Slab.Node3D With {.X = W5, .Y = W4 + 0.5 * DTF})
                                        ASW.Path.AddRange(WeldPath)

                                    Case 1 'SIB
                                        Dim WeldPath As New List(Of MOD_RC_Slab.Node3D)

                                        Dim D2 As Double = D1 + 2 * ASW.t * MyI.ConvDX
                                        WeldPath.Add(New MOD_RC_Slab.Node3D With {.X = 0, .Y = 0.5 * D1})
                                        WeldPath.Add(New MOD_RC_Slab.Node3D With {.X = 0, .Y = 0.5 * D2})
                                        WeldPath.Add(New MOD_RC_Slab.Node3D With {.X = W5, .Y = W4 + 0.5 * D1})
                                        ASW.Path.AddRange(WeldPath)
                                    ' Side 10 and stiffener welds take their length from the
                                    ' weld's own L rather than from the section. They form a
                                    ' quadrilateral centred on Y=0.
                                    Case 10 'SIF
                                        Dim WeldPath As New List(Of MOD_RC_Slab.Node3D)
                                        Dim D2 As Double = ASW.L * MyI.ConvDX * 0.5
                                        WeldPath.Add(New MOD_RC_Slab.Node3D With {.X = 0, .Y = D2})
                                        WeldPath.Add(New MOD_RC_Slab.Node3D With {.X = 0, .Y = -D2})
                                        WeldPath.Add(New MOD_RC_Slab.Node3D With {.X = W5, .Y = W4 - D2})
                                        WeldPath.Add(New MOD_RC_Slab.Node3D With {.X = W5, .Y = W4 + D2})
                                        ASW.Path.AddRange(WeldPath)
                                    Case 4 'stiffener
                                        Dim WeldPath As New List(Of MOD_RC_Slab.Node3D)
                                        Dim D2 As Double = ASW.L * MyI.ConvDX * 0.5
                                        WeldPath.Add(New MOD_RC_Slab.Node3D With {.X = 0, .Y = D2})
                                        WeldPath.Add(New MOD_RC_Slab.Node3D With {.X = 0, .Y = -D2})
                                        WeldPath.Add(New MOD_RC_Slab.Node3D With {.X = W5, .Y = W4 - D2})
                                        WeldPath.Add(New MOD_RC_Slab.Node3D With {.X = W5, .Y = W4 + D2})
                                        ASW.Path.AddRange(WeldPath)
                                End Select
                            Next
                        ' Beam type 1 and section type 1 build no paths, so their welds stay
                        ' empty.
                        Case 1
                    End Select
                Case 1
            End Select
            ' Outlines are built relative to the skewed face, so the skew is taken off the waler
            ' angle before they are rotated into plan.
            DrawAngle = AngRadWaler - AngDIF
            For Each ASW As Weld In v.StrutWelds
                ' Only welds that received an outline are moved; the move includes NSTR.Z.
                If ASW.Path.Count > 0 Then
                    Call Rotate_CoordinatesMult(ASW.Path, 0.0R, 0.0R, DrawAngle)
                    Call MOD_RC_Slab.Node3D.MoveList(ASW.Path, NSTR.X, NSTR.Y, NSTR.Z)
                End If
            Next
        End Sub
        ''' <summary>
        ''' Gets the base waler angle from S3's nodes and the skew from v.AngHOR. It places the weld
        ''' outlines at the reference node from ReturnReferenceNodeWaleToWale by delegating to
        ''' SetWeldDrawingPathsPlanWaler.
        ''' </summary>
        Public Shared Sub SetWeldDrawingPathsPlanFullWaler(ByRef v As MOD_SteelConnectionInstance.SteelConnectionInstance, ByRef S3 As MOD_Wales3D.WaleSegment, ByRef W As MOD_Wales3D.WaleSegment, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef NN() As MOD_Draw2DPlan.NODE, ByRef NV() As MOD_Draw2DPlan.NODE_VAR, ByRef WP As List(Of MOD_WallPerimeters.WallPerimeter), ByRef WLS() As MOD_Wales.WaleSection, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            Dim NLIST As New List(Of MOD_Draw2DPlan.NODE)
            NLIST = W.GetStartEndNodes(NN, NV, WP)
            Dim NLIST1 As List(Of MOD_Draw2DPlan.NODE) = S3.GetStartEndNodes(NN, NV, WP)
            Dim AngBaseWaler As Double = FindAnglefromX(NLIST1(0), NLIST1(1))
            ' Degrees to radians, the same conversion as MOD_Math.RAD gives in
            ' SetStiffenersWalerToWaler.
            Dim ABR As Double = (v.AngHOR) * Math.PI / 180
            Dim ReferenceNode As MOD_Draw2DPlan.NODE = ReturnReferenceNodeWaleToWale(v, S3, W, MyI, NN, NV, WP, WLS, P3)
            ' With ABR as AngDIF, the outlines are drawn at AngBaseWaler - ABR.
            SetWeldDrawingPathsPlanWaler(v, S3, ABR, MyI, AngBaseWaler, ReferenceNode, P3)

        End Sub

#End Region
#End Region
#End Region
#End Region

    End Class
End Module
