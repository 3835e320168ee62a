''' <summary>Deep foundation piles (helical or driven / drilled) of footings, abutments and support elements.</summary>
Module MOD_PILE_DEEPFND

    ''' <summary>The project's non-helical pile sections (the sections of the global project).</summary>
    Public ReadOnly Property NonHelicalSections As List(Of Object)
        Get
            ' The property hands back the global project's list object itself, so items added to
            ' or changed in that list are seen through here on the next read.
            Return MOD_3D_Project.Project3D.NonHelicalSections
        End Get
    End Property

    ''' <summary>Helical_Pile.Type: 1 a single straight (discrete) pile.</summary>
    Public Enum PileType
        ''' <summary>
        ''' Helical_Pile.Type starts at 1, which is this value, so a new pile is a single straight
        ''' pile unless something sets it otherwise.
        ''' </summary>
        Discrete = 1
    End Enum

    ''' <summary>
    ''' A pile: head at (X, Y, Z), inclination Angle (degrees from the horizontal, 90 vertical), free
    ''' length Lfree and bonded / fixed length Lfix, shaft segments Li, helical (section Index into
    ''' the helical sections) or not, installation method PileInstallMethod
    ''' (MOD_PileAnalysisProfile.PileInstallationMethods), Type (1 straight pile), and per-stage
    ''' activity IsActive.
    ''' </summary>
    Public Class Helical_Pile
        Public Name As String = ""
        Public X As Double
        Public Y As Double
        Public Z As Double
        ''' <summary>
        ''' Draw and AnalyzeOneStage take the cosine and sine of this angle. At the default of 90
        ''' the cosine is 0, so the pile runs straight down from (X, Z).
        ''' </summary>
        Public Angle As Double = 90
        Public Lfree As Double
        ''' <summary>
        ''' A new pile has no segments and Lfree is 0, so GetLength returns this 10 until segments
        ''' are added.
        ''' </summary>
        Public Lfix As Double = 10
        Public Li As New List(Of MOD_Lsection.Lsection)
        Public isHelical As Boolean = True
        Public Index As Integer
        Public Type As Integer = 1
        Public PileInstallMethod As Integer
        ''' <summary>
        ''' There is one entry, for stage 0. Redim_InputDataNstages and AddStage grow the array to
        ''' the project's stages.
        ''' </summary>
        Public IsActive() As Boolean = {True}
        ''' <summary>Depths of the helix plates along the pile from its head (GeneratePlatePositions).</summary>
        Public PlateDepths As New List(Of Double)

        ''' <summary>
        ''' PlateDepths is replaced on every call. When the anchor cannot be found, the list ends
        ''' empty and the old depths are not kept.
        ''' </summary>
        Public Sub GeneratePlatePositions(ByRef HelicalAnchors() As MOD_Helical.Helical_Anchor)
            ' The helices from the tip up: the first at the tip, each next one the spacing S (in
            ' helix diameters) of the one below it higher up the pile.
            PlateDepths = New List(Of Double)
            If HelicalAnchors Is Nothing OrElse Index < 0 OrElse Index > HelicalAnchors.GetUpperBound(0) OrElse HelicalAnchors(Index) Is Nothing Then Exit Sub
            Dim H As MOD_Helical.Helical_Anchor = HelicalAnchors(Index)
            ' The conversion falls back to 1 whenever the project or its general information
            ' cannot be reached and reading them throws.
            Dim cv As Double = 1
            Try
                cv = MOD_3D_Project.Project3D.GeneralInfo.ConvDX
            Catch ex As Exception
                cv = 1
            End Try
            Dim d As Double = GetLength()
            ' The loop runs at least once, so an anchor with Nhelix 0 still gets a plate at the
            ' tip, read from Plate(0).
            For i As Integer = 0 To Math.Max(H.Nhelix, 1) - 1
                ' A helix that would lie above the pile head (negative depth) ends the list.
                ' Plates that do not fit on the pile are left out.
                If d < 0 Then Exit For
                PlateDepths.Add(d)
                Dim Pl As MOD_Helical.Helical_Plate = H.Plate(i)
                ' Take a pile 10 long with plates of S = 3 and Dh = 0.25, and cv = 1. The depths
                ' are 10, then 10 − 0.75 = 9.25, then 8.5.
                d -= Pl.S * Pl.Dh * cv
            Next
        End Sub

        ''' <summary>Length of the pile: the sum of its segments, else Lfree + Lfix.</summary>
        Public Function GetLength() As Double
            ' Segment lengths are summed as stored, with no unit conversion.
            Dim L As Double = 0
            If Li IsNot Nothing Then
                For Each S As MOD_Lsection.Lsection In Li
                    L += S.L
                Next
            End If
            ' The free plus fixed length is used both when there are no segments and when the
            ' segments add up to zero or less.
            If L <= 0 Then L = Lfree + Lfix
            Return L
        End Function

        ''' <summary>
        ''' For a helical pile the result is the anchor's pipe diameter, whatever iSeg is. Only
        ''' non-helical piles read the segment's section.
        ''' </summary>
        Public Function GetDiameterBasic(ByVal iSeg As Integer, ByRef MyI As ProjectInformation, ByRef HelicalAnchors() As MOD_Helical.Helical_Anchor, ByRef NonHelicalSections As List(Of Object)) As Double
            ' Shaft diameter of segment iSeg in section units (the helical section's pipe, or the
            ' diameter / width of the other pile section).
            If isHelical Then
                If HelicalAnchors Is Nothing OrElse Index < 0 OrElse Index > HelicalAnchors.GetUpperBound(0) OrElse HelicalAnchors(Index) Is Nothing Then Return 0
                Return HelicalAnchors(Index).Dp
            End If
            If NonHelicalSections Is Nothing OrElse Li Is Nothing OrElse Li.Count = 0 Then Return 0
            ' iSeg is clamped to the segment list: −1 reads the first segment and any index past
            ' the end reads the last one.
            Dim k As Integer = Li(Math.Max(0, Math.Min(iSeg, Li.Count - 1))).NonHelicalIndex
            If k < 0 OrElse k >= NonHelicalSections.Count OrElse NonHelicalSections(k) Is Nothing Then Return 0
            ' The names are tried in this order, so a section that has a nonzero D never reports
            ' its B.
            Return SectionValue(NonHelicalSections(k), {"D", "Dp", "Diameter", "B", "d"})
        End Function

        ''' <summary>The first of the named members that the section object has (0 when none).</summary>
        Private Shared Function SectionValue(ByVal O As Object, ByVal Names() As String) As Double
            For Each Nm As String In Names
                Try
                    ' CallByName is late-bound. A member the object lacks throws, the error is
                    ' swallowed, and the next name is tried.
                    Dim v As Object = CallByName(O, Nm, CallType.Get)
                    ' Zero and non-numeric values are skipped as well, so a section with D = 0
                    ' falls through to Dp.
                    If v IsNot Nothing AndAlso IsNumeric(v) AndAlso CDbl(v) <> 0 Then Return CDbl(v)
                Catch ex As Exception
                End Try
            Next
            Dim C As Object = Nothing
            Try
                ' When no name gives a value, the section is asked for its concrete section, which
                ' is then searched with the same names.
                C = CallByName(O, "getConcreteSection", CallType.Method)
            Catch ex As Exception
                C = Nothing
            End Try
            ' The recursion stops if getConcreteSection returns the same object, which would
            ' otherwise loop forever.
            If C IsNot Nothing AndAlso C IsNot O Then Return SectionValue(C, Names)
            Return 0
        End Function

        Public Sub getembededpilerow_Properties(ByRef EI() As Double, ByRef EA() As Double, ByRef DEPTH() As Double, ByRef Wc() As Double, ByRef Segments As List(Of MOD_Lsection.Lsection),
                                                ByRef HelicalAnchors() As MOD_Helical.Helical_Anchor, ByRef NonHelicalSections As List(Of Object), ByRef MyI As ProjectInformation, ByRef P3 As Project3D_Deep)
            ' For each segment: bending and axial stiffness (force units), the depth of its end along
            ' the pile and its shaft width (length units); Segments gets copies of the segments.
            Dim n As Integer = If(Li Is Nothing, 0, Li.Count)
            ' With no segments, each array has a single entry with zero stiffness and zero width,
            ' and the depth is the whole pile length. PileEI then falls back to its default pipe.
            If n = 0 Then
                ReDim EI(0), EA(0), DEPTH(0), Wc(0)
                DEPTH(0) = GetLength()
                Segments = New List(Of MOD_Lsection.Lsection)
                Exit Sub
            End If
            ReDim EI(n - 1), EA(n - 1), DEPTH(n - 1), Wc(n - 1)
            Segments = New List(Of MOD_Lsection.Lsection)
            Dim d As Double = 0
            For i As Integer = 0 To n - 1
                ' The depths add up: segments of 3 and 5 give depths 3 and 8.
                d += Li(i).L
                DEPTH(i) = d
                Segments.Add(Li(i).Copy())
                ' The width is converted to length units, while the stiffness formulas below
                ' divide it back by ConvDX to work in section units.
                Wc(i) = GetDiameterBasic(i, MyI, HelicalAnchors, NonHelicalSections) * MyI.ConvDX
                If isHelical AndAlso HelicalAnchors IsNot Nothing AndAlso Index >= 0 AndAlso Index <= HelicalAnchors.GetUpperBound(0) AndAlso HelicalAnchors(Index) IsNot Nothing Then
                    Dim H As MOD_Helical.Helical_Anchor = HelicalAnchors(Index)
                    ' Every segment of a helical pile gets the same anchor stiffness. EI picks up
                    ' ConvDX twice more than EA because the inertia carries two more powers of
                    ' length than the area.
                    EA(i) = H.E * H.A * MyI.ConvFY
                    EI(i) = H.E * H.I * MyI.ConvFY * MyI.ConvDX * MyI.ConvDX
                ElseIf NonHelicalSections IsNot Nothing AndAlso Li(i).NonHelicalIndex >= 0 AndAlso Li(i).NonHelicalIndex < NonHelicalSections.Count Then
                    Dim O As Object = NonHelicalSections(Li(i).NonHelicalIndex)
                    Dim E As Double = SectionValue(O, {"E", "Ec"}), A As Double = SectionValue(O, {"A", "Area"}), Ix As Double = SectionValue(O, {"I", "Ixx"})
                    ' Missing section data is filled in for a solid circle of the shaft width. For
                    ' a width of 0.6, A = 0.2827 and I = 0.00636.
                    If A = 0 AndAlso Wc(i) > 0 Then A = Math.PI * (Wc(i) / MyI.ConvDX) ^ 2 / 4
                    If Ix = 0 AndAlso Wc(i) > 0 Then Ix = Math.PI * (Wc(i) / MyI.ConvDX) ^ 4 / 64
                    EA(i) = E * A * MyI.ConvFY
                    EI(i) = E * Ix * MyI.ConvFY * MyI.ConvDX * MyI.ConvDX
                End If
            Next
        End Sub

        ''' <summary>
        ''' The array ends up with indices 0 to nStages. With OptPreserve, each new stage copies the
        ''' one before it: {True, False} grown to 4 stages gets False at indices 2 to 4. Without
        ''' OptPreserve, every entry is False.
        ''' </summary>
        Public Sub Redim_InputDataNstages(ByVal nStages As Integer, ByVal OptPreserve As Boolean)
            Dim n0 As Integer = If(IsActive Is Nothing, -1, IsActive.GetUpperBound(0))
            If OptPreserve Then
                ReDim Preserve IsActive(Math.Max(nStages, 0))
                ' Starting at 1 or later means the loop never reads index −1, even when the array
                ' was Nothing before the ReDim.
                For i As Integer = Math.Max(n0 + 1, 1) To nStages
                    IsActive(i) = IsActive(i - 1)
                Next
            Else
                ReDim IsActive(Math.Max(nStages, 0))
            End If
        End Sub

        Public Sub AddStage(ByVal iStage As Integer)
            ' Inserts a stage at iStage (at the end when past it), a copy of the stage before it.
            Dim L As New List(Of Boolean)(If(IsActive, New Boolean() {}))
            ' The position is clamped to 0 to Count, so an index past the end appends. The new
            ' entry copies the previous stage, or stage 0 when inserting at the front, or is True
            ' for an empty list.
            Dim k As Integer = Math.Max(0, Math.Min(iStage, L.Count))
            Dim v As Boolean = If(L.Count = 0, True, L(Math.Max(k - 1, 0)))
            L.Insert(k, v)
            IsActive = L.ToArray()
        End Sub

        Public Sub CopyStage(ByVal i1 As Integer, ByVal i2 As Integer)
            ' Out-of-range stage indices leave the array unchanged.
            If IsActive Is Nothing Then Exit Sub
            If i1 < 0 OrElse i2 < 0 OrElse i1 > IsActive.GetUpperBound(0) OrElse i2 > IsActive.GetUpperBound(0) Then Exit Sub
            IsActive(i2) = IsActive(i1)
        End Sub

        Public Sub DeleteStage(ByVal MyN As Integer, ByVal nST As Integer)
            ' The last remaining stage is never removed, so the array always keeps at least one
            ' entry.
            If IsActive Is Nothing OrElse MyN < 0 OrElse MyN > IsActive.GetUpperBound(0) OrElse IsActive.Length < 2 Then Exit Sub
            Dim L As New List(Of Boolean)(IsActive)
            L.RemoveAt(MyN)
            IsActive = L.ToArray()
        End Sub

        Public Sub ModifyUnits(ByRef U As ModMain.UnitConversion, ByVal DoRound As Boolean)
            ' Positions and lengths are multiplied by the length factor U.L and, when DoRound is
            ' set, rounded to U.rL decimals. Angle is not a length and is left alone.
            X *= U.L : Y *= U.L : Z *= U.L : Lfree *= U.L : Lfix *= U.L
            If DoRound Then
                X = Math.Round(X, U.rL) : Y = Math.Round(Y, U.rL) : Z = Math.Round(Z, U.rL)
                Lfree = Math.Round(Lfree, U.rL) : Lfix = Math.Round(Lfix, U.rL)
            End If
            If Li IsNot Nothing Then
                For Each S As MOD_Lsection.Lsection In Li
                    S.L *= U.L : S.dL *= U.L
                    If DoRound Then S.L = Math.Round(S.L, U.rL)
                Next
            End If
        End Sub

        ''' <summary>
        ''' The method works only on P1 and P2. P2 is ByRef, so a new pile created here reaches the
        ''' caller.
        ''' </summary>
        Public Sub CopySupport(ByRef P1 As Helical_Pile, ByRef P2 As Helical_Pile, ByVal CopyInput As Boolean, ByVal CopyStages As Boolean)
            If P1 Is Nothing Then Exit Sub
            If P2 Is Nothing Then P2 = New Helical_Pile
            If CopyInput Then
                P2.Name = P1.Name : P2.X = P1.X : P2.Y = P1.Y : P2.Z = P1.Z : P2.Angle = P1.Angle
                P2.Lfree = P1.Lfree : P2.Lfix = P1.Lfix : P2.isHelical = P1.isHelical : P2.Index = P1.Index
                P2.Type = P1.Type : P2.PileInstallMethod = P1.PileInstallMethod
                P2.Li = New List(Of MOD_Lsection.Lsection)
                ' Segments are copied with Copy, and plate depths and IsActive go into new
                ' collections, so P2 does not share these lists with P1.
                For Each S As MOD_Lsection.Lsection In P1.Li
                    P2.Li.Add(S.Copy())
                Next
                P2.PlateDepths = New List(Of Double)(P1.PlateDepths)
            End If
            If CopyStages AndAlso P1.IsActive IsNot Nothing Then P2.IsActive = CType(P1.IsActive.Clone(), Boolean())
        End Sub

        Public Sub Draw(ByRef g As Graphics, ByRef H As MOD_Helical.Helical_Anchor, ByVal MyN As Integer, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As MODgraphs.GraphSetting,
                        ByRef MyI As ProjectInformation, ByVal ShowTransparentB As Boolean, ByVal TranLevel As Integer, ByVal ShowStressCheckB As Boolean, ByVal ResultOptionB As Boolean, ByRef MyFont As Font)
            ' A pile inactive in stage MyN is drawn only in transparent mode. A stage index
            ' outside IsActive still draws the pile.
            If IsActive IsNot Nothing AndAlso MyN >= 0 AndAlso MyN <= IsActive.GetUpperBound(0) AndAlso Not IsActive(MyN) AndAlso Not ShowTransparentB Then Exit Sub
            Dim L As Double = GetLength()
            Dim a As Double = Angle * Math.PI / 180
            ' This is the far end of the pile, going down from the head. With Angle 90 and L 10
            ' the end is (X, Z − 10).
            Dim x2 As Double = X + L * Math.Cos(a), z2 As Double = Z - L * Math.Sin(a)
            Dim X0 As Integer = Xo, Y0 As Integer = Yo, Xm As Double = MyG.Xmin, Ym As Double = MyG.Ymax, Sx As Double = MyG.ScaleX, Sy As Double = MyG.ScaleY
            ' Screen x grows from Xmin. Screen y grows downward, hence Ymax − z.
            Dim Px = Function(xx As Double) CSng(X0 + (xx - Xm) * Sx)
            Dim Pz = Function(zz As Double) CSng(Y0 + (Ym - zz) * Sy)
            ' The transparency level is clamped to the 0–255 alpha range.
            Dim Cl As Color = If(ShowTransparentB, Color.FromArgb(Math.Max(0, Math.Min(255, TranLevel)), Color.DimGray), Color.DimGray)
            ' The shaft, and each helix as a line across it of the helix diameter.
            Using Pn As New Pen(Cl, 2)
                g.DrawLine(Pn, Px(X), Pz(Z), Px(x2), Pz(z2))
                If H IsNot Nothing Then
                    For i As Integer = 0 To PlateDepths.Count - 1
                        Dim d As Double = PlateDepths(i)
                        ' The half-width of each helix comes from the anchor's plate diameter,
                        ' converted to length units.
                        Dim r As Double = H.Plate(i).Dh * MyI.ConvDX / 2
                        Dim xc As Double = X + d * Math.Cos(a), zc As Double = Z - d * Math.Sin(a)
                        ' The helix is drawn perpendicular to the shaft. The shaft runs along (cos
                        ' a, −sin a), so the offset is (sin a, cos a). A vertical pile therefore
                        ' gets a horizontal line of width Dh.
                        g.DrawLine(Pn, Px(xc - r * Math.Sin(a)), Pz(zc - r * Math.Cos(a)), Px(xc + r * Math.Sin(a)), Pz(zc + r * Math.Cos(a)))
                    Next
                End If
            End Using
        End Sub

        Public Sub drawNH(ByRef g As Graphics, ByRef NonHelicalSections As List(Of Object), ByVal MyN As Integer, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As MODgraphs.GraphSetting,
                          ByRef MyI As ProjectInformation, ByVal ShowTransparentB As Boolean, ByVal TranLevel As Integer, ByVal ShowStressCheckB As Boolean, ByVal ResultOptionB As Boolean, ByRef MyFont As Font,
                          ByVal OptB1 As Boolean, ByVal OptB2 As Boolean)
            If IsActive IsNot Nothing AndAlso MyN >= 0 AndAlso MyN <= IsActive.GetUpperBound(0) AndAlso Not IsActive(MyN) AndAlso Not ShowTransparentB Then Exit Sub
            Dim L As Double = GetLength()
            Dim a As Double = Angle * Math.PI / 180
            Dim x2 As Double = X + L * Math.Cos(a), z2 As Double = Z - L * Math.Sin(a)
            Dim X0 As Integer = Xo, Y0 As Integer = Yo, Xm As Double = MyG.Xmin, Ym As Double = MyG.Ymax, Sx As Double = MyG.ScaleX, Sy As Double = MyG.ScaleY
            Dim Px = Function(xx As Double) CSng(X0 + (xx - Xm) * Sx)
            Dim Pz = Function(zz As Double) CSng(Y0 + (Ym - zz) * Sy)
            Dim Cl As Color = If(ShowTransparentB, Color.FromArgb(Math.Max(0, Math.Min(255, TranLevel)), Color.DimGray), Color.DimGray)
            ' The shaft as wide as its section.
            Dim D As Double = GetDiameterBasic(0, MyI, Nothing, NonHelicalSections) * MyI.ConvDX
            ' The pen is as wide as the section at the graph's x scale, and at least 2 pixels.
            ' Helical anchors are not passed, so a helical pile gets 0 here and is drawn with the
            ' 2-pixel pen.
            Using Pn As New Pen(Cl, CSng(Math.Max(2, D * MyG.ScaleX)))
                g.DrawLine(Pn, Px(X), Pz(Z), Px(x2), Pz(z2))
            End Using
        End Sub

        Public Sub DrawDimensions(ByRef g As Graphics, ByRef H As MOD_Helical.Helical_Anchor, ByVal MyN As Integer, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As MODgraphs.GraphSetting,
                                  ByRef MyI As ProjectInformation, ByVal ShowTransparentB As Boolean, ByVal TranLevel As Integer, ByVal ShowStressCheckB As Boolean, ByVal ResultOptionB As Boolean, ByRef MyFont As Font)
            ' The length of the pile written beside its middle.
            Dim L As Double = GetLength()
            Dim a As Double = Angle * Math.PI / 180
            Dim xm As Double = X + L / 2 * Math.Cos(a), zm As Double = Z - L / 2 * Math.Sin(a)
            ' Without a font nothing is written. The midpoint is computed first but is then
            ' unused.
            If MyFont Is Nothing Then Exit Sub
            Dim T As String = "L=" & Math.Round(L, 2) & MyI.UnitL
            ' The label starts 4 pixels to the right of the pile's midpoint on screen.
            g.DrawString(T, MyFont, Brushes.Black, CSng(Xo + (xm - MyG.Xmin) * MyG.ScaleX) + 4, CSng(Yo + (MyG.Ymax - zm) * MyG.ScaleY))
        End Sub

        Public Sub drawdimensionsNH(ByRef g As Graphics, ByRef NonHelicalSections As List(Of Object), ByVal MyN As Integer, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As MODgraphs.GraphSetting,
                                    ByRef MyI As ProjectInformation, ByVal ShowTransparentB As Boolean, ByVal TranLevel As Integer, ByVal ShowStressCheckB As Boolean, ByVal ResultOptionB As Boolean, ByRef MyFont As Font)
            ' The length of the pile written beside its middle.
            Dim L As Double = GetLength()
            Dim a As Double = Angle * Math.PI / 180
            Dim xm As Double = X + L / 2 * Math.Cos(a), zm As Double = Z - L / 2 * Math.Sin(a)
            If MyFont Is Nothing Then Exit Sub
            ' This builds the same label as DrawDimensions, using only the pile length.
            Dim T As String = "L=" & Math.Round(L, 2) & MyI.UnitL
            g.DrawString(T, MyFont, Brushes.Black, CSng(Xo + (xm - MyG.Xmin) * MyG.ScaleX) + 4, CSng(Yo + (MyG.Ymax - zm) * MyG.ScaleY))
        End Sub
    End Class

End Module
