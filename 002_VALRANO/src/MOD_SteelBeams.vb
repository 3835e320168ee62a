''' <summary>
''' Steel member sections (wide flange, pipe, tube, channel, angle), their section tables, text
''' form, and the strut check and section optimisation that use the steel codes.
''' Dimensions in UnitD, area UnitA, section moduli UnitSxx, inertia UnitI, strengths UnitFy.
''' </summary>
Module MOD_SteelBeams

    ''' <summary>
    ''' One steel section. Type: 0 wide flange (I), 1 pipe, 2 rectangular tube, 3 channel, 4 angle,
    ''' 5 tee, 6 double W (BeamType).
    ''' D depth (or outside diameter), bf flange width, tf flange, tw web, tP pipe or plate wall
    ''' thickness, T clear web depth, k distance to the web toe of the fillet, W weight per length
    ''' (UnitWDL). Rotation: 0 strong axis vertical, 90 turned.
    ''' </summary>
    Public Structure SteelBeam
        Public Name As String
        Public DES As String
        Public Section As String
        Public Type As Integer
        Public IsFlat As Boolean
        Public IsComposite As Boolean
        Public IsCustom As Boolean
        Public Rotation As Double
        Public D As Double
        Public bf As Double
        Public tf As Double
        Public tw As Double
        Public tP As Double
        Public T As Double
        Public k As Double
        Public A As Double
        Public W As Double
        Public Ixx As Double
        Public Iyy As Double
        Public Sxx As Double
        Public Syy As Double
        Public Zxx As Double
        Public Zyy As Double
        Public J As Double
        Public Cw As Double
        Public rX As Double
        Public rY As Double
        Public rT As Double
        Public E As Double
        Public Fy As Double
    End Structure

    ''' <summary>
    ''' SteelBeam.Type codes by name: 0 wide flange (AISC W shape, also a steel wale beam), 1 round
    ''' pipe, 2 rectangular tube, 3 channel, 4 angle, 5 tee, 6 double W section.
    ''' </summary>
    Public Enum BeamType
        WSection = 0
        AISC = 0
        Beam = 0
        CircularPipe = 1
        RectangularTube = 2
        UChannel = 3
        Angle = 4
        Tee = 5
        DWSection = 6
    End Enum

    Public Const SteelType_WideFlange As Integer = 0
    Public Const SteelType_Pipe As Integer = 1
    Public Const SteelType_Tube As Integer = 2
    Public Const SteelType_Channel As Integer = 3
    Public Const SteelType_Angle As Integer = 4

    ''' <summary>Order of the fields of a section in its text form and in the section tables.</summary>
    Private ReadOnly TextFields() As String = {"DES", "Type", "D", "bf", "tf", "tw", "tP", "T", "k", "A", "W", "Ixx", "Iyy", "Sxx", "Syy", "Zxx", "Zyy", "J", "Cw", "rX", "rY", "rT", "E", "Fy", "IsFlat", "IsComposite", "IsCustom", "Rotation"}

    ''' <summary>Converts the section with U (dimensions, area, moduli, inertias, weight, strengths).</summary>
    Public Sub ModifyUnits_SteelBeam(ByRef BM As SteelBeam, ByRef U As UnitConversion, ByVal DoRound As Boolean)
        With BM
            .D *= U.Dx : .bf *= U.Dx : .tf *= U.Dx : .tw *= U.Dx : .tP *= U.Dx : .T *= U.Dx : .k *= U.Dx
            .rX *= U.Dx : .rY *= U.Dx : .rT *= U.Dx
            .A *= U.A : .W *= U.W
            .Sxx *= U.Sx : .Syy *= U.Sx : .Zxx *= U.Sx : .Zyy *= U.Sx
            .Ixx *= U.I : .Iyy *= U.I : .J *= U.I
            ' warping constant: inertia times a dimension squared
            .Cw *= U.I * U.Dx * U.Dx
            .E *= U.E : .Fy *= U.FC
            If DoRound Then
                .D = Math.Round(.D, U.rDx + 1) : .bf = Math.Round(.bf, U.rDx + 1) : .tf = Math.Round(.tf, U.rDx + 2)
                .tw = Math.Round(.tw, U.rDx + 2) : .tP = Math.Round(.tP, U.rDx + 2) : .T = Math.Round(.T, U.rDx + 1) : .k = Math.Round(.k, U.rDx + 2)
                .rX = Math.Round(.rX, U.rDx + 2) : .rY = Math.Round(.rY, U.rDx + 2) : .rT = Math.Round(.rT, U.rDx + 2)
                .A = Math.Round(.A, U.rA + 1) : .W = Math.Round(.W, U.rW)
                .Sxx = Math.Round(.Sxx, U.rSx + 1) : .Syy = Math.Round(.Syy, U.rSx + 1) : .Zxx = Math.Round(.Zxx, U.rSx + 1) : .Zyy = Math.Round(.Zyy, U.rSx + 1)
                .E = Math.Round(.E, U.rE) : .Fy = Math.Round(.Fy, U.rFC)
            End If
        End With
    End Sub

    ''' <summary>Appends the section to e: the fields split by DIVS, the line ended by vbNewLine.</summary>
    Public Sub SteelBeamToString(ByRef e As String, ByRef BM As SteelBeam, ByVal DIVS As String, ByVal MyVer As Double)
        Dim B As Object = BM
        Dim Parts As New List(Of String)
        For Each Nm As String In TextFields
            Dim V As Object = GetType(SteelBeam).GetField(Nm).GetValue(B)
            Dim T As String = If(TypeOf V Is Double, CDbl(V).ToString("R", Globalization.CultureInfo.InvariantCulture), CStr(V))
            If Nm = "DES" AndAlso (T Is Nothing OrElse T = "") Then T = " "
            Parts.Add(T)
        Next
        e = e & String.Join(DIVS, Parts) & DIVS & vbNewLine
    End Sub

    ''' <summary>Reads a section written by SteelBeamToString from e at position n; returns the position after its line.</summary>
    Public Function StringToSteelBeam(ByRef e As String, ByVal n As Integer, ByRef BM As SteelBeam, ByVal DIVS As String, ByVal MyVer As Double) As Integer
        If e Is Nothing OrElse n < 0 OrElse n >= e.Length Then Return n
        Dim k As Integer = e.IndexOf(vbLf, n, StringComparison.Ordinal)
        Dim Line As String = If(k < 0, e.Substring(n), e.Substring(n, k - n)).TrimEnd(ChrW(13))
        Dim Box As Object = BM
        SetFieldsFromTexts(Box, Line.Split({DIVS}, StringSplitOptions.None))
        BM = CType(Box, SteelBeam)
        BM.Name = BM.DES
        If BM.Section Is Nothing OrElse BM.Section = "" Then BM.Section = BM.DES
        Return If(k < 0, e.Length, k + 1)
    End Function

    ''' <summary>True when both sections have the same designation, type, geometry and material.</summary>
    Public Function SteelBeamMatches(ByRef B1 As SteelBeam, ByRef B2 As SteelBeam) As Boolean
        Dim A As Object = B1, B As Object = B2
        For Each Nm As String In TextFields
            Dim F As Reflection.FieldInfo = GetType(SteelBeam).GetField(Nm)
            If Not Object.Equals(F.GetValue(A), F.GetValue(B)) Then Return False
        Next
        Return True
    End Function

    ''' <summary>Warping constant of a doubly symmetric I section: Iyy·h0²/4, h0 = D - tf.</summary>
    Public Function Steel_Ibeam_Cw(ByRef BM As SteelBeam) As Double
        Dim h0 As Double = BM.D - BM.tf
        Return BM.Iyy * h0 * h0 / 4.0#
    End Function

    ''' <summary>Fills CBX with the designations of the steel section table of the size standard.</summary>
    Public Sub UpdateBeamListFromDataBase(ByRef CBX As Object, ByVal SizeStandard As Integer, ByVal ReadMetric As Boolean, ByVal OnlyPipes As Boolean, ByVal OnlyChannels As Boolean, ByVal ReadCanadian As Boolean)
        Try
            CBX.Items.Clear()
            For Each R As String() In ReadSectionTable(SectionTableFile(ReadMetric, ReadCanadian))
                Dim T As Integer = CInt(Val(R(1)))
                If OnlyPipes AndAlso T <> SteelType_Pipe Then Continue For
                If OnlyChannels AndAlso T <> SteelType_Channel Then Continue For
                CBX.Items.Add(R(0))
            Next
            If CBX.Items.Count > 0 Then CBX.SelectedIndex = 0
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>Finds section MyDes in the steel section table and passes it to BM (E and Fy stay); False when absent.</summary>
    Public Function GetSteelBeamFromDataBaseNew(ByVal MyDes As String, ByRef BM As SteelBeam, ByVal ReadMetric As Boolean, ByVal MyU As Integer, ByVal KeepMaterial As Boolean) As Boolean
        Return FindInSectionTable(SectionTableFile(ReadMetric, ReadCanadianSteelMemberDatabase), MyDes, BM, KeepMaterial, If(ReadMetric, eUNIT_SYSTEM.SI, eUNIT_SYSTEM.US), MyU)
    End Function

    ''' <summary>Finds tube section MyDes in the HSS table of the unit system and passes it to BM; False when absent.</summary>
    Public Function HSS_Beam_FromDataBase(ByVal MyDes As String, ByRef BM As SteelBeam, ByVal SizeStandard As Integer, ByVal MyU As Integer) As Boolean
        Dim TableU As Integer = If(MyU = eUNIT_SYSTEM.US, eUNIT_SYSTEM.US, eUNIT_SYSTEM.SI)
        Return FindInSectionTable(ParentDirectory & If(TableU = eUNIT_SYSTEM.US, "TXTdata\HSSsections.txt", "TXTdata\HSSsectionsMetric.txt"), MyDes, BM, True, TableU, MyU)
    End Function

    ''' <summary>
    ''' Sorts the candidates by Values (ascending) and carries Indices and Descriptions along;
    ''' Sorted gets the descriptions with their value in front.
    ''' </summary>
    Public Sub SortListRedesignList(ByRef Values() As Double, ByRef Indices() As Integer, ByRef Descriptions() As String, ByVal ModCase As Integer, ByRef MyI As ProjectInformation, ByRef Sorted() As String, ByVal OptAddValue As Boolean)
        If Values Is Nothing Then Sorted = Nothing : Exit Sub
        Dim n As Integer = Values.GetUpperBound(0)
        Dim V0() As Double = Values
        Dim Order As Integer() = Enumerable.Range(0, n + 1).OrderBy(Function(i) V0(i)).ToArray
        Dim V(n) As Double, Ix(n) As Integer, Ds(n) As String
        For i As Integer = 0 To n
            V(i) = Values(Order(i))
            If Indices IsNot Nothing AndAlso Order(i) <= Indices.GetUpperBound(0) Then Ix(i) = Indices(Order(i))
            If Descriptions IsNot Nothing AndAlso Order(i) <= Descriptions.GetUpperBound(0) Then Ds(i) = Descriptions(Order(i))
        Next
        Values = V : Indices = Ix : Descriptions = Ds
        ReDim Sorted(n)
        For i As Integer = 0 To n
            Sorted(i) = If(OptAddValue, Math.Round(V(i), 4) & ": ", "") & Ds(i)
        Next
    End Sub

    ''' <summary>The steel section of a strut section (its beam, with the strut material).</summary>
    Public Sub Pass_Beam_To_Strut(ByRef BM As SteelBeam, ByRef ST As MOD_Struts.Strut)
        ST.BM = BM
        ST.Name = BM.DES
    End Sub

    ''' <summary>
    ''' Checks a steel strut (or pile) section under the axial load B.P and moments B.Mx, B.Myy
    ''' with the steel code C; the capacities and the interaction ratio are left in SS.
    ''' </summary>
    Public Sub Check_Steel_Strut(ByVal MyN As Integer, ByRef SS As Beam_Check, ByRef B As BeamLoad, ByRef SP As Support, ByRef ST As MOD_Struts.Strut, ByRef C As Steel_Code,
                                 ByVal OptSkipWeight As Boolean, ByVal OptDesign As Boolean, ByRef LL As String, ByVal MyU As Integer, ByVal iSP As Integer, ByRef MyI As ProjectInformation,
                                 ByVal IsService As Boolean, ByRef DS As DesignSection, ByRef XML As MyXML_Result, ByVal OptQuiet As Boolean, ByVal Fs As Double)
        Dim BM As SteelBeam
        Pass_Strut_To_Beam(ST, BM)
        Dim L As BeamLoad = B
        If Fs <= 0 Then Fs = 1.0#
        L.P *= Fs : L.Mx *= Fs : L.Myy *= Fs : L.Vx *= Fs : L.Vy *= Fs
        Dim nM As Double = If(ST.IsDoubleMember, 2.0#, 1.0#)
        If SS.IncludeWeight AndAlso Not OptSkipWeight Then
            ' self weight across the member (inclined AnA degrees) over the span Lx: w·L²/8
            Dim w As Double = nM * BM.W * MyI.ConvWLtoF * Math.Cos(SS.AnA * Math.PI / 180.0#)
            L.Mx = Math.Abs(L.Mx) + Math.Abs(w) * SS.Lx * SS.Lx / 8.0#
        End If
        If XML IsNot Nothing AndAlso Not OptQuiet Then
            XML.Add_SimpleText("Structural check of strut section " & ST.Name & " (" & BM.DES & "), " & C.Name & If(IsService, " (allowable)", ""))
        End If
        SteelSectionCheck(BM, L, SS, C, MyI, nM, If(OptQuiet, Nothing, XML))
        LL = If(SS.StressCheck <= 1.0#, "OK", "NG") & " (stress check " & Math.Round(SS.StressCheck, 3) & ")"
    End Sub

    Public Function Optimize_Steel_Beam(ByRef BM As SteelBeam, ByRef L As BeamLoad, ByRef BC As Beam_Check, ByRef Outcome As String, ByRef C As Steel_Code,
                                        ByVal KeepSameDepth As Boolean, ByVal KeepWithinLimits As Boolean, ByVal Dplus As Double, ByVal Dminus As Double, ByVal MyU As Integer,
                                        ByRef MyI As ProjectInformation, ByVal SizeStandard As Integer, ByVal SteelMatIndex As Integer, ByVal ConstantFs As Double, ByVal MyIndex As Integer,
                                        ByVal MyMsg As String, ByRef Steel() As StructuralMaterial) As Boolean
        Dim Fy As Double = BM.Fy, E As Double = BM.E
        MaterialOf(Steel, SteelMatIndex, E, Fy)
        Dim Best As SteelBeam, BestA As Double = Double.MaxValue, Found As Boolean = False
        Dim Table As String = SectionTableFile(MyU <> eUNIT_SYSTEM.US, ReadCanadianSteelMemberDatabase)
        Dim TableU As Integer = If(MyU = eUNIT_SYSTEM.US, eUNIT_SYSTEM.US, eUNIT_SYSTEM.SI)
        Dim D0 As Double = BM.D
        For Each R As String() In ReadSectionTable(Table)
            Dim N As SteelBeam = BM
            If Not FindInSectionTable(Table, R(0), N, False, TableU, MyU) Then Continue For
            If N.Type <> BM.Type Then Continue For
            If KeepSameDepth AndAlso D0 > 0 AndAlso Math.Abs(N.D - D0) > 0.1 * D0 Then Continue For
            If KeepWithinLimits AndAlso D0 > 0 AndAlso (N.D > D0 + Dplus OrElse N.D < D0 - Dminus) Then Continue For
            N.E = E : N.Fy = Fy : N.Rotation = BM.Rotation
            If TryCandidate(N, L, BC, C, MyI, ConstantFs) AndAlso N.A < BestA Then Best = N : BestA = N.A : Found = True
        Next
        If Found Then
            BM = Best
            TryCandidate(BM, L, BC, C, MyI, ConstantFs)
            Outcome = MyMsg & ": " & BM.DES & ", stress check " & Math.Round(BC.StressCheck, 3)
        Else
            Outcome = MyMsg & ": no section of the section table passes."
        End If
        Return Found
    End Function

    Public Function Optimize_Steel_Pipe(ByRef BM As SteelBeam, ByRef L As BeamLoad, ByRef BC As Beam_Check, ByRef Outcome As String, ByRef C As Steel_Code,
                                        ByVal KeepSameDepth As Boolean, ByVal KeepWithinLimits As Boolean, ByVal Dmax As Double, ByVal Dmin As Double, ByVal DR As Double,
                                        ByVal Tmin As Double, ByVal Tmax As Double, ByVal DT As Double, ByVal MyU As Integer, ByRef MyI As ProjectInformation, ByVal SteelMatIndex As Integer,
                                        ByVal ConstantFs As Double, ByVal MyIndex As Integer, ByVal MyMsg As String, ByRef Steel() As StructuralMaterial) As Boolean
        Dim Fy As Double = BM.Fy, E As Double = BM.E
        MaterialOf(Steel, SteelMatIndex, E, Fy)
        If DR <= 0 OrElse DT <= 0 OrElse Dmax < Dmin OrElse Tmax < Tmin Then Outcome = MyMsg & ": no pipe range." : Return False
        Dim Best As SteelBeam, BestA As Double = Double.MaxValue, Found As Boolean = False
        Dim D As Double = Dmin
        Do While D <= Dmax + 0.000001
            If Not (KeepSameDepth AndAlso BM.D > 0 AndAlso Math.Abs(D - BM.D) > 0.000001) Then
                Dim t As Double = Tmin
                Do While t <= Tmax + 0.000001 AndAlso 2 * t < D
                    Dim N As SteelBeam = PipeSection(D, t, MyI)
                    N.E = E : N.Fy = Fy
                    If TryCandidate(N, L, BC, C, MyI, ConstantFs) AndAlso N.A < BestA Then Best = N : BestA = N.A : Found = True
                    t += DT
                Loop
            End If
            D += DR
        Loop
        If Found Then
            BM = Best
            TryCandidate(BM, L, BC, C, MyI, ConstantFs)
            Outcome = MyMsg & ": " & BM.DES & ", stress check " & Math.Round(BC.StressCheck, 3)
        Else
            Outcome = MyMsg & ": no pipe in the range passes."
        End If
        Return Found
    End Function

#Region "Section check"
    ''' <summary>E and Fy of steel material SteelMatIndex (Ft(0)) where the material exists.</summary>
    Private Sub MaterialOf(ByRef Steel() As StructuralMaterial, ByVal SteelMatIndex As Integer, ByRef E As Double, ByRef Fy As Double)
        If Steel Is Nothing OrElse SteelMatIndex < 0 OrElse SteelMatIndex > Steel.GetUpperBound(0) Then Exit Sub
        If Steel(SteelMatIndex).E > 0 Then E = Steel(SteelMatIndex).E
        If Steel(SteelMatIndex).Ft IsNot Nothing AndAlso Steel(SteelMatIndex).Ft.Length > 0 AndAlso Steel(SteelMatIndex).Ft(0) > 0 Then Fy = Steel(SteelMatIndex).Ft(0)
    End Sub

    Private Function TryCandidate(ByRef N As SteelBeam, ByRef L As BeamLoad, ByRef BC As Beam_Check, ByRef C As Steel_Code, ByRef MyI As ProjectInformation, ByVal Fs As Double) As Boolean
        Dim L2 As BeamLoad = L
        If Fs > 0 Then L2.P *= Fs : L2.Mx *= Fs : L2.Myy *= Fs : L2.Vx *= Fs : L2.Vy *= Fs
        SteelSectionCheck(N, L2, BC, C, MyI, 1.0#, Nothing)
        Return BC.StressCheck <= 1.0# AndAlso BC.StressCheckV <= 1.0#
    End Function

    ''' <summary>A round pipe of outside diameter D and wall t (UnitD), named "PIPE D x t".</summary>
    Friend Function PipeSection(ByVal D As Double, ByVal t As Double, ByRef MyI As ProjectInformation) As SteelBeam
        Dim P As New SteelBeam
        Dim Di As Double = D - 2 * t
        P.Type = SteelType_Pipe
        P.D = D : P.bf = D : P.tP = t : P.tw = t : P.tf = t
        P.A = Math.PI / 4 * (D * D - Di * Di)
        P.Ixx = Math.PI / 64 * (D ^ 4 - Di ^ 4) : P.Iyy = P.Ixx
        P.Sxx = P.Ixx / (D / 2) : P.Syy = P.Sxx
        P.Zxx = (D ^ 3 - Di ^ 3) / 6 : P.Zyy = P.Zxx
        P.J = 2 * P.Ixx
        P.rX = Math.Sqrt(P.Ixx / P.A) : P.rY = P.rX : P.rT = P.rX
        ' weight per length: steel 490 pcf / 7850 kg/m3 (UnitWDL: lb/ft or kg/m)
        Dim Am2 As Double = P.A * MyI.ConvDX * MyI.ConvDX
        P.W = If(MyI.UnitSystem = eUNIT_SYSTEM.US, Am2 * 490.0#, Am2 * 7850.0#)
        P.DES = "PIPE " & Math.Round(D, 3) & "x" & Math.Round(t, 4)
        P.Name = P.DES : P.Section = P.DES
        Return P
    End Function

    ''' <summary>Default E and Fy of structural steel in the unit system (29000 / 50 ksi, 200000 / 345 MPa).</summary>
    Private Sub DefaultSteel(ByRef MyI As ProjectInformation, ByRef E As Double, ByRef Fy As Double)
        Dim ToMPa As Double = MOD_Materials.StressUnitToMPa(MyI)
        If E <= 0 Then E = If(MyI.UnitSystem = eUNIT_SYSTEM.US, 29000.0#, 200000.0# / ToMPa)
        If Fy <= 0 Then Fy = If(MyI.UnitSystem = eUNIT_SYSTEM.US, 50.0#, 345.0# / ToMPa)
    End Sub

    ''' <summary>
    ''' Capacities of a steel section and its check under L (P compression positive, Mx, Myy, Vx,
    ''' Vy) with code C, nM members side by side. Forces are in UnitF·UnitL, moments in
    ''' UnitM·UnitL, the unbraced lengths of BC in UnitL.
    ''' AISC 360: flexural buckling (E3: Fcr = 0.658^(Fy/Fe)·Fy, or 0.877·Fe past Fy/Fe = 2.25),
    ''' flexure F2 (plastic moment, lateral-torsional buckling of I shapes by Lp, Lr and Cb), weak
    ''' axis min(Fy·Zy, 1.6·Fy·Sy), shear PhiV·Rv·Fy·Aw (Rv 0.6 nominal, 0.4 allowable), interaction
    ''' H1-1. EC3: buckling curve b, plastic moments, shear Av·fy/√3 and a linear interaction. Rc, Rb
    ''' are the code factors on compression and bending.
    ''' </summary>
    Friend Sub SteelSectionCheck(ByRef BM As SteelBeam, ByRef L As BeamLoad, ByRef BC As Beam_Check, ByRef C As Steel_Code, ByRef MyI As ProjectInformation, ByVal nM As Double, ByRef XML As MyXML_Result)
        Dim E As Double = BM.E, Fy As Double = BM.Fy
        DefaultSteel(MyI, E, Fy)
        Dim Fc As Double = MyI.ConvFY                  ' UnitFy · UnitA to force
        Dim Fm As Double = MyI.ConvFY * MyI.ConvDX     ' UnitFy · UnitSxx to moment
        Dim Kx As Double = If(BC.Kx > 0, BC.Kx, 1.0#), Ky As Double = If(BC.Ky > 0, BC.Ky, 1.0#)
        Dim Cb As Double = If(BC.Cb > 0, BC.Cb, 1.0#)
        ' slenderness with the lengths in the section unit
        Dim rx As Double = If(BM.rX > 0, BM.rX, If(BM.A > 0, Math.Sqrt(BM.Ixx / BM.A), 0))
        Dim ry As Double = If(BM.rY > 0, BM.rY, If(BM.A > 0, Math.Sqrt(BM.Iyy / BM.A), 0))
        Dim KLr As Double = 0
        If rx > 0 Then KLr = Kx * BC.Lx / MyI.ConvDX / rx
        If ry > 0 Then KLr = Math.Max(KLr, Ky * BC.Ly / MyI.ConvDX / ry)
        Dim Fe As Double = If(KLr > 0, Math.PI ^ 2 * E / KLr ^ 2, Double.MaxValue)
        Dim Pn As Double, Mnx As Double, Mny As Double, Vnx As Double, Vny As Double
        Dim Aw As Double, Af As Double
        Select Case BM.Type
            Case SteelType_Pipe
                Aw = BM.A / 2 : Af = BM.A / 2
            Case SteelType_Tube
                Aw = 2 * BM.D * BM.tw : Af = 2 * BM.bf * If(BM.tf > 0, BM.tf, BM.tw)
            Case Else
                Aw = BM.D * BM.tw : Af = 2 * BM.bf * BM.tf
        End Select
        If C.IsEC3code Then
            Dim Lam As Double = If(Fe < Double.MaxValue, Math.Sqrt(Fy / Fe), 0)
            Dim Phi As Double = 0.5 * (1 + 0.34 * (Lam - 0.2) + Lam * Lam)
            Dim Chi As Double = If(Lam <= 0.2, 1.0#, Math.Min(1.0#, 1 / (Phi + Math.Sqrt(Phi * Phi - Lam * Lam))))
            Pn = Chi * BM.A * Fy * Fc / C.GammaM1
            Mnx = BM.Zxx * Fy * Fm / C.GammaM0
            Mny = BM.Zyy * Fy * Fm / C.GammaM0
            Vnx = Aw * Fy / Math.Sqrt(3.0#) * Fc / C.GammaM0
            Vny = Af * Fy / Math.Sqrt(3.0#) * Fc / C.GammaM0
        Else
            Dim Fcr As Double = If(Fy / Fe <= 2.25, 0.658 ^ (Fy / Fe) * Fy, 0.877 * Fe)
            Pn = C.Rc * Fcr * BM.A * Fc
            Mnx = C.Rb * FlexureStrongAxis(BM, E, Fy, BC.Lb / MyI.ConvDX, Cb) * Fm
            Mny = C.Rb * Math.Min(Fy * BM.Zyy, 1.6 * Fy * BM.Syy) * Fm
            If BM.Type = SteelType_Pipe OrElse BM.Type = SteelType_Tube Then Mny = C.Rb * Fy * BM.Zyy * Fm
            Vnx = C.PhiV * C.Rv * Fy * Aw * Fc
            Vny = C.PhiV * C.Rv * Fy * Af * Fc
        End If
        BC.Pa = nM * Pn : BC.MaX = nM * Mnx : BC.MaY = nM * Mny
        BC.VcapXX = nM * Vnx : BC.VcapYY = nM * Vny
        Dim rP As Double = If(BC.Pa > 0, Math.Abs(L.P) / BC.Pa, 0)
        Dim rM As Double = If(BC.MaX > 0, Math.Abs(L.Mx) / BC.MaX, 0) + If(BC.MaY > 0, Math.Abs(L.Myy) / BC.MaY, 0)
        If C.IsEC3code Then
            BC.StressCheck = rP + rM
        ElseIf rP >= 0.2 Then
            BC.StressCheck = rP + 8.0# / 9.0# * rM
        Else
            BC.StressCheck = rP / 2 + rM
        End If
        BC.StressCheckV = Math.Max(If(BC.VcapXX > 0, Math.Abs(L.Vy) / BC.VcapXX, 0), If(BC.VcapYY > 0, Math.Abs(L.Vx) / BC.VcapYY, 0))
        If XML IsNot Nothing Then
            XML.Add_SimpleEqual("KL/r", "max", Math.Round(KLr, 1), "")
            XML.Add_SimpleEqual("P", "c", Math.Round(BC.Pa, MyI.RoundF), MyI.UnitF & "·" & MyI.UnitL)
            XML.Add_SimpleEqual("M", "c,x", Math.Round(BC.MaX, MyI.RoundM), MyI.UnitM & "·" & MyI.UnitL)
            XML.Add_SimpleEqual("M", "c,y", Math.Round(BC.MaY, MyI.RoundM), MyI.UnitM & "·" & MyI.UnitL)
            XML.Add_SimpleEqual("V", "c", Math.Round(BC.VcapXX, MyI.RoundF), MyI.UnitF & "·" & MyI.UnitL)
            XML.Add_SimpleEqual("Stress check", "", Math.Round(BC.StressCheck, 3), "")
        End If
    End Sub

    ''' <summary>
    ''' Nominal strong-axis moment (UnitFy·UnitSxx) of the section over the unbraced length Lb
    ''' (section unit): the plastic moment Fy·Zx; for I shapes and channels reduced by lateral-
    ''' torsional buckling (AISC F2) with Lp = 1.76·ry·√(E/Fy) and Lr of rts, J, Sx and h0.
    ''' </summary>
    Friend Function FlexureStrongAxis(ByRef BM As SteelBeam, ByVal E As Double, ByVal Fy As Double, ByVal Lb As Double, ByVal Cb As Double) As Double
        Dim Mp As Double = Fy * BM.Zxx
        If BM.Type = SteelType_Pipe OrElse BM.Type = SteelType_Tube OrElse BM.IsFlat Then Return Mp
        If BM.rY <= 0 OrElse BM.Sxx <= 0 Then Return Mp
        Dim Lp As Double = 1.76 * BM.rY * Math.Sqrt(E / Fy)
        If Lb <= Lp Then Return Mp
        Dim h0 As Double = BM.D - BM.tf
        Dim Cw As Double = If(BM.Cw > 0, BM.Cw, Steel_Ibeam_Cw(BM))
        Dim rts As Double = If(BM.rT > 0, BM.rT, Math.Sqrt(Math.Sqrt(BM.Iyy * Cw) / BM.Sxx))
        If rts <= 0 OrElse h0 <= 0 Then Return Mp
        Dim c As Double = If(BM.Type = SteelType_Channel, h0 / 2 * Math.Sqrt(BM.Iyy / Cw), 1.0#)
        Dim Jc As Double = BM.J * c / (BM.Sxx * h0)
        Dim Lr As Double = 1.95 * rts * E / (0.7 * Fy) * Math.Sqrt(Jc + Math.Sqrt(Jc * Jc + 6.76 * (0.7 * Fy / E) ^ 2))
        If Lb <= Lr Then
            Return Math.Min(Mp, Cb * (Mp - (Mp - 0.7 * Fy * BM.Sxx) * (Lb - Lp) / (Lr - Lp)))
        End If
        Dim Fcr As Double = Cb * Math.PI ^ 2 * E / (Lb / rts) ^ 2 * Math.Sqrt(1 + 0.078 * Jc * (Lb / rts) ^ 2)
        Return Math.Min(Mp, Fcr * BM.Sxx)
    End Function
#End Region

#Region "Section tables"
    ''' <summary>
    ''' The steel section table: TXTdata\DATABASE_v3MOD.txt (US sizes, inches) or its metric
    ''' (DATABASE_v3MOD_Metric.txt, SI: cm) or Canadian (DATABASE_v3MOD_Canadian.txt, SI) form.
    ''' </summary>
    Private Function SectionTableFile(ByVal ReadMetric As Boolean, ByVal ReadCanadian As Boolean) As String
        Dim F As String = "TXTdata\DATABASE_v3MOD"
        If ReadCanadian Then
            F &= "_Canadian"
        ElseIf ReadMetric Then
            F &= "_Metric"
        End If
        Return ParentDirectory & F & ".txt"
    End Function

    ''' <summary>
    ''' The rows of a section table: one section a line, its fields in the order of TextFields
    ''' (designation, type, D, bf, tf, tw, tP, T, k, A, W, Ixx ...) split by "~", ";" or a tab.
    ''' Empty lines and lines starting with ' are skipped; a missing file gives no rows.
    ''' </summary>
    Private Function ReadSectionTable(ByVal FileName As String) As List(Of String())
        Dim R As New List(Of String())
        If Not IO.File.Exists(FileName) Then Return R
        For Each Line As String In IO.File.ReadAllLines(FileName)
            If Line.Trim = "" OrElse Line.TrimStart.StartsWith("'") Then Continue For
            Dim F() As String = Line.Split({"~"c, ";"c, ControlChars.Tab})
            If F.Length < 2 Then Continue For
            For i As Integer = 0 To F.Length - 1
                F(i) = F(i).Trim
            Next
            R.Add(F)
        Next
        Return R
    End Function

    ''' <summary>Sets the fields of a boxed steel section from texts in the order of TextFields (numbers in invariant form).</summary>
    Private Sub SetFieldsFromTexts(ByRef Box As Object, ByVal T() As String)
        ' Written through a ValueType reference: handed on as Object the boxed section would be copied first.
        Dim Target As ValueType = CType(Box, ValueType)
        For i As Integer = 0 To Math.Min(T.Length, TextFields.Length) - 1
            Dim F As Reflection.FieldInfo = GetType(SteelBeam).GetField(TextFields(i))
            Dim S As String = T(i)
            If F.FieldType Is GetType(String) Then
                F.SetValue(Target, S.Trim)
            ElseIf F.FieldType Is GetType(Boolean) Then
                Dim B As Boolean
                If Boolean.TryParse(S.Trim, B) Then F.SetValue(Target, B) Else F.SetValue(Target, Val(S) <> 0)
            Else
                Dim D As Double
                If Not Double.TryParse(S, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, D) Then D = Val(S)
                F.SetValue(Target, Convert.ChangeType(D, F.FieldType, Globalization.CultureInfo.InvariantCulture))
            End If
        Next
        Box = Target
    End Sub

    ''' <summary>
    ''' Passes section MyDes of the table (in unit system TableU) to BM in unit system MyU. With
    ''' KeepMaterial, E and Fy of BM stay. False when the table does not hold the section.
    ''' </summary>
    Private Function FindInSectionTable(ByVal FileName As String, ByVal MyDes As String, ByRef BM As SteelBeam, ByVal KeepMaterial As Boolean, ByVal TableU As Integer, ByVal MyU As Integer) As Boolean
        If MyDes Is Nothing Then Return False
        For Each R As String() In ReadSectionTable(FileName)
            If Not String.Equals(R(0), MyDes.Trim, StringComparison.OrdinalIgnoreCase) Then Continue For
            Dim E As Double = BM.E, Fy As Double = BM.Fy, Rot As Double = BM.Rotation
            Dim N As New SteelBeam
            Dim Box As Object = N
            SetFieldsFromTexts(Box, R)
            N = CType(Box, SteelBeam)
            If TableU <> MyU AndAlso MyU >= 1 AndAlso MyU <= 5 Then
                Dim U As UnitConversion = MOD_UnitConversions.DetermineUnitConvertor(TableU, MyU)
                ModifyUnits_SteelBeam(N, U, False)
            End If
            If N.Cw = 0 AndAlso N.Type = SteelType_WideFlange Then N.Cw = Steel_Ibeam_Cw(N)
            N.Name = N.DES : N.Section = N.DES : N.Rotation = Rot
            If KeepMaterial Then N.E = E : N.Fy = Fy
            BM = N
            Return True
        Next
        Return False
    End Function
#End Region

End Module
