' Adds the effect of one strip surcharge at stage MyN to the pressures and vertical stresses of
' one wall. It first filters the surcharge: it stops if the surcharge is inactive, not assigned to
' this wall, above the ground surface, or an ignored field surcharge. It then gets a load factor
' from LoadFactor_StripSurcharge and decides which side of the wall the strip lies on. Next it
' picks one path: add the load to vertical soil stress, use a distribution-angle routine with Ka,
' use the WMATA routine, or integrate an elastic strip-load solution at each wall node. Results
' are added into MyW's arrays, so calling it once per surcharge sums their effects, and report
' text goes to MyXML, EchoString and MyScratch.
Option Strict Off

Imports VALRANO.ModMain

Partial Module MOD_DeepCalculator
''' <summary>
''' MyW is the only argument whose arrays this routine changes directly, and EchoString only has the
''' load-factor text appended. Every jump to EXIT_STRIP also skips the closing scratch message.
''' </summary>
Public Sub Calculate_StripSurcharge(ByVal MyN As Integer, ByRef MyW As WallResults, ByRef MyST As Stage, ByVal Windex As Integer,
                                            ByRef DS As DesignSection, ByRef TempUserCode As General_SoilCode, ByRef SoilCase1 As Integer,
                                            ByRef EchoString As String, ByRef DR_Side As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double,
                                            ByVal AddFieldSurchargesAsVerticalToWallB As Boolean, ByVal IgnoreFieldSurcargesB As Boolean,
                                            ByRef UseRigidityEquationsB As Boolean, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result,
                                            ByRef OptUseDistributionApproach As Integer, ByRef MyB As Boring, ByRef MySoils() As Soil,
                                            ByRef MyWinst As WallInstance, ByRef MyS As Surcharge, ByRef iSur As Integer, ByRef mElasticLoads As Double,
                                            ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep)
    '-----------------------------------------------
    '---- Calculate Wall pressures due to Strip surcharge & Pstrip
    '------------------------------------------
    Dim i As Integer
    Dim j As Integer
    Dim xLoadLocation As Double
    Dim MY_Sign As Integer = -1 ' Direction;
    Dim Ph As Double
    Dim Pv As Double
    Dim Kstrip As Double
    Dim zW As Double
    Dim IsSurface As Boolean
    Dim nPoisson As Double = 0.35
    Dim mElasticTemp As Double
    ' A negative user elastic factor is clamped to zero. The elastic path then adds no pressure,
    ' unless the rigid-surface override below replaces it with 1.
    Dim mElasticLoads0 As Double = System.Math.Max(mElasticLoads, 0)
    Dim qVertTemp As Double = 0
    Dim useRigidityEquations As Boolean = UseRigidityEquationsB
    Dim mFactor As Double = 1
    Dim TextStr As String
    Dim Tabs As String = vbTab & vbTab
    Dim MyP0 As New Dpoint


    ' An inactive surcharge at this stage leaves every wall array untouched.
    If MyS.IsActive(MyN) = False Then GoTo EXIT_STRIP

    ' This is the higher of the strip's two end elevations; the elastic path only loads nodes at
    ' or below it.
    Dim ymax1 As Double = Math.Max(MyS.Z(0, MyN), MyS.Z(1, MyN))
    ' MY_Sign stays 0 unless one of the side tests below succeeds.
    MY_Sign = 0
    TextStr = ""
    ' A surcharge flagged as on the wall skips every calculation but still reaches the scratch
    ' message at the end, with MyP0 and qVertTemp as initialised.
    If MyS.IsOnWall = False Then
        If MyS.WallIndexList.Contains(Windex) = False Then
            MyXML.Add_SimpleText("Strip surcharge " & iSur & ": " & MyS.Name & " is not included in wall: " & Windex)
            GoTo EXIT_STRIP
        End If
        If OptRecordXML = True Then
            MyXML.Add_SimpleText(" ")
            MyXML.Add_SimpleText("Examine strip surcharge " & iSur & ": " & MyS.Name)
            MyXML.Add_SimpleEqual("X", "1", CStr(Math.Round(MyS.X(0), 3)), P3.GeneralInfo.UnitL)
            MyXML.Add_SimpleEqual("X", "2", CStr(Math.Round(MyS.X(1), 3)), P3.GeneralInfo.UnitL)
            MyXML.Add_SimpleEqual("El.", "1", CStr(Math.Round(MyS.Z(0, MyN), 3)), P3.GeneralInfo.UnitL)
            MyXML.Add_SimpleEqual("El.", "2", CStr(Math.Round(MyS.Z(1, MyN), 3)), P3.GeneralInfo.UnitL)
            MyXML.Add_SimpleEqual("q", "z.1", CStr(Math.Round(MyS.qZ(0, MyN), 3)), P3.GeneralInfo.UnitS & " (unfactored vertical surcharge on left point)")
            MyXML.Add_SimpleEqual("q", "z.2", CStr(Math.Round(MyS.qZ(1, MyN), 3)), P3.GeneralInfo.UnitS & " (unfactored vertical surcharge on right point)")
        End If

        ' mFactor scales every path below and is passed on to the distribution-angle and WMATA
        ' routines. TextStr is empty before this call and is what gets echoed and written to
        ' scratch afterwards.
        mFactor = LoadFactor_StripSurcharge(MyN, MyS, iSur, DS, MyST, TempUserCode, SoilCase1, TextStr, DR_Side,
                                                        UseStandardFactorB, StandardFactor, Tabs, OptRecordXML, MyXML)

        mElasticTemp = mElasticLoads0
        EchoString = EchoString & TextStr
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG(Tabs & TextStr)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG(Tabs & "Load Factor: LF= " & mFactor)
        If OptRecordXML = True Then MyXML.Add_SimpleEqual("LF", "load." & iSur, Math.Round(mFactor, 3), " load factor")


        ' This is always true here, because a wall not in the list already left above.
        If MyS.WallIndexList.Contains(Windex) = True Then

            If MyS.IsSurface = False Then
                ' A buried (non-surface) strip may not sit higher than the ground at its end
                ' point. The 0.01 tolerance lets Z=10.005 against a surface of 10.0 pass, while
                ' 10.02 exits.
                Dim Yleft0 = Y_Surface(MyN, MyS.X(0), MyST, MyWinst, P3, False)
                If MyS.Z(0, MyN) > Yleft0 + 0.01 Then
                    If OptRecordXML = True Then MyXML.Add_SimpleText("Surcharge is above ground surface at " & Math.Round(Yleft0, 3) & P3.GeneralInfo.UnitL & ". Surcharge ignored.")
                    GoTo EXIT_STRIP
                End If
            End If

            If MyS.IsSurface = False Then
                Dim Yright0 = Y_Surface(MyN, MyS.X(1), MyST, MyWinst, P3, False)
                If MyS.Z(1, MyN) > Yright0 + 0.01 Then
                    If OptRecordXML = True Then MyXML.Add_SimpleText("Surcharge is above ground surface at " & Math.Round(Yright0, 3) & P3.GeneralInfo.UnitL & ". Surcharge ignored.")
                    GoTo EXIT_STRIP
                End If
            End If

            ' Only the left end X(0) chooses the side. At or left of face x means the left side,
            ' and at or beyond x plus three quarters of the width means the right side. zW is the
            ' ground level next to that face. With x=0 and W=4, X(0)=3 is right, but X(0)=2
            ' matches neither branch: MY_Sign, Kstrip and zW all stay 0, so the vertical path adds
            ' nothing and the elastic path adds zero.
            If MyS.X(0) <= MyW.x Then
                xLoadLocation = MyW.x
                j = MyST.SurfaceL.GetUpperBound(0)
                zW = MyST.SurfaceL(j).Y
                Kstrip = 1
                MY_Sign = -1
                If OptRecordXML = True Then MyXML.Add_SimpleText("Surcharge located on the left side of the wall.")

            ElseIf MyS.X(0) >= MyW.x + MyWinst.W() * 3 / 4 Then
                xLoadLocation = MyW.x + MyWinst.W()
                j = 0
                zW = MyST.SurfaceR(j).Y
                Kstrip = 1
                MY_Sign = 1
                If OptRecordXML = True Then MyXML.Add_SimpleText("Surcharge located on the right side of the wall.")

            End If

            ' Pressures are evaluated on the wall face nearest the strip; Y is set per node in the
            ' elastic loop.
            MyP0.X = xLoadLocation

            ' Ignoring field surcharges takes priority over applying them as vertical stress, and
            ' both options only concern field surcharges that lie on the surface.
            If (MyS.IsFieldSurcharge And MyS.IsSurface = True) = True Then
                If IgnoreFieldSurcargesB = True Then
                    If OptRecordXML = True Then MyXML.Add_SimpleText("Surcharge defined as field surcharge (ignored in these calculations).")
                    GoTo EXIT_STRIP
                End If
            End If

            ' A surface field surcharge becomes a uniform change of vertical soil stress on its
            ' side, not a lateral pressure, and the routine then exits.
            If AddFieldSurchargesAsVerticalToWallB = True Then
                If MyS.IsFieldSurcharge And MyS.IsSurface = True Then
                    If OptRecordXML = True Then MyXML.Add_SimpleText("Surcharge defined as field surcharge and applied to vertical soil stresses:")
                    Dim mLoadFactor As Double = 1 'no safety factor included here.
                    ' When the code's driving-earth factor is not 1, the surcharge is divided by
                    ' it. For example, mFactor 1.5 with F_DriveEarth 1.5 applies qZ unchanged.
                    ' With mFactor 0 the divisor stays 1 and the applied q is 0.
                    If Not (mFactor = 0) Then
                        If Not (TempUserCode.S(0).F_DriveEarth = 1) Then
                            mLoadFactor = TempUserCode.S(0).F_DriveEarth
                            If OptRecordXML = True Then MyXML.Add_SimpleText("Standardize load factor as safety factor is to be included on driving earth pressures:")
                            If OptRecordXML = True Then MyXML.Add_TwoParameterFractionExtended("LF", "stand", "LF", "load." & iSur, "", "LF", "drive.Earth", "", Math.Round(mFactor / mLoadFactor, 3), " (standardized load factor)", Math.Round(mFactor, 3), 1, 1, Math.Round(mLoadFactor, 3))
                        End If
                    End If

                    ' For a strip left of the wall, the end nearest the wall is the right point
                    ' qZ(1). A positive value is added to SvL and SvTL at nodes at or below zW,
                    ' while a negative value is added only to nodes above zW.
                    If (MY_Sign = -1) Then 'Applied to left side
                        qVertTemp = MyS.qZ(1, MyN) * mFactor / mLoadFactor
                        If OptRecordXML = True Then
                            If mLoadFactor <> 1 Then
                                MyXML.Add_TwoParameterMultiply("q", "applied", "LF", "stand", CStr(Math.Round(MyS.qZ(1, MyN), 3)), "", CStr(Math.Round(qVertTemp, 3)), P3.GeneralInfo.UnitS & " (applied surcharge to vertical stress)")
                            Else
                                MyXML.Add_TwoParameterMultiply("q", "applied", "LF", "load." & iSur, CStr(Math.Round(MyS.qZ(1, MyN), 3)), "", CStr(Math.Round(qVertTemp, 3)), P3.GeneralInfo.UnitS & " (applied surcharge to vertical stress)")
                            End If
                        End If

                        If qVertTemp > 0 Then
                            If OptRecordXML = True Then MyXML.Add_SimpleEqual("Apply surcharge on left side below elevation Z", "sur", Math.Round(zW, 3), " ")
                            For i = 0 To MyW.Nd()
                                If MyW.EL(i) <= zW Then
                                    MyW.SvL(i, MyN) += qVertTemp
                                    MyW.SvTL(i, MyN) += qVertTemp
                                End If
                            Next i

                        ElseIf qVertTemp < 0 Then
                            For i = 0 To MyW.Nd()
                                If OptRecordXML = True Then MyXML.Add_SimpleEqual("Apply surcharge on left side above elevation Z", "sur", Math.Round(zW, 3), " ")
                                If MyW.EL(i) > zW Then
                                    MyW.SvL(i, MyN) += qVertTemp
                                    MyW.SvTL(i, MyN) += qVertTemp
                                End If
                            Next i
                        End If

                    ElseIf (MY_Sign = 1) Then
                        ' This mirrors the left case: it uses the left point qZ(0), nearest the
                        ' right face, and changes SvR and SvTR instead.
                        qVertTemp = MyS.qZ(0, MyN) * mFactor / mLoadFactor
                        If OptRecordXML = True Then
                            If mLoadFactor <> 1 Then
                                MyXML.Add_TwoParameterMultiply("q", "applied", "LF", "stand", CStr(Math.Round(MyS.qZ(0, MyN), 3)), "", CStr(Math.Round(qVertTemp, 3)), P3.GeneralInfo.UnitS & " (applied surcharge to vertical stress)")
                            Else
                                MyXML.Add_TwoParameterMultiply("q", "applied", "LF", "load." & iSur, CStr(Math.Round(MyS.qZ(0, MyN), 3)), "", CStr(Math.Round(qVertTemp, 3)), P3.GeneralInfo.UnitS & " (applied surcharge to vertical stress)")
                            End If
                        End If

                        If qVertTemp > 0 Then
                            If OptRecordXML = True Then MyXML.Add_SimpleEqual("Apply surcharge on right side below elevation Z", "sur", Math.Round(zW, 3), " ")
                            For i = 0 To MyW.Nd()
                                If MyW.EL(i) <= zW Then
                                    MyW.SvR(i, MyN) += qVertTemp
                                    MyW.SvTR(i, MyN) += qVertTemp
                                End If
                            Next i

                        ElseIf qVertTemp < 0 Then
                            For i = 0 To MyW.Nd
                                If OptRecordXML = True Then MyXML.Add_SimpleEqual("Apply surcharge on right side above elevation Z", "sur", Math.Round(zW, 3), " ")
                                If MyW.EL(i) > zW Then
                                    MyW.SvR(i, MyN) += qVertTemp
                                    MyW.SvTR(i, MyN) += qVertTemp
                                End If
                            Next i
                        End If
                    End If
                    ' The routine leaves without lateral pressures here, even when MY_Sign was 0
                    ' and nothing was added.
                    GoTo EXIT_STRIP
                End If
            End If

            ' Approaches 1 to 5 share one routine and differ by flags: 1 is two-way, 2 is one-way,
            ' 3 is one-way with the cohesive option, 4 is two-way with ApplyKaHere, and 5 is
            ' one-way. The strip angle comes from stage 0 of DS and the soil code from
            ' SoilCodes(0), not from MyST or TempUserCode.
            If OptUseDistributionApproach > 0 And OptUseDistributionApproach <= 5 Then
                Dim UseVertToStripDist As Boolean = True ' Vertical stress is distributed based on strip diustribution angle.
                Dim ApplyKaHere As Boolean = False
                ' Unless approach 4 sets it again, the default of True holds for approaches 1, 4
                ' and 5 at this point.
                If OptUseDistributionApproach = 2 Or OptUseDistributionApproach = 3 Then UseVertToStripDist = False
                If OptUseDistributionApproach = 4 Then
                    ApplyKaHere = True
                    UseVertToStripDist = True
                End If

                If UseVertToStripDist = True Then
                    If OptRecordXML = True Then MyXML.Add_SimpleText("Surcharge is applied with two way distribution angle approach as Ka x qV at each wall node.")
                Else
                    If OptRecordXML = True Then MyXML.Add_SimpleText("Surcharge is applied with one direction distribution angle approach as Ka x qV at each wall node.")
                End If

                Dim ApplyCohesiveSurVertDistAndKac = False
                If OptUseDistributionApproach = 3 Then ApplyCohesiveSurVertDistAndKac = True

                ' Approach 5 is switched to one-way distribution only here, after the report text
                ' above was chosen.
                If OptUseDistributionApproach = 5 Then UseVertToStripDist = False

                StripSurcharges_ApplyFromVerticalStressAndKa(MyS, MyW, MyST, DS, MyN, DS.Staging(0).S(0).STRIP_BETA, mFactor, UseVertToStripDist, ApplyCohesiveSurVertDistAndKac, SoilCodes(0), ApplyKaHere, MySoils, MyB, OptUseDistributionApproach, MyWinst, P3)

            ElseIf OptUseDistributionApproach = 6 Then
                If OptRecordXML = True Then MyXML.Add_SimpleText("Surcharge is applied with WMATA methods.")
                ' No elastic factor is used on this path; the routine receives mFactor and the
                ' load-factor options directly.
                MOD_WMATA.WMATA_METHODS.CalculateStripSurcharge(MyS, MyN, DR_Side, MyST, MyW, DS, TempUserCode, SoilCase1, UseStandardFactorB, StandardFactor, mFactor, MyWinst, P3)
            ElseIf OptUseDistributionApproach = 7 Then
                If OptRecordXML = True Then MyXML.Add_SimpleText("Surcharge with one way distribution angle approach as Ka x qV at each wall node according to NYC DEP chart")
                ' This is the same routine as approaches 1 to 5, with one-way distribution and no
                ' Ka step. The -1 passed as the cohesive flag converts to True under Option Strict
                ' Off.
                StripSurcharges_ApplyFromVerticalStressAndKa(MyS, MyW, MyST, DS, MyN, DS.Staging(0).S(0).STRIP_BETA, mFactor, False, -1, SoilCodes(0), False, MySoils, MyB, OptUseDistributionApproach, MyWinst, P3)
            Else

                IsSurface = MyS.IsSurface

                ' Only a surface strip combined with rigidity equations has the user's elastic
                ' factor replaced by 1. A buried strip keeps mElasticLoads0 even when rigidity
                ' equations are on.
                If (MyS.IsSurface And useRigidityEquations) = True Then
                    'Overrides elastic theory loading for stiff 'rigid' walls:
                    mElasticTemp = 1
                    If OptRecordXML = True Then
                        MyXML.Add_SimpleText("Surcharge is located on ground surface and equations with wall rigidity are assumed.")
                        MyXML.Add_SimpleEqual("Factor for elastic loads m", "LF.elastic", mElasticLoads0, " set to 1")
                    End If
                End If

                If OptRecordXML = True Then
                    If (mElasticTemp <> 1) Then MyXML.Add_SimpleEqual("Factor for elastic loads m", "LF.elastic", mElasticLoads0, " (by user to account for wall rigidity)")
                    MyXML.Add_TwoParameterMultiply("m", "loads", "LF", "", "m", "LF.elastic", Math.Round(mFactor * mElasticTemp, 3), " (combined load factor for surcharge)")
                End If


                Dim hmax As Double = 0
                ' If no node is loaded, the reported elevation defaults to the first node's.
                Dim ELhmax As Double = MyW.EL(0)

                ' Each node at or below both zW and ymax1 gets the strip-load solution at the wall
                ' face, scaled by Kstrip, mFactor and the elastic factor. For example, a solution
                ' of 4 with mFactor 1.2 and m 0.5 adds 2.4.
                For i = 0 To MyW.Nd()
                    MyP0.Y = MyW.EL(i)

                    If MyW.EL(i) <= zW And MyW.EL(i) <= ymax1 Then ' surcharge on upper side is included
                        nPoisson = MyW.nPoissonI(i)


                        ' The two evaluations differ only in the Poisson ratio used: nPoissonI
                        ' feeds QpresI and nPoissonJ feeds QpresJ.
                        Ph = Kstrip * SH_StripLoad(MyS, MyN, MyP0, nPoisson, IsSurface, MyST, MyWinst, DS, useRigidityEquations, MyS.CutOffAboveElevation, P3) * mFactor * mElasticTemp
                        nPoisson = MyW.nPoissonJ(i)
                        Pv = Kstrip * SH_StripLoad(MyS, MyN, MyP0, nPoisson, IsSurface, MyST, MyWinst, DS, useRigidityEquations, MyS.CutOffAboveElevation, P3) * mFactor * mElasticTemp


                        ' The largest magnitude of either result and its elevation are tracked
                        ' only for the report.
                        If System.Math.Max(System.Math.Abs(Pv), System.Math.Abs(Ph)) > hmax Then
                            hmax = System.Math.Max(System.Math.Abs(Pv), System.Math.Abs(Ph))
                            ELhmax = MyW.EL(i)
                        End If
                        ' Values are added with +=, so pressures from earlier calls for this stage
                        ' add up.
                        MyW.QpresI(i, MyN) += Ph
                        MyW.QpresJ(i, MyN) += Pv

                    End If
                Next i


                If OptRecordXML = True Then
                    ' Nothing is reported when no node was loaded or every result was zero.
                    If hmax > 0 Then
                        MyXML.Add_SimpleText("Surcharge " & iSur & ":" & MyS.Name & " is divided into smaller segments where line load solutions is applied:")
                        MyXML.Add_SimpleEqual("q", "h" & iSur & ".max.EL(" & Math.Round(ELhmax, 3) & ")", Math.Round(hmax, 3), P3.GeneralInfo.UnitS & " (maximum factored horizontal surcharge on wall)")
                    End If
                End If

            End If

        End If
    End If

    ' This line runs only on the on-wall, distribution, WMATA and elastic paths, where qVertTemp
    ' is still 0. MyP0.Y is the last node elevation set by the elastic loop, if that loop ran.
    If Not MyScratch Is Nothing Then MyScratch.WriteMSG(Tabs & "Load Position: X" & iSur & "= " & MyP0.X & " , Z" & iSur & "= " & MyP0.Y & " Load Magnitude: Qv" & iSur & " = " & qVertTemp & vbCrLf)
EXIT_STRIP:

End Sub

End Module
