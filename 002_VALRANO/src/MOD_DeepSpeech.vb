''' <summary>
''' Voice commands reach the program as text commands (there is no speech engine). A command text
''' such as "excavate left 12.5" or "add tieback at elevation 95" is read into a
''' MyVoiceCommandActionResult: what to do (MyIntends), how (MyReasonActs), the numbers said
''' (MyNumber) and ordinals (MyOrder); DeepCommandCenters.HandleVoiceCommandResult applies it to the
''' design sections. A dialog sets VoiceOffForForm while it is shown: the main window then takes no command.
''' </summary>
Module MOD_DeepSpeech

    ''' <summary>Set by a dialog while it is shown: commands are not applied to the model meanwhile.</summary>
    Public VoiceOffForForm As Boolean

    ''' <summary>Reason codes that name how a command acts (see MyVoiceCommandActionResult).</summary>
    Public Enum ReasonAction
        LeftSide = 0
        RightSide = 1
        CenterSide = 2
        PositiveSlope = 3
        ForceActivewallDepth = 5
        ForceActivewallElevations = 6
        LeftWall = 7
        GoToCurrentWall = 8
        Tieback = 100
        Strut = 101
        Raker = 102
        Slab = 103
        Fixity = 104
        Tiedown = 105
        Column = 106
        Pile = 107
        Tunnel = 108
        Replicate = 109
        Element = 110
        MSE = 111
        Abutment = 112
        GeneralSurcharge = 300
        WallSurcharge = 302
        Train = 304
        Stage = 400
        RightWall = 401
        Soils = 500
        SoilLayer = 501
        Layers = 502
        SPT = 503
        Optimize = -50
        AllStages = -10
        Perform = -98
        TopElevation = -1000
        BottomElevation = -999
        Gravel = 1999
        Sand = 2000
        Silt = 2001
        Clay = 2002
        CleanGravel = 2003
        SandyClay = 2004
        SiltyClay = 2005
        Loose = 2009
        MediumDense = 2010
        Medium = 2011
        Hard = 2012
        VeryHard = 2013
        VerySoft = 2020
        Soft = 2021
    End Enum

    ''' <summary>
    ''' One command read from text. Intent codes (MyIntends): -1 what can I say, 0 excavate, 1
    ''' add, 2 backfill, 3 slope, 4 water level, 5 edit, 6 create, 7 calculation method, 9
    ''' optimize. Reason codes (MyReasonActs): see ReasonAction; 0/1/2 are left/right/centre (down/
    ''' up/level for slopes). MyOrder holds 1-based ordinals ("second tieback" gives 2).
    ''' </summary>
    Public Class MyVoiceCommandActionResult
        Public Text As String = ""
        Public MyIntends As New List(Of Integer)
        Public MyReasonActs As New List(Of Integer)
        Public MyNumber As New List(Of Double)
        Public MyOrder As New List(Of Integer)

        ''' <summary>Words and the codes they give: intents first, then reasons. Several words may give one code.</summary>
        Private Shared ReadOnly IntentWords As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase) From {
            {"help", -1}, {"excavate", 0}, {"excavation", 0}, {"dig", 0}, {"add", 1}, {"insert", 1}, {"set", 1}, {"replicate", 1}, {"repeat", 1},
            {"backfill", 2}, {"fill", 2}, {"slope", 3}, {"water", 4}, {"edit", 5}, {"modify", 5}, {"change", 5},
            {"create", 6}, {"make", 6}, {"new", 6}, {"method", 7}, {"optimize", 9}, {"optimise", 9}}
        Private Shared ReadOnly ReasonWords As New Dictionary(Of String, Integer)(StringComparer.OrdinalIgnoreCase) From {
            {"left", 0}, {"down", 0}, {"right", 1}, {"up", 1}, {"center", 2}, {"centre", 2}, {"middle", 2}, {"level", 2},
            {"positive", 3}, {"depth", 5}, {"elevation", 6}, {"el", 6},
            {"tieback", 100}, {"tiebacks", 100}, {"anchor", 100}, {"anchors", 100}, {"strut", 101}, {"struts", 101},
            {"raker", 102}, {"rakers", 102}, {"slab", 103}, {"slabs", 103}, {"fixity", 104}, {"fixed", 104},
            {"tiedown", 105}, {"tiedowns", 105}, {"column", 106}, {"columns", 106}, {"pile", 107}, {"piles", 107}, {"tunnel", 108},
            {"replicate", 109}, {"repeat", 109}, {"element", 110}, {"mse", 111}, {"abutment", 112}, {"train", 304}, {"track", 304},
            {"surcharge", 300}, {"stage", 400}, {"wall", 401}, {"soils", 500}, {"soil", 501}, {"layers", 502}, {"layer", 501},
            {"spt", 503}, {"all", -10}, {"top", -1000}, {"bottom", -999}, {"calculate", -98}, {"embedment", -50},
            {"gravel", 1999}, {"sand", 2000}, {"silt", 2001}, {"clay", 2002},
            {"loose", 2009}, {"dense", 2010}, {"medium", 2011}, {"stiff", 2012}, {"hard", 2012}, {"very-hard", 2013}, {"very-soft", 2020}, {"soft", 2021}}
        Private Shared ReadOnly OrdinalWords() As String = {"first", "second", "third", "fourth", "fifth", "sixth", "seventh", "eighth", "ninth", "tenth"}

        Public Sub New()
        End Sub

        ''' <summary>
        ''' The words a command text may use, one line a meaning: the commands first ("excavate,
        ''' excavation, dig"), then the words that say how, then how numbers and ordinals are read.
        ''' </summary>
        Public Shared Function CommandWords() As List(Of String)
            Dim L As New List(Of String)
            L.Add("Commands:")
            For Each G In IntentWords.GroupBy(Function(kv) kv.Value)
                L.Add("  " & String.Join(", ", G.Select(Function(kv) kv.Key)))
            Next
            L.Add("Sides, items and properties:")
            For Each G In ReasonWords.GroupBy(Function(kv) kv.Value)
                L.Add("  " & String.Join(", ", G.Select(Function(kv) kv.Key.Replace("-", " "))))
            Next
            L.Add("  left wall, right wall, wall surcharge")
            L.Add("Numbers (12.5) are taken in the order said; " & String.Join(", ", OrdinalWords) & " pick an item by its place.")
            Return L
        End Function

        ''' <summary>
        ''' Reads a command text: each known word adds its intent or reason code once (in the order
        ''' said), each number goes to MyNumber, each ordinal to MyOrder. "wall surcharge" gives
        ''' code 302, "left wall" / "right wall" give 7 / 8 (8 and 401 for an added right wall), "very
        ''' hard" / "very soft" one code each.
        ''' </summary>
        Public Sub New(ByVal CommandText As String)
            Text = If(CommandText, "")
            Dim W As List(Of String) = Text.ToLowerInvariant.Replace(",", " ").Split({" "c, vbTab(0)}, StringSplitOptions.RemoveEmptyEntries).ToList
            For i As Integer = 0 To W.Count - 1
                Dim Word As String = W(i)
                Dim NextWord As String = If(i < W.Count - 1, W(i + 1), "")
                Dim PrevWord As String = If(i > 0, W(i - 1), "")
                Dim V As Double
                If Double.TryParse(Word, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, V) Then
                    MyNumber.Add(V)
                    Continue For
                End If
                Dim k As Integer = Array.IndexOf(OrdinalWords, Word)
                If k >= 0 Then
                    MyOrder.Add(k + 1)
                    Continue For
                End If
                If Word = "very" AndAlso (NextWord = "hard" Or NextWord = "soft") Then
                    W(i + 1) = "very-" & NextWord
                    Continue For
                End If
                If Word = "wall" Then
                    If PrevWord = "left" Then AddReason(7) : Continue For
                    If PrevWord = "right" Then AddReason(8) : AddReason(401) : Continue For
                    If NextWord = "surcharge" Then AddReason(302) : W(i + 1) = "" : Continue For
                End If
                If Word = "surcharge" AndAlso PrevWord <> "wall" Then AddReason(300) : Continue For
                Dim Code As Integer
                If IntentWords.TryGetValue(Word, Code) Then
                    ' "set" before "slope"/"water" only introduces them
                    If Word = "set" AndAlso (NextWord = "slope" Or NextWord = "water") Then Continue For
                    If Not MyIntends.Contains(Code) Then MyIntends.Add(Code)
                    If Word = "slope" Or Word = "method" Then Continue For
                End If
                If ReasonWords.TryGetValue(Word, Code) Then AddReason(Code)
            Next
            ' "left wall"/"right wall" name a wall, not a side
            If MyReasonActs.Contains(7) Then MyReasonActs.Remove(0)
            If MyReasonActs.Contains(8) Then MyReasonActs.Remove(1)
        End Sub

        Private Sub AddReason(ByVal Code As Integer)
            If Not MyReasonActs.Contains(Code) Then MyReasonActs.Add(Code)
        End Sub

        Private Function HasAny(ByVal ParamArray Codes() As Integer) As Boolean
            For Each C As Integer In Codes
                If MyReasonActs.Contains(C) Then Return True
            Next
            Return False
        End Function

        Public Function HasValidNumber() As Boolean
            Return MyNumber.Count > 0 AndAlso Not Double.IsNaN(MyNumber(0)) AndAlso Not Double.IsInfinity(MyNumber(0))
        End Function

        Public Function ReturnFirstValidNumber() As Double
            For Each V As Double In MyNumber
                If Not Double.IsNaN(V) AndAlso Not Double.IsInfinity(V) Then Return V
            Next
            Return 0
        End Function

        ''' <summary>A side was named: left, right or centre (codes 0, 1, 2).</summary>
        Public Function HasSide() As Boolean
            Return HasAny(0, 1, 2)
        End Function

        ''' <summary>A direction was named: down, up or level (codes 0, 1, 2).</summary>
        Public Function HasUpDown() As Boolean
            Return HasAny(0, 1, 2)
        End Function

        ''' <summary>The support type named (0 tieback, 1 strut, 2 raker, 3 slab, 4 fixity), -1 when none.</summary>
        Public Function ReturnSupportType() As Integer
            For Each C As Integer In MyReasonActs
                If C >= 100 And C <= 104 Then Return C - 100
            Next
            Return -1
        End Function

        Public Function HasSupportItems() As Boolean
            Return ReturnSupportType() >= 0
        End Function

        Public Function HasStage() As Boolean
            Return HasAny(400)
        End Function

        Public Function HasGeneralSurcharge() As Boolean
            Return HasAny(300, 302)
        End Function

        Public Function HasRightWall() As Boolean
            Return HasAny(401)
        End Function

        ''' <summary>The items named that an edit command can open: supports (100-104), walls (7, 8, 401), soils (500) and layers (502).</summary>
        Public Function ReturnEditableItemList() As List(Of Integer)
            Return MyReasonActs.Where(Function(C) (C >= 100 And C <= 104) Or C = 7 Or C = 8 Or C = 500 Or C = 502 Or C = 401).ToList
        End Function

        Public Function HasEditableItem() As Boolean
            Return ReturnEditableItemList.Count > 0
        End Function

        ''' <summary>A soil kind was named (codes 1999 to 2005).</summary>
        Public Function HasSoilTypeItem() As Boolean
            Return MyReasonActs.Any(Function(C) C >= 1999 And C <= 2005)
        End Function

        ''' <summary>Soil.SoilType of the soil kind named: 0 sand and gravel, 1 clay, 2 silt (and the mixed soils by their fines: sandy clay 1, silty clay 1); 0 when none.</summary>
        Public Function ReturnGeneralSoilType() As Integer
            For Each C As Integer In MyReasonActs
                Select Case C
                    Case 1999, 2000, 2003 : Return 0
                    Case 2002, 2004, 2005 : Return 1
                    Case 2001 : Return 2
                End Select
            Next
            Return 0
        End Function

        ''' <summary>The first density or consistency code named (2009 to 2013, 2020, 2021), -1 when none.</summary>
        Public Function GetClayCharacterization() As Integer
            For Each C As Integer In MyReasonActs
                If (C >= 2009 And C <= 2013) Or C = 2020 Or C = 2021 Then Return C
            Next
            Return -1
        End Function

        ''' <summary>A consistency was named for a cohesive soil (clay or silt).</summary>
        Public Function HasClayTypeCharacterization() As Boolean
            Return GetClayCharacterization() >= 0 AndAlso ReturnGeneralSoilType() <> 0
        End Function

        ''' <summary>A density was named for a granular soil (sand or gravel).</summary>
        Public Function HasSandTypeCharacterization() As Boolean
            Return GetClayCharacterization() >= 0 AndAlso ReturnGeneralSoilType() = 0
        End Function
    End Class

End Module
