' Sets the driving-side spring reactions of a wall model for one step MyN, either by clearing them
' below the excavation node, by sampling a user-entered pressure-versus-elevation envelope at each
' node, or by building an envelope from a start pressure and slopes. DR_Side picks the side: -1
' writes the left SpLI/SpLJ springs and other values the right ones, except that Drive_Custom
' writes only for exactly -1 or 1. Each routine writes only the R(MyN) entries, so other steps are
' left intact. Drive_UserDefinedSlopeMethod hands its envelope to CustomPressure_ApplyToWall,
' starting at the step's excavation node iExc(MyN).
Option Explicit On
Imports VALRANO.ModMain

Partial Module MOD_DeepCalculator
    Public Sub Drive_Zero_BelowSubgrade(ByVal MyN As Integer, ByVal DR_Side As Integer, ByRef MyW As MOD_WallTemplate.WallResults)

        Dim MyLoad As Double
        Dim MyIndex As Integer
        ' Only -1 selects the left springs, so 0 or any other value falls through to the right
        ' side.
        If DR_Side = -1 Then 'if drive side is left then the left wall spring input to total reaction is held constant and the passive spring (accumulating total reaction) is made to be zero
            ' The I-spring value at the excavation node is saved because the loop below clears it
            ' along with every node down to Nd.
            MyLoad = MyW.SpLI(MyW.iExc(MyN)).R(MyN)
            For MyIndex = MyW.iExc(MyN) To MyW.Nd
                MyW.SpLI(MyIndex).R(MyN) = 0.0#
                MyW.SpLJ(MyIndex).R(MyN) = 0.0#
            Next
            MyW.SpLI(MyW.iExc(MyN)).R(MyN) = MyLoad
            MyW.SpLJ(MyW.Nd).R(MyN) = 0.0#
        Else
            MyLoad = MyW.SpRI(MyW.iExc(MyN)).R(MyN)
            For MyIndex = MyW.iExc(MyN) To MyW.Nd
                MyW.SpRI(MyIndex).R(MyN) = 0.0#
                MyW.SpRJ(MyIndex).R(MyN) = 0.0#
            Next MyIndex
            MyW.SpRI(MyW.iExc(MyN)).R(MyN) = MyLoad
            MyW.SpRJ(MyW.Nd).R(MyN) = 0.0#
        End If
    End Sub
    ''' <summary>
    ''' Px fills the I-spring array and Pz the J-spring array, one entry per node from 0 to Nd, and
    ''' both start at zero wherever the envelope does not reach.
    ''' </summary>
    Public Sub Drive_Custom(ByRef MyN As Integer, ByRef DR_Side As Integer, ByRef MyW As MOD_WallTemplate.WallResults, ByRef ST As MOD_StageClass.Stage)


        Dim MyIndex As Integer
        Dim iE As Integer = MyW.Nd
        Dim iU, iT As Integer
        Dim Q As Double
        Dim Slope As Double

        Dim Px(iE) As Double
        Dim Pz(iE) As Double

        ' An envelope with an empty Y array gives -1 here, so no branch runs and both springs
        ' receive zeros.
        iU = ST.DR_PRESS.Y.GetUpperBound(0)
        If iU > 0 Then
            For iT = 0 To iU - 1
                ' Only downward segments are interpolated and equal elevations mark a pressure
                ' jump. Segments that rise are skipped. Example: Y = {10, 0} with P = {0, 50}
                ' gives Slope = 50 / -10 = -5, so a node at EL 4 gets Q = 0 + (-5)(4 - 10) = 30.
                If ST.DR_PRESS.Y(iT + 1) < ST.DR_PRESS.Y(iT) Then
                    Try
                        Slope = (ST.DR_PRESS.P(iT + 1) - ST.DR_PRESS.P(iT)) / (ST.DR_PRESS.Y(iT + 1) - ST.DR_PRESS.Y(iT))
                    Catch ex As Exception
                    End Try
                    For MyIndex = 0 To MyW.Nd
                        If MyW.EL(MyIndex) <= ST.DR_PRESS.Y(iT) And MyW.EL(MyIndex) >= ST.DR_PRESS.Y(iT + 1) Then
                            Q = ST.DR_PRESS.P(iT) + Slope * (MyW.EL(MyIndex) - ST.DR_PRESS.Y(iT))
                            Px(MyIndex) = Q
                            Pz(MyIndex) = Q
                        End If
                        ' Leaving the loop once a node falls below the segment's lower end relies
                        ' on EL decreasing as the index rises.
                        If MyW.EL(MyIndex) < ST.DR_PRESS.Y(iT + 1) Then
                            Exit For
                        End If
                    Next
                ElseIf ST.DR_PRESS.Y(iT) = ST.DR_PRESS.Y(iT + 1) Then
                    For MyIndex = 0 To MyW.Nd - 1
                        If ST.DR_PRESS.Y(iT) <= MyW.EL(MyIndex) And ST.DR_PRESS.Y(iT) > MyW.EL(MyIndex + 1) Then
                            Px(MyIndex) = ST.DR_PRESS.P(iT)
                            Pz(MyIndex) = ST.DR_PRESS.P(iT + 1)
                        End If
                    Next MyIndex
                End If
            Next iT
        ElseIf iU = 0 Then
            Q = ST.DR_PRESS.P(0)
            For MyIndex = 0 To MyW.Nd
                If MyW.EL(MyIndex) < ST.DR_PRESS.Y(0) Then
                    Px(MyIndex) = Q
                    Pz(MyIndex) = Q
                End If
                If MyW.EL(MyIndex) = ST.DR_PRESS.Y(0) Then
                    Px(MyIndex) = 0.0#
                    Pz(MyIndex) = Q
                End If
            Next MyIndex
        End If
        ' The last node's J end is always zeroed, whatever the envelope gives at the bottom.
        Pz(MyW.Nd) = 0.0#

        If DR_Side = -1 Then
            For MyIndex = 0 To MyW.Nd
                MyW.SpLI(MyIndex).R(MyN) = Px(MyIndex)
                MyW.SpLJ(MyIndex).R(MyN) = Pz(MyIndex)
            Next MyIndex
        ElseIf DR_Side = 1 Then
            For MyIndex = 0 To MyW.Nd
                MyW.SpRI(MyIndex).R(MyN) = Px(MyIndex)
                MyW.SpRJ(MyIndex).R(MyN) = Pz(MyIndex)
            Next MyIndex
        End If
    End Sub
    ''' <summary>
    ''' The start elevation is the excavation surface on the side opposite the driven one: the first
    ''' right-surface point when DR_Side is 0 or less, otherwise the last left-surface point. Its X
    ''' value is passed to Water_EL as the horizontal position.
    ''' </summary>
    Public Sub Drive_UserDefinedSlopeMethod(ByRef MyN As Integer, ByRef DR_Side As Integer, ByRef MyW As MOD_WallTemplate.WallResults, ByRef ST As MOD_StageClass.Stage, ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef OptRecordXML As Boolean, ByRef MyXML As MOD_XmlResults.MyXML_Result)

        Dim MyDepth As Double
        Dim MyEL As Double
        Dim ExcEL As Double
        Dim MyWaterEL As Double
        Dim WaterSide As Integer
        Dim MyIndex As Integer

        If DR_Side <= 0 Then
            ExcEL = ST.SurfaceR(0).Y
            MyEL = ST.SurfaceR(0).X
        Else
            ExcEL = ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y
            MyEL = ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).X
        End If
        MyDepth = ExcEL
        ' Nothing is written when the excavation is at or below the active wall bottom, so the
        ' springs keep their earlier values.
        If MyDepth <= ST.WallBottomActive Then Exit Sub
        MyWaterEL = Water_EL(MyN, MyEL, DS, WaterSide)

        Dim MySize As Integer = MyW.EL.GetUpperBound(0)
        Dim MyPa(MySize) As Double
        Dim MyPp(MySize) As Double


        Dim EnvP As ModMain.CustomPressureEnvelope
        ' With UseH the start pressure is mH times the height of the higher surface end above the
        ' excavation, floored at zero. Example: surfaces at 20 and 12, ExcEL 12 and mH 2 give H =
        ' 8 and MyP = 16.
        Dim MyP As Double = ST.Drive_ActiveSlopeSettingsBelowGrade.PressureStart
        If ST.Drive_ActiveSlopeSettingsBelowGrade.UseH = True Then
            MyP = ST.Drive_ActiveSlopeSettingsBelowGrade.mH * Math.Max(Math.Max(ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y, ST.SurfaceR(0).Y) - ExcEL, 0.0)
        End If



        ' The XML block only records the inputs and intermediate values for the report. It changes
        ' none of the numbers used below.
        If OptRecordXML = True Then
            With MyXML
                .Add_SimpleText("Calculate active side pressures below excavation with user defined passive slope method.")
                If ST.Drive_ActiveSlopeSettingsBelowGrade.UseH = False Then
                    .Add_SimpleEqual("P", "ao", CStr(Math.Round(ST.Drive_ActiveSlopeSettingsBelowGrade.PressureStart, 4)), DS.ProjectInfo.UnitS & " assumed starting passive pressure at")
                Else
                    Dim H As Double = Math.Max(ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y, ST.SurfaceR(0).Y) - ExcEL
                    H = Math.Max(H, 0.0)
                    MyP = ST.Drive_ActiveSlopeSettingsBelowGrade.mH * H
                    .Add_TwoParameterMultiply("P", "ao", "m", "", "H", "exc", CStr(Math.Round(MyP, 4)) & DS.ProjectInfo.UnitS, " ", CStr(Math.Round(ST.Drive_ActiveSlopeSettingsBelowGrade.mH, 4)), CStr(Math.Round(H, 3)))
                    .Add_SimpleEqual("P", "ao", CStr(Math.Round(ST.Drive_ActiveSlopeSettingsBelowGrade.PressureStart, 4)), DS.ProjectInfo.UnitS & " assumed starting passive pressure at")
                End If
                .Add_OneParameterMergeTwoParameterFraction("Active slope above water m", "a1", CStr(Math.Round(ST.Drive_ActiveSlopeSettingsBelowGrade.ActiveSlope, 3)), "", "", DS.ProjectInfo.UnitF, "", DS.ProjectInfo.UnitL & "3", "", " ", " ")
                .Add_OneParameterMergeTwoParameterFraction("Active slope below water m", "a2", CStr(Math.Round(ST.Drive_ActiveSlopeSettingsBelowGrade.ActiveSlopeBelowGWT, 3)), "", "", DS.ProjectInfo.UnitF, "", DS.ProjectInfo.UnitL & "3", "", " ", " ")
                .Add_SimpleEqual("EL", "exc", CStr(Math.Round(ExcEL, 3)) & DS.ProjectInfo.UnitL, " excavation elevation.")
                .Add_TwoParameterSubtract("EL", "o", "EL", "exc", "D", "o", CStr(Math.Round(MyDepth, 3)) & DS.ProjectInfo.UnitL, " elevation for starting passive pressure.")
                .Add_SimpleEqual("EL", "water", CStr(Math.Round(MyWaterEL, 3)) & DS.ProjectInfo.UnitL, " water table elevation.")
            End With
        End If


        ' The last EL entry serves as the envelope's lower end. A water table strictly between
        ' that end and the start splits the envelope into three points. Example: start 12, water
        ' 8, bottom -10, MyP 16, ActiveSlope 3 and ActiveSlopeBelowGWT 1.5 give P = 16, then 16 +
        ' 4 × 3 = 28, then 28 + 18 × 1.5 = 55.
        If MyWaterEL > MyW.EL(MySize) And MyWaterEL < MyDepth Then
            ReDim EnvP.Y(2)
            ReDim EnvP.P(2)
            EnvP.Y(0) = MyDepth
            EnvP.P(0) = MyP
            EnvP.Y(1) = MyWaterEL
            EnvP.P(1) = EnvP.P(0) + (MyDepth - MyWaterEL) * ST.Drive_ActiveSlopeSettingsBelowGrade.ActiveSlope
            EnvP.Y(2) = MyW.EL(MySize)
            EnvP.P(2) = EnvP.P(1) + (MyWaterEL - MyW.EL(MySize)) * ST.Drive_ActiveSlopeSettingsBelowGrade.ActiveSlopeBelowGWT

            If OptRecordXML = True Then
                With MyXML
                    .Add_SimpleText("Water table is between starting passive pressure elevation and wall bottom.")
                    .Add_TwoParameterSubtract("d", "1", "EL", "o", "EL", "water", CStr(Math.Round(MyDepth - MyWaterEL, 3)), DS.ProjectInfo.UnitL)
                    .Add_ThreeParameterMerge("P", "aw.El(" & CStr(Math.Round(MyWaterEL, 3)) & ")", "P", "ao", "", "+", "", "d", "1", "", "", "m", "a1", "", "", CStr(Math.Round(EnvP.P(1), 4)), DS.ProjectInfo.UnitS & ", active pressure at water El.")
                    .Add_SimpleEqual("EL", "bottom", CStr(Math.Round(MyW.EL(MySize), 3)), DS.ProjectInfo.UnitL)
                    .Add_TwoParameterSubtract("d", "2", "EL", "water", "EL", "bottom", CStr(Math.Round(MyWaterEL - MyW.EL(MySize), 3)), DS.ProjectInfo.UnitL)
                    .Add_ThreeParameterMerge("P", "aw.El(" & CStr(Math.Round(MyW.EL(MySize), 3)) & ")", "P", "w.El(" & CStr(Math.Round(MyWaterEL, 3)) & ")", "", "+", "", "d", "2", "", "", "m", "a2", "", "", CStr(Math.Round(EnvP.P(2), 4)), DS.ProjectInfo.UnitS & ", active pressure at bottom El.")

                End With
            End If

        ElseIf MyWaterEL >= MyDepth Then
            ReDim EnvP.Y(1)
            ReDim EnvP.P(1)
            EnvP.Y(0) = MyDepth
            EnvP.P(0) = MyP
            EnvP.Y(1) = MyW.EL(MySize)
            EnvP.P(1) = EnvP.P(0) + (MyDepth - MyW.EL(MySize)) * ST.Drive_ActiveSlopeSettingsBelowGrade.ActiveSlopeBelowGWT

            If OptRecordXML = True Then
                With MyXML
                    .Add_SimpleText("Water table is at or above starting active pressure elevation.")
                    .Add_SimpleEqual("EL", "bottom", CStr(Math.Round(MyW.EL(MySize), 3)), DS.ProjectInfo.UnitL)
                    .Add_TwoParameterSubtract("d", "2", "EL", "o", "EL", "bottom", CStr(Math.Round(MyDepth - MyW.EL(MySize), 3)), DS.ProjectInfo.UnitL)
                    .Add_ThreeParameterMerge("P", "aw.El(" & CStr(Math.Round(MyW.EL(MySize), 3)) & ")", "P", "ao", "", "+", "", "d", "2", "", "", "m", "a2", "", "", CStr(Math.Round(EnvP.P(1), 4)), DS.ProjectInfo.UnitS & ", active pressure at bottom El.")
                End With
            End If

        Else

            ReDim EnvP.Y(1)
            ReDim EnvP.P(1)
            EnvP.Y(0) = MyDepth
            EnvP.P(0) = MyP
            EnvP.Y(1) = MyW.EL(MySize)
            EnvP.P(1) = EnvP.P(0) + (MyDepth - MyW.EL(MySize)) * ST.Drive_ActiveSlopeSettingsBelowGrade.ActiveSlope

            If OptRecordXML = True Then
                With MyXML
                    .Add_SimpleText("Water table is at or below bottom elevation.")
                    .Add_SimpleEqual("EL", "bottom", CStr(Math.Round(MyW.EL(MySize), 3)), DS.ProjectInfo.UnitL)
                    .Add_TwoParameterSubtract("d", "1", "EL", "o", "EL", "bottom", CStr(Math.Round(MyDepth - MyW.EL(MySize), 3)), DS.ProjectInfo.UnitL)
                    .Add_ThreeParameterMerge("P", "aw.El(" & CStr(Math.Round(MyWaterEL, 3)) & ")", "P", "ao", "", "+", "", "d", "1", "", "", "m", "1", "", "", CStr(Math.Round(EnvP.P(1), 4)), DS.ProjectInfo.UnitS & ", active pressure at bottom El.")

                End With
            End If
        End If

        ' Negative excavation indices are clamped to zero so that the pressure is applied from the
        ' top node instead of an invalid index.
        MyIndex = MyW.iExc(MyN)
        MyIndex = Math.Max(MyIndex, 0)
        Call CustomPressure_ApplyToWall(MyN, DR_Side, MyW, EnvP, MyIndex)

    End Sub
End Module
