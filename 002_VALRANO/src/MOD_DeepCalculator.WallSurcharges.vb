' Applies surcharge loads to the retaining-wall model and assigns surcharges and line loads to
' walls. DZ_StripLoad turns a linearly varying strip load into one resultant at its centroid and
' hands it to SZ_LineLoad. Calculate_WallSurcharges factors each active surcharge on the given
' wall and adds its linearly interpolated pressure to the wall's QpresI and QpresJ arrays for one
' stage. The two WallIndexes routines set which wall each surcharge or line load belongs to, from
' its X position. PassZeroStageMultipleCodeSettingsToAllStages copies the code options of the
' first stage of wall 0 to every stage of the wall or walls.
Option Strict Off
Option Explicit On

Partial Module MOD_DeepCalculator


    ''' <summary>
    ''' Reduces a trapezoidal load between P1 and P2, with end intensities q1 and q2 per unit
    ''' length, to X and Y resultants at their centroid, then measures that centroid's offsets from
    ''' P and passes them to SZ_LineLoad.
    ''' </summary>
    Public Function DZ_StripLoad(ByVal q1 As Dpoint, ByVal q2 As Dpoint, ByVal P1 As Dpoint, ByVal P2 As Dpoint, ByVal P As Dpoint, ByVal v As Double, ByVal IsSurface As Boolean) As Double
        Dim Result As Double = 0
        Try
            Dim Xc, Yc, ResX, ResY, DistH, DistV, DeltaY As Double
            Dim DeltaX As Double = P2.X - P1.X
            DeltaY = P2.Y - P1.Y
            Dim Length As Double = (DeltaX ^ 2 + DeltaY ^ 2) ^ 0.5
            ' Each resultant is the mean end intensity times the segment length, so the X and Y
            ' parts are handled independently.
            ResX = (q1.X + q2.X) * Length / 2
            ResY = (q1.Y + q2.Y) * Length / 2
            ' A zero resultant has no centroid, so the midpoint is used and the division below is
            ' avoided.
            If ResX = 0 Then
                Xc = (P1.X + P2.X) / 2
            Else
                ' Centroid is the uniform part's moment at half span plus the triangular part's at
                ' two thirds, over the resultant: q1.X=0, q2.X=10, P1=(0,0), P2=(6,0) gives
                ' ResX=30 and Xc=10/30*6*6/3=4.
                Xc = P1.X + q1.X / ResX * DeltaX * Length / 2 + (q2.X - q1.X) / ResX * DeltaX * Length / 3
            End If
            If ResY = 0 Then
                Yc = (P1.Y + P2.Y) / 2
            Else
                Yc = P1.Y + q1.Y / ResY * DeltaY * Length / 2 + (q2.Y - q1.Y) / ResY * DeltaY * Length / 3
            End If
            ' Only absolute offsets are passed, so a point above or below the centroid gives the
            ' same input.
            DistV = Math.Abs(Yc - P.Y)
            DistH = Math.Abs(P.X - Xc)
            Result = SZ_LineLoad(ResX, ResY, v, DistV, DistH, IsSurface)
        Catch ex As Exception
            ' Any failure, including one inside SZ_LineLoad, contributes no load.
            Result = 0
        End Try
        Return Result
    End Function

    ''' <summary>
    ''' For stage MyN, adds the factored pressure of each active on-wall surcharge assigned to wall
    ''' Windex to the wall nodes between its two elevations; MyW is changed in place and echo text
    ''' is appended to EchoString.
    ''' </summary>
    Public Sub Calculate_WallSurcharges(ByVal MyN As Integer, ByRef MyW As WallResults, ByRef MySt As Stage, ByVal Windex As Integer, ByRef DS As DesignSection, ByRef TempUserCode As General_SoilCode, ByRef SoilCase1 As Integer, ByRef EchoString As String, ByRef DR_Side As Integer, ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double, ByRef OptRecordXML As Boolean, ByRef MyXML As MyXML_Result, ByRef MyScratch As Scratchwriter)
        Dim MyLF As Double = 1
        Dim MyS1 As Integer
        Dim MyS2 As Integer
        Dim g As Integer
        Dim UpperElLoad As Integer
        Dim LowerElLoad As Integer
        Dim Ptemp As Integer
        Dim Mq As Double
        Dim spacestr As String
        Dim MyEchoCommments As String
        spacestr = vbTab & vbTab
        If DS.Surcharges.Count = 0 Then Exit Sub

        For g = 0 To DS.Surcharges.Count - 1
            ' The factor is reset so a skipped surcharge never carries over the previous
            ' surcharge's factor.
            MyLF = 1
            If DS.Surcharges(g).IsOnWall = True And DS.Surcharges(g).IsActive(MyN) Then Else GoTo Skip_Load
            If DS.Surcharges(g).WallIndex = Windex Then Else GoTo Skip_Load
            If OptRecordXML Then
                MyXML.Add_SimpleText(" ")
                MyXML.Add_SimpleText("Examine  surcharge " & g & ": " & DS.Surcharges(g).Name & " applied directly on wall" & DS.Staging(Windex).MyWall.Name)
                MyXML.Add_SimpleEqual("X", "1", Math.Round(DS.Surcharges(g).X(0), 3), DS.ProjectInfo.UnitL)
                MyXML.Add_SimpleEqual("X", "2", Math.Round(DS.Surcharges(g).X(1), 3), DS.ProjectInfo.UnitL)
                MyXML.Add_SimpleEqual("El.", "1", Math.Round(DS.Surcharges(g).Z(0, MyN), 3), DS.ProjectInfo.UnitL)
                MyXML.Add_SimpleEqual("El.", "2", Math.Round(DS.Surcharges(g).Z(1, MyN), 3), DS.ProjectInfo.UnitL)
                MyXML.Add_SimpleEqual("q", "x.1", Math.Round(DS.Surcharges(g).qX(0, MyN), 3), DS.ProjectInfo.UnitS & " (unfactored horizontal surcharge on 1st point)")
                MyXML.Add_SimpleEqual("q", "x.2", Math.Round(DS.Surcharges(g).qX(1, MyN), 3), DS.ProjectInfo.UnitS & " (unfactored horizontal surcharge on 2nd point)")
            End If
            MyEchoCommments = ""
            ' The load factor depends on the stage, code settings and side, and is applied to the
            ' surcharge's unfactored qX values below.
            MyLF = LoadFactor_StripSurcharge(MyN, DS.Surcharges(g), g, DS, MySt, TempUserCode, SoilCase1, MyEchoCommments, DR_Side, UseStandardFactorB, StandardFactor, spacestr, OptRecordXML, MyXML)
            EchoString = EchoString & MyEchoCommments
            ' Both end elevations are mapped to wall node indices; -1 means no node was found.
            MyS1 = Find_iAtEL(MyW, DS.Surcharges(g).Z(0, MyN))
            MyS2 = Find_iAtEL(MyW, DS.Surcharges(g).Z(1, MyN))
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG(spacestr & MyEchoCommments)
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG(spacestr & "Load Factor: LF= " & MyLF)

            If MyLF <> 1 Then MyXML.Add_SimpleEqual("q", "u.x.1", Math.Round(DS.Surcharges(g).qX(0, MyN) * MyLF, 3), DS.ProjectInfo.UnitS & " (factored horizontal surcharge on 1st point)")
            If MyLF <> 1 Then MyXML.Add_SimpleEqual("q", "u.x.2", Math.Round(DS.Surcharges(g).qX(1, MyN) * MyLF, 3), DS.ProjectInfo.UnitS & " (factored horizontal surcharge on 2nd point)")

            ' If either elevation does not map to a wall node, this surcharge is skipped, and later
            ' surcharges are still applied.
            If MyS1 = -1 Or MyS2 = -1 Then GoTo Skip_Load
            ' Decides which end point is higher, so the upper intensity starts the interpolation;
            ' equal elevations treat point 0 as upper.
            If DS.Surcharges(g).Z(0, MyN) >= DS.Surcharges(g).Z(1, MyN) Then
                UpperElLoad = 0
                LowerElLoad = 1
            Else
                UpperElLoad = 1
                LowerElLoad = 0
            End If

            ' A surcharge whose ends map to one node is widened to that node and the next, so the
            ' slope below has a nonzero span.
            If MyS1 = MyS2 Then MyS2 = MyS1 + 1

            ' Node indices are ordered so the loop runs upward in index regardless of how the end
            ' points were entered.
            If MyS1 > MyS2 Then
                Ptemp = MyS1
                MyS1 = MyS2
                MyS2 = Ptemp
            End If

            ' Slope over the node span, for example qUpper=10, qLower=20, EL(MyS1)=0, EL(MyS2)=-4
            ' gives Mq=2.5, and a node at EL -2 gets 10+2.5*2=15.
            Mq = (DS.Surcharges(g).qX(LowerElLoad, MyN) - DS.Surcharges(g).qX(UpperElLoad, MyN)) / (MyW.EL(MyS1) - MyW.EL(MyS2))
            If MyScratch IsNot Nothing Then MyScratch.WriteMSG(spacestr & "Pressure slope for load " & g & ": Mq" & g & "= " & Mq & vbNewLine)
            For Ptemp = MyS1 To MyS2
                MyW.QpresI(Ptemp, MyN) = MyW.QpresI(Ptemp, MyN) + MyLF * (DS.Surcharges(g).qX(UpperElLoad, MyN) + Mq * (MyW.EL(MyS1) - MyW.EL(Ptemp)))
                MyW.QpresJ(Ptemp, MyN) = MyW.QpresJ(Ptemp, MyN) + MyLF * (DS.Surcharges(g).qX(UpperElLoad, MyN) + Mq * (MyW.EL(MyS1) - MyW.EL(Ptemp)))
            Next

            MyW.QpresI(MyS1, MyN) = MyW.QpresI(MyS1, MyN) - DS.Surcharges(g).qX(UpperElLoad, MyN) * MyLF
            MyW.QpresJ(MyS2, MyN) = MyW.QpresJ(MyS2, MyN) - DS.Surcharges(g).qX(LowerElLoad, MyN) * MyLF
Skip_Load:
        Next
    End Sub

    ''' <summary>
    ''' Sets WallIndex and WallIndexList on surcharges from the walls found at their two X ends;
    ''' exceptions are swallowed, leaving earlier assignments in place.
    ''' </summary>
    Public Sub Surcharge_WallIndexes(ByRef S As List(Of Surcharge), ByRef DS As DesignSection, ByVal UseRwall As Boolean)
        If S.Count = 0 Then Exit Sub
        Dim i As Integer
        Dim NW As Integer
        NW = DS.GetNumberOfWalls
        Try
            ' With no walls, every surcharge is put on wall 0.
            If NW = 0 Then
                For i = 0 To S.Count - 1
                    S(i).WallIndex = 0
                    S(i).WallIndexList = New List(Of Integer)
                    S(i).WallIndexList.Add(0)
                Next
            ElseIf NW > 0 Then
                For i = 0 To S.Count - 1
                    ' Surcharges applied directly on a wall keep their existing wall assignment.
                    If S(i).IsOnWall = False Then
                        S(i).WallIndexList = New List(Of Integer)
                        Dim WendsAt0 As List(Of Integer) = DS.ListOfWallsAtX(S(i).X(0), 0)
                        Dim WendsAt1 As List(Of Integer) = DS.ListOfWallsAtX(S(i).X(1), 0)
                        Dim IsSameWallIndexes As Boolean = True
                        ' Both ends must report the same walls in the same order; otherwise the
                        ' list stays empty and WallIndex is unchanged.
                        If WendsAt0.Count = WendsAt1.Count And WendsAt0.Count > 0 Then
                            For j As Integer = 0 To WendsAt0.Count - 1
                                If WendsAt0(j) = WendsAt1(j) Then Else IsSameWallIndexes = False
                            Next
                        Else
                            IsSameWallIndexes = False
                        End If
                        If IsSameWallIndexes Then
                            S(i).WallIndexList.AddRange(WendsAt0)
                            ' With one wall, a surcharge seen by two walls gets WallIndex -1; with
                            ' more walls only the list is set.
                            If DS.GetNumberOfWalls = 1 Then
                                If S(i).WallIndexList.Count = 2 Then
                                    S(i).WallIndex = -1
                                Else
                                    S(i).WallIndex = S(i).WallIndexList(0)
                                End If
                            End If
                        End If
                    End If
                Next
            Else
                Exit Sub
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Assigns line loads to walls by X position; loads applied directly on a wall, or with more
    ''' than one wall, are left as they are.
    ''' </summary>
    Public Sub LineLoad_WallIndexes(ByRef S As List(Of LineLoad), ByRef DS As DesignSection, ByVal UseRwall As Boolean)
        If S.Count = 0 Then Exit Sub
        Dim NW As Integer = DS.GetNumberOfWalls
        Dim i As Integer
        Try
            If NW = 0 Then
                For i = 0 To S.Count - 1
                    S(i).WallIndex = 0
                Next
            ElseIf NW = 1 And UseRwall Then
                For i = 0 To S.Count - 1
                    If S(i).IsOnWall = False Then
                        ' Left of the first wall's X gives 0, between its far face and the second
                        ' wall's X gives -1, at or past the second wall's far face gives 1; a load
                        ' inside a wall's width keeps its old index.
                        If S(i).X <= DS.Staging(0).MyWall.X Then
                            S(i).WallIndex = 0
                        ElseIf S(i).X > DS.Staging(0).MyWall.X + DS.Staging(0).MyWall.W And S(i).X <= DS.Staging(1).MyWall.X Then
                            S(i).WallIndex = -1
                        ElseIf S(i).X >= DS.Staging(1).MyWall.X + DS.Staging(1).MyWall.W And S(i).X >= DS.Staging(1).MyWall.X + DS.Staging(1).MyWall.W Then
                            S(i).WallIndex = 1
                        End If
                    End If
                Next
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Copies the boolean code options of wall 0, stage 0 to stages 0 through NS of wall 0 and,
    ''' when the right wall is used, of wall 1.
    ''' </summary>
    Public Sub PassZeroStageMultipleCodeSettingsToAllStages(ByRef DS As DesignSection)
        Dim NS As Integer = DS.GetNumberOfStages()
        Dim i, j As Integer
        Try
            Dim NumberOfBoolOptions As Integer = DS.Staging(0).S(0).Mult_Codes.GetUpperBound(0)
            Dim NumberOfUserDefinedCodes As Integer = UserSoilCodes.GetUpperBound(0)
            ' ReDim without Preserve resets every inclusion flag to False, so user-code selections
            ' are cleared rather than copied.
            ReDim DS.Staging(0).S(0).Mult_CodesIsIncluded(NumberOfUserDefinedCodes)
            If NS < 1 Then Exit Sub
            ' The loop includes NS, so each wall's stage list must have NS+1 entries or the
            ' exception handler silently ends the copy.
            For i = 0 To NS
                ReDim DS.Staging(0).S(i).Mult_CodesIsIncluded(NumberOfUserDefinedCodes)
                ' Stage 0 of wall 0 is not re-dimensioned because it is the source of the values
                ' being copied.
                If i < 1 Then Else ReDim DS.Staging(0).S(i).Mult_Codes(NumberOfBoolOptions)
                For j = 0 To NumberOfBoolOptions
                    DS.Staging(0).S(i).Mult_Codes(j) = DS.Staging(0).S(0).Mult_Codes(j)
                Next
            Next
            ' Wall 1 takes its values from wall 0, stage 0 as well, so both walls end with
            ' identical option arrays.
            If DS.UseRightWall Then
                For i = 0 To NS
                    ReDim DS.Staging(1).S(i).Mult_CodesIsIncluded(NumberOfUserDefinedCodes)
                    ReDim DS.Staging(1).S(i).Mult_Codes(NumberOfBoolOptions)
                    For j = 0 To NumberOfBoolOptions
                        DS.Staging(1).S(i).Mult_Codes(j) = DS.Staging(0).S(0).Mult_Codes(j)
                    Next
                Next
            End If
        Catch ex As Exception

        End Try


    End Sub

End Module
