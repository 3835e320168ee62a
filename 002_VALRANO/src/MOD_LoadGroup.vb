' Collects point loads that act at one location and turns them into design totals for each stage,
' which are then drawn and saved. A LoadGroup owns an array of BasicLoad objects, and each
' BasicLoad carries per-stage FX, FY and MX values plus an active flag. Stage edits on the group
' are passed on to every BasicLoad so that their stage arrays stay in step.
' CalculateAllLoadsAllStages first sizes the five total arrays from the design section, then fills
' them stage by stage by summing the loads passed through CalculateStageLoad. The group's Draw
' overloads and DrawMoment read those totals rather than the individual loads, and both classes
' save and load themselves as nested XML elements keyed by ID attributes.
Imports System.Drawing
Imports System.Drawing.Drawing2D
Imports System.Xml

Module MOD_LoadGroup
    ''' <summary>
    ''' Group of loads that share one position X, Z; the five TotalLoad arrays are indexed by stage
    ''' and stay Nothing until ResizeResults, AddStage or CopyTo gives them a size.
    ''' </summary>
    Public Class LoadGroup

        Public Name As String
        Public X As Double
        Public Z As Double
        ''' <summary>
        ''' Nothing means the group has no loads; the calculation, copy and stage methods check for
        ''' that before they loop.
        ''' </summary>
        Public MyLoads() As BasicLoad

        ''' <summary>
        ''' Sum over all loads of FY for one stage, scaled with POS_DIR 1; after ResizeResults its
        ''' upper bound equals DS.GetNumberOfStages.
        ''' </summary>
        Public TotalLoadZcomp() As Double
        ''' <summary>
        ''' Same FY sum as TotalLoadZcomp, but scaled with POS_DIR -1, which swaps which factor
        ''' applies to positive and to negative forces.
        ''' </summary>
        Public TotalLoadZtension() As Double
        ''' <summary>
        ''' Sum of FX with POS_DIR 1; it is a signed sum over all loads, not a maximum taken over
        ''' loads or stages.
        ''' </summary>
        Public TotalLoadXmax() As Double
        ''' <summary>
        ''' Sum of FX with POS_DIR -1; it differs from TotalLoadXmax only in which factor each sign
        ''' of force receives.
        ''' </summary>
        Public TotalLoadXmin() As Double
        ''' <summary>
        ''' Sum of MX with POS_DIR 1 for each stage; DrawMoment reads it.
        ''' </summary>
        Public TotalLoadMx() As Double

        Public DetectPath As MOD_NewDrawingFunctions.DetectionPath


        ''' <summary>
        ''' Leaves MyLoads Nothing; CopyTo and deserialization use this form and then fill the
        ''' fields.
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Seeds the group with a single load at the pile's position, with the same stage upper
        ''' bound as the pile's IsActive array; for example, a pile with IsActive upper bound 3
        ''' gives four stages, each with FX 0, FY 1 and active.
        ''' </summary>
        Public Sub New(ByRef S As MOD_PILE_DEEPFND.Helical_Pile)
            X = S.X
            Z = S.Z
            ReDim MyLoads(0)
            MyLoads(0) = New BasicLoad
            MyLoads(0).ResetStages(S.IsActive.GetUpperBound(0))
            ' Type must be set before SetIsPermanent, because that method derives IsPermanent from
            ' Type; Type 1 leaves it False.
            MyLoads(0).Type = 1
            MyLoads(0).Name = "Live load"
            MyLoads(0).SetIsPermanent()
            MyLoads(0).SetActiveState(True)
            MyLoads(0).SetLoadsStages(0, 1)
            ' The load keeps its own copy of the position, and BasicLoad.DrawLoad places it there.
            MyLoads(0).x = X
            MyLoads(0).z = Z
        End Sub
        ''' <summary>
        ''' Writes the position and the loads only; Name and the TotalLoad arrays are not stored in
        ''' the element.
        ''' </summary>
        Public Sub WriteToXML(ByRef x As XmlWriter, ByRef ID As String)
            Dim i As Integer

            x.WriteStartElement("LoadGroup")
            x.WriteAttributeString("ID", ID)

            x.WriteElementString("X", Me.X)
            x.WriteElementString("Z", Me.Z)

            'Write Loads
            Dim ub As Integer = -1
            If MyLoads Is Nothing Then
            Else
                ub = MyLoads.GetUpperBound(0)
            End If
            ' LoadNumber holds the upper bound, not the count, so three loads write 2 and an empty
            ' group writes -1; ReadFromXML sizes the array directly from this value.
            x.WriteElementString("LoadNumber", ub)

            If ub >= 0 Then

                x.WriteStartElement("MyLoads")
                For i = 0 To ub
                    ' Each BasicLoad gets its array index as ID, and ReadFromXML uses that ID to
                    ' choose the slot again.
                    MyLoads(i).WriteToXML(x, i)
                Next
                x.WriteEndElement()
            End If

            x.WriteEndElement()

        End Sub
        ''' <summary>
        ''' Rebuilds MyLoads from scratch. LoadNumber must come before MyLoads among the child nodes
        ''' because it allocates the array, and WriteToXML writes them in that order; a LoadNumber
        ''' of -1 leaves MyLoads Nothing.
        ''' </summary>
        Public Sub ReadFromXML(ByRef xl As XmlNode)
            Dim S As XmlNode
            Dim i As Integer
            Dim ub As Integer = -1
            MyLoads = Nothing
            For Each S In xl.ChildNodes
                Select Case S.LocalName
                    Case "X"
                        ' InnerText is converted to Double implicitly, because no explicit
                        ' conversion is used here.
                        X = S.InnerText
                    Case "Z"
                        Z = S.InnerText
                    Case "LoadNumber"
                        ub = S.InnerText
                        If ub < 0 Then Exit Select
                        ReDim MyLoads(ub)
                    Case "MyLoads"
                        Dim T As XmlNode
                        For Each T In S.ChildNodes
                            Select Case T.LocalName
                                Case "BasicLoad"
                                    ' The ID attribute picks the slot, so the order of BasicLoad
                                    ' elements does not matter, but every ID must lie within
                                    ' 0..LoadNumber.
                                    i = T.Attributes("ID").InnerText
                                    MyLoads(i) = New BasicLoad
                                    MyLoads(i).ReadFromXML(T)
                            End Select
                        Next
                End Select
            Next

        End Sub
        ''' <summary>
        ''' Sizes the totals, then for stage indices 0 to GetNumberOfStages inclusive (matching the
        ''' ResizeResults bound) fetches that stage's user code and fills the totals for that stage;
        ''' runtime errors are skipped by Resume Next.
        ''' </summary>
        Public Sub CalculateAllLoadsAllStages(ByRef DS As MOD_DesignSectionClass.DesignSection)
            Dim GenCodeUser As MOD_SoilCodes.General_SoilCode
            On Error Resume Next

            ResizeResults(DS)
            Dim i As Integer
            Dim iUsercode As Integer = DS.Return_UserCodeIndex
            ' Resets the code structure once before the loop; Return_TempUserCode refills it for
            ' each stage.
            MOD_SoilCodes.Reset_SoilCode(GenCodeUser)
            For i = 0 To DS.GetNumberOfStages
                DS.Return_TempUserCode(i, iUsercode, GenCodeUser)
                ' Only the first case S(0) of the stage's code is passed on, so every total of a
                ' stage uses that one case.
                CalculateAllLoadsForStage(i, GenCodeUser.S(0))
            Next

        End Sub
        ''' <summary>
        ''' Fills one index of each total array, so the arrays must already reach iST; with Resume
        ''' Next, an index out of range leaves that total unchanged and moves on to the next one.
        ''' </summary>
        Public Sub CalculateAllLoadsForStage(ByRef iST As Integer, ByRef S As MOD_SoilCodes.SoilCodeCase)
            On Error Resume Next
            TotalLoadZcomp(iST) = CalculateLoadVerticalCompression(iST, S)
            TotalLoadZtension(iST) = CalculateLoadVerticalTension(iST, S)
            TotalLoadXmax(iST) = CalculateLoadHorizontalRight(iST, S)
            TotalLoadXmin(iST) = CalculateLoadHorizontalLeft(iST, S)
            TotalLoadMx(iST) = CalculateLoadMoment(iST, S)

        End Sub

        ''' <summary>
        ''' Declared without a return type, so the result comes back as Object holding a Double.
        ''' With POS_DIR 1, positive FY gets F_TILT_COMP and negative FY gets F_TILT_TENS; for
        ''' example, FY of 10 and -4 with factors 1.35 and 1.0 sum to 13.5 - 4 = 9.5.
        ''' </summary>
        Public Function CalculateLoadVerticalCompression(ByRef iST As Integer, ByRef s As MOD_SoilCodes.SoilCodeCase)
            Dim i As Integer
            Dim T As Double
            Dim Total As Double = 0
            If MyLoads Is Nothing Then
            Else
                For i = 0 To MyLoads.GetUpperBound(0)
                    T = MyLoads(i).CalculateStageLoad(MyLoads(i).FY(iST), s, 1)
                    Total += T
                Next
            End If
            Return Total
        End Function
        ''' <summary>
        ''' POS_DIR -1 swaps the factors: with the same FY of 10 and -4 and factors 1.35 and 1.0,
        ''' the sum is 10 * 1.0 + (-4) * 1.35 = 4.6.
        ''' </summary>
        Public Function CalculateLoadVerticalTension(ByRef iST As Integer, ByRef s As MOD_SoilCodes.SoilCodeCase)
            Dim i As Integer
            Dim T As Double
            Dim Total As Double = 0
            If MyLoads Is Nothing Then
            Else
                For i = 0 To MyLoads.GetUpperBound(0)
                    T = MyLoads(i).CalculateStageLoad(MyLoads(i).FY(iST), s, -1)
                    Total += T
                Next
            End If
            Return Total
        End Function

        ''' <summary>
        ''' Signed FX sum with POS_DIR 1, so positive FX gets the compression factor.
        ''' </summary>
        Public Function CalculateLoadHorizontalRight(ByRef iST As Integer, ByRef s As MOD_SoilCodes.SoilCodeCase)
            Dim i As Integer
            Dim Total As Double = 0

            If MyLoads Is Nothing Then
            Else
                For i = 0 To MyLoads.GetUpperBound(0)
                    Total += MyLoads(i).CalculateStageLoad(MyLoads(i).FX(iST), s, 1)
                Next
            End If
            Return Total
        End Function
        ''' <summary>
        ''' Signed FX sum with POS_DIR -1, so negative FX gets the compression factor instead.
        ''' </summary>
        Public Function CalculateLoadHorizontalLeft(ByRef iST As Integer, ByRef s As MOD_SoilCodes.SoilCodeCase)
            Dim i As Integer
            Dim Total As Double = 0

            If MyLoads Is Nothing Then
            Else
                For i = 0 To MyLoads.GetUpperBound(0)
                    Total += MyLoads(i).CalculateStageLoad(MyLoads(i).FX(iST), s, -1)
                Next
            End If
            Return Total
        End Function


        ''' <summary>
        ''' Moments always use POS_DIR 1, so there is one moment total per stage and no tension
        ''' counterpart.
        ''' </summary>
        Public Function CalculateLoadMoment(ByRef iST As Integer, ByRef s As MOD_SoilCodes.SoilCodeCase)
            Dim i As Integer
            Dim T As Double
            Dim Total As Double = 0
            If MyLoads Is Nothing Then
            Else
                For i = 0 To MyLoads.GetUpperBound(0)
                    T = MyLoads(i).CalculateStageLoad(MyLoads(i).MX(iST), s, 1)
                    Total += T
                Next
            End If
            Return Total
        End Function

        ''' <summary>
        ''' ReDim without Preserve discards earlier totals and sets every entry to zero, giving n +
        ''' 1 stages, 0..n.
        ''' </summary>
        Public Sub ResizeResults(ByRef DS As MOD_DesignSectionClass.DesignSection)
            Dim n As Integer = DS.GetNumberOfStages
            ReDim TotalLoadXmax(n)
            ReDim TotalLoadXmin(n)
            ReDim TotalLoadZcomp(n)
            ReDim TotalLoadZtension(n)
            ReDim TotalLoadMx(n)
        End Sub

        ''' <summary>
        ''' Deep copy: L2 is created when Nothing, and because it is ByRef the caller receives the
        ''' new object; each load is copied into a fresh BasicLoad so the two groups share no
        ''' arrays.
        ''' </summary>
        Public Sub CopyTo(ByRef L2 As LoadGroup)
            Dim i, ub As Integer
            If L2 Is Nothing Then L2 = New LoadGroup
            L2.Name = Name
            L2.X = X
            L2.Z = Z

            ub = -1
            ' Clearing L2.MyLoads first means a source with no loads yields a copy with no loads,
            ' not one that keeps L2's old ones.
            L2.MyLoads = Nothing
            If Not MyLoads Is Nothing Then
                ub = MyLoads.GetUpperBound(0)
                ReDim L2.MyLoads(ub)
                For i = 0 To ub
                    L2.MyLoads(i) = New BasicLoad
                    MyLoads(i).CopyTo(L2.MyLoads(i))
                Next

            End If

            Try

                ' The size comes from TotalLoadMx alone, because ResizeResults and AddStage keep
                ' all five totals the same length; if the totals are Nothing, GetUpperBound
                ' throws, the Catch swallows it, and L2's totals keep whatever they held.
                ub = TotalLoadMx.GetUpperBound(0)
                If ub >= 0 Then
                    ReDim L2.TotalLoadXmax(ub)
                    ReDim L2.TotalLoadXmin(ub)
                    ReDim L2.TotalLoadZcomp(ub)
                    ReDim L2.TotalLoadZtension(ub)
                    ReDim L2.TotalLoadMx(ub)
                    For i = 0 To ub
                        L2.TotalLoadXmax(i) = TotalLoadXmax(i)
                        L2.TotalLoadXmin(i) = TotalLoadXmin(i)
                        L2.TotalLoadZcomp(i) = TotalLoadZcomp(i)
                        L2.TotalLoadZtension(i) = TotalLoadZtension(i)
                        L2.TotalLoadMx(i) = TotalLoadMx(i)
                    Next
                Else
                    L2.TotalLoadXmax = Nothing
                    L2.TotalLoadXmin = Nothing
                    L2.TotalLoadZcomp = Nothing
                    L2.TotalLoadZtension = Nothing
                    L2.TotalLoadMx = Nothing
                End If

            Catch ex As Exception

            End Try


        End Sub

        ''' <summary>
        ''' Grows every load by one stage, then grows the totals to match and seeds the new last
        ''' stage from the one before it; for example, three stages (upper bound 2) become four, and
        ''' totals index 3 copies index 2. With no loads, nothing changes.
        ''' </summary>
        Public Sub AddStage()
            On Error Resume Next

            Dim i As Integer
            If Not MyLoads Is Nothing Then
                For i = 0 To MyLoads.GetUpperBound(0)
                    MyLoads(i).AddStage()
                Next
                ' The first load's IsActive bound stands for the whole group, since every load was
                ' grown in the same loop just above.
                Dim ub As Integer = MyLoads(0).IsActive.GetUpperBound(0)
                ReDim Preserve TotalLoadXmax(ub)
                ReDim Preserve TotalLoadXmin(ub)
                ReDim Preserve TotalLoadZcomp(ub)
                ReDim Preserve TotalLoadZtension(ub)
                ReDim Preserve TotalLoadMx(ub)
                TotalLoadXmax(ub) = TotalLoadXmax(ub - 1)
                TotalLoadXmin(ub) = TotalLoadXmin(ub - 1)
                TotalLoadZcomp(ub) = TotalLoadZcomp(ub - 1)
                TotalLoadZtension(ub) = TotalLoadZtension(ub - 1)
                TotalLoadMx(ub) = TotalLoadMx(ub - 1)

            End If
        End Sub

        ''' <summary>
        ''' Only the loads lose the stage; the totals keep their length until ResizeResults runs
        ''' again through CalculateAllLoadsAllStages.
        ''' </summary>
        Public Sub DeleteStage(ByRef iST As Integer)
            On Error Resume Next
            Dim i As Integer
            If Not MyLoads Is Nothing Then
                For i = 0 To MyLoads.GetUpperBound(0)
                    MyLoads(i).DeleteStage(iST)
                Next

            End If
        End Sub

        ''' <summary>
        ''' Forwards to each load's InsertStage; as with DeleteStage, the totals are not resized
        ''' here.
        ''' </summary>
        Public Sub InsertStage(ByRef iST As Integer)
            On Error Resume Next
            Dim i As Integer
            If Not MyLoads Is Nothing Then
                For i = 0 To MyLoads.GetUpperBound(0)
                    MyLoads(i).InsertStage(iST)
                Next

            End If
        End Sub
        ''' <summary>
        ''' Copies stage i1 into stage i2 for every load, including the active flag, because True is
        ''' passed for optCopyActive.
        ''' </summary>
        Public Sub CopyStage(ByRef i1 As Integer, ByRef i2 As Integer)
            On Error Resume Next
            Dim i As Integer
            If Not MyLoads Is Nothing Then
                For i = 0 To MyLoads.GetUpperBound(0)
                    MyLoads(i).CopyStage(i1, i2, True)
                Next

            End If
        End Sub
        ''' <summary>
        ''' Converts the position with U.L and each load through its own ModifyUnits, rounds the
        ''' position to U.rL digits when DoRound is set, and scales the totals by U.F or U.M without
        ''' rounding them; for example, X = 10 with U.L = 2 becomes 20.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As ModMain.UnitConversion, ByVal DoRound As Boolean)
            On Error Resume Next
            Dim i As Integer
            X *= U.L
            Z *= U.L
            For i = 0 To MyLoads.GetUpperBound(0)
                MyLoads(i).ModifyUnits(U, DoRound)
            Next
            If DoRound Then
                X = Math.Round(X, U.rL)
                Z = Math.Round(Z, U.rL)
            End If

            For i = 0 To TotalLoadZcomp.GetUpperBound(0)
                TotalLoadZcomp(i) *= U.F
                TotalLoadZtension(i) *= U.F
                TotalLoadXmax(i) *= U.F
                TotalLoadXmin(i) *= U.F
                TotalLoadMx(i) *= U.M
            Next

        End Sub

        ''' <summary>
        ''' Removes load i by copying each later load into the slot before it and then trimming the
        ''' last slot; for example, upper bound 3 and i = 1 copy loads 2 and 3 into slots 1 and 2,
        ''' then shrink to upper bound 2. Removing the only load sets MyLoads to Nothing, and any
        ''' error jumps to Done.
        ''' </summary>
        Public Sub DeleteLoad(ByVal i As Integer)
            On Error GoTo Done
            Dim j, ub As Integer

            If MyLoads Is Nothing Then Exit Sub
            ub = MyLoads.GetUpperBound(0)
            If ub = 0 Then
                MyLoads = Nothing
            Else
                If i = ub Then
                    ReDim Preserve MyLoads(ub - 1)
                Else
                    For j = i To ub - 1
                        ' CopyTo writes into the object already in slot j, so that object is
                        ' overwritten in place rather than replaced.
                        MyLoads(j + 1).CopyTo(MyLoads(j))
                    Next

                    ReDim Preserve MyLoads(ub - 1)
                End If
            End If
Done:
        End Sub
        ''' <summary>
        ''' Appends a load whose stages run 0..nST, so nST is an upper bound, not a count. Like the
        ''' pile constructor, it makes the new load Type 1, active in every stage, with FX 0 and FY
        ''' 1, placed at the group position.
        ''' </summary>
        Public Sub AddLoad(ByVal nST As Integer)
            Dim ub As Integer

            ub = -1
            If MyLoads Is Nothing Then
            Else
                ub = MyLoads.GetUpperBound(0)
            End If

            ub += 1

            ReDim Preserve MyLoads(ub)
            MyLoads(ub) = New BasicLoad
            MyLoads(ub).ResetStages(nST)
            MyLoads(ub).Type = 1
            ' + binds tighter than &, so ub 2 gives the name "Load 3", a 1-based position.
            MyLoads(ub).Name = "Load " & ub + 1
            MyLoads(ub).SetIsPermanent()
            MyLoads(ub).SetActiveState(True)
            MyLoads(ub).SetLoadsStages(0, 1)
            MyLoads(ub).x = X
            MyLoads(ub).z = Z

        End Sub

        ''' <summary>
        ''' Maps the group position to pixels and draws this stage's totals as leaders from that
        ''' point. With OptCombineLatAxial it draws a single leader for the resultant of Xmax and
        ''' Zcomp; otherwise it draws a vertical leader for |Zcomp| and a horizontal one for the
        ''' larger-magnitude horizontal total.
        ''' </summary>
        Public Sub Draw(ByRef g As Graphics, ByVal MyStage As Integer, ByVal Xo As Integer, ByVal Yo As Integer, _
                        ByRef MyG As GraphSetting, ByVal MyI As ProjectInformation, ByVal SCLLOAD As Double, _
                        ByRef ShowTransparentB As Boolean, ByRef TranLevel As Integer, ByRef MyFont As Font, ByRef OptCombineLatAxial As Boolean)
            Dim Scale As Double
            Dim LeadL As Integer
            Scale = SCLLOAD
            LeadL = 8
            Dim P As New Pen(Color.DimGray)
            Dim B As New SolidBrush(Color.Red)
            Dim SCLX As Double
            Dim SCLY As Double
            SCLX = MyG.ScaleX
            SCLY = MyG.ScaleY

            Dim dirX, dirY, PN, TRUE_TYPE, TDIMB As Integer
            Dim Xmin, Zmin As Double
            ' With a reversed axis, the origin moves to the opposite limit and the direction
            ' becomes -1, so larger coordinates move toward smaller pixel values.
            If Not MyG.ReverseX Then
                dirX = 1
                Xmin = MyG.Xmin
            Else
                dirX = -1
                Xmin = MyG.Xmax
            End If
            If Not MyG.ReverseY Then
                dirY = 1
                Zmin = MyG.Ymin
            Else
                dirY = -1
                Zmin = MyG.Ymax
            End If

            P.Width = 1
            ' Implicit Double to Integer conversion rounds; for example, Xo 50, Xmin 0, ScaleX 10
            ' and X 2.5 give xx = 75.
            Dim xx As Integer = Xo + (X - Xmin) * dirX * SCLX
            Dim zz As Integer = Yo + (Z - Zmin) * dirY * SCLY

            Dim DER, AZ1, ADM As Double

            P.Color = Color.Red
            Dim RES As Double, ANG As Double

            Try
                ' Errors from the angle lookup are swallowed, which leaves ANG at 0.
                ANG = FindAnglefromX(TotalLoadXmax(MyStage), TotalLoadZcomp(MyStage), 0, 0)
            Catch ex As Exception
            End Try


            Dim MyDS As DataSeriesSettings
            MyDS.MarkSize = 3

            P.Width = 2
            P.Color = Color.Red
            P.DashStyle = Drawing2D.DashStyle.Solid

            MyDS.ForeColor = Color.Red
            MyDS.BackColor = Color.White
            MyDS.UseBackColor = True
            MyDS.MarkSize = 4
            MyDS.MarkStyle = 4


            If ShowTransparentB Then
                ' Keeps the RGB color and replaces only the alpha channel with TranLevel.
                P.Color = Color.FromArgb(TranLevel, P.Color.R, P.Color.G, P.Color.B)
                B.Color = Color.FromArgb(TranLevel, B.Color.R, B.Color.G, B.Color.B)
            End If
            ' Resultant magnitude rounded to 3 decimals; for example, Xmax 3 and Zcomp 4 give 5.
            RES = Math.Round((TotalLoadXmax(MyStage) ^ 2 + TotalLoadZcomp(MyStage) ^ 2) ^ 0.5, 3)
            If OptCombineLatAxial Then
                DrawLeader(g, xx, zz, RES * Scale, ANG, LeadL, 0, RES & " " & MyI.UnitF, P, MyFont)
            Else
                ANG = FindAnglefromX(0, TotalLoadZcomp(MyStage), 0, 0)
                RES = Math.Round(Math.Abs(TotalLoadZcomp(MyStage)), 3)
                DrawLeader(g, xx, zz, RES * Scale, ANG, LeadL, 0, RES & " " & MyI.UnitF, P, MyFont)
                ' The horizontal leader always uses angle 0, and the sign of RES * Scale sets
                ' which side it points to, while the label shows the absolute value.
                ANG = 0
                If TotalLoadXmax(MyStage) <> 0 Or TotalLoadXmin(MyStage) <> 0 Then
                    ' A tie in magnitude picks Xmax.
                    If Math.Abs(TotalLoadXmax(MyStage)) >= Math.Abs(TotalLoadXmin(MyStage)) Then
                        RES = Math.Round(TotalLoadXmax(MyStage), 3)
                    Else
                        RES = Math.Round(TotalLoadXmin(MyStage), 3)
                    End If

                    DrawLeader(g, xx, zz, RES * Scale, ANG, LeadL, 0, Math.Abs(RES) & " " & MyI.UnitF, P, MyFont)
                End If
            End If

            ' The mark is drawn after the leaders, so it sits on top of them.
            DrawMark(g, xx, zz, MyDS)
            P.Dispose()
            B.Dispose()
        End Sub

        'if is helical then we need to draw differently
        Public Sub Draw(ByRef g As Graphics, ByVal MyStage As Integer, ByVal Xo As Integer, ByVal Yo As Integer, _
                        ByRef MyG As GraphSetting, ByVal MyI As ProjectInformation, _
                        ByVal SCLLOAD As Double, _
                        ByRef ShowTransparentB As Boolean, ByRef TranLevel As Integer, _
                        ByRef MyFont As Font, ByRef MySP As MOD_PILE_DEEPFND.Helical_Pile, ByRef OptShowTensionB As Boolean, ByRef OptCombineLatAxial As Boolean)

            ' Helical overload: it uses the tension total instead of compression when
            ' OptShowTensionB is set, tilts the axial leader by the pile's Angle, and skips a
            ' horizontal leader that rounds to zero.
            Dim Scale As Double
            Dim LeadL As Integer
            Scale = SCLLOAD
            LeadL = 8
            Dim P As New Pen(Color.DimGray)
            Dim B As New SolidBrush(Color.Red)
            Dim SCLX As Double
            Dim SCLY As Double
            SCLX = MyG.ScaleX
            SCLY = MyG.ScaleY

            Dim dirX, dirY, PN, TRUE_TYPE, TDIMB As Integer
            Dim Xmin, Zmin As Double
            If Not MyG.ReverseX Then
                dirX = 1
                Xmin = MyG.Xmin
            Else
                dirX = -1
                Xmin = MyG.Xmax
            End If
            If Not MyG.ReverseY Then
                dirY = 1
                Zmin = MyG.Ymin
            Else
                dirY = -1
                Zmin = MyG.Ymax
            End If

            P.Width = 1
            Dim xx As Integer = Xo + (X - Xmin) * dirX * SCLX
            Dim zz As Integer = Yo + (Z - Zmin) * dirY * SCLY

            Dim DER, AZ1, ADM As Double

            P.Color = Color.Red
            Dim RES As Double, ANG As Double

            Try
                If OptShowTensionB = False Then
                    ANG = FindAnglefromX(TotalLoadXmax(MyStage), TotalLoadZcomp(MyStage), 0, 0)
                Else
                    ANG = FindAnglefromX(TotalLoadXmax(MyStage), TotalLoadZtension(MyStage), 0, 0)
                End If

                ' Adds the screen angle of a line at (90 - Angle) degrees, corrected for unequal
                ' axis scales; for example, Angle 90 adds atan(0) = 0, and Angle 45 with ScaleX
                ' equal to ScaleY adds atan(1) = pi/4.
                ANG += Math.Atan(Math.Tan(Math.PI / 2 - (MySP.Angle * Math.PI / 180)) * MyG.ScaleX / MyG.ScaleY)
            Catch ex As Exception
            End Try


            Dim MyDS As DataSeriesSettings
            MyDS.MarkSize = 3

            P.Width = 2
            P.Color = Color.Red
            P.DashStyle = Drawing2D.DashStyle.Solid

            MyDS.ForeColor = Color.Red
            MyDS.BackColor = Color.White
            MyDS.UseBackColor = True
            MyDS.MarkSize = 4
            MyDS.MarkStyle = 4


            If ShowTransparentB Then
                P.Color = Color.FromArgb(TranLevel, P.Color.R, P.Color.G, P.Color.B)
                B.Color = Color.FromArgb(TranLevel, B.Color.R, B.Color.G, B.Color.B)
            End If

            If OptCombineLatAxial Then
                'Draw All loads in the same, and therefore we don't need to draw Myload-horizintal
                If OptShowTensionB = False Then

                    ' The resultant uses Xmax together with whichever vertical total the tension
                    ' option selects.
                    RES = Math.Round((TotalLoadXmax(MyStage) ^ 2 + TotalLoadZcomp(MyStage) ^ 2) ^ 0.5, 3)
                Else
                    RES = Math.Round((TotalLoadXmax(MyStage) ^ 2 + TotalLoadZtension(MyStage) ^ 2) ^ 0.5, 3)
                End If

                DrawLeader(g, xx, zz, RES * Scale, ANG, LeadL, 0, RES & " " & MyI.UnitF, P, MyFont)
            Else
                If OptShowTensionB = False Then

                    ANG = FindAnglefromX(0, TotalLoadZcomp(MyStage), 0, 0)
                    ' This magnitude is not rounded before it is drawn and labelled.
                    RES = Math.Abs(TotalLoadZcomp(MyStage))
                Else
                    ANG = FindAnglefromX(0, TotalLoadZtension(MyStage), 0, 0)
                    RES = Math.Abs(TotalLoadZtension(MyStage))
                End If

                ANG += Math.Atan(Math.Tan(Math.PI / 2 - (MySP.Angle * Math.PI / 180)) * MyG.ScaleX / MyG.ScaleY)
                DrawLeader(g, xx, zz, RES * Scale, ANG, LeadL, 0, RES & " " & MyI.UnitF, P, MyFont)
                ' The horizontal leader is reset to angle 0 so the pile tilt does not rotate it.
                ANG = 0
                If TotalLoadXmax(MyStage) <> 0 Or TotalLoadXmin(MyStage) <> 0 Then
                    If Math.Abs(TotalLoadXmax(MyStage)) >= Math.Abs(TotalLoadXmin(MyStage)) Then
                        RES = Math.Round(TotalLoadXmax(MyStage), 3)
                    Else
                        RES = Math.Round(TotalLoadXmin(MyStage), 3)
                    End If
                    ' A horizontal total that rounds to zero, such as 0.0004, draws nothing.
                    If RES <> 0 Then
                        DrawLeader(g, xx, zz, RES * Scale, ANG, LeadL, 0, Math.Abs(RES) & " " & MyI.UnitF, P, MyFont)
                    End If
                End If
            End If

            DrawMark(g, xx, zz, MyDS)
        End Sub
        ''' <summary>
        ''' Returns False while the design section is not calculated. Otherwise it returns True when
        ''' ShowTensionB is set, or when ShowCriticalB is set and the compression check at MyN is
        ''' below the tension check; every other case returns False.
        ''' </summary>
        Public Function DetermineLoadDirection(ByRef MyN As Integer, ByRef DS As MOD_DesignSectionClass.DesignSection, ByRef SP As MOD_HelicalPileResults.HelicalPileResults, ByRef ShowCriticalB As Boolean, ByRef ShowTensionB As Boolean) As Boolean
            DetermineLoadDirection = False

            If DS.IsCalculated = False Then Exit Function

            If ShowTensionB Then
                DetermineLoadDirection = True
                Exit Function
            End If
            If ShowCriticalB Then

                If SP.StressCheckGEOcomp(MyN) < SP.StressCheckGEOtension(MyN) Then
                    DetermineLoadDirection = True
                End If

            Else

            End If
        End Function

        ''' <summary>
        ''' Marks a nonzero stage moment with a small circle, a 20-pixel horizontal stub and a
        ''' labelled angled leader. Its position comes from MyI.Left and MyI.Top, with the vertical
        ''' axis flipped, instead of from GraphSetting.
        ''' </summary>
        Public Sub DrawMoment(ByRef g As Graphics, ByRef MyN As Integer, ByRef SCLX As Double, ByRef SCLY As Double, ByRef Xo As Double, ByRef Zo As Double, ByRef MyI As ProjectInformation, ByRef SCLP As Double, ByRef MyF As Font)

            If TotalLoadMx(MyN) = 0 Then Exit Sub

            Dim c As Color = Color.Red
            Dim xp, zp, t As Double
            Dim rx, ry As Single
            Dim s As String
            Dim P As New Pen(Color.Red)
            Dim MyDS As DataSeriesSettings
            Dim B As New SolidBrush(Color.White)

            MyDS.AutoLine = False
            MyDS.MarkStyle = 1

            MyDS.MyPen = New Pen(Color.DarkGray)
            MyDS.MyPen.Width = 2
            MyDS.UseBackColor = True
            MyDS.BackColor = Color.White
            MyDS.ForeColor = Color.DarkGray

            xp = Xo + SCLX * (X - MyI.Left)
            ' Top - Z flips the vertical axis; for example, Top 0, Z -5, SCLY 10 and Zo 20 give zp
            ' = 70.
            zp = Zo + (MyI.Top - Z) * SCLY

            s = Math.Round(TotalLoadMx(MyN), 3) & " " & MyI.UnitM
            c = Color.Red
            P.Color = Color.Red
            MyDS.ForeColor = Color.Red

            Dim DX, DY As Integer
            DX = xp
            DY = zp
            ' Offsetting by 3 centers the 6 by 6 bounding box of the circle on the load point.
            rx = (xp - 3)
            ry = (zp - 3)
            g.FillEllipse(B, rx, ry, 6, 6)
            g.DrawEllipse(P, rx, ry, 6, 6)
            g.DrawLine(P, DX, DY, DX + 20, DY)
            ' The sign of the moment picks the leader direction: positive uses -pi/4 and negative
            ' uses pi/4.
            If TotalLoadMx(MyN) > 0 Then DrawLeaderAngle(g, xp, zp, 0, -Math.PI / 4, 2, 10, 20, s, c, MyF) Else If TotalLoadMx(MyN) < 0 Then DrawLeaderAngle(g, xp, zp, 0, Math.PI / 4, 2, 10, 20, s, c, MyF)

        End Sub
    End Class
    ''' <summary>
    ''' One load with a position and the stage arrays FX, FY, MX and IsActive, which must share one
    ''' upper bound; ResetStages, AddStage, InsertStage and DeleteStage change all four together.
    ''' </summary>
    Public Class BasicLoad

        Public Name As String

        Public FY() As Double, FX() As Double, MX() As Double
        Public x As Double, z As Double
        Public IsActive() As Boolean
        Public IsPermanent As Boolean
        ''' <summary>
        ''' Type drives both SetIsPermanent and the factors that SetSoilCaseLoadFactors returns in
        ''' CalculateStageLoad.
        ''' </summary>
        Public Type As Integer
        Public LoadIsULT As Boolean
        ''' <summary>
        ''' In this code it is only stored, copied and serialized.
        ''' </summary>
        Public IsSameAllStages As Boolean = True
        Public Sub New()

        End Sub


        ''' <summary>
        ''' Writes the scalar fields, then Stages as the stage upper bound and one StageConditions
        ''' element per stage; Booleans and numbers are written through implicit conversion to text.
        ''' </summary>
        Public Sub WriteToXML(ByRef w As XmlWriter, ByRef ID As String)

            Dim ST, i As Integer

            w.WriteStartElement("BasicLoad")
            w.WriteAttributeString("ID", ID)

            w.WriteElementString("Name", Name)
            w.WriteElementString("x", x)
            w.WriteElementString("z", z)
            w.WriteElementString("IsPermanent", IsPermanent)
            w.WriteElementString("Type", Type)
            w.WriteElementString("LoadIsULT", LoadIsULT)
            w.WriteElementString("IsSameAllStages", IsSameAllStages)

            ST = -1
            ' When the stage arrays were never sized, saving allocates one stage first, so writing
            ' changes the object to a single-stage load.
            If IsActive Is Nothing Then
                ReDim Preserve IsActive(0)
                ReDim Preserve FY(0)
                ReDim Preserve FX(0)
                ReDim Preserve MX(0)
                ST = 0
            End If
            ST = IsActive.GetUpperBound(0)
            w.WriteElementString("Stages", ST)

            For i = 0 To ST
                w.WriteStartElement("StageConditions")
                w.WriteAttributeString("ID", i)
                w.WriteElementString("IsActive", IsActive(i))
                w.WriteElementString("FX", FX(i))
                w.WriteElementString("FY", FY(i))
                w.WriteElementString("MX", MX(i))
                w.WriteEndElement()
            Next

            w.WriteEndElement()

        End Sub
        ''' <summary>
        ''' Stages must appear before any StageConditions, because it reallocates all four arrays
        ''' and discards earlier stage values. Each StageConditions ID picks the stage index, and
        ''' fields whose elements are missing keep their current values.
        ''' </summary>
        Public Sub ReadFromXML(ByRef XL As XmlNode)
            Dim S, T, U As XmlNode
            Dim j, i, ST As Integer


            For Each S In XL.ChildNodes

                Select Case S.LocalName
                    Case "Name" : Name = S.InnerText
                    Case "x" : x = S.InnerText
                    Case "z" : z = S.InnerText
                    Case "IsPermanent" : IsPermanent = S.InnerText
                    Case "Type" : Type = S.InnerText
                    Case "LoadIsULT" : LoadIsULT = S.InnerText
                    Case "IsSameAllStages" : IsSameAllStages = S.InnerText
                    Case "Stages"
                        ST = S.InnerText
                        ' A negative count is clamped, so -1 still gives one stage, index 0.
                        ST = Math.Max(ST, 0)
                        ReDim IsActive(ST)
                        ReDim FY(ST)
                        ReDim FX(ST)
                        ReDim MX(ST)
                    Case "StageConditions"
                        j = S.Attributes("ID").InnerText

                        For Each U In S.ChildNodes
                            Select Case U.LocalName
                                Case "IsActive" : IsActive(j) = U.InnerText
                                Case "FX" : FX(j) = U.InnerText
                                Case "FY" : FY(j) = U.InnerText
                                Case "MX" : MX(j) = U.InnerText


                            End Select

                        Next
                End Select
            Next


        End Sub
        ''' <summary>
        ''' Starts from False and sets True only for Types 0 and 3 through 11. Visual Basic cases do
        ''' not fall through, so the empty Case 2 leaves Type 2 False, as it does Types 1, 12 to 26
        ''' and any value not listed.
        ''' </summary>
        Public Sub SetIsPermanent()

            IsPermanent = False
            Select Case Type
                Case 0
                    IsPermanent = True
                Case 1

                Case 2
                Case 3
                    IsPermanent = True
                Case 4
                    IsPermanent = True
                Case 5
                    IsPermanent = True
                Case 6
                    IsPermanent = True
                Case 7
                    IsPermanent = True
                Case 8
                    IsPermanent = True
                Case 9
                    IsPermanent = True
                Case 10
                    IsPermanent = True
                Case 11
                    IsPermanent = True
                Case 12

                Case 13

                Case 14

                Case 15

                Case 16

                Case 17

                Case 18

                Case 19

                Case 20

                Case 21

                Case 22

                Case 23

                Case 24

                Case 25

                Case 26


            End Select

        End Sub


        ''' <summary>
        ''' ReDim Preserve sets the upper bound to nST: existing stages up to the smaller bound keep
        ''' their values, new ones start at 0 or False, and shrinking drops trailing stages.
        ''' </summary>
        Public Sub ResetStages(ByRef nST As Integer)

            ReDim Preserve FX(nST)
            ReDim Preserve FY(nST)
            ReDim Preserve MX(nST)
            ReDim Preserve IsActive(nST)

        End Sub


        ''' <summary>
        ''' Removes stage iST from all four arrays through Array_RemoveItem, and errors are skipped;
        ''' IsActive must not be Nothing for the bound check.
        ''' </summary>
        Public Sub DeleteStage(ByRef iST As Integer)
            On Error Resume Next
            Dim n As Integer = IsActive.GetUpperBound(0)
            If n >= 0 Then
                Array_RemoveItem(FX, iST)
                Array_RemoveItem(FY, iST)
                Array_RemoveItem(MX, iST)
                Array_RemoveItem(IsActive, iST)

            Else

            End If
        End Sub
        ''' <summary>
        ''' Needs IsActive already sized, because there is no error handler here; it grows by one
        ''' and copies the last stage, active flag included, into the new slot, so upper bound 2
        ''' becomes 3 with stage 3 equal to stage 2.
        ''' </summary>
        Public Sub AddStage()
            Dim n As Integer = IsActive.GetUpperBound(0) + 1
            ResetStages(n)
            CopyStage(n - 1, n, True)
        End Sub


        ''' <summary>
        ''' B2 is created when Nothing; ResetStages gives B2 this load's upper bound, and every
        ''' stage is then overwritten, so values preserved from B2 do not survive. Errors are
        ''' skipped by Resume Next.
        ''' </summary>
        Public Sub CopyTo(ByRef B2 As BasicLoad)
            Dim i, n As Integer
            On Error Resume Next
            If B2 Is Nothing Then B2 = New BasicLoad
            B2.Name = Name
            B2.x = x
            B2.z = z
            B2.Type = Type
            B2.LoadIsULT = LoadIsULT
            B2.IsPermanent = IsPermanent
            B2.IsSameAllStages = IsSameAllStages

            n = IsActive.GetUpperBound(0)
            B2.ResetStages(n)
            For i = 0 To n
                B2.IsActive(i) = IsActive(i)
                B2.FX(i) = FX(i)
                B2.FY(i) = FY(i)
                B2.MX(i) = MX(i)

            Next

        End Sub
        ''' <summary>
        ''' Copies the forces and moment of stage i1 into stage i2, and the active flag only when
        ''' optCopyActive is True; an index out of range skips the failing assignments.
        ''' </summary>
        Public Sub CopyStage(ByRef i1 As Integer, ByRef i2 As Integer, ByVal optCopyActive As Boolean)
            On Error Resume Next
            FX(i2) = FX(i1)
            FY(i2) = FY(i1)
            MX(i2) = MX(i1)

            If optCopyActive Then
                IsActive(i2) = IsActive(i1)
            End If
        End Sub

        ''' <summary>
        ''' Appends a stage, then shifts stages i1 and above up by one, working from the top down so
        ''' no value is overwritten before it moves. For example, A,B,C with i1 = 1 becomes A,B,C,C
        ''' and then A,B,B,C, leaving stage i1 as a copy for the caller to edit.
        ''' </summary>
        Public Sub InsertStage(ByRef i1 As Integer)
            Dim i, nST As Integer

            AddStage()
            nST = IsActive.GetUpperBound(0)

            For i = nST To i1 + 1 Step -1
                CopyStage(i - 1, i, True)
            Next

        End Sub
        ''' <summary>
        ''' Sets every stage regardless of its active flag, using IsActive for the stage bound.
        ''' </summary>
        Public Sub PassSameLoadToAllStages(ByRef FX1 As Double, ByRef FY1 As Double, ByRef MX1 As Double)
            Dim i, ub As Integer
            ub = IsActive.GetUpperBound(0)

            For i = 0 To ub
                FX(i) = FX1
                FY(i) = FY1
                MX(i) = MX1
            Next
        End Sub

        ''' <summary>
        ''' Scales the position by U.L, forces by U.F and moments by U.M, then rounds to U.rL, U.rF
        ''' and U.rM digits when DoRound is set; the stage bound is taken from FY.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As ModMain.UnitConversion, ByVal DoRound As Boolean)
            On Error Resume Next
            Dim i As Integer

            x *= U.L
            z *= U.L

            For i = 0 To FY.GetUpperBound(0)
                FY(i) *= U.F
                FX(i) *= U.F
                MX(i) *= U.M
            Next

            If DoRound Then
                x = Math.Round(x, U.rL)
                z = Math.Round(z, U.rL)

                For i = 0 To FY.GetUpperBound(0)
                    FY(i) = Math.Round(FY(i), U.rF)
                    FX(i) = Math.Round(FX(i), U.rF)
                    MX(i) = Math.Round(MX(i), U.rM)
                Next
            End If


        End Sub

        Public Sub SetActiveState(ByRef MyVal As Boolean)
            On Error Resume Next

            Dim i As Integer
            For i = 0 To IsActive.GetUpperBound(0)
                IsActive(i) = MyVal
            Next
        End Sub
        ''' <summary>
        ''' i2 is clamped to the last stage, so a large i2 reaches the end, and an i1 above that
        ''' clamp changes nothing.
        ''' </summary>
        Public Sub SetActiveState(ByRef MyVal As Boolean, ByRef i1 As Integer, ByRef i2 As Integer)
            On Error Resume Next

            Dim j As Integer
            For j = i1 To Math.Min(i2, IsActive.GetUpperBound(0))
                IsActive(j) = MyVal
            Next
        End Sub

        ''' <summary>
        ''' Applies to all stages; MX is not touched.
        ''' </summary>
        Public Sub SetLoadsStages(ByRef MyValX As Double, ByRef MyValY As Double)
            SetLoadsStages(MyValX, MyValY, 0, IsActive.GetUpperBound(0))

        End Sub
        ''' <summary>
        ''' Writes FX and FY over the clamped stage range and leaves MX as it was.
        ''' </summary>
        Public Sub SetLoadsStages(ByRef MyValX As Double, ByRef MyValY As Double, ByRef i1 As Integer, ByRef i2 As Integer)
            On Error Resume Next

            Dim j As Integer
            For j = i1 To Math.Min(i2, IsActive.GetUpperBound(0))
                FX(j) = MyValX
                FY(j) = MyValY
            Next
        End Sub

        ''' <summary>
        ''' Both factors default to 1 and may be replaced by SetSoilCaseLoadFactors for this Type
        ''' and case. POS_DIR &gt; 0 gives a non-negative force F_TILT_COMP and a negative force
        ''' F_TILT_TENS, while POS_DIR &lt;= 0 swaps them; for example, MyF -4 with POS_DIR 1 and
        ''' F_TILT_TENS 0.9 returns -3.6.
        ''' </summary>
        Public Function CalculateStageLoad(ByRef MyF As Double, ByRef S As MOD_SoilCodes.SoilCodeCase, ByRef POS_DIR As Integer) As Double
            Dim F_TILT_COMP As Double = 1
            Dim F_TILT_TENS As Double = 1
            MOD_SoilCodes.SetSoilCaseLoadFactors(Type, S, F_TILT_COMP, F_TILT_TENS)
            Dim Factor As Double = 1
            If POS_DIR > 0 Then
                If MyF >= 0 Then
                    Factor = F_TILT_COMP
                Else
                    Factor = F_TILT_TENS
                End If
            Else
                If MyF >= 0 Then
                    Factor = F_TILT_TENS
                Else
                    Factor = F_TILT_COMP
                End If
            End If
            Return MyF * Factor
        End Function

        ''' <summary>
        ''' Draws this load alone at its own x, z for one stage, using the same pixel mapping as
        ''' LoadGroup.Draw; the label is the bare resultant without a unit.
        ''' </summary>
        Public Sub DrawLoad(ByRef g As Graphics, ByVal MyStage As Integer, ByVal Xo As Integer, ByVal Yo As Integer, _
                            ByRef MyG As GraphSetting, ByVal MyI As ProjectInformation, ByVal SCLLOAD As Double, _
                            ByRef ShowTransparentB As Boolean, ByRef TranLevel As Integer, ByRef MyFont As Font)
            Dim Scale As Double
            Dim LeadL As Integer
            Scale = SCLLOAD
            LeadL = 8
            Dim P As New Pen(Color.DimGray)
            Dim B As New SolidBrush(Color.Red)
            Dim SCLX As Double
            Dim SCLY As Double
            SCLX = MyG.ScaleX
            SCLY = MyG.ScaleY

            Dim dirX, dirY, PN, TRUE_TYPE, TDIMB As Integer
            Dim Xmin, Zmin As Double
            If Not MyG.ReverseX Then
                dirX = 1
                Xmin = MyG.Xmin
            Else
                dirX = -1
                Xmin = MyG.Xmax
            End If
            If Not MyG.ReverseY Then
                dirY = 1
                Zmin = MyG.Ymin
            Else
                dirY = -1
                Zmin = MyG.Ymax
            End If

            P.Width = 1
            Dim xx As Integer = Xo + (x - Xmin) * dirX * SCLX
            Dim zz As Integer = Yo + (z - Zmin) * dirY * SCLY

            Dim DER, AZ1, ADM As Double
            Dim RES As Double, ANG As Double

            P.Color = Color.Red

            Try
                'Find angle for Load
                ANG = FindAnglefromX(FX(MyStage), FY(MyStage), 0, 0)
            Catch ex As Exception
            End Try
            If FY(MyStage) = 0 Then
                If FX(MyStage) >= 0 Then
                Else

                End If
            End If

            Dim DS As DataSeriesSettings
            DS.MarkSize = 3
            ' Inactive stages are drawn with a thin dashed gray line and a mark without back fill,
            ' so they stay visible but stand apart from active ones.
            If IsActive(MyStage) Then
                P.Width = 2
                P.Color = Color.Red
                P.DashStyle = Drawing2D.DashStyle.Solid

                DS.ForeColor = Color.Red
                DS.BackColor = Color.White
                DS.UseBackColor = True
                DS.MarkSize = 4
                DS.MarkStyle = 4
            Else
                P.Width = 1
                P.Color = Color.DimGray
                P.DashStyle = Drawing2D.DashStyle.Dash

                DS.ForeColor = Color.DimGray
                DS.BackColor = Color.White
                DS.UseBackColor = False
                DS.MarkSize = 4
                DS.MarkStyle = 4
            End If

            If ShowTransparentB Then
                P.Color = Color.FromArgb(TranLevel, P.Color.R, P.Color.G, P.Color.B)
                B.Color = Color.FromArgb(TranLevel, B.Color.R, B.Color.G, B.Color.B)
            End If
            ' Resultant of FX and FY rounded to 3 decimals; for example, FX 6 and FY 8 give 10.
            RES = Math.Round((FX(MyStage) ^ 2 + FY(MyStage) ^ 2) ^ 0.5, 3)
            DrawLeader(g, xx, zz, RES * Scale, ANG, LeadL, 0, RES, P, MyFont)
            DrawMark(g, xx, zz, DS)
            P.Dispose()
            B.Dispose()
        End Sub

        ''' <summary>
        ''' Fills s as 4 columns by (stages + 2) rows, indexed (column, row). Rows 0 and 1 hold the
        ''' two-line headers and stage i goes to row i + 2, so upper bound 2 gives ReDim s(3, 4). FX
        ''' is not listed, and inactive stages show N/A.
        ''' </summary>
        Public Sub GenerateTable(ByRef s(,) As String, ByRef MyI As ProjectInformation)
            Dim ub, i, T As Integer
            ub = IsActive.GetUpperBound(0)
            ReDim s(3, ub + 2)
            s(0, 0) = "Stage"
            s(0, 1) = "Number"

            s(1, 0) = "Load is"
            s(1, 1) = "Active"

            s(2, 0) = "Axial load"
            s(2, 1) = "(" & MyI.UnitF & ")"

            s(3, 0) = "Moment"
            s(3, 1) = "(" & MyI.UnitM & ")"

            For i = 0 To ub
                T = i + 2
                s(0, T) = i
                If IsActive(i) Then
                    s(1, T) = "Yes"
                    ' Values are rounded to the project's force and moment digits and converted to
                    ' strings implicitly.
                    s(2, T) = Math.Round(FY(i), MyI.RoundF)
                    s(3, T) = Math.Round(MX(i), MyI.RoundM)
                Else
                    s(1, T) = "No"
                    s(2, T) = "N/A"
                    s(3, T) = "N/A"
                End If
            Next

        End Sub

    End Class


End Module
