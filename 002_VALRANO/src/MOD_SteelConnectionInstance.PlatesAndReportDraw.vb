' Sizes and reuses bearing and cover plates for steel strut-to-wale connections, copies a
' prototype connection's settings onto matching connections, finds the plan reference point where
' one wale meets another, and draws a connection plan for reports. Plate sizing takes a width and
' length from the strut or connector beam, pads them and rounds them up. It then asks
' BearingPlate.ReturnListOfMatchingPlates for a fitting plate in the shared plate list, and only
' appends a new plate when none fits, so connections of similar size share one plate by tag. A
' strut plate tag is stored on the strut end where the connection sits, while a stub cover plate
' tag is stored on the connection itself; DrawForReport reads both back to draw the plates.
' Drawing moves and rotates a clone of the connection into a frame where the host wale runs
' vertically.
Imports ValraNo.MODgraphs

Partial Module MOD_SteelConnectionInstance

    Partial Public Class SteelConnectionGenerator
        ''' <summary>
        ''' Returns the plan point used as the reference for a wale-to-wale connection between W and
        ''' S3. It is built from W's start and end nodes and skewed by the connection's horizontal
        ''' angle. Each GetStartEndNodes list is indexed at 0 and 1, so both must hold two nodes.
        ''' </summary>
        Public Shared Function ReturnReferenceNodeWaleToWale(ByRef v As SteelConnectionInstance, ByRef S3 As WaleSegment, ByRef W As WaleSegment, ByRef MyI As ProjectInformation,
                                                                  ByRef NN() As NODE,
                                                                  ByRef NV() As NODE_VAR, ByRef WP As List(Of WallPerimeter), ByRef WLS() As WaleSection, ByRef P3 As Project3D_Deep) As NODE
            Dim L2 As New List(Of NODE)
            L2 = W.GetStartEndNodes(NN, NV, WP)
            Dim MyNewNode As NODE
            Dim MyAngle1 As Double
            Dim MyAngle2 As Double
            '---------------------------------------------------------
            Dim [mE] As List(Of NODE) = W.GetStartEndNodes(NN, NV, WP)
            Dim mS As List(Of NODE) = S3.GetStartEndNodes(NN, NV, WP)
            Dim MyAnglex As Double
            Dim SameCoord As Boolean
            ' Each wale's plan direction from FindAnglefromX is later passed to Cos and Sin, so it
            ' is used in radians.
            MyAngle1 = FindAnglefromX([mE](0), [mE](1))
            MyAngle2 = FindAnglefromX(mS(0), mS(1))
            'Angle X+ to X- (horizontal)
            MyAnglex = v.AngHOR * Math.PI / 180

            ' W's start counts as shared with S3 when its X and Y equal either end of S3 after
            ' rounding to three decimals; Z is not compared.
            If Math.Round([mE](0).X, 3) = Math.Round(mS(0).X, 3) And Math.Round([mE](0).Y, 3) = Math.Round(mS(0).Y, 3) Then
                SameCoord = True
            End If
            If Math.Round([mE](0).X, 3) = Math.Round(mS(1).X, 3) And Math.Round([mE](0).Y, 3) = Math.Round(mS(1).Y, 3) Then
                SameCoord = True
            End If

            '--------------------
            '*************************************************
            'Parametrize Connection at END OF WALE 1, on Strut side.
            Dim EW1 As Double = W.Return_MyPlanWidth(WLS, P3.HydraulicWalers, W.WL_Index, P3)
            ' EW1 is W's plan width and EW2 is S3's. Lengths below are divided by |cos(AngHOR)|
            ' because a section crossed at an angle shows a longer cut in plan; at 60° the factor
            ' is 2, and near 90° it grows without bound.
            Dim EW2 As Double = S3.Return_MyPlanWidth(WLS, P3.HydraulicWalers, S3.WL_Index, P3)
            Dim H1 As SteelBeam = WLS(S3.WL_Index).BM
            ' L1 is S3's beam depth converted with ConvDX and skewed. With D = 12, ConvDX = 1 and
            ' AngHOR = 0, it is 12.
            Dim L1 As Double = H1.D * MyI.ConvDX / Math.Abs(Math.Cos(MyAnglex))
            ' O1 is half of S3's skewed plan width.
            Dim O1 As Double = EW2 * 0.5 / Math.Abs(Math.Cos(MyAnglex))

            Dim myP As NODE
            ' A shared start point is used as it is; otherwise the start is W's end node, passed
            ' to OffSetNodeObj with -L1 along W's direction.
            If SameCoord Then
                myP = [mE](0)
                MyNewNode.X = myP.X : MyNewNode.Y = myP.Y : MyNewNode.Z = myP.Z
            Else


                myP = OffSetNodeObj([mE](1), -L1, MyAngle1, 0)
                MyNewNode.X = myP.X : MyNewNode.Y = myP.Y : MyNewNode.Z = myP.Z
            End If

            ' Half of S3's skewed width is added along W's direction, then W's full skewed width
            ' along S3's direction, while Z stays as taken from the start point. Example: AngHOR =
            ' 0, EW2 = 10, EW1 = 8, MyAngle1 = 0, MyAngle2 = π/2 move X by 5 and Y by 8.
            MyNewNode.X += O1 * Math.Cos(MyAngle1) : MyNewNode.Y += O1 * Math.Sin(MyAngle1)
            MyNewNode.X += EW1 / Math.Abs(Math.Cos(MyAnglex)) * Math.Cos(MyAngle2) : MyNewNode.Y += EW1 / Math.Abs(Math.Cos(MyAnglex)) * Math.Sin(MyAngle2)

            '*************************************************
            Return MyNewNode
        End Function
        ''' <summary>
        ''' Every connection in cl shares P3.BearingPlates, so plates found or created for earlier
        ''' connections can be matched by later ones; unit data always comes from
        ''' Project3D.GeneralInfo.
        ''' </summary>
        Public Shared Sub AttachPlatesToAllStrutConnections(ByRef cl As List(Of SteelConnectionInstance), ByRef P3 As Project3D_Deep)
            For Each v In cl
                AttachPlateToStrutConnection(v, Project3D.GeneralInfo, P3.BearingPlates, P3)
            Next
        End Sub
        ''' <summary>
        ''' Finds or creates the bearing plate for a strut that bears straight on the wale, and
        ''' stores its tag on that strut end. It returns early when STRUT_TAG_TYPE is not 0, when
        ''' the strut's GENERALTYPE is not SP_Type, or when ConnectionBeamType is above 0. tPreffer
        ''' above 0 sets the thickness of a newly created plate only.
        ''' </summary>
        Public Shared Sub AttachPlateToStrutConnection(ByRef v As SteelConnectionInstance, ByRef MyI As ProjectInformation, ByRef PL As List(Of BearingPlate), ByRef P3 As Project3D_Deep, Optional ByVal tPreffer As Double = 0)
            If v.STRUT_TAG_TYPE <> 0 Then Exit Sub
            Dim strt1 As Strut3DD = Strut3DD.ReturnFromTag(P3.Struts3D, v.STRUT_TAG)
            If strt1.GENERALTYPE <> SteelConnectionInstance.MyConnectionTypes.SP_Type Then Exit Sub
            If v.ConnectionBeamType > 0 Then Exit Sub


            ' Plate size is driven by the strut section's beam, not the wale's.
            Dim BM As SteelBeam = P3.Struts(strt1.SP_Index).BM
            Dim rangeMin As Double
            Dim rangeK1 As Double
            Dim rangeMax As Double
            Dim rangeK2 As Double
            Dim L1 As Double
            Dim L2 As Double

            ' RoundingGap is 4 unless UnitSystem is above eUNIT_SYSTEM.US, in which case it is
            ' 0.05 * ConvLD. The rounding step is always a quarter of the gap, TempAllLength half
            ' of it and TempExcessL one and a quarter, so the default gap gives 1, 2 and 5.
            Dim RoundingGap As Double = 4.0#
            Dim MyRoundingInterVal As Double   '[IN] All values will be rounded up to multiple of this, ie. 1
            MyRoundingInterVal = 1.0# 'CMath (of default Units) 'CMath (SI) : *0.25
            If MyI.UnitSystem > eUNIT_SYSTEM.US Then
                RoundingGap = 0.05 * MyI.ConvLD 'US Customary
            End If
            'Provide 2" (or 5cm) more than Width
            MyRoundingInterVal = RoundingGap / 4
            'Tolerance to qualify as same Thickness of Plates, 2"(or 5cm)
            Dim TempAllLength As Double = 0.5 * RoundingGap

            ' Both tolerances go straight to ReturnListOfMatchingPlates.
            Dim TempExcessL As Double = 1.25 * RoundingGap

            ' L1 is paired with AngVER and L2 with AngHOR, each dividing a beam dimension by |cos|
            ' of its angle so a skewed cut gets a longer plate. Type 1 uses D for both; type 2
            ' uses bf for L1 and D for L2 when IsFlat, and the reverse otherwise. Any other Type
            ' leaves both at 0, so the plate is just the gap.
            Select Case BM.Type
                Case 1
                    L1 = BM.D / Math.Abs(Math.Cos(RAD(v.AngVER)))
                    L2 = BM.D / Math.Abs(Math.Cos(RAD(v.AngHOR)))
                Case 2
                    If BM.IsFlat Then
                        L1 = BM.bf / Math.Abs(Math.Cos(RAD(v.AngVER)))
                        L2 = BM.D / Math.Abs(Math.Cos(RAD(v.AngHOR)))
                    Else
                        L1 = BM.D / Math.Abs(Math.Cos(RAD(v.AngVER)))
                        L2 = BM.bf / Math.Abs(Math.Cos(RAD(v.AngHOR)))
                    End If

            End Select
            ' Example in default units: Type 1, D = 12, AngVER = 0, AngHOR = 30° give L1 = 12 and
            ' L2 = 13.856. With the gap added these are 16 and 17.856, which round up to 16 and
            ' 18, so rangeMin = 20 and rangeMax = 22.
            L1 = L1 + RoundingGap
            L2 = L2 + RoundingGap

            L1 = RoundNumberUpToInterval(L1, MyRoundingInterVal)
            rangeMin = L1 + RoundingGap
            L2 = RoundNumberUpToInterval(L2, MyRoundingInterVal)
            rangeMax = L2 + RoundingGap

            ' Indices into PL of plates within these ranges and tolerances; only the first is
            ' used.
            Dim MatchsList As List(Of Integer) =
                BearingPlate.ReturnListOfMatchingPlates(PL, L1, rangeMin, L2, rangeMax, TempAllLength, TempExcessL)
            Dim Plate As BearingPlate

            ' A matched plate is shared with every connection already pointing at it; only its
            ' ShapeType is reset to 1.
            If MatchsList.Count > 0 Then
                Plate = PL(MatchsList(0))
                Plate.ShapeType = 1
            Else
                ' A new plate keeps the rounded sizes and takes tPreffer or the strut beam's tP
                ' rounded up to the same step. Its name is built as PL16x18x followed by the
                ' thickness, and it is appended to the shared list so later connections can match
                ' it.
                Plate = New BearingPlate(True)
                Plate.B = L1
                Plate.Btop = L2

                If tPreffer > 0 Then
                    Plate.t1 = tPreffer
                Else
                    Plate.t1 = RoundNumberUpToInterval(BM.tP, MyRoundingInterVal)
                End If

                Plate.ShapeType = 1  'soon lets focus on PolyLine
                Plate.Name = "PL" & L1 & "x" & L2 & "x" & Plate.t1

                PL.Add(Plate)
            End If

            ' The tag goes on the strut end this connection sits at, replacing any tag already
            ' stored there.
            If v.IsAtStartOfStrut(strt1, P3.WaleSegments) Then
                strt1.AttachedStartPlateTag = Plate.TAG
            Else
                strt1.AttachedEndPlateTag = Plate.TAG
            End If

            ' Weld drawing paths for the connection are rebuilt after the plate tag is stored.
            SetWeldDrawingPathsPlan(v, P3)
        End Sub
        ''' <summary>
        ''' Finds or creates a stub cover plate and stores its tag in v.CoverPlateTag. It uses the
        ''' same gap, step and tolerances as AttachPlateToStrutConnection, but with no angle
        ''' division. Each side is widened to cover the connector beam: type 1 compares the
        ''' connector's tw with L1, every other type its bf, and L2 is compared with its D. It
        ''' returns early only when STRUT_TAG_TYPE is not 0.
        ''' </summary>
        Public Shared Sub GenerateOrMatchStubCoverPlate(ByRef v As SteelConnectionInstance, ByRef MyI As ProjectInformation, ByRef PL As List(Of BearingPlate), ByRef P3 As Project3D_Deep, Optional ByVal tPreffer As Double = 0)
            If v.STRUT_TAG_TYPE <> 0 Then Exit Sub
            Dim strt1 As Strut3DD = Strut3DD.ReturnFromTag(P3.Struts3D, v.STRUT_TAG)
            Dim BM As SteelBeam = P3.Struts(strt1.SP_Index).BM
            Dim rangeMin As Double
            Dim rangeK1 As Double
            Dim rangeMax As Double
            Dim rangeK2 As Double
            Dim L1 As Double
            Dim L2 As Double

            Dim RoundingGap As Double = 4.0#
            Dim MyRoundingInterVal As Double   '[IN] All values will be rounded up to multiple of this, ie. 1
            MyRoundingInterVal = 1.0# 'CMath (of default Units) 'CMath (SI) : *0.25
            If MyI.UnitSystem > eUNIT_SYSTEM.US Then
                RoundingGap = 0.05 * MyI.ConvLD 'US Customary
            End If
            'Provide 2" (or 5cm) more than Width
            MyRoundingInterVal = RoundingGap / 4
            'Tolerance to qualify as same Thickness of Plates, 2"(or 5cm)
            Dim TempAllLength As Double = 0.5 * RoundingGap

            Dim TempExcessL As Double = 1.25 * RoundingGap

            Select Case BM.Type
                Case 1
                    L1 = BM.D
                    L2 = BM.D
                Case 2
                    If BM.IsFlat Then
                        L1 = BM.bf
                        L2 = BM.D
                    Else
                        L1 = BM.D
                        L2 = BM.bf
                    End If

            End Select

            Dim MatchsList As List(Of Integer)
            Dim Plate As BearingPlate
            Select Case v.ConnectionBeamType
                Case 1
                    ' Example in default units: strut Type 1 with D = 10 and a type 1 connector
                    ' with tw = 0.5 and D = 14 give L1 = 10 and L2 = 14, which become 14 and 18
                    ' after the gap and rounding.
                    L1 = Math.Max(L1, v.ConnectorBeam.tw)
                    L2 = Math.Max(L2, v.ConnectorBeam.D)
                Case Else

                    L1 = Math.Max(L1, v.ConnectorBeam.bf)
                    L2 = Math.Max(L2, v.ConnectorBeam.D)
            End Select

            L1 = L1 + RoundingGap
            L2 = L2 + RoundingGap

            L1 = RoundNumberUpToInterval(L1, MyRoundingInterVal)
            rangeMin = L1 + RoundingGap
            L2 = RoundNumberUpToInterval(L2, MyRoundingInterVal)
            rangeMax = L2 + RoundingGap

            MatchsList = BearingPlate.ReturnListOfMatchingPlates(PL, L1, rangeMin, L2, rangeMax, TempAllLength, TempExcessL)

            ' Matching and creation follow the strut plate rules; a new plate's default thickness
            ' again comes from the strut beam's tP.
            If MatchsList.Count > 0 Then
                Plate = PL(MatchsList(0))
                Plate.ShapeType = 1
            Else
                Plate = New BearingPlate(True)
                Plate.B = L1
                Plate.Btop = L2

                If tPreffer > 0 Then
                    Plate.t1 = tPreffer
                Else
                    Plate.t1 = RoundNumberUpToInterval(BM.tP, MyRoundingInterVal)
                End If

                Plate.ShapeType = 1  'soon lets focus on PolyLine
                Plate.Name = "PL" & L1 & "x" & L2 & "x" & Plate.t1

                PL.Add(Plate)
            End If

            ' The tag is kept on the connection, which is where DrawForReport looks for it for
            ' connector type 3.
            v.CoverPlateTag = Plate.TAG

        End Sub
        ''' <summary>
        ''' Calls the prototype's CopyProperties for every other connection in vl on the same strut
        ''' section index, then rebuilds weld paths and, when the prototype has stiffeners, the
        ''' target's stiffeners. Nothing happens unless the prototype's strut exists and has
        ''' StrutSectionType 0. A target must have a different NAME, STRUT_TAG_TYPE equal to
        ''' SP_Type, and an existing strut with StrutSectionType 0 and the same SP_Index.
        ''' </summary>
        Public Shared Sub MatchStrutConnections(ByRef PROTOTYPE As SteelConnectionInstance, ByRef vl As List(Of SteelConnectionInstance), ByRef MyI As ProjectInformation, ByRef PL As List(Of BearingPlate), ByRef P3 As Project3D_Deep)

            Dim mystrt As Strut3DD = Strut3DD.ReturnFromTag(P3.Struts3D, PROTOTYPE.STRUT_TAG)
            If mystrt Is Nothing Then Exit Sub
            If mystrt.StrutSectionType <> 0 Then Exit Sub

            Dim SP_Index As Integer = mystrt.SP_Index
            For Each v As SteelConnectionInstance In vl
                If Not v.NAME = PROTOTYPE.NAME Then
                    If v.STRUT_TAG_TYPE = SteelConnectionInstance.MyConnectionTypes.SP_Type Then
                        Dim strt As Strut3DD = Strut3DD.ReturnFromTag(P3.Struts3D, v.STRUT_TAG)
                        If Not strt Is Nothing Then
                            If strt.StrutSectionType = 0 Then
                                Dim SP2_Index As Integer = strt.SP_Index
                                If SP2_Index = SP_Index Then
                                    PROTOTYPE.CopyProperties(v)
                                    SetWeldDrawingPathsPlan(v, P3)

                                    If PROTOTYPE.Stiffeners.Count > 0 Then


                                        ' Stiffeners are placed on the target's own wale, looked
                                        ' up by its WALER_TAG.
                                        Dim WF1 As WaleSegment = WaleSegment.ReturnFromTag(P3.WaleSegments, v.WALER_TAG)

                                        ' Continue_CoverPlates is passed as False only when the
                                        ' strut is SP_Type, uses a second wale, and this
                                        ' connection's wale is that second wale; otherwise it is
                                        ' True.
                                        Dim Continue_CoverPlates As Boolean = True
                                        Dim UseWaleList As New List(Of String)
                                        If strt.GENERALTYPE = SteelConnectionInstance.MyConnectionTypes.SP_Type Then

                                            If strt.UseWaleN2 Then
                                                If v.WALER_TAG = P3.WaleSegments(strt.WL2_Index).Tag Then
                                                    Continue_CoverPlates = False
                                                End If
                                            End If

                                        End If
                                        ' PROP_E is half of the wale's flange width minus its web
                                        ' thickness; bf = 12 and tw = 0.5 give 5.75.
                                        Dim PROP_E As Double = 0.5 * (P3.WaleSections(WF1.WL_Index).BM.bf - P3.WaleSections(WF1.WL_Index).BM.tw)

                                        ' Only the first prototype stiffener's T and Weld are
                                        ' used, however many there are.
                                        SetStiffeners(v, WF1, strt, P3.WallPerimeters, P3.NODES, P3.NODES_VAR, Continue_CoverPlates, P3.WaleSegments, MyI, PROTOTYPE.Stiffeners(0).T, PROTOTYPE.Stiffeners(0).Weld, PROP_E, P3)

                                    End If

                                End If
                            End If
                        End If
                    End If
                End If
            Next
        End Sub

    End Class

    Partial Public Class SteelConnectionDraw
        ''' <summary>
        ''' Draws a plan view of one connection for a report. The host wale is drawn vertically
        ''' across the graph's Y range, the strut or second wale leaves at AngHOR near the origin,
        ''' and the connection details and weld notes are drawn on top. It draws nothing when
        ''' WALER_TAG matches no segment.
        ''' </summary>
        Public Shared Sub DrawForReport(ByRef CI As SteelConnectionInstance, ByRef g As Drawing.Graphics, ByRef MyG As GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyN As Integer, ByRef ShowStressChecks As Boolean, ByRef MyI As ProjectInformation, OptDrawBlackWhite As Boolean, ByRef P3 As Project3D_Deep)

            Dim pt_1_Wale As NODE
            Dim pt_2_Wale As NODE
            Dim pt_End1 As NODE
            Dim pt_End2 As NODE
            Dim pt_O2 As NODE
            Dim pt_1_Cover As NODE
            Dim pt_1_Segm As NODE
            Dim pt_2_Segm As NODE
            Dim pt_1_SegB As NODE
            Dim pt_End3 As NODE

            Dim MyAng2 As Double
            Dim MyAng1 As Double
            Dim SameCoord As Boolean

            Dim WF1 As WaleSegment = WaleSegment.ReturnFromTag(P3.WaleSegments, CI.WALER_TAG)
            If WF1 Is Nothing Then Exit Sub


            ' The wale's plan angle in radians, used later as π/2 − TanACW to rotate the
            ' connection into the frame where this wale is drawn vertically.
            Dim TanACW As Double = WF1.GetHorizontalAngleRAD(P3.NODES, P3.NODES_VAR, P3.WallPerimeters, False)
            Dim WL1 As WaleSection = P3.WaleSections(WF1.WL_Index)
            Dim mWidth As Double = WL1.BM.D * 2 * MyI.ConvDX


            Dim ScX As Double = MyG.ScaleX
            Dim iScX As Double = MyI.ConvDX * ScX
            Dim sAngle As Double = 90
            ' O1 is half the wale depth in drawing units; the wale line is placed at X = -O1, half
            ' a depth left of the X = 0 line where the attached member starts.
            Dim O1 As Double = 0.5 * P3.WaleSections(WF1.WL_Index).BM.D * MyI.ConvDX

            pt_1_Wale.Y = MyG.Ymin
            pt_2_Wale.Y = MyG.Ymax

            Dim SAC As SteelConnectionInstance

            ' Later moves and rotations are applied to SAC, not CI.
            SAC = CI.Clone

            Select Case CI.STRUT_TAG_TYPE

                Case SteelConnectionInstance.MyConnectionTypes.SP_Type
                    'Draw STRUT----------------------------------------------
                    pt_1_Wale.X = -O1
                    pt_2_Wale.X = -O1


                    Dim myG2 As New Drawing2D.GraphicsPath
                    DrawPlan_Beam(g, WL1.BM, Xo, Yo, MyG, ScX, iScX, pt_1_Wale, pt_2_Wale, sAngle, 0, False, 0, 0, myG2, Brushes.Transparent, True)
                    pt_1_Wale.X = 0 : pt_2_Wale.X = 0

                    Dim B_Or_Plate As Boolean
                    Dim StubL As Double
                    Dim HostStP1 As Strut3DD = Strut3DD.ReturnFromTag(P3.Struts3D, CI.STRUT_TAG)
                    ' PwA, twice the strut's plan width, is the length of strut drawn past the
                    ' plate or connector.
                    Dim PlanW1 As Double = HostStP1.PlanWidth(P3)
                    Dim PwA As Double = PlanW1 * 2
                    Dim STubAngle As Double = -CI.AngHOR
                    Dim Plate As BearingPlate = Nothing

                    ' Type 0 draws the strut's bearing plate, looked up from the strut end at this
                    ' connection; a tag of three characters or fewer counts as no plate. Types 1
                    ' and 2 draw a stub of length Stub_L, and type 3 a connector with no stub
                    ' length. For types 1 to 3 the strut is drawn unrotated and PlanW1 becomes the
                    ' connector depth.
                    Select Case CI.ConnectionBeamType
                        Case 0
                            If CI.IsAtStartOfStrut(HostStP1, P3.WaleSegments) Then
                                If HostStP1.AttachedStartPlateTag.Length > 3 Then
                                    Plate = BearingPlate.ReturnPlateBasedOnTag(P3.BearingPlates, HostStP1.AttachedStartPlateTag)
                                End If
                            Else
                                If HostStP1.AttachedEndPlateTag.Length > 3 Then
                                    Plate = BearingPlate.ReturnPlateBasedOnTag(P3.BearingPlates, HostStP1.AttachedEndPlateTag)
                                End If
                            End If

                            If Not Plate Is Nothing Then
                                Dim myG4 As New Drawing2D.GraphicsPath
                                ' The plate is drawn at pt_1_Cover turned by π/2; pt_1_Cover then
                                ' moves by the plate thickness so the strut starts at the plate's
                                ' far face.
                                Plate.DrawPlan(g, pt_1_Cover, MyG, Xo, Yo, MyI, 0.5 * Math.PI, Color.Yellow, myG4)
                                Dim PlY As Double = Plate.t1 * MyI.ConvDX
                                pt_1_Cover.X += PlY
                            End If
                        Case 1, 2
                            B_Or_Plate = True
                            StubL = CI.Stub_L
                            STubAngle = 0
                            PlanW1 = CI.ConnectorBeam.D * MyI.ConvDX

                        Case 3
                            B_Or_Plate = True
                            STubAngle = 0
                            PlanW1 = CI.ConnectorBeam.D * MyI.ConvDX
                    End Select


                    Dim myBr1 As New Drawing.SolidBrush(Color.Transparent)
                    Dim myGS1 As New Drawing2D.GraphicsPath
                    If B_Or_Plate Then
                        Dim PIncreaseWeldL As Double = 0
                        Dim tPE As BearingPlate = Nothing
                        ' For type 3 the cover plate thickness is added to the strut start
                        ' distance; for types 1 and 2 that addition stays 0.
                        If CI.ConnectionBeamType = 3 Then
                            tPE = BearingPlate.ReturnPlateBasedOnTag(P3.BearingPlates, CI.CoverPlateTag)
                            If Not tPE Is Nothing Then
                                PIncreaseWeldL = tPE.t1
                            End If
                        End If

                        ' L3S is the connector length along AngHOR and L4S the distance to the
                        ' strut start; both add 0.5 * PlanW1 * tan|AngHOR| for the skew. Example:
                        ' Stub_C = 2, Stub_L = 10, ConvDX = 1, PlanW1 = 12 and AngHOR = 30° give
                        ' L3S = 15.46 and, with no plate, L4S = 5.46.
                        Dim L3S As Double = (CI.Stub_C + StubL) * Project3D.GeneralInfo.ConvDX + 0.5 * PlanW1 * Math.Tan(Math.Abs(RAD(CI.AngHOR)))
                        Dim L4S As Double

                        Select Case CI.ConnectionBeamType
                            Case 1, 2
                                L4S = (CI.Stub_C + PIncreaseWeldL) * Project3D.GeneralInfo.ConvDX + 0.5 * PlanW1 * Math.Tan(Math.Abs(RAD(CI.AngHOR)))
                            Case 3
                                L4S = (CI.Stub_C + PIncreaseWeldL) * Project3D.GeneralInfo.ConvDX + 0.5 * PlanW1 * Math.Tan(Math.Abs(RAD(CI.AngHOR)))
                        End Select

                        ' The connector's far end lies L3S along AngHOR from pt_End1.
                        pt_End2.X = pt_End1.X + L3S * Math.Cos(RAD(CI.AngHOR))
                        pt_End2.Y = pt_End1.Y + L3S * Math.Sin(RAD(CI.AngHOR))

                        pt_1_Cover.X = pt_End1.X + L4S * Math.Cos(RAD(CI.AngHOR))
                        pt_1_Cover.Y = pt_End1.Y + L4S * Math.Sin(RAD(CI.AngHOR))

                        Dim BeamAngle As Double = CI.AngHOR
                        DrawPlan_Beam(g, SAC.ConnectorBeam, Xo, Yo, MyG, ScX, iScX, pt_End1, pt_End2, 90, 0, False, -BeamAngle, 0, myGS1, myBr1, False)

                        If Not tPE Is Nothing Then
                            Dim myG3 As New Drawing2D.GraphicsPath
                            ' The cover plate is drawn at the connector's far end, turned square
                            ' to the connector.
                            tPE.DrawPlan(g, pt_End2, MyG, Xo, Yo, MyI, Math.PI / 2 + RAD(CI.AngHOR), Color.Yellow, myG3)
                        End If

                    End If


                    ' The strut runs PwA along AngHOR from pt_1_Cover, which for type 0 lies past
                    ' the bearing plate and for types 1 to 3 lies L4S along the connector.
                    pt_O2.X = pt_1_Cover.X + PwA * Math.Cos(RAD(CI.AngHOR))
                    pt_O2.Y = pt_1_Cover.Y + PwA * Math.Sin(RAD(CI.AngHOR))

                    Dim StP As SteelBeam = P3.Struts(HostStP1.SP_Index).BM

                    DrawPlan_Beam(g, StP, Xo, Yo, MyG, ScX, iScX, pt_1_Cover, pt_O2, 90, 0, False, STubAngle, 0, myGS1, myBr1, False)

                    Dim IX2 As Integer = 0
                    ' The strut's end node at this connection becomes the reference point. The
                    ' clone is shifted by minus that node and rotated by π/2 − TanACW so its
                    ' details line up with the beams drawn around the origin.
                    Dim L1 As List(Of NODE) = HostStP1.GetStartEndNodes(0, P3.NODES, MyI, P3.WaleSegments, False, P3, False, False)
                    If CI.IsAtStartOfStrut(HostStP1, P3.WaleSegments) Then
                        pt_End3 = L1(0)
                    Else
                        pt_End3 = L1(1)
                    End If

                    Dim TempA1 As Double = Math.PI / 2 - TanACW
                    SAC.TransposeAndRotate(-pt_End3.X, -pt_End3.Y, pt_End3, TempA1)
                    Dim DG As Boolean = True
                    DrawConnectionPlan(SAC, DG, g, MyG, Xo, Yo, MyN, False, P3.Frame3DisCalculated)
                    ' Weld notes are generated from the moved clone and each is drawn in black.
                    Dim WldNList As List(Of WeldNotation) = GenerateWeldNotes(SAC, g, MyG, MyI, True)
                    For Each vw In WldNList
                        vw.Draw(g, MyG, Xo, Yo, Pens.Black)
                    Next

                Case SteelConnectionInstance.MyConnectionTypes.WP_Type
                    ' For a wale-to-wale connection, STRUT_TAG holds the other wale's segment tag.
                    Dim WF2 As WaleSegment = WaleSegment.ReturnFromTag(P3.WaleSegments, CI.STRUT_TAG)
                    ' When WF1 ends where WF2 starts, the drawn wale's top is cut at Y = ConvDX *
                    ' (D2·cos a / 2 − D1·tan a / 2) with end angle AngHOR. Otherwise the bottom is
                    ' cut at −ConvDX * (D2·cos a / 2 + D1·tan a / 2) with start angle AngHOR. With
                    ' D2 = 12, D1 = 10 and a = 0, these give 6 and −6.
                    If WF1.N2 = WF2.N1 Then
                        pt_2_Wale.Y = (0) + MyI.ConvDX * (P3.WaleSections(WF2.WL_Index).BM.D * Math.Cos(RAD(CI.AngHOR)) / 2 - 0.5 * P3.WaleSections(WF1.WL_Index).BM.D * Math.Tan(RAD(CI.AngHOR)))
                        MyAng2 = CI.AngHOR
                    Else
                        pt_1_Wale.Y = (0) - MyI.ConvDX * (P3.WaleSections(WF2.WL_Index).BM.D * Math.Cos(RAD(CI.AngHOR)) / 2 + 0.5 * P3.WaleSections(WF1.WL_Index).BM.D * Math.Tan(RAD(CI.AngHOR)))
                        MyAng1 = CI.AngHOR
                    End If

                    Dim myBr1 As New Drawing.SolidBrush(Color.Transparent)


                    '------------------------------------------------------------------
                    Dim TanA As Double = CI.AngHOR
                    pt_1_Wale.X = -O1
                    pt_2_Wale.X = -O1

                    Dim myG1 As New Drawing2D.GraphicsPath
                    DrawPlan_Beam(g, WL1.BM, Xo, Yo, MyG, ScX, iScX, pt_1_Wale, pt_2_Wale, sAngle, 0, False, MyAng1, MyAng2, myG1, Brushes.Transparent, True)
                    pt_1_Wale.X = 0 : pt_2_Wale.X = 0

                    Dim myG2 As New Drawing2D.GraphicsPath
                    ' The second wale is drawn from pt_1_Cover along AngHOR for twice its depth,
                    ' with its near end cut at −AngHOR.
                    Dim STubW As Double = P3.WaleSections(WF2.WL_Index).BM.D * MyI.ConvDX * 2
                    pt_O2.X = pt_1_Cover.X + STubW * Math.Cos(RAD(CI.AngHOR)) : pt_O2.Y = pt_1_Cover.Y + STubW * Math.Sin(RAD(CI.AngHOR))
                    DrawPlan_Beam(g, P3.WaleSections(WF2.WL_Index).BM, Xo, Yo, MyG, ScX, iScX, pt_1_Cover, pt_O2, sAngle, 0, False, -CI.AngHOR, 0, myG2, myBr1, False)

                    Dim TempA1 As Double = Math.PI / 2 - TanACW
                    ' The point from WalerToWalerReferenceNode takes the place of the strut end
                    ' node as the point moved to the origin before the same rotation.
                    Dim myNode As NODE = SteelConnectionGenerator.WalerToWalerReferenceNode(WF1, WF2, SAC, P3.NODES, P3.NODES_VAR, P3.WallPerimeters, P3.WaleSections, Project3D.GeneralInfo, P3)
                    SAC.TransposeAndRotate(-myNode.X, -myNode.Y, myNode, TempA1)
                    Dim DG As Boolean = True
                    DrawConnectionPlan(SAC, True, g, MyG, Xo, Yo, MyN, False, P3.Frame3DisCalculated)
                    Dim WldNList As List(Of WeldNotation) = GenerateWeldNotes(SAC, g, MyG, MyI, True)
                    For Each vw In WldNList
                        vw.Draw(g, MyG, Xo, Yo, Pens.Black)
                    Next

            End Select

        End Sub


    End Class
End Module
