''' <summary>
''' insertionSort appends column and value to the ends of their two lists and does no ordering.
''' </summary>
Module sortalgorithms
    Public Sub insertionSort(ByRef columnlist, ByRef valuelist, ByRef column, ByRef value)
        columnlist.Add(column)
        valuelist.add(value)
    End Sub
End Module
