' Checks hoop stresses in axisymmetric walls against concrete compression and tension limits, and
' copies wall results and wall section definitions between objects. The hoop check gets an
' effective thickness and scales the allowable stresses by unit, code and FS factors. It then
' works through each elevation for one column MyN, writes report lines, and raises W.StressCheck
' and W.STRmax where hoop stress governs. It reads StressCheck as the bending ratio already
' stored, so that ratio must be filled first. CopyWall copies groups of result arrays chosen by
' Boolean flags, and CopyWallSection copies section properties. Both create missing target
' objects, and CopyWallSection also fills missing sub-objects on the source.
Imports VALRANO.Mod_Math
Imports DeepExLink
Imports System.Math
Partial Module MOD_Walls

    Public Sub HoopCheck_PassStressToCombinedRatios(ByRef W As MOD_WallTemplate.WallResults, ByRef MyN As Integer, ByRef C As ConcreteCode, ByRef FS As Double, ByRef MyI As ProjectInformation, ByRef MyL As Double, ByRef Wsec As Wall, ByRef Wi As WallInstance)
        ' Driven concrete walls leave the sub at once, so their stored ratios and report nodes
        ' stay unchanged.
        If Wsec.WallType = E_WallType.DrivenConcrete Then Exit Sub

        Dim ExtraM As Double
        ' The whole hoop check runs only when this thickness is positive. A zero or negative value
        ' leaves StressCheck untouched and avoids dividing hoop forces by zero below.
        Dim hoopThickness As Double = MOD_PARATIE.ReturnEffectiveWallAxisymThick(Wsec, ExtraM, True, MyL, Nothing, Wi, MyI)


        '################################################################################
        '3.)HOOP STRESS CHECKS
        If hoopThickness > 0 Then
            Dim l As Integer
            Dim myCompression As Double
            Dim myTension As Double
            Dim HoopStressI As Double
            Dim HoopStressJ As Double
            Dim fRAT As Double
            Dim Unit2unit As Double
            Dim UnitFactorConc As Double
            Dim UnitFactorSteel As Double
            Dim FacFsConc As Double
            Dim FacFsSteel As Double

            myCompression = Wsec.Fc
            ' The tension limit is FcTP percent of Fc. For example, Fc 4000 with FcTP 10 gives 400
            ' before scaling.
            myTension = Wsec.Fc * Wsec.FcTP / 100
            Unit2unit = 1
            If MyI.UnitSystem = eUNIT_SYSTEM.US Then
                Unit2unit = 144 'convert square feet to square inch
            Else
                ' Outside the US system the project's ConvE factor sets the stress units of Fc.
                Unit2unit = MyI.ConvE
            End If
            UnitFactorConc = C.Fc_Plain
            UnitFactorSteel = C.Fa
            FacFsConc = 1.0#
            FacFsSteel = 1.0#
            ' With partial safety factors, both limits are divided by gConc instead of multiplied
            ' by the code's Fc_Plain and Fa.
            If C.UsesGamma = True Then
                UnitFactorConc = 1.0# / C.gConc
                UnitFactorSteel = 1.0# / C.gConc
                FacFsConc = C.gConc
                FacFsSteel = 1.0#
            End If
            ' Worked example: Fc 4, Unit2unit 144, Fc_Plain 0.6 and FS 1.5 give 4 × 144 × 0.6 /
            ' 1.5 = 230.4. FS of zero would make both limits infinite.
            myCompression *= Unit2unit * UnitFactorConc / FS
            myTension *= Unit2unit * UnitFactorSteel / FS


            Dim Rat_HC As Double
            ' Each row of HoopI is one elevation, and each elevation writes into its own report
            ' node MyXML(l, MyN). MyN selects the column in every two-dimensional array used here.
            For l = 0 To W.HoopI.GetUpperBound(0) 'hoop stress)
                W.MyXML(l, MyN).Add_SimpleText("Examine hoop stresses and checks at El. " & Math.Round(W.EL(l), 3) & MyI.UnitL)
                W.MyXML(l, MyN).Add_SimpleEqual("Equivalent wall hoop thickness T", "hoop", Math.Round(hoopThickness, 3), MyI.UnitL)
                ' Both branches report the same two limits. The gamma form is laid out as f_ck
                ' over FS·γc, and the other as φ·f_ck over FS.
                If C.UsesGamma = True Then
                    W.MyXML(l, MyN).Add_FractionOneByTwoExtended("Fc", "des.hoop.Comp", "f", "ck", "", "FS", "", "", GREEK_GAMMA, "c", "", Math.Round(myCompression, 3), MyI.UnitS, Math.Round(Wsec.Fc * Unit2unit, 3), 1.0#, Math.Round(FS, 3), Math.Round(C.gConc, 3), 1.0#, 1.0#)
                    W.MyXML(l, MyN).Add_FractionOneByTwoExtended("Fc", "des.hoop.Tension", Math.Round(Wsec.FcTP / 100, 3) & "f", "ck", "", "FS", "", "", GREEK_GAMMA, "c", "", Math.Round(myTension, 3), MyI.UnitS, Math.Round(Wsec.FcTP / 100 * Wsec.Fc * Unit2unit, 3), 1.0#, Math.Round(FS, 3), Math.Round(C.gConc, 3), 1.0#, 1.0#)
                Else
                    W.MyXML(l, MyN).Add_FractionTwoByOneExtended("Fc", "des.hoop.Comp", GREEK_PHI, "c.plain", "", "f", "ck", "", "FS", "", "", Math.Round(myCompression, 3), MyI.UnitS, Math.Round(C.Fc_Plain, 3), 1.0#, 1.0#, Math.Round(Wsec.Fc * Unit2unit, 3), 1.0#, Math.Round(FS, 3))
                    W.MyXML(l, MyN).Add_FractionTwoByOneExtended("Fc", "des.hoop.Tension", GREEK_PHI, "c.tension", "", Math.Round(Wsec.FcTP / 100, 3) & "f", "ck", "", "FS", "", "", Math.Round(myTension, 3), MyI.UnitS, Math.Round(C.Fa, 3), 1.0#, 1.0#, Math.Round(Wsec.FcTP / 100 * Wsec.Fc * Unit2unit, 3), 1.0#, Math.Round(FS, 3))
                End If
                Rat_HC = 0


                ' Stress is the hoop force at each end node divided by the effective thickness.
                ' The same thickness is used at every elevation.
                HoopStressI = W.HoopI(l, MyN) / hoopThickness
                HoopStressJ = W.HoopJ(l, MyN) / hoopThickness

                W.MyXML(l, MyN).Add_TwoParameterFractionExtended("Hoop stress " & GREEK_Sigma, "hoop.I", "Hoop force", "node.I", "", "T", "hoop", "", Math.Round(HoopStressI, 3), MyI.UnitS, Math.Round(W.HoopI(l, MyN), 3), 1.0#, 1.0#, Math.Round(hoopThickness, 3))
                W.MyXML(l, MyN).Add_TwoParameterFractionExtended("Hoop stress " & GREEK_Sigma, "hoop.J", "Hoop force", "node.J", "", "T", "hoop", "", Math.Round(HoopStressJ, 3), MyI.UnitS, Math.Round(W.HoopJ(l, MyN), 3), 1.0#, 1.0#, Math.Round(hoopThickness, 3))
                ' A zero or negative stress is treated as compression and a positive one as
                ' tension. The ratio is the absolute stress over the matching limit. For example,
                ' −115.2 against a compression limit of 230.4 gives 0.5.
                If HoopStressI <= 0 Then
                    Rat_HC = Abs(HoopStressI / myCompression)
                    W.MyXML(l, MyN).Add_TwoParameterFractionExtended("Compression controls RAT", "hoop.I", GREEK_Sigma, "hoop.I", "", "Fc", "des.hoop.Comp", "", Math.Round(Rat_HC, 3), " ", Math.Round(HoopStressI, 3), 1.0#, 1.0#, Math.Round(myCompression, 3))
                Else
                    Rat_HC = Abs(HoopStressI / myTension)
                    W.MyXML(l, MyN).Add_TwoParameterFractionExtended("Tension controls RAT", "hoop.I", GREEK_Sigma, "hoop.I", "", "Fc", "des.hoop.Tension", "", Math.Round(Rat_HC, 3), " ", Math.Round(HoopStressI, 3), 1.0#, 1.0#, Math.Round(myTension, 3))
                End If
                If HoopStressJ <= 0 Then
                    Rat_HC = Math.Max(Rat_HC, Abs(HoopStressJ / myCompression))
                Else
                    Rat_HC = Math.Max(Rat_HC, Abs(HoopStressJ / myTension))
                End If

                ' The stored bending ratio is reported before it can be overwritten by the hoop
                ' ratio below.
                W.MyXML(l, MyN).Add_SimpleEqual("Stress check due to bending check RAT", "M-N", Math.Round(W.StressCheck(l, MyN), 3), " from previous checks")
                If Rat_HC > W.StressCheck(l, MyN) Then W.MyXML(l, MyN).Add_SimpleText("Therefore, hoop stress check controls.")
                ' This can only raise StressCheck, never lower it. STRmax is compared and never
                ' reset here, so it holds the largest ratio across all elevations and earlier
                ' calls.
                W.StressCheck(l, MyN) = Math.Max(W.StressCheck(l, MyN), Rat_HC)
                W.STRmax = Math.Max(W.STRmax, W.StressCheck(l, MyN))
            Next l

        End If


    End Sub


    ''' <summary>
    ''' Because W2 is ByRef, a target created here is returned to the caller. Each Do/Copy flag
    ''' enables one group of arrays, and the groups are independent of one another.
    ''' </summary>
    Public Sub CopyWall(ByRef W1 As MOD_WallTemplate.WallResults, ByRef W2 As MOD_WallTemplate.WallResults, ByRef MyNST As Integer, ByRef DoCopyName As Boolean, ByRef DoCopyResults As Boolean, ByRef DoCopyCoordinates As Boolean, ByRef DoCopyPressures As Boolean, ByRef DoCopySprings As Boolean, ByRef DS As DesignSection, ByRef CopyRTwall As Boolean, ByRef RTwindex As Integer, ByRef DoCopySettings As Boolean, ByRef DoCopyFriction As Boolean, ByRef CopyRestrains As Boolean, ByRef Windex As Integer, ByRef CopyActive As Boolean, Optional ByVal CopyID As Boolean = False, Optional ByVal CopyTag As Boolean = False)

        If W2 Is Nothing Then W2 = New MOD_WallTemplate.WallResults
        ' These five values are copied on every call, whatever the flags say.
        W2.x = W1.x : W2.S = W1.S : W2.Spass = W1.Spass : W2.Sact = W1.Sact : W2.BMSTL_Check = W1.BMSTL_Check

        If DoCopyCoordinates = True Then
            W2.Top = W1.Top : W2.x = W1.x : W2.y = W1.y : W2.L = W1.L : W2.iPass = W1.iPass
        End If
        If DoCopyResults = True Then
            Dim i As Integer
            Dim j As Integer
            Dim N As Integer
            Dim m As Integer
            Try
                ' N is the upper node index. m is the upper bound of iExc and sizes the second
                ' dimension of every node-by-m array copied here.
                N = W1.Nd()
                m = W1.iExc.GetUpperBound(0)
                W2.Swater = W1.Swater
                ' The target is resized before any element is copied. An exception shows a message
                ' box and stops the rest of the result copy, so the arrays may be left partly
                ' filled.
                W2.RedimWallResults(m, N)
                For i = 0 To N
                    W2.EL(i) = W1.EL(i)
                Next i
                For j = 0 To m
                    W2.iExc(j) = W1.iExc(j) : W2.iSur(j) = W1.iSur(j)
                Next j
                For i = 0 To N
                    W2.MenvP(i) = W1.MenvP(i) : W2.MenvN(i) = W1.MenvN(i) : W2.Mcrack(i) = W1.Mcrack(i)
                    For j = 0 To m
                        W2.DoNotUseBaseWall(i, j) = W1.DoNotUseBaseWall(i, j)
                        W2.P(i, j) = W1.P(i, j) : W2.M(i, j) = W1.M(i, j) : W2.VI(i, j) = W1.VI(i, j) : W2.VJ(i, j) = W1.VJ(i, j)
                        W2.dx(i, j) = W1.dx(i, j) : W2.an(i, j) = W1.an(i, j) : W2.EI(i, j) = W1.EI(i, j)
                        W2.WIL(i, j) = W1.WIL(i, j) : W2.WJL(i, j) = W1.WJL(i, j) : W2.WI(i, j) = W1.WI(i, j) : W2.WJ(i, j) = W1.WJ(i, j)
                        W2.MultL(i, j) = W1.MultL(i, j) : W2.MultR(i, j) = W1.MultR(i, j) : W2.VultL(i, j) = W1.VultL(i, j) : W2.VultR(i, j) = W1.VultR(i, j) : W2.EIeff(i, j) = W1.EIeff(i, j)
                    Next j
                Next i
                W2.MmaxP = W1.MmaxP : W2.MmaxN = W1.MmaxN : W2.iMaxP = W1.iMaxP : W2.iMaxN = W1.iMaxN
            Catch ex As Exception
                MsgBox(ex.ToString, MsgBoxStyle.OkOnly, "ERROR COPYING WALL RESULTS")
            End Try
        End If
        If DoCopyPressures = True Then
            Dim i As Integer
            Dim j As Integer
            Dim N As Integer
            Dim m As Integer
            ' The pressure copy does not resize W2, so its arrays must already cover N and m, for
            ' instance after a result copy. Out-of-range access is caught and reported. Because m
            ' is read outside the Try, an error there reaches the caller instead.
            m = W1.iExc.GetUpperBound(0)
            Try
                N = W1.Nd()
                For i = 0 To N
                    W2.nPoissonI(i) = W1.nPoissonI(i) : W2.nPoissonJ(i) = W1.nPoissonJ(i)
                    For j = 0 To m
                        W2.TpresI(i, j) = W1.TpresI(i, j) : W2.TpresJ(i, j) = W1.TpresJ(i, j) : W2.ArchPressI(i, j) = W1.ArchPressI(i, j) : W2.ArchPressJ(i, j) = W1.ArchPressJ(i, j)
                        W2.QpresI(i, j) = W1.QpresI(i, j) : W2.QpresJ(i, j) = W1.QpresJ(i, j) : W2.WpresL(i, j) = W1.WpresL(i, j) : W2.WpresR(i, j) = W1.WpresR(i, j)
                        W2.HTL(i, j) = W1.HTL(i, j) : W2.HTR(i, j) = W1.HTR(i, j) : W2.SvTL(i, j) = W1.SvTL(i, j) : W2.SvTR(i, j) = W1.SvTR(i, j)
                        W2.SvL(i, j) = W1.SvL(i, j) : W2.SvR(i, j) = W1.SvR(i, j)
                        W2.Wnet(i, j) = W1.Wnet(i, j) : W2.EQI(i, j) = W1.EQI(i, j) : W2.EQJ(i, j) = W1.EQJ(i, j)
                    Next j
                Next i
            Catch ex As Exception
                MsgBox(ex.ToString, MsgBoxStyle.OkOnly, "ERROR COPYING WALL PRESSURES")
            End Try
        End If

        If DoCopySprings = True Then

            ' ReDim Preserve keeps the target's existing spring entries while matching the source
            ' node count.
            ReDim Preserve W2.SpLI(W1.Nd)
            ReDim Preserve W2.SpLJ(W1.Nd)
            ReDim Preserve W2.SpRI(W1.Nd)
            ReDim Preserve W2.SpRJ(W1.Nd)

            Dim m As Integer = W1.iExc.GetUpperBound(0)
            Dim i As Integer
            Dim j As Integer
            For i = 0 To W1.Nd
                ' Each spring's stage arrays are resized to m before R and Sp are copied stage by
                ' stage.
                Redim_SoilSpringStages(W2.SpLI(i), m)
                Redim_SoilSpringStages(W2.SpLJ(i), m)
                Redim_SoilSpringStages(W2.SpRI(i), m)
                Redim_SoilSpringStages(W2.SpRJ(i), m)
                For j = 0 To m
                    W2.SpLI(i).R(j) = W1.SpLI(i).R(j) : W2.SpLJ(i).R(j) = W1.SpLJ(i).R(j) : W2.SpRI(i).R(j) = W1.SpRI(i).R(j) : W2.SpRJ(i).R(j) = W1.SpRJ(i).R(j)
                    W2.SpLI(i).Sp(j) = W1.SpLI(i).Sp(j) : W2.SpLJ(i).Sp(j) = W1.SpLJ(i).Sp(j) : W2.SpRI(i).Sp(j) = W1.SpRI(i).Sp(j) : W2.SpRJ(i).Sp(j) = W1.SpRJ(i).Sp(j)
                Next j
            Next i

        End If
        Try 'only created for ram/braced cuts, not yet for stringers.
            ' BL and BR are copied only when the source has BL, and BR is then read without its
            ' own check. Any error in this block is caught and ignored, so a failed copy stays
            ' silent.
            If W1.BL IsNot Nothing Then
                Dim N As Integer = W1.BL.GetUpperBound(0)
                Dim M As Integer = W1.iExc.GetUpperBound(0)
                ReDim W2.BL(N)

                For i As Integer = 0 To N
                    W2.BL(i) = W1.BL(i)
                Next i

                N = W1.BR.GetUpperBound(0)
                ReDim W2.BR(N)
                For i As Integer = 0 To N
                    W2.BR(i) = W1.BR(i)
                Next i
                W2.RT_Istem = W1.RT_Istem
            End If
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' A target created here is returned through the ByRef W2. Missing Lag_Settings, MyBoxSheet,
    ''' UserBeams and SecondaryPile on the source are created on W1 itself, so the call can change
    ''' its source.
    ''' </summary>
    Public Sub CopyWallSection(ByRef W1 As Wall, ByRef W2 As Wall, ByRef DoCopyName As Boolean, Optional ByVal CopyID As Boolean = False, Optional ByVal CopyTag As Boolean = False)
        If W2 Is Nothing Then W2 = New Wall

        If CopyID = True Then W2.ID = W1.ID
        ' A blank tag is replaced by one space on the source before copying. The line below does
        ' the same for the target even when tags are not copied, so W2.Tag is never left empty.
        If CopyTag = True Then
            If W1.Tag = "" Then W1.Tag = " "
            W2.Tag = W1.Tag
        End If
        If W2.Tag = "" Then W2.Tag = " "

        If W1.Lag_Settings Is Nothing Then W1.Lag_Settings = New LaggingAnalysisSettings
        ' Settings are copied into the target's existing object through CopyTo instead of sharing
        ' the source object.
        W1.Lag_Settings.CopyTo(W2.Lag_Settings)
        If DoCopyName = True Then W2.Name = W1.Name

        W2.WallType = W1.WallType : W2.PileType = W1.PileType : W2.WallTypeClassIndex = W1.WallTypeClassIndex : W2.PipeIsCustom = W1.PipeIsCustom : W2.PipesIncludeConcreteCap = W1.PipesIncludeConcreteCap : W2.Lb = W1.Lb : W2.W = W1.W : W2.S = W1.S
        W2.Swater = W1.Swater : W2.Fc = W1.Fc : W2.Econc = W1.Econc : W2.FyRebar = W1.FyRebar : W2.Esteel = W1.Esteel : W2.FySteel = W1.FySteel
        W2.vP = W1.vP
        W2.Spass = W1.Spass : W2.Sact = W1.Sact : W2.PileOffset = W1.PileOffset : W2.PileOffsetRigidBehavior = W1.PileOffsetRigidBehavior : W2.PileOffsetStiffnessFactor = W1.PileOffsetStiffnessFactor : W2.UsePileOffset = W1.UsePileOffset : W2.gSteel = W1.gSteel : W2.gConc = W1.gConc
        W2.UseReinforcement = W1.UseReinforcement : W2.UsePlainConcrete = W1.UsePlainConcrete : W2.FcTP = W1.FcTP : W2.FillWConcrete = W1.FillWConcrete : W2.UseCover = W1.UseCover : W2.UsePipeThread = W1.UsePipeThread : W2.ThreadReduce = W1.ThreadReduce : W2.ConcreteEffectI = W1.ConcreteEffectI
        W2.LxUnbraced_Subgrade = W1.LxUnbraced_Subgrade : W2.ConcMatIndex = W1.ConcMatIndex : W2.ConcSteelIndex = W1.ConcSteelIndex : W2.SteelMatIndex = W1.SteelMatIndex : W2.UnreinforcedConcMatIndex = W1.UnreinforcedConcMatIndex : W2.TimberMatIndex = W1.TimberMatIndex
        W2.UseGFRP = W1.UseGFRP : W2.GFRPmatIndex = W1.GFRPmatIndex
        W2.Sheet = W1.Sheet : W2.Beam = W1.Beam : W2.CombinedSheet = W1.CombinedSheet : W2.CombinedSheetData = W1.CombinedSheetData
        If W1.MyBoxSheet Is Nothing Then W1.MyBoxSheet = New MOD_BoxSheetPiles.BoxSheetPile
        If W2.MyBoxSheet Is Nothing Then W2.MyBoxSheet = New MOD_BoxSheetPiles.BoxSheetPile
        ' Both box sheet objects are ensured non-null before the source copies itself into the
        ' target.
        W1.MyBoxSheet.Copy(W2.MyBoxSheet)
        ' The target's empty-pile count is clamped to at least 1. For example, a source value of 0
        ' becomes 1.
        W2.UseDoubleChannel = W1.UseDoubleChannel : W2.ChannelOffset = W1.ChannelOffset : W2.SP_ClaysIgnore = W1.SP_ClaysIgnore : W2.SP_ClaysM = W1.SP_ClaysM : W2.Secant_EmptyPile_Different = W1.Secant_EmptyPile_Different : W2.Secant_EmptyPile_Size = W1.Secant_EmptyPile_Size : W2.Secant_MultipleEmptyPiles = W1.Secant_MultipleEmptyPiles : W2.Secant_NemptyPiles = W1.Secant_NemptyPiles : W2.Secant_NemptyPiles = Math.Max(W2.Secant_NemptyPiles, 1)
        W2.UseMultipleSlabs = W1.UseMultipleSlabs
        Dim N As Integer = W1.Diaphragm.GetUpperBound(0)
        Dim m As Integer
        ' Both target arrays are rebuilt with the source's upper bound, and each slot starts as a
        ' fresh ConcreteSection.
        ReDim W2.Diaphragm(N)
        ReDim W2.Lslabsection(N)
        For m = 0 To N
            W2.Diaphragm(m) = New ConcreteSection(0)
            Try
                ' If the source's Lslabsection is missing or shorter than Diaphragm, the slot
                ' falls back to 1.0.
                W2.Lslabsection(m) = W1.Lslabsection(m)
            Catch ex As Exception
                W2.Lslabsection(m) = 1.0
            End Try

            Try
                W1.Diaphragm(m).Copy(W2.Diaphragm(m))
            Catch ex As Exception
                ' This target slot stays a new empty section. The source list is left as it is
                ' and later slots are still copied.
                W2.Diaphragm(m) = New ConcreteSection(0)
            End Try
        Next m


        ' A missing source list becomes a one-element array on W1, so the target always gets at
        ' least one entry.
        If W1.UserBeams Is Nothing Then N = 0 : ReDim W1.UserBeams(0) Else N = W1.UserBeams.GetUpperBound(0)
        ReDim W2.UserBeams(N)
        For m = 0 To N
            W2.UserBeams(m) = W1.UserBeams(m)
        Next m
        W2.LagIndex_Conc = W1.LagIndex_Conc : W2.LagIndex_Timber = W1.LagIndex_Timber : W2.LagPosition = W1.LagPosition : W2.LagType = W1.LagType : W2.Lag_SteelFy = W1.Lag_SteelFy : W2.Lag_SteelT = W1.Lag_SteelT
        W2.HasReinforcedSecondaryPile = W1.HasReinforcedSecondaryPile
        If W1.SecondaryPile Is Nothing Then W1.SecondaryPile = New ConcreteSection(0)
        ' The target always gets a new section, which the source then fills through Copy.
        W2.SecondaryPile = New ConcreteSection(0)
        W1.SecondaryPile.Copy(W2.SecondaryPile)
        W2.MyVinylSheet = W1.MyVinylSheet.Clone()

    End Sub

End Module
