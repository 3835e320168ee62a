' Adds retaining walls to a design section, on the right or the left, deletes a wall, and adds
' supports chosen by a voice command. A wall added on the right gets a new staging whose stages
' are rebuilt from the previous wall's stages. Its left ground is that wall's right ground, its
' right ground is a flat two-point line at the wall top, driving and resisting pressures change
' sign, and water settings are copied with Z and Zexc swapped. A wall added on the left shifts
' every stored wall index up by one before the clone goes in at index 0. After each change, the
' section's left or right extent is reset from the rebuilt ground.
Imports DeepEx2

Partial Module MOD_DeepCommandCenter
    Partial Public Class DeepCommandCenters

        ''' <summary>
        ''' Builds wall 1 from wall 0: ST holds wall 0's stages and STR receives the new wall's
        ''' stages. Each step sits in its own Try, so a failure in one still lets the later steps
        ''' run. Only the first step reports its error, in a message box.
        ''' </summary>
        Sub ADD_RIGHTWALL(ByRef ST As List(Of Stage), ByRef STR As List(Of Stage), ByRef MyI As ProjectInformation, ByRef DS As DesignSection,
                          ByRef P3 As Project3D_Deep)
            Dim i, W, J, k, L As Integer
            Dim Rexc, H, LH As Double
            Dim uSprings As Boolean
            Dim uConv As Boolean
            Dim MyWall As WallInstance
            uSprings = DS.UseSprings
            uConv = DS.UseConventional
            Try
                DS.UseRightWall = True
                W = 0

                ' W is fixed at 0 just above, so this block always runs and always derives wall 1
                ' from wall 0.
                If W >= 0 Then
                    Copy_RT_Wall(DS.Staging(0).RT_Wal, DS.Staging(1).RT_Wal)
                    DS.Staging(W).MyWall.Copy(DS.MyWall(W + 1), True)
                    ' The new wall goes at the last point of wall 0's first-stage right ground.
                    ' For example, if that ground ends at X=30, the new wall's X is 30.
                    J = ST(0).SurfaceR.GetUpperBound(0)
                    DS.MyWall(W + 1).X = ST(0).SurfaceR(J).X
                    DS.MyWall(W + 1).L = DS.Staging(W).MyWall.L
                    DS.MyWall(W + 1).Name = "Right wall"
                    DS.MyWall(W + 1).Nd = DS.Staging(W).MyWall.Nd
                    Try
                        ' Errors while setting the wall path are ignored, so the rest of the wall
                        ' setup still happens.
                        Set_RT_WallPath(DS.Staging(1).RT_Wal, DS.Staging(1).MyWall, DS.ProjectInfo, P3)
                    Catch ex As Exception

                    End Try
                End If

            Catch ex As Exception
                MsgBox(ex.ToString, 0, lstr(5253))
            End Try

            Try
                W = ST.Count - 1
                ' STR is emptied and then gets one new Stage per entry of ST, so the two lists end
                ' up the same length with matching indices.
                STR.Clear()

                For i = 0 To W
                    STR.Add(New Stage)
                    ' The full copy comes first; the surfaces and pressures below then overwrite
                    ' the copied values for the new wall.
                    ST(i).Copy(STR(i), True, True, True, True)
                    k = ST(i).SurfaceR.GetUpperBound(0)
                    ' The new wall's left ground is sized to wall 0's right ground and filled from
                    ' it point by point, so both walls describe the same ground between them.
                    ReDim Preserve STR(i).SurfaceL(k)

                    For L = 0 To k
                        STR(i).SurfaceL(L).X = ST(i).SurfaceR(L).X
                        STR(i).SurfaceL(L).Y = ST(i).SurfaceR(L).Y
                    Next

                    ' Rexc is the width of wall 0's left ground, measured from the left edge to
                    ' the wall. It is reused as the extent of the new wall's right ground.
                    Rexc = DS.Staging(0).MyWall.X - ST(i).SurfaceL(0).X

                    ReDim Preserve STR(i).SurfaceR(1)

                    ' Worked example: wall 0 at X=10 with left ground starting at X=0 gives
                    ' Rexc=10. A new wall at X=30 with width 1 then gets right ground from X=31 to
                    ' X=40, flat at its top.
                    STR(i).SurfaceR(0).X = DS.Staging(1).MyWall.X + DS.Staging(1).MyWall.W()
                    STR(i).SurfaceR(1).X = DS.Staging(1).MyWall.X + Rexc
                    STR(i).SurfaceR(0).Y = DS.Staging(1).MyWall.Top
                    STR(i).SurfaceR(1).Y = DS.Staging(1).MyWall.Top
                    'Driving pressure
                    J = ST(i).DR_PRESS.P.GetUpperBound(0)

                    ' Each target array is resized to the source's upper bound before copying, so
                    ' the index loop below stays in range.
                    ReDim Preserve STR(i).DR_PRESS.P(J)
                    ReDim Preserve STR(i).DR_PRESS.Y(J)

                    For k = 0 To J
                        STR(i).DR_PRESS.Y(k) = ST(i).DR_PRESS.Y(k)

                        ' Depths are kept but each driving pressure changes sign, so 12 becomes
                        ' -12 for the wall on the other side.
                        STR(i).DR_PRESS.P(k) = -ST(i).DR_PRESS.P(k)
                    Next
                    'Resisting pressure
                    J = ST(i).RES_PRESS.P.GetUpperBound(0)

                    ReDim Preserve STR(i).RES_PRESS.P(J)
                    ReDim Preserve STR(i).RES_PRESS.Y(J)

                    For k = 0 To J
                        STR(i).RES_PRESS.Y(k) = ST(i).RES_PRESS.Y(k)

                        ' Resisting pressures change sign the same way as the driving pressures
                        ' above.
                        STR(i).RES_PRESS.P(k) = -ST(i).RES_PRESS.P(k)
                    Next

                    J = ST(i).UPRESSL.P.GetUpperBound(0)

                    ReDim Preserve STR(i).UPRESSL.P(J)
                    ReDim Preserve STR(i).UPRESSL.Y(J)

                    ' Pore pressure arrays for both sides are copied without any sign change.
                    For k = 0 To J
                        STR(i).UPRESSL.Y(k) = ST(i).UPRESSL.Y(k)
                        STR(i).UPRESSL.P(k) = ST(i).UPRESSL.P(k)
                    Next

                    J = ST(i).UPRESSR.P.GetUpperBound(0)

                    ReDim Preserve STR(i).UPRESSR.P(J)
                    ReDim Preserve STR(i).UPRESSR.Y(J)

                    For k = 0 To J
                        STR(i).UPRESSR.Y(k) = ST(i).UPRESSR.Y(k)
                        STR(i).UPRESSR.P(k) = ST(i).UPRESSR.P(k)
                    Next

                Next

                ' The section's right extent is taken from stage 0's far right point and written
                ' to all three places that store it, so they stay in step. In the example above
                ' this is 40.
                DS.ProjectInfo.Right = STR(0).SurfaceR(1).X
                DS.MyInfo.Right = STR(0).SurfaceR(1).X
                DS.GlobalXY.Xmax = STR(0).SurfaceR(1).X
            Catch ex As Exception

            End Try

            Try
                DS.LayerLines(0).AddPointsFor2ndWall(DS)

            Catch ex As Exception

            End Try

            Try

                ' The loop runs from 0 to this value inclusive, so it is used as the last stage
                ' index.
                W = DS.GetNumberOfStages

                DS.Staging(1).Water.g = DS.Staging(0).Water.g

                For i = 0 To W
                    DS.Staging(1).S(i).Water.Dexc = DS.Staging(0).S(i).Water.Dexc
                    DS.Staging(1).S(i).Water.Type = DS.Staging(0).S(i).Water.Type
                    DS.Staging(1).S(i).Water.Mode = DS.Staging(0).S(i).Water.Mode
                    ' Z and Zexc are swapped: the new wall's Z takes wall 0's Zexc and its Zexc
                    ' takes wall 0's Z. This matches the mirrored ground, where wall 0's right
                    ' side is the new wall's left side.
                    DS.Staging(1).S(i).Water.Z = DS.Staging(0).S(i).Water.Zexc
                    DS.Staging(1).S(i).Water.Zexc = DS.Staging(0).S(i).Water.Z
                    DS.Staging(1).S(i).Water.UseLining = DS.Staging(0).S(i).Water.UseLining
                    DS.Staging(1).S(i).Water.UseCustomSurface = DS.Staging(0).S(i).Water.UseCustomSurface
                    Try
                        ' A new SurfaceLine is created before copying, so the two walls hold
                        ' separate objects. If the copy fails, the new wall keeps the empty line.
                        DS.Staging(1).S(i).Water.CustomSurface = New SurfaceLine
                        DS.Staging(1).S(i).Water.CustomSurface.Copy(DS.Staging(0).S(i).Water.CustomSurface, DS.Staging(1).S(i).Water.CustomSurface)

                    Catch ex As Exception

                    End Try
                    DS.Staging(1).S(i).Water.ConstantHead = DS.Staging(0).S(i).Water.ConstantHead
                    DS.Staging(1).S(i).Water.UsePorePressureLines = DS.Staging(0).S(i).Water.UsePorePressureLines
                    DS.Staging(1).S(i).Water.UpdatePressures = DS.Staging(0).S(i).Water.UpdatePressures

                Next

            Catch ex As Exception

            End Try

        End Sub

        ''' <summary>
        ''' General form of the right-wall addition. It adds a wall after the current last wall and
        ''' builds it from that wall, using the same steps as the wall 1 case.
        ''' </summary>
        Sub ADD_WALL_TO_RIGHT(ByRef DS As DesignSection, ByRef p3 As Project3D_Deep)
            Dim i As Integer
            Dim j As Integer
            Dim k As Integer
            Dim m As Integer
            Dim n As Integer
            Dim o As Integer
            Dim Rexc As Double
            Dim uSprings As Boolean
            Dim uConv As Boolean
            uSprings = DS.UseSprings
            uConv = DS.UseConventional

            ' j is the current highest wall index and k is the new one. For example, j=1 gives
            ' k=2, and SetNumberOfWalls(2) runs before staging k is used.
            j = DS.GetNumberOfWalls
            k = j + 1
            DS.SetNumberOfWalls(k)

            Dim STR, ST As List(Of Stage)

            STR = DS.Staging(k).S
            ST = DS.Staging(j).S

            Dim MyWall As WallInstance
            i = j
            Try
                DS.UseRightWall = True

                If i >= 0 Then
                    Copy_RT_Wall(DS.Staging(j).RT_Wal, DS.Staging(k).RT_Wal)
                    DS.Staging(i).MyWall.Copy(DS.MyWall(i + 1), True)
                    m = ST(0).SurfaceR.GetUpperBound(0)
                    DS.MyWall(i + 1).X = ST(0).SurfaceR(m).X
                    DS.MyWall(i + 1).L = DS.Staging(i).MyWall.L
                    ' Concatenation with & binds more loosely than +, so k+1 is computed first:
                    ' k=2 gives the name "Wall 3".
                    DS.MyWall(i + 1).Name = "Wall " & k + 1
                    DS.MyWall(i + 1).Nd = DS.Staging(i).MyWall.Nd
                    Try
                        Set_RT_WallPath(DS.Staging(k).RT_Wal, DS.Staging(k).MyWall, DS.ProjectInfo, p3)
                    Catch ex As Exception

                    End Try
                End If

            Catch ex As Exception
                MsgBox(ex.ToString, 0, lstr(5253))
            End Try

            Try
                i = ST.Count - 1
                STR.Clear()

                For o = 0 To i
                    STR.Add(New Stage)
                    ST(o).Copy(STR(o), True, True, True, True)
                    m = ST(o).SurfaceR.GetUpperBound(0)
                    ReDim Preserve STR(o).SurfaceL(m)

                    For n = 0 To m
                        STR(o).SurfaceL(n).X = ST(o).SurfaceR(n).X
                        STR(o).SurfaceL(n).Y = ST(o).SurfaceR(n).Y
                    Next

                    ' Rexc is measured from wall j, the previous last wall, and sets the width of
                    ' the new wall's right ground.
                    Rexc = DS.Staging(j).MyWall.X - ST(o).SurfaceL(0).X

                    ReDim Preserve STR(o).SurfaceR(1)

                    STR(o).SurfaceR(0).X = DS.Staging(k).MyWall.X + DS.Staging(k).MyWall.W()
                    STR(o).SurfaceR(1).X = DS.Staging(k).MyWall.X + Rexc
                    STR(o).SurfaceR(0).Y = DS.Staging(k).MyWall.Top
                    STR(o).SurfaceR(1).Y = DS.Staging(k).MyWall.Top
                    'Driving pressure
                    m = ST(o).DR_PRESS.P.GetUpperBound(0)

                    ReDim Preserve STR(o).DR_PRESS.P(m)
                    ReDim Preserve STR(o).DR_PRESS.Y(m)

                    For n = 0 To m
                        STR(o).DR_PRESS.Y(n) = ST(o).DR_PRESS.Y(n)

                        STR(o).DR_PRESS.P(n) = -ST(o).DR_PRESS.P(n)
                    Next
                    'Resisting pressure
                    m = ST(o).RES_PRESS.P.GetUpperBound(0)

                    ReDim Preserve STR(o).RES_PRESS.P(m)
                    ReDim Preserve STR(o).RES_PRESS.Y(m)

                    For n = 0 To m
                        STR(o).RES_PRESS.Y(n) = ST(o).RES_PRESS.Y(n)

                        STR(o).RES_PRESS.P(n) = -ST(o).RES_PRESS.P(n)
                    Next

                    m = ST(o).UPRESSL.P.GetUpperBound(0)

                    ReDim Preserve STR(o).UPRESSL.P(m)
                    ReDim Preserve STR(o).UPRESSL.Y(m)

                    For n = 0 To m
                        STR(o).UPRESSL.Y(n) = ST(o).UPRESSL.Y(n)
                        STR(o).UPRESSL.P(n) = ST(o).UPRESSL.P(n)
                    Next

                    m = ST(o).UPRESSR.P.GetUpperBound(0)

                    ReDim Preserve STR(o).UPRESSR.P(m)
                    ReDim Preserve STR(o).UPRESSR.Y(m)

                    For n = 0 To m
                        STR(o).UPRESSR.Y(n) = ST(o).UPRESSR.Y(n)
                        STR(o).UPRESSR.P(n) = ST(o).UPRESSR.P(n)
                    Next

                Next

                ' As with wall 1, the section's right extent moves to the far end of the new
                ' wall's stage 0 right ground.
                DS.ProjectInfo.Right = STR(0).SurfaceR(1).X
                DS.MyInfo.Right = STR(0).SurfaceR(1).X
                DS.GlobalXY.Xmax = STR(0).SurfaceR(1).X

            Catch ex As Exception

            End Try

            Try
            Catch ex As Exception

            End Try

            Try

                i = DS.GetNumberOfStages

                DS.Staging(k).Water.g = DS.Staging(j).Water.g

                For o = 0 To i
                    DS.Staging(k).S(o).Water.Dexc = DS.Staging(j).S(o).Water.Dexc
                    DS.Staging(k).S(o).Water.Type = DS.Staging(j).S(o).Water.Type
                    DS.Staging(k).S(o).Water.Mode = DS.Staging(j).S(o).Water.Mode
                    ' The same Z/Zexc swap as for wall 1 is applied between wall j and wall k.
                    DS.Staging(k).S(o).Water.Z = DS.Staging(j).S(o).Water.Zexc
                    DS.Staging(k).S(o).Water.Zexc = DS.Staging(j).S(o).Water.Z
                    DS.Staging(k).S(o).Water.UseLining = DS.Staging(j).S(o).Water.UseLining
                    DS.Staging(k).S(o).Water.UseCustomSurface = DS.Staging(j).S(o).Water.UseCustomSurface
                    Try
                        DS.Staging(k).S(o).Water.CustomSurface = New SurfaceLine
                        DS.Staging(k).S(o).Water.CustomSurface.Copy(DS.Staging(j).S(o).Water.CustomSurface, DS.Staging(k).S(o).Water.CustomSurface)

                    Catch ex As Exception

                    End Try
                    DS.Staging(k).S(o).Water.ConstantHead = DS.Staging(j).S(o).Water.ConstantHead
                    DS.Staging(k).S(o).Water.UsePorePressureLines = DS.Staging(j).S(o).Water.UsePorePressureLines
                    DS.Staging(k).S(o).Water.UpdatePressures = DS.Staging(j).S(o).Water.UpdatePressures

                Next

            Catch ex As Exception

            End Try

        End Sub


        Sub ADD_WALL_TO_LEFTSIDE(ByRef DS As DesignSection)

            Dim NewS0 As New StageHolder

            ' The clone replaces the instance created above, so the new wall starts with all of
            ' wall 0's settings before its position and ground are changed.
            NewS0 = DS.Staging(0).Clone

            ' The new wall sits left of the current left edge by the gap from wall 0 to its right
            ' surface. newLeftEdgeX then adds wall 0's left width beyond it. Example: wall X=10,
            ' SurfaceL(0).X=0 and SurfaceR(0).X=11 give newWallX=-1 and newLeftEdgeX=-11.
            Dim newWallX As Double = DS.Staging(0).S(0).SurfaceL(0).X - (DS.Staging(0).S(0).SurfaceR(0).X - DS.Staging(0).MyWall.X)
            Dim newLeftEdgeX As Double = newWallX - (DS.Staging(0).MyWall.X - DS.Staging(0).S(0).SurfaceL(0).X)
            Dim Y0 As Double
            NewS0.MyWall.X = newWallX
            ' The new wall's Y is the height of the first point of wall 0's left ground.
            NewS0.MyWall.Y = DS.Staging(0).S(0).SurfaceL(0).Y

            Dim I, J As Integer
            J = DS.GetNumberOfStages
            For I = 0 To J
                ' The new wall's right side takes wall 0's left ground. Its own left ground is
                ' flat at that ground's first level, from newLeftEdgeX to newWallX.
                Copy_Surface(DS.Staging(0).S(I).SurfaceL, NewS0.S(I).SurfaceR)
                Y0 = DS.Staging(0).S(I).SurfaceL(0).Y
                ' ReDim without Preserve drops the cloned left ground before the flat two-point
                ' line is written.
                ReDim NewS0.S(I).SurfaceL(1)

                NewS0.S(I).SurfaceL(0).X = newLeftEdgeX
                NewS0.S(I).SurfaceL(1).X = newWallX
                NewS0.S(I).SurfaceL(0).Y = Y0
                NewS0.S(I).SurfaceL(1).Y = Y0

            Next

            ' Staging is inserted at index 0 below, so every existing wall moves up one index.
            ' Every stored wall reference is therefore shifted here. A negative WallIndexEnd, and
            ' negative surcharge and line-load indices, are left unchanged.
            Dim mySu As Support
            For Each mySu In DS.Supports
                mySu.WallIndex += 1
                If mySu.WallIndexEnd >= 0 Then mySu.WallIndexEnd += 1
            Next

            ' Surcharges, line loads and prescribed loads are checked for Nothing before the loop;
            ' supports and wall elements are iterated directly.
            If DS.Surcharges IsNot Nothing Then
                For Each mySurcharge As Surcharge In DS.Surcharges
                    If mySurcharge.WallIndex >= 0 Then mySurcharge.WallIndex += 1
                Next
            End If

            If DS.LineLoads IsNot Nothing Then
                For Each myLineLoad As LineLoad In DS.LineLoads
                    If myLineLoad.WallIndex >= 0 Then myLineLoad.WallIndex += 1
                Next
            End If

            For Each myWallElement As WallElement In DS.WallElements
                myWallElement.WallIndex += 1
            Next

            If DS.PrescribedLoads IsNot Nothing Then
                For Each myPrescribedLoad As PrescribedLoad In DS.PrescribedLoads
                    myPrescribedLoad.WallIndex += 1
                Next
            End If

            ' The insert comes after the index shifts, so each item keeps pointing at the same
            ' physical wall.
            DS.Staging.Insert(0, NewS0)
            DS.UseRightWall = True

            ' Only the left extent changes; the right extent stays where it was.
            DS.ProjectInfo.Left = newLeftEdgeX
            DS.MyInfo.Left = newLeftEdgeX

        End Sub
        ''' <summary>
        ''' Removes wall iW and then reconnects the ground and water of the walls that remain. Walls
        ''' are indexed from 0 to GetNumberOfWalls, and a section with a single wall is left as it
        ''' is.
        ''' </summary>
        Sub DELETE_WALL(ByRef iW As Integer, ByRef DS As DesignSection, ByRef nDES As Integer, ByRef P3 As Project3D_Deep)
            Dim W, J As Integer
            Dim Xmax As Double
            W = DS.GetNumberOfWalls
            If W = 0 Then Exit Sub
            If iW < 0 Or iW > W Then Exit Sub

            Xmax = DS.ProjectInfo.Right
            ' Deleting the last wall moves the right extent back to the previous wall's right
            ' limit. For example, with walls 0 to 2 and iW=2, the limit comes from staging 1's
            ' first stage.
            If iW = W Then Xmax = DS.Staging(W - 1).S(0).GetRightXLimit

            DS.Staging.RemoveAt(iW)
            W = DS.GetNumberOfWalls

            ' Loads, supports and other items tied to the removed wall are cleared using the index
            ' it had before removal.
            DS.RemoveWallItems(iW, nDES, P3)

            If W = 0 Then
                ' With one wall left there is no second wall, so the right-wall flag is cleared.
                DS.UseRightWall = False

            Else
                ' Each wall J is rechecked against the wall before it, and its left ground becomes
                ' that wall's right ground. This way neighbours on either side of the gap share
                ' the same ground.
                For J = 1 To W
                    Recheck_StagePoints_OneWall(DS.Staging(J).S,
                                            DS.Staging(J).MyWall,
                                            DS.MyWall(J - 1), Nothing, P3.WallSections)

                    CopyStageSurfaceLeftSideToRight(DS.Staging(J).S, DS.Staging(J - 1).S)

                Next

                ' After removal, iW indexes the wall that followed the deleted one, and its left
                ' water level becomes the Zexc of the wall now before it. This is skipped when the
                ' first wall was deleted, and when the last was deleted, since then iW exceeds W.
                If iW > 0 AndAlso iW <= W Then
                    PassLeftZSideWaterToRightZexc(DS.Staging(iW).S, DS.Staging(iW - 1).S)
                End If

                For J = 0 To W
                    DS.PassStageSurfaceToNextWall(J)
                Next

                ' Stages are rechecked and earlier results reset, because the geometry used by
                ' those results has changed.
                Recheck_Stages(DS.ProjectInfo, DS, P3)

                ResetCalculatedDesignSection(DS, False)

                ' The left extent is reread from the first wall's ground in case wall 0 was the
                ' one removed. The right extent takes the Xmax chosen before removal.
                DS.ProjectInfo.Left = DS.Staging(0).S(0).SurfaceL(0).X
                DS.MyInfo.Left = DS.ProjectInfo.Left
                DS.GlobalXY.Xmin = DS.ProjectInfo.Left
                DS.ProjectInfo.Right = Xmax
                DS.MyInfo.Right = Xmax
                DS.GlobalXY.Xmax = Xmax

            End If

        End Sub

        ''' <summary>
        ''' Reads the support type and elevation from a voice command result and passes them to the
        ''' matching Add routine for the chosen wall. A type of -1 means no support was recognised,
        ''' and nothing is added.
        ''' </summary>
        Public Sub HandleSupportAdd(ByRef P3 As Project3D_Deep,
            ByRef MyVC As MyVoiceCommandActionResult,
            ByRef DS() As DesignSection, ByRef DSindex As Integer, ByRef MyN As Integer, Optional LaunchForm As Boolean = True, Optional MyWallIndxBase As Integer = 0, Optional MyWallIndxEnd As Integer = -1) 'Add Tieback

            Dim SupType As Integer = -1
            SupType = MyVC.ReturnSupportType()

            If SupType = -1 Then Exit Sub
            Dim MyEl As Double

            Dim MyWallIndx As Integer = MyWallIndxBase

            ' The current-wall request always selects wall 1. The clamp below brings it down to 0
            ' when the section has only one wall.
            If MyVC.MyReasonActs.Contains(ReasonAction.GoToCurrentWall) = True Then MyWallIndx = 1
            MyWallIndx = Math.Min(MyWallIndx, DS(DSindex).GetNumberOfWalls)

            Dim isDepth As Boolean = True
            If MyVC.MyReasonActs.Contains(ReasonAction.ForceActivewallElevations) = True Then isDepth = False
            ' This check comes after the elevation one, so a command that asks for both ends up as
            ' a depth.
            If MyVC.MyReasonActs.Contains(ReasonAction.ForceActivewallDepth) = True Then isDepth = True

            Dim OffSet As Double = 0
            If MyVC.HasValidNumber() = True Then
                MyEl = MyVC.ReturnFirstValidNumber
            Else
                ' The default elevation is built from the ground at the wall. The mid-height value
                ' here is replaced a few lines below.
                MyEl = DS(DSindex).MyWall(MyWallIndx).Top - DS(DSindex).MyWall(MyWallIndx).L / 2.0
                OffSet = 2.0

                ' The offset is 2.0 when UnitSystem is 1 or less and 0.5 for larger UnitSystem
                ' values.
                If DS(DSindex).ProjectInfo.UnitSystem > 1 Then OffSet = 0.5

                ' This takes the lower of the last left-ground point and the first right-ground
                ' point at stage MyN, which is the ground level on each side of the wall. For
                ' example, Y=5 on the left and Y=3 on the right, plus an offset of 2, give 5.
                MyEl = Math.Min(DS(DSindex).Staging(MyWallIndx).S(MyN).SurfaceL(DS(DSindex).Staging(MyWallIndx).S(MyN).SurfaceL.GetUpperBound(0)).Y, DS(DSindex).Staging(MyWallIndx).S(MyN).SurfaceR(0).Y)

                MyEl = MyEl + OffSet
                ' The default value is an elevation, so it is not treated as a depth.
                isDepth = False
            End If


            ' Types 0 to 4 select tieback, strut, raker, floor slab or fixity. Only a tieback
            ' receives the end wall index; any other type adds nothing.
            Select Case SupType
                Case 0
                    AddTieback(P3, DS(DSindex), DSindex, MyN, MyWallIndx, MyEl, isDepth, LaunchForm, MyWallIndxEnd)
                Case 1
                    AddStrut(P3, DS(DSindex), DSindex, MyN, MyWallIndx, MyEl, isDepth, LaunchForm)
                Case 2
                    AddRaker(P3, DS(DSindex), DSindex, MyN, MyWallIndx, MyEl, isDepth, LaunchForm)
                Case 3
                    AddFloorSlab(P3, DS(DSindex), DSindex, MyN, MyWallIndx, MyEl, isDepth, LaunchForm)
                Case 4
                    AddFixity(P3, DS(DSindex), DSindex, MyN, MyWallIndx, MyEl, isDepth, LaunchForm)
            End Select
        End Sub
        ''' <summary>
        ''' Turns a value into a support elevation. A depth is subtracted from the active wall top,
        ''' and a value above the wall's top is also read as a depth. For example, top 100 with val
        ''' 105 as an elevation gives 100 - 105 = -5.
        ''' </summary>
        Private Function SetSupportElevation(ByRef val As Double, ByRef DS As DesignSection, ByRef Windex As Integer, ByRef MyN As Integer, ByRef Isdepth As Boolean) As Double
            SetSupportElevation = val
            Dim WN As Integer
            ' WN is the wall index clamped at 0; it is used to pick the wall top.
            WN = Math.Max(Windex, 0)
            Dim MyTop As Double
            MyTop = DS.ReturnActiveWallTop(DS.Staging(Windex).MyWall, MyN, WN, (True))
            If Isdepth = True Then SetSupportElevation = MyTop - val
            If SetSupportElevation > DS.MyWall(WN).Top Then
                SetSupportElevation = MyTop - val
            End If

        End Function
    End Class
End Module
