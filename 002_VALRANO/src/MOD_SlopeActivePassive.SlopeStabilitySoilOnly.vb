' Runs a soil-only slope stability case on this sliding surface and sets up an automatic
' passive-surface search. AnalyzeSlopeStabilityCaseSoilOnly works through these steps in order:
' resolve a slope soil code, divide the surface into slices, build slice base and water terms, add
' line loads, surcharges and footings, apply active-wall forces and an optional external thrust,
' then call Slope_MorgensternPrice. The outer AnalyzePassiveSurfaceAutoIteration overload clears
' thrust state and fills the search settings from DS.SlopeSR(0), the 3D limits and the ground
' arrays. The inner overload then sets the search ranges by wall side and runs
' AnalyzePassiveSurfaceAutoIterationFull, ending with Copy(Me, SF).
Imports VALRANO.ModBorings

Partial Module MOD_SlopeActivePassive
    Partial Public Class CriticalFailureSearch
        Inherits SlidingSurface

        Public Sub AnalyzeSlopeStabilityCaseSoilOnly(ByRef MyN As Integer, ByRef DS As DesignSection,
                                                     ByRef tempUserCode As General_SoilCode,
                                                     ByRef DR_Side As Integer,
                                                     ByRef MyB As Boring,
                                                     ByRef MySoils() As Soil,
                                                     ByRef SS As SlopeSearch,
                                                     ByRef SLP As SlopePoint,
                                                     ByRef R As Double, ByRef Windex As Integer, ByRef UserSoilCase1 As Integer,
                                                     ByRef Xground() As Double,
                                                     ByRef Zground() As Double,
                                                     ByRef UseCustomLineMode As Boolean,
                                                     ByRef CustomFailureSurface As SurfaceLine,
                                                     ByRef UseSlopeCodeB As Boolean,
                                                     ByRef y3Dmin As Double,
                                                     ByRef y3Dmax As Double,
                                                     ByRef OptForceCustomSurface As Boolean,
                                                     ByRef OptConsiderActiveLoad As Boolean,
                                                     ByRef FXact As Double,
                                                     ByRef FZact As Double,
                                                     ByRef Zact As Double,
                                                     ByRef Xact As Double, ByRef MyScratch As ScratchWriter, ByRef OptRecordScratch As Boolean, ByRef P3 As Project3D_Deep)

            ' SL0 holds a one-entry soil code array. ReturnSlopeCodeCase fills S(0) and also sets
            ' WaterOK by reference, and both are passed on to Qy_Slice, the load step and the base
            ' reduction.
            Dim SL0 As General_SoilCode
            ReDim SL0.S(0)
            Dim WaterOK As Boolean
            SL0.S(0) = ReturnSlopeCodeCase(MyN, tempUserCode, UserSoilCase1, DS, SS, WaterOK)

            Dim ThereIsPoorIssue As Boolean = False

            ' Reset to 1 on every call, so a value left in this field by an earlier case is not
            ' reused.
            MP_CorrectionFactorUnblancedX = 1


            '*************************** SlopeSearch.Type = 1 PASSIVE SURFACE **********************************88
            Select Case SS.Type
                'MANUAL USER DEFINED CIRCLE
                Case 0
                    'Do Nothing
                Case 1
                    ' These are fields and nothing here sets them back, so they stay True after a
                    ' type 1 run. Types 0 and 2 leave them as they were. OptionIncludeWaterOnSides
                    ' is passed into SetSlicesCustomLimits below.
                    OptionIncludeWaterOnSides = True
                    OptionIncludeMomentsOnLoads = True

                    'AUTO ITERATION PASSIVE SURFACE


                Case 2
                    'UDES
            End Select

            ' Stored on the instance before slicing, because the later calls receive Me rather
            ' than these parameters.
            Me.R = R
            Me.DR_Side = DR_Side

            '******************SLICES DIVISION FOR DEFAULT OR USER DEFINED **********************
            SetSlicesCustomLimits(MyN, DR_Side, DS, MyB, MySoils, SS, SLP, R, Windex, tempUserCode, OptionIncludeWaterOnSides, Xground, Zground, UseCustomLineMode, CustomFailureSurface, UseSlopeCodeB, False, 1.0, OptForceCustomSurface, P3, True)

            '***NOW PROCEED WITH SLICE BASE PROPERTIES AND ANALYSIS CALCULATIONS
            Dim tempD As Integer = 0

            ' The 3D limits given here are the YlimMIN and YlimMax fields, not the y3Dmin and
            ' y3Dmax parameters, which are used only by MP_LoadsAddQX_MFX.
            Qy_Slice(MyN, YlimMIN, YlimMax, Me, SS, DS, SL0, DR_Side, tempD, False, 1.0, WaterOK, SLP, P3)
            ' Only SS.Type 3 raises this flag, which is handed to Slope_MorgensternPrice.
            If SS.Type = 3 Then ThereIsPoorIssue = True
            MP_CalculateMXwater(Me)

            '****************ADD FORCE SLICE BY SLICE*********************************************




            MP_LoadsAddQX_MFX(MyN, DR_Side, DS.LineLoads, DS.Surcharges, Me.Slices, DS, SL0, WaterOK, 0, SLP, y3Dmin, y3Dmax, P3.Footings, P3)

            '57 IF SELECTED RESTORE BASE STRESS DISTRIBUTION
            ReduceSliceBaseParametersForCombinationFS_RES(Me.Slices, DS, MyN, tempUserCode, WaterOK, SL0)

            '******************PASSIVE PRESSURE FROM ACTIVE WALLS**********************

            MP_PlaceActiveWallFxFyMXY(Me, DS, MyN, tempUserCode, MySoils, MyB, SS, SLP, UseSlopeCodeB, MyScratch, OptRecordScratch, P3)

            ' The external thrust is applied with its X component negated and is placed on one end
            ' slice. For DR_Side <= 0 it goes on the last slice: with 20 slices that is
            ' Slices(19). Otherwise it goes on Slices(0).
            If OptConsiderActiveLoad = True Then
                'active load is from internal mechanism UDES in this case
                Dim ActiveThrustSign As Integer = -1
                If DR_Side <= 0 Then
                    Dim DXsign As Integer = Me.Slices.GetUpperBound(0)

                    Me.Slices(DXsign).Force_GenerateMomentsForcesXYToSlices(ActiveThrustSign * FXact, FZact, Xact, Zact, DR_Side, True, True)
                Else
                    Me.Slices(0).Force_GenerateMomentsForcesXYToSlices(ActiveThrustSign * FXact, FZact, Xact, Zact, DR_Side, True, True)
                End If

            End If


            ' Cleared here, after all forces are placed and just before the Morgenstern-Price
            ' call.
            FSrotExists = False

            'CALCULATE FX MOMENTUM
            Slope_MorgensternPrice(MyN, DS, Me, SS, MyB, DR_Side, SLP, YlimMIN, YlimMax, DS.ProjectInfo.UnitSystem,
                                   MySoils, tempUserCode, ThereIsPoorIssue)

        End Sub

        ''' <summary>
        ''' Scans walls 0 through GetNumberOfWalls() inclusive and returns the first index whose
        ''' stage MyN has an active wall and where x lies strictly between the last SurfaceL X and
        ''' the first SurfaceR X. Both bounds are rounded to 4 decimals, but x itself is compared
        ''' unrounded. Example: bounds of 10.00004 and 12 become 10 and 12, so x = 11 returns i,
        ''' while x = 12 returns -1.
        ''' </summary>
        Public Shared Function SurfacePointIsWithinActiveWall(ByRef x As Double, ByRef MyN As Integer, ByRef DS As DesignSection) As Integer
            Dim Xresult As Integer = -1
            Dim XtempD As Double = Math.Round(x, 4)
            For i As Integer = 0 To DS.GetNumberOfWalls()
                If DS.Staging(i).S(MyN).AnyWallIsActive = True Then
                    If x > Math.Round(DS.Staging(i).S(MyN).SurfaceL(DS.Staging(i).S(MyN).SurfaceL.GetUpperBound(0)).X, 4) And x < Math.Round(DS.Staging(i).S(MyN).SurfaceR(0).X, 4) Then
                        Return i
                    End If
                End If

            Next
            Return -1
        End Function


        Public Sub AnalyzePassiveSurfaceAutoIteration(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef MyB As Boring, ByRef MySoils() As Soil, ByRef SF As SlidingSurface, ByRef TXT_Up As TextBox, ByRef MyFRM As FormMainNew, ByRef OptAllowTensionCrack As Boolean, ByRef OptRefreshForm As Boolean, ByRef RS_Side As Integer, ByRef OptUseEQK As Boolean, ByRef OptUseCustomSurface As Boolean, ByRef P3 As Project3D_Deep)

            ' Thrust state is cleared before any search so that results from an earlier run are
            ' not reported.
            Me.ThrustIsCalculated = False
            Me.FX = 0

            Dim tempUserCode As General_SoilCode
            ' tempUserCode is reset and then filled for stage MyN and the current user soil code
            ' index. That index, tempI, is later passed as UserSoilCase1.
            Reset_SoilCode(tempUserCode)
            Dim tempI As Integer = DS.Return_CurrentUserSoilCode
            DS.Return_TempUserCode(MyN, tempI, tempUserCode)
            SL = DS.SlopeSR(0)
            ' Both starting increments take MyDXstart.
            SL.AUTO_DXi = MyDXstart
            SL.AUTO_DYi = MyDXstart

            SL.AUTO_nP = nPoints
            ' DX is only capped when DXslice is positive. For example, DX 1.0 with DXslice 0.5
            ' gives 0.5, and DXslice 0 leaves DX unchanged.
            If Me.DXslice > 0 Then SL.DX = Math.Min(SL.DX, DXslice)
            SL.AUTO_MaxIter = 1000
            SetOutOfPlane3Dlimits(MyN, DS.Staging(0).MyWall, DS, SL, P3)

            ' Read after SetOutOfPlane3Dlimits has run, then passed by reference down to the
            ' search.
            Dim y3Dmin As Double = YlimMIN
            Dim y3Dmax As Double = YlimMax
            Dim Xground(), Zground() As Double
            SetGroundSurfaceArray(MyN, DS, Xground, Zground, True)
            AnalyzePassiveSurfaceAutoIteration(MyN, DS, tempUserCode, MyB, MySoils, SF, TXT_Up, tempI, Xground, Zground, False, y3Dmin, y3Dmax, MyFRM, OptAllowTensionCrack, OptRefreshForm, RS_Side, OptUseEQK, OptUseCustomSurface, P3)

        End Sub
        Public Sub AnalyzePassiveSurfaceAutoIteration(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef MyB As Boring, ByRef MySoils() As Soil, ByRef SF As SlidingSurface, ByRef TXT_Up As TextBox, ByRef UserSoilCase1 As Integer, ByRef Xground() As Double, ByRef Zground() As Double, ByRef UseSlopeCodeB As Boolean, ByRef y3Dmin As Double, ByRef y3Dmax As Double, ByRef MyFRM As FormMainNew, ByRef OptAllowTensionCrack As Boolean, ByRef OptRefreshForm As Boolean, ByRef RS_Side As Integer, ByRef OptUseEQK As Boolean, ByRef OptUseCustomSurface As Boolean, ByRef P3 As Project3D_Deep)

            ' Only one end of the surface is searched; the other end is pinned at PTbase.X. With
            ' RS_Side = -1, the left end ranges over XlimitMIN to XlimitMAX, the right end is
            ' fixed, and DR_Side becomes 1.
            If RS_Side <= 0 Then
                'RAISED WALL LEFT SIDE AUTO IS RIGHT TO LEFT
                SL.AUTO_XLmin = XlimitMIN : SL.AUTO_XLmax = XlimitMAX
                SL.AUTO_XRmax = PTbase.X : SL.AUTO_XRmin = PTbase.X
            Else
                'RAISED WALL RIGHT SIDE AUTO IS LEFT TO RIGHT
                SL.AUTO_XLmax = PTbase.X : SL.AUTO_XLmin = PTbase.X
                SL.AUTO_XRmin = XlimitMIN : SL.AUTO_XRmax = XlimitMAX
            End If

            SL.AUTO_Use = True
            SL.Type = 1 ' passive surface
            ' DR_Side is always the opposite of RS_Side.
            DR_Side = -RS_Side

            Dim CustomSurface As New SurfaceLine

            If OptUseCustomSurface = True Then
                Dim CustomSurfaceB As ModBorings.SurfaceLine
                Dim CustomSurfaces As List(Of ModBorings.SurfaceLine)
                ' The custom surface is item 0 of the stage's CustomSlopeSurface list, so an empty
                ' list makes Item(0) throw.
                CustomSurfaces = DS.Staging(0).S(MyN).CustomSlopeSurface
                CustomSurfaceB = CustomSurfaces.Item(0)
                AnalyzePassiveSurfaceAutoIterationFull(MyN, DS, tempUserCode, RS_Side, MyB, MySoils, 0, SF, TXT_Up, UserSoilCase1, DS.UseCustomLineMode, Xground, Zground, UseSlopeCodeB, y3Dmin, y3Dmax, MyFRM, OptAllowTensionCrack, OptRefreshForm, OptUseEQK, OptUseCustomSurface, CustomSurfaceB, P3)
                ' The surface was passed ByRef into the search and is stored back at index 0, so
                ' whatever the search leaves in it replaces the list entry.
                CustomSurfaces(0) = CustomSurfaceB
            Else
                ' Without a custom surface, a new empty SurfaceLine fills the parameter slot.
                Dim CustomsurfaceParameter As New SurfaceLine
                AnalyzePassiveSurfaceAutoIterationFull(MyN, DS, tempUserCode, RS_Side, MyB, MySoils, 0, SF, TXT_Up, UserSoilCase1, DS.UseCustomLineMode,
                                                       Xground, Zground, UseSlopeCodeB, y3Dmin, y3Dmax, MyFRM, OptAllowTensionCrack, OptRefreshForm, OptUseEQK, OptUseCustomSurface, CustomsurfaceParameter, P3)
            End If

            ' Runs only after the full search returns, as the last step.
            Copy(Me, SF)
        End Sub

    End Class

End Module
