' Redesigns a retaining wall's structural section from the forces at two critical points: a left
' one (nCritL, iCritL) and a right one (nCritR, iCritR), each indexing the MyWres result arrays by
' point and stage. Each function reads the moment and axial force at both points and checks
' capacity on each side. It then either sizes from the side with the higher stress ratio or, for
' concrete walls, runs one section routine per side on a shared working copy. Timber sheet piles
' pick a thickness from a fixed candidate list, and secant pile walls hand the governing steel
' check to Optimize_Steel_Beam. Plain concrete walls get a required concrete strength, while
' diaphragm and reinforced pile walls get a reworked ConcreteSection. Each function writes its
' result into MyW only when its redesign succeeds.
Imports VALRANO.MODprojectInfo
Imports VALRANO.MOD_SteelBeams
Imports VALRANO.MOD_StageClass
Imports VALRANO.MOD_Loads
Imports VALRANO.MOD_WallTemplate
Imports VALRANO.MOD_ConcreteSections
Imports VALRANO.MOD_Redesign
Imports VALRANO.MOD_TimberDesign
Imports VALRANO.MOD_Concrete
Imports VALRANO.MOD_UnitConversions
Imports VALRANO.MOD_SteelCodes

Partial Module MOD_Walls


#Region "Redesign"

    ''' <summary>
    ''' Scans six candidate thicknesses and returns True after setting MyW.W to the chosen one;
    ''' otherwise the Object result stays Nothing and MyW is untouched. The present thickness is
    ''' first checked at both critical points to find the governing side, whose check settings and
    ''' factored load are then reused for every candidate. With OptAsk the user picks among the
    ''' passing thicknesses; without it the thinnest passing one is taken.
    ''' </summary>
    Public Function Redesign_Wall_TimberSheetPile(ByRef MyW As Wall, ByVal nCritL As Integer, ByVal iCritL As Integer, ByVal nCritR As Integer, ByVal iCritR As Integer, ByVal LuXL As Double, ByVal LuXR As Double,
                                        ByVal MyS_Code As Integer, ByVal MyR As DEEP_Redesign, ByRef MyU As Integer, ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef Windex As Integer, ByRef MyWres As WallResults,
                                        ByRef OptAsk As Boolean, ByRef p3 As MOD_3D_Project.Project3D_Deep) As Object
        Dim MyMsg As String
        Dim XML As New MOD_XmlResults.MyXML_Result


        ' Candidates are kept in ascending order, and the selection further down relies on this to
        ' treat the first passing entry as the thinnest.
        Dim ThicknessList As New List(Of Double)
        ThicknessList.Add(1.5)
        ThicknessList.Add(2.0)
        ThicknessList.Add(3.0)
        ThicknessList.Add(4.0)
        ThicknessList.Add(5.0)
        ThicknessList.Add(6.0)

        ' For unit systems above 1, each candidate is scaled by the Dx factor of the convertor
        ' from system 1 and rounded to rDx decimals, so the list and the labels built from it are
        ' in the project's units.
        If DS.ProjectInfo.UnitSystem > 1 Then
            Dim UnitConv = DetermineUnitConvertor(1, DS.ProjectInfo.UnitSystem)
            For iTh As Integer = 0 To ThicknessList.Count - 1
                Dim TH As Double = ThicknessList(iTh) * UnitConv.Dx
                ThicknessList(iTh) = Math.Round(TH, UnitConv.rDx)
            Next
        End If

        'Moment at Panel Joint
        Dim SCL, SCR As Beam_Check            'Stress Check
        ' Both side checks use unit Kx, Ky, Cm and Cb factors, angles of 90 and 0 and no self
        ' weight; the left and right setups differ only in Lx, taken from LuXL here and LuXR
        ' below.
        With SCL
            .Kx = 1.0
            .Ky = 1.0
            .CmX = 1.0
            .CmY = 1.0
            .Cb = 1.0
            .AnA = 90.0
            .AnB = 0.0
            .Lx = LuXL
            .Ly = 0.0
            .Lb = 0.0
            .IncludeWeight = False
        End With

        Dim BLL As BeamLoad         'Member load
        With BLL
            ' The moment sign is dropped so a negative moment governs as readily as a positive
            ' one, while the axial force keeps its sign.
            .Mx = Math.Abs(MyWres.M(iCritL, nCritL))
            .P = MyWres.P(iCritL, nCritL)
        End With

        'Find the Stresscheck on the left, for the wall's present thickness
        Dim LDw As Double = p3.GeneralInfo.ConvLD
        ' The present thickness is scaled by ConvLD before the check, and the section depth passed
        ' next is ConvLD times that scaled value.
        Dim THw As Double = MyW.W * LDw
        Dim SideCheck As New MOD_TimberDesign.TimberPileSTRdesign
        ' The stage flag passed here is True when the stage's WallConditions equals 1, the same
        ' test that sets forklimit below. Only the resulting StressCheck in SCL is used
        ' afterwards, to pick the governing side.
        Call SideCheck.Analyze(THw, LDw * THw, SCL.Lx, BLL, SCL, DS.ProjectInfo, p3.Timber(MyW.TimberMatIndex), TimberCodes(DS.TimberCodeIndex), LDw, 1, SCL.Lx, False, DS.Staging(Windex).S(nCritL).WallConditions = 1, False, 0, 0)

        'Moment at Panel Joint
        With SCR
            .Kx = 1.0
            .Ky = 1.0
            .CmX = 1.0
            .CmY = 1.0
            .Cb = 1.0
            .AnA = 90.0
            .AnB = 0.0
            .Lx = LuXR
            .Ly = 0.0
            .Lb = 0.0
            .IncludeWeight = False
        End With

        Dim BLR As BeamLoad         'Member load
        With BLR
            .Mx = Math.Abs(MyWres.M(iCritR, nCritR))
            .P = MyWres.P(iCritR, nCritR)
        End With

        'Find the Stresscheck on the right
        Call SideCheck.Analyze(THw, LDw * THw, SCR.Lx, BLR, SCR, DS.ProjectInfo, p3.Timber(MyW.TimberMatIndex), TimberCodes(DS.TimberCodeIndex), LDw, 1, SCR.Lx, False, DS.Staging(Windex).S(nCritR).WallConditions = 1, False, 0, 0)


        'Determine Local Buckling Capacity
        Dim Ts As Double = MyW.Sheet.Tf
        Dim SCQ As Beam_Check
        Dim BLQ As BeamLoad
        Dim iCrit, nCrit As Integer
        ' The side with the higher stress ratio at the present thickness governs, and a tie goes
        ' to the right. Its check settings, load, point and stage are carried into the thickness
        ' scan.
        If SCR.StressCheck >= SCL.StressCheck Then
            SCQ = SCR       'SCR control
            BLQ = BLR       'BLR control
            iCrit = iCritR  'set the local point to the right
            nCrit = nCritR  'set the stage index to the right

        Else
            SCQ = SCL       'SCL control
            BLQ = BLL       'BLL Control
            iCrit = iCritL  'set the local point to the left
            nCrit = nCritL  'set the stage index to the left
        End If

        ' The factor is read from the governing stage only, so the other side's stage plays no
        ' part in the scan.
        Dim FSstr As Double = DS.Staging(Windex).S(nCrit).FS_STR_Wall          'Stress Safety Factor
        'If the code is a service level code there is no need to mulitply by a safety factor
        If TimberCodes(DS.TimberCodeIndex).IsService Then
            FSstr = 1.0
        End If

        Dim MyTPcheck As New MOD_TimberDesign.TimberPileSTRdesign
        Dim SCQbl As BeamLoad
        Dim V As Double = Math.Max(Math.Abs(MyWres.VI(iCrit, nCrit)), Math.Abs(MyWres.VJ(iCrit, nCrit)))         'Maximum Shear Value
        Dim NewW As New Wall

        ' Example: M = -40 and P = 12 with FSstr = 1.5 give Mx = 60 and P = 18. The same factored
        ' load is used for every candidate.
        SCQbl.Mx = Math.Abs(MyWres.M(iCrit, nCrit) * FSstr)
        SCQbl.P = MyWres.P(iCrit, nCrit) * FSstr

        Dim ThList As New List(Of Double)

        ' forklimit is the boolean form of WallConditions = 1 for the governing stage and fills
        ' the same argument position as in the side checks.
        Dim forklimit As Boolean = False
        If DS.Staging(Windex).S(nCrit).WallConditions = 1 Then
            forklimit = True
        End If


        ' Each pass re-analyzes the same SCQ with thickness TH and depth LD times TH, then records
        ' the resulting StressCheck, so ThList(k) is the ratio for ThicknessList(k).
        For LCV = 0 To ThicknessList.Count - 1
            Dim TH As Double = ThicknessList(LCV)
            Dim LD As Double = p3.GeneralInfo.ConvLD
            Dim DX As Double = LD * TH
            Call MyTPcheck.Analyze(TH, DX, SCQ.Lx, SCQbl, SCQ, DS.ProjectInfo, p3.Timber(MyW.TimberMatIndex), TimberCodes(DS.TimberCodeIndex), LD, 1, SCQ.Lx, False, forklimit, False, 0, 0)
            ThList.Add(SCQ.StressCheck)
        Next

        Dim iIndex() As Integer
        Dim Dmx() As Double
        Dim Selx() As String

        Dim nIndex As Integer = -1
        Dim minDepth As Double = 0.0
        Dim DeptIndex As Integer = -1
        For LCV = 0 To ThicknessList.Count - 1
            ' A candidate passes only when its ratio lies above 0 and at most 1; a ratio of
            ' exactly 0 is skipped.
            If ThList(LCV) <= 1.0 And ThList(LCV) > 0.0 Then
                nIndex += 1
                ' The three arrays grow by one per passing candidate and stay parallel. iIndex
                ' holds the position in ThicknessList, Dmx the scaled thickness, and Selx the text
                ' line showing thickness, unit and rounded ratio.
                ReDim Preserve iIndex(nIndex)
                ReDim Preserve Dmx(nIndex)
                ReDim Preserve Selx(nIndex)

                Dim TH As Double = ThicknessList(LCV) * DS.ProjectInfo.ConvLD
                If nIndex = 0 Then
                    minDepth = TH
                End If
                iIndex(nIndex) = LCV
                Dmx(nIndex) = ThicknessList(LCV) * DS.ProjectInfo.ConvLD
                Selx(nIndex) = ThicknessList(LCV) & " " & DS.ProjectInfo.UnitD & ", Stress check= " & Math.Round(ThList(LCV), 3)


                ' minDepth starts at the first passing thickness, and a later one replaces it only
                ' if it is not larger. Since the list ascends, DeptIndex ends at the first passing
                ' entry. Example: ratios 1.4, 0.9, 0.6, 0.4, 0.3, 0.2 give candidates at positions
                ' 1 to 5 and DeptIndex 1, the 2.0 thickness in system 1.
                Try
                    If TH <= minDepth Then
                        minDepth = TH
                        DeptIndex = LCV

                    End If
                Catch ex As Exception

                End Try
            End If
        Next
        Dim ModCase As Integer
        Dim MyLine2s() As String

        ' The arrays exist only when something passed, so SortListRedesignList is called with case
        ' 10 only then. MyLine2s is filled there and handed to the dialog as its display lines.
        If DeptIndex >= 0 Then
            ModCase = 10
            Call SortListRedesignList(Dmx, iIndex, Selx, ModCase, DS.ProjectInfo, MyLine2s, False)
        End If

        ' dlog.MyVAL is a position in the iIndex array handed to the dialog, and iIndex maps it
        ' back to a ThicknessList position, replacing the automatic thinnest choice.
        If OptAsk Then
            If DeptIndex >= 0 Then
                Dim optValW As Integer = 0
                Dim dlog As New FRM_OptimizeSlabsSelect(iIndex, Dmx, MyLine2s, optValW, "Timber sheet pile thickness optimization")
                DeptIndex = iIndex(dlog.MyVAL)
            Else
                ' With OptAsk and no passing thickness the user is told; without OptAsk a failure
                ' is silent and only shows as a result that is not True.
                Dim MyInfo As String = "Optimization failed to find a proper timber sheet pile section."
                MsgBox(MyInfo, vbOKOnly, "Optimization: Routine failed to find proper timber sheet thickness")
            End If
        End If

        ' The stored width is the chosen list value times ConvDX.
        If DeptIndex >= 0 Then
            redesign_Wall_TimberSheetPile = True
            MyW.W = ThicknessList(DeptIndex) * DS.ProjectInfo.ConvDX
        End If

    End Function

    ''' <summary>
    ''' Checks the wall's steel pile at both critical points with the steel beam calculator, then
    ''' passes the governing load and check to Optimize_Steel_Beam together with B. MyW.Beam is set
    ''' to B only when that call returns True.
    ''' </summary>
    Public Function Redesign_SecantPileWall(ByRef MyW As Wall, ByVal nCritL As Integer, ByVal iCritL As Integer, ByVal nCritR As Integer, ByVal iCritR As Integer, ByVal LuXL As Double, ByVal LuXR As Double, ByVal MyS_Code As Integer,
                                         ByVal MyR As DEEP_Redesign, ByRef MyU As Integer, ByRef MyI As ProjectInformation, ByRef MySizeStandard As Integer, ByRef MyWres As WallResults, ByRef P3 As MOD_3D_Project.Project3D_Deep) As Boolean

        Dim BmCal As New MOD_SteelBeamCalculator.SteelBeamCalculator
        Dim B As SteelBeam
        Dim SCL, SCR As Beam_Check
        Dim BLL, BLR As BeamLoad
        Dim XML As New MOD_XmlResults.MyXML_Result
        Dim Bmsg, Bmsg1, MyMsg As String
        B = MyW.Beam

        'Moment at Panel Joint
        With SCL
            .Kx = 1.0
            .Ky = 1.0
            .CmX = 1.0
            .CmY = 1.0
            .Cb = 1.0
            .AnA = 90.0
            .AnB = 0.0
            .Lx = LuXL
            .Ly = 0.0
            .Lb = 0.0
            .IncludeWeight = False
        End With

        'Moment at Panel Joint
        With BLL
            .Mx = Math.Abs(MyWres.M(iCritL, nCritL))
            .P = MyWres.P(iCritL, nCritL)
        End With

        'Find the Stresscheck on the left
        Call BmCal.Analyze_SteelBeamComb(B, BLL, SCL, Bmsg, SteelCodes(MyS_Code), MyU, MyW.SteelMatIndex, MyW.UseDoubleChannel, XML, MyI)

        'Moment at Panel Joint
        With SCR
            .Kx = 1.0
            .Ky = 1.0
            .CmX = 1.0
            .CmY = 1.0
            .Cb = 1.0
            .AnA = 90.0
            .AnB = 0.0
            .Lx = LuXR
            .Ly = 0.0
            .Lb = 0.0
            .IncludeWeight = False
        End With

        'Member load
        With BLR
            .Mx = Math.Abs(MyWres.M(iCritR, nCritR))
            .P = MyWres.P(iCritR, nCritR)
        End With

        'Find the Stresscheck on the right
        Call BmCal.Analyze_SteelBeamComb(B, BLR, SCR, Bmsg1, SteelCodes(MyS_Code), MyU, MyW.SteelMatIndex, MyW.UseDoubleChannel, XML, MyI)

        'Determine the worst stresscheck, that will govern the steel design
        Dim SFmaxX As BeamLoad
        Dim SCmaxX As Beam_Check
        ' As with the timber pile, the higher stress ratio picks the governing side and a tie goes
        ' to the right. Only that side's load and check reach the optimizer.
        If SCR.StressCheck >= SCL.StressCheck Then
            SFmaxX = BLR
            SCmaxX = SCR
        Else
            SFmaxX = BLL
            SCmaxX = SCL
        End If

        ' The same KeepWithinLimits option fills two argument positions, followed by the secant
        ' pile Dplus and Dminus settings from MyR; the message text names the wall.
        redesign_SecantPileWall = Optimize_Steel_Beam(B, SFmaxX, SCmaxX, MyMsg, SteelCodes(MyS_Code), MyR.WL_SP_KeepWithinLimits, MyR.WL_SP_KeepWithinLimits, MyR.WL_SP_Dplus, MyR.WL_SP_Dminus, MyU, MyI, MySizeStandard, MyW.SteelMatIndex, 1.0, 0, "Optimize secant pile wall with steel pile: " & MyW.Name, P3.Steel)

        If redesign_SecantPileWall Then
            MyW.Beam = B
        End If

    End Function
    ''' <summary>
    ''' Finds the concrete strength the plain wall section needs at each critical point and stores
    ''' the larger in MyW.Fc. Only Diaphragm(0) is used, and the stage list ST supplies the
    ''' per-stage safety factor.
    ''' </summary>
    Public Function Redesign_PlainConcreteWall(ByRef MyW As Wall, ByRef nCritL As Integer, ByVal iCritL As Integer, ByRef nCritR As Integer, ByVal iCritR As Integer,
                             ByRef ST As List(Of Stage), ByRef MyU As Integer, ByRef MyI As ProjectInformation, ByRef MyWres As WallResults) As Boolean

        Dim fc As Double
        Dim fcL As Double = 0.0
        Dim fcR As Double = 0.0
        Dim LYD As Double
        Dim Sub_FS As Double
        Redesign_PlainConcreteWall = False

        Try
            ' LYD is the elastic section modulus: Ixx divided by half the depth. Example: a
            ' rectangle 1 wide and 0.6 deep has Ixx = 0.018, so LYD = 0.018 / 0.3 = 0.06, equal to
            ' 1 x 0.6^2 / 6.
            LYD = MyW.Diaphragm(0).Ixx / (0.5 * MyW.Diaphragm(0).H)

            'Determine the capacity due to the left load
            Dim Ml As Double = Math.Abs(MyWres.M(iCritL, nCritL))
            ' The left stage's factor applies only when that stage has UseWallFS set; otherwise
            ' its forces go in unfactored.
            Sub_FS = ST(nCritL).FS_STR_Wall
            If Not ST(nCritL).UseWallFS Then
                Sub_FS = 1.0
            End If
            ' PlainConcrete_McapMinFc gets the modulus, area, axial force, absolute moment and the
            ' wall's FcTP. Its result is the strength needed at this point.
            fcL = PlainConcrete_McapMinFc(lYD, MyW.Diaphragm(0).A, MyWres.P(iCritL, nCritL), Ml, MyW.FcTP, MyU, Sub_FS, MyI)      'Required Straining Capacity

            'Determine the capacity due to the Right Load
            Dim MR As Double = Math.Abs(MyWres.M(iCritR, nCritR))
            Sub_FS = ST(nCritR).FS_STR_Wall
            If Not ST(nCritR).UseWallFS Then
                Sub_FS = 1.0
            End If
            ' The right point repeats the left steps with its own stage factor. The larger of the
            ' two strengths then becomes MyW.Fc, so one strength covers both points.
            fcR = PlainConcrete_McapMinFc(lYD, MyW.Diaphragm(0).A, MyWres.P(iCritR, nCritR), MR, MyW.FcTP, MyU, Sub_FS, MyI)      'Required Straining Capacity

            'Set the new capacity equal to the largest capacity
            MyW.Fc = Math.Max(fcR, fcL)

            ' Any exception, such as a missing Diaphragm(0) or an index outside ST or the result
            ' arrays, lands in the empty Catch and leaves the result False. MyW.Fc is written only
            ' after both strengths are known, so it is untouched on such a failure.
            Redesign_PlainConcreteWall = True
        Catch ex As Exception

        End Try


    End Function

    ''' <summary>
    ''' Checks the diaphragm section against the factored forces at both critical points. It then
    ''' runs the top and bottom wall-slab redesign routines on a copy of the section, ordered by
    ''' which side governs.
    ''' </summary>
    Public Function Redesign_DiaphragmWall(ByRef MyW As Wall, ByRef ST As List(Of Stage), ByVal nCritL As Integer, ByVal iCritL As Integer, ByVal nCritR As Integer, ByVal iCritR As Integer,
                         ByVal LuXL As Double, ByVal LuXR As Double, ByVal MyS_Code As Integer, ByVal MyR As DEEP_Redesign, ByVal MyI As ProjectInformation, ByRef MyWres As WallResults, ByRef p3 As MOD_3D_Project.Project3D_Deep) As Boolean
        Dim NewW As ConcreteSection

        Dim SCL As Beam_Check       'Stress Check Left
        Dim SCR As Beam_Check       'Stress Check Right
        Dim BLL As BeamLoad         'Member load Left
        Dim BLR As BeamLoad         'Member load Right
        Dim FCin As ConcreteSection
        Redesign_DiaphragmWall = False

        'Let's store diaphragm wall in temporary variable FCin...
        Dim iSectionIndex As Integer = 0
        ' FCin is a working copy used only for the capacity checks, so the unit conversion below
        ' never touches the wall's own section.
        FCin = New ConcreteSection(iSectionIndex)
        MyW.Diaphragm(0).Copy(FCin)

        ' The concrete code is always taken from the project's first design section.
        Dim MyFC = ConcreteCodes(p3.DesignSections(0).ConcCodeIndex).Fb

        ' The left and right factors come from their own stages, and a stage without UseWallFS
        ' contributes 1, leaving its forces unfactored.
        Dim Sub_FS_L As Double
        If ST(nCritL).UseWallFS Then
            Sub_FS_L = ST(nCritL).FS_STR_Wall
        Else
            Sub_FS_L = 1.0
        End If

        Dim Sub_FS_R As Double
        If ST(nCritR).UseWallFS Then
            Sub_FS_R = ST(nCritR).FS_STR_Wall
        Else
            Sub_FS_R = 1.0
        End If

        ' In unit system 1 the forces are used as stored. Otherwise moment and force are scaled by
        ' the UnitConvert(0) factors and FCin is converted with the same entry, so loads and
        ' section share one unit basis for the checks.
        If MyI.UnitSystem = 1 Then
            'Moment at Panel Joint            
            BLL.Mx = Math.Abs(MyWres.M(iCritL, nCritL))
            BLL.P = MyWres.P(iCritL, nCritL)
            'Moment at Panel Joint            
            BLR.Mx = Math.Abs(MyWres.M(iCritR, nCritR))
            BLR.P = MyWres.P(iCritR, nCritR)
        Else
            'Moment at Panel Joint                        
            BLL.Mx = Math.Abs(MyWres.M(iCritL, nCritL)) * UnitConvert(0).M
            BLL.P = MyWres.P(iCritL, nCritL) * UnitConvert(0).F
            'Moment at Panel Joint            
            BLR.Mx = Math.Abs(MyWres.M(iCritR, nCritR)) * UnitConvert(0).M
            BLR.P = MyWres.P(iCritR, nCritR) * UnitConvert(0).F
            FCin.ModifyUnits(UnitConvert(0), False)
        End If

        'Check the intensity on the slab panel

        'Moment at Panel Joint
        With SCL
            ' Of the check fields set here, only MaX, Pa and StressCheck are read later in this
            ' function.
            .Kx = 1.0
            .Ky = 1.0
            .CmX = 1.0
            .CmY = 1.0
            .Cb = 1.0
            .AnA = 90.0
            .AnB = 0.0
            .Lx = LuXL
            .Ly = 0.0
            .Lb = 0.0
            .IncludeWeight = False
        End With

        Dim SLok_L As Boolean
        ' Capacities are computed only for Type 0 sections. For any other type SLok_L keeps its
        ' default False, and the choice below falls back to comparing moments.
        If MyW.Diaphragm(0).Type = 0 Then
            'Bending Ratio
            If BLL.P <> 0 Then
                ' With axial force present, the moment capacity comes from Mu_RectConc at the
                ' factored axial force and the axial capacity from Pu_RectSlab with that moment.
                SCL.MaX = Mu_RectConc(FCin, BLL.P * Sub_FS_L, False, MyI.UnitSystem, MyFC)
                SCL.Pa = Pu_RectSlab(FCin, SCL.MaX, (BLL.P * Sub_FS_L), SCL.MaX, MyI.UnitSystem)
            Else            'BLL.P=0
                ' Without axial force the pure moment capacity is used and Pa is set to 1, so the
                ' axial term of the ratio below is 0/1 = 0.
                SCL.MaX = Mn_Conc_Rect(FCin, True, MyFC, MyI.UnitSystem)     'Max Moment Resistance
                SCL.Pa = 1.0                                                 'Max Axial Resistance
            End If

            ' The ratio combines the factored axial and moment ratios as a vector length, and is
            ' skipped when either capacity is 0 to avoid division by zero. Example: ratios of 0.6
            ' and 0.8 give sqrt(0.36 + 0.64) = 1.0.
            If (Not SCL.Pa = 0.0) And (Not SCL.MaX = 0.0) Then
                SCL.StressCheck = Math.Sqrt((((BLL.P * Sub_FS_L) / SCL.Pa) ^ 2) + (((Sub_FS_L * BLL.Mx) / SCL.MaX) ^ 2))     'Slab Left spanning
                SLok_L = True
            Else
                SLok_L = False
            End If
        End If

        'Moment at Panel Joint
        With SCR
            .Kx = 1.0
            .Ky = 1.0
            .CmX = 1.0
            .CmY = 1.0
            .Cb = 1.0
            .AnA = 90.0
            .AnB = 0.0
            .Lx = LuXR
            .Ly = 0.0
            .Lb = 0.0
            .IncludeWeight = False
        End With

        Dim SLok_R As Boolean
        ' The right side repeats the left check with BLR, Sub_FS_R and LuXR, and the same Type 0
        ' rule leaves SLok_R False otherwise.
        If MyW.Diaphragm(0).Type = 0 Then
            'Bending Ratio
            If BLR.P <> 0 Then
                SCR.MaX = Mu_RectConc(FCin, BLR.P * Sub_FS_R, False, MyI.UnitSystem, MyFC)
                SCR.Pa = Pu_RectSlab(FCin, SCR.MaX, (BLR.P * Sub_FS_R), SCR.MaX, MyI.UnitSystem)
            Else                    'BLR.P=0
                SCR.MaX = Mn_Conc_Rect(FCin, True, MyFC, MyI.UnitSystem)    'Max Moment Resistance
                SCR.Pa = 1.0                                                'Max Axial Resistance
            End If

            If (Not SCR.Pa = 0.0) And (Not SCR.MaX = 0.0) Then
                SCR.StressCheck = Math.Sqrt((((BLR.P * Sub_FS_R) / SCR.Pa) ^ 2) + (((Sub_FS_R * BLR.Mx) / SCR.MaX) ^ 2))     'Slab Right spanning
                SLok_R = True
            Else
                SLok_R = False
            End If

        End If

        'Initialize the new section
        iSectionIndex = 0
        ' NewW is copied from the wall's section, not from FCin, so it carries no ModifyUnits
        ' conversion. The loads passed below are the BLL and BLR values built above.
        NewW = New ConcreteSection(iSectionIndex)
        MyW.Diaphragm(0).Copy(NewW)        'Copy the original wall section to the template section

        'Produce the new thickness
        If SLok_L And SLok_R Then
            If SCL.StressCheck > SCR.StressCheck Then        'Left Slab Spanning Control
                Redesign_DiaphragmWall = Redesign_WallSlab_Bottom(NewW, BLR.Mx, BLR.P, Sub_FS_R, LuXR, Rebars, MyR.SLB_Smin, MyR.SLB_Smax, MyR.SLB_DS, MyR.WL_SLW_Increase, MyR.WL_SLW_Dmax, MyR.WL_SP_Dminus, MyI, p3.Concrete, p3)
                Redesign_DiaphragmWall = Redesign_WallSlab_Top(NewW, BLL.Mx, BLL.P, Sub_FS_L, LuXL, Rebars, MyR.SLB_Smin, MyR.SLB_Smax, MyR.SLB_DS, MyR.WL_SLW_Increase, MyR.WL_SLW_Dmax, MyR.WL_SP_Dminus, MyI, p3.Concrete, p3) And Redesign_DiaphragmWall
            Else                                                        'Right Slab Spanning Control
                Redesign_DiaphragmWall = Redesign_WallSlab_Top(NewW, BLL.Mx, BLL.P, Sub_FS_L, LuXL, Rebars, MyR.SLB_Smin, MyR.SLB_Smax, MyR.SLB_DS, MyR.WL_SLW_Increase, MyR.WL_SLW_Dmax, MyR.WL_SP_Dminus, MyI, p3.Concrete, p3)
                Redesign_DiaphragmWall = Redesign_WallSlab_Bottom(NewW, BLR.Mx, BLR.P, Sub_FS_R, LuXR, Rebars, MyR.SLB_Smin, MyR.SLB_Smax, MyR.SLB_DS, MyR.WL_SLW_Increase, MyR.WL_SLW_Dmax, MyR.WL_SP_Dminus, MyI, p3.Concrete, p3) And Redesign_DiaphragmWall
            End If
        Else
            ' Without valid ratios on both sides, the larger absolute moment decides the order in
            ' the same way, with its side going second. Equal moments run the top routine first.
            If BLL.Mx > BLR.Mx Then
                Redesign_DiaphragmWall = Redesign_WallSlab_Bottom(NewW, BLR.Mx, BLR.P, Sub_FS_R, LuXR, Rebars, MyR.SLB_Smin, MyR.SLB_Smax, MyR.SLB_DS, MyR.WL_SLW_Increase, MyR.WL_SLW_Dmax, MyR.WL_SP_Dminus, MyI, p3.Concrete, p3)
                Redesign_DiaphragmWall = Redesign_WallSlab_Top(NewW, BLL.Mx, BLL.P, Sub_FS_L, LuXL, Rebars, MyR.SLB_Smin, MyR.SLB_Smax, MyR.SLB_DS, MyR.WL_SLW_Increase, MyR.WL_SLW_Dmax, MyR.WL_SP_Dminus, MyI, p3.Concrete, p3) And Redesign_DiaphragmWall
            Else
                Redesign_DiaphragmWall = Redesign_WallSlab_Top(NewW, BLL.Mx, BLL.P, Sub_FS_L, LuXL, Rebars, MyR.SLB_Smin, MyR.SLB_Smax, MyR.SLB_DS, MyR.WL_SLW_Increase, MyR.WL_SLW_Dmax, MyR.WL_SP_Dminus, MyI, p3.Concrete, p3)
                Redesign_DiaphragmWall = Redesign_WallSlab_Bottom(NewW, BLR.Mx, BLR.P, Sub_FS_R, LuXR, Rebars, MyR.SLB_Smin, MyR.SLB_Smax, MyR.SLB_DS, MyR.WL_SLW_Increase, MyR.WL_SLW_Dmax, MyR.WL_SP_Dminus, MyI, p3.Concrete, p3) And Redesign_DiaphragmWall
            End If
        End If

        ' NewW replaces the wall section only if both redesign calls returned True.
        If Redesign_DiaphragmWall Then
            MyW.Diaphragm(0) = NewW
        End If

    End Function

    ''' <summary>
    ''' Uses the same checks as the diaphragm wall, but both redesign passes call
    ''' Redesign_WallSlab_CIRcolTop, once with the left forces and once with the right, and pass
    ''' p3.RebarSteel rather than the whole project. The updated copy replaces Diaphragm(0) only
    ''' when both calls succeed.
    ''' </summary>
    Public Function Redesign_ReinforcedPileWall(ByRef MyW As Wall, ByRef ST As List(Of Stage), ByVal nCritL As Integer, ByVal iCritL As Integer, ByVal nCritR As Integer, ByVal iCritR As Integer,
                         ByVal LuXL As Double, ByVal LuXR As Double, ByVal MyS_Code As Integer, ByVal MyR As DEEP_Redesign, ByVal MyI As ProjectInformation, ByRef MyWres As WallResults, ByRef p3 As MOD_3D_Project.Project3D_Deep) As Boolean
        Dim NewW As ConcreteSection

        Dim SCL As Beam_Check       'Stress Check Left
        Dim SCR As Beam_Check       'Stress Check Right
        Dim BLL As BeamLoad         'Member load Left
        Dim BLR As BeamLoad         'Member load Right
        Dim FCin As ConcreteSection
        Redesign_ReinforcedPileWall = False

        'Let's store diaphragm wall in temporary variable FCin...
        Dim iSectionIndex As Integer = 0
        FCin = New ConcreteSection(iSectionIndex)
        ' FCin is the working copy for the capacity checks, and the unit conversion below applies
        ' to it, not to the wall's section.
        MyW.Diaphragm(0).Copy(FCin)

        ' The concrete code again comes from DesignSections(0).
        Dim MyFC = ConcreteCodes(p3.DesignSections(0).ConcCodeIndex).Fb

        Dim Sub_FS_L As Double
        If ST(nCritL).UseWallFS Then
            Sub_FS_L = ST(nCritL).FS_STR_Wall
        Else
            Sub_FS_L = 1.0
        End If

        Dim Sub_FS_R As Double
        If ST(nCritR).UseWallFS Then
            Sub_FS_R = ST(nCritR).FS_STR_Wall
        Else
            Sub_FS_R = 1.0
        End If

        ' Forces and FCin are converted together when the unit system is not 1, as in the
        ' diaphragm wall routine.
        If MyI.UnitSystem = 1 Then
            'Moment at Panel Joint            
            BLL.Mx = Math.Abs(MyWres.M(iCritL, nCritL))
            BLL.P = MyWres.P(iCritL, nCritL)
            'Moment at Panel Joint            
            BLR.Mx = Math.Abs(MyWres.M(iCritR, nCritR))
            BLR.P = MyWres.P(iCritR, nCritR)
        Else
            'Moment at Panel Joint                        
            BLL.Mx = Math.Abs(MyWres.M(iCritL, nCritL)) * UnitConvert(0).M
            BLL.P = MyWres.P(iCritL, nCritL) * UnitConvert(0).F
            'Moment at Panel Joint            
            BLR.Mx = Math.Abs(MyWres.M(iCritR, nCritR)) * UnitConvert(0).M
            BLR.P = MyWres.P(iCritR, nCritR) * UnitConvert(0).F
            FCin.ModifyUnits(UnitConvert(0), False)
        End If

        'Check the intensity on the slab panel

        'Moment at Panel Joint
        With SCL
            .Kx = 1.0
            .Ky = 1.0
            .CmX = 1.0
            .CmY = 1.0
            .Cb = 1.0
            .AnA = 90.0
            .AnB = 0.0
            .Lx = LuXL
            .Ly = 0.0
            .Lb = 0.0
            .IncludeWeight = False
        End With

        Dim SLok_L As Boolean
        ' Only Type 0 sections get a ratio. Any other type leaves SLok_L False, and the call order
        ' falls back to the moment comparison.
        If MyW.Diaphragm(0).Type = 0 Then
            'Bending Ratio
            If BLL.P <> 0 Then
                SCL.MaX = Mu_RectConc(FCin, BLL.P * Sub_FS_L, False, MyI.UnitSystem, MyFC)
                SCL.Pa = Pu_RectSlab(FCin, SCL.MaX, (BLL.P * Sub_FS_L), SCL.MaX, MyI.UnitSystem)
            Else            'BLL.P=0
                SCL.MaX = Mn_Conc_Rect(FCin, True, MyFC, MyI.UnitSystem)     'Max Moment Resistance
                SCL.Pa = 1.0                                                 'Max Axial Resistance
            End If

            ' This is the same vector-length ratio as for the diaphragm wall, guarded against zero
            ' capacities.
            If (Not SCL.Pa = 0.0) And (Not SCL.MaX = 0.0) Then
                SCL.StressCheck = Math.Sqrt((((BLL.P * Sub_FS_L) / SCL.Pa) ^ 2) + (((Sub_FS_L * BLL.Mx) / SCL.MaX) ^ 2))     'Slab Left spanning
                SLok_L = True
            Else
                SLok_L = False
            End If
        End If

        'Moment at Panel Joint
        With SCR
            .Kx = 1.0
            .Ky = 1.0
            .CmX = 1.0
            .CmY = 1.0
            .Cb = 1.0
            .AnA = 90.0
            .AnB = 0.0
            .Lx = LuXR
            .Ly = 0.0
            .Lb = 0.0
            .IncludeWeight = False
        End With

        Dim SLok_R As Boolean
        If MyW.Diaphragm(0).Type = 0 Then
            'Bending Ratio
            If BLR.P <> 0 Then
                SCR.MaX = Mu_RectConc(FCin, BLR.P * Sub_FS_R, False, MyI.UnitSystem, MyFC)
                SCR.Pa = Pu_RectSlab(FCin, SCR.MaX, (BLR.P * Sub_FS_R), SCR.MaX, MyI.UnitSystem)
            Else                    'BLR.P=0
                SCR.MaX = Mn_Conc_Rect(FCin, True, MyFC, MyI.UnitSystem)    'Max Moment Resistance
                SCR.Pa = 1.0                                                'Max Axial Resistance
            End If

            If (Not SCR.Pa = 0.0) And (Not SCR.MaX = 0.0) Then
                SCR.StressCheck = Math.Sqrt((((BLR.P * Sub_FS_R) / SCR.Pa) ^ 2) + (((Sub_FS_R * BLR.Mx) / SCR.MaX) ^ 2))     'Slab Right spanning
                SLok_R = True
            Else
                SLok_R = False
            End If

        End If

        'Initialize the new section
        iSectionIndex = 0
        ' NewW starts from the unconverted section, and the same NewW object is handed to both
        ' CIRcolTop calls in turn.
        NewW = New ConcreteSection(iSectionIndex)
        MyW.Diaphragm(0).Copy(NewW)        'Copy the original wall section to the template section

        'Produce the new thickness
        If SLok_L And SLok_R Then
            ' The governing side, by larger ratio or in the fallback by larger moment, runs
            ' second, and ties run the left forces first. The And keeps both calls running and
            ' makes the result True only if both return True.
            If SCL.StressCheck > SCR.StressCheck Then        'Left Slab Spanning Control
                Redesign_ReinforcedPileWall = Redesign_WallSlab_CIRcolTop(NewW, BLR.Mx, BLR.P, Sub_FS_R, LuXR, Rebars, MyR.SLB_Smin, MyR.SLB_Smax, MyR.SLB_DS, MyR.WL_SLW_Increase, MyR.WL_SLW_Dmax, MyR.WL_SP_Dminus, MyI, p3.Concrete, p3.RebarSteel)
                Redesign_ReinforcedPileWall = Redesign_WallSlab_CIRcolTop(NewW, BLL.Mx, BLL.P, Sub_FS_L, LuXL, Rebars, MyR.SLB_Smin, MyR.SLB_Smax, MyR.SLB_DS, MyR.WL_SLW_Increase, MyR.WL_SLW_Dmax, MyR.WL_SP_Dminus, MyI, p3.Concrete, p3.RebarSteel) And Redesign_ReinforcedPileWall
            Else                                                        'Right Slab Spanning Control
                Redesign_ReinforcedPileWall = Redesign_WallSlab_CIRcolTop(NewW, BLL.Mx, BLL.P, Sub_FS_L, LuXL, Rebars, MyR.SLB_Smin, MyR.SLB_Smax, MyR.SLB_DS, MyR.WL_SLW_Increase, MyR.WL_SLW_Dmax, MyR.WL_SP_Dminus, MyI, p3.Concrete, p3.RebarSteel)
                Redesign_ReinforcedPileWall = Redesign_WallSlab_CIRcolTop(NewW, BLR.Mx, BLR.P, Sub_FS_R, LuXR, Rebars, MyR.SLB_Smin, MyR.SLB_Smax, MyR.SLB_DS, MyR.WL_SLW_Increase, MyR.WL_SLW_Dmax, MyR.WL_SP_Dminus, MyI, p3.Concrete, p3.RebarSteel) And Redesign_ReinforcedPileWall
            End If
        Else
            If BLL.Mx > BLR.Mx Then
                Redesign_ReinforcedPileWall = Redesign_WallSlab_CIRcolTop(NewW, BLR.Mx, BLR.P, Sub_FS_R, LuXR, Rebars, MyR.SLB_Smin, MyR.SLB_Smax, MyR.SLB_DS, MyR.WL_SLW_Increase, MyR.WL_SLW_Dmax, MyR.WL_SP_Dminus, MyI, p3.Concrete, p3.RebarSteel)
                Redesign_ReinforcedPileWall = Redesign_WallSlab_CIRcolTop(NewW, BLL.Mx, BLL.P, Sub_FS_L, LuXL, Rebars, MyR.SLB_Smin, MyR.SLB_Smax, MyR.SLB_DS, MyR.WL_SLW_Increase, MyR.WL_SLW_Dmax, MyR.WL_SP_Dminus, MyI, p3.Concrete, p3.RebarSteel) And Redesign_ReinforcedPileWall
            Else
                Redesign_ReinforcedPileWall = Redesign_WallSlab_CIRcolTop(NewW, BLL.Mx, BLL.P, Sub_FS_L, LuXL, Rebars, MyR.SLB_Smin, MyR.SLB_Smax, MyR.SLB_DS, MyR.WL_SLW_Increase, MyR.WL_SLW_Dmax, MyR.WL_SP_Dminus, MyI, p3.Concrete, p3.RebarSteel)
                Redesign_ReinforcedPileWall = Redesign_WallSlab_CIRcolTop(NewW, BLR.Mx, BLR.P, Sub_FS_R, LuXR, Rebars, MyR.SLB_Smin, MyR.SLB_Smax, MyR.SLB_DS, MyR.WL_SLW_Increase, MyR.WL_SLW_Dmax, MyR.WL_SP_Dminus, MyI, p3.Concrete, p3.RebarSteel) And Redesign_ReinforcedPileWall
            End If
        End If

        ' The new pile section is stored only if both calls returned True.
        If Redesign_ReinforcedPileWall Then
            MyW.Diaphragm(0) = NewW
        End If

    End Function

#End Region

End Module
