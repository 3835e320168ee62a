''' <summary>
''' Provides a common base for finite elements: public fields hold identity, connectivity, counts
''' and behaviour flags, and overridable members give neutral defaults so a solver can call every
''' element type the same way. A subclass overrides what it supports, and the rest do nothing,
''' return 0, or write a one-line placeholder. The consolidation variants and getCflowKrel forward
''' to their plain counterparts, so overriding calculateStiffnessForce, calculateForce or getCflow
''' also covers them.
''' </summary>
Public Class Element
    Public id As Integer
    Public elementType As Integer
    ''' <summary>
    ''' Node identifiers in element order; each subclass sizes the array itself, as cable2D does
    ''' with ReDim to two entries.
    ''' </summary>
    Public nodesId() As Integer
    ''' <summary>
    ''' cable2D sets NumDofs to 2 and NumNodes to 2 while its vectors have 4 rows, so the count is
    ''' per node.
    ''' </summary>
    Public NumDofs As Integer
    Public NumNodes As Integer

    Public hasShapeFunctions As Boolean = False
    Public hasBodyForce As Boolean = False
    Public hasFlow As Boolean = False
    Public hasDistributedLoad As Boolean = False
    Public isElementOn As Boolean = True
    Public partialdeactivation As Boolean = False
    Public hasImposeStressState As Boolean = False
    Public hasContraction As Boolean = False
    Public partialdeactivationPer As Double = 0
    Public isElementOnFlow As Boolean = True
    Public IsSoilElement As Boolean = True

    ''' <summary>
    ''' Declared with upper bound 1, so each array has two entries, indices 0 and 1.
    ''' </summary>
    Public leftLoad(1) As Double
    Public Rightload(1) As Double

    Public undrained As Boolean = False

    ''' <summary>
    ''' Codes assigned to elementType; each value from 0 to 9 names one element kind, so a new kind
    ''' needs an unused code.
    ''' </summary>
    Public Const TypeTriangle As Integer = 0
    Public Const TypeQuad As Integer = 1
    Public Const TypeBeam2D As Integer = 2
    Public Const TypeTruss2D As Integer = 3
    Public Const Cable2D As Integer = 4
    Public Const TypeInterfaceSpring2D As Integer = 5
    Public Const TypemohrCoulombContact2D As Integer = 6
    Public Const Spring1DOF As Integer = 7
    Public Const typezeroThickness As Integer = 8
    Public Const typezeroThicknessPerm As Integer = 9

    ''' <summary>
    ''' Default does nothing: the matrices are passed ByRef, so the caller's Klocal and Fin come
    ''' back exactly as they went in.
    ''' </summary>
    Public Overridable Sub calculateStiffnessForce(ByRef du As MathNet.Numerics.LinearAlgebra.Double.DenseMatrix, ByRef Klocal As MathNet.Numerics.LinearAlgebra.Double.DenseMatrix, ByRef Fin As MathNet.Numerics.LinearAlgebra.Double.DenseMatrix)

    End Sub
    Public Overridable Sub calculateStiffnessForceElastic(ByRef du As MathNet.Numerics.LinearAlgebra.Double.DenseMatrix, ByRef Klocal As MathNet.Numerics.LinearAlgebra.Double.DenseMatrix, ByRef Fin As MathNet.Numerics.LinearAlgebra.Double.DenseMatrix)

    End Sub

    ''' <summary>
    ''' Forwards to calculateStiffnessForce, so an element that does not override the consolidation
    ''' variant is assembled with its ordinary stiffness and force.
    ''' </summary>
    Public Overridable Sub calculateStiffnessForceConsol(ByRef du As MathNet.Numerics.LinearAlgebra.Double.DenseMatrix, ByRef Klocal As MathNet.Numerics.LinearAlgebra.Double.DenseMatrix, ByRef Fin As MathNet.Numerics.LinearAlgebra.Double.DenseMatrix)
        calculateStiffnessForce(du, Klocal, Fin)
    End Sub

    Public Overridable Sub calculateForce(ByRef du As MathNet.Numerics.LinearAlgebra.Double.DenseMatrix, ByRef Fin As MathNet.Numerics.LinearAlgebra.Double.DenseMatrix)

    End Sub

    ''' <summary>
    ''' Same forwarding as above, for the force-only path.
    ''' </summary>
    Public Overridable Sub calculateForceConsol(ByRef du As MathNet.Numerics.LinearAlgebra.Double.DenseMatrix, ByRef Fin As MathNet.Numerics.LinearAlgebra.Double.DenseMatrix)
        calculateForce(du, Fin)
    End Sub
    ''' <summary>
    ''' Unlike the silent defaults, this one shows a message box and leaves Klocal unchanged, so any
    ''' element reached by elastic stiffness assembly needs its own override.
    ''' </summary>
    Public Overridable Sub calculateStiffnessElastic(ByRef Klocal As MathNet.Numerics.LinearAlgebra.Double.DenseMatrix)
        MsgBox("no implementation of calstiffElastic subroutine.")
    End Sub
    Public Overridable Sub updateConsolidation(ByRef pele() As Double)

    End Sub

    ''' <summary>
    ''' Commit point after a step; the default keeps no state, while cable2D copies its trial
    ''' displacement and force into committed values here.
    ''' </summary>
    Public Overridable Sub update()

    End Sub

    ''' <summary>
    ''' Parameter is untyped, so any value is accepted; cable2D reads it as the fraction of
    ''' prestress to apply while InstalationStage is True.
    ''' </summary>
    Public Overridable Sub SubstepCoeffcicient(coef)
    End Sub

    Public Overridable Sub ImposeStressState(ByVal coef As Double)

    End Sub

    Public Overridable Sub editContraction(ByVal targetDisp As Double)

    End Sub
    ''' <summary>
    ''' Functions without an As clause return Object; the defaults here return the integer 0.
    ''' </summary>
    Public Overridable Function getContractionLoad(ByVal Fforce As Double)
        Return 0
    End Function

    Public Overridable Sub calculateShapeFunction(ByRef x() As Double, ByRef y() As Double)

    End Sub

    Public Overridable Sub clearDistributedLoad()

    End Sub
    Public Overridable Function getDistributedLoad()
        Return 0
    End Function
    Public Overridable Sub addDistributedLoad(p1 As Double, p2 As Double)

    End Sub
    Public Overridable Sub addexternalDistributedLoad(p1 As Double, p2 As Double)

    End Sub
    Public Overridable Function getBodyForce()
        Return 0
    End Function

    Public Overridable Sub editImposedStress(ByRef stressState As StressState)

    End Sub
    Public Overridable Sub editTraction(ByRef traction As TriangleTraction)

    End Sub

    Public Overridable Sub editExternalBodyForces(ByVal bx As Double, ByVal by As Double)

    End Sub

    Public Overridable Sub editExternalBodyForcesintersected(ByVal bxTrian As Double, ByVal byTrian As Double, ByVal Bxtrap As Double, ByVal Bytrap As Double, ByVal R1 As Double, ByVal R2 As Double, ByVal R3 As Double)

    End Sub
    Public Overridable Sub clearBodyForcesandTractions()

    End Sub

    ''' <summary>
    ''' Writes a one-based row number (i + 1) with a placeholder, keeping one output line per
    ''' element even when it has no stress to report.
    ''' </summary>
    Public Overridable Sub getStress(ByVal outputfile, ByVal i)
        outputfile.WriteLine(i + 1 & " No Stress")
    End Sub
    Public Overridable Sub GetspecificQ(ByRef Hg() As Double, ByVal outputfile As System.IO.StreamWriter, ByVal i As Integer)
        outputfile.WriteLine(i + 1 & " No discharge")
    End Sub
    Public Overridable Function returnForceContributiontoDOF(ByVal nodeid As Integer, ByVal dofid As Integer) As Double
        Return 0
    End Function

    Public Overridable Function isyielded()
        Return 0
    End Function
    Public Overridable Function StateLocation()
        Return 0
    End Function

    Public Overridable Function getQflow(ByVal i As Integer)
        Return 0
    End Function

    Public Overridable Function getCflow(ByVal i As Integer, ByVal j As Integer)
        Return 0
    End Function

    ''' <summary>
    ''' Forwards to getCflow, so an element that does not override this returns the same value as
    ''' getCflow.
    ''' </summary>
    Public Overridable Function getCflowKrel(ByVal i As Integer, ByVal j As Integer)
        Return getCflow(i, j)
    End Function
    Public Overridable Sub updateKrel(ByVal Hpsteadystate As List(Of Double))

    End Sub
    Public Overridable Sub getKrel(ByRef outputfile As System.IO.StreamWriter, ByRef i As Integer)
        outputfile.WriteLine(i + 1 & " No Krel")
    End Sub

    Public Overridable Function getSflow(ByVal i As Integer, ByVal j As Integer)
        Return 0
    End Function

    Public Overridable Sub getQo(ByRef qlocal() As Double, ByRef zero As List(Of Integer))

    End Sub

    Public Overridable Function getLcons(ByVal i As Integer, ByVal j As Integer)
        Return 0
    End Function

    Public Overridable Sub changeHasPartialBodyforce(ByVal bo As Boolean)

    End Sub
    Public Overridable Sub changeMaterialLaw(ByRef material)

    End Sub
    Public Overridable Sub changeInstalationStage(ByVal bo As Boolean)
    End Sub

    Public Overridable Sub changeprestressedForce(ByVal val As Double)

    End Sub

    Public Overridable Sub ModifyStrength(ByVal j As Integer, ByVal c As Double, ByVal phi As Double, ByVal psi As Double)
    End Sub

    Public Overridable Function getMATid() As Integer
        Return 0
    End Function
    Public Overridable Sub addPsteady(ByRef psteady As List(Of Double))

    End Sub

    Public Overridable Sub changeMaterialsStrength(ByRef FS As Double)

    End Sub
    ''' <summary>
    ''' Draws nothing by default and leaves the buffer untouched.
    ''' </summary>
    Public Overridable Sub drawPolyDiagn(ByVal mybuffer As System.Drawing.BufferedGraphics, ByRef brush As System.Drawing.Brush, ByVal midwidth As Integer, ByVal midheight As Integer, ByVal scale As Double, ByVal xc As Double, ByVal yc As Double)

    End Sub

End Class
