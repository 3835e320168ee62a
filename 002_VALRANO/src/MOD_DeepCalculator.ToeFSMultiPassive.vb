' Computes a passive toe safety factor for one wall segment at a construction stage, together with
' the embedment length needed for a factor of one and the driving and resisting forces behind it.
' Place_SidePres and Place_SidePresRES first fill the side pressure arrays. Those pressures are
' then integrated node by node with the trapezoid rule, from node iFXdrive down to the active wall
' bottom iPass, with the point loads QL added at each node. The sign of that net integral and the
' sign of FXdrive pick the formula that is used. Each branch appends a text trace to tempECHO and,
' when OptRecordXML is set, adds equation records to MyXML. A final scan then turns the cumulative
' force into ReqToe.
Imports System.Math
Imports VALRANO.MOD_WallTemplate
Imports VALRANO.MOD_SoilLayer

Partial Module MOD_DeepCalculator

#Region "Multiple-Prop Analysis"
    ''' <summary>
    ''' Returns the safety factor, while ReqToe, FXRdrive, FXRresist, tempECHO and MyXML are written
    ''' as outputs. QL holds one point load per node. TipResFX is added to the resistance in every
    ''' computed ratio except the negative FXdrive case of the positive-net block. FXdrive is passed
    ''' ByVal, so any change made to it here never reaches the caller.
    ''' </summary>
    Public Function FS_Toe_MULTI_PAS(ByVal MyN As Integer, ByRef MyW As WallResults, ByRef ST As Stage, ByVal DR_Side As Integer, ByVal i_SP As Integer, ByRef QL() As Double, ByVal Elpass1 As Double, ByVal FXdrive As Double, iFXdrive As Integer, ByRef ReqToe As Double, ByRef WaterFDR As Double, ByRef WaterFRES As Double, ByRef UseNetWaterMethodB As Boolean, ByRef FXRdrive As Double, ByRef FXRresist As Double, ByRef tempECHO As String, ByRef MySpaceS As String, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result, ByRef UseTotalStressB As Boolean, ByRef TipResFX As Double, ByRef MyWi As WallInstance, ByRef MyI As ProjectInformation) As Double


        Dim MyEL_PASS As Double = Elpass1
        Dim I As Integer


        ' Min keeps the smaller value, so a passive elevation set on the wall instance can only
        ' lower the one handed to the pressure routines. For example, Elpass1 = 5 and MyWi.ELpass
        ' = 3 gives 3.
        If MyWi.UseElPass = True Then MyEL_PASS = Min(MyEL_PASS, MyWi.ELpass)


        ' VB array bounds are upper indices, so each array holds nD + 1 nodes, numbered 0 to nD,
        ' and all start at zero. FX_PH(iFXdrive) therefore stays 0 and serves as the start of
        ' every integral.
        Dim nD As Integer = MyW.Nd
        Dim SIGMA_AH(nD) As Double, SIGMA_AV(nD) As Double         ' Unit = pressure
        Dim SIGMA_PH(nD) As Double, SIGMA_PV(nD) As Double         ' Unit = pressure
        Dim dFX_PH(nD) As Double, dFX_mPH(nD) As Double             ' Unit = pressure * L
        Dim FX_PH(nD) As Double                                    ' Unit = pressure * L^2

        Dim FX_PH_BELOW_TOE(nD) As Double

        Dim iPass As Integer
        Dim MyEL_DELTA_L, RATIO_L, FX_PH_L, FX_PH_H As Double
        Dim CosT As Double        'sec(t) is normalized by cos(t)
        ' iPass is the node at the active wall bottom of this stage. Every integral below ends
        ' there, and its value at iPass is what the safety factor uses.
        iPass = Find_iAtEL(MyW, ST.WallBottomActive)
        Dim FS_temp_toe As Double
        Dim FXdriveTop As Double
        Dim FX_PH_SumBelowiZero As Double


        If OptRecordXML = True Then MyXML.Add_SimpleText(" ")   'PART(5) SAFETY FACTOR CALCULATION for Base Passive Resistance Against Driving Force       

        ' CosT is the reciprocal of ReturnWallInclinedCosSine, the sec(t) factor named in the
        ' declaration note. Multiplying an elevation difference by it gives a length along the
        ' inclined wall.
        CosT = 1 / ReturnWallInclinedCosSine(MyWi)

        ' Both sides fill the same arrays. They differ only in the side flag passed to
        ' Place_SidePresRES (1 against -1) and in the sign flip of FXdrive.
        If DR_Side = -1 Then

            Place_SidePres(MyN, MyW, SIGMA_PH, SIGMA_AH, MyEL_PASS, DR_Side, DR_Side, WaterFDR, WaterFRES, UseNetWaterMethodB, UseTotalStressB)
            Place_SidePresRES(MyN, MyW, SIGMA_PV, SIGMA_AV, MyEL_PASS, 1, DR_Side, WaterFDR, WaterFRES, UseNetWaterMethodB, UseTotalStressB)

            For I = 0 To iPass
                dFX_mPH(I) = Max(QL(I), 0)  ' option QL
                dFX_PH(I) = Min(QL(I), 0)   ' Option QL
            Next

            For I = iFXdrive + 1 To iPass
                FX_PH(I) = FX_PH(I - 1) + ((SIGMA_AV(I) - SIGMA_AH(I) + SIGMA_PV(I - 1) - SIGMA_PH(I - 1)) * CosT * (MyW.EL(I - 1) - MyW.EL(I)) / 2#) + QL(I)
            Next
        Else
            ' With DR_Side = 1, a positive FXdrive in the tests below means the caller passed a
            ' negative one. The flipped value also feeds the threshold of the final ReqToe scan.
            FXdrive = -FXdrive
            Place_SidePres(MyN, MyW, SIGMA_PH, SIGMA_AH, MyEL_PASS, DR_Side, DR_Side, WaterFDR, WaterFRES, UseNetWaterMethodB, UseTotalStressB)
            Place_SidePresRES(MyN, MyW, SIGMA_PV, SIGMA_AV, MyEL_PASS, -1, DR_Side, WaterFDR, WaterFRES, UseNetWaterMethodB, UseTotalStressB)

            For I = 0 To iPass
                dFX_mPH(I) = Max(QL(I), 0)  ' option QL
                dFX_PH(I) = Min(QL(I), 0)   ' Option QL
            Next

            For I = iFXdrive + 1 To iPass
                FX_PH(I) = FX_PH(I - 1) + ((SIGMA_AV(I) - SIGMA_AH(I) + SIGMA_PV(I - 1) - SIGMA_PH(I - 1)) * CosT * (MyW.EL(I - 1) - MyW.EL(I)) / 2#) + QL(I)
            Next
        End If


        ' Any exception raised inside this block is caught and ignored. FS_temp_toe then keeps its
        ' last value, which is 0 if it was not yet set, and the ReqToe scan after the block still
        ' runs.
        Try

            ' Both outputs are reset, so a branch that does not set them reports 0.
            FXRdrive = 0
            FXRresist = 0

            ' The trace is built by appending to the caller's tempECHO, with each line prefixed by
            ' MySpaceS.
            tempECHO = tempECHO & MySpaceS & "* Safety factor calculations performed for a wall segment of length = " & MyW.S & " " & MyI.UnitL & vbCrLf
            If OptRecordXML = True Then MyXML.Add_SimpleEqual("Wall embedment safety factor calculations performed for wall spacing S", "wall", Math.Round(MyW.S, 3), MyI.UnitL)

            ' A positive net integral at the wall bottom means resisting pressures exceed driving
            ' ones below iFXdrive, so FX_PH(iPass) is used directly as the resistance. Otherwise
            ' the resisting and driving parts are integrated separately in the Else block.
            If FX_PH(iPass) > 0 Then
                'Net driving force from area below fx INCLUDES dFxdrive and dFxpassive. dFXdriveBottom is only the net dFX between the bottom of the block and the loacation where FXdrive started to act.

                If FXdrive > 0 And DR_Side = -1 Then

                    ' Example: FX_PH(iPass) = 120, TipResFX = 30 and FXdrive = 100 give (120 + 30)
                    ' / 100 = 1.5.
                    FS_temp_toe = (FX_PH(iPass) + TipResFX) / FXdrive
                    FXRdrive = FXdrive
                    ' FXRresist leaves out the tip resistance, which is reported on a line of its
                    ' own.
                    FXRresist = FX_PH(iPass)

                    tempECHO = tempECHO & MySpaceS & "* Safety factor calculated at active wall bottom Elevation " & Math.Round(MyW.EL(iPass), 3) & vbCrLf
                    tempECHO = tempECHO & MySpaceS & "* Fres(NET) = Resisting pressures - driving pressures from EL. " & Math.Round(MyW.EL(iFXdrive), 3) & vbCrLf
                    tempECHO = tempECHO & MySpaceS & "* FXdrive from EL. =" & Math.Round(FXdrive, 3) & " " & MyI.UnitF & " = " & Math.Round(FXdrive / MyW.S, 3) & MyI.UnitF & "/" & MyI.UnitL & vbCrLf

                    If TipResFX = 0 Then
                        tempECHO = tempECHO & MySpaceS & "* FS.passive = Fres(NET) / FxDrive = " & Math.Round(FXRresist, 3) & "/" & Math.Round(FXRdrive, 3) & " = " & Math.Round(FS_temp_toe, 3) & vbCrLf
                    Else
                        tempECHO = tempECHO & MySpaceS & "* Fres.tip = " & Math.Round(TipResFX, 3) & MyI.UnitF & " tip base resistance." & vbCrLf

                        tempECHO = tempECHO & MySpaceS & "* FS.passive = (Fres.tip + Fres(NET)) / FxDrive = " & Math.Round(FXRresist, 3) & "/" & Math.Round(FXRdrive, 3) & " = " & Math.Round(FS_temp_toe, 3) & vbCrLf

                    End If

                    ' Each XML record repeats an echo line. Every call is gated by OptRecordXML,
                    ' so a disabled report costs only the test.
                    If OptRecordXML = True Then MyXML.Add_SimpleEqual("Safety factor calculated at active wall bottom EL", "b", Math.Round(MyW.EL(iPass), 3), MyI.UnitL)
                    If OptRecordXML = True Then MyXML.Add_SimpleText("Forces calculated over wall spacing S= " & Math.Round(MyW.S, 3) & MyI.UnitL)
                    If OptRecordXML = True Then MyXML.Add_SimpleEqual("F", "xDrive", Math.Round(FXdrive, MyI.RoundF), MyI.UnitF & " (driving force below El. " & Math.Round(MyW.EL(iFXdrive), 3) & MyI.UnitL & ")")

                    If OptRecordXML = True Then MyXML.Add_TwoParameterSubtract("F", "res.NET", "F", "resist", "F", "dr", Math.Round(FXRresist, MyI.RoundF), MyI.UnitF & " (net resisting force below El. " & Math.Round(MyW.EL(iFXdrive), 3) & MyI.UnitL & ")")

                    If OptRecordXML = True Then MyXML.Add_TwoParameterFraction("F", "xDrive.s", "F", "xDrive", "S", "", Math.Round(FXdrive / MyW.S, MyI.RoundF), MyI.UnitF & " per " & MyI.UnitL)
                    If OptRecordXML = True Then MyXML.Add_TwoParameterFraction("F", "res.NET.s", "F", "res.NET", "S", "", Math.Round(FXRresist / MyW.S, MyI.RoundF), MyI.UnitF & " per " & MyI.UnitL)

                    If TipResFX = 0 Then
                        If OptRecordXML = True Then MyXML.Add_TwoParameterFraction("FS", "passive", "F", "res.NET", "F", "xDrive", Math.Round(FS_temp_toe, 3), " ")
                    Else

                        If OptRecordXML = True Then MyXML.Add_SimpleEqual("Tip resistance F", "res.tip", Math.Round(TipResFX, MyI.RoundF), MyI.UnitF)
                        If OptRecordXML = True Then MyXML.Add_TwoParameterAdd("F", "res", "F", "res.tip", "F", "res.NET", Math.Round(FX_PH(iPass) + TipResFX, MyI.RoundF), MyI.UnitF)
                        If OptRecordXML = True Then MyXML.Add_TwoParameterFraction("FS", "passive", "F", "res", "F", "xDrive", Math.Round(FS_temp_toe, 3), " ")

                    End If

                ElseIf FXdrive > 0 And DR_Side = 1 Then

                    ' Uses the same formula as the DR_Side = -1 case. Only the XML record of the
                    ' net resistance differs: here it is a plain value rather than a subtraction.
                    FS_temp_toe = (FX_PH(iPass) + TipResFX) / FXdrive
                    FXRdrive = FXdrive
                    FXRresist = FX_PH(iPass)
                    tempECHO = tempECHO & MySpaceS & "* Safety factor calculated at active wall bottom Elevation " & Math.Round(MyW.EL(iPass), 3) & vbCrLf
                    tempECHO = tempECHO & MySpaceS & "* Fres(NET) = Resisting pressures - driving pressures from EL. " & Math.Round(MyW.EL(iFXdrive), 3) & vbCrLf
                    tempECHO = tempECHO & MySpaceS & "* FXdrive from EL. =" & Math.Round(FXdrive, 3) & " " & MyI.UnitF & " = " & Math.Round(FXdrive / MyW.S, 3) & MyI.UnitF & "/" & MyI.UnitL & vbCrLf

                    If TipResFX = 0 Then
                        tempECHO = tempECHO & MySpaceS & "* FS.passive = Fres(NET) / FxDrive = " & Math.Round(FXRresist, 3) & "/" & Math.Round(FXRdrive, 3) & " = " & Math.Round(FS_temp_toe, 3) & vbCrLf
                    Else
                        tempECHO = tempECHO & MySpaceS & "* Fres.tip = " & Math.Round(TipResFX, 3) & MyI.UnitF & " tip base resistance." & vbCrLf
                        tempECHO = tempECHO & MySpaceS & "* FS.passive = (Fres.tip + Fres(NET)) / FxDrive = " & Math.Round(FXRresist, 3) & "/" & Math.Round(FXRdrive, 3) & " = " & Math.Round(FS_temp_toe, 3) & vbCrLf

                    End If
                    If OptRecordXML = True Then MyXML.Add_SimpleEqual("Safety factor calculated at active wall bottom EL", "b", Math.Round(MyW.EL(iPass), 3), MyI.UnitL)
                    If OptRecordXML = True Then MyXML.Add_SimpleText("Forces calculated over wall spacing S= " & Math.Round(MyW.S, 3) & MyI.UnitL)
                    If OptRecordXML = True Then MyXML.Add_SimpleEqual("F", "xDrive", Math.Round(FXdrive, MyI.RoundF), MyI.UnitF & " (driving force below El. " & Math.Round(MyW.EL(iFXdrive), 3) & MyI.UnitL & ")")

                    If OptRecordXML = True Then MyXML.Add_SimpleEqual("F", "res.NET", Math.Round(FXRresist, MyI.RoundF), MyI.UnitF & " (net resisting force below El. " & Math.Round(MyW.EL(iFXdrive), 3) & MyI.UnitL & ")")

                    If OptRecordXML = True Then MyXML.Add_TwoParameterFraction("F", "xDrive.s", "F", "xDrive", "S", "", Math.Round(FXdrive / MyW.S, MyI.RoundF), MyI.UnitF & " per " & MyI.UnitL)
                    If OptRecordXML = True Then MyXML.Add_TwoParameterFraction("F", "res.NET.s", "F", "res.NET", "S", "", Math.Round(FXRresist / MyW.S, MyI.RoundF), MyI.UnitF & " per " & MyI.UnitL)

                    If TipResFX = 0 Then
                        If OptRecordXML = True Then MyXML.Add_TwoParameterFraction("FS", "passive", "F", "res.NET", "F", "xDrive", Math.Round(FS_temp_toe, 3), " ")
                    Else
                        If OptRecordXML = True Then MyXML.Add_SimpleEqual("Tip resistance F", "res.tip", Math.Round(TipResFX, MyI.RoundF), MyI.UnitF)
                        If OptRecordXML = True Then MyXML.Add_TwoParameterAdd("F", "res", "F", "res.tip", "F", "res.NET", Math.Round(FX_PH(iPass) + TipResFX, MyI.RoundF), MyI.UnitF)
                        If OptRecordXML = True Then MyXML.Add_TwoParameterFraction("FS", "passive", "F", "res", "F", "xDrive", Math.Round(FS_temp_toe, 3), " ")
                    End If

                ElseIf FXdrive = 0 And FX_PH(iPass) <> 0 Then
                    ' 1000 is a sentinel large enough never to control the result. FXRdrive stays
                    ' 0.
                    FS_temp_toe = 1000.0!
                    FXRresist = FX_PH(iPass)

                    tempECHO = tempECHO & MySpaceS & "* Safety factor cannot be calculated because driving force is zero or wall is not active. Wall active bottom at Elevation " & Math.Round(MyW.EL(iPass), 3) & vbCrLf
                    tempECHO = tempECHO & MySpaceS & "* Set safety factor to 1000 so that the FS does not become critical." & vbCrLf

                    If OptRecordXML = True Then MyXML.Add_SimpleText("Safety factor cannot be calculated because driving force is zero or wall is not active.")
                    If OptRecordXML = True Then MyXML.Add_SimpleEqual("Set FS", "passive", "1000", " so that calculations are not critical.")


                ElseIf FXdrive < 0 Then

                    ' The net integral is discarded and rebuilt for nodes 0 to iPass, so that
                    ' resistance and driving can be compared node by node.
                    For I = 0 To iPass
                        FX_PH(I) = 0
                    Next
                    FX_PH_SumBelowiZero = 0
                    For I = iFXdrive + 1 To iPass
                        ' FX_PH now collects only the PV and AV arrays. The running sum on the
                        ' next line collects the PH and AH arrays plus QL. Both use the same
                        ' trapezoid weighting as before.
                        FX_PH(I) = FX_PH(I - 1) + ((SIGMA_AV(I) + SIGMA_PV(I - 1)) * CosT * (MyW.EL(I - 1) - MyW.EL(I)) / 2#)
                        FX_PH_SumBelowiZero = FX_PH_SumBelowiZero + ((SIGMA_AH(I) + SIGMA_PH(I - 1)) * CosT * (MyW.EL(I - 1) - MyW.EL(I))) / 2 + QL(I)
                        ' Storing the running driving sum at each node lets the scan below compare
                        ' resistance and driving at every depth.
                        FX_PH_BELOW_TOE(I) = FX_PH_SumBelowiZero
                    Next
                    ' Without a positive driving sum there is nothing to divide by, so the 1000
                    ' sentinel is used instead.
                    If FX_PH_SumBelowiZero > 0 Then
                        FS_temp_toe = FX_PH(iPass) / FX_PH_SumBelowiZero
                        FXRdrive = FX_PH_SumBelowiZero

                    Else
                        FS_temp_toe = 1000
                    End If
                    FXRresist = FX_PH(iPass)

                    If OptRecordXML = True Then MyXML.Add_SimpleText("Forces calculated over wall spacing S= " & Math.Round(MyW.S, 3) & MyI.UnitL)
                    If OptRecordXML = True Then MyXML.Add_SimpleEqual("F", "xdrive", Math.Round(FXdrive, MyI.RoundF), MyI.UnitF & " is negative.")
                    If OptRecordXML = True Then MyXML.Add_SimpleText("Integrate driving forces from El. " & Math.Round(MyW.EL(iFXdrive), 3) & MyI.UnitL & " to " & Math.Round(MyW.EL(iPass), 3) & MyI.UnitL)
                    ' The sentinel value decides the XML form: the ratio records when a factor was
                    ' computed, the fixed note otherwise.
                    If FS_temp_toe <> 1000 Then
                        If OptRecordXML = True Then MyXML.Add_SimpleEqual("F", "xDrive2", Math.Round(FXRdrive, MyI.RoundF), MyI.UnitF)
                        If OptRecordXML = True Then MyXML.Add_SimpleEqual("F", "res.Base", Math.Round(FXRresist, MyI.RoundF), MyI.UnitF & " (resisting force to wall base)")
                        If OptRecordXML = True Then MyXML.Add_TwoParameterFraction("FS", "passive", "F", "res.Base", "F", "xDrive2", Math.Round(FS_temp_toe, 3), " ")
                    Else
                        If OptRecordXML = True Then MyXML.Add_SimpleEqual("Set FS", "passive", "1000", " because driving forces are zero or negative.")
                    End If

                    ' The first node below the excavation node iExc(MyN) where cumulative
                    ' resistance reaches the cumulative driving sum gives the embedment, measured
                    ' along the wall, for a factor of one. The jump skips the final scan, so this
                    ' value is kept.
                    For I = MyW.iExc(MyN) + 1 To iPass
                        If FX_PH(I) >= FX_PH_BELOW_TOE(I) Then
                            ReqToe = CosT * (MyW.EL(MyW.iExc(MyN)) - MyW.EL(I))
                            If OptRecordXML = True Then MyXML.Add_SimpleEqual("L", "pass.FS=1.0", Math.Round(ReqToe, 3), MyI.UnitL & " (required wall embedment to safety factor one)")
                            GoTo myEndPASSIVEFS3
                        End If
                    Next

                    ' -1 marks that no such node exists. Control still continues past the Try
                    ' block, and the final scan may replace this value when FS_temp_toe is
                    ' positive.
                    ReqToe = -1
                Else
                    ' Reached only when FXdrive fails all three comparisons above.
                    FS_temp_toe = 1000.0!

                End If


            Else
                'if the wall is originally stable FX_PH won't increase with the wall installation however it decreases with increasing wall L
                ReDim FX_PH(iPass)
                ' Without Preserve, both ReDims clear the arrays and shrink them to nodes 0 to
                ' iPass. This discards the net integral, so each sum restarts at 0 at node
                ' iFXdrive.
                ReDim FX_PH_BELOW_TOE(iPass)

                For I = iFXdrive + 1 To iPass

                    'if the net resultant force exerted by the pressures is resisting (negative)
                    FX_PH(I) = FX_PH(I - 1) + ((SIGMA_AV(I) + SIGMA_PV(I - 1)) * CosT * (MyW.EL(I - 1) - MyW.EL(I)) / 2)                          ' Unit = force per unit length
                    ' The driving part, including QL, is accumulated here, separately from the
                    ' resisting part that the line above adds to FX_PH.
                    FX_PH_BELOW_TOE(I) = FX_PH_BELOW_TOE(I - 1) + (((SIGMA_AH(I) + SIGMA_PH(I - 1)) * CosT * (MyW.EL(I - 1) - MyW.EL(I))) / 2) + QL(I)      ' Unit = force per unit length


                Next


                'If the wall is inherently stable and driving force is forced to act (FXdrive > 0) then the wall will increase the FS against KEM
                If FXdrive > 0 And DR_Side = -1 Then
                    ' The integrated driving pressures are added to FXdrive. Example: FX_PH(iPass)
                    ' = 200, TipResFX = 0, FXdrive = 50 and FX_PH_BELOW_TOE(iPass) = 100 give 200
                    ' / 150 = 1.333.
                    FS_temp_toe = (FX_PH(iPass) + TipResFX) / (FXdrive + FX_PH_BELOW_TOE(iPass))
                    ' FXdriveTop feeds the threshold of the final ReqToe scan. Here that
                    ' threshold, FXdrive + FXdriveTop, equals 2 * FXdrive.
                    FXdriveTop = FXdrive
                    FXRdrive = FXdrive + FX_PH_BELOW_TOE(iPass)
                    FXRresist = FX_PH(iPass)
                    tempECHO = tempECHO & MySpaceS & "* Safety factor calculated at active wall bottom Elevation " & Math.Round(MyW.EL(iPass), 3) & vbCrLf
                    tempECHO = tempECHO & MySpaceS & "* Fres (Resisting pressures from EL. " & Math.Round(MyW.EL(iFXdrive), 3) & ") = " & Math.Round(FX_PH(iPass), 3) & vbCrLf
                    tempECHO = tempECHO & MySpaceS & "*                                Driving force at Top elevation FxDrive1 = " & Math.Round(FXdrive, 3) & vbCrLf
                    tempECHO = tempECHO & MySpaceS & "*      Additional driving force at from top to bottom elevation FxDrive2 = " & Math.Round((FX_PH_BELOW_TOE(iPass)), 3) & vbCrLf
                    If TipResFX = 0 Then
                        tempECHO = tempECHO & MySpaceS & "* FS.passive = Fres / (FxDrive1 + FxDrive2) = " & Math.Round(FXRresist, 3) & "/(" & Math.Round(FXdrive, 3) & " + " & Math.Round(FX_PH_BELOW_TOE(iPass), 3) & ") = " & Math.Round(FS_temp_toe, 3) & vbCrLf
                    Else
                        tempECHO = tempECHO & MySpaceS & "* FS.passive = (Fres + Fres.tip) / (FxDrive1 + FxDrive2) = " & Math.Round(FXRresist, 3) & "/(" & Math.Round(FXdrive, 3) & " + " & Math.Round(FX_PH_BELOW_TOE(iPass), 3) & ") = " & Math.Round(FS_temp_toe, 3) & vbCrLf
                    End If

                    If OptRecordXML = True Then MyXML.Add_SimpleEqual("Safety factor calculated at active wall bottom EL", "b", Math.Round(MyW.EL(iPass), 3), MyI.UnitL)
                    If OptRecordXML = True Then MyXML.Add_SimpleText("Forces calculated over wall spacing S= " & Math.Round(MyW.S, 3) & MyI.UnitL)
                    If OptRecordXML = True Then MyXML.Add_SimpleEqual("F", "xDrive1", Math.Round(FXdrive, MyI.RoundF), MyI.UnitF & " (driving force at top elevation)")
                    If OptRecordXML = True Then MyXML.Add_SimpleEqual("F", "xDrive2", Math.Round(FX_PH_BELOW_TOE(iPass), MyI.RoundF), MyI.UnitF & " (additional driving force from top to bottom elevation)")
                    If OptRecordXML = True Then MyXML.Add_SimpleEqual("F", "res", Math.Round(FX_PH(iPass), MyI.RoundF), MyI.UnitF & " (net resisting force below El. " & Math.Round(MyW.EL(iFXdrive), 3) & MyI.UnitL & ")")

                    If TipResFX = 0 Then
                        If OptRecordXML = True Then MyXML.Add_FractionOneByTwo("FS", "passive", "F", "res.NET", "", "F", "xDrive1", "", "F", "xDrive2", "", Math.Round(FS_temp_toe, 3), " ")
                    Else
                        If OptRecordXML = True Then MyXML.Add_SimpleEqual("Tip resistance F", "res.tip", Math.Round(TipResFX, MyI.RoundF), MyI.UnitF)
                        If OptRecordXML = True Then MyXML.Add_TwoParameterAdd("F", "resT", "F", "res.tip", "F", "res", Math.Round(FX_PH(iPass) + TipResFX, MyI.RoundF), MyI.UnitF)
                        If OptRecordXML = True Then MyXML.Add_FractionOneByTwo("FS", "passive", "F", "res.T", "", "F", "xDrive1", "", "F", "xDrive2", "", Math.Round(FS_temp_toe, 3), " ")
                    End If
                ElseIf FXdrive > 0 And DR_Side = 1 Then
                    ' Identical to the DR_Side = -1 branch, including the XML records. Here
                    ' FXdrive is the sign-flipped input.
                    FS_temp_toe = (FX_PH(iPass) + TipResFX) / (FXdrive + FX_PH_BELOW_TOE(iPass))
                    FXdriveTop = FXdrive
                    FXRdrive = FXdrive + FX_PH_BELOW_TOE(iPass)
                    FXRresist = FX_PH(iPass)
                    tempECHO = tempECHO & MySpaceS & "* Safety factor calculated at active wall bottom Elevation " & Math.Round(MyW.EL(iPass), 3) & vbCrLf
                    tempECHO = tempECHO & MySpaceS & "* Fres (Resisting pressures from EL. " & Math.Round(MyW.EL(iFXdrive), 3) & ") = " & Math.Round(FX_PH(iPass), 3) & vbCrLf
                    tempECHO = tempECHO & MySpaceS & "*                                Driving force at Top elevation FxDrive1 = " & Math.Round(FXdrive, 3) & vbCrLf
                    tempECHO = tempECHO & MySpaceS & "*      Additional driving force at from top to bottom elevation FxDrive2 = " & Math.Round((FX_PH_BELOW_TOE(iPass)), 3) & vbCrLf
                    If TipResFX = 0 Then
                        tempECHO = tempECHO & MySpaceS & "* FS.passive = Fres / (FxDrive1 + FxDrive2) = " & Math.Round(FXRresist, 3) & "/(" & Math.Round(FXdrive, 3) & " + " & Math.Round(FX_PH_BELOW_TOE(iPass), 3) & ") = " & Math.Round(FS_temp_toe, 3) & vbCrLf
                    Else
                        tempECHO = tempECHO & MySpaceS & "* FS.passive = (Fres + Fres.tip) / (FxDrive1 + FxDrive2) = " & Math.Round(FXRresist, 3) & "/(" & Math.Round(FXdrive, 3) & " + " & Math.Round(FX_PH_BELOW_TOE(iPass), 3) & ") = " & Math.Round(FS_temp_toe, 3) & vbCrLf
                    End If

                    If OptRecordXML = True Then MyXML.Add_SimpleEqual("Safety factor calculated at active wall bottom EL", "b", Math.Round(MyW.EL(iPass), 3), MyI.UnitL)
                    If OptRecordXML = True Then MyXML.Add_SimpleText("Forces calculated over wall spacing S= " & Math.Round(MyW.S, 3) & MyI.UnitL)
                    If OptRecordXML = True Then MyXML.Add_SimpleEqual("F", "xDrive1", Math.Round(FXdrive, MyI.RoundF), MyI.UnitF & " (driving force at top elevation)")
                    If OptRecordXML = True Then MyXML.Add_SimpleEqual("F", "xDrive2", Math.Round(FX_PH_BELOW_TOE(iPass), MyI.RoundF), MyI.UnitF & " (additional driving force from top to bottom elevation)")
                    If OptRecordXML = True Then MyXML.Add_SimpleEqual("F", "res", Math.Round(FX_PH(iPass), MyI.RoundF), MyI.UnitF & " (net resisting force below El. " & Math.Round(MyW.EL(iFXdrive), 3) & MyI.UnitL & ")")


                    If TipResFX = 0 Then
                        If OptRecordXML = True Then MyXML.Add_FractionOneByTwo("FS", "passive", "F", "res.NET", "", "F", "xDrive1", "", "F", "xDrive2", "", Math.Round(FS_temp_toe, 3), " ")
                    Else
                        If OptRecordXML = True Then MyXML.Add_SimpleEqual("Tip resistance F", "res.tip", Math.Round(TipResFX, MyI.RoundF), MyI.UnitF)
                        If OptRecordXML = True Then MyXML.Add_TwoParameterAdd("F", "resT", "F", "res.tip", "F", "res", Math.Round(FX_PH(iPass) + TipResFX, MyI.RoundF), MyI.UnitF)
                        If OptRecordXML = True Then MyXML.Add_FractionOneByTwo("FS", "passive", "F", "res.T", "", "F", "xDrive1", "", "F", "xDrive2", "", Math.Round(FS_temp_toe, 3), " ")
                    End If
                ElseIf FXdrive = 0 And FX_PH(iPass) <> 0 Then
                    ' Same sentinel as in the positive-net block. FXRdrive stays 0.
                    FS_temp_toe = 1000.0!
                    FXRresist = FX_PH(iPass)
                    tempECHO = tempECHO & MySpaceS & "* Safety factor cannot be calculated because driving force is zero or wall is not active. Wall active bottom at Elevation " & Math.Round(MyW.EL(iPass), 3) & vbCrLf
                    tempECHO = tempECHO & MySpaceS & "* Set safety factor to 1000 so that the FS does not become critical." & vbCrLf

                    If OptRecordXML = True Then MyXML.Add_SimpleText("Safety factor cannot be calculated because driving force is zero or wall is not active.")
                    If OptRecordXML = True Then MyXML.Add_SimpleEqual("Set FS", "passive", "1000", " so that calculations are not critical.")

                ElseIf FXdrive < 0 Then
                    ' A negative FXdrive acts as extra resistance, so its magnitude moves to the
                    ' numerator. Example: FX_PH(iPass) = 80, FXdrive = -20, TipResFX = 0 and
                    ' FX_PH_BELOW_TOE(iPass) = 50 give (80 + 20) / 50 = 2.
                    FS_temp_toe = (FX_PH(iPass) + Abs(FXdrive) + TipResFX) / FX_PH_BELOW_TOE(iPass)
                    ' With FXdriveTop = -FXdrive, the final scan's threshold FXdrive + FXdriveTop
                    ' is 0. The scan then takes the first node from iExc(MyN) whose FX_PH is not
                    ' negative, and it skips interpolation.
                    FXdriveTop = -FXdrive
                    FXRdrive = FX_PH_BELOW_TOE(iPass)
                    ' FXRresist includes |FXdrive| but not the tip resistance.
                    FXRresist = FX_PH(iPass) + Abs(FXdrive)
                    tempECHO = tempECHO & MySpaceS & "* Safety factor calculated at active wall bottom Elevation " & Math.Round(MyW.EL(iPass), 3) & vbCrLf
                    tempECHO = tempECHO & MySpaceS & "* Fres (Resisting pressures from EL. " & Math.Round(MyW.EL(iFXdrive), 3) & ") = " & Math.Round(FX_PH(iPass), 3) & vbCrLf
                    tempECHO = tempECHO & MySpaceS & "*                    Driving force at Top elevation is negative FxDrive1 = " & Math.Round(FXdrive, 3) & vbCrLf
                    tempECHO = tempECHO & MySpaceS & "*      Additional driving force at from top to bottom elevation FxDrive2 = " & Math.Round(FX_PH_BELOW_TOE(iPass), 3) & vbCrLf
                    tempECHO = tempECHO & MySpaceS & "* FS.passive = (Fres + |FxDrive1| + Fres.Tip) / FxDrive2 = (" & Math.Round(FXRresist, 3) & " + " & Math.Round(FXdrive, 3) & ")/ " & Math.Round(FX_PH_BELOW_TOE(iPass), 3) & " = " & Math.Round(FS_temp_toe, 3) & vbCrLf

                    If OptRecordXML = True Then MyXML.Add_SimpleEqual("Safety factor calculated at active wall bottom EL", "b", Math.Round(MyW.EL(iPass), 3), MyI.UnitL)
                    If OptRecordXML = True Then MyXML.Add_SimpleText("Forces calculated over wall spacing S= " & Math.Round(MyW.S, 3) & MyI.UnitL)
                    If OptRecordXML = True Then MyXML.Add_SimpleEqual("F", "xDrive1", Math.Round(FXdrive, MyI.RoundF), MyI.UnitF & " (driving force at top elevation)")
                    If OptRecordXML = True Then MyXML.Add_SimpleEqual("F", "xDrive2", Math.Round(FX_PH_BELOW_TOE(iPass), MyI.RoundF), MyI.UnitF & " (additional driving force from top to bottom elevation)")
                    If OptRecordXML = True Then MyXML.Add_SimpleEqual("F", "res.NET", Math.Round(FX_PH(iPass), MyI.RoundF), MyI.UnitF & " (net resisting force below El. " & Math.Round(MyW.EL(iFXdrive), 3) & MyI.UnitL & ")")

                    If TipResFX = 0 Then
                        If OptRecordXML = True Then MyXML.Add_FractionTwoByOne("FS", "passive", "F", "res.NET", "", "|FxDrive1|", "", "", "F", "xDrive2", "", Math.Round(FS_temp_toe, 3), " ")
                    Else
                        If OptRecordXML = True Then MyXML.Add_SimpleEqual("Tip resistance F", "res.tip", Math.Round(TipResFX, MyI.RoundF), MyI.UnitF)
                        If OptRecordXML = True Then MyXML.Add_TwoParameterAdd("F", "resT", "F", "res.tip", "F", "res.NET", Math.Round(FX_PH(iPass) + TipResFX, MyI.RoundF), MyI.UnitF)
                        If OptRecordXML = True Then MyXML.Add_FractionTwoByOne("FS", "passive", "F", "resT", "", "|FxDrive1|", "", "", "F", "xDrive2", "", Math.Round(FS_temp_toe, 3), " ")
                    End If

                End If
            End If


        Catch exFSTO As Exception

        End Try

        ' A factor of 0 is left when no branch assigned one, for example FXdrive = 0 with
        ' FX_PH(iPass) = 0 in the Else block. In that case the scan is skipped and ReqToe stays as
        ' the caller passed it. The 1000 sentinel does run the scan.
        If FS_temp_toe > 0 Then
            ' Unlike the earlier scan, this one starts at iExc(MyN) itself, so an embedment of 0
            ' is possible.
            For I = MyW.iExc(MyN) To iPass
                ' The threshold is FXdrive alone wherever FXdriveTop was never set, since it
                ' starts at 0; this covers the whole positive-net block.
                If FX_PH(I) >= FXdrive + FXdriveTop Then
                    ReqToe = CosT * (MyW.EL(MyW.iExc(MyN)) - MyW.EL(I))

                    ' A zero threshold would divide by zero in the ratios, so interpolation is
                    ' skipped and ReqToe stays the inclined length.
                    If Math.Abs(FXdrive + FXdriveTop) > 0 Then
                        ' When iExc(MyN) is 0 and node 0 already meets the threshold, there is no
                        ' node above to interpolate from. ReqToe then stays the plain inclined
                        ' length, 0.
                        If I > 0 Then
                            ' This is the embedment at the node above, paired with the ratio of
                            ' FX_PH to the threshold at both nodes. Find_VALinBetweenX receives
                            ' the target ratio 1 together with the (ratio, length) pairs at I-1
                            ' and I, and its result replaces ReqToe. Example: threshold 100, FX_PH
                            ' values 80 and 120, and lengths 4 and 5 give ratios 0.8 and 1.2,
                            ' which bracket the target.
                            MyEL_DELTA_L = (MyW.EL(MyW.iExc(MyN)) - MyW.EL(I - 1)) * CosT
                            FX_PH_L = Abs(FX_PH(I - 1) / (FXdrive + FXdriveTop))
                            FX_PH_H = Abs(FX_PH(I) / (FXdrive + FXdriveTop))
                            RATIO_L = 1.0
                            MyEL_DELTA_L = Find_VALinBetweenX(RATIO_L, FX_PH_L, MyEL_DELTA_L, FX_PH_H, ReqToe)
                            ReqToe = MyEL_DELTA_L
                        End If
                    End If

                    ' Recorded before the jump, so only the first qualifying node is reported.
                    If OptRecordXML = True Then MyXML.Add_SimpleEqual("L", "pass.FS=1.0", Math.Round(ReqToe, 3), MyI.UnitL & " (required wall embedment to safety factor one)")

                    GoTo myEndPASSIVEFS3
                End If
            Next
            ReqToe = -1 ' to eliminate the effect this may have on grit
        End If
' Both scans jump here on their first hit, so at most one embedment is recorded per call.
myEndPASSIVEFS3:
        ' Returns only the factor. The forces, ReqToe and the trace reach the caller through the
        ' ByRef parameters.
        Return FS_temp_toe
    End Function

#End Region

End Module
