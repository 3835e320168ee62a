' Samples utility lines and subway alignments into evenly spaced points for each construction
' stage, fills each point with a displacement taken from that stage's terrain model and settlement
' grid, and draws the results. GenerateAndCalculateForAllUtils clears the project's line results
' and builds one LineResults3d per examined utility, holding a NodeResult3DSET for each active
' stage. It then runs the displacement pass over every result it built. For each sampled point,
' that pass finds the containing triangle of the stage's DTM, takes Z from the interpolated
' surface and X/Y from the settlement points at the triangle's corners. The drawing routines pick
' one stage's set, map model coordinates to pixels through the GraphSetting window and scale, and
' color each point by its ratio to a shared maximum displacement.
Imports VALRANO.MOD_3D_Project
Imports VALRANO.MOD_SettlementSegment

Module MOD_UtilityDamageCalculator

    Public Class UtilityDamageCalculator
        ''' <summary>
        ''' Rebuilds P3.LineDisplacementResults from scratch in two passes: all sample points for
        ''' all examined utilities first, then displacements for those points stage by stage.
        ''' </summary>
        Public Shared Sub GenerateAndCalculateForAllUtils(ByRef P3 As Project3D_Deep, ByRef G As GlobalSettlements, ByRef nDTM As List(Of CalnotoCadMark2.Dtm.sDtm))
            P3.LineDisplacementResults.Clear()
            ' Sampling step along each line is 10, or 3 when UnitSystem is above 1; for example, a
            ' 25-long segment is sampled at 0, 10 and 20.
            Dim DL As Double = 10
            If P3.GeneralInfo.UnitSystem > 1 Then DL = 3
            ' nST is the last stage index. With no settlement stages it is -1, and the stage loops
            ' further down do not run.
            Dim nST As Integer = G.StageSettl.Count - 1
            ' n advances for every utility, including those not examined, so Index1 records the
            ' position in P3.UtilityLines and not the position in the results list.
            Dim n As Integer = -1
            For Each Ut In P3.UtilityLines
                n = n + 1
                If Ut.ExamineDisplacements Then
                    Dim res As New LineResults3d
                    ' The object created on the line above is replaced by the one returned here.
                    res = UtilityDamageCalculator.GenerateResultsForUtilityItemLineAllStages(Ut, DL, nST)
                    res.OWNER_TYPE = LineResults3d.OWNER_TYPE_UTILITY_FULL
                    res.TAG_OWNER = Ut.TAG
                    res.MyRef.Index1 = n
                    P3.LineDisplacementResults.Add(res)
                End If
            Next


            ' Runs only after every utility has been sampled, so each result already holds one
            ' point set per active stage.
            For Each rs In P3.LineDisplacementResults
                UtilityDamageCalculator.CalculateDisplacementsOnLineResults3D_AllStages(rs, nST, nDTM, G, P3.GeneralInfo)
            Next


        End Sub
        ''' <summary>
        ''' Builds a set only for stages where the utility is active. A position in RES is therefore
        ''' not a stage number, and each set carries its own StageIndex instead.
        ''' </summary>
        Public Shared Function GenerateResultsForUtilityItemLineAllStages(ByRef u As ItemLineSegment, ByRef DL As Double, ByRef nST As Integer) As LineResults3d
            Dim res As New LineResults3d

            For iST As Integer = 0 To nST
                If u.IsActive(iST) Then
                    Dim rs1 As NodeResult3DSET = UtilityDamageCalculator.GenerateResultsForUtilityItemLine(u, DL, iST)
                    If rs1 IsNot Nothing Then
                        res.RES.Add(rs1)
                    End If
                End If
            Next
            Return res
        End Function
        Public Shared Function GenerateResultsForUtilityItemLine(ByRef u As ItemLineSegment, ByRef DL As Double, ByRef iST As Integer) As NodeResult3DSET


            Dim ptrlist As List(Of Node3D) = u.ReturnNodeList()

            Dim rs = UtilityDamageCalculator.GenerateResultsForUtilityItemLineNodeList(ptrlist, DL, iST)
            Return rs
        End Function

        ''' <summary>
        ''' Subway overload with no activity check: every stage from 0 to nST gets a set, unless the
        ''' alignment path has fewer than two points.
        ''' </summary>
        Public Shared Function GenerateResultsForUtilityItemLineAllStages(ByRef u As SubwayAlignment, ByRef DL As Double, ByRef nST As Integer) As LineResults3d
            Dim res As New LineResults3d

            For iST As Integer = 0 To nST
                Dim rs1 As NodeResult3DSET = UtilityDamageCalculator.GenerateResultsForSubwayLine(u, DL, iST)
                If rs1 IsNot Nothing Then
                    res.RES.Add(rs1)
                End If
            Next
            Return res
        End Function
        Public Shared Function GenerateResultsForSubwayLine(ByRef u As SubwayAlignment, ByRef DL As Double, ByRef iST As Integer) As NodeResult3DSET
            With u
                Dim ptrlist As List(Of Node3D) = .GenerateFullPathPointListWithElevations(0)
                Dim rs = UtilityDamageCalculator.GenerateResultsForUtilityItemLineNodeList(ptrlist, DL, iST)
                Return rs
            End With
        End Function
        ''' <summary>
        ''' Walks each segment in steps of DL and emits the segment start plus every interior point
        ''' strictly before the segment end. The end vertex is skipped because the next segment
        ''' emits it at j = 0. For example, with DL 10 a 20-long segment yields only the points at 0
        ''' and 10. The final node of the polyline is never added. A path that is null or has fewer
        ''' than two nodes yields Nothing.
        ''' </summary>
        Public Shared Function GenerateResultsForUtilityItemLineNodeList(ByRef PT As List(Of Node3D), ByRef DL As Double, ByRef iST As Integer) As NodeResult3DSET

            If PT Is Nothing Then Return Nothing
            If Not PT.Count > 1 Then Return Nothing
            Dim res As New NodeResult3DSET

            For i As Integer = 0 To PT.Count - 2
                Dim D1 As Double = Mod_Math.Node_Distance(PT(i), PT(i + 1))
                ' The loop counter is a Double, so j takes the values 0, DL, 2·DL and so on up to
                ' D1. A zero-length segment produces only its start point.
                For j As Double = 0 To D1 Step DL
                    Dim rs2 As NodeResult3d = Nothing
                    If j = 0 Then
                        rs2 = New NodeResult3d
                        rs2.POS = PT(i).Clone
                    Else
                        If j < D1 Then
                            rs2 = New NodeResult3d
                            Dim nw As New Node3D
                            ' Places nw at distance j from PT(i) along the segment toward PT(i +
                            ' 1).
                            Mod_Math.Find_NodeBetweenNodes3D(PT(i), PT(i + 1), j, nw, True)
                            rs2.POS = nw.Clone
                        End If
                    End If
                    If rs2 IsNot Nothing Then
                        res.RES.Add(rs2)
                    End If
                Next
            Next
            ' Stamps the stage so the set can later be found by stage rather than by list
            ' position.
            res.StageIndex = iST
            Return res
        End Function

        Public Shared Sub CalculateDisplacementsOnLineResults3D_AllStages(ByRef o As LineResults3d, _
                                                                           ByRef nST As Integer, _
                                                                           ByRef nDTM As List(Of CalnotoCadMark2.Dtm.sDtm), _
                                                                           ByRef G As GlobalSettlements, _
                                                                           ByRef MyI As ProjectInformation)

            Dim maxST As Integer = nST
            ' Clamps to the number of settlement stages so that G.StageSettl(ist) exists. nDTM is
            ' not clamped and must hold at least maxST + 1 models, indexed by the same stage
            ' numbers.
            maxST = Math.Min(nST, G.StageSettl.Count - 1)
            For ist As Integer = 0 To maxST
                UtilityDamageCalculator.CalculateDisplacementsOnLineResults3D(o, ist, nDTM(ist), G, MyI)
            Next
        End Sub

        Public Shared Sub CalculateDisplacementsOnLineResults3D(ByRef o As LineResults3d, _
                                                                ByRef MyN As Integer, _
                                                                ByRef nDTM As CalnotoCadMark2.Dtm.sDtm, _
                                                                ByRef G As GlobalSettlements, _
                                                                ByRef MyI As ProjectInformation)

            ' A stage with no set, such as one where the utility was inactive, is skipped without
            ' changing anything.
            Dim rs As NodeResult3DSET = o.ReturnSetOnStage(MyN)
            If rs Is Nothing Then Exit Sub


            'Definition of vertex for search

            For Each P As NodeResult3d In rs.RES

                ' Only X and Y are set, because the triangle search and the interpolation work in
                ' plan.
                Dim M As New CalnotoCadMark2.Dtm.sDtmVertexL
                M.x = P.POS.X
                M.y = P.POS.Y

                ' Only the first triangle found is used. Points with no triangle in range keep
                ' whatever displacement values they already held.
                Dim Tr As List(Of CalnotoCadMark2.Dtm.sDtmTriangleL) = nDTM.FindTriangleContainingPointInRange(M, True, nDTM.VertexSearchRange)
                If Tr IsNot Nothing Then
                    If Tr.Count > 0 Then
                        ' The DTM surface value at the point is stored as the vertical
                        ' displacement, so this stage's DTM is read as a displacement surface
                        ' rather than as terrain.
                        Dim myz As Double = nDTM.InterpolatePointElevationInTriangle(M.x, M.y, Tr(0).id)
                        P.Displacement.Z = myz

                        ' The triangle's vertex ids are used directly as indices into the same
                        ' stage's settlement point list, so the DTM and pointList must share
                        ' vertex numbering.
                        Dim P0 As MOD_SettlementSegment.SettlementPoint = G.StageSettl(MyN).pointList(Tr(0).v0)
                        Dim P1 As MOD_SettlementSegment.SettlementPoint = G.StageSettl(MyN).pointList(Tr(0).v1)
                        Dim P2 As MOD_SettlementSegment.SettlementPoint = G.StageSettl(MyN).pointList(Tr(0).v2)
                        Dim DX As Double
                        Dim DY As Double
                        BuildingWallSettlementResults.SetDXDY(P0, P1, P2, P.POS.X, P.POS.Y, DX, DY)

                        P.Displacement.X = DX
                        P.Displacement.Y = DY
                        ' Horizontal and total magnitudes. For example, DX 3 and DY 4 give Dxy 5,
                        ' and with Z 12, Dxyz is 13.
                        P.Dxy = Math.Sqrt(Math.Pow(P.Displacement.X, 2) + Math.Pow(P.Displacement.Y, 2))
                        P.Dxyz = Math.Sqrt(Math.Pow(P.Displacement.X, 2) + Math.Pow(P.Displacement.Y, 2) + Math.Pow(P.Displacement.Z, 2))
                        ' Direction is computed only when there is horizontal movement. Otherwise
                        ' DIR keeps its previous value.
                        If P.Dxy <> 0 Then
                            P.DIR = Mod_Math.FindAnglefromX(P.Displacement.X, P.Displacement.Y, 0, 0)
                        End If
                    End If
                End If
            Next

        End Sub

    End Class

    Public Class UtilityDamageDrawing
        ''' <summary>
        ''' Draws horizontal-displacement arrows for stage MyN on every line that has a set for that
        ''' stage.
        ''' </summary>
        Public Shared Sub DrawSettlementPointsDXY_Arrow(ByRef L As List(Of LineResults3d), _
                                                ByRef MyN As Integer, _
                                                ByRef g As System.Drawing.Graphics, _
                                                ByRef MyG As GraphSetting, _
                                                ByRef MyXo As Integer, _
                                                ByRef MyYo As Integer, _
                                                Optional ByVal CheckLims As Boolean = False)

            If L Is Nothing Then Exit Sub
            If L.Count = 0 Then Exit Sub
            For Each o As LineResults3d In L
                Dim rs As NodeResult3DSET = o.ReturnSetOnStage(MyN)

                If rs IsNot Nothing Then
                    UtilityDamageDrawing.DrawSettlementPointsDXY_Arrow(rs, g, MyG, MyXo, MyYo, CheckLims)
                End If
            Next
        End Sub

        Public Shared Sub DrawSettlementPointsDXY_Arrow(ByRef RES As NodeResult3DSET, _
                                                 ByRef g As System.Drawing.Graphics, _
                                                ByRef MyG As GraphSetting, _
                                                ByRef MyXo As Integer, _
                                                ByRef MyYo As Integer, _
                                                Optional ByVal CheckLims As Boolean = False)

            If RES Is Nothing Then Exit Sub
            If RES.RES Is Nothing Then Exit Sub


            ' Base arrow length factor: 6, or 3 when UnitSystem is above 1.
            Dim DL As Double = 6
            If Project3D.GeneralInfo.UnitSystem > 1 Then DL = 3


            Dim FX As Single
            Dim FY As Single
            Dim R As Integer
            ' Pixels per unit of displacement, chosen so that a displacement equal to MaxDHshow
            ' draws an arrow DL·ScaleX long. For example, DL 6, ScaleX 2 and MaxDHshow 0.05 give
            ' MyF 240, so Dxy 0.025 gives R = 6.
            Dim MyF As Double = DL * MyG.ScaleX / GlobalSettlementMaxMin.MaxDHshow
            Dim Al As Integer
            Dim A As System.Drawing.Color
            Dim myscalardxy As Double
            ' Both branches draw the same arrows and both require Show_MinMax. The CheckLims
            ' branch additionally requires ScaleX above 3, so arrows disappear when zoomed out.
            If Not CheckLims Then
                If Show_MinMax = True Then
                    For i As Integer = 0 To RES.RES.Count - 1
                        ' Only points inside the visible model window are drawn.
                        If MyG.Xmin <= RES.RES(i).POS.X And RES.RES(i).POS.X <= MyG.Xmax And RES.RES(i).POS.Y <= MyG.Ymax And RES.RES(i).POS.Y >= MyG.Ymin Then
                            ' Movements of 0.01 or less are not drawn.
                            If RES.RES(i).Dxy > 0.01 Then
                                FX = MyXo + (RES.RES(i).POS.X - MyG.Xmin) * MyG.ScaleX
                                ' Y is flipped because screen Y grows downward while model Y grows
                                ' upward.
                                FY = MyYo + (MyG.Ymax - RES.RES(i).POS.Y) * MyG.ScaleY
                                myscalardxy = RES.RES(i).Dxy / GlobalSettlementMaxMin.MaxDHshow
                                ' Color comes from the displacement's fraction of the shared
                                ' display maximum.
                                A = interpolatedColor(myscalardxy)
                                ' The Double product is converted to an Integer pixel length when
                                ' it is assigned to R.
                                R = MyF * RES.RES(i).Dxy
                                ''Alternation
                                Al = 5
                                Using ArrowPen As New System.Drawing.Pen(A)
                                    ' The arrow's label is Dxy rounded to three decimals.
                                    Draw_Arrow_From(g, Al, FX, FY, R, RES.RES(i).DIR, Math.Round(RES.RES(i).Dxy, 3), True, ArrowPen, MyFontSmall)
                                End Using
                            End If
                        End If
                    Next
                End If
            Else
                If Show_MinMax And MyG.ScaleX > 3 Then
                    For i As Integer = 0 To RES.RES.Count - 1
                        If MyG.Xmin <= RES.RES(i).POS.X And RES.RES(i).POS.X <= MyG.Xmax And RES.RES(i).POS.Y <= MyG.Ymax And RES.RES(i).POS.Y >= MyG.Ymin Then
                            If RES.RES(i).Dxy > 0.01 Then
                                FX = MyXo + (RES.RES(i).POS.X - MyG.Xmin) * MyG.ScaleX
                                FY = MyYo + (MyG.Ymax - RES.RES(i).POS.Y) * MyG.ScaleY
                                myscalardxy = RES.RES(i).Dxy / GlobalSettlementMaxMin.MaxDHshow
                                A = interpolatedColor(myscalardxy)
                                R = MyF * RES.RES(i).Dxy
                                ''Alternation
                                Al = 5

                                Using ArrowPen As New System.Drawing.Pen(A)
                                    Draw_Arrow_From(g, Al, FX, FY, R, RES.RES(i).DIR, Math.Round(RES.RES(i).Dxy, 3), True, ArrowPen, MyFontSmall)
                                End Using
                            End If
                        End If
                    Next
                End If
            End If


        End Sub
        ''' <summary>
        ''' Draws vertical-displacement polylines and labels for stage MyN on every line that has a
        ''' set for that stage.
        ''' </summary>
        Public Shared Sub DrawSettlements_Coloring(ByRef L As List(Of LineResults3d), _
                                                ByRef MyN As Integer, _
                                                ByRef g As System.Drawing.Graphics, _
                                                ByRef MyG As GraphSetting, _
                                                ByRef MyXo As Integer, _
                                                ByRef MyYo As Integer, _
                                                Optional ByVal CheckLims As Boolean = False)

            If L Is Nothing Then Exit Sub
            If L.Count = 0 Then Exit Sub
            For Each o As LineResults3d In L
                Dim rs As NodeResult3DSET = o.ReturnSetOnStage(MyN)

                If rs IsNot Nothing Then
                    UtilityDamageDrawing.DrawSettlementPointsDZ(rs, g, MyG, MyXo, MyYo, CheckLims)
                End If
            Next
        End Sub

        Public Shared Sub DrawSettlementPointsDZ(ByRef RES As NodeResult3DSET, _
                                    ByRef g As System.Drawing.Graphics, _
                                   ByRef MyG As GraphSetting, _
                                   ByRef MyXo As Integer, _
                                   ByRef MyYo As Integer, _
                                   Optional ByVal CheckLims As Boolean = False)

            If RES Is Nothing Then Exit Sub
            If RES.RES Is Nothing Then Exit Sub

            Dim mydl As Double = 6
            If Project3D.GeneralInfo.UnitSystem > 1 Then mydl = 3

            Dim MyF As Double = mydl * MyG.ScaleX / GlobalSettlements3D.MaxDV
            Dim FX2 As Single
            Dim FY2 As Single
            Dim MyP As System.Drawing.Pen
            Dim A As System.Drawing.Color
            Dim myscalar As Double
            Dim j As Integer = 0
            ' The polyline starts at the first sampled point, whether or not that point lies
            ' inside the window.
            Dim FX As Single = MyXo + (RES.RES(j).POS.X - MyG.Xmin) * MyG.ScaleX
            Dim FY As Single = MyYo + (MyG.Ymax - RES.RES(j).POS.Y) * MyG.ScaleY
            Dim myok As Boolean
            ' Each qualifying point is joined to the last point drawn. Points outside the window,
            ' or with Dxyz of 0.01 or less, are skipped, and the next segment bridges over them.
            For j = 1 To RES.RES.Count - 1
                If MyG.Xmin <= RES.RES(j).POS.X And RES.RES(j).POS.X <= MyG.Xmax And RES.RES(j).POS.Y <= MyG.Ymax And RES.RES(j).POS.Y >= MyG.Ymin Then
                    If RES.RES(j).Dxyz > 0.01 Then
                        FX2 = MyXo + (RES.RES(j).POS.X - MyG.Xmin) * MyG.ScaleX
                        FY2 = MyYo + (MyG.Ymax - RES.RES(j).POS.Y) * MyG.ScaleY

                        ' The segment's color depends on the vertical displacement at its end
                        ' point, scaled by the same maximum used for the arrows.
                        myscalar = RES.RES(j).Displacement.Z / GlobalSettlementMaxMin.MaxDHshow
                        A = interpolatedColor(myscalar)
                        MyP = New System.Drawing.Pen(A, 2)
                        g.DrawLine(MyP, FX, FY, FX2, FY2)
                        MyP.Dispose()
                        FX = FX2
                        FY = FY2
                    End If
                End If
            Next
            ' myok decides whether value labels are drawn. With CheckLims, it needs Show_MinMax,
            ' ScaleX above 3 and at least one point, because the loop only sets the flag once per
            ' point.
            If CheckLims Then
                If Show_MinMax And MyG.ScaleX > 3 Then
                    For j = 0 To RES.RES.Count - 1
                        myok = True
                    Next
                End If
            Else
                If Show_MinMax Then
                    myok = True
                End If
            End If
            If myok Then
                ' Labels cover every point, with no window or threshold filter, offset 3 pixels to
                ' the right and rounded to RoundDX decimals.
                For j = 0 To RES.RES.Count - 1
                    FX2 = MyXo + (RES.RES(j).POS.X - MyG.Xmin) * MyG.ScaleX + 3
                    FY2 = MyYo + (MyG.Ymax - RES.RES(j).POS.Y) * MyG.ScaleY
                    myscalar = RES.RES(j).Displacement.Z / GlobalSettlementMaxMin.MaxDHshow
                    A = interpolatedColor(myscalar)
                    Dim MyBr = New SolidBrush(A)
                    g.DrawString(Math.Round(RES.RES(j).Displacement.Z, Project3D.GeneralInfo.RoundDX), MyFontSmall, MyBr, FX2, FY2)
                    MyBr.Dispose()
                Next
            End If


        End Sub


    End Class


End Module
