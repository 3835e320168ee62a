' Loads a retaining-wall definition from XML into the RT_Wall fields, adds piles to the wall's
' footing, and refreshes helical plate positions. ReadXML goes through the child elements of one
' node and sends each to its field by element name. Scalar values are converted in place, and
' repeated groups (coordinates, rebars, piles, infill zones, blocks) are rebuilt from nested
' elements or passed to list readers on other types. AddPile builds a new pile, either by copying
' the last one or from defaults, and must receive the project so the unit system and detailed
' section can be resolved.
Partial Module MOD_RT_WALL
    Partial Public Class RT_Wall

        Public Sub ReadXML(ByRef wn As Xml.XmlNode)
            ' Elements are matched by LocalName, so namespace prefixes are ignored. Unknown
            ' elements are skipped, and fields with no matching element keep their current values.
            For Each xx As Xml.XmlNode In wn.ChildNodes
                Select Case xx.LocalName
                    ' These assignments give InnerText straight to typed fields and depend on VB
                    ' implicit conversion, so text that does not parse throws at that element.
                    Case "Name" : Name = xx.InnerText
                    Case "Type" : Type = xx.InnerText
                    Case "B" : B = xx.InnerText
                    Case "H" : H = xx.InnerText
                    Case "IboTR" : IboTR = xx.InnerText
                    Case "iKey1" : iKey1 = xx.InnerText
                    Case "iKey2" : iKey2 = xx.InnerText
                    Case "iTopL" : iTopL = xx.InnerText
                    Case "iTopR" : iTopR = xx.InnerText
                    Case "Th" : Th = xx.InnerText
                    Case "Tk" : Tk = xx.InnerText
                    Case "Ts" : Ts = xx.InnerText
                    Case "Tt" : Tt = xx.InnerText
                    Case "UseBackSlope" : UseBackSlope = xx.InnerText
                    Case "UseFrontSlope" : UseFrontSlope = xx.InnerText
                    Case "UseKey" : UseKey = xx.InnerText
                    Case "Xh" : Xh = xx.InnerText
                    Case "Xk" : Xk = xx.InnerText
                    Case "Xs" : Xs = xx.InnerText
                    Case "Xt" : Xt = xx.InnerText
                    Case "Yk" : Yk = xx.InnerText
                    Case "Ys" : Ys = xx.InnerText
                    Case "REB_Shring" : MOD_Concrete.ReadRebarXML(xx, REB_Shrink)
                    Case "REB_ShrinkAS" : REB_ShrinkAS = CDbl(xx.InnerText)
                    Case "GeneralType" : GeneralType = CInt(xx.InnerText)
                    Case "Sact" : Sact = CDbl(xx.InnerText)
                    Case "SpaceH" : SpaceH = CDbl(xx.InnerText)
                    Case "Spass" : Spass = CDbl(xx.InnerText)
                    Case "WidthH" : WidthH = CDbl(xx.InnerText)
                    Case "AbutmentWidth" : AbutmentWidth = CDbl(xx.InnerText)
                    Case "UseCap" : UseCap = CBool(xx.InnerText)
                    Case "h1_cap" : h1_cap = CDbl(xx.InnerText)
                    Case "h2_cap" : h2_cap = CDbl(xx.InnerText)
                    Case "L1_cap" : L1_cap = CDbl(xx.InnerText)
                    Case "L2_cap" : L2_cap = CDbl(xx.InnerText)
                    Case "CopeTop" : CopeTop = CBool(xx.InnerText)
                    Case "Hcope" : Hcope = CDbl(xx.InnerText)
                    Case "AngleCope" : AngleCope = CDbl(xx.InnerText)
                    Case "Coordinates"
                        ' The old polygon is dropped first, so a Coordinates element with no
                        ' Points child leaves x and y as Nothing.
                        x = Nothing : y = Nothing
                        ' Np is the upper bound written in the file, and ip starts at -1 so the
                        ' first Point lands at index 0.
                        Dim Np As Integer = -1, ip As Integer = -1
                        For Each xy As Xml.XmlNode In xx.ChildNodes
                            Select Case xy.LocalName
                                Case "Points"
                                    Np = CInt(xy.InnerText)
                                    If Np >= 0 Then
                                        ' ReDim with upper bound Np gives Np+1 slots. For example,
                                        ' Points=3 allows indices 0 to 3, so four Point elements.
                                        ReDim x(Np)
                                        ReDim y(Np)
                                    End If
                                ' A Points element must come before any Point element, and the
                                ' count of Point elements must not exceed Np+1, otherwise the
                                ' array writes below fail.
                                Case "Point"
                                    ip += 1
                                    For Each xp As Xml.XmlNode In xy.ChildNodes
                                        Select Case xp.LocalName
                                            Case "x"
                                                ' A Point without an x or y child keeps 0 at that
                                                ' index, the default that ReDim leaves.
                                                x(ip) = CDbl(xp.InnerText)
                                            Case "y"
                                                y(ip) = CDbl(xp.InnerText)
                                        End Select
                                    Next
                            End Select
                        Next
                    Case "Rebars"
                        ' Only REB is reset here; the parallel REB_C, REB_N, REB_S, REB_Use and
                        ' REB_Ast arrays are resized only when a Points element appears.
                        REB = Nothing
                        Dim Np As Integer = -1, ip As Integer = -1
                        For Each xy As Xml.XmlNode In xx.ChildNodes
                            Select Case xy.LocalName
                                Case "Points"
                                    Np = CInt(xy.InnerText)
                                    If Np >= 0 Then
                                        ' All six rebar arrays share upper bound Np, so index ip
                                        ' refers to the same rebar layer in each of them.
                                        ReDim REB(Np)
                                        ReDim REB_C(Np)
                                        ReDim REB_N(Np)
                                        ReDim REB_S(Np)
                                        ReDim REB_Use(Np)
                                        ReDim REB_Ast(Np)
                                    End If
                                Case "REB"
                                    ' As with coordinates, each REB element moves ip forward by
                                    ' one, so layers are stored in document order from index 0.
                                    ip += 1
                                    For Each xp As Xml.XmlNode In xy.ChildNodes
                                        Select Case xp.LocalName
                                            Case "Rebar_steel"
                                                ' The steel definition is read into the slot
                                                ' REB(ip), which must already exist through the
                                                ' earlier ReDim.
                                                MOD_Concrete.ReadRebarXML(xp, REB(ip))
                                            Case "REB_C"
                                                REB_C(ip) = CDbl(xp.InnerText)
                                            Case "REB_N"
                                                REB_N(ip) = CDbl(xp.InnerText)
                                            Case "REB_S"
                                                REB_S(ip) = CDbl(xp.InnerText)
                                            Case "REB_Use"
                                                REB_Use(ip) = CBool(xp.InnerText)
                                            Case "REB_Ast"
                                                REB_Ast(ip) = CDbl(xp.InnerText)
                                        End Select
                                    Next
                            End Select
                        Next
                    Case "UseStem" : UseStem = CBool(xx.InnerText)
                    Case "UseToe" : UseToe = CBool(xx.InnerText)
                    Case "DrainBackFace" : DrainBackFace = CBool(xx.InnerText)
                    Case "UseHeel" : UseHeel = CBool(xx.InnerText)
                    Case "UseDriveAtBackEdge" : UseDriveAtBackEdge = CBool(xx.InnerText)
                    Case "ConcSteelIndex" : ConcSteelIndex = CInt(xx.InnerText)
                    Case "ConcMatIndex" : ConcMatIndex = CInt(xx.InnerText)
                    Case "useUserPTS" : useUserPTS = CBool(xx.InnerText)
                    ' Coordinate list, pile list, infill zone and block elements are handed to
                    ' readers on their own types, which fill the existing collection references.
                    Case "UserPT" : ReadDpointListFromXML(xx, UserPT)
                    Case "PilesAreFixed" : PilesAreFixed = CBool(xx.InnerText)
                    Case "FootingPiles" : FootingPile.ReadXMLlist(xx, Piles)
                    Case "Quay_Nx" : Quay_Nx = CInt(xx.InnerText)
                    Case "Quay_Ny" : Quay_Ny = CInt(xx.InnerText)
                    Case "Quay_TwallExternal" : Quay_TwallExternal = CDbl(xx.InnerText)
                    Case "Quay_TwallInternal" : Quay_TwallInternal = CDbl(xx.InnerText)
                    Case "Quay_Tceiling" : Quay_Tceiling = CDbl(xx.InnerText)
                    Case "Quay_Tfloor" : Quay_Tfloor = CDbl(xx.InnerText)
                    Case "InfillZones" : InfillZone.ReadXMLlist(xx, InfillZones)
                    Case "Blocks" : SegmentalBlock.ReadXMLlist(xx, Blocks)
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Only piles flagged as helical regenerate their plate positions from the given anchor
        ''' array; other piles are left as they are.
        ''' </summary>
        Public Sub UpdatePlatePositions(ByRef HelicalAnchors() As Helical_Anchor)
            For Each p2 As FootingPile In Piles
                If p2.pile.isHelical Then p2.pile.GeneratePlatePositions(HelicalAnchors)
            Next
        End Sub
        Public Sub AddPile(ByRef P3 As Project3D_Deep)
            Dim P2 As New FootingPile()
            ' i indexes the last existing pile, or is -1 when the list is empty.
            Dim i As Integer = Piles.Count - 1
            ' Because + binds tighter than &, the name is "P" followed by Count+1. For example,
            ' with two piles i=1 and the name is "P3".
            P2.Pile.Name = "P" & i + 2
            P2.Pile.Type = PileType.Discrete
            P2.Pile.isHelical = False
            P2.Pile.Angle = 90
            If Piles.Count > 0 Then
                ' With existing piles, the last one is passed to Copy with P2, and the name is set
                ' again afterwards so the new pile keeps its own sequential name.
                Piles(i).Copy(P2)
                P2.Pile.Name = "P" & i + 2
            Else
                ' For the first pile, one length section of dz is created and used as Lfix. dz is
                ' 30, or 10 when UnitSystem is greater than eUNIT_SYSTEM.US.
                Dim dz As Double = 30.0#
                If P3.GeneralInfo.UnitSystem > eUNIT_SYSTEM.US Then dz = 10
                Dim li As New Lsection(dz, 0)
                li.dL = dz
                P2.Pile.Li.Add(li)
                P2.Pile.Lfix = dz
            End If
            ' The detailed section is reset against the project only after the geometry is final,
            ' and the pile is added to the list last.
            P2.ResetDetailedSection(P3)
            Piles.Add(P2)
        End Sub

    End Class
End Module
