''' <summary>
''' Edits the values of a 3D wale segment (its public number, text and yes/no fields) in a grid.
''' Opens itself; RegenAllHYD is True when the changes were kept, so hydraulic wales are
''' regenerated.
''' </summary>
Public Class FRM_3DWaleSegment
    Friend WS As MOD_Wales3D.WaleSegment
    Public RegenAllHYD As Boolean
    Public GetVals As Boolean

    Friend Sub New(ByVal iWale As Integer)
        InitializeComponent()
        If iWale < 0 OrElse iWale >= MOD_3D_Project.Project3D.WaleSegments.Count Then Exit Sub
        WS = MOD_3D_Project.Project3D.WaleSegments(iWale)
        ObjectFieldGrid.Fill(DGV, WS)
        Me.ShowDialog()
    End Sub
    Friend Sub New(ByRef W As MOD_Wales3D.WaleSegment, ByRef WP As Object, ByVal IsNew As Boolean, ByRef BracingLines As Object)
        InitializeComponent()
        WS = W
        If IsNew Then Me.Text &= " (new)"
        ObjectFieldGrid.Fill(DGV, WS)
        Me.ShowDialog()
    End Sub

    Private Sub BTN_OK_Click(sender As Object, e As EventArgs) Handles BTN_OK.Click
        If WS IsNot Nothing Then ObjectFieldGrid.WriteBack(DGV, WS)
        GetVals = True
        RegenAllHYD = True
        Me.Close()
    End Sub
    Private Sub BTN_Cancel_Click(sender As Object, e As EventArgs) Handles BTN_Cancel.Click
        Me.Close()
    End Sub
End Class

''' <summary>Shows the public Double, Integer, String and Boolean fields of an object as rows (field, value) of a grid and writes edited values back.</summary>
Friend Class ObjectFieldGrid
    Private Shared Function EditableFields(ByVal T As Type) As List(Of Reflection.FieldInfo)
        Return T.GetFields(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance).Where(Function(f) Not f.IsInitOnly AndAlso (f.FieldType Is GetType(Double) OrElse f.FieldType Is GetType(Integer) OrElse f.FieldType Is GetType(String) OrElse f.FieldType Is GetType(Boolean))).ToList
    End Function
    Public Shared Sub Fill(ByVal DGV As DataGridView, ByVal O As Object)
        DGV.Columns.Clear()
        DGV.Rows.Clear()
        DGV.Columns.Add("Field", "Field")
        DGV.Columns.Add("Value", "Value")
        DGV.Columns(0).ReadOnly = True
        DGV.AllowUserToAddRows = False
        If O Is Nothing Then Exit Sub
        For Each f In EditableFields(O.GetType)
            DGV.Rows.Add(f.Name, Convert.ToString(f.GetValue(O)))
        Next
    End Sub
    ''' <summary>
    ''' Writes the grid back into O and returns it. Visual Basic copies a boxed structure wherever it is
    ''' handed on as Object, so for a structure the edits land in the copy returned (held as ValueType,
    ''' which is not copied again); the caller stores it.
    ''' </summary>
    Public Shared Function WriteBack(ByVal DGV As DataGridView, ByVal O As Object) As Object
        If O Is Nothing Then Return Nothing
        Dim Box As ValueType = TryCast(O, ValueType)
        Dim F As List(Of Reflection.FieldInfo) = EditableFields(O.GetType)
        For Each R As DataGridViewRow In DGV.Rows
            Dim fi = F.FirstOrDefault(Function(q) q.Name = CStr(R.Cells(0).Value))
            If fi Is Nothing Then Continue For
            Try
                Dim V As Object = Convert.ChangeType(If(R.Cells(1).Value, ""), fi.FieldType)
                If Box IsNot Nothing Then fi.SetValue(Box, V) Else fi.SetValue(O, V)
            Catch ex As Exception
                ' a value that does not convert keeps the old one
            End Try
        Next
        If Box IsNot Nothing Then Return Box
        Return O
    End Function
End Class
