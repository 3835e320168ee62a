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
            ' Every per-stage array of the results to stages 0..nStages.
            Dim n As Integer = Math.Max(nStages, 0)
            For Each F As Reflection.FieldInfo In GetType(HelicalPileResults).GetFields(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance)
                If Not F.FieldType.IsArray OrElse F.FieldType.GetArrayRank() <> 1 Then Continue For
                If Array.IndexOf(DepthArrays, F.Name) >= 0 Then Continue For
                Dim A As Array = CType(F.GetValue(Me), Array)
                Dim B As Array = Array.CreateInstance(F.FieldType.GetElementType(), n + 1)
                If OptPreserve AndAlso A IsNot Nothing Then Array.Copy(A, B, Math.Min(A.Length, n + 1))
                F.SetValue(Me, B)
            Next
        End Sub

        ''' <summary>The arrays of the results that run along the pile, not by stage.</summary>
        Private Shared ReadOnly DepthArrays() As String = {"Zdepth", "FdepthCOMP", "FdepthTEN", "FdepthCOMP_ULT", "FdepthTEN_ULT", "Ztorque", "TtorqueCalc"}

        Public Sub Redim_LateralStageResults(ByRef L As LateralPYresult, ByRef H As MOD_HelicalPileAnalysisSettings.Helical_Analysis_Settings)
            If L Is Nothing Then L = New LateralPYresult
            Dim D() As Double = If(H IsNot Nothing AndAlso H.LateralAssume IsNot Nothing, H.LateralAssume.DX, Nothing)
            If D Is Nothing OrElse D.Length = 0 Then D = {0.0}
            ReDim L.PY(D.GetUpperBound(0))
            For j As Integer = 0 To D.GetUpperBound(0)
                L.PY(j).DX = D(j)
            Next
        End Sub

        Public Function ReturnPatY(ByRef PY As MOD_PileAnalysisCalculator.PYresponse, ByVal y As Double) As Double
            Return FindForceAtY(PY, y)
        End Function

        Public Sub DetermineCriticalStructuralCheck(ByVal MyN As Integer)
            If StressPoints Is Nothing OrElse MyN > StressPoints.GetUpperBound(0) OrElse StressPoints(MyN) Is Nothing Then Exit Sub
            Dim R As Double = 0
            For Each P As StressPoint.PYpileResult In StressPoints(MyN).PYpileRES
                R = Math.Max(R, P.StressCheck)
            Next
            StressCheckSTR(MyN) = Math.Max(StressCheckSTR(MyN), R)
        End Sub

        Public Sub DetermineCriticalLoadsAndStages()
            ' Envelopes of the ratios over the stages that have results.
            StressCheckMax = 0 : StressCheckMaxGEO = 0 : StressCheckMaxSTR = 0
            If StressCheck Is Nothing Then Exit Sub
            For k As Integer = 0 To StressCheck.GetUpperBound(0)
                If IsActive IsNot Nothing AndAlso k <= IsActive.GetUpperBound(0) AndAlso Not IsActive(k) Then Continue For
                StressCheck(k) = Math.Max(StressCheck(k), Math.Max(StressCheckGEO(k), StressCheckSTR(k)))
                StressCheckMax = Math.Max(StressCheckMax, StressCheck(k))
                StressCheckMaxGEO = Math.Max(StressCheckMaxGEO, StressCheckGEO(k))
                StressCheckMaxSTR = Math.Max(StressCheckMaxSTR, StressCheckSTR(k))
            Next
            StressCheckMaxGEOGlobal = Math.Max(StressCheckMaxGEOGlobal, StressCheckMaxGEO)
            StressCheckMaxSTRGlobal = Math.Max(StressCheckMaxSTRGlobal, StressCheckMaxSTR)
        End Sub

        Public Function GetMaxAbsMoment(ByVal MyN As Integer) As Double
            If StressPoints Is Nothing OrElse MyN > StressPoints.GetUpperBound(0) OrElse StressPoints(MyN) Is Nothing Then Return 0
            Dim M As Double = 0
            For Each P As StressPoint.PYpileResult In StressPoints(MyN).PYpileRES
                M = Math.Max(M, Math.Max(Math.Abs(P.MTOP), Math.Abs(P.MBOT)))
            Next
            Return M
        End Function

        Public Function GetMaxAbsShear(ByVal MyN As Integer) As Double
            If StressPoints Is Nothing OrElse MyN > StressPoints.GetUpperBound(0) OrElse StressPoints(MyN) Is Nothing Then Return 0
            Dim V As Double = 0
            For Each P As StressPoint.PYpileResult In StressPoints(MyN).PYpileRES
                V = Math.Max(V, Math.Max(Math.Abs(P.VTOP), Math.Abs(P.VBOT)))
            Next
            Return V
        End Function

        Public Function GenerateEnvelopeCustomTable(ByVal iST1 As Integer, ByVal iST2 As Integer, ByRef MyI As ProjectInformation, ByVal OptUltimate As Boolean, ByRef DS As DesignSection, ByVal Prefix As String) As String(,)
            ' Rows: header, then per stage iST1..iST2 with results: the load, the capacities, the
            ' largest moment and shear and the ratios. Columns as T(column, row).
            Dim Rows As New List(Of Integer)
            For k As Integer = Math.Max(iST1, 0) To Math.Min(iST2, If(Fx Is Nothing, -1, Fx.GetUpperBound(0)))
                If ResultsExist IsNot Nothing AndAlso k <= ResultsExist.GetUpperBound(0) AndAlso ResultsExist(k) Then Rows.Add(k)
            Next
            Dim T(7, Rows.Count) As String
            T(0, 0) = Prefix & "Stage"
            T(1, 0) = "P (" & MyI.UnitF & ")"
            T(2, 0) = If(OptUltimate, "Pult.GEO", "Pall.GEO") & " (" & MyI.UnitF & ")"
            T(3, 0) = If(OptUltimate, "Pult.STR", "Pall.STR") & " (" & MyI.UnitF & ")"
            T(4, 0) = "Mmax (" & MyI.UnitM & ")"
            T(5, 0) = "Vmax (" & MyI.UnitF & ")"
            T(6, 0) = "Ratio GEO"
            T(7, 0) = "Ratio STR"
            For r As Integer = 0 To Rows.Count - 1
                Dim k As Integer = Rows(r)
                T(0, r + 1) = CStr(k)
                T(1, r + 1) = CStr(Math.Round(If(Fx(k) <> 0, Fx(k), FxTension(k)), MyI.RoundF))
                T(2, r + 1) = CStr(Math.Round(If(OptUltimate, PultGEO(k), PallGEO(k)), MyI.RoundF))
                T(3, r + 1) = CStr(Math.Round(If(OptUltimate, PultSTR(k), PallSTR(k)), MyI.RoundF))
                T(4, r + 1) = CStr(Math.Round(GetMaxAbsMoment(k), MyI.RoundM))
                T(5, r + 1) = CStr(Math.Round(GetMaxAbsShear(k), MyI.RoundF))
                T(6, r + 1) = CStr(Math.Round(StressCheckGEO(k), 3))
                T(7, r + 1) = CStr(Math.Round(StressCheckSTR(k), 3))
            Next
            Return T
        End Function

        ''' <summary>Load of a load-settlement curve at settlement y (linear between points, the end values outside).</summary>
        Public Shared Function FindForceAtY(ByRef PY As MOD_PileAnalysisCalculator.PYresponse, ByVal y As Double) As Double
            If PY Is Nothing OrElse PY.y Is Nothing OrElse PY.y.Length = 0 Then Return 0
            Return MOD_SlopeStabl.SlopeInterpY(PY.y, PY.P, y)
        End Function

        ''' <summary>Lateral force of a push-over curve at head displacement DX (linear between points, the end values outside).</summary>
        Public Shared Function FindLateralForceAtDX(ByRef PY() As LateralPYpoint, ByVal DX As Double) As Double
            If PY Is Nothing OrElse PY.Length = 0 Then Return 0
            Dim X(PY.GetUpperBound(0)) As Double, Y(PY.GetUpperBound(0)) As Double
            For i As Integer = 0 To PY.GetUpperBound(0)
                X(i) = PY(i).DX : Y(i) = PY(i).Fx
            Next
            Return MOD_SlopeStabl.SlopeInterpY(X, Y, DX)
        End Function
    End Class

    ''' <summary>See HelicalPileResults.FindLateralForceAtDX.</summary>
    Public Function FindLateralForceAtDX(ByRef PY() As LateralPYpoint, ByVal DX As Double) As Double
        Return HelicalPileResults.FindLateralForceAtDX(PY, DX)
    End Function

End Module
