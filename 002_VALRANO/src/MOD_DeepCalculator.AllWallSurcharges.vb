' Builds up the load effects on one wall for one stage, adding them into the WallResults arrays
' indexed by node and stage MyN. Calc_ALL_WallSurcharges resets those arrays, then adds each
' source in a fixed order: line loads, strip, wall and footing surcharges, impact stresses,
' buildings, uniform areas, point loads, vehicles, trains and extruded structures, then optional
' seismic, arching and wave pressures. Most steps sit in their own Try block, so a failing source
' is skipped and the sums from earlier steps are kept. The other routines add vertical loads into
' the axial array P, sum field surcharges at a horizontal position, or spread a linear load
' between two elevations onto the surcharge arrays.
Imports System.Drawing.Drawing2D
Imports DeepEx2.MOD_LoadCombinations

Partial Module MOD_DeepCalculator
    ''' <summary>
    ''' MyN is the stage column in every two-dimensional result array. Windex selects the wall
    ''' within DS and also drives the two-wall seismic choice below. Most other arguments are passed
    ''' straight through to the per-source routines.
    ''' </summary>
    Public Sub Calc_ALL_WallSurcharges( _
       ByVal MyN As Integer, _
       ByRef MyW As WallResults, _
       ByRef MyST As Stage, _
       ByRef MyB As Boring, _
       ByRef MyI As ProjectInformation, _
       ByRef MyGWT As GroundWaterStageData, _
       ByVal IncludeWallSurcharges As Boolean, _
       ByRef IncludeSeismic As Boolean, _
       ByVal Use_Seismic_WOODcommands As Boolean, _
       ByVal DR_SIDE As Integer, _
       ByRef Windex As Integer, _
       ByRef MySoils() As Soil, _
       ByRef DS As DesignSection, ByVal tempUserCode As General_SoilCode, _
       ByRef UseStandardizedFactor As Boolean, _
       ByRef StandardLoadFactor As Double, _
       ByVal IncludeOnlyHydronamicEffectsB As Boolean, _
       ByRef EchoString As String, _
       ByRef SoilCase1 As Integer, _
       ByVal AddFieldSurchargesToWallVerticalB As Boolean, _
       ByRef IgnoreFieldSurchargesB As Boolean, _
       ByVal PassSeismicToStageResultsB As Boolean, _
       ByRef AddSeismicToSurchargeB As Boolean, _
       ByRef AddWallEQinertiaToHyrdoB As Boolean, _
       ByRef UseParatieSimplifiedApproachB As Boolean, _
       ByRef UseCustomLineMode As Boolean, _
       ByRef MySpaceS As String, _
       ByRef MyXML As MyXML_Result, _
       ByRef OptConsiderSoilArching As Boolean, ByRef optAddArchingToSurcharge As Boolean, ByRef OptConsiderDistributionAngle As Integer, ByRef MyWinst As WallInstance, ByRef Wsec As Wall, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep, ByRef OptConsiderWavePressures As Boolean, ByRef OptAddWavePressuresToSurcharge As Boolean)

        ' These counters are reused by several unrelated steps, so each step sets its own bounds
        ' before it uses them.
        Dim i, MAXI As Integer
        Dim II, NN As Integer

        Dim bLineLoads As Boolean = False
        Dim bSurcharges As Boolean = True
        Dim bFootings As Boolean = True
        Dim bBuildings As Boolean = True

        ' Line loads are processed only when DS holds at least one.
        If DS.LineLoads.Count > 0 Then bLineLoads = True

        Try
            NN = DS.Surcharges.Count - 1
        Catch ex As Exception

        End Try

        ' With no strip surcharges, the strip step is skipped. The wall-surcharge step is also
        ' skipped if there are no line loads either.
        If NN < 0 Then bSurcharges = False

        '1) RESET VALUES TO ZERO
        Try
            ' The reset has to come first because every later step adds with +=. Without it, a
            ' second call for the same stage would stack its loads on top of the first call's
            ' results.
            Reset_Surcharges(MyN, MyW)
        Catch ex As Exception

        End Try

        '1.1.- GET LineLoads
        Try
            If bLineLoads = True Then
                Calculate_LineSurcharges(MyN, MyW, MyST, Windex, DS, tempUserCode, SoilCase1, EchoString, DR_SIDE, UseStandardizedFactor, StandardLoadFactor, MyST.UseElasticityRigidityEquations, MyXML, OptConsiderDistributionAngle, MyB, MySoils, MyWinst, Wsec, MyScratch, P3)
            End If
        Catch ex As Exception

        End Try

        '2) GET VALUES FROM STRIP SURCHARGES

        Try

            ' Strip surcharges are left out entirely when the simplified Paratie approach is
            ' chosen.
            If bSurcharges = True And UseParatieSimplifiedApproachB = False Then
                Calculate_StripSurcharges(MyN, MyW, MyST, Windex, DS, tempUserCode, SoilCase1, EchoString, DR_SIDE, UseStandardizedFactor, StandardLoadFactor, AddFieldSurchargesToWallVerticalB, IgnoreFieldSurchargesB, MyST.UseElasticityRigidityEquations, True, MyXML, OptConsiderDistributionAngle, MyB, MySoils, MyWinst, MyScratch, P3)
            End If

        Catch ex As Exception

        End Try

        '2.1) ADD TO SURCHARGES--WALL SURCHARGES
        If IncludeWallSurcharges Then
            Try
                ' The test looks at whether the line-load and strip lists are populated, not at
                ' whether their steps ran. Wall surcharges are therefore still computed when the
                ' simplified approach skipped the strip step.
                If bLineLoads = False And bSurcharges = False Then
                    '2.1.2 THERE ARE NO LINE LOADS NOR SURCHARGES
                Else
                    Calculate_WallSurcharges(MyN, MyW, MyST, Windex, DS, tempUserCode, SoilCase1, EchoString, DR_SIDE, UseStandardizedFactor, StandardLoadFactor, True, MyXML, MyScratch)
                End If

            Catch ex As Exception

            End Try

        End If

        '---------------FOOTINGS APPLIED STRESSES TO THE WALL
        Try
            ' Footing stresses are computed only when the project has footings.
            If P3.Footings.Count > 0 Then

                MOD_Footings.Calculate_FootingStressesOnWall(P3.Footings, MyW, MyST, MyN, DS, tempUserCode, SoilCase1, EchoString, DR_SIDE, UseStandardizedFactor, StandardLoadFactor, Windex, MySoils, MyWinst, True, MyScratch, P3)

            End If
        Catch ex As Exception

        End Try

        '3) Add Impact Serviceability Deep design;  Calculate_VerticalImpactStresses_MassDesign

        Try
            ' Vertical impact stresses are computed only when DS contains walls.
            If DS.GetNumberOfWalls > 0 Then DeepCalculator.CalculateVerticalImpactStresses(MyW, MyST, MyN, DS, tempUserCode, SoilCase1, EchoString, DR_SIDE, UseStandardizedFactor, StandardLoadFactor, Windex, MySoils, MyWinst, MyB, DS.OptUseDistributionSVEImpactApproachLEM, False, MyScratch, P3)
        Catch ex As Exception

        End Try

        ' The building load factor is reset to 1 for each building and then replaced by the value
        ' from LoadFactor_Building before that building's surcharge is placed.
        Dim LFbuildings As Double = 1.0
        Dim NBuilding, iBuilding As Integer
        Try
            If bBuildings Then

                NBuilding = P3.Buildings.Count - 1
                For iBuilding = 0 To NBuilding
                    ' Only buildings active in stage MyN add load.
                    If P3.Buildings(iBuilding).IsActive(MyN) Then
                        MAXI = MyW.QpresI.GetUpperBound(0)
                        LFbuildings = 1.0

                        LFbuildings = MOD_LoadCombinations.LoadFactor_Building(MyN, P3.Buildings(iBuilding), iBuilding, DS, MyST, tempUserCode, SoilCase1, EchoString, DR_SIDE, UseStandardizedFactor, StandardLoadFactor)
                        Call Calculate_BuildingSurchargeOnWall(MyN, P3.Buildings(iBuilding), P3.Buildings(iBuilding).Foot, MyW, MyB, MyST, DS, LFbuildings, MyWinst, MyScratch, P3)

                        Try
                            ' The relief load has its own Try, so if it fails for one building the
                            ' loop still goes on to the others.
                            If P3.Buildings(iBuilding).IncludeReliefLoad Then P3.Buildings(iBuilding).CALC_BuildingReliefLoad(MyN, MyWinst, MyST, MyB, MyGWT, MyI.UnitSystem, MySoils, DS, MyW, MyScratch, P3)

                        Catch ex As Exception

                        End Try


                    End If


                Next
            End If


        Catch ex As Exception
            iBuilding = iBuilding

        End Try


        '4) Get uniform area surcharges

        Try
            ' On an empty array the upper bound is -1, so the loop body does not run. If the array
            ' cannot be read, the catch skips the whole step.
            Dim NNN As Integer = P3.UniformAreaSurcharges.GetUpperBound(0)
            For i = 0 To NNN
                Call UniformSurcharge_PlaceToWall(MyN, P3.UniformAreaSurcharges(i), MyST, MyW, Windex, MyI.UnitSystem, tempUserCode, SoilCase1, i, DS, DR_SIDE, EchoString, UseStandardizedFactor,
                                                      StandardLoadFactor, P3)
            Next
        Catch ex As Exception

        End Try

        '5) Get point loads
        '5.3.- Add Type 1 Point load to wall Qx, Px
        Try
            ' The loop index II is passed along so the called routine knows which point load it is
            ' placing.
            Dim MAX_II As Integer = P3.PointLoads.GetUpperBound(0)
            For II = 0 To MAX_II
                Call PointLoad_PlaceToWall(MyN, P3.PointLoads(II), MyST, MyW, Windex, MyI.UnitSystem, tempUserCode, SoilCase1, DS, DR_SIDE, EchoString, II, UseStandardizedFactor, StandardLoadFactor, P3)
            Next
        Catch ex As Exception

        End Try

        '3.3.- Add Vehicle surcharges to wall, Qx
        Try
            ' Vehicles follow the same bound rule as point loads. An empty array adds nothing.
            For II = 0 To P3.Vehicles.GetUpperBound(0)
                Call Vehicle_PlaceQxToWall(MyN, P3.Vehicles(II), MyST, MyW, Windex, MyI.UnitSystem, tempUserCode, SoilCase1, DS, DR_SIDE, EchoString, II, UseStandardizedFactor, StandardLoadFactor, P3)
            Next

        Catch ex As Exception

        End Try

        '3.3.- Add TrainTracks surcharges to wall, Qx
        Try

            ' The train routine receives the XML result held by the stage, MyST.MyXML, rather than
            ' the MyXML argument.
            MOD_TrainLoadCalculator.TrainLoadCalculator.CalculateTrainTrackLoads(DS.Trains, MyN, MyW, MyST, Windex, DS, tempUserCode, SoilCase1, EchoString, DR_SIDE, UseStandardizedFactor, StandardLoadFactor, True, MyST.MyXML, MyB, MySoils, MyWinst, Wsec, MyScratch, P3)


        Catch ex As Exception

        End Try

        '3.3 EXTRUDED STRUCTURES
        Try
            ' The extruded structures are read from Project3D rather than from P3. They are placed
            ' with standardized factoring off and a load factor of 1.
            If Project3D.ExtrudedStructures Is Nothing = False Then
                If Project3D.ExtrudedStructures.Count > 0 Then
                    If MyScratch Is Nothing = False Then MyScratch.WriteMSG(vbCrLf & vbTab & "3.2.E.4 Extruded Structure Surcharge Calculations")

                    Call ExtrudedStructure.CalculateLoadsOnSection(MyN, Project3D.ExtrudedStructures, MyST, MyW, Windex, tempUserCode, SoilCase1, DS, DR_SIDE, EchoString, False, 1.0#, MySoils, MyScratch, P3)
                End If
            End If
        Catch EX2 As Exception
            If MyScratch Is Nothing = False Then MyScratch.WriteMSG(vbTab & "No Uniform area surcharges on wall")
        End Try

        ' Seismic pressures are added only when the caller asks for them and the stage has seismic
        ' use switched on.
        If IncludeSeismic = True Then
            If MyST.EQ_Use = True Then
                If DS.UseRightWall Then
                    ' With a right wall present, mode 0 applies seismic to both walls, mode 1
                    ' skips wall index 1 and mode 2 skips wall index 0. Any other mode value skips
                    ' neither.
                    Select Case DS.EQ_SeismicModeTwoWalls
                        Case 0
                        Case 1
                            If Windex = 1 Then GoTo SkipSeismic
                        Case 2
                            If Windex = 0 Then GoTo SkipSeismic
                    End Select
                End If

                ' Without the WOOD command option, the hydrodynamic-only and wall-inertia flags
                ' are forced to False whatever the caller passed.
                If Use_Seismic_WOODcommands = False Then
                    Calculate_Seismic_Pres(MyN, DR_SIDE, MyW, MyST, DS.Staging(Windex).Water, MyI, MyB, tempUserCode, False, EchoString, PassSeismicToStageResultsB, False, DS, Windex, UseCustomLineMode, MySoils, MySpaceS, False, MyXML, MyScratch, P3)
                Else
                    Calculate_Seismic_Pres(MyN, DR_SIDE, MyW, MyST, DS.Staging(Windex).Water, MyI, MyB, tempUserCode, IncludeOnlyHydronamicEffectsB, EchoString, PassSeismicToStageResultsB, AddWallEQinertiaToHyrdoB, DS, Windex, UseCustomLineMode, MySoils, MySpaceS, False, MyXML, MyScratch, P3)
                End If

                ' The EQ and pressure arrays may differ in length, so the smaller upper bound is
                ' kept. For example, EQI to 50, QpresI to 60 and Nd 55 give a loop over nodes 0 to
                ' 50.
                NN = MyW.EQI.GetUpperBound(0)
                II = MyW.QpresI.GetUpperBound(0)

                If NN <> II Then II = Math.Min(II, NN)

                If AddSeismicToSurchargeB Then
                    For i = 0 To Math.Min(MyW.Nd, II)
                        MyW.QpresI(i, MyN) += MyW.EQI(i, MyN)
                        MyW.QpresJ(i, MyN) += MyW.EQJ(i, MyN)
                    Next
                End If
SkipSeismic:
            End If
        End If

        '----------------------------------------------------------------------Arching Pressures
        If OptConsiderSoilArching Then



            ' The scratch arrays are sized to the elevation array so that GenerateArchingPressures
            ' can fill one value per node for each side.
            NN = MyW.EL.GetUpperBound(0)

            Dim El1() As Double
            ReDim El1(NN)
            Dim Er1() As Double
            ReDim Er1(NN)

            Call MyST.ArchingSettingsNL.GenerateArchingPressures(MyW, MyN, DS, Windex, El1, Er1, DR_SIDE)


            MAXI = MyW.EL.GetUpperBound(0)
            For i = 0 To MAXI
                MyW.ArchPressI(i, MyN) += El1(i)
                MyW.ArchPressJ(i, MyN) += Er1(i)
            Next
            If optAddArchingToSurcharge Then
                MAXI = MyW.EL.GetUpperBound(0)
                For i = 0 To MAXI
                    MyW.QpresI(i, MyN) += El1(i)
                    MyW.QpresJ(i, MyN) += Er1(i)
                Next
            End If
        End If


        If OptConsiderWavePressures Then
            ' A design method of 0 means no wave calculation for this stage.
            If MyST.WaveSettings.DesignMethod > 0 Then
                MyST.WaveSettings.CalculateWavePressures(MyN, DS, Windex, MyST.MyXML, MyW, P3)
                If OptAddWavePressuresToSurcharge Then
                    MAXI = MyW.EL.GetUpperBound(0)
                    For i = 0 To MAXI
                        ' The net wave pressure, left minus right, is added equally to both sides.
                        ' For example, uWaveL 5 and uWaveR 2 add 3 to QpresI and 3 to QpresJ at
                        ' that node.
                        MyW.QpresI(i, MyN) += MyW.uWaveL(i, MyN) - MyW.uWaveR(i, MyN)
                        MyW.QpresJ(i, MyN) += MyW.uWaveL(i, MyN) - MyW.uWaveR(i, MyN)

                    Next
                End If


            End If


        End If

    End Sub

    ''' <summary>
    ''' Each active line load on this wall adds Pz times MyW.S to the axial array at every node
    ''' whose elevation is at or below the load's elevation Z. An empty list returns at once.
    ''' </summary>
    Public Sub PAXIAL_VerticalLineLoads(ByRef L As List(Of LineLoad), ByRef MyW As WallResults, ByRef nWINDEX As Integer, ByRef MyN As Integer)
        If L.Count = 0 Then Exit Sub

        Try
            Dim i, II As Integer

            For II = 0 To L.Count - 1
                If L(II).WallIndex = nWINDEX And L(II).IsOnWall And L(II).IsActive(MyN) Then
                    For i = 0 To MyW.Nd
                        If MyW.EL(i) <= L(II).Z(MyN) Then
                            MyW.P(i, MyN) += L(II).Pz(MyN) * MyW.S
                        End If
                    Next
                End If
            Next


        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Each active surface on this wall is turned into a top elevation Za with load qa and a bottom
    ''' elevation Zb with load qb, both scaled by MyW.S, whichever end point was given first. When
    ''' both elevations are equal, m is not set and the surcharge adds nothing.
    ''' </summary>
    Public Sub PAXIAL_VerticalSurcharge(ByRef S As List(Of Surcharge), ByRef MyN As Integer, ByRef MyW As WallResults, ByRef nWINDEX As Integer)
        If S.Count = 0 Then Exit Sub
        Dim i, II As Integer
        Dim m, Za, Zb, qa, qb As Double

        Try
            For II = 0 To S.Count - 1
                If S(II).WallIndex = nWINDEX And S(II).IsOnWall And S(II).IsActive(MyN) Then
                    Za = Math.Max(S(II).Z(0, MyN), S(II).Z(1, MyN))
                    Zb = Math.Min(S(II).Z(0, MyN), S(II).Z(1, MyN))

                    If S(II).Z(0, MyN) > S(II).Z(1, MyN) Then
                        qa = S(II).qZ(0, MyN) * MyW.S
                        qb = S(II).qZ(1, MyN) * MyW.S
                        ' m is the change in load per unit of depth below Za. For example, qa 4 at Za
                        ' 10 and qb 8 at Zb 6 give m = 4 / 4 = 1.
                        m = (qb - qa) / (Za - Zb)
                    ElseIf S(II).Z(0, MyN) < S(II).Z(1, MyN) Then
                        qa = S(II).qZ(1, MyN) * MyW.S
                        qb = S(II).qZ(0, MyN) * MyW.S
                        m = (qb - qa) / (Za - Zb)

                    End If
                    If Zb <> Za Then
                        For i = 1 To MyW.Nd
                            If MyW.EL(i) < Za And MyW.EL(i) >= Zb Then
                                ' For a node between Zb and Za, the amount added is the elevation
                                ' step to the next node times the mean of qa and the load
                                ' interpolated at EL(i). Nodes below Zb receive the full bottom
                                ' load qb.
                                MyW.P(i, MyN) += (MyW.EL(i + 1) - MyW.EL(i)) * (2 * qa + m * (Za - MyW.EL(i))) / 2
                            ElseIf MyW.EL(i) < Zb Then
                                MyW.P(i, MyN) += qb
                            End If
                        Next
                    End If

                End If

            Next


        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Returns the total load at horizontal position X from the active surface field surcharges in
    ''' stage MyN. A surcharge counts only when X(0) &lt;= X &lt;= X(1), and its value at X comes
    ''' from Find_VALinBetweenX using the two end loads. An empty list returns 0. An exception
    ''' partway through returns whatever had been summed so far.
    ''' </summary>
    Public Function QfieldSuchargesAtX(ByRef MyN As Integer, ByRef X As Double, ByRef S As List(Of Surcharge)) As Double
        If S.Count = 0 Then Return 0

        Dim II As Integer
        QfieldSuchargesAtX = 0

        Try
            Dim QFX As Double
            For II = 0 To S.Count - 1
                '3.1.1.- Uniform (IsSurface)    (Where User can change magnitude by stage-- Only)
                '      .- XNotOK,IsActive,IsOnWall, UniformforWholeProject

                If S(II).IsActive(MyN) = False Then GoTo NextS
                If S(II).IsSurface = True And S(II).IsFieldSurcharge Then
                    ' Case (1) Check Max o Min No Overlap
                    If X < S(II).X(0) Or X > S(II).X(1) Then GoTo NextS 'X>the other or X < the other--No overlap
                    QFX = Find_VALinBetweenX(X, S(II).X(0), S(II).qZ(0, MyN), S(II).X(1), S(II).qZ(1, MyN))
                    QfieldSuchargesAtX += QFX

                End If
NextS:
            Next

        Catch ex As Exception

        End Try

    End Function

    Public Sub PlaceWallLoadOnWallSurcharge(ByRef MyN As Integer, ByRef MyW As WallResults, ByRef qTop As Double, ByRef Ztop As Double, ByRef qBot1 As Double, ByRef Zbot As Double, ByRef MyLF As Double)
        Dim iTop, iBot, i As Integer
        Dim ia As Double
        Dim qBot As Double = qBot1
        ' Find_iAtEL gives the node index at each elevation. A result of -1 means no node was
        ' found, which ends the routine unless the bottom-clipping case below applies.
        iTop = Find_iAtEL(MyW, Ztop)
        iBot = Find_iAtEL(MyW, Zbot)

        ' If the load reaches below the last node, the bottom is cut at the last node and qBot is
        ' taken at the cut point. For example, Ztop 10, Zbot 0, last EL 4, qTop 0 and qBot1 20 give
        ' qBot = 0 + 20 * 6 / 10 = 12.
        If iBot < 0 And iTop >= 0 Then
            Dim iLast As Integer = MyW.EL.GetUpperBound(0)
            If Zbot < MyW.EL(iLast) Then
                qBot = qTop + (qBot1 - qTop) * (Ztop - MyW.EL(iLast)) / (Ztop - Zbot)
                iBot = iLast
            End If
        End If

        If iTop = -1 Or iBot = -1 Then Exit Sub
        ' A load that lands on a single node is spread over that node and the next one, if any.
        If iTop = iBot And iTop < MyW.EL.GetUpperBound(0) Then iBot = iTop + 1
        ' The indices are swapped so the loop runs from the smaller index to the larger one. qTop
        ' and qBot stay tied to their original ends.
        If iTop > iBot Then
            i = iTop
            iTop = iBot
            iBot = i
        End If
        If iTop = iBot Then Exit Sub
        ' ia is the load change per unit of elevation. For example, qTop 0 at EL 10 and qBot 20 at
        ' EL 6 give ia = 5, so a node at EL 8 receives (0 + 5 * 2) times MyLF, which is 10 times
        ' MyLF, on both sides.
        ia = (qBot - qTop) / (MyW.EL(iTop) - MyW.EL(iBot))
        For i = iTop To iBot
            MyW.QpresI(i, MyN) += MyLF * (qTop + ia * (MyW.EL(iTop) - MyW.EL(i)))
            MyW.QpresJ(i, MyN) += MyLF * (qTop + ia * (MyW.EL(iTop) - MyW.EL(i)))
        Next
        MyW.QpresI(iTop, MyN) -= qTop * MyLF
        MyW.QpresJ(iBot, MyN) -= qBot * MyLF

    End Sub

End Module
