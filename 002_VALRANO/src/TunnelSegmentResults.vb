''' <summary>
''' Stores the analysis results for one tunnel section as arrays indexed by point and by stage:
''' coordinates, left and right end forces, displacements, capacities and stress checks. The
''' two-argument RedimTunnelResults must run first. It sizes every array, and the one-argument
''' overload later takes its stage count from IsActive. addXYcoordinates fills the coordinates from
''' mesh nodes. calculateMinMax stores per-stage extremes in the Mmax/Mmin style fields, while the
''' ReturnMaxMin methods compute the same extremes on demand and return them by reference without
''' storing them.
''' </summary>
Public Class TunnelSegmentResults

    Public sectionId As Integer
    ''' <summary>
    ''' Each array is indexed by point. ReDim uses the upper bound, so each holds npoints + 1
    ''' entries.
    ''' </summary>
    Public x(), y() As Double
    Public Mi(,), Mj(,) As Double 'moment left right
    Public Ni(,), Nj(,) As Double
    Public Qi(,), Qj(,) As Double
    Public dx(,), dy(,) As Double
    Public McapL(,) As Double
    Public McapR(,) As Double
    Public VcapTOP(,) As Double
    Public VcapBOT(,) As Double
    Public Pcap(,) As Double
    Public StressCheck(,) As Double
    Public StressCheckP(,) As Double
    Public StressCheckM(,) As Double
    Public StressCheckV(,) As Double
    Public ReactionPer(,) As Double
    Public Reactionshear(,) As Double
    ''' <summary>
    ''' These hold one value per stage. They stay zero until calculateMinMax runs for that stage.
    ''' </summary>
    Public Mmax(), Mmin() As Double
    Public Dxmax(), dxmin() As Double
    Public Qmax(), Qmin() As Double
    Public Nmax(), Nmin() As Double
    Public Dymax(), dymin() As Double
    ''' <summary>
    ''' The two-argument ReDim sizes this array to nstages + 1 entries. Its upper bound then sets
    ''' the stage dimension in the one-argument overload.
    ''' </summary>
    Public IsActive() As Boolean
    Public ResultsExist() As Boolean
    Public StressCheckMax As Double 'value for excell output


    ''' <summary>
    ''' Node i goes to slot i. The arrays must already have an upper bound of at least Nv.Count - 1,
    ''' or the loop throws IndexOutOfRangeException.
    ''' </summary>
    Sub addXYcoordinates(ByRef Nv As List(Of MeshNode))
        For i As Integer = 0 To Nv.Count - 1
            x(i) = Nv(i).x
            y(i) = Nv(i).y
        Next

    End Sub

    ''' <summary>
    ''' ReDim without Preserve discards all earlier results. For example, npoints = 10 and nstages =
    ''' 3 gives 11 x 4 arrays.
    ''' </summary>
    Sub RedimTunnelResults(ByRef nstages As Integer, ByRef npoints As Integer)
        ReDim x(npoints), y(npoints)
        ReDim Mi(npoints, nstages), Mj(npoints, nstages), Ni(npoints, nstages), Nj(npoints, nstages), Qi(npoints, nstages), Qj(npoints, nstages), dx(npoints, nstages), dy(npoints, nstages), McapL(npoints, nstages), McapR(npoints, nstages), VcapTOP(npoints, nstages), VcapBOT(npoints, nstages), Pcap(npoints, nstages), StressCheck(npoints, nstages)
        ReDim StressCheckP(npoints, nstages), StressCheckM(npoints, nstages), StressCheckV(npoints, nstages)
        ReDim IsActive(nstages), ResultsExist(nstages)
        ReDim Mmax(nstages), Mmin(nstages), Qmax(nstages), Qmin(nstages), Nmax(nstages), Nmin(nstages), Dxmax(nstages), dxmin(nstages), Dymax(nstages), dymin(nstages)
    End Sub

    ''' <summary>
    ''' Each envelope starts from a sentinel of plus or minus 1,000,000, so any real value inside
    ''' that range replaces it. Moment, axial and shear envelopes combine both ends. For example, Mi
    ''' = {-5, 3} and Mj = {2, 8} give Mmax = 8 and Mmin = -5.
    ''' </summary>
    Sub calculateMinMax(stg As Integer)
        Dxmax(stg) = -1000000
        Dymax(stg) = -1000000

        Mmax(stg) = -1000000
        Nmax(stg) = -1000000
        Qmax(stg) = -1000000
        dxmin(stg) = 1000000
        dymin(stg) = 1000000
        Mmin(stg) = 1000000
        Nmin(stg) = 1000000
        Qmin(stg) = 1000000
        ' GetUpperBound(0) reaches row npoints, so the loop covers every point row.
        For j As Integer = 0 To Mi.GetUpperBound(0)
            Mmax(stg) = Math.Max(Mmax(stg), Mi(j, stg))
            Mmin(stg) = Math.Min(Mmin(stg), Mi(j, stg))
            Mmax(stg) = Math.Max(Mmax(stg), Mj(j, stg))
            Mmin(stg) = Math.Min(Mmin(stg), Mj(j, stg))

        Next
        For j As Integer = 0 To Ni.GetUpperBound(0)
            Nmax(stg) = Math.Max(Nmax(stg), Ni(j, stg))
            Nmin(stg) = Math.Min(Nmin(stg), Ni(j, stg))
            Nmax(stg) = Math.Max(Nmax(stg), Nj(j, stg))
            Nmin(stg) = Math.Min(Nmin(stg), Nj(j, stg))

        Next

        For j As Integer = 0 To Qi.GetUpperBound(0)
            Qmax(stg) = Math.Max(Qmax(stg), Qi(j, stg))
            Qmin(stg) = Math.Min(Qmin(stg), Qi(j, stg))
            Qmax(stg) = Math.Max(Qmax(stg), Qj(j, stg))
            Qmin(stg) = Math.Min(Qmin(stg), Qj(j, stg))

        Next
        For j As Integer = 0 To dx.GetUpperBound(0)
            Dxmax(stg) = Math.Max(Dxmax(stg), dx(j, stg))
            dxmin(stg) = Math.Min(dxmin(stg), dx(j, stg))
        Next
        For j As Integer = 0 To dy.GetUpperBound(0)
            Dymax(stg) = Math.Max(Dymax(stg), dy(j, stg))
            dymin(stg) = Math.Min(dymin(stg), dy(j, stg))
        Next

    End Sub


    ''' <summary>
    ''' Only point-indexed arrays are reallocated and cleared. IsActive must already exist, and the
    ''' per-stage envelope arrays keep their values.
    ''' </summary>
    Sub RedimTunnelResults(ByRef npoints As Integer)
        ReDim x(npoints), y(npoints)
        ReDim Mi(npoints, IsActive.GetUpperBound(0)), Ni(npoints, IsActive.GetUpperBound(0)), Qi(npoints, IsActive.GetUpperBound(0)),
            Mj(npoints, IsActive.GetUpperBound(0)), Nj(npoints, IsActive.GetUpperBound(0)), Qj(npoints, IsActive.GetUpperBound(0)),
            dx(npoints, IsActive.GetUpperBound(0)), dy(npoints, IsActive.GetUpperBound(0)),
            McapL(npoints, IsActive.GetUpperBound(0)), McapR(npoints, IsActive.GetUpperBound(0)), VcapTOP(npoints, IsActive.GetUpperBound(0)), VcapBOT(npoints, IsActive.GetUpperBound(0)), Pcap(npoints, IsActive.GetUpperBound(0)), StressCheck(npoints, IsActive.GetUpperBound(0))
        ReDim StressCheckP(npoints, IsActive.GetUpperBound(0)), StressCheckM(npoints, IsActive.GetUpperBound(0)), StressCheckV(npoints, IsActive.GetUpperBound(0))
    End Sub


    ''' <summary>
    ''' The parameters dxmin and dxmax shadow the fields of the same names, so these assignments
    ''' never touch the stored envelopes.
    ''' </summary>
    Sub ReturnMaxMinDX(ByRef stg As Integer, ByRef dxmin As Double, ByRef dxmax As Double)
        dxmin = 1000000
        dxmax = -1000000
        For i As Integer = 0 To dx.GetUpperBound(0)
            dxmin = Math.Min(dxmin, dx(i, stg))
            dxmax = Math.Max(dxmax, dx(i, stg))
        Next
    End Sub
    ''' <summary>
    ''' This reads the dy array. It uses the same sentinels as the other scans, so a stage with all
    ''' magnitudes above 1,000,000 returns the sentinels.
    ''' </summary>
    Sub ReturnMaxMinDZ(ByRef stg As Integer, ByRef dxmin As Double, ByRef dxmax As Double)
        dxmin = 1000000
        dxmax = -1000000
        For i As Integer = 0 To dy.GetUpperBound(0)
            dxmin = Math.Min(dxmin, dy(i, stg))
            dxmax = Math.Max(dxmax, dy(i, stg))
        Next
    End Sub
    ''' <summary>
    ''' Both end arrays are scanned for the stage. The result matches Mmax/Mmin from calculateMinMax
    ''' but is not stored.
    ''' </summary>
    Sub ReturnMaxMinMoment(ByRef stg As Integer, ByRef dxmin As Double, ByRef dxmax As Double)
        dxmin = 1000000
        dxmax = -1000000
        For i As Integer = 0 To Mi.GetUpperBound(0)
            dxmin = Math.Min(dxmin, Mi(i, stg))
            dxmax = Math.Max(dxmax, Mi(i, stg))
        Next
        For i As Integer = 0 To Mj.GetUpperBound(0)
            dxmin = Math.Min(dxmin, Mj(i, stg))
            dxmax = Math.Max(dxmax, Mj(i, stg))
        Next
    End Sub
    ''' <summary>
    ''' The shear extremes cover both Qi and Qj for the given stage.
    ''' </summary>
    Sub ReturnMaxMinShear(ByRef stg As Integer, ByRef dxmin As Double, ByRef dxmax As Double)
        dxmin = 1000000
        dxmax = -1000000
        For i As Integer = 0 To Qi.GetUpperBound(0)
            dxmin = Math.Min(dxmin, Qi(i, stg))
            dxmax = Math.Max(dxmax, Qi(i, stg))
        Next
        For i As Integer = 0 To Qj.GetUpperBound(0)
            dxmin = Math.Min(dxmin, Qj(i, stg))
            dxmax = Math.Max(dxmax, Qj(i, stg))
        Next
    End Sub
    ''' <summary>
    ''' The axial extremes cover both Ni and Nj, the same pair that calculateMinMax combines.
    ''' </summary>
    Sub ReturnMaxMinAxial(ByRef stg As Integer, ByRef dxmin As Double, ByRef dxmax As Double)
        dxmin = 1000000
        dxmax = -1000000
        For i As Integer = 0 To Ni.GetUpperBound(0)
            dxmin = Math.Min(dxmin, Ni(i, stg))
            dxmax = Math.Max(dxmax, Ni(i, stg))
        Next
        For i As Integer = 0 To Nj.GetUpperBound(0)
            dxmin = Math.Min(dxmin, Nj(i, stg))
            dxmax = Math.Max(dxmax, Nj(i, stg))
        Next
    End Sub
End Class
