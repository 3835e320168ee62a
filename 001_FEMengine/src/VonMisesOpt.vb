''' <summary>
''' Von Mises material, elastic perfectly plastic, for undrained (total stress) clay: yield when
''' sqrt(J2) reaches c, so that in plane strain the largest shear stress (s1 - s3)/2 equals c.
''' Radial return. Plane strain arrays hold xx, yy, xy (tensor shear in etot) and zz; the principal
''' routines (soil tests) hold three principal values.
''' </summary>
Public Class VonMisesOpt
    Inherits constitutiveLawOpt
    Public ModelType As String = "VonMises"
    Dim E As Double
    Dim v As Double
    Dim G As Double
    Dim K As Double
    Dim co As Double
    Dim fsActual As Double = 1
    Dim tol As Double = 0.000001
    ''' <summary>
    ''' Ratio c / sqrt(J2 trial) of the last return (1 when elastic) and the unit flow direction
    ''' of the trial deviator, read by the tangent routines.
    ''' </summary>
    Dim beta As Double = 1
    Dim n(3) As Double
    Dim etot(3), stot(3), etotTemp(3), stotTemp(3) As Double

    Public Sub New(ByVal MATid, ByVal E, ByVal v, ByVal c, ByVal Kw)
        Me.MATid = MATid
        Me.Kw = Kw
        Me.E = E
        Me.v = v
        Me.co = c
        G = Me.E / 2 / (1 + Me.v)
        K = Me.E / 3 / (1 - 2 * Me.v)
    End Sub

    Public Function CopyMat()
        Return New VonMisesOpt(MATid, E, v, co, Kw)
    End Function

    Public Function getetot()
        Return etot.Clone
    End Function

    ''' <summary>
    ''' Returns onto the yield surface: s holds the four trial components (normal ones and the
    ''' shear s(2) counted twice in the norm when planeStrain, else three principal values).
    ''' </summary>
    Private Sub radialReturn(ByRef s() As Double, ByVal planeStrain As Boolean)
        Dim p As Double
        If planeStrain Then
            p = (s(0) + s(1) + s(3)) / 3
        Else
            p = (s(0) + s(1) + s(2)) / 3
        End If
        Dim d(3) As Double
        Dim norm2 As Double = 0
        For i = 0 To s.GetUpperBound(0)
            If planeStrain And i = 2 Then
                d(i) = s(i)
                norm2 += 2 * d(i) ^ 2
            Else
                d(i) = s(i) - p
                norm2 += d(i) ^ 2
            End If
        Next
        Dim sqJ2 As Double = Math.Sqrt(norm2 / 2)
        Dim normd As Double = Math.Sqrt(norm2)
        For i = 0 To 3
            n(i) = If(normd > 0, d(i) / normd, 0)
        Next
        If sqJ2 - co > tol * Math.Max(Math.Abs(co), 1) Then
            beta = co / sqJ2
            IsYielded = True
            For i = 0 To s.GetUpperBound(0)
                If planeStrain And i = 2 Then
                    s(i) = beta * d(i)
                Else
                    s(i) = p + beta * d(i)
                End If
            Next
        Else
            beta = 1
            IsYielded = False
        End If
    End Sub

    Public Overrides Sub CalculationSnPlaneStrain(ByRef de() As Double, ByRef Sn() As Double)
        Dim dev As Double = de(0) + de(1)
        Dim s(3) As Double
        s(0) = stot(0) + 2 * G * (de(0) - dev / 3) + K * dev
        s(1) = stot(1) + 2 * G * (de(1) - dev / 3) + K * dev
        s(2) = stot(2) + G * de(2)
        s(3) = stot(3) + 2 * G * (-dev / 3) + K * dev
        radialReturn(s, True)
        For i = 0 To 3
            stotTemp(i) = s(i)
            Sn(i) = s(i)
        Next
        etotTemp(0) = etot(0) + de(0)
        etotTemp(1) = etot(1) + de(1)
        etotTemp(2) = etot(2) + de(2) / 2
        etotTemp(3) = etot(3)
    End Sub

    ''' <summary>
    ''' Consistent tangent K m m + 2G beta (DEVPRJ - n n) after a return, elastic otherwise.
    ''' </summary>
    Public Overrides Sub CalculationDnPlaneStrain(ByRef Dn(,) As Double)
        For i = 0 To 2
            For j = 0 To 2
                Dn(i, j) = K * ConstantValues.SOPID(i) * ConstantValues.SOPID(j) + 2 * G * ConstantValues.DEVPRJ(i, j)
                If IsYielded Then Dn(i, j) -= 2 * G * ((1 - beta) * ConstantValues.DEVPRJ(i, j) + beta * n(i) * n(j))
            Next
        Next
    End Sub

    Public Overrides Sub CalculationDnPlaneStrainElastic(ByRef Dn(,) As Double)
        For i = 0 To 2
            For j = 0 To 2
                Dn(i, j) = K * ConstantValues.SOPID(i) * ConstantValues.SOPID(j) + 2 * G * ConstantValues.DEVPRJ(i, j)
            Next
        Next
    End Sub

    Public Overrides Sub CalculationSnPrinc(ByRef de() As Double, ByRef Sn() As Double)
        Dim dev As Double = de(0) + de(1) + de(2)
        Dim s(2) As Double
        For i = 0 To 2
            s(i) = stot(i) + 2 * G * (de(i) - dev / 3) + K * dev
        Next
        radialReturn(s, False)
        For i = 0 To 2
            stotTemp(i) = s(i)
            Sn(i) = s(i)
            etotTemp(i) = etot(i) + de(i)
        Next
    End Sub

    Public Overrides Sub CalculationDnPrinc(ByRef Dn(,) As Double)
        For i = 0 To 2
            For j = 0 To 2
                Dim idev As Double = If(i = j, 1.0, 0.0) - 1 / 3
                Dn(i, j) = K + 2 * G * idev
                If IsYielded Then Dn(i, j) -= 2 * G * ((1 - beta) * idev + beta * n(i) * n(j))
            Next
        Next
    End Sub

    Public Overrides Sub update()
        For i = 0 To 3
            etot(i) = etotTemp(i)
            stot(i) = stotTemp(i)
        Next
        SexcessPore = SexcessPoreTemp
    End Sub

    Public Overrides Function getStress() As Object
        Return stot
    End Function

    Public Overrides Sub ModifyStrength(ByVal c As Double, ByVal phi As Double, ByVal psi As Double)
        co = c
        fsActual = 1
    End Sub

    ''' <summary>
    ''' c is divided by FS, relative to the unreduced value.
    ''' </summary>
    Public Overrides Sub changeMaterialsStrength(ByRef FS As Double)
        co = co * fsActual / FS
        fsActual = FS
    End Sub

    ''' <summary>
    ''' Sets the committed stress, returned onto the yield surface if it lies outside.
    ''' </summary>
    Public Overrides Sub imposeStressStatePlainStrain(ByRef Sxx As Double, ByRef Syy As Double, ByRef Szz As Double, ByRef Sxy As Double)
        Dim s() As Double = {Sxx, Syy, Sxy, Szz}
        radialReturn(s, True)
        For i = 0 To 3
            stot(i) = s(i)
            stotTemp(i) = s(i)
        Next
    End Sub
End Class
