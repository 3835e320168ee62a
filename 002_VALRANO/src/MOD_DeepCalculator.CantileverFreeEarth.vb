' Solves one construction stage of a cantilever wall by the free-earth method. Pressures, line
' loads, shear and moment are built along the wall nodes. The point where the moment returns to
' zero gives the required embedment, and the embedment, passive and rotational safety factors are
' combined into the stage toe FS. Slopes and deflections are then computed and written into the
' stage column of the wall result arrays. Cantilever_Conventional picks the method, may apply
' Rowes moment reduction or the fixed-earth routine, and restores saved toe values for UseRT_Wall
' walls. Stage and WallResults objects passed ByRef carry the shared state.
Imports System.Math

Partial Module MOD_DeepCalculator

    ''' <summary>
    ''' Entry point for a cantilever stage; it dispatches to the free-earth and/or fixed-earth
    ''' solver and finishes by setting the required toe FS from soil code case 0.
    ''' </summary>
    Public Sub Cantilever_Conventional(ByVal MyN As Integer, ByRef MyW As WallResults, ByRef MYST As Stage, ByRef MySTF As Stage, ByRef MyGWT As GroundWaterStageData, ByRef MyB As Boring, _
                            ByVal Dr_Side As Integer, ByVal Rs_Side As Integer, ByRef MyU As Integer, ByVal Windex As Integer, _
                            ByRef MySoils() As Soil, ByRef tempUserCode As General_SoilCode, ByRef DS As DesignSection, _
                            ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef EchoString As String, ByRef TXT_UP As Windows.Forms.TextBox, ByRef UseCustomLineMode As Boolean, ByRef MySpaceS As String, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result, ByRef MyFRM As FormMainNew, ByRef OptAllow3D As Boolean, ByRef Winst As WallInstance, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep)
        ' Holders for the toe FS values and failure flag, so the solvers below cannot overwrite
        ' them on a UseRT_Wall wall.
        Dim t1_rot As Double, t1_pas As Double, t1_embed As Double, t1_FS As Double, t1_fail As Boolean

        If Winst.UseRT_Wall = True Then '//return tieback settings...
            t1_rot = MYST.ToeFSrot '//FS rotational
            t1_pas = MYST.ToeFSpas
            t1_embed = MYST.ToeFSembed
            t1_FS = MYST.ToeFS
            t1_fail = MYST.HasFailed
        End If
        ' With neither method flagged, free earth is the default; if both flags are set, both
        ' solvers run, fixed earth second.
        If MYST.FreeEarth = False And MYST.FixedEarth = False Then
            MYST.FreeEarth = True
        End If
        If MYST.FreeEarth = True Then
            If (MyScratch Is Nothing) = False Then MyScratch.WriteMSG("		Cantilever earth solution: Free earth method")
            ' Soil case 0 is always passed here, so the water factors used inside come from
            ' TempUserCode.S(0).
            Cantilever_FreeEarth(MyN, MyW, MYST, MyGWT, MyB, Dr_Side, Rs_Side, MyU, Windex, DS, tempUserCode, 0, UseStandardFactorB, StandardFactor, EchoString, MySpaceS, OptRecordXML, MyXML, Winst, P3)
            If MYST.UseRowesMomentReduction = True Then
                Dim MyRowes As New RowesMethodOfMomentReduction
                ' Runs after the free-earth solve because it works on the moments just stored in
                ' MyW for stage MyN.
                MyRowes.ApplyRowesMethod_Cantilever(MyW, MyN, MYST, Windex, DS, P3.Soils)
            End If
        End If
        If MYST.FixedEarth = True Then
            If (MyScratch Is Nothing) = False Then MyScratch.WriteMSG("		Cantilever earth solution: Fixed earth method (note solution is approximate)")
            Cantilever_FixedEarth(MyN, MyW, MYST, MySTF, MyGWT, MyB, Dr_Side, Rs_Side, MyU, Windex, MySoils, tempUserCode, DS, 0, UseStandardFactorB, StandardFactor, EchoString, TXT_UP, UseCustomLineMode, MySpaceS, OptRecordXML, MyXML, MyFRM, OptAllow3D, Winst, MyScratch, P3)
            'derived from equations provided (Puller) on US Navy Publication: FIXED EARTH METHOD OF DETERMINING FLEXURAL REQUIREMEDNTES FOR CANTILEVER BULKHEADS
        End If
        '/////////////////////////////////////////////////////
        If Winst.UseRT_Wall = True Then '//set tieback settings back
            ' Puts back the values captured before solving, discarding any toe FS the solvers
            ' wrote for this wall type.
            MYST.ToeFSrot = t1_rot
            MYST.ToeFSpas = t1_pas
            MYST.ToeFSembed = t1_embed
            MYST.ToeFS = t1_FS
            MYST.HasFailed = t1_fail
        End If
        MYST.ToeFS_required = SetMinToeFSrequirements(tempUserCode.S(0), True)
    End Sub

    ''' <summary>
    ''' Builds pressures, loads, shear and moment, locates the zero-moment node jj, and derives toe
    ''' FS and required embedment from it. It then trims results below jj and computes slopes and
    ''' deflections. Results go into column MyN of MyW's arrays and into MYST.
    ''' </summary>
    Public Sub Cantilever_FreeEarth(ByVal MyN As Integer, ByRef MyW As WallResults, ByRef MYST As Stage, ByRef MyGWT As GroundWaterStageData, ByRef MyB As Boring, ByVal Dr_Side As Integer, ByVal Rs_Side As Integer, ByRef MyU As Integer, ByVal Windex As Integer, _
                                  ByRef DS As DesignSection, ByRef TempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, _
                                 ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef EchoString As String, ByRef MySpaceS As String, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result, ByRef MyWinst As WallInstance, ByRef p3 As Project3D_Deep)

        Dim Nd As Integer = MyW.Nd
        ' VB bounds give every vector Nd+1 entries, one per node index 0 to Nd.
        Dim Vi0(Nd) As Double, VJ0(Nd) As Double, Pres1(Nd) As Double
        Dim Pres2(Nd) As Double, LineQ(Nd) As Double, ToeShear(Nd) As Double
        Dim Qbar1 As Double
        Dim i As Integer, NT As Integer
        Dim Vr As Double, Mr As Double, Vl As Double
        Dim MM(Nd) As Double, ShearWrong(Nd) As Double, Delta1(Nd) As Double, Ang1(Nd) As Double

        Dim UndrainedAnalysis As Boolean = False
        If MYST.UndrainedAnalysis = SoilCode.UndrainedMethod.EffectiveStress Then UndrainedAnalysis = True

        Dim WL1, WL2 As Double
        Dim useTotalStress As Boolean = False, UseNetMyNW As Boolean
        Dim jj As Integer
        Dim Mr2 As Double, ReqPas As Double = 0, ReqRot As Double = 0, EmbedFS1 As Double, PasFS1 As Double = 0, RotFS1 As Double = 0, FS1 As Double = 0, RMr2 As Double
        Dim ZeroCase As Boolean = False

        ' Only Ang1 and ToeShear are reset here; the other vectors are filled by the Place_
        ' routines.
        For i = 0 To Nd '//clear out some vectors
            Ang1(i) = 0
            ToeShear(i) = 0
        Next i
        NT = MYST.SurfaceL.GetUpperBound(0)
        WL1 = MYST.SurfaceL(NT).Y
        WL2 = MYST.SurfaceR(0).Y
        ' Reference elevation for line loads and pressures is the lower of the last left-surface
        ' point and the first right-surface point; e.g. left 10 and right 6 give 6, and an active
        ' ELpass of 4 lowers it to 4.
        Qbar1 = Math.Min(MYST.SurfaceL(NT).Y, MYST.SurfaceR(0).Y) '// set this to zero at the lowest of the two surcharges
        If MyWinst.UseElPass = True Then Qbar1 = Math.Min(Qbar1, MyWinst.ELpass)

        Call Place_LineLoadQ(MyN, LineQ, MyW, MYST, MyGWT, MyB, Qbar1, Dr_Side, Windex, DS, TempUserCode, 0, UseStandardFactorB, StandardFactor, EchoString, MySpaceS)

        If MYST.UndrainedAnalysis = SoilCode.UndrainedMethod.EffectiveStress Then useTotalStress = True

        UseNetMyNW = UseNetWaterMethod(MYST, TempUserCode.S(0))

        ' Water pressure factors come from the chosen soil case SoilCase1; UseNetMyNW switches to
        ' the net-water approach.
        Call Place_TotalPres(MyN, MyW, Pres1, Pres2, Qbar1, Dr_Side, TempUserCode.S(SoilCase1).F_WaterDR, TempUserCode.S(SoilCase1).F_WaterRES, UseNetMyNW, useTotalStress)
        Pass_WL_ToWall(MyW, MyN, Pres1, Pres2)
        ' Shear and moment are integrated from the pressures and line loads; the returned Vr and
        ' Mr are not used later in this routine.
        Vr = Place_Shear(MyN, MyW, Vi0, VJ0, Pres1, Pres2, LineQ, ToeShear, MyWinst)
        Mr = CDbl(Place_Moment(MyN, MyW, MM, Vi0, VJ0, Pres1, Pres2, LineQ, MyWinst))
        ' jj is the node where moment first returns to zero below the excavation; a value of 0 or
        ' less means none was found.
        jj = I_ZeroMoment(MyN, MyW.iExc(MyN), MyW.Nd, MM, Dr_Side) 'look for a zero moment
        ' With equal water levels above the active wall bottom and no zero found, the node just
        ' below the water level is used instead when shear there keeps the driving-side sign.
        If WL1 = WL2 And jj < 0 And WL1 > MYST.WallBottomActive Then '//special case where water levels are the same and jz cannot be NEGATIVE... NEGATIVE TOE MOMENT ; so correct to zero moment case!
            Dim jk1 As Integer = Find_iAtEL(MyW.EL, Math.Min(WL1, MYST.WallTopActive)) 'water level
            If Dr_Side > 0 Then
                If Vi0(jk1 + 1) > 0 And Vi0(jk1) >= 0 Then jj = jk1 + 1 : ZeroCase = True
            Else
                ' Mirror of the test above for a negative driving side: shear must be non-positive
                ' at the water node and negative just below.
                If Vi0(jk1 + 1) < 0 And Vi0(jk1) <= 0 Then jj = jk1 + 1 : ZeroCase = True
            End If
        End If
        '//Next, FS and Embedment...

        If jj > 0 Then
            ' Moments from jj down to the toe are cleared, since the free-earth wall is taken as
            ' balanced at jj.
            Set_Value(0.0#, jj, MyW.Nd, MM)
            MYST.HasFailed = False
            ' Required embedment is the elevation drop from the excavation node to jj; excavation
            ' at 0 and jj at -12 give 12.
            Mr2 = (MyW.EL(MyW.iExc(MyN)) - MyW.EL(jj)) * 1
            If ZeroCase = False Then
                If OptRecordXML = True Then
                    MyXML.Add_SimpleText(" ")
                    MyXML.Add_SimpleText("Free earth method performed for stage: " & MyN & ", wall " & MyWinst.Name)
                    MyXML.Add_SimpleEqual("L", "toe.FS1", Math.Round(Mr2, 3), DS.ProjectInfo.UnitL & " (required wall embedment for moments to balance out)")
                End If
                Try
                    ' A zero required embedment is routed to the Catch, giving an embedment FS of
                    ' 0 instead of a division by zero.
                    If Mr2 = 0 Then Throw New DivideByZeroException()
                    ' Available over required embedment; with the toe at -15 and Mr2 of 12 this is
                    ' 15/12 = 1.25.
                    EmbedFS1 = (MyW.EL(MyW.iExc(MyN)) - MyW.EL(MyW.Nd)) / Mr2
                    If OptRecordXML = True Then
                        MyXML.Add_SimpleEqual("L", "embedment", Math.Round(MyW.EL(MyW.iExc(MyN)) - MyW.EL(MyW.Nd), 3), DS.ProjectInfo.UnitL & " (available wall embedment)")
                        MyXML.Add_TwoParameterFraction("FS", "embedment", "L", "embedment", "L", "toe.FS1", Math.Round(EmbedFS1, 3), " safety factor on available wall embedment.")
                    End If
                Catch ex As Exception
                    EmbedFS1 = 0
                    If OptRecordXML = True Then MyXML.Add_SimpleEqual("FS", "embedment", "0", " no embedment or required embedment is zero")
                End Try
            Else
                ' In the water-level special case the required embedment is taken as zero and the
                ' embedment FS as 100, so it does not govern.
                Mr2 = 0
                EmbedFS1 = 100
            End If
            '//The old deepex1 method
            If MYST.Use_FS_PAS = True Then '//STEP 1/2: Calculate the real FS_PAS for whether we will USE or output this result or not
                Try
                    ' ReqPas is returned ByRef and later competes for the required toe length; any
                    ' exception yields an FS of 0.
                    PasFS1 = Cant_FS_PAS(MyN, Dr_Side, MyW, LineQ, 0, MyW.Nd, ReqPas, TempUserCode.S(SoilCase1).F_WaterDR, TempUserCode.S(SoilCase1).F_WaterRES, UseNetMyNW, MYST.ToeFSpas_Fdr, MYST.ToeFSpas_Fres, OptRecordXML, MyXML, UndrainedAnalysis, MyWinst, DS.ProjectInfo)
                Catch ex As Exception
                    PasFS1 = 0
                End Try
                ' In the special case a negative result is taken by magnitude.
                If ZeroCase = True Then PasFS1 = System.Math.Abs(PasFS1)
            End If
            If MYST.Use_FS_ROT = True Then '//STEP 2/2: Calculate the real FS_rot for whether we will USE or output this result or not
                Try
                    ' ReqRot is also returned ByRef; the XML notes below are written only if this
                    ' call returns without an exception.
                    RotFS1 = Cant_Toe_ROT(MyN, MyW, MYST, Dr_Side, MyW.Nd, LineQ, Qbar1, ReqRot, TempUserCode.S(SoilCase1).F_WaterDR, TempUserCode.S(SoilCase1).F_WaterRES, UseNetMyNW, OptRecordXML, MyXML, UndrainedAnalysis, MyWinst, DS.ProjectInfo)
                    If OptRecordXML = True Then
                        MyXML.Add_SimpleText("Note: With free earth method a minimum rotational safety factor of 1.2 is suggested to obtain an equivalent FS=1.0")
                        MyXML.Add_SimpleText("      With service based designs and reasonable soil parameters a rotational safety factor of 1.5 is typically desirable.")
                    End If
                Catch ex As Exception
                    RotFS1 = 0
                End Try
                If ZeroCase = True Then RotFS1 = System.Math.Abs(RotFS1)
            End If
            '//Now record the minimum FS... where 'Pas' equals original method, while 'Rot' equals it base on rotation.

            FS1 = EmbedFS1
            ' The toe FS is the minimum of the embedment FS and each enabled check, and the
            ' required toe the maximum; embed 1.25, passive 1.4, rotation 1.1 give a toe FS of
            ' 1.1.
            RMr2 = Mr2
            '//Different cases
            If MYST.Use_FS_PAS = True And MYST.Use_FS_ROT = True Then
                '//Case 1... both are active...
                FS1 = Math.Min(FS1, PasFS1)
                ' Component values are stored unrounded; only ToeFS and ReqToe are rounded.
                MYST.ToeFSpas = PasFS1 '//record this value
                RMr2 = Math.Max(RMr2, ReqPas)
                FS1 = Math.Min(FS1, RotFS1)
                MYST.ToeFSrot = RotFS1  '//record this value
                RMr2 = Math.Max(RMr2, ReqRot)
            End If
            If MYST.Use_FS_PAS = True And MYST.Use_FS_ROT = False Then
                '//Case 2... PAS is USED...
                FS1 = Math.Min(FS1, PasFS1)       '//Record the smallest toe FS
                MYST.ToeFSpas = PasFS1 '//record this value
                RMr2 = Math.Max(RMr2, ReqPas)
            End If
            If MYST.Use_FS_PAS = False And MYST.Use_FS_ROT = True Then
                '//Case 3... ROT is USED...
                FS1 = Math.Min(FS1, RotFS1)       '//Record the smallest toe FS
                MYST.ToeFSrot = RotFS1  '//record this value
                RMr2 = Math.Max(RMr2, ReqRot)
            End If

            ' FS keeps three decimals, required toe two.
            MYST.ToeFS = Math.Round(FS1, 3)  '//record the toe FS here...
            MYST.ReqToe = Math.Round(RMr2, 2)
        Else
            ' No zero-moment point means the wall fails: required toe is flagged -1 and only the
            ' enabled checks set ToeFS, which stays 0 if neither is enabled.
            MYST.HasFailed = True
            MYST.ReqToe = -1

            If MYST.Use_FS_PAS = True Then
                Try
                    PasFS1 = Cant_FS_PAS(MyN, Dr_Side, MyW, LineQ, 0, MyW.Nd, ReqPas, TempUserCode.S(SoilCase1).F_WaterDR, TempUserCode.S(SoilCase1).F_WaterRES, UseNetMyNW, MYST.ToeFSpas_Fdr, MYST.ToeFSpas_Fres, OptRecordXML, MyXML, UndrainedAnalysis, MyWinst, DS.ProjectInfo)
                Catch ex As Exception
                    PasFS1 = 0
                End Try
            End If
            If MYST.Use_FS_ROT = True Then
                Try
                    RotFS1 = Cant_Toe_ROT(MyN, MyW, MYST, Dr_Side, MyW.Nd, LineQ, Qbar1, ReqRot, TempUserCode.S(SoilCase1).F_WaterDR, TempUserCode.S(SoilCase1).F_WaterRES, UseNetMyNW, OptRecordXML, MyXML, UndrainedAnalysis, MyWinst, DS.ProjectInfo)
                Catch ex As Exception
                    RotFS1 = 0
                End Try
            End If

            If MYST.Use_FS_PAS = True And MYST.Use_FS_ROT = True Then
                '//Case 1... both are active...
                FS1 = PasFS1
                MYST.ToeFSpas = PasFS1 '//record this value
                FS1 = Math.Min(FS1, RotFS1)
                MYST.ToeFSrot = RotFS1  '//record this value
            End If
            If MYST.Use_FS_PAS = True And MYST.Use_FS_ROT = False Then
                '//Case 2... PAS is USED...
                FS1 = PasFS1
                MYST.ToeFSpas = PasFS1 '//record this value
            End If
            If MYST.Use_FS_PAS = False And MYST.Use_FS_ROT = True Then
                '//Case 3... ROT is USED...
                FS1 = RotFS1
                MYST.ToeFSrot = RotFS1  '//record this value
            End If

            MYST.ToeFS = Math.Round(FS1, 3) 'Toe FS has failed

            If OptRecordXML = True Then MyXML.Add_SimpleEqual("FS", "embed.min", Math.Round(MYST.ToeFS, 3), " minimum available wall embedment safety factor.")
        End If
        If jj > 0 Then
            ' Below jj both shear vectors are zeroed, but Vi0(jj) keeps its value so shear is not
            ' lost at the zero-moment node.
            Set_Value(0.0#, jj, MyW.Nd, VJ0)
            Vl = Vi0(jj)
            Set_Value(0.0#, jj, MyW.Nd, Vi0)
            Vi0(jj) = Vl
            ' Pressures below jj are cleared only when at least two nodes remain beneath it.
            If jj + 1 < MyW.Nd Then
                Pres2(jj) = 0.0#
                For i = jj + 1 To MyW.Nd
                    Pres1(i) = 0.0#
                    Pres2(i) = 0.0#
                Next i
            End If
            ' A zero-moment node directly below iSur gets zero shear as well.
            If jj = 1 + MyW.iSur(MyN) Then Vi0(jj) = 0.0#
        End If
        '!//Define Elactic Modulus for this point location
        '!//THIS IS NOT REALLY THE SAME SET_UPEI METHOD IN WALLCLASS...
        Call MOD_Walls.SetUpWallEI(MyW, MyN, MM, MyU, DS, DS.GetWallSection(Windex, p3), DS.Staging(Windex).MyWall.UseRT_Wall, Windex, p3)

        ' ShearWrong receives the slope values that are stored as the rotation result below.
        Call Place_CantSlope(MyN, MyW, ShearWrong, MM, Vi0, VJ0, Pres1, Pres2, LineQ, DS.ProjectInfo, MyWinst)
        ' Deflections depend on the slopes and on the EI just set up, so this must follow the two
        ' calls above.
        Call Place_CantDeflections(MyN, MyW, Delta1, Ang1, ShearWrong, MM, Vi0, VJ0, Pres1, Pres2, LineQ, DS.ProjectInfo, MyWinst)
        '//Set values!
        For i = 0 To MyW.Nd
            ' Each stage owns column MyN of the result arrays, so other stages are left untouched.
            MyW.M(i, MyN) = MM(i)
            MyW.VI(i, MyN) = Vi0(i)
            MyW.VJ(i, MyN) = VJ0(i)
            MyW.an(i, MyN) = ShearWrong(i)
            MyW.dx(i, MyN) = Delta1(i)
        Next i

        If MYST.CALTRANS_Settings.UseCantileverDeflectionMethod = True Then
            ' The displacement adjustment uses whatever ToeFSrot holds, which may come from an
            ' earlier solve when the rotation check is disabled.
            If MYST.ToeFSrot >= 1.0 Then Call CALTRANS_AdjustCantileverWallDisplacements(MYST, MyW, Dr_Side, MyN)
        End If
    End Sub

End Module
