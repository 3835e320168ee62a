' Redesign routines for a retaining wall: find the critical moment points, work out unbraced
' lengths, and resize soldier pile or sheet pile sections. DET_ReqWall fills working results and a
' working section. It can swap each moment for a statistical confidence bound, then passes them to
' Redesign_Wall_WithSupports, and only a successful run is copied out. Redesign_Wall_DetCritical
' picks one point and stage pair for the left face (positive moment) and one for the right face
' (negative moment). The two Redesign functions take such pairs and major-axis unbraced lengths,
' check the current section on both faces, and keep the side with the higher stress ratio. They
' then optimize against that side, and Optimize_Sheet_Pile scans the sheet pile library for the
' lightest passing section.
Option Strict Off
Option Explicit On
Imports VALRANO.MOD_Walls.Enumerations
Imports VALRANO.MOD_Deep_Design
Imports VALRANO.MOD_FEA_Walls
Imports Microsoft.Extensions.Logging
Imports System.Reflection

Partial Module MOD_Walls

#Region "Redesign Specific Routines"

    ''' <summary>
    ''' Determines the requirements for a wall with supports already installed.
    ''' </summary>
    ''' <remarks></remarks>
    Public Function DET_ReqWall( _
                    ByRef MyW As WallResults, _
                    ByRef ST As List(Of Stage), _
                    ByRef MyWreq As Wall, _
                    ByRef SP As List(Of Support), _
                    ByRef DEEP_REDtemp As DEEP_Redesign, _
                    ByRef MyI As ProjectInformation, _
                    ByVal SetConfidenceB As Boolean, _
                    ByRef DS As DesignSection, ByRef UserSoilCodeIndex1 As Integer, ByRef Windex As Integer, _
                    ByRef WSEC As Wall, ByRef WINST As WallInstance, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep) As Boolean
        Dim iStage As Integer
        Dim mystr As String
        Dim MyResReq As WallResults
        Dim WsecREQ As Wall

        ' Starting at False means every early exit returns failure, including a failed spring, a
        ' copy error or an empty support list.
        DET_ReqWall = False
        'Store information on requirements
        Dim MyI2 As ProjectInformation = MyI

        Try
            Try
                ' The redesign works on MyResReq and WsecREQ rather than on MyW and WSEC, and
                ' WsecREQ is copied into MyWreq only when the redesign succeeds.
                Call CopyWall(MyW, MyResReq, (ST.Count - 1), True, True, True, False, False, DS, False, -1, True, True, False, Windex, True, False, False)
                Call CopyWallSection(WSEC, WsecREQ, True, True, True)
                If SetConfidenceB Then
                    For iStage = 0 To ST.Count - 1
                        ' A failed spring in any stage ends the whole function with False; Exit
                        ' Function here also skips the later "cannot be determined" warning, so
                        ' only this message is shown.
                        If ST(iStage).STAT_ConfidenceParameters.SpringHasFailed Then
                            mystr = "Statistical Confidence Level Moments can not be determined." & vbNewLine
                            mystr += "Failure results are likely greater % than confidence level limits."
                            MsgBox(mystr, , MyProgName & ": Warning")

                            If MyScratch IsNot Nothing Then
                                Call MyScratch.WriteMSG("        " & mystr)
                            End If

                            Exit Function
                        Else
                            ' Each point's moment is replaced by a stage-wide bound chosen by its
                            ' sign and negated: with Mmax = 120 and Mmin = -90, a point at +40
                            ' becomes -120 and a point at -15 becomes 90.
                            For iPt = 0 To MyResReq.M.GetUpperBound(0)
                                If MyResReq.M(iPt, iStage) >= 0 Then
                                    MyResReq.M(iPt, iStage) = -ST(iStage).STAT_ConfidenceParameters.Mmax
                                Else
                                    MyResReq.M(iPt, iStage) = -ST(iStage).STAT_ConfidenceParameters.Mmin
                                End If
                            Next iPt
                        End If

                        '''' done with getting moments
                    Next iStage
                End If

            Catch ex As Exception
                MsgBox(ex.ToString, , MyProgName & ": Error Copying to Req Wall Parameters")
                Exit Function
            End Try

            ' The redesign runs only when at least one support exists; with an empty list
            ' DET_ReqWall stays False and the warning below is shown.
            If SP.Count - 1 >= 0 Then
                DET_ReqWall = Redesign_Wall_WithSupports(WINST, ST, SP, DEEP_REDtemp, MyI2, 0, DS, UserSoilCodeIndex1, _
                            MyResReq, WsecREQ, P3)
            End If
        Catch ex As Exception
            MsgBox(ex.ToString, , MyProgName & ": Error Determining Req Wall Parameters")
        End Try

        Try
            Try
                If DET_ReqWall Then
                    Call CopyWallSection(WsecREQ, MyWreq, True, True, True)
                Else
                    mystr = "Minimum structural required wall properties" & vbNewLine
                    mystr += "Can not be determined."
                    MsgBox(mystr, , MyProgName & ": Warning")

                    If MyScratch IsNot Nothing Then
                        Call MyScratch.WriteMSG("        " & mystr)
                    End If
                End If
            Catch ex As Exception
                MsgBox(ex.ToString, , MyProgName & ": Error Copying to Req Wall Parameters")
            End Try
        Catch ex As Exception
            MsgBox(ex.ToString, , MyProgName & ": Error Determining Req Wall Parameters")
        End Try

    End Function
    ''' <summary>
    ''' Determines the maximum moment and shear in a wall for redesign
    ''' </summary>
    ''' <param name="MyW"></param>
    ''' <param name="ST"></param>
    ''' <param name="MmaxR"></param>
    ''' <param name="MmaxL"></param>
    ''' <param name="LuxL"></param>
    ''' <param name="LuxR"></param>
    ''' <param name="iCritL"></param>
    ''' <param name="iCritR"></param>
    ''' <param name="nCritL"></param>
    ''' <param name="nCritR"></param>
    ''' <remarks></remarks>
    Public Sub Redesign_Wall_DetCritical( _
                     ByRef MyW As WallResults, _
                     ByRef ST As List(Of Stage), _
                     ByRef MmaxR As Double, ByRef MmaxL As Double, _
                     ByRef PmaxR As Double, ByRef PmaxL As Double, _
                     ByRef LuxL As Double, ByRef LuxR As Double, _
                     ByRef iCritL As Integer, ByRef iCritR As Integer, _
                     ByRef nCritL As Integer, ByRef nCritR As Integer)
        ' The left face takes points with M >= 0 checked against MultL, and the right face takes M
        ' < 0 against MultR. The first pass picks the active point and stage with the highest use
        ' ratio |M/Mult|, and the second pass lets zero-capacity points take over when their raw
        ' moment goes past the pick.
        Dim istage As Integer, ipt As Integer
        Dim MUmaxL As Double, PUmaxL As Double, MmaxL2 As Double
        Dim MUmaxR As Double, PUmaxR As Double, MmaxR2 As Double
        Dim RatioM As Double
        Dim iCritR2 As Integer, iCritL2 As Integer
        Dim nCritR2 As Integer, nCritL2 As Integer
        Dim NumStage As Integer = ST.Count - 1
        Dim MyRatio As Double = 0.0#
        ''''''''    Determine Max Moment for Wall
        MUmaxL = 0.0#
        ' Ratios, moments and indices all start at zero, so if no point qualifies the outputs are
        ' index 0, stage 0 and zero moment and load.
        MUmaxR = 0.0#
        '############################################################

        For istage = 0 To NumStage  '''changes Nov. 5, 2003
            ' A point counts for a stage only if its elevation lies within that stage's active
            ' wall top and bottom, both ends included.
            For ipt = 0 To MyW.Nd
                ''''''''            See if the point is active during this stage
                ''''''''''''''''''''''''''
                If ((MyW.EL(ipt) <= ST(istage).WallTopActive) AndAlso (MyW.EL(ipt) >= ST(istage).WallBottomActive)) Then
                    '''''''''''''      Store Maximum Moment
                    If ((MyW.MultL(ipt, istage) <> 0.0#) And (MyW.M(ipt, istage) >= 0)) Then
                        ' The governing point is the most used one, not the largest moment: M = 50
                        ' with MultL = 100 gives 0.5 and beats M = 80 with MultL = 200, which
                        ' gives 0.4.
                        RatioM = Math.Abs(MyW.M(ipt, istage) / MyW.MultL(ipt, istage))
                        If RatioM > MUmaxL Then
                            MUmaxL = RatioM
                            iCritL2 = ipt
                            nCritL2 = istage
                            PUmaxL = MyW.P(ipt, istage)
                            MmaxL2 = MyW.M(ipt, istage)
                        End If
                    End If
                    '''''''''''''      Store Maximum Moment
                    If ((MyW.MultR(ipt, istage) <> 0.0#) And (MyW.M(ipt, istage) < 0)) Then
                        ' Only negative moments reach here, and Abs turns their ratio positive so
                        ' it can be compared with the right-face maximum.
                        RatioM = Math.Abs(MyW.M(ipt, istage) / MyW.MultR(ipt, istage))
                        If RatioM > MUmaxR Then
                            MUmaxR = RatioM
                            iCritR2 = ipt
                            nCritR2 = istage
                            PUmaxR = MyW.P(ipt, istage)
                            MmaxR2 = MyW.M(ipt, istage)
                        End If
                    End If
                End If
            Next ipt
        Next istage
        '############################################################
        For istage = 0 To NumStage  '''changes Nov. 5, 2003
            For ipt = 0 To MyW.Nd
                ''''''''            See if the point is active during this stage
                ''''''''''''''''''''''''''
                If ((MyW.EL(ipt) <= ST(istage).WallTopActive) AndAlso (MyW.EL(ipt) >= ST(istage).WallBottomActive)) Then
                    '''''''''''''      Store Maximum Moment
                    If (MyW.MultL(ipt, istage) = 0.0#) Then
                        ' MmaxL2 now holds the moment at the highest ratio, not the largest
                        ' moment; if pass one chose M = 50, a point with MultL = 0 and M = 60
                        ' replaces it. MUmaxL is not updated here.
                        If MyW.M(ipt, istage) > MmaxL2 Then
                            iCritL2 = ipt
                            nCritL2 = istage
                            PUmaxL = MyW.P(ipt, istage)
                            MmaxL2 = MyW.M(ipt, istage)
                        End If
                    End If
                    '''''''''''''      Store Maximum Moment
                    If (MyW.MultR(ipt, istage) = 0.0#) Then
                        ' On the right face "past" means more negative, so a zero-capacity point
                        ' at -70 replaces a pick of -40.
                        If MyW.M(ipt, istage) < MmaxR2 Then
                            iCritR2 = ipt
                            nCritR2 = istage
                            PUmaxR = MyW.P(ipt, istage)
                            MmaxR2 = MyW.M(ipt, istage)
                        End If
                    End If
                End If
            Next ipt
        Next istage
        '############################################################
        '############################################################
        iCritL = iCritL2
        nCritL = nCritL2
        PmaxL = PUmaxL
        ' Moments are returned as magnitudes because the side already implies the sign, while the
        ' axial loads keep their signs.
        MmaxL = Math.Abs(MmaxL2)
        iCritR = iCritR2
        nCritR = nCritR2
        PmaxR = PUmaxR
        MmaxR = Math.Abs(MmaxR2)

    End Sub
    ''' <summary>
    ''' Finds the unbraced length to support n at index i.
    ''' January 13, 2008 - Bugs
    ''' </summary>
    ''' <param name="MyN"></param>
    ''' <param name="MyW"></param>
    ''' <param name="SP"></param>
    ''' <param name="ST"></param>
    ''' <param name="ELcheck"></param>
    ''' <param name="LUbelow"></param>
    ''' <param name="Windex"></param>
    ''' <remarks></remarks>
    Public Function Lu_Wall_At_I_wSupports(ByRef MyN As Integer, ByRef MyW As WallResults, _
                        ByRef SP As List(Of Support), ByRef ST As List(Of Stage), _
                        ByRef ELcheck As Integer, ByRef LUbelow As Double, ByRef Windex As Integer, _
                        ByRef AddLuBelowLowestSupport As Boolean)
        Dim iSupp As Integer, isupp2 As Integer
        Dim ELex As Double
        Dim LU As Double
        '
        '   Checks EL>=EXCAVATION ELEVATION
        '
        ELex = MyW.EL(MyW.iExc(MyN))
        If ELcheck >= ELex Then
            '
            '       January 13, 2008 - BUGS
            '       The Loop Below will find uppermost point below 
            '       Excavation elevation, which is support EL.
            '       That was Soil Point previously to test if support
            '       parameters can be determined from MyW.iExc(MyN) to
            '       iSupp
            '
            Dim myelArr() As Double
            Dim lastSupport As Integer = SP.Count - 1
            Dim n1 As Integer = -1
            ' Collects the elevations of supports that are active in stage MyN, attached at either
            ' end to wall Windex, and strictly above the excavation.
            For iSupp = 0 To lastSupport
                If SP(iSupp).IsActive(MyN) Then
                    If ((SP(iSupp).WallIndex = Windex) Or (SP(iSupp).WallIndexEnd = Windex)) Then
                        If SP(iSupp).Z > ELex Then
                            n1 += 1
                            ReDim Preserve myelArr(n1)
                            myelArr(n1) = SP(iSupp).Z
                        End If
                    End If
                End If
            Next iSupp
            '
            'Now add the EL ex
            '
            n1 += 1
            ' The excavation level is added as the lowest bracket, so the span from the lowest
            ' support down to the excavation can be measured.
            ReDim Preserve myelArr(n1)
            myelArr(n1) = ELex
            'Sort the array in decreasing order
            'so that you can override any unbraced length effect in a tieback wall
            'located above the excavation level
            '
            'Highest EL is 0, lowest el = n1
            If n1 = 0 Then
                ' n1 = 0 means no support qualified, so the point is treated as a cantilever
                ' measured from the wall top.
                Lu_Wall_At_I_wSupports = MyW.Top - ELcheck
            Else
                If n1 >= 0 Then
                    Dim d1 As Double
                    ' This exchange sort puts the array in descending order. Index 0 is the
                    ' highest support and index n1 is ELex, because every collected support lies
                    ' above it.
                    For isupp = 0 To n1 - 1
                        For isupp2 = (isupp + 1) To n1
                            If myelArr(isupp2) > myelArr(isupp) Then
                                d1 = myelArr(isupp)
                                myelArr(isupp) = myelArr(isupp2)
                                myelArr(isupp2) = d1
                            End If
                        Next isupp2
                    Next isupp
                End If

                ' This added since ELcheck greater than lowest support or EL ex??
                If ELcheck >= (myelArr(0)) Then
                    ' At or above the highest support the point is cantilevered: with Top 15 and
                    ' supports at 10 and 5, a check at 12 gives 3.
                    Lu_Wall_At_I_wSupports = (MyW.Top - ELcheck)
                Else
                    'ADDED  November 12, 2008
                    If ELcheck < (myelArr(n1)) Then
                        Lu_Wall_At_I_wSupports = LUbelow

                    Else

                        ' Takes the first pair that brackets ELcheck. With the array 10, 5, 0:
                        ' ELcheck 7 gives 5, ELcheck 3 gives 5 - 0 = 5, and ELcheck exactly 5
                        ' falls into the upper span 10 to 5.
                        For isupp = 0 To n1 - 1
                            If ELcheck <= myelArr(isupp) And ELcheck >= (myelArr(isupp + 1)) Then
                                LU = myelArr(isupp) - (myelArr(isupp + 1))
                                ' Only the lowest span, the one ending at the excavation, can be
                                ' extended by LUbelow, and only when AddLuBelowLowestSupport is
                                ' set.
                                If isupp + 1 = myelArr.GetUpperBound(0) Then
                                    If AddLuBelowLowestSupport = True Then
                                        LU += LUbelow
                                    End If
                                End If
                                Exit For
                            End If
                        Next
                        Lu_Wall_At_I_wSupports = LU
                    End If
                End If
            End If
        Else
            ' Points below the excavation take the caller's LUbelow unchanged.
            Lu_Wall_At_I_wSupports = LUbelow
        End If

    End Function

    ''' <summary>
    ''' Without supports, a point at or above the excavation is cantilevered from the wall top: Top
    ''' 10 and check 6 give 4, or 4 + LuBelow with the option set. A point below the excavation gets
    ''' LuBelow.
    ''' </summary>
    Public Function Lu_Wall_At_I_noSupports(ByRef MyN As Integer, ByRef MyW As WallResults, _
                        ByRef ST As List(Of Stage), _
                        ByRef ELcheck As Double, ByRef LuBelow As Double, Byref OptionAddLuBelowAboveExcavation As Boolean) As Double

        Dim ELex As Double = MyW.EL(MyW.iExc(MyN))
        'Checks EL>=EXCAVATION ELEVATION
        '
        If ELcheck >= ELex Then
            Lu_Wall_At_I_noSupports = MyW.Top - ELcheck
            If OptionAddLuBelowAboveExcavation Then Lu_Wall_At_I_noSupports += LuBelow
        Else
            Lu_Wall_At_I_noSupports = LuBelow
        End If

    End Function
#End Region

#Region "Redesign Section"

    ''' <summary>
    ''' Checks the wall's current beam at the left and right critical points, each with its own
    ''' major-axis length. It passes the side with the higher stress ratio to Optimize_Steel_Beam,
    ''' and the wall's beam is replaced only when that optimization succeeds.
    ''' </summary>
    Public Function Redesign_SoldierPileWall(ByRef MyW As Wall, _
                                             ByVal nCritL As Integer, ByVal iCritL As Integer, _
                                             ByVal nCritR As Integer, ByVal iCritR As Integer, _
                                             ByVal LuXL As Double, ByVal LuXR As Double, _
                                             ByVal MyS_Code As Integer, _
                                             ByVal MyR As DEEP_Redesign, ByRef MyU As Integer, _
                                             ByRef MyI As ProjectInformation, _
                                             ByRef MySizeStandard As Integer, ByRef MyWres As WallResults, ByRef P3 As Project3D_Deep) As Boolean
        Dim MyBeam As New SteelBeamCalculator
        Dim MySteelB As SteelBeam
        Dim mychk As Beam_Check, mychkX As Beam_Check
        Dim myload As BeamLoad, myloadx As BeamLoad
        Dim MyChkSel As Beam_Check, MyLoadSel As BeamLoad
        Dim ConditionL As String, ConditionR As String, MyCondition As String, isOptimized As Boolean
        Dim myResult As New MyXML_Result
        Redesign_SoldierPileWall = False
      
        '
        '       Determine Steel Beam Properties
        '
        MySteelB = MyW.Beam
        '
        '       LEFT SIDE
        '
        With mychk
            .Kx = 1.0
            .Ky = 1.0
            .CmX = 1.0
            .CmY = 1.0
            .Cb = 1.0
            .AnA = 90
            .AnB = 0
            .Lx = LuXL
            .Ly = MyW.Lb
            ' The lateral-torsional length takes the larger of the wall's Lb and the major-axis
            ' length: Lb 2 and LuXL 5 give 5.
            .Lb = Math.Max(MyW.Lb, LuXL)
            .IncludeWeight = False
        End With
        ' The moment enters as a magnitude, with the axial load taken from the same point and
        ' stage.
        myload.Mx = Math.Abs(MyWres.M(iCritL, nCritL))
        myload.P = MyWres.P(iCritL, nCritL)
        MyBeam.Analyze_SteelBeamComb(MySteelB, myload, mychk, ConditionL, SteelCodes(MyS_Code), _
                                MyU, MyW.SteelMatIndex, MyW.UseDoubleChannel, myResult, MyI)
        '
        '       RIGHT SIDE
        '
        With mychkX
            .Kx = 1.0
            .Ky = 1.0
            .CmX = 1.0
            .CmY = 1.0
            .Cb = 1.0
            .AnA = 90
            .AnB = 0
            .Lx = LuXR
            .Ly = MyW.Lb
            .Lb = Math.Max(MyW.Lb, LuXR)
            .IncludeWeight = False
        End With
        myloadx.Mx = Math.Abs(MyWres.M(iCritR, nCritR))
        myloadx.P = MyWres.P(iCritR, nCritR)
        MyBeam.Analyze_SteelBeamComb(MySteelB, myloadx, mychkX, ConditionR, SteelCodes(MyS_Code), _
                                MyU, MyW.SteelMatIndex, MyW.UseDoubleChannel, myResult, MyI)

        ' A tie in stress ratio goes to the right side.
        If mychkX.StressCheck >= mychk.StressCheck Then
            MyCondition = ConditionR
            MyChkSel = mychkX
            MyLoadSel = myloadx
        Else
            MyCondition = ConditionL
            MyChkSel = mychk
            MyLoadSel = myload
        End If
        isOptimized = Optimize_Steel_Beam(MySteelB, MyLoadSel, MyChkSel, MyCondition, SteelCodes(MyS_Code), _
                                      MyR.WL_SP_KeepWithinLimits, MyR.WL_SP_KeepWithinLimits, MyR.WL_SP_Dplus, MyR.WL_SP_Dminus, _
                                      MyU, MyI, MySizeStandard, MyW.SteelMatIndex, MyW.UseDoubleChannel, 0, "Optimize steel pile wall: " & MyW.Name, P3.Steel)
        'Return optimized steel beam
        If isOptimized Then MyW.Beam = MySteelB
        Redesign_SoldierPileWall = isOptimized
        'Optimize Steel Beam
    End Function

    ''' <summary>
    ''' Works like the soldier pile check, but the sheet is first turned into an equivalent beam and
    ''' only the major-axis length is used (Ly and Lb are zero). Corrosion can reduce the section at
    ''' each critical elevation, and the governing side's thickness loss is passed on so every
    ''' candidate is checked with the same loss.
    ''' </summary>
    Public Function Redesign_Wall_SheetPile(ByRef MyW As Wall, _
                                            ByVal nCritL As Integer, ByVal iCritL As Integer, _
                                            ByVal nCritR As Integer, ByVal iCritR As Integer, _
                                            ByVal LuXL As Double, ByVal LuXR As Double, _
                                            ByVal MyS_Code As Integer, _
                                            ByVal MyR As DEEP_Redesign, ByRef MyU As Integer, _
                                            ByRef DS As DesignSection, _
                                            ByRef Windex As Integer, ByRef MyWres As WallResults)
        '
        Dim MyBeam As New SteelBeamCalculator
        Dim MySteelB As SteelBeam
        Dim MySheetT As SheetPile
        Dim mychk As Beam_Check, mychkX As Beam_Check
        Dim myload As BeamLoad, myloadx As BeamLoad
        Dim MyChkSel As Beam_Check, MyLoadSel As BeamLoad
        Dim ConditionL As String, ConditionR As String, MyCondition As String, isOptimized As Boolean
        Dim myResult As New MyXML_Result
        '
        '       Determine Steel Beam Properties
        '
        MySheetT = MyW.Sheet
        ' The equivalent beam is built from the sheet using the wall's steel E, Fy and S.
        Call Transfer_Sheet_To_Beam(MySheetT, MySteelB, MyW.Esteel, MyW.FySteel, MyU, MyW.S)
        '
        '       LEFT SIDE
        '
        With mychk
            .Kx = 1.0
            .Ky = 1.0
            .CmX = 1.0
            .CmY = 1.0
            .Cb = 1.0
            .AnA = 90
            .AnB = 0
            .Lx = LuXL
            .Ly = 0.0
            .Lb = 0.0
            .IncludeWeight = False
        End With
        myload.Mx = Math.Abs(MyWres.M(iCritL, nCritL))
        myload.P = MyWres.P(iCritL, nCritL)
        Dim tftemp As Double = MyW.Sheet.Tf
        Dim TlossL As Double
        ' Corrosion settings come from staging 0 at the critical stage. When enabled,
        ' AdjustSheetBeamProperties gets the beam and the point's elevation, returns an adjusted
        ' thickness and fills TlossL.
        If DS.Staging(0).S(nCritL).SheetPileCorrosionSettings.ExamineCorrosion Then
            tftemp = DS.Staging(0).S(nCritL).SheetPileCorrosionSettings.AdjustSheetBeamProperties(MySteelB, _
                                                                      MyWres.EL(iCritL), _
                                                                      DS.Staging(MOD_DrawDeepEX2D.nWINDEX).S(nCritL), _
                                                                      nCritL, MyW.Sheet, TlossL, DS.Staging(0).MyWall.X)
        End If
        Call MyBeam.Analyze_SteelBeamComb(MySteelB, myload, mychk, ConditionL, SteelCodes(MyS_Code), MyU, _
                                MyW.SteelMatIndex, False, myResult, DS.ProjectInfo)
        '
        '       RIGHT SIDE
        '
        With mychkX
            .Kx = 1.0
            .Ky = 1.0
            .CmX = 1.0
            .CmY = 1.0
            .Cb = 1.0
            .AnA = 90
            .AnB = 0
            .Lx = LuXR
            .Ly = 0
            .Lb = 0.0
            .IncludeWeight = False
        End With
        myloadx.Mx = Math.Abs(MyWres.M(iCritR, nCritR))
        myloadx.P = MyWres.P(iCritR, nCritR)
        Dim tftempl As Double = MyW.Sheet.Tf
        Dim TlossR As Double
        If DS.Staging(0).S(nCritR).SheetPileCorrosionSettings.ExamineCorrosion Then
            tftempl = DS.Staging(0).S(nCritR).SheetPileCorrosionSettings.AdjustSheetBeamProperties(MySteelB, _
                                                                      MyWres.EL(iCritR), _
                                                                      DS.Staging(MOD_DrawDeepEX2D.nWINDEX).S(nCritR), _
                                                                      nCritR, MyW.Sheet, TlossR, DS.Staging(0).MyWall.X)
        End If
        Call MyBeam.Analyze_SteelBeamComb(MySteelB, myloadx, mychkX, ConditionR, _
                                          SteelCodes(MyS_Code), MyU, MyW.SteelMatIndex, False, myResult, DS.ProjectInfo)

        Dim ilu As Integer, inod As Integer, PSfu As Double, SMfu As Double
        ' SMfu carries the governing side's thickness loss into the optimizer, and stays 0 when
        ' that side's corrosion check is off.
        If mychkX.StressCheck >= mychk.StressCheck Then
            MyChkSel = mychkX
            MyLoadSel = myloadx
            ilu = iCritR
            inod = nCritR
            PSfu = tftempl
            SMfu = TlossR
        Else
            MyChkSel = mychk
            MyLoadSel = myload
            ilu = iCritL
            inod = nCritL
            PSfu = tftemp
            SMfu = TlossL
        End If
        isOptimized = Optimize_Sheet_Pile(MyW, MyW.Sheet, MyLoadSel, MyChkSel, _
                    MyCondition, SteelCodes(MyS_Code), MyR.WL_SH_KeepSameMan, MyU, _
                    SMfu, DS.ProjectInfo)

        'Return optimized steel beam
        If isOptimized Then
            ' After success MyW.Sheet holds the chosen sheet, so the beam is rebuilt from it to
            ' keep Beam and Sheet consistent.
            Call Transfer_Sheet_To_Beam(MyW.Sheet, MySteelB, MyW.Esteel, MyW.FySteel, MyU, MyW.S)
            MyW.Beam = MySteelB
        End If
        Redesign_Wall_SheetPile = isOptimized
    End Function

    ''' <summary>
    ''' Scans the sheet pile library for the lightest section whose stress check under the given
    ''' load and check settings is at most 1.0. It can limit the scan to the current manufacturer
    ''' and first applies a uniform thickness loss to each candidate.
    ''' </summary>
    Public Function Optimize_Sheet_Pile(ByRef MyW As Wall, ByRef MySH As SheetPile, ByRef MyL As BeamLoad, _
                                        ByRef MyB As Beam_Check, ByRef MyResult As String, _
                                        ByRef MyC As Steel_Code, _
                                        ByVal KeepSameMan As Boolean, ByRef MyU As Integer, _
                                        ByRef TlossCalc As Double, ByRef MyI As ProjectInformation) As Boolean
        Dim MyBeam As New SteelBeamCalculator
        Dim ilowSH As Integer
        Dim isOptimized As Boolean = False
        Dim manufacturer As String
        Dim myresultX As New MyXML_Result
        Dim MySH2 As SheetPile
        Dim MyA() As Double, MyD() As Double, MyW2() As Double
        Dim MyStC() As Double, MyLib() As String, MyTyp() As String
        Dim MyOK() As Boolean
        Dim SteelCol As SteelBeam
        '
        '       See if Manufacturer is assigned
        '
        Try
            ' If reading the manufacturer fails, "N/A" is used, which lifts the same-manufacturer
            ' filter below.
            manufacturer = MySH.Manufacturer
        Catch ex As Exception
            manufacturer = "N/A"
        End Try
        '
        '       Get List of Sheet Pile properties
        '
        Call UpdateSheetPileListFromDatabase_ARRAY(MyLib, MyTyp, MyD, MyA, MyW2, MyI.UnitSystem)

        ilowSH = MyLib.GetUpperBound(0)
        ' ReDim without Preserve clears MyW2 from the library call and sizes the result arrays to
        ' the library. MyOK starts False, so skipped entries never qualify, and after the
        ' decrement the loops stop one short of the upper bound.
        ReDim MyStC(ilowSH), MyOK(ilowSH), MyW2(ilowSH)
        ilowSH -= 1

        If (KeepSameMan = False) Or (manufacturer = "N/A") Then
            For ipp = 0 To ilowSH
                Call GetSheetPileFromDatabase(MyLib(ipp), MySH2, MyI.UnitSystem, True)
                Call Transfer_Sheet_To_Beam(MySH2, SteelCol, MyW.Esteel, _
                                MyW.FySteel, MyU, MyW.S)
                ' A loss smaller than the flange thickness gives properties for Tf - Tloss, for
                ' example Tf 10 and loss 2 give 8. A loss at or above Tf jumps past the MyOK
                ' assignment and rules the candidate out.
                If TlossCalc > 0.0# Then
                    If TlossCalc < MySH2.Tf Then
                        Dim MySHcorr As New SheetPileCorrosion
                        Call MySHcorr.AdjustBeamProperties(SteelCol, MySH2.Tf - TlossCalc, MySH2.Tf)
                    Else
                        GoTo 10
                    End If
                End If
                ' Every candidate reuses the same load and check settings from the governing side,
                ' so only the section changes between analyses.
                Call MyBeam.Analyze_SteelBeamComb(SteelCol, _
                                        MyL, MyB, MyResult, MyC, MyU, MyW.SteelMatIndex, False, myresultX, MyI)
                MyA(ipp) = SteelCol.A
                MyW2(ipp) = SteelCol.W
                MyStC(ipp) = MyB.StressCheck
                MyOK(ipp) = True
10:         Next ipp
        Else
            For ipp = 0 To ilowSH
                ' The manufacturer match ignores case, and entries from other manufacturers are
                ' marked not usable; this branch does not fill MyA.
                If MyTyp(ipp).ToUpper = manufacturer.ToUpper Then
                    Call GetSheetPileFromDatabase(MyLib(ipp), MySH2, MyI.UnitSystem, True)
                    Call Transfer_Sheet_To_Beam(MySH2, SteelCol, MyW.Esteel, MyW.FySteel, MyU, MyW.S)
                    If TlossCalc > 0.0# Then
                        If TlossCalc < MySH2.Tf Then
                            Dim MySHcorr As New SheetPileCorrosion
                            Call MySHcorr.AdjustBeamProperties(SteelCol, MySH2.Tf - TlossCalc, MySH2.Tf)
                        Else
                            GoTo 20
                        End If
                    End If
                    Call MyBeam.Analyze_SteelBeamComb( _
                                            SteelCol, MyL, MyB, MyResult, MyC, MyU, MyW.SteelMatIndex, False, myresultX, MyI)
                    MyW2(ipp) = SteelCol.W
                    MyStC(ipp) = MyB.StressCheck
                    MyOK(ipp) = True
20:
                Else
                    MyOK(ipp) = False
                End If
            Next ipp
        End If
        '
        '       Find Index of best pile
        '
        Dim myminW As Double = 10000000000.0#     'Get the smallest weight/foot pile possible
        Dim iminW As Integer = -1
        For iSH = 0 To ilowSH
            If (MyOK(iSH)) And (MyStC(iSH) <= 1.0#) Then
                Try
                    If MyW2(iSH) <= myminW Then
                        myminW = MyW2(iSH)
                        iminW = iSH
                    End If
                Catch ex As Exception

                End Try
            End If
        Next iSH
        If iminW >= 0 Then
            ' The chosen section is reloaded and analysed again without the thickness loss, so on
            ' return MyB and MyResult describe the full-thickness section that MySH now receives.
            Call GetSheetPileFromDatabase(MyLib(iminW), MySH2, MyI.UnitSystem, True)
            Call Transfer_Sheet_To_Beam(MySH2, SteelCol, MyW.Esteel, MyW.FySteel, _
                        MyU, MyW.S)
            Call MyBeam.Analyze_SteelBeamComb(SteelCol, MyL, MyB, MyResult, MyC, MyU, MyW.SteelMatIndex, False, myresultX, MyI)
            MySH = MySH2
            isOptimized = True
        End If
        ' False means no candidate passed, and MySH is then left unchanged.
        Return isOptimized
    End Function

#End Region

End Module
