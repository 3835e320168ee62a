' Reads a material law from a text file and drives it, by Newton iteration on stresses, to a
' prescribed confining stress. RunTriaxialPushover solves for the isotropic state Pradial on the
' first three stress components and keeps its strains as a reference. It then records deviator
' stress, axial strain and volumetric strain relative to that reference. Every solver passes a
' strain increment to law.CalculationDepSn3D, corrects it with the returned tangent, and calls
' law.update only after convergence.
Imports MathNet.Numerics.LinearAlgebra.Double

Public Class triaxialTest

    Public MaterialModel
    Public Pradial As Double
    Public Ptop As Double
    Public eaxialMax As Double

    ''' <summary>
    ''' Parallel result lists, cleared at the start of each RunTriaxialPushover and filled with one
    ''' entry per recorded state.
    ''' </summary>
    Public q, eaxial, ev As List(Of Double)
    Public Sub New()
        q = New List(Of Double)
        eaxial = New List(Of Double)
        ev = New List(Of Double)
    End Sub


    Public Sub ReadTriaxial(ByVal urlTriaxial)
        Dim url As String = urlTriaxial
        Using InputFile As New System.IO.StreamReader(url)
        Do While Not InputFile.EndOfStream()
            Dim materialparameters = InputFile.ReadLine.Split({" ", vbTab}, StringSplitOptions.RemoveEmptyEntries)
            ' A line holding a single token is skipped as carrying no parameters.
            If materialparameters.GetUpperBound(0) = 0 Then Continue Do
            ' Tokens 1 to 4 go straight to the constructor; token 5 is the drainage keyword, and
            ' only "undrained" passes token 6 as the last argument, otherwise 0.
            If materialparameters(0) = "VonMisesOpt" Then
                If materialparameters(5) = "undrained" Then
                    MaterialModel = New VonMisesOpt(materialparameters(1), materialparameters(2), materialparameters(3), materialparameters(4), materialparameters(6))
                Else
                    MaterialModel = New VonMisesOpt(materialparameters(1), materialparameters(2), materialparameters(3), materialparameters(4), 0)
                End If

            ElseIf materialparameters(0) = "DruckerPragerOpt" Then
                If materialparameters(7) = "undrained" Then
                    ' Tokens 5 and 6 are read in degrees and converted to radians, for example 30
                    ' becomes 2π·30/360 ≈ 0.5236; token 8 is used only when undrained, token 9
                    ' always.
                    MaterialModel = New DruckerPragerOpt(materialparameters(1), materialparameters(2), materialparameters(3), materialparameters(4), 2.0 * Math.PI * materialparameters(5) / 360.0, 2.0 * Math.PI * materialparameters(6) / 360.0, materialparameters(8), materialparameters(9), False)
                Else
                    MaterialModel = New DruckerPragerOpt(materialparameters(1), materialparameters(2), materialparameters(3), materialparameters(4), 2.0 * Math.PI * materialparameters(5) / 360.0, 2.0 * Math.PI * materialparameters(6) / 360.0, 0, materialparameters(9), False)
                End If

            ElseIf materialparameters(0) = "InitialStress" Then
            End If
        Loop
        End Using

    End Sub

    Public Sub defineTriaxialPushover(ByRef Prad, ByRef eaxialMax, ByVal iterations, ByRef law)
        MaterialModel = law
        Pradial = Prad
        For i = 1 To iterations

        Next
    End Sub
    Public Sub RunTriaxialPushover()
        q.Clear()
        ev.Clear()
        eaxial.Clear()

        ConstantValues.parametrizeConstants()
        Dim pushover, q2 As New List(Of Double)
        Dim residualStress As New DenseVector(6)
        ' Target stress for SolveNewton: the first three components are set to Pradial for an
        ' isotropic state, and the rest stay zero.
        residualStress(0) = Pradial
        residualStress(1) = Pradial
        residualStress(2) = Pradial
        SolveNewton(residualStress, MaterialModel)
        Dim totalStrain1
        totalStrain1 = MaterialModel.GetEtot
        ' Reference strains from the confined state, so later entries count only the change from
        ' it.
        Dim ev0 = totalStrain1(0, 0) + totalStrain1(1, 0) + totalStrain1(2, 0)
        Dim eaxial0 = totalStrain1(0, 0)
        residualStress(0) = 0
        residualStress(1) = Pradial
        residualStress(2) = Pradial
        totalStrain1 = MaterialModel.GetEtot
        Dim stress = MaterialModel.getStress
        ' Sign flip: with σ1 = -300 and σ2 = -100 this gives q = 200.
        q.Add(-1 * (stress(0, 0) - stress(1, 0)))
        eaxial.Add(-1 * (totalStrain1(0, 0) - eaxial0))
        ev.Add(totalStrain1(0, 0) + totalStrain1(1, 0) + totalStrain1(2, 0) - ev0)


    End Sub

    ''' <summary>
    ''' The strain increment starts at zero and accumulates; each pass hands the whole increment to
    ''' the law. The loop runs at least once because residualNorm starts at 1e6, and stops at a
    ''' residual norm of 0.1 or less.
    ''' </summary>
    Public Sub SolveNewton(ByRef Sexternal, ByRef law)
        Dim dStrain As New DenseMatrix(6, 1)
        Dim diafora1 As Matrix = New DenseMatrix(6, 1)
        Dim dStress As New DenseMatrix(6, 1)
        Dim residualNorm As Double = 1000000
        Do While residualNorm > 0.1
            Dim stress As New DenseMatrix(6, 1)
            Dim Dtan As New DenseMatrix(6, 6)
            law.CalculationDepSn3D(dStrain, Dtan, stress)
            diafora1 = calcDiafora(Sexternal, stress)
            residualNorm = calcTol(diafora1)
            ' Solving Dtan·x = residual gives a strain correction despite the name dStress.
            dStress = Dtan.Solve(diafora1)
            For i = 0 To 5
                dStrain(i, 0) = dStrain(i, 0) + dStress(i, 0)
            Next
        Loop
        law.update()

    End Sub
    ''' <summary>
    ''' Strain component 0 is fixed at dea; only components 1 to 5 are unknown, so the residual and
    ''' tangent drop row and column 0.
    ''' </summary>
    Public Sub SolveNewtonPushover(ByRef Sexternal, ByRef dea, ByRef law)
        Dim dStrain As New DenseMatrix(6, 1)
        Dim diafora1 As Matrix = New DenseMatrix(6, 1)
        Dim dStress As New DenseMatrix(6, 1)
        Dim residualNorm As Double = 1000000
        dStrain(0, 0) = dea
        Dim con = 0
        Do While residualNorm > 0.1
            Dim stress As New DenseMatrix(6, 1)
            Dim Dtan As New DenseMatrix(6, 6)
            Dim Dtan2 As New DenseMatrix(5, 5)
            Dim dif2 As New DenseMatrix(5, 1)
            law.CalculationDepSn3D(dStrain, Dtan, stress)
            diafora1 = calcDiafora(Sexternal, stress)
            For i = 0 To 4
                dif2(i, 0) = diafora1(i + 1, 0)
            Next
            residualNorm = calcTol(dif2)
            For i = 0 To 4
                For j = 0 To 4
                    Dtan2(i, j) = Dtan(i + 1, j + 1)
                Next
            Next
            dStress = Dtan2.Solve(dif2)
            For i = 1 To 5
                ' Index shift: reduced solution entry i-1 corrects full strain component i.
                dStrain(i, 0) = dStrain(i, 0) + dStress(i - 1, 0)
            Next
            con = con + 1
        Loop
        ' con holds the number of Newton passes taken, shown before the state is committed.
        MsgBox(con)
        law.update()


    End Sub
    Public Function calcDiafora(ByVal sexternal, ByVal sn)
        Dim diafora As Matrix = New DenseMatrix(6, 1)
        For i = 0 To 5
            ' sexternal is indexed as a vector and sn as a column matrix; for example a target of
            ' 100 and a computed stress of 95 give 5.
            diafora(i, 0) = sexternal(i) - sn(i, 0)
        Next
        Return diafora

    End Function

    ''' <summary>
    ''' Euclidean norm of a column matrix of any row count, so it serves the 6-row and the reduced
    ''' 5-row residuals.
    ''' </summary>
    Public Function calcTol(ByVal diafora)
        Dim tol As Double = 0
        For i = 0 To (diafora.RowCount - 1)
            tol = tol + (diafora(i, 0)) ^ 2
        Next
        Return Math.Sqrt(tol)
    End Function
End Class
