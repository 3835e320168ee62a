Partial Public Class FRM_3DPerimeterWiz

    ''' <summary>
    ''' Fills grid D from the table SVal(column, row). With UseHeaders, row 0 holds the column headers
    ''' and column 0 the row headers, and the cells start at SVal(1, 1); otherwise every entry is a
    ''' cell. With MakeReadOnly the cells cannot be edited.
    ''' </summary>
    Private Sub GenerateGridFromString(ByRef D As DataGridView, ByRef SVal(,) As String, ByVal UseHeaders As Boolean, ByVal MakeReadOnly As Boolean)
        Dim c0 As Integer = If(UseHeaders, 1, 0)
        Dim nC As Integer = SVal.GetUpperBound(0) - c0 + 1
        Dim nR As Integer = SVal.GetUpperBound(1) - c0 + 1
        D.Rows.Clear()
        D.Columns.Clear()
        For c As Integer = 0 To nC - 1
            Dim k As Integer = D.Columns.Add("C" & c, If(UseHeaders, SVal(c + c0, 0), ""))
            D.Columns(k).SortMode = DataGridViewColumnSortMode.NotSortable
        Next
        D.ColumnHeadersVisible = UseHeaders
        D.RowHeadersVisible = UseHeaders
        For r As Integer = 0 To nR - 1
            Dim Cells(nC - 1) As Object
            For c As Integer = 0 To nC - 1
                Cells(c) = SVal(c + c0, r + c0)
            Next
            Dim k As Integer = D.Rows.Add(Cells)
            If UseHeaders Then D.Rows(k).HeaderCell.Value = SVal(0, r + c0)
        Next
        D.ReadOnly = MakeReadOnly
    End Sub

End Class
