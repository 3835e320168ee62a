' Resets or creates the active and passive pressure calculators for every construction stage, and
' sets up and runs an automatic search for a critical active failure surface. The reset routine
' walks staging set 0, and set 1 as well when a right wall is used. In CriticalFailureSearch, the
' first AnalyzeActiveSurfaceAutoIteration overload clears the results and loads the stage's user
' soil code. It then configures the slope search, the out-of-plane limits and the ground profile,
' and calls the second overload. That overload pins the search endpoints according to DR_Side,
' hands off to AnalyzeActiveSurfaceAutoIterationFull, then passes Me and SF to Copy.
Partial Module MOD_SlopeActivePassive
    ''' <summary>
    ''' Calculators that already exist are kept and only marked as not calculated, so nothing
    ''' computed before is read as current; missing ones are created from the project info.
    ''' </summary>
    Sub ActivePassiveAutoSearchResetCalc(ByRef DS As DesignSection)
        ' The upper bound is inclusive, so a section reporting 3 stages visits indices 0 through
        ' 3, four entries in all.
        For i = 0 To DS.GetNumberOfStages()
            If (DS.Staging(0).S(i).ActiveCFS IsNot Nothing) Then
                DS.Staging(0).S(i).ActiveCFS.IsCalculated = False
            Else
                DS.Staging(0).S(i).ActiveCFS = New ActivePassivePressureCalculator(DS.ProjectInfo)
            End If
            If (DS.Staging(0).S(i).PassiveCFS IsNot Nothing) Then
                DS.Staging(0).S(i).PassiveCFS.IsCalculated = False
            Else
                DS.Staging(0).S(i).PassiveCFS = New ActivePassivePressureCalculator(DS.ProjectInfo)
            End If
        Next
        ' Staging set 1 is touched only when the right wall is in use, so its calculators can stay
        ' Nothing otherwise.
        If DS.UseRightWall Then
            For i = 0 To DS.GetNumberOfStages()
                If (DS.Staging(1).S(i).ActiveCFS IsNot Nothing) Then
                    DS.Staging(1).S(i).ActiveCFS.IsCalculated = False
                Else
                    DS.Staging(1).S(i).ActiveCFS = New ActivePassivePressureCalculator(DS.ProjectInfo)
                End If
                If (DS.Staging(1).S(i).PassiveCFS IsNot Nothing) Then
                    DS.Staging(1).S(i).PassiveCFS.IsCalculated = False
                Else
                    DS.Staging(1).S(i).PassiveCFS = New ActivePassivePressureCalculator(DS.ProjectInfo)
                End If
            Next
        End If
    End Sub


    Partial Class CriticalFailureSearch
        Inherits MOD_SlopeStabl.SlidingSurface
        '''''
        'RESULTS
        '''''
        Public PTbase As Dpoint
        Public SlopeStabIsCalculated As Boolean
        Public SLPcrit As MOD_SlopeStabl.SlopePoint
        Public XlimitMIN As Double
        Public XlimitMAX As Double
        Public nPoints As Integer
        Public MyDXtol As Double
        Public MyDXstart As Double
        Public DXslice As Double
        Public SL As MOD_SlopeStabl.SlopeSearch
        Public FX As Double
        Public FXnoEQ As Double
        Public FX_EQ As Double
        Public Zact As Double
        Public MySurface As MOD_SlopeStabl.SlidingSurface
        Public ThrustIsCalculated As Boolean
        Public MyRS_Side As Integer
        Public MyDetect As MOD_NewDrawingFunctions.DetectionPath  'Detect
        Public Is3D As Boolean
        Public Width3D As Double 'Detect
        Public RC_Side As Double
        Public UseSVE3DLimit As Boolean
        Public SVE3Dmax As Double 'Detect
        Public IncludeNailsInRes As Boolean
        ''' <summary>
        ''' The default of 1 equals InitialIncrement_Exponential.
        ''' </summary>
        Public InitialIncrementType As Integer = 1
        Public Const InitialIncrement_Equal As Integer = 0
        Public Const InitialIncrement_Exponential As Integer = 1
        Public StepIncrement As Double = 1.25

        Sub AnalyzeActiveSurfaceAutoIteration(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef MyB As Boring, ByRef MySoils() As Soil, ByRef SF As MOD_SlopeStabl.SlidingSurface, ByRef TXT_Up As TextBox, ByRef MyFRM As FormMainNew, ByRef OptAllowTensionCrack As Boolean, ByRef OptRefreshForm As Boolean, ByRef OptUseEQK As Boolean, ByVal OptUseCustomSurface As Boolean, ByRef MyScratch As MOD_ScratchWriter.ScratchWriter, ByRef OptRecordScratch As Boolean, ByRef P3 As Project3D_Deep, ByRef Windex As Integer)
            ' Clearing the thrust flag and FX first means a failed or interrupted search leaves no
            ' result from an earlier run.
            ThrustIsCalculated = False
            Me.FX = 0
            Dim tempUserCode As General_SoilCode
            Reset_SoilCode(tempUserCode)
            Dim UserSoilCase1 As Integer = DS.Return_CurrentUserSoilCode()
            DS.Return_TempUserCode(MyN, UserSoilCase1, tempUserCode)

            SL = DS.SlopeSR(0)
            ' The same starting step is used in both X and Y.
            SL.AUTO_DXi = MyDXstart
            SL.AUTO_DYi = MyDXstart
            SL.AUTO_nP = nPoints
            ' DXslice can only narrow the slice width: with SL.DX 1.0 and DXslice 0.5 it becomes
            ' 0.5, and DXslice 0 or less leaves SL.DX as it was.
            If DXslice > 0 Then SL.DX = Math.Min(SL.DX, DXslice)
            ' The iteration cap is fixed at 1000 for each call, whatever was stored before.
            SL.AUTO_MaxIter = 1000

            ' This call must come first because it sets YlimMIN and YlimMax, which are copied on
            ' the next two lines.
            SetOutOfPlane3Dlimits(MyN, DS.Staging(0).MyWall, DS, SL, P3)
            Dim MyY3dMin As Double = YlimMIN
            Dim MyY3dMax As Double = YlimMax

            Dim xg1() As Double
            Dim zg1() As Double
            SetGroundSurfaceArray(MyN, DS, xg1, zg1, True)   'set ground surface array above any fill
            ' The second overload is always called from here with UseSlopeCodeB False.
            AnalyzeActiveSurfaceAutoIteration(MyN, DS, tempUserCode, MyB, MySoils, SF, TXT_Up, UserSoilCase1, xg1, zg1, False, MyY3dMin, MyY3dMax, MyFRM, OptAllowTensionCrack, OptRefreshForm, OptUseEQK, OptUseCustomSurface, MyScratch, OptRecordScratch, P3, Windex)

        End Sub


        Sub AnalyzeActiveSurfaceAutoIteration(ByRef MyN As Integer, ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef MyB As Boring, ByRef MySoils() As Soil, ByRef SF As MOD_SlopeStabl.SlidingSurface, ByRef TXT_Up As TextBox, ByRef UserSoilCase1 As Integer, ByRef Xground() As Double, ByRef Zground() As Double, ByRef UseSlopeCodeB As Boolean, ByRef y3Dmin As Double, ByRef y3Dmax As Double, ByRef MyFRM As FormMainNew, ByRef OptAllowTensionCrack As Boolean, ByRef OptRefreshForm As Boolean, ByRef OptUseEQK As Boolean, ByRef OptUseCustomSurface As Boolean, ByRef MyScratch As MOD_ScratchWriter.ScratchWriter, ByRef OptRecordScratch As Boolean, ByRef P3 As Project3D_Deep, ByRef Windex As Integer)

            ' When DR_Side is 0 or less, the left end of the surface ranges over
            ' XlimitMIN..XlimitMAX and the right end is pinned at PTbase.X. Otherwise the roles
            ' are swapped and the left end is pinned at PTbase.X.
            If DR_Side <= 0 Then
                SL.AUTO_XLmin = XlimitMIN
                SL.AUTO_XLmax = XlimitMAX
                SL.AUTO_XRmax = PTbase.X
                SL.AUTO_XRmin = PTbase.X
            Else
                SL.AUTO_XLmax = PTbase.X
                SL.AUTO_XLmin = PTbase.X
                SL.AUTO_XRmin = XlimitMIN
                SL.AUTO_XRmax = XlimitMAX
            End If
            SL.AUTO_Use = True
            SL.Type = 1


            Dim MySF1 As New ModBorings.SurfaceLine
            Dim MySF2 As New ModBorings.SurfaceLine

            ' With a custom surface, the stage's first CustomSlopeSurface is passed in. Otherwise
            ' a newly created, empty SurfaceLine is passed in its place.
            If OptUseCustomSurface Then

                AnalyzeActiveSurfaceAutoIterationFull(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, Windex, SF, TXT_Up, UserSoilCase1, DS.UseCustomLineMode, Xground, Zground, UseSlopeCodeB, y3Dmin, y3Dmax, MyFRM, OptAllowTensionCrack, OptRefreshForm, OptUseEQK, OptUseCustomSurface, DS.Staging(0).S(MyN).CustomSlopeSurface(0), MyScratch, OptRecordScratch, P3)

            Else
                AnalyzeActiveSurfaceAutoIterationFull(MyN, DS, tempUserCode, DR_Side, MyB, MySoils, Windex, SF, TXT_Up, UserSoilCase1, DS.UseCustomLineMode, Xground, Zground, UseSlopeCodeB, y3Dmin, y3Dmax, MyFRM, OptAllowTensionCrack, OptRefreshForm, OptUseEQK, OptUseCustomSurface, MySF2, MyScratch, OptRecordScratch, P3)

            End If

            ' Copy runs only after the full analysis returns, so whatever it carries between Me
            ' and SF reflects the finished search.
            Copy(Me, SF)

        End Sub

    End Class

End Module
