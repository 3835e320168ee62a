''' <summary>
''' Stores the settings for a minimum driving-pressure floor and applies that floor to a wall's
''' spring results at a stage. The settings round-trip through a delimited text line, an XML element
''' and CopyTo, and ModifyUnits rescales the ones that carry units. SetMinActivePressures picks a
''' rule by type and calls SetToWallActive or one of the SetToWallalphaTimesDepth overloads. Those
''' only ever raise each driving-side Sa, working from the ground-level node downward. SetSpringMinR
''' then runs SetMinR so each R is at least its Sa, so R only picks up the raised Sa values if
''' SetMinActivePressures ran first.
''' </summary>
Module MOD_MinPressuresClass
    ''' <summary>
    ''' Fields are public and read directly by the pressure routines; apart from what New sets,
    ''' Booleans start False and Type starts at TYPE_DO_NOT_USE (0).
    ''' </summary>
    Public Class MinDrivingPressures
        ''' <summary>
        ''' Holds one of the TYPE_ constants below; SetMinActivePressures and SetSpringMinR read the
        ''' stage's copy of this value rather than this one.
        ''' </summary>
        Public Type As Integer
        Public alphaZ As Double         'minimum active pressure coefficient (kq=) times depth (units = F/L^3)
        Public minKa As Double          'if only Ka is given, then only use this value
        Public minSh As Double          'if min Sh is radio button, then USE minsh
        ''' <summary>
        ''' When True, the floor routines and SetMinR leave untouched every entry whose SoilType is
        ''' 5.
        ''' </summary>
        Public OptDoNotApplyToRock As Boolean
        ''' <summary>
        ''' Read by SetSpringMinR: when False and the wall has supports, R is raised only from the
        ''' Find_iExc node down; it also changes the heading text.
        ''' </summary>
        Public OptApplyToApparentDiagrams As Boolean
        ''' <summary>
        ''' Within this class it only affects the heading text built by ReturnTitleDescribeString.
        ''' </summary>
        Public OptApplyToActivePressures As Boolean

        ''' <summary>
        ''' Integer codes stored in Type and written as plain integers by ToString and WriteToXML,
        ''' so changing a value changes how saved data is read back.
        ''' </summary>
        Public Const TYPE_DO_NOT_USE As Integer = 0
        Public Const TYPE_ACTIVE_KA As Integer = 1
        Public Const TYPE_DEPTH_Z As Integer = 2
        Public Const TYPE_CIRIA As Integer = 3
        ''' <summary>
        ''' The two apparent-pressure types are skipped by SetMinActivePressures and SetSpringMinR
        ''' and only change the text returned by the describe functions.
        ''' </summary>
        Public Const TYPE_WMATA_25H As Integer = 4
        Public Const TYPE_WMATA_29H As Integer = 5
        Public Const TYPE_AASHTO_LRFD As Integer = 6
        Public Const TYPE_CTA_2017 As Integer = 7

        ''' <summary>
        ''' Only the active-pressure option is switched on; the other flags keep their False default
        ''' and Type stays 0, so a new instance applies no floor.
        ''' </summary>
        Sub New()
            OptApplyToActivePressures = True
            OptApplyToActivePressures = True

        End Sub
        ''' <summary>
        ''' Builds one line of seven fields, each followed by DIVS except the last, which ends with
        ''' vbNewLine; this field order is what FromString reads back. Values are turned into text
        ''' by implicit conversion, so Booleans come out as True or False.
        ''' </summary>
        Public Function ToString(ByRef MyVER As Double, ByRef DIVS As String) As String
            Dim s As String
            s = Me.Type & DIVS & Me.alphaZ & DIVS & Me.minKa & DIVS & Me.minSh & DIVS
            s = s & Me.OptApplyToApparentDiagrams & DIVS & Me.OptDoNotApplyToRock & DIVS & Me.OptApplyToActivePressures & vbNewLine
            Return s
        End Function
        ''' <summary>
        ''' Reads the seven fields in exactly the order ToString wrote them, sharing the same ByRef
        ''' position n across all seven calls. The last field is read up to vbNewLine rather than
        ''' DIVS, matching the line end ToString writes. Text is converted to Integer, Double and
        ''' Boolean implicitly, so a malformed field raises a conversion error.
        ''' </summary>
        Public Sub FromString(ByRef e As String, ByRef MyVER As Double, ByRef DIVS As String, ByRef n As Integer)
            Me.Type = GetTextToCharNew(e, n, DIVS)
            Me.alphaZ = GetTextToCharNew(e, n, DIVS)
            Me.minKa = GetTextToCharNew(e, n, DIVS)
            Me.minSh = GetTextToCharNew(e, n, DIVS)
            Me.OptApplyToApparentDiagrams = GetTextToCharNew(e, n, DIVS)
            Me.OptDoNotApplyToRock = GetTextToCharNew(e, n, DIVS)
            Me.OptApplyToActivePressures = GetTextToCharNew(e, n, vbNewLine)
        End Sub
        ''' <summary>
        ''' Writes one MinDrivingPressures element whose ID attribute is the literal "stage"; each
        ''' field becomes a child element named after it, with numbers and Booleans implicitly
        ''' turned into strings.
        ''' </summary>
        Sub WriteToXML(ByRef w As System.Xml.XmlWriter, ByRef ID As String)
            w.WriteStartElement("MinDrivingPressures")
            w.WriteAttributeString("ID", "stage")
            w.WriteElementString("alphaZ", Me.alphaZ)
            w.WriteElementString("minKa", Me.minKa)
            w.WriteElementString("minSh", Me.minSh)
            w.WriteElementString("OptApplyToApparentDiagrams", Me.OptApplyToApparentDiagrams)
            w.WriteElementString("OptDoNotApplyToRock", Me.OptDoNotApplyToRock)
            w.WriteElementString("OptApplyToActivePressures", Me.OptApplyToActivePressures)
            w.WriteElementString("Type", Me.Type)
            w.WriteEndElement()

        End Sub
        ''' <summary>
        ''' Matches children by LocalName, so element order does not matter; fields with no matching
        ''' element keep their current values and unknown elements are ignored. InnerText is
        ''' converted implicitly, so non-numeric text in a numeric element throws.
        ''' </summary>
        Sub ReadFromXML(ByRef wl As System.Xml.XmlNodeList)
            For Each w As System.Xml.XmlNode In wl
                Select Case w.LocalName
                    Case "alphaZ" : Me.alphaZ = w.InnerText
                    Case "minKa" : Me.minKa = w.InnerText
                    Case "minSh" : Me.minSh = w.InnerText
                    Case "OptApplyToApparentDiagrams" : Me.OptApplyToApparentDiagrams = w.InnerText
                    Case "OptDoNotApplyToRock" : Me.OptDoNotApplyToRock = w.InnerText
                    Case "OptApplyToActivePressures" : Me.OptApplyToActivePressures = w.InnerText
                    Case "Type" : Me.Type = w.InnerText
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Copies every setting field by field; because M2 is ByRef, a Nothing argument is replaced
        ''' by a new instance that the caller's variable then holds.
        ''' </summary>
        Sub CopyTo(ByRef M2 As MinDrivingPressures)
            If M2 Is Nothing Then M2 = New MinDrivingPressures
            M2.alphaZ = Me.alphaZ
            M2.minKa = Me.minKa
            M2.minSh = Me.minSh
            M2.OptApplyToApparentDiagrams = Me.OptApplyToApparentDiagrams
            M2.OptDoNotApplyToRock = Me.OptDoNotApplyToRock
            M2.OptApplyToActivePressures = Me.OptApplyToActivePressures
            M2.Type = Me.Type
        End Sub
        ''' <summary>
        ''' Rescales only the settings that carry units: alphaZ is force per cubed length so it
        ''' takes the stress factor over the length factor, minSh is a stress so it takes the stress
        ''' factor, and minKa is a ratio and stays as is. Calling it twice applies the factors
        ''' twice.
        ''' </summary>
        Sub ModifyUnits(ByRef U As ModMain.UnitConversion)
            Me.alphaZ *= U.S / U.L              'minimum active pressure coefficient (kq=) times depth (units = F/L^3)
            Me.minSh *= U.S                     'if min Sh is radio button, then USE minsh
        End Sub
        ''' <summary>
        ''' Raises the driving-side Sa values of wall MyW for result set MyN to the minimum of the
        ''' chosen type. The type comes from ST.MinPressureOpts, while minKa, minSh, alphaZ and
        ''' OptDoNotApplyToRock are read from this instance. DR_SIDE above zero selects the
        ''' right-side springs in the called routines, anything else the left.
        ''' </summary>
        Public Sub SetMinActivePressures(ByRef MyW As MOD_WallTemplate.WallResults, ByRef MyN As Integer, ByRef DR_SIDE As Integer, ByRef ST As MOD_StageClass.Stage, ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef Windex As Integer, Optional ByVal ForceType As Integer = -1)
            Dim MyType As Integer = ST.MinPressureOpts.Type        'min type
            Dim ma As Double

            ' The default ForceType of -1 keeps the stage type; any value of zero or more
            ' overrides it.
            If ForceType >= 0 Then MyType = ForceType
            If MyType = TYPE_DO_NOT_USE Then Exit Sub
            If MyType = TYPE_WMATA_25H Or MyType = TYPE_WMATA_29H Then Exit Sub         'apparent pressure types are not applied here

            Select Case MyType
                Case TYPE_ACTIVE_KA            'use minimum active soil pressure coefficient (kq=) times depth (units = F/L^3)
                    ' Each spring's Sa becomes the largest of its current value, vertical stress
                    ' times minKa, and minSh. Example: vertical stress 1000, minKa 0.25 and minSh
                    ' 300 give a floor of max(250, 300) = 300.
                    SetToWallActive(MyW, MyN, DR_SIDE, ST, DS, minKa, minSh)            'minSh is given in stress units (psf, psi, kPa or kN/m2)
                Case TYPE_CIRIA           '5z in kPa (5 kN/m3)
                    ' The constant 5 per unit depth is used as is when UnitSystem is 2; otherwise
                    ' it is rescaled by stress over length with a converter from UnitConvert(1) to
                    ' UnitConvert(UnitSystem - 1). Example without conversion: ground at 10 and a
                    ' node at 4 give a floor of 5 × 6 = 30.
                    ma = 5.0#
                    If DS.ProjectInfo.UnitSystem <> 2 Then
                        Dim u As ModMain.UnitConversion = MOD_UnitConversions.DetermineUnitConvertor(MOD_UnitConversions.UnitConvert(1), MOD_UnitConversions.UnitConvert(DS.ProjectInfo.UnitSystem - 1))
                        ma *= u.S / u.L
                    End If
                    SetToWallalphaTimesDepth(MyW, MyN, DR_SIDE, ST, DS, ma)
                Case TYPE_DEPTH_Z
                    SetToWallalphaTimesDepth(MyW, MyN, DR_SIDE, ST, DS, alphaZ)
                Case TYPE_AASHTO_LRFD
                    ' Two floors are applied in turn: first Ka of 0.25 with no stress minimum,
                    ' then 0.035 times depth. Since both only raise Sa, the result is the largest
                    ' of the two floors and the original value.
                    SetToWallActive(MyW, MyN, DR_SIDE, ST, DS, 0.25, 0.0#)      'minimum Ka = 0.25, then
                    ma = 0.035
                    ' Unlike the CIRIA case, the converter starts from UnitConvert(0) and the test
                    ' is against eUNIT_SYSTEM.US, so 0.035 is used unchanged in the US system.
                    If DS.ProjectInfo.UnitSystem <> eUNIT_SYSTEM.US Then
                        Dim u As ModMain.UnitConversion = MOD_UnitConversions.DetermineUnitConvertor(MOD_UnitConversions.UnitConvert(0), MOD_UnitConversions.UnitConvert(DS.ProjectInfo.UnitSystem - 1))
                        ma *= u.S / u.L
                    End If
                    SetToWallalphaTimesDepth(MyW, MyN, DR_SIDE, ST, DS, ma)            '0.035 ksf per ft of depth (35 pcf)
                Case TYPE_CTA_2017    '30 pcf times depth, down to the groundwater elevation on the driving side
                    Dim alpha1 As Double = 0.03
                    Dim stagesoilW As Double
                    Dim a1 As Double
                    Dim StageELinGTW As Double
                    Dim NGWTLorR As Double
                    Dim iW As Integer
                    ' Here DetermineUnitConvertor is called with the raw indices 1 and UnitSystem,
                    ' and 0.03 is converted only when UnitSystem exceeds 1.
                    If DS.ProjectInfo.UnitSystem > 1 Then
                        Dim u As ModMain.UnitConversion = MOD_UnitConversions.DetermineUnitConvertor(1, DS.ProjectInfo.UnitSystem)
                        alpha1 *= u.S / u.L
                    End If

                    ' a1 receives the left and stagesoilW the right water elevation at the wall's
                    ' X position; the driving side's value sets where the floor stops.
                    ST.GetLeftRightWaterElev(a1, stagesoilW, DS.Staging(Windex).MyWall.X)   'load the left and right water elevations
                    If DR_SIDE > 0 Then StageELinGTW = stagesoilW Else StageELinGTW = a1   'water elevation on the driving side
                    ' iW is the node at the driving-side water elevation, so the floor runs only
                    ' from ground level down to that node and nodes below it keep their Sa. A
                    ' negative index means no node was found, and nothing is changed.
                    iW = MOD_Walls.Find_iAtEL(MyW.EL, StageELinGTW)
                    If iW < 0 Then Exit Sub    'no water elevation found on this wall
                    SetToWallalphaTimesDepth(MyW, MyN, DR_SIDE, ST, DS, alpha1, iW)
            End Select

        End Sub
        ''' <summary>
        ''' Raises each driving-side R to at least its Sa, through SetMinR, over a node range chosen
        ''' from the stage's drive pressure method. Types 0, 4 and 5 return at once, matching the
        ''' types SetMinActivePressures skips.
        ''' </summary>
        Public Sub SetSpringMinR(ByRef MyW As MOD_WallTemplate.WallResults, ByRef MyN As Integer, ByRef DR_SIDE As Integer, ByRef ST As MOD_StageClass.Stage, ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef Windex As Integer)
            Dim MyType As Integer = ST.MinPressureOpts.Type        'min type
            Dim a1 As Double
            Dim WTREF As Integer
            Dim iE As Integer, i As Integer
            If MyType = 0 Then Exit Sub
            If MyType = 4 Or MyType = 5 Then Exit Sub           'do not apply apparent to R
            a1 = DesignSection.GetGroundLevel(ST)
            ' The range starts at the ground-level node, clamped to 0 when Find_iAtEL returns a
            ' negative index, and ends at the last node.
            WTREF = Find_iAtEL(MyW.EL, a1)
            WTREF = Math.Max(WTREF, 0)
            'Find ground level at this wall
            iE = MyW.EL.GetUpperBound(0)
            i = WTREF
            ' Methods 0, 1, 8 and 9 keep the ground-level start and method 4 skips R entirely.
            ' Every other method starts at the Find_iExc node instead, but only when the wall has
            ' supports and the apparent-diagram option is off.
            Select Case ST.Drive_PressureMethod
                Case 0, 1, 8, 9
                Case 4
                    Exit Sub
                Case Else
                    Dim Spt As New List(Of Integer)
                    Spt = DS.ListOfSupportsAtWall(Windex, MyN, True, True)
                    If Spt.Count > 0 Then
                        If Me.OptApplyToApparentDiagrams = False Then
                            i = Find_iExc(MyW, ST)  'here they apply below the given wall top, unless you want to apply to all elev, it does help a little for soil springs reduce, but not for anchor depth reduction
                        End If
                    End If
            End Select
            SetMinR(i, iE, MyW, MyN, DR_SIDE)
        End Sub
        Sub SetToWallActive(ByRef MyW As MOD_WallTemplate.WallResults, ByRef MyN As Integer, ByRef DR_SIDE As Integer, ByRef ST As MOD_StageClass.Stage, ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef MinKA1 As Double, ByRef MinSH1 As Double)
            Dim i1 As Integer, i2 As Integer, i As Integer
            Dim a As Double
            a = DesignSection.GetGroundLevel(ST)        'this would be corrected with different versions.... for instance, with one value you get one value at different stages.
            i1 = Find_iAtEL(MyW.EL, a)
            i1 = Math.Max(i1, 0)
            i2 = MyW.EL.GetUpperBound(0)
            ' DR_SIDE of zero or less works on the left-side arrays SpLJ, SpLI and SvL; positive
            ' values work on the right-side ones.
            If OptDoNotApplyToRock Then
                If DR_SIDE <= 0 Then
                    i = i1
                    If MyW.SpLJ(i).SoilType(MyN) <> 5 Then MyW.SpLJ(i).Sa(MyN) = Math.Max(MyW.SpLJ(i).Sa(MyN), Math.Max(MyW.SvL(i, MyN) * MinKA1, MinSH1))
                    For i = i1 + 1 To i2 - 1
                        If MyW.SpLI(i).SoilType(MyN) <> 5 Then MyW.SpLI(i).Sa(MyN) = Math.Max(MyW.SpLI(i).Sa(MyN), Math.Max(MyW.SvL(i, MyN) * MinKA1, MinSH1))
                        If MyW.SpLJ(i).SoilType(MyN) <> 5 Then MyW.SpLJ(i).Sa(MyN) = Math.Max(MyW.SpLJ(i).Sa(MyN), Math.Max(MyW.SvL(i, MyN) * MinKA1, MinSH1))
                    Next
                    i = i2
                    If MyW.SpLI(i).SoilType(MyN) <> 5 Then MyW.SpLI(i).Sa(MyN) = Math.Max(MyW.SpLI(i).Sa(MyN), Math.Max(MyW.SvL(i, MyN) * MinKA1, MinSH1))
                Else
                    i = i1
                    If MyW.SpRJ(i).SoilType(MyN) <> 5 Then MyW.SpRJ(i).Sa(MyN) = Math.Max(MyW.SpRJ(i).Sa(MyN), Math.Max(MyW.SvR(i, MyN) * MinKA1, MinSH1))
                    For i = i1 + 1 To i2 - 1
                        If MyW.SpRI(i).SoilType(MyN) <> 5 Then MyW.SpRI(i).Sa(MyN) = Math.Max(MyW.SpRI(i).Sa(MyN), Math.Max(MyW.SvR(i, MyN) * MinKA1, MinSH1))
                        If MyW.SpRJ(i).SoilType(MyN) <> 5 Then MyW.SpRJ(i).Sa(MyN) = Math.Max(MyW.SpRJ(i).Sa(MyN), Math.Max(MyW.SvR(i, MyN) * MinKA1, MinSH1))
                    Next
                    i = i2
                    If MyW.SpRI(i).SoilType(MyN) <> 5 Then MyW.SpRI(i).Sa(MyN) = Math.Max(MyW.SpRI(i).Sa(MyN), Math.Max(MyW.SvR(i, MyN) * MinKA1, MinSH1))
                End If
            Else
                If DR_SIDE <= 0 Then
                    i = i1
                    MyW.SpLJ(i).Sa(MyN) = Math.Max(MyW.SpLJ(i).Sa(MyN), Math.Max(MyW.SvL(i, MyN) * MinKA1, MinSH1))
                    For i = i1 + 1 To i2 - 1
                        MyW.SpLI(i).Sa(MyN) = Math.Max(MyW.SpLI(i).Sa(MyN), Math.Max(MyW.SvL(i, MyN) * MinKA1, MinSH1))
                        MyW.SpLJ(i).Sa(MyN) = Math.Max(MyW.SpLJ(i).Sa(MyN), Math.Max(MyW.SvL(i, MyN) * MinKA1, MinSH1))
                    Next
                    i = i2
                    MyW.SpLI(i).Sa(MyN) = Math.Max(MyW.SpLI(i).Sa(MyN), Math.Max(MyW.SvL(i, MyN) * MinKA1, MinSH1))
                Else
                    i = i1
                    MyW.SpRJ(i).Sa(MyN) = Math.Max(MyW.SpRJ(i).Sa(MyN), Math.Max(MyW.SvR(i, MyN) * MinKA1, MinSH1))
                    For i = i1 + 1 To i2 - 1
                        MyW.SpRI(i).Sa(MyN) = Math.Max(MyW.SpRI(i).Sa(MyN), Math.Max(MyW.SvR(i, MyN) * MinKA1, MinSH1))
                        MyW.SpRJ(i).Sa(MyN) = Math.Max(MyW.SpRJ(i).Sa(MyN), Math.Max(MyW.SvR(i, MyN) * MinKA1, MinSH1))
                    Next
                    i = i2
                    MyW.SpRI(i).Sa(MyN) = Math.Max(MyW.SpRI(i).Sa(MyN), Math.Max(MyW.SvR(i, MyN) * MinKA1, MinSH1))
                End If
            End If

        End Sub
        ''' <summary>
        ''' Same node walk as SetToWallActive, but the floor is alpha times depth below ground level
        ''' a, so it grows linearly with depth. Example: alpha 0.035, ground at 100 and a node at 80
        ''' give 0.035 × 20 = 0.7. At the ground node the depth is 0, so the floor is 0 there.
        ''' </summary>
        Sub SetToWallalphaTimesDepth(ByRef MyW As MOD_WallTemplate.WallResults, ByRef MyN As Integer, ByRef DR_SIDE As Integer, ByRef ST As MOD_StageClass.Stage, ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef alpha As Double)
            Dim i1 As Integer, i2 As Integer, i As Integer
            Dim a As Double
            a = DesignSection.GetGroundLevel(ST)        'this would be corrected with different versions.... for instance, with one value you get one value at different stages.
            i1 = Find_iAtEL(MyW.EL, a)
            i1 = Math.Max(i1, 0)
            i2 = MyW.EL.GetUpperBound(0)
            If OptDoNotApplyToRock Then
                If DR_SIDE <= 0 Then
                    i = i1
                    If MyW.SpLJ(i).SoilType(MyN) <> 5 Then MyW.SpLJ(i).Sa(MyN) = Math.Max(MyW.SpLJ(i).Sa(MyN), alpha * (a - MyW.EL(i)))
                    For i = i1 + 1 To i2 - 1
                        If MyW.SpLI(i).SoilType(MyN) <> 5 Then MyW.SpLI(i).Sa(MyN) = Math.Max(MyW.SpLI(i).Sa(MyN), alpha * (a - MyW.EL(i)))
                        If MyW.SpLJ(i).SoilType(MyN) <> 5 Then MyW.SpLJ(i).Sa(MyN) = Math.Max(MyW.SpLJ(i).Sa(MyN), alpha * (a - MyW.EL(i)))
                    Next
                    i = i2
                    If MyW.SpLI(i).SoilType(MyN) <> 5 Then MyW.SpLI(i).Sa(MyN) = Math.Max(MyW.SpLI(i).Sa(MyN), alpha * (a - MyW.EL(i)))
                Else
                    i = i1
                    If MyW.SpRJ(i).SoilType(MyN) <> 5 Then MyW.SpRJ(i).Sa(MyN) = Math.Max(MyW.SpRJ(i).Sa(MyN), alpha * (a - MyW.EL(i)))
                    For i = i1 + 1 To i2 - 1
                        If MyW.SpRI(i).SoilType(MyN) <> 5 Then MyW.SpRI(i).Sa(MyN) = Math.Max(MyW.SpRI(i).Sa(MyN), alpha * (a - MyW.EL(i)))
                        If MyW.SpRJ(i).SoilType(MyN) <> 5 Then MyW.SpRJ(i).Sa(MyN) = Math.Max(MyW.SpRJ(i).Sa(MyN), alpha * (a - MyW.EL(i)))
                    Next
                    i = i2
                    If MyW.SpRI(i).SoilType(MyN) <> 5 Then MyW.SpRI(i).Sa(MyN) = Math.Max(MyW.SpRI(i).Sa(MyN), alpha * (a - MyW.EL(i)))
                End If
            Else
                If DR_SIDE <= 0 Then
                    i = i1
                    MyW.SpLJ(i).Sa(MyN) = Math.Max(MyW.SpLJ(i).Sa(MyN), alpha * (a - MyW.EL(i)))
                    For i = i1 + 1 To i2 - 1
                        MyW.SpLI(i).Sa(MyN) = Math.Max(MyW.SpLI(i).Sa(MyN), alpha * (a - MyW.EL(i)))
                        MyW.SpLJ(i).Sa(MyN) = Math.Max(MyW.SpLJ(i).Sa(MyN), alpha * (a - MyW.EL(i)))
                    Next
                    i = i2
                    MyW.SpLI(i).Sa(MyN) = Math.Max(MyW.SpLI(i).Sa(MyN), alpha * (a - MyW.EL(i)))
                Else
                    i = i1
                    MyW.SpRJ(i).Sa(MyN) = Math.Max(MyW.SpRJ(i).Sa(MyN), alpha * (a - MyW.EL(i)))
                    For i = i1 + 1 To i2 - 1
                        MyW.SpRI(i).Sa(MyN) = Math.Max(MyW.SpRI(i).Sa(MyN), alpha * (a - MyW.EL(i)))
                        MyW.SpRJ(i).Sa(MyN) = Math.Max(MyW.SpRJ(i).Sa(MyN), alpha * (a - MyW.EL(i)))
                    Next
                    i = i2
                    MyW.SpRI(i).Sa(MyN) = Math.Max(MyW.SpRI(i).Sa(MyN), alpha * (a - MyW.EL(i)))
                End If
            End If
        End Sub
        Sub SetToWallalphaTimesDepth(ByRef MyW As MOD_WallTemplate.WallResults, ByRef MyN As Integer, ByRef DR_SIDE As Integer, ByRef ST As MOD_StageClass.Stage, ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef alpha As Double, ByRef iEnd As Integer)
            Dim i1 As Integer, i2 As Integer, i As Integer
            Dim a As Double
            a = DesignSection.GetGroundLevel(ST)        'this would be corrected with different versions.... for instance, with one value you get one value at different stages.
            i1 = Find_iAtEL(MyW.EL, a)
            i1 = Math.Max(i1, 0)
            i2 = iEnd
            If OptDoNotApplyToRock Then
                If DR_SIDE <= 0 Then
                    i = i1
                    If MyW.SpLJ(i).SoilType(MyN) <> 5 Then MyW.SpLJ(i).Sa(MyN) = Math.Max(MyW.SpLJ(i).Sa(MyN), alpha * (a - MyW.EL(i)))
                    For i = i1 + 1 To i2 - 1
                        If MyW.SpLI(i).SoilType(MyN) <> 5 Then MyW.SpLI(i).Sa(MyN) = Math.Max(MyW.SpLI(i).Sa(MyN), alpha * (a - MyW.EL(i)))
                        If MyW.SpLJ(i).SoilType(MyN) <> 5 Then MyW.SpLJ(i).Sa(MyN) = Math.Max(MyW.SpLJ(i).Sa(MyN), alpha * (a - MyW.EL(i)))
                    Next
                    i = i2
                    If MyW.SpLI(i).SoilType(MyN) <> 5 Then MyW.SpLI(i).Sa(MyN) = Math.Max(MyW.SpLI(i).Sa(MyN), alpha * (a - MyW.EL(i)))
                Else
                    i = i1
                    If MyW.SpRJ(i).SoilType(MyN) <> 5 Then MyW.SpRJ(i).Sa(MyN) = Math.Max(MyW.SpRJ(i).Sa(MyN), alpha * (a - MyW.EL(i)))
                    For i = i1 + 1 To i2 - 1
                        If MyW.SpRI(i).SoilType(MyN) <> 5 Then MyW.SpRI(i).Sa(MyN) = Math.Max(MyW.SpRI(i).Sa(MyN), alpha * (a - MyW.EL(i)))
                        If MyW.SpRJ(i).SoilType(MyN) <> 5 Then MyW.SpRJ(i).Sa(MyN) = Math.Max(MyW.SpRJ(i).Sa(MyN), alpha * (a - MyW.EL(i)))
                    Next
                    i = i2
                    If MyW.SpRI(i).SoilType(MyN) <> 5 Then MyW.SpRI(i).Sa(MyN) = Math.Max(MyW.SpRI(i).Sa(MyN), alpha * (a - MyW.EL(i)))
                End If
            Else
                If DR_SIDE <= 0 Then
                    i = i1
                    MyW.SpLJ(i).Sa(MyN) = Math.Max(MyW.SpLJ(i).Sa(MyN), alpha * (a - MyW.EL(i)))
                    For i = i1 + 1 To i2 - 1
                        MyW.SpLI(i).Sa(MyN) = Math.Max(MyW.SpLI(i).Sa(MyN), alpha * (a - MyW.EL(i)))
                        MyW.SpLJ(i).Sa(MyN) = Math.Max(MyW.SpLJ(i).Sa(MyN), alpha * (a - MyW.EL(i)))
                    Next
                    i = i2
                    MyW.SpLI(i).Sa(MyN) = Math.Max(MyW.SpLI(i).Sa(MyN), alpha * (a - MyW.EL(i)))
                Else
                    i = i1
                    MyW.SpRJ(i).Sa(MyN) = Math.Max(MyW.SpRJ(i).Sa(MyN), alpha * (a - MyW.EL(i)))
                    For i = i1 + 1 To i2 - 1
                        MyW.SpRI(i).Sa(MyN) = Math.Max(MyW.SpRI(i).Sa(MyN), alpha * (a - MyW.EL(i)))
                        MyW.SpRJ(i).Sa(MyN) = Math.Max(MyW.SpRJ(i).Sa(MyN), alpha * (a - MyW.EL(i)))
                    Next
                    i = i2
                    MyW.SpRI(i).Sa(MyN) = Math.Max(MyW.SpRI(i).Sa(MyN), alpha * (a - MyW.EL(i)))
                End If
            End If
        End Sub

        Sub SetMinR(ByRef i1 As Integer, ByRef i2 As Integer, ByRef MyW As MOD_WallTemplate.WallResults, ByRef MyN As Integer, ByRef DR_SIDE As Integer)
            Dim i As Integer
            If OptDoNotApplyToRock = False Then
                If DR_SIDE <= 0 Then
                    MyW.SpLJ(i1).R(MyN) = Math.Max(MyW.SpLJ(i1).R(MyN), MyW.SpLJ(i1).Sa(MyN))
                    For i = i1 + 1 To i2 - 1
                        MyW.SpLI(i).R(MyN) = Math.Max(MyW.SpLI(i).Sa(MyN), MyW.SpLI(i).R(MyN))
                        MyW.SpLJ(i).R(MyN) = Math.Max(MyW.SpLJ(i).Sa(MyN), MyW.SpLJ(i).R(MyN))
                    Next
                    i = i2
                    MyW.SpLI(i).R(MyN) = Math.Max(MyW.SpLI(i).Sa(MyN), MyW.SpLI(i).R(MyN))
                Else
                    MyW.SpRJ(i1).R(MyN) = Math.Max(MyW.SpRJ(i1).R(MyN), MyW.SpRJ(i1).Sa(MyN))
                    For i = i1 + 1 To i2 - 1
                        MyW.SpRI(i).R(MyN) = Math.Max(MyW.SpRI(i).Sa(MyN), MyW.SpRI(i).R(MyN))
                        MyW.SpRJ(i).R(MyN) = Math.Max(MyW.SpRJ(i).Sa(MyN), MyW.SpRJ(i).R(MyN))
                    Next
                    i = i2
                    MyW.SpRI(i).R(MyN) = Math.Max(MyW.SpRI(i).Sa(MyN), MyW.SpRI(i).R(MyN))
                End If
            Else
                If DR_SIDE <= 0 Then
                    If MyW.SpLJ(i1).SoilType(MyN) <> 5 Then MyW.SpLJ(i1).R(MyN) = Math.Max(MyW.SpLJ(i1).R(MyN), MyW.SpLJ(i1).Sa(MyN))
                    For i = i1 + 1 To i2 - 1
                        If MyW.SpLI(i).SoilType(MyN) <> 5 Then MyW.SpLI(i).R(MyN) = Math.Max(MyW.SpLI(i).Sa(MyN), MyW.SpLI(i).R(MyN))
                        If MyW.SpLJ(i).SoilType(MyN) <> 5 Then MyW.SpLJ(i).R(MyN) = Math.Max(MyW.SpLJ(i).Sa(MyN), MyW.SpLJ(i).R(MyN))
                    Next
                    i = i2
                    If MyW.SpLI(i).SoilType(MyN) <> 5 Then MyW.SpLI(i).R(MyN) = Math.Max(MyW.SpLI(i).Sa(MyN), MyW.SpLI(i).R(MyN))
                Else
                    If MyW.SpRJ(i1).SoilType(MyN) <> 5 Then MyW.SpRJ(i1).R(MyN) = Math.Max(MyW.SpRJ(i1).R(MyN), MyW.SpRJ(i1).Sa(MyN))
                    For i = i1 + 1 To i2 - 1
                        If MyW.SpRI(i).SoilType(MyN) <> 5 Then MyW.SpRI(i).R(MyN) = Math.Max(MyW.SpRI(i).Sa(MyN), MyW.SpRI(i).R(MyN))
                        If MyW.SpRJ(i).SoilType(MyN) <> 5 Then MyW.SpRJ(i).R(MyN) = Math.Max(MyW.SpRJ(i).Sa(MyN), MyW.SpRJ(i).R(MyN))
                    Next
                    i = i2
                    If MyW.SpRI(i).SoilType(MyN) <> 5 Then MyW.SpRI(i).R(MyN) = Math.Max(MyW.SpRI(i).Sa(MyN), MyW.SpRI(i).R(MyN))
                End If
            End If
        End Sub
        ''' <summary>
        ''' Builds the report text for the current type. For ACTIVE_KA, minKa is rounded to 3 places
        ''' and minSh, like alphaZ, to one more place than MyI.RoundF, with MyI.UnitS appended. A
        ''' Type outside 0 to 7 matches no case, so the function returns Nothing.
        ''' </summary>
        Function ReturnDescribeString(ByRef MyI As MODprojectInfo.ProjectInformation) As String
            Select Case Me.Type
                Case TYPE_DO_NOT_USE : ReturnDescribeString = "N/A"
                Case TYPE_ACTIVE_KA : ReturnDescribeString = "Ka.min= " & Math.Round(Me.minKa, 3) & ", " & Mod_Math.GREEK_Sigma & ".h.min= " & Math.Round(Me.minSh, MyI.RoundF + 1) & MyI.UnitS
                Case TYPE_DEPTH_Z : ReturnDescribeString = Math.Round(Me.alphaZ, MyI.RoundF + 1) & " x depth"
                Case TYPE_CIRIA : ReturnDescribeString = "CIRIA 5z (kPa)"
                Case TYPE_WMATA_25H : ReturnDescribeString = "WMATA 25H (psf)"
                Case TYPE_WMATA_29H : ReturnDescribeString = "WMATA 29H (psf)"
                Case TYPE_AASHTO_LRFD : ReturnDescribeString = "AASHTO Ka.min= 0.25, 0.035 z (ksf)"
                Case TYPE_CTA_2017 : ReturnDescribeString = "CTA-17 (30H psf above GWT)"
            End Select
        End Function
        ''' <summary>
        ''' The apparent types return "Min. apparent" at once; otherwise the active and apparent
        ''' options add their words to "Min. on", so both on gives "Min. on active+apparent".
        ''' CTA_2017 ignores both options and always gives "Min. active".
        ''' </summary>
        Function ReturnTitleDescribeString() As String
            Dim s As String = "Min. on"
            If Me.Type = TYPE_WMATA_29H Or Me.Type = TYPE_WMATA_25H Then Return "Min. apparent"
            If Me.OptApplyToActivePressures Then s &= " active"
            If Me.OptApplyToApparentDiagrams Then
                If Me.OptApplyToActivePressures Then s &= "+"
                s &= "apparent"
            End If
            If Me.Type = TYPE_CTA_2017 Then s = "Min. active"

            Return s
        End Function

    End Class
End Module
