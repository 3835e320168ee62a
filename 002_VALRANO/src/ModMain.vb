''' <summary>
''' Program-wide state of VALRANO: start-up globals, licence/feature flags, the common structures
''' (Dpoint, UnitConversion, CustomPressureEnvelope, ToleranceLimits) and the shared helpers that
''' the modules call unqualified. Sub Main (the start) is written in its own piece of this module.
''' SoilSpring is declared in ModMain.SoilSpring.vb (Partial Module).
''' </summary>
Partial Module ModMain

    ' ---------------------------------------------------------------- start-up globals
    Public ParentDirectory As String = AppDomain.CurrentDomain.BaseDirectory.TrimEnd(IO.Path.DirectorySeparatorChar) & IO.Path.DirectorySeparatorChar   ' program folder, ends with the path separator
    Public MyProgName As String = "VALRANO"
    Public MyVersion As Double = 1.0
    Public TemporaryFilesDirectory As String = "TempFiles\"
    Public WriteTemporaryFilesInMyDocuments As Boolean = False
    Public RunInSilentMode As Boolean = False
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
    ''' <summary>Wall section types (Wall.WallType) that the calculation tests by name.</summary>
    Public Enum WallGlobals
        BoredPile = 3       ' concrete (bored, cast-in-place) piles
    End Enum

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
        Public D As Double      ' small section dimension (thickness, bar size): as Dx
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
                    .UnitS = "ksf" : .UnitC = "psf" : .UnitQ = "psi" : .UnitFy = "ksi" : .UnitE = "ksi" : .UnitA = "in2"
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
                    .UnitS = "kPa" : .UnitC = "kPa" : .UnitQ = "kN/cm2" : .UnitFy = "kN/cm2" : .UnitE = "kN/cm2" : .UnitA = "cm2"
                    .UnitSxx = "cm3" : .UnitI = "cm4" : .UnitWL = "kN/m" : .UnitWDL = "kg/m" : .UnitgMat = "kN/m3" : .UnitDS = "kN/m3"
                    .ConvDX = 0.01 : .ConvFY = 1.0# : .ConvE = 10000.0# : .ConvG = 1.0# : .ConvC = 1.0# : .ConvWLtoF = 0.00980665
                    .RoundF = 1 : .RoundM = 1 : .RoundDX = 1 : .RoundA = 1 : .RoundIX = 0 : .RoundSX = 0
            End Select
            ' derived factors
            .ConvLD = 1.0# / .ConvDX        ' length to section dimension
            .ConvDC = .ConvDX               ' bar spacing is given in the section dimension unit
            .ConvEA = .ConvLD * .ConvLD     ' E*I in UnitE*UnitI times ConvE / ConvEA is force*UnitD^2 (kN-cm2 in SI), as the wall deflections integrate in UnitD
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

    ''' <summary>Copies every public field of A into B (same type); arrays are copied, not shared.</summary>
    Friend Sub CopyPublicFields(ByVal A As Object, ByRef B As Object)
        ' A boxed structure is written through a ValueType reference: handed on as Object it would be copied first.
        Dim Target As ValueType = TryCast(B, ValueType)
        For Each Fi As Reflection.FieldInfo In A.GetType().GetFields(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance)
            If Fi.IsInitOnly OrElse Fi.IsLiteral Then Continue For
            Dim V As Object = Fi.GetValue(A)
            Dim Arr As Array = TryCast(V, Array)
            If Arr IsNot Nothing Then V = Arr.Clone()
            If Target IsNot Nothing Then Fi.SetValue(Target, V) Else Fi.SetValue(B, V)
        Next
        If Target IsNot Nothing Then B = Target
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
    ''' <summary>
    ''' The soil at point (X, Y) of stage MyN (see SoilIndexAt_XYZ), as a copy of MySoils. With
    ''' ApplyCode the code factors of TempUserCode (case 0) are applied to the strengths of a soil
    ''' that takes part in variation: c / F_C, Su / F_Su and tan(FR) / F_Fr.
    ''' </summary>
    Public Function SoilAt_XYZ(ByVal MyN As Integer, ByVal X As Double, ByVal Y As Double, ByRef ST As Object, ByRef MyB As Object, ByRef MyW As Object,
                               ByRef MySoils() As Soil, ByRef TempUserCode As Object, ByVal ApplyCode As Boolean, ByRef DS As DesignSection,
                               ByRef UseCustomLine As Object, ByRef UseSlopeCode As Object, ByRef A3 As Object, ByRef Slabs As Object, ByRef P3 As Project3D_Deep) As Soil
        Dim Custom As Boolean = If(TypeOf UseCustomLine Is Boolean, CBool(UseCustomLine), DS IsNot Nothing AndAlso DS.UseCustomLineMode)
        Return SoilCopyAt(MyN, X, Y, TryCast(MyB, Boring), DS, Custom, MySoils, TempUserCode, ApplyCode, P3)
    End Function

    Public Function SoilAt_XYZ(ByVal MyN As Integer, ByVal X As Double, ByVal Y As Double, ByRef DS As DesignSection, ByRef MyB As Object,
                               ByRef MySoils() As Soil, ByRef TempUserCode As Object, ByVal ApplyCode As Boolean, ByVal UseCustomLineMode As Boolean,
                               Optional ByVal B1 As Boolean = False, Optional ByVal B2 As Boolean = False, Optional ByRef Slabs As Object = Nothing, Optional ByRef P3 As Project3D_Deep = Nothing) As Soil
        Return SoilCopyAt(MyN, X, Y, TryCast(MyB, Boring), DS, UseCustomLineMode, MySoils, TempUserCode, ApplyCode, P3)
    End Function

    Private Function SoilCopyAt(ByVal MyN As Integer, ByVal X As Double, ByVal Y As Double, ByVal MyB As Boring, ByVal DS As DesignSection, ByVal UseCustomLineMode As Boolean,
                                ByVal MySoils() As Soil, ByVal TempUserCode As Object, ByVal ApplyCode As Boolean, ByVal P3 As Project3D_Deep) As Soil
        Dim i As Integer = SoilIndexAtPoint(MyN, X, Y, MyB, DS, UseCustomLineMode, MySoils, P3)
        If MySoils Is Nothing OrElse MySoils.Length = 0 Then Return Nothing
        i = Math.Max(0, Math.Min(i, MySoils.GetUpperBound(0)))
        Dim S As New Soil
        MySoils(i).CopyTo(S)
        If ApplyCode AndAlso TempUserCode IsNot Nothing AndAlso S.UseInVariation Then
            Dim K As Object = TempUserCode.S(0)
            If K.F_C > 0 Then S.C /= K.F_C
            If K.F_Su > 0 Then S.Su /= K.F_Su
            If K.F_Fr > 0 Then S.FR = Math.Atan(Math.Tan(S.FR * Math.PI / 180.0#) / K.F_Fr) * 180.0# / Math.PI
        End If
        Return S
    End Function

    ''' <summary>
    ''' Index (in the soil list) of the soil at point (X, Y) of stage MyN: the layer of the boring
    ''' (or, in custom line mode, of the boring that the layer lines of DS make at X) that holds
    ''' elevation Y, after the soil zones of DS active at that stage are spliced in. Points above
    ''' the first layer take its soil.
    ''' </summary>
    Friend Function SoilIndexAtPoint(ByVal MyN As Integer, ByVal X As Double, ByVal Y As Double, ByVal MyB As Boring, ByVal DS As DesignSection, ByVal UseCustomLineMode As Boolean,
                                     ByVal MySoils() As Soil, ByVal P3 As Project3D_Deep) As Integer
        Dim B As Boring = BoringAtX(MyN, X, MyB, DS, UseCustomLineMode, MySoils, P3)
        If B.MyLayers.Count < 2 Then Return 1
        Dim k As Integer = Math.Max(1, B.LayerIndexAtEL(Y))
        Return B.MyLayers(k).LayerIndx
    End Function

    ''' <summary>The boring at X for stage MyN (a new boring: MyB or the layer-line boring, with the active soil zones spliced in).</summary>
    Friend Function BoringAtX(ByVal MyN As Integer, ByVal X As Double, ByVal MyB As Boring, ByVal DS As DesignSection, ByVal UseCustomLineMode As Boolean,
                              ByVal MySoils() As Soil, ByVal P3 As Project3D_Deep) As Boring
        Dim B As New Boring(True)
        If UseCustomLineMode AndAlso DS IsNot Nothing AndAlso DS.LayerLines.Count > 0 Then
            DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, X, DS, B, MySoils, P3)
        Else
            If MyB Is Nothing AndAlso DS IsNot Nothing AndAlso P3 IsNot Nothing AndAlso DS.BoringIndex >= 0 AndAlso DS.BoringIndex < P3.Borings.Count Then MyB = P3.Borings(DS.BoringIndex)
            If MyB IsNot Nothing Then MyB.CopyTo(B)
        End If
        If DS IsNot Nothing AndAlso DS.SoilZones IsNot Nothing Then
            For Each Z As MOD_SoilZone.SoilZone In DS.SoilZones
                Z.ModifyBoring(B, MyN, X, MySoils)
            Next
        End If
        Return B
    End Function

    Public Function SoilIndexAt_XYZ(ByVal MyN As Integer, ByVal X As Double, ByVal Y As Double, ByRef ST As Object, ByRef MyB As Object, ByRef MyW As Object,
                                    ByRef DS As DesignSection, ByVal UseCustomLineMode As Boolean, ByRef MySoils() As Soil, ByRef P3 As Project3D_Deep) As Integer
        Return SoilIndexAtPoint(MyN, X, Y, TryCast(MyB, Boring), DS, UseCustomLineMode, MySoils, P3)
    End Function

    Public Function SoilIndexAt_XYZ(ByVal MyN As Integer, ByVal X As Double, ByVal Y As Double, ByRef MyB As Object,
                                    ByRef DS As DesignSection, ByVal UseCustomLineMode As Boolean, ByRef MySoils() As Soil, ByRef P3 As Project3D_Deep) As Integer
        Return SoilIndexAtPoint(MyN, X, Y, TryCast(MyB, Boring), DS, UseCustomLineMode, MySoils, P3)
    End Function

    ''' <summary>Layer (1..N) of the boring of the section at X (see BoringAtX) that holds elevation Y; 1 above the first layer.</summary>
    Public Function LayerAt_XYZ(ByVal X As Double, ByVal X2 As Double, ByVal Y As Double, ByRef ST As Object, ByRef ZeroSurface As Object, ByRef Winst As Object,
                                ByRef DS As DesignSection, ByVal UseCustomLineMode As Boolean, ByRef MySoils() As Soil, ByRef P3 As Project3D_Deep) As Integer
        Dim B As Boring = BoringAtX(0, X, Nothing, DS, UseCustomLineMode, MySoils, P3)
        Return Math.Max(1, B.LayerIndexAtEL(Y))
    End Function

    ' ---------------------------------------------------------------- stages, supports, loads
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

    ''' <summary>As above; the surfaces are those of the section's own stages (Staging is DS.Staging).</summary>
    Public Sub AdjustSurfaceSurcharge(ByRef MySur As Surcharge, ByRef Staging As List(Of MOD_StageHolders.StageHolder), ByRef DS As DesignSection)
        AdjustSurfaceSurcharge(MySur, DS)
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


    Private ReadOnly SupportStageParameters() As String = {"IsActive", "Prestress", "IsPrestressed", "IsFixedatWall", "IsFixedatEnd", "Temperature", "ThermalE", "PaccidentH", "PaccidentY", "wL"}
    Private ReadOnly SupportStageResults() As String = {"Fx", "FxST", "FxEND", "FxBasic", "Flat", "StressCheck", "StressCheckSTR", "StressCheckGEO", "PultSTR", "PultGEO", "PallSTR", "PallGEO", "Pult", "Pall", "M", "RStop", "RSbot", "ResultsExist", "MyXML", "FEMres"}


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

    ''' <summary>
    ''' The ground between two walls is the left surface of the right wall (S) and the right surface
    ''' of the left wall (Sprev). For every stage the right surface of Sprev is rebuilt from the left
    ''' surface of S: it keeps its first point (at the face of the left wall) and takes the points of
    ''' S beyond it.
    ''' </summary>
    Public Sub CopyStageSurfaceLeftSideToRight(ByRef S As List(Of Stage), ByRef Sprev As List(Of Stage))
        Dim n As Integer = Math.Min(S.Count, Sprev.Count) - 1
        For k As Integer = 0 To n
            Dim L() As Dpoint = S(k).SurfaceL
            Dim R() As Dpoint = Sprev(k).SurfaceR
            If L Is Nothing OrElse L.Length = 0 OrElse R Is Nothing OrElse R.Length = 0 Then Continue For
            Dim P As New List(Of Dpoint)
            Dim P0 As Dpoint = R(0)
            P0.Y = GroundELatX(S(k), P0.X)
            P.Add(P0)
            For Each Q As Dpoint In L
                If Q.X > P0.X Then P.Add(Q)
            Next
            If P.Count = 1 Then P.Add(L(L.GetUpperBound(0)))
            Sprev(k).SurfaceR = P.ToArray()
        Next
    End Sub

    ''' <summary>
    ''' Rechecks the ground surfaces of every wall of the section against its wall and its
    ''' neighbours, and keeps the outer ends of the model at the project limits (MyI.Left/Right).
    ''' </summary>
    Public Sub Recheck_Stages(ByRef MyI As ProjectInformation, ByRef DS As DesignSection, ByRef P3 As Project3D_Deep)
        Dim nW As Integer = DS.Staging.Count - 1
        For w As Integer = 0 To nW
            Dim LeftW As WallInstance = If(w > 0, DS.Staging(w - 1).MyWall, Nothing)
            Dim RightW As WallInstance = If(w < nW, DS.Staging(w + 1).MyWall, Nothing)
            Recheck_StagePoints_OneWall(DS.Staging(w).S, DS.Staging(w).MyWall, LeftW, RightW, P3.WallSections)
        Next
        If nW < 0 Then Exit Sub
        For Each ST As Stage In DS.Staging(0).S
            If MyI.Left < ST.SurfaceL(0).X Then ST.SurfaceL(0).X = MyI.Left
        Next
        For Each ST As Stage In DS.Staging(nW).S
            Dim u As Integer = ST.SurfaceR.GetUpperBound(0)
            If MyI.Right > ST.SurfaceR(u).X Then ST.SurfaceR(u).X = MyI.Right
        Next
    End Sub

    ''' <summary>Puts the ground surfaces of every stage on the faces of the wall (see Recheck_StagePoints_OneWall).</summary>
    Public Sub Recheck_StagePoints(ByRef S As List(Of Stage), ByRef MyWall As WallInstance, ByRef WallSections() As Wall)
        Recheck_StagePoints_OneWall(S, MyWall, Nothing, Nothing, WallSections)
    End Sub

    ''' <summary>
    ''' For every stage: the left surface ends at the wall (X), the right surface starts at the
    ''' other face (X + W); with a neighbouring wall on the left (LeftWall) the left surface starts
    ''' at its right face, and with one on the right (RightWall) the right surface ends at its left
    ''' face. Points that fall on the wrong side of these limits are removed, and each surface keeps
    ''' at least two points.
    ''' </summary>
    Public Sub Recheck_StagePoints_OneWall(ByRef S As List(Of Stage), ByRef MyWall As WallInstance, ByRef LeftWall As WallInstance, ByRef RightWall As WallInstance, ByRef WallSections() As Wall)
        If S Is Nothing OrElse MyWall Is Nothing Then Exit Sub
        Dim Xl As Double = MyWall.X
        Dim Xr As Double = MyWall.X + MyWall.W()
        For Each ST As Stage In S
            If ST.SurfaceL Is Nothing OrElse ST.SurfaceL.Length = 0 Then ReDim ST.SurfaceL(1) : ST.SurfaceL(0).X = Xl - MyWall.L : ST.SurfaceL(0).Y = MyWall.Top : ST.SurfaceL(1).Y = MyWall.Top
            If ST.SurfaceR Is Nothing OrElse ST.SurfaceR.Length = 0 Then ReDim ST.SurfaceR(1) : ST.SurfaceR(1).X = Xr + MyWall.L : ST.SurfaceR(0).Y = MyWall.Top : ST.SurfaceR(1).Y = MyWall.Top
            ' left surface: ... -> wall
            Dim L As New List(Of Dpoint)(ST.SurfaceL)
            Dim Lend As Dpoint = L(L.Count - 1) : Lend.X = Xl
            L.RemoveAt(L.Count - 1)
            L.RemoveAll(Function(P) P.X >= Xl)
            If LeftWall IsNot Nothing Then
                Dim X0 As Double = LeftWall.X + LeftWall.W()
                L.RemoveAll(Function(P) P.X <= X0)
                Dim P0 As Dpoint : P0.X = X0 : P0.Y = If(L.Count > 0, L(0).Y, Lend.Y)
                L.Insert(0, P0)
            End If
            L.Add(Lend)
            If L.Count < 2 Then Dim Pa As Dpoint = Lend : Pa.X = Xl - MyWall.L : L.Insert(0, Pa)
            ST.SurfaceL = L.ToArray()
            ' right surface: wall -> ...
            Dim R As New List(Of Dpoint)(ST.SurfaceR)
            Dim Rst As Dpoint = R(0) : Rst.X = Xr
            R.RemoveAt(0)
            R.RemoveAll(Function(P) P.X <= Xr)
            If RightWall IsNot Nothing Then
                Dim X1 As Double = RightWall.X
                R.RemoveAll(Function(P) P.X >= X1)
                Dim P1 As Dpoint : P1.X = X1 : P1.Y = If(R.Count > 0, R(R.Count - 1).Y, Rst.Y)
                R.Add(P1)
            End If
            R.Insert(0, Rst)
            If R.Count < 2 Then Dim Pb As Dpoint = Rst : Pb.X = Xr + MyWall.L : R.Add(Pb)
            ST.SurfaceR = R.ToArray()
        Next
    End Sub

    ''' <summary>Puts every support (a list of supports or one support) on the excavation face of its wall.</summary>
    Public Sub Recheck_SupportCoord(ByRef MySupports As Object, ByRef S As List(Of Stage), ByRef DS As DesignSection, ByRef P3 As Project3D_Deep)
        Dim L As IList = TryCast(MySupports, IList)
        If L Is Nothing Then L = New List(Of Object) From {MySupports}
        For Each Sp As Object In L
            If Sp Is Nothing Then Continue For
            Dim w As Integer = Sp.WallIndex
            If w < 0 OrElse w >= DS.Staging.Count Then w = 0
            Dim Sw As List(Of Stage) = If(w = 0 AndAlso S IsNot Nothing, S, DS.Staging(w).S)
            If Sw.Count > 0 AndAlso Sw(0).SurfaceR IsNot Nothing Then Sp.X = Sw(0).SurfaceR(0).X
        Next
    End Sub

    ''' <summary>
    ''' A support that runs from its wall to another wall of the section (a strut) gets the clear
    ''' distance between the two walls as free length and no fixed length.
    ''' </summary>
    Public Sub Recheck_SupportLengths(ByRef MySupports As Object, ByRef S As List(Of Stage), ByRef MyI As ProjectInformation, ByRef DS As DesignSection, ByRef P3 As Project3D_Deep)
        Dim L As IList = TryCast(MySupports, IList)
        If L Is Nothing Then L = New List(Of Object) From {MySupports}
        For Each Sp As Object In L
            If Sp Is Nothing Then Continue For
            Dim w1 As Integer = Sp.WallIndex, w2 As Integer = Sp.WallIndexEnd
            If w2 < 0 OrElse w2 = w1 OrElse w1 < 0 OrElse w1 >= DS.Staging.Count OrElse w2 >= DS.Staging.Count Then Continue For
            Dim Wa As WallInstance = DS.Staging(Math.Min(w1, w2)).MyWall
            Dim Wb As WallInstance = DS.Staging(Math.Max(w1, w2)).MyWall
            Sp.Lfree = Math.Round(Math.Abs(Wb.X - (Wa.X + Wa.W())), 3)
            Sp.Lfix = 0
        Next
    End Sub

    ''' <summary>Marks the slope stability results of every stage of the section as not calculated.</summary>
    Public Sub ResetCalculatedDesignSectionSlope(ByRef DS As DesignSection)
        If DS Is Nothing Then Exit Sub
        For Each H As MOD_StageHolders.StageHolder In DS.Staging
            For Each ST As Stage In H.S
                ST.SlopeStabIsCalculated = False
            Next
        Next
        DS.UpdateBitmapsNow = True
    End Sub

    ''' <summary>Stage i: every wall takes the lined-excavation water setting of the first wall.</summary>
    Public Sub Pass_LiningBooleansOnModel(ByRef DS As DesignSection, ByVal i As Integer)
        If DS.Staging.Count = 0 OrElse i < 0 OrElse i >= DS.Staging(0).S.Count Then Exit Sub
        Dim W0 As GroundWaterStageData = DS.Staging(0).S(i).Water
        For w As Integer = 1 To DS.Staging.Count - 1
            If i >= DS.Staging(w).S.Count Then Continue For
            With DS.Staging(w).S(i).Water
                .UseLining = W0.UseLining
                If W0.UseLining Then .Type = W0.Type : .Z = Math.Max(.Z, .Zexc) : .Zexc = .Z
            End With
        Next
    End Sub

    ''' <summary>
    ''' Capacity checks of the supports active at stage MyN (see UpdateSingleSupportDesign).
    ''' </summary>
    Public Sub Update_SupportDesign(ByVal MyN As Integer, ByRef MySupports As Object, ByRef MyWall As Object, ByRef MyB As Object, ByVal MyU As Integer, ByRef MySoils() As Soil,
                                    ByRef TempUserCode As Object, ByRef DS As DesignSection, ByVal DSindex As Integer, ByVal UseCustomLineMode As Boolean,
                                    ByVal ActA As Boolean, ByRef EchoS As String, ByVal MySpaceS As String, ByRef P3 As Project3D_Deep)
        Dim L As IList = TryCast(MySupports, IList)
        If L Is Nothing Then L = New List(Of Object) From {MySupports}
        For Each Sp As Object In L
            If Sp Is Nothing Then Continue For
            UpdateSingleSupportDesign(Sp, MyN, MyWall, MyB, MyU, MySoils, TempUserCode, DS, DSindex, UseCustomLineMode, ActA, EchoS, MySpaceS, P3)
        Next
    End Sub

    ''' <summary>
    ''' Capacity checks of one support at stage MyN from its force and its allowable capacities:
    ''' StressCheckSTR = |Fx| / PallSTR (structural), StressCheckGEO = |Fx| / PallGEO (ground), and
    ''' StressCheck the larger of the two. A support that is not active, or has no capacity of a
    ''' kind, gets 0 for that check. One line per support is added to EchoS.
    ''' </summary>
    Public Sub UpdateSingleSupportDesign(ByRef MySupport As Object, ByVal MyN As Integer, ByRef MyWall As Object, ByRef MyB As Object, ByVal MyU As Integer, ByRef MySoils() As Soil,
                                         ByRef TempUserCode As Object, ByRef DS As DesignSection, ByVal DSindex As Integer, ByVal UseCustomLineMode As Boolean,
                                         ByVal UseSlopeCodeB As Boolean, ByRef EchoS As String, ByVal MySpaceS As String, ByRef P3 As Project3D_Deep)
        Dim Sp As Object = MySupport
        If Sp Is Nothing Then Exit Sub
        Dim Active As Boolean = False
        Try
            Active = CBool(Sp.IsActive(MyN))
        Catch ex As Exception
            Exit Sub
        End Try
        Dim F As Double = 0, Cs As Double = 0, Cg As Double = 0
        If Active Then
            ' The checks of the support fill its capacities: a tieback's tendon and pull-out, a strut's section.
            Dim SN As New MOD_Supports.Support_New
            Select Case CInt(Sp.Type)
                Case MOD_Supports.SupportType.Tieback
                    Dim RfR As Double = 1, RstR As Double = 1, FusLK As Double = 1
                    Dim St As Stage = DS.Staging(0).S(Math.Min(MyN, DS.GetNumberOfStages))
                    ' as the 3D tiebacks: a failure while reading the soil-code factors leaves them at 1
                    Try
                        If St.UseMultipleCodes Or St.SoilCode_Use Then
                            RfR = TempUserCode.S(0).F_Qskin
                            FusLK = TempUserCode.PileR(2).GammaB(0) : RstR = TempUserCode.PileR(2).GammaST(0)
                        End If
                    Catch ex As Exception
                    End Try
                    SN.PerformTiebackChecks(Sp, CInt(Sp.Index), MyN, DS, RfR, TempUserCode, False, 1.0#, RstR, FusLK, MyWall, MySoils, MyB, UseCustomLineMode, "", "", EchoS, P3)
                Case MOD_Supports.SupportType.Strut, MOD_Supports.SupportType.Raker
                    SN.PerformStrutSTRchecks(Sp, MyN, CInt(Sp.Index), DS, False, 1.0#, P3)
            End Select
            F = Math.Abs(CDbl(Sp.Fx(MyN)))
            Dim Ps As Double = CDbl(Sp.PallSTR(MyN)), Pg As Double = CDbl(Sp.PallGEO(MyN))
            If Ps > 0 Then Cs = F / Ps
            If Pg > 0 Then Cg = F / Pg
        End If
        Sp.StressCheckSTR(MyN) = Math.Round(Cs, 3)
        Sp.StressCheckGEO(MyN) = Math.Round(Cg, 3)
        Sp.StressCheck(MyN) = Math.Round(Math.Max(Cs, Cg), 3)
        If Active Then
            EchoS &= MySpaceS & "Support " & CStr(Sp.Index) & ": F= " & Math.Round(F, 2) & ", structural check= " & Math.Round(Cs, 3) & ", geotechnical check= " & Math.Round(Cg, 3) & vbCrLf
        End If
    End Sub

    ' ---------------------------------------------------------------- surcharge load factors
    ''' <summary>
    ''' Load factor of a surface load at X for stage ST (see SurchargeLoadFactor). The line, strip,
    ''' point, area and vehicle loads are variable loads.
    ''' </summary>
    Public Function LoadFactor_LineLoad(ByVal MyN As Integer, ByRef MyL As Object, ByVal iL As Integer, ByRef DS As DesignSection, ByRef ST As Object, ByRef TempUserCode As Object,
                                        ByVal SoilCase1 As Integer, ByRef EchoString As String, ByVal DR_Side As Integer, ByVal UseStandardFactorB As Boolean, ByVal StandardFactor As Double, ByVal MySpaceS As String) As Double
        Return SurchargeLoadFactor(CDbl(MyL.X), ST, TempUserCode, DR_Side, UseStandardFactorB, StandardFactor, EchoString, MySpaceS, "Line load " & iL)
    End Function

    ''' <summary>
    ''' UseStandardFactorB gives StandardFactor. Otherwise, when the stage applies a soil code, the
    ''' variable-load factor of the code case in use (TempUserCode case 0): F_LV for a load on the
    ''' driving side (DR_Side -1 = left of the wall, 1 = right), F_LVfavor on the other side; 1
    ''' without a code.
    ''' The reason is added to EchoString.
    ''' </summary>
    Friend Function SurchargeLoadFactor(ByVal X As Double, ByVal ST As Object, ByVal TempUserCode As Object, ByVal DR_Side As Integer, ByVal UseStandardFactorB As Boolean,
                                        ByVal StandardFactor As Double, ByRef EchoString As String, ByVal MySpaceS As String, ByVal LoadName As String) As Double
        If UseStandardFactorB Then
            EchoString &= MySpaceS & LoadName & ": standard load factor " & StandardFactor & vbCrLf
            Return StandardFactor
        End If
        Dim UsesCode As Boolean = False
        Try
            UsesCode = TempUserCode IsNot Nothing AndAlso ST IsNot Nothing AndAlso CBool(ST.SoilCode_Use) AndAlso TempUserCode.S IsNot Nothing
        Catch ex As Exception
            UsesCode = False
        End Try
        If Not UsesCode Then
            EchoString &= MySpaceS & LoadName & ": no code factor, LF = 1" & vbCrLf
            Return 1.0#
        End If
        Dim Xwall As Double = X
        Try
            Xwall = ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).X
        Catch ex As Exception
        End Try
        ' DR_Side -1 (or 0): the ground is retained on the left of the wall; 1: on the right
        Dim OnDrivingSide As Boolean = If(X <= Xwall, DR_Side <= 0, DR_Side > 0)
        Dim K As Object = TempUserCode.S(0)
        Dim LF As Double
        If OnDrivingSide Then
            LF = K.F_LV
            EchoString &= MySpaceS & LoadName & ": variable load on the driving side, LF = F_LV = " & LF & vbCrLf
        Else
            LF = K.F_LVfavor
            EchoString &= MySpaceS & LoadName & ": variable load on the resisting side, LF = F_LVfavor = " & LF & vbCrLf
        End If
        If LF <= 0 Then LF = 1.0#
        Return LF
    End Function

    Public Function LoadFactor_StripSurcharge(ByVal MyN As Integer, ByRef MyS As Object, ByVal iSur As Integer, ByRef DS As DesignSection, ByRef ST As Object, ByRef TempUserCode As Object,
                                              ByVal SoilCase1 As Integer, ByRef EchoString As String, ByVal DR_Side As Integer, ByVal UseStandardFactorB As Boolean, ByVal StandardFactor As Double,
                                              ByVal MySpaceS As String, ByVal OptRecordXML As Boolean, ByRef MyXML As Object) As Double
        Dim Xm As Double = 0.5 * (CDbl(MyS.X(0)) + CDbl(MyS.X(1)))
        Dim Echo As String = ""
        Dim LF As Double = SurchargeLoadFactor(Xm, ST, TempUserCode, DR_Side, UseStandardFactorB, StandardFactor, Echo, MySpaceS, "Strip surcharge " & iSur)
        EchoString &= Echo
        If OptRecordXML AndAlso MyXML IsNot Nothing Then MyXML.Add_SimpleText(Echo.Trim)
        Return LF
    End Function

    Public Function LoadFactor_PointLoad(ByVal MyN As Integer, ByRef U As Object, ByVal MyIndex As Integer, ByRef DS As DesignSection, ByRef ST As Object, ByRef TempUserCode As Object,
                                         ByVal SoilCase1 As Integer, ByRef EchoString As String, ByVal DR_Side As Integer, ByVal UseStandardFactorB As Boolean, ByVal StandardFactor As Double) As Double
        Return SurchargeLoadFactor(DS.GetProjectedXCoordinateToDSlocalXaxis(U.X, U.Y), ST, TempUserCode, DR_Side, UseStandardFactorB, StandardFactor, EchoString, "", "Point load " & MyIndex)
    End Function

    Public Function LoadFactor_UniformAreaSurcharge(ByVal MyN As Integer, ByRef U As Object, ByVal MyIndex As Integer, ByRef DS As DesignSection, ByRef ST As Object, ByRef TempUserCode As Object,
                                                    ByVal SoilCase1 As Integer, ByRef EchoString As String, ByVal DR_Side As Integer, ByVal UseStandardFactorB As Boolean, ByVal StandardFactor As Double) As Double
        Return SurchargeLoadFactor(DS.GetProjectedXCoordinateToDSlocalXaxis(U.X(0), U.Y(0)), ST, TempUserCode, DR_Side, UseStandardFactorB, StandardFactor, EchoString, "", "Area surcharge " & MyIndex)
    End Function

    Public Function LoadFactor_Vehicle(ByVal MyN As Integer, ByRef U As Object, ByVal MyIndex As Integer, ByRef DS As DesignSection, ByRef ST As Object, ByRef TempUserCode As Object,
                                       ByVal SoilCase1 As Integer, ByRef EchoString As String, ByVal DR_Side As Integer, ByVal UseStandardFactorB As Boolean, ByVal StandardFactor As Double) As Double
        Return SurchargeLoadFactor(DS.GetProjectedXCoordinateToDSlocalXaxis(U.X(MyN), U.Y(MyN)), ST, TempUserCode, DR_Side, UseStandardFactorB, StandardFactor, EchoString, "", "Vehicle " & MyIndex)
    End Function

End Module
