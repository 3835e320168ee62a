' ModMain helpers that work on the items of other parts (supports, line loads, footings, materials,
' concrete sections, reports, helical anchors, slope searches, user beams) and the main window global.
Partial Module ModMain

    Public MyMainForm As FormMainNew
    Public MyReports() As PrintReport = DefaultPrintReports()        ' report and print options of the project (ReportForm edits them)

    ''' <summary>The report options of a new project: one report with one graph of the wall results, given the default options (SetDefaultPrintReports).</summary>
    Private Function DefaultPrintReports() As PrintReport()
        Dim REP(0) As PrintReport
        ReDim REP(0).graph(0)
        REP(0).graph(0).Line1 = "Wall results"
        REP(0).graph(0).Line2 = " "
        REP(0).nSTEP = 2
        SetDefaultPrintReports(REP)
        Return REP
    End Function

    ''' <summary>
    ''' Converts a support with U: position, lengths and spacing as lengths, the rod radius as a
    ''' section dimension, the per-stage prestress and accidental loads as forces (force per length
    ''' times length). With ConvertTemp the per-stage temperatures go to Celsius (ConvertToC) or
    ''' to Fahrenheit.
    ''' </summary>
    Public Sub ModifyUnits_Supports(ByRef MySupport As MOD_Supports.Support, ByRef U As UnitConversion, ByVal DoRound As Boolean, ByVal nStages As Integer, ByVal ConvertTemp As Boolean, ByVal ConvertToC As Boolean)
        Dim FL As Double = U.F * U.L
        With MySupport
            .X *= U.L : .Z *= U.L : .Lfree *= U.L : .Lfix *= U.L : .S *= U.L
            .LuV *= U.L : .LuH *= U.L
            .Rfix *= U.Dx
            If DoRound Then
                .X = Math.Round(.X, U.rL) : .Z = Math.Round(.Z, U.rL) : .Lfree = Math.Round(.Lfree, U.rL)
                .Lfix = Math.Round(.Lfix, U.rL) : .S = Math.Round(.S, U.rL)
                .LuV = Math.Round(.LuV, U.rL) : .LuH = Math.Round(.LuH, U.rL)
                .Rfix = Math.Round(.Rfix, U.rDx)
            End If
            For i As Integer = 0 To nStages
                If .Prestress IsNot Nothing AndAlso i <= .Prestress.GetUpperBound(0) Then
                    .Prestress(i) *= FL
                    If DoRound Then .Prestress(i) = Math.Round(.Prestress(i), U.rF)
                End If
                If .PaccidentH IsNot Nothing AndAlso i <= .PaccidentH.GetUpperBound(0) Then .PaccidentH(i) *= FL
                If .PaccidentY IsNot Nothing AndAlso i <= .PaccidentY.GetUpperBound(0) Then .PaccidentY(i) *= FL
                If ConvertTemp AndAlso .Temperature IsNot Nothing AndAlso i <= .Temperature.GetUpperBound(0) Then
                    If ConvertToC Then
                        .Temperature(i) = (.Temperature(i) - 32.0#) * 5.0# / 9.0#
                    Else
                        .Temperature(i) = .Temperature(i) * 9.0# / 5.0# + 32.0#
                    End If
                End If
            Next
        End With
    End Sub

    ''' <summary>
    ''' One default material of each kind in unit system MyU: concrete (fc 4 ksi / 30 MPa), structural
    ''' steel (Fy 50 ksi / 345 MPa, Fu 65 ksi / 450 MPa), rebar steel (60 ksi / 500 MPa) and timber.
    ''' Strengths and moduli are in UnitFy/UnitE, unit weights in UnitgMat.
    ''' </summary>
    Public Sub SetDefaultMaterials(ByVal MyU As Integer, ByRef P3 As Project3D_Deep)
        Dim US As Boolean = (MyU = eUNIT_SYSTEM.US)
        ' SI values converted to the project system (stress factor FC, unit weight factor G)
        Dim U As UnitConversion = MOD_UnitConversions.DetermineUnitConvertor(eUNIT_SYSTEM.SI, If(MyU < 1 Or MyU > 5, eUNIT_SYSTEM.SI, MyU))
        Dim Fs = Function(ksi As Double, MPa As Double) As Double
                     Return If(US, ksi, Math.Round(MPa * U.FC, 4))
                 End Function
        Dim Fg = Function(pcf As Double, kNm3 As Double) As Double
                     Return If(US, pcf, Math.Round(kNm3 * U.G, 4))
                 End Function

        Dim C As New StructuralMaterial
        C.Name = "Concrete"
        C.Fc = Fs(4.0, 30.0)
        C.E = Fs(3605.0, 25743.0)
        C.v = 0.2
        C.FcTP = Fs(0.474, 2.9)
        C.Fb = Fs(0.474, 2.9)
        C.g = Fg(150.0, 24.0)
        ReDim C.Ft(0) : C.Ft(0) = C.FcTP

        Dim St As New StructuralMaterial
        St.Name = "Steel Fy=50 ksi / 345 MPa"
        St.E = Fs(29000.0, 200000.0)
        St.v = 0.3
        ReDim St.Ft(1) : St.Ft(0) = Fs(50.0, 345.0) : St.Ft(1) = Fs(65.0, 450.0)
        St.Fb = St.Ft(0)
        St.Fc = St.Ft(0)
        St.Fv = Math.Round(0.6 * St.Ft(0), 4)
        St.g = Fg(490.0, 78.5)

        Dim Rb As New StructuralMaterial
        Rb.Name = "Rebar Fy=60 ksi / 500 MPa"
        Rb.E = St.E
        Rb.v = 0.3
        Rb.Fb = Fs(60.0, 500.0)
        ReDim Rb.Ft(1) : Rb.Ft(0) = Rb.Fb : Rb.Ft(1) = Fs(90.0, 550.0)
        Rb.Fc = Rb.Fb
        Rb.g = St.g

        Dim Tb As New StructuralMaterial
        Tb.Name = "Timber"
        Tb.E = Fs(1600.0, 11000.0)
        Tb.v = 0.3
        Tb.Fb = Fs(1.2, 8.3)
        Tb.Fc = Fs(1.1, 7.6)
        ReDim Tb.Ft(0) : Tb.Ft(0) = Fs(0.8, 5.5)
        Tb.Fv = Fs(0.16, 1.1)
        Tb.g = Fg(40.0, 6.3)

        P3.Concrete = {C}
        P3.Steel = {St}
        P3.RebarSteel = {Rb}
        P3.Timber = {Tb}
    End Sub

    ''' <summary>
    ''' Default report options: every report section (0..32 of the report form) in order, every
    ''' result detail (0..8), each graph printed with all its result curves (0..7), and the slope
    ''' forces of the critical surface only.
    ''' </summary>
    Public Sub SetDefaultPrintReports(ByRef REP() As PrintReport)
        If REP Is Nothing Then Exit Sub
        For i As Integer = 0 To REP.GetUpperBound(0)
            ReDim REP(i).Sections(32)
            For j As Integer = 0 To 32
                REP(i).Sections(j) = j
            Next
            ReDim REP(i).Detail(8)
            For j As Integer = 0 To 8
                REP(i).Detail(j) = j
            Next
            If REP(i).graph IsNot Nothing Then
                Dim ng As Integer = REP(i).graph.GetUpperBound(0)
                ReDim Preserve REP(i).printGraph(ng)
                For j As Integer = 0 To ng
                    REP(i).printGraph(j) = True
                    ReDim REP(i).graph(j).IncludedGR(7)
                    For k As Integer = 0 To 7
                        REP(i).graph(j).IncludedGR(k) = k
                    Next
                Next
            End If
            REP(i).PrintSlopeDetail = 1
        Next
    End Sub

    ''' <summary>Copies material M1 into M2 (a new material when M2 is Nothing).</summary>
    Public Sub Copy_Material(ByRef M1 As StructuralMaterial, ByRef M2 As StructuralMaterial)
        If CObj(M1) Is Nothing Then Exit Sub
        If CObj(M2) Is Nothing Then M2 = New StructuralMaterial
        Dim Box As Object = M2
        CopyPublicFields(M1, Box)
        M2 = CType(Box, StructuralMaterial)
    End Sub

    Public Function copyReinforcmentLayer(ByRef rb As ReinforcementLayer) As ReinforcementLayer
        If CObj(rb) Is Nothing Then Return Nothing
        Dim Box As Object = New ReinforcementLayer
        CopyPublicFields(rb, Box)
        Return CType(Box, ReinforcementLayer)
    End Function

    ''' <summary>Reads one user beam (Ztop, Zbot, E, UserMatIndex, t, I, ERC1, ERC2) from its XML node, attributes or child elements.</summary>
    Public Sub ReadUserBeamXML(ByRef node As Xml.XmlNode, ByRef UB As UserBeam)
        If node Is Nothing Then Exit Sub
        Dim Nd As Xml.XmlNode = node
        Dim Val = Function(Nm As String, Def As Double) As Double
                      Dim s As String = Nothing
                      If Nd.Attributes IsNot Nothing AndAlso Nd.Attributes(Nm) IsNot Nothing Then s = Nd.Attributes(Nm).Value
                      If s Is Nothing AndAlso Nd(Nm) IsNot Nothing Then s = Nd(Nm).InnerText
                      Dim d As Double
                      If s IsNot Nothing AndAlso Double.TryParse(s, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, d) Then Return d
                      Return Def
                  End Function
        UB.Ztop = Val("Ztop", UB.Ztop)
        UB.Zbot = Val("Zbot", UB.Zbot)
        UB.E = Val("E", UB.E)
        UB.UserMatIndex = CInt(Val("UserMatIndex", UB.UserMatIndex))
        UB.t = Val("t", UB.t)
        UB.I = Val("I", UB.I)
        UB.ERC1 = Val("ERC1", UB.ERC1)
        UB.ERC2 = Val("ERC2", UB.ERC2)
    End Sub

    ''' <summary>Replaces every helical anchor section with the Magnum Piering catalogue in the units of the project.</summary>
    Public Sub SetOnlyMagnum(ByRef Htemp() As MOD_Helical.Helical_Anchor, ByRef MyI As ProjectInformation)
        Htemp = Nothing
        Import_Magnum(Htemp, MyI.UnitSystem)
    End Sub

    ''' <summary>Sets the support active (Activate) from stage StageCur on; OnlyThis limits it to StageCur. N1 is the last stage.</summary>
    Public Sub ActivateSupportForStages(ByRef MySupport As MOD_Supports.Support, ByVal Activate As Boolean, ByVal OnlyThis As Boolean, ByVal StageCur As Integer, ByVal N1 As Integer, ByVal N2 As Integer)
        Dim Last As Integer = Math.Min(N1, MySupport.IsActive.GetUpperBound(0))
        For i As Integer = 0 To Last
            If i < StageCur Then
                MySupport.IsActive(i) = False
            ElseIf i = StageCur OrElse Not OnlyThis Then
                MySupport.IsActive(i) = Activate
            End If
        Next
    End Sub

    ''' <summary>Sets the fixity of both support ends at the wall (FixStart) and at the far end (FixEnd) for stages FromStage..N1.</summary>
    Public Sub SetSupportEndFix(ByRef MySupport As MOD_Supports.Support, ByVal FixStart As Boolean, ByVal FixEnd As Boolean, ByVal FromStage As Integer, ByVal N1 As Integer, ByVal N2 As Integer)
        Dim Last As Integer = Math.Min(N1, MySupport.IsFixedatWall.GetUpperBound(0))
        For i As Integer = Math.Max(0, FromStage) To Last
            MySupport.IsFixedatWall(i) = FixStart
            MySupport.IsFixedatEnd(i) = FixEnd
        Next
    End Sub

    ''' <summary>Puts every surface surcharge and surface line load of the section on the ground surface of each stage.</summary>
    Public Sub AdjustSurfaceLoads(ByRef DS As DesignSection, ByRef P3 As Project3D_Deep)
        For Each Sur As Surcharge In DS.Surcharges
            AdjustSurfaceSurcharge(Sur, DS)
        Next
        Dim S As List(Of Stage) = DS.Staging(0).S
        For Each L As MOD_LineLoads.LineLoad In DS.LineLoads
            If Not L.IsSurface Then Continue For
            Dim Last As Integer = Math.Min(S.Count - 1, L.Z.GetUpperBound(0))
            For i As Integer = 0 To Last
                L.Z(i) = GroundELatX(S(i), L.X)
            Next
        Next
    End Sub

    Public Sub EraseFooting(ByRef Footings As List(Of MOD_Footings.Footing), ByVal n As Integer)
        If Footings Is Nothing OrElse n < 0 OrElse n >= Footings.Count Then Exit Sub
        Footings.RemoveAt(n)
    End Sub

    ''' <summary>Sizes the stage arrays of a line load to stages 0..nStages; new stages take the values of the last old one.</summary>
    Public Sub RedimLineLoad(ByRef MyL As MOD_LineLoads.LineLoad, ByVal nStages As Integer)
        Dim Box As Object = MyL
        RedimStageArrays(Box, nStages, {"Z", "Pz", "Px", "IsActive"})
        MyL = CType(Box, MOD_LineLoads.LineLoad)
    End Sub

    ''' <summary>Sizes the per-stage input arrays of a support to stages 0..nStages and sets its wall (when MyWallIndex >= 0); a 3D item without a support yet gets one.</summary>
    Public Sub Redim_Support_Nstages(ByRef MySupport As MOD_Supports.Support, ByVal nStages As Integer, ByVal MyWallIndex As Integer)
        If MySupport Is Nothing Then MySupport = New MOD_Supports.Support
        REDIM_Support_Parameters(nStages, MySupport)
        If MyWallIndex >= 0 Then MySupport.WallIndex = MyWallIndex
    End Sub

    ''' <summary>Sizes the per-stage input arrays of a support (activity, prestress, fixity, temperature ...) to stages 0..nStages.</summary>
    Public Sub REDIM_Support_Parameters(ByVal nStages As Integer, ByRef MySupport As MOD_Supports.Support)
        Dim Box As Object = MySupport
        RedimStageArrays(Box, nStages, SupportStageParameters, True)
        MySupport = CType(Box, MOD_Supports.Support)
    End Sub

    ''' <summary>
    ''' Sizes the per-stage result arrays (forces, capacity checks) of one support or of each support
    ''' of a list to stages 0..nStages; OptPreserve keeps the results of the stages that stay, else
    ''' they are cleared.
    ''' </summary>
    Public Sub REDIM_Support_Results(ByVal nStages As Integer, ByRef MySupport As Object, ByVal OptPreserve As Boolean, ByRef Slabs() As ConcreteSection, ByRef MyI As ProjectInformation)
        If MySupport Is Nothing Then Exit Sub
        Dim L As IList = TryCast(MySupport, IList)
        If L Is Nothing Then
            RedimSupportResults(MySupport, nStages, OptPreserve)
        Else
            For i As Integer = 0 To L.Count - 1
                Dim Box As Object = L(i)
                If Box Is Nothing Then Continue For
                RedimSupportResults(Box, nStages, OptPreserve)
                L(i) = Box
            Next
        End If
    End Sub

    ''' <summary>
    ''' Copies the input of support S1 into S2: geometry, section and the per-stage input arrays
    ''' (arrays are copied, not shared). The per-stage results stay with S2; callers copy them when
    ''' they need them.
    ''' </summary>
    Public Sub CopySupport(ByRef S1 As MOD_Supports.Support, ByRef S2 As MOD_Supports.Support, ByVal B1 As Boolean, ByVal B2 As Boolean, Optional ByVal B3 As Boolean = True)
        If CObj(S1) Is Nothing Then Exit Sub
        If CObj(S2) Is Nothing Then S2 = New MOD_Supports.Support
        Dim Box As Object = S2
        Dim Keep As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)
        For Each Nm As String In SupportStageResults
            Dim Fi As Reflection.FieldInfo = Box.GetType().GetField(Nm, Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.IgnoreCase)
            If Fi IsNot Nothing Then Keep(Fi.Name) = Fi.GetValue(Box)
        Next
        CopyPublicFields(S1, Box)
        For Each K As KeyValuePair(Of String, Object) In Keep
            Box.GetType().GetField(K.Key).SetValue(Box, K.Value)
        Next
        S2 = CType(Box, MOD_Supports.Support)
    End Sub

    ''' <summary>Copies the slope search settings of S1 into S2 (arrays copied, not shared).</summary>
    Public Sub CopySlopeSearch(ByRef S1 As MOD_SlopeStabl.SlopeSearch, ByRef S2 As MOD_SlopeStabl.SlopeSearch, ByVal CopyResults As Boolean)
        If CObj(S1) Is Nothing Then Exit Sub
        If CObj(S2) Is Nothing Then S2 = New MOD_SlopeStabl.SlopeSearch
        Dim Box As Object = S2
        CopyPublicFields(S1, Box)
        S2 = CType(Box, MOD_SlopeStabl.SlopeSearch)
    End Sub

    ''' <summary>
    ''' Gives every wall of the section the stages of the first wall (adding or removing stages),
    ''' sizes the stage arrays of the surcharges, line loads and supports to that number of stages,
    ''' and rechecks the ground surfaces.
    ''' </summary>
    Public Sub Recheck_StagesAndItems(ByRef DS As DesignSection, ByVal NofWalls As Integer, ByRef P3 As Project3D_Deep)
        If DS.Staging.Count = 0 Then Exit Sub
        Dim nSt As Integer = DS.Staging(0).S.Count - 1
        For w As Integer = 1 To DS.Staging.Count - 1
            Dim H As MOD_StageHolders.StageHolder = DS.Staging(w)
            While H.S.Count - 1 < nSt
                H.AddStage()
            End While
            While H.S.Count - 1 > nSt
                H.S.RemoveAt(H.S.Count - 1)
            End While
        Next
        For Each Sur As Surcharge In DS.Surcharges
            Redim_SurchargeNstages(Sur, nSt)
        Next
        For i As Integer = 0 To DS.LineLoads.Count - 1
            Dim L As MOD_LineLoads.LineLoad = DS.LineLoads(i)
            RedimLineLoad(L, nSt)
            DS.LineLoads(i) = L
        Next
        For i As Integer = 0 To DS.Supports.Count - 1
            Dim S As MOD_Supports.Support = DS.Supports(i)
            REDIM_Support_Parameters(nSt, S)
            DS.Supports(i) = S
        Next
        REDIM_Support_Results(nSt, DS.Supports, True, P3.Slabs, DS.ProjectInfo)
        Recheck_Stages(DS.ProjectInfo, DS, P3)
    End Sub

End Module
