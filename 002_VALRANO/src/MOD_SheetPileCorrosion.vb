' Models corrosion thickness loss on retaining wall members. It holds the settings (zone rates or
' direct losses, tide and splash bands, minimum section limits), saves and loads them as XML and
' delimited text, and scales them between units. For a given elevation, SetELWelevations builds
' one side's water and splash bands, TLossOneSide picks a zone against that side's soil level, and
' ThickLoss returns half that zone's loss as the loss for one face. TLossBothSides and
' ReturnAdjustedSteelBeam evaluate the left and right faces this way. The first feeds
' SheetPile_Tnew and AdjustSheetBeamProperties for sheet piles, the second rebuilds section
' properties for several beam shapes, and CombiWallReturnEquivalentBeam combines both paths for
' king beams plus sheets.
Imports System.Xml

Module MOD_SheetPileCorrosion
    ''' <summary>
    ''' All settings are public fields read directly by the loss methods; ExamineCorrosion is
    ''' stored, persisted and copied here, but no calculation in this class reads it.
    ''' </summary>
    Public Class SheetPileCorrosion
        Public ExamineCorrosion As Boolean  'Should consider Corrosion
        Public DesignLife As Double 'years
        ''' <summary>
        ''' ThickLoss treats 0 as rate times DesignLife and any other value as a request for the
        ''' direct ThickLoss fields.
        ''' </summary>
        Public AnalysisType As Integer '0=corrosion rates, 1=Section Loss THickness
        Public CorrosionRateSplashZone As Double
        Public CorrosionRateSoil As Double
        Public CorrosionRateIntertidalZone As Double 'Inter Tidal zone (between high and low water)
        Public ThickLossSplashZone As Double
        Public ThickLossSoil As Double
        Public ThickLossIntertidalZone As Double
        ''' <summary>
        ''' When False, MeanHighWaterEL and MeanLowWaterEL are offsets added to each side's stage
        ''' water elevation rather than elevations in their own right.
        ''' </summary>
        Public DefinitionsAreAbsolute As Boolean 'y/n if boundaries for definitions are absolute ELs
        Public MeanHighWaterEL As Double
        Public MeanLowWaterEL As Double
        ''' <summary>
        ''' SetELWelevations adds MeanHighWaterSplashDepth above the high level and subtracts
        ''' MeanLowWaterSplashDepth below the low level to bound the splash zone.
        ''' </summary>
        Public MeanLowWaterSplashDepth As Double 'above mean low water
        Public MeanHighWaterSplashDepth As Double 'below mean high water
        Public UseMinSectionPercent As Boolean
        Public MinSectionPercentRequired As Double
        Public MinThickness As Double 'mm

        ''' <summary>
        ''' Leaves every field at its default of zero or False; Copy uses this constructor when its
        ''' target is Nothing.
        ''' </summary>
        Public Sub New()

        End Sub
        ''' <summary>
        ''' MyU selects the unit setup. With 1, the defaults are converted between UnitConvert(1)
        ''' and UnitConvert(0) and then given their own water defaults. Values above 2 convert using
        ''' UnitConvert(MyU - 1), and 0, 2 or a negative value keep the defaults as written.
        ''' </summary>
        Public Sub New(ByRef MyU As Integer)
            DesignLife = 50 'years
            AnalysisType = 0
            ThickLossSplashZone = 0.375 'Thickness loss in 50 years
            ThickLossSoil = 0.175
            ThickLossIntertidalZone = 0.175
            MinThickness = 0.635
            ' Default yearly rates come from the 50-year losses, e.g. 0.375 / 50 = 0.0075 and
            ' 0.175 / 50 = 0.0035, rounded to five places.
            CorrosionRateSplashZone = Math.Round(ThickLossSplashZone / DesignLife, 5)
            CorrosionRateSoil = Math.Round(ThickLossSoil / DesignLife, 5)
            CorrosionRateIntertidalZone = Math.Round(ThickLossIntertidalZone / DesignLife, 5)

            If MyU = 1 Then
                Dim U As UnitConversion = DetermineUnitConvertor(UnitConvert(1), UnitConvert(0))
                ' ModifyUnits runs before the water elevations and splash depths are assigned, so
                ' it scales only the losses, rates and MinThickness. The lines below set the other
                ' values directly, and MinThickness is then replaced by 0.25.
                ModifyUnits(U, True)
                MeanHighWaterSplashDepth = 3
                MeanLowWaterSplashDepth = 3
                DefinitionsAreAbsolute = False 'y/n if boundaries for definitions are absolute ELs
                MeanLowWaterEL = -5
                MeanHighWaterEL = 2
                MinThickness = 0.25
            Else
                If MyU > 2 Then
                    Dim U As UnitConversion = DetermineUnitConvertor(UnitConvert(1), UnitConvert(MyU - 1))
                    ' Here too the water and splash values are still zero when scaled, so the
                    ' fixed values below are stored as written whatever MyU is.
                    ModifyUnits(U, True)
                End If
                MeanHighWaterSplashDepth = 1 'm
                MeanLowWaterSplashDepth = 1
                DefinitionsAreAbsolute = False 'y/n if boundaries for definitions are absolute ELs
                MeanLowWaterEL = -1.5
                MeanHighWaterEL = 0.5
            End If
            UseMinSectionPercent = False
            MinSectionPercentRequired = 85
        End Sub
        ''' <summary>
        ''' Writes one element named GENNAME with an ID attribute and one child per setting. Values
        ''' pass through implicit or CStr string conversion, which uses the current culture, as does
        ''' ReadXML's parsing.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As XmlWriter, ByRef GENNAME As String, ByRef ID As String)
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)

            w.WriteElementString("ExamineCorrosion", ExamineCorrosion)
            w.WriteElementString("DesignLife", DesignLife) 'years
            w.WriteElementString("AnalysisType", AnalysisType)
            w.WriteElementString("ThickLossSplashZone", ThickLossSplashZone)
            w.WriteElementString("ThickLossSoil", ThickLossSoil)
            w.WriteElementString("ThickLossIntertidalZone", ThickLossIntertidalZone)
            w.WriteElementString("CorrosionRateSplashZone", CorrosionRateSplashZone)
            w.WriteElementString("CorrosionRateSoil", CorrosionRateSoil)
            w.WriteElementString("CorrosionRateIntertidalZone", CorrosionRateIntertidalZone)
            ' The two splash-depth elements each carry the other field's value, and ReadXML maps
            ' them back the same way, so a round trip keeps both values; change both methods
            ' together.
            w.WriteElementString("MeanLowWaterSplashDepth", CStr(MeanHighWaterSplashDepth))
            w.WriteElementString("MeanHighWaterSplashDepth", CStr(MeanLowWaterSplashDepth))
            w.WriteElementString("DefinitionsAreAbsolute", CStr(DefinitionsAreAbsolute))
            w.WriteElementString("MeanLowWaterEL", MeanLowWaterEL)
            w.WriteElementString("MeanHighWaterEL", CStr(MeanHighWaterEL))
            w.WriteElementString("UseMinSectionPercent", CStr(UseMinSectionPercent))
            w.WriteElementString("MinSectionPercentRequired", CStr(MinSectionPercentRequired))
            w.WriteElementString("MinThickness", CStr(MinThickness))

            w.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Takes the child nodes of an element written by WriteToXML and matches them by local
        ''' name. Unknown names are ignored, absent names leave their field unchanged, and text that
        ''' does not convert makes CDbl, CInt or CBool throw.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As XmlNodeList)
            For Each subN As XmlNode In wn
                Dim name As String = subN.LocalName
                Select Case name
                    ' The text is converted to Boolean implicitly, which accepts the True/False
                    ' strings WriteToXML writes.
                    Case "ExamineCorrosion" : ExamineCorrosion = subN.InnerText
                    Case "DesignLife" : DesignLife = CDbl(subN.InnerText) 'years
                    Case "AnalysisType" : AnalysisType = CInt(subN.InnerText) ' 0=corrosion rates, 1=Section Loss THickness
                    Case "ThickLossSplashZone" : ThickLossSplashZone = CDbl(subN.InnerText)
                    Case "ThickLossSoil" : ThickLossSoil = CDbl(subN.InnerText)
                    Case "ThickLossIntertidalZone" : ThickLossIntertidalZone = CDbl(subN.InnerText) 'Inter Tidal zone (between high and low water)
                    Case "CorrosionRateSplashZone" : CorrosionRateSplashZone = CDbl(subN.InnerText)
                    Case "CorrosionRateSoil" : CorrosionRateSoil = CDbl(subN.InnerText)
                    Case "CorrosionRateIntertidalZone" : CorrosionRateIntertidalZone = CDbl(subN.InnerText)
                    Case "MeanLowWaterSplashDepth" : MeanHighWaterSplashDepth = CDbl(subN.InnerText) 'above mean low water
                    Case "MeanHighWaterSplashDepth" : MeanLowWaterSplashDepth = CDbl(subN.InnerText) 'below mean high water
                    Case "DefinitionsAreAbsolute" : DefinitionsAreAbsolute = CBool(subN.InnerText) 'y/n if boundaries for definitions are absolute ELs
                    Case "MeanLowWaterEL" : MeanLowWaterEL = CDbl(subN.InnerText)
                    Case "MeanHighWaterEL" : MeanHighWaterEL = CDbl(subN.InnerText)
                    Case "UseMinSectionPercent" : UseMinSectionPercent = CBool(subN.InnerText)
                    Case "MinSectionPercentRequired" : MinSectionPercentRequired = CDbl(subN.InnerText)
                    Case "MinThickness" : MinThickness = CDbl(subN.InnerText) 'mm
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Multiplies thickness-type values by U.D and elevation-type values by U.L; it is not
        ''' idempotent, so calling it twice scales twice.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As UnitConversion, ByRef DoRound As Boolean)
            ThickLossIntertidalZone *= U.D
            ThickLossSoil *= U.D
            ThickLossSplashZone *= U.D
            CorrosionRateIntertidalZone *= U.D
            CorrosionRateSoil *= U.D
            CorrosionRateSplashZone *= U.D
            MeanHighWaterEL *= U.L
            MeanHighWaterSplashDepth *= U.L
            MeanLowWaterEL *= U.L
            MeanLowWaterSplashDepth *= U.L
            MinThickness *= U.D
            ' Losses keep U.rD + 3 places and yearly rates U.rD + 5. With U.rD = 2, for example, a
            ' rate of 0.0075 keeps seven places instead of collapsing to 0.01.
            If DoRound = True Then
                ThickLossIntertidalZone = Math.Round(ThickLossIntertidalZone, U.rD + 3)
                ThickLossSoil = Math.Round(ThickLossSoil, U.rD + 3)
                ThickLossSplashZone = Math.Round(ThickLossSplashZone, U.rD + 3)
                MinThickness = Math.Round(MinThickness, U.rD)
                CorrosionRateIntertidalZone = Math.Round(CorrosionRateIntertidalZone, U.rD + 5)
                CorrosionRateSoil = Math.Round(CorrosionRateSoil, U.rD + 5)
                CorrosionRateSplashZone = Math.Round(CorrosionRateSplashZone, U.rD + 5)
                MeanHighWaterEL = Math.Round(MeanHighWaterEL, U.rL)
                MeanHighWaterSplashDepth = Math.Round(MeanHighWaterSplashDepth, U.rL)
                MeanLowWaterEL = Math.Round(MeanLowWaterEL, U.rL)
                MeanLowWaterSplashDepth = Math.Round(MeanLowWaterSplashDepth, U.rL)
            End If
        End Sub
        ''' <summary>
        ''' Because S2 is ByRef, a Nothing argument is replaced by a new instance that the caller
        ''' receives. ExamineCorrosion is copied only when OptCopyOptionToConsider is True, so a
        ''' target can keep its own on/off choice.
        ''' </summary>
        Public Sub Copy(ByRef S2 As SheetPileCorrosion, ByRef OptCopyOptionToConsider As Boolean)
            If S2 Is Nothing Then S2 = New SheetPileCorrosion
            If OptCopyOptionToConsider = True Then S2.ExamineCorrosion = ExamineCorrosion
            S2.DesignLife = DesignLife 'years
            S2.AnalysisType = AnalysisType
            S2.ThickLossSplashZone = ThickLossSplashZone
            S2.ThickLossSoil = ThickLossSoil
            S2.ThickLossIntertidalZone = ThickLossIntertidalZone
            S2.CorrosionRateSplashZone = CorrosionRateSplashZone
            S2.CorrosionRateSoil = CorrosionRateSoil
            S2.CorrosionRateIntertidalZone = CorrosionRateIntertidalZone
            S2.MeanLowWaterSplashDepth = MeanLowWaterSplashDepth 'above mean low water
            S2.MeanHighWaterSplashDepth = MeanHighWaterSplashDepth 'below mean high water
            S2.DefinitionsAreAbsolute = DefinitionsAreAbsolute 'y/n if boundaries for definitions are absolute ELs
            S2.MeanLowWaterEL = MeanLowWaterEL
            S2.MeanHighWaterEL = MeanHighWaterEL
            S2.UseMinSectionPercent = UseMinSectionPercent
            S2.MinSectionPercentRequired = MinSectionPercentRequired
            S2.MinThickness = MinThickness
        End Sub
        ''' <summary>
        ''' Joins the settings with DIV in a fixed order, ExamineCorrosion first and then the
        ''' numbered fields, and ends with vbCrLf. FromString reads the same order, so the two must
        ''' change together.
        ''' </summary>
        Public Function ToString(ByRef MyVER As Double, ByRef DIV As String) As String
            Dim ReturnString As String = ExamineCorrosion & DIV
            ReturnString &= DesignLife & DIV '0
            ReturnString &= AnalysisType & DIV '1
            ReturnString &= CorrosionRateSplashZone & DIV  '2
            ReturnString &= CorrosionRateSoil & DIV '3
            ReturnString &= CorrosionRateIntertidalZone & DIV  '4
            ReturnString &= ThickLossSplashZone & DIV  '5
            ReturnString &= ThickLossSoil & DIV '6
            ReturnString &= ThickLossIntertidalZone & DIV '7
            ReturnString &= DefinitionsAreAbsolute & DIV '8
            ReturnString &= MeanHighWaterEL & DIV '9
            ReturnString &= MeanLowWaterEL & DIV '10
            ReturnString &= MeanLowWaterSplashDepth & DIV '11
            ReturnString &= MeanHighWaterSplashDepth & DIV '12
            ReturnString &= UseMinSectionPercent & DIV '13
            ReturnString &= MinSectionPercentRequired & DIV '14
            ReturnString &= MinThickness & vbCrLf  '15
            Return ReturnString
        End Function

        ''' <summary>
        ''' Every GetTextToCharNew call receives the same ByRef position N, so fields must be read
        ''' in exactly ToString's order. The last field is ended by vbCr, the first character of the
        ''' vbCrLf that ToString appends, and each result is converted implicitly to its field's
        ''' type.
        ''' </summary>
        Public Sub FromString(ByRef MyS As String, ByRef MyVER As Double, ByRef DIV As String, ByRef N As Integer)
            ExamineCorrosion = GetTextToCharNew(MyS, N, DIV)
            DesignLife = GetTextToCharNew(MyS, N, DIV)
            AnalysisType = GetTextToCharNew(MyS, N, DIV)
            CorrosionRateSplashZone = GetTextToCharNew(MyS, N, DIV)
            CorrosionRateSoil = GetTextToCharNew(MyS, N, DIV)
            CorrosionRateIntertidalZone = GetTextToCharNew(MyS, N, DIV)
            ThickLossSplashZone = GetTextToCharNew(MyS, N, DIV)
            ThickLossSoil = GetTextToCharNew(MyS, N, DIV)
            ThickLossIntertidalZone = GetTextToCharNew(MyS, N, DIV)
            DefinitionsAreAbsolute = GetTextToCharNew(MyS, N, DIV)
            MeanHighWaterEL = GetTextToCharNew(MyS, N, DIV)
            MeanLowWaterEL = GetTextToCharNew(MyS, N, DIV)
            MeanLowWaterSplashDepth = GetTextToCharNew(MyS, N, DIV)
            MeanHighWaterSplashDepth = GetTextToCharNew(MyS, N, DIV)
            UseMinSectionPercent = GetTextToCharNew(MyS, N, DIV)
            MinSectionPercentRequired = GetTextToCharNew(MyS, N, DIV)
            MinThickness = GetTextToCharNew(MyS, N, vbCr)
        End Sub

        ''' <summary>
        ''' Captures the original S.Tf first as the ratio base, then computes the corroded thickness
        ''' at EL and rescales BM to it. It returns the new thickness and passes the total loss out
        ''' through TlossCalc.
        ''' </summary>
        Public Function AdjustSheetBeamProperties(ByRef BM As SteelBeam, ByRef EL As Double, ByRef ST As Stage, ByRef MyN As Integer, ByRef S As SheetPile, ByRef TlossCalc As Double, ByRef WallX As Double) As Double
            Dim oTF As Double = S.Tf 'original Tf
            Dim tNew As Double = SheetPile_Tnew(EL, ST, MyN, S, TlossCalc, WallX)
            AdjustBeamProperties(BM, tNew, oTF)
            Return tNew
        End Function
        ''' <summary>
        ''' Scales every section property linearly by tNew / tF and thins the web by the same
        ''' absolute amount as the flange. With tF 10, tNew 8 and tw 9, properties are multiplied by
        ''' 0.8 and tw becomes 7; tF must be nonzero.
        ''' </summary>
        Public Sub AdjustBeamProperties(ByRef BM As SteelBeam, ByRef tNew As Double, ByRef tF As Double)
            BM.Sxx = BM.Sxx * (tNew / tF)
            BM.Syy *= (tNew / tF)
            BM.A = BM.A * (tNew / tF)
            BM.Ixx = BM.Ixx * (tNew / tF)
            BM.Iyy *= (tNew / tF)
            BM.Zxx = BM.Zxx * (tNew / tF)
            BM.Zyy *= (tNew / tF)

            Dim DT As Double = tF - tNew
            BM.tf = tNew
            BM.tw -= DT
        End Sub
        ''' <summary>
        ''' Applies the same linear thickness ratio as AdjustBeamProperties, here to the sheet's own
        ''' Sxx.
        ''' </summary>
        Public Function SheetPile_AdjustedSxx(ByRef tFNew As Double, ByRef s As SheetPile) As Double
            Return s.Sxx * (tFNew / s.Tf)
        End Function

        ''' <summary>
        ''' Subtracts the combined two-face loss from S.Tf and floors the result at zero. For
        ''' example, Tf 9.5 with both faces in the splash zone under default rates loses 0.1875 +
        ''' 0.1875 = 0.375, giving 9.125. TlossCalculated receives the loss itself, not the clamped
        ''' thickness.
        ''' </summary>
        Public Function SheetPile_Tnew(ByRef EL As Double, ByRef ST As Stage, ByRef MyN As Integer, ByRef S As SheetPile, ByRef TlossCalculated As Double, ByRef WallX As Double) As Double
            Dim TF As Double = S.Tf
            Dim dt As Double = TLossBothSides(EL, ST, MyN, WallX)
            TlossCalculated = dt
            TF -= dt
            TF = Math.Max(TF, 0.0)
            Return TF
        End Function
        Public Function TLossBothSides(ByRef EL As Double, ByRef ST As Stage, ByRef MyN As Integer, ByRef WallX As Double) As Double
            'Return TLoss from Both corroded sides
            Dim tLossL As Double
            Dim tLossR As Double
            Dim ELhw As Double
            Dim ELlw As Double
            Dim ELsplash As Double
            Dim EbotSplash As Double

            ' Left is SIDE -1 with the soil level taken from the Y of the last SurfaceL point, and
            ' right is SIDE 1 using the first SurfaceR point. The band variables are reused, so
            ' the second SetELWelevations call must precede the right-side TLossOneSide.
            Dim SIDE As Integer = -1
            SetELWelevations(SIDE, MyN, ST, ELhw, ELlw, ELsplash, EbotSplash, WallX)
            tLossL = TLossOneSide(EL, ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y, ELhw, ELlw, ELsplash, EbotSplash)
            SIDE = 1
            SetELWelevations(SIDE, MyN, ST, ELhw, ELlw, ELsplash, EbotSplash, WallX)
            tLossR = TLossOneSide(EL, ST.SurfaceR(0).Y, ELhw, ELlw, ELsplash, EbotSplash)

            Return tLossL + tLossR
        End Function
        ''' <summary>
        ''' Outputs the high and low water levels and the top and bottom of the splash band for one
        ''' side. With absolute definitions SIDE and the stage are ignored. Otherwise the side's
        ''' water elevation is the base: water at 10 with offsets 0.5 and -1.5 and splash depths of
        ''' 1 gives high 10.5, low 8.5, splash top 11.5 and splash bottom 7.5.
        ''' </summary>
        Public Sub SetELWelevations(ByRef SIDE As Integer, ByRef MyN As Integer,
                                                ByRef ST As Stage,
                                                ByRef ELhighGWT As Double,
                                                ByRef ELlowGWT As Double,
                                                ByRef ELtopSPLASH As Double,
                                                ByRef ELbotSPLASH As Double,
                                                ByRef WallX As Double)
            If DefinitionsAreAbsolute = True Then
                ELhighGWT = MeanHighWaterEL
                ELlowGWT = MeanLowWaterEL
                ELtopSPLASH = ELhighGWT + MeanHighWaterSplashDepth
                ELbotSPLASH = ELlowGWT - MeanLowWaterSplashDepth
            Else
                Dim LW, DR As Double
                ST.GetLeftRightWaterElev(LW, DR, WallX)
                Dim ELmain As Double
                ' A SIDE other than -1 or 1 leaves the base elevation at zero.
                Select Case SIDE
                    Case -1 : ELmain = LW 'apply EL to left side
                    Case 1 : ELmain = DR 'apply EL to right side
                End Select

                ELhighGWT = ELmain + MeanHighWaterEL
                ELlowGWT = ELmain + MeanLowWaterEL
                ELtopSPLASH = ELhighGWT + MeanHighWaterSplashDepth
                ELbotSPLASH = ELlowGWT - MeanLowWaterSplashDepth
            End If

        End Sub

        ''' <summary>
        ''' Order matters: a point at or below the soil level counts as soil before any water band
        ''' is checked. From high water up to splash top and from splash bottom up to low water is
        ''' splash (type 0), strictly between low and high is type 1, below splash bottom is also
        ''' type 1, and above splash top nothing matches and the loss is 0. With bands
        ''' 10.5/8.5/11.5/7.5 and soil at 5: EL 12 gives 0, 11 splash, 9 type 1, 8 splash, 6 type 1,
        ''' 4 soil.
        ''' </summary>
        Public Function TLossOneSide(ByRef EL As Double, ByRef ELsoil As Double, ByRef ELhighGWT As Double, ByRef ELlowGWT As Double, ByRef ELtopSPLASH As Double, ByRef ELbotSPLASH As Double) As Double
            Dim ReturnValue As Double
            Dim TypeInt As Integer
            If EL <= ELsoil Then
                TypeInt = 2
                ReturnValue = ThickLoss(TypeInt)
            ElseIf EL <= ELtopSPLASH And EL >= ELhighGWT Then
                TypeInt = 0
                ReturnValue = ThickLoss(TypeInt)
            ElseIf EL < ELhighGWT And EL > ELlowGWT Then
                TypeInt = 1
                ReturnValue = ThickLoss(TypeInt)
            ElseIf EL <= ELlowGWT And EL >= ELbotSPLASH Then
                TypeInt = 0
                ReturnValue = ThickLoss(TypeInt)
            ElseIf EL < ELbotSPLASH Then
                TypeInt = 1
                ReturnValue = ThickLoss(TypeInt)
            End If
            Return ReturnValue
        End Function
        ''' <summary>
        ''' Returns half the zone's total loss as the loss for one face. TLossBothSides adds two
        ''' faces, and ReturnAdjustedSteelBeam subtracts twice a face loss from flange and web
        ''' plates. A type outside 0 to 2 returns 0.
        ''' </summary>
        Public Function ThickLoss(ByRef Type1 As Integer) As Double
            'type 0 = spkash zone (between top of splash and mean low water)
            'Type 1 = Intertidal Zone between mean low and mean high water (Intermittent zone)
            'Type 2 = Soil Zone 
            Dim ReturnValue As Double
            If AnalysisType = 0 Then
                Select Case Type1
                    Case 0 : ReturnValue = CorrosionRateSplashZone * DesignLife
                    Case 1 : ReturnValue = CorrosionRateIntertidalZone * DesignLife
                    Case 2 : ReturnValue = CorrosionRateSoil * DesignLife
                End Select
            Else 'Direct thickness Loss
                Select Case Type1
                    Case 0 : ReturnValue = ThickLossSplashZone
                    Case 1 : ReturnValue = ThickLossIntertidalZone
                    Case 2 : ReturnValue = ThickLossSoil
                End Select
            End If
            ' For example, the default rate 0.0075 per year over 50 years gives 0.375, halved to
            ' 0.1875 per face.
            ReturnValue *= 0.5
            Return ReturnValue
        End Function


        ''' <summary>
        ''' Rebuilds BM's section properties for the loss on each face at EL, choosing formulas by
        ''' BM.Type; types not listed come back unchanged. The face losses come from the same
        ''' SetELWelevations and TLossOneSide sequence as TLossBothSides.
        ''' </summary>
        Public Function ReturnAdjustedSteelBeam(ByRef BM As SteelBeam, ByRef EL As Double, ByRef ST As Stage, ByRef MyN As Integer, ByRef WallX As Double) As SteelBeam
            Dim ReturnValue As SteelBeam = BM
            Dim tlossL As Double
            Dim tlossR As Double
            Dim ELhighGWT As Double
            Dim ELlowGWT As Double
            Dim ELtopSPLASH As Double
            Dim ELbotSPLASH As Double

            Dim SIDE As Integer = -1
            SetELWelevations(SIDE, MyN, ST, ELhighGWT, ELlowGWT, ELtopSPLASH, ELbotSPLASH, WallX)
            tlossL = TLossOneSide(EL, ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y, ELhighGWT, ELlowGWT, ELtopSPLASH, ELbotSPLASH)
            SIDE = 1
            SetELWelevations(SIDE, MyN, ST, ELhighGWT, ELlowGWT, ELtopSPLASH, ELbotSPLASH, WallX)
            tlossR = TLossOneSide(EL, ST.SurfaceR(0).Y, ELhighGWT, ELlowGWT, ELtopSPLASH, ELbotSPLASH)

            ' With no loss on either face the beam is returned as is, which also avoids the
            ' divisions by original properties below.
            If tlossL = 0 And tlossR = 0 Then Return ReturnValue

            Select Case BM.Type
                Case 0, 3
                    ' Each flange loses twice its own side's face loss, the flange width loses
                    ' twice the larger face loss, and the web uses the left loss unless ST.DR_Side
                    ' is positive.
                    Dim TfL As Double = Math.Max(BM.tf - tlossL * 2, 0.0)
                    Dim TfR As Double = Math.Max(BM.tf - tlossR * 2, 0.0)

                    Dim tw As Double = Math.Max(BM.tw - 2 * tlossL, 0.0)
                    If ST.DR_Side > 0 Then tw = Math.Max(BM.tw - 2 * tlossR, 0.0)
                    ' D is the clear web depth between the original flanges. Example: tf 10, tw 8,
                    ' bf 100 and D 200 with 0.5 per face give flanges 9, web 7, width 99, clear
                    ' depth 180, overall depth 198 and area 3042.
                    Dim D As Double = ReturnValue.D - 2 * BM.tf
                    Dim bF As Double = BM.bf - 2 * Math.Max(tlossL, tlossR)

                    Dim Db As Double = D + TfR + TfL
                    Dim A As Double = TfL * bF + D * tw + TfR * bF  'Area of cross section

                    ' A vanished web or a non-positive area returns a fresh beam carrying only bf,
                    ' D, tf and A, with every other property at its default.
                    If tw = 0 Or A <= 0 Then
                        Dim NullBeam As SteelBeam
                        NullBeam.bf = bF
                        NullBeam.D = Db
                        NullBeam.tf = Math.Min(TfL, TfR)
                        NullBeam.A = Math.Max(A, 0)
                        Return NullBeam 'means no interior webs
                    End If

                    ' Centroid depth from the top is the full Db by bF rectangle less the two
                    ' voids beside the web, whose centroid lies TfL + D/2 down. In the example
                    ' above, (1,940,598 - 1,639,440) / 3042 = 99, the mid-depth, since the flanges
                    ' are equal.
                    Dim Yt As Double = (Db * bF * 0.5 * Db - D * (bF - tw) * (0.5 * D + TfL)) / A 'Location of centroid from the top of yhe cross section
                    ' Parallel-axis sum of the TfL flange at the top, the TfR flange at the bottom
                    ' and the web between them.
                    ReturnValue.Ixx = bF * Math.Pow(TfR, 3.0) / 12.0 + TfR * bF * Math.Pow((Db - 0.5 * TfR) - Yt, 2.0) +
                                    bF * Math.Pow(TfL, 3.0) / 12.0 + TfL * bF * Math.Pow(Yt - 0.5 * TfL, 2.0) +
                                    tw * Math.Pow(D, 3.0) / 12.0 + Math.Pow(Yt - (TfL + 0.5 * D), 2.0) * tw * D
                    ' The elastic modulus uses the farther extreme fibre. The plastic modulus is
                    ' scaled by the new-to-original elastic modulus ratio rather than recomputed,
                    ' so the original Sxx must be nonzero.
                    ReturnValue.Sxx = Math.Min(ReturnValue.Ixx / (Db - Yt), ReturnValue.Ixx / Yt)
                    ReturnValue.Zxx *= ReturnValue.Sxx / BM.Sxx
                    ' The minor-axis terms need no offsets because both flanges and the web share
                    ' one vertical centreline.
                    ReturnValue.Iyy = TfR * Math.Pow(bF, 3.0) / 12.0 + D * Math.Pow(tw, 3.0) / 12.0 + TfL * Math.Pow(bF, 3.0) / 12.0
                    ReturnValue.Syy = ReturnValue.Iyy / (0.5 * bF)
                    ReturnValue.Zyy *= ReturnValue.Syy / BM.Syy

                    ReturnValue.A = A
                    ReturnValue.tf = Math.Min(TfL, TfR)
                    ReturnValue.tw = tw
                    ReturnValue.bf = bF
                Case 1
                    ' The pipe wall loses the mean face loss, and the outer diameter shrinks by
                    ' twice the wall reduction. D 500 and tP 12 with 0.5 per face give tP 11.5 and
                    ' Db 499.
                    Dim tP As Double = Math.Max(BM.tP - 0.5 * (tlossL + tlossR), 0.0)
                    Dim Db As Double = ReturnValue.D - (ReturnValue.tP * 2) + (tP * 2)

                    ReturnValue.Ixx = PipeI(Db, tP, 12)
                    ReturnValue.Iyy = ReturnValue.Ixx
                    ReturnValue.Sxx = PipeSxx(Db, tP, 12)
                    ReturnValue.Syy = ReturnValue.Sxx
                    ReturnValue.Zxx = PipeZ(Db, tP, 12)
                    ReturnValue.Zyy = ReturnValue.Zxx

                    ReturnValue.A = PipeA(Db, tP, 12)
                    ReturnValue.D = Db
                    ReturnValue.tP = tP
                    ReturnValue.J = PipeJ(Db, tP, 12)
                Case 5
                    Dim tP As Double = Math.Max(BM.tP - 0.5 * (tlossL + tlossR), 0.0)
                    ' The diameter shrinks by the sum of the face losses, and the wall is then set
                    ' to the full radius, so the pipe routines receive a section with no hole.
                    Dim Db As Double = Math.Max(ReturnValue.D - (tlossL + tlossR), 0.0)
                    tP = Db / 2
                    ReturnValue.Ixx = PipeI(Db, tP, 12)
                    ReturnValue.Iyy = ReturnValue.Ixx
                    ReturnValue.Sxx = PipeSxx(Db, tP, 12)
                    ReturnValue.Syy = ReturnValue.Sxx
                    ReturnValue.Zxx = PipeZ(Db, tP, 12)
                    ReturnValue.Zyy = ReturnValue.Zxx

                    ReturnValue.A = PipeA(Db, tP, 12)
                    ReturnValue.D = Db
                    ReturnValue.tP = tP
                    ReturnValue.J = PipeJ(Db, tP, 12)
                Case 6
                    ' Each dimension of the solid rectangle loses the sum of the face losses, and
                    ' properties scale by cube and square ratios. For example, 100 by 50 with 1
                    ' per face becomes 98 by 48, multiplying Ixx by 0.98³ × 0.96, about 0.904.
                    Dim Db As Double = ReturnValue.D - tlossL - tlossR
                    Dim bf As Double = ReturnValue.bf - (tlossL + tlossR)
                    Dim A As Double = bf * Db
                    ReturnValue.A *= A / (BM.D * BM.bf)
                    ReturnValue.Ixx *= Math.Pow(Db / BM.D, 3.0) * (bf / BM.bf)
                    ReturnValue.Iyy *= Math.Pow(bf / BM.bf, 3.0) * (Db / BM.D)
                    ReturnValue.Sxx *= Math.Pow(Db / BM.D, 2.0) * (bf / BM.bf)
                    ReturnValue.Syy *= Math.Pow(bf / BM.bf, 2.0) * (Db / BM.D)
                    ReturnValue.Zxx *= Math.Pow(Db / BM.D, 2.0) * (bf / BM.bf)
                    ReturnValue.Zyy *= Math.Pow(bf / BM.bf, 2.0) * (Db / BM.D)
                Case 2
                    'BOX SECTION OR CONCRETE FILLED BOX
                    Dim Db As Double = ReturnValue.D - tlossL - tlossR
                    Dim bf As Double = ReturnValue.bf - (tlossL + tlossR)

                    ' Wall, web and plate thicknesses lose the mean face loss while the outer
                    ' dimensions lose the sum.
                    Dim tf As Double = Math.Max(ReturnValue.tf - 0.5 * (tlossL + tlossR), 0.0)
                    Dim tw As Double = Math.Max(ReturnValue.tw - 0.5 * (tlossL + tlossR), 0.0)
                    Dim tP As Double = Math.Max(ReturnValue.tP - 0.5 * (tlossL + tlossR), 0.0)

                    ' Hollow-rectangle area, inertia and modulus are evaluated for both corroded
                    ' and original dimensions. The stored properties are then multiplied by their
                    ' ratios rather than replaced.
                    Dim A As Double = bf * Db - (Db - 2 * tf) * (bf - 2 * tw)
                    ReturnValue.A *= A / (BM.bf * BM.D - (BM.D - 2 * BM.tf) * (BM.bf - 2 * BM.tw))
                    Dim I1 As Double = (bf * Math.Pow(Db, 3.0) - (bf - tw * 2) * Math.Pow(Db - (2 * tf), 3.0)) / 12
                    Dim I2 As Double = (Math.Pow(bf, 3.0) * Db - Math.Pow(bf - tw * 2, 3.0) * (Db - (2 * tf))) / 12
                    Dim I3 As Double = (BM.bf * Math.Pow(BM.D, 3.0) - (BM.bf - BM.tw * 2) * Math.Pow(BM.D - (2 * BM.tf), 3.0)) / 12
                    Dim I4 As Double = (Math.Pow(BM.bf, 3.0) * BM.D - Math.Pow(BM.bf - BM.tw * 2, 3.0) * (BM.D - (2 * BM.tf))) / 12

                    ReturnValue.Ixx *= I1 / I3
                    ReturnValue.Iyy *= I2 / I4
                    ReturnValue.tw = tw
                    ReturnValue.tP = tP

                    Dim S1 As Double = (bf * Math.Pow(Db, 2.0) - (bf - tw * 2) * Math.Pow(Db - (2 * tf), 2.0)) / 6
                    Dim S2 As Double = (Math.Pow(bf, 2.0) * Db - Math.Pow(bf - tw * 2, 2.0) * (Db - (2 * tf))) / 6
                    Dim S3 As Double = (BM.bf * Math.Pow(BM.D, 2.0) - (BM.bf - BM.tw * 2) * Math.Pow(BM.D - (2 * BM.tf), 2.0)) / 6
                    Dim S4 As Double = (Math.Pow(BM.bf, 2.0) * BM.D - Math.Pow(BM.bf - BM.tw * 2, 2.0) * (BM.D - (2 * BM.tf))) / 6

                    ReturnValue.Sxx *= S1 / S3
                    ReturnValue.Syy *= S2 / S4
                    ReturnValue.Zxx *= S1 / S3
                    ReturnValue.Zyy *= S2 / S4
            End Select
            Return ReturnValue
        End Function

        ''' <summary>
        ''' Scales the combi-wall equivalent beam by the stiffness and modulus lost in its parts:
        ''' nBeams king beams corroded through ReturnAdjustedSteelBeam plus one sheet-pile
        ''' equivalent beam corroded through AdjustSheetBeamProperties. Only Ixx, Sxx and Zxx of
        ''' BMequivalent change, and Zxx follows the Sxx ratio.
        ''' </summary>
        Public Function CombiWallReturnEquivalentBeam(ByRef BMequivalent As SteelBeam, ByRef SheetInit As SheetPile, ByRef EL As Double, ByRef ST As Stage,
                                                ByRef MyN As Integer, ByRef WallX As Double, ByRef nBeams As Integer,
                                                ByRef KingBeam As SteelBeam, ByRef SpaceWalls As Double,
                                                ByRef Esteel As Double, ByRef FySteel As Double, ByRef MyI As ProjectInformation) As SteelBeam
            'corrosion of beam
            'apply thickness Loss To Beam
            '   King Beam
            '   Equivalent Beam
            'return sum of Sxx
            Dim ReturnVal As SteelBeam = BMequivalent


            Dim BM As SteelBeam = ReturnAdjustedSteelBeam(KingBeam, EL, ST, MyN, WallX) 'adjusted steel beam

            ' The equivalent sheet beam is built with a width argument of twice the sheet width b
            ' times MyI.ConvDX.
            Dim sum2 As Double = 2 * SheetInit.b * MyI.ConvDX
            Dim BMeq As SteelBeam = ReturnEquivalentBeamFromSheetPile(SheetInit, Esteel, FySteel, sum2, MyI) 'equivalent sheet beam
            Dim BMeq2 As SteelBeam = BMeq
            Dim dtNull As Double 'not used because already accounted for
            AdjustSheetBeamProperties(BMeq2, EL, ST, MyN, SheetInit, dtNull, WallX)


            ' Example: king Ixx 1000 with nBeams 2 plus sheet Ixx 200 sums to 2200. Corroded
            ' values of 900 and 180 sum to 1980, so the equivalent Ixx is multiplied by 0.9.
            Dim IsumOrig As Double = KingBeam.Ixx * nBeams + BMeq.Ixx
            Dim SsumOrig As Double = KingBeam.Sxx * nBeams + BMeq.Sxx
            Dim IsumNew As Double = BM.Ixx * nBeams + BMeq2.Ixx
            Dim SsumNew As Double = BM.Sxx * nBeams + BMeq2.Sxx

            ReturnVal.Ixx *= IsumNew / IsumOrig
            ReturnVal.Sxx *= SsumNew / SsumOrig
            ReturnVal.Zxx *= SsumNew / SsumOrig
            Return ReturnVal
        End Function

    End Class
End Module
