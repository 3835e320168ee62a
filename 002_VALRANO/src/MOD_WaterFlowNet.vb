''' <summary>
''' Builds a rectangular groundwater mesh around a row of retaining walls for stage MyN, then gives
''' its nodes soil properties, heads and boundary flags. It also turns the nodes' pore pressures
''' into wall water pressures, seepage flow per wall and vertical stresses.
''' Set_GroundWaterGrid_MultWalls runs first: it sizes Pw and fills nxW, nyW and Ny_A, which the two
''' head and boundary methods then read. nxW(i) is the column at the left face of wall i and
''' nxW(i)+1 its right face; nyW(i) is the toe row and Ny_A(i) the first saturated row of column i.
''' The last three methods read each node's u, so u must be filled in before they run.
''' </summary>
Module MOD_WaterFlowNet
    Public Class FlowNetCalculator


#Region "Set flownet coordinates and boundaries"


        ''' <summary>
        ''' Lays out the node grid and marks where nodes meet the ground surface, the water table
        ''' and soil. Columns are spaced evenly within each bay between wall faces, and rows evenly
        ''' above and below each wall toe, so wall faces and toes fall on grid lines. On return Pw
        ''' is resized, nxW holds cumulative column indices with Nx appended, nyW the toe rows and
        ''' Ny_A the first saturated row per column. GRF.Ymin is read but not set here, so the
        ''' caller must set it first; GRF.Xmin and GRF.Xmax are overwritten.
        ''' </summary>
        Public Shared Sub Set_GroundWaterGrid_MultWalls(MyN As Integer, ByRef MyST As Stage, ByRef Pw(,) As GroundWaterPoint, ByRef GRF As GraphSetting, ByRef Ny_A() As Integer, ByRef nxW As Integer(), ByRef nyW As Integer(), ByRef MySoils() As Soil, ByRef tempUserCode As General_SoilCode, ByVal MyB As Boring, ByRef DS As DesignSection, ByRef UseCustomLineMode As Boolean, ByRef P3 As Project3D_Deep)

            'Performs the following tasks:
            '1. Calls subroutine to establish node coordinates
            '2. Calls subroutine to create ground water boundaries from the ground surface to a seepage face (if any) or to the design water table
            '3. Calles subroutine to sense when water level is above ground surface and establish boundary.
            '4. Calls subroutine to create active and inactive boundaires
            '5. Calls subroutine to assign hydraulic conductivity and soil type Kx, Ky and nPoisson

            'Initialize the number of elements
            Dim Nex As Integer = 0

            'Calculate coarse number of elements on left retaining wall
            Dim MaxdL As Double = 5
            'Calculate average element width on left retaining wall
            Dim dL As Double = 5
            ' dL starts at 5 and is cut to a fifth of the left bay width, to 1.5 when UnitSystem
            ' is 2 or more, to a tenth of wall 0's length and to a twentieth of wall 1's length.
            ' Example: left bay 20, unit system 1, walls 12 and 30 long gives min(5, 4, 1.2, 1.5)
            ' = 1.2.
            dL = Math.Min(dL, Math.Round((DS.Staging(0).MyWall.X - MyST.SurfaceL(0).X) / 5, 1))
            If P3.GeneralInfo.UnitSystem >= 2 Then
                dL = Math.Min(dL, 1.5)
            End If
            dL = Math.Min(dL, DS.Staging(0).MyWall.L / 10)
            ' Reading Staging(1) here and further down means the section needs at least two
            ' stagings.
            dL = Math.Min(dL, DS.Staging(1).MyWall.L / 20)
            MaxdL = dL


            ' MaxdL is then held to a fifth of the left bay, rounded to two decimals, and to a
            ' fifth of the clear gap between walls 0 and 1. With the numbers above and a gap of 8,
            ' this gives min(1.2, 4, 1.6) = 1.2.
            Dim llx As Double = Math.Round((DS.Staging(0).MyWall.X - MyST.SurfaceL(0).X) / 5, 2)
            MaxdL = Math.Min(MaxdL, llx)
            'Calculate average element width on right retaining wall
            MaxdL = Math.Min(MaxdL, (DS.Staging(1).MyWall.X - DS.Staging(0).MyWall.X - DS.Staging(0).MyWall.W) / 5)
            dL = Math.Min(dL, MaxdL)


            '2. Calls subroutine to create ground water boundaries from the ground surface to a seepage face (if any) or to the design water table

            Dim Nx As Integer
            Dim X As Double
            Dim Cx As Double
            Dim Dx As Double
            Dim Dy As Double
            Dim Cy As Double
            Dim n As Integer
            Dim Ny2 As Integer

            Dim i As Integer
            Dim j As Integer

            'Calculate coarse number of X elements in retaining wall (i.e Description: 10 element per meter 
            '                                                               max )
            Dim NoW As Integer = DS.GetNumberOfWalls
            Dim dxW(NoW) As Double
            Dim dyW(NoW) As Double

            'Calculate coarse number of Y elements in retaining wall (i.e Description: 40 element per meter 
            '                                                               Max


            Dim MaxEL As Double = DS.Staging(0).MyWall.Top
            ' MaxEL becomes the mesh's top row. It is the highest of wall 0's top, each wall's
            ' active top, each point of wall 0's left surface and each point of every wall's right
            ' surface, so no ground or wall point lies above the mesh.
            Dim Ny3 As Integer = DS.Staging(0).S(MyN).SurfaceL.GetUpperBound(0)
            MaxEL = Math.Max(DS.Staging(0).S(MyN).WallTopActive, MaxEL)

            For j = 0 To Ny3
                MaxEL = Math.Max(DS.Staging(0).S(MyN).SurfaceL(j).Y, MaxEL)
            Next

            For i = 0 To NoW
                Ny3 = DS.Staging(i).S(MyN).SurfaceR.GetUpperBound(0)
                For j = 0 To Ny3
                    MaxEL = Math.Max(DS.Staging(i).S(MyN).SurfaceR(j).Y, MaxEL)
                Next
                MaxEL = Math.Max(DS.Staging(i).S(MyN).WallTopActive, MaxEL)
            Next
            ' The mesh spans horizontally from the first point of wall 0's left surface to the
            ' right limit reported by the last wall.
            GRF.Xmax = DS.Staging(NoW).S(MyN).GetRightXLimit
            GRF.Xmin = DS.Staging(0).S(MyN).SurfaceL(0).X

            Dim ElementsOnWall(NoW) As Integer
            Dim ElementSizeOnWall(NoW) As Double

            'Calculate number of horizontal elements on left side of wall (ie. between wall 0 and wall 1, wall 2 and wall 1 etc. )
            nxW(0) = Int((DS.Staging(0).MyWall.X - GRF.Xmin) / MaxdL)
            ' Element counts are truncated with Int, so the actual spacing dxW is never smaller
            ' than MaxdL. Example: a bay of 10 with MaxdL 1.2 gives Int(8.33) = 8 intervals of
            ' 1.25.
            dxW(0) = (DS.Staging(0).MyWall.X - GRF.Xmin) / nxW(0)
            For i = 1 To NoW
                ' Inner bays are measured from the right face of wall i-1 (its X plus section
                ' width) to the left face of wall i.
                nxW(i) = Int((DS.Staging(i).MyWall.X - DS.Staging(i - 1).MyWall.X - DS.GetWallSection(i - 1, P3).GetSectionWidth) / MaxdL)
                dxW(i) = (DS.Staging(i).MyWall.X - DS.Staging(i - 1).MyWall.X - (DS.GetWallSection(i - 1, P3).GetSectionWidth)) / nxW(i)
            Next

            'Calculate number of horizontal elements on right side of wall (ie. between Wall-nwall-1 and Wall nwall
            Nex = Int((GRF.Xmax - DS.Staging(NoW).MyWall.X - DS.GetWallSection(NoW, P3).GetSectionWidth) / MaxdL)
            Dx = (GRF.Xmax - DS.Staging(1).MyWall.X - DS.Staging(1).MyWall.W) / Nex
            For i = 0 To NoW
                ' Each bay from 0 to NoW adds its interval count plus one node, because a wall's
                ' left and right faces are separate columns and no bay shares a column with its
                ' neighbour.
                Nx = Nx + (nxW(i) + 1)
            Next
            Nx = Nx + Nex
            ' nxW is widened by one slot and turned into running totals, so nxW(i) becomes the
            ' column index at wall i's left face and nxW(NoW+1) the last column. Example: counts 5
            ' and 4 give nxW(0)=5 and nxW(1)=5+4+1=10, so bay 1 holds columns 6 to 10.
            ReDim Preserve nxW(NoW + 1)
            For i = 1 To NoW
                nxW(i) = nxW(i - 1) + nxW(i) + 1
            Next
            nxW(NoW + 1) = Nx
            Dim Y_TopWall_Bot(NoW) As Double

            For i = 0 To NoW
                Y_TopWall_Bot(i) = DS.Staging(i).S(MyN).WallBottomActive
                ' The toe elevation of each wall is its active bottom, or Top minus L when no wall
                ' segment is active in this stage.
                If DS.Staging(i).S(MyN).AnyWallIsActive = False Then Y_TopWall_Bot(i) = DS.Staging(i).MyWall.Top - DS.Staging(i).MyWall.L
                'calculate number of element on the above wall / retaining wall
                'According to the sub, the mimimum size of an element is (void+0.5m. , void+1,...)
                'where void is the length of the void between soil and wall. In this calculation the
                'minimum size optimised is 1,2,3...meters
                nyW(i) = Int((MaxEL - Y_TopWall_Bot(i)) / (dL + 1))
                'calculate the average size of an element for the above calculation.
                dyW(i) = (MaxEL - Y_TopWall_Bot(i)) / nyW(i)
            Next
            'distance below design wall toe to global minimum
            Ny2 = Int((Y_TopWall_Bot(0) - GRF.Ymin) / (dL + 1))

            'total number elements below toe of wall = number of elements in wall + number of elements below wall toe
            Ny2 = nyW(0) + 1 + Ny2

            'Calculate the element size below toe of wall.
            For i = 0 To NoW
                ' Rows use a step of dL+1, and wall 0's toe fixes the row count for the whole
                ' grid. Example: MaxEL 10, toe -5, dL 1 and Ymin -20 give nyW(0)=Int(15/2)=7 and
                ' Ny2=7+1+7=15.
                dyW(i) = (Y_TopWall_Bot(i) - GRF.Ymin) / Ny2
            Next

            Try
                ' If the resize fails, the exception text is shown in a message box and the method
                ' carries on.
                ReDim Pw(Nx, Ny2)
            Catch ex As Exception
                MsgBox(ex.ToString)
            End Try

            ' ReDim Preserve keeps the existing Ny_A entries. A column whose water level is never
            ' bracketed below keeps that old value, or 0 for a new slot.
            ReDim Preserve Ny_A(Nx)
            Pw(0, 0).X = GRF.Xmin
            Pw(0, 0).Y = MaxEL

            ' In the left bay, rows 0 to nyW(0) split MaxEL down to wall 0's toe evenly, and the
            ' rows below split the toe down to Ymin evenly, so the toe lies exactly on row nyW(0).
            For i = 0 To nxW(0)
                X = Pw(0, 0).X + (DS.Staging(0).MyWall.X - GRF.Xmin) * i / nxW(0)
                Dy = MaxEL - Y_TopWall_Bot(0)
                For j = 0 To nyW(0)
                    Pw(i, j).X = X
                    Pw(i, j).Y = MaxEL - Dy * j / nyW(0)
                Next
                Dy = Y_TopWall_Bot(0) - GRF.Ymin
                Cy = Y_TopWall_Bot(0)
                For j = nyW(0) + 1 To Ny2
                    Pw(i, j).X = X
                    Pw(i, j).Y = Cy - (Dy * (j - nyW(0)) / (Ny2 - nyW(0)))
                Next
            Next

            'Calculate established node spacing between Walls X(1)
            For n = 0 To NoW - 1
                ' Bay n+1 runs from wall n's right face to wall n+1's left face and takes its row
                ' split from wall n's toe, so rows are level only within a bay. Example: right
                ' face 11 and next wall at 19 give columns 6 to 10 at X = 11, 13, 15, 17, 19.
                Cx = DS.Staging(n + 1).MyWall.X - DS.Staging(n).MyWall.X - DS.GetWallSection(n, P3).GetSectionWidth
                X = DS.Staging(n).MyWall.X + DS.GetWallSection(n, P3).GetSectionWidth

                For i = nxW(n) + 1 To nxW(n + 1)

                    Pw(i, 0).X = X + (Cx * (i - nxW(n) - 1) / (nxW(n + 1) - nxW(n) - 1))
                    Dy = MaxEL - Y_TopWall_Bot(n)

                    For j = 0 To nyW(n)
                        Pw(i, j).X = Pw(i, 0).X
                        Pw(i, j).Y = MaxEL - (Dy * j / nyW(n))
                    Next

                    Dy = Y_TopWall_Bot(n) - GRF.Ymin
                    Cy = Y_TopWall_Bot(n)

                    For j = nyW(n) + 1 To Ny2
                        Pw(i, j).X = Pw(i, 0).X
                        Pw(i, j).Y = (Cy - (Dy * (j - nyW(n)) / (Ny2 - nyW(n))))
                    Next
                Next
            Next

            'CALCULATE ESTABLISHED NODE SPACING BETWEEN LAST WALL AND RIGHT BOUNDARY X(nx+1)

            Dim iwall As Integer
            ' The last bay runs from the last wall's right face to the same right limit as
            ' GRF.Xmax, and its rows follow that wall's toe.
            Dim RightLimit As Double = DS.Staging(NoW).S(MyN).GetRightXLimit
            iwall = NoW

            Cx = RightLimit - DS.Staging(iwall).MyWall.X - DS.GetWallSection(iwall, P3).GetSectionWidth
            X = DS.Staging(iwall).MyWall.X + DS.GetWallSection(iwall, P3).GetSectionWidth

            For i = nxW(iwall) + 1 To nxW(iwall + 1)

                Pw(i, 0).X = X + (Cx * (i - nxW(iwall) - 1) / (nxW(iwall + 1) - nxW(iwall) - 1))
                Dy = MaxEL - Y_TopWall_Bot(iwall)

                For j = 0 To nyW(iwall)
                    Pw(i, j).X = Pw(i, 0).X
                    Pw(i, j).Y = MaxEL - (Dy * j / nyW(iwall))
                Next

                Dy = Y_TopWall_Bot(iwall) - GRF.Ymin
                Cy = Y_TopWall_Bot(iwall)

                For j = nyW(iwall) + 1 To Ny2
                    Pw(i, j).X = Pw(i, 0).X
                    Pw(i, j).Y = (Cy - (Dy * (j - nyW(iwall)) / (Ny2 - nyW(iwall))))
                Next
            Next

            ' Extra nodes are added at soil layer boundaries from the boring. Ny2 is then read
            ' again from Pw's upper bound, so the loops below follow the row count Pw has after
            ' this call.
            Call WaterFlow_InsertBoundaryPointsAtLayers(MyB, Pw, DS.ProjectInfo)

            '3. Calls subroutine to sense when water level is above ground surface and establish boundary.
            Ny2 = Pw.GetUpperBound(1)
            ' In each column, the first pair of adjacent nodes that brackets the ground surface
            ' has its nearer node moved onto the surface. Example: nodes at 10 and 8 with the
            ' surface at 9.4 move the upper node to 9.4; with the surface at 8.5 the lower node
            ' moves.
            For i = 0 To Nx
                For j = 0 To Ny2 - 1
                    Dim Yjd = Pw(i, j).Y
                    Dim Yj1d = Pw(i, j + 1).Y
                    Dim y_sur = Y_SurfaceGeneral(MyN, Pw(i, j).X, DS, P3)
                    If Yjd >= y_sur And y_sur >= Yj1d Then
                        Dim Yjab = Yjd - y_sur
                        Dim Y1j1ab = y_sur - Yj1d
                        If Yjab < Y1j1ab Then
                            Pw(i, j).Y = y_sur
                        Else
                            Pw(i, j + 1).Y = y_sur
                        End If
                        Exit For
                    End If
                Next
            Next

            ' This runs the same bracketing search for the water level, capped at MaxEL so that
            ' water above the mesh still lands on the top pair. The moved node gets a defined head
            ' equal to the uncapped level, and its row becomes Ny_A(i), the column's first
            ' saturated row.
            For i = 0 To Nx
                For j = 0 To Ny2 - 1
                    Dim Yjd = Pw(i, j).Y
                    Dim Yj1d = Pw(i, j + 1).Y
                    Dim Y_water = Water_EL(MyN, Pw(i, j).X, DS, 0)
                    Dim Y_waterB = Y_water
                    Y_water = Math.Min(Y_water, MaxEL)
                    If Yjd >= Y_water And Y_water >= Yj1d Then
                        Dim Yjab = Yjd - Y_water
                        Dim Y1j1ab = Y_water - Yj1d
                        If j > 0 Then
                            ' When the upper node sits at MaxEL and the water is below it, the
                            ' lower node is moved instead, which keeps that node at the mesh top.
                            If Yjd = MaxEL And Y_waterB < Yjd Then
                                Pw(i, j + 1).Y = Y_waterB
                                Pw(i, j + 1).DefinedHead = True
                                Pw(i, j + 1).H = Y_waterB
                                Ny_A(i) = j + 1
                            Else
                                If Yjab < Y1j1ab Then
                                    Pw(i, j).Y = Y_water
                                    Pw(i, j).DefinedHead = True
                                    Pw(i, j).H = Y_waterB
                                    Ny_A(i) = j
                                Else
                                    Pw(i, j + 1).Y = Y_water
                                    Pw(i, j + 1).DefinedHead = True
                                    Pw(i, j + 1).H = Y_waterB
                                    Ny_A(i) = j + 1
                                End If
                            End If
                        Else
                            ' If the top node still sits at MaxEL, the branches below it are
                            ' reached only when the water is at or above MaxEL, which the cap has
                            ' already turned into MaxEL.
                            If Yjd = MaxEL And Y_waterB < Yjd Then
                                Pw(i, j + 1).Y = Y_waterB
                                Pw(i, j + 1).DefinedHead = True
                                Pw(i, j + 1).H = Y_waterB
                                Ny_A(i) = j + 1
                            ElseIf Math.Round(Y1j1ab, 3) = 0 Then
                                Pw(i, j + 1).Y = Y_waterB
                                Pw(i, j + 1).DefinedHead = True
                                Pw(i, j + 1).H = Y_waterB
                                Ny_A(i) = j + 1
                            Else
                                Pw(i, j).Y = Y_water
                                Pw(i, j).DefinedHead = True
                                Pw(i, j).H = Y_waterB
                                Ny_A(i) = j
                            End If
                        End If
                        Exit For
                    End If
                Next
            Next
            ' Each toe row is found again as the row in the wall's left-face column whose Y equals
            ' the toe to three decimals, since inserted layer points can shift row numbers. If no
            ' row matches, nyW(i) keeps its earlier value.
            For i = 0 To NoW
                For j = 0 To Ny2
                    If Math.Round(Pw(nxW(i), j).Y, 3) = Math.Round(Y_TopWall_Bot(i), 3) Then
                        nyW(i) = j
                        Exit For
                    End If
                Next
            Next

            '4. Calls subroutine to create active and inactive boundaires
            Dim PointSoil As Soil
            ' Soil properties are looked up only for nodes at or below the ground surface: kx
            ' takes the soil's Kx, ky its Kz and nPoisson its v. Nodes above ground keep the
            ' values they already held.
            For i = 0 To Nx
                For j = 0 To Ny2
                    Dim Yjd As Double = Y_SurfaceGeneral(MyN, Pw(i, j).X, DS, P3)
                    If Pw(i, j).Y <= Yjd Then
                        With Pw(i, j)
                            PointSoil = SoilAt_XYZ(MyN, .X, .Y, DS, MyB, MySoils, tempUserCode, True, DS.UseCustomLineMode, False, False, P3.Slabs, P3)
                            .kx = PointSoil.Kx
                            .ky = PointSoil.Kz
                            .nPoisson = PointSoil.v
                        End With
                    End If
                Next
            Next

            ' Rows above Ny_A(i) are flagged inactive and above the water table, while Ny_A(i) and
            ' every row below it are active.
            For i = 0 To Nx
                For j = 0 To Ny2
                    If j < Ny_A(i) Then
                        Pw(i, j).IsActive = False
                        Pw(i, j).IsAboveGWT = True
                    Else
                        Pw(i, j).IsActive = True
                        Pw(i, j).IsAboveGWT = False
                    End If
                Next
            Next

            'Programming change on 180216
            For n = 0 To NoW

                ' VB reads this as (Pw(...).X = wall X) = False, so the block runs when column
                ' nxW(n) is not exactly at the wall's X. It then takes the first row-0 column
                ' whose X matches, and leaves nxW(n) unchanged if none does.
                If Pw(nxW(n), 0).X = DS.Staging(n).MyWall.X = False Then
                    For i = 0 To Pw.GetUpperBound(0)
                        If Pw(i, 0).X = DS.Staging(n).MyWall.X Then
                            nxW(n) = i
                            Exit For
                        End If
                    Next
                End If
            Next
            'End programming shange on 180216
        End Sub

        ''' <summary>
        ''' Gives interior nodes their starting head. In columns between 1 and Nx-1, from the first
        ''' saturated row (at least row 1) down to row Ny2-1, H and Ho are set to the water
        ''' elevation at the node's X. The edge columns and the top and bottom rows are set by
        ''' Set_DefaultFlowBoundaries_MultWALLS. This method relies on nxW, nyW and Ny_A as left by
        ''' Set_GroundWaterGrid_MultWalls.
        ''' </summary>
        Public Shared Sub Set_FullFlowNodes_MultWALLS(MyN As Integer, ByRef Pw(,) As GroundWaterPoint, ByRef Ny_A() As Integer, ByRef nxW As Integer(), ByRef nyW As Integer(), ByRef DS As DesignSection)
            'Preform the following tasks
            '1. Locates ground surface and establishes active node
            '2. Locates design ground water and establishes active nodes

            'Calls subroutine to locate ground surface and establishes active nodes
            Dim Nx_L As Integer
            Dim i As Integer
            Dim Nx As Integer = Pw.GetUpperBound(0)
            Dim Ny2 As Integer = Pw.GetUpperBound(1)
            Dim j As Integer
            Dim Nx_Left As Integer
            Dim Ya As Double
            Dim Yb As Double
            Dim Y_water As Double
            Dim iE As Integer
            Dim i1 As Integer
            Dim NoW As Integer = DS.GetNumberOfWalls


            i1 = 1
            For iE = 0 To NoW

                ' Nx_L stops one column short of wall iE's left face, so that when the wall is
                ' active its two face columns are handled separately.
                Nx_L = nxW(iE) - 1

                If DS.Staging(iE).S(MyN).AnyWallIsActive Then

                    For i = i1 To Nx_L
                        For j = Math.Max(Ny_A(i), 1) To Ny2 - 1
                            Pw(i, j).H = Water_EL(MyN, Pw(i, j).X, DS, False)
                            Pw(i, j).Ho = Pw(i, j).H
                            Call Set_StandardGWTboundary(Pw, i, j, 0)
                        Next
                    Next

                    Dim Y2 As Double
                    Dim Y1 As Double
                    ' Y2 receives the water elevation on the left of the wall and Y1 the one on
                    ' the right, the same order as Y_l and Y_r in
                    ' Set_DefaultFlowBoundaries_MultWALLS.
                    DS.Staging(iE).S(MyN).GetLeftRightWaterElev(Y2, Y1, DS.Staging(iE).MyWall.X)
                    ' Below the toe, the two face columns get heads interpolated linearly across
                    ' the wall thickness, measured on the toe row. Example: left 5, right 2 and
                    ' faces 1 apart give a slope of -3, so the left face column gets 5 and the
                    ' right one gets 2.
                    Dim slp As Double = (Y1 - Y2) / (Pw(nxW(iE) + 1, nyW(iE)).X - Pw(nxW(iE), nyW(iE)).X)

                    For i = nxW(iE) To nxW(iE) + 1
                        For j = nyW(iE) + 1 To Ny2 - 1
                            Pw(i, j).H = Y2 + slp * (Pw(i, j).X - Pw(nxW(iE), nyW(iE)).X)
                            Pw(i, j).Ho = Pw(i, j).H
                            Call Set_StandardGWTboundary(Pw, i, j, 0)
                        Next
                    Next

                Else
                    ' With no active wall there is no barrier, so the loop runs two columns
                    ' further and covers both face columns over all saturated rows.
                    For i = i1 To Nx_L + 2
                        For j = Math.Max(Ny_A(i), 1) To Ny2 - 1
                            Pw(i, j).H = Water_EL(MyN, Pw(i, j).X, DS, False)
                            Pw(i, j).Ho = Pw(i, j).H
                            Call Set_StandardGWTboundary(Pw, i, j, 0)
                        Next
                    Next
                End If

                ' The next bay's loop starts at wall iE's right face column.
                i1 = nxW(iE) + 1

            Next

            ' The last bay starts one column past the last wall's right face and stops before the
            ' right edge column Nx.
            Nx_Left = nxW(NoW) + 2

            For i = Nx_Left To Nx - 1
                For j = Math.Max(Ny_A(i), 1) To Ny2 - 1
                    Pw(i, j).H = Water_EL(MyN, Pw(i, j).X, DS, False)
                    Pw(i, j).Ho = Pw(i, j).H
                    Call Set_StandardGWTboundary(Pw, i, j, 0)
                Next
            Next
        End Sub
        ''' <summary>
        ''' Sets fixed boundaries on top of the starting heads. Both faces of each active wall above
        ''' its toe become closed-flow nodes carrying the water level on their side. Column 0 gets a
        ''' defined head on every row, column Nx on rows 1 to Ny2, and the bottom row between them
        ''' is closed. The edges are written after the walls, so an edge setting wins where both
        ''' apply. The codes passed to Set_StandardGWTboundary are 4 and 2 on left and right wall
        ''' faces, 7 and 8 at the toes, 4 and 6 on the right edge, and 1 along the bottom.
        ''' </summary>
        Public Shared Sub Set_DefaultFlowBoundaries_MultWALLS(ByVal MyN As Integer, ByRef MyST As Stage, ByRef Pw(,) As GroundWaterPoint, ByRef nxW As Integer(), ByRef nyW As Integer(), ByRef DS As DesignSection)
            'Perform the following tasks
            '1. Find areas where flow should not occur and assign fixed flow conditions
            '2. Set Minimum Head values to coresponding elevations of surface water
            '3. Sets conditions for Elements below ground water table.
            '4. Sets Boundary Conditions for elements below retaining wall
            '5. Sets Boundary conditions for left and right boundary elements.

            'Calls subroutine to find areas where flow should not occur and assign fixed flow conditions
            Dim i As Integer
            Dim Nx As Integer = Pw.GetUpperBound(0)
            Dim Ny2 As Integer = Pw.GetUpperBound(1)
            Dim Y_water As Double
            Dim Y_Initial As Double
            Dim Y_l As Double
            Dim Y_r As Double
            Dim j As Integer
            Dim iE As Integer
            Dim p_L As Double = DS.Staging(0).MyWall.X
            Dim NoW As Integer = DS.GetNumberOfWalls
            For iE = 0 To NoW
                'is there anything on left side?
                DS.Staging(iE).S(MyN).GetLeftRightWaterElev(Y_l, Y_r, DS.Staging(iE).MyWall.X)
                If DS.Staging(iE).S(MyN).AnyWallIsActive Then
                    Dim iL As Integer = nxW(iE)
                    Dim iR As Integer = iL + 1
                    ' Only rows 1 to nyW(iE)-1 of both face columns are covered here; the toe row
                    ' is set separately just after.
                    For j = 1 To nyW(iE) - 1
                        With Pw(iL, j)
                            .ClosedFlow = True
                            .DefinedHead = False
                        End With
                        Pw(iL, j).H = Y_l
                        Pw(iL, j).Ho = Y_l
                        Set_StandardGWTboundary(Pw, iL, j, 4)
                        With Pw(iR, j)
                            .ClosedFlow = True
                            .DefinedHead = False
                        End With
                        Pw(iR, j).H = Y_r
                        Pw(iR, j).Ho = Y_r
                        Set_StandardGWTboundary(Pw, iR, j, 2)
                    Next
                    Pw(nxW(iE), nyW(iE)).ClosedFlow = True
                    Pw(nxW(iE), nyW(iE)).DefinedHead = False
                    Pw(nxW(iE), nyW(iE)).H = Y_l
                    Pw(nxW(iE), nyW(iE)).Ho = Y_l
                    Set_StandardGWTboundary(Pw, iL, j, 7)
                    j = nyW(iE)
                    Pw(nxW(iE) + 1, nyW(iE)).ClosedFlow = True
                    Pw(nxW(iE) + 1, nyW(iE)).DefinedHead = False
                    Pw(nxW(iE) + 1, nyW(iE)).H = Y_r
                    Pw(nxW(iE) + 1, nyW(iE)).Ho = Y_r
                    Set_StandardGWTboundary(Pw, nxW(iE) + 1, nyW(iE), 8)
                End If
            Next

            'Calls subroutine to set Minimum Head values to coresponding elevations of surface water
            'Set ground water elevations for points along left side of 
            '   Excavation i=0
            Y_Initial = Water_EL(MyN, Pw(0, 0).X, DS, 0)
            ' Every node of column 0 gets the same defined head, the water elevation at the left
            ' edge, which makes the left side a fixed-head boundary from top to bottom.
            For j = 0 To Ny2
                Pw(0, j).DefinedHead = True
                Pw(0, j).ClosedFlow = False
                Pw(0, j).Ho = Y_Initial
                Pw(0, j).H = Y_Initial
            Next

            'Sets condition for right side of excavation 
            'Set ground water elevations for points along right side of Excavation
            Y_Initial = Water_EL(MyN, Pw(Nx, 0).X, DS, 0)
            ' The right edge uses the water elevation at its own X. Row 0 of this column is not
            ' changed here, and the bottom corner gets code 6 instead of 4.
            For j = 1 To Ny2 - 1
                Pw(Nx, j).ClosedFlow = False
                Pw(Nx, j).DefinedHead = True
                Pw(Nx, j).Ho = Y_Initial
                Pw(Nx, j).H = Y_Initial
                Call Set_StandardGWTboundary(Pw, Nx, j, 4)
            Next
            Pw(Nx, Ny2).ClosedFlow = False
            Pw(Nx, Ny2).DefinedHead = True
            Pw(Nx, Ny2).Ho = Y_Initial
            Pw(Nx, Ny2).H = Y_Initial
            Call Set_StandardGWTboundary(Pw, Nx, Ny2, 6)

            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

            For i = 1 To Nx - 1
                Pw(i, Ny2).ClosedFlow = True
                Pw(i, Ny2).DefinedHead = False
                Pw(i, Ny2).Ho = Water_EL(MyN, Pw(i, Ny2).X, DS, 0)
                Pw(i, Ny2).H = Pw(i, Ny2).Ho
                Call Set_StandardGWTboundary(Pw, i, Ny2, 1)
            Next

        End Sub

#End Region

#Region "Calculate all flows within water mesh"
        ''' <summary>
        ''' Copies pore pressures from the mesh onto each active wall's pressure profile Wres for
        ''' stage MyN: the left face goes into WpresL and the right face into WpresR. Ugamma is 1000
        ''' when MyU is 1 or less and 1/ConvG when MyU is 2 or more; it only scales the free water
        ''' above the right-side ground. The scans step up through Wres.EL from a start index and
        ''' stop at the first elevation below the current node pair, so EL is expected to run from
        ''' top to bottom.
        ''' </summary>
        Public Shared Sub U_Wall_FlowNet_MultWalls(MyN As Integer, ByRef Pw(,) As GroundWaterPoint, ByRef MyU As Integer, ByRef MyI As MODprojectInfo.ProjectInformation, ByRef DS As DesignSection, ByRef P3 As Project3D_Deep)
            'Perform the following tasks
            '1. updates nodal water pressures in walls
            '2. updates nodal water pressures in ground

            'Calls subroutine to Updates nodal water pressures in walls
            Dim Ugamma As Double = 1000
            If MyU = 1 Then
                Ugamma = 1000
            ElseIf MyU >= 2 Then
                Ugamma = 1 / MyI.ConvG
            End If
            Dim i As Integer
            Dim Nx As Integer = Pw.GetUpperBound(0)
            Dim Ny2 As Integer = Pw.GetUpperBound(1)
            Dim j As Integer
            Dim X_left As Double
            Dim X_right As Double
            Dim jbi_left As Integer
            Dim jtop_left As Integer
            Dim jbot As Integer
            Dim jtop_right As Integer
            Dim Y_top_save As Double
            Dim Y_bot_save As Double
            Dim u_bot_leftt As Double
            Dim u_top_leftw As Double
            Dim u_ratio_l As Double
            Dim Y_It As Integer
            Dim Y_1_save As Double
            Dim Y_2b_save As Double
            Dim u_top_rightt As Double
            Dim u_bot_rightt As Double
            Dim u_ratio_r As Double
            Dim Y_ir As Integer
            Dim Y_aparI As Double
            Dim Y As Double
            Dim Y2 As Double
            Dim u As Double
            Dim u2 As Double
            Dim Y_surf As Double
            Dim Y_surf2 As Double

            Dim n As Double
            Dim u_final As Double
            Dim Y_surfaceL As Double
            Dim Y_surfaceR As Double

            Dim NoW As Integer = DS.GetNumberOfWalls

            For i_w = 0 To NoW
                With DS.Staging(i_w).S(MyN)
                    Dim wall_width As Double = DS.GetWallSection(i_w, P3).GetSectionWidth
                    jbi_left = 0 : jtop_left = 0 : jbot = 0 : Y_ir = 0
                    If .AnyWallIsActive Then

                        Y_top_save = .WallTopActive
                        Y_bot_save = .WallBottomActive
                        Y_aparI = Y_top_save - Y_bot_save
                        X_left = DS.Staging(i_w).MyWall.X
                        DS.Staging(i_w).S(MyN).GetLeftRightWaterElev(Y_surfaceL, Y_surfaceR, X_left)

                        ' Face columns are found in row 0 by X rounded to four decimals: jbi_left
                        ' at the wall's X and jtop_left at X plus section width. Index 0 doubles
                        ' as "not found", so a second pass accepts the first column within 0.25 of
                        ' the face.
                        For i = 0 To Nx
                            If Math.Round(Pw(i, 0).X, 4) = Math.Round(X_left, 4) Then jbi_left = i
                            If Math.Round(Pw(i, 0).X, 4) = Math.Round(X_left + wall_width, 4) Then jtop_left = i : Exit For
                        Next
                        If jbi_left = 0 Then
                            For i = 0 To Nx
                                If Pw(i, 0).X >= (X_left - 0.25) And Pw(i, 0).X <= (X_left + 0.25) Then jbi_left = i : Exit For
                            Next
                        End If
                        If jtop_left = 0 Then
                            For i = 0 To Nx
                                If Pw(i, 0).X >= (X_left + wall_width - 0.25) And Pw(i, 0).X <= (X_left + wall_width + 0.25) Then jtop_left = i : Exit For
                            Next
                        End If
5:                      For j = 0 To Ny2
                            ' jbot is the toe row in the left-face column, matched to two
                            ' decimals. Failing that, the first row within 0.25 of the toe is
                            ' taken and control returns to label 5; a fresh exact search that
                            ' finds nothing keeps the tolerance match.
                            If Math.Round(Pw(jbi_left, j).Y, 2) = Math.Round(Y_bot_save, 2) Then
                                jbot = j
                                Exit For
                            End If
                        Next
                        If jbot = 0 Then
                            For j = 0 To Ny2
                                If Pw(jbi_left, j).Y >= (Y_bot_save - 0.25) And Pw(jbi_left, j).Y <= (Y_bot_save + 0.25) Then
                                    jbot = j
                                    GoTo 5
                                End If
                            Next
                        End If
                        ' Walks down the left face from the top row to the toe. For each pair of
                        ' active nodes, every Wres elevation between them gets u interpolated
                        ' linearly; a pair with an inactive node writes zero. Example: u 0 at Y 4
                        ' and 20 at Y 2 give a slope of -10, so EL 3 receives 0 + (-10)(3-4) = 10.
                        For j = 0 To jbot - 1
                            If Pw(jbi_left, j).IsActive And Pw(jbi_left, j + 1).IsActive Then
                                Y = Pw(jbi_left, j).Y
                                Y2 = Pw(jbi_left, j + 1).Y

                                u_ratio_l = (Pw(jbi_left, j + 1).u - Pw(jbi_left, j).u) / (Y2 - Y)
                                u_bot_leftt = Pw(jbi_left, j).u
                                For Y_It = Y_ir To DS.Staging(i_w).Wres.Nd
                                    If DS.Staging(i_w).Wres.EL(Y_It) <= Y And DS.Staging(i_w).Wres.EL(Y_It) >= Y2 Then DS.Staging(i_w).Wres.WpresL(Y_It, MyN) = u_bot_leftt + (u_ratio_l * (DS.Staging(i_w).Wres.EL(Y_It) - Y))
                                    If DS.Staging(i_w).Wres.EL(Y_It) < Y2 Then
                                        ' Y_ir is kept one index back, so the next pair resumes
                                        ' the scan there instead of at the top of the profile.
                                        Y_ir = Math.Max(0, Y_It - 1)
                                        Exit For
                                    End If
                                Next
                                ' On the pair that ends at the toe, the last profile point Nd is
                                ' set straight to the toe node's u, whether or not its elevation
                                ' fell in range.
                                If j + 1 = jbot Then DS.Staging(i_w).Wres.WpresL(DS.Staging(i_w).Wres.Nd, MyN) = Pw(jbi_left, j + 1).u
                            Else
                                For Y_It = Y_ir To DS.Staging(i_w).Wres.Nd
                                    If DS.Staging(i_w).Wres.EL(Y_It) <= Y And DS.Staging(i_w).Wres.EL(Y_It) >= Y2 Then DS.Staging(i_w).Wres.WpresL(Y_It, MyN) = 0
                                    If DS.Staging(i_w).Wres.EL(Y_It) < Y2 Then Exit For
                                Next
                            End If
                        Next
                        ' Y_surf, the last point of the left surface, is the grade at the wall.
                        ' When the left water level is above it, pressures from the top of the
                        ' profile down to that grade are replaced with ConvG·g·(level − EL),
                        ' floored at 0. Example: level 3, EL 1, g 9.81 and ConvG 1 give 19.62.
                        Y_surf = .SurfaceL(.SurfaceL.GetUpperBound(0)).Y
                        If Y_surfaceL > Y_surf Then
                            u = Y_surfaceL
                            For Y_It = 0 To DS.Staging(i_w).Wres.Nd
                                If DS.Staging(i_w).Wres.EL(Y_It) < Y_surf Then Exit For
                                DS.Staging(i_w).Wres.WpresL(Y_It, MyN) = Math.Max(MyI.ConvG * DS.Staging(0).Water.g * (u - DS.Staging(i_w).Wres.EL(Y_It)), 0)
                            Next
                        End If
                    End If
                    ' The right face repeats the left-face interpolation on column jtop_left, with
                    ' the scan index reset to 0. This block sits outside the active-wall test, but
                    ' for an inactive wall jbot is 0 and the loop does not run.
                    Y_ir = 0
                    For j = 0 To jbot - 1
                        Y = Pw(jtop_left, j).Y
                        Y2 = Pw(jtop_left, j + 1).Y
                        If Pw(jtop_left, j).IsActive And Pw(jtop_left, j + 1).IsActive Then
                            u_ratio_r = (Pw(jtop_left, j + 1).u - Pw(jtop_left, j).u) / (Y2 - Y)
                            u_bot_rightt = Pw(jtop_left, j).u
                            For Y_It = Y_ir To DS.Staging(i_w).Wres.Nd
                                If DS.Staging(i_w).Wres.EL(Y_It) <= Y And DS.Staging(i_w).Wres.EL(Y_It) >= Y2 Then DS.Staging(i_w).Wres.WpresR(Y_It, MyN) = u_bot_rightt + (u_ratio_r * (DS.Staging(i_w).Wres.EL(Y_It) - Y))
                                If DS.Staging(i_w).Wres.EL(Y_It) < Y2 Then
                                    Exit For
                                End If
                            Next
                            If j + 1 = jbot Then DS.Staging(i_w).Wres.WpresR(DS.Staging(i_w).Wres.Nd, MyN) = Pw(jtop_left, j + 1).u
                        Else
                            For Y_It = Y_ir To DS.Staging(i_w).Wres.Nd
                                If DS.Staging(i_w).Wres.EL(Y_It) <= Y And DS.Staging(i_w).Wres.EL(Y_It) >= Y2 Then DS.Staging(i_w).Wres.WpresR(Y_It, MyN) = 0
                                If DS.Staging(i_w).Wres.EL(Y_It) < Y2 And Y_ir = 0 Then Y_ir = Math.Max(0, Y_It - 1) : Exit For
                            Next
                        End If
                    Next
                    ' Free water above the first point of the right surface is applied the same
                    ' way, here as g·(level − EL)/Ugamma, floored at 0.
                    If Y_surfaceR > .SurfaceR(0).Y Then
                        u = Y_surfaceR
                        For Y_It = 0 To DS.Staging(i_w).Wres.Nd
                            If DS.Staging(i_w).Wres.EL(Y_It) < .SurfaceR(0).Y Then Exit For
                            DS.Staging(i_w).Wres.WpresR(Y_It, MyN) = Math.Max(DS.Staging(0).Water.g * (u - DS.Staging(i_w).Wres.EL(Y_It)) / Ugamma, 0)
                        Next
                    End If
                    ' With a lining, a side flagged as plugged has its pressures set to zero above
                    ' its grade: on the left above the last left-surface point, on the right above
                    ' the first right-surface point.
                    If DS.Staging(i_w).S(MyN).Water.UseLining = True Then
                        Dim syl As Double = .SurfaceL(.SurfaceL.GetUpperBound(0)).Y
                        Dim syr As Double = .SurfaceR(0).Y
                        Dim xyl As Double = DS.Staging(i_w).Wres.x
                        Dim xyr As Double = .SurfaceR(0).X
                        'find the coordinates above the point of plugging.

                        'Point for point, make the elevations above water to zero.
                        If .WaterIsPluggedLeft = True Then
                            For Y_It = 0 To DS.Staging(i_w).Wres.Nd
                                If DS.Staging(i_w).Wres.EL(Y_It) > syl Then DS.Staging(i_w).Wres.WpresL(Y_It, MyN) = 0
                            Next
                        End If
                        If .WaterIsPluggedRight = True Then
                            For Y_It = 0 To DS.Staging(i_w).Wres.Nd
                                If DS.Staging(i_w).Wres.EL(Y_It) > syr Then DS.Staging(i_w).Wres.WpresR(Y_It, MyN) = 0
                            Next
                        End If
                    End If
                End With
            Next

        End Sub

        ''' <summary>
        ''' Splits the grid into bays at the wall faces and gets each bay's flow from FlowQuantity
        ''' over its column range, scaled by 3600. Bay 0 runs from column 0 to nxW(0), the bay right
        ''' of wall i_w from nxW(i_w)+1 to nxW(i_w+1), and the last bay from nxW(NoW)+1 to Nx.
        ''' </summary>
        Public Shared Sub CalculateWaterFlowsMultWalls(ByRef MyN As Integer, ByRef PW(,) As GroundWaterPoint, ByRef Ny_A As Integer(), ByRef nxW As Integer(), ByRef DS As DesignSection)
            'This subroutine calculates the total flow Qwaterflow for each wall station
            Dim NoW As Integer = DS.GetNumberOfWalls
            Dim QoutL(NoW) As Double
            Dim QoutR(NoW) As Double
            Dim QwaterFlow As Double
            Dim Nx As Integer = PW.GetUpperBound(0)
            Dim Ny2 As Integer = PW.GetUpperBound(1)
            Dim i_w As Integer

            QoutL(0) = FlowQuantity(PW, 0, nxW(0), Ny_A)
            QoutL(0) *= 3600
            For i_w = 0 To NoW - 1
                QoutR(i_w) = FlowQuantity(PW, nxW(i_w) + 1, nxW(i_w + 1), Ny_A)
                QoutR(i_w) *= 3600
            Next
            QoutR(NoW) = FlowQuantity(PW, nxW(NoW) + 1, Nx, Ny_A)
            QoutR(NoW) *= 3600

            ' An inner bay lies to the right of one wall and to the left of the next, so its flow
            ' is copied to the next wall's left value and counts for both walls.
            For i_w = 1 To NoW
                QoutL(i_w) = QoutR(i_w - 1)
            Next

            For i_w = 0 To NoW

                ' Negative bay flows are dropped before the two sides are added. Example: left -1
                ' and right 2 give a QwaterFlow of 2.
                QwaterFlow = Math.Max(QoutL(i_w), 0) + Math.Max(QoutR(i_w), 0)
                DS.Staging(i_w).S(MyN).QwaterFlow = QwaterFlow
            Next
        End Sub
#End Region

#Region "Calculate all stresses"
        ''' <summary>
        ''' For each node, SVE gives the total vertical stress SVT for the water elevation at the
        ''' node's X. The effective stress is SVT minus the node's u, and FS is SVT/u. u must
        ''' already be set on the nodes; where u is 0 or negative, FS keeps its previous value.
        ''' Example: SVT 100 and u 40 give SVE 60 and FS 2.5.
        ''' </summary>
        Public Shared Sub Calculate_GWT_SoilStresses_MultWALLS(ByRef GP(,) As GroundWaterPoint, MyN As Integer, ByRef MyB As Boring, ByRef MyU As Integer, ByRef MySoils() As Soil, ByRef DS As DesignSection, ByRef tempUserCode As General_SoilCode, ByRef P3 As Project3D_Deep)
            Dim i As Integer
            Dim j As Integer
            Dim Nx As Integer = GP.GetUpperBound(0)
            Dim Ny2 As Integer = GP.GetUpperBound(1)
            Dim x As Double
            Dim y As Double
            Dim el As Double
            Dim FL As Integer

            'This sub calculates sigmavprime using the Spencer (1953) equation.
            'It also calculates u and factor of safety. It calls the function SVE
            'which calculates the total stress.


            'Calls function to calculate total vertical stress, u_water and factor of safety.
            For i = 0 To Nx
                For j = 0 To Ny2

                    x = GP(i, j).X
                    y = GP(i, j).Y
                    ' FL is never assigned, so Water_EL receives 0 here.
                    el = Water_EL(MyN, GP(i, j).X, DS, FL)

                    GP(i, j).SVT = SVE(P3.Slabs, MyN, x, y, el, 0, MyB, True, MyU, MySoils, DS, True, DS.UseCustomLineMode, tempUserCode, True, P3)

                    GP(i, j).SVE = GP(i, j).SVT - GP(i, j).u

                    If GP(i, j).u > 0 Then
                        GP(i, j).FS = GP(i, j).SVT / GP(i, j).u
                    End If

                Next
            Next

        End Sub


#End Region

    End Class


End Module
