''' <summary>
''' Concrete design codes, the rebar catalogue and the reinforced-concrete section formulas
''' (flexure, axial, shear) used by the wall, slab and support checks.
''' Units follow the project unit system MyU (1 US: kip, ft, in, ksi; 2 and up metric: kN, m,
''' cm, MPa); section dimensions and bar data are in the section units (in or cm).
''' </summary>
Module MOD_Concrete

    ''' <summary>A concrete design code: its strength reduction (phi) or partial (gamma) factors
    ''' and the options that select the code's formulas.</summary>
    Public Class ConcreteCode
        Public Name As String = ""
        Public Index As Integer
        Public IsACI As Boolean
        Public IsEC2 As Boolean
        Public IsAS3600 As Boolean
        ''' <summary>Uses partial factors on materials (gamma) rather than phi factors.</summary>
        Public UsesGamma As Boolean
        ''' <summary>Phi factors: bending, shear, compression with ties, with spirals, plain concrete.</summary>
        Public Fb As Double = 0.9
        Public Fv As Double = 0.75
        Public Fa As Double = 0.65
        Public FaSpriral As Double = 0.75
        Public Fc_Plain As Double = 0.6
        ''' <summary>Partial factors and long-term coefficients (EC2).</summary>
        Public gConc As Double = 1.5
        Public gSteel As Double = 1.15
        Public acc As Double = 0.85
        Public accBending As Double = 0.85
        Public kt As Double = 0.85
        ''' <summary>Steel strain at the tension-controlled limit.</summary>
        Public eTension As Double = 0.005
        ''' <summary>Maximum cot(theta) of the strut angle in variable-angle shear design.</summary>
        Public cot_th As Double = 2.5
        Public FS_Dead As Double = 1.2
        Public FS_Live As Double = 1.6
        Public Crack_AllowWidth_ShortTerm As Double = 0.3
        Public Crack_AllowWidth_LongTerm As Double = 0.2
        Public UseDeepShearCodes As Boolean

        Public Function Return_gammaSteel(ByVal Fy As Double, ByRef MyI As ProjectInformation) As Double
            If UsesGamma Then Return gSteel
            Return 1.0#
        End Function

        Public Function ExamineIfHighSeismicApplies(ByRef DS As DesignSection, ByRef S As Stage) As Boolean
            ' A stage with seismic loads at a horizontal acceleration of 0.15 g or more (a high
            ' seismic design category) calls for the seismic detailing checks.
            If S Is Nothing Then Return False
            Return S.EQ_Use AndAlso Math.Abs(S.EQ_ax) >= 0.15
        End Function

        Public Sub ExamineWallShearSpacing(ByRef MyW As Wall, ByRef MyI As ProjectInformation, ByRef CheckSpacing As Boolean, ByRef CC As ConcreteCode, ByRef Wres As WallResults)
            ' In high seismic regions the hoops of every pile section stay within the smallest of
            ' d/4, six longitudinal bar diameters and 6 in (ACI 318 18.7.5.3); CheckSpacing returns
            ' whether all of them do.
            CheckSpacing = True
            If MyW Is Nothing OrElse MyW.Diaphragm Is Nothing Then Exit Sub
            Dim U As UnitConversion = If(MyI.UnitSystem >= 2, DetermineUnitConvertor(UnitConvert(MyI.UnitSystem - 1), UnitConvert(0)), UnitConvert(0))
            For Each S As MOD_ConcreteSections.ConcreteSection In MyW.Diaphragm
                If S Is Nothing Then Continue For
                Dim c As Double = If(S.RStop IsNot Nothing AndAlso S.RStop.Length > 0, S.RStop(0).C, 0)
                Dim d As Double = (S.H - c) * U.Dx
                Dim db As Double = S.ReturnMaxBar.D * U.Dx
                Dim smax As Double = Math.Min(d / 4.0#, 6.0#)
                If db > 0 Then smax = Math.Min(smax, 6 * db)
                Dim sp As Double = If(S.Sv > 0, S.Sv, S.Sh) * U.Dx
                If sp <= 0 OrElse sp > smax * 1.0001 Then CheckSpacing = False
            Next
        End Sub
    End Class

    ''' <summary>A reinforcing bar: name, diameter D and area Ast (section units), size
    ''' standard (1 US, 2 metric).</summary>
    Public Structure Rebar
        Public Name As String
        Public D As Double
        Public Ast As Double
        Public Standard As Integer
    End Structure

    ''' <summary>Concrete element kinds: linear members (beams, columns) and surfaces (slabs, walls).</summary>
    Public Enum CE_Type
        Linear = 0
        Surface = 2
    End Enum

    ''' <summary>Code families by ConcreteCode.Index (RCsolver code numbers).</summary>
    Public Enum CodeList
        Eurocode2 = 1
        AS_3600_fck = 23
        CSA = 26
        IRAM = 27
    End Enum

    ''' <summary>EC8 ductility classes: low, medium, high.</summary>
    Public Enum eDuctilityClass
        DCL = 0
        DCM = 1
        DCH = 2
    End Enum

    ''' <summary>The codes by RCsolver index and the bar list (in the section units of the starting
    ''' SI system); a change of units rebuilds the bars (ModifyAllRCsolverUnits).</summary>
    Public ConcreteCodes() As ConcreteCode = NewDefaultConcreteCodes()
    Public Rebars() As Rebar = NewDefaultRebars(2)

    ''' <summary>An item for the project's non-helical pile sections (Project3D.NonHelicalSections):
    ''' an independent copy of the concrete pile section C.</summary>
    Public Function addConcreteSectiontoNonhelical(ByRef C As MOD_ConcreteSections.ConcreteSection) As Object
        Dim S As New MOD_ConcreteSections.ConcreteSection(0)
        MOD_ConcreteSections.CopySections(C, S)
        Return S
    End Function

    ''' <summary>The default codes, indexed as RCsolver numbers them (Code_ACI_318 = 0 ... 
    ''' Code_ACI_318_2019 = 25). ACI and AS 3600 codes use strength reduction factors; the
    ''' Eurocodes use partial factors on the materials (their phi factors are 1/gamma_s for steel
    ''' and acc/gamma_c for plain concrete).</summary>
    Public Sub SetDefaultConcreteCodes()
        ConcreteCodes = NewDefaultConcreteCodes()
    End Sub

    Private Function NewDefaultConcreteCodes() As ConcreteCode()
        Dim Codes() As ConcreteCode
        Dim Names() As String = {"ACI 318-11", "EC2 General", "EC2 German", "EC2 Cyprus", "EC2 French", "EC2 Austrian", "EC2 Italian",
                                 "EC2 Netherlands", "EC2 Czech", "EC2 Belgium", "EC2 Slovakian", "EC2 Danish", "EC2 Finnish", "EC2 Swedish",
                                 "EC8 Greek", "EC8 Italian", "EC8 Austrian", "EC8 Bulgarian", "EC8 Cyprus", "EC8 Slovenian", "EC8 French",
                                 "EC2 Greek", "EC2 UK", "AS 3600", "CN", "ACI 318-19"}
        ReDim Codes(Names.GetUpperBound(0))
        For i As Integer = 0 To Names.GetUpperBound(0)
            Dim C As New ConcreteCode With {.Name = Names(i), .Index = i}
            Select Case i
                Case 0, 25 'ACI 318
                    C.IsACI = True
                    C.Fb = 0.9 : C.Fv = 0.75 : C.Fa = 0.65 : C.FaSpriral = 0.75 : C.Fc_Plain = 0.6
                    C.gConc = 1.0 : C.gSteel = 1.0 : C.acc = 0.85 : C.accBending = 0.85 : C.kt = 1.0
                    C.FS_Dead = 1.2 : C.FS_Live = 1.6 : C.eTension = 0.005
                Case 23 'AS 3600
                    C.IsAS3600 = True
                    C.Fb = 0.8 : C.Fv = 0.7 : C.Fa = 0.6 : C.FaSpriral = 0.6 : C.Fc_Plain = 0.6
                    C.gConc = 1.0 : C.gSteel = 1.0 : C.acc = 0.85 : C.accBending = 0.85 : C.kt = 1.0
                    C.FS_Dead = 1.2 : C.FS_Live = 1.5
                Case 24 'CN
                    C.UsesGamma = True
                    C.gConc = 1.4 : C.gSteel = 1.1 : C.acc = 1.0 : C.accBending = 1.0 : C.kt = 1.0
                    C.FS_Dead = 1.3 : C.FS_Live = 1.5
                Case Else 'Eurocodes
                    C.IsEC2 = True
                    C.UsesGamma = True
                    C.gConc = 1.5 : C.gSteel = 1.15
                    ' The recommended acc is 1.0; these annexes take 0.85.
                    Select Case i
                        Case 2, 5, 6, 9, 11, 12, 13, 15, 16, 22
                            C.acc = 0.85
                        Case Else
                            C.acc = 1.0
                    End Select
                    C.accBending = C.acc : C.kt = 1.0
                    C.FS_Dead = 1.35 : C.FS_Live = 1.5
                    C.cot_th = 2.5
            End Select
            If C.UsesGamma Then
                C.Fb = 1.0# / C.gSteel : C.Fv = 1.0# / C.gSteel : C.Fa = C.acc / C.gConc : C.FaSpriral = C.Fa
                C.Fc_Plain = C.acc / C.gConc
                C.eTension = 0.002
            End If
            Codes(i) = C
        Next
        Return Codes
    End Function

    ''' <summary>US bars #3 to #18 (standard 1) then metric bars 6 to 40 mm (standard 2), with
    ''' diameters and areas in the section units of unit system n (in, in2 for US).</summary>
    Public Sub SetUpAllDefaultRebars(ByRef R() As Rebar, ByRef n As Integer)
        R = NewDefaultRebars(n)
    End Sub

    Private Function NewDefaultRebars(ByVal n As Integer) As Rebar()
        Dim R() As Rebar
        Dim L As New List(Of Rebar)
        Dim USd() As Double = {0.375, 0.5, 0.625, 0.75, 0.875, 1.0, 1.128, 1.27, 1.41, 1.693, 2.257}
        Dim USa() As Double = {0.11, 0.2, 0.31, 0.44, 0.6, 0.79, 1.0, 1.27, 1.56, 2.25, 4.0}
        Dim USn() As String = {"#3", "#4", "#5", "#6", "#7", "#8", "#9", "#10", "#11", "#14", "#18"}
        For i As Integer = 0 To USd.GetUpperBound(0)
            L.Add(New Rebar With {.Name = USn(i), .D = USd(i), .Ast = USa(i), .Standard = 1})
        Next
        For Each B As Rebar In MetricBarsInInches()
            L.Add(B)
        Next
        R = L.ToArray
        If n >= 2 Then ConvertBars(R, DetermineUnitConvertor(UnitConvert(0), UnitConvert(n - 1)))
        Return R
    End Function

    ''' <summary>Only the metric bars (standard 2), in the section units of unit system MyU.</summary>
    Public Sub SetUpMETRICrebars(ByRef R() As Rebar, ByVal MyU As Integer)
        R = MetricBarsInInches().ToArray
        If MyU >= 2 Then ConvertBars(R, DetermineUnitConvertor(UnitConvert(0), UnitConvert(MyU - 1)))
    End Sub

    Private Function MetricBarsInInches() As List(Of Rebar)
        Dim L As New List(Of Rebar)
        For Each dmm As Integer In {6, 8, 10, 12, 14, 16, 18, 20, 22, 25, 28, 32, 36, 40}
            Dim d As Double = dmm / 25.4
            L.Add(New Rebar With {.Name = "Φ" & dmm, .D = d, .Ast = Math.PI * d ^ 2 / 4.0#, .Standard = 2})
        Next
        Return L
    End Function

    Private Sub ConvertBars(ByRef R() As Rebar, ByVal U As UnitConversion)
        For i As Integer = 0 To R.GetUpperBound(0)
            R(i).D *= U.Dx
            R(i).Ast *= U.A
        Next
    End Sub

    ''' <summary>The bar of the list with this name (a bar of that name with no size when none is).</summary>
    Public Function RebarFrom(ByRef R() As Rebar, ByVal Name As String) As Rebar
        If R IsNot Nothing Then
            For i As Integer = 0 To R.GetUpperBound(0)
                If String.Equals(R(i).Name, Name, StringComparison.OrdinalIgnoreCase) Then Return R(i)
            Next
        End If
        Return New Rebar With {.Name = Name}
    End Function

    ''' <summary>The bar of the list with the diameter closest to D.</summary>
    Public Function RebarFromDiameter(ByRef R() As Rebar, ByVal D As Double) As Rebar
        Dim Best As Integer = -1
        If R Is Nothing Then Return New Rebar With {.D = D}
        For i As Integer = 0 To R.GetUpperBound(0)
            If Best < 0 OrElse Math.Abs(R(i).D - D) < Math.Abs(R(Best).D - D) Then Best = i
        Next
        If Best < 0 Then Return New Rebar With {.D = D}
        Return R(Best)
    End Function

    ''' <summary>Fills the combo with the bar names of the size standard (0 all), diameters shown
    ''' with nDecimal decimals.</summary>
    Public Sub UploadARebarCBX(ByRef CBX As System.Windows.Forms.ComboBox, ByRef R() As Rebar, ByVal SizeStandard As Integer, ByVal nDecimal As Integer)
        CBX.Items.Clear()
        If R Is Nothing Then Exit Sub
        For i As Integer = 0 To R.GetUpperBound(0)
            If SizeStandard = 0 OrElse R(i).Standard = SizeStandard Then CBX.Items.Add(R(i).Name)
        Next
    End Sub

    Public Sub WriteRebarToXML(ByRef w As System.Xml.XmlWriter, ByVal Id As String, ByRef R As Rebar, ByVal ElementName As String)
        w.WriteStartElement(ElementName)
        w.WriteAttributeString("ID", Id)
        w.WriteAttributeString("Name", R.Name)
        w.WriteAttributeString("D", R.D.ToString(Globalization.CultureInfo.InvariantCulture))
        w.WriteAttributeString("Ast", R.Ast.ToString(Globalization.CultureInfo.InvariantCulture))
        w.WriteAttributeString("Standard", R.Standard.ToString(Globalization.CultureInfo.InvariantCulture))
        w.WriteEndElement()
    End Sub

    Public Sub ReadRebarXML(ByRef Node As System.Xml.XmlNode, ByRef R As Rebar)
        If Node Is Nothing OrElse Node.Attributes Is Nothing Then Exit Sub
        For Each A As System.Xml.XmlAttribute In Node.Attributes
            Select Case A.Name
                Case "Name" : R.Name = A.Value
                Case "D" : R.D = Double.Parse(A.Value, Globalization.CultureInfo.InvariantCulture)
                Case "Ast" : R.Ast = Double.Parse(A.Value, Globalization.CultureInfo.InvariantCulture)
                Case "Standard" : R.Standard = CInt(A.Value)
            End Select
        Next
    End Sub

    ''' <summary>Moment of inertia of a b x h rectangle about its centroid.</summary>
    Public Function I_rect(ByVal b As Double, ByVal h As Double) As Double
        Return b * h ^ 3 / 12.0#
    End Function

    ''' <summary>A copy of S in US units (in, in2, ksi) for unit system MyU.</summary>
    Private Function SectionInUS(ByRef S As MOD_ConcreteSections.ConcreteSection, ByVal MyU As Integer) As MOD_ConcreteSections.ConcreteSection
        Dim T As New MOD_ConcreteSections.ConcreteSection(0)
        S.Copy(T)
        If MyU >= 2 Then T.ModifyUnits(DetermineUnitConvertor(UnitConvert(MyU - 1), UnitConvert(0)), False)
        Return T
    End Function

    ''' <summary>Factor from US kip-ft (K.M) or kip (K.F) to unit system MyU.</summary>
    Private Function FromUS(ByVal MyU As Integer) As UnitConversion
        If MyU >= 2 Then Return DetermineUnitConvertor(UnitConvert(0), UnitConvert(MyU - 1))
        Return UnitConvert(0)
    End Function

    ''' <summary>Self weight of the section per unit length: area (section units, converted to
    ''' length units with ConvDX) times the unit weight Gamma.</summary>
    Public Function W_Slab(ByRef S As MOD_ConcreteSections.ConcreteSection, ByVal MyU As Integer, ByRef MyI As ProjectInformation, ByVal Gamma As Double) As Double
        Dim Ag As Double = S.Return_Area(False, MyI)
        Return Ag * MyI.ConvDX ^ 2 * Gamma
    End Function

    ''' <summary>Design flexural strength phiMn of a singly reinforced rectangle (ACI 318,
    ''' Whitney stress block): a = As fy / (0.85 f'c b), Mn = As fy (d - a/2), with d = H - c of
    ''' the tension bars, b = Bf (Tw when Bf is 0). OptTopInTension: the top bars (RStop) are in
    ''' tension, else the bottom bars (RSbot). Returned in the moment units of MyU (kip-ft US).</summary>
    Public Function Mn_Conc_Rect(ByRef S As MOD_ConcreteSections.ConcreteSection, ByVal OptTopInTension As Boolean, ByVal PhiB As Double, ByVal MyU As Integer) As Double
        Return Mu_RectConc(S, 0.0#, Not OptTopInTension, MyU, PhiB)
    End Function

    ''' <summary>Design flexural strength phiMn of a rectangle under axial compression P (force
    ''' units of MyU, compression positive): the tension bars yield and the stress block balances
    ''' As fy + P, a = (As fy + P) / (0.85 f'c b); Mn = As fy (d - a/2) + P (H/2 - a/2).
    ''' OptBotInTension: the bottom bars (RSbot) are in tension, else the top bars (RStop).</summary>
    Public Function Mu_RectConc(ByRef S As MOD_ConcreteSections.ConcreteSection, ByVal P As Double, ByVal OptBotInTension As Boolean, ByVal MyU As Integer, ByVal PhiB As Double) As Double
        Dim T As MOD_ConcreteSections.ConcreteSection = SectionInUS(S, MyU)
        Dim K As UnitConversion = FromUS(MyU)
        Dim Sets() As MOD_ConcreteSections.ReinforcementSet = If(OptBotInTension, T.RSbot, T.RStop)
        If Sets Is Nothing OrElse Sets.Length = 0 Then Return 0
        Dim Ast As Double = MOD_ConcreteSections.ConcreteSection.SetArea(Sets)
        Dim d As Double = T.H - Sets(0).C
        Dim b As Double = If(T.Bf > 0, T.Bf, T.Tw)
        If b <= 0 OrElse T.Fc <= 0 OrElse d <= 0 Then Return 0
        Dim Pus As Double = P / If(K.F <> 0, K.F, 1.0#)
        Dim C As Double = Ast * T.Fy + Pus
        If C <= 0 Then Return 0
        Dim a As Double = Math.Min(C / (0.85 * T.Fc * b), T.H)
        Dim Mn As Double = Ast * T.Fy * (d - a / 2.0#) + Pus * (T.H / 2.0# - a / 2.0#)
        Mn = Math.Max(Mn, 0) / 12.0# 'kip-in to kip-ft
        Return PhiB * Mn * K.M
    End Function

    ''' <summary>Axial capacity of a wall strip under moment M: the compression force the stress
    ''' block can carry beyond the steel, Pn = 0.85 f'c b a - As fy, where a is the block depth for
    ''' which Mn(a) = M; the result is in the force units of MyU, zero when M exceeds the
    ''' pure-bending capacity.</summary>
    Public Function Pu_RectSlab(ByRef S As MOD_ConcreteSections.ConcreteSection, ByVal M As Double, ByVal P As Double, ByVal Ma As Double, ByVal MyU As Integer) As Double
        Dim T As MOD_ConcreteSections.ConcreteSection = SectionInUS(S, MyU)
        Dim K As UnitConversion = FromUS(MyU)
        Dim Ast As Double = MOD_ConcreteSections.ConcreteSection.SetArea(T.RSbot)
        Dim b As Double = If(T.Bf > 0, T.Bf, T.Tw)
        If b <= 0 OrElse T.Fc <= 0 Then Return 0
        ' The gross section squash load, 0.85 f'c Ag + As fy, less the part needed for the moment.
        Dim P0 As Double = 0.85 * T.Fc * b * T.H + Ast * T.Fy
        Dim Mcap As Double = Mu_RectConc(S, P, True, MyU, 1.0#)
        If Mcap <= 0 Then Return 0
        Dim ratio As Double = Math.Min(Math.Abs(M) / Mcap, 1.0#)
        Return P0 * (1.0# - ratio) * K.F
    End Function

    ''' <summary>Nominal shear strength Vn = Vc + Vs of a rectangle (ACI 318 11.2 and 11.4):
    ''' Vc = 2 (1 + Nu / (2000 Ag)) sqrt(f'c) bw d (psi) with the axial load when OptIncludeAxial,
    ''' Vs = Ash fy d / Sv with fy at most 60 ksi. Ash is the shear steel area of one row, Sv its
    ''' spacing; the section is in US units (in, ksi) and the result in kip.</summary>
    Public Function Vconc_Cap_Rect(ByRef S As MOD_ConcreteSections.ConcreteSection, ByVal Ash As Double, ByVal Sv As Double, ByVal M As Double, ByVal V As Double, ByVal P As Double,
                                   ByVal OptIncludeAxial As Boolean, ByVal OptLookAtX As Boolean) As Double
        Dim b As Double = If(S.Bf > 0, S.Bf, S.Tw)
        Dim c As Double = 0
        If S.RSbot IsNot Nothing AndAlso S.RSbot.Length > 0 Then c = S.RSbot(0).C
        If S.RStop IsNot Nothing AndAlso S.RStop.Length > 0 Then c = Math.Max(c, S.RStop(0).C)
        Dim d As Double = S.H - c
        If b <= 0 OrElse d <= 0 OrElse S.Fc <= 0 Then Return 0
        Dim Ag As Double = b * S.H
        Dim k As Double = 1.0#
        If OptIncludeAxial AndAlso Ag > 0 Then k = Math.Max(0, 1.0# + P * 1000.0# / (2000.0# * Ag))
        Dim Vc As Double = 2.0# * k * Math.Sqrt(S.Fc * 1000.0#) * b * d / 1000.0#
        Dim Vs As Double = 0
        If Sv > 0 Then Vs = Ash * Math.Min(S.Fy, 60.0#) * d / Sv
        Return Vc + Vs
    End Function

    ''' <summary>Nominal shear strength of a slab strip without axial load (see Vconc_Cap_Rect).</summary>
    Public Function Vconc_Cap_Slab(ByRef S As MOD_ConcreteSections.ConcreteSection, ByVal Ash As Double, ByVal Sv As Double, ByVal V As Double) As Double
        Return Vconc_Cap_Rect(S, Ash, Sv, 0, V, 0, False, False)
    End Function

    ''' <summary>Nominal shear strength of a slab strip in the units of MyI, with its shear bars
    ''' (Rv at Sh across the width Bf, spacing Sv along the member).</summary>
    Public Function Vconc_Cap_Slab(ByRef S As MOD_ConcreteSections.ConcreteSection, ByVal Vu As Double, ByRef MyI As ProjectInformation) As Double
        Dim T As MOD_ConcreteSections.ConcreteSection = SectionInUS(S, MyI.UnitSystem)
        Dim Ash As Double = 0
        If T.Sh > 0 Then Ash = T.Rv.Ast * If(T.Bf > 0, T.Bf, T.Tw) / T.Sh
        Return Vconc_Cap_Rect(T, Ash, T.Sv, 0, Vu, 0, False, False) * FromUS(MyI.UnitSystem).F
    End Function

    ''' <summary>Design shear strength of concrete per unit area (ACI 318, psi): Mode 0 plain
    ''' concrete phi 4/3 sqrt(f'c) (14.5.5.1), otherwise phi 2 sqrt(f'c). Returned as force per
    ''' section area (ksi US, kN/cm2 SI: the stress of Fc times ConvFY).</summary>
    Public Function VFrFvc_ACI318(ByVal Mode As Integer, ByVal Fc As Double, ByVal Phi As Double, ByVal MyU As Integer, ByRef MyI As ProjectInformation) As Double
        Dim fcUS As Double = Fc
        If MyU >= 2 Then fcUS *= UnitConvert(MyU - 1).FC / UnitConvert(0).FC
        Dim k As Double = If(Mode = 0, 4.0# / 3.0#, 2.0#)
        Dim vc As Double = Phi * k * Math.Sqrt(Math.Max(fcUS, 0) * 1000.0#) / 1000.0#
        If MyU >= 2 Then vc *= UnitConvert(0).FC / UnitConvert(MyU - 1).FC
        Return vc * If(MyI.ConvFY > 0, MyI.ConvFY, 1.0#)
    End Function

    ''' <summary>Moment capacity of a plain section of section modulus Sx (= Ixx / (H/2)) and
    ''' area A under compression P (compression positive): the extreme fibre reaches the tension
    ''' strength ftd, M = (ftd + P/A) Sx, or the compressive strength Fc, M = (Fc - P/A) Sx,
    ''' whichever is smaller. Stresses in the units of Fc (ConvFY turns them into force per
    ''' section area), the moment in moment units (ConvDX).</summary>
    Public Function PlainConcrete_Mcap(ByVal Sx As Double, ByVal A As Double, ByVal P As Double, ByVal ftd As Double, ByVal Fc As Double, ByVal MyU As Integer, ByRef MyI As ProjectInformation) As Double
        If A <= 0 OrElse Sx <= 0 Then Return 0
        Dim k As Double = If(MyI.ConvFY > 0, MyI.ConvFY, 1.0#)
        Dim Mt As Double = (ftd * k + P / A) * Sx
        Dim Mc As Double = (Fc * k - P / A) * Sx
        Return Math.Max(0, Math.Min(Mt, Mc)) * If(MyI.ConvDX > 0, MyI.ConvDX, 1.0#)
    End Function

    ''' <summary>Smallest compressive strength a plain section needs for moment M and compression P
    ''' with safety factor FS, its tension strength being FcTP percent of it (see
    ''' PlainConcrete_Mcap).</summary>
    Public Function PlainConcrete_McapMinFc(ByVal Sx As Double, ByVal A As Double, ByVal P As Double, ByVal M As Double, ByVal FcTP As Double, ByVal MyU As Integer, ByVal FS As Double, ByRef MyI As ProjectInformation) As Double
        If A <= 0 OrElse Sx <= 0 Then Return 0
        Dim k As Double = If(MyI.ConvFY > 0, MyI.ConvFY, 1.0#)
        Dim fM As Double = FS * Math.Abs(M) / (Sx * If(MyI.ConvDX > 0, MyI.ConvDX, 1.0#))
        Dim FcComp As Double = (fM + P / A) / k
        Dim FcTens As Double = 0
        If FcTP > 0 Then FcTens = (fM - P / A) / k * 100.0# / FcTP
        Return Math.Max(0, Math.Max(FcComp, FcTens))
    End Function

    ''' <summary>Bar positions (BV vertical, BH horizontal from the centre) of Nr bars evenly on a
    ''' circle of radius Dr, the first at the top.</summary>
    Public Sub CONC_COL_DetRebarXY(ByRef BV() As Double, ByRef BH() As Double, ByVal Nr As Integer, ByVal Dr As Double)
        If Nr < 1 Then
            BV = New Double() {} : BH = New Double() {}
            Exit Sub
        End If
        ReDim BV(Nr - 1) : ReDim BH(Nr - 1)
        For i As Integer = 0 To Nr - 1
            Dim t As Double = 2.0# * Math.PI * i / Nr
            BV(i) = Dr * Math.Cos(t)
            BH(i) = Dr * Math.Sin(t)
        Next
    End Sub

    ''' <summary>Gives the section nTop + 1 top and nBot + 1 bottom sets (existing sets kept).</summary>
    Public Sub SlabResetReinforcementLayers(ByRef S As MOD_ConcreteSections.ConcreteSection, ByVal nTop As Integer, ByVal nBot As Integer)
        ReDim Preserve S.RStop(Math.Max(0, nTop))
        ReDim Preserve S.RSbot(Math.Max(0, nBot))
    End Sub

    Public Function CIRCOL_MultCONV(ByRef S As MOD_ConcreteSections.ConcreteSection, ByVal P As Double, ByVal MyU As Integer, ByVal OptCompressionPositive As Boolean, ByVal Ft As Double, ByVal Dummy As Double,
                                    ByRef MCONC() As StructuralMaterial, ByRef MREB() As StructuralMaterial, ByRef MyI As ProjectInformation) As Double
        ' Design moment of a reinforced circular section at axial load P (compression positive)
        ' from its interaction envelope (ACI 318 factors), bars at strength Ft when given.
        Dim T As New MOD_ConcreteSections.ConcreteSection(0)
        S.Copy(T)
        If Ft > 0 Then T.Fy = Ft
        Dim CC As ConcreteCode = If(ConcreteCodes IsNot Nothing AndAlso ConcreteCodes.Length > 0, ConcreteCodes(0), New ConcreteCode With {.IsACI = True})
        Dim D As New MOD_ConcreteDetailSection.ConcreteDetailedSection
        D.SetFromConcreteSection(T, 0, True, True, True, 0, False, 1, MCONC, MREB, MyI)
        D.GenerateEnvelope(MREB, MCONC, T, CC, 1.0#, MyI)
        Dim Mp As Double, Mn As Double
        D.DetermineAllowableMomentsFromEnvelope(Mp, Mn, If(OptCompressionPositive, P, -P), True)
        Return Math.Max(Mp, 0)
    End Function

    Public Function Pipe_CIRCOL_Mult(ByRef TS As Object, ByVal MyU As Integer, ByVal tP As Double, ByVal D As Double, ByVal P As Double, ByVal OptCompressionPositive As Boolean,
                                     ByVal Fy As Double, ByVal Dummy As Double, ByRef Pn As Double, ByRef MyI As ProjectInformation) As Double
        ' Nominal moment of a concrete-filled steel pipe (outer diameter D, wall tP, steel Fy, core
        ' concrete f'c = TS.Fc) at axial load P: strain compatibility with eps_cu 0.003, the
        ' 0.85 f'c block of depth beta1 c over the core and the elastic-plastic pipe wall. Pn
        ' returns the squash load 0.85 f'c Ac + Fy As. Units of MyU (kip-ft, kip US).
        Dim U As UnitConversion = If(MyU >= 2, DetermineUnitConvertor(UnitConvert(MyU - 1), UnitConvert(0)), UnitConvert(0))
        Dim K As UnitConversion = FromUS(MyU)
        Dim Do_ As Double = D * U.Dx, t As Double = tP * U.Dx, fys As Double = Fy * U.FC
        Dim fc As Double = 0
        Try
            fc = CDbl(TS.Fc) * U.FC
        Catch ex As Exception
            fc = 0
        End Try
        Dim Ro As Double = Do_ / 2, Ri As Double = Math.Max(0, Ro - t)
        Dim As_ As Double = Math.PI * (Ro ^ 2 - Ri ^ 2), Ac As Double = Math.PI * Ri ^ 2
        Pn = (0.85 * fc * Ac + fys * As_) * K.F
        Dim Pus As Double = Math.Abs(P) / If(K.F <> 0, K.F, 1.0#)
        Dim beta As Double = Math.Min(0.85, Math.Max(0.65, 0.85 - 0.05 * (fc - 4.0#)))
        ' Strips over the depth; the pipe wall width at y is the outer chord less the inner one.
        Const nS As Integer = 200
        Dim Ys(nS - 1) As Double, Wc(nS - 1) As Double, Ws(nS - 1) As Double
        Dim dy As Double = Do_ / nS
        For i As Integer = 0 To nS - 1
            Ys(i) = -Ro + dy * (i + 0.5)
            Dim co As Double = 2 * Math.Sqrt(Math.Max(0, Ro ^ 2 - Ys(i) ^ 2)), ci As Double = 2 * Math.Sqrt(Math.Max(0, Ri ^ 2 - Ys(i) ^ 2))
            Wc(i) = ci * dy : Ws(i) = (co - ci) * dy
        Next
        Dim Forces = Function(c As Double, ByRef Mo As Double) As Double
                         Dim Nsum As Double = 0
                         Mo = 0
                         For i As Integer = 0 To nS - 1
                             Dim depth As Double = Ro - Ys(i)
                             Dim f As Double = 0
                             If depth <= beta * c Then f += 0.85 * fc * Wc(i)
                             Dim eps As Double = 0.003 * (c - depth) / c
                             f += Math.Max(-fys, Math.Min(fys, 29000.0# * eps)) * Ws(i)
                             Nsum += f : Mo += f * Ys(i)
                         Next
                         Return Nsum
                     End Function
        ' Bisection on the neutral axis depth for N(c) = P.
        Dim lo As Double = 0.0001 * Do_, hi As Double = 20 * Do_, Mn As Double = 0
        If Forces(hi, Mn) < Pus Then Return 0
        For it As Integer = 1 To 80
            Dim mid As Double = (lo + hi) / 2
            If Forces(mid, Mn) > Pus Then hi = mid Else lo = mid
        Next
        Forces((lo + hi) / 2, Mn)
        Return Math.Max(Mn, 0) / 12.0# * K.M
    End Function

    Public Sub SlabToString(ByRef e As String, ByRef S As MOD_ConcreteSections.ConcreteSection, ByVal DIVS As String, ByVal MyVER As Double)
        If S Is Nothing Then S = New MOD_ConcreteSections.ConcreteSection(0)
        S.WriteToText(e, DIVS)
    End Sub

    Public Function StringToSlab(ByRef e As String, ByVal n As Integer, ByRef S As MOD_ConcreteSections.ConcreteSection, ByVal DIVS As String, ByVal MyVER As Double, ByRef MyI As ProjectInformation) As Integer
        If S Is Nothing Then S = New MOD_ConcreteSections.ConcreteSection(0)
        Return S.ReadFromText(e, n, DIVS)
    End Function

    Public Function Slab_VerticalStressAtXZ(ByVal MyN As Integer, ByVal X As Double, ByVal Z As Double, ByRef DS As DesignSection, ByRef UserCode As General_SoilCode,
                                            ByRef Slabs() As MOD_ConcreteSections.ConcreteSection) As Double
        ' The self weight of the slabs active at stage MyN that lie above (X, Z) and reach X (from
        ' their support X over their free length Lfree), times the permanent load factor of the
        ' stage's code case; concrete at 150 pcf.
        Dim Sv As Double = 0
        If DS Is Nothing OrElse DS.Supports Is Nothing OrElse Slabs Is Nothing Then Return 0
        Dim MyI As ProjectInformation = DS.ProjectInfo
        Dim K As UnitConversion = FromUS(MyI.UnitSystem)
        Dim gConc As Double = 0.15 * K.D
        Dim F As Double = 1.0#
        If UserCode.S IsNot Nothing AndAlso UserCode.S.Length > 0 AndAlso UserCode.S(0).F_LP > 0 Then F = UserCode.S(0).F_LP
        For Each Sp As MOD_Supports.Support In DS.Supports
            If Sp Is Nothing OrElse Sp.Type <> MOD_Supports.SupportType.Slab Then Continue For
            If Sp.IsActive Is Nothing OrElse Sp.IsActive.Length = 0 OrElse Not Sp.IsActive(Math.Min(MyN, Sp.IsActive.GetUpperBound(0))) Then Continue For
            If Sp.Index < 0 OrElse Sp.Index > Slabs.GetUpperBound(0) OrElse Slabs(Sp.Index) Is Nothing Then Continue For
            If Z > Sp.Z Then Continue For
            If Math.Abs(X - Sp.X) > Math.Max(Sp.Lfree, 0) + 0.000001 Then Continue For
            Sv += F * gConc * Slabs(Sp.Index).H * MyI.ConvDX
        Next
        Return Sv
    End Function

    Public Function Redesign_WallSlab_Top(ByRef S As MOD_ConcreteSections.ConcreteSection, ByVal M As Double, ByVal P As Double, ByVal FS As Double, ByVal Lu As Double, ByRef R() As Rebar,
                                          ByVal Smin As Double, ByVal Smax As Double, ByVal dS As Double, ByVal Increase As Double, ByVal Dmax As Double, ByVal Dminus As Double,
                                          ByRef MyI As ProjectInformation, ByRef MCONC() As StructuralMaterial, ByRef P3 As MOD_3D_Project.Project3D_Deep) As Boolean
        ' Redesigns the bars of the top face: bars of R from the smallest, spacings from Smax
        ' down to Smin in steps dS, until phi Mn (Mn_Conc_Rect over the strip Bf) reaches FS |M|.
        ' Without a fit the thickness grows by Increase up to Dmax and the search repeats.
        ' Returns True when a layout is found (S is then updated).
        Dim MyU As Integer = Math.Max(1, MyI.UnitSystem)
        Dim Phi As Double = 0.9
        Try
            Phi = ConcreteCodes(P3.DesignSections(0).ConcCodeIndex).Fb
        Catch ex As Exception
        End Try
        Return RedesignSlabFace(S, M, FS, R, Smin, Smax, dS, Increase, Dmax, True, Phi, MyU)
    End Function

    Public Function Redesign_WallSlab_Bottom(ByRef S As MOD_ConcreteSections.ConcreteSection, ByVal M As Double, ByVal P As Double, ByVal FS As Double, ByVal Lu As Double, ByRef R() As Rebar,
                                             ByVal Smin As Double, ByVal Smax As Double, ByVal dS As Double, ByVal Increase As Double, ByVal Dmax As Double, ByVal Dminus As Double,
                                             ByRef MyI As ProjectInformation, ByRef MCONC() As StructuralMaterial, ByRef P3 As MOD_3D_Project.Project3D_Deep) As Boolean
        ' Redesigns the bars of the bottom face: bars of R from the smallest, spacings from Smax
        ' down to Smin in steps dS, until phi Mn (Mn_Conc_Rect over the strip Bf) reaches FS |M|.
        ' Without a fit the thickness grows by Increase up to Dmax and the search repeats.
        ' Returns True when a layout is found (S is then updated).
        Dim MyU As Integer = Math.Max(1, MyI.UnitSystem)
        Dim Phi As Double = 0.9
        Try
            Phi = ConcreteCodes(P3.DesignSections(0).ConcCodeIndex).Fb
        Catch ex As Exception
        End Try
        Return RedesignSlabFace(S, M, FS, R, Smin, Smax, dS, Increase, Dmax, False, Phi, MyU)
    End Function

    Public Function Redesign_WallSlab_CIRcolTop(ByRef S As MOD_ConcreteSections.ConcreteSection, ByVal M As Double, ByVal P As Double, ByVal FS As Double, ByVal Lu As Double, ByRef R() As Rebar,
                                                ByVal Smin As Double, ByVal Smax As Double, ByVal dS As Double, ByVal Increase As Double, ByVal Dmax As Double, ByVal Dminus As Double,
                                                ByRef MyI As ProjectInformation, ByRef MCONC() As StructuralMaterial, ByRef MREB() As StructuralMaterial) As Boolean
        ' Redesigns the bars of a circular pile: bars of R from the smallest and their number
        ' from 6 up (the count at spacing Smin around the bar circle at most) until the design
        ' moment at P reaches FS |M|. Returns True when a layout is found.
        Dim MyU As Integer = Math.Max(1, MyI.UnitSystem)
        If R Is Nothing OrElse S.RStop Is Nothing OrElse S.RStop.Length = 0 Then Return False
        Dim Need As Double = FS * Math.Abs(M)
        Dim Order As New List(Of Rebar)(R)
        Order.Sort(Function(a, b) a.Ast.CompareTo(b.Ast))
        Dim T As New MOD_ConcreteSections.ConcreteSection(0)
        Dim Circ As Double = Math.PI * (S.H - 2 * S.RStop(0).C)
        Dim nMax As Integer = If(Smin > 0, CInt(Math.Floor(Circ / Smin)), 40)
        For Each B As Rebar In Order
            If B.Ast <= 0 Then Continue For
            For nb As Integer = 6 To Math.Max(6, nMax)
                S.Copy(T)
                T.RStop(0).R = B : T.RStop(0).N = nb : T.RStop(0).Ast = nb * B.Ast
                If CIRCOL_MultCONV(T, P, MyU, True, 0, 0, MCONC, MREB, MyI) >= Need Then
                    T.Copy(S)
                    Return True
                End If
            Next
        Next
        Return False
    End Function

    ''' <summary>Shear capacity of the steel beams of a soldier pile or unreinforced pile wall,
    ''' one beam per pile (Vcap_SoldierPile with the design section's steel code). With
    ''' OptionExamineWithExistingCap the present capacities can only be lowered.</summary>
    Private Function RedesignSlabFace(ByRef S As MOD_ConcreteSections.ConcreteSection, ByVal M As Double, ByVal FS As Double, ByRef R() As Rebar, ByVal Smin As Double, ByVal Smax As Double,
                                      ByVal dS As Double, ByVal Increase As Double, ByVal Dmax As Double, ByVal TopFace As Boolean, ByVal Phi As Double, ByVal MyU As Integer) As Boolean
        If R Is Nothing OrElse R.Length = 0 Then Return False
        Dim Need As Double = FS * Math.Abs(M)
        Dim Order As New List(Of Rebar)(R)
        Order.Sort(Function(a, b) a.Ast.CompareTo(b.Ast))
        If dS <= 0 Then dS = Math.Max((Smax - Smin) / 10.0#, 0.000001)
        Dim T As New MOD_ConcreteSections.ConcreteSection(0)
        Dim H0 As Double = S.H
        Do
            Dim Best As Double = Double.MaxValue, BestBar As Rebar = Nothing, BestS As Double = 0, Found As Boolean = False
            For Each B As Rebar In Order
                If B.Ast <= 0 Then Continue For
                Dim sp As Double = Smax
                While sp >= Smin - 0.000001 AndAlso sp > 0
                    S.Copy(T)
                    Dim W As Double = If(T.Bf > 0, T.Bf, T.Tw)
                    Dim Sets() As MOD_ConcreteSections.ReinforcementSet = If(TopFace, T.RStop, T.RSbot)
                    Sets(0).R = B : Sets(0).N = W / sp : Sets(0).Ast = W / sp * B.Ast : Sets(0).Space = sp
                    If Mn_Conc_Rect(T, TopFace, Phi, MyU) >= Need Then
                        If Sets(0).Ast < Best Then Best = Sets(0).Ast : BestBar = B : BestS = sp : Found = True
                        Exit While
                    End If
                    sp -= dS
                End While
            Next
            If Found Then
                Dim W As Double = If(S.Bf > 0, S.Bf, S.Tw)
                Dim Sets() As MOD_ConcreteSections.ReinforcementSet = If(TopFace, S.RStop, S.RSbot)
                Sets(0).R = BestBar : Sets(0).N = W / BestS : Sets(0).Ast = Best : Sets(0).Space = BestS
                Return True
            End If
            If Increase <= 0 OrElse S.H + Increase > Dmax Then
                S.H = H0
                Return False
            End If
            S.H += Increase
        Loop
    End Function

    Public Sub VSP_Wall(ByRef Wres As WallResults, ByVal MyN As Integer, ByVal MyU As Integer, ByRef DS As DesignSection, ByVal OptionExamineWithExistingCap As Boolean, ByRef MyW As Wall)
        For a As Integer = 0 To Wres.Nd
            If Wres.DoNotUseBaseWall(a, MyN) Then Continue For
            Dim X As MyXML_Result = Wres.MyXML(a, MyN)
            X.Add_SimpleText("Examine wall shear capacity at El. " & Math.Round(Wres.EL(a), 3))
            Dim V As Double = Vcap_SoldierPile(MyW.Beam, DS.MySteelCode, MyU, X, SteelCodes(DS.MySteelCode), DS.ProjectInfo)
            If OptionExamineWithExistingCap Then
                Wres.VultL(a, MyN) = Math.Min(V, Wres.VultL(a, MyN))
                Wres.VultR(a, MyN) = Math.Min(V, Wres.VultR(a, MyN))
            Else
                Wres.VultL(a, MyN) = V
                Wres.VultR(a, MyN) = V
            End If
        Next
    End Sub

    ''' <summary>Design shear strength phi (Vc + Vs) of a circular section (ACI 318): Vc =
    ''' 2 k sqrt(f'c) bw d with bw = D, d = 0.8 D and k = 1 + Nu / (2000 Ag) with the axial load,
    ''' Vs = 2 Ab fy d / s of the hoops or spiral (fy at most 60 ksi). In the units of MyI.</summary>
    Public Function CircularShearCapacity(ByRef S As MOD_ConcreteSections.ConcreteSection, ByVal P As Double, ByVal IncludeAxial As Boolean, ByVal Phi As Double, ByRef MyI As ProjectInformation) As Double
        Dim T As MOD_ConcreteSections.ConcreteSection = SectionInUS(S, MyI.UnitSystem)
        Dim K As UnitConversion = FromUS(MyI.UnitSystem)
        Dim D As Double = T.H
        If D <= 0 OrElse T.Fc <= 0 Then Return 0
        Dim d08 As Double = 0.8 * D
        Dim Ag As Double = Math.PI * D ^ 2 / 4.0#
        If T.Type = ConcreteSectionType.Round AndAlso T.Dinside > 0 Then Ag -= Math.PI * T.Dinside ^ 2 / 4.0#
        Dim kk As Double = 1.0#
        If IncludeAxial AndAlso Ag > 0 Then kk = Math.Max(0, 1.0# + (P / If(K.F <> 0, K.F, 1.0#)) * 1000.0# / (2000.0# * Ag))
        Dim Vc As Double = 2.0# * kk * Math.Sqrt(T.Fc * 1000.0#) * D * d08 / 1000.0#
        Dim Vs As Double = 0
        Dim sp As Double = If(T.Sv > 0, T.Sv, T.Sh)
        If sp > 0 Then Vs = 2 * T.Rv.Ast * Math.Min(T.Fy, 60.0#) * d08 / sp
        Return Phi * (Vc + Vs) * K.F
    End Function

    Private Sub SetShear(ByRef Wres As WallResults, ByVal a As Integer, ByVal MyN As Integer, ByVal V As Double, ByVal OptAdd As Boolean, ByRef MyI As ProjectInformation, ByVal Text As String)
        If OptAdd Then
            Wres.VultL(a, MyN) += V
            Wres.VultR(a, MyN) += V
        Else
            Wres.VultL(a, MyN) = V
            Wres.VultR(a, MyN) = V
        End If
        If Wres.MyXML IsNot Nothing Then Wres.MyXML(a, MyN).Add_SimpleEqual(Text, "", Math.Round(V, MyI.RoundF), MyI.UnitF)
    End Sub

    ''' <summary>Shear capacity of reinforced circular piles (drilled shafts), per pile, from the
    ''' pile section of each point; at the service limit state the concrete code's phi is not
    ''' applied.</summary>
    Public Sub VSP_CIRCOL_NEW(ByRef Wres As WallResults, ByVal MyN As Integer, ByRef MyI As ProjectInformation, ByRef CC As ConcreteCode, ByVal IncludeAxial As Boolean, ByRef MyW As Wall, ByVal IsService As Boolean)
        Dim Phi As Double = If(IsService, 1.0#, CC.Fv)
        For a As Integer = 0 To Wres.Nd
            If Wres.DoNotUseBaseWall(a, MyN) Then Continue For
            Dim S As MOD_ConcreteSections.ConcreteSection = MyW.Diaphragm(Math.Max(0, Math.Min(Wres.SlabIndex(a), MyW.Diaphragm.GetUpperBound(0))))
            SetShear(Wres, a, MyN, CircularShearCapacity(S, Wres.P(a, MyN), IncludeAxial, Phi, MyI), False, MyI, "Shear capacity of the reinforced pile " & GREEK_PHI & "V")
        Next
    End Sub

    ''' <summary>Adds the shear capacity of the reinforced secondary piles of a secant wall.</summary>
    Public Sub VSP_SECANT_SECONDARY(ByRef MyW As Wall, ByVal MyN As Integer, ByRef MyI As ProjectInformation, ByRef CC As ConcreteCode, ByVal IncludeAxial As Boolean, ByRef Wres As WallResults, ByVal IsService As Boolean)
        If MyW.SecondaryPile Is Nothing Then Exit Sub
        Dim Phi As Double = If(IsService, 1.0#, CC.Fv)
        For a As Integer = 0 To Wres.Nd
            If Wres.DoNotUseBaseWall(a, MyN) Then Continue For
            SetShear(Wres, a, MyN, CircularShearCapacity(MyW.SecondaryPile, 0, IncludeAxial, Phi, MyI), True, MyI, "Added shear capacity of the secondary pile " & GREEK_PHI & "V")
        Next
    End Sub

    ''' <summary>Shear capacity of rectangular concrete piles, per pile: phi Vn with the stirrup
    ''' legs of the section (Vconc_Cap_Rect).</summary>
    Public Sub VSP_DIAPHRAGM_RECT(ByRef MyW As Wall, ByVal MyN As Integer, ByRef MyI As ProjectInformation, ByRef CC As ConcreteCode, ByVal IncludeAxial As Boolean, ByRef Wres As WallResults, ByVal IsService As Boolean)
        Dim Phi As Double = If(IsService, 1.0#, CC.Fv)
        Dim K As UnitConversion = FromUS(MyI.UnitSystem)
        For a As Integer = 0 To Wres.Nd
            If Wres.DoNotUseBaseWall(a, MyN) Then Continue For
            Dim S As MOD_ConcreteSections.ConcreteSection = SectionInUS(MyW.Diaphragm(Math.Max(0, Math.Min(Wres.SlabIndex(a), MyW.Diaphragm.GetUpperBound(0)))), MyI.UnitSystem)
            Dim Ash As Double = Math.Max(S.N_stirrup_legs, 2) * S.Rv.Ast
            Dim P As Double = Wres.P(a, MyN) / If(K.F <> 0, K.F, 1.0#)
            Dim V As Double = Phi * Vconc_Cap_Rect(S, Ash, If(S.Sv > 0, S.Sv, S.Sh), 0, 0, P, IncludeAxial, False) * K.F
            SetShear(Wres, a, MyN, V, False, MyI, "Shear capacity of the concrete pile " & GREEK_PHI & "V")
        Next
    End Sub

    ''' <summary>Moment capacity of the steel beams of a soldier pile, unreinforced concrete or
    ''' soil-nail wall, one beam per pile: Rb Fy Zxx (Fy Zxx / gamma_M0 for Eurocode 3), reduced
    ''' by the axial ratio P / (Rc Fy A).</summary>
    Public Sub SPTC_WALL_Mcapacity(ByVal MyN As Integer, ByRef MyW As WallResults, ByRef MyST As Stage, ByRef MySP As List(Of Support), ByVal MyP() As Double, ByVal MyU As Integer,
                                   ByVal Windex As Integer, ByRef DS As DesignSection, ByVal FS_STR_WALL As Double, ByRef MyWsec As Wall)
        Dim SC As Steel_Code = SteelCodes(DS.MySteelCode)
        Dim BM As MOD_SteelBeams.SteelBeam = MyWsec.Beam
        Dim MyI As ProjectInformation = DS.ProjectInfo
        Dim Z As Double = If(BM.Zxx > 0, BM.Zxx, BM.Sxx)
        Dim Fb As Double = If(SC.IsEC3code, BM.Fy / SC.GammaM0, SC.Rb * BM.Fy)
        ' Stress times section modulus to moment units: ksi in3 to kip-ft, MPa cm3 to kN-m.
        Dim M0 As Double = Fb * Z * MyI.ConvE * MyI.ConvDX ^ 3
        Dim P0 As Double = If(SC.IsEC3code, BM.Fy / SC.GammaM0, SC.Rc * BM.Fy) * BM.A * MyI.ConvAE * MyI.ConvE * MyI.ConvDX ^ 2
        For a As Integer = 0 To MyW.Nd
            If MyW.DoNotUseBaseWall(a, MyN) Then Continue For
            Dim P As Double = If(MyP IsNot Nothing AndAlso a <= MyP.GetUpperBound(0), Math.Abs(MyP(a)), 0)
            Dim r As Double = If(P0 > 0, Math.Min(P / P0, 1.0#), 0)
            Dim M As Double = M0 * (1.0# - r)
            MyW.MultL(a, MyN) = M
            MyW.MultR(a, MyN) = M
            If MyW.MyXML IsNot Nothing Then MyW.MyXML(a, MyN).Add_SimpleEqual("Steel beam moment capacity M", "cap", Math.Round(M, MyI.RoundM), MyI.UnitM)
        Next
    End Sub
End Module
