' Performs a free-earth analysis of a wall held by a single support level, and a rotational safety
' check for cantilever walls. Both rest on moment sums, taken about a support node, of trapezoidal
' pressure segments and nodal point loads. Anch_Conventional sends both free-earth and fixed-earth
' stages to Anch_FreeEarth. Anch_FreeEarth places loads and driving pressures, then uses i_MBot to
' find the node below excavation where the moment about the support balances, and applies the
' shear there as the support reaction. It then recomputes shear and moment, trims everything below
' that node, derives toe safety, slopes and deflections, and writes them into column MyN of the
' wall results. Cant_Toe_ROT splits nodal loads by sign, compares overturning and resisting
' moments from Mtop_about_i, then searches downward for the first node where that ratio reaches 1.
' Elevations fall as the node index rises, and QLOAD, PSlope and the pressure arrays are changed
' in place between steps, so their order matters.
Option Strict Off
Option Explicit On
Imports System.Math
Imports VALRANO.MOD_Supports
Imports VALRANO.MOD_WallTemplate
Imports VALRANO.MOD_StageClass
Imports VALRANO.MOD_BoringClass
Imports VALRANO.MOD_DesignSectionClass
Imports VALRANO.MODprojectInfo
Imports VALRANO.MOD_3D_Project
Imports VALRANO.MODwater
Imports VALRANO.MOD_XmlResults
Imports VALRANO.MOD_SoilCodes

Partial Module MOD_DeepCalculator
    ''' <summary>
    ''' Returns the ratio of resisting to overturning moment about node i_SP for the whole wall
    ''' above it. Through ReqToe it also gives the embedment below the excavation node at which that
    ''' ratio first reaches 1, or -1 if none does. ST.ToeFSrot_Mdr and ST.ToeFSrot_Mres are reset
    ''' here because they are updated only when the overturning moment is nonzero.
    ''' </summary>
    Function Cant_Toe_ROT(ByVal MyN As Integer, ByRef MyW As WallResults, ByRef ST As Stage, ByVal DR_Side As Integer, ByVal i_SP As Integer, ByRef QL() As Double, ByVal Elpass As Double, ByRef ReqToe As Double, ByRef WaterFDR As Double, ByRef WaterFRES As Double, ByVal UseNetWaterMethodB As Boolean, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result, ByRef UseTotalMethodB As Boolean, ByRef Winst As WallInstance, ByRef MyI As ProjectInformation) As Double
        'get FSotm value at the support level to assess is wall embedment is OK.
        Dim RotFS As Double
        Dim RotFSi As Double
        ST.ToeFSrot_Mdr = 0
        ST.ToeFSrot_Mres = 0
        'Calculate moment about the wall
        Dim i, ii As Integer, MomtopDR As Double, MomtopRES As Double
        'at wall top
        Dim WIpDR(MyW.Nd) As Double, WJpDR(MyW.Nd) As Double
        Dim WIpRES(MyW.Nd) As Double, WJpRES(MyW.Nd) As Double
        Dim QLOAD_D(MyW.Nd) As Double, QLOAD_R(MyW.Nd) As Double
        '
        Dim iNodeDrLeft As Integer
        Dim iNodeDrRight As Integer
        ' The sign of DR_Side decides which part of the split loads drives. For -1, the positive
        ' loads join the driving pressures and are summed with side -1. For any other value, the
        ' negative loads drive with side 1 and the roles swap.
        If DR_Side = -1 Then
            'get active 
            Place_SidePres(MyN, MyW, WIpDR, WJpDR, Elpass, DR_Side, DR_Side, WaterFDR, WaterFRES, UseNetWaterMethodB, UseTotalMethodB)
            Place_SidePresRES(MyN, MyW, WIpRES, WJpRES, Elpass, -1 * DR_Side, DR_Side, WaterFDR, WaterFRES, UseNetWaterMethodB, UseTotalMethodB)

            ' Each nodal load is split by sign: a node with QL = -3 gives 0 to QLOAD_D and -3 to
            ' QLOAD_R, and a node with 5 gives 5 and 0.
            For iNodeDrLeft = 0 To MyW.Nd
                QLOAD_D(iNodeDrLeft) = Max(QL(iNodeDrLeft), 0)
                QLOAD_R(iNodeDrLeft) = Min(QL(iNodeDrLeft), 0)
            Next iNodeDrLeft
            'get overturning moment FSdr
            MomtopDR = Mtop_about_i(i_SP, 0, MyW, QLOAD_D, WIpDR, WJpDR, 0, -1, Winst)
            ' Absolute values are taken so the ratio below does not depend on the sign convention
            ' of either side.
            MomtopDR = Math.Abs(MomtopDR)
            'get resisting moment FSres
            MomtopRES = Mtop_about_i(i_SP, 0, MyW, QLOAD_R, WIpRES, WJpRES, 0, 1, Winst)
            MomtopRES = Math.Abs(MomtopRES)

        Else

            'get active 
            Place_SidePres(MyN, MyW, WIpDR, WJpDR, Elpass, DR_Side, DR_Side, WaterFDR, WaterFRES, UseNetWaterMethodB, UseTotalMethodB)
            Place_SidePresRES(MyN, MyW, WIpRES, WJpRES, Elpass, -1, DR_Side, WaterFDR, WaterFRES, UseNetWaterMethodB, UseTotalMethodB)


            For iNodeDrRight = 0 To MyW.Nd
                QLOAD_D(iNodeDrRight) = Max(QL(iNodeDrRight), 0)
                QLOAD_R(iNodeDrRight) = Min(QL(iNodeDrRight), 0)
            Next iNodeDrRight

            'get overturning moment FSdr
            MomtopDR = Mtop_about_i(i_SP, 0, MyW, QLOAD_R, WIpDR, WJpDR, 0, 1, Winst)
            MomtopDR = Math.Abs(MomtopDR)
            'get resisting moment FSres
            MomtopRES = Mtop_about_i(i_SP, 0, MyW, QLOAD_D, WIpRES, WJpRES, 0, -1, Winst)
            MomtopRES = Math.Abs(MomtopRES)

        End If

        ' When the overturning moment is zero, the factor is capped at 1000 whether or not a
        ' resisting moment exists; only the recorded message differs. Example: overturning 200 and
        ' resisting 300 give RotFS 1.5.
        Try
            If MomtopDR <> 0 Then
                ST.ToeFSrot_Mdr = MomtopDR
                ST.ToeFSrot_Mres = MomtopRES
                RotFS = MomtopRES / MomtopDR

                If OptRecordXML = True Then
                    MyXML.Add_SimpleText("Calculate safety factor for overturning on cantilever wall, stage: " & ST.Name)
                    MyXML.Add_SimpleEqual("Calculate overturning and resisting moments at El.", "rot", Math.Round(MyW.EL(i_SP), 3), MyI.UnitL)
                    MyXML.Add_SimpleEqual("M", "overturning", Math.Round(MomtopDR, MyI.RoundM), MyI.UnitM & " (overturning moment)")
                    MyXML.Add_SimpleEqual("M", "resisting", Math.Round(MomtopRES, MyI.RoundM), MyI.UnitM & " (resisting moment)")
                    MyXML.Add_TwoParameterFraction("FS", "rotation", "M", "resisting", "M", "overturning", Math.Round(RotFS, 3), " rotational safety factor (overturning)")
                End If

            Else
                If MomtopDR = 0 And MomtopRES <> 0 Then
                    RotFS = 1000
                    If OptRecordXML = True Then
                        MyXML.Add_SimpleEqual("Set FS", "rotation", Math.Round(RotFS, 3), " because overturning moment is zero.")
                    End If
                Else
                    RotFS = 1000
                    If OptRecordXML = True Then
                        MyXML.Add_SimpleEqual("Set FS", "rotation", Math.Round(RotFS, 3), " because overturning and resisting moments are zero.")
                    End If
                End If
            End If

        Catch ex As Exception
        End Try


        ' RotFS is 0 only when the resisting moment is zero with a nonzero overturning moment;
        ' then no embedment search runs and ReqToe keeps its incoming value.
        If RotFS > 0 Then

            ' Walks downward from the excavation node, recomputing both moments about i_SP for the
            ' pressures between node ii and the support only. When ii is at or below i_SP, the sum
            ' in Mtop_about_i is empty, both moments are zero, and RotFSi becomes 1000, which is
            ' accepted at once.
            For ii = MyW.iExc(MyN) To MyW.Nd
                If DR_Side = -1 Then
                    'get active 
                    MomtopDR = Mtop_about_i(i_SP, ii, MyW, QLOAD_D, WIpDR, WJpDR, 0, -1, Winst)
                    MomtopDR = Math.Abs(MomtopDR)
                    'get resisting moment FSres
                    MomtopRES = Mtop_about_i(i_SP, ii, MyW, QLOAD_R, WIpRES, WJpRES, 0, 1, Winst)
                    MomtopRES = Math.Abs(MomtopRES)
                Else
                    MomtopDR = Mtop_about_i(i_SP, ii, MyW, QLOAD_R, WIpDR, WJpDR, 0, 1, Winst)
                    MomtopDR = Math.Abs(MomtopDR)
                    'get resisting moment FSres
                    MomtopRES = Mtop_about_i(i_SP, ii, MyW, QLOAD_D, WIpRES, WJpRES, 0, -1, Winst)
                    MomtopRES = Math.Abs(MomtopRES)
                End If

                Try
                    If MomtopDR <> 0 Then
                        RotFSi = MomtopRES / MomtopDR
                        ST.ToeFSrot_Mdr = MomtopDR
                        ST.ToeFSrot_Mres = MomtopRES
                    Else
                        If MomtopDR = 0 And MomtopRES <> 0 Then
                            RotFSi = 1000
                        Else
                            RotFSi = 1000
                        End If
                    End If
                Catch ex As Exception
                End Try

                ' The first node giving RotFSi of at least 1 sets ReqToe as the drop from the
                ' excavation node; e.g. excavation at El. 0 and node at El. -3.5 give 3.5.
                If RotFSi >= 1 Then
                    ReqToe = MyW.EL(MyW.iExc(MyN)) - MyW.EL(ii)
                    If OptRecordXML = True Then
                        MyXML.Add_SimpleEqual("L", "toe.FSrot=1.0", Math.Round(ReqToe, 3), MyI.UnitL & " (required wall embedment for FSrot=1.0)")
                        MyXML.Add_SimpleEqual("El", "toe.FSrot=1.0", Math.Round(MyW.EL(ii), 3), MyI.UnitL & " (wall elevation where FSrot=1.0)")
                    End If
                    GoTo EndP
                End If


            Next
            ' Reached only when no node down to MyW.Nd balances, which is flagged by ReqToe = -1.
            ReqToe = -1
            If OptRecordXML = True Then
                MyXML.Add_SimpleEqual("Required wall embedment to achieve FS", "rotation", "1.0", " not found.")
            End If


        End If
' The full-wall ratio is returned, not the ratio at the embedment node.
EndP:   Return RotFS
    End Function

    ''' <summary>
    ''' Stores per-node pressures in column MyN of the wall results, both as given and divided by
    ''' MyW.S. The upper bound of WI sets how many rows are written, so WJ must be at least that
    ''' long, and the last WJL entry is then forced to zero. An exception is swallowed and leaves
    ''' the rows already written in place.
    ''' </summary>
    Public Sub Pass_WL_ToWall(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef WI() As Double, ByRef WJ() As Double)
        Try
            Dim i As Integer, ichk As Integer
            ichk = WI.GetUpperBound(0)
            For i = 0 To ichk
                MyW.WI(i, MyN) = WI(i)
                MyW.WJ(i, MyN) = WJ(i)
                MyW.WIL(i, MyN) = WI(i) / MyW.S
                MyW.WJL(i, MyN) = WJ(i) / MyW.S
            Next
            MyW.WJL(ichk, MyN) = 0
        Catch ex As Exception
        End Try

    End Sub

    ''' <summary>
    ''' Routes to Anch_FreeEarth when the stage is free earth. A fixed-earth stage is first marked
    ''' free earth too, so both take the same path; any other stage returns without doing anything.
    ''' </summary>
    Public Sub Anch_Conventional(ByVal MyN As Integer, ByRef MyW As WallResults, ByRef MySP As Support, ByRef MYST As Stage, ByRef MyGWT As GroundWaterStageData, ByRef MyB As Boring, ByVal Dr_Side As Integer, ByVal Rs_Side As Integer, ByRef MyU As Integer, ByVal Windex As Integer, ByRef DS As DesignSection, ByRef TempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef EchoString As String, ByRef MySpaceS As String, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result, ByVal FSeffect As Double, ByRef Winst As WallInstance, ByRef P3 As Project3D_Deep)
        'anchored wall.


        If MYST.FixedEarth = True Then MYST.FreeEarth = True
        If MYST.FreeEarth = True Then
            Anch_FreeEarth(MyN, MyW, MySP, MYST, MyGWT, MyB, Dr_Side, Rs_Side, MyU, Windex, DS, TempUserCode, SoilCase1, UseStandardFactorB, StandardFactor, EchoString, MySpaceS, OptRecordXML, MyXML, FSeffect, Winst, P3)
            Exit Sub
        End If

    End Sub
    ''' <summary>
    ''' Runs the single-support free-earth solution for stage MyST. The stage receives HasFailed,
    ''' ReqToe, ToeFS and its rotational factors, and the wall results receive moment, shear,
    ''' rotation and displacement in column MyN. A support reaction is placed unless the support
    ''' qualifies as an anchored right wall section.
    ''' </summary>
    Public Sub Anch_FreeEarth(ByVal MyN As Integer, ByRef MyW As WallResults, ByRef MySP As Support, ByRef MyST As Stage, ByRef MyGWT As GroundWaterStageData, ByRef MyB As Boring, ByVal Dr_Side As Integer, ByVal Rs_Side As Integer, ByRef MyU As Integer, ByVal Windex As Integer, ByRef DS As DesignSection, ByRef TempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef EchoString As String, ByRef MySpaceS As String, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result, ByVal FSeffect As Double, ByRef Winst As WallInstance, ByRef P3 As Project3D_Deep)
        'ISSUE: FREEEARTH ANALYSIS

        'Place loads on wall and its pressures on wall

        Dim ii As Integer
        Dim i As Integer

        Dim I_BO As Integer 'index before toe

        Dim WallWI(MyW.Nd) As Double
        Dim WallWJ(MyW.Nd) As Double
        Dim WallVI(MyW.Nd) As Double
        Dim WallVJ(MyW.Nd) As Double
        Dim QLOAD(MyW.Nd) As Double
        Dim QLOADV(MyW.Nd) As Double

        Dim F As Double

        Dim PSlope(MyW.Nd) As Double
        Dim PX(MyW.Nd) As Double
        Dim WallDX(MyW.Nd) As Double
        Dim ZeroV(MyW.Nd) As Double
        Dim Mtop As Double

        Dim Rsnap As Double
        Dim i_RsSP As Integer
        Dim jj As Integer
        Dim iexc0 As Integer
        Dim iSur0 As Integer
        Dim DepthHcut As Double
        Dim DV1 As Double = 0
        Dim IGuess As Integer = 0
        Dim UseNetWaterMethodB As Boolean = UseNetWaterMethod(MyST, TempUserCode.S(SoilCase1))
        Dim UseUndrainedMethod As Boolean
        If MyST.UndrainedAnalysis = 3 Then UseUndrainedMethod = True
        Dim InclineCNTRIB As Double
        Dim GoodAnchWallSectionB As Boolean
        ' ZeroV stays zero and is passed to the deflection routine; QLOADV stays zero for both
        ' shear passes.
        For i = 0 To MyW.Nd
            ZeroV(i) = 0
            QLOADV(i) = 0.0#
        Next i
        'get boring around depth of wall bottom
        iSur0 = MyST.SurfaceL.GetUpperBound(0)
        ' The cut depth is the lower of the last left surface point and the first right surface
        ' point, lowered further to the wall's ELpass when that option is on.
        DepthHcut = Math.Min(MyST.SurfaceL(iSur0).Y, MyST.SurfaceR(0).Y)
        If Winst.UseElPass Then DepthHcut = Math.Min(DepthHcut, Winst.ELpass)
        i_RsSP = Find_iAtEL(MyW, MySP.Z) 'set index at support
        ' Rsnap is read from the node above the support; when the support is node 0, the index is
        ' -1 and the swallowed exception leaves Rsnap at 0.
        Try
            Rsnap = MyW.EL(i_RsSP - 1) 'set elevation just before support to get water
        Catch ex As Exception
        End Try

        iSur0 = MyW.iSur(MyN)
        iexc0 = MyW.iExc(MyN)
        ' QLOAD is filled with nodal line loads here and later receives the support reaction at
        ' i_RsSP, so it carries through both shear and moment passes.
        Place_LineLoadQ(MyN, QLOAD, MyW, MyST, MyGWT, MyB, DepthHcut, Dr_Side, Windex, DS, TempUserCode, SoilCase1, UseStandardFactorB, StandardFactor, EchoString, MySpaceS)

        If MyST.UndrainedAnalysis = 3 Then UseUndrainedMethod = True
        'active side
        Place_TotalPres(MyN, MyW, WallVI, WallVJ, DepthHcut, Dr_Side, TempUserCode.S(SoilCase1).F_WaterDR, TempUserCode.S(SoilCase1).F_WaterRES, UseNetWaterMethodB, UseUndrainedMethod)
        'assign wall total pressure within AWI install
        Pass_WL_ToWall(MyW, MyN, WallVI, WallVJ)

        ' In the first pass, shear and moment come from pressures and line loads alone. PSlope
        ' holds the moment per node, and its value at the support node becomes Mtop, the moment
        ' that i_MBot must balance.
        Dim Qnet As Double = Place_Shear(MyN, MyW, WallWI, WallWJ, WallVI, WallVJ, QLOAD, QLOADV, Winst)
        Dim MomtopDR As Double = Place_Moment(MyN, MyW, PSlope, WallWI, WallWJ, WallVI, WallVJ, QLOAD, Winst)
        Mtop = PSlope(i_RsSP)
        'Moment above support
        If OptRecordXML = True Then
            MyXML.Add_SimpleText(" ")
            MyXML.Add_SimpleText("Free earth analysis of wall with single support level for stage: " & MyST.Name)
            MyXML.Add_SimpleEqual("Consider moment balance about support at elevation El", "sp", Math.Round(MySP.Z, 3), P3.GeneralInfo.UnitL)
            MyXML.Add_SimpleEqual("M", "top", Math.Round(Mtop, P3.GeneralInfo.RoundM), P3.GeneralInfo.UnitM & " moment above support.")

        End If
        If IGuess = 0 Then
            ' I_BO is the node below the excavation where the moment about the support changes
            ' sign, taken as the effective toe; -1 means no such node exists. IGuess starts at 0,
            ' so this always runs.
            I_BO = i_MBot(i_RsSP, iexc0, MyW, QLOAD, WallVI, WallVJ, Mtop, Dr_Side)
            IGuess += 1
        End If
        Try
            If MySP.WallIndexEnd < 0 Then InclineCNTRIB *= Cos(MySP.Angle * PI / 180) / Abs(Cos(MySP.Angle * PI / 180))
        Catch ex As Exception
        End Try
        GoodAnchWallSectionB = False
        ' The support counts as an anchored right wall section when three conditions hold: it is
        ' type 0, or type 1 with the design section using the right wall; its end wall index
        ' exceeds its start index; and it sits at or below the excavation level. Such a support
        ' gets no reaction placed from here.
        If MySP.Type = 0 Or (MySP.Type = 1 And DS.UseRightWall = True) Then
            If MySP.WallIndexEnd > MySP.WallIndex Then
                'this is right wall, check elevation of q_load
                Dim ExcLev As Double = MyST.GetExcavationLevel
                If MySP.Z <= ExcLev Then GoodAnchWallSectionB = True
            End If
        End If

        Dim TempReact As Double
        'active side
        If I_BO < 0 Then
            MyST.HasFailed = True
            TempReact = WallWI(MyW.Nd)
            MyST.ReqToe = -1
            QLOAD(i_RsSP) = (QLOAD(i_RsSP) - TempReact)
            If Dr_Side = 1 Then
            End If

            If OptRecordXML = True Then
                MyXML.Add_SimpleText("Wall embedment is not adequate, wall appears to fail.")
            End If
            If GoodAnchWallSectionB = False Then Place_SupportReaction(MyN, MySP, MyW.S, TempReact, Dr_Side, Windex, OptRecordXML, MyXML, FSeffect, Winst, DS.ProjectInfo)

        Else
            ' With a balance node, the shear there becomes the reaction and the toe length is
            ' measured from the excavation node. Example: excavation at El. 2 and I_BO at El. -4.5
            ' give ReqToe 6.5, later replaced by the result of FS_Toe_MULTI.
            MyST.HasFailed = False
            TempReact = WallWI(I_BO)
            QLOAD(i_RsSP) = (QLOAD(i_RsSP) - TempReact)
            MyST.ReqToe = MyW.EL(MyW.iExc(MyN)) - MyW.EL(I_BO)
            If OptRecordXML = True Then
                MyXML.Add_SimpleEqual("EL", "toe.FS=1.0", Math.Round(MyW.EL(I_BO), 3), P3.GeneralInfo.UnitL & " (elevation where FS=1.0 is obtained)")
                MyXML.Add_TwoParameterAdd("L", "toe.FS=1.0", "EL", "subgrade", "EL", "FS=1.0", Math.Round(MyST.ReqToe, 3), P3.GeneralInfo.UnitL)
            End If
            If GoodAnchWallSectionB = False Then Place_SupportReaction(MyN, MySP, MyW.S, TempReact, Dr_Side, Windex, OptRecordXML, MyXML, FSeffect, Winst, DS.ProjectInfo)
        End If

        ' The second pass includes the reaction in QLOAD, so shear and moment now reflect the
        ' supported wall.
        Qnet = Place_Shear(MyN, MyW, WallWI, WallWJ, WallVI, WallVJ, QLOAD, QLOADV, Winst)
        MomtopDR = Place_Moment(MyN, MyW, PSlope, WallWI, WallWJ, WallVI, WallVJ, QLOAD, Winst)
        'set moment at support to zero
        If MyST.HasFailed = False Then Recorrect_Fixed_FEM_M(PSlope, MyW, i_RsSP, I_BO, -PSlope(i_RsSP), 0)
        ' Below I_BO, moment, fictitious shear and real shear are cleared, except that the real
        ' shear at I_BO is saved in F and put back.
        If MyST.HasFailed = False Then
            Set_Value(0.0#, I_BO, MyW.Nd, PSlope)
            Set_Value(0.0#, I_BO, MyW.Nd, WallWJ)
            F = WallWI(I_BO)
            Set_Value(0.0#, I_BO, MyW.Nd, WallWI)
            WallWI(I_BO) = F
        End If
        'wave sides
        If MyST.HasFailed = False Then
            ' Below the excavation node, moments of the wrong sign for the driving side are
            ' clipped to zero: positive values for side -1, negative values for side 1.
            If Dr_Side = -1 Then
                For jj = MyW.iExc(MyN) + 1 To MyW.Nd
                    If PSlope(jj) > 0 Then PSlope(jj) = 0
                Next jj
            End If 'side=-1
            If Dr_Side = 1 Then
                'check moment sign to make sure they match with the active side sign
                For jj = MyW.iExc(MyN) + 1 To MyW.Nd
                    If PSlope(jj) < 0 Then PSlope(jj) = 0
                Next jj
            End If 'side=1
        End If

        If MyST.HasFailed = False Then
            ' Pressures on the segments below I_BO are removed, since WallVJ(j) starts segment j
            ' and WallVI(j+1) ends it, as in the moment sums. This step is skipped when I_BO is
            ' one of the last two nodes.
            If (I_BO + 1) < MyW.Nd Then
                WallVJ(I_BO) = 0
                For jj = I_BO + 1 To MyW.Nd
                    WallVI(jj) = 0.0#
                    WallVJ(jj) = 0.0#
                Next jj
            End If
        End If

        Try
            ' Toe safety uses rotation only. FS_Toe_MULTI receives the negative of Mtop and the
            ' stage's moment fields, and its DV1 result replaces ReqToe; an exception inside it is
            ' swallowed, leaving ReqToe and ToeFS as set above.
            MyST.Use_FS_PAS = False
            MyST.Use_FS_ROT = True
            MyST.ToeFS = FS_Toe_MULTI(MyN, MyW, MyST, Dr_Side, i_RsSP, QLOAD, MyW.EL(MyW.iExc(MyN)), DV1, TempUserCode.S(SoilCase1).F_WaterDR, TempUserCode.S(SoilCase1).F_WaterRES, UseNetWaterMethodB, MyST.ToeFSrot_Mdr, MyST.ToeFSrot_Mres, -Mtop, EchoString, MySpaceS, OptRecordXML, MyXML, UseUndrainedMethod, Winst, DS.ProjectInfo)
            MyST.ReqToe = DV1
            MyST.ToeFSrot = MyST.ToeFS
            MyST.ToeFSpas = 1
        Catch ex As Exception
        End Try

        'set up equation for R
        MOD_Walls.SetUpWallEI(MyW, MyN, PSlope, MyU, DS, DS.GetWallSection(Windex, P3), DS.UseRT_Wall(Windex), Windex, P3)
        Place_CantSlope(MyN, MyW, PX, PSlope, WallWI, WallWJ, WallVI, WallVJ, QLOAD, DS.ProjectInfo, Winst)
        Place_CantDeflections(MyN, MyW, WallDX, ZeroV, PX, PSlope, WallWI, WallWJ, WallVI, WallVJ, QLOAD, DS.ProjectInfo, Winst)
        'Adjust displacement so that displacement at Rsnap = 0
        If MyST.HasFailed = False Then
            If i_RsSP < I_BO Then
                'adjust displacement to be zero before support; all moved by constant
                Reallign_DX(MyN, MyW, I_BO, i_RsSP, WallDX, 0, 0, False, True, False)
            End If
        Else 'has failed

            TempReact = WallDX(i_RsSP)
            'only adjust the dx value
            For ii = 0 To MyW.Nd
                WallDX(ii) -= TempReact
            Next ii

        End If

        ' Final arrays are copied to column MyN. Pressures were already stored by Pass_WL_ToWall,
        ' before the clearing below I_BO.
        For ii = 0 To MyW.Nd
            MyW.M(ii, MyN) = PSlope(ii)                 'bending moment on deep foundation wall element
            MyW.VI(ii, MyN) = WallWI(ii)                'shear for real wall
            MyW.VJ(ii, MyN) = WallWJ(ii)                'shear for fictious wall
            MyW.an(ii, MyN) = PX(ii)                    'angulation of wall
            MyW.dx(ii, MyN) = WallDX(ii)                'displacement according to deepex
        Next


        ' The optional CALTRANS displacement adjustment runs only for a wall that has not failed.
        If MyST.HasFailed = False Then
            If MyST.CALTRANS_Settings.UseCantileverDeflectionMethod Then MOD_Walls.CALTRANS_AdjustAnchWallDisplacements(MyST, MyW, Dr_Side, i_RsSP, MyN)
        End If
    End Sub

    ''' <summary>
    ''' Walks down from support node iSP, subtracting from Mtop the moment of each segment's
    ''' trapezoidal pressure and of the nodal load at its bottom node, each taken with its lever arm
    ''' below the support. Returns the node below iExc where the running moment turns to the
    ''' resisting sign, or -1.
    ''' </summary>
    Function i_MBot(ByVal iSP As Integer, ByVal iExc As Integer, ByRef MyW As WallResults, ByRef QL() As Double, ByRef wi() As Double, ByVal wj() As Double, ByVal Mtop As Double, ByVal DR_Side As Integer) As Integer
        'check if mbot < mtop at wall toe
        'if yes, mark the location as secondary toe, to be used for active side not reaching at elevation of wall toe because water pressure.
        Dim j As Integer
        Dim Mi1 As Double, Mj1 As Double, ML As Double, HL As Double
        Dim I_BO As Integer = -1
        Dim chkpoint As Integer

        chkpoint = wi.GetUpperBound(0)
        Mi1 = Mtop
        ' A support at the last node has nothing below it, so -1 is returned.
        If iSP = MyW.EL.GetUpperBound(0) Then
            'This is the wall toe
            I_BO = -1

        Else

            ' The loop stops above the excavation node, so no segment is summed here when the
            ' support sits at or below the excavation node.
            For j = iSP To iExc - 1
                ' Lever arms are measured down from the support: HL to the segment top, HL + ML/2
                ' to the rectangle centroid and HL + 2ML/3 to the triangle centroid. Example:
                ' support at El. 10, segment from 8 to 6, wj = 4 and wi below = 10 give a
                ' rectangle of 4*2*3 = 24 and a triangle of 0.5*6*2*(2+4/3) = 20, so 44 is
                ' subtracted.
                HL = MyW.EL(iSP) - MyW.EL(j)
                ML = MyW.EL(j) - MyW.EL(j + 1)
                Mj1 = Mi1
                'moment to the bottom of the layer under consideration
                'consider trapezoidal pressure.
                Mi1 = Mi1 - ((wj(j) * ML * (HL + ML / 2)) + (0.5 * (wi(j + 1) - wj(j)) * ML * (HL + 2 * ML / 3)))
                Mi1 = Mi1 - (QL(j + 1) * (HL + ML))
            Next


            ' MBO is the moment at the excavation node, or Mtop when the support is at or below
            ' it.
            Dim MBO As Double = Mi1
            Dim momentHasDrivingSign As Boolean = False

            ' momentHasDrivingSign records whether the moment already has the driving side's sign. A zero crossing
            ' only counts after that, and only below the excavation node.
            If DR_Side = -1 Then
                If MBO <= 0 Then momentHasDrivingSign = True
            Else
                If MBO >= 0 Then momentHasDrivingSign = True
            End If

            ' Starting at the later of iExc and iSP keeps the running sum continuous with the
            ' first loop.
            For j = Math.Max(iExc, iSP) To chkpoint - 1  'get index when moment is 0
                HL = MyW.EL(iSP) - MyW.EL(j)
                ML = MyW.EL(j) - MyW.EL(j + 1)
                Mj1 = Mi1
                'moment to the bottom of the layer under consideration
                'consider trapezoidal pressure.
                Mi1 = Mi1 - ((wj(j) * ML * (HL + ML / 2)) + (0.5 * (wi(j + 1) - wj(j)) * ML * (HL + 2 * ML / 3)))
                'will need to consider a linear weight interpolation later.
                Mi1 = Mi1 - (QL(j + 1) * (HL + ML))
                'proceed if moment is negative
                If momentHasDrivingSign = True Then
                    If j > iExc Then
                        If DR_Side = -1 Then
                            If Mi1 >= 0 Then
                                ' Of the two nodes bounding the crossing, the one with the smaller
                                ' absolute moment is chosen: Mj1 = -4 above and Mi1 = 1 below pick
                                ' j + 1, while Mj1 = -1 and Mi1 = 4 pick j.
                                If Math.Abs(Mj1) < Math.Abs(Mi1) Then I_BO = j Else I_BO = j + 1
                                GoTo EndP
                            End If
                        ElseIf DR_Side = 1 Then
                            If Mi1 <= 0 Then
                                If Math.Abs(Mj1) < Math.Abs(Mi1) Then I_BO = j Else I_BO = j + 1
                                GoTo EndP
                            End If
                        End If
                    End If
                Else
                    If DR_Side = -1 Then
                        If Mi1 <= 0 Then momentHasDrivingSign = True
                    Else
                        If Mi1 >= 0 Then momentHasDrivingSign = True
                    End If
                End If
            Next

            'redo but more strict
            chkpoint = wi.GetUpperBound(0)
            Mi1 = Mtop
            For j = iSP To chkpoint - 1 'get index when moment is 0
                HL = MyW.EL(iSP) - MyW.EL(j)
                ML = MyW.EL(j) - MyW.EL(j + 1)
                Mj1 = Mi1
                'moment to the bottom of the layer under consideration
                'consider trapezoidal pressure.
                Mi1 = Mi1 - ((wj(j) * ML * (HL + ML / 2)) + (0.5 * (wi(j + 1) - wj(j)) * ML * (HL + 2 * ML / 3)))
                'will need to consider a linear weight interpolation later.
                Mi1 = Mi1 - (QL(j + 1) * (HL + ML))
                'proceed if moment is negative
                If j > iExc Then
                    If DR_Side = -1 Then
                        If Mi1 >= 0 Then
                            If Math.Abs(Mj1) < Math.Abs(Mi1) Then I_BO = j + 1 Else I_BO = j + 1
                            Exit For
                        End If
                    ElseIf DR_Side = 1 Then
                        If Mi1 <= 0 Then
                            If Math.Abs(Mj1) < Math.Abs(Mi1) Then I_BO = j + 1 Else I_BO = j + 1
                            Exit For
                        End If
                    End If
                End If
            Next
        End If
EndP:   Return I_BO
    End Function

    ''' <summary>
    ''' Returns Mtop plus the moment about node iSP of the pressure segments and nodal loads from
    ''' node i0 down to the node above iSP, or Mtop unchanged when i0 is not above iSP. HL is the
    ''' height of node j above iSP, so rectangles act at HL - ML/2 and triangles at HL - 2ML/3.
    ''' Example: nodes at El. 10 and 8 with wj(0) = 5, wi(1) = 9 and no load give 5*2*1 +
    ''' 0.5*4*2*(2-4/3), about 12.67.
    ''' </summary>
    Function Mtop_about_i(ByVal iSP As Integer, ByVal i0 As Integer, ByRef MyW As WallResults, ByRef QL() As Double, ByRef wi() As Double, ByVal wj() As Double, ByVal Mtop As Double, ByVal DR_Side As Integer, ByRef MyWi As WallInstance) As Double
        'get moment about i0 about move above iSP

        Dim j As Integer

        Dim Mi1 As Double, ML As Double, HL As Double
        Dim I_BO As Integer = -1
        Dim chkpoint As Integer
        Dim MTEMP As Double
        chkpoint = wi.GetUpperBound(0)
        Mi1 = Mtop
        ' For an inclined wall, both lengths are divided by ReturnWallInclinedCosSine, so
        ' elevation differences become distances along the wall.
        If MyWi.WallIsInclined Then
            Dim InclineCNTRIB As Double = 1 / ReturnWallInclinedCosSine(MyWi)

            'moment to the bottom of the layer under consideration
            'consider trapezoidal pressure.

            For j = i0 To iSP - 1
                HL = (MyW.EL(j) - MyW.EL(iSP)) * InclineCNTRIB
                ML = (MyW.EL(j) - MyW.EL(j + 1)) * InclineCNTRIB
                MTEMP = ((ML * wj(j) * (HL - ML / 2.0#)) + (0.5 * (wi(j + 1) - wj(j)) * ML * (HL - 2 * ML / 3)))
                Mi1 += MTEMP 'uplift of trapezoidal pressure
                Mi1 += (QL(j) * HL)     'uplift of surcharge pressure
            Next
        Else


            'moment to the bottom of the layer under consideration
            'consider trapezoidal pressure.

            For j = i0 To iSP - 1
                HL = MyW.EL(j) - MyW.EL(iSP)
                ML = MyW.EL(j) - MyW.EL(j + 1)
                MTEMP = ((ML * wj(j) * (HL - ML / 2.0#)) + (0.5 * (wi(j + 1) - wj(j)) * ML * (HL - 2 * ML / 3)))
                Mi1 += MTEMP 'uplift of trapezoidal pressure
                Mi1 += (QL(j) * HL)     'uplift of surcharge pressure
            Next
        End If


        Return Mi1
    End Function


    ''' <summary>
    ''' Uses the same segment sums as Mtop_about_i, but for nodes from iSP down to the node above
    ''' i0, and returns Mtop when i0 is not below iSP. Because these nodes lie at or below iSP, HL
    ''' and the arms HL - ML/2 and HL - 2ML/3 are zero or negative. A pressure of the same sign
    ''' therefore adds moment of the opposite sign to that in Mtop_about_i.
    ''' </summary>
    Function Mbot_about_i(ByVal iSP As Integer, ByVal i0 As Integer, ByRef MyW As WallResults, ByRef QL() As Double, ByRef wi() As Double, ByVal wj() As Double, ByVal Mtop As Double, ByVal DR_Side As Integer, ByRef MyWinst As WallInstance) As Double
        'get moment about i0 about move above iSP
        'into bottom moment is positive!
        Dim j As Integer
        Dim Mi1 As Double, ML As Double, HL As Double
        Dim I_BO As Integer = -1
        Dim chkpoint As Integer
        Dim MTEMP As Double
        chkpoint = wi.GetUpperBound(0)
        Mi1 = Mtop
        ' An inclined wall uses the same conversion of elevation differences to lengths along the
        ' wall as Mtop_about_i.
        If MyWinst.WallIsInclined Then
            'consider trapezoidal pressure.
            Dim InclineCNTRIB As Double = 1 / ReturnWallInclinedCosSine(MyWinst)

            For j = iSP To i0 - 1
                HL = InclineCNTRIB * (MyW.EL(j) - MyW.EL(iSP))
                ML = InclineCNTRIB * (MyW.EL(j) - MyW.EL(j + 1))
                MTEMP = (wj(j) * ML * (HL - ML / 2.0#)) + ((wi(j + 1) - wj(j)) * ML / 2.0 * (HL - 2 * ML / 3))
                Mi1 += MTEMP 'uplift of trapezoidal pressure
                Mi1 += (QL(j) * HL)     'uplift of surcharge pressure
            Next
        Else
            'consider trapezoidal pressure.

            For j = iSP To i0 - 1
                HL = MyW.EL(j) - MyW.EL(iSP)
                ML = MyW.EL(j) - MyW.EL(j + 1)
                MTEMP = (wj(j) * ML * (HL - ML / 2.0#)) + ((wi(j + 1) - wj(j)) * ML / 2.0 * (HL - 2 * ML / 3))
                Mi1 += MTEMP 'uplift of trapezoidal pressure
                Mi1 += (QL(j) * HL)     'uplift of surcharge pressure
            Next
        End If


        Return Mi1
    End Function

    ''' <summary>
    ''' For an inclined wall, the reaction is scaled by 1/cos of BetaWall, converted from degrees,
    ''' before it is placed; e.g. 100 with BetaWall 10 gives about 101.5.
    ''' </summary>
    Public Sub Place_SupportReaction(ByVal MyN As Integer, ByRef MySP As Support, ByVal WallSpace As Double, ByVal FX As Double, ByVal xDir As Integer, ByVal Windex As Integer, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result, ByVal FSeffect As Double, ByRef MyW As WallInstance, ByRef MyI As ProjectInformation)

        Dim FX_Modified As Double = FX
        If MyW.WallIsInclined Then
            If MyW.WallIsInclined Then FX_Modified *= 1.0 / Cos(RAD(MyW.BetaWall))
        End If
        Place_SupportReaction_BASE(MyN, MySP, WallSpace, FX_Modified, xDir, Windex, OptRecordXML, MyXML, FSeffect, MyI)

    End Sub

End Module
