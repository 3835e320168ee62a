''' <summary>
''' Stores helical pile results grouped by footing; AddFooting appends a footing entry with a
''' freshly filled pile array, and GetFootingResultIndex maps a footing index back to that entry's
''' list position.
''' </summary>
Module MOD_OtherResults

    Public Class OtherDeepEXresults
        Public FootPileRes As List(Of FootingPileResults)


        Public Sub New()
            FootPileRes = New List(Of FootingPileResults)
        End Sub
        Public Sub ClearFootings()
            FootPileRes.Clear()
        End Sub
        Public Sub AddFooting(ByRef nPiles As Integer, ByVal FTindex As Integer)
            Dim tfooting As New FootingPileResults
            tfooting.FootingIndex = FTindex
            ' ReDim with nPiles gives nPiles+1 slots (0 to nPiles), and the loop fills every slot,
            ' so no element is left Nothing.
            ReDim tfooting.PileRes(nPiles)
            For i = 0 To nPiles
                tfooting.PileRes(i) = New MOD_HelicalPileResults.HelicalPileResults()
            Next
            FootPileRes.Add(tfooting)
        End Sub
        ''' <summary>
        ''' Returns the first match only, since AddFooting does not reject repeated footing indexes;
        ''' -1 means an empty list or no match.
        ''' </summary>
        Public Function GetFootingResultIndex(ByRef FTindex As Integer) As Integer
            If FootPileRes.Count = 0 Then Return -1

            For i = 0 To FootPileRes.Count - 1
                If FootPileRes.Item(i).FootingIndex = FTindex Then
                    Return i
                End If
            Next

            Return -1
        End Function
    End Class

    Public Class FootingPileResults
        Public FootingIndex As Integer
        Public PileRes() As MOD_HelicalPileResults.HelicalPileResults


    End Class

End Module
