''' <summary>
''' Builds and serves a fixed catalog of retaining wall kinds, where each entry is a WallTypeClass
''' object whose flags say which materials, steel member, concrete section and fill options apply.
''' SetDefaultWallTypeClasses fills the module-level WallTypeClasses array through
''' SetDefaultWallTypes. That method creates one entry per TYPE_ index and lets SetWallType set its
''' fields, one case per type, so the array must be built before any entry is read.
''' PassSettingsToWall then copies a chosen entry onto a Wall: it turns SteelBeamType into a
''' Beam.Type code, writes the section type into the wall's Diaphragm entries and recalculates the
''' width for some categories. DetermineWallTypeClassInteger goes the other way, mapping a wall's
''' stored category, beam code and concrete flags back to a catalog index, and small query functions
''' test SteelBeamType.
''' </summary>
Module MOD_WallTypeClass
    ''' <summary>
    ''' This is Nothing until SetDefaultWallTypeClasses runs. After that it is indexed by the TYPE_
    ''' constants.
    ''' </summary>
    Public WallTypeClasses() As WallTypeClass
    ''' <summary>
    ''' Builds the global catalog. The temporary object exists only to call SetDefaultWallTypes.
    ''' Calling this again replaces every entry, so earlier edits are lost. The descriptions use
    ''' whatever LangNumber holds at the time of the call.
    ''' </summary>
    Public Sub SetDefaultWallTypeClasses()
        Dim W As New WallTypeClass
        ' WallTypeClasses is passed ByRef, so the array built inside replaces the module field.
        ' Any variable that already held the old array keeps the old entries, and those are not
        ' refreshed by this call.
        W.SetDefaultWallTypes(WallTypeClasses)
    End Sub
    ''' <summary>
    ''' Each instance is one catalog entry: a set of flags and numeric codes describing one wall
    ''' kind. SetWallType fills them, and PassSettingsToWall and the Is query functions below read
    ''' them. The class also holds the TYPE_, ConcSection_ and steel beam constants that index and
    ''' describe the entries.
    ''' </summary>
    Class WallTypeClass
        ''' <summary>
        ''' Display name of the entry. SetWallType picks it from LangNumber for most types, so the
        ''' text depends on LangNumber at the moment the catalog is built, not when it is shown.
        ''' </summary>
        Public Describe As String
        ''' <summary>
        ''' WallType holds a wall category number, not a TYPE_ constant. SetWallType uses 0 for
        ''' soldier pile, 1 sheet pile, 2 secant, 3 tangent, 4 diaphragm, 5 SPTC, 6 custom, 8
        ''' combined sheet pile and 9 box sheet. Timber and vinyl sheets get 10 and 11.
        ''' </summary>
        Public WallType As Integer
        ''' <summary>
        ''' PileType holds one of the TYPE_SP_ values 0 to 6, or -1 when there is no pile. The
        ''' timber types use 7.
        ''' </summary>
        Public PileType As Integer
        ''' <summary>
        ''' True for the entries whose section involves concrete. These are the reinforced, soil mix
        ''' and filled-pipe soldier types, and every secant, tangent, diaphragm and SPTC type.
        ''' </summary>
        Public UsesConcreteMAT As Boolean
        ''' <summary>
        ''' Set True only in the reinforced concrete cases that also use rebar.
        ''' TYPE_Secant_Hbeam_Reinforced2nd uses rebar but leaves this False.
        ''' </summary>
        Public ShowConcreteTAB As Boolean
        ''' <summary>
        ''' True where a steel member sits in concrete: the filled soldier pipe and every secant,
        ''' tangent and SPTC type that carries a steel member.
        ''' </summary>
        Public ShowConcreteEffective As Boolean
        ''' <summary>
        ''' The constructor default is True, and every SetWallType case writes it again, so the
        ''' value always comes from the chosen case.
        ''' </summary>
        Public UsesSteelMAT As Boolean
        Public UsesRebarMAT As Boolean
        ''' <summary>
        ''' Reset to False at the start of SetWallType. Only the three soil mix cases (6, 11 and 18)
        ''' set it True.
        ''' </summary>
        Public UsesUnreinforcedPileConcrete As Boolean
        ''' <summary>
        ''' Reset to False at the start of SetWallType. Only TYPE_SP_TimberPile and Type_SheetTimber
        ''' set it True, and no other material flag is True for those two.
        ''' </summary>
        Public UsesTimberMAT As Boolean
        ''' <summary>
        ''' Together with UsesRebarMAT, this decides W.UseReinforcement in PassSettingsToWall. That
        ''' value then selects the reinforced or soil mix branch in DetermineWallTypeClassInteger
        ''' and controls the width recalculation for categories 0, 2 and 3.
        ''' </summary>
        Public IsReinforcedConcrete As Boolean
        ''' <summary>
        ''' True only for the three soil mix types. It is copied to W.UsePlainConcrete, which is the
        ''' only thing that separates soil mix from reinforced concrete when a wall is read back.
        ''' </summary>
        Public IsPlainConcrete As Boolean
        ''' <summary>
        ''' Holds one of the ConcSection_Type_ values. PassSettingsToWall copies it into every
        ''' Diaphragm entry of the wall, and for WallType 4 it also picks how the web thickness is
        ''' adjusted.
        ''' </summary>
        Public ConcreteSectionType As Integer
        Public UsesSteelBeam As Boolean
        ''' <summary>
        ''' Holds one of the steel beam constants, NoSteelBeam to IsHSSsteelBeamType.
        ''' PassSettingsToWall turns it into W.Beam.Type and W.UseDoubleChannel, and the Is query
        ''' functions test it.
        ''' </summary>
        Public SteelBeamType As Integer
        ''' <summary>
        ''' True for the constructor default, TYPE_SheetPile, the three combined sheet pile types
        ''' and the vinyl type. The two box sheet types set it False.
        ''' </summary>
        Public IsSheetPile As Boolean
        ''' <summary>
        ''' Neither the constructor nor the reset block in SetWallType writes this field, so it
        ''' starts as the Boolean default False.
        ''' </summary>
        Public IsVinylSheet As Boolean
        ''' <summary>
        ''' True only for the four pipe types that can hold concrete: the filled soldier pipe, the
        ''' secant pipe, the tangent pipe and the SPTC pipe. ShowFillWithConcreteOptions follows the
        ''' same pattern.
        ''' </summary>
        Public ShowFillWithConcrete As Boolean
        ''' <summary>
        ''' True for the secant H beam, HS and reinforced-secondary types, and for the secant,
        ''' tangent and SPTC pipe types. The filled soldier pipe shows the fill option but leaves it
        ''' disabled.
        ''' </summary>
        Public EnableFillWithConcrete As Boolean
        Public ShowFillWithConcreteOptions As Boolean
        ''' <summary>
        ''' Only TYPE_SP_SteelPile_Concrete and TYPE_SPTC_PIPES start with fill on.
        ''' PassSettingsToWall copies this to W.FillWConcrete for every type, so an entry with False
        ''' clears any fill the wall had.
        ''' </summary>
        Public FillWithConcrete As Boolean

        ''' <summary>
        ''' Set to the type index by SetDefaultWallTypes.
        ''' </summary>
        Public ImageIndex As Integer = 0
        Public IsCustom As Boolean
        ''' <summary>
        ''' EnableSoldierPileEffects is reset at the start of SetWallType. Only soldier pile cases
        ''' set it True.
        ''' </summary>
        Public EnableOffsetPiles, EnableSoldierPileEffects As Boolean
        ''' <summary>
        ''' IsCombinedSheetPileWall and IsBoxSheet are reset at the start of SetWallType.
        ''' HasSecondaryPile is not.
        ''' </summary>
        Public IsCombinedSheetPileWall, IsBoxSheet, HasSecondaryPile As Boolean


        ''' <summary>
        ''' Each value is both a catalog index and an image index, and the numbers run from 0 to 41
        ''' without gaps. Changing a number moves an entry and its image.
        ''' </summary>
        Public Const TYPE_SP_ReinforcedConcrete = 0
        Public Const TYPE_SP_SteelBeam_H = 1
        Public Const TYPE_SP_SteelPipe_Empty = 2
        Public Const TYPE_SP_SteelPile_Concrete = 3
        Public Const TYPE_SP_SteelDoubleChannel = 4
        Public Const TYPE_SP_SteelSingleChannel = 5
        Public Const TYPE_SP_SoilMix = 6
        ''' <summary>
        ''' Besides indexing the sheet pile entry, this number is the PileType that the two timber
        ''' cases assign.
        ''' </summary>
        Public Const TYPE_SheetPile = 7
        Public Const TYPE_Secant_RC = 8
        Public Const TYPE_Secant_Hbeam = 9
        Public Const TYPE_Secant_Pipe = 10
        Public Const TYPE_Secant_SoilMix = 11
        Public Const TYPE_Secant_DoubleChannel = 12
        Public Const TYPE_Secant_SingleChannel = 13
        Public Const TYPE_Tangent_RC = 14
        Public Const TYPE_Tangent_Hbeam = 15
        Public Const TYPE_Tangent_PipesConcrete = 16
        Public Const TYPE_Tangent_DoubleChannels = 17
        Public Const TYPE_Tangent_SoilMix = 18
        Public Const TYPE_Tangent_SingleChannel = 19
        Public Const TYPE_Diaphragm_RECT = 20
        Public Const TYPE_SPTC_Hbeam = 21
        Public Const TYPE_SPTC_PIPES = 22
        Public Const TYPE_SPTC_DoubleChannels = 23
        Public Const TYPE_SPTC_SingleChannels = 24
        ''' <summary>
        ''' Its entry gets WallType 6, which DetermineWallTypeClassInteger maps straight back to
        ''' this index.
        ''' </summary>
        Public Const TYPE_Custom = 25
        ''' <summary>
        ''' The three combined indices 26 to 28 all get WallType 8 and IsCombinedSheetPileWall True.
        ''' </summary>
        Public Const TYPE_Combined_SheetPile_SingleH = 26
        Public Const TYPE_Combined_SheetPile_DoubleH = 27
        Public Const TYPE_Combined_SheetPile_Pipes = 28
        Public Const TYPE_Diaphragm_Tsection = 29
        Public Const TYPE_Diaphragm_TsectionInverted = 30
        ''' <summary>
        ''' The two box sheet indices 31 and 32 get WallType 9 and IsBoxSheet True.
        ''' </summary>
        Public Const TYPE_SheetPiles_BoxZ = 31
        Public Const TYPE_SheetPiles_DoubleBoxU = 32
        ''' <summary>
        ''' A wall set from this entry has WallType 0 and UseReinforcement False. It therefore reads
        ''' back through the steel soldier branches, and which one depends on the Beam.Type the wall
        ''' already held.
        ''' </summary>
        Public Const TYPE_SP_TimberPile = 33
        Public Const TYPE_Secant_RC_Reinforced2nd = 34
        Public Const TYPE_Secant_Hbeam_Reinforced2nd = 35
        Public Const TYPE_SP_HS = 36
        Public Const TYPE_SECANT_HS = 37
        Public Const TYPE_TANGENT_HS = 38
        Public Const Type_SheetTimber = 39
        Public Const TYPE_SP_RECT = 40
        Public Const TYPE_SheetVinyl = 41

        ''' <summary>
        ''' These values are not in declaration order. They are written unchanged into
        ''' Diaphragm(i).Type by PassSettingsToWall, so renumbering one changes the section type
        ''' each wall receives.
        ''' </summary>
        Public Const ConcSection_Type_Rectangular = 0
        Public Const ConcSection_Type_T_beam = 1
        Public Const ConcSection_Type_Reversed_T_beam = 2
        ''' <summary>
        ''' SetWallType never chooses G_beam, Reversed_G_beam or Custom. The catalog only produces
        ''' Rectangular, T_beam, Reversed_T_beam and Circular, so these three reach a wall only
        ''' through other code.
        ''' </summary>
        Public Const ConcSection_Type_G_beam = 6
        Public Const ConcSection_Type_Circular = 4
        Public Const ConcSection_Type_Custom = 5
        Public Const ConcSection_Type_Reversed_G_beam = 3


        ''' <summary>
        ''' PassSettingsToWall converts these to Beam.Type: beam 0, pipe 1, HSS 2, single and double
        ''' channel 3.
        ''' </summary>
        Public Const NoSteelBeam = 0
        Public Const IsSteelBeamType = 1
        Public Const IsSteelPipeType = 2
        Public Const IsSteelChannelType = 3
        ''' <summary>
        ''' PassSettingsToWall gives this the same Beam.Type 3 as IsSteelChannelType and also sets
        ''' UseDoubleChannel True. That flag is all that keeps the two apart on the wall.
        ''' </summary>
        Public Const IsDoubleChannelType = 4
        ''' <summary>
        ''' Maps to Beam.Type 2. DetermineWallTypeClassInteger has no branch for 2, so HSS walls
        ''' read back through the H beam branches.
        ''' </summary>
        Public Const IsHSSsteelBeamType = 5

        ''' <summary>
        ''' Defaults give a steel sheet pile wall. These values stay for any field that the chosen
        ''' SetWallType case does not set.
        ''' </summary>
        Public Sub New()
            ' The constructor text is always English. SetWallType replaces it for every type that
            ' has a case, so only an object never passed through SetWallType keeps this text.
            Me.Describe = "Sheet pile wall"
            ' IsSteelBeamType has the value 1, the same number SetWallType uses for the sheet-pile
            ' wall category.
            Me.WallType = WallTypeClass.IsSteelBeamType
            ' -1 marks an entry with no pile. TYPE_SheetPile and TYPE_Custom also assign -1.
            Me.PileType = -1
            Me.UsesConcreteMAT = False
            Me.ShowConcreteTAB = False
            Me.ShowConcreteEffective = False
            Me.UsesRebarMAT = False
            ' Steel material is on by default because the default entry is a steel sheet pile.
            ' Each SetWallType case writes this flag again.
            Me.UsesSteelMAT = True
            Me.IsReinforcedConcrete = False
            Me.IsPlainConcrete = False
            ' Every SetWallType case writes ConcreteSectionType. This Circular default therefore
            ' survives only on an object that skips SetWallType or gets an iType that has no case.
            Me.ConcreteSectionType = WallTypeClass.ConcSection_Type_Circular
            ' Sheet pile is the default kind, so IsSheetPile starts True. TYPE_SheetPile, the
            ' combined types and the vinyl type also end with True.
            Me.IsSheetPile = True
            Me.UsesSteelBeam = False
            ' Several cases do not set SteelBeamType: soil mix, sheet pile, secant and tangent
            ' reinforced concrete, diaphragm, custom, timber and vinyl. On a new object they keep
            ' this NoSteelBeam, so PassSettingsToWall leaves the wall's Beam.Type alone for them.
            Me.SteelBeamType = WallTypeClass.NoSteelBeam
            Me.ShowFillWithConcrete = False
            ' FillWithConcrete starts False. Only the two cases that set it True change this, so
            ' most entries pass False to the wall.
            Me.FillWithConcrete = False
            Me.ShowFillWithConcreteOptions = False
            Me.EnableFillWithConcrete = False
            Me.IsCustom = False
            ' Offset piles are off by default. The soldier, tangent and SPTC pipe cases turn them
            ' on, and every secant case leaves them off.
            Me.EnableOffsetPiles = False
            Me.EnableSoldierPileEffects = False
        End Sub
        ''' <summary>
        ''' W is ByRef because the ReDim below builds a new array. Without ByRef the caller's
        ''' variable, such as the module's WallTypeClasses, would not receive that array and would
        ''' stay as it was.
        ''' </summary>
        Public Sub SetDefaultWallTypes(ByRef W() As WallTypeClass)
            ' The array runs from 0 to 41, one entry per TYPE_ constant, so an entry's index
            ' equals its type number. A new type with a larger number needs this bound raised.
            ReDim W(TYPE_SheetVinyl)
            ' Each index gets a new object, so the constructor defaults plus the chosen case
            ' decide every field. This also means HasSecondaryPile and IsVinylSheet cannot carry
            ' over from another type.
            For i As Integer = 0 To W.GetUpperBound(0)
                W(i) = New WallTypeClass
                ' The image index is tied to the type number, so image order must follow TYPE_
                ' constant order.
                W(i).ImageIndex = i
                ' The same entry is both the caller and the W argument, so SetWallType's writes
                ' land on W(i). SetWallType only reads iType, so passing the loop counter ByRef
                ' does not disturb the loop.
                W(i).SetWallType(W(i), i)
                ' SetWallType does not touch ImageIndex, so after this line the entry's ImageIndex
                ' equals i.
                W(i).ImageIndex = i
            Next

        End Sub
        ''' <summary>
        ''' Applies one catalog type to W. It writes to the W passed in, not to Me. The flags reset
        ''' here are left unset by many cases, so resetting them first stops a reused object from
        ''' keeping values from an earlier type. HasSecondaryPile and IsVinylSheet are not in this
        ''' list. They keep W's earlier value unless the chosen case sets them.
        ''' </summary>
        Sub SetWallType(ByRef W As WallTypeClass, ByRef iType As Integer)
            W.EnableSoldierPileEffects = False
            W.IsCombinedSheetPileWall = False
            W.UsesUnreinforcedPileConcrete = False
            W.IsBoxSheet = False
            W.UsesTimberMAT = False
            ' An iType with no matching case leaves W with its earlier values apart from the five
            ' flags just reset. For a new object those are the constructor's sheet-pile defaults.
            Select Case iType
                ' Round trip: WallType 0 with UseReinforcement True and UsePlainConcrete False, so
                ' DetermineWallTypeClassInteger returns this same index. Because the wall is
                ' reinforced, PassSettingsToWall also recalculates W.W from Diaphragm(0).
                Case TYPE_SP_ReinforcedConcrete
                    ' When LangNumber is 1 the Italian description is used, otherwise the English
                    ' one. The timber and vinyl types further down have English text only.
                    If LangNumber = 1 Then W.Describe = "Pali armati con rinforzi" Else W.Describe = "Reinforced concrete soldier pile wall"
                    W.WallType = TYPE_SP_ReinforcedConcrete
                    W.PileType = TYPE_SP_ReinforcedConcrete
                    W.UsesConcreteMAT = True
                    W.ShowConcreteTAB = True
                    W.UsesRebarMAT = True
                    W.UsesSteelMAT = False
                    W.ShowConcreteEffective = False
                    W.IsReinforcedConcrete = True
                    W.IsPlainConcrete = False
                    W.ConcreteSectionType = WallTypeClass.ConcSection_Type_Circular
                    W.IsSheetPile = False
                    W.UsesSteelBeam = False
                    W.SteelBeamType = WallTypeClass.NoSteelBeam
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = False
                    W.IsCustom = False
                    W.EnableOffsetPiles = True
                    W.EnableSoldierPileEffects = True
                ' The settings match TYPE_SP_ReinforcedConcrete except Describe and the
                ' Rectangular section type. That section type is the only thing passed to the wall
                ' that differs, and it goes into every Diaphragm entry.
                Case TYPE_SP_RECT
                    If LangNumber = 1 Then W.Describe = "Pali armati con rinforzi" Else W.Describe = "Reinforced concrete (rect) soldier pile wall"
                    W.WallType = TYPE_SP_ReinforcedConcrete
                    W.PileType = TYPE_SP_ReinforcedConcrete
                    W.UsesConcreteMAT = True
                    W.ShowConcreteTAB = True
                    W.UsesRebarMAT = True
                    W.UsesSteelMAT = False
                    W.ShowConcreteEffective = False
                    W.IsReinforcedConcrete = True
                    W.IsPlainConcrete = False
                    W.ConcreteSectionType = WallTypeClass.ConcSection_Type_Rectangular
                    W.IsSheetPile = False
                    W.UsesSteelBeam = False
                    W.SteelBeamType = WallTypeClass.NoSteelBeam
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = False
                    W.IsCustom = False
                    W.EnableOffsetPiles = True
                    W.EnableSoldierPileEffects = True
                ' A steel member with no concrete or rebar. UseReinforcement is False and
                ' PassSettingsToWall sets Beam.Type 0, so the wall reads back through the H beam
                ' branch as index 1.
                Case TYPE_SP_SteelBeam_H
                    If LangNumber = 1 Then W.Describe = "Profili metallici con rinforzi" Else W.Describe = "Soldier pile wall with steel I beam"
                    W.WallType = TYPE_SP_ReinforcedConcrete
                    W.PileType = TYPE_SP_SteelBeam_H
                    W.UsesConcreteMAT = False
                    W.ShowConcreteTAB = False
                    W.UsesRebarMAT = False
                    W.UsesSteelMAT = True
                    W.ShowConcreteEffective = False
                    W.IsReinforcedConcrete = False
                    W.IsPlainConcrete = False
                    W.ConcreteSectionType = WallTypeClass.ConcSection_Type_Circular
                    W.IsSheetPile = False
                    W.UsesSteelBeam = True
                    W.SteelBeamType = WallTypeClass.IsSteelBeamType
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = False
                    W.IsCustom = False
                    W.EnableOffsetPiles = True
                    W.EnableSoldierPileEffects = True
                ' The same as TYPE_SP_SteelBeam_H except Describe and SteelBeamType.
                ' IsHSSsteelBeamType gives the wall Beam.Type 2, and PileType is still
                ' TYPE_SP_SteelBeam_H.
                Case TYPE_SP_HS
                    If LangNumber = 1 Then W.Describe = "Profili metallici con HS rinforzi" Else W.Describe = "Soldier pile wall with steel rect beam (HS)"
                    W.WallType = TYPE_SP_ReinforcedConcrete
                    W.PileType = TYPE_SP_SteelBeam_H
                    W.UsesConcreteMAT = False
                    W.ShowConcreteTAB = False
                    W.UsesRebarMAT = False
                    W.UsesSteelMAT = True
                    W.ShowConcreteEffective = False
                    W.IsReinforcedConcrete = False
                    W.IsPlainConcrete = False
                    W.ConcreteSectionType = WallTypeClass.ConcSection_Type_Circular
                    W.IsSheetPile = False
                    W.UsesSteelBeam = True
                    W.SteelBeamType = WallTypeClass.IsHSSsteelBeamType
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = False
                    W.IsCustom = False
                    W.EnableOffsetPiles = True
                    W.EnableSoldierPileEffects = True
                ' Beam.Type 1 with FillWithConcrete False, so reading back category 0 gives this
                ' index. The filled variant below keeps the same SteelBeamType and differs in the
                ' concrete, fill and effective flags.
                Case TYPE_SP_SteelPipe_Empty
                    If LangNumber = 1 Then W.Describe = "Micropali (senza riempimento) con rinforzi" Else W.Describe = "Soldier pile wall with empty steel pipe"
                    W.WallType = TYPE_SP_ReinforcedConcrete
                    W.PileType = TYPE_SP_SteelPipe_Empty
                    W.UsesConcreteMAT = False
                    W.ShowConcreteTAB = False
                    W.UsesRebarMAT = False
                    W.UsesSteelMAT = True
                    W.ShowConcreteEffective = False
                    W.IsReinforcedConcrete = False
                    W.IsPlainConcrete = False
                    W.ConcreteSectionType = WallTypeClass.ConcSection_Type_Circular
                    W.IsSheetPile = False
                    W.UsesSteelBeam = True
                    W.SteelBeamType = WallTypeClass.IsSteelPipeType
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = False
                    W.IsCustom = False
                    W.EnableOffsetPiles = True
                    W.EnableSoldierPileEffects = True
                ' PileType, UsesConcreteMAT and the fill flags separate this type from the empty
                ' pipe. Both set SteelBeamType to IsSteelPipeType and so give the wall Beam.Type
                ' 1.
                Case TYPE_SP_SteelPile_Concrete
                    If LangNumber = 1 Then W.Describe = "Micropali (senza riempimento) con rinforzi" Else W.Describe = "Profili con cmcropali (con riempimento) con rinforzi"
                    W.WallType = TYPE_SP_ReinforcedConcrete
                    W.PileType = TYPE_SP_SteelPile_Concrete
                    W.UsesConcreteMAT = True
                    W.ShowConcreteTAB = False
                    W.UsesRebarMAT = False
                    W.UsesSteelMAT = True
                    ' Concrete-filled pipe: concrete material is used alongside steel, and the
                    ' effective concrete option is shown.
                    W.ShowConcreteEffective = True
                    W.IsReinforcedConcrete = False
                    W.IsPlainConcrete = False
                    W.ConcreteSectionType = WallTypeClass.ConcSection_Type_Circular
                    W.IsSheetPile = False
                    W.UsesSteelBeam = True
                    W.SteelBeamType = WallTypeClass.IsSteelPipeType
                    W.ShowFillWithConcrete = True
                    W.ShowFillWithConcreteOptions = True
                    ' Fill is on here and EnableFillWithConcrete is False.
                    ' DetermineWallTypeClassInteger uses FillWConcrete to tell this type from
                    ' TYPE_SP_SteelPipe_Empty, so turning this off would make the wall read back
                    ' as the empty pipe type.
                    W.FillWithConcrete = True
                    W.EnableFillWithConcrete = False
                    W.IsCustom = False
                    W.EnableOffsetPiles = True
                    W.EnableSoldierPileEffects = True
                ' The wall reads back as this index through Beam.Type 3 with UseDoubleChannel
                ' True, as long as the wall is not reinforced.
                Case TYPE_SP_SteelDoubleChannel
                    If LangNumber = 1 Then W.Describe = "Profili a doppio C con rinforzi" Else W.Describe = "Soldier pile wall with double channels"
                    W.WallType = TYPE_SP_ReinforcedConcrete
                    W.PileType = TYPE_SP_SteelDoubleChannel
                    W.UsesConcreteMAT = False
                    W.ShowConcreteTAB = False
                    W.UsesRebarMAT = False
                    W.UsesSteelMAT = True
                    W.ShowConcreteEffective = False
                    W.IsReinforcedConcrete = False
                    W.IsPlainConcrete = False
                    W.ConcreteSectionType = WallTypeClass.ConcSection_Type_Circular
                    W.IsSheetPile = False
                    W.UsesSteelBeam = True
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = False
                    W.SteelBeamType = WallTypeClass.IsSteelChannelType
                    ' The later assignment wins, so SteelBeamType ends as IsDoubleChannelType and
                    ' the wall gets UseDoubleChannel True.
                    W.SteelBeamType = WallTypeClass.IsDoubleChannelType
                    W.IsCustom = False
                    W.EnableOffsetPiles = True
                    W.EnableSoldierPileEffects = True
                ' Only IsSteelChannelType is assigned. PassSettingsToWall therefore clears
                ' UseDoubleChannel, and the wall reads back as the single channel index 5.
                Case TYPE_SP_SteelSingleChannel
                    If LangNumber = 1 Then W.Describe = "Profili a C singoli con rinforzi " Else W.Describe = "Soldier pile wall with single channel"
                    W.WallType = TYPE_SP_ReinforcedConcrete
                    W.PileType = TYPE_SP_SteelSingleChannel
                    W.UsesConcreteMAT = False
                    W.ShowConcreteTAB = False
                    W.UsesRebarMAT = False
                    W.UsesSteelMAT = True
                    W.ShowConcreteEffective = False
                    W.IsReinforcedConcrete = False
                    W.IsPlainConcrete = False
                    W.ConcreteSectionType = WallTypeClass.ConcSection_Type_Circular
                    W.IsSheetPile = False
                    W.UsesSteelBeam = True
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = False
                    W.SteelBeamType = WallTypeClass.IsSteelChannelType
                    W.IsCustom = False
                    W.EnableOffsetPiles = True
                    W.EnableSoldierPileEffects = True
                ' Because UseReinforcement ends True, PassSettingsToWall recalculates W.W from
                ' Diaphragm(0) for this category 0 wall, just as it does for the reinforced pile
                ' types.
                Case TYPE_SP_SoilMix
                    If LangNumber = 1 Then W.Describe = "Pali senza armatura con rinforzi" Else W.Describe = "Soldier pile wall with soil mix piles"
                    W.UsesUnreinforcedPileConcrete = True
                    W.WallType = TYPE_SP_ReinforcedConcrete
                    W.PileType = TYPE_SP_SoilMix
                    W.UsesConcreteMAT = True
                    W.ShowConcreteTAB = False
                    W.UsesRebarMAT = False
                    W.UsesSteelMAT = False
                    ' Soil mix sets IsReinforcedConcrete and IsPlainConcrete both to True.
                    ' UsesRebarMAT stays False, but IsReinforcedConcrete gives the wall
                    ' UseReinforcement True.
                    W.IsReinforcedConcrete = True
                    W.IsPlainConcrete = True
                    W.ShowConcreteEffective = False
                    W.ConcreteSectionType = WallTypeClass.ConcSection_Type_Circular
                    W.IsSheetPile = False
                    W.UsesSteelBeam = False
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = False
                    W.IsCustom = False
                    W.EnableOffsetPiles = True
                    W.EnableSoldierPileEffects = True
                ' SteelBeamType is not set in this case. It keeps the object's earlier value,
                ' which is NoSteelBeam for a new object.
                Case TYPE_SheetPile
                    If LangNumber = 1 Then W.Describe = "Palancole" Else W.Describe = "Steel sheet pile wall"
                    ' WallType 1 is the sheet pile category. PassSettingsToWall keeps the wall's
                    ' width for it, and DetermineWallTypeClassInteger returns TYPE_SheetPile
                    ' without checking anything else. EnableSoldierPileEffects stays False from
                    ' the reset above.
                    W.WallType = 1
                    W.PileType = -1
                    W.UsesConcreteMAT = False
                    W.ShowConcreteTAB = False
                    W.UsesRebarMAT = False
                    W.UsesSteelMAT = True
                    W.ShowConcreteEffective = False
                    W.IsReinforcedConcrete = False
                    W.IsPlainConcrete = False
                    W.ConcreteSectionType = WallTypeClass.ConcSection_Type_Circular
                    W.IsSheetPile = True
                    W.UsesSteelBeam = False
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = False
                    W.IsCustom = False
                    W.EnableOffsetPiles = False
                ' WallType 2 is the secant category. With rebar in use, UseReinforcement is True,
                ' so the width is recalculated from Diaphragm(0) and the wall reads back as this
                ' index.
                Case TYPE_Secant_RC
                    If LangNumber = 1 Then W.Describe = "Pali secanti armati" Else W.Describe = "Secant pile wall with reinforced concrete piles"
                    W.WallType = 2
                    W.PileType = TYPE_SP_ReinforcedConcrete
                    W.UsesUnreinforcedPileConcrete = False
                    W.UsesConcreteMAT = True
                    W.ShowConcreteTAB = True
                    W.UsesRebarMAT = True
                    W.UsesSteelMAT = False
                    W.IsReinforcedConcrete = True
                    W.IsPlainConcrete = False
                    W.ShowConcreteEffective = False
                    W.ConcreteSectionType = WallTypeClass.ConcSection_Type_Circular
                    W.IsSheetPile = False
                    W.UsesSteelBeam = False
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = False
                    W.IsCustom = False
                    W.EnableOffsetPiles = False
                ' The settings match TYPE_Secant_RC apart from Describe and HasSecondaryPile. The
                ' flags that DetermineWallTypeClassInteger reads are identical, so the wall reads
                ' back as TYPE_Secant_RC.
                Case TYPE_Secant_RC_Reinforced2nd
                    If LangNumber = 1 Then W.Describe = "Pali secanti armati" Else W.Describe = "Secant pile wall all piles reinforced concrete"
                    W.WallType = 2
                    W.PileType = TYPE_SP_ReinforcedConcrete
                    W.UsesUnreinforcedPileConcrete = False
                    ' Only this type and TYPE_Secant_Hbeam_Reinforced2nd set HasSecondaryPile.
                    W.HasSecondaryPile = True
                    W.UsesConcreteMAT = True
                    W.ShowConcreteTAB = True
                    W.UsesRebarMAT = True
                    W.UsesSteelMAT = False
                    W.IsReinforcedConcrete = True
                    W.IsPlainConcrete = False
                    W.ShowConcreteEffective = False
                    W.ConcreteSectionType = WallTypeClass.ConcSection_Type_Circular
                    W.IsSheetPile = False
                    W.UsesSteelBeam = False
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = False
                    W.IsCustom = False
                    W.EnableOffsetPiles = False
                ' EnableFillWithConcrete is True while ShowFillWithConcrete and FillWithConcrete
                ' are False. The three secant H beam and HS types share this pattern.
                Case TYPE_Secant_Hbeam
                    If LangNumber = 1 Then W.Describe = "Pali secanti armati con profili metallici" Else W.Describe = "Secant pile wall with steel I beam"
                    W.WallType = 2
                    W.UsesUnreinforcedPileConcrete = False
                    W.PileType = TYPE_SP_SteelBeam_H
                    W.UsesConcreteMAT = True
                    W.ShowConcreteTAB = False
                    W.UsesRebarMAT = False
                    W.UsesSteelMAT = True
                    W.ShowConcreteEffective = True
                    W.IsReinforcedConcrete = False
                    W.IsPlainConcrete = False
                    W.ConcreteSectionType = WallTypeClass.ConcSection_Type_Circular
                    W.IsSheetPile = False
                    W.UsesSteelBeam = True
                    W.SteelBeamType = WallTypeClass.IsSteelBeamType
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = True
                    W.IsCustom = False
                    W.EnableOffsetPiles = False
                Case TYPE_Secant_Hbeam_Reinforced2nd
                    If LangNumber = 1 Then W.Describe = "Pali secanti armati con profili metallici" Else W.Describe = "Secant pile wall w. steel I beam, + reinf. secondary piles"
                    W.WallType = 2
                    W.UsesUnreinforcedPileConcrete = False
                    W.PileType = TYPE_SP_SteelBeam_H
                    W.HasSecondaryPile = True
                    W.UsesConcreteMAT = True
                    W.ShowConcreteTAB = False
                    ' Rebar is used here together with steel. PassSettingsToWall therefore sets
                    ' UseReinforcement True, and the wall reads back as TYPE_Secant_RC.
                    W.UsesRebarMAT = True
                    W.UsesSteelMAT = True
                    W.ShowConcreteEffective = True
                    W.IsReinforcedConcrete = False
                    W.IsPlainConcrete = False
                    W.ConcreteSectionType = WallTypeClass.ConcSection_Type_Circular
                    W.IsSheetPile = False
                    W.UsesSteelBeam = True
                    W.SteelBeamType = WallTypeClass.IsSteelBeamType
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = True
                    W.IsCustom = False
                    W.EnableOffsetPiles = False
                ' Identical to TYPE_Secant_Hbeam apart from Describe and SteelBeamType. The HSS
                ' code gives the wall Beam.Type 2 instead of 0.
                Case TYPE_SECANT_HS
                    If LangNumber = 1 Then W.Describe = "Pali secanti armati con profili HS metallici" Else W.Describe = "Secant pile wall with steel rect beam (HS)"
                    W.WallType = 2
                    W.UsesUnreinforcedPileConcrete = False
                    W.PileType = TYPE_SP_SteelBeam_H
                    W.UsesConcreteMAT = True
                    W.ShowConcreteTAB = False
                    W.UsesRebarMAT = False
                    W.UsesSteelMAT = True
                    W.ShowConcreteEffective = True
                    W.IsReinforcedConcrete = False
                    W.IsPlainConcrete = False
                    W.ConcreteSectionType = WallTypeClass.ConcSection_Type_Circular
                    W.IsSheetPile = False
                    W.UsesSteelBeam = True
                    W.SteelBeamType = WallTypeClass.IsHSSsteelBeamType
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = True
                    W.IsCustom = False
                    W.EnableOffsetPiles = False
                ' The fill controls are shown and enabled, but FillWithConcrete starts False,
                ' unlike the filled soldier pipe. For category 2 the read-back returns this index
                ' for any Beam.Type 1 wall.
                Case TYPE_Secant_Pipe
                    If LangNumber = 1 Then W.Describe = "  Pali secanti Micropali (con riempimento)" Else W.Describe = "Secant pile wall with concrete filled steel pipe"
                    W.WallType = 2
                    W.UsesUnreinforcedPileConcrete = False
                    W.PileType = TYPE_SP_SteelPile_Concrete
                    W.UsesConcreteMAT = True
                    W.ShowConcreteTAB = False
                    W.UsesRebarMAT = False
                    W.UsesSteelMAT = True
                    W.ShowConcreteEffective = True
                    W.IsReinforcedConcrete = False
                    W.IsPlainConcrete = False
                    W.ConcreteSectionType = WallTypeClass.ConcSection_Type_Circular
                    W.IsSheetPile = False
                    W.UsesSteelBeam = True
                    W.SteelBeamType = WallTypeClass.IsSteelPipeType
                    W.ShowFillWithConcrete = True
                    W.ShowFillWithConcreteOptions = True
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = True
                    W.IsCustom = False
                    W.EnableOffsetPiles = False
                ' Same material and concrete flags as TYPE_SP_SoilMix, but in the secant category
                ' and with offset piles and soldier pile effects off. UsePlainConcrete True sends
                ' the read-back to TYPE_Secant_SoilMix.
                Case TYPE_Secant_SoilMix
                    If LangNumber = 1 Then W.Describe = "Pali secanti non armati " Else W.Describe = "Secant pile wall with soil mix (unreinforced concrete)"
                    W.WallType = 2
                    W.UsesUnreinforcedPileConcrete = True
                    W.PileType = TYPE_SP_SoilMix
                    W.UsesConcreteMAT = True
                    W.ShowConcreteTAB = False
                    W.UsesRebarMAT = False
                    W.UsesSteelMAT = False
                    W.ShowConcreteEffective = False
                    W.IsReinforcedConcrete = True
                    W.IsPlainConcrete = True
                    W.ConcreteSectionType = WallTypeClass.ConcSection_Type_Circular
                    W.IsSheetPile = False
                    W.UsesSteelBeam = False
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = False
                    W.IsCustom = False
                    W.EnableOffsetPiles = False
                ' Like the soldier double channel case, the second SteelBeamType assignment wins.
                ' The wall gets Beam.Type 3 with UseDoubleChannel True and reads back as
                ' TYPE_Secant_DoubleChannel.
                Case TYPE_Secant_DoubleChannel
                    If LangNumber = 1 Then W.Describe = "Pali secanti armati con profili a doppio C " Else W.Describe = "Secant pile wall with double channels"
                    W.WallType = 2
                    W.UsesUnreinforcedPileConcrete = False
                    W.PileType = TYPE_SP_SteelDoubleChannel
                    W.UsesConcreteMAT = True
                    W.ShowConcreteTAB = False
                    W.UsesRebarMAT = False
                    W.UsesSteelMAT = True
                    W.ShowConcreteEffective = True
                    W.IsReinforcedConcrete = False
                    W.IsPlainConcrete = False
                    W.ConcreteSectionType = WallTypeClass.ConcSection_Type_Circular
                    W.IsSheetPile = False
                    W.UsesSteelBeam = True
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = False
                    W.SteelBeamType = WallTypeClass.IsSteelChannelType
                    W.SteelBeamType = WallTypeClass.IsDoubleChannelType
                    W.IsCustom = False
                    W.EnableOffsetPiles = False
                ' Only IsSteelChannelType is set, so UseDoubleChannel ends False and the read-back
                ' gives TYPE_Secant_SingleChannel.
                Case TYPE_Secant_SingleChannel
                    If LangNumber = 1 Then W.Describe = "Pali secanti armati con profili a C singoli" Else W.Describe = "Secant pile wall with single channel"
                    W.WallType = 2
                    W.UsesUnreinforcedPileConcrete = False
                    W.PileType = TYPE_SP_SteelSingleChannel
                    W.UsesConcreteMAT = True
                    W.ShowConcreteTAB = False
                    W.UsesRebarMAT = False
                    W.UsesSteelMAT = True
                    W.ShowConcreteEffective = True
                    W.IsReinforcedConcrete = False
                    W.IsPlainConcrete = False
                    W.ConcreteSectionType = WallTypeClass.ConcSection_Type_Circular
                    W.IsSheetPile = False
                    W.UsesSteelBeam = True
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = False
                    W.SteelBeamType = WallTypeClass.IsSteelChannelType
                    W.IsCustom = False
                    W.EnableOffsetPiles = False
                ' WallType 3 is the tangent category. Unlike the secant cases, every tangent case
                ' turns offset piles on. The reinforced concrete flags make the width recalculate
                ' from Diaphragm(0).
                Case TYPE_Tangent_RC
                    If LangNumber = 1 Then W.Describe = "Pali allineati armati" Else W.Describe = "Tangent pile wall with reinforced concrete piles"
                    W.WallType = 3
                    W.PileType = TYPE_SP_ReinforcedConcrete
                    W.UsesConcreteMAT = True
                    W.ShowConcreteTAB = True
                    W.UsesRebarMAT = True
                    W.UsesSteelMAT = False
                    W.ShowConcreteEffective = False
                    W.IsReinforcedConcrete = True
                    W.IsPlainConcrete = False
                    W.ConcreteSectionType = WallTypeClass.ConcSection_Type_Circular
                    W.IsSheetPile = False
                    W.UsesSteelBeam = False
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = False
                    W.IsCustom = False
                    W.EnableOffsetPiles = True
                ' EnableFillWithConcrete stays False here, while the secant H beam types enable
                ' it. The other flags follow the secant H beam case, in category 3.
                Case TYPE_Tangent_Hbeam
                    If LangNumber = 1 Then W.Describe = "Pali allineati armati con profili metallici" Else W.Describe = "Tangent pile wall with steel I beam"
                    W.WallType = 3
                    W.PileType = TYPE_SP_SteelBeam_H
                    W.UsesConcreteMAT = True
                    W.ShowConcreteTAB = False
                    W.UsesRebarMAT = False
                    W.UsesSteelMAT = True
                    W.ShowConcreteEffective = True
                    W.IsReinforcedConcrete = False
                    W.IsPlainConcrete = False
                    W.ConcreteSectionType = WallTypeClass.ConcSection_Type_Circular
                    W.IsSheetPile = False
                    W.UsesSteelBeam = True
                    W.SteelBeamType = WallTypeClass.IsSteelBeamType
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = False
                    W.IsCustom = False
                    W.EnableOffsetPiles = True
                ' Identical to TYPE_Tangent_Hbeam except Describe and the HSS SteelBeamType, so
                ' the wall reads back as TYPE_Tangent_Hbeam.
                Case TYPE_TANGENT_HS
                    If LangNumber = 1 Then W.Describe = "Pali allineati armati con profili HS metallici" Else W.Describe = "Tangent pile wall with steel rect beam HS"
                    W.WallType = 3
                    W.PileType = TYPE_SP_SteelBeam_H
                    W.UsesConcreteMAT = True
                    W.ShowConcreteTAB = False
                    W.UsesRebarMAT = False
                    W.UsesSteelMAT = True
                    W.ShowConcreteEffective = True
                    W.IsReinforcedConcrete = False
                    W.IsPlainConcrete = False
                    W.ConcreteSectionType = WallTypeClass.ConcSection_Type_Circular
                    W.IsSheetPile = False
                    W.UsesSteelBeam = True
                    W.SteelBeamType = WallTypeClass.IsHSSsteelBeamType
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = False
                    W.IsCustom = False
                    W.EnableOffsetPiles = True
                ' The tangent counterpart of TYPE_Secant_Pipe, with the same fill pattern (shown,
                ' enabled, starting False), but with offset piles on.
                Case TYPE_Tangent_PipesConcrete
                    If LangNumber = 1 Then W.Describe = "Micropali (con riempimento)" Else W.Describe = "Tangent pile wall with concrete filled steel pipe"
                    W.WallType = 3
                    W.PileType = TYPE_SP_SteelPile_Concrete
                    W.UsesConcreteMAT = True
                    W.ShowConcreteTAB = False
                    W.UsesRebarMAT = False
                    W.UsesSteelMAT = True
                    W.ShowConcreteEffective = True
                    W.IsReinforcedConcrete = False
                    W.IsPlainConcrete = False
                    W.ConcreteSectionType = WallTypeClass.ConcSection_Type_Circular
                    W.IsSheetPile = False
                    W.UsesSteelBeam = True
                    W.SteelBeamType = WallTypeClass.IsSteelPipeType
                    W.ShowFillWithConcrete = True
                    W.ShowFillWithConcreteOptions = True
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = True
                    W.IsCustom = False
                    W.EnableOffsetPiles = True
                ' SteelBeamType ends as IsDoubleChannelType because the second assignment replaces
                ' the first. The wall reads back as TYPE_Tangent_DoubleChannels.
                Case TYPE_Tangent_DoubleChannels
                    If LangNumber = 1 Then W.Describe = "Pali allineati armati con profili a doppio C" Else W.Describe = "Tangent pile wall with double channels"
                    W.WallType = 3
                    W.PileType = TYPE_SP_SteelDoubleChannel
                    W.UsesConcreteMAT = True
                    W.ShowConcreteTAB = False
                    W.UsesRebarMAT = False
                    W.UsesSteelMAT = True
                    W.ShowConcreteEffective = True
                    W.IsReinforcedConcrete = False
                    W.IsPlainConcrete = False
                    W.ConcreteSectionType = WallTypeClass.ConcSection_Type_Circular
                    W.IsSheetPile = False
                    W.UsesSteelBeam = True
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = False
                    W.SteelBeamType = WallTypeClass.IsSteelChannelType
                    W.SteelBeamType = WallTypeClass.IsDoubleChannelType
                    W.IsCustom = False
                    W.EnableOffsetPiles = True
                ' UseReinforcement and UsePlainConcrete both end True, so category 3 reads back as
                ' TYPE_Tangent_SoilMix, and the width is recalculated from Diaphragm(0).
                Case TYPE_Tangent_SoilMix
                    If LangNumber = 1 Then W.Describe = "Pali allineati non armati" Else W.Describe = "Tangent pile wall with soil mix (unreinforced concrete)"
                    W.UsesUnreinforcedPileConcrete = True
                    W.WallType = 3
                    W.PileType = TYPE_SP_SoilMix
                    W.UsesConcreteMAT = True
                    W.ShowConcreteTAB = False
                    W.UsesRebarMAT = False
                    W.UsesSteelMAT = False
                    W.ShowConcreteEffective = False
                    W.IsReinforcedConcrete = True
                    W.IsPlainConcrete = True
                    W.ConcreteSectionType = WallTypeClass.ConcSection_Type_Circular
                    W.IsSheetPile = False
                    W.UsesSteelBeam = False
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = False
                    W.IsCustom = False
                    W.EnableOffsetPiles = True
                ' Single channel: Beam.Type 3 with UseDoubleChannel False, which reads back as
                ' TYPE_Tangent_SingleChannel.
                Case TYPE_Tangent_SingleChannel
                    If LangNumber = 1 Then W.Describe = "Pali allineati armati con profili a C singoli" Else W.Describe = "Tangent pile wall with single channel"
                    W.WallType = 3
                    W.PileType = TYPE_SP_SteelSingleChannel
                    W.UsesConcreteMAT = True
                    W.ShowConcreteTAB = False
                    W.UsesRebarMAT = False
                    W.UsesSteelMAT = True
                    W.ShowConcreteEffective = True
                    W.IsReinforcedConcrete = False
                    W.IsPlainConcrete = False
                    W.ConcreteSectionType = WallTypeClass.ConcSection_Type_Circular
                    W.IsSheetPile = False
                    W.UsesSteelBeam = True
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = False
                    W.SteelBeamType = WallTypeClass.IsSteelChannelType
                    W.IsCustom = False
                    W.EnableOffsetPiles = True
                ' WallType 4 makes PassSettingsToWall always rewrite W.W and Diaphragm(0).Tw. The
                ' Rectangular section takes the Else branch there, so Tw becomes equal to Bf.
                Case TYPE_Diaphragm_RECT
                    If LangNumber = 1 Then W.Describe = "Diaframmi " Else W.Describe = "Diaphragm wall (slurry wall US)"
                    W.WallType = 4
                    W.PileType = TYPE_SP_ReinforcedConcrete
                    W.UsesConcreteMAT = True
                    W.ShowConcreteTAB = True
                    W.UsesRebarMAT = True
                    W.UsesSteelMAT = False
                    W.ShowConcreteEffective = False
                    W.IsReinforcedConcrete = True
                    W.IsPlainConcrete = False
                    W.ConcreteSectionType = WallTypeClass.ConcSection_Type_Rectangular
                    W.IsSheetPile = False
                    W.UsesSteelBeam = False
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = False
                    W.IsCustom = False
                    W.EnableOffsetPiles = False
                ' The T_beam section takes the branch in PassSettingsToWall that caps Tw at 90% of
                ' Bf. The wall still reads back as TYPE_Diaphragm_RECT.
                Case TYPE_Diaphragm_Tsection
                    If LangNumber = 1 Then W.Describe = "T-Diaframmi " Else W.Describe = "T-Diaphragm wall (slurry wall US)"
                    W.WallType = 4
                    W.PileType = TYPE_SP_ReinforcedConcrete
                    W.UsesConcreteMAT = True
                    W.ShowConcreteTAB = True
                    W.UsesRebarMAT = True
                    W.UsesSteelMAT = False
                    W.ShowConcreteEffective = False
                    W.IsReinforcedConcrete = True
                    W.IsPlainConcrete = False
                    W.ConcreteSectionType = WallTypeClass.ConcSection_Type_T_beam
                    W.IsSheetPile = False
                    W.UsesSteelBeam = False
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = False
                    W.IsCustom = False
                    W.EnableOffsetPiles = False
                ' The reversed T section gets the same Tw cap as the T section in
                ' PassSettingsToWall. Only the section type written into the Diaphragm entries
                ' differs from case 29.
                Case TYPE_Diaphragm_TsectionInverted
                    If LangNumber = 1 Then W.Describe = "T-Diaframmi (reverso)" Else W.Describe = "T-Diaphragm wall - inverted (slurry wall US)"
                    W.WallType = 4
                    W.PileType = TYPE_SP_ReinforcedConcrete
                    W.UsesConcreteMAT = True
                    W.ShowConcreteTAB = True
                    W.UsesRebarMAT = True
                    W.UsesSteelMAT = False
                    W.ShowConcreteEffective = False
                    W.IsReinforcedConcrete = True
                    W.IsPlainConcrete = False
                    W.ConcreteSectionType = WallTypeClass.ConcSection_Type_Reversed_T_beam
                    W.IsSheetPile = False
                    W.UsesSteelBeam = False
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = False
                    W.IsCustom = False
                    W.EnableOffsetPiles = False
                ' WallType 5 is the SPTC category, which PassSettingsToWall leaves at its current
                ' width. Beam.Type 0 reads back as TYPE_SPTC_Hbeam.
                Case TYPE_SPTC_Hbeam
                    If LangNumber = 1 Then W.Describe = "Paratie SPTC con profili metallici" Else W.Describe = "SPTC wall with steel I beam"
                    W.WallType = 5
                    W.PileType = TYPE_SP_SteelBeam_H
                    W.UsesConcreteMAT = True
                    W.ShowConcreteTAB = False
                    W.UsesRebarMAT = False
                    W.UsesSteelMAT = True
                    W.ShowConcreteEffective = True
                    W.IsReinforcedConcrete = False
                    W.IsPlainConcrete = False
                    W.ConcreteSectionType = WallTypeClass.ConcSection_Type_Circular
                    W.IsSheetPile = False
                    W.UsesSteelBeam = True
                    W.SteelBeamType = WallTypeClass.IsSteelBeamType
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = False
                    W.IsCustom = False
                    W.EnableOffsetPiles = False
                ' The only SPTC case with offset piles on, and the only type with fill both
                ' enabled and starting True. Beam.Type 1 reads back as TYPE_SPTC_PIPES whatever
                ' FillWConcrete holds.
                Case TYPE_SPTC_PIPES
                    If LangNumber = 1 Then W.Describe = "Paratie SPTC con micropali (con riempimento)" Else W.Describe = "SPTC wall with steel pipe filled with concrete"
                    W.WallType = 5
                    W.PileType = TYPE_SP_SteelPile_Concrete
                    W.UsesConcreteMAT = True
                    W.ShowConcreteTAB = False
                    W.UsesRebarMAT = False
                    W.UsesSteelMAT = True
                    W.ShowConcreteEffective = True
                    W.IsReinforcedConcrete = False
                    W.IsPlainConcrete = False
                    W.ConcreteSectionType = WallTypeClass.ConcSection_Type_Circular
                    W.IsSheetPile = False
                    W.UsesSteelBeam = True
                    W.SteelBeamType = WallTypeClass.IsSteelPipeType
                    W.ShowFillWithConcrete = True
                    W.ShowFillWithConcreteOptions = True
                    W.FillWithConcrete = True
                    W.EnableFillWithConcrete = True
                    W.IsCustom = False
                    W.EnableOffsetPiles = True
                ' SteelBeamType is set directly to IsDoubleChannelType, without the
                ' IsSteelChannelType step used in the soldier, secant and tangent double channel
                ' cases. The result on the wall is the same.
                Case TYPE_SPTC_DoubleChannels
                    If LangNumber = 1 Then W.Describe = " Paratie SPTC con profili a doppio C" Else W.Describe = "SPTC with double channels"
                    W.WallType = 5
                    W.PileType = TYPE_SP_SteelDoubleChannel
                    W.UsesConcreteMAT = True
                    W.ShowConcreteTAB = False
                    W.UsesRebarMAT = False
                    W.UsesSteelMAT = True
                    W.ShowConcreteEffective = True
                    W.IsReinforcedConcrete = False
                    W.IsPlainConcrete = False
                    W.ConcreteSectionType = WallTypeClass.ConcSection_Type_Circular
                    W.IsSheetPile = False
                    W.UsesSteelBeam = True
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = False
                    W.SteelBeamType = WallTypeClass.IsDoubleChannelType
                    W.IsCustom = False
                    W.EnableOffsetPiles = False
                ' Single channel in the SPTC category. UseDoubleChannel False makes it read back
                ' as TYPE_SPTC_SingleChannels.
                Case TYPE_SPTC_SingleChannels
                    If LangNumber = 1 Then W.Describe = "Paratie SPTC con profili a C singoli" Else W.Describe = "SPTC wall with single channel"
                    W.WallType = 5
                    W.PileType = TYPE_SP_SteelSingleChannel
                    W.UsesConcreteMAT = True
                    W.ShowConcreteTAB = False
                    W.UsesRebarMAT = False
                    W.UsesSteelMAT = True
                    W.ShowConcreteEffective = True
                    W.IsReinforcedConcrete = False
                    W.IsPlainConcrete = False
                    W.ConcreteSectionType = WallTypeClass.ConcSection_Type_Circular
                    W.IsSheetPile = False
                    W.UsesSteelBeam = True
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = False
                    W.SteelBeamType = WallTypeClass.IsSteelChannelType
                    W.IsCustom = False
                    W.EnableOffsetPiles = False
                ' WallType 6 maps back to TYPE_Custom. No material flag is set, and SteelBeamType
                ' keeps the object's earlier value, so a new entry leaves the wall's Beam.Type
                ' alone.
                Case TYPE_Custom
                    If LangNumber = 1 Then W.Describe = "Paratia personalizzata" Else W.Describe = "Custom wall - user defined"
                    W.WallType = 6
                    W.PileType = -1
                    W.UsesConcreteMAT = False
                    W.ShowConcreteTAB = False
                    W.UsesRebarMAT = False
                    W.UsesSteelMAT = False
                    W.ShowConcreteEffective = False
                    W.IsReinforcedConcrete = False
                    W.IsPlainConcrete = False
                    W.ConcreteSectionType = WallTypeClass.ConcSection_Type_Circular
                    W.IsSheetPile = False
                    W.UsesSteelBeam = False
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = False
                    W.IsCustom = False
                    W.EnableOffsetPiles = False
                ' IsCombinedSheetPileWall is reset at the top of SetWallType, and only the three
                ' combined cases set it True. IsSteelBeamType gives the wall Beam.Type 0.
                Case TYPE_Combined_SheetPile_SingleH
                    If LangNumber = 1 Then W.Describe = "Palancole combinate" Else W.Describe = "Combined sheet pile wall, single king pile"
                    W.WallType = 8
                    W.PileType = TYPE_SP_SteelBeam_H
                    W.UsesConcreteMAT = False
                    W.ShowConcreteTAB = False
                    W.UsesRebarMAT = False
                    W.UsesSteelMAT = True
                    W.ShowConcreteEffective = False
                    W.IsReinforcedConcrete = False
                    W.IsPlainConcrete = False
                    W.ConcreteSectionType = WallTypeClass.ConcSection_Type_Circular
                    W.IsSheetPile = True
                    W.UsesSteelBeam = True
                    W.SteelBeamType = WallTypeClass.IsSteelBeamType
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = False
                    W.IsCustom = False
                    W.EnableOffsetPiles = False
                    W.IsCombinedSheetPileWall = True
                Case TYPE_Combined_SheetPile_DoubleH
                    If LangNumber = 1 Then W.Describe = "Palancole combinate" Else W.Describe = "Combined sheet pile wall with double king piles"
                    W.WallType = 8
                    W.PileType = TYPE_SP_SteelBeam_H
                    W.UsesConcreteMAT = False
                    W.ShowConcreteTAB = False
                    W.UsesRebarMAT = False
                    W.UsesSteelMAT = True
                    W.ShowConcreteEffective = False
                    W.IsReinforcedConcrete = False
                    W.IsPlainConcrete = False
                    W.ConcreteSectionType = WallTypeClass.ConcSection_Type_Circular
                    W.IsSheetPile = True
                    W.UsesSteelBeam = True
                    W.SteelBeamType = WallTypeClass.IsSteelBeamType
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = False
                    ' This overrides the IsSteelBeamType set a few lines up. SteelBeamType ends as
                    ' NoSteelBeam, so PassSettingsToWall leaves W.Beam.Type unchanged for this
                    ' type.
                    W.SteelBeamType = WallTypeClass.NoSteelBeam
                    W.IsCustom = False
                    W.EnableOffsetPiles = False
                    W.IsCombinedSheetPileWall = True
                ' SteelBeamType IsSteelPipeType gives the wall Beam.Type 1. Like the other
                ' combined cases, it keeps IsSheetPile True and uses steel only.
                Case TYPE_Combined_SheetPile_Pipes
                    If LangNumber = 1 Then W.Describe = "Palancole combinate" Else W.Describe = "Combined sheet pile wall with pipe king piles"
                    W.WallType = 8
                    W.PileType = TYPE_SP_SteelDoubleChannel
                    W.UsesConcreteMAT = False
                    W.ShowConcreteTAB = False
                    W.UsesRebarMAT = False
                    W.UsesSteelMAT = True
                    W.ShowConcreteEffective = False
                    W.IsReinforcedConcrete = False
                    W.IsPlainConcrete = False
                    W.ConcreteSectionType = WallTypeClass.ConcSection_Type_Circular
                    W.IsSheetPile = True
                    W.UsesSteelBeam = True
                    W.SteelBeamType = WallTypeClass.IsSteelPipeType
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = False
                    W.IsCustom = False
                    W.EnableOffsetPiles = False
                    W.IsCombinedSheetPileWall = True
                ' IsSheetPile and UsesSteelBeam are False for the box types, but SteelBeamType
                ' IsSteelPipeType still makes PassSettingsToWall set Beam.Type 1. WallType 9 is
                ' not in the width Select, so the width is kept.
                Case TYPE_SheetPiles_BoxZ
                    If LangNumber = 1 Then W.Describe = "Palancole box z" Else W.Describe = "Z shape box sheet piles"
                    W.WallType = 9
                    W.PileType = TYPE_SP_SteelDoubleChannel
                    W.UsesConcreteMAT = False
                    W.ShowConcreteTAB = False
                    W.UsesRebarMAT = False
                    W.UsesSteelMAT = True
                    W.ShowConcreteEffective = False
                    W.IsReinforcedConcrete = False
                    W.IsPlainConcrete = False
                    W.ConcreteSectionType = WallTypeClass.ConcSection_Type_Circular
                    W.IsSheetPile = False
                    W.UsesSteelBeam = False
                    W.SteelBeamType = WallTypeClass.IsSteelPipeType
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = False
                    W.IsCustom = False
                    W.EnableOffsetPiles = False
                    W.IsCombinedSheetPileWall = False
                    W.IsBoxSheet = True
                ' Same settings as the Z box case apart from Describe, so the two box types pass
                ' identical values to a wall.
                Case TYPE_SheetPiles_DoubleBoxU
                    If LangNumber = 1 Then W.Describe = "Palancole doppio U" Else W.Describe = "Double U box sheet piles"
                    W.WallType = 9
                    W.PileType = TYPE_SP_SteelDoubleChannel
                    W.UsesConcreteMAT = False
                    W.ShowConcreteTAB = False
                    W.UsesRebarMAT = False
                    W.UsesSteelMAT = True
                    W.ShowConcreteEffective = False
                    W.IsReinforcedConcrete = False
                    W.IsPlainConcrete = False
                    W.ConcreteSectionType = WallTypeClass.ConcSection_Type_Circular
                    W.IsSheetPile = False
                    W.UsesSteelBeam = False
                    W.SteelBeamType = WallTypeClass.IsSteelPipeType
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = False
                    W.IsCustom = False
                    W.EnableOffsetPiles = False
                    W.IsCombinedSheetPileWall = False
                    W.IsBoxSheet = True
                ' UsesTimberMAT is the only material flag set, and SteelBeamType is not set. The
                ' wall therefore keeps its earlier Beam.Type, and with UseReinforcement False the
                ' read-back follows that leftover Beam.Type.
                Case TYPE_SP_TimberPile
                    W.Describe = "Timber pile soldier pile wall"
                    W.WallType = TYPE_SP_ReinforcedConcrete
                    ' PileType 7 is a literal here. It equals the value of TYPE_SheetPile.
                    W.PileType = 7
                    W.UsesConcreteMAT = False
                    W.ShowConcreteTAB = False
                    W.UsesRebarMAT = False
                    W.UsesSteelMAT = False
                    W.UsesTimberMAT = True
                    W.ShowConcreteEffective = False
                    W.IsReinforcedConcrete = False
                    W.IsPlainConcrete = False
                    W.ConcreteSectionType = WallTypeClass.ConcSection_Type_Circular
                    W.IsSheetPile = False
                    W.UsesSteelBeam = False
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = False
                    W.IsCustom = False
                    W.EnableOffsetPiles = True
                    W.EnableSoldierPileEffects = True
                Case Type_SheetTimber
                    ' Offset piles and soldier pile effects are both off, and IsSheetPile is
                    ' False. UsesTimberMAT is the only material flag that is True.
                    W.Describe = "Timber sheet pile"
                    ' WallType takes the value of TYPE_Secant_Pipe, which is 10. No case in
                    ' PassSettingsToWall or DetermineWallTypeClassInteger handles 10.
                    W.WallType = TYPE_Secant_Pipe
                    W.PileType = 7
                    W.UsesConcreteMAT = False
                    W.ShowConcreteTAB = False
                    W.UsesRebarMAT = False
                    W.UsesSteelMAT = False
                    W.UsesTimberMAT = True
                    W.ShowConcreteEffective = False
                    W.IsReinforcedConcrete = False
                    W.IsPlainConcrete = False
                    W.ConcreteSectionType = WallTypeClass.ConcSection_Type_Circular
                    W.IsSheetPile = False
                    W.UsesSteelBeam = False
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = False
                    W.IsCustom = False
                    W.EnableOffsetPiles = False
                    W.EnableSoldierPileEffects = False
                Case TYPE_SheetVinyl
                    W.Describe = "Vinyl sheet pile"
                    ' WallType takes the value of TYPE_Secant_SoilMix, which is 11. No case in
                    ' PassSettingsToWall or DetermineWallTypeClassInteger handles 11.
                    W.WallType = TYPE_Secant_SoilMix
                    ' PileType 0 is written as a literal. It equals TYPE_SP_ReinforcedConcrete.
                    W.PileType = 0
                    W.UsesConcreteMAT = False
                    W.ShowConcreteTAB = False
                    W.UsesRebarMAT = False
                    W.UsesSteelMAT = False
                    W.UsesTimberMAT = False
                    ' IsVinylSheet is not reset at the start of SetWallType, so only this case
                    ' changes it.
                    W.IsVinylSheet = True
                    W.ShowConcreteEffective = False
                    W.IsReinforcedConcrete = False
                    W.IsPlainConcrete = False
                    W.ConcreteSectionType = WallTypeClass.ConcSection_Type_Circular
                    W.IsSheetPile = True
                    W.UsesSteelBeam = False
                    W.ShowFillWithConcrete = False
                    W.ShowFillWithConcreteOptions = False
                    W.FillWithConcrete = False
                    W.EnableFillWithConcrete = False
                    W.IsCustom = False
                    W.EnableOffsetPiles = False
                    W.EnableSoldierPileEffects = False

            End Select
        End Sub
        ''' <summary>
        ''' Copies this catalog entry's settings onto a wall. W.Beam must exist whenever
        ''' SteelBeamType is not NoSteelBeam. Fields not written here keep the wall's earlier
        ''' values.
        ''' </summary>
        Public Sub PassSettingsToWall(ByRef W As Wall, ByRef MyI As ProjectInformation)
            ' WallType and PileType are copied as plain numbers. The wall's WallType, now equal to
            ' this entry's, selects the width branch at the end of this method.
            W.WallType = Me.WallType
            W.PileType = Me.PileType
            ' Reinforcement follows UsesRebarMAT or IsReinforcedConcrete. Soil mix types have
            ' IsReinforcedConcrete True but UsesRebarMAT False, so they arrive with
            ' UseReinforcement True.
            W.UseReinforcement = Me.UsesRebarMAT Or Me.IsReinforcedConcrete
            ' True only for the soil mix types. DetermineWallTypeClassInteger uses it to choose
            ' soil mix over reinforced concrete in categories 0, 2 and 3.
            W.UsePlainConcrete = Me.IsPlainConcrete
            ' HasSecondaryPile is only ever set to True by SetWallType. An entry keeps True once
            ' it has held type 34 or 35.
            W.HasReinforcedSecondaryPile = Me.HasSecondaryPile
            ' This is cleared first so that only the double channel case below leaves it True.
            W.UseDoubleChannel = False
            Select Case Me.SteelBeamType
                ' Beam.Type is left as it was. The wall keeps whatever beam kind it had before.
                Case WallTypeClass.NoSteelBeam
                ' Beam.Type 0 falls into the H beam branch when read back, like any value other
                ' than 1 and 3.
                Case WallTypeClass.IsSteelBeamType
                    W.Beam.Type = 0
                    W.UseDoubleChannel = False
                Case WallTypeClass.IsSteelChannelType
                    ' Single and double channels share Beam.Type 3. UseDoubleChannel is the only
                    ' thing that tells them apart when the type is read back.
                    W.Beam.Type = 3
                    W.UseDoubleChannel = False
                    W.Beam.Type = 3
                Case WallTypeClass.IsDoubleChannelType
                    W.Beam.Type = 3
                    W.UseDoubleChannel = True
                    W.Beam.Type = 3
                ' Beam.Type 1 is the first code that DetermineWallTypeClassInteger tests, ahead of
                ' the channel code 3.
                Case WallTypeClass.IsSteelPipeType
                    W.Beam.Type = 1
                    W.UseDoubleChannel = False
                Case WallTypeClass.IsHSSsteelBeamType
                    W.Beam.Type = 2
                    W.UseDoubleChannel = False
                    W.Beam.Type = 2
            End Select
            ' Copied for every category, so an entry whose fill is off clears any fill the wall
            ' had, even for non-pipe walls.
            W.FillWConcrete = Me.FillWithConcrete
            ' The section type goes into every Diaphragm entry, not just the first. With no
            ' Diaphragm array this step is skipped, but the width step below still reads
            ' Diaphragm(0).
            If W.Diaphragm IsNot Nothing Then
                For i As Integer = 0 To W.Diaphragm.GetUpperBound(0)
                    W.Diaphragm(i).Type = Me.ConcreteSectionType
                Next 'i
            End If
            ' Width is recalculated only for the categories listed. It depends on the Diaphragm
            ' section types written just above, so this step has to stay after that loop.
            Select Case W.WallType
                Case 0, 2, 3
                    ' Diaphragm(0) is read here without the Nothing check used above. A reinforced
                    ' wall of category 0, 2 or 3 must therefore hold at least one Diaphragm entry.
                    ' Width is the section height scaled by MyI.ConvDX and rounded to two places.
                    ' Math.Round rounds a midpoint to even, so H 0.75 with ConvDX 1.5 gives 1.125,
                    ' which becomes 1.12.
                    If W.UseReinforcement Then W.W = Math.Round(W.Diaphragm(0).H * MyI.ConvDX, 2)
                Case 1
                ' Unlike categories 0, 2 and 3, category 4 recalculates the width whether or not
                ' UseReinforcement is set. For example, H 0.8 with ConvDX 1 gives W.W 0.8.
                Case 4
                    ' Diaphragm walls always take their width from the first section, so Diaphragm
                    ' must hold at least one entry for WallType 4.
                    W.W = Math.Round(W.Diaphragm(0).H * MyI.ConvDX, 2)
                    ' This reads this catalog entry's ConcreteSectionType. The loop above has just
                    ' copied that value into every Diaphragm entry.
                    If ConcreteSectionType = ConcSection_Type_T_beam Or ConcreteSectionType = ConcSection_Type_Reversed_T_beam Then
                        ' The web thickness of a T or reversed T section is capped at 90% of the
                        ' flange width. For example, Bf 1.0 and Tw 1.2 give Tw 0.9, while Tw 0.5
                        ' stays 0.5.
                        W.Diaphragm(0).Tw = Math.Min(W.Diaphragm(0).Bf * 0.9, W.Diaphragm(0).Tw)
                        ' This runs after Tw is set so the section update sees the adjusted web
                        ' thickness.
                        W.Diaphragm(0).Update_Section_PropertiesWall(W.W, W.S, True, MyI)
                    Else
                        ' For every other section type the web is made exactly as thick as the
                        ' flange is wide.
                        W.Diaphragm(0).Tw = W.Diaphragm(0).Bf
                        W.Diaphragm(0).Update_Section_PropertiesWall(W.W, W.S, True, MyI)
                    End If

                ' Categories 1, 5 and 8 keep their current width. Categories not listed here do
                ' the same.
                Case 5
                Case 8
            End Select
        End Sub

        ''' <summary>
        ''' Maps a wall's stored settings back to a catalog index. It is not the exact inverse of
        ''' PassSettingsToWall. Several catalog types pass the same settings and come back as one
        ''' index. TYPE_SP_RECT returns TYPE_SP_ReinforcedConcrete. The HS types (Beam.Type 2) take
        ''' the H beam branch. TYPE_Secant_Hbeam_Reinforced2nd has UsesRebarMAT True, so it returns
        ''' TYPE_Secant_RC. Any WallType without a branch that assigns, such as 7, 8, 9, 10 or 11,
        ''' leaves the function result at its default of 0, which is TYPE_SP_ReinforcedConcrete.
        ''' </summary>
        Public Function DetermineWallTypeClassInteger(ByRef MyW As Wall) As Integer
            ' Branches assign through the function name instead of Return, so a branch that
            ' assigns nothing returns 0. For example, a wall set from TYPE_Tangent_SoilMix has
            ' WallType 3, UseReinforcement True and UsePlainConcrete True, and comes back as 18.
            Select Case MyW.WallType
                Case 0
                    ' The soil mix index is returned only when UseReinforcement and
                    ' UsePlainConcrete are both True. PassSettingsToWall sets UseReinforcement
                    ' from UsesRebarMAT or IsReinforcedConcrete, which is True for the soil mix
                    ' types.
                    If MyW.UseReinforcement Then
                        If Not MyW.UsePlainConcrete Then
                            DetermineWallTypeClassInteger = TYPE_SP_ReinforcedConcrete
                        Else
                            DetermineWallTypeClassInteger = TYPE_SP_SoilMix
                        End If
                    Else
                        ' Beam.Type is read only when UseReinforcement is False. 1 means a pipe, 3
                        ' a channel, and any other value goes to the H beam.
                        If MyW.Beam.Type = 1 Then
                            ' Only WallType 0 looks at FillWConcrete. This is what separates the
                            ' filled pipe type from the empty pipe type.
                            If MyW.FillWConcrete Then
                                DetermineWallTypeClassInteger = TYPE_SP_SteelPile_Concrete
                            Else
                                DetermineWallTypeClassInteger = TYPE_SP_SteelPipe_Empty
                            End If
                        ElseIf MyW.Beam.Type = 3 Then
                            If Not (MyW.UseDoubleChannel) Then
                                DetermineWallTypeClassInteger = TYPE_SP_SteelSingleChannel
                            Else
                                DetermineWallTypeClassInteger = TYPE_SP_SteelDoubleChannel
                            End If
                        Else
                            ' Reached for Beam.Type 0, 2 and any other value that is not 1 or 3.
                            ' The HS and H beam soldier types both end here.
                            DetermineWallTypeClassInteger = TYPE_SP_SteelBeam_H
                        End If
                    End If
                Case 1
                    ' Every category 1 wall returns TYPE_SheetPile without further checks, so its
                    ' beam code and flags have no effect.
                    DetermineWallTypeClassInteger = TYPE_SheetPile
                Case 2
                    ' Reinforced concrete and soil mix secant walls are told apart only by
                    ' UsePlainConcrete. Both need UseReinforcement True to reach this branch.
                    If MyW.UseReinforcement Then
                        If Not MyW.UsePlainConcrete Then
                            DetermineWallTypeClassInteger = TYPE_Secant_RC
                        Else
                            DetermineWallTypeClassInteger = TYPE_Secant_SoilMix
                        End If
                    Else
                        ' Any pipe returns the concrete-filled secant index, whatever
                        ' FillWConcrete holds.
                        If MyW.Beam.Type = 1 Then
                            DetermineWallTypeClassInteger = TYPE_Secant_Pipe
                        ElseIf MyW.Beam.Type = 3 Then
                            If MyW.UseDoubleChannel Then
                                DetermineWallTypeClassInteger = TYPE_Secant_DoubleChannel
                            Else
                                DetermineWallTypeClassInteger = TYPE_Secant_SingleChannel
                            End If

                        Else
                            DetermineWallTypeClassInteger = TYPE_Secant_Hbeam
                        End If
                    End If
                Case 3
                    ' Tangent walls are decoded exactly like secant walls: UsePlainConcrete first,
                    ' then Beam.Type and UseDoubleChannel.
                    If MyW.UseReinforcement Then
                        If Not MyW.UsePlainConcrete Then
                            DetermineWallTypeClassInteger = TYPE_Tangent_RC
                        Else
                            DetermineWallTypeClassInteger = TYPE_Tangent_SoilMix
                        End If
                    Else
                        ' As with secant walls, any pipe returns the concrete-filled tangent
                        ' index, whatever FillWConcrete holds.
                        If MyW.Beam.Type = 1 Then
                            DetermineWallTypeClassInteger = TYPE_Tangent_PipesConcrete
                        ElseIf MyW.Beam.Type = 3 Then
                            If MyW.UseDoubleChannel Then
                                DetermineWallTypeClassInteger = TYPE_Tangent_DoubleChannels
                            Else
                                DetermineWallTypeClassInteger = TYPE_Tangent_SingleChannel
                            End If

                        Else
                            DetermineWallTypeClassInteger = TYPE_Tangent_Hbeam
                        End If
                    End If
                ' Every WallType 4 wall returns TYPE_Diaphragm_RECT. ConcreteSectionType is not
                ' read, so the T-section types 29 and 30 are never returned.
                Case 4

                    DetermineWallTypeClassInteger = TYPE_Diaphragm_RECT

                ' SPTC walls are chosen by Beam.Type alone. No reinforcement or plain concrete
                ' flag is consulted.
                Case 5
                    If MyW.Beam.Type = 1 Then
                        DetermineWallTypeClassInteger = TYPE_SPTC_PIPES
                    ElseIf MyW.Beam.Type = 3 Then
                        If MyW.UseDoubleChannel Then
                            DetermineWallTypeClassInteger = TYPE_SPTC_DoubleChannels
                        Else
                            DetermineWallTypeClassInteger = TYPE_SPTC_SingleChannels
                        End If

                    Else
                        DetermineWallTypeClassInteger = TYPE_SPTC_Hbeam
                    End If
                Case 6
                    ' Category 6 always returns TYPE_Custom, whatever flags the wall holds.
                    DetermineWallTypeClassInteger = TYPE_Custom

                ' Nothing is assigned here, so WallType 7 returns 0, which is
                ' TYPE_SP_ReinforcedConcrete.
                Case 7

            End Select
        End Function

        Public Function IsSteelBeam() As Boolean
            If SteelBeamType = IsSteelBeamType Then
                Return True
            Else
                Return False
            End If
        End Function

        ''' <summary>
        ''' True for the empty and filled pipe entries. It is also True for the combined pipe type
        ''' and the two box sheet types, which hold IsSteelPipeType too.
        ''' </summary>
        Public Function IsSteelPipe() As Boolean
            If SteelBeamType = IsSteelPipeType Then
                Return True
            Else
                Return False
            End If
        End Function
        Public Function IsSteelChannel() As Boolean
            ' True for both single and double channels. Use IsDoubleSteelChannel to tell them
            ' apart.
            If SteelBeamType = WallTypeClass.IsSteelChannelType Or SteelBeamType = WallTypeClass.IsDoubleChannelType Then
                Return True
            Else
                Return False
            End If
        End Function
        ''' <summary>
        ''' True for the soldier, secant, tangent and SPTC double channel entries, the four that end
        ''' with IsDoubleChannelType.
        ''' </summary>
        Public Function IsDoubleSteelChannel() As Boolean
            If SteelBeamType = WallTypeClass.IsDoubleChannelType Then
                Return True
            Else
                Return False
            End If
        End Function
        ''' <summary>
        ''' True for the three HS entries, 36, 37 and 38, and for no other catalog entry.
        ''' </summary>
        Public Function IsHSSsteelBeam() As Boolean
            If SteelBeamType = IsHSSsteelBeamType Then
                Return True
            Else
                Return False
            End If
        End Function


    End Class


End Module
