''' <summary>
''' Holds the settings that choose how soil parameters are estimated from SPT data. These are an
''' integer code that selects a friction-angle correlation from the constants below, flags for
''' estimating su, Ko/OCR and E, a range percentage and a CPT analysis mode. CopyTo duplicates the
''' settings, and they are persisted in two ways. One is a delimited text form whose trailing lines
''' depend on a file version number. The other is an XML element whose children are matched by name
''' when read back.
''' </summary>
Module MOD_Soil_Equations

    Public Class Soil_Equations

        Public Const SoilFrictionSPT_DoNotUse As Integer = 0
        Public Const SoilFrictionSPT_Perko As Integer = 1
        Public Const SoilFrictionSPT_Ftc As Integer = 2

        '2007 : Kulhawy & Chen
        Public Const SoilFrictionSPT_Kullhawy_Chen2007 As Integer = 3

        Public Const SoilFrictionSPT_Peck As Integer = 4  '1974 Peck and add the 2% increase for fine sand/silts

        Public Const SoilFrictionSPT_PILOT As Integer = 5 'Use the Pilot

        ''1977
        Public Const SoilFrictionSPT_Clays_Parry_1977 As Integer = 6

        'BRAS Method .. This is for sand, silt, and clays no need

        Public Const SoilFrictionSPT_Kullhawy_Mayne1990 As Integer = 7

        Public Const SoilFrictionSPT_Sabatini_2000 As Integer = 8

        ''' <summary>
        ''' Holds one of the SoilFrictionSPT_ constants, which SoilFrictionFromSPT returns
        ''' unchanged.
        ''' </summary>
        Public SoilFrictionSPT_Equation As Integer
        Public Function SoilFrictionFromSPT() As Integer
            SoilFrictionFromSPT = SoilFrictionSPT_Equation
        End Function

        Public Sub CopyTo(ByRef S As Soil_Equations)
            ' A new instance is assigned to the ByRef argument, so the caller's variable points to
            ' a fresh object and any object it held before is not modified.
            S = New Soil_Equations
            S.SoilFrictionSPT_Equation = SoilFrictionSPT_Equation
            S.EstimateKoOCR_FromSPT = EstimateKoOCR_FromSPT
            S.EstimateSu_FromSPT = EstimateSu_FromSPT
            S.EstimateE_FromSPT = EstimateE_FromSPT
            S.RANGE_PERCENT = RANGE_PERCENT 'Used for calculation of su in clays, use 10%(0.1) to 20% (0.2)
            S.CPT_AnalysisMode = CPT_AnalysisMode
        End Sub

        Public EstimateSu_FromSPT As Boolean, EstimateKoOCR_FromSPT As Boolean, EstimateE_FromSPT As Boolean
        Public RANGE_PERCENT As Double = 20 'Used for calculation of su in clays, use 10%(0.1) to 20% (0.2)

        Public Function ToString(ByRef DIVS As String, ByRef MyVER As Double) As String
            ' The first line holds the equation code, the Ko/OCR flag and the su flag separated by
            ' DIVS and ends in CR LF. Booleans are written as True or False.
            ToString = CStr(SoilFrictionSPT_Equation) & DIVS &
                CStr(EstimateKoOCR_FromSPT) & DIVS &
                CStr(EstimateSu_FromSPT) & vbCrLf
            ' Versions 12.84 and later add RANGE_PERCENT on its own line, and 12.86 and later also
            ' add CPT_AnalysisMode. FromString must be given the same version to read the same
            ' number of lines.
            If MyVER >= 12.84 Then
                ToString &= CStr(RANGE_PERCENT) & vbCrLf
            End If
            If MyVER >= 12.86 Then
                ToString &= CStr(CPT_AnalysisMode) & vbCrLf
            End If
        End Function

        Public Sub FromString(ByRef e As String, ByRef DIVS As String, ByRef n As Integer, ByRef MyVER As Double)
            ' Reads must follow the field order of ToString: the first two fields end at DIVS and
            ' the su flag ends at the carriage return. The strings are converted implicitly to
            ' Integer and Boolean.
            SoilFrictionSPT_Equation = GetTextToCharNew(e, n, DIVS)
            EstimateKoOCR_FromSPT = GetTextToCharNew(e, n, DIVS)
            EstimateSu_FromSPT = GetTextToCharNew(e, n, ControlChars.Cr)
            ' For older versions these fields are not read and keep their current values.
            If MyVER >= 12.84 Then
                RANGE_PERCENT = GetTextToCharNew(e, n, ControlChars.Cr)
            End If
            If MyVER >= 12.86 Then
                CPT_AnalysisMode = GetTextToCharNew(e, n, ControlChars.Cr)
            End If
        End Sub
        ''' <summary>
        ''' Defaults to the interpreted-profile mode, 0.
        ''' </summary>
        Public CPT_AnalysisMode As Integer = CPT_AnalysisMode_UseInterpretedProfile
        Public Const CPT_AnalysisMode_UseInterpretedProfile As Integer = 0
        Public Const CPT_AnalysisMode_Exact As Integer = 1

        Public Sub WriteToXML(ByRef w As System.Xml.XmlWriter, ByRef ID As String)
            w.WriteStartElement("Soil_Equations")
            w.WriteAttributeString("ID", ID)
            ' Values are converted to text implicitly, and the element names must match the cases
            ' in ReadXML.
            Call w.WriteElementString("SoilFrictionSPT_Equation", SoilFrictionSPT_Equation)
            Call w.WriteElementString("EstimateSu_FromSPT", EstimateSu_FromSPT)
            Call w.WriteElementString("EstimateKoOCR_FromSPT", EstimateKoOCR_FromSPT)
            Call w.WriteElementString("EstimateE_FromSPT", EstimateE_FromSPT)
            Call w.WriteElementString("RANGE_PERCENT", RANGE_PERCENT)
            Call w.WriteElementString("CPT_AnalysisMode", CPT_AnalysisMode)
            w.WriteEndElement()
        End Sub

        Public Sub ReadXML(ByRef wn As Xml.XmlNode)
            ' Children are matched by local name in any order. Unknown elements are ignored, and
            ' absent ones leave their field as it was.
            For Each subNode As Xml.XmlNode In wn
                Select Case subNode.LocalName
                    Case "SoilFrictionSPT_Equation" : SoilFrictionSPT_Equation = subNode.InnerText
                    Case "EstimateSu_FromSPT" : EstimateSu_FromSPT = subNode.InnerText
                    Case "EstimateKoOCR_FromSPT" : EstimateKoOCR_FromSPT = subNode.InnerText
                    Case "EstimateE_FromSPT" : EstimateE_FromSPT = subNode.InnerText
                    Case "RANGE_PERCENT" : RANGE_PERCENT = subNode.InnerText
                    Case "CPT_AnalysisMode" : CPT_AnalysisMode = subNode.InnerText
                End Select
            Next
        End Sub

    End Class

End Module
