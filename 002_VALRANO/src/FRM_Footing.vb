''' <summary>
''' Edits footing Index of the project, or building BuildingIndex when IsBuilding, at stage MyN.
''' A footing's piles are listed in DGV_Piles (name, position from the footing's centre, length,
''' helical section); rows are added or removed there. Opens itself; GetVals is True on OK.
''' </summary>
Friend Class FRM_Footing

    Public GetVals As Boolean
    Private O As Object
    Private Stage As Integer = -1
    Private Mode As Integer

    Public Sub New(ByVal Mode As Integer, ByVal Index As Integer, ByVal UnitSystem As Integer, ByVal MyN As Integer, ByVal IsBuilding As Boolean, ByVal BuildingIndex As Integer, ByVal i As Integer, ByVal j As Integer, ByVal nDS As Integer)
        InitializeComponent()
        If IsBuilding Then O = FormFieldRows.ItemAt(MOD_3D_Project.Project3D.Buildings, BuildingIndex) Else O = FormFieldRows.ItemAt(MOD_3D_Project.Project3D.Footings, Index)
        Stage = MyN
        Me.Mode = Mode
        If O Is Nothing Then Exit Sub
        FormFieldRows.ShowObject(DGV, O, Stage)
        Dim F = TryCast(O, MOD_Footings.Footing)
        DGV_Piles.Visible = F IsNot Nothing
        If F IsNot Nothing Then
            For Each P In F.Piles
                DGV_Piles.Rows.Add(P.Pile.Name, P.localX, P.localY, P.Pile.Lfree + P.Pile.Lfix, P.Pile.Index)
            Next
        End If
        Me.ShowDialog()
    End Sub

    Private Sub BTN_OK_Click(sender As Object, e As EventArgs) Handles BTN_OK.Click
        O = FormFieldRows.WriteObject(DGV, O, Stage)
        Dim F = TryCast(O, MOD_Footings.Footing)
        If F IsNot Nothing Then WritePiles(F)
        ' A new footing (Mode 0) keeps the values given at its stage in the stages that follow.
        If F IsNot Nothing AndAlso Mode = 0 Then
            For i As Integer = Stage + 1 To F.P.GetUpperBound(0)
                F.P(i) = F.P(Stage) : F.Z(i) = F.Z(Stage) : F.IsActive(i) = F.IsActive(Stage)
            Next
        End If
        GetVals = True
        Me.DialogResult = DialogResult.OK
        Me.Close()
    End Sub

    ''' <summary>The footing's piles from the rows with a length: a pile kept from before keeps its other settings.</summary>
    Private Sub WritePiles(ByVal F As MOD_Footings.Footing)
        Dim L As New List(Of MOD_Footings.FootingPile)
        For Each R As DataGridViewRow In DGV_Piles.Rows
            Dim X, Y, Lp, Sec As Double
            If R.IsNewRow OrElse Not Double.TryParse(Convert.ToString(R.Cells(3).Value), Lp) OrElse Lp <= 0 Then Continue For
            Double.TryParse(Convert.ToString(R.Cells(1).Value), X)
            Double.TryParse(Convert.ToString(R.Cells(2).Value), Y)
            Double.TryParse(Convert.ToString(R.Cells(4).Value), Sec)
            Dim P As MOD_Footings.FootingPile = If(R.Index < F.Piles.Count, F.Piles(R.Index), New MOD_Footings.FootingPile)
            P.Pile.Name = If(Convert.ToString(R.Cells(0).Value) <> "", Convert.ToString(R.Cells(0).Value), "P" & (L.Count + 1))
            P.localX = X : P.localY = Y
            P.Pile.Index = CInt(Sec)
            If Math.Abs(P.Pile.Lfree + P.Pile.Lfix - Lp) > 0.000001 Then
                P.Pile.Lfree = 0 : P.Pile.Lfix = Lp
                P.Pile.Li.Clear()
                P.Pile.Li.Add(New MOD_Lsection.Lsection(Lp, P.Pile.Index))
            End If
            P.ResetDetailedSection(MOD_3D_Project.Project3D)
            L.Add(P)
        Next
        F.Piles = L
    End Sub

    Private Sub BTN_Cancel_Click(sender As Object, e As EventArgs) Handles BTN_Cancel.Click
        Me.DialogResult = DialogResult.Cancel
        Me.Close()
    End Sub

End Class
