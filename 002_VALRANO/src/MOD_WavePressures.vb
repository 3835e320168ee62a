' Computes wave pressure profiles on one side or both sides of a wall for a single stage and,
' alongside them, a wave overtopping flow rate, all driven by one settings object whose fields
' choose the method and hold the wave data. CalculateWavePressures (or CalculateWavePressuresNL,
' which builds text instead of filling arrays) works out which sides of the wall are wetted and
' picks a higher or lower wave profile for each side. It then asks GenerateWavePressureBaseValues
' for that profile's elevations and pressures and writes them through
' ApplyWavePressuresLeft/Right. GenerateWavePressureBaseValues dispatches on the design method to
' the Goda, Sainflou, Allsop, Cuomo and ASCE helpers; the PROVERBS option first chooses one of
' those from berm and depth ratios. OvertopFlowRate selects one of six overtopping equations and
' returns liters per second per meter. Clone, WriteToXml and ReadXML each list the fields by hand,
' so a new field must be added to all three.
Imports System.Math

Module MOD_WavePressures

    ''' <summary>
    ''' Module-wide switch: when False, CalculateWavePressures returns at once and writes nothing;
    ''' CalculateWavePressuresNL does not test it.
    ''' </summary>
    Public EnableQuayModule As Boolean = True
    ''' <summary>
    ''' Holds the wave inputs and method choices for one analysis, together with the calculators
    ''' that read them; each Integer field paired with a Const group below is expected to hold one
    ''' of that group's values.
    ''' </summary>
    Public Class WaveAnalysisSettings


        ''' <summary>
        ''' Chooses the Select Case branch in GenerateWavePressureBaseValues; 0
        ''' (DesignMethod_Ignored) makes that routine exit and leave its outputs untouched.
        ''' SetSainFlouValues and the Goda branch pass this field, not the resolved method, to
        ''' Return_ho and Return_po, so a PROVERBS pick still uses it for ho and po.
        ''' </summary>
        Public DesignMethod As Integer     ' method for design
        ''' <summary>
        ''' Selects how the seaward (lower wave) values are formed in SainFlou_p3,
        ''' SailFlou_p2bot_seaward and SetSainFlouValues; the PROVERBS path forces the McConnell
        ''' value whatever this field holds.
        ''' </summary>
        Public DesignMethod_Seaward As Integer = 1 ' default is Sainflou
        Public Const DesignMethod_Ignored As Integer = 0
        Public Const DesignMethod_SainFlou As Integer = 1
        Public Const DesignMethod_Leidraad_Kustwerken_2003 As Integer = 2
        Public Const DesignMethod_CEM_2002 As Integer = 3
        Public Const DesignMethod_SainFlou_Simplified As Integer = 4
        Public Const DesignMethod_Miche As Integer = 5
        Public Const DesignMethod_Goda As Integer = 6
        Public Const DesignMethod_ModifiedGoda As Integer = 7
        Public Const DesignMethod_Allsop As Integer = 8
        Public Const DesignMethod_PROVERBS As Integer = 9
        Public Const DesignMethod_Cuomo_2010 As Integer = 10
        Public Const DesignMethod_ASCE_7_16 As Integer = 11
        Public Const DesignMethod_Blackmore As Integer = 12
        Public Const DesignMethod_Camfield As Integer = 13

        ''' <summary>
        ''' Values for DesignMethod_Seaward; any value other than 1 behaves as the default in the
        ''' helpers that test it.
        ''' </summary>
        Public Const DesignMethod_Seaward_Default As Integer = 0
        Public Const DesignMethod_Seaward_SainFlouMcConnell As Integer = 1


        ''' <summary>
        ''' When False, the seaward base pressure of a lower-wave side is negated before it is
        ''' stored in pu_wave_baseL/R.
        ''' </summary>
        Public LowWaveBaseAssumeUplift As Boolean

        ''' <summary>
        ''' When True, GenerateWavePressureBaseValues replaces the seaward base pressure with the
        ''' landward bottom pressure p2_bot, before any lowWaveAdjust scaling.
        ''' </summary>
        Public LowWaveBaseUplift_UseLandwardValue As Boolean
        ''' <summary>
        ''' Passed through RAD before any trigonometry; 0 gives cos = 1, so the (1 + cos) factors in
        ''' the Goda helpers become 2.
        ''' </summary>
        Public BETA As Double ' wash angle
        ''' <summary>
        ''' Read only when Hdesign_Option is Hdesign_User or any value outside 1 to 3, through the
        ''' Case Else of Return_Hinc.
        ''' </summary>
        Public Hdesign As Double ' Design wave
        ''' <summary>
        ''' Chooses how Return_Hinc derives the design wave; with the defaults Hs = 3 and option 1,
        ''' the design wave is 2.2 * 3 = 6.6.
        ''' </summary>
        Public Hdesign_Option As Integer = 1
        Public Const Hdesign_User As Integer = 0        ' User sets the height of the design wave
        Public Const Hdesign_Leidraad As Integer = 1    ' 2.2*Hs
        Public Const Hdesign_Goda As Integer = 2        ' 1.8*H1_3
        Public Const Hdesign_Hs As Integer = 3          ' Design wave = Hs
        '----------------------------------------------------------------------------------------------------
        Public Hs As Double = 3 ' significant wave height
        ''' <summary>
        ''' Wave height used by the Allsop load (Qwh_Allsop) and by PROVERBS_METHOD for its
        ''' height-to-depth ratio.
        ''' </summary>
        Public Hsi As Double = 3 ' significant wave height
        ''' <summary>
        ''' Passed as Hwave by SetSainFlouValues and the Goda branch; Return_po reads it for the
        ''' Sainflou and simplified Sainflou bottom pressures, and Return_ho reads it only for the
        ''' Miche method.
        ''' </summary>
        Public H As Double = 3 ' wave height for limited water depth (non rayleigh)
        ''' <summary>
        ''' Stored, scaled and serialized here; the calculations work with local ho values and do
        ''' not read this field.
        ''' </summary>
        Public ho As Double = 1 ' calculated wave height
        ''' <summary>
        ''' Read by Return_Hinc only when Hdesign_Option is Hdesign_Goda, giving 1.8 * H1_3.
        ''' </summary>
        Public H1_3 As Double ' highest 1/3 wave (limited seas)
        Public H1_10 As Double ' 1-in-10 wave (limited seas)
        ''' <summary>
        ''' Height used by the overtopping equations and the Cuomo branch; Rc / Hmo and the
        ''' steepness Hmo / Lp divide by it, so a zero value gives infinite or undefined ratios.
        ''' </summary>
        Public Hmo As Double = 0.7 ' intact or broken wave height EuroTop
        ''' <summary>
        ''' In this module k and Duration are only copied, written and read back; no calculation
        ''' here uses them.
        ''' </summary>
        Public k As Integer = 1000 ' number of waves in spectrum

        Public Duration As Double = 6 ' storm duration (hours)

        ''' <summary>
        ''' Periods feed ReturnWaveLength when WaveLengthMethod names them; ModifyUnits does not
        ''' rescale any of them.
        ''' </summary>
        Public Tp As Double = 9 ' peak wave period of the spectrum (in limited water depth)
        Public T1_3 As Double = 8 ' 1/3 significant wave period (limited water depth)
        ''' <summary>
        ''' Besides serving the wave length option, Tavg gates the Cuomo branch, which requires 2
        ''' &lt; Tavg &lt; 3.7 or exits early.
        ''' </summary>
        Public Tavg As Double = 7 ' highest 1/3 waves of spectrum (limited water depth)
        Public Tloc As Double = 6

        ''' <summary>
        ''' Returned unchanged by ReturnWaveLength for WaveLengthMethod_User; the Cuomo branch,
        ''' Lamda_Lv_GODA and the automatic overtopping selection read this field directly, whatever
        ''' WaveLengthMethod is.
        ''' </summary>
        Public L As Double = 100 ' wave length for deep water wave
        ''' <summary>
        ''' The default 0 means the user length L is used, so the periods have no effect on Lwave
        ''' unless this is changed.
        ''' </summary>
        Public WaveLengthMethod As Integer = 0
        Public Const WaveLengthMethod_User As Integer = 0
        Public Const WaveLengthMethod_Tpeak As Integer = 1
        Public Const WaveLengthMethod_T1_3 As Integer = 2
        Public Const WaveLengthMethod_Tavg As Integer = 3
        Public Const WaveLengthMethod_Tloc As Integer = 4
        ''' <summary>
        ''' Read by WaterTypeDirectionLeft and WaterTypeDirectionRight; Side_Left or Side_Right
        ''' makes the other side return 0 and receive no wave load.
        ''' </summary>
        Public Side As Integer = 0 ' side using idealized wave surface (SIDE = 0 auto, 1 = left, 2 = right, 3 = both)
        Public Const Side_Auto As Integer = 0
        Public Const Side_Left As Integer = 1
        Public Const Side_Right As Integer = 2
        Public Const Side_Both As Integer = 3

        ''' <summary>
        ''' Profile for the single side chosen by Side_Left or Side_Right; WaveTypeLeft and
        ''' WaveTypeRight are used instead when Side is Side_Both.
        ''' </summary>
        Public WaveType As Integer = 0         ' refer to constants for high/low wave
        Public WaveTypeLeft As Integer = 1
        Public WaveTypeRight As Integer = 0
        Public Const WaveType_Lower As Integer = 0
        Public Const WaveType_Higher As Integer = 1

        ''' <summary>
        ''' Multipliers used by Goda_nStar and Goda_p1; the rubble mound reduction may override them
        ''' in local copies without changing these fields.
        ''' </summary>
        Public Goda_l1 As Double = 1 ' user lambda for Goda Method (usually 1.0)
        Public Goda_l2 As Double = 1 ' user lambda for Goda Method (usually 1.0)
        Public Goda_l3 As Double = 1 ' user lambda for Goda Method (usually 1.0)
        Public BrokenTopOption As Integer
        Public Const BrokenTopIgnored As Integer = 0
        Public Const BrokenTop_Takahashi_Hosoyamada As Integer = 1

        ''' <summary>
        ''' With RubbleMount_Takasashi_1990, the Goda branch swaps in RoubleMount_Lamda1_Takahashi
        ''' and a zero second multiplier when the water is below the surface at the wall but above
        ''' the seabed further seaward.
        ''' </summary>
        Public RubbleMoundReductions As Integer = 0
        Public Const RubbleMount_Ignored As Integer = 0
        Public Const RubbleMount_Takasashi_1990 As Integer = 1
        ''' <summary>
        ''' When True, the seaward base pressure is multiplied by lowWaveAdjust at the end of
        ''' GenerateWavePressureBaseValues; with 0.5, a value of 40 becomes 20.
        ''' </summary>
        Public UseLowWaveAdjustment As Boolean = False
        Public lowWaveAdjust As Double = 0.5

        ''' <summary>
        ''' Raised to the power 1.65 in Qwh_Cuomo_2010, so Cr = 1 leaves the load unscaled.
        ''' </summary>
        Public Cr As Double = 1  ' reflectivity coefficient
        ''' <summary>
        ''' 0 turns overtopping off (OvertopFlowRate returns -1), 1 lets OvertopFlowRate choose, and
        ''' 2 to 7 force one equation; these values match the list positions built by
        ''' PopulateOverTopComboBox.
        ''' </summary>
        Public EuroTopEquation As Integer = 0
        Public Const OverTop_Ignore As Integer = 0
        Public Const OverTopEQ_EurOtop As Integer = 1
        Public Const OverTopEq_6_49 As Integer = 2
        Public Const OverTopEq_6_50 As Integer = 3
        Public Const OverTopEq_6_51 As Integer = 4
        Public Const OverTopEq_6_52 As Integer = 5
        Public Const OverTopEq_6_53 As Integer = 6
        Public Const OverTopEq_6_54 As Integer = 7

        ''' <summary>
        ''' Auto tests the seaward slope and Ignore skips the foreshore test; ForeShore_Include has
        ''' no case of its own and so keeps the test on.
        ''' </summary>
        Public InfluenceOfForeshore As Integer
        Public Const ForeShore_Auto As Integer = 0
        Public Const ForeShore_Include As Integer = 1
        Public Const ForeShore_Ignore As Integer = 2
        ''' <summary>
        ''' Used by ReturnCP_ASCE7 only when ASCE7_RISK_CATEGORY is 4.
        ''' </summary>
        Public Cp As Double = 2.8 ' user set Cp or ASCE 7-16
        ''' <summary>
        ''' An index from 0 to 3 picks a fixed coefficient in ReturnCP_ASCE7; 4 uses Cp.
        ''' </summary>
        Public ASCE7_RISK_CATEGORY As Integer

        ''' <summary>
        ''' Maps DesignMethod to a display label; Blackmore, Camfield and unknown values return an
        ''' empty string.
        ''' </summary>
        Public Function ReturnDesignMethod() As String
            Select Case DesignMethod
                Case DesignMethod_Ignored
                    ReturnDesignMethod = "Ignored"
                Case DesignMethod_SainFlou
                    ReturnDesignMethod = "Sainflou"
                Case DesignMethod_Leidraad_Kustwerken_2003
                    ReturnDesignMethod = "Leidraad (2003)"
                Case DesignMethod_CEM_2002
                    ReturnDesignMethod = "CEM 2002"
                Case DesignMethod_SainFlou_Simplified
                    ReturnDesignMethod = "Sainflou alt Eq."
                Case DesignMethod_Miche
                    ReturnDesignMethod = "Miche"
                Case DesignMethod_Goda
                    ReturnDesignMethod = "Goda"
                Case DesignMethod_ModifiedGoda
                    ReturnDesignMethod = "Modified Goda (1994)"
                Case DesignMethod_Allsop
                    ReturnDesignMethod = "Allsop (impact waves)"
                Case DesignMethod_PROVERBS
                    ReturnDesignMethod = "PROVERBS (auto select)"
                Case DesignMethod_Cuomo_2010
                    ReturnDesignMethod = "Cuomo 2010 (impact waves)"
                Case DesignMethod_ASCE_7_16
                    ' Appends the category text, so category index 1 reads "ASCE 7-16, Cat. II".
                    ReturnDesignMethod = "ASCE 7-16, " & ReturnASCE7CAT()
                Case Else
                    ReturnDesignMethod = ""
            End Select
        End Function
        ''' <summary>
        ''' Label for DesignMethod_Seaward; values other than 0 and 1 give an empty string.
        ''' </summary>
        Public Function ReturnDesignMethod_Seaward() As String
            Select Case DesignMethod_Seaward
                Case DesignMethod_Seaward_Default
                    Return "Default"
                Case DesignMethod_Seaward_SainFlouMcConnell
                    Return "SainFlou (McConnell)"
            End Select
            Return ""
        End Function
        ''' <summary>
        ''' Builds the design wave label from Hdesign_Option and the value Return_Hinc computes; Hs
        ''' = 3 with option 1 gives "Leidraad 2.2 Hs= 6.6".
        ''' </summary>
        Public Function ReturnHDesign() As String
            Dim Hinc As Double = Return_Hinc()
            Dim tS As String
            Select Case Hdesign_Option
                Case Hdesign_User
                    tS = "User ="
                Case Hdesign_Leidraad
                    tS = "Leidraad 2.2 Hs= "
                Case Hdesign_Goda
                    tS = "Goda 1.8 H1_3= "
                Case Hdesign_Hs
                    tS = "Use Hs= "
            End Select

            ' The height is rounded to three decimals only for display; the fields themselves are
            ' unchanged.
            ReturnHDesign = tS & Math.Round(Hinc, 3)
        End Function
        ''' <summary>
        ''' Text for ASCE7_RISK_CATEGORY; index 4 shows the user Cp instead of a category name.
        ''' </summary>
        Public Function ReturnASCE7CAT() As String
            Select Case ASCE7_RISK_CATEGORY
                Case 0
                    Return "Cat. I"
                Case 1
                    Return "Cat. II"
                Case 2
                    Return "Cat. III"
                Case 3
                    Return "Cat. IV"
                Case 4
                    Return ", Cp= " & Math.Round(Cp, 3)
            End Select
            Return ""
        End Function
        ''' <summary>
        ''' The values 0 and 1 match WaveType_Lower and WaveType_Higher.
        ''' </summary>
        Public Function ReturnWaveSideDescription(ByRef MySide As Integer) As String

            Select Case MySide
                Case 0
                    Return "Lower wave (reduce u)"
                Case 1
                    Return "Higher wave"
            End Select
            Return ""
        End Function
        ''' <summary>
        ''' Multiplies the nine height and length fields by U.L and, when DoRound is True, rounds
        ''' them to U.rL decimals; periods, angles and coefficients are left alone, so a second call
        ''' scales the lengths again.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As UnitConversion, DoRound As Boolean)
            Hdesign *= U.L
            H *= U.L
            ho *= U.L
            H1_10 *= U.L
            H1_3 *= U.L
            Hs *= U.L
            Hsi *= U.L
            Hmo *= U.L
            L *= U.L
            ' Rounding comes after scaling, so each value is rounded in the new units.
            If DoRound = True Then
                Hdesign = Math.Round(Hdesign, U.rL)
                H = Math.Round(H, U.rL)
                ho = Math.Round(ho, U.rL)
                H1_10 = Math.Round(H1_10, U.rL)
                H1_3 = Math.Round(H1_3, U.rL)
                Hs = Math.Round(Hs, U.rL)
                Hsi = Math.Round(Hsi, U.rL)
                Hmo = Math.Round(Hmo, U.rL)
                L = Math.Round(L, U.rL)
            End If
        End Sub
        ''' <summary>
        ''' Copies each instance field one by one into a new object; all fields are Integer, Double
        ''' or Boolean, so the copy shares no state with the source. A field added to the class has
        ''' to be added here too.
        ''' </summary>
        Public Function Clone() As WaveAnalysisSettings
            Dim tV As New WaveAnalysisSettings
            tV.DesignMethod = DesignMethod
            tV.DesignMethod_Seaward = DesignMethod_Seaward
            tV.LowWaveBaseAssumeUplift = LowWaveBaseAssumeUplift
            tV.LowWaveBaseUplift_UseLandwardValue = LowWaveBaseUplift_UseLandwardValue
            tV.BETA = BETA
            tV.Hdesign = Hdesign
            tV.Hdesign_Option = Hdesign_Option
            tV.Hs = Hs
            tV.H = H
            tV.ho = ho
            tV.H1_3 = H1_3
            tV.H1_10 = H1_10
            tV.Hsi = Hsi

            tV.k = k
            tV.Duration = Duration
            tV.Hmo = Hmo
            tV.Tp = Tp
            tV.T1_3 = T1_3
            tV.Tavg = Tavg
            tV.Tloc = Tloc
            tV.L = L
            tV.WaveLengthMethod = WaveLengthMethod
            tV.Side = Side
            tV.WaveType = WaveType
            tV.WaveTypeLeft = WaveTypeLeft
            tV.WaveTypeRight = WaveTypeRight
            tV.Goda_l1 = Goda_l1
            tV.Goda_l2 = Goda_l2
            tV.Goda_l3 = Goda_l3
            tV.BrokenTopOption = BrokenTopOption

            tV.RubbleMoundReductions = RubbleMoundReductions
            tV.UseLowWaveAdjustment = UseLowWaveAdjustment
            tV.lowWaveAdjust = lowWaveAdjust
            tV.Cr = Cr
            tV.EuroTopEquation = EuroTopEquation

            tV.InfluenceOfForeshore = InfluenceOfForeshore
            tV.Cp = Cp
            tV.ASCE7_RISK_CATEGORY = ASCE7_RISK_CATEGORY
            Clone = tV
        End Function
        ''' <summary>
        ''' Writes one WaveAnalysisSettings element tagged with ID, with one child per field;
        ''' numbers and Booleans become text through implicit conversion, which follows the current
        ''' culture's format, and ReadXML converts back the same way. The tag names must match the
        ''' Case labels in ReadXML.
        ''' </summary>
        Public Sub WriteToXml(ByRef w As Xml.XmlWriter, ByRef ID As String)
            w.WriteStartElement("WaveAnalysisSettings")
            w.WriteAttributeString("ID", ID)

            w.WriteElementString("DesignMethod", DesignMethod)
            w.WriteElementString("DesignMethod_Seaward", DesignMethod_Seaward)
            w.WriteElementString("LowWaveBaseAssumeUplift", LowWaveBaseAssumeUplift)
            w.WriteElementString("LowWaveBaseUplift_UseLandwardValue", LowWaveBaseUplift_UseLandwardValue)
            w.WriteElementString("BETA", BETA)
            w.WriteElementString("Hdesign", Hdesign)
            w.WriteElementString("Hdesign_Option", Hdesign_Option)


            w.WriteElementString("Hs", Hs)
            w.WriteElementString("Hsi", Hsi)


            w.WriteElementString("H", H)
            w.WriteElementString("ho", ho)
            w.WriteElementString("H1_3", H1_3)
            w.WriteElementString("H1_10", H1_10)
            w.WriteElementString("Hmo", Hmo)

            w.WriteElementString("k", k)
            w.WriteElementString("Duration", Duration)
            w.WriteElementString("Tp", Tp)
            w.WriteElementString("T1_3", T1_3)
            w.WriteElementString("Tavg", Tavg)
            w.WriteElementString("Tloc", Tloc)
            w.WriteElementString("L", L)
            w.WriteElementString("WaveLengthMethod", WaveLengthMethod)
            w.WriteElementString("Side", Side)

            w.WriteElementString("WaveType", WaveType)
            w.WriteElementString("WaveTypeLeft", WaveTypeLeft)
            w.WriteElementString("WaveTypeRight", WaveTypeRight)
            w.WriteElementString("Goda_l1", Goda_l1)
            w.WriteElementString("Goda_l2", Goda_l2)
            w.WriteElementString("Goda_l3", Goda_l3)
            w.WriteElementString("BrokenTopOption", BrokenTopOption)

            w.WriteElementString("RubbleMoundReductions", RubbleMoundReductions)
            w.WriteElementString("UseLowWaveAdjustment", UseLowWaveAdjustment)
            w.WriteElementString("lowWaveAdjust", lowWaveAdjust)
            w.WriteElementString("Cr", Cr)
            w.WriteElementString("EuroTopEquation", EuroTopEquation)
            ' The tag is spelled InfluenceOfForeShore, as ReadXML expects, and not as the field is
            ' spelled.
            w.WriteElementString("InfluenceOfForeShore", InfluenceOfForeshore)
            w.WriteElementString("Cp", Cp)
            w.WriteElementString("ASCE7_RISK_CATEGORY", ASCE7_RISK_CATEGORY)


            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Assigns each known child by tag name, converting InnerText implicitly to the field's
        ''' type. Unknown tags are skipped and missing tags leave the current values, so a partial
        ''' list keeps the defaults for the rest; text that does not convert throws out of this
        ''' method.
        ''' </summary>
        Public Sub ReadXML(ByRef x As Xml.XmlNodeList)
            For Each Y As Xml.XmlNode In x
                Select Case Y.LocalName
                    Case "DesignMethod"
                        DesignMethod = Y.InnerText
                    Case "DesignMethod_Seaward"
                        DesignMethod_Seaward = Y.InnerText
                    Case "LowWaveBaseAssumeUplift"
                        LowWaveBaseAssumeUplift = Y.InnerText
                    Case "LowWaveBaseUplift_UseLandwardValue"
                        LowWaveBaseUplift_UseLandwardValue = Y.InnerText
                    Case "BETA"
                        BETA = Y.InnerText
                    Case "Hdesign"
                        Hdesign = Y.InnerText
                    Case "Hdesign_Option"
                        Hdesign_Option = Y.InnerText
                    Case "Hs"
                        Hs = Y.InnerText
                    Case "Hsi"
                        Hsi = Y.InnerText
                    Case "H"
                        H = Y.InnerText
                    Case "ho"
                        ho = Y.InnerText
                    Case "H1_3"
                        H1_3 = Y.InnerText
                    Case "H1_10"
                        H1_10 = Y.InnerText
                    Case "k"
                        k = Y.InnerText
                    Case "Duration"
                        Duration = Y.InnerText
                    Case "Hmo"
                        Hmo = Y.InnerText
                    Case "Tp"
                        Tp = Y.InnerText
                    Case "T1_3"
                        T1_3 = Y.InnerText
                    Case "Tavg"
                        Tavg = Y.InnerText
                    Case "Tloc"
                        Tloc = Y.InnerText
                    Case "L"
                        L = Y.InnerText
                    Case "WaveLengthMethod"
                        WaveLengthMethod = Y.InnerText
                    Case "Side"
                        Side = Y.InnerText
                    Case "WaveType"
                        WaveType = Y.InnerText
                    Case "WaveTypeLeft"
                        WaveTypeLeft = Y.InnerText
                    Case "WaveTypeRight"
                        WaveTypeRight = Y.InnerText
                    Case "Goda_l1"
                        Goda_l1 = Y.InnerText
                    Case "Goda_l2"
                        Goda_l2 = Y.InnerText
                    Case "Goda_l3"
                        Goda_l3 = Y.InnerText
                    Case "BrokenTopOption"
                        BrokenTopOption = Y.InnerText
                    Case "RubbleMoundReductions"
                        RubbleMoundReductions = Y.InnerText
                    Case "UseLowWaveAdjustment"
                        UseLowWaveAdjustment = Y.InnerText
                    Case "lowWaveAdjust"
                        lowWaveAdjust = Y.InnerText
                    Case "Cr"
                        Cr = Y.InnerText
                    Case "EuroTopEquation"
                        EuroTopEquation = Y.InnerText
                    Case "InfluenceOfForeShore"
                        InfluenceOfForeshore = Y.InnerText
                    Case "Cp"
                        Cp = Y.InnerText
                    Case "ASCE7_RISK_CATEGORY"
                        ASCE7_RISK_CATEGORY = Y.InnerText
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Wraps the WriteToXml output in a WaveAnalysisOptions root that carries MyVersion and the
        ''' fixed ID STAGE, and returns the text; any exception yields an empty string.
        ''' </summary>
        Public Function WriteXMLstring() As String
            Dim s As New Text.StringBuilder
            Try
                Dim xs As New Xml.XmlWriterSettings
                xs.Indent = True
                xs.IndentChars = vbTab
                xs.Encoding = New System.Text.UTF8Encoding

                Dim myXMLwriter As Xml.XmlWriter = Xml.XmlWriter.Create(s, xs)

                myXMLwriter.WriteStartElement("WaveAnalysisOptions")
                myXMLwriter.WriteAttributeString("Version", MyVersion)
                WriteToXml(myXMLwriter, "STAGE")
                myXMLwriter.WriteEndElement()

                ' Flush and Close must run before s.ToString, or buffered output would be missing
                ' from the result.
                myXMLwriter.Flush()
                myXMLwriter.Close()
            Catch ex As Exception
                Return ""
            End Try
            Return s.ToString
        End Function
        ''' <summary>
        ''' Loads the text, finds the WaveAnalysisOptions root and hands the nodes of each
        ''' WaveAnalysisSettings child to ReadXML. It returns False on any exception, and by then
        ''' any fields already read keep their new values.
        ''' </summary>
        Public Function readXMLString(ByRef xml As String) As Boolean
            Try
                Dim sReader As System.IO.TextReader = New System.IO.StringReader(xml)
                Dim xMLreader As Xml.XmlReader = System.Xml.XmlReader.Create(sReader)
                Dim W As Xml.XmlNodeList
                Dim xDoc As New Xml.XmlDocument
                xDoc.Load(xMLreader)
                W = xDoc.SelectNodes("/WaveAnalysisOptions")
                For Each X As Xml.XmlNode In W
                    Select Case X.LocalName
                        Case "WaveAnalysisOptions"
                            For Each Y As Xml.XmlNode In X.ChildNodes
                                Select Case Y.LocalName
                                    Case "WaveAnalysisSettings"
                                        ReadXML(Y.ChildNodes)
                                End Select
                            Next
                    End Select
                Next
                xMLreader.Close()
            Catch ex As Exception
                Return False
            End Try
            Return True
        End Function
        ''' <summary>
        ''' Computes ho, the rise above still water that SetSainFlouValues and the Goda branch add
        ''' for the peak elevation. For Sainflou with Hinc 6.6, L 126.47 and d 10: pi * 43.56 /
        ''' 126.47 = 1.082, times cosh(0.497) = 1.126, gives 1.218; the Leidraad, CEM and simplified
        ''' group halve this to 0.609.
        ''' </summary>
        Public Function Return_ho(ByRef Method As Integer, ByRef Hinc As Double, ByRef d_water As Double, ByRef Hwave As Double, ByRef Lwave As Double, ByRef myxml As myXML_RESULT, ByRef d_water_front As Double) As Double
            Dim p1, p2, p3, p4 As Double
            Select Case Method
                Case DesignMethod_SainFlou
                    Return PI * (Hinc ^ 2) / (Lwave) * Math.Cosh(2 * PI * d_water / Lwave)
                Case DesignMethod_Leidraad_Kustwerken_2003, DesignMethod_CEM_2002, DesignMethod_SainFlou_Simplified
                    Return 0.5 * (PI * (Hinc ^ 2) / (Lwave)) * Math.Cosh(2 * PI * d_water / Lwave)
                Case DesignMethod_Miche
                    p1 = PI * (Hwave ^ 2) / (4 * Lwave)
                    ' The Miche factor uses Hwave rather than Hinc with the depth d_water; p3
                    ' multiplies in the coth of the same 2 * pi * d / L ratio.
                    p2 = 1 + ((3) / (4 * Mod_Math.sinh((2 * PI * d_water / Lwave)) ^ 2)) - (1 / (4 * (Math.Cosh(2 * PI * d_water / Lwave)) ^ 2))
                    p4 = 2 * PI * d_water / Lwave
                    p3 = Mod_Math.coth(p4)

                    Return p1 * p2 * p3
                ' The remaining methods, including the Goda methods, PROVERBS and Blackmore, use
                ' the depth passed as d_water_front, not d_water.
                Case Else ' Goda, otherwise use SF simplified
                    p1 = PI * (Hinc ^ 2) / Lwave
                    p4 = 2 * PI * d_water_front / Lwave
                    p2 = Mod_Math.coth(p4)
                    Return p1 * p2
            End Select
        End Function
        ''' <summary>
        ''' Seaward ho for the McConnell option; it has the same form as the Case Else of Return_ho,
        ''' evaluated at the front depth.
        ''' </summary>
        Public Function Return_ho_Sainflou_McConnell(ByRef Hinc As Double, ByRef Lwave As Double, ByRef d_water_Front As Double) As Double
            Dim p1, alp As Double
            p1 = PI * (Hinc ^ 2) / Lwave

            alp = (2 * PI * d_water_Front / Lwave)
            Return p1 * Mod_Math.coth(alp)
        End Function
        ''' <summary>
        ''' Returns ho plus one design wave for the Leidraad method and ho plus two design waves for
        ''' every other method.
        ''' </summary>
        Public Function Return_hp(ByRef Method As Integer, ByRef Hinc As Double, ByRef ho As Double) As Double
            Select Case Method
                Case DesignMethod_Leidraad_Kustwerken_2003
                    Return ho + Hinc
                Case Else
                    Return ho + 2 * Hinc
            End Select
        End Function
        ''' <summary>
        ''' Bottom pressure for the Sainflou family, each form dividing by cosh(2 * pi * d / L);
        ''' pg_water 10, Hlocal 3, d 10 and L 126.47 give 60 / 1.126 = 53.3 for Sainflou. Leidraad
        ''' uses Hinc once, CEM twice, and the simplified form uses Hwave once.
        ''' </summary>
        Public Function Return_po(ByRef Method As Integer, ByRef pg_water As Double, ByRef Hlocal As Double, ByRef Hinc As Double, ByRef d_water As Double, ByRef Hwave As Double, ByRef Lwave As Double) As Double
            Select Case Method
                Case DesignMethod_SainFlou
                    Return pg_water * 2 * Hlocal / Math.Cosh(2 * PI * d_water / Lwave)
                Case DesignMethod_Leidraad_Kustwerken_2003
                    Return pg_water * Hinc / Math.Cosh(2 * PI * d_water / Lwave)
                Case DesignMethod_CEM_2002
                    Return pg_water * 2 * Hinc / Math.Cosh(2 * PI * d_water / Lwave)
                Case DesignMethod_SainFlou_Simplified
                    Return pg_water * Hwave / Math.Cosh(2 * PI * d_water / Lwave)
            End Select
        End Function
        ''' <summary>
        ''' Top pressure, pg_water times (alpha_loc + ho).
        ''' </summary>
        Public Function SainFlou_p1(ByRef pg_water As Double, ByRef alpha_loc As Double, ByRef ho As Double) As Double
            Return pg_water * (alpha_loc + ho)
        End Function
        ''' <summary>
        ''' Peak pressure from the bottom pressure po: (po + pg * d)(Hd + ho) / (d + Hd + ho). With
        ''' po 53.3, pg 10, d 10, Hd 6.6 and ho 1.218, this is 153.3 * 7.818 / 17.818 = 67.3.
        ''' </summary>
        Public Function SainFlou_p1_Alt(ByRef pg_water As Double, ByRef Hd As Double, ByRef ho As Double, ByRef d_water As Double, ByRef po As Double) As Double
            Return ((po + pg_water * d_water) * (Hd + ho)) / (d_water + Hd + ho)
        End Function
        ''' <summary>
        ''' Pressure at the trough point of the lower wave, pg * (Hinc - ho), times 1.27 for
        ''' McConnell; Hinc 6.6, ho 1.218 and pg 10 give 53.8, or 68.4 with the factor. An ho above
        ''' Hinc makes it negative.
        ''' </summary>
        Public Function SainFlou_p3(ByRef pg_water As Double, ByRef ho As Double, ByRef Hinc As Double, ByRef Method As Integer) As Double
            Select Case Method
                Case DesignMethod_Seaward_SainFlouMcConnell
                    Return 1.27 * pg_water * (Hinc - ho)
                Case Else
                    Return pg_water * (Hinc - ho)
            End Select
        End Function
        ''' <summary>
        ''' Seaward base pressure: McConnell recomputes 1.27 * pg * Hinc / cosh(2 * pi * d / L);
        ''' otherwise the landward po is returned unchanged.
        ''' </summary>
        Public Function SailFlou_p2bot_seaward(ByRef pg_water As Double, ByRef po As Double, ByRef Hinc As Double, ByRef d_water As Double, ByRef Lwave As Double, ByRef Method As Integer) As Double
            Select Case Method
                Case DesignMethod_Seaward_SainFlouMcConnell
                    Return 1.27 * pg_water * Hinc / Math.Cosh(2 * PI * d_water / Lwave)
                Case Else
                    Return po
            End Select
        End Function
        ''' <summary>
        ''' Height above still water reached by the Goda profile, 0.75(1 + cos beta) lambda1 Hd;
        ''' beta 0, lambda1 1 and Hd 6.6 give 9.9.
        ''' </summary>
        Public Function Goda_nStar(ByRef Brad As Double, ByRef Lamda1 As Double, ByRef Hd As Double) As Double
            Return 0.75 * (1 + Math.Cos(Brad)) * Lamda1 * Hd
        End Function
        ''' <summary>
        ''' First Goda coefficient, 0.6 + 0.5 * (x / Mod_Math.sinh(x))^2 with x = 4 * pi * h / L,
        ''' evaluated at the depth the caller passes.
        ''' </summary>
        Public Function Goda_a1(ByRef h_front As Double, ByRef Ld As Double) As Double
            Dim p1, p2, p3 As Double
            p1 = 0.6
            p2 = 0.5
            p3 = 4 * PI * h_front / Ld

            Return p1 + p2 * (p3 / Mod_Math.sinh(4 * PI * h_front / Ld)) ^ 2
        End Function
        ''' <summary>
        ''' Takes the smaller of the depth-based term ((hb - d) / (3hb))(Hd / d)^2 and 2d / Hd; with
        ''' hb 12, Hd 6.6 and d 8, that is 0.0756 against 2.42, so 0.0756.
        ''' </summary>
        Public Function Goda_a2(ByRef hb As Double, ByRef Hd As Double, ByRef d_front As Double) As Double
            Dim ph, pw As Double
            ph = ((hb - d_front) / (3 * hb)) * (Hd / d_front) ^ 2
            pw = 2 * d_front / Hd
            Return Math.Min(ph, pw)
        End Function
        ''' <summary>
        ''' 1 - (h' / h)(1 - 1 / cosh(2 * pi * h / L)); h 10, h' 8 and L 126.47 give 1 - 0.8 * 0.112
        ''' = 0.911, which the Goda branch uses as the ratio of bottom pressure to peak pressure.
        ''' </summary>
        Public Function Goda_a3(ByRef h_front As Double, ByRef h_prime As Double, ByRef Ld As Double) As Double
            Return 1 - ((h_prime / h_front) * (1 - 1 / Math.Cosh(2 * PI * h_front / Ld)))
        End Function
        ''' <summary>
        ''' Fraction of the profile above the crest hc: 1 - hc / nStar when nStar exceeds hc, else
        ''' 0; nStar 9.9 and hc 3 give 0.697.
        ''' </summary>
        Public Function Goda_a4(ByRef nStar As Double, ByRef hc As Double) As Double
            If nStar > hc Then
                Return (1 - (hc / nStar))
            Else
                Return 0
            End If
        End Function
        ''' <summary>
        ''' Peak Goda pressure 0.5(1 + cos b)(l1 * a1 + l2 * a* * cos^2 b) * pg * Hd; with b = 0
        ''' this reduces to (l1 * a1 + l2 * a*) * pg * Hd.
        ''' </summary>
        Public Function Goda_p1(ByRef BETArad As Double, ByRef LAMDA1 As Double, ByRef a1 As Double, ByRef LAMDA2 As Double, ByRef a_star As Double, ByRef Hd As Double, ByRef pg_water As Double) As Double
            Return 0.5 * (1 + Math.Cos(BETArad)) * (LAMDA1 * a1 + LAMDA2 * a_star * (Math.Cos(BETArad) ^ 2)) * pg_water * Hd
        End Function
        ''' <summary>
        ''' Gives Hwave / d while the wave is at most twice the depth, and is capped at 2 beyond
        ''' that; H 4 with d 3 gives 1.33, and H 7 with d 3 gives 2.
        ''' </summary>
        Public Function Takahashi_alpha_i0(ByRef Hwave As Double, ByRef d_front As Double) As Double
            If Hwave <= (2 * d_front) Then
                Return Hwave / d_front
            Else
                Return 2
            End If
        End Function
        ''' <summary>
        ''' Uses cos(d2) / cosh(d1) when d2 is zero or negative, and otherwise 1 / (cosh d1 *
        ''' sqrt(cosh d2)).
        ''' </summary>
        Public Function Takahash_alpha_i1(ByRef d2 As Double, ByRef d1 As Double) As Double
            If d2 <= 0 Then
                Return Math.Cos(d2) / (Math.Cosh(d1))
            Else
                Return 1 / (Math.Cosh(d1) * Math.Cosh(d2) ^ (1 / 2))
            End If
        End Function
        ''' <summary>
        ''' Piecewise slope, 20 * d11 at or below zero and 15 * d11 above; -0.1 gives -2 and 0.1
        ''' gives 1.5.
        ''' </summary>
        Public Function Takahashi_d1(ByRef d11 As Double) As Double
            If d11 <= 0 Then
                Return 20 * d11
            Else
                Return 15 * d11
            End If
        End Function
        ''' <summary>
        ''' Returns 3 * d22 above zero and 4.9 * d22 at or below zero.
        ''' </summary>
        Public Function Takahashi_d2(ByRef d22 As Double) As Double
            If d22 > 0 Then
                Return 3 * d22
            Else
                Return 4.9 * d22
            End If
        End Function
        ''' <summary>
        ''' Linear mix of a berm-to-wavelength ratio and a relative depth, each offset by a
        ''' constant; Takahashi_d22 uses the same two terms with the weights swapped and the first
        ''' one negated.
        ''' </summary>
        Public Function Takahashi_d11(ByRef Bm As Double, ByRef Lwave As Double, ByRef h_far As Double, ByRef d_front As Double) As Double
            Return 0.93 * (Bm / Lwave - 0.12) + 0.36 * ((h_far - d_front) / h_far - 0.6)
        End Function
        Public Function Takahashi_d22(ByRef Bm As Double, ByRef Lwave As Double, ByRef h_far As Double, ByRef d_front As Double) As Double
            Return -0.36 * (Bm / Lwave - 0.12) + 0.93 * ((h_far - d_front) / h_far - 0.6)
        End Function
        ''' <summary>
        ''' Returns L for the user option, otherwise the deep-water length g * T^2 / (2 * pi), with
        ''' g in feet for US projects; Tp 9 in metric gives 9.81 * 81 / 6.283 = 126.5. An option
        ''' outside 0 to 4 leaves the period at 0 and returns 0.
        ''' </summary>
        Public Function ReturnWaveLength(ByRef MyType As Integer, ByRef MyI As MODprojectInfo.ProjectInformation) As Double

            Dim TPeriod As Double
            Dim g As Double = 9.81
            If MyI.UnitSystem = eUNIT_SYSTEM.US Then g = g * 3.280839895013123

            Select Case MyType
                Case WaveLengthMethod_User
                    Return L
                Case WaveLengthMethod_T1_3
                    TPeriod = T1_3
                Case WaveLengthMethod_Tavg
                    TPeriod = Tavg
                Case WaveLengthMethod_Tpeak
                    TPeriod = Tp
                Case WaveLengthMethod_Tloc
                    TPeriod = Tloc
            End Select
            Return g * (TPeriod ^ 2) / (2 * PI)
        End Function
        ''' <summary>
        ''' Entry point for stage MyN of staging Windex: decides which sides are wetted, records the
        ''' overtopping rate in Wres.q_overtop, then writes wave pressures for each active side into
        ''' Wres.uWaveL/uWaveR and base pressures into pu_wave_baseL/R.
        ''' </summary>
        Public Sub CalculateWavePressures(ByRef MyN As Integer, ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef Windex As Integer, ByRef MyXML As MOD_XmlResults.myXML_RESULT, ByRef Wres As MOD_WallTemplate.WallResults, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            If EnableQuayModule = False Then
                Exit Sub
            End If


            Dim J As MOD_StageClass.Stage
            J = DS.Staging(Windex).S(MyN)
            Dim ELST, ELSB, ELW, ELWL, ELWR As Double
            Dim AboveTop As Double = 0

            ' Surface elevations at the wall, ELST on the left and ELSB on the right.
            ELST = J.GetSurfaceELleft
            ELSB = J.GetSurfaceELright
            ' The wall top does not stand above both surfaces, so there is nothing to load.
            If J.WallTopActive <= Math.Min(ELSB, ELST) Then
                Exit Sub
            End If

            ELW = 0

            ' Fills ELWL and ELWR at the wall's x position.
            J.GetLeftRightWaterElev(ELWL, ELWR, DS.Staging(Windex).MyWall.X)

            Dim LeftActive As Boolean = False
            Dim RightActive As Boolean = False


            ' A side is wetted when its water stands above the surface at the wall or above the
            ' far end node of that side's surface; AboveTop is 0 here, so only the elevations
            ' count.
            If ELWL + AboveTop > ELST Then
                LeftActive = True
            Else
                If ELWL > J.SurfaceL(0).Y Then
                    LeftActive = True
                End If
            End If

            If ELWR + AboveTop > ELSB Then
                RightActive = True
            Else
                If ELWR > J.SurfaceR(J.SurfaceR.GetUpperBound(0)).Y Then
                    RightActive = True
                End If
            End If
            ' 01.22.20 addition to calculate overtopping flow rate.
            Try

                Dim EL_TRANSISITION_MARKER, ELSURF As Double
                Dim WaveSide As Integer

                ' WaveSide -1 means left and 1 means right; when both sides are wet, the left side
                ' is the overtopping front only if WaterTypeDirectionLeft gives the higher wave.
                WaveSide = 1
                If LeftActive = True And RightActive = False Then
                    ELSURF = ELWL
                    EL_TRANSISITION_MARKER = ELST
                    WaveSide = -1
                End If
                If LeftActive = False And RightActive = True Then
                    ELSURF = ELWR
                    EL_TRANSISITION_MARKER = ELSB
                    WaveSide = 1
                End If
                If LeftActive = True And RightActive = True Then
                    If WaterTypeDirectionLeft(J) > 0 Then
                        ELSURF = ELWL
                        EL_TRANSISITION_MARKER = ELST
                        WaveSide = -1
                    Else
                        ELSURF = ELWR
                        EL_TRANSISITION_MARKER = ELSB
                        WaveSide = 1
                    End If
                End If

                ' Any exception in the overtopping calculation is stored as -1, so the pressure
                ' calculation still runs.
                Wres.q_overtop(MyN) = OvertopFlowRate(MyN, DS, Windex, ELSURF, EL_TRANSISITION_MARKER, MyXML, WaveSide, Wres.overTopEQ(MyN), P3)
            Catch ex As Exception
                Wres.q_overtop(MyN) = -1
            End Try



            Dim MYwater As Integer

            Dim ELTOP, ELMAX, ELBOT, pmax, pbase, E3, PUBASE, bp As Double
            Dim p3_lowWave, PUBASE_SEAWARD As Double
            If LeftActive = True Then
                MYwater = WaterTypeDirectionLeft(J)
                If MYwater <> 0 Then
                    ' bp receives the seaward bottom pressure; the -1 argument tells the generator
                    ' the water is on the left.
                    GenerateWavePressureBaseValues(MyN, DS, Windex, ELWL, ELST, MyXML, -1, ELTOP, ELMAX, ELBOT, pmax, pbase, p3_lowWave, E3, DesignMethod, bp, PUBASE, PUBASE_SEAWARD, P3)
                    Select Case MYwater
                        ' Lower wave: pressure goes from 0 at the water level to -p3 at E3 and to
                        ' -bp at the base, all with negated values.
                        Case -1
                            ApplyWavePressuresLeft(MyN, Wres, ELWL, E3, ELBOT, -p3_lowWave, -bp)

                            If LowWaveBaseAssumeUplift = False Then
                                ' The sign flip happens only when uplift is not assumed.
                                PUBASE_SEAWARD = PUBASE_SEAWARD * -1
                            End If

                            Wres.pu_wave_baseL(MyN) = PUBASE_SEAWARD
                        Case 1
                            ' Higher wave: 0 at ELTOP, pmax at ELMAX and pbase at ELBOT.
                            ApplyWavePressuresLeft(MyN, Wres, ELTOP, ELMAX, ELBOT, pmax, pbase)
                            Wres.pu_wave_baseL(MyN) = PUBASE
                    End Select
                End If
            End If
            If RightActive = True Then

                MYwater = WaterTypeDirectionRight(J)
                ' Nothing equals 0 for an Integer, so a right side with no wave profile ends the
                ' routine here.
                If MYwater = Nothing Then
                    Exit Sub
                End If
                Dim ELTOP2, ELMAX2, ELBOT2, pmax2, pbase2, E3_2, PUBASE2 As Double
                Dim pu_base_seaward_2, p3_lowWave2, PUBASE_SEAWARD2 As Double
                GenerateWavePressureBaseValues(MyN, DS, Windex, ELWR, ELSB, MyXML, 1, ELTOP2, ELMAX2, ELBOT2, pmax2, pbase2, p3_lowWave2, E3_2, DesignMethod, pu_base_seaward_2, PUBASE2, PUBASE_SEAWARD2, P3)
                Select Case MYwater
                    Case -1
                        ApplyWavePressuresRight(MyN, Wres, ELWR, E3_2, ELBOT2, -p3_lowWave2, -pu_base_seaward_2)

                        If LowWaveBaseAssumeUplift = False Then
                            PUBASE_SEAWARD2 = PUBASE_SEAWARD2 * -1
                        End If
                        Wres.pu_wave_baseR(MyN) = PUBASE_SEAWARD2
                    Case 1
                        ApplyWavePressuresRight(MyN, Wres, ELTOP2, ELMAX2, ELBOT2, pmax2, pbase2)
                        Wres.pu_wave_baseR(MyN) = PUBASE2
                End Select
            End If

        End Sub
        ''' <summary>
        ''' Returns -1 for the lower profile, 1 for the higher one, and 0 for no load on the left;
        ''' in Auto, a positive ST.DR_Side puts the lower profile on the left and the higher one on
        ''' the right. Unmatched wave types return the initial 0.
        ''' </summary>
        Public Function WaterTypeDirectionLeft(ByRef ST As MOD_StageClass.Stage) As Integer
            WaterTypeDirectionLeft = 0
            Dim MYWAVETYPE As Integer
            Select Case Side
                Case Side_Auto
                    If ST.DR_Side > 0 Then
                        Return -1
                    Else
                        Return 1
                    End If
                Case Side_Left
                    Select Case WaveType
                        Case WaveType_Lower
                            Return -1
                        Case WaveType_Higher
                            Return 1
                    End Select
                Case Side_Right
                    ' right side is used only in this state
                    Return 0
                Case Side_Both
                    MYWAVETYPE = WaveTypeLeft
                    Select Case MYWAVETYPE
                        Case WaveType_Lower
                            Return -1
                        Case WaveType_Higher
                            Return 1
                    End Select
            End Select
        End Function
        ''' <summary>
        ''' Mirror of WaterTypeDirectionLeft: in Auto, a positive DR_Side gives this side the higher
        ''' profile, and Side_Left returns 0.
        ''' </summary>
        Public Function WaterTypeDirectionRight(ST As MOD_StageClass.Stage) As Integer
            Dim MYWAVETYPE As Integer
            WaterTypeDirectionRight = 0
            Select Case Side
                Case Side_Auto
                    If ST.DR_Side > 0 Then
                        Return 1
                    Else
                        Return -1
                    End If
                Case Side_Left
                    'left only
                    Return 0
                Case Side_Right
                    MYWAVETYPE = WaveType
                    Select Case MYWAVETYPE
                        Case WaveType_Lower
                            Return -1
                        Case WaveType_Higher
                            Return 1
                    End Select
                Case Side_Both
                    MYWAVETYPE = WaveTypeRight
                    Select Case MYWAVETYPE
                        Case WaveType_Lower
                            Return -1
                        Case WaveType_Higher
                            Return 1
                    End Select
            End Select
        End Function
        ''' <summary>
        ''' Fills the ByRef profile outputs for one side: the elevations EL_TOP, EL_MAX, EL_3 and
        ''' ELBOT, the pressures p1_max, p2_bot, p3_lowWave and p2_seaward, and the base pressures
        ''' pu_base and pu_base_seaward. Method 0 exits with every output untouched.
        ''' </summary>
        Public Sub GenerateWavePressureBaseValues(ByRef MyN As Integer, ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef Windex As Integer, ByRef ELW As Double, ByRef EL_SUR As Double, ByRef MyXML As MOD_XmlResults.myXML_RESULT, ByRef SIDE As Integer, ByRef EL_TOP As Double, ByRef EL_MAX As Double, ByRef ELBOT As Double, ByRef p1_max As Double, ByRef p2_bot As Double, ByRef p3_lowWave As Double, ByRef EL_3 As Double, MyDesignMethod As Integer, ByRef p2_seaward As Double, ByRef pu_base As Double, ByRef pu_base_seaward As Double, ByRef P3 As MOD_3D_Project.Project3D_Deep)
            If MyDesignMethod = 0 Then
                Exit Sub
            End If
            Dim StA As MOD_StageClass.Stage
            StA = DS.Staging(Windex).S(MyN)

            ' ELBOT is the active wall bottom only for an RT wall; otherwise it is the surface
            ' elevation passed in.
            ELBOT = StA.WallBottomActive

            If DS.Staging(Windex).MyWall.UseRT_Wall = False Then
                ELBOT = EL_SUR
            End If

            Dim ELTOP As Double = StA.WallTopActive


            ' Depth of water over ELBOT, used as d by most branches.
            Dim aboveTOP As Double = ELW - ELBOT
            ' Multiplier handed to the helpers as pg_water: the stage 0 water g scaled by the
            ' project's ConvG.
            Dim g As Double = DS.Staging(0).Water.g * DS.ProjectInfo.ConvG
            Dim BRAD As Double = RAD(BETA)
            Dim Lwave As Double = ReturnWaveLength(WaveLengthMethod, DS.ProjectInfo)

            Dim SeaWaveMethod As Integer = DesignMethod_Seaward
            ' PROVERBS first resolves to a concrete method and forces the McConnell seaward
            ' option; a negative pick shows a warning and then falls to the Case Else branch.
            If MyDesignMethod = DesignMethod_PROVERBS Then
                MyDesignMethod = PROVERBS_METHOD(MyN, DS, Windex, ELW, EL_SUR, MyXML, SIDE, P3)
                SeaWaveMethod = DesignMethod_Seaward_SainFlouMcConnell  ' sainflou
                If MyDesignMethod < 0 Then
                    MsgBox("Wave methods/conditions not applicable", , MyProgName & ":  Warning")
                End If
            End If

            Select Case MyDesignMethod
                Case DesignMethod_Goda, DesignMethod_ModifiedGoda
                    Dim Hd As Double = Return_Hinc()
                    Dim L_1, L_2, L_3 As Double
                    L_1 = Goda_l1
                    L_2 = Goda_l2
                    L_3 = Goda_l3
                    Dim S_star As Double = Goda_nStar(BRAD, L_1, Hd)
                    Dim p As Double
                    Dim h_front As Double
                    ' The seaward reference point lies 2.5 wave lengths from the wall, clamped to
                    ' the surface end, and the far point lies a further 5 * Hs out.
                    Dim BFOR_SFac As Double = 2.5
                    Dim h_far_FAC As Double = 5
                    Dim h_far As Double
                    Dim ELWLi As Double = ELW - EL_SUR
                    Dim d_front_bots As Double = aboveTOP

                    Dim da As Double
                    ' With water on the left, the point moves toward smaller x and stops at the
                    ' first left node; with water on the right, it starts at the first right node
                    ' and stops at GetRightXLimit.
                    If SIDE = -1 Then
                        ' water to left
                        p = DS.Staging(Windex).MyWall.X
                        h_far = p
                        p -= BFOR_SFac * Lwave
                        p = Math.Max(p, StA.SurfaceL(0).X)
                        h_far = p - h_far_FAC * Hs
                    Else
                        p = StA.SurfaceR(0).X
                        h_far = p
                        p += BFOR_SFac * Lwave
                        p = Math.Min(p, StA.GetRightXLimit)

                        h_far = p + h_far_FAC * Hs
                    End If
                    da = Y_Surface(MyN, p, DS, P3)
                    Dim d_front As Double = aboveTOP
                    ' Depth at the reference point; it replaces the aboveTOP value assigned on the
                    ' line above.
                    d_front = ELW - da
                    Dim y_far As Double = Y_Surface(MyN, h_far, DS, P3)

                    Dim h_far_bot As Double = ELW - y_far
                    ' Rubble mound case: the water is below the surface at the wall but above the
                    ' seabed at the reference point.
                    If EL_SUR > ELW And ELW > da Then
                        ' rubble mount conditions
                        Select Case RubbleMoundReductions
                            Case RubbleMount_Takasashi_1990
                                L_1 = RoubleMount_Lamda1_Takahashi(Hd, d_front)
                                L_3 = Goda_l1
                                L_2 = RoubleMount_Lamda2_Takahashi()
                        End Select
                    End If
                    Dim a_star, a_2, a_3, a_4 As Double
                    ' a_star comes from the far depth, a_2 from d_front with the surface depth
                    ' ELWLi, and a_3 from the far depth against the depth over ELBOT.
                    a_star = Goda_a1(h_far_bot, Lwave)
                    a_2 = Goda_a2(d_front, Hd, ELWLi)
                    a_3 = Goda_a3(h_far_bot, d_front_bots, Lwave)
                    ' Plain Goda uses a_2 as the impact coefficient; the modified form may raise
                    ' it.
                    a_4 = a_2


                    If MyDesignMethod = DesignMethod_ModifiedGoda Then
                        ' Takahashi_d11 and Takahashi_d22 receive d_front as h_far and aboveTOP as
                        ' d_front, and alp4 combines alpi1 with alpi0 computed from Hd.
                        Dim BERMWIDTH As Double = Return_BermWidthTop(StA, SIDE)
                        Dim alpi0 As Double = Takahashi_alpha_i0(Hd, aboveTOP)
                        Dim d11, d1, d22, d2, alpi1, alp4 As Double
                        d11 = Takahashi_d11(BERMWIDTH, Lwave, d_front, aboveTOP)
                        d1 = Takahashi_d1(d11)
                        d22 = Takahashi_d22(BERMWIDTH, Lwave, d_front, aboveTOP)
                        d2 = Takahashi_d2(d22)
                        Dim alpi02 As Double = Takahashi_alpha_i0(d_front, aboveTOP)
                        alpi1 = Takahash_alpha_i1(d2, d1)

                        alp4 = alpi1 * alpi0
                        ' a_4 is never below a_2.
                        a_4 = Math.Max(a_2, alp4)

                    End If
                    p1_max = Goda_p1(BRAD, L_1, a_star, L_2, a_4, Hd, g)
                    ' The bottom pressure is the peak scaled by a_3; a_3 0.911 with p1 100 gives
                    ' 91.1.
                    p2_bot = a_3 * p1_max

                    ' Ho_wave uses the DesignMethod field, so for Goda and PROVERBS it comes from
                    ' the Case Else of Return_ho at depth aboveTOP.
                    Dim Ho_wave As Double = Return_ho(DesignMethod, Hd, d_front, H, Lwave, MyXML, aboveTOP)
                    p3_lowWave = SainFlou_p3(g, Ho_wave, Hd, SeaWaveMethod)


                    p2_seaward = SailFlou_p2bot_seaward(g, p2_bot, Hd, aboveTOP, Lwave, SeaWaveMethod)

                    ' The profile is zero at ELW + S_star and peaks at ELW + Ho_wave; for the
                    ' lower wave, EL_3 lies Hd below that peak.
                    EL_TOP = ELW + S_star

                    EL_MAX = ELW + Ho_wave
                    EL_3 = (ELW - Hd) + Ho_wave
                    ' Base uplift uses L_3, which the rubble mound case sets to Goda_l1.
                    pu_base = 0.5 * (1 + Math.Cos(BRAD)) * L_3 * a_star * a_3 * g * Hd
                    pu_base_seaward = p2_seaward
                Case DesignMethod_Allsop
                    ' Allsop first fills every Sainflou output, then overwrites the peak, the
                    ' elevations and the landward base with its own values; p3_lowWave, EL_3 and
                    ' p2_seaward keep the Sainflou numbers.
                    SetSainFlouValues(g, StA, DS, MyN, Windex, Lwave, ELW, aboveTOP, EL_TOP, EL_MAX, ELBOT, p1_max, p2_bot, p3_lowWave, EL_3, MyXML, SeaWaveMethod, p2_seaward, P3, SIDE)
                    Dim SLOPE As Double
                    ' Slope of the outermost surface segment on the water side: the first two left
                    ' nodes, or the last two right nodes with GetRightXLimit as the end of the
                    ' run.
                    If SIDE <= 0 Then
                        SLOPE = Math.Abs(StA.SurfaceL(1).Y - StA.SurfaceL(0).Y) / (StA.SurfaceL(1).X - StA.SurfaceL(0).X)
                    Else
                        SLOPE = Math.Abs(StA.SurfaceR(StA.SurfaceR.GetUpperBound(0)).Y - StA.SurfaceR(StA.SurfaceR.GetUpperBound(0) - 1).Y) / (StA.GetRightXLimit - StA.SurfaceR(StA.SurfaceR.GetUpperBound(0) - 1).X)
                    End If
                    Dim Qwh As Double = Qwh_Allsop(SLOPE, g, Hsi, aboveTOP)

                    Dim Hdes As Double = Return_Hinc()
                    Dim Sm As Double = Goda_nStar(BRAD, Goda_l1, Hdes)
                    ' Spreads the total Qwh over 0.5 * Sm + 0.725 * d; Qwh 1000, Sm 9.9 and d 4
                    ' give 1000 / 7.85 = 127.4, and p2_bot is 0.45 of that, 57.3.
                    p1_max = Qwh / (0.5 * Sm + 0.725 * aboveTOP)
                    EL_TOP = ELW + Sm
                    EL_MAX = ELW
                    p2_bot = 0.45 * p1_max
                    pu_base = p2_bot
                    pu_base_seaward = p2_seaward
                Case DesignMethod_Cuomo_2010
                    SetSainFlouValues(g, StA, DS, MyN, Windex, Lwave, ELW, aboveTOP, EL_TOP, EL_MAX, ELBOT, p1_max, p2_bot, p3_lowWave, EL_3, MyXML, SeaWaveMethod, p2_seaward, P3, SIDE)
                    ' The Cuomo equations apply only for 0.5 < d < 1.3 and 2 < Tavg < 3.7; outside
                    ' these ranges the routine returns with the Sainflou values and skips the base
                    ' adjustments below.
                    If aboveTOP >= 1.3 Or aboveTOP <= 0.5 Then
                        Exit Sub
                    End If
                    If Tavg <= 2 Or Tavg >= 3.7 Then
                        Exit Sub
                    End If
                    ' Phi uses the field L and Hmo directly, not Lwave.
                    Dim Phi As Double = (L / (2 * PI) * Math.Atan(Hmo / (0.14 * L)))
                    Dim Qwh As Double = Qwh_Cuomo_2010(g, Phi, aboveTOP, Hmo, L, Cr)
                    ' Equal to 0.78 * Hmo + 0.34 * d; Hmo 0.7 and d 1 give 0.886.
                    Dim DeltaP As Double = aboveTOP * (0.78 * Hmo / aboveTOP + 0.34)
                    Dim DD As Double = 1.5 * Hmo
                    Dim hh As Object = DeltaP * Qwh
                    p2_bot = Hmo * g

                    ' p1_max is passed as the last argument of TrapezoidalLoadCalc.loadReturn; the
                    ' profile then peaks at ELW + 0.2 * Hmo and ends at ELW + 1.5 * Hmo.
                    TrapezoidalLoadCalc.loadReturn(DeltaP, Hmo, Qwh, hh, aboveTOP + 0.2 * Hmo, DD, p1_max)

                    EL_TOP = ELW + DD
                    EL_MAX = ELW + 0.2 * Hmo
                    pu_base = p2_bot
                Case DesignMethod_ASCE_7_16
                    ' ASCE profile from ELW + 1.2d down to ELW, with peak (1.2 + Cp) * d * g and
                    ' bottom 1.2 * d * g; category index 1 (Cp 2.8) with d 3 gives 12g and 3.6g.
                    EL_TOP = ELW + 1.2 * aboveTOP
                    EL_MAX = ELW
                    Dim cpASCE As Double = ReturnCP_ASCE7()
                    p1_max = (1.2 + cpASCE) * aboveTOP * g
                    p2_bot = 1.2 * aboveTOP * g
                    pu_base = p2_bot
                Case Else
                    ' Sainflou and its simplified form, Leidraad, CEM, Miche, Blackmore, Camfield
                    ' and a failed PROVERBS pick all land here.
                    SetSainFlouValues(g, StA, DS, MyN, Windex, Lwave, ELW, aboveTOP, EL_TOP, EL_MAX, ELBOT, p1_max, p2_bot, p3_lowWave, EL_3, MyXML, SeaWaveMethod, p2_seaward, P3, SIDE)
                    pu_base = p2_bot
                    pu_base_seaward = p2_seaward
            End Select

            ' The override runs before the scaling below, so with both options set the result is
            ' lowWaveAdjust * p2_bot.
            If LowWaveBaseUplift_UseLandwardValue = True Then

                pu_base_seaward = p2_bot
            End If

            If UseLowWaveAdjustment = True Then
                pu_base_seaward = pu_base_seaward * lowWaveAdjust
            End If

        End Sub
        ''' <summary>
        ''' Sainflou-family profile: finds the depth 2.5 wave lengths seaward, computes ho there and
        ''' po at the wall depth, then derives the peak, the seaward values and the three
        ''' elevations. All outputs are written at the end.
        ''' </summary>
        Public Sub SetSainFlouValues(ByRef pg_water As Double, ByRef ST As MOD_StageClass.Stage, ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef MyN As Integer, ByRef Windex As Integer, ByRef Lwave As Double, ByRef ELW As Double, ByRef d_water As Double, ByRef EL_TOP As Double, ByRef EL_MAX As Double, ByRef ELBOT As Double, ByRef p1_max As Double, ByRef p2_bot As Double, ByRef p3_lowWave As Double, ByRef EL_3 As Double, ByRef MyXML As MOD_XmlResults.myXML_RESULT, Method_Seaward As Integer, ByRef p2_bot_seaward As Double, ByRef P3 As MOD_3D_Project.Project3D_Deep, ByRef MySide As Integer)
            Dim Hinc As Double = Return_Hinc()
            Dim Hwave As Double = H
            Dim ho, po As Double

            Dim d_far As Double

            Dim BFOR_SFac As Double = 2.5
            If MySide = -1 Then
                d_far = DS.Staging(Windex).MyWall.X
                d_far = d_far - BFOR_SFac * Lwave
                d_far = Math.Max(d_far, ST.SurfaceL(0).X)
            Else
                d_far = ST.SurfaceR(0).X
                d_far = d_far + BFOR_SFac * Lwave
                d_far = Math.Min(d_far, ST.GetRightXLimit)
            End If
            Dim EL_far As Double = Y_Surface(MyN, d_far, DS, P3)

            Dim d_water_far As Double = d_water

            d_water_far = ELW - EL_far

            Dim h_far As Double = Return_Hinc() / 2

            ' ho uses the far depth and Hinc, except for Case Else methods, which read d_water at
            ' the wall.
            ho = Return_ho(DesignMethod, Hinc, d_water_far, Hwave, Lwave, MyXML, d_water)

            po = Return_po(DesignMethod, pg_water, Hwave, Hinc, d_water, Hwave, Lwave)

            Dim p1 As Double

            Dim pbot As Double
            ' The Leidraad peak is pg * (ho + Hinc); every other method uses SainFlou_p1_Alt with
            ' po.
            Select Case DesignMethod
                Case DesignMethod_Leidraad_Kustwerken_2003
                    pbot = pg_water * (ho + Hinc)
                    p1 = pbot

                Case DesignMethod_CEM_2002
                    p1 = SainFlou_p1_Alt(pg_water, Hinc, ho, d_water, po)
                Case Else
                    p1 = SainFlou_p1_Alt(pg_water, Hinc, ho, d_water, po)
            End Select
            ' The seaward ho differs from the landward one only with the McConnell option, which
            ' evaluates it at the wall depth.
            Dim ho_seaward As Double = ho
            Select Case Method_Seaward
                Case DesignMethod_Seaward_SainFlouMcConnell
                    ho_seaward = Return_ho_Sainflou_McConnell(Hinc, Lwave, d_water)
            End Select
            Dim p3_value As Double = SainFlou_p3(pg_water, ho_seaward, Hinc, Method_Seaward)


            p1_max = p1
            p2_bot = po
            p2_bot_seaward = SailFlou_p2bot_seaward(pg_water, po, Hinc, d_water, Lwave, Method_Seaward)
            ' Profile zero at ELW + Hinc + ho, peak at ELW + ho, and the lower-wave point Hinc
            ' below the peak; Hinc 6.6 and ho 1.218 put the top 7.818 above ELW.
            EL_TOP = ELW + Hinc + ho
            EL_MAX = ELW + ho
            EL_3 = (ELW + ho) - Hinc
            p3_lowWave = p3_value
        End Sub
        ''' <summary>
        ''' Design wave height for the current option: option 1 with Hs 3 gives 6.6, option 2 with
        ''' H1_3 2 gives 3.6, and any option outside 1 to 3 returns Hdesign.
        ''' </summary>
        Public Function Return_Hinc() As Double
            ' sub returns the maximum height of the design wave
            Select Case Hdesign_Option
                Case Hdesign_Leidraad
                    Return 2.2 * Hs
                Case Hdesign_Goda
                    Return 1.8 * H1_3
                Case Hdesign_Hs
                    Return Hs
                Case Else
                    Return Hdesign
            End Select
        End Function
        ''' <summary>
        ''' Width of the level top next to the wall: scans away from the wall's end node and stops
        ''' at the first node lower than that end, returning the run of nodes before it. Right nodes
        ''' at X 0, 5, 10, 15 with Y 2, 2, 2, -5 give 10; with no lower node, the result is the
        ''' whole surface span.
        ''' </summary>
        Public Function Return_BermWidthTop(ByRef ST As MOD_StageClass.Stage, ByRef MySide As Integer) As Double
            ' function will assume the bottom point of the surface is the berm top.
            ' this assumptions is used for this function and modified breaking menu.
            Dim BSL, BSR, ELW, ELB, Xtoe, d_water As Double
            Select Case MySide
                Case -1
                    Dim TOPnode As Integer = ST.SurfaceL.GetUpperBound(0)
                    Dim BottomELLIM As Double = ST.SurfaceL(TOPnode).Y
                    BSL = ST.SurfaceL(TOPnode).X - ST.SurfaceL(0).X
                    ' Walks from the node beside the wall toward the far end; I + 1 is the last
                    ' node still at the reference elevation.
                    For I = ST.SurfaceL.GetUpperBound(0) - 1 To 0 Step -1
                        If ST.SurfaceL(I).Y < BottomELLIM Then
                            BSL = ST.SurfaceL(TOPnode).X - ST.SurfaceL(I + 1).X
                            Exit For
                        End If
                    Next
                    Return BSL
                Case Else
                    Dim TOPnode As Integer = ST.SurfaceR.GetUpperBound(0)
                    Dim BottomELLIM As Double = ST.SurfaceR(0).Y
                    BSR = ST.SurfaceR(TOPnode).X - ST.SurfaceR(0).X
                    For I = 1 To ST.SurfaceR.GetUpperBound(0)
                        If ST.SurfaceR(I).Y < BottomELLIM Then
                            BSR = ST.SurfaceR(I - 1).X - ST.SurfaceR(0).X
                            Exit For
                        End If
                    Next
                    Return BSR
            End Select

        End Function
        ''' <summary>
        ''' Returns the berm height and, ByRef, the base width, toe x and top berm width, with
        ''' SingleStageSurfaceAlpha deciding the shape. A flat surface (alpha rounding to 0) gives
        ''' height 0 and the full span as width; a single sloped face gives the drop from wall to
        ''' far end; otherwise the toe is searched for. PROVERBS_METHOD and OvertopFlowRate pass
        ''' x_bot as Width and d_bot as Xtoe.
        ''' </summary>
        Public Function Return_BermHeightAndBaseWidth(ByRef ST As MOD_StageClass.Stage, ByRef MySide As Integer, ByRef Width As Double, ByRef Xtoe As Double, ByRef TopBermWidth As Double, ByRef MyI As MODprojectInfo.ProjectInformation) As Double

            TopBermWidth = 0

            Dim MyDir As Boolean
            Dim MyALPHA As Double
            If MySide > 0 Then
                MyDir = MOD_DeepCalculator.SingleStageSurfaceAlpha(MyALPHA, ST, False)
            Else
                MyDir = MOD_DeepCalculator.SingleStageSurfaceAlpha(MyALPHA, ST, True)
            End If


            If MyDir = True And Math.Round(MyALPHA, 2) = 0 Then
                If MySide > 0 Then
                    Xtoe = ST.GetRightXLimit
                    Width = Xtoe - ST.SurfaceR(0).X
                Else
                    Width = ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).X - ST.SurfaceL(0).X
                    Xtoe = ST.SurfaceL(0).X
                End If

                Return 0
            End If
            Dim Yto As Double
            If MyDir = True Then
                If MySide > 0 Then
                    Xtoe = ST.GetRightXLimit
                    Width = Xtoe - ST.SurfaceR(0).X
                    Return ST.GetRightLimitEL - ST.SurfaceR(0).Y
                Else
                    Xtoe = ST.SurfaceL(0).X
                    Width = ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).X - ST.SurfaceL(0).X
                    Return ST.GetSurfaceELleft - ST.SurfaceL(0).Y
                End If
            Else
                Xtoe = ReturnToeLocationX(ST, MySide, Yto, MyI)
                Dim ELsur As Double
                If MySide > 0 Then
                    ELsur = ST.GetSurfaceELright
                    Width = Xtoe - ST.SurfaceR(0).X
                Else
                    ELsur = ST.GetSurfaceELleft
                    Width = ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).X - Xtoe
                End If
                TopBermWidth = Return_BermWidthTop(ST, MySide)
                ' Clamped at 0, so a toe above the surface yields no berm.
                Return Math.Max(ELsur - Yto, 0)
            End If
        End Function
        ''' <summary>
        ''' Starts at the far end of the water-side surface and walks toward the wall, accepting
        ''' each node at most midE (0.5, or 1 in US units) above the last accepted node; returns
        ''' that node's x and, ByRef, its elevation. With midE 0.5 and far elevations -10, -9.6,
        ''' -9.0, the -9.6 node is accepted and -9.0 is not.
        ''' </summary>
        Public Function ReturnToeLocationX(ByRef ST As MOD_StageClass.Stage, ByRef MySide As Integer, ByRef yTOE As Double, ByRef MyI As MODprojectInfo.ProjectInformation) As Double
            Dim Yex, Xex As Double
            Dim midE As Double = 0.5
            If MyI.UnitSystem = eUNIT_SYSTEM.US Then midE = 1
            If MySide > 0 Then
                Yex = ST.GetRightLimitEL
                Xex = ST.GetRightXLimit
                For I = ST.SurfaceR.GetUpperBound(0) - 1 To 0 Step -1
                    If ST.SurfaceR(I).Y <= Yex + midE Then
                        Xex = ST.SurfaceR(I).X
                        Yex = ST.SurfaceR(I).Y
                    End If
                Next
            Else
                Yex = ST.SurfaceL(0).Y
                Xex = ST.SurfaceL(0).X
                For I = 1 To ST.SurfaceL.GetUpperBound(0)
                    If ST.SurfaceL(I).Y <= Yex + midE Then
                        Xex = ST.SurfaceL(I).X
                        Yex = ST.SurfaceL(I).Y
                    End If
                Next
            End If
            yTOE = Yex
            Return Xex
        End Function
        ''' <summary>
        ''' For each wall node in [ELBOT, EL_TOP), passes the end points of its segment to
        ''' Find_VALinBetweenX: (EL_MAX, pMax) to (EL_TOP, 0) above the peak, and (ELBOT, pBase) to
        ''' (EL_MAX, pMax) below it. Nodes outside the range keep their previous uWaveL value.
        ''' </summary>
        Public Sub ApplyWavePressuresLeft(ByRef MyN As Integer, ByRef MyW As MOD_WallTemplate.WallResults, ByRef EL_TOP As Double, ByRef EL_MAX As Double, ByRef ELBOT As Double, ByRef pMax As Double, ByRef pBase As Double)


            For I = 0 To MyW.GetNd
                If MyW.EL(I) < EL_TOP And MyW.EL(I) >= ELBOT Then
                    If MyW.EL(I) >= EL_MAX Then
                        MyW.uWaveL(I, MyN) = Mod_Math.Find_VALinBetweenX(MyW.EL(I), EL_MAX, pMax, EL_TOP, 0)
                    Else
                        MyW.uWaveL(I, MyN) = Mod_Math.Find_VALinBetweenX(MyW.EL(I), ELBOT, pBase, EL_MAX, pMax)
                    End If

                End If
            Next
        End Sub
        ''' <summary>
        ''' Same as ApplyWavePressuresLeft, but writes uWaveR.
        ''' </summary>
        Public Sub ApplyWavePressuresRight(ByRef MyN As Integer, ByRef MyW As MOD_WallTemplate.WallResults, ByRef EL_TOP As Double, ByRef EL_MAX As Double, ByRef ELBOT As Double, ByRef pMax As Double, ByRef pBase As Double)

            For I = 0 To MyW.GetNd
                If MyW.EL(I) < EL_TOP And MyW.EL(I) >= ELBOT Then
                    If MyW.EL(I) >= EL_MAX Then
                        MyW.uWaveR(I, MyN) = Mod_Math.Find_VALinBetweenX(MyW.EL(I), EL_MAX, pMax, EL_TOP, 0)
                    Else
                        MyW.uWaveR(I, MyN) = Mod_Math.Find_VALinBetweenX(MyW.EL(I), ELBOT, pBase, EL_MAX, pMax)
                    End If

                End If
            Next
        End Sub
        ''' <summary>
        ''' Text form of CalculateWavePressures: concatenates PAR_AddWallPressure strings for each
        ''' profile segment instead of filling arrays, and returns an empty string when the wall
        ''' does not stand above both surfaces. It computes no overtopping and does not test
        ''' EnableQuayModule.
        ''' </summary>
        Public Function CalculateWavePressuresNL(ByRef MyN As Integer, ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef Windex As Integer, ByRef MyXML As MOD_XmlResults.myXML_RESULT, ByRef wname As String, ByRef tempSpace1 As String, ByRef P3 As MOD_3D_Project.Project3D_Deep) As String
            Dim J As MOD_StageClass.Stage
            J = DS.Staging(Windex).S(MyN)
            Dim ELST, ELSB, ELW, ELWL, ELWR As Double
            ' Passed as the last argument of every PAR_AddWallPressure call; the wetted tests
            ' below do not use it.
            Dim AboveTop As Double = 1

            ELST = J.GetSurfaceELleft
            ELSB = J.GetSurfaceELright
            If J.WallTopActive <= Math.Min(ELSB, ELST) Then
                Return ""
            End If
            ELW = 0

            J.GetLeftRightWaterElev(ELWL, ELWR, DS.Staging(Windex).MyWall.X)

            Dim LeftActive As Boolean = False
            Dim RightActive As Boolean = False


            If ELWL > ELST Then
                LeftActive = True
            Else
                If ELWL > J.SurfaceL(0).Y Then
                    LeftActive = True
                End If
            End If


            Dim MYwater As Integer

            Dim ELTOP, ELMAX, ELBOT, pmax, pbase, E3, PUBASE, bp As Double
            Dim p3_lowWave, PUBASE_SEAWARD As Double
            If LeftActive = True Then
                MYwater = WaterTypeDirectionLeft(J)
                If MYwater <> 0 Then
                    GenerateWavePressureBaseValues(MyN, DS, Windex, ELWL, ELST, MyXML, -1, ELTOP, ELMAX, ELBOT, pmax, pbase, p3_lowWave, E3, DesignMethod, bp, PUBASE, PUBASE_SEAWARD, P3)
                    Select Case MYwater
                        Case -1
                            Dim nu As Double = 0
                            ' Lower wave on the left: two segments, from the water level to E3 and
                            ' from E3 to ELBOT, with negated pressures.
                            CalculateWavePressuresNL = PAR_AddWallPressure(ELWL, E3, nu, -p3_lowWave, tempSpace1, 0, wname, AboveTop)
                            CalculateWavePressuresNL = CalculateWavePressuresNL & PAR_AddWallPressure(E3, ELBOT, -p3_lowWave, -bp, tempSpace1, 0, wname, AboveTop)
                            If LowWaveBaseAssumeUplift = False Then
                                PUBASE_SEAWARD = PUBASE_SEAWARD * -1
                            End If
                        Case 1
                            Dim nu As Double = 0
                            ' Higher wave on the left: ELTOP to ELMAX, then ELMAX to ELBOT, with
                            ' positive pressures.
                            CalculateWavePressuresNL = PAR_AddWallPressure(ELTOP, ELMAX, nu, pmax, tempSpace1, 0, wname, AboveTop)
                            CalculateWavePressuresNL = CalculateWavePressuresNL & PAR_AddWallPressure(ELMAX, ELBOT, pmax, pbase, tempSpace1, 0, wname, AboveTop)

                    End Select
                End If
            End If

            ' The right side is tested only after the left text is built; when it is dry, the
            ' result holds just the left segments.
            If ELWR > ELSB Then
                RightActive = True
            Else
                If ELWR > J.SurfaceR(J.SurfaceR.GetUpperBound(0)).Y Then
                    RightActive = True
                End If
            End If

            If RightActive = True Then
                MYwater = WaterTypeDirectionRight(J)
                ' Exit Function returns whatever left-side text is already stored in the function
                ' name.
                If MYwater = Nothing Then
                    Exit Function
                End If
                Dim ELTOP2, ELMAX2, ELBOT2, pmax2, pbase2, E3_2, PUBASE2 As Double
                Dim pu_base_seaward_2, p3_lowWave2, PUBASE_SEAWARD2 As Double
                GenerateWavePressureBaseValues(MyN, DS, Windex, ELWR, ELSB, MyXML, 1, ELTOP2, ELMAX2, ELBOT2, pmax2, pbase2, p3_lowWave2, E3_2, DesignMethod, pu_base_seaward_2, PUBASE2, PUBASE_SEAWARD2, P3)
                Select Case MYwater
                    Case -1
                        Dim nu As Double = 0
                        ' Right-side segments are appended after the left ones; the higher profile
                        ' on this side is written with negated pressures.
                        CalculateWavePressuresNL = CalculateWavePressuresNL & PAR_AddWallPressure(ELWR, E3_2, nu, p3_lowWave2, tempSpace1, 0, wname, AboveTop)
                        CalculateWavePressuresNL = CalculateWavePressuresNL & PAR_AddWallPressure(E3_2, ELBOT2, p3_lowWave2, pu_base_seaward_2, tempSpace1, 0, wname, AboveTop)
                        If LowWaveBaseAssumeUplift = False Then
                            PUBASE_SEAWARD2 = PUBASE_SEAWARD2 * -1
                        End If
                    Case 1
                        Dim nu As Double = 0

                        CalculateWavePressuresNL = CalculateWavePressuresNL & PAR_AddWallPressure(ELTOP2, ELMAX2, nu, -pmax2, tempSpace1, 0, wname, AboveTop)
                        CalculateWavePressuresNL = CalculateWavePressuresNL & PAR_AddWallPressure(ELMAX2, ELBOT2, -pmax2, -pbase2, tempSpace1, 0, wname, AboveTop)
                End Select
            End If

        End Function
        ''' <summary>
        ''' Picks a design method from berm geometry, using BermH from
        ''' Return_BermHeightAndBaseWidth, the far depth at the toe, and the ratios S_a = BermH / d
        ''' and s_h = Hsi / d; -1 means no class applies. BermH 0.2 with s_h 0.25 returns method 7.
        ''' BermH 2 with d 5 and Hsi 2 gives S_a 0.4 and s_h 0.4 and returns method 8.
        ''' </summary>
        Public Function PROVERBS_METHOD(ByRef MyN As Integer, ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef Windex As Integer, ByRef ELW As Double, ByRef EL_SUR As Double, ByRef MyXML As MOD_XmlResults.myXML_RESULT, ByRef MySIDE As Integer, ByRef P3 As MOD_3D_Project.Project3D_Deep) As Integer
            Dim J As MOD_StageClass.Stage
            J = DS.Staging(Windex).S(MyN)
            Dim ELSB As Double = J.WallBottomActive


            If DS.Staging(Windex).MyWall.UseRT_Wall = False Then
                ELSB = EL_SUR
            End If

            Dim ELST As Double = J.WallTopActive

            Dim aboveTOP As Double = ELW - ELSB
            Dim d_front As Double = ELW - EL_SUR

            Dim BRAD As Double = RAD(BETA)
            'modified January 29, 2020 - used the high wave for this equation
            Dim Hinc As Double = Hsi
            Dim d_bot, x_bot, BermW As Double
            ' x_bot receives the width and d_bot the toe x, which is then used as the x position
            ' for the far depth.
            Dim BermH As Double = Return_BermHeightAndBaseWidth(J, MySIDE, x_bot, d_bot, BermW, DS.ProjectInfo)
            Dim d_water_average As Double = 0.5 * (BermW + x_bot)
            Dim d_water_far As Double = ELW - MOD_DeepCalculator.Y_SurfaceGeneral(MyN, d_bot, DS, P3)
            Dim S_a As Double = (BermH / d_water_far)
            Dim s_h As Double = (Hinc / d_water_far)
            ' Vertical and composite walls both resolve to the modified Goda method; the no-impact
            ' choice maps to Blackmore, which GenerateWavePressureBaseValues handles in its Case
            ' Else.
            Const VerticalWall As Integer = DesignMethod_ModifiedGoda
            Const CompoundWall As Integer = VerticalWall
            Const RubbleMoundWall As Integer = DesignMethod_Allsop
            Const NoImpact As Integer = DesignMethod_Blackmore


            ' A berm of 0.3 or less, in project units, counts as a plain wall and is decided by
            ' s_h alone against 0.35.
            If BermH <= 0.3 Then
                If s_h < 0.35 Then
                    Return VerticalWall
                Else
                    Return RubbleMoundWall
                End If
            End If
            ' A berm reaching 90% or more of the far depth falls outside every class.
            If S_a >= 0.9 Then
                Return -1
            End If
            Dim Lp As Double = ReturnWaveLength(WaveLengthMethod, DS.ProjectInfo)
            If S_a < 0.6 Then
                If s_h < 0.2 Then
                    Return VerticalWall
                ElseIf s_h >= 0.2 And s_h < 0.6 Then
                    Return RubbleMoundWall
                Else
                    Return -1
                End If
            Else

                If s_h < 0.2 Then
                    Return CompoundWall
                ElseIf s_h >= 0.2 And s_h < 0.6 Then
                    ' Relative berm width, the average of top width and base width over the wave
                    ' length: up to 0.12 is compound, up to 0.4 is rubble mound, and beyond that
                    ' no impact.
                    Dim s_w As Double = d_water_average / Lp
                    If s_w <= 0.12 Then
                        Return CompoundWall
                    ElseIf s_w > 0.12 And s_w <= 0.4 Then
                        Return RubbleMoundWall
                    ElseIf s_w > 0.4 Then
                        Return NoImpact
                    End If
                ElseIf s_h > 0.6 Then
                    Return NoImpact
                End If

            End If


        End Function
        ''' <summary>
        ''' Horizontal load from a power law in Hsi / d, with a lower exponent for slopes above
        ''' 0.02; slope 0.01, pg 10, d 4 and Hsi 3 give (0.75)^3.504 = 0.365, times 20.23 * 10 * 16,
        ''' about 1181.
        ''' </summary>
        Public Function Qwh_Allsop(ByRef SLOPE As Double, ByRef pg_water As Double, ByRef Hsi As Double, ByRef d As Double) As Double
            ' assumes seaward profile as one slope.
            ' Assume the toe depth is the water depth for the day
            If SLOPE <= 0.02 Then
                Return 20.23 * pg_water * (d ^ 2) * (Hsi / d) ^ (3.504)

            Else
                Return 22.947 * pg_water * (d ^ 2) * (Hsi / d) ^ (2.798)
            End If

        End Function
        ''' <summary>
        ''' pg * Hmo * Lhs * (1 - |hb - d| / d) * cr^1.65; the Cuomo branch passes Phi as hb and L
        ''' as Lhs, so the load shrinks as Phi moves away from d.
        ''' </summary>
        Public Function Qwh_Cuomo_2010(ByRef pg_water As Double, ByRef hb As Double, ByRef d As Double, ByRef Hmo As Double, ByRef Lhs As Double, ByRef cr_1 As Double) As Double
            ' cr_1 = kr
            ' Assume the toe depth is the water depth for the day
            Return pg_water * Hmo * Lhs * (1 - (Math.Abs(hb - d) / d)) * (cr_1 ^ 1.65)
        End Function

        ''' <summary>
        ''' Computes sin^2 and a second term, keeps the larger capped at 1, and divides by sin^2; a
        ''' non-positive result returns 1. At alpha = pi/2, sin^2 is 1 and the result is 1.
        ''' </summary>
        Public Function Lamda_SL_GODA(ByRef alpha_rad As Double, ByRef Hwave As Double, ByRef Lwave As Double) As Double
            Dim Lamda1, Lamda2, Lamda3 As Double

            Lamda1 = (Math.Sin(alpha_rad)) ^ 2
            Lamda2 = 1 + 0.46 * ((Math.Cos(alpha_rad)) ^ 2) - 23 * (Math.Cos(Math.Min(Math.Abs(alpha_rad * Hwave / Lwave), 1))) ^ 2
            Lamda3 = Math.Min(1, Math.Max(Lamda1, Lamda2))
            If Lamda3 > 0 Then
                Return Lamda3 / (Math.Sin(alpha_rad)) ^ 2
            Else
                Return 1
            End If
        End Function
        ''' <summary>
        ''' Takes max(1.1, 1.1 + 11 * dc / L) minus 5 * Hwave / Lwave, caps it at 1 and replaces a
        ''' negative result with 0.01; dc is divided by the field L while the steepness term uses
        ''' Lwave.
        ''' </summary>
        Public Function Lamda_Lv_GODA(ByRef dc As Double, ByRef Hwave As Double, ByRef Lwave As Double) As Double


            Dim lamda2_1, lamda2_2, lamda2_3 As Double

            lamda2_1 = 1.1 + 11 * dc / L
            lamda2_2 = Math.Max(1.1, lamda2_1) - 5 * Hwave / Lwave
            lamda2_3 = Math.Min(1, lamda2_2)
            If lamda2_3 < 0 Then
                lamda2_3 = 0.01
            End If
            Return lamda2_3
        End Function

        ''' <summary>
        ''' Returns 1 up to a ratio Hdes / h of 0.3, then 1.2 - 0.67x up to 0.6, then 0.8; x 0.5
        ''' gives 0.865. The Goda branch passes d_front as the depth.
        ''' </summary>
        Public Function RoubleMount_Lamda1_Takahashi(ByRef Hdes As Double, ByRef hwaterFar As Double) As Double

            ' hwaterfar = wall bottom elevation
            Dim x1, x2 As Double
            x1 = Hdes / hwaterFar
            If x1 <= 0.3 Then
                Return 1
            ElseIf x1 >= 0.3 And x1 <= 0.6 Then
                Return 1.2 - 0.67 * x1
            Else
                Return 0.8
            End If

        End Function
        ''' <summary>
        ''' Always 0, so the rubble mound case removes the impact term from Goda_p1.
        ''' </summary>
        Public Function RoubleMount_Lamda2_Takahashi() As Double
            Return 0
        End Function
        ''' <summary>
        ''' Returns the rate; -1 when overtopping is off, -2 when the automatic foreshore check
        ''' finds a slope whose tangent exceeds 0.1 in size, and 0 when the equation number matches
        ''' no case. EQ_USED records the equation chosen, and Rc is the freeboard from water level
        ''' to wall top.
        ''' </summary>
        Public Function OvertopFlowRate(ByRef MyN As Integer, ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef Windex As Integer, ByRef ELW As Double, ByRef EL_SUR As Double, ByRef MyXML As MOD_XmlResults.myXML_RESULT, ByRef MySIDE As Integer, ByRef EQ_USED As Integer, ByRef P3 As MOD_3D_Project.Project3D_Deep) As Double
            ' This funciton will return the overtopping flow rate in liters/second per meter
            '  ELW = water surface elevation on the front side of the wall
            ' ELSUR = surface elevation on the front side of the wall
            EQ_USED = 0
            If EuroTopEquation <= 0 Then
                Return -1
            End If
            Dim J As MOD_StageClass.Stage
            J = DS.Staging(Windex).S(MyN)
            Dim ELSB As Double = J.WallBottomActive

            If DS.Staging(Windex).MyWall.UseRT_Wall = False Then
                ELSB = EL_SUR
            End If

            Dim ELST As Double = J.WallTopActive

            Dim aboveTOP As Double = ELW - ELSB
            Dim d_front As Double = ELW - EL_SUR
            Dim BRAD As Double = RAD(BETA)

            Dim BERMW, d_bot, x_bot As Double
            ' Only the ByRef width, toe x and top width are used; the berm height return value is
            ' discarded.
            Return_BermHeightAndBaseWidth(J, MySIDE, x_bot, d_bot, BERMW, DS.ProjectInfo)
            Dim d_water_average As Double = 0.5 * (BERMW + x_bot)

            Dim d_water_far As Double = ELW - MOD_DeepCalculator.Y_SurfaceGeneral(MyN, d_bot, DS, P3)
            Dim Lp As Double = ReturnWaveLength(WaveLengthMethod, DS.ProjectInfo)
            ' Wave steepness for equations 6.51 to 6.54; Hmo 0.7 and Lp 100 give 0.007.
            Dim s_o As Double = Hmo / Lp

            Dim EQ As Integer = EuroTopEquation   ' the selected equation method
            Dim Rc As Double = J.WallTopActive - ELW

            Dim CHECKFORESHORE As Boolean = True
            ' Auto turns the foreshore test off for a flat seaward surface, keeps it on for a
            ' gentle one, and returns -2 for a steep one; when SingleStageSurfaceAlpha returns
            ' False, the test stays on.
            Select Case InfluenceOfForeshore
                Case ForeShore_Auto
                    Dim sbott, DXX As Double
                    Dim ForeSHoreOk As Boolean
                    ' auto-foreshore check is based off of the sideslope
                    If MySIDE > 0 Then
                        ForeSHoreOk = MOD_DeepCalculator.SingleStageSurfaceAlpha(sbott, J, False)
                    Else
                        ForeSHoreOk = MOD_DeepCalculator.SingleStageSurfaceAlpha(sbott, J, True)
                    End If

                    If ForeSHoreOk = True Then

                        If Math.Round(sbott, 2) = 0 Then
                            CHECKFORESHORE = False
                        Else

                            DXX = Math.Abs(Math.Tan(sbott))
                            If DXX <= 0.1 Then
                                CHECKFORESHORE = True
                            Else
                                Return -2
                            End If
                        End If
                    Else
                        CHECKFORESHORE = True
                    End If


                Case ForeShore_Ignore
                    CHECKFORESHORE = False

            End Select


            ' Automatic selection starts from 6.49 and keeps it when the foreshore test is off.
            ' With Hmo 0.7 and L 100, d_front 3 and far depth 4 give a ratio of 0.75, above 0.6;
            ' 16 / 70 = 0.229 is below 0.23, and Rc 0.7 gives Rc / Hmo = 1.0, below 1.35, so 6.51.
            If EuroTopEquation = OverTopEQ_EurOtop Then
                ' assign base equation
                EQ = OverTopEq_6_49

                Dim Hmo_over_Lop As Double
                Dim AcNGOD As Double = Rc / Hmo ' corrected for which Hmo to use
                If CHECKFORESHORE = True Then
                    ' Ratio of the depth at the wall to the far depth; above 0.6 it selects the
                    ' vertical wall group.
                    Hmo_over_Lop = d_front / d_water_far
                    If Hmo_over_Lop > 0.6 Then
                        Dim MichesGOD, EurotopGOD As Double

                        MichesGOD = (d_water_far ^ 2) / (Hmo * L)
                        If MichesGOD < 0.23 Then
                            If AcNGOD < 1.35 Then
                                EQ = OverTopEq_6_51
                            Else
                                EQ = OverTopEq_6_52
                            End If
                        Else
                            EQ = OverTopEq_6_50
                        End If

                    Else
                        ' Shallow branch: d * d_front / (Hmo * L) below 0.65 picks 6.50; otherwise
                        ' the freeboard ratio splits 6.53 from 6.54 at 1.35.
                        Dim EurotopGOD As Double = d_water_far * d_front / (Hmo * L)
                        If EurotopGOD < 0.65 Then
                            EQ = OverTopEq_6_50
                        Else
                            If AcNGOD < 1.35 Then
                                EQ = OverTopEq_6_53
                            Else
                                EQ = OverTopEq_6_54
                            End If
                        End If

                    End If
                End If
            End If
            ' Stored before the rate is computed, so a forced equation number is reported even if
            ' it matches no case.
            EQ_USED = EQ

            Select Case EQ
                Case OverTopEq_6_49
                    Return q_EQ_6_49(Hmo, Rc, DS.ProjectInfo)
                Case OverTopEq_6_50
                    Return q_EQ_6_50(Hmo, Rc, DS.ProjectInfo)
                Case OverTopEq_6_51
                    Return q_EQ_6_51(Hmo, Rc, d_water_far, s_o, DS.ProjectInfo)
                Case OverTopEq_6_52
                    Return q_EQ_6_52(Hmo, Rc, d_water_far, s_o, DS.ProjectInfo)
                Case OverTopEq_6_53
                    Return q_EQ_6_53(Hmo, Rc, s_o, d_front, d_water_far, DS.ProjectInfo)
                Case OverTopEq_6_54
                    Return q_EQ_6_54(Hmo, Rc, s_o, d_front, d_water_far, DS.ProjectInfo)
            End Select


        End Function
        ''' <summary>
        ''' Indexes 0 to 7 match the EuroTopEquation constants; other values give an empty string.
        ''' </summary>
        Public Shared Function OverTopMethodString(ByRef EQ As Integer) As String
            ' returns the full string giving a detailed description of the overtopping equation
            Select Case EQ
                Case 0
                    Return "Do not calculate overtopping"
                Case 1
                    Return "Automatic selection with EurOtop"
                Case 2
                    Return "EurOtop (6.49): For walls without an influencing foreshore"
                Case 3
                    Return "EurOtop (6.50): For vertical and composite walls without breaking waves"
                Case 4
                    Return "EurOtop (6.51): For vertical wall with breaking wave and possible low freeboard"
                Case 5
                    Return "EurOtop (6:52): For vertical wall with breaking wave and possible high freeboard"
                Case 6
                    Return "EurOtop (6:53): For composite wall with breaking wave and possible low freeboard"
                Case 7
                    Return "EurOtop (6:54): For composite wall with breaking wave and possible low freeboard"
            End Select
            Return ""
        End Function
        ''' <summary>
        ''' Same indexes as OverTopMethodString, with shorter text.
        ''' </summary>
        Public Shared Function OverTopMethodShortString(ByRef EQ As Integer) As String
            ' returns the shortened string
            Select Case EQ
                Case 0
                    Return "Do not calculate overtopping"
                Case 1
                    Return "Automatic selection with EurOtop"
                Case 2
                    Return "EurOtop (6.49): without foreshore"
                Case 3
                    Return "EurOtop (6.50): Vert/Comp. wlls w/o braking waves"
                Case 4
                    Return "EurOtop (6.51): Vert. wall, breaking wave, low freeboard"
                Case 5
                    Return "EurOtop (6:52): Vert. wall, breaking wave, high freeboard"
                Case 6
                    Return "EurOtop (6:53): Comp. wall, breaking wave, low freeboard"
                Case 7
                    Return "EurOtop (6:54): Comp. wall, breaking wave, low freeboard"
            End Select
            Return ""
        End Function
        ''' <summary>
        ''' Each list position equals its EuroTopEquation value, so the selected index can be stored
        ''' directly.
        ''' </summary>
        Public Shared Sub PopulateOverTopComboBox(ByRef c As ComboBox)
            ' fills the list of all the overtopping equations
            c.Items.Clear()
            For I = 0 To 7
                c.Items.Add(OverTopMethodString(I))
            Next

        End Sub

        ''' <summary>
        ''' Rate = 0.054 * exp(-(2.12 Rc / Hmo)^1.3) * sqrt(g Hmo^3) * 1000; with Hmo 0.7 and Rc
        ''' 0.7, 2.12^1.3 = 2.656 and exp gives 0.0702, times 0.054 is 0.00379, and times 1.834 and
        ''' 1000 is about 6.95.
        ''' </summary>
        Public Function q_EQ_6_49(ByRef Hmo1 As Double, ByRef Rc As Double, ByRef MyI As MODprojectInfo.ProjectInformation) As Double
            ' Equation 6.49
            ' equation for non-breaking waves on non-vertical walls

            q_EQ_6_49 = 0.054 * Math.Exp(-((2.12 * Rc / Hmo1) ^ 1.3))
            q_EQ_6_49 = q_EQ_6_49 * SQRTgHmo3(Hmo1, MyI) * 1000
        End Function
        ''' <summary>
        ''' Converts a US height from feet to meters and uses g = 9.81, so the result is metric in
        ''' either unit system; Hmo 0.7 gives sqrt(9.81 * 0.343) = 1.834.
        ''' </summary>
        Public Function SQRTgHmo3(ByRef Hmo1 As Double, ByRef MyI As MODprojectInfo.ProjectInformation) As Double
            Dim zHmo As Double = Hmo1
            If MyI.UnitSystem = eUNIT_SYSTEM.US Then
                zHmo = zHmo * (1 / 3.280839895013123)
            End If
            Dim zg As Double = 9.81

            Return Math.Sqrt(zg * (zHmo ^ 3))
        End Function

        ''' <summary>
        ''' Rc equal to Hmo gives 0.062 * exp(-2.61) = 0.00456, times 1.834 * 1000, about 8.4.
        ''' </summary>
        Public Function q_EQ_6_50(ByRef Hmo1 As Double, ByRef Rc As Double, ByRef MyI As MODprojectInfo.ProjectInformation) As Double
            ' Equation 6.50
            ' equation for non breaking waves on vertical walls

            q_EQ_6_50 = 0.062 * Math.Exp(-(2.61 * Rc / Hmo1))
            q_EQ_6_50 = q_EQ_6_50 * SQRTgHmo3(Hmo1, MyI) * 1000
        End Function
        Public Function q_EQ_6_51(ByRef Hmo1 As Double, ByRef Rc As Double, ByRef h As Double, ByRef s_mo As Double, ByRef MyI As MODprojectInfo.ProjectInformation) As Double
            ' Equation 6.51

            Dim RC2 As Double = Rc / Hmo1
            ' Clamps the freeboard ratio to 0.101 to 1.3499, the side below the 1.35 split that
            ' selects this equation.
            RC2 = Math.Max(0.101, RC2)
            RC2 = Math.Min(1.3499, RC2)


            q_EQ_6_51 = 0.0115 * ((Hmo1 / (h * s_mo)) ^ 0.5) * Math.Exp(-(2.2 * RC2))
            q_EQ_6_51 = q_EQ_6_51 * SQRTgHmo3(Hmo1, MyI) * 1000
        End Function
        Public Function q_EQ_6_52(ByRef Hmo1 As Double, ByRef Rc As Double, ByRef h As Double, ByRef s_mo As Double, ByRef MyI As MODprojectInfo.ProjectInformation) As Double
            ' Equation 6.52

            Dim Rc2 As Double = Rc / Hmo1
            ' The floor of 1.35 keeps this equation on the high-freeboard side of the split and
            ' keeps Rc2^-3 finite.
            Rc2 = Math.Max(1.35, Rc2)


            q_EQ_6_52 = 0.02 * ((Hmo1 / (h * s_mo)) ^ 0.5) * (Rc2 ^ (-3))
            q_EQ_6_52 = q_EQ_6_52 * SQRTgHmo3(Hmo1, MyI) * 1000
        End Function
        Public Function q_EQ_6_53(ByRef Hmo1 As Double, ByRef Rc As Double, ByRef s_mo As Double, ByRef d As Double, ByRef h As Double, ByRef MyI As MODprojectInfo.ProjectInformation) As Double
            ' Equation 6.53

            Dim Rc2 As Double = Rc / Hmo1
            ' Capped just below 1.35, as in 6.51; the 1.3 * sqrt(d / h) factor scales by the depth
            ' at the wall over the far depth.
            Rc2 = Math.Min(1.34999, Rc2) ' should max out at sloped
            q_EQ_6_53 = 1.3 * ((d / h) ^ (0.5)) * (0.011) * (((Hmo1 / (h * s_mo)) ^ (0.5))) * (Math.Exp(-(2.2 * Rc2)))
            q_EQ_6_53 = q_EQ_6_53 * SQRTgHmo3(Hmo1, MyI) * 1000
        End Function
        Public Function q_EQ_6_54(ByRef Hmo1 As Double, ByRef Rc As Double, ByRef s_mo As Double, ByRef d As Double, ByRef h As Double, ByRef MyI As MODprojectInfo.ProjectInformation) As Double
            ' Equation 6.54

            Dim Rc2 As Double = Rc / Hmo1
            ' Same floor of 1.35 as 6.52, combined with the composite wall factor of 6.53.
            Rc2 = Math.Max(1.35, Rc2)


            q_EQ_6_54 = 1.3 * ((d / h) ^ (0.5)) * 0.014 * (((Hmo1 / (h * s_mo)) ^ (0.5))) * (Rc2 ^ (-3))
            q_EQ_6_54 = q_EQ_6_54 * SQRTgHmo3(Hmo1, MyI) * 1000
        End Function
        ''' <summary>
        ''' Coefficient by category index 0 to 3; index 4 returns the user Cp.
        ''' </summary>
        Public Function ReturnCP_ASCE7() As Double
            Select Case ASCE7_RISK_CATEGORY
                Case 0
                    Return 1.6
                Case 1
                    Return 2.8
                Case 2
                    Return 3.2
                Case 3
                    Return 3.5
                Case 4
                    Return Cp
            End Select
        End Function
    End Class
End Module
