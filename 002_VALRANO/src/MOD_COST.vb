''' <summary>
''' Cost estimate data: unit rates of the design (currency, tieback rates) and the quantities and
''' costs summed per stage.
''' </summary>
Module MOD_COST

    ''' <summary>A currency: its short description (e.g. "USD").</summary>
    Public Class Currency
        Public DES As String = "USD"
    End Class

    ''' <summary>Tieback unit rates: installation per length in soil (SC by soil type) and rock (RC by rock type), grout, strand material per steel class, headers, size factors f·(D/ST_D)^m.</summary>
    Public Class TiebackCostRates
        Public SC() As Double = New Double() {50, 60, 70, 80}
        Public RC() As Double = New Double() {100, 150, 200, 250}
        Public S_Type As Integer
        Public R_Type As Integer
        Public UseSizeFactors As Boolean
        Public f As Double = 1
        Public ST_D As Double = 6
        Public m As Double = 0.5
        Public grout_Over As Double = 15
        Public grout_MAT As Double
        Public grout_INST As Double
        Public Strand_MAT() As Double = New Double() {0, 0, 0, 0}
        Public Use_Header As Boolean = True
        Public Header As Double
    End Class

    ''' <summary>The cost settings of a project.</summary>
    Public Class COST
        Public CUR As New Currency
        Public C_TB As New TiebackCostRates
    End Class

    ''' <summary>Quantities (Q...) and costs (C...) of tiebacks summed for a stage.</summary>
    Public Class StageCost
        Public Qtb_Lsoil As Double
        Public Qtb_Lrock As Double
        Public Qtb_Wsteel As Double
        Public Qtb_Vgrout As Double
        Public Qtb_Nheader As Double
        Public CTB_INST_Rock As Double
        Public Ctb_INST_Soil As Double
        Public Ctb_MAT_Steel As Double
        Public Ctb_MAT_Grout As Double
        Public Ctb_INST_Grout As Double
        Public Ctb_MAT_Header As Double

        ''' <summary>Sum of all tieback costs of the stage.</summary>
        Public Function TotalTiebackCost() As Double
            Return CTB_INST_Rock + Ctb_INST_Soil + Ctb_MAT_Steel + Ctb_MAT_Grout + Ctb_INST_Grout + Ctb_MAT_Header
        End Function
    End Class

    ''' <summary>
    ''' The tieback quantities and costs of every stage of the section (stages of each wall): the
    ''' 3D anchors of the project active at the stage, priced with the first cost settings of the
    ''' project, in the boring of the section.
    ''' </summary>
    Public Sub COST_PerformAllCalculationsForDesignSection(ByRef DS As DesignSection, ByRef TXT_Up As Object, ByRef TXT_Msg As Object, ByRef TheCode As Object, ByRef SoilsInitial As Object, ByRef MyScratch As Object, ByRef P3 As Project3D_Deep)
        If DS Is Nothing OrElse P3 Is Nothing Then Exit Sub
        If P3.DEEP_COST Is Nothing OrElse P3.DEEP_COST.Length = 0 Then Exit Sub
        If P3.DEEP_COST(0) Is Nothing Then P3.DEEP_COST(0) = New COST
        Dim C As COST = P3.DEEP_COST(0)
        Dim B As Boring = Nothing
        If P3.Borings IsNot Nothing AndAlso P3.Borings.Count > 0 Then B = P3.Borings(Math.Max(0, Math.Min(DS.BoringIndex, P3.Borings.Count - 1)))
        For Each H In DS.Staging
            For n = 0 To H.S.Count - 1
                Dim STC As New StageCost
                If P3.Anchors3D IsNot Nothing AndAlso P3.Tiebacks IsNot Nothing Then
                    For Each A In P3.Anchors3D
                        If A.IsActive IsNot Nothing AndAlso A.IsActive.Length > 0 AndAlso Not A.IsActive(Math.Min(n, A.IsActive.GetUpperBound(0))) Then Continue For
                        If A.TB_Index < 0 OrElse A.TB_Index > P3.Tiebacks.GetUpperBound(0) Then Continue For
                        A.Cost_AddQuantities(P3.Tiebacks(A.TB_Index), DS.ProjectInfo, STC, C, B, True, P3)
                    Next
                End If
                H.S(n).Cost_S = STC
            Next
        Next
        ' The anchors priced are the project's, so the stage costs are the project's (3D) cost per stage; tunnels have no rates here.
        ReDim MOD_COST3D.Cost3D.MyCost(DS.Staging(0).S.Count - 1)
        For n = 0 To DS.Staging(0).S.Count - 1
            MOD_COST3D.Cost3D.MyCost(n) = New MOD_COST3D.Cost3D With {.C_Total = DS.Staging(0).S(n).Cost_S.TotalTiebackCost}
        Next
        If MyScratch IsNot Nothing Then MyScratch.WriteMSG(vbNewLine & "Stage costs of tiebacks calculated")
    End Sub

End Module
