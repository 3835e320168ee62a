' Computes the horizontal Rankine-type thrust on a vertical soil slice by sampling soil, pore
' pressure and vertical stress at evenly spaced elevations and integrating with the trapezoid
' rule. The main function fills per-point arrays of friction angle in radians, scaled cohesion,
' water pressure, vertical stress and Ka, then sums trapezoids between consecutive points. With
' custom layer lines, an equivalent boring at the slice x is generated before any soil lookup. A
' private helper interpolates an active value between two elevations, and a structure groups ratio
' and elevation arrays with a calculated flag.
Option Strict Off
Option Explicit On


Imports DeepEx
Imports DeepEx.DeepExLibrary
Imports VALRANO.ModMain

Partial Module MOD_SlopeActivePassive
    Partial Public Class ActivePassivePressureCalculator


        ''' <summary>
        ''' Arrays are sized VER_Ndiv+1 so indices 0 to VER_Ndiv cover both slice ends. KaAverage
        ''' acts as an in/out request: a non-negative input asks for the average Ka back.
        ''' </summary>
        Public Function Fhorizontal_VSliceSoil_Rankine(ByRef P3 As Project3D_Deep, ByRef ST As Stage, MyN As Integer, ByRef xs As Double, ByRef ys As Double, ByRef yt As Double, ByRef VER_Ndiv As Integer, ByRef GWT As GroundWaterStageData, MyB As Boring, ByRef MyWi As WallInstance, ByRef MySoils() As Soil, ByRef tempUserCode As General_SoilCode, ByRef DS As DesignSection, AddWaterB As Boolean, DR_Side As Integer, ByRef SoilCase1 As Integer, ByRef UseCustomLineMode As Boolean, ByRef FwaterX As Double, ByRef ZwaterX As Double, ByRef MyW As WallResults, Optional ByRef KaAverage As Double = -1) As Double

            If UseCustomLineMode Then
                ' Called before the sampling loop, which reads MyB and MySoils that this call also
                ' receives.
                DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, xs, DS, MyB, MySoils, P3)
            End If

            Dim TOT As Double
            Dim GAM(VER_Ndiv) As Double
            Dim C_(VER_Ndiv) As Double
            Dim ALFACOEFF(VER_Ndiv) As Double
            Dim EL(VER_Ndiv) As Double
            Dim EL1 As Double
            Dim EL2 As Double
            Dim SV1_2 As Double
            Dim SV2_2 As Double
            Dim Fhorizontal_Surfactio As Double
            Dim SW As Double
            Dim Fhorizontal_SoilResAC As Double
            Dim W_P As Double
            Dim W_Ptan As Double
            Dim W_Ptan_Tot As Double
            Dim Sur As Double = 0
            Dim Deltah As Double
            Dim Z As Integer
            Dim Gammaw As Double
            Dim Wa(VER_Ndiv) As Double
            Dim Vertical_Stress(VER_Ndiv) As Double
            Dim Ama As Double = 0
            Dim Ama_array(VER_Ndiv) As Double
            Dim Ka(VER_Ndiv) As Double
            Dim UnitPeso As Double = 1000.0#
            Dim MySoil As Soil
            Dim Delta As Double, dummy As Double
            Dim Ama1 As Double, Ama2 As Double

            ' Divisor for cohesion: 1000 for unit system 1, the reciprocal of ConvC for system 2
            ' and above; any other value keeps the 1000 default.
            Select Case DS.ProjectInfo.UnitSystem
                Case 1
                    UnitPeso = 1000.0
                Case Is >= 2
                    UnitPeso = 1 / DS.ProjectInfo.ConvC
            End Select

            Dim Hstep As Double, ELW As Double, UuW As Double

            ' Example: yt=10, ys=4, VER_Ndiv=3 gives Hstep=2 and sample elevations 10, 8, 6, 4.
            Hstep = (yt - ys) / VER_Ndiv

            ELW = Water_EL(MyN, GWT, xs, MyWi.X)

            EL(0) = yt
            For Z = 0 To VER_Ndiv
                EL(Z) = yt - Z * (yt - ys) / VER_Ndiv
                MySoil = SoilAt_XYZ(MyN, xs, EL(Z), ST, MyB, MyWi, MySoils, tempUserCode, False, DS, False, False, False, P3.Slabs, P3)

                ' Degrees to radians, e.g. 30 degrees gives about 0.5236.
                ALFACOEFF(Z) = (MySoil.FR * Math.PI) / 180
                C_(Z) = MySoil.c / UnitPeso

                GAM(Z) = MySoil.v
                Wa(Z) = Water_UatXYZ(MyN, GWT, MyWi, ST, ST, xs, EL(Z), 0, DS.ProjectInfo.UnitSystem, DS.ProjectInfo, DS, MyW, P3)

                Vertical_Stress(Z) = SVE(P3.Slabs, MyN, xs, EL(Z), ELW, Wa(Z), ST, MyB, MyWi, True, DS.ProjectInfo.UnitSystem, MySoils, DS, False, UseCustomLineMode, tempUserCode, False, P3)

                Ama = 0
                Return_WallFriction(ALFACOEFF(Z), MyWi, Math.PI / 2, Delta, ST.UseWallFRA, MyWi.OptUseDifferentActiveDelta)
                Ama_array(Z) = Ama
                Sur = 0

                ' Ka for a vertical back (pi/2), with Sur and Ama reset to 0 at every point.
                Ka(Z) = Coulomb_Ka(ALFACOEFF(Z), Math.PI / 2, Sur, Ama, True, True)      'Calcolo di KA
            Next

            Delta = 0
            For Z = 0 To VER_Ndiv - 1

                ' Active stress Ka*sv - 2c*sqrt(Ka), clipped at zero so cohesion never yields
                ' tension; e.g. Ka=0.333, sv=30, c=5 gives 10-5.77=4.23.
                SV1_2 = System.Math.Max((Ka(Z) * Vertical_Stress(Z)) - 2 * C_(Z) * Math.Sqrt(Ka(Z)), 0)
                SV2_2 = System.Math.Max((Ka(Z + 1) * Vertical_Stress(Z + 1)) - 2 * C_(Z + 1) * Math.Sqrt(Ka(Z + 1)), 0)

                ' Water is added after the clip, so it acts in full even where soil stress is
                ' zero.
                If AddWaterB Then
                    SV1_2 = SV1_2 + Wa(Z)
                    SV2_2 = SV2_2 + Wa(Z + 1)
                End If

                ' One trapezoid over a step; summing every step integrates pressure from yt down
                ' to ys.
                Fhorizontal_Surfactio = Hstep * (SV1_2 + SV2_2) / 2
                Fhorizontal_SoilResAC = Hstep * (Ama1 + Ama2) / 2
                W_Ptan = Fhorizontal_Surfactio + Fhorizontal_SoilResAC
                SV1_2 = SV1_2 + Ama1
                SV2_2 = SV2_2 + Ama2
                TOT = TOT + W_Ptan
                Ama1 = Ama2
            Next

            ' A non-negative input is replaced by Array_FindAverage over all VER_Ndiv+1 Ka values.
            If KaAverage >= 0 Then
                KaAverage = Array_FindAverage(Ka, -1)
            End If

            Return TOT
        End Function


        ''' <summary>
        ''' Interpolates a value at EL between EL1 above and EL2 below: the SV2 term grows linearly
        ''' from 0 at EL1 to SV2 at EL2, while the FHactTOP term grows from EL2 and is divided by
        ''' KAsoil and the span squared.
        ''' </summary>
        Private Function FH_act_SoilSpringTemp(ByRef S As SoilSpring,
                                               ByRef MyN As Integer,
                                               ByRef EL As Double,
                                               ByRef EL1 As Double, ByRef EL2 As Double,
                                               ByRef FHactTOP As Double, ByRef SV2 As Double,
                                               Optional ByRef KaAverage As Double = -1) As Double

            Dim FH_act_dist As Double
            Dim DELTAEL As Double

            Dim KAsoil As Double

            ' Ka from the spring's friction for index MyN, unless a positive KaAverage overrides
            ' it.
            KAsoil = MODsoils.Rankine_Ka(S.Fr(MyN), True)
            If KaAverage > 0 Then KAsoil = KaAverage

            DELTAEL = EL1 - (EL2)
            ' A zero or inverted span returns 0 and avoids division by zero.
            If DELTAEL > 0 Then
                FH_act_dist = (SV2 * (EL1 - EL)) / DELTAEL + FHactTOP * (EL - EL2) / (KAsoil * DELTAEL ^ 2)
            End If

            Return FH_act_dist
        End Function
    End Class


    ''' <summary>
    ''' Ratio arrays RATI and RATJ kept alongside elevations EL, with IsCalculated marking whether
    ''' they hold results.
    ''' </summary>
    Public Structure Ratios2D3Darching
        Dim IsCalculated As Boolean
        Dim RATI() As Double
        Dim RATJ() As Double
        Dim EL() As Double
    End Structure


End Module
