' Builds the staged construction sequence for a station cross-section in a 2D deep-excavation
' model. Once the excavation reaches its final level, it adds a base slab, intermediate floors and
' a top slab as supports in successive stages. It switches off the pre-existing supports as the
' slabs take over and can line the walls with basement wall elements.
' GenerateStationSlabsWallsSubwaySettings supplies defaults to GenerateStationSlabsWalls, and
' GenerateFloorSlabsAndWallsFromSpecifiedList runs the same floor loop on caller-given elevations.
' Both share the helpers for slab and wall sections, slab supports, elevation-band toggling and
' wall elements. Every helper appends to a list in DS or P3 and then edits the last item, so each
' AddStage must come before the supports or elements placed in that stage.
Imports VALRANO.MOD_3D_Project
Imports VALRANO.MOD_MainSoil
Imports VALRANO.MOD_ProjectInfo
Imports VALRANO.MOD_Support
Imports VALRANO.MOD_DesignSectionClass

Module MOD_Wizard2D

    ''' <summary>
    ''' Holds Shared routines only; all state lives in the DesignSection and Project3D_Deep passed
    ''' by reference.
    ''' </summary>
    Public Class WizardDEEP2D

        ''' <summary>
        ''' Supplies default slab thicknesses, clear heights, depth to the top slab and wall
        ''' thickness, then delegates with basement walls and strut adjustment switched on.
        ''' </summary>
        Public Shared Sub GenerateStationSlabsWallsSubwaySettings(ByRef DS As DesignSection, ByRef DS_Index As Integer, ByRef P3 As Project3D_Deep)

            Dim tBase As Double = 5
            Dim tINTER As Double = 3
            Dim tTOP As Double = 4
            Dim HclearBOT As Double = 25
            Dim DepthToTop As Double = 6
            Dim Hfloors As Double = 20
            Dim OptAddBasementWalls As Boolean = True
            Dim tWalls As Double = 3.5
            Dim OptAdjustStrutELS As Boolean = True
            ' When UnitSystem is above 1, a second and smaller set of defaults replaces the first.
            If P3.GeneralInfo.UnitSystem > 1 Then
                tBase = 1.5
                tINTER = 0.9
                tTOP = 1.2
                HclearBOT = 7
                DepthToTop = 1.8
                Hfloors = 6
                tWalls = 1
            End If

            ' A first wall section of type SOLDIER_PILES_SECANT_EL switches basement walls off, so
            ' no wall elements are added and the final slave-support pass is skipped.
            If (DS.GetWallSection(0, P3).WallType = E_WallType.SOLDIER_PILES_SECANT_EL) Then OptAddBasementWalls = False
            Call GenerateStationSlabsWalls(DS, DS_Index, P3, tBase, tINTER, tTOP, HclearBOT, DepthToTop, Hfloors, OptAddBasementWalls, tWalls, OptAdjustStrutELS)

        End Sub

        ''' <summary>
        ''' Appends stages after the last existing stage: a base slab at the final excavation level,
        ''' then either a short sequence with at most the top slab, or a series of intermediate
        ''' slabs up to the top slab, with wall elements and support removal in between. Supports
        ''' present on entry are treated as the temporary ones; everything appended later is a slab
        ''' support.
        ''' </summary>
        Public Shared Sub GenerateStationSlabsWalls(ByRef DS As DesignSection, ByRef DS_Index As Integer, ByRef P3 As Project3D_Deep, tBASE As Double, tINTER As Double, ByRef tTOP As Double, ByRef HclearBOT As Double, ByRef DepthToTop As Double, ByRef Hfloors As Double, OptAddBasementWalls As Boolean, tWalls As Double, ByRef OptAdjustStrutELS As Boolean)
            ' generates slabs and walls at a Station in order to prepare Dgeo design for 2D analysis
            If DS.GetNumberOfStages = 0 Then Exit Sub ' nothing can be done
            ' Any Raker among the existing supports aborts the routine before DS or P3 is touched.
            If DS.Supports.Count > 0 Then
                For i = 0 To DS.Supports.Count - 1
                    If DS.Supports(i).Type = MOD_Supports.SupportType.Raker Then Exit Sub
                Next
            End If

            ' (1) check / add slab sections
            Dim uu As Double = P3.GeneralInfo.ConvLD
            ' Each thickness is matched to an existing slab section or added as a new one, so
            ' P3.Slabs can grow even if a later check exits.
            Dim iBaseSLAB As Integer = GenerateOrAddSlabForMatchingThickness(tBASE, P3)
            Dim iINTER1 As Integer = GenerateOrAddSlabForMatchingThickness(tINTER, P3)
            Dim iTOP As Integer = GenerateOrAddSlabForMatchingThickness(tTOP, P3)

            '*** New Version Mod 30/9/22  
            Dim LN As Integer = 0
            ' LN and RN are the left and right wall indices; RN stays -1 when DS reports no walls,
            ' which suppresses the right-side surface update below.
            Dim RN As Integer = -1
            If (DS.GetNumberOfWalls() > 0) Then RN = 1

            ' Captured before any slab is added, so indices 0 to iTOP1 always mean the supports
            ' present on entry; -1 means there were none.
            Dim iTOP1 As Integer = DS.Supports.Count - 1

            Dim SurfaceTOP As Double = DS.Staging(0).S(0).GetSurfaceELleft()
            Dim NS As Integer = DS.GetNumberOfStages() ' 1-based
            ' NS is 1-based, so this reads the level of the last existing stage, which becomes the
            ' underside of the base slab.
            Dim Val = DS.GetExcavationLevel(0, NS)  ' bottom of excavation
            Dim ELFloor1 As Double = Val
            Dim ELFloorBOT As Double = ELFloor1
            Dim ELFloorTOP As Double = Math.Round(ELFloorBOT + P3.Slabs(iBaseSLAB).H * P3.GeneralInfo.ConvDX, 3)
            ' Nothing is built when the ground surface is not above the excavation bottom.
            If (SurfaceTOP <= ELFloor1) Then Exit Sub

            ' (2) add station excavation stage
            Call DS.AddStage(P3)
            NS = DS.GetNumberOfStages()

            ' (3) add base slab support at the excavation bottom
            Call AddSlabSupport(NS, DS, DS_Index, P3, iBaseSLAB, ELFloor1)
            ' AddSlabSupport appends the slab as the last support, which is why Count - 1 is its
            ' index.
            Dim iBaseSupp As Integer = DS.Supports.Count - 1
            DS.Supports(iBaseSupp).Index = iBaseSLAB   ' mark support 

            ' The wall top active in the stage before the base slab; it later caps how high the
            ' top support may be raised.
            Dim ELTOP1 = DS.ReturnActiveWallTop(DS.Staging(0).MyWall, NS - 1, 0, False)

            Dim SurfaceINTER1 As Double = Math.Round(DS.Staging(0).S(0).GetSurfaceELleft() - DepthToTop - 0.5 * P3.Slabs(iTOP).H * P3.GeneralInfo.ConvDX, 3)
            ' Together with the previous line, this puts ELINTER1 at the surface minus DepthToTop
            ' minus the full top-slab thickness, i.e. the underside of a top slab whose upper face
            ' lies DepthToTop below the surface.
            Dim ELINTER1 = Math.Round(SurfaceINTER1 - 0.5 * P3.Slabs(iTOP).H * P3.GeneralInfo.ConvDX, 3)
            Dim Dx As Double = 1.25 ' times for safety
            ' Clear height between the base slab's upper face and the top slab's underside.
            ' Example with ConvLD and ConvDX taken as 1 and the first defaults: surface 100 and
            ' excavation 40 with a 5 base slab give ELFloorTOP 45; a 4 top slab and DepthToTop 6
            ' give ELINTER1 90, so InterDist is 45, at least 25 × 1.25 = 31.25, and the
            ' intermediate-floor branch runs.
            Dim InterDist As Double = ELINTER1 - ELFloorTOP

            ' Below 1.25 × HclearBOT no intermediate floor fits. Below HclearBOT the top slab is
            ' not placed either; only one stage is added, switching off all original supports.
            If (InterDist < HclearBOT * Dx) Then '  no space for one intermediate slab
                If (InterDist < HclearBOT) Then ' no space for even one intermediate slab
                    ' RAKERS will be disconnected from the TOP Slab (we disconnect them after INTER-floor installation stages)
                    '... fall back to plan rakers will be disconnected stage by stage

                    If (iTOP1 >= 0) Then ' we have supports
                        Call DS.AddStage(P3)
                        NS = DS.GetNumberOfStages()
                        ' disconnect the rakers at the work platform stages
                        If (iTOP1 >= 0) Then
                            Dim iSUP As New List(Of Integer)
                            For ii = 0 To iTOP1 : iSUP.Add(ii) : Next
                            Call DS.DeactivateActivateSupportList(iSUP, NS, False)
                        End If

                    End If

                Else
                    ' RAKERS will be disconnected from the TOP Slab (we disconnect them after INTER-floor installation stages)
                    '... fall back to plan rakers will be disconnected stage by stage
                    Call DS.AddStage(P3) ' stage 1 : connect struts to slabs
                    NS = DS.GetNumberOfStages()
                    Call AddSlabSupport(NS, DS, DS_Index, P3, iTOP, ELINTER1) ' stage 1 : add th TOP slab 

                    Call DS.AddStage(P3)
                    NS = DS.GetNumberOfStages()
                    ' disconnect the rakers at the work platform stages
                    If (iTOP1 >= 0) Then
                        Dim iSUP As New List(Of Integer)
                        For ii = 0 To iTOP1 : iSUP.Add(ii) : Next
                        Call DS.DeactivateActivateSupportList(iSUP, NS, False)
                    End If
                End If


            Else ' add a first intermediate floor
                ' add an intermediate floor ...
                Dim ListELS As New List(Of Double)
                Dim ListSLBS As New List(Of Integer)
                ' Rows start one clear height above the base slab, repeat every Hfloors while z is
                ' at most ELINTER1 - Hfloors, and end with the top slab at ELINTER1; ListSLBS
                ' holds each row's slab section in parallel.
                ListELS.Add(Math.Round(ELFloorTOP + HclearBOT, 3)) : ListSLBS.Add(iINTER1)
                Dim z As Double = ListELS(0)
                While z <= ELINTER1 - Hfloors
                    z += Hfloors
                    z = Math.Round(z, 3) : ListELS.Add(z) : ListSLBS.Add(iINTER1)
                End While
                ListELS.Add(ELINTER1) : ListSLBS.Add(iTOP)
                ' With the example numbers the loop yields 70 and 90, then 90 is appended for the
                ' top slab. The second-to-last 90 exceeds 90 - 20 = 70, so it is dropped, leaving
                ' rows 70 and 90; removing from both lists keeps them aligned.
                If (ListELS.Count > 2) Then
                    If (ListELS(ListELS.Count - 2) > ListELS(ListELS.Count - 1) - Hfloors) Then
                        ListELS.RemoveAt(ListELS.Count - 2) ' last interfloor Is too close fto the TOP floor - delete it 
                        ListSLBS.RemoveAt(ListSLBS.Count - 2)
                    End If
                End If

                ' now we add the strut installation stages....
                Dim PreviousELFloorBOT = ELFloorBOT
                ' OFF is the gap kept between a slab's upper face and the lowest strut allowed
                ' above it.
                Dim OFF As Double = 3 ' 3 meters between slab top and strut bottom (due to props and/or slab openings)
                If P3.GeneralInfo.UnitSystem > 1 Then OFF = 1.0
                Dim iTemp = -1
                Dim ELTEMP As Double
                ' Finds the highest original support; iTemp keeps its index so it can be switched
                ' off after the last row.
                If (iTOP1 >= 0) Then
                    ELTEMP = DS.Supports(0).Z ' is the top strut
                    iTemp = 0
                    For si = 0 To iTOP1
                        If DS.Supports(si).Z > ELTEMP Then ELTEMP = DS.Supports(si).Z : iTemp = si
                    Next

                    If (OptAdjustStrutELS = True) Then
                        Dim ll = ListELS.Count - 1
                        ' If the highest support lies less than one top-slab thickness plus OFF
                        ' above the top slab's underside, it is raised to that level, but never
                        ' above ELTOP1. Example: underside 90, slab 4 and OFF 3 give 97, so a
                        ' support at 95 moves to 97.
                        If ELTEMP <= ListELS(ll) + P3.Slabs(iTOP).H * P3.GeneralInfo.ConvDX + OFF Then
                            ELTEMP = Math.Round(ListELS(ll) + P3.Slabs(iTOP).H * P3.GeneralInfo.ConvDX + OFF, 3)
                            ELTEMP = Math.Min(ELTEMP, ELTOP1)
                            DS.Supports(iTemp).Z = ELTEMP
                        End If

                    End If

                End If


                '*************************************************************************************
                ' add wall section if NOT EXIST
                ' step 1...  add (new) basement walls template(iBasementWall)...
                Dim iBasementWall As Integer = -1
                ' Reuses a BASEMENT_WALLS section of thickness tWalls or creates one; -1 leaves
                ' out the wall-element step in every row.
                If (OptAddBasementWalls = True) Then iBasementWall = AddBasementWallOrMatchingWallSectionIndex(tWalls, P3)


                For iZ = 0 To ListELS.Count - 1 ' for each row

                    ' Lowest level a strut may occupy above this row's slab.
                    Dim ELSTRbot As Double = ListELS(iZ) + P3.Slabs(ListSLBS(iZ)).H * P3.GeneralInfo.ConvDX + OFF
                    ' strut installation stage  (disconnect all supports in between elevations)...

                    If OptAdjustStrutELS = True Then  ' adjust strut elevation
                        ' Runs only with at least two original supports. The first Strut in index
                        ' order lying strictly between the row and ELSTRbot is lifted to ELSTRbot,
                        ' and Exit For stops after it. If that strut is installed after stage 1,
                        ' this slab's upper face is set as the level for the stage before and the
                        ' installation stage, on the left and, with a right wall, on the right.
                        If iTOP1 > 0 Then ' we have struts
                            For si = 0 To iTOP1
                                If DS.Supports(si).Type <> MOD_Supports.SupportType.Strut Then Continue For
                                If DS.Supports(si).Z < ELSTRbot And DS.Supports(si).Z > ListELS(iZ) Then
                                    DS.Supports(si).Z = ELSTRbot
                                    Dim iInstStage = DS.Supports(si).ReturnInstallationStage()
                                    If iInstStage > 1 Then
                                        Dim ELLEVEL = Math.Round(ELSTRbot - OFF, 3)
                                        DS.SetLevelSurface(ELLEVEL, 1, LN, iInstStage - 1, iInstStage, P3)
                                        If (RN > 0) Then DS.SetLevelSurface(ELLEVEL, -1, RN, iInstStage - 1, iInstStage, P3)
                                    End If

                                    Exit For
                                End If
                            Next
                        End If
                    End If
                    '*** end of new code

                    If iTOP1 > 0 Then
                        ' A separate stage switches off every original support from the previous
                        ' floor level up to, but excluding, ELSTRbot, clearing the band this row's
                        ' slab and its gap occupy.
                        Call DS.AddStage(P3)
                        NS = DS.GetNumberOfStages() : Call SetSupportActiveBetweenElevations(DS, NS, iTOP1, ELSTRbot, PreviousELFloorBOT, False)
                    End If

                    ' The wall elements and the slab share this stage, so both become active
                    ' together.
                    Call DS.AddStage(P3)
                    NS = DS.GetNumberOfStages()

                    '*** Add wall elements (if basement walls are supported            
                    Dim ELWALLS As Double
                    If iBasementWall >= 0 Then

                        ' now add wall elements
                        ELWALLS = Math.Round(ListELS(iZ) + P3.Slabs(ListSLBS(iZ)).H * P3.GeneralInfo.ConvDX, 3)
                        ' The bound is inclusive, running from 0 through GetNumberOfWalls; each
                        ' element spans from the previous floor level to this slab's upper face.
                        For iW = 0 To DS.GetNumberOfWalls()
                            Call AddWallElementToDS(DS, iW, NS, iBasementWall, ELWALLS, PreviousELFloorBOT, P3)
                        Next
                        ' The next row's removal band and wall elements start at the top of the
                        ' element just added.
                        PreviousELFloorBOT = DS.WallElements(DS.WallElements.Count - 1).Top
                    Else
                        PreviousELFloorBOT = ListELS(iZ)
                    End If


                    '*** end of wall modification


                    ' montage slab stage
                    Call AddSlabSupport(NS, DS, DS_Index, P3, ListSLBS(iZ), ListELS(iZ))

                Next iZ
                ' Install the station Top Slab
                If (iTemp >= 0) Then
                    ' After the last row, the highest original support is switched off in one more
                    ' stage if it still lies above the top slab's underside.
                    If ELTEMP > ListELS(ListELS.Count - 1) Then
                        Call DS.AddStage(P3)
                        NS = DS.GetNumberOfStages()
                        DS.Supports(iTemp).IsActive(NS) = False ' deactivate
                    End If
                End If

                ' (4) re-couple basement walls if any
                DS.OptionNoTension = False ' active only for walls..
                If (OptAddBasementWalls = True) Then

                    ' *** NEW 11.4 Correct slave supports (if input by user)
                    Dim iTOPLOCAL = DS.Supports.Count - 1
                    ' Every support appended by this routine, i.e. indices above iTOP1, is marked
                    ' slave before coordinates and lengths are rechecked against the first stage's
                    ' surfaces.
                    If iTOPLOCAL > iTOP1 Then
                        For ii = iTOP1 + 1 To iTOPLOCAL : DS.Supports(ii).IsSlave = True : Next
                        Call Recheck_SupportCoord(DS.Supports, DS.Staging(0).S, DS, P3)
                        Call Recheck_SupportLengths(DS.Supports, DS.Staging(0).S, DS.ProjectInfo, DS, P3)
                    End If
                    DS.OptionNoTension = True

                End If

            End If

            '***** end of new code

        End Sub

        ''' <summary>
        ''' Returns the first slab whose height, rounded to RoundDX digits, equals tSLAB × ConvLD
        ''' rounded the same way. With no match it adds a slab of that converted height and returns
        ''' the new upper bound; with duplicates, the lowest index wins.
        ''' </summary>
        Public Shared Function GenerateOrAddSlabForMatchingThickness(ByRef tSLAB As Double, ByRef P3 As Project3D_Deep) As Integer
            Dim iSLAB As Integer = -1

            Dim upper As Integer = P3.Slabs.GetUpperBound(0)
            Dim tLocal As Double = tSLAB * P3.GeneralInfo.ConvLD
            For i = 0 To upper
                If Math.Round(P3.Slabs(i).H, P3.GeneralInfo.RoundDX) =
                        Math.Round(tLocal, P3.GeneralInfo.RoundDX) Then Return i
            Next

            If iSLAB < 0 Then
                P3.AddNewSlabSection(tLocal) : Return P3.Slabs.GetUpperBound(0)
            Else
                Return -1
            End If
        End Function


        ''' <summary>
        ''' Adds a floor slab in stage MyN through AddFloorSlab, passing ELbot plus half the
        ''' thickness, the slab's mid-depth, then edits the support that call appended.
        ''' </summary>
        Public Shared Sub AddSlabSupport(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef DS_Index As Integer, ByRef P3 As Project3D_Deep, ByRef iSLAB As Integer, ByRef ELbot As Double)

            Dim ELTOP As Double = Math.Round(ELbot + 0.5 * P3.Slabs(iSLAB).H * P3.GeneralInfo.ConvDX, 3)
            Dim MyZ As Double = Math.Round(ELTOP + 0.5 * P3.Slabs(iSLAB).H * P3.GeneralInfo.ConvDX, 3)

            Dim iSupp As Integer
            Call DeepCommandCenter.AddFloorSlab(P3, DS, DS_Index, MyN, 0, ELTOP, False, False)
            iSupp = DS.Supports.Count - 1
            DS.Supports(iSupp).Index = iSLAB  ' mark index...
            DS.Supports(iSupp).Angle = -180 ' important for restraints (default Angle = 0 semi-free support)
            ' With walls, the free length runs from the first stage's right surface start to the
            ' wall in Staging(1), and the slab ends on wall 1. Without walls it runs to the
            ' project's right boundary, and WallIndexEnd -1 marks no end wall.
            If (DS.GetNumberOfWalls() > 0) Then
                DS.Supports(iSupp).WallIndexEnd = 1
                DS.Supports(iSupp).Lfree = DS.Staging(1).MyWall.X - DS.Staging(0).S(0).SurfaceR(0).X
            Else
                DS.Supports(iSupp).Lfree = DS.ProjectInfo.Right - DS.Staging(0).S(0).SurfaceR(0).X
                DS.Supports(iSupp).WallIndexEnd = -1    ' no wall
            End If

        End Sub

        ''' <summary>
        ''' Sets the active flag at stage MyN for supports 0 to nSP1 whose Z lies in the half-open
        ''' band from ELbot up to ELtop; a negative nSP1 returns at once.
        ''' </summary>
        Public Shared Sub SetSupportActiveBetweenElevations(ByRef DS As DesignSection, ByRef MyN As Integer, ByRef nSP1 As Integer, ByRef ELtop As Double, ByRef ELbot As Double, ByRef val As Boolean)
            If (nSP1 < 0) Then Exit Sub
            For i = 0 To nSP1
                If (DS.Supports(i).Z >= ELbot And DS.Supports(i).Z < ELtop) Then DS.Supports(i).IsActive(MyN) = val
            Next
        End Sub
        ''' <summary>
        ''' Looks for a BASEMENT_WALLS section whose first diaphragm height, rounded to RoundDX
        ''' digits, matches tSLAB × ConvLD. Failing that, it creates a rectangular diaphragm section
        ''' from tSLAB as passed and returns the new upper bound.
        ''' </summary>
        Public Shared Function AddBasementWallOrMatchingWallSectionIndex(ByRef tSLAB As Double, ByRef P3 As Project3D_Deep) As Integer
            Dim iWall As Integer = -1

            Dim upper As Integer = P3.WallSections.GetUpperBound(0)
            Dim tLocal As Double = tSLAB * P3.GeneralInfo.ConvLD
            For i = 0 To upper
                If P3.WallSections(i).WallType = E_WallType.BASEMENT_WALLS Then
                    If Math.Round(P3.WallSections(i).Diaphragm(0).H, P3.GeneralInfo.RoundDX) =
                        Math.Round(tLocal, P3.GeneralInfo.RoundDX) Then
                        iWall = i : Return i
                    End If
                End If
            Next

            If iWall < 0 Then
                P3.AddNewDiaphragmRectWallSection(tSLAB) : Return P3.WallSections.GetUpperBound(0)
            Else
                Return -1
            End If
        End Function

        Public Shared Sub AddWallElementToDS(ByRef DS As DesignSection, ByRef iW As Integer, ByRef MyN As Integer, ByRef iSEC As Integer, ByRef ELT As Double, ByRef ELB As Double, ByRef P3 As Project3D_Deep)

            Dim X As Double
            ' Wall 0 starts at the first stage's right surface; wall 1 sits at the Staging(1) wall
            ' position shifted left by the section width.
            If (iW = 0) Then
                X = DS.Staging(0).S(0).SurfaceR(0).X
            End If
            If (iW = 1) Then
                X = DS.Staging(iW).MyWall.X - P3.WallSections(iSEC).W
            End If

            Call AddNewWallElement(DS, iW, MyN, X, ELT, ELB)
            ' AddNewWallElement appends, so the new element is the last one in the list.
            Dim idx As Integer = DS.WallElements.Count - 1
            DS.WallElements(idx).UseDifferentWallSections = False
            ' PositionOption is +1 for the left element and -1 for the right one.
            If (iW = 0) Then DS.WallElements(idx).PositionOption = +1
            If (iW = 1) Then DS.WallElements(idx).PositionOption = -1

            ' ArraySetVal is given iSEC for the element's WallProperty; the element is marked
            ' slave like the slab supports.
            Call ArraySetVal(DS.WallElements(idx).WallProperty, iSEC) : DS.WallElements(idx).IsSlave = True
            DS.WallElements(idx).X = X

        End Sub
        ''' <summary>
        ''' Runs the intermediate-floor sequence on caller-given elevations ELL and slab sections
        ''' iSLB1, which must be parallel and non-empty since ELL(0) is read unguarded. ELL(0) is
        ''' cast in its own stage without strut checks; each later entry gets the strut lift,
        ''' removal stage, walls and slab. iWallBase decides whether wall elements are added, while
        ''' OptAddBasementWalls separately controls the slave-support pass.
        ''' </summary>
        Public Shared Sub GenerateFloorSlabsAndWallsFromSpecifiedList(ByRef DS As DesignSection, ByRef DS_Index As Integer,
                                                                      ByRef iWallBase As Integer, ByRef ELL As List(Of Double),
                                                                      ByRef iSLB1 As List(Of Integer), ByRef P3 As Project3D_Deep,
                                                                      OptAdjustStrutELs As Boolean, ByRef OFF As Double,
                                                                      ByRef OptAddBasementWalls As Boolean)

            ' install on first slab level...
            Dim iTLOCAL As Integer = DS.Supports.Count - 1
            Dim iSupp As Integer
            Dim LN As Integer = 0
            Dim RN As Integer = -1
            If (DS.GetNumberOfWalls() > 0) Then RN = 1
            Dim iTemp As Integer = -1
            Dim ELMAX As Double
            ' Supports up to iTLOCAL are the original ones; the highest is tracked for removal
            ' after the last slab.
            If (iTLOCAL >= 0) Then
                ELMAX = DS.Supports(0).Z : iTemp = 0
                For si = 0 To iTLOCAL
                    If DS.Supports(si).Z > ELMAX Then ELMAX = DS.Supports(si).Z : iTemp = si
                Next
            End If
            ' Starts the removal band at the first slab's underside; later it follows wall element
            ' tops or the previous slab elevation.
            Dim ELBOT As Double = ELL(0)


            Call DS.AddStage(P3)
            Dim NS As Integer = DS.GetNumberOfStages()
            Call AddSlabSupport(NS, DS, DS_Index, P3, iSLB1(0), ELBOT) ' -- first slab...

            For i = 1 To ELL.Count - 1
                ' Lowest strut level above slab i; unlike GenerateStationSlabsWalls, it is not
                ' rounded.
                Dim ELTOP = ELL(i) + P3.Slabs(iSLB1(i)).H * P3.GeneralInfo.ConvDX + OFF
                ' we could have two stages...
                ' 1. one for concrete lifting...
                ' 2. the next for strut installation
                If (OptAdjustStrutELs = True) Then  ' adjust strut elevation
                    If iTLOCAL > 0 Then ' we have struts
                        For iSUP = 0 To iTLOCAL
                            If DS.Supports(iSUP).Type <> MOD_Supports.SupportType.Strut Then Continue For
                            If DS.Supports(iSUP).Z < ELTOP And DS.Supports(iSUP).Z > ELL(i) Then
                                DS.Supports(iSUP).Z = ELTOP
                                Dim iInstStage = DS.Supports(iSUP).ReturnInstallationStage()
                                If iInstStage > 1 Then
                                    Dim ELTEMP = Math.Round(ELTOP - OFF, 3)
                                    DS.SetLevelSurface(ELTEMP, 1, LN, iInstStage - 1, iInstStage, P3)
                                    If (RN > 0) Then DS.SetLevelSurface(ELTEMP, -1, RN, iInstStage - 1, iInstStage, P3)
                                End If

                                Exit For
                            End If
                        Next
                    End If
                End If
                '*** end of new code

                If iTLOCAL > 0 Then
                    Call DS.AddStage(P3)
                    NS = DS.GetNumberOfStages() : Call SetSupportActiveBetweenElevations(DS, NS, iTLOCAL, ELTOP, ELBOT, False)
                End If

                Call DS.AddStage(P3)
                NS = DS.GetNumberOfStages()

                '*** Add wall elements (if basement walls are supported            
                Dim ELWALLS As Double
                If iWallBase >= 0 Then

                    ' now add wall elements
                    ELWALLS = Math.Round(ELL(i) + P3.Slabs(iSLB1(i)).H * P3.GeneralInfo.ConvDX, 3)
                    For iW = 0 To DS.GetNumberOfWalls()
                        Call AddWallElementToDS(DS, iW, NS, iWallBase, ELWALLS, ELBOT, P3)
                    Next
                    ELBOT = DS.WallElements(DS.WallElements.Count - 1).Top
                Else
                    ELBOT = ELL(i)
                End If


                '*** end of new code


                ' montage slab stage
                Call AddSlabSupport(NS, DS, DS_Index, P3, iSLB1(i), ELL(i))

            Next i


            ' Install the station Top Slab
            If (iTemp >= 0) Then
                If ELMAX > ELL(ELL.Count - 1) Then
                    Call DS.AddStage(P3)
                    NS = DS.GetNumberOfStages()
                    DS.Supports(iTemp).IsActive(NS) = False ' deactivate
                End If
            End If

            ' (4) re-couple basement walls if any
            DS.OptionNoTension = False ' active only for walls..
            ' Here OptionNoTension becomes True before the slave flags and rechecks run, not after
            ' them as in GenerateStationSlabsWalls.
            If (OptAddBasementWalls = True) Then
                DS.OptionNoTension = True
                ' *** NEW 11.4 Correct slave supports (if input by user)
                Dim iTOPLOCAL = DS.Supports.Count - 1
                If iTOPLOCAL > iTLOCAL Then
                    For ii = iTLOCAL + 1 To iTOPLOCAL : DS.Supports(ii).IsSlave = True : Next
                    Call Recheck_SupportCoord(DS.Supports, DS.Staging(0).S, DS, P3)
                    Call Recheck_SupportLengths(DS.Supports, DS.Staging(0).S, DS.ProjectInfo, DS, P3)
                End If
            End If

        End Sub

    End Class
End Module
