' Computes the stresses that a line load puts into the soil, mostly for use in wall surcharge
' calculations, and writes each step of the horizontal calculation to an XML result report.
' SH_LineLoad finds the horizontal stress from the vertical load component by one of three
' methods. These are the Boussinesq surface formula, a wall-height formula that hands off to
' SH_LineLoad_ChinaDB33_T1008_2014 when m exceeds 0.4, and the Melan in-soil solution. It then
' adds the horizontal load component by superposition. SZ_LineLoad does the same for vertical
' stress without a report, and Melan_LineLoadS gives one Melan stress form.
' Calculate_StripSurcharges feeds every surcharge of a design section, in order, to
' Calculate_StripSurcharge.
Partial Module MOD_DeepCalculator


#Region "General Surface Loads Subs & Functions"
    ''' <summary>
    ''' MyPZ and MyPX are the vertical and horizontal line-load components. DX and DZ are the
    ''' horizontal and vertical offsets of the point from the load, and d is the load depth used by
    ''' the Melan path. The vertical part is chosen first by OptEquationApproach and IsSurface, and
    ''' the MyPX part is added afterwards. Each XML call appends to MyXML in the order made, so
    ''' reordering steps reorders the report.
    ''' </summary>
    Public Function SH_LineLoad(ByVal MyPX As Double, ByVal MyPZ As Double, ByVal v As Double, ByVal DZ As Double, ByVal DX As Double, ByVal IsSurface As Boolean, ByRef d As Double, ByVal Hwall As Double, _
                                ByRef UseHwallEquationB As Boolean, ByRef OptEquationApproach As Integer, ByRef MyXML As MOD_XmlResults.MyXML_Result, ByRef MyI As MODprojectInfo.ProjectInformation) As Double

        '-----------------------------------------------
        'PURPOSE: RETURNS BOUSSINESQ EQUATIONS FOR COMBINED LINE LOADS IN THE HORIZONTAL DIRECTION
        '-----------------------------------------------

        Dim m As Double
        Dim r1 As Double
        ' r2 keeps its default 0 unless the Melan branch below runs; the superposition step reads
        ' r2 = 0 as the sign that it must build the geometry itself.
        Dim r2 As Double
        Dim z_d As Double
        Dim t As Double
        Dim t_prim As Double
        ' These are parallel arrays: index i of Num, NumSub, NumSup and NumPre together form one
        ' term of a fraction, and the Den arrays do the same for the denominator. Each ReDim below
        ' has no Preserve, so it clears whatever an earlier fraction left in them.
        Dim Num(), NumSub(), NumSup(), NumPre(), Den(), DenSub(), DenSup(), DenPre() As String

        If OptEquationApproach = 3 Then

            'XML TERMS OF THE 1.28 P EQUATION_____________________________________________
            ReDim Num(2), NumSub(2), NumSup(2), NumPre(2), Den(3), DenSub(3), DenSup(3), DenPre(3)
            Num(0) = "1.28 P"
            NumSub(0) = "z"
            Num(1) = "n"
            Num(2) = "m"
            NumSup(2) = "2"
            Den(0) = "H"
            DenSub(0) = "wall"
            Den(1) = "(m"
            DenSup(1) = "2"
            Den(2) = "+ n"
            DenSup(2) = "2"
            Den(3) = ")"
            DenSup(3) = "2"

        ElseIf OptEquationApproach = 1 OrElse (OptEquationApproach <> 2 AndAlso IsSurface = True AndAlso UseHwallEquationB = False) Then

            '________________________________________________________________
            '(1) SURFACE SURCHARGE, BOUSSINESQ EQ. 2.7a______
            Dim R4 As Double = (DX ^ 2 + DZ ^ 2) ^ 2
            ' Boussinesq surface term 2·Pz·Δx²·Δz/(π·r⁴). Example: Pz = 10 and Δx = Δz = 1 give r⁴
            ' = 4 and 20/(4π) ≈ 1.592.
            SH_LineLoad = 2 * MyPZ * DX ^ 2 * DZ / (Math.PI * R4)

            'XML OUTPUT SUPPORT_____________________________________________
            MyXML.Add_SimpleText("Calculate horizontal surcharge from Boussinesq Eq., Poulos and Davis Eq. 2.7.a:")
            MyXML.Add_ThreeParameterMerge(GREEK_DELTA_CAP + "r^4", "", "(" + GREEK_DELTA_CAP, "x", "2", "+", "", GREEK_DELTA_CAP, "z", "2", "", ")", "", "2", "", Math.Round(R4, 3), " Eq. 2.7a")
            ReDim Num(2), NumSub(2), NumSup(2), NumPre(2), Den(1), DenSub(1), DenSup(1), DenPre(1)
            Num(0) = "2 P"
            NumSub(0) = "z"
            Num(1) = GREEK_DELTA_CAP
            NumSub(1) = "x"
            NumSup(1) = "2"
            Num(2) = GREEK_DELTA_CAP
            NumSub(2) = "z"
            NumSup(2) = "2"
            Den(0) = GREEK_PI
            Den(1) = GREEK_DELTA_CAP
            DenSub(1) = "r"
            DenSup(1) = "4"
            MyXML.Add_FractionGeneric("Produced surcharge q", "h", NumPre, Num, NumSub, NumSup, DenPre, Den, DenSub, DenSup, Math.Round(SH_LineLoad, 3), MyI.UnitS)
            '___________________________________________________________

        ElseIf OptEquationApproach = 2 OrElse IsSurface = True Then

            '(2) SURFACE SURCHARGE WITH RESPECT TO THE WALL HEIGHT___________________________________________________________________________
            If Hwall <= 0 Then Hwall = 1

            ' Hwall was forced to 1 just above when not positive; that change stays local because
            ' Hwall is ByVal, and it keeps the ratios below from dividing by zero.
            MyXML.Add_SimpleText("Calculate horizontal surcharge from Terzaghi equations that use wall height:")

            'THEN FIND THE STRESS REDUCTION FACTOR_______________________________________________________________________________
            m = Math.Max(Math.Abs(DX / Hwall), 0)
            MyXML.Add_TwoParameterFractionExtended("Factor m", "", GREEK_DELTA_CAP, "x", "", "H", "wall", "", Math.Round(m, 3), " ", Math.Abs(Math.Round(DX, 3)), 1, 1, Math.Abs(Math.Round(Hwall, 3)))

            ' Unlike m, n is not made absolute, so a point above the load (negative DZ) gets n = 0
            ' and zero stress in the m ≤ 0.4 formula.
            Dim n As Double = Math.Max(DZ / Hwall, 0)
            MyXML.Add_TwoParameterFractionExtended("Factor n", "", GREEK_DELTA_CAP, "z", "", "H", "wall", "", Math.Round(n, 3), " ", Math.Abs(Math.Round(DZ, 3)), 1, 1, Math.Abs(Math.Round(Hwall, 3)))

            ' The m ≤ 0.4 case uses the near-wall formula; larger m goes to the rigid-wall
            ' function with mLoad = 2.
            If m <= 0.4 Then

                MyXML.Add_SimpleText("m is smaller equal than 0.4, thus:")
                ' Example: MyPZ = 10, Hwall = 6 and n = 0.5 give 0.2·10/6·0.5/0.41² ≈ 0.991.
                SH_LineLoad = 0.2 * MyPZ / Hwall * n / (0.16 + n ^ 2) ^ 2

                ReDim Num(1), NumSub(1), NumSup(1), NumPre(1), Den(3), DenSub(3), DenSup(3), DenPre(3)
                Num(0) = "2 P"
                NumSub(0) = "z"
                Num(1) = "n"
                Den(0) = "H"
                DenSub(0) = "wall"
                Den(1) = "(0.16 +"
                Den(2) = "n"
                DenSup(2) = "2"
                Den(3) = ")"
                DenSup(3) = "2"

                MyXML.Add_FractionGeneric("Produced surcharge q", "h", NumPre, Num, NumSub, NumSup, DenPre, Den, DenSub, DenSup, Math.Round(SH_LineLoad, 3), MyI.UnitS)
            Else

                'RIGID WALL EQUATION OF DB33/T 1008-2014_______________________________________________
                SH_LineLoad = SH_LineLoad_ChinaDB33_T1008_2014(MyPZ, v, DZ, DX, IsSurface, d, Hwall, 2)
                MyXML.Add_SimpleText("Calculate horizontal surcharge from DB33/T 1008-2014 equations that use wall height (rigid wall):")

                ' With mLoad = 2 the function gives 4·Pz·m²·n/(π·H·(m²+n²)²), matching the terms
                ' shown. Example: Pz = 10, H = 5, DX = 5 and DZ = 2.5 give m = 1, n = 0.5 and
                ' 40·0.5/(5π·1.5625) ≈ 0.815.
                ReDim Num(2), NumSub(2), NumSup(2), NumPre(2), Den(3), DenSub(3), DenSup(3), DenPre(3)
                Num(0) = "4 P"
                NumSub(0) = "z"
                Num(1) = "n"
                NumSub(1) = "1.x"
                Num(2) = "n"
                NumSub(2) = "2.z"
                NumSup(1) = "2"
                Den(0) = GREEK_PI + " H"
                DenSub(0) = "wall"
                Den(1) = "(n"
                DenSub(1) = "1.x"
                DenSup(1) = "2"
                Den(2) = "+ n"
                DenSub(2) = "2.z"
                DenSup(2) = "2"
                Den(3) = ")"
                DenSup(3) = "2"
                MyXML.Add_FractionGeneric("Produced surcharge q", "h", NumPre, Num, NumSub, NumSup, DenPre, Den, DenSub, DenSup, Math.Round(SH_LineLoad, 3), MyI.UnitS)
            End If

        Else '------------------------------------------------------------------------------------------------------------------

            'Here the line load is within the soil mass-------------------------------------------------------------------------
            'Based on Das, Principles of Foundation Engineering, Eq. 2.10b (Is elastic static theory-weak equation)

            MyXML.Add_SimpleText("Line load is within soil mass, apply Melan problem I, eq. 2.10b:")

            'FIRST DETERMINE FACTOR m_______________________________________________
            m = (1 - v) / v
            ' m comes from Poisson's ratio v, so v must not be 0. For example, v = 0.25 gives m =
            ' 3, and v = 0.5 gives m = 1, which makes the (m − 1) factor of t' vanish.
            MyXML.Add_TwoParameterFractionExtended("Factor m", "", "1 - v", "", "", "v", "", "", Math.Round(m, 4), "", 1 - v, 1, 1, v)

            'SECOND DETERMINE r_______________________________________________
            r1 = Math.Sqrt(DX ^ 2 + DZ ^ 2)

            MyXML.Add_ThreeParameterMerge("r", "1", "(" + GREEK_DELTA_CAP, "x", "2", "+", "", GREEK_DELTA_CAP, "z", "2", "", ")", "", "0.5", "", Math.Round(r1, 3), " ")

            'THIRD DETERMINE t as Eq. 2.10b_________________________________________
            MyXML.Add_SimpleEqual("d", "", Math.Round(d, 3), MyI.UnitL)

            ' z_d is the point depth measured from the surface when the load sits at depth d. This
            ' makes z_d − d equal DZ, so r1 is the distance from the load itself.
            z_d = DZ + d
            MyXML.Add_TwoParameterAdd("z", "", GREEK_DELTA_CAP, "z", "d", "", Math.Round(z_d, 3), MyI.UnitL)

            'SUBSTITUTE r WITH R_______________________________________________
            r2 = Math.Sqrt(DX ^ 2 + (d + z_d) ^ 2)
            ' r2 is the distance to the mirror point of the load at height d above the surface,
            ' found by using d + z_d in place of the depth.
            MyXML.Add_ThreeParameterMerge("r", "2", "(" + GREEK_DELTA_CAP, "x", "2", "+", "", "(d + z)", "", "2", "", ")", "", "0.5", "", Math.Round(r2, 3), " ")

            ' t is the sum of t1a, t1b and t1c in one expression; the same parts are computed
            ' again one by one below only for the report.
            t = (z_d - d) * DX ^ 2 / r1 ^ 4 + ((z_d + d) * (DX ^ 2 + 2 * d ^ 2) - 2 * d * DX ^ 2) / r2 ^ 4 + 8 * d * z_d * (d + z_d) * DX ^ 2 / r2 ^ 6

            'PRODUCE THE XML OUTPUT______________________________________________________________________
            MyXML.Add_FractionTwoByOne("t", "1a", "(z - d)", "", "", GREEK_DELTA_CAP, "x", "2", "r", "1", "4", Math.Round((z_d - d) * DX ^ 2 / r1 ^ 4, 4), " ")

            ReDim Num(4), NumSub(4), NumSup(4), NumPre(4), Den(0), DenSub(0), DenSup(0), DenPre(0)
            Num(0) = "(z + d)"
            Num(1) = "(" + GREEK_DELTA_CAP
            NumSub(1) = "x"
            NumSup(1) = "2"
            Num(2) = "+ 2 d"
            NumSup(2) = "2"
            Num(3) = ") - 2 d " + GREEK_DELTA_CAP
            NumSub(3) = "x"
            NumSup(3) = "2"
            Num(4) = ")"
            Den(0) = "r"
            DenSub(0) = "2"
            DenSup(0) = "4"
            Dim t_1b As Double = ((z_d + d) * (DX ^ 2 + 2 * d ^ 2) - 2 * d * DX ^ 2) / r2 ^ 4
            MyXML.Add_FractionGeneric("t", "1b", NumPre, Num, NumSub, NumSup, DenPre, Den, DenSub, DenSup, Math.Round(t_1b, 4), " ")

            Dim t_1c As Double = 8 * d * z_d * (d + z_d) * DX ^ 2 / r2 ^ 6
            MyXML.Add_TwoParameterFractionExtended("t", "1c", "8 d z (d+z) " + GREEK_DELTA_CAP, "x", "2", "r", "2", "4", Math.Round(t_1c, 4), " ")


            ' This scales t by (m + 1)/(2m); with v = 0.25 (m = 3) the factor is 4/6 ≈ 0.667.
            t = t * (m + 1) / (2 * m)

            'ADD FRACTION OF t WITH M AS XML______________________________
            ReDim Num(4), NumSub(4), NumSup(4), NumPre(4), Den(0), DenSub(0), DenSup(0), DenPre(0)
            Num(0) = "(t"
            NumSub(0) = "1a"
            Num(1) = "+ t"
            NumSub(1) = "1b"
            Num(2) = "+ t"
            NumSub(2) = "1c"
            Num(3) = ")"
            Num(4) = "(m + 1)"
            Den(0) = "2 m"
            MyXML.Add_FractionGeneric("t", "1", NumPre, Num, NumSub, NumSup, DenPre, Den, DenSub, DenSup, Math.Round(t, 4), " ")
            '____________________________________________________________________________________________

            'FOURTH CALCULATE t'____________________________________________________
            t_prim = (-(z_d - d) / r1 ^ 2 + (z_d + 3 * d) / r2 ^ 2 + 4 * z_d * DX ^ 2 / r2 ^ 4) * (m - 1) / (4 * m)

            ' t_prim was already found as a whole above; these separate parts serve the report
            ' only.
            Dim t_2a As Double = -(z_d - d) / r1 ^ 2
            MyXML.Add_TwoParameterFractionExtended("t", "2a", "-(z-d)", "r", "", "r", "1", "2", Math.Round(t_2a, 4), " ")

            Dim t_2b As Double = (z_d + 3 * d) / r2 ^ 2
            MyXML.Add_TwoParameterFractionExtended("t", "2b", "(z + 3 d)", "r", "", "r", "2", "2", Math.Round(t_2b, 4), " ")

            Dim t_2c As Double = 4 * z_d * DX ^ 2 / r2 ^ 4
            MyXML.Add_TwoParameterFractionExtended("t", "2c", "4 z " + GREEK_DELTA_CAP, "x", "2", "r", "2", "4", Math.Round(t_2c, 4), " ")

            'XML OUTPUT___________________________________________________________________________
            ReDim Num(4), NumSub(4), NumSup(4), NumPre(4), Den(0), DenSub(0), DenSup(0), DenPre(0)
            Num(0) = "(t"
            NumSub(0) = "2a"
            Num(1) = "+ t"
            NumSub(1) = "2b"
            Num(2) = "+ t"
            NumSub(2) = "2c"
            Num(3) = ")(m-1)"
            Den(0) = "4 m"
            MyXML.Add_FractionGeneric("t", "2", NumPre, Num, NumSub, NumSup, DenPre, Den, DenSub, DenSup, Math.Round(t_prim, 4), " ")

            'FINALLY DETERMINED Sigma h_____________________________________________
            SH_LineLoad = MyPZ / Math.PI * (t + t_prim)

            ' The result Pz/π·(t + t') was set just above; only the second ReDim decides the array
            ' sizes used for this final fraction.
            ReDim Num(0), NumSub(0), NumSup(0), NumPre(0), Den(3), DenSub(3), DenSup(3), DenPre(3)
            ReDim Num(3), NumSub(3), NumSup(3), NumPre(3), Den(0), DenSub(0), DenSup(0), DenPre(0)
            Num(0) = "P"
            NumSub(0) = "z"
            Den(0) = GREEK_PI
            Num(1) = "(t"
            NumSub(1) = "1"
            Num(2) = "+ t"
            NumSub(2) = "2"
            Num(3) = ")"
            MyXML.Add_FractionGeneric("Produced surcharge " + GREEK_Sigma, "h", NumPre, Num, NumSub, NumSup, DenPre, Den, DenSub, DenSup, Math.Round(SH_LineLoad, 3), MyI.UnitS)

        End If

        '****SUPERPOSITION IF FIELD USES COMBINED (OR VERTICAL WITH SECTION SURCHARGE)****

        If IsSurface = True Then

            ' This adds the horizontal component, 2·Px·Δx³/(π·r⁴). Because Δx is cubed, the term
            ' takes the sign of DX. Example: Px = 10 and Δx = Δz = 1 add 20/(4π) ≈ 1.592.
            Dim R4 As Double = (DX ^ 2 + DZ ^ 2) ^ 2
            SH_LineLoad = SH_LineLoad + 2 * MyPX * DX ^ 3 / (Math.PI * R4)

        Else '------------------------------------------------------------------------------------------------------------------

            'IF THERE IS NO PRODUCED VALUE FROM THE PREVIOUS STEP, CALCULATE:------------------------------

            If r2 = 0 Then

                'FIRST DETERMINE FACTOR m_______________________________________________
                m = (1 - v) / v

                'SECOND DETERMINE r_______________________________________________
                r1 = Math.Sqrt(DX ^ 2 + DZ ^ 2)

                'THIRD DETERMINE z_________________________________________
                z_d = DZ + d

                'SUBSTITUTE r WITH R_______________________________________________
                r2 = Math.Sqrt(DX ^ 2 + (d + z_d) ^ 2)

            End If

            ' When the vertical part did not use the Melan branch, the block above builds m, r1,
            ' z_d and r2 here. r2 stays 0 only when DX = 0 and d + z_d = 0, and then the
            ' horizontal term is left out.
            If r2 > 0 Then

                ' t and t_prim are overwritten here, not added to. SH_LineLoad already holds the
                ' vertical part, so only the Px term below is summed onto it.
                t = DX ^ 2 / r1 ^ 4 + (DX ^ 2 + 8 * d * z_d + 6 * d ^ 2) / r2 ^ 4 + 8 * d * z_d * (d + z_d) ^ 2 / r2 ^ 6

                t = t * (m + 1) / (2 * m)

                '____________________________________________________________________________________________

                'FOURTH CALCULATE t'____________________________________________________

                t_prim = (1 / r1 ^ 2 + 3 / r2 ^ 2 - 4 * z_d * (d + z_d) / r2 ^ 4) * (m - 1) / (4 * m)

                'FINALLY DETERMINED Sigma h_____________________________________________
                SH_LineLoad = SH_LineLoad + MyPX * DX / Math.PI * (t + t_prim)

            End If

        End If

    End Function

    ''' <summary>
    ''' Rigid-wall horizontal stress from m = |DX/Hwall| and n = |DZ/Hwall|, scaled by mLoad. With
    ''' Hwall = 0 the function returns its default 0. SH_LineLoad calls it with mLoad = 2 and a
    ''' positive Hwall.
    ''' </summary>
    Public Function SH_LineLoad_ChinaDB33_T1008_2014(ByVal MyPZ As Double, ByVal v As Double, ByVal DZ As Double, ByVal DX As Double, ByVal IsSurface As Boolean, ByRef d As Double, ByVal Hwall As Double, ByRef mLoad As Double) As Double

        '-----------------------------------------------
        'PURPOSE: RETURNS HORIZONTAL LINE LOAD STRESS WITH RESPECT TO Hwall____________________________________________________
        'Rigid wall, DB33_T1008_2014 with rigid wall assumption_______________________
        '-----------------------------------------------

        Dim m As Double
        Dim n As Double

        'FOR HWALL = 0 NO STRESS IS RETURNED_______________________
        If Hwall = 0 Then

        Else

            'DETERMINE FACTORS OF DISTANCE TO WALL HEIGHT_______________________________________________
            m = Math.Abs(DX / Hwall)
            ' Taking absolute values means the sides of the offsets do not change the result. DX =
            ' 0 gives zero stress through the m² factor.
            n = Math.Abs(DZ / Hwall)

            ' Example with mLoad = 1, Pz = 10, Hwall = 4, m = 1 and n = 1: 2·10·1·1/(π·4·4) ≈
            ' 0.497.
            SH_LineLoad_ChinaDB33_T1008_2014 = 2 * mLoad * MyPZ * m ^ 2 * n / (Math.PI * Hwall * (m ^ 2 + n ^ 2) ^ 2)

        End If

    End Function


    ''' <summary>
    ''' Vertical stress from a line load. Surface loads use closed-form surface formulas, and buried
    ''' loads use the Melan-type expressions, both with a horizontal component MyPX added by
    ''' superposition. No XML report is written here.
    ''' </summary>
    Public Function SZ_LineLoad(ByVal MyPX As Double, ByVal MyPZ As Double, ByVal v As Double, ByVal DZ As Double, ByVal DX As Double, ByVal IsSurface As Boolean) As Double

        '-----------------------------------------------
        'PURPOSE: RETURNS Boussinesq's EQUATIONS FOR VERTICAL LINE LOADS
        'From: Atlas of Stress/Strains Curves. by Joseph E. Bowles. Sec. ed. 1987, formula 12
        'Formula for Sigma Y at Point A, from a horizontal pressure acting on the soil surface
        'MODIFIED FOR Sigma Z at Point A, from a vertical pressure acting on the soil surface
        '-----------------------------------------------

        If IsSurface = True Then

            Dim R As Double = (DX ^ 2 + DZ ^ 2) ^ 2
            ' Surface term 2·Pz·Δz³/(π·r⁴). Example: DX = 0 and DZ = 2 give r⁴ = 16 and
            ' 2·Pz·8/(16π) = Pz/π.
            SZ_LineLoad = 2 * MyPZ * DZ ^ 3 / (Math.PI * R)

        Else '------------------------------------------------------------------------------------------------------------------

            'Here the line load is within the soil mass-------------------------------------------------------------------------

            'Based on Das, Principles of Foundation Engineering, 1999, pg. 122 Eq. 2.10a
            'Is elastic static theory-weak equation


            Dim R As Double = (DX ^ 2 + DZ ^ 2)

            ' Here R is r², not r⁴. Max(…, 0) drops any negative (tensile) result, and v = 1
            ' divides by zero. Example: v = 0.5 and Δx = Δz = 1 give 1/(2π)·0.5 ≈ 0.0796·Pz.
            SZ_LineLoad = MyPZ * Math.Max(DZ / (2 * Math.PI * (1 - v) * R) * (-(1 - 2 * v) / 2 + DX ^ 2 / R), 0)

        End If

        '****SUPERPOSITION IF FIELD USES COMBINED (OR VERTICAL WITH SECTION SURCHARGE)****

        If IsSurface = True Then

            Dim R As Double = (DX ^ 2 + DZ ^ 2) ^ 2
            ' Horizontal-load surface term 2·Px·Δx·Δz²/(π·r⁴), which takes the sign of DX.
            SZ_LineLoad = SZ_LineLoad + 2 * MyPX * DX * DZ ^ 2 / (Math.PI * R)

        Else '------------------------------------------------------------------------------------------------------------------

            'Here the line load is within the soil mass-------------------------------------------------------------------------

            'Based on Das, Principles of Foundation Engineering, 1999, pg. 122 Eq. 2.10a
            'Is elastic static theory-weak equation

            Dim R As Double = (DX ^ 2 + DZ ^ 2)

            ' Uses the same R = r² and clamp at 0 as the vertical term. The bracket (3 − 2v)/2 −
            ' Δx²/R falls as the point moves sideways from the load.
            SZ_LineLoad = SZ_LineLoad + MyPX * Math.Max(DZ / (2 * Math.PI * (1 - v) * R) * ((3 - 2 * v) / 2 - DX ^ 2 / R), 0)

        End If

    End Function

    ''' <summary>
    ''' Only Type 0 gives a value. Type 1 and any other Type leave the default 0, and any exception
    ''' caught below also returns 0. All arguments are ByRef but none are assigned here.
    ''' </summary>
    Public Function Melan_LineLoadS(ByRef x As Double, ByRef Pz As Double, ByRef z As Double, ByRef d As Double, ByRef v As Double, ByVal Type As Integer) As Double
        'NOTE TO TYPE: 0: SURCHARGE LOADS, 1: SURCHARGE-SUPPORT COMBINATIONS (LOADS AND SUPPORTS, THOUGH)

        Try

            ' m = (1 − v)/v as in SH_LineLoad; v = 0.25 gives m = 3.
            Dim m As Double = (1 - v) / v
            ' r is the distance from the load at depth d. r4 is also a plain distance, to the
            ' mirror point at height d, and the powers are applied in the formula.
            Dim r As Double = Math.Sqrt((z - d) ^ 2 + x ^ 2)
            Dim r4 As Double = Math.Sqrt((z + d) ^ 2 + x ^ 2)

            ' x = 0 with d + z = 0 makes r4 = 0 and divides by zero below, but Double division gives
            ' infinity or NaN instead of raising, so the Catch block is not reached.

            Select Case Type

                Case 0

                    ' This combines a (m + 1)/(2m) part and a (m − 1)/(4m) part, as in
                    ' SH_LineLoad's Melan branch but with vertical-stress terms in z. With v = 0.5
                    ' the second part is zero.
                    Melan_LineLoadS = Pz / Math.PI * ((m + 1) / (2 * m) * ((z - d) ^ 3 / r ^ 4 + (z + d) * ((z + d) ^ 2 + 2 * d * z) / r4 ^ 4 - 8 * d * z * (d + z) * x ^ 2 / r4 ^ 6) + (m - 1) / (4 * m) * ((z - d) / r ^ 2 + (3 * z + d) / r4 ^ 2 - 4 * z * x ^ 2 / r4 ^ 4))

                Case 1


            End Select

        Catch ex As Exception


        End Try

    End Function

    ''' <summary>
    ''' Each surcharge of the design section is processed by Calculate_StripSurcharge with the same
    ''' stage, wall, soil and XML objects. Results build up through those shared ByRef objects, not
    ''' through a return value.
    ''' </summary>
    Public Sub Calculate_StripSurcharges(ByVal MyN As Integer, ByRef MyW As MOD_WallTemplate.WallResults,
                                         ByRef MyST As MOD_StageClass.Stage, ByVal Windex As Integer,
                                         ByRef DS As MOD_DesignSectionClass.DesignSection,
                                         ByRef TempUserCode As MOD_SoilCodes.General_SoilCode, ByRef SoilCase1 As Integer,
                                         ByRef EchoString As String, ByRef DR_Side As Integer, ByRef UseStandardFactorB As Boolean,
                                         ByRef StandardFactor As Double, ByVal AddFieldSurchargesAsVerticalToWallB As Boolean, ByVal IgnoreFieldSurcargesB As Boolean, ByRef UseRigidityEquationsB As Boolean,
                                         ByRef OptRecordXML As Boolean, ByRef MyXML As MOD_XmlResults.MyXML_Result,
                                         ByRef OptUseDistributionApproach As Integer, ByRef MyB As MOD_BoringClass.Boring, ByRef MySoils() As MODsoils.Soil,
                                         ByRef MyWinst As MOD_WallTemplate.WallInstance, ByRef MyScratch As MOD_ScratchWriter.ScratchWriter, ByRef P3 As MOD_3D_Project.Project3D_Deep)
        '#### BEGIN OF STRIP SURCHARGES####

        'PURPOSE: CALCULATES EACH STRIP SURCHARGE OF THE DESIGN SECTION

        If DS.Surcharges.Count = 0 Then Exit Sub

        Dim W_Index, LastIndex As Integer
        Dim U As Integer = -1
        Dim PassiveLimit As Double = 0.35
        Dim FS As Double = 1

        Dim Stress As Double = System.Math.Max(MyST.mElasticLoads, 0)

        Dim W_ChargeDistrib As Double = 0

        Dim UseRigidity As Boolean = UseRigidityEquationsB

        Dim Factor As Double = 1
        LastIndex = DS.Surcharges.Count - 1
        Dim Tabs As String = vbTab & vbTab

        ' Surcharges are handled in list order, and each call gets its own index W_Index and the
        ' stage's mElasticLoads read straight from MyST.
        For W_Index = 0 To LastIndex
            Calculate_StripSurcharge(MyN, MyW, MyST, Windex, DS, TempUserCode, SoilCase1, EchoString, DR_Side, UseStandardFactorB,
                                     StandardFactor, AddFieldSurchargesAsVerticalToWallB, IgnoreFieldSurcargesB, UseRigidity, OptRecordXML, MyXML,
                                     OptUseDistributionApproach, MyB, MySoils, MyWinst, DS.Surcharges(W_Index), W_Index, MyST.mElasticLoads, MyScratch, P3)
        Next

    End Sub


#End Region

End Module
