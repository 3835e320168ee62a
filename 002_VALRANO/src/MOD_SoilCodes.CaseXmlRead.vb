' Fills one SoilCodeCase from the child elements of an XML node, matching each element by its
' local name and copying its value into the field of the same meaning. Most entries are simple
' scalars taken from the element's text. Option Strict Off lets those strings convert implicitly
' to each field's declared type. Nested groups are passed to two helper readers: one for the
' recommendation requirements and one for the individual load factors. Elements that match no case
' are skipped, and fields with no element keep the values the caller already set.
Option Strict Off
Option Explicit On

Imports VALRANO.TOOLS
Imports VALRANO.MOD_SoilCodes
Imports System.Xml
Imports System.Runtime.Serialization.Formatters.Binary
Imports DeepExCloud
Partial Module MOD_SoilCodes


#Region "PROCEDURES"


    ''' <summary>
    ''' S is passed ByRef, so the caller's variable sees the assignments even if SoilCodeCase is a
    ''' value type. The caller should initialise it with defaults, because only the fields present
    ''' in the XML are overwritten.
    ''' </summary>
    Public Sub ReadSoilCodeCaseXML(ByRef wn As XmlNode, ByRef S As SoilCodeCase)
        ' ChildNodes also yields whitespace, text and comment nodes. Their LocalName values
        ' ("#text", "#comment", and so on) match no case, so they fall through without effect.
        For Each w As XmlNode In wn.ChildNodes
            ' LocalName ignores any namespace prefix, and the match is exact and case-sensitive.
            ' There is no Case Else, so unknown or misspelled elements are ignored silently. If a
            ' tag repeats, the last occurrence wins for scalar fields.
            Select Case w.LocalName
                ' InnerText joins the text of all descendants, so a simple element such as Name or
                ' Description should hold only text.
                Case "Name" : S.Name = w.InnerText
                Case "Description" : S.Description = w.InnerText
                ' Each numeric factor is converted from the element text when it is assigned. If
                ' the text cannot be converted to the field's type, the call throws at runtime and
                ' the rest of the node is not read.
                Case "F_Fr" : S.F_Fr = w.InnerText
                Case "F_C" : S.F_C = w.InnerText
                Case "F_Su" : S.F_Su = w.InnerText
                Case "F_LV" : S.F_LV = w.InnerText
                Case "F_LP" : S.F_LP = w.InnerText
                Case "F_LVfavor" : S.F_LVfavor = w.InnerText
                Case "F_LPfavor" : S.F_LPfavor = w.InnerText
                Case "F_EQ" : S.F_EQ = w.InnerText
                Case "F_ANCH_T" : S.F_ANCH_T = w.InnerText
                Case "F_ANCH_P" : S.F_ANCH_P = w.InnerText
                Case "F_Wall" : S.F_Wall = w.InnerText
                Case "F_gSTAB" : S.F_gSTAB = w.InnerText
                Case "F_gDSTAB" : S.F_gDSTAB = w.InnerText
                Case "F_RES" : S.F_RES = w.InnerText
                Case "F_WaterDR" : S.F_WaterDR = w.InnerText
                Case "F_WaterRES" : S.F_WaterRES = w.InnerText
                Case "F_HYDgSTAB" : S.F_HYDgSTAB = w.InnerText
                Case "F_HYDgDST" : S.F_HYDgDST = w.InnerText
                Case "F_DriveEarth" : S.F_DriveEarth = w.InnerText
                ' Flag fields are filled the same way. The text must be something VB can convert
                ' to Boolean, such as "True" or "False".
                Case "UseWallFS" : S.UseWallFS = w.InnerText
                Case "UseGlobalMultiplierInParatie" : S.UseGlobalMultiplierInParatie = w.InnerText


                ' The entries are grouped by topic but read independently. Their order in the
                ' Select does not matter, and neither does the order of elements in the file.
                Case "UseGlobalMultiplierInLEM" : S.UseGlobalMultiplierInLEM = w.InnerText
                Case "FS_EffectActionsLEM" : S.FS_EffectActionsLEM = w.InnerText

                Case "AllowFSgeoUSER" : S.AllowFSgeoUSER = w.InnerText
                Case "IsService" : S.IsService = w.InnerText
                Case "F_Qskin" : S.F_Qskin = w.InnerText
                Case "F_QskinNails" : S.F_QskinNails = w.InnerText
                Case "F_QskinNailsTests" : S.F_QskinNailsTests = w.InnerText
                Case "F_FrNailM" : S.F_FrNailM = w.InnerText
                Case "F_CnailM" : S.F_CnailM = w.InnerText
                Case "F_SuNailM" : S.F_SuNailM = w.InnerText
                Case "F_PL" : S.F_PL = w.InnerText
                Case "F_EksB" : S.F_EksB = w.InnerText
                Case "RcombPiles" : S.RcombPiles = w.InnerText
                Case "RcombHelical" : S.RcombHelical = w.InnerText
                Case "F_Slope" : S.F_Slope = w.InnerText
                Case "F_Bearing" : S.F_Bearing = w.InnerText
                Case "F_Sliding" : S.F_Sliding = w.InnerText
                Case "UseCustomGravityWallFactors" : S.UseCustomGravityWallFactors = w.InnerText
                Case "F_gWall_Bearing" : S.F_gWall_Bearing = w.InnerText
                Case "F_gWall_Sliding" : S.F_gWall_Sliding = w.InnerText
                Case "F_gBackFill_Bearing" : S.F_gBackFill_Bearing = w.InnerText
                Case "F_gBackFill_Sliding" : S.F_gBackFill_Sliding = w.InnerText
                Case "UseOnlyInSlope" : S.UseOnlyInSlope = w.InnerText
                Case "UseInSlope" : S.UseInSlope = w.InnerText
                Case "LinkCaseToSpecificSlopeCase" : S.LinkCaseToSpecificSlopeCase = w.InnerText
                ' SlopeLinkCase is read regardless of LinkCaseToSpecificSlopeCase. Any relation
                ' between the two is left to the code that uses them.
                Case "SlopeLinkCase" : S.SlopeLinkCase = w.InnerText
                Case "UseFS_STR_Nails" : S.UseFS_STR_Nails = w.InnerText
                Case "FS_STR_NAILS" : S.FS_STR_NAILS = w.InnerText
                Case "UseCustomFS_DriveActive" : S.UseCustomFS_DriveActive = w.InnerText
                Case "FS_DriveActive" : S.FS_DriveActive = w.InnerText
                Case "UseCustomFS_DriveAtRest" : S.UseCustomFS_DriveAtRest = w.InnerText
                Case "FS_DriveAtRest" : S.FS_DriveAtRest = w.InnerText

                Case "HasFSslopeRequirements" : S.HasFSslopeRequirements = w.InnerText
                ' The six minimum slope factors are stored even when HasFSslopeRequirements is
                ' false. The flag alone decides whether they apply elsewhere.
                Case "FS_SlopeMinRequired_0General" : S.FS_SlopeMinRequired_0General = w.InnerText
                Case "FS_SlopeMinRequired_1Excavate" : S.FS_SlopeMinRequired_1Excavate = w.InnerText
                Case "FS_SlopeMinRequired_2Temporary" : S.FS_SlopeMinRequired_2Temporary = w.InnerText
                Case "FS_SlopeMinRequired_3Permanent" : S.FS_SlopeMinRequired_3Permanent = w.InnerText
                Case "FS_SlopeMinRequired_4ExtremeEQK" : S.FS_SlopeMinRequired_4ExtremeEQK = w.InnerText
                Case "FS_SlopeMinRequired_5ExtremeWater" : S.FS_SlopeMinRequired_5ExtremeWater = w.InnerText

                Case "UseSoilReinf_FS" : S.UseSoilReinf_FS = w.InnerText

                ' The reinforcement factors come in static and earthquake pairs for each material.
                ' Each pair is read into two separate fields with no check between them.
                Case "FS_SteelStrip_Static" : S.FS_SteelStrip_Static = w.InnerText
                Case "FS_SteelStrip_Eq" : S.FS_SteelStrip_Eq = w.InnerText
                Case "FS_SteelGrid_Static" : S.FS_SteelGrid_Static = w.InnerText
                Case "FS_SteelGrid_Eq" : S.FS_SteelGrid_Eq = w.InnerText
                Case "FS_Geosynthetics_Static" : S.FS_Geosynthetics_Static = w.InnerText
                Case "FS_Geosynthetics_Eq" : S.FS_Geosynthetics_Eq = w.InnerText


                Case "DivideRatEnd" : S.DivideRatEnd = w.InnerText
                Case "UseFS_STR_SoinNailFacing" : S.UseFS_STR_SoinNailFacing = w.InnerText
                Case "FS_STR_SoilNailFacing" : S.FS_STR_SoilNailFacing = w.InnerText
                Case "FS_STR_SoilNailFacingPermanent" : S.FS_STR_SoilNailFacingPermanent = w.InnerText
                Case "DoNotUseNetWaterMethod" : S.DoNotUseNetWaterMethod = w.InnerText
                Case "UseSlopeFactorForTiebackShear" : S.UseSlopeFactorForTiebackShear = w.InnerText
                Case "SlopeFactorForTiebackShear" : S.SlopeFactorForTiebackShear = w.InnerText
                Case "IgnoreNormalTiebackAtWall" : S.IgnoreNormalTiebackAtWall = w.InnerText
                Case "HasFSrecommendations" : S.HasFSrecommendations = w.InnerText
                ' Unlike the other nested groups, this one passes the element's ChildNodes list
                ' rather than the element itself. ReadFSrequirementsXML therefore iterates the
                ' children directly and fills S.FSrecommend.
                Case "FSrecommend" : ReadFSrequirementsXML(w.ChildNodes, S.FSrecommend)


                ' These two flags are read like any other scalar. The load-factor elements below
                ' are read whether or not either flag is set.
                Case "UseExtendedAASHTOdefinitions" : S.UseExtendedAASHTOdefinitions = w.InnerText
                Case "HasExtendedBS_6349_definitions" : S.HasExtendedBS_6349_definitions = w.InnerText
                ' Each load factor is a nested element, not plain text. The whole element w is
                ' handed to ReadAASHTOLoadFactorXML, which reads its children into the matching
                ' member of S.
                Case "FS_DeadLoad" : ReadAASHTOLoadFactorXML(w, S.FS_DeadLoad)
                Case "FS_LiveLoad" : ReadAASHTOLoadFactorXML(w, S.FS_LiveLoad)
                Case "FS_EQ" : ReadAASHTOLoadFactorXML(w, S.FS_EQ)
                Case "FS_CR" : ReadAASHTOLoadFactorXML(w, S.FS_CR)
                Case "FS_DW" : ReadAASHTOLoadFactorXML(w, S.FS_DW)
                Case "FS_DDRAG" : ReadAASHTOLoadFactorXML(w, S.FS_DDRAG)
                Case "FS_EH" : ReadAASHTOLoadFactorXML(w, S.FS_EH)
                Case "FS_EL" : ReadAASHTOLoadFactorXML(w, S.FS_EL)
                Case "FS_ES" : ReadAASHTOLoadFactorXML(w, S.FS_ES)
                Case "FS_EV" : ReadAASHTOLoadFactorXML(w, S.FS_EV)
                Case "FS_PS" : ReadAASHTOLoadFactorXML(w, S.FS_PS)
                Case "FS_SH" : ReadAASHTOLoadFactorXML(w, S.FS_SH)
                Case "FS_BR" : ReadAASHTOLoadFactorXML(w, S.FS_BR)
                Case "FS_CE" : ReadAASHTOLoadFactorXML(w, S.FS_CE)
                Case "FS_CT" : ReadAASHTOLoadFactorXML(w, S.FS_CT)
                Case "FS_CV" : ReadAASHTOLoadFactorXML(w, S.FS_CV)
                Case "FS_FR" : ReadAASHTOLoadFactorXML(w, S.FS_FR)
                ' The tag matched here is "FC_IC", yet it fills S.FS_IC. Because matching is
                ' exact, renaming either the tag or the field changes which saved files fill this
                ' factor.
                Case "FC_IC" : ReadAASHTOLoadFactorXML(w, S.FS_IC)
                Case "FS_IM" : ReadAASHTOLoadFactorXML(w, S.FS_IM)
                Case "FS_LS" : ReadAASHTOLoadFactorXML(w, S.FS_LS)
                Case "FS_PL" : ReadAASHTOLoadFactorXML(w, S.FS_PL)
                Case "FS_SE" : ReadAASHTOLoadFactorXML(w, S.FS_SE)
                Case "FS_TG" : ReadAASHTOLoadFactorXML(w, S.FS_TG)
                Case "FS_TU" : ReadAASHTOLoadFactorXML(w, S.FS_TU)
                Case "FS_WA" : ReadAASHTOLoadFactorXML(w, S.FS_WA)
                Case "FS_WL" : ReadAASHTOLoadFactorXML(w, S.FS_WL)
                Case "FS_WS" : ReadAASHTOLoadFactorXML(w, S.FS_WS)
                Case "FS_WT" : ReadAASHTOLoadFactorXML(w, S.FS_WT)
                Case "FS_WV" : ReadAASHTOLoadFactorXML(w, S.FS_WV)

                ' The FS_FA_*, FS_BT_D, FS_MR and FS_MR_E factors go through the same helper.
                ' Adding a new factor only requires a new Case with its tag and target member.
                Case "FS_FA_T" : ReadAASHTOLoadFactorXML(w, S.FS_FA_T)
                Case "FS_FA_C" : ReadAASHTOLoadFactorXML(w, S.FS_FA_C)
                Case "FS_FA_L" : ReadAASHTOLoadFactorXML(w, S.FS_FA_L)
                Case "FS_FA_B" : ReadAASHTOLoadFactorXML(w, S.FS_FA_B)
                Case "FS_BT_D" : ReadAASHTOLoadFactorXML(w, S.FS_BT_D)

                Case "FS_MR" : ReadAASHTOLoadFactorXML(w, S.FS_MR)
                Case "FS_MR_E" : ReadAASHTOLoadFactorXML(w, S.FS_MR_E)

                Case "FS_TH" : ReadAASHTOLoadFactorXML(w, S.FS_TH)
                Case "FS_SNOW" : ReadAASHTOLoadFactorXML(w, S.FS_SNOW)
                Case "FS_CRANE_DL" : ReadAASHTOLoadFactorXML(w, S.FS_CRANE_DL)
                ' The last case in the list. A new field that is not added here will keep its
                ' default when a case is loaded from XML.
                Case "FS_CRANE_LL" : ReadAASHTOLoadFactorXML(w, S.FS_CRANE_LL)

            End Select
        Next
    End Sub


#End Region

End Module
