' Extends the strut record with helpers that fit hydraulic jacks and transition pieces into a
' strut's length, find its start and end nodes, place length points along its plan direction,
' derive unbraced lengths, look struts up in lists, and save them as XML. fixTransitions rebuilds
' the type 3 segments from the reference strut; adjustHydraulics then uses getRemainingLength to
' share the leftover length among the jacks. GetStartEndNodes wraps SetStartAndEndNodes and feeds
' both RepositiionLengthPoints and ReturnListWithinElevationLimits. WriteXMLlist numbers each
' strut and hands it to WriteToXML, while ReadXMLlist empties the target list and rebuilds one
' strut per "Strut3DD" node.
Imports System.Xml

Partial Module MOD_Struts3D
    Partial Public Class Strut3DD
        Public SP_Index%
        Public StrutSectionType%
        Public N1%
        Public WL1_Index%
        Public OFFset1#
        Public N2%
        Public WL2_Index%
        Public OFFset2#
        Public S#
        Public GENERALTYPE%
        Public AngleZ#
        Public AngleXY#
        Public Luser#
        ''' <summary>
        ''' ReturnFromTag and ReturnIndexFromTag use Tag as the lookup key, and WriteToXML saves it.
        ''' </summary>
        Public Tag$


        ''' <summary>
        ''' Rebuilds all type 3 segments from refStrut. Left transitions go in order just after the
        ''' first segment, and right transitions go at the end. For example, [A, B] with left
        ''' transitions L1, L2 and right transition R becomes [A, L1, L2, B, R]. The result is
        ''' always True.
        ''' </summary>
        Public Function fixTransitions(ByRef segList As List(Of HYDstrutComponent), ByRef refStrut As HydraulicStrut) As Boolean
            'fix the transitions if any
            For i = segList.Count - 1 To 0 Step -1
                If segList(i).Type = 3 Then
                    segList.RemoveAt(i)
                End If
            Next

            ' An empty list has no first segment to follow, so left transitions start at index 0.
            Dim start = If(segList.Count > 0, 1, 0)
            For Each trans In refStrut.LeftTransitions
                Dim tc As New HYDstrutComponent With {.Type = 3, .Length = trans.L}
                segList.Insert(start, tc)
                start += 1
            Next

            For Each trans In refStrut.RightTransitions
                Dim tc As New HYDstrutComponent With {.Type = 3, .Length = trans.L}
                segList.Add(tc)
            Next
            Return True
        End Function

        ''' <summary>
        ''' Returns totalLength minus the summed segment lengths. When the flag is True, type 1
        ''' segments count at rangeMin, so the result is the room left if every jack were fully
        ''' closed. The result is negative when the segments already exceed totalLength.
        ''' </summary>
        Public Function getRemainingLength(totalLength As Double, ByRef segList As List(Of HYDstrutComponent), flagRemainingWithHydFullyCompressed As Boolean) As Double
            Dim retVal As Double
            For Each seg In segList
                If seg.Type = 1 And flagRemainingWithHydFullyCompressed = True Then
                    retVal += seg.rangeMin
                Else
                    retVal += seg.Length
                End If
            Next
            Return totalLength - retVal
        End Function

        Public Function adjustHydraulics(totalLength As Double, ByRef segList As List(Of HYDstrutComponent), ByRef refStr As HydraulicStrut) As Boolean
            ' A zero count also keeps the division below from running. The segments are left
            ' unchanged in that case.
            Dim count = getHydraulicsCount(segList)
            If count = 0 Then Return False

            Dim retVal = True
            Dim hydLMin = refStr.HYD_Lmin
            Dim hydLMax = refStr.HYD_Lmax

            ' The free length is shared equally among the jacks. For example, total 10, other
            ' segments 7 and two jacks with rangeMin 0.5 give remaining 2 and len 1. With HYD_Lmin
            ' 0.8 and HYD_Lmax 1.2, each jack becomes 1.5 (rangeMin plus len) and the function
            ' returns True.
            Dim remaining = getRemainingLength(totalLength, segList, True)
            Dim len = remaining / count

            For Each seg In segList
                If seg.Type = 1 Then
                    ' Each jack's extension beyond its rangeMin is held within [HYD_Lmin, HYD_Lmax].
                    ' False means at least one jack was clamped, so the segments no longer add up
                    ' to totalLength.
                    If len >= hydLMin Then
                        seg.Length = seg.rangeMin + Math.Min(len, hydLMax)
                        ' For example, len 1.5 with HYD_Lmax 1.2 gives rangeMin + 1.2 and returns
                        ' False.
                        If len > hydLMax Then
                            seg.Length = seg.rangeMin + hydLMax
                            retVal = False
                        End If
                    Else
                        ' A negative remaining length also lands here, so each jack still gets at
                        ' least rangeMin + HYD_Lmin.
                        retVal = False
                        seg.Length = seg.rangeMin + hydLMin
                    End If
                End If
            Next
            Return retVal
        End Function

        ''' <summary>
        ''' Returns the Type of the first segment whose closed range L1..L2 holds pos. On a shared
        ''' boundary the earlier segment in the list wins, and -1 means no segment holds pos.
        ''' </summary>
        Public Function getSegmentTypeAt(pos As Double, ByRef refSeg As List(Of HYDwaleSEG)) As Integer
            getSegmentTypeAt = -1
            For Each seg In refSeg
                If pos >= seg.L1 And pos <= seg.L2 Then
                    getSegmentTypeAt = seg.Type
                    Exit For
                End If
            Next
        End Function

        ''' <summary>
        ''' Returns a two-item list, start node first and end node second. The offsets
        ''' SetStartAndEndNodes computes are dropped here. The connector flags are passed ByRef, so
        ''' the caller sees whether connectors were found.
        ''' </summary>
        Public Function GetStartEndNodes(ByRef MyN%,
                                            ByRef NN() As NODE,
                                            ByRef MyI As ProjectInformation,
                                            ByRef WLS As List(Of WaleSegment),
                                            OptConsiderWaleConnectors As Boolean,
                                            ByRef P3 As Project3D_Deep,
                                            Optional ByRef ConnectorFoundStart As Boolean = False,
                                            Optional ByRef ConnectorFoundEnd As Boolean = False) As List(Of NODE)
            Dim Succesfull As Boolean = False
            Dim N0 As New List(Of NODE)
            Dim PT0, PT1 As NODE
            Dim OffsetL1, OffsetL2 As Double

            SetStartAndEndNodes(PT0, PT1, NN, OffsetL1, OffsetL2, P3.WallPerimeters, WLS, OptConsiderWaleConnectors, P3, ConnectorFoundStart, ConnectorFoundEnd)

            N0.Add(PT0)
            N0.Add(PT1)

            Return N0
        End Function

        ''' <summary>
        ''' Lists the zero-based indexes where IsActive is True. If ExtendToNstages is nonzero, the
        ''' last stage is active and Nstages is past the array, the indexes up to Nstages inclusive
        ''' are appended. For example, IsActive {False, True, True} with Nstages 4 gives 1, 2, 3, 4.
        ''' </summary>
        Public Function ReturnListOfActiveStages(Optional ExtendToNstages As Integer = 0, Optional Nstages As Integer = 0) As List(Of Integer)
            Dim Myret As New List(Of Integer)
            For i = 0 To IsActive.GetUpperBound(0)
                If IsActive(i) Then Myret.Add(i)
            Next
            If ExtendToNstages <> 0 Then
                Dim imax As Integer = IsActive.GetUpperBound(0)
                If IsActive(imax) = True And Nstages > imax Then
                    For i = imax + 1 To Nstages
                        Myret.Add(i)
                    Next
                End If
            End If
            Return Myret
        End Function

        ''' <summary>
        ''' Places every length point along the plan direction from the start node toward the end
        ''' node, with wale connectors ignored.
        ''' </summary>
        Public Sub RepositiionLengthPoints(ByRef MyN%,
                                            ByRef NN() As NODE,
                                            ByRef MyI As ProjectInformation,
                                            ByRef WLS As List(Of WaleSegment),
                                            ByRef P3 As Project3D_Deep)
            If LengthPTS.Count = 0 Then Exit Sub
            Dim useConnector As Boolean = False

            Dim N0 = GetStartEndNodes(MyN, NN, MyI, WLS, useConnector, P3, False, False)
            ' Points are moved only when both end nodes came back.
            If N0.Count = 2 Then
                Dim THETArad# = FindAnglefromX(N0(0), N0(1))

                For i = 0 To LengthPTS.Count - 1
                    SetRepositionLengthPoint(LengthPTS(i), N0(0), THETArad)
                Next
            End If
        End Sub
        ''' <summary>
        ''' Steps LP.L along the angle in the XY plane from ND0. For example, start (0, 0, 5) with L
        ''' 2 and angle 0 gives (2, 0, 5). Z is copied from the start node, so points keep the start
        ''' elevation.
        ''' </summary>
        Public Sub SetRepositionLengthPoint(ByRef LP As StrutLengthPoint, ND0 As NODE, ByRef THETArad#)

            'Length point pos1 and pos2
            LP.POS.X = ND0.X + LP.L * Math.Cos(THETArad)
            LP.POS.Y = ND0.Y + LP.L * Math.Sin(THETArad)
            LP.POS.Z = ND0.Z
        End Sub

        ''' <summary>
        ''' Builds vertical and horizontal support positions that start at 0 and end at Lfree.
        ''' Points short of Lfree are added by FixityMode: 3 adds to both lists, 2 to horizontal
        ''' only, 1 to vertical only, and other modes add nothing. Each unbraced length is the
        ''' largest gap between neighbouring entries, in LengthPTS order. For example, Lfree 10 and
        ''' one mode-2 point at 4 give LuH 6 and LuV 10.
        ''' </summary>
        Public Sub SetSupportUnbracedLengthsForLengthPoints()
            If LengthPTS.Count = 0 Then
                MySupport.UseCustomUnbraced = False
                Exit Sub
            End If
            Dim VsupList = New List(Of Double)
            Dim HsupList = New List(Of Double)
            Dim LuH = 0.0
            Dim LuV = 0.0
            VsupList.Add(0)
            HsupList.Add(0)

            For i = 0 To LengthPTS.Count - 1
                If LengthPTS(i).L < MySupport.Lfree Then
                    Select Case LengthPTS(i).FixityMode
                        Case 3
                            VsupList.Add(LengthPTS(i).L)
                            HsupList.Add(LengthPTS(i).L)
                        Case 2
                            HsupList.Add(LengthPTS(i).L)
                        Case 1
                            VsupList.Add(LengthPTS(i).L)
                    End Select
                End If
            Next
            VsupList.Add(MySupport.Lfree)
            HsupList.Add(MySupport.Lfree)
            ' With no inner support in either direction, the default unbraced lengths stay in use.
            If VsupList.Count = 2 And HsupList.Count = 2 Then
                MySupport.UseCustomUnbraced = False
                Exit Sub
            End If

            MySupport.UseCustomUnbraced = True

            For i = 0 To VsupList.Count - 2
                LuV = Math.Max(LuV, VsupList(i + 1) - VsupList(i))
            Next
            For i = 0 To HsupList.Count - 2
                LuH = Math.Max(LuH, HsupList(i + 1) - HsupList(i))
            Next
            MySupport.LuH = LuH
            MySupport.LuV = LuV

        End Sub

        ''' <summary>
        ''' Returns the first strut whose Tag matches, or Nothing.
        ''' </summary>
        Public Shared Function ReturnFromTag(ByRef ST3 As List(Of Strut3DD), ByRef ValTag$) As Strut3DD
            For Each ST In ST3
                If ST.Tag = ValTag Then Return ST
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' Returns the zero-based position of the first Tag match, or -1.
        ''' </summary>
        Public Shared Function ReturnIndexFromTag(ByRef ST3 As List(Of Strut3DD), ByRef ValTag$) As Integer
            Dim ii As Integer = -1
            For Each ST In ST3
                ii += 1
                If ST.Tag = ValTag Then Return ii
            Next
            Return -1
        End Function
        ''' <summary>
        ''' Returns the first strut whose Name matches, or Nothing.
        ''' </summary>
        Public Shared Function ReturnFromName(ByRef ST3 As List(Of Strut3DD), ByRef ValName$) As Strut3DD
            For Each ST In ST3
                If ST.Name = ValName Then Return ST
            Next
            Return Nothing
        End Function



        ''' <summary>
        ''' Keeps struts whose start-node Z lies within MinEL..MaxEL, bounds included, and the end
        ''' node is not checked. For example, limits 0..10 keep a strut starting at Z 10 and drop
        ''' one at 10.5.
        ''' </summary>
        Public Shared Function ReturnListWithinElevationLimits(ByRef ST3 As List(Of Strut3DD), ByRef MaxEL#, ByRef MinEL#, ByRef P3 As Project3D_Deep) As List(Of Strut3DD)
            Dim ListOut As New List(Of Strut3DD)
            For i = 0 To ST3.Count - 1
                Dim st1 = ST3(i)
                Dim N = st1.GetStartEndNodes(0, P3.NODES, P3.GeneralInfo, P3.WaleSegments, False, P3)
                If MinEL <= N(0).Z And N(0).Z <= MaxEL Then
                    ListOut.Add(ST3(i))
                End If
            Next
            Return ListOut

        End Function

        ''' <summary>
        ''' IDs count from 1 in list order. A Nothing list still writes an empty wrapper element.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef wn As XmlWriter, ByRef GENNAME$, ByRef ID$, ByRef sl As List(Of Strut3DD))
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", ID)
            Dim ii As Integer
            If sl IsNot Nothing Then
                For Each ss In sl
                    ii += 1
                    ss.WriteToXML(wn, "Strut3DD", ii)
                Next
            End If
            wn.WriteEndElement()
        End Sub

        ''' <summary>
        ''' The target list is cleared first, so it holds only what this node list supplies. Child
        ''' nodes with any other local name are skipped.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wn As XmlNodeList, ByRef sl As List(Of Strut3DD))
            sl.Clear()
            For Each xnode As XmlNode In wn
                Dim NN$ = xnode.LocalName
                Select Case NN
                    Case "Strut3DD"
                        Dim str1 As New Strut3DD
                        str1.ReadXML(xnode.ChildNodes)
                        sl.Add(str1)
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Writes one element per field in a fixed order, with components, support and length
        ''' points nested.
        ''' </summary>
        Public Sub WriteToXML(ByRef wn As Xml.XmlWriter, ByRef GENNAME$, ByRef ID$)

            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", ID)

            wn.WriteElementString("Name", Name)
            wn.WriteElementString("SP_Index", SP_Index)
            wn.WriteElementString("StrutSectionType", StrutSectionType)
            wn.WriteElementString("IsConcrete", IsConcrete)

            HYDstrutComponent.WriteXMLlist(wn, "HYDstrutComponents", "list", HYDcomponents)

            wn.WriteElementString("N1", N1)
            wn.WriteElementString("UseWaleN1", UseWaleN1)
            wn.WriteElementString("WL1_Index", WL1_Index)
            wn.WriteElementString("OFFset1", OFFset1)
            wn.WriteElementString("N2", N2)
            wn.WriteElementString("UseWaleN2", UseWaleN2)
            wn.WriteElementString("WL2_Index", WL2_Index)
            wn.WriteElementString("OFFset2", OFFset2)
            wn.WriteElementString("UserActive", UserActive)
            WriteBooleanArrayToXM(wn, "IsActive", IsActive, "array")
            wn.WriteElementString("GenMultiple", GenMultiple)
            wn.WriteElementString("S", S)
            wn.WriteElementString("GENERALTYPE", GENERALTYPE)
            wn.WriteElementString("AngleZ", AngleZ)
            wn.WriteElementString("AngleXY", AngleXY)
            wn.WriteElementString("UseCustomL", UseCustomL)
            wn.WriteElementString("Luser", Luser)
            ' The support block is omitted entirely when MySupport is Nothing.
            If MySupport IsNot Nothing Then Me.MySupport.WriteToXML(wn, "MySupport", "MySupport")
            StrutLengthPoint.WriteToXMLlist(wn, "LengthPTS", "list", LengthPTS)
            wn.WriteElementString("Tag", Tag)
            wn.WriteElementString("AttachedStartPlateTag", AttachedStartPlateTag)
            wn.WriteElementString("AttachedEndPlateTag", AttachedEndPlateTag)
            wn.WriteElementString("EndConnectionItemTag", EndConnectionItemTag)
            wn.WriteElementString("OffsetFromEnd", Me.OffsetFromEnd)

            wn.WriteElementString("TimeLineActiveState", Me.TimeLineActiveState)

            wn.WriteEndElement()

        End Sub


    End Class




End Module
