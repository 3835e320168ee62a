' Defines the wale section record, a steel beam or a concrete section plus layout and material
' data, and the routines that create, save, load, compare, copy and measure it. A section
' round-trips through two formats: XML through the Write/Read pairs, and delimited text through
' WaleSectionToString and StringToWaleSection, whose field order must stay in step.
' SetDefaultWales builds a one-entry array, and WaleSectionsPassFyFc refreshes the strength fields
' from the project material lists through the three material indices. The stiffness functions
' choose the beam or the concrete section by Type and scale the result by the project conversion
' factors.
Option Strict Off
Option Explicit On
Imports vb = Microsoft.VisualBasic
Imports System.Math
Imports System.Xml

Module MOD_Wales

    ''' <summary>
    ''' Which of BM and SL describes the wale depends on Type, but both are carried along and are
    ''' saved, compared and copied.
    ''' </summary>
    Public Structure WaleSection

        Dim Name As String            ' Section Name
        Dim Type As Integer            ' Section Type 0: Steel  1: RC  -1: SteelFromME
        Dim BM As SteelBeam
        Dim IsChannel As Boolean 'used for 3D design only
        Dim InclineWithTiebacks As Boolean
        Dim SL As ConcreteSection
        Dim UseMultipleBeams As Boolean  'specifies in case of repetitive beams many or a single one are designed
        ''' <summary>
        ''' nBeams and Cclear widen the plan width in WaleSection_PlanWidth and multiply the steel
        ''' stiffness when UseMultipleBeams is set.
        ''' </summary>
        Dim nBeams As Integer            'specifies how many beams are used in case of repetitive beams
        Dim Cclear As Double  'Clear distance between the beams in multiple beams case
        ''' <summary>
        ''' Held in degrees: WaleSection_PlanWidth converts it with PI / 180.
        ''' </summary>
        Dim Beta As Double             'Angle with the horizal
        Dim Auto_Angle As Boolean
        Dim Auto_Internal As Boolean
        Dim IsCapBeam As Boolean

        ''' <summary>
        ''' Copies of the material strengths, refreshed from the project lists by SetDefaultWales
        ''' and WaleSectionsPassFyFc; they are saved and compared like any other field.
        ''' </summary>
        Dim Fc As Double
        Dim FyRebar As Double
        Dim FySteel As Double

        ''' <summary>
        ''' Indices into P3.Concrete, P3.RebarSteel and P3.Steel; WaleSectionsPassFyFc clamps each
        ''' to its list's upper bound.
        ''' </summary>
        Dim ConcMatIndex As Integer
        Dim RebarMatIndex As Integer
        Dim SteelMatIndex As Integer

    End Structure


    Public Structure BoundaryCondition
        Dim UseLocalR As Boolean
        Dim RX, RY As Boolean
    End Structure

#Region "XML"

    ''' <summary>
    ''' Number is written as the array's upper bound, not its count, so a three-entry array writes 2
    ''' and a Nothing array writes -1; each child gets its position as ID.
    ''' </summary>
    Sub WriteWaleSectionsToXML(ByRef w As XmlWriter, ByRef cl() As WaleSection, ByRef GENNAME As String)
        w.WriteStartElement(GENNAME)
        w.WriteAttributeString("ID", "array")
        Dim i As Integer
        Dim n As Integer = -1
        If (Not cl Is Nothing) Then n = cl.GetUpperBound(0)
        w.WriteElementString("Number", CStr(n))
        If (n >= 0) Then
            For i = 0 To n
                WriteWaleSectionToXML(w, cl(i), "WaleSection", i)
            Next i
        End If
        w.WriteEndElement()
    End Sub

    Sub WriteWaleSectionToXML(ByRef w As XmlWriter, ByRef c As WaleSection, ByRef GENNAME As String, ByRef ID As String)
        w.WriteStartElement(GENNAME)
        w.WriteAttributeString("ID", ID)
        w.WriteElementString("Name", c.Name)
        w.WriteElementString("Type", CStr(c.Type))
        SteelBeamToXML(w, "BM", c.BM, "BM")
        w.WriteElementString("IsChannel", CStr(c.IsChannel))
        w.WriteElementString("InclineWithTiebacks", CStr(c.InclineWithTiebacks))
        c.SL.WriteConcreteSectionToXML(w, "SL", "SL")
        w.WriteElementString("UseMultipleBeams", CStr(c.UseMultipleBeams))
        w.WriteElementString("nBeams", CStr(c.nBeams))
        w.WriteElementString("Cclear", CStr(c.Cclear))
        w.WriteElementString("Beta", CStr(c.Beta))
        w.WriteElementString("Auto_Angle", CStr(c.Auto_Angle))
        w.WriteElementString("Auto_Internal", CStr(c.Auto_Internal))
        w.WriteElementString("IsCapBeam", CStr(c.IsCapBeam))
        w.WriteElementString("Fc", CStr(c.Fc))
        w.WriteElementString("FyRebar", CStr(c.FyRebar))
        w.WriteElementString("FySteel", CStr(c.FySteel))
        w.WriteElementString("ConcMatIndex", CStr(c.ConcMatIndex))
        w.WriteElementString("RebarMatIndex", CStr(c.RebarMatIndex))
        w.WriteElementString("SteelMatIndex", CStr(c.SteelMatIndex))
        w.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Number must come before the WaleSection elements because it sizes the array; children then
    ''' fill slots 0, 1, 2 in document order, and their ID attributes are not read. cl is reset to
    ''' Nothing first, so Number -1 leaves it Nothing.
    ''' </summary>
    Sub ReadWaleSectionsToXML(ByRef wn As XmlNodeList, ByRef cl() As WaleSection)
        Dim ic As Integer
        Dim il As Integer
        cl = Nothing
        ic = -1
        il = -1
        For Each n As XmlNode In wn
            Select Case n.LocalName
                Case "Number"
                    il = CInt(n.InnerText)
                    If (il >= 0) Then
                        ReDim cl(il)
                    End If
                Case "WaleSection"
                    ic = ic + 1
                    ReadWaleSectionXML(n.ChildNodes, cl(ic))
            End Select
        Next n
    End Sub

    ''' <summary>
    ''' Unknown element names are ignored and absent ones leave the field as it was, so a file
    ''' without the newer fields still loads. SL is replaced by a fresh ConcreteSection before it is
    ''' read.
    ''' </summary>
    Sub ReadWaleSectionXML(ByRef wn As XmlNodeList, ByRef c As WaleSection)
        For Each n As XmlNode In wn
            Select Case n.LocalName
                Case "Name"
                    c.Name = n.InnerText
                Case "Type"
                    c.Type = CInt(n.InnerText)
                Case "BM"
                    ReadSteelBeamFromXML(c.BM, n)
                Case "IsChannel"
                    c.IsChannel = CBool(n.InnerText)
                Case "InclineWithTiebacks"
                    c.InclineWithTiebacks = CBool(n.InnerText)
                Case "SL"
                    c.SL = New ConcreteSection(0)
                    c.SL.ReadConcreteSectionXML(n, 20)
                Case "UseMultipleBeams"
                    c.UseMultipleBeams = CBool(n.InnerText)
                Case "nBeams"
                    c.nBeams = CInt(n.InnerText)
                Case "Cclear"
                    c.Cclear = CDbl(n.InnerText)
                Case "Beta"
                    c.Beta = CDbl(n.InnerText)
                Case "Auto_Angle"
                    c.Auto_Angle = CBool(n.InnerText)
                Case "Auto_Internal"
                    c.Auto_Internal = CBool(n.InnerText)
                Case "IsCapBeam"
                    c.IsCapBeam = CBool(n.InnerText)
                Case "Fc"
                    c.Fc = CDbl(n.InnerText)
                Case "FyRebar"
                    c.FyRebar = CDbl(n.InnerText)
                Case "FySteel"
                    c.FySteel = CDbl(n.InnerText)
                Case "ConcMatIndex"
                    c.ConcMatIndex = CInt(n.InnerText)
                Case "RebarMatIndex"
                    c.RebarMatIndex = CInt(n.InnerText)
                Case "SteelMatIndex"
                    c.SteelMatIndex = CInt(n.InnerText)
            End Select
        Next n
    End Sub
#End Region
    ''' <summary>
    ''' Resets the array to a single steel wale (Type 0) named Wale 0 with placeholder beam
    ''' dimensions and a 40 by 40 concrete section, then takes its strengths from the first entry of
    ''' each project material list.
    ''' </summary>
    Sub SetDefaultWales(ByRef W() As WaleSection, ByRef P3 As Project3D_Deep)
        ReDim W(0)
        'setup wales - line loads
        W(0).InclineWithTiebacks = False
        W(0).IsChannel = False
        W(0).nBeams = 1
        W(0).Type = 0
        W(0).Name = "Wale 0"
        W(0).SL = New ConcreteSection(0)
        ' The reinforcement layers must exist before RStop(0) and RSbot(0) are touched below.
        SlabResetReinforcementLayers(W(0).SL, 0, 0)
        W(0).SL.RStop(0).R.Name = "#6"
        W(0).SL.RSbot(0).R.Name = "#6"
        W(0).SL.RSbot(0).R.Name = " "
        W(0).SL.RStop(0).R.Name = " "

        W(0).BM.DES = " "
        W(0).BM.D = 30
        W(0).BM.bf = 30
        W(0).BM.tf = 3
        W(0).BM.tw = 3
        W(0).BM.Sxx = 50
        W(0).BM.Syy = 25
        W(0).BM.Zxx = 50
        W(0).BM.Zyy = 25
        W(0).BM.Ixx = 50
        W(0).BM.Iyy = 25

        W(0).IsChannel = False
        W(0).BM.Type = 0
        W(0).SL.H = 40
        W(0).SL.Bf = 40
        W(0).SL.Tw = 40
        W(0).SL.RSbot(0).C = 5
        W(0).SL.RStop(0).C = 5
        ' Area follows from the dimensions just set: 40 * 40 = 1600, before any unit conversion.
        W(0).SL.A = W(0).SL.H * W(0).SL.Bf
        ' upright; the 3D waler's load factor 1 / cos(Beta) has no value at 90
        W(0).Beta = 0
        W(0).Auto_Internal = True
        ' The dimensions above are in unit system 2, the one at UnitConvert(1); for any other
        ' system they are converted and rounded into the project's units.
        If Not P3.GeneralInfo.UnitSystem = 2 Then
            Dim UCnv As UnitConversion = DetermineUnitConvertor(UnitConvert(1), UnitConvert(P3.GeneralInfo.UnitSystem - 1))
            ModifyUnits_WaleSection(W(0), UCnv, True)
        End If
        ' Index 0 matches the strengths copied below from the first entry of each list.
        W(0).ConcMatIndex = 0
        W(0).RebarMatIndex = 0
        W(0).SteelMatIndex = 0
        W(0).Fc = P3.Concrete(0).Fc
        W(0).FyRebar = P3.RebarSteel(0).Ft(0)
        W(0).FySteel = P3.Steel(0).Ft(0)


    End Sub
    ''' <summary>
    ''' Writes a name/type line, a line of flags and strengths, the steel beam text, the slab text
    ''' and, from version 10.012, a line of material indices. W is ByRef and is changed: blank names
    ''' become a single space, BM.Name and BM.Section are set to BM.DES, a missing SL is created,
    ''' and SL.Tw is set to SL.Bf at the end.
    ''' </summary>
    Public Function WaleSectionToString(ByRef W As WaleSection, ByVal DIVS As String, ByRef MyVER As Double) As String
        WaleSectionToString = ""

        If W.Name = "" Then W.Name = " "

        WaleSectionToString = WaleSectionToString & W.Name & DIVS & W.Type & vbNewLine
        ' This field order is the order StringToWaleSection reads back; adding or moving a field
        ' needs the same change there.
        WaleSectionToString = WaleSectionToString & W.Auto_Angle & DIVS & W.Auto_Internal & DIVS & W.Beta & DIVS & W.Cclear & DIVS
        WaleSectionToString = WaleSectionToString & W.Fc & DIVS & W.FyRebar & DIVS & W.FySteel & DIVS
        WaleSectionToString = WaleSectionToString & W.InclineWithTiebacks & DIVS & W.IsCapBeam & DIVS & W.IsChannel & DIVS
        WaleSectionToString = WaleSectionToString & W.nBeams & DIVS & W.UseMultipleBeams & vbNewLine

        If W.BM.DES = "" Then W.BM.DES = " "
        W.BM.Name = W.BM.DES
        W.BM.Section = W.BM.DES
        Dim BMstring As String
        SteelBeamToString(BMstring, W.BM, DIVS, MyVER)
        WaleSectionToString = WaleSectionToString & BMstring

        If W.SL Is Nothing Then W.SL = New ConcreteSection(0)
        BMstring = ""
        ' If the slab cannot be written, its reinforcement layers are rebuilt with #6 bars and it
        ' is written again; the retry has no handler, so a second failure propagates to the
        ' caller.
        Try
            If W.SL.Name = "" Then W.SL.Name = " "
            SlabToString(BMstring, W.SL, DIVS, MyVER)
        Catch ex As Exception
            BMstring = ""
            SlabResetReinforcementLayers(W.SL, 0, 0)
            W.SL.RStop(0).R.Name = "#6"
            W.SL.RSbot(0).R.Name = "#6"
            SlabToString(BMstring, W.SL, DIVS, MyVER)
        End Try
        WaleSectionToString = WaleSectionToString & BMstring

        ' Must use the same version threshold as StringToWaleSection, or the reader would consume
        ' or miss this line.
        If (MyVER >= 10.012) Then WaleSectionToString = WaleSectionToString & W.ConcMatIndex & DIVS & W.RebarMatIndex & DIVS & W.SteelMatIndex & vbNewLine

        W.SL.Tw = W.SL.Bf

    End Function

    ''' <summary>
    ''' Reads the layout written by WaleSectionToString from cursor n and leaves n just past the
    ''' section. Each field moves n by its length plus 1 for DIVS, so DIVS must be one character;
    ''' line ends move it by 2 for the two-character vbNewLine. Example: at n = 0 with "Wale 0",
    ''' DIVS, "0", line end, Name is read up to index 6, n becomes 7, Type reads "0" and n becomes
    ''' 10.
    ''' </summary>
    Sub StringToWaleSection(ByRef e As String, ByRef n As Integer, ByRef P As WaleSection, ByRef DIVS As String, ByRef MyVER As Double, ByRef MyI As ProjectInformation)
        Dim ip As Integer = e.IndexOf(DIVS, n)
        Dim SX As String = e.Substring(n, ip - n)
        P.Name = SX : n = n + SX.Length + 1

        ip = e.IndexOf(vbNewLine, n)
        SX = e.Substring(n, ip - n)
        P.Type = CInt(SX) : n = n + SX.Length + 2

        ip = e.IndexOf(DIVS, n)
        SX = e.Substring(n, ip - n)
        P.Auto_Angle = CBool(SX) : n = n + SX.Length + 1

        ip = e.IndexOf(DIVS, n)
        SX = e.Substring(n, ip - n)
        P.Auto_Internal = CBool(SX) : n = n + SX.Length + 1

        ip = e.IndexOf(DIVS, n)
        SX = e.Substring(n, ip - n)
        P.Beta = CDbl(SX) : n = n + SX.Length + 1

        ip = e.IndexOf(DIVS, n)
        SX = e.Substring(n, ip - n)
        P.Cclear = CDbl(SX) : n = n + SX.Length + 1

        ip = e.IndexOf(DIVS, n)
        SX = e.Substring(n, ip - n)
        P.Fc = CDbl(SX) : n = n + SX.Length + 1

        ip = e.IndexOf(DIVS, n)
        SX = e.Substring(n, ip - n)
        P.FyRebar = CDbl(SX) : n = n + SX.Length + 1

        ip = e.IndexOf(DIVS, n)
        SX = e.Substring(n, ip - n)
        P.FySteel = CDbl(SX) : n = n + SX.Length + 1

        ip = e.IndexOf(DIVS, n)
        SX = e.Substring(n, ip - n)
        P.InclineWithTiebacks = CBool(SX) : n = n + SX.Length + 1

        ip = e.IndexOf(DIVS, n)
        SX = e.Substring(n, ip - n)
        P.IsCapBeam = CBool(SX) : n = n + SX.Length + 1

        ip = e.IndexOf(DIVS, n)
        SX = e.Substring(n, ip - n)
        P.IsChannel = CBool(SX) : n = n + SX.Length + 1

        ip = e.IndexOf(DIVS, n)
        SX = e.Substring(n, ip - n)
        P.nBeams = CInt(SX) : n = n + SX.Length + 1

        ip = e.IndexOf(vbNewLine, n)
        SX = e.Substring(n, ip - n)
        P.UseMultipleBeams = CBool(SX) : n = n + SX.Length + 2

        ' The beam and slab readers return the new cursor position, so the fields after them
        ' continue from there.
        n = StringToSteelBeam(e, n, P.BM, DIVS, MyVER)

        n = StringToSlab(e, n, P.SL, DIVS, MyVER, MyI)

        ' Older files end after the slab, so the indices keep whatever values P already had.
        If (MyVER >= 10.012) Then
            P.ConcMatIndex = GetTextToCharNew(e, n, DIVS)
            P.RebarMatIndex = GetTextToCharNew(e, n, DIVS)
            P.SteelMatIndex = GetTextToCharNew(e, n, vbNewLine)
        End If

    End Sub

    ''' <summary>
    ''' Returns the width the wale takes in plan. A concrete section (Type 1) returns its height H
    ''' at once. A steel section uses bf and D, widens bf for multiple beams, then projects by the
    ''' angle: width * |cos(beta)| + D * |sin(beta)|. The angle is W.Beta unless UserBeta is True,
    ''' when BETA replaces it.
    ''' </summary>
    Function WaleSection_PlanWidth(ByRef W As WaleSection, ByVal BETA As Double, ByVal UserBeta As Boolean) As Double
        WaleSection_PlanWidth = 0

        Dim BB As Double, HH As Double
        ' For any Type other than 0 and 1, BB and HH stay zero.
        Select Case W.Type
            Case 0
                If W.BM.Type <> 3 Then
                    BB = W.BM.bf : HH = W.BM.D
                Else
                    BB = W.BM.bf : HH = W.BM.D
                End If
            Case 1
                BB = W.SL.Bf : HH = W.SL.H
                Return HH     ' H
        End Select

        ' Example: bf = 30, D = 30 and 2 beams with Cclear = 10 give 2 * 30 + 10 = 70; at 30
        ' degrees the result is 70 * 0.866 + 30 * 0.5 = 75.6.
        If W.UseMultipleBeams Then BB = BB * W.nBeams + W.Cclear * (W.nBeams - 1)

        Dim bt As Double = W.Beta : WaleSection_PlanWidth = HH           ' H

        If UserBeta Then bt = BETA

        bt = bt * Math.PI / 180
        Return BB * Abs(Cos(bt)) + HH * Abs(Sin(bt))

    End Function
    ''' <summary>
    ''' Clamps each wale's material indices to the last entry of their lists, so index 5 with three
    ''' steels becomes 2, then copies the strengths into the beam, the concrete section and the
    ''' section's own fields. On Error Resume Next skips any failing statement and goes on with the
    ''' next one, so a failure on one wale does not stop the others.
    ''' </summary>
    Sub WaleSectionsPassFyFc(ByRef W() As WaleSection, ByRef P3 As Project3D_Deep)
        On Error Resume Next
        'pass Fc data
        Dim uBs, uRs, uCs, i As Integer
        uBs = P3.Steel.GetUpperBound(0)
        uRs = P3.RebarSteel.GetUpperBound(0)
        uCs = P3.Concrete.GetUpperBound(0)
        For i = 0 To W.GetUpperBound(0)
            W(i).SteelMatIndex = Min(W(i).SteelMatIndex, uBs)
            W(i).ConcMatIndex = Min(W(i).ConcMatIndex, uCs)
            W(i).RebarMatIndex = Min(W(i).RebarMatIndex, uRs)
            W(i).BM.Fy = P3.Steel(W(i).SteelMatIndex).Ft(0)
            W(i).SL.Fy = P3.RebarSteel(W(i).RebarMatIndex).Ft(0)
            W(i).SL.Fc = P3.Concrete(W(i).ConcMatIndex).Fc

            W(i).Fc = P3.Concrete(W(i).ConcMatIndex).Fc
            W(i).FyRebar = P3.RebarSteel(W(i).RebarMatIndex).Ft(0)
            W(i).FySteel = P3.Steel(W(i).SteelMatIndex).Ft(0)
        Next i
        On Error GoTo 0
    End Sub
    ''' <summary>
    ''' Converts the beam and concrete section, then scales the clear spacing as a length by U.Dx,
    ''' rounding it to U.rDx decimals when DoRound is set.
    ''' </summary>
    Sub ModifyUnits_WaleSection(ByRef W As WaleSection, ByRef U As UnitConversion, DoRound As Boolean)
        ModifyUnits_SteelBeam(W.BM, U, DoRound)
        W.SL.ModifyUnits(U, DoRound)
        W.Cclear *= U.Dx
        If DoRound Then W.Cclear = Math.Round(W.Cclear, U.rDx)
    End Sub

    ''' <summary>
    ''' Appends the wale indices used by every design section to Iused, which is not cleared first,
    ''' and filters the list only when at least one design section has wales. With OptLook3D the
    ''' wale segments of P3 also add to the list through GenerateListOfWaleSections. Returns True
    ''' only if some design section has wale beams.
    ''' </summary>
    Function UsedWaleSectionsInAllDesignSections(ByRef DS() As DesignSection, ByRef Iused() As Integer, ByVal OptLook3D As Boolean, ByRef P3 As Project3D_Deep) As Boolean

        Dim Jused, I, j As Integer, T As Boolean, Rep As Boolean
        Jused = DS.GetUpperBound(0)
        j = DS.GetUpperBound(0)
        For I = 0 To j
            T = UsedWaleSections(DS(I), Iused)
            If T Then Rep = True
        Next I
        If Rep Then
            'remove duplicates
            Dim Nvec As Integer = Array_removeDuplicates(Iused)
            'remove negative entries
            For I = Iused.GetUpperBound(0) To 0 Step -1
                If Iused(I) < -1 Then Array_RemoveItem(Iused, I)
            Next I
        End If

        If OptLook3D Then
            Dim NS As New WaleSegment(False, Nothing)
            NS.GenerateListOfWaleSections(P3.WaleSegments, Iused)
        End If

        Return Rep

    End Function
    ''' <summary>
    ''' Grows Iused by one slot per wale beam of DS and stores that beam's Index after the earlier
    ''' entries, keeping duplicates. Returns False and leaves Iused untouched when DS has no wale
    ''' beams.
    ''' </summary>
    Function UsedWaleSections(ByRef DS As DesignSection, ByRef Iused() As Integer) As Boolean
        Dim I As Integer, j As Integer, Iused1 As Integer
        If Iused Is Nothing Then Iused1 = -1 Else Iused1 = Iused.GetUpperBound(0)
        UsedWaleSections = False
        If DS.WaleBeams.Count = 0 Then
            Exit Function
        Else
            j = DS.WaleBeams.Count - 1
            For I = 0 To j
                Iused1 = Iused1 + 1
                ReDim Preserve Iused(Iused1)
                Iused(Iused1) = DS.WaleBeams(I).Index
                UsedWaleSections = True
            Next I
        End If
    End Function

    ''' <summary>
    ''' Builds W2 field by field; the concrete section goes through ConcreteSection.Copy rather than
    ''' plain assignment. W1 is changed when its SL is missing, since one is created before the
    ''' copy.
    ''' </summary>
    Public Sub WaleSection_Copy(ByRef W1 As WaleSection, ByRef W2 As WaleSection)
        W2 = New WaleSection
        W2.Name = W1.Name
        W2.Type = W1.Type
        W2.BM = W1.BM
        W2.IsChannel = W1.IsChannel
        W2.InclineWithTiebacks = W1.InclineWithTiebacks
        If W1.SL Is Nothing Then W1.SL = New ConcreteSection(0)
        W1.SL.Copy(W2.SL)
        W2.UseMultipleBeams = W1.UseMultipleBeams
        W2.nBeams = W1.nBeams
        W2.Cclear = W1.Cclear
        W2.Beta = W1.Beta
        W2.Auto_Angle = W1.Auto_Angle
        W2.Auto_Internal = W1.Auto_Internal
        W2.IsCapBeam = W1.IsCapBeam
        W2.Fc = W1.Fc
        W2.FyRebar = W1.FyRebar
        W2.FySteel = W1.FySteel
        W2.ConcMatIndex = W1.ConcMatIndex
        W2.RebarMatIndex = W1.RebarMatIndex
        W2.SteelMatIndex = W1.SteelMatIndex
    End Sub
    ''' <summary>
    ''' Returns the index of the first entry that matches W1 in every field, or -1 when W is Nothing
    ''' or no entry matches.
    ''' </summary>
    Function WaleSectionMatchingIndex(ByRef W1 As WaleSection, ByRef W() As WaleSection) As Integer
        WaleSectionMatchingIndex = -1
        If W Is Nothing Then Return -1
        Dim i, uD As Integer
        uD = W.GetUpperBound(0)
        For i = 0 To uD
            If WaleSectionMatches(W1, W(i)) Then Return i
        Next i
    End Function

    ''' <summary>
    ''' Two sections match only when every stored field is equal, the name included; doubles are
    ''' compared exactly, so 0.1 + 0.2 does not equal 0.3. The beam and the concrete section are
    ''' compared by SteelBeamMatches and ConcreteSection.Matches.
    ''' </summary>
    Function WaleSectionMatches(ByRef W1 As WaleSection, ByRef W2 As WaleSection) As Boolean
        WaleSectionMatches = False
        If W2.Name <> W1.Name Then Exit Function
        If W2.Type <> W1.Type Then Exit Function
        If Not SteelBeamMatches(W2.BM, W1.BM) Then Exit Function
        If W2.IsChannel <> W1.IsChannel Then Exit Function
        If W2.InclineWithTiebacks <> W1.InclineWithTiebacks Then Exit Function
        If W2.UseMultipleBeams <> W1.UseMultipleBeams Then Exit Function
        If W2.nBeams <> W1.nBeams Then Exit Function
        If W2.Cclear <> W1.Cclear Then Exit Function
        If W2.Beta <> W1.Beta Then Exit Function
        If W2.Auto_Angle <> W1.Auto_Angle Then Exit Function
        If W2.Auto_Internal <> W1.Auto_Internal Then Exit Function
        If W2.IsCapBeam <> W1.IsCapBeam Then Exit Function
        If W2.Fc <> W1.Fc Then Exit Function
        If W2.FyRebar <> W1.FyRebar Then Exit Function
        If W2.FySteel <> W1.FySteel Then Exit Function
        If W2.ConcMatIndex <> W1.ConcMatIndex Then Exit Function
        If W2.RebarMatIndex <> W1.RebarMatIndex Then Exit Function
        If W2.SteelMatIndex <> W1.SteelMatIndex Then Exit Function
        If Not W2.SL.Matches(W1.SL) Then Exit Function
        Return True
    End Function

    ''' <summary>
    ''' Bending stiffness from the material chosen by Type and the section's Ixx, times nBeams for
    ''' multiple steel beams. E is scaled by ConvFY / ConvDX^2 and Ixx by ConvDX^4, so with ConvFY =
    ''' 1 and ConvDX = 10 the product grows by 10^4 / 10^2 = 100. Any Type other than 0 and 1 gives
    ''' 0.
    ''' </summary>
    Public Function WaleSection_EI(ByRef WS As WaleSection, ByRef MyI As ProjectInformation, ByRef P3 As Project3D_Deep) As Double

        Dim E, Ii, EI, Ai As Double
        Select Case WS.Type
            Case 0  'steel
                E = P3.Steel(WS.SteelMatIndex).E
                Ii = WS.BM.Ixx
                If WS.UseMultipleBeams Then Ii = Ii * WS.nBeams : Ai = Ai * WS.nBeams
            Case 1  'concrete
                E = P3.Concrete(WS.ConcMatIndex).E
                Ii = WS.SL.Ixx : Ai = WS.SL.A
        End Select
        E = E * MyI.ConvFY / Math.Pow(MyI.ConvDX, 2)
        Ii = Ii * Math.Pow(MyI.ConvDX, 4)
        EI = E * Ii
        Return EI

    End Function
    ''' <summary>
    ''' Axial stiffness: E times ConvFY times the area, with the steel area multiplied by nBeams for
    ''' multiple beams. Unlike WaleSection_EI, E is not divided by ConvDX^2 and the area is not
    ''' scaled.
    ''' </summary>
    Public Function WaleSection_EA(ByRef WS As WaleSection, ByRef MyI As ProjectInformation, ByRef P3 As Project3D_Deep) As Double

        Dim E, Ai As Double
        Select Case WS.Type
            Case 0  'steel
                E = P3.Steel(WS.SteelMatIndex).E
                Ai = WS.BM.A
                If WS.UseMultipleBeams Then Ai = Ai * WS.nBeams
            Case 1  'concrete
                E = P3.Concrete(WS.ConcMatIndex).E
                Ai = WS.SL.A
        End Select
        E = E * MyI.ConvFY
        Return E * Ai
    End Function
    ''' <summary>
    ''' Returns the modulus of the material chosen by Type, scaled by ConvFY / ConvDX^2 as in
    ''' WaleSection_EI; any other Type gives 0.
    ''' </summary>
    Public Function WaleSection_E(ByRef WS As WaleSection, ByRef MyI As ProjectInformation, ByRef P3 As Project3D_Deep) As Double

        Dim E, Ai As Double
        Select Case WS.Type
            Case 0  'steel
                E = P3.Steel(WS.SteelMatIndex).E
                If WS.UseMultipleBeams Then Ai = Ai * WS.nBeams
            Case 1  'concrete
                E = P3.Concrete(WS.ConcMatIndex).E
                Ai = WS.SL.A
        End Select
        E = E * MyI.ConvFY / Math.Pow(MyI.ConvDX, 2)
        Return E
    End Function
    ''' <summary>
    ''' Returns Ixx of the section chosen by Type, times nBeams for multiple steel beams, scaled by
    ''' ConvDX^4, so ConvDX = 10 multiplies it by 10000; any other Type gives 0.
    ''' </summary>
    Public Function WaleSection_I(ByRef WS As WaleSection, ByRef MyI As ProjectInformation) As Double

        Dim Ii, Ai As Double
        Select Case WS.Type
            Case 0  'steel
                Ii = WS.BM.Ixx
                If WS.UseMultipleBeams Then Ii = Ii * WS.nBeams : Ai = Ai * WS.nBeams
            Case 1  'concrete
                Ii = WS.SL.Ixx : Ai = WS.SL.A
        End Select
        Ii = Ii * Math.Pow(MyI.ConvDX, 4)
        Return Ii
    End Function
End Module
