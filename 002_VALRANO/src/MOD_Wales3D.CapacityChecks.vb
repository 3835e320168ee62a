' Runs the structural capacity checks for a waler segment and stores the results per construction
' stage and per point in MyWaler.RES, and also keeps node references and connectivity lists in
' step with node edits. The three-argument PerformCapacityChecks picks the section source, the
' four-argument overload loops over the active stages and sends each one to the steel beam,
' hydraulic wale, timber or concrete check, and SetMaximumStressChecks then collects the per-stage
' maxima into the waler totals. Each per-type check first builds unbraced lengths with
' GenerateUnbracedLengthsAndIndexes and then reuses one Beam_Check object for every point of that
' stage. Capacities are stored divided by the structural factor, so they can be compared with the
' unfactored demands in RES.
Imports VALRANO.MOD_NumericsMATH
Imports VALRANO.MOD_TimberSections
Partial Module MOD_Wales3D

    Partial Public Class WaleSegment


        ''' <summary>
        ''' Applies the single-node renumbering to every segment in WL3 and does nothing when the
        ''' list is Nothing. The instance it is called on is not used.
        ''' </summary>
        Public Sub ResetWalerNodesForDeletedNodes(ByRef NodeDelindx As Integer,
                                                  ByRef IsVAR As Boolean,
                                                  ByRef WL3 As List(Of WaleSegment))
            If WL3 Is Nothing Then Exit Sub
            For i = 0 To WL3.Count - 1
                WL3(i).ResetWalerNodesForDeletedNode(NodeDelindx, IsVAR)
            Next
        End Sub

        ''' <summary>
        ''' Shifts an endpoint index down by one only when it lies above the deleted index and its
        ''' IsVar flag matches IsVAR. Endpoints that refer to the other node kind keep their index.
        ''' For example, if node 3 is deleted, N1=5 becomes 4, while N1=2 and N1=3 stay as they are.
        ''' </summary>
        Public Sub ResetWalerNodesForDeletedNode(ByRef NodeDelindx As Integer, ByRef IsVAR As Boolean)
            If Me.IsVar1 = IsVAR Then
                If Me.N1 > NodeDelindx Then Me.N1 -= 1
            End If

            If Me.IsVar2 = IsVAR Then
                If Me.N2 > NodeDelindx Then Me.N2 -= 1
            End If

        End Sub

        ''' <summary>
        ''' Returns the array positions of the segments that have either end on NDindex, matching on
        ''' the index alone without looking at IsVar1/IsVar2. If WL3 is Nothing, an empty list is
        ''' returned.
        ''' </summary>
        Public Function ListConnectedToNodeIndex(ByRef WL3() As WaleSegment, ByRef NDindex As Integer) As List(Of Integer)
            Dim myLIST As New List(Of Integer)
            If WL3 Is Nothing Then Return myLIST

            For i = 0 To WL3.GetUpperBound(0)
                If WL3(i).N1 = NDindex Or WL3(i).N2 = NDindex Then
                    myLIST.Add(i)
                End If
            Next
            Return myLIST
        End Function
        ''' <summary>
        ''' Same search as the overload above, but a segment is kept only if its WalerSectionType
        ''' equals the given integer.
        ''' </summary>
        Public Function ListConnectedToNodeIndex(ByRef WL3() As WaleSegment, ByRef NDindex As Integer, ByRef IsHydraulicB As Integer) As List(Of Integer)
            Dim myLIST As New List(Of Integer)
            If WL3 Is Nothing Then Return myLIST

            For i = 0 To WL3.GetUpperBound(0)
                If WL3(i).N1 = NDindex Or WL3(i).N2 = NDindex Then
                    'check that the walersegment is of same type
                    If WL3(i).WalerSectionType = IsHydraulicB Then
                        myLIST.Add(i)
                    End If

                End If
            Next
            Return myLIST
        End Function

        ''' <summary>
        ''' Only RC_BEAM segments need the project's WaleSections entry, so every other type gets a
        ''' fresh WaleSection, because the stage loop reads WLS only in the RC branch. The overall
        ''' maxima are gathered after all stages are done.
        ''' </summary>
        Public Sub PerformCapacityChecks(ByRef MyIndex As Integer, ByRef DS As DesignSection, ByRef P3 As Project3D_Deep)
            If Me.WalerSectionType = WaleSectionType.RC_BEAM Then
                Call PerformCapacityChecks(MyIndex, DS, P3.WaleSections(Me.WL_Index), P3)
            Else
                Call PerformCapacityChecks(MyIndex, DS, New WaleSection, P3)
            End If
            Call SetMaximumStressChecks()
        End Sub

        ''' <summary>
        ''' Stages are the positions of IsActive, and MyN passed down is the stage index, so RES(i)
        ''' holds the results of stage i.
        ''' </summary>
        Public Sub PerformCapacityChecks(ByRef MyIndex As Integer, ByRef DS As DesignSection, ByRef WLS As WaleSection, ByRef P3 As Project3D_Deep)

            Dim fs As Double = 1

            For i = 0 To Me.IsActive.GetUpperBound(0)
                If Not Me.IsActive(i) Then Continue For
                Select Case Me.WalerSectionType
                    Case WaleSectionType.HEA_HEB_IPE
                        Call PerformCapacityHYDwaleChecks(MyIndex, DS, P3.HydraulicWalers(Me.WL_Index), i, P3)

                    Case WaleSectionType.RC_BEAM
                        ' Beam-type RC sections go through the steel beam check. Every other RC
                        ' type uses the concrete check with that stage's structural factor.
                        If WLS.Type = BeamType.Beam Then
                            Call PerformCapacityChecks(MyIndex, DS, WLS, i, P3)

                        Else

                            fs = GetFS_Structural(i, DS)
                            Call PerformCapacityCheckConcrete(i, WLS, P3.Concrete, P3.RebarSteel, DS, MOD_Concrete.ConcreteCodes(DS.ConcCodeIndex), fs)
                        End If

                    Case WaleSectionType.TIMBER
                        Call PerformCapacityChecksTimber(MyIndex, DS, P3.TimberWalerSections(Me.WL_Index), i, P3)
                End Select
                ' Per-stage maxima are set as soon as a stage has been checked, and only then does
                ' ClearXMLresults receive that stage's result record.
                Call SetMaximumStressChecks(i)
                Call ClearXMLresults(MyWaler.RES(i))
            Next

        End Sub
        ''' <summary>
        ''' Steel beam check for one stage: at each waler point it scales the demands, gets the
        ''' moment capacity and stress ratio from SteelBeamCalculator, and then derives the shear
        ''' capacity and the shear ratio.
        ''' </summary>
        Public Sub PerformCapacityChecks(ByRef MyIndex As Integer, ByRef DS As DesignSection, ByRef WLS As WaleSection, ByRef MyN As Integer, ByRef P3 As Project3D_Deep)

            'MyWaler as WalerBeamRes might be uninitialized if wales were input in another way

            Dim myBBeamDesign As New SteelBeamCalculator
            Dim i As Integer
            Dim ACTindx As Integer = -1
            Dim IUX1d(), IUY1d() As Integer
            Dim LUY1d() As Double
            Dim IUB1d(), IUW1d() As Integer
            Dim LUB1d(), LUX1d() As Double

            ''''''''''''GENERATE UNBRACED LENGTHSS AND INIDXES
            Call GenerateUnbracedLengthsAndIndexes(LUY1d, IUB1d, IUW1d, IUY1d, IUX1d, ACTindx, MyN, MyIndex, LUB1d, LUX1d, P3)
            ''''''''''''GENERATE UNBRACED LENGTHSS AND INIDXES

            Dim McapC As Double
            Dim myCheck As New Beam_Check
            myCheck.Kx = 1
            myCheck.Ky = 1
            myCheck.CmX = 1
            myCheck.CmY = 1
            myCheck.Cb = 1
            Dim MK As Double = 1

            Dim FScapF As Double = 1
            ' With several beams, each beam takes 1/nBeams of the demand and the capacity is
            ' multiplied back by nBeams. For example, with nBeams=2 and Fs=1.5, FScapF ends up as
            ' 0.75, so a moment of 100 is passed as 75.
            If WLS.UseMultipleBeams Then
                MK = WLS.nBeams 'multiply the Mcap values to get the total moment Capacity
                FScapF = 1 / WLS.nBeams
            End If

            WLS.BM.E = P3.Steel(WLS.SteelMatIndex).E
            WLS.BM.Fy = P3.Steel(WLS.SteelMatIndex).Ft(0)

            ' The bending angle depends on the section's Beta: Beta=0 gives 90.
            myCheck.AnB = 90 - WLS.Beta
            myCheck.IncludeWeight = True

            Dim Fs As Double = GetFS_Structural(MyN, DS)
            ' Service (allowable) codes use a factor of 1, so demands are passed unscaled and the
            ' stored capacities equal the calculator's values.
            If SteelCodes(DS.MySteelCode).IsService Then Fs = 1

            FScapF *= Fs

            Dim Vdem As Double
            For i = 0 To MyWaler.x.GetUpperBound(0)
                myCheck.Lb = LUB1d(i) 'unbraced length between supports
                myCheck.Lx = LUX1d(i) ' and the unbraced length of the waler in te plane of its loads

                myCheck.Ly = LUB1d(i)
                ' With VerticalSpacingOption 1, the user spacing replaces the weak-axis length at
                ' every point.
                If VerticalSpacingOption = 1 Then myCheck.Ly = VerticalSpacingUser

                MyWaler.RES(MyN).Lux(i) = LUX1d(i)
                MyWaler.RES(MyN).Luy(i) = myCheck.Ly
                MyWaler.RES(MyN).Lub(i) = LUB1d(i)

                MyWaler.RES(MyN).FS(i) = Fs

                MyWaler.RES(MyN).MyXML(i).Add_SimpleText("Examine waler structural checks for waler: " & Name)
                MyWaler.RES(MyN).MyXML(i).Add_SimpleText("Examine waler capacity at i= " & i & " stage " & MyN)
                MyWaler.RES(MyN).MyXML(i).Add_SimpleText("Point at x= " & Math.Round(MyWaler.x(i), 3) & P3.GeneralInfo.UnitL)
                MyWaler.RES(MyN).MyXML(i).Add_SimpleText("Point at y= " & Math.Round(MyWaler.y(i), 3) & P3.GeneralInfo.UnitL)

                ' The shear demand is the larger magnitude of the two end shears, so VI=-40 and
                ' VJ=30 give 40.
                Vdem = Math.Max(Math.Abs(MyWaler.RES(MyN).VI(i)), Math.Abs(MyWaler.RES(MyN).VJ(i)))

                ' Axial force PJ and moment MI are passed already scaled by FScapF. The ratio and
                ' VcapXX read from myCheck after this call belong to this point.
                McapC = myBBeamDesign.Mall_SteelBeam(WLS.BM, SteelCodes(DS.MySteelCode), myCheck, FScapF * MyWaler.RES(MyN).PJ(i), DS.ProjectInfo.UnitSystem, FScapF * MyWaler.RES(MyN).MI(i), 0,
                    False, WLS.SteelMatIndex, MyWaler.RES(MyN).MyXML(i), Vdem, DS.ProjectInfo)

                McapC *= MK 'multiply by the number of beams used

                ' Dividing by Fs turns the factored capacity back into the units of the unfactored
                ' demands, and the same value is used for both moment signs.
                MyWaler.RES(MyN).McapL(i) = McapC / Fs 'moment capacity regardless od moment sign
                MyWaler.RES(MyN).McapR(i) = McapC / Fs 'moment capacity regardless od moment sign

                MyWaler.RES(MyN).StressCheck(i) = myCheck.StressCheck
                MyWaler.RES(MyN).StressCheckM(i) = myCheck.StressCheck

                'consider also the shear capacity and stress check
                MyWaler.RES(MyN).VcapL(i) = myCheck.VcapXX * MK / Fs
                MyWaler.RES(MyN).VcapR(i) = myCheck.VcapXX * MK / Fs
                ' A zero or negative shear capacity gives a ratio of 100 instead of a division.
                ' Otherwise the full shear is divided by VcapL, which already includes MK and Fs:
                ' VcapXX=100, MK=2 and Fs=1.5 give VcapL=133.33, so a shear of 40 gives 0.3.
                If myCheck.VcapXX > 0 Then
                    myCheck.StressCheckV = Math.Max(Math.Abs(MyWaler.RES(MyN).VI(i)), Math.Abs(MyWaler.RES(MyN).VJ(i))) / MyWaler.RES(MyN).VcapL(i)
                Else
                    myCheck.StressCheckV = 100
                End If
                MyWaler.RES(MyN).StressCheckV(i) = myCheck.StressCheckV

            Next

        End Sub

        ''' <summary>
        ''' Hydraulic wale check for one stage: at each point the section is chosen from the segment
        ''' type, the steel beam check runs on it, and the ratio can then be raised by a jack axial
        ''' check (types 1 and 2) or by a joint moment check at joints (types 0 and 3).
        ''' </summary>
        Public Sub PerformCapacityHYDwaleChecks(ByRef MyIndex As Integer, ByRef DS As DesignSection, ByRef WLS As HydraulicWale, ByRef MyN As Integer, ByRef P3 As Project3D_Deep)
            'MyWaler as WalerBeamRes might be uninitialized if wales were input in another way
            Dim myBBeamDesign As New SteelBeamCalculator
            Dim ACTindx As Integer = -1

            Dim IUX1d(), IUY1d() As Integer
            Dim LUY1d() As Double
            Dim IUB1d(), IUW1d() As Integer
            Dim LUB1d(), LUX1d() As Double

            Call GenerateUnbracedLengthsAndIndexes(LUY1d, IUB1d, IUW1d, IUY1d, IUX1d, ACTindx, MyN, MyIndex, LUB1d, LUX1d, P3)

            ' A point counts as being on a joint when it lies within tol of a joint position: 0.33
            ' for UnitSystem 1 or lower, 0.1 otherwise.
            Dim tol As Double = 0.33 'tolerance to detect joints
            If DS.ProjectInfo.UnitSystem > 1 Then tol = 0.1

            Dim myJoints As New List(Of Double)
            ' Joint positions along the waler are taken from the section's LpinOffset.
            myJoints = getJoints(WLS.LpinOffset, False, Nothing, Nothing)

            Dim IsAtJ As Boolean
            Dim McapC As Double
            Dim myCheck As New Beam_Check
            'Define which cases to consider
            myCheck.Kx = 1
            myCheck.Ky = 1
            myCheck.CmX = 1
            myCheck.CmY = 1
            myCheck.Cb = 1
            Dim MK As Double = 1

            Dim FscapF As Double = 1

            If WLS.UseMultipleBeams Then
                MK = WLS.nBeams
                FscapF = 1 / WLS.nBeams
            End If

            ' Unlike the RC steel path, the bending angle here is fixed at 90 and does not depend
            ' on a Beta value.
            myCheck.AnB = 90

            myCheck.IncludeWeight = True

            Dim Fs As Double = GetFS_Structural(MyN, DS)
            If SteelCodes(DS.MySteelCode).IsService Then Fs = 1

            FscapF *= Fs

            Dim Vdem As Double
            For i = 0 To MyWaler.x.GetUpperBound(0)


                myCheck.Lb = LUB1d(i)
                myCheck.Lx = LUX1d(i) ' and the unbraced length of the waler in te plane of its loads
                myCheck.Ly = LUB1d(i)
                If VerticalSpacingOption = 1 Then myCheck.Ly = VerticalSpacingUser

                MyWaler.RES(MyN).Lux(i) = LUX1d(i)
                MyWaler.RES(MyN).Luy(i) = myCheck.Ly
                MyWaler.RES(MyN).Lub(i) = LUB1d(i)
                MyWaler.RES(MyN).FS(i) = Fs

                MyWaler.RES(MyN).MyXML(i).Add_SimpleText("Examine waler structural checks for waler: " & Name)
                MyWaler.RES(MyN).MyXML(i).Add_SimpleText("Examine waler capacity at i= " & i & " stage " & MyN)
                MyWaler.RES(MyN).MyXML(i).Add_SimpleText("Point at x= " & Math.Round(MyWaler.x(i), 3) & DS.ProjectInfo.UnitL)
                MyWaler.RES(MyN).MyXML(i).Add_SimpleText("Point at y= " & Math.Round(MyWaler.y(i), 3) & DS.ProjectInfo.UnitL)

                Vdem = Math.Max(Math.Abs(MyWaler.RES(MyN).VI(i)), Math.Abs(MyWaler.RES(MyN).VJ(i)))

                Dim SegtypeI As Integer

                ' The segment type at the point's distance along the waler decides which section
                ' and which extra checks apply.
                SegtypeI = getSegmentTypeAt(MyWaler.l(i), HYDsegs)
                ' A NaN axial force is replaced by 0 in the stored results, so both the beam call
                ' and the jack ratio use 0.
                If Double.IsNaN(MyWaler.RES(MyN).PJ(i)) Then MyWaler.RES(MyN).PJ(i) = 0
                Select Case SegtypeI
                    ' Type -1 is handled like type 0 and uses the main section.
                    Case -1, 0

                        McapC = myBBeamDesign.Mall_SteelBeam(WLS.MainSection, SteelCodes(DS.MySteelCode), myCheck, FscapF * MyWaler.RES(MyN).PJ(i), DS.ProjectInfo.UnitSystem, FscapF * MyWaler.RES(MyN).MI(i), 0,
                                       False, -1, MyWaler.RES(MyN).MyXML(i), Vdem, DS.ProjectInfo)

                    Case 1
                        McapC = myBBeamDesign.Mall_SteelBeam(WLS.HYDout, SteelCodes(DS.MySteelCode), myCheck, FscapF * MyWaler.RES(MyN).PJ(i), DS.ProjectInfo.UnitSystem, FscapF * MyWaler.RES(MyN).MI(i), 0,
                                       False, -1, MyWaler.RES(MyN).MyXML(i), Vdem, DS.ProjectInfo)

                    Case 2
                        ' myCheck is shared by all points, so IncludeWeight is set back to True
                        ' right after this check and the weight stays on for later points. Lx, Ly
                        ' and Lb are reassigned at the top of each pass, so they do not carry over.
                        myCheck.IncludeWeight = False
                        myCheck.Ly = 0.5
                        myCheck.Lx = 0.5
                        myCheck.Lb = 0.5
                        McapC = myBBeamDesign.Mall_SteelBeam(WLS.HYDinn, SteelCodes(DS.MySteelCode), myCheck, FscapF * MyWaler.RES(MyN).PJ(i), DS.ProjectInfo.UnitSystem, FscapF * MyWaler.RES(MyN).MI(i), 0,
                                       False, -1, MyWaler.RES(MyN).MyXML(i), Vdem, DS.ProjectInfo)
                        myCheck.IncludeWeight = True
                    ' For a type outside -1 to 3, McapC keeps the value from the previous point.
                    Case 3
                        McapC = myBBeamDesign.Mall_SteelBeam(WLS.TRANS, SteelCodes(DS.MySteelCode), myCheck, FscapF * MyWaler.RES(MyN).PJ(i), DS.ProjectInfo.UnitSystem, FscapF * MyWaler.RES(MyN).MI(i), 0,
                                       False, -1, MyWaler.RES(MyN).MyXML(i), Vdem, DS.ProjectInfo)

                End Select

                'control axial capacity of jack and re adjust the stress check if necessary
                If SegtypeI = 1 Or SegtypeI = 2 Then
                    Dim PcapAll As Double '== capcity of hyd jack an main jack
                    Dim StressCheckP As Double

                    ' The jack capacity is the allowable value for service codes, and the ultimate
                    ' value divided by Fs otherwise.
                    If SteelCodes(DS.MySteelCode).IsService Then
                        PcapAll = WLS.HYD_PmaxALL

                        MyWaler.RES(MyN).MyXML(i).Add_SimpleEqual("P", "c.HYD", Math.Round(PcapAll, DS.ProjectInfo.RoundF), DS.ProjectInfo.UnitF & " allowable jack capacity")

                    Else
                        PcapAll = WLS.HYD_PmaxULT / Fs ' OK design capacity
                        MyWaler.RES(MyN).MyXML(i).Add_TwoParameterFractionExtended("P", "c.HYD", "P", "c.all", "", "FS", "STR", "", Math.Round(PcapAll, DS.ProjectInfo.RoundF), DS.ProjectInfo.UnitF & " design jack capacity", Math.Round(WLS.HYD_PmaxULT, DS.ProjectInfo.RoundF), 0.0, 0.0, Math.Round(Fs, 3))

                    End If
                    ' The per-beam axial force is divided by the jack capacity, so PJ=-300, MK=2
                    ' and PcapAll=200 give 0.75.
                    StressCheckP = Math.Abs(MyWaler.RES(MyN).PJ(i) / MK) / PcapAll


                    MyWaler.RES(MyN).MyXML(i).Add_TwoParameterFractionExtended("Stress check STR", "p.HYD", "F", "axial", "", "P", "c.HYD", "", Math.Round(StressCheckP, 3), " (limited by jack axial capacity)", Math.Round(Math.Abs(MyWaler.RES(MyN).PJ(i) / MK), 3), 0.0, 0.0, Math.Round(PcapAll, DS.ProjectInfo.RoundF))

                    ' The jack ratio replaces the beam ratio only when it is larger.
                    ' myCheck.StressCheck is updated as well, because the final assignment below
                    ' copies from it.
                    If StressCheckP > myCheck.StressCheck Then
                        'Jack goes first
                        MyWaler.RES(MyN).StressCheck(i) = StressCheckP
                        MyWaler.RES(MyN).StressCheckM(i) = StressCheckP

                        myCheck.StressCheck = StressCheckP
                        MyWaler.RES(MyN).MyXML(i).Add_SimpleText("Axial jack capacity controls stress check.")
                    End If

                End If

                ' Only main (type 0) and TRANS (type 3) segments can carry a joint check, and only
                ' when the point lies on a joint.
                If SegtypeI = 0 Or SegtypeI = 3 Then
                    'Joint capacity check
                    IsAtJ = IsAtJoint(myJoints, MyWaler.l(i), tol)
                    If IsAtJ Then
                        Dim strMJ As String = ".in"

                        MyWaler.RES(MyN).MyXML(i).Add_SimpleEqual("Joint considered at current position, L", "x", Math.Round(MyWaler.l(i), 3), DS.ProjectInfo.UnitL & " within assumed tolerance of " & Math.Round(tol, 3))

                        Dim MjntCap As Double

                        If SteelCodes(DS.MySteelCode).IsService Then
                            MjntCap = WLS.JointCapMALL
                            ' A negative joint moment selects the "out" capacity and the ".out"
                            ' label, while zero or a positive moment uses the default capacity.
                            If MyWaler.RES(MyN).MJ(i) < 0 Then
                                MjntCap = WLS.JointCapMout_ALL
                                strMJ = ".out"
                            End If
                            MyWaler.RES(MyN).MyXML(i).Add_SimpleEqual("M", "c.JOINT" & strMJ, Math.Round(MjntCap, DS.ProjectInfo.RoundF), DS.ProjectInfo.UnitM & " allowable joint capacity")
                        Else
                            MjntCap = WLS.JointCapMULT / Fs
                            If MyWaler.RES(MyN).MJ(i) < 0 Then
                                MjntCap = WLS.JointCapMout_ULT / Fs
                                strMJ = ".out"
                            End If
                            MyWaler.RES(MyN).MyXML(i).Add_TwoParameterFractionExtended("M", "c.JOINT" & strMJ, "M", "c.Joint.ULT", "", "FS", "STR", "", Math.Round(MjntCap, DS.ProjectInfo.RoundM), "design moment capacity", Math.Round(WLS.JointCapMULT, DS.ProjectInfo.RoundF), 0.0, 0.0, Math.Round(Fs, 3))
                        End If
                        ' The joint ratio is the per-beam moment over the joint capacity: MJ=80,
                        ' MK=2 and MjntCap=50 give 0.8.
                        Dim StressCheckM As Double = Math.Abs(MyWaler.RES(MyN).MJ(i) / MK) / MjntCap

                        MyWaler.RES(MyN).MyXML(i).Add_TwoParameterFractionExtended("Stress check STR", "m.Joint" & strMJ, "M", "waler", "", "M", "c.JOINT", "", Math.Round(StressCheckM, 3), " (limited by joint moment capacity)", Math.Round(Math.Abs(MyWaler.RES(MyN).MJ(i) / MK), 3), 0.0, 0.0, Math.Round(MjntCap, DS.ProjectInfo.RoundM))

                        If StressCheckM > myCheck.StressCheck Then
                            'Jointwaler
                            MyWaler.RES(MyN).StressCheck(i) = StressCheckM


                            MyWaler.RES(MyN).MyXML(i).Add_SimpleText("Joint capacity controls stress check.")

                            myCheck.StressCheck = StressCheckM
                            ' Multiplying back by Fs means that, after the later *MK and /Fs, the
                            ' stored capacity is MjntCap*MK. For example, MjntCap=50 and MK=2 give
                            ' 100.
                            McapC = MjntCap * Fs
                        End If
                    End If
                End If
                McapC *= MK 'multiply by the number of beams used

                MyWaler.RES(MyN).McapL(i) = McapC / Fs 'moment capacity regardless od moment sign
                MyWaler.RES(MyN).McapR(i) = McapC / Fs 'moment capacity regardless od moment sign

                ' This copies the governing ratio, so a jack or joint ratio set above is kept
                ' instead of the beam ratio.
                MyWaler.RES(MyN).StressCheck(i) = myCheck.StressCheck
                MyWaler.RES(MyN).StressCheckM(i) = myCheck.StressCheck


                'consider also the shear capacity and stress check
                MyWaler.RES(MyN).VcapL(i) = myCheck.VcapXX * MK / Fs
                MyWaler.RES(MyN).VcapR(i) = myCheck.VcapXX * MK / Fs
                If myCheck.VcapXX > 0 Then
                    myCheck.StressCheckV = Math.Max(Math.Abs(MyWaler.RES(MyN).VI(i)), Math.Abs(MyWaler.RES(MyN).VJ(i))) / MyWaler.RES(MyN).VcapL(i)
                Else
                    myCheck.StressCheckV = 100
                End If
                MyWaler.RES(MyN).StressCheckV(i) = myCheck.StressCheckV
            Next

        End Sub

        ''' <summary>
        ''' Timber check for one stage: TimberPileSTRdesign.AnalyzePost is run with envelope demands
        ''' at each point, and myCheck's results are stored. There is no multiple-beam scaling here,
        ''' so MK stays 1 and the demands are passed without the factor.
        ''' </summary>
        Public Sub PerformCapacityChecksTimber(ByRef MyIndex As Integer, ByRef DS As DesignSection, ByRef WLS As TimberSection, ByRef MyN As Integer, ByRef P3 As Project3D_Deep)
            'MyWaler as WalerBeamRes might be uninitialized if wales were input in another way
            Dim ACTindx As Integer = -1
            Dim IUX1d(), IUY1d() As Integer
            Dim LUY1d() As Double
            Dim IUB1d(), IUW1d() As Integer
            Dim LUB1d(), LUX1d() As Double
            Call GenerateUnbracedLengthsAndIndexes(LUY1d, IUB1d, IUW1d, IUY1d, IUX1d, ACTindx, MyN, MyIndex, LUB1d, LUX1d, P3)

            Dim McapC As Double
            Dim myCheck As New Beam_Check
            myCheck.Kx = 1
            myCheck.Ky = 1
            myCheck.CmX = 1
            myCheck.CmY = 1
            myCheck.Cb = 1
            Dim MK As Double = 1


            Dim FscapF As Double = 1
            myCheck.AnB = 90

            myCheck.IncludeWeight = True

            Dim Fs As Double = GetFS_Structural(MyN, DS)
            ' Service timber codes use a factor of 1, so the stored capacities equal the
            ' calculator's values.
            If TimberCodes(DS.TimberCodeIndex).IsService Then Fs = 1

            FscapF *= Fs

            Dim myBEAMcalc As New TimberPileSTRdesign

            ' One BeamLoad is reused for all points, and its Mx, P and Vx are reassigned on each
            ' pass.
            Dim myDemand As New BeamLoad
            For i = 0 To MyWaler.x.GetUpperBound(0)

                myCheck.Lb = LUB1d(i) 'unbraced length between supports
                myCheck.Lx = LUX1d(i) ' and the unbraced length of the waler in te plane of its loads

                myCheck.Ly = LUB1d(i)
                If VerticalSpacingOption = 1 Then myCheck.Ly = VerticalSpacingUser

                MyWaler.RES(MyN).MyXML(i).Add_SimpleText("Examine waler structural checks for waler: " & Name)
                MyWaler.RES(MyN).MyXML(i).Add_SimpleText("Examine waler capacity at i= " & i & " stage " & MyN)
                MyWaler.RES(MyN).MyXML(i).Add_SimpleText("Point at x= " & Math.Round(MyWaler.x(i), 3) & P3.GeneralInfo.UnitL)
                MyWaler.RES(MyN).MyXML(i).Add_SimpleText("Point at y= " & Math.Round(MyWaler.y(i), 3) & P3.GeneralInfo.UnitL)

                myDemand.Mx = Math.Max(Math.Abs(MyWaler.RES(MyN).MI(i)), Math.Abs(MyWaler.RES(MyN).MJ(i)))
                myDemand.P = MyWaler.RES(MyN).PI(i)
                myDemand.Vx = Math.Max(Math.Abs(MyWaler.RES(MyN).VI(i)), Math.Abs(MyWaler.RES(MyN).VJ(i)))

                myBEAMcalc.AnalyzePost(WLS, myDemand, myCheck, DS.ProjectInfo, P3.Timber(WLS.TimbMatIndex), TimberCodes(DS.TimberCodeIndex), False, True)


                ' The moment capacity is read from myCheck, where AnalyzePost left it for this
                ' point.
                McapC = myCheck.MaX
                McapC *= MK 'multiply by the number of beams used

                MyWaler.RES(MyN).McapL(i) = McapC / Fs 'moment capacity regardless od moment sign
                MyWaler.RES(MyN).McapR(i) = McapC / Fs 'moment capacity regardless od moment sign

                MyWaler.RES(MyN).StressCheck(i) = myCheck.StressCheck
                MyWaler.RES(MyN).StressCheckM(i) = myCheck.StressCheck

                'consider also the shear capacity and stress check
                MyWaler.RES(MyN).VcapL(i) = myCheck.VcapXX * MK / Fs
                MyWaler.RES(MyN).VcapR(i) = myCheck.VcapXX * MK / Fs
                ' The same shear rule as the steel path applies: the ratio is 100 when there is no
                ' shear capacity, and otherwise it is the end-shear envelope divided by VcapL.
                If myCheck.VcapXX > 0 Then
                    myCheck.StressCheckV = Math.Max(Math.Abs(MyWaler.RES(MyN).VI(i)), Math.Abs(MyWaler.RES(MyN).VJ(i))) / MyWaler.RES(MyN).VcapL(i)
                Else
                    myCheck.StressCheckV = 100
                End If
                MyWaler.RES(MyN).StressCheckV(i) = myCheck.StressCheckV

            Next

        End Sub


        ''' <summary>
        ''' Collects the overall ratio, moment ratio and shear ratio over the active stages, after
        ''' first refreshing each stage's own maxima. Inactive stages are left out.
        ''' </summary>
        Public Sub SetMaximumStressChecks()

            Dim maxSTRl As Double = 0
            Dim maxSTRm As Double = 0
            Dim maxSTRs As Double = 0

            ' The totals are reset first so that values from an earlier run cannot remain. With no
            ' active stage, or only zero ratios, everything stays 0 and iSTRmax stays 0.
            MyWaler.StressCheckMax = 0
            MyWaler.StressCheckMaxM = 0
            MyWaler.StressCheckMaxV = 0
            MyWaler.iSTRmax = 0
            For i = 0 To Me.IsActive.GetUpperBound(0)
                If Me.IsActive(i) Then
                    Call SetMaximumStressChecks(i)
                    ' The governing stage is recorded before the running maximum is updated, and
                    ' the strict comparison keeps the earliest stage on ties. For example, stage
                    ' maxima of 0.8, 1.2 and 1.2 give iSTRmax=1.
                    If MyWaler.RES(i).StressCheckMax > maxSTRl Then MyWaler.iSTRmax = i
                    maxSTRl = Math.Max(maxSTRl, MyWaler.RES(i).StressCheckMax)
                    maxSTRm = Math.Max(maxSTRm, MyWaler.RES(i).StressCheckMaxM)
                    maxSTRs = Math.Max(maxSTRs, MyWaler.RES(i).StressCheckMaxV)
                End If


            Next
            MyWaler.StressCheckMax = maxSTRl
            MyWaler.StressCheckMaxM = maxSTRm
            MyWaler.StressCheckMaxV = maxSTRs

        End Sub

    End Class

End Module
