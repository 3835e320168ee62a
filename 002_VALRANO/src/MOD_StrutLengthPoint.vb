Imports System.Xml

Module MOD_StrutLengthPoint

    ''' <summary>
    ''' A bracing point along a 3D strut at distance L from its start: FixityMode 1 braces the
    ''' vertical plane, 2 the horizontal plane, 3 both (SetSupportUnbracedLengthsForLengthPoints).
    ''' POS is its plan position, set by RepositiionLengthPoints.
    ''' </summary>
    Public Class StrutLengthPoint
        Public L As Double
        Public FixityMode As Integer = 3
        Public POS As MOD_Draw2DPlan.NODE

        Public Sub New()
        End Sub

        ''' <summary>With BraceNone the point starts bracing no plane (FixityMode 0), else both (3).</summary>
        Public Sub New(ByVal BraceNone As Boolean)
            FixityMode = If(BraceNone, 0, 3)
        End Sub

        Public Overloads Function ToString(ByRef MyVER As Double, ByRef DIVS As String) As String
            Return L & DIVS & FixityMode & vbCrLf
        End Function

        Public Sub FromString(ByRef e As String, ByRef n As Integer, ByRef MyVER As Double, ByRef DIVS As String)
            L = Val(GetTextToCharNew(e, n, DIVS))
            FixityMode = CInt(Val(GetTextToCharNew(e, n, vbCr)))
        End Sub

        ''' <summary>A cross mark of Size pixels, turned to the strut angle ANG (radians), at POS.</summary>
        Public Sub DrawPlan(ByRef g As Graphics, ByRef SCLP As Double, ByRef MyG As MODgraphs.GraphSetting, ByVal ANG As Double, ByRef MyPen As Pen,
                            ByVal Size As Double, ByRef Xo As Double, ByRef Yo As Double)
            Dim Xt As Single = CSng(Xo + (POS.X - MyG.Xmin) * MyG.ScaleX)
            Dim Yt As Single = CSng(Yo + (MyG.Ymax - POS.Y) * MyG.ScaleY)
            ' across the strut (plan angle + 90°); y grows downwards on screen
            Dim dx As Single = CSng(Size * Math.Cos(ANG + Math.PI / 2))
            Dim dy As Single = CSng(-Size * Math.Sin(ANG + Math.PI / 2))
            g.DrawLine(MyPen, Xt - dx, Yt - dy, Xt + dx, Yt + dy)
        End Sub

        Public Sub WriteToXML(ByRef w As XmlWriter, ByVal ID As Integer)
            w.WriteStartElement("StrutLengthPoint")
            w.WriteAttributeString("ID", ID)
            w.WriteElementString("L", CStr(L))
            w.WriteElementString("FixityMode", CStr(FixityMode))
            w.WriteEndElement()
        End Sub

        Public Sub ReadXML(ByRef wn As XmlNodeList)
            For Each xn As XmlNode In wn
                Select Case xn.LocalName
                    Case "L" : L = CDbl(xn.InnerText)
                    Case "FixityMode" : FixityMode = CInt(xn.InnerText)
                End Select
            Next
        End Sub

        Public Shared Sub WriteToXMLlist(ByRef w As XmlWriter, ByVal GENNAME As String, ByVal ID As String, ByRef Lst As List(Of StrutLengthPoint))
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            If Lst IsNot Nothing Then
                For i As Integer = 0 To Lst.Count - 1
                    Lst(i).WriteToXML(w, i)
                Next
            End If
            w.WriteEndElement()
        End Sub

        Public Shared Sub ReadXMLlist(ByRef wn As XmlNodeList, ByRef Lst As List(Of StrutLengthPoint))
            If Lst Is Nothing Then Lst = New List(Of StrutLengthPoint)
            Lst.Clear()
            For Each xn As XmlNode In wn
                If xn.LocalName <> "StrutLengthPoint" Then Continue For
                Dim P As New StrutLengthPoint(False)
                P.ReadXML(xn.ChildNodes)
                Lst.Add(P)
            Next
        End Sub
    End Class

End Module
