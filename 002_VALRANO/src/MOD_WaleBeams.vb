''' <summary>Wale beams of a design section and the wale (box and ring) supports.</summary>
Module MOD_WaleBeams

    ''' <summary>
    ''' Section kind of a 3D waler (WaleSegment.WalerSectionType) or of a member taken from the waler
    ''' tables: 0 a wale section of the project (steel beam or reinforced concrete), 1 a hydraulic
    ''' waler system, 2 a timber section, 3 a concrete slab. The other names are the spellings the
    ''' waler code uses for the same codes.
    ''' </summary>
    Public Enum WaleSectionType
        Normal = 0
        RC_BEAM = 0
        SingleSection = 0
        SteelSection = 0
        [Default] = 0
        Hydraulic = 1
        HEA_HEB_IPE = 1
        HYD = 1
        Timber = 2
        ConcreteBeam = 3
    End Enum

    ''' <summary>The wale supports of the project (box wales Type 0, ring walers Type 1).</summary>
    Public WaleSupports As New List(Of WaleSupport)

    ''' <summary>
    ''' A wale support: a box wale (Type 0, width B and length L) or a ring waler (Type 1) with
    ''' the waler section SectionIndex (into the wale sections, or the hydraulic walers when
    ''' UseHydraulicWalers).
    ''' </summary>
    Public Class WaleSupport
        Public Name As String
        Public Type As Integer
        Public RadiusType As Integer
        Public SectionIndex As Integer
        Public UseHydraulicWalers As Boolean
        Public B As Double
        Public L As Double

        ''' <summary>Copies this support into W.</summary>
        Public Sub Copy(ByRef W As WaleSupport)
            If W Is Nothing Then W = New WaleSupport
            W.Name = Name : W.Type = Type : W.RadiusType = RadiusType : W.SectionIndex = SectionIndex
            W.UseHydraulicWalers = UseHydraulicWalers : W.B = B : W.L = L
        End Sub

        ''' <summary>Lateral spring stiffness (force / length / length of wall) the support gives the wall.</summary>
        Public Function ReturnEquivalentLateralSpringStiffness(ByRef MyI As ProjectInformation, ByRef WaleSections() As WaleSection, ByRef HydraulicWalers As List(Of HydraulicWale), ByRef Key As String, ByRef P3 As Project3D_Deep) As Double
            Dim EA As Double = 0
            If UseHydraulicWalers Then
                If HydraulicWalers IsNot Nothing AndAlso SectionIndex >= 0 AndAlso SectionIndex < HydraulicWalers.Count Then
                    Dim H As HydraulicWale = HydraulicWalers(SectionIndex)
                    EA = H.MainSection.A * H.MainSection.E * MyI.ConvFY * If(H.UseMultipleBeams, Math.Max(1, H.nBeams), 1)
                End If
            ElseIf WaleSections IsNot Nothing AndAlso SectionIndex >= 0 AndAlso SectionIndex <= WaleSections.GetUpperBound(0) Then
                EA = WaleSection_EA(WaleSections(SectionIndex), MyI, P3)
            End If
            If EA <= 0 OrElse B <= 0 Then Key = "no stiffness (section or size missing)" : Return 0
            If Type = 1 Then
                ' ring of diameter B: a uniform pressure q shortens the ring, u = q·R² / EA
                Dim R As Double = B / 2
                Key = "ring waler: k = EA / R^2"
                Return EA / (R * R)
            End If
            ' box wale: the wale of length L passes q·L/2 to each cross waler of length B; both
            ' walls move half the shortening P·B / EA, so q = 4·EA / (L·B) · u
            If L <= 0 Then Key = "no stiffness (size missing)" : Return 0
            Key = "box wale: k = 4 EA / (L B)"
            Return 4.0# * EA / (L * B)
        End Function
    End Class

    ''' <summary>A wale beam of a design section at (x, z) on wall Wallindex, carried by support Supportindex.</summary>
    Public Class WaleBeam
        Public Index As Integer
        Public x As Double
        Public z As Double
        Public Angle As Double
        Public Wallindex As Integer
        Public Supportindex As Integer
        Public WalerSectionType As Integer
        Public IsActive() As Boolean
        Public StressCheck() As Double

        Public Sub SolveWaleBeams(ByRef WB As List(Of WaleBeam), ByRef DS As DesignSection, ByRef WaleSections() As WaleSection, ByRef CodeCounter As Integer, ByVal DSindex As Integer,
                                  ByRef SC As Steel_Code, ByRef CC As ConcreteCode, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep)
            If WB Is Nothing OrElse DS Is Nothing Then Exit Sub
            Dim MyI As ProjectInformation = DS.ProjectInfo
            Dim nSt As Integer = DS.GetNumberOfStages
            For Each W As WaleBeam In WB
                ReDim Preserve W.IsActive(nSt)
                ReDim W.StressCheck(nSt)
                If W.Supportindex < 0 OrElse W.Supportindex >= DS.Supports.Count Then Continue For
                Dim SP As Support = DS.Supports(W.Supportindex)
                If SP.S <= 0 Then Continue For
                Dim BM As SteelBeam, HasSteel As Boolean = False, nB As Double = 1
                Select Case W.WalerSectionType
                    Case 1
                        If P3.HydraulicWalers IsNot Nothing AndAlso W.Index >= 0 AndAlso W.Index < P3.HydraulicWalers.Count Then
                            BM = P3.HydraulicWalers(W.Index).MainSection : HasSteel = True
                            If P3.HydraulicWalers(W.Index).UseMultipleBeams Then nB = Math.Max(1, P3.HydraulicWalers(W.Index).nBeams)
                        End If
                    Case 0
                        If WaleSections IsNot Nothing AndAlso W.Index >= 0 AndAlso W.Index <= WaleSections.GetUpperBound(0) AndAlso WaleSections(W.Index).Type = 0 Then
                            BM = WaleSections(W.Index).BM : HasSteel = True
                            If WaleSections(W.Index).UseMultipleBeams Then nB = Math.Max(1, WaleSections(W.Index).nBeams)
                            If P3.Steel IsNot Nothing AndAlso WaleSections(W.Index).SteelMatIndex >= 0 AndAlso WaleSections(W.Index).SteelMatIndex <= P3.Steel.GetUpperBound(0) Then
                                Dim M As StructuralMaterial = P3.Steel(WaleSections(W.Index).SteelMatIndex)
                                If BM.E <= 0 Then BM.E = M.E
                                If BM.Fy <= 0 AndAlso M.Ft IsNot Nothing AndAlso M.Ft.Length > 0 Then BM.Fy = M.Ft(0)
                            End If
                        End If
                End Select
                For i As Integer = 0 To nSt
                    W.IsActive(i) = SP.IsActive IsNot Nothing AndAlso i <= SP.IsActive.GetUpperBound(0) AndAlso SP.IsActive(i)
                    If Not W.IsActive(i) OrElse Not HasSteel OrElse SP.Fx Is Nothing OrElse i > SP.Fx.GetUpperBound(0) Then Continue For
                    ' the wale spans between the supports at spacing S and carries the support
                    ' reaction spread over it: w = |Fx| / S, M = w·S²/10, V = 0.6·w·S (continuous wale)
                    Dim wq As Double = Math.Abs(SP.Fx(i)) / SP.S
                    Dim L As New BeamLoad
                    L.Mx = wq * SP.S * SP.S / 10.0#
                    L.Vy = 0.6 * wq * SP.S
                    Dim BC As Beam_Check
                    BC.Kx = 1 : BC.Ky = 1 : BC.Cb = 1 : BC.Lx = SP.S : BC.Ly = SP.S : BC.Lb = SP.S
                    MOD_SteelBeams.SteelSectionCheck(BM, L, BC, SC, MyI, nB, Nothing)
                    W.StressCheck(i) = Math.Round(Math.Max(BC.StressCheck, BC.StressCheckV), 3)
                Next
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG("      Wale beam at El. " & Math.Round(W.z, 3) & MyI.UnitL & ": largest stress check " & Math.Round(W.StressCheck.Max, 3))
            Next
        End Sub
    End Class

End Module
