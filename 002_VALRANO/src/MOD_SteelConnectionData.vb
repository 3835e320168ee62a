Imports System.Xml

''' <summary>The parts of a steel connection (welds, stiffener plates) and the results of its check.</summary>
Module MOD_SteelConnectionData

    ''' <summary>
    ''' A fillet weld of size t (UnitD) and length L (UnitL) on side SideIndex of the connection
    ''' (0 web, 1 top flange, 2 bottom flange, 3 left, 4 right); Path holds its outline.
    ''' </summary>
    Public Class Weld
        Public Use As Boolean = True
        Public Type As Integer
        Public t As Double
        Public L As Double
        Public SideIndex As Integer
        Public Path As New List(Of MOD_RC_Slab.Node3D)

        Private Shared ReadOnly Sides() As String = {"Web", "Top flange", "Bottom flange", "Left side", "Right side"}

        ''' <summary>The name of side SideIndex.</summary>
        Public Shared Function LocationDescription(ByVal SideIndex As Integer) As String
            ' Any index outside the table gives a generated label instead of an error, so index 7
            ' returns "Side 7".
            If SideIndex >= 0 AndAlso SideIndex <= Sides.GetUpperBound(0) Then Return Sides(SideIndex)
            Return "Side " & SideIndex
        End Function

        ''' <summary>
        ''' Weld size t is scaled by the section factor U.Dx, while length L and every Path point
        ''' are scaled by the length factor U.L. U is only read here.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As UnitConversion, ByVal DoRound As Boolean)
            t *= U.Dx : L *= U.L
            For Each N As MOD_RC_Slab.Node3D In Path
                N.X *= U.L : N.Y *= U.L : N.Z *= U.L
            Next
            ' Only t and L are rounded, t to two and L to one decimal more than the unit's own
            ' precision. With rDx = 2, t keeps 4 decimals. Path points are scaled but left
            ' unrounded.
            If DoRound Then t = Math.Round(t, U.rDx + 2) : L = Math.Round(L, U.rL + 1)
        End Sub

        ''' <summary>
        ''' MemberwiseClone copies the fields, so the copy's Path would still point at the same
        ''' list. Replacing it with ClonePath lets the copy's outline be edited or rescaled without
        ''' moving the original's.
        ''' </summary>
        Public Function Clone() As Weld
            Dim W As Weld = DirectCast(MemberwiseClone(), Weld)
            W.Path = ClonePath(Path)
            Return W
        End Function

        ''' <summary>
        ''' A Nothing list gives an empty list, so callers always get a list they can add to.
        ''' </summary>
        Public Shared Function CloneList(ByRef L As List(Of Weld)) As List(Of Weld)
            Dim R As New List(Of Weld)
            If L IsNot Nothing Then
                For Each W As Weld In L
                    R.Add(W.Clone())
                Next
            End If
            Return R
        End Function

        ''' <summary>
        ''' Writes one GENNAME element tagged with ID, holding a Weld element per weld. Each Weld
        ''' element carries its fields and a nested Path element. ReadList reads this layout back.
        ''' </summary>
        Public Shared Sub WriteList(ByRef w As XmlWriter, ByRef L As List(Of Weld), ByVal GENNAME As String, ByVal ID As String)
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            If L IsNot Nothing Then
                For Each W1 As Weld In L
                    w.WriteStartElement("Weld")
                    XmlWriteFields(w, W1)
                    WritePath(w, "Path", W1.Path)
                    w.WriteEndElement()
                Next
            End If
            w.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Any welds already in L are dropped. If nodes is Nothing, the list stays empty rather
        ''' than Nothing, so callers can always iterate it.
        ''' </summary>
        Public Shared Sub ReadList(ByRef nodes As XmlNodeList, ByRef L As List(Of Weld))
            If L Is Nothing Then L = New List(Of Weld)
            L.Clear()
            If nodes Is Nothing Then Exit Sub
            For Each n As XmlNode In nodes
                ' Text and comment nodes between Weld elements are skipped, so indented XML reads
                ' the same as compact XML.
                If n.NodeType <> XmlNodeType.Element Then Continue For
                Dim W As New Weld
                XmlReadFields(n.ChildNodes, W)
                For Each c As XmlNode In n.ChildNodes
                    ' If a Weld element holds more than one Path child, the last one read replaces
                    ' the earlier ones.
                    If c.LocalName = "Path" Then W.Path = ReadPath(c)
                Next
                L.Add(W)
            Next
        End Sub
    End Class

    ''' <summary>
    ''' A stiffener plate of thickness T, width Width and height Height, welded with fillet size
    ''' Weld, placed between the plan points N1 and N2 (LocationType 0 at the connection,
    ''' 1 behind it); Path holds its plan outline (SetPath).
    ''' </summary>
    Public Class SteelStiffener
        Public Name As String
        Public LocationType As Integer
        Public T As Double
        Public Width As Double
        Public Height As Double
        ''' <summary>
        ''' A fillet size in section units, scaled with U.Dx like T, not a Weld object.
        ''' </summary>
        Public Weld As Double
        ''' <summary>
        ''' Plan end points in length units. SetPath builds the outline between them and ModifyUnits
        ''' rescales them.
        ''' </summary>
        Public N1 As New MOD_RC_Slab.Node3D
        Public N2 As New MOD_RC_Slab.Node3D
        Public Path As New List(Of MOD_RC_Slab.Node3D)

        ''' <summary>The plan outline: the rectangle of thickness T (UnitD) along N1-N2.</summary>
        Public Sub SetPath(ByRef MyI As ProjectInformation)
            ' a plate of thickness T (section unit) from N1 to N2 in plan (lengths)
            Path.Clear()
            ' Only X and Y set the plan length. Each corner keeps the Z of its own end point.
            Dim dx As Double = N2.X - N1.X, dy As Double = N2.Y - N1.Y
            Dim Ln As Double = Math.Sqrt(dx * dx + dy * dy)
            ' Coincident end points have no direction, so Path stays empty after the Clear above.
            If Ln = 0 Then Exit Sub
            ' Half the plate thickness, converted from section to length units by ConvDX. With T =
            ' 0.5 and ConvDX = 1, h = 0.25.
            Dim h As Double = T * MyI.ConvDX / 2
            ' (-dy, dx)/Ln is the unit normal to the left of N1→N2, scaled to h. For N1 = (0,0),
            ' N2 = (4,0) and h = 0.25, the normal is (0, 0.25). The path is then (0,0.25),
            ' (4,0.25), (4,-0.25), (0,-0.25).
            Dim nx As Double = -dy / Ln * h, ny As Double = dx / Ln * h
            ' The order N1+, N2+, N2-, N1- traces the rectangle's edges in turn, so joining
            ' consecutive points draws its outline.
            Path.Add(New MOD_RC_Slab.Node3D With {.X = N1.X + nx, .Y = N1.Y + ny, .Z = N1.Z})
            Path.Add(New MOD_RC_Slab.Node3D With {.X = N2.X + nx, .Y = N2.Y + ny, .Z = N2.Z})
            Path.Add(New MOD_RC_Slab.Node3D With {.X = N2.X - nx, .Y = N2.Y - ny, .Z = N2.Z})
            Path.Add(New MOD_RC_Slab.Node3D With {.X = N1.X - nx, .Y = N1.Y - ny, .Z = N1.Z})
        End Sub

        Public Sub ModifyUnits(ByRef U As UnitConversion, ByVal DoRound As Boolean)
            ' All four plate sizes use the section factor, including Width and Height.
            T *= U.Dx : Width *= U.Dx : Height *= U.Dx : Weld *= U.Dx
            ' N1, N2 and every outline point get the same length factor, so the outline stays
            ' aligned with its end points.
            For Each N As MOD_RC_Slab.Node3D In {N1, N2}.Concat(Path)
                N.X *= U.L : N.Y *= U.L : N.Z *= U.L
            Next
            If DoRound Then
                ' Thickness and weld keep two decimals more than rDx, while width and height keep
                ' one more.
                T = Math.Round(T, U.rDx + 2) : Width = Math.Round(Width, U.rDx + 1) : Height = Math.Round(Height, U.rDx + 1) : Weld = Math.Round(Weld, U.rDx + 2)
            End If
        End Sub

        Public Function Clone() As SteelStiffener
            Dim S As SteelStiffener = DirectCast(MemberwiseClone(), SteelStiffener)
            ' The end points and the path are copied separately so the clone shares no node
            ' objects with the original.
            S.N1 = N1.Clone() : S.N2 = N2.Clone()
            S.Path = ClonePath(Path)
            Return S
        End Function

        Public Shared Function CloneList(ByRef L As List(Of SteelStiffener)) As List(Of SteelStiffener)
            Dim R As New List(Of SteelStiffener)
            If L IsNot Nothing Then
                For Each S As SteelStiffener In L
                    R.Add(S.Clone())
                Next
            End If
            Return R
        End Function

        Public Shared Sub WriteList(ByRef w As XmlWriter, ByRef L As List(Of SteelStiffener), ByVal GENNAME As String, ByVal ID As String)
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            If L IsNot Nothing Then
                For Each S As SteelStiffener In L
                    w.WriteStartElement("Stiffener")
                    XmlWriteFields(w, S)
                    ' N1 and N2 are written as a two-point path named N, which ReadList splits
                    ' back into the two points.
                    WritePath(w, "N", New List(Of MOD_RC_Slab.Node3D) From {S.N1, S.N2})
                    WritePath(w, "Path", S.Path)
                    w.WriteEndElement()
                Next
            End If
            w.WriteEndElement()
        End Sub

        ''' <summary>
        ''' Uses the same layout as Weld.ReadList: L is cleared or created, and non-element nodes
        ''' are skipped.
        ''' </summary>
        Public Shared Sub ReadList(ByRef nodes As XmlNodeList, ByRef L As List(Of SteelStiffener))
            If L Is Nothing Then L = New List(Of SteelStiffener)
            L.Clear()
            If nodes Is Nothing Then Exit Sub
            For Each n As XmlNode In nodes
                If n.NodeType <> XmlNodeType.Element Then Continue For
                Dim S As New SteelStiffener
                XmlReadFields(n.ChildNodes, S)
                For Each c As XmlNode In n.ChildNodes
                    If c.LocalName = "Path" Then S.Path = ReadPath(c)
                    If c.LocalName = "N" Then
                        Dim P As List(Of MOD_RC_Slab.Node3D) = ReadPath(c)
                        ' A short N element leaves the missing end at a fresh default node, and
                        ' points beyond the second are ignored.
                        If P.Count > 0 Then S.N1 = P(0)
                        If P.Count > 1 Then S.N2 = P(1)
                    End If
                Next
                L.Add(S)
            Next
        End Sub
    End Class

    ''' <summary>The results of a steel connection check in one stage.</summary>
    Public Class SteelConnectionResults
        ''' <summary>Design loads at the connection and the load factor applied.</summary>
        Public P_axial As Double
        Public F_Normal As Double
        Public Vx As Double
        Public Vy As Double
        Public Myy As Double
        ''' <summary>
        ''' Defaults to 1.0, so loads are taken unfactored unless it is set.
        ''' </summary>
        Public FS_LOADS As Double = 1.0#
        ''' <summary>Weld group: length, section moduli, stress, its maximum and ratio, minimum size.</summary>
        Public WeldsLength As Double
        Public Sxwelds As Double
        Public Sywelds As Double
        Public WeldsStress As Double
        Public WeldsStressMax As Double
        Public WeldsStressRatio As Double
        Public TweldsMin As Double
        ''' <summary>Stub (connector) checks.</summary>
        Public Stub_AxialMemberStrength As Double
        Public Stub_AxialMemberStressCheck As Double
        Public Stub_AxialShearStrength As Double
        Public Stub_AxialShearStrengthCheck As Double
        Public Stub_WeldResistanceProvided As Double
        Public Stub_WeldResistanceStressCheck As Double
        Public HasBasePlateResults As Boolean
        ''' <summary>
        ''' The nested result objects exist from construction, so ReadXML can fill them in place
        ''' without checking for Nothing.
        ''' </summary>
        Public BasePlateRes As New BasePlateResults
        Public StiffSummary As New StiffenerSummary
        Public StiffStageSummary As New StiffenerStageSummary
        Public STIFFEQ As New List(Of StiffenerEquation)

        ''' <summary>The base plate weld check.</summary>
        Public Class BasePlateResults
            Public WeldStress As Double
            Public WeldStressRatio As Double
        End Class

        ''' <summary>Whether stiffeners are needed (1 yes, 0 no, -1 not applicable) and whether the provided ones pass.</summary>
        Public Class StiffenerSummary
            Public StiffenersRequired As Integer
            Public OK As Boolean = True
        End Class

        ''' <summary>The governing stiffener of the stage: size, weld and check ratios.</summary>
        Public Class StiffenerStageSummary
            Public Hstiff As Double
            Public Tstiff As Double
            Public Twelds As Double
            Public StressCheck As Double
            Public StressCheckPlates As Double
        End Class

        ''' <summary>One limit state of the flange and web local checks (yielding, crippling ...).</summary>
        Public Class StiffenerEquation
            Public EquationName As String
            Public ResistanceProvided As Double
            Public StiffenerForceReqT As Double
            Public StiffenerForceReqC As Double
            Public StiffenersRequired As Integer
        End Class

        ''' <summary>Writes the results as element GENNAME (the reader looks for it by that name).</summary>
        Public Sub WriteToXML(ByRef w As XmlWriter, ByVal ID As String, ByVal GENNAME As String)
            ' Scalar fields come first, then the three nested objects, then STIFFEQ. ReadXML looks
            ' up each nested element by these same names.
            w.WriteStartElement(GENNAME)
            w.WriteAttributeString("ID", ID)
            XmlWriteFields(w, Me)
            WriteObject(w, "BasePlateRes", BasePlateRes)
            WriteObject(w, "StiffSummary", StiffSummary)
            WriteObject(w, "StiffStageSummary", StiffStageSummary)
            ' The STIFFEQ element is written even when the list is empty, so a read-back clears
            ' any stale equations.
            w.WriteStartElement("STIFFEQ")
            For Each E As StiffenerEquation In STIFFEQ
                WriteObject(w, "EQ", E)
            Next
            w.WriteEndElement()
            w.WriteEndElement()
        End Sub

        Private Shared Sub WriteObject(ByRef w As XmlWriter, ByVal Name As String, ByVal O As Object)
            w.WriteStartElement(Name)
            XmlWriteFields(w, O)
            w.WriteEndElement()
        End Sub

        ''' <summary>
        ''' nodes are the children of the GENNAME element, and Me's own fields are read from them
        ''' first. STIFFEQ is cleared and rebuilt only when a STIFFEQ element is present, so a file
        ''' without one keeps the current equations.
        ''' </summary>
        Public Sub ReadXML(ByRef nodes As XmlNodeList)
            XmlReadFields(nodes, Me)
            For Each n As XmlNode In nodes
                Select Case n.LocalName
                    Case "BasePlateRes" : XmlReadFields(n.ChildNodes, BasePlateRes)
                    Case "StiffSummary" : XmlReadFields(n.ChildNodes, StiffSummary)
                    Case "StiffStageSummary" : XmlReadFields(n.ChildNodes, StiffStageSummary)
                    Case "STIFFEQ"
                        STIFFEQ.Clear()
                        For Each e As XmlNode In n.ChildNodes
                            ' Skips whitespace and comment nodes, so each EQ element adds exactly
                            ' one equation.
                            If e.NodeType <> XmlNodeType.Element Then Continue For
                            Dim Q As New StiffenerEquation
                            XmlReadFields(e.ChildNodes, Q)
                            STIFFEQ.Add(Q)
                        Next
                End Select
            Next
        End Sub
    End Class

    ''' <summary>Writes the points of a path as element Name holding P elements with X, Y, Z.</summary>
    Friend Sub WritePath(ByRef w As XmlWriter, ByVal Name As String, ByRef Path As List(Of MOD_RC_Slab.Node3D))
        ' The "R" format with the invariant culture writes each coordinate so it parses back to
        ' the same Double, with a period decimal separator under any locale.
        Dim IC As Globalization.CultureInfo = Globalization.CultureInfo.InvariantCulture
        w.WriteStartElement(Name)
        ' A Nothing path still writes an empty element, which reads back as an empty list.
        If Path IsNot Nothing Then
            For Each N As MOD_RC_Slab.Node3D In Path
                w.WriteStartElement("P")
                w.WriteAttributeString("X", N.X.ToString("R", IC))
                w.WriteAttributeString("Y", N.Y.ToString("R", IC))
                w.WriteAttributeString("Z", N.Z.ToString("R", IC))
                w.WriteEndElement()
            Next
        End If
        w.WriteEndElement()
    End Sub

    ''' <summary>
    ''' Every element child with attributes becomes a point whatever its name. The order of children
    ''' gives the order of points.
    ''' </summary>
    Friend Function ReadPath(ByVal node As XmlNode) As List(Of MOD_RC_Slab.Node3D)
        Dim L As New List(Of MOD_RC_Slab.Node3D)
        For Each p As XmlNode In node.ChildNodes
            If p.NodeType <> XmlNodeType.Element OrElse p.Attributes Is Nothing Then Continue For
            L.Add(New MOD_RC_Slab.Node3D With {.X = AttrValue(p, "X"), .Y = AttrValue(p, "Y"), .Z = AttrValue(p, "Z")})
        Next
        Return L
    End Function

    Private Function AttrValue(ByVal p As XmlNode, ByVal Name As String) As Double
        Dim A As XmlAttribute = p.Attributes(Name)
        Dim V As Double
        ' A missing or unparseable attribute yields 0, since V starts at 0 and TryParse leaves it
        ' at 0 on failure. NumberStyles.Float accepts exponents, so "1E-05" parses.
        If A IsNot Nothing Then Double.TryParse(A.Value, Globalization.NumberStyles.Float, Globalization.CultureInfo.InvariantCulture, V)
        Return V
    End Function

    ''' <summary>
    ''' A Nothing path gives an empty list. Each node is cloned, so the new list shares no points
    ''' with the old one.
    ''' </summary>
    Friend Function ClonePath(ByRef Path As List(Of MOD_RC_Slab.Node3D)) As List(Of MOD_RC_Slab.Node3D)
        Dim L As New List(Of MOD_RC_Slab.Node3D)
        If Path IsNot Nothing Then
            For Each N As MOD_RC_Slab.Node3D In Path
                L.Add(N.Clone())
            Next
        End If
        Return L
    End Function

End Module
