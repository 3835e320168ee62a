' ModMain.SoilSpring: the soil spring at one wall node and side, with its per-stage values (sized by Redim_SoilSpringStages).
Partial Module ModMain

    ''' <summary>
    ''' A soil spring at one wall node. Every array holds one value per stage (index MyN); a
    ''' structure, so arrays of springs are usable right after ReDim. Fr is in radians.
    ''' </summary>
    Public Structure SoilSpring
        Public SoilType() As Integer
        Public InitialUndrained() As Boolean
        Public SoilIndex() As Integer
        Public LayerIndex() As Integer

        Public k() As Double
        Public Ko() As Double
        Public e50() As Double
        Public Fr() As Double
        Public c() As Double
        Public Kx() As Double
        Public gT() As Double
        Public gD() As Double
        Public Kur() As Double

        Public b() As Double
        Public bA() As Double
        Public bP() As Double
        Public IsActive() As Boolean
        Public IsSubmerged() As Boolean

        ' pressures: current R (with its bounds and initial value), active Sa, at rest So,
        ' passive Sp, vertical Sv, horizontal total Sht
        Public R() As Double
        Public Rmin() As Double
        Public R0() As Double
        Public Rmax() As Double
        Public Sa() As Double
        Public So() As Double
        Public Sp() As Double
        Public Sv() As Double
        Public Sht() As Double
        ' skin friction (design, tension)
        Public tf() As Double
        Public tfDES() As Double
        Public tfTension() As Double
        Public tfTensionDES() As Double
        ' displacements
        Public x() As Double
        Public x0() As Double
        Public xMin() As Double
        Public xMax() As Double
        Public OCR() As Double
        Public Bond() As Double
        Public Tshear_A() As Double
        Public Tshear_P() As Double
        ' linear spring stiffness on the passive and active branch
        Public kLinP() As Double
        Public kLinA() As Double

        ' DM7 spring coefficient f of the soil
        Public fDM7 As Double
    End Structure

End Module
