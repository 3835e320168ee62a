' Defines the value types that hold a soil design code: a General_SoilCode carries a name, an
' array of SoilCodeCase load/resistance factor sets and arrays of pile resistance factors. Each
' case nests an FS_Requirements record of FS_option entries and many AASHTO_LoadFactor min/max
' pairs. Pile_ResistaceFactorsAASHTO fills its per-combination arrays from an XML node, and the
' order of that node's children matters. Because these are structures, assigning a case or a
' requirement set copies every field, while the arrays inside General_SoilCode are shared between
' copies.
Partial Module MOD_SoilCodes


    ''' <summary>
    ''' Pairs an availability flag with a safety factor value, so each check can be switched on or
    ''' off separately from its number.
    ''' </summary>
    Public Structure FS_option

        Public IsAvailable As Boolean
        Public FSval As Double

    End Structure

    ''' <summary>
    ''' Groups the toe, basal and hydraulic checks of one case as independent FS_option entries, so
    ''' a value may be kept while its check is unavailable.
    ''' </summary>
    Public Structure FS_Requirements

        Public FS_toe As FS_option
        Public FS_toe_Length As FS_option
        Public FS_toe_Rotation As FS_option
        Public FS_toe_Passive As FS_option

        ''''''''''''''''''''''supressed - replaced with toe circular/cantilever ''''''''''''''''''
        Public FS_toe_Cantilever As FS_option
        Public FS_toe_Cantilever_L As FS_option

        Public FS_toe_Circular As FS_option
        Public FS_Basal As FS_option

        Public FS_Basal_Prandtl As FS_option
        Public FS_Basal_PrandtlCN As FS_option
        Public FS_Basal_Circular As FS_option
        Public FS_HYD As FS_option


    End Structure
    ''' <summary>
    ''' Holds the same toe, basal and hydraulic checks as FS_Requirements but without the two
    ''' cantilever entries.
    ''' </summary>
    Public Structure FS_RequirementsToe
        Public FS_toe As FS_option
        Public FS_toe_Length As FS_option
        Public FS_toe_Rotation As FS_option
        Public FS_toe_Passive As FS_option
        Public FS_toe_Circular As FS_option

        Public FS_Basal As FS_option
        Public FS_Basal_Prandtl As FS_option
        Public FS_Basal_PrandtlCN As FS_option
        Public FS_Basal_Circular As FS_option
        Public FS_HYD As FS_option
    End Structure
    ''' <summary>
    ''' One factor set of a code. As a structure it is copied whole on assignment, so changing an
    ''' element taken from General_SoilCode.S into a local variable leaves the array element
    ''' unchanged.
    ''' </summary>
    Public Structure SoilCodeCase

        Public Name As String
        Public Description As String

        Public F_Fr As Double
        Public F_C As Double
        Public F_Su As Double

        Public F_LV As Double
        Public F_LP As Double

        Public F_LVfavor As Double
        Public F_LPfavor As Double

        Public F_EQ As Double
        Public F_ANCH_T As Double
        Public F_ANCH_P As Double
        Public F_Wall As Double
        Public F_gSTAB As Double
        Public F_gDSTAB As Double
        Public F_RES As Double
        Public F_WaterDR As Double
        Public F_WaterRES As Double
        Public F_HYDgSTAB As Double
        Public F_HYDgDST As Double
        Public F_DriveEarth As Double

        Public UseWallFS As Boolean
        Public UseGlobalMultiplierInParatie As Boolean
        Public UseGlobalMultiplierInLEM As Boolean
        Public FS_EffectActionsLEM As Double
        Public AllowFSgeoUSER As Boolean

        Public IsService As Boolean

        Public F_Qskin As Double
        Public F_QskinNails As Double

        Public F_QskinNailsTests As Double

        Public F_FrNailM As Double
        Public F_CnailM As Double
        Public F_SuNailM As Double


        Public F_PL As Double
        Public F_EksB As Double
        Public RcombPiles As Integer
        Public RcombHelical As Integer

        Public F_Slope As Double
        Public F_Bearing As Double
        Public F_Sliding As Double

        Public UseCustomGravityWallFactors As Boolean
        Public F_gWall_Bearing As Double          ' custom gravity wall factors (Gamma of wall) (27/08/2013)
        Public F_gWall_Sliding As Double          ' custom gravity wall factors (27/08/2013)
        Public F_gBackFill_Bearing As Double          ' custom gravity wall factors (Gamma of wall back fill soil-bearing)
        Public F_gBackFill_Sliding As Double          ' custom gravity wall factors (Gamma of wall back fill soil-sliding)


        Public UseOnlyInSlope As Boolean
        Public UseInSlope As Boolean

        Public LinkCaseToSpecificSlopeCase As Boolean  ' use INDEPENDENT RATE OF STABILITY in slope solution by this case
        Public SlopeLinkCase As Integer

        '''''''''''''''' NEW SOIL NAIL REQUIREMENTS (24/5/2012)
        Public UseFS_STR_Nails As Boolean
        ''' <summary>
        ''' Like the Use/value pairs that follow, the Boolean just above sits beside the value it
        ''' goes with, and both must be set together when a case is built.
        ''' </summary>
        Public FS_STR_NAILS As Double
        Public UseCustomFS_DriveActive As Boolean
        Public FS_DriveActive As Double
        Public UseCustomFS_DriveAtRest As Boolean
        Public FS_DriveAtRest As Double

        Public HasFSslopeRequirements As Boolean 'if True, propagate FS soilcode.SlopeFS_Min *above* global default FS
        Public FS_SlopeMinRequired_0General As Double
        Public FS_SlopeMinRequired_1Excavate As Double
        Public FS_SlopeMinRequired_2Temporary As Double
        Public FS_SlopeMinRequired_3Permanent As Double
        Public FS_SlopeMinRequired_4ExtremeEQK As Double
        Public FS_SlopeMinRequired_5ExtremeWater As Double

        Public UseSoilReinf_FS As Boolean
        Public FS_SteelStrip_Static As Double
        Public FS_SteelStrip_Eq As Double
        Public FS_SteelGrid_Static As Double
        Public FS_SteelGrid_Eq As Double
        Public FS_Geosynthetics_Static As Double
        Public FS_Geosynthetics_Eq As Double

        Public DivideRatEnd As Boolean
        Public UseFS_STR_SoinNailFacing As Boolean
        Public FS_STR_SoilNailFacing As Double
        Public FS_STR_SoilNailFacingPermanent As Double

        Public DoNotUseNetWaterMethod As Boolean ''' new request
        Public UseSlopeFactorForTiebackShear As Boolean
        Public SlopeFactorForTiebackShear As Double
        Public IgnoreNormalTiebackAtWall As Boolean


        Public HasFSrecommendations As Boolean
        ''' <summary>
        ''' Recommended safety factors for this case, paired with HasFSrecommendations above.
        ''' </summary>
        Public FSrecommend As FS_Requirements

        'AASHTO Substructures specification extenstions (14/1/2014)
        Public UseExtendedAASHTOdefinitions As Boolean

        ''' <summary>
        ''' Each AASHTO-style entry carries both a maximum and a minimum factor, and nothing here
        ''' checks that ValMax is at least ValMin.
        ''' </summary>
        Public FS_DeadLoad As AASHTO_LoadFactor
        Public FS_LiveLoad As AASHTO_LoadFactor
        Public FS_EQ As AASHTO_LoadFactor
        Public FS_CR As AASHTO_LoadFactor
        Public FS_DW As AASHTO_LoadFactor
        Public FS_DDRAG As AASHTO_LoadFactor

        'pressures
        Public FS_EH As AASHTO_LoadFactor
        Public FS_EL As AASHTO_LoadFactor
        Public FS_ES As AASHTO_LoadFactor
        Public FS_EV As AASHTO_LoadFactor

        Public FS_PS As AASHTO_LoadFactor

        Public FS_SH As AASHTO_LoadFactor
        Public FS_BR As AASHTO_LoadFactor
        Public FS_CE As AASHTO_LoadFactor
        Public FS_CT As AASHTO_LoadFactor
        Public FS_CV As AASHTO_LoadFactor

        Public FS_FR As AASHTO_LoadFactor
        Public FS_IC As AASHTO_LoadFactor
        Public FS_IM As AASHTO_LoadFactor

        Public FS_LS As AASHTO_LoadFactor
        Public FS_PL As AASHTO_LoadFactor

        Public FS_SE As AASHTO_LoadFactor
        Public FS_TG As AASHTO_LoadFactor
        Public FS_TU As AASHTO_LoadFactor

        'wind
        Public FS_WA As AASHTO_LoadFactor
        Public FS_WL As AASHTO_LoadFactor
        Public FS_WS As AASHTO_LoadFactor

        'BS 6349 definitions (again combined here for performance reasons 15/11/2018)
        Public HasExtendedBS_6349_definitions As Boolean


        Public FS_WT As AASHTO_LoadFactor

        Public FS_WV As AASHTO_LoadFactor
        Public FS_FA_T As AASHTO_LoadFactor

        Public FS_FA_C As AASHTO_LoadFactor
        Public FS_FA_L As AASHTO_LoadFactor
        Public FS_FA_B As AASHTO_LoadFactor
        Public FS_BT_D As AASHTO_LoadFactor

        Public FS_MR As AASHTO_LoadFactor
        Public FS_MR_E As AASHTO_LoadFactor
        Public FS_TH As AASHTO_LoadFactor
        Public FS_SNOW As AASHTO_LoadFactor
        Public FS_CRANE_LL As AASHTO_LoadFactor
        Public FS_CRANE_DL As AASHTO_LoadFactor

        Public UseActiveFactorBelowExcavation As Boolean '' active and passive load factor as function of depth wrt geostatic pressure


        Public HasAdditionalPHIforNonRedundantPiles As Boolean
        Public PHI_NON_REDUNDANT_PILES As Double


    End Structure


    Partial Public Class Pile_ResistaceFactorsAASHTO


        ''' <summary>
        ''' Walks the child nodes in document order and fills name and the four per-combination
        ''' arrays. The arrays are cleared to Nothing first, so element writes in ResistanceFactors
        ''' rely on a Combinations node having been handled before it. Output to XML is not
        ''' provided.
        ''' </summary>
        Public Sub ReadFromXML(ByRef XL As System.Xml.XmlNode)

            ' reads parameters for this line from input xml node

            ' OUTPUT XML NOT IMPLEMENTED

            Dim X As System.Xml.XmlNode
            Dim i, d As Integer

            TipResist = Nothing
            SideResist = Nothing
            UpGroupResist = Nothing
            UpResist = Nothing

            For Each X In XL.ChildNodes

                Select Case X.LocalName

                    Case "Name" : name = X.InnerText

                    ' CInt throws on non-numeric text and rounds fractional text, so "2.5" gives
                    ' 2. A negative count such as "-1" skips RedimensionAll, and the arrays stay
                    ' as they are.
                    Case "Combinations" : i = CInt(X.InnerText) : If i >= 0 Then Call RedimensionAll(i)

                    Case "ResistanceFactors"

                        For Each Z As System.Xml.XmlNode In X.ChildNodes

                            ' The index comes from the ID attribute of the enclosing
                            ' ResistanceFactors node, not of the child, so every child of one such
                            ' node writes the same index d. A missing ID attribute or non-numeric
                            ' text fails here.
                            d = X.Attributes("ID").Value


                            Select Case Z.LocalName
                                ' InnerText is converted implicitly to the array's element type,
                                ' so text that cannot be converted raises an exception. Child
                                ' names not listed are skipped.
                                Case "TipResist" : TipResist(d) = Z.InnerText
                                Case "SideResist" : SideResist(d) = Z.InnerText
                                Case "UpResist" : UpResist(d) = Z.InnerText
                                Case "UpGroupResist" : UpGroupResist(d) = Z.InnerText

                            End Select

                        Next

                    ' Unrecognised top-level nodes are ignored, so unknown elements in the file do
                    ' not stop the read.
                    Case Else

                End Select


            Next

        End Sub


    End Class

    ''' <summary>
    ''' Upper and lower load factor for one load type, stored without unit or range checks.
    ''' </summary>
    Public Structure AASHTO_LoadFactor

        Public ValMax As Double
        Public ValMin As Double

    End Structure

    ''' <summary>
    ''' Top-level container for one design code. Its arrays are references, so copying this
    ''' structure shares S, PileR and PileR_AASHTO with the copy.
    ''' </summary>
    Public Structure General_SoilCode

        Public Name As String
        Public S() As SoilCodeCase
        Public PileR() As PileResistanceFactors
        ''' <summary>
        ''' Flag for PileR_AASHTO below, set apart from that array's own contents.
        ''' </summary>
        Public HasAASHTOdefs As Boolean
        Public PileR_AASHTO() As Pile_ResistaceFactorsAASHTO
        ''' <summary>
        ''' Flag for GeneralCodeMode below. The mode's integer values are not interpreted in this
        ''' module.
        ''' </summary>
        Public HasGeneralCodeMode As Boolean
        Public GeneralCodeMode As Integer

    End Structure


End Module
