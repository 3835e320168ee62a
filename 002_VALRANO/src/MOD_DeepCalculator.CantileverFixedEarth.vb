' Computes a cantilevered wall stage with a fixed (embedded) toe. It first runs the free-earth
' cantilever solution, then saves the wall's spring values twice: as the free-earth run left them,
' and after pressures are placed for the reversed direction. Starting at the node of peak moment
' below the excavation, it searches node pairs until the moment and net force over that span fall
' within set bands of the peak moment and the excavation-level shear. Below the chosen toe it
' swaps in the reversed springs. Pressures, shears and moments are then recomputed, clipped and
' turned into stiffness, slopes and deflections, which are written back into the wall results for
' stage MyN.
Partial Module MOD_DeepCalculator
#Region "Section 16.0 - Cantilever/Free Earth Support Calculations (hereby denoted 'C')"
    ''' <summary>
    ''' Works on column MyN of the MyW result arrays and on MYST's HasFailed, ReqToe and ToeFS.
    ''' Dr_Side is expected to be -1 or 1; any other value skips every sign-dependent branch. On
    ''' success, MyW holds the fixed-toe moments, shears, slopes and deflections.
    ''' </summary>
    Public Sub Cantilever_FixedEarth(MyN As Integer, ByRef MyW As WallResults, ByRef MYST As Stage, ByRef MySTF As Stage, ByRef MyGWT As GroundWaterStageData, ByRef MyB As Boring, Dr_Side As Integer, Rs_Side As Integer, ByRef MyU As Integer, Windex As Integer, ByRef MySoils() As Soil, ByRef tempUserCode As General_SoilCode, ByRef DS As DesignSection, ByRef SoilCase1 As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef EchoString As String, ByRef TXT_UP As TextBox, ByRef UseCustomLineMode As Boolean, ByRef MySpaceS As String, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result, ByRef MyFRM As FormMainNew, ByRef OptAllow3D As Boolean, ByRef Winst As WallInstance, ByRef MyScratch As ScratchWriter, ByRef P3 As MOD_3D_Project.Project3D_Deep)

        '-----------------------------------------------------------------------------------------------------------------
        'This calculates the cantilevered portion of the wall, and also sets up the calculations
        'such that toe fixity may be achieved in the embedded portion of the wall.
        '-------------------------------------------------------------------------------------------------
        Dim ResistEcho As String = Nothing
        ' Both stay 0 when the search finds no fixity. ToeIndex = 0 then marks failure, and the
        ' moment clipping below starts from node 0.
        Dim FixStart, ToeIndex As Integer
        ' Set only when some node below the excavation beats the starting moment M(0); otherwise
        ' it stays 0 and the search bands collapse to zero width.
        Dim MaxMoment As Double
        Dim useTotalStress As Boolean = False
        Dim Nd As Integer = MyW.Nd()
        Dim ShearI(Nd) As Double
        Dim ShearJ(Nd) As Double
        Dim ActPres(Nd) As Double
        Dim ActPhi(Nd) As Double
        Dim QL(Nd) As Double 'line loading, if present.
        Dim JustCantileverPassive(Nd) As Double
        Dim Kai As Double
        Dim i, tempi, tempj As Integer
        Dim ShearResult, MomentResult, temp As Double
        Dim MomentArr(Nd) As Double
        Dim CantSlope(Nd) As Double
        Dim J_Dx(Nd) As Double
        Dim J_Dx0(Nd) As Double
        Dim temp1, temp2 As Double
        Dim UseNetWaterPressureMethodB As Boolean
        Dim buf As MyXML_Result
        Dim Max_Shear_1 As Integer
        Dim ExcShear, tempMb, tempVb, Mcls As Double

        ' J_Dx0 stays all zero and is passed as the second deflection array to
        ' Place_CantDeflections. JustCantileverPassive stays zero in every shear and force total
        ' here.
        For i = 0 To Nd
            J_Dx0(i) = 0
            JustCantileverPassive(i) = 0
        Next i

        ' Must run first: the moments, the shear at iExc and the spring values it leaves in MyW
        ' are all read below. If it fails, the method ends with no fixity search.
        Call Cantilever_FreeEarth(MyN, MyW, MYST, MyGWT, MyB, Dr_Side, Rs_Side, MyU, Windex, DS, tempUserCode, SoilCase1, UseStandardFactorB, StandardFactor, EchoString, MySpaceS, False, MyXML, Winst, P3)

        If MYST.HasFailed = True Then
            Exit Sub
        End If

        ' Water factors for the driving and resisting sides, used in the span pressure totals
        ' inside the search.
        temp1 = tempUserCode.S(SoilCase1).F_WaterDR
        temp2 = tempUserCode.S(SoilCase1).F_WaterRES

        tempi = MYST.SurfaceL.GetUpperBound(0)
        ' Takes the lower of the last left-surface point and the first right-surface point.
        ' Example: 12 and 5 give 5; with UseElPass and ELpass = 4 the result is 4. The value sets
        ' the elevation split in the line-load and total-pressure calls.
        Kai = System.Math.Min(MYST.SurfaceL(tempi).Y, MYST.SurfaceR(0).Y) 'This is kleft or kright, depending.

        If Winst.UseElPass Then
            Kai = System.Math.Min(Kai, Winst.ELpass)
        End If

        UseNetWaterPressureMethodB = UseNetWaterMethod(MYST, tempUserCode.S(0))
        ' Line loads are lumped onto nodes once and reused by every moment, force, shear and
        ' deflection call below.
        Call Place_LineLoadQ(MyN, QL, MyW, MYST, MyGWT, MyB, Kai, Dr_Side, Windex, DS, tempUserCode, SoilCase1, UseStandardFactorB, StandardFactor, EchoString, MySpaceS)

        'copies of the wall coordinates, left and right, for both excavation directions:
        Dim J_Li(MyW.Nd()) As Double
        Dim J_Lj(MyW.Nd()) As Double
        Dim IL_x(MyW.Nd()) As Double
        Dim IL_y(MyW.Nd()) As Double
        Dim IR_x(MyW.Nd()) As Double
        Dim IR_y(MyW.Nd()) As Double
        Dim J_Ri(MyW.Nd()) As Double
        Dim J_Rj(MyW.Nd()) As Double

        ' First snapshot, taken straight after the free-earth run. Dr_Side -1 stores it in the J_
        ' arrays and Dr_Side 1 in the IL_/IR_ arrays.
        Select Case Dr_Side
            Case -1
                For i = 0 To MyW.Nd()
                    J_Li(i) = MyW.SpLI(i).R(MyN)
                    J_Lj(i) = MyW.SpLJ(i).R(MyN)
                    J_Ri(i) = MyW.SpRI(i).R(MyN)
                    J_Rj(i) = MyW.SpRJ(i).R(MyN)
                Next i
            Case 1
                For i = 0 To MyW.Nd()
                    IL_x(i) = MyW.SpLI(i).R(MyN)
                    IL_y(i) = MyW.SpLJ(i).R(MyN)
                    IR_x(i) = MyW.SpRI(i).R(MyN)
                    IR_y(i) = MyW.SpRJ(i).R(MyN)
                Next i
        End Select

        ' Acting pressures are placed with the sign opposite to Dr_Side and resisting pressures
        ' with Dr_Side's sign. This rewrites the springs in MyW. The acting call's output goes
        ' into the throwaway buf; the resisting call writes into MyXML.
        buf = New MyXML_Result
        Select Case Dr_Side
            Case -1
                Call Place_ActingPressures1(MyN, MyW, MYST, MySTF, MyGWT, MyB, MyU, 1, MySoils, tempUserCode, DS, False, TXT_UP, UseCustomLineMode, buf, MyFRM, False, Windex, OptAllow3D, Winst, MyScratch, P3)
                Call Place_ResistingPressures1(Windex, MyN, MyW, MYST, MySTF, MyGWT, MyB, -1, MyU, MySoils, tempUserCode, DS, UseCustomLineMode, MySpaceS, ResistEcho, False, MyXML, TXT_UP, MyFRM, False, Winst, P3)
            Case 1
                Call Place_ActingPressures1(MyN, MyW, MYST, MySTF, MyGWT, MyB, MyU, -1, MySoils, tempUserCode, DS, False, TXT_UP, UseCustomLineMode, buf, MyFRM, False, Windex, OptAllow3D, Winst, MyScratch, P3)
                Call Place_ResistingPressures1(Windex, MyN, MyW, MYST, MySTF, MyGWT, MyB, 1, MyU, MySoils, tempUserCode, DS, UseCustomLineMode, MySpaceS, ResistEcho, False, MyXML, TXT_UP, MyFRM, False, Winst, P3)
        End Select

        'now keep the wall coordinates of the opposite direction:
        Select Case Dr_Side
            ' Second snapshot, into the other set of arrays. For Dr_Side -1, J_ holds the
            ' free-earth springs and IL_/IR_ the rewritten ones; for Dr_Side 1 it is the other way
            ' round.
            Case -1
                For i = 0 To MyW.Nd()
                    IL_x(i) = MyW.SpLI(i).R(MyN)
                    IL_y(i) = MyW.SpLJ(i).R(MyN)
                    IR_x(i) = MyW.SpRI(i).R(MyN)
                    IR_y(i) = MyW.SpRJ(i).R(MyN)
                Next i
            Case 1
                For i = 0 To MyW.Nd()
                    J_Li(i) = MyW.SpLI(i).R(MyN)
                    J_Lj(i) = MyW.SpLJ(i).R(MyN)
                    J_Ri(i) = MyW.SpRI(i).R(MyN)
                    J_Rj(i) = MyW.SpRJ(i).R(MyN)
                Next i
        End Select

        'Max_Shear_1 is the location with the maximum moment in the cantilevered part.
        Mcls = MyW.M(0, MyN)
        Max_Shear_1 = MyW.iExc(MyN)
        ExcShear = MyW.VI(MyW.iExc(MyN), MyN)
        Select Case Dr_Side
            Case -1
                For i = MyW.iExc(MyN) + 1 To MyW.Nd()
                    If Mcls < MyW.M(i, MyN) Then
                        Mcls = MyW.M(i, MyN)
                        MaxMoment = MyW.M(i, MyN)
                        Max_Shear_1 = i
                    End If
                Next i
            Case 1
                For i = MyW.iExc(MyN) + 1 To MyW.Nd()
                    If Mcls > MyW.M(i, MyN) Then
                        Mcls = MyW.M(i, MyN)
                        MaxMoment = MyW.M(i, MyN)
                        Max_Shear_1 = i
                    End If
                Next i
        End Select

        'restore the wall coordinates down to the point of maximum moment:
        Select Case Dr_Side
            ' Puts the free-earth springs back from the top down to the peak-moment node, undoing
            ' the reversed placement there.
            Case -1
                For i = 0 To Max_Shear_1
                    MyW.SpLI(i).R(MyN) = J_Li(i)
                    MyW.SpLJ(i).R(MyN) = J_Lj(i)
                    MyW.SpRI(i).R(MyN) = J_Ri(i)
                    MyW.SpRJ(i).R(MyN) = J_Rj(i)
                Next i
            Case 1
                For i = 0 To Max_Shear_1
                    MyW.SpLI(i).R(MyN) = IL_x(i)
                    MyW.SpLJ(i).R(MyN) = IL_y(i)
                    MyW.SpRI(i).R(MyN) = IR_x(i)
                    MyW.SpRJ(i).R(MyN) = IR_y(i)
                Next i
        End Select

        'searches the toe of the wall for the location where the toe of the wall is restrained
        For tempi = Max_Shear_1 To MyW.Nd() - 2
            Select Case Dr_Side
                Case -1
                    MyW.SpLI(tempi).R(MyN) = J_Li(tempi)
                    MyW.SpLJ(tempi).R(MyN) = J_Lj(tempi)
                    MyW.SpRI(tempi).R(MyN) = J_Ri(tempi)
                    MyW.SpRJ(tempi).R(MyN) = J_Rj(tempi)
                Case 1
                    MyW.SpLI(tempi).R(MyN) = IL_x(tempi)
                    MyW.SpLJ(tempi).R(MyN) = IL_y(tempi)
                    MyW.SpRI(tempi).R(MyN) = IR_x(tempi)
                    MyW.SpRJ(tempi).R(MyN) = IR_y(tempi)
            End Select

            'FULLY FIXED
            For tempj = tempi + 1 To MyW.Nd()
                'this Moves tempj location.
                Call Place_FixedCantR(MyN, Dr_Side, MyW, tempi, tempj, J_Li, J_Lj, IL_x, IL_y, IR_x, IR_y, J_Ri, J_Rj, Winst)

                ' Pressures are totalled only over the span from the peak-moment node to the trial
                ' toe tempj.
                Call Place_TotalPresI1toI2(MyN, MyW, Max_Shear_1, tempj, ActPres, ActPhi, MyW.iExc(MyN), Dr_Side, temp1, temp2, UseNetWaterPressureMethodB)

                ' tempMb is the moment of the span's loads from the peak node to tempj; tempVb is
                ' their net force. Both are compared against the cantilever peak values.
                tempMb = Mbot_about_i(Max_Shear_1, tempj, MyW, QL, ActPres, ActPhi, 0.0#, Dr_Side, Winst)
                tempVb = Total_F_i1toi2(MyN, MyW, Max_Shear_1, tempj, ActPres, ActPhi, QL, JustCantileverPassive)

                If Dr_Side = -1 Then
                    ' Example with MaxMoment = 100 and ExcShear = 50: tempMb must lie in [-105,
                    ' -90] and tempVb in (-45, 5]. The span must roughly cancel the peak moment
                    ' while leaving little net force.
                    If tempMb <= (-0.9) * MaxMoment And tempMb >= (-1.05) * MaxMoment Then
                        If tempVb <= (0.1) * ExcShear And tempVb > (-0.9) * ExcShear Then
                            ToeIndex = tempj
                            FixStart = tempi
                            GoTo Found_TOP
                        End If
                    End If
                ElseIf Dr_Side = 1 Then
                    ' Mirror bands for negative peaks. Example with MaxMoment = -100 and ExcShear
                    ' = -50: tempMb must lie in [90, 105] and tempVb in (-5, 45].
                    If tempMb >= (-0.9) * MaxMoment And tempMb <= (-1.05) * MaxMoment Then
                        If tempVb <= (-0.9) * ExcShear And tempVb > (0.1) * ExcShear Then
                            ToeIndex = tempj
                            FixStart = tempi
                            GoTo Found_TOP
                        End If
                    End If
                End If

            Next tempj
        Next tempi
        ' No pair matched, so the springs below the peak stay as the search left them and ToeIndex
        ' remains 0.
        GoTo CantileverFullFixity

Found_TOP:
        ' At the toe node, both J-springs take the same value from the reversed-direction
        ' snapshot.
        tempi = ToeIndex
        Select Case Dr_Side
            Case -1
                MyW.SpLJ(tempi).R(MyN) = IR_y(tempi)
                MyW.SpRJ(tempi).R(MyN) = IR_y(tempi)
            Case 1
                MyW.SpLJ(tempi).R(MyN) = J_Lj(tempi)
                MyW.SpRJ(tempi).R(MyN) = J_Lj(tempi)
        End Select

        ' Below the toe, left and right springs are both set from one side of the reversed
        ' snapshot: IR_ for Dr_Side -1, J_L for Dr_Side 1.
        For tempi = ToeIndex + 1 To MyW.Nd()
            Select Case Dr_Side
                Case -1
                    MyW.SpLI(tempi).R(MyN) = IR_x(tempi)
                    MyW.SpLJ(tempi).R(MyN) = IR_y(tempi)
                    MyW.SpRI(tempi).R(MyN) = IR_x(tempi)
                    MyW.SpRJ(tempi).R(MyN) = IR_y(tempi)
                Case 1
                    MyW.SpLI(tempi).R(MyN) = J_Li(tempi)
                    MyW.SpLJ(tempi).R(MyN) = J_Lj(tempi)
                    MyW.SpRI(tempi).R(MyN) = J_Li(tempi)
                    MyW.SpRJ(tempi).R(MyN) = J_Lj(tempi)
            End Select
        Next tempi

CantileverFullFixity:

        '*********************************************************************************************
        'NOW- PORTION OF CODE SIMILAR FOR ALL METHODS
        '*********************************************************************************************

        If MYST.UndrainedAnalysis = 3 Then
            useTotalStress = True
        End If

        ' Total-stress pressures are used only when UndrainedAnalysis is 3. Kai is the elevation
        ' split, and the water factors come from the same soil case as the search.
        Call Place_TotalPres(MyN, MyW, ActPres, ActPhi, Kai, Dr_Side, tempUserCode.S(SoilCase1).F_WaterDR, tempUserCode.S(SoilCase1).F_WaterRES, UseNetWaterPressureMethodB, useTotalStress)

        'fixes the water level for the cantilevered portion
        Call Pass_WL_ToWall(MyW, MyN, ActPres, ActPhi)
        ' Shears and moments are rebuilt over the whole wall with the final springs and pressures.
        ' MomentArr and the two shear arrays carry the results from here on.
        ShearResult = Place_Shear(MyN, MyW, ShearI, ShearJ, ActPres, ActPhi, QL, JustCantileverPassive, Winst)
        MomentResult = CDbl(Place_Moment(MyN, MyW, MomentArr, ShearI, ShearJ, ActPres, ActPhi, QL, Winst))

        ' From the fixity start downwards, moments of the wrong sign for this direction are
        ' zeroed, along with the matching stored moment and shears in MyW. Example for Dr_Side -1:
        ' a moment of -3 becomes 0, while +3 is kept.
        Select Case Dr_Side
            Case -1
                For i = FixStart To MyW.Nd()
                    If MomentArr(i) < 0 Then
                        MomentArr(i) = 0
                        MyW.M(i, MyN) = 0
                        MyW.VJ(i, MyN) = 0
                        MyW.VI(i, MyN) = 0
                    End If
                Next i
            Case 1
                For i = FixStart To MyW.Nd()
                    If MomentArr(i) > 0 Then
                        MomentArr(i) = 0
                        MyW.M(i, MyN) = 0
                        MyW.VJ(i, MyN) = 0
                        MyW.VI(i, MyN) = 0
                    End If
                Next i
        End Select

        ' Required embedment is measured from the excavation node to the toe. Example:
        ' EL(iExc)=10, EL(ToeIndex)=4 and EL(Nd)=0 give ReqToe = 6 and ToeFS = 10/6 ≈ 1.67. If the
        ' toe sits at or below the wall bottom, ToeFS is 0.
        If ToeIndex > 0 Then
            Call Set_Value(0.0#, ToeIndex, MyW.Nd(), MomentArr)

            MYST.HasFailed = False
            MYST.ReqToe = MyW.EL(MyW.iExc(MyN)) - MyW.EL(ToeIndex)

            If MYST.ReqToe < MyW.EL(MyW.iExc(MyN)) - MyW.EL(MyW.Nd()) Then
                MYST.HasFailed = False
                Try
                    MYST.ToeFS = (MyW.EL(MyW.iExc(MyN)) - MyW.EL(MyW.Nd())) / MYST.ReqToe
                Catch ex As Exception
                    MYST.ToeFS = 0
                End Try
            Else
                MYST.ToeFS = 0
            End If
        Else
            'no toe fixity.
            MYST.HasFailed = True
            ' -1 marks that no required toe length exists for this stage.
            MYST.ReqToe = -1
        End If

        'This just zeroes out the shears and pressures below the toe
        If ToeIndex > 0 Then
            Call Set_Value(0.0#, ToeIndex, MyW.Nd(), ShearJ)

            ' The top-end shear at the toe node is kept so the shear diagram closes there. Every
            ' other shear from the toe down is zeroed.
            temp = ShearI(ToeIndex)
            Call Set_Value(0.0#, ToeIndex, MyW.Nd(), ShearI)
            ShearI(ToeIndex) = temp

            ' Pressures below the toe are cleared only when at least two nodes lie below it; a toe
            ' at Nd-1 or Nd keeps its pressures.
            If ToeIndex + 1 < MyW.Nd() Then
                ActPhi(ToeIndex) = 0
                For i = ToeIndex + 1 To MyW.Nd()
                    ActPres(i) = 0
                    ActPhi(i) = 0
                Next i
            End If
        End If

        ' Stiffness is set from the final clipped moment array before slopes and deflections are
        ' computed.
        Call MOD_Walls.SetUpWallEI(MyW, MyN, MomentArr, MyU, DS, DS.GetWallSection(Windex, P3), DS.UseRT_Wall(Windex), Windex, P3)

        ' Slopes come first, and the deflection call receives them through CantSlope, so the order
        ' matters.
        Call Place_CantSlope(MyN, MyW, CantSlope, MomentArr, ShearI, ShearJ, ActPres, ActPhi, QL, DS.ProjectInfo, Winst)
        Call Place_CantDeflections(MyN, MyW, J_Dx, J_Dx0, CantSlope, MomentArr, ShearI, ShearJ, ActPres, ActPhi, QL, DS.ProjectInfo, Winst)

        'REDEFINE THE SHEARS AND MOMENTS!
        For i = 0 To MyW.Nd()
            ' Overwrites the free-earth results in MyW for stage MyN with the fixed-toe values,
            ' including the moments zeroed by clipping.
            MyW.M(i, MyN) = MomentArr(i)
            MyW.VI(i, MyN) = ShearI(i)
            MyW.VJ(i, MyN) = ShearJ(i)
            MyW.AN(i, MyN) = CantSlope(i)
            MyW.Dx(i, MyN) = J_Dx(i)
        Next i

    End Sub
    '*****************************************************************************************************************************************
    '*****************************************************************************************************************************************
    '*****************************************************************************************************************************************
    Public Sub Place_LineLoadQ(MyN As Integer, ByRef QL() As Double, ByRef MyW As WallResults, ByRef MYST As Stage, ByRef MyGWT As GroundWaterStageData, ByRef MyB As Boring, ElPass As Double, Dr_Side As Integer, Windex As Integer, ByRef DS As DesignSection, ByRef TempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef EchoString As String, ByRef MySpaceS As String)

        'ADDED LINE LOADS TO THE WALL MOVED HERE 09/24/2007
        '-------------------------------------------------------------------------------------------------

        Dim Nd As Integer = MyW.Nd()
        Dim tempi, numll, ILL As Integer
        Dim PxWall_ll, KELEV As Double
        Dim KaUsed As Double = 1.0
        'THERE AIN'T NO RIGHT LINE LOAD.
        Dim i As Integer
        ' QL is cleared first, so a stage with no line loads, or none on this wall, returns all
        ' zeros rather than stale values.
        For i = 0 To Nd
            QL(i) = 0
        Next i
        If DS.LineLoads.Count = 0 Then
            Exit Sub
        End If

        ' Any exception stops the remaining loads silently, and QL keeps whatever was added before
        ' it.
        Try
            numll = DS.LineLoads.Count - 1
            For ILL = 0 To numll
                ' The factor is reset for each load; it is replaced only for loads that are active
                ' in this stage and on a wall.
                KaUsed = 1.0

                If DS.LineLoads(ILL).IsActive(MyN) = True And DS.LineLoads(ILL).IsOnWall = True Then
                    KaUsed = LoadFactor_LineLoad(MyN, DS.LineLoads(ILL), ILL, DS, MYST, TempUserCode, SoilCase1, EchoString, Dr_Side, UseStandardFactorB, StandardFactor, MySpaceS)
                    ' The factor is computed for every active on-wall load, but only loads whose
                    ' WallIndex is Windex are placed here.
                    If DS.LineLoads(ILL).WallIndex = Windex Then
                        PxWall_ll = DS.LineLoads(ILL).Z(MyN) 'CPT Z-coordinate of applied horizontal component of the Line Load
                        For tempi = 1 To Nd
                            ' Finds the first segment whose upper node elevation is at or above
                            ' the load and whose lower one is at or below it. Example: EL(3)=10,
                            ' EL(4)=8 and Z=9.5 give a strip of 2 and a midpoint of 9, so the load
                            ' goes to node 3; Z=9 goes to node 4. Loads above EL(0) or below
                            ' EL(Nd) are not placed.
                            If PxWall_ll <= MyW.EL(tempi - 1) And PxWall_ll >= MyW.EL(tempi) Then
                                Dim strip = MyW.EL(tempi - 1) - MyW.EL(tempi)
                                If PxWall_ll > MyW.EL(tempi) + strip / 2 Then
                                    ' The node receiving the load picks the multiplier: MyW.S at
                                    ' or above ElPass, MyW.Sact below it. Loads on the same node
                                    ' add together.
                                    If MyW.EL(tempi - 1) >= ElPass Then
                                        KELEV = MyW.S
                                    Else
                                        KELEV = MyW.Sact
                                    End If
                                    QL(tempi - 1) = QL(tempi - 1) + (DS.LineLoads(ILL).Px(MyN)) * KELEV * KaUsed
                                    Exit For
                                Else
                                    If MyW.EL(tempi) >= ElPass Then
                                        KELEV = MyW.S
                                    Else
                                        KELEV = MyW.Sact
                                    End If
                                    QL(tempi) = QL(tempi) + DS.LineLoads(ILL).Px(MyN) * KELEV * KaUsed
                                    Exit For
                                End If
                            End If
                        Next tempi
                    End If
                End If
            Next ILL
        Catch ex As Exception
        End Try

    End Sub
    ''' <summary>
    ''' Routes the pressure totals either to the total-stress routine or to the base routine. Both
    ''' receive the same arrays and water factors, and either fills wi and wj.
    ''' </summary>
    Public Sub Place_TotalPres(MyN As Integer, ByRef MyW As WallResults, ByRef wi() As Double, ByRef wj() As Double, ELpass As Double, Dr_Side As Integer, WaterFDR As Double, WaterFRES As Double, UseNetWaterPressureMethodB As Boolean, ByRef OptUseTotalStress As Boolean)
        If OptUseTotalStress = True Then
            Call Place_TotalPres_TotalStress(MyN, MyW, wi, wj, ELpass, Dr_Side, WaterFDR, WaterFRES, UseNetWaterPressureMethodB) 'THIS IS ONLY USED IF YOU ARTIFICALLY ARE GETTING RID OF THE WATER PRESSURE BEHIND THE WALL.
        Else
            Call Place_TotalPres_Base(MyN, MyW, wi, wj, ELpass, Dr_Side, WaterFDR, WaterFRES, UseNetWaterPressureMethodB)
        End If
    End Sub
#End Region
End Module
