''' <summary>
''' Concrete sections: the section (shape, dimensions, rebar sets, materials), its reinforcement
''' sets and user reinforcement layers, and the section type codes.
''' Type codes: 0 rectangle, 1 T section, 2 reversed T, 3 general, 4 circular, 7 round hollow
''' (pipe), 8 pole (octagon); 5 is a U shape.
''' </summary>
Module MOD_ConcreteSections

    Public Enum ConcreteSectionType
        Rectangle = 0
        Tsection = 1
        ReversedT = 2
        General = 3
        Circular = 4
        Ushape = 5
        Round = 7
        Octagon = 8
    End Enum

    ''' <summary>A set of equal bars along one face: bar, cover to the bar face, number of bars,
    ''' total area placed and spacing.</summary>
    Public Structure ReinforcementSet
        Public R As Rebar
        Public C As Double
        Public N As Double
        Public Ast As Double
        Public Space As Double
    End Structure

    ''' <summary>A user line of bars placed from (X1, Y1) to (X2, Y2), section coordinates from the
    ''' bottom left corner; C is the cover used when the line is laid along a face.</summary>
    Public Class ReinforcementLayer
        Public R As Rebar
        Public nBars As Double
        Public X1 As Double
        Public Y1 As Double
        Public X2 As Double
        Public Y2 As Double
        Public C As Double
        Public Placement As Integer

        Public Function Clone() As ReinforcementLayer
            Return DirectCast(Me.MemberwiseClone, ReinforcementLayer)
        End Function
    End Class

    ''' <summary>Copies section A into section B (B becomes an independent copy of A).</summary>
    Public Sub CopySections(ByRef A As ConcreteSection, ByRef B As ConcreteSection)
        If B Is Nothing Then B = New ConcreteSection(0)
        A.Copy(B)
    End Sub

    ''' <summary>Design moments of section S at axial load P from its envelope (S.Menv, S.Nenv):
    ''' M1 the largest, M2 the magnitude of the smallest moment of the envelope at P.</summary>
    Public Sub DetermineAllowableMomentsFromEnvelope(ByRef S As ConcreteSection, ByRef M1 As Double, ByRef M2 As Double, ByVal P As Double, ByVal OptInterpolate As Boolean)
        Dim Mmax As Double, Mmin As Double
        MOD_ConcreteDetailSection.MomentsAtAxial(S.Menv, S.Nenv, P, Mmax, Mmin)
        M1 = Math.Max(Mmax, 0)
        M2 = Math.Abs(Math.Min(Mmin, 0))
    End Sub

    Public Class ConcreteSection
        Public Enum enumSectionType
            IBeam = 0
            UDC = 3
        End Enum

        Public Name As String = ""
        ''' <summary>Section type code (see ConcreteSectionType).</summary>
        Public Type As Integer
        Public Section As String = ""
        ''' <summary>Height (circular: diameter) and web width.</summary>
        Public H As Double
        Public Tw As Double
        ''' <summary>Flange width and thickness (T sections); for walls Bf is the width per unit.</summary>
        Public Bf As Double
        Public Tf As Double
        ''' <summary>Inside diameter of round hollow sections.</summary>
        Public Dinside As Double
        Public A As Double
        Public Ixx As Double
        Public Iyy As Double
        Public W As Double
        Public E As Double
        Public Fc As Double
        Public Fy As Double
        Public Fcd As Double
        Public Fyd As Double
        Public Fall As Double
        Public Fmax As Double
        Public Mmax As Double
        Public Alpha As Double = 90
        Public Theta As Double = 45
        ''' <summary>Shear bar spacing (Sv vertical / along the member, Sh horizontal) and their
        ''' spacings in critical zones.</summary>
        Public Sv As Double
        Public Sh As Double
        Public Sv_crit As Double
        Public Sh_crit As Double
        Public Shear_Spacing As Double
        Public Shear_Spacing_Critical As Double
        Public NbarsColumnRequired As Integer
        Public VcapX As Double
        Public N_stirrup_legs As Integer = 2
        Public IsSpiral As Boolean
        Public IsColumn As Boolean
        Public IsBeam As Boolean
        Public TreatAsSlab As Boolean
        Public UseMultipleLayers As Boolean
        Public nLtop As Integer
        Public nLbot As Integer
        Public ConcMatIndex As Integer
        Public RebarMatIndex As Integer
        Public UseGFRP As Boolean
        Public GFRPmatIndex As Integer
        Public Property PrestressType As Integer
        Public Rv As Rebar
        Public RStop() As ReinforcementSet
        Public RSbot() As ReinforcementSet
        Public RSleft() As ReinforcementSet
        Public RSright() As ReinforcementSet
        Public UseUserRebars As Boolean
        Public UserRebars As New List(Of ReinforcementLayer)
        Public SteelBMS As List(Of MOD_ConcreteDetailSection.SteelBeamPositioned)
        ''' <summary>Interaction envelope (moment, axial) copied from the detailed section.</summary>
        Public Menv() As Double
        Public Nenv() As Double
        Public Tsection_HasInnerFlangeReinf As Boolean
        Public Tsection_InnerFlange As New ReinforcementLayer
        Public Tsection_UseWeb2ndLayer As Boolean
        Public Tsection_Web2ndLayer As New ReinforcementLayer
        Public Tsection_DefineSideBars As Boolean
        Public Tsection_RBside As Rebar
        Public Tsection_RBspace As Double

        ''' <summary>MyU: unit system of the default dimensions (0 or 1 US, 2 and up metric).
        ''' The default is a 12 x 24 in rectangle, f'c 4 ksi, fy 60 ksi, 3 #8 top and bottom at
        ''' 2.5 in to the bar centre, #4 two-leg stirrups at 12 in.</summary>
        Public Sub New(ByVal MyU As Integer)
            Type = ConcreteSectionType.Rectangle
            H = 24 : Tw = 12 : Bf = 12 : Tf = 0
            A = Tw * H
            Ixx = Tw * H ^ 3 / 12.0#
            Iyy = H * Tw ^ 3 / 12.0#
            Fc = 4 : Fy = 60 : E = 57 * Math.Sqrt(4000)
            Sv = 12 : Sh = 12 : Shear_Spacing = 12
            Rv = New Rebar With {.Name = "#4", .D = 0.5, .Ast = 0.2, .Standard = 1}
            Dim R8 As New Rebar With {.Name = "#8", .D = 1.0, .Ast = 0.79, .Standard = 1}
            ReDim RStop(0) : ReDim RSbot(0)
            RStop(0) = New ReinforcementSet With {.R = R8, .C = 2.5, .N = 3, .Ast = 3 * R8.Ast}
            RSbot(0) = RStop(0)
            Tsection_RBside = Rv
            Tsection_InnerFlange.R = R8
            Tsection_Web2ndLayer.R = R8
            If MyU >= 2 Then ModifyUnits(DetermineUnitConvertor(UnitConvert(0), UnitConvert(MyU - 1)), True)
        End Sub

        Public ReadOnly Property HasSteelBeams As Boolean
            Get
                Return SteelBMS IsNot Nothing AndAlso SteelBMS.Count > 0
            End Get
        End Property

        ''' <summary>Copies every field of this section into Target (bars, layers and envelope as
        ''' independent copies).</summary>
        Public Sub Copy(ByRef Target As ConcreteSection)
            If Target Is Nothing Then Target = New ConcreteSection(0)
            For Each F As Reflection.FieldInfo In GetType(ConcreteSection).GetFields(Reflection.BindingFlags.Instance Or Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic)
                F.SetValue(Target, F.GetValue(Me))
            Next
            If RStop IsNot Nothing Then Target.RStop = CType(RStop.Clone, ReinforcementSet())
            If RSbot IsNot Nothing Then Target.RSbot = CType(RSbot.Clone, ReinforcementSet())
            If RSleft IsNot Nothing Then Target.RSleft = CType(RSleft.Clone, ReinforcementSet())
            If RSright IsNot Nothing Then Target.RSright = CType(RSright.Clone, ReinforcementSet())
            If Menv IsNot Nothing Then Target.Menv = CType(Menv.Clone, Double())
            If Nenv IsNot Nothing Then Target.Nenv = CType(Nenv.Clone, Double())
            Target.UserRebars = New List(Of ReinforcementLayer)
            If UserRebars IsNot Nothing Then
                For Each L As ReinforcementLayer In UserRebars
                    Target.UserRebars.Add(If(L Is Nothing, Nothing, L.Clone))
                Next
            End If
            If SteelBMS IsNot Nothing Then Target.SteelBMS = New List(Of MOD_ConcreteDetailSection.SteelBeamPositioned)(SteelBMS)
            If Tsection_InnerFlange IsNot Nothing Then Target.Tsection_InnerFlange = Tsection_InnerFlange.Clone
            If Tsection_Web2ndLayer IsNot Nothing Then Target.Tsection_Web2ndLayer = Tsection_Web2ndLayer.Clone
        End Sub

        ''' <summary>True when the shape, materials, shear bars and main bar sets are the same.</summary>
        Public Function Matches(ByRef Other As ConcreteSection) As Boolean
            If Other Is Nothing Then Return False
            If Type <> Other.Type OrElse H <> Other.H OrElse Tw <> Other.Tw OrElse Bf <> Other.Bf OrElse Tf <> Other.Tf Then Return False
            If Fc <> Other.Fc OrElse Fy <> Other.Fy OrElse Sv <> Other.Sv OrElse Sh <> Other.Sh Then Return False
            If Rv.Name <> Other.Rv.Name OrElse N_stirrup_legs <> Other.N_stirrup_legs OrElse IsSpiral <> Other.IsSpiral Then Return False
            If Not SetsMatch(RStop, Other.RStop) OrElse Not SetsMatch(RSbot, Other.RSbot) Then Return False
            Return UseUserRebars = Other.UseUserRebars
        End Function

        Private Shared Function SetsMatch(ByRef A() As ReinforcementSet, ByRef B() As ReinforcementSet) As Boolean
            If A Is Nothing OrElse B Is Nothing Then Return A Is B
            If A.Length <> B.Length Then Return False
            For i As Integer = 0 To A.GetUpperBound(0)
                If A(i).R.Name <> B(i).R.Name OrElse A(i).C <> B(i).C OrElse A(i).N <> B(i).N Then Return False
            Next
            Return True
        End Function

        Public Sub AddReinforcementLine()
            If UserRebars Is Nothing Then UserRebars = New List(Of ReinforcementLayer)
            UserRebars.Add(New ReinforcementLayer With {.R = If(RStop IsNot Nothing AndAlso RStop.Length > 0, RStop(0).R, Rv), .nBars = 2})
        End Sub

        Public Sub DeleteUserReinforcementLayer(ByVal Index As Integer)
            If UserRebars IsNot Nothing AndAlso Index >= 0 AndAlso Index < UserRebars.Count Then UserRebars.RemoveAt(Index)
        End Sub

        ''' <summary>Converts every dimension, area, strength and result by the factors of U.</summary>
        Public Sub ModifyUnits(ByRef U As UnitConversion, ByVal DoRound As Boolean)
            H *= U.Dx : Tw *= U.Dx : Bf *= U.Dx : Tf *= U.Dx : Dinside *= U.Dx
            Sv *= U.Dx : Sh *= U.Dx : Sv_crit *= U.Dx : Sh_crit *= U.Dx
            Shear_Spacing *= U.Dx : Shear_Spacing_Critical *= U.Dx : Tsection_RBspace *= U.Dx
            A *= U.A : Ixx *= U.I : Iyy *= U.I
            Fc *= U.FC : Fy *= U.FC : Fcd *= U.FC : Fyd *= U.FC : Fall *= U.FC : Fmax *= U.FC : E *= U.E
            Mmax *= U.M : VcapX *= U.F : W *= U.W
            Rv = ConvertBar(Rv, U)
            Tsection_RBside = ConvertBar(Tsection_RBside, U)
            ConvertSets(RStop, U) : ConvertSets(RSbot, U) : ConvertSets(RSleft, U) : ConvertSets(RSright, U)
            If Menv IsNot Nothing Then
                For i As Integer = 0 To Menv.GetUpperBound(0) : Menv(i) *= U.M : Next
            End If
            If Nenv IsNot Nothing Then
                For i As Integer = 0 To Nenv.GetUpperBound(0) : Nenv(i) *= U.F : Next
            End If
            Dim Layers As New List(Of ReinforcementLayer)
            If UserRebars IsNot Nothing Then Layers.AddRange(UserRebars)
            Layers.Add(Tsection_InnerFlange) : Layers.Add(Tsection_Web2ndLayer)
            For Each L As ReinforcementLayer In Layers
                If L Is Nothing Then Continue For
                L.X1 *= U.Dx : L.Y1 *= U.Dx : L.X2 *= U.Dx : L.Y2 *= U.Dx : L.C *= U.Dx
                L.R = ConvertBar(L.R, U)
            Next
            If DoRound Then
                H = Math.Round(H, 3) : Tw = Math.Round(Tw, 3) : Bf = Math.Round(Bf, 3) : Tf = Math.Round(Tf, 3)
                Sv = Math.Round(Sv, 3) : Sh = Math.Round(Sh, 3)
            End If
        End Sub

        Private Shared Function ConvertBar(ByVal R As Rebar, ByRef U As UnitConversion) As Rebar
            R.D *= U.Dx
            R.Ast *= U.A
            Return R
        End Function

        Private Shared Sub ConvertSets(ByRef S() As ReinforcementSet, ByRef U As UnitConversion)
            If S Is Nothing Then Exit Sub
            For i As Integer = 0 To S.GetUpperBound(0)
                S(i).C *= U.Dx : S(i).Space *= U.Dx : S(i).Ast *= U.A
                S(i).R = ConvertBar(S(i).R, U)
            Next
        End Sub

        ''' <summary>Replaces every bar by the bar of the given standard (0 any) closest in diameter.</summary>
        Public Sub PassClosestUSbars(ByRef MyRebars() As Rebar, ByVal Standard As Integer)
            If MyRebars Is Nothing Then Exit Sub
            Rv = ClosestBar(MyRebars, Rv, Standard)
            Tsection_RBside = ClosestBar(MyRebars, Tsection_RBside, Standard)
            For Each S() As ReinforcementSet In {RStop, RSbot, RSleft, RSright}
                If S Is Nothing Then Continue For
                For i As Integer = 0 To S.GetUpperBound(0)
                    S(i).R = ClosestBar(MyRebars, S(i).R, Standard)
                Next
            Next
            If UserRebars IsNot Nothing Then
                For Each L As ReinforcementLayer In UserRebars
                    If L IsNot Nothing Then L.R = ClosestBar(MyRebars, L.R, Standard)
                Next
            End If
        End Sub

        Private Shared Function ClosestBar(ByRef MyRebars() As Rebar, ByVal R As Rebar, ByVal Standard As Integer) As Rebar
            Dim Best As Integer = -1
            For i As Integer = 0 To MyRebars.GetUpperBound(0)
                If Standard <> 0 AndAlso MyRebars(i).Standard <> Standard Then Continue For
                If Best < 0 OrElse Math.Abs(MyRebars(i).D - R.D) < Math.Abs(MyRebars(Best).D - R.D) Then Best = i
            Next
            If Best < 0 Then Return R
            Return MyRebars(Best)
        End Function

        Public Function RectBeam_Ixx() As Double
            Return Bf * H ^ 3 / 12.0#
        End Function

        ''' <summary>Gross moment of inertia about the bending axis (section units).</summary>
        Public Function Return_Ixx(ByVal OptGross As Boolean, ByRef MyI As ProjectInformation) As Double
            Select Case Type
                Case ConcreteSectionType.Circular
                    Return Math.PI * H ^ 4 / 64.0#
                Case ConcreteSectionType.Round
                    Return Math.PI * (H ^ 4 - Dinside ^ 4) / 64.0#
                Case ConcreteSectionType.Tsection, ConcreteSectionType.ReversedT, ConcreteSectionType.General
                    ' Flange Bf x Tf and web Tw x (H - Tf), about their common centroid.
                    Dim Af As Double = Bf * Tf, Aw As Double = Tw * (H - Tf)
                    If Af + Aw <= 0 Then Return 0
                    Dim yf As Double = H - Tf / 2.0#, yw As Double = (H - Tf) / 2.0#
                    Dim yc As Double = (Af * yf + Aw * yw) / (Af + Aw)
                    Return Bf * Tf ^ 3 / 12.0# + Af * (yf - yc) ^ 2 + Tw * (H - Tf) ^ 3 / 12.0# + Aw * (yw - yc) ^ 2
                Case Else
                    Return Bf * H ^ 3 / 12.0#
            End Select
        End Function

        ''' <summary>Gross area; OptNet leaves out the longitudinal bars.</summary>
        Public Function Return_Area(ByVal OptNet As Boolean, ByRef MyI As ProjectInformation) As Double
            Dim Ag As Double
            Select Case Type
                Case ConcreteSectionType.Circular
                    Ag = Math.PI * H ^ 2 / 4.0#
                Case ConcreteSectionType.Round
                    Ag = Math.PI * (H ^ 2 - Dinside ^ 2) / 4.0#
                Case ConcreteSectionType.Tsection, ConcreteSectionType.ReversedT, ConcreteSectionType.General
                    Ag = Bf * Tf + Tw * (H - Tf)
                Case Else
                    Ag = Bf * H
            End Select
            If OptNet Then Ag -= ReturnTotalLongBarArea()
            Return Ag
        End Function

        ''' <summary>Longitudinal tension ratio As / (bw d) of the bottom bars (the top bars when
        ''' there are no bottom ones).</summary>
        Public Function Return_ACI_pw(ByRef d As Double) As Double
            Dim Ast As Double = SetArea(RSbot)
            If Ast <= 0 Then Ast = SetArea(RStop)
            If Tw <= 0 OrElse d <= 0 Then Return 0
            Return Ast / (Tw * d)
        End Function

        ''' <summary>Total bar area of the sets: Ast where given, else N bars of R.</summary>
        Public Shared Function SetArea(ByRef S() As ReinforcementSet) As Double
            Dim T As Double = 0
            If S Is Nothing Then Return 0
            For i As Integer = 0 To S.GetUpperBound(0)
                If S(i).Ast > 0 Then
                    T += S(i).Ast
                Else
                    T += S(i).N * S(i).R.Ast
                End If
            Next
            Return T
        End Function

        Public Function ReturnMaxBar() As Rebar
            Dim Best As Rebar = If(RStop IsNot Nothing AndAlso RStop.Length > 0, RStop(0).R, Rv)
            For Each S() As ReinforcementSet In {RStop, RSbot, RSleft, RSright}
                If S Is Nothing Then Continue For
                For i As Integer = 0 To S.GetUpperBound(0)
                    If S(i).N > 0 AndAlso S(i).R.D > Best.D Then Best = S(i).R
                Next
            Next
            If UseUserRebars AndAlso UserRebars IsNot Nothing Then
                For Each L As ReinforcementLayer In UserRebars
                    If L IsNot Nothing AndAlso L.R.D > Best.D Then Best = L.R
                Next
            End If
            Return Best
        End Function

        ''' <summary>Number of longitudinal bars of all sets (of the user layers when used).</summary>
        Public Function ReturnNumberOfBars() As Integer
            Dim N As Double = 0
            If UseUserRebars AndAlso UserRebars IsNot Nothing AndAlso UserRebars.Count > 0 Then
                For Each L As ReinforcementLayer In UserRebars
                    If L IsNot Nothing Then N += L.nBars
                Next
                Return CInt(N)
            End If
            For Each S() As ReinforcementSet In {RStop, RSbot, RSleft, RSright}
                If S Is Nothing Then Continue For
                For i As Integer = 0 To S.GetUpperBound(0) : N += S(i).N : Next
            Next
            Return CInt(N)
        End Function

        Public Function ReturnTotalLongBarArea() As Double
            If UseUserRebars AndAlso UserRebars IsNot Nothing AndAlso UserRebars.Count > 0 Then
                Dim T As Double = 0
                For Each L As ReinforcementLayer In UserRebars
                    If L IsNot Nothing Then T += L.nBars * L.R.Ast
                Next
                Return T
            End If
            ' A circular section holds all its bars in the top sets.
            If Type = ConcreteSectionType.Circular OrElse Type = ConcreteSectionType.Round Then Return SetArea(RStop)
            Return SetArea(RStop) + SetArea(RSbot) + SetArea(RSleft) + SetArea(RSright)
        End Function
        ''' <summary>Recomputes the area and the moments of inertia from the outer dimensions;
        ''' without OptKeepBars the side bar sets are dropped.</summary>
        Public Sub ResetBasedOnExternalCasing(ByVal OptKeepBars As Boolean)
            Dim MyI As New ProjectInformation
            A = Return_Area(False, MyI)
            Ixx = Return_Ixx(True, MyI)
            Select Case Type
                Case ConcreteSectionType.Circular, ConcreteSectionType.Round, ConcreteSectionType.Octagon
                    Iyy = Ixx
                Case Else
                    Iyy = H * Tw ^ 3 / 12.0#
            End Select
            If Not OptKeepBars Then
                RSleft = Nothing
                RSright = Nothing
            End If
        End Sub

        ''' <summary>Rebuilds the user bar lines from the bars of the detailed section D (one line
        ''' per group, from its first to its last bar), in the user-layer coordinates: from mid-depth
        ''' for rectangles and round sections, from the bottom face for flanged sections.</summary>
        Public Sub ResetUserBarLinesFromGeneral(ByRef D As MOD_ConcreteDetailSection.ConcreteDetailedSection)
            If UserRebars Is Nothing Then UserRebars = New List(Of ReinforcementLayer)
            UserRebars.Clear()
            If D Is Nothing OrElse D.MyRB Is Nothing Then Exit Sub
            Dim dy As Double = If(Type = ConcreteSectionType.Tsection OrElse Type = ConcreteSectionType.ReversedT OrElse Type = ConcreteSectionType.General, H / 2.0#, 0)
            Dim Groups As New List(Of String)
            For Each B As MOD_ConcreteDetailSection.RebarPositioned In D.MyRB
                If Not Groups.Contains(B.GROUP) Then Groups.Add(B.GROUP)
            Next
            For Each G As String In Groups
                Dim Bars As New List(Of MOD_ConcreteDetailSection.RebarPositioned)
                For Each B As MOD_ConcreteDetailSection.RebarPositioned In D.MyRB
                    If B.GROUP = G Then Bars.Add(B)
                Next
                Dim F As MOD_ConcreteDetailSection.RebarPositioned = Bars(0), L As MOD_ConcreteDetailSection.RebarPositioned = Bars(Bars.Count - 1)
                If IsRoundType() AndAlso Bars.Count > 2 Then
                    ' Bars on a circle cannot be one straight line: each bar is its own line.
                    For Each B As MOD_ConcreteDetailSection.RebarPositioned In Bars
                        UserRebars.Add(New ReinforcementLayer With {.R = B.R, .nBars = 1, .X1 = B.X, .Y1 = B.Y + dy, .X2 = B.X, .Y2 = B.Y + dy})
                    Next
                Else
                    UserRebars.Add(New ReinforcementLayer With {.R = F.R, .nBars = Bars.Count, .X1 = F.X, .Y1 = F.Y + dy, .X2 = L.X, .Y2 = L.Y + dy})
                End If
            Next
        End Sub

        Private Function IsRoundType() As Boolean
            Return Type = ConcreteSectionType.Circular OrElse Type = ConcreteSectionType.Round OrElse Type = ConcreteSectionType.Octagon
        End Function

        ''' <summary>The concrete section of an item of the project's non-helical pile sections
        ''' (addConcreteSectiontoNonhelical keeps the section itself there).</summary>
        Public Function getConcreteSection() As ConcreteSection
            Return Me
        End Function

        Public Sub SetFcFy(ByRef Conc() As StructuralMaterial, ByRef Reb() As StructuralMaterial)
            If Conc IsNot Nothing AndAlso Conc.Length > 0 Then
                ConcMatIndex = Math.Max(0, Math.Min(ConcMatIndex, Conc.GetUpperBound(0)))
                Fc = Conc(ConcMatIndex).Fc
                E = Conc(ConcMatIndex).E
            End If
            If Reb IsNot Nothing AndAlso Reb.Length > 0 Then
                RebarMatIndex = Math.Max(0, Math.Min(RebarMatIndex, Reb.GetUpperBound(0)))
                Fy = Reb(RebarMatIndex).Fb
            End If
        End Sub

        ''' <summary>Two default beam sections (30 x 60 cm, 3 bars of 16 mm, stirrups 8 mm / 15 cm).</summary>
        Public Sub SetDefaultConcreteSections_for_Beams(ByRef S() As ConcreteSection, ByRef Conc() As StructuralMaterial, ByRef Reb() As StructuralMaterial)
            SetDefaultSections(S, Conc, Reb, False)
        End Sub

        ''' <summary>Two default column sections (40 x 40 cm, 3 bars of 16 mm a side, ties 8 mm / 15 cm).</summary>
        Public Sub SetDefaultConcreteSections_for_Columns(ByRef S() As ConcreteSection, ByRef Conc() As StructuralMaterial, ByRef Reb() As StructuralMaterial)
            SetDefaultSections(S, Conc, Reb, True)
        End Sub

        Private Shared Sub SetDefaultSections(ByRef S() As ConcreteSection, ByRef Conc() As StructuralMaterial, ByRef Reb() As StructuralMaterial, ByVal Column As Boolean)
            ReDim S(1)
            For i As Integer = 0 To 1
                S(i) = New ConcreteSection(2)
                With S(i)
                    .Name = If(Column, "Column section ", "Beam section ") & (i + 1)
                    .IsColumn = Column
                    .IsBeam = Not Column
                    .H = If(Column, 40, 60) : .Tw = If(Column, 40, 30) : .Bf = .Tw
                    .A = .Tw * .H : .Ixx = .Tw * .H ^ 3 / 12.0# : .Iyy = .H * .Tw ^ 3 / 12.0#
                    Dim R16 As New Rebar With {.Name = "Φ16", .D = 1.6, .Ast = Math.PI * 1.6 ^ 2 / 4.0#, .Standard = 2}
                    .Rv = New Rebar With {.Name = "Φ8", .D = 0.8, .Ast = Math.PI * 0.8 ^ 2 / 4.0#, .Standard = 2}
                    .RStop(0) = New ReinforcementSet With {.R = R16, .C = 4, .N = 3, .Ast = 3 * R16.Ast}
                    .RSbot(0) = .RStop(0)
                    .Sh = 15 : .Sv = 15 : .Sh_crit = 10 : .Sv_crit = 10 : .Shear_Spacing = 15 : .Shear_Spacing_Critical = 10
                    .SetFcFy(Conc, Reb)
                End With
            Next
        End Sub

        ''' <summary>Sets the section of a wall of panel width Wwall at spacing Spacing: the flange
        ''' width is the spacing (per unit length: one unit of length in section units), and the
        ''' area and inertia follow.</summary>
        Public Sub Update_Section_PropertiesWall(ByVal Wwall As Double, ByVal Spacing As Double, ByVal OptPerUnitLength As Boolean, ByRef MyI As ProjectInformation)
            If OptPerUnitLength AndAlso MyI.ConvLD > 0 Then
                Bf = MyI.ConvLD
            ElseIf Spacing > 0 Then
                Bf = Spacing * MyI.ConvLD
            End If
            If Tw <= 0 Then Tw = Bf
            A = Return_Area(False, MyI)
            Ixx = Return_Ixx(True, MyI)
        End Sub

        Public Sub DetermineAllowableAxialAndMomentsFromEnvelopeAndLoadVector(ByRef S As ConcreteSection, ByRef M_P_minus As Double, ByRef M_P_plus As Double,
                                                                              ByRef N_P_minus As Double, ByRef N_P_plus As Double,
                                                                              ByVal M As Double, ByVal P As Double, ByVal OptInvert As Boolean)
            ' The capacity point along the load vector (M, P) of S's envelope, and the point in the
            ' opposite direction.
            MOD_ConcreteDetailSection.EnvelopePointAlongRay(S.Menv, S.Nenv, M, P, M_P_minus, M_P_plus)
            MOD_ConcreteDetailSection.EnvelopePointAlongRay(S.Menv, S.Nenv, -M, -P, N_P_minus, N_P_plus)
        End Sub

        ''' <summary>The scalar fields kept in the text and XML forms of the section.</summary>
        Private Shared ReadOnly StoredFields() As String = {"Name", "Type", "Section", "H", "Tw", "Bf", "Tf", "Dinside", "A", "Ixx", "Iyy", "W", "E", "Fc", "Fy",
            "Fall", "Fmax", "Mmax", "Alpha", "Theta", "Sv", "Sh", "Sv_crit", "Sh_crit", "N_stirrup_legs", "IsSpiral", "IsColumn", "IsBeam", "TreatAsSlab",
            "UseMultipleLayers", "nLtop", "nLbot", "ConcMatIndex", "RebarMatIndex", "UseGFRP", "GFRPmatIndex", "UseUserRebars",
            "Tsection_HasInnerFlangeReinf", "Tsection_UseWeb2ndLayer", "Tsection_DefineSideBars", "Tsection_RBspace"}

        Private Shared Function Txt(ByVal V As Object) As String
            If TypeOf V Is Double Then Return CDbl(V).ToString("R", Globalization.CultureInfo.InvariantCulture)
            If V Is Nothing Then Return ""
            Return CStr(V)
        End Function

        Private Shared Function Val(ByVal T As String, ByVal Ty As Type) As Object
            If Ty Is GetType(Double) Then
                Dim d As Double
                Double.TryParse(T, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, d)
                Return d
            ElseIf Ty Is GetType(Integer) Then
                Dim d As Double
                Double.TryParse(T, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, d)
                Return CInt(d)
            ElseIf Ty Is GetType(Boolean) Then
                Dim b As Boolean
                Boolean.TryParse(T, b)
                Return b
            End If
            Return T
        End Function

        Private Shared Sub BarTokens(ByRef L As List(Of String), ByRef R As Rebar)
            L.Add(If(R.Name, "")) : L.Add(Txt(R.D)) : L.Add(Txt(R.Ast)) : L.Add(Txt(R.Standard))
        End Sub

        Private Shared Function BarFrom(ByRef T() As String, ByRef k As Integer) As Rebar
            Dim R As New Rebar
            R.Name = T(k) : R.D = CDbl(Val(T(k + 1), GetType(Double))) : R.Ast = CDbl(Val(T(k + 2), GetType(Double))) : R.Standard = CInt(Val(T(k + 3), GetType(Integer)))
            k += 4
            Return R
        End Function

        ''' <summary>The section as one list of texts: the stored fields, the stirrup and side bars,
        ''' the four bar sets (count, then cover, number, area, spacing and bar of each) and the
        ''' user layers.</summary>
        Private Function ToTokens() As List(Of String)
            Dim L As New List(Of String)
            For Each Nm As String In StoredFields
                L.Add(Txt(GetType(ConcreteSection).GetField(Nm).GetValue(Me)))
            Next
            BarTokens(L, Rv) : BarTokens(L, Tsection_RBside)
            For Each S() As ReinforcementSet In {RStop, RSbot, RSleft, RSright}
                If S Is Nothing Then
                    L.Add("-1")
                    Continue For
                End If
                L.Add(Txt(S.GetUpperBound(0)))
                For Each RS As ReinforcementSet In S
                    L.Add(Txt(RS.C)) : L.Add(Txt(RS.N)) : L.Add(Txt(RS.Ast)) : L.Add(Txt(RS.Space))
                    BarTokens(L, RS.R)
                Next
            Next
            Dim Layers As New List(Of ReinforcementLayer) From {Tsection_InnerFlange, Tsection_Web2ndLayer}
            If UserRebars IsNot Nothing Then Layers.AddRange(UserRebars)
            L.Add(Txt(Layers.Count - 1))
            For Each RL As ReinforcementLayer In Layers
                If RL Is Nothing Then RL = New ReinforcementLayer
                L.Add(Txt(RL.nBars)) : L.Add(Txt(RL.X1)) : L.Add(Txt(RL.Y1)) : L.Add(Txt(RL.X2)) : L.Add(Txt(RL.Y2)) : L.Add(Txt(RL.C)) : L.Add(Txt(RL.Placement))
                BarTokens(L, RL.R)
            Next
            Return L
        End Function

        ''' <summary>Sets the section from texts written by ToTokens; MaxLayers caps the number of
        ''' sets read per face. Returns the number of texts used.</summary>
        Private Function FromTokens(ByRef T() As String, ByVal MaxLayers As Integer) As Integer
            Dim k As Integer = 0
            For Each Nm As String In StoredFields
                Dim F As Reflection.FieldInfo = GetType(ConcreteSection).GetField(Nm)
                F.SetValue(Me, Val(T(k), F.FieldType))
                k += 1
            Next
            Rv = BarFrom(T, k) : Tsection_RBside = BarFrom(T, k)
            Dim Sets(3)() As ReinforcementSet
            For f As Integer = 0 To 3
                Dim n As Integer = CInt(Val(T(k), GetType(Integer))) : k += 1
                If n < 0 Then Continue For
                Dim S(n) As ReinforcementSet
                For i As Integer = 0 To n
                    S(i).C = CDbl(Val(T(k), GetType(Double))) : S(i).N = CDbl(Val(T(k + 1), GetType(Double)))
                    S(i).Ast = CDbl(Val(T(k + 2), GetType(Double))) : S(i).Space = CDbl(Val(T(k + 3), GetType(Double)))
                    k += 4
                    S(i).R = BarFrom(T, k)
                Next
                If MaxLayers > 0 AndAlso S.Length > MaxLayers Then ReDim Preserve S(MaxLayers - 1)
                Sets(f) = S
            Next
            RStop = Sets(0) : RSbot = Sets(1) : RSleft = Sets(2) : RSright = Sets(3)
            Dim nl As Integer = CInt(Val(T(k), GetType(Integer))) : k += 1
            UserRebars = New List(Of ReinforcementLayer)
            For i As Integer = 0 To nl
                Dim RL As New ReinforcementLayer
                RL.nBars = CDbl(Val(T(k), GetType(Double))) : RL.X1 = CDbl(Val(T(k + 1), GetType(Double))) : RL.Y1 = CDbl(Val(T(k + 2), GetType(Double)))
                RL.X2 = CDbl(Val(T(k + 3), GetType(Double))) : RL.Y2 = CDbl(Val(T(k + 4), GetType(Double))) : RL.C = CDbl(Val(T(k + 5), GetType(Double)))
                RL.Placement = CInt(Val(T(k + 6), GetType(Integer)))
                k += 7
                RL.R = BarFrom(T, k)
                Select Case i
                    Case 0 : Tsection_InnerFlange = RL
                    Case 1 : Tsection_Web2ndLayer = RL
                    Case Else : UserRebars.Add(RL)
                End Select
            Next
            Return k
        End Function

        ''' <summary>Appends the section to e as one line of fields split by DIVS.</summary>
        Public Sub WriteToText(ByRef e As String, ByVal DIVS As String)
            e = e & String.Join(DIVS, ToTokens()) & DIVS & vbCrLf
        End Sub

        ''' <summary>Reads a line written by WriteToText from e at n; returns the index after it.</summary>
        Public Function ReadFromText(ByRef e As String, ByVal n As Integer, ByVal DIVS As String) As Integer
            If e Is Nothing OrElse n < 0 OrElse n >= e.Length Then Return n
            Dim k As Integer = e.IndexOf(vbLf, n, StringComparison.Ordinal)
            Dim Line As String = If(k < 0, e.Substring(n), e.Substring(n, k - n)).TrimEnd(ChrW(13))
            FromTokens(Line.Split({DIVS}, StringSplitOptions.None), 0)
            Return If(k < 0, e.Length, k + 1)
        End Function

        ''' <summary>Writes the section as element ElementName (attribute ID) holding the stored
        ''' fields, the bars and sets (element "Data": the same texts as the text form, split by |).</summary>
        Public Sub WriteConcreteSectionToXML(ByRef wn As System.Xml.XmlWriter, ByVal Id As String, ByVal ElementName As String)
            wn.WriteStartElement(ElementName)
            wn.WriteAttributeString("ID", CStr(Id))
            For Each Nm As String In StoredFields
                wn.WriteElementString(Nm, Txt(GetType(ConcreteSection).GetField(Nm).GetValue(Me)))
            Next
            wn.WriteElementString("Data", String.Join("|", ToTokens()))
            wn.WriteEndElement()
        End Sub

        ''' <summary>Reads an element written by WriteConcreteSectionToXML.</summary>
        Public Sub ReadConcreteSectionXML(ByRef Node As System.Xml.XmlNode, ByVal MaxLayers As Integer)
            If Node Is Nothing Then Exit Sub
            For Each C As System.Xml.XmlNode In Node.ChildNodes
                If C.LocalName = "Data" Then FromTokens(C.InnerText.Split("|"c), MaxLayers)
            Next
        End Sub
    End Class
End Module
