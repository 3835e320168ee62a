''' <summary>
''' Results of one statistical (Monte Carlo) iteration of a stage: extreme wall moments, shears,
''' displacements, support reactions and safety factors.
''' </summary>
Public Structure DEEP_Statistic
    Public nI As Integer
    Public SpringHasFailed As Boolean
    Public Mmax As Double
    Public Mmin As Double
    Public Vmax As Double
    Public Dmax As Double
    Public Dmin As Double
    Public DVmax As Double
    Public Rmax() As Double
    Public Rmin() As Double
    Public FSembed As Double
    Public FSpass As Double
    Public FSrot As Double
    Public FSslope As Double
    Public FSbasal As Double
End Structure
