' Computes beam forces, support reactions, deflections and toe safety factors for one wall in one
' stage when the wall has several supports, using moment distribution written out in plain loops
' rather than a stiffness matrix. The active supports on the wall are gathered, merged where they
' share a node, and sorted by node index. A bottom joint is then set either at the excavation node
' (WMATA) or at a virtual fixity point found below the excavation (Blum). Line loads and pressures
' are written first into the per-node arrays ARM, ZZL and ZZR, and every later step reads them.
' Balanced end moments and span statics give the reactions, which then drive shear, moment, slope
' and deflection. Results go back into the WallResults columns for stage MyN, and the toe factors
' go onto the Stage.
Imports VALRANO.MODsoils
Imports VALRANO.MOD_WallTemplate
Imports System.Math
Imports VALRANO.MODtext
Imports VALRANO.MOD_XmlResults
Imports VALRANO.MOD_Walls
Imports VALRANO.MOD_SoilCodes
Imports VALRANO.MOD_DesignSectionClass
Imports VALRANO.MOD_ToeBaseResistance
Imports VALRANO.MOD_Math
Imports VALRANO.MOD_StageClass
Imports VALRANO.MOD_Supports
Imports VALRANO.MOD_BoringClass

Partial Module MOD_DeepCalculator

    ''' <summary>
    ''' MyN selects the stage, both for support activity and for the result column written at the
    ''' end. MyST receives ToeFS, ReqToe and HasFailed. Each kept support in MySP gets its reaction
    ''' through Place_SupportReaction.
    ''' </summary>
    Public Sub FEM_Solution_Fixed(ByRef P3 As MOD_3D_Project.Project3D_Deep, ByVal MyN As Integer, ByRef MyW As WallResults, ByRef MyST As Stage, ByRef MySP As List(Of Support), ByRef MyGWT As MODwater.GroundWaterStageData, ByRef MyB As Boring, ByVal DR_Side As Integer, ByVal RS_Side As Integer, ByRef MyU As Integer, ByVal Windex As Integer, ByRef DS As DesignSection, ByRef TempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef EchoString As String, ByRef MySpaceS As String, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result, ByVal FSeffectActions As Double, ByRef MySoils() As Soil, ByRef Winst As WallInstance, Optional ByVal FixAtBaseWMATAapproach As Boolean = False)


        'Optimized procedure for multiple supports
        'This is just simply solved in coordinates according to  FEM , matrix methods are not used here
        Dim k As Integer = -1

        Dim UNDRAIN As Boolean = UseNetWaterMethod(MyST, TempUserCode.S(SoilCase1))
        Dim Undr3 As Boolean
        If MyST.UndrainedAnalysis = 3 Then Undr3 = True

        ' Any toe check that is not run leaves its factor at 1000, which stays far above the
        ' failure limit of 1 tested later.
        MyST.ToeFSpas = 1000 : MyST.ToeFSrot = 1000 : MyST.ToeFSembed = 1000 : MyST.ToeFS = 1000
        Dim Sp_i(), Sp_ik(), SpXi(), Sp_Count() As Integer, IIsp(,) As Double, TotalN As Integer, iSPbOTTOM As Integer
        Dim i, j, ii, jj, kk, JJmin, JJmax, ITN, DistN, iiN_EXC, iTotalN, EL_i_AtSp As Integer
        Dim VSheara(), VShearb(), ZZL(), ZZR(), ARM(), Rd(), Moment(), DYcantWall(), DXcantWall(), DTcantWall() As Double
        Dim WLF As Double, WLE As Double, dv As Double, SubMmem As Double, ToeFbase As Double, EL_AL_SUP As Double
        Dim Stb_Str As String

        If OptRecordXML Then
            With MyXML
                .Add_SimpleText(" ")
                .Add_SimpleText("Perform beam analysis with multiple supports for stage: " & MyST.Name)
                If FixAtBaseWMATAapproach Then
                    .Add_SimpleText("Analysis performed according to WMATA, where fixity at excavation is established.")
                Else
                    .Add_SimpleText("Analysis performed according to method by Blum, where virtual fixity point below excavation is established.")
                End If

            End With
        End If

        For j = 0 To MySP.Count - 1
            ' Supports with an angle from 80 to 100 inclusive are left out of the beam model, so
            ' they get no reaction here.
            If MySP(j).Angle >= 80 And MySP(j).Angle <= 100 Then Continue For

            If MySP(j).IsActive(MyN) Then
                If MySP(j).WallIndex = Windex Or MySP(j).WallIndexEnd = Windex Then
                    k = k + 1
                    ReDim Preserve Sp_i(k), Sp_ik(k)

                    ' Sp_i holds the wall node index of each support, and Sp_ik holds the position
                    ' of that support in MySP. The two arrays are kept paired through all later
                    ' reordering.
                    Sp_i(k) = Find_iAtEL(MyW, MySP(j).Z)
                    SubMmem = MyW.EL(Sp_i(k))
                    Sp_ik(k) = j
                    Stb_Str = Stb_Str & j & " ," & Sp_i(k) & vbCrLf
                End If
            End If
        Next

        ' SpXi is a working copy that is deduplicated. Sp_i keeps every support until the merge
        ' below.
        ReDim SpXi(k)
        For i = 0 To k
            SpXi(i) = Sp_i(i)
        Next

' Each time a duplicate node is found, the later entry is removed by shifting the tail left and
' shrinking the array, and the scan restarts. First occurrences keep their order, so {12, 30, 12}
' becomes {12, 30}.
mainRestart:
        TotalN = SpXi.GetUpperBound(0)
        For i = 0 To TotalN - 1
            For j = i + 1 To TotalN
                If SpXi(i) = SpXi(j) Then
                    For kk = j To TotalN - 1
                        SpXi(kk) = SpXi(kk + 1)
                    Next
                    ReDim Preserve SpXi(TotalN - 1)
                    GoTo mainRestart
                End If
            Next
        Next

        TotalN = SpXi.GetUpperBound(0)
        ' Sp_Count(i) ends as the number of extra supports sharing node SpXi(i), so -1 marks a
        ' node used by one support only. It stays -1 for every node when no duplicates exist.
        ReDim Sp_Count(TotalN)
        For i = 0 To TotalN
            Sp_Count(i) = -1
        Next
        '####################### Removing Duplicates ####################################################

        If TotalN < k Then
            ' The block runs only when deduplication removed entries. Three supports on one node
            ' give that node a count of 2.
            For i = 0 To TotalN
                For j = 0 To k
                    If SpXi(i) = Sp_i(j) Then
                        Sp_Count(i) = Sp_Count(i) + 1
                    End If
                Next
            Next

            JJmax = 0
            For i = 0 To TotalN
                If Sp_Count(i) > JJmax Then JJmax = Sp_Count(i)
            Next
            ' Row i of IIsp lists the MySP indices of every support at node SpXi(i). Its width
            ' comes from the largest count, so it fits the most crowded node.
            ReDim IIsp(TotalN, JJmax)
            For i = 0 To TotalN ' IT RUNS ON EQUIVALENT SORTED SUPPORTS 
                jj = 0
                For j = 0 To k
                    If SpXi(i) = Sp_i(j) Then
                        IIsp(i, jj) = Sp_ik(j)
                        jj = jj + 1
                    End If
                Next
            Next

            ' Each shared node is kept as one joint, represented by its first support. The
            ' reaction is split among all of its supports at the end of the routine.
            ReDim Sp_i(TotalN), Sp_ik(TotalN)
            For i = 0 To TotalN
                Sp_i(i) = SpXi(i)
                Sp_ik(i) = CInt(IIsp(i, 0))
            Next
            k = TotalN
        End If

        ' Swap sort by ascending node index that moves Sp_ik together with Sp_i. Later span and
        ' reaction loops assume joint 0 is the topmost support.
        For ii = 0 To k
            For jj = ii To k
                If Sp_i(ii) > Sp_i(jj) Then
                    ITN = Sp_i(ii)
                    DistN = Sp_ik(ii)
                    Sp_i(ii) = Sp_i(jj)
                    Sp_ik(ii) = Sp_ik(jj)
                    Sp_i(jj) = ITN
                    Sp_ik(jj) = DistN
                End If
            Next
        Next
        If OptRecordXML Then
            For ii = 0 To k
                MyXML.Add_SimpleEqual("Support elevation EL", "sp." & ii + 1, CStr(Round(MyW.EL(Sp_i(ii)), 3)), P3.GeneralInfo.UnitL)
            Next
        End If
        'Place Line Loads to WallResults
        iiN_EXC = MyST.SurfaceL.GetUpperBound(0)
        ' The excavation level is the lower of the last left-surface point and the first
        ' right-surface point, for example Min(5.0, 3.2) = 3.2. A pass elevation of 2.5 would
        ' lower it to 2.5.
        Dim TOP_EL_EXCAVATION As Double = Math.Min(MyST.SurfaceL(iiN_EXC).Y, MyST.SurfaceR(0).Y)

        If Winst.UseElPass Then
            TOP_EL_EXCAVATION = Math.Min(TOP_EL_EXCAVATION, Winst.ELpass)
        End If

        Dim It As Integer = 0

        iTotalN = MyW.Nd
        ReDim VSheara(iTotalN), VShearb(iTotalN), ZZL(iTotalN), ZZR(iTotalN), ARM(iTotalN), Rd(iTotalN),
            Moment(iTotalN), DYcantWall(iTotalN), DXcantWall(iTotalN), DTcantWall(iTotalN)
        Dim VirtualBaseBelowExcavationFound As Boolean = False
        ' Fills ARM with concentrated line-load forces per node. ARM is summed into every span
        ' load and reaction below.
        Place_LineLoadQ(MyN, ARM, MyW, MyST, MyGWT, MyB, TOP_EL_EXCAVATION, DR_Side, Windex, DS, TempUserCode, SoilCase1, UseStandardFactorB, StandardFactor, EchoString, MySpaceS)

        'Place Water and Soil pressures to WallResults
        If MyST.UndrainedAnalysis = 3 Then
            Undr3 = True
        End If


        ' Fills ZZL and ZZR with the net pressures per node. UNDRAIN and Undr3 choose how water is
        ' treated.
        Place_TotalPres(MyN, MyW, ZZL, ZZR, TOP_EL_EXCAVATION, DR_Side, TempUserCode.S(SoilCase1).F_WaterDR, TempUserCode.S(SoilCase1).F_WaterRES, UNDRAIN, Undr3)
        Pass_WL_ToWall(MyW, MyN, ZZL, ZZR)
        ' Rounding to 4 decimals keeps tiny residual pressures from leaking into the integrations
        ' that follow.
        For i = 0 To MyW.Nd
            ZZL(i) = Round(ZZL(i), 4) : ZZR(i) = Round(ZZR(i), 4)
        Next
        'Determination of the bottom fixity of the beam and the FS of the toe
        '######################################################################################################

        If FixAtBaseWMATAapproach Then
            ' With WMATA the fixity joint is the node at the excavation level. If the index is
            ' negative, every support index compares greater than it in the loop below, so k drops
            ' to -1 and the routine returns.
            EL_i_AtSp = Find_iAtEL(MyW.EL, TOP_EL_EXCAVATION)
            If EL_i_AtSp < 0 Then
                VirtualBaseBelowExcavationFound = True
            Else
                VirtualBaseBelowExcavationFound = False
            End If

        Else

            ' With Blum the fixity node is searched below the excavation. The call also sets
            ' VirtualBaseBelowExcavationFound, which selects the branches used for the rest of the
            ' routine.
            EL_i_AtSp = Find_VirtualBaseBelowExcavation(MyW, MyN, DR_Side, iTotalN, ZZL, ZZR, MyXML, OptRecordXML, VirtualBaseBelowExcavationFound, DS.ProjectInfo)
        End If

        ' Because Sp_i is sorted, the first support deeper than the fixity node cuts off that
        ' support and every one after it.
        For i = 0 To k
            If Sp_i(i) > EL_i_AtSp Then
                k = i - 1
                ReDim Preserve Sp_i(k), Sp_ik(k)
                If OptRecordXML Then
                    MyXML.Add_SimpleText("Supports below excavation level are not included in analysis.")
                End If
                Exit For
            End If
        Next

        ' With no support left above the fixity node, nothing is solved and no result is written.
        If k < 0 Then Return

        ' When the lowest support sits on the fixity node, that support is the bottom joint. It =
        ' 1 shortens the span loops because there is no span below it.
        If Sp_i(k) = EL_i_AtSp Then
            If VirtualBaseBelowExcavationFound = False Then
                If EL_i_AtSp < MyW.Nd Then              '# If not at the bottom of the Wall, 
                    iSPbOTTOM = k
                    It = 1
                Else
                    iSPbOTTOM = k
                    It = 1
                End If
            Else
                iSPbOTTOM = k
            End If
        ElseIf Sp_i(k) < EL_i_AtSp And Not VirtualBaseBelowExcavationFound Then
            ' Otherwise the fixity node is appended as an extra joint. Sp_ik = -1 marks it as not
            ' a real support, and loops that index MySP stop at k, so it never reaches MySP.
            iSPbOTTOM = k + 1      '#  This is the Model fixed
            ReDim Preserve Sp_i(k + 1), Sp_ik(k + 1)
            Sp_i(k + 1) = EL_i_AtSp
            Sp_ik(k + 1) = -1
        End If


        ' In the virtual-base case, the last support is the bottom joint. The wall below it is
        ' handled as an overhang whose load and moment are added to that support.
        If VirtualBaseBelowExcavationFound = True Then
            iSPbOTTOM = k
        End If

        '######################################################################################################################################

        Dim DX() As Double = New Double(k) {}, Sph() As Double = New Double(iSPbOTTOM) {}, Spl() As Double = New Double(iSPbOTTOM) {},
                     Msp() As Double = New Double(iSPbOTTOM) {}, Vsp() As Double = New Double(iSPbOTTOM) {}, xsp() As Double = New Double(iSPbOTTOM) {}, ysp() As Double = New Double(iSPbOTTOM) {},
                     shsp() As Double = New Double(iSPbOTTOM) {}, slsp() As Double = New Double(iSPbOTTOM) {}, DisE1() As Double = New Double(iSPbOTTOM) {}, shE1() As Double = New Double(iSPbOTTOM) {},
                     DxT() As Double = New Double(iSPbOTTOM) {}, Dxsph() As Double = New Double(iSPbOTTOM) {}, Dxsph2() As Double = New Double(iSPbOTTOM) {}, Dxspl() As Double = New Double(iSPbOTTOM) {},
                     Rsp() As Double = New Double(iSPbOTTOM) {}

        For i = 0 To iSPbOTTOM
            xsp(i) = MyW.EL(Sp_i(i))
        Next
        '#########################################Calculations of Spans##################################

        For i = 1 To iSPbOTTOM
            ' Span lengths are elevation differences between joints. For example, supports at EL
            ' 10 and 6 give DX = 4.
            DX(i - 1) = xsp(i - 1) - xsp(i)
        Next
        Dim inclinedSpanAxialWallLength As Double = 1.0
        If Winst.WallIsInclined Then
            ' An inclined wall measures spans along its axis. With a cosine of 0.8, a vertical
            ' span of 4 becomes 5.
            inclinedSpanAxialWallLength = 1 / ReturnWallInclinedCosSine(Winst)
            For i = 1 To iSPbOTTOM
                DX(i - 1) *= inclinedSpanAxialWallLength
            Next
        End If

        '#############################################################

        Sph(0) = 0 : Spl(0) = 1

        For i = 0 To k
            If i > 0 Then
                ' Distribution factors are proportional to 1/span. For spans of 4 and 6, 0.25 and
                ' 0.1667 give Sph = 0.6 for the span above and Spl = 0.4 for the span below. The
                ' top joint sends everything downward, and the bottom joint is overwritten just
                ' after.
                Sph(i) = 1 / DX(i - 1) / (1 / DX(i - 1) + 1 / DX(i))
                Spl(i) = 1 / DX(i) / (1 / DX(i - 1) + 1 / DX(i))
            End If
        Next

        For i = 0 To k
            Sph(i) = Round(Sph(i), 5)
            Spl(i) = Round(Spl(i), 5)
            ' After rounding to 5 decimals, Spl is forced so that each pair sums exactly to 1 and
            ' no unbalanced moment is lost.
            If Spl(i) + Sph(i) <> 1 Then Spl(i) = 1 - Sph(i)
        Next

        ' The bottom joint puts its whole unbalance on the span above. Its Spl is 0, so nothing is
        ' carried below it.
        If VirtualBaseBelowExcavationFound = True Then
            Sph(k) = 1 : Spl(k) = 0
        Else
            Sph(iSPbOTTOM) = 1 : Spl(iSPbOTTOM) = 0
        End If

        Try
            ' Msp(0) is the moment of everything above the top support, acting as a fixed
            ' cantilever moment. If the calculation fails, the moment is set to 0.
            Msp(0) = Mtop_about_i(Sp_i(0), 0, MyW, ARM, ZZL, ZZR, 0, DR_Side, Winst)
        Catch ex As Exception
            Msp(0) = 0
        End Try

        ' Vsp(i) is the fixed-end moment at joint i from the span below it. When the upper loop
        ' bound overruns the joints, the catch repeats the loop with one fewer span.
        If Not VirtualBaseBelowExcavationFound Then
            Try
                For i = 0 To k - It
                    Vsp(i) = FX_M1N(MyN, ZZL, ZZR, ARM, Sp_i(i), Sp_i(i + 1), MyW)
                    WLE = FX_M1(MyN, ZZL, ZZR, ARM, Sp_i(i), Sp_i(i + 1), MyW, Winst)
                    Vsp(i) = WLE
                Next
            Catch ex As Exception
                For i = 0 To k - 1
                    Vsp(i) = FX_M1N(MyN, ZZL, ZZR, ARM, Sp_i(i), Sp_i(i + 1), MyW)
                    WLE = FX_M1(MyN, ZZL, ZZR, ARM, Sp_i(i), Sp_i(i + 1), MyW, Winst)
                    Vsp(i) = WLE
                Next
            End Try
        Else
            For i = 0 To k - 1
                Vsp(i) = FX_M1N(MyN, ZZL, ZZR, ARM, Sp_i(i), Sp_i(i + 1), MyW)
                WLE = FX_M1(MyN, ZZL, ZZR, ARM, Sp_i(i), Sp_i(i + 1), MyW, Winst)
                Vsp(i) = WLE
            Next
        End If

        ' A fixed bottom has no span below, so its lower-side moment is zero. A virtual base
        ' instead takes the moment of the overhang below the last support.
        If Not VirtualBaseBelowExcavationFound Then
            Vsp(iSPbOTTOM) = 0
        Else
            Try
                Vsp(iSPbOTTOM) = Mbot_about_i(Sp_i(iSPbOTTOM), MyW.Nd, MyW, ARM, ZZL, ZZR, 0, DR_Side, Winst)
                WLE = Mbot_about_i(Sp_i(iSPbOTTOM), MyW.Nd, MyW, ARM, ZZL, ZZR, 0, DR_Side, Winst)

            Catch ex As Exception
            End Try
        End If


        ' Msp(i) is the fixed-end moment at joint i from the span above it.
        For i = 1 To iSPbOTTOM
            Msp(i) = FX_M2N(MyN, ZZL, ZZR, ARM, Sp_i(i - 1), Sp_i(i), MyW)
            dv = FX_M2(MyN, ZZL, ZZR, ARM, Sp_i(i - 1), Sp_i(i), MyW)
            Msp(i) = dv
        Next
        i = i

        For i = 0 To iSPbOTTOM
            ' First balancing step. With Msp = 10, Vsp = -4, Sph = 0.6 and Spl = 0.4, the
            ' unbalance is 6, and the sides become 6.4 and -6.4, which sum to zero.
            WLF = (Msp(i) + Vsp(i))
            shsp(i) = -Sph(i) * WLF
            slsp(i) = -Spl(i) * WLF
            Msp(i) = Msp(i) + shsp(i) '# Temporary in-stage moment for upper span 
            Vsp(i) = Vsp(i) + slsp(i)
        Next

        If Not VirtualBaseBelowExcavationFound Then
            ' Each pass carries half of every balancing moment to the far end of its span, then
            ' balances those carried moments again. The count is fixed at 150 passes here and 50
            ' in the virtual case, with no convergence test.
            For j = 1 To 150
                For i = 0 To k - It
                    DisE1(i + 1) = slsp(i) / 2
                    shE1(i) = shsp(i + 1) / 2
                    Msp(i + 1) = Msp(i + 1) + DisE1(i + 1)
                    Vsp(i) = Vsp(i) + shE1(i)
                Next
                '####################
                For i = 0 To iSPbOTTOM
                    WLF = DisE1(i) + shE1(i)
                    shsp(i) = -Sph(i) * WLF
                    slsp(i) = -Spl(i) * WLF
                    Msp(i) = Msp(i) + shsp(i) '# Temporary in-stage moment for upper span 
                    Vsp(i) = Vsp(i) + slsp(i)
                Next
            Next
        End If

        If VirtualBaseBelowExcavationFound = True Then
            For j = 1 To 50
                For i = 0 To k - 1
                    ' For a virtual base the loops stop at joint k, because no span exists below
                    ' the last support.
                    DisE1(i + 1) = slsp(i) / 2
                    shE1(i) = shsp(i + 1) / 2
                    Msp(i + 1) = Msp(i + 1) + DisE1(i + 1)
                    Vsp(i) = Vsp(i) + shE1(i)
                Next
                '####################
                For i = 0 To k
                    WLF = DisE1(i) + shE1(i)
                    shsp(i) = -Sph(i) * WLF
                    slsp(i) = -Spl(i) * WLF
                    Msp(i) = Msp(i) + shsp(i) '# Temporary in-stage moment for upper span 
                    Vsp(i) = Vsp(i) + slsp(i)
                Next
            Next
        End If
        Try
            ' DxT(0) sums all load above the top support: trapezoidal pressure resultants times
            ' element length, plus line loads. If the top support is at node 0, the loop runs zero
            ' times.
            JJmin = Sp_i(0) - 1
            For jj = 0 To JJmin
                DxT(0) += (ZZR(jj) + ZZL(jj + 1)) * inclinedSpanAxialWallLength * (MyW.EL(jj) - MyW.EL(jj + 1)) / 2 + ARM(jj)
            Next
            ' With a single support on a fixed base, the line load sitting at that support node is
            ' also added, since no span loop will include it.
            If iSPbOTTOM = 0 And Not VirtualBaseBelowExcavationFound Then DxT(0) += ARM(Sp_i(0))
        Catch exN As Exception
            DxT(0) = 0
        End Try

        If VirtualBaseBelowExcavationFound Then
            Try
                For jj = Sp_i(k) To MyW.Nd - 1
                    ' The whole overhang load below the last support is added to that support's
                    ' reaction.
                    Dxsph(k) += (ZZR(jj) + ZZL(jj + 1)) * inclinedSpanAxialWallLength * (MyW.EL(jj) - MyW.EL(jj + 1)) / 2 + ARM(jj)
                Next
            Catch ex2 As Exception
            End Try
        End If

        For jj = 1 To iSPbOTTOM
            WLF = 0
            SubMmem = 0
            For ii = Sp_i(jj - 1) To Sp_i(jj) - 1
                ' SubMmem is the total load on the span. After the loop it holds the value for the
                ' lowest span, which the toe checks receive.
                SubMmem += (ZZR(ii) + ZZL(ii + 1)) * inclinedSpanAxialWallLength * (MyW.EL(ii) - MyW.EL(ii + 1)) / 2 + ARM(ii)
            Next
            WLF = Mtop_about_i(Sp_i(jj), Sp_i(jj - 1), MyW, ARM, ZZL, ZZR, 0, DR_Side, Winst)

            ' Simple-span statics split the span load using its moment about the lower support.
            ' For a load of 20, a moment of 48 and a span of 4, the upper support gets 12 and the
            ' lower support gets 8.
            Dxsph(jj - 1) = WLF / DX(jj - 1)
            DxT(jj) = SubMmem - Dxsph(jj - 1)
        Next

        If Not VirtualBaseBelowExcavationFound Then
            Try
                For j = 0 To k
                    ' The two balanced end moments of span j form a couple that shifts WLF/DX from
                    ' the upper support to the lower one. The catch covers the case where span k
                    ' does not exist.
                    WLF = Vsp(j) + Msp(j + 1)
                    Dxspl(j) = -WLF / DX(j)
                    Dxsph2(j + 1) = WLF / DX(j)
                Next
            Catch ex As Exception
                For j = 0 To k - 1
                    WLF = Vsp(j) + Msp(j + 1)
                    Dxspl(j) = -WLF / DX(j)
                    Dxsph2(j + 1) = WLF / DX(j)
                Next
            End Try
        Else
            For j = 0 To k - 1
                WLF = Vsp(j) + Msp(j + 1)
                Dxspl(j) = -WLF / DX(j)
                Dxsph2(j + 1) = WLF / DX(j)
            Next
        End If

        For i = 0 To iSPbOTTOM
            ' Each joint reaction sums the load from above, its share of the span below, and the
            ' end-moment couples on both sides.
            Rsp(i) = DxT(i) + Dxsph(i) + Dxspl(i) + Dxsph2(i)
        Next
        For i = 0 To iSPbOTTOM
            ' Reactions become opposite-signed point loads at their nodes, so Place_Shear can step
            ' the shear diagram at each support.
            Rd(Sp_i(i)) = -Rsp(i)
        Next
        ' Rsp is an array, so RedistributeSharedReactions can change its contents before they are
        ' placed on the supports.
        RedistributeSharedReactions(Sp_ik, MySP, Rsp)
        For i = 0 To k
            Place_SupportReaction(MyN, MySP(Sp_ik(i)), MyW.S, Rsp(i), DR_Side, Windex, OptRecordXML, MyXML, FSeffectActions, Winst, DS.ProjectInfo)
        Next

        ' SHEAR,MOMENT and Deflection DISTRIBUTION
        Place_Shear(MyN, MyW, VSheara, VShearb, ZZL, ZZR, ARM, Rd, Winst)
        For i = 0 To iSPbOTTOM
            dv = Msp(i)
            WLE = Vsp(i)
        Next
        Place_Moment(MyN, MyW, Moment, VSheara, VShearb, ZZL, ZZR, ARM, Winst)
        ' Gets the balanced top-joint and bottom-joint moments so the integrated moment diagram
        ' can be matched at the beam's ends.
        Recorrect_Fixed_FEM_M(Moment, MyW, Sp_i(0), Sp_i(iSPbOTTOM), Vsp(0), Msp(iSPbOTTOM))
        ' Wall stiffness is set from the current moment, before slopes and deflections are
        ' integrated.
        Call SetUpWallEI(MyW, MyN, Moment, MyU, DS, DS.GetWallSection(Windex, P3), DS.UseRT_Wall(Windex), Windex, P3)
        WLE = Moment(EL_i_AtSp)
        If EL_i_AtSp < MyW.Nd Then WLE = Moment(EL_i_AtSp + 1)
        ' On a fixed base, loads and forces below the fixity node are cleared, so the deflection
        ' integration treats that part as unloaded.
        If VirtualBaseBelowExcavationFound = False Then
            If EL_i_AtSp + 1 < MyW.Nd Then
                ZZR(EL_i_AtSp) = 0 : VShearb(EL_i_AtSp) = 0
                For i = EL_i_AtSp + 1 To MyW.Nd
                    ZZL(i) = 0 : ZZR(i) = 0
                    VSheara(i) = 0 : VShearb(i) = 0
                    ARM(i) = 0 : Moment(i) = 0
                Next
            End If
            Place_CantSlope(MyN, MyW, DYcantWall, Moment, VSheara, VShearb, ZZL, ZZR, ARM, DS.ProjectInfo, Winst)
            Place_CantDeflections(MyN, MyW, DXcantWall, DTcantWall, DYcantWall, Moment, VSheara, VShearb, ZZL, ZZR, ARM, DS.ProjectInfo, Winst)
            ' Deflections are realigned between node pairs: fixity to top support, fixity to last
            ' support, then each consecutive pair working upward.
            Reallign_DX(MyN, MyW, EL_i_AtSp, Sp_i(0), DXcantWall, 0, 0, False, True, False)
            Reallign_DX(MyN, MyW, EL_i_AtSp, Sp_i(k), DXcantWall, 0, 0, False, True, False)
            For i = k To 1 Step -1
                Reallign_DX(MyN, MyW, Sp_i(i), Sp_i(i - 1), DXcantWall, 0, 0, False, True, False)
            Next
        Else
            Place_CantSlope(MyN, MyW, DYcantWall, Moment, VSheara, VShearb, ZZL, ZZR, ARM, DS.ProjectInfo, Winst)
            Place_CantDeflections(MyN, MyW, DXcantWall, DTcantWall, DYcantWall, Moment, VSheara, VShearb, ZZL, ZZR, ARM, DS.ProjectInfo, Winst)
            ' In the virtual case the first realignment spans from the bottom joint to the support
            ' above, with its last flag set.
            If k > 0 Then Reallign_DX(MyN, MyW, Sp_i(iSPbOTTOM), Sp_i(k - 1), DXcantWall, 0, 0, False, True, True)
            If k - 1 >= 1 Then
                For i = k - 1 To 1 Step -1
                    Try
                        Reallign_DX(MyN, MyW, Sp_i(i), Sp_i(i - 1), DXcantWall, 0, 0, False, True, False)
                    Catch ex As Exception
                        MsgBox(ex.ToString)
                    End Try
                Next
            End If
        End If

        If MyST.UseBaseResistanceInToeFS Then
            With New ToeBaseResistanceCalculator
                ' ToeFbase remains 0 unless base resistance is enabled. It is passed into both
                ' passive toe checks.
                ToeFbase = .BaseResistance(MyN, MyST, MyW, DS, MyB, Windex, MySoils, TempUserCode, MyXML, True, Winst, P3)
            End With
        End If

        Try
            If MyST.Use_FS_ROT Then
                ' The rotational toe check works from the lowest support and the excavation node.
                MyST.ToeFSrot = FS_Toe_MULTI(MyN, MyW, MyST, DR_Side, Sp_i(k), ARM, MyW.EL(MyW.iExc(MyN)), SubMmem, TempUserCode.S(SoilCase1).F_WaterDR, TempUserCode.S(SoilCase1).F_WaterRES, UNDRAIN, MyST.ToeFSrot_Mdr, MyST.ToeFSrot_Mres, 0, EchoString, MySpaceS, OptRecordXML, MyXML, Undr3, Winst, DS.ProjectInfo)
            End If

            If Not VirtualBaseBelowExcavationFound Then
                ' On a fixed base, the passive check uses the bottom fixity reaction and is
                ' skipped when that reaction is zero. WLF, passed in, later supplies ReqToe.
                If MyST.Use_FS_PAS = True And Rsp(iSPbOTTOM) <> 0 Then
                    MyST.ToeFSpas = FS_Toe_MULTI_PAS(MyN, MyW, MyST, DR_Side, Sp_i(k), ARM, MyW.EL(MyW.iExc(MyN)), Rsp(iSPbOTTOM), Sp_i(iSPbOTTOM), WLF, TempUserCode.S(SoilCase1).F_WaterDR, TempUserCode.S(SoilCase1).F_WaterRES, UNDRAIN, MyST.ToeFSpas_Fdr, MyST.ToeFSpas_Fres, EchoString, MySpaceS, OptRecordXML, MyXML, Undr3, ToeFbase, Winst, DS.ProjectInfo)
                    If MyST.ToeFSpas < 0 Then WLF = WLF
                End If
            Else
                If MyST.Use_FS_PAS Then
                    ' The check point is the node index midway between the last support and the
                    ' excavation. For 10 and 15, 25 / 2 = 12.5 is stored in an Integer as 12
                    ' because of banker's rounding.
                    ii = Int(Sp_i(k) + MyW.iExc(MyN)) / 2
                    MyST.ToeFSpas = FS_Toe_MULTI_PAS_TOTAL(MyN, MyW, MyST, DR_Side, Sp_i(k), ARM, MyW.EL(MyW.iExc(MyN)), ii, WLF, TempUserCode.S(SoilCase1).F_WaterDR, TempUserCode.S(SoilCase1).F_WaterRES, UNDRAIN, MyST.ToeFSpas_Fdr, MyST.ToeFSpas_Fres, EchoString, MySpaceS, OptRecordXML, MyXML, Undr3, ToeFbase, Winst, DS.ProjectInfo)
                    If MyST.ToeFSpas < 0 Then WLF = WLF
                End If
            End If
            If MyST.Use_FS_PAS And MyST.Use_FS_ROT Then
                ' When both checks run, the governing factor is the smaller one, and the required
                ' toe is the larger of the two values left in WLF and SubMmem.
                MyST.ToeFS = Math.Min(MyST.ToeFSpas, MyST.ToeFSrot)
                MyST.ReqToe = Math.Max(WLF, SubMmem)
            End If

            If MyST.Use_FS_PAS And Not MyST.Use_FS_ROT Then
                MyST.ToeFS = MyST.ToeFSpas
                MyST.ReqToe = WLF
            End If
            If Not MyST.Use_FS_PAS And MyST.Use_FS_ROT Then
                MyST.ToeFS = MyST.ToeFSrot
                MyST.ReqToe = SubMmem
            End If

            ' A factor below 1 marks the stage as failed. If neither check ran, ToeFS stays at
            ' 1000 and the stage passes.
            If MyST.ToeFS < 1 Then MyST.HasFailed = True Else MyST.HasFailed = False

        Catch ex As Exception
            ' Any exception in the toe checks is treated as failure, with ToeFS set to exactly 1.
            MyST.ToeFS = 1 : MyST.HasFailed = True
        End Try

        If Not VirtualBaseBelowExcavationFound Then
            ' On a fixed base, moment and shear from the fixity node to the wall tip are passed to
            ' Set_Value with 0.
            Set_Value(0, Sp_i(iSPbOTTOM), MyW.Nd, Moment)
            Set_Value(0, Sp_i(iSPbOTTOM), MyW.Nd, VShearb)
            Try
                Set_Value(0, Sp_i(iSPbOTTOM) + 1, MyW.Nd, VSheara)
            Catch ex As Exception
            End Try

        End If

        ' The arrays are copied into column MyN, so each stage keeps its own results.
        For i = 0 To MyW.Nd
            MyW.VI(i, MyN) = VSheara(i)
            MyW.VJ(i, MyN) = VShearb(i)
            MyW.M(i, MyN) = Moment(i)
            MyW.dx(i, MyN) = DXcantWall(i)
        Next

        'Calculate reactions on supports 
        JJmax = SpXi.GetUpperBound(0)

        ' iSp counts every active support in MySP, including near-vertical ones and those on other
        ' walls. If it exceeds the merged node count, the shared reactions are split below.
        Dim iSp As Integer = -1

        For ii = 0 To MySP.Count - 1
            If MySP(ii).IsActive(MyN) Then
                iSp = iSp + 1
            End If
        Next

        If iSp > JJmax Then
            For i = 0 To JJmax
                EL_AL_SUP = MyW.EL(SpXi(i))
                Dim iR As Integer = Array.IndexOf(Sp_i, SpXi(i))
                ' A merged node cut off below the fixity level has no reaction and is skipped.
                If iR < 0 Then Continue For

                For j = 0 To Sp_Count(i)
                    ' A shared reaction is split equally. For 90 over three supports, each support
                    ' gets 30. Unshared nodes have Sp_Count = -1, so this loop does not run for
                    ' them.
                    WLF = Rsp(iR) / (Sp_Count(i) + 1)

                    Place_SupportReaction(MyN, MySP(CInt(IIsp(i, j))), MyW.S, WLF, DR_Side, Windex, OptRecordXML, MyXML, FSeffectActions, Winst, DS.ProjectInfo)
                Next
            Next
        End If

    End Sub


End Module
