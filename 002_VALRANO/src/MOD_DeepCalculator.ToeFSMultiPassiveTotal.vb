' Computes a passive toe-embedment safety factor for a wall at one stage, using one of two methods
' that share the same force build-up. Each function uses DR_Side to pick the driving and resisting
' sides and fills pressure arrays through Place_SidePres and Place_SidePresRES. It then integrates
' those pressures by trapezoids down the wall nodes, starting below iFXdrive and ending at the
' node of ST.WallBottomActive, and adds the nodal loads QL split by sign. The factor is the
' resisting total plus TipResFX divided by the driving total. Results reach the caller through
' ByRef arguments (FXRdrive, FXRresist, ReqToe, tempECHO) and, when OptRecordXML is set, through
' MyXML.
Imports GeometryLibNet
Imports DeepEx

Imports VALRANO.MODconstants
Imports VALRANO.MOD_AuxiliaryGroup_Constants
Imports VALRANO.MOD_LoadFactors
Imports VALRANO.MOD_LoadCaseObjects

Imports VALRANO.MOD_SideObjects
Imports VALRANO.MOD_WallTemplate
Imports VALRANO.MOD_ExcavationMethod
Imports VALRANO.MODprojectInfo
Imports VALRANO.MODdesignECHO
Imports VALRANO.MODsoilUnitClass
Imports VALRANO.MOD_StageClass
Imports VALRANO.MOD_WallClass
Imports VALRANO.MOD_ExcavationClass
Imports VALRANO.MOD_ConstructionClass
Imports VALRANO.MOD_AnchorPropertiesManager
Imports VALRANO.MOD_XmlResults
Imports VALRANO.MOD_Plot
Imports VALRANO.MOD_Walls
Imports Microsoft.Extensions.Logging
Imports Networker

Partial Module MOD_DeepCalculator
    ''' <summary>
    ''' Total method: the required embedment is the depth where the running resisting force first
    ''' reaches the full driving force at the active bottom. Returns 0.0 by default, the ratio when
    ''' the driving force is nonzero, and 1000 otherwise.
    ''' </summary>
    Public Function FS_Toe_MULTI_PAS_TOTAL(ByVal MyN As Integer, ByRef MyW As WallResults, ByRef ST As Stage, ByVal DR_Side As Integer, ByVal i_SP As Integer, ByRef QL() As Double, ByVal Elpass1 As Double, ByVal iFXdrive As Integer,
ByRef ReqToe As Double, ByRef WaterFDR As Double,
ByRef WaterFRES As Double, ByRef UseNetWaterMethodB As Boolean, ByRef FXRdrive As Double, ByRef FXRresist As Double, ByRef tempECHO As String, ByRef MySpaceS As String, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result, ByRef UseTotalStressB As Boolean, ByRef TipResFX As Double, ByRef MyWi As WallInstance, ByRef MyI As ProjectInformation) As Double
        ' The pass elevation used for both sides is the lower of the argument and the wall
        ' instance limit, but only when UseElPass is set.
        Dim ELpass As Double = Elpass1
        If MyWi.UseElPass = True Then
            ELpass = Math.Min(ELpass, MyWi.ELpass)
        End If
        Dim i, k As Integer
        ' cdist first holds the node count so that the arrays run over indices 0..Nd (VB bounds
        ' are inclusive). It is then reused as the index of the active wall bottom, which becomes
        ' the last node integrated.
        Dim cdist As Integer = MyW.Nd()
        Dim FRES(cdist), ARES(cdist), FDRIVE(cdist), ADRIVE(cdist) As Double
        Dim FDRIVE2(cdist), ARES2(cdist), FRES2(cdist), ADRIVE2(cdist) As Double
        Dim FS_DR, iAtel As Integer
        cdist = MOD_Walls.Find_iAtEL(MyW, ST.WallBottomActive)
        tempECHO = tempECHO & vbCrLf & MySpaceS & "* Wall embedment factor for passive resistance for stage " & CStr(MyN) & vbCrLf
        ' Elevation steps are multiplied by this factor to turn them into lengths along the wall.
        ' For example, if ReturnWallInclinedCosSine returns 0.8, a 2.0 drop in elevation counts as
        ' 2.5.
        Dim InclinedWallSine As Double = 1 / ReturnWallInclinedCosSine(MyWi)

        ' Every XML call is gated on OptRecordXML, so the calculation itself never depends on
        ' whether results are recorded.
        If OptRecordXML = True Then MyXML.Add_SimpleText(" ")
        If OptRecordXML = True Then MyXML.Add_SimpleText("Wall embedment safety factor for passive resistance for stage: " & ST.Name)
        If OptRecordXML = True Then MyXML.Add_SimpleEqual("Calculations performed for wall spacing S", "wall", CStr(Math.Round(MyW.S, 3)), MyI.UnitL)
        ' The branches differ in the resisting side passed to Place_SidePresRES, which is always
        ' the side opposite DR_Side, and in the direction of QL that drives.
        If DR_Side = -1 Then
            ' Place_SidePres gets DR_Side as both the side and the driving reference, and fills
            ' the driving pressures at each node into ADRIVE and ADRIVE2.
            Call Place_SidePres(MyN, MyW, ADRIVE, ADRIVE2, ELpass, DR_Side, DR_Side, WaterFDR, WaterFRES, UseNetWaterMethodB, UseTotalStressB)
            Call Place_SidePresRES(MyN, MyW, ARES, ARES2, ELpass, 1, DR_Side, WaterFDR, WaterFRES, UseNetWaterMethodB, UseTotalStressB)
            For k = 0 To cdist
                FDRIVE2(k) = Math.Max(QL(k), 0)
                FRES2(k) = Math.Min(QL(k), 0)
            Next
            ' Each step adds a trapezoid using ARES at the upper node k-1 and ARES2 at the lower
            ' node k. For example, EL 10 to 9 with pressures 20 and 40 and a factor of 1 adds
            ' (40+20)*1*1/2 = 30. Entries up to iFXdrive stay at their initial 0.
            For k = iFXdrive + 1 To cdist
                FRES(k) = FRES(k - 1) + (ARES2(k) + ARES(k - 1)) * InclinedWallSine * (MyW.EL(k - 1) - MyW.EL(k)) / 2
                ' QL is split by sign. With the left side driving, its negative part is added to
                ' the resisting sum, and its positive part to the driving sum.
                FRES(k) -= Math.Min(QL(k), 0)
            Next
            For k = iFXdrive + 1 To cdist
                FDRIVE(k) = FDRIVE(k - 1) + (ADRIVE2(k) + ADRIVE(k - 1)) * InclinedWallSine * (MyW.EL(k - 1) - MyW.EL(k)) / 2
                ' Because each entry builds on the one above, a QL load added at node k is carried
                ' into every deeper entry of the running sum.
                FDRIVE(k) += Math.Max(QL(k), 0)
            Next

        Else
            Call Place_SidePres(MyN, MyW, ADRIVE, ADRIVE2, ELpass, DR_Side, DR_Side, WaterFDR, WaterFRES, UseNetWaterMethodB, UseTotalStressB)
            Call Place_SidePresRES(MyN, MyW, ARES, ARES2, ELpass, -1, DR_Side, WaterFDR, WaterFRES, UseNetWaterMethodB, UseTotalStressB)
            For k = 0 To cdist
                FDRIVE2(k) = Math.Max(QL(k), 0)
                FRES2(k) = Math.Min(QL(k), 0)
            Next
            For k = iFXdrive + 1 To cdist
                FRES(k) = FRES(k - 1) + (ARES2(k) + ARES(k - 1)) * InclinedWallSine * (MyW.EL(k - 1) - MyW.EL(k)) / 2
                ' With the right side driving, the split is mirrored: a positive QL resists and a
                ' negative QL drives. For example, QL(k) = -5 adds 5 to FDRIVE(k) and nothing to
                ' FRES(k).
                FRES(k) += Math.Max(QL(k), 0)
            Next
            For k = iFXdrive + 1 To cdist
                FDRIVE(k) = FDRIVE(k - 1) + (ADRIVE2(k) + ADRIVE(k - 1)) * InclinedWallSine * (MyW.EL(k - 1) - MyW.EL(k)) / 2
                FDRIVE(k) -= Math.Min(QL(k), 0)
            Next
        End If

        ' 0.0 remains the result if the Try block exits early on an exception, and a result of 0
        ' also skips the required-embedment search below.
        FS_Toe_MULTI_PAS_TOTAL = 0.0
        ' Exceptions are swallowed, so FXRdrive and FXRresist keep whatever values were assigned
        ' before the failure.
        Try
            FXRdrive = 0
            FXRresist = 0
            If (FDRIVE(cdist)) <> 0 Then
                ' For example, FRES = 150, TipResFX = 30 and FDRIVE = 120 give FS = 180/120 = 1.5,
                ' with FXRresist = 180 and FXRdrive = 120.
                FS_Toe_MULTI_PAS_TOTAL = (FRES(cdist) + TipResFX) / FDRIVE(cdist)
                FXRdrive = FDRIVE(cdist)
                FXRresist = FRES(cdist) + TipResFX
                tempECHO = tempECHO & MySpaceS & "* Safety factor calculated at active wall bottom Elevation " & CStr(Math.Round(MyW.EL(cdist), 3)) & vbCrLf
                ' The tip line is echoed only when a tip resistance exists; otherwise FXRresist
                ' equals the base resistance alone.
                If TipResFX <> 0 Then tempECHO = tempECHO & MySpaceS & "* Fres= Fres.Base + Fres.tip = " & CStr(Math.Round(FXRresist, 3)) & MyI.UnitF & vbCrLf
                tempECHO = tempECHO & MySpaceS & "* FS.passive = Fres / FxDrive = " & CStr(Math.Round(FXRresist, 3)) & "/" & CStr(Math.Round(FXRdrive, 3)) & " = " & CStr(Math.Round(FS_Toe_MULTI_PAS_TOTAL, 3)) & vbCrLf
                If OptRecordXML = True Then MyXML.Add_SimpleEqual("Safety factor calculated at active wall bottom EL", "b", CStr(Math.Round(MyW.EL(cdist), 3)), MyI.UnitL)
                If OptRecordXML = True Then MyXML.Add_SimpleText("Forces calculated over wall spacing S= " & CStr(Math.Round(MyW.S, 3)) & MyI.UnitL)
                If OptRecordXML = True Then MyXML.Add_SimpleEqual("F", "xDrive", CStr(Math.Round(FXRdrive, MyI.RoundF)), MyI.UnitF & " (driving force below El. " & CStr(Math.Round(MyW.EL(iFXdrive), 3)) & MyI.UnitL & ")")
                If TipResFX <> 0 Then
                    If OptRecordXML = True Then MyXML.Add_SimpleEqual("F", "xRes.Base", CStr(Math.Round(FRES(cdist), MyI.RoundF)), MyI.UnitF & " (resisting force below El. " & CStr(Math.Round(MyW.EL(iFXdrive), 3)) & MyI.UnitL & ")")
                    If OptRecordXML = True Then MyXML.Add_SimpleEqual("F", "tip.res", CStr(Math.Round(TipResFX, MyI.RoundF)), MyI.UnitF)
                    If OptRecordXML = True Then MyXML.Add_TwoParameterAdd("F", "xRes", "F", "res.tip", "F", "x.Res.Base", CStr(Math.Round(FXRresist, MyI.RoundF)), MyI.UnitF)
                Else
                    If OptRecordXML = True Then MyXML.Add_SimpleEqual("F", "xRes", CStr(Math.Round(FXRresist, MyI.RoundF)), MyI.UnitF & " (resisting force below El. " & CStr(Math.Round(MyW.EL(iFXdrive), 3)) & MyI.UnitL & ")")
                End If
                If OptRecordXML = True Then MyXML.Add_TwoParameterFraction("FS", "passive", "F", "x.Res", "F", "xDrive", CStr(Math.Round(FS_Toe_MULTI_PAS_TOTAL, 3)), " ")
            ElseIf (FDRIVE(cdist)) = 0 And (FRES(cdist)) <> 0 Then
                tempECHO = tempECHO & MySpaceS & "* Safety factor cannot be calculated because driving force is zero or wall is not active. Wall active bottom at Elevation " & CStr(Math.Round(MyW.EL(cdist), 3)) & vbCrLf
                tempECHO = tempECHO & MySpaceS & "* Set safety factor to 1000 so that the FS does not become critical." & vbCrLf
                FS_Toe_MULTI_PAS_TOTAL = 1000.0
                FXRresist = FRES(cdist)
                If OptRecordXML = True Then MyXML.Add_SimpleText("Safety factor cannot be calculated because driving force is zero or wall is not active.")
                If OptRecordXML = True Then MyXML.Add_SimpleEqual("Set FS", "passive", "1000", " so that calculations are not critical.")
            Else
                ' When both totals are 0, the result is 1000 and nothing is echoed or recorded.
                FS_Toe_MULTI_PAS_TOTAL = 1000.0
            End If

        Catch ex As Exception
        End Try
        ' ReqToe is written only when the factor is positive; otherwise it keeps the value the
        ' caller passed in.
        If FS_Toe_MULTI_PAS_TOTAL > 0 Then
            For k = MyW.iExc(MyN) To cdist
                ' The running resisting force at node k is compared with the driving total at the
                ' active bottom, not with the driving sum at k. TipResFX is left out of the
                ' comparison. If the driving total is 0, the first node with a non-negative FRES
                ' matches.
                If FRES(k) >= FDRIVE(cdist) Then
                    ' Embedment is the along-wall length from the excavation node down to node k.
                    ' For example, excavation EL 5, match at EL 1 and a factor of 1 give ReqToe =
                    ' 4.
                    ReqToe = InclinedWallSine * (MyW.EL(MyW.iExc(MyN)) - MyW.EL(k))
                    If OptRecordXML = True Then MyXML.Add_SimpleEqual("L", "pass.FS=1.0", CStr(Math.Round(ReqToe, 3)), MyI.UnitL & " (required wall embedment to safety factor one)")
                    Exit Function
                End If
            Next
            ' No node down to the active bottom reaches the driving total, so ReqToe is reported
            ' as 0.
            ReqToe = 0
        End If

    End Function
    ''' <summary>
    ''' Distributed method: it uses the same force build-up as the total method, but it stops at
    ''' iAtel and finds the required embedment by comparing the resisting and driving sums at the
    ''' same node. Unlike the total method, it also records the water factors and the case where
    ''' both totals are zero.
    ''' </summary>
    Public Function FS_Toe_MULTI_PAS_DISTRIBUTED(ByVal MyN As Integer, ByRef MyW As WallResults, ByRef ST As Stage, ByVal DR_Side As Integer, ByVal i_SP As Integer, ByRef QL() As Double, ByVal Elpass1 As Double, ByVal iFXdrive As Integer,
    ByRef ReqToe As Double, ByRef WaterFDR As Double, ByRef WaterFRES As Double, ByRef UseNetWaterMethodB As Boolean, ByRef FXRdrive As Double,
 ByRef FXRresist As Double, ByRef tempECHO As String, ByRef MySpaceS As String, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result, ByRef UseTotalStressB As Boolean, ByRef TipResFX As Double, ByRef MyWi As WallInstance, ByRef MyI As ProjectInformation) As Double
        Dim ELpass As Double = Elpass1
        If MyWi.UseElPass = True Then
            ELpass = Math.Min(ELpass, MyWi.ELpass)
        End If
        Dim i, k As Integer
        ' The arrays are sized by the node count, while the integration stops at iAtel, the index
        ' of the active wall bottom. Entries below iAtel stay 0.
        Dim FRES(MyW.Nd()), ARES(MyW.Nd()), FDRIVE(MyW.Nd()), ADRIVE(MyW.Nd()) As Double
        Dim FDRIVE2(MyW.Nd()), ARES2(MyW.Nd()), FRES2(MyW.Nd()), ADRIVE2(MyW.Nd()) As Double
        Dim FS_DR, iAtel As Integer
        Dim InclinedWallSine As Double = 1 / ReturnWallInclinedCosSine(MyWi)

        iAtel = MOD_Walls.Find_iAtEL(MyW, ST.WallBottomActive)
        tempECHO = tempECHO & vbCrLf & MySpaceS & "* Wall embedment factor with distributed area method for stage " & CStr(MyN) & vbCrLf
        If OptRecordXML = True Then MyXML.Add_SimpleText(" ")
        If OptRecordXML = True Then MyXML.Add_SimpleText("Calculate wall embedement safety factor with distributed area method for stage: " & ST.Name)
        If OptRecordXML = True Then MyXML.Add_SimpleEqual("Horizontal forces calculated over wall spacing S", "wall", CStr(Math.Round(MyW.S, 3)), MyI.UnitL)
        ' The water factors are recorded only when they differ from 1. Both conditions of the
        ' nested single-line If must hold.
        If WaterFDR <> 1 Then If OptRecordXML = True Then MyXML.Add_SimpleEqual("Load factor on driving water pressures is FS", "water.DR", CStr(Math.Round(WaterFDR, 3)), "")
        If WaterFRES <> 1 Then If OptRecordXML = True Then MyXML.Add_SimpleEqual("Safety factor on resisting water pressures is FS", "water.RES", CStr(Math.Round(WaterFRES, 3)), "")
        ' This branch only adds explanatory XML text; the net-water choice itself takes effect
        ' inside the Place_Side* calls through UseNetWaterMethodB.
        If UseNetWaterMethodB = True And WaterFDR <> 1 Then
            If OptRecordXML = True Then MyXML.Add_SimpleText("Safety factors on water pressures applied on net water pressure (u.left - u.right).")
            If OptRecordXML = True Then MyXML.Add_SimpleText("Such an approach typically ensures that reasonable water loading is produced.")
            If OptRecordXML = True Then MyXML.Add_SimpleText("Otherwise unrealistically large factored pressures on each wall side might be produced.")
        Else

        End If
        ' The resisting side is always opposite DR_Side, and a load that points away from the
        ' driving side drives.
        If DR_Side = -1 Then
            Call Place_SidePres(MyN, MyW, ADRIVE, ADRIVE2, ELpass, DR_Side, DR_Side, WaterFDR, WaterFRES, UseNetWaterMethodB, UseTotalStressB)
            Call Place_SidePresRES(MyN, MyW, ARES, ARES2, ELpass, 1, DR_Side, WaterFDR, WaterFRES, UseNetWaterMethodB, UseTotalStressB)
            For k = 0 To iAtel
                FDRIVE2(k) = Math.Max(QL(k), 0)
                FRES2(k) = Math.Min(QL(k), 0)
            Next
            ' Trapezoid sums start after iFXdrive, whose entries stay 0. The negative part of QL
            ' goes to resisting and the positive part to driving.
            For k = iFXdrive + 1 To iAtel
                FRES(k) = FRES(k - 1) + (ARES2(k) + ARES(k - 1)) * InclinedWallSine * (MyW.EL(k - 1) - MyW.EL(k)) / 2
                FRES(k) -= Math.Min(QL(k), 0)
            Next
            For k = iFXdrive + 1 To iAtel
                FDRIVE(k) = FDRIVE(k - 1) + (ADRIVE2(k) + ADRIVE(k - 1)) * InclinedWallSine * (MyW.EL(k - 1) - MyW.EL(k)) / 2
                FDRIVE(k) += Math.Max(QL(k), 0)
            Next

        Else
            Call Place_SidePres(MyN, MyW, ADRIVE, ADRIVE2, ELpass, DR_Side, DR_Side, WaterFDR, WaterFRES, UseNetWaterMethodB, UseTotalStressB)
            Call Place_SidePresRES(MyN, MyW, ARES, ARES2, ELpass, -1, DR_Side, WaterFDR, WaterFRES, UseNetWaterMethodB, UseTotalStressB)
            For k = 0 To iAtel
                FDRIVE2(k) = Math.Max(QL(k), 0)
                FRES2(k) = Math.Min(QL(k), 0)
            Next
            For k = iFXdrive + 1 To iAtel
                FRES(k) = FRES(k - 1) + (ARES2(k) + ARES(k - 1)) * InclinedWallSine * (MyW.EL(k - 1) - MyW.EL(k)) / 2
                FRES(k) += Math.Max(QL(k), 0)
            Next
            For k = iFXdrive + 1 To iAtel
                FDRIVE(k) = FDRIVE(k - 1) + (ADRIVE2(k) + ADRIVE(k - 1)) * InclinedWallSine * (MyW.EL(k - 1) - MyW.EL(k)) / 2
                FDRIVE(k) -= Math.Min(QL(k), 0)
            Next
        End If

        FS_Toe_MULTI_PAS_DISTRIBUTED = 0.0
        Try
            FXRdrive = 0
            FXRresist = 0
            ' The force totals used for the ratio are the running sums at iAtel.
            If (FDRIVE(iAtel)) <> 0 Then
                ' The factor and FXRresist both include TipResFX, as in the total method.
                FS_Toe_MULTI_PAS_DISTRIBUTED = (FRES(iAtel) + TipResFX) / FDRIVE(iAtel)
                FXRdrive = FDRIVE(iAtel)
                FXRresist = FRES(iAtel) + TipResFX
                tempECHO = tempECHO & MySpaceS & "* Safety factor calculated at active wall bottom Elevation " & CStr(Math.Round(MyW.EL(iAtel), 3)) & vbCrLf
                tempECHO = tempECHO & MySpaceS & "* FS.passive = Fres / FxDrive = " & CStr(Math.Round(FXRresist, 3)) & "/" & CStr(Math.Round(FXRdrive, 3)) & " = " & CStr(Math.Round(FS_Toe_MULTI_PAS_DISTRIBUTED, 3)) & vbCrLf
                ' The recorded range runs from the elevation of iFXdrive, where both sums start at
                ' 0, down to the active bottom.
                If OptRecordXML = True Then MyXML.Add_SimpleEqual("Loads calculated from " & CStr(Math.Round(MyW.EL(iFXdrive), 3)) & MyI.UnitL & " to El", "base", CStr(Math.Round(MyW.EL(iAtel), 3)), MyI.UnitL)
                If TipResFX <> 0 Then
                    If OptRecordXML = True Then MyXML.Add_SimpleEqual("F", "h.res.base", CStr(Math.Round(FRES(iAtel), MyI.RoundF)), MyI.UnitL)
                    If OptRecordXML = True Then MyXML.Add_SimpleEqual("F", "tip.res", CStr(Math.Round(TipResFX, MyI.RoundF)), MyI.UnitF & " available tip resistance")
                    If OptRecordXML = True Then MyXML.Add_TwoParameterAdd("F", "h.resisting", "F", "tip.base", "F", "h.res.base", CStr(Math.Round(FRES(iAtel) + TipResFX, MyI.RoundF)), MyI.UnitF)
                Else
                    If OptRecordXML = True Then MyXML.Add_SimpleEqual("F", "h.resisting", CStr(Math.Round(FXRresist, MyI.RoundF)), MyI.UnitL)
                End If
                ' The extended fraction record carries the rounded numerator and denominator next
                ' to the rounded factor, so the ratio can be shown with its values.
                If OptRecordXML = True Then MyXML.Add_TwoParameterFractionExtended("FS", "passive", "F", "h.resisting", "", "F", "h.driving", "", CStr(Math.Round(FS_Toe_MULTI_PAS_DISTRIBUTED, 3)), " ", Math.Round(FXRresist, 3), 1.0, 1, Math.Round(FXRdrive, 3))
            ElseIf (FDRIVE(iAtel)) = 0 And (FRES(iAtel)) <> 0 Then
                tempECHO = tempECHO & MySpaceS & "* Safety factor cannot be calculated because driving force is zero or wall is not active. Wall active bottom at Elevation " & CStr(Math.Round(MyW.EL(iAtel), 3)) & vbCrLf
                tempECHO = tempECHO & MySpaceS & "* Set safety factor to 1000 so that the FS does not become critical." & vbCrLf
                FS_Toe_MULTI_PAS_DISTRIBUTED = 1000.0
                FXRresist = FRES(iAtel)
                If OptRecordXML = True Then MyXML.Add_SimpleEqual("Loads calculated from " & CStr(Math.Round(MyW.EL(iFXdrive), 3)) & MyI.UnitL & " to El", "base", CStr(Math.Round(MyW.EL(iAtel), 3)), MyI.UnitL)
                If TipResFX <> 0 Then
                    If OptRecordXML = True Then MyXML.Add_SimpleEqual("F", "h.res.base", CStr(Math.Round(FXRresist, MyI.RoundF)), MyI.UnitL)
                    If OptRecordXML = True Then MyXML.Add_SimpleEqual("F", "tip.res", CStr(Math.Round(TipResFX, MyI.RoundF)), MyI.UnitF & " available tip resistance")
                Else
                    If OptRecordXML = True Then MyXML.Add_SimpleEqual("F", "h.resisting", CStr(Math.Round(FXRresist, MyI.RoundF)), MyI.UnitL)
                End If
                If OptRecordXML = True Then MyXML.Add_SimpleEqual("F", "h.driving", CStr(Math.Round(FXRdrive, MyI.RoundF)), MyI.UnitL)
                If OptRecordXML = True Then MyXML.Add_SimpleEqual("Set FS", "passive", "1000", " because horizontal driving force is zero.")
            Else
                ' Both totals zero: the result is 1000, and a note is recorded but nothing is
                ' added to tempECHO.
                FS_Toe_MULTI_PAS_DISTRIBUTED = 1000.0
                If OptRecordXML = True Then MyXML.Add_SimpleEqual("Set FS", "passive", "1000", " because both horizontal driving and resisting forces are zero.")
            End If
        Catch ex As Exception
        End Try


        If FS_Toe_MULTI_PAS_DISTRIBUTED > 0 Then
            ' The search starts no higher than the node below iFXdrive, since both sums are 0 at
            ' and above iFXdrive.
            For k = Math.Max(MyW.iExc(MyN), iFXdrive + 1) To iAtel
                ' The first node where the running resisting sum reaches the running driving sum
                ' at the same depth gives the required embedment. For example, FRES = 60 and
                ' FDRIVE = 55 at EL 2, below an excavation node at EL 6 with a factor of 1, give
                ' ReqToe = 4.
                If FRES(k) >= FDRIVE(k) Then
                    ReqToe = InclinedWallSine * (MyW.EL(MyW.iExc(MyN)) - MyW.EL(k))
                    If OptRecordXML = True Then MyXML.Add_SimpleEqual("L", "toe.FS=1.0", CStr(Math.Round(ReqToe, 3)), MyI.UnitL & " required embedment for FS.passive=1.0")
                    If OptRecordXML = True Then MyXML.Add_SimpleEqual("Achieved at El", "toe.FS=1.0", CStr(Math.Round(MyW.EL(k), 3)), MyI.UnitL)
                    If OptRecordXML = True Then MyXML.Add_SimpleEqual("Where available resisting force is F", "res.1", CStr(Math.Round(FRES(k), MyI.RoundF)), MyI.UnitF)
                    If OptRecordXML = True Then MyXML.Add_SimpleEqual("and driving horizontal force is F", "h.drive", CStr(Math.Round(FDRIVE(k), MyI.RoundF)), MyI.UnitF)
                    Exit Function
                End If
            Next
            ' The resisting sum never catches up with the driving sum down to iAtel, so ReqToe is
            ' 0.
            ReqToe = 0
        End If

    End Function


End Module
