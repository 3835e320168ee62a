''' <summary>Stage settings of the wedge and slope pressure methods, and the gravity-wall infill zones.</summary>
Partial Module MOD_SlopeStabl

    ''' <summary>WedgeAnalysisSettings.WedgeAnalysisType: 0 trial wedges on the wall, 1 the program's own sliding-surface search (CriticalFailureSearch).</summary>
    Public Enum WedgeAnalysisTypes
        TrialWedges = 0
        DeepEX_Method = 1
    End Enum

    ''' <summary>
    ''' Wedge analysis of a stage: the method (WedgeAnalysisTypes), optimisation, the bounds of the
    ''' trial wedge angles as factors on the Rankine angle (Wedge_ACTmin/max, Wedge_PASmin/max), their
    ''' steps, forced wedges, the distribution angle THETA (degrees) and the pressure rating option.
    ''' </summary>
    Public Structure WedgeAnalysisSettings
        Public WedgeAnalysisType As Integer
        Public UseWedgeOptimization As Boolean
        Public UseDistributionAngleActive As Boolean
        Public WEDGE_ADJUST_FOR_LIMITS As Boolean
        Public Wedge_ACTmin As Double
        Public Wedge_ACTmax As Double
        Public Wedge_PASmin As Double
        Public Wedge_PASmax As Double
        Public Wedge_ACT_DX As Double
        Public Wedge_PAS_DX As Double
        Public Wedge_ForceACT As Boolean
        Public Wedge_ForcePAS As Boolean
        Public THETA As Double
        Public UsePressureRatingMethod As Boolean
    End Structure

    ''' <summary>
    ''' Active pressure below subgrade with a sloping pressure diagram: the pressure at the start
    ''' (PressureStart), its slope above and below the water table, and mH (a fraction of the height
    ''' H) used when UseH.
    ''' </summary>
    Public Structure ActivePressureSlopeSettingsBelowSubgrade
        Public PressureStart As Double
        Public ActiveSlope As Double
        Public ActiveSlopeBelowGWT As Double
        Public mH As Double
        Public UseH As Boolean
    End Structure

    ''' <summary>Passive resistance with a sloping diagram starting DepthToStart below the excavation.</summary>
    Public Structure PassivePressureSlopeSettings
        Public DepthToStart As Double
        Public PressureStart As Double
        Public PassiveSlope As Double
        Public PassiveSlopeBelowGWT As Double
    End Structure

    ''' <summary>
    ''' Caltrans trenching and shoring options: span moments wL²/WLbyVAL (OptModifyWL2), top strut
    ''' force multiplier mTopStrut, fixity depth percent, negative displacement at the base and the
    ''' cantilever deflection method.
    ''' </summary>
    Public Structure CALTRANS_CT_Settings
        Public NegPercentDX As Double
        Public WLbyVAL As Double
        Public mTopStrut As Double
        Public UseCantileverDeflectionMethod As Boolean
        Public MultiplyTopStrutForce As Boolean
        Public AssumeNegativeDisplacementAtBase As Boolean
        Public OptModifyWL2 As Boolean
        Public DoFixDepthPercent As Double
    End Structure

    ''' <summary>Apparent (total) pressure envelope of a stage on the wall nodes: PressI / PressJ at the node elevations of the wall results.</summary>
    Public Class ApparentPressureEnvelope
        Public PressI() As Double
        Public PressJ() As Double

        Public Sub GenerateForDS(ByRef DS As DesignSection)
            Throw New NotImplementedException
        End Sub
    End Class

    ''' <summary>Rowe's moment reduction for flexible cantilever sheet piles.</summary>
    Public Class RowesMethodOfMomentReduction
        Public Sub ApplyRowesMethod_Cantilever(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef ST As Stage, ByRef Windex As Integer, ByRef DS As DesignSection, ByRef Soils() As Soil)
            Throw New NotImplementedException
        End Sub
    End Class

    ''' <summary>
    ''' A zone of soil fill inside a gravity / quay wall (cells of a caisson): its outline pts (X from
    ''' the wall face, Y down from the wall top, negative), the soil MATindex, and the distance
    ''' EndToFromTop below the wall top where the fill ends.
    ''' </summary>
    Public Class InfillZone
        Public pts As New List(Of Dpoint)
        Public MATindex As Integer
        Public EndToFromTop As Double

        Public Function Clone() As InfillZone
            Throw New NotImplementedException
        End Function

        Public Sub ModifyUnits(ByRef U As ModMain.UnitConversion, ByVal DoRound As Boolean)
            Throw New NotImplementedException
        End Sub

        Public Function ReturnFillTopElevation(ByVal TopEL As Double, ByVal BaseEL As Double) As Double
            Throw New NotImplementedException
        End Function

        Public Function ReturnFillBotomElevation(ByVal BaseEL As Double) As Double
            Throw New NotImplementedException
        End Function

        Public Function WeightAndCentroidEL(ByVal Mtop As Double, ByVal Rtop As Double, ByVal GammaDry As Double, ByVal GammaTotal As Double, ByVal WaterLevel As Double,
                                            ByRef Ycg As Double, ByRef Xcg As Double, ByVal Xwall As Double, ByVal GammaW As Double) As Double
            Throw New NotImplementedException
        End Function

        Public Function ConcreteWeightAndCentroid(ByVal Mtop As Double, ByVal Rtop As Double, ByVal Gconc As Double, ByRef Ycg As Double) As Double
            Throw New NotImplementedException
        End Function

        Public Shared Sub WriteXMLlist(ByRef w As System.Xml.XmlWriter, ByRef L As List(Of InfillZone), ByVal ElementName As String)
            Throw New NotImplementedException
        End Sub

        Public Shared Sub ReadXMLlist(ByRef xn As System.Xml.XmlNode, ByRef L As List(Of InfillZone))
            Throw New NotImplementedException
        End Sub
    End Class

End Module
