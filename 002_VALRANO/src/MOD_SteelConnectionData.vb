Imports System.Xml

''' <summary>The parts of a steel connection (welds, stiffener plates) and the results of its check.</summary>
Module MOD_SteelConnectionData

    ''' <summary>
    ''' A fillet weld of size t (UnitD) and length L (UnitL) on side SideIndex of the connection
    ''' (0 web, 1 top flange, 2 bottom flange, 3 left, 4 right); Path holds its outline.
    ''' </summary>
    Public Class Weld
        Public Use As Boolean = True
        Public Type As Integer
        Public t As Double
        Public L As Double
        Public SideIndex As Integer
        Public Path As New List(Of MOD_RC_Slab.Node3D)

        Private Shared ReadOnly Sides() As String = {"Web", "Top flange", "Bottom flange", "Left side", "Right side"}

        ''' <summary>The name of side SideIndex.</summary>
        Public Shared Function LocationDescription(ByVal SideIndex As Integer) As String
            Throw New NotImplementedException
        End Function

        Public Sub ModifyUnits(ByRef U As UnitConversion, ByVal DoRound As Boolean)
            Throw New NotImplementedException
        End Sub

        Public Function Clone() As Weld
            Throw New NotImplementedException
        End Function

        Public Shared Function CloneList(ByRef L As List(Of Weld)) As List(Of Weld)
            Throw New NotImplementedException
        End Function

        Public Shared Sub WriteList(ByRef w As XmlWriter, ByRef L As List(Of Weld), ByVal GENNAME As String, ByVal ID As String)
            Throw New NotImplementedException
        End Sub

        Public Shared Sub ReadList(ByRef nodes As XmlNodeList, ByRef L As List(Of Weld))
            Throw New NotImplementedException
        End Sub
    End Class

    ''' <summary>
    ''' A stiffener plate of thickness T, width Width and height Height, welded with fillet size
    ''' Weld, placed between the plan points N1 and N2 (LocationType 0 at the connection,
    ''' 1 behind it); Path holds its plan outline (SetPath).
    ''' </summary>
    Public Class SteelStiffener
        Public Name As String
        Public LocationType As Integer
        Public T As Double
        Public Width As Double
        Public Height As Double
        Public Weld As Double
        Public N1 As New MOD_RC_Slab.Node3D
        Public N2 As New MOD_RC_Slab.Node3D
        Public Path As New List(Of MOD_RC_Slab.Node3D)

        ''' <summary>The plan outline: the rectangle of thickness T (UnitD) along N1-N2.</summary>
        Public Sub SetPath(ByRef MyI As ProjectInformation)
            Throw New NotImplementedException
        End Sub

        Public Sub ModifyUnits(ByRef U As UnitConversion, ByVal DoRound As Boolean)
            Throw New NotImplementedException
        End Sub

        Public Function Clone() As SteelStiffener
            Throw New NotImplementedException
        End Function

        Public Shared Function CloneList(ByRef L As List(Of SteelStiffener)) As List(Of SteelStiffener)
            Throw New NotImplementedException
        End Function

        Public Shared Sub WriteList(ByRef w As XmlWriter, ByRef L As List(Of SteelStiffener), ByVal GENNAME As String, ByVal ID As String)
            Throw New NotImplementedException
        End Sub

        Public Shared Sub ReadList(ByRef nodes As XmlNodeList, ByRef L As List(Of SteelStiffener))
            Throw New NotImplementedException
        End Sub
    End Class

    ''' <summary>The results of a steel connection check in one stage.</summary>
    Public Class SteelConnectionResults
        ''' <summary>Design loads at the connection and the load factor applied.</summary>
        Public P_axial As Double
        Public F_Normal As Double
        Public Vx As Double
        Public Vy As Double
        Public Myy As Double
        Public FS_LOADS As Double = 1.0#
        ''' <summary>Weld group: length, section moduli, stress, its maximum and ratio, minimum size.</summary>
        Public WeldsLength As Double
        Public Sxwelds As Double
        Public Sywelds As Double
        Public WeldsStress As Double
        Public WeldsStressMax As Double
        Public WeldsStressRatio As Double
        Public TweldsMin As Double
        ''' <summary>Stub (connector) checks.</summary>
        Public Stub_AxialMemberStrength As Double
        Public Stub_AxialMemberStressCheck As Double
        Public Stub_AxialShearStrength As Double
        Public Stub_AxialShearStrengthCheck As Double
        Public Stub_WeldResistanceProvided As Double
        Public Stub_WeldResistanceStressCheck As Double
        Public HasBasePlateResults As Boolean
        Public BasePlateRes As New BasePlateResults
        Public StiffSummary As New StiffenerSummary
        Public StiffStageSummary As New StiffenerStageSummary
        Public STIFFEQ As New List(Of StiffenerEquation)

        ''' <summary>The base plate weld check.</summary>
        Public Class BasePlateResults
            Public WeldStress As Double
            Public WeldStressRatio As Double
        End Class

        ''' <summary>Whether stiffeners are needed (1 yes, 0 no, -1 not applicable) and whether the provided ones pass.</summary>
        Public Class StiffenerSummary
            Public StiffenersRequired As Integer
            Public OK As Boolean = True
        End Class

        ''' <summary>The governing stiffener of the stage: size, weld and check ratios.</summary>
        Public Class StiffenerStageSummary
            Public Hstiff As Double
            Public Tstiff As Double
            Public Twelds As Double
            Public StressCheck As Double
            Public StressCheckPlates As Double
        End Class

        ''' <summary>One limit state of the flange and web local checks (yielding, crippling ...).</summary>
        Public Class StiffenerEquation
            Public EquationName As String
            Public ResistanceProvided As Double
            Public StiffenerForceReqT As Double
            Public StiffenerForceReqC As Double
            Public StiffenersRequired As Integer
        End Class

        Public Sub WriteToXML(ByRef w As XmlWriter, ByVal GENNAME As String, ByVal ID As String)
            Throw New NotImplementedException
        End Sub

        Public Sub ReadXML(ByRef nodes As XmlNodeList)
            Throw New NotImplementedException
        End Sub
    End Class

End Module
