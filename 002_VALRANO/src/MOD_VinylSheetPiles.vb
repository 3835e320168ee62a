Imports System.Xml

''' <summary>Vinyl (PVC) sheet piles: allowable moment and shear per unit length of wall, modulus and strengths.</summary>
Module MOD_VinylSheetPiles

    ''' <summary>
    ''' A vinyl sheet pile: E modulus and Fy yield (UnitFy), Fcreep the long-term (creep)
    ''' strength, Mallow and Vallow the allowable moment and shear per unit length of wall,
    ''' Mult the ultimate moment per unit length.
    ''' </summary>
    Public Class VinylSheetPile
        Public Name As String = ""
        Public E As Double
        Public Fy As Double
        Public Fcreep As Double
        Public Mallow As Double
        Public Mult As Double
        Public Vallow As Double

        Public Sub ModifyUnits(ByRef U As UnitConversion, ByVal DoRound As Boolean)
            Throw New NotImplementedException
        End Sub

        Public Function Clone() As VinylSheetPile
            Throw New NotImplementedException
        End Function

        Public Sub WriteToXML(ByRef w As XmlWriter, ByVal GENNAME As String)
            Throw New NotImplementedException
        End Sub

        Public Sub ReadXML(ByRef nodes As XmlNodeList)
            Throw New NotImplementedException
        End Sub
    End Class

End Module
