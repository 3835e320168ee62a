''' <summary>
''' Models an elastoplastic interface with a tangential component (index 0) and a normal component
''' (index 1), with normal stress positive in tension. CalculationDepSnPlaneStrain forms an elastic
''' trial stress from the committed s. It limits that stress by a normal tension cutoff or a
''' Mohr-Coulomb criterion and returns both the stress and the tangent Dep. Results go to sTemp and
''' etotTemp, and only update commits them. Until the first update, both stiffnesses are multiplied
''' by 100.
''' </summary>
Public Class InterfaceFrictionLawOpt
    '[disp, contact opening]
    Dim Dn, Dt As Double
    Dim phi, psi As Double
    ''' <summary>
    ''' h and hp are tan(phi) and tan(psi), the friction and dilation coefficients.
    ''' </summary>
    Dim h, hp As Double
    Dim elasticOnly As Boolean = False
    Dim tol As Double = 0.00000001
    Dim c As Double
    Public Instalationstage As Boolean = True
    Dim Sinstall(1) As Double
    Dim s(1) As Double
    Public etot(1) As Double
    Dim sTemp(1), etotTemp(1) As Double

    ''' <summary>
    ''' Pt is the normal stress limit of the tension cutoff; New sets hasTensioncutoff to -1, and
    ''' any non-zero value selects the cutoff branch.
    ''' </summary>
    Dim Pt, hasTensioncutoff As Double

    Public Sub New(ByVal phi, ByVal psi, ByVal c, ByVal Kt, ByVal Kn, Optional ByVal iselastic = False)
        Me.psi = psi
        Me.phi = phi
        Dt = Kt
        Dn = Kn

        Me.c = c

        ' Angles are given in degrees and converted as angle/360·2π.
        hp = Math.Tan(psi / 360 * 2 * Math.PI)
        h = Math.Tan(phi / 360 * 2 * Math.PI)
        elasticOnly = iselastic
        hasTensioncutoff = -1
    End Sub
    Public Function copyMe()
        ' Builds a new instance from the inputs, so committed stress, strain and the installation
        ' flag start afresh.
        Return New InterfaceFrictionLawOpt(phi, psi, c, Dt, Dn, elasticOnly)
    End Function

    ''' <summary>
    ''' Dn and Dt are scaled in place for the installation stage and divided back before returning,
    ''' so the stored values stay the inputs.
    ''' </summary>
    Public Sub CalculationDepSnPlaneStrainElastic(ByRef Dep(,) As Double)
        Dim f As Double = 1
        If Instalationstage Then
            f = 100
        End If
        Dn = f * Dn
        Dt = f * Dt
        Dep(1, 1) = Dn
        Dep(0, 0) = Dt
        Dep(0, 1) = 0
        Dep(0, 1) = 0
        Dn = Dn / f
        Dt = Dt / f
    End Sub



    Public Sub CalculationDepSnPlaneStrain(ByRef de() As Double, ByRef Dep(,) As Double, ByRef Sn() As Double)
        Dim sxxt, syyt As Double
        ' Dep is cleared first so terms from an earlier call cannot remain.
        Dep(0, 0) = 0
        Dep(1, 0) = 0
        Dep(1, 1) = 0
        Dep(0, 1) = 0
        Dim f As Double = 1
        If Instalationstage Then
            f = 100
        End If
        Dn = f * Dn
        Dt = f * Dt
        'Mohr Coulomb able to handle just one plastic potential so if there's not an edge
        'the point is either yielded or not yielded
        'Calculates a trial stress
        sxxt = s(0) + Dt * de(0)  'tangential
        syyt = s(1) + Dn * de(1)  'normal
        If hasTensioncutoff <> 0 Then
            If syyt - Pt > tol Then
                ' Cuts the normal stress back to Pt: for example Dn = 1000, Pt = 0 and syyt = 5
                ' give DL = 0.005 and Sn(1) = 0. The normal tangent becomes zero while the shear
                ' stays elastic.
                Dim DL As Double = (syyt - Pt) / Dn

                Sn(1) = syyt - Dn * DL
                Sn(0) = sxxt

                Dep(1, 1) = 0
                Dep(0, 0) = Dt
                'Temp state change
                sTemp(1) = syyt - Dn * DL
                sTemp(0) = sxxt
                etotTemp(1) = etot(1) + de(1)
                etotTemp(0) = etot(0) + de(0)

            Else
                Sn(1) = syyt
                Sn(0) = sxxt

                Dep(1, 1) = Dn
                Dep(0, 0) = Dt
                'Temp state change
                sTemp(1) = syyt
                sTemp(0) = sxxt
                etotTemp(1) = etot(1) + de(1)
                etotTemp(0) = etot(0) + de(0)
            End If
        Else
            ' The criterion is |tau| + h·sigma_n - c, so compression raises the shear resistance;
            ' elasticOnly forces this elastic branch.
            If Math.Abs(sxxt) + h * syyt - c < tol Or elasticOnly Then ' If is less than zero is elastic
                Sn(1) = syyt
                Sn(0) = sxxt

                Dep(1, 1) = Dn
                Dep(0, 0) = Dt
                'Temp state change
                sTemp(1) = syyt
                sTemp(0) = sxxt
                etotTemp(1) = etot(1) + de(1)
                etotTemp(0) = etot(0) + de(0)
            Else
                'PROVIDES THE DEFAULT TO 0
                'RETURN FROM APEX

                Dim s As Integer = Math.Sign(sxxt)
                ' A single multiplier reduces tau along its own sign and sigma_n through hp.
                ' Example: Dt = 100, Dn = 200, h = 0.5, hp = 0, c = 0 and trial (10, -10) give f =
                ' 5, DL = 0.05 and stress (5, -10).
                Dim DL As Double = (Math.Abs(sxxt) + h * syyt - c) / (Dt + h * Dn * hp)
                Dim ff As Double = Math.Abs(Math.Abs(sxxt - DL * Dt * s) + h * (syyt - (DL * Dn * hp)) - c)
                ' The return is accepted only if tau keeps its sign and the point lies on the
                ' surface; otherwise the stress goes to the apex (0, c/h) with a zero diagonal
                ' tangent.
                If Math.Sign(sxxt - DL * Dt * s) = s And ff < tol Then
                    Sn(1) = syyt - DL * Dn * hp
                    Sn(0) = sxxt - DL * Dt * s
                    ' The diagonal terms lose their plastic part, and the off-diagonal terms
                    ' couple shear and normal through hp and h.
                    Dep(1, 1) = Dn - h * (Dn ^ 2) * hp / (Dt + h * Dn * hp)
                    Dep(0, 0) = Dt - s * (Dt ^ 2) * s / (Dt + h * Dn * hp)
                    Dep(1, 0) = -hp * Dn * Dt * s / (Dt + h * Dn * hp)
                    Dep(0, 1) = -h * Dn * Dt * s / (Dt + h * Dn * hp)

                    'change of state
                    sTemp(1) = Sn(1)
                    sTemp(0) = Sn(0)
                    etotTemp(1) = etot(1) + de(1)
                    etotTemp(0) = etot(0) + de(0)
                    If (Math.Abs(Sn(0)) + h * Sn(1) - c > tol) Then
                        MsgBox("f violated.")
                    End If
                Else
                    Sn(1) = c / h
                    Sn(0) = 0
                    Dep(0, 0) = 0
                    Dep(1, 1) = 0

                    sTemp(0) = Sn(0)
                    sTemp(1) = Sn(1)
                    etotTemp(0) = etot(0) + de(0)
                    etotTemp(1) = etot(1) + de(1)

                    If (Math.Abs(Sn(0)) + h * Sn(1) - c > tol) Then
                        MsgBox("f violated.")
                    End If
                End If
            End If
        End If
        ' Restores the unscaled stiffnesses on every path through this method.
        Dn = Dn / f
        Dt = Dt / f
    End Sub
    ''' <summary>
    ''' In this variant component 0 is paired with Dn and the friction term, and component 1 with
    ''' Dt. It has no cohesion, tension cutoff or installation scaling, and its apex is zero stress.
    ''' </summary>
    Public Sub CalculationDepSnPlaneStrainold(ByRef de() As Double, ByRef Dep(,) As Double, ByRef Sn() As Double)
        Dim sxxt, syyt As Double
        'Mohr Coulomb able to handle just one plastic potential so if there's not an edge
        'the point is either yielded or not yielded
        'Calculates a trial stress
        sxxt = s(0) + Dn * de(0)
        syyt = s(1) + Dt * de(1)
        If Math.Abs(syyt) + h * sxxt < tol Or elasticOnly Then ' If is less than zero is elastic

            Sn(0) = sxxt
            Sn(1) = syyt

            Dep(0, 0) = Dn
            Dep(1, 1) = Dt
            'Temp state change
            sTemp(0) = sxxt
            sTemp(1) = syyt
            etotTemp(0) = etot(0) + de(0)
            etotTemp(1) = etot(1) + de(1)
        Else
            'PROVIDES THE DEFAULT TO 0
            'RETURN FROM APEX

            Dim s As Integer = Math.Sign(syyt)
            Dim DL As Double = (Math.Abs(syyt) + h * sxxt) / (Dt + h * Dn * hp)
            Dim ff As Double = Math.Abs(Math.Abs(syyt - DL * Dt * s) + h * (sxxt - (DL * Dn * hp)))
            If Math.Sign(syyt - DL * Dt * s) = s And ff < tol Then
                Sn(0) = sxxt - DL * Dn * hp
                Sn(1) = syyt - DL * Dt * s
                Dep(0, 0) = Dn - h * (Dn ^ 2) * hp / (Dt + h * Dn * hp)
                Dep(1, 1) = Dt - s * (Dt ^ 2) * s / (Dt + h * Dn * hp)
                Dep(0, 1) = -hp * Dn * Dt * s / (Dt + h * Dn * hp)
                Dep(1, 0) = -h * Dn * Dt * s / (Dt + h * Dn * hp)
                'change od state
                sTemp(0) = Sn(0)
                sTemp(1) = Sn(1)
                etotTemp(0) = etot(0) + de(0)
                etotTemp(1) = etot(1) + de(1)
            Else

                Sn(0) = 0
                Sn(1) = 0

                Dep(0, 0) = 0
                Dep(1, 1) = 0
                'change od state
                sTemp(0) = Sn(0)
                sTemp(1) = Sn(1)
                etotTemp(0) = etot(0) + de(0)
                etotTemp(1) = etot(1) + de(1)
            End If
        End If
    End Sub
    Public Function getstress()
        ' Returns the committed array itself, not a copy.
        Return s
    End Function
    Public Function getetot()
        Return etot
    End Function
    Public Function getStressTemp()
        Return sTemp
    End Function
    ''' <summary>
    ''' Commits the trial state and ends the installation stage after the first accepted step, so
    ''' later calls use the unscaled stiffnesses.
    ''' </summary>
    Public Sub update()
        s(0) = sTemp(0)
        s(1) = sTemp(1)
        etot(0) = etotTemp(0)
        etot(1) = etotTemp(1)

        If Instalationstage = True Then Instalationstage = False
    End Sub

    
End Class
