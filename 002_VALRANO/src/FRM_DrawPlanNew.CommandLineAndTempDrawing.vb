' Handles key presses in the command box and draws temporary previews on the plan view. On Enter,
' the key handler passes the upper-cased command text to HandleEnterPress. The preview routines
' place a footing or a wale at the cursor's model coordinates Xcur/Ycur. The wale preview turns to
' the angle of a wall segment under the mouse when that segment carries a brace line at the
' selected stage's lowest level. It can also round its offset from the segment start and dimension
' that offset. In the second click state it also draws the pending tempWaleSeg and the struts
' linking it to the preview. Both previews rely on shared form state: cursor positions, SCLP/SCL
' scales, MyXo/MyYo origins and WaleStrutAddConfiguration.
Imports System.Math
Imports VALRANO.MOD_3D_Project.Project3D_Utilities

Partial Public Class FRM_DrawPlanNew
    Inherits System.Windows.Forms.UserControl

    Public Sub MTXT_COMMAND_KD(sender As Object, ex As System.Windows.Forms.KeyEventArgs) Handles MTXT_Command.KeyDown

        Dim Key As Integer = ex.KeyData
        Dim I, MaxStages, N As Integer
        For I = 0 To Project3D.DesignSections.GetUpperBound(0)
            MaxStages = Max(MaxStages, Project3D.DesignSections(I).GetNumberOfStages)
        Next
        ' Upper-casing the command here means HandleEnterPress receives it in upper case whatever
        ' the user typed.
        Dim myCmd As String = MTXT_Command.Text.ToUpper
        ' KeyValue holds the key code without modifier flags, so Shift+Enter or Ctrl+Enter still
        ' match Keys.Enter below, unlike the KeyData value read first.
        Key = ex.KeyValue
        N = Project3D.DesignSections(nSectionCur).StageCur

        Dim CurSection As Integer
        Try
            ' Delete on an empty command ends the handler at once; any exception from the test is
            ' swallowed.
            If Key = Keys.Delete And myCmd = "" Then Exit Sub
        Catch ex2 As Exception
        End Try

        ' Only Enter triggers command processing; every other key falls through and leaves the
        ' text box to handle it normally.
        If Key = Keys.Enter Then HandleEnterPress(myCmd)

    End Sub

    Private Sub TempFootingLoad_DrawPlan(ByRef g As Graphics, ByRef DS As DesignSection, ByRef MyN As Integer, ByVal MyG As GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, ByRef SCLLOAD As Double)

        ' The footing preview follows the cursor: its position is overwritten on every redraw
        ' before drawing.
        tempFooting.x = Xcur
        tempFooting.y = Ycur
        ' Drawn in light gray at the graph's X scale, so the preview is visually distinct from
        ' placed footings.
        tempFooting.DrawPlan(g, Color.LightGray, MyN, MyG, Xo, Yo, MyG.ScaleX, False, False, Project3D.GeneralInfo, Project3D)


    End Sub

    Private Sub DrawPlanTempWaleSeg(ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef MyClickIs As Integer, ByRef P3 As Project3D_Deep)

        Dim Y As Double = 0
        Dim CurClick As Integer = MyClickIs
        Dim PointA, PointB, InsPoint As NODE
        Select Case MyClickIs
            ' State 0, before the first click: a free-standing wale piece of length L is centred
            ' on the cursor.
            Case 0 ' A DROPSTRUT IN WALE
                InsPoint.X = Xcur
                InsPoint.Y = Ycur
                Dim DetectedPointer As Boolean
                ' A brace-line hit on the perimeter under the mouse decides the orientation.
                ' Without one, the angle Y stays 0 and the piece lies along the X axis.
                Dim ClickedWP As List(Of Integer) = P3.DetectWallPerimeters3D(P3.WallPerimeters, MouseCur.X, MouseCur.Y, DetectedPointer)
                Dim ClickedSeg As Integer = -1
                Dim IsClicked As Boolean
                If ClickedWP.Count > 0 Then
                    Dim V1 As Double = 0.5
                    ' The brace-line test uses the lowest level for the stage selected in
                    ' TBC_Stages, so only bracing at that elevation counts.
                    Dim d3_LL As Double = Project3D_Deep.Return_3D_LowestLevel(TBC_Stages.SelectedIndex, P3.WaleSegments, P3.D3_CurrentLevel, P3)
                    Dim MyStrutTag As String = P3.WallPerimeters(ClickedWP(0)).ReturnDetectedBraceLineTagAtElevation(d3_LL, V1, MouseCur.X, MouseCur.Y, DetectedPointer, MyXcur, MyYcur, P3)
                    IsClicked = MyStrutTag <> ""
                    If IsClicked Then
                        Dim CLSEGS As List(Of Integer) = DetectWallSegments3D(P3.WallPerimeters(ClickedWP(0)).SEGS, MouseCur.X, MouseCur.Y, DetectedPointer)
                        ClickedSeg = CLSEGS(0)
                        ' Y is the detected segment's direction in radians; it drives all Cos/Sin
                        ' offsets below.
                        Y = P3.WallPerimeters(ClickedWP(0)).SEGS(CLSEGS(0)).GetAngleFromXrad(P3.NODES, P3.NODES_VAR)
                    End If

                End If
                SCL = SCLP * Project3D.GeneralInfo.ConvDX
                ' PointA and PointB are the ends of a piece of length L centred on the insertion
                ' point. Example: L=4, Y=0 and insertion point (10,5) give A=(12,5) and B=(8,5).
                PointA.X = InsPoint.X + WaleStrutAddConfiguration.L / 2 * Cos(Y)
                PointA.Y = InsPoint.Y + WaleStrutAddConfiguration.L / 2 * Sin(Y)
                PointB.X = InsPoint.X - WaleStrutAddConfiguration.L / 2 * Cos(Y)
                PointB.Y = InsPoint.Y - WaleStrutAddConfiguration.L / 2 * Sin(Y)
                If ClickedWP.Count > 0 And ClickedSeg > -1 Then
                    Dim FP1 As NODE = P3.WallPerimeters(ClickedWP(0)).SEGS(ClickedSeg).GetStartVertexDX(P3.NODES, P3.NODES_VAR)
                    Dim FP2 As New NODE
                    FP2.X = InsPoint.X
                    FP2.Y = InsPoint.Y
                    ' The cursor is projected onto the line through the segment's start vertex at
                    ' angle Y. DX is then the distance along the wall from that vertex.
                    FindProjectionPointToLine(FP1.Y, FP1.X, Y, InsPoint.X, InsPoint.Y, FP2.X, FP2.Y)
                    Dim DX As Double = Node_DistancePlan(FP1, FP2)
                    If WaleStrutAddConfiguration.RoundDistances Then
                        ' Int floors the distance to a multiple of RoundDL. Example: DX=3.74 with
                        ' RoundDL=0.5 gives Int(7.48)=7, so DX=3.5. The piece is then recentred at
                        ' that snapped point on the wall line.
                        DX = Int(DX / WaleStrutAddConfiguration.RoundDL) * WaleStrutAddConfiguration.RoundDL
                        FP2.X = FP1.X + DX * Cos(Y)
                        FP2.Y = FP1.Y + DX * Sin(Y)
                        PointB.X = FP2.X
                        PointB.Y = FP2.Y
                        PointA.X = FP2.X + WaleStrutAddConfiguration.L / 2 * Cos(Y)
                        PointA.Y = FP2.Y + WaleStrutAddConfiguration.L / 2 * Sin(Y)
                        PointB.X = FP2.X - WaleStrutAddConfiguration.L / 2 * Cos(Y)
                        PointB.Y = FP2.Y - WaleStrutAddConfiguration.L / 2 * Sin(Y)
                    End If
                    ' The dimension runs from the segment start to the (possibly snapped) point
                    ' and shows DX to three decimals.
                    DrawDimensionNodes(g, FP1, FP2, 10, -50, Math.Round(DX, 3), Color.Black, MyFontLarge, MyXo, MyYo, SCLP, MyG)

                End If
                '-----------
                Dim myStringPath As New Drawing2D.GraphicsPath
                Dim MyWale As Integer = WaleStrutAddConfiguration.WaleSecIndx
                ' Section type 0 is drawn as a beam whose radius R is half its depth D in drawing
                ' units. Type 1 is drawn as a concrete beam. Other types draw nothing.
                Select Case P3.WaleSections(MyWale).Type
                    Case 0
                        Dim R As Double = P3.WaleSections(MyWale).BM.D * Project3D.GeneralInfo.ConvDX / 2
                        DrawPlan_Beam(g, P3.WaleSections(MyWale).BM, MyXo, MyYo, MyG, SCLP, SCL, PointA, PointB, 90, R, False, 0, 0, myStringPath, Brushes.Crimson, True)
                    Case 1

                        DrawPlan_ConcreteBeam(g, P3.WaleSections(MyWale).SL, MyXo, MyYo, MyG, SCLP, SCL, PointA, PointB, 90, 0, False, 0, 0, myStringPath, Brushes.Crimson)

                End Select
                myStringPath.Dispose()
                '----------
            Case 1
                Dim TempYn As Integer = 0
                ProjectPlanDraw.DrawPlan_WaleBasic(g, TempYn, tempWaleSeg, P3.WaleSections, P3.WallPerimeters, P3.DesignSections, P3.NODES, MyG, Project3D.GeneralInfo, MyHeight, MyWidth, MyXo, MyYo, SCLP, SCL, P3.NODES_VAR, False, False, False, P3)

                Dim waleEnds As List(Of MOD_Draw2DPlan.NODE) = tempWaleSeg.GetStartEndNodes(P3.NODES, P3.NODES_VAR, P3.WallPerimeters)
                ' The copy keeps the pending wale's direction unless a brace-line segment under
                ' the mouse overrides Y further down.
                Y = FindAnglefromX(waleEnds(1), waleEnds(0))
                InsPoint.X = MyClickedX(0)
                InsPoint.Y = MyClickedY(0)

                InsPoint.X = Xcur
                InsPoint.Y = Ycur
                ' PointB is reused here as the midpoint of the pending wale, the pivot for the
                ' normal check.
                PointB.X = 0.5 * (waleEnds(0).X + waleEnds(1).X)
                PointB.Y = 0.5 * (waleEnds(0).Y + waleEnds(1).Y)
                Dim A1 As Double = FindAngle_From3Points(PointB.X, PointB.Y, waleEnds(1).X, waleEnds(1).Y, InsPoint.X, InsPoint.Y)
                '-----------------------
                If WaleStrutAddConfiguration.KeepNormal Then
                    'Check Deviation from 90 degrees 
                    Dim nearNormal As Boolean = Abs(Sin(A1)) >= 0.9
                    ' A sine of at least 0.9 in magnitude means the angle is within roughly 26
                    ' degrees of a right angle. In that case the cursor is projected onto the line
                    ' through the midpoint at Y - PI/2, which places the copy straight across from
                    ' the wale.
                    If nearNormal Then
                        A1 = Y - PI / 2
                        FindProjectionPointToLine(PointB.Y, PointB.X, A1, Xcur, Ycur, InsPoint.X, InsPoint.Y)
                    End If
                End If

                Dim DetectedPointer As Boolean
                Dim ClickedWP As List(Of Integer) = P3.DetectWallPerimeters3D(P3.WallPerimeters, MouseCur.X, MouseCur.Y, DetectedPointer)
                Dim ClickedSeg As Integer = -1
                Dim IsClicked As Boolean
                If ClickedWP.Count > 0 Then
                    Dim V1 As Double = 0.5
                    Dim d3_LL As Double = Project3D_Deep.Return_3D_LowestLevel(TBC_Stages.SelectedIndex, P3.WaleSegments, P3.D3_CurrentLevel, P3)
                    Dim MyStrutTag As String = P3.WallPerimeters(ClickedWP(0)).ReturnDetectedBraceLineTagAtElevation(d3_LL, V1, MouseCur.X, MouseCur.Y, DetectedPointer, MyXcur, MyYcur, P3)
                    IsClicked = MyStrutTag <> ""
                    If IsClicked Then
                        Dim CLSEGS As List(Of Integer) = DetectWallSegments3D(P3.WallPerimeters(ClickedWP(0)).SEGS, MouseCur.X, MouseCur.Y, DetectedPointer)
                        Y = P3.WallPerimeters(ClickedWP(0)).SEGS(CLSEGS(0)).GetAngleFromXrad(P3.NODES, P3.NODES_VAR)
                        ClickedSeg = CLSEGS(0)
                    End If

                End If
                SCL = SCLP * Project3D.GeneralInfo.ConvDX
                PointA.X = InsPoint.X + WaleStrutAddConfiguration.L / 2 * Cos(Y)
                PointA.Y = InsPoint.Y + WaleStrutAddConfiguration.L / 2 * Sin(Y)
                PointB.X = InsPoint.X - WaleStrutAddConfiguration.L / 2 * Cos(Y)
                PointB.Y = InsPoint.Y - WaleStrutAddConfiguration.L / 2 * Sin(Y)
                ' Same offset measuring and rounding as state 0. ClickedSeg > -1 guarantees that a
                ' perimeter and segment were actually found.
                If ClickedWP IsNot Nothing And ClickedSeg > -1 Then
                    Dim FP1 As NODE = P3.WallPerimeters(ClickedWP(0)).SEGS(ClickedSeg).GetStartVertexDX(P3.NODES, P3.NODES_VAR)
                    Dim FP2 As New NODE
                    FP2.X = InsPoint.X
                    FP2.Y = InsPoint.Y
                    FindProjectionPointToLine(FP1.Y, FP1.X, Y, InsPoint.X, InsPoint.Y, FP2.X, FP2.Y)
                    Dim DX As Double = Node_DistancePlan(FP1, FP2)
                    If WaleStrutAddConfiguration.RoundDistances Then
                        DX = Int(DX / WaleStrutAddConfiguration.RoundDL) * WaleStrutAddConfiguration.RoundDL
                        FP2.X = FP1.X + DX * Cos(Y)
                        FP2.Y = FP1.Y + DX * Sin(Y)
                        PointB.X = FP2.X
                        PointB.Y = FP2.Y
                        PointA.X = FP2.X + WaleStrutAddConfiguration.L / 2 * Cos(Y)
                        PointA.Y = FP2.Y + WaleStrutAddConfiguration.L / 2 * Sin(Y)
                        PointB.X = FP2.X - WaleStrutAddConfiguration.L / 2 * Cos(Y)
                        PointB.Y = FP2.Y - WaleStrutAddConfiguration.L / 2 * Sin(Y)
                    End If
                    DrawDimensionNodes(g, FP1, FP2, 10, -50, Math.Round(DX, 3), Color.Black, MyFontLarge, MyXo, MyYo, SCLP, MyG)
                End If
                '================================

                Dim myStringPath As New Drawing2D.GraphicsPath
                Dim MyWale As Integer = WaleStrutAddConfiguration.WaleSecIndx
                Select Case P3.WaleSections(MyWale).Type
                    Case 0
                        Dim R As Double = P3.WaleSections(MyWale).BM.D * Project3D.GeneralInfo.ConvDX / 2
                        DrawPlan_Beam(g, P3.WaleSections(MyWale).BM, MyXo, MyYo, MyG, SCLP, SCL, PointA, PointB, 90, R, False, 0, 0, myStringPath, Brushes.Crimson, True)
                    Case 1

                        DrawPlan_ConcreteBeam(g, P3.WaleSections(MyWale).SL, MyXo, MyYo, MyG, SCLP, SCL, PointA, PointB, 90, 0, False, 0, 0, myStringPath, Brushes.Crimson)

                End Select

                'Draw struts
                Dim MyPositions As New List(Of Double)
                MyPositions = WaleSegmentToBracingLine.SetWaleConfigStrutPositions
                Dim tMyPositions As New List(Of Double)

                ' A reversed copy of the strut positions is built so that each strut joins
                ' mirrored stations on the two wales.
                For C = MyPositions.Count - 1 To 0 Step -1
                    tMyPositions.Add(MyPositions(C))
                Next

                ' With no positions, nstr is -1, both point arrays are empty and no strut is
                ' drawn.
                Dim nstr = MyPositions.Count - 1
                Dim Ldm As Double = Node_DistancePlan(waleEnds(0), waleEnds(1))

                Dim StrutPtsWale(nstr), StrutPtsWP(nstr) As NODE

                For MyP = 0 To nstr

                    ' Each position is a distance from waleEnds(0), turned into a point by scaling
                    ' the wale's unit direction (delta over length Ldm).
                    StrutPtsWale(MyP).X = waleEnds(0).X + MyPositions(MyP) * (waleEnds(1).X - waleEnds(0).X) / Ldm
                    StrutPtsWale(MyP).Y = waleEnds(0).Y + MyPositions(MyP) * (waleEnds(1).Y - waleEnds(0).Y) / Ldm

                    ' On the copy, positions are measured from its centre along Y. Example: Ldm=6
                    ' and positions [1,3,5] give reversed offsets 5-3=2, 0 and -2 from InsPoint.
                    StrutPtsWP(MyP).X = InsPoint.X + (tMyPositions(MyP) - (Ldm * (0.5))) * Cos(Y)
                    StrutPtsWP(MyP).Y = InsPoint.Y + (tMyPositions(MyP) - (Ldm * (0.5))) * Sin(Y)
                Next
                ' MyWale is reused to hold the strut section index, so it no longer refers to a
                ' wale section from here on.
                MyWale = WaleStrutAddConfiguration.StutSecIndx
                For MyP = 0 To nstr
                    DrawPlan_Beam(g, P3.Struts(MyWale).BM, MyXo, MyYo, MyG, SCLP, SCL, StrutPtsWale(MyP), StrutPtsWP(MyP), 90, 0, False, 0, 0, myStringPath, Brushes.Crimson, True)
                Next
                ' The one GraphicsPath serves the wale and every strut, and is released only after
                ' the last strut is drawn.
                myStringPath.Dispose()

        End Select
    End Sub
End Class
