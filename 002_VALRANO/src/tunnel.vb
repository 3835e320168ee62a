' Holds the shared settings of a tunnel in the model and declares overridable hooks for meshing,
' flow boundaries, node, element and interface creation, stage recording and result import, all
' empty in this base. Any hook can be called on a plain tunnel without effect; behaviour comes
' only from a derived class that overrides it. The two functions have no Return, so they yield
' Nothing.
Imports DeepEx2
Imports MOD_SoilElement
Imports Elegant.Ui
Imports System.Math
Imports System.Drawing.Drawing2D
Imports GeometryLibNet
Imports MOD_FESoilSupport
Imports MOD_ParameterCorrelation
Imports TopoMarkMapProjections
Imports netDxf.Entities
Imports dxSectionTriangulator
Imports TRIANGLE.net.Converter
Imports TRIANGLE.net
Imports TRIANGLE.net.Geometry
Imports VALRANO.MOD_SoilModels
Imports System.Net.Mime.MediaTypeNames
Imports ZedGraph
Imports MOD_Tunnels
Public Class tunnel

    ''' <summary>
    ''' A new tunnel starts inactive. percentageinterface starts at 1, while meshdensity is 0 and
    ''' RigidInterface is False until set.
    ''' </summary>
    Public active As Boolean = False
    Public meshdensity As Double
    Public RigidInterface As Boolean
    Public percentageinterface As Double = 1
    ''' <summary>
    ''' The body is empty, so the untyped result is Nothing and the ByRef segment lists are left as
    ''' given.
    ''' </summary>
    Friend Overridable Function meshFieldSegments(ByRef arcsegments As List(Of meshArcSegment), ByRef segments As List(Of MeshSegment))

    End Function
    Friend Overridable Sub addFlowBoundaries(ByRef waterboundaries() As Integer, ByRef permeability As Double)

    End Sub
    Friend Overridable Sub adjustPointOnExLining(ByRef x As Double, ByRef y As Double)

    End Sub

    Friend Overridable Sub AddinMesh(ByRef mesh As meshGMSH)

    End Sub
    Friend Overridable Sub createMeshRefinement(ByRef meshComp As Integer)

    End Sub
    Friend Overridable Sub adjustinterface(ByRef Nodes As List(Of FENode), ByRef SoilElements As List(Of FEquadTriangle), ByRef id As Integer, ByRef OldToNewMap() As Integer)

    End Sub

    Friend Overridable Sub CreateNodes(ByRef nodeid, ByRef Nodes)

    End Sub
    Friend Overridable Sub CreateElements(ByRef eleid As Integer)

    End Sub

    Friend Overridable Sub CreateInterfaceElements(ByRef eleid, ByRef DS, ByRef Boring, ByRef mysoils)

    End Sub

    Friend Overridable Sub AddComplementaryNodes(x, z)

    End Sub

    Friend Overridable Sub record(ByVal outputFile)

    End Sub

    Friend Overridable Sub recordStage(outputFile, stg)

    End Sub
    Friend Overridable Sub recordFlowStage(outputFile, stg)

    End Sub

    Friend Overridable Sub InterfaceAdjustWall(ByRef SoilElement, ByRef Order)

    End Sub
    Friend Overridable Sub redimResults(ByRef instance As TunnelInstance)

    End Sub
    Friend Overridable Sub importDisp(ByRef stg As Integer, ByRef wres As List(Of TunnelSegmentResults), ByRef sr As IO.StreamReader, ByRef ConvLD As Double, ByRef resetDisp As Boolean)

    End Sub
    ''' <summary>
    ''' The base does not open url or touch soilloss, so the list keeps whatever entries it already
    ''' had.
    ''' </summary>
    Friend Overridable Sub importSoilLoss(ByRef url As String, ByRef soilnodenum As Integer, ByRef stg As Integer, ByRef soilloss As List(Of Double), ByRef resetDisp As Boolean)

    End Sub
    Friend Overridable Sub importStress(ByRef stg As Integer, ByRef wres As List(Of TunnelSegmentResults), ByRef sr As IO.StreamReader)

    End Sub
    ''' <summary>
    ''' Returns Nothing, which converts to False where a Boolean is expected.
    ''' </summary>
    Public Overridable Function IsDeactivatedEle(eleid As Integer, stg As Integer)
    End Function
End Class
