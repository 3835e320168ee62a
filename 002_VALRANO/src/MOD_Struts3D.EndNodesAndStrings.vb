' Places a strut's two end nodes in plan, measures its plan width from its section, draws any
' attached bearing plates, and writes or reads the strut as versioned, delimited text.
' SetStartAndEndNodes begins from the nodes indexed by N1 and N2. It slides them along their wales
' by the offsets and then pushes them off the wale face by the wale's plan width. Depending on
' GENERALTYPE it may instead project the far end as a raker or snap it onto another strut.
' Optional steel connection stubs can then shorten either end. PlanWidth feeds both the truss
' snapping and the stub length, and ToString and FromString must keep the same field order and
' version thresholds, with FromString advancing the shared cursor n.
Option Strict Off
Option Explicit On

Imports VALRANO.MOD_Draw2DPlan
Imports VALRANO.MOD_Struts_3D_MemberGroups
Imports VALRANO.Strut3DD
Imports VALRANO.MODgraphs
Imports VALRANO.MOD_deep
Imports VALRANO.MOD_Wales3D
Imports VALRANO.MOD_SlopeStabl
Imports VALRANO.MOD_3D_Project
Imports VALRANO.Project3D
Imports VALRANO.MOD_Excavation_3D
Imports VALRANO.MODprojectInfo
Imports VALRANO.MOD_HYDstruts
Imports VALRANO.MOD_HYD_STRUT_Components
Imports VALRANO.MOD_TimberStruts
Imports VALRANO.MOD_CoordinateSystem
Imports VALRANO.MOD_ColorsUnderstress
Imports VALRANO.MOD_StrutLengthPoint
Imports VALRANO.MOD_SteelConnectionInstance
Partial Module MOD_Struts3D


    Partial Public Class Strut3DD
        'GEOMETRY




        Public Sub SetStartAndEndNodes(ByRef NN1 As NODE, ByRef NN2 As NODE, ByRef NN() As NODE, ByRef THETA1w As Double, ByRef THETA2w As Double, ByRef WP As List(Of WallPerimeter), ByRef WLS As List(Of WaleSegment), OptConsiderWaleConnectors As Boolean, ByRef P3 As Project3D_Deep, Optional ByRef ConnectorFoundStart As Boolean = False, Optional ByRef ConnectorFoundEnd As Boolean = False)
            ' The starting points are the nodes at N1 and N2; each branch below replaces or shifts
            ' their coordinates, and the wale branches also set Z to the wale elevation.
            NN1 = NN(N1)
            NN2 = NN(N2)
            Dim WALEWIDTH1 As Double, WALEWIDTH2 As Double
            Dim NODEN1 As NODE, NODEN2 As NODE, NODEN12 As NODE, NODEN22 As NODE
            Dim ANGW1 As Double = 0, ANGW2 As Double = 0
            Dim UX As Double, UY As Double, L3 As Double, OFFL1 As Double
            Dim OFF10 As Double = 0, OFF20 As Double = 0
            ' Offsets along a wale apply only to an end that sits on a wale; otherwise they stay
            ' 0.
            If UseWaleN1 = True Then OFF10 = OFFset1
            If UseWaleN2 = True Then OFF20 = OFFset2
            Dim WN1 As Integer, ISPESO1 As Integer, WN2 As Integer, ISPESO2 As Integer
            Dim PTS1 As List(Of NODE), PTS2 As List(Of NODE), SIDEP1 As Integer, SIDEP2 As Integer

            ' WN1 and WN2 hold the wale's start and end node indices. THETA1w becomes the wale
            ' direction minus 90°, the direction later used to step off the wale by its width.
            ' Example: a wale along +X (angle 0) gives THETA1w = -π/2, so NN1 is later shifted by
            ' WALEWIDTH1 toward -Y.
            If UseWaleN1 = True Then
                WN1 = WLS(WL1_Index).GetStartNodeIndex(WP)
                WN2 = WLS(WL1_Index).GetEndNodeIndex(WP)
                THETA1w = WLS(WL1_Index).GetHorizontalAngleRAD(NN, P3.NODES_VAR, WP, False)
                ANGW1 = THETA1w
                THETA1w = THETA1w - Math.PI / 2

                PTS1 = WLS(WL1_Index).GetStartEndNodes(NN, P3.NODES_VAR, WP)
                ' The wale points are ordered so that NODEN12 is the one at the strut's own end,
                ' and the offset is measured from there toward the other end; any N1 other than
                ' the wale's start index is treated as the wale's end.
                If N1 = WN1 Then
                    SIDEP1 = WN1
                    NODEN12 = PTS1(0)
                    NODEN22 = PTS1(1)
                Else
                    SIDEP1 = WN2
                    NODEN12 = PTS1(1)
                    NODEN22 = PTS1(0)
                End If
                WALEWIDTH1 = WLS(WL1_Index).Return_MyPlanWidth(P3.WaleSections, P3.HydraulicWalers, WLS(WL1_Index).WL_Index, P3)
                'PER DEFINIRE IL PUNTO DI INSERIMENTO:
                L3 = Math.Sqrt((NODEN22.X - NODEN12.X) ^ 2 + (NODEN22.Y - NODEN12.Y) ^ 2)
                UX = (NODEN22.X - NODEN12.X) / L3
                UY = (NODEN22.Y - NODEN12.Y) / L3
                ' Example: a wale from (0,0) to (10,0) with OFF10 = 2 gives NN1 = (2,0).
                NN1.X = NODEN12.X + OFF10 * UX
                NN1.Y = NODEN12.Y + OFF10 * UY
                NN1.Z = WLS(WL1_Index).Z
                ' ISPESO1 keeps the wale's wall perimeter index, which the raker case uses to
                ' reach the design section; it stays 0 when the start is not on a wale.
                ISPESO1 = WLS(WL1_Index).WP_Index
            End If


            ' GENERALTYPE selects how the far end is found: 0 repeats the wale logic on WL2_Index,
            ' 1 projects a raker from NN1 by a length and two angles, and 2 places the end on
            ' another strut found by EndConnectionItemTag.
            Select Case GENERALTYPE
                Case 0
                    If UseWaleN2 = True Then
                        WN1 = WLS(WL2_Index).GetStartNodeIndex(WP)
                        WN2 = WLS(WL2_Index).GetEndNodeIndex(WP)
                        THETA2w = WLS(WL2_Index).GetHorizontalAngleRAD(NN, P3.NODES_VAR, WP, False)
                        ANGW2 = THETA2w
                        THETA2w = THETA2w - Math.PI / 2

                        PTS2 = WLS(WL2_Index).GetStartEndNodes(NN, P3.NODES_VAR, WP)
                        ' NODEN12 and NODEN22 are reused for the end wale, ordered by N2 rather
                        ' than N1.
                        If N2 = WN1 Then
                            SIDEP1 = WN1
                            NODEN12 = PTS2(0)
                            NODEN22 = PTS2(1)
                        Else
                            SIDEP1 = WN2
                            NODEN12 = PTS2(1)
                            NODEN22 = PTS2(0)
                        End If
                        WALEWIDTH2 = WLS(WL2_Index).Return_MyPlanWidth(P3.WaleSections, P3.HydraulicWalers, WLS(WL2_Index).WL_Index, P3)
                        L3 = Math.Sqrt((NODEN22.X - NODEN12.X) ^ 2 + (NODEN22.Y - NODEN12.Y) ^ 2)
                        UX = (NODEN22.X - NODEN12.X) / L3
                        UY = (NODEN22.Y - NODEN12.Y) / L3
                        NN2.X = NODEN12.X + OFF20 * UX
                        NN2.Y = NODEN12.Y + OFF20 * UY

                        NN2.Z = WLS(WL2_Index).Z
                    End If
                Case 1
                    ' Raker length is the free length of the start wale's support in its design
                    ' section. It falls back to Luser when the wale has no support index, and
                    ' becomes 0 if any lookup throws. UseCustomL then overrides all of these with
                    ' Luser.
                    Dim L As Double = 0
                    Try
                        Dim SA As Integer = WLS(WL1_Index).SP_Index
                        If SA >= 0 Then
                            L = P3.DesignSections(WP(ISPESO1).DS_Index).Supports(SA).Lfree
                        Else
                            L = Luser
                        End If

                    Catch ex As Exception
                        L = 0
                    End Try
                    If UseCustomL = True Then L = Luser
                    ' The angles are stored in degrees. The plan direction is A0 = wale angle −
                    ' 90° + AngleXY, so AngleXY = 0 points straight off the wale face. Example:
                    ' wale angle 0 with AngleXY = 30 gives A0 = −60°.
                    Dim AZ As Double = AngleZ * Math.PI / 180
                    Dim AXY As Double = AngleXY * Math.PI / 180
                    Dim ANGW As Double = WLS(WL1_Index).GetHorizontalAngleRAD(NN, P3.NODES_VAR, WP, False)
                    Dim A0 As Double = ANGW - Math.PI / 2 + AXY
                    NN2 = Return_NodeFromPolarRotation(NN1, L, A0, AZ, True)

                Case 2  ' GENERALTYPE  TRUSS
                    ' A truss whose end tag equals its own Tag, or whose tag matches no strut,
                    ' keeps NN2 at node N2.
                    If EndConnectionItemTag = Tag Then
                        'N/D, NOT CONNECTED TO A MEMBER
                    Else
                        Dim MT As Strut3DD = ReturnFromTag(P3.Struts3D, EndConnectionItemTag)
                        If MT IsNot Nothing Then

                            Dim N1MT As NODE, N2MT As NODE, AngZ As Double, AngXY As Double

                            ' Resolves the target member's ends recursively with connectors
                            ' ignored; that member's angle outputs are not used afterwards.
                            MT.SetStartAndEndNodes(N1MT, N2MT, NN, AngZ, AngXY, WP, WLS, False, P3)

                            ' Half of this strut's own plan width is used here, so the end is
                            ' later moved to one side of the target member's axis.
                            WALEWIDTH2 = PlanWidth(P3) / 2
                            Dim Llength As Double = Node_DistancePlan(N1MT, N2MT)
                            ' OffsetFromEnd measures OFFset2 back from the target's second node
                            ' instead of forward from its first. Example: a target 10 long with
                            ' OFFset2 = 3 gives the point 7/10 along it, otherwise 3/10 along. A
                            ' zero-length target gives non-finite coordinates.
                            If OffsetFromEnd = True Then
                                NN2.X = N1MT.X + (Llength - OFFset2) / Llength * (N2MT.X - N1MT.X)
                                NN2.Y = N1MT.Y + (Llength - OFFset2) / Llength * (N2MT.Y - N1MT.Y)
                                THETA2w = FindAnglefromX(N1MT, N2MT)
                            Else
                                NN2.X = N1MT.X + (OFFset2) / Llength * (N2MT.X - N1MT.X)
                                NN2.Y = N1MT.Y + (OFFset2) / Llength * (N2MT.Y - N1MT.Y)
                                THETA2w = FindAnglefromX(N1MT, N2MT)
                            End If
                        End If
                    End If

            End Select


            Dim ARES As Double
            ' The start is pushed off the wale face along THETA1w; when the start is not on a
            ' wale, WALEWIDTH1 is 0 and NN1 does not move.
            NN1.X = NN1.X + WALEWIDTH1 * Math.Cos(THETA1w)
            NN1.Y = NN1.Y + WALEWIDTH1 * Math.Sin(THETA1w)

            ' For a truss, the two candidate points lie on either side of the target's axis, half
            ' this strut's width away. The one nearer NN1 becomes NN2, with ties going to NODEN12,
            ' so the strut ends on the near face.
            If GENERALTYPE = 2 Then
                ARES = FindAnglefromX(NN1, NN2)
                THETA2w = THETA2w - Math.PI / 2
                NODEN12.X = NN2.X + WALEWIDTH2 * Math.Cos(THETA2w)
                NODEN12.Y = NN2.Y + WALEWIDTH2 * Math.Sin(THETA2w)
                NODEN22.X = NN2.X - WALEWIDTH2 * Math.Cos(THETA2w)
                NODEN22.Y = NN2.Y - WALEWIDTH2 * Math.Sin(THETA2w)
                Dim D1 As Double = Node_DistancePlan(NODEN12, NN1)
                Dim D2 As Double = Node_DistancePlan(NN1, NODEN22)
                If D1 <= D2 Then
                    NN2.X = NODEN12.X  'NN2 SISTEMATO
                    NN2.Y = NODEN12.Y
                Else
                    NN2.X = NODEN22.X
                    NN2.Y = NODEN22.Y
                End If
            Else
                ' For a raker WALEWIDTH2 stays 0, so NN2 keeps the point from the polar rotation;
                ' for a wale end it is pushed off the wale face.
                NN2.X = NN2.X + WALEWIDTH2 * Math.Cos(THETA2w)
                NN2.Y = NN2.Y + WALEWIDTH2 * Math.Sin(THETA2w)
            End If

            ' Steel connections listed under this strut's Tag are matched to the start and end
            ' wales by tag, with the first match winning. Each matched end is then pulled inward
            ' along the strut axis.
            If OptConsiderWaleConnectors = True Then
                Dim mylist As List(Of SteelConnectionInstance) = SteelConnectionInstance.ReturnListForStrutTag(P3.SteelConnections, Tag)
                If mylist.Count > 0 Then
                    Dim THETASTRUT As Double = FindAnglefromX(NN1, NN2)
                    Dim StrutPlanWidth As Double = PlanWidth(P3)
                    Dim StartWaleIDX As Integer = -1
                    Dim EndWaleIDX As Integer = -1
                    If UseWaleN1 = True Then
                        For i As Integer = 0 To mylist.Count - 1
                            If WLS(WL1_Index).Tag = mylist(i).WALER_TAG Then
                                StartWaleIDX = i
                                Exit For
                            End If
                        Next
                    End If

                    ' Only GENERALTYPE 0 has an end wale to match, so rakers and trusses never
                    ' move NN2 here.
                    If GENERALTYPE = 0 Then
                        If UseWaleN2 = True Then  'wale 2
                            For i As Integer = 0 To mylist.Count - 1
                                If WLS(WL2_Index).Tag = mylist(i).WALER_TAG Then
                                    EndWaleIDX = i
                                    Exit For
                                End If
                            Next
                        End If
                    End If

                    If StartWaleIDX >= 0 Then

                        ' ConnectionBeamType 0 means no stub. Type 3 adds the cover plate
                        ' thickness t1 to Stub_C, and the sum is scaled by ConvDX into plan units.
                        If mylist(StartWaleIDX).ConnectionBeamType > 0 Then
                            ConnectorFoundStart = True
                            'CHANGE NN1

                            Dim AbsDifference As Double
                            AbsDifference = (THETA1w - THETASTRUT)
                            Dim ANGRAD As Double = RAD(mylist(StartWaleIDX).AngHOR)


                            Dim SaddleDelta As Double = 0
                            If mylist(StartWaleIDX).ConnectionBeamType = 3 Then
                                Dim SPLATE As BearingPlate = BearingPlate.ReturnPlateBasedOnTag(P3.BearingPlates, mylist(StartWaleIDX).CoverPlateTag)
                                If SPLATE IsNot Nothing Then SaddleDelta = SPLATE.t1
                            End If
                            Dim actC As Double = (mylist(StartWaleIDX).Stub_C + SaddleDelta) * P3.GeneralInfo.ConvDX

                            ' LD adds half the strut width times the tangent of the connection's
                            ' horizontal angle. Example: actC = 0.2, width 0.3 and AngHOR = 45°
                            ' give LD = 0.2 + 0.15 × 1 = 0.35.
                            Dim LD As Double = actC + 0.5 * StrutPlanWidth * Math.Tan(Math.Abs(ANGRAD)) 'DSTUBGEO
                            ' NN1 moves forward along the strut direction, toward NN2.
                            NN1.X = NN1.X + LD * Math.Cos(THETASTRUT)
                            NN1.Y = NN1.Y + LD * Math.Sin(THETASTRUT)
                        End If
                    End If

                    If EndWaleIDX >= 0 Then
                        If mylist(EndWaleIDX).ConnectionBeamType > 0 Then
                            ConnectorFoundEnd = True

                            Dim AbsDifference As Double
                            AbsDifference = (THETA2w - THETASTRUT)
                            Dim ANGRAD As Double = RAD(mylist(EndWaleIDX).AngHOR)


                            Dim SaddleDelta As Double = 0
                            If mylist(EndWaleIDX).ConnectionBeamType = 3 Then
                                Dim SPLATE As BearingPlate = BearingPlate.ReturnPlateBasedOnTag(P3.BearingPlates, mylist(EndWaleIDX).CoverPlateTag)
                                If SPLATE IsNot Nothing Then SaddleDelta = SPLATE.t1
                            End If
                            Dim actC As Double = (mylist(EndWaleIDX).Stub_C + SaddleDelta) * P3.GeneralInfo.ConvDX

                            Dim LD As Double = actC + 0.5 * StrutPlanWidth * Math.Tan(Math.Abs(ANGRAD)) 'DSTUBGEO
                            ' NN2 moves backward along the same direction, toward NN1, so both
                            ' stubs shorten the strut.
                            NN2.X = NN2.X - LD * Math.Cos(THETASTRUT)
                            NN2.Y = NN2.Y - LD * Math.Sin(THETASTRUT)
                        End If
                    End If

                End If
            End If


        End Sub

        ''' <summary>
        ''' The width source depends on StrutSectionType: 0 uses the strut section list, 1 uses the
        ''' hydraulic strut's main section and 2 uses the timber section's b. Steel widths use
        ''' flange width bf, or depth D for angle and flat sections, scaled by ConvDX. Double
        ''' members then add Hspace unscaled. Any other type, or any exception such as a bad
        ''' SP_Index, returns 0.
        ''' </summary>
        Public Function PlanWidth(ByRef P3 As Project3D_Deep) As Double
            Try
                Dim out As Double
                Select Case StrutSectionType
                    Case 0
                        With P3.Struts(SP_Index)
                            out = .BM.bf
                            If .BM.Type = BeamType.Angle Then
                                out = .BM.D
                            ElseIf .BM.IsFlat = True Then
                                out = .BM.D
                            End If
                            out = out * P3.GeneralInfo.ConvDX
                            If .IsDoubleMember = True Then out = out + .Hspace

                        End With
                    Case 1
                        With P3.HydraulicStruts(SP_Index).MainStrutSection
                            out = .BM.bf
                            If .BM.Type = BeamType.Angle Then
                                out = .BM.D
                            ElseIf .BM.IsFlat = True Then
                                out = .BM.D
                            End If
                            out = out * P3.GeneralInfo.ConvDX
                            If .IsDoubleMember = True Then out = out + .Hspace

                        End With
                    Case 2 '2013
                        out = P3.TimberStrutSections(SP_Index).b * P3.GeneralInfo.ConvDX
                    Case Else

                End Select

                Return out
            Catch ex As Exception
                Return 0
            End Try
        End Function


        ''' <summary>
        ''' tOffset is reset first, so callers get 0 when nothing is drawn. A tag of two characters
        ''' or fewer, such as the "-1" default, means no plate. Otherwise the plate's scaled
        ''' thickness is returned in tOffset and the plate is drawn in yellow at NREF, rotated by
        ''' ANGWrad, and added to GRP.
        ''' </summary>
        Public Sub DrawStartPlate(ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, ByRef NREF As NODE, ByRef ANGWrad As Double, ByRef tOffset As Double, ByRef GRP As Drawing2D.GraphicsPath, ByRef BearingPlates As List(Of BearingPlate), ByRef MyI As ProjectInformation)
            tOffset = 0
            If AttachedStartPlateTag.Length > 2 Then
                'CHECK, NOT EXPECTED TO FIND MULTIPLE POSSIBLE PLATES WITH THE SAME TAG
                Dim SPLATE As BearingPlate = BearingPlate.ReturnPlateBasedOnTag(BearingPlates, AttachedStartPlateTag)
                If SPLATE Is Nothing Then Exit Sub
                tOffset += SPLATE.t1 * MyI.ConvDX
                SPLATE.DrawPlan(g, NREF, MyG, Xo, Yo, MyI, ANGWrad, Color.Yellow, GRP)
            End If
        End Sub

        ''' <summary>
        ''' Mirrors DrawStartPlate for the end plate tag, with the same reset, tag-length test and
        ''' thickness return.
        ''' </summary>
        Public Sub DrawEndPlate(ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, ByRef NREF As NODE, ByRef ANGWrad As Double, ByRef tOffset As Double, ByRef GRP As Drawing2D.GraphicsPath, ByRef BearingPlates As List(Of BearingPlate), ByRef MyI As ProjectInformation)
            tOffset = 0
            If AttachedEndPlateTag.Length > 2 Then
                'CHECK, NOT EXPECTED TO FIND MULTIPLE POSSIBLE PLATES WITH THE SAME TAG
                Dim SPLATE As BearingPlate = BearingPlate.ReturnPlateBasedOnTag(BearingPlates, AttachedEndPlateTag)
                If SPLATE Is Nothing Then Exit Sub
                tOffset += SPLATE.t1 * MyI.ConvDX
                SPLATE.DrawPlan(g, NREF, MyG, Xo, Yo, MyI, ANGWrad, Color.Yellow, GRP)
            End If
        End Sub


        ''' <summary>
        ''' Writes lines of DIVS-separated fields. Each later block is added only when MyVER reaches
        ''' its threshold, matching the reads in FromString. isRaker is derived from GENERALTYPE 1
        ''' so that files without the type field can still recover rakers.
        ''' </summary>
        Overloads Function ToString(ByVal DIVS As String, ByRef MyVER As Double) As String
            Dim isRaker As Boolean = False
            If Me.GENERALTYPE = 1 Then isRaker = True


            Dim j As Integer, I As Integer
            ToString = ""
            ToString += Name + DIVS + CStr(SP_Index) + DIVS
            ToString += CStr(N1) + DIVS + CStr(N2) + DIVS + CStr(IsConcrete) + DIVS + CStr(OFFset1) + DIVS + CStr(OFFset2) + DIVS
            ToString += CStr(UseWaleN1) + DIVS + CStr(UseWaleN2) + DIVS + CStr(WL1_Index) + DIVS + CStr(WL2_Index) + vbCrLf


            ToString += CStr(GenMultiple) + DIVS + CStr(S) + vbCrLf
            ToString += CStr(UserActive) + vbCrLf
            ToString += CStr(isRaker) + DIVS + CStr(AngleZ) + DIVS + CStr(AngleXY) + vbCrLf
            ToString += CStr(UseCustomL) + DIVS + CStr(Luser) + vbCrLf

            If MyVER >= 12.13 Then ToString += CStr(StrutSectionType) + vbCrLf
            Try
                ' UBound throws on an unallocated IsActive, and j = -1 then records an empty list;
                ' FromString reads that -1 and allocates a single element.
                j = UBound(IsActive)
            Catch ex As Exception
                j = -1
            End Try

            ToString += CStr(j) + vbCrLf
            If j >= 0 Then
                For I = 0 To j
                    ToString += CStr(IsActive(I)) + vbCrLf
                Next
            End If

            If MyVER >= 12.57 Then
                ToString += CStr(HYDcomponents.Count) + vbCrLf
                If HYDcomponents.Count > 0 Then
                    For I = 0 To HYDcomponents.Count - 1
                        ToString += HYDcomponents(I).ToString(MyVER, DIVS)

                    Next
                End If
            End If
            If MyVER >= 17.03 Then
                ToString += CStr(LengthPTS.Count) + vbCrLf
                If LengthPTS.Count > 0 Then
                    For I = 0 To LengthPTS.Count - 1
                        ToString += LengthPTS(I).ToString(MyVER, DIVS)
                    Next
                End If
            End If
            If MyVER >= 17.15 Then
                ' Writing changes the object itself: a blank Tag becomes a space and empty plate
                ' tags become "-1", which the drawing routines treat as no plate.
                If Tag = "" Then Tag = " " 'AVOID CRASH REFORMAT
                ToString += Tag + vbCrLf
            End If
            If MyVER >= 18.16 Then
                If AttachedEndPlateTag = "" Then AttachedEndPlateTag = "-1"
                If AttachedStartPlateTag = "" Then AttachedStartPlateTag = "-1"
                ToString += AttachedStartPlateTag + DIVS + AttachedEndPlateTag + vbCrLf

            End If
            If MyVER >= 20.23 Then
                ToString += CStr(GENERALTYPE) + vbCrLf
                ToString += EndConnectionItemTag + vbCrLf
                ToString += CStr(OffsetFromEnd) + vbCrLf

            End If
        End Function

        ''' <summary>
        ''' Parses from position n in e, advancing n by the field length plus 1 after a DIVS and
        ''' plus 2 after a vbCrLf. A missing delimiter makes IndexOf return −1, and Substring then
        ''' throws.
        ''' </summary>
        Overloads Sub FromString(ByRef e As String, ByRef n As Integer, ByRef DIVS As String, ByRef MyVER As Double)
            Dim pt As Integer, tmp As String, NR As Integer, I As Integer
            pt = e.IndexOf(DIVS, n)
            tmp = e.Substring(n, pt - n)
            Name = tmp
            n = n + tmp.Length + 1
            pt = e.IndexOf(DIVS, n)
            tmp = e.Substring(n, pt - n)
            SP_Index = CInt(tmp)
            n = n + tmp.Length + 1
            pt = e.IndexOf(DIVS, n)
            tmp = e.Substring(n, pt - n)
            N1 = CInt(tmp)
            n = n + tmp.Length + 1
            pt = e.IndexOf(DIVS, n)
            tmp = e.Substring(n, pt - n)
            N2 = CInt(tmp)
            n = n + tmp.Length + 1
            pt = e.IndexOf(DIVS, n)
            tmp = e.Substring(n, pt - n)
            IsConcrete = CBool(tmp)
            n = n + tmp.Length + 1
            pt = e.IndexOf(DIVS, n)
            tmp = e.Substring(n, pt - n)
            OFFset1 = CDbl(tmp)
            n = n + tmp.Length + 1
            pt = e.IndexOf(DIVS, n)
            tmp = e.Substring(n, pt - n)
            OFFset2 = CDbl(tmp)
            n = n + tmp.Length + 1
            pt = e.IndexOf(DIVS, n)
            tmp = e.Substring(n, pt - n)
            UseWaleN1 = CBool(tmp)
            n = n + tmp.Length + 1
            pt = e.IndexOf(DIVS, n)
            tmp = e.Substring(n, pt - n)
            UseWaleN2 = CBool(tmp)
            n = n + tmp.Length + 1
            pt = e.IndexOf(DIVS, n)
            tmp = e.Substring(n, pt - n)
            WL1_Index = CInt(tmp)
            n = n + tmp.Length + 1

            ' The last field of a line ends at vbCrLf, so the cursor skips two characters.
            pt = e.IndexOf(vbCrLf, n)
            tmp = e.Substring(n, pt - n)
            WL2_Index = CInt(tmp)
            n = n + tmp.Length + 2


            pt = e.IndexOf(DIVS, n)
            tmp = e.Substring(n, pt - n)
            GenMultiple = CBool(tmp)
            n = n + tmp.Length + 1

            pt = e.IndexOf(vbCrLf, n)
            tmp = e.Substring(n, pt - n)
            S = CDbl(tmp)
            n = n + tmp.Length + 2
            pt = e.IndexOf(vbCrLf, n)
            tmp = e.Substring(n, pt - n)
            UserActive = CBool(tmp)
            n = n + tmp.Length + 2


            Dim isRaker As Boolean
            ' Files older than 8.071 have no raker line, so isRaker is false and both angles are
            ' 0.
            If MyVER >= 8.071 Then

                pt = e.IndexOf(DIVS, n)
                tmp = e.Substring(n, pt - n)
                isRaker = CBool(tmp)
                n = n + tmp.Length + 1


                pt = e.IndexOf(DIVS, n)
                tmp = e.Substring(n, pt - n)
                AngleZ = CDbl(tmp)
                n = n + tmp.Length + 1
                pt = e.IndexOf(vbCrLf, n)
                tmp = e.Substring(n, pt - n)
                AngleXY = CDbl(tmp)
                n = n + tmp.Length + 2
            Else
                isRaker = False
                AngleZ = 0 : AngleXY = 0
            End If

            If MyVER >= 8.072 Then
                pt = e.IndexOf(DIVS, n)
                tmp = e.Substring(n, pt - n)
                UseCustomL = CBool(tmp)
                n = n + tmp.Length + 1

                pt = e.IndexOf(vbCrLf, n)
                tmp = e.Substring(n, pt - n)
                Luser = CDbl(tmp)
                n = n + tmp.Length + 2
            Else
                ' Files older than 8.072 default to a user length of 1 that is not used.
                Luser = 1
                UseCustomL = False
            End If

            If MyVER >= 12.13 Then
                ' Older files stored the section type as a Boolean, so TRUE maps to 1 (hydraulic)
                ' and FALSE to 0; newer files store the integer directly.
                Dim SectTxt As String = GetTextToCharNew(e, n, ControlChars.Cr)
                If SectTxt.ToUpper = "TRUE" Then
                    StrutSectionType = 1
                ElseIf SectTxt.ToUpper = "FALSE" Then
                    StrutSectionType = 0
                Else
                    StrutSectionType = CInt(SectTxt)
                End If
            End If

            pt = e.IndexOf(vbCrLf, n)


            tmp = e.Substring(n, pt - n)
            NR = CInt(tmp)
            n = n + tmp.Length + 2
            ' A count of −1 still leaves a one-element IsActive array.
            If NR >= 0 Then  'NOT AN EMPTY FILE

                ReDim IsActive(NR)
                For I = 0 To NR
                    pt = e.IndexOf(vbCrLf, n)
                    tmp = e.Substring(n, pt - n)
                    IsActive(I) = CBool(tmp)
                    n = n + tmp.Length + 2
                Next

            Else
                ReDim IsActive(0)
            End If


            ' Both lists are cleared first, so loading into an existing strut replaces its entries
            ' instead of appending.
            HYDcomponents.Clear()
            If MyVER >= 12.57 Then
                NR = CInt(GetTextToCharNew(e, n))
                If NR >= 1 Then
                    For I = 0 To NR - 1
                        Dim MS As New HYDstrutComponent
                        MS.FromString(n, e, DIVS, MyVER)
                        HYDcomponents.Add(MS)
                    Next
                End If
            Else
            End If
            LengthPTS.Clear()
            If MyVER >= 17.03 Then
                ' The stored count minus 1 gives the last index, so a count of 0 yields −1 and no
                ' points are read.
                NR = CInt(GetTextToCharNew(e, n, ControlChars.Cr) - 1)
                If NR >= 0 Then
                    For I = 0 To NR
                        Dim MS As New StrutLengthPoint(False)
                        MS.FromString(e, n, MyVER, DIVS)
                        LengthPTS.Add(MS)
                    Next
                End If
            End If
            If MyVER >= 17.15 Then
                Tag = GetTextToCharNew(e, n, ControlChars.Cr)
            Else
                ' Files without a tag get a fresh one from the project's strut counter.
                SetTag(Project3D.CounterNextStrut3D)
            End If
            If MyVER >= 18.16 Then
                Me.AttachedStartPlateTag = GetTextToCharNew(e, n, DIVS)
                Me.AttachedEndPlateTag = GetTextToCharNew(e, n, ControlChars.Cr)
            Else
                Me.AttachedStartPlateTag = "-1" 'FILENOTFOUNDTAG
                Me.AttachedEndPlateTag = "-1" 'FILENOTFOUNDTAG
            End If

            ' Files older than 20.23 have no type field, so rakers become type 1 from the isRaker
            ' flag and all others stay 0.
            GENERALTYPE = 0
            If MyVER >= 20.23 Then

                Me.GENERALTYPE = CInt(GetTextToCharNew(e, n, ControlChars.Cr))
                Me.EndConnectionItemTag = GetTextToCharNew(e, n, ControlChars.Cr)
                Me.OffsetFromEnd = CBool(GetTextToCharNew(e, n, ControlChars.Cr))
            Else
                If isRaker = True Then GENERALTYPE = 1
            End If
        End Sub


    End Class






End Module
