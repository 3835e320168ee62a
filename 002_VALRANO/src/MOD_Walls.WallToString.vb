' Appends a text record of a wall and its per-instance settings to e, with fields separated by
' DIVS and lines ending in vbCrLf. MyVER, the target format version, decides the layout: older
' versions get legacy layouts, and each higher version threshold adds more lines at the end.
' Nested parts such as slabs, sheet piles, beams, user beams, tolerance limits, lagging settings
' and box sheets are written into the same string by their own serializers. Missing or empty
' members are filled in on W and Wi before writing, so the call can change the wall it serializes.
Partial Module MOD_Walls
    Sub WallToString(ByRef e As String, ByRef W As Wall, ByRef DIVS As String, ByRef MyVER As Double, ByRef Wi As MOD_WallTemplate.WallInstance, ByRef ST As List(Of Stage))
        Dim i As Integer
        Dim j As Integer
        Dim k As Integer
        ' A missing name becomes a single space so the first line of the record is never empty.
        If W.Name Is Nothing Then W.Name = " "
        ' tmpWti and Csheet hold the class index and sheet pile that are written later, and either
        ' may be replaced below for older formats.
        Dim tmpWt As Integer, tmpWti As Integer, Csheet As SheetPile
        tmpWt = W.WallType
        tmpWti = W.WallTypeClassIndex
        Csheet = W.Sheet
        ' For targets before 10.004 a type 8 wall is written as type 1 with class index 7, and its
        ' combined sheet pile goes in the sheet slot. For example, WallType 8 with MyVER 10.0 is
        ' written as type 1, index 7. The change is made on W itself, so the wall stays converted
        ' after the call.
        If W.WallType = 8 And MyVER < 10.004 Then
            W.WallType = 1
            W.WallTypeClassIndex = 7
            tmpWti = W.WallTypeClassIndex
            Csheet = W.CombinedSheet
        End If


        e = e & W.Name & vbCrLf
        e = e & Wi.X & DIVS & Wi.Top & DIVS & W.Econc & DIVS & W.Esteel & DIVS
        e = e & W.Fc & DIVS & W.FyRebar & DIVS & W.FySteel & DIVS
        e = e & Wi.ELpass & DIVS & Wi.Nd & DIVS & Wi.L & DIVS & W.Lb & DIVS
        e = e & W.S & DIVS & W.Sact & DIVS & W.Spass & DIVS
        ' This writes W.WallType, the type after the conversion above, not tmpWt.
        e = e & Wi.UseElPass & DIVS & W.WallType & DIVS & W.W & vbCrLf


        e = e & Wi.DFrictionType & DIVS & Wi.DFR & DIVS & Wi.DFRP & vbCrLf
        e = e & Wi.Y & vbCrLf
        e = e & W.UseReinforcement & vbCrLf
        ' Up to 8.136 exactly one diaphragm is written, with no count line. Both arrays are reset
        ' to one element and Lslabsection(0) is set to 10. If writing the slab throws, that
        ' element is refilled from the wall's concrete and rebar properties and written again.
        If MyVER <= 8.136 Then
            Try
                ReDim W.Diaphragm(0)
                ReDim W.Lslabsection(0)
                W.Lslabsection(0) = 10.0#
                If W.Diaphragm(0).Name = "" Then
                    W.Diaphragm(0).Name = " "
                End If
                SlabToString(e, W.Diaphragm(0), DIVS, MyVER)
            Catch ex As Exception
                ReDim Preserve W.Diaphragm(0)
                W.Diaphragm(0).Name = " "
                W.Diaphragm(0).E = W.Econc
                W.Diaphragm(0).Fy = W.FyRebar
                W.Diaphragm(0).Fc = W.Fc
                SlabToString(e, W.Diaphragm(0), DIVS, MyVER)
            End Try
            e = e & W.Diaphragm(0).IsSpiral & DIVS & W.Diaphragm(0).Rv.Name & DIVS
            e = e & W.Diaphragm(0).Rv.Ast & DIVS & W.Diaphragm(0).Rv.D & DIVS
            e = e & W.Diaphragm(0).Sh & DIVS & W.Diaphragm(0).Sv & vbCrLf
        Else
            ' Newer formats write the upper bound, one less than the count, then UseMultipleSlabs.
            ' For example, three diaphragms write 2. Lslabsection is resized to the same bound so
            ' every slab has a length line before its section.
            k = W.Diaphragm.GetUpperBound(0)
            ReDim Preserve W.Lslabsection(k)
            e = e & k & DIVS & W.UseMultipleSlabs & vbCrLf
            For i = 0 To k
                e = e & W.Lslabsection(i) & vbCrLf
                Try
                    If W.Diaphragm(i).Name = "" Then
                        W.Diaphragm(i).Name = " "
                    End If
                    SlabToString(e, W.Diaphragm(i), DIVS, MyVER)
                Catch ex As Exception
                    ' An empty slot is replaced by a new section that takes the wall's material
                    ' values, so each slab index still produces a record.
                    If W.Diaphragm(i) Is Nothing Then W.Diaphragm(i) = New ConcreteSection(0)
                    W.Diaphragm(i).Name = " "
                    W.Diaphragm(i).E = W.Econc
                    W.Diaphragm(i).Fy = W.FyRebar
                    W.Diaphragm(i).Fc = W.Fc
                    SlabToString(e, W.Diaphragm(i), DIVS, MyVER)
                End Try
                e = e & W.Diaphragm(i).IsSpiral & DIVS & W.Diaphragm(i).Rv.Name & DIVS
                e = e & W.Diaphragm(i).Rv.Ast & DIVS & W.Diaphragm(i).Rv.D & DIVS
                e = e & W.Diaphragm(i).Sh & DIVS & W.Diaphragm(i).Sv & vbCrLf
            Next
        End If
        ' Csheet is the combined sheet for converted type 8 walls on old formats, and W.Sheet
        ' otherwise.
        SheetPileToString(e, Csheet, DIVS)
        SteelBeamToString(e, W.Beam, DIVS, MyVER)
        ' If the upper bound can't be read, the array is given one element and j becomes 0, so one
        ' user beam record is written.
        Try
            j = W.UserBeams.GetUpperBound(0)
        Catch ex As Exception
            ReDim Preserve W.UserBeams(0)
            j = 0
        End Try
        ' The line holds the upper bound, so an empty array writes -1 and no user beam records
        ' follow.
        e = e & j & vbCrLf
        If j >= 0 Then
            For i = 0 To j
                UserBeamToString(e, W.UserBeams(i), DIVS, MyVER)
            Next
        End If
        e = e & W.SP_ClaysIgnore & DIVS & W.SP_ClaysM & vbCrLf
        ' The constant keeps the field in its position in the format.
        e = e & "0.25" & vbCrLf ' OBSOLETE
        e = e & W.gConc & DIVS & W.gSteel & vbCrLf
        e = e & Wi.adhesionPer & vbCrLf
        e = e & W.FcTP & DIVS & W.UsePlainConcrete & vbCrLf
        e = e & W.FillWConcrete & vbCrLf
        e = e & W.UsePipeThread & DIVS & W.ThreadReduce & vbCrLf
        e = e & W.SteelMatIndex & DIVS & W.ConcMatIndex & DIVS & W.ConcSteelIndex & vbCrLf
        e = e & Wi.FIX_ROT_bot & DIVS & Wi.FIX_ROT_top & DIVS & Wi.FIX_TR_bot & DIVS & Wi.FIX_TR_top & vbCrLf
        e = e & W.LagType & DIVS & W.LagPosition & DIVS & W.LagIndex_Conc & DIVS
        e = e & W.LagIndex_Timber & DIVS & W.LagPositionUser & vbCrLf 'THIS CHANGED VER8.118/ 8.119
        e = e & W.ConcreteEffectI & vbCrLf
        e = e & W.LxUnbraced_Subgrade & vbCrLf
        ' From here each block is appended only when MyVER reaches its threshold, in this fixed
        ' order, so a reader for a given version must expect exactly those blocks.
        If MyVER >= 8.144 Then
            e = e & W.UsePileOffset & DIVS & W.PileOffset & DIVS & W.PileOffsetRigidBehavior & DIVS & W.PileOffsetStiffnessFactor & vbCrLf
        End If
        If MyVER >= 8.145 Then
            e = e & Wi.adhesionPerSu & vbCrLf
        End If
        If MyVER >= 8.147 Then _
            e = e & W.UseCover & vbCrLf
        If MyVER >= 8.161 Then
            'write paradata
            Try
                ' If ST is Nothing the access throws and k becomes -1. Otherwise one
                ' BaseWallIsActive line is written per stage after the count line.
                k = ST.Count - 1
            Catch ex As Exception
                k = -1
            End Try
            e = e & k & vbCrLf
            If k < 0 Then
            Else
                For j = 0 To k
                    e = e & ST(j).BaseWallIsActive & vbCrLf
                Next
            End If
        End If
        If MyVER >= 8.165 Then
            e = e & W.UseDoubleChannel & DIVS & W.ChannelOffset & vbCrLf
        End If
        If MyVER >= 8.183 Then 'WRITE ISSLAVE
            e = e & Wi.IsSlave & vbCrLf
        End If
        ' Below 12.01, class indices 29 and 30 are written as 20. Only the local copy changes, not
        ' W.
        If MyVER < 12.01 Then
            If tmpWti = 29 Or tmpWti = 30 Then tmpWti = 20
        End If
        If MyVER >= 9.046 Then
            e = e & tmpWti & DIVS & W.PipeIsCustom & DIVS & W.PileType & vbCrLf
        End If

        If MyVER >= 9.047 Then
            e = e & W.Swater & vbCrLf
        End If
        If MyVER >= 9.057 Then
            e = e & W.PipesIncludeConcreteCap & vbCrLf
        End If
        'v10.004
        If MyVER >= 10.004 Then
            ' From 10.004 the combined sheet pile and its extra data are written as their own
            ' block. Older formats write it only through the sheet slot for converted type 8
            ' walls.
            SheetPileToString(e, W.CombinedSheet, DIVS)
            e = e & CombinedSheetPileAdditionalData_ToString(W.CombinedSheetData, MyVER, DIVS)
        Else
            'printout Combined SheetPile - Foundation
        End If
        'end version 10.004-------------------------------------------------
        If MyVER > 10.013 Then e = e & ToleranceLimitsToString(Wi.CIRC_TOL, DIVS, MyVER)
        ' The settings object is created even for formats that don't write it, so the ToString
        ' call below can't meet Nothing.
        If W.Lag_Settings Is Nothing Then W.Lag_Settings = New LaggingAnalysisSettings
        If MyVER >= 10.1 Then e = e & W.Lag_Settings.ToString(DIVS)
        If MyVER >= 11.007 Then e = e & W.Secant_EmptyPile_Different & DIVS & W.Secant_EmptyPile_Size & vbCrLf
        If MyVER >= 11.07 Then e = e & W.UnreinforcedConcMatIndex & vbCrLf

        If MyVER >= 12.04 Then e = e & W.Secant_MultipleEmptyPiles & DIVS & W.Secant_NemptyPiles & vbCrLf
        If MyVER >= 12.06 Then e = e & Wi.OptUseDifferentActiveDelta & DIVS & Wi.DFR_A & DIVS & Wi.DFR_AP & vbCrLf
        If MyVER >= 12.3 Then e = e & W.CutWallFace & vbCrLf
        If MyVER >= 12.58 Then
            If MyVER >= 12.58 Then e = e & W.Lag_SteelFy & DIVS & W.Lag_SteelT & vbCrLf
        End If
        If MyVER >= 12.73 Then
            ' A missing box sheet is created with defaults before being written.
            If W.MyBoxSheet Is Nothing Then W.MyBoxSheet = New BoxSheetPile
            e = e & W.MyBoxSheet.ToString(DIVS, MyVER)
        End If
        If MyVER >= 12.74 Then e = e & W.TimberMatIndex & vbCrLf
        If MyVER >= 12.88 Then e = e & W.ID & vbCrLf
        If MyVER >= 17.01 Then
            e = e & W.HasReinforcedSecondaryPile & vbCrLf
            ' A missing secondary pile is created, and an empty name gets a default label before
            ' the section is written.
            If W.SecondaryPile Is Nothing Then W.SecondaryPile = New ConcreteSection(0)
            If W.SecondaryPile.Name = "" Then W.SecondaryPile.Name = "Secondary pile"
            SlabToString(e, W.SecondaryPile, DIVS, MyVER)
        End If
        If MyVER >= 17.02 Then e = e & Wi.BaseDeltaPercent & vbCrLf
        If MyVER >= 17.09 Then
            e = e & Wi.WallIsInclined & DIVS
            e = e & Wi.BetaWall & vbCrLf
        End If
        If MyVER >= 17.16 Then
            ' An empty tag becomes a single space, as the name does, so its line is not blank.
            If W.Tag = "" Then W.Tag = " "
            e = e & W.Tag & vbCrLf
        End If
        If MyVER >= 20.04 Then
            e = e & W.UseGFRP & DIVS & W.GFRPmatIndex & vbCrLf
        End If
    End Sub
End Module
