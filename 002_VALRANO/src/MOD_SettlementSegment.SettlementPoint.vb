''' <summary>
''' SettlementPoint: a ground-surface point at which settlements are summed. x, y, z locate it;
''' DX, DY and DV are the horizontal and vertical movements added by each source; DXY is the
''' horizontal movement before it is split into DX and DY; ELW0 and ELW are the initial and
''' current water levels and BottomModel the base of the compressible model under it.
''' </summary>
Partial Module MOD_SettlementSegment
    Public Class SettlementPoint
        Public x As Double
        Public y As Double
        Public z As Double
        Public DX As Double
        Public DY As Double
        Public DV As Double
        Public DXY As Double
        Public ELW As Double
        Public ELW0 As Double
        Public BottomModel As Double

        ''' <summary>Points every DL along N1-N2 in plan, both ends included.</summary>
        Public Shared Function GenerateSettlementPointsAlongLinePlan(ByRef N1 As MOD_Draw2DPlan.NODE, ByRef N2 As MOD_Draw2DPlan.NODE, ByRef DL As Double) As List(Of SettlementPoint)
            Return MOD_Draw2DPlan.GenerateSettlementPointsAlongLinePlan(N1, N2, DL)
        End Function

        ''' <summary>
        ''' For the points of one line: DXPL their plan distance from the first point as a ratio of
        ''' the line length (0 to 1), DV_Y their vertical settlement DV and DX_Y their horizontal
        ''' movement DX, ready for Find_VALatX.
        ''' </summary>
        Public Shared Sub GenerateRatioPointsFromStartLinearPlan(ByRef PT As List(Of SettlementPoint), ByRef DXPL() As Double, ByRef DV_Y() As Double, ByRef DX_Y() As Double)
            Dim n As Integer = PT.Count - 1
            ReDim DXPL(n), DV_Y(n), DX_Y(n)
            SetRatios(PT, DXPL)
            For i As Integer = 0 To n
                DV_Y(i) = PT(i).DV
                DX_Y(i) = PT(i).DX
            Next
        End Sub

        ''' <summary>As GenerateRatioPointsFromStartLinearPlan, with the water level ELW as the value.</summary>
        Public Shared Sub GenerateRatioPointsFromStartLinearPlanDrawDown(ByRef PT As List(Of SettlementPoint), ByRef DXPL() As Double, ByRef ELW_Y() As Double)
            Dim n As Integer = PT.Count - 1
            ReDim DXPL(n), ELW_Y(n)
            SetRatios(PT, DXPL)
            For i As Integer = 0 To n
                ELW_Y(i) = PT(i).ELW
            Next
        End Sub

        Private Shared Sub SetRatios(ByRef PT As List(Of SettlementPoint), ByRef DXPL() As Double)
            Dim n As Integer = PT.Count - 1
            If n < 0 Then Exit Sub
            Dim L As Double = Math.Sqrt((PT(n).x - PT(0).x) ^ 2 + (PT(n).y - PT(0).y) ^ 2)
            For i As Integer = 0 To n
                If L > 0.0# Then DXPL(i) = Math.Sqrt((PT(i).x - PT(0).x) ^ 2 + (PT(i).y - PT(0).y) ^ 2) / L Else DXPL(i) = 0.0#
            Next
        End Sub

        ''' <summary>
        ''' Removes from NewList every point that lies within DL in plan of a point of Existing, so
        ''' that adding NewList to Existing brings no near duplicates.
        ''' </summary>
        Public Shared Sub RemoveDuplicateNodesInNewListPT(ByRef Existing As List(Of SettlementPoint), ByRef NewList As List(Of SettlementPoint), ByRef DL As Double)
            If Existing Is Nothing OrElse NewList Is Nothing Then Exit Sub
            For i As Integer = NewList.Count - 1 To 0 Step -1
                Dim P As SettlementPoint = NewList(i)
                For Each E As SettlementPoint In Existing
                    If Math.Sqrt((E.x - P.x) ^ 2 + (E.y - P.y) ^ 2) < DL Then
                        NewList.RemoveAt(i)
                        Exit For
                    End If
                Next
            Next
        End Sub
    End Class
End Module
