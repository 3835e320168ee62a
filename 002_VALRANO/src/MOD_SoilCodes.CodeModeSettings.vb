' Applies a selected code mode to an array of design sections, with each section made of staged
' left-wall and optional right-wall stages. CodeModeCanBeApplied checks how the sections are
' linked. PassCodeSettings can first generate soil-code case sections from section 0, then pushes
' the structural code indexes to every section and to the project's tiebacks.
' PassStructuralCodeSettings also calls SetOtherCodeSettings, whose Pass* methods copy each
' preference only when its Has/Preferred flag is set. ExamineDSconsistentWithCodeMode compares a
' section with this instance's code indexes and collects mismatch messages. PileResistanceFactors
' holds parallel per-combination factor arrays with default values.
Partial Module MOD_SoilCodes


    Partial Public Class GeneralCodeMode




        ''' <summary>
        ''' Returns True when the mode uses no soil code, or when DS has a single section (upper
        ''' bound 0). Otherwise section 0 must be unlinked, and each later section must be linked
        ''' with LinkIndex 0. For example, with three sections where DS(2).LinkIndex = 1, the loop
        ''' reaches ii = 2 and returns False. An exception is caught silently, so the result stays
        ''' at the last value assigned, which is True unless a check had already failed.
        ''' </summary>
        Public Function CodeModeCanBeApplied(ByRef DS() As DesignSection, ByRef GC As GeneralCodeMode, ByRef ShowMessageB As Boolean) As Boolean
            CodeModeCanBeApplied = True
            Dim usescode As Boolean
            Dim ii As Integer
            Dim ua As Integer
            Dim ECHO As String
            usescode = GC.UsesSoilCode
            Try

                If usescode = False Then
                    CodeModeCanBeApplied = True
                    Exit Function
                End If

                ' A lone base section has nothing to link against, so the linking rules below
                ' cannot fail.
                If DS.GetUpperBound(0) = 0 Then
                    CodeModeCanBeApplied = True
                    Exit Function
                End If
                If DS(0).LinkToDesignSection = True Then
                    If ShowMessageB Then
                        ECHO = "This code mode cannot be fully applied because the first" & vbNewLine
                        ECHO += ("design section must not be linked to another design section.")
                        MsgBox(ECHO, vbOKOnly, "Warning: Code mode")
                    End If
                    CodeModeCanBeApplied = False
                    Exit Function
                End If
                ' Checks stop at the first offending section, so at most one warning is shown per
                ' call, and only when ShowMessageB is set.
                For ii = 1 To DS.GetUpperBound(0)
                    If DS(ii).LinkToDesignSection = False Then
                        If ShowMessageB Then
                            ECHO = "This code mode cannot be fully applied because design section " & CStr(ii) & ": " & DS(ii).Name & vbNewLine
                            ECHO += ("must be linked to the base design section (0).") & vbNewLine
                            ECHO += ("Change in local design section information dialog.")
                            MsgBox(ECHO, vbOKOnly, "Warning: Code mode")
                        End If
                        CodeModeCanBeApplied = False
                        Exit Function
                    ElseIf DS(ii).LinkIndex <> 0 Then
                        If ShowMessageB Then
                            ECHO = "This code mode cannot be fully applied because design section " & CStr(ii) & ": " & DS(ii).Name & vbNewLine
                            ECHO += ("must be linked to the base design section (0).")
                            ECHO += ("Change in local design section information dialog.")
                            MsgBox(ECHO, vbOKOnly, "Warning: Code mode")
                        End If
                        CodeModeCanBeApplied = False
                        Exit Function
                    End If

                Next
                CodeModeCanBeApplied = True

            Catch ex As Exception

            End Try
        End Function
        ''' <summary>
        ''' Case generation is offered only when DS holds just the base section, the mode uses a
        ''' soil code, and IsBasicSPW is False. With AskForNewDS False, generation runs without
        ''' asking. With AskForNewDS True, it runs only when the user answers Yes.
        ''' </summary>
        Public Sub PassCodeSettings(ByRef DS() As DesignSection, ByRef AskForNewDS As Boolean, ByRef GC As GeneralCodeMode, ByRef P3 As Project3D_Deep)
            Dim MsgB As MsgBoxResult
            Dim Strg As String
            Dim GenerateDS As Boolean = False
            Dim ii As Integer
            ii = DS.GetUpperBound(0)
            Try
                If ii = 0 Then
                    If GC.UsesSoilCode Then
                        If IsBasicSPW = False Then
                            If AskForNewDS Then
                                Strg = "You are running the program in Fixed Code Mode, this code requires a number of ULS cases to be examined." & vbNewLine
                                Strg += ("It is recommended that you allow the program to generate all ULS cases") & vbNewLine
                                Strg += "for Code: " & SoilCodes(GC.CodeIndex_Soil).Name & vbNewLine
                                Strg += ("Would you like to generate all the related design sections automatically?")
                                MsgB = MsgBox(Strg, vbYesNo, "Warning: Recommendation")
                                If MsgB = vbYes Then
                                    GenerateDS = True
                                End If
                            Else
                                GenerateDS = True
                            End If
                            If GenerateDS Then
                                ' Builds the soil-code cases from base section 0 using the soil
                                ' code chosen in GC. DS is passed ByRef, so the called routine can
                                ' change the array that the following step walks.
                                GenerateAllSoilCodeCases(DS, 0, GC.CodeIndex_Soil, P3)
                            End If
                        End If
                    End If
                End If
                ' Runs after any case generation, so every section in DS at that point receives
                ' the structural settings, whether or not cases were generated.
                PassStructuralCodeSettingsToAllDS(GC, DS, P3)
            Catch ex As Exception

            End Try
        End Sub
        ''' <summary>
        ''' Copies the code indexes to each section first. It then derives tieback values from
        ''' section 0, whose ProjectInfo and support steel codes were just set by that loop.
        ''' </summary>
        Public Sub PassStructuralCodeSettingsToAllDS(ByRef GC As GeneralCodeMode, ByRef DS() As DesignSection, ByRef P3 As Project3D_Deep)
            Dim i As Integer
            Dim CR As Double

            Try
                For i = 0 To DS.GetUpperBound(0)
                    Call PassStructuralCodeSettings(GC, DS(i))
                Next
            Catch ex As Exception

            End Try

            'default settings if not specified in code
            CR = 120
            ' The threshold is 120 scaled by the ratio of UnitConvert(0).E to the entry for the
            ' project's unit system (UnitSystem - 1). With UnitSystem = 1 the ratio is 1 and CR
            ' stays 120.
            CR *= UnitConvert(0).E / UnitConvert(DS(0).ProjectInfo.UnitSystem - 1).E

            'pass code strength values to tiebacks

            Try
                ' Each tieback gets the geotechnical factor from GC. Its allowable steel value
                ' comes from the ALL support steel code, switching to RtbFULT when the tieback's
                ' Fy exceeds CR.
                For i = 0 To P3.Tiebacks.GetUpperBound(0)
                    P3.Tiebacks(i).FSgeo = GC.FS_GEO
                    P3.Tiebacks(i).AllSTR = SteelCodes(DS(0).MySupportSteelCodeALL).Rtb
                    If P3.Tiebacks(i).Fy > CR Then P3.Tiebacks(i).AllSTR = SteelCodes(DS(0).MySupportSteelCodeALL).RtbFULT
                    ' Fmax uses the ULT support steel code's Rtb. Fall uses the allowable value
                    ' picked just above. Both are rounded to 2 decimals.
                    P3.Tiebacks(i).Fmax = Math.Round(TiebackFmax(P3.Tiebacks(i), DS(0).ProjectInfo, SteelCodes(DS(0).MySupportSteelCodeULT).Rtb), 2)
                    P3.Tiebacks(i).Fall = Math.Round(TiebackFmax(P3.Tiebacks(i), DS(0).ProjectInfo, P3.Tiebacks(i).AllSTR), 2)
                Next
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' The wall steel index is written to both SteelCodeIndex and MySteelCode, which are the
        ''' two fields ExamineDSconsistentWithCodeMode checks separately.
        ''' </summary>
        Public Sub PassStructuralCodeSettings(ByRef GC As GeneralCodeMode, ByRef DS As DesignSection)
            DS.SteelCodeIndex = GC.CodeIndex_Wall_STEEL
            DS.MySteelCode = GC.CodeIndex_Wall_STEEL
            DS.ConcCodeIndex = GC.CodeIndex_Wall_CONC
            DS.TimberCodeIndex = GC.CodeIndex_Timber
            DS.MySupportConcCodeALL = GC.CodeIndex_SupportALL_CONC
            DS.MySupportConcCodeULT = GC.CodeIndex_SupportULT_CONC

            DS.MySupportSteelCodeALL = GC.CodeIndex_SupportALL_STEEL
            DS.MySupportSteelCodeULT = GC.CodeIndex_SupportULT_STEEL
            DS.UseServiceConcreteCodeIfApplicable = GC.ApplyConcreteServiceCodeB
            Dim ii As Integer
            Dim nstg As Integer

            Try
                nstg = DS.GetNumberOfStages
                ' Crack widths always come from the ALL support concrete code, which is also the
                ' code ExamineDSconsistentWithCodeMode compares them with.
                DS.Crack_AllowWidth_LongTerm = ConcreteCodes(GC.CodeIndex_SupportALL_CONC).Crack_AllowWidth_LongTerm
                DS.Crack_AllowWidth_ShortTerm = ConcreteCodes(GC.CodeIndex_SupportALL_CONC).Crack_AllowWidth_ShortTerm
                Dim Scindex As Integer
                Dim Scase As Integer
                ' Each left-wall stage first gets GC.FS_ULTservice as its wall factor. It is
                ' replaced by the soil code case's F_Wall when the stage uses a soil code whose
                ' case has UseWallFS set. For example, with FS_ULTservice = 1.0 and a case F_Wall
                ' of 1.2, the stage ends with 1.2.
                For ii = 0 To DS.GetNumberOfStages
                    DS.Staging(0).S(ii).UseWallFS = True
                    DS.Staging(0).S(ii).FS_STR_Wall = GC.FS_ULTservice
                    If DS.Staging(0).S(ii).SoilCode_Use Then
                        Scindex = DS.Staging(0).S(ii).SoilCode_Index
                        Scase = DS.Staging(0).S(ii).SoilCode_Case
                        If SoilCodes(Scindex).S(Scase).UseWallFS Then
                            DS.Staging(0).S(ii).UseWallFS = True
                            DS.Staging(0).S(ii).FS_STR_Wall = SoilCodes(Scindex).S(Scase).F_Wall
                        End If
                    End If

                    DS.Staging(0).S(ii).Use_UserTiebackGEOFS = True
                    DS.Staging(0).S(ii).FS_TiebackGEO = GC.FS_GEO
                    ' Right-wall stages copy the left-wall factor at the same stage index, so both
                    ' walls of a stage share one wall factor.
                    If DS.UseRightWall Then
                        DS.Staging(1).S(ii).UseWallFS = True
                        DS.Staging(1).S(ii).FS_STR_Wall = DS.Staging(0).S(ii).FS_STR_Wall
                        DS.Staging(1).S(ii).Use_UserTiebackGEOFS = True
                        DS.Staging(1).S(ii).FS_TiebackGEO = GC.FS_GEO
                    End If
                Next

            Catch ex As Exception

            End Try
            ' Runs outside the Try, so the size standard and the other preferences are still
            ' applied if the stage loop throws.
            DS.SizeStandard = GC.Members_DES
            Call SetOtherCodeSettings(GC, DS)


        End Sub
        ''' <summary>
        ''' Compares the section with this instance's code fields, not with a passed mode. It
        ''' returns True if any check differs and appends one line per failed group to tempECHO, in
        ''' Italian when LangNumber is 1. tempECHO is only appended to and never cleared, so callers
        ''' can gather messages from several sections.
        ''' </summary>
        Public Function ExamineDSconsistentWithCodeMode(ByRef DS As DesignSection, ByRef tempECHO As String) As Boolean

            Dim ECHO

            ExamineDSconsistentWithCodeMode = False

            'SS
            If DS.SteelCodeIndex <> CodeIndex_Wall_STEEL Then
                ECHO = "General structural steel code for wall must be changed to " & SteelCodes(CodeIndex_Wall_STEEL).Name & vbNewLine
                If LangNumber = 1 Then
                    ECHO = "La normativa per la verifica delle sezioni in acciaio deve essere modificata in " & SteelCodes(CodeIndex_Wall_STEEL).Name & vbNewLine
                End If
                ExamineDSconsistentWithCodeMode = True
            End If
            ' Both steel fields share one message variable, so when both differ only a single
            ' steel line is appended.
            If DS.MySteelCode <> CodeIndex_Wall_STEEL Then
                ECHO = "General structural steel code for wall must be changed to " & SteelCodes(CodeIndex_Wall_STEEL).Name & vbNewLine
                If LangNumber = 1 Then
                    ECHO = "La normativa per le verifiche  delle sezioni in acciao deve essere modificata in " & SteelCodes(CodeIndex_Wall_STEEL).Name & vbNewLine
                End If
                ExamineDSconsistentWithCodeMode = True
            End If
            If ECHO <> "" Then
                tempECHO &= ECHO
            End If
            ECHO = ""

            'CC
            If DS.ConcCodeIndex <> CodeIndex_Wall_CONC Then
                ECHO = "Concrete structural code for wall must be changed to " &
                    ConcreteCodes(CodeIndex_Wall_CONC).Name & vbNewLine

                If LangNumber = 1 Then
                    ECHO = "La normativa per le verifiche  delle sezioni in cls deve essere modificata in  " &
                    ConcreteCodes(CodeIndex_Wall_CONC).Name & vbNewLine
                End If
                ExamineDSconsistentWithCodeMode = True
            End If
            If ECHO <> "" Then
                tempECHO &= ECHO
            End If
            ECHO = ""
            If DS.MySupportConcCodeALL <> CodeIndex_SupportALL_CONC Then
                ECHO = "Concrete structural code for supports must be changed to " &
                    ConcreteCodes(CodeIndex_SupportALL_CONC).Name & vbNewLine

                If LangNumber = 1 Then
                    ECHO = "La normativa per le verifiche  dei supporti in cls deve essere modificata in " &
                    ConcreteCodes(CodeIndex_SupportALL_CONC).Name & vbNewLine
                End If
                ExamineDSconsistentWithCodeMode = True
            End If
            ' This check writes the same variable as the ALL check before it without appending in
            ' between. When both differ, only the ULT message reaches tempECHO.
            If DS.MySupportConcCodeULT <> CodeIndex_SupportULT_CONC Then
                ECHO = "Concrete structural code for supports must be changed to " &
                    ConcreteCodes(CodeIndex_SupportULT_CONC).Name & vbNewLine

                If LangNumber = 1 Then
                    ECHO = "La normativa per le verifiche  dei supporti in cls deve essere modificata in " &
                    ConcreteCodes(CodeIndex_SupportULT_CONC).Name & vbNewLine
                End If
                ExamineDSconsistentWithCodeMode = True
            End If
            If ECHO <> "" Then
                tempECHO &= ECHO
            End If
            ECHO = ""
            If DS.MySupportSteelCodeALL <> CodeIndex_SupportALL_STEEL Then
                ECHO = "Design capacity structural steel code for supports must be changed to " & SteelCodes(CodeIndex_SupportALL_STEEL).Name & vbNewLine
                If LangNumber = 1 Then
                    ECHO = "La normativa per le verifiche  dei supporti in acciaio deve essere modificata in " & SteelCodes(CodeIndex_SupportALL_STEEL).Name & vbNewLine
                End If
                ExamineDSconsistentWithCodeMode = True
            End If
            If ECHO <> "" Then
                tempECHO &= ECHO
            End If
            ECHO = ""
            If DS.MySupportSteelCodeULT <> CodeIndex_SupportULT_STEEL Then
                ECHO = "Ultimate capacity structural steel code for supports must be changed to " & SteelCodes(CodeIndex_SupportULT_STEEL).Name & vbNewLine
                If LangNumber = 1 Then
                    ECHO = "La normativa per le verifiche  dei supporti in acciaio deve essere modificata in " & SteelCodes(CodeIndex_SupportULT_STEEL).Name & vbNewLine
                End If
                ExamineDSconsistentWithCodeMode = True
            End If
            If ECHO <> "" Then
                tempECHO &= ECHO
            End If
            ECHO = ""

            If DS.UseServiceConcreteCodeIfApplicable <> ApplyConcreteServiceCodeB Then
                ECHO = "Design code for concrete requires that serviceability limits (cracking) are evaluated." & vbNewLine
                If LangNumber = 1 Then
                    ECHO = "La normativa prevede la verifica a fessurazione degli elementi in cls." & vbNewLine
                End If
                ExamineDSconsistentWithCodeMode = True
            End If
            If ECHO <> "" Then
                tempECHO &= ECHO
            End If


            Dim i As Integer
            Dim j As Integer
            Dim nstg As Integer

            Try

                nstg = DS.GetNumberOfStages
                ECHO = ""
                ' The expected crack widths come from the ALL support concrete code, matching what
                ' PassStructuralCodeSettings writes.
                If DS.Crack_AllowWidth_LongTerm <> ConcreteCodes(CodeIndex_SupportALL_CONC).Crack_AllowWidth_LongTerm Then
                    ECHO = "Design code for concrete has different allowable long term crack width." & vbNewLine
                    If LangNumber = 1 Then
                        ECHO = "La normativa per le verifiche a fessurazione prevede parametri a lungo termine non congruenti con la normativa corrente." & vbNewLine
                    End If
                    ExamineDSconsistentWithCodeMode = True

                End If
                If ECHO <> "" Then
                    tempECHO &= ECHO
                End If
                ECHO = ""
                If DS.Crack_AllowWidth_ShortTerm <> ConcreteCodes(CodeIndex_SupportALL_CONC).Crack_AllowWidth_ShortTerm Then
                    ECHO = "Design code for concrete has different allowable short term crack width." & vbNewLine
                    If LangNumber = 1 Then
                        ECHO = "La normativa per le verifiche a fessurazione prevede parametri a breve termine non congruenti con la normativa corrente." & vbNewLine
                    End If
                    ExamineDSconsistentWithCodeMode = True
                End If
                If ECHO <> "" Then
                    tempECHO &= ECHO
                End If

                ' FS starts False, so the wall safety factor message is added at most once per
                ' call, however many stages differ.
                Dim FS As Boolean

                For i = 0 To DS.GetNumberOfStages
                    ECHO = ""
                    ' The expected wall factor is computed as in PassStructuralCodeSettings: the
                    ' case F_Wall when the stage uses a soil code whose case sets UseWallFS,
                    ' otherwise FS_ULTservice. The message always quotes FS_ULTservice, even when
                    ' the case value was the one expected.
                    Dim useCaseFS As Boolean = DS.Staging(0).S(i).SoilCode_Use AndAlso SoilCodes(DS.Staging(0).S(i).SoilCode_Index).S(DS.Staging(0).S(i).SoilCode_Case).UseWallFS
                    If DS.Staging(0).S(i).FS_STR_Wall <> If(useCaseFS, SoilCodes(DS.Staging(0).S(i).SoilCode_Index).S(DS.Staging(0).S(i).SoilCode_Case).F_Wall, FS_ULTservice) Then
                        If FS = False Then
                            ECHO = "This design standard requires a different wall safety factor for ultimate capacities = " & FS_ULTservice & vbNewLine
                            If LangNumber = 1 Then
                                ECHO = "La normativa per le verifiche richiede un diverso fattore di sicurezza relativo alla paratia = " & FS_ULTservice & vbNewLine
                            End If
                            FS = True
                            ExamineDSconsistentWithCodeMode = True
                        End If
                    End If
                    If ECHO <> "" Then
                        tempECHO &= ECHO
                    End If


                Next

            Catch ex As Exception

            End Try


        End Function

        ''' <summary>
        ''' Fills C with one fixed set of preferences. Each value only takes effect through the
        ''' matching Pass* method, and most of them only when their Has flag is True.
        ''' </summary>
        Private Sub SetCNCodeModeProp(ByRef C As GeneralCodeMode)


            Dim basmet As BasalFSmethod
            C.HasPreferredNetWaterMethod = True
            C.UseNetWaterMethod = False
            C.HasPreferredSlopeMethod = True
            C.PreferredSlopeMethod = 4                     'Bishop circular
            C.PrefferdBasalCircularMethod = 4
            C.PreferredSlope_IncudeTiebackShear = True     'include tieback shear
            C.PreferredSlope_IncludeTiebackForceInWallSlice = True
            C.PreferredSlope_AdjustTiebackShear = True     'user defined calculation of tieback shear
            C.PreferredSlope_TiebackAdjustFactor = 0.5    'limiting shear
            C.PreferredSlope_IgnoreTBatWall = True
            ' The list is cleared first so repeated calls do not pile up entries. It ends with two
            ' methods, using equations 1 and 2.
            basmet = New BasalFSmethod(0)
            basmet.BasalFS_equation = 1
            C.PreferredBasalStabMethods.Clear()
            C.PreferredBasalStabMethods.Add(basmet)
            basmet = New BasalFSmethod(0)
            basmet.BasalFS_equation = 2
            C.PreferredBasalStabMethods.Add(basmet)
            C.HasPreferredSurchargeMethod = True
            C.PreferredSurchargeMethod = 1
            ' This value is stored but not read by SetSurchargeMethod, which passes only
            ' PreferredSurchargeMethod.
            C.PreferredSurchargeDist = 45
            C.HasPreferredMethodWedge = True
            C.PreferredWedgeMethod = 0                     'Limit equilibrium
            C.PreferredWedgeUseDistributionAngle = True
            C.PreferredWedgeDistributionAngle = 45
            C.HasPreferredUndrainedState = True
            C.PreferredUndrainedState = 3
            ' PassTBstiffnessMethod turns this flag directly into the section's
            ' UseCNmethodForSupportStiffness.
            C.HasPreferredCNMethodTBstiffness = True


        End Sub
        ''' <summary>
        ''' Calls every preference transfer on GC for the one section. Only the first slope search
        ''' entry, SlopeSR(0), is updated.
        ''' </summary>
        Public Sub SetOtherCodeSettings(ByRef GC As GeneralCodeMode, ByRef DS As DesignSection)

            Call GC.SetSurchargeMethod(DS)
            Call GC.PassTBstiffnessMethod(DS)
            Call GC.PassPreferredWaterMethod(DS)
            Call GC.PassSlopeMethods(DS.SlopeSR(0))
            Call GC.PassBasalMethods(DS)
            Call GC.PassUndrainedState(DS)
            Call GC.PassWedgeAnalysis(DS)

        End Sub

        Public Sub SetSurchargeMethod(ByRef DS As DesignSection)
            If HasPreferredSurchargeMethod Then
                DS.OptUseDistributionSurchargeApproachLEM = PreferredSurchargeMethod
            End If
        End Sub
        ''' <summary>
        ''' Unlike the other Pass methods, this writes in both cases, so a mode without the
        ''' preference actively switches the CN stiffness method off.
        ''' </summary>
        Public Sub PassTBstiffnessMethod(ByRef DS As DesignSection)
            If HasPreferredCNMethodTBstiffness Then
                DS.UseCNmethodForSupportStiffness = True
            Else
                DS.UseCNmethodForSupportStiffness = False
            End If
        End Sub

        ''' <summary>
        ''' The section overload visits stages 0 through GetNumberOfStages on the left wall, and on
        ''' the right wall only when UseRightWall is set. The same pattern is used by the basal,
        ''' undrained and wedge overloads.
        ''' </summary>
        Public Sub PassPreferredWaterMethod(ByRef DS As DesignSection)
            Dim i As Integer
            Dim ub As Integer

            ub = DS.GetNumberOfStages
            For i = 0 To ub

                Call PassPreferredWaterMethod(DS.Staging(0).S(i))
            Next
            If DS.UseRightWall Then
                For i = 0 To DS.GetNumberOfStages
                    Call PassPreferredWaterMethod(DS.Staging(1).S(i))
                Next
            End If
        End Sub
        ''' <summary>
        ''' Without a preferred method the stage keeps its current net water setting.
        ''' </summary>
        Public Sub PassPreferredWaterMethod(ByRef ST As Stage)
            If HasPreferredNetWaterMethod Then
                ST.UseNetWaterForceMethod = UseNetWaterMethod
            End If
        End Sub



        ''' <summary>
        ''' The type and tieback options are controlled separately. With SetCNCodeModeProp values
        ''' this gives type 4, higher base shear from tiebacks, tiebacks ignored at the wall, and a
        ''' tieback shear factor of 0.5.
        ''' </summary>
        Public Sub PassSlopeMethods(ByRef SL As SlopeSearch)

            If HasPreferredSlopeMethod Then
                SL.Type = PreferredSlopeMethod
            End If

            If PreferredSlope_IncudeTiebackShear Then
                SL.Option_IncreaseBaseShearDueToTiebacks = True
                SL.IgnoreTiebackNormalAtWall = PreferredSlope_IgnoreTBatWall
            End If


            ' A factor of 0 means "no preference", so the search's existing factor setting is left
            ' untouched.
            If PreferredSlope_TiebackAdjustFactor <> 0 Then
                SL.UseFactorForTiebackShear = True
                SL.FactorTiebackShear = PreferredSlope_TiebackAdjustFactor
            End If

        End Sub

        Public Sub PassBasalMethods(ByRef DS As DesignSection)
            Dim i As Integer
            Dim ub As Integer

            ub = DS.GetNumberOfStages
            For i = 0 To ub

                Call PassBasalMethods(DS.Staging(0).S(i))
            Next
            If DS.UseRightWall Then
                For i = 0 To DS.GetNumberOfStages
                    Call PassBasalMethods(DS.Staging(1).S(i))
                Next
            End If

        End Sub
        ''' <summary>
        ''' An empty preferred list leaves the stage's basal methods and circular slope method
        ''' unchanged. Otherwise the stage's list is replaced, not merged.
        ''' </summary>
        Public Sub PassBasalMethods(ByRef ST As Stage)
            If PreferredBasalStabMethods.Count > 0 Then
                ST.BasalFS_Methods.Clear()
                ST.BasalFS_Methods.AddRange(PreferredBasalStabMethods)
                ST.CircularFS_SlopeMethod = PrefferdBasalCircularMethod
            End If

        End Sub

        ''' <summary>
        ''' The flag is tested here and again in the stage overload, so calling the stage overload
        ''' directly also respects it.
        ''' </summary>
        Public Sub PassUndrainedState(ByRef DS As DesignSection)
            If HasPreferredUndrainedState Then
                Dim i As Integer
                Dim ub As Integer

                ub = DS.GetNumberOfStages
                For i = 0 To ub

                    Call PassUndrainedState(DS.Staging(0).S(i))
                Next
                If DS.UseRightWall Then
                    For i = 0 To DS.GetNumberOfStages
                        Call PassUndrainedState(DS.Staging(1).S(i))
                    Next
                End If
            End If

        End Sub

        Public Sub PassUndrainedState(ByRef ST As Stage)
            If HasPreferredUndrainedState Then
                ST.UndrainedAnalysis = PreferredUndrainedState
            End If

        End Sub
        Public Sub PassWedgeAnalysis(ByRef DS As DesignSection)

            If HasPreferredMethodWedge Then
                Dim i As Integer
                Dim ub As Integer

                ub = DS.GetNumberOfStages
                For i = 0 To ub

                    Call PassWedgeAnalysis(DS.Staging(0).S(i))
                Next
                If DS.UseRightWall Then
                    For i = 0 To DS.GetNumberOfStages
                        Call PassWedgeAnalysis(DS.Staging(1).S(i))
                    Next
                End If

            End If
        End Sub

        ''' <summary>
        ''' The analysis type, the use of the distribution angle, and the angle itself are copied
        ''' together, so a stage never mixes values from two preference sets.
        ''' </summary>
        Public Sub PassWedgeAnalysis(ByRef ST As Stage)
            If HasPreferredMethodWedge Then
                ST.WedgeSettings.WedgeAnalysisType = PreferredWedgeMethod
                ST.WedgeSettings.UseDistributionAngleActive = PreferredWedgeUseDistributionAngle
                ST.WedgeSettings.THETA = PreferredWedgeDistributionAngle
            End If

        End Sub
    End Class

    Partial Public Class PileResistanceFactors
        Public Name As String
        Public NameR() As String
        ''' <summary>
        ''' GammaB, GammaS, GammaT and GammaST run parallel to NameR: index i holds the factors of
        ''' combination NameR(i).
        ''' </summary>
        Public GammaB() As Double
        Public GammaS() As Double
        Public GammaT() As Double
        Public GammaST() As Double
        Public OptionUseSoilTypeSet As Boolean
        Public PileType As Integer
        ''' <summary>
        ''' Sizes every array to n + 1 entries (indexes 0 to n), names them from R1 upward and sets
        ''' all factors to 1. For example, n = 2 gives names R1, R2 and R3, because + is evaluated
        ''' before &amp;.
        ''' </summary>
        Public Sub New(ByVal n As Integer)
            ReDim Preserve NameR(n)
            ReDim Preserve GammaB(n)
            ReDim Preserve GammaS(n)
            ReDim Preserve GammaT(n)
            ReDim Preserve GammaST(n)

            Dim i As Integer

            Name = "Pile resistance comb"
            For i = 0 To n
                NameR(i) = "R" & i + 1
                GammaB(i) = 1
                GammaS(i) = 1
                GammaT(i) = 1
                GammaST(i) = 1
            Next
            PileType = 0 'F&M
        End Sub
    End Class

End Module
