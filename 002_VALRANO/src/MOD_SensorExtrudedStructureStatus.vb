''' <summary>
''' Alert status of an extruded structure from the monitoring: the status sets (category, colour,
''' limit) and the highest category reached (CATmax) with its colour.
''' </summary>
Module MOD_SensorExtrudedStructureStatus

    Public Class AlertStatusSet
        Public Category As Integer
        Public Name As String
        Public Limit As Double
        Public MyColor As Color
    End Class

    Public Class ExtrudedStructureAlertStatus
        Public Status As New List(Of AlertStatusSet)
        Public CATmax As Integer
        Public MyColor As Color = Color.Green

        ''' <summary>Green, yellow (alert), orange (action) and red (stop) sets.</summary>
        Public Sub SetDefaultStatusSets()
            Status.Clear()
            Status.Add(New AlertStatusSet With {.Category = 0, .Name = "Normal", .Limit = 0, .MyColor = Color.Green})
            Status.Add(New AlertStatusSet With {.Category = 1, .Name = "Alert", .Limit = 0.5, .MyColor = Color.Yellow})
            Status.Add(New AlertStatusSet With {.Category = 2, .Name = "Action", .Limit = 0.75, .MyColor = Color.Orange})
            Status.Add(New AlertStatusSet With {.Category = 3, .Name = "Stop", .Limit = 1.0, .MyColor = Color.Red})
        End Sub
        ''' <summary>Sets CATmax and MyColor from a ratio of the measured value to its limit.</summary>
        Public Sub SetFromRatio(ByVal Ratio As Double)
            If Status.Count = 0 Then SetDefaultStatusSets()
            CATmax = 0
            MyColor = Status(0).MyColor
            For Each s In Status
                If Math.Abs(Ratio) >= s.Limit AndAlso s.Category >= CATmax Then
                    CATmax = s.Category
                    MyColor = s.MyColor
                End If
            Next
        End Sub
    End Class

End Module
