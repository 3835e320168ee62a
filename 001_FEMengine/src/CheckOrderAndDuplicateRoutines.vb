''' <summary>
''' Linear membership checks that scan a list from the start and return True at the first match, by
''' a restraint's NodeId or by integer value; an empty list gives False.
''' </summary>
Module CheckOrderAndDuplicateRoutines
    Function AlreadyInListHead(ByRef Vlist As List(Of HeadRestrain), ByRef int As Integer)
        For i = 0 To Vlist.Count - 1
            If Vlist(i).NodeId = int Then
                Return (True)
            End If
        Next
        Return False
    End Function
    Function AlreadyInList(ByRef Vlist As List(Of Integer), ByRef int As Integer)
        For i = 0 To Vlist.Count - 1
            If Vlist(i) = int Then
                Return (True)
            End If
        Next
        Return False
    End Function
End Module
