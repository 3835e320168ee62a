' Computes settlement damage to the walls of buildings and extruded structures over construction
' stages, then turns the extruded-structure results into repair cost estimates and a project-wide
' summary. Each structure's walls first become a list of BuildingWallSettlementResults. For
' buildings these are continuous perimeter walls, basement walls, and individual exterior and
' interior walls; for extruded structures there is one entry per wall. Each entry then fills its
' own per-stage settlements, either from one design section or from the global stage settlement
' surfaces held in ndtmSETTL, which CalculateAllBuildingsAndStructures builds before the run and
' clears after it. Extruded structures can be split across worker threads that report finished
' indices in the shared Calculated list; the caller polls that list, then computes any missed
' index serially before costs are summed.
Imports System.Math
Imports System.Xml
Imports VALRANO.MOD_BuildingDamageCalculator.BuildingDamageCalculator
Imports VALRANO.MOD_BuildingDamageCalculator.BuildingDamageCalculatorWithThreads
Imports VALRANO.calnotoCad.Dtm
Module MOD_BuildingDamageCalculator
    ''' <summary>
    ''' Shared calculator instance whose settings (DL1, EXP1, DamageMethods and the rest) are the
    ''' ones written to and read from the string and XML forms.
    ''' </summary>
    Public BuildingDamageCalc As New BuildingDamageCalculator
    ''' <summary>
    ''' Message shown by the calculation entry points when Enable_BuildingDamage is off and at least
    ''' one structure asks for a damage analysis.
    ''' </summary>
    Public Enablbldg_Warng As String = "Building damage assessment module not activated. Please contact Contoso Engineering for additional purchase"
    ''' <summary>
    ''' One entry per worker thread started by CalculateAllExtrudedStructures, recording the index
    ''' range it was given; cleared at the start of each multithreaded run.
    ''' </summary>
    Public BuildDamageThreaders As New List(Of BuildingDamageCalculatorWithThreads)

    ''' <summary>
    ''' Inclusive start and end index of the extruded-structure chunk being handed out; the dispatch
    ''' loop advances them, and the ForThread and ForTaskAsync entry points read them when they run.
    ''' </summary>
    Public iEX1 As Integer
    Public iEX2 As Integer

    ''' <summary>
    ''' Holds one worker's index range and, in shared lists, the bookkeeping for a multithreaded
    ''' extruded-structure run.
    ''' </summary>
    Class BuildingDamageCalculatorWithThreads
        Public i1, i2 As Integer
        ''' <summary>
        ''' Every index of P3.ExtrudedStructures; its count is the total that the progress check
        ''' waits for.
        ''' </summary>
        Public Shared ExtrudedStructuresToCalc As New List(Of Integer)
        ''' <summary>
        ''' Indices finished by CalculateExtrStructure, added under SyncLock because several threads
        ''' write to it at once; the dispatcher later uses it to find structures no thread
        ''' completed.
        ''' </summary>
        Public Shared Calculated As New List(Of Integer)
        ''' <summary>
        ''' Refills the list with 0 to Count-1, so for 120 structures the progress total becomes
        ''' 120.
        ''' </summary>
        Shared Sub SetExtrudedStrs(ByRef P3 As Project3D_Deep)
            ExtrudedStructuresToCalc.Clear()
            For i = 0 To P3.ExtrudedStructures.Count - 1
                ExtrudedStructuresToCalc.Add(i)
            Next
        End Sub
    End Class




    Class BuildingDamageCalculator
        ''' <summary>
        ''' Passed to each wall result's SetAll and to the extruded-wall generator.
        ''' </summary>
        Public DL1 As Double = 0.5 'relative position 0 to 1
        ''' <summary>
        ''' -100 means no floor filter; any larger value keeps only walls whose floor panel has that
        ''' Level_N.
        ''' </summary>
        Public SelectOnlyFloorLevel As Integer = -100
        ''' <summary>
        ''' Passed unchanged to the per-wall settlement routines in both the design-section and
        ''' global paths.
        ''' </summary>
        Public EXP1 As Double = 2
        Public RatMaxCrack As Double = (2 / 3) 'maximum crack design criterion (clear L/Hmin)
        ''' <summary>
        ''' Damage method codes handed to each wall's settlement routines; the constructor starts it
        ''' with methods 0 and 1.
        ''' </summary>
        Public DamageMethods As New List(Of Integer)
        Public THETAdist As Double = 60
        ''' <summary>
        ''' Supplies the distribution angle in degrees, which the settlement steps convert to
        ''' radians; it is also written as a nested XML element.
        ''' </summary>
        Public GlobalSettlementOptions As New GlobalSettlementAnalysisOption
        ''' <summary>
        ''' One DTM per global settlement stage, index-aligned with G.StageSettl; it is filled only
        ''' while CalculateAllBuildingsAndStructures runs.
        ''' </summary>
        Public ndtmSETTL As New List(Of sDtm)

        ''' <summary>
        ''' When False, or with fewer than 50 structures, extruded structures are computed one after
        ''' another on the calling thread.
        ''' </summary>
        Public UseMultithread As Boolean = True

        Public Sub New()
            DamageMethods.Add(0)
            DamageMethods.Add(1)
        End Sub

        ''' <summary>
        ''' Runs buildings, then extruded structures, then utilities, all against the same set of
        ''' stage DTMs.
        ''' </summary>
        Public Sub CalculateAllBuildingsAndStructures(ByRef B As List(Of Building), ByRef DS() As DesignSection, ByRef G As GlobalSettlements,
                                        ByRef WP As List(Of WallPerimeter), ByRef EXT As List(Of ExtrudedStructure), ByRef P3 As Project3D_Deep)

            ndtmSETTL.Clear()
            ' A stage without a DTM still adds Nothing, so position i in ndtmSETTL always matches
            ' stage i; each existing DTM gets its search structures initialised once here rather
            ' than once per wall.
            For i = 0 To G.StageSettl.Count - 1
                Dim txx = G.StageSettl(i).ReturnDTM
                If txx IsNot Nothing Then txx.InitializeSearches()

                ndtmSETTL.Add(txx)
            Next

            Call CalculateAllBuildings(B, DS, G, WP, P3, ndtmSETTL)
            Call CalculateAllExtrudedStructures(EXT, DS, G, WP, P3, ndtmSETTL)

            UtilityDamageCalculator.GenerateAndCalculateForAllUtils(P3, G, ndtmSETTL)
            ' Emptied after the run so the stage surfaces are not kept between calculations.
            ndtmSETTL.Clear()
        End Sub

        ''' <summary>
        ''' Resets every building's wall results and summary, then computes only the buildings with
        ''' a nonzero DamageAnalysisMode.
        ''' </summary>
        Public Sub CalculateAllBuildings(ByRef B As List(Of Building), ByRef DS() As DesignSection, ByRef G As GlobalSettlements,
                                        ByRef WP As List(Of WallPerimeter), ByRef P3 As Project3D_Deep, ByRef ndtm As List(Of sDtm))
            ' Summary with all damage indices at -1, assigned to every building before analysis; a
            ' building with mode 0 keeps it.
            Dim DamageSummary As New Building_SettlementDamage
            DamageSummary.DamageIndex_Hogging = -1
            DamageSummary.DamageIndex_Cr = -1
            DamageSummary.DamageIndexMax = -1
            DamageSummary.DamageIndex_BoscardinCording = -1
            ' If the module is disabled and any building requests analysis, the message is shown
            ' once and the whole run stops before any building is reset.
            If Not Enable_BuildingDamage Then
                For i = 0 To B.Count - 1
                    If B(i).DamageAnalysisMode <> 0 Then
                        MsgBox(Enablbldg_Warng, MsgBoxStyle.OkOnly, MyProgName & ":  Module not active")
                        Exit Sub
                    End If
                Next
            End If

            For I = 0 To B.Count - 1
                B(I).WallDamageResults.Clear()
                B(I).WallDamageSummary = DamageSummary

                If B(I).DamageAnalysisMode <> 0 Then
                    CalculateBuildingDamageAllStages(B(I), B(I).WallDamageResults, DS, G, WP, P3, ndtm)
                End If

            Next

        End Sub
        ''' <summary>
        ''' Chooses the settlement source from DamageAnalysisMode: 1 uses a single design section
        ''' and 2 uses global stage settlements. Any other value computes nothing here, but the
        ''' summary step still runs.
        ''' </summary>
        Public Sub CalculateBuildingDamageAllStages(ByRef B As Building, ByRef RES As List(Of BuildingWallSettlementResults),
              ByRef DS() As DesignSection, ByRef G As GlobalSettlements, ByRef WP As List(Of WallPerimeter),
               ByRef P3 As Project3D_Deep, ByRef ndtm As List(Of sDtm))


            Select Case B.DamageAnalysisMode
                Case 1 'based on design section settlements
                    ' Clamps an out-of-range index to the last design section and stores it back
                    ' on the building; for example, DSindex 7 with sections 0..4 becomes 4. If
                    ' that section is not calculated, RES stays as the caller left it.
                    B.DSindex = Min(DS.GetUpperBound(0), B.DSindex)
                    If DS(B.DSindex).IsCalculated Then
                        CalculateBuildingDamageAllStagesDesignSection(B, RES, DS(B.DSindex), DamageMethods)
                    End If

                Case 2 'based on global settlement analysis
                    CalculateBuildingDamageAllStagesGlobal(B, G, RES, DS, WP, P3, ndtm)
            End Select

            ' Runs for every mode, so the building's critical summary is refreshed from whatever
            ' RES now holds.
            B.SetCriticalBuildingDamageSummary()
        End Sub
        Public Sub CalculateBuildingDamageAllStagesGlobal(ByRef B As Building, ByRef G As GlobalSettlements, ByRef RES As List(Of BuildingWallSettlementResults),
                           ByRef DS() As DesignSection, ByRef WP As List(Of WallPerimeter),
                           ByRef P3 As Project3D_Deep, ByRef ndtm As List(Of sDtm))
            ' The stage count is the largest among unlinked design sections, so the results have
            ' room for every stage any section defines.
            Dim nST As Integer = DSmaxStages(DS)
            ' The settlement step receives a copy of the DamageMethods setting list rather than
            ' the list itself.
            Dim Damagemethods1 As New List(Of Integer)
            Damagemethods1.AddRange(DamageMethods)
            Call SetWallDamageResultsForBuilding(B, RES, nST)
            Call SetSettlementsDamageFromGlobal(B, RES, G, DS, WP, Damagemethods1, P3, ndtm)
        End Sub
        Public Sub CalculateBuildingDamageAllStagesDesignSection(ByRef B As Building, ByRef RES As List(Of BuildingWallSettlementResults), ByRef DS As DesignSection, ByRef Damagemethods1 As List(Of Integer))
            Dim nST As Integer = DS.GetNumberOfStages
            Call SetWallDamageResultsForBuilding(B, RES, nST)
            Call SetSettlementAndDHbasedOnDS(B, DS, RES, Damagemethods1)
        End Sub

        ''' <summary>
        ''' Rebuilds RES from scratch. Entries are added in this order: continuous full-height
        ''' walls, basement walls for non-continuous sides, individual exterior walls, then interior
        ''' walls.
        ''' </summary>
        Public Sub SetWallDamageResultsForBuilding(ByRef B As Building, ByRef RES As List(Of BuildingWallSettlementResults), ByVal nST As Integer)
            RES.Clear()
            Call SetContinuousExtWalls(B, RES, nST)
            Call SetContinuousExtBasementWalls(B, RES, nST)
            Call SetIndividualExtWalls(B, RES, nST, SelectOnlyFloorLevel)
            Call SetIndividualIntWalls(B, RES, nST, SelectOnlyFloorLevel)
        End Sub
        '0:left, 1=bot,2=right,3=top
        Public Const LOC_LEFT As Integer = 0
        Public Const LOC_BOT As Integer = 1
        Public Const LOC_RIGHT As Integer = 2
        Public Const LOC_TOP As Integer = 3


        ''' <summary>
        ''' For each side flagged continuous, adds one wall running the full side of the footing
        ''' grid, in the order bottom, left, right, top.
        ''' </summary>
        Public Sub SetContinuousExtWalls(ByRef B As Building, ByRef RES As List(Of BuildingWallSettlementResults), ByRef nST As Integer)
            If Not B.HasExteriorWalls Then Exit Sub
            If B.ExteriorWallBottom_Continuous Then
                Dim NEW_RES As New BuildingWallSettlementResults
                Call SetExtWallContinuous(B, LOC_BOT, NEW_RES, nST, False)

                RES.Add(NEW_RES)
            End If
            If B.ExteriorWallLeft_Continuous Then
                Dim NEW_RES As New BuildingWallSettlementResults
                Call SetExtWallContinuous(B, LOC_LEFT, NEW_RES, nST, False)
                RES.Add(NEW_RES)
            End If
            If B.ExteriorWallRight_Continuous Then
                Dim NEW_RES As New BuildingWallSettlementResults
                Call SetExtWallContinuous(B, LOC_RIGHT, NEW_RES, nST, False)
                RES.Add(NEW_RES)
            End If
            If B.ExteriorWallTop_Continuous Then
                Dim NEW_RES As New BuildingWallSettlementResults
                Call SetExtWallContinuous(B, LOC_TOP, NEW_RES, nST, False)
                RES.Add(NEW_RES)
            End If
        End Sub
        ''' <summary>
        ''' Complements SetContinuousExtWalls: each side not flagged continuous gets a
        ''' basement-height wall along the whole side, so with basements every side is covered once
        ''' at basement level.
        ''' </summary>
        Public Sub SetContinuousExtBasementWalls(ByRef B As Building, ByRef RES As List(Of BuildingWallSettlementResults), ByRef nST As Integer)
            If Not B.HasBasementWalls Then Exit Sub
            If Not B.ExteriorWallBottom_Continuous Then
                Dim NEW_RES As New BuildingWallSettlementResults
                Call SetExtWallContinuous(B, LOC_BOT, NEW_RES, nST, True)
                RES.Add(NEW_RES)
            End If
            If Not B.ExteriorWallLeft_Continuous Then
                Dim NEW_RES As New BuildingWallSettlementResults
                Call SetExtWallContinuous(B, LOC_LEFT, NEW_RES, nST, True)
                RES.Add(NEW_RES)
            End If
            If Not B.ExteriorWallRight_Continuous Then
                Dim NEW_RES As New BuildingWallSettlementResults
                Call SetExtWallContinuous(B, LOC_RIGHT, NEW_RES, nST, True)
                RES.Add(NEW_RES)
            End If
            If Not B.ExteriorWallTop_Continuous Then
                Dim NEW_RES As New BuildingWallSettlementResults
                Call SetExtWallContinuous(B, LOC_TOP, NEW_RES, nST, True)
                RES.Add(NEW_RES)
            End If
        End Sub

        ''' <summary>
        ''' Builds one wall result spanning two corner nodes of B.Foot; the upper bounds xi and xj
        ''' are the last grid index in each direction.
        ''' </summary>
        Public Sub SetExtWallContinuous(ByRef B As Building, ByRef LOC As Integer, ByRef RES As BuildingWallSettlementResults, ByRef nST As Integer, Optional SetOnlyBasementWalls As Boolean = False)
            Dim xi As Integer = B.Foot.GetUpperBound(0)
            Dim xj As Integer = B.Foot.GetUpperBound(1)
            ' The height is H alone, H plus Hb when the building has basement walls, or Hb alone
            ' for basement-only walls; for example, H 12 and Hb 3 give 15, or 3.
            Dim HWall As Double = B.H
            If B.HasBasementWalls Then HWall += B.Hb
            If SetOnlyBasementWalls Then HWall = B.Hb
            Dim st As String

            Dim i1, i2, j1, j2 As Integer
            ' Each side fixes one grid index and runs the other across its range. Left keeps i =
            ' xi with j from 0 to xj, bottom keeps j = 0 with i from xi to 0, right keeps i = 0,
            ' and top keeps j = xj.
            Select Case LOC
                Case LOC_LEFT
                    i1 = xi
                    i2 = xi
                    j1 = 0
                    j2 = xj
                    st = "Left side continuous exterior wall"
                Case LOC_BOT
                    i1 = xi
                    i2 = 0
                    j1 = 0
                    j2 = 0
                    st = "Bottom side continuous exterior wall"

                Case LOC_RIGHT
                    i1 = 0
                    i2 = 0
                    j1 = 0
                    j2 = xj
                    st = "Right side continuous exterior wall"
                Case LOC_TOP
                    i1 = xi
                    i2 = 0
                    j1 = xj
                    j2 = xj
                    st = "Top side continuous exterior wall"
            End Select


            ' Reuses the side label, giving for example "Left side continuous basement wall".
            If SetOnlyBasementWalls Then st = st.Replace("exterior", "basement")


            Dim X1, Y1, X2, Y2, Z1 As Double
            X1 = B.Foot(i1, j1).x
            Y1 = B.Foot(i1, j1).y
            X2 = B.Foot(i2, j2).x
            Y2 = B.Foot(i2, j2).y
            ' The wall base elevation comes from the first z value of the start node.
            Z1 = B.Foot(i1, j1).z(0)

            ' The full node-to-node distance is used as the clear length, with no column
            ' deduction; for example, corners (0,0) and (30,40) give 50.
            Dim WallLength As Double = Sqrt((X1 - X2) ^ 2 + (Y1 - Y2) ^ 2)
            RES.SetAll(nST, DL1, X1, Y1, X2, Y2, Z1, HWall)

            RES.HwallCLEAR = HWall
            RES.LwallCLEAR = WallLength
            RES.Describe = st
            RES.LoadBearingType = 1 ' all main walls are load bearing for structural design
            RES.IsLocationType = 1
            ' Material data comes from ExteriorWall for both full-height and basement-only walls.
            RES.WallType = B.ExteriorWall.Type
            RES.MatCritIndex = B.ExteriorWall.MatCritIndex
            RES.eCrit = B.ExteriorWall.eCrit
        End Sub
        ''' <summary>
        ''' Individual exterior walls are added only when at least one side is not continuous; the
        ''' sides left open are passed on as LOC_Include.
        ''' </summary>
        Public Sub SetIndividualExtWalls(ByRef B As Building, ByRef RES As List(Of BuildingWallSettlementResults), ByRef nST As Integer, Optional ByVal SelectOnlyLevel As Integer = -100)
            If Not B.HasExteriorWalls Then Exit Sub
            Dim LOC_Include As New List(Of Integer)
            If Not B.ExteriorWallLeft_Continuous Then LOC_Include.Add(LOC_LEFT)
            If Not B.ExteriorWallRight_Continuous Then LOC_Include.Add(LOC_RIGHT)
            If Not B.ExteriorWallTop_Continuous Then LOC_Include.Add(LOC_TOP)
            If Not B.ExteriorWallBottom_Continuous Then LOC_Include.Add(LOC_BOT)
            If LOC_Include.Count = 0 Then Exit Sub
            ' Only walls with IsLocationType 1 reach the exterior routine.
            For Each W In B.Walls
                If W.IsLocationType = 1 Then SetIndividualExtWall(B, W, RES, nST, LOC_Include, SelectOnlyLevel)
            Next
        End Sub
        Public Sub SetIndividualIntWalls(ByRef B As Building, ByRef RES As List(Of BuildingWallSettlementResults), ByRef nST As Integer, Optional ByRef SelectOnlyLevel As Integer = -100)
            If Not B.HasInteriorWalls Then Exit Sub
            ' Only walls with IsLocationType 0 reach the interior routine, with the same level
            ' filter.
            For Each W In B.Walls
                If W.IsLocationType = 0 Then SetIndividualInteriorWall(B, W, RES, nST, SelectOnlyLevel)
            Next
        End Sub
        ''' <summary>
        ''' Adds one result for an exterior wall on edge Load_Index of floor panel (Load_I, Load_J,
        ''' Load_K). The wall is added only when that edge's side is in LOC_Include and the level
        ''' filter passes.
        ''' </summary>
        Public Sub SetIndividualExtWall(ByRef B As Building, ByRef W As BuildingWall, ByRef RES2 As List(Of BuildingWallSettlementResults), ByRef nST As Integer, ByRef LOC_Include As List(Of Integer), Optional ByVal SelectOnlyLevel As Integer = -100)
            If Not W.IsLocationType = 1 Then Exit Sub
            Dim LOC_index_starting_point As Integer
            ' Maps the edge number to a side constant as written: 0 to 1, 1 to 0, 2 to 3 and 3 to
            ' 2; any other value leaves 0. The result is then looked up in LOC_Include.
            Select Case W.Load_Index
                Case 0 'left
                    LOC_index_starting_point = 1
                Case 1 'bottom
                    LOC_index_starting_point = 0
                Case 2 'right
                    LOC_index_starting_point = 3
                Case 3 'top
                    LOC_index_starting_point = 2
            End Select
            If LOC_Include.Contains(LOC_index_starting_point) = False Then Exit Sub

            Dim i, j, k As Integer
            i = W.Load_I
            j = W.Load_J
            k = W.Load_K

            ' -100 is the no-filter value; any higher level keeps only walls on floors with that
            ' Level_N.
            If SelectOnlyLevel > -100 Then
                If Not B.Floors(i, j, k).Level_N = SelectOnlyLevel Then Exit Sub
            End If
            ' The wall runs from corner i1 to the next corner, wrapping from 3 back to 0, so edge
            ' 3 joins corners 3 and 0.
            Dim i1 As Integer = W.Load_Index
            Dim i2 As Integer = i1 + 1
            If W.Load_Index = 3 Then i2 = 0
            Dim ColSide As Double
            ' This is the column dimension deducted from the length: the radius for circular
            ' columns, bx for edges 0 and 2, and by for edges 1 and 3.
            If B.ColSec.IsCircular Then
                ColSide = B.ColSec.r
            Else
                Select Case W.Load_Index
                    Case 0, 2
                        ColSide = B.ColSec.bx
                    Case 1, 3
                        ColSide = B.ColSec.by
                End Select
            End If


            Dim X1, Y1, X2, Y2, Z1 As Double
            X1 = B.Floors(i, j, k).X(i1)
            Y1 = B.Floors(i, j, k).Y(i1)
            X2 = B.Floors(i, j, k).X(i2)
            Y2 = B.Floors(i, j, k).Y(i2)
            Z1 = B.Floors(i, j, k).Z

            Dim NEW_RES As New BuildingWallSettlementResults
            Dim WallLength As Double = Sqrt((X1 - X2) ^ 2 + (Y1 - Y2) ^ 2)
            NEW_RES.SetAll(nST, DL1, X1, Y1, X2, Y2, Z1, W.H)
            ' Clear height drops the slab thickness and, with beams, the beam depth; for example,
            ' W.H 3.5, T 0.25 and beam by 0.5 give 2.75. Clear length drops one column dimension,
            ' for example 6.0 - 0.4 = 5.6.
            NEW_RES.HwallCLEAR = W.H - B.Floors(i, j, k).T
            If B.HasBeams Then NEW_RES.HwallCLEAR -= B.BeamSec.by
            NEW_RES.LwallCLEAR = WallLength - ColSide
            NEW_RES.WallType = W.Type
            NEW_RES.eCrit = B.ExteriorWall.eCrit
            NEW_RES.MatCritIndex = B.ExteriorWall.MatCritIndex
            ' Floors are numbered from the first above-ground level: with nBasement 2, k = 2 shows
            ' as floor 1 and k = 0 as floor -1.
            NEW_RES.Describe = "Exterior wall at floor " & (k - B.nBasement + 1) & " El. " & Round(W.zb, 3) & ", (" & Round(X1, 3) & ", " & Round(Y1, 3) & " to " & Round(X2, 3) & "," & Round(Y2, 3) & ")"
            RES2.Add(NEW_RES)
        End Sub
        ''' <summary>
        ''' Uses the same geometry as the exterior routine, but without side filtering and with
        ''' material data from InteriorWall.
        ''' </summary>
        Public Sub SetIndividualInteriorWall(ByRef B As Building, ByRef W As BuildingWall, ByRef RES2 As List(Of BuildingWallSettlementResults), ByRef nST As Integer, Optional ByVal SelectOnlyLevel As Integer = -100)
            If Not W.IsLocationType = 0 Then Exit Sub
            Dim i, j, k As Integer
            i = W.Load_I
            j = W.Load_J
            k = W.Load_K

            If SelectOnlyLevel > -100 Then
                If Not B.Floors(i, j, k).Level_N = SelectOnlyLevel Then Exit Sub
            End If
            Dim i1 As Integer = W.Load_Index
            Dim i2 As Integer = i1 + 1
            If W.Load_Index = 3 Then i2 = 0
            Dim ColSide As Double
            If B.ColSec.IsCircular Then
                ColSide = B.ColSec.r
            Else
                Select Case W.Load_Index
                    Case 0, 2
                        ColSide = B.ColSec.bx
                    Case 1, 3
                        ColSide = B.ColSec.by
                End Select
            End If

            Dim X1, Y1, X2, Y2, Z1 As Double
            X1 = B.Floors(i, j, k).X(i1)
            Y1 = B.Floors(i, j, k).Y(i1)
            X2 = B.Floors(i, j, k).X(i2)
            Y2 = B.Floors(i, j, k).Y(i2)
            Z1 = B.Floors(i, j, k).Z
            Dim NEW_RES As New BuildingWallSettlementResults
            Dim WallLength As Double = Sqrt((X1 - X2) ^ 2 + (Y1 - Y2) ^ 2)
            NEW_RES.SetAll(nST, DL1, X1, Y1, X2, Y2, Z1, W.H)
            NEW_RES.HwallCLEAR = W.H - B.Floors(i, j, k).T
            If B.HasBeams Then NEW_RES.HwallCLEAR -= B.BeamSec.by
            NEW_RES.LwallCLEAR = WallLength - ColSide
            NEW_RES.WallType = W.Type
            NEW_RES.Describe = "Interior wall at floor " & (k - B.nBasement + 1) & " El. " & Round(W.zb, 3) & ", (" & Round(X1, 3) & ", " & Round(Y1, 3) & " to " & Round(X2, 3) & "," & Round(Y2, 3) & ")"
            NEW_RES.MatCritIndex = B.InteriorWall.MatCritIndex
            NEW_RES.eCrit = B.InteriorWall.eCrit

            RES2.Add(NEW_RES)
        End Sub

        Public Sub SetSettlementAndDHbasedOnDS(ByRef B As Building,
        ByRef DS As DesignSection, ByRef RES As List(Of BuildingWallSettlementResults),
         ByRef DamageMethods As List(Of Integer))
            ' Converts the distribution angle from degrees to radians once; every wall result then
            ' computes its stage settlements from the single design section.
            Dim tmp1 As Double = GlobalSettlementOptions.ReturnDistributionAngleForDX
            Dim angl_RAD As Double = tmp1 * PI / 180

            For I = 0 To RES.Count - 1
                RES(I).SetSettlementAndDHbasedOnDS(B, DS, DamageMethods, angl_RAD, EXP1)
            Next

        End Sub
        Public Sub SetSettlementsDamageFromGlobal(ByRef B As Building, ByRef RES As List(Of BuildingWallSettlementResults),
          ByRef G As GlobalSettlements, ByRef DS() As DesignSection, ByRef WP As List(Of WallPerimeter),
                ByRef DamageMethods As List(Of Integer), ByRef P3 As Project3D_Deep, ByRef ndtm As List(Of sDtm))
            ' After the same conversion, each wall result reads settlements from global stage
            ' data. DS(0) supplies the project information, so DS needs at least one section.
            Dim tmp1 As Double = GlobalSettlementOptions.ReturnDistributionAngleForDX
            Dim angl_DEG As Double = tmp1
            Dim angl_RAD As Double = angl_DEG * PI / 180

            For I = 0 To RES.Count - 1
                RES(I).SetSettlementAndDXFromGlobalStageSettlement(B, G, DS(0).ProjectInfo, angl_RAD, WP, DS, DamageMethods, P3, ndtm, True, EXP1)
            Next
        End Sub
        ''' <summary>
        ''' Starts from DS(0)'s count and, when several sections exist, takes the maximum over those
        ''' not linked to another section; for example, counts 4, 6 (linked) and 5 give 5. With a
        ''' single section its own count is returned.
        ''' </summary>
        Private Function DSmaxStages(ByRef DS() As DesignSection) As Integer
            Dim myst As Integer = DS(0).GetNumberOfStages
            Dim myub As Integer = DS.GetUpperBound(0)
            If myub > 0 Then
                For i = 0 To myub
                    If Not DS(i).LinkToDesignSection Then
                        myst = Math.Max(DS(i).GetNumberOfStages, myst)
                    End If
                Next i
            End If
            Return myst
        End Function
        ''' <summary>
        ''' Writes four values separated by DIVS, then RatMaxCrack ending the line, then the last
        ''' index of DamageMethods (count minus one), then one method per line; the defaults give 1
        ''' followed by 0 and 1. UseMultithread and GlobalSettlementOptions exist only in the XML
        ''' form.
        ''' </summary>
        Public Function ToString(ByRef DIVS As String, ByRef MyVER As Double) As String
            Dim mystring As String = DL1 & DIVS
            mystring &= SelectOnlyFloorLevel & DIVS
            mystring &= EXP1 & DIVS
            mystring &= THETAdist & DIVS

            mystring &= RatMaxCrack & vbNewLine
            Dim i As Integer
            Dim mycount As Integer = DamageMethods.Count - 1

            mystring &= mycount & vbNewLine
            If mycount >= 0 Then
                For i = 0 To mycount
                    mystring &= DamageMethods(i) & vbNewLine
                Next
            End If
            Return mystring
        End Function

        ''' <summary>
        ''' Reads fields in the order ToString writes them, advancing position n. The stored count
        ''' is a last index, so -1 leaves DamageMethods empty and 1 reads two entries.
        ''' </summary>
        Public Sub FromString(ByRef e As String, ByRef MyVER As Double, ByRef DIVS As String, ByRef n As Integer)
            Dim tmp1 As Double, i, mycount As Integer
            DL1 = GetTextToCharNew(e, n, DIVS)
            SelectOnlyFloorLevel = GetTextToCharNew(e, n, DIVS)
            EXP1 = GetTextToCharNew(e, n, DIVS)
            THETAdist = GetTextToCharNew(e, n, DIVS)

            RatMaxCrack = GetTextToCharNew(e, n, vbCrLf)
            mycount = GetTextToCharNew(e, n, vbCrLf)
            DamageMethods.Clear()
            If mycount >= 0 Then
                For i = 0 To mycount
                    tmp1 = GetTextToCharNew(e, n, vbCrLf)
                    DamageMethods.Add(tmp1)
                Next
            End If
        End Sub
        ''' <summary>
        ''' Writes the settings as child elements of GENNAME, including UseMultithread and the
        ''' nested settlement options.
        ''' </summary>
        Public Sub WriteToXML(ByRef wn As XmlWriter, ByRef GENNAME As String, ByRef ID As String)
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", ID)
            wn.WriteElementString("DL1", DL1)
            wn.WriteElementString("SelectOnlyFloorLevel", SelectOnlyFloorLevel)
            wn.WriteElementString("EXP1", EXP1)
            wn.WriteElementString("RatMaxCrack", RatMaxCrack)

            WriteIntegerListToXML(wn, "DamageMethods", DamageMethods, "list")
            wn.WriteElementString("THETAdist", THETAdist)

            wn.WriteElementString("UseMultithread", UseMultithread)
            Call GlobalSettlementOptions.WriteToXML(wn, "Opts", "GlobalSettlementOptions")

            wn.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Matches child elements by name. Unknown names are ignored, absent ones keep their
        ''' current values, and InnerText is converted implicitly to each field's type.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As XmlNodeList)
            For Each x As XmlNode In wn
                Select Case x.LocalName
                    Case "DL1"
                        DL1 = x.InnerText
                    Case "SelectOnlyFloorLevel"
                        SelectOnlyFloorLevel = x.InnerText
                    Case "EXP1"
                        EXP1 = x.InnerText
                    Case "RatMaxCrack"
                        RatMaxCrack = x.InnerText
                    Case "DamageMethods"
                        Call ReadIntegerListFromXML(x, DamageMethods)
                    Case "THETAdist"
                        THETAdist = x.InnerText
                    Case "GlobalSettlementOptions"
                        Call GlobalSettlementOptions.ReadXML(x.ChildNodes)
                    Case "UseMultithread"
                        UseMultithread = x.InnerText
                End Select
            Next
        End Sub


        ''' <summary>
        ''' Resets and computes every extruded structure, either serially or in index chunks across
        ''' threads, then computes damage costs for the whole list.
        ''' </summary>
        Public Sub CalculateAllExtrudedStructures(ByRef B As List(Of ExtrudedStructure), ByRef DS() As DesignSection, ByRef G As GlobalSettlements,
                                ByRef WP As List(Of WallPerimeter), ByRef P3 As Project3D_Deep, ByRef ndtm As List(Of sDtm))
            Dim DamageSummary As New Building_SettlementDamage
            DamageSummary.DamageIndex_Hogging = -1
            DamageSummary.DamageIndex_Cr = -1
            DamageSummary.DamageIndexMax = -1
            DamageSummary.DamageIndex_BoscardinCording = -1
            If Not Enable_BuildingDamage Then
                For i = 0 To B.Count - 1
                    If B(i).DamageAnalysisMode <> 0 Then
                        MsgBox(Enablbldg_Warng, MsgBoxStyle.OkOnly, MyProgName & ":  Module not active")
                        Exit Sub
                    End If
                Next
            End If

            If B.Count < 50 Or Not UseMultithread Then


                For I = 0 To B.Count - 1
                    B(I).WallDamageResults.Clear()
                    B(I).WallDamageSummary = DamageSummary
                    If B(I).DamageAnalysisMode <> 0 Then
                        CalculateExtrudedStructureDamageAllStages(B(I), B(I).WallDamageResults, DS, G, WP, P3, ndtm)
                    End If
                Next
            Else 'multithread

                ' Prepares the shared state: clears the thread records, loads the total from P3
                ' into ExtrudedStructuresToCalc and empties Calculated.
                BuildDamageThreaders.Clear()
                Call BuildingDamageCalculatorWithThreads.SetExtrudedStrs(P3)
                Calculated.Clear()
                Dim ncor As Integer = Environment.ProcessorCount

                ' Aims for about 25 structures per thread, with at most one thread per processor.
                ' For example, 100 structures on 8 processors give ncor = Min(8, 4.0) = 4 and
                ' ProcItems = 100 / 4 + 1 = 26.
                ncor = Min(ncor, B.Count / 25)
                Dim ProcItems As Integer = B.Count / ncor + 1
                Dim myThreads As New List(Of Threading.Thread)
                iEX1 = 0
                For i = 0 To ncor

                    ' The loop runs to ncor inclusive but stops once every index has been handed
                    ' out. myThreads(i) stays in step with i because the exit happens before a
                    ' thread is added.
                    If iEX1 >= B.Count Then Exit For


                    ' Chunk ends are inclusive and capped at the last index. For 100 structures
                    ' with ProcItems 26 the ranges are 0-26, 27-53, 54-80 and 81-99, after which
                    ' iEX1 reaches 100 and the loop exits.
                    iEX2 = Math.Min(iEX1 + ProcItems, B.Count - 1)

                    BuildDamageThreaders.Add(New BuildingDamageCalculatorWithThreads() With {.i1 = iEX1, .i2 = iEX2})

                    Dim tFrom As Integer = iEX1
                    Dim tTo As Integer = iEX2
                    ' The worker takes its data from Project3D, GlobalSettlements3D and this
                    ' instance's ndtmSETTL, and its range from the captured tFrom and tTo.
                    myThreads.Add(New Threading.Thread(Sub() CalculateExtrStructure(Project3D.ExtrudedStructures, Project3D.DesignSections, GlobalSettlements3D, Project3D.WallPerimeters, Project3D, ndtmSETTL, tFrom, tTo)))
                    myThreads(i).Priority = System.Threading.ThreadPriority.Highest
                    myThreads(i).Start()
                    ' Each worker thread gets its own copy of iEX1 and iEX2 before it is created,
                    ' so the next pass of this loop can overwrite both.
                    wait(0.1)
                    iEX1 = iEX2 + 1
                Next

                ' Blocks here while polling Calculated; the Do loop after it then waits on
                ' CalcCompleted, which that polling sets before returning.
                Call CheckForThreadCalcsToFinish()
                Do Until FRM_CalcProgress.CalcCompleted

                    wait(1)
                    Application.DoEvents()
                Loop
                For i = 0 To myThreads.Count - 1
                    ' Aborts every worker, including any still running after a timeout or an
                    ' abandon.
                    myThreads(i).Abort()
                Next
                ' Any index missing from Calculated, for example because its thread was stopped,
                ' is reset and computed serially, so every structure ends with results.
                If Calculated.Count <> P3.ExtrudedStructures.Count Then

                    For I = 0 To B.Count - 1
                        If Calculated.Contains(I) = False Then

                            B(I).WallDamageResults.Clear()
                            B(I).WallDamageSummary = DamageSummary
                            If B(I).DamageAnalysisMode <> 0 Then
                                CalculateExtrudedStructureDamageAllStages(B(I), B(I).WallDamageResults, DS, G, WP, P3, ndtm)
                            End If
                        End If
                    Next
                End If
                Calculated.Clear()
            End If

            ' Runs on both the serial and threaded paths.
            Call CalculateDamageCostsAllBuildings(B, P3)
        End Sub
        ''' <summary>
        ''' Reads the chunk bounds from iEX1 and iEX2 at the moment it runs, so it must start before
        ''' the dispatcher moves them on.
        ''' </summary>
        Public Sub CalculateExtrStructureForThread()
            Dim iFrom As Integer = iEX1
            Dim iTo As Integer = iEX2
            CalculateExtrStructure(Project3D.ExtrudedStructures, Project3D.DesignSections, GlobalSettlements3D, Project3D.WallPerimeters, Project3D, ndtmSETTL, iFrom, iTo)
        End Sub
        ''' <summary>
        ''' Same as CalculateExtrStructureForThread, returning True when the chunk is done.
        ''' </summary>
        Public Function CalculateExtrStructureForTaskAsync()
            Dim iFrom As Integer = iEX1
            Dim iTo As Integer = iEX2
            CalculateExtrStructure(Project3D.ExtrudedStructures, Project3D.DesignSections, GlobalSettlements3D, Project3D.WallPerimeters, Project3D, ndtmSETTL, iFrom, iTo)
            Return True
        End Function

        ''' <summary>
        ''' Processes indices i1 to i2 inclusive, clamping i2 to the end of the list. Every
        ''' processed index, including mode-0 structures, is recorded in Calculated so that progress
        ''' counts it.
        ''' </summary>
        Public Sub CalculateExtrStructure(ByRef B As List(Of ExtrudedStructure), ByRef DS() As DesignSection, ByRef G As GlobalSettlements, ByRef WP As List(Of WallPerimeter), ByRef P3 As Project3D_Deep, ByRef ndtm As List(Of sDtm), ByRef i1 As Integer, ByRef i2 As Integer)
            Dim DamageSummary As New Building_SettlementDamage
            DamageSummary.DamageIndex_Hogging = -1
            DamageSummary.DamageIndex_Cr = -1
            DamageSummary.DamageIndexMax = -1
            DamageSummary.DamageIndex_BoscardinCording = -1

            For I = i1 To Min(i2, B.Count - 1)
                B(I).WallDamageResults.Clear()
                B(I).WallDamageSummary = DamageSummary
                If B(I).DamageAnalysisMode <> 0 Then
                    CalculateExtrudedStructureDamageAllStages(B(I), B(I).WallDamageResults, DS, G, WP, P3, ndtm)
                End If
                SyncLock Calculated
                    Calculated.Add(I)
                End SyncLock
            Next
        End Sub
        ''' <summary>
        ''' Resets the shared progress fields on FRM_CalcProgress, then polls on the calling thread
        ''' until the workers finish or the wait gives up.
        ''' </summary>
        Public Sub CheckForThreadCalcsToFinish()

            FRM_CalcProgress.CurrentItems = 0
            FRM_CalcProgress.InitialItems = ExtrudedStructuresToCalc.Count
            FRM_CalcProgress.AbandonCalc = False
            FRM_CalcProgress.CalcCompleted = False

            Dim FRMCalcProgress As New FRM_CalcProgress

            CheckExtrudedCalcProgress(FRMCalcProgress)

        End Sub


        ''' <summary>
        ''' Polls Calculated after each wait(1) and stops when its count reaches the total, when
        ''' more than 120 consecutive passes show no new finished structure, or when AbandonCalc is
        ''' set. Any progress resets the idle counter, so the limit applies to stalls, not total run
        ''' time.
        ''' </summary>
        Public Function CheckExtrudedCalcProgress(ByRef tempFRM As FRM_CalcProgress) As Boolean

            Dim i_total As Integer = ExtrudedStructuresToCalc.Count
            Dim icurrent As Integer
            Dim nElapsed As Double
            Dim CalcTimeOut As Double = 120 '120 seconds

            nElapsed = 0
            Do Until icurrent >= i_total
                wait(1)
                icurrent = Calculated.Count
                If FRM_CalcProgress.CurrentItems <> icurrent Then
                    FRM_CalcProgress.CurrentItems = icurrent
                    nElapsed = 0
                    If tempFRM IsNot Nothing Then tempFRM.Invalidate()
                    Application.DoEvents()
                Else
                    nElapsed += 1
                    If nElapsed > CalcTimeOut Then
                        FRM_CalcProgress.CalcCompleted = True
                        Exit Do
                    End If
                End If
                If FRM_CalcProgress.AbandonCalc Then Exit Do
            Loop

            ' Set on every exit path, so the caller's wait loop ends.
            FRM_CalcProgress.CalcCompleted = True
            If tempFRM IsNot Nothing Then tempFRM.Close()
            Return True
        End Function


        ''' <summary>
        ''' Single-structure version of the list routine: license check, reset, then compute if the
        ''' mode is nonzero. Costs are not computed here.
        ''' </summary>
        Public Sub CalculateSingleExtrudedStructure(ByRef B As ExtrudedStructure, ByRef DS() As DesignSection, ByRef G As GlobalSettlements,
                             ByRef WP As List(Of WallPerimeter), ByRef P3 As Project3D_Deep, ByRef nDTM As List(Of sDtm))

            Dim DamageSummary As New Building_SettlementDamage
            DamageSummary.DamageIndex_Hogging = -1
            DamageSummary.DamageIndex_Cr = -1
            DamageSummary.DamageIndexMax = -1
            DamageSummary.DamageIndex_BoscardinCording = -1
            If Not Enable_BuildingDamage Then
                If B.DamageAnalysisMode <> 0 Then
                    MsgBox(Enablbldg_Warng, MsgBoxStyle.OkOnly, MyProgName & ":  Module not active")
                    Exit Sub
                End If
            End If

            B.WallDamageResults.Clear()
            B.WallDamageSummary = DamageSummary
            If B.DamageAnalysisMode <> 0 Then
                CalculateExtrudedStructureDamageAllStages(B, B.WallDamageResults, DS, G, WP, P3, nDTM)
            End If
        End Sub
        Public Sub CalculateExtrudedStructureDamageAllStages(ByRef B As ExtrudedStructure, ByRef RES As List(Of BuildingWallSettlementResults),
              ByRef DS() As DesignSection, ByRef G As GlobalSettlements, ByRef WP As List(Of WallPerimeter),
               ByRef P3 As Project3D_Deep, ByRef nDTM As List(Of sDtm))


            ' Same choice as for buildings. In mode 2, a missing StageSettl returns before the
            ' summary step, leaving the results and summary as the caller reset them.
            Select Case B.DamageAnalysisMode
                Case 1 'based on design section settlements
                    B.DSindex = Min(DS.GetUpperBound(0), B.DSindex)
                    If DS(B.DSindex).IsCalculated Then
                        CalculateExtrudedStructureDamageAllStagesDesignSection(B, RES, DS(B.DSindex), DamageMethods)
                    End If

                Case 2 'based on global settlement analysis
                    If G.StageSettl Is Nothing Then Exit Sub
                    CalculateExtrudedStructureDamageAllStagesGlobal(B, G, RES, DS, WP, P3, nDTM)
            End Select

            B.SetCriticalBuildingDamageSummary()
        End Sub
        Public Sub CalculateExtrudedStructureDamageAllStagesGlobal(ByRef B As ExtrudedStructure, ByRef G As GlobalSettlements, ByRef RES As List(Of BuildingWallSettlementResults),
                           ByRef DS() As DesignSection, ByRef WP As List(Of WallPerimeter),
                           ByRef P3 As Project3D_Deep, ByRef nDTM As List(Of sDtm))
            Dim nST As Integer = DSmaxStages(DS)
            Call SetWallDamageResultsForExtrudedStructure(B, RES, nST)
            ' The shared DamageMethods list is passed directly rather than as a copy.
            Call SetSettlementsDamageFromGlobal_ExtrudedStructure(B, RES, G, DS, WP, DamageMethods, P3, nDTM)
        End Sub
        Public Sub CalculateExtrudedStructureDamageAllStagesDesignSection(ByRef B As ExtrudedStructure, ByRef RES As List(Of BuildingWallSettlementResults), ByRef DS As DesignSection, ByVal DamageMethods1 As List(Of Integer))
            Dim nST As Integer = DS.GetNumberOfStages
            Call SetWallDamageResultsForExtrudedStructure(B, RES, nST)
            Call SetSettlementAndDHbasedOnDS_ExtrudedStructure(B, DS, RES, DamageMethods1)
        End Sub
        Public Sub SetSettlementAndDHbasedOnDS_ExtrudedStructure(ByRef B As ExtrudedStructure,
        ByRef DS As DesignSection, ByRef RES As List(Of BuildingWallSettlementResults),
         ByRef DamageMethods1 As List(Of Integer))
            Dim tmp1 As Double = GlobalSettlementOptions.ReturnDistributionAngleForDX
            Dim angl_RAD As Double = tmp1 * PI / 180

            For I = 0 To RES.Count - 1
                RES(I).SetSettlementAndDHbasedOnDS(B, DS, DamageMethods1, angl_RAD, EXP1)
            Next
        End Sub
        Public Sub SetSettlementsDamageFromGlobal_ExtrudedStructure(ByRef B As ExtrudedStructure, ByRef RES As List(Of BuildingWallSettlementResults),
          ByRef G As GlobalSettlements, ByRef DS() As DesignSection, ByRef WP As List(Of WallPerimeter),
                ByRef DamageMethods1 As List(Of Integer), ByRef P3 As Project3D_Deep, ByRef nDTM As List(Of sDtm))
            Dim tmp1 As Double = GlobalSettlementOptions.ReturnDistributionAngleForDX
            Dim angl_DEG As Double = tmp1
            Dim angl_RAD As Double = angl_DEG * PI / 180
            ' DS(0) supplies the project information for every wall; any Nothing entry in RES is
            ' replaced by a fresh result first, so each wall has an object to compute into.
            Dim GlobEstateSettl As ProjectInformation = DS(0).ProjectInfo
            For I = 0 To RES.Count - 1
                If I > RES.Count - 1 Then Exit Sub
                If RES(I) Is Nothing Then
                    RES(I) = New BuildingWallSettlementResults
                End If
                RES(I).SetSettlementAndDXFromGlobalStageSettlement(B, G, GlobEstateSettl, angl_RAD, WP, DS, DamageMethods1, P3, nDTM, True, EXP1)
            Next
        End Sub
        ''' <summary>
        ''' Produces one result per wall, in the order of B.Walls, with the wall's position passed
        ''' as iWall.
        ''' </summary>
        Public Sub SetWallDamageResultsForExtrudedStructure(ByRef B As ExtrudedStructure, ByRef RES As List(Of BuildingWallSettlementResults), ByVal nST As Integer)
            RES.Clear()

            Dim iWall As Integer = -1
            Dim MyDL1 As Double = DL1
            For Each W In B.Walls
                iWall += 1
                ' A negative WallHeight triggers calculating the top elevation from the vertical
                ' projection and triangles before the result is generated.
                If W.WallHeight < 0 Then W.TopEL = W.GetTopEL(B.VertProj, B.Triangles)
                RES.Add(BuildingDamageGeneratorForExtrudedStructures.GenerateForExtrudedWall(W, nST, MyDL1, iWall))
            Next
        End Sub

        ''' <summary>
        ''' Does nothing when AnalysisMode is 0 or below. With a matching profile, unit costs are
        ''' set per wall and stage, then per-stage totals per structure. The project summary is
        ''' built either way, using the largest last-stage index found, or 0 if none.
        ''' </summary>
        Public Sub CalculateDamageCostsAllBuildings(ByRef B As List(Of ExtrudedStructure), ByRef P3 As Project3D_Deep)
            Dim i As Integer = 0
            Dim Max_DamageCostSTIndex As Integer
            If P3.BuildingDamageCostAnalysis.AnalysisMode <= 0 Then Exit Sub
            Dim myprofile = P3.GetBuildingDamageCostProfileByTag(P3.BuildingDamageCostAnalysis.ProfileTag)
            If myprofile IsNot Nothing Then

                For iB = 0 To B.Count - 1
                    i = 0
                    CalculateDamageCostsPerAreaForList(myprofile, B(iB).WallDamageResults)
                    Dim nSTlast As Integer
                    ' The last stage index comes from the first wall's stage list; a structure
                    ' with no wall results throws here and falls back to DSmaxStages of the
                    ' project's design sections.
                    Try
                        nSTlast = B(iB).WallDamageResults(0).RES.Count - 1
                    Catch ex As Exception
                        nSTlast = DSmaxStages(P3.DesignSections)
                    End Try
                    Max_DamageCostSTIndex = Math.Max(nSTlast, Max_DamageCostSTIndex)

                    Call CalculateDamageCostExtrudedStructureAllStages(B(iB), nSTlast)
                Next
            End If

            Call SetBuildingDamageSummaryForProject(B, P3, Max_DamageCostSTIndex)
        End Sub
        Public Shared Sub CalculateDamageCostsPerAreaForList(ByRef C As BuildingDamageCostProfile, ByRef RES As List(Of BuildingWallSettlementResults))
            ' Applies the cost profile to every wall result in the list.
            For Each B1 In RES
                CalculateDamageCostsPerArea(C, B1)
            Next
        End Sub
        Public Shared Sub SetMaxDamageCosts(ByRef B As Building)
            B.WallDamageSummary.TotalCostAverageMax = 0
            B.WallDamageSummary.TotalCost95percentMax = 0
            For Each W In B.WallDamageResults
            Next
        End Sub
        ''' <summary>
        ''' For each stage, the strain eT is scaled by |gammaAve / gammaMax| when both are nonzero;
        ''' for example, eT 0.002 with gammaAve 0.0005 and gammaMax 0.001 gives 0.001. The profile
        ''' is read at that absolute strain, and both costs are multiplied by the general cost per
        ''' unit area. Stages with eT of 0 keep their existing cost values.
        ''' </summary>
        Public Shared Sub CalculateDamageCostsPerArea(ByRef C As BuildingDamageCostProfile, ByRef RES As BuildingWallSettlementResults)
            Dim str As Double
            For i = 0 To RES.RES.Count - 1
                str = RES.RES(i).SettleDamage.eT
                If str = 0 Then Continue For
                If RES.RES(i).SettleDamage.gammaMax <> 0 And
                                    RES.RES(i).SettleDamage.gammaAve <> 0 Then
                    str *= Abs(RES.RES(i).SettleDamage.gammaAve / RES.RES(i).SettleDamage.gammaMax)
                End If
                Dim CostAtStrain As BuildingDamageCost = C.ReturnAverageAndTotalCostProfileAtStrainValue(Abs(str))
                Call SetDamageUnitCosts(RES.RES(i).SettleDamage, CostAtStrain.COST_AVERAGE * C.GeneralPropertyCostPerUnitArea, CostAtStrain.COST_95_PERCENT * C.GeneralPropertyCostPerUnitArea)
            Next
        End Sub
        Public Shared Sub PassValueToDouble(ByRef v As Double, ByRef ValToSet As Double)
            v = ValToSet
        End Sub
        ''' <summary>
        ''' A NaN from the lookup is stored as 0, so later sums of unit costs are not turned into
        ''' NaN.
        ''' </summary>
        Public Shared Sub SetDamageUnitCosts(ByRef v As Building_SettlementDamage, ByRef cAVE As Double, ByRef c95 As Double)
            v.UnitAreaCost95percent = c95
            v.UnitAreaCostAverage = cAVE
            If Double.IsNaN(v.UnitAreaCost95percent) Then v.UnitAreaCost95percent = 0
            If Double.IsNaN(v.UnitAreaCostAverage) Then v.UnitAreaCostAverage = 0
        End Sub
        ''' <summary>
        ''' Rebuilds the project summary. Totals are summed over structures with non-NaN maxima,
        ''' damage measures are taken as maxima, and unit costs are averaged over structures with a
        ''' positive total; for example, unit costs 10 and 30 average to 20. One entry is then added
        ''' per stage from 0 to nST.
        ''' </summary>
        Public Sub SetBuildingDamageSummaryForProject(ByRef BL As List(Of ExtrudedStructure), ByRef P3 As Project3D_Deep, ByRef nST As Integer)
            P3.BuildingDamageSummary = New Building_SettlementDamage
            P3.BuildingDamageSummaryStage.Clear()
            P3.BuildingDamageMaxForView = New BuildingDamageCost
            P3.BuildingDamageSummary.DZmax = 0
            With P3.BuildingDamageSummary
                Dim c As Integer = 0

                For Each B In BL
                    If Not Double.IsNaN(B.WallDamageSummary.TotalCostAverageMax) Then
                        .TotalCostAverageMax += B.WallDamageSummary.TotalCostAverageMax
                        .TotalCost95percentMax += B.WallDamageSummary.TotalCost95percentMax
                        ' The maxima start from a fresh Building_SettlementDamage on each run.
                        Call PassMaxToBuildingSettelementDamage(P3.BuildingDamageSummary, B.WallDamageSummary)

                        P3.BuildingDamageSummary.DZmax = Math.Max(P3.BuildingDamageSummary.DZmax, B.WallDamageSummary.DZmax)
                        If B.WallDamageSummary.TotalCostAverageMax > 0 Then
                            If Double.IsNaN(B.WallDamageSummary.UnitAreaCostAverage) = False Then
                                c += 1
                                .UnitAreaCost95percent += B.WallDamageSummary.UnitAreaCost95percent
                                .UnitAreaCostAverage += B.WallDamageSummary.UnitAreaCostAverage
                                ' The view limits track the largest unit-area costs among
                                ' structures with a positive total.
                                P3.BuildingDamageMaxForView.COST_AVERAGE = Max(B.WallDamageSummary.UnitAreaCostAverage, P3.BuildingDamageMaxForView.COST_AVERAGE)
                                P3.BuildingDamageMaxForView.COST_95_PERCENT = Max(B.WallDamageSummary.UnitAreaCost95percent, P3.BuildingDamageMaxForView.COST_95_PERCENT)
                                P3.BuildingDamageMaxForView.TOTAL_AVERAGE_COST = Max(B.WallDamageSummary.UnitAreaCostAverage, P3.BuildingDamageMaxForView.TOTAL_AVERAGE_COST)
                                P3.BuildingDamageMaxForView.TOTAL_95_COST = Max(B.WallDamageSummary.UnitAreaCost95percent, P3.BuildingDamageMaxForView.TOTAL_95_COST)
                            End If
                        End If
                    End If
                Next
                If c > 0 Then
                    .UnitAreaCostAverage *= (1 / c)
                    .UnitAreaCost95percent *= (1 / c)
                End If
                ' Produces nST + 1 stage entries. A structure with fewer stages contributes its
                ' last stage; for example, a structure with 3 stage costs adds stage 2 to stages
                ' 2, 3 and 4.
                For iST = 0 To nST
                    With P3.BuildingDamageSummaryStage
                        Dim tempD As New Building_SettlementDamage
                        c = 0

                        For Each B In BL
                            Dim LastCostValue As Integer = B.DamageStageCosts.Count - 1
                            LastCostValue = Min(LastCostValue, iST)
                            If LastCostValue >= 0 Then
                                If Double.IsNaN(B.DamageStageCosts(LastCostValue).TOTAL_AVERAGE_COST) = False Then
                                    With tempD
                                        .TotalCost95percentMax += B.DamageStageCosts(LastCostValue).TOTAL_95_COST
                                        .TotalCostAverageMax += B.DamageStageCosts(LastCostValue).TOTAL_AVERAGE_COST
                                        If B.DamageStageCosts(LastCostValue).TOTAL_AVERAGE_COST > 0 Then
                                            c += 1
                                            .UnitAreaCost95percent += B.DamageStageCosts(LastCostValue).COST_95_PERCENT
                                            .UnitAreaCostAverage += B.DamageStageCosts(LastCostValue).COST_AVERAGE
                                        End If
                                    End With
                                End If
                            End If
                        Next
                        If c > 0 Then
                            tempD.UnitAreaCostAverage *= (1 / c)
                            tempD.UnitAreaCost95percent *= (1 / c)
                        End If
                        P3.BuildingDamageSummaryStage.Add(tempD)
                    End With
                Next
            End With
            ' When no positive unit cost was found, all view limits become 100, so none is left at
            ' 0.
            If P3.BuildingDamageMaxForView.COST_AVERAGE = 0 Then
                P3.BuildingDamageMaxForView.COST_AVERAGE = 100
                P3.BuildingDamageMaxForView.COST_95_PERCENT = 100
                P3.BuildingDamageMaxForView.TOTAL_95_COST = 100
                P3.BuildingDamageMaxForView.TOTAL_AVERAGE_COST = 100
            End If

        End Sub
        Public Shared Sub PassMaxToBuildingSettelementDamage(ByRef o As Building_SettlementDamage, ByRef B As Building_SettlementDamage)
            ' Each damage measure becomes the larger of the two values, so o accumulates maxima
            ' across repeated calls.
            o.eH = Math.Max(o.eH, B.eH)
            o.eM = Math.Max(o.eM, B.eM)
            o.eT = Math.Max(o.eT, B.eT)
            o.eP = Math.Max(o.eP, B.eP)
            o.CrPmax = Math.Max(o.CrPmax, B.CrPmax)
            o.CrTmax = Math.Max(o.CrTmax, B.CrTmax)
            o.Ct = Math.Max(o.Ct, B.Ct)
            o.DamageIndexMax = Math.Max(o.DamageIndexMax, B.DamageIndexMax)
            o.DamageIndex_BoscardinCording = Math.Max(o.DamageIndex_BoscardinCording, B.DamageIndex_BoscardinCording)
            o.DamageIndex_Cr = Math.Max(o.DamageIndex_Cr, B.DamageIndex_Cr)
            o.DamageIndex_Hogging = Math.Max(o.DamageIndex_Hogging, B.DamageIndex_Hogging)
            o.gammaAve = Math.Max(o.gammaAve, B.gammaAve)
            o.gammaMax = Math.Max(o.gammaMax, B.gammaMax)
            o.Beta = Math.Max(o.Beta, B.Beta)
        End Sub

        ''' <summary>
        ''' Rebuilds DamageStageCosts with nST + 1 entries, keeping the largest total costs over all
        ''' stages. The unit costs then equal those maxima divided by the base area, and are set
        ''' only when the estimated floor area is positive.
        ''' </summary>
        Public Shared Sub CalculateDamageCostExtrudedStructureAllStages(ByRef E As ExtrudedStructure, ByRef nST As Integer)
            E.DamageStageCosts.Clear()
            Dim TotalFloorArea As Double = E.ReturnTotalEstimatedBuildingFloorArea
            Dim BaseArea As Double = E.ReturnBaseArea
            E.WallDamageSummary.TotalCost95percentMax = 0
            E.WallDamageSummary.TotalCostAverageMax = 0
            For i = 0 To nST
                Dim C As BuildingDamageCost = CalculateDamageCostExtrudedStructureAtStage(E, i, TotalFloorArea)
                E.WallDamageSummary.TotalCostAverageMax = Math.Max(E.WallDamageSummary.TotalCostAverageMax, C.TOTAL_AVERAGE_COST)
                E.WallDamageSummary.TotalCost95percentMax = Math.Max(E.WallDamageSummary.TotalCost95percentMax, C.TOTAL_95_COST)
                E.DamageStageCosts.Add(C)
            Next

            If TotalFloorArea > 0 Then
                E.WallDamageSummary.UnitAreaCostAverage = E.WallDamageSummary.TotalCostAverageMax / BaseArea
                E.WallDamageSummary.UnitAreaCost95percent = E.WallDamageSummary.TotalCost95percentMax / BaseArea
            End If

        End Sub

        ''' <summary>
        ''' Computes an area-weighted mean of the walls' unit costs at stage MyN, weighting each by
        ''' its footing Bx × By. For example, areas 2 and 6 with costs 10 and 30 give (20 + 180) / 8
        ''' = 25, and a floor area of 400 then gives a total of 10000. A wall whose index or stage
        ''' is missing throws and is skipped.
        ''' </summary>
        Public Shared Function CalculateDamageCostExtrudedStructureAtStage(ByRef E As ExtrudedStructure, ByRef MyN As Integer, ByRef TotalFloorArea As Double) As BuildingDamageCost
            Dim totalA As Double
            Dim accountArea As Double
            Dim C As New BuildingDamageCost
            For Each W In E.WallDamageResults
                Try
                    Dim EW = E.Walls(W.Index)
                    accountArea = EW.Foot.Bx * EW.Foot.By
                    C.COST_AVERAGE += W.RES(MyN).SettleDamage.UnitAreaCostAverage * accountArea
                    C.COST_95_PERCENT += W.RES(MyN).SettleDamage.UnitAreaCost95percent * accountArea
                    totalA += accountArea
                Catch ex As Exception
                End Try
            Next
            ' With no usable wall, the sums stay at 0 and so do both totals.
            If totalA > 0 Then
                C.COST_AVERAGE *= (1 / totalA)
                C.COST_95_PERCENT *= (1 / totalA)
            End If

            C.TOTAL_95_COST = C.COST_95_PERCENT * TotalFloorArea
            C.TOTAL_AVERAGE_COST = C.COST_AVERAGE * TotalFloorArea
            Return C
        End Function

    End Class

End Module
