Imports VALRANO.DeepExResults.engine


Partial Module MOD_DeepCalculator


    ''' <summary>
    ''' This builds a descending piecewise-linear passive envelope from TempEL to the wall bottom,
    ''' with separate slopes above and below the water table, and applies it to side RS_Side.
    ''' </summary>
    Public Sub Resist_UserDefinedSlopeMethod(ByRef MyN As Int32,
                                             ByRef RS_Side As Int32,
                                             ByRef MyW As MOD_WallTemplate.WallResults,
                                             ByRef ST As MOD_StageClass.Stage,
                                             ByRef DS As MOD_DesignSectionClass.DesignSection,
                                             ByRef OptRecordXML As Boolean,
                                             ByRef MyXML As MOD_XmlResults.MyXML_Result)


        Dim WtempEL As Double
        Dim SurEL As Double

        Dim iEl As Int32
        Dim xFixed As Double
        Dim TempEL As Double
        Dim elWT As Double


        Dim PRES_ENV As ModMain.CustomPressureEnvelope

        Dim NumPts As Int32
        Dim jWT As Int32
        Dim iStart As Int32
        Dim ACTpress() As Double
        Dim PASSpress() As Double


        ' The right side is measured from the first point of SurfaceR and the left from the last
        ' point of SurfaceL. Water is read at that same X.
        If RS_Side > 0 Then
            SurEL = ST.SurfaceR(0).Y
            xFixed = ST.SurfaceR(0).X
        Else
            SurEL = ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y
            xFixed = ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).X
        End If
        TempEL = SurEL - ST.RES_PassiveSlopeSettings.DepthToStart

        ' If the start elevation is at or below the active wall bottom, the sub exits before
        ' writing anything, so the side keeps its existing pressures.
        If TempEL <= ST.WallBottomActive Then Exit Sub
        WtempEL = MODwater.Water_EL(MyN, xFixed, DS, iEl)

        ACTpress = New Double(MyW.EL.GetUpperBound(0)) {}
        PASSpress = New Double(MyW.EL.GetUpperBound(0)) {}

        ' Values are rounded only for the report; the envelope uses the unrounded numbers.
        If OptRecordXML Then
            MyXML.Add_SimpleText("Calculate passive pressures with user defined passive slope method.")
            MyXML.Add_SimpleEqual("P", "o", _
                Math.Round(ST.RES_PassiveSlopeSettings.PressureStart, 4), _
                DS.ProjectInfo.UnitS & " assumed starting passive pressure at")
            MyXML.Add_SimpleEqual("D", "o", _
                Math.Round(ST.RES_PassiveSlopeSettings.DepthToStart, 3), _
                DS.ProjectInfo.UnitL & " depth below excavation level.")
            MyXML.Add_OneParameterMergeTwoParameterFraction("Passive slope above water m", "1", _
                Math.Round(ST.RES_PassiveSlopeSettings.PassiveSlope, 3), _
                "", "", _
                DS.ProjectInfo.UnitF, "", _
                DS.ProjectInfo.UnitL & "3", "", " ", " ")

            MyXML.Add_OneParameterMergeTwoParameterFraction("Passive slope below water m", "2", _
                Math.Round(ST.RES_PassiveSlopeSettings.PassiveSlopeBelowGWT, 3), _
                "", "", _
                DS.ProjectInfo.UnitF, "", _
                DS.ProjectInfo.UnitL & "3", "", " ", " ")

            MyXML.Add_SimpleEqual("EL", "exc", _
                    Math.Round(SurEL, 3) & DS.ProjectInfo.UnitL, _
                    " excavation elevation.")
            MyXML.Add_TwoParameterSubtract("EL", "o", "EL", "exc", _
                                           "D", "o", Math.Round(TempEL, 3) & DS.ProjectInfo.UnitL, _
                                           " elevation for starting passive pressure.")
            MyXML.Add_SimpleEqual("EL", "water", _
                                  Math.Round(WtempEL, 3) & DS.ProjectInfo.UnitL, _
                                  " water table elevation.")
        End If

        ' The shape depends on where the water sits between TempEL and the wall bottom (last EL).
        ' Example: TempEL 10, bottom 0, water 7, start pressure 0, slopes 2 above and 1 below give
        ' 6 at the water and 6 + 7 x 1 = 13 at the bottom.
        If WtempEL > MyW.EL(MyW.EL.GetUpperBound(0)) And WtempEL < TempEL Then
            ReDim PRES_ENV.Y(2)
            ReDim PRES_ENV.P(2)
            PRES_ENV.Y(0) = TempEL
            PRES_ENV.P(0) = ST.RES_PassiveSlopeSettings.PressureStart

            PRES_ENV.Y(1) = WtempEL
            PRES_ENV.P(1) = PRES_ENV.P(0) + ((TempEL - WtempEL) * ST.RES_PassiveSlopeSettings.PassiveSlope)

            PRES_ENV.Y(2) = MyW.EL(MyW.EL.GetUpperBound(0))
            PRES_ENV.P(2) = PRES_ENV.P(1) + ((WtempEL - MyW.EL(MyW.EL.GetUpperBound(0))) * ST.RES_PassiveSlopeSettings.PassiveSlopeBelowGWT)

            If OptRecordXML Then
                MyXML.Add_SimpleText("Water table is between starting passive pressure elevation and wall bottom.")
                MyXML.Add_TwoParameterSubtract("d", "1", "EL", "o", "EL", "water", Math.Round(TempEL - WtempEL, 3), DS.ProjectInfo.UnitL)

                MyXML.Add_ThreeParameterMerge("P", "w.El(" & Math.Round(WtempEL, 3) & ")", "P", "o", "", "+", "", _
                    "d", "1", "", "", "m", "1", "", "", _
                    Math.Round(PRES_ENV.P(1), 4), DS.ProjectInfo.UnitS & ", passive pressure at water El.")

                MyXML.Add_SimpleEqual("EL", "bottom", _
                                  Math.Round(MyW.EL(MyW.EL.GetUpperBound(0)), 3), _
                                  DS.ProjectInfo.UnitL)

                MyXML.Add_TwoParameterSubtract("d", "2", "EL", "water", "EL", "bottom", Math.Round(WtempEL - MyW.EL(MyW.EL.GetUpperBound(0)), 3), DS.ProjectInfo.UnitL)


                MyXML.Add_ThreeParameterMerge("P", "w.El(" & Math.Round(MyW.EL(MyW.EL.GetUpperBound(0)), 3) & ")", "P", "w.El(" & Math.Round(WtempEL, 3) & ")", "", "+", "", _
                   "d", "2", "", "", "m", "2", "", "", _
                   Math.Round(PRES_ENV.P(2), 4), DS.ProjectInfo.UnitS & ", passive pressure at bottom El.")
            End If

        ElseIf WtempEL >= TempEL Then

            ' With water at or above the start elevation, the full depth is submerged and only
            ' PassiveSlopeBelowGWT is used.
            ReDim PRES_ENV.Y(1)
            ReDim PRES_ENV.P(1)
            PRES_ENV.Y(0) = TempEL
            PRES_ENV.P(0) = ST.RES_PassiveSlopeSettings.PressureStart

            PRES_ENV.Y(1) = MyW.EL(MyW.EL.GetUpperBound(0))
            PRES_ENV.P(1) = PRES_ENV.P(0) + ((TempEL - MyW.EL(MyW.EL.GetUpperBound(0))) * ST.RES_PassiveSlopeSettings.PassiveSlopeBelowGWT)

            If OptRecordXML Then
                MyXML.Add_SimpleText("Water table is at or above starting passive pressure elevation.")

                MyXML.Add_SimpleEqual("EL", "bottom", _
                                      Math.Round(MyW.EL(MyW.EL.GetUpperBound(0)), 3), _
                                      DS.ProjectInfo.UnitL)

                MyXML.Add_TwoParameterSubtract("d", "2", "EL", "o", "EL", "bottom", Math.Round(TempEL - MyW.EL(MyW.EL.GetUpperBound(0)), 3), DS.ProjectInfo.UnitL)


                MyXML.Add_ThreeParameterMerge("P", "w.El(" & Math.Round(MyW.EL(MyW.EL.GetUpperBound(0)), 3) & ")", "P", "o", "", "+", "", _
                       "d", "2", "", "", "m", "2", "", "", _
                       Math.Round(PRES_ENV.P(1), 4), DS.ProjectInfo.UnitS & ", passive pressure at bottom El.")
            End If

        Else
            ' With water at or below the wall bottom, including equal, only the above-water slope
            ' is used.
            ReDim PRES_ENV.Y(1)
            ReDim PRES_ENV.P(1)
            PRES_ENV.Y(0) = TempEL
            PRES_ENV.P(0) = ST.RES_PassiveSlopeSettings.PressureStart

            PRES_ENV.Y(1) = MyW.EL(MyW.EL.GetUpperBound(0))
            PRES_ENV.P(1) = PRES_ENV.P(0) + ((TempEL - MyW.EL(MyW.EL.GetUpperBound(0))) * ST.RES_PassiveSlopeSettings.PassiveSlope)

            If OptRecordXML Then
                MyXML.Add_SimpleText("Water table is at or below bottom elevation.")
                MyXML.Add_SimpleEqual("EL", "bottom", _
                                      Math.Round(MyW.EL(MyW.EL.GetUpperBound(0)), 3), _
                                      DS.ProjectInfo.UnitL)

                MyXML.Add_TwoParameterSubtract("d", "1", "EL", "o", "EL", "bottom", Math.Round(TempEL - MyW.EL(MyW.EL.GetUpperBound(0)), 3), DS.ProjectInfo.UnitL)
                MyXML.Add_ThreeParameterMerge("P", "w.El(" & Math.Round(WtempEL, 3) & ")", "P", "o", "", "+", "", _
                    "d", "1", "", "", "m", "1", "", "", _
                    Math.Round(PRES_ENV.P(1), 4), DS.ProjectInfo.UnitS & ", passive pressure at bottom El.")
            End If

        End If

        ' NumPts is the last index (1 or 2), not a count.
        NumPts = PRES_ENV.Y.GetUpperBound(0)

        ReDim Preserve PRES_ENV.Y(NumPts + 1)
        ReDim Preserve PRES_ENV.P(NumPts + 1)

        ' The envelope is extended 0.1 below its last point at the same pressure. Nodes down to
        ' that depth then get the bottom pressure instead of staying at zero.
        PRES_ENV.Y(NumPts + 1) = PRES_ENV.Y(NumPts) - 0.1
        PRES_ENV.P(NumPts + 1) = PRES_ENV.P(NumPts)

        iStart = Find_iAtEL(MyW, TempEL)
        iStart = Math.Max(iStart, 0)
        ' This replaces the whole side's R values for stage MyN with the envelope, so anything set
        ' there earlier is lost.
        CustomPressure_ApplyToWall(MyN, RS_Side, MyW, PRES_ENV)
        If RS_Side > 0 Then
            MyW.SpRI(iStart).R(MyN) = 0
        Else
            MyW.SpLI(iStart).R(MyN) = 0
        End If
    End Sub
    Public Sub CustomPressure_ApplyToWall(ByRef MyN As Int32,
                                          ByRef RS_Side As Int32,
                                          ByRef MyW As MOD_WallTemplate.WallResults,
                                          ByRef PRESS As ModMain.CustomPressureEnvelope)

        Dim i As Int32
        Dim tempInt As Int32 'temporary integer to store the helevation counter boundry (upper zero)
        Dim j As Int32
        Dim mEL_i As Int32

        Dim iStart As Int32

        Dim push As Double
        Dim push_i As Double 'pressure at the top of my layer
        Dim push_j As Double 'pressure at the bottom of my layer

        Dim Sp As Double 'pressure at the helevation poin

        Dim HF As Double 'height factor of pressure at the ith helevation point


        Dim m As Double

        Dim tempPI(MyW.Nd) As Double 'temporary pressure array to store the pressure at the top of a given layer
        Dim tempPJ(MyW.Nd) As Double 'temporary pressure array to store the pressure at the bottom of a given layer

        ' tempInt is the last index. Above 0 means segments, 0 a single point, and -1 an empty
        ' envelope, which leaves both arrays at zero and clears the side.
        tempInt = (PRESS.Y.GetUpperBound(0))

        If tempInt > 0 Then
            ' Envelope points must run top-down. A segment where Y rises is skipped. A break-point
            ' node belongs to two segments, so the lower segment's value is the one kept.
            For i = 0 To tempInt - 1

                'Special case of custom pressures switch from passive to active pressures (for Tie rod soutions)
                If PRESS.Y(i + 1) < PRESS.Y(i) Then
                    ' This branch runs only when Y(i+1) < Y(i). m is the pressure change per unit
                    ' elevation: P 0 to 13 over Y 10 to 0 gives m = -1.3, and a node at EL 4 gets
                    ' 0 + (-1.3)(4 - 10) = 7.8.
                    Try
                        m = (PRESS.P(i + 1) - PRESS.P(i)) / (PRESS.Y(i + 1) - PRESS.Y(i))
                    Catch ex As Exception

                    End Try

                    'step down in helevation points until you find the layer to which the pressure applies
                    For j = 0 To MyW.Nd()

                        'if these helevation points are within the range of top & bottom of the layer
                        If MyW.EL(j) <= PRESS.Y(i) And MyW.EL(j) >= PRESS.Y(i + 1) Then

                            'calculate local pressures
                            Sp = PRESS.P(i) + m * (MyW.EL(j) - PRESS.Y(i))

                            'add these pressures to the temporary arrays
                            tempPI(j) = Sp
                            tempPJ(j) = Sp

                        End If

                        'if you are at the aquarter bound on the active earth pressurer counter, exit loop
                        If MyW.EL(j) < PRESS.Y(i + 1) Then Exit For

                    Next
                ElseIf PRESS.Y(i) = PRESS.Y(i + 1) Then 'earth pressure Step, special case
                    For j = 0 To MyW.Nd() - 1

                        'if these helevation points are within the range of top & bottom of the layer
                        If PRESS.Y(i) <= MyW.EL(j) And PRESS.Y(i) > MyW.EL(j + 1) Then

                            tempPI(j) = PRESS.P(i)
                            tempPJ(j) = PRESS.P(i + 1)

                        End If

                    Next

                End If

            Next


            mEL_i = Find_iAtEL(MyW, PRESS.Y(0))
            If mEL_i >= 0 Then tempPI(mEL_i) = 0



        ElseIf tempInt = 0 Then
            push = PRESS.P(0)
            For j = 0 To MyW.Nd
                If MyW.EL(j) < PRESS.Y(0) Then
                    tempPI(j) = push
                    tempPJ(j) = push
                End If
                If MyW.EL(j) = PRESS.Y(0) Then
                    tempPI(j) = 0
                    tempPJ(j) = push
                End If
            Next
        Else
            'THIS SHOULD NOT HAPPEN
        End If

        ' Nothing acts below the last node, so its J value is always zero whatever the envelope
        ' gives.
        tempPJ(MyW.Nd) = 0


        ' Every node on the chosen side is overwritten for stage MyN. Nodes the envelope did not
        ' reach are written as zero. A side other than -1 or 1 writes nothing.
        If RS_Side = -1 Then 'applyto Left side
            For j = 0 To MyW.Nd
                MyW.SpLI(j).R(MyN) = tempPI(j)
                MyW.SpLJ(j).R(MyN) = tempPJ(j)
            Next
        ElseIf RS_Side = 1 Then ' apply to right side
            For j = 0 To MyW.Nd
                MyW.SpRI(j).R(MyN) = tempPI(j)
                MyW.SpRJ(j).R(MyN) = tempPJ(j)
            Next
        End If

    End Sub
    Public Sub CustomPressure_ApplyToWall(ByRef MyN As Int32,
                                          ByRef RS_Side As Int32,
                                          ByRef MyW As MOD_WallTemplate.WallResults,
                                          ByRef PRESS As ModMain.CustomPressureEnvelope,
                                          iSTART As Int32)

        Dim i As Int32
        Dim tempInt As Int32 'temporary integer to store the helevation counter boundry (upper zero)
        Dim j As Int32
        Dim mEL_i As Int32

        Dim push As Double
        Dim push_i As Double 'pressure at the top of my layer
        Dim push_j As Double 'pressure at the bottom of my layer

        Dim Sp As Double 'pressure at the helevation poin

        Dim HF As Double 'height factor of pressure at the ith helevation point


        Dim m As Double

        Dim tempPI(MyW.Nd) As Double 'temporary pressure array to store the pressure at the top of a given layer
        Dim tempPJ(MyW.Nd) As Double 'temporary pressure array to store the pressure at the bottom of a given layer

        tempInt = (PRESS.Y.GetUpperBound(0))

        If tempInt > 0 Then
            For i = 0 To tempInt - 1

                'Special case of custom pressures switch from passive to active pressures (for Tie rod soutions)
                If PRESS.Y(i + 1) < PRESS.Y(i) Then
                    Try
                        m = (PRESS.P(i + 1) - PRESS.P(i)) / (PRESS.Y(i + 1) - PRESS.Y(i))
                    Catch ex As Exception

                    End Try

                    'step down in helevation points until you find the layer to which the pressure applies
                    For j = 0 To MyW.Nd()

                        'if these helevation points are within the range of top & bottom of the layer
                        If MyW.EL(j) <= PRESS.Y(i) And MyW.EL(j) >= PRESS.Y(i + 1) Then

                            'calculate local pressures
                            Sp = PRESS.P(i) + m * (MyW.EL(j) - PRESS.Y(i))

                            'add these pressures to the temporary arrays
                            tempPI(j) = Sp
                            tempPJ(j) = Sp

                        End If

                        'if you are at the aquarter bound on the active earth pressurer counter, exit loop
                        If MyW.EL(j) < PRESS.Y(i + 1) Then Exit For

                    Next
                ElseIf PRESS.Y(i) = PRESS.Y(i + 1) Then 'earth pressure Step, special case
                    For j = 0 To MyW.Nd() - 1

                        'if these helevation points are within the range of top & bottom of the layer
                        If PRESS.Y(i) <= MyW.EL(j) And PRESS.Y(i) > MyW.EL(j + 1) Then

                            tempPI(j) = PRESS.P(i)
                            tempPJ(j) = PRESS.P(i + 1)

                        End If

                    Next

                End If

            Next


            mEL_i = Find_iAtEL(MyW, PRESS.Y(0))
            If mEL_i >= 0 Then tempPI(mEL_i) = 0



        ElseIf tempInt = 0 Then
            push = PRESS.P(0)
            For j = 0 To MyW.Nd
                If MyW.EL(j) < PRESS.Y(0) Then
                    tempPI(j) = push
                    tempPJ(j) = push
                End If
                If MyW.EL(j) = PRESS.Y(0) Then
                    tempPI(j) = 0
                    tempPJ(j) = push
                End If
            Next
        Else
            'THIS SHOULD NOT HAPPEN
        End If

        tempPJ(MyW.Nd) = 0


        If RS_Side = -1 Then 'applyto Left side
            For j = iSTART To MyW.Nd
                If j > iSTART Then MyW.SpLI(j).R(MyN) = tempPI(j)
                MyW.SpLJ(j).R(MyN) = tempPJ(j)
            Next
        ElseIf RS_Side = 1 Then ' apply to right side
            For j = iSTART To MyW.Nd
                If j > iSTART Then MyW.SpRI(j).R(MyN) = tempPI(j)
                MyW.SpRJ(j).R(MyN) = tempPJ(j)
            Next
        End If

    End Sub
    Public Sub CustomPressure_ApplyToWall(ByRef MyN As Int32,
                                          ByRef RS_Side As Int32,
                                          ByRef MyW As MOD_WallTemplate.WallResults,
                                          ByRef PRESS As ModMain.CustomPressureEnvelope,
                                          iSTART As Int32,
                                          ByRef iFinish As Int32)


        Dim i As Int32
        Dim tempInt As Int32 'temporary integer to store the helevation counter boundry (upper zero)
        Dim j As Int32
        Dim mEL_i As Int32

        Dim push As Double
        Dim push_i As Double 'pressure at the top of my layer
        Dim push_j As Double 'pressure at the bottom of my layer

        Dim Sp As Double 'pressure at the helevation poin

        Dim HF As Double 'height factor of pressure at the ith helevation point


        Dim m As Double

        Dim tempPI(MyW.Nd) As Double 'temporary pressure array to store the pressure at the top of a given layer
        Dim tempPJ(MyW.Nd) As Double 'temporary pressure array to store the pressure at the bottom of a given layer

        tempInt = (PRESS.Y.GetUpperBound(0))

        If tempInt > 0 Then
            For i = 0 To tempInt - 1

                'Special case of custom pressures switch from passive to active pressures (for Tie rod soutions)
                If PRESS.Y(i + 1) < PRESS.Y(i) Then
                    Try
                        m = (PRESS.P(i + 1) - PRESS.P(i)) / (PRESS.Y(i + 1) - PRESS.Y(i))
                    Catch ex As Exception

                    End Try

                    'step down in helevation points until you find the layer to which the pressure applies
                    For j = 0 To MyW.Nd()

                        'if these helevation points are within the range of top & bottom of the layer
                        If MyW.EL(j) <= PRESS.Y(i) And MyW.EL(j) >= PRESS.Y(i + 1) Then

                            'calculate local pressures
                            Sp = PRESS.P(i) + m * (MyW.EL(j) - PRESS.Y(i))

                            'add these pressures to the temporary arrays
                            tempPI(j) = Sp
                            tempPJ(j) = Sp

                        End If

                        'if you are at the aquarter bound on the active earth pressurer counter, exit loop
                        If MyW.EL(j) < PRESS.Y(i + 1) Then Exit For

                    Next
                ElseIf PRESS.Y(i) = PRESS.Y(i + 1) Then 'earth pressure Step, special case
                    For j = 0 To MyW.Nd() - 1

                        'if these helevation points are within the range of top & bottom of the layer
                        If PRESS.Y(i) <= MyW.EL(j) And PRESS.Y(i) > MyW.EL(j + 1) Then

                            tempPI(j) = PRESS.P(i)
                            tempPJ(j) = PRESS.P(i + 1)

                        End If

                    Next

                End If

            Next


            mEL_i = Find_iAtEL(MyW, PRESS.Y(0))
            If mEL_i >= 0 Then tempPI(mEL_i) = 0



        ElseIf tempInt = 0 Then
            push = PRESS.P(0)
            For j = 0 To MyW.Nd
                If MyW.EL(j) < PRESS.Y(0) Then
                    tempPI(j) = push
                    tempPJ(j) = push
                End If
                If MyW.EL(j) = PRESS.Y(0) Then
                    tempPI(j) = 0
                    tempPJ(j) = push
                End If
            Next
        Else
            'THIS SHOULD NOT HAPPEN
        End If

        tempPJ(MyW.Nd) = 0


        If RS_Side = -1 Then 'applyto Left side
            For j = iSTART To iFinish - 1
                If j > iSTART Then MyW.SpLI(j).R(MyN) = tempPI(j)
                MyW.SpLJ(j).R(MyN) = tempPJ(j)
            Next
            MyW.SpLI(iFinish).R(MyN) = tempPI(iFinish)
        ElseIf RS_Side = 1 Then ' apply to right side
            For j = iSTART To iFinish - 1
                If j > iSTART Then MyW.SpRI(j).R(MyN) = tempPI(j)
                MyW.SpRJ(j).R(MyN) = tempPJ(j)
            Next
            MyW.SpRI(iFinish).R(MyN) = tempPI(iFinish)
        End If

    End Sub

    ''' <summary>
    ''' Returns the wall friction angle in radians, since FixedAngle converts DFR from degrees. FR
    ''' must therefore be in radians for ProportionOfPhi, where DFRP is a percentage: DFRP 50 with
    ''' FR 0.5236 gives 0.2618.
    ''' </summary>
    Public Function Return_WallFriction(ByRef FR As Double, ByRef MyW As MOD_WallTemplate.WallInstance,
                                         ByRef B As Double, ByRef tempHF As Double,
                                         ByRef useWallFR As Boolean, ByRef OptUseActiveDELTA As Boolean) As Double


        Dim DE As Double

        If useWallFR = True Then
            ' OptUseActiveDELTA takes precedence over DFrictionType.
            If OptUseActiveDELTA Then
                DE = Return_ActiveWallFrictionDeltaRAD(MyW, FR)
            Else
                Select Case MyW.DFrictionType
                    Case ModMain.DeltaConstants.NoAngle
                        DE = 0
                    Case ModMain.DeltaConstants.ProportionOfPhi
                        DE = MyW.DFRP * FR / 100
                    Case ModMain.DeltaConstants.FixedAngle
                        DE = MyW.DFR * System.Math.PI / 180
                    ' An unlisted type leaves DE at 0.
                    Case Else
                End Select
            End If
            ' tempHF is set only when useWallFR is True. Otherwise it is left as passed and 0 is
            ' returned.
            tempHF = (System.Math.Sin(B - DE))
        Else
            DE = 0
        End If

        Return DE

    End Function
    ''' <summary>
    ''' Clears right-side R at UserClay nodes from the surface down to, but not including, SP_ClaysM
    ''' x Sact below it. This applies only to bored pile walls with SP_ClaysIgnore set. Example:
    ''' SP_ClaysM 3 and Sact 0.6 give a 1.8 deep zone.
    ''' </summary>
    Public Sub Resist_ShMIN_Clays(ByVal MyN As Int32, ByRef MyW As MOD_WallTemplate.WallResults, ByVal DR_Side As Int32,
                                  ByRef ST As MOD_StageClass.Stage, ByVal MyB1 As MOD_BoringClass.Boring, ByVal CheckAboveSubgrade As Boolean,
                                  ByRef MySoils() As MODsoils.Soil, ByRef tempUserCode As MOD_SoilCodes.General_SoilCode,
                                  ByRef DS As MOD_DesignSectionClass.DesignSection,
                                  ByRef UseCustomLineMode As Boolean,
                                  ByRef Wsec As MOD_Walls.Wall,
                                  ByRef Winst As MOD_WallTemplate.WallInstance,
                                  ByRef P3 As MOD_3D_Project.Project3D_Deep)

        Dim i As Int32
        Dim mySoil As MODsoils.Soil
        Dim mySoil2 As MODsoils.Soil

        Dim xNow As Double

        Dim tempBoring As MOD_BoringClass.Boring
        tempBoring = New MOD_BoringClass.Boring(False)

        MyB1.CopyTo(tempBoring, False, False)

        ' In custom layer line mode, tempBoring is rebuilt at the wall X for DR_Side <= 0 and at
        ' the first right surface X otherwise. The soil lookups below use that boring.
        If UseCustomLineMode Then
            If DR_Side <= 0 Then
                DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, MyW.X, DS, tempBoring, MySoils, P3)
            Else
                DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, ST.SurfaceR(0).X, DS, tempBoring, MySoils, P3)
            End If
        End If


        If DR_Side = -1 Then
            ' xNow holds an elevation, the top of the zone, taken from the right surface.
            xNow = ST.SurfaceR(0).Y
            If Wsec.WallType = ModMain.WallGlobals.BoredPile And Wsec.SP_ClaysIgnore Then
                For i = 0 To MyW.SpLI.GetUpperBound(0)
                    If MyW.EL(i) <= xNow And MyW.EL(i) > xNow - (Wsec.SP_ClaysM * MyW.Sact) Then

                        mySoil = ModMain.SoilAt_XYZ(MyN, MyW.X, MyW.EL(i), ST, tempBoring, Winst, MySoils, tempUserCode, False, DS, False, False, False, P3.Slabs, P3)
                        If mySoil.SoilType = SoilType.CLAY Then
                            ' GLE_UNDRAINED clears every UserClay node in the zone.
                            ' COREC_UNDRAINED clears only those flagged undrained, and any other
                            ' mode leaves them.
                            If ST.UndrainedAnalysis = undrained_analysis_types.ProgramUsesOnlySuAndFrEqualsZero Then
                                MyW.SpRI(i).R(MyN) = 0
                                MyW.SpRJ(i).R(MyN) = 0
                            ElseIf mySoil.IsUndrained And ST.UndrainedAnalysis = undrained_analysis_types.ProgramUsesSuUnlessUndrained_Then_ModuleUsesSuAndFrEqualsZero Then
                                MyW.SpRI(i).R(MyN) = 0
                                MyW.SpRJ(i).R(MyN) = 0
                            End If

                        End If

                    End If
                Next
            End If
        ElseIf DR_Side = 1 Then
            xNow = ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y

            If Wsec.WallType = ModMain.WallGlobals.BoredPile And Wsec.SP_ClaysIgnore Then
                For i = 0 To MyW.SpLI.GetUpperBound(0)
                    If MyW.EL(i) <= xNow And MyW.EL(i) > xNow - (Wsec.SP_ClaysM * MyW.Sact) Then

                        mySoil = ModMain.SoilAt_XYZ(MyN, MyW.X, MyW.EL(i), ST, tempBoring, Winst, MySoils, tempUserCode, False, DS, False, False, False, P3.Slabs, P3)
                        If mySoil.SoilType = SoilType.CLAY Then
                            If ST.UndrainedAnalysis = undrained_analysis_types.ProgramUsesOnlySuAndFrEqualsZero Then
                                MyW.SpRI(i).R(MyN) = 0
                                MyW.SpRJ(i).R(MyN) = 0
                            ElseIf mySoil.IsUndrained And ST.UndrainedAnalysis = undrained_analysis_types.ProgramUsesSuUnlessUndrained_Then_ModuleUsesSuAndFrEqualsZero Then
                                MyW.SpRI(i).R(MyN) = 0
                                MyW.SpRJ(i).R(MyN) = 0
                            End If


                        End If

                    End If
                Next
            End If
        End If


    End Sub

    ''' <summary>
    ''' Caps Sp and R at MaxPress on one side for stage MyN. Only nodes active at that stage change,
    ''' and values already below the cap are kept. A MySide other than -1 or 1 does nothing.
    ''' </summary>
    Public Sub Resist_LimitMaxPressure(ByVal MyN As Int32,
                                     ByRef MyW As MOD_WallTemplate.WallResults,
                                     ByVal MySide As Int32,
                                     ByVal MaxPress As Double)

        Dim i As Int32

        If MySide = -1 Then
            For i = 0 To MyW.Nd
                If MyW.SpLI(i).IsActive(MyN) Then
                    MyW.SpLI(i).Sp(MyN) = System.Math.Min(MyW.SpLI(i).Sp(MyN), MaxPress)
                    MyW.SpLI(i).R(MyN) = System.Math.Min(MyW.SpLI(i).R(MyN), MaxPress)
                End If

                If MyW.SpLJ(i).IsActive(MyN) Then
                    MyW.SpLJ(i).Sp(MyN) = System.Math.Min(MyW.SpLJ(i).Sp(MyN), MaxPress)
                    MyW.SpLJ(i).R(MyN) = System.Math.Min(MyW.SpLJ(i).R(MyN), MaxPress)
                End If
            Next
        End If

        If MySide = 1 Then
            For i = 0 To MyW.SpRI.GetUpperBound(0)
                If MyW.SpRI(i).IsActive(MyN) Then
                    MyW.SpRI(i).Sp(MyN) = System.Math.Min(MyW.SpRI(i).Sp(MyN), MaxPress)
                    MyW.SpRI(i).R(MyN) = System.Math.Min(MyW.SpRI(i).R(MyN), MaxPress)
                End If

                If MyW.SpRJ(i).IsActive(MyN) Then
                    MyW.SpRJ(i).Sp(MyN) = System.Math.Min(MyW.SpRJ(i).Sp(MyN), MaxPress)
                    MyW.SpRJ(i).R(MyN) = System.Math.Min(MyW.SpRJ(i).R(MyN), MaxPress)
                End If
            Next
        End If
    End Sub

End Module
