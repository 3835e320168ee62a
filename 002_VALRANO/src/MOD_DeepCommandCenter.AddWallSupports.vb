' Builds new wall supports (tiebacks, struts, rakers, raker piles and floor slabs) for a design
' section and appends them to a support list. Each Add entry point turns val into a head elevation
' on the chosen wall. It picks a default far end from a unit-dependent length and a default angle,
' then hands both points to a WithForm wrapper (floor slabs go straight to AddNewFloorSlab). Each
' wrapper calls its AddNew method, which advances the tag manager, appends a Support, sizes its
' per-stage arrays, derives angle and lengths, sets stage activation and end fixity, and redraws
' the section bitmaps. Only when LaunchForm is set is FRM_ModSupport constructed for the last
' entry of DS.Supports.
Imports VALRANO.MOD_DeepCalculator
Imports VALRANO.MOD_Footings
Imports VALRANO.MOD_Lsection
Imports VALRANO.MOD_Struts
Imports VALRANO.MOD_Tiebacks

Partial Module MOD_DeepCommandCenter

    Partial Public Class DeepCommandCenters

        ''' <summary>
        ''' Places a default tieback on wall Windex at stage MyN, treating a negative Windex as wall
        ''' 0. For a single wall, the far end lies Ltie along AngleDefault from the head. When
        ''' WindxEnd names a different wall, the tieback instead runs level from the excavation
        ''' surface to the inner face of that wall.
        ''' </summary>
        Public Sub AddTieback(ByRef P3 As Project3D_Deep, ByRef DS As DesignSection, ByRef DS_Index As Integer, ByRef MyN As Integer, ByRef Windex As Integer, ByRef val As Double,
         Optional IsDepth As Boolean = False, Optional LaunchForm As Boolean = False, Optional WindxEnd As Integer = -1)


            Dim XW, YW, MyAng, H As Double, i As Integer, L As Double, AngleDefault As Double


            ' xS is the head elevation derived from val; it becomes the support Z and the starting
            ' height of the far-end offset.
            Dim xS As Double = SetSupportElevation(val, DS, Windex, MyN, IsDepth)


            i = Math.Max(Windex, 0)

            AngleDefault = 25


            Dim DS_Sign As Integer = DrivingSideBasic(DS, Windex, MyN)

            ' A positive driving sign mirrors the default angle, so 25 becomes 155 and the far end
            ' swaps to the other side in X.
            If (DS_Sign > 0) Then AngleDefault = 180 - AngleDefault

            Dim X2, Y2, xL, yL As Double
            Dim Ltie As Double = 50
            ' Default tieback length is 50 when UnitSystem is 0 or 1, and 18 for any larger
            ' UnitSystem.
            If DS.ProjectInfo.UnitSystem > 1 Then Ltie = 18

            ' Two thirds of Ltie rounded to a whole number: 33 for 50, 12 for 18.
            Dim Lfix As Double = Math.Round(Ltie * 2 / 3, 0)

            yL = xS

            ' With sign -1 the head X is the first right-hand surface node of stage 0; with sign 1
            ' it is the wall X. Any other sign leaves XW at 0.
            If DS_Sign = -1 Then
                XW = DS.Staging(i).S(0).SurfaceR(0).X
            ElseIf DS_Sign = 1 Then
                XW = DS.MyWall(i).X
            End If

            ' Two-wall case only when an end wall is given and it differs from the start wall.
            If WindxEnd >= 0 And WindxEnd <> i Then

                ' The head moves to the last left-hand surface node of stage MyN.
                XW = DS.Stages(MyN).SurfaceL(DS.Stages(MyN).SurfaceL.GetUpperBound(0)).X

                ' The far end is the inner face of the end wall (its X plus section width).
                ' Setting H equal to yL keeps both ends level, so AddNewTieback derives an angle
                ' of 0 or 180.
                xL = DS.MyWall(WindxEnd).X + DS.GetWallSection(WindxEnd, P3).GetSectionWidth
                H = yL
                Lfix = 0


            Else


                ' Example with Ltie 50 at 25 degrees: xL = XW - 45.32 and H = yL - 21.13. At 155
                ' degrees, xL = XW + 45.32 with the same drop.
                xL = XW - Ltie * Math.Cos(AngleDefault * Math.PI / 180)
                H = yL - Ltie * Math.Sin(AngleDefault * Math.PI / 180)
            End If

            ' Head (XW, xS), far end (xL, H); heel block index -1 leaves the tieback unlinked from
            ' any heel block.
            AddNewTiebackWithForm(P3, DS.Supports, XW, xS, xL, H, Lfix, P3.Tiebacks(0), DS_Index, i, WindxEnd, MyN, -1, DS, DS_Index, LaunchForm)


        End Sub

        ''' <summary>
        ''' Creates the tieback; only with LaunchForm is FRM_ModSupport built for the last entry of
        ''' DS.Supports, which is the new tieback when MySPR is DS.Supports, as AddTieback passes
        ''' it.
        ''' </summary>
        Public Sub AddNewTiebackWithForm(ByRef P3 As Project3D_Deep, ByRef MySPR As List(Of Support), ByVal MyX1 As Double, ByVal MyY1 As Double, ByVal MyX2 As Double, ByVal MyY2 As Double, ByVal Lfix As Double, ByVal MyT As Tieback, nSectionCur As Integer, ByRef MyWallIndex As Integer, ByRef MyWallIndexEnd As Integer, ByRef StageCur As Integer, ByRef MyHeelBlockIndex As Integer, ByRef DS As DesignSection, ByRef DS_index As Integer, Optional LaunchForm As Boolean = False)

            AddNewTieback(MySPR, MyX1, MyY1, MyX2, MyY2, Lfix, nSectionCur, MyWallIndex, MyWallIndexEnd, StageCur, MyHeelBlockIndex, DS, P3)


            If LaunchForm Then

                Dim MyNewForm As New FRM_ModSupport(DS.Supports.Count - 1, StageCur, DS_index, False)
            End If


        End Sub

        ''' <summary>
        ''' Appends a tieback (Type 0) between head (MyX1, MyY1) and far end (MyX2, MyY2). Its angle
        ''' comes from the two points, and its free and fixed lengths come from the distance between
        ''' them.
        ''' </summary>
        Public Sub AddNewTieback(ByRef MySPR As List(Of Support), ByVal MyX1 As Double, ByVal MyY1 As Double, ByVal MyX2 As Double, ByVal MyY2 As Double, ByVal Lfix As Double, nSectionCur As Integer, ByRef MyWallIndex As Integer, ByRef MyWallIndexEnd As Integer, ByRef StageCur As Integer, ByRef MyHeelBlockIndex As Integer,
      ByRef DS As DesignSection, ByRef P3 As Project3D_Deep)

            Dim i As Integer, j As Integer, L As Double, MyAng As Double

            Dim N = DS.GetNumberOfStages

            ' The counter is advanced before the support exists, so ReturnCurrentSupportTag then
            ' yields the fresh tag for it.
            DS.TagManager.SetNextTagSupport()


            MySPR.Add(New Support)
            j = MySPR.Count - 1
            MySPR(j).Tag = DS.TagManager.ReturnCurrentSupportTag


            ' Per-stage arrays are sized here; the loop below writes indices 0 to N, so they need
            ' at least N+1 entries.
            Redim_Support_Nstages(MySPR(j), N, MyWallIndex)


            For i = 0 To N
                MySPR(j).wL(i) = 0.6
            Next


            MySPR(j).Z = MyY1
            MySPR(j).X = MyX1
            MySPR(j).Type = 0 ' type tieback
            MySPR(j).Index = 0


            ' Angle in degrees from the slope. Head (0,0) with end (-45.32,-21.13) gives
            ' atan(0.466) = 25. Since atan spans only -90..90, an end at larger X adds 180: end
            ' (45.32,-21.13) gives -25+180 = 155. Equal X values divide by zero and give plus or
            ' minus 90.
            MyAng = Math.Atan((MyY1 - MyY2) / (MyX1 - MyX2)) * 180 / Math.PI

            If MyX2 > MyX1 Then
                MyAng += 180
            End If

            ' Level ends: atan gives 0, and direction is set here. Coincident points give 0/0 =
            ' NaN above and also land here with angle 0.
            If MyY1 = MyY2 Then
                If MyX1 < MyX2 Then
                    MyAng = 180
                Else
                    MyAng = 0
                End If
            End If


            MySPR(j).Angle = Math.Round(MyAng, 2)

            If DS.MyInfo.UnitSystem = 1 Then
                MySPR(j).S = 10
            Else
                MySPR(j).S = 3
            End If


            ' Straight distance between the two points; 50 for a default single-wall tieback.
            L = Math.Pow(Math.Pow(MyX1 - MyX2, 2) + Math.Pow(MyY1 - MyY2, 2), 0.5)


            MySPR(j).Kx = 0
            MySPR(j).Rfix = 50 ' HARD CODED default rod radius.
            MySPR(j).IsPermanent = False


            MySPR(j).WallIndex = MyWallIndex
            MySPR(j).WallIndexEnd = MyWallIndexEnd

            ' Single-wall tieback splits its length 60% free and 40% fixed, so L = 50 gives Lfree
            ' 30 and Lfix 20.
            If MySPR(j).WallIndexEnd < 0 Then

                MySPR(j).Lfree = Math.Round(L * 0.6, 2)
                MySPR(j).Lfix = Math.Round(L * 0.4, 2)


            Else ' support connects to to two walls of the excavation.

                ' Between two distinct walls the whole length is free and measured in X only.
                If MyWallIndex <> MyWallIndexEnd Then
                    MySPR(j).Lfix = 0
                    MySPR(j).Lfree = Math.Abs(MyX2 - MyX1)
                End If

            End If

            ' tiebacks are not connected to walewales just yet.
            MySPR(j).WaleBeamIndex = -1
            MySPR(j).WaleBeamIndexEnd = -1


            ' Stage activation and end fixity are set from StageCur and N, after the Redim above
            ' so the per-stage arrays exist.
            ActivateSupportForStages(MySPR(j), True, False, StageCur, N, N)
            SetSupportEndFix(MySPR(j), True, True, 0, N, N)

            ' Coordinates are rechecked against the stage 0 surfaces, and the length recheck runs
            ' over every support in DS.Supports, not only the new one.
            Recheck_SupportCoord(MySPR(j), DS.Staging(0).S, DS, P3)

            Recheck_SupportLengths(DS.Supports, DS.Staging(0).S, DS.ProjectInfo, DS, P3)


            UpdateBitmapsNow(P3.DesignSections, False, nSectionCur)

            MySPR(j).IsConnectedToHeelBlock = False
            MySPR(j).HeelBlockConnectionIndex = -1

            ' A heel block link replaces the fixed length with 0; this is applied after the
            ' rechecks and the redraw have run.
            If Not MyHeelBlockIndex < 0 Then
                MySPR(j).IsConnectedToHeelBlock = True
                MySPR(j).HeelBlockConnectionIndex = MyHeelBlockIndex

                MySPR(j).Lfix = 0

            End If


        End Sub
        ''' <summary>
        ''' Places a default strut on the chosen wall. With DS.UseRightWall it becomes a strut from
        ''' wall 0 to wall 1; otherwise it is a one-wall strut 33 or 12 long along AngleDefault.
        ''' </summary>
        Public Sub AddStrut(ByRef P3 As Project3D_Deep, ByRef DS As DesignSection, ByRef DS_Index As Integer, ByRef MyN As Integer, ByRef Windex As Integer, ByRef val As Double,
         Optional IsDepth As Boolean = False, Optional LaunchForm As Boolean = False)

            Dim XW, YW, MyAng, H As Double, i As Integer, L As Double, AngleDefault As Double, Windx_End As Integer = -1
            Dim xS As Double = SetSupportElevation(val, DS, Windex, MyN, IsDepth)

            i = Math.Max(Windex, 0)


            AngleDefault = 180

            Dim DS_Sign As Integer = DrivingSideBasic(DS, Windex, MyN)

            ' XW comes from Staging(i).MyWall for walls 0 and 1 only; any other index, or a sign
            ' other than plus or minus 1, leaves XW at 0.
            Select Case i
                Case 0
                    If DS_Sign = -1 Then
                        XW = DS.Staging(0).S(0).SurfaceR(0).X
                    ElseIf DS_Sign = 1 Then
                        XW = DS.Staging(0).MyWall.X

                    End If
                Case 1

                    If DS_Sign = -1 Then
                        XW = DS.Staging(1).S(0).SurfaceR(0).X
                    ElseIf DS_Sign = 1 Then
                        XW = DS.Staging(1).MyWall.X

                    End If


            End Select

            ' Default 180 puts the far end at larger X; a positive sign switches to 0, far end at
            ' smaller X.
            If DS_Sign > 0 Then AngleDefault = 0


            Dim X2, Y2, xL, yL As Double
            Dim Ltie As Double = 50
            If DS.ProjectInfo.UnitSystem > 1 Then Ltie = 18

            Dim Lfix As Double = Math.Round(Ltie * 2 / 3, 0)

            ' Two-wall strut: start on wall 0, end on wall 1, with the length taken as the X gap
            ' from the head to wall 1 (head 0, wall 1 at 30 gives 30).
            If DS.UseRightWall Then

                i = 0 ' override the index to 0
                Windx_End = 1
                Dim xL1 As Double = DS.Staging(1).MyWall.X
                Lfix = xL1 - XW
                AngleDefault = 180
            End If


            yL = xS

            ' The far end lies Lfix away from the wall in the direction AngleDefault (as for a raker), so a
            ' strut of one wall has that length. AddNewStrut sets Lfix to 0 itself and, for a two-wall
            ' strut, takes X, angle and Lfree from the walls.
            X2 = XW - Lfix * Math.Cos(AngleDefault * Math.PI / 180)
            ' Head is (XW, yL); DS_Index serves both as the section index for AddNewStrut and as
            ' the section index for the form.
            AddNewStrutWithForm(P3, DS.Supports, XW, yL, X2, Y2, Lfix, P3.Struts(0), DS_Index, i, Windx_End, MyN, DS, DS_Index, LaunchForm)


        End Sub

        ''' <summary>
        ''' Creates the strut; only with LaunchForm is FRM_ModSupport built for the last support and
        ''' ExamineAllLinks then run over the design sections.
        ''' </summary>
        Public Sub AddNewStrutWithForm(ByRef P3 As Project3D_Deep, ByRef MySPR As List(Of Support), ByVal MyX1 As Double, ByVal MyY1 As Double, ByVal MyX2 As Double, ByVal MyY2 As Double, ByVal Lfix As Double, ByVal MyST As Strut,
      nSectionCur As Integer, ByRef WallIndex As Integer, ByRef WallIndexEnd As Integer, ByRef StageCur As Integer, ByRef DS As DesignSection, DS_Index As Integer, Optional LaunchForm As Boolean = False)

            AddNewStrut(P3, MySPR, MyX1, MyY1, MyX2, MyY2, Lfix, MyST, nSectionCur, WallIndex, WallIndexEnd, StageCur, DS)

            If LaunchForm Then

                Dim MyNewForm As New FRM_ModSupport(DS.Supports.Count - 1, StageCur, DS_Index, False)

                ExamineAllLinks(DS_Index, P3.DesignSections)

            End If

        End Sub

        ''' <summary>
        ''' Appends a level strut (Type 1). Stage count, unit system and wall geometry come from
        ''' P3.DesignSections(nSectionCur), while tags and the support list come from DS and MySPR.
        ''' </summary>
        Public Sub AddNewStrut(ByRef P3 As Project3D_Deep, ByRef MySPR As List(Of Support), ByVal MyX1 As Double, ByVal MyY1 As Double, ByVal MyX2 As Double, ByVal MyY2 As Double, ByVal Lfix As Double, ByVal MyST As Strut,
      nSectionCur As Integer, ByRef WallIndex As Integer, ByRef WallIndexEnd As Integer, ByRef StageCur As Integer, ByRef DS As DesignSection)

            Dim j As Integer, L As Double, MyAng As Double, i As Integer


            Dim N = P3.DesignSections(nSectionCur).GetNumberOfStages


            DS.TagManager.SetNextTagSupport()
            MySPR.Add(New Support)
            j = MySPR.Count - 1
            MySPR(j).Tag = DS.TagManager.ReturnCurrentSupportTag
            Redim_Support_Nstages(MySPR(j), N, WallIndex)
            ' For every stage 0 to N, wL is set to 0.6 and the thermal strain and temperature are
            ' zeroed.
            For i = 0 To N
                MySPR(j).wL(i) = 0.6
                MySPR(j).ThermalE(i) = 0
                MySPR(j).Temperature(i) = 0
            Next
            MySPR(j).BetaTemp = 0.7
            MySPR(j).Z = MyY1
            MySPR(j).X = MyX1
            MySPR(j).Type = 1
            MySPR(j).Index = 0


            ' Direction comes from X alone, matching AddStrut's X2: far end at larger X gives 180,
            ' otherwise 0.
            If MyX1 < MyX2 Then
                MyAng = 180
            Else
                MyAng = 0

            End If

            MySPR(j).Angle = MyAng ' X2 > X1

            If P3.DesignSections(nSectionCur).MyInfo.UnitSystem = 1 Then
                MySPR(j).S = 10
            Else
                MySPR(j).S = 3
            End If

            ' Whole horizontal span is free length; head 0 with far end 33 gives Lfree 33 and Lfix
            ' 0.
            L = Math.Abs(MyX1 - MyX2)
            MySPR(j).Lfree = Math.Round(L, 2)
            MySPR(j).Lfix = 0
            MySPR(j).Kx = 0
            MySPR(j).Rfix = 50 ' HARD CODED default rod radius.
            MySPR(j).IsPermanent = False


            MySPR(j).WaleBeamIndex = -1
            MySPR(j).WaleBeamIndexEnd = -1 '// Walewale not connected yet (Ladjust=0)
            MySPR(j).WallIndexEnd = WallIndexEnd


            ActivateSupportForStages(MySPR(j), True, False, StageCur, N, N)
            SetSupportEndFix(MySPR(j), True, True, 0, N, N)


            ' With an end wall set, the strut is rebuilt between walls. It starts at the inner
            ' face of the wall in the support's existing WallIndex, and Lfree runs to the end
            ' wall's X. Example: wall 0 at 0 with width 2 and wall 1 at 30 give X 2 and Lfree 28.
            If Not MySPR(j).WallIndexEnd < 0 Then
                MySPR(j).Angle = 180
                MySPR(j).X = P3.DesignSections(nSectionCur).MyWall(MySPR(j).WallIndex).X + P3.DesignSections(nSectionCur).GetWallSection(MySPR(j).WallIndex, P3).GetSectionWidth


                MySPR(j).Lfree = Math.Round(P3.DesignSections(nSectionCur).MyWall(MySPR(j).WallIndexEnd).X - MySPR(j).X, 3)
                ' The swap comes after Lfree is computed, so the length uses the original order
                ' while the stored indices end up ascending.
                If MySPR(j).WallIndex > MySPR(j).WallIndexEnd Then
                    SwapValues(MySPR(j).WallIndexEnd, MySPR(j).WallIndex)
                End If

            End If
            UpdateBitmapsNow(P3.DesignSections, False, nSectionCur)

        End Sub
        ''' <summary>
        ''' Places a default inclined raker on wall Windex. Its far end lies 33 or 12 from the head
        ''' at 150 degrees, or at 30 degrees when the driving sign is positive.
        ''' </summary>
        Public Sub AddRaker(ByRef P3 As Project3D_Deep, ByRef DS As DesignSection, ByRef DS_Index As Integer, ByRef MyN As Integer,
                            ByRef Windex As Integer, ByRef VAL As Double,
                            Optional IsDepth As Boolean = False, Optional LaunchForm As Boolean = False)


            Dim XW, YW, MyAng, H As Double, i As Integer, L As Double, AngleDefault As Double
            Dim xS As Double = SetSupportElevation(VAL, DS, Windex, MyN, IsDepth)

            Dim Windx_End As Integer = -1

            i = Math.Max(Windex, 0)

            AngleDefault = 150

            Dim DS_Sign As Integer = DrivingSideBasic(DS, Windex, MyN)


            If DS_Sign > 0 Then AngleDefault = 180 - AngleDefault


            ' Unlike i, this switch uses the raw Windex, so a negative index leaves XW at 0.
            Select Case Windex
                Case 0
                    If DS_Sign = -1 Then
                        XW = DS.Staging(0).S(0).SurfaceR(0).X
                    ElseIf DS_Sign = 1 Then
                        XW = DS.Staging(0).MyWall.X

                    End If

                Case 1

                    If DS_Sign = -1 Then
                        XW = DS.Staging(1).S(0).SurfaceR(0).X
                    ElseIf DS_Sign = 1 Then
                        XW = DS.Staging(1).MyWall.X

                    End If

            End Select

            Dim X2, Y2, xL, yL As Double

            Dim Lfix As Double = 50
            If DS.ProjectInfo.UnitSystem > 1 Then Lfix = 18

            ' Two thirds of Lfix rounded: 33 for 50, 12 for 18.
            Dim clearanceFromWall As Double = Math.Round(Lfix * 2 / 3, 0)

            yL = xS
            ' Example at 150 degrees with 33: xL = XW + 28.58 and H = yL - 16.5. At 30 degrees, xL
            ' = XW - 28.58.
            xL = XW - clearanceFromWall * Math.Cos(AngleDefault * Math.PI / 180)
            H = yL - clearanceFromWall * Math.Sin(AngleDefault * Math.PI / 180)

            ' The raker uses the first strut section and starts unlinked from heel blocks (-1).
            AddNewRakerWithForm(P3, DS.Supports, XW, xS, xL, H, clearanceFromWall, P3.Struts(0), DS_Index, i, MyN, DS, -1, LaunchForm)

        End Sub

        ''' <summary>
        ''' Creates the raker; only with LaunchForm is the form built for the last support and
        ''' ExamineAllLinks run afterwards.
        ''' </summary>
        Public Sub AddNewRakerWithForm(ByRef P3 As Project3D_Deep, ByRef MySPR As List(Of Support), ByVal MyX1 As Double, ByVal MyY1 As Double, ByVal MyX2 As Double, ByVal MyY2 As Double,
      ByVal Lfix As Double, ByVal MyT As Strut, DS_Index As Integer, MyWallIndex As Integer, ByRef StageCur As Integer, ByRef DS As DesignSection,
         Optional HeelIndex As Integer = -1, Optional LaunchForm As Boolean = False)


            AddNewRaker(P3, MySPR, MyX1, MyY1, MyX2, MyY2, Lfix, MyT, DS_Index, MyWallIndex, StageCur, DS, HeelIndex)

            If LaunchForm Then

                Dim MyNewForm As New FRM_ModSupport(DS.Supports.Count - 1, StageCur, DS_Index, False)
                ExamineAllLinks(DS_Index, P3.DesignSections)

            End If

        End Sub

        ''' <summary>
        ''' Appends an inclined raker (Type 2) from the two points. Its angle is clamped to allowed
        ''' bands, its whole length is free, and its head X is snapped to the wall or to a surface
        ''' node depending on direction.
        ''' </summary>
        Public Sub AddNewRaker(ByRef P3 As Project3D_Deep, ByRef MySPR As List(Of Support), ByVal MyX1 As Double, ByVal MyY1 As Double,
                               ByVal MyX2 As Double, ByVal MyY2 As Double,
                               ByVal Lfix As Double, ByVal MyT As Strut, nSectionCur As Integer, MyWallIndex As Integer,
                               ByRef StageCur As Integer, ByRef DS As DesignSection,
                               Optional HeelIndex As Integer = -1)


            Dim i As Integer, j As Integer, L As Double, MyAng As Double


            Dim N = P3.DesignSections(nSectionCur).GetNumberOfStages
            DS.TagManager.SetNextTagSupport()
            MySPR.Add(New Support)
            j = MySPR.Count - 1
            MySPR(j).Tag = DS.TagManager.ReturnCurrentSupportTag
            Redim_Support_Nstages(MySPR(j), N, MyWallIndex)

            ' Marked as spanning no second wall from the start; the same value is set again at the
            ' end.
            MySPR(j).WallIndexEnd = -1 '// raker not connected to diaphragm wall


            For i = 0 To N
                MySPR(j).wL(i) = 0.6
                MySPR(j).ThermalE(i) = 0
                MySPR(j).Temperature(i) = 0
                MySPR(j).PaccidentH(i) = 0
                MySPR(j).PaccidentY(i) = 0

            Next

            MySPR(j).BetaTemp = 0.7
            MySPR(j).Z = MyY1
            MySPR(j).X = MyX1
            MySPR(j).Type = 2  '   type = 2  (raker)
            MySPR(j).Index = 0


            ' Same angle rule as tiebacks: head (0,0) and end (28.58,-16.5) give atan(-0.577) =
            ' -30, plus 180 = 150.
            MyAng = Math.Atan((MyY1 - MyY2) / (MyX1 - MyX2)) * 180 / Math.PI

            If MyX2 > MyX1 Then

                MyAng += 180

            End If

            MySPR(j).Angle = Math.Round(MyAng, 2)
            MySPR(j).Rfix = 50 ' HARD CODED default support radius.

            ' Outside -70..260 the angle is pinned to the nearer limit. The near-vertical band
            ' above 70 up to 120 is then pushed out: 85 becomes 70, 100 becomes 120, and exactly
            ' 90 becomes 70.
            Select Case MySPR(j).Angle

                Case Is < -70

                    MySPR(j).Angle = -70

                Case Is > 260

                    MySPR(j).Angle = 260

            End Select

            If MySPR(j).Angle > 70 And MySPR(j).Angle <= 90 Then MySPR(j).Angle = 70
            If MySPR(j).Angle > 90 And MySPR(j).Angle <= 120 Then MySPR(j).Angle = 120


            If P3.DesignSections(nSectionCur).MyInfo.UnitSystem = 1 Then
                MySPR(j).S = 15

            Else
                MySPR(j).S = 4

            End If


            ' Full straight length becomes Lfree, e.g. 33 for a default raker, while Lfix stays 0.
            L = Math.Pow(Math.Pow(MyX1 - MyX2, 2) + Math.Pow(MyY1 - MyY2, 2), 0.5)

            MySPR(j).Lfree = Math.Round(L, 2)

            MySPR(j).Lfix = 0

            MySPR(j).Kx = 0

            MySPR(j).IsPermanent = False


            MySPR(j).WaleBeamIndex = -1
            MySPR(j).WaleBeamIndexEnd = -1


            ActivateSupportForStages(MySPR(j), True, False, StageCur, N, N)

            'correct support  coordinates in all scenarios


            If System.Math.Cos(MySPR(j).Angle * System.Math.PI / 180) > 0.0 Then
                ' A positive cosine (angle strictly between -90 and 90, e.g. 30) means the far end
                ' lies at smaller X than the head; the head then takes the wall X.
                MySPR(j).X = P3.DesignSections(nSectionCur).MyWall(MyWallIndex).X

            Else ' The raker is reversed. Its X coordinate must be that of the first or last excavation surface node.

                ' Otherwise the head takes the first right-hand surface node X of stage StageCur,
                ' from Stages for wall 0 and StagesR for wall 1. Any other wall index keeps MyX1.
                If MyWallIndex = 0 Then
                    MySPR(j).X = P3.DesignSections(nSectionCur).Stages(StageCur).SurfaceR(0).X

                ElseIf MyWallIndex = 1 Then '// support starts from RIGTH wall

                    MySPR(j).X = P3.DesignSections(nSectionCur).StagesR(StageCur).SurfaceR(0).X

                End If

            End If

            SetSupportEndFix(MySPR(j), True, True, 0, N, N)

            ' The redraw follows the X correction, so the bitmap shows the snapped head.
            UpdateBitmapsNow(P3.DesignSections, False, nSectionCur)

            MySPR(j).WallIndexEnd = -1
            ' A HeelIndex of 0 or more links the raker to that heel block.
            If Not HeelIndex < 0 Then
                MySPR(j).IsConnectedToHeelBlock = True
                MySPR(j).HeelBlockConnectionIndex = HeelIndex
            Else
                MySPR(j).IsConnectedToHeelBlock = False
                MySPR(j).HeelBlockConnectionIndex = -1
            End If

        End Sub


        ''' <summary>
        ''' Creates the raker pile; only with LaunchForm is the form built for the last support and
        ''' ExamineAllLinks run afterwards.
        ''' </summary>
        Public Sub AddNewRakerPileWithForm(ByRef P3 As Project3D_Deep, ByRef MySPR As List(Of Support), ByVal MyX1 As Double, ByVal MyY1 As Double, ByVal MyX2 As Double, ByVal MyY2 As Double,
      ByVal Lfix As Double, ByVal MyT As Strut, DS_Index As Integer, MyWallIndex As Integer, ByRef StageCur As Integer, ByRef DS As DesignSection,
         Optional HeelIndex As Integer = -1, Optional LaunchForm As Boolean = False)


            AddNewRakerPile(P3, MySPR, MyX1, MyY1, MyX2, MyY2, Lfix, MyT, DS_Index, MyWallIndex, StageCur, DS, HeelIndex)

            If LaunchForm Then

                Dim MyNewForm As New FRM_ModSupport(DS.Supports.Count - 1, StageCur, DS_Index, False)
                ExamineAllLinks(DS_Index, P3.DesignSections)


            End If

        End Sub

        ''' <summary>
        ''' Builds a raker carried by a driven pile. It uses the same angle clamping and head
        ''' snapping as AddNewRaker, but presets a free length, fixes the rest of the straight
        ''' length, and attaches a FootingPile with one full-length section.
        ''' </summary>
        Public Sub AddNewRakerPile(ByRef P3 As Project3D_Deep, ByRef MySPR As List(Of Support), ByVal MyX1 As Double, ByVal MyY1 As Double, ByVal MyX2 As Double, ByVal MyY2 As Double,
      ByVal Lfix As Double, ByVal MyT As Strut, nSectionCur As Integer, MyWallIndex As Integer, ByRef StageCur As Integer, ByRef DS As DesignSection,
         Optional HeelIndex As Integer = -1)


            Dim i As Integer, j As Integer, L As Double, MyAng As Double


            Dim N = P3.DesignSections(nSectionCur).GetNumberOfStages
            DS.TagManager.SetNextTagSupport()
            MySPR.Add(New Support)
            j = MySPR.Count - 1
            MySPR(j).Tag = DS.TagManager.ReturnCurrentSupportTag
            Redim_Support_Nstages(MySPR(j), N, MyWallIndex)

            MySPR(j).WallIndexEnd = -1 '// raker not connected to diaphragm wall


            For i = 0 To N
                MySPR(j).wL(i) = 0.6
                MySPR(j).ThermalE(i) = 0
                MySPR(j).Temperature(i) = 0
                MySPR(j).PaccidentH(i) = 0
                MySPR(j).PaccidentY(i) = 0

            Next

            MySPR(j).BetaTemp = 0.7
            MySPR(j).Z = MyY1
            MySPR(j).X = MyX1
            MySPR(j).Type = 7
            MySPR(j).Index = 0


            MyAng = Math.Atan((MyY1 - MyY2) / (MyX1 - MyX2)) * 180 / Math.PI

            If MyX2 > MyX1 Then

                MyAng += 180

            End If

            MySPR(j).Angle = Math.Round(MyAng, 2)
            MySPR(j).Rfix = 50 ' HARD CODED default support radius.

            Select Case MySPR(j).Angle

                Case Is < -70

                    MySPR(j).Angle = -70

                Case Is > 260

                    MySPR(j).Angle = 260

            End Select

            If MySPR(j).Angle > 70 And MySPR(j).Angle <= 90 Then MySPR(j).Angle = 70
            If MySPR(j).Angle > 90 And MySPR(j).Angle <= 120 Then MySPR(j).Angle = 120


            ' Preset free length is 10 when UnitSystem is 1, otherwise 5.
            If P3.DesignSections(nSectionCur).MyInfo.UnitSystem = 1 Then
                MySPR(j).S = 15
                MySPR(j).Lfree = 10
            Else
                MySPR(j).S = 4
                MySPR(j).Lfree = 5

            End If


            L = Math.Pow(Math.Pow(MyX1 - MyX2, 2) + Math.Pow(MyY1 - MyY2, 2), 0.5)

            ' Fixed part is the remainder of the rounded length: L = 33 with Lfree 10 gives Lfix
            ' 23.
            MySPR(j).Lfix = Math.Round(L, 2) - MySPR(j).Lfree

            MySPR(j).Kx = 0

            MySPR(j).IsPermanent = False


            MySPR(j).WaleBeamIndex = -1
            MySPR(j).WaleBeamIndexEnd = -1


            ActivateSupportForStages(MySPR(j), True, False, StageCur, N, N)

            'define pile
            MySPR(j).MyPile = New FootingPile
            ' Pile name is P followed by the 1-based position of the support in MySPR.
            MySPR(j).MyPile.Pile.Name = "P" & j + 1
            MySPR(j).MyPile.Pile.Type = 1
            MySPR(j).MyPile.Pile.isHelical = False
            MySPR(j).MyPile.Pile.Angle = MySPR(j).Angle
            ' Pile X and Z are copied before the head X is snapped below, so the pile keeps MyX1
            ' and MyY1.
            MySPR(j).MyPile.Pile.X = MySPR(j).X
            MySPR(j).MyPile.Pile.Z = MySPR(j).Z
            MySPR(j).MyPile.Pile.Angle = MySPR(j).Angle
            ' Type holds 4 while the pile is assembled and reset, and returns to 7 right after.
            MySPR(j).Type = 4 ' this is not in line, but for some reason it is necessary here.
            MySPR(j).MyPile.Pile.PileInstallMethod = 1 'set DRIVEN
            ' One Lsection spans the whole pile length Lfree + Lfix, e.g. 10 + 23 = 33.
            Dim L2 As Double = MySPR(j).Lfree + MySPR(j).Lfix
            Dim MiL As New Lsection(L2, 0)
            MySPR(j).MyPile.Pile.Lfree = MySPR(j).Lfree
            MySPR(j).MyPile.Pile.Lfix = MySPR(j).Lfix

            MySPR(j).MyPile.Pile.Li.Add(MiL)
            MySPR(j).MyPile.ResetDetailedSection(P3)
            'pile defined

            MySPR(j).Type = 7


            If System.Math.Cos(MySPR(j).Angle * System.Math.PI / 180) > 0.0 Then
                MySPR(j).X = P3.DesignSections(nSectionCur).MyWall(MyWallIndex).X

            Else ' The raker is reversed. Its X coordinate must be that of the first or last excavation surface node.

                If MyWallIndex = 0 Then
                    MySPR(j).X = P3.DesignSections(nSectionCur).Stages(StageCur).SurfaceR(0).X

                ElseIf MyWallIndex = 1 Then '// support starts from RIGTH wall

                    MySPR(j).X = P3.DesignSections(nSectionCur).StagesR(StageCur).SurfaceR(0).X

                End If

            End If

            SetSupportEndFix(MySPR(j), True, True, 0, N, N)

            UpdateBitmapsNow(P3.DesignSections, False, nSectionCur)

            ' HeelIndex is not read in this method; the raker pile always ends unlinked from any
            ' heel block.
            MySPR(j).WallIndexEnd = -1
            MySPR(j).IsConnectedToHeelBlock = False
            MySPR(j).HeelBlockConnectionIndex = -1


        End Sub
        ''' <summary>
        ''' Places a floor slab on the chosen wall with the same head position, direction and
        ''' two-wall handling as AddStrut. It is passed straight to AddNewFloorSlab for stage MyN,
        ''' with P3.Slabs(0) as the slab section.
        ''' </summary>
        Public Sub AddFloorSlab(ByRef P3 As Project3D_Deep, ByRef DS As DesignSection, ByRef DS_Index As Integer, ByRef MyN As Integer, ByRef Windex As Integer, ByRef val As Double,
         Optional IsDepth As Boolean = False, Optional LaunchForm As Boolean = False)

            Dim XW, YW, MyAng, H As Double, i As Integer, L As Double, AngleDefault As Double, WindxEnd As Integer = -1
            Dim xS As Double = SetSupportElevation(val, DS, Windex, MyN, IsDepth)

            i = Math.Max(Windex, 0)
            AngleDefault = 180
            Dim DS_Sign As Integer = DrivingSideBasic(DS, Windex, MyN)

            Select Case i
                Case 0
                    If DS_Sign = -1 Then
                        XW = DS.Staging(0).S(0).SurfaceR(0).X
                    ElseIf DS_Sign = 1 Then
                        XW = DS.Staging(0).MyWall.X

                    End If
                Case 1

                    If DS_Sign = -1 Then
                        XW = DS.Staging(1).S(0).SurfaceR(0).X
                    ElseIf DS_Sign = 1 Then
                        XW = DS.Staging(1).MyWall.X
                    End If
            End Select
            If DS_Sign > 0 Then AngleDefault = 0


            Dim X2, Y2, xL, yL As Double
            Dim Ltie As Double = 50
            If DS.ProjectInfo.UnitSystem > 1 Then Ltie = 18

            Dim Lfix As Double = Math.Round(Ltie * 2 / 3, 0)

            If DS.UseRightWall Then

                i = 0 ' override the index to 0
                WindxEnd = 1
                Dim xL1 As Double = DS.Staging(1).MyWall.X
                Lfix = xL1 - XW
                AngleDefault = 180
            End If


            yL = xS

            AddNewFloorSlab(DS.Supports, XW, yL, X2, Y2, Lfix, P3.Slabs(0), DS_Index, MyN, i, WindxEnd, DS, P3)

            ' The form opens on the new slab at stage MyN; unlike the strut and raker wrappers, no
            ' ExamineAllLinks call follows.
            If LaunchForm Then

                Dim MyNewForm As New FRM_ModSupport(DS.Supports.Count - 1, MyN, DS_Index, False)


            End If


        End Sub


    End Class


End Module
