' Renames struts and wale segments and switches their per-stage activity (and that of anchors) by
' excavation level, and finds what lies under the mouse cursor in the 3D view. Each level is an
' elevation in a Double array, and an item belongs to a level when its elevation passes the
' tolerance check against that value, with a tolerance of 0.5 wherever a tolerance is hard-coded
' here. Stage activity lives in each item's IsActive array, indexed by stage number and lengthened
' when needed. UpdateDetectedItems runs one detector per item family, stores the returned index
' lists in a DetectionCollection and hands them to DetectionString3D. DetectionString3D turns
' those indices back into names through the same project collections, so the collections must not
' change between the two calls.
Imports VALRANO.MOD_Wales3D
Imports VALRANO.MODprojectInfo
Imports TopoMarkMapProjections
Imports GeometryLibNet
Imports VALRANO.MOD_BasementWall
Imports VALRANO.MOD_SteelConnectionInstance
Imports VALRANO.MOD_PropertyBox
Imports VALRANO.MOD_BoringClass
Imports VALRANO.MOD_TopoMonitoringDrawing

Partial Module MOD_3D_Project
    Partial Public Class Project3D_Deep

        ''' <summary>
        ''' Names every wale segment and strut after the level it sits on. Wales get the level
        ''' letter plus an underscore plus a running number, and struts get the letter and number
        ''' with no underscore. For example, with D3 = {-3.0, -6.5}, the first two wales near -3.0
        ''' become A_1 and A_2, and the first strut near -6.5 becomes B1. Items that match no level
        ''' keep their old names. The numbering follows list order, so reordering W3 or S3 renames
        ''' items.
        ''' </summary>
        Public Sub RenameWalersAndSupportsForLevels(ByRef D3 As Double(), ByRef S3 As List(Of Strut3DD), ByRef W3 As List(Of WaleSegment))
            ' With no level array nothing is renamed. W3 and S3 are used without a check, so they
            ' must exist whenever D3 does.
            If D3 Is Nothing Then Exit Sub

            Dim MyUP As Integer = D3.GetUpperBound(0)
            For mylevelI = 0 To MyUP
                ' Level index 0 gives "A", 1 gives "B" and so on, because ChrW(65 + i) counts up
                ' from the code point of "A".
                Dim WNamePrefix As String = ChrW(65 + mylevelI).ToString.ToUpper + "_"
                ' Numbering restarts at 1 for each level.
                Dim locId As Integer = 0
                For Each wlI In W3
                    If VAL_IsWithinTolerance(wlI.Z, D3(mylevelI), 0.5) Then
                        locId += 1
                        wlI.Name = WNamePrefix + locId.ToString
                    End If
                Next
            Next
            MyUP = D3.GetUpperBound(0)
            For mylevelI = 0 To MyUP
                Dim WNamePrefix As String = ChrW(65 + mylevelI).ToString.ToUpper
                Dim locId As Integer = 0
                For Each sj In S3
                    ' A strut has no Z of its own. Its elevation is worked out from the project's
                    ' NODES together with the wale list passed in, so W3 should already hold the
                    ' segments the strut refers to.
                    Dim supZ As Double = sj.ReturnMyElevation(NODES, W3)
                    If VAL_IsWithinTolerance(supZ, D3(mylevelI), 0.5) Then
                        locId += 1
                        sj.Name = WNamePrefix + locId.ToString
                    End If
                Next
            Next
        End Sub

        ''' <summary>
        ''' Applies a level switch to the current level and stage. It reads the elevation from
        ''' D3_Levels at D3_CurrentLevel and uses the current StageNumber as the stage to compare
        ''' against, then delegates with a 0.5 tolerance. It does nothing when there are no levels
        ''' or when StageNumber is negative.
        ''' </summary>
        Public Sub ActivateDeactivateCurrentLevel(ByRef IsActive As Boolean, MyNtoChange As Integer, Optional ConsiderIsActive As Boolean = True)
            If Me.D3_Levels Is Nothing Then Exit Sub
            Dim EL As Double = Me.D3_Levels(Me.D3_CurrentLevel)
            Dim MyN As Integer = Me.StageNumber
            If MyN < 0 Then Exit Sub
            ActivateDeactivateCurrentLevel(IsActive, MyN, MyNtoChange, EL, 0.5, ConsiderIsActive)
        End Sub
        ''' <summary>
        ''' Sets IsActive(MyNtochange) to the given value for every strut, wale segment and anchor
        ''' whose elevation passes the tolerance check against EL. Struts take their elevation from
        ''' NODES and WaleSegments, wales use their Z, and anchors use the Z of X_START. Only the
        ''' slot for stage MyNtochange is written; other stages are left as they are.
        ''' </summary>
        Public Sub ActivateDeactivateCurrentLevel(ByRef IsActive As Boolean, ByRef MyN As Integer, ByRef MyNtochange As Integer, ByRef EL As Double, ByRef TOL As Double, Optional ConsiderIsActive As Boolean = True)
            ' A negative target stage means there is nothing to change.
            If MyNtochange < 0 Then Exit Sub
            ' In this branch an item is changed only if it is already active at stage MyN.
            ' IsActive(MyN) is read directly, so every item's array must already reach index MyN.
            ' The Else branch ignores MyN and changes every item at the elevation.
            If ConsiderIsActive Then
                For Each STR As Strut3DD In Me.Struts3D
                    If STR.IsActive(MyN) Then
                        Dim EL1 As Double = STR.ReturnMyElevation(NODES, WaleSegments)
                        If VAL_IsWithinTolerance(EL1, EL, TOL) Then
                            ' If the target stage lies past the end of the array, the array is
                            ' grown up to it with ReDim Preserve. Earlier entries are kept, and
                            ' any new stages in between get the Boolean default. For example, an
                            ' array with upper bound 2 and a target of 5 gains slots 3 to 5, and
                            ' only slot 5 is set.
                            Dim UBS As Integer = STR.IsActive.GetUpperBound(0)
                            If MyNtochange > UBS Then
                                ReDim Preserve STR.IsActive(MyNtochange)
                            End If
                            STR.IsActive(MyNtochange) = IsActive
                        End If
                    End If
                Next
                For Each SEG In Me.WaleSegments
                    If SEG.IsActive(MyN) Then
                        If VAL_IsWithinTolerance(SEG.Z, EL, TOL) Then
                            Dim UBS As Integer = SEG.IsActive.GetUpperBound(0)
                            If MyNtochange > UBS Then
                                ReDim Preserve SEG.IsActive(MyNtochange)
                            End If
                            SEG.IsActive(MyNtochange) = IsActive
                        End If
                    End If
                Next
                ' Anchors are matched by the elevation of their start point only.
                For Each anc In Me.Anchors3D
                    If anc.IsActive(MyN) Then
                        If VAL_IsWithinTolerance(anc.X_START.Z, EL, TOL) Then
                            Dim UBS As Integer = anc.IsActive.GetUpperBound(0)
                            If MyNtochange > UBS Then
                                ReDim Preserve anc.IsActive(MyNtochange)
                            End If
                            anc.IsActive(MyNtochange) = IsActive
                        End If
                    End If
                Next
            Else
                ' This branch has the same matching and array growth as above, but without the
                ' check on stage MyN.
                For Each STR As Strut3DD In Me.Struts3D
                    Dim EL1 As Double = STR.ReturnMyElevation(NODES, WaleSegments)
                    If VAL_IsWithinTolerance(EL1, EL, TOL) Then
                        Dim UBS As Integer = STR.IsActive.GetUpperBound(0)
                        If MyNtochange > UBS Then
                            ReDim Preserve STR.IsActive(MyNtochange)
                        End If
                        STR.IsActive(MyNtochange) = IsActive
                    End If
                Next
                For Each SEG In Me.WaleSegments
                    If VAL_IsWithinTolerance(SEG.Z, EL, TOL) Then
                        Dim UBS As Integer = SEG.IsActive.GetUpperBound(0)
                        If MyNtochange > UBS Then
                            ReDim Preserve SEG.IsActive(MyNtochange)
                        End If
                        SEG.IsActive(MyNtochange) = IsActive
                    End If
                Next
                For Each anc In Me.Anchors3D
                    If VAL_IsWithinTolerance(anc.X_START.Z, EL, TOL) Then
                        Dim UBS As Integer = anc.IsActive.GetUpperBound(0)
                        If MyNtochange > UBS Then
                            ReDim Preserve anc.IsActive(MyNtochange)
                        End If
                        anc.IsActive(MyNtochange) = IsActive
                    End If
                Next
            End If
        End Sub
        'DRAWING PART

        Public Function UpdateDetectedItems(ByRef MyN As Integer, ByRef MyG As GraphSetting, ByRef MyMouseCur As Point, ByRef obj As DetectionCollection, ByRef SelectedItemChanged As Boolean, ByRef tempSS As String, ByRef UserIsZooming As Boolean) As Integer
            ' The result starts at -1, and each detector's hit count is added to it. The final
            ' value is therefore the total number of hits minus one, and -1 means nothing was hit.
            ' For example, one node and two wales give -1 + 1 + 2 = 2.
            Dim res As Integer = -1
            Try
                ' A new collection is created when none is passed in, and the ByRef parameter
                ' returns it to the caller.
                If obj Is Nothing Then
                    obj = New DetectionCollection
                End If
                ' While the user is zooming, no detection runs, the result stays -1 and the text
                ' is cleared below. Lists already held by obj are left as they are.
                If UserIsZooming Then
                Else
                    ' Small items (struts, anchors, wales, steel connections and borings) are only
                    ' detected when the scale is large enough to draw them. The scale is
                    ' multiplied by 3.2808… when UnitSystem is 1 or less, and by 1 otherwise, and
                    ' detection switches off below 3. For example, ScaleX 0.8 with UnitSystem 1
                    ' gives about 2.62, so these items are skipped. A ScaleX of 0 or less leaves
                    ' them on.
                    Dim drawminisections As Boolean = True
                    If MyG.ScaleX > 0 Then
                        Dim myU As Double = 3.280839895013123
                        If GeneralInfo.UnitSystem > 1 Then myU = 1
                        If MyG.ScaleX * myU < 3 Then drawminisections = False
                    End If

                    obj.valNode3D = DetectNodes3D(NODES, MyMouseCur.X, MyMouseCur.Y, SelectedItemChanged)
                    If obj.valNode3D IsNot Nothing Then
                        res += obj.valNode3D.Count
                    End If

                    ' When these detectors are skipped, their fields in obj are not reassigned and
                    ' keep whatever the collection held before. Those fields are still passed to
                    ' DetectionString3D below.
                    If drawminisections Then
                        obj.valDETstr3D = DetectStrut3D(Me.Struts3D, MyMouseCur.X, MyMouseCur.Y, SelectedItemChanged, False, MyN, Me.D3_CurrentLevel)
                        If obj.valDETstr3D IsNot Nothing Then
                            res += obj.valDETstr3D.Count
                        End If
                    End If

                    If drawminisections Then
                        obj.valDETanch3D = DetectAnchor3D(Me.Anchors3D, MyMouseCur.X, MyMouseCur.Y, SelectedItemChanged, False, MyN, Me.D3_CurrentLevel)
                        If obj.valDETanch3D IsNot Nothing Then
                            res += obj.valDETanch3D.Count
                        End If
                    End If


                    If drawminisections Then
                        obj.valDETwales3D = DetectWaleSegments3D(Me.WaleSegments, MyMouseCur.X, MyMouseCur.Y, SelectedItemChanged, False, MyN, Me.D3_CurrentLevel)
                        If obj.valDETwales3D IsNot Nothing Then
                            res += obj.valDETwales3D.Count
                        End If
                    End If

                    If drawminisections Then
                        ' Steel connections need a much closer zoom: ScaleX must also be above 18.
                        If MyG.ScaleX > 18 Then
                            obj.ValConnections = MOD_SteelConnectionInstance.SteelConnectionDraw.DetectSteelConnections3D(Me.SteelConnections, MyMouseCur.X, MyMouseCur.Y, SelectedItemChanged, False, MyN, Me.D3_CurrentLevel, Me)
                            If obj.ValConnections IsNot Nothing Then
                                res += obj.ValConnections.Count
                            End If
                        End If
                    End If


                    ' Wall perimeters, utilities, structures, embankments, cross sections, design
                    ' sections, subway items, utility lines and basement walls are detected at any
                    ' scale.
                    obj.valDETwallperimeter3D = DetectWallPerimeters3D(Me.WallPerimeters, MyMouseCur.X, MyMouseCur.Y, SelectedItemChanged)
                    If obj.valDETwallperimeter3D IsNot Nothing Then
                        res += obj.valDETwallperimeter3D.Count
                    End If

                    If drawminisections Then
                        obj.valDetBorings3D = DetectBorings3D(Me.Borings, MyMouseCur.X, MyMouseCur.Y, SelectedItemChanged)
                        If obj.valDetBorings3D IsNot Nothing Then
                            res += obj.valDetBorings3D.Count
                        End If
                    End If

                    obj.valUtils = UtilityNetwork.DetectedListAtPoint(Me.UtilityNetworks, MyMouseCur.X, MyMouseCur.Y, SelectedItemChanged)
                    If obj.valUtils IsNot Nothing Then
                        res += obj.valUtils.Count
                    End If

                    obj.valEXTbuildings = ExtrudedStructure.DetectListAtPoint(MyMouseCur.X, MyMouseCur.Y, Me.ExtrudedStructures, SelectedItemChanged)
                    If obj.valEXTbuildings IsNot Nothing Then
                        res += obj.valEXTbuildings.Count
                    End If

                    ' Embankment lines are searched with the same detector as utility networks,
                    ' and the hits are stored separately.
                    obj.valEmbank = UtilityNetwork.DetectedListAtPoint(Me.EmbankmentLines, MyMouseCur.X, MyMouseCur.Y, SelectedItemChanged)
                    If obj.valEmbank IsNot Nothing Then
                        res += obj.valEmbank.Count
                    End If

                    ' Inclinometer, sensor and topo hits are detected only when a site is loaded.
                    If MySite IsNot Nothing Then
                        obj.valINCL = MySite.DetectedInclinometerList(MyMouseCur.X, MyMouseCur.Y)
                        If obj.valINCL IsNot Nothing Then
                            res += obj.valINCL.Count
                        End If
                        obj.valSens = MOD_TiltMeter.SensorCollection.DetectedList(MyMouseCur.X, MyMouseCur.Y, MySite.Sensors)
                        If obj.valSens IsNot Nothing Then
                            res += obj.valSens.Count
                        End If
                        obj.valTopo = MOD_TopoMonitoringDrawing.TopoMeasurementSetDetectionPath.DetectedList(MyMouseCur.X, MyMouseCur.Y, MySite.TopoDetection)
                        If obj.valTopo IsNot Nothing Then
                            res += obj.valTopo.Count
                        End If
                    End If

                    obj.valCrossSec = DetectCrossSections3D(Me.GeoSections, MyMouseCur.X, MyMouseCur.Y, SelectedItemChanged)
                    If obj.valCrossSec IsNot Nothing Then
                        res += obj.valCrossSec.Count
                    End If

                    obj.valDS = DetectDesignSections(MyMouseCur.X, MyMouseCur.Y, SelectedItemChanged)
                    If obj.valDS IsNot Nothing Then
                        res += obj.valDS.Count
                    End If

                    obj.valSubwayLines = SubwayAlignment.ListOfDetectedItems(MyMouseCur.X, MyMouseCur.Y, Me.SubwayLines, SelectedItemChanged)
                    If obj.valSubwayLines IsNot Nothing Then
                        res += obj.valSubwayLines.Count
                    End If

                    ' Station hits are pairs: Index1 is the subway line and Index2 is the station
                    ' on that line. Each pair counts as one hit.
                    obj.valSubStations = SubwayAlignment.ReturnDetectedStationIndex(MyMouseCur.X, MyMouseCur.Y, Me.SubwayLines, SelectedItemChanged, False)
                    If obj.valSubStations IsNot Nothing Then
                        res += obj.valSubStations.Count
                    End If

                    obj.valUtilityLines = SubwayAlignment.ListOfDetectedItems(MyMouseCur.X, MyMouseCur.Y, Me.UtilityLines, SelectedItemChanged)
                    If obj.valUtilityLines IsNot Nothing Then
                        res += obj.valUtilityLines.Count
                    End If

                    obj.valBasementWalls = BasementWall.ListOfDetectedItems(MyMouseCur.X, MyMouseCur.Y, Me.BasementWalls, SelectedItemChanged)
                    If obj.valBasementWalls IsNot Nothing Then
                        res += obj.valBasementWalls.Count
                    End If
                End If
                ' The status text is built only when at least one hit was counted.
                If res >= 0 Then
                    tempSS = DetectionString3D(obj.valDETstr3D, obj.valDETwales3D, obj.valNode3D, obj.valDETanch3D, obj.valDETwallperimeter3D,
                                              obj.valDetBorings3D, obj.valUtils, obj.ValConnections, obj.valEXTbuildings, obj.valINCL, obj.valSens,
                                              obj.valTopo, obj.valSubwayLines, obj.valEmbank, obj.valSubStations, obj.valDS, obj.valUtilityLines, obj.valBasementWalls)
                Else
                    tempSS = ""
                End If
            Catch ex As Exception
                ' Any exception ends detection. The count gathered up to that point is returned,
                ' and tempSS keeps its previous value.
                Dim myEx As Exception = ex
            End Try
            Return res
        End Function

        ''' <summary>
        ''' Builds the hover text from the index lists by looking each index up in the project's own
        ''' collections. The sections always appear in a fixed order: nodes, borings, struts,
        ''' anchors, connections, wales, wall perimeters, design sections, utilities, structures,
        ''' inclinometers, sensors, topo, subway lines, embankments, stations, utility lines,
        ''' basement walls. This order is not the order of the parameters. A list that is Nothing is
        ''' skipped.
        ''' </summary>
        Public Function DetectionString3D(ByRef valDETstr3D As List(Of Integer), ByRef valDETwales3D As List(Of Integer), ByRef valNode3d As List(Of Integer), ByRef valAnch3D As List(Of Integer), ByRef valDETwallperimeters3D As List(Of Integer), ByRef valDetBorings3D As List(Of Integer), ByRef valUtils As List(Of Integer), ByRef valCon As List(Of Integer), ByRef ValEXTstr As List(Of Integer), ByRef valINCL As List(Of Integer), ByRef valSens As List(Of Integer), ByRef valTopo As List(Of Integer), ByRef valSubways As List(Of Integer), ByRef valEmbank As List(Of Integer), ByRef valSubStations As List(Of MOD_SubwayAlignment.PairItemSelection), ByRef valDS As List(Of Integer), ByRef valUTL As List(Of Integer), ByRef valBasementWalls As List(Of Integer)) As String
            Dim sTemp As String
            ' ss starts as Nothing, and &= treats Nothing as empty text. If every list is empty or
            ' Nothing, the function returns Nothing.
            Dim ss As String
            Dim i As Integer
            If valNode3d IsNot Nothing Then
                For i = 0 To valNode3d.Count - 1
                    ' Nodes and borings show their coordinates rounded to three decimals. For
                    ' example, X = 12.34567 is shown as 12.346.
                    sTemp = "Node " & NODES(valNode3d(i)).Name & " (" & Math.Round(NODES(valNode3d(i)).X, 3) & ", " & Math.Round(NODES(valNode3d(i)).Y, 3) & ", " & Math.Round(NODES(valNode3d(i)).Z, 3) & ")"
                    ss &= sTemp
                Next
            End If
            If valDetBorings3D IsNot Nothing Then
                For i = 0 To valDetBorings3D.Count - 1
                    sTemp = "Boring " & Borings(valDetBorings3D(i)).Name & " (" & Math.Round(Borings(valDetBorings3D(i)).X, 3) & ", " & Math.Round(Borings(valDetBorings3D(i)).Y, 3) & ", " & Math.Round(Borings(valDetBorings3D(i)).Z, 3) & ")"
                    ss &= sTemp
                Next
            End If
            If valDETstr3D IsNot Nothing Then
                For i = 0 To valDETstr3D.Count - 1
                    sTemp = "Strut: " & Struts3D(valDETstr3D(i)).Name & " "
                    sTemp &= Struts3D(valDETstr3D(i)).ReturnDescription(Me)
                    ss &= sTemp
                Next
            End If
            If valAnch3D IsNot Nothing Then
                For i = 0 To valAnch3D.Count - 1
                    sTemp = "Anchor " & Anchors3D(valAnch3D(i)).Name & " "
                    ss &= sTemp
                Next
            End If
            If valCon IsNot Nothing Then
                For i = 0 To valCon.Count - 1
                    sTemp = "Connection " & SteelConnections.Item(valCon(i)).NAME & " "
                    ss &= sTemp
                Next
            End If
            If valDETwales3D IsNot Nothing Then
                For i = 0 To valDETwales3D.Count - 1
                    sTemp = "Wale " & WaleSegments(valDETwales3D(i)).Name & " "
                    ss &= sTemp
                Next
                ' The wale's description, taken from its section at WL_Index, is added only when
                ' exactly one wale was hit.
                If valDETwales3D.Count - 1 = 0 Then
                    ss &= ": " & WaleSegments(valDETwales3D(0)).ReturnWaleDescription(Me.WaleSections(WaleSegments(valDETwales3D(0)).WL_Index), True, Me)
                End If
            End If
            If valDETwallperimeters3D IsNot Nothing Then
                For i = 0 To valDETwallperimeters3D.Count - 1
                    sTemp = "Wall perimeter " & WallPerimeters(valDETwallperimeters3D(i)).Name & " "
                    ss &= sTemp
                Next
                ' When exactly one wall perimeter was hit, the names of its segments whose
                ' detection state is selected are appended.
                If valDETwallperimeters3D.Count - 1 = 0 Then 'only for it
                    If WallPerimeters(valDETwallperimeters3D(0)).SEGS IsNot Nothing Then
                        For k = 0 To WallPerimeters(valDETwallperimeters3D(0)).SEGS.Count - 1
                            If WallPerimeters(valDETwallperimeters3D(0)).SEGS(k).MyDetect.IsSelected Then
                                ss &= ": Segment " & WallPerimeters(valDETwallperimeters3D(0)).SEGS(k).Name
                            End If
                        Next
                    End If
                End If
            End If
            If valDS IsNot Nothing Then
                For Each i In valDS
                    ss &= "Design section: " & DesignSections(i).Name
                Next
            End If

            If valUtils IsNot Nothing Then
                For Each i In valUtils
                    ss &= "Utility or Tunnel:" & UtilityNetworks(i).NAME
                Next
            End If

            If ValEXTstr IsNot Nothing Then
                For Each i In ValEXTstr
                    ss &= "Structure:" & ExtrudedStructures(i).Name
                Next
            End If
            ' Inclinometer, sensor and topo indices point into MySite collections, so MySite must
            ' be loaded whenever these lists are not empty.
            If valINCL IsNot Nothing Then
                For Each i In valINCL
                    ss &= "Inclinometer: " & MySite.Inclinometers(i).Name
                Next
            End If
            If valSens IsNot Nothing Then
                For Each i In valSens
                    ss &= "Sensor: " & MySite.Sensors(i).Name
                Next
            End If
            If valTopo IsNot Nothing Then
                For Each i In valTopo
                    ss &= "Topo: " & MySite.TopoDetection(i).QuickName
                Next
            End If
            If valSubways IsNot Nothing Then
                For Each i In valSubways
                    ss &= "Subway line: " & SubwayLines(i).Name
                Next
            End If
            If valEmbank IsNot Nothing Then
                For Each i In valEmbank
                    ss &= "Embankment:" & EmbankmentLines(i).NAME
                Next
            End If

            ' Each station pair first picks the subway line, then the station on that line.
            If valSubStations IsNot Nothing Then
                For Each stationSel As MOD_SubwayAlignment.PairItemSelection In valSubStations
                    ss &= "Station:" & SubwayLines(stationSel.Index1).Stations(stationSel.Index2).Name
                Next
            End If
            If valUTL IsNot Nothing Then
                For Each i In valUTL
                    ss &= "Utility:" & UtilityLines(i).Name
                Next
            End If
            If valBasementWalls IsNot Nothing Then
                For Each i In valBasementWalls
                    ss &= "Basement wall:" & BasementWalls(i).NAME
                Next
            End If
            ' Entries follow one another directly. The only separators are the spaces and colons
            ' written into each label above.
            Return ss
        End Function

    End Class

End Module
