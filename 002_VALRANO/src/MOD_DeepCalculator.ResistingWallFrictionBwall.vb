' Rescales the stiffness R and the Sp value of the soil springs on one side of a wall, for a given
' stage, so that they follow a passive coefficient that accounts for the wall's inclination and,
' when the stage enables it, wall friction. The main routine visits every layer index from 0 to Nd
' on the chosen side. For each spring that is active in the stage and has a positive friction
' angle, it computes a Rankine coefficient and an inclined-wall Coulomb coefficient, and writes
' each step to the scratch writer when one is supplied. The Coulomb value is first corrected by
' the method the stage selects. The spring routine then multiplies the spring's current R and Sp
' by the ratio of the two coefficients, with cohesion included. Springs are changed in place, so
' the values read just before each adjustment are the ones that get scaled.
Imports DeepEx2
Imports DeepEx2.MOD_General_Functions
Imports DeepEx2.MOD_WaterLibrary

Partial Module MOD_DeepCalculator
    ''' <summary>
    ''' DR_Side selects the side. -1 uses the BL inclinations, the SpLI/SpLJ springs and the SvL
    ''' values; 1 uses BR, SpRI/SpRJ and SvR; any other value leaves everything unchanged. MyN is
    ''' the stage index used for every per-stage lookup on the springs. MyScratch may be Nothing, in
    ''' which case no trace is written. Each processed spring is scaled from its current R and Sp,
    ''' so running this twice for the same stage applies the ratio twice.
    ''' </summary>
    Public Sub Resist_ReCALC_WallFriction_With_Bwall(ByVal MyN As Integer, ByVal DR_Side As Integer, ByRef MyW As WallResults, ByRef MyST As Stage, ByRef Winst As WallInstance, ByRef MyScratch As ScratchWriter)
        'added with ver 19.2.8

        'sostituisce tutte le soil Fr con la Wall Fr VA CHIAMATA A GIORNO COMPLETATO
        'PERCHE' CONSENTE di "REVISIONARE" gli EPH delle soil Springs a monte di quello di progetto reintegrando AVANTI tutti
        'gli ACCORCIAMENTI subiti a causa dell'USO della FR dalla PARETE 
        '------------MODIFICATA CON VER 19.2.7 per TENERE CONTO DEGLI -ATTRITI da destra con WALL "negativi" e NON TORNARE INDIETRO IN DRAM IN 
        'TUTTO CIO' CHE RIGUARDA I RAGGI DELLE MOLLE DIMINUITI PER DIMINUIZIONE DI ATTRITO PER INCLINAZIONE PARETE rispetto al verticale.....

        Dim KR As Double
        ' kcoul holds the Coulomb coefficient at successive steps: the vertical-wall value, then
        ' the inclined value, then its horizontal component, then the method-corrected value
        ' passed to the spring adjustment.
        Dim kcoul As Double
        Dim kRank As Double
        Dim MyDR As Double
        Dim MySp As Double
        Dim MyFR As Double
        Dim NumLayers As Integer
        Dim L As Integer

        ' Wall inclination B for the current layer, in radians as taken by Math.Sin. A value of
        ' PI/2 makes the inclined formula reduce to the vertical-wall one.
        Dim Winclination As Double
        Dim ScratchText As String

        If DR_Side = -1 Then
            ' L still holds its default of 0 here, so this reads layer 0. The loop reloads the
            ' inclination for every layer before it is used.
            Winclination = MyW.BL(L)

            NumLayers = MyW.Nd
            L = 0
            'eliminata la parte dell'else  relativa alle soil Springs non attivate ma restano solo quelle che potrebbero avere attivazione = -1
            Do While L <= NumLayers
                Winclination = MyW.BL(L)
                'potrebbero essere considerati solo quelli con menu carichi dot attivato
                If ((MyW.SpLI(L).IsActive(MyN))) Then
                    If (MyW.SpLI(L).Fr(MyN) > 0) Then
                        MyFR = MyW.SpLI(L).Fr(MyN)
                        KR = MyW.SpLI(L).R(MyN)
                        MySp = MyW.SpLI(L).Sp(MyN)
                        ' Without the stage flag the wall friction angle is zero, which removes
                        ' every DFR term from the Coulomb formulas below.
                        If MyST.UseWallFRA Then
                            MyDR = Return_ActiveWallFrictionDeltaRAD(Winst, MyFR)
                        Else
                            MyDR = 0
                        End If

                        If MyScratch IsNot Nothing Then
                            ScratchText = "        Soil Friction: FR = " & CStr(MyFR)
                            MyScratch.WriteMSG(ScratchText)
                        End If
                        If MyScratch IsNot Nothing Then
                            ScratchText = "        Wall Friction: DFR = " & CStr(MyDR)
                            MyScratch.WriteMSG(ScratchText)
                        End If

                        ' Rankine coefficient from the friction angle alone. Example: FR = 30
                        ' degrees (0.5236 rad) gives Sin = 0.5, so the result is 1.5 / 0.5 = 3. As
                        ' FR approaches 90 degrees the denominator goes to zero and the Double
                        ' result grows toward Infinity.
                        kRank = (1.0# + Math.Sin(MyFR)) / (1.0 - Math.Sin(MyFR))
                        If MyScratch IsNot Nothing Then

                            ScratchText = "        Rankine Method: Ka= (1 + Sin(FR)) / (1 - Sin(FR)) = " & CStr(kRank)

                            MyScratch.WriteMSG(ScratchText)

                        End If

                        ' Vertical-wall Coulomb value. It is only written to the trace and is
                        ' overwritten by the inclined formula before any use. With FR = 30 degrees
                        ' and DFR = 0 it gives 0.75 / (1 - 0.5)^2 = 3, matching Rankine.
                        kcoul = (Math.Cos(MyFR) * Math.Cos(MyFR)) / (Math.Cos(MyDR) * ((1 - Math.Sqrt((Math.Sin(MyDR + MyFR) * Math.Sin(MyFR)) / Math.Cos(MyDR))) ^ 2))

                        If MyScratch IsNot Nothing Then

                            ScratchText = "        Coulomb Method with No wall inclination: Kp= (Cos(FR) * Cos(FR)) / (Cos(DFR) * (1 - Sqrt(Sin(DFR + FR) * Sin(FR) / Cos(DFR))) ^ 2) = " & CStr(kcoul)

                            MyScratch.WriteMSG(ScratchText)

                        End If
                        ' Coulomb coefficient for a wall inclined at B with wall friction DFR.
                        ' With B = PI/2 every Sin(B) term is 1 and Sin(B - FR) becomes Cos(FR), so
                        ' the result equals the vertical-wall value. If Sin(B) = 0 the division is
                        ' by zero, and a negative value under the square root yields NaN. Both
                        ' pass on as Double values rather than raising errors.
                        kcoul = (Math.Sin(Winclination - MyFR) * Math.Sin(Winclination - MyFR)) / (Math.Sin(Winclination) * Math.Sin(Winclination) * Math.Sin(Winclination + MyDR) * ((1 - Math.Sqrt((Math.Sin(MyFR + MyDR) * Math.Sin(MyFR)) / (Math.Sin(Winclination + MyDR) * Math.Sin(Winclination)))) ^ 2))

                        If MyScratch IsNot Nothing Then

                            ScratchText = "        Coulomb Method with wall inclination, no wall friction and no surface inclination: Kp= (Sin(B - FR) * Sin(B - FR)) / (Sin(B) * Sin(B) * Sin(B + DFR) * (1 - Sqrt(Sin(FR + DFR) * Sin(FR) / (Sin(B + DFR) * Sin(B)))) ^ 2) = " & CStr(kcoul)

                            MyScratch.WriteMSG(ScratchText)

                        End If
                        ' Keeps only the horizontal component. For a vertical wall with DFR = 0
                        ' the factor is Sin(PI/2) = 1, so 3 stays 3.
                        kcoul = kcoul * Math.Sin(Winclination + MyDR)

                        If MyScratch IsNot Nothing Then

                            ScratchText = "        Horizontal component: Kp = kCoul * Sin(B + DFR) =" & CStr(kcoul)
                            MyScratch.WriteMSG(ScratchText)

                        End If
                        ' Applies the stage-selected correction, using the same FR and DFR plus
                        ' the stage's EQ_ax and EQ_ay, before the coefficient is compared with
                        ' Rankine.
                        kcoul = Resist_AdjustKcoul_ForCaquotLancellota(kcoul, MyST, MyFR, MyDR, MyST.EQ_ax, MyST.EQ_ay)
                        ' KR and MySp are this spring's R and Sp as read at the start of this
                        ' step, so they are the bases the ratio multiplies. SvL(L, MyN) is the
                        ' value each coefficient is multiplied by inside the ratio.
                        Resist_AdjustSoilSpringR_Bwall(MyW.SpLI(L), Winst, kcoul, kRank, MyST, MyN, MyW.SvL(L, MyN), KR, MySp)

                    End If
                End If
                ' The J spring of the same layer goes through the identical sequence and shares
                ' the layer's inclination B.
                If ((MyW.SpLJ(L).IsActive(MyN))) Then
                    If (MyW.SpLJ(L).Fr(MyN) > 0) Then
                        MyFR = MyW.SpLJ(L).Fr(MyN)
                        KR = MyW.SpLJ(L).R(MyN)
                        MySp = MyW.SpLJ(L).Sp(MyN)
                        If MyST.UseWallFRA Then
                            MyDR = Return_ActiveWallFrictionDeltaRAD(Winst, MyFR)
                        Else
                            MyDR = 0
                        End If

                        If MyScratch IsNot Nothing Then
                            ScratchText = "        Soil Friction: FR = " & CStr(MyFR)
                            MyScratch.WriteMSG(ScratchText)
                        End If
                        If MyScratch IsNot Nothing Then
                            ScratchText = "        Wall Friction: DFR = " & CStr(MyDR)
                            MyScratch.WriteMSG(ScratchText)
                        End If

                        kRank = (1.0# + Math.Sin(MyFR)) / (1.0 - Math.Sin(MyFR))
                        If MyScratch IsNot Nothing Then

                            ScratchText = "        Rankine Method: Ka= (1 + Sin(FR)) / (1 - Sin(FR)) = " & CStr(kRank)

                            MyScratch.WriteMSG(ScratchText)

                        End If

                        kcoul = (Math.Cos(MyFR) * Math.Cos(MyFR)) / (Math.Cos(MyDR) * ((1 - Math.Sqrt((Math.Sin(MyDR + MyFR) * Math.Sin(MyFR)) / Math.Cos(MyDR))) ^ 2))

                        If MyScratch IsNot Nothing Then

                            ScratchText = "        Coulomb Method with No wall inclination: Kp= (Cos(FR) * Cos(FR)) / (Cos(DFR) * (1 - Sqrt(Sin(DFR + FR) * Sin(FR) / Cos(DFR))) ^ 2) = " & CStr(kcoul)

                            MyScratch.WriteMSG(ScratchText)

                        End If
                        kcoul = (Math.Sin(Winclination - MyFR) * Math.Sin(Winclination - MyFR)) / (Math.Sin(Winclination) * Math.Sin(Winclination) * Math.Sin(Winclination + MyDR) * ((1 - Math.Sqrt((Math.Sin(MyFR + MyDR) * Math.Sin(MyFR)) / (Math.Sin(Winclination + MyDR) * Math.Sin(Winclination)))) ^ 2))

                        If MyScratch IsNot Nothing Then

                            ScratchText = "        Coulomb Method with wall inclination, no wall friction and no surface inclination: Kp= (Sin(B - FR) * Sin(B - FR)) / (Sin(B) * Sin(B) * Sin(B + DFR) * (1 - Sqrt(Sin(FR + DFR) * Sin(FR) / (Sin(B + DFR) * Sin(B)))) ^ 2) = " & CStr(kcoul)

                            MyScratch.WriteMSG(ScratchText)

                        End If

                        kcoul = kcoul * Math.Sin(Winclination + MyDR)

                        If MyScratch IsNot Nothing Then

                            ScratchText = "        Horizontal component: Kp = kCoul * Sin(B + DFR) =" & CStr(kcoul)
                            MyScratch.WriteMSG(ScratchText)

                        End If

                        kcoul = Resist_AdjustKcoul_ForCaquotLancellota(kcoul, MyST, MyFR, MyDR, MyST.EQ_ax, MyST.EQ_ay)
                        Resist_AdjustSoilSpringR_Bwall(MyW.SpLJ(L), Winst, kcoul, kRank, MyST, MyN, MyW.SvL(L, MyN), KR, MySp)
                    End If

                End If
                L = L + 1
            Loop
        End If
        ' Right-side pass: the same computation as the left side, but using the BR inclinations,
        ' the SpRI/SpRJ springs and the SvR values. The two side checks are separate Ifs, but
        ' DR_Side cannot match both.
        If DR_Side = 1 Then
            NumLayers = MyW.Nd

            L = 0
            Do While L <= NumLayers
                Winclination = MyW.BR(L)
                If ((MyW.SpRI(L).IsActive(MyN))) Then

                    If (MyW.SpRI(L).Fr(MyN) > 0) Then
                        MyFR = MyW.SpRI(L).Fr(MyN)
                        KR = MyW.SpRI(L).R(MyN)
                        MySp = MyW.SpRI(L).Sp(MyN)
                        If MyST.UseWallFRA Then
                            MyDR = Return_ActiveWallFrictionDeltaRAD(Winst, MyFR)
                        Else
                            MyDR = 0
                        End If

                        If MyScratch IsNot Nothing Then
                            ScratchText = "        Soil Friction: FR = " & CStr(MyFR)
                            MyScratch.WriteMSG(ScratchText)
                        End If
                        If MyScratch IsNot Nothing Then
                            ScratchText = "        Wall Friction: DFR = " & CStr(MyDR)
                            MyScratch.WriteMSG(ScratchText)
                        End If

                        kRank = (1.0# + Math.Sin(MyFR)) / (1.0 - Math.Sin(MyFR))
                        If MyScratch IsNot Nothing Then

                            ScratchText = "        Rankine Method: Ka= (1 + Sin(FR)) / (1 - Sin(FR)) = " & CStr(kRank)

                            MyScratch.WriteMSG(ScratchText)

                        End If

                        kcoul = (Math.Cos(MyFR) * Math.Cos(MyFR)) / (Math.Cos(MyDR) * ((1 - Math.Sqrt((Math.Sin(MyDR + MyFR) * Math.Sin(MyFR)) / Math.Cos(MyDR))) ^ 2))

                        If MyScratch IsNot Nothing Then

                            ScratchText = "        Coulomb Method with No wall inclination: Kp= (Cos(FR) * Cos(FR)) / (Cos(DFR) * (1 - Sqrt(Sin(DFR + FR) * Sin(FR) / Cos(DFR))) ^ 2) = " & CStr(kcoul)

                            MyScratch.WriteMSG(ScratchText)

                        End If
                        kcoul = (Math.Sin(Winclination - MyFR) * Math.Sin(Winclination - MyFR)) / (Math.Sin(Winclination) * Math.Sin(Winclination) * Math.Sin(Winclination + MyDR) * ((1 - Math.Sqrt((Math.Sin(MyFR + MyDR) * Math.Sin(MyFR)) / (Math.Sin(Winclination + MyDR) * Math.Sin(Winclination)))) ^ 2))

                        If MyScratch IsNot Nothing Then

                            ScratchText = "        Coulomb Method with wall inclination, no wall friction and no surface inclination: Kp= (Sin(B - FR) * Sin(B - FR)) / (Sin(B) * Sin(B) * Sin(B + DFR) * (1 - Sqrt(Sin(FR + DFR) * Sin(FR) / (Sin(B + DFR) * Sin(B)))) ^ 2) = " & CStr(kcoul)

                            MyScratch.WriteMSG(ScratchText)

                        End If

                        kcoul = kcoul * Math.Sin(Winclination + MyDR)

                        If MyScratch IsNot Nothing Then

                            ScratchText = "        Horizontal component: Kp = kCoul * Sin(B + DFR) =" & CStr(kcoul)
                            MyScratch.WriteMSG(ScratchText)

                        End If
                        kcoul = Resist_AdjustKcoul_ForCaquotLancellota(kcoul, MyST, MyFR, MyDR, MyST.EQ_ax, MyST.EQ_ay)
                        Resist_AdjustSoilSpringR_Bwall(MyW.SpRI(L), Winst, kcoul, kRank, MyST, MyN, MyW.SvR(L, MyN), KR, MySp)

                    End If
                End If
                If ((MyW.SpRJ(L).IsActive(MyN))) Then

                    If (MyW.SpRJ(L).Fr(MyN) > 0) Then
                        MyFR = MyW.SpRJ(L).Fr(MyN)
                        KR = MyW.SpRJ(L).R(MyN)
                        MySp = MyW.SpRJ(L).Sp(MyN)

                        If MyST.UseWallFRA Then
                            MyDR = Return_ActiveWallFrictionDeltaRAD(Winst, MyFR)
                        Else
                            MyDR = 0
                        End If

                        If MyScratch IsNot Nothing Then
                            ScratchText = "        Soil Friction: FR = " & CStr(MyFR)
                            MyScratch.WriteMSG(ScratchText)
                        End If
                        If MyScratch IsNot Nothing Then
                            ScratchText = "        Wall Friction: DFR = " & CStr(MyDR)
                            MyScratch.WriteMSG(ScratchText)
                        End If

                        kRank = (1.0# + Math.Sin(MyFR)) / (1.0 - Math.Sin(MyFR))
                        If MyScratch IsNot Nothing Then

                            ScratchText = "        Rankine Method: Ka= (1 + Sin(FR)) / (1 - Sin(FR)) = " & CStr(kRank)

                            MyScratch.WriteMSG(ScratchText)

                        End If

                        kcoul = (Math.Cos(MyFR) * Math.Cos(MyFR)) / (Math.Cos(MyDR) * ((1 - Math.Sqrt((Math.Sin(MyDR + MyFR) * Math.Sin(MyFR)) / Math.Cos(MyDR))) ^ 2))

                        If MyScratch IsNot Nothing Then

                            ScratchText = "        Coulomb Method with No wall inclination: Kp= (Cos(FR) * Cos(FR)) / (Cos(DFR) * (1 - Sqrt(Sin(DFR + FR) * Sin(FR) / Cos(DFR))) ^ 2) = " & CStr(kcoul)

                            MyScratch.WriteMSG(ScratchText)

                        End If
                        kcoul = (Math.Sin(Winclination - MyFR) * Math.Sin(Winclination - MyFR)) / (Math.Sin(Winclination) * Math.Sin(Winclination) * Math.Sin(Winclination + MyDR) * ((1 - Math.Sqrt((Math.Sin(MyFR + MyDR) * Math.Sin(MyFR)) / (Math.Sin(Winclination + MyDR) * Math.Sin(Winclination)))) ^ 2))

                        If MyScratch IsNot Nothing Then

                            ScratchText = "        Coulomb Method with wall inclination, no wall friction and no surface inclination: Kp= (Sin(B - FR) * Sin(B - FR)) / (Sin(B) * Sin(B) * Sin(B + DFR) * (1 - Sqrt(Sin(FR + DFR) * Sin(FR) / (Sin(B + DFR) * Sin(B)))) ^ 2) = " & CStr(kcoul)

                            MyScratch.WriteMSG(ScratchText)

                        End If

                        kcoul = kcoul * Math.Sin(Winclination + MyDR)

                        If MyScratch IsNot Nothing Then

                            ScratchText = "        Horizontal component: Kp = kCoul * Sin(B + DFR) =" & CStr(kcoul)
                            MyScratch.WriteMSG(ScratchText)

                        End If
                        kcoul = Resist_AdjustKcoul_ForCaquotLancellota(kcoul, MyST, MyFR, MyDR, MyST.EQ_ax, MyST.EQ_ay)
                        Resist_AdjustSoilSpringR_Bwall(MyW.SpRJ(L), Winst, kcoul, kRank, MyST, MyN, MyW.SvR(L, MyN), KR, MySp)
                    End If
                End If
                L = L + 1
            Loop
        End If
    End Sub
    ''' <summary>
    ''' Scales a spring's R and Sp by the ratio of two resistances. Each is computed as K * MySVE +
    ''' 2 * c * Sqrt(K * (1 + delta)), once with K = Kcoul and once with K = kRank, where c is the
    ''' spring's cohesion for stage MyN. temp1 and temp2 must be the spring's current R and Sp,
    ''' since they are the bases multiplied by the ratio. Although every argument is ByRef, only SP
    ''' is written.
    ''' </summary>
    Public Sub Resist_AdjustSoilSpringR_Bwall(ByRef SP As SoilSpring, ByRef MyW As WallInstance, ByRef Kcoul As Double, ByRef kRank As Double, ByRef MyST As Stage, ByRef MyN As Integer, ByRef MySVE As Double, ByRef temp1 As Double, ByRef temp2 As Double)
        'added with  ver 19.2.8
        Dim MyDelta As Double

        Dim Num As Double
        Dim Den As Double
        Dim Rap As Double

        ' delta is the wall adhesion as a fraction (a percentage divided by 100). It is used only
        ' when the stage enables it and the percentage is positive. Otherwise it stays at its
        ' default of 0, and the cohesion term becomes 2 * c * Sqrt(K).
        If MyST.UseWallKpC Then
            If MyW.adhesionPerSu > 0 Then
                MyDelta = MyW.adhesionPerSu / 100.0
            End If
        End If

        ' added answer ver 21.83

        Num = Kcoul * MySVE + 2.0 * SP.c(MyN) * Math.Sqrt(Kcoul * (1.0 + MyDelta))
        ' Num and Den differ only in the coefficient. Example: MySVE = 100, c = 10, delta = 0,
        ' Kcoul = 4 and kRank = 3 give Num = 400 + 20 * 2 = 440 and Den = 300 + 20 * 1.732 =
        ' 334.6.
        Den = kRank * MySVE + 2.0 * SP.c(MyN) * Math.Sqrt(kRank * (1.0 + MyDelta))

        'ver 19.2.8
        If Den > 0 Then
            ' With the example values the ratio is about 1.315, so an R of 1000 becomes about
            ' 1315. With zero cohesion the ratio reduces to Kcoul / kRank.
            Rap = Num / Den

            SP.R(MyN) = temp1 * Rap
            SP.Sp(MyN) = temp2 * Rap

        Else
            ' When Den is zero or negative, the cohesion-free ratio Kcoul / kRank is used instead
            ' of dividing by that total. For example, 4 / 3 scales R = 1000 to about 1333.
            SP.R(MyN) = temp1 * Kcoul / kRank
            SP.Sp(MyN) = temp2 * Kcoul / kRank

        End If

    End Sub
    ''' <summary>
    ''' Corrects the inclined-wall Coulomb coefficient by a ratio: the selected method's value over
    ''' the Coulomb value. Both are computed for a vertical wall with a zero angle argument and the
    ''' same FR and DFR. The inclination effect therefore comes from Coulomb, while the level comes
    ''' from the chosen method. A selector value other than 1 to 5 returns the input unchanged.
    ''' </summary>
    Public Function Resist_AdjustKcoul_ForCaquotLancellota(ByRef KcoulInclined As Double, ByRef MyST As Stage, ByRef FR As Double, ByRef DFR As Double, ByRef Ax As Double, ByRef Ay As Double)
        '****************************************************************************************************
        '******************************ADDED ON WITH Version "MANCIANO"**************************************
        '****************************************************************************************************

        Dim adjustedKcoul As Double = KcoulInclined

        'KcoulInclined  is the Horizontal Component of Kcoul = Kp*Sin(B+remote DFR) as taken from Figure 6.6 
        'of AGI/UK Draft EC7...

        'kRank is the Horizontal Component of  Kry = Ky*Sin(B+remote DR)  as defined in Figure 6.5  pag 101

        'Kcoul is Kp the passive soil load coeff as taken by Figure 11.1 of NAVFAC DM 7.01 beware it accounts for remote delta-R and of course for the remote inclination 

        'IL Fr è LA stessa.....si torna ad usare un DFR che tiene conto soltanto della sola interfaccia SupPar/parete

        'Coulomb
        Dim Kp_Coulomb As Double
        ' Reference Coulomb value for a vertical wall (PI/2) with a zero angle argument, including
        ' Ax and Ay. It is the denominator of every ratio below, so a zero here yields Infinity.
        Kp_Coulomb = Coulomb_Kp(FR, 0, Math.PI / 2.0, DFR, True, True, Ax, Ay)

        ' Each case computes the chosen method's value and rescales KcoulInclined by it. Example:
        ' KcoulInclined = 3, Kp_Coulomb = 4 and a method value of 4.4 give 3 * 4.4 / 4 = 3.3.
        Select Case MyST.RESIST_KP_EQUATION_DFR

            Case 3  'removed with ver 19.2.9  torna ad essere consentita come corretta con 19.2.10

                'Adjust Kcoul  as OSCILLABLE between max "addendum" to KCoul as due to the diagram of Figure 6.6 in the 
                'UK AGI Draft Code of Practice EC7 ...

                'Adjust to Caquot Lancellota with NO inclination but DFR inclined

                Dim kp_Lancell_nullBeta As Double
                ' Only this case and the Coulomb reference receive Ax and Ay; the other methods
                ' are called without them.
                kp_Lancell_nullBeta = Lancellota_Kp(FR, 0, DFR, True, True, Ax, Ay)

                'KcoulInclined =Kp * Sin(B + DFR)  with the remote DFR taken from the lower diagram in Figure 6.6 in the 
                'EC7 Draft Code of Practice
                'kRank = Ky * Sin(B + remote DR) taken from the lower diagram in Figure 6.5

                adjustedKcoul = KcoulInclined * kp_Lancell_nullBeta / Kp_Coulomb

                'N.B.: this remains TRUE if Kcoul is evaluate with all the " Curtin feautures corrections" and applied when in case "2"...
                'and NOT MODIFYING HERE BUT WHEN Kcoul is EVALUATED....

            Case 1

                ' Butee Tables  only the NULL Beta case....
                ' this is the original table....
                Dim kp_Fromtables As Double
                ' The table lookup takes the zero angle as its first argument and FR last, an
                ' argument order different from the other methods.
                kp_Fromtables = Kp_ButteeTable(0, DFR, FR, True, True)
                adjustedKcoul = KcoulInclined * kp_Fromtables / Kp_Coulomb

            Case 2
                'added answer Ver 21.83
                Dim kp_Caquot As Double
                ' Here the zero angle is passed third, after FR and DFR.
                kp_Caquot = Kp_CaquotKerisel(FR, DFR, 0, True, True)
                adjustedKcoul = KcoulInclined * kp_Caquot / Kp_Coulomb

            Case 4
                Dim kp_Euro7 As Double   'added ver 19.2.9

                ' Called with the same vertical-wall angle PI/2 and zero angle as the Coulomb
                ' reference, so the method is the only thing that differs in the ratio.
                kp_Euro7 = EC7_Kp(FR, 0, Math.PI / 2.0, DFR, True, True)
                adjustedKcoul = KcoulInclined * kp_Euro7 / Kp_Coulomb

            Case 5
                'aggiunto con ver 22.0.2.19 per implementare anche quella modificata dall'UK national ANNEX 
                Dim kp_Euro7orr As Double

                ' Same arguments as the case above, so the two cases differ only in the function
                ' called.
                kp_Euro7orr = EC7_Kp_Orr(FR, 0, Math.PI / 2, DFR, True, True)
                adjustedKcoul = KcoulInclined * kp_Euro7orr / Kp_Coulomb


        End Select

        ' Returns the corrected value, or KcoulInclined itself when no case matched.
        Return adjustedKcoul

    End Function

End Module
