Partial Public Class FRM_Wizard
    Inherits System.Windows.Forms.Form

    ' This part of FRM_Wizard handles the wizard that adds supports to the project.

    Private Sub WizardSupports(ByRef SP As List(Of Support), ByRef FRM As FRM_Wizard, ByRef DS As DesignSection, ByRef P3 As Project3D_Deep)
        ' l is reused: first as the level index, and at the end as the last per-stage index.
        Dim l As Integer   ' Current management level

        Dim ActiveSup As Integer        ' Number of active supports
        Dim MaxIndex As Integer         ' Max index of a support
        Dim Index As Integer            ' Section index of the current support

        Dim SupLevels() As Double       ' Elevations of the supports

        ' For timbered shores...
        Dim CurrLev As Double           ' Current level
        Dim LevStep As Double           ' Level step for intermediate levels
        ' Ncap is the upper bound of SupLevels, that is, the count minus one. -1 means there are
        ' no levels.
        Dim Ncap As Integer = -1        ' Maximum number of levels (none until a spacing option sets them, as for a cantilever)

        Dim D1 As Double                ' Current depth of the next wall section
        Dim H As Double                 ' Height of the next wall section

        Dim Hsup As Double              ' Height of the first horizontal support
        Dim Top As Double               ' Top of the first wall section

        Dim Cant As Double              ' Cant at the crest of the system.

        Dim Di As Double              ' Segmental wall: Soil  segment
        Dim Dw As Double              ' Segmental wall: Tie block element

        Dim [Type] As Integer           ' Holds the type of the current support

        ' Properties of the current support
        Dim X1 As Double                ' Length
        Dim Lfix1 As Double             ' Length of the fixed part
        Dim Angle1 As Double            ' Angle of support with the horizontal
        Dim S1 As Double                ' Prestress

        ' Initializes varibles
        D1 = FRM.TXT_D1.Text
        ' These conversions, and the one for D1 above, run before the Try. Text that is not a
        ' number therefore raises out of this procedure instead of showing the wizard error box.
        LevStep = FRM.TXT_h.Text
        Top = FRM.TXT_Top.Text
        Cant = FRM.TXT_CantD.Text
        H = FRM.TXT_D.Text
        Hsup = FRM.TXT_h2.Text

        Try
            If FRM.RB_SUP_EL1.Checked = True Then
                ' Equally spaced levels
                If FRM.CHK_EquallySpace.Checked = True Then
                    ' Number of equally spaced levels
                    Ncap = CInt(CDbl(FRM.TXT_Nsupports.Text) - 1)

                    ' When Cant reaches H no support is placed. Ncap becomes -1 and the jump
                    ' clears DS.Supports.
                    If Cant >= H Then
                        Ncap = -1
                        GoTo Jump
                    End If
                    ' Erases the current levels
                    If Ncap >= 0 And Cant < H Then
                        ' ReDim without Preserve discards any earlier levels.
                        ReDim SupLevels(Ncap)
                    End If
                    If Ncap > 0 And Cant < H Then
                        ' Spacing splits the depth from D1 to H into Ncap + 1 steps. With H = 10,
                        ' D1 = 2 and 4 levels (Ncap = 3), LevStep = 2, giving depths 2, 4, 6 and
                        ' 8, or elevations 98, 96, 94 and 92 for Top = 100. Rounding to 3 decimals
                        ' can shift the deepest level slightly.
                        LevStep = (H - D1) / (Ncap + 1)
                        LevStep = Math.Round(LevStep, 3)
                        CurrLev = D1
                        ' Adds supports
                        For l = 0 To Ncap
                            SupLevels(l) = CurrLev
                            CurrLev = CurrLev + LevStep
                        Next
                        ' Changes level reference to elevation reference.
                        For l = 0 To Ncap
                            SupLevels(l) = Top - SupLevels(l)
                        Next
                    ElseIf Ncap = 0 Then
                        ' Special case only one level
                        If Cant < H Then
                            ' l has not been assigned on this path, so it is still 0 and this
                            ' fills the only entry. With D1 = 3 and Hsup = 1 the level sits 2
                            ' below Top.
                            SupLevels(l) = Top - (D1 - Hsup)
                        Else
                            SupLevels(l) = Top
                        End If
                    End If
                End If
                If FRM.CHK_EquallySpace.Checked = False Then
                    ' Unequal spacing
                    Ncap = -1
                    If Cant >= H Then
                        Ncap = -1
                        GoTo Jump
                    Else
                        ' Line at intermediate levels
                        CurrLev = D1
                        ' Depths grow by LevStep + Hsup while they stay above H. With D1 = 2,
                        ' LevStep = 3, Hsup = 1 and H = 10, this gives depths 2 and 6. If D1 >= H,
                        ' Ncap stays -1 and the supports are cleared at Jump.
                        While CurrLev < H
                            Ncap = Ncap + 1
                            ReDim Preserve SupLevels(Ncap)
                            SupLevels(Ncap) = CurrLev
                            CurrLev = CurrLev + LevStep + Hsup
                        End While
                        For l = 0 To Ncap
                            SupLevels(l) = Top - SupLevels(l)
                        Next
                    End If
                End If
            ElseIf FRM.RB_SUP_EL2.Checked = True Then
                Try
                    ' Supports at ALL tieback levels
                    Ncap = FRM.DGR.Rows.Count - 2
                    ReDim SupLevels(Ncap)
                    For l = 0 To Ncap
                        SupLevels(l) = Top - FRM.DGR.Item(0, l).Value
                    Next
                Catch ex As Exception
                    Throw
                End Try
            ElseIf FRM.RB_SegmentedWall.Checked = True Then
                Try
                    Di = CDbl(TXT_Seg_Di.Text)
                    Dw = CDbl(TXT_SEG_Dtie.Text)
                    ' CInt rounds to the nearest integer. With H = 10 and Di = 2.5, Ncap = 3,
                    ' giving four levels at Top - Dw, then 2.5 lower each time. The inner Catch
                    ' passes any conversion error on to the wizard error box.
                    Ncap = CInt(H / Di - 1)
                    ' Ensures at least one level when H is smaller than Di.
                    Ncap = Math.Max(Ncap, 0)
                    ReDim SupLevels(Ncap)
                    For l = 0 To Ncap
                        SupLevels(l) = Top - Di * l - Dw
                    Next
                Catch ex As Exception
                    Throw
                End Try
            ElseIf FRM.RB_TIERED.Checked = True Then
                'Tiered
                'Tiered walls have already been processed
                If Me.DGV_Tiers.Rows.Count = 0 Then
                    'Not tiered. Exit out of the procedure
                    Exit Sub
                Else
                    'Calculated previously!!!!
                    'Height of this wall tier
                    H = Me.DGV_Tiers.Item(0, 0).Value
                    'Depth of this section of wall
                    D1 = Me.DGV_Tiers.Item(3, 0).Value
                    'Increment in depth between two supports. 
                    LevStep = Me.DGV_Tiers.Item(4, 0).Value
                    'Strut depth
                    CurrLev = D1
                    'The Hsup value here is the smallest vertical distance between struts and tiebacks.
                    Hsup = FRM.TXT_h2c.Text
                    Ncap = -1
                    ' Counts the levels stepping by LevStep while the depth stays at least 1.5
                    ' Hsup above H. With H = 12, Hsup = 2, D1 = 2 and LevStep = 3, the limit is 9
                    ' and the depths are 2, 5 and 8, so Ncap = 2.
                    While CurrLev <= H - Hsup * 1.5
                        Ncap = Ncap + 1
                        CurrLev = CurrLev + LevStep
                    End While
                    ' Leaving here happens before DS.Supports.Clear, so the existing supports stay
                    ' unchanged.
                    If Ncap < 0 Then Exit Sub
                    ReDim SupLevels(Ncap)
                    For l = 0 To Ncap
                        ' Uses Top from TXT_Top and the tier's own D1 and LevStep.
                        SupLevels(l) = Top - D1 - (l * LevStep)
                    Next
                End If
            End If
            ' A circular shaft creates no new sections, and its type is forced to 6 below.
            If FRM.RB_CircularShaft.Checked Then
                'Adds circular shaft stage
            Else
                ' Add new support section types to project
                If FRM.CHK_NewSupportSections.Checked = True Then
                    ' Add a tieback type
                    If FRM.CBX_Support.SelectedIndex < 4 Then
                        ' Add new support sections
                        If Ncap >= 0 Then
                            If FRM.CBX_Support.SelectedIndex = 0 Then
                                MaxIndex = P3.Tiebacks.GetUpperBound(0)
                                If Ncap > MaxIndex Then
                                    ReDim Preserve P3.Tiebacks(Ncap)
                                    If Ncap > 0 Then
                                        For l = MaxIndex + 1 To Ncap
                                            P3.Tiebacks(l) = P3.Tiebacks(0)
                                            P3.Tiebacks(l).Name = "Tieback " & l
                                        Next
                                    End If
                                End If
                                If FRM.CHK_TBModelAsWires.Checked = True Then
                                    ' Starts at MaxIndex, so the last tieback that already existed
                                    ' is set too. If Ncap < MaxIndex, the loop does not run.
                                    For l = MaxIndex To Ncap
                                        P3.Tiebacks(l).UseWire = True
                                    Next
                                Else
                                    For l = MaxIndex To Ncap
                                        P3.Tiebacks(l).UseWire = False
                                    Next
                                End If
                            End If
                            ' Add a strut type
                            If FRM.CBX_Support.SelectedIndex = 1 Or FRM.CBX_Support.SelectedIndex = 2 Then
                                MaxIndex = P3.Struts.GetUpperBound(0)
                                ' Checks for the case of local struts with variable or constant section.
                                If Me.CBX_StrutType.SelectedIndex = 0 Then
                                    If Ncap > MaxIndex Then
                                        ReDim Preserve P3.Struts(Ncap)
                                        If Ncap > 0 Then
                                            For l = MaxIndex + 1 To Ncap
                                                P3.Struts(l) = P3.Struts(0)
                                                P3.Struts(l).Name = "Strut " & l
                                            Next
                                        End If
                                    End If
                                End If
                            End If
                            ' Add a slab type
                            If FRM.CBX_Support.SelectedIndex = 3 Then
                                MaxIndex = P3.Slabs.GetUpperBound(0)
                                If Ncap > MaxIndex Then
                                    ReDim Preserve P3.Slabs(Ncap)
                                    If Ncap > 0 Then
                                        For l = MaxIndex + 1 To Ncap
                                            P3.Slabs(0).Copy(P3.Slabs(l))
                                            P3.Slabs(l).Name = "Slab " & l
                                        Next
                                    End If
                                End If
                            End If
                        End If
                    End If
                    If FRM.CBX_Support.SelectedIndex = 6 Then
                        MaxIndex = WaleSupports.Count - 1
                        If Ncap > MaxIndex Then ' more supports are needed
                            ' With Ncap = 0 nothing is appended here. Case 6 below appends a wale
                            ' when the index is missing.
                            If Ncap > 0 Then
                                For l = MaxIndex + 1 To Ncap
                                    WaleSupports.Add(New WaleSupport)
                                    WaleSupports(0).Copy(WaleSupports(l))
                                    WaleSupports(l).Name = "Box wale " & l
                                Next
                            End If
                        End If
                    End If
                End If
                ' The support type is the combo index itself, so the combo order must match the
                ' Case numbers 0 to 6 below.
                [Type] = CBX_Support.SelectedIndex
            End If
            If FRM.RB_CircularShaft.Checked = True Then [Type] = 6

            ' Erases all supports
            DS.Supports.Clear()

            ' In tiered walls, the wizard is executed, then the new supports are added button
            If Ncap >= 0 Then
                ' Adds the supports
                For l = 0 To Ncap
                    DS.Supports.Add(New Support)

                    ' We need to update the tag and the index.
                    DS.TagManager.SetLastSupportTagAndIndex(DS)

                    ' -1 means no wale beam is attached at either end.
                    DS.Supports(l).WaleBeamIndex = -1
                    DS.Supports(l).WaleBeamIndexEnd = -1
                    ' 0 is the default. Struts and rakers overwrite it from CBX_StrutType.
                    DS.Supports(l).StrutSectionType = 0

                    DS.Supports(l).Z = SupLevels(l)
                    ' X has to be set before the Select, because Case 0 uses the support's X and Z
                    ' as the tieback head.
                    DS.Supports(l).X = DS.Staging(0).MyWall.X + P3.WallSections(DS.Staging(0).MyWall.MyWallIndex).GetSectionWidth()

                    ' Copy the prestress value
                    DS.Supports(l).S = CDbl(FRM.TXT_S.Text)
                    ' Copy the value for fixed length
                    DS.Supports(l).Rfix = 50
                    'No end wall. Only used to model strutted walls
                    DS.Supports(l).WallIndexEnd = -1

                    DS.Supports(l).Type = [Type]

                    Dim X As Double
                    Dim Z As Double
                    Dim Z1 As Double        ' vertical height of level 1
                    Dim Z2 As Double
                    Dim dh As Double        ' slope of the limit line
                    Dim tanAlfa As Double
                    Dim Xi As Double        ' intersection point, horizontal
                    Dim Zi As Double        ' intersection point, vertical
                    Dim SplInf As Boolean
                    Dim SolInf As Boolean

                    ' With new sections, support l uses section l created above. Otherwise all
                    ' supports share the chosen section, and Math.Max turns an empty selection
                    ' (-1) into 0.
                    If FRM.CHK_NewSupportSections.Checked = True Then
                        Index = l
                    Else
                        Index = Math.Max(0, FRM.CBX_Index.SelectedIndex)
                    End If

                    Select Case [Type]
                        Case 0
                            ' required geometry
                            Z = CDbl(FRM.TXT_Lb.Text) + P3.WallSections(DS.Staging(0).MyWall.MyWallIndex).GetSectionWidth() 'Distance from the wall to the support
                            X = DS.Staging(0).MyWall.X - Z   ' Horizontal coordinate of the top
                            ' Z is reused. It first held the horizontal distance and now holds the
                            ' excavation bottom elevation.
                            Z = CDbl(FRM.TXT_D.Text)
                            Z = DS.Staging(0).MyWall.Top - Z

                            ' required angle
                            Z1 = CDbl(FRM.TXT_AngleB.Text)
                            ' Both angles are converted to radians here only for the trigonometry.
                            ' Angle1 below keeps the typed degrees.
                            Z1 = Z1 * Math.PI / 180
                            Z2 = CDbl(FRM.TXT_Angle.Text)
                            Z2 = Z2 * Math.PI / 180

                            ' actual geometry
                            tanAlfa = Math.Tan(Z2)   ' Slope of the tieback
                            If Z1 > 0 Then
                                SplInf = False
                                ' AngleB is taken from the vertical. For example, 60 degrees gives
                                ' dh = -tan(30 degrees) = -0.577. A non-positive AngleB passes the
                                ' flag instead of a slope.
                                dh = -Math.Tan(Math.PI / 2 - Z1)
                            Else
                                SplInf = True
                                dh = 0
                            End If
                            ' If no intersection is found, X1 keeps the value from the previous
                            ' support, or 0 for the first one.
                            SolInf = LinesInfiniteIntersect(X, Z, dh, SplInf, DS.Supports(l).X, DS.Supports(l).Z, tanAlfa, Xi, Zi)
                            If SolInf = True Then  ' Intersection point of the two lines found
                                'actual length
                                X1 = Math.Round(Math.Sqrt((DS.Supports(l).X - Xi) ^ 2 + (DS.Supports(l).Z - Zi) ^ 2), 1)
                            End If
                            'actual vars
                            Lfix1 = CDbl(FRM.TXT_Lfix.Text)
                            Angle1 = CDbl(FRM.TXT_Angle.Text)
                            S1 = CDbl(FRM.TXT_S.Text)

                            DS.Supports(l).Index = Index
                        Case 1 ' levels
                            ' required geometry
                            X1 = CDbl(FRM.TXT_B.Text)   ' Length   
                            Lfix1 = 0    ' in the case of levels, the length of the fixed part is assumed to be 0
                            Angle1 = -180      ' Angle of support with the horizontal                      
                            S1 = CDbl(FRM.TXT_S.Text)        'Prestress

                            DS.Supports(l).Index = Index
                            DS.Supports(l).StrutSectionType = Me.CBX_StrutType.SelectedIndex               ' Section type
                            ' The index of the section is the last prestress level.
                            If Me.CBX_StrutType.SelectedIndex > 0 Then    ' Other cases
                                ' For these strut types, the combo choice overrides Index.
                                DS.Supports(l).Index = Math.Max(0, Me.CBX_Index.SelectedIndex)
                            Else
                                ' All supports use the same section type.
                            End If

                        Case 2 ' rakers
                            Lfix1 = 0    ' in the case of rakers, the length of the fixed part is assumed to be 0
                            ' A typed angle of 45 gives -225 here, which becomes 135 once 360 is
                            ' added below.
                            Angle1 = -CDbl(FRM.TXT_Angle.Text) - 180 ' Angle of support with the horizontal
                            ' actual length. Calculates according to the slab equations in DEEPEX.
                            ' Actual slope. In DEEPEX geometric conditions are aways verified.
                            ' the imposed angle is then changed.
                            If FRM.CHK_RakersToSamePoint.Checked = False Then
                                ' The open Deep excavation case
                                If Math.Abs(Math.Sin(Angle1 * Math.PI / 180)) <> 0 And Math.Abs(Math.Sin(Angle1 * Math.PI / 180)) <> 1 Then
                                    Z = Math.Abs(SupLevels(l) - (DS.Staging(0).MyWall.Top - CDbl(FRM.TXT_D.Text)))
                                    ' Slope length from the support down to the excavation bottom.
                                    ' With a height of 4 and an angle of 45, X1 = 4 / 0.707 =
                                    ' 5.66.
                                    X1 = Z / Math.Abs(Math.Sin(Angle1 * Math.PI / 180))
                                    ' Limits rakers length to B
                                    Z = CDbl(FRM.TXT_B.Text)
                                    If X1 * Math.Abs(Math.Cos(Angle1 * Math.PI / 180)) > Z Then
                                        X1 = Z / Math.Abs(Math.Cos(Angle1 * Math.PI / 180))
                                    End If
                                Else
                                    ' A horizontal or vertical raker has no usable slope length,
                                    ' so B is used as the length.
                                    X1 = CDbl(FRM.TXT_B.Text)
                                End If
                            Else
                                ' The bottom-up construction case. 
                                If Math.Abs(Math.Sin(Angle1 * Math.PI / 180)) <> 0 And Math.Abs(Math.Sin(Angle1 * Math.PI / 180)) <> 1 Then
                                    Z = Math.Abs(SupLevels(0) - (DS.Staging(0).MyWall.Top - CDbl(FRM.TXT_D.Text)))
                                    Z1 = Z / Math.Abs(Math.Tan(Angle1 * Math.PI / 180))  ' Distance from the wall
                                    Z2 = Math.Abs(SupLevels(l) - (DS.Staging(0).MyWall.Top - CDbl(FRM.TXT_D.Text)))   ' Depth of the support
                                    X1 = Math.Sqrt(Z1 ^ 2 + Z2 ^ 2)
                                    ' Every raker ends at the point fixed by the first level and
                                    ' the typed angle. Z1 is that horizontal distance. With the
                                    ' first level 3 above the bottom at 45 degrees, Z1 = 3. A
                                    ' level 5 above the bottom then gets X1 = sqrt(9 + 25) = 5.83,
                                    ' and the angle becomes -180 - 59.036, or 120.964 after adding
                                    ' 360.
                                    Angle1 = Math.Round(-180 - Math.Atan(Z2 / Z1) * 180 / Math.PI, 3)  ' correct value
                                Else
                                    X1 = CDbl(FRM.TXT_B.Text)
                                End If
                            End If

                            S1 = CDbl(FRM.TXT_S.Text)        'Prestress                
                            ' reversed angles compared to levels
                            Angle1 = 360 + Angle1

                            DS.Supports(l).Index = Index

                            DS.Supports(l).StrutSectionType = Me.CBX_StrutType.SelectedIndex               ' Section type
                            ' The index of the section is the last prestress level. 
                            If Me.CBX_StrutType.SelectedIndex > 0 Then
                                DS.Supports(l).Index = Me.CBX_Index.SelectedIndex
                            End If

                        Case 3  ' Slabs 
                            ' required geometry
                            X1 = CDbl(FRM.TXT_B.Text)
                            Lfix1 = 0 ' in the case of slabs, the length of the fixed part is assumed to be 0
                            Angle1 = -180  ' Angle of support with the horizontal                      
                            S1 = 1        'Prestress

                            DS.Supports(l).Index = Index
                        Case 4 ' Deadmen
                            ' required geometry
                            X1 = 1.0 'conrete depth
                            Lfix1 = 1 ' set to 1              
                            Angle1 = 0  ' Angle of support with the horizontal 

                            S1 = 1
                            DS.Supports(l).Index = Index

                        Case 5   ' Empty hole   
                            X1 = 1.0
                            Lfix1 = 1 ' set to 1                 
                            Angle1 = -180  ' Angle of support with the horizontal 

                            S1 = CDbl(FRM.TXT_S.Text)

                            DS.Supports(l).Kx = CDbl(FRM.TXT_K.Text)
                            DS.Supports(l).Index = Index
                        Case 6   ' Wale beam
                            X1 = 1.0
                            Lfix1 = 1 ' set to 1                 
                            Angle1 = 0  ' Angle of support with the horizontal 

                            S1 = 1

                            ' if circular shaft stage, then do not add wale support data
                            ' if circular shaft support type, then just add support wale informantion
                            ' if circular shaft stage, then add this support's wale information at the current index
                            If Not FRM.RB_CircularShaft.Checked Then
                                ' actual geometry
                                DS.Supports(l).Index = Index
                                DS.Supports(l).Position = 1
                                Dim WaleIndex As Integer = WaleSupports.Count - 1
                                ' If the chosen wale does not exist yet, one wale is appended and
                                ' the support is pointed at it, whatever Index was.
                                If WaleIndex < Index Then  ' If there are not enough pairs of points
                                    WaleIndex = WaleIndex + 1
                                    WaleSupports.Add(New WaleSupport)
                                    WaleSupports(0).Copy(WaleSupports(WaleIndex))
                                    WaleSupports(WaleIndex).Name = "Box wale " & WaleIndex
                                    DS.Supports(l).Index = WaleIndex
                                    Index = WaleIndex
                                End If
                                ' When the new-sections option is off, all supports share Index,
                                ' so every pass rewrites the same wale's B and L.
                                WaleSupports(Index).Type = 0
                                WaleSupports(Index).B = CDbl(TXT_B.Text)
                                WaleSupports(Index).L = CDbl(TXT_B2.Text)
                            Else
                                DS.Supports(l).Index = 0
                                DS.Supports(l).Position = -1
                            End If

                    End Select
                    ' Default properties
                    DS.Supports(l).Lfree = X1 ' Length
                    DS.Supports(l).Lfix = Lfix1 ' Length of the fixed part, with respect to free part
                    DS.Supports(l).Angle = Angle1 ' Angle of support with the horizontal
                    ' Replaces the prestress taken from TXT_S before the Select, so slabs, deadmen
                    ' and wale beams end up with 1.
                    DS.Supports(l).S = S1

                    ' Sets the same wall-face value as before the Select.
                    DS.Supports(l).X = DS.Staging(0).MyWall.X + P3.WallSections(DS.Staging(0).MyWall.MyWallIndex).GetSectionWidth()
                Next
            End If

            ' Add information needed to activate the supports
            ActiveSup = DS.Supports.Count - 1
            ' The per-stage arrays get upper bound l = supports, plus 1 if the zero level is
            ' included, plus supports again. With 3 supports and the zero level, l = 3 + 1 + 3 =
            ' 7, giving eight entries (0 to 7).
            l = ActiveSup + 1
            If FRM.CHK_IncludeZeroLevel.Checked = True Then l = l + 1
            l = l + (ActiveSup + 1)

            For i = 0 To ActiveSup
                ReDim Preserve DS.Supports(i).IsActive(l)
                ReDim Preserve DS.Supports(i).Fx(l)
                ReDim Preserve DS.Supports(i).IsPrestressed(l)
                ReDim Preserve DS.Supports(i).Prestress(l)
                ReDim Preserve DS.Supports(i).IsActive(l)
                ReDim Preserve DS.Supports(i).IsFixedatEnd(l)
                ReDim Preserve DS.Supports(i).IsFixedatWall(l)
                ReDim Preserve DS.Supports(i).AutoLength(l)
                ReDim Preserve DS.Supports(i).Pall(l)
                ReDim Preserve DS.Supports(i).Pthermal(l)
                ReDim Preserve DS.Supports(i).PallGEO(l)
                ReDim Preserve DS.Supports(i).Pult(l)
                ReDim Preserve DS.Supports(i).PallSTR(l)
                ReDim Preserve DS.Supports(i).PultGEO(l)
                ReDim Preserve DS.Supports(i).PultSTR(l)
                ReDim Preserve DS.Supports(i).ResultsExist(l)
                ReDim Preserve DS.Supports(i).StressCheck(l)
                ReDim Preserve DS.Supports(i).wL(l)
                ReDim Preserve DS.Supports(i).ThermalE(l)
                ReDim Preserve DS.Supports(i).Temperature(l)
                ReDim Preserve DS.Supports(i).PaccidentH(l)
                ReDim Preserve DS.Supports(i).PaccidentY(l)
                ReDim Preserve DS.Supports(i).TreatSlabAsPlug(l)
                ReDim Preserve DS.Supports(i).uBottom(l)


                ' Only the last stage slot is set here. Earlier slots keep what ReDim Preserve
                ' left them, and the copied flags are taken from stage 0.
                DS.Supports(i).ResultsExist(l) = False ' No results yet
                DS.Supports(i).StressCheck(l) = 0
                DS.Supports(i).IsActive(l) = DS.Supports(i).IsActive(0)
                DS.Supports(i).Fx(l) = DS.Supports(i).Fx(0)
                DS.Supports(i).IsPrestressed(l) = False
                DS.Supports(i).Prestress(l) = 0
                DS.Supports(i).IsActive(l) = DS.Supports(i).IsActive(0)
                DS.Supports(i).IsFixedatEnd(l) = DS.Supports(i).IsFixedatEnd(0)
                DS.Supports(i).IsFixedatWall(l) = DS.Supports(i).IsFixedatWall(0)
                DS.Supports(i).AutoLength(l) = DS.Supports(i).AutoLength(0)
                DS.Supports(i).StiffAdjustPercent = 75
            Next

Jump:
            ' Reached both by the jump and by normal flow. Any run that produced no level ends
            ' with no supports.
            If Ncap < 0 Then
                DS.Supports.Clear()
            End If

        Catch ex As Exception
            ' Any failure in the Try ends the procedure here. Supports added before the failure
            ' remain in DS.
            MsgBox(ex.ToString(), , MyProgName & ": WIZARD SUPPORT ERROR")
        End Try
    End Sub

End Class
