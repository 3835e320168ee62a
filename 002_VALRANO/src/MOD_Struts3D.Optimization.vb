' Sizes the struts of a 3D excavation model, treating struts that share a section index and a
' section type as one family. OptimizeAllStruts visits each non-hydraulic strut once.
' OptimizeStruts3D picks the family member with the highest stress check and sizes it through the
' steel beam, steel pipe or timber optimizers. OptimizeFromAvailableSectionList instead tries
' every existing section and keeps the lightest one that passes. Steel results are written back
' into the shared section array, while timber results move SP_Index to another section. The other
' members keep node indices in step after a deletion, build description text and fill hydraulic
' struts with stock tubes and one hydraulic unit.
Imports VALRANO.MOD_Angles
Imports VALRANO.MOD_SteelBeams
Imports VALRANO.MOD_Strand
Imports VALRANO.MOD_Struts
Imports VALRANO.MOD_Tendons
Imports VALRANO.MOD_PilePoint
Imports VALRANO.MOD_Walls3D
Imports VALRANO.MOD_Draw2DPlan
Imports VALRANO.MOD_Loads
Imports VALRANO.MOD_Excavation
Imports VALRANO.MOD_Profiles
Imports VALRANO.MOD_GlobalVariables
Imports VALRANO.MOD_DiaphragmWall
Imports VALRANO.MOD_Soil

Partial Module MOD_Struts3D

	
	''' <summary>
	''' Strut for 3d Class
	''' </summary>
	''' <remarks></remarks>
    Partial Class Strut3DD

        '   1 = hydraulic
        '   0 = Steel
        '   2 = Timber
        '   3 = Slab


#Region "Results"

#End Region

        '################# WALER FUNCTIONS ############################
        ''' <summary>
        ''' Returns true if this waler is unique
        ''' </summary>
        ''' <param name="W"></param>
        ''' <param name="MyIndx"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Private Function IsUnique(ByRef W As List(Of Strut3DD), ByRef MyIndx As Integer) As Boolean
            ' Compares this instance's SP_Index and StrutSectionType with every other entry of W,
            ' skipping position MyIndx. The answer is False as soon as one other entry matches
            ' both values.
            IsUnique = True
            ' SP_Index and the section type are compared, as each type has its own section list.
            For i As Integer = 0 To W.Count - 1
                If i <> MyIndx Then
                    If W.Item(i).SP_Index = SP_Index And W.Item(i).StrutSectionType = StrutSectionType Then
                        IsUnique = False
                        Exit For
                    End If
                End If
            Next
        End Function

        ''' <summary>
        ''' Breaks a strut which has the same index of support into different struts
        ''' </summary>
        ''' <param name="MyIndx"></param>
        ''' <param name="W"></param>
        ''' <param name="WS"></param>
        ''' <remarks></remarks>
        Private Shared Sub ExplodeSameStrutList(ByRef MyIndx As Integer, ByRef W As List(Of Strut3DD), ByRef WS() As Strut)
            ' Gives every steel strut that shares a section with W(MyIndx) a section entry of its
            ' own, so the struts can later be sized apart.
            Dim SameIndexList() As Integer
            Dim WrefIndx As Integer
            Dim nWS As Integer
            ' WrefIndx is a section index into WS, not a position in W. The copy below reads
            ' WS(WrefIndx) for that reason.
            WrefIndx = W.Item(MyIndx).SP_Index

            ' The type argument 0 limits the family to steel struts. SameIndexList comes back
            ' Nothing when no strut matches, and the method then leaves WS and W unchanged.
            ReturnSameStrutIndex(WrefIndx, W, SameIndexList, 0)
            If SameIndexList Is Nothing Then Exit Sub
            nWS = WS.GetUpperBound(0)

            For i As Integer = 0 To SameIndexList.GetUpperBound(0)
                ' The strut at MyIndx keeps the original section, and each other member receives a
                ' new entry appended at the end of WS.
                If Not SameIndexList(i) = MyIndx Then
                    'create a new strut
                    nWS = nWS + 1
                    ReDim Preserve WS(nWS)

                    'copy from the original
                    WS(nWS) = WS(WrefIndx)
                    ' The new entry is named after its position in WS. For example, if WS held
                    ' indices 0 to 4, the first new entry becomes WS(5) and is named "S5".
                    WS(nWS).Name = "S" & nWS
                    W.Item(SameIndexList(i)).SP_Index = nWS
                End If
            Next
        End Sub
        ''' <summary>
        ''' Return a list of struts in the strut3d list which use the same strut section and type
        ''' </summary>
        ''' <param name="iStrut"></param>
        ''' <param name="W"></param>
        ''' <param name="LST"></param>
        ''' <remarks></remarks>
        Private Shared Sub ReturnSameStrutIndex(ByRef iStrut As Integer, ByRef W As List(Of Strut3DD), ByRef LST() As Integer, ByRef IsHYD As Integer)
            ' Collects, in ascending order, the positions in W whose SP_Index equals iStrut and
            ' whose StrutSectionType equals IsHYD. For example, SP_Index values 2, 5, 2 with every
            ' type 0, iStrut 2 and IsHYD 0 give LST = {0, 2}. LST is reset to Nothing first, so it
            ' stays Nothing when nothing matches. Callers must test for that before calling
            ' GetUpperBound.
            Dim n As Integer = -1
            LST = Nothing
            For j As Integer = 0 To W.Count - 1
                If W.Item(j).SP_Index = iStrut And W.Item(j).StrutSectionType = IsHYD Then
                    n = n + 1
                    ReDim Preserve LST(n)
                    LST(n) = j
                End If
            Next
        End Sub

        ''' <summary>
        ''' ON by ON OPTIMIZTION EVERYWHERE
        ''' </summary>
        ''' <param name="S3"></param>
        ''' <param name="SEC"></param>
        ''' <remarks></remarks>
        Public Shared Sub OptimizeAllStruts(ByRef S3 As List(Of Strut3DD) _
                                          , ByRef SEC() As Strut _
                                          , ByRef MyR As DEEP_Redesign _
                                          , ByRef DS As DesignSection _
                                          , ByRef P3 As Project3D_Deep)

            ' Drives the family-wise sizing: each family is sized once, through its critical
            ' member. Any exception ends the whole run and is shown to the user in a message box.
            Dim MaxS3 As Integer
            Try
                MaxS3 = S3.Count - 1
                If MaxS3 < 0 Then
                    Exit Sub
                End If
                '-------------------------------------
                Dim DONE() As Boolean
                Dim ARE_SAME(,) As Boolean
                ReDim DONE(MaxS3)
                ' ARE_SAME(a, b) is set True when strut b shares section index and type with strut
                ' a.
                ReDim ARE_SAME(MaxS3, MaxS3)
                '-------------------------------------
                Dim SameStrutIndexList() As Integer
                Dim nSameIndexList As Integer

                'figure out what strut are Same
                For ii As Integer = 0 To MaxS3
                    SameStrutIndexList = Nothing
                    ' The search always finds strut ii itself, because it is run with ii's own
                    ' index and type. The list is therefore never Nothing here, and GetUpperBound
                    ' is safe.
                    ReturnSameStrutIndex(S3.Item(ii).SP_Index, S3, SameStrutIndexList, S3.Item(ii).StrutSectionType)
                    nSameIndexList = SameStrutIndexList.GetUpperBound(0)
                    For j As Integer = 0 To nSameIndexList

                        Dim Mymember As Integer = SameStrutIndexList(j)
                        ARE_SAME(ii, Mymember) = True

                    Next

                Next
                '-------------------------------------
                
                Dim kj As Integer
                For ii = 0 To MaxS3
                    For k = 0 To MaxS3
                        ' Hydraulic struts (type 1) are never sized here. A strut already marked
                        ' DONE, on its own or as a family member, is skipped on every later pass.
                        If DONE(k) = False And S3.Item(k).StrutSectionType <> 1 Then

                            ' The strut's own position k is passed as MyIndex, so OptimizeStruts3D
                            ' rebuilds the family from S3(k).
                            S3.Item(k).OptimizeStruts3D(S3, SEC, k, DS, P3)
                            DONE(k) = True

                            ' The family is looked up again after sizing, with the strut's current
                            ' SP_Index. For timber that index may just have moved to the new
                            ' section. All struts now on it are marked done, so no family is sized
                            ' twice.
                            ReturnSameStrutIndex(S3.Item(k).SP_Index, S3, SameStrutIndexList, S3.Item(k).StrutSectionType)
                            nSameIndexList = SameStrutIndexList.GetUpperBound(0)
                            For j As Integer = 0 To nSameIndexList
                                kj = SameStrutIndexList(j)
                                DONE(kj) = True
                            Next

                        End If
                    Next
                Next
            Catch ex As Exception
                ' Any exception is reported in a message box rather than passed to the caller, and
                ' the sizing stops at the strut that failed.
                MsgBox(ex.ToString, MsgBoxStyle.OkOnly + MsgBoxStyle.OkOnly, MyProgName & ":  Error in optimization")
            End Try

        End Sub

        ''' <summary>
        ''' Optimizes the critical strut of the family of the given strut based on the keys sets in the Design Data Redesign 
        ''' </summary>
        ''' <param name="S3"></param>
        ''' <param name="MySTRS"></param>
        ''' <param name="MyIndex"></param>
        ''' <param name="DS"></param>
        ''' <param name="P3"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function OptimizeStruts3D(ByRef S3 As List(Of Strut3DD) _
                                               , ByRef MySTRS() As Strut _
                                               , ByRef MyIndex As Integer _
                                               , ByRef DS As DesignSection _
                                               , ByRef P3 As Project3D_Deep) As Boolean

            ' Returns False at once for a hydraulic strut. Otherwise it sizes the member of
            ' MyIndex's family with the largest StressCheckMax and passes that result back.
            Dim SameStrutIndexList() As Integer
            Dim nSameIndexList As Integer

            Dim iCritical As Integer
            If S3.Item(MyIndex).StrutSectionType = 1 Then Exit Function

            ReturnSameStrutIndex(S3.Item(MyIndex).SP_Index, S3, SameStrutIndexList, S3.Item(MyIndex).StrutSectionType)
            ' SameStrutIndexList always holds MyIndex itself, so the critical search gets a
            ' non-empty list.
            iCritical = ReturnCriticalStrut3D(S3, SameStrutIndexList)
            Dim CriticalStage As Integer = S3.Item(iCritical).ReturnCriticalStage

            Dim MyResult As String

            ' The steel code, the timber size standard and the redesign settings are all read from
            ' the first design section of the project.
            Dim SteelIndex As Integer = P3.DesignSections(0).SteelCodeIndex
            Dim TimberIndex As Integer = P3.DesignSections(0).SizeStandard

            ' Only the critical member is sized. A section that carries the worst-stressed member
            ' also serves the lighter members of the same family.
            Dim IsOK As Boolean = S3.Item(iCritical).OptimizeStrut3D(MySTRS, _
                                                               MyResult, _
                                                               SteelCodes(SteelIndex), _
                                                               P3.DesignSections(0).DEEP_RED, _
                                                               TimberIndex, _
                                                               DS, P3)

            If IsOK = True Then

                ' Steel sizing edits the shared entry MySTRS(SP_Index) in place, so every strut
                ' with that index already sees the new section. Timber sizing instead moves
                ' SP_Index on the critical strut, so the other family members are pointed at the
                ' same new index here.
                Select Case S3.Item(MyIndex).StrutSectionType
                    Case 1

                        'Nothing here
                    Case 2
                        If Not SameStrutIndexList Is Nothing Then
                            For ii As Integer = 0 To SameStrutIndexList.GetUpperBound(0)
                                S3.Item(SameStrutIndexList(ii)).SP_Index = S3.Item(iCritical).SP_Index
                            Next

                        End If
                End Select
            End If

            Return IsOK

        End Function


        ''' <summary>
        ''' Optimizes the gieven strut based on the keys sets in the RED_P Design Data Redesign 
        ''' </summary>
        ''' <param name="MySTRS"></param>
        ''' <param name="MyResult"></param>
        ''' <param name="MyC"></param>
        ''' <param name="RED_P"></param>
        ''' <param name="MySizeStandard"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function OptimizeStrut3D(ByRef MySTRS() As Strut _
                                        , ByRef MyResult As String _
                                        , ByRef MyC As Steel_Code _
                                        , ByRef RED_P As DEEP_Redesign _
                                        , ByRef MySizeStandard As Integer _
                                        , ByRef DS As DesignSection _
                                        , ByRef P3 As Project3D_Deep) As Boolean
            'KEEP SAFETY FACTOR BASED ON ThE SEE WALL STAGE
            '---------------------------------------------
            Dim CriticalStage As Integer = ReturnCriticalStage()
            ' The stage with the highest stress check sets the safety factor. The overload below
            ' also sizes for the axial force of that same stage.
            Dim STR_FS As Double = 1
            STR_FS = Return_STR_SafetyFactor(CriticalStage, DS, MyC)
            ' The selection covers only the Strut and Wood section types. Any other type, or a
            ' timber sizing that fails, ends the function with its default result of False.
            Select Case StrutSectionType
                Case STStrutSectionType.Strut

                    ' RED_P.STR_KeepSame is passed for both the keep-same-depth and the
                    ' keep-within-limits flags. The D and T limits set the size range searched for
                    ' pipe sections.
                    Return OptimizeStrut3D(CriticalStage,
                                    MySTRS, MyResult,
                                    MyC,
                                    RED_P.STR_KeepSame,
                                    RED_P.STR_KeepSame,
                                    RED_P.STR_Dplus,
                                    RED_P.STR_Dminus,
                                    RED_P.STR_DPmin, RED_P.STR_DPmax, RED_P.STR_DPs, RED_P.STR_Tpmin, RED_P.STR_Tpmax, RED_P.STR_TP_DT, MySizeStandard,
                                    STR_FS, P3)
                Case STStrutSectionType.Wood

                    If OptimizeStrut3DTimber(CriticalStage, P3.TimberStrutSections(SP_Index), MyResult, MOD_TimberDesign.TimberCodes(DS.TimberCodeIndex), STR_FS, P3) Then
                        Return True
                    End If
            End Select


        End Function


#Region "ScanUpForCriticalFamily"

        'Locate the critical strut from a family of similar struts
        Public Function ReturnCriticalStrut3D(ByRef S3 As List(Of Strut3DD)) As Integer
            ' Returns the position in S3 with the largest positive StressCheckMax, or -1 when S3
            ' is Nothing or no value is above zero. maxS starts at 0 and ties go to the earliest
            ' entry. For example, checks 0.8, 1.2, 1.2 give position 1.
            Dim Omega As Integer = -1
            Dim maxS As Double
            If S3 Is Nothing Then Return Omega

            For k As Integer = 0 To S3.Count - 1
                If S3.Item(k).MySupport.StressCheckMax > maxS Then
                    Omega = k
                    maxS = S3.Item(k).MySupport.StressCheckMax
                End If
            Next

            Return Omega
        End Function
        ''' <summary>
        ''' Searches only the positions listed in LST and returns a position in S3, not an index
        ''' into LST. LST must hold at least one entry. When no listed strut has a positive check,
        ''' the result is LST(0). Ties keep the earliest listed strut.
        ''' </summary>
        Public Function ReturnCriticalStrut3D(ByRef S3 As List(Of Strut3DD) _
                                               , ByRef LST() As Integer) As Integer
            Dim Omega As Integer = LST(0)
            Dim maxS As Double
            For k As Integer = 0 To LST.GetUpperBound(0)
                If S3(LST(k)).MySupport.StressCheckMax > maxS Then
                    Omega = LST(k)
                    maxS = S3(LST(k)).MySupport.StressCheckMax
                End If
            Next

            Return Omega
        End Function


#End Region
        ''' <summary>
        ''' Serachs through all sections existing in the struts list end optimizes according to that.
        ''' An option is provided if you want the stre to be automatically selected among the ones which perform within limits and have the minimum weight.
        ''' Otherwise a popup form appears to select.
        ''' </summary>
        ''' <param name="MySTRS"></param>
        ''' <param name="MyIndex"></param>
        ''' <param name="DS"></param>
        ''' <param name="OptAutoSelect"></param>
        ''' <param name="OptimizeConnections"></param>
        ''' <param name="P3"></param>
        ''' <param name="ratMaxToLimit"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function OptimizeFromAvailableSectionList(ByRef MySTRS() As Strut _
                                       , ByRef MyIndex As Integer _
                                       , ByRef DS As DesignSection _
                                       , ByRef OptAutoSelect As Boolean _
                                       , ByRef OptimizeConnections As Boolean _
                                       , ByRef P3 As Project3D_Deep _
                                       , Optional ByVal ratMaxToLimit As Double = 1.0) As Integer

            ' Tries every section in MySTRS on a working copy of this strut and returns the chosen
            ' section index, or -1. On success it also moves this strut's SP_Index, rechecks the
            ' strut and may resize its steel connections.
            Dim CriticalStage As Integer = ReturnCriticalStage()
            Dim FS As Double = 1

            Dim Wline As New Strut3DD
            ' Wline is a separate Strut3DD that takes the trial sections. This instance's own
            ' results stay untouched until a section has been chosen.
            CopyTo(Wline, True)

            Dim n As Integer = MySTRS.GetUpperBound(0)
            Dim StressCheck() As Double
            Dim W() As Double
            ReDim StressCheck(n)
            ReDim W(n)
            Dim totalW As Double = 1.0E+30
            Dim myList() As Boolean
            Dim ChoseIndx As Integer = -1
            ReDim myList(n)

            Dim recheck As Boolean
            Dim criticalIndx As Integer
            ' The section type is captured before any change. The connection step later compares
            ' the chosen section's type against it.
            Dim OriginalType As Integer = MySTRS(SP_Index).BM.Type

            'we loop thru all possible struts
            For i As Integer = 0 To n
                ' Double members count twice their single weight. This keeps a paired section from
                ' looking lighter than a single section of the same profile.
                W(i) = MySTRS(i).BM.W

                'duplicate for the purpose of Simulation
                If MySTRS(i).IsDoubleMember Then W(i) *= 2

                ' Wline's support results are reset and reloaded with this strut's forces for each
                ' trial. Each section is then checked against the same load history, not against
                ' results left over from the previous trial.
                Wline.Reset_Support_Results(IsActive.GetUpperBound(0))

                CopySupport(MySupport, Wline.MySupport, True, True, True)

                Array_Copy(MySupport.Fx, Wline.MySupport.Fx, -1)
                Array_Copy(MySupport.FxEND, Wline.MySupport.FxEND, -1)
                Array_Copy(MySupport.FxBasic, Wline.MySupport.FxBasic, -1)

                Wline.SP_Index = i
                Wline.MySupport.StressCheckMax = 0
                Wline.MySupport.StressCheckMaxSTR = 0

                Wline.PerformStructuralChecks(DS, MyIndex, P3)
                ' The governing ratio is the larger of the two stress checks. A section passes
                ' when that ratio is at most ratMaxToLimit, and the lightest passing section wins.
                ' For example, with a limit of 1.0, A (weight 50, ratio 0.9), B (40, 1.1) and C
                ' (45, 0.7) lead to C.
                StressCheck(i) = Math.Max(Wline.MySupport.StressCheckMaxSTR, Wline.MySupport.StressCheckMax)
                If StressCheck(i) <= ratMaxToLimit Then
                    myList(i) = True
                    If W(i) < totalW Then
                        ChoseIndx = i
                        totalW = W(i)
                    End If
                End If
            Next

            ' In manual mode the candidate list uses a fixed limit of 1 and leaves out zero
            ' ratios, whatever ratMaxToLimit is. When that list is empty, the automatic choice
            ' from the loop above is kept.
            If OptAutoSelect = False Then
                Dim SmallestSection As Double = 10 ^ 10
                Dim SmallIndx As Integer = -1

                Dim indxSORt() As Integer
                Dim wSort() As Double
                Dim strSort() As String
                Dim strSorted() As String

                For i As Integer = 0 To n
                    If StressCheck(i) <= 1 And StressCheck(i) > 0 Then
                        SmallIndx = SmallIndx + 1

                        ReDim Preserve indxSORt(SmallIndx)
                        ReDim Preserve wSort(SmallIndx)
                        ReDim Preserve strSort(SmallIndx)

                        indxSORt(SmallIndx) = i
                        wSort(SmallIndx) = W(i)
                        strSort(SmallIndx) = MySTRS(i).Name & ", Stress check= " & Math.Round(StressCheck(i), 3)

                    End If
                Next
                If SmallIndx >= 0 Then

                    ' The candidates are sorted by weight. indxSORt is passed along with them, so
                    ' the value the form returns can be mapped back to a section index.
                    SortListRedesignList(wSort, indxSORt, strSort, 10, DS.ProjectInfo, strSorted, True)

                    Dim MSG As String = "Select section from existing struts for 3D Strut: " & Name

                    Dim myform As New FRM_OptimizeSlabsSelect(indxSORt, wSort, strSorted, MyIndex, MSG)
                    ' MyVAL is a position in the sorted list, and indxSORt turns it back into an
                    ' index into MySTRS.
                    ChoseIndx = indxSORt(myform.MyVAL)

                End If

            End If

            'The Idea is to change it and perform Redesign Functions
            If Not ChoseIndx < 0 Then

                ' The chosen index is applied to this strut, and the checks are run again so its
                ' stored results match the new section.
                SP_Index = ChoseIndx
                PerformStructuralChecks(DS, MyIndex, P3)

                If OptimizeConnections Then
                    Dim MyType = MySTRS(SP_Index).BM.Type

                    Dim RecheckConnection As Boolean = False
                    ' Connections are regenerated in full only when the section type differs from
                    ' the one held before. In either case each connection is set up again from
                    ' this waler and strut and then optimized.
                    If (Not MyType = OriginalType) Then RecheckConnection = True

                    ' Only the steel connections carrying this strut's Tag are touched.
                    Dim myconnections As List(Of SteelConnectionInstance) = SteelConnectionInstance.ReturnListForStrutTag(P3.SteelConnections, Me.Tag)
                    For Each SCn As SteelConnectionInstance In myconnections
                        SteelConnectionGenerator.SetFromWalerAndStrut(SCn, Me, RecheckConnection, P3)
                        MOD_SteelConnectionDeep.SteelConnectionDeepCalculator.OptimizeConnection(SCn, P3)


                    Next

                End If

            End If
            ' The return value is -1 when no section passed and the user made no choice. In that
            ' case SP_Index and the connections are left unchanged.
            Return ChoseIndx

        End Function

        ''' <summary>
        ''' Optimizes the gieven strut based on the keys sets in the RED_P Design Data Redesign 
        ''' </summary>
        ''' <param name="MyN"></param>
        ''' <param name="MySTRS"></param>
        ''' <param name="MyResult"></param>
        ''' <param name="MyC"></param>
        ''' <param name="keepSameDepth"></param>
        ''' <param name="KeepWithinLimits"></param>
        ''' <param name="Dplus"></param>
        ''' <param name="Dminus"></param>
        ''' <param name="Dmin"></param>
        ''' <param name="Dmax"></param>
        ''' <param name="DR"></param>
        ''' <param name="Tmin"></param>
        ''' <param name="Tmax"></param>
        ''' <param name="DT"></param>
        ''' <param name="MySizeStandard"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function OptimizeStrut3D(ByRef MyN As Integer _
                                        , ByRef MySTRS() As Strut _
                                        , ByRef MyResult As String _
                                        , ByRef MyC As Steel_Code _
                                        , ByVal keepSameDepth As Boolean _
                                        , ByVal KeepWithinLimits As Boolean _
                                        , ByRef Dplus As Double _
                                        , ByRef Dminus As Double _
                                        , ByRef Dmin As Double, ByRef Dmax As Double, ByRef DR As Double, ByRef Tmin As Double, ByRef Tmax As Double, ByRef DT As Double _
                                        , ByRef MySizeStandard As Integer _
                                        , ByRef MyFS As Double _
                                        , ByRef P3 As Project3D_Deep) As Boolean

            ' Sizes the section MySTRS(SP_Index) for the axial force at stage MyN, using the steel
            ' beam or steel pipe optimizer. On success it overwrites that shared entry and renames
            ' it. The result is False when the force is zero or the beam type is neither 0 nor 1.
            Dim Mybc As Beam_Check, GSREsults As Boolean
            Dim MyMEM As Integer = SP_Index

            '==== Set Loads and reset values

            Dim FS As Double = 1
            ' Check defaults: effective length factors, Cb and Cm are all 1, and every length is
            ' the free length Lfree. These values hold unless custom unbraced lengths are set.
            With Mybc
                .AnA = 0
                .AnB = 0
                .Cb = 1
                .CmX = 1
                .CmY = 1
                .Kx = 1
                .Ky = 1
                .Lb = MySupport.Lfree
                .Lx = MySupport.Lfree
                .Ly = MySupport.Lfree
                .Ltotal = MySupport.Lfree

                .UseAngleA = True
                .AnB = MySTRS(MyMEM).BM.Rotation

                .IncludeWeight = True

            End With

            ' With custom unbraced lengths, a rotation of 90 swaps the vertical and horizontal
            ' lengths between the x and y axes. A rotation of 0, or any other angle, keeps LuV on
            ' x. Lb is the shorter of the two in every case.
            If MySupport.UseCustomUnbraced Then

                If MySTRS(MyMEM).BM.Rotation = 0 Then
                    Mybc.Lx = MySupport.LuV
                    Mybc.Ly = MySupport.LuH
                    Mybc.Lb = Math.Min(MySupport.LuV, MySupport.LuH)
                ElseIf MySTRS(MyMEM).BM.Rotation = 90 Then
                    Mybc.Lx = MySupport.LuH
                    Mybc.Ly = MySupport.LuV
                    Mybc.Lb = Math.Min(MySupport.LuV, MySupport.LuH)
                Else
                    Mybc.Lx = MySupport.LuV
                    Mybc.Ly = MySupport.LuH
                    Mybc.Lb = Math.Min(MySupport.LuV, MySupport.LuH)
                End If
            End If

            Dim MyBEAM As SteelBeam
            Pass_Strut_To_Beam(MySTRS(MyMEM), MyBEAM)

            ' The AnB set from the rotation above is replaced here. Beam types 0 and 3 get 90
            ' minus the rotation, so a rotation of 0 gives 90 and a rotation of 90 gives 0. Every
            ' other type gets 0.
            If MySTRS(MyMEM).BM.Type = 0 Or MySTRS(MyMEM).BM.Type = 3 Then
                Mybc.AnB = 90 - MySTRS(MyMEM).BM.Rotation
            Else
                Mybc.AnB = 0
            End If

            Dim MYFX As Double
            ' Only the axial force of stage MyN is applied, and the applied moment is zero.
            MYFX = MySupport.Fx(MyN)

            Dim MyLoad As New BeamLoad
            MyLoad.Mx = 0
            MyLoad.P = MYFX

            Dim MyMaterial As Integer = MySTRS(SP_Index).SteelMatIndex
            Dim BaseID As String = "Optimize strut " & Name & " with length L= " & Math.Round(Mybc.Ltotal, 3) & P3.GeneralInfo.UnitL

            If MyFS <> 1 Then
                ' The force is scaled by the safety factor before sizing. For example, Fx = 500
                ' with MyFS = 1.5 is sized for 750.
                MyLoad.P *= MyFS
            End If
            ' Type 0 sections go to the steel beam optimizer with the depth tolerances Dplus and
            ' Dminus. A zero force skips sizing and leaves the result False.
            If MyBEAM.Type = 0 And Math.Abs(MYFX) > 0 Then

                GSREsults = Optimize_Steel_Beam(MyBEAM, MyLoad, Mybc, MyResult, MyC, keepSameDepth, KeepWithinLimits, Dplus, Dminus, P3.GeneralInfo.UnitSystem, P3.GeneralInfo, MySizeStandard, MyMaterial, 1, 0, BaseID, P3.Steel)
                If GSREsults = True Then
                    ' The optimized beam is copied back into the shared section entry, and its
                    ' designation becomes both the section name and the strut name.
                    Pass_Beam_To_Strut(MyBEAM, MySTRS(MyMEM))
                    MySTRS(MyMEM).Name = MyBEAM.DES
                    MySTRS(MyMEM).BM.Section = MyBEAM.DES
                End If
            End If
            If MyBEAM.Type = 1 And Math.Abs(MYFX) > 0 Then

                ' Type 1 sections (pipes) are searched within the diameter range Dmin to Dmax and
                ' the thickness range Tmin to Tmax. DR and DT are passed with those ranges.
                GSREsults = Optimize_Steel_Pipe(MyBEAM, MyLoad, Mybc, MyResult, MyC, keepSameDepth, KeepWithinLimits, Dmax, Dmin, DR, Tmin, Tmax, DT, P3.GeneralInfo.UnitSystem, P3.GeneralInfo, MyMaterial, 1, 0, BaseID,
                                                P3.Steel)
                If GSREsults = True Then
                    Pass_Beam_To_Strut(MyBEAM, MySTRS(MyMEM))
                    MySTRS(MyMEM).Name = MyBEAM.DES
                    MySTRS(MyMEM).BM.Section = MyBEAM.DES
                End If
            End If
            Return GSREsults
        End Function

        ''' <summary>
        ''' Sizes a timber strut by choosing from the existing timber strut sections. Unlike steel
        ''' sizing, it changes this strut's SP_Index and does not edit the section entry.
        ''' </summary>
        Public Function OptimizeStrut3DTimber(ByRef MyN As Integer _
                                              , ByRef WLS As TimberSection _
                                              , ByRef MyResult As String _
                                              , ByRef MyC As MOD_TimberDesign.TimberDesignCode _
                                              , ByRef MyFS As Double _
                                              , ByRef P3 As Project3D_Deep) As Boolean
            Dim Mybc As Beam_Check, IBEST As Integer = -1
            Dim MyMEM As Integer = SP_Index

            '==== Set Loads and reset values
            '---------------------------------------------

            Dim FS As Double = 1

            With Mybc
                .AnA = 0
                .AnB = 0
                .Cb = 1
                .CmX = 1
                .CmY = 1
                .Kx = 1
                .Ky = 1

                .Lb = MySupport.Lfree
                .Lx = MySupport.Lfree
                .Ly = MySupport.Lfree
                .Ltotal = MySupport.Lfree

                .UseAngleA = True

                .IncludeWeight = True

            End With
            ' Custom unbraced lengths map LuV to x and LuH to y, with no dependence on rotation.
            ' Lb is the shorter of the two.
            If Me.MySupport.UseCustomUnbraced = True Then
                Mybc.Lx = Me.MySupport.LuV
                Mybc.Ly = Me.MySupport.LuH
                Mybc.Lb = Math.Min(Me.MySupport.LuV, Me.MySupport.LuH)
            End If

            Dim MYFX As Double
            MYFX = MySupport.Fx(MyN)
            Dim MyLoad As New BeamLoad
            MyLoad.Mx = 0
            ' The axial force is passed unscaled here. MyFS is handed to the timber optimizer
            ' instead.
            MyLoad.P = MYFX

            ' Dead-load moments from the current section's self-weight are added to the load
            ' before sizing.
            DL_Moments(Mybc, WLS.GetWeight(P3.Timber, P3.GeneralInfo), MyLoad.MxDL, MyLoad.MyDL)

            Dim BaseID As String = "Optimize strut " & Name & " at El. " & Math.Round(ReturnMyElevation(P3.NODES, P3.WaleSegments), 3) & P3.GeneralInfo.UnitL
            Dim MYTSTR As New MOD_TimberDesign.TimberPileSTRdesign
            ' Optimize returns the index of the best timber section in P3.TimberStrutSections, or
            ' a negative value when none is selected.
            IBEST = MYTSTR.Optimize(P3.TimberStrutSections, WLS, MyLoad, Mybc, P3.GeneralInfo, MyC, MyFS, "Timber strut optimization from existing sections", True, True, True, P3.Timber)


            ' SP_Index changes only for a non-negative IBEST.
            If IBEST >= 0 Then
                SP_Index = IBEST
            End If
            ' Any IBEST of 0 or more is reported as
            ' success.
            Return IBEST >= 0
        End Function

        '############################ SUPPORTING SUBs AND FUNCTIONS #########################
        '####################################################################################
        '....return the critical stage during extravation
        Public Function ReturnCriticalStage() As Integer
            ' Returns the stage, across the IsActive range, with the largest StressCheck. It gives
            ' 0 when no value is positive, and the earliest stage wins a tie. For example, checks
            ' 0.2, 0.9, 0.9 give stage 1.
            Dim i1 As Integer = 0
            Dim maxB As Double

            For i = 0 To Me.IsActive.GetUpperBound(0)
                If MySupport.StressCheck(i) > maxB Then
                    maxB = MySupport.StressCheck(i)
                    i1 = i
                End If
            Next

            Return i1
        End Function

        ''' <summary>
        ''' Used to reduce all elements and system elements for a support during the postack check
        ''' </summary>
        ''' <param name="NodeDelIndx1"></param>
        ''' <param name="IsVAR"></param>
        ''' <remarks></remarks>
        Public Sub ReadjustForDeletedNode(ByRef NodeDelIndx1 As Integer _
                                        , ByRef IsVAR As Boolean _
                                        , ByRef WL3 As List(Of WaleSegment))
            ' After node NodeDelIndx1 is removed, node indices above it drop by one. For example,
            ' deleting node 4 turns N1 = 7 into 6 and leaves N1 = 3 unchanged. When N1 is tied to
            ' a wale segment, the shift happens only if that segment's IsVar1 equals IsVAR. The
            ' segment's own N1 being above the deleted node also triggers the shift.
            If UseWaleN1 = True Then
                If WL3.Item(WL1_Index).IsVar1 = IsVAR Then
                    If WL3.Item(WL1_Index).N1 > NodeDelIndx1 Then
                        N1 -= 1
                    Else
                        If N1 > NodeDelIndx1 Then N1 -= 1
                    End If
                End If
            Else
                If N1 > NodeDelIndx1 Then N1 -= 1
            End If

            ' N2 follows the same rule as N1, using wale segment WL2_Index and that segment's N2.
            If UseWaleN2 = True Then
                If WL3.Item(WL2_Index).IsVar1 = IsVAR Then
                    If WL3.Item(WL2_Index).N2 > NodeDelIndx1 Then
                        N2 -= 1
                    Else
                        If N2 > NodeDelIndx1 Then N2 -= 1
                    End If
                End If
            Else
                If N2 > NodeDelIndx1 Then N2 -= 1
            End If

        End Sub

        ''' <summary>
        ''' Applies the node-deletion shift to every strut in A3. A3 being Nothing leaves everything
        ''' unchanged.
        ''' </summary>
        Public Shared Sub ReadjustForDeletedNode(ByRef NodeDelIndx1 As Integer _
                                        , ByRef IsVAR As Boolean _
                                        , ByRef WL3 As List(Of WaleSegment) _
                                        , ByRef A3 As List(Of Strut3DD))

            If A3 Is Nothing Then Exit Sub

            For i As Integer = 0 To A3.Count - 1

                A3(i).ReadjustForDeletedNode(NodeDelIndx1, IsVAR, WL3)
            Next

        End Sub

        '''<summary>
        ''' Copy Values from support to activation list
        ''' </summary>
        ''' <param name="WP"></param>
        ''' <remarks></remarks>
        Public Sub ResetActivationsFromWaler(ByRef WP As WaleSegment)
            ' Copies the waler's stage activation flags onto this strut, so both are active in the
            ' same excavation stages.
            Array_Copy(WP.IsActive, Me.IsActive, -1)
        End Sub



        ''' <summary>
        ''' Returns the perimterindex of the wall that this belongs to
        ''' </summary>
        ''' <param name="WL3"></param>
        ''' <param name="WP"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function ReturnWallPerimeterIndex(ByRef WL3 As List(Of WaleSegment) _
                                        , ByRef WP As List(Of WallPerimeter)) As Integer
            ' Returns the perimeter index of the wale segment tied to N1, or -1 when N1 is not
            ' tied to a wale. Any error during the lookup also returns -1, because the index is
            ' assigned only after the lookup succeeds.
            Dim myindx As Integer = -1
            On Error GoTo L0


            If UseWaleN1 = True Then

                Dim WPI As Integer = WL3(WL1_Index).WP_Index


                myindx = WPI
            Else
                myindx = -1
            End If

L0:
            Return myindx
        End Function

        ''' <summary>
        ''' Returns the PERIMETER ELEVATIOn
        ''' </summary>
        ''' <param name="NN"></param>
        ''' <param name="WL3"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function ReturnMyElevation(ByRef NN() As NODE _
                                         , ByRef WL3 As List(Of WaleSegment)) As Double
            ' The elevation comes from the wale segment tied to N1, then from the one tied to N2,
            ' and otherwise from node N1. Any error during the lookup returns 0.
            Dim MyElev As Double
            On Error GoTo L0


            If UseWaleN1 = True Then
                MyElev = WL3(WL1_Index).Z
            Else
                If UseWaleN2 = True Then
                    MyElev = WL3(WL2_Index).Z
                Else
                    MyElev = NN(N1).Z
                End If
            End If

L0:
            Return MyElev
        End Function
        ''' <summary>
        ''' Steel struts get the section name, wrapped as "2x(...)" for double members, followed by
        ''' "/Fy= " with the rounded first Ft value and its unit. For example, a double member named
        ''' S1 gives "2x(S1)/Fy= " and then the value. Types other than 0, 2 and 3 read the
        ''' hydraulic strut table. If the error happens after the name is set, the partial text is
        ''' returned.
        ''' </summary>
        Public Function ReturnDescription(ByRef P3 As Project3D_Deep) As String
            On Error GoTo L0
            ' Each type reads from its own section table. On error
            ' the result is Nothing.
            If StrutSectionType = 0 Then
                ReturnDescription = P3.Struts(Me.SP_Index).Name

                'if double strut 
                If P3.Struts(Me.SP_Index).IsDoubleMember Then
                    ReturnDescription = "2x(" & ReturnDescription & ")"
                End If

                ReturnDescription = ReturnDescription & "/Fy= " & Math.Round(P3.Steel(P3.Struts(Me.SP_Index).SteelMatIndex).Ft(0), 3) & P3.GeneralInfo.UnitFy
            ElseIf StrutSectionType = 2 Then
                ReturnDescription = P3.TimberStrutSections(Me.SP_Index).Name
            ElseIf StrutSectionType = 3 Then
                ReturnDescription = P3.Slabs(Me.SP_Index).Name
            Else
                ReturnDescription = P3.HydraulicStruts(Me.SP_Index).Name
            End If
L0:
        End Function
        ''' <summary>
        ''' Returns a shorter name
        ''' </summary>
        ''' <param name="P3"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function ReturnQuickDescription(ByRef P3 As Project3D_Deep) As String
            ' Returns the same names as ReturnDescription without the yield strength. A section
            ' type outside the four listed cases returns Nothing.
            On Error GoTo L0

            Select Case StrutSectionType
                Case STStrutSectionType.Hyrdualic
                    ReturnQuickDescription = P3.HydraulicStruts(Me.SP_Index).Name
                Case STStrutSectionType.Strut
                    ReturnQuickDescription = P3.Struts(Me.SP_Index).Name

                    'if double strut
                    If P3.Struts(Me.SP_Index).IsDoubleMember Then
                        ReturnQuickDescription = "2x(" & ReturnQuickDescription & ")"
                    End If
                Case STStrutSectionType.Wood
                    ReturnQuickDescription = P3.TimberStrutSections(Me.SP_Index).Name
                Case STStrutSectionType.Slab
                    ReturnQuickDescription = P3.Slabs(Me.SP_Index).Name
            End Select


L0:
        End Function

        ''' <summary>
        ''' Returns True if any strut has section type 1. A list that is Nothing returns False.
        ''' </summary>
        Public Shared Function HYDstrutExist(ByRef WL3 As List(Of Strut3DD)) As Boolean
            Dim MIND As Boolean = False
            If WL3 Is Nothing Then Exit Function
            For i As Integer = 0 To WL3.Count - 1
                ' Only hydraulic struts (type 1) count.
                If WL3(i).StrutSectionType = 1 Then
                    MIND = True
                    Exit For
                End If
            Next

            Return MIND
        End Function

        ''' <summary>
        ''' Rebuilds the hydraulic assembly of every type 1 strut. The net length passed in is the
        ''' strut length less the walers and connectors, with half the hydraulic connection length
        ''' used as the connector allowance.
        ''' </summary>
        Public Shared Sub AutocompleteHydStruts(ByRef S3 As List(Of Strut3DD) _
                                  , ByRef P3 As Project3D_Deep)


            If S3 Is Nothing Then Exit Sub

            For iStrut As Integer = 0 To S3.Count - 1

                If S3(iStrut).StrutSectionType = 1 Then
                    Dim G1 As Double = P3.HydraulicStruts(S3(iStrut).SP_Index).Lconnect * 0.5

                    ' Only hydraulic struts are looked up in HydraulicStruts by their SP_Index.
                    S3(iStrut).HYDcomponents = S3(iStrut).autoCompleteHydWale(S3(iStrut).Return_NetLengthMinusWalersAndConnectors(P3.Nodes, P3.GeneralInfo, 0, 0, False, P3.WaleSegments, G1, P3), P3.HydraulicStruts(S3(iStrut).SP_Index))
                End If
            Next
        End Sub

        ''' <summary>
        ''' Fills the net length with stock tubes, longest first, and then one hydraulic unit at the
        ''' front. For example, a segment of 20 with 1 of transitions leaves 19. With Lmin 2, Lmax 4
        ''' and stock 6 and 3, this gives the hydraulic unit 4 plus tubes 6, 6 and 3. When the net
        ''' length is at most Lmin, the list comes back empty.
        ''' </summary>
        Public Function autoCompleteHydWale(ByVal segmentlength As Double, ByRef refStrut As hydraulicStrut) As List(Of HYDstrutComponent)
            autoCompleteHydWale = New List(Of MOD_Struts3D.HYDstrutComponent)


            Dim hydLmin As Double = refStrut.HYD_Lmin
            Dim hydLmax As Double = refStrut.HYD_Lmax

            Dim recheckHydStrut As Boolean = False

            'create a temporary hydraulic database
            Dim tmpHydraulicDb As New List(Of Double)
            ' Stock lengths are sorted longest first, so each step tries the longest tube that
            ' still fits. An empty stock list makes the first lookup below fail.
            tmpHydraulicDb.AddRange(refStrut.STDL)
            tmpHydraulicDb.Sort()
            tmpHydraulicDb.Reverse()

            'find out if there is a transition available
            Dim transition As Double = getTransitionLength(refStrut, 2)


            'the remaining length is the segment less the transition lenght, it is the remaining length to be completed
            Dim remainingLength As Double = segmentlength - transition
            Dim countIndex As Integer = 0
            Dim selectedLength As Double = tmpHydraulicDb(countIndex)

            Dim workingDone As Boolean = False
            autoCompleteHydWale.Clear()

            While remainingLength > hydLmin

                'there is a perfect match with a tube or combination of tubes
                If remainingLength = selectedLength And recheckHydStrut = True Then
                    Dim hyd1 As New HYDstrutComponent With {.Type = HYDstrutComponent.StrutComponent.TUBE, .Length = selectedLength}

                    autoCompleteHydWale.Add(hyd1)
                    remainingLength -= selectedLength
                    Exit While

                    'there is a minimum combination which can be completed with the outter end
                ElseIf remainingLength > hydLmin And remainingLength < hydLmax Or workingDone Then

                    Dim hyd2 As New HYDstrutComponent With {.Type = HYDstrutComponent.StrutComponent.HYDRAULIC, .Length = Math.Min(remainingLength, hydLmax), .LengthOut = refStrut.HYD_Lout}

                    ' The hydraulic unit is inserted at position 0, so it comes before the tubes
                    ' in the list.
                    autoCompleteHydWale.Insert(0, hyd2)
                    remainingLength = 0
                    Exit While
                Else
                    'recursive solve
                    Dim tmplength As Double = remainingLength - selectedLength

                    If tmplength > hydLmin Then
                        Dim hyd3 As New HYDstrutComponent With {.Type = HYDstrutComponent.StrutComponent.TUBE, .Length = selectedLength}
                        autoCompleteHydWale.Add(hyd3)
                        remainingLength -= selectedLength
                    Else
                        If countIndex < tmpHydraulicDb.Count - 1 Then
                            countIndex += 1
                            selectedLength = tmpHydraulicDb(countIndex)
                        Else
                            workingDone = True
                        End If
                    End If
                End If
            End While

        End Function

        ''' <summary>
        ''' Counts the components of type HYDRAULIC in segList. The tally is kept as a Double and
        ''' converted to Integer on return.
        ''' </summary>
        Public Function getHydraulicsCount(ByRef segList As List(Of HYDstrutComponent)) As Integer
            Dim count As Double
            For Each element As HYDstrutComponent In segList
                If element.Type = HYDstrutComponent.StrutComponent.HYDRAULIC Then count += 1
            Next
            Return count
        End Function

        ''' <summary>
        ''' Position 0 sums the left transitions, 1 sums the right ones and 2 sums both. Any other
        ''' value gives 0.
        ''' </summary>
        Public Function getTransitionLength(ByRef refStrut As hydraulicStrut, ByVal pos As Integer) As Double
            'get the transitions with selected pos
            If pos = 0 Or pos = 2 Then
                For Each element As strutTransition In refStrut.leftTransitions
                    getTransitionLength += element.L
                Next
            End If
            If pos = 1 Or pos = 2 Then
                For Each element As strutTransition In refStrut.rightTransitions
                    getTransitionLength += element.L
                Next
            End If

        End Function

    End Class

End Module
