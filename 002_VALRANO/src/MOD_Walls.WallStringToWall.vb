' Reads one wall section from a version-tagged text record into a Wall, starting at a given
' character position and returning the position just after the record. Fields on a line are
' separated by DIVS, and each line ends with vbCrLf. The cursor nS moves forward by each field's
' length plus the separator's length after every read. MyVer decides which field groups are
' present, and older records get default values in their place. Slabs, sheet piles, steel beams
' and user beams are handed to their own parsers, which take the current position and return or
' move it.
Imports VALRANO.MOD_ConcreteSections
Imports VALRANO.MOD_WallTemplate
Imports VALRANO.MOD_WallTypeClass
Imports VALRANO.MOD_3D_Project
Imports VALRANO.MODprojectInfo

Partial Module MOD_Walls
    Partial Public Class Wall
    ''' <summary>
    ''' Parses the record and returns the index just past its last field. Callers chain calls by
    ''' feeding this result back in as nSt. DIVS must be one character, because every DIVS-ended
    ''' field advances the cursor by exactly one.
    ''' </summary>
    Public Function StringToWall(ByRef e As String, ByRef W As Wall, MyVer As Double, ByRef DIVS As String, _
                                 ByRef nSt As Integer, ByRef optionSetTags As Boolean, ByRef MyI As ProjectInformation, ByRef P3 As Project3D_Deep) As Integer

        Dim t As String
        Dim j As Integer
        Dim F As Integer
        Dim nS As Integer

        Dim LengthSectionLimit As Integer
        Dim MyWall As New WallInstance
        Dim FillSpaces As Double

        Dim fieldText As String

        ' Upper bound for every GetTextToChar search: the last valid index of e.
        LengthSectionLimit = e.Length - 1

        ' Works on a copy of the start position, so nSt itself is never moved here.
        nS = nSt

        W.Name = GetTextToChar(e, nS, LengthSectionLimit, vbCrLf, True)
        fieldText = W.Name.ToString
        ' The line ends with vbCrLf, so the cursor skips two characters instead of one.
        nS += fieldText.Length + 2


        ' These fields advance by the length of the stored value's ToString text, not the raw
        ' token. The cursor stays aligned only when the stored value prints back with the same
        ' characters it was written with.
        MyWall.X = GetTextToChar(e, nS, LengthSectionLimit, DIVS, True)
        fieldText = MyWall.X.ToString
        nS += fieldText.Length + 1

        MyWall.Top = GetTextToChar(e, nS, LengthSectionLimit, DIVS, True)
        fieldText = MyWall.Top.ToString
        nS += fieldText.Length + 1




        W.Econc = GetTextToChar(e, nS, LengthSectionLimit, DIVS, True)
        fieldText = W.Econc.ToString
        nS += fieldText.Length + 1


        W.Esteel = GetTextToChar(e, nS, LengthSectionLimit, DIVS, True)
        fieldText = W.Esteel.ToString
        nS += fieldText.Length + 1


        W.Fc = GetTextToChar(e, nS, LengthSectionLimit, DIVS, True)
        fieldText = W.Fc.ToString
        nS += fieldText.Length + 1

        W.FyRebar = GetTextToChar(e, nS, LengthSectionLimit, DIVS, True)
        fieldText = W.FyRebar.ToString
        nS += fieldText.Length + 1

        W.FySteel = GetTextToChar(e, nS, LengthSectionLimit, DIVS, True)
        fieldText = W.FySteel.ToString
        nS += fieldText.Length + 1


        W.ELpass = GetTextToChar(e, nS, LengthSectionLimit, DIVS, True)
        fieldText = W.ELpass.ToString
        nS += fieldText.Length + 1


        MyWall.Nd = GetTextToChar(e, nS, LengthSectionLimit, DIVS, True)
        fieldText = MyWall.Nd.ToString
        nS += fieldText.Length + 1

        MyWall.L = GetTextToChar(e, nS, LengthSectionLimit, DIVS, True)
        fieldText = MyWall.L.ToString
        nS += fieldText.Length + 1

        W.Lb = GetTextToChar(e, nS, LengthSectionLimit, DIVS, True)
        fieldText = W.Lb.ToString
        nS += fieldText.Length + 1

        W.S = GetTextToChar(e, nS, LengthSectionLimit, DIVS, True)
        fieldText = W.S.ToString
        nS += fieldText.Length + 1

        W.Sact = GetTextToChar(e, nS, LengthSectionLimit, DIVS, True)
        fieldText = W.Sact.ToString
        nS += fieldText.Length + 1

        W.Spass = GetTextToChar(e, nS, LengthSectionLimit, DIVS, True)
        fieldText = W.Spass.ToString
        nS += fieldText.Length + 1


        t = GetTextToChar(e, nS, LengthSectionLimit, DIVS, True)
        ' Here the raw token t is assigned directly, relying on implicit conversion to the field's
        ' type. The advance uses t's own length, so it always matches the text in the record.
        W.UseElPass = t
        nS += t.Length + 1

        t = GetTextToChar(e, nS, LengthSectionLimit, DIVS, True)
        W.WallType = t
        nS += t.Length + 1


        ' Width closes the first data line, hence the two-character advance.
        t = GetTextToChar(e, nS, LengthSectionLimit, vbCrLf, True)
        W.W = t
        nS += t.Length + 2


        ' The friction type and the two friction values form a line of their own, which the Else
        ' branch near the end reuses as defaults for the active-side values.
        MyWall.DFrictionType = GetTextToChar(e, nS, LengthSectionLimit, DIVS, True)
        fieldText = MyWall.DFrictionType.ToString
        nS += fieldText.Length + 1


        MyWall.DFR = GetTextToChar(e, nS, LengthSectionLimit, DIVS, True)
        fieldText = MyWall.DFR.ToString
        nS += fieldText.Length + 1


        MyWall.DFRP = GetTextToChar(e, nS, LengthSectionLimit, vbCrLf, True)
        fieldText = MyWall.DFRP.ToString
        nS += fieldText.Length + 2

        ' Records from version 4 on carry Y on a separate line.
        If MyVer >= 4 Then

            MyWall.Y = GetTextToChar(e, nS, LengthSectionLimit, vbCrLf, True)
            fieldText = MyWall.Y.ToString
            nS += fieldText.Length + 2

        End If

        If MyVer >= 6.11 Then
            t = GetTextToChar(e, nS, LengthSectionLimit, vbCrLf, True)
            W.UseReinforcement = t
            nS += t.Length + 2
        End If


        ' Up to version 8.136 a wall has exactly one slab section, and it spans the whole wall
        ' length L. Both arrays are sized to a single element before that slab is parsed.
        If MyVer <= 8.136 Then
            ReDim Preserve W.Diaphragm(0)
            ReDim Preserve W.Lslabsection(0)
            W.Lslabsection(0) = MyWall.L
            ' StringToSlab returns the new position, so nS is replaced rather than incremented.
            nS = StringToSlab(e, nS, W.Diaphragm(0), DIVS, MyVer, P3.GeneralInfo)

            ' Spiral flag, vertical rebar name, area, diameter and the two spacings follow the
            ' slab only from 6.14 on. Older single-slab records leave them at whatever
            ' StringToSlab or the existing object holds.
            If MyVer >= 6.14 Then
                t = GetTextToChar(e, nS, LengthSectionLimit, DIVS, True)
                W.Diaphragm(0).IsSpiral = t
                nS += t.Length + 1

                'slab rv
                t = GetTextToChar(e, nS, LengthSectionLimit, DIVS, True)
                W.Diaphragm(0).Rv.Name = t
                nS += t.Length + 1

                t = GetTextToChar(e, nS, LengthSectionLimit, DIVS, True)
                W.Diaphragm(0).Rv.Ast = t
                nS += t.Length + 1

                t = GetTextToChar(e, nS, LengthSectionLimit, DIVS, True)
                W.Diaphragm(0).Rv.D = t
                nS += t.Length + 1

                t = GetTextToChar(e, nS, LengthSectionLimit, DIVS, True)
                W.Diaphragm(0).Sh = t
                nS += t.Length + 1

                t = GetTextToChar(e, nS, LengthSectionLimit, vbCrLf, True)
                W.Diaphragm(0).Sv = t
                nS += t.Length + 2
            End If

        Else
            '------------------------------------------------------------
            '---for higher versions refers to the multiple slabs
            t = GetTextToChar(e, nS, LengthSectionLimit, DIVS, True)
            ' The stored count is the upper bound of the slab array, not the number of slabs. For
            ' example, F = 2 reads three slabs, indices 0 to 2.
            F = CInt(t)
            nS += t.Length + 1

            t = GetTextToChar(e, nS, LengthSectionLimit, vbCrLf, True)
            W.UseMultipleSlabs = t
            nS += t.Length + 2


            ' Preserve keeps any slabs already in W beyond the resize, while entries 0..F are
            ' overwritten by the loop below.
            ReDim Preserve W.Diaphragm(F)
            ReDim Preserve W.Lslabsection(F)

            For j = 0 To F

                'use the length section boundary
                t = GetTextToChar(e, nS, LengthSectionLimit, vbCrLf, True)
                ' Each slab starts with its own line giving the length-section boundary it applies
                ' to.
                W.Lslabsection(j) = t
                nS += t.Length + 2

                nS = StringToSlab(e, nS, W.Diaphragm(j), DIVS, MyVer, P3.GeneralInfo)

                ' Rectangular sections are forced square in these two dimensions. With Tw = 0.6
                ' and Bf = 0.4, both end up 0.6.
                If W.Diaphragm(j).Type = ConcreteSectionType.Rectangle Then
                    W.Diaphragm(j).Bf = Math.Max(W.Diaphragm(j).Tw, W.Diaphragm(j).Bf)
                    W.Diaphragm(j).Tw = W.Diaphragm(j).Bf
                End If

                t = GetTextToChar(e, nS, LengthSectionLimit, DIVS, True)
                W.Diaphragm(j).IsSpiral = t
                nS += t.Length + 1

                t = GetTextToChar(e, nS, LengthSectionLimit, DIVS, True)
                W.Diaphragm(j).Rv.Name = t
                nS += t.Length + 1

                t = GetTextToChar(e, nS, LengthSectionLimit, DIVS, True)
                W.Diaphragm(j).Rv.Ast = t
                nS += t.Length + 1

                t = GetTextToChar(e, nS, LengthSectionLimit, DIVS, True)
                W.Diaphragm(j).Rv.D = t
                nS += t.Length + 1


                t = GetTextToChar(e, nS, LengthSectionLimit, DIVS, True)
                W.Diaphragm(j).Sh = t
                nS += t.Length + 1

                t = GetTextToChar(e, nS, LengthSectionLimit, vbCrLf, True)
                W.Diaphragm(j).Sv = t
                nS += t.Length + 2


            Next

        End If


        '---sheet pile
        nS = StringToSheetPile(e, nS, W.Sheet, DIVS, MyVer)

        '------------------------------------------------------------
        nS = StringToSteelBeam(e, nS, W.Beam, DIVS, MyVer)
        ' DES is copied from the just-parsed Section, so both start out equal.
        W.Beam.DES = W.Beam.Section


        ' Before 7.04 no user beams are stored. One unit beam (E = 1, I = 1) is built spanning the
        ' whole wall. For example, Top = 0 and L = 12 give Ztop = 0 and Zbot = -12.
        If MyVer < 7.04 Then

            ReDim W.UserBeams(0)
            W.UserBeams(0).E = 1
            W.UserBeams(0).ERC1 = 0
            W.UserBeams(0).ERC2 = 0
            W.UserBeams(0).I = 1
            W.UserBeams(0).Ztop = MyWall.Top
            W.UserBeams(0).Zbot = MyWall.Top - MyWall.L

        Else

            t = GetTextToChar(e, nS, LengthSectionLimit, vbCrLf, True)
            ' As with slabs, the count is an upper bound, so F + 1 beams are read.
            F = CInt(t)

            nS += t.Length + 2


            ' ReDim without Preserve discards any previous user beams before reading.
            ReDim W.UserBeams(F)
            For j = 0 To F
                nS = StringToUserBeam(e, nS, W.UserBeams(j), MyVer, DIVS)
            Next


        End If


        'set clays ignore
        If MyVer >= 7.06 Then

            'CLAYS IGNORE 
            t = GetTextToChar(e, nS, LengthSectionLimit, DIVS, True)
            W.SP_ClaysIgnore = t
            nS += t.Length + 1

            'ACTIVE RATIO OF m
            t = GetTextToChar(e, nS, LengthSectionLimit, vbCrLf, True)
            W.SP_ClaysM = t
            nS += t.Length + 2


        Else

            ' Defaults for records before 7.06: clays are not ignored, and the ratio m is 1.5.
            W.SP_ClaysIgnore = False
            W.SP_ClaysM = 1.5

        End If


        If MyVer >= 8.06 Then

            '---DIAPHRAGM SPACING READER
            t = GetTextToChar(e, nS, LengthSectionLimit, vbCrLf, True)
            FillSpaces = t
            nS += t.Length + 2

        Else

            ' Without a stored spacing it is derived from length over the count, rounded to three
            ' decimals. L = 10 and Nd = 3 give 3.333.
            FillSpaces = Math.Round(MyWall.L / MyWall.Nd, 3)

        End If


        ' Records up to 8.062 have no unit weights, so they are set by unit system. If the system
        ' is neither US nor SI, gConc and gSteel keep their previous values.
        If MyVer <= 8.062 Then
            Select Case MyI.UnitSystem
                Case eUNIT_SYSTEM.US
                    W.gConc = 0.15
                    W.gSteel = 0.49

                Case eUNIT_SYSTEM.SI

                    W.gConc = 25 '[kN/m3]
                    W.gSteel = 76.9 '[kN/m3]

            End Select
        Else


            t = GetTextToChar(e, nS, LengthSectionLimit, DIVS, True)
            W.gConc = t
            nS += t.Length + 1

            t = GetTextToChar(e, nS, LengthSectionLimit, vbCrLf, True)
            W.gSteel = t
            nS += t.Length + 2

        End If

        'ADHESION FOR END BEARING
        If MyVer < 8.065 Then
            ' Default end-bearing adhesion percentage for records before 8.065.
            MyWall.adhesionPer = 66
        Else
            t = GetTextToChar(e, nS, LengthSectionLimit, vbCrLf, True)
            MyWall.adhesionPer = t
            nS += t.Length + 2
        End If

        If MyVer >= 8.07 Then

            t = GetTextToChar(e, nS, LengthSectionLimit, DIVS, True)
            W.FcTP = t
            nS += t.Length + 1

            t = GetTextToChar(e, nS, LengthSectionLimit, vbCrLf, True)
            W.UsePlainConcrete = t
            nS += t.Length + 2

        Else
            W.FcTP = 10
            W.UsePlainConcrete = False
        End If


        ' The thresholds are compared as Double, so 8.0743 and 8.0744 sit between 8.07 and 8.08 in
        ' the ordering.
        If MyVer >= 8.0743 Then

            t = GetTextToChar(e, nS, LengthSectionLimit, vbCrLf, True)
            W.FillWConcrete = t
            nS += t.Length + 2

        Else
            W.FillWConcrete = False
        End If

        If MyVer >= 8.0744 Then

            t = GetTextToChar(e, nS, LengthSectionLimit, DIVS, True)
            W.UsePipeThread = t
            nS += t.Length + 1

            t = GetTextToChar(e, nS, LengthSectionLimit, vbCrLf, True)
            W.ThreadReduce = t
            nS += t.Length + 2

        Else

            W.UsePipeThread = False
            W.ThreadReduce = 50

        End If

        ' Below 8.08 the three material indices are not touched and keep whatever W already held.
        If MyVer >= 8.08 Then

            t = GetTextToChar(e, nS, LengthSectionLimit, DIVS, True)
            W.SteelMatIndex = t
            nS += t.Length + 1

            t = GetTextToChar(e, nS, LengthSectionLimit, DIVS, True)
            W.ConcMatIndex = t
            nS += t.Length + 1

            t = GetTextToChar(e, nS, LengthSectionLimit, vbCrLf, True)
            W.ConcSteelIndex = t
            nS += t.Length + 2

        End If

        'fix rotation
        If MyVer >= 8.081 Then

            t = GetTextToChar(e, nS, LengthSectionLimit, DIVS, True)
            MyWall.FIX_ROT_bot = t
            nS += t.Length + 1

            t = GetTextToChar(e, nS, LengthSectionLimit, DIVS, True)
            MyWall.FIX_ROT_top = t
            nS += t.Length + 1

            t = GetTextToChar(e, nS, LengthSectionLimit, DIVS, True)
            MyWall.FIX_TR_bot = t
            nS += t.Length + 1

            t = GetTextToChar(e, nS, LengthSectionLimit, vbCrLf, True)
            MyWall.FIX_TR_top = t
            nS += t.Length + 2

        Else

            ' Before 8.081 all four rotation and translation fixities default to True.
            MyWall.FIX_ROT_bot = True
            MyWall.FIX_ROT_top = True
            MyWall.FIX_TR_bot = True
            MyWall.FIX_TR_top = True


        End If


        If MyVer >= 8.1 Then

            t = GetTextToChar(e, nS, LengthSectionLimit, DIVS, True)
            W.LagType = t
            nS += t.Length + 1

            t = GetTextToChar(e, nS, LengthSectionLimit, DIVS, True)
            W.LagPosition = t
            nS += t.Length + 1

            t = GetTextToChar(e, nS, LengthSectionLimit, DIVS, True)
            W.LagIndex_Conc = t
            nS += t.Length + 1

            t = GetTextToChar(e, nS, LengthSectionLimit, DIVS, True)
            W.LagIndex_Timber = t
            nS += t.Length + 1

            t = GetTextToChar(e, nS, LengthSectionLimit, vbCrLf, True)
            W.LagPositionUser = t
            nS += t.Length + 2

        Else

            ' Lagging settings default to zero for records before 8.1.
            W.LagType = 0
            W.LagPosition = 0
            W.LagIndex_Conc = 0
            W.LagIndex_Timber = 0
            W.LagPositionUser = 0

        End If

        If MyVer >= 8.119 Then

            t = GetTextToChar(e, nS, LengthSectionLimit, vbCrLf, True)
            W.ConcreteEffectI = t
            nS += t.Length + 2

        Else

            ' Records before 8.119 get 25 and records before 8.128 get 5 below, in the same
            ' fallback pattern.
            W.ConcreteEffectI = 25
        End If


        If MyVer >= 8.128 Then

            t = GetTextToChar(e, nS, LengthSectionLimit, vbCrLf, True)
            W.LxUnbraced_Subgrade = t
            nS += t.Length + 2

        Else

            W.LxUnbraced_Subgrade = 5
        End If


        If MyVer >= 8.144 Then

            t = GetTextToChar(e, nS, LengthSectionLimit, DIVS, True)
            W.UsePileOffset = t
            nS += t.Length + 1

            t = GetTextToChar(e, nS, LengthSectionLimit, DIVS, True)
            W.PileOffset = t
            nS += t.Length + 1


            t = GetTextToChar(e, nS, LengthSectionLimit, DIVS, True)
            W.PileOffsetRigidBehavior = t
            nS += t.Length + 1

            t = GetTextToChar(e, nS, LengthSectionLimit, vbCrLf, True)
            W.PileOffsetStiffnessFactor = t
            nS += t.Length + 2

        Else

            ' Records before 8.144 get the pile offset switched off with zero offset and
            ' stiffness.
            W.UsePileOffset = False
            W.PileOffset = 0
            W.PileOffsetRigidBehavior = False
            W.PileOffsetStiffnessFactor = 0


        End If



        If MyVer >= 8.145 Then

            'ADHESION FOR FULL PERIMETER
            t = GetTextToChar(e, nS, LengthSectionLimit, vbCrLf, True)
            MyWall.adhesionPerSu = t
            nS += t.Length + 2


        Else

            MyWall.adhesionPerSu = 0

        End If

        ' Strictly greater than 8.146, unlike the neighbouring >= checks, so a record tagged
        ' exactly 8.146 has no cover line.
        If MyVer > 8.146 Then

            t = GetTextToChar(e, nS, LengthSectionLimit, vbCrLf, True)
            W.UseCover = t
            nS += t.Length + 2

        Else

            W.UseCover = False

        End If


        ' Only records after 8.16 contain this block. It is an upper bound F followed by F + 1
        ' lines, each converted to Boolean as it is passed.
        If MyVer <= 8.16 Then

        Else

            t = GetTextToChar(e, nS, LengthSectionLimit, vbCrLf, True)
            F = CInt(t)
            nS += t.Length + 2


            ' A negative upper bound means no lines follow, and the cursor stays after the count
            ' line.
            If F >= 0 Then


                For j = 0 To F
                    t = GetTextToChar(e, nS, LengthSectionLimit, vbCrLf, True)
                    Dim tmp As Boolean = t
                    nS += t.Length + 2
                Next

            Else

            End If

        End If

        ' Records before 8.165 default to single channels with an offset of 5.
        If MyVer >= 8.165 Then


            t = GetTextToChar(e, nS, LengthSectionLimit, DIVS, True)
            W.UseDoubleChannel = t
            nS += t.Length + 1

            t = GetTextToChar(e, nS, LengthSectionLimit, vbCrLf, True)
            W.ChannelOffset = t
            nS += t.Length + 2

        Else

            W.UseDoubleChannel = False
            W.ChannelOffset = 5

        End If


        If MyVer >= 8.183 Then


            ' No explicit advance follows GetTextToCharNew calls. The reads after it depend on the
            ' call itself moving nS past the field and its separator.
            MyWall.IsSlave = ModMain.GetTextToCharNew(e, nS, vbCrLf)

        Else

            MyWall.IsSlave = False

        End If


        ' Water spacing starts equal to Sact and is replaced only when the record is 9.047 or
        ' newer.
        W.Swater = W.Sact
        '------------------------------------------------------------

        If MyVer <= 9.045 Then

            '---finally, we assume that our section has 
            '---a specific list class
            Dim cwt As New WallTypeClass
            ' Up to 9.045 the type-class index is not stored but derived from the already-filled
            ' W. That is why this step must run after all earlier fields are read.
            W.WallTypeClassIndex = cwt.DetermineWallTypeClassInteger(W)

            W.PipeIsCustom = False
            W.PileType = 0

        Else

            ' Three fields on one line: the first two end in DIVS and the last ends the line.
            W.WallTypeClassIndex = ModMain.GetTextToCharNew(e, nS, DIVS)
            W.PipeIsCustom = ModMain.GetTextToCharNew(e, nS, DIVS)
            W.PileType = ModMain.GetTextToCharNew(e, nS, vbCrLf)

        End If


        If MyVer >= 9.047 Then

            W.Swater = ModMain.GetTextToCharNew(e, nS, vbCrLf)

        End If

        If MyVer >= 9.057 Then


            W.PipesIncludeConcreteCap = ModMain.GetTextToCharNew(e, nS, vbCrLf)

        Else

            W.PipesIncludeConcreteCap = False

        End If

        If MyVer >= 10.004 Then

            '---sheet pile
            nS = StringToSheetPile(e, nS, W.CombinedSheet, DIVS, MyVer)

            ' From 10.004 a second sheet-pile section and its extra data follow. In older records
            ' the combined sheet just copies the primary Sheet.
            CombinedSheetPileAdditionalData_FromString(e, W.CombinedSheetData, MyVer, DIVS, nS)

        Else

            W.CombinedSheet = W.Sheet

        End If


        ' Tolerance limits are read for every version. The helper receives MyVer to decide for
        ' itself what is present.
        StringToToleranceLimits(e, MyWall.CIRC_TOL, DIVS, MyVer, nS, MyI)

        If MyVer >= 10.1 Then

            ' An existing Lag_Settings object is reused and filled in place. Older records always
            ' get a fresh default object instead.
            If W.Lag_Settings Is Nothing Then
                W.Lag_Settings = New LaggingAnalysisSettings
            End If

            W.Lag_Settings.FromString(e, DIVS, nS, MyVer)

        Else

            W.Lag_Settings = New LaggingAnalysisSettings

        End If


        If MyVer >= 11.007 Then

            W.Secant_EmptyPile_Different = ModMain.GetTextToCharNew(e, nS, DIVS)
            W.Secant_EmptyPile_Size = ModMain.GetTextToCharNew(e, nS, vbCrLf)

        Else

            W.Secant_EmptyPile_Different = False
            ' Without stored data, the empty secant pile takes the wall width W.W as its size.
            W.Secant_EmptyPile_Size = W.W

        End If


        If MyVer >= 11.07 Then

            W.UnreinforcedConcMatIndex = ModMain.GetTextToCharNew(e, nS, vbCrLf)

        Else

            W.UnreinforcedConcMatIndex = -1

        End If


        If MyVer >= 12.04 Then

            W.Secant_MultipleEmptyPiles = ModMain.GetTextToCharNew(e, nS, DIVS)
            W.Secant_NemptyPiles = ModMain.GetTextToCharNew(e, nS, vbCrLf)

        Else

            W.Secant_MultipleEmptyPiles = False
            W.Secant_NemptyPiles = 1

        End If

        If MyVer >= 12.06 Then

            MyWall.OptUseDifferentActiveDelta = ModMain.GetTextToCharNew(e, nS, DIVS)
            MyWall.DFR_A = ModMain.GetTextToCharNew(e, nS, DIVS)
            MyWall.DFR_AP = ModMain.GetTextToCharNew(e, nS, vbCrLf)

        Else

            MyWall.OptUseDifferentActiveDelta = False
            ' Older records use the same friction values for the active side as the ones read from
            ' the friction line above.
            MyWall.DFR_A = MyWall.DFR
            MyWall.DFR_AP = MyWall.DFRP

        End If

        ' The default is set first and overwritten only when the record carries the field.
        ' TimberMatIndex and ID below follow the same pattern.
        W.CutWallFace = False
        If MyVer >= 12.3 Then

            W.CutWallFace = ModMain.GetTextToCharNew(e, nS, vbCrLf)

        End If

        If MyVer >= 12.58 Then

            W.Lag_SteelFy = ModMain.GetTextToCharNew(e, nS, DIVS)
            W.Lag_SteelT = ModMain.GetTextToCharNew(e, nS, vbCrLf)

        Else

            ' Lagging steel strength falls back to the wall's FySteel, with a default thickness of
            ' 1.
            W.Lag_SteelFy = W.FySteel
            W.Lag_SteelT = 1

        End If

        ' A new box sheet pile always replaces the old one, and it is filled from the record only
        ' from 12.73.
        W.MyBoxSheet = New BoxSheetPile

        If MyVer >= 12.73 Then

            W.MyBoxSheet.FromString(e, DIVS, nS, MyVer)

        End If

        W.TimberMatIndex = 0
        If MyVer >= 12.74 Then

            W.TimberMatIndex = ModMain.GetTextToCharNew(e, nS, vbCrLf)

        End If

        ' -1 marks a wall whose record carries no ID.
        W.ID = -1
        If MyVer >= 12.88 Then

            W.ID = ModMain.GetTextToCharNew(e, nS, vbCrLf)

        End If

        If MyVer >= 17.01 Then

            W.HasReinforcedSecondaryPile = ModMain.GetTextToCharNew(e, nS, vbCrLf)
            ' The secondary pile's slab data follows its flag directly, parsed by the same slab
            ' reader as the diaphragms.
            nS = StringToSlab(e, nS, W.SecondaryPile, DIVS, MyVer, P3.GeneralInfo)

        End If


        If MyVer >= 17.02 Then

            MyWall.BaseDeltaPercent = ModMain.GetTextToCharNew(e, nS, vbCrLf)

        Else

            ' Default base friction percentage for records before 17.02.
            MyWall.BaseDeltaPercent = 66

        End If

        If MyVer >= 17.09 Then

            MyWall.WallIsInclined = ModMain.GetTextToCharNew(e, nS, DIVS)
            MyWall.BetaWall = ModMain.GetTextToCharNew(e, nS, vbCrLf)

        Else

            MyWall.WallIsInclined = False
            MyWall.BetaWall = 0

        End If

        ' A single space is the tag when nothing else sets one.
        W.Tag = " "

        If MyVer >= 17.16 Then

            W.Tag = ModMain.GetTextToCharNew(e, nS, vbCrLf)

        Else

            ' Older records have no stored tag, so one is generated from the project only when the
            ' caller asks for it. Each call to SetNextWallSectionTag is made per wall read.
            If optionSetTags Then
                W.Tag = P3.SetNextWallSectionTag()
            End If

        End If

        ' GFRP fields exist only after 20.03. Otherwise GFRP is off, with material index 0.
        If MyVer <= 20.03 Then

            W.UseGFRP = False
            W.GFRPmatIndex = 0

        Else

            W.UseGFRP = ModMain.GetTextToCharNew(e, nS, DIVS)
            W.GFRPmatIndex = ModMain.GetTextToCharNew(e, nS, vbCrLf)

        End If

        ' The returned position is where the next record in e begins.
        Return nS
    End Function
    End Class


End Module
