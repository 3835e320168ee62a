' Rebuilds a Wall from an XML element by walking its child elements once and picking the target
' field from each element's local name. Plain values are converted from the element text with
' CInt, CDbl or CBool and assigned directly. Nested parts such as lagging settings, sheet piles,
' beams and concrete sections are handed their own element to parse. The Diaphragms and UserBeams
' blocks need their Number child to come before their items so that the array exists before it is
' filled. Element names that match no case are skipped, and fields with no matching element keep
' the values they had before the call.
Imports System.Math
Imports VALRANO.MOD_ConcreteSections
Imports VALRANO.MOD_BoxSheetPiles
Imports VALRANO.MOD_Walls.Wall
Imports VALRANO.MOD_Lagging
Imports VALRANO.MOD_VidriosSheetPiles
Imports VALRANO.MOD_SteelBeams
Imports VALRANO.MOD_VinylSheetPiles

Partial Module MOD_Walls
    Partial Public Class Wall
        ''' <summary>
        ''' Fields are set in the order their elements appear. If the same name appears twice, the
        ''' later one wins. CInt, CDbl and CBool parse text using the current culture and throw on
        ''' text they cannot convert. Such a throw stops the read partway, and fields read before it
        ''' stay changed.
        ''' </summary>
        Public Sub ReadFromXML(ByRef wn As Xml.XmlNode)
            For Each node As Xml.XmlNode In wn.ChildNodes
                Select Case node.LocalName
                    Case "ID" : ID = CInt(node.InnerText)
                    Case "Tag" : Tag = node.InnerText
                    Case "Lag_Settings"
                        ' A new settings object is created each time, so no values from an earlier
                        ' settings instance survive into the new one.
                        Lag_Settings = New LaggingAnalysisSettings
                        Lag_Settings.ReadXML(node)
                    Case "Name" : Name = node.InnerText
                    Case "WallType" : WallType = node.InnerText
                    Case "PileType" : PileType = node.InnerText
                    Case "WallTypeClassIndex" : WallTypeClassIndex = node.InnerText
                    Case "PipeIsCustom" : PipeIsCustom = CBool(node.InnerText)
                    Case "PipesIncludeConcreteCap" : PipesIncludeConcreteCap = CBool(node.InnerText)
                    Case "Lb" : Lb = CDbl(node.InnerText)
                    Case "W" : W = CDbl(node.InnerText)
                    Case "S" : S = CDbl(node.InnerText)
                    Case "Swater" : Swater = CDbl(node.InnerText)
                    Case "Fc" : Fc = CDbl(node.InnerText)
                    Case "Econc" : Econc = CDbl(node.InnerText)
                    Case "FyRebar" : FyRebar = CDbl(node.InnerText)
                    Case "Esteel" : Esteel = CDbl(node.InnerText)
                    Case "FySteel" : FySteel = CDbl(node.InnerText)
                    Case "vP" : vP = CDbl(node.InnerText)
                    Case "Spass" : Spass = CDbl(node.InnerText)
                    Case "Sact" : Sact = CDbl(node.InnerText)
                    Case "PileOffset" : PileOffset = CDbl(node.InnerText)
                    Case "PileOffsetRigidBehavior" : PileOffsetRigidBehavior = CBool(node.InnerText)
                    Case "PileOffsetStiffnessFactor" : PileOffsetStiffnessFactor = CDbl(node.InnerText)
                    Case "UsePileOffset" : UsePileOffset = CBool(node.InnerText)
                    Case "gSteel" : gSteel = CDbl(node.InnerText)
                    Case "gConc" : gConc = CDbl(node.InnerText)
                    Case "UseReinforcement" : UseReinforcement = CBool(node.InnerText)
                    Case "UsePlainConcrete" : UsePlainConcrete = CBool(node.InnerText)
                    Case "FcTP" : FcTP = CDbl(node.InnerText)
                    Case "FillWConcrete" : FillWConcrete = CBool(node.InnerText)
                    Case "UseCover" : UseCover = CBool(node.InnerText)
                    Case "UsePipeThread" : UsePipeThread = CBool(node.InnerText)
                    Case "ThreadReduce" : ThreadReduce = CDbl(node.InnerText)
                    Case "ConcreteEffectI" : ConcreteEffectI = CDbl(node.InnerText)
                    Case "LxUnbraced_Subgrade" : LxUnbraced_Subgrade = CDbl(node.InnerText)
                    Case "ConcMatIndex" : ConcMatIndex = CInt(node.InnerText)
                    Case "ConcSteelIndex" : ConcSteelIndex = CInt(node.InnerText)
                    Case "SteelMatIndex" : SteelMatIndex = CInt(node.InnerText)
                    Case "UnreinforcedConcMatIndex" : UnreinforcedConcMatIndex = CInt(node.InnerText)
                    Case "TimberMatIndex" : TimberMatIndex = CInt(node.InnerText)
                    Case "UseGFRP" : UseGFRP = CBool(node.InnerText)
                    Case "GFRPmatIndex" : GFRPmatIndex = CInt(node.InnerText)
                    ' Sheet and CombinedSheet go through the same sheet-pile reader, which takes
                    ' the node first and the target second. The beam reader on the next line takes
                    ' its arguments the other way round.
                    Case "Sheet" : ReadSheetPileXML(node, Sheet)
                    Case "Beam" : ReadSteelBeamFromXML(Beam, node)
                    Case "CombinedSheet" : ReadSheetPileXML(node, CombinedSheet)
                    Case "CombinedSheetData" : ReadCombinedSheetPileXML(node, CombinedSheetData)
                    Case "MyBoxSheet"
                        ' As with the lagging settings, the box sheet pile is replaced rather than
                        ' updated in place.
                        MyBoxSheet = New BoxSheetPile
                        MyBoxSheet.ReadXML(node)
                    Case "UseDoubleChannel" : UseDoubleChannel = CBool(node.InnerText)
                    Case "ChannelOffset" : ChannelOffset = CDbl(node.InnerText)
                    Case "SP_ClaysIgnore" : SP_ClaysIgnore = CBool(node.InnerText)
                    Case "SP_ClaysM" : SP_ClaysM = CDbl(node.InnerText)
                    Case "Secant_EmptyPile_Different" : Secant_EmptyPile_Different = CBool(node.InnerText)
                    Case "Secant_EmptyPile_Size" : Secant_EmptyPile_Size = CDbl(node.InnerText)
                    Case "Secant_MultipleEmptyPiles" : Secant_MultipleEmptyPiles = CBool(node.InnerText)
                    Case "Secant_NemptyPiles" : Secant_NemptyPiles = CInt(node.InnerText)
                    Case "UseMultipleSlabs" : UseMultipleSlabs = CBool(node.InnerText)
                    Case "LslabSection" : ReadDoubleArrayFromXML(node, Lslabsection)
                    Case "Diaphragms"
                        ' The index starts at -1 so that the first Concrete_Section increments it
                        ' to slot 0.
                        Dim I As Integer = -1
                        For Each subNode As Xml.XmlNode In node.ChildNodes
                            Select Case subNode.LocalName
                                Case "Number"
                                    Dim N As Integer = CInt(subNode.InnerText)
                                    If N >= 0 Then
                                        ' ReDim gives an upper bound of N, so the array holds N+1
                                        ' slots. For example, Number = 2 makes slots 0, 1 and 2,
                                        ' enough for three Concrete_Section elements.
                                        ReDim Diaphragm(N)
                                    Else
                                        ' A negative count leaves the wall with no diaphragm array
                                        ' at all.
                                        Diaphragm = Nothing
                                    End If
                                Case "Concrete_Section"
                                    I += 1
                                    ' Each section is created fresh before it reads its element.
                                    ' This means the slot never holds data from an earlier load.
                                    Diaphragm(I) = New ConcreteSection(0)
                                    Diaphragm(I).ReadConcreteSectionXML(subNode, 20)
                            End Select
                        Next
                    Case "UserBeams"
                        ' This uses the same counting scheme as Diaphragms: Number sizes the array
                        ' to N+1 slots, and each UserBeam fills the next index starting from 0.
                        Dim I As Integer = -1
                        For Each subNode As Xml.XmlNode In node.ChildNodes
                            Select Case subNode.LocalName
                                Case "Number"
                                    Dim N As Integer = CInt(subNode.InnerText)
                                    If N >= 0 Then
                                        ReDim UserBeams(N)
                                    Else
                                        UserBeams = Nothing
                                    End If
                                Case "UserBeam"
                                    I += 1
                                    ModMain.ReadUserBeamXML(subNode, UserBeams(I))
                            End Select
                        Next
                    Case "LagIndex_Conc" : LagIndex_Conc = CInt(node.InnerText)
                    Case "LagIndex_Timber" : LagIndex_Timber = CInt(node.InnerText)
                    Case "LagPosition" : LagPosition = node.InnerText
                    Case "LagType" : LagType = node.InnerText
                    Case "Lag_SteelFy" : Lag_SteelFy = CDbl(node.InnerText)
                    Case "Lag_SteelT" : Lag_SteelT = CDbl(node.InnerText)
                    Case "HasReinforcedSecondaryPile" : HasReinforcedSecondaryPile = CBool(node.InnerText)
                    Case "SecondaryPile"
                        ' Unlike the box sheet and lagging settings, an existing secondary pile is
                        ' reused. A new section is created only when none exists yet.
                        If SecondaryPile Is Nothing Then SecondaryPile = New ConcreteSection(0)
                        SecondaryPile.ReadConcreteSectionXML(node, 20)
                    Case "VinylSheetPile"
                        ' The vinyl sheet pile is not created here. The instance already held by
                        ' the wall reads the element's child list rather than the element itself.
                        MyVinylSheet.ReadXML(node.ChildNodes)
                End Select
            Next
        End Sub

    End Class



End Module
