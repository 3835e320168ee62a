' Timber member strength checks. Code factor sets are built into a shared list, and
' TimberPileSTRdesign turns a section, its material, a load and a code into axial, bending and
' shear capacities and interaction ratios, which it stores on a Beam_Check. Analyze is the core
' path. It factors the material stresses by the code's PHI values and size factors, picks
' round-pile or rectangular formulas from SectionType, and then routes to a compression or tension
' interaction check by the sign of the axial load. Optimize runs AnalyzePost over candidate
' sections and returns the index of the smallest-area section that passes. TimberCodes must be
' filled by SetUpTimberDesignCodes before a code is looked up by position.
Imports VALRANO.MODprojectInfo.ProjectInformation
Imports VALRANO.MOD_SteelBeams
Imports VALRANO.MOD_Loads
Imports VALRANO.MOD_Materials
Imports VALRANO.MOD_TimberSections
Imports VALRANO.MOD_Math
Module MOD_TimberDesign
    ''' <summary>
    ''' Shared list of code factor sets. It stays empty until SetUpTimberDesignCodes runs, and its
    ''' positions 0, 1 and 2 match CODE_Allowable, CODE_AASHTO_LRFD6 and CODE_NYCDEP.
    ''' </summary>
    Public TimberCodes As New List(Of TimberDesignCode)

    Public Sub SetUpTimberDesignCodes()
        ' A temporary instance is needed only because SetDefaultCodes is an instance method; it
        ' fills the module list, and the instance itself goes out of scope.
        Dim CD As New TimberDesignCode
        CD.SetDefaultCodes(TimberCodes)
    End Sub
    ''' <summary>
    ''' One set of stress factors. Analyze multiplies each material stress by the matching PHI
    ''' field, and Optimize reads IsService to decide whether the live-load factor applies.
    ''' </summary>
    Public Class TimberDesignCode
        Public IsService As Boolean
        Public Name As String
        Public PHI_B As Double
        Public PHI_C As Double
        Public PHI_Cp As Double
        Public PHI_V As Double
        Public PHI_T As Double
        Public PHI_PILEDRIVE As Double
        Public PHI_CON As Double
        ''' <summary>
        ''' Only SetServiceNYCDEP sets these two fields. On the other sets they keep their defaults
        ''' of False and 0, so no temporary overstress is applied.
        ''' </summary>
        Public HasOverStressForTemp As Boolean
        Public OverStressTemp As Double
        ''' <summary>
        ''' These values are each set's position in the list built by SetDefaultCodes, so reordering
        ''' the Add calls there would break lookups by these constants.
        ''' </summary>
        Public Const CODE_Allowable As Integer = 0
        Public Const CODE_AASHTO_LRFD6 As Integer = 1
        Public Const CODE_NYCDEP As Integer = 2
        Public Sub SetDefaultCodes(ByRef T As List(Of TimberDesignCode))
            ' Clearing first makes repeated calls rebuild the list rather than append duplicates.
            T.Clear()
            Dim CtoS As New TimberDesignCode
            CtoS.SetService()
            T.Add(CtoS)
            Dim AASHRTOLRFDimperial As New TimberDesignCode
            AASHRTOLRFDimperial.SetAASHTO_LRFD6()
            T.Add(AASHRTOLRFDimperial)
            Dim NYCDEP As New TimberDesignCode
            NYCDEP.SetServiceNYCDEP()
            T.Add(NYCDEP)
        End Sub
        Public Sub SetAASHTO_LRFD6()
            ' With IsService False, Optimize multiplies each stress ratio by FS_LL.
            IsService = False
            Name = "AASHTO LRFD 8th"
            PHI_B = 0.85
            PHI_V = 0.75
            PHI_C = 0.9
            PHI_Cp = 0.9
            PHI_T = 0.8
            PHI_PILEDRIVE = 1.15
            PHI_CON = 0.65
        End Sub
        Public Sub SetService()
            IsService = True
            Name = "NWS all."
            ' The factors are rounded to three places before they go into the Name text; for
            ' example, 0.4285714 is stored as 0.429.
            PHI_B = Math.Round(0.34, 3)
            PHI_V = Math.Round(0.3, 3)
            PHI_C = Math.Round(0.18, 3)
            PHI_Cp = Math.Round(0.4285714, 3)
            PHI_T = Math.Round(0.32, 3)
            PHI_PILEDRIVE = 1.15 ' ASSUMED 
            PHI_CON = Math.Round(0.26, 3)
            ' Name is rebuilt from the rounded factors, replacing the earlier text. With these
            ' values it reads "Service, " then the phi symbol with c.=0.18 and b.=0.34, and CStr
            ' uses the current culture's decimal separator.
            Name = "Service, " & GREEK_PHI & "c.=" & CStr(PHI_C) & ", " & GREEK_PHI & "b.=" & CStr(PHI_B)

        End Sub
        Public Sub SetServiceNYCDEP()
            IsService = True
            PHI_B = Math.Round(0.34, 3)
            PHI_V = Math.Round(0.3, 3)
            PHI_C = Math.Round(0.18, 3)
            ' 0.3 / 1.4 = 0.2142857, which rounds to 0.214; this is lower than the 0.429 in
            ' SetService, while the other factors match that set.
            PHI_Cp = Math.Round(0.3 / 1.4, 3)
            PHI_T = Math.Round(0.32, 3)
            PHI_PILEDRIVE = 1.15 ' ASSUMED 
            PHI_CON = Math.Round(0.26, 3)
            Name = "NYC DEP, " & GREEK_PHI & "c.=" & CStr(PHI_C) & ", " & GREEK_PHI & "b.=" & CStr(PHI_B)
            HasOverStressForTemp = True
            ' Analyze multiplies the bending, shear and tension stresses by 4/3 for temporary
            ' members that are not compression members; for example, 0.34·Fb becomes about
            ' 0.453·Fb.
            OverStressTemp = 4 / 3
        End Sub
    End Class
    ''' <summary>
    ''' The class holds no fields, so every method works only from its arguments. The constants are
    ''' the integer codes compared against the SectionType, GradeType and WoodType values passed in.
    ''' </summary>
    Public Class TimberPileSTRdesign
        Public Const SectionType_RoundPile As Integer = 0
        Public Const SectionType_RectSawn As Integer = 1
        Public Const SectionType_RectMEL As Integer = 2
        Public Const SectionType_RectMSR As Integer = 3
        Public Const SectionType_RectGlulam As Integer = 4

        Public Const GradeType_SelectStructural As Integer = 0
        Public Const GradeType_No1 As Integer = 1
        Public Const GradeType_No2 As Integer = 2

        Public Const WoodType_General As Integer = 0
        Public Const WoodType_SouthernPine As Integer = 1
        Public Const WoodType_MixedSouthernPine As Integer = 2


        ''' <summary>
        ''' This and the next two functions each return a fixed 1, so multiplying by them leaves a
        ''' stress unchanged.
        ''' </summary>
        Public Function AAHSTO_Ckf() As Double
            Dim Ckf As Double = 1
            Return Ckf
        End Function
        Public Function AASHTO_Cm() As Double
            Dim Cm As Double = 1
            Return Cm
        End Function
        Public Function AASHTO_Cf() As Double
            Dim Cf As Double = 1
            Return Cf
        End Function
        ''' <summary>
        ''' LimitState 1 gives 0.8, 3 gives 2 and 4 gives 0.6; 2, 5 or any other value gives 1.
        ''' LimitState is ByRef but is not changed.
        ''' </summary>
        Public Function AASHTO_Clambda(ByRef LimitState As Integer) As Double
            Dim Clambda As Double = 1
            Select Case LimitState
                Case 1
                    Clambda = 0.8
                Case 2
                    Clambda = 1
                Case 3
                    Clambda = 2
                Case 4
                    Clambda = 0.6
                Case 5
                    Clambda = 1
            End Select
            Return Clambda
        End Function


        ''' <summary>
        ''' Shear capacity is shear area times fv, scaled by ConvFY and divided by 1.5. Analyze
        ''' passes the full section area as Av for both round and rectangular sections.
        ''' </summary>
        Public Function Vn(ByRef Av As Double, ByRef fv As Double, ByRef MyI As ProjectInformation) As Double
            Vn = Av * fv * MyI.ConvFY / 1.5
        End Function
        ''' <summary>
        ''' Elastic moment capacity is section modulus times bending stress, scaled by ConvFY and
        ''' divided by ConvLD.
        ''' </summary>
        Public Function Mn_Section(ByRef Sxx As Double, ByRef fb As Double, ByRef MyI As ProjectInformation) As Double
            Mn_Section = Sxx * fb * MyI.ConvFY / MyI.ConvLD
        End Function
        ''' <summary>
        ''' Bending capacity reduced for lateral stability. Rb is a slenderness from the length, d
        ''' and b, capped at 50. FbE/fb feeds a CL formula of the same form as AASHTO_Cp with c =
        ''' 0.95, since 1.9 = 2·0.95 and 3.61 = 1.9².
        ''' </summary>
        Public Function AASHTO_MnB_Rect(ByRef Selastic As Double, ByRef fb As Double, ByRef d As Double, ByRef b As Double, ByRef LeFeetOrM As Double, ByRef E As Double, ByRef MyI As ProjectInformation, Optional ByRef Kbe As Double = 0.76) As Double
            Dim Rb As Double = Math.Min((Math.Sqrt(LeFeetOrM * MyI.ConvLD * d / (b ^ 2))), 50)
            Dim FbE As Double = Kbe * E / (Rb ^ 2)
            Dim Bb As Double = FbE / fb
            Dim CL As Double = (1 + Bb) / 1.9 - Math.Sqrt((1 + Bb) ^ 2 / 3.61 - Bb / 0.95)
            ' When depth does not exceed width there is no reduction. Analyze calls this once with
            ' (d, b) and once with them swapped, so at most one of the two calls uses the formula.
            If d <= b Then CL = 1
            AASHTO_MnB_Rect = fb * Selastic * CL * MyI.ConvFY / MyI.ConvLD
        End Function
        ''' <summary>
        ''' Compression capacity for buckling across dimension d over length Le: the stability
        ''' factor first, then Pn.
        ''' </summary>
        Public Function PnRect(ByRef Asection As Double, ByRef Fc As Double, ByRef E As Double, ByRef d As Double, ByVal Le As Double, ByRef MyI As ProjectInformation, ByRef kCE As Double, ByRef c As Double) As Double
            Dim Cp As Double = AASHTO_Cp(Fc, kCE, E, d, Le, MyI, c)
            PnRect = Pn(Asection, Fc, MyI, Cp)
        End Function
        ''' <summary>
        ''' Returns the Euler coefficient by SectionType: 0 and 4 give 0.76, 2 gives 0.67, 3 gives
        ''' 0.73, and 1 or any unknown code gives 0.52.
        ''' </summary>
        Public Function ReturnKce(ByRef MySecType As Integer) As Double
            Dim KcE As Double = 0.52
            Select Case MySecType
                Case 0, 4
                    KcE = 0.76
                Case 1
                    KcE = 0.52
                Case 2
                    KcE = 0.67
                Case 3
                    KcE = 0.73
            End Select
            Return KcE
        End Function
        ''' <summary>
        ''' Returns the coefficient passed to AASHTO_MnB_Rect: 0 and 4 give 1.1, 2 gives 0.98, 3
        ''' gives 1.06, and 1 or any unknown code gives 0.76.
        ''' </summary>
        Public Function ReturnKbe(ByRef MySecType As Integer) As Double
            Dim KcE As Double = 0.76
            Select Case MySecType
                Case 0, 4
                    KcE = 1.1
                Case 1
                    KcE = 0.76
                Case 2
                    KcE = 0.98
                Case 3
                    KcE = 1.06
            End Select
            Return KcE
        End Function

        ''' <summary>
        ''' Returns the constant c for AASHTO_Cp: 0.85 for type 0, 0.9 for type 4, and 0.8 for every
        ''' other code.
        ''' </summary>
        Public Function ReturnC(ByRef MySecType As Integer) As Double
            Dim C As Double = 0.8
            Select Case MySecType
                Case 0
                    C = 0.85
                Case 4
                    C = 0.9
            End Select
            Return C
        End Function
        ''' <summary>
        ''' Round piles use c = 0.85 and KcE = 0.76 directly, the same values ReturnC and ReturnKce
        ''' give for type 0.
        ''' </summary>
        Public Function PnPile(ByRef Asection As Double, ByRef Fc As Double, ByRef E As Double, ByRef d As Double, Le As Double, ByRef MyI As ProjectInformation) As Double
            Dim C As Double = 0.85
            Dim KcE As Double = 0.76
            Dim Cp As Double = AASHTO_Cp(Fc, KcE, E, d, Le, MyI, C)
            PnPile = Pn(Asection, Fc, MyI, Cp)
        End Function


        ''' <summary>
        ''' Axial compression capacity is area × reduced compressive stress × stability factor Cp ×
        ''' ConvFY.
        ''' </summary>
        Public Function Pn(ByRef Asection As Double, ByRef Fc As Double, ByRef MyI As ProjectInformation, ByRef Cp As Double) As Double
            Pn = Asection * Fc * Cp * MyI.ConvFY
        End Function
        ''' <summary>
        ''' Column stability factor from the ratio of Euler stress to crushing stress. With c = 0.8
        ''' and FcE/Fc = 0.5, 1.5/1.6 = 0.9375 and sqrt(0.9375² − 0.625) ≈ 0.504, so Cp ≈ 0.434.
        ''' </summary>
        Public Function AASHTO_Cp(ByRef Fc As Double, ByRef KcE As Double, ByRef E As Double, ByRef d As Double, ByVal Le As Double, ByRef MyI As ProjectInformation, ByRef c As Double) As Double
            ' A zero length would divide by zero in AASHTO_FcE. The tiny substitute gives a very
            ' large FcE, which AASHTO_Bcomp then caps.
            If Le = 0 Then Le = 0.0001
            Dim FcE As Double = AASHTO_FcE(KcE, E, d, Le, MyI)
            Dim Bcomp As Double = AASHTO_Bcomp(FcE, Fc)
            AASHTO_Cp = (1 + Bcomp) / (2 * c) - Math.Sqrt((((1 + Bcomp) / (2 * c)) ^ 2 - Bcomp / c))
            ' Because the ratio is capped at 1, Cp reaches at most about 0.691 for c = 0.8 (1.25 −
            ' sqrt(0.3125)).
            AASHTO_Cp = Math.Min(AASHTO_Cp, 1.0)
        End Function
        ''' <summary>
        ''' Euler buckling stress is KcE·E·(d·ConvDX)²/Le². Le is not scaled here, so d·ConvDX and
        ''' Le need to share units.
        ''' </summary>
        Public Function AASHTO_FcE(ByRef KcE As Double, ByRef E As Double, ByRef d As Double, ByRef Le As Double, ByRef MyI As ProjectInformation) As Double
            AASHTO_FcE = KcE * E * (d * MyI.ConvDX) ^ 2 / (Le) ^ 2 'Lwm=k*l
        End Function
        ''' <summary>
        ''' Returns FcE/Fc, held to at most 1.
        ''' </summary>
        Private Function AASHTO_Bcomp(ByRef Fce As Double, ByRef Fc As Double) As Double
            AASHTO_Bcomp = Math.Min(Fce / Fc, 1)
        End Function
        ''' <summary>
        ''' Slenderness for bending about x from Lx·ConvLD·d/b², capped at 50. AASHTO_Rby swaps the
        ''' roles of d and b.
        ''' </summary>
        Public Function AASHTO_Rbx(ByRef Lx As Double, ByRef d As Double, ByRef b As Double, ByRef MyI As ProjectInformation) As Double
            AASHTO_Rbx = Math.Sqrt(Lx * MyI.ConvLD * d / (b ^ 2))
            AASHTO_Rbx = Math.Min(AASHTO_Rbx, 50)
        End Function
        Public Function AASHTO_Rby(ByRef Ly As Double, ByRef d As Double, ByRef b As Double, ByRef MyI As ProjectInformation) As Double
            AASHTO_Rby = Math.Sqrt(Ly * MyI.ConvLD * b / (d ^ 2))
            AASHTO_Rby = Math.Min(AASHTO_Rby, 50)
        End Function
        ''' <summary>
        ''' Tension capacity has no stability factor: area × reduced tension stress × ConvFY.
        ''' </summary>
        Public Function PnTension(ByRef Asection As Double, ByRef Ft As Double, ByRef MyI As ProjectInformation) As Double
            PnTension = Asection * Ft * MyI.ConvFY
        End Function
        ''' <summary>
        ''' Unpacks a TimberSection into Analyze. Depth D pairs with BC.Lx and width b with BC.Ly,
        ''' and WideFaceLoading is left at False.
        ''' </summary>
        Public Sub AnalyzePost(ByRef SEC As TimberSection, ByRef MyL As BeamLoad, ByRef BC As Beam_Check, ByRef MyI As ProjectInformation, ByRef MAT As StructuralMaterial, ByRef TC As TimberDesignCode, ByRef IsCompMember As Boolean, ByRef IsTempMember As Boolean)
            Analyze(SEC.D, SEC.A, BC.Lx, MyL, BC, MyI, MAT, TC, SEC.b, SEC.SectionType, BC.Ly, IsCompMember, IsTempMember, , SEC.GradeType, SEC.WoodType)
        End Sub
        ''' <summary>
        ''' Repeats the bending-stress steps at the top of Analyze (PHI_B, the size factor forced to
        ''' 1 for round piles, and the temporary overstress). Keep the two in step so the reported
        ''' Fb matches the checked one.
        ''' </summary>
        Public Function ReturnFb(ByRef d As Double, ByRef MyI As ProjectInformation, ByRef MAT As StructuralMaterial, ByRef TC As TimberDesignCode, ByRef b As Double, ByRef SectionType As Integer, IsCompressionMember As Boolean, IsTempMember As Boolean, Optional WideFaceLoading As Boolean = False, Optional GradeType As Integer = 0, Optional WoodType As Integer = 0)
            Dim MyFb As Double = MAT.Fb * TC.PHI_B
            Dim Ckf As Double = Ckf_Flexure()
            Dim CkfC As Double = Ckf_Comp()
            ' The size factor's result depends on dimensions, grade, wood type, WideFaceLoading
            ' and unit system.
            Dim Fbo As Double = MyFb / Ckf
            Dim E As Double = MAT.E
            Dim Cf As Double = Cf_SizeEffectFactorFbo(d, b, GradeType, WideFaceLoading, Fbo, MyI, WoodType)
            If SectionType = 0 Then
                Cf = 1
            End If

            MyFb *= Cf
            ' Overstress applies only to temporary members that are not flagged as compression
            ' members, and only when the code allows it.
            If IsTempMember And IsCompressionMember = False Then
                If TC.HasOverStressForTemp = True Then
                    MyFb *= TC.OverStressTemp
                End If
            End If
            Return MyFb
        End Function
        Public Sub Analyze(ByRef d As Double, ByRef Asection As Double, ByRef LeX As Double, ByRef MyL As BeamLoad, ByRef BC As Beam_Check, ByRef MyI As ProjectInformation, ByRef MAT As StructuralMaterial, ByRef TC As TimberDesignCode, ByRef b As Double, ByRef SectionType As Integer, ByRef LeY As Double, IsCompressionMember As Boolean, IsTempMember As Boolean, Optional WideFaceLoading As Boolean = False, Optional GradeType As Integer = 0, Optional WoodType As Integer = 0)
            ' Design stresses start as material values times the code's PHI factors; tension uses
            ' the first entry of MAT.Ft.
            Dim MyFb As Double = MAT.Fb * TC.PHI_B
            Dim MyFc As Double = MAT.Fc * TC.PHI_C
            Dim MyFv As Double = MAT.Fv * TC.PHI_V
            Dim MyFt As Double = MAT.Ft(0) * TC.PHI_T

            Dim Ckf As Double = Ckf_Flexure()
            Dim CkfC As Double = Ckf_Comp()
            Dim Fbo As Double = MyFb / Ckf
            Dim E As Double = MAT.E
            Dim Cf As Double = Cf_SizeEffectFactorFbo(d, b, GradeType, WideFaceLoading, Fbo, MyI, WoodType)
            ' The compression and tension size factors are taken from the same inputs as Cf.
            Dim Cc As Double = Cf_SizeEffectFactorFco(d, b, GradeType, WideFaceLoading, Fbo, MyI, WoodType)
            Dim Ct As Double = Cf_SizeEffectFactorFto(d, b, GradeType, WideFaceLoading, Fbo, MyI, WoodType)
            ' Only the bending size factor is reset for round piles; Cc and Ct still scale MyFc
            ' and MyFt.
            If SectionType = 0 Then
                Cf = 1
            End If

            MyFb *= Cf
            MyFc *= Cc
            MyFt *= Ct
            ' MyFc is never overstressed here, even for temporary members.
            If IsTempMember And IsCompressionMember = False Then
                If TC.HasOverStressForTemp = True Then
                    MyFb *= TC.OverStressTemp
                    MyFv *= TC.OverStressTemp
                    MyFt *= TC.OverStressTemp

                End If
            End If

            Dim KcE As Double = ReturnKce(SectionType)
            Dim c As Double = ReturnC(SectionType)
            Dim Pr As Double
            ' A non-negative axial load is treated as compression and a negative one as tension.
            ' The same sign test chooses the interaction check below.
            If MyL.P >= 0 Then
                If SectionType = 0 Then
                    ' A round pile uses the longer of the two lengths with diameter d.
                    Pr = PnPile(Asection, MyFc, E, d, Math.Max(LeX, LeY), MyI)
                Else
                    ' Rectangular sections buckle across depth d over LeX or across width b over
                    ' LeY, and the smaller capacity governs.
                    Dim Pr1 As Double = PnRect(Asection, MyFc, E, d, LeX, MyI, KcE, c)
                    Dim Pr2 As Double = PnRect(Asection, MyFc, E, b, LeY, MyI, KcE, c)
                    Pr = Math.Min(Pr1, Pr2)
                End If
            Else
                Pr = PnTension(Asection, MyFt, MyI)
            End If

            If SectionType = 0 Then
                ' This is the elastic section modulus of a solid circle of diameter d, and one
                ' capacity serves both axes.
                Dim Sxx As Double = Math.PI * d ^ 3 / 32
                Dim Mr1 As Double = Mn_Section(Sxx, MyFb, MyI)
                Dim Mr2 As Double = Mr1
                ' Dead and other moments add in absolute value on each axis, then combine as a
                ' vector. For example, Mx 3 plus MxDL 1 and Myy 3 give Mu = sqrt(4² + 3²) = 5.
                Dim Mu As Double = Math.Sqrt((Math.Abs(MyL.MxDL) + Math.Abs(MyL.Mx)) ^ 2 + (Math.Abs(MyL.Myy) + Math.Abs(MyL.MyDL)) ^ 2)
                Dim StrCapacity As Double
                Dim Mcap As Double
                If MyL.P < 0 Then
                    StrCapacity = AASHTO_STR_CHECK_TENSION(d, MyL.P, Mu, Pr, Mr1, Mr2, MyI, Mcap)
                Else
                    ' FcE uses the longer length, the same length PnPile used for Pr.
                    Dim FcE As Double = AASHTO_FcE(KcE, E, d, Math.Max(LeX, LeY), MyI)
                    StrCapacity = AASHTO_STR_CHECK_COMP(MyL.P, Mu, Pr, Mr1, FcE, Asection, MyI, Mcap)
                End If

                ' Shears in both directions combine as a vector and are checked against one
                ' capacity, which is reported for both axes.
                Dim Vu As Double = Math.Sqrt(MyL.Vx ^ 2 + MyL.Vy ^ 2)
                Dim Vcap As Double = Vn(Asection, MyFv, MyI)
                BC.StressCheckV = Vu / Vcap
                BC.VcapXX = Vcap
                BC.VcapYY = Vcap
                BC.StressCheck = StrCapacity
                BC.Pa = Pr
                ' A round pile reports the same remaining moment for both axes.
                BC.MaX = Mcap
                BC.MaY = Mcap

            Else
                ' b·d²/6 and d·b²/6 are the rectangle's elastic section moduli, with d and b as
                ' the respective bending depths.
                Dim Sx As Double = b * d ^ 2 / 6 'x-direction bending
                Dim Sy As Double = d * b ^ 2 / 6
                Dim Mrx As Double = Mn_Section(Sx, MyFb, MyI)
                Dim Mry As Double = Mn_Section(Sy, MyFb, MyI)
                Dim Mr1 As Double = Mrx
                Dim Mr2 As Double = Mry
                ' Each axis gets its own Euler stress, pairing depth with LeX and width with LeY
                ' as the axial capacity did.
                Dim FceX As Double = AASHTO_FcE(KcE, E, d, LeX, MyI)
                Dim FceY As Double = AASHTO_FcE(KcE, E, b, LeY, MyI)
                Dim StrCapacityX As Double
                Dim McapX As Double
                Dim McapY As Double
                If MyL.P < 0 Then
                    StrCapacityX = AASHTO_STR_CHECK_TENSION_RECT(d, b, MyL.P, Math.Abs(MyL.MxDL) + Math.Abs(MyL.Mx), Math.Abs(MyL.MyDL) + Math.Abs(MyL.Myy), Pr, Mrx, Mr1, Mry, Mr2, MyI, McapX, McapY)
                Else
                    Dim Kbe As Double = ReturnKbe(SectionType)
                    ' These are the lateral-stability capacities for both orientations. The
                    ' smaller, MrxBE, enters the y term of the compression check.
                    Dim MrbE1 As Double = AASHTO_MnB_Rect(Sx, MyFb, d, b, LeX, E, MyI, Kbe)
                    Dim MrbE2 As Double = AASHTO_MnB_Rect(Sy, MyFb, b, d, LeY, E, MyI, Kbe)
                    Dim MrxBE As Double = Math.Min(MrbE1, MrbE2)
                    StrCapacityX = AASHTO_STR_CHECK_COMP_RECT(MyL.P, Math.Abs(MyL.MxDL) + Math.Abs(MyL.Mx), Math.Abs(MyL.MyDL) + Math.Abs(MyL.Myy), Pr, Mrx, Mry, FceX, Asection, FceY, MyI, McapX, McapY, MrxBE)
                End If
                If StrCapacityX > 1.0 Then
                    BC.MaX = Mrx
                    BC.MaY = Mry
                End If

                Dim Vu As Double = Math.Sqrt(MyL.Vx ^ 2 + MyL.Vy ^ 2)
                Dim Vcap As Double = Vn(Asection, MyFv, MyI)
                BC.StressCheckV = Vu / Vcap
                BC.VcapXX = Vcap
                BC.VcapYY = Vcap
                BC.StressCheck = StrCapacityX
                BC.Pa = Pr
                ' The remaining moment capacities from the interaction check are the values BC
                ' ends with.
                BC.MaX = McapX
                BC.MaY = McapY
            End If


        End Sub

        ''' <summary>
        ''' Tension plus bending for a round section. IC is the linear sum |Pu|/Pr + Mu/Mr, and
        ''' Mcap1 divides Mu − d·ConvDX·Pu/6 by Mrr. For Pu −10, Pr 100, Mu 20, Mr = Mrr = 100 and
        ''' d·ConvDX 12: IC = 0.3 and Mcap1 = 40/100 = 0.4, so 0.4 is returned and Mcap = 100 − 20 =
        ''' 80.
        ''' </summary>
        Public Function AASHTO_STR_CHECK_TENSION(ByRef d As Double, ByRef Pu As Double, ByRef Mu As Double, ByRef Pr As Double, ByRef Mr As Double, ByRef Mrr As Double, ByRef MyI As ProjectInformation, ByRef Mcap As Double) As Double
            Dim IC As Double = Math.Abs(Pu) / Pr + Mu / Mr
            Dim Mcap1 As Double
            Dim IC2 As Double = (1 - Math.Abs(Pu) / Pr) * Mr
            Mcap1 = Math.Max(((Mu - d * MyI.ConvDX * Pu / 6)) / Mrr, 0)
            Dim Mcap2 As Double = Mrr + d * MyI.ConvDX * Pu / 6
            AASHTO_STR_CHECK_TENSION = Math.Max(IC, Mcap1)
            Mcap = IC2
            ' Mcap reports the moment left by whichever check governs; IC2 is what the linear sum
            ' leaves after the axial share.
            If Mcap1 > IC Then Mcap = Mcap2
            Mcap = Math.Max(Mcap, 0)
        End Function
        ''' <summary>
        ''' Compression plus bending: the axial ratio is squared and the moment is amplified by 1/(1
        ''' − Pu/(FcE·A·ConvFY)). For Pu 50, Pr 100, Mr 100, FcE·A·ConvFY 200 and Mu 30, the result
        ''' is 0.25 + 30/75 = 0.65 and Mcap = 0.75 × 75 = 56.25.
        ''' </summary>
        Public Function AASHTO_STR_CHECK_COMP(ByRef Pu As Double, ByRef Mu As Double, ByRef Pr As Double, ByRef Mr As Double, ByRef Fce As Double, ByRef Asection As Double, ByRef MyI As ProjectInformation, ByRef Mcap As Double) As Double
            AASHTO_STR_CHECK_COMP = (Pu / Pr) ^ 2 + Mu / (Mr * (1 - Pu / (Fce * Asection * MyI.ConvFY)))
            Mcap = (1 - (Pu / Pr) ^ 2) * (Mr * (1 - Pu / (Fce * Asection * MyI.ConvFY)))
            Mcap = Math.Max(Mcap, 0)
        End Function
        ''' <summary>
        ''' Biaxial form of the check: the squared axial ratio, an amplified x term, and a y term
        ''' whose denominator also subtracts (MuX/MrxBE)².
        ''' </summary>
        Public Function AASHTO_STR_CHECK_COMP_RECT(ByRef Pu As Double, ByRef MuX As Double, ByRef MuY As Double, ByRef Pr As Double, ByRef MrX As Double, ByRef MrY As Double, ByRef FceX As Double, ByRef Asection As Double, ByRef FceY As Double, ByRef MyI As ProjectInformation, ByRef McapX As Double, ByRef McapY As Double, ByRef MrxBE As Double) As Double
            AASHTO_STR_CHECK_COMP_RECT = (Pu / Pr) ^ 2 + MuX / (MrX * (1 - Pu / (FceX * Asection * MyI.ConvFY))) + MuY / (MrY * (1 - Pu / (FceY * Asection * MyI.ConvFY) - (MuX / MrxBE) ^ 2))

            ' Each remaining capacity is the share left after the axial term and the other axis's
            ' term, times that axis's amplified capacity. The other axis's term uses only its
            ' axial amplification.
            McapX = (1 - (Pu / Pr) ^ 2 - MuY / (MrY * (1 - Pu / (FceY * Asection * MyI.ConvFY)))) * (MrX * (1 - Pu / (FceX * Asection * MyI.ConvFY)))
            McapX = Math.Max(McapX, 0)

            McapY = (1 - (Pu / Pr) ^ 2 - MuX / (MrX * (1 - Pu / (FceX * Asection * MyI.ConvFY)))) * (MrY * (1 - Pu / (FceY * Asection * MyI.ConvFY)))
            McapY = Math.Max(McapY, 0)

        End Function


        ''' <summary>
        ''' Tension plus biaxial bending. IC is the linear sum of the axial ratio and both moment
        ''' ratios. Mcap1 subtracts the axial effect, split between the axes by the moment direction
        ''' Ang, from the moment ratios. The larger of IC and Mcap1 is returned.
        ''' </summary>
        Public Function AASHTO_STR_CHECK_TENSION_RECT(ByRef d As Double, ByRef b As Double, ByRef Pu As Double, ByRef MuX As Double, ByRef MuY As Double, ByRef Pr As Double, ByRef MrX As Double, ByRef MrrX As Double, ByRef MrY As Double, ByRef MrrY As Double, ByRef MyI As ProjectInformation, ByRef McapX As Double, ByRef McapY As Double) As Double
            Dim Ang As Double
            ' With MuY at zero, Ang stays 0, so cos is 1, sin is 0, and only the depth term
            ' remains.
            If MuY <> 0 Then
                Ang = FindAnglefromX(MuX, MuY, 0, 0) '2 ways of calculating the bending at the "plane" of interest
            End If
            Dim IC As Double = Math.Abs(Pu) / Pr + Math.Abs(MuX) / MrX + Math.Abs(MuY) / MrY
            Dim IC2 As Double = (1 - Math.Abs(Pu) / Pr - Math.Abs(MuY) / MrY) * (MrX) 'print for X
            Dim IC2Y As Double = (1 - Math.Abs(Pu) / Pr - Math.Abs(MuX) / MrX) * (MrY) 'print for Y

            Dim Mcap1 As Double = Math.Abs(MuX) / MrrX + Math.Abs(MuY) / MrrY - MyI.ConvDX * Pu * (d * Math.Abs(Math.Cos(Ang)) / 6 / MrrX + b * Math.Abs(Math.Sin(Ang)) / 6 / MrrY)
            Dim Mcap2 As Double = MrrX * ((1 - Math.Abs(MuY) / MrrY + MyI.ConvDX * Pu * (d * Math.Abs(Math.Cos(Ang)) / 6 / MrrX + b * Math.Abs(Math.Sin(Ang)) / 6 / MrrY)))
            Dim Mcap2Y As Double = MrrY * ((1 - Math.Abs(MuX) / MrrX + MyI.ConvDX * Pu * (d * Math.Abs(Math.Cos(Ang)) / 6 / MrrX + b * Math.Abs(Math.Sin(Ang)) / 6 / MrrY)))

            AASHTO_STR_CHECK_TENSION_RECT = Math.Max(IC, Mcap1)
            McapX = IC2
            McapY = IC2Y
            ' When Mcap1 governs, both remaining moments come from that check; otherwise they come
            ' from the linear sum.
            If Mcap1 > IC Then
                McapX = Mcap2
                McapY = Mcap2Y
            End If
            ' Floored at zero so an overstressed member reports no remaining capacity rather than
            ' a negative one.
            McapX = Math.Max(McapX, 0)
            McapY = Math.Max(McapY, 0)
        End Function
        ''' <summary>
        ''' Bending size factor. Unit systems above 1 convert d and b with DetermineUnitConvertor
        ''' before the 12 limits. Southern pine types return 1 when both dimensions are under 12 and
        ''' 0.9 otherwise, skipping the grade rules.
        ''' </summary>
        Public Function Cf_SizeEffectFactorFbo(ByRef d As Double, ByRef b As Double, ByVal GradeType As Integer, ByRef WideFaceLoading As Boolean, ByRef Fbo As Double, ByRef MyI As ProjectInformation, ByRef WoodType As Integer) As Double
            Dim DxFeet As Double = d

            Dim Db As Double = b
            Dim Fbox As Double = Fbo
            If MyI.UnitSystem > 1 Then
                Dim UC As UnitConversion = DetermineUnitConvertor(MyI.UnitSystem, 1)
                DxFeet *= UC.Dx
                Fbox *= UC.fc
                Db *= UC.Dx
            End If
            Dim CC As Double
            Select Case WoodType
                Case WoodType_SouthernPine, WoodType_MixedSouthernPine
                    If DxFeet < 12 And Db < 12 Then
                        Return 1.0
                    Else
                        Return 0.9
                    End If
            End Select

            CC = 1

            ' Wide-face loading uses a fixed factor per grade: 0.86 for grade 0, 0.74 for 1, 1.0
            ' for 2, and 1 for any other.
            If WideFaceLoading = True Then
                Select Case GradeType
                    Case 0 'structural
                        CC = 0.86
                    Case 1 'NO 1
                        CC = 0.74
                    Case 2 'NO 2 
                        CC = 1.0
                End Select
            Else
                ' Depths over 12 are reduced by (12/d)^(1/9); for example, d = 16 gives 0.75^(1/9)
                ' ≈ 0.968.
                If DxFeet > 12 Then CC = (12 / DxFeet) ^ (1.0 / 9.0)
            End If
            Return CC
        End Function
        ''' <summary>
        ''' Compression size factor. Grades 0 and 1 give 1.1. Grade 2 steps with the larger
        ''' dimension: 1.05 up to 8, 1 up to 12, and 0.9 above. Other grades give 1.
        ''' </summary>
        Public Function Cf_SizeEffectFactorFco(ByRef d As Double, ByRef b As Double, ByVal GradeType As Integer, ByRef WideFaceLoading As Boolean, ByRef Fbo As Double, ByRef MyI As ProjectInformation, ByRef WoodType As Integer) As Double
            Dim DxFeet As Double = d
            Dim DbFeet As Double = b
            Dim Fbox As Double = Fbo
            If MyI.UnitSystem > 1 Then
                Dim UC As UnitConversion = DetermineUnitConvertor(MyI.UnitSystem, 1)
                DxFeet *= UC.Dx
                Fbox *= UC.fc
                DbFeet *= UC.Dx
            End If
            Dim CC As Double
            Select Case WoodType
                Case WoodType_SouthernPine, WoodType_MixedSouthernPine
                    If DxFeet < 12 And DbFeet < 12 Then
                        Return 1.0
                    Else
                        Return 0.9
                    End If
            End Select


            CC = 1
            Select Case GradeType
                Case 0 'structural
                    CC = 1.1
                Case 1 'NO 1
                    CC = 1.1
                Case 2 'NO 2 
                    Dim DReq As Double = Math.Max(DxFeet, DbFeet)
                    If DReq <= 8 Then
                        CC = 1.05
                    ElseIf DReq > 8 And DReq <= 12 Then
                        CC = 1
                    Else
                        CC = 0.9
                    End If
            End Select
            Return CC
        End Function

        ''' <summary>
        ''' Tension size factor: 1.4 for grade 0 and 1.3 for grade 1. Grade 2 uses the larger
        ''' dimension: 1.2 up to 8, 1.1 up to 10, 1 up to 12, and 0.9 above, so a 9 by 6 member gets
        ''' 1.1.
        ''' </summary>
        Public Function Cf_SizeEffectFactorFto(ByRef d As Double, ByRef b As Double, ByVal GradeType As Integer, ByRef WideFaceLoading As Boolean, ByRef Fbo As Double, ByRef MyI As ProjectInformation, ByRef WoodType As Integer) As Double
            Dim DxFeet As Double = d
            Dim DbFeet As Double = b
            Dim Fbox As Double = Fbo
            If MyI.UnitSystem > 1 Then
                Dim UC As UnitConversion = DetermineUnitConvertor(MyI.UnitSystem, 1)
                DxFeet *= UC.Dx
                Fbox *= UC.fc
                DbFeet *= UC.Dx
            End If
            Dim CC As Double
            Select Case WoodType
                Case WoodType_SouthernPine, WoodType_MixedSouthernPine
                    If DxFeet < 12 And DbFeet < 12 Then
                        Return 1.0
                    Else
                        Return 0.9
                    End If
            End Select


            CC = 1
            Select Case GradeType
                Case 0 'structural
                    CC = 1.4
                Case 1 'NO 1
                    CC = 1.3
                Case 2 'NO 2 
                    Dim DReq As Double = Math.Max(DxFeet, DbFeet)
                    If DReq <= 8 Then
                        CC = 1.2
                    ElseIf DReq > 8 And DReq <= 10 Then
                        CC = 1.1
                    ElseIf DReq > 10 And DReq <= 12 Then
                        CC = 1
                    Else
                        CC = 0.9
                    End If
            End Select
            Return CC
        End Function
        ''' <summary>
        ''' Wet-service factor on Fbo·Cf: a value at or below 1.15 after conversion gives 1. Above
        ''' that, depths up to 4 give 0.85 and deeper ones give 1.
        ''' </summary>
        Public Function Cm_WetServiceFactorFbo(ByRef d As Double, ByRef Fbo As Double, ByRef Cf As Double, ByRef MyI As ProjectInformation) As Double
            Dim DxFeet As Double = d
            Dim FboX = Fbo * Cf
            If MyI.UnitSystem > 1 Then
                Dim cc As UnitConversion = DetermineUnitConvertor(MyI.UnitSystem, 1)
                DxFeet *= cc.Dx
                FboX *= cc.fc
            End If
            Dim Cm As Double
            If FboX <= 1.15 Then Return 1.0
            If DxFeet <= 4 Then
                Return 0.85
            End If
            Return 1.0
        End Function
        ''' <summary>
        ''' These fixed divisors form Fbo from the PHI-factored bending stress.
        ''' </summary>
        Public Function Ckf_Flexure() As Double
            Return 2.9411764705882355
        End Function
        Public Function Ckf_Comp() As Double
            Return 2.7777777777777777
        End Function


        ''' <summary>
        ''' Checks every candidate in T1 and returns the index of the passing section with the
        ''' smallest area, or −1 if none passes. When OptAsk is set, the choice made in a dialog
        ''' replaces that index.
        ''' </summary>
        Public Function Optimize(ByRef T1 As List(Of TimberSection), ByRef SEC As TimberSection, ByRef MyL As BeamLoad, ByRef BC As Beam_Check, ByRef MyI As ProjectInformation, ByRef TC As TimberDesignCode, ByRef FS_LL As Double, ByRef MyDescribe As String, OptAsk As Boolean, IsCompMember As Boolean, IsTempMember As Boolean, ByRef Timber As StructuralMaterial()) As Integer
            Dim TSKCT As Integer = (T1.Count - 1)
            Dim BCSecTemp(TSKCT) As Beam_Check
            ' The current section's weight is the base for scaling dead-load moments; a zero
            ' weight would give infinite or NaN ratios.
            Dim InitialWEIGHT As Double = SEC.GetWeight(Timber, MyI) 'pcf
            For L = 0 To TSKCT
                Dim MyL2 As BeamLoad = MyL
                ' Dead-load moments scale with candidate weight; a candidate weighing 12 against a
                ' base of 10 turns MxDL 5 into 6.
                MyL2.MxDL *= T1(L).GetWeight(Timber, MyI) / InitialWEIGHT
                MyL2.MyDL *= T1(L).GetWeight(Timber, MyI) / InitialWEIGHT
                AnalyzePost(T1(L), MyL2, BCSecTemp(L), MyI, Timber(T1(L).TimbMatIndex), TC, IsCompMember, IsTempMember)
            Next
            ' Live-load amplification applies only to non-service codes; service sets keep the raw
            ' ratio.
            If TC.IsService = False Then
                For L = 0 To TSKCT 'Note, amplify live load effects for LRFD design
                    BCSecTemp(L).StressCheck *= FS_LL
                Next
            End If
            Dim c As Integer = -1
            Dim a As Integer = -1

            Dim SectionNOS() As Integer
            Dim SectionSIZES() As Double
            Dim SectionNAMES() As String
            Dim MinAREA As Double
            For L = 0 To TSKCT  'this searches through the deck and charts lowest area, index and name of the design section
                ' A candidate passes only with a ratio above 0 and at most 1, so zero and negative
                ' ratios are excluded along with overstressed ones.
                If BCSecTemp(L).StressCheck <= 1 And BCSecTemp(L).StressCheck > 0 Then
                    c += 1
                    ReDim Preserve SectionNOS(c)
                    ReDim Preserve SectionSIZES(c)
                    ReDim Preserve SectionNAMES(c)
                    If c = 0 Then MinAREA = T1(L).A
                    SectionNOS(c) = L
                    SectionSIZES(c) = T1(L).A
                    SectionNAMES(c) = T1(L).Name & ", Stress check= " & Math.Round(BCSecTemp(L).StressCheck, 3)
                    Try
                        ' Because the test is <=, a later candidate with an equal area replaces an
                        ' earlier one.
                        If T1(L).A <= MinAREA Then
                            MinAREA = T1(L).A
                            a = L
                        End If
                    Catch ex As Exception
                    End Try
                End If
            Next

            Dim Describer() As String
            ' Sorting runs only when at least one candidate passed; otherwise the arrays are never
            ' allocated.
            If Not (a < 0) Then SortListRedesignList(SectionSIZES, SectionNOS, SectionNAMES, 10, MyI, Describer, False)
            If OptAsk = True Then
                If a >= 0 Then
                    Dim FRMp As New FRM_OptimizeSlabsSelect(SectionNOS, SectionSIZES, Describer, 0, MyDescribe)
                    ' MyVAL is used as a position in SectionNOS, which maps it back to an index
                    ' into T1.
                    a = SectionNOS(FRMp.MyVAL)
                Else
                    Dim MyS As String
                    MyS = "Optimization failed to find a proper steel section."
                    MsgBox(MyS, , "Optimization: Routine failed to find proper reinforcement")
                End If
            End If
            Return a
        End Function

    End Class


End Module
