Imports System.Xml

''' <summary>Box sheet piles: two sheet piles joined into a closed box, acting as one wall member.</summary>
Module MOD_BoxSheetPiles

    ''' <summary>
    ''' A box pile: its designation, the section of one box (area A, inertia Ixx, section modulus
    ''' Sxx in the sheet-pile units of one box, weight W, depth h, flange and web thickness) and
    ''' the box width BoxWidth (UnitL): one box per BoxWidth of wall.
    ''' </summary>
    Public Class BoxSheetPile
        Public Designation As String = ""
        Public BoxWidth As Double = 1.0#
        Public h As Double
        Public Tf As Double
        Public Tw As Double
        Public A As Double
        Public W As Double
        Public Ixx As Double
        Public Sxx As Double

        ''' <summary>The wall as a sheet pile: the box section per unit length of wall.</summary>
        Public Function SheetEquivalent() As MOD_SheetPiles.SheetPile
            Throw New NotImplementedException
        End Function

        Public Sub Copy(ByRef B As BoxSheetPile)
            Throw New NotImplementedException
        End Sub

        Public Overloads Function ToString(ByVal DIVS As String, ByVal MyVer As Double) As String
            Throw New NotImplementedException
        End Function

        ''' <summary>Reads the line written by ToString from e at position n (n moves past it).</summary>
        Public Sub FromString(ByRef e As String, ByVal DIVS As String, ByRef n As Integer, ByVal MyVer As Double)
            Throw New NotImplementedException
        End Sub

        Public Sub WriteToXML(ByRef w As XmlWriter, ByVal GENNAME As String, ByVal ID As String)
            Throw New NotImplementedException
        End Sub

        Public Sub ReadXML(ByRef node As XmlNode)
            Throw New NotImplementedException
        End Sub

        ''' <summary>Draws the box outline at (X, Y) rotated by THETA (degrees) at scale SCL.</summary>
        Public Sub Draw(ByRef g As Graphics, ByVal X As Single, ByVal Y As Single, ByVal Fcolor As Color, ByVal FcolorIn As Color, ByVal THETA As Double, ByVal SCL As Double)
            Throw New NotImplementedException
        End Sub
    End Class

End Module
