' Works out, for one stage, the points where a wall is held and the buckling length factors for
' each stretch between those points. Control elevations are collected from the wall top, each
' active support attached to this wall, the excavation grade when it falls inside the wall, and
' the wall bottom. Each elevation is tagged with a code: -3 for the top, -1 for grade, -2 for the
' bottom, or else the support's list index. The list is sorted from highest to lowest and
' duplicate elevations are merged. The caller's ByRef arrays are then filled with one entry per
' point: segment lengths, unbraced lengths, BetaX/BetaY/BetaT factors, codes and report text.
Option Strict Off
Option Explicit On
Imports System.Windows.Forms
Imports DeepEx
Imports TopoMarkMapProjections
Imports ZedGraph
Imports DeepEx._0_CONSTANTS_ENUMS._0_GLOABLE
Imports DeepEx.Utilities

Partial Module MOD_Walls
    ''' <summary>
    ''' MyN selects the stage passed to IsActive and Windex selects the wall. Every output array is
    ''' re-dimensioned below without Preserve, so callers need not size them, and each tempECHO
    ''' entry starts empty.
    ''' </summary>
    Sub WallUnbracedLengths(ByVal MyN As Integer, ByRef MyW As MOD_WallTemplate.WallResults, ByRef MyST As MOD_StageClass.Stage, ByRef MySP As List(Of MOD_Supports.Support), ByRef LuX() As Double, ByRef Lb() As Double, ByRef LuY() As Double, ByRef LbBasic As Double, ByRef LbSubgrade As Double, ByRef Windex As Integer, ByRef ELVX() As Double, ByRef POS() As Double, ByRef TYPE() As Integer, ByRef BCODE() As String, ByRef BETAX() As Double, ByRef BETAY() As Double, ByRef BETAT() As Double, ByRef tempECHO() As String, ByRef MyWsec As Wall, ByRef MyI As MODprojectInfo.ProjectInformation)

        Dim I, J, K, ip As Integer
        Dim ITEMS(), PTR() As Integer
        Dim El(), Lb_Add, EMIN As Double
        Dim LxBelowExcavationEcho As String = Nothing
        ip = -1
        Dim nP As Integer = MyW.Nd ' number of points on wall
        'Assume counter wall bracing is support 1, support nP-2
        Dim LxBelowExcavation As Double = 0.0
        ' The extra length below grade is the wall width times the user factor. For wall types 0
        ' to 3 it applies only without reinforcement, in-situ walls always use it, and other types
        ' keep 0. For example, W=0.6 and a factor of 2.5 give 1.5.
        Select Case MyWsec.WallType
            Case 0, 1, 2, 3
                If MyWsec.UseReinforcement = False Then LxBelowExcavation = MyWsec.W * MyWsec.LxUnbraced_Subgrade
            Case E_WallType.Insitu
                LxBelowExcavation = MyWsec.W * MyWsec.LxUnbraced_Subgrade
        End Select
        ' The echo text is built once here and appended later only to the segments whose BetaX
        ' uses the extra length.
        If LxBelowExcavation > 0.0 Then
            LxBelowExcavationEcho = "* Additional unbraced length below excavation considered by user option as: " & Chr(13) & Chr(10)
            LxBelowExcavationEcho = LxBelowExcavationEcho & "*      LxUnbracedAdditional= " & MyWsec.LxUnbraced_Subgrade & " x Wall Width = " & MyWsec.LxUnbraced_Subgrade & " x " & Math.Round(MyWsec.W, 3) & "=  " & Math.Round(LxBelowExcavation, 5) & " " & MyI.UnitL & Chr(13) & Chr(10)
        End If
        Try
            ip = ip + 1
            ReDim Preserve ITEMS(ip), PTR(ip)
            ReDim Preserve El(ip)
            ' The first point is the wall top, tagged -3 with node index 0.
            El(ip) = MyW.Top
            PTR(ip) = -3
            ITEMS(ip) = 0
        Catch ex As Exception
        End Try

        Try
            For I = 0 To MySP.Count - 1
                If MySP(I).IsActive(MyN) Then
                    ' A support counts if either its start or end wall index is this wall, so a
                    ' member running between two walls is listed for both.
                    If MySP(I).WallIndex = Windex Or MySP(I).WallIndexEnd = Windex Then
                        ip = ip + 1
                        ReDim Preserve ITEMS(ip), PTR(ip)
                        ReDim Preserve El(ip)
                        ITEMS(ip) = Find_iAtEL(MyW, MySP(I).Z)
                        PTR(ip) = I
                        El(ip) = MySP(I).Z
                    End If
                End If
            Next
        Catch ex As Exception
        End Try

        Try
            J = MyST.SurfaceL.GetUpperBound(0)
            ' EMIN is the lower of the last left-surface point and the first right-surface point.
            ' It becomes a point only when it lies strictly between the top and Top-L.
            EMIN = Math.Min(MyST.SurfaceL(J).Y, MyST.SurfaceR(0).Y)
            If EMIN < MyW.Top And EMIN > MyW.Top - MyW.L Then
                ip = ip + 1
                ReDim Preserve ITEMS(ip), PTR(ip)
                ReDim Preserve El(ip)
                El(ip) = EMIN
                PTR(ip) = -1
                ITEMS(ip) = Find_iAtEL(MyW, EMIN)
            End If
        Catch ex As Exception
        End Try

        Try
            ip = ip + 1
            ReDim Preserve ITEMS(ip), PTR(ip)
            ReDim Preserve El(ip)
            ' The bottom point takes the last wall elevation, code -2, and node index Nd.
            El(ip) = MyW.EL(MyW.EL.GetUpperBound(0))
            PTR(ip) = -2
            ITEMS(ip) = MyW.Nd
        Catch ex As Exception
        End Try
        ' This is a fallback for when earlier steps added fewer than two points. Top and bottom
        ' are rebuilt from Top and L, or a bottom is added below a lone point that sits above the
        ' base.
        If ip < 1 Then
            If ip < 0 Then
                ip = 1
                ReDim Preserve ITEMS(ip), PTR(ip)
                ReDim Preserve El(ip)
                ip = 0
                El(ip) = MyW.Top
                PTR(ip) = -3
                ITEMS(ip) = 0

                ip = 1
                El(ip) = El(0) - MyW.L
                PTR(ip) = -2
                ITEMS(ip) = MyW.Nd
            End If
            If ip = 0 Then
                If El(0) > MyW.Top - MyW.L Then
                    ip = 1
                    ReDim Preserve ITEMS(ip), PTR(ip)
                    ReDim Preserve El(ip)
                    El(ip) = MyW.Top - MyW.L
                    PTR(ip) = -2
                    ITEMS(ip) = MyW.Nd
                End If
            End If
        End If
        'ok if top of wall is below first EL in DATA
        If MyW.Top < MyW.EL(0) Then
            ' When the wall top lies below the first data elevation, a -3 point at EL(0) is placed
            ' at the front. The first later -3 entry, which is the original top, gets the node
            ' index found for Top.
            ip = ip + 1
            Array_InsertPoint(ITEMS, 0, 0)
            Array_InsertPoint(PTR, -3, 0)
            Array_InsertPoint(El, MyW.EL(0), 0)
            J = Find_iAtEL(MyW, MyW.Top)
            For K = 1 To ITEMS.GetUpperBound(0) 'find temp control
                If PTR(K) = -3 Then
                    ITEMS(K) = (J)
                    Exit For
                End If
            Next
        End If
        ' This exchange sort orders the three parallel arrays together by elevation, from highest
        ' to lowest.
        For I = 0 To ip - 1
            For J = I + 1 To ip
                If El(I) < El(J) Then
                    SwapValues(ITEMS(I), ITEMS(J))
                    SwapValues(PTR(I), PTR(J))
                    SwapValues(El(I), El(J))
                End If
            Next
        Next
        '==========================================
        Do While ip > 1
            ' Once sorted, equal elevations are found pairwise and one entry is dropped. The scan
            ' then restarts via Line10 until no pair matches or only two points remain.
            For I = 0 To ip - 1
                For J = I + 1 To ip
                    If El(J) = El(I) Then
                        ' The entry with the smaller code is removed, so a support (index 0 or
                        ' more) beats grade (-1), which beats bottom (-2), which beats top (-3).
                        ' For example, a support at grade removes the -1 entry.
                        If PTR(I) < PTR(J) Then
                            K = I
                        Else
                            K = J
                        End If
                        Try
                            Array_RemoveItem(ITEMS, K)
                        Catch ex As Exception
                        End Try
                        Try
                            Array_RemoveItem(PTR, K)
                        Catch ex As Exception
                        End Try
                        Try
                            Array_RemoveItem(El, K)
                        Catch ex As Exception
                        End Try
                        ip = El.GetUpperBound(0)
                        GoTo Line10
                    End If
                Next
            Next
            Exit Do
Line10:
        Loop
        ReDim LuX(ip)
        ReDim LuY(ip)
        ReDim Lb(ip)
        ReDim POS(ip)
        ReDim TYPE(ip)
        ReDim ELVX(ip)
        ReDim BCODE(ip)
        ReDim BETAX(ip)
        ReDim BETAY(ip)
        ReDim BETAT(ip)
        ReDim tempECHO(ip)

        Dim xTop As Double = MyW.Top

        Try
            If MyW.EL(0) > xTop Then
                xTop = MyW.EL(0)
            End If
        Catch ex As Exception
        End Try
        For I = 0 To ip
            ELVX(I) = El(I)
            ' POS is the depth below xTop, the higher of the wall top and the first data
            ' elevation.
            POS(I) = xTop - El(I)
            TYPE(I) = PTR(I)
        Next I
        For I = 0 To ip - 1
            ' LuX for each point is the vertical distance to the next point down. BetaX starts at
            ' 1 and is overridden below for the special cases.
            LuX(I) = Math.Abs(El(I) - El(I + 1))
            BETAX(I) = 1.0#
        Next I
        LuX(ip) = 0.0#
        ' With only two points, both take the same unbraced length: LbBasic if the upper point is
        ' above grade, otherwise LbSubgrade.
        If ip = 1 Then
            I = 0
            If El(I) > EMIN Then
                LuX(I) = (LbBasic)
                LuY(I) = (LbBasic)
                Lb(I) = (LbBasic)
                BCODE(I) = "SUPP"
            Else
                LuX(I) = (LbSubgrade)
                LuY(I) = (LbSubgrade)
                Lb(I) = (LbSubgrade)
                BCODE(I) = "SUPP"
            End If
            LuX(1) = LuX(0)
            LuY(1) = LuY(0)
            Lb(1) = Lb(0)
            BCODE(1) = "SUPP"
        End If
        If ip > 1 Then
            For I = 0 To ip - 1
                ' A segment is above grade only if its top is above EMIN and its bottom is at or
                ' above EMIN; one that reaches below grade uses LbSubgrade.
                If El(I) > EMIN And El(I + 1) >= EMIN Then
                    LuY(I) = LbBasic
                    Lb(I) = LbBasic
                Else
                    LuY(I) = LbSubgrade
                    Lb(I) = LbSubgrade
                End If
                BCODE(I) = "SUPP"
            Next I
            I = ip
            BCODE(I) = "SUPP"
            ' The last point's LuX is measured from its elevation down to Top-L, so it is 0 when
            ' the last point is the wall base.
            LuX(I) = (El(ip) - (MyW.Top - MyW.L))
            If El(I) > EMIN Then
                LuY(I) = LbBasic
                Lb(I) = LbBasic
            Else
                LuY(I) = LbSubgrade
                Lb(I) = LbSubgrade
            End If
            'first one
            I = 0
            ' A segment starting at the wall top is a free cantilever with BetaX 2. When it ends
            ' at grade, the extra embedment is added: LuX=3 and extra 1.5 give 2×4.5/3=3.
            If PTR(I) = -3 Then
                BCODE(I) = "FREE"
                BETAX(I) = 2.0
                Try
                    If PTR.GetUpperBound(0) > 0 Then
                        If PTR(I + 1) = -1 And LuX(I) <> 0.0 Then 'cont by wall cantilever length
                            BETAX(I) = 2.0 * (LuX(I) + LxBelowExcavation) / LuX(I)
                            tempECHO(I) = tempECHO(I) & LxBelowExcavationEcho
                            tempECHO(I) = tempECHO(I) & "* From top of wall to excavation with cantilever portion with BetaX= 2 x (Lux+ LxBelowExcavation)/Lux= " & Chr(13) & Chr(10)
                            tempECHO(I) = tempECHO(I) & "* BetaX= 2 x (" & Math.Round(LuX(I), 3) & " + " & Math.Round(LxBelowExcavation, 3) & ")/" & Math.Round(LuX(I), 3) & " = " & Math.Round(BETAX(I), 3) & Chr(13) & Chr(10)
                        Else
                            tempECHO(I) = tempECHO(I) & "* From top of wall to next support cantilever portion with BetaX= 2" & Chr(13) & Chr(10)
                        End If
                    End If
                Catch ex As Exception
                    tempECHO(I) = tempECHO(I) & "* From top of wall to next support cantilever portion with BetaX= 2" & Chr(13) & Chr(10)
                End Try

            End If
            'unbraced length along wall , if (distance between first support And wall top) then 1 is not =0 then
            For I = 1 To ip - 1
                ' Below grade, BetaX rescales the segment to LbSubgrade. For example, LbSubgrade=2
                ' over a 4-long segment gives 0.5, and a zero-length segment gets 0.005 to avoid
                ' dividing by zero.
                If El(I) <= EMIN Then
                    Try
                        Lb_Add = El(I) - El(I + 1)
                        If Lb_Add <> 0 Then
                            BETAX(I) = LbSubgrade / Lb_Add
                            tempECHO(I) = tempECHO(I) & "* Segment is below excavation grade, BetaX= LbSubgrade/Lsegment = " & Math.Round(LbSubgrade, 3) & "/" & Math.Round(Lb_Add, 3) & " = " & BETAX(I) & Chr(13) & Chr(10)
                        Else
                            BETAX(I) = (0.005)
                            tempECHO(I) = tempECHO(I) & "* actual LuX=0, set small BetaX=" & Math.Round(BETAX(I), 3) & Chr(13) & Chr(10)
                        End If
                    Catch ex As Exception
                    End Try
                Else
                    ' Only the segment from a support straight down to grade is lengthened, and
                    ' only when the extra length is positive. For example, LuX=4 and extra 1 give
                    ' 1.25.
                    If PTR(I) >= 0 And PTR(I + 1) = -1 Then
                        If LuX(I) <> 0.0 And LxBelowExcavation > 0.0 Then 'cont by wall
                            BETAX(I) = (LuX(I) + LxBelowExcavation) / LuX(I)
                            tempECHO(I) = tempECHO(I) & LxBelowExcavationEcho
                            tempECHO(I) = tempECHO(I) & "* From lowest support to excavation with with BetaX= (Lux+ LxBelowExcavation)/Lux= " & Chr(13) & Chr(10)
                            tempECHO(I) = tempECHO(I) & "* BetaX= (" & Math.Round(LuX(I), 3) & " + " & Math.Round(LxBelowExcavation, 3) & ")/" & Math.Round(LuX(I), 3) & " = " & Math.Round(BETAX(I), 3) & Chr(13) & Chr(10)
                        Else

                        End If
                    End If
                End If
            Next I
            'last one
            I = ip
            ' The last point has no segment below it, so BetaX gets the small placeholder 0.005.
            BETAX(ip) = (0.005)
            tempECHO(I) = tempECHO(I) & "* LuX= 0, set small BetaX=" & Math.Round(BETAX(I), 3) & Chr(13) & Chr(10)
        End If
        For I = 0 To ip
            Try
                ' The label is chosen by comparing LuY with LbSubgrade, so when LbBasic equals
                ' LbSubgrade every segment is reported as below grade.
                If LuY(I) = LbSubgrade Then
                    tempECHO(I) = tempECHO(I) & "* Segment below excavation use unbraced LbSubgrade= "
                Else
                    tempECHO(I) = tempECHO(I) & "* Segment above excavation, below wall top use unbaced Lb= "
                End If
                tempECHO(I) = tempECHO(I) & " LuY = Lt = " & Math.Round(LuY(I), 3)
                If LuX(I) <> 0.0# Then
                    ' BetaY expresses the unbraced length as a multiple of the segment length; for
                    ' example, LuY=6 over LuX=3 gives 2. BetaT starts equal to BetaY.
                    BETAY(I) = LuY(I) / LuX(I)
                    BETAT(I) = BETAY(I)
                    tempECHO(I) = tempECHO(I) & ", BetaY = LuY/LuX =  " & Math.Round(LuY(I), 3) & "/" & Math.Round(LuX(I), 3) & "= " & Math.Round(BETAY(I), 3) & Chr(13) & Chr(10)
                Else
                    BETAY(I) = (0.005)
                    BETAT(I) = BETAY(I)
                    tempECHO(I) = tempECHO(I) & " LuX=0, set small BetaY= " & Math.Round(BETAY(I), 3) & Chr(13) & Chr(10)
                End If
                tempECHO(I) = tempECHO(I) & "* Initial BetaT = BetaY however min. code requirements may apply. " & Chr(13) & Chr(10)
            Catch ex As Exception
            End Try
        Next I
    End Sub

End Module
