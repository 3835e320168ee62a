' Computes soil resistances for a deep-excavation model: the active pressure on one spring, and
' the tieback head load reached when the head moves by a given amount. Tieback_R splits the bonded
' length into nF segments and asks tf_R for the ultimate unit skin friction at each node. It then
' iterates a load-transfer solution. A head-node displacement is carried along the tendon, reduced
' by elastic stretch, and the mobilized friction builds the tension. The total head movement, bond
' displacement plus free-length elongation, is then matched to dx. Both functions look up soil and
' layer at a point through the shared design section, boring and stage, and rebuild the equivalent
' boring first when custom layer lines are on.
Imports System.Math

Imports System.Windows.Forms
Imports VALRANO.MODsoils
Imports VALRANO.MOD_BoringClass
Imports VALRANO.MOD_ConcreteSections
Imports VALRANO.MOD_Supports
Imports VALRANO.MOD_StageClass


Partial Module MOD_DeepCalculator


    ''' <summary>
    ''' Sets the active pressure of spring MyN from its vertical stress sv, using a Coulomb
    ''' coefficient and a cohesion term scaled by 1+aKaC.
    ''' </summary>
    Public Sub SetSpringSactOnly(ByRef MyN As Integer, ByRef SPR As ModMain.SoilSpring, ByRef sv As Double, ByRef BETAW As Double, ByRef AlphaSur As Double, ByRef aKaC As Double)

        Dim KA1 As Double = Coulomb_Ka(SPR.Fr(MyN), BETAW, AlphaSur, 0, True, True)

        ' Example: Ka=0.333, sv=100, c=10 and aKaC=0 give 33.3-2*10*0.577, about 21.8.
        SPR.Sa(MyN) = KA1 * sv - 2 * SPR.c(MyN) * (KA1 * (1.0# + aKaC)) ^ 0.5


        ' Cohesion can drive the value negative (c=30 in the example gives about -1.3), so it is
        ' clipped to zero.
        SPR.Sa(MyN) = Max(0, SPR.Sa(MyN))

    End Sub

    ''' <summary>
    ''' Returns the head load mobilized at head displacement dx, with the fixed length split into nF
    ''' segments (nF+1 nodes). Only Tieback supports are solved; any other type returns 0 because
    ''' stage is never assigned.
    ''' </summary>
    Function Tieback_R(ByVal MyN As Integer,
                     ByVal dx As Double,
                     ByRef MyTB As MOD_Supports.Support, ByRef MyST As MOD_StageClass.Stage,
                     ByRef GWT As GroundWaterStageData,
                     ByRef myW As WallInstance, ByVal MyB As Boring,
                     ByVal nF As Integer,
                     ByRef MyU As Integer, ByRef MySoils() As Soil, ByRef tempUserCode As General_SoilCode,
                     ByRef DS As DesignSection, ByRef UseCustomLineMode As Boolean, ByRef UseSlopeCodeB As Boolean, ByRef Tiebacks As MOD_Tiebacks.Tieback(),
                     ByRef Slabs As MOD_ConcreteSections.ConcreteSection(), ByRef Soils As MODsoils.Soil(), ByRef P3 As MOD_3D_Project.Project3D_Deep) As Double


        ' Per-node arrays run 0..nF, with node 0 at the start of the bond zone and node nF at the
        ' tip.
        Dim X(nF) As Double
        Dim Y(nF) As Double
        Dim R_T(nF) As Double

        Dim K(nF) As Double
        Dim Delta(nF) As Double
        Dim s1(nF) As Double
        Dim LL(nF) As Double
        Dim alpha(nF) As Double
        Dim mpK_R(nF) As Double
        Dim mE_R(nF) As Double
        Dim nn(nF) As Double
        Dim mm(nF) As Double
        Dim Pstar(nF) As Double

        Dim CA(nF) As Double
        Dim Disp(nF) As Double
        Dim Tension(nF) As Double
        Dim stage As Double

        Dim Alpha_rad As Double
        Dim CU As Soil
        Dim b As Integer
        Dim dL As Double

        Dim X_fix As Double
        Dim A_tmp As Double
        Dim x_string As Double
        Dim X_lim As Double
        Dim A_free As Double
        Dim A_Treal As Double
        Dim bu As Integer
        Dim BA As Double
        Dim R_init As Double
        Dim X_anch As Double
        Dim ERR_LIM As Double
        Dim ERR_TOX As Double
        Dim En As Integer
        Dim TensionMax As Double
        Dim CAR As Double

        Dim CL As Integer
        Alpha_rad = MyTB.Angle * PI / 180

        Dim xUnit As Double
        xUnit = 1000

        Dim geomUnit As Double
        geomUnit = 12
        ' The defaults of 12 and 1000 are overwritten, so only the project factors ConvLD and
        ' ConvC take effect.
        geomUnit = DS.ProjectInfo.ConvLD

        xUnit = DS.ProjectInfo.ConvC

        Select Case MyTB.Type

            Case MOD_Supports.SupportType.Tieback

                ' Node 0 sits one free length back along the tendon axis from the head (X, Z),
                ' where the bond begins.
                X(0) = MyTB.X - MyTB.Lfree * Cos(Alpha_rad)
                Y(0) = MyTB.Z - MyTB.Lfree * Sin(Alpha_rad)
                dL = MyTB.Lfix / nF


                R_T(0) = Tiebacks(MyTB.Index).Dfix / geomUnit

                ' With custom layer lines, the equivalent boring is rebuilt at this X before the
                ' soil and layer lookups.
                If UseCustomLineMode Then DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, X(0), DS, MyB, MySoils, P3)
                CU = SoilAt_XYZ(MyN, X(0), Y(0), MyST, MyB, myW, MySoils, tempUserCode, False, DS, False, UseSlopeCodeB, False, Slabs, P3)
                CL = LayerAt_XYZ(MyN, X(0), Y(0), MyST, MyB, myW, DS, False, Soils, P3)

                If CL >= 0 Then
                    ' tf_R ignores its diameter argument, so passing R_T(0) here and raw Dfix at
                    ' later nodes gives the same friction.
                    K(0) = tf_R(MyN, X(0), Y(0), MyTB.Angle, R_T(0), MyST, GWT, myW, MyB, MyU, MySoils, tempUserCode, DS, False, UseSlopeCodeB, Slabs, Soils, P3)
                    ' Shear modulus G = E/(2(1+v)) of the layer at the node.
                    mE_R(0) = MySoils(MyB.MyLayers(CL).LayerIndx).E / (2 * (1 + MySoils(MyB.MyLayers(CL).LayerIndx).v))
                    mpK_R(0) = MySoils(MyB.MyLayers(CL).LayerIndx).m
                    ' With nn = 1/2^m, Pstar reaches exactly K when s1 = K/G, whatever m is.
                    nn(0) = 1 / 2 ^ mpK_R(0)
                Else
                    ' A node outside every layer gets zero capacity and adds nothing to
                    ' TensionMax.
                    K(0) = 0
                    nn(0) = 0
                    mpK_R(0) = 1
                End If

                For b = 1 To nF
                    X(b) = X(0) - dL * Cos(Alpha_rad) * b
                    Y(b) = Y(0) - dL * Sin(Alpha_rad) * b
                    R_T(b) = R_T(0)

                    If UseCustomLineMode Then DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, X(b), DS, MyB, MySoils, P3)
                    CU = SoilAt_XYZ(MyN, X(b), Y(b), MyST, MyB, myW, MySoils, tempUserCode, False, DS, False, UseSlopeCodeB, False, Slabs, P3)
                    CL = LayerAt_XYZ(MyN, X(b), Y(b), MyST, MyB, myW, DS, False, Soils, P3)
                    If CL >= 0 Then
                        K(b) = tf_R(MyN, X(b), Y(b), MyTB.Angle, Tiebacks(MyTB.Index).Dfix, MyST, GWT, myW, MyB, MyU, MySoils, tempUserCode, DS, False, UseSlopeCodeB, Slabs, Soils, P3)

                        mE_R(b) = MySoils(MyB.MyLayers(CL).LayerIndx).E / (2 * (1 + MySoils(MyB.MyLayers(CL).LayerIndx).v))
                        mpK_R(b) = MySoils(MyB.MyLayers(CL).LayerIndx).m
                        nn(b) = 1 / 2 ^ mpK_R(b)
                    Else
                        K(b) = 0
                        nn(b) = 0
                        mpK_R(b) = 1
                    End If

                Next b

                ' En sets the starting guess here and is later reset to count outer iterations.
                En = 20

                ' Example: dx=10 gives a first head-node displacement of 0.5.
                R_init = dx / En

                CAR = 4 * geomUnit

                A_free = MyTB.Lfree * geomUnit

                ' BA is the 2% band for inner tension convergence, and ERR_LIM is the 2% band on
                ' head displacement.
                BA = 0.02

                ERR_LIM = 0.02

                bu = 0

                En = 0

                For b = 0 To nF - 1
                    ' Sums full friction K on every segment, using the same two-node expression as
                    ' the mobilized tension, to give the cap on head load.
                    TensionMax += dL * PI * (K(b) * R_T(b) + K(b + 1) * R_T(b + 1))
                Next b

                X_fix = -2000
                ' Axial stiffness EA of the tendon, used both for bond-segment stretch and
                ' free-length elongation.
                A_Treal = Tiebacks(MyTB.Index).Afree * Tiebacks(MyTB.Index).Efree
                A_tmp = Tiebacks(MyTB.Index).Afree * Tiebacks(MyTB.Index).Efree

                '*******************************STEP 0 ***************************************

                Disp(0) = R_init
                s1(0) = Disp(0) / (R_T(0) * CAR)


                '************************************************************************
                'Condizione al contorno sul PStar
                '************************************************************************

                Try

                    ' With m=1, nn=0.5 and Pstar reduces to G*s1, which the next line caps at K.
                    Pstar(0) = nn(0) * K(0) * (s1(0) / (0.5 * K(0) / mE_R(0))) ^ mpK_R(0)

                    Pstar(0) = Min(K(0), Pstar(0))


                Catch ex As Exception

                    Pstar(0) = 0

                End Try

                ' Pstar(1) is still zero at this point, so the first estimate counts only the
                ' head-node friction over one segment.
                Tension(0) = Tension(0) + PI * (Pstar(0) * R_T(0) + Pstar(1) * R_T(1)) * dL


                X_anch = Tension(0)


                ' The outer loop adjusts Disp(0) until head movement matches dx. bu counts
                ' consecutive inner passes at a fixed Disp(0) and is reset after each outer step.
                Do

                    bu = bu + 1

                    '*******************case 1 ControlLength>FreeLength************************************

                    For b = 1 To nF

                        ' Elastic stretch of one segment, T*dL/EA, is how much less the next node
                        ' slips.
                        x_string = Tension(b - 1) * dL * geomUnit / A_Treal

                        Disp(b) = Disp(b - 1) - x_string

                        If Disp(b) > 0 Then

                            Try

                                s1(b) = Disp(b) / (R_T(b) * CAR)

                                Pstar(b) = nn(b) * K(b) * (s1(b) / (0.5 * K(b) / mE_R(b))) ^ mpK_R(b)

                                Pstar(b) = Min(K(b), Pstar(b))

                                ' Tension passed on drops by the friction of the segment between
                                ' b-1 and b, floored at zero.
                                Tension(b) = Tension(b - 1) - PI * (Pstar(b) * R_T(b) + Pstar(b - 1) * R_T(b - 1)) * dL

                                Tension(b) = Max(Tension(b), 0)

                            Catch ex As Exception
                                Pstar(b) = 0
                            End Try

                        ElseIf Disp(b) = 0 Then

                            Exit For

                        ElseIf Disp(b) < 0 Then

                            Try

                                ' When slip turns negative inside segment b, the tension at b-1 is
                                ' scaled by the fraction of the segment still slipping. For
                                ' example, Disp(b-1)=0.2 and Disp(b)=-0.05 give a factor of 0.75.
                                Tension(b - 1) = Tension(b - 1) * ((Disp(b - 1) - Abs(Disp(b))) / Disp(b - 1))

                            Catch ex As Exception

                                Tension(b - 1) = Tension(b - 1)

                            End Try

                            Exit For

                        End If

                    Next b

                    ' Rebuilds tension from the tip to the head by adding each segment's friction,
                    ' so Tension(0) becomes the head load implied by the current friction profile.
                    For b = (nF - 1) To 0 Step -1

                        Tension(b) = Tension(b + 1) + PI * (Pstar(b) * R_T(b) + Pstar(b + 1) * R_T(b + 1)) * dL

                    Next b

                    ' Head load is capped at full bond capacity. Otherwise it counts as converged
                    ' only within ±2% of the previous pass, and a pass outside that band repeats
                    ' with the new value.
                    If Tension(0) > TensionMax Then
                        Tension(0) = TensionMax
                        X_anch = Tension(0)
                    Else
                        If Tension(0) >= (1 - BA) * X_anch And Tension(0) <= (1 + BA) * X_anch Then
                            X_anch = Tension(0)
                        Else
                            If bu > 100 Then
                                ' After more than 100 passes without settling, stage takes X_fix
                                ' and flow falls through to the head-displacement check using the
                                ' last X_anch.
                                stage = X_fix
                            Else
                                X_anch = Tension(0)
                                Continue Do
                            End If
                        End If
                    End If

                    En += 1
                    '****************************case 2 ControlLength < FreeLength************************************

                    x_string = X_anch * A_free / A_tmp

                    ' Head movement is bond-zone displacement plus free-length elongation,
                    ' T*Lfree/EA.
                    X_lim = Disp(0) + x_string

                    ERR_TOX = dx - X_lim

                    ' Example: dx=10 accepts X_lim between 9.8 and 10.2.
                    If Abs(ERR_TOX) <= ERR_LIM * dx Then
                        stage = X_anch
                        Exit Do
                    End If

                    If X_lim > 0 Then
                        ' Disp(0) is scaled by roughly dx/X_lim, and tension rises by the relative
                        ' error less the new Disp(0). For example, Disp(0)=0.5, X_lim=5 and dx=10
                        ' give Disp(0)=1.0 and Tension(0) multiplied by 1+(5-1)/5=1.8.
                        Disp(0) = Disp(0) + ERR_TOX * Disp(0) / X_lim
                        Tension(0) = Tension(0) + Tension(0) * ((ERR_TOX - Disp(0)) / X_lim)
                        X_anch = Tension(0)
                    Else
                        ' Without positive head movement, proportional scaling cannot be used, so
                        ' Disp(0) moves by a third of the error instead.
                        Disp(0) = Disp(0) + ERR_TOX / 3
                        Tension(0) = Tension(0)
                    End If

                    X_anch = Tension(0)

                    ' Head-node slip and friction are refreshed here because the inner loop starts
                    ' at node 1.
                    s1(0) = Disp(0) / (R_T(0) * CAR)

                    Try
                        Pstar(0) = nn(0) * K(0) * (s1(0) / (0.5 * K(0) / mE_R(0))) ^ mpK_R(0)
                        Pstar(0) = Min(K(0), Pstar(0))
                    Catch ex As Exception
                        Pstar(0) = 0
                    End Try

                    ' After more than 100 outer steps, the last head load is returned even if dx
                    ' is not matched.
                    If En > 100 Then

                        stage = X_anch
                        Exit Do

                    End If

                    bu = 0

                Loop

            Case Else

        End Select


        Tieback_R = stage


    End Function

    ''' <summary>
    ''' Returns ultimate unit skin friction at (X, Y) for an anchor at angle A: a normal stress from
    ''' vertical and lateral stresses times tan(friction angle), plus cohesion.
    ''' </summary>
    Function tf_R(ByVal MyN As Integer, ByVal X As Double, ByVal Y As Double, ByVal A As Double, ByVal D As Double, ByRef MyST As MOD_StageClass.Stage, ByRef GWT As GroundWaterStageData, ByRef myW As WallInstance, ByVal MyB As Boring, ByRef MyU As Integer,
                            ByRef MySoils() As Soil, ByRef tempUserCode As General_SoilCode, ByRef DS As DesignSection, ByRef UseCustomLineMode As Boolean, ByRef UseSlopeCodeB As Boolean, ByRef Slabs As ConcreteSection(), ByRef Soils As Soil(), ByRef P3 As Project3D_Deep) As Double

        Dim dh As Double
        Dim us, SV, SH As Double
        Dim CU As Soil
        Dim CL As Integer
        Dim Alpha_rad As Double

        Dim Ko As Double

        Dim TT As Double

        Alpha_rad = A * PI / 180

        Dim xUnit As Double
        xUnit = 1000

        ' Dividing by 1/ConvC multiplies cohesion by ConvC, bringing it into stress units.
        xUnit = 1 / DS.ProjectInfo.ConvC

        dh = Water_EL(MyN, GWT, X, myW.X)

        ' Water elevation and pore pressure at the point feed the vertical stress computed by SVE.
        us = Water_U(MyN, GWT, X, Y, myW.X, MyU, DS.ProjectInfo, DS)

        If UseCustomLineMode Then DS.LayerLines(0).GenerateEquivalentBoringAtX(MyN, X, DS, MyB, MySoils, P3)

        SV = SVE(Slabs, MyN, X, Y, dh, us, MyST, MyB, myW, True, MyU, MySoils, DS, True, False, SoilCodes(0), False, P3)

        CU = SoilAt_XYZ(MyN, X, Y, MyST, MyB, myW, MySoils, tempUserCode, False, DS, False, UseSlopeCodeB, False, Slabs, P3)

        CL = ModMain.LayerAt_XYZ(MyN, X, Y, MyST, MyB, myW, DS, False, Soils, P3)

        If (CL >= 0) Then

            ' Ko holds a horizontal stress here, SV times the layer's at-rest coefficient, and is
            ' 0 outside any layer.
            Ko = SV * MyB.MyLayers(CL).Ko

        Else

            Ko = 0

        End If


        ' Averages the stress components acting across the inclined tendon. For example, A=30°,
        ' SV=100 and layer Ko=0.5 give (86.6+25+25)/2, about 68.3.
        SH = (Abs(SV * Cos(Alpha_rad)) + Abs(Ko * Sin(Alpha_rad)) + Abs(Ko * Sin(Alpha_rad))) / 2


        ' Friction angle and cohesion come from the soil at the point, while Ko comes from the
        ' boring layer.
        TT = SH * Tan(CU.FR * PI / 180) + CU.c / xUnit
        tf_R = TT

    End Function

End Module
