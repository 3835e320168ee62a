Option Strict Off
Option Explicit On

Imports VALRANO.MODsoils


Partial Module MOD_DeepCalculator

    'DESCRIPTION: Function used durinng "layer by layer" calculations to compute line load at all elevation points 
    '             upper than the discritization of interest
    Public Sub Calculate_LineSurcharge(ByVal MyN As Integer, ByRef MyW As WallResults, ByVal MyST As Stage, ByVal Windex As Integer, ByRef DS As DesignSection, _
      ByRef TempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, ByRef EchoString As String, ByRef DR_Side As Integer, _
      ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, _
      ByRef UseEquationsWithRigidity As Boolean, ByRef MyXML As MyXML_Result, ByRef OptUseDistributionAngle As Integer, ByRef MyB As Boring, ByRef MySoils() As Soil, _
      ByRef Winst As WallInstance, ByRef MyWsec As Wall, ByRef MyL As LineLoad, ByRef iSur As Integer, ByVal mElasticLoads As Double, ByRef MyScratch As ScratchWriter, ByRef P3 As Project3D_Deep)
        'DESCRIPTION:
        'Sub executes calculations for one specific line load. First, the parameters are computed and adjusted for the stage. 
        'The distance L is computed between the the wall and the force direction.

        Dim iEL, iSurfPoint As Integer
        Dim Ldist, Zsurf, DZ, LoadDir, SigmaI, SigmaJ, Px, Pz As Double
        Dim IsSurface As Boolean
        Dim v As Double = 0.25
        Dim Ysurf As Double
        Dim LF As Double = 1.0
        Dim DZ_Surface, Hwall As Double
        Dim LeftSurfaceHeight As Double = MyST.SurfaceL(MyST.SurfaceL.GetUpperBound(0)).Y - MyST.WallBottomActive
        Dim RightSurfaceHeight As Double = MyST.SurfaceR(0).Y - MyST.WallBottomActive
        ' A zero or negative height is replaced by 1 so later divisions by Hwall stay finite.
        If LeftSurfaceHeight <= 0 Then LeftSurfaceHeight = 1
        If RightSurfaceHeight <= 0 Then RightSurfaceHeight = 1
        Dim FactorEcho As String
        Dim iMax As Integer
        Dim MaxSigma As Double
        Dim MaxOnSideJ As Boolean
        Dim Tabs As String = vbTab & vbTab
        LF = 1.0
        Dim WallsAtX As List(Of Integer)

        If MyL.IsActive(MyN) = True Then
            WallsAtX = DS.ListOfWallsAtX(MyL.X, 0)
            ' The load applies only when this wall index is among the walls returned for the
            ' load's X.
            If WallsAtX.Contains(Windex) Then
                FactorEcho = ""
                LF = LoadFactor_LineLoad(MyN, MyL, iSur, DS, MyST, TempUserCode, SoilCase1, FactorEcho, DR_Side, UseStandardFactorB, StandardFactor, Tabs)
                EchoString = EchoString & FactorEcho
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG(Tabs & FactorEcho)
                If MyScratch IsNot Nothing Then MyScratch.WriteMSG(Tabs & "Load Factor: LF= " & LF)
                MyXML.Add_SimpleText("Examine line load: " & iSur & " " & MyL.name & " for stage " & MyN & " with load factor LF= " & Math.Round(LF, 3))

                If MyL.IsOnWall = False Then
                    If MyL.IsSurface = False Then
                        Ysurf = Y_Surface(MyN, MyL.X, MyST, Winst, P3, False)
                        'load is above the soil surface, it does not act on the wall
                        If MyL.Z(MyN) > Ysurf + 0.01 Then Exit Sub
                    End If

                    If OptUseDistributionAngle = 0 Then
                        If UseEquationsWithRigidity = True Then
                            If MyL.IsSurface = False Then
                                ' With rigidity equations, the elasticity factor applies only to
                                ' loads below the surface.
                                LF *= mElasticLoads
                                MyXML.Add_SimpleText("Equations with wall rigidity are used, additional factor for elasticity equations applied. ")
                                MyXML.Add_TwoParameterMultiply("Total load factor LF", "tot", "LF", "", "m", "ElasticLoads", CStr(Math.Round(LF, 3)), " applied on loads that are not on the surface.")
                            End If
                        Else
                            ' Equations 2 and 3 are exempt from the elasticity factor.
                            If MyL.ElasticityEquation <> 3 And MyL.ElasticityEquation <> 2 Then LF *= mElasticLoads
                            If mElasticLoads <> 1 Then
                                MyXML.Add_TwoParameterMultiply("  Total load factor LF", "tot", "LF", "", "m", "ElasticLoads", CStr(Math.Round(LF, 3)), " elasticity equations for flexible walls.")
                            End If
                        End If
                    ElseIf OptUseDistributionAngle = 6 Then
                        MyXML.Add_SimpleText("Line load effects computed with WMATA ACM 2015 Plate A-6B Methods.")
                        WMATA_METHODS.CalculateLineLoad(MyL, MyN, DR_Side, MyST, MyW, DS, TempUserCode, SoilCase1, UseStandardFactorB, StandardFactor, LF, Winst, P3)
                    Else
                        Dim OptFlag As Boolean = False
                        Dim UseOption4 As Boolean
                        ' Options 3 and 5 set OptFlag, option 4 sets UseOption4. Options 1 and 4
                        ' use the distribution angle, and 2, 3 and 5 the triangular distribution.
                        If OptUseDistributionAngle = 3 Or OptUseDistributionAngle = 5 Then OptFlag = True
                        If OptUseDistributionAngle = 4 Then UseOption4 = True
                        If OptUseDistributionAngle = 1 Or OptUseDistributionAngle = 4 Then
                            LineLoad_ApplyToWallWithDistributionAngle(MyL, MyW, MyST, DS, MyN, MyST.STRIP_BETA, LF, OptFlag, SoilCodes(0), UseOption4, MyB, MySoils, OptUseDistributionAngle, Winst, P3)
                        End If
                        If OptUseDistributionAngle = 2 Or OptUseDistributionAngle = 3 Or OptUseDistributionAngle = 5 Then
                            LineLoad_ApplyToWallWithTriangularDistribution(MyL, MyW, MyST, DS, MyN, MyST.STRIP_BETA, LF, OptFlag, SoilCodes(0), Winst, P3)
                        End If
                    End If

                    ' A load whose X lies between MyW.X and Winst.X + Winst.W matches neither
                    ' case. LoadDir then stays 0 and every stress added below is zero.
                    Select Case MyL.X
                        Case Is <= MyW.X
                            Ldist = MyW.X - MyL.X
                            iSurfPoint = MyST.SurfaceL.GetUpperBound(0)
                            Zsurf = MyST.SurfaceL(iSurfPoint).Y
                            ' LoadDir is +1 for loads left of the wall and -1 for loads right of
                            ' it, so right-side loads push the wall in the negative direction.
                            LoadDir = 1
                            Hwall = LeftSurfaceHeight
                        Case Is >= Winst.X + Winst.W
                            Ldist = MyL.X - (Winst.X + Winst.W)
                            iSurfPoint = 0
                            Zsurf = MyST.SurfaceR(0).Y
                            LoadDir = -1
                            Hwall = RightSurfaceHeight
                    End Select

                    Px = MyL.Px(MyN)
                    Pz = MyL.Pz(MyN)
                    ' Every option above 0, including 6, has already spread the vertical load onto
                    ' the wall, so only Px goes through the elastic equations below. When Px is
                    ' also 0 the loop is skipped.
                    If OptUseDistributionAngle > 0 Then Pz = 0
                    If OptUseDistributionAngle > 0 And Px = 0 Then
                        'vertical component already applied by the distribution method, nothing left to compute
                    Else
                        IsSurface = MyL.IsSurface
                        DZ_Surface = 0
                        ' Depth of the load below the ground surface at its X. Stays 0 for surface
                        ' loads.
                        If MyL.IsSurface = False Then DZ_Surface = Y_SurfaceGeneral(MyN, MyL.X, DS, P3) - MyL.Z(MyN)
                        ' A cut-off load is treated as a surface load. The wall height is limited
                        ' to the distance from the load down to the active wall bottom, and is
                        ' never below 1.
                        If MyL.CutOffAboveElevation = True Then
                            IsSurface = True
                            Hwall = Math.Min(Hwall, MyL.Z(MyN) - MyST.WallBottomActive)
                            Hwall = Math.Max(Hwall, 1)
                            DZ_Surface = Math.Min(DZ_Surface, MyL.Z(MyN))
                        End If
                        MaxSigma = 0
                        For iEL = 0 To MyW.Nd
                            ' Only elevations at or below the ground surface on the load's side
                            ' receive stress.
                            If MyW.EL(iEL) <= Zsurf Then
                                DZ = MyL.Z(MyN) - MyW.EL(iEL)
                                v = MyW.nPoissonI(iEL)
                                SigmaI = LoadDir * Math.Max(SH_LineLoad(Px, Pz, v, DZ, Ldist, IsSurface, DZ_Surface, Hwall, UseEquationsWithRigidity, MyL.ElasticityEquation, DS.ProjectInfo), 0) * LF
                                v = MyW.nPoissonJ(iEL)
                                SigmaJ = LoadDir * Math.Max(SH_LineLoad(Px, Pz, v, DZ, Ldist, IsSurface, DZ_Surface, Hwall, UseEquationsWithRigidity, MyL.ElasticityEquation, DS.ProjectInfo), 0) * LF
                                ' Keeps the elevation and side with the largest absolute stress.
                                ' The report below repeats the calculation at that point only.
                                If Math.Max(Math.Abs(SigmaI), Math.Abs(SigmaJ)) > MaxSigma Then
                                    iMax = iEL
                                    If Math.Abs(SigmaJ) > Math.Abs(SigmaI) Then
                                        MaxOnSideJ = True
                                    Else
                                        MaxOnSideJ = False
                                    End If
                                    MaxSigma = Math.Max(Math.Abs(SigmaI), Math.Abs(SigmaJ))
                                End If
                                ' Adds to whatever earlier loads left in this stage column, so
                                ' several line loads accumulate.
                                MyW.QpresI(iEL, MyN) = MyW.QpresI(iEL, MyN) + SigmaI
                                MyW.QpresJ(iEL, MyN) = MyW.QpresJ(iEL, MyN) + SigmaJ
                            End If
                        Next iEL
                    End If
                End If
            End If
        End If

        If OptUseDistributionAngle = 0 Then
            MyXML.Add_SimpleText("Load Position: X" & iSur & "= " & Ldist & DS.ProjectInfo.UnitS & " , Z" & iSur & "= " & Zsurf & DS.ProjectInfo.UnitS)
            MyXML.Add_SimpleEqual("Vertical load P", "z", CStr(Math.Round(Pz, DS.ProjectInfo.RoundF)), DS.ProjectInfo.UnitF)
            If Px <> 0 Then
                MyXML.Add_SimpleEqual("Horizontal load P", "x", CStr(Math.Round(Px, DS.ProjectInfo.RoundF)), DS.ProjectInfo.UnitF)
            End If
            If MaxSigma > 0 Then
                MyXML.Add_SimpleText("Sample surcharge calculations at maximum point for this load at El. " & Math.Round(MyW.EL(iMax), 3) & " " & DS.ProjectInfo.UnitL)
                DZ = MyL.Z(MyN) - MyW.EL(iMax)
                If MaxOnSideJ = True Then
                    v = MyW.nPoissonJ(iMax)
                    ' Recomputed through the overload that writes the steps to MyXML. This value
                    ' excludes LF, which is applied next only when it differs from 1.
                    SigmaI = Math.Max(SH_LineLoad(Px, Pz, v, DZ, Ldist, IsSurface, DZ_Surface, Hwall, UseEquationsWithRigidity, MyL.ElasticityEquation, MyXML, DS.ProjectInfo), 0)
                Else
                    v = MyW.nPoissonI(iMax)
                    SigmaI = Math.Max(SH_LineLoad(Px, Pz, v, DZ, Ldist, IsSurface, DZ_Surface, Hwall, UseEquationsWithRigidity, MyL.ElasticityEquation, MyXML, DS.ProjectInfo), 0)
                End If
                If LF <> 1 Then
                    SigmaI *= LF
                    MyXML.Add_TwoParameterMultiply("Multiply by load factor, thus q", "h.tot." & iSur, "LF", "", "q", "h", CStr(Math.Round(SigmaI, 3)), DS.ProjectInfo.UnitS)
                End If
                ' Right-side loads are reported with the sign the wall actually receives.
                If LoadDir < 0 Then
                    MyXML.Add_SimpleEqual("However load is applied on left direction, q", "h.tot." & iSur, CStr(Math.Round(-SigmaI, 3)), DS.ProjectInfo.UnitS)
                End If
            End If
            If MyScratch IsNot Nothing Then
                MyScratch.WriteMSG(Tabs & "Load Position: X" & iSur & "= " & Ldist & " , Z" & iSur & "= " & Zsurf & " Load Magnitude: Px" & iSur & " = " & Px & " Pz" & iSur & "= " & Pz & vbCrLf)
            End If
        End If
    End Sub
    Public Function Calculate_SZ_LineLoads_AtPoint(ByRef MyN As Integer, ByRef L As List(Of LineLoad), ByRef x As Double, ByRef y As Double, ByRef z As Double, ByRef v As Double, ByRef ST As Stage, ByRef DS As DesignSection, ByRef qPermCalc As Double, ByRef s As SoilCodeCase) As Double
        'ONLY RETURN THE VERTICAL COMPONENT
        If L.Count = 0 Then Return 0
        Dim SZ As Double = 0.0
        Dim result As Double
        Dim i As Integer
        Dim DZ, DX As Double
        Dim FSP As Double = 0.0
        Dim FSF As Double = 0.0
        ' Any exception stops the loop and the sum reached so far is returned.
        Try
            For i = 0 To L.Count - 1
                If L(i).IsActive(MyN) = True And L(i).IsOnWall = False Then
                    'convert to DZ DX from
                    DZ = L(i).Z(MyN) - z
                    DX = L(i).X - x

                    result = SZ_LineLoad(L(i).Px(MyN), L(i).Pz(MyN), v, DZ, DX, L(i).IsSurface)
                    Call SetSoilCaseLoadFactors(L(i).Type, s, FSP, FSF)
                    ' Both branches add result * FSP to SZ. Only permanent loads also
                    ' accumulate into qPermCalc, which is not reset here, so the caller must start
                    ' it at 0.
                    If LoadType.IsPermanent(L(i).Type) = True Then
                        'This is a permanent earth load sigma=QperCalc*(1+sin(phi))
                        SZ = SZ + result * FSP
                        'Permanent ccomponent
                        qPermCalc = qPermCalc + result * FSP
                    Else
                        'total load for EL_
                        SZ = SZ + result * FSP
                    End If
                End If
            Next i
        Catch ex As Exception
        End Try
        Return SZ
    End Function
    Public Function Calculate_SH_LineLoads_AtPoint(ByRef MyN As Integer, ByRef L As List(Of LineLoad), ByRef x As Double, ByRef y As Double, ByRef z As Double, ByRef v As Double, ByRef ST As Stage, _
                                                  ByRef MyW As WallInstance, ByRef DS As DesignSection, ByRef IgnoreSide As Integer, ByRef S As SoilCodeCase, ByRef mElastic As Double, ByRef P3 As Project3D_Deep) As Double

        'ONLY RETURN THE HORIZONTAL COMPONENT
        If L.Count = 0 Then Return 0
        Dim SH As Double = 0.0
        Dim i As Integer
        Dim DZ, DX, ResultInteraction As Double
        Dim LS As Double
        Dim LeftSurfaceHeight, RightSurfaceHeight As Double
        Try
            LeftSurfaceHeight = ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y - ST.WallBottomActive
        Catch ex As Exception

        End Try
        Try
            RightSurfaceHeight = ST.SurfaceR(0).Y - ST.WallBottomActive
        Catch ex As Exception

        End Try
        'setup
        If LeftSurfaceHeight <= 0 Then LeftSurfaceHeight = 1
        If RightSurfaceHeight <= 0 Then RightSurfaceHeight = 1
        ' Always False here, so surface loads under the default equation use the plain elastic
        ' formula rather than the wall-height one.
        Dim UseEquationsWithRigidity As Boolean = False
        Dim FSP As Double = 1.0
        Dim FSF As Double = 1.0
        Try
            For i = 0 To L.Count - 1
                If L(i).IsActive(MyN) = True And L(i).IsOnWall = False Then
                    ' The side height is chosen by comparing the load with the wall's left edge
                    ' only.
                    If L(i).X <= MyW.X Then
                        LS = LeftSurfaceHeight
                    Else
                        LS = RightSurfaceHeight
                    End If

                    'convert to DZ DX from
                    DZ = L(i).Z(MyN) - z
                    DX = L(i).X - x
                    ' IgnoreSide -1 skips loads at or left of x, 1 skips loads at or right of x,
                    ' and any other value keeps all. A load exactly at x is skipped under either
                    ' nonzero value.
                    Select Case IgnoreSide
                        Case -1 'we want to ignore all load on the left side (x<xo)
                            If L(i).X <= x Then Continue For
                        Case 1 'we want to ignore load on the right side (x>xo)
                            If L(i).X >= x Then Continue For
                    End Select

                    Dim DZ_Surface As Double = 0.0

                    If L(i).IsSurface = False Then
                        DZ_Surface = Y_SurfaceGeneral(MyN, L(i).X, DS, P3) - L(i).Z(MyN)
                    End If


                    Dim IsSurface As Boolean = L(i).IsSurface

                    If L(i).CutOffAboveElevation = True Then
                        'for Bowles approach there is an average surface value that overides to values above 
                        IsSurface = True
                        LS = Math.Min(LS, L(i).Z(MyN) - ST.WallBottomActive)
                        LS = Math.Max(LS, 1)
                        DZ_Surface = Math.Min(DZ_Surface, L(i).Z(MyN))
                    End If

                    ResultInteraction = SH_LineLoad(L(i).Px(MyN), L(i).Pz(MyN), v,
                                                    DZ, DX, IsSurface, DZ_Surface, LS, UseEquationsWithRigidity, L(i).ElasticityEquation, DS.ProjectInfo)

                    Call SetSoilCaseLoadFactors(L(i).Type, S, FSP, FSF)
                    ' mElastic scales every load here, whatever its elasticity equation.
                    SH += ResultInteraction * FSP * mElastic

                End If
            Next i

        Catch ex As Exception

        End Try

        Return SH
    End Function
    'DESCRIPTION:    
    'Take the line load inputs and return the horizontal effect of the load on the soil given a depth relative to the location of the load.
    '
    'Notes:         the soil elasticity modulus (Es) is meant to be the mobilized elastic modulus for the stage in question.
    'ASSUMPTIONS:  
    'Power law approach. See 'drafts' for details. Derived from original Deep and program document. This derivation is first order terms and slightly 
    'different from the reference document. 

    Public Function SH_LineLoad(ByVal MyPX As Double, ByVal MyPZ As Double, ByVal v As Double, ByVal DZ As Double, ByVal DX As Double,
                               ByVal IsSurface As Boolean, ByRef d As Double, ByVal Hwall As Double, ByRef UseHwallEquationB As Boolean,
                                ByRef OptEquationApproach As Integer, ByRef MyI As ProjectInformation) As Double
        'DESCRIPTION:    
        'Take the line load inputs and return the horizontal effect of the load on the soil given a depth relative to the location of the load.
        'INPUTS:
        'MyPX, MyPZ The line load components
        'v: possion ratio (of the DataSTructure being calculated)
        'DZ:        The depth relative to point of load Z
        'DX:        The offset of the depth being calculated relative to the load. (x_data - x_load)
        'Isurface:  This logical condition effects the sign of the Px load component for lateral loads "away" from the wall. Px, Pz is delcared all positive in model
        'd:         Used for the surface of the soil and the point of interest. 
        'Hwall:     The heigth of the wall at the current X point (if none left will assume 1 m and allow trend to continue)

        'INPUT GLOBALS:
        'OptEquationApproach : Selects between three different
        'UseHwallEquationB:  USE LEFT for the hwall, there are two potential options, it is very complicated, but only modify left


        'ASSUMPTIONS:  
        'Power law approach. See 'drafts' for details. Derived from original Deep and program document. This derivation is first order terms and slightly 
        'different from the reference document. CHANGE: May 19, 2015 Matching to the reference document; its assumptions are known and docummented, it is imcomplete
        'but a reference none the less.
        'There is an assuption and a potential difference in the +x definition. This cannot be resolved and simply should be opposite. 
        Dim Kv As Double = 0.0
        ' R2 stays 0 unless the buried-load vertical branch runs. The horizontal part below tests
        ' it to decide whether R1, Zd and Kv still have to be computed.
        Dim R1 As Double = 0.0
        Dim R2 As Double = 0.0
        Dim Zd As Double = 0.0
        Dim TermA, TermB As Double

        ' Any value other than 1, 2 or 3 uses the default branch. Cases 1 to 3 ignore IsSurface
        ' for the vertical part.
        Select Case OptEquationApproach

            ' Example: PZ = 10, DX = 2, DZ = 2 gives 2*10*4*2 / (pi*64) = 0.80. A point above the
            ' load (DZ < 0) gives a negative value.
            Case 1 'OLD DEEP APPROACH, SIGN DIFFERENCE TO HONOR OLD DEEP APRROACH DEFINITION OF +X

                'this approach makes no assumption, and really implies 0,0 is the position of the load.
                SH_LineLoad = 2 * MyPZ * DX ^ 2 * DZ / (Math.PI * (DX ^ 2 + DZ ^ 2) ^ 2)
            Case 2 'Newer DEEP approach, consistant with current literature. See notes. 
                'start most of of 2014 program except load applieed at Z was incorrectly rapplied with full magnitude. 
                'py applies to wall top and is scaled by Hwall
                If Hwall <= 0 Then Hwall = 1 'just in case the wall is beyond the top or bottom of a surcharge (usually on a template)
                ' With m = |DX|/Hwall and n = DZ/Hwall, points above the load get n = 0 and
                ' therefore zero stress. Example: PZ = 10, Hwall = 10, DX = 2, DZ = 4 gives m =
                ' 0.2, n = 0.4 and 0.2*1*0.4/0.32^2 = 0.78.
                Dim expx1 As Double = Math.Max(Math.Abs(DX / Hwall), 0)
                Dim expz1 As Double = Math.Max(DZ / Hwall, 0)

                ' At m = 0.4 the two forms nearly meet, since 1.28*m^2 = 0.2048 against 0.2.
                If expx1 <= 0.4 Then
                    SH_LineLoad = 0.2 * MyPZ / Hwall * expz1 / (0.16 + expz1 ^ 2) ^ 2

                Else
                    SH_LineLoad = 1.28 * MyPZ / Hwall * (expz1 * expx1 ^ 2) / ((expx1 ^ 2 + expz1 ^ 2) ^ 2)

                End If

            ' Only points below the load (DZ >= 0) on the positive side (DX > 0) get a value.
            ' Elsewhere the vertical part stays 0 and only the horizontal term is added.
            Case 3
                'To consolidate code, now any Z>0 (and positive X) are mapped to the below code
                If DZ >= 0 And DX > 0 Then


                    SH_LineLoad = SH_LineLoad_ChinaDB33_T1008_2014(MyPZ, v, DZ, DX, IsSurface, d, Hwall, 2)
                End If

            Case Else
                If IsSurface = False Then
                    'elastic solution for a line load below the soil surface
                    Kv = (1 - v) / v
                    ' Kv = (1 - v)/v requires v > 0, and at v = 0.5 Kv = 1 so TermB vanishes. Zd
                    ' is the point's depth below the surface, and R2 is the distance to the mirror
                    ' image of the load above the surface.
                    R1 = Math.Sqrt(DX ^ 2 + DZ ^ 2)
                    Zd = DZ + d
                    R2 = Math.Sqrt(DX ^ 2 + (d + Zd) ^ 2)
                    TermA = (Zd - d) * DX ^ 2 / R1 ^ 4 + ((Zd + d) * (DX ^ 2 + 2 * d ^ 2) - 2 * d * DX ^ 2) / R2 ^ 4 + 8 * d * Zd * (d + Zd) * DX ^ 2 / R2 ^ 6
                    TermA = TermA * (Kv + 1) / (2 * Kv)
                    TermB = (-(Zd - d) / R1 ^ 2 + (Zd + 3 * d) / R2 ^ 2 + 4 * Zd * DX ^ 2 / R2 ^ 4) * (Kv - 1) / (4 * Kv)
                    SH_LineLoad = MyPZ / Math.PI * (TermA + TermB)
                ElseIf UseHwallEquationB = True Then
                    If Hwall <= 0 Then Hwall = 1
                    Dim expx2 As Double = Math.Max(Math.Abs(DX / Hwall), 0)
                    Dim expz2 As Double = Math.Max(DZ / Hwall, 0)
                    If expx2 <= 0.4 Then
                        SH_LineLoad = 0.2 * MyPZ / Hwall * expz2 / (0.16 + expz2 ^ 2) ^ 2
                    Else
                        SH_LineLoad = 1.28 * MyPZ / Hwall * (expz2 * expx2 ^ 2) / ((expx2 ^ 2 + expz2 ^ 2) ^ 2)
                    End If
                Else
                    SH_LineLoad = 2 * MyPZ * DX ^ 2 * DZ / (Math.PI * (DX ^ 2 + DZ ^ 2) ^ 2)
                End If

        End Select

        'horizontal component of the line load
        If IsSurface = True Then
            ' For a surface load the horizontal part uses DX^3, so its sign follows the side the
            ' load is on.
            SH_LineLoad += 2 * MyPX * DX ^ 3 / (Math.PI * (DX ^ 2 + DZ ^ 2) ^ 2)
        Else
            ' R2 is still 0 here when the vertical part came from cases 1, 2 or 3, so the
            ' mirror-image geometry is built here for the buried horizontal term.
            If R2 = 0 Then
                Kv = (1 - v) / v
                R1 = Math.Sqrt(DX ^ 2 + DZ ^ 2)
                Zd = DZ + d
                R2 = Math.Sqrt(DX ^ 2 + (d + Zd) ^ 2)
            End If
            ' R2 is 0 only when DX = 0 and d + Zd = 0. The term is skipped there instead of
            ' dividing by zero.
            If R2 > 0 Then
                TermA = DX ^ 2 / R1 ^ 4 + (DX ^ 2 + 8 * d * Zd + 6 * d ^ 2) / R2 ^ 4 + 8 * d * Zd * (d + Zd) ^ 2 / R2 ^ 6
                TermA = TermA * (Kv + 1) / (2 * Kv)
                TermB = (1 / R1 ^ 2 + 3 / R2 ^ 2 - 4 * Zd * (d + Zd) / R2 ^ 4) * (Kv - 1) / (4 * Kv)
                SH_LineLoad += MyPX * DX / Math.PI * (TermA + TermB)
            End If
        End If

    End Function

End Module
