''' <summary>
''' Rows of an edit grid (see ObjectFieldGrid) beside the plain fields of the edited object: the
''' value at one stage of each per-stage array field ("Prestress(2)"), and single values that a form
''' is handed by reference. ObjectFieldGrid.WriteBack skips these rows, so both can share a grid.
''' </summary>
Friend Module FormFieldRows

    Private Function IsSimple(ByVal T As Type) As Boolean
        Return T Is GetType(Double) OrElse T Is GetType(Integer) OrElse T Is GetType(String) OrElse T Is GetType(Boolean)
    End Function

    Private Function StageArrays(ByVal O As Object) As List(Of Reflection.FieldInfo)
        Return O.GetType.GetFields(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance).Where(
            Function(f) f.FieldType.IsArray AndAlso f.FieldType.GetArrayRank = 1 AndAlso IsSimple(f.FieldType.GetElementType)).ToList
    End Function

    ''' <summary>Fills the grid with the object's fields and, for Stage >= 0, the stage's element of each per-stage array.</summary>
    Public Sub ShowObject(ByVal DGV As DataGridView, ByVal O As Object, Optional ByVal Stage As Integer = -1)
        ObjectFieldGrid.Fill(DGV, O)
        If O Is Nothing OrElse Stage < 0 Then Exit Sub
        For Each f In StageArrays(O)
            Dim A As Array = CType(f.GetValue(O), Array)
            If A IsNot Nothing AndAlso Stage <= A.GetUpperBound(0) Then AddRow(DGV, f.Name & "(" & Stage & ")", A.GetValue(Stage))
        Next
    End Sub

    ''' <summary>
    ''' Writes the grid back into the object (its fields and the stage's array elements) and returns it:
    ''' for a structure, the edited copy (see ObjectFieldGrid.WriteBack), which the caller stores.
    ''' </summary>
    Public Function WriteObject(ByVal DGV As DataGridView, ByVal O As Object, Optional ByVal Stage As Integer = -1) As Object
        O = ObjectFieldGrid.WriteBack(DGV, O)
        If O Is Nothing OrElse Stage < 0 Then Return O
        For Each f In StageArrays(O)
            Dim A As Array = CType(f.GetValue(O), Array)
            Dim S As String = RowText(DGV, f.Name & "(" & Stage & ")")
            If A Is Nothing OrElse S Is Nothing Then Continue For
            Try
                A.SetValue(Convert.ChangeType(S, f.FieldType.GetElementType), Stage)
            Catch ex As Exception
                ' a value that does not convert keeps the old one
            End Try
        Next
        Return O
    End Function

    ''' <summary>Adds a row (name, value).</summary>
    Public Sub AddRow(ByVal DGV As DataGridView, ByVal Name As String, ByVal Value As Object)
        If DGV.Columns.Count < 2 Then
            DGV.Columns.Clear()
            DGV.Columns.Add("Field", "Field")
            DGV.Columns.Add("Value", "Value")
            DGV.Columns(0).ReadOnly = True
            DGV.AllowUserToAddRows = False
        End If
        DGV.Rows.Add(Name, Convert.ToString(Value))
    End Sub

    ''' <summary>The text of the row Name, or Nothing when the grid has no such row.</summary>
    Public Function RowText(ByVal DGV As DataGridView, ByVal Name As String) As String
        For Each R As DataGridViewRow In DGV.Rows
            If CStr(R.Cells(0).Value) = Name Then Return Convert.ToString(R.Cells(1).Value)
        Next
        Return Nothing
    End Function

    ''' <summary>The row Name read as a number; Old when the row is missing or is no number.</summary>
    Public Function RowDouble(ByVal DGV As DataGridView, ByVal Name As String, ByVal Old As Double) As Double
        Dim S As String = RowText(DGV, Name)
        Dim D As Double
        If S IsNot Nothing AndAlso Double.TryParse(S, D) Then Return D
        Return Old
    End Function

    ''' <summary>The row Name read as True/False; Old when the row is missing or is neither.</summary>
    Public Function RowBoolean(ByVal DGV As DataGridView, ByVal Name As String, ByVal Old As Boolean) As Boolean
        Dim S As String = RowText(DGV, Name)
        Dim B As Boolean
        If S IsNot Nothing AndAlso Boolean.TryParse(S, B) Then Return B
        Return Old
    End Function

    ''' <summary>Keeps only the rows whose name starts with one of the prefixes.</summary>
    Public Sub KeepRows(ByVal DGV As DataGridView, ByVal ParamArray Prefixes() As String)
        For i As Integer = DGV.Rows.Count - 1 To 0 Step -1
            Dim N As String = CStr(DGV.Rows(i).Cells(0).Value)
            If Not Prefixes.Any(Function(p) N.StartsWith(p, StringComparison.OrdinalIgnoreCase)) Then DGV.Rows.RemoveAt(i)
        Next
    End Sub

    ''' <summary>Copies every public simple field (and simple array, copied) of A into B, for objects of one type.</summary>
    Public Sub CopyFields(ByVal A As Object, ByVal B As Object)
        If A Is Nothing OrElse B Is Nothing Then Exit Sub
        For Each f In A.GetType.GetFields(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance)
            If f.IsInitOnly Then Continue For
            If IsSimple(f.FieldType) Then
                f.SetValue(B, f.GetValue(A))
            ElseIf f.FieldType.IsArray AndAlso IsSimple(f.FieldType.GetElementType) AndAlso f.GetValue(A) IsNot Nothing Then
                f.SetValue(B, CType(f.GetValue(A), Array).Clone)
            End If
        Next
    End Sub

    ''' <summary>Item i of a list or array, or Nothing when there is none.</summary>
    Public Function ItemAt(ByVal L As Object, ByVal i As Integer) As Object
        Dim IL As IList = TryCast(L, IList)
        If IL Is Nothing OrElse i < 0 OrElse i >= IL.Count Then Return Nothing
        Return IL(i)
    End Function

    ''' <summary>Puts O back as item i (needed where the items are structures, which the grid edits as a copy).</summary>
    Public Sub SetItemAt(ByVal L As Object, ByVal i As Integer, ByVal O As Object)
        Dim IL As IList = TryCast(L, IList)
        If IL Is Nothing OrElse O Is Nothing OrElse i < 0 OrElse i >= IL.Count Then Exit Sub
        IL(i) = O
    End Sub

End Module

''' <summary>
''' The list editors' shared behaviour (FRM_SPT, FRM_HydraulicWaler, FRM_StrutLengthPoints,
''' FRM_TimberSection): item nSelected of the list is picked in CBX and shown in DGV; edits are kept
''' when another item is picked; New adds an item and Delete removes the one shown; Restore gives the
''' list back the items it held.
''' </summary>
Friend Class ListEditing
    Public O As Object
    Public nSelected As Integer
    Private ReadOnly MyList As IList
    Private ReadOnly CBX As ComboBox
    Private ReadOnly DGV As DataGridView
    Private ReadOnly Original As List(Of Object)

    Public Sub New(ByVal L As IList, ByVal C As ComboBox, ByVal G As DataGridView, ByVal Names As IEnumerable(Of String), ByVal Index As Integer)
        MyList = L : CBX = C : DGV = G
        For Each N In Names : CBX.Items.Add(N) : Next
        nSelected = Math.Max(0, Math.Min(Index, CBX.Items.Count - 1))
        O = FormFieldRows.ItemAt(MyList, nSelected)
        If O IsNot Nothing Then CBX.SelectedIndex = nSelected
        Original = New List(Of Object)(MyList.Cast(Of Object))
        FormFieldRows.ShowObject(DGV, O)
    End Sub

    ''' <summary>Writes the grid back into the item shown (OK).</summary>
    Public Sub Commit()
        If O Is Nothing Then Exit Sub
        O = FormFieldRows.WriteObject(DGV, O)
        FormFieldRows.SetItemAt(MyList, nSelected, O)
    End Sub

    ''' <summary>Gives the list back the items it held when the form opened (Cancel).</summary>
    Public Sub Restore()
        MyList.Clear()
        For Each X In Original : MyList.Add(X) : Next
    End Sub

    ''' <summary>Shows the item picked in the combo box, keeping the edits of the one shown.</summary>
    Public Sub Pick()
        If CBX.SelectedIndex = nSelected Then Exit Sub
        Commit()
        nSelected = CBX.SelectedIndex
        O = FormFieldRows.ItemAt(MyList, nSelected)
        FormFieldRows.ShowObject(DGV, O)
    End Sub

    ''' <summary>Adds an item at the end of the list and shows it.</summary>
    Public Sub AddNew(ByVal Item As Object, ByVal Name As String)
        Commit()
        MyList.Add(Item)
        CBX.Items.Add(Name)
        O = Nothing
        nSelected = -1
        CBX.SelectedIndex = MyList.Count - 1
    End Sub

    ''' <summary>Removes the item shown; the last item left is shown next.</summary>
    Public Sub Delete()
        If O Is Nothing Then Exit Sub
        Dim i As Integer = nSelected
        O = Nothing
        nSelected = -1
        MyList.RemoveAt(i)
        CBX.Items.RemoveAt(i)
        CBX.SelectedIndex = CBX.Items.Count - 1
        If O Is Nothing Then FormFieldRows.ShowObject(DGV, Nothing)
    End Sub
End Class
