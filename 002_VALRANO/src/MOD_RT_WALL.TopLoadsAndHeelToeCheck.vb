' Adds footing and strip-surcharge loads on a cantilevered retaining wall into per-stage
' overturning and sliding totals. It also checks heel and toe slab strips for moment and shear
' capacity, tabulates per-stage results and sums a cohesion-over-friction term along the base. A
' footing sitting on the wall top becomes a line load carrying only the part of its load that
' overlaps the wall, which is then handed to Calc_RT_MlineLoad. Every routine is keyed by the
' stage index MyN and writes through ByRef arguments or per-stage arrays on the RT_Wall, so those
' arrays must already cover MyN. Most routines swallow exceptions, leaving totals as accumulated
' before the failure.
Option Strict Off
Option Explicit On
Imports VALRANO.MOD_TABLES
Imports VALRANO.MOD_ConcreteSections
Imports VALRANO.Prestressing_1
Imports VALRANO.MOD_Concrete
Imports VALRANO.MOD_Footings
Imports DeepEx2
Imports VALRANO.MOD_Slabs
Imports VALRANO.MOD_DesignSectionClass
Imports VALRANO.MOD_StripSurcharges
Imports VALRANO.MOD_LineLoads
Imports VALRANO.MOD_ConcentratedLoads
Imports VALRANO.MOD_WallTemplate
Partial Module MOD_RT_WALL

  '=============================================================================================================================================
  'Begin DESIGN Cantilevered RETAINING WALL
  '=============================================================================================================================================

#Region "Load Calcs"

  ''' <summary>
  ''' Adds a footing's load to the wall totals, but only when the footing is active in stage MyN,
  ''' its x lies within the wall-top thickness [MyW.X, MyW.X + R.Ts] and its elevation exactly
  ''' equals MyW.Top.
  ''' </summary>
  Public Sub Calc_RT_Wall_FootingOnTop(ByRef MyN As Integer,
                                       ByRef FT As Footing,
                                       ByRef R As RT_Wall,
                                       ByRef MyW As WallInstance,
                                       ByRef ST As Stage, ByRef DR_Side As Integer,
                                       ByRef Xc As Double,
                                       ByRef Yc As Double,
                                       ByRef Mres As Double,
                                       ByRef Mdr As Double,
                                       ByRef FXres As Double,
                                       ByRef FXdr As Double,
                                       ByRef FZdown As Double,
                                       ByRef FZup As Double,
                                       ByRef LFP As Double,
                                       ByRef P3 As Project3D_Deep)
    Try

      Dim q As Double
      Dim IsTri As Boolean = False

      Dim B As Double
      Dim c, d As Double
      If FT.IsActive(MyN) = False Then Exit Sub
      If (FT.x < MyW.X) Or (FT.x > MyW.X + R.Ts) Then Exit Sub
      If FT.z(MyN) <> MyW.Top Then Exit Sub

      Dim H As Double
      Dim TH As Double
      Dim BP As Double
      Dim DD1 As Double, DD2 As Double

      ' The wall occupies MyW.Y ± half of MyW.S() along Y, and BP and DD1 are the lower and upper
      ' limits that the footing span is clipped to.
      H = MyW.S() * 0.5
      TH = H
      BP = MyW.Y - H
      DD1 = MyW.Y + TH

      ' B is the footing width projected onto the wall's Y direction for a footing rotated THETA
      ' degrees: at THETA = 0 it is By, at THETA = 90 it is Bx.
      B = (FT.Bx * Math.Sin(FT.THETA * Math.PI / 180) + FT.By * Math.Cos(FT.THETA * Math.PI / 180))
      BP = MyW.Y - H
      DD1 = MyW.Y + TH

      Dim W1 As Double
      Dim BS As Double
      Dim BE As Double
      Dim Wy1 As Double
      Dim Wy2 As Double

      ' The footing spans FT.y ± B/2, and each end is clamped into [BP, DD1] so that only the
      ' overlap with the wall remains.
      Wy2 = FT.y - B / 2.0#

      If Wy2 < BP Then
        Wy2 = BP
      ElseIf Wy2 >= BP And Wy2 <= DD1 Then
        Wy2 = Wy2
      Else
        Wy2 = DD1
      End If

      Wy1 = FT.y + B / 2.0#

      If Wy1 < BP Then
        Wy1 = BP
      ElseIf Wy1 >= BP And Wy1 <= DD1 Then
        Wy1 = Wy1
      Else
        Wy1 = DD1
      End If

      ' Example: B = 4, FT.y = 0, MyW.Y = 0, MyW.S() = 2 gives BP = -1, DD1 = 1, Wy2 = -2 clamped
      ' to -1 and Wy1 = 2 clamped to 1, so BE = 2.
      BE = Wy1 - Wy2
      ' A footing entirely outside the wall has both ends clamped to the same bound, so BE is zero
      ' and nothing is added.
      If BE = 0 Then Exit Sub

      BS = FT.P(MyN)
      ' The load is shared in proportion to the overlap: in the example above, W1 = P * 2 / 4,
      ' half of the footing load.
      W1 = BS * BE / B

      '-----------------------------------------------------------------
      Dim ML As New LineLoad
      ' The temporary line load's stage arrays are sized to match the footing's, so indexing them
      ' with MyN stays in range.
      Dim ix As Integer = FT.IsActive.GetUpperBound(0)
      ReDim Preserve ML.Z(ix)
      ReDim Preserve ML.Pz(ix)
      ReDim Preserve ML.Px(ix)
      ReDim Preserve ML.Z(ix)
      ReDim Preserve ML.IsActive(ix)

      ML.IsActive(MyN) = True
      ML.Z(MyN) = FT.z(MyN)
      ML.Pz(MyN) = W1
      ML.X = FT.x
      ' Calc_RT_MlineLoad turns the vertical line load W1 at FT.x into moment and force
      ' contributions, which are accumulated into the caller's totals through ByRef.
      Calc_RT_MlineLoad(MyN, ML, R, MyW, ST, Xc, Yc, Mdr, Mres, FXdr, FXres, DR_Side, FZdown, FZup, LFP, P3)
    Catch ex As Exception
    End Try
  End Sub

  ''' <summary>
  ''' Routes each surcharge active in stage MyN into one of two accumulator sets: non-permanent
  ''' loads go into the _LL totals and permanent loads into the _LP totals.
  ''' </summary>
  Public Sub Calc_RT_WallStripLoads_Mx(ByRef MyN As Integer,
                                   ByRef L As List(Of Surcharge),
                                   ByRef R As RT_Wall,
                                   ByRef ST As Stage,
                                   ByRef Xc As Double,
                                   ByRef Yc As Double,
                                   ByRef Mdr_LL As Double,
                                   ByRef Mres_LL As Double,
                                   ByRef FxDR_LL As Double,
                                   ByRef FXres_LL As Double,
                                   ByRef DR_Side As Double,
                                   ByRef FZdown_LL As Double,
                                   ByRef FZup_LL As Double,
                                   ByRef Mdr_LP As Double,
                                   ByRef Mres_LP As Double,
                                   ByRef FxDR_LP As Double,
                                   ByRef FXres_LP As Double,
                                   ByRef FZdown_LP As Double,
                                   ByRef FZup_LP As Double)

    ' An empty list leaves every accumulator unchanged.
    If L.Count = 0 Then Exit Sub
    Dim i, N As Integer
    Dim LF As Double = 1.0#

    Try

      ' This overload applies no factoring: 1.0 is passed as both the driving factor and the
      ' resisting factor.
      LF = 1.0#
      For i = 0 To L.Count - 1
        If L(i).IsActive(MyN) Then
          If LoadType.IsPermanent(L(i).Type) = False Then
            Calc_RT_WallStripLoad_Mx(MyN, L(i), R, ST, Xc, Yc, Mdr_LL, Mres_LL, FxDR_LL, FXres_LL, DR_Side, FZdown_LL, FZup_LL, LF, LF)
          Else
            Calc_RT_WallStripLoad_Mx(MyN, L(i), R, ST, Xc, Yc, Mdr_LP, Mres_LP, FxDR_LP, FXres_LP, DR_Side, FZdown_LP, FZup_LP, LF, LF)

          End If
        End If
      Next

    Catch ex As Exception
    End Try
  End Sub

  ''' <summary>
  ''' Same routing as the overload above, except each load's factors come from its load type under
  ''' the soil code case SC.
  ''' </summary>
  Public Sub Calc_RT_WallStripLoads_Mx(ByRef MyN As Integer,
                                     ByRef L As List(Of Surcharge),
                                     ByRef R As RT_Wall,
                                     ByRef ST As Stage,
                                     ByRef Xc As Double,
                                     ByRef Yc As Double,
                                     ByRef Mdr_LL As Double,
                                     ByRef Mres_LL As Double,
                                     ByRef FxDR_LL As Double,
                                     ByRef FXres_LL As Double,
                                     ByRef DR_Side As Double,
                                     ByRef FZdown_LL As Double,
                                     ByRef FZup_LL As Double,
                                     ByRef Mdr_LP As Double,
                                     ByRef Mres_LP As Double,
                                     ByRef FxDR_LP As Double,
                                     ByRef FXres_LP As Double,
                                     ByRef FZdown_LP As Double,
                                     ByRef FZup_LP As Double,
                                     ByRef SC As SoilCodeCase)

    If L.Count = 0 Then Exit Sub
    Dim i, N As Integer
    Dim Sc_Surch As Double
    Dim Sc_Strip As Double

    Try
      For i = 0 To L.Count - 1
        If L(i).IsActive(MyN) Then

          ' Sc_Surch is then passed as the driving factor LF and Sc_Strip as the resisting factor
          ' LFV, and both are refreshed for every load.
          SetSoilCaseLoadFactors(L(i).Type, SC, Sc_Surch, Sc_Strip)
          If LoadType.IsPermanent(L(i).Type) = False Then
            Calc_RT_WallStripLoad_Mx(MyN, L(i), R, ST, Xc, Yc, Mdr_LL, Mres_LL, FxDR_LL, FXres_LL, DR_Side, FZdown_LL, FZup_LL, Sc_Surch, Sc_Strip)
          Else
            Calc_RT_WallStripLoad_Mx(MyN, L(i), R, ST, Xc, Yc, Mdr_LP, Mres_LP, FxDR_LP, FXres_LP, DR_Side, FZdown_LP, FZup_LP, Sc_Surch, Sc_Strip)
          End If
        End If
      Next
    Catch ex As Exception
    End Try
  End Sub

  ''' <summary>
  ''' Adds the horizontal resultant of one surcharge's trapezoidal pressure on the wall into driving
  ''' or resisting moment and force. Loads not flagged IsOnWall are ignored.
  ''' </summary>
  Public Sub Calc_RT_WallStripLoad_Mx(ByRef MyN As Integer,
                                  ByRef L As Surcharge,
                                  ByRef R As RT_Wall,
                                  ByRef ST As Stage,
                                  ByRef Xc As Double,
                                  ByRef Yc As Double,
                                  ByRef Mdr As Double,
                                  ByRef Mres As Double,
                                  ByRef FxDR As Double,
                                  ByRef FXres As Double,
                                  ByRef DR_Side As Double,
                                  ByRef FZdown As Double,
                                  ByRef FZup As Double,
                                  ByRef LF As Double,
                                  ByRef LFV As Double)


    Try
      If L.IsActive(MyN) = False Then Exit Sub
      If L.IsOnWall = False Then Exit Sub

      Dim W1 As Double
      Dim W2 As Double
      Dim A2 As Double
      Dim M1 As Double
      Dim f1 As Double

      Select Case DR_Side
        Case -1

        Case 1

        Case Else

      End Select


      '---normal strip load on a wall ----------------------------------------------
      W1 = Math.Abs(L.Z(0, MyN) - L.Z(1, MyN)) * (L.qX(0, MyN) + L.qX(1, MyN)) * 0.5

      '----------------------------------
      If W1 = 0 Then Exit Sub

      ' The resultant W1 is the trapezoid area: the height |Z0 - Z1| times the mean of the two
      ' pressures qX. Example: Z0 = 5, Z1 = 2, qX = 2 and 4 gives W1 = 3 * 3 = 9.
      Dim ThisX As Double

      ThisX = Math.Abs(L.Z(0, MyN) - L.Z(1, MyN))
      ' f1 is the centroid offset of the trapezoid returned by Mod_Math, measured from the Z(0)
      ' end.
      f1 = Mod_Math.TrapezoidRight_Center(ThisX, L.qX(0, MyN), L.qX(1, MyN))

      ' The offset is applied toward Z(1), so W2 is the elevation of the resultant whichever end
      ' of the strip is higher.
      If L.Z(0, MyN) > L.Z(1, MyN) Then
        W2 = L.Z(0, MyN) - f1
      Else
        W2 = L.Z(0, MyN) + f1
      End If
      A2 = W1
      ' The lever arm is measured from the reference elevation Yc. DR_Side flips the sign so that
      ' the moment's sign tells resisting from driving for either wall orientation.
      M1 = (W2 - Yc) * W1 * DR_Side

      ' Resisting moments are scaled by LFV and driving moments by LF. Either way only the
      ' magnitude is added, so both totals only grow.
      If M1 >= 0 Then
        Mres = Mres + Math.Abs(M1) * LFV
      Else
        Mdr = Mdr + Math.Abs(M1) * LF
      End If


      ' The signed horizontal force DR_Side * W1 goes to FXres when positive and to FxDR when
      ' negative. In the example with DR_Side = 1, FXres gains 9 * LFV and FxDR gains 0.
      A2 = Math.Abs(Math.Max(DR_Side * W1 * LFV, 0.0#))
      FXres = FXres + A2

      A2 = Math.Abs(Math.Max(-DR_Side * W1 * LF, 0.0#))
      FxDR = FxDR + A2

    Catch ex As Exception
    End Try
  End Sub

#End Region

#Region "Checking"

  ''' <summary>
  ''' Computes, for stage MyN, the moment and shear capacities of the heel and toe as a rectangular
  ''' slab strip conUnits wide. Both capacities are divided by the safety factor FS and stored on R.
  ''' </summary>
  Public Sub Calc_RT_Wall_HeelToeCap(ByRef MyN As Integer,
                               ByRef R As RT_Wall,
                               ByRef FS As Double,
                               ByRef DR_Side As Integer,
                               ByRef MyU As Integer,
                               ByVal OptionIncludeAxial As Boolean,
                               ByRef CC As ConcreteCode,
                               ByRef DS As DesignSection,
                               ByRef DSindex As Integer,
                               ByRef P3 As Project3D_Deep)

    If ((R.Type = 14) And (R.GeneralType <> 3)) Then Exit Sub '//This is deep foundation support by retaining walls. DO NOT CHECK HEEL ON UPPER WALL SECTION, so far it has no rebar at the tip of heel.

    ' CS is shared: the toe block overwrites every section property set by the heel block before
    ' using it.
    Dim CS As New ConcreteSection(0)
    Dim CS2 As New ConcreteSection(0)

    Dim tc As Double
    Dim N1 As Double
    Dim N2 As Double
    Dim NBot As Double
    Dim S1 As Double
    Dim S2 As Double
    Dim C1 As Double
    Dim C2 As Double
    Dim As1 As Double
    Dim As2 As Double
    Dim M1 As Double
    Dim M2 As Double
    Dim N As Double
    Dim IsTP As Boolean

    Dim MyForce() As BeamLoad
    Dim MyCaps() As Concrete_Check
    Dim MyCap As Concrete_Check

    Dim FuSS As Double
    Dim conUnits As Double

    Dim LF_VL As Double
    Dim LF_V As Double
    Dim LF_X As Double

    LF_VL = 1.0
    LF_V = 1.0
    LF_X = 1.0
    FuSS = CC.Fv
    ReDim MyForce(0)
    ReDim MyCaps(0)

    '----------------------------------------------
    ' Section
    '----------------------------------------------
    Call SlabResetReinforcementLayers(CS, 0, 0)
    Call SlabResetReinforcementLayers(CS2, 0, 0)

    ' conUnits is the strip width and the thickness scale: 12 when MyU < 2, otherwise the
    ' project's ConvLD.
    conUnits = 12.0#
    If MyU >= 2 Then conUnits = P3.GeneralInfo.ConvLD

    ' Capacities are zeroed first, so a wall without a heel or toe reports 0 for it.
    R.McapHeel(MyN) = 0.0#
    R.VcapHeel(MyN) = 0.0#
    If R.UseHeel Then

      tc = R.Th * conUnits        'conc_thick
      As1 = 0.0#
      As2 = 0.0#
      ' IsTP selects which face is in tension for Mn_Conc_Rect. For the heel it is true only when
      ' DR_Side <= 0, and the toe block below uses the opposite choice.
      If DR_Side > 0 Then      'DR_Side >0 toe
        IsTP = False
      Else
        '-------------------------UPPER
        IsTP = True        'heel
      End If

      ' For the heel, the top bars come from reinforcement layer 1 and the bottom bars from the
      ' last layer in R.REB.
      N = 1.0#
      N2 = R.REB.GetUpperBound(0)

      'TOP
      C1 = R.REB_C(N)
      S1 = R.REB_S(N)
      N1 = R.REB_N(N)
      If R.REB_Use(N) Then
        ' Bar area is converted to steel area per strip width, Ast * conUnits / spacing. Example:
        ' Ast = 0.31, spacing 6, conUnits 12 gives 0.62. A layer not in use contributes 0.
        As1 = R.REB_Ast(N) * conUnits / S1
      End If

      'BOT
      C2 = R.REB_C(N2)
      S2 = R.REB_S(N2)
      NBot = R.REB_N(N2)
      If R.REB_Use(N2) Then
        As2 = R.REB_Ast(N2) * conUnits / S2
      End If

      '-------------------------------------------------

      CS.A = conUnits * tc
      CS.RSbot(0).Ast = As2
      CS.RStop(0).Ast = As1
      CS.Bf = conUnits
      CS.Tw = conUnits
      CS.RSbot(0).C = C2
      CS.RStop(0).C = C1
      CS.H = tc
      CS.E = P3.Concrete(R.ConcMatIndex).E
      CS.Fc = P3.Concrete(R.ConcMatIndex).Fc
      CS.Fy = P3.RebarSteel(R.ConcSteelIndex).Fb
      CS.Type = ConcreteSectionType.Rectangle
      CS.Ixx = (1.0# / 12.0#) * (conUnits * tc ^ 3)
      CS.Iyy = (1.0# / 12.0#) * (conUnits ^ 3 * tc)

      'TOP
      CS.RSbot(0).N = 2.0#
      ' Each layer is modelled as two equal bars, with diameter sqrt(4A/π) taken from the area of
      ' one bar.
      CS.RStop(0).N = 2.0#

      CS.RSbot(0).R.Ast = As2 / CS.RSbot(0).N
      CS.RSbot(0).R.D = Math.Sqrt(4.0# * CS.RSbot(0).R.Ast / Math.PI)

      CS.RStop(0).R.Ast = As1 / CS.RStop(0).N
      CS.RStop(0).R.D = Math.Sqrt(4 * CS.RStop(0).R.Ast / Math.PI)

      'BOT
      CS.Tf = conUnits
      CS.Tw = conUnits

      MyForce(0).Mx = R.Mheel(MyN)
      MyForce(0).Vx = R.Vheel(MyN)

      ' Shear is checked at the factored demand Vx * FS, and the capacity is divided back by FS so
      ' that it compares with unfactored Vheel.
      If CC.UseDeepShearCodes = True Then
        Dim ThisVu As Double = MyForce(0).Vx * FS
        MyCap.VcapX = Vconc_Cap_Slab(CS, ThisVu, DS.ProjectInfo) / FS
      End If
      R.VcapHeel(MyN) = MyCap.VcapX

      '----------------------------------------------
      M2 = Mn_Conc_Rect(CS, IsTP, ConcreteCodes(DS.ConcCodeIndex).Fb, MyU)
      ' The nominal moment uses the concrete code's Fb and the unit system MyU, then is reduced by
      ' FS.
      M2 *= (1.0# / FS)
      '----------------------------------------------
      R.McapHeel(MyN) = M2

    End If '----------------------------------------------

    R.MCapToe(MyN) = 0.0#
    R.VcapToe(MyN) = 0.0#

    If R.UseToe Then

      ' The toe thickness comes from R.Tt, while the heel used R.Th.
      tc = R.Tt * conUnits              'conc_thick
      As1 = 0.0#
      As2 = 0.0#
      If DR_Side > 0 Then      'DR_Side >0 toe
        IsTP = True
      Else
        '-------------------------UPPER
        IsTP = False            'heel
      End If

      Dim LYY As Double
      Dim LXX As Double
      ' The toe's reinforcement region is located by its coordinates: LYY is the toe top (R.y(0) +
      ' R.Tt) and LXX is the toe end (R.x(0) + R.B).
      LYY = R.y(0) + R.Tt
      LXX = R.x(0) + R.B

      ''---------------------------------this is for toe-----------------------------------
      Dim a1 As Double
      Dim A2 As Double

      ' A region matches when its first or last x equals LXX and both its first and last y equal
      ' LYY, all compared exactly. With no match, N keeps its earlier value: 1 after the heel
      ' block, otherwise 0.
      For a1 = 0 To R.RL.GetUpperBound(0)
        If R.RL(a1).xp IsNot Nothing Then
          A2 = R.RL(a1).xp.GetUpperBound(0)
          If (R.RL(a1).xp(0) = LXX) Or (R.RL(a1).xp(A2) = LXX) Then
            If (R.RL(a1).yp(0) = LYY) And (R.RL(a1).yp(A2) = LYY) Then
              N = a1
              Exit For
            End If
          End If
        Else
        End If
      Next

      ''---------------------------------this is for toe-----------------------------------
      N2 = N + 2
      'TOP
      As1 = 0.0#
      ' The toe's bottom bars are read from layer N + 2, paired with top layer N.
      As2 = 0.0#
      C1 = R.REB_C(N)
      S1 = R.REB_S(N)
      N1 = R.REB_N(N)
      If R.REB_Use(N) Then
        As1 = R.REB_Ast(N) * conUnits / S1
      End If

      'BOT
      C2 = R.REB_C(N2)
      S2 = R.REB_S(N2)
      NBot = R.REB_N(N2)
      If R.REB_Use(N2) Then
        As2 = R.REB_Ast(N2) * conUnits / S2
      End If

      '-------------------------------------------------------------------------------------------------------------------------------
      CS.A = conUnits * tc
      CS.RSbot(0).Ast = As2
      CS.RStop(0).Ast = As1
      CS.Bf = conUnits
      CS.Tw = conUnits
      CS.RSbot(0).C = C2
      CS.RStop(0).C = C1
      CS.H = tc
      CS.E = P3.Concrete(R.ConcMatIndex).E
      CS.Fc = P3.Concrete(R.ConcMatIndex).Fc
      CS.Fy = P3.RebarSteel(R.ConcSteelIndex).Fb
      CS.Type = ConcreteSectionType.Rectangle
      CS.IsSpiral = False
      CS.Ixx = (1.0# / 12.0#) * (conUnits * tc ^ 3)
      CS.Iyy = (1.0# / 12.0#) * (conUnits ^ 3 * tc)

      'TOP
      CS.RSbot(0).N = 2
      CS.RStop(0).N = 2
      CS.RSbot(0).R.Ast = As2 / CS.RSbot(0).N
      CS.RSbot(0).R.D = Math.Sqrt(4.0# * CS.RSbot(0).R.Ast / Math.PI)

      CS.RStop(0).R.Ast = As1 / CS.RStop(0).N
      CS.RStop(0).R.D = Math.Sqrt(4 * CS.RStop(0).R.Ast / Math.PI)

      'BOT
      CS.Tf = conUnits
      CS.Tw = conUnits

      ' The toe repeats the heel's section build, shear check and FS scaling with toe forces, toe
      ' rebar and the opposite IsTP.
      MyForce(0).Mx = R.Mtoe(MyN)
      MyForce(0).Vx = R.Vtoe(MyN)

      MyCap.Lx = 1.0#
      MyCap.Ly = 1.0#

      MyCaps(0).Lx = 1.0#

      If CC.UseDeepShearCodes = True Then
        Dim ThisVu As Double = MyForce(0).Vx * FS
        MyCap.VcapX = Vconc_Cap_Slab(CS, ThisVu, DS.ProjectInfo) / FS
      End If
      R.VcapToe(MyN) = MyCap.VcapX

      '----------------------------------------------
      M1 = Mn_Conc_Rect(CS, IsTP, ConcreteCodes(DS.ConcCodeIndex).Fb, MyU)
      M1 *= (1.0# / FS)
      '----------------------------------------------
      R.MCapToe(MyN) = M1

    End If '----------------------------------------------
  End Sub

#End Region


#Region "Summary"

  ''' <summary>
  ''' Fills S with 32 result rows and one column per stage. Numbers are rounded and stored as
  ''' strings, with moment rows using RoundM, force rows RoundF and factor rows 3 decimals.
  ''' </summary>
  Public Sub GenerateSummaryTable_RT_Wall(ByRef R As RT_Wall, ByRef S(,) As String, ByRef ST As List(Of Stage), ByRef MyI As ProjectInformation)
    Try
      Dim i As Integer
      ' The column count follows the upper bound of R.Mres, and ST is indexed with the same i, so
      ' ST must hold at least as many stages.
      Dim p As Integer = R.Mres.GetUpperBound(0)

      ReDim S(31, p)

      For i = 0 To p
        S(0, i) = ST(i).Name
        S(1, i) = Math.Round(ST(i).ToeFSrot, 3)
        S(2, i) = Math.Round(ST(i).ToeFSpas, 3)
        S(3, i) = Math.Round(ST(i).FS_Bearing, 3)
        S(4, i) = Math.Round(R.Mres(i), MyI.RoundM)
        S(5, i) = Math.Round(R.Mdr(i), MyI.RoundM)
        ' The reported resisting horizontal force includes the base shear, and base shear is also
        ' listed on its own in row 27.
        S(6, i) = Math.Round(R.FXres(i) + R.BaseShear(i), MyI.RoundF)
        S(7, i) = Math.Round(R.FXdr(i), MyI.RoundF)
        S(8, i) = Math.Round(R.Nrbase(i), MyI.RoundF)
        S(9, i) = Math.Round(R.Qmax(i), MyI.RoundF)
        S(10, i) = Math.Round(R.QbaseMax(i), MyI.RoundF)
        S(11, i) = Math.Round(R.Nrbase_FU(i), MyI.RoundF)
        S(12, i) = Math.Round(R.Qmax_FU(i), MyI.RoundF)
        S(13, i) = Math.Round(R.Nc(i), 3)
        S(14, i) = Math.Round(R.Nq(i), 3)
        S(15, i) = Math.Round(R.Ng(i), 3)
        S(16, i) = Math.Round(R.Fcs(i), 3)
        S(17, i) = Math.Round(R.Fqs(i), 3)
        S(18, i) = Math.Round(R.Fgs(i), 3)
        S(19, i) = Math.Round(R.Fcd(i), 3)
        S(20, i) = Math.Round(R.Fqd(i), 3)
        S(21, i) = Math.Round(R.Fgd(i), 3)
        S(22, i) = Math.Round(R.Fci(i), 3)
        S(23, i) = Math.Round(R.Fqi(i), 3)
        S(24, i) = Math.Round(R.Fgi(i), 3)
        S(25, i) = Math.Round(R.Wwall, MyI.RoundF)
        S(26, i) = Math.Round(R.Wsoil(i), MyI.RoundF)
        S(27, i) = Math.Round(R.BaseShear(i), MyI.RoundF)
        ' Heel moment and shear apply only when a heel exists, and the key resistance in row 30
        ' only when a key is used. Otherwise the row shows "N/A".
        If R.UseHeel Then
          S(28, i) = Math.Round(R.Mheel(i), MyI.RoundM)
          S(29, i) = Math.Round(R.Vheel(i), MyI.RoundF)
        Else
          S(28, i) = "N/A"
          S(29, i) = "N/A"
        End If

        If R.UseKey Then
          S(30, i) = Math.Round(R.FXres_Key(i), MyI.RoundF)
        Else
          S(30, i) = "N/A"
        End If
        S(31, i) = Math.Round(R.FXres_SUP(i), MyI.RoundF)
      Next
    Catch ex As Exception
    End Try
  End Sub

  ''' <summary>
  ''' Sums L * c * adhesion / tan(phi) over every base-interface segment flagged IsAtBot, with phi
  ''' scaled by the base-friction percentage. The function returns 0 if nothing qualifies or an
  ''' exception occurs.
  ''' </summary>
  Public Function Calc_RT_Wall_cACotPHI(ByRef MyN As Integer,
                                        ByRef R As RT_Wall,
                                        ByRef ST As Stage,
                                        ByVal FromNormalStress As Boolean,
                                        ByRef MyW As WallInstance) As Double
    Dim MyC As Double
    Dim i, N, j As Integer
    Dim MyPhi As Double
    Dim MyL As Double
    Dim Sum As Double
    Dim xw As Double
    Dim ADH As Double
    Dim BDL As Double

    ' Both inputs are percentages and become fractions here: 50 becomes 0.5.
    ADH = MyW.adhesionPer / 100
    BDL = MyW.BaseDeltaPercent / 100

    ' For GeneralType 1 both fractions are further scaled by WidthH / SpaceH. Example: 0.5 with
    ' WidthH = 2 and SpaceH = 4 gives 0.25.
    If R.GeneralType = 1 Then
      ADH *= (R.WidthH / R.SpaceH)
      BDL *= (R.WidthH / R.SpaceH)
    End If

    ' With user points, segment length is the true sloped length; in the other branch it is the
    ' horizontal projection only.
    If R.useUserPTS Then
      Try
        For N = 0 To R.RL.GetUpperBound(0)
          If R.RL(N).xp Is Nothing Then Continue For

          If R.RL(N).IsAtBot Is Nothing Then Continue For

          'Force Mesh to start right above interface, this code makes short side parallel to ground ----------------------------------------------------
          j = R.RL(N).xp.GetUpperBound(0) - 1
          Dim TanTheta As Double = Mod_Math.FindAnglefromX(R.RL(N).xp(j), R.RL(N).yp(j), R.RL(N).xp(0), R.RL(N).yp(0))
          Dim MyRight As Double = Math.Abs(Math.Cos(TanTheta))
          '--------------------------------------------------------------------------------------------------------------------------------------------------

          For i = 0 To R.RL(N).xp.GetUpperBound(0) - 1
            ' Segment i runs from point i to point i + 1, and c and phi are averaged from the
            ' ci/fri value at its start and the cj/frj value at its end.
            If R.RL(N).IsAtBot(i) Then
              MyC = 0.5 * (R.RL(N).ci(i) + R.RL(N).cj(i + 1))
              MyPhi = 0.5 * (R.RL(N).fri(i) + R.RL(N).frj(i + 1))
              MyPhi *= BDL
              ' Example: points (0,0) and (3,4) give MyL = 5 here, but 3 in the other branch.
              MyL = Math.Abs(Math.Sqrt((R.RL(N).xp(i) - R.RL(N).xp(i + 1)) ^ 2 + (R.RL(N).yp(i) - R.RL(N).yp(i + 1)) ^ 2))

              Sum = 0

              ' Segments with phi <= 0 are skipped, which also avoids dividing by tan(0).
              If MyPhi > 0 Then
                ' With FromNormalStress set, a segment counts only when the stage-MyN stress at
                ' both of its ends is positive.
                If FromNormalStress Then
                  If R.RL(N).st(i, MyN) > 0 And R.RL(N).st(i + 1, MyN) > 0 Then
                    Sum = MyL * MyC * ADH / Math.Tan(MyPhi)
                  End If
                Else
                  Sum = MyL * MyC * ADH / Math.Tan(MyPhi)
                End If
                xw += Sum
              End If

            End If
          Next i

        Next N

        ' Example: MyL = 2, MyC = 10, ADH = 0.5, MyPhi = 0.5236 rad gives a term of 10 / 0.5774 ≈
        ' 17.3.
        Calc_RT_Wall_cACotPHI = xw

      Catch ex As Exception
      End Try

    Else
      Try
        For N = 0 To R.RL.GetUpperBound(0)
          If R.RL(N).xp Is Nothing Then Continue For
          If R.RL(N).IsAtBot Is Nothing Then Continue For
          For i = 0 To R.RL(N).xp.GetUpperBound(0) - 1
            If R.RL(N).IsAtBot(i) Then
              MyC = 0.5 * (R.RL(N).ci(i) + R.RL(N).cj(i + 1))
              MyPhi = 0.5 * (R.RL(N).fri(i) + R.RL(N).frj(i + 1))
              MyPhi *= BDL
              ' Only the horizontal extent counts here, so a sloped segment contributes less than
              ' its true length.
              MyL = Math.Abs(R.RL(N).xp(i) - R.RL(N).xp(i + 1))
              Sum = 0
              If MyPhi > 0 Then
                If FromNormalStress Then
                  If R.RL(N).st(i, MyN) > 0 And R.RL(N).st(i + 1, MyN) > 0 Then
                    Sum = MyL * MyC * ADH / Math.Tan(MyPhi)
                  End If
                Else
                  Sum = MyL * MyC * ADH / Math.Tan(MyPhi)
                End If
                xw += Sum
              End If

            End If
          Next i

        Next N
        Calc_RT_Wall_cACotPHI = xw
      Catch ex As Exception
      End Try

    End If
  End Function

#End Region

End Module
