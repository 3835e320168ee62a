''' <summary>
''' Constant tensors of the plane strain models, in the order xx, yy, xy, zz with engineering
''' shear: SOPID the second order identity, FOID the fourth order symmetric identity and DEVPRJ
''' the deviatoric projection FOID - 1/3 SOPID x SOPID.
''' </summary>
Public Module ConstantValues
    Public SOPID(3) As Double
    Public FOID(3, 3) As Double
    Public DEVPRJ(3, 3) As Double

    Public Sub parametrizeConstants()
        For i = 0 To 3
            SOPID(i) = 0.0
            For j = 0 To 3
                FOID(i, j) = 0.0
            Next
        Next
        SOPID(0) = 1.0
        SOPID(1) = 1.0
        SOPID(3) = 1.0
        FOID(0, 0) = 1.0
        FOID(1, 1) = 1.0
        FOID(2, 2) = 0.5
        FOID(3, 3) = 1.0
        For i = 0 To 3
            For j = 0 To 3
                DEVPRJ(i, j) = FOID(i, j) - SOPID(i) * SOPID(j) / 3.0
            Next
        Next
    End Sub
End Module
