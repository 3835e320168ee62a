''' <summary>The pile analysis: axial capacity, load-settlement and lateral P-y (beam on springs) analysis of a pile.</summary>
Module MOD_PileAnalysisCalculator

    ''' <summary>Resistance combination of a soil code case for piles / helical piles (index into the code's pile resistance factors).</summary>
    Public Enum PileRcombinationEnum
        SkinResistanceGoverns = 0
        EndBearingGoverns = 1
    End Enum

    Public Enum PileResistanceEstimations
        PileCompRes_STATIC = 0
        HelicalCompRes_STATIC = 1
    End Enum

    Public Enum ePileLoadCombo
        LRFD = 0
    End Enum

    Public Enum eHelicalLoadCombo
        LRFD = 0
    End Enum

    ''' <summary>Axial load - displacement response: loads P at displacements y.</summary>
    Public Class PYresponse
        Public P() As Double = {}
        Public y() As Double = {}
    End Class

    ''' <summary>Lateral (group) reduction factors of a pile, per stage.</summary>
    Public Class PYred
        Public Pred As New List(Of Double)

        ''' <summary>Share of the group load carried by pile i in stage iST: its reduction factor over the sum of all piles'.</summary>
        Public Shared Function GetShareOfLoad(ByRef L() As PYred, ByVal iST As Integer, ByVal i As Integer) As Double
            Throw New NotImplementedException
        End Function
    End Class

    ''' <summary>Analysis types of a single pile in layered soil (values of LateralAssumptions.AnalysisType).</summary>
    Public Class PileAnalysisSingleLayer
        Public Enum AnalysisTypes
            WinklerModel = 3
            UseControling = 4
        End Enum
    End Class

    ''' <summary>
    ''' Analyses a pile: geotechnical axial capacity (shaft friction and end bearing or helix plates),
    ''' the load-settlement curve, the lateral response on P-y springs (or the head push-over) and
    ''' the structural checks along the pile.
    ''' </summary>
    Public Class PileAnalysisCalculator
        Public OptpasfromFEM As Boolean
        Public femresults As Object
        ''' <summary>Depth along the pile of the push-over (0: the whole pile).</summary>
        Public PushOverCustomDepth As Double

        ''' <summary>Moment - axial force interaction envelopes (M at N) of the non-helical pile sections of the project.</summary>
        Public Shared Sub CalculateNHsectionMNenvelopes(ByRef DS As DesignSection, ByRef Mcap() As Double, ByRef Ncap() As Double, ByRef P3 As Project3D_Deep)
            Throw New NotImplementedException
        End Sub

        Public Sub Analyze(ByRef P3 As Project3D_Deep, ByRef MySoils() As Soil, ByRef DS As DesignSection, ByRef Pile As MOD_PILE_DEEPFND.Helical_Pile,
                           ByRef H As MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings, ByRef RES As MOD_HelicalPileResults.HelicalPileResults, ByRef MyB As Boring,
                           ByRef Loads As LoadGroup, ByRef TrapLoads As MOD_TrapLoadGroup.TrapLoadGroup, ByVal OptAxial As Boolean, ByVal OptB As Boolean, ByRef Pred As List(Of Double))
            Throw New NotImplementedException
        End Sub

        Public Sub AnalyzeOneStage(ByRef P3 As Project3D_Deep, ByVal MyN As Integer, ByRef MySoils() As Soil, ByRef DS As DesignSection, ByRef Pile As MOD_PILE_DEEPFND.Helical_Pile,
                                   ByRef H As MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings, ByRef RES As MOD_HelicalPileResults.HelicalPileResults, ByRef MyB As Boring,
                                   ByRef Loads As LoadGroup, ByRef TrapLoads As MOD_TrapLoadGroup.TrapLoadGroup, ByVal OptAxial As Boolean, ByVal OptB As Boolean, ByRef Pred As List(Of Double))
            Throw New NotImplementedException
        End Sub

        Public Sub SetPlatePYspringsHelicalTensionAllStages(ByRef MySoils() As Soil, ByRef Pile As MOD_PILE_DEEPFND.Helical_Pile, ByRef DS As DesignSection,
                                                            ByRef H As MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings, ByRef RES As MOD_HelicalPileResults.HelicalPileResults,
                                                            ByRef Borings As List(Of Boring), ByRef HelicalAnchors() As MOD_Helical.Helical_Anchor)
            Throw New NotImplementedException
        End Sub

        Public Function PerformPYAnalysisPilegroup(ByRef MyS As StageHolder, ByRef F As RT_Wall, ByVal MyN As Integer, ByVal iOpt As Integer, ByVal OptB As Boolean, ByRef DS As DesignSection,
                                                   ByRef Piles As List(Of MOD_PILE_DEEPFND.Helical_Pile), ByRef Settings As List(Of MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings),
                                                   ByRef RES() As MOD_HelicalPileResults.HelicalPileResults, ByRef Loads As List(Of LoadGroup), ByRef TrapLoads As List(Of MOD_TrapLoadGroup.TrapLoadGroup),
                                                   ByRef Pred() As PYred, ByRef P3 As Project3D_Deep) As Integer
            Throw New NotImplementedException
        End Function

        Public Sub CalculateStructuralCapacityWithCodesStressPoints(ByVal MyN As Integer, ByRef Pile As MOD_PILE_DEEPFND.Helical_Pile, ByRef DS As DesignSection, ByRef HelicalAnchors() As MOD_Helical.Helical_Anchor,
                                                                   ByRef SP As StressPoint, ByRef H As MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings, ByRef RES As MOD_HelicalPileResults.HelicalPileResults,
                                                                   ByRef Loads As LoadGroup, ByVal OptB As Boolean, ByRef MPls() As Double, ByRef MPl() As Double, ByRef P3 As Project3D_Deep)
            Throw New NotImplementedException
        End Sub

        Public Sub CalculateRatiosAndPassLoads(ByRef Loads As LoadGroup, ByRef MyXML As MyXML_Result, ByRef DS As DesignSection, ByVal OptB As Boolean, ByRef Pile As MOD_PILE_DEEPFND.Helical_Pile,
                                               ByRef RES As MOD_HelicalPileResults.HelicalPileResults, ByRef H As MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings)
            Throw New NotImplementedException
        End Sub

        Public Sub SetStressRatios_PYresponseList(ByRef DS As DesignSection, ByRef RES As MOD_HelicalPileResults.HelicalPileResults, ByRef Loads As LoadGroup)
            Throw New NotImplementedException
        End Sub
    End Class

End Module
