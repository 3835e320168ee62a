''' <summary>
''' The steel member calculator of walls, walers, connections and composite sections: capacities
''' and checks of a steel section under axial load, moments and shear with a steel code (see
''' MOD_SteelBeams.SteelSectionCheck for the formulas).
''' </summary>
Module MOD_SteelBeamCalculator

    Public Class SteelBeamCalculator

        ''' <summary>E and Fy of the section, or of project steel SteelMatIndex where the section has none.</summary>
        Private Shared Sub PassMaterial(ByRef BM As SteelBeam, ByVal SteelMatIndex As Integer)
            Dim P3 As MOD_3D_Project.Project3D_Deep = MOD_3D_Project.Project3D
            If P3 Is Nothing OrElse P3.Steel Is Nothing OrElse SteelMatIndex < 0 OrElse SteelMatIndex > P3.Steel.GetUpperBound(0) Then Exit Sub
            Dim M As StructuralMaterial = P3.Steel(SteelMatIndex)
            If BM.E <= 0 Then BM.E = M.E
            If BM.Fy <= 0 AndAlso M.Ft IsNot Nothing AndAlso M.Ft.Length > 0 Then BM.Fy = M.Ft(0)
        End Sub

        ''' <summary>
        ''' The strong-axis moment capacity of BM (times the code factor) while it carries the axial
        ''' load P; BC gets the capacities and the check of P, Mx, My and the shear V.
        ''' </summary>
        Public Function Mall_SteelBeam(ByVal BM As SteelBeam, ByRef C As Steel_Code, ByRef BC As Beam_Check, ByVal P As Double, ByVal MyU As Integer, ByVal Mx As Double, ByVal My As Double,
                                       ByVal OptDoubleMember As Boolean, ByVal SteelMatIndex As Integer, ByRef MyXML As MyXML_Result, ByVal V As Double, ByRef MyI As ProjectInformation) As Double
            PassMaterial(BM, SteelMatIndex)
            Dim L As New BeamLoad With {.P = P, .Mx = Mx, .Myy = My, .Vy = V}
            MOD_SteelBeams.SteelSectionCheck(BM, L, BC, C, MyI, If(OptDoubleMember, 2.0#, 1.0#), MyXML)
            Return BC.MaX
        End Function

        ''' <summary>Checks BM under L (combined axial, bending and shear); Msg gets the outcome.</summary>
        Public Sub Analyze_SteelBeamComb(ByVal BM As SteelBeam, ByRef L As BeamLoad, ByRef BC As Beam_Check, ByRef Msg As String, ByRef C As Steel_Code, ByVal MyU As Integer,
                                         ByVal SteelMatIndex As Integer, ByVal UseDoubleChannel As Boolean, ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation)
            PassMaterial(BM, SteelMatIndex)
            MOD_SteelBeams.SteelSectionCheck(BM, L, BC, C, MyI, If(UseDoubleChannel, 2.0#, 1.0#), MyXML)
            Msg = BM.DES & ": stress check " & Math.Round(BC.StressCheck, 3) & ", shear check " & Math.Round(BC.StressCheckV, 3) &
                  If(BC.StressCheck <= 1.0# AndAlso BC.StressCheckV <= 1.0#, " OK", " NG")
        End Sub

        ''' <summary>Shear capacities of BM about both axes with the shear fraction Rv of Fy: Rv·Fy·Aw.</summary>
        Public Sub SteelBeam_SetGeneralShearCaps(ByRef BC As Beam_Check, ByVal BM As SteelBeam, ByVal Rv As Double, ByVal Fy As Double, ByRef MyI As ProjectInformation)
            Dim Aw As Double, Af As Double
            Select Case BM.Type
                Case MOD_SteelBeams.SteelType_Pipe
                    Aw = BM.A / 2 : Af = BM.A / 2
                Case MOD_SteelBeams.SteelType_Tube
                    Aw = 2 * BM.D * BM.tw : Af = 2 * BM.bf * If(BM.tf > 0, BM.tf, BM.tw)
                Case Else
                    Aw = BM.D * BM.tw : Af = 2 * BM.bf * BM.tf
            End Select
            BC.VcapXX = Rv * Fy * Aw * MyI.ConvFY
            BC.VcapYY = Rv * Fy * Af * MyI.ConvFY
        End Sub

        ''' <summary>AISC 360-16 E3 compressive strength of BM over the unbraced lengths of BC (code factor included).</summary>
        Public Function Pu_AISC_360_16(ByVal BM As SteelBeam, ByRef BC As Beam_Check, ByRef C As Steel_Code, ByRef MyI As ProjectInformation, ByVal IsASD As Boolean, ByRef Warnings As List(Of String)) As Double
            Dim L As New BeamLoad
            MOD_SteelBeams.SteelSectionCheck(BM, L, BC, C, MyI, 1.0#, Nothing)
            Dim KLr As Double = Slenderness(BM, BC, MyI)
            If KLr > 200 AndAlso Warnings IsNot Nothing Then Warnings.Add(BM.DES & ": slenderness KL/r = " & Math.Round(KLr, 1) & " exceeds 200.")
            Return BC.Pa
        End Function

        ''' <summary>
        ''' Compressive strength of a gusset plate (AISC 360-16 J4.4): Fy·Ag when KL/r is 25 or less,
        ''' else the E3 strength; times the code factor.
        ''' </summary>
        Public Function GussetPlatePu_AISC_360_16(ByVal BM As SteelBeam, ByRef BC As Beam_Check, ByRef C As Steel_Code, ByRef MyI As ProjectInformation, ByVal IsASD As Boolean, ByRef Warnings As List(Of String)) As Double
            Dim KLr As Double = Slenderness(BM, BC, MyI)
            If KLr <= 25 Then
                BC.Pa = C.Rc * BM.Fy * BM.A * MyI.ConvFY
                Return BC.Pa
            End If
            Return Pu_AISC_360_16(BM, BC, C, MyI, IsASD, Warnings)
        End Function

        Private Shared Function Slenderness(ByRef BM As SteelBeam, ByRef BC As Beam_Check, ByRef MyI As ProjectInformation) As Double
            Dim rx As Double = If(BM.rX > 0, BM.rX, If(BM.A > 0, Math.Sqrt(BM.Ixx / BM.A), 0))
            Dim ry As Double = If(BM.rY > 0, BM.rY, If(BM.A > 0, Math.Sqrt(BM.Iyy / BM.A), 0))
            Dim K1 As Double = If(BC.Kx > 0, BC.Kx, 1.0#), K2 As Double = If(BC.Ky > 0, BC.Ky, 1.0#)
            Dim S As Double = 0
            If rx > 0 Then S = K1 * BC.Lx / MyI.ConvDX / rx
            If ry > 0 Then S = Math.Max(S, K2 * BC.Ly / MyI.ConvDX / ry)
            Return S
        End Function

        ''' <summary>
        ''' EN 1993-1-1 6.2.6 shear area for a load parallel to the web: rolled I and channel sections
        ''' A - 2·b·tf + (tw + 2r)·tf (r = k - tf), not less than hw·tw; tubes A·D / (b + D); pipes 2A/π.
        ''' </summary>
        Public Function EC7_ShearArea_Avx(ByVal BM As SteelBeam, ByRef MyXML As MyXML_Result, ByRef MyI As ProjectInformation) As Double
            Dim Av As Double
            Select Case BM.Type
                Case MOD_SteelBeams.SteelType_Pipe
                    Av = 2 * BM.A / Math.PI
                Case MOD_SteelBeams.SteelType_Tube
                    Av = If(BM.bf + BM.D > 0, BM.A * BM.D / (BM.bf + BM.D), 0)
                Case Else
                    Dim r As Double = Math.Max(0, BM.k - BM.tf)
                    Av = Math.Max(BM.A - 2 * BM.bf * BM.tf + (BM.tw + 2 * r) * BM.tf, (BM.D - 2 * BM.tf) * BM.tw)
            End Select
            If MyXML IsNot Nothing Then MyXML.Add_SimpleEqual("Shear area A", "v", Math.Round(Av, MyI.RoundA), MyI.UnitA)
            Return Av
        End Function

        ''' <summary>EN 1993-1-1 (6.18): V_pl,Rd = Av·fy / (√3·γM0), a force.</summary>
        Public Function EC7_Shear_VplRD(ByVal Av As Double, ByVal Fy As Double, ByRef C As Steel_Code, ByRef MyI As ProjectInformation, ByRef MyXML As MyXML_Result, ByVal Axis As String) As Double
            Dim V As Double = Av * Fy / (Math.Sqrt(3.0#) * If(C.GammaM0 > 0, C.GammaM0, 1.0#)) * MyI.ConvFY
            If MyXML IsNot Nothing Then MyXML.Add_SimpleEqual("V", "pl,Rd," & Axis, Math.Round(V, MyI.RoundF), MyI.UnitF & "·" & MyI.UnitL)
            Return V
        End Function

    End Class

End Module
