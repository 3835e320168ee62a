''' <summary>
''' The project's link model (DeepExLink): internalProject holds the wall perimeters, segments and
''' items that the 3D model and the exports share. The wrapper fills it from the project, keeps
''' the wall section templates registered, reads and writes it beside the project, and gives the
''' item reference points of a segment.
''' </summary>
Friend Class DxLinkWrapperClass
    Public internalProject As New DeepExLink.DeepExProject
    Public wallPerimetersUpdated As Boolean
    Public wallTemplatesUpdated As Boolean
    ''' <summary>File of the link model; empty: DeepExLink.xml in the program's documents folder.</summary>
    Public SaveFilePath As String = ""

    Private Function LinkFile() As String
        If Not String.IsNullOrEmpty(SaveFilePath) Then Return SaveFilePath
        Return IO.Path.Combine(GetDeepEXDocumentsFolder(), "DeepExLink.xml")
    End Function

    ''' <summary>Puts every wall perimeter of the project, with its segments, into the current model.</summary>
    Public Sub UpdateFromProject(ByRef P3 As MOD_3D_Project.Project3D_Deep)
        If P3 Is Nothing Then Exit Sub
        Dim M As DeepExLink.DeepExModel = internalProject.CurrentModel()
        For Each WP As MOD_WallPerimeters.WallPerimeter In P3.WallPerimeters
            Dim D As DeepExLink.WallPerimeterDx = M.GetWallPerimeter(WP.Tag)
            If D Is Nothing Then
                D = New DeepExLink.WallPerimeterDx With {.Tag = WP.Tag, .Name = WP.Name}
                M.AddWallPerimeter(D)
            End If
            Dim Segs As List(Of DeepExLink.WallSegmentDx) = ConvertersToDxLink.WallsegmentsAsListFromPerimeterToDx(WP, P3)
            D.RemoveSegmentsByList(DeepExLink.ListManager.GetListOfTags(Of DeepExLink.WallSegmentDx)(Segs), True)
            For Each S In Segs
                D.UpdateSegment(S, True)
            Next
        Next
        wallPerimetersUpdated = True
    End Sub

    ''' <summary>Registers each wall section of the project as a link template (tag, spacing).</summary>
    Public Sub updateWallTemplates(ByRef P3 As MOD_3D_Project.Project3D_Deep)
        If P3 Is Nothing OrElse P3.WallSections Is Nothing Then Exit Sub
        For Each W As Wall In P3.WallSections
            If W Is Nothing OrElse String.IsNullOrEmpty(W.Tag) Then Continue For
            Dim T As DeepExLink.WallSectionDx = Nothing
            If Not DeepExLink.WallSectionDx.Templates.TryGetValue(W.Tag, T) Then
                T = New DeepExLink.WallSectionDx With {.Tag = W.Tag}
                DeepExLink.WallSectionDx.Templates(W.Tag) = T
            End If
            T.Spacing = W.S
        Next
        wallTemplatesUpdated = True
    End Sub

    ''' <summary>Sets the reference point of each template to the centre of its steel beam (half its depth, in length units).</summary>
    Public Sub UpdateBeamSections(ByRef P3 As MOD_3D_Project.Project3D_Deep)
        If P3 Is Nothing OrElse P3.WallSections Is Nothing Then Exit Sub
        Dim cD As Double = If(P3.GeneralInfo.ConvDX > 0, P3.GeneralInfo.ConvDX, 1.0#)
        For Each W As Wall In P3.WallSections
            If W Is Nothing OrElse String.IsNullOrEmpty(W.Tag) Then Continue For
            Dim T As DeepExLink.WallSectionDx = Nothing
            If DeepExLink.WallSectionDx.Templates.TryGetValue(W.Tag, T) AndAlso W.Beam.D > 0 Then
                T.ReferencePoint = New DeepExLink.Vertex(0, 0.5 * W.Beam.D * cD, 0)
            End If
        Next
    End Sub

    ''' <summary>Reads the link model from its file; False when there is none or it cannot be read.</summary>
    Public Function UpdateFromSaveFile() As Boolean
        Try
            Dim F As String = LinkFile()
            If Not IO.File.Exists(F) Then Return False
            Dim P As DeepExLink.DeepExProject = DeepExLink.Utilities.XML.ImportFromXMLString(Of DeepExLink.DeepExProject)(IO.File.ReadAllText(F))
            If P Is Nothing OrElse P.Models Is Nothing OrElse P.Models.Count = 0 Then Return False
            internalProject = P
            wallPerimetersUpdated = True
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>Writes the link model to its file; False when that fails.</summary>
    Public Function ExportProjectToXML() As Boolean
        Try
            IO.File.WriteAllText(LinkFile(), DeepExLink.Utilities.XML.ExportToXMLstring(internalProject, False))
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reference points of the items of segment TAG (item position plus its section's reference
    ''' point), local to the segment (x along it) or in world coordinates with InWorld. Only items
    ''' of the listed types when IncludedTypes is given, and with UseEL only the items that reach
    ''' down to EL (top at Position.z, Dimension.z deep; no depth given counts as reaching).
    ''' </summary>
    Public Function GetSegmentReferencePoints(ByVal TAG As String, ByRef IncludedTypes As List(Of Integer), ByVal UseEL As Boolean, ByVal EL As Double, ByVal InWorld As Boolean) As List(Of DeepExLink.Vertex)
        Dim R As New List(Of DeepExLink.Vertex)
        Dim S As DeepExLink.WallSegmentDx = internalProject.CurrentModel().FindSegmentByTag(TAG)
        If S Is Nothing Then Return R
        For Each It As DeepExLink.WallItemDx In S.GetItemList()
            If It.isDisabled Then Continue For
            If IncludedTypes IsNot Nothing AndAlso Not IncludedTypes.Contains(It.Type) Then Continue For
            If UseEL AndAlso It.Dimension.z > 0 Then
                Dim Top As Double = If(It.useAbsoluteElevation, It.Transform.Position.z, S.Transform.Position.z + It.Transform.Position.z)
                If EL > Top OrElse EL < Top - It.Dimension.z Then Continue For
            End If
            Dim V As DeepExLink.Vertex = It.Transform.Position + It.GetWallSection().GetReferencePoint()
            R.Add(If(InWorld, S.TransformLocalCoordsToWorld(V), V))
        Next
        R.Sort(Function(a, b) a.x.CompareTo(b.x))
        Return R
    End Function

    ''' <summary>Conversions of project items to link items.</summary>
    Public Class ConvertersToDxLink

        ''' <summary>Every segment of the perimeter as a link segment.</summary>
        Public Shared Function WallsegmentsAsListFromPerimeterToDx(ByRef WP As MOD_WallPerimeters.WallPerimeter, ByRef P3 As MOD_3D_Project.Project3D_Deep) As List(Of DeepExLink.WallSegmentDx)
            Dim L As New List(Of DeepExLink.WallSegmentDx)
            If WP Is Nothing OrElse WP.SEGS Is Nothing Then Return L
            For Each S As MOD_WallPerimeters.WallSegment In WP.SEGS
                Dim D As DeepExLink.WallSegmentDx = WallSegmentToDx(S, WP, P3)
                If D IsNot Nothing Then L.Add(D)
            Next
            Return L
        End Function

        ''' <summary>
        ''' The segment's own link record (its items), tagged and named as the segment and placed
        ''' at its start node, turned to its plan angle, with its plan length. Nothing without nodes.
        ''' </summary>
        Public Shared Function WallSegmentToDx(ByRef S As MOD_WallPerimeters.WallSegment, ByRef WP As MOD_WallPerimeters.WallPerimeter, ByRef P3 As MOD_3D_Project.Project3D_Deep) As DeepExLink.WallSegmentDx
            If S Is Nothing OrElse P3 Is Nothing OrElse P3.NODES Is Nothing Then Return Nothing
            Try
                Dim D As DeepExLink.WallSegmentDx = If(S.Items, New DeepExLink.WallSegmentDx)
                D.Tag = S.Tag
                D.Name = S.Name
                Dim A As MOD_Draw2DPlan.NODE = S.GetStartVertexDX(P3.NODES, P3.NODES_VAR)
                D.Transform.Position = New DeepExLink.Vertex(A.X, A.Y, A.Z)
                D.Transform.Rotation = New DeepExLink.Vertex(0, 0, S.GetAngleFromXrad(P3.NODES, P3.NODES_VAR))
                D.Length = S.ReturnSegmentPlanLength(P3.NODES, P3.NODES_VAR)
                S.Items = D
                Return D
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

        ''' <summary>A bracing line of a segment as a link brace line (its tag and name).</summary>
        Public Shared Function BracingLineToDx(ByRef B As MOD_BracingLine3D.BracingLine3D, ByVal Z As Double) As DeepExLink.BraceLineDx
            If B Is Nothing Then Return Nothing
            Return New DeepExLink.BraceLineDx With {.Tag = B.Tag, .Name = B.Name}
        End Function
    End Class

End Class
