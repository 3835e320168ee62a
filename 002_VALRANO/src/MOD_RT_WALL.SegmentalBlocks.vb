' Builds the stack of segmental blocks for an RT_Wall and derives wall geometry, wave pressures
' and report tables from it. AutoGenBlockList and AutoGenBlockListPeiraeus fill Blocks from a
' template block and reset H to the stacked height, so later geometry reads a consistent H.
' GenerateFromBlockNumberAndAbove turns a sub-stack into a pair of outline point indices.
' GenerateFromStartEndPoint uses them to copy the outline and its RT_Line data into a new wall
' closed by a freshly gridded base line. The table functions read Blocks and MyBlockResults into
' string grids with two header rows, listing blocks from the highest index down.
Imports VALRANO.ModMain
Imports VALRANO.MODprojectInfo
Imports VALRANO.MOD_SegmentalBlock
Imports VALRANO.MOD_StageHolders
Imports VALRANO.MOD_Concrete
Imports VALRANO.MOD_WallTemplate
Imports GeometryLibNet
Partial Module MOD_RT_WALL
    Partial Public Class RT_Wall

        ''' <summary>
        ''' Scans rows from GetNd down to 0 in column MyN and returns the first nonzero u1 value,
        ''' writing that row's elevation to EL. If every value is zero, it returns 0 and leaves EL
        ''' unchanged.
        ''' </summary>
        Function FindBaseWavePressure(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef EL As Double, ByRef u1 As Double(,)) As Double
            Dim nD As Integer = MyW.GetNd
            For i = nD To 0 Step -1
                If u1(i, MyN) <> 0 Then
                    EL = MyW.EL(i)
                    Return u1(i, MyN)
                End If
            Next

            Return 0

        End Function

        ''' <summary>
        ''' Scans from row GetNd downward and returns at the first row whose absolute value in
        ''' column MyN is not zero, writing that row's elevation to EL. If all values are zero, it
        ''' returns 0 and EL is untouched.
        ''' </summary>
        Function FindMaxAbsWavePressure(ByRef MyW As WallResults, ByRef MyN As Integer, ByRef EL As Double, ByRef u1 As Double(,)) As Double
            Dim nD As Integer = MyW.GetNd
            Dim mMax As Double = 0
            For i = nD To 0 Step -1
                If Math.Abs(u1(i, MyN)) <> mMax Then
                    EL = MyW.EL(i)
                    mMax = Math.Max(Math.Abs(u1(i, MyN)), mMax)
                    Return mMax
                End If
            Next

            Return mMax

        End Function

        ''' <summary>
        ''' Fills Blocks with clones of blck1 until they reach at least H. CInt rounds H/h to the
        ''' nearest integer, so the count is bumped when that falls short. Example: H=2.0 and h=0.6
        ''' give CInt(3.33)=3; 1.8 is less than 2.0, so N=4 and the stack height is 2.4.
        ''' </summary>
        Public Sub AutoGenBlockList(ByRef blck1 As SegmentalBlock, Optional ByVal ForceHeight As Boolean = False)
            Dim N As Integer = CInt(H / blck1.h)
            If blck1.h * N < H Then
                N = N + 1
            End If
            Dim bTopCalc As New SegmentalBlock
            bTopCalc = blck1.Clone
            Blocks.Clear()

            For i = 1 To N
                Dim Blocktmp As New SegmentalBlock
                Blocktmp = blck1.Clone
                Blocks.Add(Blocktmp)
            Next
            Dim htot As Double = H
            ' H is replaced by the summed block heights, so after the call H can exceed the
            ' requested height unless ForceHeight trims it.
            H = 0
            For Each b1 In Blocks
                H += b1.h
            Next
            ' With ForceHeight, the top block absorbs the excess. Continuing the example, 0.4 is
            ' removed and the top block becomes 0.2, restoring H=2.0. If the trim drives that
            ' block negative, the block is removed and H is recomputed from what remains.
            If ForceHeight Then
                If H > htot Then
                    N = Blocks.Count - 1
                    Blocks(N).h += -(H - htot)
                    If Blocks(N).h < 0 Then
                        Blocks.RemoveAt(N)
                    End If
                    H = 0
                    For Each b1 In Blocks
                        H += b1.h
                    Next
                End If
            End If

            ' B takes the bottom block's width, so at least one block must exist.
            B = Blocks(0).b

        End Sub

        ''' <summary>
        ''' Builds a stepped stack in three parts. The first block gets a top-right cope half its
        ''' height tall (ConvLD-scaled, rounded) and 1.5 times that wide. The second block gets a
        ''' matching bottom-left cope and an Offset equal to the cope width. Higher blocks grow 10%
        ''' in height per pair, capped at 1.5 h, while their width is interpolated linearly from b0
        ''' at height 2h to Btop at H. Example: h=0.5 and ConvLD=1 give a cope 0.25 high and 0.375
        ''' wide.
        ''' </summary>
        Public Sub AutoGenBlockListPeiraeus(ByRef blck1B As SegmentalBlock, ByRef MyI As ProjectInformation, ByRef Btop As Double)
            Dim lDif As Double
            Dim hRatio As Double
            Blocks.Clear()
            If blck1B Is Nothing Then
                Exit Sub
            End If
            Dim blck As SegmentalBlock = blck1B.Clone
            blck.CopeTopR.HasCope = True
            blck.CopeTopR.h1 = Math.Round(blck.h * 0.5 * MyI.ConvLD, MyI.RoundDX)
            blck.CopeTopR.b1 = blck.CopeTopR.h1 * 1.5
            Blocks.Add(blck.Clone)
            Dim BlckLast As New SegmentalBlock
            BlckLast = blck.Clone
            BlckLast.CopeTopR.HasCope = False
            BlckLast.CopeBottomL.HasCope = True
            BlckLast.CopeBottomL.b1 = blck.CopeTopR.b1
            BlckLast.CopeBottomL.h1 = blck.CopeTopR.h1
            BlckLast.Offset = blck.CopeTopR.b1
            Blocks.Add(BlckLast.Clone)
            Dim hTmp As Double
            hTmp = blck.h * 2
            BlckLast.CopeBottomR.HasCope = False
            Dim hMax As Double = blck.h * 1.5
            Dim rfact As Double = 1.1
            ' Narrows the template by half its Offset plus the cope width (ConvDX-scaled). Offset
            ' is then re-expressed as the width change from the first block in display units.
            BlckLast.b += (-BlckLast.Offset * 0.5 - BlckLast.CopeBottomL.b1) * MyI.ConvDX
            BlckLast.Btop = BlckLast.b
            BlckLast.Offset = Math.Round((BlckLast.b - blck.b) * MyI.ConvLD, MyI.RoundDX + 1)
            Dim b0 As Double = BlckLast.b
            Dim h0 As Double = blck.h * 2
            Dim havail = H - blck.h * 2
            Dim dB_dH As Double
            ' When H equals exactly two block heights the slope stays 0, so every upper block
            ' keeps width b0.
            If havail <> 0 Then
                dB_dH = (Btop - b0) / (havail)
            End If
            BlckLast.CopeBottomR.HasCope = False
            BlckLast.CopeBottomL.HasCope = False


            Dim bNew As Double
            ' Each pass adds up to two identical blocks. Offset is zeroed before the second one,
            ' so the face steps only at the first block of each pair. The next pair's width and
            ' step are computed from the height reached.
            While hTmp < H
                BlckLast.h *= rfact
                ' Heights grow by rfact each pass but never beyond hMax, and are rounded to 4
                ' decimals.
                BlckLast.h = Math.Round(Math.Min(BlckLast.h, hMax), 4)
                Blocks.Add(BlckLast.Clone)
                hTmp += BlckLast.h
                BlckLast.Offset = 0
                If hTmp < H Then
                    Blocks.Add(BlckLast.Clone)
                    hTmp += BlckLast.h
                End If
                lDif = BlckLast.b
                BlckLast.b = Math.Round(b0 + dB_dH * (hTmp - h0), 3)
                BlckLast.Btop = BlckLast.b
                ' Offset records how much the next pair's width differs from the current pair's
                ' width, converted with ConvLD.
                BlckLast.Offset = Math.Round((BlckLast.b - lDif) * MyI.ConvLD, MyI.RoundDX + 1)
            End While

            hRatio = H
            H = 0

            For Each b1 In Blocks
                H += b1.h
            Next


            Dim N As Integer = Blocks.Count - 1
            ' The pairs can overshoot H, so the top block is shortened by the overshoot and H is
            ' restored to the requested height.
            If H > hRatio Then
                Blocks(N).h += hRatio - H
                H = hRatio
            End If

            bNew = Blocks(N).b


            ' bNew is read from Blocks(N), so the first pass always matches. When N is at least 2,
            ' only the top block is widened by half the cope width (ConvDX-scaled, 2 decimals);
            ' for smaller N the loop does not run.
            For i = N To Math.Max(N - 1, 2) Step -1
                If Blocks(i).b = bNew Then
                    Blocks(i).b += Math.Round((blck.CopeTopR.b1 / 2) * MyI.ConvDX, 2)
                    Blocks(i).Btop = Blocks(i).b
                    Exit Sub
                End If
            Next

        End Sub

        ''' <summary>
        ''' Assembles outline points for the whole stack and for blocks iBlock and up, both anchored
        ''' so their top sits at W.Top. It locates the sub-stack's first and second-to-last points
        ''' in the whole outline within tolerance SearchOffset. Those indices, block iBlock's
        ''' friction angle in radians and its shear key capacity then build a new wall. If a point
        ''' finds no match, its index stays 0.
        ''' </summary>
        Public Function GenerateFromBlockNumberAndAbove(ByRef iBlock As Integer, ByRef MyI As ProjectInformation,
                                                        ByRef MyN As Integer, ByRef W As WallInstance, ByRef nST As Integer) As RT_Wall

            Dim result As New RT_Wall
            Dim LBlocks As New List(Of Dpoint)
            Dim XoffsetFromBlock As Double
            Dim YoffsetFromBlock As Double
            YoffsetFromBlock = W.Top - BlockHeight(Blocks)
            XoffsetFromBlock = W.X + BlockWallReturnXoffset(MyI, Blocks)
            LBlocks = SegmentalBlock.AssemblePointsFromStack(Blocks, XoffsetFromBlock, YoffsetFromBlock, 0, MyI, W.Top)
            PointListRemoveSequentialDuplicates(LBlocks)

            Dim Lstack As New List(Of SegmentalBlock)
            Dim LDPoints As New List(Of Dpoint)
            For i = iBlock To Blocks.Count - 1
                Lstack.Add(Blocks(i).Clone)
            Next
            YoffsetFromBlock = W.Top - BlockHeight(Lstack)
            XoffsetFromBlock = W.X + BlockWallReturnXoffset(MyI, Lstack)
            LDPoints = SegmentalBlock.AssemblePointsFromStack(Lstack, XoffsetFromBlock, YoffsetFromBlock, 0, MyI, W.Top)
            PointListRemoveSequentialDuplicates(LDPoints)
            Dim LInd1 As Integer
            Dim LInd2 As Integer
            Dim LEnd As Integer
            Const SearchOffset As Integer = 3

            'find starting index of wall use
            For i = 0 To LBlocks.Count - 1
                If PointsMatch(LBlocks(i), LDPoints(0), SearchOffset) Then
                    LInd1 = i
                    Exit For
                End If
            Next
            'find end index of wall use 
            LEnd = LDPoints.Count - 2
            For i = 0 To LBlocks.Count - 1
                If PointsMatch(LBlocks(i), LDPoints(LEnd), SearchOffset) Then
                    LInd2 = i
                    Exit For
                End If
            Next
            Dim FR As Double = RAD(Blocks(iBlock).PHI)

            result = GenerateFromStartEndPoint(LInd1, LInd2, FR, Blocks(iBlock).ShearKeyCap, MyN, nST)
            ' The result starts as a copy of the full wall, so its first iBlock blocks are dropped
            ' to leave only the sub-stack.
            If iBlock > 0 Then
                For i = 0 To iBlock - 1
                    result.Blocks.RemoveAt(0)
                Next
            End If

            Return result
        End Function

        ''' <summary>
        ''' Sums block heights through the implicit return variable, giving 0 for an empty list.
        ''' </summary>
        Public Function BlockHeight(ByRef L As List(Of SegmentalBlock)) As Double
            For Each b1 In L
                BlockHeight += b1.h
            Next
        End Function

        ''' <summary>
        ''' Returns the smallest RightSideXmin over all blocks, or 0 when there are none.
        ''' </summary>
        Function Return_RightSideXminBlocks() As Double
            If Blocks.Count = 0 Then
                Return 0
            ElseIf Blocks.Count = 1 Then
                Return Blocks(0).RightSideXmin
            Else
                Dim mMin As Double = Blocks(0).RightSideXmin
                For i = 0 To Blocks.Count - 1
                    mMin = Math.Min(mMin, Blocks(i).RightSideXmin)
                Next i
                Return mMin
            End If
        End Function

        ''' <summary>
        ''' Sums the Offsets of every block except the bottom one, scaled by ConvDX. This is the
        ''' horizontal shift of the stack top relative to its base; lists of zero or one block
        ''' return 0.
        ''' </summary>
        Function BlockWallReturnXoffset(ByRef MyI As ProjectInformation, ByRef L As List(Of SegmentalBlock)) As Double
            If L.Count <= 1 Then
                Return 0
            End If
            For i = 1 To L.Count - 1
                BlockWallReturnXoffset += L(i).Offset * MyI.ConvDX
            Next
        End Function

        ''' <summary>
        ''' Copies Me and keeps outline points i1 to i2, then repeats the first point at index nx so
        ''' the polygon closes. The first nResult lines copy Me's lines i1 to i2-1. Line nResult is
        ''' new: it runs from the end point back to the start point and serves as the base, with
        ''' friction FRbase and resistance spread as FRES_BASE per unit length. It needs i2 greater
        ''' than i1.
        ''' </summary>
        Public Function GenerateFromStartEndPoint(ByRef i1 As Integer, ByRef i2 As Integer, ByRef FRbase As Double,
                                                  ByRef FRES_BASE As Double, ByRef MyN As Integer, ByRef nST1 As Integer) As RT_Wall

            Dim result As New RT_Wall
            Dim nResult As Integer
            Dim i As Integer
            Dim index1 As Integer
            Dim GrainSize As Double
            Dim NewLength As Double
            Dim p1 As Dpoint
            Dim p2 As Dpoint
            Dim np As Integer
            Dim fxbase As Double
            Dim xi As Double
            Dim xj As Double
            Dim Uwaveitmp As Double
            Dim uWaveJtmp As Double
            Dim UWaveWiTmp As Double
            Dim UWaveWjTmp As Double
            Copy_RT_Wall(Me, result)
            nResult = i2 - i1
            Dim nx As Integer = nResult + 1
            ReDim result.x(nx)
            ReDim result.y(nx)
            ReDim result.RL(nResult)
            For i = i1 To i2
                result.x(index1) = Me.x(i)
                result.y(index1) = Me.y(i)
                index1 += 1
            Next
            result.x(nx) = result.x(0)
            result.y(nx) = result.y(0)
            index1 = 0
            For i = i1 To i2 - 1
                ' Source lines without grain arrays are skipped, leaving the matching result line
                ' at its defaults.
                If Me.RL(i).xp IsNot Nothing Then
                    result.RL(index1).np = Me.RL(i).xp.GetUpperBound(0)
                    np = Me.RL(i).up.GetUpperBound(1)
                    Redim_RT_Line(result.RL(index1), np)
                    Copy_RT_LineBasic(Me.RL(i), result.RL(index1))
                    Copy_RT_LineResults(Me.RL(i), result.RL(index1))

                End If
                index1 += 1
            Next
            'ADD A NEW LAST RT_LINE AT THE BOTTOM OF RESULT WALL
            GrainSize = 0.25
            ' The new base runs from x(nx-1), the i2 point, to x(nx), the copy of the i1 point.
            ' Its length becomes the result's B.
            NewLength = Math.Sqrt((result.x(nx) - result.x(nx - 1)) ^ 2 + (result.y(nx) - result.y(nx - 1)) ^ 2)
            result.B = NewLength
            ' Grains sit about 0.25 apart; for example, a length of 2.1 gives np=8, so there are 9
            ' grains.
            result.RL(nResult).np = CInt(Int(NewLength / GrainSize))

            p1.X = result.x(nx - 1)
            p1.Y = result.y(nx - 1)
            p2.X = result.x(nx)
            p2.Y = result.y(nx)
            ' RL(nResult).np must be set before this call, because it sizes and spaces the grains.
            RTlineSetPoints(result.RL(nResult), p1, p2, 0, -1)
            Redim_RT_Line(result.RL(nResult), nST1)
            np = Me.MyResults.FSrot.GetUpperBound(0) 'Stage Count
            Redim_RT_Wall_Param(result, nResult, False)
            ' IsAtBot and IsKey are Boolean arrays, so -1 converts to True and 0.0 converts to
            ' False.
            ArraySetVal(result.RL(nResult).IsAtBot, -1)
            ArraySetVal(result.RL(nResult).IsKey, 0.0)
            ArraySetVal(result.RL(nResult).fri, FRbase)
            ArraySetVal(result.RL(nResult).frj, FRbase)
            fxbase = FRES_BASE / NewLength
            ArraySetVal(result.RL(nResult).ci, fxbase)
            ArraySetVal(result.RL(nResult).cj, fxbase)

            'assign wave pressures
            xi = result.x(0)
            xj = result.RL(nResult).xp(0)

            UWaveWiTmp = result.RL(0).uWave(0, MyN)
            UWaveWjTmp = result.RL(nResult - 1).uWave(result.RL(nResult - 1).np, MyN)
            Uwaveitmp = result.RL(0).up(0, MyN)
            uWaveJtmp = result.RL(nResult - 1).up(result.RL(nResult - 1).np, MyN)

            For i = 0 To result.RL(nResult).np
                result.RL(nResult).uWave(i, MyN) = Find_VALinBetweenX(result.RL(nResult).xp(i), xi, UWaveWiTmp, xj, UWaveWjTmp)
                result.RL(nResult).up(i, MyN) = Find_VALinBetweenX(result.RL(nResult).xp(i), xi, Uwaveitmp, xj, uWaveJtmp)
            Next
            Return result
        End Function

        ''' <summary>
        ''' Copies grain geometry plus spring and friction coefficients from r1 into r2.
        ''' </summary>
        Public Sub Copy_RT_LineBasic(ByRef r1 As RT_Line, ByRef r2 As RT_Line)
            r2.np = r1.np
            Array_Copy(r1.xp, r2.xp)
            Array_Copy(r1.yp, r2.yp)
            Array_Copy(r1.an, r2.an)
            Array_Copy(r1.xDir, r2.xDir, -1)
            Array_Copy(r1.yDir, r2.yDir, -1)
            Array_Copy(r1.IsAtBot, r2.IsAtBot, -1.0)
            Array_Copy(r1.IsKey, r2.IsKey, -1.0)
            Array_Copy(r1.EurI, r2.EurI)
            Array_Copy(r1.EurJ, r2.EurJ)
            Array_Copy(r1.ci, r2.ci)
            Array_Copy(r1.cj, r2.cj)
            Array_Copy(r1.fri, r2.fri)
            Array_Copy(r1.frj, r2.frj)
        End Sub
        ''' <summary>
        ''' Copies the per-stage stress, pressure and load arrays from r1 into r2.
        ''' </summary>
        Public Sub Copy_RT_LineResults(ByRef r1 As RT_Line, ByRef r2 As RT_Line)
            Array_Copy(r1.sy, r2.sy)
            Array_Copy(r1.sxi, r2.sxi)
            Array_Copy(r1.sxj, r2.sxj)
            Array_Copy(r1.st, r2.st)
            Array_Copy(r1.sve, r2.sve)
            Array_Copy(r1.svt, r2.svt)
            Array_Copy(r1.up, r2.up)
            Array_Copy(r1.uWave, r2.uWave)
            Array_Copy(r1.EQx, r2.EQx)
            Array_Copy(r1.EQy, r2.EQy)
            Array_Copy(r1.QLx, r2.QLx)
            Array_Copy(r1.QLy, r2.QLy)
            Array_Copy(r1.qx, r2.qx)
            Array_Copy(r1.qy, r2.qy)
        End Sub
        ''' <summary>
        ''' Splits P1–P2 into np equal steps, giving np+1 grains that include both ends. Every grain
        ''' gets the same direction, and IsKey and IsAtBot are set to False. np must be at least 1,
        ''' because both steps divide by it.
        ''' </summary>
        Private Sub RTlineSetPoints(ByRef RL As RT_Line, ByRef P1 As Dpoint, ByRef P2 As Dpoint, ByVal xDIR As Integer, ByVal yDIR As Integer)

            Dim nj As Integer
            Dim i As Integer
            Dim AN As Double
            Dim DX As Double
            Dim DY As Double
            Dim dL As Double
            dL = Math.Sqrt((P2.X - P1.X) ^ 2 + (P2.Y - P1.Y) ^ 2)
            ReDim RL.yp(RL.np)
            ReDim RL.xp(RL.np)


            nj = RL.np
            ReDim RL.an(nj)
            ReDim RL.xDir(nj)
            ReDim RL.yDir(nj)
            ReDim RL.IsAtBot(nj)
            ReDim RL.IsKey(nj)
            ReDim RL.EurI(nj)
            ReDim RL.EurJ(nj)

            DX = (P2.X - P1.X) / nj
            DY = (P2.Y - P1.Y) / nj

            For i = 0 To RL.yp.GetUpperBound(0)
                RL.xp(i) = P1.X + DX * i
                RL.yp(i) = P1.Y + DY * i
                RL.an(i) = AN
                RL.xDir(i) = xDIR
                RL.yDir(i) = yDIR
                RL.IsKey(i) = False
                RL.IsAtBot(i) = False
            Next

        End Sub

        ''' <summary>
        ''' Builds a 5-column grid with two header rows and one row per block for stage MyN. Rows
        ''' run from the top block down, labelled with 1-based numbers. FS values are rounded to 3
        ''' decimals and pressures to RoundF+1.
        ''' </summary>
        Public Function GenerateBlockSummaryTableStage(ByRef MyN As Integer, ByRef MyI As ProjectInformation) As String(,)

            Dim Nblocks As Integer = Blocks.Count - 1
            Dim sTable(4, Nblocks + 2) As String
            Dim kTable As Integer
            sTable(0, kTable) = "Block"
            sTable(1, kTable) = "FS"
            sTable(2, kTable) = "FS"
            sTable(3, kTable) = "q.left"
            sTable(4, kTable) = "q.right"
            kTable += 1
            sTable(0, kTable) = "Number"
            sTable(1, kTable) = "Rot"
            sTable(2, kTable) = "Pass."
            sTable(3, kTable) = "(" + MyI.UnitS + ")"
            sTable(4, kTable) = "(" + MyI.UnitS + ")"


            For t = Nblocks To 0 Step -1
                kTable += 1
                sTable(0, kTable) = CStr(t + 1)
                sTable(1, kTable) = CStr(Math.Round(MyBlockResults(t).RES(MyN).FSrot, 3))
                sTable(2, kTable) = CStr(Math.Round(MyBlockResults(t).RES(MyN).FSslide, 3))
                sTable(3, kTable) = CStr(Math.Round(MyBlockResults(t).RES(MyN).q_L, MyI.RoundF + 1))
                sTable(4, kTable) = CStr(Math.Round(MyBlockResults(t).RES(MyN).q_R, MyI.RoundF + 1))

            Next t

            Return sTable

        End Function
        ''' <summary>
        ''' Only stages whose base wall is active are counted for each block. Rotation FS, q.left
        ''' and q.right come from the stage with the lowest rotation FS. Sliding FS is the lowest
        ''' over the same stages, so it can come from a different stage.
        ''' </summary>
        Public Function GenerateBlockSummaryTableAllStages(ByRef STL As StageHolder, ByRef MyI As ProjectInformation) As String(,)

            Dim Nblocks As Integer = Blocks.Count - 1
            Dim sTable(4, Nblocks + 2) As String
            Dim kTable As Integer
            sTable(0, kTable) = "Block"
            sTable(1, kTable) = "FS"
            sTable(2, kTable) = "FS"
            sTable(3, kTable) = "q.left"
            sTable(4, kTable) = "q.right"
            kTable += 1
            sTable(0, kTable) = "Number"
            sTable(1, kTable) = "Rotation"
            sTable(2, kTable) = "Sliding"
            sTable(3, kTable) = "(" + MyI.UnitS + ")"
            sTable(4, kTable) = "(" + MyI.UnitS + ")"
            Dim ibase As Integer
            Dim FSbase As Double
            Dim Fsw As Double

            For t = Nblocks To 0 Step -1
                kTable += 1
                sTable(0, kTable) = CStr(t + 1)
                ' 1000.1 acts as the starting ceiling. If no active stage has a lower rotation FS,
                ' or none is active, ibase stays -1 and the row shows N/A.
                ibase = -1
                FSbase = 1000.1
                Fsw = 1000.1
                For i = 0 To STL.S.Count - 1
                    If STL.S(i).BaseWallIsActive Then
                        If MyBlockResults(t).RES(i).FSrot < FSbase Then
                            ibase = i
                            FSbase = MyBlockResults(t).RES(i).FSrot
                        End If
                        Fsw = Math.Min(MyBlockResults(t).RES(i).FSslide, Fsw)
                    End If
                Next
                If ibase >= 0 Then
                    sTable(1, kTable) = CStr(Math.Round(FSbase, 3))
                    sTable(2, kTable) = CStr(Math.Round(Fsw, 3))
                    sTable(3, kTable) = CStr(Math.Round(MyBlockResults(t).RES(ibase).q_L, MyI.RoundF + 1))
                    sTable(4, kTable) = CStr(Math.Round(MyBlockResults(t).RES(ibase).q_R, MyI.RoundF + 1))
                Else
                    sTable(1, kTable) = "N/A"
                    sTable(2, kTable) = "N/A"
                    sTable(3, kTable) = "N/A"
                    sTable(4, kTable) = "N/A"

                End If
            Next t

            Return sTable

        End Function

        ''' <summary>
        ''' Builds an 8-column grid of block inputs in the same top-down, 1-based order as the
        ''' summary tables. Lengths and unit weights use the project unit labels.
        ''' </summary>
        Public Function GenerateBlockInputTable(ByRef MyI As ProjectInformation) As String(,)

            Dim Nblocks As Integer = Blocks.Count - 1
            Dim kTable As Integer
            Dim sTable(7, Nblocks + 2) As String
            sTable(0, kTable) = "Block"
            sTable(1, kTable) = "H"
            sTable(2, kTable) = "B"
            sTable(3, kTable) = "Offset"
            sTable(4, kTable) = "Slant"
            sTable(5, kTable) = GREEK_GAMMA
            sTable(6, kTable) = GREEK_PHI
            sTable(7, kTable) = "Key Strength"
            kTable += 1
            sTable(0, kTable) = "Number"
            sTable(1, kTable) = "(" + MyI.UnitL + ")"
            sTable(2, kTable) = "(" + MyI.UnitL + ")"
            sTable(3, kTable) = "(" + MyI.UnitD + ")"
            sTable(4, kTable) = "(" + MyI.UnitD + ")"
            sTable(5, kTable) = "(" + MyI.UnitgMat + ")"
            sTable(6, kTable) = "(deg)"
            sTable(7, kTable) = "(" + MyI.UnitF + "/" + MyI.UnitL + ")"


            For t = Nblocks To 0 Step -1
                kTable += 1
                sTable(0, kTable) = CStr(t + 1)

                sTable(1, kTable) = CStr(Math.Round(Blocks(t).h, 3))
                sTable(2, kTable) = CStr(Math.Round(Blocks(t).b, 3))
                sTable(3, kTable) = CStr(Math.Round(Blocks(t).Offset, MyI.RoundDX))
                sTable(4, kTable) = CStr(Math.Round(Blocks(t).OffsetTop, MyI.RoundDX))
                sTable(5, kTable) = CStr(Math.Round(Blocks(t).gamma, MyI.RoundF + 1))
                sTable(6, kTable) = CStr(Math.Round(Blocks(t).PHI, 3))
                sTable(7, kTable) = CStr(Math.Round(Blocks(t).ShearKeyCap, MyI.RoundF + 1))
            Next t

            Return sTable

        End Function
        ''' <summary>
        ''' Adds the net contribution of every block at the given point.
        ''' </summary>
        Public Function WnetAtXBlockWall(ByRef xTemp As Double, ByRef yTemp As Double) As Double
            For Each b1 In Blocks
                WnetAtXBlockWall += b1.WnetBlock(xTemp, yTemp)
            Next
        End Function
        ''' <summary>
        ''' Returns True only when the x-limit lookup at y1 succeeds with x1 between those limits,
        ''' and the y-limit lookup at x1 then also succeeds.
        ''' </summary>
        Function PointIsWithin(ByRef x1 As Double, ByRef y1 As Double) As Boolean
            Dim x1Limit As Double
            Dim x2Limit As Double
            Dim bOK1 As Boolean
            Dim bOK2 As Boolean
            bOK1 = Find_RT_Xlimits_AtEL(Me, y1, x1Limit, x2Limit)
            If x1 >= x1Limit And x1 <= x2Limit And bOK1 Then
                Dim y1Limit As Double
                Dim y2Limit As Double
                bOK2 = Find_RT_Ylimits_AtX(Me, x1, y1Limit, y2Limit)
            End If
            Return bOK2
        End Function

        ''' <summary>
        ''' Gives every REB slot the same bar and count, with area equal to the bar area times the
        ''' count. REB_N and REB_Ast must be at least as long as REB. Nothing happens when REB is
        ''' Nothing.
        ''' </summary>
        Public Sub SetAllReinforcement(ByRef R As Rebar, ByRef nBars As Integer)
            If REB Is Nothing Then
                Exit Sub
            End If
            For i = 0 To REB.GetUpperBound(0)
                REB(i) = R
                REB_N(i) = nBars
                REB_Ast(i) = R.Ast * nBars

            Next
        End Sub

        ''' <summary>
        ''' Takes the first bar in Rebars whose area reaches the requested value, which is scaled by
        ''' ConvLD when UnitSystem is above 1. If none qualifies, Rebars(6) is used. Every slot then
        ''' gets two of that bar.
        ''' </summary>
        Public Sub SetAllReinforcementAndSelectBar(ByRef MyI As ProjectInformation)
            Dim RequestedArea As Double = 0.95
            If MyI.UnitSystem > 1 Then
                RequestedArea = MyI.ConvLD * 0.07
            End If

            Dim R As Rebar = Rebars(6)
            For i = 0 To Rebars.GetUpperBound(0)
                If Rebars(i).Ast >= RequestedArea Then
                    R = Rebars(i)
                    Exit For
                End If
            Next
            SetAllReinforcement(R, 2)

        End Sub

        ''' <summary>
        ''' Returns the first outline point lying on the wall-top line, matched to 4 decimals. That
        ''' line is level at Winst.Top, or slopes by tan(BetaWall) from Winst.X when the wall is
        ''' inclined. Returns 1 if no point matches.
        ''' </summary>
        Public Function ReturnTopLeftWallPT(ByRef Winst As WallInstance) As Integer
            Dim WTop As Double
            Dim Slant As Double = 0
            If Winst.WallIsInclined Then
                Slant = RAD(Winst.BetaWall)
            End If
            For i = 0 To y.GetUpperBound(0)
                WTop = Winst.Top + (x(i) - Winst.X) * Math.Tan(Slant)
                If Math.Round(WTop, 4) = Math.Round(Me.y(i), 4) Then
                    Return i
                End If
            Next
            Return 1
        End Function
        ''' <summary>
        ''' Returns the first outline index whose y is at or above EL, or -1 when every point lies
        ''' below it.
        ''' </summary>
        Public Function FindRTPointFromLeft(ByRef EL As Double) As Integer
            For i = 0 To y.GetUpperBound(0)
                If EL <= y(i) Then
                    Return i
                End If
            Next
            Return -1
        End Function

    End Class
    ''' <summary>
    ''' Per-grain arrays run from 0 to np. The two-dimensional result arrays are indexed by grain
    ''' then stage, as in up(i, MyN).
    ''' </summary>
    Structure RT_Line
        Dim np As Integer 'number of grains at the line
        Dim xp() As Double ' x coordinate of Grains 
        Dim yp() As Double ' y coordinate of Grains
        Dim an() As Double 'Normal vector of each grain
        Dim xDir() As Integer  'x direction of Grain
        Dim yDir() As Integer 'y Direction of Grain
        Dim IsAtBot() As Boolean
        Dim IsKey() As Boolean
        Dim EurI() As Double 'eurocode Lateral spring constant i point
        Dim EurJ() As Double 'eurocode Lateral spring constant j point
        Dim ci() As Double 'lateral spring coefficient for i point
        Dim cj() As Double 'lateral spring coefficient for j point
        Dim fri() As Double 'lateral friction coefficient for i point
        Dim frj() As Double 'lateral friction coefficient for j point
        Dim sy(,) As Double
        Dim sxi(,) As Double
        Dim sxj(,) As Double
        Dim st(,) As Double 'shear forces
        Dim sve(,) As Double 'vertical effective stresses
        Dim svt(,) As Double 'Total vertical stresses on the back   
        Dim sveb(,) As Double 'vertical effective stresses next to shear key
        Dim up(,) As Double 'water pressures at  the back
        Dim uWave(,) As Double 'water pressures at the wave
        Dim EQx(,) As Double 'total lateral force,kN/m
        Dim EQy(,) As Double 'total vertical force,kN/m
        Dim QLx(,) As Double 'lateral surcharge,kN/m
        Dim QLy(,) As Double 'Verticaly surcharge,kN/m
        Dim qx(,) As Double 'Lateral Boundary, Force/length, kN/m
        Dim qy(,) As Double 'Vertical Boundary, Force/length, kN/m
    End Structure
    Structure RT_ShrinkageRline
        Dim X() As Double
        Dim Y() As Double
        Dim D() As Double
    End Structure


End Module
