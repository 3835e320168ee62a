' Reads one wall record from the text buffer e, starting at character position nST, and returns
' the position just past the record. A cursor n walks the text. Fields within a line are split by
' DIVS and each line ends with CR LF. After a GetTextToChar read the cursor moves by the token
' length plus 1 for the separator or 2 for CR LF. GetTextToCharNew and the section helpers move
' the cursor themselves. Fields were added over file versions, so each block is gated on MyVer:
' older files skip the read and take a default. Reading blocks out of this order would shift every
' later field. Instance data goes into Wi, section data into a local Wall, and per-stage flags
' into the shared stage list ST.
Option Explicit On
Imports System.Math
Imports VALRANO.ModMain

Partial Module MOD_Walls

    Public Function StringToWallInstance(ByRef e As String, ByVal nST As Integer, ByVal MyVer As Double, ByRef DIVS As String, ByVal optionSetTags As Boolean, ByRef Wi As MOD_WallTemplate.WallInstance, ByRef ST As List(Of MOD_StageClass.Stage), ByRef MyI As MODprojectInfo.ProjectInformation, ByRef P3 As MOD_3D_Project.Project3D_Deep) As Integer
        Dim Mw As New Wall
        Dim ln As Integer
        Dim s1 As String
        Dim n As Integer
        Dim i As Integer
        Dim j As Integer
        Dim ST0 As MOD_StageClass.Stage
        '*******************************************************
        ln = e.Length - 1
        n = nST
        ' The name fills the whole first line, so the cursor skips its length plus the two CR LF
        ' characters.
        Wi.Name = GetTextToChar(e, n, ln, vbCrLf, True)
        s1 = Wi.Name.ToString
        n = n + s1.Length + 2
        ' No cursor update follows these calls, so GetTextToCharNew must advance n past the token
        ' and its separator; the next read relies on that.
        Wi.X = GetTextToCharNew(e, n, DIVS)
        Wi.Top = GetTextToCharNew(e, n, DIVS)
        Mw.Econc = GetTextToCharNew(e, n, DIVS)
        Mw.Esteel = GetTextToCharNew(e, n, DIVS)
        ' From here the cursor moves by the length of the stored value turned back into text, plus
        ' 1 for the DIVS separator. For example, a token "30" moves n by 3.
        Mw.Fc = GetTextToChar(e, n, ln, DIVS, True)
        s1 = Mw.Fc.ToString
        n = n + s1.Length + 1
        Mw.FyRebar = GetTextToChar(e, n, ln, DIVS, True)
        s1 = Mw.FyRebar.ToString
        n = n + s1.Length + 1
        Mw.FySteel = GetTextToChar(e, n, ln, DIVS, True)
        s1 = Mw.FySteel.ToString
        n = n + s1.Length + 1
        Wi.ELpass = GetTextToChar(e, n, ln, DIVS, True)
        s1 = Wi.ELpass.ToString
        n = n + s1.Length + 1
        Wi.Nd = GetTextToChar(e, n, ln, DIVS, True)
        s1 = Wi.Nd.ToString
        n = n + s1.Length + 1
        Wi.L = GetTextToChar(e, n, ln, DIVS, True)
        s1 = Wi.L.ToString
        n = n + s1.Length + 1
        Mw.Lb = GetTextToChar(e, n, ln, DIVS, True)
        s1 = Mw.Lb.ToString
        n = n + s1.Length + 1
        Mw.S = GetTextToChar(e, n, ln, DIVS, True)
        s1 = Mw.S.ToString
        n = n + s1.Length + 1
        Mw.Sact = GetTextToChar(e, n, ln, DIVS, True)
        s1 = Mw.Sact.ToString
        n = n + s1.Length + 1
        Mw.Spass = GetTextToChar(e, n, ln, DIVS, True)
        s1 = Mw.Spass.ToString
        n = n + s1.Length + 1
        s1 = GetTextToChar(e, n, ln, DIVS, True)
        Wi.UseElPass = s1
        n = n + s1.Length + 1
        s1 = GetTextToChar(e, n, ln, DIVS, True)
        Mw.WallType = s1
        n = n + s1.Length + 1
        ' W is the last field of its line, so the step is 2 for CR LF rather than 1.
        s1 = GetTextToChar(e, n, ln, vbCrLf, True)
        Mw.W = s1
        n = n + s1.Length + 2
        Wi.DFrictionType = GetTextToChar(e, n, ln, DIVS, True)
        s1 = Wi.DFrictionType.ToString
        n = n + s1.Length + 1
        Wi.DFR = GetTextToChar(e, n, ln, DIVS, True)
        s1 = Wi.DFR.ToString
        n = n + s1.Length + 1
        Wi.DFRP = GetTextToChar(e, n, ln, vbCrLf, True)
        s1 = Wi.DFRP.ToString
        n = n + s1.Length + 2
        ' Y is present only from version 4; earlier files go straight to the next block.
        If MyVer >= 4 Then
            Wi.Y = GetTextToChar(e, n, ln, vbCrLf, True)
            s1 = Wi.Y.ToString
            n = n + s1.Length + 2
        End If
        If MyVer >= 6.11 Then
            s1 = GetTextToChar(e, n, ln, vbCrLf, True)
            Mw.UseReinforcement = s1
            n = n + s1.Length + 2
        End If

        ' Files up to 8.136 hold a single diaphragm. Its section length is the whole wall length
        ' L, and its reinforcement fields follow only from 6.14.
        If MyVer <= 8.136 Then
            ReDim Preserve Mw.Diaphragm(0)
            ReDim Preserve Mw.Lslabsection(0)
            Mw.Lslabsection(0) = Wi.L
            ' StringToSlab returns the position after the slab data, which becomes the new cursor.
            n = StringToSlab(e, n, Mw.Diaphragm(0), DIVS, MyVer, P3.GeneralInfo)
            If MyVer >= 6.14 Then
                s1 = GetTextToChar(e, n, ln, DIVS, True)
                Mw.Diaphragm(0).IsSpiral = s1
                n = n + s1.Length + 1
                s1 = GetTextToChar(e, n, ln, DIVS, True)
                Mw.Diaphragm(0).Rv.Name = s1
                n = n + s1.Length + 1
                s1 = GetTextToChar(e, n, ln, DIVS, True)
                Mw.Diaphragm(0).Rv.Ast = s1
                n = n + s1.Length + 1
                s1 = GetTextToChar(e, n, ln, DIVS, True)
                Mw.Diaphragm(0).Rv.D = s1
                n = n + s1.Length + 1
                s1 = GetTextToChar(e, n, ln, DIVS, True)
                Mw.Diaphragm(0).Sh = s1
                n = n + s1.Length + 1
                s1 = GetTextToChar(e, n, ln, vbCrLf, True)
                Mw.Diaphragm(0).Sv = s1
                n = n + s1.Length + 2
            End If
        Else
            ' Newer files start with the highest diaphragm index, not the count, then the
            ' multiple-slab flag. For example, 2 gives three diaphragms, indices 0 to 2. The
            ' string-to-number conversion happens on assignment.
            s1 = GetTextToChar(e, n, ln, DIVS, True)
            i = s1
            n = n + s1.Length + 1
            s1 = GetTextToChar(e, n, ln, vbCrLf, True)
            Mw.UseMultipleSlabs = s1
            n = n + s1.Length + 2
            ReDim Preserve Mw.Diaphragm(i)
            ReDim Preserve Mw.Lslabsection(i)
            ' Each diaphragm occupies its own section-length line, then its slab data, then one
            ' line of reinforcement fields.
            For j = 0 To i
                s1 = GetTextToChar(e, n, ln, vbCrLf, True)
                Mw.Lslabsection(j) = s1
                n = n + s1.Length + 2
                n = StringToSlab(e, n, Mw.Diaphragm(j), DIVS, MyVer, P3.GeneralInfo)
                ' For slab type 0, Bf and Tw are both set to the larger of the two. For example,
                ' Tw = 0.6 and Bf = 0.4 leave both at 0.6.
                If Mw.Diaphragm(j).Type = 0 Then
                    Mw.Diaphragm(j).Bf = Max(Mw.Diaphragm(j).Tw, Mw.Diaphragm(j).Bf)
                    Mw.Diaphragm(j).Tw = Mw.Diaphragm(j).Bf
                End If
                s1 = GetTextToChar(e, n, ln, DIVS, True)
                Mw.Diaphragm(j).IsSpiral = s1
                n = n + s1.Length + 1
                s1 = GetTextToChar(e, n, ln, DIVS, True)
                Mw.Diaphragm(j).Rv.Name = s1
                n = n + s1.Length + 1
                s1 = GetTextToChar(e, n, ln, DIVS, True)
                Mw.Diaphragm(j).Rv.Ast = s1
                n = n + s1.Length + 1
                s1 = GetTextToChar(e, n, ln, DIVS, True)
                Mw.Diaphragm(j).Rv.D = s1
                n = n + s1.Length + 1
                s1 = GetTextToChar(e, n, ln, DIVS, True)
                Mw.Diaphragm(j).Sh = s1
                n = n + s1.Length + 1
                s1 = GetTextToChar(e, n, ln, vbCrLf, True)
                Mw.Diaphragm(j).Sv = s1
                n = n + s1.Length + 2
            Next
        End If

        ' Sheet-pile and steel-beam data are read for every version, each helper returning the
        ' cursor past its block.
        n = StringToSheetPile(e, n, Mw.Sheet, DIVS, MyVer)
        n = StringToSteelBeam(e, n, Mw.Beam, DIVS, MyVer)
        Mw.Beam.DES = Mw.Beam.Section
        ' Before 7.04 there is no user-beam list, so one default beam is built with E = 1 and I =
        ' 1, spanning the wall height. For example, Top = 0 and L = 10 give Ztop = 0 and Zbot =
        ' -10.
        If MyVer < 7.04 Then
            ReDim Mw.UserBeams(0)
            Mw.UserBeams(0).E = 1
            Mw.UserBeams(0).ERC1 = 0
            Mw.UserBeams(0).ERC2 = 0
            Mw.UserBeams(0).I = 1
            Mw.UserBeams(0).Ztop = Wi.Top
            Mw.UserBeams(0).Zbot = Wi.Top - Wi.L
        Else
            'StringUserBeams
            s1 = GetTextToChar(e, n, ln, vbCrLf, True)
            ' As with the diaphragms, the number is the highest index, so 0 means one user beam.
            i = s1
            n = n + s1.Length + 2
            ReDim Mw.UserBeams(i)
            For j = 0 To i
                n = StringToUserBeam(e, n, Mw.UserBeams(j), MyVer, DIVS)
            Next
        End If
        If MyVer >= 7.06 Then
            s1 = GetTextToChar(e, n, ln, DIVS, True)
            Mw.SP_ClaysIgnore = s1
            n = n + s1.Length + 1
            s1 = GetTextToChar(e, n, ln, vbCrLf, True)
            Mw.SP_ClaysM = s1
            n = n + s1.Length + 2
        Else
            Mw.SP_ClaysIgnore = False
            Mw.SP_ClaysM = 1.5
        End If

        ' From 8.06 the spacing is read from the file, which also moves the cursor past its line.
        If MyVer >= 8.06 Then
            s1 = GetTextToChar(e, n, ln, vbCrLf, True)
            Dim pileSpacing As Double = s1
            n = n + s1.Length + 2
        Else
            ' Older files derive the spacing as L / Nd rounded to three decimals. For example, L =
            ' 10 and Nd = 3 give 3.333.
            Dim pileSpacing As Double = Math.Round(Wi.L / Wi.Nd, 3)
        End If

        ' Up to 8.062 the unit weights depend on the project's unit system. Systems 1 and 2 get
        ' fixed values; any other value leaves gConc and gSteel unchanged.
        If MyVer <= 8.062 Then
            Select Case P3.GeneralInfo.UnitSystem
                Case 1
                    Mw.gConc = 0.15 't/3=gamma
                    Mw.gSteel = 0.49 't/3
                Case 2
                    Mw.gConc = 25 'kN/3
                    Mw.gSteel = 76.9 'kN/3
            End Select
        Else
            s1 = GetTextToChar(e, n, ln, DIVS, True)
            Mw.gConc = s1
            n = n + s1.Length + 1
            s1 = GetTextToChar(e, n, ln, vbCrLf, True)
            Mw.gSteel = s1
            n = n + s1.Length + 2
        End If

        If MyVer < 8.065 Then
            ' Files before 8.065 take an adhesion percentage of 66.
            Wi.adhesionPer = 66
        Else
            s1 = GetTextToChar(e, n, ln, vbCrLf, True)
            Wi.adhesionPer = s1
            n = n + s1.Length + 2
        End If

        If MyVer >= 8.07 Then
            s1 = GetTextToChar(e, n, ln, DIVS, True)
            Mw.FcTP = s1
            n = n + s1.Length + 1
            s1 = GetTextToChar(e, n, ln, vbCrLf, True)
            Mw.UsePlainConcrete = s1
            n = n + s1.Length + 2
        Else
            Mw.FcTP = 10
            Mw.UsePlainConcrete = False
        End If

        If MyVer >= 8.0743 Then
            s1 = GetTextToChar(e, n, ln, vbCrLf, True)
            Mw.FillWConcrete = s1
            n = n + s1.Length + 2
        Else
            Mw.FillWConcrete = False
        End If

        If MyVer >= 8.0744 Then
            s1 = GetTextToChar(e, n, ln, DIVS, True)
            Mw.UsePipeThread = s1
            n = n + s1.Length + 1
            s1 = GetTextToChar(e, n, ln, vbCrLf, True)
            Mw.ThreadReduce = s1
            n = n + s1.Length + 2
        Else
            Mw.UsePipeThread = False
            Mw.ThreadReduce = 50
        End If

        If MyVer >= 8.08 Then
            s1 = GetTextToChar(e, n, ln, DIVS, True)
            Mw.SteelMatIndex = s1
            n = n + s1.Length + 1
            s1 = GetTextToChar(e, n, ln, DIVS, True)
            Mw.ConcMatIndex = s1
            n = n + s1.Length + 1
            s1 = GetTextToChar(e, n, ln, vbCrLf, True)
            Mw.ConcSteelIndex = s1
            n = n + s1.Length + 2
        End If

        ' Four fixity flags are stored on one line, rotation then translation, bottom before top.
        ' Older files get all four True.
        If MyVer >= 8.081 Then
            s1 = GetTextToChar(e, n, ln, DIVS, True)
            Wi.FIX_ROT_bot = s1
            n = n + s1.Length + 1
            s1 = GetTextToChar(e, n, ln, DIVS, True)
            Wi.FIX_ROT_top = s1
            n = n + s1.Length + 1
            s1 = GetTextToChar(e, n, ln, DIVS, True)
            Wi.FIX_TR_bot = s1
            n = n + s1.Length + 1
            s1 = GetTextToChar(e, n, ln, vbCrLf, True)
            Wi.FIX_TR_top = s1
            n = n + s1.Length + 2
        Else
            Wi.FIX_ROT_bot = True
            Wi.FIX_ROT_top = True
            Wi.FIX_TR_bot = True
            Wi.FIX_TR_top = True
        End If

        If MyVer >= 8.1 Then
            s1 = GetTextToChar(e, n, ln, DIVS, True)
            Mw.LagType = s1
            n = n + s1.Length + 1
            s1 = GetTextToChar(e, n, ln, DIVS, True)
            Mw.LagPosition = s1
            n = n + s1.Length + 1
            s1 = GetTextToChar(e, n, ln, DIVS, True)
            Mw.LagIndex_Conc = s1
            n = n + s1.Length + 1
            s1 = GetTextToChar(e, n, ln, DIVS, True)
            Mw.LagIndex_Timber = s1
            n = n + s1.Length + 1
            s1 = GetTextToChar(e, n, ln, vbCrLf, True)
            Mw.LagPositionUser = s1
            n = n + s1.Length + 2
        Else
            Mw.LagType = 0
            Mw.LagPosition = 0
            Mw.LagIndex_Conc = 0
            Mw.LagIndex_Timber = 0
            Mw.LagPositionUser = 0
        End If

        ' The value is still read so the cursor stays aligned with later fields.
        If MyVer >= 8.119 Then 'DISABLED NOT USED
            s1 = GetTextToChar(e, n, ln, vbCrLf, True)
            Mw.ConcreteEffectI = s1
            n = n + s1.Length + 2
        Else
            Mw.ConcreteEffectI = 25
        End If

        If MyVer >= 8.128 Then 'DISABLED NOT USED
            s1 = GetTextToChar(e, n, ln, vbCrLf, True)
            Mw.LxUnbraced_Subgrade = s1
            n = n + s1.Length + 2
        Else
            Mw.LxUnbraced_Subgrade = 5
        End If

        If MyVer >= 8.144 Then 'DISABLED NOT USED
            s1 = GetTextToChar(e, n, ln, DIVS, True)
            Mw.UsePileOffset = s1
            n = n + s1.Length + 1
            s1 = GetTextToChar(e, n, ln, DIVS, True)
            Mw.PileOffset = s1
            n = n + s1.Length + 1
            s1 = GetTextToChar(e, n, ln, DIVS, True)
            Mw.PileOffsetRigidBehavior = s1
            n = n + s1.Length + 1
            s1 = GetTextToChar(e, n, ln, vbCrLf, True)
            Mw.PileOffsetStiffnessFactor = s1
            n = n + s1.Length + 2
        Else
            Mw.UsePileOffset = False
            Mw.PileOffset = 0
            Mw.PileOffsetRigidBehavior = False
            Mw.PileOffsetStiffnessFactor = 0
        End If

        If MyVer >= 8.145 Then 'DISABLED NOT USED
            s1 = GetTextToChar(e, n, ln, vbCrLf, True)
            Wi.adhesionPerSu = s1
            n = n + s1.Length + 2
        Else
            Wi.adhesionPerSu = 0
        End If

        If MyVer <= 8.146 Then
            Mw.UseCover = False
        Else
            s1 = GetTextToChar(e, n, ln, vbCrLf, True)
            Mw.UseCover = s1
            n = n + s1.Length + 2
        End If


        ' Up to 8.16 there is no stage data. Newer files give the highest stage index, then one
        ' active flag per line.
        If MyVer <= 8.16 Then
        Else
            s1 = GetTextToChar(e, n, ln, vbCrLf, True)
            Dim StageCOunt1 As Integer
            StageCOunt1 = s1
            n = n + s1.Length + 2
            ' A negative index reads no flags and leaves ST untouched.
            If StageCOunt1 >= 0 Then
                For i = 0 To StageCOunt1
                    s1 = GetTextToChar(e, n, ln, vbCrLf, True)
                    ' Missing stages are appended as the loop runs. The list grows by one each
                    ' time i passes its end, so each new stage lands at index i and is named after
                    ' it.
                    If i > ST.Count - 1 Then
                        ST0 = New MOD_StageClass.Stage
                        ST0.Name = "Stage " & i
                        ST.Add(ST0)
                    End If
                    ST(i).BaseWallIsActive = s1
                    n = n + s1.Length + 2
                Next
                ' Extra stages beyond the file's index are removed. For example, five stages and
                ' an index of 2 give RemoveRange(3, 2), leaving three.
                If ST.Count - 1 > StageCOunt1 Then ST.RemoveRange(StageCOunt1 + 1, ST.Count - 1 - StageCOunt1)
            End If
        End If

        If MyVer >= 8.165 Then
            s1 = GetTextToChar(e, n, ln, DIVS, True)
            Mw.UseDoubleChannel = s1
            n = n + s1.Length + 1
            s1 = GetTextToChar(e, n, ln, vbCrLf, True)
            Mw.ChannelOffset = s1
            n = n + s1.Length + 2
        Else
            Mw.UseDoubleChannel = False
            Mw.ChannelOffset = 5
        End If

        If MyVer >= 8.183 Then
            ' Only this read follows the GetTextToCharNew pattern before 9.045, so it moves the
            ' cursor itself.
            Wi.IsSlave = GetTextToCharNew(e, n, vbCrLf)
        Else
            Wi.IsSlave = False
        End If

        ' Swater starts as a copy of Sact and is replaced only when a 9.047+ file stores its own
        ' value.
        Mw.Swater = Mw.Sact
        ' Older files carry no wall-type class index, so it is derived from the parsed Wall. This
        ' needs every section field above to be filled first.
        If MyVer <= 9.045 Then
            Dim MYWTClass As New MOD_WallTypeClass.WallTypeClass
            Mw.WallTypeClassIndex = MYWTClass.DetermineWallTypeClassInteger(Mw)
            Mw.PipeIsCustom = False
            Mw.PileType = 0
        Else
            Mw.WallTypeClassIndex = GetTextToCharNew(e, n, DIVS)
            Mw.PipeIsCustom = GetTextToCharNew(e, n, DIVS)
            Mw.PileType = GetTextToCharNew(e, n, vbCrLf)
        End If
        If MyVer >= 9.047 Then Mw.Swater = GetTextToCharNew(e, n, vbCrLf)
        If MyVer >= 9.057 Then
            Mw.PipesIncludeConcreteCap = GetTextToCharNew(e, n, vbCrLf)
        Else
            Mw.PipesIncludeConcreteCap = False
        End If

        If MyVer >= 10.004 Then
            ' From 10.004 a second sheet-pile section and its extra data follow. The extra-data
            ' reader takes n and continues from it.
            n = StringToSheetPile(e, n, Mw.CombinedSheet, DIVS, MyVer)
            CombinedSheetPileAdditionalData_FromString(e, Mw.CombinedSheetData, MyVer, DIVS, n)
        Else
            Mw.CombinedSheet = Mw.Sheet 'do the full copy in Project.Completed
        End If

        ' The tolerance limits are read for every version. The version and project information are
        ' passed so the reader can decide what is present.
        StringToToleranceLimits(e, Wi.CIRC_TOL, DIVS, MyVer, n, MyI)

        If MyVer >= 10.1 Then
            ' An existing settings object is reused and filled from the text. Older files always
            ' get a new default one.
            If Mw.Lag_Settings Is Nothing Then Mw.Lag_Settings = New MOD_Lagging.LaggingAnalysisSettings()
            Mw.Lag_Settings.FromString(e, DIVS, n, MyVer)
        Else
            Mw.Lag_Settings = New MOD_Lagging.LaggingAnalysisSettings()
        End If

        If MyVer >= 11.007 Then
            Mw.Secant_EmptyPile_Different = GetTextToCharNew(e, n, DIVS)
            Mw.Secant_EmptyPile_Size = GetTextToCharNew(e, n, vbCrLf)
        Else
            Mw.Secant_EmptyPile_Different = False
            ' Older files take the empty-pile size from the wall's W value.
            Mw.Secant_EmptyPile_Size = Mw.W
        End If

        If MyVer >= 11.07 Then
            Mw.UnreinforcedConcMatIndex = GetTextToCharNew(e, n, vbCrLf)
        Else
            ' Older files take -1 for this index.
            Mw.UnreinforcedConcMatIndex = -1
        End If

        If MyVer >= 12.04 Then
            Mw.Secant_MultipleEmptyPiles = GetTextToCharNew(e, n, DIVS)
            Mw.Secant_NemptyPiles = GetTextToCharNew(e, n, vbCrLf)
        Else
            Mw.Secant_MultipleEmptyPiles = False
            Mw.Secant_NemptyPiles = 1
        End If

        If MyVer >= 12.06 Then
            Wi.OptUseDifferentActiveDelta = GetTextToCharNew(e, n, DIVS)
            Wi.DFR_A = GetTextToCharNew(e, n, DIVS)
            Wi.DFR_AP = GetTextToCharNew(e, n, vbCrLf)
        Else
            Wi.OptUseDifferentActiveDelta = False
            ' Older files reuse the base friction values, so the active and passive deltas match
            ' DFR and DFRP.
            Wi.DFR_A = Wi.DFR
            Wi.DFR_AP = Wi.DFRP
        End If

        Mw.CutWallFace = False 'Field added on 12.30
        If MyVer >= 12.3 Then
            Mw.CutWallFace = GetTextToCharNew(e, n, vbCrLf)
        End If

        If MyVer >= 12.58 Then
            Mw.Lag_SteelFy = GetTextToCharNew(e, n, DIVS)
            Mw.Lag_SteelT = GetTextToCharNew(e, n, vbCrLf)
        Else
            ' Older files take the lagging steel strength from FySteel and a thickness of 1.
            Mw.Lag_SteelFy = Mw.FySteel
            Mw.Lag_SteelT = 1
        End If
        ' A fresh box-sheet object is created for every version, so older files get its defaults
        ' and newer ones fill it from the text.
        Mw.MyBoxSheet = New MOD_BoxSheetPiles.BoxSheetPile()
        If MyVer >= 12.73 Then
            Mw.MyBoxSheet.FromString(e, DIVS, n, MyVer)
        End If

        Mw.TimberMatIndex = 0
        If MyVer >= 12.74 Then
            Mw.TimberMatIndex = GetTextToCharNew(e, n, vbCrLf)
        End If

        ' Files before 12.88 leave the ID at -1.
        Mw.ID = -1

        If MyVer >= 12.88 Then
            Mw.ID = GetTextToCharNew(e, n, vbCrLf)
        End If
        ' Files before 17.01 leave the secondary-pile flag and slab as they are on the new Wall.
        If MyVer >= 17.01 Then
            Mw.HasReinforcedSecondaryPile = GetTextToCharNew(e, n, vbCrLf)
            n = StringToSlab(e, n, Mw.SecondaryPile, DIVS, MyVer, P3.GeneralInfo)
        End If
        If MyVer >= 17.02 Then
            Wi.BaseDeltaPercent = GetTextToCharNew(e, n, vbCrLf)
        Else
            Wi.BaseDeltaPercent = 66
        End If
        If MyVer >= 17.09 Then
            Wi.WallIsInclined = GetTextToCharNew(e, n, DIVS)
            Wi.BetaWall = GetTextToCharNew(e, n, vbCrLf)
        Else
            Wi.WallIsInclined = False
            Wi.BetaWall = 0
        End If

        ' Tags are stored from 17.16. Before that the tag stays a single space unless
        ' optionSetTags asks P3 for the next wall-section tag.
        Mw.Tag = " "
        If MyVer >= 17.16 Then
            Mw.Tag = GetTextToCharNew(e, n, vbCrLf)
        Else
            If optionSetTags Then
                Mw.Tag = P3.SetNextWallSectionTag
            End If
        End If

        ' Files up to 20.03 have no GFRP fields, so GFRP is switched off with material index 0.
        If MyVer <= 20.03 Then 'UPDATED GF
            Mw.UseGFRP = False
            Mw.GFRPmatIndex = 0
        Else
            Mw.UseGFRP = GetTextToCharNew(e, n, DIVS)
            Mw.GFRPmatIndex = GetTextToCharNew(e, n, vbCrLf)
        End If
        ' The returned position lets the caller continue parsing whatever follows this wall
        ' record.
        Return n
    End Function

End Module
