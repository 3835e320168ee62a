' Borings: a position in plan and its soil layers (layer i starts at elevation EL and runs down to the next layer).
Module MOD_BoringClass

    ''' <summary>One layer of a boring: top elevation EL, soil index LayerIndx, OCR and Ko.</summary>
    Public Class SoilLayer
        Public Property EL As Double
        Public Property LayerIndx As Integer
        Public OCR As Double = 1
        Public Ko As Double = 0.5

        ''' <summary>Copies this layer into L (a new layer when L is Nothing).</summary>
        Public Sub Copy(ByRef L As SoilLayer)
            If L Is Nothing Then L = New SoilLayer
            L.EL = EL
            L.LayerIndx = LayerIndx
            L.OCR = OCR
            L.Ko = Ko
        End Sub
    End Class

    ''' <summary>
    ''' A boring. MyLayers(0) is an unused entry; layers are 1..Nlayers, from the top down, and
    ''' layer i runs from MyLayers(i).EL down to the top of layer i + 1 (the last one without end).
    ''' </summary>
    Public Class Boring
        Public Name As String = "Boring"
        Public X As Double
        Public Y As Double
        Public Z As Double
        Public Latitude As Double
        Public Longitude As Double
        Public DataBaseID As Integer
        Public MyLayers As New List(Of SoilLayer)
        Public DetectPathPlan As New MOD_NewDrawingFunctions.DetectionPath

        ''' <summary>
        ''' IsEmpty True leaves MyLayers empty; False gives the unused layer 0 and one layer of
        ''' soil 1 from elevation 0.
        ''' </summary>
        Public Sub New(Optional ByVal IsEmpty As Boolean = False)
            If Not IsEmpty Then
                MyLayers.Add(New SoilLayer)
                MyLayers.Add(New SoilLayer With {.EL = 0, .LayerIndx = 1})
            End If
        End Sub

        ''' <summary>Draws every boring of the list (index 0 is the template and is skipped) as a marked circle with its name.</summary>
        Public Shared Sub DrawPlanBorings(ByRef B As List(Of Boring), ByRef g As Graphics, ByRef MyG As GraphSetting, ByVal MyXo As Integer, ByVal MyYo As Integer,
                                          ByVal ShowNames As Boolean, ByVal TransparentLevel As Integer, ByRef MyI As ProjectInformation)
            If B Is Nothing OrElse g Is Nothing Then Exit Sub
            Dim alpha As Integer = Math.Max(0, Math.Min(255, If(TransparentLevel > 0, TransparentLevel, 255)))
            Using br As New SolidBrush(Color.FromArgb(alpha, Color.SaddleBrown)), pn As New Pen(Color.FromArgb(alpha, Color.Black))
                For i As Integer = 1 To B.Count - 1
                    Dim xp As Integer = CInt(MyXo + (B(i).X - MyG.Xmin) * MyG.ScaleX)
                    Dim yp As Integer = CInt(MyYo + (MyG.Ymax - B(i).Y) * MyG.ScaleY)
                    Const R As Integer = 6
                    g.FillEllipse(br, xp - R, yp - R, 2 * R, 2 * R)
                    g.DrawEllipse(pn, xp - R, yp - R, 2 * R, 2 * R)
                    g.DrawLine(pn, xp - R, yp, xp + R, yp)
                    g.DrawLine(pn, xp, yp - R, xp, yp + R)
                    If B(i).DetectPathPlan Is Nothing Then B(i).DetectPathPlan = New MOD_NewDrawingFunctions.DetectionPath
                    B(i).DetectPathPlan.GRP.Reset()
                    B(i).DetectPathPlan.GRP.AddEllipse(xp - R, yp - R, 2 * R, 2 * R)
                    If ShowNames OrElse MyG.ScaleX > 1.5 Then
                        Using f As New Font("Arial", 8)
                            g.DrawString(B(i).Name, f, Brushes.Black, xp + R + 2, yp - R)
                        End Using
                    End If
                Next
            End Using
        End Sub

        ''' <summary>Number of layers (MyLayers(0) is not a layer).</summary>
        Public Function Nlayers() As Integer
            Return Math.Max(MyLayers.Count - 1, 0)
        End Function

        ''' <summary>
        ''' Copies the boring into B (a new boring when B is Nothing): name, position and every
        ''' layer. CopyDataBaseID and CopyLatLong False keep B's own database id and latitude/longitude.
        ''' </summary>
        Public Sub CopyTo(ByRef B As Boring, Optional ByVal CopyDataBaseID As Boolean = True, Optional ByVal CopyLatLong As Boolean = True)
            If B Is Nothing Then B = New Boring(True)
            If B Is Me Then Exit Sub
            B.Name = Name
            B.X = X
            B.Y = Y
            B.Z = Z
            If CopyDataBaseID Then B.DataBaseID = DataBaseID
            If CopyLatLong Then
                B.Latitude = Latitude
                B.Longitude = Longitude
            End If
            B.MyLayers = New List(Of SoilLayer)
            For Each L In MyLayers
                Dim L2 As SoilLayer = Nothing
                L.Copy(L2)
                B.MyLayers.Add(L2)
            Next
        End Sub

        ''' <summary>OCR of layer iLayer (clamped to the layers there are).</summary>
        Public Function OCR(ByVal iLayer As Integer) As Double
            If MyLayers.Count = 0 Then Return 1.0
            iLayer = Math.Max(0, Math.Min(iLayer, MyLayers.Count - 1))
            Return MyLayers(iLayer).OCR
        End Function

        ''' <summary>
        ''' The layer holding elevation EL: the lowest layer (1..Nlayers) whose top is at or above
        ''' EL; 0 when EL lies above the top of layer 1.
        ''' </summary>
        Public Function LayerIndexAtEL(ByVal EL As Double) As Integer
            Dim k As Integer = 0
            For i As Integer = 1 To MyLayers.Count - 1
                If MyLayers(i).EL >= EL Then k = i Else Exit For
            Next
            Return k
        End Function

        ''' <summary>True when EL is the top of a layer below layer 1 (within 0.001).</summary>
        Public Function Is_At_LayerChange(ByVal EL As Double) As Boolean
            For i As Integer = 2 To MyLayers.Count - 1
                If Math.Abs(MyLayers(i).EL - EL) < 0.001 Then Return True
            Next
            Return False
        End Function

        ''' <summary>
        ''' Splits layer iLayer at elevation EL: a layer of the same soil, OCR and Ko starting at
        ''' EL goes in right after it. iLayer 0 (EL above layer 1) puts a layer of the soil of layer
        ''' 1 on top from EL. Nothing happens when EL is not inside the layer.
        ''' </summary>
        Public Sub BoringInsertLayer(ByVal iLayer As Integer, ByVal EL As Double)
            If iLayer = 0 AndAlso MyLayers.Count > 1 AndAlso EL > MyLayers(1).EL Then
                Dim L0 As SoilLayer = Nothing
                MyLayers(1).Copy(L0)
                L0.EL = EL
                MyLayers.Insert(1, L0)
                Exit Sub
            End If
            If iLayer < 1 OrElse iLayer > MyLayers.Count - 1 Then Exit Sub
            If EL >= MyLayers(iLayer).EL Then Exit Sub
            If iLayer < MyLayers.Count - 1 AndAlso EL <= MyLayers(iLayer + 1).EL Then Exit Sub
            Dim L As SoilLayer = Nothing
            MyLayers(iLayer).Copy(L)
            L.EL = EL
            MyLayers.Insert(iLayer + 1, L)
        End Sub

        ''' <summary>Adds to SoilIndexes the soil index of every layer not already in it.</summary>
        Public Sub AddSoilTypesToSoilList(ByRef SoilIndexes As List(Of Integer))
            If SoilIndexes Is Nothing Then SoilIndexes = New List(Of Integer)
            For i As Integer = 1 To MyLayers.Count - 1
                If Not SoilIndexes.Contains(MyLayers(i).LayerIndx) Then SoilIndexes.Add(MyLayers(i).LayerIndx)
            Next
        End Sub

        ''' <summary>
        ''' A copy of the boring in which every layer has a soil of its own: SoilsOut becomes a
        ''' copy of SoilsIn followed by one copy of each layer's soil, and the layers of the
        ''' returned boring point at those copies.
        ''' </summary>
        Public Function SetBoringWithIndependentLayers(ByRef SoilsIn() As Soil, ByRef SoilsOut() As Soil) As Boring
            Dim B As Boring = Nothing
            Me.CopyTo(B)
            Dim n As Integer = SoilsIn.GetUpperBound(0)
            ReDim SoilsOut(n + B.Nlayers())
            For i As Integer = 0 To n
                If SoilsIn(i) IsNot Nothing Then SoilsIn(i).CopyTo(SoilsOut(i))
            Next
            For i As Integer = 1 To B.Nlayers()
                Dim k As Integer = n + i
                SoilsIn(B.MyLayers(i).LayerIndx).CopyTo(SoilsOut(k))
                SoilsOut(k).Name = SoilsIn(B.MyLayers(i).LayerIndx).Name & " (" & Name & " layer " & i & ")"
                B.MyLayers(i).LayerIndx = k
            Next
            Return B
        End Function
    End Class

End Module
