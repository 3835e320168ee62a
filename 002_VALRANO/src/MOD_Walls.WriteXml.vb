' Serializes walls to XML and keeps each wall's GFRP settings consistent. The shared array writer
' opens one outer element and has each wall write itself as a numbered "WallSection". Each wall
' writes its scalar fields, then nested sheet pile, beam, box sheet, slab, diaphragm, user beam,
' secondary pile and vinyl data. Writing also changes the wall, because missing sub-objects and an
' empty tag are replaced before they are written. The consistency checks clamp the GFRP material
' index and copy it, with the GFRP flag, into every diaphragm, so running them before a write
' keeps the saved diaphragms matching their wall.
Option Explicit On
Imports VALRANO.Modmain
Imports VALRANO.MOD_SteelBeams
Imports VALRANO.MOD_SheetPiles
Imports VALRANO.MOD_ConcreteSections
Imports System.Math
Imports VALRANO.MOD_GFRP_Material
Imports System.Xml
Partial Module MOD_Walls
    Partial Class Wall

        ''' <summary>
        ''' Runs the instance check on every element from 0 to the upper bound. Each slot is
        ''' dereferenced, so none may be Nothing. An empty array, whose upper bound is -1, does
        ''' nothing.
        ''' </summary>
        Public Shared Sub PerformGFRPconsistencyChecks(ByRef w() As Wall)
            Dim N As Integer = w.GetUpperBound(0)
            For i As Integer = 0 To N
                w(i).PerformGFRPconsistencyChecks()
            Next
        End Sub
        Public Sub PerformGFRPconsistencyChecks()
            ' Forces the index into 0..Count-1. With 3 materials, -2 becomes 0 and 7 becomes 2.
            ' With no materials, Min(0, -1) leaves -1.
            GFRPmatIndex = Math.Min(Math.Max(0, GFRPmatIndex), GFRP_Materials.Count - 1)

            If Not Diaphragm Is Nothing Then
                Dim N As Integer = Diaphragm.GetUpperBound(0)
                ' Each diaphragm section takes the wall's GFRP flag and the clamped index, so the
                ' sections cannot disagree with their wall.
                For jjj As Integer = 0 To N
                    Diaphragm(jjj).UseGFRP = UseGFRP
                    Diaphragm(jjj).GFRPmatIndex = GFRPmatIndex
                Next
            End If
        End Sub
        Public Shared Sub WriteArrayToXML(ByRef wn As XmlWriter, ByRef WL() As Wall, ByRef GENNAME As String, ByRef ID As String)
            wn.WriteStartElement(GENNAME)
            ' Starts at -1 so the first wall written gets ID1 0, the next 1, and so on.
            Dim jjj As Integer = -1
            wn.WriteAttributeString("ID", ID)
            If Not WL Is Nothing Then
                Dim N As Integer = WL.GetUpperBound(0)
                ' "Number" holds the upper bound, not the count, so three walls write 2. A Nothing
                ' array writes only the ID attribute and no Number.
                wn.WriteElementString("Number", N)
                For Each wlThis In WL
                    ' Only the loop variable gets the default Wall. The array slot itself stays
                    ' Nothing.
                    If wlThis Is Nothing Then wlThis = New Wall
                    jjj = jjj + 1
                    wlThis.WriteToXML(wn, "WallSection", jjj)
                Next
            End If
            wn.WriteEndElement()
        End Sub
        Public Sub WriteToXML(ByRef wn As XmlWriter, ByRef GENNAME As String, ByRef ID1 As String)
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID1", ID1)
            ' The wall's own ID is written as a child element, separate from the positional ID1
            ' attribute.
            Dim ID As Integer = Me.ID
            wn.WriteElementString("ID", ID.ToString)
            ' The replacement space is stored back on the wall, not only written.
            If Tag = "" Then Tag = " "
            wn.WriteElementString("Tag", Tag)
            ' Default lagging settings are created and kept on the wall, so the Lag_Settings
            ' element is always present.
            If Lag_Settings Is Nothing Then Lag_Settings = New LaggingAnalysisSettings
            Lag_Settings.WriteToXML(wn, "Lag_Settings", "opts")
            wn.WriteElementString("Name", Name)
            wn.WriteElementString("WallType", WallType)
            wn.WriteElementString("PileType", PileType)
            wn.WriteElementString("WallTypeClassIndex", WallTypeClassIndex)
            wn.WriteElementString("PipeIsCustom", PipeIsCustom)
            wn.WriteElementString("PipesIncludeConcreteCap", PipesIncludeConcreteCap)
            wn.WriteElementString("Lb", Lb)
            wn.WriteElementString("W", W)
            wn.WriteElementString("S", S)
            wn.WriteElementString("Swater", Swater)
            wn.WriteElementString("Fc", Fc)
            wn.WriteElementString("Econc", Econc)
            wn.WriteElementString("FyRebar", FyRebar)
            wn.WriteElementString("Esteel", Esteel)
            wn.WriteElementString("FySteel", FySteel)
            wn.WriteElementString("vP", vP)
            wn.WriteElementString("Spass", Spass)
            wn.WriteElementString("Sact", Sact)
            wn.WriteElementString("PileOffset", PileOffset)
            wn.WriteElementString("PileOffsetRigidBehavior", PileOffsetRigidBehavior)
            wn.WriteElementString("PileOffsetStiffnessFactor", PileOffsetStiffnessFactor)
            wn.WriteElementString("UsePileOffset", UsePileOffset)
            wn.WriteElementString("gSteel", gSteel)
            wn.WriteElementString("gConc", gConc)
            wn.WriteElementString("UseReinforcement", UseReinforcement)
            wn.WriteElementString("UsePlainConcrete", UsePlainConcrete)
            wn.WriteElementString("FcTP", FcTP)
            wn.WriteElementString("FillWConcrete", FillWConcrete)
            wn.WriteElementString("UseCover", UseCover)
            wn.WriteElementString("UsePipeThread", UsePipeThread)
            wn.WriteElementString("ThreadReduce", ThreadReduce)
            wn.WriteElementString("ConcreteEffectI", ConcreteEffectI)
            wn.WriteElementString("LxUnbraced_Subgrade", LxUnbraced_Subgrade)
            wn.WriteElementString("ConcMatIndex", ConcMatIndex)
            wn.WriteElementString("ConcSteelIndex", ConcSteelIndex)
            wn.WriteElementString("SteelMatIndex", SteelMatIndex)
            wn.WriteElementString("UnreinforcedConcMatIndex", UnreinforcedConcMatIndex)
            wn.WriteElementString("TimberMatIndex", TimberMatIndex)
            wn.WriteElementString("UseGFRP", UseGFRP)
            wn.WriteElementString("GFRPmatIndex", GFRPmatIndex)

            WriteSheetPileToXML(wn, Sheet, "Sheet", "basic")
            WriteSteelBeamToXML(Beam, wn, "Beam", "Beam")
            WriteSheetPileToXML(wn, CombinedSheet, "CombinedSheet", "CombinedSheet")
            WriteCombinedSheetPileToXML(wn, CombinedSheetData, "CB", "CombinedSheetData")
            ' A default box sheet is created and kept on the wall, so its element is always
            ' written.
            If MyBoxSheet Is Nothing Then MyBoxSheet = New BoxSheetPile
            MyBoxSheet.WriteToXML(wn, "MyBoxSheet", "BXS")
            wn.WriteElementString("UseDoubleChannel", UseDoubleChannel)
            wn.WriteElementString("ChannelOffset", ChannelOffset)
            wn.WriteElementString("SP_ClaysIgnore", SP_ClaysIgnore)
            wn.WriteElementString("SP_ClaysM", SP_ClaysM)
            wn.WriteElementString("Secant_EmptyPile_Different", Secant_EmptyPile_Different)
            wn.WriteElementString("Secant_EmptyPile_Size", Secant_EmptyPile_Size)
            wn.WriteElementString("Secant_MultipleEmptyPiles", Secant_MultipleEmptyPiles)
            wn.WriteElementString("Secant_NemptyPiles", Secant_NemptyPiles)
            wn.WriteElementString("Secant_NemptyPiles", Secant_NemptyPiles)
            wn.WriteElementString("UseMultipleSlabs", UseMultipleSlabs)
            Dim N As Integer
            ' Uses the same upper-bound convention as the array writer: no diaphragms gives -1,
            ' and the loop below is skipped.
            If Not Me.Diaphragm Is Nothing Then
                N = Diaphragm.GetUpperBound(0)
            Else : N = -1
            End If
            ' Slab section lengths are written before the Diaphragms block opens, so they sit
            ' directly under the wall element.
            WriteDoubleArrayToXM(wn, "LslabSection", Me.Lslabsection, "array")
            Dim jjj As Integer = -1
            wn.WriteStartElement("Diaphragms")
            wn.WriteAttributeString("ID", "all")
            wn.WriteElementString("Number", N)
            If N >= 0 Then
                For Each d In Diaphragm
                    jjj = jjj + 1
                    ' Each diaphragm section gets its position, from 0, as its identifier.
                    d.WriteConcreteSectionToXML(wn, jjj, "Concrete_Section")
                Next
            End If

            ' Closes "Diaphragms", which is written even when empty, with Number -1.
            wn.WriteEndElement()
            'Beams...
            wn.WriteStartElement("UserBeams")
            jjj = -1
            If Not UserBeams Is Nothing Then
                ' User beams follow the same rule: Nothing gives Number -1 and no UserBeam
                ' children.
                N = UserBeams.GetUpperBound(0)
            Else : N = -1
            End If
            wn.WriteElementString("Number", N)
            If N >= 0 Then
                For Each ud In UserBeams
                    jjj = jjj + 1
                    WriteUserBeamToXML(wn, ud, "UserBeam", jjj)
                Next
            End If
            wn.WriteEndElement()
            wn.WriteElementString("LagIndex_Conc", LagIndex_Conc)
            wn.WriteElementString("LagIndex_Timber", LagIndex_Timber)
            wn.WriteElementString("LagPosition", LagPosition)
            wn.WriteElementString("LagType", LagType)
            wn.WriteElementString("Lag_SteelFy", Lag_SteelFy)
            wn.WriteElementString("Lag_SteelT", Lag_SteelT)
            wn.WriteElementString("HasReinforcedSecondaryPile", HasReinforcedSecondaryPile)
            ' A missing secondary pile is replaced by a ConcreteSection(0) and stored, so the
            ' SecondaryPile element is always written.
            If SecondaryPile Is Nothing Then SecondaryPile = New ConcreteSection(0)
            SecondaryPile.WriteConcreteSectionToXML(wn, "2", "SecondaryPile")
            MyVinylSheet.WriteToXML(wn, "VinylData")
            ' Closes the element opened with GENNAME, so every field above is nested inside one
            ' wall element.
            wn.WriteEndElement()
        End Sub
    End Class
End Module
