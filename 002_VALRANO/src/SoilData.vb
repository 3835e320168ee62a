''' <summary>
''' The soils of the project in a grid: one row per soil, one column per value (name, type, unit
''' weights, strength, stiffness ...). Opened on soil Index of design section DSindex.
''' </summary>
Public Class SoilData
    Friend DSindex As Integer
    Private Shared ReadOnly Cols() As String = {"Name", "SoilType", "Gt", "Gd", "FR", "C", "Su", "IsUndrained", "E", "v"}
    Public GetVals As Boolean

    Public Sub New(ByVal DSindex As Integer, ByVal Index As Integer, ByVal FocusOnSoil As Boolean)
        InitializeComponent()
        Me.DSindex = DSindex
        DGV.Columns.Clear()
        For Each c In Cols
            DGV.Columns.Add(c, c)
        Next
        DGV.AllowUserToAddRows = False
        Dim S() As Soil = MOD_3D_Project.Project3D.Soils
        If S IsNot Nothing Then
            For i = 0 To S.GetUpperBound(0)
                If S(i) Is Nothing Then Continue For
                Dim vals As New List(Of Object)
                For Each c In Cols
                    vals.Add(Convert.ToString(GetType(Soil).GetField(c).GetValue(S(i))))
                Next
                DGV.Rows.Add(vals.ToArray)
            Next
            If FocusOnSoil AndAlso Index >= 0 AndAlso Index < DGV.Rows.Count Then DGV.CurrentCell = DGV.Rows(Index).Cells(0)
        End If
    End Sub

    Private Sub BTN_OK_Click(sender As Object, e As EventArgs) Handles BTN_OK.Click
        Dim S() As Soil = MOD_3D_Project.Project3D.Soils
        If S IsNot Nothing Then
            Dim r As Integer = 0
            For i = 0 To S.GetUpperBound(0)
                If S(i) Is Nothing Then Continue For
                If r >= DGV.Rows.Count Then Exit For
                For k = 0 To Cols.Length - 1
                    Dim fi = GetType(Soil).GetField(Cols(k))
                    Try
                        fi.SetValue(S(i), Convert.ChangeType(If(DGV.Rows(r).Cells(k).Value, ""), fi.FieldType))
                    Catch ex As Exception
                    End Try
                Next
                ' the Ka, Kp that the warnings check follow the friction angle entered
                ResetSoilsToRankine(S(i))
                r += 1
            Next
        End If
        GetVals = True
        Me.Close()
    End Sub
    Private Sub BTN_Cancel_Click(sender As Object, e As EventArgs) Handles BTN_Cancel.Click
        Me.Close()
    End Sub
End Class
