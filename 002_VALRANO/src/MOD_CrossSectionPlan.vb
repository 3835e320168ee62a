Module MOD_CrossSectionPlan

    ''' <summary>
    ''' A geological section along a plan path (Path): the project borings within SearchWidth of
    ''' the path, at their chainage along it (Regen), borings made up at any chainage from them
    ''' (GenerateBoringAtX), and the fence diagram panels between neighbouring borings.
    ''' </summary>
    Public Class CrossSectionPlan
        Public Tag As String = ""
        Public Name As String = "Section"
        Public Path As New MOD_ProjectAreas.PointPerimeter
        ''' <summary>Largest distance in plan of a boring from the path that still counts.</summary>
        Public SearchWidth As Double = 50
        Public FenceDiagrambottomlength As Double = 48
        Public FenceDiagramtoplength As Double = 52
        Public generate_fenced_diagramm As Boolean
        Public show_fencediagram As Boolean

        ''' <summary>Borings of the section (copies), with their chainage along the path, in chainage order.</summary>
        Public SectionBorings As New List(Of Boring)
        Public SectionChainage As New List(Of Double)
        ''' <summary>Fence diagram panels: chainage from and to, between neighbouring section borings.</summary>
        Public FenceItems As New List(Of ModMain.Dpoint)

        Public Sub New()
            Path.Name = "Section"
        End Sub

        Public Sub New(ByVal MyTag As String)
            Me.New()
            Tag = MyTag
        End Sub

        Public Shared Function GetFromTag(ByVal MyTag As String, ByRef L As List(Of CrossSectionPlan)) As CrossSectionPlan
            If L Is Nothing OrElse MyTag Is Nothing Then Return Nothing
            For Each C In L
                If C.Tag = MyTag Then Return C
            Next
            Return Nothing
        End Function

        ''' <summary>Chainage along the path of the nearest point of the path to (X, Y), and the plan distance to it.</summary>
        Public Function ChainageOf(ByVal X As Double, ByVal Y As Double, ByRef Offset As Double) As Double
            Offset = Double.MaxValue
            Dim Best As Double = 0, Run As Double = 0
            For i As Integer = 0 To Path.PT.Count - 2
                Dim A = Path.PT(i), B = Path.PT(i + 1)
                Dim dx As Double = B.x - A.x, dy As Double = B.y - A.y
                Dim L2 As Double = dx * dx + dy * dy
                Dim t As Double = If(L2 > 0, ((X - A.x) * dx + (Y - A.y) * dy) / L2, 0)
                t = Math.Max(0, Math.Min(1, t))
                Dim d As Double = Math.Sqrt((A.x + t * dx - X) ^ 2 + (A.y + t * dy - Y) ^ 2)
                If d < Offset Then
                    Offset = d : Best = Run + t * Math.Sqrt(L2)
                End If
                Run += Math.Sqrt(L2)
            Next
            Return Best
        End Function

        ''' <summary>Collects the project borings within SearchWidth of the path, in chainage order.</summary>
        Public Sub Regen()
            SectionBorings.Clear()
            SectionChainage.Clear()
            Dim P3 As MOD_3D_Project.Project3D_Deep = MOD_3D_Project.Project3D
            If P3 Is Nothing OrElse P3.Borings Is Nothing OrElse Path.PT.Count < 2 Then Exit Sub
            Dim Found As New List(Of KeyValuePair(Of Double, Boring))
            For Each B As Boring In P3.Borings
                If B Is Nothing OrElse B.Nlayers < 1 Then Continue For
                Dim Off As Double
                Dim Ch As Double = ChainageOf(B.X, B.Y, Off)
                If Off <= SearchWidth Then Found.Add(New KeyValuePair(Of Double, Boring)(Ch, B))
            Next
            For Each KV In Found.OrderBy(Function(k) k.Key)
                Dim C As New Boring(True)
                KV.Value.CopyTo(C, False, False)
                SectionBorings.Add(C)
                SectionChainage.Add(KV.Key)
            Next
        End Sub

        ''' <summary>
        ''' A boring at chainage X: between two section borings with the same layers the layer
        ''' elevations are interpolated linearly, otherwise the nearer boring is copied. Nothing
        ''' when the section holds no boring.
        ''' </summary>
        Public Function GenerateBoringAtX(ByVal X As Double) As Boring
            If SectionBorings.Count = 0 Then Regen()
            If SectionBorings.Count = 0 Then Return Nothing
            Dim R As New Boring(True)
            Dim n As Integer = SectionBorings.Count
            If n = 1 OrElse X <= SectionChainage(0) Then
                SectionBorings(0).CopyTo(R, False, False) : Return R
            End If
            If X >= SectionChainage(n - 1) Then
                SectionBorings(n - 1).CopyTo(R, False, False) : Return R
            End If
            Dim i As Integer = 0
            While i < n - 2 AndAlso SectionChainage(i + 1) < X
                i += 1
            End While
            Dim A As Boring = SectionBorings(i), B As Boring = SectionBorings(i + 1)
            Dim dC As Double = SectionChainage(i + 1) - SectionChainage(i)
            Dim t As Double = If(dC > 0, (X - SectionChainage(i)) / dC, 0)
            Dim Nearer As Boring = If(t <= 0.5, A, B)
            Nearer.CopyTo(R, False, False)
            If A.MyLayers.Count = B.MyLayers.Count Then
                For k As Integer = 0 To R.MyLayers.Count - 1
                    R.MyLayers(k).EL = A.MyLayers(k).EL + t * (B.MyLayers(k).EL - A.MyLayers(k).EL)
                Next
            End If
            Return R
        End Function

        ''' <summary>The fence diagram panels between neighbouring borings of the section (after Regen).</summary>
        Public Sub GenerateFenceDiagramItems(ByRef P3 As MOD_3D_Project.Project3D_Deep)
            Regen()
            FenceItems.Clear()
            For i As Integer = 0 To SectionChainage.Count - 2
                FenceItems.Add(New ModMain.Dpoint With {.X = SectionChainage(i), .Y = SectionChainage(i + 1)})
            Next
            generate_fenced_diagramm = False
        End Sub

        ''' <summary>Draws the path in plan with MyPen and keeps its screen outline for detection.</summary>
        Public Sub DrawPlan(ByRef MyPen As Pen, ByRef g As Graphics, ByRef MyG As MODgraphs.GraphSetting, ByVal Xo As Integer, ByVal Yo As Integer)
            If Path.PT.Count < 2 Then Exit Sub
            Dim P(Path.PT.Count - 1) As PointF
            For i As Integer = 0 To Path.PT.Count - 1
                P(i) = New PointF(CSng(Xo + (Path.PT(i).x - MyG.Xmin) * MyG.ScaleX), CSng(Yo + (MyG.Ymax - Path.PT(i).y) * MyG.ScaleY))
            Next
            g.DrawLines(MyPen, P)
            Path.DetectPath.GRP = New Drawing2D.GraphicsPath
            Path.DetectPath.GRP.AddLines(P)
            Using F As New Font("Arial", 8)
                g.DrawString(Name, F, Brushes.DarkOrange, P(0))
            End Using
        End Sub
    End Class

End Module
