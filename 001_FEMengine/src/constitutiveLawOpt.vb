''' <summary>
''' Base of the material models of the soil elements. Plane strain arrays hold xx, yy, xy
''' (engineering shear in the strain increment) and zz; the principal routines hold the three
''' principal values. Compression is negative.
''' </summary>
Public MustInherit Class constitutiveLawOpt

    Public MATid As Integer
    ''' <summary>
    ''' Bulk modulus of the pore water divided by the porosity; 0 for a drained material.
    ''' </summary>
    Public Kw As Double
    Public IsYielded As Boolean = False
    ''' <summary>
    ''' Committed excess pore pressure (negative in compression, as the stresses); update() copies
    ''' SexcessPoreTemp into it.
    ''' </summary>
    Public SexcessPore As Double
    Public SexcessPoreTemp As Double

    Public MustOverride Sub CalculationSnPlaneStrain(ByRef de() As Double, ByRef Sn() As Double)
    Public MustOverride Sub CalculationDnPlaneStrain(ByRef Dn(,) As Double)
    Public MustOverride Sub update()
    Public MustOverride Function getStress() As Object

    ''' <summary>
    ''' Undrained response: the trial excess pore pressure is the committed one plus Kw times the
    ''' volumetric strain increment de(0) + de(1) (plane strain, de(3) = 0). The stress routines
    ''' return effective stresses; a caller adds this value to the normal total stresses.
    ''' </summary>
    Public Overridable Function CalculationExcessPore(ByRef de() As Double) As Double
        SexcessPoreTemp = SexcessPore + Kw * (de(0) + de(1))
        Return SexcessPoreTemp
    End Function

    ''' <summary>
    ''' Elastic tangent; a model without its own elastic routine gives its current tangent.
    ''' </summary>
    Public Overridable Sub CalculationDnPlaneStrainElastic(ByRef Dn(,) As Double)
        CalculationDnPlaneStrain(Dn)
    End Sub

    Public Overridable Sub CalculationSnPrinc(ByRef de() As Double, ByRef Sn() As Double)
        Throw New NotSupportedException(Me.GetType.Name & " has no principal stress routine (soil tests).")
    End Sub

    Public Overridable Sub CalculationDnPrinc(ByRef Dn(,) As Double)
        Throw New NotSupportedException(Me.GetType.Name & " has no principal stress routine (soil tests).")
    End Sub

    ''' <summary>
    ''' 0 = elastic, 1 = yielded.
    ''' </summary>
    Public Overridable Function StateLocation() As Object
        If IsYielded Then
            Return 1
        Else
            Return 0
        End If
    End Function

    ''' <summary>
    ''' Principal stresses of the committed plane strain stress: in-plane max, in-plane min, zz.
    ''' </summary>
    Public Overridable Function getPrincStress() As Object
        Dim s As Double() = getStress()
        Dim c As Double = (s(0) + s(1)) / 2
        Dim r As Double = Math.Sqrt(((s(0) - s(1)) / 2) ^ 2 + s(2) ^ 2)
        Return New Double() {c + r, c - r, s(3)}
    End Function

    ''' <summary>
    ''' Strength parameters of one point; models without them keep their strength.
    ''' </summary>
    Public Overridable Sub ModifyStrength(ByVal c As Double, ByVal phi As Double, ByVal psi As Double)
    End Sub

    ''' <summary>
    ''' Strength reduction by a safety factor; models without strength parameters keep theirs.
    ''' </summary>
    Public Overridable Sub changeMaterialsStrength(ByRef FS As Double)
    End Sub

    ''' <summary>
    ''' Imposes an initial stress; the base keeps the committed stress array and writes into it.
    ''' </summary>
    Public Overridable Sub imposeStressStatePlainStrain(ByRef Sxx As Double, ByRef Syy As Double, ByRef Szz As Double, ByRef Sxy As Double)
        Dim s As Double() = getStress()
        s(0) = Sxx
        s(1) = Syy
        s(2) = Sxy
        s(3) = Szz
    End Sub

    ''' <summary>
    ''' Secant shear modulus (s1 - s3) / (2 (e1 - e3)) of the committed principal state of a soil
    ''' test; 0 before any strain.
    ''' </summary>
    Public Overridable Function getGsec() As Object
        Dim me_ As Object = Me
        Dim s As Double() = getStress()
        Dim e As Double() = me_.getetot()
        If e(0) = e(1) Then Return 0.0
        Return (s(0) - s(1)) / (2 * (e(0) - e(1)))
    End Function

End Class
