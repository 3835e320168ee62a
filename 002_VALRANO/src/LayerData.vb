''' <summary>
''' Dialog that edits one boring: its name, position and soil layers (top elevation and soil of
''' each layer). The constructor opens it modally; GetVals is True when the user accepted, and only
''' then are the changes written to Project3D.Borings.
''' </summary>
Public Class LayerData
    Public GetVals As Boolean = False
    Dim BoringIndex As Integer
    Dim DSindex As Integer
    Dim ToUpdateOrdering As Boolean
    Dim WorkBoring As Boring

    ''' <summary>
    ''' ToUpdateOrdering sorts the layers from the highest top elevation down on OK. ShowSection
    ''' puts the design section's name in the title.
    ''' </summary>
    Public Sub New(ByVal BoringIndex1 As Integer, ByVal DSindex1 As Integer, ByVal ToUpdateOrdering1 As Boolean, ByVal ShowSection As Boolean)
        InitializeComponent()
        BoringIndex = BoringIndex1
        DSindex = DSindex1
        ToUpdateOrdering = ToUpdateOrdering1
        If BoringIndex < 0 OrElse BoringIndex >= Project3D.Borings.Count Then Exit Sub

        WorkBoring = Nothing
        Project3D.Borings(BoringIndex).CopyTo(WorkBoring)
        Me.Text = "Boring: " & WorkBoring.Name
        If ShowSection AndAlso Project3D.DesignSections IsNot Nothing AndAlso DSindex >= 0 AndAlso DSindex <= Project3D.DesignSections.Length - 1 Then
            Me.Text &= " - " & Project3D.DesignSections(DSindex).Name
        End If
        TXT_Name.Text = WorkBoring.Name
        TXT_X.Text = CStr(WorkBoring.X)
        TXT_Y.Text = CStr(WorkBoring.Y)
        FillSoilColumn()
        FillGrid()
        Try
            Me.ShowDialog()
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.OkOnly, MyProgName & ": Error")
        End Try
    End Sub

    Private Sub FillSoilColumn()
        COL_Soil.Items.Clear()
        If Project3D.Soils Is Nothing Then Exit Sub
        ' Soil 0 is the template soil, as layer 0 of a boring is not a layer.
        For i As Integer = 1 To Project3D.Soils.Length - 1
            COL_Soil.Items.Add(SoilItemName(i))
        Next
    End Sub

    Private Function SoilItemName(ByVal i As Integer) As String
        Return i.ToString & ": " & Project3D.Soils(i).Name
    End Function

    Private Sub FillGrid()
        DGR_Layers.Rows.Clear()
        For i As Integer = 1 To WorkBoring.MyLayers.Count - 1
            Dim L = WorkBoring.MyLayers(i)
            Dim soilName As String = Nothing
            If Project3D.Soils IsNot Nothing AndAlso L.LayerIndx >= 1 AndAlso L.LayerIndx <= Project3D.Soils.Length - 1 Then soilName = SoilItemName(L.LayerIndx)
            DGR_Layers.Rows.Add(L.EL, soilName)
        Next
    End Sub

    ''' <summary>Reads the grid back into the work boring; False (with a message) on a bad number.</summary>
    Private Function ReadGrid() As Boolean
        Dim layers As New List(Of MOD_BoringClass.SoilLayer)
        layers.Add(WorkBoring.MyLayers(0))
        For Each r As DataGridViewRow In DGR_Layers.Rows
            If r.IsNewRow Then Continue For
            Dim el As Double
            If Not Double.TryParse(CStr(r.Cells(0).Value), el) Then
                MsgBox("Layer " & (r.Index + 1).ToString & ": the top elevation is not a number.", MsgBoxStyle.Exclamation, MyProgName)
                Return False
            End If
            Dim L As New MOD_BoringClass.SoilLayer With {.EL = el, .LayerIndx = 1}
            Dim s As String = CStr(r.Cells(1).Value)
            If Not String.IsNullOrEmpty(s) Then L.LayerIndx = CInt(Val(s.Split(":"c)(0)))
            ' a layer that stays keeps its other properties (OCR, Ko ...)
            If r.Index + 1 <= WorkBoring.MyLayers.Count - 1 Then
                Dim old = WorkBoring.MyLayers(r.Index + 1)
                old.EL = L.EL : old.LayerIndx = L.LayerIndx
                L = old
            End If
            layers.Add(L)
        Next
        If ToUpdateOrdering Then
            Dim sorted = layers.Skip(1).OrderByDescending(Function(x) x.EL).ToList
            layers = New List(Of MOD_BoringClass.SoilLayer) From {layers(0)}
            layers.AddRange(sorted)
        End If
        WorkBoring.MyLayers = layers
        WorkBoring.Name = TXT_Name.Text
        WorkBoring.X = Val(TXT_X.Text)
        WorkBoring.Y = Val(TXT_Y.Text)
        Return True
    End Function

    Private Sub BTN_OK_Click(sender As Object, e As EventArgs) Handles BTN_OK.Click
        If Not ReadGrid() Then Exit Sub
        WorkBoring.CopyTo(Project3D.Borings(BoringIndex))
        GetVals = True
        Me.Close()
    End Sub

    Private Sub BTN_Cancel_Click(sender As Object, e As EventArgs) Handles BTN_Cancel.Click
        GetVals = False
        Me.Close()
    End Sub

    Private Sub BTN_AddLayer_Click(sender As Object, e As EventArgs) Handles BTN_AddLayer.Click
        ' a new layer starts 1 below the lowest one, with the soil of the layer above
        Dim el As Double = 0
        Dim soil As Object = Nothing
        If DGR_Layers.Rows.Count > 0 Then
            Dim lastRow = DGR_Layers.Rows(DGR_Layers.Rows.Count - 1)
            el = Val(CStr(lastRow.Cells(0).Value)) - 1
            soil = lastRow.Cells(1).Value
        End If
        DGR_Layers.Rows.Add(el, soil)
    End Sub

    Private Sub BTN_DeleteLayer_Click(sender As Object, e As EventArgs) Handles BTN_DeleteLayer.Click
        If DGR_Layers.CurrentRow Is Nothing OrElse DGR_Layers.Rows.Count <= 1 Then Exit Sub
        DGR_Layers.Rows.RemoveAt(DGR_Layers.CurrentRow.Index)
    End Sub
End Class
