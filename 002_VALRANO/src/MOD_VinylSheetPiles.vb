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
            E *= U.E : Fy *= U.FC : Fcreep *= U.FC
            Mallow *= U.M : Mult *= U.M : Vallow *= U.F
            If DoRound Then
                E = Math.Round(E, U.rE) : Fy = Math.Round(Fy, U.rFC) : Fcreep = Math.Round(Fcreep, U.rFC)
                Mallow = Math.Round(Mallow, U.rM) : Mult = Math.Round(Mult, U.rM) : Vallow = Math.Round(Vallow, U.rF)
            End If
        End Sub

        Public Function Clone() As VinylSheetPile
            Return DirectCast(MemberwiseClone(), VinylSheetPile)
        End Function

        Public Sub WriteToXML(ByRef w As XmlWriter, ByVal GENNAME As String)
            w.WriteStartElement(GENNAME)
            XmlWriteFields(w, Me)
            w.WriteEndElement()
        End Sub

        Public Sub ReadXML(ByRef nodes As XmlNodeList)
            XmlReadFields(nodes, Me)
        End Sub
    End Class

End Module
