''' <summary>
''' Program-wide state of VALRANO: start-up globals, licence/feature flags, the common structures
''' (Dpoint, UnitConversion, CustomPressureEnvelope, ToleranceLimits) and the shared helpers that
''' the modules call unqualified. Sub Main (the start) is written in its own piece of this module.
''' SoilSpring is declared in ModMain.SoilSpring.vb (Partial Module).
''' </summary>
Partial Module ModMain

    ' ---------------------------------------------------------------- start-up globals
    Public ParentDirectory As String = AppDomain.CurrentDomain.BaseDirectory   ' program folder, ends with the path separator
    Public MyProgName As String = "VALRANO"
    Public MyVersion As Double = 1.0
    Public TemporaryFilesDirectory As String = "TempFiles\"
    Public WriteTemporaryFilesInMyDocuments As Boolean = False
    Public RunInSilentMode As Boolean = False
    Public MyMainForm As FormMainNew
    Public LangNumber As Integer = 0          ' 0 = English, 1 = Italian, others = further tables
    Public Calc_Message As String = ""        ' last progress message of the calculation
    Public nDesignSection As Integer = 0      ' design section shown in the main window
    Public IsCalculated As Boolean = False    ' the project holds current results
    Public UpdateGenTreeNow As Boolean = False
    Public UpdateTreeItem As eModelTreeItem
    Public UpdateSelectLastDesignSectionTab As Integer = -1

    ' ---------------------------------------------------------------- licence / feature flags
    ' All start False: only the licence checks (MOD_ecense, MOD_MARKS, MOD_DeepEXcloud) switch them on.
    Public VersionDemo As Boolean = False
    Public VersionBeta As Boolean = False
    Public VersionIsNetwork As Boolean = False
    Public VersionIsExtendedDEMO As Boolean = False
    Public VersionIsLimitedToLEMfixed As Boolean = False
    Public VersionIsQuayWallOnly As Boolean = False
    Public EnableLimitedVersion As Boolean = False
    Public Enable2008Parameters As Boolean = False
    Public Enable_FEM As Boolean = False
    Public Enable_RT_Wall As Boolean = False
    Public Enable_RT_WallOnly As Boolean = False
    Public Enable_HOLO As Boolean = False
    Public Enable_PILE_ABUTMENTS As Boolean = False
    Public Enable_BuildingDamage As Boolean = False
    Public Enable_DXF As Boolean = False
    Public Enable_SoilEst As Boolean = False
    Public EnableFrame3Dcalcs As Boolean = False
    Public EnableSlopeItems As Boolean = False
    Public EnableCostItems As Boolean = False
    Public EnableMonitoring As Boolean = False
    Public EnableTunnelSettlement As Boolean = False
    Public EnableLateralPileAnalysis As Boolean = False
    Public IsFixedLanguageCN As Boolean = False

    ' ---------------------------------------------------------------- enums qualified as ModMain.X
    Public Enum DeltaConstants
        NoAngle = 0
        ProportionOfPhi = 1
        FixedAngle = 2
    End Enum

    ' ---------------------------------------------------------------- structures
    Public Structure Dpoint
        Public X As Double
        Public Y As Double
    End Structure

    ''' <summary>
    ''' Factors of one unit system (in UnitConvert) or, from DetermineUnitConvertor, the factors that
    ''' turn values of one system into another. The r* fields are rounding digits of the target.
    ''' </summary>
    Public Structure UnitConversion
        Public L As Double      ' length
        Public Dx As Double     ' section dimension
        Public F As Double      ' force per length of wall
        Public M As Double      ' moment per length of wall
        Public S As Double      ' stress
        Public D As Double      ' unit weight / density
        Public FC As Double     ' material strength
        Public A As Double      ' section area
        Public W As Double      ' weight per length of a member
        Public G As Double      ' unit weight of water
        Public E As Double      ' modulus
        Public Sx As Double     ' section modulus
        Public I As Double      ' moment of inertia
        Public rL As Integer
        Public rDx As Integer
        Public rF As Integer
        Public rM As Integer
        Public rS As Integer
        Public rD As Integer
        Public rFC As Integer
        Public rA As Integer
        Public rW As Integer
        Public rG As Integer
        Public rE As Integer
        Public rSx As Integer
    End Structure

    Public Structure CustomPressureEnvelope
        Public Y() As Double    ' elevations
        Public P() As Double    ' pressures at Y
    End Structure

    Public Structure ToleranceLimits
        Public TOL_TYPE As Integer      ' 0 = absolute, 1 = percent
        Public TOL_MIN As Double        ' absolute minimum (section dimension units)
        Public TOL_PERCENT As Double    ' fraction of TOL_MIN
    End Structure

    ' ---------------------------------------------------------------- text reading
    Public Function GetTextToChar(ByRef e As String, ByVal index2 As Integer, ByVal index As Integer, ByVal MyChar As String, Optional ByVal KeepSpaces As Boolean = False) As String
        Dim i As Integer = index2
        If e Is Nothing OrElse index2 < 0 OrElse index2 >= e.Length Then Return ""
        Dim last As Integer = Math.Min(index, e.Length - 1)
        Dim k As Integer = e.IndexOf(MyChar, index2, StringComparison.Ordinal)
        If k < 0 OrElse k > last + 1 Then k = last + 1
        ' the text is returned as it stands: callers advance their position by its length
        Return e.Substring(index2, k - index2)
    End Function

    Public Function GetTextToCharNew(ByRef e As String, ByRef n As Integer, Optional ByVal MyChar As String = vbCr) As String
        If e Is Nothing OrElse n < 0 OrElse n >= e.Length Then Return ""
        Dim k As Integer = e.IndexOf(MyChar, n, StringComparison.Ordinal)
        Dim s As String
        If k < 0 Then
            s = e.Substring(n)
            n = e.Length
        Else
            s = e.Substring(n, k - n)
            n = k + MyChar.Length
            ' lines end in vbCrLf: a read up to vbCr also steps over the vbLf
            If MyChar = vbCr AndAlso n < e.Length AndAlso e(n) = vbLf Then n += 1
        End If
        Return s
    End Function

    Public Function GetDeepEXDocumentsFolder() As String
        Dim Folder As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), MyProgName)
        Try
            If Not IO.Directory.Exists(Folder) Then IO.Directory.CreateDirectory(Folder)
        Catch ex As Exception
        End Try
        Return Folder
    End Function

    Public Sub LaunchDwarn(ByVal DaysLeft As Integer)
        ' expiry warning of a licence that runs out soon
        If RunInSilentMode Then Exit Sub
        MsgBox("Your licence expires in " & DaysLeft & " day(s).", MsgBoxStyle.Exclamation, MyProgName)
    End Sub

    Public Sub UpdateProgressBar(ByRef PBAR As ProgressBar, ByVal MyValue As Integer)
        If PBAR Is Nothing Then Exit Sub
        Try
            If MyValue > PBAR.Maximum Then PBAR.Maximum = MyValue
            PBAR.Value = Math.Max(PBAR.Minimum, MyValue)
            PBAR.Refresh()
        Catch ex As Exception
        End Try
    End Sub

    Public Function interpolatedColor(ByVal ratio As Double) As Color
        ' capacity ratio 0 -> green, 0.5 -> yellow, 1 and above -> red
        If Double.IsNaN(ratio) Then Return Color.Red
        Dim r As Double = Math.Max(0.0#, Math.Min(1.0#, ratio))
        If r <= 0.5 Then
            Return Color.FromArgb(255, CInt(255 * r / 0.5), 200, 0)
        Else
            Return Color.FromArgb(255, 255, CInt(200 * (1.0# - r) / 0.5), 0)
        End If
    End Function

    Public Function GetAngleFromVectors(ByVal V1 As Object, ByVal V2 As Object) As Double
        ' angle (rad) between two directions given as angles (rad), in 0..pi
        Dim Q As Double = Math.Abs(CDbl(V2) - CDbl(V1)) Mod (2 * Math.PI)
        If Q > Math.PI Then Q = 2 * Math.PI - Q
        Return Q
    End Function

    ''' <summary>Scales (pixels per model unit) that fit the graph limits of g1 on a canvas of MyWidth x MyHeight.</summary>
    Public Sub SetDrawingScales(ByRef g1 As Object, ByVal MyWidth As Double, ByVal MyHeight As Double, ByRef Wscale As Double, ByRef Hscale As Double)
        Dim dX As Double = g1.Xmax - g1.Xmin
        Dim dY As Double = g1.Ymax - g1.Ymin
        Wscale = If(dX > 0, MyWidth / dX, 1.0#)
        Hscale = If(dY > 0, MyHeight / dY, 1.0#)
        g1.ScaleX = Wscale
        g1.ScaleY = Hscale
    End Sub

    Public Function Calculate_ConfidenceLevels(ByRef Vsort() As Double, ByVal nSp As Integer, ByVal MyConf As Double, ByRef Mbest As Double, ByRef Dbest As Double) As Boolean
        ' Mbest: value not exceeded with confidence MyConf (upper), Dbest: value exceeded with the same
        ' confidence (lower), from the results of the runs; nSp runs are reported as excluded.
        If Vsort Is Nothing OrElse Vsort.Length = 0 Then Return False
        Dim C As Double = MyConf
        If C > 1 Then C /= 100.0#
        C = Math.Max(0.0#, Math.Min(1.0#, C))
        Dim V() As Double = CType(Vsort.Clone(), Double())
        Array.Sort(V)
        Dim N As Integer = V.Length
        Dim iUp As Integer = Math.Min(N - 1, Math.Max(0, CInt(Math.Ceiling(C * N)) - 1))
        Dim iLow As Integer = Math.Min(N - 1, Math.Max(0, N - 1 - iUp))
        Mbest = V(iUp)
        Dbest = V(iLow)
        Return N - Math.Max(0, nSp) > 0
    End Function

    ' ---------------------------------------------------------------- project info / units
    ''' <summary>
    ''' Sets the unit system MyU (1 US, 2 SI, 3 tonnes, 4 m_MN, 5 cm_kN) with its labels, conversion
    ''' factors and rounding digits. The drawing limits are kept.
    ''' </summary>
    Public Sub ResetProjectInfo(ByRef MyI As ProjectInformation, ByVal MyU As Integer)
        If MyU < 1 Or MyU > 5 Then MyU = 1
        With MyI
            .UnitSystem = MyU
            Select Case MyU
                Case eUNIT_SYSTEM.US
                    .UnitL = "ft" : .UnitD = "in" : .UnitMM = "in" : .UnitF = "kip/ft" : .UnitM = "kip-ft/ft"
                    .UnitS = "ksf" : .UnitC = "psf" : .UnitQ = "psf" : .UnitFy = "ksi" : .UnitE = "ksi" : .UnitA = "in2"
                    .UnitSxx = "in3" : .UnitI = "in4" : .UnitWL = "kip/ft" : .UnitWDL = "lb/ft" : .UnitgMat = "pcf" : .UnitDS = "pcf"
                    .ConvDX = 1.0# / 12.0# : .ConvFY = 1.0# : .ConvE = 144.0# : .ConvG = 0.001 : .ConvC = 0.001 : .ConvWLtoF = 0.001
                    .RoundF = 2 : .RoundM = 2 : .RoundDX = 2 : .RoundA = 2 : .RoundIX = 1 : .RoundSX = 1
                Case eUNIT_SYSTEM.SI
                    .UnitL = "m" : .UnitD = "cm" : .UnitMM = "mm" : .UnitF = "kN/m" : .UnitM = "kN-m/m"
                    .UnitS = "kPa" : .UnitC = "kPa" : .UnitQ = "kPa" : .UnitFy = "MPa" : .UnitE = "MPa" : .UnitA = "cm2"
                    .UnitSxx = "cm3" : .UnitI = "cm4" : .UnitWL = "kN/m" : .UnitWDL = "kg/m" : .UnitgMat = "kN/m3" : .UnitDS = "kN/m3"
                    .ConvDX = 0.01 : .ConvFY = 0.1 : .ConvE = 1000.0# : .ConvG = 1.0# : .ConvC = 1.0# : .ConvWLtoF = 0.00980665
                    .RoundF = 1 : .RoundM = 1 : .RoundDX = 1 : .RoundA = 1 : .RoundIX = 0 : .RoundSX = 0
                Case eUNIT_SYSTEM.Tonnes
                    .UnitL = "m" : .UnitD = "cm" : .UnitMM = "mm" : .UnitF = "t/m" : .UnitM = "t-m/m"
                    .UnitS = "t/m2" : .UnitC = "t/m2" : .UnitQ = "t/m2" : .UnitFy = "kg/cm2" : .UnitE = "kg/cm2" : .UnitA = "cm2"
                    .UnitSxx = "cm3" : .UnitI = "cm4" : .UnitWL = "t/m" : .UnitWDL = "kg/m" : .UnitgMat = "t/m3" : .UnitDS = "t/m3"
                    .ConvDX = 0.01 : .ConvFY = 0.001 : .ConvE = 10.0# : .ConvG = 1.0# : .ConvC = 1.0# : .ConvWLtoF = 0.001
                    .RoundF = 2 : .RoundM = 2 : .RoundDX = 1 : .RoundA = 1 : .RoundIX = 0 : .RoundSX = 0
                Case eUNIT_SYSTEM.m_MN
                    .UnitL = "m" : .UnitD = "mm" : .UnitMM = "mm" : .UnitF = "MN/m" : .UnitM = "MN-m/m"
                    .UnitS = "MPa" : .UnitC = "kPa" : .UnitQ = "kPa" : .UnitFy = "MPa" : .UnitE = "MPa" : .UnitA = "mm2"
                    .UnitSxx = "mm3" : .UnitI = "mm4" : .UnitWL = "MN/m" : .UnitWDL = "kg/m" : .UnitgMat = "kN/m3" : .UnitDS = "kN/m3"
                    .ConvDX = 0.001 : .ConvFY = 0.000001 : .ConvE = 1.0# : .ConvG = 0.001 : .ConvC = 0.001 : .ConvWLtoF = 0.00000980665
                    .RoundF = 4 : .RoundM = 4 : .RoundDX = 0 : .RoundA = 0 : .RoundIX = 0 : .RoundSX = 0
                Case eUNIT_SYSTEM.cm_kN
                    .UnitL = "m" : .UnitD = "cm" : .UnitMM = "mm" : .UnitF = "kN/m" : .UnitM = "kN-m/m"
                    .UnitS = "kN/cm2" : .UnitC = "kPa" : .UnitQ = "kPa" : .UnitFy = "kN/cm2" : .UnitE = "kN/cm2" : .UnitA = "cm2"
                    .UnitSxx = "cm3" : .UnitI = "cm4" : .UnitWL = "kN/m" : .UnitWDL = "kg/m" : .UnitgMat = "kN/m3" : .UnitDS = "kN/m3"
                    .ConvDX = 0.01 : .ConvFY = 1.0# : .ConvE = 1.0# : .ConvG = 1.0# : .ConvC = 0.0001 : .ConvWLtoF = 0.00980665
                    .RoundF = 1 : .RoundM = 1 : .RoundDX = 1 : .RoundA = 1 : .RoundIX = 0 : .RoundSX = 0
            End Select
            ' derived factors
            .ConvLD = 1.0# / .ConvDX        ' length to section dimension
            .ConvDC = .ConvDX               ' bar spacing is given in the section dimension unit
            .ConvEA = .ConvDX * .ConvDX     ' section area to length^2
            .ConvAE = .ConvDX * .ConvDX     ' dimension^2 to length^2
        End With
    End Sub

    ''' <summary>
    ''' Converts a sheet pile section (per unit length of wall) with U: plate dimensions as section
    ''' dimensions, area, inertia and section modulus per length, weight per wall area. Alpha is an
    ''' angle and stays.
    ''' </summary>
    Public Sub ModifyUnits_SheetPile(ByRef SP As MOD_SheetPiles.SheetPile, ByRef U As UnitConversion, ByVal DoRound As Boolean)
        SP.b *= U.Dx
        SP.h *= U.Dx
        SP.Tw *= U.Dx
        SP.Tf *= U.Dx
        SP.A *= U.A / U.L
        SP.W *= U.W / U.L
        SP.Ixx *= U.I / U.L
        SP.Sxx *= U.Sx / U.L
        If DoRound Then
            SP.b = Math.Round(SP.b, U.rDx)
            SP.h = Math.Round(SP.h, U.rDx)
            SP.Tw = Math.Round(SP.Tw, U.rDx + 1)
            SP.Tf = Math.Round(SP.Tf, U.rDx + 1)
            SP.A = Math.Round(SP.A, U.rA)
            SP.W = Math.Round(SP.W, U.rW)
            SP.Ixx = Math.Round(SP.Ixx, U.rSx)
            SP.Sxx = Math.Round(SP.Sxx, U.rSx)
        End If
    End Sub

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

    Public Sub SetDefaultMaterials(ByVal MyU As Integer, ByRef P3 As Project3D_Deep)
        Throw New NotImplementedException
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

    ''' <summary>Copies every public field of A into B (same type); arrays are copied, not shared.</summary>
    Friend Sub CopyPublicFields(ByVal A As Object, ByVal B As Object)
        For Each Fi As Reflection.FieldInfo In A.GetType().GetFields(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance)
            If Fi.IsInitOnly OrElse Fi.IsLiteral Then Continue For
            Dim V As Object = Fi.GetValue(A)
            Dim Arr As Array = TryCast(V, Array)
            If Arr IsNot Nothing Then V = Arr.Clone()
            Fi.SetValue(B, V)
        Next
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

    Public Sub SetOnlyMagnum(ByRef Htemp As Object, ByRef MyI As ProjectInformation)
        Throw New NotImplementedException
    End Sub

    ''' <summary>Fills CBX with the pipe sections of the section table (first field of each line, fields split by MySep).</summary>
    Public Sub UpdatePipeListFromDB(ByVal MySep As String, ByRef CBX As Object, ByVal SizeStandard As Integer)
        FillSectionList(CBX, ParentDirectory & "TXTdata\PipeSections.txt", MySep)
    End Sub

    ''' <summary>Fills CBX with the HSS sections of the section table of the unit system (US or metric).</summary>
    Public Sub UpdateHSSsecitonListFromDB(ByRef CBX As Object, ByVal MyU As Integer, ByVal SizeStandard As Integer)
        CBX.Items.Clear()
        FillSectionList(CBX, ParentDirectory & If(MyU = eUNIT_SYSTEM.US, "TXTdata\HSSsections.txt", "TXTdata\HSSsectionsMetric.txt"), "~")
    End Sub

    Private Sub FillSectionList(ByRef CBX As Object, ByVal FileName As String, ByVal MySep As String)
        If Not IO.File.Exists(FileName) Then Exit Sub
        For Each Line As String In IO.File.ReadAllLines(FileName)
            If Line.Trim = "" OrElse Line.StartsWith("'") Then Continue For
            Dim k As Integer = If(MySep = "", -1, Line.IndexOf(MySep, StringComparison.Ordinal))
            CBX.Items.Add(If(k >= 0, Line.Substring(0, k), Line).Trim)
        Next
    End Sub

    Public Sub Update_BoringListElegant(ByRef CBX As Object, ByRef Borings As List(Of Boring))
        CBX.Items.Clear()
        If Borings Is Nothing Then Exit Sub
        For Each B As Boring In Borings
            CBX.Items.Add(B.Name)
        Next
    End Sub

    Public Sub UpdateStageListComboBox(ByRef S As List(Of Stage), ByRef CBX As Object)
        CBX.Items.Clear()
        If S Is Nothing Then Exit Sub
        For i As Integer = 0 To S.Count - 1
            Dim Nm As String = S(i).Name
            If Nm Is Nothing OrElse Nm.Trim = "" Then Nm = "Stage " & i
            CBX.Items.Add(Nm)
        Next
    End Sub

    ' ---------------------------------------------------------------- soil / layer lookup
    Public Function SoilAt_XYZ(ByVal MyN As Integer, ByVal X As Double, ByVal Y As Double, ByRef ST As Object, ByRef MyB As Object, ByRef MyW As Object,
                               ByRef MySoils() As Soil, ByRef TempUserCode As Object, ByVal UseUniqueId As Boolean, ByRef DS As DesignSection,
                               ByRef A1 As Object, ByRef A2 As Object, ByRef A3 As Object, ByRef Slabs As Object, ByRef P3 As Project3D_Deep) As Soil
        Throw New NotImplementedException
    End Function

    Public Function SoilAt_XYZ(ByVal MyN As Integer, ByVal X As Double, ByVal Y As Double, ByRef DS As DesignSection, ByRef MyB As Object,
                               ByRef MySoils() As Soil, ByRef TempUserCode As Object, ByVal UseUniqueId As Boolean, ByVal UseCustomLineMode As Boolean,
                               Optional ByVal B1 As Boolean = False, Optional ByVal B2 As Boolean = False, Optional ByRef Slabs As Object = Nothing, Optional ByRef P3 As Project3D_Deep = Nothing) As Soil
        Throw New NotImplementedException
    End Function

    Public Function SoilIndexAt_XYZ(ByVal MyN As Integer, ByVal X As Double, ByVal Y As Double, ByRef ST As Object, ByRef MyB As Object, ByRef MyW As Object,
                                    ByRef DS As DesignSection, ByVal UseCustomLineMode As Boolean, ByRef MySoils() As Soil, ByRef P3 As Project3D_Deep) As Integer
        Throw New NotImplementedException
    End Function

    Public Function SoilIndexAt_XYZ(ByVal MyN As Integer, ByVal X As Double, ByVal Y As Double, ByRef MyB As Object,
                                    ByRef DS As DesignSection, ByVal UseCustomLineMode As Boolean, ByRef MySoils() As Soil, ByRef P3 As Project3D_Deep) As Integer
        Throw New NotImplementedException
    End Function

    Public Function LayerAt_XYZ(ByVal X As Double, ByVal X2 As Double, ByVal Y As Double, ByRef ST As Object, ByRef ZeroSurface As Object, ByRef Winst As Object,
                                ByRef DS As DesignSection, ByVal UseCustomLineMode As Boolean, ByRef MySoils() As Soil, ByRef P3 As Project3D_Deep) As Integer
        Throw New NotImplementedException
    End Function

    ' ---------------------------------------------------------------- stages, supports, loads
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

    ''' <summary>Sets the surcharge active (Activate) for stages StageCur..nStages.</summary>
    Public Sub ActivateSurcharge(ByRef MySur As Surcharge, ByVal Activate As Boolean, ByVal StageCur As Integer, ByVal nStages As Integer)
        Dim Last As Integer = Math.Min(nStages, MySur.IsActive.GetUpperBound(0))
        For i As Integer = Math.Max(0, StageCur) To Last
            MySur.IsActive(i) = Activate
        Next
    End Sub

    ''' <summary>Puts the two ends of a surface surcharge on the ground surface of every stage of the section.</summary>
    Public Sub AdjustSurfaceSurcharge(ByRef MySur As Surcharge, ByRef DS As DesignSection)
        If MySur Is Nothing OrElse Not MySur.IsSurface Then Exit Sub
        Dim S As List(Of Stage) = DS.Staging(0).S
        Dim Last As Integer = Math.Min(S.Count - 1, MySur.Z.GetUpperBound(1))
        For i As Integer = 0 To Last
            MySur.Z(0, i) = GroundELatX(S(i), MySur.X(0))
            MySur.Z(1, i) = GroundELatX(S(i), MySur.X(1))
        Next
    End Sub

    ''' <summary>Ground elevation of a stage at X: the left surface up to the wall, the right surface after it.</summary>
    Friend Function GroundELatX(ByRef ST As Stage, ByVal X As Double) As Double
        Dim P() As Dpoint
        If ST.SurfaceL IsNot Nothing AndAlso ST.SurfaceL.Length > 0 AndAlso X <= ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).X Then
            P = ST.SurfaceL
        Else
            P = ST.SurfaceR
        End If
        If P Is Nothing OrElse P.Length = 0 Then Return 0.0#
        If X <= P(0).X Then Return P(0).Y
        For i As Integer = 1 To P.GetUpperBound(0)
            If X <= P(i).X Then
                Dim dx As Double = P(i).X - P(i - 1).X
                If dx = 0 Then Return P(i).Y
                Return P(i - 1).Y + (P(i).Y - P(i - 1).Y) * (X - P(i - 1).X) / dx
            End If
        Next
        Return P(P.GetUpperBound(0)).Y
    End Function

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

    Public Sub Erase_Surcharge(ByVal n As Integer, ByRef MySur As List(Of Surcharge))
        If MySur Is Nothing OrElse n < 0 OrElse n >= MySur.Count Then Exit Sub
        MySur.RemoveAt(n)
    End Sub

    ''' <summary>Removes point j of the left (IsLeft) or right ground surface of the stage.</summary>
    Public Sub Erase_SurfacePoint(ByRef ST As Stage, ByVal j As Integer, ByVal IsLeft As Boolean)
        Dim P() As Dpoint = If(IsLeft, ST.SurfaceL, ST.SurfaceR)
        If P Is Nothing OrElse j < 0 OrElse j > P.GetUpperBound(0) OrElse P.Length < 2 Then Exit Sub
        Dim L As New List(Of Dpoint)(P)
        L.RemoveAt(j)
        If IsLeft Then ST.SurfaceL = L.ToArray() Else ST.SurfaceR = L.ToArray()
    End Sub

    Public Sub EraseFooting(ByRef Footings As List(Of MOD_Footings.Footing), ByVal n As Integer)
        If Footings Is Nothing OrElse n < 0 OrElse n >= Footings.Count Then Exit Sub
        Footings.RemoveAt(n)
    End Sub

    ''' <summary>Sizes the stage arrays of a surcharge to stages 0..nStages; new stages take the values of the last old one.</summary>
    Public Sub Redim_SurchargeNstages(ByRef MyS As Surcharge, ByVal nStages As Integer)
        Dim Old As Integer = -1
        If MyS.IsActive IsNot Nothing Then Old = MyS.IsActive.GetUpperBound(0)
        If MyS.X Is Nothing OrElse MyS.Z Is Nothing OrElse MyS.qZ Is Nothing OrElse MyS.qX Is Nothing Then
            MyS.RedimStages(nStages)
            Old = -1
        Else
            MyS.RedimPreserveStages(nStages)
        End If
        For i As Integer = Math.Max(Old + 1, 1) To nStages
            If Old < 0 Then Exit For
            MyS.IsActive(i) = MyS.IsActive(i - 1)
            For k As Integer = 0 To 1
                MyS.Z(k, i) = MyS.Z(k, i - 1) : MyS.qZ(k, i) = MyS.qZ(k, i - 1) : MyS.qX(k, i) = MyS.qX(k, i - 1)
            Next
        Next
    End Sub

    ''' <summary>Sizes the stage arrays of a line load to stages 0..nStages; new stages take the values of the last old one.</summary>
    Public Sub RedimLineLoad(ByRef MyL As MOD_LineLoads.LineLoad, ByVal nStages As Integer)
        Dim Box As Object = MyL
        RedimStageArrays(Box, nStages, {"Z", "Pz", "Px", "IsActive"})
        MyL = CType(Box, MOD_LineLoads.LineLoad)
    End Sub

    ''' <summary>
    ''' ReDim Preserve of the named one-dimensional per-stage array fields of Item to 0..nStages
    ''' (fields that the item lacks are skipped); new entries repeat the last old entry. Item is
    ''' the object itself (or a box of a structure, which the caller unboxes).
    ''' </summary>
    Friend Sub RedimStageArrays(ByVal Item As Object, ByVal nStages As Integer, ByVal Names() As String, Optional ByVal CopyForward As Boolean = True)
        If Item Is Nothing OrElse nStages < 0 Then Exit Sub
        For Each Nm As String In Names
            Dim Fi As Reflection.FieldInfo = Item.GetType().GetField(Nm, Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.IgnoreCase)
            If Fi Is Nothing OrElse Not Fi.FieldType.IsArray OrElse Fi.FieldType.GetArrayRank() <> 1 Then Continue For
            Dim Old As Array = CType(Fi.GetValue(Item), Array)
            Dim NewA As Array = Array.CreateInstance(Fi.FieldType.GetElementType(), nStages + 1)
            Dim nOld As Integer = 0
            If Old IsNot Nothing Then
                nOld = Math.Min(Old.Length, nStages + 1)
                Array.Copy(Old, NewA, nOld)
            End If
            If CopyForward AndAlso nOld > 0 Then
                For i As Integer = nOld To nStages
                    NewA.SetValue(NewA.GetValue(nOld - 1), i)
                Next
            End If
            Fi.SetValue(Item, NewA)
        Next
    End Sub


    ''' <summary>Sizes the per-stage input arrays of a support to stages 0..nStages and sets its wall (when MyWallIndex >= 0).</summary>
    Public Sub Redim_Support_Nstages(ByRef MySupport As MOD_Supports.Support, ByVal nStages As Integer, ByVal MyWallIndex As Integer)
        REDIM_Support_Parameters(nStages, MySupport)
        If MyWallIndex >= 0 Then MySupport.WallIndex = MyWallIndex
    End Sub

    Private ReadOnly SupportStageParameters() As String = {"IsActive", "Prestress", "IsPrestressed", "IsFixedatWall", "IsFixedatEnd", "Temperature", "ThermalE", "PaccidentH", "PaccidentY", "wL"}
    Private ReadOnly SupportStageResults() As String = {"Fx", "FxST", "FxEND", "StressCheck", "StressCheckSTR", "StressCheckGEO", "PultSTR", "PultGEO", "PallSTR", "PallGEO", "Pult", "Pall", "M", "RStop", "RSbot", "MyXML", "FEMres"}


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

    Private Sub RedimSupportResults(ByVal S As Object, ByVal nStages As Integer, ByVal OptPreserve As Boolean)
        If OptPreserve Then
            RedimStageArrays(S, nStages, SupportStageResults, False)
            Exit Sub
        End If
        For Each Nm As String In SupportStageResults
            Dim Fi As Reflection.FieldInfo = S.GetType().GetField(Nm, Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.IgnoreCase)
            If Fi Is Nothing OrElse Not Fi.FieldType.IsArray OrElse Fi.FieldType.GetArrayRank() <> 1 Then Continue For
            Fi.SetValue(S, Array.CreateInstance(Fi.FieldType.GetElementType(), nStages + 1))
        Next
    End Sub

    Public Sub CopySupport(ByRef S1 As Object, ByRef S2 As Object, ByVal B1 As Boolean, ByVal B2 As Boolean, Optional ByVal B3 As Boolean = True)
        Throw New NotImplementedException
    End Sub

    Public Sub CopySlopeSearch(ByRef S1 As Object, ByRef S2 As Object, ByVal CopyResults As Boolean)
        Throw New NotImplementedException
    End Sub

    Public Sub CopyStageSurfaceLeftSideToRight(ByRef S As Object, ByRef Sprev As Object)
        Throw New NotImplementedException
    End Sub

    Public Sub Recheck_Stages(ByRef MyI As ProjectInformation, ByRef DS As DesignSection, ByRef P3 As Project3D_Deep)
        Throw New NotImplementedException
    End Sub

    Public Sub Recheck_StagesAndItems(ByRef DS As DesignSection, ByVal NofWalls As Integer, ByRef P3 As Project3D_Deep)
        Throw New NotImplementedException
    End Sub

    Public Sub Recheck_StagePoints(ByRef S As Object, ByRef MyWall As Object, ByRef WallSections() As Wall)
        Throw New NotImplementedException
    End Sub

    Public Sub Recheck_StagePoints_OneWall(ByRef S As Object, ByRef MyWall As Object, ByRef OtherWall As Object, ByRef A4 As Object, ByRef WallSections() As Wall)
        Throw New NotImplementedException
    End Sub

    Public Sub Recheck_SupportCoord(ByRef MySupports As Object, ByRef S As Object, ByRef DS As DesignSection, ByRef P3 As Project3D_Deep)
        Throw New NotImplementedException
    End Sub

    Public Sub Recheck_SupportLengths(ByRef MySupports As Object, ByRef S As Object, ByRef MyI As ProjectInformation, ByRef DS As DesignSection, ByRef P3 As Project3D_Deep)
        Throw New NotImplementedException
    End Sub

    Public Sub ResetCalculatedDesignSectionSlope(ByRef DS As DesignSection)
        Throw New NotImplementedException
    End Sub

    Public Sub Pass_LiningBooleansOnModel(ByRef DS As DesignSection, ByVal i As Integer)
        Throw New NotImplementedException
    End Sub

    Public Sub Set_Canadian_2018_WitCranes(ByRef S As Object, ByVal MyName As String)
        Throw New NotImplementedException
    End Sub

    Public Sub SetMaxMomentShearStage(ByRef RES As Object)
        Throw New NotImplementedException
    End Sub

    Public Function GetFS_Structural(ByVal MyStage As Integer, ByRef DS As DesignSection) As Double
        Throw New NotImplementedException
    End Function

    Public Sub Update_SupportDesign(ByVal MyN As Integer, ByRef MySupports As Object, ByRef MyWall As Object, ByRef MyB As Object, ByVal MyU As Integer, ByRef MySoils() As Soil,
                                    ByRef TempUserCode As Object, ByRef DS As DesignSection, ByVal DSindex As Integer, ByVal UseCustomLineMode As Boolean,
                                    ByVal ActA As Boolean, ByRef EchoS As String, ByVal MySpaceS As String, ByRef P3 As Project3D_Deep)
        Throw New NotImplementedException
    End Sub

    Public Sub UpdateSingleSupportDesign(ByRef MySupport As Object, ByVal MyN As Integer, ByRef MyWall As Object, ByRef MyB As Object, ByVal MyU As Integer, ByRef MySoils() As Soil,
                                         ByRef TempUserCode As Object, ByRef DS As DesignSection, ByVal DSindex As Integer, ByVal UseCustomLineMode As Boolean,
                                         ByVal UseSlopeCodeB As Boolean, ByRef EchoS As String, ByVal MySpaceS As String, ByRef P3 As Project3D_Deep)
        Throw New NotImplementedException
    End Sub

    ' ---------------------------------------------------------------- 3D support arrays
    Public Sub PositionStrutArrays(ByRef Struts As List(Of Strut3DD), ByVal MyN As Integer, ByRef A1 As Object, ByRef A2 As Object, ByRef A3 As Object, ByVal MyIndex As Integer, ByRef A4 As Object,
                                   ByRef NODES() As NODE, ByRef NODES_VAR() As NODE_VAR, ByRef WallPerimeters As List(Of WallPerimeter))
        Throw New NotImplementedException
    End Sub

    Public Sub PositionAnchorArrays(ByRef Anchors As List(Of Anchor3D), ByVal MyN As Integer, ByRef A1 As Object, ByRef A2 As Object, ByRef A3 As Object, ByVal MyIndex As Integer, ByRef A4 As Object, ByRef A5 As Object,
                                    ByRef NODES() As NODE, ByRef NODES_VAR() As NODE_VAR, ByRef WallPerimeters As List(Of WallPerimeter))
        Throw New NotImplementedException
    End Sub

    Public Sub PassLoadToSupports(ByVal MyN As Integer, ByRef A1 As Object, ByRef A2 As Object, ByRef A3 As Object, ByRef A4 As Object, ByRef A5 As Object, ByRef A6 As Object, ByRef A7 As Object,
                                  ByRef Struts As List(Of Strut3DD), ByRef Reactions As Object, ByRef Anchors As List(Of Anchor3D), ByRef P3 As Project3D_Deep, ByVal AddToExistingLoads As Boolean)
        Throw New NotImplementedException
    End Sub

    Public Sub SetOutOfPlane3Dlimits(ByVal MyN As Integer, ByRef MyWall As Object, ByRef DS As DesignSection, ByRef SL As Object, ByRef P3 As Project3D_Deep)
        Throw New NotImplementedException
    End Sub

    ' ---------------------------------------------------------------- surcharge load factors
    Public Function LoadFactor_LineLoad(ByVal MyN As Integer, ByRef MyL As Object, ByVal iL As Integer, ByRef DS As DesignSection, ByRef ST As Object, ByRef TempUserCode As Object,
                                        ByVal SoilCase1 As Integer, ByRef EchoString As String, ByVal DR_Side As Integer, ByVal UseStandardFactorB As Boolean, ByVal StandardFactor As Double, ByVal MySpaceS As String) As Double
        Throw New NotImplementedException
    End Function

    Public Function LoadFactor_StripSurcharge(ByVal MyN As Integer, ByRef MyS As Object, ByVal iSur As Integer, ByRef DS As DesignSection, ByRef ST As Object, ByRef TempUserCode As Object,
                                              ByVal SoilCase1 As Integer, ByRef EchoString As String, ByVal DR_Side As Integer, ByVal UseStandardFactorB As Boolean, ByVal StandardFactor As Double,
                                              ByVal MySpaceS As String, ByVal OptRecordXML As Boolean, ByRef MyXML As Object) As Double
        Throw New NotImplementedException
    End Function

    Public Function LoadFactor_PointLoad(ByVal MyN As Integer, ByRef U As Object, ByVal MyIndex As Integer, ByRef DS As DesignSection, ByRef ST As Object, ByRef TempUserCode As Object,
                                         ByVal SoilCase1 As Integer, ByRef EchoString As String, ByVal DR_Side As Integer, ByVal UseStandardFactorB As Boolean, ByVal StandardFactor As Double) As Double
        Throw New NotImplementedException
    End Function

    Public Function LoadFactor_UniformAreaSurcharge(ByVal MyN As Integer, ByRef U As Object, ByVal MyIndex As Integer, ByRef DS As DesignSection, ByRef ST As Object, ByRef TempUserCode As Object,
                                                    ByVal SoilCase1 As Integer, ByRef EchoString As String, ByVal DR_Side As Integer, ByVal UseStandardFactorB As Boolean, ByVal StandardFactor As Double) As Double
        Throw New NotImplementedException
    End Function

    Public Function LoadFactor_Vehicle(ByVal MyN As Integer, ByRef U As Object, ByVal MyIndex As Integer, ByRef DS As DesignSection, ByRef ST As Object, ByRef TempUserCode As Object,
                                       ByVal SoilCase1 As Integer, ByRef EchoString As String, ByVal DR_Side As Integer, ByVal UseStandardFactorB As Boolean, ByVal StandardFactor As Double) As Double
        Throw New NotImplementedException
    End Function

End Module
