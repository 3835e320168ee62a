''' <summary>
''' Holds one soil property sample: its value, 3D position, depth, boring and soil type, and the
''' input values attached to it. Shared helpers summarize lists of samples and map integer type
''' codes to labels, units and rounding digits. The Item_ constants code which property ItemType
''' holds, and the Input_ constants code the input kinds that the label, unit and rounding lookups
''' translate. FindAverage supplies the mean that FindStandardDeviation takes as its second
''' argument, so the two are called in that order. Clone copies a point into its own lists, while
''' CloneBasic keeps only position and classification.
''' </summary>
Module MOD_SoilStatPoint

    Public Class SoilStatPoint
        ''' <summary>
        ''' The sample value that FindMax, FindMin, FindAverage and FindStandardDeviation read.
        ''' </summary>
        Public VAL As Double
        Public MyXML As New MyXML_Result
        ''' <summary>
        ''' List of type and value pairs; ReturnInputValByType searches it for the first entry of a
        ''' given type, and Clone copies it into a new list.
        ''' </summary>
        Public InputVals As New List(Of SoilInputVal)

        Public x As Double
        Public y As Double
        Public z As Double
        Public depth As Double
        ''' <summary>
        ''' Both -1 defaults here and on EquationReference stay in place until assigned, and Clone
        ''' carries them over as they are, as CloneBasic does for SoilTypeIndex.
        ''' </summary>
        Public SoilTypeIndex As Integer = -1
        ''' <summary>
        ''' Holds one of the Item_ codes below; its default of 0 equals Item_Friction, so a point
        ''' that never sets it is labelled as friction by ReturnItemType.
        ''' </summary>
        Public ItemType As Integer
        Public EquationReference As Integer = -1

        Public BoringIndex As Integer

        ''' <summary>
        ''' Item codes 0 to 9; Items_Max is the highest code, not a count, so there are Items_Max +
        ''' 1 = 10 items.
        ''' </summary>
        Public Const Item_Friction = 0
        Public Const Item_Su = 1
        Public Const Item_Density = 2
        Public Const Item_c = 3
        Public Const Item_E = 4
        Public Const Item_DR = 5
        Public Const Item_e50 = 6
        Public Const Item_kReese = 7
        Public Const Item_OCR = 8
        Public Const Item_Bond = 9
        Public Const Items_Max = 9

        ''' <summary>
        ''' Input codes 0 to 14, used by GetInputDescription, ReturnRoundDigits and ReturnUnits;
        ''' each of those handles all fifteen and falls back to an empty string or 0 for any other
        ''' number.
        ''' </summary>
        Public Const Input_SPT = 0 'based on SPT
        Public Const Input_SPT_Corrected = 1 ' based on corrected SPT
        Public Const Input_CPT = 2 ' based on cpt
        Public Const Input_DR = 3 ' based on DR
        Public Const Input_SVT = 4 ' SeimicTest based
        Public Const Input_SVE = 5 ' SeimicEqTest based
        Public Const Input_Depth = 6
        Public Const Input_PI = 7
        Public Const Input_LL = 8
        Public Const Input_SPT_N60 = 9
        Public Const Input_SPT_N1_60 = 10
        Public Const Input_FRICTION = 11
        Public Const Input_PRESSL = 12
        Public Const Input_PL = 13
        Public Const Input_OCR = 14

        Public Shared Function FindMax(ByRef v As List(Of SoilStatPoint)) As Double
            Dim Q As Double = Double.NaN
            ' An empty list gives NaN rather than raising an error, and FindMin does the same.
            If v.Count <= 0 Then Return Q
            Q = v.Item(0).VAL
            For i = 0 To v.Count - 1
                ' The loop revisits item 0, which cannot change Q; a NaN VAL anywhere makes the
                ' result NaN, because Math.Max propagates NaN.
                Q = Math.Max(Q, v.Item(i).VAL)
            Next
            Return Q
        End Function

        Public Shared Function FindMin(ByRef v As List(Of SoilStatPoint)) As Double
            Dim Q As Double = Double.NaN
            If v.Count <= 0 Then Return Q
            Q = v.Item(0).VAL
            For i = 0 To v.Count - 1
                ' Math.Min also propagates NaN, so one NaN VAL makes the minimum NaN.
                Q = Math.Min(Q, v.Item(i).VAL)
            Next
            Return Q
        End Function

        Public Shared Function FindAverage(ByRef v As List(Of SoilStatPoint)) As Double
            Dim Q As Double = Double.NaN
            If v.Count < 0 Then Return Q
            Q = 0
            For i = 0 To v.Count - 1
                Q += v.Item(i).VAL
            Next
            ' For an empty list the sum 0 is divided by count 0, which in Double arithmetic gives
            ' NaN and so matches FindMax and FindMin; values 2, 4 and 9 give 15 / 3 = 5.
            Q = Q / v.Count
            Return Q
        End Function

        ''' <summary>
        ''' AVE is the mean from FindAverage. The standard deviation of the points about it, so
        ''' values 2, 4 and 9 with AVE 5 give Sqrt((9 + 1 + 16) / 3) = 2.94. An empty list gives
        ''' NaN.
        ''' </summary>
        Public Shared Function FindStandardDeviation(ByRef v As List(Of SoilStatPoint), ByRef AVE As Double) As Double
            Dim M As Integer = v.Count - 1
            Dim w As Double
            Dim Q As Double
            For i = 0 To M
                Q += (v.Item(i).VAL - AVE) ^ 2
            Next
            ' M + 1 is the count, so the squared deviations are divided by n (the population
            ' form), not by n - 1.
            w = Math.Sqrt(Q / (M + 1))
            Return w
        End Function

        ''' <summary>
        ''' Copies every field into a new point; with OptCopyXmlCalc False the copy keeps the fresh
        ''' MyXML it was created with, and no rows are copied.
        ''' </summary>
        Public Function Clone(ByVal OptCopyXmlCalc As Boolean) As SoilStatPoint
            Dim S As New SoilStatPoint

            S.VAL = VAL
            S.x = x
            S.y = y
            S.z = z
            S.depth = depth
            S.SoilTypeIndex = SoilTypeIndex
            S.ItemType = ItemType
            S.EquationReference = EquationReference
            S.BoringIndex = BoringIndex

            ' The copy gets its own list, so adding or removing inputs on it leaves this point's
            ' list untouched; SoilInputVal is a structure, so each entry is copied by value.
            For Each it In InputVals
                Dim cc As SoilInputVal = it
                S.InputVals.Add(cc)
            Next

            If OptCopyXmlCalc Then
                ' Rows are added one by one into the new point's MyXML rather than sharing this
                ' point's row collection.
                For Each it In MyXML.MyRow
                    Dim cs As String = it
                    S.MyXML.MyRow.Add(cs)
                Next
            End If

            Return S
        End Function

        ''' <summary>
        ''' Copies only position, depth, soil type and boring, so the new point has VAL 0, ItemType
        ''' 0, EquationReference -1 and empty InputVals.
        ''' </summary>
        Public Function CloneBasic() As SoilStatPoint
            Dim S As New SoilStatPoint

            S.x = x
            S.y = y
            S.z = z
            S.depth = depth
            S.SoilTypeIndex = SoilTypeIndex
            S.BoringIndex = BoringIndex

            Return S
        End Function

        ''' <summary>
        ''' The short and long labels differ only for DR, PI, LL, PRESSL, PL and OCR, so Input_PI
        ''' gives PI or Plasticity index PI; Input_Depth gives Depth: with a trailing colon and
        ''' space in both forms.
        ''' </summary>
        Public Shared Function GetInputDescription(ByRef InputType As Integer, OptionShort As Boolean) As String
            If OptionShort Then
                Select Case InputType
                    Case SoilStatPoint.Input_SPT : Return "Nspt"
                    Case SoilStatPoint.Input_SPT_Corrected : Return "Nspt.cor"
                    Case SoilStatPoint.Input_CPT : Return "CPT"
                    Case SoilStatPoint.Input_DR : Return "DR"
                    Case SoilStatPoint.Input_SVT : Return GREEK_Sigma & ".vt"
                    Case SoilStatPoint.Input_SVE : Return GREEK_Sigma & ".ve"
                    Case SoilStatPoint.Input_Depth : Return "Depth: "
                    Case SoilStatPoint.Input_PI : Return "PI"
                    Case SoilStatPoint.Input_LL : Return "LL"
                    Case SoilStatPoint.Input_SPT_N60 : Return "N60"
                    Case SoilStatPoint.Input_SPT_N1_60 : Return "(N1)60"
                    Case SoilStatPoint.Input_FRICTION : Return GREEK_PHI
                    Case SoilStatPoint.Input_PRESSL : Return "Plim"
                    Case SoilStatPoint.Input_PL : Return "PL"
                    Case SoilStatPoint.Input_OCR : Return "OCR"
                End Select
            Else
                Select Case InputType
                    Case SoilStatPoint.Input_SPT : Return "Nspt"
                    Case SoilStatPoint.Input_SPT_Corrected : Return "Nspt.cor"
                    Case SoilStatPoint.Input_CPT : Return "CPT"
                    Case SoilStatPoint.Input_DR : Return "Relative density DR"
                    Case SoilStatPoint.Input_SVT : Return GREEK_Sigma & ".vt"
                    Case SoilStatPoint.Input_SVE : Return GREEK_Sigma & ".ve"
                    Case SoilStatPoint.Input_Depth : Return "Depth: "
                    Case SoilStatPoint.Input_PI : Return "Plasticity index PI"
                    Case SoilStatPoint.Input_LL : Return "Liquid limit LL"
                    Case SoilStatPoint.Input_SPT_N60 : Return "N60"
                    Case SoilStatPoint.Input_SPT_N1_60 : Return "(N1)60"
                    Case SoilStatPoint.Input_FRICTION : Return GREEK_PHI
                    Case SoilStatPoint.Input_PRESSL : Return "Pressuremeter limit PL"
                    Case SoilStatPoint.Input_PL : Return "Plastic Limit PL"
                    Case SoilStatPoint.Input_OCR : Return "Overconsolidation ratio OCR"
                End Select
            End If

            ' Reached only for a code outside 0 to 14.
            Return ""
        End Function

        Public Shared Function ReturnRoundDigits(ByRef InputType As Integer) As Integer
            Select Case InputType
                Case SoilStatPoint.Input_SPT : Return 2
                Case SoilStatPoint.Input_SPT_Corrected : Return 2
                Case SoilStatPoint.Input_CPT : Return 2
                Case SoilStatPoint.Input_DR : Return 2
                Case SoilStatPoint.Input_FRICTION : Return 2

                ' Stress inputs follow the project rounding setting plus two digits, so RoundF 2
                ' gives 4 digits.
                Case SoilStatPoint.Input_SVT : Return (Project3D.GeneralInfo.RoundF + 2)
                Case SoilStatPoint.Input_SVE : Return (Project3D.GeneralInfo.RoundF + 2)
                Case SoilStatPoint.Input_Depth : Return 3
                Case SoilStatPoint.Input_PI : Return 1
                Case SoilStatPoint.Input_PL : Return 1
                Case SoilStatPoint.Input_LL : Return 1
                Case SoilStatPoint.Input_SPT_N60 : Return 2
                Case SoilStatPoint.Input_SPT_N1_60 : Return 2
                Case SoilStatPoint.Input_PRESSL : Return 3
                Case SoilStatPoint.Input_OCR : Return 3
            End Select
            ' Every Input_ code from 0 to 14 is listed above, so 0 comes back only for other
            ' numbers.
            Return 0
        End Function

        Public Shared Function ReturnUnits(ByRef InputType As Integer, ByRef MyI As ProjectInformation) As String
            Select Case InputType
                ' SPT-style counts read bpf in the US unit system and b/30cm otherwise; CPT and
                ' OCR return a single space, which differs from the empty string returned for an
                ' unknown code.
                Case SoilStatPoint.Input_SPT : Return If(MyI.UnitSystem = eUNIT_SYSTEM.US, "bpf", "b/30cm")
                Case SoilStatPoint.Input_SPT_Corrected : Return If(MyI.UnitSystem = eUNIT_SYSTEM.US, "bpf", "b/30cm")
                Case SoilStatPoint.Input_CPT : Return " "
                Case SoilStatPoint.Input_DR : Return "%"
                Case SoilStatPoint.Input_FRICTION : Return "deg"
                Case SoilStatPoint.Input_SVT : Return MyI.UnitS
                Case SoilStatPoint.Input_SVE : Return MyI.UnitS
                Case SoilStatPoint.Input_Depth : Return MyI.UnitL
                Case SoilStatPoint.Input_PI : Return "%"
                Case SoilStatPoint.Input_PL : Return "%"
                Case SoilStatPoint.Input_LL : Return "%"
                Case SoilStatPoint.Input_SPT_N60 : Return If(MyI.UnitSystem = eUNIT_SYSTEM.US, "bpf", "b/30cm")
                Case SoilStatPoint.Input_SPT_N1_60 : Return If(MyI.UnitSystem = eUNIT_SYSTEM.US, "bpf", "b/30cm")
                Case SoilStatPoint.Input_PRESSL : Return MyI.UnitFy
                Case SoilStatPoint.Input_OCR : Return " "
            End Select
            Return ""
        End Function


        ''' <summary>
        ''' Labels this point's own ItemType through the shared overload.
        ''' </summary>
        Public Function ReturnItemType() As String
            Return ReturnItemType(ItemType)
        End Function
        Public Shared Function ReturnItemType(ByRef MyItemType As Integer) As String
            Select Case MyItemType
                Case SoilStatPoint.Item_Friction : Return GREEK_PHI
                Case SoilStatPoint.Item_Su : Return "Su"
                Case SoilStatPoint.Item_Density : Return GREEK_GAMMA & ".t"
                Case SoilStatPoint.Item_c : Return "c'"
                Case SoilStatPoint.Item_E : Return "E"
                Case SoilStatPoint.Item_DR : Return "DR"
                Case SoilStatPoint.Item_e50 : Return GREEK_Epsilon & "50"
                Case SoilStatPoint.Item_kReese : Return "k.Reese"
                Case SoilStatPoint.Item_OCR : Return "OCR"
                Case SoilStatPoint.Item_Bond : Return "qBond"
            End Select
            Return ""
        End Function

        ''' <summary>
        ''' Takes the project information first, unlike ReturnUnits; e50 and OCR return a space, and
        ''' kReese gives psi in the US system and the stress unit UnitS otherwise.
        ''' </summary>
        Public Shared Function ReturnItemTypeUnits(ByRef MyI As ProjectInformation, ByRef MyItemType As Integer) As String
            Select Case MyItemType
                Case SoilStatPoint.Item_Friction : Return "deg"
                Case SoilStatPoint.Item_Su : Return MyI.UnitC
                Case SoilStatPoint.Item_Density : Return MyI.UnitDS
                Case SoilStatPoint.Item_c : Return MyI.UnitC
                Case SoilStatPoint.Item_E : Return MyI.UnitS
                Case SoilStatPoint.Item_DR : Return "%"
                Case SoilStatPoint.Item_e50 : Return " "
                Case SoilStatPoint.Item_kReese : Return If(MyI.UnitSystem = eUNIT_SYSTEM.US, "psi", MyI.UnitS)
                Case SoilStatPoint.Item_OCR : Return " "
                Case SoilStatPoint.Item_Bond : Return MyI.UnitQ
            End Select
            Return ""
        End Function

        ''' <summary>
        ''' Returns a copy of the first entry whose Type matches; when none matches the result has
        ''' Type -1 and val 0, so callers test Type against -1 rather than checking for Nothing.
        ''' </summary>
        Public Function ReturnInputValByType(ByRef myItmType As Integer) As SoilInputVal
            Dim Q As SoilInputVal
            Q.Type = -1
            For Each it In InputVals
                If it.Type = myItmType Then Return it
            Next
            Return Q
        End Function

    End Class

    ''' <summary>
    ''' A value type, so assignment, Clone and ReturnInputValByType all hand out copies, and
    ''' changing a returned entry does not change the stored one.
    ''' </summary>
    Public Structure SoilInputVal
        Public val As Double
        Public Type As Integer
    End Structure

End Module
