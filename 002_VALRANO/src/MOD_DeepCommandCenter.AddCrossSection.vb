' Builds a cross-section plan from a surface line's local points and a list of latitude/longitude
' points, lets the user confirm it in a dialog, and adds it to the project only on confirmation. A
' cubic spline class solves one linear system for knot slopes when built, then evaluates any x by
' locating its segment.
Imports System.IO
Imports VALRANO.ModBorings
Imports VALRANO.Splines
Partial Module MOD_DeepCommandCenter
    'similar codes for cross-sections 11/22/2021
    Partial Public Class DeepCommandCenters
        Public Structure Support_EL_Index
            Public EL As Double
            Public iSP As Integer
        End Structure

        Public Shared Sub AddCrossSection(ByRef s As SurfaceLine, ByRef P3 As Project3D_Deep, ByRef s2 As List(Of GMap.NET.PointLatLng), Optional ByVal ForceType As Integer = -1)
            Dim count As Integer = P3.GeoSections.Count
            count += 1
            Dim cs As New CrossSectionPlan(P3.GetNextGeoSectionTag) With {
               .Name = count
            }
            ' The name gets the sequence number, the existing section count plus one, so with two
            ' sections the new one is suffixed " 3".
            If count > 0 Then cs.Path.Name = cs.Path.Name & " " & count
            cs.Path.Type = 0
            ' A non-negative ForceType overrides the default type 0.
            If Not (ForceType < 0) Then cs.Path.Type = ForceType
            If Not s.PT Is Nothing Then
                Dim n As Integer = s.PT.GetUpperBound(0)
                For i = 0 To n - 1
                    Dim nNode As New sNodeCl With {.x = s.PT(i).X, .y = s.PT(i).Y}
                    cs.Path.PT.Add(nNode)
                Next
            End If
            If s2.Count > 0 Then
                Dim n As Integer = s2.Count
                For i = 0 To n - 1
                    ' Longitude is stored as x and latitude as y.
                    Dim nNode As New sNodeCl With {.x = s2(i).Lng, .y = s2(i).Lat}
                    cs.Path.PT_GLOBAL.Add(nNode)
                Next
            End If
            cs.Path.IsOpen = True
            Dim f As New FRM_CrossSectionPlan(cs)
            ' The plan joins GeoSections only when GetVals returns True; otherwise it is
            ' discarded.
            If f.GetVals Then
                P3.GeoSections.Add(cs)
                cs.Path.IsOpen = True
            End If
        End Sub

    End Class

End Module

Public Class Splines
    Dim n As Integer
    Dim acof() As Single
    Dim bcof() As Single
    Dim ccof() As Single
    Dim dcof() As Single
    Dim x As Double()
    Dim y As Double()
    Sub New(x, y)
        Me.x = x
        Me.y = y

        ' n is the segment count: five points give n = 4 and four coefficient sets.
        n = UBound(x)


        'define lists with n-rows x 1-column (n=nSegments)
        ReDim Me.acof(n - 1)
        ReDim Me.bcof(n - 1)
        ReDim Me.ccof(n - 1)
        ReDim Me.dcof(n - 1)


        Dim r(n + 1, 1) As Single 'zeroes array n + 1 rows x 1 column

        ' Rows and columns 1 to n+1 are used; index 0 stays zero.
        Dim c(n + 1, n + 1) As Single 'zeroes array n by n

        'Cholesky coefficients of linear system
        c(1, 1) = 2.0!
        c(1, 2) = 1.0!
        For i = 2 To n
            c(i, i - 1) = 1.0!

            c(i, i) = 4.0!

            c(i, i + 1) = 1.0!

        Next

        c(n + 1, n) = 1.0!

        c(n + 1, n + 1) = 2.0!

        Dim z(n + 1, 1) As Single

        'right vector of linear system
        z(1, 1) = 3 * (y(1) - y(0))
        For i = 2 To n

            z(i, 1) = 3 * (y(i) - y(i - 2))

        Next

        z(n + 1, 1) = 3 * (y(n) - y(n - 1))

        'Solve linear system
        r = linearSystemMod.CholeskyDecomposition(c, z)

        For i = 0 To n - 1


            acof(i) = y(i)

            bcof(i) = r(i + 1, 1)

            ' Each cubic runs over a local t from 0 to 1, matching y and the solved slope r at
            ' both segment ends.
            ccof(i) = 3 * (y(i + 1) - y(i)) - 2 * r(i + 1, 1) - r(i + 2, 1)

            dcof(i) = 2 * (y(i) - y(i + 1)) + r(i + 1, 1) + r(i + 2, 1)

        Next


    End Sub

    Function SplineValue(xo)

        For j = 1 To n

            ' The first segment containing xo wins, so a shared knot uses the left segment.
            If xo >= x(j - 1) And xo <= x(j) Then

                xo = (xo - x(j - 1)) / (x(j) - (x(j - 1)))

                Return dcof(j - 1) * (xo ^ 3) + ccof(j - 1) * (xo ^ 2) + bcof(j - 1) * xo + acof(j - 1)

            End If

        Next

        ' Points outside the knot range evaluate to 0.
        Return 0
    End Function

End Class
