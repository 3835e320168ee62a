''' <summary>Results of a pile or helical pile analysis, per stage.</summary>
Module MOD_HelicalPileResults

    ''' <summary>Settlement / load criteria of a stage: the curves PY and the allowable and ultimate points on them.</summary>
    Public Class PYcriteriaSet
        Public PY() As MOD_PileAnalysisCalculator.PYresponse = {}
        Public PallGEO As Double
        Public yALLGEO As Double
        ''' <summary>Ultimate point of each curve of PY (when HasPult).</summary>
        Public Pult() As Double = {}
        Public yUlt() As Double = {}
        Public HasPult() As Boolean = {}
    End Class

    ''' <summary>A point of a lateral push-over curve: head displacement DX and lateral force Fx.</summary>
    Public Structure LateralPYpoint
        Public DX As Double
        Public Fx As Double
    End Structure

    ''' <summary>Lateral push-over curve of the pile head for a stage.</summary>
    Public Class LateralPYresult
        Public PY() As LateralPYpoint = {}
    End Class

    ''' <summary>
    ''' Results of one pile by stage: the results along the pile (StressPoints), the axial loads
    ''' (Fx compression, FxTension), geotechnical and structural capacities (allowable / ultimate,
    ''' compression / tension) and their ratios (StressCheck*), the axial load-settlement curves
    ''' (PYresponse, PYcriteria), the lateral push-over curves (LateralPY), the axial force with
    ''' depth (Zdepth, FdepthCOMP / FdepthTEN and their ultimate values) and the installation torque.
    ''' </summary>
    Public Class HelicalPileResults
        ''' <summary>Lateral analysis types of a pile (values of LateralAssumptions.AnalysisType).</summary>
        Public Enum LateralAnalysisTypes
            NullForceSpring = 0
            PushOver = 1
            uniform_soil_spring = 2
            WinklerModel = 3
            UseControling = 4
            p_y_springs_vertical = 5
        End Enum

        Public IsActive() As Boolean = {False}
        Public ResultsExist() As Boolean = {False}
        Public StressPoints() As StressPoint = {}
        Public Fx() As Double = {0.0}
        Public FxTension() As Double = {0.0}
        Public LoadVx() As Double = {0.0}
        Public PallGEO() As Double = {0.0}
        Public PallGEOtension() As Double = {0.0}
        Public PultGEO() As Double = {0.0}
        Public PultGEOtension() As Double = {0.0}
        Public PallSTR() As Double = {0.0}
        Public PultSTR() As Double = {0.0}
        Public StressCheck() As Double = {0.0}
        Public StressCheckGEO() As Double = {0.0}
        Public StressCheckGEOcomp() As Double = {0.0}
        Public StressCheckGEOtension() As Double = {0.0}
        Public StressCheckSTR() As Double = {0.0}
        Public StressCheckSTRcomp() As Double = {0.0}
        Public StressCheckSTRtension() As Double = {0.0}
        Public StressCheckMax As Double
        Public StressCheckMaxGEO As Double
        Public StressCheckMaxGEOGlobal As Double
        Public StressCheckMaxSTR As Double
        Public StressCheckMaxSTRGlobal As Double
        Public PYresponse() As MOD_PileAnalysisCalculator.PYresponse = {}
        Public PYcriteria() As PYcriteriaSet = {}
        Public LateralPY() As LateralPYresult = {}
        Public Zdepth() As Double = {}
        Public FdepthCOMP() As Double = {}
        Public FdepthTEN() As Double = {}
        Public FdepthCOMP_ULT() As Double = {}
        Public FdepthTEN_ULT() As Double = {}
        Public MyTipPlate As New MOD_Helical.Helical_Plate
        Public TorqueIsCalculated As Boolean
        Public Ztorque() As Double = {}
        Public TtorqueCalc() As Double = {}
        Public MyXML As MyXML_Result

        Public Sub Redim_ResultsNstages(ByVal nStages As Integer, ByVal OptPreserve As Boolean)
            Throw New NotImplementedException
        End Sub

        Public Sub Redim_LateralStageResults(ByRef L As LateralPYresult, ByRef H As MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings)
            Throw New NotImplementedException
        End Sub

        Public Function ReturnPatY(ByRef PY As MOD_PileAnalysisCalculator.PYresponse, ByVal y As Double) As Double
            Throw New NotImplementedException
        End Function

        Public Sub DetermineCriticalStructuralCheck(ByVal MyN As Integer)
            Throw New NotImplementedException
        End Sub

        Public Sub DetermineCriticalLoadsAndStages()
            Throw New NotImplementedException
        End Sub

        Public Function GetMaxAbsMoment(ByVal MyN As Integer) As Double
            Throw New NotImplementedException
        End Function

        Public Function GetMaxAbsShear(ByVal MyN As Integer) As Double
            Throw New NotImplementedException
        End Function

        Public Function GenerateEnvelopeCustomTable(ByVal iST1 As Integer, ByVal iST2 As Integer, ByRef MyI As ProjectInformation, ByVal OptUltimate As Boolean, ByRef DS As DesignSection, ByVal Prefix As String) As String(,)
            Throw New NotImplementedException
        End Function

        ''' <summary>Load of a load-settlement curve at settlement y (linear between points, the end values outside).</summary>
        Public Shared Function FindForceAtY(ByRef PY As MOD_PileAnalysisCalculator.PYresponse, ByVal y As Double) As Double
            Throw New NotImplementedException
        End Function

        ''' <summary>Lateral force of a push-over curve at head displacement DX (linear between points, the end values outside).</summary>
        Public Shared Function FindLateralForceAtDX(ByRef PY() As LateralPYpoint, ByVal DX As Double) As Double
            Throw New NotImplementedException
        End Function
    End Class

    ''' <summary>See HelicalPileResults.FindLateralForceAtDX.</summary>
    Public Function FindLateralForceAtDX(ByRef PY() As LateralPYpoint, ByVal DX As Double) As Double
        Return HelicalPileResults.FindLateralForceAtDX(PY, DX)
    End Function

End Module
