' Builds default pile resistance factor tables and writes them to or reads them from XML, for two
' classes. PileResistanceFactors fills an array of three factor sets. Each set holds
' per-combination labels plus four Gamma arrays kept at the same length. The values are either EC7
' values in four combinations, R1 to R4, or a three-level Usual/Unusual/Extreme table, and one set
' can be written or read as XML. Pile_ResistaceFactorsAASHTO keeps TipResist, SideResist, UpResist
' and UpGroupResist arrays indexed by its integer constant groups. One of its Set methods must run
' first to size and fill them for a pile type; the Return_ functions then pick an entry from a
' soil type code and that pile type. A helper derives an alpha value from Su that falls from 0.55
' to 0.45.
Imports VALRANO.MOD_SoilCodes
Partial Module MOD_SoilCodes
    Partial Public Class PileResistanceFactors
        ''' <summary>
        ''' Fills P with three sets (driven, bored, CFA), each with four combinations. P is ByRef,
        ''' so the caller's array is resized in place. ReDim Preserve keeps the first three existing
        ''' elements and drops any beyond index 2.
        ''' </summary>
        Public Sub SetDefaultEC7(ByRef P() As PileResistanceFactors)
            'EC7 default partial factors for piles

            ReDim Preserve P(2)



            ' This loop reads members of each P(A) without creating it, so each of the three slots
            ' must already hold an instance when the method is called.
            For A As Integer = 0 To 2 'PILES

                ' This is an upper bound, not a count, so each Gamma array gets four entries,
                ' indices 0 to 3.
                Dim NCOMB As Integer = 3
                With (P(A))
                    ' Preserve keeps any older entries, but every index from 0 to 3 is overwritten
                    ' below, so the final contents do not depend on them.
                    ReDim Preserve .NameR(NCOMB)
                    ReDim Preserve .GammaB(NCOMB)
                    ReDim Preserve .GammaS(NCOMB)
                    ReDim Preserve .GammaT(NCOMB)
                    ReDim Preserve .GammaST(NCOMB)
                End With
            Next


            ' A1 selects the set in P and A2 the combination within it; A2 is stepped by 1 so each
            ' block writes the next combination index.
            Dim A1 As Integer 'pile
            Dim A2 As Integer 'combination



            A1 = 0 'driven piles
            P(A1).Name = "Partial factors for driven piles"
            P(A1).PileType = 0
            A2 = 0
            ' The label is built from the index, so A2 = 0 gives "R1" and the last block, A2 = 3,
            ' gives "R4".
            P(A1).NameR(A2) = "R" + (A2 + 1).ToString
            P(A1).GammaB(A2) = 1
            P(A1).GammaS(A2) = 1
            P(A1).GammaT(A2) = 1
            P(A1).GammaST(A2) = 1.25
            A2 += 1
            P(A1).NameR(A2) = "R" + (A2 + 1).ToString
            P(A1).GammaB(A2) = 1.1
            P(A1).GammaS(A2) = 1.1
            P(A1).GammaT(A2) = 1.1
            P(A1).GammaST(A2) = 1.15
            A2 += 1
            P(A1).NameR(A2) = "R" + (A2 + 1).ToString
            P(A1).GammaB(A2) = 1
            P(A1).GammaS(A2) = 1
            P(A1).GammaT(A2) = 1
            P(A1).GammaST(A2) = 1.1
            A2 += 1
            P(A1).NameR(A2) = "R" + (A2 + 1).ToString
            P(A1).GammaB(A2) = 1.3
            P(A1).GammaS(A2) = 1.3
            P(A1).GammaT(A2) = 1.3
            P(A1).GammaST(A2) = 1.6

            ' Only the R1 and R4 rows of this set differ from the driven set; R2 and R3 repeat the
            ' same Gamma values.
            A1 = 1 'bored piles
            P(A1).Name = "Partial factors for bored piles"
            P(A1).PileType = 1
            A2 = 0
            P(A1).NameR(A2) = "R" + (A2 + 1).ToString
            P(A1).GammaB(A2) = 1.25
            P(A1).GammaS(A2) = 1
            P(A1).GammaT(A2) = 1.15
            P(A1).GammaST(A2) = 1.25
            A2 += 1
            P(A1).NameR(A2) = "R" + (A2 + 1).ToString
            P(A1).GammaB(A2) = 1.1
            P(A1).GammaS(A2) = 1.1
            P(A1).GammaT(A2) = 1.1
            P(A1).GammaST(A2) = 1.15
            A2 += 1
            P(A1).NameR(A2) = "R" + (A2 + 1).ToString
            P(A1).GammaB(A2) = 1
            P(A1).GammaS(A2) = 1
            P(A1).GammaT(A2) = 1
            P(A1).GammaST(A2) = 1.1
            A2 += 1
            P(A1).NameR(A2) = "R" + (A2 + 1).ToString
            P(A1).GammaB(A2) = 1.6
            P(A1).GammaS(A2) = 1.3
            P(A1).GammaT(A2) = 1.5
            P(A1).GammaST(A2) = 1.6

            ' PileType is 0 here, the same code as the driven set, while the bored set uses 1.
            A1 = 2 'CFA piles
            P(A1).Name = "Partial factors for CFA piles"
            P(A1).PileType = 0
            A2 = 0
            P(A1).NameR(A2) = "R" + (A2 + 1).ToString
            P(A1).GammaB(A2) = 1.1
            P(A1).GammaS(A2) = 1
            P(A1).GammaT(A2) = 1.1
            P(A1).GammaST(A2) = 1.25
            A2 += 1
            P(A1).NameR(A2) = "R" + (A2 + 1).ToString
            P(A1).GammaB(A2) = 1.1
            P(A1).GammaS(A2) = 1.1
            P(A1).GammaT(A2) = 1.1
            P(A1).GammaST(A2) = 1.15
            A2 += 1
            P(A1).NameR(A2) = "R" + (A2 + 1).ToString
            P(A1).GammaB(A2) = 1
            P(A1).GammaS(A2) = 1
            P(A1).GammaT(A2) = 1
            P(A1).GammaST(A2) = 1.1
            A2 += 1
            P(A1).NameR(A2) = "R" + (A2 + 1).ToString
            P(A1).GammaB(A2) = 1.45
            P(A1).GammaS(A2) = 1.3
            P(A1).GammaT(A2) = 1.4
            P(A1).GammaST(A2) = 1.6
        End Sub
        ''' <summary>
        ''' Fills P with three sets of three combinations labelled Usual, Unusual and Extreme.
        ''' </summary>
        Public Sub SetDefaultServiceUSA(ByRef P() As PileResistanceFactors)
            ReDim Preserve P(2)


            For A As Integer = 0 To 2
                ' Unlike SetDefaultEC7, every slot is replaced by a new instance, so earlier
                ' contents of P are discarded. The blocks below write indices 0 to 2, so they rely
                ' on this constructor giving each array at least three entries.
                P(A) = New PileResistanceFactors(2)
            Next


            Dim A1 As Integer 'pile
            Dim A2 As Integer 'combination


            A1 = 0
            P(A1).Name = "Theoretical or empirical not verified by load test"
            ' Sets 0 and 2 use PileType -1; set 1 is the only one here with 0.
            P(A1).PileType = -1
            A2 = 0
            P(A1).NameR(A2) = "Usual"
            P(A1).GammaB(A2) = 3
            P(A1).GammaS(A2) = 3
            P(A1).GammaT(A2) = 3
            P(A1).GammaST(A2) = 3
            A2 += 1
            P(A1).NameR(A2) = "Unusual"
            P(A1).GammaB(A2) = 2.25
            P(A1).GammaS(A2) = 2.25
            P(A1).GammaT(A2) = 2.25
            P(A1).GammaST(A2) = 2.25
            A2 += 1
            P(A1).NameR(A2) = "Extreme"
            P(A1).GammaB(A2) = 1.7
            P(A1).GammaS(A2) = 1.7
            P(A1).GammaT(A2) = 1.7
            P(A1).GammaST(A2) = 1.7

            ' In this set GammaST is larger than the other three Gamma values in each row, for
            ' example 3 against 2.5 for Usual. In sets 0 and 2 all four values in a row are equal.
            A1 = 1
            P(A1).Name = "Theoretical or empirical verified by pile driving analyzer"
            P(A1).PileType = 0
            A2 = 0
            P(A1).NameR(A2) = "Usual"
            P(A1).GammaB(A2) = 2.5
            P(A1).GammaS(A2) = 2.5
            P(A1).GammaT(A2) = 2.5
            P(A1).GammaST(A2) = 3
            A2 += 1
            P(A1).NameR(A2) = "Unusual"
            P(A1).GammaB(A2) = 1.9
            P(A1).GammaS(A2) = 1.9
            P(A1).GammaT(A2) = 1.9
            P(A1).GammaST(A2) = 2.25
            A2 += 1
            P(A1).NameR(A2) = "Extreme"
            P(A1).GammaB(A2) = 1.4
            P(A1).GammaS(A2) = 1.4
            P(A1).GammaT(A2) = 1.4
            P(A1).GammaST(A2) = 1.7

            A1 = 2
            P(A1).Name = "Theoretical or empirical verified by load test"
            P(A1).PileType = -1
            A2 = 0
            P(A1).NameR(A2) = "Usual"
            P(A1).GammaB(A2) = 2.0
            P(A1).GammaS(A2) = 2.0
            P(A1).GammaT(A2) = 2.0
            P(A1).GammaST(A2) = 2.0
            A2 += 1
            P(A1).NameR(A2) = "Unusual"
            P(A1).GammaB(A2) = 1.5
            P(A1).GammaS(A2) = 1.5
            P(A1).GammaT(A2) = 1.5
            P(A1).GammaST(A2) = 1.5
            A2 += 1
            P(A1).NameR(A2) = "Extreme"
            P(A1).GammaB(A2) = 1.15
            P(A1).GammaS(A2) = 1.15
            P(A1).GammaT(A2) = 1.15
            P(A1).GammaST(A2) = 1.15
        End Sub
        ''' <summary>
        ''' Writes one set as a PileResistanceFactors element tagged with ID. Combinations holds the
        ''' upper bound of NameR, not a count. An EC7 set therefore writes Combinations = 3 followed
        ''' by four PileRcomb children with IDs 0 to 3.
        ''' </summary>
        Public Sub WriteToXML(ByRef x As System.Xml.XmlWriter, Optional ByRef ID As String = "ALL")
            x.WriteStartElement("PileResistanceFactors")
            x.WriteAttributeString("ID", ID)
            ' -1 marks a set with no combinations; then no PileRcomb elements are written and
            ' ReadFromXML leaves the arrays as Nothing.
            Dim NV As Integer = -1
            If Not Me.NameR Is Nothing Then
                NV = Me.NameR.GetUpperBound(0)
            End If
            x.WriteElementString("Name", Me.Name)
            ' Integer and Double values are passed where strings are expected and rely on the
            ' language's implicit conversion; ReadFromXML converts them back the same way.
            x.WriteElementString("Combinations", NV)
            x.WriteElementString("OptionUseSoilTypeSet", Me.OptionUseSoilTypeSet)
            x.WriteElementString("PileType", Me.PileType)
            If NV >= 0 Then
                ' Only NameR's bound drives the loop, so GammaB, GammaS, GammaT and GammaST must
                ' each have at least as many entries as NameR.
                For i As Integer = 0 To NV
                    x.WriteStartElement("PileRcomb")
                    x.WriteAttributeString("ID", i)
                    x.WriteElementString("NameR", Me.NameR(i))
                    x.WriteElementString("GammaB", Me.GammaB(i))
                    x.WriteElementString("GammaS", Me.GammaS(i))
                    x.WriteElementString("GammaT", Me.GammaT(i))
                    x.WriteElementString("GammaST", Me.GammaST(i))

                    x.WriteEndElement()
                Next
            End If
            x.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Rebuilds the set from the children of XL in document order. The arrays are sized when
        ''' the Combinations element is met. Each PileRcomb then fills the row named by its ID
        ''' attribute. The Combinations element must therefore come before any PileRcomb, and
        ''' WriteToXML writes it in that order.
        ''' </summary>
        Public Sub ReadFromXML(ByRef XL As System.Xml.XmlNode)
            Dim V1 As Integer 'variabile locale
            Dim V2 As Integer
            ' Clearing first means a document without a Combinations element, or with -1, leaves
            ' all five arrays as Nothing instead of keeping values from an earlier load.
            Me.NameR = Nothing
            Me.GammaB = Nothing
            Me.GammaS = Nothing
            Me.GammaT = Nothing
            Me.GammaST = Nothing

            For Each x1 As System.Xml.XmlNode In XL.ChildNodes

                Select Case x1.LocalName
                    Case "Name"
                        Me.Name = x1.InnerText
                    Case "Combinations"
                        V1 = x1.InnerText
                        If V1 >= 0 Then
                            ' Plain ReDim, without Preserve, so all rows start empty and are
                            ' filled only from the PileRcomb elements that follow.
                            ReDim Me.NameR(V1)
                            ReDim Me.GammaB(V1)
                            ReDim Me.GammaS(V1)
                            ReDim Me.GammaST(V1)
                            ReDim Me.GammaT(V1)
                        End If
                    Case "OptionUseSoilTypeSet"
                        Me.OptionUseSoilTypeSet = x1.InnerText
                    Case "PileType"
                        Me.PileType = x1.InnerText
                    Case "PileRcomb"
                        For Each x2 As System.Xml.XmlNode In x1.ChildNodes
                            ' The row index comes from the parent's ID attribute. With ID = 2
                            ' every field inside that PileRcomb goes to index 2, which must not
                            ' exceed the Combinations bound read earlier.
                            V2 = (x1.Attributes("ID").Value)
                            Select Case x2.LocalName
                                ' Child elements with names not listed here are ignored, as are
                                ' unknown top-level elements in the outer Select.
                                Case "NameR"
                                    Me.NameR(V2) = x2.InnerText
                                Case "GammaB"
                                    Me.GammaB(V2) = x2.InnerText
                                Case "GammaS"
                                    Me.GammaS(V2) = x2.InnerText
                                Case "GammaT"
                                    Me.GammaT(V2) = x2.InnerText
                                Case "GammaST"
                                    Me.GammaST(V2) = x2.InnerText
                            End Select
                        Next

                End Select

            Next
        End Sub
    End Class
    'per il valori AASHTO
    'PER I PALI
    Partial Public Class Pile_ResistaceFactorsAASHTO
        ''' <summary>
        ''' Written to XML as the Name element.
        ''' </summary>
        Public name As String
        ''' <summary>
        ''' Pile type selectors for the Pile_type argument of the Return_ functions. Each type has
        ''' its own index group below, and the arrays must be sized by the matching Set method.
        ''' </summary>
        Public Const TYPE_DRIVEN As Integer = 0
        Public Const TYPE_DRILLED As Integer = 1
        Public Const TYPE_MICROPILE As Integer = 2


        ''' <summary>
        ''' Indices into TipResist and SideResist after a driven-pile Set method, which sizes those
        ''' arrays to upper bound 6.
        ''' </summary>
        Public Const TYPE_DRIVE_AASHTO_Clay_AlphaMethod As Integer = 0
        Public Const TYPE_DRIVE_AASHTO_Clay_BetaMethod As Integer = 1
        Public Const TYPE_DRIVE_AASHTO_Clay_LamdaMethod As Integer = 2
        Public Const TYPE_DRIVE_AASHTO_Sand_NorlundMethod As Integer = 3
        Public Const TYPE_DRIVE_AASHTO_Sand_SPT_MeyerhofMethod As Integer = 4
        Public Const TYPE_DRIVE_AASHTO_CPT_Method As Integer = 5
        Public Const TYPE_DRIVE_AASHTO_ROCK As Integer = 6


        Public Const TYPE_DRIVE_Block_Clay As Integer = 0

        ''' <summary>
        ''' Indices into UpResist for driven piles; they share the numbers 0 to 6 with the group
        ''' above but address the uplift array.
        ''' </summary>
        Public Const TYPE_DRIVE_Uplift_Single_AlphaMethod As Integer = 0
        Public Const TYPE_DRIVE_Uplift_Single_BetaMethod As Integer = 1
        Public Const TYPE_DRIVE_Uplift_Single_LamdaMethod As Integer = 2
        Public Const TYPE_DRIVE_Uplift_Single_Norlund As Integer = 3
        Public Const TYPE_DRIVE_Uplift_Single_SPT As Integer = 4
        Public Const TYPE_DRIVE_Uplift_Single_CPT As Integer = 5
        Public Const TYPE_DRIVE_Uplift_Single_StaticLoad As Integer = 6


        ''' <summary>
        ''' Indices for drilled piles. The drilled Set methods fill 0 to 3 in TipResist, SideResist
        ''' and UpResist, and only 0 and 1 in UpGroupResist.
        ''' </summary>
        Public Const TYPE_DRILL_AASHTO_Sand As Integer = 0
        Public Const TYPE_DRILL_AASHTO_Clay As Integer = 1
        Public Const TYPE_DRILL_AASHTO_IGM As Integer = 2
        Public Const TYPE_DRILL_AASHTO_Rock As Integer = 3
        Public Const TYPE_DRILL_TEST_COMP As Integer = 4
        Public Const TYPE_DRILL_TEST_UPLIFT As Integer = 5

        ''' <summary>
        ''' Indices for micropiles; the micropile Set methods fill exactly these two entries in each
        ''' array.
        ''' </summary>
        Public Const TYPE_MICROPILE_AASHTO_Soil_BOND As Integer = 0
        Public Const TYPE_MICROPILE_AASHTO_Rock_BOND As Integer = 1


        ''' <summary>
        ''' The meaning of an index depends on which Set method filled the array last, so the same
        ''' index reads different factors for driven, drilled and micropile sets.
        ''' </summary>
        Public TipResist() As Double
        Public SideResist() As Double
        Public UpResist() As Double
        Public UpGroupResist() As Double

        Public Sub New()

        End Sub
        ''' <summary>
        ''' Creates all four arrays with upper bound n, that is n + 1 zeroed entries. The Set
        ''' methods later re-dimension them to their own sizes.
        ''' </summary>
        Public Sub New(ByVal n As Integer)
            Me.RedimensionAll(n)
        End Sub
        ''' <summary>
        ''' Plain ReDim, so any existing values are lost and every entry becomes 0; n is only read.
        ''' </summary>
        Public Sub RedimensionAll(ByRef n As Integer)
            ReDim Me.TipResist(n)
            ReDim Me.SideResist(n)
            ReDim Me.UpResist(n)
            ReDim Me.UpGroupResist(n)
        End Sub
        ''' <summary>
        ''' P2 is replaced by a new instance, so an object the caller passed in is not modified. The
        ''' Side, Tip and Up arrays are then handed to Mod_Math.Array_Copy together with the local
        ''' i.
        ''' </summary>
        Public Sub CopyTo(ByRef P2 As Pile_ResistaceFactorsAASHTO)
            P2 = New Pile_ResistaceFactorsAASHTO

            Dim i As Integer

            Mod_Math.Array_Copy(SideResist, P2.SideResist, i)
            Mod_Math.Array_Copy(TipResist, P2.TipResist, i)
            Mod_Math.Array_Copy(UpResist, P2.UpResist, i)

        End Sub
        'AASHTO values default

        Public Sub SetAASHTO_DrivenPile()
            ' Upper bound 6 matches the largest driven index, TYPE_DRIVE_AASHTO_ROCK.
            ' UpGroupResist is not re-dimensioned here, so it keeps whatever an earlier Set method
            ' left in it.
            ReDim TipResist(6)
            ReDim SideResist(6)
            ReDim UpResist(6)
            'TYPE_DRIVE_AASHTO_Clay_AlphaMethod
            Dim I1 As Integer = 0
            SideResist(I1) = 0.35
            ' For every non-rock method the tip factor equals the side factor, so Return_TipResist
            ' and Return_SideResist give the same value for these indices.
            TipResist(I1) = SideResist(I1)
            'TYPE_DRIVE_AASHTO_Clay_BetaMethod
            I1 = 1
            SideResist(I1) = 0.25
            TipResist(I1) = SideResist(I1)
            'TYPE_DRIVE_AASHTO_Clay_LamdaMethod
            I1 = 2
            SideResist(I1) = 0.4
            TipResist(I1) = SideResist(I1)
            'TYPE_DRIVE_AASHTO_Sand_NorlundMethod
            I1 = 3
            SideResist(I1) = 0.45
            TipResist(I1) = SideResist(I1)
            'TYPE_DRIVE_AASHTO_Sand_SPT_MeyerhofMethod
            I1 = 4
            SideResist(I1) = 0.3
            TipResist(I1) = SideResist(I1)
            'TYPE_DRIVE_AASHTO_CPT_Method

            I1 = 5
            SideResist(I1) = 0.5
            TipResist(I1) = SideResist(I1)

            ' Rock is the one driven entry where tip and side differ: 0 for side and 0.5 for tip.
            I1 = 6
            'TYPE_DRIVE_AASHTO_ROCK
            SideResist(I1) = 0
            TipResist(I1) = 0.5

            'TYPE_DRIVE_Uplift_Single_AlphaMethod
            I1 = 0
            UpResist(I1) = 0.25
            'TYPE_DRIVE_Uplift_Single_BetaMethod
            I1 = 1
            UpResist(I1) = 0.2
            'TYPE_DRIVE_Uplift_Single_LamdaMethod
            I1 = 2
            UpResist(I1) = 0.3
            'TYPE_DRIVE_Uplift_Single_Norlund
            I1 = 3
            UpResist(I1) = 0.35
            'TYPE_DRIVE_Uplift_Single_SPT
            I1 = 4
            UpResist(I1) = 0.25
            'TYPE_DRIVE_Uplift_Single_CPT

            I1 = 5
            UpResist(I1) = 0.4
            I1 = 6
            'TYPE_DRIVE_Uplift_Single_StaticLoad
            UpResist(I1) = 0.6

        End Sub
        ''' <summary>
        ''' Fills the four drilled indices; UpGroupResist gets only two entries, so it has values
        ''' only for sand (0) and clay (1).
        ''' </summary>
        Public Sub SetAASHTO_DrilledPile()
            ReDim TipResist(3)
            ReDim SideResist(3)
            ReDim UpResist(3)
            ReDim UpGroupResist(1)

            'TYPE_DRILL_AASHTO_Clay
            Dim I1 As Integer = 1
            SideResist(I1) = 0.45
            TipResist(I1) = 0.4
            UpResist(I1) = 0.35
            UpGroupResist(I1) = 0.45
            'TYPE_DRILL_AASHTO_Sand
            I1 = 0
            SideResist(I1) = 0.55
            TipResist(I1) = 0.5
            UpResist(I1) = 0.45
            UpGroupResist(I1) = 0.45
            'TYPE_DRILL_AASHTO_IGM
            I1 = 2
            SideResist(I1) = 0.6
            TipResist(I1) = 0.55
            UpResist(I1) = 0.4
            'TYPE_DRILL_AASHTO_Rock
            I1 = 3
            SideResist(I1) = 0.5
            TipResist(I1) = 0.5
            UpResist(I1) = 0.4
        End Sub
        ''' <summary>
        ''' Soil bond has a tip factor of 0, so Return_TipResist gives 0 for any micropile soil type
        ''' other than rock.
        ''' </summary>
        Public Sub SetAASHTO_Micropile()
            ReDim TipResist(1)
            ReDim SideResist(1)
            ReDim UpResist(1)
            ReDim UpGroupResist(1)

            'TYPE_MICROPILE_AASHTO_Soil_BOND
            Dim I1 As Integer = 0
            SideResist(I1) = 0.55
            TipResist(I1) = 0.0
            UpResist(I1) = 0.55
            UpGroupResist(I1) = 0.5
            'TYPE_MICROPILE_AASHTO_Rock_BOND
            I1 = 1
            SideResist(I1) = 0.55
            TipResist(I1) = 0.5
            UpResist(I1) = 0.55
            UpGroupResist(I1) = 0.5
        End Sub

        ''' <summary>
        ''' Divides Su by a unit factor, 2.12 by default or 100 when MyI.UnitSystem is 2 or more.
        ''' Ratios up to 1.5 return 0.55. Above that the value drops by 0.1 per unit of ratio, and
        ''' the ratio is capped at 2.5, so the result never falls below 0.45. Example: Su = 4.24
        ''' with factor 2.12 gives ratio 2.0 and 0.55 - 0.1 * 0.5 = 0.50.
        ''' </summary>
        Public Function AASHTO_Return_alpha_Su_Drilled(ByRef Su As Double, ByRef MyI As MODprojectInfo.ProjectInformation) As Double

            Dim uFactor As Double = 2.12 '1bar->2.12ksf
            If MyI.UnitSystem >= 2 Then uFactor = 100
            If Su / uFactor <= 1.5 Then
                AASHTO_Return_alpha_Su_Drilled = 0.55
            Else
                AASHTO_Return_alpha_Su_Drilled = 0.55 - 0.1 * (Math.Min(Su / uFactor, 2.5) - 1.5)
            End If


        End Function
        ''' <summary>
        ''' Soil code 5 is treated as rock, 1 as clay and 4 as IGM (drilled only); any other code
        ''' takes the sand branch. A Pile_type outside the three constants matches no Case and
        ''' returns 0. The arrays must hold the matching pile-type set, or the index goes out of
        ''' range; for example, driven rock reads index 6, which exists only after a driven Set
        ''' method.
        ''' </summary>
        Public Function Return_SideResist(ByRef sSoilType As Integer, ByRef Pile_type As Integer, ByRef FRSideShearMethod As Integer) As Double

            Select Case Pile_type
                Case TYPE_DRIVEN 'driven
                    If sSoilType = 5 Then 'rock
                        ' With the driven sets in this file this entry is 0, so driven piles in
                        ' rock get no side resistance factor.
                        Return_SideResist = SideResist(6)
                    ElseIf sSoilType = 1 Then 'clay
                        Return_SideResist = SideResist(TYPE_DRIVE_AASHTO_Clay_AlphaMethod)
                    Else
                        Return_SideResist = SideResist(3)
                        ' The second assignment decides the result. With the AASHTO driven
                        ' defaults, method 4 gives SideResist(3) = 0.45, and any other method
                        ' gives SideResist(1) = 0.25.
                        If FRSideShearMethod = TYPE_DRIVE_AASHTO_Sand_SPT_MeyerhofMethod Then Return_SideResist = SideResist(3) Else Return_SideResist = SideResist(1)

                    End If
                Case TYPE_DRILLED 'drilled
                    If sSoilType = 5 Then 'rock
                        Return_SideResist = SideResist(3)
                    ElseIf sSoilType = 1 Then 'clay
                        Return_SideResist = SideResist(1)
                    ElseIf sSoilType = 4 Then 'IGM
                        Return_SideResist = SideResist(2)
                    Else
                        Return_SideResist = SideResist(0)
                    End If
                Case TYPE_MICROPILE

                    Select Case sSoilType
                        Case 5 'rock
                            Return_SideResist = SideResist(1)
                        Case Else
                            Return_SideResist = SideResist(0)
                    End Select
            End Select

        End Function
        ''' <summary>
        ''' Uses the same soil and pile type branching as Return_SideResist but reads UpResist.
        ''' Unmatched pile types return 0.
        ''' </summary>
        Public Function Return_SideResistUplift(ByRef sSoilType As Integer, ByRef Pile_type As Integer, ByRef FRSideShearMethod As Integer) As Double
            Select Case Pile_type
                Case TYPE_DRIVEN 'driven
                    If sSoilType = 5 Then 'rock
                        ' Driven piles in rock return 0 directly, without reading UpResist(6).
                        Return_SideResistUplift = 0
                    ElseIf sSoilType = 1 Then 'clay
                        Return_SideResistUplift = UpResist(TYPE_DRIVE_AASHTO_Clay_AlphaMethod)
                    Else
                        ' With the AASHTO driven defaults this gives 0.35 for method 4 and 0.2 for
                        ' any other method.
                        If FRSideShearMethod = TYPE_DRIVE_AASHTO_Sand_SPT_MeyerhofMethod Then Return_SideResistUplift = UpResist(3) Else Return_SideResistUplift = UpResist(1)
                    End If
                Case TYPE_DRILLED 'drilled
                    If sSoilType = 5 Then 'rock
                        Return_SideResistUplift = UpResist(3)
                    ElseIf sSoilType = 1 Then 'clay
                        Return_SideResistUplift = UpResist(1)
                    ElseIf sSoilType = 4 Then 'IGM
                        Return_SideResistUplift = UpResist(2)
                    Else
                        Return_SideResistUplift = UpResist(0)
                    End If
                Case TYPE_MICROPILE
                    Select Case sSoilType
                        Case 5 'rock
                            Return_SideResistUplift = UpResist(1)
                        Case Else
                            Return_SideResistUplift = UpResist(0)
                    End Select
            End Select
        End Function
        ''' <summary>
        ''' Same branching as Return_SideResist without a method argument. Driven non-clay soil
        ''' always reads index 3, so driven sand under the AASHTO defaults returns 0.45.
        ''' </summary>
        Public Function Return_TipResist(ByRef sSoilType As Integer, ByRef Pile_type As Integer) As Double

            Select Case Pile_type
                Case TYPE_DRIVEN 'driven
                    If sSoilType = 5 Then 'rock
                        Return_TipResist = TipResist(6)
                    ElseIf sSoilType = 1 Then 'clay
                        Return_TipResist = TipResist(TYPE_DRIVE_AASHTO_Clay_AlphaMethod)
                    Else
                        Return_TipResist = TipResist(3)
                    End If
                Case TYPE_DRILLED 'drilled
                    If sSoilType = 5 Then 'rock
                        Return_TipResist = TipResist(3)
                    ElseIf sSoilType = 1 Then 'clay
                        Return_TipResist = TipResist(1)
                    ElseIf sSoilType = 4 Then 'IGM
                        Return_TipResist = TipResist(2)
                    Else
                        Return_TipResist = TipResist(0)
                    End If
                Case TYPE_MICROPILE
                    Select Case sSoilType
                        Case 5 'rock
                            Return_TipResist = TipResist(1)
                        Case Else
                            Return_TipResist = TipResist(0)
                    End Select
            End Select

        End Function
        ''' <summary>
        ''' Writes the same values as SetAASHTO_DrivenPile, entry for entry.
        ''' </summary>
        Public Sub SetAASHTO_DrivenPile_2012()
            ReDim TipResist(6)
            ReDim SideResist(6)
            ReDim UpResist(6)
            'TYPE_DRIVE_AASHTO_Clay_AlphaMethod
            Dim I1 As Integer = 0
            SideResist(I1) = 0.35
            TipResist(I1) = SideResist(I1)
            'TYPE_DRIVE_AASHTO_Clay_BetaMethod
            I1 = 1
            SideResist(I1) = 0.25
            TipResist(I1) = SideResist(I1)
            'TYPE_DRIVE_AASHTO_Clay_LamdaMethod
            I1 = 2
            SideResist(I1) = 0.4
            TipResist(I1) = SideResist(I1)
            'TYPE_DRIVE_AASHTO_Sand_NorlundMethod
            I1 = 3
            SideResist(I1) = 0.45
            TipResist(I1) = SideResist(I1)
            'TYPE_DRIVE_AASHTO_Sand_SPT_MeyerhofMethod
            I1 = 4
            SideResist(I1) = 0.3
            TipResist(I1) = SideResist(I1)
            'TYPE_DRIVE_AASHTO_CPT_Method

            I1 = 5
            SideResist(I1) = 0.5
            TipResist(I1) = SideResist(I1)

            I1 = 6
            'TYPE_DRIVE_AASHTO_ROCK
            SideResist(I1) = 0
            TipResist(I1) = 0.5

            'TYPE_DRIVE_Uplift_Single_AlphaMethod
            I1 = 0
            UpResist(I1) = 0.25
            'TYPE_DRIVE_Uplift_Single_BetaMethod
            I1 = 1
            UpResist(I1) = 0.2
            'TYPE_DRIVE_Uplift_Single_LamdaMethod
            I1 = 2
            UpResist(I1) = 0.3
            'TYPE_DRIVE_Uplift_Single_Norlund
            I1 = 3
            UpResist(I1) = 0.35
            'TYPE_DRIVE_Uplift_Single_SPT
            I1 = 4
            UpResist(I1) = 0.25
            'TYPE_DRIVE_Uplift_Single_CPT

            I1 = 5
            UpResist(I1) = 0.4
            I1 = 6
            'TYPE_DRIVE_Uplift_Single_StaticLoad
            UpResist(I1) = 0.6

        End Sub
        ''' <summary>
        ''' Matches SetAASHTO_DrilledPile except for the rock side factor, which is 0.55 instead of
        ''' 0.5.
        ''' </summary>
        Public Sub SetAASHTO_DrilledPile_2012()
            ReDim TipResist(3)
            ReDim SideResist(3)
            ReDim UpResist(3)
            ReDim UpGroupResist(1)

            'TYPE_DRILL_AASHTO_Clay
            Dim I1 As Integer = 1
            SideResist(I1) = 0.45
            TipResist(I1) = 0.4
            UpResist(I1) = 0.35
            UpGroupResist(I1) = 0.45
            'TYPE_DRILL_AASHTO_Sand
            I1 = 0
            SideResist(I1) = 0.55
            TipResist(I1) = 0.5
            UpResist(I1) = 0.45
            UpGroupResist(I1) = 0.45
            'TYPE_DRILL_AASHTO_IGM
            I1 = 2
            SideResist(I1) = 0.6
            TipResist(I1) = 0.55
            UpResist(I1) = 0.4
            'TYPE_DRILL_AASHTO_Rock
            I1 = 3
            SideResist(I1) = 0.55
            TipResist(I1) = 0.5
            UpResist(I1) = 0.4
        End Sub
        ''' <summary>
        ''' Writes the same values as SetAASHTO_Micropile.
        ''' </summary>
        Public Sub SetAASHTO_Micropile_2012()
            ReDim TipResist(1)
            ReDim SideResist(1)
            ReDim UpResist(1)
            ReDim UpGroupResist(1)

            'TYPE_MICROPILE_AASHTO_Soil_BOND
            Dim I1 As Integer = 0
            SideResist(I1) = 0.55
            TipResist(I1) = 0.0
            UpResist(I1) = 0.55
            UpGroupResist(I1) = 0.5
            'TYPE_MICROPILE_AASHTO_Rock_BOND
            I1 = 1
            SideResist(I1) = 0.55
            TipResist(I1) = 0.5
            UpResist(I1) = 0.55
            UpGroupResist(I1) = 0.5
        End Sub
        ''' <summary>
        ''' Uses 0.4 for side and tip on every non-rock driven index and 0.3 uplift on indices 0 to
        ''' 5. Rock keeps side 0 and tip 0.4, and index 6 of UpResist is 0.4.
        ''' </summary>
        Public Sub SetCanadian_Driven_NBCC2005()
            ReDim TipResist(6)
            ReDim SideResist(6)
            ReDim UpResist(6)
            'TYPE_DRIVE_AASHTO_Clay_AlphaMethod

            Dim I1 As Integer = 0
            SideResist(I1) = 0.4
            TipResist(I1) = SideResist(I1)
            I1 = 1
            'TYPE_DRIVE_AASHTO_Clay_BetaMethod
            SideResist(I1) = 0.4
            TipResist(I1) = SideResist(I1)
            'TYPE_DRIVE_AASHTO_Clay_LamdaMethod
            I1 = 2
            SideResist(I1) = 0.4
            TipResist(I1) = SideResist(I1)
            'TYPE_DRIVE_AASHTO_Sand_NorlundMethod
            I1 = 3
            SideResist(I1) = 0.4
            TipResist(I1) = SideResist(I1)
            'TYPE_DRIVE_AASHTO_Sand_SPT_MeyerhofMethod
            I1 = 4
            SideResist(I1) = 0.4
            TipResist(I1) = SideResist(I1)
            'TYPE_DRIVE_AASHTO_CPT_Method

            I1 = 5
            SideResist(I1) = 0.4
            TipResist(I1) = SideResist(I1)

            I1 = 6
            'TYPE_DRIVE_AASHTO_ROCK
            SideResist(I1) = 0
            TipResist(I1) = 0.4

            'TYPE_DRIVE_Uplift_Single_AlphaMethod
            I1 = 0
            UpResist(I1) = 0.3
            'TYPE_DRIVE_Uplift_Single_BetaMethod
            I1 = 1
            UpResist(I1) = 0.3
            'TYPE_DRIVE_Uplift_Single_LamdaMethod
            I1 = 2
            UpResist(I1) = 0.3
            'TYPE_DRIVE_Uplift_Single_Norlund
            I1 = 3
            UpResist(I1) = 0.3
            'TYPE_DRIVE_Uplift_Single_SPT
            I1 = 4
            UpResist(I1) = 0.3
            'TYPE_DRIVE_Uplift_Single_CPT

            I1 = 5
            UpResist(I1) = 0.3
            I1 = 6
            'TYPE_DRIVE_Uplift_Single_StaticLoad
            UpResist(I1) = 0.4

        End Sub
        ''' <summary>
        ''' Uses 0.4 for side and tip and 0.3 uplift for all four drilled soil indices;
        ''' UpGroupResist differs by soil, 0.3 for sand and 0.4 for clay.
        ''' </summary>
        Public Sub SetCanadian_DrilledPile_NBCC2005()
            ReDim TipResist(3)
            ReDim SideResist(3)
            ReDim UpResist(3)
            ReDim UpGroupResist(1)

            'TYPE_DRILL_AASHTO_Clay
            Dim I1 As Integer = 1
            SideResist(I1) = 0.4
            TipResist(I1) = 0.4
            UpResist(I1) = 0.3
            UpGroupResist(I1) = 0.4
            'TYPE_DRILL_AASHTO_Sand
            I1 = 0
            SideResist(I1) = 0.4
            TipResist(I1) = 0.4
            UpResist(I1) = 0.3
            UpGroupResist(I1) = 0.3
            'TYPE_DRILL_AASHTO_IGM
            I1 = 2
            SideResist(I1) = 0.4
            TipResist(I1) = 0.4
            UpResist(I1) = 0.3
            'TYPE_DRILL_AASHTO_Rock
            I1 = 3
            SideResist(I1) = 0.4
            TipResist(I1) = 0.4
            UpResist(I1) = 0.3

        End Sub
        ''' <summary>
        ''' Same layout as the other micropile sets: soil bond has tip 0 and rock bond has tip 0.4.
        ''' Uplift and group uplift are 0.3 for both.
        ''' </summary>
        Public Sub SetCANADIAN_Micropile_NBCC2005()
            ReDim TipResist(1)
            ReDim SideResist(1)
            ReDim UpResist(1)
            ReDim UpGroupResist(1)

            'TYPE_MICROPILE_AASHTO_Soil_BOND
            Dim I1 As Integer = 0
            SideResist(I1) = 0.4
            TipResist(I1) = 0.0
            UpResist(I1) = 0.3
            UpGroupResist(I1) = 0.3
            'TYPE_MICROPILE_AASHTO_Rock_BOND
            I1 = 1
            SideResist(I1) = 0.4
            TipResist(I1) = 0.4
            UpResist(I1) = 0.3
            UpGroupResist(I1) = 0.3
        End Sub
        'aggiunto WriteToXML
        Public Sub WriteToXML(ByRef x As System.Xml.XmlWriter, Optional ByRef ID As String = "ALL")
            x.WriteStartElement("PileResistanceFactors")
            x.WriteAttributeString("ID", ID)
            Dim NV As Integer = -1
            If Not Me.TipResist Is Nothing Then
                ' TipResist sets the row count, so SideResist and UpResist must be at least as
                ' long; every Set method in this class sizes the three equally.
                NV = Me.TipResist.GetUpperBound(0)
            End If
            x.WriteElementString("Name", Me.name)
            x.WriteElementString("Combinations", NV)
            If NV >= 0 Then
                For i As Integer = 0 To NV
                    x.WriteStartElement("ResistanceFactors")
                    x.WriteAttributeString("ID", i)
                    x.WriteElementString("TipResist", Me.TipResist(i))
                    x.WriteElementString("SideResist", Me.SideResist(i))
                    x.WriteElementString("UpResist", Me.UpResist(i))
                    ' The bound check lets UpGroupResist be shorter than the other arrays, or
                    ' absent, without failing; rows past its end simply omit the element.
                    If Me.UpGroupResist IsNot Nothing AndAlso i <= Me.UpGroupResist.GetUpperBound(0) Then
                        x.WriteElementString("UpGroupResist", Me.UpGroupResist(i))
                    End If
                    x.WriteEndElement()
                Next
            End If
            x.WriteEndElement()
        End Sub

    End Class

End Module
