' Polylines and polygons in plan are stored as indices into two node arrays, with a per-vertex
' offset and a flag choosing which array each index refers to. The node coordinates are resolved
' on demand to measure length, area and winding, to test whether a point lies inside, and to build
' and paint a screen path. The three per-vertex arrays are parallel, so every method that adds,
' removes, reverses or copies entries does so to all three at the same index. Lists of perimeters
' are saved to and loaded from XML. When a node is deleted from the project, its stored indices
' are renumbered. A small segment type tests for crossings against a list of segments.
Imports VALRANO.MOD_Draw2DPlan
Imports System.Collections.Generic
Imports System.Collections
Imports VALRANO.Mod_Math
Imports VALRANO.MODprojectInfo
Imports VALRANO.MODgraphs
Imports System.Drawing.Drawing2D
Imports VALRANO.MOD_3D_Project
Imports System.Xml

Module MOD_Perimeters3D
    Public Class Perimeter3D
        Public Name As String  ' The name of the perimeter
        ''' <summary>
        ''' N1, OFF and IsVAR are parallel and must keep the same length; entry i of each describes
        ''' the same vertex.
        ''' </summary>
        Public N1() As Integer 'The first node of the line segment in Structure Nodes Array or NN array, depending on IsVAR
        Public OFF() As Double ' the perpendicular offset distance of the line segment
        Public IsVAR() As Boolean ' if true then the N1 arrays are representing NODES_VAR array, else represents NODES array
        Public IsOpen As Boolean ' If True then the Perimeter is open otherwise it is closed
        ''' <summary>
        ''' Returns Nothing instead of throwing when the list is Nothing or iPER lies outside 0 to
        ''' Count-1.
        ''' </summary>
        Public Shared Function ReturnFromIndex(ByRef P3 As List(Of Perimeter3D), ByRef iPER As Integer) As Perimeter3D
            ReturnFromIndex = Nothing
            If P3 Is Nothing Then Exit Function
            If iPER < 0 Then Exit Function
            If iPER > P3.Count - 1 Then Exit Function
            Return P3(iPER)
        End Function
        Public Function Clone() As Perimeter3D
            ' Copy takes its argument ByRef and assigns a new instance to it, so the object
            ' created here is replaced by the one Copy builds.
            Clone = New Perimeter3D
            Copy(Clone)
        End Function
        Public Sub AddNode(ByRef NodeIndx As Integer)
            Dim iN1 As Integer = -1
            If Not N1 Is Nothing Then iN1 = N1.GetUpperBound(0)
            iN1 = iN1 + 1
            ' All three arrays grow together. The new OFF slot holds 0 and the new IsVAR slot
            ' holds False, so an added node refers to the NODES array. For example, when N1 is
            ' Nothing, iN1 goes from -1 to 0 and each array gets one element.
            ReDim Preserve N1(iN1)
            ReDim Preserve OFF(iN1)
            ReDim Preserve IsVAR(iN1)
            N1(iN1) = NodeIndx
        End Sub
        Public Sub Copy(ByRef PER2 As Perimeter3D)

            Dim i, iN1 As Integer
            Try
                ' Assigning a new instance replaces the caller's variable rather than filling an
                ' existing object.
                PER2 = New Perimeter3D
                PER2.Name = Name
                PER2.IsOpen = IsOpen
                ' If N1 is Nothing, GetUpperBound throws; the exception is swallowed and the copy
                ' keeps Nothing arrays.
                iN1 = N1.GetUpperBound(0)
                ReDim Preserve PER2.N1(iN1), PER2.OFF(iN1), PER2.IsVAR(iN1)

                For i = 0 To iN1
                    PER2.N1(i) = N1(i)
                    PER2.OFF(i) = OFF(i)
                    PER2.IsVAR(i) = IsVAR(i)
                Next i


            Catch ex As Exception

            End Try
            Try
                ' When the source holds empty arrays (upper bound -1), the copy stores Nothing
                ' instead of zero-length arrays.
                If iN1 < 0 Then
                    PER2.N1 = Nothing
                    PER2.IsVAR = Nothing
                    PER2.OFF = Nothing
                End If
            Catch ex As Exception

            End Try


        End Sub
#Region "XML"
        Public Shared Sub WritePerimeters3Dtoxml(ByRef wn As XmlWriter, ByRef GENNAME As String, ByRef ID As String, ByRef P As List(Of Perimeter3D))

            Dim i, iN1 As Integer

            'Creates the root element <GENNAME ID = "ID">
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", ID)


            iN1 = -1
            If Not P Is Nothing Then
                iN1 = P.Count - 1
                ' The value written is the last index, not the count; three perimeters write 2,
                ' and an empty list writes -1. When P is Nothing, no number element is written at
                ' all.
                wn.WriteElementString("number", iN1)
                If iN1 >= 0 Then
                    For i = 0 To iN1

                        ' The loop index becomes the ID attribute of each child element.
                        WritePerimeter3Dtoxml(wn, "Perimeter3d", i, P(i))

                    Next i
                End If
            End If

            wn.WriteEndElement()
        End Sub
            Public Shared Sub ReadPerimeters3Dxml(ByRef wn As XmlNodeList, ByRef P As List(Of Perimeter3D))

                ' This subroutine reads the data from the XML file and saves the data in Variables.
                Dim i As Integer = -1
                P = New List(Of Perimeter3D)
                P.Clear()
                For Each nd As XmlNode In wn
                    Select Case nd.LocalName
                        Case Is = "number"
                            ' The stored value is parsed but not used; the list size comes from
                            ' the number of Perimeter3d elements found.
                            Dim NUMBER As Integer = CInt(nd.InnerText)
                        Case Is = "Perimeter3d"
                            P.Add(New Perimeter3D)
                            ' i tracks the index of the perimeter just added, so the child nodes
                            ' are read into that new entry.
                            i = i + 1
                            Dim WW As XmlNodeList = nd.ChildNodes
                            ReadPerimeter3Dxml(WW, P(i))
                    End Select
                Next

                Exit Sub

            End Sub
        Public Shared Sub WritePerimeter3Dtoxml(ByRef wn As XmlWriter, ByRef GENNAME As String, ByRef ID As String, ByRef P As Perimeter3D)

            'Creates the root element <GENNAME ID = "ID">
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", ID)
            wn.WriteElementString("Name", P.Name)
            ' The three parallel arrays are each written as a separate element with "array" items,
            ' and are read back by the matching helpers in ReadPerimeter3Dxml.
            WriteIntegerArrayToXML(wn, "N1", P.N1, "array")
            WriteDoubleArrayToXM(wn, "OFF", P.OFF, "array")
            WriteBooleanArrayToXM(wn, "IsVAR", P.IsVAR, "array")
            wn.WriteElementString("IsOpen", CStr(P.IsOpen))
            wn.WriteEndElement()

        End Sub
        Public Shared Sub ReadPerimeter3Dxml(ByRef wn As XmlNodeList, ByRef P As Perimeter3D)

            ' This subroutine reads the data from the XML file and saves the data in Variables.

            For Each nd As XmlNode In wn
                Select Case nd.LocalName
                    Case Is = "Name"
                        P.Name = nd.InnerText
                    Case Is = "N1"
                        ReadIntegerArrayFromXML(nd, P.N1)
                    Case Is = "OFF"
                        ReadDoubleArrayFromXML(nd, P.OFF)
                    Case Is = "IsVAR"
                        ReadBooleanArrayFromXML(nd, P.IsVAR)
                    Case Is = "IsOpen"
                        ' CBool parses the text produced by CStr(P.IsOpen) in
                        ' WritePerimeter3Dtoxml.
                        P.IsOpen = CBool(nd.InnerText)
                End Select
            Next nd
            Exit Sub

        End Sub
#End Region
        Public Shared Sub Delete_Perimeter(ByRef PER As List(Of Perimeter3D), ByRef n As Integer)
            'Delete perimeter n from the list
            Try
                ' An index out of range, or a Nothing list, is silently ignored because the
                ' exception is caught.
                PER.RemoveAt(n)
            Catch ex As Exception
            End Try
        End Sub
        Public Shared Sub CheckForDeletedNode(ByRef NodeDELindx As Integer, ByRef IsVAR As Boolean, ByRef PER As List(Of Perimeter3D))

            If PER Is Nothing Then Exit Sub
            Dim iP As Integer
            For iP = 0 To PER.Count - 1
                ' Applies the single-perimeter renumbering to each perimeter in the list.
                CheckForDeletedNode(NodeDELindx, IsVAR, PER(iP))
            Next
        End Sub
        Public Shared Sub CheckForDeletedNode(ByRef NodeDELindx As Integer, ByRef IsVAR As Boolean, ByRef PER As Perimeter3D)

            If PER.N1 Is Nothing Then Exit Sub
            Dim i As Integer

            Dim NodesToRem As New ArrayList
            For i = 0 To PER.N1.GetUpperBound(0)
                ' Only entries that point into the same node array as the deleted node (NODES or
                ' NODES_VAR, chosen by IsVAR) are considered.
                If PER.IsVAR(i) = IsVAR Then
                    If PER.N1(i) = NodeDELindx Then
                        NodesToRem.Add(i)
                    End If
                End If
            Next i

            If NodesToRem.Count > 0 Then
                Dim j As Integer
                NodesToRem.Sort()
                ' Positions are removed from the highest down, so earlier removals do not shift
                ' the positions still waiting in the list.
                For i = NodesToRem.Count - 1 To 0 Step -1
                    j = CInt(NodesToRem(i))
                    Array_RemoveItem(PER.IsVAR, j)
                    Array_RemoveItem(PER.N1, j)
                    Array_RemoveItem(PER.OFF, j)
                Next
            End If

            If PER.N1 Is Nothing Then Exit Sub
            ' Removing every entry can leave N1 Nothing, which the check above handles before the
            ' renumbering pass.
            Dim iLEN As Integer = PER.N1.GetUpperBound(0)

            For i = 0 To iLEN
                If PER.IsVAR(i) = IsVAR Then
                    ' Entries above the deleted index shift down by one to match the compacted
                    ' node array. Example: N1 = {3,5,7} in NODES, delete 5; position 1 is removed
                    ' giving {3,7}, then 7 becomes 6, giving {3,6}.
                    If PER.N1(i) > NodeDELindx Then
                        PER.N1(i) -= 1
                    End If
                End If
            Next i

        End Sub
        Public Function ReturnLength(ByRef NN() As NODE, ByRef NV() As NODE_VAR, ByRef MyOffset As Double) As Double
            Dim iLEN As Integer = N1.GetUpperBound(0)
            Dim X(iLEN) As Double
            Dim Y(iLEN) As Double
            Dim i As Integer

            Try

                Dim IA(iLEN) As Integer
                Dim JA(iLEN) As Integer
                For i = 0 To iLEN
                    If Not IsVAR(i) Then
                        ' IsVAR decides whether N1(i) indexes NN or NV.
                        X(i) = NN(N1(i)).X
                        Y(i) = NN(N1(i)).Y
                    Else
                        X(i) = NV(N1(i)).X
                        Y(i) = NV(N1(i)).Y
                    End If
                Next i
                ' The same X and Y arrays are passed as both source and target, and the length
                ' below is measured from X and Y after this call.
                If MyOffset <> 0 Then Call Offset_Path(X, Y, X, Y, MyOffset, IsOpen)
                For i = 1 To iLEN
                    ' Sums the straight distances between consecutive vertices. A unit square with
                    ' four vertices gives 3 here and 4 once the closing side is added.
                    ReturnLength = ReturnLength + Math.Sqrt((X(i) - X(i - 1)) ^ 2 + (Y(i) - Y(i - 1)) ^ 2)
                Next i
                ' Closed perimeters add the side from the last vertex back to the first.
                If Not IsOpen Then

                    i = iLEN
                    ReturnLength = ReturnLength + Math.Sqrt((X(i) - X(0)) ^ 2 + (Y(i) - Y(0)) ^ 2)

                End If

            Catch ex As Exception
            End Try


        End Function
        Public Function IsClockWise(ByRef NN() As NODE, ByRef NV() As NODE_VAR) As Boolean
            IsClockWise = False
            Dim Area As Double
            Dim iLen As Integer = N1.GetUpperBound(0)
            ' A single vertex has no area to test and is reported as clockwise.
            If iLen = 0 Then Return True
            Dim i As Integer


            ' Step 1
            Dim X1, Y1, X2, Y2 As Double
            i = 0
            If IsVAR(i) Then
                X1 = NV(N1(i)).X
                Y1 = NV(N1(i)).Y
            Else
                X1 = NN(N1(i)).X
                Y1 = NN(N1(i)).Y
            End If
            For i = 1 To iLen
                If IsVAR(i) Then
                    X2 = NV(N1(i)).X
                    Y2 = NV(N1(i)).Y
                Else
                    X2 = NN(N1(i)).X
                    Y2 = NN(N1(i)).Y
                End If
                ' The signed contribution of each edge is accumulated, walking from vertex 0 to
                ' the last vertex.
                Area = Area + AreaUnderLineSegment(X1, Y1, X2, Y2)
                X1 = X2
                Y1 = Y2
            Next i
            ' The closing edge back to vertex 0 is added only when there are at least three
            ' vertices; with two, the single edge is all that is summed.
            If iLen > 1 Then
                ' Last Step
                i = 0
                If IsVAR(i) Then
                    X2 = NV(N1(i)).X
                    Y2 = NV(N1(i)).Y
                Else
                    X2 = NN(N1(i)).X
                    Y2 = NN(N1(i)).Y
                End If
                Area = Area + AreaUnderLineSegment(X1, Y1, X2, Y2)

            End If

            ' A zero total, as with collinear vertices, is classed as clockwise.
            If Area >= 0 Then
                IsClockWise = True
            End If

        End Function
        Public Sub ReverseOrder(Optional ByVal AskB As Boolean = False, Optional ByVal AddDescribe As String = "")

            If AskB Then

                Dim S As String = "Would you like to reverse the order of perimeter nodes?"
                ' Any extra description is shown on its own line above the question.
                If AddDescribe <> "" Then S = AddDescribe + vbCrLf + S
                If MsgBox(S, vbYesNo, MyProgName + ":  Reverse node order?") = vbNo Then Exit Sub

            End If
            If N1 Is Nothing Then Exit Sub
            ' Reversing all three arrays together keeps each node paired with its own offset and
            ' flag.
            Array_ReverseOrder(N1)
            Array_ReverseOrder(IsVAR)
            Array_ReverseOrder(OFF)
        End Sub
        Public Sub GenerateGraphicsPath(ByRef NN() As NODE, ByRef NV() As NODE_VAR, ByRef MyG As GraphSetting, ByRef MyI As ProjectInformation, ByRef Xo As Integer, ByRef Yo As Integer, ByRef SCLP As Double, ByRef GRP As GraphicsPath, ByRef MyOffset As Double)
            Dim iLEN As Integer = N1.GetUpperBound(0)
            Dim X(iLEN) As Double
            Dim Y(iLEN) As Double
            Dim i As Integer

            GRP = New GraphicsPath
            Try

                Dim IA(iLEN) As Integer
                Dim JA(iLEN) As Integer
                For i = 0 To iLEN
                    If Not IsVAR(i) Then
                        X(i) = NN(N1(i)).X
                        Y(i) = NN(N1(i)).Y
                    Else
                        X(i) = NV(N1(i)).X
                        Y(i) = NV(N1(i)).Y
                    End If
                Next i
                If MyOffset <> 0 Then Call Offset_Path(X, Y, X, Y, MyOffset, IsOpen)
                i = 0
                ' World coordinates are mapped to pixels, with Y flipped because screen Y grows
                ' downward. Example: Xmin=0, Ymax=10, SCLP=2, Xo=Yo=5, and point (3,4) give IA=11
                ' and JA=17.
                IA(i) = CInt(Xo + (X(i) - MyG.Xmin) * SCLP)
                JA(i) = CInt(Yo + (MyG.Ymax - Y(i)) * SCLP)

                For i = 1 To iLEN
                    IA(i) = CInt(Xo + (X(i) - MyG.Xmin) * SCLP)
                    JA(i) = CInt(Yo + (MyG.Ymax - Y(i)) * SCLP)
                    GRP.AddLine(IA(i - 1), JA(i - 1), IA(i), JA(i))
                Next i
                ' A last line from the final vertex back to the first is added whatever the IsOpen
                ' setting.
                GRP.AddLine(IA(iLEN), JA(iLEN), IA(0), JA(0))

            Catch ex As Exception

            End Try


        End Sub
        Public Sub DrawPlan(ByRef g As Graphics, ByRef NN() As NODE, ByRef NV() As NODE_VAR, _
        ByRef MyG As GraphSetting, ByRef MyI As ProjectInformation, ByRef Xo As Integer, ByRef Yo As Integer, _
                            ByRef SCLP As Double, ByRef MyColor As Color, ByRef MyOffset As Double)

            Dim iLEN As Integer = N1.GetUpperBound(0)
            Dim GRP As GraphicsPath = Nothing
            Dim Bsolid As New SolidBrush(MyColor)


            Try

                ' GRP is created inside GenerateGraphicsPath and passed back ByRef, so it is
                ' disposed here in Finally.
                Call GenerateGraphicsPath(NN, NV, MyG, MyI, Xo, Yo, SCLP, GRP, MyOffset)
                ' The black outline is drawn first and the fill second, so the fill covers the
                ' inner half of the outline stroke.
                g.DrawPath(Pens.Black, GRP)
                g.FillPath(Bsolid, GRP)

            Catch ex As Exception

            Finally
                If GRP IsNot Nothing Then GRP.Dispose()
                Bsolid.Dispose()
            End Try

        End Sub
        Public Function PointIsWithinPerimeter(ByRef NN() As NODE, ByRef NV() As NODE_VAR, ByRef x As Double, ByRef y As Double) As Boolean

            If N1 Is Nothing Then
                Return True
            End If
            Dim iLEN As Integer = N1.GetUpperBound(0)
            ' With fewer than three vertices there is no enclosed region, and every point is
            ' reported as inside.
            If iLEN < 2 Then
                Return True
            End If
            Dim Poly As New List(Of Dpoint)
            Dim i As Integer
            Dim MyP As Dpoint
            For i = 0 To iLEN
                If IsVAR(i) Then
                    MyP.X = NV(N1(i)).X
                    MyP.Y = NV(N1(i)).Y
                Else
                    MyP.X = NN(N1(i)).X
                    MyP.Y = NN(N1(i)).Y
                End If
                Poly.Add(MyP)
            Next i
            ' Vertex 0 is appended again at the end, so the list passed to PointInPolygon starts
            ' and ends on the same point.
            i = 0
            If IsVAR(i) Then
                MyP.X = NV(N1(i)).X
                MyP.Y = NV(N1(i)).Y
            Else
                MyP.X = NN(N1(i)).X
                MyP.Y = NN(N1(i)).Y
            End If
            Poly.Add(MyP)
            Return PointInPolygon(Poly, x, y)


        End Function
        Public Function ReturnArea(ByRef NN() As NODE, ByRef NV() As NODE_VAR, ByRef MyOffset As Double) As Double
            ReturnArea = 0
            Dim iLEN As Integer = N1.GetUpperBound(0)
            Dim X(iLEN) As Double
            Dim Y(iLEN) As Double
            Dim i As Integer

            Try

                Dim IA(iLEN) As Integer
                Dim JA(iLEN) As Integer
                For i = 0 To iLEN
                    If Not IsVAR(i) Then
                        X(i) = NN(N1(i)).X
                        Y(i) = NN(N1(i)).Y
                    Else
                        X(i) = NV(N1(i)).X
                        Y(i) = NV(N1(i)).Y
                    End If
                Next i
                ' The offset is applied before the area is taken, so the result is the area of the
                ' shifted outline. Any exception leaves the result at 0.
                If MyOffset <> 0 Then Call Offset_Path(X, Y, X, Y, MyOffset, IsOpen)
                ReturnArea = Region_Area(X, Y, True)

            Catch ex As Exception
            End Try
        End Function
        Public Function ReturnElevationAtNode(ByRef i As Integer, ByRef P3 As Project3D_Deep) As Double
            If Not IsVAR(i) Then
                ' Fixed nodes hold a single Z value, while variable nodes hold an array of Z
                ' values, of which the first entry is returned.
                Return P3.NODES(N1(i)).Z
            Else
                Return P3.NODES_VAR(N1(i)).Z(0)
            End If
        End Function
    End Class
    Public Class LineSegment
        Public N1 As New NODE
        Public N2 As New NODE
        Public Waler1 As Integer
        Public Waler2 As Integer
        Public Offset1 As Double
        Public Offset2 As Double
        Public Function IntersectsOtherLines(ByRef L As List(Of LineSegment)) As Boolean
            If L Is Nothing Then Return False
            Dim MyNode As NODE



            For Each Ln As LineSegment In L
                ' The intersection point written to MyNode is discarded; the function returns True
                ' at the first segment in L reported as crossing this one.
                If Mod_Math.LineSegmentsIntesect(N1, N2, Ln.N1, Ln.N2, MyNode) Then Return True
            Next

            Return False
        End Function
    End Class

End Module
