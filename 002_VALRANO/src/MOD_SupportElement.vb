' Models a 2D support member in a design section: a tieback, strut, slab, wire or pile that runs
' from a start point (x1, z1) to an end point (x2, z2) and has per-stage activity and prestress in
' StageInput. Each element keeps two mirror objects, MySupport and MyPile, which the drawing
' routines, editing forms and stage operations work on; SetSupport rebuilds MySupport from the
' element's own fields once the stage list is sized, and ReadFromXML ends by calling it.
' HandleFormLaunch loads the mirrors, opens an editing form and copies accepted values back. It
' then re-derives end points from tag connections through CheckCoordinates and moves elements tied
' to this one through CheckCoordinatesConnectedElements. The stage add, insert, copy and delete
' methods change StageInput, MySupport and MyPile.Pile together so their stage indices line up,
' and the XML methods round-trip lists as SupportElements/SupportElement nodes.
Imports System.Xml

Module MOD_SupportElement

    ''' <summary>
    ''' One support member with its geometry, connection tags and per-stage input; geometry is
    ''' stored here and pushed into MySupport or MyPile.Pile before drawing or editing.
    ''' </summary>
    Public Class SupportElement

        Public Name As String

        ''' <summary>
        ''' Kind of member, one of the Type_ constants; it picks the section list used with
        ''' SectionIndex, the drawing routine and the editing form.
        ''' </summary>
        Public Type As Integer
        Public Const Type_Tieback = 0
        Public Const Type_Strut = 1
        Public Const Type_Slab = 2
        Public Const Type_Wire = 3
        Public Const Type_Pile = 4

        Public Tag As String
        ''' <summary>
        ''' Index into P3.Tiebacks, P3.Struts or P3.Slabs, depending on Type, as used by
        ''' GetDescription and Draw.
        ''' </summary>
        Public SectionIndex As Integer = 0

        ''' <summary>
        ''' Tags of the items the ends attach to; a "SUP_" prefix is looked up as a Support and
        ''' "SUPE_" as another SupportElement through DS.TagManager.
        ''' </summary>
        Public ConnectStartItemTag As String
        Public ConnectEndItemTag As String

        ''' <summary>
        ''' Free and fixed lengths; a free end lies Lfree + Lfix from the start along Angle (see
        ''' CheckCoordinates, Case Else).
        ''' </summary>
        Public Lfree As Double
        Public Lfix As Double

        ''' <summary>
        ''' Offsets along the host member for the start (LOff1) and end (LOff2); CheckCoordinates
        ''' measures them from the host's reference point along the host's angle.
        ''' </summary>
        Public LOff1 As Double
        Public LOff2 As Double
        ''' <summary>
        ''' Connection codes read by CheckCoordinates: 99 attaches the end to a Support, 112 to
        ''' another SupportElement, and any other value leaves the end point set by length and
        ''' angle.
        ''' </summary>
        Public ConnectionTypeStart As Integer
        Public ConnectionTypeEnd As Integer

        Public S As Double 'spacing along the perpendicular
        ''' <summary>
        ''' Start and end coordinates plus Angle in degrees; with Angle 30 and length 6, the end
        ''' lies at x1 - 5.196 and z1 - 3, so a positive angle heads toward lower x and lower z.
        ''' </summary>
        Public x1 As Double
        Public z1 As Double
        Public x2 As Double
        Public z2 As Double
        Public Angle As Double

        ''' <summary>
        ''' One entry per stage, indices 0 to nST; other stage arrays are sized from its count.
        ''' </summary>
        Public StageInput As New List(Of SupportElementStageParameters)

        ''' <summary>
        ''' Mirror objects that the drawing and form code work on; MySupport serves tiebacks, struts
        ''' and slabs, and MyPile serves piles.
        ''' </summary>
        Public MySupport As New Support
        Public MyPile As New FootingPile

        ''' <summary>
        ''' Pile results, handed to the pile form only once the design section has been calculated.
        ''' </summary>
        Public MyRes As New HelicalPileResults

        Public FEMres() As supportElement_FEMresults


        ''' <summary>
        ''' Builds a list label from the name, the section name and the spacing rounded to 3 places
        ''' with the length unit; name "T1", section "Bar", S 2.54321 and unit "m" give "Tiedown:
        ''' T1, Bar/2.543m". Piles show only the name, and Type_Wire matches no case, so the
        ''' function returns Nothing for it.
        ''' </summary>
        Function GetDescription(ByRef P3 As Project3D_Deep) As String
            Select Case Type
                Case SupportElement.Type_Tieback
                    Return "Tiedown: " & Name & ", " & P3.Tiebacks(SectionIndex).Name & "/" & Math.Round(S, 3) & P3.GeneralInfo.UnitL

                Case SupportElement.Type_Strut
                    Return "Steel member: " & Name & ", " & P3.Struts(SectionIndex).Name & "/" & Math.Round(S, 3) & P3.GeneralInfo.UnitL
                Case SupportElement.Type_Slab
                    Return "Slab: " & Name & ", " & P3.Slabs(SectionIndex).Name & "/" & Math.Round(S, 3) & P3.GeneralInfo.UnitL
                Case SupportElement.Type_Pile
                    Return "Pile:" & Name
            End Select
        End Function

        Sub SetCoordinates(ByRef DS As DesignSection)

        End Sub

        ''' <summary>
        ''' Replaces the stage list with nST + 1 default entries and gives the pile a fresh IsActive
        ''' array of the same length, so nST 3 gives stages 0 to 3. Any earlier stage input is
        ''' dropped.
        ''' </summary>
        Sub SetStages(ByRef nST As Integer)

            StageInput.Clear()
            For i = 0 To nST
                StageInput.Add(New SupportElementStageParameters)
            Next
            MyPile.Pile.IsActive = New Boolean(nST) {}
        End Sub


        ''' <summary>
        ''' Rebuilds MySupport from this element's fields; the stage count comes from StageInput, so
        ''' the stage list must be filled first. With an empty list MyNST is -1 and the activity
        ''' loop does not run.
        ''' </summary>
        Sub SetSupport()
            Dim MyNST As Integer = StageInput.Count - 1
            ' MySupport is resized to MyNST before the loop below writes its IsActive entries 0 to
            ' MyNST.
            Redim_Support_Nstages(MySupport, MyNST, -1)
            REDIM_Support_Parameters(MyNST, MySupport)
            MySupport.Lfree = Lfree
            MySupport.Lfix = Lfix
            MySupport.X = x1
            MySupport.Z = z1
            MySupport.Angle = Angle
            ' Element type codes map onto different Support type codes (0 to 0, 1 to 2, 2 to 3);
            ' wire and pile elements leave MySupport.Type as it was.
            Select Case Type
                Case 0
                    MySupport.Type = 0
                Case 1
                    MySupport.Type = 2
                Case 2
                    MySupport.Type = 3
            End Select
            For i = 0 To MyNST
                MySupport.IsActive(i) = IsActive(i)
            Next
        End Sub
        ''' <summary>
        ''' Sets the active flag for stages MyN1 to MyN2 inclusive; StageInput is always updated
        ''' first, and the mirror arrays are then written inside a Try, so an exception there ends
        ''' the loop without undoing the StageInput change.
        ''' </summary>
        Sub SetActive(ByRef MyN1 As Integer, ByRef MyN2 As Integer, ByRef val As Boolean)
            For i = MyN1 To MyN2
                StageInput(i).IsActive = val
            Next
            Try
                For j = MyN1 To MyN2
                    MySupport.IsActive(j) = val
                    MyPile.Pile.IsActive(j) = val
                Next
            Catch ex As Exception

            End Try

        End Sub
        ''' <summary>
        ''' Clamps the stage to the last stored one, so with 3 entries a request for stage 5 reads
        ''' entry 2; an empty list gives index -1, which the List indexer rejects.
        ''' </summary>
        Function IsActive(ByRef myn1 As Integer) As Boolean
            Dim iST As Integer = Math.Min(myn1, StageInput.Count - 1)
            Return StageInput(iST).IsActive
        End Function


        ''' <summary>
        ''' Replaces the caller's S2 with a new element and fills it; stage entries are cloned one
        ''' by one so the copy shares no stage objects. The tag is copied only when OptCopyTag is
        ''' True, and otherwise the copy's Tag stays Nothing.
        ''' </summary>
        Public Sub CopyTo(ByRef S2 As SupportElement, ByRef OptCopyTag As Boolean)
            S2 = New SupportElement
            S2.Name = Name
            If Not OptCopyTag Then
            Else
                S2.Tag = Tag
            End If
            S2.Type = Type
            S2.Angle = Angle
            S2.SectionIndex = SectionIndex
            S2.ConnectEndItemTag = ConnectEndItemTag
            S2.ConnectionTypeEnd = ConnectionTypeEnd
            S2.ConnectionTypeStart = ConnectionTypeStart
            S2.ConnectStartItemTag = ConnectStartItemTag
            S2.Lfix = Lfix
            S2.Lfree = Lfree
            S2.LOff1 = LOff1
            S2.LOff2 = LOff2
            S2.S = S
            S2.x1 = x1
            S2.x2 = x2
            S2.z1 = z1
            S2.z2 = z2

            ' Each stage is copied into a new SupportElementStageParameters instead of adding the
            ' same reference to both lists.
            For Each st As SupportElementStageParameters In StageInput
                Dim s1 As New SupportElementStageParameters
                st.CopyTo(s1)
                S2.StageInput.Add(s1)
            Next

            VALRANO.CopySupport(MySupport, S2.MySupport, False, True, True)
            MyPile.Copy(S2.MyPile)
        End Sub
        Public Sub CopyAxLoads(ByRef S2 As SupportElement)

        End Sub
        Public Sub CopyFEMresults(ByRef S2 As SupportElement)
            S2.FEMres = Nothing
            If FEMres Is Nothing Then Exit Sub



        End Sub


        ''' <summary>
        ''' Draws through the routine that matches Type, with the section that SectionIndex picks
        ''' from P3; slabs also get a surcharge drawn in green using the module-level MyFontMedium,
        ''' and piles are drawn active or inactive from IsActive(MyN).
        ''' </summary>
        Public Sub Draw(ByRef g As System.Drawing.Graphics, ByRef MyG As GraphSetting, ByRef xo As Integer, ByRef yo As Integer, ByRef MyN As Integer, ByRef MyI As ProjectInformation, ByRef ShowTransparentB As Boolean, ByRef TranLevel1 As Integer, ByRef ShowStressCheckB As Boolean, ByRef ResultOptionB As Integer, ByRef MyFont As Font, ByRef DS As DesignSection, ByRef OptShowTiebackDimB As Boolean, ByRef P3 As Project3D_Deep, ByRef SCLLOAD As Double)

            Select Case Type
                Case SupportElement.Type_Tieback
                    Dim TB As New Support
                    DrawDeepEX2D.DrawTieback(g, MySupport, P3.Tiebacks(SectionIndex), MyN, xo, yo, MyG, MyI, ShowTransparentB, TranLevel1, ShowStressCheckB, ResultOptionB, MyFont, OptShowTiebackDimB, DS)
                Case SupportElement.Type_Strut
                    DrawDeepEX2D.DrawRaker(g, MySupport, P3.Struts(SectionIndex), MyN, xo, yo, MyG, MyI, ShowTransparentB, TranLevel1, ShowStressCheckB, ResultOptionB, MyFont, DS)
                Case SupportElement.Type_Slab
                    DrawConcreteElem(g, MySupport, P3.Slabs(SectionIndex), MyN, xo, yo, MyG, MyI, ShowTransparentB, TranLevel1, ShowStressCheckB, ResultOptionB, MyFont, DS)
                    DrawSurcharge(g, MyN, xo, yo, MyG, MyI, SCLLOAD, ShowTransparentB, TranLevel1, MyFontMedium, Drawing.Color.Green)
                Case SupportElement.Type_Pile
                    MyPile.DrawSide(g, MyG, MyN, xo, yo, MyI, P3.NonHelicalSections, P3.HelicalAnchors, ShowTransparentB, TranLevel1, MyFont, ResultOptionB, IsActive(MyN), 0)

            End Select

        End Sub
        ''' <summary>
        ''' Draws a slab as a filled band when it is active at MyStage or as a single line when it
        ''' is not, then adds the prestress label and, on request, the stress-check label.
        ''' </summary>
        Public Sub DrawConcreteElem(ByRef g As System.Drawing.Graphics, ByRef MySP As Support, ByRef MyST As ConcreteSection, ByVal MyStage As Integer, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As GraphSetting, ByVal MyI As ProjectInformation, ByRef ShowTransparentB As Boolean, ByRef TranLevel As Integer, ByRef ShowStressCheckB As Boolean, ByRef ResultOptionB As Integer, ByRef MyFont As Font, ByRef DS As DesignSection)
            Dim MyX1, MyY1, MyX2, MyY2, MyX3, MyY3, MyX4, MyY4 As Integer
            Dim MyPen As New Pen(Drawing.Color.DimGray)
            Dim myX, myY As Single
            Dim MyBrush As New SolidBrush(Drawing.Color.LightGray)
            Dim ScaleX = MyG.ScaleX
            Dim ScaleY = MyG.ScaleY
            Dim iX, iY As Integer
            Dim Xstart, ystart As Double
            ' Divisor that turns section height H into plotted thickness: 12 when UnitSystem is
            ' below 2, otherwise 72 / 0.72 = 100.
            Dim t1 As Double = 12
            If MyI.UnitSystem >= 2 Then
                t1 = 72 / 0.72
            End If
            ' Reversed axes flip the sign and start the mapping from the maximum, so pixel = Xo +
            ' (x - Xstart) * iX * ScaleX; Xmin 0, ScaleX 10, Xo 50 and x 3 give 80.
            If Not MyG.ReverseX Then iX = 1 Else iX = -1
            If Not MyG.ReverseY Then
                iY = 1
            Else
                iY = -1
            End If
            If MyG.ReverseX Then
                Xstart = MyG.Xmax
            Else
                Xstart = MyG.Xmin
            End If
            If iY = -1 Then
                ystart = MyG.Ymax
            Else
                ystart = MyG.Ymin
            End If

            Dim X = MySP.X
            MyX1 = Xo + ((X) - Xstart) * iX * ScaleX
            MyY1 = Yo + (MySP.Z - ystart) * iY * ScaleY
            MyX3 = MyX1
            MyY4 = MyY1
            ' Far end of the free length, traced back from the start along Angle and converted
            ' with the same mapping.
            MyX2 = Xo + (((X) - MySP.Lfree * Math.Cos(MySP.Angle * PI / 180)) - Xstart) * iX * ScaleX
            MyY2 = Yo + (MySP.Z - MySP.Lfree * Math.Sin(MySP.Angle * PI / 180) - ystart) * iY * ScaleY

            Dim MyAngle As Double = MySP.Angle * Math.PI / 180
            Dim GPath As New System.Drawing.Drawing2D.GraphicsPath
            ' Band thickness in pixels, never below 2; H 12, ScaleX 10 and t1 12 give 0.5 * 12 *
            ' 10 / 12 = 5.
            Dim wSlab As Integer = Math.Max(2, 0.5 * MyST.H * ScaleX / t1)
            MyPen.Width = wSlab
            MyPen.Color = Drawing.Color.DimGray
            MyPen.DashStyle = Drawing2D.DashStyle.Dash
            ' Transparency keeps the RGB of pen and brush and replaces only alpha with TranLevel.
            If ShowTransparentB Then
                MyPen.Color = Drawing.Color.FromArgb(TranLevel, MyPen.Color.R, MyPen.Color.G, MyPen.Color.B)
                MyBrush.Color = Drawing.Color.FromArgb(TranLevel, MyBrush.Color.R, MyBrush.Color.G, MyBrush.Color.B)
            End If
            ' Active members get a solid 1-pixel black outline around a filled polygon; the wide
            ' dashed pen set above is used only in the inactive case.
            If MySP.IsActive(MyStage) = True Then  'if it is active
                MyPen.DashStyle = Drawing2D.DashStyle.Solid
                Dim MyStressColor As System.Drawing.Color
                MyPen.Width = 1
                MyPen.Color = Drawing.Color.Black

                If ShowTransparentB Then
                    MyPen.Color = Drawing.Color.FromArgb(TranLevel, MyPen.Color.R, MyPen.Color.G, MyPen.Color.B)
                End If
                MyY4 = MyY1 - wSlab
                myY = MyY2 - wSlab

                ' The perpendicular offset is used when |sin(Angle)| is at least sin 60° (about
                ' 0.866), that is for members within 30° of vertical; at Angle 90 the corners
                ' shift ±wSlab in x only.
                Dim MyAngM As Double = 60
                Dim MyAngX = Math.Sin(RAD(MyAngM))
                Dim MyAngXo = Math.Abs(Math.Sin(RAD(MySP.Angle)))
                If MyAngXo >= MyAngX Then
                    MyX3 = MyX1 + wSlab * Math.Sin(MyAngle)
                    MyX1 = MyX1 - wSlab * Math.Sin(MyAngle)
                    myX = MyX2 + wSlab * Math.Sin(MyAngle)
                    MyX2 = MyX2 - wSlab * Math.Sin(MyAngle)
                    MyY4 = MyY1 + wSlab * Math.Cos(MyAngle)
                    MyY1 = MyY1 - wSlab * Math.Cos(MyAngle)
                    myY = MyY2 + wSlab * Math.Cos(MyAngle)
                    MyY2 = MyY2 - wSlab * Math.Cos(MyAngle)

                    GPath.AddLine(MyX1, MyY1, MyX2, MyY2)
                    GPath.AddLine(MyX2, MyY2, myX, myY)
                    GPath.AddLine(myX, myY, MyX3, MyY4)
                    GPath.AddLine(MyX3, MyY4, MyX1, MyY1)
                Else
                    ' Flatter members get a band built from vertical offsets of ±wSlab at each
                    ' end, which keeps a visible thickness when the member is near level.
                    GPath.AddLine(MyX1, MyY4, MyX2, myY)
                    GPath.AddLine(MyX2, MyY2 - wSlab, MyX2, MyY2 + wSlab)
                    GPath.AddLine(MyX2, MyY2 + wSlab, MyX1, MyY1 + wSlab)
                    GPath.AddLine(MyX1, MyY1 + wSlab, MyX1, MyY1 - wSlab)

                End If


                ' With stress checking on, the fill color comes from the member's stress result
                ' for this stage.
                If ShowStressCheckB = True Then
                    MyBrush.Color = DrawDeepEX2D.SupportStressColor(MySP, MyStage, 1, ResultOptionB)
                End If

                g.FillPath(MyBrush, GPath)
                g.DrawPath(MyPen, GPath)
            End If

            ' The inactive line uses the pen from the setup above: dashed, DimGray and wSlab wide.
            If (MySP.IsActive(MyStage) = False) Then
                g.DrawLine(MyPen, MyX1, MyY1, MyX2, MyY2) 'the case it is not active
            End If

            'Prestress value
            Dim myString As String
            ' The prestress label shows force per spacing; Prestress 100 and S 2 give "p 50" plus
            ' units, and axisymmetric sections also scale it by cos(AnglePlane). The text uses the
            ' fill brush, so it takes any stress color set above.
            If MySP.IsPrestressed(MyStage) = True Then
                If DS.ShapeType <> MOD_DesignSectionClass.ShapeType.Axisymmetric Then
                    myString = "p " & Math.Round(MySP.Prestress(MyStage) / MySP.S, 2) & MyI.UnitF & "/" & MyI.UnitL
                Else
                    myString = "p " & Math.Round(Math.Cos(MySP.AnglePlane * PI / 180) * MySP.Prestress(MyStage) / MySP.S, 2) & MyI.UnitF & "/" & MyI.UnitL
                End If
                ' The label is roughly centered between the band corners by moving it left 5
                ' pixels per character.
                myX = (MyX3 + MyX2) / 2 - myString.Length * 5
                myY = (MyY4 + MyY2) / 2 - 6
                g.DrawString(myString, MyFont, MyBrush, myX, myY)

            End If

            ' The stage stress ratio is replaced by the envelope maximum when Show_Envelopes is
            ' set and by the global maximum when Show_GlobalEnvelopes is set, so the global value
            ' wins if both are on.
            Try
                If MySP.IsActive(MyStage) = True And ShowStressCheckB = True Then
                    Dim MyS As String : MyS = Math.Round(MySP.StressCheckSTR(MyStage), 3)
                    If Show_Envelopes = True Then
                        MyS = Math.Round(MySP.StressCheckMaxSTR, 3)
                    End If
                    If Show_GlobalEnvelopes = True Then
                        MyS = Math.Round(MySP.StressCheckMaxSTRGlobal, 3)
                    End If

                    MyS = "STR= " & MyS
                    ' On-screen slope of the member, taking account of unequal x and y scales; the
                    ' text is rotated by its negative so it follows the drawn band.
                    Dim Ang As Double = Math.Atan((Math.Sin(MySP.Angle * PI / 180) * MyG.ScaleY) / (Math.Cos(MySP.Angle * PI / 180) * MyG.ScaleX)) * 180 / PI
                    myX = (MyX2 + MyX1) / 2
                    myY = (MyY4 + MyY2) / 2 - wSlab / 2
                    DrawRotatedText(g, MyS, -Ang, myX, myY, MyFont, Brushes.Black)

                End If
            Catch ex As Exception

            End Try

            MyPen.Dispose()
            MyBrush.Dispose()
            GPath.Dispose()

        End Sub
        ''' <summary>
        ''' Draws the slab surcharge as load arrows at both ends joined into a band; it returns at
        ''' once if the element is inactive at the stage or the load at the clamped stage is zero.
        ''' </summary>
        Sub DrawSurcharge(ByRef g As System.Drawing.Graphics, ByVal MyStage1 As Integer, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As GraphSetting, ByVal MyI As ProjectInformation, ByVal SCLLoad As Double, ByRef ShowTransparentB As Boolean, ByRef TranLevel As Integer, ByRef MyFont As Font, MyC As Drawing.Color)
            If IsActive(MyStage1) = False Then Exit Sub
            ' The stage is clamped to the last index of the load array, so later stages reuse the
            ' last load.
            Dim MyN1 = Math.Min(MyStage1, MySupport.wL.GetUpperBound(0))
            If MySupport.wL(MyN1) = 0 Then Exit Sub
            Dim MyF As Integer = 8
            Dim MyQ As Double = SCLLoad
            Dim MyL As Integer = 8
            Dim L1, L2 As Integer
            Dim i As Integer
            Dim MyX1, MyY1, MyX2, MyY2, MyX3, MyY3, MyX4, MyY4 As Integer
            Dim MyPen As New Pen(Drawing.Color.DimGray)
            Dim X, Y As Single
            Dim MyBrush As New SolidBrush(MyC)
            Dim ScaleX = MyG.ScaleX
            Dim ScaleY = MyG.ScaleY
            Dim iX, iY As Integer
            Dim Xstart, ystart As Double
            Dim MySurOpt As Integer = 0

            If Not MyG.ReverseX Then iX = 1 Else iX = -1
            If Not MyG.ReverseY Then
                iY = 1
            Else
                iY = -1
            End If
            If MyG.ReverseX Then
                Xstart = MyG.Xmax
            Else
                Xstart = MyG.Xmin
            End If
            If iY = -1 Then
                ystart = MyG.Ymax
            Else
                ystart = MyG.Ymin
            End If

            MyPen.Width = 1

            MyX1 = Xo + (x1 - Xstart) * iX * ScaleX
            MyY1 = Yo + (z1 - ystart) * iY * ScaleY
            MyPen.Color = MyC

            If IsActive(MyN1) = False Then
                MyPen.Color = Drawing.Color.DimGray
                MyBrush.Color = Drawing.Color.DimGray
            End If

            If ShowTransparentB Then
                MyPen.Color = Drawing.Color.FromArgb(TranLevel, MyPen.Color.R, MyPen.Color.G, MyPen.Color.B)
                MyBrush.Color = Drawing.Color.FromArgb(TranLevel, MyBrush.Color.R, MyBrush.Color.G, MyBrush.Color.B)
            End If


            Dim Ang As Double
            Dim DeepExVal As Double
            ' Index 0 and 1 hold the two end points; the load vector is perpendicular to the
            ' member, (-wL·sin, -wL·cos), so Angle 0 and wL 10 give (0, -10).
            Dim MyDXP(0 To 1), MyDYP(0 To 1), MyDX(0 To 1), MyDY(0 To 1) As Double
            MyDXP(0) = x1
            MyDYP(0) = z1
            MyDX(0) = -MySupport.wL(MyN1) * Math.Sin(RAD(Angle))
            MyDY(0) = -MySupport.wL(MyN1) * Math.Cos(RAD(Angle))
            MyDXP(1) = x2
            MyDYP(1) = z2
            MyDY(1) = MyDY(0)
            MyDX(1) = MyDX(0)

            Dim ix1 As Integer = Xo + (MyDXP(0) - Xstart) * iX * ScaleX
            Dim iY1 As Integer = Yo + (MyDYP(0) - ystart) * iY * ScaleY
            Dim ix2 As Integer = ix1
            Dim iY2 As Integer = iY1

            If IsActive(MyN1) = True Then
                MyPen.Color = MyC
                MyPen.Width = 2
                MyPen.DashStyle = Drawing2D.DashStyle.Solid
            Else
                MyPen.Color = Drawing.Color.DimGray
                MyPen.Width = 1
                MyPen.DashStyle = Drawing2D.DashStyle.Dash
            End If


            If ShowTransparentB Then
                MyPen.Color = Drawing.Color.FromArgb(TranLevel, MyPen.Color.R, MyPen.Color.G, MyPen.Color.B)
            End If
            ' At each end DrawLeader draws an arrow scaled by SCLLoad and labeled with the load
            ' value; the two DrawLine calls link this end to the previous one, degenerate on the
            ' first pass and closing the band on the second.
            For i = 0 To 1
                MyX1 = Xo + (MyDXP(i) - Xstart) * iX * ScaleX
                MyY1 = Yo + (MyDYP(i) - ystart) * iY * ScaleY
                MyX2 = MyX1 - MyDX(i) * MyQ
                MyY2 = MyY1 - MyDY(i) * MyQ
                ' When MyDY is 0 (vertical member), double division gives infinity and Atan
                ' returns ±π/2; the early exit for zero load keeps both parts from being zero
                ' here.
                Ang = Math.Atan(MyDX(i) / MyDY(i))
                DeepExVal = Math.Round((MyDX(i) ^ 2 + MyDY(i) ^ 2) ^ 0.5, 3)


                DrawLeader(g, MyX1, MyY1, DeepExVal * MyQ, PI / 2 - Ang, MyL, 0, MySupport.wL(MyN1), MyPen, MyFont)

                g.DrawLine(MyPen, MyX2, MyY2, ix1, iY1)
                g.DrawLine(MyPen, MyX1, MyY1, ix2, iY2)
                ix1 = MyX2 : iY1 = MyY2
                ix2 = MyX1 : iY2 = MyY1
            Next
            ' For a level member with both ends at the same z, extra unlabeled arrows go every 50
            ' pixels between the ends, 50 pixels in from each; ends at 100 and 300 pixels give
            ' arrows at 150, 200 and 250, and none are drawn unless the second end is more than
            ' 100 pixels to the right.
            If ((MyDX(0) = 0) And (MyDX(1) = 0)) Then
                If ((MyDYP(0) = MyDYP(1)) And (MyDY(0) = MyDY(1))) Then
                    i = 0
                    MyX2 = Xo + (MyDXP(i) - Xstart) * iX * ScaleX
                    MyY2 = Yo + (MyDYP(i) - ystart) * iY * ScaleY
                    Ang = Math.Atan(MyDX(i) / MyDY(i))
                    MyX1 = Xo + (MyDXP(1) - Xstart) * iX * ScaleX
                    MyY1 = MyY2
                    DeepExVal = Math.Round((MyDX(0) ^ 2 + MyDY(0) ^ 2) ^ 0.5, 3)
                    For j = MyX2 + 50 To MyX1 - 50 Step 50
                        DrawLeader(g, j, MyY2, DeepExVal * MyQ, PI / 2 - Ang, MyL, 0, "", MyPen, MyFont)
                    Next
                End If
            End If

            MyPen.Dispose()
            MyBrush.Dispose()
        End Sub

        ''' <summary>
        ''' Serializes the list to tab-indented XML through WriteElementsToXML; any exception gives
        ''' an empty string instead of partial output.
        ''' </summary>
        Public Shared Function writeElementsToXMLString(ByRef T As List(Of SupportElement)) As String
            Dim sb As New System.Text.StringBuilder
            Try

                Dim xws As New XmlWriterSettings
                xws.Indent = True
                xws.IndentChars = vbTab
                xws.Encoding = New System.Text.UTF8Encoding
                Dim x As System.Xml.XmlWriter = System.Xml.XmlWriter.Create(sb, xws)

                WriteElementsToXML(x, T)

                x.Flush()
                x.Close()
            Catch ex As Exception
                Return ""
            End Try

            Return sb.ToString
        End Function

        ''' <summary>
        ''' Clears NH and fills it from a "SupportElements" root; child nodes other than
        ''' "SupportElement" are ignored. On an exception it returns False, and NH keeps whatever
        ''' was read before the failure.
        ''' </summary>
        Public Shared Function readXMLString(ByRef xml As String, ByRef NH As List(Of SupportElement)) As Boolean
            NH.Clear()
            Dim x As XmlNodeList
            Try
                Dim reader As System.Xml.XmlReader
                reader = System.Xml.XmlReader.Create(New System.IO.StringReader(xml))
                Dim doc As New XmlDocument

                doc.Load(reader)
                x = doc.SelectNodes("/SupportElements")
                For Each n As Xml.XmlNode In x
                    Select Case n.LocalName
                        Case "SupportElements"
                            For Each n2 As Xml.XmlNode In n.ChildNodes
                                Select Case n2.LocalName
                                    Case "SupportElement"
                                        Dim p2 As New SupportElement
                                        p2.ReadFromXML(n2.ChildNodes)
                                        NH.Add(p2)
                                End Select
                            Next

                    End Select
                Next
                reader.Close()
            Catch ex As Exception
                Return False
            End Try
            Return True
        End Function
        ''' <summary>
        ''' Writes the root with the element count as its ID attribute and numbers the children from
        ''' 0.
        ''' </summary>
        Shared Sub WriteElementsToXML(ByRef x As System.Xml.XmlWriter, ByRef SP As List(Of SupportElement), Optional GENNAME As String = "SupportElements")

            x.WriteStartElement(GENNAME)
            x.WriteAttributeString("ID", SP.Count)
            Dim N As Integer = -1
            For Each S As SupportElement In SP
                N += 1
                S.WriteToXML(x, N)
            Next
            x.WriteEndElement()

        End Sub
        ''' <summary>
        ''' Writes only input fields and the stage list; MySupport is not written because
        ''' ReadFromXML rebuilds it through SetSupport. Numbers and flags go through VB's implicit
        ''' string conversion here and back again in ReadFromXML.
        ''' </summary>
        Sub WriteToXML(ByRef x As System.Xml.XmlWriter, ByRef ID As String)

            x.WriteStartElement("SupportElement")
            x.WriteAttributeString("ID", ID)
            x.WriteElementString("Name", Name)
            x.WriteElementString("Type", Type)
            x.WriteElementString("Tag", Tag)
            x.WriteElementString("SectionIndex", SectionIndex)

            x.WriteElementString("ConnectStartItemTag", ConnectStartItemTag)
            x.WriteElementString("ConnectEndItemTag", ConnectEndItemTag)

            x.WriteElementString("Lfree", Lfree)
            x.WriteElementString("Lfix", Lfix)

            x.WriteElementString("LOff1", LOff1)
            x.WriteElementString("LOff2", LOff2)
            x.WriteElementString("ConnectionTypeStart", ConnectionTypeStart)
            x.WriteElementString("ConnectionTypeEnd", ConnectionTypeEnd)

            x.WriteElementString("S", S)
            x.WriteElementString("x1", x1)
            x.WriteElementString("z1", z1)
            x.WriteElementString("x2", x2)
            x.WriteElementString("z2", z2)
            x.WriteElementString("Angle", Angle)

            Dim StageID As Integer = -1
            For Each S As SupportElementStageParameters In StageInput
                StageID += 1
                S.WriteToXML(x, StageID)
            Next
            MyPile.WriteToXML(x)
            x.WriteEndElement()

        End Sub

        ''' <summary>
        ''' Reads a node list that is already at the SupportElement level, replacing the contents of
        ''' SP.
        ''' </summary>
        Shared Sub ReadXMLlist(ByRef x As System.Xml.XmlNodeList, ByRef SP As List(Of SupportElement))
            SP.Clear()
            For Each n1 As XmlNode In x

                Select Case n1.LocalName
                    Case "SupportElement"
                        Dim S As New SupportElement
                        S.ReadFromXML(n1.ChildNodes)
                        SP.Add(S)
                End Select
            Next
        End Sub

        ''' <summary>
        ''' Matches child nodes by name, so their order does not matter and missing fields keep
        ''' their current values; stages are appended in document order after the clear.
        ''' </summary>
        Sub ReadFromXML(ByRef x1 As System.Xml.XmlNodeList)
            StageInput.Clear()
            For Each x2 As Xml.XmlNode In x1
                Select Case x2.LocalName
                    Case "Name" : Name = x2.InnerText
                    Case "Type" : Type = x2.InnerText
                    Case "Tag" : Tag = x2.InnerText
                    Case "SectionIndex" : SectionIndex = x2.InnerText

                    Case "ConnectStartItemTag" : ConnectStartItemTag = x2.InnerText
                    Case "ConnectEndItemTag" : ConnectEndItemTag = x2.InnerText

                    Case "Lfree" : Lfree = x2.InnerText
                    Case "Lfix" : Lfix = x2.InnerText

                    Case "LOff1" : LOff1 = x2.InnerText
                    Case "LOff2" : LOff2 = x2.InnerText
                    Case "ConnectionTypeStart" : ConnectionTypeStart = x2.InnerText
                    Case "ConnectionTypeEnd" : ConnectionTypeEnd = x2.InnerText

                    Case "S" : S = x2.InnerText
                    ' Me. is needed because the parameter named x1 hides the field.
                    Case "x1" : Me.x1 = x2.InnerText
                    Case "z1" : z1 = x2.InnerText
                    Case "x2" : Me.x2 = x2.InnerText
                    Case "z2" : z2 = x2.InnerText
                    Case "Angle" : Angle = x2.InnerText

                    Case "SupportElementStageParameters"
                        Dim S As New SupportElementStageParameters
                        S.ReadFromXML(x2.ChildNodes)
                        StageInput.Add(S)
                    Case "FootingPile"
                        ' A FootingPile node replaces the pile object instead of merging into the
                        ' existing one.
                        MyPile = New FootingPile
                        MyPile.ReadFromXML(x2)

                End Select
            Next
            Dim MyN As Integer = StageInput.Count - 1
            ' MySupport is rebuilt only after every field and stage has been read, because
            ' SetSupport sizes it from StageInput.
            SetSupport()
        End Sub
        ''' <summary>
        ''' Loads the mirror object for the element's type, opens the matching editing form and,
        ''' only when the form accepts, copies the edited values back and moves connected elements.
        ''' </summary>
        Sub HandleFormLaunch(ByRef nDES As Integer, ByRef MyN As Integer, ByRef valsChanged As Boolean, ByRef DS As DesignSection)

            Dim MySS As Double
            Dim ix As Double
            Dim P1, P2, MyIX1, MyIX2 As Double
            Dim iXst As Boolean
            Dim strText As String

            Select Case Type
                Case SupportElement.Type_Tieback
                    MySupport.S = S
                    MySupport.Angle = Angle
                    MySupport.Lfree = Lfree
                    MySupport.Lfix = Lfix
                    MySupport.Index = SectionIndex
                    MySupport.Z = z1
                    MySupport.X = x1
                    MySupport.WallIndexEnd = -1
                    ix = MySupport.X
                    Dim a As Object = MySupport
                    Dim xIsFRee As Boolean = True
                    strText = "Start is not connected"
                    ' A start on a Support fixes the start and passes the x range covered by that
                    ' support's free length as bounds; S3.X 10, Lfree 4 and Angle 30 give P1 6.536
                    ' and P2 10.
                    If ConnectStartItemTag.StartsWith("SUP_") Then
                        xIsFRee = False
                        Dim S3 As Support = DS.TagManager.ReturnSupportFromTag(DS, ConnectStartItemTag)
                        strText = "Start@ Support x= " & Math.Round(S3.X, 3)
                        P1 = Math.Min(S3.X, (S3.X - S3.Lfree * Math.Cos(RAD(S3.Angle))))
                        P2 = Math.Max(S3.X, (S3.X - S3.Lfree * Math.Cos(RAD(S3.Angle))))
                        iXst = True
                    End If

                    ' Stage prestress is pushed into MySupport before the form opens and read back
                    ' after it is accepted, so the form edits the same values that StageInput
                    ' holds.
                    For j3 = 0 To StageInput.Count - 1
                        MySupport.IsPrestressed(j3) = StageInput(j3).IsPrestressed
                        MySupport.Prestress(j3) = StageInput(j3).Prestress
                    Next

                    Dim NewTieback As New FRM_ModSupport(a, MyN, nDES, valsChanged, xIsFRee, P1, P2, iXst, False, strText)
                    If NewTieback.GetValues = True Then
                        S = MySupport.S
                        Angle = MySupport.Angle
                        Lfree = MySupport.Lfree
                        Lfix = MySupport.Lfix
                        SectionIndex = MySupport.Index

                        z1 = MySupport.Z
                        x1 = MySupport.X
                        ' The start offset moves by the same amount as x1, so a 0.5 shift of x1
                        ' raises LOff1 by 0.5.
                        LOff1 += x1 - ix 'offset is maintained

                        For j3 = 0 To StageInput.Count - 1
                            StageInput(j3).IsPrestressed = MySupport.IsPrestressed(j3)
                            StageInput(j3).Prestress = MySupport.Prestress(j3)
                        Next
                        CheckCoordinatesConnectedElements(Tag, DS)
                    End If

                Case SupportElement.Type_Strut, SupportElement.Type_Slab
                    MySupport.S = S
                    MySupport.Angle = Angle
                    MySupport.Lfree = Lfree
                    MySupport.Lfix = Lfix
                    MySupport.Index = SectionIndex
                    MySupport.Z = z1
                    MySupport.X = x1

                    MySupport.WallIndexEnd = -1

                    ix = MySupport.X
                    Dim a As Object = MySupport
                    Dim xIsFRee As Boolean = True
                    Dim StartElem As SupportElement
                    Dim S4 As SupportElement
                    strText = "Start is not connected"
                    If ConnectStartItemTag.StartsWith("SUP_") Then
                        xIsFRee = False
                        Dim S3 As Support = DS.TagManager.ReturnSupportFromTag(DS, ConnectStartItemTag)
                        strText = "Start@ Support x= " & Math.Round(S3.X, 3)
                        P1 = Math.Min(S3.X, (S3.X - S3.Lfree * Math.Cos(RAD(S3.Angle))))
                        P2 = Math.Max(S3.X, (S3.X - S3.Lfree * Math.Cos(RAD(S3.Angle))))
                        iXst = True
                    End If
                    ' A start on another element uses that element's x extent as the bounds, and a
                    ' later end tag can add to the status text.
                    If ConnectStartItemTag.StartsWith("SUPE_") Then
                        xIsFRee = False
                        StartElem = DS.TagManager.ReturnSupportElementFromTag(DS, ConnectStartItemTag)
                        strText = "Start@ SupportElem " & StartElem.Name
                        P1 = Math.Min(StartElem.x1, (StartElem.x2))
                        P2 = Math.Max(StartElem.x1, (StartElem.x2))
                        iXst = True
                    End If
                    If ConnectEndItemTag.StartsWith("SUPE_") Then
                        S4 = DS.TagManager.ReturnSupportElementFromTag(DS, ConnectEndItemTag)
                        strText &= " to S_Elem: " & S4.Name
                    End If
                    If ConnectEndItemTag.StartsWith("SUP_") Then
                        Dim S5 As Support = DS.TagManager.ReturnSupportFromTag(DS, ConnectEndItemTag)
                        strText &= " to Support z= " & Math.Round(S5.Z, 3)
                    End If

                    ' The end point before editing is kept so connected elements can be shifted
                    ' relative to it afterward.
                    Dim dP1 As New Node3D
                    dP1.X = x2
                    dP1.Z = z2
                    Dim FRM As New FRM_ModSupport(a, MyN, nDES, valsChanged, xIsFRee, P1, P2, iXst, True, strText)
                    If FRM.GetValues = True Then

                        S = MySupport.S
                        Angle = MySupport.Angle
                        Lfree = MySupport.Lfree
                        Lfix = MySupport.Lfix
                        SectionIndex = MySupport.Index
                        z1 = MySupport.Z
                        x1 = MySupport.X
                        Dim dx As Double = x1 - ix
                        LOff1 += dx
                        ' For a start on another element, the start is snapped to where the ray
                        ' along Angle meets that element's segment, and it stays where it was when
                        ' they do not meet.
                        If ConnectStartItemTag.StartsWith("SUPE_") Then
                            Dim P_new As NODE = StartNode()
                            Dim ang1 As Double = RAD(Angle)
                            Dim P_l1 As NODE = StartElem.StartNode()
                            Dim P_l2 As NODE = StartElem.EndNode()
                            Dim Pres As NODE
                            If VectorLineSegmentIntersect(P_new, ang1, P_l1, P_l2, Pres, True) Then
                                z1 = Pres.Y : x1 = Pres.X
                            End If

                        End If
                        If ConnectEndItemTag.StartsWith("SUP_") Then
                            ' Length follows the vertical drop to the end depth z2, or the level
                            ' distance to x2 when the element is level. Example: z1
                            ' -2, z2 -5 and Angle 30 give Lfree 3 / 0.5 = 6 and x2 = x1 - 5.196.
                            If Math.Abs(Math.Sin(RAD(Angle))) < 0.000001 Then
                                Lfree = Math.Abs(x1 - x2)
                            Else
                                Lfree = (Math.Abs(z1 - z2) / Math.Abs(Math.Sin(RAD(Angle))))
                            End If
                            x2 = Math.Round(x1 - Lfree * Math.Cos(RAD(Angle)), 6)
                            MySupport.Lfree = Lfree
                            ' The end offset on the host support follows the same x shift as the
                            ' start.
                            LOff2 += dx

                        End If
                        ' For an end on another element, the end moves to the ray's intersection
                        ' with that segment, and length, end offset and angle are recomputed from
                        ' it; with no intersection only x2 follows from length and angle.
                        If ConnectEndItemTag.StartsWith("SUPE_") Then
                            Dim P_new As NODE = StartNode()
                            Dim ang1 As Double = RAD(Angle)
                            Dim P_l1 As NODE = S4.StartNode()
                            Dim P_l2 As NODE = S4.EndNode()
                            Dim Pres As NODE
                            If VectorLineSegmentIntersect(P_new, ang1, P_l1, P_l2, Pres, True) Then
                                z2 = Pres.Y : x2 = Pres.X
                                Lfree = Math.Sqrt((x1 - x2) ^ 2 + (z1 - z2) ^ 2)
                                LOff2 = Node_DistancePlan(P_l1, Pres)
                                Angle = FindAnglefromX(StartNode, EndNode)
                                MySupport.Angle = Angle
                            Else
                                x2 = Math.Round(x1 - Lfree * Math.Cos(RAD(Angle)), 6)
                            End If
                            MySupport.Lfree = Lfree
                        End If
                        ' A free end is recomputed from length and angle; VB string equality also
                        ' treats a Nothing tag as equal to "".
                        If ConnectEndItemTag = "" Then
                            CheckCoordinates(DS)
                        End If

                        CheckCoordinatesConnectedElements(Tag, DS, dP1)
                    End If
                ' Pile editing works on MyPile.Pile directly, and results reach the form only when
                ' the section has been calculated.
                Case SupportElement.Type_Pile

                    MySupport.S = S
                    MySupport.Angle = Angle
                    MySupport.Lfree = Lfree
                    MySupport.Lfix = Lfix
                    MySupport.Index = SectionIndex
                    MySupport.Z = z1
                    MySupport.X = x1
                    MySupport.WallIndexEnd = -1
                    MySupport.WallIndexEnd = -1
                    Dim ixtemp = MyPile.Pile.X
                    Dim a As Object = MyPile.Pile
                    Dim xIsFRee As Boolean = True
                    If ConnectStartItemTag.StartsWith("SUP_") Then
                        xIsFRee = False
                    End If
                    Dim MyRes1 As Object
                    If DS.IsCalculated = True Then
                        MyRes1 = MyRes
                    Else
                        MyRes1 = Nothing
                    End If
                    Dim FRM_Pile As New FRM_HelicalPileSupport(a, MyN, xIsFRee, nDES, True, MyPile.PileIsFixed, S, MyRes1)

                    If FRM_Pile.GetValues = True Then


                        Angle = MyPile.Pile.Angle
                        Lfree = MyPile.Pile.Lfree
                        Lfix = MyPile.Pile.Lfix
                        SectionIndex = MySupport.Index
                        z1 = MyPile.Pile.Z
                        x1 = MyPile.Pile.X

                        ' A pile's end uses its total length; Lfree 4, Lfix 6 and Angle 90 put the
                        ' end 10 below the start at the same x.
                        x2 = Math.Round(x1 - (Lfree + Lfix) * Math.Cos(Mod_Math.RAD(Angle)), 6)
                        z2 = Math.Round(z1 - (Lfree + Lfix) * Math.Sin(Mod_Math.RAD(Angle)), 6)

                        Dim dx As Double = x1 - ixtemp
                        LOff1 += dx 'offset is maintained
                        CheckCoordinatesConnectedElements(Tag, DS)

                    End If
            End Select

        End Sub
        ''' <summary>
        ''' Re-derives the start from the host and LOff1, then the end from its connection code; a
        ''' tag that resolves to Nothing leaves that end unchanged.
        ''' </summary>
        Sub CheckCoordinates(ByRef DS As DesignSection, Optional InitP2 As Node3D = Nothing)
            Select Case ConnectionTypeStart
                Case 99
                    Dim S3 As Support = DS.TagManager.ReturnSupportFromTag(DS, ConnectStartItemTag)
                    If S3 IsNot Nothing Then
                        ' The start sits LOff1 along the host support from its reference point; S3
                        ' at (10, -2), Angle 30 and LOff1 2 give (8.268, -3).
                        x1 = S3.X - LOff1 * Math.Cos(Mod_Math.RAD(S3.Angle))
                        z1 = S3.Z - LOff1 * Math.Sin(Mod_Math.RAD(S3.Angle))
                        MySupport.X = x1
                        MySupport.Z = z1
                        MyPile.Pile.X = x1
                        MyPile.Pile.Z = z1
                        Lfree = MySupport.Lfree
                    End If
                Case 112
                    Dim S3 As SupportElement = DS.TagManager.ReturnSupportElementFromTag(DS, ConnectStartItemTag)
                    If S3 IsNot Nothing Then
                        x1 = S3.x1 - LOff1 * Math.Cos(Mod_Math.RAD(S3.Angle))
                        z1 = S3.z1 - LOff1 * Math.Sin(Mod_Math.RAD(S3.Angle))
                        MySupport.X = x1
                        MySupport.Z = z1
                        MyPile.Pile.X = x1
                        MyPile.Pile.Z = z1
                        Lfree = MySupport.Lfree
                    End If
            End Select
            Select Case ConnectionTypeEnd
                Case 99
                    ' An end on a Support sets length and angle from the two end points, so the
                    ' member points at its host.
                    Dim S3 As Support = DS.TagManager.ReturnSupportFromTag(DS, ConnectEndItemTag)
                    If S3 IsNot Nothing Then

                        x2 = S3.X - LOff2 * Math.Cos(Mod_Math.RAD(S3.Angle))
                        z2 = S3.Z - LOff2 * Math.Sin(Mod_Math.RAD(S3.Angle))
                        MySupport.Lfree = Math.Sqrt((x2 - x1) ^ 2 + (z2 - z1) ^ 2)
                        Lfree = MySupport.Lfree
                        Angle = Mod_Math.FindAnglefromX(x2, z2, x1, z1) * 180 / PI - 180
                    End If
                Case 112
                    Dim S3 As SupportElement = DS.TagManager.ReturnSupportElementFromTag(DS, ConnectEndItemTag)
                    If S3 IsNot Nothing Then
                        ' Without InitP2 the end sits LOff2 from the host element's start in the
                        ' +angle direction, the opposite sign from the start-point case.
                        If InitP2 Is Nothing Then
                            x2 = S3.x1 + LOff2 * Math.Cos(Mod_Math.RAD(S3.Angle))
                            z2 = S3.z1 + LOff2 * Math.Sin(Mod_Math.RAD(S3.Angle))
                        Else
                            ' With InitP2, L1 is the distance from the pre-edit point to the
                            ' current end (or start), and the end is placed L1 along the host from
                            ' the host's end point, after which LOff2 is measured again from the
                            ' host's start.
                            Dim L1 As Double
                            If S3.Tag = ConnectEndItemTag Then
                                L1 = Math.Sqrt((x2 - InitP2.X) ^ 2 + (z2 - InitP2.Z) ^ 2)
                                x2 = S3.x2 + L1 * Math.Cos(Mod_Math.RAD(S3.Angle))
                                z2 = S3.z2 + L1 * Math.Sin(Mod_Math.RAD(S3.Angle))
                                LOff2 = Math.Sqrt((S3.x1 - x2) ^ 2 + (S3.z1 - z2) ^ 2)
                            Else
                                L1 = Math.Sqrt((x1 - InitP2.X) ^ 2 + (z1 - InitP2.Z) ^ 2)
                                x2 = S3.x2 + L1 * Math.Cos(Mod_Math.RAD(S3.Angle))
                                z2 = S3.z2 + L1 * Math.Sin(Mod_Math.RAD(S3.Angle))
                                LOff2 = Math.Sqrt((S3.x1 - x2) ^ 2 + (S3.z1 - z2) ^ 2)
                            End If
                        End If


                        MySupport.Lfree = Math.Sqrt((x2 - x1) ^ 2 + (z2 - z1) ^ 2)
                        Lfree = MySupport.Lfree
                        ' Element-to-element links carry no fixed length, so the whole distance
                        ' becomes free length.
                        Lfix = 0
                        MySupport.Lfix = 0
                        Angle = Mod_Math.FindAnglefromX(x2, z2, x1, z1) * 180 / PI - 180
                    End If
                Case Else
                    ' A free end follows from the total length along MySupport.Angle, rounded to 6
                    ' places.
                    x2 = x1 - Math.Round((Lfree + Lfix) * Math.Cos(Mod_Math.RAD(MySupport.Angle)), 6)
                    z2 = z1 - Math.Round((Lfree + Lfix) * Math.Sin(Mod_Math.RAD(MySupport.Angle)), 6)
            End Select
        End Sub
        ''' <summary>
        ''' NODE keeps the section's z coordinate in its Y field.
        ''' </summary>
        Function StartNode() As NODE
            Return New NODE With {.X = x1, .Y = z1}
        End Function
        Function EndNode() As NODE
            Return New NODE With {.X = x2, .Y = z2}
        End Function
        ''' <summary>
        ''' Returns the list positions of elements whose start tag matches SUPPORT_TAG
        ''' case-insensitively, of any type; TotalPressureFromTiedownPrestress filters by type.
        ''' </summary>
        Shared Function ListOfAttachedTiedownElements(ByRef SP As List(Of SupportElement), ByRef SUPPORT_TAG As String) As List(Of Integer)
            Dim Output As New List(Of Integer)
            Dim i As Integer = -1
            For Each elem As SupportElement In SP
                i += 1
                If elem.ConnectStartItemTag.ToUpper = SUPPORT_TAG.ToUpper Then
                    Output.Add(i)
                End If

            Next
            Return Output
        End Function
        ''' <summary>
        ''' Sums the pressure at depth z from prestressed tiebacks listed in ILIST for stage MyN:
        ''' the full prestress / (S · LSUPPORT) along the free length, tapering linearly to zero
        ''' over the fixed length. For example z1 0, Lfree 5, Lfix 3, Angle 90, Prestress 60, S 2
        ''' and LSUPPORT 1 give 30 for z in (-8... 0] down to -5, then 15 at z -6.5.
        ''' </summary>
        Shared Function TotalPressureFromTiedownPrestress(ByRef MyN As Integer, ByRef LSUPPORT As Double, ByRef SP As List(Of SupportElement), ByRef ILIST As List(Of Integer), ByRef z As Double) As Double
            If ILIST Is Nothing Then Return 0
            If ILIST.Count = 0 Then Return 0
            If SP.Count = 0 Then Return 0
            Dim Output As Double
            For i As Integer = 0 To ILIST.Count - 1
                Dim elem As SupportElement = SP(ILIST(i))
                If elem.Type = SupportElement.Type_Tieback Then
                    If elem.StageInput(MyN).IsPrestressed = True Then
                        ' Depths above the start or at or below the stored end point add nothing;
                        ' z equal to z1 is still counted.
                        If z > elem.z1 Then Continue For
                        If z <= elem.z2 Then Continue For
                        Dim z2 = elem.z1 - elem.Lfree * Math.Sin(RAD(elem.Angle))
                        If z >= z2 Then
                            Output += elem.StageInput(MyN).Prestress / (elem.S * LSUPPORT) 'prestress divided by spacing and facing length
                        Else
                            If elem.Lfix > 0 Then
                                Output += (z2 - z) / elem.Lfix * elem.StageInput(MyN).Prestress / (elem.S * LSUPPORT)
                            End If
                        End If
                    End If
                End If
            Next
            Return Output
        End Function
        ''' <summary>
        ''' Recomputes every element whose start or end is linked with code 112 to the changed tag;
        ''' elements linked to those are not followed further.
        ''' </summary>
        Shared Sub CheckCoordinatesConnectedElements(ByRef TAG_SELEM_CHANGED As String, ByRef DS As DesignSection, Optional InitP2 As Node3D = Nothing)
            For Each S4 As SupportElement In DS.SupportElements
                Dim wasChanged As Boolean = False
                If S4.ConnectionTypeStart = 112 Then
                    If S4.ConnectStartItemTag = TAG_SELEM_CHANGED Then
                        wasChanged = True
                    End If
                End If
                If S4.ConnectionTypeEnd = 112 Then
                    If S4.ConnectEndItemTag = TAG_SELEM_CHANGED Then
                        wasChanged = True
                    End If
                End If
                If wasChanged Then
                    S4.CheckCoordinates(DS, InitP2)
                End If
            Next
        End Sub
        ''' <summary>
        ''' Appends a stage, extends both mirrors and copies the previous stage into it; On Error
        ''' Resume Next lets later steps run if one fails, for example a copy from index -1 when the
        ''' list was empty.
        ''' </summary>
        Sub AddStage()
            On Error Resume Next
            Dim iSt2 As Integer = StageInput.Count
            StageInput.Add(New SupportElementStageParameters)
            MySupport.AddStage(iSt2)
            MyPile.Pile.AddStage(iSt2)
            CopyStage(iSt2 - 1, iSt2)
        End Sub
        ''' <summary>
        ''' Overwrites stage MyN2 with stage MyN1 in all three stores; failures in the mirror copies
        ''' are swallowed after StageInput has already been copied.
        ''' </summary>
        Sub CopyStage(ByRef MyN1 As Integer, ByRef MyN2 As Integer)
            StageInput(MyN1).CopyTo(StageInput(MyN2))
            Try
                MySupport.CopyStage(MyN1, MyN2)
            Catch ex As Exception

            End Try
            Try
                MyPile.Pile.CopyStage(MyN1, MyN2)
            Catch ex As Exception

            End Try

        End Sub
        ''' <summary>
        ''' Inserts a duplicate of stage MyN at MyN, then grows the mirrors at the end and shifts
        ''' them up from the top so nothing is overwritten before it is read; with 3 stages and MyN
        ''' 1, stage 2 goes to 3 and 1 goes to 2.
        ''' </summary>
        Sub InsertStage(ByRef MyN As Integer)
            Dim s1 As New SupportElementStageParameters
            StageInput(MyN).CopyTo(s1)
            StageInput.Insert(MyN, s1)
            Dim i1 = StageInput.Count - 1
            MySupport.AddStage(i1)
            MyPile.Pile.AddStage(i1)

            For i = i1 To MyN + 1 Step -1
                MySupport.CopyStage(i - 1, i)
                MyPile.Pile.CopyStage(i - 1, i)
            Next
        End Sub
        ''' <summary>
        ''' StageInput always keeps at least one entry, while the mirrors are asked to delete the
        ''' stage in any case.
        ''' </summary>
        Sub DeleteStage(ByRef MyN As Integer, ByRef nST As Integer)

            If StageInput.Count > 1 Then StageInput.RemoveAt(MyN)
            Try
                MySupport.DeleteStage(MyN, nST)
            Catch ex As Exception

            End Try
            Try
                MyPile.Pile.DeleteStage(MyN, nST)
            Catch ex As Exception

            End Try

        End Sub
        ''' <summary>
        ''' Scales every stored length by U.L and, if DoRound, rounds to U.rL decimals; Angle is
        ''' left as it is.
        ''' </summary>
        Sub ModifyUnits(ByRef U As UnitConversion, ByRef DoRound As Boolean, ConvertTemp As Boolean, ConvertToC As Boolean)
            x1 *= U.L
            x2 *= U.L
            z1 *= U.L
            z2 *= U.L
            Lfix *= U.L
            Lfree *= U.L
            S *= U.L
            LOff1 *= U.L
            LOff2 *= U.L
            If DoRound Then
                x1 = Math.Round(x1, U.rL)
                x2 = Math.Round(x2, U.rL)
                z1 = Math.Round(z1, U.rL)
                z2 = Math.Round(z2, U.rL)
                Lfree = Math.Round(Lfree, U.rL)
                Lfix = Math.Round(Lfix, U.rL)
                S = Math.Round(S, U.rL)
                LOff1 = Math.Round(LOff1, U.rL)
                LOff2 = Math.Round(LOff2, U.rL)

            End If
            ModifyUnits_Supports(MySupport, U, DoRound, StageInput.Count - 1, ConvertTemp, ConvertToC)

            MyPile.Pile.ModifyUnits(U, DoRound)
        End Sub
        ''' <summary>
        ''' Resizes result storage in MySupport and MyRes to nST stages, keeping old values when
        ''' OptPreserve is set.
        ''' </summary>
        Sub ResetResults(ByRef nST As Integer, ByRef OptPreserve As Boolean, ByRef P3 As Project3D_Deep)
            REDIM_Support_Results(nST, MySupport, OptPreserve, P3.Slabs, P3.GeneralInfo)

            MyRes.Redim_ResultsNstages(nST, OptPreserve)

        End Sub

        ''' <summary>
        ''' Stacks each element's envelope table vertically; elements with no stress points are
        ''' skipped, the rows add up and the widest table sets the column count. Tables of 3 and 2
        ''' rows give MAXROW2 -1 + 3 + 2 = 4, so 5 rows, and the second table starts at row 3.
        ''' </summary>
        Shared Function GenerateEnvelopeResultsForListOfElements(ByRef SL As List(Of SupportElement), ByRef iST1 As Integer, ByRef iST2 As Integer, ByRef MyI As ProjectInformation, OptGenUltimate As Boolean, ByRef DS As DesignSection) As String(,)
            Dim MAXCOL, MAXROW2, s1 As Integer
            MAXROW2 = -1
            s1 = SL.Count - 1
            Dim ARRAYS As New List(Of String(,))
            For Each elem As SupportElement In SL
                If elem.MyRes.StressPoints Is Nothing Then Continue For

                Dim OUTARR As String(,) = elem.MyRes.GenerateEnvelopeCustomTable(iST1, iST2, MyI, OptGenUltimate, DS, elem.MyPile.Pile.Name & ", ")
                ARRAYS.Add(OUTARR)
                MAXCOL = Math.Max(MAXCOL, OUTARR.GetUpperBound(1))
                MAXROW2 += OUTARR.GetUpperBound(0) + 1
            Next
            Dim MyArray(0 To MAXROW2, 0 To MAXCOL) As String
            Dim i As Integer = -1

            For Each outA As String(,) In ARRAYS
                i = i + 1
                CopyArrayStringToOtherAtPosition(outA, MyArray, i)
                ' The row cursor moves past the rows just copied; narrower tables leave their
                ' trailing columns as Nothing.
                i += outA.GetUpperBound(0)
            Next
            Return MyArray
        End Function

        ''' <summary>
        ''' Copies s1 into S2 starting at row iCOL, with columns aligned from 0; S2 must be large
        ''' enough in both dimensions.
        ''' </summary>
        Shared Sub CopyArrayStringToOtherAtPosition(ByRef s1 As String(,), ByRef S2 As String(,), ByRef iCOL As Integer)
            Dim ir As Integer
            For ii = 0 To s1.GetUpperBound(0)
                ir = iCOL + ii
                For jj = 0 To s1.GetUpperBound(1)
                    S2(ir, jj) = s1(ii, jj)
                Next
            Next

        End Sub
    End Class

    ''' <summary>
    ''' Input that can change from stage to stage: whether the member is active and whether it
    ''' carries prestress, and how much.
    ''' </summary>
    Public Class SupportElementStageParameters
        Public IsActive As Boolean
        Public IsPrestressed As Boolean
        Public Prestress As Double

        Sub WriteToXML(ByRef x As System.Xml.XmlWriter, ByRef ID As String)

            x.WriteStartElement("SupportElementStageParameters")
            x.WriteAttributeString("ID", ID)
            x.WriteElementString("IsActive", IsActive)
            x.WriteElementString("IsPrestressed", IsPrestressed)
            x.WriteElementString("Prestress", Prestress)

            x.WriteEndElement()

        End Sub
        ''' <summary>
        ''' Text goes back through VB's implicit conversion to Boolean and Double; unknown child
        ''' names are skipped.
        ''' </summary>
        Sub ReadFromXML(ByRef x1 As System.Xml.XmlNodeList)

            For Each x2 As Xml.XmlNode In x1
                Select Case x2.LocalName
                    Case "IsActive" : IsActive = x2.InnerText
                    Case "IsPrestressed" : IsPrestressed = x2.InnerText
                    Case "Prestress" : Prestress = x2.InnerText

                End Select
            Next

        End Sub
        ''' <summary>
        ''' Copies into an existing instance, so the caller must supply a non-null target.
        ''' </summary>
        Sub CopyTo(ByRef S As SupportElementStageParameters)
            S.IsPrestressed = IsPrestressed
            S.IsActive = IsActive
            S.Prestress = Prestress
        End Sub


    End Class
End Module
