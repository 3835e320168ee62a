' Runs the simplified stability checks of one retaining wall for one construction stage. It
' gathers soil, water, wave, seismic, support, line, strip, footing and shear key forces from
' helper routines and combines them with partial factors from the stage's soil code. The results
' are a base reaction, horizontal resisting and driving forces, and resisting and driving moments
' about the point (Xc, Yc), which give the resultant location, base stresses, overturning and
' sliding factors, and a second, differently factored set used for bearing capacity. Abutment and
' quay wall components are multiplied by AbutmentWidth to give full-length values, and quay walls
' are corrected for their infill zones. Results are written to R.MyResults, to R's per-stage
' arrays indexed by MyN and to the stage ST, and each step is logged to MyScratch when one is
' supplied.
Partial Module MOD_RT_WALL
    '******************************************************
    Public Sub Calc_RT_Wall_Factors_SIMPLIFIED(ByRef MyN As Integer, ByRef R As RT_Wall, ByRef MyW As WallInstance, ByRef Xwall As Double, ByRef Ywall As Double, _
    ByRef ST As Stage, ByRef GWT As GroundWaterStageData, ByRef MyB As Boring, ByRef MyU As Integer, ByRef MySoils() As Soil, ByRef DS As DesignSection, ByRef DR_Side As Integer, ByRef Windex As Integer, ByRef TempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef CC As ConcreteCode, ByRef UseCustomLineMode As Boolean, ByRef ImpactWindex As Integer, ByRef Wres As WallResults, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep)

        ' Every accumulator is a Double local that starts at 0, so a component that no called
        ' routine fills adds nothing to the totals. For example, the wave terms stay 0 when the
        ' over-pier routine runs.
        Dim Mdr, Mres, FxDR, FXres, Nres, Xresultant As Double
        Dim Xc, Yc As Double
        Dim Zcode, CutOff As Integer
        Dim temp_X
        Dim tBaseTemp

        Dim Mdrive_LoadsY, Mdrive_LoadsX, Mres_LoadsY, Mres_LoadsX As Double
        Dim Mres_SoilY, Mres_SoilX_UP, Mdr_SoilX, Mres_SoilXY, FY_SoilXY As Double
        Dim Mres_WaterY, Mres_WaterX, Mdrive_WaterY, Mdrive_WaterX As Double
        Dim Ndr_Loads, Nres_Loads, Nres_Soil, Nres_Water, Fuplift_Water As Double
        Dim FXres_SoilX, FXdr_SoilX, FXres_Water, FXdr_Water, FXres_Extra, FXdr_Extra As Double
        Dim Fy_RES_Wave, Mres_WaveY, Fy_Up_Wave, Mdr_WaveY, FXdr_Wave, FXres_Wave, M_FX_DR_Wave, M_FX_RES_Wave As Double

        Dim Wwall, Dgrid, XcgWall, YcgWall, MresW As Double
        Dim SurfY, YEdge, FDR_Edge, MDR_Edge, FZdfr_Edge, FZfriction, MRes_Zfriction, YWaterForce As Double

        Dim FXdr_SUP, FXres_Sup, FXres_Sup0, SupAux1, SupAux2, Mdr_SUP, Mres_SUP, Nres_SUP, FXres_Sup1, FXres_Sup2 As Double

        Dim FXdr_EQwall, FY_EQwall, M_EQwall, EQ_axUse, EQ_ayUse As Double
        Dim FXdr_EQsoil, FY_EQsoil, M_EQsoil, FXdr_EQbackface, M_EQbackface As Double
        Dim Wsoil, XcgSoil, YcgSoil As Double

        Dim Mdr_LL, Mres_LL, FxDR_LL, FXres_LL, FZdown_LL, FZup_LL As Double
        Dim Mdr_LP, Mres_LP, FxDR_LP, FXres_LP, FZdown_LP, FZup_LP As Double
        Dim Mdr_FL, Mres_FL, FxDR_FL, FXres_FL, FZdown_FL, FZup_FL As Double
        Dim FXresKey As Double

        Dim Nbase, Mnet, MresTotal As Double
        Dim MYGf3wall, MyGf3BACK As Double
        Dim UnitForce, UnitMoment, UnitsStringNBase As String

        Dim Quay_Delta_MresW, Quay_Delta_Meq, Quay_Delta_FX_EQ, Quay_Delta_FY_EQ, Quay_DeltaW As Double

        Dim XbaseLeft, XbaseRight, Xmin_OT, Xmax_OT, BaseLength, Qbase_Max, Qbase_Min As Double
        Dim PileAux, FXres_Piles, FSpas, FSrot, ShearBase As Double
        Dim Gf6_Soil, Gf6WALL As Double

        Dim Nbase_BC, Mdr_BC, Mnet_BC, Mres_FU, MresTotal_BC, Xresultant_BC, Xmin_BC, Xmax_BC, qMax_BC, qMin_BC As Double
        Dim Xmid_BC, Beff_BC, LoadAngle_BC, FSbear_FU, Qu_FU, Ecc_BC, Btotal_BC, BaseAngleRad As Double
        Dim Xmid_OT, Beff_OT, LoadAngle_OT, FSbear_OT, Qu_OT, Ecc_OT, Btotal_OT As Double
        Dim LdepthQmax_FU, LdepthQmax_OT As Double

        Dim MheelTemp, VheelTemp, MtoeTemp, VtoeTemp
        Dim CalcOK As Boolean

        ' Each log line is guarded by a Nothing check, so passing no ScratchWriter skips all
        ' logging and leaves every calculated value unchanged.
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("* Gravity wall calculations: Overturning, sliding, and bearing for wall : " & Windex & " stage " & MyN & ", " & ST.Name)
        ' DS.AngleFromY is in degrees; for example, 90 becomes π/2 radians. The radian value is
        ' passed to the surcharge and edge-thrust routines.
        Dim Wall_Ang_Rad As Double = DS.AngleFromY * Math.PI / 180

        Zcode = R.x.GetUpperBound(0)
        ' Fills Xc and Yc for the given driving side, and all moments in this routine are taken
        ' about that point. Most lever arms below are measured from Xc or Yc.
        R.SetXcYc(DR_Side, Xc, Yc)

        ' Unconverted concrete unit weight, later passed to the heel and toe routines. Dgrid holds
        ' the converted value used for the self-weight.
        Dim Gconc As Double = P3.Concrete(R.ConcMatIndex).g
        ' Concrete unit weight is converted with ConvG, as the soil densities are (MyU = 1 goes
        ' from pcf to kcf). Any other MyU leaves Dgrid at 0.
        Select Case MyU
            Case 1
                Dgrid = Gconc * DS.ProjectInfo.ConvG
            Case Is >= 2
                Dgrid = Gconc * DS.ProjectInfo.ConvG
        End Select

        'Weight of wall concrete
        Call Calc_RT_Wall_SelfW(R, Wwall, XcgWall, YcgWall, Dgrid, P3.GeneralInfo)
        'Moment by wall
        MresW = Math.Abs(Wwall * (Xc - XcgWall))

        ' When the soil thrust is taken at the back edge, the surcharge and impact-surcharge
        ' preparation is skipped, and the thrust comes from the vertical slice further down.
        If Not R.UseDriveAtBackEdge Then
            'Soil forces resulting from surcharges
            Call RT_Fhorizontal_SurchargesRTline(ST, MyN, MyW, TempUserCode, DS, R, DR_Side, Wall_Ang_Rad, SoilCase1, UseStandardFactorB, StandardFactor, UseCustomLineMode, P3)
            ' The impact surcharge of another wall is applied only when ImpactWindex names a wall
            ' (0 or more) other than this one and that wall is itself an RT wall. That wall's
            ' staging data is the source.
            If ImpactWindex >= 0 And Windex <> ImpactWindex Then
                If DS.MyWall(ImpactWindex).WallType = E_WallType.RT_WALL Then
                    Call CALC_RT_Wall_ImpactSurchargeBearing(MyN, DS.Staging(ImpactWindex).RT_Wal, Wres, ST, Windex, DS, R, MyW, P3)
                End If
            End If
        End If

        ' The moment/force routines receive these totals and the components by name. Mdr and FxDR
        ' are rebuilt from components later, while Mres and Nres from those routines are kept for
        ' Mres_FU, the pile call and the saved results.
        Mres = 0
        Mdr = 0
        FxDR = 0
        FXres = 0
        Xresultant = 0

        ' GeneralType 1 selects the over-pier routine, which is passed no wave arguments, so every
        ' wave term stays 0 for such walls.
        If R.GeneralType = 1 Then
            'This is an overpier calculation and must be unique.
            Call Calc_RT_Wall_M_F_OverPier(MyN, R, ST, DR_Side, Mdr, Mres, FxDR, FXres, Nres, Xresultant, Xc, Yc, MyW, Nres_Soil, Nres_Water, Nres_Loads, Ndr_Loads, Mres_SoilY, Mres_WaterY, Mres_LoadsY, Mdrive_LoadsY, Mres_SoilX_UP, Mres_WaterX, Mres_LoadsX, Mdrive_LoadsX, Mdrive_WaterX, FXres_SoilX, FXdr_SoilX, FXres_Water, FXdr_Water, FXres_Extra, FXdr_Extra, Fuplift_Water, FY_SoilXY, Mres_SoilXY, Mdr_SoilX, Mdrive_WaterY)
        Else
            'Calc moments, forces, and stresses.
            Call Calc_RT_Wall_M_F_Over(MyN, R, ST, DR_Side, Mdr, Mres, FxDR, FXres, Nres, Xresultant, Xc, Yc, MyW, Nres_Soil, Nres_Water, Nres_Loads, Ndr_Loads, Mres_SoilY, Mres_WaterY, Mres_LoadsY, Mdrive_LoadsY, Mres_SoilX_UP, Mres_WaterX, Mres_LoadsX, Mdrive_LoadsX, Mdrive_WaterX, FXres_SoilX, FXdr_SoilX, FXres_Water, FXdr_Water, FXres_Extra, FXdr_Extra, Fuplift_Water, FY_SoilXY, Mres_SoilXY, Mdr_SoilX, Mdrive_WaterY, Fy_RES_Wave, Mres_WaveY, Fy_Up_Wave, Mdr_WaveY, FXdr_Wave, FXres_Wave, M_FX_DR_Wave, M_FX_RES_Wave)
        End If

        'Soil thrust calculated at the back edge of the wall
        If R.UseDriveAtBackEdge Then
            ' The slice for the edge thrust is placed just outside the base: left of x(0) for
            ' DR_Side -1 or 0, and right of x(0) + B for DR_Side 1. Any other DR_Side leaves
            ' temp_X unset.
            Select Case DR_Side
                Case -1, 0
                    temp_X = R.x(0) - 0.0001
                Case 1
                    temp_X = R.x(0) + R.B + 0.0001
            End Select

            ' CutOff is 1 for every pressure method except Coulomb, where it is 0. It is passed as
            ' the first argument of the slice routine.
            CutOff = 1
            If ST.Drive_PressureMethod = PressureMethod.Coulomb Then CutOff = 0
            ' The slice is taken between R.y(0) and this surface elevation at temp_X.
            SurfY = Y_Surface(MyN, temp_X, ST, MyW, R, P3)

            ' Returns the horizontal edge thrust. YEdge, FZdfr_Edge, FXdr_Water and YWaterForce,
            ' used right after, come from the same call.
            FDR_Edge = Fhorizontal_VSliceSoil(CutOff, ST, MyN, temp_X, R.y(0), SurfY, 40, GWT, MyB, MyW, MyU, MySoils, TempUserCode, DS, R, False, YEdge, DR_Side, FZdfr_Edge, Wall_Ang_Rad, SoilCase1, UseStandardFactorB, StandardFactor, UseCustomLineMode, FXdr_Water, YWaterForce, R.MyResults.BackRT(MyN), Wres, P3)
            'Moment due to edge thrust
            MDR_Edge = FDR_Edge * (YEdge - Yc)
            ' Example: FDR_Edge 20 at YEdge 2.5 with Yc 0 gives MDR_Edge 50. The values that carry
            ' into the totals further down are MDR_Edge, FDR_Edge, Mdrive_WaterX and the friction
            ' terms.
            Mdr = MDR_Edge
            FxDR += FDR_Edge
            ' The water thrust's arm is measured from R.y(0), not from Yc. The product is added to
            ' whatever Mdrive_WaterX the moment/force routine already returned.
            Mdrive_WaterX += (YWaterForce - R.y(0)) * FXdr_Water
            ' With this set to 0, the soil thrust enters the driving moment only through MDR_Edge
            ' in this mode.
            Mdr_SoilX = 0
            FZfriction = FZdfr_Edge
            Mdr += Mdrive_WaterX
            ' The vertical wall-friction force takes the full base width R.B as its arm. For
            ' example, FZfriction 5 and B 4 give 20 of resisting moment.
            MRes_Zfriction = FZfriction * R.B
        End If

        'Moments and forces due to supports
        Mres_SUP = 0
        FXres_Sup = 0
        Mdr_SUP = 0
        FXdr_SUP = 0
        ' Support reactions are evaluated with a factor of 1.0. The call returns three alternative
        ' horizontal resisting values, plus the driving force, the moments and the vertical
        ' reaction Nres_SUP.
        Call Calc_RT_Wall_M_F_OverSupports(MyN, R, DS.Supports, DR_Side, Mdr_SUP, Mres_SUP, FXdr_SUP, FXres_Sup0, SupAux1, SupAux2, Nres_SUP, Windex, 1.0, Xc, Yc, MyU, DS.ProjectInfo, FXres_Sup2, FXres_Sup1, P3)

        ' With SupportReactionCase fixed at 1, FXres_Sup1 is the value used. The other two
        ' alternatives are selected only by changing this constant.
        Const SupportReactionCase As Integer = 1
        Select Case SupportReactionCase
            Case 0
                FXres_Sup = FXres_Sup0
            Case 1
                FXres_Sup = FXres_Sup1
            Case 2
                FXres_Sup = FXres_Sup2
        End Select

        ' Stage accelerations are scaled by the code's F_EQ. Both are forced to 0 when the stage
        ' does not use seismic loading, so the wall seismic call then receives zero accelerations.
        EQ_axUse = ST.EQ_ax * TempUserCode.S(0).F_EQ
        EQ_ayUse = ST.EQ_ay * TempUserCode.S(0).F_EQ
        If Not ST.EQ_Use Then
            EQ_axUse = 0.0
            EQ_ayUse = 0.0
        End If

        'Seismic forces on the wall
        M_EQwall = 0.0
        ' Seismic force and moment on the wall mass use the weight and centroid returned by the
        ' self-weight call.
        Call Calc_RT_Wall_EQ(ST, Xc, Yc, Wwall, XcgWall, YcgWall, DR_Side, EQ_axUse, EQ_ayUse, FXdr_EQwall, FY_EQwall, M_EQwall)

        Wsoil = 0
        ' Retained soil weight and centroid are computed on every stage, seismic or not, because
        ' Wsoil is stored in R.Wsoil(MyN) below.
        Call Calc_RT_Wall_RETmass(MyN, R, MyW, ST, Wsoil, XcgSoil, YcgSoil, 0.5, P3)

        If ST.EQ_Use Then
            'Seismic forces on the retained soil
            M_EQsoil = 0.0
            FXdr_EQsoil = 0.0
            ' The same seismic routine as for the wall, now applied to the retained soil mass.
            Call Calc_RT_Wall_EQ(ST, Xc, Yc, Wsoil, XcgSoil, YcgSoil, DR_Side, EQ_axUse, EQ_ayUse, FXdr_EQsoil, FY_EQsoil, M_EQsoil)
            ' Back-face seismic thrust and its moment come from the wall results Wres. Both are
            ' made positive so they add to the driving totals whatever sign the routine returns.
            FXdr_EQbackface = Calc_RT_wall_EQFX(MyN, Wres, Yc, M_EQbackface, False, 0.0)
            FXdr_EQbackface = Math.Abs(FXdr_EQbackface)
            M_EQbackface = Math.Abs(M_EQbackface)
        End If

        R.Wsoil(MyN) = Wsoil
        'Line loads
        Try
            ' Exceptions from the line-load routine are swallowed. A failure leaves the line-load
            ' variables at whatever they held, which is 0 if the routine set nothing.
            Call Calc_RT_Mlineloads(MyN, DS.LineLoads, R, MyW, ST, Xc, Yc, Mdr_LL, Mres_LL, FxDR_LL, FXres_LL, DR_Side, FZdown_LL, FZup_LL, Mdr_LP, Mres_LP, FxDR_LP, FXres_LP, FZdown_LP, FZup_LP, P3)
        Catch ex As Exception
        End Try

        'Strip loads
        If DS.Surcharges.Count <> 0 Then
            ' Strip loads write into the same LL and LP variables used for line loads. This call
            ' is skipped when there are no surcharges.
            Call Calc_RT_WallStripLoads_Mx(MyN, DS.Surcharges, R, ST, Xc, Yc, Mdr_LL, Mres_LL, FxDR_LL, FXres_LL, DR_Side, FZdown_LL, FZup_LL, Mdr_LP, Mres_LP, FxDR_LP, FXres_LP, FZdown_LP, FZup_LP)
        End If

        ' A unit factor is passed to both footing routines, so their loads enter unscaled.
        Dim UNITS_ADJUST_FOOTING As Double = 1.0

        'Footing and building loads on top of the wall
        Try
            ' Footings and buildings share the FL outputs. Each call is wrapped, so a failing one
            ' leaves the FL terms as they were.
            Call Calc_RT_Wall_FootingsOnTop(MyN, P3.Footings, R, MyW, ST, DR_Side, Xc, Yc, Mres_FL, Mdr_FL, FXres_FL, FxDR_FL, FZdown_FL, FZup_FL, UNITS_ADJUST_FOOTING, P3)
        Catch ex As Exception
        End Try
        Try
            Call Calc_RT_Wall_BuildingFootOnTop(MyN, P3.Buildings, R, MyW, ST, DR_Side, Xc, Yc, Mres_FL, Mdr_FL, FXres_FL, FxDR_FL, FZdown_FL, FZup_FL, UNITS_ADJUST_FOOTING, P3)
        Catch ex As Exception
        End Try

        'Shear key resistance
        If R.UseKey Then
            Try
                ' Shear key capacity is later divided by F_RES when it is added to the resisting
                ' force. A failure here leaves FXresKey at 0.
                FXresKey = ShearKeyShearCapacity(MyN, R, DR_Side, MyU, CC, ST.UseWallAxial, P3)
            Catch ex As Exception
            End Try
        End If

        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    ")
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Perform checks for overturning and sliding (partial factors may be included here)")

        ' The gravity partial factors for wall and backfill default to 1.0. They are replaced only
        ' when the soil code asks for custom gravity-wall factors.
        MYGf3wall = 1.0
        MyGf3BACK = 1.0
        Dim SoilCodeInfo As General_SoilCode = Nothing
        Reset_SoilCode(SoilCodeInfo)
        ' SoilCodeInfo is reset and then filled for this stage and soil case, and it supplies most
        ' partial factors below. Some terms still read TempUserCode: F_WaterDR in the moments,
        ' F_Sliding, FS_DriveActive, F_DriveEarth and the Ndr_Loads factor.
        DS.Return_TempUserCode(MyN, SoilCase1, SoilCodeInfo)
        If SoilCodeInfo.S(0).UseCustomGravityWallFactors Then
            MYGf3wall = SoilCodeInfo.S(0).F_gWall_Sliding
            MyGf3BACK = SoilCodeInfo.S(0).F_gBackFill_Sliding
        End If

        ' Unit labels are per unit length. Abutment and quay resistance switches to plain force
        ' units further down.
        UnitForce = " " & P3.GeneralInfo.UnitF & "/" & P3.GeneralInfo.UnitL
        UnitMoment = " " & P3.GeneralInfo.UnitM & "/" & P3.GeneralInfo.UnitL

        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Backfill safety factor: factor_Wbackfill = " & MyGf3BACK)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Wall safety factor: factor_Wwall = " & MYGf3wall)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Favorable temporary load safety factor: F_LVfavor = " & SoilCodeInfo.S(0).F_LVfavor)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Unfavorable temporary load safety factor: F_LV = " & SoilCodeInfo.S(0).F_LV)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Favorable permanent load safety factor: F_LPfavor = " & SoilCodeInfo.S(0).F_LPfavor)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Unfavorable permanent load safety factor: F_LP = " & SoilCodeInfo.S(0).F_LP)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Earthquake safety factor: F_EQ = " & SoilCodeInfo.S(0).F_EQ)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Resisting force on earth safety factor: F_RES = " & SoilCodeInfo.S(0).F_RES)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Water safety factor: F_WaterDR = " & SoilCodeInfo.S(0).F_WaterDR)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    ")

        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    A. Total base reaction calculation: ")
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    All the following loads are unfactored: ")
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Weight of wall, Wwall = " & Math.Round(Wwall, 3) & UnitForce)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Weight of soil, Nres_Soil = " & Math.Round(Nres_Soil, 3) & UnitForce)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Resisting vertical support reaction,  Nres_SUP = " & Math.Round(Nres_SUP, 3) & UnitForce)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Water resistance, Nres_water = " & Math.Round(Nres_Water, 3) & UnitForce)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Water uplift, Fuplift_water = " & Math.Round(Fuplift_Water, 3) & UnitForce)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Total resisting loads Nres_Loads = " & Math.Round(Nres_Loads, 3) & UnitForce)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Total driving loads Ndr_Loads = " & Math.Round(Ndr_Loads, 3) & UnitForce)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Temporary favorable line load (downwards) FZdown_LL = " & Math.Round(FZdown_LL, 3) & UnitForce)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Temporary unfavorable line load (upwards) FZup_LL = " & Math.Round(FZup_LL, 3) & UnitForce)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Permanent favorable line load (downwards) FZdown_LP = " & Math.Round(FZdown_LP, 3) & UnitForce)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Permanent unfavorable line load (upwards) FZup_LP = " & Math.Round(FZup_LP, 3) & UnitForce)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Seismic uplift load due to vertical acceleration (wall) FY_EQwall = " & Math.Round(FY_EQwall, 3) & UnitForce)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Seismic uplift load due to vertical acceleration (soil) FY_EQsoil = " & Math.Round(FY_EQsoil, 3) & UnitForce)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Favorable Footing or building load (downwards) FZdown_FL = " & Math.Round(FZdown_FL, 3) & UnitForce)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Unfavorable Footing or building load (upwards) FZup_FL = " & Math.Round(FZup_FL, 3) & UnitForce)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Vertical force due to inclined active soil action and wall friction  FY_SoilXY = " & Math.Round(FY_SoilXY, 3) & UnitForce)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Vertical force on edge if soil thrust is calculated at end FZdfr_Edge = " & Math.Round(FZdfr_Edge, 3) & UnitForce)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Wave pressure resistance, Fy_RES_wave = " & Math.Round(Fy_RES_Wave, 3) & UnitForce)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Wave pressure uplift, Fy_Up_Wave = " & Math.Round(Fy_Up_Wave, 3) & UnitForce)

        'Total base reaction
        Nbase = Wwall * MYGf3wall + Nres_Soil * MyGf3BACK
        ' Wall and backfill weights are multiplied by their gravity factors, and water uplift is
        ' subtracted. Example with all factors 1: Wwall 50, Nres_Soil 30 and Fuplift_Water 10,
        ' with nothing else, give Nbase 70.
        Nbase += Nres_SUP - Fuplift_Water + Nres_Water
        Nbase += -Fy_Up_Wave + Fy_RES_Wave
        ' Downward loads take the favourable factors and upward loads the unfavourable ones. The
        ' bearing-capacity reaction further down swaps these pairs.
        Nbase += Nres_Loads * SoilCodeInfo.S(0).F_LVfavor - Ndr_Loads * TempUserCode.S(0).F_LVfavor
        Nbase += FZdown_LL * SoilCodeInfo.S(0).F_LVfavor
        Nbase += -FZup_LL * SoilCodeInfo.S(0).F_LV
        Nbase += FZdown_LP * SoilCodeInfo.S(0).F_LPfavor
        Nbase += -FZup_LP * SoilCodeInfo.S(0).F_LP
        ' Seismic vertical forces on wall and soil reduce the reaction and carry both the gravity
        ' factor and F_EQ.
        Nbase += -FY_EQwall * MYGf3wall * SoilCodeInfo.S(0).F_EQ
        Nbase += -FY_EQsoil * MyGf3BACK * SoilCodeInfo.S(0).F_EQ
        Nbase += FZdown_FL * SoilCodeInfo.S(0).F_LPfavor
        Nbase += -FZup_FL * SoilCodeInfo.S(0).F_LP
        Nbase += FY_SoilXY * MyGf3BACK
        ' The edge wall-friction force enters unfactored. It is set only in the back-edge mode, so
        ' it is 0 otherwise.
        Nbase += FZdfr_Edge

        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    *Total base reaction: Nbase = Wwall + Nres_soil + Nres_SUP + Nres_water - Fuplift_water + Nres_Loads - Ndr_Loads + FZdown_LL - FZup_LL + ")
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("                                  + FZdown_LP - FZup_LP - FY_EQwall - FY_EQsoil + FZdown_FL - FZup_FL + FY_SoilXY + FZdfr_Edge = " & Math.Round(Nbase, 3) & UnitForce)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    ")

        ' Vertical components and Nbase are per unit length up to here and are multiplied by
        ' AbutmentWidth to give full-length values. For example, with AbutmentWidth 8, Nbase 70
        ' becomes 560. The log lines above show per-length values.
        If R.GeneralType = RT_WALLTYPE.RT_ABUTMENT Then
            If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    *Retaining wall is abutment with length = " & R.AbutmentWidth & DS.ProjectInfo.UnitL)
            If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    *All forces and moments multiplied by abutment L = " & R.AbutmentWidth & DS.ProjectInfo.UnitL)
            Wwall *= R.AbutmentWidth
            Nres_Soil *= R.AbutmentWidth
            Nres_SUP *= R.AbutmentWidth
            Nres_Water *= R.AbutmentWidth
            Fuplift_Water *= R.AbutmentWidth
            Nres_Loads *= R.AbutmentWidth
            Ndr_Loads *= R.AbutmentWidth
            FZdown_LL *= R.AbutmentWidth
            FZup_LL *= R.AbutmentWidth
            FZdown_LP *= R.AbutmentWidth
            FZup_LP *= R.AbutmentWidth
            FY_EQwall *= R.AbutmentWidth
            FY_EQsoil *= R.AbutmentWidth
            FZdown_FL *= R.AbutmentWidth
            FZup_FL *= R.AbutmentWidth
            FY_SoilXY *= R.AbutmentWidth
            FZdfr_Edge *= R.AbutmentWidth
            Nbase *= R.AbutmentWidth
            Fy_RES_Wave *= R.AbutmentWidth
            Fy_Up_Wave *= R.AbutmentWidth
        End If

        ' Quay walls get the same scaling, followed by a weight change for each infill zone where
        ' infill replaces concrete.
        If R.GeneralType = RT_WALLTYPE.RT_QUAYWALL Then
            If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    *Retaining wall is a quay wall with length = " & R.AbutmentWidth & DS.ProjectInfo.UnitL)
            If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    *All forces and moments multiplied by abutment L = " & R.AbutmentWidth & DS.ProjectInfo.UnitL)
            If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    *Adjustments made for infill areas by considering net weight differences")

            Wwall *= R.AbutmentWidth
            Nres_Soil *= R.AbutmentWidth
            Nres_SUP *= R.AbutmentWidth
            Nres_Water *= R.AbutmentWidth
            Fuplift_Water *= R.AbutmentWidth
            Nres_Loads *= R.AbutmentWidth
            Ndr_Loads *= R.AbutmentWidth
            FZdown_LL *= R.AbutmentWidth
            FZup_LL *= R.AbutmentWidth
            FZdown_LP *= R.AbutmentWidth
            FZup_LP *= R.AbutmentWidth
            FY_EQwall *= R.AbutmentWidth
            FY_EQsoil *= R.AbutmentWidth
            FZdown_FL *= R.AbutmentWidth
            FZup_FL *= R.AbutmentWidth
            FY_SoilXY *= R.AbutmentWidth
            FZdfr_Edge *= R.AbutmentWidth
            Nbase *= R.AbutmentWidth

            'Forces acting down are changed where an infill material replaces concrete
            Dim Rtop As Double = MyW.Top - R.H

            ' Rtop lies R.H below the wall top. The lower of the two stage water levels is used,
            ' unless stage 0 defines a custom water surface for this stage, in which case the
            ' level is read at Xc.
            Dim WaterLevel As Double = Math.Min(ST.Water.Z, ST.Water.Zexc)
            If DS.Staging(0).S(MyN).Water.UseCustomSurface Then WaterLevel = Y_water(MyN, DS.Staging(0).S(MyN).Water, Xc, MyW.X)

            ' MoffSet starts at the wall top and drops by the cap thickness when a cap is used. It
            ' is passed to each zone's weight routine.
            Dim MoffSet As Double = MyW.Top
            If R.UseCap Then MoffSet -= R.h1_cap

            Dim XcgInfill, YcgInfill, YcgConcrete As Double
            For Each Zone As InfillZone In R.InfillZones
                ' Unit weights of water and of the zone's infill material (total and dry) are
                ' converted with ConvG, like the concrete weight.
                Dim GammaW As Double = DS.Staging(0).Water.g * DS.ProjectInfo.ConvG
                Dim GammaTemp As Double = MySoils(Zone.MATindex).gt * DS.ProjectInfo.ConvG
                Dim GammaDry As Double = MySoils(Zone.MATindex).gd * DS.ProjectInfo.ConvG
                ' Gives the infill weight of the zone and its centroid (YcgInfill, XcgInfill) from
                ' the dry and total unit weights, the water level and the water unit weight.
                ' CbaseBlock is the concrete weight for the same zone, with its centroid height.
                Dim WeightCBlock As Double = Zone.WeightAndCentroidEL(MoffSet, Rtop, GammaDry, GammaTemp, WaterLevel, YcgInfill, XcgInfill, MyW.X, GammaW)
                Dim CbaseBlock As Double = Zone.ConcreteWeightAndCentroid(MyW.Top, Rtop, P3.Concrete(R.ConcMatIndex).g * DS.ProjectInfo.ConvG, YcgConcrete)

                ' DeltaW is the infill weight minus the concrete weight, so it is negative when
                ' the infill is lighter. Example: infill 40 and concrete 48 give DeltaW -8; with
                ' |Xc − XcgInfill| = 1.5, the resisting moment changes by -12.
                Dim DeltaW As Double = WeightCBlock - CbaseBlock
                Quay_DeltaW += DeltaW
                Quay_Delta_MresW += DeltaW * Math.Abs(Xc - XcgInfill)
                ' Each zone's seismic correction has two parts. Vertical and horizontal forces are
                ' DeltaW times the stage accelerations. The moment is the vertical part about Xc
                ' plus the horizontal part from each block's centroid height above Yc, signed by
                ' -DR_Side.
                If ST.EQ_Use Then
                    Quay_Delta_FY_EQ += DeltaW * ST.EQ_ay
                    Quay_Delta_FX_EQ += DeltaW * ST.EQ_ax
                    Dim WeightEm As Double = WeightCBlock * (YcgInfill - Yc) - CbaseBlock * (YcgConcrete - Yc)
                    Dim Mdeltax As Double = DeltaW * ST.EQ_ay * Math.Abs(Xc - XcgInfill) + WeightEm * ST.EQ_ax * -DR_Side
                    Quay_Delta_Meq += Mdeltax
                End If
            Next
            ' The vertical seismic correction is added after the width scaling above, so it is not
            ' multiplied by AbutmentWidth.
            If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Adjust EQ uplift load for infill FY_EQwall = " & Math.Round(Quay_Delta_FY_EQ, 3) & DS.ProjectInfo.UnitF)
            FY_EQwall += Quay_Delta_FY_EQ
            If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Seismic uplift load due to vertical acceleration (wall) FY_EQwall = " & Math.Round(FY_EQwall, 3) & DS.ProjectInfo.UnitF)
        End If

        ' Vertical components are stored after any width scaling and infill correction, so
        ' abutment and quay entries are full-length values.
        R.MyResults.Wwall(MyN) = Wwall
        R.MyResults.Nres_Soil(MyN) = Nres_Soil
        R.MyResults.Nres_SUP(MyN) = Nres_SUP
        R.MyResults.Nres_water(MyN) = Nres_Water
        R.MyResults.Fuplift_water(MyN) = Fuplift_Water
        R.MyResults.Nres_Loads(MyN) = Nres_Loads
        R.MyResults.Ndr_Loads(MyN) = Ndr_Loads
        R.MyResults.FZdown_LL(MyN) = FZdown_LL
        R.MyResults.FZup_LL(MyN) = FZup_LL
        R.MyResults.FZdown_LP(MyN) = FZdown_LP
        R.MyResults.FZup_LP(MyN) = FZup_LP
        R.MyResults.FY_EQwall(MyN) = FY_EQwall
        R.MyResults.FY_EQsoil(MyN) = FY_EQsoil
        R.MyResults.FZdown_FL(MyN) = FZdown_FL
        R.MyResults.FZup_FL(MyN) = FZup_FL
        R.MyResults.FY_SoilXY(MyN) = FY_SoilXY
        R.MyResults.FZdfr_Edge(MyN) = FZdfr_Edge
        R.MyResults.Nbase(MyN) = Nbase

        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    B. Total horizontal resistance calculation: ")
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    All the following loads are unfactored: ")
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Horizontal soil resistance FXres_SoilX = " & Math.Round(FXres_SoilX, 3) & UnitForce)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Resisting horizontal support reaction FXres_Sup = " & Math.Round(FXres_Sup, 3) & UnitForce)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Permanent loads favorable component FXres_LP = " & Math.Round(FXres_LP, 3) & UnitForce)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Temporary loads favorable component FXres_LL = " & Math.Round(FXres_LL, 3) & UnitForce)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Resisting force on earth FXresKey = " & Math.Round(FXresKey, 3) & UnitForce)

        UnitsStringNBase = UnitForce

        ' Not binds tighter than And, so this branch handles walls that are neither abutments nor
        ' quay walls, and FXres stays per unit length. The key capacity is reduced by F_RES; for
        ' example, 30 with F_RES 1.5 adds 20.
        If Not R.GeneralType = RT_WALLTYPE.RT_ABUTMENT And Not R.GeneralType = RT_WALLTYPE.RT_QUAYWALL Then
            FXres = FXres_SoilX
            FXres += FXres_Sup
            FXres += FXres_LP * SoilCodeInfo.S(0).F_LPfavor
            FXres += FXres_LL * SoilCodeInfo.S(0).F_LVfavor
            FXres += FXresKey / SoilCodeInfo.S(0).F_RES

            R.MyResults.FXres_SoilX(MyN) = FXres_SoilX
            R.MyResults.FXres_Sup(MyN) = FXres_Sup
            R.MyResults.FXres_LP(MyN) = FXres_LP
            R.MyResults.FXres_LL(MyN) = FXres_LL
            R.MyResults.FXresKey(MyN) = FXresKey
        Else
            'Abutment or quay wall: results for the full length
            UnitsStringNBase = DS.ProjectInfo.UnitF
            FXres = R.AbutmentWidth * FXres_SoilX
            FXres += R.AbutmentWidth * FXres_Sup
            FXres += R.AbutmentWidth * FXres_LP * SoilCodeInfo.S(0).F_LPfavor
            FXres += R.AbutmentWidth * FXres_LL * SoilCodeInfo.S(0).F_LVfavor
            FXres += R.AbutmentWidth * FXresKey / SoilCodeInfo.S(0).F_RES

            R.MyResults.FXres_SoilX(MyN) = R.AbutmentWidth * FXres_SoilX
            R.MyResults.FXres_Sup(MyN) = R.AbutmentWidth * FXres_Sup
            R.MyResults.FXres_LP(MyN) = R.AbutmentWidth * FXres_LP
            R.MyResults.FXres_LL(MyN) = R.AbutmentWidth * FXres_LL
            R.MyResults.FXresKey(MyN) = R.AbutmentWidth * FXresKey
        End If

        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    *Total horizontal resistance: FXres = FXres_SoilX + FXres_SUP + FXres_LP + FXres_LL FXresKey = " & Math.Round(FXres, 3) & UnitsStringNBase)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    ")

        ' Stored before the pile resistance is added further down. R.MyResults.FXres therefore
        ' excludes FXres_Piles, while R.FXres saved at the end includes it.
        R.MyResults.FXres(MyN) = FXres

        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    C. Total horizontal driving force calculation: ")
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    All the following loads are unfactored: ")
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Horizontal driving soil force FXdr_SoilX = " & Math.Round(FXdr_SoilX, 3) & UnitForce)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Edge soil force FDR_Edge = " & Math.Round(FDR_Edge, 3) & UnitForce)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Driving water component FXdr_Water = " & Math.Round(FXdr_Water, 3) & UnitForce)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Resisting water component FXres_Water = " & Math.Round(FXres_Water, 3) & UnitForce)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Seismic load due to horizontal acceleration (wall) FXdr_EQwall = " & Math.Round(FXdr_EQwall, 3) & UnitForce)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Seismic load due to horizontal acceleration (backfill) FXdr_EQsoil = " & Math.Round(FXdr_EQsoil, 3) & UnitForce)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Seismic load due to horizontal acceleration (soil) FXdr_EQbackface = " & Math.Round(FXdr_EQbackface, 3) & UnitForce)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Unfavorable Footing or building load (horizontal) FxDR_FL = " & Math.Round(FxDR_FL, 3) & UnitForce)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Permanent load due to line loads horizontal (unfavorable) FxDR_LP = " & Math.Round(FxDR_LP, 3) & UnitForce)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Variable load due to line loads horizontal (unfavorable) FxDR_LL = " & Math.Round(FxDR_LL, 3) & UnitForce)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Driving horizontal support reaction FXdr_SUP = " & Math.Round(FXdr_SUP, 3) & UnitForce)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Driving wave component FXdr_Wave = " & Math.Round(FXdr_Wave, 3) & UnitForce)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Resisting water component FXres_Wave = " & Math.Round(FXres_Wave, 3) & UnitForce)

        ' Horizontal components are scaled only after being logged. The log shows per-length
        ' values, while the totals and stored results are full-length.
        If R.GeneralType = RT_WALLTYPE.RT_ABUTMENT Or R.GeneralType = RT_WALLTYPE.RT_QUAYWALL Then
            FXdr_SoilX *= R.AbutmentWidth
            FDR_Edge *= R.AbutmentWidth
            FXdr_Water *= R.AbutmentWidth
            FXres_Water *= R.AbutmentWidth
            FXdr_EQwall *= R.AbutmentWidth
            FXdr_EQsoil *= R.AbutmentWidth
            FXdr_EQbackface *= R.AbutmentWidth
            FxDR_FL *= R.AbutmentWidth
            FxDR_LP *= R.AbutmentWidth
            FxDR_LL *= R.AbutmentWidth
            FXdr_SUP *= R.AbutmentWidth
            FXdr_Wave *= R.AbutmentWidth
            FXres_Wave *= R.AbutmentWidth
        End If

        ' The horizontal infill correction, like the vertical one, is added after scaling.
        If R.GeneralType = RT_WALLTYPE.RT_QUAYWALL Then
            If Not MyScratch Is Nothing Then MyScratch.WriteMSG("   FXdrive.EQwall reduced for quay wall infill Quay_Delta_FX_EQ: = " & Math.Round(Quay_Delta_FX_EQ, 3) & DS.ProjectInfo.UnitF)
            FXdr_EQwall += Quay_Delta_FX_EQ
            If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Revised seismic load due to horizontal acceleration (wall) FXdr_EQwall = " & Math.Round(FXdr_EQwall, 3) & DS.ProjectInfo.UnitF)
        End If

        'Total horizontal driving force
        FxDR = FXdr_SoilX
        ' Net water and wave thrusts (driving minus resisting) take F_WaterDR, and seismic terms
        ' take F_EQ, with the backfill term also taking the backfill gravity factor. Permanent
        ' loads take F_LP, and variable loads and the driving support reaction take F_LV. Example:
        ' FXdr_SoilX 40 plus water 15 − 5 with F_WaterDR 1.1 gives 51 before the other terms.
        FxDR += FDR_Edge
        FxDR += (FXdr_Water - FXres_Water) * SoilCodeInfo.S(0).F_WaterDR
        FxDR += (FXdr_Wave - FXres_Wave) * SoilCodeInfo.S(0).F_WaterDR
        FxDR += FXdr_EQwall * SoilCodeInfo.S(0).F_EQ
        FxDR += FXdr_EQsoil * MyGf3BACK * SoilCodeInfo.S(0).F_EQ
        FxDR += FXdr_EQbackface * SoilCodeInfo.S(0).F_EQ
        FxDR += FxDR_FL * SoilCodeInfo.S(0).F_LP
        FxDR += FxDR_LP * SoilCodeInfo.S(0).F_LP
        FxDR += FxDR_LL * SoilCodeInfo.S(0).F_LV
        FxDR += FXdr_SUP * SoilCodeInfo.S(0).F_LV

        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    *Total horizontal driving force: FxDR = FXdr_SoilX + FDR_Edge + FXdr_Water - FXres_Water + FXdr_EQwall +")
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    + FXdr_EQbackface + FxDR_FL + FxDR_LP + FxDR_LL + FXdr_SUP = " & Math.Round(FxDR, 3) & UnitForce)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    ")

        R.MyResults.FXdr_SoilX(MyN) = FXdr_SoilX
        R.MyResults.FDR_Edge(MyN) = FDR_Edge
        R.MyResults.FXdr_Water(MyN) = FXdr_Water
        R.MyResults.FXres_Water(MyN) = FXres_Water
        R.MyResults.FXdr_EQwall(MyN) = FXdr_EQwall
        R.MyResults.FXdr_EQbackface(MyN) = FXdr_EQbackface
        R.MyResults.FxDR_FL(MyN) = FxDR_FL
        R.MyResults.FxDR_LP(MyN) = FxDR_LP
        R.MyResults.FxDR_LL(MyN) = FxDR_LL
        R.MyResults.FXdr_SUP(MyN) = FXdr_SUP
        R.MyResults.FxDR(MyN) = FxDR

        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    D. Total resisting moment calculation: ")
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    All the following loads are unfactored: ")
        ' MresW is |Wwall × (Xc − XcgWall)|, so the wall weight counts as resisting on either
        ' driving side. For example, Wwall 50 with an arm of 1.2 gives 60.
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Wall resisting moment MresW = " & Math.Round(MresW, 3) & UnitMoment)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Soil resisting moment Mres_SoilY = " & Math.Round(Mres_SoilY, 3) & UnitMoment)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Inclined soil resisting moment Mres_SoilXY = " & Math.Round(Mres_SoilXY, 3) & UnitMoment)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Horizontal favorable loads moment Mres_LoadsX = " & Math.Round(Mres_LoadsX, 3) & UnitMoment)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Vertical favorable loads moment Mres_LoadsY = " & Math.Round(Mres_LoadsY, 3) & UnitMoment)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Favorable moment or building load moment Mres_FL = " & Math.Round(Mres_FL, 3) & UnitMoment)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Favorable variable line load moment Mres_LL = " & Math.Round(Mres_LL, 3) & UnitMoment)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Favorable permanent line load moment Mres_LP = " & Math.Round(Mres_LP, 3) & UnitMoment)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Favorable vertical soil friction moment MRes_Zfriction = " & Math.Round(MRes_Zfriction, 3) & UnitMoment)

        ' Resisting moments follow the same per-length to full-length scaling for abutments and
        ' quay walls.
        If R.GeneralType = RT_WALLTYPE.RT_ABUTMENT Or R.GeneralType = RT_WALLTYPE.RT_QUAYWALL Then
            MresW *= R.AbutmentWidth
            Mres_SoilY *= R.AbutmentWidth
            Mres_SoilX_UP *= R.AbutmentWidth
            Mres_SoilXY *= R.AbutmentWidth
            Mres_LoadsX *= R.AbutmentWidth
            Mres_LoadsY *= R.AbutmentWidth
            Mres_FL *= R.AbutmentWidth
            Mres_LL *= R.AbutmentWidth
            Mres_LP *= R.AbutmentWidth
            MRes_Zfriction *= R.AbutmentWidth
        End If

        If R.GeneralType = RT_WALLTYPE.RT_QUAYWALL Then
            'Add moment change caused by the infill
            If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Wall resisting moment adjusted for infill Quay_Delta_MresW = " & Math.Round(Quay_Delta_MresW, 3) & DS.ProjectInfo.UnitM)
            ' The infill moment change is added after scaling. It is negative when the infill is
            ' lighter than the concrete it replaces.
            MresW += Quay_Delta_MresW
            If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Wall resisting moment MresW = " & Math.Round(MresW, 3) & DS.ProjectInfo.UnitM)
        End If

        'Total resisting moment
        MresTotal = MresW * MYGf3wall
        ' Wall and backfill moments take the gravity factors, and Mres_SoilX_UP enters unfactored.
        ' Favourable loads take F_LVfavor or F_LPfavor, and the edge friction and support moments
        ' enter unfactored.
        MresTotal += Mres_SoilY * MyGf3BACK
        MresTotal += Mres_SoilXY * MyGf3BACK
        MresTotal += Mres_SoilX_UP * 1.0
        MresTotal += (Mres_LoadsX + Mres_LoadsY) * SoilCodeInfo.S(0).F_LVfavor
        MresTotal += Mres_FL * SoilCodeInfo.S(0).F_LPfavor
        MresTotal += Mres_LL * SoilCodeInfo.S(0).F_LVfavor
        MresTotal += Mres_LP * SoilCodeInfo.S(0).F_LPfavor
        MresTotal += MRes_Zfriction
        MresTotal += Mres_SUP

        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    *Total resisting moment: MresTotal = MresW + Mres_SoilY + Mres_SoilXY + Mres_LoadsX + Mres_LoadsY +")
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    + Mres_FL + Mres_LL + Mres_LP + MRes_Zfriction = " & Math.Round(MresTotal, 3) & UnitMoment)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    ")

        R.MyResults.MresW(MyN) = MresW
        R.MyResults.Mres_SoilY(MyN) = Mres_SoilY
        R.MyResults.Mres_SoilXY(MyN) = Mres_SoilXY
        R.MyResults.Mres_LoadsX(MyN) = Mres_LoadsX
        R.MyResults.Mres_LoadsY(MyN) = Mres_LoadsY
        R.MyResults.Mres_FL(MyN) = Mres_FL
        R.MyResults.Mres_LL(MyN) = Mres_LL
        R.MyResults.Mres_LP(MyN) = Mres_LP
        R.MyResults.MRes_Zfriction(MyN) = MRes_Zfriction
        R.MyResults.MresTotal(MyN) = MresTotal

        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    E. Total driving moment calculation: ")
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    All the following loads are unfactored: ")
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Soil driving moment Mdr_SoilX = " & Math.Round(Mdr_SoilX, 3) & UnitMoment)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Horizontal driving water Mdrive_WaterX = " & Math.Round(Mdrive_WaterX, 3) & UnitMoment)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Vertical driving water Mdrive_WaterY = " & Math.Round(Mdrive_WaterY, 3) & UnitMoment)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Horizontal resisting water Mres_WaterX = " & Math.Round(Mres_WaterX, 3) & UnitMoment)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Vertical resisting water Mres_WaterY = " & Math.Round(Mres_WaterY, 3) & UnitMoment)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Moment due to seismic acceleration (soil) M_EQsoil = " & Math.Round(M_EQsoil, 3) & UnitMoment)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Moment due to seismic acceleration (wall) M_EQwall = " & Math.Round(M_EQwall, 3) & UnitMoment)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Moment due to seismic acceleration (backfill) M_EQbackface = " & Math.Round(M_EQbackface, 3) & UnitMoment)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Permanent moment or building load moment Mdr_FL = " & Math.Round(Mdr_FL, 3) & UnitMoment)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Unfavorable variable line load moment Mdr_LL = " & Math.Round(Mdr_LL, 3) & UnitMoment)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Unfavorable permanent line load moment Mdr_LP = " & Math.Round(Mdr_LP, 3) & UnitMoment)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Horizontal unfavorable loads moment Mdrive_LoadsX = " & Math.Round(Mdrive_LoadsX, 3) & UnitMoment)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Vertical unfavorable loads moment Mdrive_LoadsY = " & Math.Round(Mdrive_LoadsY, 3) & UnitMoment)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Edge moment MDR_Edge = " & Math.Round(MDR_Edge, 3) & UnitMoment)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Vertical resisting moment due to wave Mres_WaveY = " & Math.Round(Mres_WaveY, 3) & UnitMoment)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Vertical driving moment due to wave Mdr_WaveY = " & Math.Round(Mdr_WaveY, 3) & UnitMoment)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Horizontal driving moment due to wave M_FX_DR_Wave = " & Math.Round(M_FX_DR_Wave, 3) & UnitMoment)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Horizontal resisting moment due to wave M_FX_RES_Wave = " & Math.Round(M_FX_RES_Wave, 3) & UnitMoment)

        ' Driving moments, including the wave moment terms, are scaled the same way.
        If R.GeneralType = RT_WALLTYPE.RT_ABUTMENT Or R.GeneralType = RT_WALLTYPE.RT_QUAYWALL Then
            Mdr_SoilX *= R.AbutmentWidth
            Mdrive_WaterX *= R.AbutmentWidth
            Mdrive_WaterY *= R.AbutmentWidth
            Mres_WaterX *= R.AbutmentWidth
            Mres_WaterY *= R.AbutmentWidth
            M_EQsoil *= R.AbutmentWidth
            M_EQwall *= R.AbutmentWidth
            M_EQbackface *= R.AbutmentWidth
            Mdr_FL *= R.AbutmentWidth
            Mdr_LL *= R.AbutmentWidth
            Mdr_LP *= R.AbutmentWidth
            Mdrive_LoadsX *= R.AbutmentWidth
            Mdrive_LoadsY *= R.AbutmentWidth
            MDR_Edge *= R.AbutmentWidth
            M_FX_DR_Wave *= R.AbutmentWidth
            M_FX_RES_Wave *= R.AbutmentWidth
            Mdr_WaveY *= R.AbutmentWidth
            Mres_WaveY *= R.AbutmentWidth
        End If

        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Adjust wall seismic moment for infill Quay_Delta_Meq = " & Math.Round(Quay_Delta_Meq, 3) & DS.ProjectInfo.UnitM)
        ' Quay_Delta_Meq only receives values inside the quay infill loop, so for other walls this
        ' adds 0.
        M_EQwall += Quay_Delta_Meq
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Moment due to seismic acceleration (wall) M_EQwall = " & Math.Round(M_EQwall, 3) & DS.ProjectInfo.UnitM)

        'Total driving moment
        Mdr = Mdr_SoilX
        ' Mdr is rebuilt from components here. Net water and wave moments use TempUserCode's
        ' F_WaterDR, seismic moments use F_EQ with the gravity factors on soil and wall, and loads
        ' use F_LP or F_LV. MDR_Edge is added unfactored.
        Mdr += (Mdrive_WaterX + Mdrive_WaterY - Mres_WaterX - Mres_WaterY) * TempUserCode.S(0).F_WaterDR
        Mdr += (M_FX_DR_Wave + Mdr_WaveY - M_FX_RES_Wave - Mres_WaveY) * TempUserCode.S(0).F_WaterDR
        Mdr += M_EQsoil * MyGf3BACK * SoilCodeInfo.S(0).F_EQ
        Mdr += M_EQwall * MYGf3wall * SoilCodeInfo.S(0).F_EQ
        Mdr += M_EQbackface * SoilCodeInfo.S(0).F_EQ
        Mdr += Mdr_FL * SoilCodeInfo.S(0).F_LP
        Mdr += Mdr_LL * SoilCodeInfo.S(0).F_LV
        Mdr += Mdr_LP * SoilCodeInfo.S(0).F_LP
        Mdr += (Mdrive_LoadsX + Mdrive_LoadsY) * SoilCodeInfo.S(0).F_LV
        Mdr += MDR_Edge

        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    *Total driving moment: Mdr = Mdr_SoilX + Mdrive_WaterX + Mdrive_WaterY - Mres_WaterX - Mres_WaterY +")
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("   + M_FX_DR_Wave + MDR_waveUP - M_FX_RES_Wave - Mres_waveY+")
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    + M_EQsoil + M_EQwall + M_EQbackface + Mdr_FL + Mdr_LL + Mdr_LP + Mdrive_LoadsX + Mdrive_LoadsY + MDR_Edge = " & Math.Round(Mdr, 3) & UnitMoment)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    ")

        R.MyResults.Mdr_SoilX(MyN) = Mdr_SoilX
        R.MyResults.Mdrive_WaterX(MyN) = Mdrive_WaterX
        R.MyResults.Mdrive_WaterY(MyN) = Mdrive_WaterY
        R.MyResults.Mres_WaterX(MyN) = Mres_WaterX
        R.MyResults.Mres_WaterY(MyN) = Mres_WaterY
        R.MyResults.M_EQsoil(MyN) = M_EQsoil
        R.MyResults.M_EQwall(MyN) = M_EQwall
        R.MyResults.M_EQbackface(MyN) = M_EQbackface
        R.MyResults.Mdr_FL(MyN) = Mdr_FL
        R.MyResults.Mdr_LL(MyN) = Mdr_LL
        R.MyResults.Mdr_LP(MyN) = Mdr_LP
        R.MyResults.Mdrive_LoadsX(MyN) = Mdrive_LoadsX
        R.MyResults.Mdrive_LoadsY(MyN) = Mdrive_LoadsY
        R.MyResults.MDR_Edge(MyN) = MDR_Edge
        R.MyResults.Mdr(MyN) = Mdr

        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    F. Net moment calculation: ")
        ' Mnet is positive when the factored resisting moment exceeds the factored driving moment.
        Mnet = MresTotal - Mdr

        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    *Total net moment: Mnet = MresTotal - Mdr = " & Math.Round(Mnet, 3) & UnitMoment)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    ")

        R.MyResults.Mnet(MyN) = Mnet
        'Location of the resultant on the base
        If Not Nbase = 0 Then
            ' The resultant lies Mnet / Nbase from Xc. Example: Xc 2, Mnet 30 and Nbase 20 give
            ' Xresultant 0.5. With no base reaction, the resultant is placed at Xc.
            Xresultant = Xc - Mnet / Nbase
        Else
            Xresultant = Xc
        End If

        ' Gives the base end coordinates. BaseLength is their difference, and they also serve as
        ' the limits for both bearing evaluations.
        R.SetBaseXlimits(XbaseLeft, XbaseRight)
        Xmin_OT = XbaseLeft
        Xmax_OT = XbaseRight
        BaseLength = XbaseRight - XbaseLeft
        ' Base stresses for the overturning and sliding combination. The maximum is returned, and
        ' the minimum comes back in Qbase_Min.
        Qbase_Max = Calc_RT_Wall_BaseStresses(MyN, R, ST, DR_Side, Mdr, MresTotal, Nbase, Xresultant, Xc, Yc, Xmin_OT, Xmax_OT, Qbase_Min, BaseLength, MyScratch, P3.GeneralInfo)

        'Factor of safety for overturning
        Try
            ' Example: MresTotal 300 and Mdr 100 give FSrot 3. With Doubles, a zero Mdr gives
            ' Infinity (or NaN when both are 0) rather than an exception.
            FSrot = MresTotal / Mdr
            ST.ToeFSrot = FSrot
        Catch ex As Exception
            ST.ToeFSrot = 0
        End Try
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    ** The partial safety factor against overturning is: FSrot = MresTotal / Mdr = " & Math.Round(ST.ToeFSrot, 3))

        'Pile and support reactions
        Try
            ' Piles and supports receive the net moment Mres − Mdr and the net horizontal force
            ' FxDR − FXres. Their horizontal resistance, set to 0 if the call fails, is added to
            ' FXres as a positive value.
            Call Calculate_PierType_SupportReactions(MyN, R, MyW, DS, ST, MyB, MySoils, TempUserCode, DS.Supports, Mres - Mdr, Nbase, FxDR - FXres, PileAux, DR_Side, Windex, MyU, GWT, FXres_Piles, UseCustomLineMode, Wres, MyScratch, P3)
        Catch ex As Exception
            FXres_Piles = 0
        End Try
        FXres += Math.Abs(FXres_Piles)

        'Factor of safety for sliding
        Try
            ' Base shear resistance is scaled to full length for abutments and quay walls, then
            ' divided by F_Sliding. Example: 60 with F_Sliding 1.2 gives 50; with FXres 25 and
            ' FxDR 50, FSpas is 1.5. A failure records -1.
            ShearBase = Calc_RT_Wall_BaseShear(MyN, R, ST, True, MyW)
            If R.GeneralType = RT_WALLTYPE.RT_ABUTMENT Or R.GeneralType = RT_WALLTYPE.RT_QUAYWALL Then ShearBase *= R.AbutmentWidth

            If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    ")
            If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    The base shear (unfactored) is: BaseShear = " & Math.Round(ShearBase, 3))

            ShearBase /= TempUserCode.S(0).F_Sliding
            FSpas = (ShearBase + FXres) / FxDR
            ST.ToeFSpas = FSpas
        Catch ex As Exception
            ST.ToeFSpas = -1
        End Try

        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    ** The partial safety factor against sliding is: FSpas = (BaseShear + FxRes) / FxDR = " & Math.Round(ST.ToeFSpas, 3))

        R.MyResults.qMax(MyN) = Qbase_Max
        R.MyResults.qMin(MyN) = Qbase_Min
        R.MyResults.FSrot(MyN) = ST.ToeFSrot
        R.MyResults.FSpas(MyN) = ST.ToeFSpas

        Try
            ' FSembed is the smaller of the sliding and overturning factors, and the stage fails
            ' when it is below 1.0. HasFailed is decided here, before the bearing factor is folded
            ' into ToeFS at the end.
            ST.ToeFSembed = Math.Min(ST.ToeFSpas, ST.ToeFSrot)
            If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    ")
            If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    ** The embedment safety factor is: FSembed =  Min(FSpas, FSrot) =  " & Math.Round(ST.ToeFSembed, 3))
            If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    ")

            ST.ToeFS = ST.ToeFSembed
            If ST.ToeFS < 1.0 Then ST.HasFailed = True Else ST.HasFailed = False
        Catch ex As Exception
        End Try

        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    ")
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Perform checks for bearing capacity (partial factors may be included here)")

        ' Bearing uses its own gravity factors. Both default to F_LP and are replaced by the
        ' custom bearing factors when the soil code asks for them.
        Gf6_Soil = SoilCodeInfo.S(0).F_LP
        Gf6WALL = SoilCodeInfo.S(0).F_LP
        If SoilCodeInfo.S(0).UseCustomGravityWallFactors Then
            Gf6_Soil = SoilCodeInfo.S(0).F_gBackFill_Bearing
            Gf6WALL = SoilCodeInfo.S(0).F_gWall_Bearing
        End If

        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    ")
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Backfill safety factor: factor_Wbackfill = " & Gf6_Soil)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Wall safety factor: factor_Wwall = " & Gf6WALL)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    ")

        ' Mres_FU adds to the routine's Mres the extra (F_LP − 1) share of the wall moment, plus
        ' the support, friction, line-load and footing resisting moments. It is used only as the
        ' saved R.Mres_FU.
        Mres_FU = Mres + MresW * (TempUserCode.S(0).F_LP - 1.0) + Mres_SUP + MRes_Zfriction + Mres_LL + Mres_FL

        'Base reaction for the bearing capacity calculations
        Nbase_BC = Wwall * Gf6WALL + Nres_Soil * Gf6_Soil
        ' Nbase_BC swaps the factor pairs used for Nbase: downward loads now take F_LV or F_LP,
        ' and upward loads take the favourable factors. Seismic uplift takes F_EQ without a
        ' gravity factor.
        Nbase_BC += Nres_SUP - Fuplift_Water + Nres_Water
        Nbase_BC += Nres_Loads * SoilCodeInfo.S(0).F_LV - Ndr_Loads * TempUserCode.S(0).F_LVfavor
        Nbase_BC += FZdown_LL * SoilCodeInfo.S(0).F_LV
        Nbase_BC += -FZup_LL * SoilCodeInfo.S(0).F_LVfavor
        Nbase_BC += FZdown_LP * SoilCodeInfo.S(0).F_LP
        Nbase_BC += -FZup_LP * SoilCodeInfo.S(0).F_LPfavor
        Nbase_BC += -FY_EQwall * SoilCodeInfo.S(0).F_EQ
        Nbase_BC += -FY_EQsoil * SoilCodeInfo.S(0).F_EQ
        Nbase_BC += FZdown_FL * SoilCodeInfo.S(0).F_LP
        Nbase_BC += -FZup_FL * SoilCodeInfo.S(0).F_LPfavor
        Nbase_BC += FY_SoilXY * Gf6_Soil
        ' The edge friction force, unfactored in Nbase, is factored here by FS_DriveActive when
        ' the code sets a custom value, and by F_DriveEarth otherwise. Its moment below follows
        ' the same choice.
        If TempUserCode.S(0).UseCustomFS_DriveActive Then
            Nbase_BC += FZdfr_Edge * TempUserCode.S(0).FS_DriveActive
        Else
            Nbase_BC += FZdfr_Edge * TempUserCode.S(0).F_DriveEarth
        End If

        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    *Total base reaction (for the bearing capacity calculations): Nbase = Wwall + Nres_soil + Nres_SUP + Nres_water - Fuplift_water + Nres_Loads - Ndr_Loads + ")
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("                                                                 + FZdown_LL - FZup_LL + FZdown_LP - FZup_LP - FY_EQwall - FY_EQsoil + FZdown_FL - FZup_FL +")
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("                                                                 + FY_SoilXY + FZdfr_Edge = " & Math.Round(Nbase_BC, 3) & UnitForce)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    ")

        'Resisting moment for the bearing capacity calculations
        MresTotal_BC = MresW * Gf6WALL
        ' The bearing resisting moment uses the bearing gravity factors and the unfavourable load
        ' factors, and adds the support moment unfactored.
        MresTotal_BC += Mres_SoilY * Gf6_Soil
        MresTotal_BC += Mres_SoilXY * Gf6_Soil
        MresTotal_BC += (Mres_LoadsX + Mres_LoadsY) * SoilCodeInfo.S(0).F_LV
        MresTotal_BC += Mres_FL * SoilCodeInfo.S(0).F_LP
        MresTotal_BC += Mres_LL * SoilCodeInfo.S(0).F_LV
        MresTotal_BC += Mres_LP * SoilCodeInfo.S(0).F_LP
        MresTotal_BC += Mres_SUP
        If TempUserCode.S(0).UseCustomFS_DriveActive Then
            MresTotal_BC += MRes_Zfriction * TempUserCode.S(0).FS_DriveActive
        Else
            MresTotal_BC += MRes_Zfriction * TempUserCode.S(0).F_DriveEarth
        End If

        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    *Total resisting moment (for the bearing capacity calculations): MresTotal = MresW + Mres_SoilY + Mres_SoilXY + Mres_LoadsX + Mres_LoadsY + Mres_FL + ")
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("                                                                                + Mres_LL + Mres_LP + MRes_Zfriction = " & Math.Round(MresTotal_BC, 3) & UnitMoment)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    ")

        'Driving moment for the bearing capacity calculations
        Mdr_BC = Mdr_SoilX
        ' Uses the same terms as Mdr, except that seismic moments take F_EQ alone and the support
        ' driving moment Mdr_SUP is added.
        Mdr_BC += (Mdrive_WaterX + Mdrive_WaterY - Mres_WaterX - Mres_WaterY) * TempUserCode.S(0).F_WaterDR
        Mdr_BC += (M_FX_DR_Wave + Mdr_WaveY - M_FX_RES_Wave - Mres_WaveY) * TempUserCode.S(0).F_WaterDR
        Mdr_BC += M_EQsoil * SoilCodeInfo.S(0).F_EQ
        Mdr_BC += M_EQwall * SoilCodeInfo.S(0).F_EQ
        Mdr_BC += M_EQbackface * SoilCodeInfo.S(0).F_EQ
        Mdr_BC += Mdr_FL * SoilCodeInfo.S(0).F_LP
        Mdr_BC += Mdr_LL * SoilCodeInfo.S(0).F_LV
        Mdr_BC += Mdr_LP * SoilCodeInfo.S(0).F_LP
        Mdr_BC += (Mdrive_LoadsX + Mdrive_LoadsY) * SoilCodeInfo.S(0).F_LV
        Mdr_BC += MDR_Edge
        Mdr_BC += Mdr_SUP

        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    *Total driving moment (for the bearing capacity calculations): Mdr = Mdr_SoilX + Mdrive_WaterX + Mdrive_WaterY - Mres_WaterX - Mres_WaterY + M_EQsoil + M_EQwall + ")
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("                                                                        + M_EQbackface + Mdr_FL + Mdr_LL + Mdr_LP + Mdrive_LoadsX + Mdrive_LoadsY + MDR_Edge = " & Math.Round(Mdr_BC, 3) & UnitMoment)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    ")

        Mnet_BC = MresTotal_BC - Mdr_BC
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    *Total net moment: Mnet = MresTotal - Mdr = " & Math.Round(Mnet_BC, 3) & UnitMoment)
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    ")

        ' Same resultant rule as before, now with the bearing totals; it falls back to Xc when
        ' Nbase_BC is 0.
        If Not Nbase_BC = 0 Then
            Xresultant_BC = Xc - Mnet_BC / Nbase_BC
        Else
            Xresultant_BC = Xc
        End If
        Xmin_BC = XbaseLeft
        Xmax_BC = XbaseRight

        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Base stress(for the bearing capacity calculations)")
        If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    ")

        R.MyResults.Nbase_BC(MyN) = Nbase_BC
        R.MyResults.MresTotal_BC(MyN) = MresTotal_BC
        R.MyResults.Mdr_BC(MyN) = Mdr_BC
        ' Base stresses for the bearing combination. qMax_BC is the stress that FSbear_FU is
        ' measured against.
        qMax_BC = Calc_RT_Wall_BaseStresses(MyN, R, ST, DR_Side, Mdr_BC, MresTotal_BC, Nbase_BC, Xresultant_BC, Xc, Yc, Xmin_BC, Xmax_BC, qMin_BC, BaseLength, MyScratch, P3.GeneralInfo)
        R.MyResults.qMax_BC(MyN) = qMax_BC

        FSbear_FU = 0
        ' The average base angle is taken for the stage's own DR_Side and is shared by both
        ' bearing evaluations.
        BaseAngleRad = RT_WAll_FindAverageBaseAngleRad(R, ST.DR_Side)
        FSbear_OT = 0

        ' Abutments on piles skip both shallow bearing evaluations. ST.FS_Bearing is then not
        ' updated by this routine and keeps whatever value it already had.
        If R.GeneralType = RT_WALLTYPE.RT_ABUTMENT And R.Piles.Count > 0 Then
            If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Reported bearing capacity safety factor will be based solely on pile capacities")
        Else
            If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Calculation of Bearing capacity safety factor (Bearing capacity critical combinations))")
            If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    ")

            Try
                'Effective base width from the eccentricity of the resultant
                Xmid_BC = 0.5 * (Xmax_BC + Xmin_BC)
                ' Ecc = Btotal/2 − Mnet_BC/Nbase_BC and Beff = Btotal − 2·Ecc. Example: Btotal 4,
                ' Mnet_BC 30 and Nbase_BC 20 give Ecc 0.5 and Beff 3. A Beff of 0 or less throws
                ' to the catch, which sets FSbear_FU to 0.
                Btotal_BC = Math.Abs(Xmax_BC - Xmin_BC)
                Ecc_BC = Btotal_BC / 2 - (MresTotal_BC - Mdr_BC) / Nbase_BC
                Beff_BC = Btotal_BC - 2 * Ecc_BC
                If Beff_BC <= 0 Then Throw New Exception()

                'Load inclination in degrees
                If Not Nbase = 0 Then LoadAngle_BC = Math.Atan(Math.Abs(FxDR / Nbase_BC)) * 180 / Math.PI Else LoadAngle_BC = 0
                ' The load angle above is atan(|FxDR / Nbase_BC|) in degrees; for example, 10 over
                ' 10 gives 45°. The depth input is the net horizontal force |FxDR − FXres|.
                LdepthQmax_FU = Math.Abs(FxDR - FXres)

                ' Ultimate bearing for the bearing combination, using Beff and the net horizontal
                ' force. The overturning call below passes True instead of False in the argument
                ' after MyU.
                Qu_FU = RT_Wall_BearingCapacity_qU(MyN, Xmid_BC, Btotal_BC, R.y(0), -0.51 * DR_Side, MyW, R, LoadAngle_BC, True, False, ST, GWT, MySoils, MyB, TempUserCode, DS, MyU, False, UseCustomLineMode, Beff_BC, BaseAngleRad, Wres, LdepthQmax_FU, Nbase_BC, MyScratch, P3)

                ' Example: Qu 600, qMax_BC 150 and F_Bearing 2 give FSbear_FU 2.
                FSbear_FU = Qu_FU / (qMax_BC * SoilCodeInfo.S(0).F_Bearing)

                If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    ")
                If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    ** qmax = qmax_U/FSbear = " & Math.Round(qMax_BC, 3) & P3.GeneralInfo.UnitS & "/" & Math.Round(SoilCodeInfo.S(0).F_Bearing, 3) & " = " & Math.Round(qMax_BC * SoilCodeInfo.S(0).F_Bearing, 3) & P3.GeneralInfo.UnitS)
                If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    ** Bearing capacity safety factor: FSbear_FU = Qu / qmax = " & Math.Round(FSbear_FU, 3))
                If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    ")
            Catch ex As Exception
                FSbear_FU = 0
            End Try

            ' These values are stored even when the block above failed, in which case FSbear_FU is
            ' 0.
            R.MyResults.eXX_BC(MyN) = Ecc_BC
            R.MyResults.qMax_BC(MyN) = qMax_BC
            R.MyResults.Qu_BC(MyN) = Qu_FU
            R.MyResults.FSbear_BC(MyN) = FSbear_FU

            If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    Calculation of Bearing capacity safety factor (Overturning and sliding critical combinations))")

            Try
                ' The second evaluation repeats the same steps with the overturning and sliding
                ' totals Nbase, MresTotal and Mdr, and with Qbase_Max from the first stress call.
                Xmid_OT = 0.5 * (Xmax_OT + Xmin_OT)
                Btotal_OT = Math.Abs(Xmax_OT - Xmin_OT)
                Ecc_OT = Btotal_OT / 2 - (MresTotal - Mdr) / Nbase
                Beff_OT = Btotal_OT - 2 * Ecc_OT
                If Beff_OT <= 0 Then Throw New Exception()

                If Not Nbase = 0 Then LoadAngle_OT = Math.Atan(Math.Abs(FxDR / Nbase)) * 180 / Math.PI Else LoadAngle_OT = 0
                LdepthQmax_OT = Math.Abs(FxDR - FXres)

                Qu_OT = RT_Wall_BearingCapacity_qU(MyN, Xmid_OT, Btotal_OT, R.y(0), -0.51 * DR_Side, MyW, R, LoadAngle_OT, True, False, ST, GWT, MySoils, MyB, TempUserCode, DS, MyU, True, UseCustomLineMode, Beff_OT, BaseAngleRad, Wres, LdepthQmax_OT, Nbase, MyScratch, P3)

                FSbear_OT = Qu_OT / (Qbase_Max * SoilCodeInfo.S(0).F_Bearing)

                If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    ")
                If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    ** Bearing capacity safety factor: FSbear = Qu / qmax = " & Math.Round(FSbear_OT, 3))

                ' Unlike the bearing-combination results, Qu and FSbear are stored only when this
                ' evaluation succeeds.
                R.MyResults.Qu(MyN) = Qu_OT
                R.MyResults.FSbear(MyN) = FSbear_OT
            Catch ex As Exception
                FSbear_OT = 0
            End Try

            ' Repeats the overturning-combination stress call after the bearing-combination one.
            ' Qbase_Max and Qbase_Min saved at the end therefore belong to the overturning
            ' combination, and the stress routine's last run uses those inputs.
            Qbase_Max = Calc_RT_Wall_BaseStresses(MyN, R, ST, DR_Side, Mdr, MresTotal, Nbase, Xresultant, Xc, Yc, Xmin_OT, Xmax_OT, Qbase_Min, BaseLength, MyScratch, P3.GeneralInfo)

            ' A failed evaluation leaves its factor at 0, which then governs this minimum.
            ST.FS_Bearing = Math.Min(FSbear_FU, FSbear_OT)

            If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    ")
            If Not MyScratch Is Nothing Then MyScratch.WriteMSG("    ** The Bearing capacity safety factor is FS_Bearing = Min(FSBear_FU, FSBear)= " & Math.Round(ST.FS_Bearing, 3))
        End If

        'Heel moment and shear
        Try
            ' The heel arrays are grown to hold index MyN while keeping earlier stages. They are
            ' zeroed so that an unsuccessful or failed calculation leaves 0. The edge friction
            ' force is passed in for the heel.
            ReDim Preserve R.Mheel(MyN)
            ReDim Preserve R.Vheel(MyN)
            R.Mheel(MyN) = 0
            R.Vheel(MyN) = 0
            CalcOK = Calc_RT_HeelMV(MyN, R, Gconc, MheelTemp, VheelTemp, FZdfr_Edge, False, MyU, DS.Supports, Windex, P3.GeneralInfo)
            If CalcOK Then
                R.Mheel(MyN) = MheelTemp
                R.Vheel(MyN) = VheelTemp
            End If
        Catch ex As Exception
        End Try

        'Toe moment and shear
        Try
            ' Same pattern for the toe, but with no edge friction force.
            ReDim Preserve R.Mtoe(MyN)
            ReDim Preserve R.Vtoe(MyN)
            R.Mtoe(MyN) = 0
            R.Vtoe(MyN) = 0
            CalcOK = Calc_RT_ToeMV(MyN, R, Gconc, MtoeTemp, VtoeTemp, 0.0, False, MyU, DS.Supports, Windex, P3.GeneralInfo)
            If CalcOK Then
                R.Mtoe(MyN) = MtoeTemp
                R.Vtoe(MyN) = VtoeTemp
            End If
        Catch ex As Exception
        End Try

        'Save results on the wall
        Try
            ' Per-stage results are saved on the wall. R.Wwall is a single value, overwritten by
            ' each stage's call. The block is wrapped, so an error skips the remaining
            ' assignments.
            R.BaseShear(MyN) = ShearBase
            R.FXres_Piles(MyN) = FXres_Piles
            R.FXres(MyN) = FXres
            R.FXres_Key(MyN) = FXresKey
            R.FXres_SUP(MyN) = FXres_Sup
            R.FXdr(MyN) = FxDR
            R.Nrbase(MyN) = Nbase
            R.Nres(MyN) = Nres
            R.Mres(MyN) = Mres
            R.Mdr(MyN) = Mdr
            R.QbaseMax(MyN) = Qbase_Max
            R.QbaseMin(MyN) = Qbase_Min
            R.Qmax(MyN) = Qu_OT
            R.Nrbase_FU(MyN) = Nbase_BC
            R.Mres_FU(MyN) = Mres_FU
            R.Qmax_FU(MyN) = Qu_FU
            R.Wwall = Wwall
            ' tBase is the horizontal force left unmet by resistance without piles, floored at 0.
            ' Example: FXres 12 with piles 4 leaves 8, and FxDR 10 then gives tBase 2.
            temp_X = FXres - FXres_Piles
            temp_X = Math.Max(temp_X, 0)
            tBaseTemp = Math.Max(FxDR - temp_X, 0)
            R.tBase(MyN) = tBaseTemp
        Catch ex As Exception
        End Try

        ' The stage's final factor is the smaller of the embedment factor and the bearing factor.
        ST.ToeFS = Math.Min(ST.ToeFS, ST.FS_Bearing)
    End Sub

End Module
