Partial Module MOD_RT_WALL
    ''' <summary>
    ''' Results of a gravity / retaining / quay wall (RT_Wall.MyResults), one entry per stage (sized by
    ''' Redim_RT_Wall_Results): resisting and driving forces and moments by source, base pressures and
    ''' the sliding, overturning, passive and bearing safety factors, the back-edge pressure lines and
    ''' the pile results of a wall on piles.
    ''' </summary>
    Public Structure RT_Wall_Results
        Public Wwall() As Double
        Public Nres_Soil() As Double
        Public Nres_SUP() As Double
        Public Nres_water() As Double
        Public Fuplift_water() As Double
        Public Nres_Loads() As Double
        Public Ndr_Loads() As Double
        Public FZdown_LL() As Double
        Public FZup_LL() As Double
        Public FZdown_LP() As Double
        Public FZup_LP() As Double
        Public FY_EQwall() As Double
        Public FY_EQsoil() As Double
        Public FZdown_FL() As Double
        Public FZup_FL() As Double
        Public FY_SoilXY() As Double
        Public FZdfr_Edge() As Double
        Public Nbase() As Double
        Public FZdown_LL_U() As Double
        Public FZup_LL_U() As Double
        Public FZdown_LP_U() As Double
        Public FZup_LP_U() As Double
        Public FZdown_FL_U() As Double
        Public FZup_FL_U() As Double
        Public FXres_SoilX() As Double
        Public FXres_Sup() As Double
        Public FXres_LP() As Double
        Public FXres_LL() As Double
        Public FXres_LP_U() As Double
        Public FXres_LL_U() As Double
        Public FXresKey() As Double
        Public FXres() As Double
        Public FXdr_SoilX() As Double
        Public FDR_Edge() As Double
        Public FXdr_Water() As Double
        Public FXres_Water() As Double
        Public FXdr_EQwall() As Double
        Public FXdr_EQbackface() As Double
        Public FxDR_FL() As Double
        Public FxDR_LP() As Double
        Public FxDR_LL() As Double
        Public FxDR_FL_U() As Double
        Public FxDR_LP_U() As Double
        Public FxDR_LL_U() As Double
        Public FXdr_SUP() As Double
        Public FxDR() As Double
        Public MresW() As Double
        Public Mres_SoilY() As Double
        Public Mres_SoilXY() As Double
        Public Mres_LoadsX() As Double
        Public Mres_LoadsY() As Double
        Public Mres_FL() As Double
        Public Mres_LL() As Double
        Public Mres_LP() As Double
        Public Mres_FL_U() As Double
        Public Mres_LL_U() As Double
        Public Mres_LP_U() As Double
        Public MRes_Zfriction() As Double
        Public MresTotal() As Double
        Public Mdr_SoilX() As Double
        Public Mdrive_WaterX() As Double
        Public Mdrive_WaterY() As Double
        Public Mres_WaterX() As Double
        Public Mres_WaterY() As Double
        Public M_EQsoil() As Double
        Public M_EQwall() As Double
        Public M_EQbackface() As Double
        Public Mdr_FL() As Double
        Public Mdr_LL() As Double
        Public Mdr_LP() As Double
        Public Mdr_FL_U() As Double
        Public Mdr_LL_U() As Double
        Public Mdr_LP_U() As Double
        Public Mdrive_LoadsX() As Double
        Public Mdrive_LoadsY() As Double
        Public MDR_Edge() As Double
        Public Mdr() As Double
        Public Mnet() As Double
        Public qMax() As Double
        Public qMin() As Double
        Public FSrot() As Double
        Public FSpas() As Double
        Public Nbase_BC() As Double
        Public MresTotal_BC() As Double
        Public Mdr_BC() As Double
        Public B_BC() As Double
        Public eXX_BC() As Double
        Public qMax_BC() As Double
        Public Qu_BC() As Double
        Public FSbear_BC() As Double
        Public Qu() As Double
        Public FSbear() As Double
        ''' <summary>Pressure line at the back edge of the wall, per stage.</summary>
        Public BackRT() As RT_Line
        ''' <summary>Results of each pile under the wall.</summary>
        Public PileRES() As MOD_HelicalPileResults.HelicalPileResults
        ''' <summary>P-y push-over response of each pile.</summary>
        Public PYresp() As PYresponse
    End Structure

    ''' <summary>RT_Wall.GeneralType of a wall without / with piles under it (0 gravity wall, 2 abutment on piles).</summary>
    Public Enum enumGeneralRtPileType
        NoFooting = 0
        DeepFoundationUpward = 2
    End Enum

    ''' <summary>RT_Wall.GeneralType: 0 gravity wall, 1 wall over piers (header blocks in a sheet array), 2 abutment, 3 quay wall, 4 segmental blocks.</summary>
    Public Enum RT_WALLTYPE
        RT_GRAVITY = 0
        RT_PIER = 1
        RT_ABUTMENT = 2
        RT_QUAYWALL = 3
        RT_SEGMENTAL = 4
    End Enum

    Public Enum WallGeneralGeometryTypes
        Gravity = 0
        OverPier = 1
        Abutment = 2
        Quay = 3
        Segmental = 4
    End Enum

    Public Enum RT_GeneralTypes
        Gravity = 0
        SheetArray = 1
        Abutment = 2
        Quay = 3
        Segmental = 4
    End Enum

    Partial Public Class RT_Wall
        ''' <summary>How the wall is solved: as a gravity wall, a segmental block wall, or as a strutted model (the wall acts as a strut between the soil sides).</summary>
        Public Enum wall_solution_type
            GRAVITY = 0
            BLOCK_WALL = 14
            STRUTTED_MODEL = 30
        End Enum

        ''' <summary>
        ''' Builds the block list of a block quay wall of height H from block BL: blocks of BL's size
        ''' stacked to H, each block set back so the top block is BlockTop narrower than the base.
        ''' </summary>
        Public Sub AutoGenBlockListRenvovio(ByRef BL As MOD_SegmentalBlock.SegmentalBlock, ByRef MyI As ProjectInformation, ByVal BlockTop As Double)
            ' Blocks of BL's height stacked to H (the top one shortened to fit); the width falls
            ' linearly from BL.b at the base to BL.b - BlockTop at the top, each block set back by
            ' the change of width (Offset in section units).
            Blocks.Clear()
            If BL Is Nothing OrElse BL.h <= 0 OrElse H <= 0 Then Exit Sub
            Dim N As Integer = CInt(Math.Ceiling(H / BL.h - 0.000001))
            Dim cv As Double = If(MyI.ConvLD > 0, MyI.ConvLD, 1)
            Dim bPrev As Double = BL.b
            Dim z As Double = 0
            For i As Integer = 0 To N - 1
                Dim B As MOD_SegmentalBlock.SegmentalBlock = BL.Clone
                B.h = Math.Min(BL.h, H - z)
                Dim bNew As Double = If(N > 1, BL.b - BlockTop * i / (N - 1), BL.b)
                B.b = Math.Round(bNew, 4)
                B.Btop = B.b
                B.Offset = If(i = 0, 0, Math.Round((bPrev - B.b) * cv, MyI.RoundDX + 1))
                bPrev = B.b
                Blocks.Add(B)
                z += B.h
            Next
            B = Blocks(0).b
        End Sub

        ''' <summary>The infill zones as an XML string (element InfillZones).</summary>
        Public Function WriteInfillZonesXMLstring() As String
            Dim sb As New Text.StringBuilder
            Using w As System.Xml.XmlWriter = System.Xml.XmlWriter.Create(sb, New System.Xml.XmlWriterSettings With {.OmitXmlDeclaration = True})
                InfillZone.WriteXMLlist(w, InfillZones, "InfillZones")
            End Using
            Return sb.ToString()
        End Function

        ''' <summary>Reads the infill zones from an XML string written by WriteInfillZonesXMLstring.</summary>
        Public Sub readXMLStringInfillZones(ByVal s As String)
            Dim D As New System.Xml.XmlDocument
            D.LoadXml(s.Trim())
            InfillZone.ReadXMLlist(D.DocumentElement, InfillZones)
        End Sub

        ''' <summary>Reads the footing piles from an XML string (element FootingPiles).</summary>
        Public Sub readXMLString(ByVal s As String)
            Dim D As New System.Xml.XmlDocument
            D.LoadXml(s.Trim())
            FootingPile.ReadXMLlist(D.DocumentElement, Piles)
        End Sub
    End Class
End Module
