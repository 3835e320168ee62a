''' <summary>
''' Numbered message table (lstr(n)) of the user interface and the reports, in the language
''' LangNumber. The table's texts are not part of this source: an entry holds the text that the
''' code gives beside its use where there is one, else a plain placeholder that names its number.
''' </summary>
Module Reports

    Public Const LSTR_COUNT As Integer = 6000

    Public lstr() As String = PlaceholderTable()

    Private Function PlaceholderTable() As String()
        Dim T(LSTR_COUNT) As String
        For i As Integer = 0 To LSTR_COUNT
            T(i) = "Message " & i
        Next
        ' texts that the source gives beside their use
        T(26) = "Lightly reinforced wall"
        T(27) = "Beam - Column joint"
        T(28) = "Frame"
        T(29) = "Not defined"
        T(30) = "Eurocode 2"
        T(31) = "Eurocode 8"
        T(33) = "Italian National Annex"
        T(34) = "German National Annex"
        T(35) = "Cyprus National Annex"
        T(36) = "French National Annex"
        T(37) = "Austrian National Annex"
        T(38) = "Bulgarian National Annex"
        T(39) = "Slovenian National Annex"
        T(40) = "United Kingdom National Annex"
        T(41) = "Slab 4 sides fixed - SL1"
        T(42) = "4 sides free in the bottom SL2"
        T(43) = "4 sides free in the right - SL3"
        T(44) = "4 sides free in the top - SL4"
        T(45) = "4 sides free in the left - SL5"
        T(46) = "4 sides free in the right & bot - SL6"
        T(47) = "4 sides free in the right & top - SL7"
        T(48) = "4 sides free in the left & top - SL8"
        T(49) = "4 sides free in the left & bot - SL9"
        T(50) = "4 sides free in the top & bot - SL10"
        T(51) = "4 sides free in the left & right - SL11"
        T(52) = "Slab 4 sides fixed except left - SL12"
        T(53) = "4 sides fixed except bot - SL13"
        T(54) = "4 sides fixed except right - SL14"
        T(55) = "4 sides fixed except top - SL15"
        T(56) = "4 sides free - SL16"
        Return T
    End Function

End Module
