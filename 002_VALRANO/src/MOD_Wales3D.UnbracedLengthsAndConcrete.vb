Partial Module MOD_Wales3D

    Partial Public Class WaleSegment

        ''' <summary>
        ''' Unbraced lengths at every point of the waler (MyWaler.l) for stage MyN. The waler is
        ''' braced at its two ends and at the struts and anchors (active in stage MyN) that sit on
        ''' it; a point lies in the bay between brace IUB(i) (= IUX(i) = IUY(i)) and IUW(i). LUX is
        ''' the bay length in the plane of the loads, LUB the length between braces for lateral
        ''' buckling, LUY the vertical one (VerticalSpacingUser with VerticalSpacingOption 1, else
        ''' LUB). ACTindx is the number of bays less one.
        ''' </summary>
        Public Sub GenerateUnbracedLengthsAndIndexes(ByRef LUY() As Double, ByRef IUB() As Integer, ByRef IUW() As Integer, ByRef IUY() As Integer, ByRef IUX() As Integer,
                                                     ByRef ACTindx As Integer, ByRef MyN As Integer, ByRef MyIndex As Integer,
                                                     ByRef LUB() As Double, ByRef LUX() As Double, ByRef P3 As Project3D_Deep)
            ACTindx = -1
            If MyWaler.l Is Nothing OrElse MyWaler.l.Length = 0 Then
                LUY = New Double() {} : LUB = New Double() {} : LUX = New Double() {}
                IUB = New Integer() {} : IUW = New Integer() {} : IUY = New Integer() {} : IUX = New Integer() {}
                Exit Sub
            End If
            Dim n As Integer = MyWaler.l.GetUpperBound(0)
            Dim L0 As Double = MyWaler.l(0), L1 As Double = MyWaler.l(n)

            Dim lP() As Double = Nothing, T() As Integer = Nothing, E() As Integer = Nothing, I() As Integer = Nothing
            PositionStrutArrays(P3.Struts3D, MyN, lP, T, E, MyIndex, I, P3.NODES, P3.NODES_VAR, P3.WallPerimeters)
            PositionAnchorArrays(P3.Anchors3D, MyN, lP, T, E, MyIndex, I, L1, P3.NODES, P3.NODES_VAR, P3.WallPerimeters)

            Dim Braces As New List(Of Double) From {L0, L1}
            If lP IsNot Nothing Then
                For Each x As Double In lP
                    If x > L0 AndAlso x < L1 Then Braces.Add(x)
                Next
            End If
            Braces.Sort()
            ' Braces closer than a millionth of the waler length are one brace.
            Dim Tol As Double = 0.000001 * Math.Max(1.0#, Math.Abs(L1 - L0))
            For k As Integer = Braces.Count - 1 To 1 Step -1
                If Braces(k) - Braces(k - 1) <= Tol AndAlso Braces.Count > 2 Then Braces.RemoveAt(If(k = Braces.Count - 1, k - 1, k))
            Next
            ACTindx = Braces.Count - 2

            ReDim LUY(n), IUB(n), IUW(n), IUY(n), IUX(n), LUB(n), LUX(n)
            Dim Bay As Integer = 0
            For ii As Integer = 0 To n
                Dim x As Double = MyWaler.l(ii)
                Do While Bay < Braces.Count - 2 AndAlso x > Braces(Bay + 1)
                    Bay += 1
                Loop
                IUB(ii) = Bay : IUX(ii) = Bay : IUY(ii) = Bay : IUW(ii) = Bay + 1
                LUX(ii) = Braces(Bay + 1) - Braces(Bay)
                LUB(ii) = LUX(ii)
                LUY(ii) = If(VerticalSpacingOption = 1, VerticalSpacingUser, LUB(ii))
            Next
        End Sub

        ''' <summary>
        ''' The maxima of stage MyN over the points of the waler: StressCheckMax (largest of the
        ''' combined check), StressCheckMaxM with its point iSTRmaxM (moment check) and
        ''' StressCheckMaxV with iSTRmaxV (shear check).
        ''' </summary>
        Public Sub SetMaximumStressChecks(ByVal MyN As Integer)
            If MyWaler.RES Is Nothing OrElse MyN < 0 OrElse MyN > MyWaler.RES.GetUpperBound(0) Then Exit Sub
            With MyWaler.RES(MyN)
                .StressCheckMax = 0 : .StressCheckMaxM = 0 : .StressCheckMaxV = 0
                .iSTRmaxM = 0 : .iSTRmaxV = 0
                If .StressCheck IsNot Nothing Then
                    For i As Integer = 0 To .StressCheck.GetUpperBound(0)
                        .StressCheckMax = Math.Max(.StressCheckMax, .StressCheck(i))
                    Next
                End If
                If .StressCheckM IsNot Nothing Then
                    For i As Integer = 0 To .StressCheckM.GetUpperBound(0)
                        If .StressCheckM(i) > .StressCheckMaxM Then .StressCheckMaxM = .StressCheckM(i) : .iSTRmaxM = i
                    Next
                End If
                If .StressCheckV IsNot Nothing Then
                    For i As Integer = 0 To .StressCheckV.GetUpperBound(0)
                        If .StressCheckV(i) > .StressCheckMaxV Then .StressCheckMaxV = .StressCheckV(i) : .iSTRmaxV = i
                    Next
                End If
                .StressCheckMax = Math.Max(.StressCheckMax, Math.Max(.StressCheckMaxM, .StressCheckMaxV))
            End With
        End Sub

        ''' <summary>
        ''' The running maxima of one stage's results (magnitudes, with the point where each
        ''' occurs): moment Mmax / ImaxM, shear Vmax / ImaxV, vertical deformation DYmax / ImaxDY,
        ''' reaction Pmax, deformation Wmax and line load QLmax.
        ''' </summary>
        Public Sub SetMaxMomentShearStage(ByRef R As WalerBeamStageResults)
            R.Mmax = MaxOfPair(R.MI, R.MJ, R.ImaxM)
            R.Vmax = MaxOfPair(R.VI, R.VJ, R.ImaxV)
            R.DYmax = MaxOfPair(R.DYI, R.DYJ, R.ImaxDY)
            Dim dummy As Integer
            R.Pmax = MaxOfPair(R.PI, R.PJ, dummy)
            R.Wmax = MaxOfPair(R.wi, R.wj, dummy)
            R.QLmax = MaxOfPair(R.QL, Nothing, dummy)
        End Sub

        Private Shared Function MaxOfPair(ByVal A() As Double, ByVal B() As Double, ByRef iMax As Integer) As Double
            Dim M As Double = 0
            iMax = 0
            If A IsNot Nothing Then
                For i As Integer = 0 To A.GetUpperBound(0)
                    If Math.Abs(A(i)) > M Then M = Math.Abs(A(i)) : iMax = i
                Next
            End If
            If B IsNot Nothing Then
                For i As Integer = 0 To B.GetUpperBound(0)
                    If Math.Abs(B(i)) > M Then M = Math.Abs(B(i)) : iMax = i
                Next
            End If
            Return M
        End Function

        ''' <summary>
        ''' Reinforced concrete waler check for stage MyN at every point of the waler: the design
        ''' flexural strength of the rectangular section WLS.SL in pure bending (bottom bars in
        ''' tension for positive moments, top bars for negative ones, phi = CC.Fb) and its design
        ''' shear strength (phi = CC.Fv, stirrups of the section), both divided by Fs as for the
        ''' steel walers, against the larger end moment and shear of each point.
        ''' </summary>
        Public Sub PerformCapacityCheckConcrete(ByRef MyN As Integer, ByRef WLS As WaleSection, ByRef Conc() As StructuralMaterial, ByRef Reb() As StructuralMaterial,
                                                ByRef DS As DesignSection, ByRef CC As ConcreteCode, ByRef Fs As Double)
            If MyWaler.x Is Nothing OrElse WLS.SL Is Nothing Then Exit Sub
            If Fs <= 0 Then Fs = 1
            Dim MyI As ProjectInformation = DS.ProjectInfo
            Dim MyU As Integer = MyI.UnitSystem
            Dim S As New MOD_ConcreteSections.ConcreteSection(0)
            WLS.SL.Copy(S)
            S.ConcMatIndex = WLS.ConcMatIndex
            S.RebarMatIndex = WLS.RebarMatIndex
            S.SetFcFy(Conc, Reb)

            ' Shear strength of the section in US units (in, ksi, kip), then in the project's force unit.
            Dim SUS As New MOD_ConcreteSections.ConcreteSection(0)
            S.Copy(SUS)
            Dim K As UnitConversion = UnitConvert(0)
            If MyU >= 2 Then
                SUS.ModifyUnits(DetermineUnitConvertor(UnitConvert(MyU - 1), UnitConvert(0)), False)
                K = DetermineUnitConvertor(UnitConvert(0), UnitConvert(MyU - 1))
            End If
            Dim Ash As Double = Math.Max(SUS.N_stirrup_legs, 2) * SUS.Rv.Ast
            Dim Vcap As Double = CC.Fv * Vconc_Cap_Rect(SUS, Ash, If(SUS.Sv > 0, SUS.Sv, SUS.Sh), 0, 0, 0, False, False) * K.F

            Dim McapPos As Double = Mu_RectConc(S, 0, True, MyU, CC.Fb)
            Dim McapNeg As Double = Mu_RectConc(S, 0, False, MyU, CC.Fb)

            With MyWaler.RES(MyN)
                For i As Integer = 0 To MyWaler.x.GetUpperBound(0)
                    .FS(i) = Fs
                    .MyXML(i).Add_SimpleText("Examine concrete waler structural checks for waler: " & Name)
                    .MyXML(i).Add_SimpleText("Examine waler capacity at i= " & i & " stage " & MyN)
                    .McapL(i) = McapPos / Fs
                    .McapR(i) = McapNeg / Fs
                    .VcapL(i) = Vcap / Fs
                    .VcapR(i) = Vcap / Fs
                    Dim M As Double = If(Math.Abs(.MI(i)) >= Math.Abs(.MJ(i)), .MI(i), .MJ(i))
                    Dim Mcap As Double = If(M >= 0, .McapL(i), .McapR(i))
                    .StressCheckM(i) = If(Mcap > 0, Math.Abs(M) / Mcap, 100)
                    Dim V As Double = Math.Max(Math.Abs(.VI(i)), Math.Abs(.VJ(i)))
                    .StressCheckV(i) = If(.VcapL(i) > 0, V / .VcapL(i), 100)
                    .StressCheck(i) = .StressCheckM(i)
                    .MyXML(i).Add_SimpleEqual("Moment capacity", "", Math.Round(Mcap, MyI.RoundM), MyI.UnitM)
                    .MyXML(i).Add_SimpleEqual("Shear capacity", "", Math.Round(.VcapL(i), MyI.RoundF), MyI.UnitF)
                Next
            End With
        End Sub

    End Class

End Module
