Partial Module MOD_DeepCommandCenter


    Partial Public Class DeepCommandCenters


        ''' <summary>
        ''' Appends one permanent support at (MyX1, MyY1) whose free length is the horizontal
        ''' distance to MyX2 and whose spacing comes from the first slab's width. The stage count is
        ''' read from P3.DesignSections(nSectionCur) while the tag comes from DS, so both are
        ''' expected to describe the same section.
        ''' </summary>
        Public Sub AddNewFloorSlab(ByRef MySPR As List(Of Support), ByVal MyX1 As Double, ByVal MyY1 As Double, ByVal MyX2 As Double, ByVal MyY2 As Double, ByVal Lfix As Double, ByVal MyST As ConcreteSection, ByVal nSectionCur As Integer, ByRef StageCur As Integer, ByRef Windx As Integer, ByRef WindxEnd As Integer, ByRef DS As DesignSection, ByRef P3 As Project3D_Deep)

            Dim i, n As Integer
            Dim j As Integer = P3.DesignSections(nSectionCur).GetNumberOfStages

            ' The tag counter is advanced first so that ReturnCurrentSupportTag, read after the
            ' Add, gives the tag for this new support.
            DS.TagManager.SetNextTagSupport()


            MySPR.Add(New Support)
            ' The new support is the last item, so n = Count - 1 indexes it for all of the
            ' assignments that follow.
            n = MySPR.count - 1

            MySPR(n).Tag = DS.TagManager.ReturnCurrentSupportTag
            ' The loop below writes indices 0 through j, so the per-stage arrays must hold at
            ' least j + 1 entries after this call.
            Redim_Support_Nstages(MySPR(n), j, 0)

            ' Every stage, including index j, starts with the same default wL and with zero
            ' thermal and accidental loads.
            For i = 0 To j
                MySPR(n).wL(i) = 0.6
                MySPR(n).ThermalE(i) = 0.0
                MySPR(n).PaccidentH(i) = 0.0
                MySPR(n).PaccidentY(i) = 0.0
            Next
            MySPR(n).BetaTemp = 0.7
            MySPR(n).Z = MyY1
            MySPR(n).X = MyX1
            MySPR(n).Rfix = 50
            MySPR(n).Type = 3   'wall-support
            MySPR(n).Index = 0
            Dim MyAngle As Double
            ' The angle depends only on which side MyX2 lies on: MyX1 = 2 and MyX2 = 10 give 180,
            ' and an MyX2 at or to the left of MyX1 gives 0.
            If MyX1 < MyX2 Then MyAngle = 180.0# Else MyAngle = 0.0#
            MySPR(n).Angle = MyAngle

            ' Spacing S is the first slab's Bf scaled by the unit system. In unit system 1 it is
            ' Bf / 12 rounded to three decimals, so Bf = 30 gives 2.5; otherwise Bf / ConvLD is
            ' rounded to a whole number, with halves going to the even neighbour.
            If P3.DesignSections(nSectionCur).MyInfo.UnitSystem = 1 Then
                MySPR(n).S = Math.Round(P3.Slabs(0).Bf / 12.0#, 3)
            Else
                MySPR(n).S = Math.Round(P3.Slabs(0).Bf / P3.GeneralInfo.ConvLD)
            End If
            ' Free length is the span between the two X coordinates rounded to two decimals: MyX1
            ' = 3.456 and MyX2 = 10 give 6.544, stored as 6.54.
            Dim sep As Double = Math.Abs(MyX1 - MyX2)
            MySPR(n).Lfree = Math.Round(sep, 2)
            MySPR(n).Lfix = 0.0#

            MySPR(n).Kx = 0.0

            MySPR(n).IsPermanent = True
            MySPR(n).MomentEffective = 100.0
            MySPR(n).WaleBeamIndex = -1
            MySPR(n).WaleBeamIndexEnd = -1

            ' The support is activated from StageCur and its end fixity is set starting at stage
            ' 0; UpdateBitmapsNow runs only after all fields and stage settings are in place.
            ActivateSupportForStages(MySPR(n), True, False, StageCur, j, j)
            SetSupportEndFix(MySPR(n), True, True, 0, j, j)
            UpdateBitmapsNow(P3.DesignSections, False, nSectionCur)


        End Sub

        ''' <summary>
        ''' Places a fixity support midway between a wall and the first right-side surface point, at
        ''' an elevation derived from val, and can construct the support editor for it. Only Windex
        ''' 0 and 1 set the X position; any other value leaves xCenterFixity at 0.
        ''' </summary>
        Public Sub AddFixity(ByRef P3 As Project3D_Deep, ByRef DS As DesignSection, ByRef DS_Index As Integer, ByRef MyN As Integer, ByRef Windex As Integer, ByRef val As Double, Optional ByVal IsDepth As Boolean = False, Optional ByVal LaunchForm As Boolean = False)

            ' SetSupportElevation turns val into the value used as the support's Z; IsDepth is
            ' passed through to it unchanged.
            Dim dpthFixity As Double = SetSupportElevation(val, DS, Windex, MyN, IsDepth)
            Dim wi As Integer = Math.Max(Windex, 0)
            Dim xCenterFixity As Double

            Dim iDrivingSide As Integer
            iDrivingSide = MOD_DeepCalculator.DrivingSideBasic(DS, Windex, MyN)

            ' The wall index selects the Staging entry: for Windex 0, a wall at X = 0 and a first
            ' right surface point at X = 20 place the fixity at X = 10.
            Select Case Windex

                Case 0
                    xCenterFixity = (DS.Staging(0).MyWall.X + DS.Staging(0).S(0).SurfaceR(0).X) * 0.5

                Case 1
                    xCenterFixity = (DS.Staging(1).MyWall.X + DS.Staging(1).S(0).SurfaceR(0).X) * 0.5


            End Select

            ' AddNewFixity appends to DS.Supports, and the form call below relies on this to find
            ' the new support at index Count - 1.
            AddNewFixity(P3, DS.Supports, xCenterFixity, dpthFixity, DS_Index, MyN, Windex, DS)

            If LaunchForm Then
                ' The form is given the index of the support just added, together with the stage
                ' MyN and the section index.
                Dim ModSupport_FORM = New FRM_ModSupport(DS.Supports.Count - 1, MyN, DS_Index, False)
            End If
        End Sub

        ''' <summary>
        ''' Appends a non-permanent support of type 4 at (MyX1, MyY1) with fixed defaults: spacing
        ''' 1, free and fixed lengths of 10 and angle 0. It is tied to wall MyWindex with no end
        ''' wall and becomes active from stage MyN.
        ''' </summary>
        Public Sub AddNewFixity(ByRef P3 As Project3D_Deep, ByRef MySPR As List(Of Support), ByVal MyX1 As Double, ByVal MyY1 As Double, ByVal nSectionCur As Integer, ByVal MyN As Integer, ByRef MyWindex As Integer, ByRef DS As DesignSection)
            Dim i, n As Integer
            Dim j As Integer = P3.DesignSections(nSectionCur).GetNumberOfStages
            Dim ThisStage As Integer = MyN
            ' As in AddNewFloorSlab, the tag counter is advanced before the Add so that the tag
            ' read afterwards belongs to this support.
            DS.TagManager.SetNextTagSupport()

            MySPR.Add(New Support)
            n = MySPR.count - 1

            MySPR(n).Tag = DS.TagManager.ReturnCurrentSupportTag
            Redim_Support_Nstages(MySPR(n), j, 0)

            ' Only wL and ThermalE are set per stage here; the accidental load arrays keep
            ' whatever Redim_Support_Nstages leaves in them.
            For i = 0 To j
                MySPR(n).wL(i) = 0.6
                MySPR(n).ThermalE(i) = 0.0
            Next
            MySPR(n).BetaTemp = 0.7
            MySPR(n).Z = MyY1
            MySPR(n).X = MyX1
            MySPR(n).Rfix = 50
            MySPR(n).Type = 4
            MySPR(n).Index = 0
            Dim MyAngle As Double
            MyAngle = 0.0
            MySPR(n).Angle = MyAngle
            MySPR(n).S = 1.0
            MySPR(n).Kx = 0.0
            Dim MyL As Double = 10.0
            MySPR(n).Lfree = 10
            MySPR(n).Lfix = 10

            MySPR(n).IsPermanent = False

            MySPR(n).WaleBeamIndex = -1
            MySPR(n).WaleBeamIndexEnd = -1
            MySPR(n).WallIndex = MyWindex
            MySPR(n).WallIndexEnd = -1

            ' Activation starts at MyN, the stage the caller passed, and end fixity is set from
            ' stage 0, the same as in AddNewFloorSlab.
            ActivateSupportForStages(MySPR(n), True, False, ThisStage, j, j)
            SetSupportEndFix(MySPR(n), True, True, 0, j, j)

            UpdateBitmapsNow(P3.DesignSections, False, nSectionCur)
            MySPR(n).WallIndexEnd = -1


        End Sub

        ''' <summary>
        ''' Creates one support element from the first connection tag. A wall-support start gives an
        ''' element at angle 90 whose lengths come from the drop between the support and y(1). A
        ''' tunnel start gives a bolt from the tunnel's outer line toward (x(1), y(1)). Other
        ''' support types, missing items and other item kinds add nothing.
        ''' </summary>
        Public Sub AddSupportElementTiedown(ByRef MySP As List(Of SupportElement), ByRef x() As Double, ByRef y() As Double, ByRef MyN As Integer, ByRef DS As DesignSection, ByRef ItemTagConnectList As List(Of String), ByVal OptAskAdditionalOpts As Boolean, ByRef P3 As Project3D_Deep)
            Dim MySEinstance As SupportElement

            If ItemTagConnectList.Count > 0 Then
                ' Only the first tag is examined; any further tags in the list are not read.
                Select Case DesignSectionTagManager.ItemTypeFromTag(ItemTagConnectList.Item(0))
                    Case ItemTypes.Support
                        Dim ConnectIN As Support = DS.TagManager.ReturnSupportFromTag(DS, ItemTagConnectList.Item(0))
                        If ConnectIN Is Nothing Then Exit Sub
                        ' Only type 3 supports are accepted; any other support type ends the
                        ' method without adding an element.
                        If ConnectIN.Type = 3 Then
                            MySEinstance = New SupportElement
                            Dim SepBetweenStartandEnd As Double = Math.Abs(ConnectIN.X - x(0))
                            MySEinstance.ConnectionTypeStart = ItemTypes.Support
                            MySEinstance.ConnectStartItemTag = ItemTagConnectList.Item(0)
                            MySEinstance.Type = 0

                            MySEinstance.x1 = x(0)
                            MySEinstance.z1 = ConnectIN.Z
                            ' LOff1 is the horizontal offset of the picked X from the support's X,
                            ' so the element starts at x(0) while its Z is taken from the support.
                            MySEinstance.LOff1 = Math.Abs(ConnectIN.X - x(0))
                            ' The vertical distance from the support's Z to y(1) is split 35/65
                            ' and each part is rounded to a whole number: Z = 20 and y(1) = 0 give
                            ' Lfree = 7 and Lfix = 13.
                            MySEinstance.Lfree = Math.Round(0.35 * (ConnectIN.Z - y(1)), 0)
                            MySEinstance.Lfix = Math.Round(Math.Abs(ConnectIN.Z - y(1)) - MySEinstance.Lfree, 0)
                            MySEinstance.Angle = 90.0#
                            ' SetStages sizes the element's stage data before SetActive is called
                            ' with MyN and the stage count, so these two calls must stay in this
                            ' order.
                            MySEinstance.SetStages(DS.GetNumberOfStages)
                            MySEinstance.SetActive(MyN, DS.GetNumberOfStages, True)
                            MySEinstance.S = 8.0#
                            ' S is 8 by default and 2 when UnitSystem is above 1.
                            If DS.ProjectInfo.UnitSystem > 1 Then MySEinstance.S = 2.0#
                            MySEinstance.SetSupport()

                            ' The tag is taken only once the element is complete, and the element
                            ' is then appended to MySP.
                            MySEinstance.Tag = DS.TagManager.ReturnSetNextSupportElementTag
                            MySP.Add(MySEinstance)

                        Else
                            Exit Sub
                        End If
                    Case ItemTypes.TunnelGrade

                    Case ItemTypes.ExcavationAreaFace

                    Case ItemTypes.Tunnel
                        Dim ConnectIN As TunnelInstance = DS.TagManager.ReturnTunnelInstanceFromTag(DS, ItemTagConnectList.Item(0))
                        If ConnectIN Is Nothing Then Exit Sub
                        MySEinstance = New SupportElement
                        Dim incPort As Double = 0
                        MySEinstance.ConnectStartItemTag = ItemTagConnectList.Item(0)
                        ' Without the prompt, ConnectionTypeStart is not assigned here and keeps
                        ' the value a new SupportElement starts with; Yes ties the start to the
                        ' tunnel and No to the soil (ItemTypes.None).
                        If OptAskAdditionalOpts Then
                            Dim msg As String = "Select yes to connect this rock bolt to the tunnel?" & vbCrLf & "Select no connect to the soil."
                            If MsgBox(msg, MsgBoxStyle.YesNo, MyProgName & ": Connection options") = MsgBoxResult.Yes Then
                                MySEinstance.ConnectionTypeStart = ItemTypes.Tunnel
                            Else
                                MySEinstance.ConnectionTypeStart = ItemTypes.None
                            End If
                        End If
                        MySEinstance.Type = 0
                        ' The returned point is where the picked segment meets the tunnel's outer
                        ' line; incPort is passed in and is read again, in radians, by the
                        ' normal-direction option below.
                        Dim pp As Dpoint = ConnectIN.getSegmentOuterLineIntersection(x(0), y(0), x(1), y(1), incPort)
                        MySEinstance.x1 = pp.X
                        MySEinstance.z1 = pp.Y
                        MySEinstance.LOff1 = 0.0
                        MySEinstance.Lfree = 0.1
                        ' The bolt starts on the tunnel line with a free length of 0.1, and the
                        ' rest of the distance to (x(1), y(1)) becomes its fixed length, rounded
                        ' to a whole number: pp = (0, 0) and an end at (3, 4) give 5 - 0.1 = 4.9,
                        ' stored as 5.
                        MySEinstance.Lfix = Math.Round(Math.Abs(Math.Sqrt((pp.X - x(1)) ^ 2 + (pp.Y - y(1)) ^ 2)) - MySEinstance.Lfree, 0)
                        Dim INTernalAngleOfTunnel As Double = FindAnglefromX(x(1), y(1), x(0), y(0)) * 180.0# / Math.PI
                        ' The angle runs from the start to the bolt end and is given in
                        ' degrees, less 180. Example: a direction of pi/2 gives 90 - 180 = -90.
                        MySEinstance.Angle = INTernalAngleOfTunnel - 180.0#

                        If OptAskAdditionalOpts Then
                            Dim msg As String = "Would you like to make the bolt normal to the tunnel outer perimeter?"
                            If MsgBox(msg, MsgBoxStyle.YesNo, MyProgName & ": Make Nail Normal?") = MsgBoxResult.Yes Then
                                ' Choosing the normal direction replaces the angle with incPort in
                                ' degrees minus 270: incPort = pi/2 gives 90 - 270 = -180.
                                MySEinstance.Angle = incPort * 180.0# / Math.PI - 90.0# - 180.0#
                            End If
                        End If

                        MySEinstance.SetStages(DS.GetNumberOfStages)
                        MySEinstance.SetActive(MyN, DS.GetNumberOfStages, True)
                        MySEinstance.S = 5.0#

                        Dim MyTiebackci As Integer = -1
                        ' The section index goes to the first tieback entry with Type 1; later
                        ' matches are not considered.
                        For ci = 0 To P3.Tiebacks.GetUpperBound(0)

                            If P3.Tiebacks(ci).Type = 1 Then '- Rebar Bolt or 1 - Ground Nail
                                MyTiebackci = ci

                                MySEinstance.SectionIndex = MyTiebackci
                                Exit For 'exit on the first match found
                            End If
                        Next
                        ' When no such entry exists, the user may append a new tieback section;
                        ' without the prompt, or on No, SectionIndex is not assigned here.
                        If MyTiebackci < 0 Then
                            '-----add a rebar into tiebacks
                            If OptAskAdditionalOpts Then
                                Dim msg As String = "Rock bolt with rebar not found, would you like to add a new bolt-type section?"
                                If MsgBox(msg, MsgBoxStyle.YesNo, MyProgName & ": Structural Section?") = MsgBoxResult.Yes Then
                                    Dim NewSize As Integer = P3.Tiebacks.GetUpperBound(0)
                                    NewSize = NewSize + 1
                                    ' ReDim Preserve grows the array by one and keeps the existing
                                    ' entries; the new slot is filled from entry 0 and its rebar
                                    ' fields are then overwritten, so Tiebacks must hold at least
                                    ' one entry.
                                    ReDim Preserve P3.Tiebacks(NewSize)
                                    P3.Tiebacks(NewSize) = P3.Tiebacks(0)
                                    P3.Tiebacks(NewSize).RebarMatIndex = 0
                                    P3.Tiebacks(NewSize).Nstrands = 1.0
                                    P3.Tiebacks(NewSize).Type = 1
                                    ' The name, area and diameter of the new section all come from
                                    ' Rebars(6).
                                    P3.Tiebacks(NewSize).Name = Rebars(6).Name
                                    P3.Tiebacks(NewSize).Afree = Rebars(6).Ast
                                    P3.Tiebacks(NewSize).BarName = Rebars(6).Name
                                    P3.Tiebacks(NewSize).Dstrand = Rebars(6).D
                                    P3.Tiebacks(NewSize).Dinternal = 0.0
                                    ' Fmax is rounded to two decimals, and the value that stays is
                                    ' the one from the second call, which uses the new entry's own
                                    ' AllSTR.
                                    P3.Tiebacks(NewSize).Fmax = Math.Round(TiebackFmax(P3.Tiebacks(NewSize), DS.ProjectInfo, SteelCodes(DS.SteelCodeIndex).Rtb), 2)
                                    P3.Tiebacks(NewSize).Fmax = Math.Round(TiebackFmax(P3.Tiebacks(NewSize), DS.ProjectInfo, P3.Tiebacks(NewSize).AllSTR), 2)


                                    MySEinstance.SectionIndex = NewSize
                                End If
                            End If
                        End If
                        ' Tunnel bolts default to spacing 5, or 1.5 when UnitSystem is above 1.
                        If DS.ProjectInfo.UnitSystem > 1 Then MySEinstance.S = 1.5#
                        MySEinstance.SetSupport()

                        MySEinstance.Tag = DS.TagManager.ReturnSetNextSupportElementTag
                        MySP.Add(MySEinstance)
                    Case ItemTypes.TurnkeyPiperun

                    Case Else

                End Select
            End If
        End Sub

        ''' <summary>
        ''' Builds a column-type element between two existing supports, so it needs exactly two
        ''' connection tags, and both must resolve to supports of type 1 or 3. Elevations come from
        ''' the supports' Z values and not from the y array; x(0) and x(1) give the horizontal
        ''' positions.
        ''' </summary>
        Public Sub AddSupportElementColumn(ByRef MySP As List(Of SupportElement), ByRef x() As Double, ByRef y() As Double, ByRef MyN As Integer, ByRef DS As DesignSection, ByRef ItemTagConnectList As List(Of String), ByVal OptAskMakeVertical As Boolean)
            Dim MySEinstance As SupportElement

            If ItemTagConnectList.Count = 2 Then

                ' Only a support start creates the element; every other item kind leaves
                ' MySEinstance as Nothing, and the check after this Select turns that into an
                ' early exit.
                Select Case DesignSectionTagManager.ItemTypeFromTag(ItemTagConnectList.Item(0))
                    Case ItemTypes.Support
                        Dim ConnectIN As Support = DS.TagManager.ReturnSupportFromTag(DS, ItemTagConnectList.Item(0))
                        If ConnectIN Is Nothing Then Exit Sub
                        If ConnectIN.Type = 3 Or ConnectIN.Type = 1 Then
                            MySEinstance = New SupportElement
                            Dim SepBetweenStartandEnd As Double = Math.Abs(ConnectIN.X - x(0))
                            MySEinstance.ConnectionTypeStart = ItemTypes.Support
                            MySEinstance.ConnectStartItemTag = ItemTagConnectList.Item(0)
                            MySEinstance.Type = 1   'vertical type support element
                            MySEinstance.x1 = x(0)
                            MySEinstance.z1 = ConnectIN.Z
                            ' LOff1 is the horizontal distance from the connected support's X to
                            ' the start X; LOff2 is measured the same way at the end.
                            MySEinstance.LOff1 = Math.Abs(ConnectIN.X - x(0))
                            MySEinstance.SetStages(DS.GetNumberOfStages)
                            MySEinstance.SetActive(MyN, DS.GetNumberOfStages, True)
                            MySEinstance.S = 8.0#
                            If DS.ProjectInfo.UnitSystem > 1 Then MySEinstance.S = 2.0#

                        Else
                            Exit Sub
                        End If
                    Case ItemTypes.TunnelGrade

                    Case ItemTypes.ExcavationAreaFace

                    Case ItemTypes.Tunnel

                    Case ItemTypes.TurnkeyPiperun

                    Case Else

                End Select
                If MySEinstance Is Nothing Then Exit Sub
                Select Case DesignSectionTagManager.ItemTypeFromTag(ItemTagConnectList.Item(1))
                    Case ItemTypes.Support
                        Dim ConnectIN As Support = DS.TagManager.ReturnSupportFromTag(DS, ItemTagConnectList.Item(1))
                        If ConnectIN Is Nothing Then Exit Sub
                        If ConnectIN.Type = 3 Or ConnectIN.Type = 1 Then '- wall-support
                            MySEinstance.x2 = x(1)
                            ' With the vertical option, the end takes the start's X, so x1 = x2
                            ' and the element runs straight between the two support elevations.
                            If OptAskMakeVertical Then
                                Dim msg As String = "Would you like to make the element vertical?"
                                If MsgBox(msg, MsgBoxStyle.YesNo, MyProgName & ":  Option") = MsgBoxResult.Yes Then
                                    MySEinstance.x2 = x(0)
                                End If
                            End If

                            MySEinstance.Type = 1   'vertical type support element
                            MySEinstance.z2 = ConnectIN.Z
                            ' Lfree is the straight distance between the two end points: (0, 10)
                            ' to (0, 2) gives 8.
                            MySEinstance.Lfree = Math.Sqrt((MySEinstance.x1 - MySEinstance.x2) ^ 2 + (MySEinstance.z1 - MySEinstance.z2) ^ 2)
                            MySEinstance.LOff2 = Math.Abs(ConnectIN.X - MySEinstance.x2)
                            MySEinstance.ConnectionTypeEnd = ItemTypes.Support
                            MySEinstance.ConnectEndItemTag = ItemTagConnectList.Item(1)
                            ' The angle is taken from the end point back to the start, converted
                            ' from radians to degrees and reduced by 180.
                            MySEinstance.Angle = FindAnglefromX(MySEinstance.x2, MySEinstance.z2, MySEinstance.x1, MySEinstance.z1) * 180.0# / Math.PI - 180.0#
                            MySEinstance.SetSupport()

                            MySEinstance.Tag = DS.TagManager.ReturnSetNextSupportElementTag
                            MySP.Add(MySEinstance)


                        Else
                            Exit Sub
                        End If
                    Case ItemTypes.TunnelGrade

                    Case ItemTypes.ExcavationAreaFace

                    Case ItemTypes.Tunnel

                    Case ItemTypes.TurnkeyPiperun

                    Case Else

                End Select


            End If
        End Sub

        ''' <summary>
        ''' Builds a slab-type element from two connection tags, where each end may be a type 1 or 3
        ''' support, another support element, or no item. The start case fixes the first point and
        ''' the end case fixes the second point and all derived lengths. Only the end case adds the
        ''' element, so an unhandled end adds nothing.
        ''' </summary>
        Public Sub AddSupportElementSlabColumn(ByRef P3 As Project3D_Deep, ByRef MySP As List(Of SupportElement), ByRef x() As Double, ByRef y() As Double, ByRef MyN As Integer, ByRef DS As DesignSection, ByRef ItemTagConnectList As List(Of String), ByVal OptAskMakeVertical As Boolean)
            Dim MySEinstance As SupportElement

            If ItemTagConnectList.Count = 2 Then

                Select Case DesignSectionTagManager.ItemTypeFromTag(ItemTagConnectList.Item(0))
                    Case ItemTypes.Support

                        Dim ConnectIN As Support = DS.TagManager.ReturnSupportFromTag(DS, ItemTagConnectList.Item(0))
                        If ConnectIN Is Nothing Then Exit Sub
                        If ConnectIN.Type = 3 Or ConnectIN.Type = 1 Then
                            MySEinstance = New SupportElement
                            Dim SepBetweenStartandEnd As Double = Math.Abs(ConnectIN.X - x(0))
                            MySEinstance.ConnectionTypeStart = ItemTypes.Support
                            MySEinstance.ConnectStartItemTag = ItemTagConnectList.Item(0)
                            MySEinstance.Type = 2   'slab-type support element
                            MySEinstance.x1 = x(0)
                            MySEinstance.z1 = ConnectIN.Z
                            MySEinstance.LOff1 = Math.Abs(ConnectIN.X - x(0))
                            MySEinstance.SetStages(DS.GetNumberOfStages)
                            MySEinstance.SetActive(MyN, DS.GetNumberOfStages, True)
                            MySEinstance.S = 8.0#
                            If DS.ProjectInfo.UnitSystem > 1 Then MySEinstance.S = 2.0#

                        Else
                            Exit Sub
                        End If
                    ' For a support-element start, the first point is where the picked segment
                    ' crosses that element's line, and LOff1 is the distance from that element's
                    ' first point to the crossing.
                    Case ItemTypes.SupportElement  'start to support element
                        Dim ConnectIN As SupportElement = DS.TagManager.ReturnSupportElementFromTag(DS, ItemTagConnectList.Item(0))
                        If ConnectIN Is Nothing Then Exit Sub

                        MySEinstance = New SupportElement
                        Dim sepBetweenStartandEnd As Double = Math.Abs(ConnectIN.x1 - x(0))
                        ' A missing start elevation is replaced by the end elevation, which makes
                        ' the picked segment horizontal for the intersection.
                        If Double.IsNaN(y(0)) Then y(0) = y(1)
                        Dim intersectX As Double
                        Dim intersectZ As Double
                        LineSegmentsIntesect(x(0), y(0), x(1), y(1), ConnectIN.x1, ConnectIN.z1, ConnectIN.x2, ConnectIN.z2, intersectX, intersectZ)
                        MySEinstance.ConnectionTypeStart = ItemTypes.SupportElement
                        MySEinstance.ConnectStartItemTag = ItemTagConnectList.Item(0)
                        MySEinstance.Type = 2
                        MySEinstance.x1 = intersectX
                        MySEinstance.z1 = intersectZ
                        MySEinstance.LOff1 = Math.Sqrt((ConnectIN.x1 - intersectX) ^ 2 + (ConnectIN.z1 - intersectZ) ^ 2)
                        MySEinstance.SetStages(DS.GetNumberOfStages)
                        MySEinstance.SetActive(MyN, DS.GetNumberOfStages, True)
                        MySEinstance.S = 8.0#
                        If DS.ProjectInfo.UnitSystem > 1 Then MySEinstance.S = 2.0#
                    Case ItemTypes.TunnelGrade

                    Case ItemTypes.ExcavationAreaFace

                    Case ItemTypes.Tunnel

                    Case ItemTypes.TurnkeyPiperun

                    ' With no start item, the element begins at the picked point with no offset
                    ' and an empty start tag.
                    Case ItemTypes.None
                        '- add support element with default depth
                        MySEinstance = New SupportElement
                        Dim longeDep As Double = 0.0
                        MySEinstance.ConnectionTypeStart = ItemTypes.None
                        MySEinstance.ConnectStartItemTag = ""
                        MySEinstance.Type = 2
                        MySEinstance.x1 = x(0)
                        MySEinstance.z1 = y(0)
                        MySEinstance.LOff1 = 0.0#
                        MySEinstance.SetStages(DS.GetNumberOfStages)
                        MySEinstance.SetActive(MyN, DS.GetNumberOfStages, True)
                        ' The S set in any start case is replaced when the end case adds the
                        ' element.
                        MySEinstance.S = 1.0#
                End Select
                If MySEinstance Is Nothing Then Exit Sub
                ' A support end takes that support's Z as its elevation, a support-element end
                ' uses the crossing with that element, and a missing item keeps the picked point.
                ' Each of these sets S from the first slab's Bf times ConvDX, rounded to three
                ' decimals.
                Select Case DesignSectionTagManager.ItemTypeFromTag(ItemTagConnectList.Item(1))
                    Case ItemTypes.Support
                        Dim ConnectIN As Support = DS.TagManager.ReturnSupportFromTag(DS, ItemTagConnectList.Item(1))
                        If ConnectIN Is Nothing Then Exit Sub
                        If ConnectIN.Type = 3 Or ConnectIN.Type = 1 Then '- wall-support
                            MySEinstance.x2 = x(1)
                            If OptAskMakeVertical Then
                                Dim msg As String = "Would you like to make the slab element vertical?"
                                If MsgBox(msg, MsgBoxStyle.YesNo, MyProgName & ":  Option") = MsgBoxResult.Yes Then
                                    MySEinstance.x2 = x(0)
                                End If
                            End If
                            MySEinstance.Type = 2   'slab type support element
                            MySEinstance.z2 = ConnectIN.Z
                            MySEinstance.Lfree = Math.Sqrt((MySEinstance.x1 - MySEinstance.x2) ^ 2 + (MySEinstance.z1 - MySEinstance.z2) ^ 2)
                            MySEinstance.LOff2 = Math.Abs(ConnectIN.X - MySEinstance.x2)
                            MySEinstance.ConnectionTypeEnd = ItemTypes.Support
                            MySEinstance.ConnectEndItemTag = ItemTagConnectList.Item(1)
                            MySEinstance.Angle = FindAnglefromX(MySEinstance.x2, MySEinstance.z2, MySEinstance.x1, MySEinstance.z1) * 180.0# / Math.PI - 180.0#
                            MySEinstance.S = Math.Round(P3.Slabs(0).Bf * P3.GeneralInfo.ConvDX, 3)
                            MySEinstance.SetSupport()

                            MySEinstance.Tag = DS.TagManager.ReturnSetNextSupportElementTag
                            MySP.Add(MySEinstance)


                        Else
                            Exit Sub
                        End If
                    Case ItemTypes.SupportElement  'end for support element
                        Dim ConnectIN As SupportElement = DS.TagManager.ReturnSupportElementFromTag(DS, ItemTagConnectList.Item(1))
                        If ConnectIN Is Nothing Then Exit Sub

                        Dim intersectX As Double
                        Dim intersectZ As Double
                        ' The end intersection uses the same picked segment as the start case;
                        ' LOff2 is measured from the target element's first point to the crossing.
                        LineSegmentsIntesect(x(0), y(0), x(1), y(1), ConnectIN.x1, ConnectIN.z1, ConnectIN.x2, ConnectIN.z2, intersectX, intersectZ)
                        MySEinstance.x2 = intersectX
                        MySEinstance.z2 = intersectZ
                        MySEinstance.LOff2 = Math.Sqrt((ConnectIN.x1 - intersectX) ^ 2 + (ConnectIN.z1 - intersectZ) ^ 2)
                        MySEinstance.Type = 2
                        MySEinstance.Lfree = Math.Sqrt((MySEinstance.x1 - MySEinstance.x2) ^ 2 + (MySEinstance.z1 - MySEinstance.z2) ^ 2)

                        MySEinstance.ConnectionTypeEnd = ItemTypes.SupportElement
                        MySEinstance.ConnectEndItemTag = ItemTagConnectList.Item(1)
                        MySEinstance.Angle = FindAnglefromX(MySEinstance.x2, MySEinstance.z2, MySEinstance.x1, MySEinstance.z1) * 180.0# / Math.PI - 180.0#
                        MySEinstance.S = Math.Round(P3.Slabs(0).Bf * P3.GeneralInfo.ConvDX, 3)
                        MySEinstance.SetSupport()
                        MySEinstance.Tag = DS.TagManager.ReturnSetNextSupportElementTag
                        MySP.Add(MySEinstance)

                    Case ItemTypes.TunnelGrade

                    Case ItemTypes.ExcavationAreaFace

                    Case ItemTypes.Tunnel

                    Case ItemTypes.TurnkeyPiperun

                    Case ItemTypes.None
                        MySEinstance.x2 = x(1)
                        MySEinstance.z2 = y(1)
                        MySEinstance.Angle = FindAnglefromX(MySEinstance.x2, MySEinstance.z2, MySEinstance.x1, MySEinstance.z1) * 180.0# / Math.PI - 180.0#
                        If OptAskMakeVertical Then
                            ' The snapping prompts use the angle from the raw points. An angle of
                            ' -170 degrees has a sine magnitude of about 0.17, which is below 0.3,
                            ' so the horizontal option is offered. Magnitudes between 0.3 and 0.7
                            ' get no prompt, and no angle can match both ranges.
                            If Math.Abs(Math.Sin(RAD(MySEinstance.Angle))) < 0.3 Then
                                Dim msg As String = "Would you like to make the slab element horizontal?"
                                If MsgBox(msg, MsgBoxStyle.YesNo, MyProgName & ":  Option") = MsgBoxResult.Yes Then
                                    ' Horizontal snapping gives the end the start's elevation
                                    ' y(0); vertical snapping gives it the start's X.
                                    MySEinstance.z2 = y(0)
                                End If
                            End If
                            If Math.Abs(Math.Sin(RAD(MySEinstance.Angle))) > 0.7 Then
                                Dim msg As String = "Would you like to make the slab element vertical?"
                                If MsgBox(msg, MsgBoxStyle.YesNo, MyProgName & ":  Option") = MsgBoxResult.Yes Then
                                    MySEinstance.x2 = x(0)
                                End If
                            End If
                        End If
                        MySEinstance.Type = 2   'slab type support element
                        MySEinstance.Lfree = Math.Sqrt((MySEinstance.x1 - MySEinstance.x2) ^ 2 + (MySEinstance.z1 - MySEinstance.z2) ^ 2)
                        MySEinstance.LOff2 = 0.0#
                        MySEinstance.ConnectionTypeEnd = ItemTypes.None
                        MySEinstance.ConnectEndItemTag = ""
                        ' The angle is computed again here because either snap may have moved the
                        ' end point.
                        MySEinstance.Angle = FindAnglefromX(MySEinstance.x2, MySEinstance.z2, MySEinstance.x1, MySEinstance.z1) * 180.0# / Math.PI - 180.0#
                        MySEinstance.S = Math.Round(P3.Slabs(0).Bf * P3.GeneralInfo.ConvDX, 3)
                        MySEinstance.SetSupport()

                        MySEinstance.Tag = DS.TagManager.ReturnSetNextSupportElementTag
                        MySP.Add(MySEinstance)

                End Select
            End If
        End Sub

    End Class


End Module
