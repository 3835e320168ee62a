''' <summary>
''' Mod_Math: the program's shared mathematics and geometry: symbols for calculation reports,
''' angle and unit helpers, array and list helpers, and plan / section geometry on coordinate
''' arrays, NODE (MOD_Draw2DPlan), Node3D (MOD_RC_Slab), Dpoint and sNodeCl points.
''' Angles are in radians unless a name or argument says degrees. In plan, angles are measured
''' from the +X axis, counter-clockwise.
''' </summary>
Module Mod_Math

#Region "Symbols and constants"
    Public Const GREEK_ALPHA As String = ChrW(&H3B1)
    Public Const GREEK_BETA As String = ChrW(&H3B2)
    Public Const GREEK_GAMMA As String = ChrW(&H3B3)
    Public Const GREEK_DELTA As String = ChrW(&H3B4)
    Public Const GREEK_DELTA_CAP As String = ChrW(&H394)
    Public Const GREEK_Epsilon As String = ChrW(&H3B5)
    Public Const GREEK_THETA As String = ChrW(&H3B8)
    Public Const GREEK_Lamda As String = ChrW(&H3BB)
    Public Const GREEK_PI As String = ChrW(&H3C0)
    Public Const GREEK_Sigma As String = ChrW(&H3C3)
    Public Const GREEK_PHI As String = ChrW(&H3C6)
    ''' <summary>Separates text blocks in saved strings (see IndexOfGetDaggerSymbol).</summary>
    Public Const DAGGER_SYMBOL As String = ChrW(&H2020)

    ''' <summary>Half of pi: a right angle in radians.</summary>
    Public Const RAD90 As Double = Math.PI / 2.0#

    Public Function PI() As Double
        Return Math.PI
    End Function

    ''' <summary>Position of the first dagger symbol in E at or after StartIndex, or -1.</summary>
    Public Function IndexOfGetDaggerSymbol(ByRef E As String, ByVal StartIndex As Integer) As Integer
        If E Is Nothing OrElse StartIndex >= E.Length Then Return -1
        Return E.IndexOf(DAGGER_SYMBOL, Math.Max(0, StartIndex), StringComparison.Ordinal)
    End Function
#End Region

#Region "Scalars"
    Public Function RAD(ByVal Degrees As Double) As Double
        Return Degrees * Math.PI / 180.0#
    End Function

    Public Function DEG(ByVal Radians As Double) As Double
        Return Radians * 180.0# / Math.PI
    End Function

    Public Function sinh(ByVal x As Double) As Double
        Return Math.Sinh(x)
    End Function

    Public Function coth(ByVal x As Double) As Double
        Return Math.Cosh(x) / Math.Sinh(x)
    End Function

    Public Function IsEven(ByVal N As Integer) As Boolean
        Return N Mod 2 = 0
    End Function

    ''' <summary>True when A and B differ by no more than Tolerance.</summary>
    Public Function VAL_IsWithinTolerance(ByVal A As Double, ByVal B As Double, ByVal Tolerance As Double) As Boolean
        Return Math.Abs(A - B) <= Math.Abs(Tolerance)
    End Function

    ''' <summary>The smallest multiple of Interval that is not below V (V itself when Interval is 0).</summary>
    Public Function RoundNumberUpToInterval(ByVal V As Double, ByVal Interval As Double) As Double
        If Interval = 0.0# Then Return V
        Interval = Math.Abs(Interval)
        Dim K As Double = V / Interval
        ' Values already on a multiple (within rounding noise) stay there.
        If Math.Abs(K - Math.Round(K)) < 0.000000001 Then Return Math.Round(K) * Interval
        Return Math.Ceiling(K) * Interval
    End Function

    Public Sub SwapValues(ByRef A As Double, ByRef B As Double)
        Dim T As Double = A : A = B : B = T
    End Sub
    Public Sub SwapValues(ByRef A As Integer, ByRef B As Integer)
        Dim T As Integer = A : A = B : B = T
    End Sub
    Public Sub SwapValues(ByRef A As Boolean, ByRef B As Boolean)
        Dim T As Boolean = A : A = B : B = T
    End Sub
    Public Sub SwapValues(ByRef A As String, ByRef B As String)
        Dim T As String = A : A = B : B = T
    End Sub
    Public Sub SwapValues(ByRef A As Single, ByRef B As Single)
        Dim T As Single = A : A = B : B = T
    End Sub

    Public Sub SwapNodes(ByRef N1 As MOD_RC_Slab.Node3D, ByRef N2 As MOD_RC_Slab.Node3D)
        Dim T As MOD_RC_Slab.Node3D = N1 : N1 = N2 : N2 = T
    End Sub
    Public Sub SwapNodes(ByRef N1 As MOD_Draw2DPlan.NODE, ByRef N2 As MOD_Draw2DPlan.NODE)
        Dim T As MOD_Draw2DPlan.NODE = N1 : N1 = N2 : N2 = T
    End Sub

    ''' <summary>
    ''' Real roots of a·x² + b·x + c = 0 in X1 ≤ X2; False when there are none. With a = 0 the
    ''' single root of the linear equation is given in both.
    ''' </summary>
    Public Function Solve_Quadratic(ByRef X1 As Double, ByRef X2 As Double, ByVal a As Double, ByVal b As Double, ByVal c As Double) As Boolean
        If a = 0.0# Then
            If b = 0.0# Then Return False
            X1 = -c / b : X2 = X1
            Return True
        End If
        Dim D As Double = b * b - 4.0# * a * c
        If D < 0.0# Then Return False
        Dim SD As Double = Math.Sqrt(D)
        X1 = (-b - SD) / (2.0# * a)
        X2 = (-b + SD) / (2.0# * a)
        If X1 > X2 Then SwapValues(X1, X2)
        Return True
    End Function
#End Region

#Region "Arrays and lists"
    ''' <summary>
    ''' Copies A into a new array B. N below 1 copies every item; otherwise items 0 to N (B then has
    ''' N + 1 items, those past the end of A left at their default). A = Nothing gives B = Nothing.
    ''' </summary>
    Public Sub Array_Copy(Of T)(ByRef A() As T, ByRef B() As T, Optional ByVal N As Integer = -1)
        If A Is Nothing Then B = Nothing : Exit Sub
        Dim U As Integer = A.GetUpperBound(0)
        If N >= 1 Then U = N
        Dim C(U) As T
        For i As Integer = 0 To Math.Min(U, A.GetUpperBound(0))
            C(i) = A(i)
        Next
        B = C
    End Sub

    ''' <summary>Copies the two-dimensional A into a new array B of the same bounds.</summary>
    Public Sub Array_Copy(Of T)(ByRef A(,) As T, ByRef B(,) As T, Optional ByVal N As Integer = -1)
        If A Is Nothing Then B = Nothing : Exit Sub
        B = CType(A.Clone, T(,))
    End Sub

    ''' <summary>Largest of items 0 to N of A (all items when N is below 0).</summary>
    Public Function Array_FindMax(ByRef A() As Double, Optional ByVal N As Integer = -1) As Double
        If A Is Nothing Then Return 0.0#
        If N < 0 OrElse N > A.GetUpperBound(0) Then N = A.GetUpperBound(0)
        Array_FindMax = A(0)
        For i As Integer = 1 To N
            If A(i) > Array_FindMax Then Array_FindMax = A(i)
        Next
    End Function

    ''' <summary>Smallest of items 0 to N of A (all items when N is below 0).</summary>
    Public Function Array_FindMin(ByRef A() As Double, Optional ByVal N As Integer = -1) As Double
        If A Is Nothing Then Return 0.0#
        If N < 0 OrElse N > A.GetUpperBound(0) Then N = A.GetUpperBound(0)
        Array_FindMin = A(0)
        For i As Integer = 1 To N
            If A(i) < Array_FindMin Then Array_FindMin = A(i)
        Next
    End Function

    ''' <summary>Mean of items 0 to N of A (all items when N is below 0).</summary>
    Public Function Array_FindAverage(ByRef A() As Double, Optional ByVal N As Integer = -1) As Double
        If A Is Nothing Then Return 0.0#
        If N < 0 OrElse N > A.GetUpperBound(0) Then N = A.GetUpperBound(0)
        Dim S As Double = 0.0#
        For i As Integer = 0 To N
            S += A(i)
        Next
        Return S / (N + 1)
    End Function

    Public Sub FindMaxMinOfArray(ByRef A() As Double, ByRef MaxV As Double, ByRef MinV As Double)
        MaxV = Array_FindMax(A)
        MinV = Array_FindMin(A)
    End Sub

    Public Function List_FindMAX(ByRef L As List(Of Double)) As Double
        If L Is Nothing OrElse L.Count = 0 Then Return 0.0#
        Return L.Max
    End Function

    Public Function List_FindMIN(ByRef L As List(Of Double)) As Double
        If L Is Nothing OrElse L.Count = 0 Then Return 0.0#
        Return L.Min
    End Function

    ''' <summary>Adds V to every item of A.</summary>
    Public Sub Array_AddVal(ByRef A() As Double, ByVal V As Double)
        If A Is Nothing Then Exit Sub
        For i As Integer = 0 To A.GetUpperBound(0)
            A(i) += V
        Next
    End Sub

    ''' <summary>Adds V to every item of L.</summary>
    Public Sub ListAddVal(ByRef L As List(Of Double), ByVal V As Double)
        If L Is Nothing Then Exit Sub
        For i As Integer = 0 To L.Count - 1
            L(i) += V
        Next
    End Sub

    ''' <summary>Multiplies every item of A by F.</summary>
    Public Sub Array_Multiply(ByRef A() As Double, ByVal F As Double)
        If A Is Nothing Then Exit Sub
        For i As Integer = 0 To A.GetUpperBound(0)
            A(i) *= F
        Next
    End Sub

    ''' <summary>Sets every item of A to V.</summary>
    Public Sub ArraySetVal(ByRef A() As Double, ByVal V As Double)
        If A Is Nothing Then Exit Sub
        For i As Integer = 0 To A.GetUpperBound(0) : A(i) = V : Next
    End Sub
    Public Sub ArraySetVal(ByRef A() As Integer, ByVal V As Integer)
        If A Is Nothing Then Exit Sub
        For i As Integer = 0 To A.GetUpperBound(0) : A(i) = V : Next
    End Sub
    Public Sub ArraySetVal(ByRef A() As Boolean, ByVal V As Boolean)
        If A Is Nothing Then Exit Sub
        For i As Integer = 0 To A.GetUpperBound(0) : A(i) = V : Next
    End Sub

    ''' <summary>Inserts V at position Index of A (appends when Index is past the end).</summary>
    Public Sub Array_InsertPoint(ByRef A() As Double, ByVal V As Double, ByVal Index As Integer)
        InsertItem(A, V, Index)
    End Sub
    Public Sub Array_InsertPoint(ByRef A() As Integer, ByVal V As Integer, ByVal Index As Integer)
        InsertItem(A, V, Index)
    End Sub
    Public Sub Array_InsertPoint(ByRef A() As Boolean, ByVal V As Boolean, ByVal Index As Integer)
        InsertItem(A, V, Index)
    End Sub
    Private Sub InsertItem(Of T)(ByRef A() As T, ByVal V As T, ByVal Index As Integer)
        If A Is Nothing Then
            ReDim A(0) : A(0) = V : Exit Sub
        End If
        Dim L As New List(Of T)(A)
        L.Insert(Math.Max(0, Math.Min(Index, L.Count)), V)
        A = L.ToArray
    End Sub

    ''' <summary>Inserts V into the ascending array X at its place, unless X already holds it.</summary>
    Public Sub InsertXpointInArray(ByRef X() As Double, ByVal V As Double)
        If X Is Nothing Then ReDim X(0) : X(0) = V : Exit Sub
        Dim i As Integer
        For i = 0 To X.GetUpperBound(0)
            If X(i) = V Then Exit Sub
            If X(i) > V Then Exit For
        Next
        Array_InsertPoint(X, V, i)
    End Sub

    ''' <summary>Removes item Index of A; removing the only item leaves Nothing.</summary>
    Public Sub Array_RemoveItem(Of T)(ByRef A() As T, ByVal Index As Integer)
        If A Is Nothing Then Exit Sub
        If Index < 0 OrElse Index > A.GetUpperBound(0) Then Exit Sub
        If A.Length = 1 Then A = Nothing : Exit Sub
        Dim L As New List(Of T)(A)
        L.RemoveAt(Index)
        A = L.ToArray
    End Sub

    ''' <summary>Removes the items of A at the positions listed in Indexes.</summary>
    Public Sub Array_RemoveItems(Of T)(ByRef A() As T, ByRef Indexes() As Integer)
        If A Is Nothing OrElse Indexes Is Nothing Then Exit Sub
        Dim Keep As New List(Of T)
        For i As Integer = 0 To A.GetUpperBound(0)
            If Array.IndexOf(Indexes, i) < 0 Then Keep.Add(A(i))
        Next
        If Keep.Count = 0 Then A = Nothing Else A = Keep.ToArray
    End Sub

    ''' <summary>Removes column J (the second index) of A.</summary>
    Public Sub Array2by2_RemoveJitem(Of T)(ByRef A(,) As T, ByVal J As Integer)
        If A Is Nothing Then Exit Sub
        Dim n1 As Integer = A.GetUpperBound(0), n2 As Integer = A.GetUpperBound(1)
        If J < 0 OrElse J > n2 Then Exit Sub
        If n2 = 0 Then A = Nothing : Exit Sub
        Dim B(n1, n2 - 1) As T
        For i As Integer = 0 To n1
            Dim k As Integer = 0
            For jj As Integer = 0 To n2
                If jj <> J Then B(i, k) = A(i, jj) : k += 1
            Next
        Next
        A = B
    End Sub

    Public Sub Array_ReverseOrder(Of T)(ByRef A() As T)
        If A Is Nothing Then Exit Sub
        Array.Reverse(A)
    End Sub

    ''' <summary>Sorts A, ascending unless Ascending is False.</summary>
    Public Sub Array_Sort(ByRef A() As Double, Optional ByVal Ascending As Boolean = True)
        If A Is Nothing Then Exit Sub
        Array.Sort(A)
        If Not Ascending Then Array.Reverse(A)
    End Sub

    ''' <summary>Removes repeated values of A, keeping the first of each in its order.</summary>
    Public Sub Array_removeDuplicate(ByRef A() As Double)
        If A Is Nothing Then Exit Sub
        A = A.Distinct.ToArray
    End Sub

    ''' <summary>Removes repeated values of A, keeping the first of each; returns the number left.</summary>
    Public Function Array_removeDuplicates(ByRef A() As Integer) As Integer
        If A Is Nothing Then Return 0
        A = A.Distinct.ToArray
        Return A.Length
    End Function

    Public Sub ListRemoveDuplicates(Of T)(ByRef L As List(Of T))
        If L Is Nothing Then Exit Sub
        Dim D As List(Of T) = L.Distinct.ToList
        L.Clear()
        L.AddRange(D)
    End Sub

    Public Sub ArrayList_RemoveDuplicates(ByRef A As ArrayList)
        If A Is Nothing Then Exit Sub
        Dim D As New ArrayList
        For Each o As Object In A
            If Not D.Contains(o) Then D.Add(o)
        Next
        A.Clear()
        A.AddRange(D)
    End Sub

    ''' <summary>Positions in L of the values equal to V when both are rounded to Decimals digits.</summary>
    Public Function ListSameValueIndexes(ByRef L As List(Of Double), ByVal V As Double, ByVal Decimals As Integer) As List(Of Integer)
        Dim R As New List(Of Integer)
        If L Is Nothing Then Return R
        For i As Integer = 0 To L.Count - 1
            If Math.Round(L(i), Decimals) = Math.Round(V, Decimals) Then R.Add(i)
        Next
        Return R
    End Function

    ''' <summary>A becomes a new array holding the items of L (Nothing when L is empty).</summary>
    Public Sub List_CopyToArray(ByRef L As List(Of Double), ByRef A() As Double)
        If L Is Nothing OrElse L.Count = 0 Then A = Nothing Else A = L.ToArray
    End Sub

    ''' <summary>Column Col of the two-dimensional A as a one-dimensional array B (B(i) = A(i, Col)).</summary>
    Public Sub Array_TransferDoubleRowToSingle(ByRef A(,) As Double, ByRef B() As Double, ByVal Col As Integer)
        If A Is Nothing Then B = Nothing : Exit Sub
        Dim n As Integer = A.GetUpperBound(0)
        ReDim B(n)
        For i As Integer = 0 To n
            B(i) = A(i, Col)
        Next
    End Sub

    ''' <summary>Index of the first True item of A, or -1 when there is none.</summary>
    Public Function BooleanArrayReturnFirstTrue(ByRef A() As Boolean) As Integer
        If A Is Nothing Then Return -1
        Return Array.IndexOf(A, True)
    End Function
#End Region

#Region "Plan points and angles"
    ''' <summary>Angle of the direction from (X1, Y1) to (X2, Y2), from the +X axis, in radians (-π to π).</summary>
    Public Function FindAnglefromX(ByVal X1 As Double, ByVal Y1 As Double, ByVal X2 As Double, ByVal Y2 As Double) As Double
        Return Math.Atan2(Y2 - Y1, X2 - X1)
    End Function
    Public Function FindAnglefromX(ByRef N1 As MOD_Draw2DPlan.NODE, ByRef N2 As MOD_Draw2DPlan.NODE) As Double
        Return FindAnglefromX(N1.X, N1.Y, N2.X, N2.Y)
    End Function
    Public Function FindAnglefromX(ByRef N1 As MOD_RC_Slab.Node3D, ByRef N2 As MOD_RC_Slab.Node3D) As Double
        Return FindAnglefromX(N1.X, N1.Y, N2.X, N2.Y)
    End Function
    Public Function FindAnglefromX(ByRef N1 As sNodeCl, ByRef N2 As sNodeCl) As Double
        Return FindAnglefromX(N1.x, N1.y, N2.x, N2.y)
    End Function

    ''' <summary>
    ''' The angle at the first point (X1, Y1) between the directions to the second and to the third
    ''' point, in radians from 0 to π.
    ''' </summary>
    Public Function FindAngle_From3Points(ByVal X1 As Double, ByVal Y1 As Double, ByVal X2 As Double, ByVal Y2 As Double, ByVal X3 As Double, ByVal Y3 As Double) As Double
        Dim A As Double = FindAnglefromX(X1, Y1, X2, Y2) - FindAnglefromX(X1, Y1, X3, Y3)
        A = Math.Abs(A) Mod (2.0# * Math.PI)
        If A > Math.PI Then A = 2.0# * Math.PI - A
        Return A
    End Function
    Public Function FindAngle_From3Points(ByRef N1 As MOD_Draw2DPlan.NODE, ByRef N2 As MOD_Draw2DPlan.NODE, ByRef N3 As MOD_Draw2DPlan.NODE) As Double
        Return FindAngle_From3Points(N1.X, N1.Y, N2.X, N2.Y, N3.X, N3.Y)
    End Function

    Public Function Node_DistancePlan(ByRef N1 As MOD_Draw2DPlan.NODE, ByRef N2 As MOD_Draw2DPlan.NODE) As Double
        Return Math.Sqrt((N2.X - N1.X) ^ 2 + (N2.Y - N1.Y) ^ 2)
    End Function
    Public Function Node_DistancePlan(ByRef N1 As MOD_RC_Slab.Node3D, ByRef N2 As MOD_RC_Slab.Node3D) As Double
        Return Math.Sqrt((N2.X - N1.X) ^ 2 + (N2.Y - N1.Y) ^ 2)
    End Function
    Public Function Node_DistancePlan(ByRef N1 As sNodeCl, ByRef N2 As sNodeCl) As Double
        Return Math.Sqrt((N2.x - N1.x) ^ 2 + (N2.y - N1.y) ^ 2)
    End Function
    Public Function Node_DistancePlan(ByRef N1 As Dpoint, ByRef N2 As Dpoint) As Double
        Return Math.Sqrt((N2.X - N1.X) ^ 2 + (N2.Y - N1.Y) ^ 2)
    End Function

    ''' <summary>Distance in space (X, Y and Z).</summary>
    Public Function Node_Distance(ByRef N1 As MOD_Draw2DPlan.NODE, ByRef N2 As MOD_Draw2DPlan.NODE) As Double
        Return Math.Sqrt((N2.X - N1.X) ^ 2 + (N2.Y - N1.Y) ^ 2 + (N2.Z - N1.Z) ^ 2)
    End Function
    Public Function Node_Distance(ByRef N1 As MOD_RC_Slab.Node3D, ByRef N2 As MOD_RC_Slab.Node3D) As Double
        Return Math.Sqrt((N2.X - N1.X) ^ 2 + (N2.Y - N1.Y) ^ 2 + (N2.Z - N1.Z) ^ 2)
    End Function

    ''' <summary>True when the two nodes stand at the same place in plan (to 1E-4, or exactly when Exact).</summary>
    Public Function NodesMatchPlan(ByRef N1 As MOD_Draw2DPlan.NODE, ByRef N2 As MOD_Draw2DPlan.NODE, Optional ByVal Exact As Boolean = False) As Boolean
        Throw New NotImplementedException
    End Function

    Public Function PointsMatch(ByRef P1 As Dpoint, ByRef P2 As Dpoint, ByVal Tolerance As Double) As Boolean
        Throw New NotImplementedException
    End Function

    ''' <summary>Moves N by D along the plan direction AngleDeg (degrees from +X) and raises it by DZ.</summary>
    Public Sub OffSetNode(ByRef N As MOD_Draw2DPlan.NODE, ByVal D As Double, ByVal AngleDeg As Double, ByVal DZ As Double)
        N.X += D * Math.Cos(RAD(AngleDeg))
        N.Y += D * Math.Sin(RAD(AngleDeg))
        N.Z += DZ
    End Sub
    ''' <summary>The node D from (X, Y, Z) along the plan direction AngleDeg (degrees from +X), raised by DZ.</summary>
    Public Function OffSetNode(ByVal X As Double, ByVal Y As Double, ByVal Z As Double, ByVal D As Double, ByVal AngleDeg As Double, ByVal DZ As Double) As MOD_RC_Slab.Node3D
        Return New MOD_RC_Slab.Node3D With {.X = X + D * Math.Cos(RAD(AngleDeg)), .Y = Y + D * Math.Sin(RAD(AngleDeg)), .Z = Z + DZ}
    End Function
    ''' <summary>A copy of N moved by D along the plan direction AngleRad (radians from +X) and raised by DZ.</summary>
    Public Function OffSetNodeObj(ByVal N As MOD_Draw2DPlan.NODE, ByVal D As Double, ByVal AngleRad As Double, ByVal DZ As Double) As MOD_Draw2DPlan.NODE
        N.X += D * Math.Cos(AngleRad)
        N.Y += D * Math.Sin(AngleRad)
        N.Z += DZ
        Return N
    End Function

    Public Sub MoveNode(ByRef N As MOD_Draw2DPlan.NODE, ByVal DX As Double, ByVal DY As Double)
        N.X += DX
        N.Y += DY
    End Sub
    Public Sub MoveNodeZ(ByRef N As MOD_Draw2DPlan.NODE, ByVal DZ As Double)
        N.Z += DZ
    End Sub

    ''' <summary>Turns the point (X, Y) counter-clockwise by Theta (radians) about (Xc, Yc).</summary>
    Public Sub Rotate_Coordinates(ByRef X As Double, ByRef Y As Double, ByVal Xc As Double, ByVal Yc As Double, ByVal Theta As Double)
        Dim C As Double = Math.Cos(Theta), S As Double = Math.Sin(Theta)
        Dim DX As Double = X - Xc, DY As Double = Y - Yc
        X = Xc + DX * C - DY * S
        Y = Yc + DX * S + DY * C
    End Sub
    Public Sub Rotate_Coordinates(ByRef N As MOD_Draw2DPlan.NODE, ByVal Xc As Double, ByVal Yc As Double, ByVal Theta As Double)
        Rotate_Coordinates(N.X, N.Y, Xc, Yc, Theta)
    End Sub
    Public Sub Rotate_Coordinates(ByRef N As MOD_RC_Slab.Node3D, ByVal Xc As Double, ByVal Yc As Double, ByVal Theta As Double)
        Rotate_Coordinates(N.X, N.Y, Xc, Yc, Theta)
    End Sub

    ''' <summary>Turns every point counter-clockwise by Theta (radians) about (Xc, Yc).</summary>
    Public Sub Rotate_CoordinatesMult(ByRef X() As Double, ByRef Y() As Double, ByVal Xc As Double, ByVal Yc As Double, ByVal Theta As Double)
        If X Is Nothing OrElse Y Is Nothing Then Exit Sub
        For i As Integer = 0 To Math.Min(X.GetUpperBound(0), Y.GetUpperBound(0))
            Rotate_Coordinates(X(i), Y(i), Xc, Yc, Theta)
        Next
    End Sub
    Public Sub Rotate_CoordinatesMult(ByRef L As List(Of MOD_RC_Slab.Node3D), ByVal Xc As Double, ByVal Yc As Double, ByVal Theta As Double)
        If L Is Nothing Then Exit Sub
        For Each N As MOD_RC_Slab.Node3D In L
            Rotate_Coordinates(N, Xc, Yc, Theta)
        Next
    End Sub
    Public Sub Rotate_CoordinatesMult(ByRef L As List(Of MOD_Draw2DPlan.NODE), ByVal Xc As Double, ByVal Yc As Double, ByVal Theta As Double)
        If L Is Nothing Then Exit Sub
        For i As Integer = 0 To L.Count - 1
            Dim N As MOD_Draw2DPlan.NODE = L(i)
            Rotate_Coordinates(N, Xc, Yc, Theta)
            L(i) = N
        Next
    End Sub

    Public Sub Move_Coordinates(ByRef X() As Double, ByRef Y() As Double, ByVal DX As Double, ByVal DY As Double)
        If X IsNot Nothing Then Array_AddVal(X, DX)
        If Y IsNot Nothing Then Array_AddVal(Y, DY)
    End Sub
    Public Sub Move_Coordinates(ByRef L As List(Of MOD_RC_Slab.Node3D), ByVal DX As Double, ByVal DY As Double)
        MOD_RC_Slab.Node3D.MoveList(L, DX, DY, 0.0#)
    End Sub

    ''' <summary>
    ''' Expresses the points in axes whose origin is (X0, Y0) and whose x axis points at ThetaDeg
    ''' (degrees from +X); with Inverse, turns such local coordinates back into global ones.
    ''' </summary>
    Public Sub TransformCoordinatesXref(ByRef X() As Double, ByRef Y() As Double, ByVal X0 As Double, ByVal Y0 As Double, ByVal ThetaDeg As Double, ByVal Inverse As Boolean)
        Throw New NotImplementedException
    End Sub
    Public Sub TransformCoordinatesXrefNodes(ByRef L As List(Of MOD_RC_Slab.Node3D), ByVal X0 As Double, ByVal Y0 As Double, ByVal ThetaDeg As Double, ByVal Inverse As Boolean)
        Throw New NotImplementedException
    End Sub

    ''' <summary>The node reached from N by length L along plan angle A0 and vertical angle AZ (radians).</summary>
    Public Function Return_NodeFromPolarRotation(ByRef N As MOD_Draw2DPlan.NODE, ByVal L As Double, ByVal A0 As Double, ByVal AZ As Double, ByVal Flag As Boolean) As MOD_Draw2DPlan.NODE
        Throw New NotImplementedException
    End Function

    ''' <summary>Unit normal of the plane through the three points (right-hand order).</summary>
    Public Function CalculateNormalFromTriangle(ByRef N1 As MOD_Draw2DPlan.NODE, ByRef N2 As MOD_Draw2DPlan.NODE, ByRef N3 As MOD_Draw2DPlan.NODE) As MOD_Draw2DPlan.NODE
        Throw New NotImplementedException
    End Function

    ''' <summary>The point at plan distance L from N1 towards N2 (elevation interpolated) in NR.</summary>
    Public Function Find_NodeBetweenNodes(ByRef N1 As MOD_Draw2DPlan.NODE, ByRef N2 As MOD_Draw2DPlan.NODE, ByVal L As Double, ByRef NR As MOD_Draw2DPlan.NODE, ByVal LimitToSegment As Boolean) As Boolean
        Throw New NotImplementedException
    End Function
    Public Function Find_NodeBetweenNodes3D(ByRef N1 As MOD_RC_Slab.Node3D, ByRef N2 As MOD_RC_Slab.Node3D, ByVal L As Double, ByRef NR As MOD_RC_Slab.Node3D, ByVal LimitToSegment As Boolean) As Boolean
        Throw New NotImplementedException
    End Function

    ''' <summary>Perpendicular distance of (Xp, Yp) from the line through (X0, Y0) at plan angle Theta.</summary>
    Public Function PointDistanceToLine(ByVal X0 As Double, ByVal Y0 As Double, ByVal Theta As Double, ByVal Xp As Double, ByVal Yp As Double) As Double
        Throw New NotImplementedException
    End Function

    ''' <summary>True when P lies to the left of the line through N directed at plan angle Theta.</summary>
    Public Function PointIsLeft(ByRef N As MOD_Draw2DPlan.NODE, ByVal Theta As Double, ByRef P As MOD_Draw2DPlan.NODE) As Boolean
        Throw New NotImplementedException
    End Function

    Public Function PointIsWithinStrip(ByRef N0 As MOD_RC_Slab.Node3D, ByRef M0 As MOD_RC_Slab.Node3D, ByVal Theta As Double, ByRef P As MOD_RC_Slab.Node3D) As Boolean
        Throw New NotImplementedException
    End Function

    Public Function PointIntersectionWithinLineDistanceProjection(ByRef N1 As MOD_Draw2DPlan.NODE, ByRef N2 As MOD_Draw2DPlan.NODE, ByRef P As MOD_Draw2DPlan.NODE) As Double
        Throw New NotImplementedException
    End Function

    ''' <summary>Projection (Xr, Yr) of (Xp, Yp) on the line through (X0, Y0) at plan angle Theta. Note: Y0 comes first.</summary>
    Public Function FindProjectionPointToLine(ByVal Y0 As Double, ByVal X0 As Double, ByVal Theta As Double, ByVal Xp As Double, ByVal Yp As Double, ByRef Xr As Double, ByRef Yr As Double) As Boolean
        Throw New NotImplementedException
    End Function

    ''' <summary>Projection (Xr, Yr) of (Xp, Yp) on the line through (X0, Y0) at plan angle Theta.</summary>
    Public Sub Projection_PointToLine(ByVal X0 As Double, ByVal Y0 As Double, ByVal Theta As Double, ByVal Xp As Double, ByVal Yp As Double, ByRef Xr As Double, ByRef Yr As Double)
        Throw New NotImplementedException
    End Sub
    ''' <summary>Projection (Xr, Yr) of (Xp, Yp) on the line through (X1, Y1) and (X2, Y2).</summary>
    Public Sub Projection_PointToLine(ByVal X1 As Double, ByVal Y1 As Double, ByVal X2 As Double, ByVal Y2 As Double, ByVal Xp As Double, ByVal Yp As Double, ByRef Xr As Double, ByRef Yr As Double)
        Throw New NotImplementedException
    End Sub
#End Region

#Region "Lines and paths"
    Public Function LineSegmentsIntesect(ByRef N1 As MOD_Draw2DPlan.NODE, ByRef N2 As MOD_Draw2DPlan.NODE, ByRef N3 As MOD_Draw2DPlan.NODE, ByRef N4 As MOD_Draw2DPlan.NODE, ByRef NI As MOD_Draw2DPlan.NODE) As Boolean
        Throw New NotImplementedException
    End Function
    Public Function LineSegmentsIntesect(ByVal X1 As Double, ByVal Y1 As Double, ByVal X2 As Double, ByVal Y2 As Double, ByVal X3 As Double, ByVal Y3 As Double, ByVal X4 As Double, ByVal Y4 As Double, ByRef Xi As Double, ByRef Yi As Double) As Boolean
        Throw New NotImplementedException
    End Function
    Public Function LineSegmentsIntersectLine1InMiddle(ByVal X1 As Double, ByVal Y1 As Double, ByVal X2 As Double, ByVal Y2 As Double, ByVal X3 As Double, ByVal Y3 As Double, ByVal X4 As Double, ByVal Y4 As Double, ByVal Decimals As Integer) As Boolean
        Throw New NotImplementedException
    End Function
    Public Function LinesIntersect(ByVal A1 As Double, ByVal A2 As Double, ByVal A3 As Double, ByVal X1 As Double, ByVal Y1 As Double, ByVal X2 As Double, ByVal Y2 As Double, ByRef Xi As Double, ByRef Yi As Double) As Boolean
        Throw New NotImplementedException
    End Function
    Public Function LinesInfiniteIntersect(ByVal X1 As Double, ByVal Y1 As Double, ByVal M1 As Double, ByVal M1_INF As Double, ByVal X2 As Double, ByVal Y2 As Double, ByVal M2 As Double, ByVal M2_INF As Double, ByRef Xi As Double, ByRef Yi As Double) As Boolean
        Throw New NotImplementedException
    End Function
    Public Function LinesInfiniteIntersect(ByVal X1 As Double, ByVal Y1 As Double, ByVal M1 As Double, ByVal M1_INF As Boolean, ByVal X2 As Double, ByVal Y2 As Double, ByVal M2 As Double, ByRef Xi As Double, ByRef Yi As Double) As Boolean
        Throw New NotImplementedException
    End Function
    Public Function LineCircleIntersect(ByVal X0 As Double, ByVal Y0 As Double, ByVal Theta As Double, ByVal Xc As Double, ByVal Yc As Double, ByVal R As Double, ByRef Xi As Double, ByRef Yi As Double) As Boolean
        Throw New NotImplementedException
    End Function
    Public Function VectorLineSegmentIntersect(ByRef P As MOD_Draw2DPlan.NODE, ByVal Theta As Double, ByRef N1 As MOD_Draw2DPlan.NODE, ByRef N2 As MOD_Draw2DPlan.NODE, ByRef NI As MOD_Draw2DPlan.NODE, ByVal LimitToSegment As Boolean) As Boolean
        Throw New NotImplementedException
    End Function
    Public Function VectorSurfaceLineIntersect(ByRef P As MOD_Draw2DPlan.NODE, ByVal Theta As Double, ByRef S() As Dpoint, ByVal Flag As Boolean) As Object
        Throw New NotImplementedException
    End Function
    Public Function ArrowBoxIntersect(ByVal X0 As Double, ByVal Y0 As Double, ByVal Theta As Double, ByVal Xmin As Double, ByVal Xmax As Double, ByVal Ymax As Double, ByVal Ymin As Double, ByRef X1 As Double, ByRef Y1 As Double, ByRef Found2 As Boolean, ByRef X2 As Double, ByRef Y2 As Double, ByRef OKtoDraw As Boolean) As Boolean
        Throw New NotImplementedException
    End Function
    Public Function Path_Segment_Intersect_Array(ByRef X() As Double, ByRef Y() As Double, ByVal X1 As Double, ByVal Y1 As Double, ByVal X2 As Double, ByVal Y2 As Double, ByRef Xi As Double, ByRef Yi As Double) As Boolean
        Throw New NotImplementedException
    End Function
    Public Function Path_Vector_Intesect(ByRef X() As Double, ByRef Y() As Double, ByRef Xi As Double, ByRef Yi As Double, ByVal Theta As Double, ByVal X0 As Double, ByVal Y0 As Double) As Boolean
        Throw New NotImplementedException
    End Function
    Public Sub Path_Insert_Xintersect(ByRef X() As Double, ByRef Y() As Double, ByVal Xv As Double)
        Throw New NotImplementedException
    End Sub
    Public Function Path3D_Segment_Intersect_ListNewPath(ByRef L As List(Of MOD_RC_Slab.Node3D), ByRef N1 As MOD_RC_Slab.Node3D, ByRef N2 As MOD_RC_Slab.Node3D, ByRef Intersections As List(Of MOD_RC_Slab.Node3D)) As List(Of MOD_RC_Slab.Node3D)
        Throw New NotImplementedException
    End Function
    Public Function ProjectionPointAtPath(ByRef L As List(Of MOD_RC_Slab.Node3D), ByVal X As Double, ByVal Y As Double, ByRef Index As Integer) As MOD_RC_Slab.Node3D
        Throw New NotImplementedException
    End Function
    Public Function Offset_NodePathXYplane(ByRef L As List(Of MOD_RC_Slab.Node3D), ByVal Offset As Double, ByVal IsOpen As Boolean) As List(Of MOD_RC_Slab.Node3D)
        Throw New NotImplementedException
    End Function
    Public Sub Offset_Path(ByRef X() As Double, ByRef Y() As Double, ByRef XO() As Double, ByRef YO() As Double, ByVal Offset As Double, ByVal IsOpen As Boolean)
        Throw New NotImplementedException
    End Sub
    Public Function Find_PathIntervalPoints(ByRef X() As Double, ByRef Y() As Double, ByVal Xoff As Double, ByVal Spacing As Double, ByRef XR() As Double, ByRef YR() As Double, ByRef RES() As Double, ByVal Flag As Boolean) As Boolean
        Throw New NotImplementedException
    End Function
    Public Sub Find_Path_surfaceY_at_x(ByRef X() As Double, ByRef Y() As Double, ByVal Xv As Double, ByRef Yv As Double, ByRef Index As Integer)
        Throw New NotImplementedException
    End Sub
    Public Function Find_Line_SurfaceIntersectionFromPoint(ByVal A1 As Double, ByVal A2 As Double, ByVal Direction As Double, ByVal X0 As Double, ByVal Y0 As Double, ByRef GX() As Double, ByRef GY() As Double, ByVal Flag As Boolean, ByVal CodeIndex As Integer, ByRef Xmin As Integer) As Boolean
        Throw New NotImplementedException
    End Function
    Public Function PointsBelongToLine(ByVal X1 As Double, ByVal Y1 As Double, ByVal X2 As Double, ByVal Y2 As Double, ByRef X() As Double, ByRef Y() As Double, ByVal N As Integer) As Boolean
        Throw New NotImplementedException
    End Function
    Public Sub MoveSurfaceEL(ByRef S() As Dpoint, ByVal DY As Double)
        Throw New NotImplementedException
    End Sub
    Public Sub PointListRemoveSequentialDuplicates(ByRef L As List(Of Dpoint))
        Throw New NotImplementedException
    End Sub
    Public Function SlidingSurfaceIntersectedByGround(ByRef S As SurfaceLine, ByRef GX() As Double, ByRef GZ() As Double) As Boolean
        Throw New NotImplementedException
    End Function
    Public Sub GenPointsF(ByRef P() As PointF, ByRef X() As Double, ByRef Y() As Double, ByVal Xo As Integer, ByVal Yo As Integer, ByRef MyG As MODgraphs.GraphSetting)
        Throw New NotImplementedException
    End Sub
#End Region

#Region "Interpolation"
    Public Function Find_VALatX(ByRef X() As Double, ByRef Y() As Double, ByVal Xv As Double, ByRef Yv As Double, ByRef Index As Integer) As Boolean
        Throw New NotImplementedException
    End Function
    ''' <summary>Y at Xv on the straight line through (X1, Y1) and (X2, Y2).</summary>
    Public Function Find_VALinBetweenX(ByVal Xv As Double, ByVal X1 As Double, ByVal Y1 As Double, ByVal X2 As Double, ByVal Y2 As Double) As Double
        Throw New NotImplementedException
    End Function
    Public Function Find_VALinBetweenX(ByVal Xv As Double, ByRef P1 As Dpoint, ByRef P2 As Dpoint) As Double
        Return Find_VALinBetweenX(Xv, P1.X, P1.Y, P2.X, P2.Y)
    End Function
    Public Function Find_xVALinBetweenY(ByVal Yv As Double, ByRef P1 As Dpoint, ByRef P2 As Dpoint) As Double
        Throw New NotImplementedException
    End Function
    Public Function TrapezoidRight_Center(ByVal L As Double, ByVal q1 As Double, ByVal q2 As Double) As Double
        Throw New NotImplementedException
    End Function
    Public Sub Find_Centroid_TrapezoidVals(ByVal A1 As Double, ByVal A2 As Double, ByVal A3 As Double, ByVal A4 As Double, ByVal A5 As Double, ByVal A6 As Double, ByVal A7 As Double, ByRef A8 As Double)
        Throw New NotImplementedException
    End Sub
    Public Function TriangleAreaRatioWithBhorizontal(ByVal FR As Double, ByVal Alpha As Double) As Double
        Throw New NotImplementedException
    End Function
#End Region

#Region "Regions and closed paths"
    Public Function PointInPolygon(ByRef L As List(Of MOD_Draw2DPlan.NODE), ByVal X As Double, ByVal Y As Double) As Boolean
        Throw New NotImplementedException
    End Function
    Public Function PointInPolygon(ByRef L As List(Of MOD_RC_Slab.Node3D), ByVal X As Double, ByVal Y As Double) As Boolean
        Throw New NotImplementedException
    End Function
    Public Function PointInPolygon(ByRef L As List(Of Dpoint), ByVal X As Double, ByVal Y As Double) As Boolean
        Throw New NotImplementedException
    End Function
    Public Function Region_Area(ByRef X() As Double, ByRef Y() As Double, Optional ByVal Absolute As Boolean = False) As Double
        Throw New NotImplementedException
    End Function
    Public Sub Region_Area_Centroid(ByRef X() As Double, ByRef Y() As Double, ByRef A As Double, ByRef Xc As Double, ByRef Yc As Double)
        Throw New NotImplementedException
    End Sub
    Public Function Region_Perimeter(ByRef X() As Double, ByRef Y() As Double, ByVal Closed As Boolean, Optional ByRef UseSide() As Boolean = Nothing) As Double
        Throw New NotImplementedException
    End Function
    Public Function Region_Perimeter(ByRef L As List(Of MOD_Draw2DPlan.NODE), ByVal Closed As Boolean) As Double
        Throw New NotImplementedException
    End Function
    Public Function AreaUnderLineSegment(ByVal X1 As Double, ByVal Y1 As Double, ByVal X2 As Double, ByVal Y2 As Double) As Double
        Return 0.5 * (X2 - X1) * (Y1 + Y2)
    End Function
    Public Function Inter_ClosedPath_MultiYatX(ByRef X() As Double, ByRef Y() As Double, ByRef YatX() As Double, ByVal Xv As Double, ByVal Flag As Boolean, Optional ByVal Flag2 As Boolean = False) As Boolean
        Throw New NotImplementedException
    End Function
    Public Function Inter_ClosedPath_MultiYatX(ByRef L As List(Of Dpoint), ByRef YatX() As Double, ByVal Xv As Double) As Boolean
        Throw New NotImplementedException
    End Function
    Public Function Inter_ClosedPath_X(ByRef X() As Double, ByRef Y() As Double, ByRef Ytop As Double, ByRef Ybot As Double, ByVal Xv As Double) As Boolean
        Throw New NotImplementedException
    End Function
    Public Function Inter_ClosedPath_Y(ByRef X() As Double, ByRef Y() As Double, ByRef Xleft As Double, ByRef Xright As Double, ByVal Yv As Double) As Boolean
        Throw New NotImplementedException
    End Function
    Public Function Inter_ClosePath_ReEntrant(ByRef X() As Double, ByRef Y() As Double, ByVal Xv As Double, ByVal Yv As Double) As Integer
        Throw New NotImplementedException
    End Function
    Public Sub Circle_FindRadiusAndCenterFrom3Points(ByVal X1 As Double, ByVal Y1 As Double, ByVal X2 As Double, ByVal Y2 As Double, ByVal X3 As Double, ByVal Y3 As Double, ByRef R As Double, ByRef Xc As Double, ByRef Yc As Double)
        Throw New NotImplementedException
    End Sub
    Public Function Area_InteresectionCircles(ByVal D1 As Double, ByVal D2 As Double, ByVal D As Double) As Double
        Throw New NotImplementedException
    End Function
    Public Function AverageXA(ByRef A() As Double, ByRef X() As Double, ByRef X0 As Double) As Boolean
        Throw New NotImplementedException
    End Function
    Public Function MomentInertia_Agroup(ByRef A() As Double, ByRef X() As Double, ByVal X0 As Double) As Double
        Throw New NotImplementedException
    End Function
#End Region

#Region "Sections and loads"
    Public Function PipeA(ByVal D As Double, ByVal t As Double, ByVal Decimals As Integer) As Double
        Throw New NotImplementedException
    End Function
    Public Function PipeI(ByVal D As Double, ByVal t As Double, ByVal Decimals As Integer) As Double
        Throw New NotImplementedException
    End Function
    Public Function PipeSxx(ByVal D As Double, ByVal t As Double, ByVal Decimals As Integer) As Double
        Throw New NotImplementedException
    End Function
    Public Function PipeZ(ByVal D As Double, ByVal t As Double, ByVal Decimals As Integer) As Double
        Throw New NotImplementedException
    End Function
    Public Function Point_Load_Boussinesq_Sz_3D(ByVal P As Double, ByVal X0 As Double, ByVal Y0 As Double, ByVal Z0 As Double, ByVal X As Double, ByVal Y As Double, ByVal Z As Double, ByVal v As Double, ByVal A9 As Double) As Double
        Throw New NotImplementedException
    End Function
    Public Function Point_Load_Boussinesq_Sx_3D(ByVal P As Double, ByVal X0 As Double, ByVal Y0 As Double, ByVal Z0 As Double, ByVal X As Double, ByVal Y As Double, ByVal Z As Double, ByVal v As Double, ByVal A9 As Double) As Double
        Throw New NotImplementedException
    End Function
    Public Sub Move_All(ByVal A1 As Integer, ByVal D As Double, ByRef DS As MOD_DesignSectionClass.DesignSection, ByVal B1 As Boolean, ByVal B2 As Boolean, ByVal B3 As Boolean, ByVal B4 As Boolean, ByVal B5 As Boolean, ByVal B6 As Boolean, ByVal B7 As Boolean, ByVal B8 As Boolean, ByRef P3 As MOD_3D_Project.Project3D_Deep)
        Throw New NotImplementedException
    End Sub
#End Region

End Module
