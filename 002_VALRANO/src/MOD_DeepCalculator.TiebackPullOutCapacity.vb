Imports DeepEx2
Imports ZedGraph
Imports System.Math
Imports System.Windows.Forms

Partial Module MOD_DeepCalculator
    ''' <summary>
    ''' Returns the ultimate pull-out capacity over the fixed length, integrated over nF elements
    ''' with nF+1 nodes. The result stays 0 when soil bonds are off, there is no user pressure and
    ''' MyTB.Type is not 0. It also stays 0 when nF is 0, because the integration loop does not run.
    ''' </summary>
    Function Tieback_CAPG(ByVal MyN As Integer, ByRef MyTB As Support, ByRef MyST As Stage, ByRef GWT As GroundWaterStageData, ByRef myW As WallInstance, ByRef MyBB As Boring, ByVal nF As Integer, ByRef MyU As Integer, ByRef MySoils() As Soil, ByRef tempUserCode As General_SoilCode, ByRef DS As DesignSection, ByRef UseSoilBonds As Boolean, ByRef TBsection As Tieback, ByRef UseCustomLineMode As Boolean, ByRef UseSlopeCodeB As Boolean, ByRef tempECHO As String, ByRef Wres As WallResults, ByRef P3 As Project3D_Deep) As Double


        Dim tempBoring As New Boring(True)
        ' Layer lookups below read tempBoring only, and MyBB is passed only to CopyTo.
        With MyBB
            'Copy Boring attributes to temp Boring
            .CopyTo(tempBoring, False, False)
        End With
        'Allocate items for the Finite Element mesh of qSkin
        Dim L(nF) As Double                         'Lateral distance from tip inwards (along inclination)
        Dim X(nF) As Double, Y(nF) As Double        'Node coordinates
        Dim V(nF) As Double                         'Horizontal stress at node
        Dim V1(nF) As Double                        'Vertical effective stress at node
        Dim V2(nF) As Double, A2(nF) As Double      'Normal stress on the bond and frictional shear (or soil bond) at node
        Dim sc(nF) As Double                        'Shear resistance
        Dim Dia(nF) As Double                       'Diameter at node
        Dim cA(nF) As Double                        'Adhesion at node

        Dim tempS As Soil, D As Double, ConvC As Double
        Dim L1 As Double, EL1 As Double         'Element length, water level
        Dim i As Integer

        Dim SLayer As Integer, PLayer As Integer
        Dim Cadh As Double

        '********************************************************************
        'Set unit conversion factors for c', soil bond qU and pull-out (N/cm2)
        '********************************************************************
        ConvC = 1000
        ' ConvC divides c' to match the stress units from SVE and is the same in both branches. D
        ' is the output unit factor used by the user-pressure and soil-bond results.
        If MyU = 1 Then
            ConvC = 1 / DS.ProjectInfo.ConvC
            D = 0.144
        Else
            ConvC = 1 / DS.ProjectInfo.ConvC
            D = DS.ProjectInfo.ConvC
            If MyU = 5 Then D *= 10000
        End If

        'Retrieve Tieback inclination angle
        Dim theta As Double = MyTB.Angle * PI / 180

        'Check if calculation of tieback capacity starts with specified Soil bond
        'instead of full integration of effective stress vs. soil strength.
        If Not UseSoilBonds Then
            'USER PRESSURE
            If MyTB.Type = 0 And TBsection.IsPressured Then
                ' User pressure bond skips the soil integration. Capacity = π · Dfix/ConvLD ·
                ' Pressure · Lfix · D, e.g. diameter 0.15, qU 100, Lfix 10, D 1 gives about 471.
                Tieback_CAPG = PI * (TBsection.Dfix / DS.ProjectInfo.ConvLD) * TBsection.Pressure * MyTB.Lfix * D
                tempECHO &= "User pressure bond (tieback section): qU= " & TBsection.Pressure
            Else
                If MyTB.Type = 0 Then
                    'Prepare Finite Element mesh: tip of the free length
                    X(0) = MyTB.X - MyTB.Lfree * Cos(theta)
                    Y(0) = MyTB.Z - MyTB.Lfree * Sin(theta)

                    EL1 = Water_EL(MyN, GWT, X(0), myW.X)

                    'Water pressure at node
                    Dim MyUatMyTB As Double = Water_UatXYZ(MyN, GWT, myW, MyST, MyST, X(0), Y(0), 0, MyU, DS.ProjectInfo, DS, Wres, P3)

                    'Place Layer boundaries based on unfinished excavation line
                    If UseCustomLineMode Then DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, X(0), DS, tempBoring, MySoils, P3)

                    '============================
                    'Integral VE at 1st Node: L1
                    '============================
                    V1(0) = SVE(P3.Slabs, MyN, X(0), Y(0), EL1, MyUatMyTB, MyST, tempBoring, myW, True, MyU, MySoils, DS, True, False, SoilCodes(0), False, P3)

                    Dia(0) = TBsection.Dfix / DS.ProjectInfo.ConvLD     'Diameter at tip: 1st Node: L1
                    ' Element length measured along the inclination. Arrays sized nF give node
                    ' indices 0..nF, so the nodes span the full Lfix.
                    L1 = MyTB.Lfix / nF                 'Finite element integration length

                    tempS = SoilAt_XYZ(MyN, X(0), Y(0), MyST, tempBoring, myW, MySoils, tempUserCode, False, DS, False, UseSlopeCodeB, False, P3.Slabs, P3)       'Integral Soil Strength at 1st Node

                    'Layer index at tip
                    SLayer = LayerAt_XYZ(MyN, X(0), Y(0), MyST, tempBoring, myW, DS, False, P3.Soils, P3)
                    ' A negative layer index means no layer was found at the point. Horizontal
                    ' stress is then zero, so only vertical stress contributes to V2.
                    If SLayer >= 0 Then
                        V(0) = V1(0) * tempBoring.MyLayers(SLayer).Ko
                    Else
                        V(0) = 0
                    End If

                    'Krey's shear resistance hypothesis
                    '++++++++++++++++++++++++++++++++++++++++++++++++++++
                    'Critical wedge assumed vertical underneath the wall
                    '++++++++++++++++++++++++++++++++++++++++++++++++++++

                    V2(0) = (Abs(V1(0) * Cos(theta)) + Abs(V(0) * Sin(theta)) + Abs(V(0) * Sin(theta))) / 2
                    A2(0) = V2(0) * Tan(tempS.FR * PI / 180) + tempS.c / ConvC
                    tempECHO &= " Integral sv.eff at each node" & TBsection.Pressure

                    'Get C & C/tan(FR) multipliers from TB Section
                    Dim multC As Double
                    If TBsection.UseC_mult Then
                        multC = TBsection.Cmult
                    Else
                        multC = 1.0#
                    End If

                    Dim multFR As Double
                    If TBsection.UseDFR_mult Then
                        multFR = TBsection.DFRmult
                    Else
                        multFR = 1.0#
                    End If

                    If multC <> 1.0# Then tempECHO &= " x Cmult(" & Round(multC, 3) & ")"
                    If multFR <> 1.0# Then tempECHO &= " x FRmult(" & Round(multFR, 3) & ")"
                    If TBsection.UseAdhesionFactors Then tempECHO &= " x adhesion factors"

                    '-----------------------------------------------
                    'Perform integration cycle for finite elements
                    '-----------------------------------------------
                    i = 0
                    EL1 = Water_EL(MyN, GWT, X(i), myW.X)

                    'Water pressure at node
                    MyUatMyTB = Water_UatXYZ(MyN, GWT, myW, MyST, MyST, X(i), Y(i), 0, MyU, DS.ProjectInfo, DS, Wres, P3)

                    'Place Layer boundaries based on unfinished excavation line
                    If UseCustomLineMode Then DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, X(i), DS, tempBoring, MySoils, P3)

                    '============================
                    'Integral VE at 1st Node: L1
                    '============================
                    V1(i) = SVE(P3.Slabs, MyN, X(i), Y(i), EL1, MyUatMyTB, MyST, tempBoring, myW, True, MyU, MySoils, DS, True, False, tempUserCode, True, P3)
                    Dia(i) = Dia(0)
                    'Soil at 1st Node
                    tempS = SoilAt_XYZ(MyN, X(i), Y(i), MyST, tempBoring, myW, MySoils, tempUserCode, False, DS, False, UseSlopeCodeB, False, P3.Slabs, P3)

                    'Layer index at node
                    PLayer = LayerAt_XYZ(MyN, X(i), Y(i), MyST, tempBoring, myW, DS, False, P3.Soils, P3)
                    If PLayer >= 0 Then
                        V(0) = V1(0) * tempBoring.MyLayers(PLayer).Ko
                    Else
                        V(0) = 0
                    End If

                    'Get Adhesion Factor Correction at 1st node
                    Cadh = 1
                    ' Adhesion factors apply only where the soil has cohesion. With c = 0, Cadh
                    ' stays 1 and cA is zero anyway.
                    If tempS.c > 0 Then
                        If TBsection.UseAdhesionFactors Then Cadh = TB_Adhesion(TBsection, tempS.c / ConvC)
                    End If

                    '================================================================
                    'KREY's shear resistance hypothesis
                    'Critical wedge vertical underneath the wall
                    '================================================================
                    V2(i) = (Abs(V1(i) * Cos(theta)) + Abs(V(i) * Sin(theta)) + Abs(V(i) * Sin(theta))) / 2
                    A2(i) = multFR * V2(i) * Tan(tempS.FR * PI / 180)
                    cA(i) = Cadh * multC * tempS.c / ConvC


                    '=================================================================
                    '2nd Node and the rest: Integrate from 1st Node to TB length (nF)
                    '=================================================================
                    For i = 1 To nF
                        ' The nodes step down the inclination from the start of the fixed length.
                        ' For example, θ = 30° and L1 = 1 move each node by −0.866 in X and −0.5
                        ' in Y.
                        X(i) = X(0) - L1 * Cos(theta) * i               'Get new X location of the node (FinIte elements)
                        Y(i) = Y(0) - L1 * Sin(theta) * i               'Get elevation of the node
                        EL1 = Water_EL(MyN, GWT, X(i), myW.X)

                        'Water pressure at node
                        MyUatMyTB = Water_UatXYZ(MyN, GWT, myW, MyST, MyST, X(i), Y(i), 0, MyU, DS.ProjectInfo, DS, Wres, P3)

                        'Place Layer boundaries based on unfinished excavation line
                        If UseCustomLineMode Then DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, X(i), DS, tempBoring, MySoils, P3)

                        '============================
                        'Integral VE: in TB: L
                        '============================
                        V1(i) = SVE(P3.Slabs, MyN, X(i), Y(i), EL1, MyUatMyTB, MyST, tempBoring, myW, True, MyU, MySoils, DS, True, False, SoilCodes(0), False, P3)

                        Dia(i) = Dia(0)
                        'Soil at i-Node
                        tempS = SoilAt_XYZ(MyN, X(i), Y(i), MyST, tempBoring, myW, MySoils, tempUserCode, False, DS, False, UseSlopeCodeB, False, P3.Slabs, P3)

                        'Layer index at node
                        PLayer = LayerAt_XYZ(MyN, X(i), Y(i), MyST, tempBoring, myW, DS, False, P3.Soils, P3)
                        If PLayer >= 0 Then
                            V(i) = V1(i) * tempBoring.MyLayers(PLayer).Ko
                        Else
                            V(i) = 0
                        End If

                        'Get Adhesion Factor Correction at node
                        Cadh = 1
                        If tempS.c > 0 Then
                            If TBsection.UseAdhesionFactors Then Cadh = TB_Adhesion(TBsection, tempS.c / ConvC)
                        End If

                        'Shear resistance at node
                        '================================================================
                        'KREY's shear resistance hypothesis
                        'Critical wedge assumed vertical underneath the wall
                        '================================================================
                        V2(i) = (Abs(V1(i) * Cos(theta)) + Abs(V(i) * Sin(theta)) + Abs(V(i) * Sin(theta))) / 2

                        A2(i) = multFR * V2(i) * Tan(tempS.FR * PI / 180)
                        cA(i) = Cadh * multC * tempS.c / ConvC

                        'Integrate Qult from Node (i-1) to Node (i)
                        '=====================================
                        Tieback_CAPG = Tieback_CAPG + PI * L1 * ((A2(i - 1) + cA(i - 1)) * Dia(i - 1) + (A2(i) + cA(i)) * Dia(i)) / 2
                        'End of For cycle: cumulate integral
                    Next
                End If
            End If
        ElseIf UseSoilBonds Then
            'SOIL BONDS
            tempECHO &= " From qSkin.ultimate each soil type"
            X(0) = MyTB.X - MyTB.Lfree * Cos(theta)
            Y(0) = MyTB.Z - MyTB.Lfree * Sin(theta)
            Dia(0) = TBsection.Dfix / DS.ProjectInfo.ConvLD            'Diameter at tip: 1st Node: L1

            L1 = MyTB.Lfix / nF                         'Finite element integration length

            'Place Layer boundaries based on unfinished excavation line
            If UseCustomLineMode Then DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, X(0), DS, tempBoring, MySoils, P3)

            tempS = SoilAt_XYZ(MyN, X(0), Y(0), MyST, tempBoring, myW, MySoils, tempUserCode, False, DS, False, UseSlopeCodeB, False, P3.Slabs, P3)       'Integral Soil Strength at 1st Node

            'Layer index at tip
            SLayer = LayerAt_XYZ(MyN, X(0), Y(0), MyST, tempBoring, myW, DS, False, P3.Soils, P3)
            ' Outside any layer the node contributes no bond.
            If SLayer >= 0 Then
                A2(0) = tempS.Bond
            Else
                A2(0) = 0
            End If

            i = 0
            Dia(i) = Dia(0)
            'Place Layer boundaries based on unfinished excavation line
            If UseCustomLineMode Then DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, X(i), DS, tempBoring, MySoils, P3)

            tempS = SoilAt_XYZ(MyN, X(i), Y(i), MyST, tempBoring, myW, MySoils, tempUserCode, False, DS, False, UseSlopeCodeB, False, P3.Slabs, P3)       'Integral Soil Strength at 1st Node

            'Layer index at node
            PLayer = LayerAt_XYZ(MyN, X(i), Y(i), MyST, tempBoring, myW, DS, False, P3.Soils, P3)
            If PLayer >= 0 Then
                A2(i) = tempS.Bond
            Else
                A2(i) = 0
            End If

            Tieback_CAPG = 0
            'Perform integration cycle for finite elements
            For i = 1 To nF
                X(i) = X(0) - L1 * Cos(theta) * i               'Get new X location of the node (FinIte elements)
                Y(i) = Y(0) - L1 * Sin(theta) * i               'Get elevation of the node
                Dia(i) = Dia(0)

                'Place Layer boundaries based on unfinished excavation line
                If UseCustomLineMode Then DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, X(i), DS, tempBoring, MySoils, P3)

                tempS = SoilAt_XYZ(MyN, X(i), Y(i), MyST, tempBoring, myW, MySoils, tempUserCode, False, DS, False, UseSlopeCodeB, False, P3.Slabs, P3)

                'Layer index at node
                PLayer = LayerAt_XYZ(MyN, X(i), Y(i), MyST, tempBoring, myW, DS, False, P3.Soils, P3)
                If PLayer >= 0 Then
                    A2(i) = tempS.Bond
                    ' Only nodes 1..nF switch to BondConcreteWalls for section types 3 and 4. Node
                    ' 0 keeps Bond.
                    If TBsection.Type = 3 Or TBsection.Type = 4 Then A2(i) = tempS.BondConcreteWalls
                Else
                    A2(i) = 0
                End If

                'Integrate Qult from Node (i-1) to Node (i)
                Tieback_CAPG = Tieback_CAPG + PI * L1 * (A2(i - 1) * Dia(i - 1) + A2(i) * Dia(i)) / 2
                'End of For cycle: cumulate integral
            Next   'Next finite element

            'Change units
            Tieback_CAPG = Tieback_CAPG * D
        End If
    End Function
    ''' <summary>
    ''' Returns the adhesion reduction factor for cohesion c, in the same units as Clim1 and Clim2.
    ''' It returns 1 when adhesion factors are off.
    ''' </summary>
    Function TB_Adhesion(ByRef TB As Tieback, ByVal c As Double) As Double
        Dim myfactor As Double

        If TB.UseAdhesionFactors Then
            If c <= TB.Clim1 Then myfactor = TB.aC1

            ' Linear interpolation between the two limits. For example, Clim1 = 25, Clim2 = 75,
            ' aC1 = 1, aC2 = 0.5 and c = 50 give 1 + 25·(−0.5)/50 = 0.75.
            If c > TB.Clim1 And c < TB.Clim2 Then myfactor = TB.aC1 + (c - TB.Clim1) * (TB.aC2 - TB.aC1) / (TB.Clim2 - TB.Clim1)

            If c >= TB.Clim2 Then myfactor = TB.aC2
        Else
            myfactor = 1
        End If

        Return myfactor
    End Function
    ''' <summary>
    ''' Scales the moment at every wall node for one stage or case column, MyN. Calling it twice
    ''' applies FS twice.
    ''' </summary>
    Sub Multiply_WallM(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef FS As Double)
        ' Any exception ends scaling silently, and rows already multiplied keep the factor.
        Try
            Dim i As Integer
            For i = 0 To MyW.M.GetUpperBound(0)
                MyW.M(i, MyN) *= FS
            Next
        Catch ex As Exception

        End Try
    End Sub
    Sub Multiply_WallV(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef FS As Double)
        Try
            Dim i As Integer
            For i = 0 To MyW.M.GetUpperBound(0)
                MyW.VI(i, MyN) *= FS
                MyW.VJ(i, MyN) *= FS
            Next
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Applies F_Wall to moments and shears in every column once. Results must be unfactored before
    ''' this call, or the factor compounds.
    ''' </summary>
    Sub Multiply_WallMV(ByRef MyW As WallResults, ByRef tempCode As General_SoilCode, ByRef CaseIndex As Integer)
        Try
            Dim i As Integer
            For i = 0 To MyW.M.GetUpperBound(1)
                Multiply_WallM(MyW, i, tempCode.S(CaseIndex).F_Wall)
                Multiply_WallV(MyW, i, tempCode.S(CaseIndex).F_Wall)
            Next
        Catch ex As Exception

        End Try
    End Sub
    Sub Multiply_Wall_Hoop(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef FS As Double)
        Try
            Dim i As Integer
            For i = 0 To MyW.HoopI.GetUpperBound(0)
                MyW.HoopI(i, MyN) *= FS
                MyW.HoopJ(i, MyN) *= FS
            Next
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Fx, FxEND and FxST are all scaled together so that the three reaction results stay
    ''' consistent.
    ''' </summary>
    Sub Multiply_SupportR(ByRef SP As Support, ByVal MyN As Integer, ByVal FS As Double)
        Try
            SP.Fx(MyN) *= FS
            SP.FxEND(MyN) *= FS
            SP.FxST(MyN) *= FS
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Each support's reactions for every stage are multiplied by the load factor for its type. The
    ''' stage count comes from SP(0) and is used for all supports.
    ''' </summary>
    Sub Multiply_SupportF_ALL(ByRef SP As List(Of Support), ByRef tempCode As General_SoilCode, ByRef CaseIndex As Integer)
        If SP.Count = 0 Then Exit Sub

        Dim jmax, i, s, n As Integer
        Dim FS As Double
        Try
            s = SP.Count - 1
            n = SP(0).IsActive.GetUpperBound(0)

            For i = 0 To SP.Count - 1
                For jmax = 0 To n
                    Select Case SP(i).Type
                        Case eSupportType.TEMP_BRACE
                            FS = tempCode.S(CaseIndex).F_ANCH_T
                        Case eSupportType.PERM_BRACE
                            FS = tempCode.S(CaseIndex).F_ANCH_T
                        Case eSupportType.PERM_ANCHOR
                            FS = tempCode.S(CaseIndex).F_ANCH_P
                        Case eSupportType.TEMP_ANCHOR
                            FS = tempCode.S(CaseIndex).F_ANCH_T
                        Case eSupportType.ANCHOR_GROUP
                            FS = tempCode.S(CaseIndex).F_ANCH_T
                        Case eSupportType.ROW_PILES
                            FS = tempCode.S(CaseIndex).F_ANCH_T
                    End Select
                    Multiply_SupportR(SP(i), jmax, FS)
                Next
            Next

        Catch ex As Exception

        End Try
    End Sub
    Public Sub Copy_EnvelopesToSupportReactions(ByRef SP As List(Of Support), ByRef ST As List(Of Stage), ByRef Rmax(,) As Double, ByRef Rmin(,) As Double, ByRef RmaxST(,) As Double, ByRef RminST(,) As Double, ByRef RmaxEND(,) As Double, ByRef RminEND(,) As Double, ByRef DS As DesignSection)
        If SP.Count = 0 Then Exit Sub

        Try
            Dim i, j, imax, jmax As Integer
            jmax = SP.Count - 1
            ' Bounded by both the stage count of the first support and the envelope columns, so
            ' neither array is read past its end.
            imax = Math.Min(SP(0).IsActive.GetUpperBound(0), Rmax.GetUpperBound(1))
            For j = 0 To jmax
                For i = 0 To imax
                    ' With springs in use, stages whose springs were not calculated keep their
                    ' previous reactions.
                    If ST(i).SpringIsCalculated = False And DS.UseSprings = True Then Continue For
                    ' Keeps the value with the larger magnitude and its sign. Ties go to Rmax,
                    ' e.g. Rmax 120 and Rmin −150 give −150.
                    If Abs(Rmax(j, i)) >= Abs(Rmin(j, i)) Then SP(j).Fx(i) = Rmax(j, i) Else SP(j).Fx(i) = Rmin(j, i)
                    If Abs(RmaxST(j, i)) >= Abs(RminST(j, i)) Then SP(j).FxST(i) = RmaxST(j, i) Else SP(j).FxST(i) = RminST(j, i)
                    If Abs(RmaxEND(j, i)) >= Abs(RminEND(j, i)) Then SP(j).FxEND(i) = RmaxEND(j, i) Else SP(j).FxEND(i) = RminEND(j, i)
                Next
            Next
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Resets statistics for every stage. STAT holds n1+1 entries, and Rmax and Rmin hold one slot
    ''' per support.
    ''' </summary>
    Public Sub SetUP_AllStageStatistics(ByRef ST As List(Of Stage), ByVal n1 As Integer, ByRef SP As List(Of Support), ByVal UseStatistics1 As Boolean)

        Dim Icase, s, i As Integer


        s = SP.Count - 1
        If UseStatistics1 = False Then
            For Icase = 0 To ST.Count - 1
                ' With statistics off, STAT is cleared so that no stale arrays remain.
                ST(Icase).STAT = Nothing
            Next
        Else
            For Icase = 0 To ST.Count - 1
                ReDim ST(Icase).STAT(n1)
                If s >= 0 Then
                    For i = 0 To n1
                        ReDim ST(Icase).STAT(i).Rmax(s)
                        ReDim ST(Icase).STAT(i).Rmin(s)

                    Next
                Else
                    ' With no supports there are no reaction arrays to size.
                    For i = 0 To n1
                        ST(Icase).STAT(i).Rmax = Nothing
                        ST(Icase).STAT(i).Rmin = Nothing
                    Next
                End If
                For i = 0 To n1
                    ST(Icase).STAT(i).Dmax = 0
                    ST(Icase).STAT(i).Dmin = 0
                    ST(Icase).STAT(i).FSembed = 0
                    ST(Icase).STAT(i).FSpass = 0
                    ST(Icase).STAT(i).FSrot = 0
                    ST(Icase).STAT(i).FSbasal = 0
                    ST(Icase).STAT(i).FSslope = 0
                    ST(Icase).STAT(i).Mmax = 0
                    ST(Icase).STAT(i).Mmin = 0
                    ' −1 marks that no node index has been recorded yet.
                    ST(Icase).STAT(i).nI = -1
                    ST(Icase).STAT(i).Vmax = 0
                Next

            Next
        End If
    End Sub

End Module
