' Generates warning entries for a design section and shows them in a tree view. It covers four
' areas: settlement checks that probe the soil below each wall, tieback checks on fixed length,
' safety factor, free length and pullout capacity, and hoop checks for axisymmetric shapes. Every
' check works the same way: a fixed index picks a template from the standard warning array STW,
' and AddFromStandardWarning adds the triggered warning to the list W. Several checks then
' overwrite ValueRec on the last entry of W. Most methods wrap their work in a Try with an empty
' Catch, so an exception quietly ends the remaining checks, and any warnings already added stay in
' W.
Imports VALRANO.ModMain
Imports VALRANO.ModProjectDataManager
Imports VALRANO.MODsoils
Imports VALRANO.MOD_SoilCodes


Partial Module MOD_Warnings

#Region "SETTLEMENT STABILITY WARNING"

    ''' <summary>
    ''' For every stage, runs the settlement checks on the first wall (Staging(0)) and, when
    ''' UseRightWall is set, on the second wall (Staging(1)). Both walls report with nWall 0, so
    ''' only the description and title text tell them apart. A stage only gets checked when its
    ''' SETTL_Calc flag is set.
    ''' </summary>
    Public Sub Warnings_Settlement(ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef W As List(Of Warning),
                               ByRef STW() As Warning, ByRef DS_Index As Integer, ByRef MyB As MOD_BoringClass.Boring,
                               ByRef P3 As MOD_3D_Project.Project3D_Deep)


        Dim iST, Windex, Ti, LL, i, MaxTi, Soil_Index, S_index, endSoil As Integer
        Dim MaxElevation, MinElevation, SurfH, TipMax As Double
        Dim S As Soil
        Dim Warning_Index As Integer
        Dim StandardWarning As Object

        ' If reading Supports fails, endSoil falls back to -1 instead of letting the exception
        ' escape.
        Try
            endSoil = DS.Supports.Count - 1
        Catch ex As Exception
            endSoil = -1
        End Try

        ' Builds a soil code with one case for the soil lookups below. The case starts from the
        ' first case of the first user soil code, and all of its factors are set to 1.
        Dim ShortSoil As MOD_SoilCodes.General_SoilCode
        ShortSoil.S = New MOD_SoilCodes.SoilCodeCase(0) {}
        ShortSoil.S(0) = UserSoilCodes(0).S(0)
        ShortSoil.S(0).F_ANCH_P = 1
        ShortSoil.S(0).F_ANCH_T = 1
        ShortSoil.S(0).F_C = 1
        ShortSoil.S(0).F_EQ = 1
        ShortSoil.S(0).F_Fr = 1
        ShortSoil.S(0).F_LP = 1
        ShortSoil.S(0).F_LV = 1
        ShortSoil.S(0).F_Su = 1
        ShortSoil.S(0).F_Wall = 1
        ShortSoil.S(0).F_gDSTAB = 1
        ShortSoil.S(0).F_gSTAB = 1
        ShortSoil.S(0).F_RES = 1

        Try
            ' The loop runs up to and including GetNumberOfStages. Any exception in any stage ends
            ' the loop for all later stages and for both walls.
            For iST = 0 To DS.GetNumberOfStages
                ' The height difference is taken from three points: the last point of the left
                ' surface, the first point of the right surface, and the wall top. For example,
                ' with those at 10, 0 and 10, SurfH is 10 and MinElevation is 0.
                S_index = DS.Staging(0).S(iST).SurfaceL.GetUpperBound(0)
                MaxElevation = Math.Max(DS.Staging(0).S(iST).SurfaceL(S_index).Y, DS.Staging(0).S(iST).SurfaceR(0).Y)
                MaxElevation = Math.Max(MaxElevation, DS.Staging(0).MyWall.Top)
                MinElevation = Math.Min(DS.Staging(0).S(iST).SurfaceL(S_index).Y, DS.Staging(0).S(iST).SurfaceR(0).Y)
                MinElevation = Math.Min(MinElevation, DS.Staging(0).MyWall.Top)
                SurfH = MaxElevation - MinElevation
                ' Clamping to zero keeps the probe below from running with a negative height.
                SurfH = Math.Max(SurfH, 0)
                TipMax = MinElevation - (SurfH * 1.5)
                If DS.Staging(0).S(iST).SETTL_Calc Then
                    ' Warning 66 is raised on its own, whether or not the clay probe below finds
                    ' anything.
                    If DS.Staging(0).S(iST).Clough_Factors = False Then
                        StandardWarning = "Clouph Factors for stage settlements not used"
                        Warning_Index = 66
                        STW(Warning_Index).AddFromStandardWarning(W, STW(Warning_Index), DS_Index, 0, iST, iST, " (1st wall)", StandardWarning, "( 1st Wall)")
                    End If
                    ' When SurfH is zero, no probe runs and warning 67 cannot be raised for this
                    ' wall and stage.
                    If SurfH > 0 Then
                        'tip of soldier pile
                        MaxElevation = 1.5 * SurfH / 15
                        Ti = 0
                        ' Takes 16 samples (Ti = 0 to 15) at the wall's X position. Finding
                        ' SoilType 1 at any sample skips the warning. That is the type whose
                        ' absence the "no clay layer" message reports.
                        Do
                            S = SoilAt_XYZ(iST, DS.Staging(0).MyWall.X, MinElevation - (MaxElevation * Ti), DS.Staging(0).S(iST), MyB, DS.Staging(0).MyWall, P3.Soils, ShortSoil, False, DS, DS.UseCustomLineMode, False, False, P3.Slabs, P3)
                            If S.SoilType = 1 Then GoTo LeftWallChecked
                            Ti += 1
                        Loop Until Ti > 15

                        ' Even when no type 1 soil is found, warning 67 is only added when the
                        ' slope safety factor is not used for the Clough method.
                        If DS.UseSlopeFSforClough = False Then
                            Warning_Index = 67
                            StandardWarning = "Basal stability used for settlements but no clay layer can be found in influence depth."
                            STW(Warning_Index).AddFromStandardWarning(W, STW(Warning_Index), DS_Index, 0, iST, iST, "(1st wall)", StandardWarning, "( 1st wall)")
                        End If
                    End If
' This label sits inside the SETTL_Calc block, so jumping here skips only warning 67 for this
' wall. The second wall is still checked afterwards.
LeftWallChecked:
                End If
                ' The second wall repeats the same surface-height, Clough-flag and clay-probe
                ' steps, using Staging(1) and its own wall position.
                If DS.UseRightWall Then
                    S_index = DS.Staging(1).S(iST).SurfaceL.GetUpperBound(0)
                    MaxElevation = Math.Max(DS.Staging(1).S(iST).SurfaceL(S_index).Y, DS.Staging(1).S(iST).SurfaceR(0).Y)
                    MaxElevation = Math.Max(MaxElevation, DS.Staging(1).MyWall.Top)
                    MinElevation = Math.Min(DS.Staging(1).S(iST).SurfaceL(S_index).Y, DS.Staging(1).S(iST).SurfaceR(0).Y)
                    MinElevation = Math.Min(MinElevation, DS.Staging(1).MyWall.Top)
                    SurfH = MaxElevation - MinElevation
                    SurfH = Math.Max(SurfH, 0)
                    TipMax = MinElevation - (SurfH * 1.5)
                    If DS.Staging(1).S(iST).SETTL_Calc Then
                        If DS.Staging(1).S(iST).Clough_Factors = False Then
                            StandardWarning = "Clouph Factors for stage settlements not used"
                            Warning_Index = 66
                            STW(Warning_Index).AddFromStandardWarning(W, STW(Warning_Index), DS_Index, 0, iST, iST, " (Right Wall)", StandardWarning, " (Right Wall)")
                        End If
                        If SurfH > 0 Then
                            'tip of soldier pile
                            MaxElevation = 1.5 * SurfH / 15
                            Ti = 0
                            Do
                                S = SoilAt_XYZ(iST, DS.Staging(1).MyWall.X, MinElevation - (MaxElevation * Ti), DS.Staging(1).S(iST), MyB, DS.Staging(1).MyWall, P3.Soils, ShortSoil, False, DS, DS.UseCustomLineMode, False, False, P3.Slabs, P3)
                                If S.SoilType = 1 Then GoTo RightWallChecked
                                Ti += 1
                            Loop Until Ti > 15

                            If DS.UseSlopeFSforClough = False Then
                                Warning_Index = 67
                                StandardWarning = "Basal stability used for settlements but no clay layer can be found in influence depth."
                                STW(Warning_Index).AddFromStandardWarning(W, STW(Warning_Index), DS_Index, 0, iST, iST, "(Right wall)", StandardWarning, " (Right Wall)")
                            End If
                        End If
RightWallChecked:
                    End If
                End If

            Next
        Catch ex As Exception

        End Try

    End Sub

#End Region

#Region "STANDARD WARNINGS"

    ''' <summary>
    ''' Runs the standard tieback checks for each tieback support of the section. First it decides
    ''' whether the safety-factor and allowable-load checks should run at all.
    ''' </summary>
    Public Sub Warnings_TiebackSections(ByRef DS As MOD_DesignSectionClass.DesignSection,
                                        ByRef TB() As Tieback, ByRef W As List(Of Warning),
                                        ByRef STW() As Warning, ByRef DS_Index As Integer)
        Dim CheckServiceAnalysisOptions As Boolean = False
        Dim iST, i As Integer
        Dim StartNew As Boolean = True
        Try
            ' StartNew stays True only when no stage of the first wall uses a soil code or
            ' multiple codes. Its value is passed as CheckServiceAnalysisOptionsB, so any soil
            ' code use turns off warnings 80 to 83 for every tieback.
            For iST = 0 To DS.GetNumberOfStages
                If DS.Staging(0).S(iST).SoilCode_Use Or DS.Staging(0).S(iST).UseMultipleCodes Then
                    StartNew = False
                    Exit For
                End If
            Next
            For i = 0 To DS.Supports.Count - 1
                ' Only tiebacks with a negative WallIndexEnd are checked. The tieback record is
                ' picked from TB by the support's Index, not by its position in Supports.
                If DS.Supports(i).Type = SupportType.Tieback Then
                    If DS.Supports(i).WallIndexEnd < 0 Then
                        ' Passes stage -1, so the warnings are not tied to any one stage.
                        Call Warnings_TiebackSection(TB(DS.Supports(i).Index), W, STW, DS_Index, DS.Supports(i).Index, DS.Supports(i).WallIndex, -1, StartNew, DS.Supports(i).IsPermanent)
                    End If
                End If
            Next

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Checks one tieback against standard warnings 78 to 83. For each one, the template's
    ''' CompareToValue decides whether the value triggers it. When it does, the warning is added
    ''' with the tieback index and the current value.
    ''' </summary>
    Public Sub Warnings_TiebackSection(ByRef TB As Tieback, ByRef W As List(Of Warning),
                                       ByRef STW() As Warning, ByRef DS_Index As Integer,
                                       ByRef TB_Index As Integer, ByRef Windex As Integer,
                                       ByRef iST As Integer, ByRef CheckServiceAnalysisOptionsB As Boolean,
                                       ByRef IsPermanentB As Boolean)

        Dim Result As Boolean
        Dim ValueB As Double
        Dim Warning_Index As Integer

        ' Warnings 78 and 79 are separate templates that both test the same Dfix value. Each of
        ' them can fire on its own.
        Warning_Index = 78
        ValueB = TB.Dfix
        Result = STW(Warning_Index).CompareToValue(STW(Warning_Index), ValueB)
        If Result = True Then
            STW(Warning_Index).AddFromStandardWarning(W, STW(Warning_Index), DS_Index,
                                                      Windex, iST, TB_Index, "", ValueB, "")
        End If

        Warning_Index = 79
        ValueB = TB.Dfix
        Result = STW(Warning_Index).CompareToValue(STW(Warning_Index), ValueB)
        If Result = True Then
            STW(Warning_Index).AddFromStandardWarning(W, STW(Warning_Index), DS_Index,
                                                      Windex, iST, TB_Index, "", ValueB, "")
        End If
        ' The safety factor and allowable-load checks only run when the caller enables them.
        ' Temporary tiebacks use templates 80 and 82, and permanent tiebacks use 81 and 83, so
        ' each type can have its own limits.
        If CheckServiceAnalysisOptionsB Then
            If IsPermanentB = False Then
                Warning_Index = 80
                ValueB = TB.FSgeo
                Result = STW(Warning_Index).CompareToValue(STW(Warning_Index), ValueB)
                If Result = True Then
                    STW(Warning_Index).AddFromStandardWarning(W, STW(Warning_Index), DS_Index,
                                                              Windex, iST, TB_Index, "", ValueB, "")
                End If

                Warning_Index = 82
                ValueB = TB.AllSTR
                Result = STW(Warning_Index).CompareToValue(STW(Warning_Index), ValueB)
                If Result = True Then
                    STW(Warning_Index).AddFromStandardWarning(W, STW(Warning_Index), DS_Index,
                                                              Windex, iST, TB_Index, "", ValueB, "")
                End If
            Else
                Warning_Index = 81
                ValueB = TB.FSgeo
                Result = STW(Warning_Index).CompareToValue(STW(Warning_Index), ValueB)
                If Result = True Then
                    STW(Warning_Index).AddFromStandardWarning(W, STW(Warning_Index), DS_Index,
                                                              Windex, iST, TB_Index, "", ValueB, "")
                End If

                Warning_Index = 83
                ValueB = TB.AllSTR
                Result = STW(Warning_Index).CompareToValue(STW(Warning_Index), ValueB)
                If Result = True Then
                    STW(Warning_Index).AddFromStandardWarning(W, STW(Warning_Index), DS_Index,
                                                              Windex, iST, TB_Index, "", ValueB, "")
                End If
            End If
        End If


    End Sub

#End Region

#Region "ADDITIONAL WARNINGS"

    ''' <summary>
    ''' Adds warning 84 for each support whose free length Lfree is shorter than the minimum that
    ''' MinLengthTiebackSupports computes for it.
    ''' </summary>
    Public Sub Warnings_TiebackSupportsLfree(ByRef DS As MOD_DesignSectionClass.DesignSection,
                         ByRef DS_Index As Integer, ByRef W As List(Of Warning),
                         ByRef STW() As Warning, ByRef SL() As Soil, ByRef MyB As MOD_BoringClass.Boring,
                         ByRef P3 As MOD_3D_Project.Project3D_Deep)
        Dim i, n, WarningIndex As Integer
        Dim Value As Double
        Dim ValueRec As String
        Dim Lmin() As Double

        ' If the minimum-length calculation throws, Lmin may stay unset. GetUpperBound below would
        ' then throw too, and that second Catch ends the method without adding any warnings.
        Try
            Call DS.MinLengthTiebackSupports(SL, MyB, Lmin, DS.UseCustomLineMode, P3)
        Catch ex As Exception

        End Try
        Try
            n = Lmin.GetUpperBound(0)
            ' Lmin is read with the same index as DS.Supports. A value of zero or less means no
            ' minimum applies, and that support is skipped.
            For i = 0 To n
                If Lmin(i) > 0 Then
                    If DS.Supports(i).Lfree < Lmin(i) Then
                        WarningIndex = 84
                        ' The current value is rounded to 3 decimals. For example, an Lfree of
                        ' 4.56789 is reported as 4.568.
                        Value = Math.Round(DS.Supports(i).Lfree, 3)
                        ValueRec = ". Support at El. " & Math.Round(DS.Supports(i).Z, 3) & " " & P3.GeneralInfo.UnitL
                        STW(WarningIndex).AddFromStandardWarning(W, STW(WarningIndex), DS_Index,
                                                                 DS.Supports(i).WallIndex, -1, i, ValueRec,
                                                                 Value, ValueRec)
                        ' This relies on AddFromStandardWarning having just appended to W. The
                        ' description text in ValueRec is then replaced by the required minimum,
                        ' as an unrounded string.
                        W(W.Count - 1).ValueRec = CStr(Lmin(i))
                    End If
                End If
            Next
        Catch ex As Exception

        End Try


    End Sub

    ''' <summary>
    ''' For each tieback with a negative WallIndexEnd, compares the geotechnical and structural
    ''' ultimate pullout for every stage in which the support is active. Warning 94 is added when
    ''' the geotechnical value is larger.
    ''' </summary>
    Public Sub Warnings_TiebackSupportsLGEO_vs_STR(ByRef DS As MOD_DesignSectionClass.DesignSection,
                         ByRef DS_Index As Integer, ByRef W As List(Of Warning),
                         ByRef STW() As Warning, ByRef MyI As MODprojectInfo.ProjectInformation)
        Dim i, WarningIndex, j As Integer
        Dim Value As Double
        Dim ValueRec As String

        Try

            For i = 0 To DS.Supports.Count - 1
                If DS.Supports(i).Type = SupportType.Tieback And
                    DS.Supports(i).WallIndexEnd < 0 Then
                    ' Stage index j covers the bounds of IsActive, and PultGEO and PultSTR are
                    ' read at the same index. The stage appears only in the description text,
                    ' because nST is passed as -1.
                    For j = 0 To DS.Supports(i).IsActive.GetUpperBound(0)
                        If DS.Supports(i).IsActive(j) Then
                            ' Example: PultGEO 250.1234 against PultSTR 240 raises the warning
                            ' with a current value of 250.123. The overwrite below then sets
                            ' ValueRec to "250.1234".
                            If DS.Supports(i).PultGEO(j) > DS.Supports(i).PultSTR(j) Then
                                WarningIndex = 94
                                Value = Math.Round(DS.Supports(i).PultGEO(j), 3)
                                ValueRec = ". Support at El. " & Math.Round(DS.Supports(i).Z, 3) & " " & MyI.UnitL &
                                    ", stage " & j
                                STW(WarningIndex).AddFromStandardWarning(W, STW(WarningIndex), DS_Index,
                                                                             DS.Supports(i).WallIndex, -1, i, ValueRec,
                                                                             Value, ValueRec)
                                W(W.Count - 1).ValueRec = CStr(DS.Supports(i).PultGEO(j))
                            End If
                        End If
                    Next
                End If
            Next
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Only runs for axisymmetric sections. It picks one hoop check based on the wall type, then
    ''' checks the buckling safety factor for each stage. This method has no Try, so its exceptions
    ''' reach the caller.
    ''' </summary>
    Public Sub Warnings_Axisymmetric(ByRef DS As MOD_DesignSectionClass.DesignSection,
                         ByRef DS_Index As Integer, ByRef W As List(Of Warning),
                         ByRef STW() As Warning, ByRef P3 As MOD_3D_Project.Project3D_Deep)
        If DS.ShapeType <> ShapeType.Axisymmetric Then Exit Sub
        Dim WallIndex, WarningIndex, Windex, i As Integer
        Dim Value As Double
        Dim ValueRec As String
        Dim MySS As MOD_SheetSlurryClass.SheetSlurry

        WallIndex = 0
        ' Wall types 0 and 1 are the types the message names as sheet pile or soldier pile. For
        ' these, a negative minimum hoop value raises warning 95. For any other wall type, a
        ' positive maximum hoop value raises warning 96 instead.
        If DS.GetWallSection(0, P3).WallType <= 1 Then
            Value = DS.Staging(0).Wres.HoopMinAll
            If Value < 0 Then
                WarningIndex = 95
                ValueRec = "Wall type cannot resist axisymmetric compression (Sheet pile or soldier pile)"
                STW(WarningIndex).AddFromStandardWarning(W, STW(WarningIndex), DS_Index,
                                                                                nWall:=0, nST:=-1,
                                                                                Index:=WallIndex,
                                                                                AdditionalDescription:=ValueRec,
                                                                                CurrentVal:=Value,
                                                                                AdditionalTitle:="")
                ' Replaces the last entry's ValueRec with advice text. This assumes the warning
                ' added just above is the last item in W.
                W(W.Count - 1).ValueRec = "Change wall type, or inspect if tension is acceptable for base wall"
            End If
        Else
            Value = DS.Staging(0).Wres.HoopMaxALL
            WarningIndex = 96
            If Value > 0 Then
                ValueRec = "Wall experiences axisymmetric hoop tension (may be acceptable). Please inspect."
                STW(WarningIndex).AddFromStandardWarning(W, STW(WarningIndex), DS_Index,
                                                           nWall:=0,
                                                           nST:=-1,
                                                           Index:=WallIndex,
                                                           AdditionalDescription:=ValueRec,
                                                           CurrentVal:=Value,
                                                           AdditionalTitle:="")
                W(W.Count - 1).ValueRec = "Change wall type, or inspect if compression is acceptable for base wall"
            End If
        End If
        ' The buckling check runs only on stages where the base wall is active and a buckling hoop
        ' safety factor exists. The limit comes from the template's own ValueRec; the message text
        ' about 6 is fixed and does not read that limit.
        For i = 0 To DS.GetNumberOfStages
            If DS.Staging(0).S(i).BaseWallIsActive Then
                If DS.Staging(0).S(i).HasFS_Buckling_Hoop Then
                    Value = DS.Staging(0).S(i).FS_BucklingHoop
                    WarningIndex = 97
                    If STW(WarningIndex).ValueRec > Value Then
                        ValueRec = "Wall safety factor against axisymmetric buckling hoop is smaller than 6 (may be acceptable) on stage " & i & ". Please inspect."
                        ' For this warning, Index and nST are both the stage number. The current
                        ' value is rounded to 3 decimals.
                        STW(WarningIndex).AddFromStandardWarning(W, STW(WarningIndex), DS_Index,
                                                           nWall:=0,
                                                           nST:=i,
                                                           Index:=i,
                                                           AdditionalDescription:=ValueRec, CurrentVal:=Math.Round(Value, 3), AdditionalTitle:="")
                        W(W.Count - 1).ValueRec = "Change wall type, increase wall thickness. Please inspect."
                    End If
                End If
            End If
        Next
    End Sub

#End Region

#Region "DISPLAY WARNINGS"
    ''' <summary>
    ''' Fills the tree view with one top-level node per design section and one child node per
    ''' warning, numbered from 0. The section nodes are reached by index i, so the tree view must
    ''' have no nodes before the call.
    ''' </summary>
    Public Sub WarningsToTreeView(ByRef DS() As MOD_DesignSectionClass.DesignSection, ByRef e As TreeView)
        Dim i, j, mm As Integer
        Dim text As String
        Try
            For i = 0 To DS.GetUpperBound(0)
                e.Nodes.Add("DS: " & DS(i).Name)
                e.Nodes(i).ImageIndex = 0
                e.Nodes(i).SelectedImageIndex = 0

                mm = DS(i).MyWarnings.Count - 1
                If mm >= 0 Then
                    For j = 0 To mm
                        text = CStr(j) & ": " & DS(i).MyWarnings(j).Subject
                        ' The stage is added to the text only when StageNo is zero or more.
                        ' Warnings stored with stage -1 show the subject alone.
                        If DS(i).MyWarnings(j).StageNo >= 0 Then
                            text = CStr(j) & ": " & DS(i).MyWarnings(j).Subject & ", Stage: " & CStr(DS(i).MyWarnings(j).StageNo)
                        End If
                        e.Nodes(i).Nodes.Add(text)
                        ' Image 2 marks resolved warnings. Unresolved warnings use image 1 when
                        ' vital and image 3 otherwise. Section nodes use image 0.
                        If DS(i).MyWarnings(j).IsResolved = False Then
                            If DS(i).MyWarnings(j).Vital Then
                                e.Nodes(i).Nodes(j).ImageIndex = 1
                                e.Nodes(i).Nodes(j).SelectedImageIndex = 1
                            Else
                                e.Nodes(i).Nodes(j).ImageIndex = 3
                                e.Nodes(i).Nodes(j).SelectedImageIndex = 3
                            End If

                        Else
                            e.Nodes(i).Nodes(j).ImageIndex = 2
                            e.Nodes(i).Nodes(j).SelectedImageIndex = 2
                        End If

                    Next
                End If

            Next
        Catch ex As Exception

        End Try

    End Sub

#End Region

End Module
