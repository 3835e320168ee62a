' Serializes retaining walls to XML and builds wall lists back from XML nodes, and also measures
' the length of a wall's base from its profile. WriteXMLlist wraps a list in one named element and
' calls WriteToXML once per wall, numbering them from zero. ReadXMLlist empties the target list,
' then creates one wall for each RT_Wall node and fills it through ReadXML. ReturnWallBase reads
' the profile arrays x and RL, which WriteToXML also writes out under Coordinates.
Imports System.Xml.Serialization
Imports System.IO
Imports VALRANO.MOD_SHANSEP
Imports DeepEx

Partial Module MOD_RT_WALL
    Partial Public Class RT_Wall

        '' PROFILO GENERALE DEL MURO (va letto in senso antiorario)

        'SE SI VUOLE CREARE UNA ARMAUTRA CON DUE FILE DI FERRI LA PRIMA LINEA DEVE ESSERE ORIZZONTALE

        ''LEGACY PROPRIETA' MURO

        '' QUI SOTTO SOLO PER MURI CON CAISSONS
        ''QUI SOTTO MURI TIRANTATI (ANCHORED QUAY WALL)

        '' QUI SOTTO CAP
        ''NEW PROPRTY FOR SEGMENTAL GRAVITY WALLS

        '' DIMENSIONI DEI BLOCKS E RELATIVE ARMATURE PER I MURI SEGMENTALI

        Public Function ReturnWallBase(ByRef BETAWALLrad As Double) As Double
            '' RESTITUISCE LA LUNGHEZZA DELLA BASE DEL MURO CHE E UGUALE IN UN MURO AD LAESSENDO LA AA A ZERO
            Dim X0max As Double
            ' The span is measured from the first profile point, so points to its left never widen
            ' the base. Precondition: x holds at least one element and at least as many elements
            ' as RL.
            X0max = x(0)
            ' Only RL entries whose IsAtBot array exists and has True as its first element count
            ' as base points. If none qualify, the result is 0.
            For i As Integer = RL.GetUpperBound(0) To 0 Step -1
                If RL(i).IsAtBot IsNot Nothing Then
                    If RL(i).IsAtBot(0) = True Then
                        X0max = Math.Max(X0max, x(i))
                    End If
                End If
            Next i
            ' Example: x(0)=0 and the base points are at x=3 and x=5, so the result is 5. With
            ' BETAWALLrad=0.5 it becomes 5/cos(0.5), about 5.70, which is the length along the
            ' tilted base.
            ReturnWallBase = Math.Abs(X0max - x(0))
            If BETAWALLrad <> 0 Then ReturnWallBase *= 1 / Math.Abs(Math.Cos(BETAWALLrad))
        End Function
        ''' <summary>
        ''' GENNAME is the name given to the wrapping element. Each wall's ID is its index in L,
        ''' turned into a string.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef w As Xml.XmlWriter, ByRef GENNAME As String, ByRef L As List(Of RT_Wall))
            'genname e il nome della lista <userDesign> per inviduare questa lista
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", "list")
            Dim cont As Integer = -1
            For Each M As RT_Wall In L
                cont = cont + 1
                M.WriteToXML(w, cont)
            Next
            w.WriteEndElement()
        End Sub
        Public Shared Sub ReadXMLlist(ByRef wn As Xml.XmlNodeList, ByRef L As List(Of RT_Wall))
            ' The list is emptied first, so whatever it held before is replaced and not merged.
            L.Clear()
            Dim cont As Integer = -1
            ' Child nodes with any other local name are skipped. They do not advance the counter,
            ' so default names run RT Wall 0, RT Wall 1 and so on with no gaps.
            For Each node As Xml.XmlNode In wn
                Dim tmpstring As String = node.LocalName
                Select Case tmpstring
                    Case "RT_Wall"
                        Dim UD As New RT_Wall
                        cont += 1
                        ' The default name is set before ReadXML runs on the node.
                        UD.Name = "RT Wall " & cont
                        UD.ReadXML(node)
                        L.Add(UD)

                End Select
            Next node
        End Sub
        ''' <summary>
        ''' XmlWriter.WriteElementString takes strings, so numeric and boolean members are converted
        ''' implicitly. A reader must therefore parse each value back from its text.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As Xml.XmlWriter, ByRef ID As String)
            w.WriteStartElement("RT_Wall")
            w.WriteAttributeString("ID", ID)
            'GENERALI--------------------
            w.WriteElementString("Name", Name)
            w.WriteElementString("Type", Type)
            w.WriteElementString("B", B)
            w.WriteElementString("H", H)
            w.WriteElementString("IboTR", IboTR)
            w.WriteElementString("iKey1", iKey1)
            w.WriteElementString("iKey2", iKey2)
            w.WriteElementString("iTopL", iTopL)
            w.WriteElementString("iTopR", iTopR)
            w.WriteElementString("Th", Th)
            w.WriteElementString("Tk", Tk)
            w.WriteElementString("Ts", Ts)
            w.WriteElementString("Tt", Tt)
            w.WriteElementString("UseBackSlope", UseBackSlope)
            w.WriteElementString("UseFrontSlope", UseFrontSlope)
            w.WriteElementString("UseKey", UseKey)
            w.WriteElementString("Xh", Xh)
            w.WriteElementString("Xk", Xk)
            w.WriteElementString("Xs", Xs)
            w.WriteElementString("Xt", Xt)
            w.WriteElementString("Yk", Yk)
            w.WriteElementString("Ys", Ys)
            'armatura di ritiro globale
            MOD_Concrete.WriteRebarToXML(w, "REB_Shrink", REB_Shrink, "REB_Shrink")
            w.WriteElementString("REB_ShrinkAS", REB_ShrinkAS)
            w.WriteElementString("GeneralType", GeneralType)
            w.WriteElementString("Sact", Sact)
            w.WriteElementString("SpaceH", SpaceH)
            w.WriteElementString("Spass", Spass)
            w.WriteElementString("WidthH", WidthH)
            w.WriteElementString("AbutmentWidth", AbutmentWidth)
            w.WriteElementString("UseCap", UseCap)
            w.WriteElementString("h1_cap", h1_cap)
            w.WriteElementString("h2_cap", h2_cap)
            w.WriteElementString("L1_cap", L1_cap)
            w.WriteElementString("L2_cap", L2_cap)
            w.WriteElementString("CopeTop", CopeTop)
            w.WriteElementString("Hcope", Hcope)
            w.WriteElementString("AngleCope", AngleCope)
            'SEZIONE CHE SCRIVE IL MURO DECRITTO COME UNA POLYLINEA
            Dim number As Integer
            ' number is the upper bound, not the count: 3 points are stored as 2, and -1 means no
            ' coordinates at all. The ID attribute and the Points element both carry this value.
            If (x Is Nothing) Then number = -1 Else number = x.GetUpperBound(0)
            w.WriteStartElement("Coordinates")
            w.WriteAttributeString("ID", number)
            w.WriteElementString("Points", number)
            If number >= 0 Then
                For i As Integer = 0 To number Step 1
                    w.WriteStartElement("Point")
                    w.WriteAttributeString("ID", i)
                    w.WriteElementString("x", x(i))
                    ' y is read with the same index as x, so y must have at least as many elements
                    ' as x.
                    w.WriteElementString("y", y(i))
                    w.WriteEndElement() 'point 
                Next i
            End If
            w.WriteEndElement() 'coordinate
            ' The rebar layers use the same upper-bound convention. REB, REB_C, REB_N, REB_S,
            ' REB_Use and REB_Ast are parallel arrays read at the same index, so each one must be
            ' at least as long as REB.
            If REB Is Nothing Then number = -1 Else number = REB.GetUpperBound(0)
            w.WriteStartElement("Rebars")
            w.WriteAttributeString("ID", number)
            Try
                w.WriteElementString("Points", number)
                If number >= 0 Then
                    For i As Integer = 0 To number Step 1
                        w.WriteStartElement("REB")
                        w.WriteAttributeString("ID", i)
                        ' The layer index i is passed as the name argument, and the values that
                        ' follow are written inside the same REB element.
                        MOD_Concrete.WriteRebarToXML(w, i, REB(i), "Rebar_steel")
                        w.WriteElementString("REB_C", REB_C(i))
                        w.WriteElementString("REB_N", REB_N(i))
                        w.WriteElementString("REB_S", REB_S(i))
                        w.WriteElementString("REB_Use", REB_Use(i))
                        w.WriteElementString("REB_Ast", REB_Ast(i))

                        w.WriteEndElement() 'point 
                    Next i
                End If
            Catch ex As Exception

            End Try

            w.WriteEndElement() 'Reabars
            w.WriteElementString("UseStem", UseStem)
            w.WriteElementString("UseToe", UseToe)
            w.WriteElementString("DrainBackFace", DrainBackFace)
            w.WriteElementString("UseHeel", UseHeel)
            w.WriteElementString("UseDriveAtBackEdge", UseDriveAtBackEdge)
            w.WriteElementString("ConcSteelIndex", ConcSteelIndex)
            w.WriteElementString("ConcMatIndex", ConcMatIndex)
            w.WriteElementString("useUserPTS", useUserPTS)
            ' The user points, the piles, the infill zones and the segmental blocks are each
            ' written by their own helper inside this wall's element, in this fixed order.
            MOD_XML.WriteDpointListToXML(w, UserPT, "UserPT", "user")
            w.WriteElementString("GeneralType", GeneralType)
            w.WriteElementString("PilesAreFixed", PilesAreFixed)
            FootingPile.WriteXMLlist(w, Piles, "All", "FootingPiles")
            w.WriteElementString("Quay_Nx", Quay_Nx)
            w.WriteElementString("Quay_Ny", Quay_Ny)
            w.WriteElementString("Quay_TwallExternal", Quay_TwallExternal)
            w.WriteElementString("Quay_TwallInternal", Quay_TwallInternal)
            w.WriteElementString("Quay_Tceiling", Quay_Tceiling)
            w.WriteElementString("Quay_Tfloor", Quay_Tfloor)
            InfillZone.WriteXMLlist(w, InfillZones, "InfillZones")
            SegmentalBlock.WriteXMLlist(w, Blocks, "Blocks")

            ' This closes the RT_Wall element opened at the top of the method, so everything
            ' written above stays nested inside it.
            w.WriteEndElement() 'start element
        End Sub

    End Class

End Module
