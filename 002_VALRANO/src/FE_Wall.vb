' Defines the common contract for wall objects in the finite-element model: meshing, node and
' element creation, output recording and result import are declared as overridable members that do
' nothing here. The query functions instead show an error message box and return 0 or False, so a
' call that reaches this base instead of a derived override is visible to the user. The type field
' selects between the two wall kinds named by the private constants.
Imports Elegant.Ui
Imports System.Math
Imports System.Drawing.Drawing2D
Imports GeometryLibNet
Imports MOD_WallElements

Public Class FE_Wall
    ''' <summary>
    ''' These are the values matched against type: 1 for a gravity wall and 0 for a regular beam
    ''' wall. Nothing in this class assigns type, so it starts at 0, a beam wall.
    ''' </summary>
    Private Const Gravitywall As Integer = 1
    Private Const BeamWall As Integer = 0
    Public type As Integer '0 is a regular beam wall, 1 is gravity wall
    Friend Overridable Sub addWallElement(wallelement As WallElement, EI As Double)

    End Sub
    ''' <summary>
    ''' Parameters and result are untyped, so the base returns 0 as Object after the message box.
    ''' Callers get a zero instead of an exception.
    ''' </summary>
    Friend Overridable Function InWall(x, y)
        MsgBox("parent class error!!!")
        Return 0
    End Function
    Public Overridable Function getWallNode(xo, yo)
        MsgBox("parent class error!!!")
        Return 0
    End Function
    Friend Overridable Function inperimeteR(xo, yo)
        MsgBox("parent class error!!!")
        Return False
    End Function
    Friend Overridable Function inSegmentI(xo, yo, i)
        MsgBox("parent class error!!!")
        Return False
    End Function
    Friend Overridable Function withinperimeteR(xo As Double, yo As Double) As Boolean
        MsgBox("parent class error!!!")
        Return False
    End Function
    Friend Overridable Sub createMeshRefinement(Nsegments)

    End Sub
    Friend Overridable Sub AddinMesh(ByRef mesh As meshGMSH)

    End Sub
    Friend Overridable Sub AdjustMesh(ByRef meshpointsTemp As List(Of MeshNode), ByRef meshTrianglesTemp As List(Of meshTriangle))

    End Sub
    ''' <summary>
    ''' The base ignores all ByRef arguments, leaving nodeId and both node lists untouched, and
    ''' returns 0.
    ''' </summary>
    Friend Overridable Function GetExistingNodeId(ByRef orNodeList As List(Of FENode), ByRef NodeList As List(Of FENode), ByRef x As Double, ByRef y As Double, ByRef nodeId As Integer)
        MsgBox("parent class error!!!")
        Return 0
    End Function
    Public Overridable Sub AddComplementaryNodes(x, z)
    End Sub
    Friend Overridable Sub CreateNodes(ByRef nodeid, ByRef Nodes)

    End Sub
    Friend Overridable Sub CreateElements(ByRef eleid As Integer)

    End Sub
    Friend Overridable Sub CreateInterfaceElements(ByRef eleid, ByRef DS, ByRef Boring, ByRef mysoils)

    End Sub
    Friend Overridable Sub CreateWallElements(ByRef eleid)

    End Sub
    Friend Overridable Sub record(ByVal outputFile)

    End Sub
    Friend Overridable Sub deactivateElements(ByVal outputfile)

    End Sub
    Friend Overridable Sub deactivateNodes(ByVal outputfile)

    End Sub
    Friend Overridable Sub recordStage(outputFile)

    End Sub
    Friend Overridable Sub recordHydrostatic(rho_go, StageWaterTable, stg, ByVal outputfile)

    End Sub
    Friend Overridable Sub recordSteadyState(rho_go, StageWaterTable, stg, ByVal outputfile)

    End Sub
    Friend Overridable Sub InterfaceAdjustWall(ByRef SoilElement, ByRef Order)

    End Sub
    ''' <summary>
    ''' The base reads nothing from sr, so the stream position and the dx and El arrays stay as
    ''' passed.
    ''' </summary>
    Friend Overridable Sub importDisp(ByRef stg As Integer, ByRef dx(,) As Double, ByRef El() As Double, ByRef sr As IO.StreamReader, ByRef ConvLD As Double, ByRef resetDisp As Boolean)

    End Sub

    Friend Overridable Sub importStress(ByRef wid As Integer, ByRef DS As DesignSection, ByRef stg As Integer, ByRef wres As WallResults, ByRef sr As IO.StreamReader)

    End Sub

End Class
