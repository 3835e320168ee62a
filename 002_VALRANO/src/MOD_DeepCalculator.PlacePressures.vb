' Places the lateral earth pressures for one construction stage: driving pressures on side DR_Side
' and resisting pressures on side RS_Side, each chosen by a method code stored on the stage.
' Place_ActingPressures1 runs the active slope check and the surface-slope step first. It then
' calls one driving routine and, unless an exception propagates, finishes with the below-subgrade
' step chosen by the stage. Place_ResistingPressures1 runs the passive slope check, one resisting
' routine, and then optional depth and maximum-pressure limits. Both write into the shared
' WallResults and add text to the XML result and, when one is given, the scratch writer. The two
' FHWA_PER functions are standalone piecewise factors over a depth Hc and never return a negative
' value.
Imports System.Windows.Forms
Imports VALRANO.MOD_WallTemplate
Imports VALRANO.MOD_StageClass
Imports VALRANO.MODwater
Imports VALRANO.MOD_BoringClass
Imports VALRANO.MODsoils
Imports VALRANO.MOD_SoilCodes
Imports VALRANO.MOD_DesignSectionClass
Imports VALRANO.MOD_XmlResults
Imports VALRANO.MOD_ScratchWriter
Imports VALRANO.MOD_3D_Project
Imports VALRANO.MOD_GermanEAB
Imports VALRANO.MOD_WMATA
Imports VALRANO.MOD_Surcharges


Partial Module MOD_DeepCalculator





    ''' <summary>
    ''' Control flow uses labels rather than nested Ifs: several method codes jump to doAtRest or
    ''' doCustom2, and every path that gets through the Select continues at
    ''' doPlaceDriveKpMobilizationModifier, so the below-subgrade step runs after any driving method
    ''' that returns normally.
    ''' </summary>
    Public Sub Place_ActingPressures1(ByVal MyN As Integer, ByRef MyW As WallResults, ByRef MyST As Stage, ByRef MySTF As Stage, ByVal MyGWTY As GroundWaterStageData, ByRef MyB As Boring, ByRef MyU As Integer, ByVal DR_Side As Integer, ByRef MySoils() As Soil, ByRef tempUserCode As General_SoilCode, ByRef DS As DesignSection, ByVal SkipKaCalcs As Boolean, ByRef TXT_UP As System.Windows.Forms.TextBox, ByRef UseCustomLineMode As Boolean, ByRef MyXML As MyXML_Result, ByRef MyFRM As FormMainNew, ByRef OptShowFRM As Boolean, ByRef Windex As Integer, ByRef OptAllow3D As Boolean, ByRef MyWinst As WallInstance, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep)

        Dim Main_SkSe_Mat As Double
        Dim EXC_Depth As Double
        Dim EXC_line As String
        Dim LineSKSE1 As String
        Dim LineSKSE As String
        LineSKSE = ""
        ' Two tab characters used as the indent prefix for scratch and echo messages, as the
        ' Schnabel message below shows.
        LineSKSE1 = Chr(9) + Chr(9)

        ' Runs before any pressure method so the slope check sees the stage as given; the active
        ' call passes 1.0 where the passive call passes 5.
        Check_Slope_Active_Solution(MyN, MyW, MyGWTY, 1.0, MyST, MySTF, DR_Side, MyW.iExc(MyN), MyU, MySoils, tempUserCode, DS, TXT_UP, UseCustomLineMode, MyFRM, OptShowFRM, OptAllow3D, MyWinst, MyScratch, P3, Windex)
        Dim UseInverted As Boolean
        'this subroutine calculates the slope of the surface alpha
        If DR_Side > 0 Then
            ' A positive DR_Side passes False for the last flag and any other value passes True.
            ' Main_SkSe_Mat is never assigned in this routine itself, and the Peck, FHWA, AASHTO,
            ' adaptive, Schnabel, EAB and NYC DEP steps all receive it afterwards.
            UseInverted = SingleStageSurfaceAlpha(Main_SkSe_Mat, MyST, False)
        Else
            UseInverted = SingleStageSurfaceAlpha(Main_SkSe_Mat, MyST, True)
        End If
        ' Codes with no branch (including 9, handled after the below-subgrade step) place no
        ' driving pressure here and go straight on to the below-subgrade step.
        Select Case MyST.Drive_PressureMethod

                ' &&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&
                ' &&&&&&& Place Active Earth Pressures Classical &&&&
                ' &&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&&

            Case Is = 0
                ModMain.Calc_Message = "Stage " & MyN & " Calculations " & vbNewLine
                ModMain.Calc_Message = ModMain.Calc_Message + "Conventional: Active Driving Pressure Calculations"
                Call Drive_Ka(MyN, MyW, DR_Side)


                If MyST.UseWallFRA = True Then
                    Call Drive_ReCALC_WallFriction(MyN, DR_Side, MyW, MyST, LineSKSE, LineSKSE1, False, MyXML, MyWinst, P3.Soils, DS.ProjectInfo)
                End If
            Case Is = 3
                ' The trapezoid method is used only when the last left surface point and the first
                ' right surface point differ in height; a level surface falls back to at-rest
                ' pressures.
                If MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).Y <> MyST.SurfaceR(0).Y Then
                    Call Drive_Ka_Trap(MyN, MyW, DR_Side, MyST.Drive_Ka_Mult, MyST.Drive_Ka_HtriBot, MyST.Drive_Ka_Htri, MyST.UseWallFRA, MyST, MyB, MySoils, tempUserCode, SkipKaCalcs, LineSKSE, LineSKSE1, MyXML, DS, Windex, MyWinst, True, P3.Soils)
                Else
                    GoTo doAtRest
                End If
            Case Is = 2
                Call Drive_Peck(MyN, MyW, DR_Side, MyST.mClay, MyST.Use50PerCentLimitStiffProfiles, LineSKSE, LineSKSE1, UseInverted, Main_SkSe_Mat, MyXML, P3.Soils, P3.GeneralInfo, MyST.FHWA_PECK_SOFT_CLAY_METHOD)

            Case Is = 5
                ' Excavation depth is the elevation at the stage's surface index minus the
                ' elevation at its excavation index, for example 100 - 88 = 12.
                EXC_Depth = MyW.EL(MyW.iSur(MyN)) - MyW.EL(MyW.iExc(MyN))

                EXC_line = ""

                Call Drive_TwoStep(MyN, DR_Side, MyW, MyST, MyGWTY, EXC_Depth, EXC_line, LineSKSE1, MyXML, P3.GeneralInfo)
                ' Each called routine fills EXC_line, which is written only when a scratch writer
                ' exists and is then cleared so the next call does not write the same text again.
                If IsNothing(MyScratch) = False Then
                    MyScratch.WriteMSG(EXC_line)
                End If


                EXC_line = ""

                Call Drive_ShMIN_Clays(MyN, MyW, DR_Side, MyST, MyB, False, MySoils, tempUserCode, EXC_line, LineSKSE1, MyXML, DS.ProjectInfo)

                If IsNothing(MyScratch) = False Then
                    MyScratch.WriteMSG(EXC_line)
                End If

                EXC_line = ""


            Case Is = 12
                Call Drive_TwoStepUser(MyN, DR_Side, MyW, MyST, MyGWTY, EXC_Depth, EXC_line, LineSKSE1, MyXML, P3.GeneralInfo)

            Case Is = 6
                ' Cases 14 and 7 swallow any exception, while 6 and 10 pass it on. After a
                ' swallowed one, processing goes on to the below-subgrade step with whatever
                ' pressures were set before the failure.
                Try
                    Call FHWA_PRESSURES(MyN, DS, DS.ProjectInfo, MyW, MyST, MyGWTY, DS.Supports, MyB, MySoils, tempUserCode, Windex, SkipKaCalcs, UseCustomLineMode, MyXML, UseInverted, Main_SkSe_Mat, DR_Side, MyWinst, MyScratch, P3)
                Catch ex As Exception
                    Throw
                End Try

            Case Is = 14
                Try
                    Call AASHTO_TEMP_WORKS_PRESSURES(MyN, DS, DS.ProjectInfo, MyW, MyST, MyGWTY, DS.Supports, MyB, MySoils, tempUserCode, Windex, SkipKaCalcs, UseCustomLineMode, MyXML, UseInverted, Main_SkSe_Mat, DR_Side, MyWinst, MyScratch, P3)
                Catch ex As Exception
                End Try

            Case Is = 7
                Try
                    Call Drive_AdaptiveAparent(MyN, DS, DS.ProjectInfo, MyW, MyST, MyGWTY, DS.Supports, MyB, MySoils, tempUserCode, Windex, SkipKaCalcs, UseCustomLineMode, MyXML, UseInverted, Main_SkSe_Mat, MyWinst, MyScratch, P3)


                Catch ex As Exception
                End Try

            Case Is = 15
                If MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).Y <> MyST.SurfaceR(0).Y Then
                    ' Same level-surface test as code 3, but passes the fixed values 1.4, 20 and 0
                    ' where code 3 passes the stage's own multiplier and two heights.
                    Call Drive_Ka_Trap(MyN, MyW, DR_Side, 1.4, 20, 0, MyST.UseWallFRA, MyST, MyB, MySoils, tempUserCode, SkipKaCalcs, LineSKSE, LineSKSE1, MyXML, DS, Windex, MyWinst, True, P3.Soils)
                Else
                    GoTo doAtRest
                End If
            Case Is = 16

                ' A level surface means this stage has no excavation; the note goes to the scratch
                ' writer when one exists and always goes to the XML result before switching to
                ' at-rest.
                If MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).Y = MyST.SurfaceR(0).Y Then
                    EXC_line = ""
                    If IsNothing(MyScratch) = False Then
                        MyScratch.WriteMSG(LineSKSE1 & "* In this stage there is no excavation, Schnabel method cannot be applied, solution automatically reverted to at-rest for stage " & MyN)
                    End If

                    MyXML.Add_SimpleText("No excavation in current stage, Schnabel method cannot be applied. Solution automatically reverted to at-rest conditions.")
                    GoTo doAtRest
                End If

                EXC_line = ""
                Call Drive_Schabel1982(MyN, DS, DS.ProjectInfo, MyW, MyST, MyGWTY, DS.Supports, MyB, MySoils, tempUserCode, Windex, SkipKaCalcs, UseCustomLineMode, MyXML, UseInverted, Main_SkSe_Mat, MyWinst, MyScratch, P3)


            Case Is = 1
                GoTo doAtRest


            Case Is = 8
                Call Drive_Ko(MyN, MyW, DR_Side)
                Call RecheckSKo_ForWedgeSolution(MyN, DR_Side, MyW, MyST, LineSKSE, LineSKSE1)
                Call Drive_KaKo(MyN, MyW, DR_Side, MyST.Drive_KaKoRat)

            Case Is = 10

                Try
                    Dim EM As New EABmethods
                    EM.Analyze(MyW, Windex, DR_Side, MyN, DS, MyST, LineSKSE, UseInverted, Main_SkSe_Mat, MyXML, MySoils, MyWinst, P3.Soils, P3)

                Catch ex As Exception
                    Throw

                End Try
            Case Is = 11
                WMATA_METHODS.SetEarthPressures(MyN, MyW, DS, Windex, MyST, MyXML, P3.WallSections, DR_Side, MySoils, MyWinst, P3)

            Case 13
                ' Fixed 1.36, 10 and 20 take the place of the stage values, wall friction is
                ' forced off, and EXC_line receives the echo text that LineSKSE receives for codes
                ' 3 and 15.
                Call Drive_Ka_Trap(MyN, MyW, DR_Side, 1.36, 10, 20, False, MyST, MyB, MySoils, tempUserCode, SkipKaCalcs, EXC_line, LineSKSE1, MyXML, DS, Windex, MyWinst, True, P3.Soils)
                If IsNothing(MyScratch) = False Then
                    MyScratch.WriteMSG(EXC_line)

                End If
                EXC_line = ""
                ' The NYC DEP minimum surcharge is applied only after the trapezoid pressures have
                ' been placed.
                Call NYC_DEP_MinSurcharge(MyST, MyW, MyN, DS.ProjectInfo, MySoils, MyWinst)
            Case Is = 4
                GoTo doCustom2
            Case Else
        End Select

        GoTo doPlaceDriveKpMobilizationModifier

' Shared at-rest path for code 1 and for codes 3, 15 and 16 when the surface is level; it matches
' the first two calls of code 8 but skips the Ka/Ko blend.
doAtRest:
        Call Drive_Ko(MyN, MyW, DR_Side)
        Call RecheckSKo_ForWedgeSolution(MyN, DR_Side, MyW, MyST, LineSKSE, LineSKSE1)
        GoTo doPlaceDriveKpMobilizationModifier

doCustom2:
        MyXML.Add_SimpleText("Driving lateral earth pressures from user defined values:")
        Call Drive_Custom(MyN, DR_Side, MyW, MyST)

' Always reached unless an exception propagates; below-grade codes other than 1 to 4 leave the
' pressures below subgrade as the driving method set them.
doPlaceDriveKpMobilizationModifier:

        Select Case MyST.DriveType_PressuresBelowGrade
            Case Is = 2
                MyXML.Add_SimpleText("Active lateral driving soil pressures defined below excavation subgrade.")

                ' The Ka spring change runs before the below-subgrade Ka is placed and before the
                ' soft-clay minimum check, with a factor of 1.0.
                Call MODIFY_WALLsprings_ChangeKa(Windex, MyW, MyN, DS.Soil_Changes, MyST, DS.ProjectInfo.UnitSystem, MySoils, DS.ProjectInfo, False, MyWinst, 1.0)

                Call Drive_Ka_BelowSubgrade(MyN, DR_Side, MyW)
                EXC_line = ""

                Call Drive_ShMIN_Clays(MyN, MyW, DR_Side, MyST, MyB, False, MySoils, tempUserCode, EXC_line, LineSKSE1, MyXML, DS.ProjectInfo)
                If IsNothing(MyScratch) = False Then
                    MyScratch.WriteMSG(EXC_line)
                End If

                EXC_line = ""


            Case Is = 1
                MyXML.Add_SimpleText("Zero lateral driving soil pressures defined below excavation subgrade.")
                Call Drive_Zero_BelowSubgrade(MyN, DR_Side, MyW)

            Case Is = 3
                MyXML.Add_SimpleText("Active lateral pressures below excavation subgrade with user defined pressure and slopes.")

                Call Drive_UserDefinedSlopeMethod(MyN, DR_Side, MyW, MyST, DS, True, MyXML)

            Case Is = 4
                MyXML.Add_SimpleText("Active lateral pressures below excavation subgrade with NYC DEP approach.")

                Call SetActBelowExcNYCDEP(MyW, MyN, Main_SkSe_Mat, DR_Side, MyST, MyWinst)


        End Select

        ' Method 9 is applied only here, after the below-subgrade step, so Drive_KaMult works on
        ' whatever that step left in place.
        If MyST.Drive_PressureMethod = 9 Then
            Call Drive_KaMult(MyN, MyW, DR_Side, MyST.Drive_Ka_Mult)

        End If
    End Sub
    ''' <summary>
    ''' Dispatches on Resist_PressureMethod and then applies two optional stage limits; codes with
    ''' no branch place no resisting pressure but still reach those limits.
    ''' </summary>
    Public Sub Place_ResistingPressures1(ByRef Windex As Integer, ByVal MyN As Integer, ByRef MyW As WallResults, ByRef MyST As Stage, ByRef MySTF As Stage, ByRef MyGWTY As GroundWaterStageData, ByRef MyB As Boring, ByVal RS_Side As Integer, ByRef MyU As Integer, ByRef MySoils() As Soil, ByRef tempUserCode As General_SoilCode, ByRef DS As DesignSection, ByRef UseCustomLineMode As Boolean, ByRef MySpaceS As String, ByRef tempECHO As String, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result, ByRef TXT_Up As System.Windows.Forms.TextBox, ByRef MyFRM As FormMainNew, ByRef OptShowFRMB As Boolean, ByRef Winst As WallInstance, ByRef P3 As Project3D_Deep)


        ModMain.Calc_Message = "Stage " & MyN & " Calculations " & vbNewLine
        ModMain.Calc_Message = ModMain.Calc_Message + "Conventional: Resisting Pressure Calculations Slope Check"
        ' Slope check runs before any resisting method is chosen, mirroring the active routine.
        Call Check_Slope_Passive_Solution(MyN, MyW, MyGWTY, 5, MyST, MySTF, RS_Side, MyW.iExc(MyN), MyU, MySoils, tempUserCode, DS, UseCustomLineMode, TXT_Up, MyFRM, OptShowFRMB, Winst, P3)


        Select Case MyST.Resist_PressureMethod

            Case Is = 1 ' Kp
                ModMain.Calc_Message = "Stage " & MyN & " Calculations " & vbNewLine
                ModMain.Calc_Message = ModMain.Calc_Message + "Conventional: Passive Resisting Pressure Calculations"
                Call Resist_Kp(MyN, MyW, RS_Side)

                If MyST.UseWallFRP = True Then
                    Call Resist_ReCALC_WallFriction(MyN, RS_Side, MyW, MyST, MySpaceS, tempECHO, tempUserCode, OptRecordXML, MyXML, Winst, P3.Soils, P3.GeneralInfo)
                End If
                ' The passive spring change uses factor 1.0 here; code 3 passes Resist_KpDIV
                ' instead, so springs and pressures use the same divisor.
                Call MODIFY_WALLsprings_ChangeKp(Windex, MyW, MyN, DS.Soil_Changes, MyST, DS.ProjectInfo.UnitSystem, MySoils, DS.ProjectInfo, True, Winst, 1.0)

            Case Is = 0 ' Ko 
                ' Codes 0 and 2 share the same steps and differ only in the factor: 1.0 for plain
                ' Ko, the stage's Resist_Ko_M for code 2.
                Call Resist_Ko(MyN, MyW, 1.0, RS_Side)
                Call RecheckSKo_ForWedgeSolution(MyN, RS_Side, MyW, MyST, tempECHO, MySpaceS)

            Case Is = 2 ' Ko M factor 
                Call Resist_Ko(MyN, MyW, MyST.Resist_Ko_M, RS_Side)
                Call RecheckSKo_ForWedgeSolution(MyN, RS_Side, MyW, MyST, tempECHO, MySpaceS)

            Case Is = 3
                Call Resist_KpDIV(MyN, MyW, RS_Side, MyST.Resist_KpDIV)
                If MyST.UseWallFRP Then
                    Call Resist_ReCALC_WallFriction(MyN, RS_Side, MyW, MyST, MySpaceS, tempECHO, tempUserCode, OptRecordXML, MyXML, Winst, P3.Soils, P3.GeneralInfo)
                End If

                Call MODIFY_WALLsprings_ChangeKp(Windex, MyW, MyN, DS.Soil_Changes, MyST, DS.ProjectInfo.UnitSystem, MySoils, DS.ProjectInfo, True, Winst, MyST.Resist_KpDIV)

            Case Is = 4
                Call Resist_Custom(MyN, RS_Side, MyW, MyST)
            Case Is = 5
                Call Resist_UserDefinedSlopeMethod(MyN, RS_Side, MyW, MyST, DS, True, MyXML)

        End Select

        If MyST.Resist_IgnorePassiveForEmbedmentDepth = True Then
            ' The side is negated for this call only, and it runs after the method above so it
            ' trims the pressures that method placed.
            Call Resist_Kp_IgnorePassiveOverDepth(MyW, MyN, -RS_Side, MyST, MyST.Resist_IgnorePasssiveDepth, True, MyXML, DS.ProjectInfo)

        End If

        If MyST.UseMaxPassivePressure = True Then
            ' Runs last, so the cap applies to the final resisting pressures, including any left
            ' by the depth trimming.
            Call Resist_LimitMaxPressure(MyN, MyW, RS_Side, MyST.PassiveMaxPressure)

        End If
    End Sub


    ''' <summary>
    ''' Piecewise factor of Hc against H1 and H. It rises linearly from 0 to 1 up to 2*H1/3, stays
    ''' at 1, then falls linearly to 0 at H over the last two thirds of (H - H1). With H = 12 and H1
    ''' = 3, Hc = 1 gives 0.5, Hc = 4 gives 1, and Hc = 9 gives 0.5.
    ''' </summary>
    Public Function FHWA_PER_SINGLE(ByRef H1 As Double, ByRef H As Double, ByRef Hc As Double, ByRef Use50PercentLimit As Boolean) As Double
        Dim KsM As Double
        Try
            ' Zero or negative Hc skips all branches and returns 0.
            If Hc <= 0.0# Then
                KsM = 0.0#
                GoTo SKIP1FWHA
            End If
            If Hc > H Then
                KsM = 0.0#
            ElseIf Hc >= ((2.0# * H1 / 3.0#) + (H / 3.0#)) Then
                KsM = (H - Hc) / (2.0# * (H - H1) / 3.0#)
                If Use50PercentLimit = True Then
                    Dim H_2 As Double = H - ((H - H1) / 3.0#)
                    ' If the depth to excavation bottom (hy) is greater than 2/3 (H-Hy) use straight line to 0.5 (KsM) at H - (H-Hy)/3
                    If Hc >= H_2 Then
                        Dim ksSlope As Double
                        Dim Y1 As Double = H - H_2
                        ksSlope = (H - H_2) / (2.0# * (H - H1) / 3.0#)
                        ksSlope = (1.0 - ksSlope) / Y1
                        KsM = ksSlope * (Hc - H_2) + (H - H_2) / (2.0# * (H - H1) / 3.0#)
                    End If
                Else
                    If Hc >= H Then
                        KsM = 0.0#
                    End If
                End If
            ElseIf Hc >= (2.0# * H1 / 3.0#) And Hc <= H - 2.0 * (H - H1) / 3.0# Then
                KsM = 1.0#
            Else
                ' Rising part below 2*H1/3; with H1 = 3, Hc = 1 gives 1/2 = 0.5.
                KsM = Hc / (2.0# * H1 / 3.0#)
            End If
        Catch ex As Exception
        End Try
SKIP1FWHA:
        ' An exception leaves KsM at the value it held when the exception occurred, and the clamp
        ' then keeps the result at 0 or above.
        KsM = Math.Max(KsM, 0.0#)
        FHWA_PER_SINGLE = KsM
    End Function
    ''' <summary>
    ''' Same shape as FHWA_PER_SINGLE, but the falling part spans 2*Hn/3 below H instead of two
    ''' thirds of (H - H1). With H = 12 and Hn = 6 the factor is 1 at Hc = 8 and 0.5 at Hc = 10.
    ''' </summary>
    Public Function FHWA_PER_MULT(ByRef H1 As Double, ByRef H As Double, ByRef Hn As Double, ByRef Hc As Double, ByRef Use50PercentLimit As Boolean) As Double
        Dim KsM As Double = 1.0#
        Dim H_4 As Double = Hn
        Try

            If Hc <= 0.0# Then
                KsM = 0.0#
                GoTo SKIP1FWHA
            End If
            ' Depths beyond H give 0, as in the single-level version.
            If Hc > H Then
                KsM = 0.0#
            ElseIf Hc >= H - 2.0 * H_4 / 3.0# Then
                ' If Hy > H - ( 2/3(H-Hy) ) then Ks = (H-Hy)/[(2/3)*(H-Hy)]

                If H_4 > 0 Then
                    ' When Hn is zero or negative there is no span to divide by, so the factor
                    ' stays at 1 down to H.
                    KsM = (H - Hc) / (2.0# * H_4 / 3.0#)
                Else
                    KsM = 1.0#
                End If
                If Use50PercentLimit = True Then
                    ' H_2 sits one third of Hn above H, for example 10 for H = 12 and Hn = 6; the
                    ' 0.5 ramp applies only from there down to H.
                    Dim H_2 As Double = H - H_4 / 3.0#
                    ' If the depth to excavation bottom (hy) is greater than 2/3 (H-Hy) use straight line to 0.5 (KsM) at H - (H-Hy)/3
                    If Hc >= H_2 Then
                        Dim m2 As Double
                        ' m2 = (Hn/3) / (2*Hn/3) = 0.5 whatever Hn is.
                        m2 = (H - H_2) / (2.0# * H_4 / 3.0#)
                        ' Runs from 0.5 at H_2 to 1.0 at Hc = H. With H = 12 and Hn = 6, Hc =
                        ' 10.5 gives 0.625.
                        KsM = m2 + (1.0 - m2) * (Hc - H_2) / (H - H_2)
                    End If
                End If

            ElseIf Hc >= ((2.0# * H1 / 3.0#)) And Hc <= H - 2.0 * H_4 / 3.0# Then
                KsM = 1.0#

            ElseIf Hc < (2.0# * H1 / 3.0#) Then
                ' Only reached below 2*H1/3; every Hc that none of these branches catches keeps
                ' the starting value of 1.
                KsM = Hc / (2.0# * H1 / 3.0#)

            End If
        Catch ex As Exception
        End Try
SKIP1FWHA:
        ' Negative results from the formulas are clamped to 0 before returning.
        KsM = Math.Max(KsM, 0.0#)
        FHWA_PER_MULT = KsM
    End Function
End Module
