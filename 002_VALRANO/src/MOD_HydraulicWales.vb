''' <summary>Hydraulic waler systems (modular steel walers with hydraulic jacks).</summary>
Module MOD_HydraulicWales

    ''' <summary>Pieces of a hydraulic waler line (HYDwaleSEG.Type): main beam, outer and inner jack beams, transition.</summary>
    Public Enum HYDwalesegmentTypes
        MAIN = 0
        OUT = 1
        [IN] = 2
        Trans = 3
    End Enum

    ''' <summary>
    ''' One hydraulic waler system: the main beam MainSection, the outer and inner beams of the
    ''' hydraulic unit (HYDout, HYDinn) and its transition TRANS, the joints, the standard beam
    ''' lengths STDL, the jack stroke limits and the capacities of jack and joints.
    ''' </summary>
    Public Class HydraulicWale
        Public Name As String
        Public Manufacturer As String
        Public MyColor As Color = Color.Orange
        Public MainSection As SteelBeam
        Public HYDout As SteelBeam
        Public HYDinn As SteelBeam
        Public TRANS As SteelBeam
        Public HasTransition As Boolean
        Public Ltrans As Double
        Public HYDout_L As Double
        Public MainJoint As JointDimensions
        Public StartJoint As JointDimensions
        Public EndJoint As JointDimensions
        Public EndJointTypeOptionAvailable As Boolean
        Public LpinOffset As Double
        Public Cclear As Double
        ''' <summary>Standard lengths of the main beams.</summary>
        Public STDL As New List(Of Double)
        Public HYD_Lmin As Double
        Public HYD_Lmax As Double
        Public HYD_PmaxULT As Double
        Public HYD_PmaxALL As Double
        Public JointCapMULT As Double
        Public JointCapMALL As Double
        Public JointCapMout_ULT As Double
        Public JointCapMout_ALL As Double
        Public UseMultipleBeams As Boolean
        Public nBeams As Integer = 1

        ''' <summary>Modulus of the main beam as a stress (UnitE · ConvE).</summary>
        Public Function ReturnE(ByRef MyI As ProjectInformation) As Double
            Return MainSection.E * MyI.ConvFY / MyI.ConvDX ^ 2
        End Function

        ''' <summary>Inertia of the waler (all beams) in length^4.</summary>
        Public Function ReturnI(ByRef MyI As ProjectInformation) As Double
            Return MainSection.Ixx * If(UseMultipleBeams, Math.Max(1, nBeams), 1) * MyI.ConvDX ^ 4
        End Function

        Public Function ReturnEI(ByRef MyI As ProjectInformation) As Double
            Return ReturnE(MyI) * ReturnI(MyI)
        End Function
    End Class

End Module
