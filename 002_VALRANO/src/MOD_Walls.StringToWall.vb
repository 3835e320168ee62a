' Parses one wall definition out of a saved project text, starting at character position nST. It
' fills the wall W, its placement record Wi and the per-stage active flags in ST, then returns the
' position just past the last field read so the caller can carry on with the next block. Fields
' are read strictly in stored order: each is taken up to the separator DIVS or a line break, and
' index2 is moved past it and its delimiter before the next read. The file version MyVer decides
' which fields are present; missing ones get fixed defaults or values derived from fields already
' read. Nested blocks such as slabs, sheet piles, beams, lagging settings and box sheet piles go
' to their own readers, which either return the new position or are handed index2 directly.
#Region "Imports"

Imports VALRANO.ModMain
Imports VALRANO.MOD_SheetPiles
Imports VALRANO.MOD_ConcreteSections
Imports VALRANO.MOD_SteelBeams
Imports VALRANO.DEEPEX

#End Region

Partial Module MOD_Walls

    ''' <summary>
    ''' W, Wi and the stage list are filled in place, while NoStages is only read, for old files.
    ''' Every read starts where the one before it stopped, so the reads must match the stored layout
    ''' field for field; moving or dropping one shifts every field after it.
    ''' </summary>
    Function StringToWall(ByRef e As String, ByVal nST As Integer, ByRef W As Wall, ByVal MyVer As Double, ByRef DIVS As String, ByRef NoStages As Integer, ByVal optionSetTags As Boolean, ByRef Wi As MOD_WallTemplate.WallInstance, ByRef ST As List(Of Stage), ByRef P3 As Project3D_Deep) As Integer
        Dim index, index2 As Integer
        Dim s As String
        ' n is reused in turn as the upper bound for the slabs, the user beams and the stage
        ' flags.
        Dim n As Integer
        Dim depth As Double

        ' index holds the last character position of e and is passed to every GetTextToChar call
        ' along with the start position.
        index = e.Length - 1

        ' index2 is the running read position; it starts at nST and only moves forward.
        index2 = nST
        W.Name = GetTextToChar(e, index2, index, vbCrLf, True)
        s = W.Name.ToString
        ' The name ends at a line break, so the step is its length plus 2 for the two characters
        ' of vbCrLf. A name "W1" starting at 100 moves index2 to 104.
        index2 = index2 + s.Length + 2

        ' Fields ending at DIVS advance by length plus 1, which assumes a one-character separator.
        ' Here the length is taken from the value turned back into text, so the stored text has to
        ' read back to the same characters to keep later fields aligned.
        Wi.X = GetTextToChar(e, index2, index, DIVS)
        s = Wi.X.ToString
        index2 = index2 + s.Length + 1

        Wi.Top = GetTextToChar(e, index2, index, DIVS)
        s = Wi.Top.ToString
        index2 = index2 + s.Length + 1

        W.Econc = GetTextToChar(e, index2, index, DIVS)
        s = W.Econc.ToString
        index2 = index2 + s.Length + 1

        W.Esteel = GetTextToChar(e, index2, index, DIVS)
        s = W.Esteel.ToString
        index2 = index2 + s.Length + 1

        W.Fc = GetTextToChar(e, index2, index, DIVS)
        s = W.Fc.ToString
        index2 = index2 + s.Length + 1

        W.FyRebar = GetTextToChar(e, index2, index, DIVS)
        s = W.FyRebar.ToString
        index2 = index2 + s.Length + 1

        W.FySteel = GetTextToChar(e, index2, index, DIVS)
        s = W.FySteel.ToString
        index2 = index2 + s.Length + 1

        Wi.ELpass = GetTextToChar(e, index2, index, DIVS)
        s = Wi.ELpass.ToString
        index2 = index2 + s.Length + 1

        Wi.Nd = GetTextToChar(e, index2, index, DIVS)
        s = Wi.Nd.ToString
        index2 = index2 + s.Length + 1

        Wi.L = GetTextToChar(e, index2, index, DIVS)
        s = Wi.L.ToString
        index2 = index2 + s.Length + 1

        W.Lb = GetTextToChar(e, index2, index, DIVS)
        s = W.Lb.ToString
        index2 = index2 + s.Length + 1

        W.S = GetTextToChar(e, index2, index, DIVS)
        s = W.S.ToString
        index2 = index2 + s.Length + 1

        W.Sact = GetTextToChar(e, index2, index, DIVS)
        s = W.Sact.ToString
        index2 = index2 + s.Length + 1

        W.Spass = GetTextToChar(e, index2, index, DIVS)
        s = W.Spass.ToString
        index2 = index2 + s.Length + 1

        ' From here on the raw text s is kept, so the advance matches exactly the characters
        ' consumed.
        s = GetTextToChar(e, index2, index, DIVS)
        Wi.UseElPass = s
        index2 = index2 + s.Length + 1

        s = GetTextToChar(e, index2, index, DIVS)
        W.WallType = s
        index2 = index2 + s.Length + 1

        ' W.W closes the first line of wall data, hence the vbCrLf delimiter and the step of 2.
        s = GetTextToChar(e, index2, index, vbCrLf)
        W.W = s
        index2 = index2 + s.Length + 2

        ' DFR and DFRP read on this line later also serve as the active-side defaults for older
        ' files.
        Wi.DFrictionType = GetTextToChar(e, index2, index, DIVS)
        s = Wi.DFrictionType.ToString
        index2 = index2 + s.Length + 1

        Wi.DFR = GetTextToChar(e, index2, index, DIVS)
        s = Wi.DFR.ToString
        index2 = index2 + s.Length + 1

        Wi.DFRP = GetTextToChar(e, index2, index, vbCrLf)
        s = Wi.DFRP.ToString
        index2 = index2 + s.Length + 2

        ' A field is read only when MyVer is at or past the version that added it. A file of
        ' version 3.5 skips Y and leaves Wi.Y as it was.
        If MyVer >= 4 Then
            Wi.Y = GetTextToChar(e, index2, index, vbCrLf)
            s = Wi.Y.ToString
            index2 = index2 + s.Length + 2
        End If

        If MyVer >= 6.11 Then
            s = GetTextToChar(e, index2, index, vbCrLf)
            W.UseReinforcement = s
            index2 = index2 + s.Length + 2
        End If

        ' Files up to 8.136 hold exactly one diaphragm slab. The arrays are cut to a single entry
        ' (upper bound 0), and that slab gets the whole wall length Wi.L as its section length.
        If MyVer <= 8.136 Then
            'changed sizes of diaphragm arrays: no longer only two stages - can be more
            'redifine diaphragm array to be the size of the # of stages
            ReDim Preserve W.Diaphragm(0)
            ReDim Preserve W.Lslabsection(0)
            W.Lslabsection(0) = Wi.L
            index2 = StringToSlab(e, index2, W.Diaphragm(0), DIVS, MyVer, P3.GeneralInfo)

            ' Between 6.14 and 8.136 the single slab is followed by one line of reinforcement
            ' data; older files do not set these fields here.
            If MyVer >= 6.14 Then
                s = GetTextToChar(e, index2, index, DIVS)
                W.Diaphragm(0).IsSpiral = s
                index2 = index2 + s.Length + 1
                s = GetTextToChar(e, index2, index, DIVS)
                W.Diaphragm(0).Rv.Name = s
                index2 = index2 + s.Length + 1
                s = GetTextToChar(e, index2, index, DIVS)
                W.Diaphragm(0).Rv.Ast = s
                index2 = index2 + s.Length + 1
                s = GetTextToChar(e, index2, index, DIVS)
                W.Diaphragm(0).Rv.D = s
                index2 = index2 + s.Length + 1
                s = GetTextToChar(e, index2, index, DIVS)
                W.Diaphragm(0).Sh = s
                index2 = index2 + s.Length + 1
                s = GetTextToChar(e, index2, index, vbCrLf)
                W.Diaphragm(0).Sv = s
                index2 = index2 + s.Length + 2
            End If

        Else
            'use multiple slabs for the diaphragm
            s = GetTextToChar(e, index2, index, DIVS)
            ' n is the upper bound of the slab arrays, not a count: n = 2 means three slabs
            ' indexed 0 to 2.
            n = s
            index2 = index2 + s.Length + 1
            s = GetTextToChar(e, index2, index, vbCrLf)
            W.UseMultipleSlabs = s
            index2 = index2 + s.Length + 2

            ' Both arrays get the same upper bound n, so Lslabsection(i) pairs with Diaphragm(i).
            ReDim Preserve W.Diaphragm(n)
            ReDim Preserve W.Lslabsection(n)

            For i = 0 To n

                ' Each slab record is its section length on its own line, then the slab block,
                ' then one line of reinforcement data.
                s = GetTextToChar(e, index2, index, vbCrLf)
                W.Lslabsection(i) = s
                index2 = index2 + s.Length + 2

                index2 = StringToSlab(e, index2, W.Diaphragm(i), DIVS, MyVer, P3.GeneralInfo)

                ' Circular sections get equal width and thickness, both set to the larger of the
                ' two: Tw = 24 and Bf = 18 both become 24.
                If W.Diaphragm(i).Type = ConcreteSectionType.Circular Then
                    W.Diaphragm(i).Bf = Math.Max(W.Diaphragm(i).Tw, W.Diaphragm(i).Bf)
                    W.Diaphragm(i).Tw = W.Diaphragm(i).Bf
                End If

                s = GetTextToChar(e, index2, index, DIVS)
                W.Diaphragm(i).IsSpiral = s
                index2 = index2 + s.Length + 1
                s = GetTextToChar(e, index2, index, DIVS)
                W.Diaphragm(i).Rv.Name = s
                index2 = index2 + s.Length + 1
                s = GetTextToChar(e, index2, index, DIVS)
                W.Diaphragm(i).Rv.Ast = s
                index2 = index2 + s.Length + 1
                s = GetTextToChar(e, index2, index, DIVS)
                W.Diaphragm(i).Rv.D = s
                index2 = index2 + s.Length + 1
                s = GetTextToChar(e, index2, index, DIVS)
                W.Diaphragm(i).Sh = s
                index2 = index2 + s.Length + 1
                s = GetTextToChar(e, index2, index, vbCrLf)
                W.Diaphragm(i).Sv = s
                index2 = index2 + s.Length + 2

            Next

        End If

        ' Sheet pile and steel beam blocks follow the diaphragm data in every version, and each
        ' reader returns the position after its block.
        index2 = StringToSheetPile(e, index2, W.Sheet, DIVS, MyVer)

        index2 = StringToSteelBeam(e, index2, W.Beam, DIVS, MyVer)

        W.Beam.DES = W.Beam.Section

        ' Files before 7.04 hold no user beams, so one default beam is built that spans from the
        ' wall top down to Top minus L. With Top = 0 and L = 30 it runs from 0 to -30.
        If MyVer < 7.04 Then

            ReDim W.UserBeams(0)

            W.UserBeams(0).E = 1
            W.UserBeams(0).ERC1 = 0
            W.UserBeams(0).ERC2 = 0
            W.UserBeams(0).I = 1
            W.UserBeams(0).Ztop = Wi.Top
            W.UserBeams(0).Zbot = Wi.Top - Wi.L

        Else

            ' Newer files store the upper bound of the user beam array on its own line, then one
            ' block per beam in index order. ReDim without Preserve drops any beams W held before.
            s = GetTextToChar(e, index2, index, vbCrLf)
            n = s
            index2 = index2 + s.Length + 2
            ReDim W.UserBeams(n)
            For i = 0 To n
                index2 = StringToUserBeam(e, index2, W.UserBeams(i), MyVer, DIVS)
            Next

        End If

        If MyVer >= 7.06 Then

            s = GetTextToChar(e, index2, index, DIVS)
            W.SP_ClaysIgnore = s
            index2 = index2 + s.Length + 1

            s = GetTextToChar(e, index2, index, vbCrLf)
            W.SP_ClaysM = s
            index2 = index2 + s.Length + 2

        Else

            W.SP_ClaysIgnore = False
            W.SP_ClaysM = 1.5

        End If

        ' depth is stored from 8.06 on. Older files derive it as L over Nd, rounded to three
        ' decimals: L = 30 and Nd = 7 give 4.286.
        If MyVer >= 8.06 Then
            s = GetTextToChar(e, index2, index, vbCrLf)
            depth = s
            index2 = index2 + s.Length + 2
        Else
            depth = Math.Round(Wi.L / Wi.Nd, 3)
        End If

        '##########################################################################################
        'Concrete and Steel Weights
        If MyVer <= 8.062 Then
            'defaults
            Select Case P3.GeneralInfo.UnitSystem
                ' Up to 8.062 the weights are not stored, so defaults follow the project's unit
                ' system; any other unit system leaves gConc and gSteel unchanged.
                Case eUNIT_SYSTEM.US
                    W.gConc = 0.15
                    W.gSteel = 0.49
                Case eUNIT_SYSTEM.SI
                    W.gConc = 25
                    W.gSteel = 76.9
            End Select
        Else
            s = GetTextToChar(e, index2, index, DIVS)
            W.gConc = s
            index2 = index2 + s.Length + 1
            s = GetTextToChar(e, index2, index, vbCrLf)
            W.gSteel = s
            index2 = index2 + s.Length + 2

        End If

        If MyVer < 8.065 Then
            Wi.adhesionPer = 66.0
        Else
            s = GetTextToChar(e, index2, index, vbCrLf)
            Wi.adhesionPer = s
            index2 = index2 + s.Length + 2
        End If

        'concrete cast in place properties
        If MyVer >= 8.07 Then
            ' From 8.07 the cast-in-place strength and the plain concrete switch share one line;
            ' older files get 10 and False.
            s = GetTextToChar(e, index2, index, DIVS)
            W.FcTP = s
            index2 = index2 + s.Length + 1
            s = GetTextToChar(e, index2, index, vbCrLf)
            W.UsePlainConcrete = s
            index2 = index2 + s.Length + 2
        Else
            W.FcTP = 10
            W.UsePlainConcrete = False
        End If

        'fill with concrete option
        If (MyVer >= 8.0743) Then
            s = GetTextToChar(e, index2, index, vbCrLf)
            W.FillWConcrete = s
            index2 = index2 + s.Length + 2
        Else
            W.FillWConcrete = False
        End If

        'pipes used option
        If (MyVer >= 8.0744) Then
            s = GetTextToChar(e, index2, index, DIVS)
            W.UsePipeThread = s
            index2 = index2 + s.Length + 1

            s = GetTextToChar(e, index2, index, vbCrLf)
            W.ThreadReduce = s
            index2 = index2 + s.Length + 2

        Else
            W.UsePipeThread = False
            W.ThreadReduce = 50

        End If

        'material indices
        If (MyVer >= 8.08) Then
            ' There is no else branch, so files before 8.08 leave the three material indices at
            ' whatever W already held.
            s = GetTextToChar(e, index2, index, DIVS)
            W.SteelMatIndex = s
            index2 = index2 + s.Length + 1
            s = GetTextToChar(e, index2, index, DIVS)
            W.ConcMatIndex = s
            index2 = index2 + s.Length + 1

            s = GetTextToChar(e, index2, index, vbCrLf)
            W.ConcSteelIndex = s
            index2 = index2 + s.Length + 2

        End If

        ' Four values on one line from 8.081; before that all four FIX_ flags default to True.
        If MyVer >= 8.081 Then
            s = GetTextToChar(e, index2, index, DIVS)
            Wi.FIX_ROT_bot = s
            index2 = index2 + s.Length + 1
            s = GetTextToChar(e, index2, index, DIVS)
            Wi.FIX_ROT_top = s
            index2 = index2 + s.Length + 1

            s = GetTextToChar(e, index2, index, DIVS)
            Wi.FIX_TR_bot = s
            index2 = index2 + s.Length + 1
            s = GetTextToChar(e, index2, index, vbCrLf)
            Wi.FIX_TR_top = s
            index2 = index2 + s.Length + 2
        Else
            Wi.FIX_ROT_bot = True
            Wi.FIX_ROT_top = True
            Wi.FIX_TR_bot = True
            Wi.FIX_TR_top = True
        End If

        'lagging
        If MyVer >= 8.1 Then
            ' Five lagging values share one line, the last closing it; older files set all five to
            ' 0.
            s = GetTextToChar(e, index2, index, DIVS)
            W.LagType = s
            index2 = index2 + s.Length + 1

            s = GetTextToChar(e, index2, index, DIVS)
            W.LagPosition = s
            index2 = index2 + s.Length + 1

            s = GetTextToChar(e, index2, index, DIVS)
            W.LagIndex_Conc = s
            index2 = index2 + s.Length + 1

            s = GetTextToChar(e, index2, index, DIVS)
            W.LagIndex_Timber = s
            index2 = index2 + s.Length + 1

            s = GetTextToChar(e, index2, index, vbCrLf)
            W.LagPositionUser = s
            index2 = index2 + s.Length + 2
        Else
            W.LagType = 0
            W.LagPosition = 0
            W.LagIndex_Conc = 0
            W.LagIndex_Timber = 0
            W.LagPositionUser = 0

        End If

        'effect size in i's +/-
        If MyVer >= 8.119 Then
            s = GetTextToChar(e, index2, index, vbCrLf)
            W.ConcreteEffectI = s
            index2 = index2 + s.Length + 2
        Else
            W.ConcreteEffectI = 25

        End If

        'Lx for subgrade
        If MyVer >= 8.128 Then
            s = GetTextToChar(e, index2, index, vbCrLf)
            W.LxUnbraced_Subgrade = s
            index2 = index2 + s.Length + 2
        Else
            W.LxUnbraced_Subgrade = 5

        End If

        'offset pile
        If MyVer >= 8.144 Then
            ' Pile offset group from 8.144, four values on one line. Older walls get no offset, no
            ' rigid behaviour and a zero stiffness factor.
            s = GetTextToChar(e, index2, index, DIVS)
            W.UsePileOffset = s
            index2 = index2 + s.Length + 1

            s = GetTextToChar(e, index2, index, DIVS)
            W.PileOffset = s
            index2 = index2 + s.Length + 1

            s = GetTextToChar(e, index2, index, DIVS)
            W.PileOffsetRigidBehavior = s
            index2 = index2 + s.Length + 1

            s = GetTextToChar(e, index2, index, vbCrLf)
            W.PileOffsetStiffnessFactor = s
            index2 = index2 + s.Length + 2
        Else
            W.UsePileOffset = False
            W.PileOffset = 0
            W.PileOffsetRigidBehavior = False
            W.PileOffsetStiffnessFactor = 0
        End If

        If MyVer >= 8.145 Then
            s = GetTextToChar(e, index2, index, vbCrLf)
            Wi.adhesionPerSu = s
            index2 = index2 + s.Length + 2
        Else
            Wi.adhesionPerSu = 0.0
        End If

        'cover
        If MyVer <= 8.146 Then
            W.UseCover = False
        Else
            s = GetTextToChar(e, index2, index, vbCrLf)
            W.UseCover = s
            index2 = index2 + s.Length + 2
        End If

        ' Up to 8.16 no per-stage flag is stored, so the base wall is set active in stages 0
        ' through NoStages. A negative NoStages sets only stage 0, which needs ST to hold at least
        ' one stage.
        If (MyVer <= 8.16) Then
            'stopped for now saving stage properties on stage
            'if there is more than one stage then assign the same thing to all of them
            If NoStages >= 0 Then
                For i = 0 To NoStages
                    ST(i).BaseWallIsActive = True
                Next
            Else
                ST(0).BaseWallIsActive = True
            End If
        Else
            ' Later files store an upper bound n and then one flag per line for stages 0 to n. ST
            ' must already hold at least n+1 stages, and a negative n reads nothing further.
            s = GetTextToChar(e, index2, index, vbCrLf)
            n = s
            index2 = index2 + s.Length + 2
            If n >= 0 Then
                For i = 0 To n
                    s = GetTextToChar(e, index2, index, vbCrLf)
                    ST(i).BaseWallIsActive = s
                    index2 = index2 + s.Length + 2
                Next
            Else
                'stringtostages checks the actual thing to see if no stages zero then does nothing
            End If
        End If

        'Use double channel
        If (MyVer >= 8.165) Then
            s = GetTextToChar(e, index2, index, DIVS)
            W.UseDoubleChannel = s
            index2 = index2 + s.Length + 1
            s = GetTextToChar(e, index2, index, vbCrLf)
            W.ChannelOffset = s
            index2 = index2 + s.Length + 2
        Else
            W.UseDoubleChannel = False
            W.ChannelOffset = 5.0
        End If

        'is slave
        If MyVer >= 8.183 Then
            ' GetTextToCharNew gets only the start position and no manual advance follows it, so
            ' the later reads rely on index2 having been moved past the field and its delimiter
            ' inside that call.
            Wi.IsSlave = GetTextToCharNew(e, index2, vbCrLf)
        Else
            Wi.IsSlave = False
        End If

        'translations to new code (no of double parameter reduced to inputa single parameter-determine here in string reading
        W.Swater = W.Sact

        'Define pipe is custom
        If MyVer <= 9.045 Then

            ' Up to 9.045 the wall type class index is derived from the wall fields read above, so
            ' this must come after them; custom pipe is off and pile type is 0.
            Dim WTC As New MOD_WallTypeClass.WallTypeClass
            W.WallTypeClassIndex = WTC.DetermineWallTypeClassInteger(W)
            W.PipeIsCustom = False
            W.PileType = 0

        Else
            W.WallTypeClassIndex = GetTextToCharNew(e, index2, DIVS)
            W.PipeIsCustom = GetTextToCharNew(e, index2, DIVS)
            W.PileType = GetTextToCharNew(e, index2, vbCrLf)
        End If

        'pipes under water
        If MyVer >= 9.047 Then
            ' From 9.047 Swater is stored and replaces the copy of Sact made above; older files
            ' keep Swater equal to Sact.
            W.Swater = GetTextToCharNew(e, index2, vbCrLf)
        Else
            'defined when Sact was defined before
        End If

        'Pipe Concrete Cap
        If MyVer >= 9.057 Then
            W.PipesIncludeConcreteCap = GetTextToCharNew(e, index2, vbCrLf)
        Else
            W.PipesIncludeConcreteCap = False
        End If

        'CombinedSheet CloseSeperate

        If MyVer >= 10.004 Then
            ' From 10.004 a second sheet pile block and its extra data follow; older files reuse
            ' the main sheet pile for the combined one.
            index2 = StringToSheetPile(e, index2, W.CombinedSheet, DIVS, MyVer)
            CombinedSheetPileAdditionalData_FromString(e, W.CombinedSheetData, MyVer, DIVS, index2)
        Else
            W.CombinedSheet = W.Sheet
        End If

        ' Tolerance limits are read for every version, with MyVer and the project's general info
        ' passed along with the running position.
        StringToToleranceLimits(e, Wi.CIRC_TOL, DIVS, MyVer, index2, P3.GeneralInfo)

        'load class if exists
        If MyVer >= 10.1 Then
            ' An existing Lag_Settings object is filled in place and one is created only when
            ' missing; files before 10.1 always get a new default object.
            If W.Lag_Settings Is Nothing Then
                W.Lag_Settings = New MOD_Lagging.LaggingAnalysisSettings
            End If
            W.Lag_Settings.FromString(e, DIVS, index2, MyVer)
        Else
            W.Lag_Settings = New MOD_Lagging.LaggingAnalysisSettings
        End If

        If MyVer >= 11.007 Then

            W.Secant_EmptyPile_Different = GetTextToCharNew(e, index2, DIVS)
            W.Secant_EmptyPile_Size = GetTextToCharNew(e, index2, vbCrLf)

        Else
            W.Secant_EmptyPile_Different = False
            ' Older files have one pile size, so the empty pile size falls back to the wall's W
            ' value.
            W.Secant_EmptyPile_Size = W.W
        End If

        'reinforced material index for plain concrete piles (index 0)
        If MyVer >= 11.07 Then
            W.UnreinforcedConcMatIndex = GetTextToCharNew(e, index2, vbCrLf)
        Else
            W.UnreinforcedConcMatIndex = -1
        End If

        'empty pile optional quantity
        If MyVer >= 12.04 Then

            W.Secant_MultipleEmptyPiles = GetTextToCharNew(e, index2, DIVS)
            W.Secant_NemptyPiles = GetTextToCharNew(e, index2, vbCrLf)

        Else
            W.Secant_MultipleEmptyPiles = False
            W.Secant_NemptyPiles = 1
        End If

        'delta reduction for active side
        If MyVer >= 12.06 Then

            Wi.OptUseDifferentActiveDelta = GetTextToCharNew(e, index2, DIVS)
            Wi.DFR_A = GetTextToCharNew(e, index2, DIVS)
            Wi.DFR_AP = GetTextToCharNew(e, index2, vbCrLf)

        Else
            Wi.OptUseDifferentActiveDelta = False
            ' Before 12.06 the active side reuses DFR and DFRP read near the top of the block.
            Wi.DFR_A = Wi.DFR
            Wi.DFR_AP = Wi.DFRP
        End If

        'cut wall face
        W.CutWallFace = False
        ' CutWallFace, TimberMatIndex and ID are set to defaults first and overwritten only when
        ' the version holds them.
        If MyVer >= 12.3 Then
            W.CutWallFace = GetTextToCharNew(e, index2, vbCrLf)
        End If

        'material index for cisp's
        If MyVer >= 12.58 Then
            W.Lag_SteelFy = GetTextToCharNew(e, index2, DIVS)
            W.Lag_SteelT = GetTextToCharNew(e, index2, vbCrLf)
        Else
            W.Lag_SteelFy = W.FySteel
            W.Lag_SteelT = 1
        End If

        ' A new BoxSheetPile always replaces any existing one and is filled only from 12.73; older
        ' files keep the fresh object.
        W.MyBoxSheet = New BoxSheetPile
        If MyVer >= 12.73 Then
            W.MyBoxSheet.FromString(e, DIVS, index2, MyVer)
        End If

        W.TimberMatIndex = 0
        If MyVer >= 12.74 Then
            W.TimberMatIndex = GetTextToCharNew(e, index2, vbCrLf)
        End If

        'wall RW

        W.ID = -1
        If MyVer >= 12.88 Then
            W.ID = GetTextToCharNew(e, index2, vbCrLf)
        End If

        ' From 17.01 a flag line is followed by a full slab block for the secondary pile; older
        ' files leave SecondaryPile untouched.
        If MyVer >= 17.01 Then
            W.HasReinforcedSecondaryPile = GetTextToCharNew(e, index2, vbCrLf)
            index2 = StringToSlab(e, index2, W.SecondaryPile, DIVS, MyVer, P3.GeneralInfo)
        End If

        If MyVer >= 17.02 Then
            Wi.BaseDeltaPercent = GetTextToCharNew(e, index2, vbCrLf)
        Else
            Wi.BaseDeltaPercent = 66
        End If

        If MyVer >= 17.09 Then
            Wi.WallIsInclined = GetTextToCharNew(e, index2, DIVS)
            Wi.BetaWall = GetTextToCharNew(e, index2, vbCrLf)
        Else
            Wi.WallIsInclined = False
            Wi.BetaWall = 0
        End If
        ' Tag starts as a single space. Older files take the project's next section tag only when
        ' optionSetTags is True, otherwise the space stays.
        W.Tag = " "
        If MyVer >= 17.16 Then
            W.Tag = GetTextToCharNew(e, index2, vbCrLf)
        Else
            If optionSetTags Then
                'unless the optionSetTags is false: this is very later recontinued to be set in ReadRoots after
                'the template is defines
                W.Tag = P3.SetNextWallSectionTag()
            End If
        End If

        ' The GFRP flag and material index share one line after 20.03; the position past it is
        ' what the function returns.
        If MyVer <= 20.03 Then
            W.UseGFRP = False
            W.GFRPmatIndex = 0
        Else
            W.UseGFRP = GetTextToCharNew(e, index2, DIVS)
            W.GFRPmatIndex = GetTextToCharNew(e, index2, vbCrLf)
        End If

        'finished 22
        Return index2

    End Function

End Module
