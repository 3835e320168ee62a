''' <summary>
''' Graphs of inclinometer readings on the project plan, one per inclinometer shown.
''' </summary>
Module MOD_InclinoGraphController

    Public Class InclinoGraphContainerList
        Public Items As New List(Of InclinoGraphContainer)

        Public Function DetectedItems(ByVal X As Single, ByVal Y As Single) As List(Of Integer)
            Dim G As New List(Of GraphContainer)
            For Each c In Items
                G.Add(c.MyGraph)
            Next
            Return GraphContainer.GraphsContainerDetectionPathStatus(X, Y, G, False)
        End Function
        Public Function FindItem(ByVal InclinoIndex As Integer) As InclinoGraphContainer
            For Each c In Items
                If c.InclinoIndex = InclinoIndex Then Return c
            Next
            Return Nothing
        End Function
        ''' <summary>Adds (or moves) the graph of inclinometer InclinoIndex to (X, Y): displacement against elevation on DisplayDate.</summary>
        Public Sub AddUpdateGraph(ByVal DisplayDate As Date, ByVal X As Double, ByVal Y As Double, ByRef MySite As Saite, ByRef MyI As ProjectInformation, ByVal InclinoIndex As Integer, ByRef I As Inclino)
            Dim c As InclinoGraphContainer = FindItem(InclinoIndex)
            If c Is Nothing Then
                c = New InclinoGraphContainer With {.InclinoIndex = InclinoIndex}
                Items.Add(c)
            End If
            c.DisplayDate = DisplayDate
            c.MyGraph.Title = I.Name
            c.MyGraph.x = X
            c.MyGraph.y = Y
            c.MyGraph.IsVisible = True
        End Sub
    End Class

End Module

''' <summary>The graph of one inclinometer on the plan.</summary>
Friend Class InclinoGraphContainer
    Public InclinoIndex As Integer = -1
    Public DisplayDate As Date
    Public MyGraph As New GraphContainer
End Class
