' Reads load-factor and factor-of-safety settings from XML nodes, and defines GeneralCodeMode, one
' record of per-design-code settings for each selectable code mode. ReadFSrequirementsXML routes
' each node it recognises by element name to ReadFSoptionXML, which fills that option's
' IsAvailable and FSval. GeneralCodeMode.SetDefault rebuilds a whole array of modes: it writes
' per-case values into shared locals, and sometimes straight into the slot, and then copies the
' locals into the slot. UpdateList then puts each slot's name into a list control in array order.
' It should run after SetDefault, because any empty slot makes it stop filling without an error.
Partial Module MOD_SoilCodes

    ''' <summary>
    ''' Copies the ValMax and ValMin child elements of wn into F.
    ''' Other elements are ignored. A missing element leaves that field unchanged, and a repeated
    ''' one overwrites the earlier value.
    ''' </summary>
    Public Sub ReadAASHTOLoadFactorXML(ByRef wn As Xml.XmlNode, ByRef F As AASHTO_LoadFactor)
        For Each Me_ As Xml.XmlNode In wn.ChildNodes
            Select Case Me_.LocalName
                Case "ValMax"
                    ' InnerText is always a string, so this assignment depends on VB's implicit
                    ' conversion to the field's type; text that cannot be converted throws, and
                    ' nothing here catches it.
                    F.ValMax = Me_.InnerText
                Case "ValMin"
                    F.ValMin = Me_.InnerText
            End Select
        Next
    End Sub

    ''' <summary>
    ''' Takes a flat node list rather than a parent node. Each node whose local name matches one of
    ''' the twelve FS field names is passed to ReadFSoptionXML for that field. Other names are
    ''' skipped, a name that is absent leaves its field as it was, and a repeated name is read again
    ''' over the earlier values.
    ''' </summary>
    Public Sub ReadFSrequirementsXML(ByRef wn As Xml.XmlNodeList, ByRef FS As FS_Requirements)

        For Each M As Xml.XmlNode In wn

            ' LocalName drops any namespace prefix, so an element matches on its bare name.
            Select Case M.LocalName
                Case "FS_toe"
                    ' The option is passed ByRef, so ReadFSoptionXML writes into the member of FS
                    ' rather than into a separate local.
                    ReadFSoptionXML(M, FS.FS_toe)
                Case "FS_toe_Length"
                    ReadFSoptionXML(M, FS.FS_toe_Length)
                Case "FS_toe_Rotation"
                    ReadFSoptionXML(M, FS.FS_toe_Rotation)
                Case "FS_toe_Passive"
                    ReadFSoptionXML(M, FS.FS_toe_Passive)
                Case "FS_toe_Cantilever"
                    ReadFSoptionXML(M, FS.FS_toe_Cantilever)
                Case "FS_toe_Cantilever_L"
                    ReadFSoptionXML(M, FS.FS_toe_Cantilever_L)
                Case "FS_toe_Circular"
                    ReadFSoptionXML(M, FS.FS_toe_Circular)
                Case "FS_Basal"
                    ReadFSoptionXML(M, FS.FS_Basal)
                Case "FS_Basal_Prandtl"
                    ReadFSoptionXML(M, FS.FS_Basal_Prandtl)
                Case "FS_Basal_PrandtlCN"
                    ReadFSoptionXML(M, FS.FS_Basal_PrandtlCN)
                Case "FS_Basal_Circular"
                    ReadFSoptionXML(M, FS.FS_Basal_Circular)
                Case "FS_HYD"
                    ReadFSoptionXML(M, FS.FS_HYD)
            End Select
        Next
    End Sub
    ''' <summary>
    ''' Fills one FS option from the child elements of its node. Only IsAvailable and FSval are
    ''' read; a missing child keeps the current value and a repeated child overwrites it.
    ''' </summary>
    Public Sub ReadFSoptionXML(ByRef wn As Xml.XmlNode, ByRef FS As FS_option)
        For Each m As Xml.XmlNode In wn.ChildNodes
            Select Case m.LocalName
                Case "IsAvailable"
                    ' Like the load-factor reader, this relies on implicit conversion of the
                    ' element text, so malformed text throws to the caller.
                    FS.IsAvailable = m.InnerText
                Case "FSval"
                    FS.FSval = m.InnerText
            End Select
        Next
    End Sub

    Partial Class GeneralCodeMode
        ''' <summary>
        ''' The constructor sets a generic label; SetDefault replaces it with the code name, which
        ''' UpdateList shows in the list.
        ''' </summary>
        Public name As String
        '------------------- SOIL-------------------
        Public CodeIndex_Soil As Int32
        ''' <summary>
        ''' SetDefault sets this flag and CodeIndex_Soil separately, so the index can be nonzero
        ''' while the flag is False (case 5 has index 2 with the flag off).
        ''' </summary>
        Public UsesSoilCode As Boolean
        ''' <summary>
        ''' Unlike most indices, this one is not copied in SetDefault's common block after the
        ''' Select. Cases that never set it (1 and 16) keep the constructor's 0.
        ''' </summary>
        Public CodeIndex_Timber As Int32
        '------------------ WALLS ---------------------------------
        Public CodeIndex_Wall_STEEL As Int32
        ''' <summary>
        ''' After SetDefault this always equals both support concrete indices, because all three are
        ''' copied from the same CodeIndex_CONC local.
        ''' </summary>
        Public CodeIndex_Wall_CONC As Int32
        '------------------- SUPPORTS --------------------
        Public CodeIndex_SupportALL_STEEL As Int32  'for member checks
        Public CodeIndex_SupportULT_STEEL As Int32  ' used for only screening yield stress/ ultimate resistance, not member checks
        Public CodeIndex_SupportALL_CONC As Int32
        Public CodeIndex_SupportULT_CONC As Int32 ' used for only screening yield stress/ ultimate resistance, not member checks

        ''' <summary>
        ''' SetDefault only assigns 1, 2 or 5 here, and the constructor starts it at 0.
        ''' </summary>
        Public Members_DES As Int32
        ''' <summary>
        ''' These three initialisers run before the constructor body, which leaves them alone.
        ''' SetDefault overwrites all three for every slot, so 1, 1.7 and 2 survive only in
        ''' instances not built by SetDefault.
        ''' </summary>
        Public FS_ULT As Double = 1
        Public FS_ULTservice As Double = 1.7
        Public FS_GEO As Double = 2

        Public AllowUserToDeleteAddDS As Boolean ' allows users to define their own add DS and IS when they dont make sense with the selected code
        ''' <summary>
        ''' The constructor leaves this False; SetDefault sets it True for every slot it builds.
        ''' </summary>
        Public ApplyConcreteServiceCodeB As Boolean

        '---------for the US focus on recommended MSE wall FS and settlment scenarios
        Public HasFS_GeoCustomRecommendations As Boolean
        ''' <summary>
        ''' Parallel to FS_GeoDescribe: entry k of one describes entry k of the other, so both must
        ''' be resized together. The constructor gives each a single entry, so index 0 can always be
        ''' read.
        ''' </summary>
        Public FS_GeoRecommend() As Double
        Public FS_GeoDescribe() As String

        '----------- For Geotech checks (use FsALL for broms methods, ULT for anchor circular)
        Public FS_MinClassicToe As Double
        ''' <summary>
        ''' Cases 0, 1 and 16 in SetDefault never set this, so they keep the constructor's 1.5 even
        ''' where FS_MinClassicToe is lower; for example, case 0 ends with 1.05 toe and 1.5
        ''' cantilever.
        ''' </summary>
        Public FS_MinClassicToeCantilever As Double

        ' FS to apply for some xodges whre dont want to use resistance factors
        Public Use_CustomFSallSTRtiebacks As Boolean
        ''' <summary>
        ''' In the 1/1.15 cases both tieback values become Round(1/1.15, 3): 1/1.15 = 0.86956…,
        ''' which rounds to 0.87.
        ''' </summary>
        Public FS_TiebackSTR As Double
        Public FS_TiebackSTRhighstrength As Double

        '---------- For slices
        Public HasPreferredNetWaterMethod As Boolean
        ''' <summary>
        ''' SetDefault itself assigns none of the fields in this group except
        ''' PreferredBearingCapEquation and RiskAnalysisMethod. The others keep the values set here
        ''' unless something else writes them; cases 11, 14 and 15 also pass their slot to
        ''' SetCNCodeModeProp.
        ''' </summary>
        Public UseNetWaterMethod As Boolean
        Public HasPreferredSlopeMethod As Boolean
        Public PreferredSlopeMethod As Int32
        Public PreferredSlope_IncudeTiebackShear As Boolean
        Public PreferredSlope_AdjustTiebackShear As Boolean
        ''' <summary>
        ''' Unlike the other FS numbers, this initial 0.5 is not touched by the constructor or by
        ''' SetDefault.
        ''' </summary>
        Public PreferredSlope_TiebackAdjustFactor As Double = 0.5
        Public PreferredSlope_IgnoreTBatWall As Boolean
        Public PreferredSlope_IncludeTiebackForceInWallSlice As Boolean
        ''' <summary>
        ''' Each instance gets its own list from this initialiser, so slots never share one list.
        ''' </summary>
        Public PreferredBasalStabMethods As New List(Of MOD_StageClass.BasalFSmethod)
        Public PrefferdBasalCircularMethod As Int32
        Public HasPreferredSurchargeMethod As Boolean
        Public PreferredSurchargeMethod As Int32
        Public PreferredSurchargeDist As Double = 45
        Public HasPreferredMethodWedge As Boolean
        Public PreferredWedgeMethod As Int32
        Public PreferredWedgeUseDistributionAngle As Boolean
        Public PreferredWedgeDistributionAngle As Double = 45
        Public HasPreferredUndrainedState As Boolean
        Public PreferredUndrainedState As Int32 = 4
        Public HasPreferredCNMethodTBstiffness As Boolean
        ''' <summary>
        ''' -1 is the initial value; SetDefault sets 3 in cases 0, 3, 6, 7, 8, 9, 12 and 13 and
        ''' leaves -1 in all the others.
        ''' </summary>
        Public PreferredBearingCapEquation As Int32 = -1
        ''' <summary>
        ''' SetDefault changes this only for case 16, which sets it to 1.
        ''' </summary>
        Public RiskAnalysisMethod As Int32 = 0

        ''' <summary>
        ''' These values line up with SetDefault's case numbers; for example, MODE_CHINA = 11 and
        ''' case 11 is "China CN (Level 1)". SetDefault has cases for 0 through 16 only, with no
        ''' case for 17.
        ''' </summary>
        Public Const MODE_EUROCODE_GENERAL As Int32 = 0
        Public Const MODE_USA_ASD As Int32 = 1
        Public Const MODE_USA_LRFD_SERVICE As Int32 = 2
        Public Const MODE_ITALIAN_ULS As Int32 = 3
        Public Const MODE_USA_AASHTO_LRFD As Int32 = 4
        Public Const MODE_UK As Int32 = 5
        Public Const MODE_GERMAN_DIN As Int32 = 6
        Public Const MODE_UK_ULT As Int32 = 7
        Public Const MODE_GREECE_EUROCODE As Int32 = 8
        Public Const MODE_FRANCE_EC7 As Int32 = 9
        Public Const MODE_USA_AISC_360_10_ALL As Int32 = 10
        Public Const MODE_CHINA As Int32 = 11
        Public Const MODE_BS5950 As Int32 = 12
        Public Const MODE_AU As Int32 = 13
        Public Const MODE_CHINA_LEV2 As Int32 = 14
        Public Const MODE_CHINA_LEV3 As Int32 = 15
        Public Const MODE_AU_AS2159 As Int32 = 16
        Public Const MODE_USA_AASHTO_LRFD_9TH As Int32 = 17

        ''' <summary>
        ''' The field initialisers have already run when this body starts; it fills the remaining
        ''' fields with neutral values that SetDefault then overrides slot by slot.
        ''' </summary>
        Public Sub New()
            Me.name = "GENERAL CODE MODE"
            Me.UsesSoilCode = False
            Me.CodeIndex_Soil = 0
            Me.CodeIndex_Wall_STEEL = 0
            Me.CodeIndex_Wall_CONC = 0
            Me.CodeIndex_SupportALL_STEEL = 0
            Me.CodeIndex_SupportULT_STEEL = 0
            Me.CodeIndex_SupportALL_CONC = 0
            Me.CodeIndex_SupportULT_CONC = 0
            Me.CodeIndex_Timber = 0
            Me.Members_DES = 0
            Me.AllowUserToDeleteAddDS = False
            Me.HasFS_GeoCustomRecommendations = False
            ' A ReDim to upper bound 0 gives each array exactly one element, and the next two
            ' lines fill it so index 0 always holds a value.
            ReDim Me.FS_GeoRecommend(0)
            ReDim Me.FS_GeoDescribe(0)

            Me.FS_GeoRecommend(0) = 1
            Me.FS_GeoDescribe(0) = "N/A"

            Me.FS_MinClassicToe = 1.5
            Me.FS_MinClassicToeCantilever = 1.5

            Me.Use_CustomFSallSTRtiebacks = False
            Me.FS_TiebackSTR = 0.65
            Me.FS_TiebackSTRhighstrength = 0.6

        End Sub

        ''' <summary>
        ''' Resizes GC (passed ByRef, so the caller's variable gets the new array) to
        ''' CANADIAN_CASE_5 slots and puts a fresh instance in each slot. Per-case values go into
        ''' locals declared outside the loop, so a slot index with no case keeps the previous slot's
        ''' local values. Each case also writes Me.AllowUserToDeleteAddDS, the field of the instance
        ''' SetDefault runs on, which is then copied into the slot, so afterwards that instance
        ''' holds the last slot's value.
        ''' </summary>
        Sub SetDefault(ByRef GC() As GeneralCodeMode)
            Dim CodeIndex_CONC, CodeIndex_STEEL, CodeIndex_SupportALL_STEEL, CodeIndex_SupportULT_STEEL As Int32
            Dim FS_ULT As Double
            Dim STR_recommendedResistanceFactor As Double = 0.6
            Dim FS_GEO, FS_ULTservice As Double
            Dim Members_DES As Int32
            Dim UsesSoilCode As Boolean
            Dim CodeIndex_Soil As Int32
            Dim CodeName As String
            ' Preserve keeps the old elements, but the loop replaces every slot anyway; only the
            ' new size matters here.
            ReDim Preserve GC(CANADIAN_CASE_5 - 1)
            For i As Int32 = 0 To GC.GetUpperBound(0)
                GC(i) = New GeneralCodeMode
                ' The cases are written out of numeric order (11, 14, 15, 12, 13, 16). Order has
                ' no effect, because i still runs upward and matching is by value.
                Select Case i
                    Case 0
                        CodeName = "Eurocode 2007 (ULS Parts 2, 3, 7)"
                        CodeIndex_CONC = 1
                        CodeIndex_STEEL = 5
                        CodeIndex_SupportALL_STEEL = CodeIndex_STEEL
                        CodeIndex_SupportULT_STEEL = CodeIndex_STEEL

                        FS_ULT = 1
                        ' 1/1.15 rounds to 0.87; this local feeds only the tieback fields below,
                        ' not FS_ULT.
                        STR_recommendedResistanceFactor = System.Math.Round(1 / 1.15, 3)
                        Members_DES = 2
                        UsesSoilCode = True
                        CodeIndex_Soil = 2
                        Me.AllowUserToDeleteAddDS = False
                        FS_GEO = 1.35
                        FS_ULTservice = 1
                        GC(i).FS_MinClassicToe = 1.05

                        GC(i).Use_CustomFSallSTRtiebacks = True
                        GC(i).FS_TiebackSTR = STR_recommendedResistanceFactor
                        GC(i).FS_TiebackSTRhighstrength = STR_recommendedResistanceFactor

                        GC(i).CodeIndex_Timber = 1
                        GC(i).PreferredBearingCapEquation = 3

                    Case 1
                        CodeName = "USA - ASD (1989)"
                        CodeIndex_CONC = 25
                        CodeIndex_STEEL = 0
                        CodeIndex_SupportALL_STEEL = 0
                        ' Steel member checks use index 0 while ultimate screening uses
                        ' CANADIAN_CASE_6_CRANE as its index, so this is one of the two cases
                        ' where the support steel indices differ.
                        CodeIndex_SupportULT_STEEL = CANADIAN_CASE_6_CRANE

                        FS_ULT = 1.6
                        STR_recommendedResistanceFactor = 0.6
                        Members_DES = 1
                        UsesSoilCode = False
                        CodeIndex_Soil = 0  '  index IN CLASS ARRAY
                        Me.AllowUserToDeleteAddDS = True
                        FS_GEO = 2
                        FS_ULTservice = 1.6

                        GC(i).FS_MinClassicToe = 1.5

                        GC(i).Use_CustomFSallSTRtiebacks = True
                        GC(i).FS_TiebackSTR = STR_recommendedResistanceFactor
                        GC(i).FS_TiebackSTRhighstrength = STR_recommendedResistanceFactor

                    Case 2
                        CodeName = "USA - LRFD (Service)"
                        CodeIndex_CONC = 25
                        CodeIndex_STEEL = 29
                        CodeIndex_SupportALL_STEEL = CodeIndex_STEEL
                        CodeIndex_SupportULT_STEEL = CodeIndex_STEEL

                        FS_ULT = 1.6
                        STR_recommendedResistanceFactor = 0.6
                        Members_DES = 1
                        UsesSoilCode = False
                        CodeIndex_Soil = 0
                        Me.AllowUserToDeleteAddDS = True
                        FS_GEO = 2
                        FS_ULTservice = 1.6

                        GC(i).FS_MinClassicToe = 1.5
                        GC(i).FS_MinClassicToeCantilever = 1.5
                        GC(i).Use_CustomFSallSTRtiebacks = True
                        GC(i).FS_TiebackSTR = 0.65
                        GC(i).FS_TiebackSTRhighstrength = 0.6
                        GC(i).CodeIndex_Timber = 1
                    Case 3
                        CodeName = "ITALIAN Norm. 2008 (ULS)"
                        CodeIndex_CONC = 6
                        CodeIndex_STEEL = 12
                        CodeIndex_SupportALL_STEEL = CodeIndex_STEEL
                        CodeIndex_SupportULT_STEEL = CodeIndex_STEEL

                        FS_ULT = 1.0
                        STR_recommendedResistanceFactor = System.Math.Round(1 / 1.15, 3)
                        Members_DES = 2
                        UsesSoilCode = True
                        CodeIndex_Soil = 3
                        Me.AllowUserToDeleteAddDS = False
                        FS_GEO = 1.35
                        FS_ULTservice = 1

                        GC(i).FS_MinClassicToe = 1.05
                        GC(i).FS_MinClassicToeCantilever = 1.2

                        GC(i).Use_CustomFSallSTRtiebacks = True
                        GC(i).FS_TiebackSTR = STR_recommendedResistanceFactor
                        GC(i).FS_TiebackSTRhighstrength = STR_recommendedResistanceFactor
                        GC(i).CodeIndex_Timber = 1
                        GC(i).PreferredBearingCapEquation = 3
                    Case 4
                        CodeName = "USA - AASHTO 2010 8th edition bridge design manual"
                        CodeIndex_CONC = 25
                        CodeIndex_STEEL = CANADIAN_CASE_6_CRANE
                        CodeIndex_SupportALL_STEEL = CodeIndex_STEEL
                        CodeIndex_SupportULT_STEEL = CodeIndex_STEEL

                        FS_ULT = 1.0
                        STR_recommendedResistanceFactor = 0.8
                        Members_DES = 1
                        UsesSoilCode = False
                        CodeIndex_Soil = 0
                        Me.AllowUserToDeleteAddDS = True
                        FS_GEO = 1
                        FS_ULTservice = 1

                        ' Case 4 is the only case that turns on custom recommendations and resizes
                        ' both arrays to four entries: 1.0, Round(1/0.65, 3) = 1.538, Round(1/0.7,
                        ' 3) = 1.429, and 2.0.
                        GC(i).HasFS_GeoCustomRecommendations = True
                        ReDim GC(i).FS_GeoRecommend(3)
                        ReDim GC(i).FS_GeoDescribe(3)
                        GC(i).FS_GeoRecommend(0) = 1.0
                        GC(i).FS_GeoDescribe(0) = "For ground anchors that are tested to their ultimate load."
                        GC(i).FS_GeoRecommend(1) = System.Math.Round(1 / 0.65, 3)
                        GC(i).FS_GeoDescribe(1) = "For ground anchors in cohesionless soils with presumptive ultimate bond values (preliminary design)."
                        GC(i).FS_GeoRecommend(2) = System.Math.Round(1 / 0.7, 3)
                        GC(i).FS_GeoDescribe(2) = "For ground anchors in cohesive soils with presumptive ultimate bond values (preliminary design)."
                        GC(i).FS_GeoRecommend(3) = System.Math.Round(2.0, 3)
                        GC(i).FS_GeoDescribe(3) = "For ground anchors in rocks with presumptive ultimate bond values (preliminary design)."

                        GC(i).FS_MinClassicToe = 1.05
                        GC(i).FS_MinClassicToeCantilever = 1.2

                        GC(i).Use_CustomFSallSTRtiebacks = True
                        GC(i).FS_TiebackSTR = STR_recommendedResistanceFactor
                        GC(i).FS_TiebackSTRhighstrength = STR_recommendedResistanceFactor

                        GC(i).CodeIndex_Timber = 1
                    Case 5
                        CodeName = "Eurocode 2007 (ULS Parts 2, 3, 7), but with FS=1.5"
                        CodeIndex_CONC = CANADIAN_CASE_4_CRANE
                        CodeIndex_STEEL = 5
                        CodeIndex_SupportALL_STEEL = CodeIndex_STEEL
                        CodeIndex_SupportULT_STEEL = CodeIndex_STEEL

                        FS_ULT = 1
                        STR_recommendedResistanceFactor = System.Math.Round(1 / 1.15, 3)
                        Members_DES = 2
                        ' The soil code is off, yet CodeIndex_Soil is still set to 2 and copied
                        ' into the slot.
                        UsesSoilCode = False
                        CodeIndex_Soil = 2
                        Me.AllowUserToDeleteAddDS = False

                        'this is special, we are using a val of 2.0
                        FS_GEO = 2
                        FS_ULTservice = 1.5
                        GC(i).FS_MinClassicToe = 1.5
                        GC(i).FS_MinClassicToeCantilever = 1.5

                        GC(i).Use_CustomFSallSTRtiebacks = True
                        GC(i).FS_TiebackSTR = 0.65
                        GC(i).FS_TiebackSTRhighstrength = 0.6

                        GC(i).CodeIndex_Timber = 1

                    Case 6
                        ' Sets no tieback overrides, so the slot keeps the constructor's False,
                        ' 0.65 and 0.6.
                        CodeName = "DIN EC7 (ULS Parts 2, 3, 7)"
                        CodeIndex_CONC = 2
                        CodeIndex_STEEL = CANADIAN_CASE_3_CRANE
                        CodeIndex_SupportALL_STEEL = CodeIndex_STEEL
                        CodeIndex_SupportULT_STEEL = CodeIndex_STEEL

                        FS_ULT = 1
                        STR_recommendedResistanceFactor = System.Math.Round(1 / 1.15, 3)
                        Members_DES = 2
                        UsesSoilCode = True
                        CodeIndex_Soil = 6
                        Me.AllowUserToDeleteAddDS = False
                        FS_GEO = 1.35
                        FS_ULTservice = 1

                        GC(i).FS_MinClassicToe = 1.05
                        GC(i).FS_MinClassicToeCantilever = 1.2
                        GC(i).CodeIndex_Timber = 1
                        GC(i).PreferredBearingCapEquation = 3
                    Case 7
                        CodeName = "BS-EN (ULS Parts 2, 3, 7)"
                        CodeIndex_CONC = CANADIAN_CASE_4_CRANE
                        CodeIndex_STEEL = 15
                        CodeIndex_SupportALL_STEEL = CodeIndex_STEEL
                        CodeIndex_SupportULT_STEEL = CodeIndex_STEEL

                        FS_ULT = 1
                        STR_recommendedResistanceFactor = System.Math.Round(1 / 1.15, 3)
                        Members_DES = 2
                        UsesSoilCode = True
                        CodeIndex_Soil = 8
                        Me.AllowUserToDeleteAddDS = False
                        FS_GEO = 1.35
                        FS_ULTservice = 1

                        GC(i).FS_MinClassicToe = 1.05
                        GC(i).FS_MinClassicToeCantilever = 1.2

                        GC(i).Use_CustomFSallSTRtiebacks = True
                        GC(i).FS_TiebackSTR = STR_recommendedResistanceFactor
                        GC(i).FS_TiebackSTRhighstrength = STR_recommendedResistanceFactor

                        GC(i).CodeIndex_Timber = 1
                        GC(i).PreferredBearingCapEquation = 3
                    Case 8
                        CodeName = "GR-EC7 (ULS Parts 2, 3, 7)"
                        CodeIndex_CONC = CANADIAN_CASE_3_CRANE
                        CodeIndex_STEEL = CANADIAN_CASE_5_CRANE
                        CodeIndex_SupportALL_STEEL = CodeIndex_STEEL
                        CodeIndex_SupportULT_STEEL = CodeIndex_STEEL

                        FS_ULT = 1
                        STR_recommendedResistanceFactor = System.Math.Round(1 / 1.15, 3)
                        Members_DES = 2
                        UsesSoilCode = True
                        CodeIndex_Soil = 4
                        Me.AllowUserToDeleteAddDS = False
                        FS_GEO = 1.35
                        FS_ULTservice = 1

                        GC(i).FS_MinClassicToe = 1.05
                        GC(i).FS_MinClassicToeCantilever = 1.2

                        GC(i).Use_CustomFSallSTRtiebacks = True
                        GC(i).FS_TiebackSTR = STR_recommendedResistanceFactor
                        GC(i).FS_TiebackSTRhighstrength = STR_recommendedResistanceFactor

                        GC(i).CodeIndex_Timber = 1
                        GC(i).PreferredBearingCapEquation = 3
                    Case 9
                        CodeName = "XP EC7 (ULS Parts 2, 3, 7)"
                        CodeIndex_CONC = 4
                        CodeIndex_STEEL = 5
                        CodeIndex_SupportALL_STEEL = CodeIndex_STEEL
                        CodeIndex_SupportULT_STEEL = CodeIndex_STEEL

                        FS_ULT = 1
                        STR_recommendedResistanceFactor = System.Math.Round(1 / 1.15, 3)
                        Members_DES = 2
                        UsesSoilCode = True
                        CodeIndex_Soil = 5
                        Me.AllowUserToDeleteAddDS = False
                        FS_GEO = 1.35
                        FS_ULTservice = 1

                        GC(i).FS_MinClassicToe = 1.05
                        GC(i).FS_MinClassicToeCantilever = 1.2
                        GC(i).CodeIndex_Timber = 1
                        GC(i).PreferredBearingCapEquation = 3

                    Case 10
                        CodeName = "USA - AISC 360-16 (Service)"
                        CodeIndex_CONC = 25
                        CodeIndex_STEEL = 30
                        CodeIndex_SupportALL_STEEL = 30
                        ' Members use index 30 while ultimate screening uses 29, the same index
                        ' case 2 uses for all steel.
                        CodeIndex_SupportULT_STEEL = 29

                        FS_ULT = 1.6
                        STR_recommendedResistanceFactor = 0.6
                        Members_DES = 1
                        UsesSoilCode = False
                        CodeIndex_Soil = 0
                        Me.AllowUserToDeleteAddDS = True
                        FS_GEO = 2
                        FS_ULTservice = 1.6
                        GC(i).FS_MinClassicToe = 1.5
                        GC(i).FS_MinClassicToeCantilever = 1.5
                        GC(i).Use_CustomFSallSTRtiebacks = True
                        GC(i).FS_TiebackSTR = STR_recommendedResistanceFactor
                        GC(i).FS_TiebackSTRhighstrength = STR_recommendedResistanceFactor

                        ' Set to 0 explicitly, which matches the constructor value.
                        GC(i).CodeIndex_Timber = 0
                    Case 11

                        CodeName = "China CN (Level 1)"
                        CodeIndex_CONC = CANADIAN_CASE_6_CRANE
                        CodeIndex_STEEL = 28
                        CodeIndex_SupportALL_STEEL = 28
                        CodeIndex_SupportULT_STEEL = 28

                        FS_ULT = 1.1
                        STR_recommendedResistanceFactor = 0.71
                        Members_DES = 5
                        UsesSoilCode = True
                        CodeIndex_Soil = 12
                        Me.AllowUserToDeleteAddDS = True
                        FS_GEO = 1.8
                        FS_ULTservice = 1.1

                        GC(i).FS_MinClassicToe = 1.2
                        GC(i).FS_MinClassicToeCantilever = 1.2
                        GC(i).Use_CustomFSallSTRtiebacks = True
                        GC(i).FS_TiebackSTR = STR_recommendedResistanceFactor
                        GC(i).FS_TiebackSTRhighstrength = STR_recommendedResistanceFactor
                        GC(i).CodeIndex_Timber = 0

                        ' This call runs after the slot's own direct assignments but before the
                        ' common copy block, so any field it writes that the block also copies
                        ' (name, FS_GEO, indices and so on) ends up with the block's value.
                        Call SetCNCodeModeProp(GC(i))


                    Case 14
                        CodeName = "China CN (Level 2)"
                        CodeIndex_CONC = CANADIAN_CASE_6_CRANE
                        CodeIndex_STEEL = 28
                        CodeIndex_SupportALL_STEEL = 28
                        CodeIndex_SupportULT_STEEL = 28

                        FS_ULT = 1.1
                        STR_recommendedResistanceFactor = 0.71
                        Members_DES = 5
                        UsesSoilCode = True
                        CodeIndex_Soil = 13
                        Me.AllowUserToDeleteAddDS = True
                        ' The three China levels differ in CodeIndex_Soil (12, 13, 14) and FS_GEO
                        ' (1.8, 1.6, 1.4); the other values set here are the same.
                        FS_GEO = 1.6
                        FS_ULTservice = 1.1


                        GC(i).FS_MinClassicToe = 1.2
                        GC(i).FS_MinClassicToeCantilever = 1.2
                        GC(i).Use_CustomFSallSTRtiebacks = True
                        GC(i).FS_TiebackSTR = STR_recommendedResistanceFactor
                        GC(i).FS_TiebackSTRhighstrength = STR_recommendedResistanceFactor

                        GC(i).CodeIndex_Timber = 0

                        Call SetCNCodeModeProp(GC(i))

                    Case 15
                        CodeName = "China CN (Level 3)"
                        CodeIndex_CONC = CANADIAN_CASE_6_CRANE
                        CodeIndex_STEEL = 28
                        CodeIndex_SupportALL_STEEL = 28
                        CodeIndex_SupportULT_STEEL = 28

                        FS_ULT = 1.1
                        STR_recommendedResistanceFactor = 0.71
                        Members_DES = 5
                        UsesSoilCode = True
                        CodeIndex_Soil = 14
                        Me.AllowUserToDeleteAddDS = True
                        FS_GEO = 1.4
                        FS_ULTservice = 1.1

                        GC(i).FS_MinClassicToe = 1.2
                        GC(i).FS_MinClassicToeCantilever = 1.2
                        GC(i).Use_CustomFSallSTRtiebacks = True
                        GC(i).FS_TiebackSTR = STR_recommendedResistanceFactor
                        GC(i).FS_TiebackSTRhighstrength = STR_recommendedResistanceFactor

                        GC(i).CodeIndex_Timber = 0

                        Call SetCNCodeModeProp(GC(i))


                    Case 12

                        CodeName = "BS5950 2000 with FS=1.5"
                        CodeIndex_CONC = CANADIAN_CASE_4_CRANE
                        CodeIndex_STEEL = 26
                        CodeIndex_SupportALL_STEEL = CodeIndex_STEEL
                        CodeIndex_SupportULT_STEEL = CodeIndex_STEEL

                        FS_ULT = 1.5
                        STR_recommendedResistanceFactor = 0.6
                        Members_DES = 2
                        UsesSoilCode = False
                        CodeIndex_Soil = 0
                        Me.AllowUserToDeleteAddDS = True
                        FS_GEO = 2
                        FS_ULTservice = 1.5
                        GC(i).FS_MinClassicToe = 1.5
                        GC(i).FS_MinClassicToeCantilever = 1.5
                        GC(i).Use_CustomFSallSTRtiebacks = True
                        GC(i).FS_TiebackSTR = 0.65
                        GC(i).FS_TiebackSTRhighstrength = 0.6
                        GC(i).CodeIndex_Timber = 1

                        GC(i).PreferredBearingCapEquation = 3
                    Case 13
                        CodeName = "AS/NZ Australian Concrete"
                        CodeIndex_CONC = CANADIAN_CASE_5_CRANE
                        CodeIndex_STEEL = 27
                        CodeIndex_SupportALL_STEEL = CodeIndex_STEEL
                        CodeIndex_SupportULT_STEEL = CodeIndex_STEEL

                        FS_ULT = 1.5
                        STR_recommendedResistanceFactor = 0.6
                        Members_DES = 2
                        UsesSoilCode = False
                        CodeIndex_Soil = 0
                        Me.AllowUserToDeleteAddDS = True
                        FS_GEO = 2
                        FS_ULTservice = 1.5
                        GC(i).FS_MinClassicToe = 1.5
                        GC(i).FS_MinClassicToeCantilever = 1.5
                        GC(i).Use_CustomFSallSTRtiebacks = True
                        GC(i).FS_TiebackSTR = 0.65
                        GC(i).FS_TiebackSTRhighstrength = 0.6
                        GC(i).CodeIndex_Timber = 1

                        GC(i).PreferredBearingCapEquation = 3
                    Case 16
                        CodeName = "AS/NZ Australian Piling AS2159-2009"
                        CodeIndex_CONC = CANADIAN_CASE_5_CRANE
                        CodeIndex_STEEL = 27
                        CodeIndex_SupportALL_STEEL = CodeIndex_STEEL
                        CodeIndex_SupportULT_STEEL = CodeIndex_STEEL

                        ' 1/0.9 = 1.1111…, which rounds to 1.111. The tieback values below are the
                        ' literals 0.9 and 0.8, not this local.
                        FS_ULT = System.Math.Round(1 / 0.9, 3)
                        STR_recommendedResistanceFactor = 0.9
                        Members_DES = 2
                        UsesSoilCode = False
                        CodeIndex_Soil = 0
                        Me.AllowUserToDeleteAddDS = True
                        FS_GEO = 1.1
                        FS_ULTservice = 1
                        GC(i).FS_MinClassicToe = 1.0
                        GC(i).Use_CustomFSallSTRtiebacks = True
                        GC(i).FS_TiebackSTR = 0.9
                        GC(i).FS_TiebackSTRhighstrength = 0.8

                        ' The only case that changes RiskAnalysisMethod; it also leaves
                        ' FS_MinClassicToeCantilever and CodeIndex_Timber at the constructor
                        ' values.
                        GC(i).RiskAnalysisMethod = 1

                End Select

                ' Runs for every slot after the Select, so these fields always come from the
                ' locals even when a case or SetCNCodeModeProp set them directly.
                GC(i).CodeIndex_Wall_CONC = CodeIndex_CONC
                GC(i).CodeIndex_SupportALL_CONC = CodeIndex_CONC
                GC(i).CodeIndex_SupportULT_CONC = CodeIndex_CONC

                GC(i).CodeIndex_Wall_STEEL = CodeIndex_STEEL
                GC(i).CodeIndex_SupportALL_STEEL = CodeIndex_SupportALL_STEEL
                GC(i).CodeIndex_SupportULT_STEEL = CodeIndex_SupportULT_STEEL

                GC(i).Members_DES = Members_DES
                GC(i).UsesSoilCode = UsesSoilCode
                GC(i).CodeIndex_Soil = CodeIndex_Soil
                GC(i).FS_GEO = FS_GEO
                GC(i).FS_ULT = FS_ULT
                GC(i).FS_ULTservice = FS_ULTservice
                GC(i).name = CodeName
                ' No local has this name, so it reads the field of the instance running
                ' SetDefault, which the current case has just set.
                GC(i).AllowUserToDeleteAddDS = AllowUserToDeleteAddDS
                ' Set unconditionally, so no code mode built here turns this off.
                GC(i).ApplyConcreteServiceCodeB = True
            Next
        End Sub
        ''' <summary>
        ''' Fills a list-style control, passed late-bound as Object, with the mode names. Entry i in
        ''' the list is GC(i), because names are added in array order. Both steps swallow every
        ''' exception: a failed Clear still lets the fill run, and a Nothing array or slot stops the
        ''' fill, keeping the names already added.
        ''' </summary>
        Public Sub UpdateList(ByRef sender As Object, ByRef GC() As GeneralCodeMode)
            Dim i As Int32
            Dim UPPERBOUND As Int32
            Try
                ' Late binding means any object with an Items collection that has Clear and Add
                ' works here; any other object throws, and the Catch ignores it.
                sender.Items.Clear()
            Catch ex As Exception

            End Try
            'fill the combobox
            Try
                ' If GC is Nothing this throws before any Add, so the control is left empty after
                ' the Clear above.
                UPPERBOUND = GC.GetUpperBound(0)
                For i = 0 To UPPERBOUND
                    sender.Items.Add(GC(i).name)
                Next
            Catch ex As Exception

            End Try
        End Sub


    End Class
End Module
