' Serializes a soil code case and its nested factor groups to XML through an XmlWriter, and reads
' an array of general soil codes back from an XmlNode. WriteSoilCodeCaseToXML opens a SoilCodeCase
' element and writes the scalar settings as child elements. It hands nested structures to
' WriteFSrequirementsToXML, which calls WriteFSoptionToXML once per option, and to
' WriteAASHTOLoadFactorToXML once per load factor. Each write routine closes every element it
' opens, so the caller's writer ends at the same nesting depth it started at.
' ReadGeneralSoilCodeArrayXML sizes the array from a Number child and fills it from
' General_SoilCode children in document order.
Imports System.Xml

Partial Module MOD_SoilCodes

    ''' <summary>
    ''' Writes one case as a SoilCodeCase element whose ID attribute comes from the caller, followed
    ''' by one child element per setting, e.g. ID "3" gives &lt;SoilCodeCase
    ''' ID="3"&gt;&lt;Name&gt;…&lt;/Name&gt;…&lt;/SoilCodeCase&gt;. The element names and their
    ''' nesting define the saved format, so renaming or reordering them changes what files contain.
    ''' The attribute must be written before any child element, because XmlWriter accepts attributes
    ''' only while the start tag is still open.
    ''' </summary>
    Public Sub WriteSoilCodeCaseToXML(ByRef w As XmlWriter, ByRef S As SoilCodeCase, ByRef ID As String)
        w.WriteStartElement("SoilCodeCase")
        w.WriteAttributeString("ID", ID)
        w.WriteElementString("Name", S.Name)
        w.WriteElementString("Description", S.Description)
        w.WriteElementString("F_Fr", S.F_Fr)
        w.WriteElementString("F_C", S.F_C)
        w.WriteElementString("F_Su", S.F_Su)
        w.WriteElementString("F_LV", S.F_LV)
        w.WriteElementString("F_LP", S.F_LP)
        w.WriteElementString("F_LVfavor", S.F_LVfavor)
        w.WriteElementString("F_LPfavor", S.F_LPfavor)
        w.WriteElementString("F_EQ", S.F_EQ)
        w.WriteElementString("F_ANCH_T", S.F_ANCH_T)
        w.WriteElementString("F_ANCH_P", S.F_ANCH_P)
        w.WriteElementString("F_Wall", S.F_Wall)
        w.WriteElementString("F_gSTAB", S.F_gSTAB)
        w.WriteElementString("F_gDSTAB", S.F_gDSTAB)
        w.WriteElementString("F_RES", S.F_RES)
        w.WriteElementString("F_WaterDR", S.F_WaterDR)
        w.WriteElementString("F_WaterRES", S.F_WaterRES)
        w.WriteElementString("F_HYDgSTAB", S.F_HYDgSTAB)
        w.WriteElementString("F_HYDgDST", S.F_HYDgDST)
        w.WriteElementString("F_DriveEarth", S.F_DriveEarth)
        w.WriteElementString("UseWallFS", S.UseWallFS)

        w.WriteElementString("UseGlobalMultiplierInParatie", S.UseGlobalMultiplierInParatie)
        w.WriteElementString("UseGlobalMultiplierInLEM", S.UseGlobalMultiplierInLEM)
        w.WriteElementString("FS_EffectActionsLEM", S.FS_EffectActionsLEM)
        w.WriteElementString("AllowFSgeoUSER", S.AllowFSgeoUSER)
        w.WriteElementString("IsService", S.IsService)

        w.WriteElementString("F_Qskin", S.F_Qskin)
        w.WriteElementString("F_QskinNails", S.F_QskinNails)
        w.WriteElementString("F_QskinNailsTests", S.F_QskinNailsTests)
        w.WriteElementString("F_FrNailM", S.F_FrNailM)
        w.WriteElementString("F_CnailM", S.F_CnailM)
        w.WriteElementString("F_SuNailM", S.F_SuNailM)
        w.WriteElementString("F_PL", S.F_PL)
        w.WriteElementString("F_EksB", S.F_EksB)

        w.WriteElementString("RcombPiles", S.RcombPiles)
        w.WriteElementString("RcombHelical", S.RcombHelical)

        w.WriteElementString("F_Slope", S.F_Slope)
        w.WriteElementString("F_Bearing", S.F_Bearing)
        w.WriteElementString("F_Sliding", S.F_Sliding)

        w.WriteElementString("UseCustomGravityWallFactors", S.UseCustomGravityWallFactors)
        w.WriteElementString("F_gWall_Bearing", S.F_gWall_Bearing)
        w.WriteElementString("F_gWall_Sliding", S.F_gWall_Sliding)
        w.WriteElementString("F_gBackFill_Bearing", S.F_gBackFill_Bearing)
        w.WriteElementString("F_gBackFill_Sliding", S.F_gBackFill_Sliding)

        w.WriteElementString("UseOnlyInSlope", S.UseOnlyInSlope)
        w.WriteElementString("UseInSlope", S.UseInSlope)
        w.WriteElementString("LinkCaseToSpecificSlopeCase", S.LinkCaseToSpecificSlopeCase)
        w.WriteElementString("SlopeLinkCase", S.SlopeLinkCase)

        w.WriteElementString("UseFS_STR_Nails", S.UseFS_STR_Nails)
        w.WriteElementString("FS_STR_NAILS", S.FS_STR_NAILS)

        w.WriteElementString("UseCustomFS_DriveActive", S.UseCustomFS_DriveActive)
        w.WriteElementString("FS_DriveActive", S.FS_DriveActive)
        w.WriteElementString("UseCustomFS_DriveAtRest", S.UseCustomFS_DriveAtRest)
        w.WriteElementString("FS_DriveAtRest", S.FS_DriveAtRest)

        w.WriteElementString("HasFSslopeRequirements", S.HasFSslopeRequirements)
        w.WriteElementString("FS_SlopeMinRequired_0General", S.FS_SlopeMinRequired_0General)
        w.WriteElementString("FS_SlopeMinRequired_1Excavate", S.FS_SlopeMinRequired_1Excavate)
        w.WriteElementString("FS_SlopeMinRequired_2Temporary", S.FS_SlopeMinRequired_2Temporary)
        w.WriteElementString("FS_SlopeMinRequired_3Permanent", S.FS_SlopeMinRequired_3Permanent)
        w.WriteElementString("FS_SlopeMinRequired_4ExtremeEQK", S.FS_SlopeMinRequired_4ExtremeEQK)
        w.WriteElementString("FS_SlopeMinRequired_5ExtremeWater", S.FS_SlopeMinRequired_5ExtremeWater)

        w.WriteElementString("UseSoilReinf_FS", S.UseSoilReinf_FS)
        w.WriteElementString("FS_SteelStrip_Static", S.FS_SteelStrip_Static)
        w.WriteElementString("FS_SteelStrip_Eq", S.FS_SteelStrip_Eq)
        w.WriteElementString("FS_SteelGrid_Static", S.FS_SteelGrid_Static)
        w.WriteElementString("FS_SteelGrid_Eq", S.FS_SteelGrid_Eq)
        w.WriteElementString("FS_Geosynthetics_Static", S.FS_Geosynthetics_Static)
        w.WriteElementString("FS_Geosynthetics_Eq", S.FS_Geosynthetics_Eq)

        ''SoilNailFacing
        w.WriteElementString("DivideRatEnd", S.DivideRatEnd)
        w.WriteElementString("UseFS_STR_SoinNailFacing", S.UseFS_STR_SoinNailFacing)
        w.WriteElementString("FS_STR_SoilNailFacing", S.FS_STR_SoilNailFacing)
        w.WriteElementString("FS_STR_SoilNailFacingPermanent", S.FS_STR_SoilNailFacingPermanent)

        w.WriteElementString("DoNotUseNetWaterMethod", S.DoNotUseNetWaterMethod)
        w.WriteElementString("UseSlopeFactorForTiebackShear", S.UseSlopeFactorForTiebackShear)
        w.WriteElementString("SlopeFactorForTiebackShear", S.SlopeFactorForTiebackShear)
        w.WriteElementString("IgnoreNormalTiebackAtWall", S.IgnoreNormalTiebackAtWall)

        w.WriteElementString("HasFSrecommendations", S.HasFSrecommendations)
        ' The requirements block is nested inside this case as an FSrecommend element and is
        ' written whatever HasFSrecommendations holds, so the flag and the values are always saved
        ' together.
        WriteFSrequirementsToXML(w, S.FSrecommend, "FSrecommend", "min vals")


        w.WriteElementString("UseExtendedAASHTOdefinitions", S.UseExtendedAASHTOdefinitions)
        w.WriteElementString("HasExtendedBS_6349_definitions", S.HasExtendedBS_6349_definitions)
        ' Each load factor becomes its own child element, named by the third argument, that holds
        ' a maximum and a minimum value; the same helper serves both groups of factors below.
        WriteAASHTOLoadFactorToXML(w, S.FS_DeadLoad, "FS_DeadLoad")
        WriteAASHTOLoadFactorToXML(w, S.FS_LiveLoad, "FS_LiveLoad")
        WriteAASHTOLoadFactorToXML(w, S.FS_EQ, "FS_EQ")
        WriteAASHTOLoadFactorToXML(w, S.FS_CR, "FS_CR")
        WriteAASHTOLoadFactorToXML(w, S.FS_DW, "FS_DW")
        WriteAASHTOLoadFactorToXML(w, S.FS_DDRAG, "FS_DDRAG")
        WriteAASHTOLoadFactorToXML(w, S.FS_EH, "FS_EH")
        WriteAASHTOLoadFactorToXML(w, S.FS_EL, "FS_EL")
        WriteAASHTOLoadFactorToXML(w, S.FS_ES, "FS_ES")
        WriteAASHTOLoadFactorToXML(w, S.FS_EV, "FS_EV")
        WriteAASHTOLoadFactorToXML(w, S.FS_PS, "FS_PS")
        WriteAASHTOLoadFactorToXML(w, S.FS_SH, "FS_SH")
        WriteAASHTOLoadFactorToXML(w, S.FS_BR, "FS_BR")
        WriteAASHTOLoadFactorToXML(w, S.FS_CE, "FS_CE")
        WriteAASHTOLoadFactorToXML(w, S.FS_CT, "FS_CT")
        WriteAASHTOLoadFactorToXML(w, S.FS_CV, "FS_CV")
        WriteAASHTOLoadFactorToXML(w, S.FS_FR, "FS_FR")
        WriteAASHTOLoadFactorToXML(w, S.FS_IC, "FC_IC")
        WriteAASHTOLoadFactorToXML(w, S.FS_IM, "FS_IM")
        WriteAASHTOLoadFactorToXML(w, S.FS_LS, "FS_LS")
        WriteAASHTOLoadFactorToXML(w, S.FS_PL, "FS_PL")
        WriteAASHTOLoadFactorToXML(w, S.FS_SE, "FS_SE")
        WriteAASHTOLoadFactorToXML(w, S.FS_TG, "FS_TG")
        WriteAASHTOLoadFactorToXML(w, S.FS_TU, "FS_TU")
        WriteAASHTOLoadFactorToXML(w, S.FS_WA, "FS_WA")
        WriteAASHTOLoadFactorToXML(w, S.FS_WL, "FS_WL")
        WriteAASHTOLoadFactorToXML(w, S.FS_WS, "FS_WS")


        w.WriteElementString("HasExtendedBS_6349_definitions", S.HasExtendedBS_6349_definitions)
        WriteAASHTOLoadFactorToXML(w, S.FS_WT, "FS_WT")
        WriteAASHTOLoadFactorToXML(w, S.FS_WV, "FS_WV")
        WriteAASHTOLoadFactorToXML(w, S.FS_FA_T, "FS_FA_T")
        WriteAASHTOLoadFactorToXML(w, S.FS_FA_C, "FS_FA_C")
        WriteAASHTOLoadFactorToXML(w, S.FS_FA_L, "FS_FA_L")
        WriteAASHTOLoadFactorToXML(w, S.FS_FA_B, "FS_FA_B")
        WriteAASHTOLoadFactorToXML(w, S.FS_BT_D, "FS_BT_D")
        WriteAASHTOLoadFactorToXML(w, S.FS_MR, "FS_MR")
        WriteAASHTOLoadFactorToXML(w, S.FS_MR_E, "FS_MR_E")
        WriteAASHTOLoadFactorToXML(w, S.FS_TH, "FS_TH")
        WriteAASHTOLoadFactorToXML(w, S.FS_SNOW, "FS_SNOW")
        WriteAASHTOLoadFactorToXML(w, S.FS_CRANE_DL, "FS_CRANE_DL")
        WriteAASHTOLoadFactorToXML(w, S.FS_CRANE_LL, "FS_CRANE_LL")

        ' Closes SoilCodeCase. Every helper called above closes its own element, so this end tag
        ' matches the start tag written at the top of the method.
        w.WriteEndElement()
    End Sub


    ''' <summary>
    ''' Writes one load factor as an element named GENNAME with a fixed ID attribute "factors" and
    ''' children ValMax then ValMin. For GENNAME "FS_DeadLoad" the output is &lt;FS_DeadLoad
    ''' ID="factors"&gt;&lt;ValMax&gt;…&lt;/ValMax&gt;&lt;ValMin&gt;…&lt;/ValMin&gt;&lt;/FS_DeadLoad&gt;.
    ''' </summary>
    Public Sub WriteAASHTOLoadFactorToXML(ByRef w As XmlWriter,
                ByRef F As AASHTO_LoadFactor, ByRef GENNAME As String)
        w.WriteStartElement(GENNAME)
        w.WriteAttributeString("ID", "factors")
        w.WriteElementString("ValMax", F.ValMax)
        w.WriteElementString("ValMin", F.ValMin)
        w.WriteEndElement()
    End Sub



    ''' <summary>
    ''' Groups the stability options under one element named GENNAME whose ID attribute is the
    ''' literal "factors". Each option goes through WriteFSoptionToXML, so every entry shares the
    ''' same IsAvailable/FSval layout.
    ''' </summary>
    Public Sub WriteFSrequirementsToXML(ByRef w As XmlWriter, ByRef FS As FS_Requirements,
                                        ByRef GENNAME As String,
                                        ByRef ID As String)
        w.WriteStartElement(GENNAME)
        w.WriteAttributeString("ID", "factors")

        WriteFSoptionToXML(w, FS.FS_toe, "FS_toe")

        WriteFSoptionToXML(w, FS.FS_toe_Length, "FS_toe_Length")
        WriteFSoptionToXML(w, FS.FS_toe_Rotation, "FS_toe_Rotation")

        WriteFSoptionToXML(w, FS.FS_toe_Passive, "FS_toe_Passive")
        WriteFSoptionToXML(w, FS.FS_toe_Cantilever, "FS_toe_Cantilever")
        WriteFSoptionToXML(w, FS.FS_toe_Cantilever_L, "FS_toe_Cantilever_L")
        WriteFSoptionToXML(w, FS.FS_toe_Circular, "FS_toe_Circular")

        WriteFSoptionToXML(w, FS.FS_Basal, "FS_Basal")

        WriteFSoptionToXML(w, FS.FS_Basal_Prandtl, "FS_Basal_Prandtl")
        WriteFSoptionToXML(w, FS.FS_Basal_PrandtlCN, "FS_Basal_PrandtlCN")
        WriteFSoptionToXML(w, FS.FS_Basal_Circular, "FS_Basal_Circular")
        WriteFSoptionToXML(w, FS.FS_HYD, "FS_HYD")
        w.WriteEndElement()
    End Sub


    ''' <summary>
    ''' Writes one option as a GENNAME element holding its availability flag and its factor value;
    ''' both are stored, so a disabled option still keeps its number in the file.
    ''' </summary>
    Public Sub WriteFSoptionToXML(ByRef w As XmlWriter,
            ByRef FS As FS_option, ByRef GENNAME As String)
        w.WriteStartElement(GENNAME)
        w.WriteAttributeString("ID", "factors")
        w.WriteElementString("IsAvailable", FS.IsAvailable)
        w.WriteElementString("FSval", FS.FSval)

        w.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Rebuilds the array from the children of wn. G is cleared first, so it comes back as Nothing
    ''' if no usable Number child appears. The Number text is the upper bound, not the count: Number
    ''' 2 gives G(0 To 2), which is three slots.
    ''' </summary>
    Public Sub ReadGeneralSoilCodeArrayXML(ByRef wn As XmlNode, ByRef G() As General_SoilCode)
        ' ni starts at -1 so that, after its increment, the first General_SoilCode child lands in
        ' G(0).
        Dim ni As Integer = -1
        Dim i As Integer = 0
        G = Nothing
        For Each kid As XmlNode In wn
            Select Case kid.LocalName
                Case "Number"
                    ' CInt throws on text that is not a number, which aborts the whole read.
                    i = CInt(kid.InnerText)
                    ' A negative value leaves G as Nothing. ReDim discards existing contents, so a
                    ' second Number element would drop entries already read while ni keeps
                    ' counting from where it was.
                    If Not i < 0 Then ReDim G(i)
                ' Entries fill slots in document order, so Number must come before them. While G
                ' is still Nothing the indexing fails, and a fourth entry after Number 2 overruns
                ' G(2) and throws. With fewer entries than slots, the remaining slots keep their
                ' default value. Children with other names are ignored.
                Case "General_SoilCode"
                    ni += 1
                    ReadGeneralSoilCodeXML(kid, G(ni))
            End Select
        Next
    End Sub

End Module
