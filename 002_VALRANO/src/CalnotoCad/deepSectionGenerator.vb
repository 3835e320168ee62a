' Holds the inputs of a cross section (three groups of ground polylines, water lines, one or two
' walls, supports and side and bottom limits) and turns them into drawable geometry.
' generateFromProperties calls generateEnvelope once per ground group to get an upper profile. It
' then recolours the inputs into generatorSurfaces, adds two vertical limit lines, and builds a
' closed outer boundary running left to right across the profiles and wall tops. Last, it adds
' wall rectangles as breaklines and support polylines. The object's public state can be saved to
' and read back from XML.
Imports System.Diagnostics.CodeAnalysis
Imports System.Windows.Forms.VisualStyles.VisualStyleElement

Namespace calnotoCad
Public Class deepSectionGenerator


    Public Property pointArray As New List(Of sTopoPointType)
    ''' <summary>
    ''' Replaced outright by each call to generateFromProperties.
    ''' </summary>
    Public Property outerBound As New sPolylineType
    ''' <summary>
    ''' Each of the three groups is reduced to one envelope, and those envelopes are joined in order
    ''' left, mid, right to form the top of outerBound.
    ''' </summary>
    Public Property surfacesLeft() As New List(Of sPolylineType)
    Public Property surfacesMid() As New List(Of sPolylineType)
    Public Property surfacesRight() As New List(Of sPolylineType)
    Public Property waterSurfaces() As New List(Of sPolylineType)
    Public Property supports() As New List(Of generatorSupport)
    Public Property densifiers() As New List(Of LinearDensifier)

    ''' <summary>
    ''' piLeft and piRight are the x of the vertical limit lines, and piBottom is the y where the
    ''' outer boundary closes.
    ''' </summary>
    Public Property piLeft As Double
    Public Property piRight As Double
    Public Property piTop As Double
    Public Property piBottom As Double
    ''' <summary>
    ''' Wall0 is always read by generateFromProperties, so it must be set before that call; Wall1 is
    ''' read only when useRightWall is True.
    ''' </summary>
    Public Property Wall0 As generatorWall
    Public Property Wall1 As generatorWall
    Public Property useRightWall As Boolean

    Public Property stepHorizontal As Double = 2.5
    Public Property stepVertical As Double = 2.5
    Public Property stepDensifyHorizontal As Double = 2.5
    Public Property stepDensifyVertical As Double = 2.5
    Public Property generateSimpleDTM As Boolean = False

    ''' <summary>
    ''' Filled by generateFromProperties, which only appends, so calling it twice on one instance
    ''' adds every entry again.
    ''' </summary>
    Friend generatorSurfaces As New List(Of sPolylineType)
    Friend generatorSurfacesVertical As New List(Of slineType)
    Friend generatorBreaklines As New List(Of sPolylineType)
    Friend breaklineEntitiesSource As New List(Of sPolylineType)


    ''' <summary>
    ''' Describes a rectangle whose left face is at x, spans x to x + W, and reaches from top down
    ''' to top - L.
    ''' </summary>
    Class generatorWall
        Property x As Double
        Property top As Double
        Property L As Double
        Property W As Double
    End Class
    ''' <summary>
    ''' Only x, y, angle, Lfree and Lfix are read here: they give the anchor, a direction in degrees
    ''' and two lengths laid end to end.
    ''' </summary>
    Class generatorSupport
        Property type As Integer
        Property x As Double
        Property y As Double
        Property angle As Double
        Property Lfree As Double
        Property Lfix As Double
        Property w As Double
    End Class


    Class LinearDensifier
        Public startPoint As New sVertexType
        Public endPoint As New sVertexType
        Public FirstLayerDistance As Double = 5
        Public FirstLayerDensity As Double = 1
        Public InitialLayerDistance As Double = 1
        Public NumberOfLayers As Integer = 5
        Public Falloff As Double = 0.7
        Public generateRadialStart As Boolean = True
        Public generateRadialEnd As Boolean = True
        Public generateBothSides As Boolean = True
    End Class

    ''' <summary>
    ''' Exposes a point list to vertexProvider by position, with indices 0 to Count - 1 in list
    ''' order; it keeps the caller's list reference, so later changes to that list show through.
    ''' </summary>
    Friend Class sorterContainer
        Implements vertexProvider
        Private points As List(Of sTopoPointType)
        Sub New(ByRef inplist As List(Of sTopoPointType))
            points = inplist
        End Sub
        Public Function getPointByIndex(index As Integer) As searchableByPosition Implements vertexProvider.getPointByIndex
            Dim temp As searchableByPosition = points(index)
            Return temp
        End Function

        Public Function getPointIndicesList() As List(Of Integer) Implements vertexProvider.getPointIndicesList
            Dim temp As New List(Of Integer)
            For i = 0 To points.Count - 1
                temp.Add(i)
            Next

            Return temp
        End Function
    End Class

    ''' <summary>
    ''' Builds an upper profile ordered by x: for each distinct x among all vertices and crossing
    ''' points it keeps the highest y and sets z to 0. For example, points (0,1), (0,3) and (2,2)
    ''' give (0,3) then (2,2). An empty list gives an empty result.
    ''' </summary>
    Friend Function generateEnvelope(ByRef polyList As List(Of sPolylineType)) As List(Of sVertexType)
        'This function takes all the vertices and polyline segments of the given polyline list
        'and calculates all their intersections
        Dim tmpPnt As New List(Of sTopoPointType)
        For Each pol In polyList
            'gather the points of this polyline
            For Each vert In pol.vertex
                Dim tmpp As New sTopoPointType(vert)
                tmpPnt.Add(tmpp)
            Next
            'Calculate intersections
            For Each pol2 In polyList
                'make sure that pol and pol2 are not the same
                If pol Is pol2 Then
                    ' Every ordered pair is tested, so each crossing is found twice; the
                    ' duplicates merge later because equal x values collapse to one vertex.
                    Continue For
                End If
                'if we arrived here,
                'we will check if pol has any segments intersecting with pol2
                For i = 0 To pol.maxVertex _
                    - 1
                    Dim sg As slineType = pol.getSegmentFromIndex(i)

                    For j = 0 To pol2.maxVertex _
                        - 1
                        Dim sg2 As slineType = pol2.getSegmentFromIndex(j)
                        ' A Nothing result means the segments give no point and nothing is added.
                        Dim inters As sVertexType = sg.calcIntersectionWithLineContained(sg2, True, 3)
                        If inters IsNot Nothing Then
                            Dim tmpp As New sTopoPointType(inters)
                            tmpPnt.Add(tmpp)
                        End If
                    Next


                Next
            Next

        Next

        'Sort the point array by x
        Dim sortCont As New List(Of vertex3DBinarySearch.indexedVertex)
        For i = 0 To tmpPnt.Count - 1
            Dim htmp = tmpPnt(i)
            Dim t As New vertex3DBinarySearch.indexedVertex(htmp.position, i)
            sortCont.Add(t)
        Next
        Dim mainIndices As New List(Of Integer)

        ' Ties in x may come out in any order, which does not matter because a group with one x
        ' keeps only its maximum y.
        sortCont.Sort(Function(p1, p2) p1.x.CompareTo(p2.x))
        For Each item In sortCont
            mainIndices.Add(item.id)
        Next

        'construct final array
        Dim tempens As New List(Of sVertexType)
        Dim tempx As Double
        Dim tempy As Double
        ' Seeds the running group with the leftmost point so the loop's first comparison falls
        ' into the Else branch.
        If tmpPnt.Count > 0 Then
            'do the first step here
            tempx = tmpPnt(mainIndices(0)).position.x
            tempy = tmpPnt(mainIndices(0)).position.y
        End If
        For Each item In mainIndices
            Dim htmp As sVertexType = tmpPnt(item).position
            ' x values are compared exactly, so points differing by any tiny amount form separate
            ' vertices.
            If htmp.x > tempx Then
                Dim tmpend As New sVertexType(tempx, tempy, 0)
                tempens.Add(tmpend)
                tempx = htmp.x
                tempy = htmp.y
            Else
                tempy = Math.Max(tempy, htmp.y)
            End If

        Next

        'parse the last vertical

        If tmpPnt.Count > 0 Then
            ' The last x group is still pending after the loop, so add it here. If all points
            ' share one x, nothing was emitted in the loop and that single group is added here.
            If tempens.Count = 0 OrElse tempx > tempens(tempens.Count - 1).x Then

                Dim tmpend As New sVertexType(tempx, tempy, 0)
                tempens.Add(tmpend)
            End If
        End If

        Return tempens
    End Function
    ''' <summary>
    ''' Each of the three surface groups must yield at least one vertex, or the vertex(0) and
    ''' vertex(maxVertex) reads fail.
    ''' </summary>
    Friend Sub generateFromProperties()
        'Create the external anvelop

        Dim prof1 As New sPolylineType With {.color = 9, .lineWeight = 30}
        prof1.addVertexArray(generateEnvelope(surfacesLeft))
        Dim prof2 As New sPolylineType With {.color = 9, .lineWeight = 30}
        prof2.addVertexArray(generateEnvelope(surfacesMid))
        Dim prof3 As New sPolylineType With {.color = 9, .lineWeight = 30}
        prof3.addVertexArray(generateEnvelope(surfacesRight))

        'make color changes here
        For Each pl In surfacesLeft
            pl.color = 3
            generatorSurfaces.Add(pl)
        Next
        For Each pl In surfacesMid
            pl.color = 132
            generatorSurfaces.Add(pl)
        Next
        For Each pl In surfacesRight
            pl.color = 30
            generatorSurfaces.Add(pl)
        Next
        For Each pl In waterSurfaces
            pl.color = 5
            generatorSurfaces.Add(pl)
        Next

        'Create walls
        Dim sl0 As New slineType(piLeft, piBottom, piLeft, prof1.vertex(0).y, "0", "ByLayer")
        ' The right limit line rises to the last vertex of the right profile when the right wall
        ' is used, and to the end of the mid profile otherwise.
        Dim sl1 As New slineType(piRight, piBottom, piRight, If(useRightWall, prof3.vertex(prof3.maxVertex).y, prof2.vertex(prof2.maxVertex).y), "0", "ByLayer")

        generatorSurfacesVertical.Add(sl0)
        generatorSurfacesVertical.Add(sl1)

        'Create the overal bounding polyline
        Dim tmpoutbnd As New sPolylineType
        ' The boundary starts at the bottom left and goes up into the left profile. It crosses
        ' Wall0's top, follows the mid profile, and, if used, crosses Wall1's top and the right
        ' profile. It closes at the bottom right.
        tmpoutbnd.addVertex(piLeft, piBottom, 0)
        tmpoutbnd.addVertexArray(prof1.vertex)
        tmpoutbnd.addVertex(Wall0.x, Wall0.top, 0)
        tmpoutbnd.addVertex(Wall0.x + Wall0.W, Wall0.top, 0)
        tmpoutbnd.addVertexArray(prof2.vertex)
        ' Without the right wall the right profile is left out of the boundary, though its
        ' polylines are still in generatorSurfaces.
        If useRightWall Then
            tmpoutbnd.addVertex(Wall1.x, Wall1.top, 0)
            tmpoutbnd.addVertex(Wall1.x + Wall1.W, Wall1.top, 0)
            tmpoutbnd.addVertexArray(prof3.vertex)
        End If
        tmpoutbnd.addVertex(piRight, piBottom, 0)
        tmpoutbnd.closed = True
        tmpoutbnd.color = 122
        outerBound = tmpoutbnd

        'generate wall breaklines(its more like...openings)
        Dim tmpw1 As New sPolylineType("WALLS", "ByLayer")
        ' With x = 10, W = 1, top = 5 and L = 8, the corners are (10,5), (11,5), (11,-3), (10,-3).
        tmpw1.addVertex(Wall0.x, Wall0.top, 0)
        tmpw1.addVertex(Wall0.x + Wall0.W, Wall0.top, 0)
        tmpw1.addVertex(Wall0.x + Wall0.W, Wall0.top - Wall0.L, 0)
        tmpw1.addVertex(Wall0.x, Wall0.top - Wall0.L, 0)
        tmpw1.closed = True


        generatorBreaklines.Add(tmpw1)
        If useRightWall Then
            Dim tmpw2 As New sPolylineType("WALLS", "ByLayer")
            tmpw2.addVertex(Wall1.x, Wall1.top, 0)
            tmpw2.addVertex(Wall1.x + Wall1.W, Wall1.top, 0)
            tmpw2.addVertex(Wall1.x + Wall1.W, Wall1.top - Wall1.L, 0)
            tmpw2.addVertex(Wall1.x, Wall1.top - Wall1.L, 0)
            tmpw2.closed = True
            generatorBreaklines.Add(tmpw2)
        End If
        'generate support breaklines
        For Each pr In supports
            Dim v1 As New sVertexType(pr.x, pr.y, 0)
            ' Turns the support angle into the angle passed to themA_deg; an angle of 0 gives 270
            ' and 90 gives 180.
            Dim ang1 As Double = 360.0 - (pr.angle + 90)

            ' Both points use the same angle, with cumulative lengths Lfree and Lfree + Lfix from
            ' the anchor.
            Dim vf As sVertexType = v1.themA_deg(ang1, pr.Lfree)
            Dim vfx As sVertexType = v1.themA_deg(ang1, pr.Lfree + pr.Lfix)

            Dim sup1 As New sPolylineType With {.layer = "SUPPORTS", .color = 8}
            sup1.addVertex(v1)
            sup1.addVertex(vf)
            sup1.addVertex(vfx)
            ' Supports go into generatorSurfaces, not generatorBreaklines.
            generatorSurfaces.Add(sup1)
        Next

    End Sub

    ''' <summary>
    ''' XmlSerializer writes only public members, so the Friend generator lists are not saved. Any
    ''' exception beeps and returns False.
    ''' </summary>
    Friend Function exportToXML(filename As String) As Boolean
        Try

            Dim mser As Xml.Serialization.XmlSerializer =
              New Xml.Serialization.XmlSerializer(Me.GetType)

            ' Create a TextWriter for the serializer to  
            ' use (pass it the name of the file to create).
            Using writer As IO.StreamWriter = New IO.StreamWriter(filename)

            ' Use the Serialize method to convert the object
            ' to XML and write it to the stream.
            mser.Serialize(writer, Me)


            ' Close the Writer. This will flush the buffer
            ' and close the underlying stream.
            writer.Close()
            End Using
            Return True
        Catch ex As Exception
            Beep()
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Returns Nothing after a beep if the file cannot be read or parsed, so callers must check the
    ''' result. A loaded object starts with empty generator lists.
    ''' </summary>
    Friend Shared Function importFromXML(filename As String) As deepSectionGenerator
        Try
            Dim mser As Xml.Serialization.XmlSerializer =
              New Xml.Serialization.XmlSerializer(GetType(deepSectionGenerator))
            Using writer As IO.StreamReader = New IO.StreamReader(filename)

            Dim mpl As deepSectionGenerator

            mpl = CType(mser.Deserialize(writer), deepSectionGenerator)

            writer.Close()
            Return mpl
            End Using
        Catch ex As Exception
            Beep()
            Return Nothing
        End Try
    End Function

End Class
End Namespace
