''' <summary>
''' Results of one soil element at a stage, read back from the FEMengine output: corner values at
''' indices 0 to 2 (Nodei, nodej, nodek), index 3 the mean. Stresses are compression negative; the
''' pore Pressure is negative below the water table.
''' </summary>
Public Class ResultTriangle
    Public triangleid As Integer
    Public Nodei As TriangleNet.Geometry.Point
    Public nodej As TriangleNet.Geometry.Point
    Public nodek As TriangleNet.Geometry.Point
    ''' <summary>
    ''' Ids of the mid-side nodes i-j, j-k and k-i.
    ''' </summary>
    Public idl As Integer
    Public idm As Integer
    Public idn As Integer
    Public active As Boolean
    Public ActiveBecauseAnalysed As Boolean
    Public undrained As Boolean

    Public Sxx(3) As Double
    Public Szz(3) As Double
    Public Sxz(3) As Double
    Public Szztot(3) As Double
    Public Pexces(5) As Double
    Public Head(3) As Double
    Public Pressure(3) As Double
    Public qx(3) As Double
    Public qy(3) As Double
    Public qabs(3) As Double
    Public ux(3) As Double
    Public uz(3) As Double
    Public isYielding As Boolean
    Public state(2) As Integer

    Public Sub New(ByVal id As Integer, ByVal n1 As Integer, ByVal x1 As Double, ByVal y1 As Double, ByVal n2 As Integer, ByVal x2 As Double, ByVal y2 As Double, ByVal n3 As Integer, ByVal x3 As Double, ByVal y3 As Double, ByVal n4 As Integer, ByVal n5 As Integer, ByVal n6 As Integer, ByVal active As Boolean, ByVal ActiveBecauseAnalysed As Boolean, ByVal undrained As Boolean)
        triangleid = id
        Nodei = New TriangleNet.Geometry.Point(x1, y1) : Nodei.ID = n1
        nodej = New TriangleNet.Geometry.Point(x2, y2) : nodej.ID = n2
        nodek = New TriangleNet.Geometry.Point(x3, y3) : nodek.ID = n3
        idl = n4 : idm = n5 : idn = n6
        Me.active = active
        Me.ActiveBecauseAnalysed = ActiveBecauseAnalysed
        Me.undrained = undrained
    End Sub

    ''' <summary>
    ''' True where water acts: an active element with pore pressure at a corner.
    ''' </summary>
    Public ReadOnly Property activeWater As Boolean
        Get
            Return active AndAlso (Pressure(0) < 0 Or Pressure(1) < 0 Or Pressure(2) < 0)
        End Get
    End Property

    ''' <summary>
    ''' Area coordinates of (x, y); they sum to 1.
    ''' </summary>
    Private Sub AreaCoordinates(ByVal x As Double, ByVal y As Double, ByRef L1 As Double, ByRef L2 As Double, ByRef L3 As Double)
        Dim det As Double = (nodej.Y - nodek.Y) * (Nodei.X - nodek.X) + (nodek.X - nodej.X) * (Nodei.Y - nodek.Y)
        If det = 0 Then L1 = 1 / 3.0 : L2 = 1 / 3.0 : L3 = 1 / 3.0 : Return
        L1 = ((nodej.Y - nodek.Y) * (x - nodek.X) + (nodek.X - nodej.X) * (y - nodek.Y)) / det
        L2 = ((nodek.Y - Nodei.Y) * (x - nodek.X) + (Nodei.X - nodek.X) * (y - nodek.Y)) / det
        L3 = 1 - L1 - L2
    End Sub

    Public Function PointInTriangle(ByVal x As Double, ByVal y As Double) As Boolean
        Dim L1, L2, L3 As Double
        AreaCoordinates(x, y, L1, L2, L3)
        Const eps As Double = -0.0000001
        Return L1 >= eps And L2 >= eps And L3 >= eps
    End Function

    Private Function Interp(ByVal v() As Double, ByVal x As Double, ByVal y As Double) As Double
        Dim L1, L2, L3 As Double
        AreaCoordinates(x, y, L1, L2, L3)
        Return L1 * v(0) + L2 * v(1) + L3 * v(2)
    End Function

    ''' <summary>
    ''' Horizontal and vertical effective stress and pore pressure at (x, y).
    ''' </summary>
    Public Sub GetValuesAtPoint(ByVal x As Double, ByVal y As Double, ByRef sxxEff As Double, ByRef szzEff As Double, ByRef water As Double)
        sxxEff = Interp(Sxx, x, y)
        szzEff = Interp(Szz, x, y)
        water = Interp(Pressure, x, y)
    End Sub

    ''' <summary>
    ''' As above, then shear stress and the displacements ux, uz.
    ''' </summary>
    Public Sub GetValuesAtPoint(ByVal x As Double, ByVal y As Double, ByRef sxxEff As Double, ByRef szzEff As Double, ByRef water As Double, ByRef sxz As Double, ByRef dx As Double, ByRef dz As Double)
        GetValuesAtPoint(x, y, sxxEff, szzEff, water)
        sxz = Interp(Me.Sxz, x, y)
        dx = Interp(ux, x, y)
        dz = Interp(uz, x, y)
    End Sub

    Public Function GetValuesAtPointUX(ByVal x As Double, ByVal y As Double) As Double
        Return Interp(ux, x, y)
    End Function

    Public Function GetValuesAtPointUY(ByVal x As Double, ByVal y As Double) As Double
        Return Interp(uz, x, y)
    End Function

    ''' <summary>
    ''' Linear extrapolation of the three integration-point values (2/3,1/6,1/6 and permutations)
    ''' to the corners: corner = 5/3 own point - 1/3 each other point.
    ''' </summary>
    Private Shared Sub Extrapolate(ByRef v() As Double)
        Dim g0 As Double = v(0), g1 As Double = v(1), g2 As Double = v(2)
        v(0) = (5 * g0 - g1 - g2) / 3
        v(1) = (5 * g1 - g0 - g2) / 3
        v(2) = (5 * g2 - g0 - g1) / 3
        v(3) = (g0 + g1 + g2) / 3
    End Sub

    Public Sub extrapolateInNodes()
        Extrapolate(Sxx)
        Extrapolate(Szz)
        Extrapolate(Sxz)
    End Sub

    Public Sub extrapolateInNodesDischarge()
        Extrapolate(qx)
        Extrapolate(qy)
        For k = 0 To 3
            qabs(k) = Math.Sqrt(qx(k) ^ 2 + qy(k) ^ 2)
        Next
    End Sub
End Class

''' <summary>
''' Wall nodes and their displacements for plotting.
''' </summary>
Public Class ResultWall
    Public Nodes As New List(Of TriangleNet.Geometry.Vertex)
    Public ux As New List(Of Double)
    Public uy As New List(Of Double)
End Class

''' <summary>
''' The concrete triangles of a gravity wall, their nodes' displacements and, per triangle, the
''' indices of its corners in ux/uy.
''' </summary>
Public Class resultGravityWall
    Public TriangleList As New List(Of ResultTriangle)
    Public ux As New List(Of Double)
    Public uy As New List(Of Double)
    Public cornerIndex As New List(Of Integer())

    Public Sub clear()
        TriangleList.Clear()
        ux.Clear()
        uy.Clear()
        cornerIndex.Clear()
    End Sub

    ''' <summary>
    ''' Copies the node displacements onto the triangle corners (and their means).
    ''' </summary>
    Public Sub updateTrianglesDu()
        For t = 0 To TriangleList.Count - 1
            Dim c() As Integer = cornerIndex(t)
            For k = 0 To 2
                TriangleList(t).ux(k) = ux(c(k))
                TriangleList(t).uz(k) = uy(c(k))
            Next
            TriangleList(t).ux(3) = (TriangleList(t).ux(0) + TriangleList(t).ux(1) + TriangleList(t).ux(2)) / 3
            TriangleList(t).uz(3) = (TriangleList(t).uz(0) + TriangleList(t).uz(1) + TriangleList(t).uz(2)) / 3
        Next
    End Sub
End Class

''' <summary>
''' FEM results of one support or support element at one stage, point by point along it: position,
''' displacement, axial force, shear, moment and the soil reactions below (Ryb) and above (Ryt).
''' </summary>
Public Class supportElement_FEMresults
    Public x() As Double = {}
    Public z() As Double = {}
    Public dx() As Double = {}
    Public dz() As Double = {}
    Public N() As Double = {}
    Public V() As Double = {}
    Public M() As Double = {}
    Public Ryb() As Double = {}
    Public Ryt() As Double = {}
    Friend MyInfo As MODprojectInfo.ProjectInformation

    Friend Sub New(ByRef MyInfo As MODprojectInfo.ProjectInformation)
        Me.MyInfo = MyInfo
    End Sub

End Class

''' <summary>
''' Results of a pile (or pile row) at the analysis points along it for one stage.
''' </summary>
Public Class StressPoint
    ''' <summary>
    ''' Forces, moments and displacements of the pile at one point.
    ''' </summary>
    Public Structure PYpileResult
        Public Paxial As Double
        Public PaxialBot As Double
        Public VTOP As Double
        Public VBOT As Double
        Public MTOP As Double
        Public MBOT As Double
        Public DX As Double
        Public DZ As Double
        Public HReaction As Double
        Public VcapTOP As Double
        Public McapL As Double
        Public McapR As Double
        Public Pcap As Double
        Public StressCheck As Double
        Public StressCheckV As Double
    End Structure

    ''' <summary>
    ''' The spring layer at a point: its vertical spacing v.
    ''' </summary>
    Public Structure SpringLayer
        Public v As Double
    End Structure

    Public X() As Double = {}
    Public Z() As Double = {}
    Public D_Shaft() As Double = {}
    Public PER() As Double = {}
    Public tf_shaft() As Double = {}
    Public c() As Double = {}
    Public SVeff() As Double = {}
    Public PYpileRES() As PYpileResult = {}
    Public SL() As SpringLayer = {}

End Class
