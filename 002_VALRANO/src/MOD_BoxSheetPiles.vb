Imports System.Xml

''' <summary>Box sheet piles: two sheet piles joined into a closed box, acting as one wall member.</summary>
Module MOD_BoxSheetPiles

    ''' <summary>
    ''' A box pile: its designation, its width BoxWidth and depth h, flange and web thickness (section
    ''' unit), and its section per unit length of wall as the sheet-pile catalogue gives it (area A,
    ''' weight W, inertia Ixx, section modulus Sxx).
    ''' </summary>
    Public Class BoxSheetPile
        Public Designation As String = ""
        Public BoxWidth As Double
        Public h As Double
        Public Tf As Double
        Public Tw As Double
        Public A As Double
        Public W As Double
        Public Ixx As Double
        Public Sxx As Double

        ''' <summary>The wall as a sheet pile (its section per unit length of wall).</summary>
        Public Function SheetEquivalent() As MOD_SheetPiles.SheetPile
            Dim S As New MOD_SheetPiles.SheetPile
            S.Designation = Designation : S.Shape = "Box"
            S.b = BoxWidth : S.h = h : S.Tf = Tf : S.Tw = Tw
            S.A = A : S.W = W : S.Ixx = Ixx : S.Sxx = Sxx
            Return S
        End Function

        Public Sub Copy(ByRef B As BoxSheetPile)
            If B Is Nothing Then B = New BoxSheetPile
            B.Designation = Designation : B.BoxWidth = BoxWidth : B.h = h : B.Tf = Tf : B.Tw = Tw
            B.A = A : B.W = W : B.Ixx = Ixx : B.Sxx = Sxx
        End Sub

        Public Overloads Function ToString(ByVal DIVS As String, ByVal MyVer As Double) As String
            Dim IC As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
            Return If(Designation = "", " ", Designation) & DIVS & String.Join(DIVS, {BoxWidth, h, Tf, Tw, A, W, Ixx, Sxx}.Select(Function(v) v.ToString("R", IC))) & vbCrLf
        End Function

        ''' <summary>Reads the line written by ToString from e at position n (n moves past it).</summary>
        Public Sub FromString(ByRef e As String, ByVal DIVS As String, ByRef n As Integer, ByVal MyVer As Double)
            Designation = GetTextToCharNew(e, n, DIVS).Trim
            Dim V(7) As Double
            For i As Integer = 0 To 7
                Dim T As String = GetTextToCharNew(e, n, If(i = 7, vbCr, DIVS))
                If Not Double.TryParse(T, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, V(i)) Then V(i) = Val(T)
            Next
            BoxWidth = V(0) : h = V(1) : Tf = V(2) : Tw = V(3) : A = V(4) : W = V(5) : Ixx = V(6) : Sxx = V(7)
        End Sub

        Public Sub WriteToXML(ByRef w As XmlWriter, ByVal GENNAME As String, ByVal ID As String)
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            XmlWriteFields(w, Me)
            w.WriteEndElement()
        End Sub

        Public Sub ReadXML(ByRef node As XmlNode)
            If node Is Nothing Then Exit Sub
            XmlReadFields(node.ChildNodes, Me)
        End Sub

        ''' <summary>Draws the box outline at (X, Y) rotated by THETA (degrees) at scale SCL.</summary>
        Public Sub Draw(ByRef g As Graphics, ByVal X As Single, ByVal Y As Single, ByVal Fcolor As Color, ByVal FcolorIn As Color, ByVal THETA As Double, ByVal SCL As Double)
            ' the box BoxWidth × h (section unit) at SCL pixels per section unit
            Dim Wpx As Single = CSng(BoxWidth * SCL)
            Dim Hpx As Single = CSng(h * SCL)
            Dim St As Drawing2D.GraphicsState = g.Save()
            g.TranslateTransform(X, Y)
            g.RotateTransform(CSng(THETA))
            Using Br As New SolidBrush(FcolorIn), Pn As New Pen(Fcolor, 2)
                g.FillRectangle(Br, -Wpx / 2, -Hpx / 2, Wpx, Hpx)
                g.DrawRectangle(Pn, -Wpx / 2, -Hpx / 2, Wpx, Hpx)
            End Using
            g.Restore(St)
        End Sub
    End Class

End Module
