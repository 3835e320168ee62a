''' <summary>
''' Holds a braced line as a polyline profile in its own frame and places it in plan, splits it, and
''' integrates support loads on it. Each point in PT is stored with X as distance from the line's
''' start and Z as elevation. SetFromTwoNodes or SetPTdrawCoordinatesFromPoints fill PTdraw, which
''' is PT moved to the first node and rotated to the plan direction, and set PTref to that first
''' node. WaleLoadingPatternClass ranges along the line tie lengths to a support (DSindex, SPindex)
''' in a DesignSection array. Length lookups, support matching and load integration all go through
''' those ranges. The state is saved to delimited text or XML, and each reader expects its own
''' writer's layout.
''' </summary>
Module MOD_BracingLine3D
    Public Class BracingLine3D
        Public Name As String
        Public Tag As String
        ''' <summary>
        ''' Local profile points with X measured along the line from 0 and Z as elevation; the
        ''' length and elevation lookups below need at least one point, since they read PT(0)
        ''' directly.
        ''' </summary>
        Public PT As List(Of NODE) = New List(Of NODE) 'MOD_Draw2DPlan
        Public Property LoadingPatterns As List(Of WaleLoadingPatternClass) = New List(Of WaleLoadingPatternClass)
        Public POS As Integer = 1
        Public PTdraw As List(Of NODE) = New List(Of NODE)
        ''' <summary>
        ''' First plan node used as the origin when the line is placed. The relative branch of
        ''' FindRealNodeCoordinates adds it back after rotating.
        ''' </summary>
        Public PTref As NODE = New NODE
        ''' <summary>
        ''' Each loading pattern is copied into a new object through its own CopyTo, so B2 does not
        ''' share pattern objects with this line. PT and PTdraw are refilled with AddRange, and
        ''' PTref is copied with Copy_Node3D. Passing Nothing creates B2.
        ''' </summary>
        Public Sub CopyTo(ByRef B2 As BracingLine3D, Optional ByVal DoNotCopyNameAndTag As Boolean = False)
            If B2 Is Nothing Then B2 = New BracingLine3D
            If DoNotCopyNameAndTag = False Then B2.Name = Name : B2.Tag = Tag
            B2.PT.Clear()
            B2.PT.AddRange(PT)
            B2.POS = POS
            B2.PTdraw.Clear() : B2.PTdraw.AddRange(PTdraw)
            B2.LoadingPatterns.Clear()
            For I = 0 To LoadingPatterns.Count - 1
                Dim W As New WaleLoadingPatternClass
                LoadingPatterns(I).CopyTo(W)
                B2.LoadingPatterns.Add(W)
            Next
            Copy_Node3D(PTref, B2.PTref)
        End Sub
        ''' <summary>
        ''' The tag is "BraceLine3_" followed by the counter, e.g. nextItemN = 7 gives
        ''' "BraceLine3_7", and the caller's counter becomes 8 unless DoNotIncrease is set.
        ''' </summary>
        Public Sub SetTag(ByRef nextItemN As Integer, Optional ByVal DoNotIncrease As Boolean = False)
            Tag = "BraceLine3_" & nextItemN
            If DoNotIncrease = False Then nextItemN = nextItemN + 1
        End Sub
        ''' <summary>
        ''' Builds a straight two-point profile whose length Lx is the plan (X-Y) distance between
        ''' the nodes. For example, (0,0) to (3,4) gives points (0,0,ELEV) and (5,0,ELEV). PT must
        ''' be filled before SetPTdrawCoordinatesFromPoints, which places these points in plan.
        ''' </summary>
        Public Sub SetFromTwoNodes(ByRef NN1 As NODE, ByRef NN2 As NODE, ByRef ELEV As Double)
            Dim Lx As Double = Math.Sqrt((NN1.X - NN2.X) ^ 2 + (NN1.Y - NN2.Y) ^ 2)
            PT.Clear()
            Dim NODEX As New NODE With {.X = 0, .Y = 0, .Z = ELEV}
            Dim NODE2 As New NODE With {.X = Lx, .Y = 0, .Z = ELEV}
            PT.Add(NODEX)
            PT.Add(NODE2)
            SetPTdrawCoordinatesFromPoints(NN1, NN2)
            Copy_Node3D(NN1, PTref)
        End Sub
        ''' <summary>
        ''' Replaces all patterns with one range from 0 to the plan length between the nodes. A
        ''' negative SPindex leaves the line with no patterns, so later lookups by x find nothing.
        ''' </summary>
        Public Sub SetWaleLoadingPatternFromOne(ByRef DSindex As Integer, ByRef SPindex As Integer, ByRef NN1 As NODE, ByRef NN2 As NODE, Optional ByVal ApplyToFullLength As Boolean = False)
            LoadingPatterns.Clear()
            If SPindex < 0 Then Exit Sub
            Dim Lx As Double = Math.Sqrt((NN1.X - NN2.X) ^ 2 + (NN1.Y - NN2.Y) ^ 2)
            Dim pattern As New WaleLoadingPatternClass With {.L1 = 0, .L2 = Lx,
                                                           .DSindex = DSindex, .SPindex = SPindex,
                                                           .ApplyToFullLength = ApplyToFullLength}
            LoadingPatterns.Add(pattern)
        End Sub
        ''' <summary>
        ''' Builds the cumulative length along the profile (xl) with AddLength, pairs it with each
        ''' point's Z, and reads the value at L through Find_Path_surfaceY_at_x. With IsRelativePos
        ''' False, L is taken in PT's X coordinate, and PT(0).X is subtracted first. Example: points
        ''' (0,0,10) and (3,0,14) give xl = {0, 5} and zz = {10, 14}.
        ''' </summary>
        Public Function GetElevationAtL(ByRef L As Double, ByVal IsRelativePos As Boolean) As Double
            ' -1 is the starting value handed to the helper.
            Dim Zout As Double = -1
            Dim ptx As Integer = PT.Count - 1
            Dim xl(ptx) As Double
            Dim zz(ptx) As Double
            Dim xstart As Double = 0
            If IsRelativePos = False Then xstart = PT(0).X
            zz(0) = PT(0).Z
            For I = 1 To ptx
                xl(I) = xl(I - 1) + AddLength(PT(I - 1), PT(I))
                zz(I) = PT(I).Z
            Next
            Dim WW As Integer
            Find_Path_surfaceY_at_x(xl, zz, L - xstart, Zout, WW)
            Return Zout
        End Function
        ''' <summary>
        ''' Same length table as GetElevationAtL, but it maps length along the profile back to the
        ''' point X values. With the example points, xl = {0, 5} pairs with xx = {0, 3}.
        ''' </summary>
        Public Function GetXAtL(ByRef L As Double) As Double
            Dim Xout As Double = -1
            Dim ptx As Integer = PT.Count - 1
            Dim xl(ptx) As Double
            Dim xx(ptx) As Double
            xx(0) = PT(0).X
            For I = 1 To ptx
                xl(I) = xl(I - 1) + AddLength(PT(I - 1), PT(I))
                xx(I) = PT(I).X
            Next
            Dim WW As Integer
            Find_Path_surfaceY_at_x(xl, xx, L, Xout, WW)
            Return Xout
        End Function
        ''' <summary>
        ''' Distance in the X-Z plane only, i.e. the sloped length of one profile segment. Y is
        ''' ignored because profile points lie in their own vertical plane.
        ''' </summary>
        Public Function AddLength(ByRef P1 As NODE, ByRef P2 As NODE) As Double
            Return Math.Sqrt((P1.X - P2.X) ^ 2 + (P1.Z - P2.Z) ^ 2)
        End Function
        ''' <summary>
        ''' Each profile point is shifted by NN1 and then rotated about NN1 by the angle of NN1→NN2
        ''' from the X axis. A point at X = 5 therefore lands 5 units from NN1 along the NN1→NN2
        ''' direction.
        ''' </summary>
        Public Sub SetPTdrawCoordinatesFromPoints(ByRef NN1 As NODE, ByRef NN2 As NODE)
            PTdraw.Clear()
            Dim lineAngle As Double = FindAnglefromX(NN1, NN2)
            For I = 0 To PT.Count - 1
                Dim PND As NODE = PT(I)
                PND.X += NN1.X
                PND.Y += NN1.Y
                Rotate_Coordinates(PND.X, PND.Y, NN1.X, NN1.Y, lineAngle)
                PTdraw.Add(PND)
            Next
            Copy_Node3D(NN1, PTref)
        End Sub
        ''' <summary>
        ''' Converts a length along the profile into a plan position using explicit end nodes. X
        ''' comes from GetXAtL and Z from the relative elevation lookup, then the point is moved to
        ''' NN1 and rotated about it like the points in SetPTdrawCoordinatesFromPoints.
        ''' </summary>
        Public Function FindRealNodeCoordinates(ByRef L As Double, ByRef NN1 As NODE, ByRef NN2 As NODE) As NODE
            Dim PTOUT As New NODE
            Dim lineAngle As Double = FindAnglefromX(NN1, NN2)
            PTOUT.X = GetXAtL(L)
            PTOUT.Z = GetElevationAtL(L, True)
            PTOUT.X += NN1.X : PTOUT.Y += NN1.Y
            Rotate_Coordinates(PTOUT.X, PTOUT.Y, NN1.X, NN1.Y, lineAngle)
            Return PTOUT
        End Function
        ''' <summary>
        ''' Uses the stored placement instead of explicit nodes, so PTdraw must hold at least one
        ''' point. The angle comes from its first and last points, and the point is rotated about
        ''' the origin before being translated.
        ''' </summary>
        Public Function FindRealNodeCoordinates(ByRef L As Double, Optional ByVal IsRelative As Boolean = True) As NODE
            Dim PTOUT As New NODE
            Dim lineAngle As Double = FindAnglefromX(PTdraw(0), PTdraw(PTdraw.Count - 1))
            ' In absolute mode L is already an X coordinate and is used as is. In relative mode it
            ' is a length along the profile that must be turned into X.
            If IsRelative = False Then PTOUT.X = L Else PTOUT.X = GetXAtL(L)
            PTOUT.Z = GetElevationAtL(L, IsRelative)
            Rotate_Coordinates(PTOUT.X, PTOUT.Y, 0, 0, lineAngle)
            ' Absolute positions are anchored at the first drawn point, relative ones at PTref.
            If IsRelative = False Then PTOUT.X += PTdraw(0).X : PTOUT.Y += PTdraw(0).Y _
            Else PTOUT.X += PTref.X : PTOUT.Y += PTref.Y
            Return PTOUT
        End Function
        ''' <summary>
        ''' Text layout: Name, Tag and POS on separate lines, then the PT and PTdraw lists, then the
        ''' last pattern index followed by each pattern. Counts are written as last index, so an
        ''' empty list is written as -1. FromString reads the same fields in this order.
        ''' </summary>
        Public Function ToString(ByRef DIVS As String, ByRef MyVER As Double) As String
            Dim out As String = Name & vbCrLf
            out = out & Tag & vbCrLf
            out = out & POS & vbCrLf
            out = out & NodeListToString(PT, DIVS)
            out = out & NodeListToString(PTdraw, DIVS)
            Dim ptx As Integer = LoadingPatterns.Count - 1
            out = out & ptx & vbCrLf
            If ptx >= 0 Then
                For I = 0 To ptx
                    out = out & LoadingPatterns(I).ToString(DIVS, MyVER)
                Next
            End If
            Return out
        End Function
        ''' <summary>
        ''' n is the read position in e and is passed on to every field reader in turn, so the read
        ''' order must match ToString exactly. Each list is cleared before it is refilled.
        ''' </summary>
        Public Sub FromString(ByRef e As String, ByRef MyVER As Double, ByRef DIVS As String, ByRef n As Integer)
            Name = GetTextToCharNew(e, n, vbCr)
            Tag = GetTextToCharNew(e, n, vbCr)
            POS = GetTextToCharNew(e, n, vbCr)
            NodeListFromString(e, n, PT, DIVS)
            NodeListFromString(e, n, PTdraw, DIVS)
            Dim ptx As Integer = GetTextToCharNew(e, n, vbCr)
            LoadingPatterns.Clear()
            If ptx >= 0 Then
                For I = 0 To ptx
                    Dim pattern As New WaleLoadingPatternClass
                    pattern.FromString(e, n, MyVER, DIVS)
                    LoadingPatterns.Add(pattern)
                Next
            End If
        End Sub
        ''' <summary>
        ''' Writes the last index, then one "X DIVS Y DIVS Z" line per node. For example, two nodes
        ''' give "1" followed by two coordinate lines, and an empty list gives only "-1".
        ''' </summary>
        Public Function NodeListToString(ByRef P As List(Of NODE), ByRef DIVS As String) As String
            Dim ptx As Integer = P.Count - 1
            Dim out As String = ptx & vbCrLf
            If ptx >= 0 Then
                For I = 0 To ptx
                    out = out & P(I).X & DIVS & P(I).Y & DIVS & P(I).Z & vbCrLf
                Next
            End If
            Return out
        End Function
        ''' <summary>
        ''' Reads the header index and then that many plus one node lines. A header of -1 leaves P
        ''' empty.
        ''' </summary>
        Public Sub NodeListFromString(ByRef e As String, ByRef n As Integer, ByRef P As List(Of NODE), ByRef DIVS As String)
            Dim ptx As Integer = GetTextToCharNew(e, n, vbCr)
            P.Clear()
            If ptx >= 0 Then
                For I = 0 To ptx
                    Dim PND As New NODE
                    PND.X = GetTextToCharNew(e, n, DIVS)
                    PND.Y = GetTextToCharNew(e, n, DIVS)
                    PND.Z = GetTextToCharNew(e, n, vbCr)
                    P.Add(PND)
                Next
            End If
        End Sub
        ''' <summary>
        ''' Total load is the sum of each pattern's own integration over startL to endL. With no
        ''' patterns the result is 0.
        ''' </summary>
        Public Function IntegrateLoad(ByRef DS() As DesignSection, ByRef MyN As Integer, startL As Double, endL As Double) As Double
            Dim Psum As Double : Dim I As Integer
            If LoadingPatterns.Count > 0 Then
                For I = 0 To LoadingPatterns.Count - 1
                    Psum += LoadingPatterns(I).IntegrateLoad(DS, MyN, startL, endL)
                Next

            End If
            Return Psum
        End Function
        Public Function AngleFromX(Optional ByVal BaseAngle As Double = 0) As Double  'epistefi th gwnia apo to aksona x, ths pleuras h opoia sxediastike.
            Dim OutAngle As Double = BaseAngle
            If PTdraw.Count > 1 Then
                OutAngle = FindAnglefromX(PTdraw(0), PTdraw(PTdraw.Count - 1))
            End If
            Return OutAngle
        End Function
        ''' <summary>
        ''' Cuts the line at length Ls and returns two new lines: index 0 holds the part up to Ls,
        ''' and index 1 holds the rest, re-based so that Ls becomes 0. Name, Tag, PTdraw and PTref
        ''' of the pieces keep their defaults.
        ''' </summary>
        Public Function SplitBracingLine(ByRef Ls As Double) As List(Of BracingLine3D)
            Dim OUT As New List(Of BracingLine3D)
            Dim NPL1 As New BracingLine3D
            'Find node at ls
            Dim NNN As New NODE
            ' The second piece starts with a point carrying the elevation at the cut. Only points
            ' lying beyond Ls are then appended, each shifted back by Ls.
            NNN.Z = GetElevationAtL(Ls, True)
            NPL1.PT.Add(NNN)
            For I = 0 To PT.Count - 1
                If PT(I).X > Ls Then
                    Copy_Node3D(PT(I), NNN)
                    NNN.X += -Ls
                    NPL1.PT.Add(NNN)
                End If
            Next
            ' Full-length patterns go to both pieces unchanged. A ranged pattern reaches the
            ' second piece only if it ends past Ls, shifted by -Ls and clamped at 0. Example with
            ' Ls = 5: range 2..8 becomes 0..3, and range 6..8 becomes 1..3.
            For I = 0 To LoadingPatterns.Count - 1
                If LoadingPatterns(I).ApplyToFullLength Then
                    Dim WL1 As New WaleLoadingPatternClass
                    LoadingPatterns(I).CopyTo(WL1)
                    NPL1.LoadingPatterns.Add(WL1)
                Else
                    If LoadingPatterns(I).L2 > Ls Then
                        Dim WL1 As New WaleLoadingPatternClass
                        LoadingPatterns(I).CopyTo(WL1)
                        WL1.L2 += -Ls
                        WL1.L1 += -Ls
                        WL1.L1 = Math.Max(WL1.L1, 0)
                        NPL1.LoadingPatterns.Add(WL1)
                    End If
                End If
            Next
            Dim NPL2 As New BracingLine3D
            For I = 0 To PT.Count - 1
                If PT(I).X <= Ls Then
                    Copy_Node3D(PT(I), NNN)
                    NPL2.PT.Add(NNN)
                End If
            Next
            ' If no original point falls exactly at Ls, the first piece is closed with a point at
            ' X = Ls and the cut elevation, so it reaches the cut.
            If NPL2.PT.Count > 0 Then
                If NPL2.PT(NPL2.PT.Count - 1).X < Ls Then
                    NNN.Z = GetElevationAtL(Ls, True)
                    NNN.X = Ls
                    NPL2.PT.Add(NNN)
                End If
            End If

            ' A ranged pattern reaches the first piece only if it starts before Ls, with its end
            ' capped at Ls. Example with Ls = 5: range 2..8 becomes 2..5, while 6..8 is dropped.
            For I = 0 To LoadingPatterns.Count - 1
                If LoadingPatterns(I).ApplyToFullLength Then
                    Dim WL2 As New WaleLoadingPatternClass
                    LoadingPatterns(I).CopyTo(WL2)
                    NPL2.LoadingPatterns.Add(WL2)
                Else
                    If LoadingPatterns(I).L1 < Ls Then
                        Dim WL2 As New WaleLoadingPatternClass
                        LoadingPatterns(I).CopyTo(WL2)
                        WL2.L2 = Math.Min(WL2.L2, Ls)
                        NPL2.LoadingPatterns.Add(WL2)
                    End If
                End If
            Next

            OUT.Add(NPL2)
            OUT.Add(NPL1)


            Return OUT
        End Function
        ''' <summary>
        ''' Fills the tieback outputs only when the first pattern covering x points to a support of
        ''' Type 0. Any other type, or no covering pattern (type -1), leaves all outputs as they
        ''' were.
        ''' </summary>
        Public Sub MatchTiebackSupportToDSatX(ByRef x As Double, ByRef DS() As DesignSection, ByRef Lfix As Double, ByRef Lfree As Double, ByRef TBindex As Integer, ByRef AngZ As Double)
            Dim SPtype As Integer = FindSupportTypeAtX(x, DS)
            If SPtype <> 0 Then Exit Sub
            Dim ddsindex As Integer = -1 : Dim SPindex As Integer = -1
            ddsindex = FindDSindexAtX(x, DS, SPindex)
            If ddsindex >= 0 And SPindex >= 0 Then
                Lfree = DS(ddsindex).Supports(SPindex).Lfree
                Lfix = DS(ddsindex).Supports(SPindex).Lfix
                TBindex = DS(ddsindex).Supports(SPindex).Index
                AngZ = DS(ddsindex).Supports(SPindex).Angle
                ' Folds the support angle into 0..90 degrees through the absolute cosine, rounded
                ' to two decimals. For example, 100° gives |cos| ≈ 0.1736 and becomes 80°, and
                ' -30° becomes 30°.
                Dim CosX As Double = Math.Abs(Math.Cos(AngZ * Math.PI / 180))
                AngZ = Math.Round(Math.Acos(CosX) * 180 / Math.PI, 2)
            End If
        End Sub
        ''' <summary>
        ''' For a Type 0 support at x, returns its spacing S, or -1 when no pattern at x gives valid
        ''' indexes.
        ''' </summary>
        Public Function MatchTiebackSupportSpacingToDSatX(ByRef x As Double, ByRef DS() As DesignSection) As Double
            Dim OUT As Double = -1
            Dim SPtype As Integer = FindSupportTypeAtX(x, DS)
            If SPtype <> 0 Then
            Else
                Dim ddsindex As Integer = -1 : Dim SPindex As Integer = -1
                ddsindex = FindDSindexAtX(x, DS, SPindex)
                If ddsindex >= 0 And SPindex >= 0 Then
                    OUT = DS(ddsindex).Supports(SPindex).S
                End If
                Return OUT
            End If
        End Function
        ''' <summary>
        ''' Returns the Type of the support named by the first pattern whose L1..L2 range contains
        ''' x, or -1 if none does. Only the range is tested, not ApplyToFullLength, and both indexes
        ''' must be valid in DS.
        ''' </summary>
        Public Function FindSupportTypeAtX(ByRef x As Double, ByRef DS() As DesignSection) As Integer
            Dim OUT As Integer = -1
            For I = 0 To LoadingPatterns.Count - 1
                If LoadingPatterns(I).xIsWithin(x) = True Then
                    OUT = DS(LoadingPatterns(I).DSindex).Supports(LoadingPatterns(I).SPindex).Type
                    Exit For
                End If
            Next
            Return OUT
        End Function
        ''' <summary>
        ''' Uses the same first-match rule as FindSupportTypeAtX. SPindex is reset to -1 first, so a
        ''' miss returns -1 for both values.
        ''' </summary>
        Public Function FindDSindexAtX(ByRef x As Double, ByRef DS() As DesignSection, ByRef SPindex As Integer) As Integer
            Dim OUT As Integer = -1 : SPindex = -1
            For I = 0 To LoadingPatterns.Count - 1
                If LoadingPatterns(I).xIsWithin(x) = True Then
                    OUT = LoadingPatterns(I).DSindex
                    SPindex = LoadingPatterns(I).SPindex
                    Exit For
                End If
            Next
            Return OUT
        End Function
        ''' <summary>
        ''' Writes a wrapper element with the given ID, then one "BracingLine3D" child per line
        ''' whose ID is its position in the list, starting at 0.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef wn As Xml.XmlWriter, ByRef GENNAME As String, ByRef ID As String, ByRef v As List(Of BracingLine3D))
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", ID)
            Dim I As Integer = -1
            For Each P In v
                I = I + 1
                P.WriteToXML(wn, "BracingLine3D", I)
            Next
            wn.WriteEndElement()
        End Sub
        ''' <summary>
        ''' The list is cleared first, and child nodes with any other name are skipped.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wn As Xml.XmlNodeList, ByRef v As List(Of BracingLine3D))
            If v Is Nothing Then v = New List(Of BracingLine3D)
            v.Clear()
            For Each xNode As Xml.XmlNode In wn
                Select Case xNode.LocalName
                    Case "BracingLine3D"
                        Dim NewRecord As New BracingLine3D
                        NewRecord.ReadXML(xNode.ChildNodes)
                        v.Add(NewRecord)
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Unlike the text form, the XML form also stores PTref.
        ''' </summary>
        Public Sub WriteToXML(ByRef wn As Xml.XmlWriter, ByRef GENNAME As String, ByRef ID As String)
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", ID)
            wn.WriteElementString("Name", Name)
            wn.WriteElementString("Tag", Tag)
            WriteNode3toXMLlist(wn, PT, "PT", "list")
            WriteNode3toXMLlist(wn, PTdraw, "PTdraw", "list")
            wn.WriteElementString("POS", POS)
            WaleLoadingPatternClass.WriteXMLlist(wn, "LoadingPatterns", LoadingPatterns)
            WriteNode3ToXML(wn, PTref, "PTref", "Node")
            wn.WriteEndElement()

        End Sub
        ''' <summary>
        ''' Fields are matched by element name, so their order does not matter. A missing element
        ''' leaves the current value in place.
        ''' </summary>
        Public Sub ReadXML(ByRef wn1 As Xml.XmlNodeList)
            For Each xNode As Xml.XmlNode In wn1
                Select Case xNode.LocalName
                    Case "Name"
                        Name = xNode.InnerText
                    Case "Tag"
                        Tag = (xNode.InnerText)
                    Case "PT"
                        ReadNode3toXMLlist(xNode.ChildNodes, PT)
                    Case "PTdraw"
                        ReadNode3toXMLlist(xNode.ChildNodes, PTdraw)
                    Case "POS"
                        POS = (xNode.InnerText)
                    Case "LoadingPatterns"
                        WaleLoadingPatternClass.ReadXMLlist(xNode.ChildNodes, LoadingPatterns)
                    Case "PTref"
                        ReadNodeFromXML(xNode, PTref)
                End Select

            Next
        End Sub
        ''' <summary>
        ''' Returns the first line with an equal Tag. It returns Nothing when there is no match or
        ''' the list itself is Nothing.
        ''' </summary>
        Public Shared Function ReturnFromTag(ByRef LL As List(Of BracingLine3D), ByRef TagToMatch As String) As BracingLine3D
            If LL Is Nothing Then Return Nothing
            For Each n In LL
                If n.Tag = TagToMatch Then Return n
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' PTref is shifted before the empty check, but an empty PT skips the PTdraw shift as well.
        ''' </summary>
        Public Sub MovePointElevations(ByRef DZ As Double)
            MoveNodeZ(PTref, DZ)
            If PT.Count = 0 Then Exit Sub
            For I = 0 To PT.Count - 1
                MoveNodeZ(PT(I), DZ)
            Next
            For I = 0 To PTdraw.Count - 1
                MoveNodeZ(PTdraw(I), DZ)
            Next
        End Sub
    End Class
    ''' <summary>
    ''' One loaded range on a line: L1..L2 along the line, tied to support SPindex of design section
    ''' DSindex. With ApplyToFullLength set, integration ignores the range, although xIsWithin still
    ''' tests it.
    ''' </summary>
    Public Class WaleLoadingPatternClass
        Public DSindex As Integer
        Public SPindex As Integer
        Public L1, L2 As Double
        Public ApplyToFullLength As Boolean
        Public Sub CopyTo(ByRef w As WaleLoadingPatternClass)
            If w Is Nothing Then w = New WaleLoadingPatternClass
            w.DSindex = DSindex
            w.SPindex = SPindex
            w.L1 = L1
            w.L2 = L2
            w.ApplyToFullLength = ApplyToFullLength
        End Sub
        ''' <summary>
        ''' The flag line is written only when MyVER is at least 17.14. FromString uses the same
        ''' threshold, and older data reads the flag as False.
        ''' </summary>
        Public Function ToString(ByRef DIVS As String, ByRef MyVER As Double) As String
            Dim S As String = DSindex & DIVS & SPindex & DIVS & L1 & DIVS & L2 & vbCrLf
            If MyVER >= 17.14 Then S = S & ApplyToFullLength & vbCrLf
            Return S
        End Function
        Public Sub FromString(ByRef e As String, ByRef n As Integer, ByRef MyVER As Double, ByRef DIVS As String)
            DSindex = GetTextToCharNew(e, n, DIVS)
            SPindex = GetTextToCharNew(e, n, DIVS)
            L1 = GetTextToCharNew(e, n, DIVS)
            L2 = GetTextToCharNew(e, n, vbCr)
            ApplyToFullLength = False
            If MyVER >= 17.14 Then ApplyToFullLength = GetTextToCharNew(e, n, vbCr)
        End Sub
        ''' <summary>
        ''' Clips the requested span to L1..L2 (unless full length) and returns the clipped length
        ''' times |Fx × cos(Angle) / S| of the support at index WW. Example: span 10..0 is swapped
        ''' to 0..10 and clipped to 2..6, so Lx = 4. With Fx = 100, Angle = 60 and S = 2, that gives
        ''' 25 × 4 = 100.
        ''' </summary>
        Public Function IntegrateLoad(ByRef DS() As DesignSection, ByRef MyN As Integer, startL As Double, endL As Double) As Double
            Dim cs As Double
            Dim startx As Double = startL : Dim endx As Double = endL
            If endx < startx Then SwapValues(endx, startx)
            If ApplyToFullLength = False Then
                endx = Math.Min(endx, L2)
                startx = Math.Max(startx, L1)
            End If
            Dim Lx As Double = Math.Max(endx - startx, 0)
            If Lx = 0 Then Return 0
            ' With no supports in the section the result stays 0. Otherwise SPindex is clamped to
            ' the last support, and this change is stored in the field.
            If DS(DSindex).Supports.Count <> 0 Then
                SPindex = Math.Min(SPindex, DS(DSindex).Supports.Count - 1)
                ' MyN is clamped to the upper bound of IsActive, and an inactive support at that
                ' index contributes 0.
                Dim WW As Integer = Math.Min(MyN, DS(DSindex).Supports(SPindex).IsActive.GetUpperBound(0))
                If DS(DSindex).Supports(SPindex).IsActive(WW) = False Then Return 0
                cs = DS(DSindex).Supports(SPindex).Fx(WW)
                cs *= Math.Cos(DS(DSindex).Supports(SPindex).Angle * Math.PI / 180)
                cs = Math.Abs(cs / DS(DSindex).Supports(SPindex).S) * Lx
            End If
            Return cs
        End Function
        ''' <summary>
        ''' Inclusive at both ends, so x = L1 or x = L2 counts as inside.
        ''' </summary>
        Public Function xIsWithin(ByVal x As Double) As Boolean
            Return (x >= L1 And x <= L2)
        End Function
        ''' <summary>
        ''' The wrapper ID is always "list". A Nothing list still writes an empty wrapper element.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef wn As Xml.XmlWriter, ByRef GENNAME As String, ByRef v As List(Of WaleLoadingPatternClass))
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", "list")
            If v Is Nothing = False Then
                Dim I As Integer = -1
                For Each P In v
                    I = I + 1
                    P.WriteToXML(wn, "WaleLoadingPatternClass", I)
                Next
            End If
            wn.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Each child creates a record, but only ones named "WaleLoadingPatternClass" are read and
        ''' kept.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wn As Xml.XmlNodeList, ByRef v As List(Of WaleLoadingPatternClass))
            If v Is Nothing Then v = New List(Of WaleLoadingPatternClass)
            v.Clear()
            For Each xNode As Xml.XmlNode In wn
                Dim NewRecord As New WaleLoadingPatternClass
                Select Case xNode.LocalName
                    Case "WaleLoadingPatternClass"
                        NewRecord.ReadXML(xNode.ChildNodes)
                        v.Add(NewRecord)
                End Select
            Next
        End Sub
        Public Sub WriteToXML(ByRef wn As Xml.XmlWriter, ByRef GENNAME As String, ByRef ID As String)
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", ID)
            wn.WriteElementString("DSindex", DSindex)
            wn.WriteElementString("SPindex", SPindex)
            wn.WriteElementString("L1", L1)
            wn.WriteElementString("L2", L2)
            wn.WriteElementString("ApplyToFullLength", ApplyToFullLength)
            wn.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Numeric fields are converted straight from the element text. ApplyToFullLength changes
        ''' only when the text parses as a Boolean, otherwise it keeps its previous value.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As Xml.XmlNodeList)
            For Each xNode As Xml.XmlNode In wn
                Select Case xNode.LocalName
                    Case "DSindex"
                        DSindex = (xNode.InnerText)
                    Case "SPindex"
                        SPindex = (xNode.InnerText)
                    Case "L1"
                        L1 = (xNode.InnerText)
                    Case "L2"
                        L2 = (xNode.InnerText)
                    Case "ApplyToFullLength"
                        Dim AF As Boolean
                        If Boolean.TryParse(xNode.InnerText, AF) Then ApplyToFullLength = AF
                End Select
            Next
        End Sub
    End Class
End Module
