' Models a two-node bar in 2D that carries axial force only, keeps almost no stiffness when
' shortened, and can hold a prestress. The constructor fixes length and direction cosines and
' builds the rotation T. Each calculate routine turns the displacement increment into a trial
' displacement utemp, a trial force Fitemp and a global 4×4 stiffness, and update commits them to
' u and Fi. Prestress enters as an equivalent axial stretch added to the displacement. While
' InstalationStage is True, stiffness is zero and the force is the prestress scaled by
' prestressCoefficient, which SubstepCoeffcicient sets and update checks to end that stage.
Imports System.Math
Public Class cable2D
    Inherits Element
    ''' <summary>
    ''' Committed global end forces and displacements (Fi, u) are paired with trial copies (Fitemp,
    ''' utemp); the calculate routines write only the trial ones and update copies them across.
    ''' </summary>
    Public Fi As New MathNet.Numerics.LinearAlgebra.Double.DenseMatrix(4, 1)
    Public Fitemp As New MathNet.Numerics.LinearAlgebra.Double.DenseMatrix(4, 1)
    ''' <summary>
    ''' Rotation from global (x, y per node) to local DOFs: rows 0 and 2 give the axial components
    ''' at node i and node j, and rows 1 and 3 give the transverse ones.
    ''' </summary>
    Dim T As New MathNet.Numerics.LinearAlgebra.Double.DenseMatrix(4, 4)
    Public u As New MathNet.Numerics.LinearAlgebra.Double.DenseMatrix(4, 1)
    Public utemp As New MathNet.Numerics.LinearAlgebra.Double.DenseMatrix(4, 1)
    ''' <summary>
    ''' While True, the element contributes no stiffness and its force is prescribed from the
    ''' prestress ramp instead of from displacement.
    ''' </summary>
    Public InstalationStage As Boolean = False

    ' the rest defines the element
    Public E As Double ' Elestic modolus
    Public A As Double ' cross sectional area
    Public L As Double 'length
    Public c As Double ' cos(th)
    Public s As Double 'sin(th)
    Public prestressedForce As Double
    ''' <summary>
    ''' Fraction of prestressedForce applied while InstalationStage is True, set by
    ''' SubstepCoeffcicient; 1 means full prestress.
    ''' </summary>
    Public prestressCoefficient As Double = 1

#Region "Initializers"

    Public Sub New(ByRef nodei As node2d, ByRef nodej As node2d, ByRef Eyoung As Double, ByRef A As Double, Optional ByVal prestressedForce As Double = 0)
        ReDim nodesId(1)
        NumDofs = 2
        NumNodes = 2
        Me.E = Eyoung
        Me.A = A
        nodesId(0) = nodei.nodeId
        nodesId(1) = nodej.nodeId

        ' Coincident nodes give L = 0, which makes c, s and every later EA/L division non-finite.
        L = Sqrt((nodei.x - nodej.x) ^ 2 + (nodei.y - nodej.y) ^ 2)
        elementType = TypeTruss2D

        ' Example: nodes (0,0) and (3,4) give L = 5, c = 0.6, s = 0.8.
        c = (nodej.x - nodei.x) / L
        s = (nodej.y - nodei.y) / L
        Me.prestressedForce = prestressedForce
        'creating the Transformation matrix 
        T(0, 0) = c
        T(0, 1) = s

        T(1, 1) = c
        T(1, 0) = -s
        T(2, 2) = c
        T(2, 3) = s

        T(3, 3) = c
        T(3, 2) = -s
    End Sub

#End Region

#Region "Analysis properties"


#Region "Stiffness and Force Functions"
    ''' <summary>
    ''' Klocal must arrive as a zero 4×4: only the four axial entries are written before the
    ''' rotation, so anything already in the other entries would be rotated into the result.
    ''' </summary>
    Public Overrides Sub calculateStiffnessForce(ByRef du As MathNet.Numerics.LinearAlgebra.Double.DenseMatrix, ByRef Klocal As MathNet.Numerics.LinearAlgebra.Double.DenseMatrix, ByRef Fin As MathNet.Numerics.LinearAlgebra.Double.DenseMatrix)   ' new routine


        ' Axial stiffness; for example, E = 2e8, A = 0.001 and L = 5 give 40000.
        Dim EAdl As Double = A * E / L

        If Me.InstalationStage = True Then
            Dim fpre As New MathNet.Numerics.LinearAlgebra.Double.DenseMatrix(4, 1)
            ' Prestress is expressed as an equivalent axial stretch of node j, P/(EA/L), so
            ' multiplying by the stiffness later reproduces the force P.
            fpre(2, 0) = Me.prestressCoefficient * Me.prestressedForce / EAdl
            Dim prestressDisplacement = T.TransposeThisAndMultiply(fpre)
            Dim installationStiffnessFactor As Double = 0
            Klocal(0, 0) = installationStiffnessFactor * EAdl
            Klocal(0, 2) = installationStiffnessFactor * -EAdl
            Klocal(2, 0) = installationStiffnessFactor * -EAdl
            Klocal(2, 2) = installationStiffnessFactor * EAdl
            Klocal = T.TransposeThisAndMultiply(Klocal.Multiply(T))
            Fin = Klocal.Multiply(utemp.Add(prestressDisplacement))


            Dim f12 As New MathNet.Numerics.LinearAlgebra.Double.DenseMatrix(4, 1)
            ' Final force: equal and opposite ramped prestress along the axis, -coef·P at node i
            ' and +coef·P at node j, rotated to global; utemp is left as it was.
            f12(0, 0) = -Me.prestressCoefficient * Me.prestressedForce
            f12(2, 0) = Me.prestressCoefficient * Me.prestressedForce
            Fin = T.TransposeThisAndMultiply(f12)
            Fitemp = Fin.Clone


        Else ' if not instalation stage

            ' The trial displacement is rebuilt from the committed u plus the current increment,
            ' so repeated calls within one step do not accumulate.
            utemp = u.Add(du)
            Dim fpre As New MathNet.Numerics.LinearAlgebra.Double.DenseMatrix(4, 1)
            fpre(2, 0) = Me.prestressedForce / EAdl
            Dim prestressDisplacement = T.TransposeThisAndMultiply(fpre)
            ' convergence of slack elements
            Dim coefs As Double = 1
            ' Local elongation is the axial component at node j minus that at node i, taken from
            ' displacement plus prestress stretch. In the example with u = 0 and P = 100, the
            ' stretch 0.0025 rotates to (0, 0, 0.0015, 0.002) and back to 0.0025, so DudL > 0 and
            ' full stiffness applies.
            Dim DudL = (T.Multiply(utemp.Add(prestressDisplacement)))(2, 0) - (T.Multiply(utemp.Add(prestressDisplacement)))(0, 0)

            ' A shortened cable keeps 1e-4 of its axial stiffness rather than zero, so it barely
            ' resists compression while the element still adds a stiffness term.
            If DudL < 0 Then
                coefs = 0.0001
            End If


            Klocal(0, 0) = coefs * EAdl
            Klocal(0, 2) = coefs * -EAdl
            Klocal(2, 0) = coefs * -EAdl
            Klocal(2, 2) = coefs * EAdl

            Klocal = T.TransposeThisAndMultiply(Klocal.Multiply(T))
            ' In the example, Fin = (-60, -80, 60, 80), which is 100 along the axis at each end.
            Fin = Klocal.Multiply(utemp.Add(prestressDisplacement))
            Fitemp = Fin.Clone

        End If


    End Sub
    ''' <summary>
    ''' Works like calculateStiffnessForce, except that outside InstalationStage the force uses the
    ''' slack-reduced stiffness while the returned Klocal is the full elastic one.
    ''' </summary>
    Public Overrides Sub calculateStiffnessForceElastic(ByRef du As MathNet.Numerics.LinearAlgebra.Double.DenseMatrix, ByRef Klocal As MathNet.Numerics.LinearAlgebra.Double.DenseMatrix, ByRef Fin As MathNet.Numerics.LinearAlgebra.Double.DenseMatrix)   ' new routine


        Dim EAdl As Double = A * E / L

        If Me.InstalationStage = True Then
            Dim fpre As New MathNet.Numerics.LinearAlgebra.Double.DenseMatrix(4, 1)
            fpre(2, 0) = Me.prestressCoefficient * Me.prestressedForce / EAdl
            Dim prestressDisplacement = T.TransposeThisAndMultiply(fpre)
            Dim installationStiffnessFactor As Double = 0
            Klocal(0, 0) = installationStiffnessFactor * EAdl
            Klocal(0, 2) = installationStiffnessFactor * -EAdl
            Klocal(2, 0) = installationStiffnessFactor * -EAdl
            Klocal(2, 2) = installationStiffnessFactor * EAdl
            Klocal = T.TransposeThisAndMultiply(Klocal.Multiply(T))
            Fin = Klocal.Multiply(utemp.Add(prestressDisplacement))


            Dim f12 As New MathNet.Numerics.LinearAlgebra.Double.DenseMatrix(4, 1)
            f12(0, 0) = -Me.prestressCoefficient * Me.prestressedForce
            f12(2, 0) = Me.prestressCoefficient * Me.prestressedForce
            Fin = T.TransposeThisAndMultiply(f12)
            Fitemp = Fin.Clone


        Else ' if not instalation stage

            utemp = u.Add(du)
            Dim fpre As New MathNet.Numerics.LinearAlgebra.Double.DenseMatrix(4, 1)
            fpre(2, 0) = Me.prestressedForce / EAdl
            Dim prestressDisplacement = T.TransposeThisAndMultiply(fpre)
            ' convergence of slack elements
            Dim coefs As Double = 1
            Dim DudL = (T.Multiply(utemp.Add(prestressDisplacement)))(2, 0) - (T.Multiply(utemp.Add(prestressDisplacement)))(0, 0)

            If DudL < 0 Then
                coefs = 0.0001
            End If


            Klocal(0, 0) = coefs * EAdl
            Klocal(0, 2) = coefs * -EAdl
            Klocal(2, 0) = coefs * -EAdl
            Klocal(2, 2) = coefs * EAdl

            Klocal = T.TransposeThisAndMultiply(Klocal.Multiply(T))
            Fin = Klocal.Multiply(utemp.Add(prestressDisplacement))
            Fitemp = Fin.Clone
            'elastic
            Klocal = New MathNet.Numerics.LinearAlgebra.Double.DenseMatrix(4, 4)
            Klocal(0, 0) = EAdl
            Klocal(0, 2) = -EAdl
            Klocal(2, 0) = -EAdl
            Klocal(2, 2) = EAdl

            Klocal = T.TransposeThisAndMultiply(Klocal.Multiply(T))
        End If


    End Sub

    ''' <summary>
    ''' Computes stiffness only, with no slack check: zero while InstalationStage is True, full EA/L
    ''' otherwise. Klocal must arrive zero-filled, as above.
    ''' </summary>
    Public Overrides Sub calculateStiffnessElastic(ByRef Klocal As MathNet.Numerics.LinearAlgebra.Double.DenseMatrix)
        Dim EAdl As Double = A * E / L
        If Me.InstalationStage = True Then
            Dim installationStiffnessFactor As Double = 0
            Klocal(0, 0) = installationStiffnessFactor * EAdl
            Klocal(0, 2) = installationStiffnessFactor * -EAdl
            Klocal(2, 0) = installationStiffnessFactor * -EAdl
            Klocal(2, 2) = installationStiffnessFactor * EAdl
            Klocal = T.TransposeThisAndMultiply(Klocal.Multiply(T))
        Else
            Dim coefs As Double = 1
            Klocal(0, 0) = coefs * EAdl
            Klocal(0, 2) = coefs * -EAdl
            Klocal(2, 0) = coefs * -EAdl
            Klocal(2, 2) = coefs * EAdl
            Klocal = T.TransposeThisAndMultiply(Klocal.Multiply(T))
        End If
    End Sub

    ''' <summary>
    ''' Force-only path that builds its own Klocal, but it still refreshes utemp and Fitemp for
    ''' update.
    ''' </summary>
    Public Overrides Sub calculateForce(ByRef du As MathNet.Numerics.LinearAlgebra.Double.DenseMatrix, ByRef Fin As MathNet.Numerics.LinearAlgebra.Double.DenseMatrix)
        Dim Klocal As New MathNet.Numerics.LinearAlgebra.Double.DenseMatrix(4, 4)
        Dim EAdl As Double = A * E / L

        If Me.InstalationStage = True Then
            Dim fpre As New MathNet.Numerics.LinearAlgebra.Double.DenseMatrix(4, 1)
            fpre(2, 0) = Me.prestressCoefficient * Me.prestressedForce / EAdl
            Dim prestressDisplacement = T.TransposeThisAndMultiply(fpre)
            Dim installationStiffnessFactor As Double = 1
            Klocal(0, 0) = installationStiffnessFactor * EAdl
            Klocal(0, 2) = installationStiffnessFactor * -EAdl
            Klocal(2, 0) = installationStiffnessFactor * -EAdl
            Klocal(2, 2) = installationStiffnessFactor * EAdl
            Klocal = T.TransposeThisAndMultiply(Klocal.Multiply(T))
            Fin = Klocal.Multiply(utemp.Add(prestressDisplacement))

            Dim f12 As New MathNet.Numerics.LinearAlgebra.Double.DenseMatrix(4, 1)
            f12(0, 0) = -Me.prestressCoefficient * Me.prestressedForce
            f12(2, 0) = Me.prestressCoefficient * Me.prestressedForce

            Fin = T.TransposeThisAndMultiply(f12)
            Fitemp = Fin.Clone

        Else ' if not instalation stage

            utemp = u.Add(du)
            Dim fpre As New MathNet.Numerics.LinearAlgebra.Double.DenseMatrix(4, 1)
            fpre(2, 0) = Me.prestressedForce / EAdl
            Dim prestressDisplacement = T.TransposeThisAndMultiply(fpre)
            ' convergence of slack elements
            Dim coefs As Double = 1
            Dim DudL = (T.Multiply(utemp.Add(prestressDisplacement)))(2, 0) - (T.Multiply(utemp.Add(prestressDisplacement)))(0, 0)

            If DudL < 0 Then
                coefs = 0.0001
            End If


            Klocal(0, 0) = coefs * EAdl
            Klocal(0, 2) = coefs * -EAdl
            Klocal(2, 0) = coefs * -EAdl
            Klocal(2, 2) = coefs * EAdl

            Klocal = T.TransposeThisAndMultiply(Klocal.Multiply(T))
            Fin = Klocal.Multiply(utemp.Add(prestressDisplacement))
            Fitemp = Fin.Clone

        End If


    End Sub

    ''' <summary>
    ''' Commits the trial state; InstalationStage ends once the ramp coefficient reaches 1, rounded
    ''' to 7 decimals so that a substep sum such as 0.99999999 still counts.
    ''' </summary>
    Public Overrides Sub update()
        u = utemp.Clone
        Fi = Fitemp.Clone
        If Me.InstalationStage = True And Math.Round(prestressCoefficient, 7) >= 1 Then
            Me.InstalationStage = False
        End If
    End Sub

    ''' <summary>
    ''' Ignored outside InstalationStage, so prestressCoefficient then keeps its last value (default
    ''' 1).
    ''' </summary>
    Public Overrides Sub SubstepCoeffcicient(coef)
        If Me.InstalationStage = True Then

            Me.prestressCoefficient = coef
        End If

    End Sub


#End Region


#End Region

#Region "Others"


    Public Overrides Sub getStress(outputfile, i)
        ' Rotating the committed global force to local gives axial and transverse components per
        ' node; for the example, (-100, 0, 100, 0).
        Dim stscoor = T.Multiply(Fi)
        Dim tsta As String = ""
        For ist = 1 To stscoor.RowCount

            tsta = tsta & " " & stscoor(ist - 1, 0)
        Next

        outputfile.WriteLine(i + 1 & " " & tsta)

    End Sub
    Public Overrides Sub changeInstalationStage(ByVal bo As Boolean)
        Me.InstalationStage = bo
    End Sub

    ''' <summary>
    ''' Outside InstalationStage, the new value enters through the prestress stretch at the next
    ''' force calculation.
    ''' </summary>
    Public Overrides Sub changeprestressedForce(ByVal val As Double)
        Me.prestressedForce = val
    End Sub

#End Region

End Class
