' Computes the moment capacity of a wall at every node for one stage and stores it as left and
' right values in MyW.MultL and MyW.MultR, indexed by node and stage. Update_WallCapacity_M picks
' a capacity routine from the wall type and the section's reinforcement, plain-concrete and
' secondary-pile flags. For many routes it then divides the result by the structural safety factor
' through Mcap_DIVIDE, which also writes each division to the per-node XML report.
' Mcapacity_PlainWall and SPWALLtimber_Mcapacity are two of those routines; the timber one first
' derives unsupported lengths from the active supports and the excavation node.
' ReturnEquivalentBeamFromSheetPile converts sheet pile properties, scaled by spacing, into a
' SteelBeam record.
Imports VALRANO.MOD_XmlResults

Partial Module MOD_Walls

    Public Sub Update_WallCapacity_M(ByRef MyW As WallResults, ByRef MyP() As Double, ByVal MyN As Integer, ByRef MyI As ProjectInformation, ByRef Windex As Integer,
                                     ByRef ST As MOD_StageClass.Stage, ByRef DS As DesignSection, ByRef MCONC() As StructuralMaterial, ByRef MREB() As StructuralMaterial,
                                     ByRef UseWallFS As Boolean, ByRef FS_STR_Wall As Double, ByRef MyWsec As Wall, ByRef UseRT_Wall As Boolean, ByRef P3 As Project3D_Deep)

        ' aUD stays 1 unless UseWallFS is set; routines that take aUD receive the factor only in
        ' that case.
        Dim aUD As Double = 1.0
        If UseWallFS = True Then aUD = FS_STR_Wall
        Dim cUD As General_SoilCode
        Dim aU As Boolean

        ' With UseRT_Wall set, the wall-type dispatch is skipped entirely and only the
        ' retaining-wall routine in the Else branch runs.
        If UseRT_Wall = False Then
            ' Only the first entry of the stage's temporary user code is read; its IsService flag
            ' drives aU, and aU selects the material PHI factor.
            DS.Return_TempUserCode(MyN, cUD)
            aU = cUD.S(0).IsService
            Dim bU As Boolean = True
            Dim PHImat As Double = GFRP_DesignCode.Return_PHI_MAT(aU, bU)

            ' Most cases pair a capacity routine with a later division by FS_STR_Wall. That
            ' division happens only when UseWallFS is set, the governing steel or timber code is
            ' not a service code, and the factor differs from 1. A factor of 1 would change
            ' nothing and would only add XML lines.
            Select Case MyWsec.WallType
                Case 8 'Combined Sheet Pile wall 
                    COMBINEDSHEETWALL_Mcapacity(MyN, MyWsec, ST, DS.Supports, MyP, MyI.UnitSystem, Windex, DS, aUD, MyW)
                    If UseWallFS = True Then
                        If SteelCodes(DS.MySteelCode).IsService = False Then
                            If FS_STR_Wall <> 1 Then Mcap_DIVIDE(MyN, MyW, FS_STR_Wall, True, MyI)
                        End If
                    End If

                Case 9 'PZ-77 wall
                    ' Box sheet walls reuse the ordinary sheet routine through the box's
                    ' equivalent sheet; MyWsec is ByRef, so this replacement of Sheet stays on the
                    ' caller's wall.
                    MyWsec.Sheet = MyWsec.MyBoxSheet.SheetEquivalent
                    ' This routine receives FS_STR_Wall itself, not aUD, so it gets the factor
                    ' even when UseWallFS is False.
                    SHEETWALL_Mcapacity(MyN, MyW, ST, DS.Supports, MyP, MyI.UnitSystem, Windex, DS, FS_STR_Wall, MyWsec)
                    If UseWallFS = True Then
                        If SteelCodes(DS.MySteelCode).IsService = False Then
                            If FS_STR_Wall <> 1 Then Mcap_DIVIDE(MyN, MyW, FS_STR_Wall, True, MyI)
                        End If
                    End If

                Case 10 'Timber sheet wall 
                    TIMBERSHEETWALL_Mcapacity(MyN, MyW, ST, DS.Supports, MyP, MyI.UnitSystem, Windex, DS, aUD, MyWsec, P3)
                    If UseWallFS = True Then
                        If TimberCodes(DS.TimberCodeIndex).IsService = False Then
                            If FS_STR_Wall <> 1 Then Mcap_DIVIDE(MyN, MyW, FS_STR_Wall, True, MyI)
                        End If
                    End If

                Case 11 'Vinyl sheet wall
                    VinylSHEETWALL_Mcapacity(MyN, MyW, ST, DS.Supports, MyP, MyI.UnitSystem, Windex, DS, FS_STR_Wall,
                                     MyWsec)
                    If UseWallFS = True Then
                        If SteelCodes(DS.MySteelCode).IsService = False Then
                            If FS_STR_Wall <> 1 Then Mcap_DIVIDE(MyN, MyW, FS_STR_Wall, True, MyI)
                        End If
                    End If

                Case 0 'sheet pile wall 
                    ' Class index 33 routes a sheet pile wall to the timber routine, whose later
                    ' division depends on the timber code, not the steel code.
                    If MyWsec.WallTypeClassIndex = 33 Then 'Timber Pile Wall
                        SPWALLtimber_Mcapacity(MyN, MyW, ST, DS.Supports, MyP, MyI.UnitSystem, Windex, DS, aUD, MyWsec, P3)
                        If UseWallFS = True Then
                            If TimberCodes(DS.TimberCodeIndex).IsService = False Then
                                If FS_STR_Wall <> 1 Then Mcap_DIVIDE(MyN, MyW, FS_STR_Wall, True, MyI)
                            End If
                        End If
                    Else 'Steel Pile Wall
                        If MyWsec.UseReinforcement = False Then
                            SPWALL_Mcapacity(MyN, MyW, ST, DS.Supports, MyP, MyI.UnitSystem, Windex, DS, aUD, MyWsec, MyI)
                            If UseWallFS = True Then
                                If SteelCodes(DS.MySteelCode).IsService = False Then
                                    If FS_STR_Wall <> 1 Then Mcap_DIVIDE(MyN, MyW, FS_STR_Wall, True, MyI)
                                End If
                            End If
                        Else 'plain concrete aU = 1, aUS = 1, is not true the ones calculated by the code
                            ' Reinforced piles pass the factor through FS_Wall_Moment_GFRP into
                            ' Concrete_Pile_Mcapacity, and no Mcap_DIVIDE follows, so any factor
                            ' here is applied inside those calls.
                            Dim aUD2 As Double = aUD
                            If MyWsec.UsePlainConcrete = False Then
                                aUD2 = FS_Wall_Moment_GFRP(MyWsec, aUD2, aU)
                                Call Concrete_Pile_Mcapacity(MyN, MyW, MyP, Windex, MCONC, MREB, DS, ConcreteCodes(DS.ConcCodeIndex),
                                             aUD2, MyWsec, PHImat, aU, DS.ProjectInfo)
                            Else
                                ' The plain-concrete capacity is computed without any factor, so
                                ' the division afterwards depends only on UseWallFS and
                                ' FS_STR_Wall, not on any design code's service flag.
                                Mcapacity_PlainWall(MyN, MyW, MyI.UnitSystem, MyI, MyWsec)
                                If UseWallFS = True Then
                                    If FS_STR_Wall <> 1 Then Mcap_DIVIDE(MyN, MyW, FS_STR_Wall, True, MyI)
                                End If
                            End If
                        End If
                    End If

                Case 1
                    SHEETWALL_Mcapacity(MyN, MyW, ST, DS.Supports, MyP, MyI.UnitSystem, Windex, DS, FS_STR_Wall, MyWsec)
                    If UseWallFS = True Then
                        If SteelCodes(DS.MySteelCode).IsService = False Then
                            If FS_STR_Wall <> 1 Then Mcap_DIVIDE(MyN, MyW, FS_STR_Wall, True, MyI)
                        End If
                    End If

                Case 2 'Secant_Pile wall
                    ' Secant walls have three routes: unreinforced piles with a plain secondary
                    ' pile, unreinforced piles with a reinforced secondary pile, and reinforced
                    ' piles with the same concrete and plain-concrete split as type 0.
                    If MyWsec.UseReinforcement = False Then
                        If MyWsec.HasReinforcedSecondaryPile = False Then
                            SPTC_WALL_Mcapacity(MyN, MyW, ST, DS.Supports, MyP, MyI.UnitSystem, Windex, DS, aUD, MyWsec)
                            If UseWallFS = True Then
                                If SteelCodes(DS.MySteelCode).IsService = False Then
                                    If FS_STR_Wall <> 1 Then Mcap_DIVIDE(MyN, MyW, FS_STR_Wall, True, MyI)
                                End If
                            End If
                        Else 'The concrete SP are reinforced
                            SECANT_BEAM_REINF_WALL_Mcapacity(MyN, MyW, ST, DS.Supports, MyP, MyI.UnitSystem, Windex, DS, aUD, MCONC, MREB, ConcreteCodes(DS.ConcCodeIndex),
                                            MyWsec, PHImat, P3)
                        End If
                    Else
                        Dim aUD2 As Double = aUD
                        If MyWsec.UsePlainConcrete = False Then
                            aUD2 = FS_Wall_Moment_GFRP(MyWsec, aUD2, aU)
                            If MyWsec.HasReinforcedSecondaryPile = True Then
                                SecantPile_2ndReinf_Mcapacity(MyN, MyW, MyP, Windex, MCONC, MREB, DS, ConcreteCodes(DS.ConcCodeIndex), aUD2, MyWsec, PHImat, P3)
                            Else
                                Concrete_Pile_Mcapacity(MyN, MyW, MyP, Windex, MCONC, MREB, DS, ConcreteCodes(DS.ConcCodeIndex),
                                                          aUD2, MyWsec, PHImat, aU, DS.ProjectInfo)
                            End If
                        Else 'plain concrete
                            Mcapacity_PlainWall(MyN, MyW, MyI.UnitSystem, MyI, MyWsec)
                            If UseWallFS = True Then
                                If FS_STR_Wall <> 1 Then Mcap_DIVIDE(MyN, MyW, FS_STR_Wall, True, MyI)
                            End If
                        End If
                    End If

                Case 3 'Concrete wall
                    If MyWsec.UseReinforcement = False Then
                        SPTC_WALL_Mcapacity(MyN, MyW, ST, DS.Supports, MyP, MyI.UnitSystem, Windex, DS, aUD, MyWsec)
                        If UseWallFS = True Then
                            If SteelCodes(DS.MySteelCode).IsService = False Then
                                If FS_STR_Wall <> 1 Then Mcap_DIVIDE(MyN, MyW, FS_STR_Wall, True, MyI)
                            End If
                        End If
                    Else
                        If MyWsec.UsePlainConcrete = False Then
                            Dim aUD2 As Double = aUD
                            aUD2 = FS_Wall_Moment_GFRP(MyWsec, aUD2, aU)
                            Call Concrete_Pile_Mcapacity(MyN, MyW, MyP, Windex, MCONC, MREB, DS, ConcreteCodes(DS.ConcCodeIndex),
                                             aUD2, MyWsec, PHImat, aU, DS.ProjectInfo)
                        Else 'plain concrete
                            Mcapacity_PlainWall(MyN, MyW, MyI.UnitSystem, MyI, MyWsec)
                            If UseWallFS = True Then
                                If FS_STR_Wall <> 1 Then Mcap_DIVIDE(MyN, MyW, FS_STR_Wall, True, MyI)
                            End If
                        End If
                    End If

                Case 4 'Diaphragm
                    Dim aUD2 As Double = aUD
                    aUD2 = FS_Wall_Moment_GFRP(MyWsec, aUD2, aU)
                    ' Diaphragm walls receive the adjusted factor directly and are never divided
                    ' afterwards.
                    DiaphragmWall_Mcapacity(MyN, MyWsec, MyP, Windex, MCONC, MREB, DS, ConcreteCodes(DS.ConcCodeIndex), aUD2,
                                                  MyW, PHImat, aU)
                Case 5 'soil nailing
                    SPTC_WALL_Mcapacity(MyN, MyW, ST, DS.Supports, MyP, MyI.UnitSystem, Windex, DS, aUD, MyWsec)
                    If UseWallFS = True Then
                        If SteelCodes(DS.MySteelCode).IsService = False Then
                            If FS_STR_Wall <> 1 Then Mcap_DIVIDE(MyN, MyW, FS_STR_Wall, True, MyI)
                        End If
                    End If
                Case 7
                    Dim aUD2 As Double = aUD
                    aUD2 = FS_Wall_Moment_GFRP(MyWsec, aUD2, aU)
                    ' aUD2 is not passed to the retaining-wall routine; it is used only as the
                    ' divisor afterwards, so no division happens when FS_Wall_Moment_GFRP returns
                    ' 1.
                    Call Mcapacity_RetainingWall(MyW, MyP, MyN, MyI.UnitSystem, DS, DS.Staging(Windex).RT_Wal, MyWsec)
                    If UseWallFS = True Then
                        If aUD2 <> 1 Then Mcap_DIVIDE(MyN, MyW, aUD2, True, MyI)
                    End If

            End Select
        Else  'If DS-> Retaining is Calculated
            Dim aUD2 As Double = aUD
            aUD2 = FS_Wall_Moment_GFRP(MyWsec, aUD2, aU)
            ' Same sequence as case 7: unfactored retaining-wall capacity, then division by the
            ' adjusted factor when UseWallFS is set.
            Call Mcapacity_RetainingWall(MyW, MyP, MyN, MyI.UnitSystem, DS, DS.Staging(Windex).RT_Wal, MyWsec)
            If UseWallFS = True Then
                If aUD2 <> 1 Then Mcap_DIVIDE(MyN, MyW, aUD2, True, MyI)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Divides both side capacities of stage MyN at nodes 0 to Nd by FS; for example, a capacity of
    ''' 300 with FS 1.5 becomes 200. FS is a Double, so a zero FS gives infinite or NaN values
    ''' rather than an exception.
    ''' </summary>
    Public Sub Mcap_DIVIDE(ByVal MyN As Integer, ByRef MyW As WallResults, ByVal FS As Double, ByRef OptPassXML As Boolean,
                           ByRef MyI As ProjectInformation)
        If OptPassXML = False Then
            For Sc As Integer = 0 To MyW.Nd
                MyW.MultL(Sc, MyN) = MyW.MultL(Sc, MyN) / FS
                MyW.MultR(Sc, MyN) = MyW.MultR(Sc, MyN) / FS
            Next Sc
        Else
            For Sc As Integer = 0 To MyW.Nd
                ' The undivided values are kept so that the XML fraction can show ultimate
                ' capacity, FS and design capacity together, rounded to RoundF digits.
                Dim MlOLD As Double = MyW.MultL(Sc, MyN)
                Dim MrOLD As Double = MyW.MultR(Sc, MyN)
                MyW.MultL(Sc, MyN) = MyW.MultL(Sc, MyN) / FS
                MyW.MultR(Sc, MyN) = MyW.MultR(Sc, MyN) / FS

                Call MyW.MyXML(Sc, MyN).Add_TwoParameterFractionExtended("Left side design moment capacity M", "cap.des.L", "M", "cap.ult.L", "", "FS",
                                         "", "", CStr(Math.Round(MyW.MultL(Sc, MyN), MyI.RoundF)), MyI.UnitF, Math.Round(MlOLD, MyI.RoundF), 1.0, 1.0, Math.Round(FS, 3))
                Call MyW.MyXML(Sc, MyN).Add_TwoParameterFractionExtended("Right side design moment capacity M", "cap.des.R", "M", "cap.ult.R", "", "FS",
                                         "", "", CStr(Math.Round(MyW.MultR(Sc, MyN), MyI.RoundF)), MyI.UnitF, Math.Round(MrOLD, MyI.RoundF), 1.0, 1.0, Math.Round(FS, 3))
            Next Sc
        End If

    End Sub
    ''' <summary>
    ''' Uses only the first diaphragm entry as the section, and gives both sides the same capacity
    ''' at each node.
    ''' </summary>
    Public Sub Mcapacity_PlainWall(ByRef MyN As Integer, ByRef MyW As WallResults, ByRef MyU As Integer, ByRef MyI As ProjectInformation,
                                   ByRef MyWsec As Wall)
        Dim Mnow As Double
        Dim MyIxx As Double
        Dim MyA As Double
        Dim FC As Double
        Dim ftd As Double

        Try
            ' MyIxx actually holds the section modulus Ixx/(H/2); for example, Ixx 0.0036 and H
            ' 0.6 give 0.012.
            MyIxx = MyWsec.Diaphragm(0).Ixx / (0.5 * MyWsec.Diaphragm(0).H)
            MyA = MyWsec.Diaphragm(0).A
            FC = MyWsec.Fc
            ' FcTP is a percentage of Fc; for example, Fc 30 with FcTP 10 gives a tensile strength
            ' of 3.
            ftd = MyWsec.FcTP * MyWsec.Fc / 100.0#
            ' Loops over dimension 0 of MultL and uses the axial force of each node for this
            ' stage. If an exception occurs, nodes already written keep their new values and the
            ' remaining nodes are left unchanged.
            For i = 0 To MyW.MultL.GetUpperBound(0)
                Mnow = VALRANO.MOD_Concrete.PlainConcrete_Mcap(MyIxx, MyA, MyW.P(i, MyN), ftd, FC, MyU, MyI)
                MyW.MultL(i, MyN) = Mnow
                MyW.MultR(i, MyN) = Mnow
            Next
        Catch ex As Exception

        End Try

    End Sub
    ''' <summary>
    ''' Builds unsupported lengths Lx and Ly per node from the supports above the excavation, then
    ''' runs a timber pile check per node. The check's allowable moment is stored as both side
    ''' capacities.
    ''' </summary>
    Sub SPWALLtimber_Mcapacity(ByVal MyN As Integer, ByRef MyW As WallResults, ByRef MyST As MOD_StageClass.Stage, ByRef MySP As List(Of Support),
                               ByVal MyP() As Double,
                         ByRef MyU As Integer, ByRef Windex As Integer, ByRef DS As DesignSection, ByRef FS_STR_WALL As Double, ByRef MyWsec As Wall, ByRef P3 As Project3D_Deep)

        ' N_SP = -1 means no support found. Each support active in stage MyN and attached to this
        ' wall at either end adds its elevation node to IAt_S and its list index to iSP.
        Dim N_SP As Integer = -1
        Dim IAt_S() As Integer
        Dim iSP() As Integer
        Dim NdW As Integer = MyW.Nd
        Dim MyLx(0 To NdW) As Double
        Dim MyLy(0 To NdW) As Double
        Dim io As Integer
        Dim yhold As Double
        Try
            For i As Integer = 0 To MySP.Count - 1
                If MySP(i).IsActive(MyN) = True Then
                    If MySP(i).WallIndex = Windex Or MySP(i).WallIndexEnd = Windex Then
                        N_SP += 1
                        ReDim Preserve IAt_S(0 To N_SP), iSP(0 To N_SP)
                        IAt_S(N_SP) = Find_iAtEL(MyW, MySP(i).Z)
                        iSP(N_SP) = i

                    End If
                End If
            Next i
        Catch ex As Exception
            ' Any failure during the scan is treated as a wall without supports.
            N_SP = -1
        End Try
        Try
            ' Without supports, the wall is a cantilever down to yhold, the lower of the last left
            ' surface point and the first right surface point. For example, top EL 10 and yhold 4
            ' give Lx 6 above yhold and 1 below; GoTo 90 skips the support-based lengths.
            If N_SP < 0 Then
                'the wall has no support elevation we take as a unsupported free wall length, the deepest
                'excavation giving that length
                io = MyST.SurfaceL.GetUpperBound(0)
                yhold = Math.Min(MyST.SurfaceL(io).Y, MyST.SurfaceR(0).Y)
                For i As Integer = 0 To MyW.Nd
                    If MyW.EL(i) >= yhold Then
                        MyLx(i) = Math.Max((MyW.EL(0) - yhold), 1.0#)
                        MyLy(i) = MyWsec.Lb 'D090b practically lateral bracing to the compression flange of the pile tension fixed point
                    Else
                        MyLx(i) = 1.0
                        MyLy(i) = 1.0
                    End If
                Next i

                GoTo 90
            End If
        Catch ex As Exception

        End Try

        'Order Exc vs HL
        For i As Integer = 0 To N_SP
            ' Sorts supports by node index in ascending order, from top to bottom, and swaps iSP
            ' in step so that both arrays stay aligned.
            For j As Integer = i To N_SP
                If IAt_S(i) > IAt_S(j) Then
                    Dim iH As Integer = IAt_S(i)
                    Dim jH As Integer = iSP(i)
                    IAt_S(i) = IAt_S(j)
                    iSP(i) = iSP(j)

                    IAt_S(j) = iH
                    iSP(j) = jH
                End If
            Next j
        Next i
        Dim iExca As Integer = MyW.iExc(MyN)
        ' Drops the first support below the excavation node and every support after it. If even
        ' the first one lies below, N_SP becomes -1 and the arrays become empty before the
        ' excavation node is appended.
        For i As Integer = 0 To N_SP
            If IAt_S(i) > iExca Then
                N_SP = i - 1
                ReDim Preserve IAt_S(0 To N_SP), iSP(0 To N_SP)
                Exit For
            End If
        Next i
        ' The excavation node is appended as the last bracing point, so IAt_S always ends with
        ' iExc(MyN).
        N_SP += 1
        ReDim Preserve IAt_S(0 To N_SP)
        IAt_S(N_SP) = MyW.iExc(MyN) 'This is the level of the soil retained

        Dim DL As Double
        Dim [iS] As Integer
        io = MyST.SurfaceL.GetUpperBound(0)
        yhold = Math.Min(MyST.SurfaceL(io).Y, MyST.SurfaceR(0).Y)
        Try
            ' Lengths are assigned before the span advances, so the node just past a support still
            ' gets the span above it. With EL(0)=10, a support at node 3 (EL 8) and excavation at
            ' node 6 (EL 2), nodes 0 to 4 get 2 and nodes 5 and 6 get 6.
            DL = MyW.EL(0) - MyW.EL(IAt_S(0)) 'distance between...first lateral support MyL separation point
            [iS] = 0
            For i As Integer = 0 To MyW.Nd 'Loop over wall's sections
                'Calculate vertical distance from each element ( which only has a stiffnes of its own) to the support to find the unsupported length Lx perpendicular to the web
                If i <= MyW.iExc(MyN) Then
                    MyLx(i) = DL
                    MyLy(i) = MyWsec.Lb
                    ' iS cannot pass N_SP here, because the last point is the excavation node and
                    ' only nodes up to it enter this branch.
                    If i > IAt_S([iS]) And N_SP > 0 Then 'if we move to the next lateral support point
                        [iS] += 1
                        DL = MyW.EL(IAt_S([iS] - 1)) - MyW.EL(IAt_S([iS]))
                    End If
                Else 'below sharp point of excavation, it's not cantilevered
                    ' Below the excavation node the lengths are set to 1.0; the clamp to Lb on
                    ' the next lines still applies to node i.
                    MyLx(i) = 1.0#
                    MyLy(i) = 1.0
                End If
                ' Lb is the lower bound on both lengths for every node.
                MyLx(i) = Math.Max(MyLx(i), MyWsec.Lb)
                MyLy(i) = Math.Max(MyLy(i), MyWsec.Lb)

            Next i
        Catch ex As Exception
            ' Fallback: one span from the top to the excavation node, without the Lb lower bound
            ' applied in the main loop.
            DL = MyW.EL(0) - MyW.EL(MyW.iExc(MyN))
            For i As Integer = 0 To MyW.Nd
                If i <= MyW.iExc(MyN) Then
                    MyLx(i) = DL
                    MyLy(i) = MyWsec.Lb
                Else
                    MyLx(i) = 1.0#
                    MyLy(i) = 1.0
                End If
            Next
        End Try

90:
        Dim MyLss As BeamLoad
        Dim Beams As New Beam_Check
        Dim ISopen As Boolean
        ' Effective-length, moment-gradient and Cb factors are all set to 1 for every node.
        Beams.Kx = 1.0
        Beams.Ky = 1.0
        Beams.CmX = 1.0
        Beams.CmY = 1.0
        Beams.Cb = 1.0
        Dim FS_LOADS As Double = 1.0
        Dim Filler As String
        Dim TimberPileCheck As MOD_TimberDesign.TimberPileSTRdesign

        ' Loads are scaled by FS_STR_WALL only under a non-service timber code. Otherwise Filler
        ' stays Nothing, which VB compares as equal to "", so no extra text is logged.
        If TimberCodes(DS.TimberCodeIndex).IsService = False Then
            FS_LOADS *= FS_STR_WALL
            Filler = "Safety factor applied on wall loads FS= " & Math.Round(FS_STR_WALL, 3)
        End If

        TimberPileCheck = New MOD_TimberDesign.TimberPileSTRdesign
        ' WL is the wall width converted by ConvLD; Ac is the area of a circle of diameter WL, for
        ' example 0.0707 for WL 0.3.
        Dim WL As Double = MyWsec.W * P3.GeneralInfo.ConvLD
        Dim Ac As Double = 0.25 * Math.PI * WL ^ 2
        If MyST.WallConditions = 1 Then ISopen = True

        For i As Integer = 0 To MyW.Nd
            ' Nodes flagged DoNotUseBaseWall keep their previous capacities and stress checks.
            If MyW.DoNotUseBaseWall(i, MyN) = True Then Continue For
            Beams.Lb = MyLy(i)
            Beams.Lx = MyLx(i)
            Beams.Ly = MyLy(i)

            Dim MWu As Double = Math.Abs(MyW.VI(i, MyN))
            MWu = Math.Max(MWu, Math.Abs(MyW.VJ(i, MyN)))

            Call MyW.MyXML(i, MyN).Add_SimpleText("Examine wall moment capacity at El. " & Math.Round(MyW.EL(i), 3) &
                                                        P3.GeneralInfo.UnitL & " stage " & MyN)
            If Filler <> "" Then Call MyW.MyXML(i, MyN).Add_SimpleText(Filler)
            ' The factored moment (absolute value) and the factored axial load of the node go into
            ' the check; Beams.MaX and Beams.StressCheck are read back from the Beams object after
            ' Analyze.
            MyLss.Mx = Math.Abs(MyW.M(i, MyN) * FS_LOADS)
            MyLss.P = MyP(i) * FS_LOADS
            Call TimberPileCheck.Analyze(WL, Ac, Beams.Lx, MyLss, Beams, DS.ProjectInfo, P3.Timber(MyWsec.TimberMatIndex), TimberCodes(DS.TimberCodeIndex), WL,
                                         0, Beams.Lx, False, ISopen, False, 0, 0)
            MyW.MultL(i, MyN) = Beams.MaX
            MyW.MultR(i, MyN) = Beams.MaX
            MyW.StressCheck(i, MyN) = Beams.StressCheck


        Next i


    End Sub
    ''' <summary>
    ''' Sheet properties are multiplied by MySpacing to give values per pile; the flange width is
    ''' taken as 0.66 of the sheet width b.
    ''' </summary>
    Public Function ReturnEquivalentBeamFromSheetPile(ByRef MySheet As SheetPile, ByRef Esteel As Double, ByRef FySteel As Double,
                                                      ByRef MySpacing As Double, ByRef MyI As ProjectInformation) As SteelBeam

        Dim SB As SteelBeam
        SB.Type = 1
        SB.IsCustom = False
        SB.A = MySheet.A * MySpacing
        SB.bf = MySheet.b * 0.66
        SB.tf = MySheet.Tf
        ' Fallback thickness when Tf is 0: A/(1.5*ConvLD); for example, A 0.015 with ConvLD 1
        ' gives 0.01.
        If MySheet.Tf = 0 Then SB.tf = MySheet.A / (1.5 * MyI.ConvLD)
        SB.D = MySheet.h
        SB.T = SB.D - 2.0# * SB.tf 'not actual
        SB.tP = MySheet.Tf
        If MySheet.Tf = 0 Then SB.tP = MySheet.A / (1.5 * MyI.ConvLD)
        SB.E = Esteel
        SB.Ixx = MySheet.Ixx * MySpacing
        ' The weak-axis values Iyy, Zyy and Syy copy the strong-axis ones, and rY and rT copy rX,
        ' so the beam is treated as equal about both axes.
        SB.Iyy = SB.Ixx
        SB.J = SB.Ixx * 2.0 'not actual
        SB.E = Esteel
        SB.IsComposite = False
        SB.W = 0.0#
        SB.Zxx = MySheet.Sxx * MySpacing
        SB.Zyy = MySheet.Sxx * MySpacing
        SB.Fy = FySteel
        SB.k = SB.tf
        ' Cw is a fixed base value scaled by spacing. For UnitSystem 2 or higher it is converted
        ' by the ratio of Dx factors to the sixth power, matching the length^6 dimension of a
        ' warping constant.
        SB.Cw = 1000000.0# * 10.0# * MySpacing
        If MyI.UnitSystem >= 2 Then
            SB.Cw *= (UnitConvert(0).Dx / UnitConvert(MyI.UnitSystem - 1).Dx) ^ 6.0
        End If
        Try
            ' rX uses the unscaled sheet values; the spacing would cancel out in the ratio Ixx/A
            ' anyway.
            SB.rX = Math.Sqrt(MySheet.Ixx / MySheet.A)
        Catch ex As Exception
            SB.rX = 0.0#
        End Try

        SB.rY = SB.rX
        SB.rT = SB.rX
        SB.Sxx = MySheet.Sxx * MySpacing
        SB.Syy = MySheet.Sxx * MySpacing
        ' tf is set back to the sheet's own Tf here, and the fallback thickness is used again
        ' when Tf is 0.
        SB.tf = MySheet.Tf
        If MySheet.Tf = 0 Then SB.tf = MySheet.A / (1.5 * MyI.ConvLD)
        SB.tw = MySheet.Tw
        ' A zero web thickness falls back to the same A/(1.5*ConvLD) value used for the flange.
        If SB.tw = 0 Then SB.tw = MySheet.A / (1.5 * MyI.ConvLD)
        SB.W = MySheet.W * MySpacing
        SB.J = 2 * SB.Ixx

        Return SB
    End Function

End Module
