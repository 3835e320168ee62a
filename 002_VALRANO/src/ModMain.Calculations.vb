' Calculation helpers of ModMain (pressures, stability indexes, surcharge effects) that the calculator modules call unqualified.
Partial Module ModMain

    ' Calculate_BasalFSIndex: 19 args, e.g. (MyN, MyW, MyB, MyST, MyST, MyGWT, MyI, MySoils, tempUserCode, DS, FS_Circular, UseCustomLineMode, ErrorString, MyUpDatum, True, MyST.MyXML, Windex, MyWinst, P3)
    Public Function Calculate_BasalFSIndex(ByRef MyN As Object, ByRef MyW As Object, ByRef MyB As Object, ByRef MyST As Object, ByRef MyST_4 As Object, ByRef MyGWT As Object, ByRef MyI As Object, ByRef MySoils As Object, ByRef tempUserCode As Object, ByRef DS As Object, ByRef FS_Circular As Object, ByRef UseCustomLineMode As Object, ByRef ErrorString As Object, ByRef MyUpDatum As Object, ByRef A14 As Object, ByRef MyXML As Object, ByRef Windex As Object, ByRef MyWinst As Object, ByRef P3 As Object) As Double
        Throw New NotImplementedException
    End Function

    ' Calculate_BasalFSIndex_CircularSlope: 19 args, e.g. (P3, MyN, MyW, MyB, MyST, DS.Staging(0).S(MyN), MyGWT, MyI, MySoils, cc, DS, FS_Circular, UseCustomLineMode, ErrorString, MyUpDatum, True, MyST.MyXML, Windex, True)
    Public Function Calculate_BasalFSIndex_CircularSlope(ByRef P3 As Object, ByRef MyN As Object, ByRef MyW As Object, ByRef MyB As Object, ByRef MyST As Object, ByRef S As Object, ByRef MyGWT As Object, ByRef MyI As Object, ByRef MySoils As Object, ByRef cc As Object, ByRef DS As Object, ByRef FS_Circular As Object, ByRef UseCustomLineMode As Object, ByRef ErrorString As Object, ByRef MyUpDatum As Object, ByRef A15 As Object, ByRef MyXML As Object, ByRef Windex As Object, ByRef A18 As Object) As Double
        Throw New NotImplementedException
    End Function

    ' Calculate_BuildingSurchargeOnWall: 11 args, e.g. (MyN, P3.Buildings(i), P3.Buildings(i).Foot, MyW, MyB, MyST, DS, LoadFactor_Building, MyWinst, MyScratch, P3)
    Public Sub Calculate_BuildingSurchargeOnWall(ByRef MyN As Object, ByRef Buildings As Object, ByRef Foot As Object, ByRef MyW As Object, ByRef MyB As Object, ByRef MyST As Object, ByRef DS As Object, ByRef LoadFactor_Building As Object, ByRef MyWinst As Object, ByRef MyScratch As Object, ByRef P3 As Object)
        Throw New NotImplementedException
    End Sub

    ' Calculate_FShyd_SimpleFlow: 9 args, e.g. (MyN, MyST, MyW, MyGWT, tempUserCode.S(0), MyI, True, MyST.MyXML, DS.Staging(Windex).Water)
    Public Sub Calculate_FShyd_SimpleFlow(ByRef MyN As Object, ByRef MyST As Object, ByRef MyW As Object, ByRef MyGWT As Object, ByRef S As Object, ByRef MyI As Object, ByRef A6 As Object, ByRef MyXML As Object, ByRef Water As Object)
        Throw New NotImplementedException
    End Sub

    ' Calculate_FootingStressesOnWallNoPiles: 18 args, e.g. (tempfooting, MyW, ST, MyN, DS, tempUserCode, SoilCase1, EchoString, DR_Side, UseStandardFactorB, StandardFactor, i, Windex, MySoils, MyWi, False, MyScratch, P3)
    Public Sub Calculate_FootingStressesOnWallNoPiles(ByRef tempfooting As Object, ByRef MyW As Object, ByRef ST As Object, ByRef MyN As Object, ByRef DS As Object, ByRef tempUserCode As Object, ByRef SoilCase1 As Object, ByRef EchoString As Object, ByRef DR_Side As Object, ByRef UseStandardFactorB As Object, ByRef StandardFactor As Object, ByRef i As Object, ByRef Windex As Object, ByRef MySoils As Object, ByRef MyWi As Object, ByRef A15 As Object, ByRef MyScratch As Object, ByRef P3 As Object)
        Throw New NotImplementedException
    End Sub

    ' Calculate_HorPointLoad_Sx_Wall: 12 args, e.g. (LoadX, LoadY, zLev, X, Y, Z, MyN, ST, MyW, False, DS, DX)
    Public Sub Calculate_HorPointLoad_Sx_Wall(ByRef LoadX As Object, ByRef LoadY As Object, ByRef zLev As Object, ByRef X As Object, ByRef Y As Object, ByRef Z As Object, ByRef MyN As Object, ByRef ST As Object, ByRef MyW As Object, ByRef A9 As Object, ByRef DS As Object, ByRef DX As Object)
        Throw New NotImplementedException
    End Sub

    ' Calculate_SX3D_AtPoint: 22 args, e.g. (MyN, P3.Buildings, P3.Footings, DS.LineLoads, DS.Surcharges, RB.xp(i), MyW.Y, RB.yp(i), 0.35, ST, MyW, DS, 0, THETArad, tempUserCode, DR_Side, SoilCase1, UseStandardFactorB, StandardFactor, CBool(0), )
    Public Function Calculate_SX3D_AtPoint(ByRef MyN As Object, ByRef Buildings As Object, ByRef Footings As Object, ByRef LineLoads As Object, ByRef Surcharges As Object, ByRef xp As Object, ByRef Y As Object, ByRef yp As Object, ByRef A8 As Object, ByRef ST As Object, ByRef MyW As Object, ByRef DS As Object, ByRef A12 As Object, ByRef THETArad As Object, ByRef tempUserCode As Object, ByRef DR_Side As Object, ByRef SoilCase1 As Object, ByRef UseStandardFactorB As Object, ByRef StandardFactor As Object, ByRef A19 As Object, ByRef result As Object, ByRef P3 As Object) As Double
        Throw New NotImplementedException
    End Function

    ' Calculate_SZ_BuildingFootings_AtPoint: 11 args, e.g. (MyN, BLD, S.x(J, K), S.y(J, K), S.z(J, K), S.v(J, K), DS.Staging(0).S(nSti), DS.Staging(0).MyWall, DS, tempUserCode, P3)
    Public Function Calculate_SZ_BuildingFootings_AtPoint(ByRef MyN As Object, ByRef BLD As Object, ByRef x As Object, ByRef y As Object, ByRef z As Object, ByRef v As Object, ByRef S As Object, ByRef MyWall As Object, ByRef DS As Object, ByRef tempUserCode As Object, ByRef P3 As Object) As Double
        Throw New NotImplementedException
    End Function

    ' Calculate_Seismic_Pres: 21 args, e.g. (MyN, MyDrSide, MyW, MyST, DS.Staging(Windex).Water, DS.MyInfo, MyB, tempUserCode, False, EchoString, True, False, DS, Windex, UseCustomLineMode, MySoils, TabIndent & ControlChars.Tab, True, MyXML, MyS)
    Public Sub Calculate_Seismic_Pres(ByRef MyN As Object, ByRef MyDrSide As Object, ByRef MyW As Object, ByRef MyST As Object, ByRef Water As Object, ByRef MyInfo As Object, ByRef MyB As Object, ByRef tempUserCode As Object, ByRef A8 As Object, ByRef EchoString As Object, ByRef A10 As Object, ByRef A11 As Object, ByRef DS As Object, ByRef Windex As Object, ByRef UseCustomLineMode As Object, ByRef MySoils As Object, ByRef Tab As Object, ByRef A17 As Object, ByRef MyXML As Object, ByRef MyScratch As Object, ByRef P3 As Object)
        Throw New NotImplementedException
    End Sub

    ' Calculate_TiebackRock_L: 7 args, e.g. (B, Lfree, Me.Lfix, tELEV, Me.angleZ, P3.GeneralInfo, P3)
    Public Function Calculate_TiebackRock_L(ByRef B As Object, ByRef Lfree As Object, ByRef Lfix As Object, ByRef tELEV As Object, ByRef angleZ As Object, ByRef GeneralInfo As Object, ByRef P3 As Object) As Double
        Throw New NotImplementedException
    End Function

    ' Calc_RT_Wall_BuildingFootOnTop: 16 args, e.g. (MyN, P3.Buildings, R, MyW, ST, DR_Side, Xc, Yc, Mres_FL, Mdr_FL, FXres_FL, FxDR_FL, FZdown_FL, FZup_FL, UNITS_ADJUST_FOOTING, P3)
    Public Sub Calc_RT_Wall_BuildingFootOnTop(ByRef MyN As Object, ByRef Buildings As Object, ByRef R As Object, ByRef MyW As Object, ByRef ST As Object, ByRef DR_Side As Object, ByRef Xc As Object, ByRef Yc As Object, ByRef Mres_FL As Object, ByRef Mdr_FL As Object, ByRef FXres_FL As Object, ByRef FxDR_FL As Object, ByRef FZdown_FL As Object, ByRef FZup_FL As Object, ByRef UNITS_ADJUST_FOOTING As Object, ByRef P3 As Object)
        Throw New NotImplementedException
    End Sub

    ' Calc_RT_Wall_BuildingsSur: 15 args, e.g. (n, P3.Buildings, R, Wres, W.X, W.Y, ST, GWT, MyB, MyU, MySoils, DS, TempUserCode, W, P3)
    Public Sub Calc_RT_Wall_BuildingsSur(ByRef n As Object, ByRef Buildings As Object, ByRef R As Object, ByRef Wres As Object, ByRef X As Object, ByRef Y As Object, ByRef ST As Object, ByRef GWT As Object, ByRef MyB As Object, ByRef MyU As Object, ByRef MySoils As Object, ByRef DS As Object, ByRef TempUserCode As Object, ByRef W As Object, ByRef P3 As Object)
        Throw New NotImplementedException
    End Sub

    ' Set3D_AnalysisRatios: 17 args, e.g. (MyN, MyST, MyW, DS, MySoils, SA, MyDrSide, SetWallInclinesForMinPressureOpts, MyB, MyST.Drive_3D_RatioResults, MyFRM, TXT_Up, DS_Index, Windex, MyScratch, False, P3)
    Public Sub Set3D_AnalysisRatios(ByRef MyN As Object, ByRef MyST As Object, ByRef MyW As Object, ByRef DS As Object, ByRef MySoils As Object, ByRef SA As Object, ByRef MyDrSide As Object, ByRef SetWallInclinesForMinPressureOpts As Object, ByRef MyB As Object, ByRef Drive_3D_RatioResults As Object, ByRef MyFRM As Object, ByRef TXT_Up As Object, ByRef DS_Index As Object, ByRef Windex As Object, ByRef MyScratch As Object, ByRef A15 As Object, ByRef P3 As Object)
        Throw New NotImplementedException
    End Sub

    ' SetSlicesCustomLimits: 21 args, e.g. (MyN, DR_Side, DS, MyB, MySoils, SS, SLP, R, Windex, tempUserCode, OptionIncludeWaterOnSides, Xground, Zground, UseCustomLineMode, CustomFailureSurface, UseSlopeCodeB, False, 1.0, OptForceCustomSurface)
    Public Sub SetSlicesCustomLimits(ByRef MyN As Object, ByRef DR_Side As Object, ByRef DS As Object, ByRef MyB As Object, ByRef MySoils As Object, ByRef SS As Object, ByRef SLP As Object, ByRef R As Object, ByRef Windex As Object, ByRef tempUserCode As Object, ByRef OptionIncludeWaterOnSides As Object, ByRef Xground As Object, ByRef Zground As Object, ByRef UseCustomLineMode As Object, ByRef CustomFailureSurface As Object, ByRef UseSlopeCodeB As Object, ByRef A16 As Object, ByRef A17 As Object, ByRef OptForceCustomSurface As Object, ByRef P3 As Object, ByRef A20 As Object)
        Throw New NotImplementedException
    End Sub


End Module
