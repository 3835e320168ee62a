''' <summary>
''' Structural materials of the project (concrete, structural steel, rebar steel, timber and user
''' materials): strengths in UnitFy, modulus in UnitE, unit weight in UnitgMat.
''' </summary>
Module MOD_Materials

    ''' <summary>
    ''' One structural material. Ft holds the tensile strengths: for steel Ft(0) = Fy and
    ''' Ft(1) = Fu, for concrete Ft(0) = the tensile strength FcTP.
    ''' </summary>
    Public Structure StructuralMaterial
        Public Name As String
        ''' <summary>Compressive strength (f'c of concrete, Fc of timber).</summary>
        Public Fc As Double
        ''' <summary>Tensile strength of concrete.</summary>
        Public FcTP As Double
        Public Ft() As Double
        ''' <summary>Bending strength.</summary>
        Public Fb As Double
        ''' <summary>Shear strength.</summary>
        Public Fv As Double
        ''' <summary>Young's modulus.</summary>
        Public E As Double
        ''' <summary>Poisson's ratio.</summary>
        Public v As Double
        ''' <summary>Unit weight.</summary>
        Public g As Double
    End Structure

    ''' <summary>Fills the list control L (anything with Items) with the material names and selects the first.</summary>
    Public Sub UpdateMaterialList(ByRef L As Object, ByRef M() As StructuralMaterial)
        Try
            L.Items.Clear()
            If M Is Nothing Then Exit Sub
            For i As Integer = 0 To M.GetUpperBound(0)
                L.Items.Add(M(i).Name)
            Next
            If L.Items.Count > 0 Then L.SelectedIndex = 0
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Completes the concrete materials from their compressive strength: a missing modulus is
    ''' 57000·√f'c (psi) in US units and 4700·√f'c (MPa) otherwise; a missing tensile strength is
    ''' 7.5·√f'c (psi) or 0.3·f'c^(2/3) (MPa); Ft(0) is the tensile strength.
    ''' </summary>
    Public Sub PassAllConcreteMaterialParameters(ByRef MCONC() As StructuralMaterial, ByRef MyI As ProjectInformation)
        If MCONC Is Nothing Then Exit Sub
        Dim US As Boolean = (MyI.UnitSystem = eUNIT_SYSTEM.US)
        Dim ToMPa As Double = StressUnitToMPa(MyI)
        For i As Integer = 0 To MCONC.GetUpperBound(0)
            Dim C As StructuralMaterial = MCONC(i)
            If C.Fc <= 0 Then Continue For
            If US Then
                Dim fpsi As Double = C.Fc * 1000.0#
                If C.E <= 0 Then C.E = 57000.0# * Math.Sqrt(fpsi) / 1000.0#
                If C.FcTP <= 0 Then C.FcTP = 7.5 * Math.Sqrt(fpsi) / 1000.0#
            Else
                Dim fMPa As Double = C.Fc * ToMPa
                If C.E <= 0 Then C.E = 4700.0# * Math.Sqrt(fMPa) / ToMPa
                If C.FcTP <= 0 Then C.FcTP = 0.3 * fMPa ^ (2.0# / 3.0#) / ToMPa
            End If
            If C.Ft Is Nothing OrElse C.Ft.Length = 0 Then ReDim C.Ft(0)
            If C.Ft(0) <= 0 Then C.Ft(0) = C.FcTP
            MCONC(i) = C
        Next
    End Sub

    ''' <summary>MPa per unit of the project's strength unit (US: ksi gives 6.895).</summary>
    Friend Function StressUnitToMPa(ByRef MyI As ProjectInformation) As Double
        Select Case MyI.UnitSystem
            Case eUNIT_SYSTEM.US : Return 6.894757
            Case eUNIT_SYSTEM.Tonnes : Return 0.0980665
            Case eUNIT_SYSTEM.cm_kN : Return 10.0#
            Case Else : Return 1.0#
        End Select
    End Function

    ''' <summary>Index of the material of L that has the same name and properties as M (-1 when none).</summary>
    Public Function MaterialMatchingIndex(ByRef M As StructuralMaterial, ByRef L() As StructuralMaterial) As Integer
        If L Is Nothing Then Return -1
        For i As Integer = 0 To L.GetUpperBound(0)
            Dim K As StructuralMaterial = L(i)
            If K.Name = M.Name AndAlso K.Fc = M.Fc AndAlso K.FcTP = M.FcTP AndAlso K.Fb = M.Fb AndAlso K.Fv = M.Fv AndAlso
               K.E = M.E AndAlso K.v = M.v AndAlso K.g = M.g AndAlso SameArray(K.Ft, M.Ft) Then Return i
        Next
        Return -1
    End Function

    Friend Function SameArray(ByVal A() As Double, ByVal B() As Double) As Boolean
        If A Is Nothing OrElse B Is Nothing Then Return (A Is Nothing) = (B Is Nothing)
        If A.Length <> B.Length Then Return False
        For i As Integer = 0 To A.Length - 1
            If A(i) <> B(i) Then Return False
        Next
        Return True
    End Function

End Module
