''' <summary>
''' Window over a built model: hosts a diagnosticCad that draws the mesh and its stages.
''' </summary>
Public Class Diagnostic
    Dim solver As FemSolver

    Public Sub New(ByVal solver As FemSolver)
        InitializeComponent()
        Me.solver = solver
    End Sub
End Class
