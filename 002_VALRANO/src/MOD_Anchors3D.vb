' Models anchors in a 3D excavation project. Each Anchor3D records where its head attaches (a
' node, a wale segment, a bracing line or a wall item) and where its far end lies, together with
' free and fixed lengths, angles, per-stage activation flags and a Support that holds results.
' Geometry flows from GetStartNode through GetEndNodes into GetStartEndNodes, whose points (head,
' end of free length, far end) feed plan drawing, reaction leaders, elevation resets and
' bracing-line loads. Anchors persist through XML and through a version-gated delimited text
' format. Per-stage results in MySupport are condensed into maxima, stress checks, colors, summary
' tables and cost quantities.
Imports System.Math
Imports Microsoft.VisualBasic.Strings
Imports System.Data.OleDb
Imports System.Xml
Imports System.Drawing.Drawing2D
Imports DeepExLink

Module MOD_Anchors3D
    ''' <summary>
    ''' Removes the anchor at position n. An index outside the list is swallowed by the empty Catch,
    ''' and the project's supports are refreshed with UpdateSupportsInModel(False) whether or not
    ''' anything was removed.
    ''' </summary>
    Sub Delete_Anchor3D(ByRef A3D As List(Of Anchor3D), ByRef n As Integer) 'PROj3D n
        Try
            A3D.RemoveAt(n)
        Catch
        End Try
        Project3D.UpdateSupportsInModel(False)
    End Sub

    ''' <summary>
    ''' Holds one anchor's connections, geometry and per-stage state. The head is described by
    ''' ConnectedAtStartType with N1, WS_Index1, Xoff1 or a start bracing-line tag. The far end is
    ''' described by ConnectedAtEndType with N2, WS_Index2, Xoff2 or an end bracing-line tag.
    ''' IsActive and MySupport hold one slot per stage.
    ''' </summary>
    Public Class Anchor3D
        Public Name As String
        Public ConnectedAtStartType As Integer
        Public Const ConnectionType_NOT_DEFINED As Integer = 0
        Public Const ConnectionType_Wale As Integer = 1
        Public Const ConnectionType_NODE As Integer = 2
        Public Const ConnectionType_BracingLine As Integer = 3
        Public Const ConnectionType_Tunnel As Integer = 4
        Public Const ConnectionType_SLAB3D As Integer = 5
        ''' <summary>
        ''' Node index of the head when the start is not a wale. GetStartNode compares it with the
        ''' wale segment's start node index to decide which wale end Xoff1 is measured from.
        ''' </summary>
        Public N1 As Integer
        Public WS_Index1 As Integer
        ''' <summary>
        ''' Xoff1 is the distance along the start wale from its chosen end to the head, to which
        ''' iOFF support spacings are added. Xoff2 plays the same role on the end wale. Both are
        ''' rescaled by ModifyUnits.
        ''' </summary>
        Public Xoff1 As Double
        Public Xoff2 As Double
        Public AutoAngle As Boolean
        Public AutoGEN As Boolean
        Public N2 As Integer
        ''' <summary>
        ''' Lfree and Lfix are lengths measured along the anchor axis. Their plan and vertical
        ''' components come from the cosine and sine of the inclination in GetEndNodes.
        ''' </summary>
        Public Lfree As Double
        Public Lfix As Double
        ''' <summary>
        ''' Angles are in degrees. angleZ is the inclination used when no design-section support
        ''' angle applies. angleB is an added plan rotation when AutoAngle is set, and otherwise the
        ''' absolute plan direction from the X axis.
        ''' </summary>
        Public angleZ As Double
        Public angleB As Double
        Public TB_Index As Integer
        Public WS_Index2 As Integer
        Public ConnectedAtEndType As Integer
        Public UserActive As Boolean
        ''' <summary>
        ''' One flag per stage, indexed by stage number. Its upper bound is read everywhere as the
        ''' last stage, so it must be allocated (constructor, Resize, ReadXML or FromString) before
        ''' drawing, checks or tables use it.
        ''' </summary>
        Public IsActive() As Boolean 'PROJ3D SUPPORT
        Public MySupport As Support 'PROJ3D SUPPORT
        ''' <summary>
        ''' Rebuilt by DeterminePath with the pixel outline of the most recently drawn plan view of
        ''' this anchor.
        ''' </summary>
        Public DetectPath As New DetectionPath(0, 0, 0, 0)
        Public ConnectBracingLineTagStart As String
        ''' <summary>
        ''' For bracing-line connections, X_START.X is the station along the line and Z the
        ''' elevation. FindRealNodeCoordinates turns the station into real coordinates. X_END has
        ''' the same role at the far end.
        ''' </summary>
        Public X_START As NODE
        Public ConnectBracingLineTagEND As String
        Public X_END As NODE
        Public Tag As String
        Public DrawNodes(2) As Node3D

        'ATTACH TO WALL ITEM
        Public AttachToWallItem As Boolean
        Public AttachToWallItemTag As String
        ''' <summary>
        ''' "-1" stands for no plate. ToString writes "-1" for an empty value, and FromString sets
        ''' "-1" when the record predates that field.
        ''' </summary>
        Public AttachStartPlateTag As String = "-1"
        'TIME LINE
        Public TimeLineActiveState As Integer = 0

        ''' <summary>
        ''' Each predicate tests a single stored code, so at most one start predicate and at most
        ''' one end predicate can be true. For example, ConnectedAtEndType = 2 makes UseNode2 true,
        ''' while UseWale2 and ConnectToBracingLineEND stay false.
        ''' </summary>
        Public Function UseWale1() As Boolean
            UseWale1 = False
            If ConnectedAtStartType = ConnectionType_Wale Then UseWale1 = True
        End Function
        Public Function UseWale2() As Boolean
            UseWale2 = False
            If ConnectedAtEndType = ConnectionType_Wale Then UseWale2 = True
        End Function
        Public Function UseNode2() As Boolean
            UseNode2 = False
            If ConnectedAtEndType = ConnectionType_NODE Then UseNode2 = True
        End Function
        Public Function ConnectToBracingLineStart() As Boolean
            ConnectToBracingLineStart = False
            If ConnectedAtStartType = ConnectionType_BracingLine Then ConnectToBracingLineStart = True
        End Function
        Public Function ConnectToBracingLineEND() As Boolean
            ConnectToBracingLineEND = False
            If ConnectedAtEndType = ConnectionType_BracingLine Then ConnectToBracingLineEND = True
        End Function
        ''' <summary>
        ''' Leaves IsActive as Nothing and the tags empty. ReadXMLlist builds anchors with this
        ''' constructor and then fills them through ReadXML.
        ''' </summary>
        Public Sub New()
        End Sub
        ''' <summary>
        ''' Starts with a one-stage IsActive and blank name and tag. When OptionSetTag is set, it
        ''' takes the next tag number from the project counter, which SetTag advances.
        ''' </summary>
        Public Sub New(ByVal OptionSetTag As Boolean, ByRef P3 As Project3D_Deep)
            ReDim IsActive(0) 'PROJ3D SUPPORT
            Name = " "
            Tag = " "
            If OptionSetTag Then Call SetTag(P3.CounterNextAnchor3D)
            For Each p In DrawNodes
                p = New Node3D
            Next
        End Sub
        ''' <summary>
        ''' Same as the project-based constructor, but the caller supplies the counter, and IsActive
        ''' is left unallocated.
        ''' </summary>
        Public Sub New(ByVal OptionSetTag As Boolean, ByRef nextTag As Integer)
            Name = " "
            Tag = " "
            If OptionSetTag Then Call SetTag(nextTag)
            For Each p In DrawNodes
                p = New Node3D
            Next
        End Sub
        ''' <summary>
        ''' Reallocates IsActive to nST+1 entries. ReDim without Preserve clears every flag to
        ''' False.
        ''' </summary>
        Public Sub Resize(ByVal nST As Integer)
            ReDim IsActive(nST) 'PROJ3D SUPPORT
        End Sub
        ''' <summary>
        ''' Resizes the support's stage arrays and then its result arrays to nST stages, passing the
        ''' project's slabs and general information to the result sizing.
        ''' </summary>
        Public Sub ResetResults(ByVal nST As Integer, ByRef P3 As Project3D_Deep)
            Redim_Support_Nstages(MySupport, nST, 0) 'PROJ3D SUPPORT
            REDIM_Support_Results(nST, MySupport, False, P3.Slabs, P3.GeneralInfo)
        End Sub
        ''' <summary>
        ''' Builds the tag from the counter's current value and, because the counter is ByRef,
        ''' advances the caller's copy. For example, a counter of 7 yields "ANCH3DD_7" and leaves 8.
        ''' </summary>
        Public Sub SetTag(ByRef NextTag As Integer)
            Tag = "ANCH3DD_" & NextTag
            NextTag = NextTag + 1
        End Sub
        ''' <summary>
        ''' Sets stages iST1 through iST2 inclusive. If iST2 runs past IsActive, the loop stops at
        ''' the first bad index and the flags already set stay set. For example, with
        ''' IsActive(0..3), a range of 2 to 6 sets only 2 and 3. SetInActive behaves the same way.
        ''' </summary>
        Public Sub SetActive(ByRef iST1 As Integer, ByRef iST2 As Integer)
            Dim n As Integer
            Try
                For n = iST1 To iST2
                    IsActive(n) = True
                Next
            Catch
            End Try
        End Sub
        Public Sub SetInActive(ByRef iST1 As Integer, ByRef iST2 As Integer)
            Dim n As Integer
            Try
                For n = iST1 To iST2
                    IsActive(n) = False
                Next
            Catch
            End Try
        End Sub
        ''' <summary>
        ''' Draws one anchor in plan straight from the two wall nodes instead of going through
        ''' GetStartEndNodes. The head lies on the line from NN1 toward NN2, the axis is turned a
        ''' quarter turn from that line plus angleB, and the free and fixed ends are projected by
        ''' the cosine of the free angle.
        ''' </summary>
        Public Sub DrawPlan_Single(ByRef g As Graphics, ByRef MyTB() As Tieback, ByRef DS() As DesignSection, ByRef NN1 As NODE, ByRef NN2 As NODE, ByRef iOFF As Integer, ByRef WS As List(Of WaleSegment), ByRef MyStage As Integer, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyG As GraphSetting, ByVal MyI As ProjectInformation, ByRef P3 As Project3D_Deep)
            Dim i As Integer
            Dim X1 As Double
            Dim Y1 As Double
            Dim X2 As Double
            Dim Y2 As Double
            Dim XP_GEO As Integer
            Dim YP_GEO As Integer
            Dim XP_STR As Integer
            Dim YP_STR As Integer
            Dim XP As Integer
            Dim YP As Integer

            Dim NPT_GEO As Integer
            Dim NPT_STR As Integer

            Dim P As New Pen(Color.DimGray)
            Dim SB As New SolidBrush(Color.Black)
            Dim SCLx As Double = MyG.ScaleX
            Dim SCLy As Double = MyG.ScaleY
            Dim XSIGN As Integer
            Dim YSIGN As Integer
            Dim REFx As Double
            Dim REFy As Double
            Dim MyFS As Double
            Dim Fx As Double
            Dim MyScale As Double
            Dim xe(2) As Double
            Dim ye(2) As Double
            Dim DS_Index As Integer
            Dim SP_Index As Integer
            Dim SPACING As Double
            Dim WP_Index As Integer
            Dim COST As COST
            ' A reversed axis is measured from the opposite limit with a negated sign. For
            ' example, with Xmin 10, Xmax 30, ScaleX 20, Xo 50 and x 12.5, the pixel is 50 +
            ' 2.5·20 = 100 normally and 50 + (12.5 − 30)·(−1)·20 = 400 when reversed.
            If MyG.ReverseX = False Then
                XSIGN = 1
                REFx = MyG.Xmin
            Else
                XSIGN = -1
                REFx = MyG.Xmax
            End If
            If MyG.ReverseY = False Then
                YSIGN = 1
                REFy = MyG.Ymin
            Else
                YSIGN = -1
                REFy = MyG.Ymax
            End If

            xe(0) = NN1.X
            ye(0) = NN1.Y
            Dim A1 As Double = FindAnglefromX(NN2.X, NN2.Y, xe(0), ye(0)) 'wall angle
            ' Spacing comes from the wale's design-section support only when the wale has a
            ' support index and that support has type 0. Otherwise it is 0, and iOFF then has no
            ' effect on the position.
            SP_Index = WS(WS_Index1).SP_Index
            WP_Index = P3.WaleSegments(WS_Index1).WP_Index
            DS_Index = P3.WallPerimeters(WP_Index).DS_Index
            SP_Index = P3.WaleSegments(WS_Index1).SP_Index
            If SP_Index >= 0 AndAlso DS(DS_Index).Supports(SP_Index).Type = 0 Then
                SPACING = DS(DS_Index).Supports(SP_Index).S
            Else
                SPACING = 0
            End If
            ' Moves the head along the wall by Xoff1 plus iOFF spacings. For example, Xoff1 1.5,
            ' iOFF 2 and spacing 3 place it 7.5 from NN1.
            xe(0) += (Xoff1 + iOFF * SPACING) * Cos(A1)
            ye(0) += (Xoff1 + iOFF * SPACING) * Sin(A1)

            A1 = FindAnglefromX(NN2.X, NN2.Y, NN1.X, NN1.Y)
            A1 += PI / 2 'rendi parallelo alla staffa
            A1 += angleB * PI / 180

            Dim A2 As Double
            WP_Index = P3.WaleSegments(WS_Index1).WP_Index
            DS_Index = P3.WallPerimeters(WP_Index).DS_Index
            SP_Index = P3.WaleSegments(WS_Index1).SP_Index
            ' The free angle is the support's own angle for a type 0 support, and the anchor's
            ' angleZ otherwise.
            If SP_Index >= 0 AndAlso DS(DS_Index).Supports(SP_Index).Type = 0 Then
                A2 = DS(DS_Index).Supports(SP_Index).Angle
            Else
                A2 = Me.angleZ
            End If

            ' xe(1) is the plan position of the end of the free length and xe(2) the far end. The
            ' cosine of the free angle shortens both. At 15° with Lfree 10 and Lfix 6 they lie
            ' 9.66 and 15.45 from the head.
            xe(1) = xe(0) + Cos(A2 * PI / 180) * Lfree * Cos(A1)
            ye(1) = ye(0) + Cos(A2 * PI / 180) * Lfree * Sin(A1)
            xe(2) = xe(0) + Cos(A2 * PI / 180) * (Lfree + Lfix) * Cos(A1)
            ye(2) = ye(0) + Cos(A2 * PI / 180) * (Lfree + Lfix) * Sin(A1)
            XP_GEO = Xo + (xe(0) - REFx) * XSIGN * SCLx
            YP_GEO = Yo + (ye(0) - REFy) * YSIGN * SCLy
            XP_STR = Xo + (xe(1) - REFx) * XSIGN * SCLx
            YP_STR = Yo + (ye(1) - REFy) * YSIGN * SCLy
            XP = Xo + (xe(2) - REFx) * XSIGN * SCLx
            YP = Yo + (ye(2) - REFy) * YSIGN * SCLy

            P.DashStyle = DashStyle.Solid
            P.Color = Color.Black

            i = TB_Index
            ' The fixed segment is drawn only when the far end is not on a wale: a black line,
            ' then a colored line over it. US units divide Dfix by 12 to set the pen width; other
            ' systems apply ConvDX.
            If UseWale2() = False Then
                If MyI.UnitSystem = eUNIT_SYSTEM.US Then P.Width = CSng(Min(MyTB(i).Dfix * SCLx / 12, 1)) Else P.Width = CSng(Min(1, MyTB(i).Dfix * SCLx * MyI.ConvDX))
                g.DrawLine(P, XP, YP, XP_STR, YP_STR)
                P.Color = MyTB(i).FixColor
                P.Width = CSng(Max(P.Width - 2, 6))
                g.DrawLine(P, XP, YP, XP_STR, YP_STR)
            End If

            ' The strand is drawn from the far end back to the head at 2 px, and the outline is
            ' then rebuilt from the same pixel points.
            P.Width = 2
            P.Color = MyTB(i).StrandColor
            g.DrawLine(P, XP, YP, XP_GEO, YP_GEO)
            DeterminePath(XP_GEO, YP_GEO, XP_STR, YP_STR, XP, YP, MyTB(TB_Index), MyI, MyG.ScaleX)
            P.Dispose()
            SB.Dispose()

        End Sub
        ''' <summary>
        ''' General plan drawing. Points come from GetStartEndNodes through SetDrawPlanXY, so every
        ''' connection type is handled. Colors switch to stress colors when results are shown, and
        ''' stress text is added when the zoom is large enough.
        ''' </summary>
        Public Sub DrawPlan(ByRef g As Graphics, ByRef MyTB() As Tieback, ByRef DS() As DesignSection, ByRef NN() As NODE, ByRef iOFF As Integer, ByRef WS As List(Of WaleSegment), ByRef MyStage As Integer, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyG As GraphSetting, ByVal MyI As ProjectInformation, ByRef MyN As Integer, ByRef MyDrawResults() As Boolean, ByRef WP As List(Of WallPerimeter), ByRef P3 As Project3D_Deep)
            Dim i As Integer
            Dim X1 As Double
            Dim Y1 As Double
            Dim X2 As Double
            Dim Y2 As Double
            Dim XP_GEO As Integer
            Dim YP_GEO As Integer
            Dim XP_STR As Integer
            Dim YP_STR As Integer
            Dim XP As Integer
            Dim YP As Integer
            Dim NPT_GEO As Integer
            Dim NPT_STR As Integer
            Dim P As New Pen(Color.DimGray)
            Dim SB As New SolidBrush(Color.Black)
            Dim SCLx As Double = MyG.ScaleX
            Dim SCLy As Double = MyG.ScaleY
            Dim XSIGN As Integer
            Dim YSIGN As Integer
            Dim REFx As Double
            Dim REFy As Double
            Dim MyFS As Double
            Dim Fx As Double
            Dim MyScale As Double
            Dim THETArad As Double
            Dim xe() As Double
            Dim ye() As Double
            If MyG.ReverseX = False Then
                XSIGN = 1
                REFx = MyG.Xmin
            Else
                XSIGN = -1
                REFx = MyG.Xmax
            End If
            If MyG.ReverseY = False Then
                YSIGN = 1
                REFy = MyG.Ymin
            Else
                YSIGN = -1
                REFy = MyG.Ymax
            End If
            ReDim xe(2)
            ReDim ye(2)

            SetDrawPlanXY(xe, ye, NN, WS, DS, iOFF, THETArad, WP, P3)
            XP_GEO = Xo + (xe(0) - REFx) * XSIGN * SCLx
            YP_GEO = Yo + (ye(0) - REFy) * YSIGN * SCLy
            XP_STR = Xo + (xe(1) - REFx) * XSIGN * SCLx
            YP_STR = Yo + (ye(1) - REFy) * YSIGN * SCLy
            XP = Xo + (xe(2) - REFx) * XSIGN * SCLx
            YP = Yo + (ye(2) - REFy) * YSIGN * SCLy
            P.DashStyle = DashStyle.Solid
            P.Color = Color.Black

            i = TB_Index
            If UseWale2() = False Then
                ' Max keeps the pen at least 1 px. The second pass uses Max(width − 2, 6), so a 10
                ' px outer line gets an 8 px overlay and anything narrower than 8 px gets a 6 px
                ' overlay.
                If MyI.UnitSystem = eUNIT_SYSTEM.US Then P.Width = CSng(Max(MyTB(i).Dfix * SCLx / 12, 1)) Else P.Width = CSng(Max(1, MyTB(i).Dfix * SCLx * MyI.ConvDX))
                g.DrawLine(P, XP, YP, XP_STR, YP_STR)
                P.Color = ReturnGEOcolor(MyN, MyTB(i), MyDrawResults, P3.Frame3DisCalculated)
                P.Width = CSng(Max(P.Width - 2, 6))
                g.DrawLine(P, XP, YP, XP_STR, YP_STR)
            End If

            P.Width = 2
            P.Color = ReturnSTRcolor(MyN, MyTB(i), MyDrawResults, P3.Frame3DisCalculated)
            g.DrawLine(P, XP, YP, XP_GEO, YP_GEO)
            DeterminePath(XP_GEO, YP_GEO, XP_STR, YP_STR, XP, YP, MyTB(TB_Index), MyI, MyG.ScaleX)
            P.Dispose()
            SB.Dispose()

            ' Stress text is drawn only when CutOffsize model units (3, or 10 in US units) span at
            ' least 30 px. For example, ScaleX 12 gives 36 and draws; ScaleX 8 gives 24 and skips.
            Dim CutOffsize As Double = 3
            If MyI.UnitSystem = eUNIT_SYSTEM.US Then CutOffsize = 10
            If CutOffsize * MyG.ScaleX < 30 Then Exit Sub

            ' Text is placed at the far-end pixel and rotated by THETArad, which SetDrawPlanXY
            ' leaves at its default here.
            DrawStressCheck(g, MyN, THETArad, XP, YP, MyDrawResults, P3.Frame3DisCalculated)
        End Sub

        ''' <summary>
        ''' Copies the points from GetStartEndNodes into xd and yd, which need three slots. An empty
        ''' point list leaves the arrays unchanged.
        ''' </summary>
        Sub SetDrawPlanXY(ByRef xd() As Double, ByRef yd() As Double, ByRef NN() As NODE, ByRef WS As List(Of WaleSegment), ByRef DS() As DesignSection, ByRef iOFF As Integer, ByRef THETArad As Double, ByRef WP As List(Of WallPerimeter), ByRef P3 As Project3D_Deep)
            Dim i As Integer
            Dim VEC = GetStartEndNodes(DS, NN, iOFF, WS, WP, True, P3)
            For i = 0 To VEC.Count - 1
                xd(i) = VEC(i).X
                yd(i) = VEC(i).Y
            Next
        End Sub

        ''' <summary>
        ''' Computes the head from raw node indices. In the wale case it also rewrites the field N1
        ''' to the node at the wale's opposite end, and the field N2 to the perimeter's
        ''' design-section index, so calling it changes the anchor's stored indices.
        ''' </summary>
        Function SetStartNode(ByRef NN() As NODE, ByRef WLS As List(Of WaleSegment), ByRef WP As List(Of WallPerimeter), ByRef DS() As DesignSection, ByRef iOFF As Integer, ByRef P3 As Project3D_Deep) As NODE
            If UseWale1() = False Then
                SetStartNode.X = NN(N1).X
                SetStartNode.Y = NN(N1).Y
                SetStartNode.Z = NN(N1).Z
            Else
                Dim WPindex As Integer
                Dim insert As Integer
                Dim myTotalLength As Double
                Dim LunderSTART As Double
                Dim LunderEND As Double
                Dim mySp As Double
                Dim N_START As Integer = WLS(WS_Index1).GetStartNodeIndex(WP)
                Dim N_END As Integer = WLS(WS_Index1).GetEndNodeIndex(WP)
                ' When N1 matches the wale's start node, the head is measured from that node;
                ' otherwise from the end node. The direction then points toward the other node.
                If N1 = N_START Then
                    insert = N_START
                    N1 = N_END
                Else
                    insert = N_END
                    N1 = N_START
                End If
                SetStartNode.X = NN(insert).X
                SetStartNode.Y = NN(insert).Y
                SetStartNode.Z = WLS(WS_Index1).Z
                Dim THETArad = FindAnglefromX(NN(N1).X, NN(N1).Y, SetStartNode.X, SetStartNode.Y)
                Dim iSP As Integer = WLS(WS_Index1).SP_Index
                Dim mWP As Integer = P3.WaleSegments(WS_Index1).WP_Index
                N2 = P3.WallPerimeters(mWP).DS_Index
                Dim SP_Index As Integer = P3.WaleSegments(WS_Index1).SP_Index
                Dim mySpacing As Double
                If SP_Index >= 0 And DS(N2).Supports(SP_Index).Type = 0 Then
                    mySpacing = DS(N2).Supports(SP_Index).S
                Else
                    mySpacing = 0
                End If
                SetStartNode.X += (Xoff1 + iOFF * mySpacing) * Cos(THETArad)
                SetStartNode.Y += (Xoff1 + iOFF * mySpacing) * Sin(THETArad)
            End If
        End Function

        ''' <summary>
        ''' Preview drawing with the far end at a caller-given plan point (x2, y2). The head comes
        ''' from GetStartNode and the free-length end is placed 67% of the way. For example, from
        ''' (0,0) to (30,0) it lands at x 20.1. No outline or stress text is produced.
        ''' </summary>
        Sub DrawPlan_TEMP(ByRef g As Graphics, ByRef MyTB() As Tieback, ByRef DS() As DesignSection, ByRef NN() As NODE, ByRef iOFF As Integer, ByRef WS As List(Of WaleSegment), ByRef MyStage As Integer, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyG As GraphSetting, ByVal MyI As ProjectInformation, ByRef x2 As Double, ByRef y2 As Double, ByRef P3 As Project3D_Deep)
            Dim i As Integer
            Dim X1 As Double
            Dim Y1 As Double

            Dim XP_GEO As Integer
            Dim YP_GEO As Integer
            Dim XP_STR As Integer
            Dim YP_STR As Integer
            Dim XP As Integer
            Dim YP As Integer

            Dim NPT_GEO As Integer
            Dim NPT_STR As Integer

            Dim P As New Pen(Color.DimGray)
            Dim SB As New SolidBrush(Color.Black)
            Dim SCLx As Double = MyG.ScaleX
            Dim SCLy As Double = MyG.ScaleY
            Dim XSIGN As Integer
            Dim YSIGN As Integer
            Dim REFx As Double
            Dim REFy As Double
            Dim MyFS As Double
            Dim Fx As Double
            Dim MyScale As Double
            Dim THETArad As Double
            Dim xe(2) As Double
            Dim ye(2) As Double

            If MyG.ReverseX = False Then
                XSIGN = 1
                REFx = MyG.Xmin
            Else
                XSIGN = -1
                REFx = MyG.Xmax
            End If
            If MyG.ReverseY = False Then
                YSIGN = 1
                REFy = MyG.Ymin
            Else
                YSIGN = -1
                REFy = MyG.Ymax
            End If

            Dim tempSP As Double
            Dim tX As NODE = GetStartNode(NN, WS, P3.WallPerimeters, tempSP, DS, iOFF, P3)
            xe(0) = tX.X
            ye(0) = tX.Y
            xe(2) = x2
            ye(2) = y2
            xe(1) = xe(0) + (x2 - xe(0)) * 0.67
            ye(1) = ye(0) + (y2 - ye(0)) * 0.67
            XP_GEO = Xo + (xe(0) - REFx) * XSIGN * SCLx
            YP_GEO = Yo + (ye(0) - REFy) * YSIGN * SCLy
            XP_STR = Xo + (xe(1) - REFx) * XSIGN * SCLx
            YP_STR = Yo + (ye(1) - REFy) * YSIGN * SCLy
            XP = Xo + (xe(2) - REFx) * XSIGN * SCLx
            YP = Yo + (ye(2) - REFy) * YSIGN * SCLy
            P.DashStyle = DashStyle.Solid
            P.Color = Color.Black

            i = TB_Index
            If UseWale2() = False Then
                ' Non-US widths here divide Dfix by 100 instead of applying ConvDX as DrawPlan
                ' does.
                If MyI.UnitSystem = eUNIT_SYSTEM.US Then P.Width = CSng(Min(MyTB(i).Dfix * SCLx / 12, 1)) Else P.Width = CSng(Min(1, MyTB(i).Dfix * SCLx / 100))
                g.DrawLine(P, XP, YP, XP_STR, YP_STR)
                P.Color = MyTB(i).FixColor
                P.Width = CSng(Max(P.Width - 2, 6))
                g.DrawLine(P, XP, YP, XP_STR, YP_STR)
            End If

            P.Width = 2
            P.Color = MyTB(i).StrandColor
            g.DrawLine(P, XP, YP, XP_GEO, YP_GEO)

        End Sub

        ''' <summary>
        ''' Builds an 8-point closed pixel outline around the anchor. It runs out along one side
        ''' from the head (1) past the free-length end (2) to the far end (3), then back along the
        ''' other side. Half-widths are half the strand diameter along the strand and half the fixed
        ''' diameter along the fixed part, scaled to pixels and never below 2. Both offsets are
        ''' rotated by angle A between the far end and the head.
        ''' </summary>
        Sub DeterminePath(ByRef MyX1 As Double, ByRef MyY1 As Double, ByRef MyX2 As Double, ByRef MyY2 As Double, ByRef MyX3 As Double, ByRef MyY3 As Double, ByRef MyTB As Tieback, ByRef MyI As ProjectInformation, ByRef SCLx As Double)
            Dim tP(7) As Point
            Dim xo1, yo1, xo2, yo2 As Double
            ' Ensures a path object exists before it is reset and refilled.
            If DetectPath Is Nothing Then DetectPath = New DetectionPath(0, 0, 0, 0)
            yo1 = 2.0
            yo1 = Math.Max(yo1, MyTB.Dfix * MyI.ConvDX * SCLx / 2)
            xo1 = 2.0
            xo1 = Math.Max(xo1, MyTB.Dstrand * MyI.ConvDX * SCLx / 2)
            Dim A As Double = FindAnglefromX(MyX3, MyY3, MyX1, MyY1)
            xo2 = xo1 * Sin(A)
            yo2 = yo1 * Sin(A)
            xo1 = xo1 * Cos(A)
            yo1 = yo1 * Cos(A)
            ReDim tP(7)
            tP(0).X = CInt(MyX1 - xo2)
            tP(1).X = CInt(MyX2 - xo2)
            tP(2).X = CInt(MyX2 - yo2)
            tP(3).X = CInt(MyX3 - yo2)
            tP(4).X = CInt(MyX3 + yo2)
            tP(5).X = CInt(MyX2 + yo2)
            tP(6).X = CInt(MyX2 + xo2)
            tP(7).X = CInt(MyX1 + xo2)
            tP(0).Y = CInt(MyY1 - xo1)
            tP(1).Y = CInt(MyY2 - xo1)
            tP(2).Y = CInt(MyY2 - yo1)
            tP(3).Y = CInt(MyY3 - yo1)
            tP(4).Y = CInt(MyY3 + yo1)
            tP(5).Y = CInt(MyY2 + yo1)
            tP(6).Y = CInt(MyY2 + xo1)
            tP(7).Y = CInt(MyY1 + xo1)

            ' Reset discards the previous outline, so only the latest drawing is kept.
            DetectPath.GRP.Reset()
            DetectPath.GRP.AddLines(tP)
            DetectPath.GRP.CloseFigure()
        End Sub

        ''' <summary>
        ''' Returns the distance of the head (OptStartPT) or of the far end from the wale segment's
        ''' start node. It is the offset itself when the anchor's node index equals the segment's
        ''' start node index, and the wale length minus the offset otherwise. For example, length 20
        ''' and Xoff1 3 give 17. When the chosen end is not on a wale, the result is 0.
        ''' </summary>
        Function DistanceFromStartWaleNode(ByRef W As WaleSegment, OptStartPT As Boolean, ByRef NN() As NODE, ByRef NV() As NODE_VAR, ByRef WP As List(Of WallPerimeter)) As Double
            Dim MyWL As Double = W.ReturnLength(NN, NV, WP)
            If OptStartPT Then
                If UseWale1() Then
                    Dim insert As Integer = W.GetStartNodeIndex(WP(W.WP_Index).SEGS(W.WS_Index))
                    If N1 = insert Then DistanceFromStartWaleNode = Xoff1 Else DistanceFromStartWaleNode = MyWL - Xoff1
                End If
            Else
                If UseWale2() Then
                    Dim insert As Integer = W.GetStartNodeIndex(WP(W.WP_Index).SEGS(W.WS_Index))
                    If N2 = insert Then DistanceFromStartWaleNode = Xoff2 Else DistanceFromStartWaleNode = MyWL - Xoff2
                End If
            End If
        End Function

        ''' <summary>
        ''' Draws a reaction leader at the head, pointing along the angle from the far end (VEC(2))
        ''' to the head (VEC(0)). Its length is the stage's start force times ScaleLoad, labelled
        ''' with the rounded force and unit. Y here is measured down from Ymax, and the reverse-axis
        ''' flags are ignored.
        ''' </summary>
        Sub Draw_Reaction(ByRef g As Graphics, ByRef DS() As DesignSection, ByRef NN() As NODE, ByRef iOFF As Integer, ByRef WS As List(Of WaleSegment), ByRef MyStage As Integer, ByRef Xo As Integer, ByRef Yo As Integer, ByRef MyG As GraphSetting, ByVal MyI As ProjectInformation, ByRef ScaleLoad As Double, ByRef WP As List(Of WallPerimeter), ByRef P3 As Project3D_Deep)
            Dim XP_ST As Integer
            Dim YP_ST As Integer
            Dim Val As Double
            Dim Txt As String
            Dim MyScale As Double
            Dim P As New Pen(Color.DarkGreen, 2)
            Dim THETA As Double
            Dim VEC = GetStartEndNodes(DS, NN, iOFF, WS, WP, True, P3)
            THETA = FindAnglefromX(VEC(2), VEC(0))
            XP_ST = Xo + (VEC(0).X - MyG.Xmin) * MyG.ScaleX
            YP_ST = Yo + (MyG.Ymax - VEC(0).Y) * MyG.ScaleY
            ' The stage is clamped to the last IsActive index, so a later stage reuses the final
            ' stage's force.
            Dim iST As Integer = Min(MyStage, IsActive.GetUpperBound(0))
            Val = MySupport.FxST(iST) * ScaleLoad
            Txt = Math.Round(MySupport.FxST(iST), MyI.RoundF) & MyI.UnitF
            DrawLeaderTo(g, XP_ST, YP_ST, Val, THETA, 10, 0, Txt, P, MyFontMedium, 0)
        End Sub

        ''' <summary>
        ''' Runs GetStartNode, which also sets THETArad, then passes that head and angle to
        ''' GetEndNodes. Returns head, free-length end and far end, or just head and far end when
        ''' OptionSetAllNodes is False. It returns the empty list unchanged when GetEndNodes yields
        ''' none, so callers that index (2) need a full result.
        ''' </summary>
        Function GetStartEndNodes(ByRef DS() As DesignSection, ByRef NN() As NODE, ByRef iOFF As Integer, ByRef WS As List(Of WaleSegment), ByRef WP As List(Of WallPerimeter), ByRef OptionSetAllNodes As Boolean, ByRef P3 As Project3D_Deep) As List(Of NODE)
            Dim n As Integer
            GetStartEndNodes = New List(Of NODE)
            Dim L As Double
            Dim nn3(2) As NODE
            Dim THETArad As Double
            nn3(0) = GetStartNode(NN, WS, WP, THETArad, DS, iOFF, P3)
            ' L starts at 0 and is passed as tempSP, so on an end wale the iOFF spacing term adds
            ' nothing.
            Dim myVec = GetEndNodes(NN, WS, WP, THETArad, DS, iOFF, L, nn3(0), P3)
            If myVec.Count = 0 Then Return myVec Else nn3(1) = myVec.Item(0) : nn3(2) = myVec.Item(1)
            GetStartEndNodes.Add(nn3(0))
            If OptionSetAllNodes Then GetStartEndNodes.Add(nn3(1))
            GetStartEndNodes.Add(nn3(2))
        End Function
        ''' <summary>
        ''' Locates the head, checking in order: attached wall item, start bracing line, plain node,
        ''' then wale. THETArad is assigned only in the wale branch; the other branches leave the
        ''' caller's value.
        ''' </summary>
        Function GetStartNode(ByRef NN() As NODE, ByRef WS As List(Of WaleSegment), ByRef WP As List(Of WallPerimeter), ByRef THETArad As Double, ByRef DS() As DesignSection, ByRef iOFF As Integer, ByRef P3 As Project3D_Deep) As NODE
            ' Wall-item attachment places the head on the item's perimeter segment at the item
            ' position plus its section reference x. Z comes from X_START, or from the start
            ' bracing line's elevation at that station when one is found. If the tag matches no
            ' item, the later rules apply.
            If AttachToWallItemTag <> "" Then
                Dim IP, ISEG As Integer
                Dim wi = P3.FindWallItemDXByTag(AttachToWallItemTag, WP, IP, ISEG)
                If wi IsNot Nothing Then
                    Dim Xwall = wi.Transform.Position.x + wi.GetWallSection.GetReferencePoint.x
                    Dim N1, N2 As NODE
                    N1 = WP(IP).SEGS(ISEG).GetStartVertexDX(NN, P3.NODES_VAR)
                    N2 = WP(IP).SEGS(ISEG).GetEndVertexDX(NN, P3.NODES_VAR)
                    Find_NodeBetweenNodes(N1, N2, Xwall, GetStartNode, False)
                    GetStartNode.Z = X_START.Z
                    If ConnectToBracingLineStart() Then
                        Dim b = GetBracingLineByTag(ConnectBracingLineTagStart, WP)
                        If b IsNot Nothing Then GetStartNode.Z = b.GetElevationAtL(Xwall, False)
                    End If
                    Return GetStartNode
                End If
            End If
            ' Uses the bracing line's real coordinates at station X_START.X. An unmatched tag
            ' falls through to the node or wale rules.
            If ConnectToBracingLineStart() Then
                Dim br = GetBracingLineByTag(ConnectBracingLineTagStart, WP)
                If br IsNot Nothing Then GetStartNode = br.FindRealNodeCoordinates(X_START.X, False) : Exit Function
            End If
            If UseWale1() = False Then
                Dim insert As Integer = N1
                GetStartNode.X = NN(insert).X
                GetStartNode.Y = NN(insert).Y
                GetStartNode.Z = NN(insert).Z
            Else
                Dim WPindex As Integer
                Dim insert As Integer
                Dim myTotalLength As Double
                Dim LunderSTART As Double
                Dim LunderEND As Double
                Dim mySp As Double
                Dim N_START As Integer = WS(WS_Index1).GetStartNodeIndex(WP)
                Dim N_END As Integer = WS(WS_Index1).GetEndNodeIndex(WP)

                ' ELS holds the wale's start and end points. ELS(0) is used when N1 is the start
                ' node, and ELS(1) otherwise.
                Dim ELS = WS(WS_Index1).GetStartEndNodes(NN, P3.NODES_VAR, WP)

                Dim N_YES As Integer
                Dim NN_YES As Integer
                If N1 = N_START Then
                    insert = N_START
                    N_YES = N_END
                    NN_YES = 0
                Else
                    insert = N_END
                    N_YES = N_START
                    NN_YES = 1
                End If
                GetStartNode.X = ELS(NN_YES).X
                GetStartNode.Y = ELS(NN_YES).Y
                GetStartNode.Z = WS(WS_Index1).Z

                ' The angle between the opposite wale node and the base point sets the direction
                ' along the wale in which the offset below is applied.
                THETArad = FindAnglefromX(NN(N_YES).X, NN(N_YES).Y, GetStartNode.X, GetStartNode.Y)

                Dim iSP As Integer = WS(WS_Index1).SP_Index
                Dim mWP As Integer = WS(WS_Index1).WP_Index
                ' The design-section index of the wale's perimeter is held in a local N2, so the
                ' field N2 keeps the end node.
                Dim N2 As Integer = WP(mWP).DS_Index
                Dim SP_Index As Integer = WS(WS_Index1).SP_Index
                Dim mySpacing As Double
                ' Same spacing rule as in drawing: only a type 0 support contributes spacing, and
                ' otherwise iOFF does nothing.
                If SP_Index >= 0 AndAlso DS(N2).Supports(SP_Index).Type = 0 Then
                    mySpacing = DS(N2).Supports(SP_Index).S
                Else
                    mySpacing = 0
                End If
                GetStartNode.X += (Xoff1 + iOFF * mySpacing) * Cos(THETArad)
                GetStartNode.Y += (Xoff1 + iOFF * mySpacing) * Sin(THETArad)
            End If
        End Function

        ''' <summary>
        ''' Returns two points: the end of the free length, then the far end. Node ends are computed
        ''' from N2 or a bracing line. Other ends take a direction derived from the start
        ''' (AutoAngle) or use the user's absolute angles.
        ''' </summary>
        Function GetEndNodes(ByRef NN() As NODE, ByRef WS As List(Of WaleSegment), ByRef WP As List(Of WallPerimeter), ByRef THETArad As Double, ByRef DS() As DesignSection, ByRef iOFF As Integer, ByRef tempSP As Double, ByRef MyNode0 As NODE, ByRef P3 As Project3D_Deep) As List(Of NODE)
            Dim MyString As String
            GetEndNodes = New List(Of NODE)
            Dim EN(2) As NODE
            Dim FREEANGLE As Double
            Dim iWP As Integer

            ' An end bracing line takes precedence; both returned points are then its real
            ' coordinates at station X_END.X.
            If UseNode2() Then
                If ConnectToBracingLineEND() Then
                    Dim br = GetBracingLineByTag(ConnectBracingLineTagEND, WP)
                    If br IsNot Nothing Then
                        EN(2) = br.FindRealNodeCoordinates(X_END.X, True)
                        EN(1) = EN(2)
                        GoTo skip
                    End If
                End If
                ' The far end sits at node N2. The free-length end is placed Lfix back from it in
                ' plan, scaled by the cosine of angleZ, and its Z is interpolated linearly along
                ' the 3D head-to-end distance. For example, a head at Z 0, an end at Z −10, Len 20
                ' and Lfix 6 give −10 + 10·0.3 = −7.
                If UseWale2() = False Then
                    FREEANGLE = Me.angleZ
                    Dim insert As Integer = N2
                    EN(2).X = NN(insert).X
                    EN(2).Y = NN(insert).Y
                    EN(2).Z = NN(insert).Z
                    Dim Len As Double = Node_Distance(MyNode0, EN(2))
                    THETArad = FindAnglefromX(MyNode0.X, MyNode0.Y, EN(2).X, EN(2).Y)
                    EN(1).X = EN(2).X + Cos(FREEANGLE * PI / 180) * Lfix * Cos(THETArad)
                    EN(1).Y = EN(2).Y + Cos(FREEANGLE * PI / 180) * Lfix * Sin(THETArad)
                    EN(1).Z = EN(2).Z + (MyNode0.Z - EN(2).Z) * Lfix / Len
                Else
                    Dim insert As Integer
                    Dim myTotalLength As Double
                    Dim N_START As Integer = WS(WS_Index2).GetStartNodeIndex(WP)
                    Dim N_END As Integer = WS(WS_Index2).GetEndNodeIndex(WP)
                    Dim ELS = WS(WS_Index2).GetStartEndNodes(NN, P3.NODES_VAR, WP)

                    Dim NN_YES As Integer
                    If N1 = N_START Then
                        insert = N_START
                        iWP = N_END
                        EN(2).X = ELS(0).X
                        EN(2).Y = ELS(0).Y
                    Else
                        insert = N_END
                        NN_YES = N_START
                        EN(2).X = ELS(1).X
                        EN(2).Y = ELS(1).Y
                    End If
                    EN(2).Z = WS(WS_Index2).Z
                    THETArad = FindAnglefromX(NN(iWP).X, NN(N1).Y, EN(2).X, EN(2).Y)
                    EN(2).X += (Xoff2 + iOFF * tempSP) * Cos(THETArad)
                    EN(2).Y += (Xoff2 + iOFF * tempSP) * Sin(THETArad)
                    EN(1).X = EN(2).X
                    EN(1).Y = EN(2).Y
                    EN(1).Z = WS(WS_Index2).Z
                End If
            Else

                If AutoAngle Then
                    ' A wale start sets the axis a quarter turn from the wale line (its N2 to N1
                    ' nodes) plus angleB. The free angle comes from a type 0 support, or angleZ
                    ' otherwise. Unlike GetStartNode, this writes the design-section index into
                    ' the field N2.
                    If UseWale1() = True Then
                        Dim IsVAR As Boolean
                        Dim N1 As Integer = WS(WS_Index1).N1
                        Dim N2 As Integer = WS(WS_Index1).N2
                        THETArad = FindAnglefromX(NN(N2).X, NN(N2).Y, NN(N1).X, NN(N1).Y)
                        THETArad += Math.PI / 2 'rendi parallelo alla staffa
                        THETArad += angleB * PI / 180

                        Dim iSP As Integer = WS(WS_Index1).SP_Index
                        Dim mWP As Integer = WS(WS_Index1).WP_Index
                        Me.N2 = WP(mWP).DS_Index
                        Dim SP_Index As Integer = WS(WS_Index1).SP_Index
                        If SP_Index >= 0 AndAlso DS(Me.N2).Supports(SP_Index).Type = 0 Then
                            FREEANGLE = DS(Me.N2).Supports(SP_Index).Angle
                        Else
                            FREEANGLE = Me.angleZ
                        End If
                        ' Depth grows by sine times length. At 15° with Lfree 10 and Lfix 6, the
                        ' free end lies 9.66 out and 2.59 down, and the far end 15.45 out and 4.14
                        ' down.
                        EN(1).X = MyNode0.X + Cos(FREEANGLE * PI / 180) * Lfree * Cos(THETArad)
                        EN(1).Y = MyNode0.Y + Cos(FREEANGLE * PI / 180) * Lfree * Sin(THETArad)
                        EN(1).Z = MyNode0.Z - Sin(FREEANGLE * PI / 180) * Lfree
                        EN(2).X = MyNode0.X + Cos(FREEANGLE * PI / 180) * (Lfree + Lfix) * Cos(THETArad)
                        EN(2).Y = MyNode0.Y + Cos(FREEANGLE * PI / 180) * (Lfree + Lfix) * Sin(THETArad)
                        EN(2).Z = MyNode0.Z - Sin(FREEANGLE * PI / 180) * (Lfree + Lfix)
                    Else
                        ' A bracing-line start sets the axis a quarter turn from br.AngleFromX(0)
                        ' plus angleB, with angleZ as the free angle. A missing line exits with an
                        ' empty list. An AutoAngle anchor whose start is a plain node reaches
                        ' neither branch, and both points keep default coordinates.
                        If ConnectToBracingLineStart() Then
                            Dim br = GetBracingLineByTag(ConnectBracingLineTagStart, WP)
                            If br Is Nothing Then Exit Function
                            THETArad = br.AngleFromX(0)
                            THETArad += PI / 2 'rendi parallelo alla staffa
                            THETArad += angleB * PI / 180
                            FREEANGLE = Me.angleZ
                            EN(1).X = MyNode0.X + Cos(FREEANGLE * PI / 180) * Lfree * Cos(THETArad)
                            EN(1).Y = MyNode0.Y + Cos(FREEANGLE * PI / 180) * Lfree * Sin(THETArad)
                            EN(1).Z = MyNode0.Z - Sin(FREEANGLE * PI / 180) * Lfree
                            EN(2).X = MyNode0.X + Cos(FREEANGLE * PI / 180) * (Lfree + Lfix) * Cos(THETArad)
                            EN(2).Y = MyNode0.Y + Cos(FREEANGLE * PI / 180) * (Lfree + Lfix) * Sin(THETArad)
                            EN(2).Z = MyNode0.Z - Sin(FREEANGLE * PI / 180) * (Lfree + Lfix)
                        End If
                    End If


                Else 'USER SPECIFIED ANGLES

                    ' Without AutoAngle, angleB is an absolute plan bearing in degrees,
                    ' independent of the wall or wale direction.
                    EN(1).X = MyNode0.X + Cos(angleZ * PI / 180) * Lfree * Cos(angleB * PI / 180)
                    EN(1).Y = MyNode0.Y + Cos(angleZ * PI / 180) * Lfree * Sin(angleB * PI / 180)
                    EN(1).Z = MyNode0.Z - Sin(angleZ * PI / 180) * Lfree
                    EN(2).X = MyNode0.X + Cos(angleZ * PI / 180) * (Lfree + Lfix) * Cos(angleB * PI / 180)
                    EN(2).Y = MyNode0.Y + Cos(angleZ * PI / 180) * (Lfree + Lfix) * Sin(angleB * PI / 180)
                    EN(2).Z = MyNode0.Z - Sin(angleZ * PI / 180) * (Lfree + Lfix)

                End If

            End If
skip:
            ' The end bracing-line branch jumps straight here with EN(1) equal to EN(2).
            GetEndNodes.Add(EN(1))
            GetEndNodes.Add(EN(2))
        End Function

        ''' <summary>
        ''' Searches every perimeter and segment in order and returns the first bracing line whose
        ''' tag matches ignoring case. Returns Nothing when none matches or the lists are empty.
        ''' </summary>
        Public Function GetBracingLineByTag(ByRef valTAG As String, ByRef WP As List(Of WallPerimeter)) As BracingLine3D
            GetBracingLineByTag = Nothing
            Dim iP, [iS], iBr As Integer
            If WP.Count > 0 Then
                For iP = 0 To WP.Count - 1
                    If WP(iP).SEGS.Count > 0 Then
                        For [iS] = 0 To WP(iP).SEGS.Count - 1
                            If WP(iP).SEGS([iS]).BracingLines.Count > 0 Then
                                For iBr = 0 To WP(iP).SEGS([iS]).BracingLines.Count - 1
                                    If valTAG.ToUpper = WP(iP).SEGS([iS]).BracingLines(iBr).Tag.ToUpper Then
                                        Return WP(iP).SEGS([iS]).BracingLines(iBr)
                                    End If
                                Next
                            End If
                        Next
                    End If
                Next
            End If
        End Function
        ''' <summary>
        ''' Recomputes geometry with iOFF 0 and copies the head's Z into X_START. For a node end it
        ''' copies the free-length end's Z, gL(1), into X_END.
        ''' </summary>
        Sub ResetElevations(ByRef p3 As Project3D_Deep)
            Dim gL = GetStartEndNodes(p3.DesignSections, p3.NODES, 0, p3.WaleSegments, p3.WallPerimeters, True, p3)
            Me.X_START.Z = gL(0).Z
            If UseNode2() Then Me.X_END.Z = gL(1).Z
        End Sub
        ''' <summary>
        ''' The bracing line's elevation is evaluated at the stored station X; IsRelative is passed
        ''' through unchanged.
        ''' </summary>
        Public Sub SetStartElevationFromBracingLine(ByRef B As BracingLine3D, Optional ByVal IsRelative As Boolean = True)
            Me.X_START.Z = B.GetElevationAtL(Me.X_START.X, IsRelative)
        End Sub
        Public Sub SetEndElevationFromBracingLine(ByRef B As BracingLine3D, Optional ByVal IsRelative As Boolean = True)
            Me.X_END.Z = B.GetElevationAtL(Me.X_END.X, IsRelative)
        End Sub
        ''' <summary>
        ''' Takes the elevation directly from the start wale segment; the end version reads
        ''' WS_Index2.
        ''' </summary>
        Public Sub SetStartElevationFromWaleSeg(ByRef P3 As Project3D_Deep)
            Me.X_START.Z = P3.WaleSegments(WS_Index1).Z
        End Sub
        Public Sub SetEndElevationFromWaleSeg(ByRef P3 As Project3D_Deep)
            Me.X_END.Z = P3.WaleSegments(WS_Index2).Z
        End Sub

        ''' <summary>
        ''' Wraps the list in one GENNAME element carrying ID. Each anchor becomes an "Anchor3D"
        ''' child whose ID is its list position: 0, 1, 2 and so on.
        ''' </summary>
        Public Shared Sub WriteXMLlist(ByRef wn As XmlWriter, ByRef GENNAME As String, ByRef ID As String, ByRef L As List(Of Anchor3D))
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", ID)

            Dim iA As Integer = -1
            For Each A In L
                iA += 1
                A.WriteToXML(wn, "Anchor3D", iA)
            Next

            wn.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Clears the list, then appends one anchor per "Anchor3D" child and ignores other
        ''' children. Anchors come from the parameterless constructor, so IsActive exists only when
        ''' the XML has an IsActive element.
        ''' </summary>
        Public Shared Sub ReadXMLlist(ByRef wn As XmlNodeList, ByRef L As List(Of Anchor3D))
            L.Clear()
            Dim InnerLoop As Boolean
            For Each node As XmlNode In wn
                Dim NOMENODO As String = node.LocalName
                Select Case NOMENODO
                    Case "Anchor3D"
                        Dim A As New Anchor3D
                        A.ReadXML(node.ChildNodes)
                        L.Add(A)
                End Select
            Next
        End Sub
        ''' <summary>
        ''' Numbers are written with CStr and read back with CDbl/CInt, both culture-sensitive, so a
        ''' file reads back reliably under the same regional settings. MySupport is written only
        ''' when present.
        ''' </summary>
        Public Sub WriteToXML(ByRef wn As XmlWriter, ByRef GENNAME As String, ByRef ID As String)
            wn.WriteStartElement(GENNAME)
            wn.WriteAttributeString("ID", ID)

            wn.WriteElementString("Name", Name)
            wn.WriteElementString("N1", CStr(Me.N1))
            wn.WriteElementString("ConnectAtStartType", CStr(ConnectedAtStartType))
            wn.WriteElementString("ConnectAtEndType", CStr(ConnectedAtEndType))
            wn.WriteElementString("WS_Index1", CStr(Me.WS_Index1))
            wn.WriteElementString("Xoff1", CStr(Me.Xoff1))
            wn.WriteElementString("Xoff2", CStr(Me.Xoff2))
            wn.WriteElementString("AutoAngle", CStr(Me.AutoAngle)) 'PROJ3D 
            wn.WriteElementString("AutoGEN", CStr(Me.AutoGEN))
            wn.WriteElementString("N2", CStr(Me.N2))
            wn.WriteElementString("Lfree", CStr(Me.Lfree))
            wn.WriteElementString("Lfix", CStr(Me.Lfix))
            wn.WriteElementString("angleZ", CStr(Me.angleZ))
            wn.WriteElementString("angleB", CStr(Me.angleB))
            wn.WriteElementString("TB_Index", CStr(Me.TB_Index))
            wn.WriteElementString("WS_Index2", CStr(Me.WS_Index2))
            wn.WriteElementString("UserActive", CStr(Me.UserActive)) 'PROJ3D 
            WriteBooleanArrayToXM(wn, "IsActive", IsActive, "Array") 'PROJ3D SUPPORT
            If MySupport IsNot Nothing Then MySupport.WriteToXML(wn, "MySupport", "MySupport") 'PROJ3D SUPPORT
            ' Alongside the type code, the derived bracing-line flags are written as True/False.
            ' ReadXML converts them back to connection types.
            wn.WriteElementString("ConnectToBracingLineStart", ConnectToBracingLineStart)
            wn.WriteElementString("ConnectBracingLineTagStart", ConnectBracingLineTagStart)
            WriteNode3ToXML(wn, X_START, "X_START", "node3")
            wn.WriteElementString("ConnectToBracingLineEND", ConnectToBracingLineEND)
            wn.WriteElementString("ConnectBracingLineTagEND", ConnectBracingLineTagEND)
            WriteNode3ToXML(wn, X_END, "X_END", "node3")
            wn.WriteElementString("Tag", Tag)
            WriteNode3DarrayToXML(wn, DrawNodes, "DrawNodes", "array")
            wn.WriteElementString("AttachToWallItem", AttachToWallItem)
            wn.WriteElementString("AttachToWallItemTag", AttachToWallItemTag)
            wn.WriteElementString("AttachStartPlateTag", AttachStartPlateTag)
            wn.WriteElementString("TimeLineActiveState", TimeLineActiveState)
            wn.WriteEndElement()
        End Sub
        ''' <summary>
        ''' Reads child elements by name in any order and ignores unknown ones. Legacy boolean
        ''' elements are gathered into locals and applied after the loop, so they override the
        ''' stored type codes.
        ''' </summary>
        Public Sub ReadXML(ByRef wn As XmlNodeList)
            Dim InnerLoop As Boolean
            Dim ConnectToAnchor3D As Boolean
            Dim FromWaleStartAngle As Boolean
            Dim FromWaleEndAngle As Boolean
            Dim ConnectToBraceLineStart As Boolean
            Dim ConnectToBraceLineEND As Boolean

            For Each node As XmlNode In wn
                Dim NOMENODO As String = node.LocalName
                Select Case NOMENODO
                    Case "Name"
                        Name = node.InnerText
                    Case "ConnectAtStartType"
                        ConnectedAtStartType = CInt(node.InnerText)
                    Case "ConnectAtEndType"
                        ConnectedAtEndType = CInt(node.InnerText)
                    Case "UseWale1"
                        FromWaleStartAngle = CBool(node.InnerText)
                    Case "N1"
                        Me.N1 = CInt(node.InnerText)
                    Case "WS_Index1"
                        Me.WS_Index1 = CInt(node.InnerText)
                    Case "Xoff1"
                        Me.Xoff1 = CDbl(node.InnerText)
                    Case "Xoff2"
                        Me.Xoff2 = CDbl(node.InnerText)
                    Case "AutoAngle"
                        Me.AutoAngle = CBool(node.InnerText) 'PROJ3D
                    Case "AutoGEN"
                        Me.AutoGEN = CBool(node.InnerText)
                    Case "UseNode2"
                        ConnectToAnchor3D = CBool(node.InnerText)
                    Case "N2"
                        Me.N2 = CInt(node.InnerText)
                    Case "Lfree"
                        Me.Lfree = CDbl(node.InnerText)
                    Case "Lfix"
                        Me.Lfix = CDbl(node.InnerText)
                    Case "angleZ"
                        Me.angleZ = CDbl(node.InnerText)
                    Case "angleB"
                        Me.angleB = CDbl(node.InnerText)
                    Case "TB_Index"
                        Me.TB_Index = CInt(node.InnerText)
                    Case "WS_Index2"
                        Me.WS_Index2 = CInt(node.InnerText)
                    Case "UseWale2"
                        FromWaleEndAngle = CBool(node.InnerText)
                    Case "UserActive"
                        Me.UserActive = CBool(node.InnerText) 'PROJ3D
                    Case "IsActive"
                        ReadBooleanArrayFromXML(node, IsActive) 'PROJ3D
                    Case "MySupport"
                        ' Any existing support is replaced before reading, so results come only
                        ' from the file.
                        MySupport = New Support 'ALWAYS CREATE SINCE TIEBACKS HAVE 2 OR3 SUPPORTS !!!! PROV3D
                        MySupport.ReadXML(node.ChildNodes)
                    Case "ConnectToBracingLineStart"
                        ConnectToBraceLineStart = CBool(node.InnerText)
                    Case "ConnectBracingLineTagStart"
                        ConnectBracingLineTagStart = node.InnerText
                    Case "X_START"
                        ReadNodeFromXML(node, X_START)
                    Case "ConnectToBracingLineEND"
                        ConnectToBraceLineEND = CBool(node.InnerText)
                    Case "ConnectBracingLineTagEND"
                        ConnectBracingLineTagEND = node.InnerText
                    Case "X_END"
                        ReadNodeFromXML(node, X_END)
                    Case "Tag"
                        Tag = node.InnerText
                    Case "DrawNodes"
                        ReadNode3DarrayFromXML(node, DrawNodes)
                    Case "AttachToWallItem"
                        AttachToWallItem = CBool(node.InnerText)
                    Case "AttachToWallItemTag"
                        AttachToWallItemTag = node.InnerText
                    Case "AttachStartPlateTag"
                        AttachStartPlateTag = node.InnerText
                    Case "TimeLineActiveState"
                        TimeLineActiveState = CInt(node.InnerText)
                End Select
            Next
            ' The order of these assignments sets precedence. At the start, a bracing line wins
            ' over a wale. At the end, a bracing line wins over a node, which wins over a wale.
            ' For example, UseWale2 True plus ConnectToBracingLineEND True gives end type 3.
            If FromWaleStartAngle Then ConnectedAtStartType = ConnectionType_Wale
            If ConnectToBraceLineStart Then ConnectedAtStartType = ConnectionType_BracingLine
            If FromWaleEndAngle Then ConnectedAtEndType = ConnectionType_Wale
            If ConnectToAnchor3D Then ConnectedAtEndType = ConnectionType_NODE
            If ConnectToBraceLineEND Then ConnectedAtEndType = ConnectionType_BracingLine
        End Sub
        ''' <summary>
        ''' The first line has 17 DIVS-separated fields ending with Xoff2. It is followed by
        ''' UserActive, the IsActive upper bound (−1 when unallocated), and one flag per line. The
        ''' three flags are written in the order UseNode2, UseWale1, UseWale2. As a side effect,
        ''' empty tags are replaced in the object with " " or "-1".
        ''' </summary>
        Public Overloads Function ToString(ByRef DIVS As String, ByRef MyVER As Double) As String
            Dim iST As Integer
            Dim nST As Integer
            ToString &= Name & DIVS & CStr(TB_Index) & DIVS & CStr(angleB) & DIVS & CStr(angleZ) & DIVS & CStr(AutoAngle) & DIVS & CStr(AutoGEN) & DIVS 'PROJ3D 
            ToString &= CStr(N1) & DIVS & CStr(N2) & DIVS & CStr(Lfix) & DIVS & CStr(Lfree) & DIVS
            ToString &= CStr(UseNode2) & DIVS & CStr(UseWale1) & DIVS & CStr(UseWale2) & DIVS & CStr(WS_Index1) & DIVS & CStr(WS_Index2) & DIVS & CStr(Xoff1) & DIVS & CStr(Xoff2) & vbCrLf
            ToString &= CStr(UserActive) & vbCrLf
            Try
                nST = IsActive.GetUpperBound(0)
            Catch
                nST = -1
            End Try
            ToString &= CStr(nST) & vbCrLf
            If nST >= 0 Then
                For iST = 0 To nST
                    ToString &= CStr(IsActive(iST)) & vbCrLf
                Next
            End If
            ' Each block is appended only when MyVER reaches its gate, so FromString must be given
            ' the same version. For example, MyVER 17.20 writes the bracing-line and tag blocks
            ' but not the wall-item or plate blocks.
            If MyVER >= 17.13 Then
                ToString &= CStr(ConnectToBracingLineStart) & vbCrLf
                If Me.ConnectBracingLineTagStart = "" Then Me.ConnectBracingLineTagStart = " "
                ToString &= Me.ConnectBracingLineTagStart & vbCrLf
                ToString &= MOD_Draw2DPlan.D3_NodeToString(X_START, DIVS)
                ToString &= CStr(ConnectToBracingLineEND) & vbCrLf
                If Me.ConnectBracingLineTagEND = "" Then Me.ConnectBracingLineTagEND = " "
                ToString &= Me.ConnectBracingLineTagEND & vbCrLf
                ToString &= MOD_Draw2DPlan.D3_NodeToString(X_END, DIVS)
            End If
            If MyVER >= 17.15 Then
                If Tag = "" Then Tag = " "
                ToString &= Tag & vbCrLf
            End If
            If MyVER >= 17.26 Then
                ToString &= CStr(Me.AttachToWallItem) & vbCrLf
                ' An empty wall-item tag is written as "-", which FromString maps back to empty.
                If Me.AttachToWallItemTag = "" Then ToString &= "-" & vbCrLf Else ToString &= Me.AttachToWallItemTag & vbCrLf
            End If
            If MyVER >= 18.16 Then
                If AttachStartPlateTag = "" Then AttachStartPlateTag = "-1"
                ToString &= AttachStartPlateTag & vbCrLf
            End If
        End Function
        ''' <summary>
        ''' Parses one record starting at index n and advances n past what it consumed, so the
        ''' caller can continue with the next record. Each delimited token advances by its length +
        ''' 1 and each line by its length + 2, which assumes a one-character DIVS and vbCrLf line
        ''' endings.
        ''' </summary>
        Public Overloads Sub FromString(ByRef S As String, ByRef n As Integer, ByRef DIVS As String, ByRef myVer As Double)
            Dim i As Integer
            Dim nst As Integer
            Dim ik As Integer = S.IndexOf(DIVS, n)
            Dim SS As String = S.Substring(n, ik - n)
            Name = SS
            n += SS.Length + 1
            ik = S.IndexOf(DIVS, n)
            SS = S.Substring(n, ik - n)
            TB_Index = CInt(SS)
            n += SS.Length + 1
            ik = S.IndexOf(DIVS, n)
            SS = S.Substring(n, ik - n)
            angleB = CDbl(SS)
            n += SS.Length + 1
            ik = S.IndexOf(DIVS, n)
            SS = S.Substring(n, ik - n)
            angleZ = CDbl(SS)
            n += SS.Length + 1
            ik = S.IndexOf(DIVS, n) 'PROJ3D
            SS = S.Substring(n, ik - n)
            AutoAngle = CBool(SS)
            n += SS.Length + 1
            ik = S.IndexOf(DIVS, n)
            SS = S.Substring(n, ik - n)
            AutoGEN = CBool(SS)
            n += SS.Length + 1
            ik = S.IndexOf(DIVS, n)
            SS = S.Substring(n, ik - n)
            N1 = CInt(SS)
            n += SS.Length + 1
            ik = S.IndexOf(DIVS, n)
            SS = S.Substring(n, ik - n)
            N2 = CInt(SS)
            n += SS.Length + 1
            ik = S.IndexOf(DIVS, n)
            SS = S.Substring(n, ik - n)
            Lfix = CDbl(SS)
            n += SS.Length + 1
            ik = S.IndexOf(DIVS, n)
            SS = S.Substring(n, ik - n)
            Lfree = CDbl(SS)
            n += SS.Length + 1
            ik = S.IndexOf(DIVS, n)
            SS = S.Substring(n, ik - n)
            Dim NewUse2 As Boolean = CBool(SS)
            n += SS.Length + 1
            ' The three flags mirror ToString's order: the first marks a node end, the second a
            ' wale start, and the third a wale end.
            If NewUse2 Then ConnectedAtEndType = ConnectionType_NODE
            ik = S.IndexOf(DIVS, n)
            SS = S.Substring(n, ik - n)
            Dim NewWale2 As Boolean = CBool(SS)
            n += SS.Length + 1
            If NewWale2 Then ConnectedAtStartType = ConnectionType_Wale
            ik = S.IndexOf(DIVS, n)
            SS = S.Substring(n, ik - n)
            Dim NewWale1 As Boolean = CBool(SS)
            n += SS.Length + 1
            If NewWale1 Then ConnectedAtEndType = ConnectionType_Wale
            ik = S.IndexOf(DIVS, n)
            SS = S.Substring(n, ik - n)
            WS_Index1 = CInt(SS)
            n += SS.Length + 1
            ik = S.IndexOf(DIVS, n)
            SS = S.Substring(n, ik - n)
            WS_Index2 = CInt(SS)
            n += SS.Length + 1
            ik = S.IndexOf(DIVS, n)
            SS = S.Substring(n, ik - n)
            Xoff1 = CDbl(SS)
            n += SS.Length + 1
            ik = S.IndexOf(vbCrLf, n)
            SS = S.Substring(n, ik - n)
            Xoff2 = CDbl(SS)
            n += SS.Length + 2
            ik = S.IndexOf(vbCrLf, n)
            SS = S.Substring(n, ik - n)
            UserActive = CBool(SS) 'PROJ3D
            n += SS.Length + 2
            ik = S.IndexOf(vbCrLf, n)
            SS = S.Substring(n, ik - n)
            nst = CInt(SS)
            n += SS.Length + 2
            ' A stored upper bound of −1 (IsActive was unallocated when written) becomes a
            ' single-stage array.
            If nst >= 0 Then
                ReDim IsActive(nst)
                For i = 0 To nst
                    ik = S.IndexOf(vbCrLf, n)
                    SS = S.Substring(n, ik - n)
                    IsActive(i) = CBool(SS)
                    n += SS.Length + 2
                Next
            Else
                ReDim IsActive(0)
            End If
            Dim OptConnetbrL As Boolean
            Dim OptConnetbrE As Boolean
            ' These blocks are read only for versions that wrote them. The bracing-line flags
            ' override connection types set by the earlier flags.
            If myVer >= 17.13 Then
                OptConnetbrL = CBool(GetTextToCharNew(S, n, vbCr))
                Me.ConnectBracingLineTagStart = GetTextToCharNew(S, n, vbCr)
                MOD_Draw2DPlan.D3_StringToNode(S, n, X_START, DIVS)
                If OptConnetbrL Then ConnectedAtStartType = ConnectionType_BracingLine
                OptConnetbrE = CBool(GetTextToCharNew(S, n, vbCr))
                Me.ConnectBracingLineTagEND = GetTextToCharNew(S, n, vbCr)
                If OptConnetbrE Then ConnectedAtEndType = ConnectionType_BracingLine
                MOD_Draw2DPlan.D3_StringToNode(S, n, X_END, DIVS)
            End If
            If myVer >= 17.15 Then
                Me.Tag = GetTextToCharNew(S, n, vbCr)
            Else
                ' Records before this version carry no tag, so a fresh one is generated from
                ' Project3D.CounterNextAnchor3D.
                SetTag(Project3D.CounterNextAnchor3D)
            End If
            If myVer >= 17.26 Then
                Me.AttachToWallItem = CBool(GetTextToCharNew(S, n, vbCr))
                Me.AttachToWallItemTag = GetTextToCharNew(S, n, vbCr)
                If Me.AttachToWallItemTag = "-" Then Me.AttachToWallItemTag = ""
            Else
                Me.AttachToWallItem = False
                Me.AttachToWallItemTag = ""
            End If
            If myVer >= 18.16 Then
                AttachStartPlateTag = GetTextToCharNew(S, n, vbCr)
            Else
                AttachStartPlateTag = "-1"
            End If
            If UseWale1() Then ConnectedAtStartType = ConnectionType_Wale
        End Sub
        ''' <summary>
        ''' Copies connections, geometry, tags and activation into A2. UserActive, MySupport,
        ''' DrawNodes and DetectPath are not copied. The tag is copied only with OptCopyTag. An
        ''' empty source tag is first replaced with " " on the source itself.
        ''' </summary>
        Public Sub CopyTo(ByRef A2 As Anchor3D, ByVal OptCopyTag As Boolean)
            Dim i As Integer
            Dim nST As Integer
            Try
                nST = IsActive.GetUpperBound(0)
            Catch
                nST = -1
            End Try
            If Me.Tag = "" Then Me.Tag = " "
            If OptCopyTag Then A2.Tag = Tag
            ' The target's IsActive is resized to the source's length and every entry overwritten.
            ' An unallocated source leaves the target's array Nothing.
            If nST >= 0 Then
                ReDim Preserve A2.IsActive(nST)
                For i = 0 To nST
                    A2.IsActive(i) = IsActive(i)
                Next
            Else
                Try
                    A2.IsActive = Nothing
                Catch
                End Try
            End If
            A2.Name = Name
            A2.ConnectedAtStartType = Me.ConnectedAtStartType
            A2.ConnectedAtEndType = Me.ConnectedAtEndType
            A2.N1 = Me.N1
            A2.WS_Index1 = WS_Index1
            A2.Xoff1 = Xoff1
            A2.Xoff2 = Xoff2
            A2.AutoAngle = Me.AutoAngle 'PROJ3D
            A2.AutoGEN = Me.AutoGEN
            A2.N2 = Me.N2
            A2.Lfree = Me.Lfree
            A2.Lfix = Me.Lfix
            A2.angleZ = Me.angleZ
            A2.angleB = Me.angleB
            A2.TB_Index = Me.TB_Index
            A2.WS_Index2 = Me.WS_Index2
            A2.ConnectBracingLineTagEND = Me.ConnectBracingLineTagEND
            A2.ConnectBracingLineTagStart = Me.ConnectBracingLineTagStart
            Copy_Node3D(Me.X_START, A2.X_START)
            Copy_Node3D(Me.X_END, A2.X_END)

            A2.AttachToWallItem = Me.AttachToWallItem
            A2.AttachToWallItemTag = Me.AttachToWallItemTag
            A2.AttachStartPlateTag = Me.AttachStartPlateTag
            A2.TimeLineActiveState = Me.TimeLineActiveState
        End Sub

        ''' <summary>
        ''' Returns False when the anchor's references are found in the index maps, and True
        ''' otherwise, including when a map is Nothing and GetUpperBound throws. The start is
        ''' checked first: N1 in iOriginal for a node start, or in iWaleOriginal for a wale start.
        ''' The end is checked only if the start was found. For example, iOriginal {4,7,9}, N1 7 and
        ''' a node end with N2 5 give True.
        ''' </summary>
        Public Function Examine_Anchor3D(ByRef NN() As NODE, ByRef NV() As NODE_VAR, ByRef iOriginal() As Integer, ByRef iOriginalV() As Integer, ByRef iWallPerOriginal() As Integer, ByRef iWaleOriginal() As Integer) As Boolean
            Examine_Anchor3D = True
            Dim i As Integer
            Dim n As Integer
            Dim nNV As Integer
            Try
                n = NN.GetUpperBound(0)
            Catch
            End Try
            Try
                nNV = NV.GetUpperBound(0)
            Catch
            End Try
            Dim CHECK As Boolean
            If UseWale1() = False Then
                Try
                    For i = 0 To iOriginal.GetUpperBound(0)
                        If iOriginal(i) = N1 Then
                            N1 = iOriginal(i)
                            Examine_Anchor3D = False
                            Exit For
                        End If
                    Next
                Catch
                    Examine_Anchor3D = True
                End Try
            Else

                Try
                    For i = 0 To iWaleOriginal.GetUpperBound(0)
                        If iWaleOriginal(i) = N1 Then
                            WS_Index1 = iWaleOriginal(i)
                            Examine_Anchor3D = False
                            Exit For
                        End If
                    Next
                Catch
                    Examine_Anchor3D = True
                End Try


            End If
            If examine_Anchor3D = False Then
                ' Ends that are not plain nodes need no check, so the False from the start check
                ' stands.
                If UseNode2() = False Then

                ElseIf UseWale2() = False Then
                    Try
                        Examine_Anchor3D = True
                        For i = 0 To iOriginal.GetUpperBound(0)
                            If iOriginal(i) = N2 Then
                                N2 = iOriginal(i)
                                Examine_Anchor3D = False
                                Exit For
                            End If
                        Next
                    Catch
                        Examine_Anchor3D = True
                    End Try
                Else

                    Try
                        Examine_Anchor3D = True
                        For i = 0 To iWaleOriginal.GetUpperBound(0)
                            If iWaleOriginal(i) = N2 Then
                                WS_Index2 = iWaleOriginal(i)
                                Examine_Anchor3D = False
                                Exit For
                            End If
                        Next
                    Catch
                        Examine_Anchor3D = True
                    End Try


                End If
            End If
        End Function

        ''' <summary>
        ''' Appends a new tagged anchor, copies this anchor into it without the tag, and reallocates
        ''' its IsActive to nST+1 cleared flags. It then activates stages iST through nST and names
        ''' it by position. For example, a list of 3 gains "Anchor 4".
        ''' </summary>
        Public Sub Add_NewAnchor3D(ByRef S As List(Of Anchor3D), ByRef iST As Integer, nST As Integer, ByRef P3 As Project3D_Deep) 'PROj3D nST
            Dim MyCount As Integer = -1
            S.Add(New Anchor3D(True, P3))
            MyCount = S.Count - 1
            CopyTo(S.Item(MyCount), False)
            ReDim S(MyCount).IsActive(nST) 'PROJ3D
            For i = iST To nST
                S(MyCount).IsActive(i) = True
            Next
            S.Item(MyCount).Name = "Anchor " & CStr(MyCount + 1)

        End Sub
        ''' <summary>
        ''' Each stage's force becomes the larger magnitude of the start and end forces. For
        ''' example, FxST −120 and FxEND 95 give 120.
        ''' </summary>
        Sub Pass_Fx_AndMaxMinVals()
            Dim nST As Integer = IsActive.GetUpperBound(0)
            For i = 0 To nST
                MySupport.Fx(i) = Math.Max(Math.Abs(MySupport.FxST(i)), Math.Abs(MySupport.FxEND(i))) 'PROJ3D SUPPORT
            Next
        End Sub
        ''' <summary>
        ''' Starts from 0, so only positive forces raise the result. If Fx is unallocated, the error
        ''' handler returns 0.
        ''' </summary>
        Public Overloads Function Return_MaxFX() As Double
            On Error GoTo skip
            For i = 0 To MySupport.Fx.GetUpperBound(0)
                Return_MaxFX = Math.Max(Return_MaxFX, MySupport.Fx(i))
            Next
skip:
        End Function

        ''' <summary>
        ''' Largest of the per-anchor maxima, and 0 for a Nothing or empty list.
        ''' </summary>
        Public Overloads Shared Function Return_MaxFX(ByRef S3 As List(Of Anchor3D)) As Double
            Dim i As Integer
            If S3 Is Nothing Then Exit Function
            For i = 0 To S3.Count - 1
                Return_MaxFX = Math.Max(Return_MaxFX, S3(i).Return_MaxFX())
            Next
        End Function

        ''' <summary>
        ''' With AutoAngle, returns the wale line direction (N2 to N1 nodes) turned back a quarter
        ''' turn plus angleB, in radians. Otherwise it returns angleB alone in radians. IsStartB
        ''' chooses the start or end wale.
        ''' </summary>
        Function MyAngle(ByRef NN() As NODE, ByRef WS As List(Of WaleSegment), ByRef IsStartB As Boolean) As Double
            Dim i As Integer
            i = WS_Index1
            If IsStartB = False Then i = WS_Index2
            MyAngle = FindAnglefromX(NN(WS(i).N2).X, NN(WS(i).N2).Y, NN(WS(i).N1).X, NN(WS(i).N1).Y)
            If AutoAngle Then
                MyAngle += -PI / 2
                MyAngle += angleB * PI / 180
            Else
                MyAngle = angleB * PI / 180
            End If
        End Function
        ''' <summary>
        ''' Multiplies every length by U.L, optionally rounding to U.rL decimals. For example, U.L
        ''' 3.2808 turns Lfix 10 into 32.808, which rounds to 32.81 with two decimals.
        ''' </summary>
        Public Sub ModifyUnits(ByRef U As UnitConversion, ByRef DoRound As Boolean)
            Lfix *= U.L
            Lfree *= U.L
            Xoff1 *= U.L
            Xoff2 *= U.L
            If DoRound Then
                Lfix = Math.Round(Lfix, U.rL)
                Lfree = Math.Round(Lfree, U.rL)
                Xoff1 = Math.Round(Xoff1, U.rL)
                Xoff2 = Math.Round(Xoff2, U.rL)
            End If
        End Sub
        ''' <summary>
        ''' Finds the wall perimeter and segment from the start bracing line's tag or from the start
        ''' wale. It then takes the segment's custom design section if set, or the perimeter's
        ''' otherwise. It runs the per-stage check for every IsActive stage and finally refreshes
        ''' the maxima.
        ''' </summary>
        Public Sub PerformStructuralChecks(ByRef MyIndex As Integer, ByRef P3 As Project3D_Deep)
            Dim DSi, WPi, SEGi, iSTART As Integer
            If ConnectToBracingLineStart() Then
                WPi = Project3D_Utilities.BracingLineUtilities.GetWallPerimeterAndSegByTag(ConnectBracingLineTagStart, SEGi, P3.WallPerimeters, iSTART)
            Else
                WPi = P3.WaleSegments(WS_Index1).WP_Index
                SEGi = P3.WaleSegments(WS_Index1).WS_Index
            End If
            If P3.WallPerimeters(WPi).SEGS(SEGi).UseCustomDS Then DSi = P3.WallPerimeters(WPi).SEGS(SEGi).DSindex Else DSi = P3.WallPerimeters(WPi).DS_Index
            Dim IsActiveEND As Integer = IsActive.GetUpperBound(0)
            For ist = 0 To IsActive.GetUpperBound(0)
                PerformStructuralChecks(ist, MyIndex, P3.WallPerimeters, P3.WaleSegments, P3.DesignSections(DSi), P3.Borings(P3.DesignSections(DSi).BoringIndex), P3.Soils, P3)
            Next
            Call SetMaxMinStressChecks()
        End Sub
        ''' <summary>
        ''' Copies the anchor's lengths, angle and head elevation into MySupport, builds the soil
        ''' code for the stage, and gathers factors. It then hands everything to
        ''' Support_New.PerformTiebackChecks. The head elevation comes from the start wale unless
        ''' the start is a bracing line, in which case X_START.Z is used.
        ''' </summary>
        Public Sub PerformStructuralChecks(ByRef MyN As Integer, ByRef MyIndex As Integer, ByRef WP As List(Of WallPerimeter), ByRef W3 As List(Of WaleSegment), ByRef DS As DesignSection, ByRef MyB As Boring, ByRef MySoils() As Soil, ByRef P3 As Project3D_Deep)
            Dim mREP As String = " "
            Dim MyString As String = " "
            Dim FS_UseWalls As String
            Dim ist As Integer
            Dim myRATIO As Double
            Dim ML As General_SoilCode
            Reset_SoilCode(ML)
            MySupport.Lfix = Lfix
            MySupport.Lfree = Lfree
            MySupport.Angle = Me.angleZ
            MySupport.X = DS.Staging(ist).MyWall.X
            If ConnectToBracingLineStart() = False Then
                MySupport.Z = W3(Me.WS_Index1).Z
            Else
                MySupport.Z = Me.X_START.Z
            End If
            MySupport.WallIndexEnd = -1
            ' The stage is clamped to DS.GetNumberOfStages, so later stages reuse the last one's
            ' soil profile.
            Dim iStage As Integer = Math.Min(MyN, DS.GetNumberOfStages)
            'GENERATE 1 STAGE SOIL PROFILE
            Call DS.Return_TempUserCode(iStage, DS.Return_CurrentUserSoilCode, ML)
            ' These defaults stand unless the stage uses soil codes or multiple codes.
            Dim FreeFac_A As Double = 1
            Dim FreeFac_F As Double = 1
            Dim FreeFac_R As Double = 1
            Dim GEOplane_UseWallFS As Boolean = False
            Dim FusLV As Double = 1.6
            Dim FusLP As Double = 1.2
            Dim RpR As Double = 1
            Dim RstR As Double = 1
            Dim RfR As Double = 1
            Dim FusLK As Double = 1

            FusLV = ConcreteCodes(DS.ConcCodeIndex).FS_Live
            FusLP = ConcreteCodes(DS.ConcCodeIndex).FS_Dead

            Dim FUSval As Double = 1
            Dim FS_UseWalls_YES As Boolean
            Dim tRCOMB_Piles, tRCOMB_Holes As Integer
            ' Either code mode takes its factors from ML's first entry. A non-positive wall factor
            ' falls back to 1.
            If DS.Staging(0).S(iStage).UseMultipleCodes Or DS.Staging(0).S(iStage).SoilCode_Use Then
                FreeFac_F = ML.S(0).F_ANCH_T
                FreeFac_R = ML.S(0).F_ANCH_P
                FusLV = ML.S(0).F_LV
                FusLP = ML.S(0).F_LP
                GEOplane_UseWallFS = True
                FS_UseWalls_YES = ML.S(0).UseWallFS
                FUSval = ML.S(0).F_Wall
                RfR = ML.S(0).F_Qskin
                If FUSval <= 0 Then FUSval = 1
            End If
            ' Any lookup failure is swallowed and leaves FusLK and RstR at 1. With both modes set,
            ' the multiple-codes values are assigned last and win.
            Try
                If DS.Staging(0).S(iStage).SoilCode_Use Then
                    FusLK = SoilCodes(DS.Staging(0).S(iStage).SoilCode_Index).PileR(2).GammaB(SoilCodes(DS.Staging(0).S(iStage).SoilCode_Index).S(DS.Staging(0).S(iStage).SoilCode_Case).RcombPiles)
                    RstR = SoilCodes(DS.Staging(0).S(iStage).SoilCode_Index).PileR(2).GammaST(SoilCodes(DS.Staging(0).S(iStage).SoilCode_Index).S(DS.Staging(0).S(iStage).SoilCode_Case).RcombPiles)
                End If
                If DS.Staging(0).S(iStage).UseMultipleCodes Then
                    FusLK = ML.PileR(2).GammaB(0)
                    RstR = ML.PileR(2).GammaST(0)
                End If
            Catch
            End Try
            Dim mySupport_new = New Support_New
            With mySupport_new
                .PerformTiebackChecks(MySupport, MyIndex, iStage, DS, RfR, ML, False, FreeFac_A, RstR, FusLK, DS.Staging(ist).MyWall, MySoils, MyB, DS.UseCustomLineMode, FS_UseWalls, mREP, MyString, P3)
            End With
        End Sub
        ''' <summary>
        ''' Stores the maximum of each stress ratio over all stages. The running values start at 0,
        ''' so all-negative ratios report 0.
        ''' </summary>
        Sub SetMaxMinStressChecks()
            Dim MaxCHECKUP, MaxSTR, MaxGEO As Double
            Dim iST As Integer
            For iST = 0 To IsActive.GetUpperBound(0)
                MaxCHECKUP = Math.Max(MySupport.StressCheck(iST), MaxCHECKUP)
                MaxSTR = Math.Max(MySupport.StressCheckSTR(iST), MaxSTR)
                MaxGEO = Math.Max(MySupport.StressCheckGEO(iST), MaxGEO)
            Next
            MySupport.StressCheckMax = MaxCHECKUP
            MySupport.StressCheckMaxSTR = MaxSTR
            MySupport.StressCheckMaxGEO = MaxGEO
        End Sub
        ''' <summary>
        ''' Returns the tieback's strand color unless result flag 25 is on and the 3D frame is
        ''' calculated. In that case it returns a stress color for the stage, clamped to the last
        ''' IsActive index. ReturnGEOcolor does the same with the fixed color and mode 2.
        ''' </summary>
        Function ReturnSTRcolor(ByRef MyN As Integer, ByRef TB As Tieback, ByRef MyDrawResults() As Boolean, ByRef Frame3DisCalculated As Boolean) As Color
            ReturnSTRcolor = TB.StrandColor
            If MyDrawResults(25) = True And Frame3DisCalculated Then
                Dim myST = Math.Min(MyN, IsActive.GetUpperBound(0))
                ReturnSTRcolor = MOD_DrawDeepEX2D.DrawDeepEX2D.SupportStressColor(MySupport, myST, 1, 0)
            End If
        End Function
        Function ReturnGEOcolor(ByRef MyN As Integer, ByRef TB As Tieback, ByRef MyDrawResults() As Boolean, ByRef Frame3DisCalculated As Boolean) As Color
            ReturnGEOcolor = TB.FixColor
            If MyDrawResults(25) = True And Frame3DisCalculated Then
                Dim myST = Math.Min(MyN, IsActive.GetUpperBound(0))
                ReturnGEOcolor = MOD_DrawDeepEX2D.DrawDeepEX2D.SupportStressColor(MySupport, myST, 2, 0)
            End If
        End Function
        ''' <summary>
        ''' Signed maximum that keeps any larger value already in Fx. For example, Fx 50, FxST −120
        ''' and FxEND 95 give 95, unlike the magnitude version above.
        ''' </summary>
        Sub PassMaxForces()
            Dim i As Integer
            For i = 0 To IsActive.GetUpperBound(0)
                MySupport.Fx(i) = Math.Max(MySupport.Fx(i), MySupport.FxST(i))
                MySupport.Fx(i) = Math.Max(MySupport.Fx(i), MySupport.FxEND(i))
            Next
        End Sub
        ''' <summary>
        ''' Text appears only when the frame is calculated, result flag 25 is on and Show_MinMax is
        ''' set.
        ''' </summary>
        Private Sub DrawStressCheck(ByRef g As Graphics, ByRef MyN As Integer, ByRef MyTheta As Double, ByRef MyX3 As Integer, ByRef MyY3 As Integer, ByRef MyDrawResults() As Boolean, ByRef Frame3DisCalculated As Boolean)
            If Frame3DisCalculated = False Then Exit Sub
            If MyDrawResults(25) = False Then Exit Sub

            If Show_MinMax = False Then Exit Sub
            Dim MyString As String
            MyString = Return_Stress_String(MyN, 0)
            RotateString(g, MyString, CInt(MyTheta), MyX3, MyY3, MyFontMedium)
        End Sub

        ''' <summary>
        ''' Mode 0 shows the given stage, 1 this anchor's maxima, and 2 the global maxima. Any other
        ''' mode returns just the "GEO= " and "STR= " labels.
        ''' </summary>
        Private Function Return_Stress_String(ByRef MyN As Integer, ByRef StressResultB As Integer) As String
            Dim MySt1 As String = "GEO= "
            Dim MySt2 As String = "STR= "
            Select Case StressResultB
                Case 0 'specific stage
                    MySt1 &= Math.Round(MySupport.StressCheckGEO(MyN), 3)
                    MySt2 &= Math.Round(MySupport.StressCheckSTR(MyN), 3)
                Case 1 'maxmin values
                    MySt1 &= Math.Round(MySupport.StressCheckMaxGEO, 3)
                    MySt2 &= Math.Round(MySupport.StressCheckMaxSTR, 3)
                Case 2 'GLOBAL maxmin values
                    MySt1 &= Math.Round(MySupport.StressCheckMaxGEOGlobal, 3)
                    MySt2 &= Math.Round(MySupport.StressCheckMaxSTRGlobal, 3)
            End Select
            Return MySt1 & vbCrLf & MySt2
        End Function

        ''' <summary>
        ''' Builds a 7-column table with one row per stage, plus two header rows when requested. For
        ''' example, nST 4 with headers gives rows 0 to 6. Inactive stages show "-" in every value
        ''' column.
        ''' </summary>
        Public Sub GenerateSummaryTable(ByRef S(,) As String, ByRef OptHeaderB As Boolean, ByRef MyI As ProjectInformation)
            Dim i, iST, nST, nR As Integer

            nST = IsActive.GetUpperBound(0)
            If OptHeaderB Then nR = 2
            ReDim S(6, nST + nR)


            If OptHeaderB Then
                i = 0
                S(0, i) = "Stage"
                S(1, i) = "Axial force"
                S(2, i) = "Cap. STR"
                S(3, i) = "Cap. GEO"
                S(4, i) = "RAT"
                S(5, i) = "RAT GEO"
                S(6, i) = "RAT STR"
                i = 1
                S(0, i) = "Name"
                S(1, i) = "(" & MyI.UnitF & ")"
                S(2, i) = "(" & MyI.UnitF & ")"
                S(3, i) = "(" & MyI.UnitF & ")"
                S(4, i) = "-"
                S(5, i) = "-"
                S(6, i) = "-"
            End If
            For iST = 0 To nST
                i = iST + nR
                S(0, i) = "Stage " & CStr(iST)
                If IsActive(iST) Then
                    S(1, i) = CStr(Math.Round(MySupport.Fx(iST), MyI.RoundF))
                    S(2, i) = CStr(Math.Round(MySupport.PallSTR(iST), MyI.RoundF))
                    S(3, i) = CStr(Math.Round(MySupport.PallGEO(iST), MyI.RoundF))
                    S(4, i) = CStr(Math.Round(MySupport.StressCheck(iST), 3))
                    S(5, i) = CStr(Math.Round(MySupport.StressCheckGEO(iST), 3))
                    S(6, i) = CStr(Math.Round(MySupport.StressCheckSTR(iST), 3))
                Else

                    For n = 1 To S.GetUpperBound(0)
                        S(n, i) = "-"
                    Next
                End If
            Next
        End Sub

        ''' <summary>
        ''' Builds an 8-column table per anchor using maxima over all stages. OptShowAll lists every
        ''' anchor. Otherwise only anchors whose start or end wale lies within ZCheckResolution of
        ''' Zlowest are listed.
        ''' </summary>
        Public Shared Sub GenerateSummaryTable(ByRef S(,) As String, ByRef OptHeaderB As Boolean, ByRef STR3D As List(Of Anchor3D), ByRef OptShowAll As Boolean, ByRef Zlowest As Double, ByRef P3 As Project3D_Deep)
            If STR3D Is Nothing Then Exit Sub
            Dim i, n, n2, nR As Integer
            Dim mxFx As Double
            If OptShowAll Then
                If OptHeaderB Then nR = 2
                n = STR3D.Count - 1
                ReDim S(7, n + nR)
                If OptHeaderB Then
                    i = 0
                    S(0, i) = "Anchor"
                    S(1, i) = "Free Length"
                    S(2, i) = "Fixed Length"
                    S(3, i) = "Section"
                    S(4, i) = "Axial force"
                    S(5, i) = "RAT"
                    S(6, i) = "RAT GEO"
                    S(7, i) = "RAT STR"
                    i = 1
                    S(0, i) = "Name"
                    S(1, i) = "(" & P3.GeneralInfo.UnitL & ")"
                    S(2, i) = "(" & P3.GeneralInfo.UnitL & ")"
                    S(3, i) = "Name"
                    S(4, i) = "(" & P3.GeneralInfo.UnitF & ")"
                    S(5, i) = "-"
                    S(6, i) = "-"
                    S(7, i) = "-"
                End If
                For n2 = 0 To n
                    i = n2 + nR
                    S(0, i) = STR3D(n2).Name
                    S(1, i) = CStr(Math.Round(STR3D(n2).MySupport.Lfree, 3)) 'CASO 2D append -1
                    S(2, i) = CStr(Math.Round(STR3D(n2).MySupport.Lfix, 3))
                    S(3, i) = P3.Tiebacks(STR3D(n2).TB_Index).Name
                    mxFx = Mod_Math.Array_FindMax(STR3D(n2).MySupport.Fx)
                    S(4, i) = CStr(Math.Round(mxFx, P3.GeneralInfo.RoundF))
                    S(5, i) = CStr(Math.Round(STR3D(n2).MySupport.StressCheckMax, 3))
                    S(6, i) = CStr(Math.Round(STR3D(n2).MySupport.StressCheckMaxGEO, 3))
                    S(7, i) = CStr(Math.Round(STR3D(n2).MySupport.StressCheckMaxSTR, 3))
                Next
            Else

                Dim Zchk As Boolean
                Dim ZCheckResolution As Double = 0.5
                ' A first pass counts matching anchors so the array can be sized. n ends at
                ' matches − 1, so 2 matches with headers give S(7, 3), which is 4 rows.
                n = -1
                For n2 = 0 To STR3D.Count - 1
                    Zchk = False
                    If STR3D(n2).UseWale1 Then If Mod_Math.VAL_IsWithinTolerance(P3.WaleSegments(STR3D(n2).WS_Index1).Z, Zlowest, ZCheckResolution) Then Zchk = True
                    If STR3D(n2).UseWale2 Then If Mod_Math.VAL_IsWithinTolerance(P3.WaleSegments(STR3D(n2).WS_Index2).Z, Zlowest, ZCheckResolution) Then Zchk = True
                    If Zchk Then n += 1
                Next

                If OptHeaderB Then nR = 2
                ReDim S(7, n + nR)
                ' n2 starts at −1, or at 1 after the headers, and is incremented before each row
                ' is written.
                n2 = -1
                If OptHeaderB Then
                    n2 = 0
                    S(0, n2) = "Anchor"
                    S(1, n2) = "Free Length"
                    S(2, n2) = "Fixed Length"
                    S(3, n2) = "Section"
                    S(4, n2) = "Axial force"
                    S(5, n2) = "RAT"
                    S(6, n2) = "RAT GEO"
                    S(7, n2) = "RAT STR"
                    n2 = 1
                    S(0, n2) = "Name"
                    S(1, n2) = "(" & P3.GeneralInfo.UnitL & ")"
                    S(2, n2) = "(" & P3.GeneralInfo.UnitL & ")"
                    S(3, n2) = "Name"
                    S(4, n2) = "(" & P3.GeneralInfo.UnitF & ")"
                    S(5, n2) = "-"
                    S(6, n2) = "-"
                    S(7, n2) = "-"
                End If
                For i = 0 To STR3D.Count - 1
                    Zchk = False
                    If STR3D(i).UseWale1 Then If Mod_Math.VAL_IsWithinTolerance(P3.WaleSegments(STR3D(i).WS_Index1).Z, Zlowest, ZCheckResolution) Then Zchk = True
                    If STR3D(i).UseWale2 Then If Mod_Math.VAL_IsWithinTolerance(P3.WaleSegments(STR3D(i).WS_Index2).Z, Zlowest, ZCheckResolution) Then Zchk = True
                    If Zchk Then
                        n2 += 1
                        S(0, n2) = STR3D(i).Name
                        S(1, n2) = CStr(Math.Round(STR3D(i).MySupport.Lfree, 3)) 'CASO 2D append -1
                        S(2, n2) = CStr(Math.Round(STR3D(i).MySupport.Lfix, 3))
                        S(3, n2) = P3.Tiebacks(STR3D(i).TB_Index).Name
                        mxFx = Mod_Math.Array_FindMax(STR3D(i).MySupport.Fx)
                        S(4, n2) = CStr(Math.Round(mxFx, P3.GeneralInfo.RoundF))
                        S(5, n2) = CStr(Math.Round(STR3D(i).MySupport.StressCheckMax, 3))
                        S(6, n2) = CStr(Math.Round(STR3D(i).MySupport.StressCheckMaxGEO, 3))
                        S(7, n2) = CStr(Math.Round(STR3D(i).MySupport.StressCheckMaxSTR, 3))
                    End If
                Next
            End If

        End Sub
        ''' <summary>
        ''' Adds one anchor's soil and rock drilled lengths, steel weight, grout volume and header
        ''' count to the stage quantities. When OptAddToCost is set, it also adds installation and
        ''' material costs from the cost rates.
        ''' </summary>
        Public Sub Cost_AddQuantities(ByRef MyTB As Tieback, ByRef MyI As ProjectInformation, ByRef STC As StageCost, ByRef C As COST, ByRef B As Boring, ByRef OptAddToCost As Boolean, ByRef P3 As Project3D_Deep)
            Dim ROCK_DENSITY As Double = 7.85 'kg / dm2
            Dim ROCK_DENSITY2 As Double = 1000 'kg / m3
            If MyI.UnitSystem = eUNIT_SYSTEM.US Then ROCK_DENSITY = 245 / 1000 ' lb / ft2
            If MyI.UnitSystem = eUNIT_SYSTEM.US Then ROCK_DENSITY2 = 1000 ' lb / ft2

            Dim Lrock As Double
            Dim Lsoil As Double
            Dim Lfix As Double
            Dim UseMaxFreeLength As Boolean
            Dim H_Count As Integer = 1
            Dim tELEV As Double
            ' Only a wale start supplies the head elevation for the rock-length calculation;
            ' otherwise 0 is used.
            If Me.UseWale1 Then tELEV = P3.WaleSegments(WS_Index1).Z
            Lrock = Calculate_TiebackRock_L(B, Lfree, Me.Lfix, tELEV, Me.angleZ, P3.GeneralInfo, P3)
            ' The local Lfix shadows the field and holds the total drilled length. Soil length is
            ' that total minus the rock length.
            Lfix = Me.Lfix + Lfree
            Lsoil = Lfix - Lrock
            ' An end on a wale, or a nonzero WS_Index2, counts as two headers. The soil length is
            ' then the free length alone, and grout is dropped below.
            If Me.UseWale2 Or WS_Index2 > 0 Then Lfix = Lfree : Lsoil = Lfree : Lfix = 0 : UseMaxFreeLength = True : H_Count = 2


            ' Steel weight uses the field lengths: the free-length area times the full anchor
            ' length times the density factor.
            Dim Wsteel As Double = MyTB.Afree * MyI.ConvDX ^ 2 * (Me.Lfix + Me.Lfree) * ROCK_DENSITY
            ' Grout fills the fixed length between fixed and free areas, increased by grout_Over
            ' percent (10 gives ×1.1). The full-diameter annulus over the free length is added
            ' unless grout is dropped.
            Dim Vgrout As Double = (MyI.ConvDX ^ 2) * (MyTB.Afix - MyTB.Afree) * Me.Lfix * (1 + C.C_TB.grout_Over / 100)

            Dim VGrout_add As Double = (MyI.ConvDX ^ 2) * (PI * (MyTB.Dfix ^ 2) / 4 - MyTB.Afree)
            If UseMaxFreeLength Then Vgrout = 0 : VGrout_add = 0
            Vgrout += VGrout_add * Me.Lfree

            STC.Qtb_Lsoil += Lsoil
            STC.Qtb_Lrock += Lrock
            STC.Qtb_Wsteel += Wsteel
            STC.Qtb_Vgrout += Vgrout
            STC.Qtb_Nheader += H_Count

            If OptAddToCost Then
                Dim f As Double
                ' The size factor scales installation rates. For example, f 1, Dfix 0.2, ST_D 0.15
                ' and m 1 give 1.333.
                If C.C_TB.UseSizeFactors Then
                    f = C.C_TB.f * (P3.Tiebacks(TB_Index).Dfix / C.C_TB.ST_D) ^ C.C_TB.m
                Else
                    f = 1
                End If
                Dim S_RATE As Double = C.C_TB.SC(C.C_TB.S_Type)
                Dim R_RATE As Double = C.C_TB.RC(C.C_TB.R_Type)
                STC.CTB_INST_Rock += f * R_RATE * Lrock
                STC.Ctb_INST_Soil += f * S_RATE * Lsoil

                Dim L As Double
                Dim MAT_COST As Double
                Dim Fy As Double = P3.Tiebacks(TB_Index).Fy
                Dim Scl As Double = 1
                If MyI.UnitSystem <> eUNIT_SYSTEM.US Then Scl = UnitConvert(0).E / UnitConvert(MyI.UnitSystem - 1).E

                ' Fy selects strand material class 0 to 3 by thresholds scaled by Scl. For
                ' example, Fy 150 with Scl 1 gives class 2, and a value exactly on a threshold
                ' stays in the lower class.
                Dim mySCODE As Integer
                If Fy <= 65 * Scl Then mySCODE = 0
                If Fy > 65 * Scl And Fy <= 90 * Scl Then mySCODE = 1
                If Fy > 90 * Scl And Fy <= 175 * Scl Then mySCODE = 2
                If Fy > 175 * Scl Then mySCODE = 3

                MAT_COST = C.C_TB.Strand_MAT(mySCODE)

                ' L starts at 0, so the steel cost is simply the steel weight times the material
                ' rate times ROCK_DENSITY2.
                L += Wsteel
                STC.Ctb_MAT_Steel += L * MAT_COST * ROCK_DENSITY2

                STC.Ctb_MAT_Grout += Vgrout * C.C_TB.grout_MAT
                STC.Ctb_INST_Grout += Vgrout * C.C_TB.grout_INST

                If C.C_TB.Use_Header Then
                    STC.Ctb_MAT_Header += H_Count * C.C_TB.Header
                End If

            End If
        End Sub
        ''' <summary>
        ''' After node NodeDelIndx1 is deleted, shifts down every stored node index above it. For
        ''' example, deleting 5 turns N1 8 into 7 and leaves 5 and 3 unchanged. Wale ends shift only
        ''' when the wale's IsVar1 matches IsVAR, and the comparison uses the wale's own node index.
        ''' </summary>
        Public Sub ReadjustForDeletedNode(ByRef NodeDelIndx1 As Integer, ByRef IsVAR As Boolean, ByRef WL3 As List(Of WaleSegment))
            If UseWale1() Then
                If WL3.Item(WS_Index1).IsVar1 = IsVAR Then
                    If WL3.Item(WS_Index1).N1 > NodeDelIndx1 Then N1 -= 1
                End If
            Else
                If N1 > NodeDelIndx1 Then N1 -= 1
            End If
            If UseWale2() Then
                If WL3.Item(WS_Index2).IsVar1 = IsVAR Then
                    If WL3.Item(WS_Index2).N2 > NodeDelIndx1 Then N2 -= 1
                End If
            Else
                If N2 > NodeDelIndx1 Then N2 -= 1
            End If
        End Sub
        ''' <summary>
        ''' Applies the same index shift to every anchor in A3; a Nothing list does nothing.
        ''' </summary>
        Public Sub ReadjustForDeletedNode(ByRef NodeDelIndx1 As Integer, ByRef IsVAR As Boolean, ByRef WL3 As List(Of WaleSegment), ByRef A3 As List(Of Anchor3D))
            If A3 Is Nothing Then Exit Sub
            For i = 0 To A3.Count - 1
                A3(i).ReadjustForDeletedNode(NodeDelIndx1, IsVAR, WL3)
            Next
        End Sub
        Public Sub ResetActivationsFromWaler(ByRef WP As WaleSegment)
            Array_Copy(WP.IsActive, IsActive, -1)
        End Sub

        ''' <summary>
        ''' Lists the indices of active stages. When ExtendToNstages is nonzero and the last stored
        ''' stage is active, it also adds every stage after it up to Nstages. For example, flags
        ''' F,T,T with Nstages 5 give 1 to 5.
        ''' </summary>
        Public Function ReturnListOfActiveStages(Optional ExtendToNstages As Integer = 0, Optional ByVal Nstages As Integer = 0) As List(Of Integer)
            Dim L As New List(Of Integer)
            Dim nst = IsActive.GetUpperBound(0)
            Dim ii As Integer
            For ii = 0 To nst
                If IsActive(ii) Then L.Add(ii)
            Next
            If ExtendToNstages Then
                Dim iLast = IsActive.GetUpperBound(0)
                If IsActive(iLast) And Nstages > iLast Then
                    For ii = iLast + 1 To Nstages
                        L.Add(ii)
                    Next
                End If
            End If
            Return L
        End Function

        ''' <summary>
        ''' Returns the bracing-line load carried by this anchor. The line load is integrated
        ''' between the midpoints to the neighbouring braced stations, from 0 when there is no
        ''' previous station and to the line length when there is no next one. The result is then
        ''' divided by the cosine of the inclination and the cosine of the plan misalignment.
        ''' </summary>
        Function AnchorsLoadOnBracingLine(ByRef MyN As Integer, ByRef A3 As List(Of Anchor3D), ByRef BL3 As BracingLine3D, ByRef NN() As NODE, ByRef WP As List(Of WallPerimeter), ByRef WS As List(Of WaleSegment), ByRef S3 As List(Of Strut3DD), ByRef DS() As DesignSection, ByRef P3 As Project3D_Deep) As Double
            Dim WL As Double = BL3.PT(BL3.PT.Count - 1).X - BL3.PT(0).X
            Dim StartElev As Double = BL3.PT(0).X
            Dim AnchorX As Double = Me.X_START.X + StartElev

            Dim PreviousBraced As Boolean
            Dim NextBraced As Boolean
            Dim PreviousBracedXelev As Double
            Dim NextBracedXelev As Double
            'GET PREVIOUS SUPPORTED STATION
            Dim PreviousBracedX As Double
            Dim NextBracedX As Double
            Dim DeltaX1 As Double
            Dim DeltaX2 As Double

            ' A station outside 0 to WL carries no load.
            If Me.X_START.X > WL Then AnchorsLoadOnBracingLine = 0 : Exit Function
            If Me.X_START.X < 0 Then AnchorsLoadOnBracingLine = 0 : Exit Function
            PreviousBraced = Project3D_Utilities.BracingLineUtilities.BraceLineFindPreviousBracedPositionOnLine(MyN, Me.ConnectBracingLineTagStart, Me.X_START.X, WS, A3, S3, PreviousBracedX, StartElev, False)
            ' For example, a previous brace at 2, the anchor at 6 and the next at 12 give an
            ' integration range from 4 to 9.
            If PreviousBraced = True Then DeltaX1 = 0.5 * (PreviousBracedX + Me.X_START.X)
            NextBraced = Project3D_Utilities.BracingLineUtilities.BraceLineFindNextBracedPositionOnLine(MyN, Me.ConnectBracingLineTagStart, WL, Me.X_START.X, WS, A3, S3, NextBracedX, False)
            If NextBraced = True Then DeltaX2 = 0.5 * (NextBracedX + Me.X_START.X) Else DeltaX2 = WL

            AnchorsLoadOnBracingLine = BL3.IntegrateLoad(DS, MyN, DeltaX1, DeltaX2)

            Dim THETArad = Mod_Math.RAD(Me.angleZ)

            Dim A1 As Double = BL3.AngleFromX(0)
            Dim C = GetStartEndNodes(DS, NN, 0, WS, WP, True, P3)
            Dim A2 As Double = FindAnglefromX(C(2), C(0))
            Dim DeltaAngle As Double
            ' The misalignment is measured between the line's normal and the anchor's plan axis.
            ' With angleZ 30° and no misalignment, the load is multiplied by 1/0.866 ≈ 1.155.
            DeltaAngle = (A1 + Math.PI / 2) - A2
            AnchorsLoadOnBracingLine *= (1.0 / Math.Abs(Math.Cos(THETArad) * Math.Cos(DeltaAngle)))

        End Function
        ''' <summary>
        ''' Z of the head point from GetStartEndNodes.
        ''' </summary>
        Function GetStartElev(ByRef DS() As DesignSection, ByRef NN() As NODE, ByRef iOFF As Integer, ByRef WS As List(Of WaleSegment), ByRef WP As List(Of WallPerimeter), ByRef OptionSetAllNodes As Boolean, ByRef P3 As Project3D_Deep) As Double
            Dim GL = GetStartEndNodes(DS, NN, iOFF, WS, WP, OptionSetAllNodes, P3)
            Return GL(0).Z
        End Function
        ''' <summary>
        ''' Decides whether the anchor acts at stage MyN. Timeline mode uses TimeLineActiveState.
        ''' Otherwise a wale-started anchor without UserActive follows its wale's design-section
        ''' support, or the wale's own flags when the wale is user-set or has no support. Every
        ''' other case reads IsActive. Stages past the last entry use the last flag, and any
        ''' exception yields False.
        ''' </summary>
        Public Function SupportIsActive(ByVal MyN As Integer, ByRef WP As List(Of WallPerimeter), ByRef WL As List(Of WaleSegment), ByRef DS() As DesignSection) As Boolean
            Dim SegN As Integer
            Dim iSP As Integer
            Dim iST As Integer

            SupportIsActive = False
            Try
                If Project3D_Deep.Show_Anchors3D_TimeLine = False Then
                    If UserActive = False And UseWale1() = True Then
                        If DS IsNot Nothing Then
                            SegN = WP(WL(WS_Index1).WP_Index).DS_Index
                            iSP = WL(WS_Index1).SP_Index
                            If WL(WS_Index1).UserActive = False And iSP >= 0 Then
                                iST = Math.Min(MyN, DS(SegN).Supports(iSP).IsActive.GetUpperBound(0))
                                SupportIsActive = DS(SegN).Supports(iSP).IsActive(iST)
                            Else
                                iST = Math.Min(MyN, WL(WS_Index1).IsActive.GetUpperBound(0))
                                SupportIsActive = WL(WS_Index1).IsActive(iST)
                            End If
                        Else
                            iST = Math.Min(MyN, IsActive.GetUpperBound(0))
                            SupportIsActive = IsActive(iST)
                        End If
                    Else
                        iST = Math.Min(MyN, IsActive.GetUpperBound(0))
                        SupportIsActive = IsActive(iST)
                    End If
                Else
                    If TimeLineActiveState > 0 Then Return True Else Return False
                End If
            Catch
            End Try

        End Function
        ''' <summary>
        ''' Returns the first anchor whose tag matches exactly, case-sensitive unlike
        ''' GetBracingLineByTag, or Nothing when none matches.
        ''' </summary>
        Public Shared Function ReturnFromTag(ByRef ST3 As List(Of Anchor3D), ByRef ValTag As String) As Anchor3D
            For Each s In ST3
                If s.Tag = ValTag Then Return s
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' Position of the first exact tag match, or −1.
        ''' </summary>
        Public Shared Function ReturnIndexFromTag(ByRef ST3 As List(Of Anchor3D), ByRef ValTag As String) As Integer
            Dim n As Integer = -1
            For Each s In ST3
                n += 1
                If s.Tag = ValTag Then Return n
            Next
            Return -1
        End Function
        ''' <summary>
        ''' Returns the first anchor whose name matches exactly, or Nothing.
        ''' </summary>
        Public Shared Function ReturnFromName(ByRef ST3 As List(Of Anchor3D), ByRef ValName As String) As Anchor3D
            For Each s In ST3
                If s.Name = ValName Then Return s
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' Keeps anchors whose head elevation lies within MinEL to MaxEL, both ends inclusive,
        ''' preserving list order.
        ''' </summary>
        Public Shared Function ReturnListWithinElevationLimits(ByRef ST3 As List(Of Anchor3D), ByRef MaxEL As Double, ByRef MinEL As Double) As List(Of Anchor3D)
            ReturnListWithinElevationLimits = New List(Of Anchor3D)
            For i = 0 To ST3.Count - 1
                If ST3(i).X_START.Z >= MinEL And ST3(i).X_START.Z <= MaxEL Then
                    ReturnListWithinElevationLimits.Add(ST3(i))
                End If
            Next
        End Function
        ''' <summary>
        ''' Axial stiffness: the free-length area of the anchor's tieback times the modulus of its
        ''' rebar material times ConvFY. TB_Index is clamped to the last tieback.
        ''' </summary>
        Public Function GetEA(ByRef Tiebacks() As Tieback, ByRef RebarSteel() As StructuralMaterial, ByRef MyI As ProjectInformation) As Object
            Dim F, EA As Double
            Dim iTB As Integer = Math.Min(TB_Index, Tiebacks.GetUpperBound(0))
            Dim MyArea As Double = Tiebacks(iTB).Afree
            Dim iRebar As Integer = Tiebacks(iTB).RebarMatIndex
            Dim E As Double = RebarSteel(iRebar).E 'NORMALMENTE 200000 N/mm²
            F = MyArea
            EA = F * E * MyI.ConvFY
            Return EA
        End Function
        ''' <summary>
        ''' Walks the list backwards so RemoveAt does not skip the next item. Only anchors that
        ''' start on a bracing line are examined. They are removed when the line's tag no longer
        ''' matches, and their wall-item attachment is switched off when the item or its perimeter
        ''' can no longer be found.
        ''' </summary>
        Public Shared Sub RemoveAnchorsThatAreNotAttached(ByRef L As List(Of Anchor3D), ByRef P3 As Project3D_Deep)
            Dim WPi, SEGi As Integer
            If L Is Nothing Then Exit Sub
            If L.Count = 0 Then Exit Sub
            For i = L.Count - 1 To 0 Step -1
                If L.Item(i).ConnectToBracingLineStart Then
                    Dim br = L.Item(i).GetBracingLineByTag(L(i).ConnectBracingLineTagStart, P3.WallPerimeters)
                    If br Is Nothing Then
                        L.RemoveAt(i)
                        Continue For
                    Else 'CHECK IF ATTACH ITEM IS STILL THERE
                        If L.Item(i).AttachToWallItem Then
                            Dim iT, iWP, iSEG As Integer
                            iT = Project3D_Utilities.BracingLineUtilities.GetWallPerimeterAndSegByTag(L.Item(i).AttachToWallItemTag, iWP, P3.WallPerimeters, iSEG)
                            If iT >= 0 And iWP >= 0 Then
                                Dim wl = P3.GetWallItemByTag(L(i).AttachToWallItemTag, iT, iWP)
                                If wl Is Nothing Then L.Item(i).AttachToWallItem = False
                            Else
                                L.Item(i).AttachToWallItem = False
                                L.Item(i).AttachToWallItemTag = ""
                            End If
                        End If
                    End If
                End If
            Next
        End Sub
    End Class
End Module
