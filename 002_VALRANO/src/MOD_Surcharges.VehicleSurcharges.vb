' Writes arrays of surcharge grids and vehicles to text blocks and reads them back, adds and
' removes vehicles, draws vehicles in plan and in section, and turns vehicle axle loads and strip
' surcharges into lateral pressures on a wall. Each text block is a start marker line, an
' upper-bound line (-1 for no entries), the entries' own text and an end marker line; the
' FromString routines walk that layout with a shared cursor n, so writer and reader must keep the
' same order. Vehicle loads are handled as two wheel point loads per axle, each carrying half the
' axle load. Strip surcharges go through a dispatcher that picks a distribution method from option
' flags.
Option Strict Off
Option Explicit On

Partial Module MOD_Surcharges
#Region "DISTRIBUTION CODE"

    ''' <summary>
    ''' Builds the grid block from the start marker, the upper bound and each grid's own text, then
    ''' the end marker; with two grids the second line is "1" and both grids' text follows it.
    ''' </summary>
    Function SurchargeGrids_ToString(ByRef U() As SurchargeGrid, ByRef DIVs As String) As String
        Dim MyString As String

        Dim MyUB As Integer
        Dim i As Integer
        Dim temp As String
        Try

            MyString += "**** START SURCHARGE GRID DATA****" & vbCrLf
            ' When U is Nothing, GetUpperBound throws and the bound becomes -1, which
            ' SurchargeGrids_FromString reads back as "no grids".
            MyUB = U.GetUpperBound(0)

        Catch ex As Exception
            MyUB = -1
        End Try

        MyString += MyUB & vbCrLf
        If MyUB < 0 Then
            'nop
        Else

            Try
                With U
                    For i = 0 To .GetUpperBound(0)
                        temp = U(i).ToString(DIVs)
                        MyString += temp
                    Next i
                End With
            Catch ex As Exception
                ' Unlike Vehicles_ToString, a failing grid here ends the whole call with its
                ' exception instead of returning partial text.
                Throw
            End Try

        End If
        MyString += "**** END SURCHARGE GRID DATA****" & vbCrLf

        Return MyString
    End Function
    ''' <summary>
    ''' Reads the block written by SurchargeGrids_ToString, starting at cursor n and leaving n at
    ''' the first character after the end marker line; each line of length L at n moves n to n + L +
    ''' 2 to step over vbCrLf.
    ''' </summary>
    Sub SurchargeGrids_FromString(ByRef e As String, ByRef n As Integer, ByRef U() As SurchargeGrid, ByRef DIVS As String, ByRef MyVER As Double)

        Dim mydata As String

        Dim i As Integer
        Dim MyUB As Integer

        ' The marker text is skipped without being checked. If no vbCrLf remains, IndexOf gives
        ' -1, the Substring length goes negative and an ArgumentOutOfRangeException is raised to
        ' the caller.
        i = e.IndexOf(vbCrLf, n)
        mydata = e.Substring(n, i - n)
        n = n + mydata.Length + 2

        i = e.IndexOf(vbCrLf, n)
        mydata = e.Substring(n, i - n)
        ' CInt throws on text that is not a number, and nothing here catches it.
        MyUB = CInt(mydata)
        n = n + mydata.Length + 2

        Try
            If MyUB < 0 Then
                ' A bound of -1 clears the caller's array, so an empty block leaves U as Nothing
                ' rather than an empty array.
                U = Nothing
            Else
                ' The array is resized, but every slot is then filled with a fresh default grid,
                ' so earlier contents are not kept; FromString then fills each one from the text.
                ReDim Preserve U(MyUB)
                Dim TMP(0) As Double
                For i = 0 To MyUB
                    U(i) = New SurchargeGrid(CStr(i), 0, 0,
                        1, 1, 0.0#, 0.0#,
                        0.0#, 1.0#, 1.0#, 0.0#, True)
                Next i
            End If
        Catch ex As Exception
            ' If building the placeholders fails, the entries are not read, so the cursor still
            ' points at the first entry when the end-marker read below runs.
            MyUB = -1
        End Try

        If MyUB < 0 Then
        Else
            'NEW STYLE 6/3/2014 TO UPDATE EVERYTIME.
            Try
                For i = 0 To MyUB
                    ' Grid FromString takes (MyVER, DIVS, e, n), while Vehicle FromString takes
                    ' (e, n, DIVS, MyVER). A failing entry stops reading the rest and its
                    ' exception is passed on.
                    U(i).FromString(MyVER, DIVS, e, n)
                Next i
            Catch ex As Exception
                Throw
            End Try

        End If
        ' Consumes the end marker line without checking its text, leaving n at the start of
        ' whatever block follows.
        i = e.IndexOf(vbCrLf, n)
        mydata = e.Substring(n, i - n)
        n = n + mydata.Length + 2

    End Sub
    ''' <summary>
    ''' Appends one vehicle to U, creating the array when U is Nothing (bound -1 becomes 0). The Z1
    ''' upper bound is passed to the constructor. Any exception is dropped, so a failure can leave
    ''' the array grown with an unset last slot.
    ''' </summary>
    Sub Vehicle_Add(ByRef U() As Vehicle, ByRef MyN As Integer, ByRef Z1() As Double, ByRef X1 As Double, ByRef Y1 As Double, ByRef UnitSystem As Integer)
        'ADDS A VEHICLE TERM TO THE VECTOR SET.
        ''U IS THE VECTOR SET

        Dim UB As Integer
        Try
            UB = U.GetUpperBound(0)
        Catch ex As Exception
            UB = -1
        End Try

        Dim nZ As Integer

        Try
            UB += 1
            ReDim Preserve U(UB)
            nZ = Z1.GetUpperBound(0)

            If UB = 0 Then

                U(UB) = New Vehicle(MyN, nZ, "Vehicle " & CStr(UB), 1, UnitSystem)

            Else

                U(UB) = New Vehicle(MyN, nZ, "Vehicle " & CStr(UB), 1, UnitSystem)

                ' Copy is called on the source with the target as argument (Vehicle_Delete relies
                ' on the same direction), so the new entry starts as a copy of the previous
                ' vehicle: with three vehicles, U(3) takes U(2)'s data.
                U(UB - 1).Copy(U(UB))

                ' The name is set again after Copy so the new entry is labelled by its own index,
                ' e.g. "Vehicle 3".
                U(UB).name = "Vehicle " & CStr(UB)

            End If

        Catch ex As Exception

        End Try


    End Sub
    ''' <summary>
    ''' Removes entry MyN by copying each later vehicle one slot down and trimming the last slot;
    ''' for bound 3 and MyN 1, U(2) goes to U(1), U(3) to U(2), and the array ends at 2.
    ''' </summary>
    Sub Vehicle_Delete(ByRef U() As Vehicle, ByRef MyN As Integer)
        'REMOVES A VEHICLE TERM FROM THE VECTOR SET U()

        Dim i As Integer
        Dim UB As Integer
        Try
            UB = U.GetUpperBound(0)
        Catch ex As Exception
            UB = -1
        End Try

        Try


            ' A single-entry array becomes Nothing whatever MyN is, and an index above the bound
            ' only trims the last entry because the shifting loop does not run.
            If UB = 0 Then
                U = Nothing
            ElseIf UB > 0 Then
                If UB = MyN Then
                    ReDim Preserve U(UB - 1)
                Else
                    For i = MyN + 1 To UB
                        U(i).Copy(U(i - 1))
                    Next i
                    ReDim Preserve U(UB - 1)
                End If
            End If

        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Draws every vehicle in plan view, passing each vehicle to its own DrawPlan along with the
    ''' shared graph and project settings. Nothing is drawn when S is Nothing.
    ''' </summary>
    Sub DrawPlan_Vehicles(ByRef g As Graphics, ByRef S() As Vehicle,
          ByRef MyN As Integer, ByRef MyG As MODgraphs.GraphSetting,
          ByRef MyXo As Integer, ByRef MyYo As Integer,
          ByRef Xc As Double, ByRef Yc As Double,
          ByRef MyI As MODprojectInfo.ProjectInformation)

        If S Is Nothing Then
            GoTo failed
        End If
        Dim i As Integer
        Dim UB As Integer
        Try
            UB = S.GetUpperBound(0)
        Catch ex As Exception
            GoTo Failed
        End Try
        Try


            For i = 0 To UB

                ' Each vehicle's drawing error is dropped on its own, so one bad vehicle does not
                ' stop the rest from being drawn.
                Try
                    S(i).DrawPlan(g, S(i), MyN, MyG, MyXo, MyYo, Xc, Yc, MyI)

                Catch ex As Exception

                End Try
            Next i
        Catch ex As Exception

        End Try


        GoTo Finished
Failed:

Finished:
    End Sub
    ''' <summary>
    ''' Draws in section only those vehicles whose stage elevation lies inside the graph's vertical
    ''' range and whose footprint overlaps the Ymin..Ymax band and the graph's X range. Rejected or
    ''' failing vehicles are skipped by jumping to nextI.
    ''' </summary>
    Sub Vehicles_DrawSection(ByRef g As Graphics,
       ByRef MyN1 As Integer,
       ByRef V() As Vehicle,
      ByRef MyG As MODgraphs.GraphSetting,
      ByRef MyXo As Integer, ByRef MyYo As Integer,
      ByRef Xc As Double, ByRef Yc As Double,
      ByRef MyI As MODprojectInfo.ProjectInformation,
      ByRef Ymin As Double, ByRef Ymax As Double)

        If V Is Nothing Then
            GoTo failed
        End If
        Dim i As Integer
        Dim UB As Integer
        Try
            UB = V.GetUpperBound(0)
        Catch ex As Exception
            GoTo Failed
        End Try

        'only draw the vehicle if the stage is within the range of ymin and ymax and it is active

        Dim i2 As Integer, iub2 As Integer
        Dim testy As Double, testx As Double, testMax As Double
        For i = 0 To UB
            Try
                ' The stage index is clamped to the vehicle's last stage entry: MyN1 = 5 with
                ' IsActive bounded at 3 uses stage 3.
                i2 = Math.Min(MyN1, V(i).IsActive.GetUpperBound(0))
                iub2 = V(i).xA.GetUpperBound(0)
                ' The elevation test is half-open: Z equal to MyG.Ymax is skipped, Z equal to
                ' MyG.Ymin is drawn.
                If V(i).Z(i2) >= MyG.Ymax Then
                    GoTo nextI
                ElseIf V(i).Z(i2) < MyG.Ymin Then
                    GoTo nextI
                Else
                    'zArrays begin at zmax

                    testy = Math.Min(V(i).yA(iub2, 0, i2), V(i).yA(iub2, 1, i2))
                    ' The footprint extent uses only the first axle (0) and the last axle (iub2),
                    ' each on both sides (0 and 1). For corner y values 2, 5, 3 and 6 with Ymin =
                    ' 7, the maximum 6 is below 7, so the vehicle is skipped.
                    testy = Math.Min(V(i).yA(0, 0, i2), testy)
                    testy = Math.Min(V(i).yA(0, 1, i2), testy)
                    testMax = Math.Max(V(i).yA(iub2, 0, i2), V(i).yA(iub2, 1, i2))
                    testMax = Math.Max(V(i).yA(0, 0, i2), testMax)
                    testMax = Math.Max(V(i).yA(0, 1, i2), testMax)
                    If testMax < Ymin Then GoTo nextI
                    If testy > Ymax Then GoTo nextI

                    testx = Math.Min(V(i).xA(iub2, 0, i2), V(i).xA(iub2, 1, i2))
                    testx = Math.Min(V(i).xA(0, 0, i2), testx)
                    testx = Math.Min(V(i).xA(0, 1, i2), testx)
                    testMax = Math.Max(V(i).xA(iub2, 0, i2), V(i).xA(iub2, 1, i2))
                    testMax = Math.Max(V(i).xA(0, 0, i2), testMax)
                    testMax = Math.Max(V(i).xA(0, 1, i2), testMax)
                    ' The x extent is checked against the graph's own limits, while the y extent
                    ' above uses the Ymin and Ymax passed in.
                    If testMax < MyG.Xmin Then GoTo nextI
                    If testx > MyG.Xmax Then GoTo nextI

                    V(i).DrawSection(g, V(i), i2, MyG, MyXo, MyYo, Xc, Yc, MyI)
                End If
            Catch ex As Exception

            End Try
nextI:
        Next i
        GoTo Finished
Failed:

Finished:
    End Sub
#End Region
    ''' <summary>
    ''' Writes the vehicle block in the same layout as SurchargeGrids_ToString. An exception while
    ''' writing entries is dropped, so the result can hold only some vehicles followed by the end
    ''' marker.
    ''' </summary>
    Function Vehicles_ToString(ByRef V() As Vehicle, ByRef DIVs As String) As String
        Dim MyString As String

        Dim MyUB As Integer
        Dim i As Integer
        Dim temp As String
        Try

            MyString += "**** START VEHICLE DATA****" & vbCrLf
            MyUB = V.GetUpperBound(0)

        Catch ex As Exception
            MyUB = -1
        End Try

        MyString += MyUB & vbCrLf
        If MyUB < 0 Then
            'nop
        Else

            Try
                With V
                    For i = 0 To .GetUpperBound(0)
                        temp = V(i).ToString(DIVs)
                        MyString += temp
                    Next i
                End With
            Catch ex As Exception

            End Try

        End If
        MyString += "**** END VEHICLE DATA****" & vbCrLf

        Return MyString
    End Function

    ''' <summary>
    ''' Reads the vehicle block with the same cursor rules as SurchargeGrids_FromString. Each slot
    ''' gets a placeholder vehicle that its own FromString then fills.
    ''' </summary>
    Sub Vehicles_FromString(ByRef e As String, ByRef n As Integer, ByRef U() As Vehicle, ByRef DIVS As String, ByRef MyVER As Double)

        Dim mydata As String

        Dim i As Integer
        Dim MyUB As Integer

        i = e.IndexOf(vbCrLf, n)
        mydata = e.Substring(n, i - n)
        n = n + mydata.Length + 2

        i = e.IndexOf(vbCrLf, n)
        mydata = e.Substring(n, i - n)
        MyUB = CInt(mydata)
        n = n + mydata.Length + 2

        Try
            If MyUB < 0 Then
                U = Nothing
            Else
                ReDim Preserve U(MyUB)
                Dim TMP(0) As Double
                For i = 0 To MyUB
                    U(i) = New Vehicle(0, 0, CStr(i), 0, 1)
                Next i
            End If
        Catch ex As Exception
            MyUB = -1
        End Try

        If MyUB < 0 Then
        Else
            'NEW STYLE 6/3/2014 TO UPDATE EVERYTIME.
            Try
                For i = 0 To MyUB
                    ' The first failing vehicle stops the reading and its exception goes to the
                    ' caller, with n left partway through the block.
                    U(i).FromString(e, n, DIVS, MyVER)
                Next i
            Catch ex As Exception
                Throw
            End Try

        End If
        i = e.IndexOf(vbCrLf, n)
        mydata = e.Substring(n, i - n)
        n = n + mydata.Length + 2

    End Sub


    ''' <summary>
    ''' Adds one vehicle's lateral pressures to the wall results at stage MyN1, using wall rows from
    ''' the start elevation downward. Every axle gives two wheel loads of half the axle load, fed
    ''' through CALC_PointLoadQx once with the I-side Poisson values and once with the J-side ones.
    ''' </summary>
    Sub Vehicle_PlaceQxToWall(ByRef MyN1 As Integer,
       ByRef U As Vehicle, ByRef ST As ValraNo.Stage,
       ByRef MyW As WallResults, ByRef Windex As Integer,
       ByRef MyU As Integer,
       ByRef tempUserCode As ValraNo.General_SoilCode,
       ByRef SoilCase1 As Integer,
       ByRef DS As ValraNo.DesignSection, ByRef DR_Side As Integer,
       ByRef EchoString As String, ByRef MyIndex As Integer,
       ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double,
                                        ByRef P3 As VALRANO.Project3D_Deep
        )

        Dim i As Integer
        Dim ptr As Integer
        Dim i2 As Integer
        Dim Qx1() As Double
        Dim Qx2() As Double

        Dim myY As Double

        Dim myY2 As Double
        Dim iExc As Integer
        Dim YL() As Double, YR() As Double, XR() As Double

        Dim nPeqI() As Double, nPeqJ() As Double

        Dim i1 As Integer

        Dim LoadFactor As Double

        Dim PointLoadSF As Double

        Dim tempD As Double

        Dim i0 As Integer
        i0 = Math.Min(MyN1, U.IsActive.GetUpperBound(0))
        ' An inactive vehicle at the clamped stage adds nothing.
        If Not U.IsActive(i0) Then Exit Sub

        'FIND MY ELEVATION OF THE SURFACE PRESSURE
        myY = Math.Min(ST.SurfaceL(ST.SurfaceL.GetUpperBound(0)).Y, U.Z(i0))
        ' Start elevations are capped at the vehicle's own Z: myY uses the last point of the left
        ' surface and myY2 the first point of the right surface.
        myY2 = Math.Min(ST.SurfaceR(0).Y, U.Z(i0))

        'GET MY LOAD AMOUNT.

        LoadFactor = LoadFactor_Vehicle(i0, U, MyIndex, DS, ST, tempUserCode, SoilCase1, EchoString, DR_Side, UseStandardFactorB, StandardFactor)

        ' The factor from LoadFactor_Vehicle is scaled by the stage's mElasticLoads before any
        ' wheel is processed.
        LoadFactor *= ST.mElasticLoads '11/17/2015

        PointLoadSF = 1.0#
        'THIS WAS A BUG FIXED 5/6/2016

        '11/30/2015 MOVED FROM 6
        If MyU >= 2 Then
            PointLoadSF = 0.25 * UnitConvert(1).L / UnitConvert(MyU - 1).L
        End If

        Try

            '1/12/2016 FIXED BY ADDING VEHICLES TO USE TWO SEPERATE SET OF
            'QX VALUE

            If U.X(0) <= MyW.x Then
                ' A vehicle whose X(0) is at or left of the wall x loads the left face: distances
                ' are taken from MyW.x and the pressures are kept positive (i1 = -1). Otherwise
                ' the right face at MyW.x plus the section width is used, and the pressures are
                ' made negative (i1 = 1).
                iExc = MOD_Walls.Find_iAtEL(MyW, myY)

                tempD = MyW.x
                i1 = -1

            Else
                iExc = MOD_Walls.Find_iAtEL(MyW, myY2)

                'NOW, WE HAVE OUR Y GEOMETRY, LETS FIND OUR MISSING X GEOMETRY.

                tempD = MyW.x + DS.GetWallSection(Windex, P3).GetSectionWidth()

                i1 = 1
            End If


            If iExc >= MyW.QpresI.GetUpperBound(0) Then

                ' When the start row is at or past the last row of QpresI, nothing is added and
                ' the routine skips to the end.
                GoTo NextI
            End If
            'DETERMINE THE FIRST STEP, THIS BEGINS WITH X=MyW.X

            'Multi Dist = Calculate Poisson response function between each distibution


            i2 = MyW.QpresI.GetUpperBound(0) - iExc

            ' The working arrays cover the rows from iExc to the last one: with a last row of 40
            ' and iExc of 10, i2 is 30 and rows 10..40 are used.
            ReDim Qx1(i2)
            ReDim Qx2(i2)

            ReDim YL(i2)
            ReDim YR(i2)
            ReDim XR(i2)
            '
            ReDim nPeqI(i2)
            ReDim nPeqJ(i2)

            ' Each row keeps its wall elevation and Poisson values, while the horizontal reference
            ' XR and MyW.y stay the same for all rows.
            For i = 0 To i2
                ptr = i + iExc
                YL(i) = MyW.EL(ptr)
                XR(i) = tempD
                YR(i) = MyW.y

                nPeqI(i) = MyW.nPoissonI(ptr)
                nPeqJ(i) = MyW.nPoissonJ(ptr)

            Next i


            Dim ipt As Integer
            ' One temporary point load is reused for every wheel. IsActive is set only for side 0,
            ' which also covers side 1 because it is the same object.
            Dim tmpPtLoad As PointLoad = New PointLoad(i0, "TEMP")

            For ipt = 0 To U.AxleOffset.GetUpperBound(0)
                tmpPtLoad.X = U.xA(ipt, 0, i0)
                tmpPtLoad.Y = U.yA(ipt, 0, i0)
                tmpPtLoad.Z(i0) = U.zA(ipt, 0, i0)
                ' An axle load of 10 gives two wheel loads of 5, one at each side's xA/yA/zA
                ' position.
                tmpPtLoad.Pz(i0) = U.AxleLoad(ipt) / 2.0#
                tmpPtLoad.IsActive(i0) = True
                CALC_PointLoadQx(i0, Qx1, XR, YR, YL, nPeqI, tmpPtLoad, LoadFactor)
                CALC_PointLoadQx(i0, Qx2, XR, YR, YL, nPeqJ, tmpPtLoad, LoadFactor)
                tmpPtLoad.X = U.xA(ipt, 1, i0)
                tmpPtLoad.Y = U.yA(ipt, 1, i0)
                tmpPtLoad.Z(i0) = U.zA(ipt, 1, i0)
                tmpPtLoad.Pz(i0) = U.AxleLoad(ipt) / 2.0#

                CALC_PointLoadQx(i0, Qx1, XR, YR, YL, nPeqI, tmpPtLoad, LoadFactor)
                CALC_PointLoadQx(i0, Qx2, XR, YR, YL, nPeqJ, tmpPtLoad, LoadFactor)
            Next ipt

            ' The side rule is applied per row before the values are added: on the left a value of
            ' -2 becomes 0, and on the right a value of 3 becomes -3.
            For i = 0 To i2
                ptr = i + iExc

                If i1 = -1 Then
                    Qx1(i) = Math.Max(Qx1(i), 0.0#)
                    Qx2(i) = Math.Max(Qx2(i), 0.0#)
                ElseIf i1 = 1 Then
                    Qx1(i) = -Math.Max(Qx1(i), 0.0#)
                    Qx2(i) = -Math.Max(Qx2(i), 0.0#)
                End If
                ' Results are added to the column of MyN1, the requested stage, not the clamped
                ' index i0, so several vehicles add up in the same wall arrays.
                MyW.QpresI(ptr, MyN1) += Qx1(i)
                MyW.QpresJ(ptr, MyN1) += Qx2(i)

            Next i

' Any exception ends the routine quietly, leaving whatever rows were already added in QpresI and
' QpresJ.
NextI:

        Catch ex As Exception
            'THE ELEVATION HAS NOT BEEN FOUND IN THE WALL RESULTS ARRAY
            'NOTE EACH DISTRIBUTION ONLY APPLIES TO ONE SURCHARGE, THEREFORE

            'FIND HOW FAR ARE WE FROM THE WALL


        End Try


    End Sub
    ''' <summary>
    ''' Adds the vertical stress from one vehicle's wheels to the qZ grid through
    ''' CALC_PointLoadQzArray, using LF as given. Each wheel is half its axle load.
    ''' </summary>
    Sub Vehicle_surchargeArrayQZ(ByRef MyN1 As Integer,
        ByRef qZ(,) As Double, ByRef X(,) As Double,
       ByRef Y(,) As Double,
       ByRef Z(,) As Double,
       ByRef v(,) As Double,
       ByRef U As Vehicle, ByRef LF As Double)

        'U is the surcharge point load term
        Dim i As Integer

        Dim i0 As Integer
        i0 = Math.Min(MyN1, U.IsActive.GetUpperBound(0))

        Dim PointLoad1 As VALRANO.PointLoad
        PointLoad1 = New PointLoad(i0, "TEMP")


        Dim LoadFactor As Double = LF


        i0 = Math.Min(MyN1, U.IsActive.GetUpperBound(0))
        ' An inactive vehicle at the clamped stage adds nothing.
        If Not U.IsActive(i0) Then GoTo NextI
        Try

            For i = 0 To U.AxleOffset.GetUpperBound(0)
                Try
                    PointLoad1.X = U.xA(i, 0, i0)
                    PointLoad1.Y = U.yA(i, 0, i0)
                    PointLoad1.Z(i0) = U.zA(i, 0, i0)
                    PointLoad1.Pz(i0) = U.AxleLoad(i) / 2.0#
                    PointLoad1.IsActive(i0) = True
                    ' A wheel whose Z is at or below the grid's first point Z(0,0) is skipped.
                    ' Both sides use this same test, written once as a negated condition and once
                    ' as a jump.
                    If Not PointLoad1.Z(i0) <= Z(0, 0) Then
                        CALC_PointLoadQzArray(i0, qZ, X, Y, Z, v, PointLoad1, LoadFactor)
                    End If

                    PointLoad1.X = U.xA(i, 1, i0)
                    PointLoad1.Y = U.yA(i, 1, i0)
                    PointLoad1.Z(i0) = U.zA(i, 1, i0)
                    PointLoad1.Pz(i0) = U.AxleLoad(i) / 2.0#


                    If PointLoad1.Z(i0) <= Z(0, 0) Then
                        GoTo NextL
                    End If

                    CALC_PointLoadQzArray(i0, qZ, X, Y, Z, v, PointLoad1, LoadFactor)

' Each axle's error is dropped on its own, so the other axles are still applied.
NextL:

                Catch ex As Exception

                End Try
            Next i

        Catch ex As Exception

        End Try


NextI:


    End Sub
#Region "Vehicle_VectorSet"

    ''' <summary>
    ''' Returns the index of the first vehicle whose Detect reports a hit at (X, Z) in stage MyN, or
    ''' -1 when none does or on any error, including V being Nothing.
    ''' </summary>
    Function Vehicles_DetectSection(ByVal MyN As Integer, ByRef X As Double, ByRef Z As Double, ByRef V() As Vehicle, ByRef DS As ValraNo.DesignSection) As Integer
        Dim i As Integer

        Vehicles_DetectSection = -1
        Dim IsFound As Boolean
        Dim ma As Double, mb As Double
        Try
            ' The band is the first staging wall's Y plus or minus half its L: Y = 10 and L = 4
            ' give 8..12.
            ma = DS.Staging(0).MyWall.Y - DS.Staging(0).MyWall.L * 0.5
            mb = DS.Staging(0).MyWall.Y + DS.Staging(0).MyWall.L * 0.5
            For i = 0 To V.GetUpperBound(0)
                IsFound = V(i).Detect(V(i), MyN, X, Z, ma, mb)
                If IsFound Then
                    Vehicles_DetectSection = i
                    GoTo Finished
                End If
            Next i

        Catch ex As Exception
            Vehicles_DetectSection = -1
        End Try

Finished:

    End Function

#End Region

#Region "Coding"

    Sub Swap_Surcharge_Points(ByRef S1 As Surcharge)
        'THIS ROUTINE SWAPS THE TWO POINTS OF THE SURCHARGE
        Dim i As Integer
        ' Swaps the two ends of the surcharge. For every stage, the end's Z, qX and qZ move with
        ' its X, so each end keeps its own values.
        SwapValues(S1.X(0), S1.X(1))
        For i = 0 To S1.IsActive.GetUpperBound(0)
            SwapValues(S1.Z(0, i), S1.Z(1, i))
            SwapValues(S1.qX(0, i), S1.qX(1, i))
            SwapValues(S1.qZ(0, i), S1.qZ(1, i))
        Next i

    End Sub
    Sub StripSurcharges_ApplyFromVerticalStressAndKa(ByRef S1 As Surcharge,
            ByRef MyW As WallResults,
            ByRef ST As ValraNo.Stage,
            ByRef DS As ValraNo.DesignSection, ByRef MyN As Integer,
            ByVal THETAdegV As Double, ByRef MyLF As Double, ByRef IsTwoWay As Boolean,
            ByRef OptConsiderSoilPHI As Double, ByRef tempUserCode As ValraNo.General_SoilCode, ByRef OptUseElasticityToSV As Boolean,
            ByRef MySoils() As Soil,
            ByRef MyB As Boring,
            ByRef OptDistApproach As Integer,
            ByRef MyWi As WallInstance,
            ByRef P3 As VALRANO.Project3D_Deep
        )
        Dim IsOneDirectionDistribution As Boolean


        ' Approach 5 uses the CIRIA routine whatever the other flags say. Otherwise, with
        ' elasticity off, IsTwoWay picks the two-way routine, or the one-direction routine that
        ' ignores loads below the excavation only when the approach is 7. With elasticity on, the
        ' elastic routine is used and THETAdegV, IsTwoWay and OptConsiderSoilPHI do not take part.
        If OptDistApproach = 5 Then

            StripSurcharge_CiriaSP95_1993_MEthod(MyN, MyW, DS, ST, S1, tempUserCode, MySoils, MyLF, MyWi, P3)

        Else

            If OptUseElasticityToSV = False Then
                If IsTwoWay Then
                    StripSurcharges_ApplyFromVerticalStressAndKaTwoWay(S1, MyW, ST, DS, MyN, THETAdegV, MyLF, MyWi)
                Else
                    If OptDistApproach = 7 Then IsOneDirectionDistribution = True
                    StripSurcharge_ApplyFromVerticalStressAndKaOneDirection(S1, MyW, ST, DS, MyN, THETAdegV, MyLF, OptConsiderSoilPHI, tempUserCode, MyWi, IsOneDirectionDistribution, P3)
                End If
            Else
                'CALL A ROUTINE WHERE POISSON VALUES ARE USED TO SIMULATE THEORY OF ELASTIC LAYER SOLUTIONS.
                StripSurcharge_ElasticToVerticalThenKa(S1, MyN, MyW, ST, MyLF, DS, MyB, MySoils, tempUserCode, MyWi, P3)
            End If

        End If

    End Sub
    'SURCHARGE ON CONTACT WITH WALL
    Sub StripSurcharges_ApplyFromVerticalStressAndKaTwoWay(ByRef S1 As Surcharge, ByRef MyW As WallResults,
            ByRef ST As ValraNo.Stage,
            ByRef DS As ValraNo.DesignSection, ByRef MyN As Integer,
            ByVal THETAdegV As Double, ByRef MyLF As Double, ByRef MyWi As WallInstance)
        '''''''''''''''''''''''''''''''''''''''''''
        'ASSUMPTIONS:

        '1) LINEAR APPLICATIION OF SURCHARGE FROM THE TOP OF WALL TO SURFACE LOCATION
        '2) HOMOGENEOUS BACKFILL
        'THERE MAY BE OTHER ASSUMPTIONS EMBEDDED WITHIN THE ROUTINE.

        Dim SVL() As Double
        ' Spreads the strip load into vertical stresses on both sides at the wall elevations and
        ' copies them as lateral inputs. It trims the left profile's ends and then passes both
        ' sets to SurchargeApplyLateralFromVertical.
        Dim SVR() As Double
        Dim QHL() As Double
        Dim QHR() As Double
        Dim UBND As Integer
        Dim XL As Double, XR As Double
        Dim THETArad As Double

        Dim i As Integer

        UBND = MyW.EL.GetUpperBound(0)
        ReDim SVL(UBND)
        ReDim SVR(UBND)
        ReDim QHL(UBND)
        ReDim QHR(UBND)


        ' XL and XR are the outer ends of the left and right ground surfaces.
        XL = ST.SurfaceL(0).X
        XR = ST.SurfaceR(ST.SurfaceR.GetUpperBound(0)).X


        ' The spread angle is measured from the horizontal: THETAdegV = 30 gives 60 degrees, about
        ' 1.047 rad.
        THETArad = (90.0# - THETAdegV)
        THETArad = THETArad * Math.PI / 180.0#

        'SURCHARGES ON THE BACK SIDE ARE IGNORED. 1/10/2016.
        StripSurcharge_ApplyToVerticalStress(S1, MyW, ST, DS, MyN, XL, XR, SVL, SVR, THETArad, MyLF)

        Array_Copy(SVL, QHL, -1)
        Array_Copy(SVR, QHR, -1)

        'NOW WE NEED TO ZERO OUT SVL AND SVR, SO WE DONT ADD STUFF TO UNDER THE WALL ON THE OTHER SIDE

        For i = 1 To UBND
            ' Scanning down, the first row where the left vertical stress starts is zeroed in QHL
            ' only. For SVL = 0,0,5,5,5,0 that is row 2.
            If (SVL(i) <> 0.0#) And (SVL(i - 1) = 0.0#) Then
                QHL(i) = 0.0#
                Exit For
            End If

        Next i

        ' Scanning up, the last loaded row before the stress ends is zeroed in SVL. In the same
        ' example SVL(4) becomes 0. The right-side arrays go on untrimmed.
        For i = UBND To 1 Step -1
            If SVL(i) = 0.0# And SVL(i - 1) <> 0.0# Then
                SVL(i - 1) = 0.0#
                Exit For
            End If
        Next i


        SurchargeApplyLateralFromVertical(MyW, MyN, ST, QHL, SVL, QHR, SVR, MyWi)

    End Sub

    ''' <summary>
    ''' Spreads the strip load one way into vertical stresses and factors for each wall elevation.
    ''' It can clear every row from the excavation level down, then hands rows 0..UBND to
    ''' Surcharge_ApplySVE_toQ.
    ''' </summary>
    Sub StripSurcharge_ApplyFromVerticalStressAndKaOneDirection(ByRef S1 As Surcharge, ByRef MyW As WallResults,
            ByRef ST As ValraNo.Stage,
            ByRef DS As ValraNo.DesignSection, ByRef MyN As Integer,
            ByVal THETAdegV As Double, ByRef MyLF As Double,
            ByRef OptConsiderSoilPHI As Double, ByRef tempUserCode As General_SoilCode, ByRef MyWi As WallInstance, ByVal OptIgnoreBelowExc As Boolean,
            ByRef P3 As VALRANO.Project3D_Deep)
        '''''''''''''''''''''''''''''''''''''''''''
        '''''''''''''''''''''''''''''''''''''''''''
        'ASSUMPTIONS:

        '1) LINEAR APPLICATIION OF SURCHARGE FROM THE TOP OF WALL TO SURFACE LOCATION
        '2) HOMOGENEOUS BACKFILL
        'THERE MAY BE OTHER ASSUMPTIONS EMBEDDED WITHIN THE ROUTINE.

        'MOVED TO PROCESS DEEPWALL MATH IN DEEPXDLL
        '3/8/2016
        Dim SVL() As Double
        Dim SVR() As Double
        Dim KvL() As Double
        Dim KvR() As Double
        Dim UBND As Integer
        Dim XL As Double, XR As Double
        Dim THETArad As Double

        Dim i As Integer, iend As Integer, iOpt As Integer
        Dim iExc As Integer

        UBND = MyW.EL.GetUpperBound(0)
        ReDim SVL(UBND)
        ReDim SVR(UBND)
        ReDim KvL(UBND)
        ReDim KvR(UBND)


        XL = ST.SurfaceL(0).X
        XR = ST.SurfaceR(ST.SurfaceR.GetUpperBound(0)).X


        THETArad = (90.0# - THETAdegV)
        THETArad = THETArad * Math.PI / 180.0#

        Dim Xrel As Double

        ' Distances are measured from the wall unless the surcharge starts beyond the first
        ' right-surface point, in which case that point's X is the reference.
        Xrel = MyW.x
        '1/23/2017
        If S1.X(0) > ST.SurfaceR(0).X Then

            Xrel = ST.SurfaceR(0).X

        End If
        StripSurcharge_ApplyToVerticalOneDirection(S1, MyN, Xrel, ST, DS, XL, XR, THETArad, MyW.EL, SVL, SVR, KvL, KvR, MyLF, OptConsiderSoilPHI, tempUserCode, P3)


        'This routine will disable load transfer to the wall when load is beneath the excavation.
        'IF QA AND QP ARE ALREADY DEFINED from other loads.
        '1/23/2017
        If OptIgnoreBelowExc Then
            ' When asked to ignore loads below the excavation, all four arrays are cleared from
            ' the excavation row to MyW.Nd(), so those rows add nothing. A negative excavation
            ' index leaves them as they are.
            iExc = MOD_Walls.Find_iExc(MyW, ST)
            If Not iExc < 0 Then
                iOpt = iExc
                iend = MyW.Nd()

                For i = iOpt To iend
                    SVL(i) = 0.0#
                    SVR(i) = 0.0#
                    KvL(i) = 0.0#
                    KvR(i) = 0.0#
                Next i

            End If

        End If

        'POISSON INTEGRAL METHOD 2/26/2017
        'MOVED OUT TO RESULT CLASS FUNCTION
        Surcharge_ApplySVE_toQ(MyW, MyN, ST, SVR, SVL,
                               KvR, KvL,
                               0,
                               UBND, MyWi)

    End Sub
    ''' <summary>
    ''' Returns Ka times SV1 for an active spring at stage MyN. Coulomb is used with the wall
    ''' friction angle when that angle is not zero, and Rankine otherwise: Ka = 0.3 and SV1 = 20
    ''' give 6. An inactive spring or SV1 of 0 returns the default 0.
    ''' </summary>
    Function SurchargeOnSpringFromKaSV(ByRef S As ModMain.SoilSpring, ByRef MyN As Integer, ByRef SV1 As Double, ByRef MyW As WallInstance) As Double
        'PUT THIS SECTION TOGETHER AFTER FIXING A PROBLEM IN DEEPEX 2
        '12/27/2016
        If S.IsActive(MyN) And Not SV1 = 0.0# Then

            Dim Ka As Double
            Dim mydelta As Double = Return_ActiveWallFrictionDeltaRAD(MyW, S.Fr(MyN))
            If Not mydelta = 0 Then
                Ka = Coulomb_Ka(S.Fr(MyN), Math.PI / 2, 0.0#, mydelta, True, True)
            Else
                Ka = Rankine_Ka(S.Fr(MyN), True)
            End If

            Dim deltaKa As Double = Ka

            SurchargeOnSpringFromKaSV = deltaKa * SV1
        End If
    End Function
    Function SurchargeOnSpringFromKoSV(ByRef S As ModMain.SoilSpring, ByRef MyN As Integer, ByRef SV1 As Double, ByRef MyW As WallInstance) As Double
        'PUT THIS SECTION TOGETHER AFTER FIXING A PROBLEM IN DEEPEX 2
        '12/27/2016

        '5/26/2022
        'Fixed a bug here. Active effects should not be included when computing effects of KaKo.
        If S.IsActive(MyN) And Not SV1 = 0.0# Then

            ' Uses the spring's stored Ko for the stage without any active-pressure term: Ko = 0.5
            ' and SV1 = 20 give 10.
            Dim Ko As Double = S.Ko(MyN)
            SurchargeOnSpringFromKoSV = Ko * SV1
        End If
    End Function

    Function SurchargeOnSpringFromKaKoSV(ByRef S As ModMain.SoilSpring, ByRef MyN As Integer, ByRef SV1 As Double, ByRef MyW As WallInstance, ByRef ST As ValraNo.Stage) As Double

        Dim DeltaKa As Double = SurchargeOnSpringFromKaSV(S, MyN, SV1, MyW)
        Dim DeltaKo As Double = SurchargeOnSpringFromKoSV(S, MyN, SV1, MyW)

        ' Blends linearly between the two by the stage's Drive_KaKoRat: 6 and 10 with a ratio of
        ' 0.25 give 6 + 4 × 0.25 = 7. A ratio of 0 gives pure Ka and 1 gives pure Ko.
        SurchargeOnSpringFromKaKoSV = DeltaKa + (DeltaKo - DeltaKa) * ST.Drive_KaKoRat

    End Function


    'SURCHARGE ON CONTACT WITH WALL
    Sub StripSurcharges_ApplyToVerticalStress(ByRef S1() As Surcharge, ByRef MyW As WallResults, ByRef ST As ValraNo.Stage, ByRef DS As ValraNo.DesignSection, ByRef MyN As Integer, ByRef SVL() As Double, ByRef SVR() As Double, ByRef THETArad As Double,
                            ByRef TempUserCode As ValraNo.General_SoilCode, ByRef SoilCase1 As Integer,
   ByRef tempECHO As String, ByRef DR_Side As Integer,
   ByRef UseStandardFactorB As Boolean, ByRef StandardFactor As Double,
   ByRef MySpaceS As String)
        '''''''''''''''''''''''''''''''''''''''''''
        'ASSUMPTIONS:

        '1) LINEAR APPLICATIION OF SURCHARGE FROM THE TOP OF WALL TO SURFACE LOCATION
        '2) HOMOGENEOUS BACKFILL
        'THERE MAY BE OTHER ASSUMPTIONS EMBEDDED WITHIN THE ROUTINE.

        Dim XL As Double, XR As Double
        ' Takes XL and XR from the outer ends of the stage's left and right surfaces and passes
        ' everything else unchanged to StripSurcharges_ApplyToVerticalStresses.
        XL = ST.SurfaceL(0).X
        XR = ST.SurfaceR(ST.SurfaceR.GetUpperBound(0)).X
        StripSurcharges_ApplyToVerticalStresses(S1, MyW, ST, DS, MyN, SVL, SVR, THETArad, XL, XR, TempUserCode, SoilCase1, tempECHO, DR_Side, UseStandardFactorB, StandardFactor, MySpaceS)
    End Sub
#End Region
End Module
