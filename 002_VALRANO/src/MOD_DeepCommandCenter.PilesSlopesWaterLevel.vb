' Builds and edits the geometry of a deep-excavation design section. It adds pile and slab support
' elements from two picked points, copies a support element along a line at fixed spacings,
' creates tunnel instances from a template, redraws the left and right ground-surface slopes, and
' sets water elevations per wall and stage. The voice handlers HandleSetSlope and
' HandleSetWaterLevel read option codes from the command's MyReasonActs list, take its first valid
' number, and pass both to the slope and water setters. Each element-creation path fills in
' coordinates, angle, spacing and lengths, then calls SetStages, SetActive and SetSupport in that
' order before appending the element to the caller's list. All edits write straight into the
' shared DesignSection's Staging surfaces, Water table, TunnelInstances and TagManager.
Option Strict Off
Option Explicit On

Imports System.Speech.Synthesis
Imports System.Data.OleDb
Imports DeepEx


Partial Module MOD_DeepCommandCenter

    Partial Public Class DeepCommandCenters


        ''' <summary>
        ''' Builds one pile element whose head is the first picked point and whose tip depth is
        ''' y(1). How it attaches depends on the item type of the first tag in ItemTagConnectList.
        ''' Types -1, SupportRothButton, 112 and 110 are handled; any other type falls through the
        ''' Select and adds nothing. A new element is appended to MySP only when its branch's
        ''' conditions hold.
        ''' </summary>
        Public Sub AddSupportElementPile(ByRef P3 As Project3D_Deep, ByRef MySP As List(Of SupportElement), ByRef x() As Double, ByRef y() As Double, ByRef MyN As Integer, ByRef DS As DesignSection, ByRef ItemTagConnectList As List(Of String), OptAskMakeVertical As Boolean)
            ' An empty tag list adds nothing at all, not even a free pile. The free case needs a
            ' first tag that maps to -1.
            If ItemTagConnectList.Count > 0 Then


                Dim MySupportElement As SupportElement
                Dim L As Double
                Select Case DS.TagManager.ItemTypeFromTag(ItemTagConnectList(0))
                    ' Free-standing pile with no connection. The head stays at the picked point
                    ' and the offset along a host is zero.
                    Case -1 'Nothing selected
                        MySupportElement = New SupportElement()
                        L = 0
                        MySupportElement.ConnectionTypeStart = HitItem.None
                        MySupportElement.ConnectStartItemTag = ""

                        MySupportElement.Type = 4  'pile support     
                        MySupportElement.x1 = x(0)
                        MySupportElement.z1 = y(0)
                        MySupportElement.LOff1 = 0
                        MySupportElement.z2 = y(1)

                        ' Choosing vertical sets x2 to x1, so the pile drops straight from the
                        ' head to depth y(1) at 90 degrees (pi/2 converted to degrees). Otherwise
                        ' the tip is the second picked point and FindAnglefromX's radian result is
                        ' turned into degrees and shifted by 180.
                        If OptAskMakeVertical Then
                            Dim MyMessage As String = "Would you like to make the pile element vertical?"
                            Dim answer As MsgBoxResult = MsgBox(MyMessage, vbYesNo, MyProgName + ":  Option")
                            If answer = vbYes Then
                                MySupportElement.x2 = x(0)
                                MySupportElement.Angle = Math.PI / 2 * 180 / Math.PI
                            Else
                                MySupportElement.x2 = x(1)
                                MySupportElement.Angle = FindAnglefromX(MySupportElement.x2, MySupportElement.z2, MySupportElement.x1, MySupportElement.z1) * 180 / Math.PI - 180 'in degrees
                            End If
                        Else
                            MySupportElement.x2 = x(1)
                            MySupportElement.Angle = FindAnglefromX(MySupportElement.x2, MySupportElement.z2, MySupportElement.x1, MySupportElement.z1) * 180 / Math.PI - 180 'in degrees
                        End If

                        ' Default spacing of 8 applies to US units. It is replaced by 2 further
                        ' down when the unit system's enum value is above US.
                        MySupportElement.S = 8.0#
                        MySupportElement.MyPile = New FootingPile
                        ' The name comes from the list count before this element is added. With 3
                        ' elements already in MySP, the new pile is "P4".
                        Dim N As Integer = MySP.Count
                        MySupportElement.MyPile.Pile.Name = "P" & N + 1
                        MySupportElement.MyPile.Pile.Type = 1 'straight pile
                        MySupportElement.MyPile.Pile.isHelical = False
                        MySupportElement.MyPile.Pile.Angle = MySupportElement.Angle
                        MySupportElement.MyPile.Pile.X = MySupportElement.x1
                        MySupportElement.MyPile.Pile.Z = MySupportElement.z1
                        MySupportElement.MyPile.Pile.Angle = MySupportElement.Angle

                        MySupportElement.Type = 4
                        MySupportElement.LOff1 = 0
                        Dim L1 As Double
                        ' Straight-line length from head to tip. For example, head (0, 0) and tip
                        ' (0, -10) gives L1 = 10.
                        L1 = Math.Sqrt((MySupportElement.x2 - MySupportElement.x1) ^ 2 + (MySupportElement.z2 - MySupportElement.z1) ^ 2)

                        ' A single Lsection spans the whole length L1. It is added to Li before
                        ' ResetDetailedSection so the reset sees the full pile.
                        Dim sec As New Lsection(L1, 0)
                        ' The free length defaults to 2 in US units or 0.5 otherwise, and the
                        ' fixed length is the rest. A 10 m metric pile gives Lfix = 9.5. A pile
                        ' shorter than Lfree gets a negative Lfix, because nothing here limits it.
                        MySupportElement.MyPile.Pile.Lfree = 2.0#  'value in feet  (6.56168 feet = 2meters)
                        If DS.ProjectInfo.UnitSystem > eUNIT_SYSTEM.US Then MySupportElement.MyPile.Pile.Lfree = 0.5   '0.5 m
                        MySupportElement.MyPile.Pile.Lfix = L1 - MySupportElement.MyPile.Pile.Lfree
                        MySupportElement.Lfree = MySupportElement.MyPile.Pile.Lfree
                        MySupportElement.Lfix = MySupportElement.MyPile.Pile.Lfix

                        MySupportElement.MyPile.Pile.Li.Add(sec)
                        MySupportElement.MyPile.ResetDetailedSection(P3)

                        ' Sizes the element's per-stage data to the section's stage count, then
                        ' marks it active from stage MyN on.
                        MySupportElement.SetStages(DS.GetNumberOfStages)
                        MySupportElement.SetActive(MyN, DS.GetNumberOfStages, True)

                        If DS.ProjectInfo.UnitSystem > eUNIT_SYSTEM.US Then MySupportElement.S = 2.0#

                        MySupportElement.SetSupport()
                        MySP.Add(MySupportElement)

                    ' Attaches to a support, but only one of Type 3 or Type 1. A tag that returns
                    ' no support, or a support of another type, adds nothing.
                    Case HitItem.SupportRothButton
                        Dim SupportI As Support = DS.TagManager.ReturnSupportFromTag(DS, ItemTagConnectList(0))
                        If SupportI IsNot Nothing Then
                            If SupportI.Type = 3 Or SupportI.Type = 1 Then
                                MySupportElement = New SupportElement()
                                MySupportElement.Tag = DS.TagManager.ReturnSetNextSupportElementTag
                                'find the distance between x(0) and supportInit.x
                                Dim Dist As Double
                                Dist = Math.Abs(SupportI.X - x(0))

                                MySupportElement.ConnectionTypeStart = HitItem.SupportRothButton
                                MySupportElement.ConnectStartItemTag = ItemTagConnectList(0)

                                MySupportElement.Type = 4  'pile support     
                                MySupportElement.x1 = x(0)
                                ' The head is moved to the support's elevation rather than the
                                ' picked y(0), while the tip still uses y(1).
                                MySupportElement.z1 = SupportI.Z  'keep z of support
                                MySupportElement.LOff1 = Math.Abs(SupportI.X - x(0))
                                MySupportElement.z2 = y(1)  'keep direction of slab pile


                                If OptAskMakeVertical Then
                                    Dim MyMessage As String = "Would you like to make the pile element vertical?"
                                    Dim answer As MsgBoxResult = MsgBox(MyMessage, vbYesNo, MyProgName + ":  Option")
                                    If answer = vbYes Then
                                        MySupportElement.x2 = x(0)
                                        MySupportElement.Angle = Math.PI / 2 * 180 / Math.PI
                                    Else
                                        MySupportElement.x2 = x(1)
                                        MySupportElement.Angle = FindAnglefromX(MySupportElement.x2, MySupportElement.z2, MySupportElement.x1, MySupportElement.z1) * 180 / Math.PI - 180 'in degrees
                                    End If
                                Else
                                    MySupportElement.x2 = x(1)
                                    MySupportElement.Angle = FindAnglefromX(MySupportElement.x2, MySupportElement.z2, MySupportElement.x1, MySupportElement.z1) * 180 / Math.PI - 180 'in degrees
                                End If

                                MySupportElement.S = 8.0#
                                MySupportElement.MyPile = New FootingPile
                                Dim N As Integer = MySP.Count
                                MySupportElement.MyPile.Pile.Name = "P" & N + 1
                                MySupportElement.MyPile.Pile.Type = 1 'straight pile
                                MySupportElement.MyPile.Pile.isHelical = False
                                MySupportElement.MyPile.Pile.Angle = MySupportElement.Angle
                                MySupportElement.MyPile.Pile.X = MySupportElement.x1
                                MySupportElement.MyPile.Pile.Z = MySupportElement.z1
                                MySupportElement.MyPile.Pile.Angle = MySupportElement.Angle

                                MySupportElement.Type = 4
                                ' Overwrites the plain horizontal offset set above with that
                                ' distance divided by the cosine of RAD(SupportI.Angle). The value
                                ' stored is therefore the offset along the support's own
                                ' direction.
                                MySupportElement.LOff1 = Math.Abs((MySupportElement.x1 - SupportI.X) / Math.Cos(RAD(SupportI.Angle)))
                                Dim L1 As Double
                                L1 = Math.Sqrt((MySupportElement.x2 - MySupportElement.x1) ^ 2 + (MySupportElement.z2 - MySupportElement.z1) ^ 2)

                                Dim sec As New Lsection(L1, 0)
                                MySupportElement.MyPile.Pile.Lfree = 2.0#  'value in feet  (6.56168 feet = 2meters)
                                If DS.ProjectInfo.UnitSystem > eUNIT_SYSTEM.US Then MySupportElement.MyPile.Pile.Lfree = 0.5   '0.5 m
                                MySupportElement.MyPile.Pile.Lfix = L1 - MySupportElement.MyPile.Pile.Lfree
                                MySupportElement.Lfree = MySupportElement.MyPile.Pile.Lfree
                                MySupportElement.Lfix = MySupportElement.MyPile.Pile.Lfix

                                MySupportElement.MyPile.Pile.Li.Add(sec)
                                MySupportElement.MyPile.ResetDetailedSection(P3)

                                MySupportElement.SetStages(DS.GetNumberOfStages)
                                MySupportElement.SetActive(MyN, DS.GetNumberOfStages, True)

                                If DS.ProjectInfo.UnitSystem > eUNIT_SYSTEM.US Then MySupportElement.S = 2.0#

                                MySupportElement.SetSupport()
                                MySP.Add(MySupportElement)
                            End If
                        End If

                    ' Attaches to another support element, but only one of Type 2 (the type
                    ' AddSupportElementSlab gives). The sub exits if the tag lookup returns
                    ' Nothing.
                    Case 112 'support element
                        Dim SupportElementI As SupportElement = DS.TagManager.ReturnSupportElementFromTag(DS, ItemTagConnectList(0))
                        If SupportElementI Is Nothing Then Exit Sub
                        If SupportElementI.Type = 2 Then
                            MySupportElement = New SupportElement()
                            MySupportElement.Tag = DS.TagManager.ReturnSetNextSupportElementTag
                            'find the distance between the start of the slab and x(0), y(0)
                            Dim Dist As Double
                            ' The offset is the straight distance from the host's start to the
                            ' picked head. For example, host start (0, 0) and click (3, 4) gives
                            ' LOff1 = 5.
                            Dist = Math.Sqrt((SupportElementI.x1 - x(0)) ^ 2 + (SupportElementI.z1 - y(0)) ^ 2)

                            MySupportElement.ConnectionTypeStart = 112
                            MySupportElement.ConnectStartItemTag = ItemTagConnectList(0)

                            MySupportElement.Type = 4  'pile support     
                            MySupportElement.x1 = x(0)
                            MySupportElement.z1 = y(0)
                            MySupportElement.LOff1 = Dist
                            MySupportElement.z2 = y(1)

                            If OptAskMakeVertical Then
                                Dim MyMessage As String = "Would you like to make the pile element vertical?"
                                Dim answer As MsgBoxResult = MsgBox(MyMessage, vbYesNo, MyProgName + ":  Option")
                                If answer = vbYes Then
                                    MySupportElement.x2 = x(0)
                                    MySupportElement.Angle = Math.PI / 2 * 180 / Math.PI
                                Else
                                    MySupportElement.x2 = x(1)
                                    MySupportElement.Angle = FindAnglefromX(MySupportElement.x2, MySupportElement.z2, MySupportElement.x1, MySupportElement.z1) * 180 / Math.PI - 180 'in degrees
                                End If
                            Else
                                MySupportElement.x2 = x(1)
                                MySupportElement.Angle = FindAnglefromX(MySupportElement.x2, MySupportElement.z2, MySupportElement.x1, MySupportElement.z1) * 180 / Math.PI - 180 'in degrees
                            End If

                            MySupportElement.S = 8.0#
                            MySupportElement.MyPile = New FootingPile
                            Dim N As Integer = MySP.Count
                            MySupportElement.MyPile.Pile.Name = "P" & N + 1
                            MySupportElement.MyPile.Pile.Type = 1 'straight pile
                            MySupportElement.MyPile.Pile.isHelical = False
                            MySupportElement.MyPile.Pile.Angle = MySupportElement.Angle
                            MySupportElement.MyPile.Pile.X = MySupportElement.x1
                            MySupportElement.MyPile.Pile.Z = MySupportElement.z1
                            MySupportElement.MyPile.Pile.Angle = MySupportElement.Angle

                            MySupportElement.Type = 4
                            Dim L1 As Double
                            L1 = Math.Sqrt((MySupportElement.x2 - MySupportElement.x1) ^ 2 + (MySupportElement.z2 - MySupportElement.z1) ^ 2)

                            Dim sec As New Lsection(L1, 0)
                            MySupportElement.MyPile.Pile.Lfree = 2.0#  'value in feet  (6.56168 feet = 2meters)
                            If DS.ProjectInfo.UnitSystem > eUNIT_SYSTEM.US Then MySupportElement.MyPile.Pile.Lfree = 0.5   '0.5 m
                            MySupportElement.MyPile.Pile.Lfix = L1 - MySupportElement.MyPile.Pile.Lfree
                            MySupportElement.Lfree = MySupportElement.MyPile.Pile.Lfree
                            MySupportElement.Lfix = MySupportElement.MyPile.Pile.Lfix

                            MySupportElement.MyPile.Pile.Li.Add(sec)
                            MySupportElement.MyPile.ResetDetailedSection(P3)

                            MySupportElement.SetStages(DS.GetNumberOfStages)
                            MySupportElement.SetActive(MyN, DS.GetNumberOfStages, True)
                            If DS.ProjectInfo.UnitSystem > eUNIT_SYSTEM.US Then MySupportElement.S = 2.0#
                            MySupportElement.SetSupport()
                            MySP.Add(MySupportElement)
                        End If

                    ' Attaches to a slab item. The connection is recorded as
                    ' HitItem.ReinforcementSlab with a zero offset, and the head stays at the
                    ' picked point.
                    Case 110 'slab  
                        MySupportElement = New SupportElement()
                        Dim L1 As Double
                        L = 0
                        MySupportElement.ConnectionTypeStart = HitItem.ReinforcementSlab
                        MySupportElement.ConnectStartItemTag = ItemTagConnectList(0)

                        MySupportElement.Type = 4  'pile support     
                        MySupportElement.x1 = x(0)
                        MySupportElement.z1 = y(0)
                        MySupportElement.LOff1 = 0
                        MySupportElement.z2 = y(1)


                        If OptAskMakeVertical Then
                            Dim MyMessage As String = "Would you like to make the pile element vertical?"
                            Dim answer As MsgBoxResult = MsgBox(MyMessage, vbYesNo, MyProgName + ":  Option")
                            If answer = vbYes Then
                                MySupportElement.x2 = x(0)
                                MySupportElement.Angle = Math.PI / 2 * 180 / Math.PI
                            Else
                                MySupportElement.x2 = x(1)
                                MySupportElement.Angle = FindAnglefromX(MySupportElement.x2, MySupportElement.z2, MySupportElement.x1, MySupportElement.z1) * 180 / Math.PI - 180 'in degrees
                            End If
                        Else
                            MySupportElement.x2 = x(1)
                            MySupportElement.Angle = FindAnglefromX(MySupportElement.x2, MySupportElement.z2, MySupportElement.x1, MySupportElement.z1) * 180 / Math.PI - 180 'in degrees
                        End If

                        MySupportElement.S = 8.0#
                        MySupportElement.MyPile = New FootingPile
                        Dim N As Integer = MySP.Count
                        MySupportElement.MyPile.Pile.Name = "P" & N + 1
                        MySupportElement.MyPile.Pile.Type = 1 'straight pile
                        MySupportElement.MyPile.Pile.isHelical = False
                        MySupportElement.MyPile.Pile.Angle = MySupportElement.Angle
                        MySupportElement.MyPile.Pile.X = MySupportElement.x1
                        MySupportElement.MyPile.Pile.Z = MySupportElement.z1
                        MySupportElement.MyPile.Pile.Angle = MySupportElement.Angle

                        MySupportElement.Type = 4
                        MySupportElement.LOff1 = 0

                        L1 = Math.Sqrt((MySupportElement.x2 - MySupportElement.x1) ^ 2 + (MySupportElement.z2 - MySupportElement.z1) ^ 2)

                        Dim sec As New Lsection(L1, 0)
                        MySupportElement.MyPile.Pile.Lfree = 2.0#  'value in feet  (6.56168 feet = 2meters)
                        If DS.ProjectInfo.UnitSystem > eUNIT_SYSTEM.US Then MySupportElement.MyPile.Pile.Lfree = 0.5   '0.5 m
                        MySupportElement.MyPile.Pile.Lfix = L1 - MySupportElement.MyPile.Pile.Lfree
                        MySupportElement.Lfree = MySupportElement.MyPile.Pile.Lfree
                        MySupportElement.Lfix = MySupportElement.MyPile.Pile.Lfix

                        MySupportElement.MyPile.Pile.Li.Add(sec)
                        MySupportElement.MyPile.ResetDetailedSection(P3)

                        MySupportElement.SetStages(DS.GetNumberOfStages)
                        MySupportElement.SetActive(MyN, DS.GetNumberOfStages, True)
                        If DS.ProjectInfo.UnitSystem > eUNIT_SYSTEM.US Then MySupportElement.S = 2.0#
                        MySupportElement.SetSupport()
                        MySP.Add(MySupportElement)
                End Select

            End If
        End Sub


        ''' <summary>
        ''' Appends copies of SE to MySP. The first copy sits at offset Loff1, and each copy steps
        ''' both LOff1 and LOff2 by s. SE itself is not added. Copies continue while the offset
        ''' stays below Lmax minus a quarter of SE.S.
        ''' </summary>
        Public Sub ReplicateSupportElementAtRegularSpacings(ByRef SE As SupportElement, ByRef MySP As List(Of SupportElement), ByRef s As Double, ByRef Loff1 As Double, ByRef Lmax As Double, ByRef DS As DesignSection)
            Dim TmpL1 As Double = Loff1
            Dim Tmpl2 As Double = SE.LOff2
            Dim SupElCopy As SupportElement
            ' Worked case: Loff1 = 0, s = 2, Lmax = 7 and SE.S = 8 give a limit of 5, so copies
            ' are made at 0, 2 and 4. If s is zero or negative and the first offset is under the
            ' limit, the loop never ends.
            While TmpL1 < Lmax - SE.S * 0.5 / 2

                SupElCopy = New SupportElement
                ' Each copy gets its own tag from TagManager after CopyTo. CheckCoordinates then
                ' runs with the new offsets already set.
                SE.CopyTo(SupElCopy, False)
                SupElCopy.Tag = DS.TagManager.ReturnSetNextSupportElementTag
                SupElCopy.LOff1 = TmpL1
                SupElCopy.LOff2 = Tmpl2
                SupElCopy.CheckCoordinates(DS, Nothing)
                TmpL1 += s
                Tmpl2 += s
                MySP.Add(SupElCopy)
            End While
        End Sub

        ''' <summary>
        ''' Builds a free slab element (Type 2) from the first picked point to the second. No
        ''' connection is recorded and ItemTagConnectList is not read.
        ''' </summary>
        Public Sub AddSupportElementSlab(ByRef P3 As Project3D_Deep, ByRef MySP As List(Of SupportElement), ByRef x() As Double, ByRef y() As Double, ByRef MyN As Integer, ByRef DS As DesignSection, ByRef ItemTagConnectList As List(Of String), OptAskMakeHorizontal As Boolean)

            Dim MySupportElement As SupportElement
            MySupportElement = New SupportElement()
            Dim L As Double = 0


            MySupportElement.ConnectionTypeStart = HitItem.None
            MySupportElement.ConnectStartItemTag = ""

            MySupportElement.Type = 2
            MySupportElement.x1 = x(0)
            MySupportElement.z1 = y(0)
            MySupportElement.LOff1 = 0
            MySupportElement.z2 = y(1)

            If OptAskMakeHorizontal Then
                Dim MyMessage As String = "Would you like to make the slab element horizontal?"
                Dim answer As MsgBoxResult = MsgBox(MyMessage, vbYesNo, MyProgName + ":  Option")
                ' Choosing horizontal keeps the end at the start's elevation. x2 is still the
                ' second picked X, so only the end's height changes.
                If answer = vbYes Then
                    MySupportElement.z2 = y(0)
                End If
                MySupportElement.x2 = x(1)
                MySupportElement.Angle = FindAnglefromX(MySupportElement.x2, MySupportElement.z2, MySupportElement.x1, MySupportElement.z1) * 180 / Math.PI - 180 'in degrees
            Else
                MySupportElement.x2 = x(1)
                MySupportElement.Angle = FindAnglefromX(MySupportElement.x2, MySupportElement.z2, MySupportElement.x1, MySupportElement.z1) * 180 / Math.PI - 180 'in degrees
            End If
            MySupportElement.S = 8.0#

            MySupportElement.LOff1 = 0


            Dim L1 As Double
            ' A slab's whole length is counted as free length, rounded to 5 decimals, with no
            ' fixed part. For example, (0, 0) to (3, 4) gives Lfree = 5.
            L1 = Math.Sqrt((MySupportElement.x2 - MySupportElement.x1) ^ 2 + (MySupportElement.z2 - MySupportElement.z1) ^ 2)
            MySupportElement.Lfree = Math.Round(L1, 5)
            MySupportElement.Lfix = 0

            MySupportElement.SetStages(DS.GetNumberOfStages)
            MySupportElement.SetActive(MyN, DS.GetNumberOfStages, True)
            If DS.ProjectInfo.UnitSystem > eUNIT_SYSTEM.US Then MySupportElement.S = 2.0#
            MySupportElement.SetSupport()
            MySP.Add(MySupportElement)


        End Sub

        ''' <summary>
        ''' Clones the template tInit and tags the clone from the current count. With 2 tunnels
        ''' already present, the tag is "TUN_3". The clone is regenerated for stage MyN and then
        ''' added to DS.TunnelInstances.
        ''' </summary>
        Public Sub AddTunnelInstance(ByRef DS As DesignSection, ByRef MyN As Integer, ByRef tInit As TunnelInstance, ByRef tsec As List(Of TunnelSection), ByRef Linings As List(Of LiningSection))
            'find next available tunnel ID
            Dim MyMessage As String
            MyMessage = "Tunnel " & DS.TunnelInstances.Count + 1


            Dim TunnelInstanceTag As Integer
            TunnelInstanceTag = DS.TunnelInstances.Count + 1
            Dim Tinst As New TunnelInstance
            Tinst = tInit.Clone(False)
            Tinst.Tag = "TUN_" & TunnelInstanceTag
            RegenerateAndSetTunnelInstance(Tinst, MyN, tsec, Linings, DS.GetNumberOfStages, DS.ProjectInfo)
            DS.TunnelInstances.Add(Tinst)
        End Sub

        ''' <summary>
        ''' Resolves the tunnel's cross-section, rebuilds its regions and sets its stage activity.
        ''' It deactivates stages 0 to MyN - 1 and then activates MyN to nST.
        ''' </summary>
        Public Sub RegenerateAndSetTunnelInstance(ByRef t As TunnelInstance, ByRef MyN As Integer, ByRef tsec As List(Of TunnelSection), ByRef Linings As List(Of LiningSection), ByRef nST As Integer, ByRef MyI As ProjectInformation)
            Dim index As Integer = 0
            ' With no sections yet, a default section is created and used. Otherwise the section
            ' is found by the tunnel's SectionTag, and the first section is used when the tag is
            ' not found.
            If tsec.Count = 0 Then
                Dim NewSection As New TunnelSection(True)
                NewSection.SetDefault(MyI)
                tsec.Add(NewSection)
            Else
                index = TunnelSection.ReturnIndexBasedOnTag(t.SectionTag, tsec)
                If index < 0 Then index = 0
            End If
            ' Writes back the tag of the section actually used, so a missing or stale tag is
            ' replaced.
            t.SectionTag = tsec(index).Tag
            t.GenerateRegions(tsec(index), MyI, Linings)
            t.DeActivateFromStage(0, MyN - 1)
            t.ActivateFromStage(MyN, nST)
        End Sub

        ''' <summary>
        ''' Needs an up/down word, a side and a number, or it returns without change. Code 3 in
        ''' MyReasonActs keeps the slope positive; without it the angle is negated, so "10" becomes
        ''' -10 degrees. UpD is 1 for code 1, -1 for code 0 and 0 for code 2. The later checks win,
        ''' and UpD stays 0 when none match.
        ''' </summary>
        Public Sub HandleSetSlope(ByRef MyVC As MyVoiceCommandActionResult, ByRef DS() As DesignSection, ByRef DSindex As Integer, ByRef MyN As Integer, Optional LaunchForm As Boolean = True)
            If MyVC.HasUpDown = False Then Exit Sub
            If MyVC.HasSide = False Then Exit Sub
            If MyVC.HasValidNumber = False Then Exit Sub

            Dim PosSlope As Boolean = False

            If MyVC.MyReasonActs.Contains(3) Then PosSlope = True
            Dim UpD As Integer  '1 up   -1 down
            If MyVC.MyReasonActs.Contains(1) Then UpD = 1
            If MyVC.MyReasonActs.Contains(0) Then UpD = -1
            If MyVC.MyReasonActs.Contains(2) Then UpD = 0
            Dim LeftB As Double
            Dim L As Double = MyVC.ReturnFirstValidNumber
            If PosSlope = False Then L *= -1

            Select Case UpD
                Case -1
                    ' The left slope ends at the elevation of the left surface's last point on
                    ' wall 0, stage MyN.
                    LeftB = DS(DSindex).Staging(0).S(MyN).SurfaceL(DS(DSindex).Staging(0).S(MyN).SurfaceL.GetUpperBound(0)).Y
                    SetLeftSlope(DS(DSindex).Staging(0).S(MyN), L, False, DS(DSindex), 0, LeftB)

                Case 0
                    LeftB = DS(DSindex).Staging(0).S(MyN).SurfaceR(0).Y
                    ' The right side of wall 0 starts at the elevation of its right surface's
                    ' first point. The center points of the two walls' stage MyN are then matched.
                    SetRightSlope(DS(DSindex).Staging(0).S(MyN), L, False, DS(DSindex), 0, LeftB)
                    'match center dimensions if both uses a center point
                    MatchCenterPointsForTwoWalls(DS(DSindex).Staging(0).S(MyN), DS(DSindex).Staging(1).S(MyN))
                Case 1
                    ' Code 1 edits the second wall's right surface when a right wall is used, and
                    ' wall 0's right surface otherwise.
                    If DS(DSindex).UseRightWall Then
                        LeftB = DS(DSindex).Staging(1).S(MyN).SurfaceR(0).Y
                        SetRightSlope(DS(DSindex).Staging(1).S(MyN), L, False, DS(DSindex), 1, LeftB)
                    Else
                        LeftB = DS(DSindex).Staging(0).S(MyN).SurfaceR(0).Y
                        SetRightSlope(DS(DSindex).Staging(0).S(MyN), L, False, DS(DSindex), 0, LeftB)
                    End If

            End Select
        End Sub

        ''' <summary>
        ''' Redraws the left ground surface as one straight segment. It keeps the original first X,
        ''' ends at the wall's X at elevation EL1, and raises the far end by tan(angle) times the
        ''' horizontal distance. The angle is in degrees unless isRad is True.
        ''' </summary>
        Public Sub SetLeftSlope(ByRef ST As Stage, ByRef VALang As Double, ByRef isRad As Boolean, ByRef DS As DesignSection, ByRef Windx As Integer, ByRef EL1 As Double)
            Dim b As Double
            Dim bE As Double
            Dim TotalH As Double
            Dim XT As Double
            Dim YT As Double
            Dim VAL1 As Double
            VAL1 = VALang
            If Not isRad Then VAL1 = VAL1 * (Math.PI / 180)


            XT = ST.SurfaceL(0).X
            YT = ST.SurfaceL(0).Y
            b = ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).X
            bE = ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y

            ' ReDim without Preserve discards the old points. That is why the first X is saved in
            ' XT beforehand and written back.
            ReDim ST.SurfaceL(1)

            ST.SurfaceL(0).X = XT
            ST.SurfaceL(1).Y = EL1
            ST.SurfaceL(1).X = DS.MyWall(Windx).X
            TotalH = Math.Abs(ST.SurfaceL(1).X - ST.SurfaceL(0).X)
            ' Worked case: XT = -50, wall X = 0, EL1 = 100 and 10 degrees give 100 + 0.1763 * 50 =
            ' 108.82. A negative angle puts the far end below EL1.
            ST.SurfaceL(0).Y = EL1 + Math.Tan(VAL1) * TotalH
        End Sub

        ''' <summary>
        ''' Redraws the right ground surface as two points. The first keeps its X at elevation EL1,
        ''' and the second rises by tan(angle) times the horizontal run to the old last point's X.
        ''' The angle is in degrees unless isRad is True.
        ''' </summary>
        Public Sub SetRightSlope(ByRef ST As Stage, ByRef VALang As Double, ByRef isRad As Boolean, ByRef DS As DesignSection, ByRef Windx As Integer, ByRef EL1 As Double)
            Dim b As Double
            Dim bE As Double
            Dim TotalH As Double
            Dim VAL1 As Double
            Dim XT As Double
            Dim YT As Double

            VAL1 = VALang
            If Not isRad Then VAL1 = VAL1 * (Math.PI / 180)


            XT = ST.SurfaceR(0).X
            YT = ST.SurfaceR(0).Y
            b = ST.SurfaceR(ST.SurfaceR.GetUpperBound(0)).X
            bE = ST.SurfaceR(ST.SurfaceR.GetUpperBound(0)).Y

            ' Preserve keeps the existing points. The second point's X is then left as it was
            ' unless a right wall is used.
            ReDim Preserve ST.SurfaceR(1)

            ST.SurfaceR(0).Y = EL1
            ST.SurfaceR(0).X = XT
            TotalH = Math.Abs(b - ST.SurfaceR(0).X)
            ' Worked case: first X = 0, old last X = 50, EL1 = 100 and -10 degrees give 100 -
            ' 0.1763 * 50 = 91.18.
            ST.SurfaceR(1).Y = EL1 + Math.Tan(VAL1) * TotalH
            ' With a right wall, the end X is the project's right limit for wall 1. For any other
            ' Windx it is the second wall's X.
            If DS.UseRightWall Then
                If Windx = 1 Then
                    ST.SurfaceR(1).X = DS.ProjectInfo.Right

                Else
                    ST.SurfaceR(1).X = DS.Staging(1).MyWall.X
                End If

            End If
        End Sub

        ''' <summary>
        ''' Needs a number and a side, or it returns. The side is -1 for code 0, 0 for code 2 and 1
        ''' for code 1, with later checks winning. Code 6 makes the number an elevation instead of a
        ''' depth below the wall top.
        ''' </summary>
        Public Sub HandleSetWaterLevel(ByRef MyVC As MyVoiceCommandActionResult, ByRef DS As DesignSection, ByRef MyN As Integer, Optional LaunchForm As Boolean = True)

            If MyVC.HasValidNumber = False Then Exit Sub
            If MyVC.HasSide = False Then Exit Sub
            Dim IsDepthFromTopB As Boolean = True

            Dim IsSide As Integer = -1
            If MyVC.MyReasonActs.Contains(0) Then IsSide = -1
            If MyVC.MyReasonActs.Contains(2) Then IsSide = 0
            If MyVC.MyReasonActs.Contains(1) Then IsSide = 1
            If MyVC.MyReasonActs.Contains(6) Then IsDepthFromTopB = False
            Dim val As Double
            val = MyVC.ReturnFirstValidNumber

            SetWaterLevel(DS, IsSide, MyN, val, IsDepthFromTopB)
        End Sub

        ''' <summary>
        ''' Writes a water elevation for stage MyN. Z is used for the left of wall 0, and Zexc for
        ''' the excavation side. Any IsSide other than -1, 0 or 1 changes nothing.
        ''' </summary>
        Public Sub SetWaterLevel(ByRef DS As DesignSection, ByRef IsSide As Integer, ByRef MyN As Integer, ByRef val As Double, ByRef IsDepthB As Boolean)
            Select Case IsSide
                Case -1
                    ' A depth becomes an elevation below the wall top, so top 100 and depth 15
                    ' give 85. Because val is ByRef, the caller's variable also ends up holding
                    ' the elevation.
                    If IsDepthB Then val = DS.Staging(0).MyWall.Top - val
                    DS.Water(0, MyN).Z = val
                    'final stage left

                Case 0
                    If IsDepthB Then val = DS.Staging(0).MyWall.Top - val
                    DS.Water(0, MyN).Zexc = val

                    ' With a right wall, the zone between the walls shares one level. It is wall
                    ' 0's excavation side and the second wall's Z.
                    If DS.UseRightWall Then
                        DS.Water(1, MyN).Z = val
                    End If

                Case 1
                    If DS.UseRightWall Then
                        ' Depth for the right side is measured from the second wall's top when a
                        ' right wall is used, otherwise from wall 0's top.
                        If IsDepthB Then val = DS.Staging(1).MyWall.Top - val
                        DS.Water(1, MyN).Zexc = val
                    Else
                        If IsDepthB Then val = DS.Staging(0).MyWall.Top - val
                        DS.Water(0, MyN).Zexc = val
                    End If

            End Select
        End Sub

        ''' <summary>
        ''' Same as SetWaterLevel but for wall iW, with depths measured from that wall's top. A
        ''' level between two walls is written to both neighbours' entries.
        ''' </summary>
        Public Sub SetWaterLevelMultWalls(ByRef DS As DesignSection, ByRef IsSide As Integer, ByRef MyN As Integer, ByRef val As Double, ByRef IsDepthB As Boolean, ByRef iW As Integer)

            Select Case IsSide
                Case -1
                    If IsDepthB Then val = DS.Staging(iW).MyWall.Top - val
                    ' With iW above 0, the level left of wall iW is also stored as the previous
                    ' wall's Zexc.
                    DS.Water(iW, MyN).Z = val
                    'final stage left
                    If iW > 0 And DS.GetNumberOfWalls > 0 Then
                        DS.Water(iW - 1, MyN).Zexc = val
                    End If
                Case 0
                    If IsDepthB Then val = DS.Staging(iW).MyWall.Top - val
                    DS.Water(iW, MyN).Zexc = val

                    ' The excavation-side level is copied to the next wall's Z only when a right
                    ' wall is used and iW is below GetNumberOfWalls.
                    If DS.UseRightWall And iW < DS.GetNumberOfWalls Then
                        DS.Water(iW + 1, MyN).Z = val
                    End If

                Case 1
                    If DS.UseRightWall Then
                        If IsDepthB Then val = DS.Staging(iW).MyWall.Top - val
                        DS.Water(iW, MyN).Zexc = val
                        If iW < DS.GetNumberOfWalls Then
                            DS.Water(iW + 1, MyN).Z = val
                        End If
                    Else
                        ' Without a right wall, the right side only sets this wall's Zexc and no
                        ' neighbour is touched.
                        If IsDepthB Then val = DS.Staging(iW).MyWall.Top - val
                        DS.Water(iW, MyN).Zexc = val

                    End If

            End Select
        End Sub

    End Class

End Module
