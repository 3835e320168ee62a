''' <summary>
''' Reads steel sheet pile sections from a tilde-separated table, SHEETPILESDATA.TXT, and
''' combined-wall sections from tab-separated tables under ParentDirectory. It passes them on as
''' combo box items, string lists, parallel arrays, SheetPile records or whole Wall records. Each
''' reader opens its table as VB file number 1 and closes number 1 in a Finally block or at an On
''' Error label, so two of these readers cannot run interleaved. Tilde rows carry a unit-system code
''' and are rescaled through DetermineUnitConvertor when the caller asks for another system. Tab
''' tables are taken as UnitConvert(0) values and converted when the project is not US. SheetPile
''' and CombinedSheetPileAdditionalData records round-trip through XML and through delimited project
''' strings, and a SheetPile can also be turned into a SteelBeam or drawn as a filled cross-section.
''' </summary>
Module MOD_SheetPiles

#Region "On Enter"
    ''' <summary>
    ''' Appends each distinct country to CBX after any items it already holds. The box is not
    ''' cleared, so calling this twice lists every country twice.
    ''' </summary>
    Public Sub SheetPileListOfCountries(ByRef CBX As ComboBox)
        Dim ManufacturerList As New List(Of String)
        ManufacturerList = SheetPileListOfCountries()
        For i = 0 To ManufacturerList.Count - 1
            CBX.Items.Add(ManufacturerList(i))
        Next
    End Sub

    ''' <summary>
    ''' Collects the country column. The whole file is loaded into one string, then each record is
    ''' walked field by field with nST as the cursor. Rows whose first field starts with NAME are
    ''' headers and add nothing. Duplicates are removed before returning, so rows with countries C1,
    ''' C1 and C2 yield C1 and C2. On a failure partway, the countries gathered so far are still
    ''' returned.
    ''' </summary>
    Public Function SheetPileListOfCountries() As List(Of String)
        Dim DATABASEFILE As String = ParentDirectory + "TXTdata\DATABASE_v3MOD.txt"

        Dim ManufacturerList As New List(Of String)
        Dim VERi, nKOUNT, I As Integer

        Try
            Dim LN As String

            ' File number 1 must agree with the FileClose(1) in Finally; any other number here
            ' would leave this file open after the call.
            VERi = 1


            ' The path given in the declaration is replaced here, so only SHEETPILESDATA.TXT is
            ' read.
            DATABASEFILE = ParentDirectory
            DATABASEFILE += "TXTdata\SHEETPILESDATA.TXT"
            FileOpen(VERi, DATABASEFILE, OpenMode.Input)
            Dim texter As String
            Dim LNT As String
            nKOUNT = 0
            ' texter starts as Nothing, which VB string concatenation treats as empty. Each line
            ' is re-joined with vbNewLine, so the parse below finds row ends as two-character CR
            ' LF separators. nKOUNT counts every line, the header included. For an empty file
            ' texter stays Nothing, texter.Length throws, and the Catch reports it because nKOUNT
            ' is still 0.
            Do Until EOF(VERi) ' Loop until end of file.

                LN = LineInput(VERi) ' Read line into variable.
                texter += LN + vbNewLine
                nKOUNT += 1
            Loop

            Dim L, nST As Integer
            L = texter.Length
            nST = 0
            ' INPUT SHEET PILE

            For I = 1 To nKOUNT

                ' Nothing in this loop moves nST, so these reads depend on GetTextToCharNew
                ' leaving nST just past the delimiter it found; each call consumes one field. For
                ' a row "P1~M1~C1~..." the three calls return P1, M1 and C1 in turn.
                LNT = GetTextToCharNew(texter, nST, "~") 'STEEL SHEET PILE No 1 NAME
                ' A first field starting with NAME marks a header row, whose manufacturer and
                ' country are not collected.
                If LNT.StartsWith("NAME") = False Then

                    '1
                    LNT = GetTextToCharNew(texter, nST, "~") 'MANUFACTURER
                    '2
                    LNT = GetTextToCharNew(texter, nST, "~") 'COUNTRY
                    ManufacturerList.Add(LNT)

                End If


                ' Reads and discards the rest of the record up to CR LF, so the next pass starts
                ' on the next row's first field whether or not the row was a header.
                LNT = GetTextToCharNew(texter, nST, vbNewLine) 'STEEL SHEET PILE No 1 NAME
            Next ' Process the line just read.



        Catch ex As Exception

            ' The message appears only when no line was read at all, as when the file cannot be
            ' opened. A failure later in the parse ends the walk quietly and keeps the partial
            ' list.
            If nKOUNT = 0 Then
                MsgBox("Steel Sheet Pile file SHEETPILEDATA.DATA not found." + DATABASEFILE)
            End If
        Finally
            FileClose(1)
        End Try
        ' Duplicate removal also runs after a failure, on whatever was collected.
        ListRemoveDuplicates(ManufacturerList)
        Return ManufacturerList
    End Function

    ''' <summary>
    ''' Same as the country filler but lists manufacturers; items are appended to the box, never
    ''' cleared.
    ''' </summary>
    Public Sub SheetPileListOfManufacturers(ByRef CBX As ComboBox)
        Dim ManufacturerList As New List(Of String)
        ManufacturerList = SheetPileListOfManufacturers()
        For i = 0 To ManufacturerList.Count - 1
            CBX.Items.Add(ManufacturerList(i))
        Next
    End Sub

    ''' <summary>
    ''' Uses the same parse as SheetPileListOfCountries but stops after the second field of each
    ''' data row. It returns distinct manufacturer names in the order first met, skipping header
    ''' rows that start with NAME.
    ''' </summary>
    Public Function SheetPileListOfManufacturers() As List(Of String)


        Dim ManufacturerList As New List(Of String)
        Dim DATABASEFILE As String
        Dim VERi, nKOUNT, I As Integer

        Try
            Dim LN As String

            VERi = 1


            DATABASEFILE = ParentDirectory
            DATABASEFILE += "TXTdata\SHEETPILESDATA.TXT"
            FileOpen(VERi, DATABASEFILE, OpenMode.Input)
            Dim texter As String
            Dim LNT As String
            nKOUNT = 0
            Do Until EOF(VERi) ' Loop until end of file.

                LN = LineInput(VERi) ' Read line into variable.
                texter += LN + vbNewLine
                nKOUNT += 1
            Loop

            Dim L, nST As Integer
            L = texter.Length
            nST = 0
            ' INPUT SHEET PILE

            For I = 1 To nKOUNT

                ' The designation is read only to recognise the header row and to move the cursor
                ' past it.
                LNT = GetTextToCharNew(texter, nST, "~") 'STEEL SHEET PILE No 1 NAME
                If LNT.StartsWith("NAME") = False Then
                    ' With nST now past the designation, this call returns the manufacturer
                    ' column.
                    LNT = GetTextToCharNew(texter, nST, "~") 'MANUFACTURER
                    ManufacturerList.Add(LNT)
                End If


                ' Skips the remainder of the row. Without it, the next pass would read this row's
                ' country as a designation.
                LNT = GetTextToCharNew(texter, nST, vbNewLine) 'STEEL SHEET PILE No 1 NAME
            Next ' Process the line just read.



        Catch ex As Exception

            If nKOUNT = 0 Then
                MsgBox("Steel Sheet Pile file SHEETPILEDATA.DATA not found." + DATABASEFILE)
            End If
        Finally
            FileClose(1)
        End Try
        ListRemoveDuplicates(ManufacturerList)
        Return ManufacturerList

    End Function


    ''' <summary>
    ''' Appends every non-header designation to MyCBX in file order without clearing it. Unlike the
    ''' list functions it reads with GetTextToChar and moves nST by hand after each field, adding
    ''' the field length plus the separator width.
    ''' </summary>
    Public Sub PopulateSheetPileList(ByRef MyCBX As ComboBox)
        'fills in the combo box with the sheet pile sections

        Dim DATABASEFILE As String = ParentDirectory + "TXTdata\DATABASE_v3MOD.txt"
        Dim VERi, nKOUNT, I As Integer

        Try
            Dim LN As String

            VERi = 1


            DATABASEFILE = ParentDirectory
            DATABASEFILE += "TXTdata\SHEETPILESDATA.TXT"
            FileOpen(VERi, DATABASEFILE, OpenMode.Input)
            Dim texter As String
            Dim LNT As String
            nKOUNT = 0
            Do Until EOF(VERi) ' Loop until end of file.

                LN = LineInput(VERi) ' Read line into variable.
                texter += LN + vbNewLine
                nKOUNT += 1
            Loop

            Dim L, nST As Integer
            L = texter.Length
            nST = 0
            ' INPUT SHEET PILE

            For I = 1 To nKOUNT

                LNT = GetTextToChar(texter, nST, L, "~", True) 'STEEL SHEET PILE No 1 NAME
                If LNT.StartsWith("NAME") = False Then

                    MyCBX.Items.Add(LNT)


                End If

                ' Step past the designation and its one-character "~". For "P1~M1~..." read from
                ' nST = 0, nST becomes 3, the start of M1.
                nST += LNT.Length + 1
                LNT = GetTextToChar(texter, nST, L, vbNewLine, True) 'STEEL SHEET PILE No 1 NAME
                ' vbNewLine is CR LF, two characters, hence + 2 rather than + 1; nST then sits on
                ' the next row's first character.
                nST += LNT.Length + 2
            Next ' Process the line just read.

        Catch ex As Exception

            If nKOUNT = 0 Then
                MsgBox("Steel Sheet Pile file SHEETPILEDATA.DATA not found." + DATABASEFILE)
            End If
        Finally
            FileClose(1)
        End Try


    End Sub
    ''' <summary>
    ''' Same manual-cursor walk as the ComboBox version above, for an Elegant.Ui.ComboBox. It
    ''' appends every non-header designation without clearing the box.
    ''' </summary>
    Public Sub PopulateSheetPileListOLD_TO_DELETE(ByRef MyCBX As Elegant.Ui.ComboBox)
        'fills in the combo box with the sheet pile sections

        Dim DATABASEFILE As String = ParentDirectory + "TXTdata\DATABASE_v3MOD.txt"
        Dim VERi, nKOUNT, I As Integer

        Try
            Dim LN As String

            VERi = 1


            DATABASEFILE = ParentDirectory
            DATABASEFILE += "TXTdata\SHEETPILESDATA.TXT"
            FileOpen(VERi, DATABASEFILE, OpenMode.Input)
            Dim texter As String
            Dim LNT As String
            nKOUNT = 0
            Do Until EOF(VERi) ' Loop until end of file.

                LN = LineInput(VERi) ' Read line into variable.
                texter += LN + vbNewLine
                nKOUNT += 1
            Loop

            Dim L, nST As Integer
            L = texter.Length
            nST = 0
            ' INPUT SHEET PILE

            For I = 1 To nKOUNT

                LNT = GetTextToChar(texter, nST, L, "~", True) 'STEEL SHEET PILE No 1 NAME
                If LNT.StartsWith("NAME") = False Then

                    MyCBX.Items.Add(LNT)


                End If

                ' + 1 covers the single "~" after the designation.
                nST += LNT.Length + 1

                LNT = GetTextToChar(texter, nST, L, vbNewLine, True) 'STEEL SHEET PILE No 1 NAME
                ' + 2 covers the CR LF at the row's end.
                nST += LNT.Length + 2
            Next ' Process the line just read.

        Catch ex As Exception

            If nKOUNT = 0 Then
                MsgBox("Steel Sheet Pile file SHEETPILEDATA.DATA not found." + DATABASEFILE)
            End If
        Finally
            FileClose(1)
        End Try


    End Sub

    ''' <summary>
    ''' This Elegant.Ui.ComboBox overload reads line by line instead of loading the whole file. Each
    ''' line is parsed on its own from position 0, so no running cursor is kept, and designations
    ''' are appended in file order.
    ''' </summary>
    Public Sub PopulateSheetPileList(ByRef MyCBX As Elegant.Ui.ComboBox)
        'fills in the combo box with the sheet pile sections

        Dim DATABASEFILE As String = ParentDirectory + "TXTdata\DATABASE_v3MOD.txt"
        Dim VERi, nKOUNT As Integer

        Try

            VERi = 1


            DATABASEFILE = ParentDirectory
            DATABASEFILE += "TXTdata\SHEETPILESDATA.TXT"
            FileOpen(VERi, DATABASEFILE, OpenMode.Input)
            Dim texter As String
            Dim LNT As String
            nKOUNT = 0
            Do Until EOF(VERi) ' Loop until end of file.
                ' texter holds only the current line here, without its line break.
                texter = LineInput(VERi) ' Read line into variable.
                ' Passing the literal 0 is enough because only the first field of each line is
                ' wanted.
                LNT = GetTextToCharNew(texter, 0, "~") 'STEEL SHEET PILE No 1 NAME
                If LNT.StartsWith("NAME") = False Then
                    MyCBX.Items.Add(LNT)
                End If
                ' nKOUNT counts lines only so the Catch can tell an unopenable file, with nothing
                ' read, from a later failure.
                nKOUNT += 1
            Loop


        Catch ex As Exception
            If nKOUNT = 0 Then
                MsgBox("Steel Sheet Pile file SHEETPILEDATA.DATA not found." + DATABASEFILE)
            End If
        Finally
            FileClose(1)
        End Try


    End Sub

    ''' <summary>
    ''' Rebuilds MyCBX with the designations whose manufacturer and country both pass the filters. A
    ''' filter that starts with ALL acts as a wildcard; any other value must equal the row's field
    ''' exactly, case included. For example, MAN = "ALL MANUFACTURERS" with COUNTRY = "C1" keeps
    ''' every row whose third field is C1.
    ''' </summary>
    Public Sub PopulateSheetPileList(ByRef MyCBX As Elegant.Ui.ComboBox, ByRef MAN As String, ByRef COUNTRY As String)
        'fills in the combo box with the sheet pile sections based on manufacturers

        Dim DATABASEFILE As String = ParentDirectory + "TXTdata\DATABASE_v3MOD.txt"

        ' Clearing first makes each call replace the list rather than extend it. If the file then
        ' fails to open, the box is left empty.
        MyCBX.Items.Clear()
        Dim I, VERi, nKOUNT As Integer
        Try
            Dim LN As String

            VERi = 1


            DATABASEFILE = ParentDirectory
            DATABASEFILE += "TXTdata\SHEETPILESDATA.TXT"
            FileOpen(VERi, DATABASEFILE, OpenMode.Input)
            Dim texter As String
            Dim LNT As String
            nKOUNT = 0
            Do Until EOF(VERi) ' Loop until end of file.

                LN = LineInput(VERi) ' Read line into variable.
                texter += LN + vbNewLine
                nKOUNT += 1
            Loop

            Dim L, nST As Integer
            L = texter.Length
            nST = 0
            ' INPUT SHEET PILE

            Dim PMAN As String
            Dim PCON As String
            For I = 1 To nKOUNT

                LNT = GetTextToCharNew(texter, nST, "~") 'STEEL SHEET PILE No 1 NAME
                If LNT.StartsWith("NAME") = False Then

                    '1
                    PMAN = GetTextToCharNew(texter, nST, "~") 'MANUFACTURER
                    '2
                    PCON = GetTextToCharNew(texter, nST, "~") 'COUNTRY

                    ' Both flags start False for each row, so one row's match cannot carry over to
                    ' the next.
                    Dim YESM As Boolean = False
                    Dim YESC As Boolean = False
                    If MAN.StartsWith("ALL") Then
                        YESM = True
                    Else
                        If MAN = PMAN Then YESM = True
                    End If

                    If COUNTRY.StartsWith("ALL") Then
                        YESC = True
                    Else
                        If COUNTRY = PCON Then YESC = True
                    End If



                    ' And on two Booleans gives the logical result; the row is listed only when
                    ' both filters pass.
                    If YESC = True And YESM = True Then
                        MyCBX.Items.Add(LNT)
                    End If
                End If


                ' The rest of the row is read and thrown away to move nST to the next row. Header
                ' rows also reach this point, with nST just after their first field.
                GetTextToCharNew(texter, nST, vbNewLine) 'STEEL SHEET PILE No 1 NAME
            Next ' Process the line just read.

        Catch EX As Exception
            If nKOUNT = 0 Then
                MsgBox("Steel Sheet Pile file SHEETPILEDATA.DATA not found." + DATABASEFILE)
            End If
        Finally
            FileClose(1)
        End Try


    End Sub

    ''' <summary>
    ''' Same filtering as the Elegant.Ui overload above, for a standard ComboBox. MyCBX is cleared,
    ''' then matching designations are added in file order.
    ''' </summary>
    Public Sub PopulateSheetPileList(ByRef MyCBX As ComboBox, ByRef MAN As String, ByRef COUNTRY As String)
        'fills in the combo box with the sheet pile sections based on manufacturers


        Dim DATABASEFILE As String = ParentDirectory + "TXTdata\DATABASE_v3MOD.txt"

        MyCBX.Items.Clear()
        Dim I, VERi, nKOUNT As Integer
        Try
            Dim LN As String

            VERi = 1


            DATABASEFILE = ParentDirectory
            DATABASEFILE += "TXTdata\SHEETPILESDATA.TXT"
            FileOpen(VERi, DATABASEFILE, OpenMode.Input)
            Dim texter As String
            Dim LNT As String
            nKOUNT = 0
            Do Until EOF(VERi) ' Loop until end of file.

                LN = LineInput(VERi) ' Read line into variable.
                texter += LN + vbNewLine
                nKOUNT += 1
            Loop

            Dim L, nST As Integer
            L = texter.Length
            nST = 0
            ' INPUT SHEET PILE

            Dim PMAN As String
            Dim PCON As String
            For I = 1 To nKOUNT

                LNT = GetTextToCharNew(texter, nST, "~") 'STEEL SHEET PILE No 1 NAME
                If LNT.StartsWith("NAME") = False Then

                    '1
                    PMAN = GetTextToCharNew(texter, nST, "~") 'MANUFACTURER
                    '2
                    PCON = GetTextToCharNew(texter, nST, "~") 'COUNTRY

                    Dim YESM As Boolean = False
                    Dim YESC As Boolean = False
                    If MAN.StartsWith("ALL") Then
                        YESM = True
                    Else
                        If MAN = PMAN Then YESM = True
                    End If

                    If COUNTRY.StartsWith("ALL") Then
                        YESC = True
                    Else
                        If COUNTRY = PCON Then YESC = True
                    End If



                    If YESC = True And YESM = True Then
                        MyCBX.Items.Add(LNT)
                    End If
                End If


                GetTextToCharNew(texter, nST, vbNewLine) 'STEEL SHEET PILE No 1 NAME
            Next ' Process the line just read.

        Catch EX As Exception
            If nKOUNT = 0 Then
                MsgBox("Steel Sheet Pile file SHEETPILEDATA.DATA not found." + DATABASEFILE)
            End If
        Finally
            FileClose(1)
        End Try


    End Sub

#End Region

    ''' <summary>
    ''' Holds one sheet pile section as read from SHEETPILESDATA.TXT, a project string or XML. Alpha
    ''' is in degrees, since the drawing code multiplies it by PI / 180. Shape picks the outline
    ''' drawn: A, U or any other value. The whole record is handed to ModifyUnits_SheetPile with a
    ''' converter when unit systems differ.
    ''' </summary>
    Public Structure SheetPile
        Dim Designation As String
        Dim Manufacturer As String
        Dim Country As String
        Dim Shape As String
        Dim Interlock As String
        Dim HotRolled As String
        ''' <summary>
        ''' Area. The array readers scale it by UC.A / UC.L, the area factor over the length factor,
        ''' and Transfer_Sheet_To_Beam multiplies it by Lz.
        ''' </summary>
        Dim A As Double
        ''' <summary>
        ''' Weight. The array readers scale it by UC.W, and Transfer_Sheet_To_Beam copies it to the
        ''' beam without an Lz factor.
        ''' </summary>
        Dim W As Double
        Dim b As Double 'width     b
        Dim h As Double 'height    h
        ''' <summary>
        ''' A zero Tw or Tf makes Transfer_Sheet_To_Beam derive a thickness from A instead.
        ''' </summary>
        Dim Tw As Double
        Dim Tf As Double
        ''' <summary>
        ''' Transfer_Sheet_To_Beam multiplies both Ixx and Sxx by Lz, and the combined-wall loaders
        ''' set Sxx to the smaller of two tabulated moduli.
        ''' </summary>
        Dim Ixx As Double
        Dim Sxx As Double
        ''' <summary>
        ''' StringToSheetPile sets 45 for project versions before 8.121, and the combined-wall
        ''' loaders set 89.7 or 89 on the combined section.
        ''' </summary>
        Dim Alpha As Double

    End Structure

    ''' <summary>
    ''' Finds MYDES in SHEETPILESDATA.TXT, ignoring case, and copies the first matching row into
    ''' MyST. The row's seventh field is its unit-system code; when that differs from MyU the record
    ''' is converted to MyU through ModifyUnits_SheetPile, rounding when DoRound is set. If no row
    ''' matches, MyST keeps whatever it held on entry.
    ''' </summary>
    Public Sub GetSheetPileFromDatabase(ByVal MYDES As String, ByRef MyST As SheetPile, ByRef MyU As Integer, ByRef DoRound As Boolean)


        Dim DATABASEFILE As String = ParentDirectory + "TXTdata\DATABASE_v3MOD.txt"
        Dim I, VERi, nKOUNT As Integer


        Try
            Dim LN As String

            VERi = 1


            DATABASEFILE = ParentDirectory
            DATABASEFILE += "TXTdata\SHEETPILESDATA.TXT"
            FileOpen(VERi, DATABASEFILE, OpenMode.Input)
            Dim texter As String
            Dim LNT As String
            nKOUNT = 0
            Do Until EOF(VERi) ' Loop until end of file.

                LN = LineInput(VERi) ' Read line into variable.
                texter += LN + vbNewLine
                nKOUNT += 1
            Loop


            Dim L, nST As Integer
            ' The whole text goes through Smart_DecimalStringReplace with "." before any numeric
            ' field is assigned to a Double, and L is measured after that call.
            Smart_DecimalStringReplace(texter, ".")
            L = texter.Length
            nST = 0
            ' INPUT SHEET PILE
            Dim hldINT As Integer
            '

            For I = 1 To nKOUNT

                ' Each row's first field is read and nST advanced past it at once, so both the
                ' match branch and the skip at the bottom start from the second field.
                LNT = GetTextToChar(texter, nST, L, "~", True) 'STEEL SHEET PILE No 1 NAME
                nST += LNT.Length + 1

                ' Both sides are upper-cased and compared in text mode, so "p1" finds a row named
                ' P1.
                If StrComp(MYDES.ToUpper, LNT.ToUpper, CompareMethod.Text) = 0 Then
                    '1
                    MyST.Designation = LNT ' ex FOR S1
                    '2
                    LNT = GetTextToChar(texter, nST, L, "~", True) 'MANUFACTURER
                    MyST.Manufacturer = LNT
                    nST += LNT.Length + 1
                    '3
                    LNT = GetTextToChar(texter, nST, L, "~", True) 'COUNTRY
                    MyST.Country = LNT
                    nST += LNT.Length + 1
                    '4
                    LNT = GetTextToChar(texter, nST, L, "~", True) 'SHAPE
                    MyST.Shape = LNT
                    nST += LNT.Length + 1
                    '5
                    LNT = GetTextToChar(texter, nST, L, "~", True) 'INTERLOCK
                    MyST.Interlock = LNT
                    nST += LNT.Length + 1
                    '6
                    LNT = GetTextToChar(texter, nST, L, "~", True) 'HOT ROLLED
                    MyST.HotRolled = LNT
                    nST += LNT.Length + 1

                    '
                    hldINT = GetTextToCharNew(texter, nST, "~") '7 UNIT SYSTEM

                    '8
                    LNT = GetTextToChar(texter, nST, L, "~", True) 'AREA
                    ' No manual advance follows the unit-code read above, so this area read
                    ' depends on GetTextToCharNew having moved nST past that field. The text is
                    ' then stored into a Double by implicit conversion.
                    MyST.A = LNT
                    nST += LNT.Length + 1
                    '9
                    LNT = GetTextToChar(texter, nST, L, "~", True) 'WIDTH
                    ' The file holds width before weight, the reverse of the SheetPile field
                    ' order.
                    MyST.b = LNT
                    nST += LNT.Length + 1
                    '10
                    LNT = GetTextToChar(texter, nST, L, "~", True) 'WEIGHT
                    MyST.W = LNT
                    nST += LNT.Length + 1
                    '11
                    LNT = GetTextToChar(texter, nST, L, "~", True) 'HEIGHT
                    MyST.h = LNT
                    nST += LNT.Length + 1
                    '12
                    LNT = GetTextToChar(texter, nST, L, "~", True) 'Tf
                    MyST.Tf = LNT
                    nST += LNT.Length + 1
                    '13
                    LNT = GetTextToChar(texter, nST, L, "~", True) 'Tw
                    MyST.Tw = LNT
                    nST += LNT.Length + 1
                    '14
                    LNT = GetTextToChar(texter, nST, L, "~", True) 'Ixx
                    MyST.Ixx = LNT
                    nST += LNT.Length + 1
                    '15
                    LNT = GetTextToChar(texter, nST, L, "~", True) 'Sxx
                    MyST.Sxx = LNT
                    nST += LNT.Length + 1
                    '16
                    LNT = GetTextToChar(texter, nST, L, vbNewLine, True) 'ALPHA
                    MyST.Alpha = LNT
                    ' This advance is not used further, because the loop exits right after a
                    ' match.
                    nST += LNT.Length + 1

                    ' Unit codes are counted from 1 while UnitConvert is indexed from 0, hence the
                    ' - 1 on both sides. A row in system 1 read with MyU = 2 converts from
                    ' UnitConvert(0) to UnitConvert(1).
                    If hldINT <> MyU Then

                        Dim UC As UnitConversion
                        UC = DetermineUnitConvertor(UnitConvert(hldINT - 1), UnitConvert(MyU - 1))
                        ModifyUnits_SheetPile(MyST, UC, DoRound)
                    End If
                    ' Stops at the first match; later rows with the same designation are never
                    ' read.
                    Exit For
                End If
                ' For a row that does not match, everything from the second field to the line end
                ' is skipped, and + 2 steps over CR LF.
                LNT = GetTextToChar(texter, nST, L, vbNewLine, True) 'STEEL SHEET PILE No 1 NAME
                nST += LNT.Length + 2
            Next ' Process the line just read.

        Catch ex As Exception

            If nKOUNT = 0 Then
                MsgBox("Steel Sheet Pile file SHEETPILEDATA.DATA not found." + DATABASEFILE)
            End If
        Finally
            FileClose(1)
        End Try


    End Sub
    ''' <summary>
    ''' Fills five parallel arrays with one slot per counted line: designation, manufacturer,
    ''' height, area and weight, each converted from the row's unit code to MyU. Slot I - 1 belongs
    ''' to the I-th row after the first line. Fields that are not stored are still read, so nST
    ''' stays aligned with the sixteen-field layout.
    ''' </summary>
    Public Sub UpdateSheetPileListFromDatabase_ARRAY(ByRef BM_L() As String, ByRef BM_M() As String, ByRef BM_D() As Double, ByRef BM_A() As Double, ByRef BM_W() As Double, ByRef MyU As Integer)


        Dim DATABASEFILE As String = ParentDirectory + "TXTdata\DATABASE_v3MOD.txt"
        Dim I, VERi, nKOUNT As Integer


        Try
            Dim LN As String

            VERi = 1


            DATABASEFILE = ParentDirectory
            DATABASEFILE += "TXTdata\SHEETPILESDATA.TXT"
            FileOpen(VERi, DATABASEFILE, OpenMode.Input)
            Dim texter As String
            Dim LNT As String
            nKOUNT = 0
            Do Until EOF(VERi) ' Loop until end of file.

                LN = LineInput(VERi) ' Read line into variable.
                texter += LN + vbNewLine
                nKOUNT += 1
            Loop



            Dim L, nST As Integer
            L = texter.Length
            Smart_DecimalStringReplace(texter, ".")
            nST = 0
            ' INPUT SHEET PILE
            Dim hldINT As Integer
            '

            ReDim Preserve BM_L(0 To nKOUNT - 1)
            ' All five arrays get exactly nKOUNT slots, the line count including the first line.
            ' Preserve keeps old values in any slot the loop does not reach before a failure.
            ReDim Preserve BM_M(0 To nKOUNT - 1)
            ReDim Preserve BM_D(0 To nKOUNT - 1)
            ReDim Preserve BM_A(0 To nKOUNT - 1)
            ReDim Preserve BM_W(0 To nKOUNT - 1)

            '
            GetTextToCharNew(texter, nST, vbNewLine) 'STEEL SHEET PILE No 1 NAME
            ' The first line of the file is consumed just above, so the first pass starts on the
            ' second line.
            For I = 1 To nKOUNT

                LNT = GetTextToChar(texter, nST, L, "~", True) 'STEEL SHEET PILE No 1 NAME
                nST += LNT.Length + 1

                BM_L(I - 1) = LNT

                LNT = GetTextToChar(texter, nST, L, "~", True) 'MANUFACTURER
                BM_M(I - 1) = LNT
                nST += LNT.Length + 1

                '3
                LNT = GetTextToChar(texter, nST, L, "~", True) 'COUNTRY
                nST += LNT.Length + 1
                '4
                LNT = GetTextToChar(texter, nST, L, "~", True) 'SHAPE
                nST += LNT.Length + 1
                '5
                LNT = GetTextToChar(texter, nST, L, "~", True) 'INTERLOCK
                nST += LNT.Length + 1
                '6
                LNT = GetTextToChar(texter, nST, L, "~", True) 'HOT ROLLED
                nST += LNT.Length + 1

                '
                hldINT = GetTextToCharNew(texter, nST, "~") '7 UNIT SYSTEM

                '8
                LNT = GetTextToChar(texter, nST, L, "~", True) 'AREA
                BM_A(I - 1) = LNT
                nST += LNT.Length + 1
                '9
                LNT = GetTextToChar(texter, nST, L, "~", True) 'WIDTH
                nST += LNT.Length + 1
                '10
                LNT = GetTextToChar(texter, nST, L, "~", True) 'WEIGHT
                BM_W(I - 1) = LNT
                nST += LNT.Length + 1
                '11
                LNT = GetTextToChar(texter, nST, L, "~", True) 'HEIGHT
                ' The HEIGHT field is what ends up in BM_D.
                BM_D(I - 1) = LNT
                nST += LNT.Length + 1
                '12
                LNT = GetTextToChar(texter, nST, L, "~", True) 'Tf
                nST += LNT.Length + 1
                '13
                LNT = GetTextToChar(texter, nST, L, "~", True) 'Tw
                nST += LNT.Length + 1
                '14
                LNT = GetTextToChar(texter, nST, L, "~", True) 'Ixx
                nST += LNT.Length + 1
                '15
                LNT = GetTextToChar(texter, nST, L, "~", True) 'Sxx
                nST += LNT.Length + 1
                '16
                LNT = GetTextToChar(texter, nST, L, vbNewLine, True) 'ALPHA
                ' After the last field the cursor skips CR LF and lands on the next row.
                nST += LNT.Length + 2

                If hldINT <> MyU Then

                    Dim UC As UnitConversion
                    UC = DetermineUnitConvertor(UnitConvert(hldINT - 1), UnitConvert(MyU - 1))
                    ' Height is scaled by the length factor Dx, area by UC.A / UC.L and weight by
                    ' UC.W. The second overload uses the same factors.
                    BM_D(I - 1) *= UC.Dx
                    BM_A(I - 1) *= UC.A / UC.L
                    BM_W(I - 1) *= UC.W

                End If

            Next ' Process the line just read.

        Catch ex As Exception

            If nKOUNT = 0 Then
                MsgBox("Steel Sheet Pile file SHEETPILEDATA.DATA not found." + DATABASEFILE)
            End If
        Finally
            FileClose(1)
        End Try


    End Sub
    ''' <summary>
    ''' Like the overload above, but keeps only rows whose manufacturer equals ManufacturerName
    ''' ignoring case. The arrays are reset to Nothing and grown one slot per accepted row. On
    ''' return they hold exactly the matches in file order, or stay Nothing when nothing matches or
    ''' the file cannot be read.
    ''' </summary>
    Public Sub UpdateSheetPileListFromDatabase_ARRAY(ByRef BM_L() As String, ByRef BM_M() As String, ByRef BM_D() As Double, ByRef BM_A() As Double, ByRef BM_W() As Double, ByRef ManufacturerName As String, ByRef MyU As Integer)


        Dim DATABASEFILE As String
        Dim I, VERi, nKOUNT As Integer


        Try
            Dim LN As String

            VERi = 1



            DATABASEFILE = ParentDirectory
            DATABASEFILE += "TXTdata\SHEETPILESDATA.TXT"
            FileOpen(VERi, DATABASEFILE, OpenMode.Input)
            Dim texter As String
            Dim LNT As String
            nKOUNT = 0
            Do Until EOF(VERi) ' Loop until end of file.

                LN = LineInput(VERi) ' Read line into variable.
                texter += LN + vbNewLine
                nKOUNT += 1
            Loop



            Dim L, nST As Integer
            L = texter.Length
            Smart_DecimalStringReplace(texter, ".")
            nST = 0
            ' INPUT SHEET PILE
            Dim hldINT As Integer
            '

            Dim MyManufacturer As String
            Dim MyDesignation As String
            Dim MyW, MyD, MyA As Double

            ' Starting from Nothing means none of the caller's old contents survive, unlike the
            ' overload above, which keeps them with Preserve.
            BM_L = Nothing
            BM_M = Nothing
            BM_D = Nothing
            BM_A = Nothing
            BM_W = Nothing
            ' MyCount is the index of the last filled slot; -1 means none yet.
            Dim MyCount As Integer = -1

            LNT = GetTextToCharNew(texter, nST, vbNewLine) 'STEEL SHEET PILE No 1 NAME
            For I = 1 To nKOUNT

                ' Every row is fully parsed before the manufacturer test, because the cursor has
                ' to pass every field whatever the outcome.
                LNT = GetTextToChar(texter, nST, L, "~", True) 'STEEL SHEET PILE No 1 NAME
                nST += LNT.Length + 1

                MyDesignation = LNT ' ex FOR S1

                LNT = GetTextToChar(texter, nST, L, "~", True) 'MANUFACTURER
                MyManufacturer = LNT
                nST += LNT.Length + 1

                '3
                LNT = GetTextToChar(texter, nST, L, "~", True) 'COUNTRY
                nST += LNT.Length + 1
                '4
                LNT = GetTextToChar(texter, nST, L, "~", True) 'SHAPE
                nST += LNT.Length + 1
                '5
                LNT = GetTextToChar(texter, nST, L, "~", True) 'INTERLOCK
                nST += LNT.Length + 1
                '6
                LNT = GetTextToChar(texter, nST, L, "~", True) 'HOT ROLLED
                nST += LNT.Length + 1


                hldINT = GetTextToCharNew(texter, nST, "~") '7 UNIT SYSTEM

                '8
                LNT = GetTextToChar(texter, nST, L, "~", True) 'AREA
                MyA = LNT
                nST += LNT.Length + 1
                '9
                LNT = GetTextToChar(texter, nST, L, "~", True) 'WIDTH
                nST += LNT.Length + 1
                '10
                LNT = GetTextToChar(texter, nST, L, "~", True) 'WEIGHT
                MyW = LNT
                nST += LNT.Length + 1
                '11
                LNT = GetTextToChar(texter, nST, L, "~", True) 'HEIGHT
                MyD = LNT
                nST += LNT.Length + 1
                '12
                LNT = GetTextToChar(texter, nST, L, "~", True) 'Tf
                nST += LNT.Length + 1
                '13
                LNT = GetTextToChar(texter, nST, L, "~", True) 'Tw
                nST += LNT.Length + 1
                '14
                LNT = GetTextToChar(texter, nST, L, "~", True) 'Ixx
                nST += LNT.Length + 1
                '15
                LNT = GetTextToChar(texter, nST, L, "~", True) 'Sxx
                nST += LNT.Length + 1
                '16
                LNT = GetTextToChar(texter, nST, L, vbNewLine, True) 'ALPHA
                nST += LNT.Length + 2

                ' For example, ManufacturerName "m1" accepts rows whose manufacturer is M1.
                If MyManufacturer.ToUpper = ManufacturerName.ToUpper Then
                    ' Each accepted row grows all five arrays to MyCount + 1 entries together, so
                    ' they always share one length.
                    MyCount += 1
                    ReDim Preserve BM_A(0 To MyCount)
                    ReDim Preserve BM_D(0 To MyCount)
                    ReDim Preserve BM_L(0 To MyCount)
                    ReDim Preserve BM_M(0 To MyCount)
                    ReDim Preserve BM_W(0 To MyCount)
                    BM_A(MyCount) = MyA
                    BM_D(MyCount) = MyD
                    BM_L(MyCount) = MyDesignation
                    BM_M(MyCount) = MyManufacturer
                    BM_W(MyCount) = MyW

                    ' Conversion is applied after the values are stored, directly to the new slot.
                    If hldINT <> MyU Then
                        Dim UC As UnitConversion
                        UC = DetermineUnitConvertor(UnitConvert(hldINT - 1), UnitConvert(MyU - 1))
                        BM_D(MyCount) *= UC.Dx
                        BM_A(MyCount) *= UC.A / UC.L
                        BM_W(MyCount) *= UC.W
                    End If
                End If


            Next ' Process the line just read.

        Catch ex As Exception

            If nKOUNT = 0 Then
                MsgBox("Steel Sheet Pile file SHEETPILEDATA.DATA not found." + DATABASEFILE)
            End If
        Finally
            FileClose(1)
        End Try


    End Sub


    ''' <summary>
    ''' Writes the section as one element named GENNAME, with an ID attribute and one child per
    ''' field. The child names are the ones ReadSheetPileXML matches, and Double fields become text
    ''' through VB's implicit string conversion.
    ''' </summary>
    Public Sub WriteSheetPileToXML(ByRef wn As System.Xml.XmlWriter, ByRef s As SheetPile, ByRef GENNAME As String, ByRef ID As String)
        wn.WriteStartElement(GENNAME)
        wn.WriteAttributeString("ID", ID)

        wn.WriteElementString("Designation", s.Designation)
        wn.WriteElementString("Manufacturer", s.Manufacturer)
        wn.WriteElementString("Country", s.Country)
        wn.WriteElementString("Shape", s.Shape)
        wn.WriteElementString("Interlock", s.Interlock)
        wn.WriteElementString("HotRolled", s.HotRolled)
        wn.WriteElementString("A", s.A)
        wn.WriteElementString("W", s.W)
        wn.WriteElementString("b", s.b)
        wn.WriteElementString("h", s.h)
        wn.WriteElementString("Tw", s.Tw)
        wn.WriteElementString("Tf", s.Tf)
        wn.WriteElementString("Ixx", s.Ixx)
        wn.WriteElementString("Sxx", s.Sxx)
        wn.WriteElementString("Alpha", s.Alpha)

        wn.WriteEndElement()

    End Sub

    ''' <summary>
    ''' Copies each recognised child of wn into s. Unknown children are ignored, and a missing child
    ''' leaves that field of s as it was. Numeric text goes into Double fields by implicit
    ''' conversion, so text that cannot be converted raises an exception to the caller.
    ''' </summary>
    Public Sub ReadSheetPileXML(ByRef wn As System.Xml.XmlNode, ByRef s As SheetPile)
        For Each gn As Xml.XmlNode In wn.ChildNodes
            Select Case gn.LocalName
                Case "Designation"
                    s.Designation = gn.InnerText
                Case "Manufacturer"
                    s.Manufacturer = gn.InnerText
                Case "Country"
                    s.Country = gn.InnerText
                Case "Shape"
                    s.Shape = gn.InnerText
                Case "Interlock"
                    s.Interlock = gn.InnerText
                Case "HotRolled"
                    s.HotRolled = gn.InnerText
                Case "A"
                    s.A = gn.InnerText
                Case "W"
                    s.W = gn.InnerText
                Case "b"
                    s.b = gn.InnerText
                Case "h"
                    s.h = gn.InnerText
                Case "Tw"
                    s.Tw = gn.InnerText
                Case "Tf"
                    s.Tf = gn.InnerText
                Case "Ixx"
                    s.Ixx = gn.InnerText
                Case "Sxx"
                    s.Sxx = gn.InnerText
                Case "Alpha"
                    s.Alpha = gn.InnerText
            End Select
        Next

    End Sub


    ''' <summary>
    ''' Appends the section to e as four lines. They are the designation, the shape, one
    ''' DIVS-separated line, and Alpha. The third line holds A, b, h, Ixx, Sxx, Tf, Tw, W, country,
    ''' manufacturer, hot-rolled and interlock. StringToSheetPile reads the same layout back.
    ''' </summary>
    Public Sub SheetPileToString(ByRef e As String, ByRef S As SheetPile, ByRef DIVS As String)
        'NAME DES
        If S.Designation = "" Then
            ' Empty text is replaced by one space here and for the other text fields, so each
            ' field has at least one character. Because S is ByRef, the caller's record is changed
            ' too.
            S.Designation = " "
        End If
        e += S.Designation + vbNewLine
        'NAME DES
        If S.Shape = "" Then
            S.Shape = " "
        End If
        e += S.Shape + vbNewLine

        ' No line break follows: the eight numbers and the four text fields below form one line.
        e += S.A & DIVS & S.b & DIVS & S.h & DIVS & S.Ixx & DIVS & S.Sxx & DIVS & S.Tf & DIVS & S.Tw & DIVS & S.W & DIVS
        If S.Country = "" Then
            S.Country = " "
        End If

        If S.Manufacturer = "" Then
            S.Manufacturer = " "
        End If
        If S.HotRolled = "" Then
            S.HotRolled = " "
        End If
        If S.Interlock = "" Then
            S.Interlock = " "
        End If

        e += S.Country & DIVS & S.Manufacturer & DIVS & S.HotRolled & DIVS & S.Interlock + vbNewLine

        ' Alpha sits on its own line, which StringToSheetPile reads only for project versions
        ' 8.121 and later.
        e += S.Alpha & vbNewLine


    End Sub
    ''' <summary>
    ''' Parses the layout written by SheetPileToString from position nST of e. It returns the
    ''' position just after the last line consumed, so a caller can continue with the next block.
    ''' Each field is read with GetTextToChar, and the cursor moves by the field's length plus the
    ''' separator: + 1 after DIVS and + 2 after a CR LF line break.
    ''' </summary>
    Public Function StringToSheetPile(ByRef e As String, ByVal nST As Integer, ByRef S As SheetPile, ByRef DIVS As String, ByRef MyVER As Double) As Integer

        Dim TXT As String
        ' L is the last valid index of e, one less than its length.
        Dim L As Integer = e.Length - 1
        Dim [nEXT] As Integer = nST

        S.Designation = GetTextToChar(e, [nEXT], L, vbNewLine, True)
        TXT = S.Designation.ToString
        [nEXT] += TXT.Length + 2
        ' NAME DES
        S.Shape = GetTextToChar(e, [nEXT], L, vbNewLine, True)
        TXT = S.Shape.ToString
        [nEXT] += TXT.Length + 2

        S.A = GetTextToChar(e, [nEXT], L, DIVS, True)
        ' For numeric fields the advance uses the length of the stored Double's ToString form. A
        ' value shown as 12.5 gives 4, then + 1 for DIVS.
        TXT = S.A.ToString
        [nEXT] += TXT.Length + 1
        S.b = GetTextToChar(e, [nEXT], L, DIVS, True)
        TXT = S.b.ToString
        [nEXT] += TXT.Length + 1
        S.h = GetTextToChar(e, [nEXT], L, DIVS, True)
        TXT = S.h.ToString
        [nEXT] += TXT.Length + 1
        S.Ixx = GetTextToChar(e, [nEXT], L, DIVS, True)
        TXT = S.Ixx.ToString
        [nEXT] += TXT.Length + 1
        S.Sxx = GetTextToChar(e, [nEXT], L, DIVS, True)
        TXT = S.Sxx.ToString
        [nEXT] += TXT.Length + 1
        S.Tf = GetTextToChar(e, [nEXT], L, DIVS, True)
        TXT = S.Tf.ToString
        [nEXT] += TXT.Length + 1
        ' Tw advances by the raw text read, not by the converted value's string form.
        TXT = GetTextToChar(e, [nEXT], L, DIVS, True)
        S.Tw = TXT
        [nEXT] += TXT.Length + 1
        S.W = GetTextToChar(e, [nEXT], L, DIVS, True)
        TXT = S.W.ToString
        [nEXT] += TXT.Length + 1
        S.Country = GetTextToChar(e, [nEXT], L, DIVS, True)
        TXT = S.Country.ToString
        [nEXT] += TXT.Length + 1
        S.Manufacturer = GetTextToChar(e, [nEXT], L, DIVS, True)
        TXT = S.Manufacturer.ToString
        [nEXT] += TXT.Length + 1
        S.HotRolled = GetTextToChar(e, [nEXT], L, DIVS, True)
        TXT = S.HotRolled.ToString
        [nEXT] += TXT.Length + 1
        S.Interlock = GetTextToChar(e, [nEXT], L, vbNewLine, True)
        TXT = S.Interlock.ToString
        [nEXT] += TXT.Length + 2

        ' Older project strings have no Alpha line. Those records get 45, and the returned
        ' position stays just after the interlock line.
        If MyVER >= 8.121 Then
            TXT = GetTextToChar(e, [nEXT], L, vbNewLine, True)
            S.Alpha = TXT
            [nEXT] += TXT.Length + 2
        Else
            S.Alpha = 45
        End If

        Return [nEXT]

    End Function

#Region "Transfer to Beam"
    ''' <summary>
    ''' Builds a Type 0 SteelBeam from a sheet pile section. Area, inertia, moduli and J scale with
    ''' Lz, while height, thicknesses and weight are copied. d is a fixed flange width, 12 in the
    ''' first unit systems or its equivalent in system MyU. It is also used to derive a thickness
    ''' when Tf or Tw is zero.
    ''' </summary>
    Public Sub Transfer_Sheet_To_Beam(ByRef SH As SheetPile, ByRef BM As SteelBeam, ByRef Esteel As Double, ByRef Fy As Double, ByRef MyU As Integer, ByVal Lz As Double)
        Dim d As Double = 12#
        If MyU >= 2 Then
            ' MyU of 0 or 1 keeps 12. For MyU = 2, d = 100 * UnitConvert(1).Dx / UnitConvert(1).Dx
            ' = 100, and larger MyU rescale that 100 from system 2 into system MyU.
            d = 100 * UnitConvert(1).Dx / UnitConvert(MyU - 1).Dx
        End If

        BM.Type = 0

        BM.A = SH.A * Lz
        BM.bf = d
        BM.tf = SH.Tf
        If SH.Tf = 0 Then
            ' With no flange thickness, tf is taken as A / (1.5 d); A = 9 and d = 12 give tf =
            ' 0.5.
            BM.tf = SH.A / (1.5 * d)
        End If
        BM.D = SH.h
        ' T uses tf as fixed by the zero check, so it must come after it.
        BM.T = BM.D - 2 * BM.tf
        BM.tP = SH.Tf
        If SH.Tf = 0 Then
            BM.tP = SH.A / (1.5 * d)
        End If
        BM.E = Esteel
        BM.Ixx = SH.Ixx * Lz
        ' Iyy copies Ixx after the Lz scaling, so the beam has equal stiffness about both axes.
        BM.Iyy = BM.Ixx
        ' The closing assignment replaces this J with the same value. With SH.Ixx = 10 and Lz = 2,
        ' BM.Ixx is 20 and J = 20 * 2 * 2 = 80.
        BM.J = BM.Ixx * 2 * Lz
        BM.E = Esteel
        BM.IsComposite = False
        BM.W = 0
        BM.Zxx = SH.Sxx * Lz
        ' Both plastic moduli take the sheet's Sxx times Lz, as do Sxx and Syy below.
        BM.Zyy = SH.Sxx * Lz
        BM.Fy = Fy
        BM.k = BM.tf
        ' The warping constant starts at 1e7 in unit system 1 and, for MyU of 2 or more, is scaled
        ' by the sixth power of the length ratio, as a warping constant has units of length to the
        ' sixth.
        BM.Cw = 10000000
        If MyU >= 2 Then

            BM.Cw *= ((UnitConvert(0).Dx / UnitConvert(MyU - 1).Dx)) ^ 6
        End If
        Try
            ' rX uses the sheet's own Ixx and A, before any Lz scaling, so it does not depend on
            ' Lz; rY and rT copy it.
            BM.rX = Math.Sqrt(SH.Ixx / SH.A)
        Catch ex As Exception
            BM.rX = 0
        End Try
        BM.rY = BM.rX
        BM.rT = BM.rX
        BM.Sxx = SH.Sxx * Lz
        BM.Syy = SH.Sxx * Lz
        If SH.Tf <> 0 Then
            BM.tf = SH.Tf
        End If

        BM.tw = SH.Tw
        If BM.tw = 0 Then
            ' Web thickness falls back to the same A / (1.5 d) rule as the flange.
            BM.tw = SH.A / (1.5 * d)
        End If
        ' W was zeroed above and is set here to the sheet's weight without an Lz factor.
        BM.W = SH.W
        BM.J = 2 * BM.Ixx * Lz

    End Sub

#End Region

    ''' <summary>
    ''' Draws the section into g at (Xo, Yo), SCL drawing units per section unit, rotated by THETA
    ''' degrees about the section origin. The outline is a rectangle for shape A, a 12-point U
    ''' profile for U, and an 8-point profile for any other shape. DrawUP selects the mirrored set
    ''' of points. For shapes other than A, a four-point inner region is filled with FcolorIn first,
    ''' then the outline is filled with Fcolor and stroked in black.
    ''' </summary>
    Public Sub Draw_SheetPileSection(ByRef g As System.Drawing.Graphics, ByRef S As SheetPile, ByRef SCL As Double, ByRef Xo As Integer, ByRef Yo As Integer, ByRef DrawUP As Boolean, ByRef Fcolor As Color, ByRef FcolorIn As Color, ByRef THETA As Double)


        Dim XX() As Double
        Dim YY() As Double
        Dim XS() As Integer
        Dim YS() As Integer
        Dim Ce, D As Double

        Dim aFont = New System.Drawing.Font("Arial", 10)
        Dim I, J As Integer
        Dim XX1() As Double
        Dim YY1() As Double


        Dim myPath As System.Drawing.Drawing2D.GraphicsPath
        myPath = New System.Drawing.Drawing2D.GraphicsPath
        Dim myPath1 As System.Drawing.Drawing2D.GraphicsPath
        myPath1 = New System.Drawing.Drawing2D.GraphicsPath

        Dim MyPen As System.Drawing.Pen = New System.Drawing.Pen(System.Drawing.Color.Black)
        Dim Myhatch As System.Drawing.Brush = New SolidBrush(Fcolor)
        Dim MyhatchIN As System.Drawing.Brush = New SolidBrush(FcolorIn)
        If DrawUP = False Then
            Select Case S.Shape.ToUpper
                Case "A"
                    Ce = S.b
                    ReDim XX(0 To 3)
                    ReDim YY(0 To 3)
                    ' Shape A is drawn as a plate Tf thick in x and b / 2 long in y. Ce is
                    ' reassigned to b / 2 before it is used.
                    Ce = S.b / 2
                    D = S.Tf / 2
                    XX(0) = D
                    XX(1) = D
                    XX(2) = -D
                    XX(3) = -D
                    YY(0) = 0
                    YY(1) = Ce
                    YY(2) = Ce
                    YY(3) = (0)
                Case "U"
                    ' The U profile runs in y from -3 Tf to b + 3 Tf. The inner edges of the
                    ' inclined parts are offset by Tw or Tf times sin(Alpha).
                    Ce = S.h * Math.Cos(S.Alpha * Math.PI / 180) / 4
                    D = S.h / 2

                    ReDim XX(0 To 11)
                    ReDim YY(0 To 11)

                    XX(0) = 0
                    XX(1) = 0
                    XX(2) = D
                    XX(3) = D
                    XX(4) = 0
                    XX(5) = 0
                    'central flat
                    XX(6) = -S.Tf
                    XX(7) = XX(6)
                    XX(8) = XX(3) - S.Tf
                    XX(9) = XX(8)
                    XX(10) = XX(6)
                    XX(11) = XX(6)
                    '---------------------------
                    YY(0) = -3 * S.Tf
                    YY(1) = 3 * S.Tf
                    YY(2) = YY(1) + D
                    YY(4) = S.b - 3 * S.Tf
                    YY(3) = YY(4) - D
                    YY(5) = S.b + 3 * S.Tf
                    YY(6) = YY(5)
                    'central flat

                    YY(7) = YY(4) - S.Tw * Math.Sin(S.Alpha * Math.PI / 180)
                    YY(8) = YY(3) - S.Tf * Math.Sin(S.Alpha * Math.PI / 180)
                    YY(9) = YY(2) + S.Tf * Math.Sin(S.Alpha * Math.PI / 180)
                    YY(10) = YY(1) + S.Tw * Math.Sin(S.Alpha * Math.PI / 180)
                    YY(11) = YY(0)
                    '---------------------------

                Case Else
                    ReDim XX(0 To 7)
                    ReDim YY(0 To 7)
                    ' For the other shapes, Ce is the plan length of each flange. With b = 10, h =
                    ' 4 and Alpha = 60, cos 60° = 0.5 and Ce = (10 - 2) / 2 = 4, so the web runs
                    ' between about y = 4 and y = 6, shifted by Tf / 2.
                    Ce = (S.b - S.h * Math.Cos(S.Alpha * Math.PI / 180)) / 2
                    D = S.h / 2

                    XX(0) = D
                    XX(1) = D
                    XX(2) = -D + S.Tf
                    XX(3) = XX(2)
                    XX(4) = -D
                    XX(5) = -D

                    XX(6) = (D - S.Tf)
                    XX(7) = XX(6)
                    YY(0) = 0
                    YY(1) = Ce + S.Tf / 2
                    YY(2) = S.b - Ce + S.Tf / 2
                    YY(3) = S.b

                    YY(4) = S.b
                    YY(5) = S.b - Ce - S.Tf / 2
                    YY(6) = Ce - S.Tf / 2
                    YY(7) = 0

            End Select
        Else
            Select Case S.Shape.ToUpper
                Case "A"
                    Ce = S.b
                    ReDim XX(0 To 3)
                    ReDim YY(0 To 3)
                    Ce = S.b / 2
                    D = S.Tf / 2
                    XX(0) = D
                    XX(1) = D
                    XX(2) = -D
                    XX(3) = -D
                    YY(0) = 0
                    YY(1) = Ce
                    YY(2) = Ce
                    YY(3) = (0)
                Case "U"
                    Ce = S.h * Math.Cos(S.Alpha * Math.PI / 180) / 4
                    D = S.h / 2

                    ReDim XX(0 To 11)
                    ReDim YY(0 To 11)

                    XX(0) = 0
                    XX(1) = 0
                    XX(2) = -D
                    XX(3) = -D
                    XX(4) = 0
                    XX(5) = 0
                    'central flat
                    XX(6) = S.Tf
                    XX(7) = XX(6)
                    XX(8) = XX(3) + S.Tf
                    XX(9) = XX(8)
                    XX(10) = XX(6)
                    XX(11) = XX(6)
                    '---------------------------
                    YY(0) = -S.Tf * 3
                    YY(1) = 3 * S.Tf
                    YY(2) = YY(1) + D
                    YY(4) = S.b - 3 * S.Tf
                    YY(3) = YY(4) - D
                    YY(5) = S.b + S.Tf * 3
                    YY(6) = YY(5)
                    'central flat

                    YY(7) = YY(4) - S.Tw * Math.Sin(S.Alpha * Math.PI / 180)
                    YY(8) = YY(3) - S.Tf * Math.Sin(S.Alpha * Math.PI / 180)
                    YY(9) = YY(2) + S.Tf * Math.Sin(S.Alpha * Math.PI / 180)
                    YY(10) = YY(1) + S.Tw * Math.Sin(S.Alpha * Math.PI / 180)
                    YY(11) = YY(0)
                    '---------------------------

                Case Else
                    ReDim XX(0 To 7)
                    ReDim YY(0 To 7)
                    Ce = (S.b - S.h * Math.Cos(S.Alpha * Math.PI / 180)) / 2
                    D = S.h / 2

                    ' Mirrored profile. The flange at y = 0 spans x from -D to -D + Tf and the one
                    ' at y = b from D - Tf to D, the reverse of the DrawUP = False points.
                    XX(0) = -D + S.Tf
                    XX(1) = XX(0)
                    XX(2) = D
                    XX(3) = XX(2)
                    XX(4) = XX(3) - S.Tf
                    XX(5) = XX(4)
                    XX(6) = -D
                    XX(7) = XX(6)
                    YY(0) = 0
                    YY(1) = Ce - S.Tf / 2
                    YY(2) = S.b - Ce - S.Tf / 2
                    YY(3) = S.b

                    YY(4) = S.b
                    YY(5) = S.b - Ce + S.Tf / 2
                    YY(6) = Ce + S.Tf / 2
                    YY(7) = 0

            End Select
        End If


        ' J is the last point index, 3, 7 or 11 depending on the shape. XS and YS get the same
        ' bounds.
        J = XX.GetUpperBound(0)
        ReDim XS(0 To J)
        ReDim YS(0 To J)
        ReDim XX1(0 To 3)
        ReDim YY1(0 To 3)
        ' The inner quadrilateral reuses outline points. With DrawUP set it takes points 0 to 2
        ' and closes back at x = XX(2), y = YY(0); otherwise it takes points 1 to 3 and closes at
        ' x = XX(1), y = YY(3).
        If DrawUP = True And S.Shape.ToUpper <> "A" Then

            XX1(0) = XX(0)
            XX1(1) = XX(1)
            XX1(2) = XX(2)
            XX1(3) = XX(2)
            YY1(0) = YY(0)
            YY1(1) = YY(1)
            YY1(2) = YY(2)
            YY1(3) = YY(0)

        ElseIf DrawUP = False And S.Shape.ToUpper <> "A" Then

            XX1(0) = XX(1)
            XX1(1) = XX(2)
            XX1(2) = XX(3)
            XX1(3) = XX(1)
            YY1(0) = YY(1)
            YY1(1) = YY(2)
            YY1(2) = YY(3)
            YY1(3) = YY(3)

        End If
        ' Outline and inner points are rotated about (0, 0) before scaling, with THETA converted
        ' from degrees to radians.
        If THETA <> 0 Then
            Dim Theta1 As Double
            Theta1 = THETA * Math.PI / 180#
            'ROTATE COORDINATES
            Rotate_CoordinatesMult(XX, YY, 0#, 0#, Theta1)
            Rotate_CoordinatesMult(XX1, YY1, 0#, 0#, Theta1)
        End If


        For I = 0 To J
            ' Assigning a Double to the Integer arrays rounds to the nearest pixel, using VB's
            ' round-half-to-even rule.
            XS(I) = Xo + SCL * XX(I)
            YY(I) = YY(I) - 0 * S.b / 2
            ' Screen y grows downward, so section y is subtracted from Yo. With Yo = 200, SCL = 10
            ' and y = 5, the point lands at 150.
            YS(I) = Yo - SCL * YY(I)
        Next

        ' Only consecutive points are joined here; CloseFigure below adds the edge from the last
        ' point back to the first.
        For I = 1 To J
            myPath.AddLine(XS(I - 1), YS(I - 1), XS(I), YS(I))
        Next

        If S.Shape.ToUpper <> "A" Then
            ' XS and YS are overwritten with the inner points only after the outline path has been
            ' built from them. Indices 0 to 3 always exist because shape A, the only four-point
            ' outline, skips this step.
            For I = 0 To 3
                XS(I) = Xo + SCL * XX1(I)
                YS(I) = Yo - SCL * YY1(I)
            Next
        End If

        If S.Shape.ToUpper <> "A" Then
            myPath1.AddLine(XS(0), YS(0), XS(1), YS(1))
            myPath1.AddLine(XS(1), YS(1), XS(2), YS(2))
            myPath1.AddLine(XS(2), YS(2), XS(3), YS(3))
            myPath1.AddLine(XS(3), YS(3), XS(0), YS(0))
            myPath1.CloseFigure()

            g.FillPath(MyhatchIN, myPath1)
        End If

        myPath.CloseFigure()
        g.FillPath(Myhatch, myPath)

        g.DrawPath(MyPen, myPath)

        ' All drawing objects created here are disposed before returning; g is left to the caller.
        aFont.Dispose()
        MyPen.Dispose()
        Myhatch.Dispose()
        MyhatchIN.Dispose()
        myPath.Dispose()
        myPath1.Dispose()

    End Sub


    ''' <summary>
    ''' Writes the combined-wall extra data as one element with an ID attribute, named by GENNAME,
    ''' which defaults to CombinedSheetPileAdditionalData. Each field becomes one child, named as
    ''' ReadCombinedSheetPileXML expects.
    ''' </summary>
    Public Sub WriteCombinedSheetPileToXML(ByRef wn As System.Xml.XmlWriter, ByRef c As CombinedSheetPileAdditionalData, ByRef ID As String, Optional ByRef GENNAME As String = "CombinedSheetPileAdditionalData")
        wn.WriteStartElement(GENNAME)
        wn.WriteAttributeString("ID", ID)

        wn.WriteElementString("v", c.v)
        wn.WriteElementString("v1", c.v1)
        wn.WriteElementString("v2", c.v2)
        wn.WriteElementString("v3", c.v3)
        wn.WriteElementString("vB", c.vB)
        wn.WriteElementString("vB1", c.vB1)
        wn.WriteElementString("vB2", c.vB2)
        wn.WriteElementString("vB3", c.vB3)
        wn.WriteElementString("SteelBeamIndexBeam", c.SteelBeamIndexBeam)
        wn.WriteElementString("SteelBeamIndexSheet", c.SteelBeamIndexSheet)
        wn.WriteElementString("SteelBeamIndexConnectors", c.SteelBeamIndexConnectors)
        wn.WriteElementString("Sxx1", c.Sxx1)
        wn.WriteElementString("Sxx2", c.Sxx2)
        wn.WriteElementString("SxxB2", c.SxxB2)
        wn.WriteElementString("u", c.u)
        wn.WriteElementString("u1", c.u1)
        wn.WriteElementString("SystemWidth", c.SystemWidth)

        wn.WriteEndElement()

    End Sub

    ''' <summary>
    ''' Reads back the children written above by local name. The three index fields get integer
    ''' conversions of the text, and a field with no matching child keeps its value.
    ''' </summary>
    Public Sub ReadCombinedSheetPileXML(ByRef wn As System.Xml.XmlNode, ByRef c As CombinedSheetPileAdditionalData)
        For Each gn As Xml.XmlNode In wn.ChildNodes
            Select Case gn.LocalName
                Case "v"
                    c.v = gn.InnerText
                Case "v1"
                    c.v1 = gn.InnerText
                Case "v2"
                    c.v2 = gn.InnerText
                Case "v3"
                    c.v3 = gn.InnerText
                Case "vB"
                    c.vB = gn.InnerText
                Case "vB1"
                    c.vB1 = gn.InnerText
                Case "vB2"
                    c.vB2 = gn.InnerText
                Case "vB3"
                    c.vB3 = gn.InnerText
                Case "SteelBeamIndexBeam"
                    c.SteelBeamIndexBeam = gn.InnerText
                Case "SteelBeamIndexSheet"
                    c.SteelBeamIndexSheet = gn.InnerText
                Case "SteelBeamIndexConnectors"
                    c.SteelBeamIndexConnectors = gn.InnerText
                Case "Sxx1"
                    c.Sxx1 = gn.InnerText
                Case "Sxx2"
                    c.Sxx2 = gn.InnerText
                Case "SxxB2"
                    c.SxxB2 = gn.InnerText
                Case "u"
                    c.u = gn.InnerText
                Case "u1"
                    c.u1 = gn.InnerText
                Case "SystemWidth"
                    c.SystemWidth = gn.InnerText
            End Select
        Next

    End Sub

    ''' <summary>
    ''' Scales the distances v to vB3, u, u1 and SystemWidth by the length factor Dx, and the three
    ''' section moduli by Sx / L. With DoRound set, distances are rounded to rDx decimals and moduli
    ''' to rSx decimals. SystemWidth is scaled but not rounded, and the three index fields are never
    ''' touched.
    ''' </summary>
    Public Sub CombinedSheetPileAddData_ModifyUnits(ByRef U As UnitConversion, ByRef c As CombinedSheetPileAdditionalData, ByRef DoRound As Boolean)

        c.v *= U.Dx
        c.v1 *= U.Dx
        c.v2 *= U.Dx
        c.v3 *= U.Dx
        c.vB *= U.Dx
        c.vB1 *= U.Dx
        c.vB2 *= U.Dx
        c.vB3 *= U.Dx

        c.Sxx1 *= U.Sx / U.L
        c.Sxx2 *= U.Sx / U.L
        c.SxxB2 *= U.Sx / U.L
        c.u *= U.Dx
        c.u1 *= U.Dx
        c.SystemWidth *= U.Dx
        If DoRound = True Then
            c.v = Math.Round(c.v, U.rDx)
            c.v1 = Math.Round(c.v1, U.rDx)
            c.v2 = Math.Round(c.v2, U.rDx)
            c.v3 = Math.Round(c.v3, U.rDx)
            c.vB = Math.Round(c.vB, U.rDx)
            c.vB1 = Math.Round(c.vB1, U.rDx)
            c.vB2 = Math.Round(c.vB2, U.rDx)
            c.vB3 = Math.Round(c.vB3, U.rDx)
            c.u = Math.Round(c.u, U.rDx)
            c.u1 = Math.Round(c.u1, U.rDx)
            c.Sxx1 = Math.Round(c.Sxx1, U.rSx)
            c.Sxx2 = Math.Round(c.Sxx2, U.rSx)
            c.SxxB2 = Math.Round(c.SxxB2, U.rSx)

        End If


    End Sub

    ''' <summary>
    ''' Produces a block between two marker lines starting with "*". It holds the system width, the
    ''' eight v distances, the three section moduli, then the indices in the order beam, connectors,
    ''' sheet, and last u and u1. D separates fields within a line.
    ''' CombinedSheetPileAdditionalData_FromString expects exactly this order.
    ''' </summary>
    Public Function CombinedSheetPileAdditionalData_ToString(ByRef c As CombinedSheetPileAdditionalData, ByRef MyVER As Double, ByRef D As String) As String
        Dim TXT As String = "* Start additional combined sheet pile data" + vbNewLine
        TXT += c.SystemWidth & vbNewLine
        TXT += c.v & D
        TXT += c.v1 & D
        TXT += c.v2 & D
        TXT += c.v3 & D
        TXT += c.vB & D
        TXT += c.vB1 & D
        TXT += c.vB2 & D
        TXT += c.vB3 & vbNewLine
        TXT += c.Sxx1 & D & c.Sxx2 & D & c.SxxB2 & vbNewLine
        TXT += c.SteelBeamIndexBeam & D & c.SteelBeamIndexConnectors & D & c.SteelBeamIndexSheet & vbNewLine
        TXT += c.u & D & c.u1 & vbNewLine
        TXT += "* End additional combined sheet pile data" + vbNewLine
        Return TXT
    End Function

    ''' <summary>
    ''' Reads the block written by CombinedSheetPileAdditionalData_ToString, with n pointing at the
    ''' start marker line. n is handed to every GetTextToCharNew call, which is relied on to move
    ''' it, so the caller can continue after the end marker. Both marker lines are read into TXT and
    ''' not checked.
    ''' </summary>
    Public Sub CombinedSheetPileAdditionalData_FromString(ByRef e As String, ByRef c As CombinedSheetPileAdditionalData, ByRef MyVER As Double, ByRef D As String, ByRef n As Integer)
        Dim TXT As String
        TXT = GetTextToCharNew(e, n, vbNewLine)
        c.SystemWidth = GetTextToCharNew(e, n, vbNewLine)
        c.v = GetTextToCharNew(e, n, D)
        c.v1 = GetTextToCharNew(e, n, D)
        c.v2 = GetTextToCharNew(e, n, D)
        c.v3 = GetTextToCharNew(e, n, D)
        c.vB = GetTextToCharNew(e, n, D)
        c.vB1 = GetTextToCharNew(e, n, D)
        c.vB2 = GetTextToCharNew(e, n, D)
        c.vB3 = GetTextToCharNew(e, n, vbNewLine)
        c.Sxx1 = GetTextToCharNew(e, n, D)
        c.Sxx2 = GetTextToCharNew(e, n, D)
        c.SxxB2 = GetTextToCharNew(e, n, vbNewLine)
        ' Connectors is read before Sheet, following the writer's order rather than the
        ' structure's field order.
        c.SteelBeamIndexBeam = GetTextToCharNew(e, n, D)
        c.SteelBeamIndexConnectors = GetTextToCharNew(e, n, D)
        c.SteelBeamIndexSheet = GetTextToCharNew(e, n, vbNewLine)
        c.u = GetTextToCharNew(e, n, D)
        c.u1 = GetTextToCharNew(e, n, vbNewLine)
        TXT = GetTextToCharNew(e, n, vbNewLine)
    End Sub

    ''' <summary>
    ''' Extra geometry for combined walls, filled by the three database loaders below and stored in
    ''' Wall.CombinedSheetData beside the beam and sheet records.
    ''' </summary>
    Public Structure CombinedSheetPileAdditionalData
        ''' <summary>
        ''' In the pipe-pile loader v and v1 to v3 are all half the pipe diameter; the H-pile
        ''' loaders read them from table columns.
        ''' </summary>
        Dim v As Double
        Dim v1 As Double   'H11 ' (SINGLE H PILE) distance used to locate twaler flange from soil excavation
        Dim v2 As Double   'H21 ' (SINGLE H PILE) distance used to locate sheetpile interlock from soil excavation
        Dim v3 As Double   'H31 ' (SINGLE H PILE) distance used to locate sheetpile flange from soil excavation

        Dim vB As Double         'Hb1 ' (DOUBLE H PILE) distance used to locate twaler flange from soil excavation
        Dim vB1 As Double        'Hb2 ' (DOUBLE H PILE) distance used to locate sheetpile flange from soil excavation
        Dim vB2 As Double        'Hb3 ' (DOUBLE H PILE) distance used to locate sheetpile interlock from soil excavation
        Dim vB3 As Double        'Hb4 ' (DOUBLE H PILE) distance used to locate sheetpile flange from soil excavation
        Dim SteelBeamIndexBeam As Integer
        Dim SteelBeamIndexSheet As Integer
        Dim SteelBeamIndexConnectors As Integer
        Dim Sxx1 As Double
        Dim Sxx2 As Double
        Dim SxxB2 As Double 'Beam section modulus (to calculate prying)
        Dim u As Double
        Dim u1 As Double
        ''' <summary>
        ''' After unit conversion and ConvDX rounding, this value becomes the Wall's S, Sact, Spass
        ''' and Swater.
        ''' </summary>
        Dim SystemWidth As Double
    End Structure

    ''' <summary>
    ''' Rebuilds MyCBX from the first column of a tab-separated table chosen by WTYPE. WTYPE 26
    ''' reads SingleHpileCombinedSheetData.txt, 27 reads DoubleHpileCombinedSheetData.txt and 28
    ''' reads CombinedSheetPipePileData.txt. Their manufacturer columns are 36, 38 and 9, counted
    ''' from 0.
    ''' </summary>
    Public Sub PopulateCombinedSheetPileList(ByRef MyCBX As ComboBox, ByVal WTYPE As Integer, ByRef MAN As String)

        Dim DATABASEFILE As String

        Dim ManufacturerIndex As Integer
        ' Any error from here on jumps to L1, which closes file 1, and items already added stay in
        ' the box. A WTYPE outside 26 to 28 assigns no path at all.
        On Error GoTo L1
        Dim LN As String
        Dim VERi As Integer = 1

        Select Case WTYPE
            Case 26
                DATABASEFILE = ParentDirectory + "TXTdata\SingleHpileCombinedSheetData.txt"
                ManufacturerIndex = 36
            Case 27
                DATABASEFILE = ParentDirectory + "TXTdata\DoubleHpileCombinedSheetData.txt"
                ManufacturerIndex = 38
            Case 28
                DATABASEFILE = ParentDirectory + "TXTdata\CombinedSheetPipePileData.txt"
                ManufacturerIndex = 9
        End Select


        FileOpen(VERi, DATABASEFILE, OpenMode.Input)

        MyCBX.Items.Clear()
        Dim II As Integer = -1

        Do Until EOF(VERi) ' Loop until end of file.
            LN = LineInput(VERi) ' Read line into variable.

            II += 1
            ' II = 0 is the header row, which is never listed.
            If II > 0 Then

                Dim LNT As String()
                ' Columns are separated by tabs; cell 0 holds the designation.
                LNT = LN.Split(vbTab)
                ' VB compares a String with Nothing as with an empty string, so rows whose first
                ' cell is empty are skipped.
                If LNT(0) <> Nothing Then 'EMPTY CELL


                    ' ALL MANUFACTURERS, in any case, lists every row. Otherwise the manufacturer
                    ' cell must equal MAN ignoring case; a row with fewer cells than
                    ' ManufacturerIndex + 1 raises an error that ends the listing at L1.
                    Select Case MAN.ToUpper
                        Case "ALL MANUFACTURERS"
                        Case Else

                            If LNT(ManufacturerIndex).ToUpper <> MAN.ToUpper Then
                                Continue Do
                            End If
                    End Select

                    MyCBX.Items.Add(LNT(0))

                End If
            End If

        Loop

L1:
        FileClose(VERi)

    End Sub

    ''' <summary>
    ''' Finds the first row whose first cell equals DES exactly and whose manufacturer passes MAN.
    ''' It fills CS for the combined section, SB for the H beam and ST for the sheet pile from
    ''' columns 35 to 49. Values are taken as UnitConvert(0) units and converted with rounding when
    ''' the project is not US, then stored in W. Returns True only when a row was loaded; no match,
    ''' a missing file or any error returns False and leaves W as it was.
    ''' </summary>
    Public Function CombinedSheetPile_SinglePile_OpenFromDataBase(ByRef DES As String, ByRef W As Wall, ByRef MAN As String, ByRef MyI As ProjectInformation) As Boolean

        Dim SB As SteelBeam
        Dim CS As SheetPile
        Dim CD As CombinedSheetPileAdditionalData
        On Error GoTo L1

        Dim DATABASEFILE As String
        Dim LN As String

        Dim ff As Integer = 1

        DATABASEFILE = ParentDirectory + "TXTdata\SingleHpileCombinedSheetData.txt"


        FileOpen(ff, DATABASEFILE, OpenMode.Input)

        Dim II As Integer = -1
        Do Until EOF(ff) ' Loop until end of file.
            LN = LineInput(ff) ' Read line into variable.

            II += 1
            Dim ST As SheetPile

            If II = 0 Then
                Dim LNT As String()
                LNT = LN.Split(vbTab)
            End If

            If II > 0 Then
                Dim LNT As String()
                LNT = LN.Split(vbTab)
                If LNT(0) <> Nothing Then 'EMPTY CELL

                    ' The designation must match exactly, case included; the manufacturer filter
                    ' is only checked after this.
                    If LNT(0) = DES Then
                        Select Case MAN.ToUpper
                            Case "ALL MANUFACTURERS"
                            Case Else
                                ' A matching designation from another manufacturer is skipped and
                                ' the search continues, so a later row with the same designation
                                ' can still load.
                                If LNT(36).ToUpper <> MAN.ToUpper Then
                                    Continue Do
                                End If
                        End Select

                        CS.Designation = DES
                        CS.Shape = DES
                        CS.Country = LNT(37)
                        CD.SystemWidth = LNT(5)
                        CD.v = LNT(6)
                        CD.v1 = LNT(7)
                        CD.v2 = LNT(8)
                        ' This table has no separate v3 or vB3 column, so they copy v2 and vB2.
                        CD.v3 = CD.v2
                        CS.A = LNT(9)
                        CS.Ixx = LNT(10)
                        CD.Sxx1 = LNT(11)
                        CD.Sxx2 = LNT(12)
                        ' The combined section's Sxx is the smaller of the two moduli: 120 and 150
                        ' give 120.
                        CS.Sxx = Math.Min(CD.Sxx1, CD.Sxx2)
                        CS.Alpha = 89.7
                        SB.Type = 0
                        SB.Name = LNT(1)
                        SB.DES = SB.Name
                        CD.vB = LNT(16)
                        CD.vB1 = LNT(17)
                        CD.vB2 = LNT(18)
                        CD.vB3 = CD.vB2
                        CD.u = LNT(19)
                        CD.u1 = LNT(20)
                        SB.A = LNT(21)
                        SB.W = LNT(22)
                        SB.D = LNT(23)
                        SB.bf = LNT(24)
                        SB.tf = LNT(25)
                        SB.tw = LNT(26)
                        SB.k = LNT(27)
                        ' Column 27 is added to tf, making k a distance from the outer face. tf =
                        ' 1 and a cell of 0.5 give k = 1.5, and with D = 20, T = 20 - 3 = 17.
                        SB.k = SB.tf + SB.k
                        SB.T = SB.D - 2 * SB.k
                        SB.Ixx = LNT(28)
                        SB.Iyy = LNT(29)
                        SB.Sxx = LNT(30)
                        SB.Syy = LNT(31)
                        SB.Zxx = SB.Sxx
                        SB.Zyy = SB.Syy
                        ' Steel_Ibeam_Cw is given the beam fields filled in above, so it must stay
                        ' after them.
                        SB.Cw = Steel_Ibeam_Cw(SB)
                        CD.SxxB2 = LNT(32)
                        SB.rX = LNT(33)
                        SB.rY = LNT(34)
                        ' J is the root of the sum of squares: Ixx = 3 and Iyy = 4 give J = 5, and
                        ' rT is then sqrt(J / A).
                        SB.J = Math.Sqrt(SB.Iyy ^ 2 + SB.Ixx ^ 2)
                        SB.rT = Math.Sqrt(SB.J / SB.A)
                        'DESIGNATION  MANUFACTURER  COUNTRY  SHAPE  INTERLOCK HOTROLLED  A   b   W   h   Tf   Tw  IIxx  Sxx  ALPHA
                        ST.Designation = LNT(35)
                        ST.Manufacturer = LNT(36)
                        ST.Country = LNT(37)
                        ST.Shape = LNT(38)
                        ST.Interlock = LNT(39)
                        ST.HotRolled = LNT(40)
                        ST.A = LNT(41)
                        ST.b = LNT(42)
                        ST.W = LNT(43)
                        ST.h = LNT(44)
                        ST.Tf = LNT(45)
                        ST.Tw = LNT(46)
                        ST.Ixx = LNT(47)
                        ST.Sxx = LNT(48)
                        ST.Alpha = LNT(49)

                        ' Conversion runs before CS.h and CS.b are copied from SB and ST, so those
                        ' copies are already in project units.
                        If MyI.UnitSystem <> eUNIT_SYSTEM.US Then

                            Dim U As UnitConversion
                            U = DetermineUnitConvertor(UnitConvert(0), UnitConvert(MyI.UnitSystem - 1))
                            ModifyUnits_SheetPile(ST, U, True)
                            ModifyUnits_SheetPile(CS, U, True)
                            ModifyUnits_SteelBeam(SB, U, True)
                            CombinedSheetPileAddData_ModifyUnits(U, CD, True)

                        End If
                        W.UseDoubleChannel = False
                        ' The combined section takes its height from the beam depth and its width
                        ' from the sheet pile.
                        CS.h = SB.D
                        CS.b = ST.b
                        W.UseDoubleChannel = False
                        W.Sheet = ST
                        W.CombinedSheet = CS
                        W.CombinedSheetData = CD
                        W.CombinedSheet.Manufacturer = LNT(36)
                        W.Beam = SB
                        ' W.W keeps 2 decimals of the converted depth, while the four spacings
                        ' keep 3 decimals of the same converted system width.
                        W.W = Math.Round(SB.D * MyI.ConvDX, 2) 'ROUNDED UP TO SCREEN VALUES
                        W.S = Math.Round(CD.SystemWidth * MyI.ConvDX, 3) 'ROUNDED UP TO SCREEN VALUES
                        W.Sact = Math.Round(CD.SystemWidth * MyI.ConvDX, 3) 'ROUNDED UP TO SCREEN VALUES
                        W.Spass = Math.Round(CD.SystemWidth * MyI.ConvDX, 3) 'ROUNDED UP TO SCREEN VALUES
                        W.Swater = Math.Round(CD.SystemWidth * MyI.ConvDX, 3) 'ROUNDED UP TO SCREEN VALUES
                        ' Assigning the function name sets the return value; Exit Do leaves the
                        ' loop and execution falls through to L1.
                        CombinedSheetPile_SinglePile_OpenFromDataBase = True
                        Exit Do
                    End If
                End If
            End If

        Loop

' Reached when the loop ends and by any error, and closes file 1 in either case.
L1:
        FileClose(ff)

    End Function


    ''' <summary>
    ''' Same flow as the single H-pile loader but on the double-pile table. Column positions shift
    ''' by up to two, and v3 and vB3 have their own columns. The beam's A, Ixx, Iyy, Sxx and Syy are
    ''' halved right after reading, before Zxx, Zyy, Cw, J and rT are derived from them.
    ''' W.UseDoubleChannel is set True.
    ''' </summary>
    Public Function CombinedSheetPile_DoublePile_OpenFromDataBase(ByRef DES As String, ByRef W As Wall, ByRef MAN As String, ByRef MyI As ProjectInformation) As Boolean
        Dim SB As SteelBeam
        Dim CS As SheetPile
        Dim CD As CombinedSheetPileAdditionalData
        On Error GoTo L1
        ' Stays False unless a row is fully loaded.
        CombinedSheetPile_DoublePile_OpenFromDataBase = False

        Dim DATABASEFILE As String
        Dim LN As String

        Dim f As Integer = 1

        DATABASEFILE = ParentDirectory + "TXTdata\DoubleHpileCombinedSheetData.txt"

        FileOpen(f, DATABASEFILE, OpenMode.Input)

        Dim II As Integer = -1
        Do Until EOF(f) ' Loop until end of file.
            LN = LineInput(f) ' Read line into variable.

            II += 1
            Dim ST As SheetPile

            If II = 0 Then
                Dim LNT As String()
                LNT = LN.Split(vbTab)
            End If

            If II > 0 Then
                Dim LNT As String()
                LNT = LN.Split(vbTab)
                If LNT(0) <> Nothing Then 'EMPTY CELL

                    If LNT(0) = DES Then
                        Select Case MAN.ToUpper
                            Case "ALL MANUFACTURERS"
                            Case Else
                                If LNT(38).ToUpper <> MAN.ToUpper Then
                                    Continue Do
                                End If
                        End Select

                        CS.Designation = DES
                        CS.Shape = DES
                        CS.Country = LNT(39)
                        CD.SystemWidth = LNT(5)
                        CD.v = LNT(6)   'V
                        CD.v1 = LNT(7)   'V1
                        CD.v2 = LNT(8)   'V2
                        CD.v3 = LNT(9)   'V3
                        CS.A = LNT(10)
                        CS.Ixx = LNT(11)
                        CD.Sxx1 = LNT(12)
                        CD.Sxx2 = LNT(13)
                        CS.Sxx = Math.Min(CD.Sxx1, CD.Sxx2)
                        CS.Alpha = 89.7
                        SB.Type = 0
                        SB.Name = LNT(1)
                        SB.DES = SB.Name
                        CD.vB = LNT(17)
                        CD.vB1 = LNT(18)
                        CD.vB2 = LNT(19)
                        CD.vB3 = LNT(20)
                        CD.u = LNT(21)
                        CD.u1 = LNT(22)
                        SB.A = LNT(23)
                        SB.W = LNT(24)
                        SB.D = LNT(25)
                        SB.bf = LNT(26)
                        SB.tf = LNT(27)
                        SB.tw = LNT(28)
                        SB.k = LNT(29)
                        SB.k = SB.tf + SB.k
                        SB.T = SB.D - 2 * SB.k
                        SB.Ixx = LNT(30)
                        SB.Iyy = LNT(31)
                        SB.Sxx = LNT(32)
                        SB.Syy = LNT(33)
                        ' A tabulated A of 40 becomes 20. rX and rY below are read as tabulated
                        ' and are not halved.
                        SB.A *= 0.5
                        SB.Ixx *= 0.5
                        SB.Sxx *= 0.5
                        SB.Syy *= 0.5
                        SB.Iyy *= 0.5
                        SB.Zxx = SB.Sxx
                        SB.Zyy = SB.Syy
                        ' Cw is computed from the halved values, so it must stay after the
                        ' halving.
                        SB.Cw = Steel_Ibeam_Cw(SB)
                        CD.SxxB2 = LNT(34)
                        SB.rX = LNT(35)
                        SB.rY = LNT(36)
                        SB.J = Math.Sqrt(SB.Iyy ^ 2 + SB.Ixx ^ 2)
                        SB.rT = Math.Sqrt(SB.J / SB.A)


                        'DESIGNATION  MANUFACTURER  COUNTRY  SHAPE  INTERLOCK HOTROLLED  A   b   W   h   Tf   Tw  IIxx  Sxx  ALPHA
                        ST.Designation = LNT(37)
                        ST.Manufacturer = LNT(38)
                        ST.Country = LNT(39)
                        ST.Shape = LNT(40)
                        ST.Interlock = LNT(41)
                        ST.HotRolled = LNT(42)
                        ST.A = LNT(43)
                        ST.b = LNT(44)
                        ST.W = LNT(45)
                        ST.h = LNT(46)
                        ST.Tf = LNT(47)
                        ST.Tw = LNT(48)
                        ST.Ixx = LNT(49)
                        ST.Sxx = LNT(50)
                        ST.Alpha = LNT(51)


                        If MyI.UnitSystem <> eUNIT_SYSTEM.US Then

                            Dim U As UnitConversion
                            U = DetermineUnitConvertor(UnitConvert(0), UnitConvert(MyI.UnitSystem - 1))
                            ModifyUnits_SheetPile(ST, U, True)
                            ModifyUnits_SheetPile(CS, U, True)
                            ModifyUnits_SteelBeam(SB, U, True)
                            CombinedSheetPileAddData_ModifyUnits(U, CD, True)
                        End If

                        CS.h = SB.D
                        CS.b = ST.b
                        W.UseDoubleChannel = True
                        W.Sheet = ST
                        W.CombinedSheet = CS
                        W.CombinedSheetData = CD
                        ' Unlike the single-pile loader, the combined section also takes the sheet
                        ' pile's country.
                        W.CombinedSheet.Manufacturer = ST.Manufacturer
                        W.CombinedSheet.Country = ST.Country
                        W.Beam = SB
                        W.W = Math.Round(SB.D * MyI.ConvDX, 2) 'ROUNDED UP TO SCREEN VALUES
                        W.S = Math.Round(CD.SystemWidth * MyI.ConvDX, 3) 'ROUNDED UP TO SCREEN VALUES
                        W.Sact = Math.Round(CD.SystemWidth * MyI.ConvDX, 3) 'ROUNDED UP TO SCREEN VALUES
                        W.Spass = Math.Round(CD.SystemWidth * MyI.ConvDX, 3) 'ROUNDED UP TO SCREEN VALUES
                        W.Swater = Math.Round(CD.SystemWidth * MyI.ConvDX, 3) 'ROUNDED UP TO SCREEN VALUES
                        CombinedSheetPile_DoublePile_OpenFromDataBase = True
                        Exit Do
                    End If
                End If
            End If

        Loop

L1:
        FileClose(f)

    End Function


    ''' <summary>
    ''' Loads a pipe-pile combined wall by designation, with no manufacturer filter. Diameter and
    ''' wall thickness come from columns 1 and 2, and the sheet pile from columns 8 to 22. The
    ''' pipe's inertia, moduli and area are computed by PipeI, PipeSxx, PipeZ and PipeA with the
    ''' project's rounding settings. Results go into W as in the H-pile loaders, and True is
    ''' returned only for a loaded row.
    ''' </summary>
    Public Function CombinedSheetPile_PipePile_OpenFromDataBase(ByRef DES As String, ByRef W As Wall, ByRef MyI As ProjectInformation) As Boolean

        Dim SB As SteelBeam
        Dim CS As SheetPile
        Dim CD As CombinedSheetPileAdditionalData
        On Error GoTo L0

        Dim DATABASEFILE As String
        Dim LN As String
        Dim ff As Integer = 1

        DATABASEFILE = ParentDirectory + "TXTdata\CombinedSheetPipePileData.txt"


        FileOpen(ff, DATABASEFILE, OpenMode.Input)

        Dim II As Integer = -1
        Do Until EOF(ff) ' Loop until end of file.
            LN = LineInput(ff) ' Read line into variable.

            II += 1
            Dim ST As SheetPile

            If II = 0 Then
                Dim LNT As String()
                LNT = LN.Split(vbTab)
            End If

            If II > 0 Then
                Dim LNT As String()
                LNT = LN.Split(vbTab)
                If LNT(0) <> Nothing Then 'EMPTY CELL

                    If LNT(0) = DES Then
                        CS.Designation = DES
                        CS.Shape = DES
                        CS.Country = LNT(10)


                        ' Dividing the cell text converts it to Double, and all four v distances
                        ' are half the diameter: a cell of 24 gives 12.
                        CD.v = LNT(1) / 2 'v
                        CD.v1 = CD.v  'v1
                        CD.v2 = CD.v  'v2
                        CD.v3 = CD.v  'v3

                        SB.D = LNT(1)
                        SB.tP = LNT(2)
                        CS.W = LNT(3)
                        CD.SystemWidth = LNT(4)
                        CS.Ixx = LNT(5)
                        CS.A = LNT(7)
                        CD.Sxx1 = LNT(6)
                        CD.Sxx2 = LNT(6)
                        CS.Sxx = Math.Min(CD.Sxx1, CD.Sxx2)
                        CS.Alpha = 89.7

                        SB.Type = 1
                        ' The name joins the raw text of the two cells, so "24" and "0.5" give
                        ' PP24X0.5.
                        SB.Name = "PP" + LNT(1) + "X" + LNT(2)
                        SB.DES = SB.Name
                        'DESIGNATION  MANUFACTURER  COUNTRY  SHAPE  INTERLOCK HOTROLLED  A   b   W   h   Tf   Tw  IIxx  Sxx  ALPHA
                        ST.Designation = LNT(8)
                        ST.Manufacturer = LNT(9)
                        ST.Country = LNT(10)
                        ST.Shape = LNT(11)
                        ST.Interlock = LNT(12)
                        ST.HotRolled = LNT(13)
                        ST.A = LNT(14)
                        ST.b = LNT(15)
                        ST.W = LNT(16)
                        ST.h = LNT(17)
                        ST.Tf = LNT(18)
                        ST.Tw = LNT(19)
                        ST.Ixx = LNT(20)
                        ST.Sxx = LNT(21)
                        ST.Alpha = LNT(22)
                        ' Section properties are derived from D and tP rather than read, and the
                        ' pairs Ixx and Iyy, Sxx and Syy, and Zxx and Zyy are equal.
                        SB.Iyy = PipeI(SB.D, SB.tP, MyI.RoundIX)
                        SB.Ixx = SB.Iyy
                        SB.Sxx = PipeSxx(SB.D, SB.tP, MyI.RoundIX)
                        SB.Syy = SB.Sxx
                        SB.Zxx = PipeZ(SB.D, SB.tP, MyI.RoundIX)
                        SB.Zyy = SB.Zxx
                        SB.Cw = 1000000
                        SB.A = PipeA(SB.D, SB.tP, MyI.RoundA)
                        ' Weight follows from area: A = 10 gives 10 / 144 * 490 ≈ 34.03.
                        SB.W = SB.A / 144 * 490
                        ' The pipe table has no H-beam distances, so vB to vB3, u and u1 are zero.
                        CD.vB = 0
                        CD.vB1 = 0
                        CD.vB2 = 0
                        CD.vB3 = 0
                        CD.u = 0
                        CD.u1 = 0
                        SB.k = 0
                        SB.k = 0
                        SB.T = 0

                        ' rX needs A from PipeA above, and J and rT follow the same formulas as
                        ' the H-pile loaders.
                        SB.rX = Math.Sqrt(SB.Ixx / SB.A)
                        SB.rY = SB.rX
                        SB.J = Math.Sqrt(SB.Iyy ^ 2 + SB.Ixx ^ 2)
                        SB.rT = Math.Sqrt(SB.J / SB.A)
                        ' Replaces the 89.7 set earlier for the combined section's Alpha.
                        CS.Alpha = 89
                        If MyI.UnitSystem <> eUNIT_SYSTEM.US Then

                            Dim U As UnitConversion
                            U = DetermineUnitConvertor(UnitConvert(0), UnitConvert(MyI.UnitSystem - 1))
                            ModifyUnits_SheetPile(ST, U, True)
                            ModifyUnits_SheetPile(CS, U, True)
                            ModifyUnits_SteelBeam(SB, U, True)
                            CombinedSheetPileAddData_ModifyUnits(U, CD, True)
                        End If

                        W.UseDoubleChannel = False

                        CS.h = SB.D
                        CS.b = ST.b
                        ' This second assignment is the value that reaches the Wall.
                        W.UseDoubleChannel = True   'SINCE PIPE IS SYMMETRICAL- IE R=L
                        W.Sheet = ST
                        W.CombinedSheet = CS
                        W.CombinedSheetData = CD
                        W.Beam = SB
                        W.W = Math.Round(SB.D * MyI.ConvDX, 2) 'ROUNDED UP TO SCREEN VALUES
                        W.S = Math.Round(CD.SystemWidth * MyI.ConvDX, 3) 'ROUNDED UP TO SCREEN VALUES
                        W.Sact = Math.Round(CD.SystemWidth * MyI.ConvDX, 3) 'ROUNDED UP TO SCREEN VALUES
                        W.Spass = Math.Round(CD.SystemWidth * MyI.ConvDX, 3) 'ROUNDED UP TO SCREEN VALUES
                        W.Swater = Math.Round(CD.SystemWidth * MyI.ConvDX, 3) 'ROUNDED UP TO SCREEN VALUES
                        CombinedSheetPile_PipePile_OpenFromDataBase = True
                        Exit Do
                    End If
                End If
            End If
        Loop

' Reached when the loop ends and by any error, and closes file 1.
L0:
        FileClose(ff)

    End Function
    ''' <summary>
    ''' Returns True only when every text and numeric field is exactly equal. Fields are checked in
    ''' declaration order, and the first difference returns False. Doubles are compared exactly, so
    ''' a stored 0.1 + 0.2 and a stored 0.3 count as different.
    ''' </summary>
    Public Function SheetPileMatches(ByRef S1 As SheetPile, ByRef S2 As SheetPile) As Boolean
        If S1.Designation <> S2.Designation Then
            Return False
        ElseIf S1.Manufacturer <> S2.Manufacturer Then
            Return False
        ElseIf S1.Country <> S2.Country Then
            Return False
        ElseIf S1.Shape <> S2.Shape Then
            Return False
        ElseIf S1.Interlock <> S2.Interlock Then
            Return False
        ElseIf S1.HotRolled <> S2.HotRolled Then
            Return False
        ElseIf S1.A <> S2.A Then
            Return False
        ElseIf S1.W <> S2.W Then
            Return False
        ElseIf S1.b <> S2.b Then
            Return False
        ElseIf S1.h <> S2.h Then
            Return False
        ElseIf S1.Tw <> S2.Tw Then
            Return False
        ElseIf S1.Tf <> S2.Tf Then
            Return False
        ElseIf S1.Ixx <> S2.Ixx Then
            Return False
        ElseIf S1.Sxx <> S2.Sxx Then
            Return False
        ElseIf S1.Alpha <> S2.Alpha Then
            Return False
        Else
            Return True
        End If
    End Function


End Module
