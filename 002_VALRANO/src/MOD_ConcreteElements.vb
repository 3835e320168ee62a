''' <summary>
''' Reinforced-concrete frame elements (columns and beams) with their sections along the member,
''' design loads and results, and the element, section, joint and node lists of the frame.
''' </summary>
Module MOD_ConcreteElements

    ''' <summary>Design resistances of an element section (top and bottom moments).</summary>
    Public Class Frame_Result
        Public Mrd_Top As Double
        Public Mrd_Bot As Double
    End Class

    Public Class ConcreteElement
        Public Const Member_type_beam As Integer = 0
        Public Const Member_type_column As Integer = 1
        Public Name_Elem As String = ""
        ''' <summary>0 beam, 1 column.</summary>
        Public Type As Integer
        Public Member_Index As Integer
        Public Sec_Index As Integer
        Public Node_index1 As Integer
        Public Node_index2 As Integer
        Public P0 As New Node3D
        Public P1 As New Node3D
        Public L As Double
        Public Rotation As Double
        Public LocalAxes(,) As String
        Public Sections() As MOD_ConcreteSections.ConcreteSection
        Public DetailSec() As MOD_ConcreteDetailSection.ConcreteDetailedSection
        Public Frame_Res() As Frame_Result
        ''' <summary>Design loads at start (0), middle (1) and end (2).</summary>
        Public Load_Max(2) As PointLoading
        Public Load_Min(2) As PointLoading
        Public StartLoad_Min As PointLoading
        Public StartLoad_Max As PointLoading
        Public MiddleLoad_Min As PointLoading
        Public MiddleLoad_Max As PointLoading
        Public EndLoad_Min As PointLoading
        Public EndLoad_max As PointLoading
        Public Loads_Defined As Boolean
        Public ReiforcementIsDefined As Boolean
        Public IsCalculated As Boolean
        Public Is_Selected As Boolean
        Public Is_Active As Boolean
        Public IsTopReinforcement(2) As Boolean
        Public As_required_start As Double
        Public As_required_middle As Double
        Public As_required_End As Double
        Public Column_Reinf_Type As Integer
        Public RmaxTOP As Rebar
        Public RmaxBOT As Rebar
        Public Rmax As Rebar
        Public Rmin As Rebar
        ''' <summary>Shear reinforcement: critical lengths at the ends, distance of the first bar,
        ''' end offsets (half the supporting member), spacing outside the critical zones and the
        ''' positions of the bars along the member.</summary>
        Public Lcrit_Start As Double
        Public Lcrit_End As Double
        Public L_first_bar_Start As Double
        Public L_first_bar_End As Double
        Public L_offser_Start As Double
        Public L_offset_End As Double
        Public ShearReinfSpacing_NotCritical As Double
        Public ShearReinfPosition() As Double

        ''' <summary>MyU: unit system of the default sections, one at the start (0), middle (1) and end (2),
        ''' as the loads are.</summary>
        Public Sub New(ByVal MyU As Integer)
            ReDim Sections(2)
            For i As Integer = 0 To 2
                Sections(i) = New MOD_ConcreteSections.ConcreteSection(MyU)
            Next
            ReDim LocalAxes(0, 0)
        End Sub

        Public Sub ModifyUnits(ByRef U As UnitConversion, ByVal DoRound As Boolean)
            If Sections IsNot Nothing Then
                For Each S As MOD_ConcreteSections.ConcreteSection In Sections
                    If S IsNot Nothing Then S.ModifyUnits(U, DoRound)
                Next
            End If
            L *= U.L : Lcrit_Start *= U.L : Lcrit_End *= U.L
            L_first_bar_Start *= U.L : L_first_bar_End *= U.L : L_offser_Start *= U.L : L_offset_End *= U.L
            For Each P As Node3D In {P0, P1}
                If P IsNot Nothing Then P.X *= U.L : P.Y *= U.L : P.Z *= U.L
            Next
            As_required_start *= U.A : As_required_middle *= U.A : As_required_End *= U.A
        End Sub

        Public Sub SetBarsFromAutoDesign(ByVal OptIsArea As Boolean, ByVal Value As Double, ByRef S As MOD_ConcreteSections.ConcreteSection, ByRef RC As MOD_RCsolver_Calculations.RCsolver, ByRef MyI As ProjectInformation)
            ' Value is the required area (OptIsArea) or a bar diameter. The bars keep the section's
            ' bar size: a column gets half the bars top and half bottom (at least 2 each); a beam gets
            ' them on its tension face (top where the start moment is negative), at least 2.
            If S Is Nothing OrElse S.RStop Is Nothing OrElse S.RSbot Is Nothing Then Exit Sub
            Dim TopFace As Boolean = IsTopReinforcement IsNot Nothing AndAlso IsTopReinforcement.Length > 0 AndAlso IsTopReinforcement(0)
            Dim R As Rebar = If(TopFace, S.RStop(0).R, S.RSbot(0).R)
            If Not OptIsArea Then
                R = RebarFromDiameter(Rebars, Value)
                Value = R.Ast * If(Type = Member_type_column, 4, 2)
            End If
            If R.Ast <= 0 Then Exit Sub
            Dim n As Integer = CInt(Math.Ceiling(Value / R.Ast - 0.000001))
            If Type = Member_type_column Then
                Dim nf As Integer = Math.Max(2, CInt(Math.Ceiling(n / 2.0#)))
                S.RStop(0).R = R : S.RStop(0).N = nf : S.RStop(0).Ast = nf * R.Ast
                S.RSbot(0).R = R : S.RSbot(0).N = nf : S.RSbot(0).Ast = nf * R.Ast
            ElseIf TopFace Then
                n = Math.Max(2, n)
                S.RStop(0).R = R : S.RStop(0).N = n : S.RStop(0).Ast = n * R.Ast
            Else
                n = Math.Max(2, n)
                S.RSbot(0).R = R : S.RSbot(0).N = n : S.RSbot(0).Ast = n * R.Ast
            End If
            ReiforcementIsDefined = True
        End Sub

        Public Sub PassConcreteSectionDimensions(ByRef S As MOD_ConcreteSections.ConcreteSection)
            ' Shape, dimensions and materials of S go to every section of the element; bars stay.
            If S Is Nothing OrElse Sections Is Nothing Then Exit Sub
            For Each T As MOD_ConcreteSections.ConcreteSection In Sections
                If T Is Nothing Then Continue For
                T.Type = S.Type : T.H = S.H : T.Tw = S.Tw : T.Bf = S.Bf : T.Tf = S.Tf : T.Dinside = S.Dinside
                T.A = S.A : T.Ixx = S.Ixx : T.Iyy = S.Iyy
                T.Fc = S.Fc : T.Fy = S.Fy : T.E = S.E : T.ConcMatIndex = S.ConcMatIndex : T.RebarMatIndex = S.RebarMatIndex
            Next
        End Sub

        Public Sub PassNodeElevationsToBeams(ByRef Beams() As ConcreteElement, ByRef J() As MOD_Frame.Joint)
            ' Each beam's ends take the coordinates of its joints, and its length follows.
            If Beams Is Nothing OrElse J Is Nothing Then Exit Sub
            For Each B As ConcreteElement In Beams
                If B Is Nothing Then Continue For
                If B.Node_index1 >= 0 AndAlso B.Node_index1 <= J.GetUpperBound(0) AndAlso J(B.Node_index1) IsNot Nothing Then B.P0 = J(B.Node_index1).Joint_node.Clone
                If B.Node_index2 >= 0 AndAlso B.Node_index2 <= J.GetUpperBound(0) AndAlso J(B.Node_index2) IsNot Nothing Then B.P1 = J(B.Node_index2).Joint_node.Clone
                Dim Lb As Double = Math.Sqrt((B.P1.X - B.P0.X) ^ 2 + (B.P1.Y - B.P0.Y) ^ 2 + (B.P1.Z - B.P0.Z) ^ 2)
                If Lb > 0 Then B.L = Lb
            Next
        End Sub

        Public Sub Generate_DetailedSections(ByRef SecList() As MOD_ConcreteSections.ConcreteSection, ByVal StartIndex As Integer, ByVal IsColumn As Boolean, ByVal OptResclice As Boolean,
                                             ByVal OptEnvelope As Boolean, ByRef RC As MOD_RCsolver_Calculations.RCsolver, ByVal GeneralMode As Integer, ByVal CodeIndex As Integer,
                                             ByRef MCONC() As StructuralMaterial, ByRef MREB() As StructuralMaterial, ByRef MyI As ProjectInformation)
            ' Without sections of its own, the element takes its listed section Sec_Index: a beam at
            ' its start, middle and end, a column at its two ends.
            If (Sections Is Nothing OrElse Sections.Length = 0) AndAlso SecList IsNot Nothing AndAlso SecList.Length > 0 Then
                Dim k As Integer = Math.Max(0, Math.Min(Sec_Index, SecList.GetUpperBound(0)))
                ReDim Sections(If(IsColumn, 1, 2))
                For i As Integer = 0 To Sections.GetUpperBound(0)
                    Sections(i) = New MOD_ConcreteSections.ConcreteSection(0)
                    SecList(k).Copy(Sections(i))
                Next
            End If
            BuildDetails(IsColumn, OptEnvelope, GeneralMode, CodeIndex, MCONC, MREB, MyI)
        End Sub

        Private Sub BuildDetails(ByVal IsColumn As Boolean, ByVal OptEnvelope As Boolean, ByVal GeneralMode As Integer, ByVal CodeIndex As Integer,
                                 ByRef MCONC() As StructuralMaterial, ByRef MREB() As StructuralMaterial, ByRef MyI As ProjectInformation)
            If Sections Is Nothing Then Exit Sub
            ReDim DetailSec(Sections.GetUpperBound(0))
            For i As Integer = 0 To Sections.GetUpperBound(0)
                DetailSec(i) = New MOD_ConcreteDetailSection.ConcreteDetailedSection
                If Sections(i) Is Nothing Then Continue For
                DetailSec(i).SetFromConcreteSection(Sections(i), 0, True, IsColumn, True, 0, Not IsColumn, GeneralMode, MCONC, MREB, MyI)
                If OptEnvelope AndAlso ConcreteCodes IsNot Nothing AndAlso CodeIndex >= 0 AndAlso CodeIndex <= ConcreteCodes.GetUpperBound(0) Then
                    DetailSec(i).GenerateEnvelope(MREB, MCONC, Sections(i), ConcreteCodes(CodeIndex), 1.0#, MyI)
                End If
            Next
        End Sub

        Public Sub Generate_DetailedSectionsSimple(ByVal SecType As Integer, ByVal IsColumn As Boolean, ByVal OptResclice As Boolean,
                                                   ByVal OptEnvelope As Boolean, ByRef RC As MOD_RCsolver_Calculations.RCsolver, ByVal GeneralMode As Integer, ByVal CodeIndex As Integer,
                                                   ByRef MCONC() As StructuralMaterial, ByRef MREB() As StructuralMaterial, ByRef MyI As ProjectInformation)
            ' The element's own sections, set to the given shape.
            If Sections IsNot Nothing Then
                For Each S As MOD_ConcreteSections.ConcreteSection In Sections
                    If S IsNot Nothing Then S.Type = SecType
                Next
            End If
            BuildDetails(IsColumn, OptEnvelope, GeneralMode, CodeIndex, MCONC, MREB, MyI)
        End Sub

        Public Sub ReturnBendingCapacity_XX_YY(ByRef S As MOD_ConcreteSections.ConcreteSection, ByVal N As Double, ByVal OptTension As Boolean,
                                               ByRef Mxx_pos As Double, ByRef Mxx_neg As Double, ByRef Myy_pos As Double, ByRef Myy_neg As Double,
                                               ByVal GeneralMode As Integer, ByVal CodeIndex As Integer,
                                               ByRef MCONC() As StructuralMaterial, ByRef MREB() As StructuralMaterial, ByRef MyI As ProjectInformation)
            ' Design moments at axial load N about x (top / bottom faces) and about y (the section
            ' turned a quarter: the right and left faces become top and bottom). Positive values
            ' compress the top (right) face; the negative capacities are returned as magnitudes.
            If S Is Nothing OrElse ConcreteCodes Is Nothing Then Exit Sub
            Dim CC As ConcreteCode = ConcreteCodes(Math.Max(0, Math.Min(CodeIndex, ConcreteCodes.GetUpperBound(0))))
            Dim D As New MOD_ConcreteDetailSection.ConcreteDetailedSection
            D.SetFromConcreteSection(S, 0, True, True, True, 0, False, GeneralMode, MCONC, MREB, MyI)
            D.GenerateEnvelope(MREB, MCONC, S, CC, 1.0#, MyI)
            Dim Mp As Double, Mn As Double
            D.DetermineAllowableMomentsFromEnvelope(Mp, Mn, N, True)
            Mxx_pos = Mp : Mxx_neg = Math.Abs(Mn)
            Dim T As New MOD_ConcreteSections.ConcreteSection(0)
            S.Copy(T)
            If T.Type <> ConcreteSectionType.Circular AndAlso T.Type <> ConcreteSectionType.Round AndAlso T.Type <> ConcreteSectionType.Octagon Then
                T.Type = ConcreteSectionType.Rectangle
                T.H = If(S.Bf > 0, S.Bf, S.Tw) : T.Bf = S.H : T.Tw = S.H
                T.RStop = If(S.RSright, S.RStop) : T.RSbot = If(S.RSleft, S.RSbot)
                T.RSleft = S.RStop : T.RSright = S.RSbot
            End If
            D = New MOD_ConcreteDetailSection.ConcreteDetailedSection
            D.SetFromConcreteSection(T, 0, True, True, True, 0, False, GeneralMode, MCONC, MREB, MyI)
            D.GenerateEnvelope(MREB, MCONC, T, CC, 1.0#, MyI)
            D.DetermineAllowableMomentsFromEnvelope(Mp, Mn, N, True)
            Myy_pos = Mp : Myy_neg = Math.Abs(Mn)
        End Sub
    End Class

    ''' <summary>Frame analysis: 0 with capacity design, 1 pushover.</summary>
    Public Frame_Analysis_Type As Integer

    Public Elements_Columns() As ConcreteElement
    Public Elements_Beams() As ConcreteElement
    Public Elements_Slabs() As MOD_RC_Slab.Slab_RC
    Public Sections_Columns() As MOD_ConcreteSections.ConcreteSection
    Public Sections_Beams() As MOD_ConcreteSections.ConcreteSection
    Public Sections_Slabs() As MOD_RC_Slab.Slab_Section
    Public Joints() As MOD_Frame.Joint
    Public Project_nodes() As Node3D
End Module
