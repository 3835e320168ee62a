' Computes weld lengths for steel connections where a strut or wale beam meets a waler. It also
' builds the plan-view weld drawing position for a connection. Both AdjustWeldLength overloads
' write the length of one existing weld into v.L, picked by the weld's SideIndex and the beam
' type. SetRecommendedWelds builds the whole default weld set through AddOrAdjustMatchingWeld.
' H-type sections in both paths use GetWeldLengthHbeam, and skewed welds are divided by
' |cos(angDIF)|. SetWeldDrawingPathsPlan finds the strut end that touches the waler, shifts it by
' any bearing plate thickness and passes the result to its overload.
Imports System.Data.OleDb
Imports System.Windows.Forms.VisualStyles.VisualStyleElement

Partial Module MOD_SteelConnectionInstance
    Partial Public Class SteelConnectionGenerator

        ''' <summary>
        ''' Handles only StrutSectionType 0; any other section type leaves v untouched.
        ''' ConnectionBeamType chooses the source of the geometry. Type 0 uses the strut's own beam.
        ''' Type 1 uses a UPN connector beam, which only has web welds. Types 2 and 3 use the
        ''' connector beam treated as a flat H section.
        ''' </summary>
        Public Shared Sub AdjustWeldLength(ByRef S3 As Strut3DD, ByRef v As MOD_SteelConnectionData.Weld, ByRef angDIF As Double,
                                           ByRef CI As SteelConnectionInstance, ByRef P3 As Project3D_Deep)
            Dim wl As Double
            'get the Hmax
            Dim Hmax As Double
            ' Hmax caps weld lengths that run across the waler depth: plate girder flange welds,
            ' and the bf-based sides of a flat H section.
            Hmax = CI.ConnectionDepthLimit(P3.WaleSegments, P3.WaleSections, P3)
            If S3.StrutSectionType = 0 Then
                If CI.ConnectionBeamType = 0 Then
                    Select Case P3.Struts(S3.SP_Index).BM.Type
                        Case 1 'round beam
                            Dim beam As SteelBeam = P3.Struts(S3.SP_Index).BM
                            ' Full circumference, stretched by the skew. For D = 0.5 and angDIF =
                            ' 0 this gives π × 0.5 = 1.571; at angDIF = 60° it doubles to 3.142.
                            wl = Math.PI * beam.D / Math.Abs(Math.Cos(angDIF))
                            If v.SideIndex = 0 Then v.L = wl

                            Dim plt As BearingPlate
                            ' The bearing plate is looked up at whichever strut end sits on this
                            ' connection's waler. If a plate is found, the circumference length
                            ' stands.
                            If CI.IsAtStartOfStrut(S3, P3.WaleSegments) = True Then
                                plt = BearingPlate.ReturnPlateBasedOnTag(P3.BearingPlates, S3.AttachedStartPlateTag)
                            Else
                                plt = BearingPlate.ReturnPlateBasedOnTag(P3.BearingPlates, S3.AttachedEndPlateTag)
                            End If
                            If plt Is Nothing Then
                                Dim WL3 As WaleSegment = WaleSegment.ReturnFromTag(P3.WaleSegments, CI.WALER_TAG)
                                ' If the waler tag does not resolve, the method returns with v.L
                                ' as set above.
                                If WL3 Is Nothing Then Return
                                Dim w3 As WaleSection = P3.WaleSections(WL3.WL_Index)
                                Dim ww = w3.BM.bf
                                ' With multiple beams the waler width covers all flanges plus the
                                ' gaps between them. For bf = 0.3, nBeams = 2 and Cclear = 0.1, ww
                                ' = 0.7.
                                If w3.UseMultipleBeams = True Then ww = w3.BM.bf * w3.nBeams + w3.Cclear * (w3.nBeams - 1)
                                ' The arc reduction applies only when the waler is narrower than
                                ' the pipe, so asin(ww/D) stays within its domain. The length it
                                ' produces is written to v.L whatever the side index.
                                If ww < beam.D Then
                                    Dim chordAngle As Double = Math.Abs(Math.Asin(ww / beam.D))
                                    ' Four arcs of radius D/2, each spanning asin(ww/D). For ww =
                                    ' 0.3 and D = 0.4: asin(0.75) = 0.8481, so 4 × 0.8481 × 0.2 =
                                    ' 0.678 before the skew factor.
                                    Dim Len As Double = 4 * chordAngle * beam.D / 2 / Math.Abs(Math.Cos(angDIF))
                                    v.L = Len
                                End If
                            End If
                        Case 2 'plate girder
                            Dim pgCos As Double = Math.Abs(Math.Cos(angDIF))
                            Dim pgFlat As Boolean = P3.Struts(S3.SP_Index).BM.IsFlat
                            Select Case v.SideIndex
                                Case 7
                                    ' Plate girder flange sides 7 and 1 use bf less 6·tP, capped
                                    ' by Hmax. Flanges are skewed and web sides 4 and 10 are not,
                                    ' except on a flat strut, where webs are skewed and flanges
                                    ' are not. Any other side leaves wl at 0, and v.L is then
                                    ' set to 0.
                                    wl = (P3.Struts(S3.SP_Index).BM.bf - 6 * P3.Struts(S3.SP_Index).BM.tP) / If(pgFlat, 1, pgCos)
                                    wl = Math.Min(wl, Hmax)
                                Case 1
                                    wl = (P3.Struts(S3.SP_Index).BM.bf - 6 * P3.Struts(S3.SP_Index).BM.tP) / If(pgFlat, 1, pgCos)
                                    wl = Math.Min(wl, Hmax)
                                Case 4
                                    wl = (P3.Struts(S3.SP_Index).BM.D - 6 * P3.Struts(S3.SP_Index).BM.tP) / If(pgFlat, pgCos, 1)
                                Case 10
                                    wl = (P3.Struts(S3.SP_Index).BM.D - 6 * P3.Struts(S3.SP_Index).BM.tP) / If(pgFlat, pgCos, 1)
                            End Select
                            v.L = wl
                        Case Else 'HEA HEB IPE UPN
                            Dim beam As SteelBeam = P3.Struts(S3.SP_Index).BM
                            ' Sides outside 1 to 12 come back as 0 from GetWeldLengthHbeam, so v.L
                            ' is cleared for them.
                            wl = GetWeldLengthHbeam(beam, v.SideIndex, angDIF, Hmax)

                            v.L = wl
                    End Select
                ElseIf CI.ConnectionBeamType = 1 Then '--Conector beam -UPN-
                    Dim beam As SteelBeam = CI.ConnectorBeam
                    Select Case v.SideIndex
                        Case 4
                            ' Web weld over the full connector depth, skewed. Sides other than 4
                            ' and 10 leave wl at 0, and that 0 is written to v.L.
                            wl = beam.D / Math.Abs(Math.Cos(angDIF))
                        Case 10
                            wl = beam.D / Math.Abs(Math.Cos(angDIF))
                    End Select
                    v.L = wl
                ElseIf CI.ConnectionBeamType = 2 Or CI.ConnectionBeamType = 3 Then
                    Dim beam As SteelBeam = CI.ConnectorBeam
                    ' Forcing IsFlat selects the flat branch of GetWeldLengthHbeam. There, sides
                    ' 1, 3, 5, 7, 9 and 11 are capped by Hmax.
                    beam.IsFlat = True
                    wl = GetWeldLengthHbeam(beam, v.SideIndex, angDIF, Hmax)
                    v.L = wl
                End If
            End If
        End Sub
        ''' <summary>
        ''' Wale counterpart of the strut overload. It handles only WalerSectionType 0 and always
        ''' uses the wale section's own beam.
        ''' </summary>
        Public Shared Sub AdjustWeldLength(ByRef S3 As WaleSegment, ByRef v As MOD_SteelConnectionData.Weld, ByRef angDIF As Double,
                                           ByRef CI As SteelConnectionInstance, ByRef P3 As Project3D_Deep)
            Dim wl As Double
            'get the Hmax
            Dim Hmax As Double
            Hmax = CI.ConnectionDepthLimit(P3.WaleSegments, P3.WaleSections, P3)
            If S3.WalerSectionType = 0 Then
                Dim beam As SteelBeam = P3.WaleSections(S3.WL_Index).BM
                Select Case beam.Type
                    ' Round wale sections get no length here, so v.L keeps its previous value.
                    Case 1 'round beam
                    Case 2 'plate girder
                        Select Case v.SideIndex
                            Case 7
                                wl = (beam.bf - 6 * beam.tP) / Math.Abs(Math.Cos(angDIF))
                                wl = Math.Min(wl, Hmax)
                            Case 1
                                wl = (beam.bf - 6 * beam.tP) / Math.Abs(Math.Cos(angDIF))
                                wl = Math.Min(wl, Hmax)
                            Case 4
                                ' Web welds on a wale plate girder are never skewed. Only flange
                                ' sides 7 and 1 are divided by |cos(angDIF)| and capped by Hmax.
                                wl = beam.D - 6 * beam.tP
                            Case 10
                                wl = beam.D - 6 * beam.tP
                        End Select
                        v.L = wl
                    Case Else 'HEA HEB IPE UPN
                        wl = GetWeldLengthHbeam(beam, v.SideIndex, angDIF, Hmax)

                        v.L = wl
                End Select

            End If
        End Sub
        ''' <summary>
        ''' Maps an H/UPN side index to a weld length. Sides 1 and 7 are full flanges (bf). Sides 2,
        ''' 6, 8 and 12 are flange thicknesses (tf). Sides 3, 5, 9 and 11 are half flanges less the
        ''' root radius k. Sides 4 and 10 are web welds. Any other index returns 0.
        ''' </summary>
        Public Shared Function GetWeldLengthHbeam(ByRef bms As SteelBeam, ByRef SideIndex As Integer, ByRef angDIF As Double, ByRef Hmax As Double) As Double
            Dim wl As Double
            ' On a flat beam the flange-width welds lie across the waler and are capped by Hmax,
            ' while the thickness and web welds carry the skew. The non-flat branch reverses which
            ' sides are skewed.
            If bms.IsFlat = True Then
                Select Case SideIndex
                    Case 1
                        wl = bms.bf
                        wl = Math.Min(wl, Hmax)
                    Case 2
                        wl = bms.tf / Math.Abs(Math.Cos(angDIF))
                    Case 3
                        ' Half of the capped flange less k. For bf = 0.3, Hmax = 0.25 and k =
                        ' 0.03: 0.125 − 0.03 = 0.095.
                        wl = Math.Min(bms.bf, Hmax) / 2 - bms.k
                    Case 4
                        wl = (bms.D - 2 * bms.k) / Math.Abs(Math.Cos(angDIF))
                    Case 5
                        wl = Math.Min(bms.bf, Hmax) / 2 - bms.k
                    Case 6
                        wl = bms.tf / Math.Abs(Math.Cos(angDIF))
                    Case 7
                        wl = Math.Min(bms.bf, Hmax)
                    Case 8
                        wl = bms.tf / Math.Abs(Math.Cos(angDIF))
                    Case 9
                        wl = Math.Min(bms.bf, Hmax) / 2 - bms.k
                    Case 10
                        wl = (bms.D - 2 * bms.k) / Math.Abs(Math.Cos(angDIF))
                    Case 11
                        wl = Math.Min(bms.bf, Hmax) / 2 - bms.k
                    Case 12
                        wl = bms.tf / Math.Abs(Math.Cos(angDIF))
                End Select
            Else
                Select Case SideIndex
                    Case 1
                        wl = bms.bf / Math.Abs(Math.Cos(angDIF))
                    Case 2
                        wl = bms.tf
                    Case 3
                        wl = (bms.bf / 2 - bms.k) / Math.Abs(Math.Cos(angDIF))
                    Case 4
                        ' The web length uses the beam's stored T, whereas the flat branch derives
                        ' it as D − 2k.
                        wl = bms.T
                    Case 5
                        wl = (bms.bf / 2 - bms.k) / Math.Abs(Math.Cos(angDIF))
                    Case 6
                        wl = bms.tf
                    Case 7
                        wl = bms.bf
                    Case 8
                        wl = bms.tf
                    Case 9
                        wl = (bms.bf / 2 - bms.k) / Math.Abs(Math.Cos(angDIF))
                    Case 10
                        wl = bms.T
                    Case 11
                        wl = (bms.bf / 2 - bms.k) / Math.Abs(Math.Cos(angDIF))
                    Case 12
                        wl = bms.tf
                End Select
            End If
            Return wl
        End Function
        ''' <summary>
        ''' Returns a point Lpos along N1→N2 measured against the plan distance, then moves it
        ''' sideways by OFFSET at the line's angle minus 90°. Z is interpolated with the same ratio,
        ''' but it gets no offset. For Lpos = 1 on a plan length of 4, the point lies a quarter of
        ''' the way along. If N1 and N2 coincide in plan, L is 0 and the coordinates come out
        ''' non-finite.
        ''' </summary>
        Public Shared Function ProjectionNode(ByRef N1 As NODE, ByRef N2 As NODE,
                                      ByRef Lpos As Double, ByRef OFFSET As Double) As NODE
            Dim PR As NODE
            Dim a1, L As Double
            a1 = Mod_Math.FindAnglefromX(N1, N2) - Math.PI / 2
            L = Mod_Math.Node_DistancePlan(N1, N2)
            PR.X = N1.X + (N2.X - N1.X) * Lpos / L
            PR.Y = N1.Y + (N2.Y - N1.Y) * Lpos / L
            PR.Z = N1.Z + (N2.Z - N1.Z) * Lpos / L
            PR.X += Math.Cos(a1) * OFFSET
            PR.Y += Math.Sin(a1) * OFFSET
            Return PR
        End Function
        ''' <summary>
        ''' Creates or updates the default welds for a strut connection. Each call to
        ''' AddOrAdjustMatchingWeld passes a length and a side index. Unlike AdjustWeldLength, this
        ''' path applies no Hmax caps. Any nonzero ConnectionBeamType takes the connector beam as a
        ''' flat section.
        ''' </summary>
        Public Shared Sub SetRecommendedWelds(ByRef v As SteelConnectionInstance, ByRef S3 As Strut3DD, ByRef AngDIF As Double, ByRef P3 As Project3D_Deep)
            Dim wlength As Double
            If S3.StrutSectionType = 0 Then
                Dim beam As SteelBeam
                If v.ConnectionBeamType = 0 Then
                    beam = P3.Struts(S3.SP_Index).BM
                Else
                    beam = v.ConnectorBeam
                    beam.IsFlat = True
                End If
                Select Case beam.Type
                    Case 1
                        wlength = Math.PI * beam.D / Math.Abs(Math.Cos(AngDIF))
                        Dim plt As BearingPlate
                        If v.IsAtStartOfStrut(S3, P3.WaleSegments) = True Then
                            plt = BearingPlate.ReturnPlateBasedOnTag(P3.BearingPlates, S3.AttachedStartPlateTag)
                        Else
                            plt = BearingPlate.ReturnPlateBasedOnTag(P3.BearingPlates, S3.AttachedEndPlateTag)
                        End If
                        If plt Is Nothing Then
                            Dim WL3 As WaleSegment = WaleSegment.ReturnFromTag(P3.WaleSegments, v.WALER_TAG)
                            ' An unresolved waler tag returns before any weld is added, so not
                            ' even the round weld is created.
                            If WL3 Is Nothing Then Return
                            Dim w3 As WaleSection = P3.WaleSections(WL3.WL_Index)
                            Dim ww = w3.BM.bf
                            If w3.UseMultipleBeams = True Then ww = w3.BM.bf * w3.nBeams + w3.Cclear * (w3.nBeams - 1)
                            If ww < beam.D Then
                                Dim chordAngle As Double = Math.Abs(Math.Asin(ww / beam.D))
                                Dim Len As Double = 4 * chordAngle * beam.D / 2 / Math.Abs(Math.Cos(AngDIF))
                                wlength = Len
                            End If
                        End If

                        ' Round sections get a single weld on side 0, the only call here that
                        ' passes True.
                        v.AddOrAdjustMatchingWeld(wlength, 0, True)
                    Case 2
                        If beam.IsFlat = True Then 'strut is flat
                            ' A flat plate girder keeps its flange welds unskewed and skews its
                            ' web welds. The Else branch does the opposite, matching
                            ' AdjustWeldLength's pgFlat logic.
                            wlength = beam.bf - 6 * beam.tP
                            v.AddOrAdjustMatchingWeld(wlength, 7, False)
                            v.AddOrAdjustMatchingWeld(wlength, 1, False)
                            wlength = (beam.D - 6 * beam.tP) / Math.Abs(Math.Cos(AngDIF))
                            v.AddOrAdjustMatchingWeld(wlength, 4, False)
                            v.AddOrAdjustMatchingWeld(wlength, 10, False)
                        Else 'strut flange flat is orthogonal to walers
                            wlength = (beam.bf - 6 * beam.tP) / Math.Abs(Math.Cos(AngDIF))
                            v.AddOrAdjustMatchingWeld(wlength, 7, False)
                            v.AddOrAdjustMatchingWeld(wlength, 1, False)
                            wlength = beam.D - 6 * beam.tP
                            v.AddOrAdjustMatchingWeld(wlength, 4, False)
                            v.AddOrAdjustMatchingWeld(wlength, 10, False) 'for B and D faces
                        End If
                    Case Else 'other beams
                        ' T is reset to the clear web depth D − 2k before it is used, so the
                        ' stored T of the section does not affect these lengths.
                        beam.T = beam.D - 2 * beam.k
                        ' The flat layout adds sides 7, 1, 10, 9 and 11. The non-flat layout adds
                        ' 7, 10, 4, 3 and 5. The two sets differ, so switching orientation changes
                        ' which welds get adjusted.
                        If beam.IsFlat = True Then 'strut is flat
                            wlength = beam.bf
                            v.AddOrAdjustMatchingWeld(wlength, 7, False)
                            v.AddOrAdjustMatchingWeld(wlength, 1, False)
                            wlength = beam.T / Math.Abs(Math.Cos(AngDIF))
                            v.AddOrAdjustMatchingWeld(wlength, 10, False)
                            wlength = beam.bf / 2 - beam.k
                            v.AddOrAdjustMatchingWeld(wlength, 9, False)
                            v.AddOrAdjustMatchingWeld(wlength, 11, False)
                        Else  'strut flange flat is orthogonal to walers
                            wlength = beam.bf / Math.Abs(Math.Cos(AngDIF))
                            v.AddOrAdjustMatchingWeld(wlength, 7, False)
                            wlength = beam.T
                            '--additional plate right
                            v.AddOrAdjustMatchingWeld(wlength, 10, False)
                            '--second plate left
                            v.AddOrAdjustMatchingWeld(wlength, 4, False)
                            wlength = (beam.bf / 2 - beam.k) / Math.Abs(Math.Cos(AngDIF))
                            v.AddOrAdjustMatchingWeld(wlength, 3, False)
                            v.AddOrAdjustMatchingWeld(wlength, 5, False)
                        End If
                End Select
            End If
        End Sub
        ''' <summary>
        ''' Works out the plan-view anchor node for this connection's welds and delegates the
        ''' drawing paths to the overload. Any exception during the lookups is caught and discarded,
        ''' so nothing is passed on in that case.
        ''' </summary>
        Public Shared Sub SetWeldDrawingPathsPlan(ByRef C As SteelConnectionInstance, ByRef P3 As Project3D_Deep)
            Try
                Dim wale As WaleSegment = WaleSegment.ReturnFromTag(P3.WaleSegments, C.WALER_TAG)
                Dim WL As List(Of NODE) = New List(Of NODE) 'get the walaer centerline
                WL = wale.GetStartEndNodes(P3.NODES, P3.NODES_VAR, P3.WallPerimeters)
                Dim Strt As Strut3DD = Strut3DD.ReturnFromTag(P3.Struts3D, C.STRUT_TAG)
                Dim strutAngleFromHorizontal As Double = RAD(C.AngHOR)
                Dim STR As List(Of NODE) = New List(Of NODE)  'get the centerline of the strut
                Dim ISUSE1 As Boolean = True
                ' STR(0) and STR(1) are the strut's start and end centreline nodes. WL likewise
                ' holds the waler's two end nodes used for its direction.
                STR = Strt.GetStartEndNodes(0, P3.NODES, MOD_3D_Project.Project3D.GeneralInfo, P3.WaleSegments, False, P3, False, False)
                ' The strut's end node is used instead of its start only when the strut is
                ' GENERALTYPE 0, uses a second wale, and this connection's waler is that second
                ' wale.
                If Strt.GENERALTYPE = 0 Then
                    If Strt.UseWaleN2 = True Then
                        If C.WALER_TAG = P3.WaleSegments(Strt.WL2_Index).Tag Then ISUSE1 = False
                    End If
                End If

                Dim StrutNode As NODE
                If ISUSE1 = True Then
                    StrutNode = STR(0)
                Else
                    StrutNode = STR(1)
                End If

                Dim AngleWL As Double = FindAnglefromX(WL(0), WL(1)) 'calcs the angle of the horizontal line of the walaer
                Dim AngleSTR As Double = FindAnglefromX(STR(0), STR(1)) 'calcs the angle of the horizontal line of the strut centerline
                ' Node2 keeps the un-offset centreline node; StrutNode may be moved by the bearing
                ' plate below.
                Dim Node2 As NODE = StrutNode
                If ISUSE1 = True Then
                    ' A tag of length 2 or less is taken as no plate attached.
                    If Strt.AttachedStartPlateTag.Length > 2 Then
                        Dim plt = BearingPlate.ReturnPlateBasedOnTag(P3.BearingPlates, Strt.AttachedStartPlateTag)
                        If plt IsNot Nothing Then
                            Dim OFFx As Double
                            ' OFFx starts at 0, so this sets it to the plate thickness t1 scaled
                            ' by ConvDX.
                            OFFx += plt.t1 * Project3D.GeneralInfo.ConvDX
                            ' Shifts the node perpendicular to the waler line (waler angle − 90°)
                            ' by the plate thickness. The welds are then drawn on the plate face,
                            ' not at the waler.
                            StrutNode = OffSetNodeObj(STR(0), OFFx, AngleWL - Math.PI / 2, 0)
                        End If
                    End If
                Else
                    If Strt.AttachedEndPlateTag.Length > 2 Then
                        Dim plt = BearingPlate.ReturnPlateBasedOnTag(P3.BearingPlates, Strt.AttachedEndPlateTag)
                        If plt IsNot Nothing Then
                            Dim OFFx As Double
                            OFFx += plt.t1 * Project3D.GeneralInfo.ConvDX
                            StrutNode = OffSetNodeObj(STR(1), OFFx, AngleWL - Math.PI / 2, 0)
                        End If
                    End If
                End If
                ' The overload receives both nodes: StrutNode, which may be offset, and Node2, the
                ' raw centreline node. It also gets the waler angle and the connection's
                ' horizontal angle in radians.
                SetWeldDrawingPathsPlan(C, Strt, strutAngleFromHorizontal, ISUSE1, Project3D.GeneralInfo, AngleWL, StrutNode, wale, Node2, P3)

            Catch ex As Exception
            End Try
        End Sub

    End Class
End Module
