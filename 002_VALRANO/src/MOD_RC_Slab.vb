''' <summary>
''' Reinforced-concrete slabs: the slab with its edge conditions, design moments and shears, its
''' sections (reinforcement in x and y), and the names of the edge-condition cases.
''' </summary>
Partial Module MOD_RC_Slab

    ''' <summary>Names of the 16 edge-condition cases (SL1 to SL16), set from the language table.</summary>
    Public Slab_Fixed_All_Str As String = "Slab 4 sides fixed"
    Public Slab_Free_bot_Str As String = "Free at the bottom"
    Public Slab_Free_right_Str As String = "Free at the right"
    Public Slab_Free_top_Str As String = "Free at the top"
    Public Slab_Free_left_Str As String = "Free at the left"
    Public Slab_Free_right_bot_Str As String = "Free at the right and bottom"
    Public Slab_Free_right_top_Str As String = "Free at the right and top"
    Public Slab_Free_left_top_Str As String = "Free at the left and top"
    Public Slab_Free_left_bot_Str As String = "Free at the left and bottom"
    Public Slab_Free_top_bot_Str As String = "Free at the top and bottom"
    Public Slab_Free_left_right_Str As String = "Free at the left and right"
    Public Slab_Fixed_left_Str As String = "Fixed except left"
    Public Slab_Fixed_bot_Str As String = "Fixed except bottom"
    Public Slab_Fixed_right_Str As String = "Fixed except right"
    Public Slab_Fixed_top_Str As String = "Fixed except top"
    Public Slab_Free_All_Str As String = "4 sides free"
    Public SlabReinforcementDescritions() As String

    ''' <summary>Span direction and face of the main slab reinforcement.</summary>
    Public Enum eSlabDirection
        x_x_bot = 0
        x_x_top = 1
        y_y_bot = 2
        y_y_top = 3
    End Enum

    Public Enum Slab_Type
        One_Way = 0
        Two_Way = 1
    End Enum

    ''' <summary>A slab section: thickness h, cover C, effective depths Dx and Dy, materials and the
    ''' bars and spacings in x and y.</summary>
    Public Class Slab_Section
        Public Name As String = ""
        Public h As Double
        Public C As Double
        Public Dx As Double
        Public Dy As Double
        Public Fc As Double
        Public Fy As Double
        Public Fcd As Double
        Public Fyd As Double
        Public ConcMatIndex As Integer
        Public RebarMatIndex As Integer
        Public Direction As eSlabDirection
        Public Rx(1) As Rebar
        Public Ry(1) As Rebar
        ''' <summary>Bar spacings in x and y and of the added edge bars (index 0 bottom, 1 top).</summary>
        Public S_x(1) As Double
        Public S_y(1) As Double
        Public S_add(1) As Double
        Public S_MaxPermitted As Double

        Public Sub ModifyUnits(ByRef U As UnitConversion, ByVal DoRound As Boolean)
            h *= U.Dx : C *= U.Dx : Dx *= U.Dx : Dy *= U.Dx
            Fc *= U.FC : Fy *= U.FC : Fcd *= U.FC : Fyd *= U.FC
            S_MaxPermitted *= U.Dx
            For k As Integer = 0 To 1
                S_x(k) *= U.Dx : S_y(k) *= U.Dx : S_add(k) *= U.Dx
                Rx(k).D *= U.Dx : Rx(k).Ast *= U.A
                Ry(k).D *= U.Dx : Ry(k).Ast *= U.A
            Next
            If DoRound Then
                h = Math.Round(h, 3) : C = Math.Round(C, 3) : Dx = Math.Round(Dx, 3) : Dy = Math.Round(Dy, 3)
            End If
        End Sub

        ''' <summary>A strip of width W of this slab as a rectangular concrete section: x bars at
        ''' S_x(0) at the bottom and S_x(1) at the top, C to their centre.</summary>
        Public Function ToConcreteSection(ByVal W As Double) As MOD_ConcreteSections.ConcreteSection
            Dim CS As New MOD_ConcreteSections.ConcreteSection(0)
            CS.Name = Name
            CS.Type = ConcreteSectionType.Rectangle
            CS.H = h : CS.Bf = W : CS.Tw = W : CS.Tf = 0
            CS.Fc = Fc : CS.Fy = Fy : CS.Fcd = Fcd : CS.Fyd = Fyd
            CS.ConcMatIndex = ConcMatIndex : CS.RebarMatIndex = RebarMatIndex
            CS.A = W * h : CS.Ixx = W * h ^ 3 / 12.0#
            CS.TreatAsSlab = True
            Dim nb As Double = If(S_x(0) > 0, W / S_x(0), 0)
            Dim nt As Double = If(S_x(1) > 0, W / S_x(1), 0)
            CS.RSbot(0) = New MOD_ConcreteSections.ReinforcementSet With {.R = Rx(0), .C = C, .N = nb, .Ast = nb * Rx(0).Ast, .Space = S_x(0)}
            CS.RStop(0) = New MOD_ConcreteSections.ReinforcementSet With {.R = Rx(1), .C = C, .N = nt, .Ast = nt * Rx(1).Ast, .Space = S_x(1)}
            Return CS
        End Function

        Public Sub SetDefaultSlabSectionsRC(ByRef S() As Slab_Section)
            ' Two sections in the solver's metric units (cm, MPa): 20 and 25 cm thick, 3 cm to the bar
            ' centre, bars of 10 mm at 20 cm both ways, C30 and B500.
            ReDim S(1)
            For k As Integer = 0 To 1
                S(k) = New Slab_Section
                With S(k)
                    .Name = "Slab section " & (k + 1)
                    .h = If(k = 0, 20, 25) : .C = 3
                    .Dx = .h - .C : .Dy = .h - .C - 1
                    .Fc = 30 : .Fy = 500
                    Dim R10 As New Rebar With {.Name = "Φ10", .D = 1.0, .Ast = Math.PI / 4.0#, .Standard = 2}
                    .Rx(0) = R10 : .Rx(1) = R10 : .Ry(0) = R10 : .Ry(1) = R10
                    .S_x(0) = 20 : .S_x(1) = 20 : .S_y(0) = 20 : .S_y(1) = 20
                    .S_MaxPermitted = 2 * .h
                End With
            Next
        End Sub
    End Class

    Public Class Slab_RC
        Public Name As String = ""
        ''' <summary>Slab_Type: one-way or two-way.</summary>
        Public Type As Integer
        ''' <summary>Edge-condition case (0 to 15, SL1 to SL16).</summary>
        Public SupportCase As Integer
        Public MainDirection As Integer
        Public Sec_Index As Integer
        Public Lx As Double
        Public Ly As Double
        ''' <summary>Design moments and shears at the start (0), middle (1) and end (2) of each direction.</summary>
        Public Mx(2) As Double
        Public Myy(2) As Double
        Public Vx(2) As Double
        Public Vy(2) As Double
        Public IsCalculated As Boolean
        Public Sections() As Slab_Section
        Public DetailSec() As MOD_ConcreteDetailSection.ConcreteDetailedSection

        Public Sub ModifyUnits(ByRef U As UnitConversion, ByVal DoRound As Boolean)
            Lx *= U.L : Ly *= U.L
            For k As Integer = 0 To 2
                Mx(k) *= U.M : Myy(k) *= U.M : Vx(k) *= U.F : Vy(k) *= U.F
            Next
            If Sections IsNot Nothing Then
                For Each S As Slab_Section In Sections
                    If S IsNot Nothing Then S.ModifyUnits(U, DoRound)
                Next
            End If
        End Sub

        Public Sub SetDefaultSlabs(ByRef S() As Slab_RC, ByRef n As Integer)
            ReDim S(n)
            For k As Integer = 0 To n
                S(k) = New Slab_RC
                With S(k)
                    .Name = "Slab " & k
                    .Type = Slab_Type.Two_Way
                    .Lx = 5.0# : .Ly = 5.0#
                    .Sec_Index = 0
                End With
            Next
        End Sub

        Public Sub Pass_To_SlabReinforcements(ByVal TwoWay As Boolean, ByRef MyI As ProjectInformation)
            ' The edge sections (1 to 4) keep the span bars (section 0) where they got no spacing of
            ' their own; a one-way slab carries the span's distribution bars (y) everywhere.
            If Sections Is Nothing OrElse Sections.Length = 0 Then Exit Sub
            Dim S0 As Slab_Section = Sections(0)
            For k As Integer = 1 To Sections.GetUpperBound(0)
                Dim S As Slab_Section = Sections(k)
                If S Is Nothing Then Continue For
                For f As Integer = 0 To 1
                    If S.S_x(f) <= 0 Then S.S_x(f) = S0.S_x(f) : S.Rx(f) = S0.Rx(f)
                    If S.S_y(f) <= 0 OrElse Not TwoWay Then S.S_y(f) = S0.S_y(f) : S.Ry(f) = S0.Ry(f)
                Next
            Next
        End Sub

        Public Sub Generate_DetailedSections_Slabs(ByRef SecList() As Slab_Section, ByVal Problem_Type As Integer, ByVal OptEnvelope As Boolean, ByRef RC As MOD_RCsolver_Calculations.RCsolver,
                                                   ByVal CodeIndex As Integer, ByRef MCONC() As StructuralMaterial, ByRef MREB() As StructuralMaterial, ByRef MyI As ProjectInformation)
            ' One detailed strip per section, one unit of length wide (ConvLD: 100 cm for m, 12 in for ft): the
            ' bottom bars are the x bars at S_x(0), the top bars the x bars at S_x(1).
            If Sections Is Nothing Then Exit Sub
            ReDim DetailSec(Sections.GetUpperBound(0))
            For k As Integer = 0 To Sections.GetUpperBound(0)
                DetailSec(k) = New MOD_ConcreteDetailSection.ConcreteDetailedSection
                Dim S As Slab_Section = Sections(k)
                If S Is Nothing Then Continue For
                Dim CS As MOD_ConcreteSections.ConcreteSection = S.ToConcreteSection(If(MyI.ConvLD > 0, MyI.ConvLD, 1.0#))
                DetailSec(k).SetFromConcreteSection(CS, 0, True, False, True, 0, True, 1, MCONC, MREB, MyI)
                If OptEnvelope AndAlso ConcreteCodes IsNot Nothing AndAlso CodeIndex >= 0 AndAlso CodeIndex <= ConcreteCodes.GetUpperBound(0) Then
                    DetailSec(k).GenerateEnvelope(MREB, MCONC, CS, ConcreteCodes(CodeIndex), 1.0#, MyI)
                End If
            Next
        End Sub
    End Class

    Public Sub SetDefaultSlabReinfStrings(ByRef S() As String)
    ' The positions of the five slab sections: span, then the supports at the start and end of the
    ' y span and of the x span.
    S = New String() {"Span", "Support y start", "Support y end", "Support x start", "Support x end"}
    End Sub

    Public Sub Copy_Slab_Sections(ByRef A As Slab_Section, ByRef B As Slab_Section)
    If A Is Nothing Then Exit Sub
    If B Is Nothing Then B = New Slab_Section
    With B
        .Name = A.Name : .h = A.h : .C = A.C : .Dx = A.Dx : .Dy = A.Dy
        .Fc = A.Fc : .Fy = A.Fy : .Fcd = A.Fcd : .Fyd = A.Fyd
        .ConcMatIndex = A.ConcMatIndex : .RebarMatIndex = A.RebarMatIndex : .Direction = A.Direction
        .Rx = CType(A.Rx.Clone, Rebar()) : .Ry = CType(A.Ry.Clone, Rebar())
        .S_x = CType(A.S_x.Clone, Double()) : .S_y = CType(A.S_y.Clone, Double()) : .S_add = CType(A.S_add.Clone, Double())
        .S_MaxPermitted = A.S_MaxPermitted
    End With
    End Sub
End Module
