' Computes one construction stage's overturning, sliding and bearing-capacity checks for a
' retaining wall, and stores every component in R.MyResults, in R's per-stage arrays and on the
' stage ST. The method first collects per-unit-length forces and moments about the point (Xc, Yc)
' from helper routines: self weight, tide, soil and water, supports, earthquake, line and strip
' surcharges in an unfactored and a factored pass, footings and shear key. It then combines them
' with partial factors into a base reaction, a horizontal resistance and drive, and resisting and
' driving moments. Abutment and quay walls are scaled by AbutmentWidth between those two phases,
' and quay walls get an infill weight correction after that scaling. The totals give FSrot, FSpas,
' the embedment factor and, unless skipped, two bearing checks, whose minimum lowers ToeFS at the
' end.
Imports System.Math
Partial Module MOD_RT_WALL

    ''' <summary>
    ''' Works on one stage MyN. It reads the wall geometry R, stage ST, design section DS and
    ''' project P3, and writes results into R.MyResults(...)(MyN), R's arrays, and ToeFSrot,
    ''' ToeFSpas, ToeFSembed, ToeFS, HasFailed and FS_Bearing on ST. DR_Side is used as a sign (the
    ''' back-edge case handles -1 and 1) that flips lever arms and inclined-base terms. MyScratch
    ''' may be Nothing; every report line is guarded by a null test, so the numbers never depend on
    ''' it.
    ''' </summary>
    Public Sub Calc_RT_Wall_Factors(ByRef MyN As Integer, ByRef R As RT_Wall, ByRef MyW As WallInstance, ByRef Xwall As Double, ByRef Ywall As Double, ByRef ST As Stage, ByRef GWT As GroundWaterStageData, ByRef MyB As Boring, ByRef MyU As Integer, ByRef MySoils() As Soil, ByRef DS As DesignSection, ByRef DR_Side As Integer, ByRef Windex As Integer, ByRef TempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef CC As ConcreteCode, ByRef UseCustomLineMode As Boolean, ByRef ImpactWindex As Integer, ByRef Wres As WallResults, ByRef SKIP_BEARING_CAPACITY_CHECKS As Boolean, ByRef MyScratch As ScratchWriter, ByVal OptLimBaseEL As Boolean, ByRef BaseEL As Double, ByRef P3 As Project3D_Deep)

        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("* Gravity wall calculations: Overturning, sliding, and bearing for wall : " & Windex & " stage " & MyN & ", " & ST.Name)

        Dim Xc As Double
        Dim Yc As Double
        ' Section angle converted from degrees to radians; only the surcharge pass and the
        ' back-edge slice receive it.
        Dim T_Angle As Double = DS.AngleFromY * PI / 180
        Dim LastN As Integer = R.x.GetUpperBound(0)

        ' Fills Xc and Yc, the reference point for the moments below: Med_Edge, the infill arms
        ' and the resultant position x_op = Xc - Mnet/Fbase all refer to it, so this call must run
        ' before any moment is formed.
        R.SetXcYc(DR_Side, Xc, Yc)

        'Added 21-04-21
        Dim gconc As Double = P3.Concrete(R.ConcMatIndex).g
        Dim gconc_units As Double
        ' Every unit system converts with ConvG, as the soil and water densities are (MyU 1, US,
        ' goes from pcf to kcf). Any other value leaves gconc_units at 0.
        Select Case MyU
            Case 1 'US units
                gconc_units = gconc * DS.ProjectInfo.ConvG 'pcf to kcf
            Case Is >= 2 'metric units...convert
                gconc_units = gconc * DS.ProjectInfo.ConvG
        End Select

        Dim Ws As Double
        Dim Xsc As Double
        Dim Ysc As Double
        ' Fills the wall weight per unit length Ws and its centroid (Xsc, Ysc) from gconc_units,
        ' so the unit branch above has to run first; with an MyU that matches no case this call
        ' receives a unit weight of 0.
        Calc_RT_Wall_SelfW(R, Ws, Xsc, Ysc, gconc_units, P3.GeneralInfo)

        ' Wall weight resists overturning on whichever side of Xc its centroid lies; Abs keeps Mw
        ' non-negative. Example: Ws = 120, Xc = 0 and Xsc = -1.5 give Mw = 180.
        Dim Mw As Double = Abs(Ws * (Xc - Xsc)) 'Mres_Wall

        Dim MX_TidalUP As Double
        ' The return value is the tidal uplift force, kept in MY_TidalUP, and MX_TidalUP comes
        ' back by reference as its moment. Both are read only in branches guarded by
        ' ST.Water.IsTidal.
        Dim MY_TidalUP As Double = CALC_RT_WALL_TidalUpliftAndMoment(MyN, ST, R, DS, Xc, MX_TidalUP)

        ' When the drive is taken at the back edge this surcharge pass and the impact check are
        ' skipped, and the vertical slice further down supplies the driving soil force instead.
        If R.UseDriveAtBackEdge = False Then
            Call RT_Fhorizontal_SurchargesRTline(ST, MyN, MyW, TempUserCode, DS, R, DR_Side, T_Angle, SoilCase1, UseStandardFactorB, StandardFactor, UseCustomLineMode, P3)
            ' An impact surcharge from another wall applies only when ImpactWindex is
            ' non-negative, differs from this wall's index and that wall's WallType equals 7; its
            ' bearing effect is passed through Wres.
            If ImpactWindex >= 0 And Windex <> ImpactWindex Then 'we are considering an impact surcharge
                If DS.MyWall(ImpactWindex).WallType = 7 Then
                    CALC_RT_Wall_ImpactSurchargeBearing(MyN, DS.Staging(ImpactWindex).RT_Wal, Wres, ST, Windex, DS, R, MyW, P3)
                End If
            End If
        End If

        ' Accumulators filled by the force-and-moment routine below. Fdrive, Fres and tempMdrive
        ' are rebuilt from their components later, so their values here are not read before that,
        ' whereas Mres, Nres and the components keep the routine's values to the end.
        Dim Mres As Double = 0
        Dim tempMdrive As Double = 0
        Dim Fdrive As Double = 0
        Dim Fres As Double = 0
        Dim Nres As Double
        Dim x_op As Double = 0

        ' Component outputs of the force-and-moment routine, per unit length: vertical forces
        ' (FY_), resisting and driving moments of soil, water and loads, and horizontal forces
        ' (FX). They start at 0, so any component the routine leaves unset stays 0 in every
        ' combination.
        Dim Nres_Soil As Double
        Dim FY_WaterUP As Double
        Dim FY_ResLP As Double
        Dim FY_DrLP As Double
        Dim Mres_SoilY As Double
        Dim Mres_WaterY As Double
        Dim Mres_LoadsY As Double
        Dim Mdrive_LoadsY As Double
        Dim Mres_SoilX As Double
        Dim Mres_WaterX As Double
        Dim Mres_LoadsX As Double
        Dim Mdrive_LoadsX As Double
        Dim Mdrive_WaterX As Double
        Dim FXres_SoilX As Double
        Dim FXdr_SoilX As Double
        Dim FXres_WaterSum As Double
        Dim FXdr_WaterSum As Double
        Dim FXres_Misc As Double
        Dim FXdr_Misc As Double
        Dim FY_WaterDR As Double
        Dim FY_SoilXY As Double
        Dim Mres_SoilXY As Double
        Dim Mdr_SoilX As Double
        Dim Mdrive_WaterY As Double

        ' Wave terms are passed only to Calc_RT_Wall_M_F_Over; the OverPier call takes no wave
        ' arguments, so for pier walls all eight stay 0 and drop out of every total below.
        Dim FY_Wave_resistance As Double
        Dim Mres_WaveY As Double
        Dim MY_WaveUP As Double
        Dim Mdr_WaveY As Double
        Dim FXdr_WAVE As Double
        Dim FX_Res_WAVE As Double
        Dim M_FX_DR_Wave As Double
        Dim M_FX_RES_wave As Double

        If R.GeneralType = WallGeneralGeometryTypes.OverPier Then
            Call Calc_RT_Wall_M_F_OverPier(MyN, R, ST, DR_Side, tempMdrive, Mres, Fdrive, Fres, Nres, x_op, Xc, Yc, MyW, Nres_Soil, FY_WaterUP, FY_ResLP, FY_DrLP, Mres_SoilY, Mres_WaterY, Mres_LoadsY, Mdrive_LoadsY, Mres_SoilX, Mres_WaterX, Mres_LoadsX, Mdrive_LoadsX, Mdrive_WaterX, FXres_SoilX, FXdr_SoilX, FXres_WaterSum, FXdr_WaterSum, FXres_Misc, FXdr_Misc, FY_WaterDR, FY_SoilXY, Mres_SoilXY, Mdr_SoilX, Mdrive_WaterY)
        Else
            Call Calc_RT_Wall_M_F_Over(MyN, R, ST, DR_Side, tempMdrive, Mres, Fdrive, Fres, Nres, x_op, Xc, Yc, MyW, Nres_Soil, FY_WaterUP, FY_ResLP, FY_DrLP, Mres_SoilY, Mres_WaterY, Mres_LoadsY, Mdrive_LoadsY, Mres_SoilX, Mres_WaterX, Mres_LoadsX, Mdrive_LoadsX, Mdrive_WaterX, FXres_SoilX, FXdr_SoilX, FXres_WaterSum, FXdr_WaterSum, FXres_Misc, FXdr_Misc, FY_WaterDR, FY_SoilXY, Mres_SoilXY, Mdr_SoilX, Mdrive_WaterY, FY_Wave_resistance, Mres_WaveY, MY_WaveUP, Mdr_WaveY, FXdr_WAVE, FX_Res_WAVE, M_FX_DR_Wave, M_FX_RES_wave)
        End If

        ' Back-edge drive values stay 0 unless UseDriveAtBackEdge is True, so FY_EDGE, Med_Edge,
        ' F_RL_Slice and MRes_Zfriction add nothing otherwise. x_BackEdgeDR is an Object and is
        ' reused at the end of the method for a force value.
        Dim x_BackEdgeDR As Object
        Dim y_EDGE As Double
        Dim FY_EDGE As Double
        Dim My_WaterEdge As Double
        Dim F_RL_Slice As Double
        Dim Med_Edge As Double
        Dim EdgeForce_Vertical_Factored As Double
        Dim MRes_Zfriction As Double

        If R.UseDriveAtBackEdge = True Then
            ' The slice sits just outside the base: 0.0001 left of x(0) for DR_Side = -1, or
            ' 0.0001 right of x(0) + B for DR_Side = 1. Any other DR_Side leaves x_BackEdgeDR
            ' unset.
            Select Case DR_Side
                Case -1
                    x_BackEdgeDR = R.x(0) - 0.0001
                Case 1
                    x_BackEdgeDR = R.x(0) + R.B + 0.0001
            End Select
            Dim pressureType As Integer = 1
            ' Drive_PressureMethod 1 changes the earth-pressure type passed as TYPP from Coulomb active (1) to at-rest (0).
            If ST.Drive_PressureMethod = 1 Then pressureType = 0
            ' Top of the slice is the ground surface at the slice x; the slice runs from the base
            ' level R.y(0) up to y1.
            Dim y1 As Double = Y_Surface(MyN, x_BackEdgeDR, ST, MyW, R, P3)
            ' The return value is the slice soil force; y_EDGE, FY_EDGE, FXdr_WaterSum and
            ' My_WaterEdge are read right after it as the force elevation, the vertical edge
            ' force, the driving water force and the water force elevation.
            F_RL_Slice = Fhorizontal_VSliceSoil(pressureType, ST, MyN, x_BackEdgeDR, R.y(0), y1, 40, GWT, MyB, MyW, MyU, MySoils, TempUserCode, DS, R, False, y_EDGE, DR_Side, FY_EDGE, T_Angle, SoilCase1, UseStandardFactorB, StandardFactor, UseCustomLineMode, FXdr_WaterSum, My_WaterEdge, R.MyResults.BackRT(MyN), Wres, P3)
            Med_Edge = F_RL_Slice * (y_EDGE - Yc) 'computing Med at Xc,Yc for design point
            tempMdrive = Med_Edge
            Fdrive += F_RL_Slice
            ' The edge water moment takes its arm from the base level R.y(0), not from Yc as
            ' Med_Edge does. Example: a water force of 12 acting 2.5 above a base at 0 adds 30.
            Mdrive_WaterX += (My_WaterEdge - R.y(0)) * FXdr_WaterSum
            ' Zeroing Mdr_SoilX leaves Med_Edge as the only soil driving moment when tempMdrive is
            ' rebuilt later.
            Mdr_SoilX = 0
            EdgeForce_Vertical_Factored = FY_EDGE
            tempMdrive += Mdrive_WaterX
            ' Vertical edge force times base width, kept as a resisting moment: FY_EDGE = 8 and B
            ' = 3 give MRes_Zfriction = 24.
            MRes_Zfriction = EdgeForce_Vertical_Factored * R.B
        End If

        'Calculate the horizontal and moment contributions from the supports
        Dim Mres_SUP As Double = 0
        Dim FXres_SUP As Double = 0
        Dim Mdr_SUP As Double = 0
        Dim FXdr_SUP As Double = 0
        Dim MY_SUP_V As Double
        Dim MrelK_SupportSum As Double
        Dim MY_SUP_V_min_max As Double
        Dim FYupSUP As Double
        Dim MY_sum_VparP As Double
        Dim MY_SUP_V_Range As Double

        ' Fills support driving and resisting moments, the driving support force FXdr_SUP, the
        ' upward reaction FYupSUP and three candidate horizontal resisting reactions MY_SUP_V,
        ' MY_SUP_V_Range and MY_sum_VparP.
        Call Calc_RT_Wall_M_F_OverSupports(MyN, R, DS.Supports, DR_Side, Mdr_SUP, Mres_SUP, FXdr_SUP, MY_SUP_V, MrelK_SupportSum, MY_SUP_V_min_max, FYupSUP, Windex, 1.0, Xc, Yc, MyU, DS.ProjectInfo, MY_sum_VparP, MY_SUP_V_Range, P3)
        ' The selector is the constant 1, so MY_SUP_V_Range is the value used; cases 0 and 2 take
        ' effect only if that constant is changed.
        Select Case 1 'selects which support value is used as the resisting horizontal support reaction
            Case 0
                FXres_SUP = MY_SUP_V
            Case 1
                FXres_SUP = MY_SUP_V_Range
            Case 2
                FXres_SUP = MY_sum_VparP
        End Select

        'Earthquake forces
        Dim AY As Double = ST.EQ_ay * TempUserCode.S(0).F_EQ
        Dim AX As Double = ST.EQ_ax * TempUserCode.S(0).F_EQ
        If ST.EQ_Use = False Then
            AX = 0.0
            AY = 0
        End If
        'moved this up...11-18-2018
        Dim FX_EQwall As Double
        Dim FY_EQwall As Double
        Dim MY_EQwall As Double = 0

        ' Wall inertia from Ws at (Xsc, Ysc): fills the horizontal and vertical seismic forces and
        ' their moment. This call runs even without earthquake, with AX = AY = 0.
        Calc_RT_Wall_EQ(ST, Xc, Yc, Ws, Xsc, Ysc, DR_Side, AX, AY, FX_EQwall, FY_EQwall, MY_EQwall)

        'Soil on heel of wall definitions (i.e. weight of soil, resistance and mass inertia for earthquake
        Dim Wres_soil As Double = 0
        Dim XcRet As Double
        Dim Mres_Soil As Double
        ' Fills the weight of soil carried on the wall Wres_soil, its x centroid XcRet and its
        ' moment Mres_Soil; Wres_soil is stored in R.Wsoil(MyN) below whether or not earthquake is
        ' on.
        Calc_RT_Wall_RETmass(MyN, R, MyW, ST, Wres_soil, XcRet, Mres_Soil, 0.5, P3)

        Dim FX_EQsoil2 As Double = 0
        Dim MY_EQsoil As Double = 0
        Dim FY_EQsoil As Double = 0
        Dim FX_EQ_Backface As Double
        Dim MY_EQbackface As Double
        ' Retained-soil inertia and the backface seismic thrust are computed only with EQ_Use;
        ' otherwise FX_EQsoil2, FY_EQsoil, MY_EQsoil, FX_EQ_Backface and MY_EQbackface all stay 0.
        If ST.EQ_Use = True Then
            Calc_RT_Wall_EQ(ST, Xc, Yc, Wres_soil, XcRet, Mres_Soil, DR_Side, AX, AY, FX_EQsoil2, FY_EQsoil, MY_EQsoil)
            'compute earthquake force of soil at back edge of wall
            FX_EQ_Backface = Calc_RT_wall_EQFX(MyN, Wres, Yc, MY_EQbackface, OptLimBaseEL, BaseEL)
            ' Magnitudes are taken so both enter the driving totals as additions whatever sign the
            ' routine returns.
            FX_EQ_Backface = Abs(FX_EQ_Backface)
            MY_EQbackface = Abs(MY_EQbackface)
        End If
        R.Wsoil(MyN) = Wres_soil

        'Surchage loads
        Dim Mdr_LL_SURCHARGE As Double
        Dim Mres_LL_SURCHARGE As Double
        Dim FXDR_LL_SURCHARGE As Double
        Dim FXres_LL_SURCHARGE As Double
        Dim FYdLL_SURCHARGE As Double
        Dim FYupLL_SURCHARGE As Double
        Dim Mdr_LP_SURCHARGE As Double
        Dim Mres_LP_SURCHARGE As Double
        Dim FXDR_LP_SURCHARGE As Double
        Dim FXres_LP_SURCHARGE As Double
        Dim FYdLP_SURCHARGE As Double
        Dim FYupLP_SURCHARGE As Double
        ' Unfactored pass: line loads, then strip surcharges into the same twelve accumulators. A
        ' failing call is swallowed, leaving its outputs as far as they were written, 0 if
        ' untouched. The factored _U set below feeds the stability totals; these unfactored values
        ' are reported, stored and used in Mres_FU.
        Try
            Call Calc_RT_Mlineloads(MyN, DS.LineLoads, R, MyW, ST, Xc, Yc, Mdr_LL_SURCHARGE, Mres_LL_SURCHARGE, FXDR_LL_SURCHARGE, FXres_LL_SURCHARGE, DR_Side, FYdLL_SURCHARGE, FYupLL_SURCHARGE, Mdr_LP_SURCHARGE, Mres_LP_SURCHARGE, FXDR_LP_SURCHARGE, FXres_LP_SURCHARGE, FYdLP_SURCHARGE, FYupLP_SURCHARGE, P3)

        Catch ex As Exception

        End Try

        If DS.Surcharges.Count <> 0 Then
            Call Calc_RT_WallStripLoads_Mx(MyN, DS.Surcharges, R, ST, Xc, Yc, Mdr_LL_SURCHARGE, Mres_LL_SURCHARGE, FXDR_LL_SURCHARGE, FXres_LL_SURCHARGE, DR_Side, FYdLL_SURCHARGE, FYupLL_SURCHARGE, Mdr_LP_SURCHARGE, Mres_LP_SURCHARGE, FXDR_LP_SURCHARGE, FXres_LP_SURCHARGE, FYdLP_SURCHARGE, FYupLP_SURCHARGE)
        End If

        'Footings On Top
        Dim FactorFL As Double = 1.0
        Dim Mres_FL_SURCHARGE As Double
        Dim Mdr_FL_SURCHARGE As Double
        Dim FXres_FL_SURCHARGE As Double
        Dim FXdFL_SURCHARGE As Double
        Dim FYdFL_SURCHARGE As Double
        Dim FYupFL_SURCHARGE As Double

        Try
            Call Calc_RT_Wall_FootingsOnTop(MyN, P3.Footings, R, MyW, ST, DR_Side, Xc, Yc, Mres_FL_SURCHARGE, Mdr_FL_SURCHARGE, FXres_FL_SURCHARGE,
            FXdFL_SURCHARGE, FYdFL_SURCHARGE, FYupFL_SURCHARGE, FactorFL, P3)

        Catch ex As Exception

        End Try

        Try
            Call Calc_RT_Wall_BuildingFootOnTop(MyN, P3.Buildings, R, MyW, ST, DR_Side, Xc, Yc, Mres_FL_SURCHARGE, Mdr_FL_SURCHARGE, FXres_FL_SURCHARGE, FXdFL_SURCHARGE, FYdFL_SURCHARGE, FYupFL_SURCHARGE, FactorFL, P3)

        Catch ex As Exception

        End Try

        Dim Mdr_LL_SURCHARGE_U As Double
        Dim Mres_LL_SURCHARGE_U As Double
        Dim FXDR_LL_SURCHARGE_U As Double
        Dim FXres_LL_SURCHARGE_U As Double
        Dim FYdLL_SURCHARGE_U As Double
        Dim FYupLL_SURCHARGE_U As Double
        Dim Mdr_LP_SURCHARGE_U As Double
        Dim Mres_LP_SURCHARGE_U As Double
        Dim FXDR_LP_SURCHARGE_U As Double
        Dim FXres_LP_SURCHARGE_U As Double
        Dim FYdLP_SURCHARGE_U As Double
        Dim FYupLP_SURCHARGE_U As Double
        ' Factored pass: the extra TempUserCode.S(0) and True arguments distinguish it from the
        ' pass above, and its _U accumulators are the ones reported as factored and combined into
        ' Fbase, Fres, Fdrive and the moment totals.
        Try
            Call Calc_RT_Mlineloads(MyN, DS.LineLoads, R, MyW, ST, Xc, Yc, Mdr_LL_SURCHARGE_U, Mres_LL_SURCHARGE_U, FXDR_LL_SURCHARGE_U, FXres_LL_SURCHARGE_U, DR_Side, FYdLL_SURCHARGE_U, FYupLL_SURCHARGE_U, Mdr_LP_SURCHARGE_U, Mres_LP_SURCHARGE_U, FXDR_LP_SURCHARGE_U, FXres_LP_SURCHARGE_U, FYdLP_SURCHARGE_U, FYupLP_SURCHARGE_U, TempUserCode.S(0), True, P3)

        Catch ex As Exception

        End Try

        If DS.Surcharges.Count <> 0 Then
            Call Calc_RT_WallStripLoads_Mx(MyN, DS.Surcharges, R, ST, Xc, Yc, Mdr_LL_SURCHARGE_U, Mres_LL_SURCHARGE_U, FXDR_LL_SURCHARGE_U, FXres_LL_SURCHARGE_U, DR_Side, FYdLL_SURCHARGE_U, FYupLL_SURCHARGE_U, Mdr_LP_SURCHARGE_U, Mres_LP_SURCHARGE_U, FXDR_LP_SURCHARGE_U, FXres_LP_SURCHARGE_U, FYdLP_SURCHARGE_U, FYupLP_SURCHARGE_U, TempUserCode.S(0)) 'Revised 8-10-12
        End If

        'Footings on top factored
        Dim Nf As Double = TempUserCode.S(0).F_LPfavor
        Dim Mres_FL_SURCHARGE_U As Double
        Dim Mdr_FL_SURCHARGE_U As Double
        Dim FXres_FL_SURCHARGE_U As Double
        Dim FXdFL_SURCHARGE_U As Double
        Dim FYdFL_SURCHARGE_U As Double
        Dim FYupFL_SURCHARGE_U As Double
        Try
            Call Calc_RT_Wall_FootingsOnTop(MyN, P3.Footings, R, MyW, ST, DR_Side, Xc, Yc, Mres_FL_SURCHARGE_U, Mdr_FL_SURCHARGE_U, FXres_FL_SURCHARGE_U, FXdFL_SURCHARGE_U, FYdFL_SURCHARGE_U,
                               FYupFL_SURCHARGE_U, Nf, P3)
        Catch ex As Exception

        End Try

        Try
            Call Calc_RT_Wall_BuildingFootOnTop(MyN, P3.Buildings, R, MyW, ST, DR_Side, Xc, Yc, Mres_FL_SURCHARGE_U, Mdr_FL_SURCHARGE_U, FXres_FL_SURCHARGE_U, FXdFL_SURCHARGE_U, FYdFL_SURCHARGE_U,
                                                   FYupFL_SURCHARGE_U, Nf, P3)
        Catch ex As Exception

        End Try
        ' Shear-key capacity stays 0 without a key or when the capacity routine fails; it is
        ' divided by F_RES when added to the horizontal resistance.
        Dim Fres_Key As Double = 0
        If R.UseKey Then
            Try
                'compute shear key if it exists
                Fres_Key = ShearKeyShearCapacity(MyN, R, DR_Side, MyU, CC, ST.UseWallAxial, P3)
            Catch ex As Exception

            End Try

        End If

        '*******************************

        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    ")
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Perform checks for overturning and sliding (partial factors may be included here)")

        ' Sliding partial factors on wall and backfill weight default to 1.0 and are replaced only
        ' when the stage code uses custom gravity wall factors.
        Dim F_Wwall_Sliding As Double = 1.0
        Dim F_Wbackfill_Sliding As Double = 1.0
        Dim TempUserCode_Send As General_SoilCode

        ' A fresh code is reset and filled from the design section for this stage and SoilCase1.
        ' Later lines read factors from both this copy and the TempUserCode parameter, so changing
        ' which one a line reads changes results whenever the two differ.
        Call Reset_SoilCode(TempUserCode_Send)

        DS.Return_TempUserCode(MyN, SoilCase1, TempUserCode_Send)

        If TempUserCode_Send.S(0).UseCustomGravityWallFactors Then
            F_Wwall_Sliding = TempUserCode_Send.S(0).F_gWall_Sliding
            F_Wbackfill_Sliding = TempUserCode_Send.S(0).F_gBackFill_Sliding
        End If

        ' Both water factors follow one rule: F_WaterDR, or FS_WT.ValMax when extended definitions
        ' exist. The bearing variant scales wave terms and appears in the bearing check; the setup
        ' variant scales tidal terms and tidal water drive.
        Dim F_WaterDR_Bearing As Double = TempUserCode_Send.S(0).F_WaterDR
        If TempUserCode_Send.S(0).HasExtendedBS_6349_definitions Then F_WaterDR_Bearing = TempUserCode_Send.S(0).FS_WT.ValMax
        Dim F_WaterDR_setup As Double = TempUserCode_Send.S(0).F_WaterDR
        If TempUserCode_Send.S(0).HasExtendedBS_6349_definitions Then F_WaterDR_setup = TempUserCode_Send.S(0).FS_WT.ValMax

        ' Labels are force and moment per unit length, matching the per-length values the helper
        ' routines return.
        Dim UnitFL As String = " " & P3.GeneralInfo.UnitF & "/" & P3.GeneralInfo.UnitL
        Dim UnitML As String = " " & P3.GeneralInfo.UnitM & "/" & P3.GeneralInfo.UnitL

        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Backfill safety factor: factor_Wbackfill = " & F_Wbackfill_Sliding)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Wall safety factor: factor_Wwall = " & F_Wwall_Sliding)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Favorable temporary load safety factor: F_LVfavor = " & TempUserCode_Send.S(0).F_LVfavor)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Unfavorable temporary load safety factor: F_LV = " & TempUserCode_Send.S(0).F_LV)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Favorable permanent load safety factor: F_LPfavor = " & TempUserCode_Send.S(0).F_LPfavor)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Unfavorable permanent load safety factor: F_LP = " & TempUserCode_Send.S(0).F_LP)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Earthquake safety factor: F_EQ = " & TempUserCode_Send.S(0).F_EQ)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Resisting force on earth safety factor: F_RES = " & TempUserCode_Send.S(0).F_RES)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Water safety factor: F_WaterDR = " & TempUserCode_Send.S(0).F_WaterDR)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    ")

        'A. Total base reaction
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    A. Total base reaction calculation: ")
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    All the following loads are unfactored: ")
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Weight of wall, Wwall = " & Round(Ws, 3) & UnitFL)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Weight of soil, Nres_Soil = " & Round(Nres_Soil, 3) & UnitFL)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Resisting vertical support reaction,  Nres_SUP = " & Round(FYupSUP, 3) & UnitFL)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Water resistance, Nres_water = " & Round(FY_WaterUP, 3) & UnitFL)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Water uplift, Fuplift_water = " & Round(FY_WaterDR, 3) & UnitFL)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Total resisting loads Nres_Loads = " & Round(FY_ResLP, 3) & UnitFL)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Total driving loads Ndr_Loads = " & Round(FY_DrLP, 3) & UnitFL)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Temporary favorable line load (downwards) FZdown_LL = " & Round(FYdLL_SURCHARGE, 3) & UnitFL)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Temporary unfavorable line load (upwards) FZup_LL = " & Round(FYupLL_SURCHARGE, 3) & UnitFL)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Permanent favorable line load (downwards) FZdown_LP = " & Round(FYdLP_SURCHARGE, 3) & UnitFL)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Permanent unfavorable line load (upwards) FZup_LP = " & Round(FYupLP_SURCHARGE, 3) & UnitFL)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Seismic uplift load due to vertical acceleration (wall) FY_EQwall = " & Round(FY_EQwall, 3) & UnitFL)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Seismic uplift load due to vertical acceleration (soil) FY_EQsoil = " & Round(FY_EQsoil, 3) & UnitFL)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Favorable Footing or building load (downwards) FZdown_FL = " & Round(FYdFL_SURCHARGE, 3) & UnitFL)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Unfavorable Footing or building load (upwards) FZup_FL = " & Round(FYupFL_SURCHARGE, 3) & UnitFL)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Vertical force due to inclined active soil action and wall friction  FY_SoilXY = " & Round(FY_SoilXY, 3) & UnitFL)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Vertical force on edge if soil thrust is calculated at end FZdfr_Edge = " & Round(FY_EDGE, 3) & UnitFL)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Wave pressure resistance, Fy_RES_wave = " & Round(FY_Wave_resistance, 3) & UnitFL)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Wave pressure uplift, Fy_Up_Wave = " & Round(MY_WaveUP, 3) & UnitFL)

        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    A1. Factored loads")
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Factored Temporary favorable line load (downwards) FZdown_LL_U = " & Round(FYdLL_SURCHARGE_U, 3) & UnitFL)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Factored Temporary unfavorable line load (upwards) FZup_LL = " & Round(FYupLL_SURCHARGE_U, 3) & UnitFL)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Factored Permanent favorable line load (downwards) FZdown_LP = " & Round(FYdLP_SURCHARGE_U, 3) & UnitFL)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Factored Permanent unfavorable line load (upwards) FZup_LP = " & Round(FYupLP_SURCHARGE_U, 3) & UnitFL)

        ' Total vertical base reaction for the sliding and overturning combination, built from
        ' per-length values: weights times sliding factors, plus upward support reaction, minus
        ' net water uplift, plus wave terms times the bearing water factor, plus factored line and
        ' footing loads, minus factored seismic uplift, plus inclined soil and edge forces.
        ' Example: Ws = 100, Nres_Soil = 50, factors 1.0 and 0.9 and FY_WaterDR = 30 give 100 + 45
        ' - 30 = 115 before the remaining terms.
        Dim Fbase As Double = Ws * F_Wwall_Sliding + Nres_Soil * F_Wbackfill_Sliding
        Fbase += FYupSUP - FY_WaterDR + FY_WaterUP
        Fbase += (-MY_WaveUP + FY_Wave_resistance) * F_WaterDR_Bearing
        ' Only the excess of the setup factor over 1 is subtracted: MY_TidalUP = 10 with
        ' F_WaterDR_setup = 1.2 removes 2, and a factor of 1.0 removes nothing.
        If ST.Water.IsTidal Then
            Fbase += -MY_TidalUP * (F_WaterDR_setup - 1.0)
        End If
        Fbase += FY_ResLP - FY_DrLP
        Fbase += FYdLL_SURCHARGE_U
        Fbase += -FYupLL_SURCHARGE_U
        Fbase += FYdLP_SURCHARGE_U
        Fbase += -FYupLP_SURCHARGE_U

        ' Vertical seismic forces reduce the reaction, each scaled by the sliding factor of its
        ' mass and by F_EQ from the stage code.
        Fbase += -FY_EQwall * F_Wwall_Sliding * TempUserCode_Send.S(0).F_EQ
        Fbase += -FY_EQsoil * F_Wbackfill_Sliding * TempUserCode_Send.S(0).F_EQ

        Fbase += FYdFL_SURCHARGE_U 'Favorable loads
        Fbase += -FYupFL_SURCHARGE_U 'Unfavorable loads

        Fbase += FY_SoilXY * F_Wbackfill_Sliding 'Soil on back of wall
        Fbase += FY_EDGE
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    *Total base reaction: Nbase = Wwall + Nres_soil + Nres_SUP + Nres_water - Fuplift_water + Nres_Loads - Ndr_Loads + FZdown_LL - FZup_LL + ")
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("                                  + FZdown_LP - FZup_LP - FY_EQwall - FY_EQsoil + FZdown_FL - FZup_FL + FY_SoilXY + FZdfr_Edge = " & Round(Fbase, 3) & UnitFL)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    ")

        ' Abutment: per-length vertical values become totals over AbutmentWidth. Fbase is scaled
        ' after being assembled, so its parts and total stay consistent; Ws = 10 with width 5
        ' becomes 50. A new vertical term has to be added both to Fbase and to this list, or its
        ' stored value stays per length.
        If R.GeneralType = WallGeneralGeometryTypes.Abutment Then
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    *Retaining wall is abutment with length = " & R.AbutmentWidth & DS.ProjectInfo.UnitL)
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    *All forces and moments multiplied by abutment L = " & R.AbutmentWidth & DS.ProjectInfo.UnitL)

            'for an abutment wall multiply all the forces by the abutment wall length
            Ws *= R.AbutmentWidth
            Nres_Soil *= R.AbutmentWidth
            FYupSUP *= R.AbutmentWidth
            FY_WaterUP *= R.AbutmentWidth
            FY_WaterDR *= R.AbutmentWidth
            FY_ResLP *= R.AbutmentWidth
            FY_DrLP *= R.AbutmentWidth
            FYdLL_SURCHARGE *= R.AbutmentWidth
            FYupLL_SURCHARGE *= R.AbutmentWidth
            FYdLP_SURCHARGE *= R.AbutmentWidth
            FYupLP_SURCHARGE *= R.AbutmentWidth
            FYdFL_SURCHARGE *= R.AbutmentWidth
            FYupFL_SURCHARGE *= R.AbutmentWidth
            FY_EQwall *= R.AbutmentWidth
            FY_EQsoil *= R.AbutmentWidth
            FY_SoilXY *= R.AbutmentWidth
            FY_EDGE *= R.AbutmentWidth
            Fbase *= R.AbutmentWidth
            FY_Wave_resistance *= R.AbutmentWidth
            MY_WaveUP *= R.AbutmentWidth
            FYdLL_SURCHARGE_U *= R.AbutmentWidth
            FYupLL_SURCHARGE_U *= R.AbutmentWidth
            FYdLP_SURCHARGE_U *= R.AbutmentWidth
            FYupLP_SURCHARGE_U *= R.AbutmentWidth
            FYdFL_SURCHARGE_U *= R.AbutmentWidth
            FYupFL_SURCHARGE_U *= R.AbutmentWidth
            MY_TidalUP *= R.AbutmentWidth
            MX_TidalUP *= R.AbutmentWidth
        End If
        Dim FY_EQ_INFILL_QUAy As Double = 0
        Dim FX_EQ_INFILL_Quay As Double = 0
        Dim FY_INFILL_WEIGHT_TOTAL As Double = 0
        Dim Moment_INFILL_Weight As Double = 0
        Dim Quay_Delta_Meq As Double = 0
        ' Quay: the same vertical scaling as the abutment branch except the two wave terms,
        ' followed by the infill correction.
        If R.GeneralType = WallGeneralGeometryTypes.Quay Then
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    *Retaining wall is a quay wall with length = " & R.AbutmentWidth & DS.ProjectInfo.UnitL)
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    *All forces and moments multiplied by abutment L = " & R.AbutmentWidth & DS.ProjectInfo.UnitL)

            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    *Adjustments made for infill areas by considering net weight differences")
            Ws *= R.AbutmentWidth
            Nres_Soil *= R.AbutmentWidth
            FYupSUP *= R.AbutmentWidth
            FY_WaterUP *= R.AbutmentWidth
            FY_WaterDR *= R.AbutmentWidth
            FY_ResLP *= R.AbutmentWidth
            FY_DrLP *= R.AbutmentWidth
            FYdLL_SURCHARGE *= R.AbutmentWidth
            FYupLL_SURCHARGE *= R.AbutmentWidth
            FYdLP_SURCHARGE *= R.AbutmentWidth
            FYupLP_SURCHARGE *= R.AbutmentWidth
            FY_EQwall *= R.AbutmentWidth
            FY_EQsoil *= R.AbutmentWidth
            FYdFL_SURCHARGE *= R.AbutmentWidth
            FYupFL_SURCHARGE *= R.AbutmentWidth
            FY_SoilXY *= R.AbutmentWidth
            FY_EDGE *= R.AbutmentWidth
            Fbase *= R.AbutmentWidth
            FYdLL_SURCHARGE_U *= R.AbutmentWidth
            FYupLL_SURCHARGE_U *= R.AbutmentWidth
            FYdLP_SURCHARGE_U *= R.AbutmentWidth
            FYupLP_SURCHARGE_U *= R.AbutmentWidth
            FYdFL_SURCHARGE_U *= R.AbutmentWidth
            FYupFL_SURCHARGE_U *= R.AbutmentWidth
            MY_TidalUP *= R.AbutmentWidth
            MX_TidalUP *= R.AbutmentWidth

            ' Infill levels: yIT is the wall top minus R.H, yWater the lower of the two stage
            ' water levels unless stage 0 uses a custom surface evaluated at Xc, and yTop drops by
            ' the cap thickness when a cap exists.
            Dim yIT As Double = MyW.Top - R.H
            Dim yWater As Double = System.Math.Min(ST.Water.Z, ST.Water.Zexc)
            If DS.Staging(0).S(MyN).Water.UseCustomSurface = True Then yWater = Y_water(MyN, DS.Staging(0).S(MyN).Water, Xc, MyW.X)
            Dim yTop As Double = MyW.Top
            If R.UseCap = True Then yTop = yTop - R.h1_cap
            Dim x_infill As Double
            Dim y_infill As Double

            ' Each infill zone replaces concrete by soil and water, and only the weight difference
            ' is applied. Example: infill weight 80 against concrete 120 gives W_infill_delta =
            ' -40, which lowers the vertical total by 40 and, with an arm of 2 from Xc, the
            ' resisting moment by 80.
            For Each iZ In R.InfillZones
                ' Water and zone soil unit weights (gt, gd) go through ConvG like the concrete
                ' weight, so the two weights that are subtracted share units.
                Dim gw As Double = DS.Staging(0).Water.g * DS.ProjectInfo.ConvG
                Dim yt As Double = MySoils(iZ.MATindex).gt * DS.ProjectInfo.ConvG
                Dim yb As Double = MySoils(iZ.MATindex).gd * DS.ProjectInfo.ConvG
                Dim W_wall_infill As Double

                W_wall_infill = iZ.WeightAndCentroidEL(yTop, yIT, yb, yt, yWater, y_infill, x_infill, MyW.X, gw)
                Dim W_infill_Conc As Double
                Dim y_infill_conc As Double
                ' The concrete part is measured from MyW.Top rather than the cap-reduced yTop, and
                ' needs gconc_units from the unit branch at the top.
                W_infill_Conc = iZ.ConcreteWeightAndCentroid(MyW.Top, yIT, gconc_units, y_infill_conc)
                Dim W_infill_delta As Double = W_wall_infill - W_infill_Conc

                FY_INFILL_WEIGHT_TOTAL += W_infill_delta 'this applies downward force from infill weight difference
                Moment_INFILL_Weight += W_infill_delta * Abs(Xc - x_infill)

                ' Seismic infill terms use the stage accelerations EQ_ay and EQ_ax directly, not
                ' the F_EQ-scaled AY and AX.
                If ST.EQ_Use = True Then 'if earthquake is turned on add the moments from the mass of the soil conc.
                    FY_EQ_INFILL_QUAy += W_infill_delta * ST.EQ_ay
                    FX_EQ_INFILL_Quay += W_infill_delta * ST.EQ_ax
                    ' Net seismic arm about Yc: the infill weight times (y_infill - Yc) minus the
                    ' concrete weight times (y_infill_conc - Yc).
                    Dim Moment_INFILL_Weight_EQ As Double = W_wall_infill * (y_infill - Yc) - W_infill_Conc * (y_infill_conc - Yc) 'conc. moment from earthquake
                    ' The vertical part uses the net weight and the horizontal arm; the horizontal
                    ' part uses the moment difference, signed by -DR_Side.
                    Dim Moment_INFILL_Weight_NET_EQ As Double = W_infill_delta * ST.EQ_ay * Abs(Xc - x_infill) _
                                                      + Moment_INFILL_Weight_EQ * ST.EQ_ax * -DR_Side
                    Quay_Delta_Meq += Moment_INFILL_Weight_NET_EQ

                End If

            Next
            ' Infill totals are added after the width scaling and are not multiplied by
            ' AbutmentWidth. Ws gains the difference, which later also reaches the bearing
            ' reaction through Ws; Fbase, built earlier, gets it separately with the wall sliding
            ' factor.
            Ws += FY_INFILL_WEIGHT_TOTAL
            Fbase += FY_INFILL_WEIGHT_TOTAL * F_Wwall_Sliding
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Adjust EQ uplift load for infill FY_EQwall = " & Round(FY_EQ_INFILL_QUAy, 3) & DS.ProjectInfo.UnitF)
            FY_EQwall += FY_EQ_INFILL_QUAy
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Seismic uplift load due to vertical acceleration (wall) FY_EQwall = " & Round(FY_EQwall, 3) & DS.ProjectInfo.UnitF)
        End If
        'Store values in results structure
        R.MyResults.Wwall(MyN) = Ws
        R.MyResults.Nres_Soil(MyN) = Nres_Soil
        R.MyResults.Nres_SUP(MyN) = FYupSUP
        R.MyResults.Nres_water(MyN) = FY_WaterUP
        R.MyResults.Fuplift_water(MyN) = FY_WaterDR
        R.MyResults.Nres_Loads(MyN) = FY_ResLP
        R.MyResults.Ndr_Loads(MyN) = FY_DrLP
        R.MyResults.FZdown_LL(MyN) = FYdLL_SURCHARGE
        R.MyResults.FZup_LL(MyN) = FYupLL_SURCHARGE
        R.MyResults.FZdown_LP(MyN) = FYdLP_SURCHARGE
        R.MyResults.FZup_LP(MyN) = FYupLP_SURCHARGE
        R.MyResults.FY_EQwall(MyN) = FY_EQwall
        R.MyResults.FY_EQsoil(MyN) = FY_EQsoil
        R.MyResults.FZdown_FL(MyN) = FYdFL_SURCHARGE
        R.MyResults.FZup_FL(MyN) = FYupFL_SURCHARGE
        R.MyResults.FY_SoilXY(MyN) = FY_SoilXY
        R.MyResults.FZdfr_Edge(MyN) = FY_EDGE
        R.MyResults.Nbase(MyN) = Fbase
        R.MyResults.FZdown_LL_U(MyN) = FYdLL_SURCHARGE_U
        R.MyResults.FZup_LL_U(MyN) = FYupLL_SURCHARGE_U
        R.MyResults.FZdown_LP_U(MyN) = FYdLP_SURCHARGE_U
        R.MyResults.FZup_LP_U(MyN) = FYupLP_SURCHARGE_U
        R.MyResults.FZdown_FL_U(MyN) = FYdFL_SURCHARGE_U
        R.MyResults.FZup_FL_U(MyN) = FYupFL_SURCHARGE_U

        '************  Compute Fres_soil - horizontal force resistance
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    B. Total horizontal resistance calculation: ")
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    All the following loads are unfactored: ")
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Horizontal soil resistance FXres_SoilX = " & Round(FXres_SoilX, 3) & UnitFL)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Resisting horizontal support reaction FXres_Sup = " & Round(FXres_SUP, 3) & UnitFL)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Permanent loads favorable component FXres_LP = " & Round(FXres_LP_SURCHARGE, 3) & UnitFL)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Temporary loads favorable component FXres_LL = " & Round(FXres_LL_SURCHARGE, 3) & UnitFL)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Factored Permanent loads favorable component FXres_LP_U = " & Round(FXres_LP_SURCHARGE_U, 3) & UnitFL)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Factored Temporary loads favorable component FXres_LL_U = " & Round(FXres_LL_SURCHARGE_U, 3) & UnitFL)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Resisting force on earth FXresKey = " & Round(Fres_Key, 3) & UnitFL)
        Dim UnitF As String = UnitFL
        ' Horizontal resistance takes the factored surcharge parts and the key capacity divided by
        ' F_RES, while results keep both unfactored and factored surcharge parts. For abutment and
        ' quay every term is multiplied by the width and UnitF switches to the plain force label.
        If R.GeneralType <> WallGeneralGeometryTypes.Abutment And R.GeneralType <> WallGeneralGeometryTypes.Quay Then 'added 12-17-2015
            Fres = FXres_SoilX
            Fres += FXres_SUP
            Fres += FXres_LP_SURCHARGE_U
            Fres += FXres_LL_SURCHARGE_U
            Fres += Fres_Key / TempUserCode_Send.S(0).F_RES
            R.MyResults.FXres_SoilX(MyN) = FXres_SoilX
            R.MyResults.FXres_Sup(MyN) = FXres_SUP
            R.MyResults.FXres_LP(MyN) = FXres_LP_SURCHARGE
            R.MyResults.FXres_LL(MyN) = FXres_LL_SURCHARGE
            R.MyResults.FXres_LP_U(MyN) = FXres_LP_SURCHARGE_U
            R.MyResults.FXres_LL_U(MyN) = FXres_LL_SURCHARGE_U
            R.MyResults.FXresKey(MyN) = Fres_Key

        Else
            UnitF = DS.ProjectInfo.UnitF
            Fres = R.AbutmentWidth * FXres_SoilX
            Fres += R.AbutmentWidth * FXres_SUP
            Fres += R.AbutmentWidth * FXres_LP_SURCHARGE_U
            Fres += R.AbutmentWidth * FXres_LL_SURCHARGE_U
            Fres += R.AbutmentWidth * Fres_Key / TempUserCode_Send.S(0).F_RES

            R.MyResults.FXres_SoilX(MyN) = R.AbutmentWidth * FXres_SoilX
            R.MyResults.FXres_Sup(MyN) = R.AbutmentWidth * FXres_SUP
            R.MyResults.FXres_LP(MyN) = R.AbutmentWidth * FXres_LP_SURCHARGE
            R.MyResults.FXres_LL(MyN) = R.AbutmentWidth * FXres_LL_SURCHARGE
            R.MyResults.FXres_LP_U(MyN) = R.AbutmentWidth * FXres_LP_SURCHARGE_U
            R.MyResults.FXres_LL_U(MyN) = R.AbutmentWidth * FXres_LL_SURCHARGE_U
            R.MyResults.FXresKey(MyN) = R.AbutmentWidth * Fres_Key

        End If
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    *Total horizontal resistance: FXres = FXres_SoilX + FXres_SUP + FXres_LP + FXres_LL FXresKey = " & Round(Fres, 3) & UnitF)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    ")
        R.MyResults.FXres(MyN) = Fres

        '************  Compute Fdr_soil driving force is calculated already  - horizontal force
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    C. Total horizontal driving force calculation: ")

        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    All the following loads are unfactored: ")
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Horizontal driving soil force FXdr_SoilX = " & Round(FXdr_SoilX, 3) & UnitFL)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Edge soil force FDR_Edge = " & Round(F_RL_Slice, 3) & UnitFL)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Driving water component FXdr_Water = " & Round(FXdr_WaterSum, 3) & UnitFL)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Resisting water component FXres_Water = " & Round(FXres_WaterSum, 3) & UnitFL)

        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Seismic load due to horizontal acceleration (wall) FXdr_EQwall = " & Round(FX_EQwall, 3) & UnitFL)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Seismic load due to horizontal acceleration (backfill) FXdr_EQsoil = " & Round(FX_EQsoil2, 3) & UnitFL)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Seismic load due to horizontal acceleration (soil) FXdr_EQbackface = " & Round(FX_EQ_Backface, 3) & UnitFL)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Unfavorable Footing or building load (horizontal) FxDR_FL = " & Round(FXdFL_SURCHARGE, 3) & UnitFL)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Permanent load due to line loads horizontal (unfavorable) FxDR_LP = " & Round(FXDR_LP_SURCHARGE, 3) & UnitFL)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Variable load due to line loads horizontal (unfavorable) FxDR_LL = " & Round(FXDR_LL_SURCHARGE, 3) & UnitFL)

        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Factored Unfavorable Footing or building load (horizontal) FxDR_FL_U = " & Round(FXdFL_SURCHARGE_U, 3) & UnitFL)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Factored Permanent load due to line loads horizontal (unfavorable) FxDR_LP_U = " & Round(FXDR_LP_SURCHARGE_U, 3) & UnitFL)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Factored variable load due to line loads horizontal (unfavorable) FxDR_LL_U = " & Round(FXDR_LL_SURCHARGE_U, 3) & UnitFL)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Driving horizontal support reaction FXdr_SUP = " & Round(FXdr_SUP, 3) & UnitFL)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Driving wave component FXdr_Wave = " & Round(FXdr_WAVE, 3) & UnitFL)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Resisting water component FXres_Wave = " & Round(FX_Res_WAVE, 3) & UnitFL)
        ' Driving components become totals for abutment and quay; this has to happen before Fdrive
        ' is rebuilt below.
        If R.GeneralType = WallGeneralGeometryTypes.Abutment Or R.GeneralType = WallGeneralGeometryTypes.Quay Then 'added 12-17-2015
            FXdr_SoilX *= R.AbutmentWidth
            F_RL_Slice *= R.AbutmentWidth
            FXdr_WaterSum *= R.AbutmentWidth
            FXres_WaterSum *= R.AbutmentWidth
            FX_EQwall *= R.AbutmentWidth
            FX_EQsoil2 *= R.AbutmentWidth
            FX_EQ_Backface *= R.AbutmentWidth
            FXdFL_SURCHARGE *= R.AbutmentWidth
            FXDR_LP_SURCHARGE *= R.AbutmentWidth
            FXDR_LL_SURCHARGE *= R.AbutmentWidth
            FXdFL_SURCHARGE_U *= R.AbutmentWidth
            FXDR_LP_SURCHARGE_U *= R.AbutmentWidth
            FXDR_LL_SURCHARGE_U *= R.AbutmentWidth
            FXdr_SUP *= R.AbutmentWidth
            FXdr_WAVE *= R.AbutmentWidth
            FX_Res_WAVE *= R.AbutmentWidth
        End If
        ' The quay infill seismic force is added after scaling and without width, matching the
        ' vertical infill terms.
        If R.GeneralType = WallGeneralGeometryTypes.Quay Then 'added 12-17-2015
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("   FXdrive.EQwall reduced for quay wall infill Quay_Delta_FX_EQ: = " & Round(FX_EQ_INFILL_Quay, 3) & DS.ProjectInfo.UnitF)
            FX_EQwall += FX_EQ_INFILL_Quay 'Quay_Delta_FX_EQ

            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Revised seismic load due to horizontal acceleration (wall) FXdr_EQwall = " & Round(FX_EQwall, 3) & DS.ProjectInfo.UnitF)
        End If
        ' Fdrive is rebuilt here, so the back-edge block reaches it only through F_RL_Slice and
        ' FXdr_WaterSum. Net water is factored, tidal stages with the setup factor. Example:
        ' FXdr_SoilX = 40 and water 25 driving against 15 resisting with factor 1.1 give 40 + 11 =
        ' 51 before the remaining terms.
        Fdrive = FXdr_SoilX
        Fdrive += F_RL_Slice
        If ST.Water.IsTidal Then
            Fdrive += (FXdr_WaterSum - FXres_WaterSum) * F_WaterDR_setup 'There is a difference between the setup force for uplift and the passive resistance force on soil infront of wall
        Else
            Fdrive += (FXdr_WaterSum - FXres_WaterSum) * TempUserCode_Send.S(0).F_WaterDR
        End If

        ' Net wave force takes the bearing water factor; wall and backfill inertia take F_EQ and
        ' their sliding factors, and the backface thrust takes F_EQ alone.
        Fdrive += (FXdr_WAVE - FX_Res_WAVE) * F_WaterDR_Bearing
        Fdrive += FX_EQwall * TempUserCode_Send.S(0).F_EQ
        Fdrive += FX_EQsoil2 * F_Wbackfill_Sliding * TempUserCode_Send.S(0).F_EQ
        Fdrive += FX_EQ_Backface * TempUserCode_Send.S(0).F_EQ
        ' Factored footing and line-load drives enter unchanged; the driving support force is
        ' multiplied by the temporary-load factor F_LV.
        Fdrive += FXdFL_SURCHARGE_U
        Fdrive += FXDR_LP_SURCHARGE_U
        Fdrive += FXDR_LL_SURCHARGE_U
        Fdrive += FXdr_SUP * TempUserCode_Send.S(0).F_LV
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    *Total horizontal driving force: FxDR = FXdr_SoilX + FDR_Edge + FXdr_Water - FXres_Water + FXdr_EQwall +")
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    + FXdr_EQbackface + FxDR_FL + FxDR_LP + FxDR_LL + FXdr_SUP = " & Round(Fdrive, 3) & UnitFL)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    ")

        R.MyResults.FXdr_SoilX(MyN) = FXdr_SoilX
        R.MyResults.FDR_Edge(MyN) = F_RL_Slice
        R.MyResults.FXdr_Water(MyN) = FXdr_WaterSum
        R.MyResults.FXres_Water(MyN) = FXres_WaterSum
        R.MyResults.FXdr_EQwall(MyN) = FX_EQwall
        R.MyResults.FXdr_EQbackface(MyN) = FX_EQ_Backface
        R.MyResults.FxDR_FL(MyN) = FXdFL_SURCHARGE
        R.MyResults.FxDR_LP(MyN) = FXDR_LP_SURCHARGE
        R.MyResults.FxDR_LL(MyN) = FXDR_LL_SURCHARGE
        R.MyResults.FxDR_FL_U(MyN) = FXdFL_SURCHARGE_U
        R.MyResults.FxDR_LP_U(MyN) = FXDR_LP_SURCHARGE_U
        R.MyResults.FxDR_LL_U(MyN) = FXDR_LL_SURCHARGE_U
        R.MyResults.FXdr_SUP(MyN) = FXdr_SUP
        R.MyResults.FxDR(MyN) = Fdrive

        '*****************  Compute Mres - resisting moments

        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    D. Total resisting moment calculation: ")
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    All the following loads are unfactored: ")
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Wall resisting moment MresW = " & Round(Mw, 3) & UnitML)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Soil resisting moment Mres_SoilY = " & Round(Mres_SoilY, 3) & UnitML)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Inclined soil resisting moment Mres_SoilXY = " & Round(Mres_SoilXY, 3) & UnitML)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Horizontal favorable loads moment Mres_LoadsX = " & Round(Mres_LoadsX, 3) & UnitML)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Vertical favorable loads moment Mres_LoadsY = " & Round(Mres_LoadsY, 3) & UnitML)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Favorable moment or building load moment Mres_FL = " & Round(Mres_FL_SURCHARGE, 3) & UnitML)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Favorable variable line load moment Mres_LL = " & Round(Mres_LL_SURCHARGE, 3) & UnitML)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Favorable permanent line load moment Mres_LP = " & Round(Mres_LP_SURCHARGE, 3) & UnitML)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Factored Favorable moment or building load moment Mres_FL_U = " & Round(Mres_FL_SURCHARGE_U, 3) & UnitML)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Factored Favorable variable line load moment Mres_LL_U = " & Round(Mres_LL_SURCHARGE_U, 3) & UnitML)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Factored Favorable permanent line load moment Mres_LP_U = " & Round(Mres_LP_SURCHARGE_U, 3) & UnitML)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Resisting wave moment moment Mres_wave_Y = " & Round(Mres_WaveY, 3) & UnitML)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Resisting wave moment moment M_FX_RES_Wave = " & Round(M_FX_RES_wave, 3) & UnitML)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Resisting moment from supports Mres_SUP = " & Round(Mres_SUP, 3) & UnitML)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Favorable vertical soil friction moment MRes_Zfriction = " & Round(MRes_Zfriction, 3) & UnitML)
        ' Resisting moments become totals for abutment and quay. The wave driving moments
        ' M_FX_DR_Wave and Mdr_WaveY are scaled here too and not in the driving block below, so
        ' they must not be scaled a second time there.
        If R.GeneralType = WallGeneralGeometryTypes.Abutment Or R.GeneralType = WallGeneralGeometryTypes.Quay Then
            Mw *= R.AbutmentWidth
            Mres_SoilY *= R.AbutmentWidth
            Mres_SoilX *= R.AbutmentWidth
            Mres_SoilXY *= R.AbutmentWidth
            Mres_LoadsX *= R.AbutmentWidth
            Mres_LoadsY *= R.AbutmentWidth
            Mres_FL_SURCHARGE *= R.AbutmentWidth
            Mres_LL_SURCHARGE *= R.AbutmentWidth
            Mres_LP_SURCHARGE *= R.AbutmentWidth
            MRes_Zfriction *= R.AbutmentWidth
            Mres_FL_SURCHARGE_U *= R.AbutmentWidth
            Mres_LL_SURCHARGE_U *= R.AbutmentWidth
            Mres_LP_SURCHARGE_U *= R.AbutmentWidth
            M_FX_RES_wave *= R.AbutmentWidth
            Mres_WaveY *= R.AbutmentWidth
            M_FX_DR_Wave *= R.AbutmentWidth
            Mdr_WaveY *= R.AbutmentWidth
            Mres_SUP *= R.AbutmentWidth

        End If

        ' The quay infill moment is added after scaling and without width.
        If R.GeneralType = WallGeneralGeometryTypes.Quay Then
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Wall resisting moment adjusted for infill Quay_Delta_MresW = " & Round(Moment_INFILL_Weight, 3) & DS.ProjectInfo.UnitM)
            Mw += Moment_INFILL_Weight 'Quay_Delta_MresW
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Wall resisting moment MresW = " & Round(Mw, 3) & DS.ProjectInfo.UnitM)
        End If
        ' MresTotal holds the total resisting moment that is stored in R.MyResults and used as the
        ' numerator for overturning.
        Dim MresTotal As Double = Mw * F_Wwall_Sliding
        MresTotal += Mres_SoilY * F_Wbackfill_Sliding
        MresTotal += Mres_SoilXY * F_Wbackfill_Sliding
        ' Mres_SoilX carries no partial factor; loads moments, factored surcharge moments, edge
        ' friction, wave resistance and support moments are added as they are. Example: Mw = 180
        ' and Mres_SoilY = 60 with factors 1.0 and 0.9 give 234 before the other terms.
        MresTotal += Mres_SoilX * 1.0
        MresTotal += Mres_LoadsX + Mres_LoadsY
        MresTotal += Mres_FL_SURCHARGE_U
        MresTotal += Mres_LL_SURCHARGE_U
        MresTotal += Mres_LP_SURCHARGE_U
        MresTotal += MRes_Zfriction
        MresTotal += M_FX_RES_wave
        MresTotal += Mres_SUP
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    *Total resisting moment: MresTotal = MresW + Mres_SoilY + Mres_SoilXY + Mres_LoadsX + Mres_LoadsY +")
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    + Mres_FL + Mres_LL + Mres_LP + MRes_Zfriction + Mres_SUP = " & Round(MresTotal, 3) & UnitML)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    ")
        R.MyResults.MresW(MyN) = Mw
        R.MyResults.Mres_SoilY(MyN) = Mres_SoilY
        R.MyResults.Mres_SoilXY(MyN) = Mres_SoilXY
        R.MyResults.Mres_LoadsX(MyN) = Mres_LoadsX
        R.MyResults.Mres_LoadsY(MyN) = Mres_LoadsY
        R.MyResults.Mres_FL(MyN) = Mres_FL_SURCHARGE
        R.MyResults.Mres_LL(MyN) = Mres_LL_SURCHARGE
        R.MyResults.Mres_LP(MyN) = Mres_LP_SURCHARGE
        R.MyResults.Mres_FL_U(MyN) = Mres_FL_SURCHARGE_U
        R.MyResults.Mres_LL_U(MyN) = Mres_LL_SURCHARGE_U
        R.MyResults.Mres_LP_U(MyN) = Mres_LP_SURCHARGE_U
        R.MyResults.MRes_Zfriction(MyN) = MRes_Zfriction
        R.MyResults.MresTotal(MyN) = MresTotal

        '*****************  Compute Mdr - driving moments
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    E. Total driving moment calculation: ")
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    All the following loads are unfactored: ")
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Soil driving moment Mdr_SoilX = " & Round(Mdr_SoilX, 3) & UnitML)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Horizontal driving water Mdrive_WaterX = " & Round(Mdrive_WaterX, 3) & UnitML)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Vertical driving water Mdrive_WaterY = " & Round(Mdrive_WaterY, 3) & UnitML)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Horizontal resisting water Mres_WaterX = " & Round(Mres_WaterX, 3) & UnitML)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Vertical resisting water Mres_WaterY = " & Round(Mres_WaterY, 3) & UnitML)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Moment due to seismic acceleration (soil) M_EQsoil = " & Round(MY_EQsoil, 3) & UnitML)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Moment due to seismic acceleration (wall) M_EQwall = " & Round(MY_EQwall, 3) & UnitML)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Moment due to seismic acceleration (backfill) M_EQbackface = " & Round(MY_EQbackface, 3) & UnitML)

        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Permanent moment or building load moment Mdr_FL = " & Round(Mdr_FL_SURCHARGE, 3) & UnitML)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Unfavorable variable line load moment Mdr_LL = " & Round(Mdr_LL_SURCHARGE, 3) & UnitML)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Unfavorable permanent line load moment Mdr_LP = " & Round(Mdr_LP_SURCHARGE, 3) & UnitML)

        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Factored Permanent moment or building load moment Mdr_FL = " & Round(Mdr_FL_SURCHARGE_U, 3) & UnitML)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Factored Unfavorable variable line load moment Mdr_LL = " & Round(Mdr_LL_SURCHARGE_U, 3) & UnitML)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Factored Unfavorable permanent line load moment Mdr_LP = " & Round(Mdr_LP_SURCHARGE_U, 3) & UnitML)

        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Horizontal unfavorable loads moment Mdrive_LoadsX = " & Round(Mdrive_LoadsX, 3) & UnitML)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Vertical unfavorable loads moment Mdrive_LoadsY = " & Round(Mdrive_LoadsY, 3) & UnitML)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Edge moment MDR_Edge = " & Round(Med_Edge, 3) & UnitML)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Vertical resisting moment due to wave Mres_WaveY = " & Round(Mres_WaveY, 3) & UnitML)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Vertical driving moment due to wave Mdr_WaveY = " & Round(Mdr_WaveY, 3) & UnitML)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Horizontal driving moment due to wave M_FX_DR_Wave = " & Round(M_FX_DR_Wave, 3) & UnitML)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Horizontal resisting moment due to wave M_FX_RES_Wave = " & Round(M_FX_RES_wave, 3) & UnitML)
        ' Driving moments and the water resisting moments become totals for abutment and quay;
        ' Mdr_SUP is scaled here although only the bearing drive reads it.
        If R.GeneralType = WallGeneralGeometryTypes.Abutment Or R.GeneralType = WallGeneralGeometryTypes.Quay Then
            Mdr_SoilX *= R.AbutmentWidth
            Mdrive_WaterX *= R.AbutmentWidth
            Mdrive_WaterY *= R.AbutmentWidth
            Mres_WaterX *= R.AbutmentWidth
            Mres_WaterY *= R.AbutmentWidth
            MY_EQsoil *= R.AbutmentWidth
            MY_EQwall *= R.AbutmentWidth
            MY_EQbackface *= R.AbutmentWidth
            Mdr_FL_SURCHARGE *= R.AbutmentWidth
            Mdr_LL_SURCHARGE *= R.AbutmentWidth
            Mdr_LP_SURCHARGE *= R.AbutmentWidth
            Mdrive_LoadsX *= R.AbutmentWidth
            Mdrive_LoadsY *= R.AbutmentWidth
            Med_Edge *= R.AbutmentWidth
            Mdr_FL_SURCHARGE_U *= R.AbutmentWidth
            Mdr_LL_SURCHARGE_U *= R.AbutmentWidth
            Mdr_LP_SURCHARGE_U *= R.AbutmentWidth
            Mdr_SUP *= R.AbutmentWidth

        End If

        ' Quay_Delta_Meq is non-zero only for a quay wall with earthquake, so for other walls this
        ' addition changes nothing, though the two report lines are still written.
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Adjust wall seismic moment for infill Quay_Delta_Meq = " & Round(Quay_Delta_Meq, 3) & DS.ProjectInfo.UnitM)
        MY_EQwall += Quay_Delta_Meq
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Moment due to seismic acceleration (wall) M_EQwall = " & Round(MY_EQwall, 3) & DS.ProjectInfo.UnitM)

        ' tempMdrive is rebuilt here, so only Med_Edge and the edge water moment inside
        ' Mdrive_WaterX carry over from the back-edge block. The tidal branch removes the tidal
        ' moment unfactored and adds it back with the setup factor, a net MX_TidalUP ×
        ' (F_WaterDR_setup - 1): 20 with factor 1.3 adds 6.
        tempMdrive = Mdr_SoilX
        If ST.Water.IsTidal Then
            tempMdrive += (Mdrive_WaterX - Mres_WaterX) * F_WaterDR_setup
            tempMdrive += Mdrive_WaterY - MX_TidalUP - Mres_WaterY
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Uplift tidal lag moment Muplift_Tidal = " & Round(MX_TidalUP, 3) & UnitML)
            tempMdrive += MX_TidalUP * F_WaterDR_setup

        Else
            tempMdrive += (Mdrive_WaterX - Mres_WaterX) * TempUserCode_Send.S(0).F_WaterDR
            tempMdrive += Mdrive_WaterY - Mres_WaterY
        End If

        ' Wave moments take the bearing water factor, seismic moments F_EQ with the soil or wall
        ' sliding factor, and the unfavourable loads moments F_LV; factored surcharge moments and
        ' Med_Edge are added unchanged, and Mdr_SUP is not part of this total.
        tempMdrive += (M_FX_DR_Wave + Mdr_WaveY - Mres_WaveY) * F_WaterDR_Bearing
        tempMdrive += MY_EQsoil * F_Wbackfill_Sliding * TempUserCode_Send.S(0).F_EQ
        tempMdrive += MY_EQwall * F_Wwall_Sliding * TempUserCode_Send.S(0).F_EQ
        tempMdrive += MY_EQbackface * TempUserCode_Send.S(0).F_EQ
        tempMdrive += Mdr_FL_SURCHARGE_U
        tempMdrive += Mdr_LL_SURCHARGE_U
        tempMdrive += Mdr_LP_SURCHARGE_U
        tempMdrive += (Mdrive_LoadsX + Mdrive_LoadsY) * TempUserCode_Send.S(0).F_LV
        tempMdrive += Med_Edge
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    *Total driving moment: Mdr = Mdr_SoilX + Mdrive_WaterX + Mdrive_WaterY - Mres_WaterX - Mres_WaterY +")
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("   + M_FX_DR_Wave + MDR_waveUP - M_FX_DR_Wave - Mres_waveY+")
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    + M_EQsoil + M_EQwall + M_EQbackface + Mdr_FL_U + Mdr_LL_U + Mdr_LP_U + Mdrive_LoadsX + Mdrive_LoadsY + MDR_Edge = " & Round(tempMdrive, 3) & UnitML)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    ")
        R.MyResults.Mdr_SoilX(MyN) = Mdr_SoilX
        R.MyResults.Mdrive_WaterX(MyN) = Mdrive_WaterX
        R.MyResults.Mdrive_WaterY(MyN) = Mdrive_WaterY
        R.MyResults.Mres_WaterX(MyN) = Mres_WaterX
        R.MyResults.Mres_WaterY(MyN) = Mres_WaterY
        R.MyResults.M_EQsoil(MyN) = MY_EQsoil
        R.MyResults.M_EQwall(MyN) = MY_EQwall
        R.MyResults.M_EQbackface(MyN) = MY_EQbackface
        R.MyResults.Mdr_FL(MyN) = Mdr_FL_SURCHARGE
        R.MyResults.Mdr_LL(MyN) = Mdr_LL_SURCHARGE
        R.MyResults.Mdr_LP(MyN) = Mdr_LP_SURCHARGE
        R.MyResults.Mdr_FL_U(MyN) = Mdr_FL_SURCHARGE_U
        R.MyResults.Mdr_LL_U(MyN) = Mdr_LL_SURCHARGE_U
        R.MyResults.Mdr_LP_U(MyN) = Mdr_LP_SURCHARGE_U
        R.MyResults.Mdrive_LoadsX(MyN) = Mdrive_LoadsX
        R.MyResults.Mdrive_LoadsY(MyN) = Mdrive_LoadsY
        R.MyResults.MDR_Edge(MyN) = Med_Edge
        R.MyResults.Mdr(MyN) = tempMdrive


        '*****************  Compute Mnet - net moments on the wall resistance moment - driving moments
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    F. Net moment calculation: ")
        ' Example: MresTotal = 450 and tempMdrive = 300 give Mnet = 150.
        Dim Mnet As Double = MresTotal - tempMdrive
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    *Total net moment: Mnet = MresTotal - Mdr = " & Round(Mnet, 3) & UnitML)
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    ")

        R.MyResults.Mnet(MyN) = Mnet

        ' Resultant position on the base: Xc = 0, Mnet = 150 and Fbase = 100 give x_op = -1.5. A
        ' zero reaction falls back to Xc instead of dividing by 0.
        If Fbase <> 0 Then
            x_op = Xc - Mnet / Fbase
        Else
            x_op = Xc
        End If

        Dim xBase1_BearingCapacity As Double
        Dim xBase2_BearingCapacity As Double

        ' Fills the two base end x values; their distance is the base length used for the base
        ' stresses and for both bearing checks.
        R.SetBaseXlimits(xBase1_BearingCapacity, xBase2_BearingCapacity)

        Dim x_BaseEnteringPassiveZoneSlice_BC As Double = xBase1_BearingCapacity
        Dim x_BaseExitingPassiveZoneSlice_BC As Double = xBase2_BearingCapacity

        Dim Ubase_HeelForSliding As Double = Abs(xBase1_BearingCapacity - xBase2_BearingCapacity)
        Dim Fbase_ForSliding As Double = Fbase
        ' An inclined base (BetaWall in degrees, converted by RAD) is measured along the slope and
        ' takes a rotated normal force. Example: BetaWall = 10 turns a length of 4 into 4.06, and
        ' Fbase = 100 with Fdrive - Fres = 20 and DR_Side = -1 gives 98.48 + 3.47 = 101.95.
        If MyW.WallIsInclined = True And MyW.BetaWall <> 0.0 Then
            Ubase_HeelForSliding /= Abs(Cos(RAD(MyW.BetaWall)))
            Fbase_ForSliding = Fbase * Abs(Cos(RAD(MyW.BetaWall))) + (Fdrive - Fres) * Sin(RAD(MyW.BetaWall)) * -DR_Side
        End If
        'inclined walls must adjust the value Fbasehere by the vertical component of the drive and resistance in order to get the correct value for the horizontal base stress
        Dim Base_qMin As Double
        ' Returns the maximum base stress and fills Base_qMin for the sliding and overturning
        ' combination.
        Dim qmax As Double = Calc_RT_Wall_BaseStresses(MyN, R, ST, DR_Side, tempMdrive, _
                MresTotal, Fbase_ForSliding, x_op, Xc, Yc, _
                x_BaseEnteringPassiveZoneSlice_BC, _
                x_BaseExitingPassiveZoneSlice_BC, _
                Base_qMin, Ubase_HeelForSliding, MyScratch, P3.GeneralInfo)
        ' Overturning factor: MresTotal = 450 over tempMdrive = 300 gives 1.5, and a zero driving
        ' moment reports 100. An exception sets ToeFSrot to 0, which then fails the stage through
        ' the minimum below.
        Dim FSrot As Double
        Try
            If tempMdrive <> 0 Then
                FSrot = MresTotal / tempMdrive
            Else
                FSrot = 100
            End If
            ST.ToeFSrot = FSrot

        Catch ex As Exception
            ST.ToeFSrot = 0
        End Try
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    ** The partial safety factor against overturning is: FSrot = MresTotal / Mdr = " & Round(ST.ToeFSrot, 3))

        Dim Mtoe_Piles As Double
        Dim FXres_Piles As Double
        Try
            ' Pier-type support reactions receive the net moment from the routine's Mres and the
            ' factored tempMdrive, the base reaction and the net horizontal force; FXres_Piles is
            ' set to 0 if the call fails.
            Call Calculate_PierType_SupportReactions(MyN, R, MyW, DS, ST, MyB, MySoils, TempUserCode, DS.Supports, _
                  (Mres - tempMdrive), Fbase, (Fdrive - Fres), _
                  Mtoe_Piles, DR_Side, Windex, MyU, GWT, FXres_Piles, UseCustomLineMode, Wres, MyScratch, P3)

        Catch ex As Exception
            FXres_Piles = 0

        End Try

        ' Fres is raised after it was stored in R.MyResults.FXres, so that stored resistance
        ' excludes the pile share while the sliding factor, the inclinations and R.FXres include
        ' it.
        Fres += Abs(FXres_Piles)
        'Compute base sliding

        Dim Fsl As Double

        Try

            ' Base shear capacity is scaled to a total for abutment and quay and then divided by
            ' F_Sliding from the parameter code, not from the stage copy.
            Fsl = Calc_RT_Wall_BaseShear(MyN, R, ST, True, MyW)

            If R.GeneralType = WallGeneralGeometryTypes.Abutment Or R.GeneralType = WallGeneralGeometryTypes.Quay Then 'added 12-17-2015
                Fsl *= R.AbutmentWidth
            End If
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    ")
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    The base shear (unfactored) is: BaseShear = " & Round(Fsl, 3))
            Fsl /= TempUserCode.S(0).F_Sliding


            Dim SlidingForSlidingSafetyFactor As Double
            If MyW.WallIsInclined = True And MyW.BetaWall <> 0.0 Then
                Dim beta_rad As Double = RAD(MyW.BetaWall)
                Dim beta_cosine As Double = Abs(Cos(beta_rad))
                Dim beta_sine As Double = Abs(Sin(beta_rad))
                ' Inclined base: resistance and drive are projected with cos β and the normal
                ' force adds Fbase × sin β. Plain base example: Fsl = 40, Fres = 20 and Fdrive =
                ' 50 give (40 + 20) / 50 = 1.2.
                SlidingForSlidingSafetyFactor = (Fsl + (Fres * beta_cosine) + (Fbase * beta_sine)) / (Fdrive * beta_cosine)
            Else
                SlidingForSlidingSafetyFactor = (Fsl + Fres) / Fdrive
            End If

            ' Dividing by a zero Fdrive does not throw for Double values, so the zero case is
            ' replaced by 100 after the division; an exception in the shear routine reports -1.
            If Fdrive = 0 Then SlidingForSlidingSafetyFactor = 100
            ST.ToeFSpas = SlidingForSlidingSafetyFactor
        Catch ex As Exception
            ST.ToeFSpas = -1.0
        End Try

        If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    ** The partial safety factor against sliding is: FSpas = (BaseShear + FxRes) / FxDR = " & Round(ST.ToeFSpas, 3))

        '*****************  Set results values ***************
        R.MyResults.qMax(MyN) = qmax
        R.MyResults.qMin(MyN) = Base_qMin
        R.MyResults.FSrot(MyN) = ST.ToeFSrot
        R.MyResults.FSpas(MyN) = ST.ToeFSpas

        'set the embedment safety factor
        Try
            ' The embedment factor is the smaller of the sliding and overturning factors and
            ' becomes ToeFS, and a value below 1 marks the stage failed. ToeFS is lowered again by
            ' the bearing factor at the end, but HasFailed is set only here.
            ST.ToeFSembed = Min(ST.ToeFSpas, ST.ToeFSrot)
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    ")
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    ** The embedment safety factor is: FSembed =  Min(FSpas, FSrot) =  " & Round(ST.ToeFSembed, 3))
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    ")

            ST.ToeFS = ST.ToeFSembed
            If ST.ToeFS < 1 Then
                ST.HasFailed = True
            Else
                ST.HasFailed = False
            End If
        Catch ex As Exception

        End Try

        Dim Fbase_BearingCapacity As Double
        Dim Mres_FU As Double
        Dim qU As Double = 0
        Dim qu_FSbear_FU As Double = 0

        ' With bearing checks skipped, FS_Bearing, heel and toe results are not touched here, and
        ' the bearing values stored at the end stay 0.
        If SKIP_BEARING_CAPACITY_CHECKS = False Then

            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    ")
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Perform checks for bearing capacity (partial factors may be included here)")
            ' Bearing factors on wall and backfill weight default to F_LP and switch to the custom
            ' gravity bearing factors under the same flag as the sliding factors.
            Dim F_Backfill_Bearing As Double = TempUserCode_Send.S(0).F_LP
            Dim Fwall_Bearing As Double = TempUserCode_Send.S(0).F_LP

            If TempUserCode_Send.S(0).UseCustomGravityWallFactors Then
                F_Backfill_Bearing = TempUserCode_Send.S(0).F_gBackFill_Bearing
                Fwall_Bearing = TempUserCode_Send.S(0).F_gWall_Bearing
            End If

            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    ")
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Backfill safety factor: factor_Wbackfill = " & F_Backfill_Bearing)
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Wall safety factor: factor_Wwall = " & Fwall_Bearing)
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    ")

            ' Mres_FU starts from the routine's Mres and adds the extra wall share Mw × (F_LP -
            ' 1), support and edge friction moments and the unfactored line and footing moments;
            ' it is only stored.
            Mres_FU = Mres + Mw * (TempUserCode.S(0).F_LP - 1.0) + Mres_SUP + MRes_Zfriction + Mres_LL_SURCHARGE + Mres_FL_SURCHARGE
            ' Active drive factor: F_DriveEarth, or FS_DriveActive when custom; it scales the edge
            ' force and divides the backfill factor applied to FY_SoilXY.
            Dim F_Dr_active_bearing As Double = TempUserCode.S(0).F_DriveEarth
            If TempUserCode.S(0).UseCustomFS_DriveActive Then F_Dr_active_bearing = TempUserCode.S(0).FS_DriveActive

            ' Bearing reaction, built like Fbase but with bearing factors: water uplift is
            ' factored on its net (FY_WaterDR - FY_WaterUP), resisting and driving loads take F_LV
            ' and F_LVfavor, footing loads F_LP and F_LPfavor. Ws already holds any quay infill
            ' difference.
            Fbase_BearingCapacity = Ws * Fwall_Bearing + Nres_Soil * F_Backfill_Bearing
            Fbase_BearingCapacity += FYupSUP - (FY_WaterDR - FY_WaterUP) * TempUserCode.S(0).F_WaterDR
            Fbase_BearingCapacity += (-MY_WaveUP + FY_Wave_resistance) * F_WaterDR_Bearing
            If ST.Water.IsTidal Then Fbase_BearingCapacity += -MY_TidalUP * (F_WaterDR_setup - 1.0)
            Fbase_BearingCapacity += FY_ResLP * TempUserCode_Send.S(0).F_LV - FY_DrLP * TempUserCode.S(0).F_LVfavor
            Fbase_BearingCapacity += FYdLL_SURCHARGE_U
            Fbase_BearingCapacity += -FYupLL_SURCHARGE_U
            Fbase_BearingCapacity += FYdLP_SURCHARGE_U
            Fbase_BearingCapacity += -FYupLP_SURCHARGE_U
            Fbase_BearingCapacity += -FY_EQwall * TempUserCode_Send.S(0).F_EQ
            Fbase_BearingCapacity += -FY_EQsoil * TempUserCode_Send.S(0).F_EQ
            Fbase_BearingCapacity += FYdFL_SURCHARGE_U * TempUserCode_Send.S(0).F_LP 'Add favorable footing reactions
            Fbase_BearingCapacity += -FYupFL_SURCHARGE_U * TempUserCode_Send.S(0).F_LPfavor 'Note unfavorable footing reaction is negative

            ' The inclined soil component takes the ratio F_Backfill_Bearing /
            ' F_Dr_active_bearing: 1.35 over 1.5 gives 0.9.
            Fbase_BearingCapacity += FY_SoilXY * (F_Backfill_Bearing / F_Dr_active_bearing)  'Soil on back of wall, partial factor on vertical component
            Fbase_BearingCapacity += FY_EDGE * F_Dr_active_bearing

            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    *Total base reaction (for the bearing capacity calculations): Nbase = Wwall + Nres_soil + Nres_SUP + Nres_water - Fuplift_water + Nres_Loads - Ndr_Loads + ")
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("                                                                 + FZdown_LL_U - FZup_LL_U + FZdown_LP - FZup_LP - FY_EQwall - FY_EQsoil + FZdown_FL_U - FZup_FL_U +")
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("                                                                 + FY_SoilXY + FZdfr_Edge = " & Round(Fbase_BearingCapacity, 3) & UnitFL)
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    ")
            ' Resisting moment for bearing: wall and soil moments with bearing factors, loads
            ' moments with F_LV, factored surcharges and supports unchanged, and edge friction
            ' with the same active factor choice as above.
            Dim Fres_total_BearingCapacity As Double
            Fres_total_BearingCapacity = Mw * Fwall_Bearing
            Fres_total_BearingCapacity += Mres_SoilY * F_Backfill_Bearing
            Fres_total_BearingCapacity += Mres_SoilXY * F_Backfill_Bearing
            Fres_total_BearingCapacity += (Mres_LoadsX + Mres_LoadsY) * TempUserCode_Send.S(0).F_LV
            Fres_total_BearingCapacity += Mres_FL_SURCHARGE_U
            Fres_total_BearingCapacity += Mres_LL_SURCHARGE_U
            Fres_total_BearingCapacity += Mres_LP_SURCHARGE_U
            Fres_total_BearingCapacity += Mres_SUP

            If TempUserCode.S(0).UseCustomFS_DriveActive Then
                Fres_total_BearingCapacity += MRes_Zfriction * TempUserCode.S(0).FS_DriveActive
            Else
                Fres_total_BearingCapacity += MRes_Zfriction * TempUserCode.S(0).F_DriveEarth
            End If

            Fres_total_BearingCapacity += M_FX_RES_wave
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    *Total resisting moment (for the bearing capacity calculations): MresTotal = MresW + Mres_SoilY + Mres_SoilXY + Mres_LoadsX + Mres_LoadsY + Mres_FL + ")
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("                                                                                + Mres_LL + Mres_LP + MRes_Zfriction = " & Round(Fres_total_BearingCapacity, 3) & UnitML)
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    ")
            ' Driving moment for bearing. Tidal stages factor both water moments by the setup
            ' factor and add the tidal excess MX_TidalUP × (factor - 1); otherwise the horizontal
            ' water moment uses the stage code's F_WaterDR and the vertical one the parameter
            ' code's. Unlike tempMdrive, Mdr_SUP is included and seismic moments carry F_EQ alone.
            Dim Fdrive_BearingCapacity As Double
            Fdrive_BearingCapacity = Mdr_SoilX
            If ST.Water.IsTidal Then
                Fdrive_BearingCapacity += (Mdrive_WaterX - Mres_WaterX) * F_WaterDR_setup
                Fdrive_BearingCapacity += (Mdrive_WaterY - Mres_WaterY) * F_WaterDR_setup
                Fdrive_BearingCapacity += MX_TidalUP * (F_WaterDR_setup - 1.0)
            Else
                Fdrive_BearingCapacity += (Mdrive_WaterX - Mres_WaterX) * TempUserCode_Send.S(0).F_WaterDR
                Fdrive_BearingCapacity += (Mdrive_WaterY - Mres_WaterY) * TempUserCode.S(0).F_WaterDR
            End If
            Fdrive_BearingCapacity += (M_FX_DR_Wave + Mdr_WaveY - Mres_WaveY) * F_WaterDR_Bearing
            Fdrive_BearingCapacity += MY_EQsoil * TempUserCode_Send.S(0).F_EQ
            Fdrive_BearingCapacity += MY_EQwall * TempUserCode_Send.S(0).F_EQ
            Fdrive_BearingCapacity += MY_EQbackface * TempUserCode_Send.S(0).F_EQ
            Fdrive_BearingCapacity += Mdr_FL_SURCHARGE_U
            Fdrive_BearingCapacity += Mdr_LL_SURCHARGE_U
            Fdrive_BearingCapacity += Mdr_LP_SURCHARGE_U
            Fdrive_BearingCapacity += (Mdrive_LoadsX + Mdrive_LoadsY) * TempUserCode_Send.S(0).F_LV
            Fdrive_BearingCapacity += Med_Edge
            Fdrive_BearingCapacity += Mdr_SUP

            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    *Total driving moment (for the bearing capacity calculations): Mdr = Mdr_SoilX + Mdrive_WaterX + Mdrive_WaterY - Mres_WaterX - Mres_WaterY + M_EQsoil + M_EQwall + ")
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("                                                                        + M_EQbackface + Mdr_FL + Mdr_LL + Mdr_LP + Mdrive_LoadsX + Mdrive_LoadsY + MDR_Edge = " & Round(Fdrive_BearingCapacity, 3) & UnitML)
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    ")
            ' Bearing resultant position, found by the same rule as x_op but from the bearing
            ' totals.
            Dim Mnet_BearingCapacity As Double = Fres_total_BearingCapacity - Fdrive_BearingCapacity
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    *Total net moment: Mnet = MresTotal - Mdr = " & Round(Mnet_BearingCapacity, 3) & UnitML)
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    ")
            Dim x_op_capacity As Double

            If Fbase_BearingCapacity <> 0 Then
                x_op_capacity = Xc - Mnet_BearingCapacity / Fbase_BearingCapacity
            Else
                x_op_capacity = Xc
            End If

            ' Both bearing checks use the same base ends as the sliding stresses.
            Dim x_BaseEnteringPassiveZoneSlice_FS As Double = xBase1_BearingCapacity
            Dim x_BaseExitingPassiveZoneSlice_FS As Double = xBase2_BearingCapacity

            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Base stress(for the bearing capacity calculations)")
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    ")
            R.MyResults.Nbase_BC(MyN) = Fbase_BearingCapacity
            R.MyResults.MresTotal_BC(MyN) = Fres_total_BearingCapacity
            R.MyResults.Mdr_BC(MyN) = Fdrive_BearingCapacity
            ' Normal force on an inclined base, rotated as before; the horizontal net still comes
            ' from the sliding totals Fdrive and Fres.
            Dim bearing_base_HorizontalBase As Double = Fbase_BearingCapacity
            If MyW.WallIsInclined = True And MyW.BetaWall <> 0.0 Then bearing_base_HorizontalBase = Fbase_BearingCapacity * Abs(Cos(RAD(MyW.BetaWall))) + (Fdrive - Fres) * Sin(RAD(MyW.BetaWall)) * -DR_Side
            'inclined walls must adjust the value Fbasehere by the vertical component of the drive and resistance in order to get the correct value for the horizontal base stress
            Dim Base_qMin_BearingCapacitycheck As Double
            ' qMax_BC combines the bearing moments and reaction with the base ends and the sliding
            ' base length Ubase_HeelForSliding.
            Dim qMax_BC As Double = Calc_RT_Wall_BaseStresses(MyN, R, ST, DR_Side, Fdrive_BearingCapacity, _
                    Fres_total_BearingCapacity, bearing_base_HorizontalBase, x_op_capacity, Xc, Yc, _
                    x_BaseEnteringPassiveZoneSlice_FS, _
                    x_BaseExitingPassiveZoneSlice_FS, Base_qMin_BearingCapacitycheck, Ubase_HeelForSliding, _
                    MyScratch, P3.GeneralInfo)
            R.MyResults.qMax_BC(MyN) = qMax_BC
            'Bearing capacity 1 ...find the bearing capacity based on the bearing capacity critical combination
            'eccentricity, maximum base stress 
            Dim efactor As Double = 0
            Dim width_HorizontalBase As Double = RT_WAll_FindAverageBaseAngleRad(R, ST.DR_Side)
            Dim eFSBear As Double = 0
            ' An abutment with piles skips both soil bearing checks; FS_Bearing is then not set
            ' here, and efactor and eFSBear stay 0.
            If R.GeneralType = WallGeneralGeometryTypes.Abutment And R.Piles.Count > 0 Then
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Reported bearing capacity safety factor will be based solely on pile capacities")
            Else

                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Calculation of Bearing capacity safety factor (Bearing capacity critical combinations))")
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    ")
                ' Av_X_for_BearingCapacity starts at the base level R.y(0); an inclined wall adds
                ' its base length for angle β times sin β.
                Dim Av_X_for_BearingCapacity As Double = R.y(0)
                If MyW.WallIsInclined Then
                    Dim beta_wall_CD As Double = 0.0
                    beta_wall_CD = RAD(MyW.BetaWall)
                    Av_X_for_BearingCapacity += R.ReturnWallBase(beta_wall_CD) * Sin(RAD(MyW.BetaWall))
                End If
                Dim e_BC As Double
                Try

                    ' Effective width: e_BC is the eccentricity of the resultant from the base
                    ' centre, and x_node2 = B - 2e. Example: B = 4, net moment 40 and reaction 120
                    ' give e = 2 - 0.333 = 1.667 and width 0.667. A net moment of 0 gives e = 2
                    ' and width 0, which throws, so efactor becomes 0.
                    Dim x_node1_bearingCapacity As Double = 0.5 * (x_BaseExitingPassiveZoneSlice_FS + x_BaseEnteringPassiveZoneSlice_FS)
                    Dim Ubase_BC_HorizontalBase As Double = System.Math.Abs(x_BaseExitingPassiveZoneSlice_FS - x_BaseEnteringPassiveZoneSlice_FS)
                    e_BC = Ubase_BC_HorizontalBase / 2 - (Fres_total_BearingCapacity - Fdrive_BearingCapacity) / Fbase_BearingCapacity
                    Dim x_node2_bearingCapacity As Double = Ubase_BC_HorizontalBase - 2 * e_BC
                    If x_node2_bearingCapacity <= 0.0 Then Throw New Exception

                    ' Load inclination in degrees from the net horizontal force over the bearing
                    ' reaction: 30 over 100 gives atan 0.3, about 16.7°. Fres here already
                    ' includes the pile share.
                    Dim phi As Double
                    If Fbase_BearingCapacity <> 0.0 Then
                        phi = Atan(Abs((Fdrive - Fres) / Fbase_BearingCapacity)) * 180 / PI
                    Else
                        phi = 0.0

                    End If

                    ' eY passes the magnitude of the net horizontal force Fdrive - Fres.
                    Dim eY As Double = Abs(Fdrive - Fres)

                    ''''************************ Bearing capacity 1 call routine RT_Wall_BearingCapacity
                    qU = RT_Wall_BearingCapacity_qU(MyN, x_node1_bearingCapacity, Ubase_BC_HorizontalBase, Av_X_for_BearingCapacity, -0.51 * DR_Side,
                                                   MyW, R, phi, True, False, ST, GWT, MySoils, MyB,
                                                   TempUserCode, DS, MyU, False, UseCustomLineMode, x_node2_bearingCapacity,
                                                   width_HorizontalBase, Wres, eY, Fbase_BearingCapacity, MyScratch, P3)

                    ' Capacity over design stress: qU = 600, qMax_BC = 200 and F_Bearing = 1.5
                    ' give 600 / 300 = 2.
                    efactor = qU / (qMax_BC * TempUserCode_Send.S(0).F_Bearing)
                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    ")

                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    ** qmax = qmax_U/FSbear = " & Round(qMax_BC, 3) & P3.GeneralInfo.UnitS & "/" & Round(TempUserCode_Send.S(0).F_Bearing, 3) & " = " & Round(qMax_BC * TempUserCode_Send.S(0).F_Bearing, 3) & P3.GeneralInfo.UnitS)
                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    ** Bearing capacity safety factor: FSbear_FU = Qu / qmax = " & Round(efactor, 3))
                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    ")
                Catch ex As Exception
                    efactor = 0.0
                End Try
                ' Stored even when the check failed; e_BC then keeps whatever was computed before
                ' the failure and FSbear_BC is 0.
                R.MyResults.eXX_BC(MyN) = e_BC
                R.MyResults.qMax_BC(MyN) = qMax_BC
                R.MyResults.Qu_BC(MyN) = qU
                R.MyResults.FSbear_BC(MyN) = efactor


                'Bearing capacity 2...find the bearing capacity based on the overturning and sliding critical combination
                'eccentricity, maximum base stress 
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    Calculation of Bearing capacity safety factor (Overturning and sliding critical combinations))")
                Try
                    Dim x_node1_bearing As Double = 0.5 * (x_BaseExitingPassiveZoneSlice_BC + x_BaseEnteringPassiveZoneSlice_BC)
                    Dim Ubase_Sliding As Double = System.Math.Abs(x_BaseExitingPassiveZoneSlice_BC - x_BaseEnteringPassiveZoneSlice_BC)
                    ' This second bearing check uses the overturning and sliding combination
                    ' (MresTotal, tempMdrive, Fbase), not the bearing-capacity combination. A
                    ' zero Fbase gives a non-finite e, and x_node2_bearing then fails the test
                    ' below or carries NaN into the call.
                    Dim e_sliding As Double = Ubase_Sliding / 2 - (MresTotal - tempMdrive) / Fbase
                    Dim x_node2_bearing As Double = Ubase_Sliding - 2 * e_sliding

                    If x_node2_bearing <= 0.0 Then Throw New Exception
                    Dim phi_sliding As Double
                    If Fbase <> 0.0 Then
                        ' Inclination here uses Fdrive alone over Fbase, while eY_sliding passes
                        ' the net Fdrive - Fres.
                        phi_sliding = Atan(Abs(Fdrive / Fbase)) * 180 / PI
                    Else
                        phi_sliding = 0.0

                    End If

                    Dim eY_sliding As Double = Abs(Fdrive - Fres)

                    qu_FSbear_FU = RT_Wall_BearingCapacity_qU(MyN, x_node1_bearing, Ubase_Sliding, Av_X_for_BearingCapacity, -0.51 * DR_Side,
                        MyW, R, phi_sliding, True, False, ST, GWT, MySoils, MyB,
                        TempUserCode, DS, MyU, True, UseCustomLineMode, x_node2_bearing,
                        width_HorizontalBase, Wres, eY_sliding, Fbase, MyScratch, P3)

                    ' Divided by the sliding-combination qmax from the first base stress call. Qu
                    ' and FSbear are stored only on success; a failure leaves eFSBear at 0.
                    eFSBear = qu_FSbear_FU / (qmax * TempUserCode_Send.S(0).F_Bearing)
                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    ")

                    If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    ** Bearing capacity safety factor: FSbear = Qu / qmax = " & Round(eFSBear, 3))


                    R.MyResults.Qu(MyN) = qu_FSbear_FU
                    R.MyResults.FSbear(MyN) = eFSBear

                Catch ex As Exception
                    eFSBear = 0.0
                End Try

                ' Same arguments as the first base stress call, so qmax and Base_qMin are
                ' recomputed after the bearing checks for the stored contact pressures.
                qmax = Calc_RT_Wall_BaseStresses(MyN, R, ST, DR_Side, tempMdrive, MresTotal, Fbase_ForSliding, x_op, Xc, Yc, x_BaseEnteringPassiveZoneSlice_BC, _
                 x_BaseExitingPassiveZoneSlice_BC, Base_qMin, Ubase_HeelForSliding, MyScratch, P3.GeneralInfo)
                'this is for contact pressures
                ST.FS_Bearing = Min(efactor, eFSBear)

                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    ")
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("    ** The Bearing capacity safety factor is FS_Bearing = Min(FSBear_FU, FSBear)= " & Round(ST.FS_Bearing, 3))

            End If

            Dim M_heel_net As Object
            Dim FY_heel_net As Object
            Try
                ' ReDim Preserve grows the heel arrays to index MyN and keeps earlier stages; both
                ' start at 0, so a False return or an exception stores 0.
                ReDim Preserve R.Mheel(MyN)
                ReDim Preserve R.Vheel(MyN)
                R.Mheel(MyN) = 0.0
                R.Vheel(MyN) = 0.0
                Dim CalcHeelMV As Boolean = Calc_RT_HeelMV(MyN, R, gconc_units, M_heel_net, FY_heel_net, FY_EDGE, False, MyU, DS.Supports, Windex, P3.GeneralInfo)
                If CalcHeelMV Then
                    R.Mheel(MyN) = M_heel_net
                    R.Vheel(MyN) = FY_heel_net

                End If

            Catch ex As Exception

            End Try

            Dim M_TOEasXX As Object
            Dim FY_toe As Object
            Try
                ReDim Preserve R.Mtoe(MyN)
                ReDim Preserve R.Vtoe(MyN)
                R.Mtoe(MyN) = 0.0
                R.Vtoe(MyN) = 0.0

                Dim CalcToeMV As Boolean = False
                ' Toe moment and shear follow the same pattern, with 0.0 in the place where the
                ' heel call passes FY_EDGE.
                CalcToeMV = Calc_RT_ToeMV(MyN, R, gconc_units, M_TOEasXX, FY_toe, 0.0, False, MyU, DS.Supports, Windex, P3.GeneralInfo)
                If CalcToeMV Then
                    R.Mtoe(MyN) = M_TOEasXX
                    R.Vtoe(MyN) = FY_toe

                End If
            Catch ex As Exception

            End Try
        End If

        ' Final per-stage arrays on R. Qmax receives the second check's capacity qu_FSbear_FU and
        ' Qmax_FU the first check's qU; Wwall is a single value that each stage overwrites.
        Try
            R.BaseShear(MyN) = Fsl
            R.FXres_Piles(MyN) = FXres_Piles
            R.FXres(MyN) = Fres
            R.FXres_Key(MyN) = Fres_Key
            R.FXres_SUP(MyN) = FXres_SUP
            R.FXdr(MyN) = Fdrive
            R.Nrbase(MyN) = Fbase
            R.Nres(MyN) = Nres
            R.Mres(MyN) = Mres
            R.Mdr(MyN) = tempMdrive
            R.QbaseMax(MyN) = qmax
            R.QbaseMin(MyN) = Base_qMin
            R.Qmax(MyN) = qu_FSbear_FU
            R.Nrbase_FU(MyN) = Fbase_BearingCapacity
            R.Mres_FU(MyN) = Mres_FU
            R.Qmax_FU(MyN) = qU
            R.Wwall = Ws
            ' x_BackEdgeDR is reused for the resistance without the pile share, floored at 0, and
            ' tBase is the drive left over, also floored at 0. Example: Fres = 60 with 15 from
            ' piles and Fdrive = 50 give 45 and tBase = 5.
            x_BackEdgeDR = Fres - FXres_Piles
            x_BackEdgeDR = Max(x_BackEdgeDR, 0)
            Dim tBase_Net As Object = Max(Fdrive - x_BackEdgeDR, 0)
            R.tBase(MyN) = tBase_Net
        Catch ex As Exception

        End Try
        ' The overall factor also covers bearing. When bearing checks are skipped or an abutment
        ' with piles is used, FS_Bearing is not set in this method, so whatever ST already holds
        ' takes part in the minimum.
        ST.ToeFS = Min(ST.ToeFS, ST.FS_Bearing)

    End Sub


End Module
