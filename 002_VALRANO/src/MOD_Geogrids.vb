''' <summary>
''' Keeps program-wide arrays of steel strips, geogrids and geotextiles, and converts them to and
''' from a line-based text block. Each ToString function writes a start marker, the array's upper
''' bound (-1 when empty), one delimited line per item through the item's own ToString, and an end
''' marker. The matching FromString sub reads the same lines in the same order through a shared
''' character cursor, so each class's ToString and FromString must keep an identical field order.
''' The Copy subs move field values between existing instances, and each class can rescale its own
''' fields through a UnitConversion.
''' </summary>
Module MOD_Geogrids

    ''' <summary>
    ''' Public module fields, so the whole program can reach them; a Nothing array passed to the
    ''' ToString functions is written as an empty list.
    ''' </summary>
    Public SteelStrips() As SteelStrip
    Public GeoGrids() As GeoGrid
    Public Geotextiles() As Geotextile
    ''' <summary>
    ''' Copies every field value from G1 into the existing object G2 rather than replacing the
    ''' reference, so G2 must already be an instance and anything else holding G2 sees the new
    ''' values.
    ''' </summary>
    Sub CopyGeoTextile(ByVal G1 As Geotextile, ByRef G2 As Geotextile)
        G2.Name = G1.Name
        G2.LL = G1.LL
        G2.LW = G1.LW
        G2.Uweight = G1.Uweight
        G2.Polymer = G1.Polymer
        G2.Strain = G1.Strain
        G2.Creep = G1.Creep
        G2.LTS = G1.LTS
        G2.TTS = G1.TTS

    End Sub
    ''' <summary>
    ''' Copies all seventeen GeoGrid fields onto the existing G2; a field added to GeoGrid must also
    ''' be added here, or copies keep the target's old value for it.
    ''' </summary>
    Sub CopyGeoGrid(ByVal G1 As GeoGrid, ByRef G2 As GeoGrid)
        G2.Name = G1.Name
        G2.LL = G1.LL
        G2.LW = G1.LW
        G2.AL = G1.AL
        G2.AT = G1.AT
        G2.WLR = G1.WLR
        G2.WTR = G1.WTR
        G2.TJ = G1.TJ
        G2.TLR = G1.TLR
        G2.TTR = G1.TTR

        G2.Is_Unixial = G1.Is_Unixial
        G2.carbon = G1.carbon
        G2.Uweight = G1.Uweight
        G2.Polymer = G1.Polymer
        G2.Rweight = G1.Rweight
        G2.Jstr = G1.Jstr
        G2.ULS = G1.ULS

    End Sub
    ''' <summary>
    ''' The rebar is copied through its D and Name values rather than by assigning R itself, so S2
    ''' keeps its own R.
    ''' </summary>
    Sub CopySteelStrip(ByVal S1 As SteelStrip, ByRef S2 As SteelStrip)
        S2.Name = S1.Name
        S2.b = S1.b
        S2.Ec = S1.Ec
        S2.Ac = S1.Ac
        S2.Anet = S1.Anet
        S2.Is_SteelGrid = S1.Is_SteelGrid
        S2.N_of_bars = S1.N_of_bars
        S2.Rebar_mat_index = S1.Rebar_mat_index
        S2.Is_SteelGrid = S1.Is_SteelGrid
        S2.Fy = S1.Fy
        S2.R.D = S1.R.D
        S2.R.Name = S1.R.Name
        S2.St = S1.St
        S2.E = S1.E

    End Sub
    ''' <summary>
    ''' Reads the block written by SteelStripsToString. The first read skips the start-marker line,
    ''' the second gives the upper bound N1, then N1+1 records are parsed, and a last read takes the
    ''' end-marker line. n is the cursor into e shared by all these reads, and it ends past the
    ''' block so the next section can continue from it.
    ''' </summary>
    Sub SteelStripsFromString(ByRef e As String, ByRef SS() As SteelStrip, ByRef DIVS As String, ByRef MyVER As Double, ByRef n As Integer)
        Dim i As Integer
        Dim d As String
        Dim N1 As Integer
        d = GetTextToCharNew(e, n, vbCr)
        d = GetTextToCharNew(e, n, vbCr)
        ' CInt throws on a non-numeric line, so a misplaced cursor fails here. Example: a line "1"
        ' gives N1 = 1, ReDim SS(1) makes two slots, and the loop parses two records.
        N1 = CInt(d)
        If (N1 >= 0) Then
            ReDim SS(N1)
            For i = 0 To N1
                ' ReDim leaves every element as Nothing, so each slot needs a new instance before
                ' it can parse.
                SS(i) = New SteelStrip
                SS(i).FromString(e, n, DIVS, MyVER)
            Next
        Else
            Try
                ' A negative count, written as -1 for an empty list, leaves the caller's array as
                ' Nothing.
                SS = Nothing
            Catch ex As Exception

            End Try

        End If
        ' Skips the end-marker line; without this read, n would stay on that line for whatever
        ' reads next.
        d = GetTextToCharNew(e, n, vbCr)
    End Sub
    ''' <summary>
    ''' Builds the block that SteelStripsFromString reads. The number written is the upper bound,
    ''' not the count, so two strips write 1.
    ''' </summary>
    Function SteelStripsToString(ByRef SS() As SteelStrip, ByRef DIVS As String, ByVal MyVER As Double) As String
        Dim i As Integer
        Dim C1 As String
        Dim N1 As Integer

        SteelStripsToString = "*START DATA FOR ADDITIONAL STEEL STRIP" & vbCrLf
        Try
            ' GetUpperBound fails on a Nothing array, and the catch maps that to -1, the same
            ' value the reader treats as an empty list.
            N1 = SS.GetUpperBound(0)
        Catch ex As Exception
            N1 = -1
        End Try

        SteelStripsToString = SteelStripsToString & N1 & vbCrLf
        If (N1 >= 0) Then
            For i = 0 To N1
                ' Each record ends in vbCrLf, so every item takes exactly one line, which is what
                ' the reader's record loop expects.
                C1 = SS(i).ToString(DIVS, MyVER)
                SteelStripsToString = SteelStripsToString & C1
            Next

        End If
        SteelStripsToString = SteelStripsToString & "*END DATA FOR ADDITIONAL STEEL STRIP" & vbCrLf
    End Function
    ''' <summary>
    ''' Same line layout and cursor handling as SteelStripsFromString, with each record parsed by
    ''' GeoGrid.FromString.
    ''' </summary>
    Sub GeoGridsFromString(ByRef e As String, ByRef SS() As GeoGrid, ByRef DIVS As String, ByRef MyVER As Double, ByRef n As Integer)
        Dim i As Integer
        Dim d As String
        Dim N1 As Integer
        d = GetTextToCharNew(e, n, vbCr)
        d = GetTextToCharNew(e, n, vbCr)
        N1 = CInt(d)
        If (N1 >= 0) Then
            ReDim SS(N1)
            For i = 0 To N1
                SS(i) = New GeoGrid
                SS(i).FromString(e, n, DIVS, MyVER)
            Next
        Else
            Try
                SS = Nothing
            Catch ex As Exception

            End Try

        End If
        d = GetTextToCharNew(e, n, vbCr)
    End Sub
    ''' <summary>
    ''' Same block layout as SteelStripsToString. The reader discards both marker lines without
    ''' checking their text, so only the line count matters to it, not the marker wording.
    ''' </summary>
    Function GeoGridsToString(ByRef SS() As GeoGrid, ByRef DIVS As String, ByVal MyVER As Double) As String
        Dim i As Integer
        Dim C1 As String
        Dim N1 As Integer

        GeoGridsToString = "*START DATA FOR ADDITIONAL GEOGRID" & vbCrLf
        Try
            N1 = SS.GetUpperBound(0)
        Catch ex As Exception
            N1 = -1
        End Try

        GeoGridsToString = GeoGridsToString & N1 & vbCrLf
        If (N1 >= 0) Then
            For i = 0 To N1
                C1 = SS(i).ToString(DIVS, MyVER)
                GeoGridsToString = GeoGridsToString & C1
            Next

        End If
        GeoGridsToString = GeoGridsToString & "*END DATA FOR ADDITIONAL GEOGRID" & vbCrLf
    End Function
    ''' <summary>
    ''' Same line layout as the other readers, with records parsed by Geotextile.FromString.
    ''' </summary>
    Sub GeoTextilesFromString(ByRef e As String, ByRef SS() As Geotextile, ByRef DIVS As String, ByRef MyVER As Double, ByRef n As Integer)
        Dim i As Integer
        Dim d As String
        Dim N1 As Integer
        d = GetTextToCharNew(e, n, vbCr)
        d = GetTextToCharNew(e, n, vbCr)
        N1 = CInt(d)
        If (N1 >= 0) Then
            ReDim SS(N1)
            For i = 0 To N1
                SS(i) = New Geotextile
                SS(i).FromString(e, n, DIVS, MyVER)
            Next
        Else
            Try
                SS = Nothing
            Catch ex As Exception

            End Try

        End If
        d = GetTextToCharNew(e, n, vbCr)
    End Sub
    ''' <summary>
    ''' Writes the geotextile block in the layout GeoTextilesFromString expects: marker, upper
    ''' bound, records, marker.
    ''' </summary>
    Function GeoTextilesToString(ByRef SS() As Geotextile, ByRef DIVS As String, ByVal MyVER As Double) As String
        Dim i As Integer
        Dim C1 As String
        Dim N1 As Integer

        GeoTextilesToString = "*START DATA FOR ADDITIONAL GEOTEXTILE" & vbCrLf
        Try
            N1 = SS.GetUpperBound(0)
        Catch ex As Exception
            N1 = -1
        End Try

        GeoTextilesToString = GeoTextilesToString & N1 & vbCrLf
        If (N1 >= 0) Then
            For i = 0 To N1
                C1 = SS(i).ToString(DIVS, MyVER)
                GeoTextilesToString = GeoTextilesToString & C1
            Next

        End If
        GeoTextilesToString = GeoTextilesToString & "*END DATA FOR ADDITIONAL GEOTEXTILE" & vbCrLf
    End Function
    ''' <summary>
    ''' One steel strip or steel-grid record, stored as a single delimited line in the field order
    ''' of ToString.
    ''' </summary>
    Public Class SteelStrip
        Public Name As String
        Public b As Double
        Public Ec As Double
        Public Ac As Double
        Public Anet As Double
        Public Is_SteelGrid As Boolean
        Public St As Double
        Public R As Rebar
        Public N_of_bars As Integer
        Public Fy As Double
        Public Rebar_mat_index As Integer
        Public E As Double

        ''' <summary>
        ''' Defaults give b and Ac of 20 and Ec of 1. The remaining numbers start at zero,
        ''' Rebar_mat_index at 1, and the rebar name at a single space.
        ''' </summary>
        Sub New()
            Me.Name = "Steel Strip"
            Me.b = 20
            Me.Ec = 1
            Me.Ac = 20
            Me.Anet = 0.0
            Me.Is_SteelGrid = False
            Me.N_of_bars = 0
            Me.R.D = 0.0
            Me.R.Name = " "
            Me.Rebar_mat_index = 1
            Me.Fy = 0.0
            Me.St = 0.0
            Me.E = 0.0
        End Sub
        ''' <summary>
        ''' Writes the fields in the order FromString reads them, joined by D, with vbCrLf after the
        ''' last. Numbers and the Boolean go through VB string conversion (True/False for the flag),
        ''' and FromString converts them back implicitly.
        ''' </summary>
        Function ToString(ByRef D As String, ByRef MyVER As Double) As String
            ' An empty name becomes a space so the first field is never empty; this changes the
            ' object itself, not just the output.
            If Me.Name = "" Then Me.Name = " "
            ToString = Me.Name & D
            ToString = ToString & Me.b & D
            ToString = ToString & Me.Ec & D
            ToString = ToString & Me.Ac & D
            ToString = ToString & Me.Anet & D
            ToString = ToString & Me.Is_SteelGrid & D
            ToString = ToString & Me.N_of_bars & D
            ToString = ToString & Me.R.D & D
            ToString = ToString & Me.Rebar_mat_index & D
            ToString = ToString & Me.Fy & D
            ToString = ToString & Me.R.Name & D
            ToString = ToString & Me.St & D
            ToString = ToString & Me.E & vbCrLf
        End Function
        ''' <summary>
        ''' Each call returns the next field up to D and moves nST on; the last field ends at vbCr
        ''' instead. The assignments rely on implicit conversion from String to number and to
        ''' Boolean, so a malformed field throws an InvalidCastException.
        ''' </summary>
        Sub FromString(ByRef e1 As String, ByRef nST As Integer, ByRef D As String, ByRef MyVER As Double)
            Me.Name = GetTextToCharNew(e1, nST, D)
            Me.b = GetTextToCharNew(e1, nST, D)
            Me.Ec = GetTextToCharNew(e1, nST, D)
            Me.Ac = GetTextToCharNew(e1, nST, D)
            Me.Anet = GetTextToCharNew(e1, nST, D)
            Me.Is_SteelGrid = GetTextToCharNew(e1, nST, D)
            Me.N_of_bars = GetTextToCharNew(e1, nST, D)
            Me.R.D = GetTextToCharNew(e1, nST, D)
            Me.Rebar_mat_index = GetTextToCharNew(e1, nST, D)
            Me.Fy = GetTextToCharNew(e1, nST, D)
            Me.R.Name = GetTextToCharNew(e1, nST, D)
            Me.St = GetTextToCharNew(e1, nST, D)
            Me.E = GetTextToCharNew(e1, nST, vbCr)
        End Sub
        ''' <summary>
        ''' LineInput drops the line ending, so vbCrLf is appended to give the final field's vbCr
        ''' delimiter something to stop at. The cursor is reset to 0 for the new line.
        ''' </summary>
        Sub ReadFileLineAndResetN(ByRef e As String,
                                      ByRef nFILE As Integer, ByRef n As Integer)
            e = LineInput(nFILE) & vbCrLf
            n = 0
        End Sub
        ''' <summary>
        ''' Scales S in place by factors from U, grouped by quantity: lengths by Dx, areas by A, E
        ''' by U.E and Fy by fc. With DoRound, each result is rounded to the digit count U holds for
        ''' its group.
        ''' </summary>
        Sub ModifyUnits_SteelStrip(ByRef S As SteelStrip, ByVal U As UnitConversion,
                          ByVal DoRound As Boolean)

            S.R.D = S.R.D * U.Dx
            S.St = S.St * U.Dx
            S.b = S.b * U.Dx
            S.Ec = S.Ec * U.Dx
            S.Ac = S.Ac * U.A
            S.Anet = S.Anet * U.A
            S.E = S.E * U.E
            S.Fy = S.Fy * U.fc
            ' Math.Round uses banker's rounding by default: with Dx 0.5 and rD 1, b = 2.5 becomes
            ' 1.25 and then 1.2, so converting and converting back need not restore the original
            ' value.
            If DoRound Then
                S.R.D = Math.Round(S.R.D, U.rD)
                S.St = Math.Round(S.St, U.rD)
                S.b = Math.Round(S.b, U.rD)
                S.Ec = Math.Round(S.Ec, U.rD)
                S.Ac = Math.Round(S.Ac, U.rA)
                S.Anet = Math.Round(S.Anet, U.rA)
                S.E = Math.Round(S.E, U.rE)
                S.Fy = Math.Round(S.Fy, U.rfc)

            End If

        End Sub
    End Class

    ''' <summary>
    ''' A geogrid record, written as one delimited line of seventeen fields.
    ''' </summary>
    Public Class GeoGrid
        Public Name As String
        Public LL As Double
        Public LW As Double
        Public AL As Double
        Public AT As Double
        Public WLR As Double
        Public WTR As Double
        Public TJ As Double
        Public TLR As Double
        Public TTR As Double

        Public Is_Unixial As Boolean
        Public carbon As Double
        Public Uweight As Double
        Public Polymer As String
        Public Rweight As Double
        Public Jstr As Double
        Public ULS As Double

        ''' <summary>
        ''' Numbers start at zero, and Polymer starts as a single space, so its text field is not
        ''' empty when written.
        ''' </summary>
        Sub New()
            Me.Name = "Geogrid"
            Me.LL = 0
            Me.LW = 0
            Me.AL = 0
            Me.AT = 0
            Me.WLR = 0
            Me.WTR = 0
            Me.TJ = 0
            Me.TLR = 0
            Me.TTR = 0
            Me.Is_Unixial = False
            Me.carbon = 0
            Me.Uweight = 0
            Me.Polymer = " "
            Me.Rweight = 0
            Me.Jstr = 0
            Me.ULS = 0
        End Sub

        ''' <summary>
        ''' The field order must match FromString exactly, including the Polymer text placed among
        ''' the numeric fields. A D character inside Name or Polymer would shift every later field
        ''' on reading.
        ''' </summary>
        Function ToString(ByRef D As String, ByRef MyVER As Double) As String
            If Me.Name = "" Then Me.Name = " "
            ToString = Me.Name & D
            ToString = ToString & Me.LL & D
            ToString = ToString & Me.LW & D
            ToString = ToString & Me.AL & D
            ToString = ToString & Me.AT & D
            ToString = ToString & Me.WLR & D
            ToString = ToString & Me.WTR & D
            ToString = ToString & Me.TJ & D
            ToString = ToString & Me.TLR & D
            ToString = ToString & Me.TTR & D
            ToString = ToString & Me.Is_Unixial & D
            ToString = ToString & Me.carbon & D
            ToString = ToString & Me.Uweight & D
            ToString = ToString & Me.Polymer & D
            ToString = ToString & Me.Rweight & D
            ToString = ToString & Me.Jstr & D
            ToString = ToString & Me.ULS & vbCrLf
        End Function
        ''' <summary>
        ''' Reads the seventeen fields in ToString order; ULS is read up to vbCr because it is last
        ''' on the line.
        ''' </summary>
        Sub FromString(ByRef e1 As String, ByRef nST As Integer, ByRef D As String, ByRef MyVER As Double)
            Me.Name = GetTextToCharNew(e1, nST, D)
            Me.LL = GetTextToCharNew(e1, nST, D)
            Me.LW = GetTextToCharNew(e1, nST, D)
            Me.AL = GetTextToCharNew(e1, nST, D)
            Me.AT = GetTextToCharNew(e1, nST, D)
            Me.WLR = GetTextToCharNew(e1, nST, D)
            Me.WTR = GetTextToCharNew(e1, nST, D)
            Me.TJ = GetTextToCharNew(e1, nST, D)
            Me.TLR = GetTextToCharNew(e1, nST, D)
            Me.TTR = GetTextToCharNew(e1, nST, D)
            Me.Is_Unixial = GetTextToCharNew(e1, nST, D)
            Me.carbon = GetTextToCharNew(e1, nST, D)
            Me.Uweight = GetTextToCharNew(e1, nST, D)
            Me.Polymer = GetTextToCharNew(e1, nST, D)
            Me.Rweight = GetTextToCharNew(e1, nST, D)
            Me.Jstr = GetTextToCharNew(e1, nST, D)
            Me.ULS = GetTextToCharNew(e1, nST, vbCr)
        End Sub
        Sub ReadFileLineAndResetN(ByRef e As String,
                                      ByRef nFILE As Integer, ByRef n As Integer)
            e = LineInput(nFILE) & vbCrLf
            n = 0
        End Sub
        ''' <summary>
        ''' LL and LW scale by U.L, AL through TTR by U.Dx, Uweight by U.S and ULS by U.W; carbon,
        ''' Rweight and Jstr are not scaled. When rounding is requested, each group uses its
        ''' matching rL, rD, rS or rW digit count.
        ''' </summary>
        Sub ModifyUnits_GeoGrid(ByRef S As GeoGrid, ByVal U As UnitConversion,
                          ByVal DoRound As Boolean)

            S.LL = S.LL * U.L
            S.LW = S.LW * U.L
            S.AL = S.AL * U.Dx
            S.AT = S.AT * U.Dx
            S.WLR = S.WLR * U.Dx
            S.WTR = S.WTR * U.Dx
            S.TJ = S.TJ * U.Dx
            S.TLR = S.TLR * U.Dx
            S.TTR = S.TTR * U.Dx
            S.Uweight = S.Uweight * U.S
            S.ULS = S.ULS * U.W

            If DoRound Then
                S.LL = Math.Round(S.LL, U.rL)
                S.LW = Math.Round(S.LW, U.rL)
                S.AL = Math.Round(S.AL, U.rD)
                S.AT = Math.Round(S.AT, U.rD)
                S.WLR = Math.Round(S.WLR, U.rD)
                S.WTR = Math.Round(S.WTR, U.rD)
                S.TJ = Math.Round(S.TJ, U.rD)
                S.TLR = Math.Round(S.TLR, U.rD)
                S.TTR = Math.Round(S.TTR, U.rD)
                S.Uweight = Math.Round(S.Uweight, U.rS)
                S.ULS = Math.Round(S.ULS, U.rW)
            End If

        End Sub
    End Class


    ''' <summary>
    ''' A geotextile record, stored as one line of nine delimited fields.
    ''' </summary>
    Public Class Geotextile
        Public Name As String
        Public LL As Double
        Public LW As Double

        Public Uweight As Double
        Public Polymer As String
        Public Strain As Double
        Public Creep As Double
        Public LTS As Double
        Public TTS As Double

        ''' <summary>
        ''' Defaults are zero for every number and a single space for Polymer, so that field is not
        ''' empty when written.
        ''' </summary>
        Sub New()
            Me.Name = " Geotextile "
            Me.LL = 0
            Me.LW = 0
            Me.Uweight = 0
            Me.Polymer = " "
            Me.Strain = 0
            Me.Creep = 0
            Me.LTS = 0
            Me.TTS = 0
        End Sub

        ''' <summary>
        ''' Same pattern as the other ToString methods: D between fields and vbCrLf after TTS.
        ''' </summary>
        Function ToString(ByRef D As String, ByRef MyVER As Double) As String
            If Me.Name = "" Then Me.Name = " "
            ToString = Me.Name & D
            ToString = ToString & Me.LL & D
            ToString = ToString & Me.LW & D
            ToString = ToString & Me.Uweight & D
            ToString = ToString & Me.Polymer & D
            ToString = ToString & Me.Strain & D
            ToString = ToString & Me.Creep & D
            ToString = ToString & Me.LTS & D
            ToString = ToString & Me.TTS & vbCrLf
        End Function
        ''' <summary>
        ''' Reads the nine fields in ToString order, TTS up to vbCr. Its only effects are on the
        ''' fields and on the cursor nST.
        ''' </summary>
        Function FromString(ByRef e1 As String, ByRef nST As Integer, ByRef D As String, ByRef MyVER As Double)
            Me.Name = GetTextToCharNew(e1, nST, D)
            Me.LL = GetTextToCharNew(e1, nST, D)
            Me.LW = GetTextToCharNew(e1, nST, D)
            Me.Uweight = GetTextToCharNew(e1, nST, D)
            Me.Polymer = GetTextToCharNew(e1, nST, D)
            Me.Strain = GetTextToCharNew(e1, nST, D)
            Me.Creep = GetTextToCharNew(e1, nST, D)
            Me.LTS = GetTextToCharNew(e1, nST, D)
            Me.TTS = GetTextToCharNew(e1, nST, vbCr)
        End Function
        Sub ReadFileLineAndResetN(ByRef e As String,
                                      ByRef nFILE As Integer, ByRef n As Integer)
            e = LineInput(nFILE) & vbCrLf
            n = 0
        End Sub
        ''' <summary>
        ''' LL and LW scale by U.L, Uweight by U.S, and Creep, LTS and TTS by U.W; Strain is left
        ''' unscaled. Rounding uses rL, rS and rW to match.
        ''' </summary>
        Sub ModifyUnits_Geotextile(ByRef S As Geotextile, ByVal U As UnitConversion,
                          ByVal DoRound As Boolean)

            S.LL = S.LL * U.L
            S.LW = S.LW * U.L
            S.Uweight = S.Uweight * U.S
            S.Creep = S.Creep * U.W
            S.LTS = S.LTS * U.W
            S.TTS = S.TTS * U.W

            If DoRound Then
                S.LL = Math.Round(S.LL, U.rL)
                S.LW = Math.Round(S.LW, U.rL)
                S.Uweight = Math.Round(S.Uweight, U.rS)
                S.Creep = Math.Round(S.Creep, U.rW)
                S.LTS = Math.Round(S.LTS, U.rW)
                S.TTS = Math.Round(S.TTS, U.rW)

            End If

        End Sub
    End Class

End Module
