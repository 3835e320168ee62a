' Builds and draws the block geometry of walls in a design section, and keeps each wall's
' per-stage activation data. Module-level routines append a wall to the section's wall array, draw
' every wall, and supply slope and line-intersection helpers. MSEwall turns two, three or four
' picked points into a bottom-up stack of BlockRow objects, each holding one BlockBox
' quadrilateral, and records the face end points, block count and tilt angles.
' GenerateBlockWallFromUserPoints picks the builder by point count and then sizes the per-stage
' arrays to the section's stage count. Draw hands each row's block to BlockBox.Draw_Blockbox,
' which maps world coordinates to screen pixels. The stage routines resize, shift and remove
' IsActive, UseStageActivations and ActiveTopElevation together so that one index means one stage
' in all three.
Option Explicit On
Imports VALRANO.ModMain
Imports VALRANO.MODprojectInfo
Imports VALRANO.MODgraphs
Imports VALRANO.MOD_DesignSectionClass
Imports VALRANO.MOD_SoilReinforcement
Imports VALRANO.MOD_LineLoads
Imports VALRANO.MOD_StripSurcharges
Imports VALRANO.MOD_NewDrawingFunctions
Imports VALRANO.Mod_Math
Module MOD_MSE
    ''' <summary>
    ''' Appends one new wall to the end of the section's wall array with ReDim Preserve, so existing
    ''' walls keep their indices. An array that is Nothing counts as upper bound -1, so the first
    ''' wall lands at index 0. The new wall's template block size follows the section's unit system.
    ''' Its geometry is built later by GenerateBlockWallFromUserPoints.
    ''' </summary>
    Public Sub Create_New_MSEWall(ByRef DS As DesignSection, ByRef PT() As Dpoint)
        Dim nWalls As Integer
        If DS.MSEwalls Is Nothing Then
            nWalls = -1
        Else
            nWalls = DS.MSEwalls.GetUpperBound(0)
        End If
        ReDim Preserve DS.MSEwalls(nWalls + 1)
        DS.MSEwalls(nWalls + 1) = New MSEwall(DS.ProjectInfo.UnitSystem)
    End Sub
    ''' <summary>
    ''' Draws the section's walls in array order and passes the stage index MyN to each wall's Draw.
    ''' The Try wraps the whole loop, so an exception from one wall ends the loop: the walls after
    ''' it are not drawn and nothing is reported.
    ''' </summary>
    Public Sub DrawMSEWalls(ByRef DS As DesignSection, ByRef MyN As Integer, ByRef g As Graphics, _
 ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As GraphSetting, ByVal MyI As ProjectInformation, _
 ByRef ShowTransparentB As Boolean, ByRef TranLevel As Integer, ByRef ShowStressCheckB As Boolean, ByRef MyFont As Font)

        Dim i As Integer
        ' A section with no walls draws nothing.
        If DS.MSEwalls Is Nothing Then Exit Sub
        Try
            For i = 0 To DS.MSEwalls.GetUpperBound(0)
                DS.MSEwalls(i).Draw(g, MyN, Xo, Yo, MyG, MyI, ShowTransparentB, TranLevel, ShowStressCheckB, MyFont)
            Next i
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Returns the slope dy/dx of the line from P1 to P2; for example (0,0) to (2,4) gives 2. A
    ''' vertical line would divide by zero, so it gets a large finite slope instead.
    ''' Find_two_lines_intersection then treats it as a very steep ordinary line, and two vertical
    ''' lines get equal slopes and count as parallel.
    ''' </summary>
    Public Function Calculate_Line_Direction(ByRef P1 As Dpoint, ByRef P2 As Dpoint) As Double
        If P2.X = P1.X Then
            Calculate_Line_Direction = 100000000.0
        Else
            Calculate_Line_Direction = (P2.Y - P1.Y) / (P2.X - P1.X)
        End If
    End Function
    Public Sub Find_two_lines_intersection(ByRef lamda1 As Double, ByRef lamda2 As Double, ByRef X1 As Double, ByRef Y1 As Double, ByRef X2 As Double, ByRef Y2 As Double, ByRef AreParallel As Boolean, ByRef Xint As Double, ByRef Yint As Double)
        ' The test is exact equality, so slopes that are nearly equal still go to the division and
        ' give a very distant intersection.
        If lamda1 = lamda2 Then
            AreParallel = True
        Else
            AreParallel = False

            Xint = (lamda1 * X1 - Y1 - lamda2 * X2 + Y2) / (lamda1 - lamda2)
            Yint = lamda1 * (Xint - X1) + Y1

        End If

    End Sub
    ''' <summary>
    ''' One wall. It holds its built block rows and face end points, its layout angles, the template
    ''' block Gabion, and per-stage arrays that the stage routines keep aligned by index.
    ''' </summary>
    Public Class MSEwall

        Public Name As String
        ''' <summary>
        ''' Chooses the drawing style in Draw. Values 1 and 2 fill the blocks with different
        ''' hatches; 0 and any other value draw nothing.
        ''' </summary>
        Public WallType As Integer
        Public DELTA As Double
        Public Nd As Integer
        Public Y As Double
        ''' <summary>
        ''' Set by every completed build to corner 3 of the last (top) row's block, after the top
        ''' trim.
        ''' </summary>
        Public Ptop As Dpoint
        ''' <summary>
        ''' Set by every completed build to corner 0 of the first (bottom) row's block.
        ''' </summary>
        Public Pbot As Dpoint

        ''' <summary>
        ''' The builders' alpha in degrees; in the two-point builder a vertical face gives 0.
        ''' </summary>
        Public Beta As Double
        ''' <summary>
        ''' True when the upper face point lies right of the lower one (P1.X &gt; P2.X once P1 is
        ''' the upper point). The builders then lay blocks out toward smaller X from the face line
        ''' instead of larger X.
        ''' </summary>
        Public ReinforcementIsR As Boolean
        ''' <summary>
        ''' Three values, copied entry by entry in Copy.
        ''' </summary>
        Public gType(2) As Double
        ''' <summary>
        ''' Block count from the last build. The builders create nBlocks + 1 rows, indexed
        ''' 0..nBlocks.
        ''' </summary>
        Public nBlocks As Integer
        Public UseConcreteFooting As Boolean
        Public FootB As Double
        Public FootT As Double
        ''' <summary>
        ''' Base tilt in degrees. The two-point builder sets it to 0; the other builders set it to
        ''' the angle of the P2-P3 base edge.
        ''' </summary>
        Public AlphaBase As Double
        Public SlabIndex As Integer
        Public GB_UseCustom As Boolean
        Public GabionRows As Integer
        Public MyColumns() As Integer

        ''' <summary>
        ''' Template block created with unit defaults. Its Width and Height size the rows in the
        ''' two-point builder; the three-point builder takes only its Height.
        ''' </summary>
        Public Gabion As BlockBox
        ''' <summary>
        ''' Built rows, bottom first. Every builder fills only Blocks(0) of each row.
        ''' </summary>
        Public MyBlockRows() As BlockRow


        Public SoilReinforcements() As SoilReinforcement
        Public LineLoads() As LineLoad
        Public StripLoads() As Surcharge
        ''' <summary>
        ''' IsActive, UseStageActivations and ActiveTopElevation are indexed by stage.
        ''' RedimInputParameters, CopyStageInput and DeleteStage treat all three together.
        ''' </summary>
        Public IsActive() As Boolean
        Public UseStageActivations() As Boolean
        Public ActiveTopElevation() As Double

        Public DetectPath As DetectionPath
        Public FS_ROT() As Double
        Public FS_SLIDE() As Double
        Public FS_Bearing() As Double

        Public EL() As Double
        Public WI(,) As Double
        Public WJ(,) As Double
        Public WIL(,) As Double
        Public WJL(,) As Double
        Public P(,) As Double
        Public M(,) As Double

        Public VI(,) As Double
        Public VJ(,) As Double
        Public dx(,) As Double
        Public an(,) As Double
        Public MenvP() As Double
        Public MenvN() As Double
        Public VIenvP() As Double
        Public VJenvP() As Double
        Public VIenvN() As Double
        Public VJenvN() As Double

        Public TpresI(,) As Double
        Public TpresJ(,) As Double
        Public QpresI(,) As Double
        Public QpresJ(,) As Double
        Public WpresL(,) As Double
        Public WpresR(,) As Double
        Public HTL(,) As Double
        Public HTR(,) As Double
        Public Wnet(,) As Double
        Public SvTL(,) As Double
        Public SvTR(,) As Double
        Public SvL(,) As Double
        Public SvR(,) As Double
        Public Sur(,,) As Double
        Public EQI(,) As Double
        Public EQJ(,) As Double
        Public EQIw(,) As Double
        Public EQJw(,) As Double


        Public DXmax As Double
        Public DXmin As Double
        Public iST_DXmax As Integer
        Public iST_DXmin As Integer

        Public SpLI() As SoilSpring
        Public SpLJ() As SoilSpring
        Public SpRI() As SoilSpring
        Public SpRJ() As SoilSpring

        Public MmaxST() As Double
        Public MminST() As Double
        Public VmaxST() As Double
        Public VminST() As Double
        Public MenvPglobal() As Double
        Public MenvNglobal() As Double

        Public MmaxNglobal As Double
        Public MmaxPglobal As Double
        Public DXenvPglobal() As Double
        Public DXenvNglobal() As Double
        Public VIenvGlobalP() As Double
        Public VJenvGlobalP() As Double
        Public VIenvGlobalN() As Double
        Public VJenvGlobalN() As Double
        Public VmaxGlobal As Double
        Public VminGlobal As Double

        Public STRmaxM As Double
        Public STRmaxV As Double
        Public STRmax As Double
        Public STRmaxMST() As Double
        Public STRmaxVST() As Double
        Public STRmaxST() As Double
        Public iST_STRmaxM As Integer
        Public iST_STRmaxV As Integer
        Public iST_STRmax As Integer
        Public i_STRmaxM As Integer
        Public i_STRmaxV As Integer
        Public i_STRmax As Integer
        Public iST_MMaxP As Integer
        Public iST_MMaxN As Integer
        Public PmaxST() As Double
        Public PminST() As Double
        Public Pmax As Double
        Public Pmin As Double

        ''' <summary>
        ''' MyU selects the template defaults through SetDefault: 1 gives Width 3, Height 3, Length
        ''' 6, and any other value gives 0.9, 0.8, 1.5.
        ''' </summary>
        Public Sub New(ByRef MyU As Integer)
            Name = "MSE Wall"
            Gabion = New BlockBox
            Gabion.SetDefault(MyU)
        End Sub
        Function ToString(ByRef DIV As String, ByRef MyVER As Double) As String
        End Function
        ''' <summary>
        ''' Entry point for picked points. The upper bound of X picks the builder: 1 means two
        ''' points, 2 means three and 3 means four. Any other count builds nothing and leaves
        ''' earlier rows in place. In every case the per-stage arrays are then resized to the
        ''' section's stage count, and stages MyN through that count are set active. Y is read at
        ''' the same indices as X, so it needs at least as many entries.
        ''' </summary>
        Public Sub GenerateBlockWallFromUserPoints(ByRef X() As Double, ByRef Y() As Double, ByRef DS As DesignSection, ByRef MyN As Integer)
            Dim n As Integer
            Select Case X.GetUpperBound(0)
                Case 1
                    Dim P1 As Dpoint
                    Dim P2 As Dpoint

                    P1.X = X(0)
                    P2.X = X(1)
                    P1.Y = Y(0)
                    P2.Y = Y(1)
                    GenerateBlockWallFromTwoPoints(P1, P2)
                Case 2
                    Dim P1 As Dpoint
                    Dim P2 As Dpoint
                    Dim P3 As Dpoint

                    P1.X = X(0)
                    P2.X = X(1)
                    P3.X = X(2)
                    P1.Y = Y(0)
                    P2.Y = Y(1)
                    P3.Y = Y(2)

                    GenerateBlockWallFromThreePoints(P1, P2, P3)
                Case 3
                    Dim P1 As Dpoint
                    Dim P2 As Dpoint
                    Dim P3 As Dpoint
                    Dim P4 As Dpoint
                    P1.X = X(0)
                    P2.X = X(1)
                    P3.X = X(2)
                    P4.X = X(3)

                    P1.Y = Y(0)
                    P2.Y = Y(1)
                    P3.Y = Y(2)
                    P4.Y = Y(3)
                    ' Only the four-point builder takes project info, which it uses to choose its
                    ' fixed row height by unit system.
                    GenerateBlockWallFromFourPoints(P1, P2, P3, P4, DS.ProjectInfo)

            End Select
            ' RedimInputParameters uses n as the upper bound. The arrays therefore hold n + 1
            ' entries and index n is valid for SetActiveFrom.
            n = DS.GetNumberOfStages()
            RedimInputParameters(n)
            ' Marks stages MyN..n active. Lower stages keep their old values, or False for entries
            ' that ReDim Preserve has just created.
            SetActiveFrom(MyN, n, True, False)

        End Sub

        ''' <summary>
        ''' Two-point build using the template block's size.
        ''' </summary>
        Public Sub GenerateBlockWallFromTwoPoints(ByRef P1 As Dpoint, ByRef P2 As Dpoint)
            Pass_coordinates_to_blocks(P1, P2, Gabion)
        End Sub
        ''' <summary>
        ''' Three-point build; P3 sets the base direction and the block width.
        ''' </summary>
        Public Sub GenerateBlockWallFromThreePoints(ByRef P1 As Dpoint, ByRef P2 As Dpoint, ByRef P3 As Dpoint)
            Pass_coordinates_to_blocks_ThreePTs(P1, P2, P3, Gabion)
        End Sub

        ''' <summary>
        ''' Four-point build; P4 bounds the far end of every row.
        ''' </summary>
        Public Sub GenerateBlockWallFromFourPoints(ByRef P1 As Dpoint, ByRef P2 As Dpoint, ByRef P3 As Dpoint, _
                                                   ByRef P4 As Dpoint, ByRef MyI As ProjectInformation)
            Pass_coordinates_to_blocks_FourPTs(P1, P2, P3, P4, MyI)
        End Sub
        ''' <summary>
        ''' Two-point builder. It stacks blocks of the template size up the face from the lower
        ''' point P2 toward the upper point P1. Each row's start point moves along the face by
        ''' Height / |cos(alpha)|, and that step always rises exactly one block height. The top row
        ''' is then trimmed so its top edge sits at P1's height. The results go to MyBlockRows,
        ''' Ptop, Pbot, nBlocks, Beta and AlphaBase (set to 0).
        ''' </summary>
        Public Sub Pass_coordinates_to_blocks(ByVal P1 As Dpoint, ByVal P2 As Dpoint, ByRef BB As BlockBox)
            Dim DistX As Double
            Dim DistY As Double
            Dim LENGTH As Double
            Dim Angle As Double
            Dim alpha As Double
            Dim Angbase As Double
            Dim BetaDeg As Double
            Dim ANG As Double
            Dim BlockWidth As Double
            Dim BlockHeight As Double
            Dim BlockLength As Double
            Dim BWx As Double
            Dim BWy As Double
            Dim nBlocks As Integer
            Dim L As Integer
            Dim UBB As Integer

            Dim X1() As Double
            Dim X2() As Double
            Dim X3() As Double
            Dim X4() As Double

            Dim Y1() As Double
            Dim Y2() As Double
            Dim Y3() As Double
            Dim Y4() As Double


            Dim DeltaX As Double
            Dim DeltaY As Double


            ' When P1 lies below P2, both coordinates go through SwapValues. From here on P1 is
            ' treated as the upper end and P2 as the lower end, where stacking starts.
            If P1.Y < P2.Y Then
                SwapValues(P1.Y, P2.Y)
                SwapValues(P1.X, P2.X)
            End If
            ' The side is decided after ordering, so it depends only on whether the top leans left
            ' or right of the bottom.
            If P1.X <= P2.X Then
                ReinforcementIsR = False
            Else
                ReinforcementIsR = True
            End If


            DistX = P2.X - P1.X
            DistY = P1.Y - P2.Y
            LENGTH = Math.Sqrt((Math.Pow(DistX, 2) + Math.Pow(DistY, 2)))
            ' Angbase is used as a radian angle. BetaDeg is fixed at 0, so ANG is 0 and the blocks
            ' are not rotated. alpha = Angbase - pi/2 is 0 when Angbase is pi/2.
            Angbase = FindAnglefromX(P1.X, P1.Y, P2.X, P2.Y)
            BetaDeg = 0
            ANG = BetaDeg * Math.PI / 180
            alpha = Angbase - ANG - (Math.PI / 2)
            AlphaBase = 0
            ' The along-face step that rises by one block height. With Height 0.8 it is 0.8 when
            ' alpha is 0 and 1.6 when alpha is 60 degrees, because cos is then 0.5. Abs keeps the
            ' step positive whichever way the face leans.
            BlockWidth = Math.Abs(BB.Height / Math.Cos(alpha))

            BWx = Math.Cos(Angbase) * BlockWidth
            ' BWx keeps its sign, so the start points follow the face left or right. BWy is forced
            ' positive, so the rows always climb.
            BWy = Math.Abs(Math.Sin(Angbase) * BlockWidth)

            ' Counts the whole steps that fit along the face, with a minimum of 1. Example: LENGTH
            ' 4.2 and step 0.8 give Int(5.25) = 5. The arrays then run 0..5 and six rows are
            ' built; the last row overruns P1 until it is trimmed below.
            nBlocks = Int(LENGTH / Math.Abs(BlockWidth))
            nBlocks = Math.Max(nBlocks, 1)
            ReDim X1(nBlocks)
            ReDim X2(nBlocks)
            ReDim X3(nBlocks)
            ReDim X4(nBlocks)

            ReDim Y1(nBlocks)
            ReDim Y2(nBlocks)
            ReDim Y3(nBlocks)
            ReDim Y4(nBlocks)

            ' Row 0 starts at the lower point, and each later start point is one step further
            ' along the face.
            X1(0) = P2.X
            Y1(0) = P2.Y
            For L = 1 To nBlocks
                X1(L) = X1(L - 1) + BWx
                Y1(L) = Y1(L - 1) + BWy

            Next L

            UBB = nBlocks
            ' Because ANG is 0, each block is axis-aligned. Corner 1 lies Width right of corner 0,
            ' and corners 3 and 2 lie Height above corners 0 and 1.
            For L = 0 To UBB

                Call Pass_coordinates_to_One_block_ReinLeft(P1, P2, X1(L), X2(L), X3(L), X4(L), Y1(L), Y2(L), Y3(L), Y4(L), BB.Height, _
                                BB.Width, ANG)


            Next L



            ' Trims the top row to P1's height. Continuing the example with P2.Y = 0 and P1.Y =
            ' 4.2: row 5 starts at 4.0 with its top at 4.8, so DeltaY = 0.6 and the top corners
            ' drop to 4.2. The corners move only vertically.
            DeltaX = System.Math.Abs(P1.X - X4(UBB))
            DeltaY = System.Math.Abs(P1.Y - Y4(UBB))
            Y3(UBB) = Y3(UBB) - DeltaY
            Y4(UBB) = Y4(UBB) - DeltaY


            ' One row per start point, UBB + 1 rows in all, each holding a single block.
            ReDim MyBlockRows(UBB)

            ' On the left side, the block lies right of its start point. Corner 0 is the start
            ' point on the face and is recorded as RefPoint.
            If ReinforcementIsR = False Then
                For L = 0 To UBB
                    MyBlockRows(L) = New BlockRow
                    ReDim MyBlockRows(L).Blocks(0)
                    MyBlockRows(L).Blocks(0) = New BlockBox
                    MyBlockRows(L).Blocks(0).X(0) = X1(L)
                    MyBlockRows(L).Blocks(0).Y(0) = Y1(L)

                    MyBlockRows(L).Blocks(0).X(1) = X2(L)
                    MyBlockRows(L).Blocks(0).Y(1) = Y2(L)

                    MyBlockRows(L).Blocks(0).X(2) = X3(L)
                    MyBlockRows(L).Blocks(0).Y(2) = Y3(L)

                    MyBlockRows(L).Blocks(0).X(3) = X4(L)
                    MyBlockRows(L).Blocks(0).Y(3) = Y4(L)

                    MyBlockRows(L).Blocks(0).Width = BB.Width
                    MyBlockRows(L).Blocks(0).Height = BB.Height

                    MyBlockRows(L).RefPoint.X = X1(L)
                    MyBlockRows(L).RefPoint.Y = Y1(L)

                Next
            Else
                ' On the right side, every corner shifts left by Width, which puts the block on
                ' the other side of the face line. Corner 1 then equals the start point, and
                ' RefPoint (X2 - Width, which equals X1) records it.
                For L = 0 To UBB
                    MyBlockRows(L) = New BlockRow
                    ReDim MyBlockRows(L).Blocks(0)
                    MyBlockRows(L).Blocks(0) = New BlockBox
                    MyBlockRows(L).Blocks(0).X(0) = X1(L) - BB.Width
                    MyBlockRows(L).Blocks(0).Y(0) = Y1(L)

                    MyBlockRows(L).Blocks(0).X(1) = X2(L) - BB.Width
                    MyBlockRows(L).Blocks(0).Y(1) = Y2(L)

                    MyBlockRows(L).Blocks(0).X(2) = X3(L) - BB.Width
                    MyBlockRows(L).Blocks(0).Y(2) = Y3(L)

                    MyBlockRows(L).Blocks(0).X(3) = X4(L) - BB.Width
                    MyBlockRows(L).Blocks(0).Y(3) = Y4(L)

                    MyBlockRows(L).Blocks(0).Width = BB.Width
                    MyBlockRows(L).Blocks(0).Height = BB.Height

                    MyBlockRows(L).RefPoint.X = X2(L) - BB.Width
                    MyBlockRows(L).RefPoint.Y = Y2(L)

                Next
            End If
            ' The trimmed top block's Height becomes the distance from corner 0 to corner 3. In
            ' the example that is 4.2 - 4.0 = 0.2.
            MyBlockRows(UBB).Blocks(0).Height = Math.Sqrt(Math.Pow(X4(UBB) - X1(UBB), 2) + _
                                                          Math.Pow(Y4(UBB) - Y1(UBB), 2))
            ' Pbot is the first row's corner 0 and Ptop is the last row's corner 3, both read
            ' after the top trim.
            Pbot.X = MyBlockRows(0).Blocks(0).X(0)
            Pbot.Y = MyBlockRows(0).Blocks(0).Y(0)
            Ptop.X = MyBlockRows(UBB).Blocks(0).X(3)
            Ptop.Y = MyBlockRows(UBB).Blocks(0).Y(3)
            Me.nBlocks = nBlocks
            ' Stores alpha in degrees; a vertical face gives 0.
            Me.Beta = alpha * 180 / Math.PI
        End Sub
        ''' <summary>
        ''' Three-point builder. P1-P2 is the face as before, and the base edge between P2 and P3
        ''' sets both the block tilt and the block width. Rows are stacked up the face with the same
        ''' Height / |cos(alpha)| step, and each block is rotated by the base angle toward the side
        ''' given by ReinforcementIsR. The top row is then trimmed along its tilted sides to P1's
        ''' height. P1 and P2 are ByRef, so the ordering swap also reorders the caller's variables.
        ''' </summary>
        Public Sub Pass_coordinates_to_blocks_ThreePTs(ByRef P1 As Dpoint, ByRef P2 As Dpoint, ByRef P3 As Dpoint, ByRef BB As BlockBox)
            Dim DistX As Double
            Dim DistY As Double
            Dim LENGTH As Double
            Dim Angle As Double
            Dim alpha As Double
            Dim Angbase As Double
            Dim BetaDeg As Double
            Dim ANG As Double
            Dim BlockWidth As Double
            Dim BlockHeight As Double
            Dim BlockLength As Double
            Dim BWx As Double
            Dim BWy As Double
            Dim nBlocks As Integer
            Dim L As Integer
            Dim UBB As Integer

            Dim X1() As Double
            Dim X2() As Double
            Dim X3() As Double
            Dim X4() As Double

            Dim Y1() As Double
            Dim Y2() As Double
            Dim Y3() As Double
            Dim Y4() As Double


            Dim DeltaY_P4 As Double


            If P1.Y < P2.Y Then
                SwapValues(P1.Y, P2.Y)
                SwapValues(P1.X, P2.X)
            End If
            If P1.X <= P2.X Then
                ReinforcementIsR = False
            Else
                ReinforcementIsR = True
            End If


            DistX = P2.X - P1.X
            DistY = P1.Y - P2.Y
            LENGTH = Math.Sqrt((Math.Pow(DistX, 2) + Math.Pow(DistY, 2)))
            Dim BWP4 As Double
            Angbase = FindAnglefromX(P1.X, P1.Y, P2.X, P2.Y)
            ' Angle is the direction of the base edge between P3 and P2. On the right side it
            ' becomes pi - Angle, so that ReinRight can use the same tilt sign as ReinLeft.
            Angle = FindAnglefromX(P3.X, P3.Y, P2.X, P2.Y)
            If ReinforcementIsR Then Angle = Math.PI - Angle
            ' When the base is level (Angle 0), alpha reduces to the two-point value Angbase -
            ' pi/2. On the right side the sign is reversed.
            If ReinforcementIsR Then
                alpha = (Math.PI / 2) - Angbase - Angle
            Else
                alpha = Angbase - Angle - (Math.PI / 2)
            End If

            ' The block width is the length of the P2-P3 edge and is the same for every row.
            BWP4 = Math.Sqrt(Math.Pow(P3.Y - P2.Y, 2) + Math.Pow(P3.X - P2.X, 2))
            ' AlphaBase holds the base angle in degrees, after the right-side mirroring.
            AlphaBase = Angle * 180 / Math.PI
            ' Same one-height step as the two-point builder, now using the alpha that includes the
            ' base angle.
            BlockWidth = Math.Abs(BB.Height / Math.Cos(alpha))

            BWx = Math.Cos(Angbase) * BlockWidth
            BWy = Math.Abs(Math.Sin(Angbase) * BlockWidth)

            nBlocks = Int(LENGTH / Math.Abs(BlockWidth))
            nBlocks = Math.Max(nBlocks, 1)
            ReDim X1(nBlocks)
            ReDim X2(nBlocks)
            ReDim X3(nBlocks)
            ReDim X4(nBlocks)

            ReDim Y1(nBlocks)
            ReDim Y2(nBlocks)
            ReDim Y3(nBlocks)
            ReDim Y4(nBlocks)

            X1(0) = P2.X
            Y1(0) = P2.Y
            For L = 1 To nBlocks
                X1(L) = X1(L - 1) + BWx
                Y1(L) = Y1(L - 1) + BWy

            Next L

            UBB = nBlocks
            ' Blocks are rotated by Angle. ReinLeft runs the base toward +X and ReinRight toward
            ' -X; both raise the top corners by Height along the rotated side.
            If ReinforcementIsR = False Then
                For L = 0 To UBB

                    Call Pass_coordinates_to_One_block_ReinLeft(P1, P2, X1(L), X2(L), X3(L), X4(L), Y1(L), Y2(L), Y3(L), Y4(L), BB.Height, _
                                    BWP4, Angle)

                Next L
            Else
                For L = 0 To UBB

                    Call Pass_coordinates_to_One_block_ReinRight(P1, P2, X1(L), X2(L), X3(L), X4(L), Y1(L), Y2(L), Y3(L), Y4(L), BB.Height, _
                          BWP4, Angle)


                Next L
            End If
            ' Top-row trim along the tilted sides. DeltaY = Y4 - P1.Y is signed. It lowers both
            ' top corners to P1's height and moves them sideways by DeltaY * |tan(Angle)| so they
            ' stay on the block's sides. Example: Angle 0.1 rad and DeltaY 0.5 move them about
            ' 0.05, toward +X on the left side and toward -X on the right.
            Dim DeltaY As Double
            Dim DeltaX4 As Double
            If ReinforcementIsR = False Then
                DeltaY = Y4(UBB) - P1.Y
                DeltaX4 = DeltaY * Math.Abs(System.Math.Tan(Angle))
                X3(UBB) = X3(UBB) + DeltaX4
                X4(UBB) = X4(UBB) + DeltaX4
                Y3(UBB) = Y3(UBB) - DeltaY
                Y4(UBB) = Y4(UBB) - DeltaY
            Else
                DeltaY = Y4(UBB) - P1.Y
                DeltaX4 = DeltaY * Math.Abs(System.Math.Tan(Angle))
                X3(UBB) = X3(UBB) - DeltaX4
                X4(UBB) = X4(UBB) - DeltaX4
                Y3(UBB) = Y3(UBB) - DeltaY
                Y4(UBB) = Y4(UBB) - DeltaY

            End If
            ' Every row stores BWP4 as its Width and the template Height. RefPoint is corner 0 on
            ' the left side and corner 1 on the right.
            ReDim MyBlockRows(UBB)

            For L = 0 To UBB
                MyBlockRows(L) = New BlockRow
                ReDim MyBlockRows(L).Blocks(0)
                MyBlockRows(L).Blocks(0) = New BlockBox
                MyBlockRows(L).Blocks(0).X(0) = X1(L)
                MyBlockRows(L).Blocks(0).Y(0) = Y1(L)

                MyBlockRows(L).Blocks(0).X(1) = X2(L)
                MyBlockRows(L).Blocks(0).Y(1) = Y2(L)

                MyBlockRows(L).Blocks(0).X(2) = X3(L)
                MyBlockRows(L).Blocks(0).Y(2) = Y3(L)

                MyBlockRows(L).Blocks(0).X(3) = X4(L)
                MyBlockRows(L).Blocks(0).Y(3) = Y4(L)

                MyBlockRows(L).Blocks(0).Width = BWP4
                MyBlockRows(L).Blocks(0).Height = BB.Height
                If ReinforcementIsR = False Then
                    MyBlockRows(L).RefPoint.X = X1(L)
                    MyBlockRows(L).RefPoint.Y = Y1(L)
                Else
                    MyBlockRows(L).RefPoint.X = X2(L)
                    MyBlockRows(L).RefPoint.Y = Y2(L)
                End If

            Next
            ' The trimmed top block's Height becomes its corner 0 to corner 3 distance, as in the
            ' two-point builder.
            MyBlockRows(UBB).Blocks(0).Height = Math.Sqrt(Math.Pow(X4(UBB) - X1(UBB), 2) + _
                                                          Math.Pow(Y4(UBB) - Y1(UBB), 2))
            Pbot.X = MyBlockRows(0).Blocks(0).X(0)
            Pbot.Y = MyBlockRows(0).Blocks(0).Y(0)
            Ptop.X = MyBlockRows(UBB).Blocks(0).X(3)
            Ptop.Y = MyBlockRows(UBB).Blocks(0).Y(3)

            Me.nBlocks = nBlocks
            ' Stores alpha in degrees.
            Me.Beta = alpha * 180 / Math.PI
        End Sub
        ''' <summary>
        ''' Four-point builder. P1-P2 is the face, P2-P3 is the base of the first row, and the line
        ''' P4-P3 bounds every row's far end. The row height is a fixed BW chosen by unit system.
        ''' Each later row's base runs parallel to P2-P3 through the previous row's corner 3. Its
        ''' two ends are where that line meets the face line and the P4-P3 line, so row widths
        ''' follow those two lines. If either intersection is parallel, the method returns at once,
        ''' before MyBlockRows, Ptop, Pbot, nBlocks or Beta are set.
        ''' </summary>
        Public Sub Pass_coordinates_to_blocks_FourPTs(ByRef P1 As Dpoint, ByRef P2 As Dpoint, ByRef P3 As Dpoint, ByRef P4 As Dpoint, ByRef MyI As ProjectInformation)
            Dim DistX As Double
            Dim DistY As Double
            Dim LENGTH As Double
            Dim Angle As Double
            Dim alpha As Double
            Dim Angbase As Double
            Dim BetaDeg As Double
            Dim ANG As Double
            Dim BlockWidth As Double
            Dim BlockHeight As Double
            Dim BlockLength As Double
            Dim BWx As Double
            Dim BWy As Double
            Dim nBlocks As Integer
            Dim L As Integer
            Dim UBB As Integer

            Dim X1() As Double
            Dim X2() As Double
            Dim X3() As Double
            Dim X4() As Double
            Dim Y1() As Double
            Dim Y2() As Double
            Dim Y3() As Double
            Dim Y4() As Double
            Dim DeltaX() As Double


            If P1.Y < P2.Y Then
                SwapValues(P1.Y, P2.Y)
                SwapValues(P1.X, P2.X)
            End If
            If P1.X <= P2.X Then
                ReinforcementIsR = False
            Else
                ReinforcementIsR = True
            End If


            DistX = P2.X - P1.X
            DistY = P1.Y - P2.Y
            LENGTH = Math.Sqrt((Math.Pow(DistX, 2) + Math.Pow(DistY, 2)))
            Dim BWP4 As Double
            Angbase = FindAnglefromX(P1.X, P1.Y, P2.X, P2.Y)
            Angle = FindAnglefromX(P3.X, P3.Y, P2.X, P2.Y)
            If ReinforcementIsR Then Angle = Math.PI - Angle
            If ReinforcementIsR Then
                alpha = (Math.PI / 2) - Angbase - Angle
            Else
                alpha = Angbase - Angle - (Math.PI / 2)

            End If

            AlphaBase = Angle * 180 / Math.PI

            Dim BW As Double
            ' BW, the fixed row height, is 3 in the US unit system and 0.8 otherwise.
            If MyI.UnitSystem = eUNIT_SYSTEM.US Then
                BW = 3
            Else
                BW = 0.8
            End If
            ' This step only sets the row count; the rows themselves are placed by the
            ' intersections below.
            BlockWidth = Math.Abs(BW / Math.Cos(alpha))

            BWx = Math.Cos(Angbase) * BlockWidth
            BWy = Math.Abs(Math.Sin(Angbase) * BlockWidth)

            ' Counts the whole steps along the face, with a minimum of 1, giving nBlocks + 1 rows.
            nBlocks = Int(LENGTH / Math.Abs(BlockWidth))
            nBlocks = Math.Max(nBlocks, 1)
            UBB = nBlocks
            ReDim X1(nBlocks)
            ReDim X2(nBlocks)
            ReDim X3(nBlocks)
            ReDim X4(nBlocks)

            ReDim Y1(nBlocks)
            ReDim Y2(nBlocks)
            ReDim Y3(nBlocks)
            ReDim Y4(nBlocks)
            ReDim DeltaX(nBlocks)

            ' Row 0's base runs exactly from P2 to P3. Its top corners are offset by BW along the
            ' base's perpendicular, which is tilted by Angle: toward -X on the left side and
            ' toward +X on the right.
            X1(0) = P2.X
            Y1(0) = P2.Y
            X2(0) = P3.X
            Y2(0) = P3.Y
            If ReinforcementIsR = False Then
                X3(0) = X2(0) - BW * Math.Sin(Angle)
                Y3(0) = Y2(0) + BW * Math.Cos(Angle)
                X4(0) = X1(0) - BW * Math.Sin(Angle)
                Y4(0) = Y1(0) + BW * Math.Cos(Angle)
            Else
                X3(0) = X2(0) + BW * Math.Sin(Angle)
                Y3(0) = Y2(0) + BW * Math.Cos(Angle)
                X4(0) = X1(0) + BW * Math.Sin(Angle)
                Y4(0) = Y1(0) + BW * Math.Cos(Angle)

            End If
            ' DeltaX keeps each row's base length, which is later stored as that block's Width.
            DeltaX(0) = Math.Sqrt(Math.Pow(P3.X - P2.X, 2) + _
                                  Math.Pow(P3.Y - P2.Y, 2))

            Dim Be1 As Double
            Dim Be2 As Double
            Dim Be12 As Double
            Dim BE13 As Double

            ' Be1 is the base direction shared by all rows, Be2 is the face line and Be12 is the
            ' P4-P3 line. A vertical line gets the large finite slope from
            ' Calculate_Line_Direction.
            Be1 = Calculate_Line_Direction(P2, P3)
            Be2 = Calculate_Line_Direction(P1, P2)
            Be12 = Calculate_Line_Direction(P4, P3)

            For L = 1 To nBlocks
                Dim ARP As Boolean = False

                ' Base start: the line of slope Be1 through the previous row's corner 3 meets the
                ' face line through P1. Example: a face of slope 2 through (2,4) and a level base
                ' through (0.3, 0.8) give Xint = (0 - 0.8 - 4 + 4) / (0 - 2) = 0.4 and Yint = 0.8.
                Find_two_lines_intersection(Be1, Be2, X4(L - 1), Y4(L - 1), P1.X, P1.Y, ARP, X1(L), Y1(L))
                ' A parallel result ends the whole method, so rows from any earlier build stay in
                ' place.
                If ARP Then Exit Sub
                Dim ARP2 As Boolean = False
                ' Base end: the same line meets the P4-P3 line through P4.
                Find_two_lines_intersection(Be1, Be12, X4(L - 1), Y4(L - 1), P4.X, P4.Y, ARP2, X2(L), Y2(L))
                If ARP2 Then Exit Sub
                ' Top corners are placed BW up the tilted perpendicular, the same way as for row
                ' 0.
                If ReinforcementIsR = False Then

                    X3(L) = X2(L) - BW * Math.Sin(Angle)
                    Y3(L) = Y2(L) + BW * Math.Cos(Angle)
                    X4(L) = X1(L) - BW * Math.Sin(Angle)
                    Y4(L) = Y1(L) + BW * Math.Cos(Angle)
                Else
                    X3(L) = X2(L) + BW * Math.Sin(Angle)
                    Y3(L) = Y2(L) + BW * Math.Cos(Angle)
                    X4(L) = X1(L) + BW * Math.Sin(Angle)
                    Y4(L) = Y1(L) + BW * Math.Cos(Angle)

                End If
                ' Row width is the distance between the two intersection points. It shrinks or
                ' grows as the face and the P4-P3 line converge or diverge.
                DeltaX(L) = Math.Sqrt(Math.Pow(X2(L) - X1(L), 2) + _
                     Math.Pow(Y2(L) - Y1(L), 2))
            Next
            Dim DeltaX4 As Double
            Dim DeltaY As Double
            ' Trims the top corners to P1's height along the tilted sides, the same way as in the
            ' three-point builder.
            If ReinforcementIsR = False Then
                DeltaY = Y4(UBB) - P1.Y
                DeltaX4 = DeltaY * Math.Abs(System.Math.Tan(Angle))
                X3(UBB) = X3(UBB) + DeltaX4
                X4(UBB) = X4(UBB) + DeltaX4
                Y3(UBB) = Y3(UBB) - DeltaY
                Y4(UBB) = Y4(UBB) - DeltaY
            Else
                DeltaY = Y4(UBB) - P1.Y
                DeltaX4 = DeltaY * Math.Abs(System.Math.Tan(Angle))
                X3(UBB) = X3(UBB) - DeltaX4
                X4(UBB) = X4(UBB) - DeltaX4
                Y3(UBB) = Y3(UBB) - DeltaY
                Y4(UBB) = Y4(UBB) - DeltaY
            End If




            ' Every row, including the trimmed top one, stores BW as its Height and its own base
            ' length as its Width.
            ReDim MyBlockRows(UBB)

            For L = 0 To UBB
                MyBlockRows(L) = New BlockRow
                ReDim MyBlockRows(L).Blocks(0)
                MyBlockRows(L).Blocks(0) = New BlockBox
                MyBlockRows(L).Blocks(0).X(0) = X1(L)
                MyBlockRows(L).Blocks(0).Y(0) = Y1(L)

                MyBlockRows(L).Blocks(0).X(1) = X2(L)
                MyBlockRows(L).Blocks(0).Y(1) = Y2(L)

                MyBlockRows(L).Blocks(0).X(2) = X3(L)
                MyBlockRows(L).Blocks(0).Y(2) = Y3(L)

                MyBlockRows(L).Blocks(0).X(3) = X4(L)
                MyBlockRows(L).Blocks(0).Y(3) = Y4(L)

                MyBlockRows(L).Blocks(0).Width = DeltaX(L)
                MyBlockRows(L).Blocks(0).Height = BW
                If ReinforcementIsR = False Then
                    MyBlockRows(L).RefPoint.X = X1(L)
                    MyBlockRows(L).RefPoint.Y = Y1(L)
                Else
                    MyBlockRows(L).RefPoint.X = X2(L)
                    MyBlockRows(L).RefPoint.Y = Y2(L)
                End If

            Next
            ' Pbot and Ptop are taken from the first row's corner 0 and the last row's corner 3.
            Pbot.X = MyBlockRows(0).Blocks(0).X(0)
            Pbot.Y = MyBlockRows(0).Blocks(0).Y(0)
            Ptop.X = MyBlockRows(UBB).Blocks(0).X(3)
            Ptop.Y = MyBlockRows(UBB).Blocks(0).Y(3)
            Me.nBlocks = nBlocks
            Me.Beta = alpha * 180 / Math.PI
        End Sub
        ''' <summary>
        ''' Completes one block from its corner 0 (X1, Y1). Corner 1 lies Blockwidth along direction
        ''' AngleBase_rad. Corners 3 and 2 lie BlockHeight along that direction turned a quarter
        ''' turn counterclockwise, so the block is a rectangle rotated by the angle. Example: angle
        ''' 0, width 0.9 and height 0.8 from (0,0) give (0.9,0), (0.9,0.8) and (0,0.8).
        ''' </summary>
        Public Sub Pass_coordinates_to_One_block_ReinLeft(ByRef P1 As Dpoint, ByRef P2 As Dpoint, _
                                                     ByRef X1 As Double, ByRef X2 As Double, ByRef X3 As Double, ByRef X4 As Double, _
                                                     ByRef Y1 As Double, ByRef Y2 As Double, ByRef Y3 As Double, ByRef Y4 As Double, _
                                                     ByRef BlockHeight As Double, ByRef Blockwidth As Double, _
                                                     ByRef AngleBase_rad As Double)

            X2 = X1 + Blockwidth * Math.Cos(AngleBase_rad)
            Y2 = Y1 + Blockwidth * Math.Sin(AngleBase_rad)
            X3 = X2 - BlockHeight * Math.Sin(AngleBase_rad)
            Y3 = Y2 + BlockHeight * Math.Cos(AngleBase_rad)
            X4 = X1 - BlockHeight * Math.Sin(AngleBase_rad)
            Y4 = Y1 + BlockHeight * Math.Cos(AngleBase_rad)

        End Sub
        ''' <summary>
        ''' Mirror of ReinLeft about the vertical. Corner 1 lies Blockwidth toward -X, and the side
        ''' tilts toward +X as it rises. Example: angle 0, width 0.9 and height 0.8 from (0,0) give
        ''' (-0.9,0), (-0.9,0.8) and (0,0.8).
        ''' </summary>
        Public Sub Pass_coordinates_to_One_block_ReinRight(ByRef P1 As Dpoint, ByRef P2 As Dpoint, _
                                                     ByRef X1 As Double, ByRef X2 As Double, ByRef X3 As Double, ByRef X4 As Double, _
                                                     ByRef Y1 As Double, ByRef Y2 As Double, ByRef Y3 As Double, ByRef Y4 As Double, _
                                                     ByRef BlockHeight As Double, ByRef Blockwidth As Double, _
                                                     ByRef AngleBase_rad As Double)
            X2 = X1 - Blockwidth * Math.Cos(AngleBase_rad)
            Y2 = Y1 + Blockwidth * Math.Sin(AngleBase_rad)
            X3 = X2 + BlockHeight * Math.Sin(AngleBase_rad)
            Y3 = Y2 + BlockHeight * Math.Cos(AngleBase_rad)
            X4 = X1 + BlockHeight * Math.Sin(AngleBase_rad)
            Y4 = Y1 + BlockHeight * Math.Cos(AngleBase_rad)

        End Sub


        ''' <summary>
        ''' Draws the wall's rows with the screen mapping in MyG. Only WallType 1 and 2 draw, and
        ''' each passes its own hatch brush to every row's first block. The brushes and pen created
        ''' here are disposed before the method returns.
        ''' </summary>
        Public Sub Draw(ByRef g As Graphics, ByVal MyStage As Integer, _
                        ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As GraphSetting, _
                        ByVal MyI As ProjectInformation, ByRef ShowTransparentB As Boolean, _
                        ByRef TranLevel As Integer, ByRef ShowStressCheckB As Boolean, ByRef MyFont As Font)
            Dim i As Integer
            Dim UBB As Integer
            Dim MyPen As New Pen(Color.DimGray)
            Dim ScaleX As Double = MyG.ScaleX
            Dim ScaleY As Double = MyG.ScaleY

            Dim Xs As Integer
            Dim Ys As Integer
            Dim Xt As Double
            Dim Yt As Double


            If MyG.ReverseX = False Then
                Xs = 1
                Xt = MyG.Xmin
            Else
                Xs = -1
                Xt = MyG.Xmax
            End If
            If MyG.ReverseY = False Then
                Ys = 1
                Yt = MyG.Ymin
            Else
                Ys = -1
                Yt = MyG.Ymax
            End If


            ' Type 0 and any value not listed fall through and draw nothing.
            Select Case WallType
                Case 0
                Case 1
                    Dim BrBlock As New SolidBrush(Color.Black)
                    Dim HatchBrsh As New Drawing2D.HatchBrush(Drawing2D.HatchStyle.DottedDiamond, Color.Black, Color.Orange)
                    ' MyBlockRows must already be built. For type 1 or 2 without rows, this call
                    ' throws, and DrawMSEWalls catches the exception.
                    UBB = Me.MyBlockRows.GetUpperBound(0)
                    For i = 0 To UBB
                        Me.MyBlockRows(i).Blocks(0).Draw_Blockbox(g, MyG, Xo, Yo, ScaleX, ScaleY, Color.Black, BrBlock, HatchBrsh, MyI)
                    Next i
                    BrBlock.Dispose()
                    HatchBrsh.Dispose()

                Case 2
                    Dim BrBlock As New SolidBrush(Color.Black)
                    Dim HatchBrsh As New Drawing2D.HatchBrush(Drawing2D.HatchStyle.BackwardDiagonal, Color.Black, Color.Gray)
                    UBB = Me.MyBlockRows.GetUpperBound(0)
                    For i = 0 To UBB
                        Me.MyBlockRows(i).Blocks(0).Draw_Blockbox(g, MyG, Xo, Yo, ScaleX, ScaleY, Color.Black, BrBlock, HatchBrsh, MyI)
                    Next i
                    BrBlock.Dispose()
                    HatchBrsh.Dispose()
            End Select
            MyPen.Dispose()
        End Sub

        ''' <summary>
        ''' Resizes the three per-stage arrays to upper bound nST and keeps existing entries. New
        ''' entries start False or 0; a smaller nST drops the highest stages.
        ''' </summary>
        Public Sub RedimInputParameters(ByVal nST As Integer)


            ReDim Preserve IsActive(nST)
            ReDim Preserve UseStageActivations(nST)
            ReDim Preserve ActiveTopElevation(nST)

        End Sub
        ''' <summary>
        ''' Sets IsActive to StateB for stages MyN1..MyN2 inclusive; OptionSetAllB widens the range
        ''' to the whole array. An out-of-range index throws inside the Try and the exception is
        ''' swallowed, so earlier stages stay set and the rest are skipped. Example: with bounds
        ''' 0..3, MyN1 2 and MyN2 5, stages 2 and 3 are set and the loop then stops.
        ''' </summary>
        Public Sub SetActiveFrom(ByVal MyN1 As Integer, ByVal MyN2 As Integer, ByRef StateB As Boolean, ByVal OptionSetAllB As Boolean)
            Dim i As Integer
            If OptionSetAllB Then
                MyN1 = 0
                MyN2 = IsActive.GetUpperBound(0)
            End If
            Try
                For i = MyN1 To MyN2
                    IsActive(i) = StateB
                Next i
            Catch ex As Exception

            End Try
        End Sub

        ''' <summary>
        ''' Adds one stage at the end and copies the previous last stage into it. Example: upper
        ''' bound 2 becomes 3, and stage 2 is copied to 3. IsActive must already exist.
        ''' </summary>
        Public Sub AddStage()
            Dim nST As Integer
            Dim MyN As Integer

            nST = IsActive.GetUpperBound(0) + 1
            RedimInputParameters(nST)
            MyN = nST - 1
            CopyStageInput(MyN, nST)


        End Sub
        ''' <summary>
        ''' Removes stage nDEL from each per-stage array, passing the same index for all three so
        ''' they stay aligned.
        ''' </summary>
        Public Sub DeleteStage(ByRef nDEL As Integer)

            Call Array_RemoveItem(IsActive, nDEL)
            Call Array_RemoveItem(UseStageActivations, nDEL)
            Call Array_RemoveItem(ActiveTopElevation, nDEL)

        End Sub
        ''' <summary>
        ''' Opens a slot after stage iST. AddStage grows the arrays, then entries move up one place,
        ''' each copied from the one below, walking from the top down to iST + 1. Walking downward
        ''' means no value is overwritten before it has moved. Example: with stages 0..3 and iST 1,
        ''' 3 goes to 4, 2 to 3 and 1 to 2, so stages 1 and 2 both hold old stage 1's values.
        ''' </summary>
        Public Sub InsertStage(ByRef iST)
            Dim i As Integer
            Dim MyN As Integer
            Dim lastStage As Integer

            AddStage()
            lastStage = IsActive.GetUpperBound(0)
            Try
                For i = lastStage To iST + 1 Step -1
                    MyN = i - 1
                    CopyStageInput(MyN, i)
                Next
            Catch ex As Exception

            End Try

        End Sub
        ''' <summary>
        ''' Copies one stage's entries across all three arrays, so both indices must exist in each.
        ''' </summary>
        Public Sub CopyStageInput(ByRef MyN1 As Integer, ByRef MyN2 As Integer)

            IsActive(MyN2) = IsActive(MyN1)
            UseStageActivations(MyN2) = UseStageActivations(MyN1)
            ActiveTopElevation(MyN2) = ActiveTopElevation(MyN1)

        End Sub
        ''' <summary>
        ''' Copies W1 into W2 field by field. Scalars, end points and gType are copied, and the
        ''' template block and every row are copied into new objects, so W2's rows share no objects
        ''' with W1. Of the per-stage arrays, only IsActive is copied. W1.MyBlockRows and
        ''' W1.IsActive must not be Nothing, and W2.Gabion must already exist.
        ''' </summary>
        Public Sub Copy(ByRef W1 As MSEwall, ByRef W2 As MSEwall)
            Dim i As Integer
            ' An empty source name is replaced by a single space; this changes W1 as well as W2.
            If W1.Name = "" Then W1.Name = " "
            W2.Name = W1.Name
            W2.WallType = W1.WallType
            W2.DELTA = W1.DELTA
            W2.Y = W1.Y
            W2.Ptop.X = W1.Ptop.X
            W2.Ptop.Y = W1.Ptop.Y
            W2.Pbot.X = W1.Pbot.X
            W2.Pbot.Y = W1.Pbot.Y

            W2.Beta = W1.Beta
            W2.ReinforcementIsR = W1.ReinforcementIsR
            ReDim W2.gType(2)
            For i = 0 To 2
                W2.gType(i) = W1.gType(i)
            Next i
            W2.nBlocks = W1.nBlocks
            W2.UseConcreteFooting = W1.UseConcreteFooting
            W2.FootB = W1.FootB
            W2.FootT = W1.FootT
            W2.AlphaBase = W1.AlphaBase
            W2.SlabIndex = W1.SlabIndex

            W2.GB_UseCustom = W1.GB_UseCustom
            W2.GB_UseCustom = W1.GB_UseCustom

            ' The call goes through W1's object, but the copy runs from the first argument to the
            ' second.
            W1.Gabion.Copy_Blockbox(W1.Gabion, W2.Gabion)

            Dim UBB As Integer = W1.MyBlockRows.GetUpperBound(0)

            ' W2 gets fresh BlockRow objects before each one is filled from its source row.
            ReDim W2.MyBlockRows(UBB)
            For i = 0 To UBB
                W2.MyBlockRows(i) = New BlockRow
                W1.MyBlockRows(i).Copy_Blockrow(W1.MyBlockRows(i), W2.MyBlockRows(i))
            Next i


            ' W2's IsActive is resized to match W1's before the entries are copied.
            ReDim W2.IsActive(W1.IsActive.GetUpperBound(0))
            For i = 0 To W1.IsActive.GetUpperBound(0)
                W2.IsActive(i) = W1.IsActive(i)
            Next i

        End Sub
    End Class
    ''' <summary>
    ''' Plain holder for a panel's name and three dimensions, with no behaviour.
    ''' </summary>
    Public Class ConcretePanel
        Public Name As String
        Public Width As Double
        Public Height As Double
        Public Length As Double
    End Class
    ''' <summary>
    ''' One quadrilateral block. X and Y hold four corners in perimeter order as the builders fill
    ''' them: 0 base start, 1 base end, 2 top above 1, 3 top above 0. Width, Height and Length hold
    ''' its nominal size.
    ''' </summary>
    Public Class BlockBox
        Public Name As String
        Public Width As Double
        Public Height As Double
        Public Length As Double
        Public g As Double
        Public W As Double
        Public X() As Double
        Public Y() As Double
        Public DetectPath As DetectionPath

        ''' <summary>
        ''' Always allocates four corners, so callers can index 0..3 without sizing the arrays.
        ''' </summary>
        Public Sub New()
            ReDim X(3)
            ReDim Y(3)
        End Sub
        ''' <summary>
        ''' Unit value 1 gives 3 x 3 x 6; any other value gives 0.9 x 0.8 x 1.5 (Width x Height x
        ''' Length).
        ''' </summary>
        Public Sub SetDefault(ByRef MyU As Integer)
            If MyU = 1 Then
                Width = 3
                Height = 3
                Length = 6
            Else
                Width = 0.9
                Height = 0.8
                Length = 1.5
            End If
        End Sub
        ''' <summary>
        ''' Fills and outlines the block as a closed polygon. Each corner maps to pixels as Xo + (X
        ''' - Xmin) * SCLX and Yo + (Ymax - Y) * SCLY; Y is flipped because screen rows grow
        ''' downward. Example: Xmin 0, Ymax 10, both scales 20 and origin (50, 50) map corner (2, 3)
        ''' to (90, 190). Assigning to Integer rounds each pixel value.
        ''' </summary>
        Public Sub Draw_Blockbox(ByRef g As Graphics, ByRef MyG As GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, _
                                 ByRef SCLX As Double, ByRef SCLY As Double, ByRef Fcolor As Color, ByRef MyB As SolidBrush, _
                                 ByRef MyB2 As Drawing2D.HatchBrush, ByRef MyI As ProjectInformation)


            Dim i As Integer
            Dim XX2(3) As Integer
            Dim YY2(3) As Integer
            Dim ULAY As Integer 'SoilLayer Index Upper Limit

            Dim Xs2 As Integer
            Dim Ys2 As Integer

            Dim Xt2 As Double
            Dim Yt2 As Double

            Dim dxr As Double
            Dim dyr As Double
            Dim dxr2 As Double
            Dim dyr2 As Double

            Dim UW3 As Double
            Dim X3Path(3) As Integer
            Dim Y3Path(3) As Integer
            Dim MyPen As New Pen(Color.Black)

            Dim MyPath As New Drawing2D.GraphicsPath
            Dim sngBlockWidth As Double = 12

            If MyI.UnitSystem >= 2 Then sngBlockWidth = MyI.ConvLD


            Dim Scale As Double = SCLX / sngBlockWidth



            'Find Initial Coordinates

            i = 0
            XX2(i) = Xo + (X(i) - MyG.Xmin) * SCLX
            YY2(i) = Yo + (MyG.Ymax - Y(i)) * SCLY

            Xs2 = XX2(0)
            Ys2 = YY2(0)

            For i = 1 To 3
                XX2(i) = Xo + (X(i) - MyG.Xmin) * SCLX
                YY2(i) = Yo + (MyG.Ymax - Y(i)) * SCLY
                ' Each pass adds the edge from the previous corner to this one. The closing edge
                ' back to corner 0 is added after the loop.
                MyPath.AddLine(Xs2, Ys2, XX2(i), YY2(i))
                Xs2 = XX2(i)
                Ys2 = YY2(i)
            Next i
            MyPath.AddLine(Xs2, Ys2, XX2(0), YY2(0))
            ' The fill uses the hatch brush and the outline a black pen. The path and pen are
            ' disposed here; the caller owns and disposes the brushes.
            g.FillPath(MyB2, MyPath)
            g.DrawPath(MyPen, MyPath)
            MyPath.Dispose()
            MyPen.Dispose()


        End Sub
        ''' <summary>
        ''' Uses the same corner mapping as Draw_Blockbox but appends the closed outline to the
        ''' caller's path instead of drawing. Several blocks can then form one path, which the
        ''' caller draws and disposes.
        ''' </summary>
        Public Sub AddToPath(ByRef GRP As Drawing2D.GraphicsPath, ByRef MyG As GraphSetting, ByRef Xo As Integer, ByRef Yo As Integer, _
                                 ByRef SCLX As Double, ByRef SCLY As Double)


            Dim i As Integer
            Dim XX2(3) As Integer
            Dim YY2(3) As Integer
            Dim Xs2 As Integer
            Dim Ys2 As Integer

            'Find Initial Coordinates

            i = 0
            XX2(i) = Xo + (X(i) - MyG.Xmin) * SCLX
            YY2(i) = Yo + (MyG.Ymax - Y(i)) * SCLY

            Xs2 = XX2(0)
            Ys2 = YY2(0)

            For i = 1 To 3
                XX2(i) = Xo + (X(i) - MyG.Xmin) * SCLX
                YY2(i) = Yo + (MyG.Ymax - Y(i)) * SCLY
                GRP.AddLine(Xs2, Ys2, XX2(i), YY2(i))
                Xs2 = XX2(i)
                Ys2 = YY2(i)
            Next i
            GRP.AddLine(Xs2, Ys2, XX2(0), YY2(0))


        End Sub
        ''' <summary>
        ''' Copies the scalars and four corners from B1 to B2, reallocating B2's corner arrays
        ''' first. The loop copies exactly indices 0..3, so B1 needs at least four corners.
        ''' </summary>
        Public Sub Copy_Blockbox(ByRef B1 As BlockBox, ByRef B2 As BlockBox)
            Dim i As Integer
            B2.Name = B1.Name
            B2.Width = B1.Width
            B2.Height = B1.Height
            B2.Length = B1.Length
            B2.g = B1.g
            B2.W = B1.W
            ReDim B2.X(B1.X.GetUpperBound(0))
            ReDim B2.Y(B1.X.GetUpperBound(0))
            For i = 0 To 3
                B2.X(i) = B1.X(i)
                B2.Y(i) = B1.Y(i)
            Next i

        End Sub
    End Class
    ''' <summary>
    ''' One stacked row. Blocks holds the row's blocks, of which the builders fill only index 0.
    ''' RefPoint is the reference corner the builders choose for the wall's side.
    ''' </summary>
    Public Class BlockRow
        Public Blocks() As BlockBox
        Public ReferenceRight As Boolean
        Public RefPoint As Dpoint
        ''' <summary>
        ''' Deep copy: each block goes into a new BlockBox, and a source with no blocks leaves the
        ''' target with none.
        ''' </summary>
        Public Sub Copy_Blockrow(ByRef B1 As BlockRow, ByRef B2 As BlockRow)
            Dim j As Integer
            If B1.Blocks Is Nothing Then
                B2.Blocks = Nothing
            Else
                ReDim B2.Blocks(B1.Blocks.GetUpperBound(0))
                For j = 0 To B1.Blocks.GetUpperBound(0)
                    B2.Blocks(j) = New BlockBox
                    B1.Blocks(j).Copy_Blockbox(B1.Blocks(j), B2.Blocks(j))
                Next j
            End If
            B2.ReferenceRight = B1.ReferenceRight
            B2.RefPoint.X = B1.RefPoint.X
            B2.RefPoint.Y = B1.RefPoint.Y
        End Sub
    End Class


End Module
