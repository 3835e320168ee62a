Imports System.Math

Partial Module MOD_Walls

    Partial Public Class Wall

        Public Name As String
        Public Tag As String
        Public ID As Integer
        Public WallType As Integer
        Public WallTypeClassIndex As Integer

        Public PileType As Integer

        Public PipeIsCustom As Boolean

        Public Lb As Double
        Public W As Double
        Public S As Double
        Public UseElPass As Boolean
        Public ELpass As Double 'Elevation
        Public UseReinforcement As Boolean
        Public Sheet As MOD_SheetPiles.SheetPile
        Public Beam As MOD_SteelBeams.SteelBeam
        Public UseDoubleChannel As Boolean
        Public ChannelOffset As Double
        Public Diaphragm() As MOD_ConcreteSections.ConcreteSection
        Public UseMultipleSlabs As Boolean
        Public Lslabsection() As Double
        Public Fc As Double 'Unconfined concrete compressive strength
        Public Econc As Double 'CONCRETE E value
        Public FyRebar As Double  'Rebar Yield Resistance
        Public Esteel As Double  'Steel Modulus of elasticity
        Public FySteel As Double
        Public FcTP As Double
        Public UsePlainConcrete As Boolean
        Public gConc As Double     'density of concrete with rebar
        Public gSteel As Double    'density of steel
        Public ConcMatIndex As Integer  'Index for concrete material in full list
        Public ConcSteelIndex As Integer 'INDEX of concrete-steel material
        Public SteelMatIndex As Integer   'INDEX of steel material
        Public UnreinforcedConcMatIndex As Integer  'Index of the unreinforced concrete material
        Public TimberMatIndex As Integer   'index of timber material
        Public GFRPmatIndex As Integer ' Index for the material if the template has GFRP rebar
        Public UseGFRP As Boolean

        Public vP As Double
        Public Elcut As Double 'Elevation of the cut
        Public Spass As Double
        Public Sact As Double
        Public Swater As Double
        Public UserBeams() As UserBeam 'Steel beam properties introduced by the user
        Public SP_ClaysIgnore As Boolean  'Used to decide whether to ignore the contribution of clays. Only used for sheet piling
        Public SP_ClaysM As Double ' typically 2 ro 2.5

        Public FillWConcrete As Boolean
        Public ThreadReduce As Double  'reduces the base section thickness with reinforcement due to thread.
        Public UsePipeThread As Boolean          'This variable specifies whether pipe thread reduce is being used
        Public LagType As Integer           'Changed to an integer to account for no lagging
        Public LagPosition As Integer
        Public LagIndex_Conc As Integer
        Public LagIndex_Timber As Integer  'Index of the type of timber. This index determines the capacity of lagging.
        Public LagPositionUser As Double 'Location measured from the top
        Public ConcreteEffectI As Double
        Public PipesIncludeConcreteCap As Boolean     'Determins whether to add concrete cap for pipe pile walls
        Public LxUnbraced_Subgrade As Double
        Public UsePileOffset As Boolean
        Public PileOffset As Double

        Public PileOffsetRigidBehavior As Boolean
        Public PileOffsetStiffnessFactor As Double

        Public CutWallFace As Boolean
        Public UseCover As Boolean

        Public CombinedSheet As MOD_SheetPiles.SheetPile
        Public CombinedSheetData As MOD_SheetPiles.CombinedSheetPileAdditionalData

        Public Lag_Settings As LaggingAnalysisSettings
        Public Secant_EmptyPile_Different As Boolean
        Public Secant_EmptyPile_Size As Double
        Public Secant_MultipleEmptyPiles As Boolean
        Public Secant_NemptyPiles As Integer
        Public Lag_SteelT As Double 'thichness of steel plate
        Public Lag_SteelFy As Double 'Yield stress of steel plate

        Public MyBoxSheet As MOD_BoxSheetPiles.BoxSheetPile
        Public HasReinforcedSecondaryPile As Boolean 'This is useful in secant walls to specify whether the secondary pile is concrete filled
        Public SecondaryPile As MOD_ConcreteSections.ConcreteSection
        Public MyVinylSheet As New MOD_VinylSheetPiles.VinylSheetPile

        Public Function GetPileOffsetBasedOnWallType() As Double
            Dim MyPileOffset As Double = 0.0
            ' The pile offset applies only to wall types 0 and 3 with UsePileOffset set. All other
            ' cases give 0.
            If WallType = 0 Or WallType = 3 Then
                If UsePileOffset = True Then
                    MyPileOffset = PileOffset
                End If
            End If
            Return MyPileOffset
        End Function

        ''' <summary>
        ''' Returns the section width of pile, including the pile offset where it applies.
        ''' </summary>
        ''' <returns></returns>
        Public Function GetSectionWidth() As Double
            Dim MyPileOffset As Double = GetPileOffsetBasedOnWallType()
            ' Example: W = 0.6 with an applying offset of 0.1 gives a section width of 0.7.
            GetSectionWidth = W + MyPileOffset
        End Function

        Public Sub New()
            ' Only Name is set here. Every other field keeps its default of 0, False or Nothing,
            ' except MyVinylSheet, which its declaration creates.
            Me.Name = "New wall section"
        End Sub

    End Class


    ''' <summary>
    ''' Checks each segment of column MyN of a secant wall whose secondary piles are reinforced. It
    ''' adds the main slab capacity to the capacity of the secondary piles, then writes
    ''' StressCheckM, StressCheck, MultR and MultL for that segment.
    ''' </summary>
    Sub SecantPile_2ndReinf_Mcapacity(ByVal MyN As Integer, ByRef MyW As WallResults, ByVal MyP() As Double,
                                      ByRef Windex As Integer, ByRef MCONC() As MOD_Materials.StructuralMaterial, ByRef MREB() As MOD_Materials.StructuralMaterial, ByRef DS As DesignSection,
                                      ByRef CC As ConcreteCode, ByRef FS As Double, ByRef MyWsec As Wall, ByRef PHI_GFRP As Double, ByRef P3 As Project3D_Deep)

        Dim TempRCSolver As New RCsolver
        Dim ccIndex As Integer = DS.ConcCodeIndex
        Dim MyCodeIndex As Integer
        ' ACI maps to solver code 2 and EC2 to 0. Any other code leaves MyCodeIndex at the Integer
        ' default of 0, so it is solved as EC2.
        If CC.IsACI Then
            MyCodeIndex = 2

        ElseIf CC.IsEC2 Then
            MyCodeIndex = 0

        End If
        TempRCSolver.Code_Selected = MyCodeIndex
        TempRCSolver.CurrentConcreteCode = ccIndex

        Dim m As Integer
        ' Diaphragm must hold at least one section. MySlab, MyDetailSlab, MMax and MMin are all
        ' sized to its upper bound and indexed through SlabIndex.
        Dim maxM As Integer = MyWsec.Diaphragm.GetUpperBound(0)
        Dim MySlab(maxM) As MOD_ConcreteSections.ConcreteSection
        Dim MyDetailSlab(maxM) As MOD_ConcreteDetailSection.ConcreteDetailedSection
        Dim MMax(maxM) As Double
        Dim MMin(maxM) As Double
        Set_Dummy_ConcreteSectionsFromWall(TempRCSolver, MyWsec, MySlab, ccIndex, False, 4, False, DS.ProjectInfo)
        Dim MyDetailSecondaryPile As New MOD_ConcreteDetailSection.ConcreteDetailedSection
        Dim alphaC As Double = TempRCSolver.Return_kt(P3.GeneralInfo, ConcreteCodes(ccIndex))
        ' Fcd and Fyd are written onto the wall's own SecondaryPile, so the caller's section keeps
        ' these design values after this call.
        MyWsec.SecondaryPile.Fcd = TempRCSolver.Return_Fcd(MyWsec.SecondaryPile.Fc, ConcreteCodes(ccIndex).gConc, ConcreteCodes(ccIndex).acc, alphaC)
        MyWsec.SecondaryPile.Fyd = TempRCSolver.Return_Fyd(ConcreteCodes(ccIndex), MyWsec.SecondaryPile.Fy, ConcreteCodes(ccIndex).gSteel, DS.ProjectInfo)

        MyDetailSecondaryPile.SetFromConcreteSection(MyWsec.SecondaryPile, 0, True, True, True, 0, True, 1, MCONC, MREB, DS.ProjectInfo)
        MyDetailSecondaryPile.GenerateEnvelope(MREB, MCONC, MyWsec.SecondaryPile, ConcreteCodes(ccIndex), PHI_GFRP, P3.GeneralInfo, False)
        ' The envelopes are copied back onto SecondaryPile because the allowable-moment lookups
        ' below read them from SecondaryPile, not from the detailed section.
        Array_Copy(MyDetailSecondaryPile.Menv, MyWsec.SecondaryPile.Menv, -1)
        Array_Copy(MyDetailSecondaryPile.Nenv, MyWsec.SecondaryPile.Nenv, -1)

        Dim M_secR As Double
        Dim M_secL As Double
        DetermineAllowableMomentsFromEnvelope(MyWsec.SecondaryPile, M_secR, M_secL, 0, True)

        Dim share_EmptyPileR As Double = 0.5
        Dim share_EmptyPileL As Double = 0.5
        Dim Nempty As Integer = 1 'Assumed number of empty piles
        Dim Ixx_main As Double = MyWsec.Diaphragm(0).Ixx * P3.Concrete(MyWsec.ConcMatIndex).E
        Dim concMatIndex As Integer = MyWsec.ConcMatIndex
        ' The secondary pile stiffness uses the unreinforced concrete modulus when that material
        ' index is set (>= 0), and the wall concrete modulus otherwise.
        If MyWsec.UnreinforcedConcMatIndex >= 0 Then
            concMatIndex = MyWsec.UnreinforcedConcMatIndex
        End If
        Dim Ixx_second_per_unit_P As Double = 0.03436116964863836 * MyWsec.SecondaryPile.H ^ 4 * P3.Concrete(concMatIndex).E

        ' Load and moment are split between the main pile and one secondary pile by flexural
        ' stiffness. Example: Ixx_main = 3 and Ixx_second = 1 give R = 0.75 and L = 0.25.
        share_EmptyPileR = Ixx_main / (Ixx_main + Ixx_second_per_unit_P)
        share_EmptyPileL = 1.0 - share_EmptyPileR
        If MyWsec.Secant_MultipleEmptyPiles Then
            Nempty = MyWsec.Secant_NemptyPiles
            ' With several secondary piles, their combined moment capacity scales with the count.
            ' Later code adds M_secR and M_secL as they stand.
            M_secR *= MyWsec.Secant_NemptyPiles
            M_secL *= MyWsec.Secant_NemptyPiles
            ' The share of each secondary pile is per pile. Example: main 3, second 1, N = 3 give
            ' R = 3/6 = 0.5 and L = 0.5/3 ≈ 0.167, so the secondary piles together carry 0.5.
            share_EmptyPileR = Ixx_main / (Ixx_main + MyWsec.Secant_NemptyPiles * Ixx_second_per_unit_P)
            share_EmptyPileL = (1.0 - share_EmptyPileR) / Nempty
        End If

        'Get negative moment from each element
        For m = 0 To maxM
            'Update the concrete geometrical and material data
            MyDetailSlab(m) = New MOD_ConcreteDetailSection.ConcreteDetailedSection
            MyDetailSlab(m).SetFromConcreteSection(MySlab(m), 0, True, True, True, 0, True, 1, MCONC, MREB, P3.GeneralInfo)
            MyDetailSlab(m).GenerateEnvelope(MREB, MCONC, MySlab(m), ConcreteCodes(ccIndex), PHI_GFRP, P3.GeneralInfo, False)
            Array_Copy(MyDetailSlab(m).Menv, MySlab(m).Menv, -1)
            Array_Copy(MyDetailSlab(m).Nenv, MySlab(m).Nenv, -1)
            DetermineAllowableMomentsFromEnvelope(MySlab(m), MMax(m), MMin(m), 0, True)
        Next
        'What I need to do is determine the stress pattern for each element given Nd pressure value
        'I have to do it by determining both M and Pu
        Dim MaxMoment As Double 'both negative and positive will have max value in this case
        Dim MinMoment As Double
        Dim MaxM2 As Double 'both negative and positive will have max value in this case
        Dim MinM2 As Double
        Dim MaxPu As Double
        Dim MinPu As Double
        Dim MaxMoment2 As Double 'both negative and positive will have max value in this case
        Dim MinMoment2 As Double
        Dim MaxM2_2 As Double 'both negative and positive will have max value in this case
        Dim MinM2_2 As Double
        Dim MaxPu2 As Double
        Dim MinPu2 As Double
        Dim FS_Value As Double
        Dim FnormCheck As Double
        For m = 0 To MyW.Nd()
            ' Segments flagged by DoNotUseBaseWall keep whatever check values they already hold.
            If MyW.DoNotUseBaseWall(m, MyN) Then Continue For
            ' The pure-bending capacity is the main slab capacity plus the secondary pile
            ' capacity, which already includes the Nempty factor.
            MaxMoment = MMax(MyW.SlabIndex(m)) + M_secR 'Take it as both are positive
            MinMoment = MMin(MyW.SlabIndex(m)) + M_secL
            ' Only user-defined rebars can give different capacities on the two faces. Otherwise
            ' the section is treated as symmetric and MaxMoment is used both ways.
            If MySlab(MyW.SlabIndex(m)).UseUserRebars Then
                MyW.StressCheckM(m, MyN) = WALL_STR_CHECK(MyW.M(m, MyN), MaxMoment, MinMoment, FS)
            Else
                'symmetric rebars
                MyW.StressCheckM(m, MyN) = WALL_STR_CHECK(MyW.M(m, MyN), MaxMoment, MaxMoment, FS)
            End If
            MyW.StressCheck(m, MyN) = MyW.StressCheckM(m, MyN)
            ' With zero axial load, the pure-bending check above is final. Otherwise capacities
            ' are looked up again with each member's share of the axial load.
            If MyP(m) <> 0 Then
                'Now we need to reduce the moment capacity due to the vertical Load

                DetermineAllowableMomentsFromEnvelope(MySlab(MyW.SlabIndex(m)), MaxMoment, MinMoment, share_EmptyPileR * MyP(m), True)
                DetermineAllowableMomentsFromEnvelope(MyWsec.SecondaryPile, MaxM2, MinM2, share_EmptyPileL * MyP(m), True)
                'Assume the share of load applied to the diaphragm is same as the share of moments
                MaxMoment += (MaxM2 * Nempty)
                MinMoment += (MinM2 * Nempty)

                ' From here on, StressCheckM holds the moment check at the reduced, axially loaded
                ' capacity.
                FnormCheck = WALL_STR_CHECK(MyW.M(m, MyN), MaxMoment, MaxMoment, FS)
                MyW.StressCheckM(m, MyN) = FnormCheck
                'Next step is to determine the stress of the empty pile

                'Determine the axial force to apply
                MySlab(maxM).DetermineAllowableAxialAndMomentsFromEnvelopeAndLoadVector(MySlab(MyW.SlabIndex(m)), MaxMoment2, MaxPu, MinMoment2, MinPu, share_EmptyPileR * MyW.M(m, MyN), share_EmptyPileR * MyP(m), False)
                MyWsec.SecondaryPile.DetermineAllowableAxialAndMomentsFromEnvelopeAndLoadVector(MyWsec.SecondaryPile, MaxM2_2, MaxPu2, MinM2_2, MinPu2, share_EmptyPileL * MyW.M(m, MyN), share_EmptyPileL * MyP(m), False)
                MaxMoment2 += (MaxM2_2 * Nempty)
                MaxPu += (MaxPu2 * Nempty)

                Try
                    ' The interaction check is the ratio of the load vector length to the capacity
                    ' vector length, times FS. Example: M = 300, P = 400 gives 500. A capacity of
                    ' 600 and 800 gives 1000. With FS = 1.5 the result is 0.75.
                    FS_Value = FS * Sqrt(MyW.M(m, MyN) ^ 2 + MyP(m) ^ 2) / Sqrt(MaxMoment2 ^ 2 + MaxPu ^ 2)
                Catch ex As Exception
                    ' Any exception while computing the interaction ratio sets the check value to
                    ' 100.
                    FS_Value = 100
                End Try

                ' StressCheck keeps the larger of the moment check and the interaction check.
                MyW.StressCheck(m, MyN) = Max(MyW.StressCheckM(m, MyN), FS_Value)
            End If
            If MySlab(MyW.SlabIndex(m)).UseUserRebars Then
                ' When the axial load is non-zero, MaxMoment and MinMoment hold the reduced
                ' capacities, so the limit moments include the axial effect.
                MyW.MultR(m, MyN) = MaxMoment / FS
                MyW.MultL(m, MyN) = MinMoment / FS  'to be used by the FD module
            Else
                MyW.MultR(m, MyN) = MaxMoment / FS
                ' Symmetric sections report the same limit moment on both sides.
                MyW.MultL(m, MyN) = (MaxMoment) / FS  'to be used by the FD module
            End If
        Next

    End Sub

    ''' <summary>
    ''' Tags are compared without regard to case, and the first match wins. The result is Nothing
    ''' when no tag matches. A wall with a Nothing Tag throws.
    ''' </summary>
    Public Function GetWallSectionByTag(ByRef W() As Wall, ByRef tag As String) As Wall
        Dim myIndex As Integer = W.GetUpperBound(0)
        Dim m As Integer

        For m = 0 To myIndex
            If W(m).Tag.ToUpper() = tag.ToUpper() Then
                Return W(m)
            End If
        Next
        Return Nothing

    End Function

    Public Function GetWallSectionIndexByTag(ByRef W() As Wall, ByRef tag As String) As Integer
        ' -1 is returned when no tag matches.
        Dim myIndex As Integer = -1
        Dim myUBIndex As Integer = W.GetUpperBound(0)


        Dim m As Integer = 0
        For m = 0 To myUBIndex
            If W(m).Tag.ToUpper() = tag.ToUpper() Then
                Return m
            End If
        Next
        Return myIndex

    End Function

    ''' <summary>
    ''' Returns the index of the first section in the array that matches the provided one, or -1
    ''' when none matches.
    ''' </summary>
    ''' <param name="W1">The wall section to be checked for indexing.</param>
    ''' <param name="W">The Walls array.</param>
    ''' <returns>The index of the first matching wall section, or -1.</returns>
    ''' <remarks></remarks>
    Public Function WallSectionMatchingIndex(ByRef W1 As Wall, ByRef W() As Wall) As Integer
        If W Is Nothing Then Return -1

        For m As Integer = 0 To W.GetUpperBound(0)
            If WallSectionMatches(W1, W(m)) Then
                ' Only the first matching section decides the result.
                Return m
            End If
        Next

        Return -1

    End Function

    Public Function WallSectionMatches(ByRef W1 As Wall, ByRef W2 As Wall) As Boolean
        ' W2 is passed ByRef, so a Nothing argument is replaced in the caller by a new Wall.
        ' Comparison then runs against its defaults, including the Name "New wall section".
        If W2 Is Nothing Then W2 = New Wall()
        ' W1 may be changed by this check: missing Lag_Settings, MyBoxSheet and SecondaryPile
        ' objects are created on it.
        If W1.Lag_Settings Is Nothing Then W1.Lag_Settings = New LaggingAnalysisSettings()
        If W2.Lag_Settings Is Nothing Then W2.Lag_Settings = New LaggingAnalysisSettings()
        If W2.Name <> W1.Name Then Return False
        If W2.WallType <> W1.WallType Then Return False
        If W2.PileType <> W1.PileType Then Return False
        If W2.WallTypeClassIndex <> W1.WallTypeClassIndex Then Return False
        If W2.PipeIsCustom <> W1.PipeIsCustom Then Return False
        If W2.PipesIncludeConcreteCap <> W1.PipesIncludeConcreteCap Then Return False
        ' Doubles are compared exactly, so values that differ only by rounding count as different
        ' sections.
        If W2.Lb <> W1.Lb Then Return False
        If W2.W <> W1.W Then Return False
        If W2.S <> W1.S Then Return False

        If W2.Swater <> W1.Swater Then Return False
        If W2.Fc <> W1.Fc Then Return False
        If W2.Econc <> W1.Econc Then Return False
        If W2.FyRebar <> W1.FyRebar Then Return False
        If W2.Esteel <> W1.Esteel Then Return False
        If W2.FySteel <> W1.FySteel Then Return False

        If W2.vP <> W1.vP Then Return False
        If W2.Spass <> W1.Spass Then Return False
        If W2.Sact <> W1.Sact Then Return False
        If W2.PileOffset <> W1.PileOffset Then Return False
        If W2.PileOffsetRigidBehavior <> W1.PileOffsetRigidBehavior Then Return False
        If W2.PileOffsetStiffnessFactor <> W1.PileOffsetStiffnessFactor Then Return False
        If W2.UsePileOffset <> W1.UsePileOffset Then Return False

        If W2.gSteel <> W1.gSteel Then Return False
        If W2.gConc <> W1.gConc Then Return False
        If W2.UseReinforcement <> W1.UseReinforcement Then Return False
        If W2.UsePlainConcrete <> W1.UsePlainConcrete Then Return False
        If W2.FcTP <> W1.FcTP Then Return False
        If W2.FillWConcrete <> W1.FillWConcrete Then Return False
        If W2.UseCover <> W1.UseCover Then Return False
        If W2.UsePipeThread <> W1.UsePipeThread Then Return False
        If W2.ThreadReduce <> W1.ThreadReduce Then Return False
        If W2.ConcreteEffectI <> W1.ConcreteEffectI Then Return False
        If W2.LxUnbraced_Subgrade <> W1.LxUnbraced_Subgrade Then Return False
        If W2.ConcMatIndex <> W1.ConcMatIndex Then Return False
        If W2.ConcSteelIndex <> W1.ConcSteelIndex Then Return False
        If W2.SteelMatIndex <> W1.SteelMatIndex Then Return False
        If W2.UnreinforcedConcMatIndex <> W1.UnreinforcedConcMatIndex Then Return False
        If W2.TimberMatIndex <> W1.TimberMatIndex Then Return False
        If W2.UseGFRP <> W1.UseGFRP Then Return False
        If W2.GFRPmatIndex <> W1.GFRPmatIndex Then Return False


        If MOD_SheetPiles.SheetPileMatches(W2.Sheet, W1.Sheet) = False Then Return False
        If MOD_SheetPiles.SheetPileMatches(W2.CombinedSheet, W1.CombinedSheet) = False Then Return False
        If W1.Sheet.Equals(W1.Sheet) = False Then Return False
        If W1.MyBoxSheet Is Nothing Then W1.MyBoxSheet = New MOD_BoxSheetPiles.BoxSheetPile()
        If W2.MyBoxSheet Is Nothing Then W2.MyBoxSheet = New MOD_BoxSheetPiles.BoxSheetPile()
        If W2.UseDoubleChannel <> W1.UseDoubleChannel Then Return False
        If W2.ChannelOffset <> W1.ChannelOffset Then Return False
        If W2.SP_ClaysIgnore <> W1.SP_ClaysIgnore Then Return False
        If W2.SP_ClaysM <> W1.SP_ClaysM Then Return False
        If W2.Secant_EmptyPile_Different <> W1.Secant_EmptyPile_Different Then Return False
        If W2.Secant_EmptyPile_Size <> W1.Secant_EmptyPile_Size Then Return False
        If W2.Secant_MultipleEmptyPiles <> W1.Secant_MultipleEmptyPiles Then Return False
        If W2.Secant_NemptyPiles <> W1.Secant_NemptyPiles Then Return False
        If SteelBeamMatches(W2.Beam, W1.Beam) = False Then Return False

        If W2.UseMultipleSlabs <> W1.UseMultipleSlabs Then Return False


        Dim m As Integer

        Dim count As Integer = W1.Diaphragm.GetUpperBound(0)


        ' Sections with different numbers of diaphragm slabs never match. Both Lslabsection arrays
        ' must have at least as many entries as Diaphragm.
        If W2.Diaphragm.GetUpperBound(0) <> count Then Return False
        If SteelBeamMatches(W2.Beam, W1.Beam) = False Then Return False


        For m = 0 To count
            If W2.Lslabsection(m) <> W1.Lslabsection(m) Then Return False
            If W2.Diaphragm(m).Matches(W1.Diaphragm(m)) = False Then Return False
        Next
        ' Both walls must have the same number of user beams (none when UserBeams is Nothing).
        count = If(W1.UserBeams Is Nothing, -1, W1.UserBeams.GetUpperBound(0))
        If If(W2.UserBeams Is Nothing, -1, W2.UserBeams.GetUpperBound(0)) <> count Then Return False

        For m = 0 To count
            If W2.UserBeams(m).t <> W1.UserBeams(m).t Then Return False
            If W2.UserBeams(m).E <> W1.UserBeams(m).E Then Return False
            If W2.UserBeams(m).Ztop <> W1.UserBeams(m).Ztop Then Return False
            If W2.UserBeams(m).Zbot <> W1.UserBeams(m).Zbot Then Return False
            If W2.UserBeams(m).ERC1 <> W1.UserBeams(m).ERC1 Then Return False
            If W2.UserBeams(m).ERC2 <> W1.UserBeams(m).ERC2 Then Return False
        Next
        If W2.LagIndex_Conc <> W1.LagIndex_Conc Then Return False
        If W2.LagIndex_Timber <> W1.LagIndex_Timber Then Return False
        If W2.LagPosition <> W1.LagPosition Then Return False
        If W2.LagType <> W1.LagType Then Return False
        If W2.Lag_SteelFy <> W1.Lag_SteelFy Then Return False
        If W2.Lag_SteelT <> W1.Lag_SteelT Then Return False
        If W2.HasReinforcedSecondaryPile <> W1.HasReinforcedSecondaryPile Then Return False
        If W1.SecondaryPile Is Nothing Then W1.SecondaryPile = New MOD_ConcreteSections.ConcreteSection(0)
        If W2.SecondaryPile Is Nothing Then W2.SecondaryPile = New MOD_ConcreteSections.ConcreteSection(0)

        If W2.MyVinylSheet.E <> W1.MyVinylSheet.E Then Return False
        If W2.MyVinylSheet.Fy <> W1.MyVinylSheet.Fy Then Return False
        If W2.MyVinylSheet.Fcreep <> W1.MyVinylSheet.Fcreep Then Return False
        If W2.MyVinylSheet.Mallow <> W1.MyVinylSheet.Mallow Then Return False
        If W2.MyVinylSheet.Mult <> W1.MyVinylSheet.Mult Then Return False

        If W2.Lag_Settings.Equals(W1.Lag_Settings) = False Then Return False

        Return True
    End Function

End Module
