' Derives trapezoidal load values from the given length, force and moment, writing results into
' ByRef arguments.
Option Explicit On
Option Strict On

Module TrapezoidalLoadCalc

    Friend Sub loadReturn(ByRef Lo As Double, ByRef Pb As Double, ByRef Fx As Double, ByRef M As Double, ByRef H1 As Double, ByRef H2 As Double, ByRef Pmax As Double)

        ' H2 is computed first because Pmax and H1 both depend on it.
        H2 = (3 * M - Fx * Lo) / (-Pb * Lo / 2 + Fx)
        Pmax = (2 * Fx - H2 * Pb) / Lo
        H1 = Lo - H2

    End Sub

End Module
